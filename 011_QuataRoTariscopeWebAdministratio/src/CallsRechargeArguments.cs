/*
 * Pairs a command string with a cancellation token, so one argument carries both.
 */
using System.Threading;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class CallsRechargeArguments
    {
        public string CMD { get; set; }
        public CancellationToken Token { get; set; }
    }
}
