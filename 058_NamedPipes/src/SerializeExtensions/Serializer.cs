/*
 * Extension methods that turn any object into UTF-8 XML through XmlSerializer, either as a string
 * or as a file, and read it back. The writers catch every exception and report failure by
 * returning false or an empty string. The readers let exceptions from file access or malformed XML
 * reach the caller.
 */
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace SerializeExtensions
{
  public static class Serializer
  {
    public static bool ToXMLFile<T>(this T toSerialize, string xmlFilename)
    {
      try
      {
        XmlSerializer xmlSerializer = new XmlSerializer(typeof (T));
        using (MemoryStream memoryStream = new MemoryStream())
        {
          XmlTextWriter textWriter = new XmlTextWriter(memoryStream, Encoding.UTF8);
          xmlSerializer.Serialize(textWriter, toSerialize);
          // Closing the writer flushes buffered XML into the memory stream before ToArray copies
          // it, and ToArray still works on a closed MemoryStream.
          textWriter.Close();
          // The file is written only after serialization succeeds, so a failed serialization
          // leaves any existing file unchanged.
          File.WriteAllBytes(xmlFilename, memoryStream.ToArray());
          return true;
        }
      }
      catch
      {
      }
      return false;
    }

    public static string ToXML<T>(this T toSerialize)
    {
      try
      {
        XmlSerializer xmlSerializer = new XmlSerializer(typeof (T));
        using (MemoryStream memoryStream = new MemoryStream())
        {
          XmlTextWriter textWriter = new XmlTextWriter(memoryStream, Encoding.UTF8);
          xmlSerializer.Serialize(textWriter, toSerialize);
          textWriter.Close();
          return Encoding.UTF8.GetString(memoryStream.ToArray());
        }
      }
      catch
      {
      }
      return string.Empty;
    }

    /// <summary>
    /// The target value is ignored and serves only to fix T through type inference. A new object is
    /// returned.
    /// </summary>
    public static T FromXML<T>(this T target, string xmlText)
    {
      T obj = default (T);
      XmlSerializer xmlSerializer = new XmlSerializer(typeof (T));
      using (MemoryStream memoryStream = new MemoryStream(Encoding.UTF8.GetBytes(xmlText)))
      {
        obj = (T) xmlSerializer.Deserialize(memoryStream);
      }
      return obj;
    }

    public static T FromXMLFile<T>(this T target, string xmlFilename)
    {
      T obj = default (T);
      XmlSerializer xmlSerializer = new XmlSerializer(typeof (T));
      using (MemoryStream memoryStream = new MemoryStream(File.ReadAllBytes(xmlFilename)))
      {
        obj = (T) xmlSerializer.Deserialize(memoryStream);
      }
      return obj;
    }
  }
}
