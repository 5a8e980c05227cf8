/*
 * Maps enum members to display text through FieldValueAttribute and back. GetFieldValue reads the
 * attribute on a single member. GetValueFromFieldValue scans the fields of an enum type and
 * matches attribute text first, then member name. The attribute is the only link between the two
 * directions, so both sides must use the same text.
 */
using System;

namespace QuataRo.Tariscope.Parser
{
    /// <summary>
    /// Обертка для получения текстового значения по атрибуту Enum
    /// </summary>
    public static class EnumAttribute
    {
        /// <summary>
        /// Получить текстовое значение атрибута Enum
        /// </summary>
        public static string GetFieldValue(Enum value)
        {
            string output = null;
            // GetField finds only a named member, so the value must be exactly one declared
            // member; an undefined number gives no field and the next line throws.
            var field = value.GetType().GetField(value.ToString());

            var attrs = field.GetCustomAttributes(typeof(FieldValueAttribute), false) as FieldValueAttribute[];

            // A member without the attribute yields null, not its name.
            if (attrs.Length > 0)
                output = attrs[0].Value;

            return output;
        }

        /// <summary>
        /// Получить значение атрибута Enum по текстовому значению
        /// </summary>
        public static T GetValueFromFieldValue<T>(string value)
        {
            var type = typeof(T);
            if (!type.IsEnum) { throw new InvalidOperationException(); }

            // The first field in GetFields order wins. A field that has an attribute is matched
            // only by that text, never by its name; fields without one match by name.
            foreach (var field in type.GetFields())
            {
                FieldValueAttribute attribute = System.Attribute.GetCustomAttribute(field, typeof(FieldValueAttribute)) as FieldValueAttribute;

                if (attribute != null)
                {
                    if (attribute.Value == value)
                    {
                        return (T)field.GetValue(null);
                    }
                }
                else
                {
                    if (field.Name == value)
                    {
                        return (T)field.GetValue(null);
                    }
                }
            }

            // Any text that matches neither an attribute nor a name throws.
            throw new ArgumentException("Not found.", nameof(value));
        }
    }


    /// <summary>
    /// Атрибут для Enum
    /// </summary>
    public sealed class FieldValueAttribute : System.Attribute
    {
        public FieldValueAttribute(string value)
        {
            Value = value;
        }

        public string Value { get; private set; }
    }
}
