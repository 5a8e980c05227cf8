/*
 * Pairs a DAL currency name entity with a Guid ID, and GetBody returns Body unchanged.
 */
namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers
{
    public class Currency : WrapperBase, IGetBody<DAL.CurrencyName>
    {
        public DAL.CurrencyName Body { get; set; }

        public DAL.CurrencyName GetBody()
        {
            return Body;
        }
    }
}
