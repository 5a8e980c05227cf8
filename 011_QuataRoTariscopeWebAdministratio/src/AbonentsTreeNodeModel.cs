/*
 * Builds a recursive tree of groups in which each node holds its own abonents and its child nodes.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class AbonentsTreeNodeModel
    {
        /// <summary>
        /// Both lists start empty, so callers can add items without a null check. They become null
        /// only if null is assigned later.
        /// </summary>
        public AbonentsTreeNodeModel()
        {
            Abonents = new List<AbonentsNodeModel>();
            Children = new List<AbonentsTreeNodeModel>();
        }
        public int Id { get; set; }
        public string Name { get; set; }
        public List<AbonentsNodeModel> Abonents { get; set; }
        public List<AbonentsTreeNodeModel> Children { get; set; }
    }
}
