using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Observer.Scripting.Models
{
    /// <summary>
    /// Handed to the department-restriction script: the department's credit and the requested
    /// action. The script writes its outcome to Result.
    /// </summary>
    public class DepartmentLimitingActionParameters
    {
        public int DepartmentId { get; set; }

        public int PbxId { get; set; }

        public AbonentCredit Credit { get; set; }

        public RestrictStatus ActionType { get; set; }

        public MediationActionResult Result { get; set; }
    }
}
