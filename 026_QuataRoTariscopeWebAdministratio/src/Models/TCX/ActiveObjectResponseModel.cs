/*
 * Wraps an ActiveObjectModel with an integer Id and creates the inner object up front.
 */
namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    public class ActiveObjectResponseModel
    {
        public int Id { get; set; }
        public ActiveObjectModel ActiveObject { get; set; }

        public ActiveObjectResponseModel()
        {

            ActiveObject = new ActiveObjectModel();
        }
    }
}
