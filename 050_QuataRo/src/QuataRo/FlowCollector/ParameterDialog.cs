/*
 * The caller sets Parameters, and also ReportViewer if the values should reach a report, then
 * shows the dialog. Setting Parameters rebuilds the two-column table of name labels and text
 * boxes. OK copies each box's lines back into its parameter's Values before the form closes.
 * Cancel leaves the parameters unchanged.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Reporting.WinForms;

namespace QuataRo.FlowCollector
{
    /// <summary>
    /// Asks for the values of a report's parameters: one text box per parameter, filled with its
    /// current values (several values one per line). OK writes the values back into Parameters
    /// and hands them to the viewer's local report.
    /// </summary>
    internal class ParameterDialog : Form
    {
        private readonly TableLayoutPanel _table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoScroll = true, Padding = new Padding(8) };
        /// <summary>
        /// Accept walks these pairs, so only the parameters given through the Parameters setter are
        /// updated.
        /// </summary>
        private readonly Dictionary<ReportParameter, TextBox> _boxes = new Dictionary<ReportParameter, TextBox>();
        private List<ReportParameter> _parameters = new List<ReportParameter>();

        public ParameterDialog()
        {
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            // Accept runs in the OK click before the form closes, and Enter reaches the same
            // handler through AcceptButton.
            ok.Click += (s, e) => Accept();
            _table.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 160));
            _table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            Controls.Add(_table);
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
            Text = ReportViewerStrings.ChooseParameterValue;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(460, 300);
            ShowInTaskbar = false;
        }

        public List<ReportParameter> Parameters
        {
            get { return _parameters; }
            set
            {
                // A null value is replaced by an empty list, so the getter never returns null and
                // the table is left empty.
                _parameters = value ?? new List<ReportParameter>();
                _table.Controls.Clear();
                _boxes.Clear();
                foreach (ReportParameter p in _parameters)
                {
                    // Several values are joined with line breaks, and Accept splits the text back
                    // by lines, so each line becomes one value.
                    TextBox box = new TextBox { Dock = DockStyle.Fill, Text = string.Join("\r\n", p.Values.Cast<string>()) };
                    _table.Controls.Add(new Label { Text = p.Name, AutoSize = true, Anchor = AnchorStyles.Left });
                    _table.Controls.Add(box);
                    _boxes[p] = box;
                }
            }
        }

        public ReportViewer ReportViewer { get; set; }

        private void Accept()
        {
            foreach (KeyValuePair<ReportParameter, TextBox> pair in _boxes)
            {
                // The old values are cleared first, so the box replaces the parameter's values
                // instead of adding to them.
                pair.Key.Values.Clear();
                foreach (string value in pair.Value.Lines)
                    pair.Key.Values.Add(value);
            }
            // Without a viewer, the new values stay in Parameters for the caller to read.
            if (ReportViewer != null)
                ReportViewer.LocalReport.SetParameters(_parameters);
        }
    }
}
