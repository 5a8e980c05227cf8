/*
 * Delegate type for handlers that receive the sender and an AccountsSummaryEventArg.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public delegate void AccountsSummarEventHandler(object sender, AccountsSummaryEventArg e);
}
