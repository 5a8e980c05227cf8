/*
 * Form data for a new issue; IssueTypes is a public field, not a property, and may be null.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models.PersonalArea
{
    public class IssuesCreateModel
    {
        public string? AttachmentPath { get; set; }
        public string Message { get; set; }
        public int IssueTypeID { get; set; }

        public Dictionary<int, string>? IssueTypes;
    }
}
