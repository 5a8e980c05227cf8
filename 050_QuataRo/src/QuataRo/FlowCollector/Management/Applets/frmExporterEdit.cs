/*
 * A fixed-size dialog whose three inputs are bound through a BindingSource typed for FlowSource.
 * Edits are written into the bound item as they happen, not when OK is pressed. OK and Cancel only
 * set the DialogResult, so Cancel does not undo changes already made to the item.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using IPCollector;

namespace QuataRo.FlowCollector.Management.Applets
{
    /// <summary>
    /// Edits one flow exporter (FlowSource): its address, description and whether it is active.
    /// The fields are bound to DataItem, so the caller sets DataItem.DataSource to the item.
    /// </summary>
    internal class frmExporterEdit : Form
    {
        /// <summary>
        /// The container owns DataItem, so Dispose releases the binding source together with the
        /// form.
        /// </summary>
        private readonly System.ComponentModel.IContainer components = new System.ComponentModel.Container();
        internal BindingSource DataItem;
        private TextBox txtAddress;
        private TextBox txtDescription;
        private CheckBox chkActive;
        private Button btnOK;
        private Button btnCancel;

        public frmExporterEdit()
        {
            // Typing the source with FlowSource lets the bindings below be created before any item
            // exists; the caller later replaces DataSource with the item to edit.
            DataItem = new BindingSource(components) { DataSource = typeof(FlowSource) };
            Label lblAddress = new Label { Text = "Address:", Location = new Point(12, 15), AutoSize = true };
            txtAddress = new TextBox { Location = new Point(110, 12), Width = 250 };
            Label lblDescription = new Label { Text = "Description:", Location = new Point(12, 43), AutoSize = true };
            txtDescription = new TextBox { Location = new Point(110, 40), Width = 250 };
            chkActive = new CheckBox { Text = "Active", Location = new Point(110, 68), AutoSize = true };
            btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(204, 100) };
            btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(285, 100) };

            // With OnPropertyChanged, each change in a control is written into the bound item at
            // once instead of when the control loses focus.
            txtAddress.DataBindings.Add("Text", DataItem, "Address", true, DataSourceUpdateMode.OnPropertyChanged);
            txtDescription.DataBindings.Add("Text", DataItem, "Description", true, DataSourceUpdateMode.OnPropertyChanged);
            chkActive.DataBindings.Add("Checked", DataItem, "IsActive", true, DataSourceUpdateMode.OnPropertyChanged);

            Text = "Flow exporter";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(372, 136);
            // Enter and Esc press OK and Cancel, and the buttons' DialogResult closes the form
            // with that result.
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            Controls.AddRange(new Control[] { lblAddress, txtAddress, lblDescription, txtDescription, chkActive, btnOK, btnCancel });
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
                components.Dispose();
            base.Dispose(disposing);
        }
    }
}
