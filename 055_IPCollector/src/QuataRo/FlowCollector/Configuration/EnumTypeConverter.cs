/*
 * Maps enum values to display text and back: ConvertTo returns a member's description text or its
 * name, and ConvertFrom first looks for a member whose description equals the text, then lets the
 * base EnumConverter parse member names.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Reflection;

namespace QuataRo.FlowCollector.Configuration
{
    /// <summary>
    /// Shows enum members by their LocalizedDescription text, or by their name where a member has
    /// none, and reads them back from either.
    /// </summary>
    public class EnumTypeConverter : EnumConverter
    {
        public EnumTypeConverter(Type type) : base(type)
        {
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string) && value != null && EnumType.IsInstanceOfType(value))
            {
                // A value with no named member makes GetField return null, so GetDescription gives
                // null and the plain ToString text is used.
                return GetDescription(EnumType.GetField(value.ToString())) ?? value.ToString();
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            if (value is string text)
            {
                foreach (FieldInfo field in EnumType.GetFields(BindingFlags.Public | BindingFlags.Static))
                {
                    // The comparison is exact and case-sensitive; a member with an empty or
                    // missing description never matches here.
                    if (GetDescription(field) == text)
                        return field.GetValue(null);
                }
            }
            return base.ConvertFrom(context, culture, value);
        }

        private static string GetDescription(FieldInfo field)
        {
            string text = field == null ? null : field.GetCustomAttribute<DescriptionAttribute>()?.Description;
            return string.IsNullOrEmpty(text) ? null : text;
        }
    }
}
