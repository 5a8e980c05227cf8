using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    /// <summary>
    /// A call record file waiting in an upload folder, as listed for import or transfer.
    /// </summary>
    public class CDRFileModel
    {
        public DateTime Date { get; set; }
        public string Name { get; set; }
        public string FullName { get; set; }
        public string Extension { get; set; }
        /// <summary>
        /// Size for display, in KB.
        /// </summary>
        public string Size { get; set; }
        /// <summary>
        /// Size in bytes.
        /// </summary>
        public long SizeB { get; set; }
    }
}
