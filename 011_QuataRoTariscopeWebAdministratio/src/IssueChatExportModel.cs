/*
 * Holds one chat message, taken from the abonent text or, if that is blank, from the admin text.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class IssueChatExportModel
    {
        /// <summary>
        /// Whitespace-only abonent text such as "  " falls back to Admin and also makes IsAdmin
        /// true.
        /// </summary>
        public string GetText
        {
            get
            {
                if (!string.IsNullOrWhiteSpace(Abonent))
                {
                    return Abonent;
                }
                else
                {
                    return Admin;
                }
            }
        }
        public string Abonent { get; set; }
        public string Admin { get; set; }
        public bool IsAdmin => string.IsNullOrWhiteSpace(Abonent);
    }
}
