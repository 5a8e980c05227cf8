/*
 * Finds the default key file and turns a key file into RSA parameters.
 */
using System.IO;
using System.Reflection;
using System.Security.Cryptography;
using System.Xml.Serialization;
using System;

namespace QuataRo.Tariscope.WebAdministration.SimpleEncryption
{
  internal static class RSA
  {
    /// <summary>
    /// This is set once, when the type is initialized, to key.pbKey in the entry assembly's
    /// directory.
    /// </summary>
    internal static string KEY_PATH = Path.Combine(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location), "key.pbKey");

    internal static RSAParameters GetKeyRSA(string parameters)
    {
      // The file holds Base64 text whose decoded bytes are an XML-serialized RSAParameters.
      using (var ms = new MemoryStream(Convert.FromBase64String(File.ReadAllText(parameters))))
      {
        using (var sr = new StreamReader(ms))
        {
          var xs = new XmlSerializer(typeof(RSAParameters));
          return (RSAParameters)xs.Deserialize(sr);
        }
      }
    }
  }
}
