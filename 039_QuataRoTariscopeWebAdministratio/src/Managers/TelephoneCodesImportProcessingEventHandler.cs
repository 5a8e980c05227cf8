/*
 * Callback signature for the import engine's Processing event, given the current percent.
 */
namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Managers
{
    public delegate void TelephoneCodesImportProcessingEventHandler(TelephoneCodesImportProcessingEventArgs args);
}
