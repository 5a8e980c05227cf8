/*
 * Serves the administrators' side of subscriber issues through the Issues data layer, and each
 * data call opens its own SQL connection. Package wraps the issue lists and, for the index view,
 * adds the message counts. GetChatModel and GetMessages both read through LoadMessages, which
 * fills in attachment names and marks the subscriber's unread messages as read, so viewing a chat
 * changes what is stored. The page then polls GetMessages with the highest message ID it already
 * has, and gets the new highest ID back. The label properties are written into the model and the
 * HTML exactly as they are set.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    /// <summary>
    /// The administrators' side of the subscribers' issues: issue lists, the chat with a
    /// subscriber, closing, attachments and the issue types. The status and message labels are
    /// set by the caller in the user's language before the chat is read.
    /// </summary>
    public class IssueManager
    {
        /// <summary>
        /// StatusText returns this label and the next two, one for each issue status.
        /// </summary>
        public string Open { get; set; } = "Open";
        public string ClosedByAdmin { get; set; } = "Closed by administrator";
        public string ClosedByAbonent { get; set; } = "Closed by subscriber";
        /// <summary>
        /// Readed and NotReaded mark, under each administrator message, whether the subscriber has
        /// read it. AbonentNumber comes before the subscriber's number in the author line.
        /// </summary>
        public string Readed { get; set; } = "Read";
        public string NotReaded { get; set; } = "Not read";
        public string AbonentNumber { get; set; } = "Subscriber";

        /// <summary>
        /// Issues whose type the user manages.
        /// </summary>
        public IssuesPackageModel LoadForUser(string UserID, bool activeOnly, bool forIndexView)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var dal = Issues.Instance(conn);
                return Package(dal, dal.LoadIssuesForUser(UserID, activeOnly), forIndexView);
            }
        }

        public IssuesPackageModel LoadAll(bool activeOnly, bool forIndexView)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var dal = Issues.Instance(conn);
                return Package(dal, dal.LoadIssues(activeOnly), forIndexView);
            }
        }

        /// <summary>
        /// For the index view the message counts are filled in and the issues with messages that
        /// the administrators have not read are listed.
        /// </summary>
        private static IssuesPackageModel Package(Issues dal, List<Issue> issues, bool forIndexView)
        {
            // IssueTypesNames maps each type ID to the whole IssueType. It is built from every
            // type, not only the types of the listed issues, and ToDictionary throws if two types
            // share an ID.
            var package = new IssuesPackageModel
            {
                Issues = issues,
                IssueTypesNames = dal.LoadIssueTypes().ToDictionary(x => x.ID, y => y),
                IDsWithMessages = new List<int>()
            };
            // Outside the index view the counts stay unset and IDsWithMessages stays empty.
            if (forIndexView)
            {
                foreach (var issue in issues)
                {
                    // This loop makes two queries for each issue, so the index load grows with the
                    // number of issues.
                    issue.MessagesCount = dal.GetTotalMessages(issue.ID);
                    issue.AdminUnreadMessagesCount = dal.GetTotalUnreadMessagesForUser(issue.ID);
                    // Any issue with at least one unread message is listed in IDsWithMessages.
                    if (issue.AdminUnreadMessagesCount > 0)
                    {
                        package.IDsWithMessages.Add(issue.ID);
                    }
                }
            }
            return package;
        }

        /// <summary>
        /// The chat of one issue; reading it marks the subscriber's messages as read by the
        /// administrators. Null when the issue does not exist.
        /// </summary>
        public IssueChatModel GetChatModel(int ID)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var dal = Issues.Instance(conn);
                Issue issue = dal.DetailsIssue(ID);
                if (issue == null) return null;
                // If the type is missing, the name is null, attachments are off and the size is 0.
                IssueType type = dal.DetailsIssueType(issue.TypeID);
                // Messages come from LoadMessages, so building this model marks the subscriber's
                // unread messages as read.
                var data = new IssueChatModel
                {
                    IssueID = ID,
                    AbonentID = issue.AbonentID,
                    IssueTypeName = type?.Name,
                    IssueStatus = StatusText(issue.Status),
                    IssueStartDate = issue.StartDate.ToString(),
                    IssueEndDate = issue.EndDate.ToString(),
                    IsClosed = issue.Status != IssueStatusEnum.Open,
                    WithAttachment = type?.UseAttachments ?? false,
                    AttachmentSize = type?.AttachmentSizeMB ?? 0,
                    Messages = LoadMessages(dal, ID, -1)
                };
                // For a closed issue the status text is repeated as the closing message, together
                // with the stored result.
                if (data.IsClosed)
                {
                    data.ClosedMessage = StatusText(issue.Status);
                    data.ClosedReason = issue.Result;
                }
                // With messages 5, 9 and 7, LastMessageID is 9, and the page sends that back as
                // LastID. With no messages it stays unset.
                if (data.Messages.Count > 0)
                {
                    data.LastMessageID = data.Messages.Max(x => x.ID);
                }
                return data;
            }
        }

        /// <summary>
        /// The messages after LastID, as HTML for the chat page.
        /// </summary>
        public IssueMessagePackage GetMessages(int ID, int LastID)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var dal = Issues.Instance(conn);
                // The messages are read, and marked as read, before the issue is looked up, so
                // this happens even when the issue no longer exists.
                var messages = LoadMessages(dal, ID, LastID);
                var issue = dal.DetailsIssue(ID);
                var html = new StringBuilder();
                foreach (var message in messages)
                {
                    // A message that carries an AbonentID came from the subscriber and gets the
                    // "abonent" class; all others get "user".
                    bool fromAbonent = message.AbonentID.HasValue;
                    html.Append("<div class=\"issue-message ").Append(fromAbonent ? "abonent" : "user").Append("\" data-id=\"").Append(message.ID).Append("\">");
                    // The author and text are HTML-encoded. A subscriber author reads, for
                    // example, "Subscriber 1234".
                    html.Append("<div class=\"issue-message-author\">")
                        .Append(WebUtility.HtmlEncode(fromAbonent ? AbonentNumber + " " + message.AbonentID.Value : message.UserID))
                        .Append("</div>");
                    html.Append("<div class=\"issue-message-text\">").Append(WebUtility.HtmlEncode(message.Message ?? "")).Append("</div>");
                    if (message.AttachmentID.HasValue)
                    {
                        // The link points to /Issue/GetAttachment/{issue}/{attachment}. Its text
                        // is the stored name followed by the extension, for example "report" +
                        // ".pdf".
                        html.Append("<a class=\"issue-message-attachment\" href=\"/Issue/GetAttachment/").Append(ID).Append('/').Append(message.AttachmentID.Value).Append("\">")
                            .Append(WebUtility.HtmlEncode((message.AttachmentName ?? "") + (message.AttachmentType ?? "")))
                            .Append("</a>");
                    }
                    // Only administrator messages get a read label, taken from AbonentReadDate;
                    // subscriber messages get an empty one.
                    html.Append("<div class=\"issue-message-date\">").Append(message.RecDate.ToString()).Append(' ')
                        .Append(WebUtility.HtmlEncode(fromAbonent ? "" : (message.AbonentReadDate.HasValue ? Readed : NotReaded)))
                        .Append("</div></div>");
                }
                // When there are no new messages, LastMessageID repeats LastID, so the next poll
                // starts from the same point. Closed is also true when the issue is not found.
                return new IssueMessagePackage
                {
                    Messages = html.ToString(),
                    MessagesCount = messages.Count,
                    LastMessageID = messages.Count > 0 ? messages.Max(x => x.ID) : LastID,
                    Closed = issue == null || issue.Status != IssueStatusEnum.Open
                };
            }
        }

        /// <summary>
        /// Loads the messages with their attachment names and marks the subscriber's unread ones
        /// as read by the administrators.
        /// </summary>
        private static List<IssueMessage> LoadMessages(Issues dal, int ID, int LastID)
        {
            // Each message's attachment record is read only to copy its name and type onto the
            // message.
            var messages = dal.LoadMessages(ID, LastID);
            foreach (var message in messages.Where(x => x.AttachmentID.HasValue))
            {
                var attachment = dal.GetAttachment(message.AttachmentID.Value, false);
                message.AttachmentName = attachment?.AttachmentName;
                message.AttachmentType = attachment?.AttachmentType;
            }
            // Only subscriber messages without a UserReadDate are marked; administrator messages
            // and messages already read are left alone. The returned objects still hold their old
            // UserReadDate.
            foreach (int messageID in messages.Where(x => x.AbonentID.HasValue && !x.UserReadDate.HasValue).Select(x => x.ID).ToList())
            {
                dal.UpdateMessageReadedDate(messageID, false);
            }
            return messages;
        }

        private string StatusText(IssueStatusEnum status)
        {
            switch (status)
            {
                case IssueStatusEnum.Open:
                    return Open;
                case IssueStatusEnum.ClosedByAdmin:
                    return ClosedByAdmin;
                case IssueStatusEnum.ClosedByAbonent:
                    return ClosedByAbonent;
                // Any status other than the three known ones shows as "NaN".
                default:
                    return "NaN";
            }
        }

        public bool TypeMessage(int ID, string UserID, string Message)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                // A Write result above zero counts as success.
                return Issues.Instance(conn).Write(UserID, ID, Message) > 0;
            }
        }

        /// <summary>
        /// Writes a message with the uploaded file as its attachment; the temporary file is
        /// removed once it is stored.
        /// </summary>
        public bool TypeMessagePlus(int ID, string UserID, string Message, string FilePath)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var dal = Issues.Instance(conn);
                int? attachmentID = null;
                // With a blank or missing path the message is written without an attachment, and a
                // null message is stored as an empty string.
                if (!string.IsNullOrWhiteSpace(FilePath) && File.Exists(FilePath))
                {
                    byte[] data = File.ReadAllBytes(FilePath);
                    // The file is read into memory and deleted before the upload. The name and the
                    // extension are stored apart, so "scan.png" becomes "scan" and ".png".
                    File.Delete(FilePath);
                    attachmentID = dal.UploadAttachment(Path.GetFileNameWithoutExtension(FilePath), Path.GetExtension(FilePath), data);
                }
                return dal.Write(UserID, ID, Message ?? "", attachmentID) > 0;
            }
        }

        public bool CloseIssue(int ID, string Reason)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var dal = Issues.Instance(conn);
                // Returns false for an unknown issue. Otherwise the issue closes as ClosedByAdmin,
                // and Reason later appears as ClosedReason in GetChatModel.
                if (dal.DetailsIssue(ID) == null) return false;
                dal.CloseIssue(ID, IssueStatusEnum.ClosedByAdmin, Reason);
                return true;
            }
        }

        /// <summary>
        /// The attachment of one of the issue's messages, with its content; an empty, unread one
        /// when the issue has none of that number.
        /// </summary>
        public IssueAttachment LoadAttachment(int IssueID, int ID)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var dal = Issues.Instance(conn);
                // The attachment is read only when one of this issue's messages refers to it, so
                // an ID from another issue gives an empty IssueAttachment. So does a null from
                // GetAttachment.
                return (dal.LoadMessages(IssueID, -1).Any(m => m.AttachmentID == ID) ? dal.GetAttachment(ID, true) : null) ?? new IssueAttachment();
            }
        }

        /// <summary>
        /// Number of the subscriber's issues with messages that the subscriber has not read.
        /// </summary>
        public int GetNotificationCount(int AbonentID)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                return Issues.Instance(conn).GetUnreadedIssuesCountForAbonent(AbonentID);
            }
        }

        /// <summary>
        /// The user who manages the type of the issue, or null.
        /// </summary>
        public string GetIssueTypeManager(int IssueID)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var dal = Issues.Instance(conn);
                var issue = dal.DetailsIssue(IssueID);
                // Null when either the issue or its type is missing.
                return issue == null ? null : dal.DetailsIssueType(issue.TypeID)?.UserID;
            }
        }

        #region Issue types
        public List<IssueType> GetIssueTypes()
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                return Issues.Instance(conn).LoadIssueTypes();
            }
        }

        /// <summary>
        /// The types whose name, description or manager contains the text (case-insensitive).
        /// </summary>
        public List<IssueType> SearchIssueTypes(List<IssueType> types, string search)
        {
            // A blank search returns the same list instance; any other search returns a new list.
            if (string.IsNullOrWhiteSpace(search)) return types;
            // For example, "net" matches a type named "Network".
            return types.FindAll(x => (x.Name ?? "").Contains(search, StringComparison.OrdinalIgnoreCase)
                                   || (x.Description ?? "").Contains(search, StringComparison.OrdinalIgnoreCase)
                                   || (x.UserID ?? "").Contains(search, StringComparison.OrdinalIgnoreCase));
        }

        public IssueType GetEmptyIssueType() => new IssueType();

        public IssueType GetIssueType(int ID)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                return Issues.Instance(conn).DetailsIssueType(ID);
            }
        }

        public bool AddIssueType(IssueType issueType)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                // Adding or saving counts as success when the data layer returns a number above
                // zero.
                return Issues.Instance(conn).AddIssueType(issueType) > 0;
            }
        }

        public bool SaveIssueType(IssueType issueType)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                return Issues.Instance(conn).SaveIssueType(issueType) > 0;
            }
        }

        public bool DeleteIssueType(int ID)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                return Issues.Instance(conn).DeleteIssueType(ID);
            }
        }
        #endregion Issue types
    }
}
