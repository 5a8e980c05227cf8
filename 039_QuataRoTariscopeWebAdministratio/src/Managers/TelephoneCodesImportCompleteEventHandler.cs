/*
 * Callback signature for the import engine's Completed event, which carries the run's outcome.
 */
namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Managers
{
    public delegate void TelephoneCodesImportCompleteEventHandler(TelephoneCodesImportCompleteEventArgs args);
}
