/*
 * Delegate types for archive progress and archive completion events, each taking its own argument
 * model.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public delegate void ArchiveProgressEventHandler(object sender, ArchiveProgressEventArgsModel e);
    public delegate void ArchiveCompleteEventHandler(object sender, ArchiveCompleteEventArgsModel e);
}
