/*
 * Pairs a DAL tariff stage entity with a Guid ID, and GetBody returns Body unchanged.
 */
namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers
{
    public class TarifStage : WrapperBase, IGetBody<DAL.TarifStage>
    {
        public DAL.TarifStage Body { get; set; }

        public DAL.TarifStage GetBody()
        {
            return Body;
        }
    }
}
