using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    /// <summary>
    /// List of extensions from the OPR_DN_LIST request
    /// </summary>
    public class ExtensionListModel
    {
        /// <summary>
        /// List of extensions
        /// </summary>
        public List<ExtensionModel> list { get; set; }

        /// <summary>
        /// Starts with an empty list so callers need no null check when no extensions arrive.
        /// </summary>
        public ExtensionListModel()
        {
            list=new List<ExtensionModel>();
        }
    }
}
