/*
 * A WinForms control lists report definition files from the shared documents folder, lets the user
 * pick one or browse for one, asks for its parameter values, fills its datasets from the database
 * and shows the result in a local ReportViewer. Init builds the report list and reads a connection
 * string from the host. Show then replaces that string with the one in the standalone aggregator
 * storage configuration. GenerateReport_Click calls LoadReport, which carries parameter values
 * over from the last run and hands the data work to LoadReportData; subreport and drillthrough
 * events reuse that same data path. The HTML menu item turns on a hidden rendering format through
 * reflection and saves the rendered report to a file.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Microsoft.Reporting.WinForms;
using FlowCollector.Aggregator.Standalone;
using System.Reflection;
using System.IO;
using System.Runtime.InteropServices;
using System.Data.Common;
using QuataRo.FlowCollector;
using QuataRo.Shared.Dialogs;

namespace QuataRo.FlowCollector
{
    public class ReportEdit : UserControl, IManagementApplet
    {
        IManagementHost AppSettings;
        /// <summary>
        /// Connection string passed to ReportInfo.GetData for every dataset. Init sets it from the
        /// host option and Show overwrites it from the storage configuration, so whichever of the
        /// two ran last decides the database.
        /// </summary>
        string cnString;
        StorageProperties StorageConfig;
        /// <summary>
        /// Parameters captured after the last report load; LoadReport copies their values into
        /// same-named parameters of the next report. While this is null, nothing is prefilled and
        /// the parameter dialog gets an empty list.
        /// </summary>
        ReportParameterInfoCollection PreviousParameters;

        private System.ComponentModel.IContainer components = null;
        private ReportViewer ReportSpace;
        private ToolStrip toolStrip1;
        private ToolStripButton tsbGenerateReport;
        private ToolStripDropDownButton toolStripButton2;
        private ToolStripMenuItem hTMLToolStripMenuItem;
        private ToolStripComboBox cmbReport;
        private ToolStripLabel tslReport;
        private Label lblMessage;

        [DllImport("shell32.dll", EntryPoint = "SHGetFolderPath")]
        static extern int SHGetFolderPath(IntPtr hwndOwner, int nFolder, IntPtr hToken, uint dwFlags, [Out] StringBuilder pszPath);

        /// <summary>
        /// The StringBuilder is given 260 characters, the MAX_PATH size the shell API writes into.
        /// </summary>
        private string GetCommonDocumentsFolder()
        {
            int CSIDL_COMMON_DOCUMENTS = 0X002e;
            StringBuilder sb = new StringBuilder(260);
            SHGetFolderPath(IntPtr.Zero, CSIDL_COMMON_DOCUMENTS, IntPtr.Zero, 0, sb);
            return sb.ToString();
        }

        #region IManagementApplet Members

        bool IManagementApplet.CanHide()
        {
            return true;
        }

        /// <summary>
        /// The applet answers only to the exact, case-sensitive key "REPORTS".
        /// </summary>
        bool IManagementApplet.CanProcess(string Key)
        {
            return Key=="REPORTS";
        }

        bool IManagementApplet.Hide()
        {
            return true;
        }

        /// <summary>
        /// The combo layout built here is what cmbReport_SelectedValueChanged relies on: index 0 is
        /// an empty entry, then any .rdl files found, and the last entry is the Browse item.
        /// Setting SelectedIndex to 0 at the end fires that handler, which disables the generate
        /// button.
        /// </summary>
        void IManagementApplet.Init(IManagementHost host)
        {
            try
            {
                this.AppSettings = host;
                cnString = AppSettings.GetOption("CONNECTIONSTRINGNET").ToString();
                ReportSpace.Messages = new ReportViewerMessage();
                // The message label covers the viewer until the first report generates without an
                // exception.
                lblMessage.Visible = true;
                lblMessage.BringToFront();
                cmbReport.Items.Clear();
                cmbReport.Items.Add(string.Empty);
                // A missing folder or a failed directory read is swallowed, leaving only the empty
                // and Browse entries.
                try
                {
                    string[] files = Directory.GetFiles(Path.Combine(GetCommonDocumentsFolder(), "FlowCollector", "Reports"), "*.rdl");
                    cmbReport.Items.AddRange(files);
                }
                catch { }
                cmbReport.Items.Add(Applets.Browse);
                cmbReport.SelectedIndex = 0;
            }
            catch (Exception)
            {
            }
        }

       

        bool IManagementApplet.ItemClick(string Key)
        {
            return false;
        }

        bool IManagementApplet.PopupMenu(string Key)
        {
            return false;
        }

        /// <summary>
        /// The aggregator configuration is read again each time the applet is shown. If reading it
        /// fails, the error is shown, cnString keeps its earlier value, and true is returned
        /// anyway.
        /// </summary>
        bool IManagementApplet.Show(string key)
        {
            try
            {
                
                StandaloneAggregatorConfiguration aggregatorSettings = global::FlowCollector.Applets.ConfigurationController.ReadStandaloneAggregatorConfig();
                StorageConfig = aggregatorSettings.Storage;
                cnString = StorageConfig.ConnectionString;
            }
            catch (Exception ex)
            {
                GlobalErrorHandler.ShowExceptionMessage(ex, null);
            }
            return true;
        }

        bool IManagementApplet.ToolbarPressed(string Key)
        {
            return true;
        }
        #endregion

        #region ISearchableApplet Members

        public bool IsSearchSupported()
        {
            return true;
        }

        public bool StartSearch(string searchText)
        {
            return true;
        }

      
        #endregion

        /// <summary>
        /// Exceptions from InitializeComponent are swallowed, so the control is still constructed
        /// even when a child control fails to build.
        /// </summary>
        public ReportEdit()
        {
            
            try
            {
                this.InitializeComponent(); 
            }
            catch { }
        }

        /// <summary>
        /// Resets the viewer and points it at the chosen RDL file. It builds a parameter list
        /// seeded from the last run, shows the parameter dialog if the report declares parameters,
        /// then loads data and renders. Data must be added before RefreshReport, or the datasets
        /// would render empty.
        /// </summary>
        private void LoadReport(String rdlFilename)
        {
            ReportSpace.Reset();
            ReportSpace.ProcessingMode = ProcessingMode.Local;
            ReportSpace.LocalReport.EnableExternalImages = true;
            ReportSpace.LocalReport.EnableHyperlinks = true;
            ReportSpace.LocalReport.ReportPath = rdlFilename;
            // Routes subreport requests to SubreportEventHandler, so subreports get their data
            // through the same LoadReportData path.
            ReportSpace.LocalReport.SubreportProcessing += SubreportEventHandler;
            ReportParameterInfoCollection rpic = ReportSpace.LocalReport.GetParameters();
            List<ReportParameter> Parameters = new List<ReportParameter>();

            // Each declared parameter starts with its own current values. If the previous run had
            // a parameter of the same name, those values replace them. Example: the new report
            // declares Host and Port and the last run had Host = "a"; Host becomes "a" and Port
            // keeps its own values. An exception stops the loop and leaves Parameters only partly
            // built.
            if (PreviousParameters != null)
            {
                try
                {
                    foreach (ReportParameterInfo CandidateParameter in rpic)
                    {
                        ReportParameter rp = new ReportParameter(CandidateParameter.Name);
                        foreach (string pm in CandidateParameter.Values)
                        {
                            rp.Values.Add(pm);
                        }
                        // Values are cleared on each match, so if several previous parameters
                        // shared a name, the last one wins.
                        foreach (ReportParameterInfo itm2 in PreviousParameters.Where(itm2 => CandidateParameter.Name == itm2.Name))
                        {
                            rp.Values.Clear();
                            foreach (string tg in itm2.Values)
                            {
                                rp.Values.Add(tg);
                            }
                        }
                        Parameters.Add(rp);
                    }
                }
                catch { }
            }



            // The dialog's result is not read, so loading continues however the dialog is closed.
            if ((rpic).Count > 0)
            {
                using (ParameterDialog pd = new ParameterDialog())
                {
                    pd.Parameters = Parameters;
                    pd.ReportViewer = ReportSpace;
                    pd.ShowDialog();
                }
            }
            Cursor.Current = Cursors.WaitCursor;
            // The snapshot is taken after the dialog has had the viewer, so whatever values the
            // report now holds are the ones offered to the next report.
            PreviousParameters = ReportSpace.LocalReport.GetParameters();
            LoadDataIntoReport(ReportSpace.LocalReport);
            ReportSpace.RefreshReport();
        }

        /// <summary>
        /// A subreport is looked up as an .rdlc file in the parent report's folder. For example, a
        /// parent at C:\R\main.rdl that asks for subreport "Detail" loads C:\R\Detail.rdlc.
        /// </summary>
        private void SubreportEventHandler(object sender, SubreportProcessingEventArgs e){
            var reportPath = Path.Combine(Path.GetDirectoryName(((LocalReport)sender).ReportPath), e.ReportPath + ".rdlc");
            LoadReportData(reportPath, e.DataSourceNames, e.Parameters, e.DataSources);
        }

        /// <summary>
        /// The drillthrough target is resolved next to the current report. An .rdl file is
        /// preferred; if none exists, the .rdlc name is used whether or not it exists. The drilled
        /// report gets the subreport handler and its data before the viewer shows it.
        /// </summary>
        private void DrillthroughEventHandler(object sender, DrillthroughEventArgs e)
        {
            var localReport = ReportSpace.LocalReport;
            var sdlDir = Path.GetDirectoryName(localReport.ReportPath);
            var drilledReportPath = Path.Combine(sdlDir, e.ReportPath + ".rdl");

            if (!File.Exists(drilledReportPath))
                drilledReportPath = Path.Combine(sdlDir, e.ReportPath + ".rdlc");

            var localReportDrilled = (LocalReport)e.Report;

            localReportDrilled.SubreportProcessing += SubreportEventHandler;

            localReportDrilled.ReportPath = drilledReportPath;
            // load our extenral report data
            LoadDataIntoReport(localReportDrilled);
        }

        private void LoadDataIntoReport(LocalReport report)
        {
            LoadReportData(report.ReportPath, report.GetDataSourceNames(), report.GetParameters(), report.DataSources);
        }

        /// <summary>
        /// ReportInfo parses the definition and runs one query per dataset name using the report's
        /// current parameters and cnString. If any query returns null, the method stops: datasets
        /// added before that one stay in the collection and the remaining ones are skipped. The
        /// finally block still runs Cleanup on that early return and on exceptions.
        /// </summary>
        private void LoadReportData(string rdlPath, IEnumerable<string> dataSetNames, ReportParameterInfoCollection reportParams, ICollection<ReportDataSource> dataSources)
        {
            ReportInfo reportInfo = new ReportInfo(rdlPath);
            try
            {
                reportInfo.Initialize();

                foreach (string dataSetName in dataSetNames)
                {
                    var dt = reportInfo.GetData(dataSetName, reportParams, cnString);
                    if (dt == null)
                        return;
                    dataSources.Add(new ReportDataSource(dataSetName, dt));
                }

            }
            finally
            {
                reportInfo.Cleanup();
            }
        }

        /// <summary>
        /// The generate button is enabled for any index above 0, including the Browse entry.
        /// Choosing Browse inserts the picked path just before Browse and selects it, which runs
        /// this handler again with a file index. Example: [empty, a.rdl, Browse] becomes [empty,
        /// a.rdl, x.rdl, Browse] with x.rdl selected. Cancelling the dialog returns to index 0.
        /// </summary>
        private void cmbReport_SelectedValueChanged(object sender, EventArgs e)
        {
            tsbGenerateReport.Enabled=cmbReport.SelectedIndex > 0;
            if (cmbReport.SelectedIndex == cmbReport.Items.Count - 1) //Browse
            {
                using (OpenFileDialog ofd = new OpenFileDialog { Filter = Applets.ReportFilesFilter })
                {
                    if (ofd.ShowDialog() == DialogResult.OK)
                    {
                        cmbReport.Items.Insert(cmbReport.SelectedIndex, ofd.FileName);
                        cmbReport.SelectedItem = ofd.FileName;
                    }
                    else
                        cmbReport.SelectedIndex = 0;
                }
            }
        }

        /// <summary>
        /// The combo text is used as the report path. On failure the message label stays visible
        /// and an error dialog shows the message, the source and the full exception text.
        /// </summary>
        private void GenerateReport_Click(object sender, EventArgs e)
        {
            try
            {
                LoadReport(cmbReport.Text);
                lblMessage.Visible = false;
            }
            catch (Exception ex)
            {
                QuataRo.Shared.Dialogs.VDialog ed = new QuataRo.Shared.Dialogs.VDialog { Content = String.Format(Applets.ApplicationError, ex.Message, ex.Source), WindowTitle = Application.ProductName, ExpandedInformation=ex.ToString(),ExpandFooterArea=true,ExpandedControlText=Applets.Hide,CollapsedControlText=Applets.ViewDetails,MainIcon = QuataRo.Shared.Dialogs.VDialogIcon.Error, Buttons = new[] { new QuataRo.Shared.Dialogs.VDialogButton(QuataRo.Shared.Dialogs.VDialogResult.OK) } };
                ed.Show();
            }
        }

        /// <summary>
        /// Reaches into private members of the LocalReport preview service to make a rendering
        /// extension visible and exportable. Names are compared without regard to case, and only
        /// the first match is changed. If nothing matches, nothing changes. This depends on member
        /// names inside the reporting library, and the Name property is read from the first entry's
        /// type, so it is applied to every entry.
        /// </summary>
        private static void EnableFormat(ReportViewer viewer, string formatName)
        {
            var previewServiceFieldInfo = viewer.LocalReport.GetType().GetField("m_previewService", BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
            var listRenderingExtensionsMethodInfo = previewServiceFieldInfo.FieldType.GetMethod("ListRenderingExtensions",BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
            object previewService = previewServiceFieldInfo.GetValue(viewer.LocalReport);
            System.Collections.IList extensions = listRenderingExtensionsMethodInfo.Invoke(previewService, null) as System.Collections.IList;
            var nameProperty = extensions[0].GetType().GetProperty("Name", BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);

            foreach (object extension in extensions)
            {
                if (string.Compare(nameProperty.GetValue(extension, null).ToString(),formatName,true) == 0)
                {
                    var isVisibleFieldInfo = extension.GetType().GetField("m_isVisible", BindingFlags.Instance | BindingFlags.NonPublic);
                    var isExposedExternallyFieldInfo = extension.GetType().GetField("m_isExposedExternally", BindingFlags.Instance | BindingFlags.NonPublic);
                    isVisibleFieldInfo.SetValue(extension, true);
                    isExposedExternallyFieldInfo.SetValue(extension, true);
                    return;
                }
            }
        }

        /// <summary>
        /// Renders the whole report as HTML before asking for a file name, so cancelling the dialog
        /// throws the rendered bytes away. The filter is built from the extension the renderer
        /// returns; for an extension "htm" it would be "htm|*.htm".
        /// </summary>
        private void hTMLToolStripMenuItem_Click(object sender, EventArgs e)
        {
            EnableFormat(ReportSpace, "HTML4.0");
            ReportSpace.LocalReport.ListRenderingExtensions();
            string mimeType,  encoding,  fileNameExtension;
            string[] streams;
            Warning[] warnings;
            var bytes = ReportSpace.LocalReport.Render("HTML4.0", null, out mimeType, out encoding, out fileNameExtension, out streams, out warnings);
            using (SaveFileDialog sfd = new SaveFileDialog { DefaultExt = fileNameExtension, AddExtension = true, Filter = fileNameExtension + "|*." + fileNameExtension })
            {
                if (sfd.ShowDialog() != DialogResult.OK)
                    return;
                // FileMode.Create overwrites an existing file of the same name.
                FileStream fs =
                new FileStream(sfd.FileName, FileMode.Create);
                fs.Write(bytes, 0, bytes.Length);
                fs.Close();
            }
        }

        private void ReportEdit_Resize(object sender, EventArgs e)
        {
            // Keeps the combo 200 pixels narrower than the control, with a floor of 400. Example:
            // width 900 gives 700, and width 500 gives 400.
            cmbReport.Size = new Size(Math.Max(400,this.Width-200), cmbReport.Height);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The Drillthrough handler is attached once, here, on the viewer itself, so it covers
        /// every report later loaded into it. lblMessage is added to Controls first, which puts it
        /// in front of the viewer.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReportEdit));
            this.ReportSpace = new ReportViewer();
            this.toolStrip1 = new ToolStrip();
            this.tslReport = new ToolStripLabel();
            this.cmbReport = new ToolStripComboBox();
            this.tsbGenerateReport = new ToolStripButton();
            this.toolStripButton2 = new ToolStripDropDownButton();
            this.hTMLToolStripMenuItem = new ToolStripMenuItem();
            this.lblMessage = new Label();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // ReportSpace
            // 
            resources.ApplyResources(this.ReportSpace, "ReportSpace");
            this.ReportSpace.AllowDrop = true;
            this.ReportSpace.LocalReport.EnableExternalImages = true;
            this.ReportSpace.LocalReport.EnableHyperlinks = true;
            this.ReportSpace.Name = "ReportSpace";
            this.ReportSpace.Drillthrough += this.DrillthroughEventHandler;
            // 
            // toolStrip1
            // 
            this.toolStrip1.Items.AddRange(new ToolStripItem[] {
            this.tslReport,
            this.cmbReport,
            this.tsbGenerateReport,
            this.toolStripButton2});
            resources.ApplyResources(this.toolStrip1, "toolStrip1");
            this.toolStrip1.Name = "toolStrip1";
            // 
            // tslReport
            // 
            this.tslReport.Name = "tslReport";
            resources.ApplyResources(this.tslReport, "tslReport");
            // 
            // cmbReport
            // 
            this.cmbReport.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cmbReport.Name = "cmbReport";
            resources.ApplyResources(this.cmbReport, "cmbReport");
            this.cmbReport.SelectedIndexChanged += new EventHandler(this.cmbReport_SelectedValueChanged);
            // 
            // tsbGenerateReport
            // 
            this.tsbGenerateReport.Image = Properties.Resources.refresh;
            this.tsbGenerateReport.Name = "tsbGenerateReport";
            resources.ApplyResources(this.tsbGenerateReport, "tsbGenerateReport");
            this.tsbGenerateReport.Click += new EventHandler(this.GenerateReport_Click);
            // 
            // toolStripButton2
            // 
            this.toolStripButton2.DropDownItems.AddRange(new ToolStripItem[] {
            this.hTMLToolStripMenuItem});
            this.toolStripButton2.Image = Properties.Resources.save;
            resources.ApplyResources(this.toolStripButton2, "toolStripButton2");
            this.toolStripButton2.Name = "toolStripButton2";
            // 
            // hTMLToolStripMenuItem
            // 
            this.hTMLToolStripMenuItem.Name = "hTMLToolStripMenuItem";
            resources.ApplyResources(this.hTMLToolStripMenuItem, "hTMLToolStripMenuItem");
            this.hTMLToolStripMenuItem.Click += new EventHandler(this.hTMLToolStripMenuItem_Click);
            // 
            // lblMessage
            // 
            resources.ApplyResources(this.lblMessage, "lblMessage");
            this.lblMessage.BackColor = Color.White;
            this.lblMessage.Name = "lblMessage";
            // 
            // ReportEdit
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.lblMessage);
            this.Controls.Add(this.ReportSpace);
            this.Controls.Add(this.toolStrip1);
            this.Name = "ReportEdit";
            this.Resize += new EventHandler(this.ReportEdit_Resize);
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

    }
    /// <summary>
    /// Holds one dataset's data source name and query text. The table and the query parameter list
    /// are left null by the constructor.
    /// </summary>
    internal class DataSetInfo
    {
        public string dataSourceName;
        public string query;
        public DataTable dataTable;
        public IList<QueryParameterInfo> queryParameters;

        public DataSetInfo(string dataSourceName, string query)
        {
            this.dataSourceName = dataSourceName;
            this.query = query;
        }
    }
    /// <summary>
    /// Pairs a query parameter name with the expression that supplies its value.
    /// </summary>
    internal class QueryParameterInfo
    {
        public string parameterName;
        public string valueExpression;

        public QueryParameterInfo(string parameterName, string valueExpression)
        {
            this.parameterName = parameterName;
            this.valueExpression = valueExpression;
        }
    }
    /// <summary>
    /// Holds a connection string and a SqlConnection slot; the constructor sets only the string.
    /// </summary>
    internal class DataSourceInfo
    {
        public string connectString;
        public SqlConnection connection;

        public DataSourceInfo(string connectString)
        {
            this.connectString = connectString;
        }
    }
    /// <summary>
    /// Supplies every ReportViewer UI string from the ReportViewerStrings resources, so the
    /// viewer's toolbar and prompts use this assembly's texts. Some strings are shared: Find serves
    /// both the text and the tooltip, and NoValue serves all three null-value properties.
    /// </summary>
    class ReportViewerMessage : IReportViewerMessages{

		#region IReportViewerMessages Members

		public string BackButtonToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.BackToParentReport; }
		}

		public string BackMenuItemText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.Back; }
		}

		public string ChangeCredentialsText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.ChangeCredentials; }
		}

		public string CurrentPageTextBoxToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.CurrentPage; }
		}

		public string DocumentMapButtonToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.DocumentMap; }
		}

		public string DocumentMapMenuItemText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.DocumentMap; }
		}

		public string ExportButtonToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.ExportReport; }
		}

		public string ExportMenuItemText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.Export; }
		}

		public string FalseValueText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.False; }
		}

		public string FindButtonText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.Find; }
		}

		public string FindButtonToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.Find; }
		}

		public string FindNextButtonText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.Next; }
		}

		public string FindNextButtonToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.FindNext; }
		}

		public string FirstPageButtonToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.FirstPage; }
		}

		public string LastPageButtonToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.LastPage; }
		}

		public string NextPageButtonToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.NextPage; }
		}

		public string NoMoreMatches
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.NoMoreMatches; }
		}

		public string NullCheckBoxText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.NoValue; }
		}

		public string NullCheckBoxToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.NoValue; }
		}

		public string NullValueText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.NoValue; }
		}

		public string PageOf
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.PageOf; }
		}

		public string PageSetupButtonToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.PageSetup; }
		}

		public string PageSetupMenuItemText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.PageSetup; }
		}

		public string ParameterAreaButtonToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.ChooseParameterValue; }
		}

		public string PasswordPrompt
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.Password; }
		}

		public string PreviousPageButtonToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.PreviousPage; }
		}

		public string PrintButtonToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.PrintReport; }
		}

		public string PrintLayoutButtonToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.PrintLayout; }
		}

		public string PrintLayoutMenuItemText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.PrintLayout; }
		}

		public string PrintMenuItemText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.Print; }
		}

		public string ProgressText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.Loading; }
		}

		public string RefreshButtonToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.Refresh; }
		}

		public string RefreshMenuItemText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.Refresh; }
		}

		public string SearchTextBoxToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.SearchText; }
		}

		public string SelectAValue
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.SelectValue; }
		}

		public string SelectAll
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.SelectAll; }
		}

		public string StopButtonToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.StopReportGeneration; }
		}

		public string StopMenuItemText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.Stop; }
		}

		public string TextNotFound
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.TextNotFound; }
		}

		public string TotalPagesToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.TotalPages; }
		}

		public string TrueValueText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.True; }
		}

		public string UserNamePrompt
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.UserName; }
		}

		public string ViewReportButtonText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.View; }
		}

		public string ViewReportButtonToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.ViewReport; }
		}

		public string ZoomControlToolTip
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.ZoomControl; }
		}

		public string ZoomMenuItemText
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.Zoom; }
		}

		public string ZoomToPageWidth
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.PageWidth; }
		}

		/// <summary>
		/// The whole-page zoom option is labelled with the AllPage resource string.
		/// </summary>
		public string ZoomToWholePage
		{
			get { return QuataRo.FlowCollector.ReportViewerStrings.AllPage; }
		}

		#endregion
	}
}
