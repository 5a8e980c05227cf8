/*
 * Describes one abonent as a node in a tree, linked to its parent and department by id. Connect
 * and Disconnect stay null when no date is set.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class AbonentsNodeModel
    {
        public int Id { get; set; }
        public string FullName { get; set; }
        public string Extension { get; set; }
        public decimal Balance { get; set; }
        public int ParentId { get; set; }
        public int DepartmentId { get; set; }
        public DateTime? Connect { get; set; }
        public DateTime? Disconnect { get; set; }
    }
}
