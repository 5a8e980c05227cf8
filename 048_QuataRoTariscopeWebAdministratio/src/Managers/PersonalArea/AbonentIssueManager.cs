/*
 * Serves the abonent side of the issue tracker: listing current and archived issues with message
 * counters, listing issue types, opening an issue chat and creating an issue with its first
 * message. Every public method opens its own connection from TariscopeSettings, wraps it in an
 * Issues data-access object and disposes the connection before returning, so nothing is kept
 * between calls. GetChat also marks unread messages as read by the abonent. CreateIssue accepts an
 * attachment only from a path inside the folder reported by TempPathManager, and deletes that file
 * once its bytes are read.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Managers.Resources;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers.Managers.PersonalArea
{
    /// <summary>
    /// Issues manager for abonent personal area
    /// </summary>
    public class AbonentIssueManager
    {
        /// <summary>
        /// Loads issues for abonent
        /// </summary>
        /// <param name="AbonentID">Abonent ID</param>
        /// <returns></returns>
        public List<Issue> Load(int AbonentID)
        {
            List<Issue> Data = new List<Issue>();

            using (SqlConnection dc = TariscopeSettings.Connection.GetConnection())
            {
                Issues DAL = new Issues(dc);
                // The loop below runs two more queries per issue on the same open connection, so a
                // list of n issues costs 2n+1 round trips.
                Data = DAL.LoadIssuesForAbonent(AbonentID, false);
                foreach (Issue issue in Data)
                {
                    issue.MessagesCount = DAL.GetTotalMessages(issue.ID);
                    issue.AbonentUnreadMessagesCount = DAL.GetTotalUnreadMessagesForAbonent(issue.ID);
                }
            }
            // Sorting happens after the connection is closed and uses the numeric value of Status;
            // OrderBy is stable, so issues with equal status keep the order the data layer
            // returned.
            return Data.OrderBy(x => x.Status).ToList();
        }

        /// <summary>
        /// Loads archived issues for abonent
        /// </summary>
        /// <param name="AbonentID">Abonent ID</param>
        /// <returns></returns>
        public List<Issue> LoadArchive(int AbonentID)
        {
            List<Issue> Data = new List<Issue>();

            using (SqlConnection dc = TariscopeSettings.Connection.GetConnection())
            {
                Issues DAL = new Issues(dc);
                Data = DAL.LoadIssuesForAbonent_Archived(AbonentID);
                foreach (Issue issue in Data)
                {
                    issue.MessagesCount = DAL.GetTotalMessages(issue.ID);
                    issue.AbonentUnreadMessagesCount = DAL.GetTotalUnreadMessagesForAbonent(issue.ID);
                }
            }

            // Issues with the highest ID come first, so later-created issues appear at the top
            // when IDs grow with each insert.
            return Data.OrderByDescending(x => x.ID).ToList();
        }

        /// <summary>
        /// Loads issue types as dictionary
        /// </summary>
        /// <returns></returns>
        public Dictionary<int, string> LoadTypes()
        {
            using (SqlConnection dc = TariscopeSettings.Connection.GetConnection())
            {

                // ToDictionary runs inside the using block, so all types are read before the
                // connection is disposed; two types with the same ID would make it throw.
                return new Issues(dc).LoadIssueTypes().ToDictionary(x => x.ID, y => y.Name);
            }
        }

        /// <summary>
        /// Get issue chat
        /// </summary>
        /// <param name="AbonentID">Abonent ID</param>
        /// <param name="IssueID">Issue ID</param>
        /// <returns></returns>
        public IssueChatModel GetChat(int AbonentID, int IssueID)
        {
            IssueChatModel Data = new IssueChatModel();

            using (SqlConnection dc = TariscopeSettings.Connection.GetConnection())
            {
                Issues DAL = new Issues(dc);

                // Both the permission check and a non-zero ID are required; failing either, or a
                // missing issue just below, yields null rather than an empty model.
                if (DAL.AbonentHasPermision(AbonentID, IssueID) && IssueID != 0)
                {
                    Issue Issue = DAL.DetailsIssue(IssueID);
                    if (Issue == null) return null;
                    IssueType IssueType = DAL.DetailsIssueType(Issue.TypeID);
                    Data.IssueID = IssueID;
                    Data.IssueTypeName = IssueType.Name;
                    Data.Messages = DAL.LoadMessages(IssueID, -1);

                    // Any status outside the three known values is shown as the text "NaN".
                    switch (Issue.Status)
                    {
                        case IssueStatusEnum.Open:
                            Data.IssueStatus = Resource.IssueStatusOpen;
                            break;
                        case IssueStatusEnum.ClosedByAdmin:
                            Data.IssueStatus = Resource.IssueStatusClosedByAdmin;
                            break;
                        case IssueStatusEnum.ClosedByAbonent:
                            Data.IssueStatus = Resource.IssueStatusClosedByAbonent;
                            break;
                        default:
                            Data.IssueStatus = "NaN";
                            break;
                    }

                    Data.IssueStartDate = Issue.StartDate.ToString();
                    Data.IssueEndDate = Issue.EndDate.ToString();
                    // Every status other than Open counts as closed, which decides whether the
                    // closed message and reason below are filled.
                    Data.IsClosed = Issue.Status != IssueStatusEnum.Open;
                    Data.WithAttachment = IssueType.UseAttachments;
                    Data.AttachmentSize = IssueType.AttachmentSizeMB;
                    if (Data.IsClosed)
                    {
                        Data.ClosedMessage = (Issue.Status == IssueStatusEnum.ClosedByAbonent) ? Resource.IssueStatusClosedByAbonent : Resource.IssueStatusClosedByAdmin;
                        Data.ClosedReason = Issue.Result;
                    }

                    // With no messages, LastMessageID keeps its default value.
                    if (Data.Messages.Count > 0)
                    {
                        Data.LastMessageID = Data.Messages.Max(x => x.ID);
                    }

                    foreach (IssueMessage Message in Data.Messages)
                    {
                        // Only messages with an attachment ID get their attachment name and type
                        // filled in, at one lookup per such message.
                        if (Message.AttachmentID.HasValue)
                        {
                            IssueAttachment Attachment = DAL.GetAttachment(Message.AttachmentID.Value, false);
                            Message.AttachmentName = Attachment.AttachmentName;
                            Message.AttachmentType = Attachment.AttachmentType;
                        }
                    }

                    // Read dates are written after the model is built, so the returned messages
                    // still show a null AbonentReadDate for the ones marked here; the ID list is
                    // materialized before any update runs.
                    foreach (int ID in Data.Messages.Where(i => !i.AbonentReadDate.HasValue).Select(i => i.ID).ToList())
                    {
                        DAL.UpdateMessageReadedDate(ID /*MessageID*/, true /*AbonentMessage*/);
                    }
                }
                else
                {
                    return null;
                }
            }

            return Data;
        }

        /// <summary>
        /// Creates issue
        /// </summary>
        /// <param name="AbonentID">Abonent ID</param>
        /// <param name="IssueData">Issue data</param>
        /// <returns></returns>
        public int CreateIssue(int AbonentID, IssuesCreateModel IssueData)
        {
            using (SqlConnection dc = TariscopeSettings.Connection.GetConnection())
            {
                Issue IssueModel = new Issue()
                {
                    AbonentID = AbonentID,
                    StartDate = DateTime.Now,
                    TypeID = IssueData.IssueTypeID
                };

                Issues issues = Issues.Instance(dc);
                // Write below needs the ID returned here, so the issue row is inserted before the
                // attachment and the first message.
                int IssueID = issues.AddIssue(IssueModel);
                int? AttachmentID = null;

                // An attachment is taken only when the path is non-blank, resolves inside the temp
                // folder and the file exists; otherwise the issue gets its message with no
                // attachment.
                if (!string.IsNullOrWhiteSpace(IssueData.AttachmentPath) && IsInTempFolder(IssueData.AttachmentPath) && System.IO.File.Exists(IssueData.AttachmentPath))
                {
                    byte[] Buffer;
                    using (FileStream Stream = new FileStream(IssueData.AttachmentPath, FileMode.Open, FileAccess.Read))
                    {
                        Buffer = System.IO.File.ReadAllBytes(IssueData.AttachmentPath);
                        Stream.Read(Buffer, 0, Convert.ToInt32(Stream.Length));
                        Stream.Close();
                        // The temp file is deleted as soon as its bytes are in memory; the upload
                        // below works from Buffer alone.
                        System.IO.File.Delete(IssueData.AttachmentPath);
                    }

                    // Name and extension are stored apart: for a file "a1b2.pdf" the name is
                    // "a1b2" and the extension ".pdf", dot included.
                    AttachmentID = issues.UploadAttachment(Path.GetFileNameWithoutExtension(IssueData.AttachmentPath), Path.GetExtension(IssueData.AttachmentPath), Buffer);
                }

                issues.Write(AbonentID, IssueID, IssueData.Message, AttachmentID);

                return IssueID;
            }
        }

        /// <summary>
        /// Decides whether a path lies under TempPathManager's folder, so CreateIssue only reads
        /// and deletes files there.
        /// </summary>
        private static bool IsInTempFolder(string FilePath)
        {
            try
            {
                string Root = TempPathManager.GetTempPath();
                // An empty or unset root falls back to the current directory; GetFullPath on both
                // sides resolves ".." segments, so "tmp/../x" does not count as inside "tmp".
                string BaseFolder = Path.GetFullPath(string.IsNullOrEmpty(Root) ? "." : Root);
                // The trailing separator keeps a sibling folder sharing the prefix from matching:
                // with root "C:\Temp", the path "C:\Temp2\f.tmp" would otherwise pass.
                if (!BaseFolder.EndsWith(Path.DirectorySeparatorChar.ToString()) && !BaseFolder.EndsWith(Path.AltDirectorySeparatorChar.ToString()))
                    BaseFolder += Path.DirectorySeparatorChar;
                string FullPath = Path.GetFullPath(FilePath);
                // The prefix test ignores case.
                return FullPath.StartsWith(BaseFolder, StringComparison.OrdinalIgnoreCase);
            }
            catch (Exception)
            {
                // Any exception while resolving the paths, such as malformed path text, counts as
                // outside the folder.
                return false;
            }
        }
    }
}
