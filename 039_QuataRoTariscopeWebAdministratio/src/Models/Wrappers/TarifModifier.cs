/*
 * Pairs a DAL tariff modifier entity with a Guid ID, and GetBody returns Body unchanged.
 */
namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers
{
    public class TarifModifier : WrapperBase, IGetBody<DAL.TarifModifier>
    {
        public DAL.TarifModifier Body { get; set; }

        public DAL.TarifModifier GetBody()
        {
            return Body;
        }
    }
}
