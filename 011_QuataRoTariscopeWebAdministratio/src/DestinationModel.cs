/*
 * Describes a call destination with its code, category, coordinates, validity dates, rate, parent,
 * provider and the flags used for loading its children.
 */
using QuataRo.Tariscope.DAL;
using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class DestinationModel
    {
        public int ID { get; set; }
        public string Description { get; set; }
        public string Code { get; set; }
        public int CategoryID { get; set; }
        public CallType CallType { get; set; }
        public double Latitude { get; set; }
        public double Longitude { get; set; }
        public string ExtendedInfo { get; set; }
        /// <summary>
        /// These setters are write-only. Any text that DateTime.Parse rejects, including null,
        /// leaves the date null instead of throwing, and parsing follows the current culture.
        /// </summary>
        public string FromDateStr { set { try { FromDate = DateTime.Parse(value); } catch { FromDate = null; } } }
        public string ToDateStr { set { try { ToDate = DateTime.Parse(value); } catch { ToDate = null; } } }
        public DateTime? FromDate { get; set; }
        public DateTime? ToDate { get; set; }
        public int RateID { get; set; }
        public int ParentID { get; set; }
        public double Distance { get; set; }
        public int ProviderID { get; set; }

        public bool HasChildren { get; set; }
        public bool ChildrenLoaded { get; set; }
        /// <summary>
        /// Returns an empty string rather than null when there is no description.
        /// </summary>
        public override string ToString()
        {
            return Description ?? "";
        }
    }
}
