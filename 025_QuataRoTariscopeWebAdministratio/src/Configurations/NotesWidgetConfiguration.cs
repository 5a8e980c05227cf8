/*
 * Notes widget settings; the default Note is an HTML h1 heading with class WidgetTitle that wraps
 * the localized Resource.InitNote text.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Interfaces;
using QuataRo.Tariscope.WebAdministration.Dashboard.Resources;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Configurations
{
    public class NotesWidgetConfiguration : IConfiguration
    {
        public string Note { get; set; } =
            "<h1 class='WidgetTitle'>" + Resource.InitNote + "</h1>";
    }
}
