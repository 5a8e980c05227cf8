/*
 * Declares a callback type that takes one ImportFromFileCompleteEventArgs and returns nothing.
 */
using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Managers
{
    public delegate void ImportFromFileCompleteEventHandler(ImportFromFileCompleteEventArgs args);
}
