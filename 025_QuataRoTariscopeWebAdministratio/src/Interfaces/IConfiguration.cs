namespace QuataRo.Tariscope.WebAdministration.Dashboard.Interfaces
{
    /// <summary>
    /// The settings of one installed widget; each configurable widget has its own class, which
    /// WidgetsManager reads and stores by the widget's UID.
    /// </summary>
    public interface IConfiguration
    {
    }
}
