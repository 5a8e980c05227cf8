/*
 * Dashboard widget listing the scheduled jobs that ran yesterday and the jobs that ran or are due
 * today. Update rebuilds both lists on every call from job details read over a connection from
 * TariscopeSettings. It compares calendar dates against the local clock through IsYesterday and
 * IsToday. Each list is sorted by time before the connection closes. Today's entries carry the
 * last run result once the job has run today, and -1 from GetStatus while the job is only
 * scheduled.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Data.SqlClient;
using Newtonsoft.Json.Linq;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.Models;
using QuataRo.Tariscope.WebAdministration.Dashboard.Resources;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Settings;
using System.Management;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class TasksStatus : WidgetBase
    {
        public List<TaskStatusModel> Yesterday { get; set; }
        public List<TaskStatusModel> Today { get; set; }

        public TasksStatus() : this(-1)
        {
        }

        public TasksStatus(int ID)
        {
            this.ID = ID;
            Version = "0.0.2";
            Author = "QuataRo";
            Name = Resource.TasksStatusName;
            Title = Name;
            Description = Resource.TasksStatusDescription;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = false;
            IsService = false;
            HasUpdateAnimation = true;
        }
        public override string GetUID()
        {
            return "{F38F1514-882C-4E08-8AC2-B240CC4479BA}";
        }
        public override void Update()
        {
            Yesterday = new();
            Today = new();
            using (SqlConnection Connection = TariscopeSettings.Connection.GetConnection())
            {
                // The same job details feed both loops below, so an active job that ran yesterday
                // and is due again today appears in both lists.
                var all = Jobs.Instance(Connection).Details();
                foreach (Job job in all)
                {
                    if (IsYesterday(job.LastDate))
                    {
                        Yesterday.Add(new TaskStatusModel() { Name = job.Name, IsSuccess = job.IsLastSuccess, Time = job.LastDate.Value });
                    }
                }
                foreach (Job job in all)
                {
                    // && binds tighter than ||, so a job qualifies if it ran today, or if it is
                    // active and its next run is today. An inactive job due today is left out.
                    if (IsToday(job.LastDate) || job.IsActive && IsToday(job.NextDate))
                    {
                        // Time prefers today's last run over the next run. NextDate.Value is read
                        // only when LastDate is not today, and by the condition above NextDate is
                        // then today and so not null.
                        Today.Add(new TaskStatusModel() { Name = job.Name, Time = IsToday(job.LastDate) ? job.LastDate.Value : job.NextDate.Value, IsSuccess = GetStatus(job) });
                    }
                }
                // Each list is replaced by a new one ordered from earliest to latest time; entries
                // with equal times keep their loop order because OrderBy is stable.
                Today = Today.OrderBy(i => i.Time).ToList();
                Yesterday = Yesterday.OrderBy(i => i.Time).ToList();
            }
        }

        private bool IsYesterday(DateTime? DT)
        {
            if (DT == null)
            {
                return false;
            }
            // AddDays handles month and year rollover: on 1 March the compared date is the last
            // day of February, and on 1 January it is 31 December of the year before. The time of
            // day is ignored because only year, month and day are compared.
            var Yesterday = DateTime.Now.AddDays(-1);
            if (DT.Value.Year == Yesterday.Year)
            {
                if (DT.Value.Month == Yesterday.Month)
                {
                    if (DT.Value.Day == Yesterday.Day)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// A null date never matches; otherwise any time on the current local calendar day counts
        /// as today.
        /// </summary>
        private bool IsToday(DateTime? DT)
        {
            if (DT == null)
            {
                return false;
            }
            if (DT.Value.Year == DateTime.Now.Year)
            {
                if (DT.Value.Month == DateTime.Now.Month)
                {
                    if (DT.Value.Day == DateTime.Now.Day)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Returns the job's last result when it ran today; otherwise the entry stands for a
        /// scheduled run and gets -1.
        /// </summary>
        private int GetStatus(Job job)
        {
            if (IsToday(job.LastDate))
            {
                return job.IsLastSuccess;
            }
            // Waiting
            return -1;
        }
    }
}
