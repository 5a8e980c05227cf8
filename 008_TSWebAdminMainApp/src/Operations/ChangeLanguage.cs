/*
 * Dialog for choosing the UI language: SetLanguage preselects one of four combo entries from a
 * culture name, and after Start (OK) or Cancel closes it, GetSelectedLanguage maps the chosen
 * index back to a name.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace TSWebAdmin.MainApp.Operations
{
    public class ChangeLanguage : Form
    {
        private IContainer components;
        private Label label1;
        private Button btnStart;
        private Button btnCancel;
        private ComboBox cbLang;

        public ChangeLanguage()
        {
            InitializeComponent();
        }
        #region Language options
        private const string EN_US = "en-US";
        private const string UK_UA = "uk-UA";
        private const string RU_RU = "ru-RU";
        private const string DE_DE = "de-DE";
        public string GetSelectedLanguage()
        {
            // The index order here is 0 en-US, 1 uk-UA, 2 de-DE, 3 ru-RU, which is not the order
            // of the constants; both this switch and SetLanguage must follow the order of the
            // cbLang.Items resources. With nothing selected (index -1), the default case gives
            // en-US.
            switch (this.cbLang.SelectedIndex)
            {
                case 0:
                default:
                   return EN_US;
                case 1:
                    return UK_UA;
                case 2:
                    return DE_DE;
                case 3:
                    return RU_RU;
            }
        }
        
        public void SetLanguage(string Lang)
        {
            // This is the inverse of GetSelectedLanguage; a null or unlisted name such as "fr-FR"
            // selects entry 0.
            switch (Lang)
            {
                case EN_US:
                    this.cbLang.SelectedIndex = 0;
                    break;
                case UK_UA:
                    this.cbLang.SelectedIndex = 1;
                    break;
                case DE_DE:
                    this.cbLang.SelectedIndex = 2;
                    break;
                case RU_RU:
                    this.cbLang.SelectedIndex = 3;
                    break;
                default:
                    this.cbLang.SelectedIndex = 0;
                    break;
            }
        }
        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(ChangeLanguage));
            this.label1 = new Label();
            this.btnStart = new Button();
            this.btnCancel = new Button();
            this.cbLang = new ComboBox();
            this.SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // btnStart
            // 
            resources.ApplyResources(this.btnStart, "btnStart");
            this.btnStart.DialogResult = DialogResult.OK;
            this.btnStart.Name = "btnStart";
            this.btnStart.UseVisualStyleBackColor = true;
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // cbLang
            // 
            resources.ApplyResources(this.cbLang, "cbLang");
            this.cbLang.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbLang.FormattingEnabled = true;
            this.cbLang.Items.AddRange(new object[] {
                resources.GetString("cbLang.Items"),
                resources.GetString("cbLang.Items1"),
                resources.GetString("cbLang.Items2"),
                resources.GetString("cbLang.Items3")});
            this.cbLang.Name = "cbLang";
            // 
            // ChangeLanguage
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.cbLang);
            this.Controls.Add(this.btnStart);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.label1);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ChangeLanguage";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
