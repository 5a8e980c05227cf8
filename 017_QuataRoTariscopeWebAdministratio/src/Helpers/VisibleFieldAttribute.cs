/*
 * Marker placed on fields; the input models pick exactly the public fields that carry it when they
 * build CSV headers and rows.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Helpers
{
    [AttributeUsage(AttributeTargets.Field, Inherited = false)]
    public class VisibleFieldAttribute : Attribute
    {
        public VisibleFieldAttribute()
        {
        }
    }
}
