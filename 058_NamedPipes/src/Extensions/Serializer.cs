namespace QuataRo.Shared.Extensions
{
  /// <summary>
  /// XML serializer extensions under the names the QuataRo.Shared parts call; the work is done by
  /// SerializeExtensions.Serializer.
  /// </summary>
  public static class Serializer
  {
    /// <summary>Returns false on any error.</summary>
    public static bool ToXmlFile<T>(this T toSerialize, string xmlFilename) => SerializeExtensions.Serializer.ToXMLFile(toSerialize, xmlFilename);

    /// <summary>Returns an empty string on any error.</summary>
    public static string ToXml<T>(this T toSerialize) => SerializeExtensions.Serializer.ToXML(toSerialize);

    /// <summary>target only picks the type; malformed XML throws.</summary>
    public static T FromXml<T>(this T target, string xmlText) => SerializeExtensions.Serializer.FromXML(target, xmlText);

    /// <summary>For a target typed as object: T is given by the caller.</summary>
    public static T FromXml<T>(this object target, string xmlText) => SerializeExtensions.Serializer.FromXML(default(T), xmlText);

    public static T FromXmlFile<T>(this T target, string xmlFilename) => SerializeExtensions.Serializer.FromXMLFile(target, xmlFilename);

    /// <summary>A copy that shares no object with the original, made by an XML round trip.</summary>
    public static T DeepClone<T>(this T original) => SerializeExtensions.Serializer.FromXML(default(T), SerializeExtensions.Serializer.ToXML(original));

    /// <summary>Cookies don't round-trip through XML: each one is copied by its fields.</summary>
    public static System.Net.CookieCollection DeepClone(this System.Net.CookieCollection original)
    {
      var copy = new System.Net.CookieCollection();
      foreach (System.Net.Cookie c in original)
        copy.Add(new System.Net.Cookie(c.Name, c.Value, c.Path, c.Domain) { Expires = c.Expires, Secure = c.Secure, HttpOnly = c.HttpOnly });
      return copy;
    }
  }
}
