/*
 * Shape of an object with an Id, a _str text and first name, last name and email held as typed
 * values.
 */
namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    public class ActiveObjectModel
    {
        public string Id { get; set; }

        public string _str { get; set; }

        public TCXResponseValueModel FirstName { get; set; }

        public TCXResponseValueModel LastName { get; set; }

        public TCXResponseValueModel Email { get; set; }

        /// <summary>
        /// Creates the three value holders, so a new instance never has them null.
        /// </summary>
        public ActiveObjectModel()
        {

            FirstName=new TCXResponseValueModel();
            LastName=new TCXResponseValueModel();
            Email = new TCXResponseValueModel();


        }
    }
}
