/*
 * Abstract base for dashboard widgets. It holds a widget's descriptive text, behaviour flags, its
 * IConfiguration settings object, its database ID and two protected service slots. Subclasses must
 * supply GetUID and Update. The license service and the observer manager reach a subclass only
 * through the virtual Setup methods, which do nothing here, so a subclass that needs either one
 * must override the method and store the argument itself.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Interfaces;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Managers;

using System;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Base
{
    public abstract class WidgetBase : IComparable
    {
        /// <summary>
        /// Returns unique widget description
        /// </summary>
        public abstract string GetUID();

        public abstract void Update();

        /// <summary>
        /// WidgetInstalled.ID in SQL Server Database
        /// </summary>
        public int ID { get; set; }

        /// <summary>
        /// Title of the Widget
        /// </summary>
        public string Title { get; set; }

        public string Version { get; set; }

        public string Author { get; set; }

        public string Name { get; set; }

        public string Description { get; set; }

        public bool IsStatic { get; set; }

        public bool IsRemovable { get; set; }

        public bool IsService { get; set; }

        public bool HasConfiguration { get; set; }

        public string Type { get; set; }

        public IConfiguration Configuration { get; set; }


        public bool IsAlwaysAutoRefresh { get; set; }

        public bool HasUpdateAnimation { get; set; }

        protected LicenseService License { get; set; }

        protected ObserverServerManager ObserversManager { get; set; }

        /// <summary>
        /// Orders widgets by Name using string.CompareTo, which is culture-sensitive; the argument
        /// is cast with as, so it is expected to be a WidgetBase.
        /// </summary>
        public int CompareTo(object obj)
        {
            return this.Name.CompareTo((obj as WidgetBase).Name);
        }

        public virtual void SetupLicenseService(LicenseService License)
        { 
        }

        public virtual void SetupObserversManager(ObserverServerManager ObserversManager)
        { 
        }
    }
}
