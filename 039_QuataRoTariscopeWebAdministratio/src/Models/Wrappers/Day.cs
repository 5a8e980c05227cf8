/*
 * Pairs a DAL date modifier entity with a Guid ID, and GetBody returns Body unchanged.
 */
namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers
{
    public class Day : WrapperBase, IGetBody<DAL.DateModifier>
    {
        public DAL.DateModifier Body { get; set; }

        public DAL.DateModifier GetBody()
        {
            return Body;
        }
    }
}
