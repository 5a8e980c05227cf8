/*
 * Bundles the lists of PBXs, planes and ranges; each list stays null until assigned.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class DnsAuxiliary
    {
        public List<PBXModel> PBXs { get; set; }
        public List<QuataRo.Tariscope.DAL.Plane> Planes { get; set; }
        public List<QuataRo.Tariscope.DAL.DNRange> Ranges { get; set; }
    }
}
