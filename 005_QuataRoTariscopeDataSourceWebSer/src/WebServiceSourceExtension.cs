using System.Text;
using System.Xml;

namespace QuataRo.Tariscope.DataSource.WebServicesOXO
{
    /// <summary>
    /// The Web source XML extension class.
    /// </summary>
    public static class WebServiceSourceExtension
    {
        /// <summary>
        /// Beautifies the specified document.
        /// </summary>
        /// <param name="doc">The document.</param>
        /// <returns>
        /// The beautyfied XML string.
        /// </returns>
        public static string Beautify(this XmlDocument doc)
        {
            StringBuilder sb = new StringBuilder();
            XmlWriterSettings settings = new XmlWriterSettings
            {
                Indent = true,
                IndentChars = "  ",
                NewLineChars = "\r\n",
                NewLineHandling = NewLineHandling.Replace
            };
            using (XmlWriter writer = XmlWriter.Create(sb, settings))
            {
                doc.Save(writer);
            }

            // The extra "\n" makes each ticket end with a line break after the root element.
            return $"{sb.ToString()}\n";
        }
    }
}
