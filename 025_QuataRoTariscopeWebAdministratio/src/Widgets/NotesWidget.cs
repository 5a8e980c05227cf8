/*
 * Declares a removable, configurable dashboard widget with a fixed UID. Its Update has no work to
 * do, so its state is only what the base class and its NotesWidgetConfiguration instance hold.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using System;
using System.Xml.Serialization;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class NotesWidget : WidgetBase
    {
        public NotesWidget() : this(-1) { }

        public NotesWidget(int ID)
        {
            this.ID = ID;
            Version = "0.0.1";
            Author = "QuataRo";
            Name = Resources.Resource.NotesWidgetName;
            Title = Name;
            Description = Resources.Resource.NotesWidgetDescriptiopn;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = true;
            IsService = false;
            HasUpdateAnimation = true;
            Configuration = new NotesWidgetConfiguration { };
        }

        public override string GetUID()
        {
            return "{D699DD77-0145-4749-BF14-CC786D5D2D28}";
        }

        /// <summary>
        /// Left empty: nothing is fetched or computed between refreshes.
        /// </summary>
        public override void Update()
        {

        }
    }
}
