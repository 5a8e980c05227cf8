// Stand-in for the local report of the ReportViewer renderer (Microsoft.Reporting.NETCore), which is
// not served. It reads the parameters a report definition (RDL) declares and takes the parameter
// values and data sources it is given, but renders nothing real: Render returns an empty placeholder
// document of the requested format (a blank one-page PDF, an empty HTML page, or no bytes for the
// other formats). Only the members the reporting library calls.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace Microsoft.Reporting.NETCore
{
    /// <summary>A named data table that feeds a data set of the report.</summary>
    public class ReportDataSource
    {
        public ReportDataSource(string name, DataTable value)
        {
            Name = name;
            Value = value;
        }

        public string Name { get; set; }

        public object Value { get; set; }
    }

    public class ReportDataSourceCollection : Collection<ReportDataSource>
    {
    }

    public class LocalReport
    {
        private readonly Dictionary<string, IList<string>> values = new Dictionary<string, IList<string>>(StringComparer.OrdinalIgnoreCase);

        /// <summary>Path of the report definition (RDL) file.</summary>
        public string ReportPath { get; set; }

        public ReportDataSourceCollection DataSources { get; } = new ReportDataSourceCollection();

        /// <summary>Sets the values of declared parameters; a name the report does not declare throws.</summary>
        public void SetParameters(IEnumerable<ReportParameter> parameters)
        {
            var declared = GetParameters();
            foreach (var p in parameters)
            {
                if (declared[p.Name] == null)
                    throw new ArgumentException("The report has no parameter named '" + p.Name + "'.");
                values[p.Name] = p.Values.ToList();
            }
        }

        /// <summary>The parameters the definition declares: set values, else their default values.</summary>
        public ReportParameterInfoCollection GetParameters()
        {
            var list = new List<ReportParameterInfo>();
            var root = XDocument.Load(ReportPath).Root;
            XNamespace ns = root.Name.Namespace;

            foreach (var p in root.Descendants(ns + "ReportParameter"))
            {
                string name = (string)p.Attribute("Name");
                Enum.TryParse((string)p.Element(ns + "DataType") ?? "String", true, out ParameterDataType type);

                if (!values.TryGetValue(name, out var current))
                    current = p.Element(ns + "DefaultValue")?.Descendants(ns + "Value").Select(x => x.Value).ToList() ?? new List<string>();

                list.Add(new ReportParameterInfo(name, type, current));
            }

            return new ReportParameterInfoCollection(list);
        }

        /// <summary>An empty placeholder document of the format; deviceInfo is not read.</summary>
        public byte[] Render(string format, string deviceInfo)
        {
            switch ((format ?? string.Empty).ToUpperInvariant())
            {
                case "PDF":
                    return BlankPdf();
                case "HTML5":
                case "HTML4.0":
                case "MHTML":
                    return Encoding.UTF8.GetBytes("<!DOCTYPE html><html><head><meta charset=\"utf-8\"></head><body></body></html>");
                case "EXCEL":
                case "EXCELOPENXML":
                case "WORD":
                case "WORDOPENXML":
                case "IMAGE":
                    return Array.Empty<byte>();
                default:
                    throw new ArgumentException("Unknown render format: " + format);
            }
        }

        private static byte[] BlankPdf()
        {
            string[] objects =
            {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] >>"
            };

            var sb = new StringBuilder("%PDF-1.4\n");
            var offsets = new List<int>();
            for (int i = 0; i < objects.Length; i++)
            {
                offsets.Add(sb.Length);
                sb.Append(i + 1).Append(" 0 obj\n").Append(objects[i]).Append("\nendobj\n");
            }

            int xref = sb.Length;
            sb.Append("xref\n0 ").Append(objects.Length + 1).Append("\n0000000000 65535 f \n");
            foreach (int offset in offsets)
                sb.Append(offset.ToString("D10", CultureInfo.InvariantCulture)).Append(" 00000 n \n");
            sb.Append("trailer\n<< /Size ").Append(objects.Length + 1).Append(" /Root 1 0 R >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");

            return Encoding.ASCII.GetBytes(sb.ToString());
        }
    }
}
