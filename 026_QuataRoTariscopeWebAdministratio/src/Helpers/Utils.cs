/*
 * Extension helpers that turn text into UTF-8 bytes, read an HTTP response body as one string, and
 * build a query string from a dictionary.
 */
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.TCX.Helpers
{
    public static class Utils
    {
        public static byte[] GetUTF8ByteArray(this string Data)
        {
            {
                return Encoding.UTF8.GetBytes(Data);
            }
        }
        public static string GetResponseData(this HttpWebResponse response)
        {
            using (StreamReader streamReader = new StreamReader(response.GetResponseStream()))
            {
                return streamReader.ReadToEnd();
            }
        }
        public static string GetParams(this Dictionary<string, object> dic)
        {
            List<string> l = new List<string>();
            foreach (var kk in dic)
            {
                // Keys and values go in without URL encoding, and a null value gives "key=". For
                // example, {a=1, b=x} yields "?a=1&b=x", and an empty dictionary yields "?".
                l.Add(string.Format("{0}={1}", kk.Key, kk.Value));
            }
            return "?" + string.Join("&", l);
        }
    }
}
