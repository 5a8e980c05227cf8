/*
 * Converts job records from the data layer into task models, and casts enum pairs between the two
 * layers by numeric value in both directions. The casts do not check values, so each pair of enums
 * must keep the same numbers for its members.
 */
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;
using System;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public static class TariscopeTasksExtension
    {
        public static TaskPeriodEnum ToTaskPeriodEnum(this JobPeriodEnum period)
        {
            return (TaskPeriodEnum)period;
        }

        public static JobPeriodEnum ToJobPeriodEnum(this TaskPeriodEnum period)
        {
            return (JobPeriodEnum)period;
        }

        public static TaskActionEnum ToTaskActionEnum(this ActionTypeEnum action)
        {
            return (TaskActionEnum)action;
        }

        public static ActionTypeEnum ToActionTypeEnum(this TaskActionEnum action)
        {
            return (ActionTypeEnum)action;
        }

        public static TaskStatusEnum ToTaskStatusEnum(this JobStatusEnum status)
        {
            return (TaskStatusEnum)status;
        }

        public static JobStatusEnum ToJobStatusEnum(this TaskStatusEnum status)
        {
            return (JobStatusEnum)status;
        }

        public static ChainType ToTaskChainTypeEnum(this ChainTypeEnum status)
        {
            return (ChainType)status;
        }

        public static ChainTypeEnum ToJobChainTypeEnum(this ChainType status)
        {
            return (ChainTypeEnum)status;
        }

        /// <summary>
        /// FilterName loses every "True:Calls:" and "False:Calls:" it contains, so
        /// "True:Calls:Outgoing" becomes "Outgoing", and a null FilterName would throw there.
        /// EXEPath joins FilePath and Filename with a backslash, so "C:\jobs" and "run.exe" give
        /// "C:\jobs\run.exe". ProfileName fills both ProfileName and ADProfileName.
        /// </summary>
        public static TariscopeTaskModel ToTariscopeTaskModel(this Job item)
        {
            // NewsletterSubject takes the Tasks text only for newsletter jobs and is empty
            // otherwise, while Tasks is copied as well. DocumentVisibility is true for any number
            // above 0, and IsLastSuccess is true only for exactly 1.
            return new TariscopeTaskModel
            {
                ID = item.ID,
                Name = item.Name,
                NextDate = item.NextDate,
                Description = item.Description,
                Period = item.Period.ToTaskPeriodEnum(),
                ActionType = item.Action.ToTaskActionEnum(),
                FilterName = item.FilterName.Replace("True:Calls:", "").Replace("False:Calls:", ""),
                ReportName = item.ReportName,
                LastDate = item.LastDate,
                LastResult = item.LastResult,
                Status = item.Status.ToTaskStatusEnum(),
                FilePath = item.FilePath,
                FileMask = item.FileMask,
                SendMail = item.SendMail,
                Email = item.Email,
                IsActive = item.IsActive,
                Every = item.PeriodEvery,
                Subject = item.Subject,
                SeparateAbonents = item.SeparateAbonents,
                DocumentUpload = item.UploadDocument,
                DocumentVisibility = item.DocumentVisibility > 0,
                ProfileName = item.ProfileName,
                FilterText = item.FilterText,
                // Report tasks keep their file type in FilterText; the others in the file name.
                FileType = item.Action == ActionTypeEnum.Report ? item.FilterText : item.FileType,
                Vars = item.Variables,
                EXEPath = item.FilePath + "\\" + item.Filename,
                SQLList = item.AbonentsListSQL,
                LinkedAbonentID = item.LinkedAbonentId,
                ADProfileName = item.ProfileName,
                RerunAttempt = item.RerunAttempt,
                Tasks = item.Tasks,
                NewsletterSubject = item.Action == ActionTypeEnum.Newsletter ? item.Tasks : "",
                NewsletterText = item.NewsletterText,
                ChainType = item.ChainType.ToTaskChainTypeEnum(),
                AbonentListType = (int)item.AbonentListType,
                AbonentsListAlternative = item.AbonentsListAlternative,
                IsLastSuccess = item.IsLastSuccess == 1
            };
        }
    }
}
