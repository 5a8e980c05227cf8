/*
 * Queue object with an Id, a name, a new-object flag and a list of selected and possible members.
 */
namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    public class ActiveObjectQueueMembersModel
    {
        public string Id { get; set; }

        public string _str { get; set; }

        public bool IsNew { get; set; }

        public TCXResponseValueModel Name { get; set; }

        public QueueMemebersListModel Members { get; set; }

        /// <summary>
        /// Creates the name and member list, so neither is null on a new instance.
        /// </summary>
        public ActiveObjectQueueMembersModel()
        {

            Name = new TCXResponseValueModel();
            Members = new QueueMemebersListModel();


        }
    }
}
