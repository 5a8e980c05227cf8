// Plain stand-in for the ReportViewer WinForms control (Microsoft.Reporting.WinForms, not served by
// NuGet; it is a report renderer). It reads what a report file declares (its parameters and data
// set names), keeps the data sources the host hands it, and shows the first data source as a plain
// table. It lays out no report and renders no export format.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

namespace Microsoft.Reporting.WinForms
{
    /// <summary>
    /// Parameter and data-set names are read from the report definition by element local name, and
    /// the file at ReportPath is loaded again on every GetParameters or GetDataSourceNames call.
    /// Values given through SetParameters take the place of the declared defaults in later calls.
    /// The viewer control only binds its grid to the first data source when RefreshReport runs.
    /// Reset swaps in a new LocalReport, so parameter values and data sources set before it are
    /// dropped.
    /// </summary>
    public enum ProcessingMode { Local, Remote }

    /// <summary>Texts of the viewer's toolbar and prompts.</summary>
    public interface IReportViewerMessages
    {
        string BackButtonToolTip { get; }
        string BackMenuItemText { get; }
        string ChangeCredentialsText { get; }
        string CurrentPageTextBoxToolTip { get; }
        string DocumentMapButtonToolTip { get; }
        string DocumentMapMenuItemText { get; }
        string ExportButtonToolTip { get; }
        string ExportMenuItemText { get; }
        string FalseValueText { get; }
        string FindButtonText { get; }
        string FindButtonToolTip { get; }
        string FindNextButtonText { get; }
        string FindNextButtonToolTip { get; }
        string FirstPageButtonToolTip { get; }
        string LastPageButtonToolTip { get; }
        string NextPageButtonToolTip { get; }
        string NoMoreMatches { get; }
        string NullCheckBoxText { get; }
        string NullCheckBoxToolTip { get; }
        string NullValueText { get; }
        string PageOf { get; }
        string PageSetupButtonToolTip { get; }
        string PageSetupMenuItemText { get; }
        string ParameterAreaButtonToolTip { get; }
        string PasswordPrompt { get; }
        string PreviousPageButtonToolTip { get; }
        string PrintButtonToolTip { get; }
        string PrintLayoutButtonToolTip { get; }
        string PrintLayoutMenuItemText { get; }
        string PrintMenuItemText { get; }
        string ProgressText { get; }
        string RefreshButtonToolTip { get; }
        string RefreshMenuItemText { get; }
        string SearchTextBoxToolTip { get; }
        string SelectAValue { get; }
        string SelectAll { get; }
        string StopButtonToolTip { get; }
        string StopMenuItemText { get; }
        string TextNotFound { get; }
        string TotalPagesToolTip { get; }
        string TrueValueText { get; }
        string UserNamePrompt { get; }
        string ViewReportButtonText { get; }
        string ViewReportButtonToolTip { get; }
        string ZoomControlToolTip { get; }
        string ZoomMenuItemText { get; }
        string ZoomToPageWidth { get; }
        string ZoomToWholePage { get; }
    }

    /// <summary>A parameter as the report declares it, with its current values.</summary>
    public class ReportParameterInfo
    {
        internal ReportParameterInfo(string name, string prompt, string dataType, IList<string> values)
        {
            Name = name;
            Prompt = prompt;
            DataType = dataType;
            Values = values;
        }

        public string Name { get; private set; }
        public string Prompt { get; private set; }
        public string DataType { get; private set; }
        public IList<string> Values { get; private set; }
    }

    public class ReportParameterInfoCollection : ReadOnlyCollection<ReportParameterInfo>
    {
        internal ReportParameterInfoCollection(IList<ReportParameterInfo> list) : base(list)
        {
        }

        public ReportParameterInfo this[string name]
        {
            get { return this.FirstOrDefault(p => p.Name == name); }
        }
    }

    /// <summary>A value given to a report parameter.</summary>
    public class ReportParameter
    {
        public ReportParameter()
        {
            Values = new StringCollection();
        }

        public ReportParameter(string name) : this()
        {
            Name = name;
        }

        public ReportParameter(string name, string value) : this(name)
        {
            Values.Add(value);
        }

        public string Name { get; set; }
        public StringCollection Values { get; private set; }
    }

    /// <summary>Named data handed to a report.</summary>
    public class ReportDataSource
    {
        public ReportDataSource(string name, DataTable dataSourceValue)
        {
            Name = name;
            Value = dataSourceValue;
        }

        public string Name { get; set; }
        public object Value { get; set; }
    }

    public class ReportDataSourceCollection : Collection<ReportDataSource>
    {
    }

    public class Warning
    {
        public string Message { get; set; }
    }

    public class RenderingExtension
    {
        public string Name { get; internal set; }
    }

    public abstract class Report
    {
        public abstract ReportParameterInfoCollection GetParameters();
    }

    public class SubreportProcessingEventArgs : EventArgs
    {
        public SubreportProcessingEventArgs(string reportPath, IList<string> dataSourceNames, ReportParameterInfoCollection parameters)
        {
            ReportPath = reportPath;
            DataSourceNames = dataSourceNames;
            Parameters = parameters;
            DataSources = new ReportDataSourceCollection();
        }

        public string ReportPath { get; private set; }
        public IList<string> DataSourceNames { get; private set; }
        public ReportParameterInfoCollection Parameters { get; private set; }
        public ReportDataSourceCollection DataSources { get; private set; }
    }

    public delegate void SubreportProcessingEventHandler(object sender, SubreportProcessingEventArgs e);

    public class DrillthroughEventArgs : EventArgs
    {
        public DrillthroughEventArgs(string reportPath, Report report)
        {
            ReportPath = reportPath;
            Report = report;
        }

        public string ReportPath { get; private set; }
        public Report Report { get; private set; }
        public bool Cancel { get; set; }
    }

    public delegate void DrillthroughEventHandler(object sender, DrillthroughEventArgs e);

    /// <summary>A report file processed on this machine.</summary>
    public class LocalReport : Report
    {
        private readonly Dictionary<string, IList<string>> _values = new Dictionary<string, IList<string>>();

        public LocalReport()
        {
            DataSources = new ReportDataSourceCollection();
        }

        /// <summary>
        /// SubreportProcessing is never raised in this stub, unlike the library, which raises it
        /// for each subreport so the host can supply that subreport's data.
        /// </summary>
        public event SubreportProcessingEventHandler SubreportProcessing;

        public bool EnableExternalImages { get; set; }
        public bool EnableHyperlinks { get; set; }
        public string ReportPath { get; set; }
        public ReportDataSourceCollection DataSources { get; private set; }

        private XElement Definition()
        {
            return XDocument.Load(ReportPath).Root;
        }

        /// <summary>The parameters the report declares, with the values set or their defaults.</summary>
        public override ReportParameterInfoCollection GetParameters()
        {
            List<ReportParameterInfo> list = new List<ReportParameterInfo>();
            foreach (XElement p in Definition().Descendants().Where(e => e.Name.LocalName == "ReportParameter"))
            {
                string name = (string)p.Attribute("Name");
                string prompt = p.Elements().Where(e => e.Name.LocalName == "Prompt").Select(e => e.Value).FirstOrDefault() ?? name;
                string type = p.Elements().Where(e => e.Name.LocalName == "DataType").Select(e => e.Value).FirstOrDefault() ?? "String";
                IList<string> values;
                if (!_values.TryGetValue(name, out values))
                    values = p.Descendants().Where(e => e.Name.LocalName == "Value" && e.Parent.Name.LocalName == "Values"
                                                        && e.Parent.Parent.Name.LocalName == "DefaultValue")
                              .Select(e => e.Value).ToList();
                list.Add(new ReportParameterInfo(name, prompt, type, values.ToList()));
            }
            return new ReportParameterInfoCollection(list);
        }

        public void SetParameters(IEnumerable<ReportParameter> parameters)
        {
            foreach (ReportParameter p in parameters)
                _values[p.Name] = p.Values.Cast<string>().ToList();
        }

        public void SetParameters(ReportParameter parameter)
        {
            SetParameters(new[] { parameter });
        }

        /// <summary>The names of the data sets the report declares.</summary>
        public IList<string> GetDataSourceNames()
        {
            return Definition().Descendants().Where(e => e.Name.LocalName == "DataSet")
                               .Select(e => (string)e.Attribute("Name")).ToList();
        }

        /// <summary>
        /// Always an empty array in this stub; the library lists the export formats it can render.
        /// </summary>
        public RenderingExtension[] ListRenderingExtensions()
        {
            return new RenderingExtension[0];
        }

        public byte[] Render(string format, string deviceInfo, out string mimeType, out string encoding, out string fileNameExtension, out string[] streams, out Warning[] warnings)
        {
            // Always throws in this stub, where the library returns the rendered bytes of the
            // requested format.
            throw new NotSupportedException("The report viewer stand-in renders no export format.");
        }
    }

    /// <summary>The viewer control: shows the first data source of the local report as a table.</summary>
    public class ReportViewer : UserControl
    {
        private readonly DataGridView _grid = new DataGridView
        {
            Dock = DockStyle.Fill,
            ReadOnly = true,
            AllowUserToAddRows = false,
            AllowUserToDeleteRows = false,
            AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        };

        public ReportViewer()
        {
            LocalReport = new LocalReport();
            Controls.Add(_grid);
        }

        public LocalReport LocalReport { get; private set; }
        /// <summary>
        /// Messages is stored, but this stub has no toolbar or prompts, so none of its texts is
        /// ever shown.
        /// </summary>
        public IReportViewerMessages Messages { get; set; }
        public ProcessingMode ProcessingMode { get; set; }

        /// <summary>A drill-through action in the report was taken; the stand-in shows no actions, so it never raises it.</summary>
        public event DrillthroughEventHandler Drillthrough;

        /// <summary>Starts over with a new local report.</summary>
        public void Reset()
        {
            LocalReport = new LocalReport();
            _grid.DataSource = null;
        }

        /// <summary>
        /// The library processes and draws the report layout here; this stub only binds the grid to
        /// the first data source's value, or clears the grid when there is none.
        /// </summary>
        public void RefreshReport()
        {
            ReportDataSource first = LocalReport.DataSources.FirstOrDefault();
            _grid.DataSource = first == null ? null : first.Value;
        }
    }
}
