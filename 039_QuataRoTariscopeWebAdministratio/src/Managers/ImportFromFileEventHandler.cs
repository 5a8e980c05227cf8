/*
 * Declares a callback type that takes a single ImportFromFileEventArg and returns nothing.
 */
namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Managers
{
    public delegate void ImportFromFileEventHandler(ImportFromFileEventArg arg);
}
