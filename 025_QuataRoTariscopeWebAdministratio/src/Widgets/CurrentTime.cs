/*
 * Declares a clock widget whose Update does no work, so its display depends only on its
 * configuration and view.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.Resources;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class CurrentTime : WidgetBase
    {
        public CurrentTime() : this(-1) { }

        public CurrentTime(int ID)
        {
            this.ID = ID;
            Version = "0.0.1";
            Author = "QuataRo";
            Name = Resource.CurrentTimeName;
            Title = Name;
            Description = Resource.CurrentTimeDesscription;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = true;
            IsService = false;
            HasUpdateAnimation = true;
            // Starting values are ViewType 0, TimeFormat 1 and seconds hidden. Since Update never
            // touches them, they drive the widget until something else changes the configuration.
            Configuration = new CurrentTimeConfiguration()
            {
                ViewType = 0,
                TimeFormat = 1,
                ShowSeconds = false
            };
        }

        public override string GetUID()
        {
            return "{3BCD37BF-4434-4850-8853-077AAB044B67}";
        }

        /// <summary>
        /// There is nothing to recompute on an update.
        /// </summary>
        public override void Update()
        {
        }
    }
}
