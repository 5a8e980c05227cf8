/*
 * Finds widget classes by reflection once and keeps the sorted instances in a static cache shared
 * by all callers. Lookups by UID are served from that cache. LoadWidgets fills the cache on first
 * use and reuses it afterwards, and the lookup methods read through it. GetVersionWidget is the
 * exception: it builds a fixed model for the version widget.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Models;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Managers
{
    public static class WidgetFactory
    {
        private static List<WidgetBase> CachedWidgets;

        /// <summary>
        /// Returns the cached instance itself, or null when no widget has that UID. Changing the
        /// returned object changes what every later caller sees.
        /// </summary>
        public static WidgetBase GetWidgetData(string UID)
        {
            return LoadWidgets().FirstOrDefault(x => x.GetUID() == UID);
        }

        public static List<WidgetBase> LoadWidgets()
        {
            // An empty cache counts as unloaded, so if no widget types are found the assembly is
            // scanned again on every call.
            if (CachedWidgets == null || CachedWidgets.Count == 0)
            {
                List<WidgetBase> loaded = new();
                // Only concrete classes whose direct base type is named WidgetBase are picked up;
                // deeper subclasses and ResourceUsageWidget are skipped. Each must have a public
                // parameterless constructor or Activator throws.
                // The widgets are built into the server assembly, the one that holds WidgetBase.
                var widgets = typeof(WidgetBase).Assembly
                .GetExportedTypes().Where(x => !x.IsAbstract && x.IsClass && x.BaseType.Name == "WidgetBase" && x.Name != "ResourceUsageWidget")
                .Select(x => Activator.CreateInstance(x))
                .Select(x => (WidgetBase)x)
                .ToList();
                loaded.AddRange(widgets);
                // Sort uses WidgetBase's own comparison, and the cached list keeps that order.
                loaded.Sort();
                // The cache is assigned only after the list is complete.
                CachedWidgets = loaded;
            }
            return CachedWidgets;
        }

        public static List<WidgetBase> LoadWidgetsExceptService()
        {
            // Leaves out widgets flagged IsService. A new list is returned, but its items are
            // still the cached instances.
            return LoadWidgets().Where(item => item.IsService == false).ToList();
        }

        /// <summary>
        /// Builds a 1x1 tile at the top-left for every screen size, with ID 0 and owner TWA. The
        /// tile can be dragged but not removed.
        /// </summary>
        public static InstalledWidgetModel GetVersionWidget()
        {
            var size_dim = new DimensionModel() { Height = 1, Width = 1, Left = 0, Top = 0 };
            var widget = new Widgets.VersionWidget();
            return new InstalledWidgetModel()
            {
                ID = 0,
                Owner = "TWA",
                UID = widget.GetUID(),
                SizeXS = size_dim,
                SizeSM = size_dim,
                SizeMD = size_dim,
                SizeLG = size_dim,
                Draggable = true,
                Removable = false,
                Title = widget.Title,
            };
        }
    }
}
