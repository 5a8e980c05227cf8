/*
 * Resource-usage widget settings whose only flag, IsAdvance, is switched on by the constructor, so
 * a new instance starts with it true.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Interfaces;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Configurations
{
    public class ResourceUsageWidgetConfiguration : IConfiguration
    {
        public bool IsAdvance { get; set; }
        
        public ResourceUsageWidgetConfiguration()
        {
            this.IsAdvance = true; 
        }
    }
}
