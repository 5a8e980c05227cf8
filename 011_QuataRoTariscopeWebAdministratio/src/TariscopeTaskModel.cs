/*
 * Holds the settings and last-run state of one scheduled task: timing, the action and its filter,
 * report or file options, e-mail and newsletter fields, the linked Abonent and chain data. It
 * carries data only.
 */
using QuataRo.Tariscope.Common;

using System;
using System.ComponentModel.DataAnnotations;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class TariscopeTaskModel
    {
        public int ID { get; set; }

        public string Name { get; set; }

        public DateTime? NextDate { get; set; }

        public string Description { get; set; }

        public TaskPeriodEnum Period { get; set; }

        /// <summary>
        /// This is the only property with a non-default starting value: a new task begins with
        /// Every set to 1.
        /// </summary>
        public int Every { get; set; } = 1;

        public TaskActionEnum ActionType { get; set; }

        public string FilterName { get; set; }

        public string FilterText { get; set; }

        public string ReportName { get; set; }

        /// <summary>
        /// LastDate, LastResult and IsLastSuccess describe the most recent run. Both dates are
        /// nullable, so a task can exist without them.
        /// </summary>
        public DateTime? LastDate { get; set; }

        public string LastResult { get; set; }

        public bool IsLastSuccess { get; set; }

        public TaskStatusEnum Status { get; set; }

        public string FilePath { get; set; }

        public string FileMask { get; set; }

        public bool SendMail { get; set; }

        public string Email { get; set; }

        public bool IsActive { get; set; }

        public string Subject { get; set; }

        public bool SeparateAbonents { get; set; }

        public string FileType { get; set; }

        public bool DocumentUpload { get; set; }

        public bool DocumentVisibility { get; set; }

        public string ProfileName { get; set; }

        public string Vars { get; set; }

        public string SQLList { get; set; }

        public string EXEPath { get; set; }

        public int LinkedAbonentID { get; set; }

        public string ADProfileName { get; set; }

        public ChainType ChainType { get; set; }

        /// <summary>
        /// Tasks is stored as one string rather than a list, next to ChainType.
        /// </summary>
        public string Tasks { get; set; }

        public string NewsletterText { get; set; }

        public string NewsletterSubject { get; set; }

        public int RerunAttempt { get; set; }
        public int AbonentListType { get; set; }
        public string AbonentsListAlternative { get; set; }
    }
}
