/*
 * One task-status row: the job name, a time, and an integer status that TasksStatus sets to -1
 * while a run is pending.
 */
using System;
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Models
{
    public class TaskStatusModel
    {
        public string Name { get; set; }
        public DateTime Time { get; set; }
        public int IsSuccess { get; set; }
    }
}
