/*
 * Holds the application's version and release strings as mutable static fields.
 */
namespace QuataRo.Tariscope.WebAdministration.Settings
{
    public static class CurrentVersion
    {
        public static string Version = "4.7.2";
        public static string Release = "20260924";

    }
}
