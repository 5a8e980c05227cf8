// Small replacement of WSE 2.0 (Microsoft.Web.Services2, not in .NET 10): the SOAP client base
// class of a wsdl.exe generated proxy. Invoke sends a SOAP 1.1 document/literal call over HTTP
// with HttpClient and reads the reply; a DIME reply (WSE attachments) is split into the envelope
// and ResponseSoapContext.Attachments.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Reflection;
using System.Text;
using System.Web.Services.Protocols;
using System.Xml;
using System.Xml.Serialization;

namespace Microsoft.Web.Services2
{
    public class WebServicesClientProtocol : IDisposable
    {
        private const string SoapEnvelopeNamespace = "http://schemas.xmlsoap.org/soap/envelope/";
        private HttpClient _client;

        public string Url { get; set; }
        public bool PreAuthenticate { get; set; }
        /// <summary>
        /// Stored but never read in this stub, unlike the .NET Framework proxy, where it lets
        /// connections authenticated with NTLM be reused across calls.
        /// </summary>
        public bool UnsafeAuthenticatedConnectionSharing { get; set; }
        public bool UseDefaultCredentials { get; set; }
        public ICredentials Credentials { get; set; }
        /// <summary>Milliseconds, as in the .NET Framework proxies.</summary>
        public int Timeout { get; set; } = 100000;
        public SoapContext ResponseSoapContext { get; } = new SoapContext();

        /// <summary>
        /// Calls the proxy method named methodName (its SoapDocumentMethod attribute, parameter names
        /// and return type give the message) and returns its result as the only array item.
        /// </summary>
        protected object[] Invoke(string methodName, object[] parameters)
        {
            var method = GetType().GetMethods(BindingFlags.Public | BindingFlags.Instance)
                .First(m => m.Name == methodName && m.GetCustomAttribute<SoapDocumentMethodAttribute>() != null);
            var soap = method.GetCustomAttribute<SoapDocumentMethodAttribute>();

            var request = BuildRequest(method, soap, parameters);
            using (var message = new HttpRequestMessage(HttpMethod.Post, Url))
            {
                message.Content = new ByteArrayContent(request);
                message.Content.Headers.ContentType = new MediaTypeHeaderValue("text/xml") { CharSet = "utf-8" };
                message.Headers.TryAddWithoutValidation("SOAPAction", "\"" + soap.Action + "\"");
                // With PreAuthenticate set, a Basic header is built from Credentials and sent on
                // the very first request, and no other scheme is answered. The .NET Framework
                // proxy sends credentials up front only after a first successful authentication to
                // that URI.
                var credential = Credentials?.GetCredential(new Uri(Url), "Basic");
                if (credential != null && PreAuthenticate)
                {
                    var token = Convert.ToBase64String(Encoding.UTF8.GetBytes(credential.UserName + ":" + credential.Password));
                    message.Headers.Authorization = new AuthenticationHeaderValue("Basic", token);
                }

                using (var response = GetClient().SendAsync(message).GetAwaiter().GetResult())
                {
                    var body = response.Content.ReadAsByteArrayAsync().GetAwaiter().GetResult();
                    var mediaType = response.Content.Headers.ContentType?.MediaType ?? string.Empty;
                    byte[] envelope = body;
                    ResponseSoapContext.Attachments.Clear();
                    if (mediaType.Equals("application/dime", StringComparison.OrdinalIgnoreCase))
                    {
                        var records = Dime.Read(body);
                        envelope = records[0];
                        foreach (var attachment in records.Skip(1))
                            ResponseSoapContext.Attachments.Add(new Attachment(new MemoryStream(attachment)));
                    }
                    // Only the return value comes back, as the single item. Out and ref parameter
                    // values are dropped, whereas SoapHttpClientProtocol returns the return value
                    // followed by them.
                    return new[] { ReadResponse(method, envelope, response) };
                }
            }
        }

        private HttpClient GetClient()
        {
            // UseDefaultCredentials, Credentials, PreAuthenticate and Timeout are read only when
            // the client is first built, so later changes have no effect until Dispose clears it.
            // The .NET Framework proxy reads them on every call.
            if (_client == null)
            {
                var handler = new HttpClientHandler { UseDefaultCredentials = UseDefaultCredentials };
                if (!PreAuthenticate && Credentials != null) handler.Credentials = Credentials;
                _client = new HttpClient(handler) { Timeout = TimeSpan.FromMilliseconds(Timeout) };
            }
            return _client;
        }

        private static byte[] BuildRequest(MethodInfo method, SoapDocumentMethodAttribute soap, object[] parameters)
        {
            var settings = new XmlWriterSettings { Encoding = new UTF8Encoding(false), OmitXmlDeclaration = false };
            using (var ms = new MemoryStream())
            {
                using (var writer = XmlWriter.Create(ms, settings))
                {
                    writer.WriteStartElement("soap", "Envelope", SoapEnvelopeNamespace);
                    writer.WriteAttributeString("xmlns", "xsi", null, "http://www.w3.org/2001/XMLSchema-instance");
                    writer.WriteAttributeString("xmlns", "xsd", null, "http://www.w3.org/2001/XMLSchema");
                    writer.WriteStartElement("soap", "Body", SoapEnvelopeNamespace);
                    // The attribute's Use is never read, so every call is written as literal XML
                    // even where SOAP encoding is asked for, which the .NET Framework proxy
                    // supports.
                    bool wrapped = soap.ParameterStyle != SoapParameterStyle.Bare;
                    if (wrapped) writer.WriteStartElement(soap.RequestElementName ?? method.Name, soap.RequestNamespace);
                    var infos = method.GetParameters();
                    for (int i = 0; i < infos.Length; i++)
                    {
                        var element = infos[i].GetCustomAttribute<XmlElementAttribute>();
                        var ns = element != null && element.Form == System.Xml.Schema.XmlSchemaForm.Unqualified ? string.Empty : soap.RequestNamespace;
                        var root = new XmlRootAttribute(element?.ElementName ?? infos[i].Name) { Namespace = ns, IsNullable = element?.IsNullable ?? false };
                        var serializer = new XmlSerializer(infos[i].ParameterType, root);
                        var names = new XmlSerializerNamespaces();
                        names.Add(string.Empty, string.Empty);
                        serializer.Serialize(writer, parameters[i], names);
                    }
                    if (wrapped) writer.WriteEndElement();
                    writer.WriteEndElement();
                    writer.WriteEndElement();
                }
                return ms.ToArray();
            }
        }

        private static object ReadResponse(MethodInfo method, byte[] envelope, HttpResponseMessage response)
        {
            var doc = new XmlDocument();
            try
            {
                doc.Load(new MemoryStream(envelope));
            }
            catch (XmlException)
            {
                response.EnsureSuccessStatusCode();
                throw;
            }
            var manager = new XmlNamespaceManager(doc.NameTable);
            manager.AddNamespace("soap", SoapEnvelopeNamespace);
            var fault = doc.SelectSingleNode("/soap:Envelope/soap:Body/soap:Fault", manager);
            // A fault becomes an InvalidOperationException carrying only the fault text, not the
            // SoapException with code and detail that the .NET Framework proxy throws.
            if (fault != null)
                throw new InvalidOperationException("SOAP fault: " + (fault.SelectSingleNode("faultstring")?.InnerText ?? fault.InnerText));
            response.EnsureSuccessStatusCode();

            var body = doc.SelectSingleNode("/soap:Envelope/soap:Body", manager);
            var wrapper = body?.ChildNodes.OfType<XmlElement>().FirstOrDefault();
            var result = wrapper?.ChildNodes.OfType<XmlElement>().FirstOrDefault();
            if (result == null || method.ReturnType == typeof(void)) return null;
            var serializer = new XmlSerializer(method.ReturnType, new XmlRootAttribute(result.LocalName) { Namespace = result.NamespaceURI, IsNullable = true });
            using (var reader = new XmlNodeReader(result))
            {
                return serializer.Deserialize(reader);
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                _client?.Dispose();
                _client = null;
            }
        }
    }

    /// <summary>The attachments of the last response.</summary>
    public class SoapContext
    {
        public AttachmentCollection Attachments { get; } = new AttachmentCollection();
    }

    public class AttachmentCollection : List<Attachment>
    {
    }

    public class Attachment
    {
        public Attachment(Stream stream)
        {
            Stream = stream;
        }

        public Stream Stream { get; }
    }

    /// <summary>Reads a DIME message (the binary framing that WSE uses for attachments).</summary>
    internal static class Dime
    {
        public static List<byte[]> Read(byte[] data)
        {
            var records = new List<byte[]>();
            var chunk = new MemoryStream();
            int pos = 0;
            while (pos + 12 <= data.Length)
            {
                bool messageEnd = (data[pos] & 0x02) != 0;
                bool chunked = (data[pos] & 0x01) != 0;
                int optionsLength = (data[pos + 2] << 8) | data[pos + 3];
                int idLength = (data[pos + 4] << 8) | data[pos + 5];
                int typeLength = (data[pos + 6] << 8) | data[pos + 7];
                int dataLength = (data[pos + 8] << 24) | (data[pos + 9] << 16) | (data[pos + 10] << 8) | data[pos + 11];
                pos += 12 + Pad(optionsLength) + Pad(idLength) + Pad(typeLength);
                chunk.Write(data, pos, dataLength);
                pos += Pad(dataLength);
                if (!chunked)
                {
                    records.Add(chunk.ToArray());
                    chunk = new MemoryStream();
                }
                if (messageEnd) break;
            }
            return records;
        }

        private static int Pad(int length) => (length + 3) & ~3;
    }
}
