using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Observer.Scripting.Models
{
    /// <summary>
    /// Handed to the set-COS script of a subscriber: the class of service to set and the requested
    /// action. The script writes its outcome to Result.
    /// </summary>
    public class SubscriberLimitingActionParameters
    {
        public string CosValue { get; set; }

        public Abonent Abonent { get; set; }

        public int PbxId { get; set; }

        public AbonentCredit Credit { get; set; }

        public RestrictStatus ActionType { get; set; }

        public MediationActionResult Result { get; set; }
    }
}
