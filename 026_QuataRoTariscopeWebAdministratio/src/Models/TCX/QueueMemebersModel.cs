/*
 * Pairs an integer Id with a queue members object that is created on construction.
 */
namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    public class QueueMemebersModel
    {
		public int Id { get; set; }

		public ActiveObjectQueueMembersModel ActiveObject { get; set; }

		public QueueMemebersModel()
		{



			ActiveObject = new ActiveObjectQueueMembersModel();
		}
	}



	
}
