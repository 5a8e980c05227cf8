/*
 * Pairs a DAL category entity with a Guid ID, and GetBody returns Body unchanged.
 */
namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers
{
    public class Category : WrapperBase, IGetBody<DAL.Category>
    {
        public DAL.Category Body { get; set; }

        public DAL.Category GetBody()
        {
            return Body;
        }
    }
}
