/*
 * Supplies the shared instance Default returns, wrapped by Synchronized for access from several
 * threads.
 */
namespace QuataRo.FlowCollector.Properties {
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
    }
}
