/*
 * Carries a batch of issue messages as one string, with its count, a closed flag and the last
 * message id.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class IssueMessagePackage
    {
        public string Messages { get; set; }
        public int MessagesCount { get; set; }
        public bool Closed { get; set; }

        public int LastMessageID { get; set; }
    }
}
