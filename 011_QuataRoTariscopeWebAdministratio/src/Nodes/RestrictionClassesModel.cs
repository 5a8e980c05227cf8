/*
 * One restriction class with its ID, name and element list, which the constructor starts empty so
 * elements can be appended directly.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models.Nodes
{
    public class RestrictionClassesModel
    {
        public int ID { get; set; }

        public string Name { get; set; }

        public List<RestrictionClassesElementModel> Elements { get; set; }

        public RestrictionClassesModel()
        {
            Elements = new List<RestrictionClassesElementModel>();
        }
    }
}
