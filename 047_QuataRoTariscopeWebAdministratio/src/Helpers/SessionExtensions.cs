/*
 * Stores typed values in the ASP.NET Core session by writing each one as a JSON string under its
 * key and reading it back with Newtonsoft.Json. Setters serialize with default settings. Each
 * getter returns a fixed default when the key is absent instead of throwing. A value should be
 * read with the getter that matches its setter, since what is stored is JSON text, not the raw
 * value.
 */
using System.Globalization;
using Microsoft.AspNetCore.Http;
using Newtonsoft.Json;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
    public static class SessionExtensions
    {
        public static void Set<T>(this ISession session, string key, T value) where T : class, new()
        {
            session.SetString(key, JsonConvert.SerializeObject(value));
        }

        /// <summary>
        /// A missing key returns null. Dates in the JSON are read with a format built from the
        /// current culture's short date and short time patterns, for example "M/d/yyyy h:mm tt"
        /// under en-US.
        /// </summary>
        public static T Get<T>(this ISession session, string key) where T : class, new()
        {
            var value = session.GetString(key);
            return value == null ? default(T) : JsonConvert.DeserializeObject<T>(value, new JsonSerializerSettings() { DateFormatString = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern + " " + CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern });
        }

        /// <summary>
        /// The string is stored JSON-quoted, so abc is saved as "abc" with the quotes, and reading
        /// it with plain GetString returns those quotes as well.
        /// </summary>
        public static void SetStringV(this ISession session, string key, string value)
        {
            session.SetString(key, JsonConvert.SerializeObject(value));
        }

        /// <summary>
        /// A missing key and a stored JSON null both yield an empty string, never null.
        /// </summary>
        public static string GetStringV(this ISession session, string key)
        {
            var value = session.GetString(key);
            return value == null ? "" : JsonConvert.DeserializeObject<string>(value) ?? "";
        }

        public static void SetInt(this ISession session, string key, int value)
        {
            session.SetString(key, JsonConvert.SerializeObject(value));
        }

        /// <summary>
        /// A missing key returns 0, the same result as a stored 0.
        /// </summary>
        public static int GetInt(this ISession session, string key)
        {
            var value = session.GetString(key);
            return value == null ? default(int) : JsonConvert.DeserializeObject<int>(value);
        }

        public static void SetLong(this ISession session, string key, long value)
        {
            session.SetString(key, JsonConvert.SerializeObject(value));
        }

        public static long GetLong(this ISession session, string key)
        {
            var value = session.GetString(key);
            return value == null ? default(long) : JsonConvert.DeserializeObject<long>(value);
        }
        public static void SetBool(this ISession session, string key, bool value)
        {
            session.SetString(key, JsonConvert.SerializeObject(value));
        }

        /// <summary>
        /// A missing key reads as false.
        /// </summary>
        public static bool GetBool(this ISession session, string key)
        {
            var value = session.GetString(key);
            return value != null && JsonConvert.DeserializeObject<bool>(value);
        }
        public static void SetLongArr(this ISession session, string key, long[] value)
        {
            session.SetString(key, JsonConvert.SerializeObject(value));
        }

        /// <summary>
        /// A missing key gives a new empty array, but a stored JSON null deserializes to null.
        /// </summary>
        public static long[] GetLongArr(this ISession session, string key)
        {
            var value = session.GetString(key);
            return value == null ? new long[0] : JsonConvert.DeserializeObject<long[]>(value);
        }
    }
}
