/*
 * Pairs a DAL Plane entity with a Guid ID, and GetBody returns Body unchanged.
 */
namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers
{
    public class Plan : WrapperBase, IGetBody<DAL.Plane>
    {
        public DAL.Plane Body { get; set; }

        public DAL.Plane GetBody()
        {
            return Body;
        }
    }
}
