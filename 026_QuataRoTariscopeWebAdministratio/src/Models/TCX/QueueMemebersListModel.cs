/*
 * Queue member list: a type, the selected entries as strings, the possible members as objects, and
 * a translatable flag; both lists start empty.
 */
using System.Collections.Generic;


namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    public class QueueMemebersListModel
    {
		public string type { get; set; }

		public List<string> selected { get; set; }

		public List<QueueMemberModel> possibleValues { get; set; }

		public bool translatable { get; set; }


		public QueueMemebersListModel()
		{
			selected = new List<string>();
			possibleValues = new List<QueueMemberModel>();
		}

	}
}
