/*
 * Modal dialog for editing the text that stores captured fields: a line format for a text file, or
 * an insert command otherwise. The constructor seeds the editor and picks the hint by storage
 * type. OK copies the edited text into InsertCommand and closes with DialogResult.OK; Cancel
 * leaves it unset.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace CollectorMC
{
  public class frmInsertCommandMaster : Form
  {
		#region : Properties
		string insertCommand;
		/// <summary>
		/// Stays null unless OK was pressed, so read it only after an OK result.
		/// </summary>
		public string InsertCommand
		{
			get { return insertCommand; }
		}
		#endregion

		#region : Controls
		private System.ComponentModel.IContainer components;
		private Button btOK;
		private Button btCancel;
		private Label label1;
		private ListBox lbParams;
		private RichTextBox txCommand;
		private Label lCommandDescription;
		private Label label3;
		private TextBox txSplitter;
		private Button btAddAll;
		private Button btAddSelected;
		#endregion

		#region : Constructors
		public frmInsertCommandMaster(string insertcommand, List<TemplateType> items, StorageType type)
    {
      InitializeComponent();

			// A null or empty argument leaves the editor blank, which the non-file branch then
			// fills with a template.
			if (!string.IsNullOrEmpty(insertcommand))
			{
				txCommand.Text = insertcommand;
			}

    	// Removes the entries InitializeComponent added, so the list starts empty.
    	lbParams.Items.Clear();
    	if (type == StorageType.TextFile)
    	{
    		lCommandDescription.Text = "Формат строки сохранения в файл, например \"$SrcIp ; $SrcPort ; $DstIp ; $DstPort)\" :";
    	}
    	else
    	{
    		lCommandDescription.Text = "Команда вставки, например \"INSERT INTO table1 VALUES ($SrcIp,$SrcPort,$DstIp,$DstPort)\" :";
				// Whitespace-only text also counts as blank here.
				if (txCommand.Text.Trim() == string.Empty)
				{
					txCommand.Text = "INSERT INTO <table_name> ( <column1>, <column2>, ...) VALUES ( <$prm1>, <$prm2>, ...)";
				}
    	}
		}
		#endregion

		#region : Events
		private void btOK_Click(object sender, EventArgs e)
		{
			insertCommand = txCommand.Text;
			DialogResult = DialogResult.OK;
			Close();
		}

		private void btCancel_Click(object sender, EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
			Close();
		}

		private void btAddSelected_Click(object sender, EventArgs e)
		{
			int count = lbParams.SelectedItems.Count;
		}

		private void btAddAll_Click(object sender, EventArgs e)
		{
		}
		#endregion

		#region : Designer
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			btOK = new Button();
			btCancel = new Button();
			label1 = new Label();
			lbParams = new ListBox();
			txCommand = new RichTextBox();
			lCommandDescription = new Label();
			label3 = new Label();
			txSplitter = new TextBox();
			btAddAll = new Button();
			btAddSelected = new Button();
			SuspendLayout();
			//
			// btOK
			//
			btOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			btOK.Location = new Point(395, 328);
			btOK.Name = "btOK";
			btOK.Size = new Size(75, 23);
			btOK.TabIndex = 0;
			btOK.Text = "ОК";
			btOK.UseVisualStyleBackColor = true;
			btOK.Click += new EventHandler(btOK_Click);
			//
			// btCancel
			//
			btCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			btCancel.DialogResult = DialogResult.Cancel;
			btCancel.Location = new Point(476, 328);
			btCancel.Name = "btCancel";
			btCancel.Size = new Size(75, 23);
			btCancel.TabIndex = 1;
			btCancel.Text = "Отмена";
			btCancel.UseVisualStyleBackColor = true;
			btCancel.Click += new EventHandler(btCancel_Click);
			//
			// label1
			//
			label1.AutoSize = true;
			label1.Location = new Point(12, 9);
			label1.Name = "label1";
			label1.Size = new Size(183, 13);
			label1.TabIndex = 2;
			label1.Text = "Поля, выбранные для сохранения:";
			//
			// lbParams
			//
			lbParams.FormattingEnabled = true;
			lbParams.HorizontalScrollbar = true;
			lbParams.Items.AddRange(new object[] { "srcip", "srcport", "dstip", "dstport", "ipproto" });
			lbParams.Location = new Point(15, 27);
			lbParams.Name = "lbParams";
			lbParams.Size = new Size(361, 173);
			lbParams.TabIndex = 6;
			//
			// txCommand
			//
			txCommand.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			txCommand.Location = new Point(15, 236);
			txCommand.Name = "txCommand";
			txCommand.Size = new Size(536, 84);
			txCommand.TabIndex = 7;
			txCommand.Text = "";
			//
			// lCommandDescription
			//
			lCommandDescription.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			lCommandDescription.AutoSize = true;
			lCommandDescription.Location = new Point(12, 218);
			lCommandDescription.Name = "lCommandDescription";
			lCommandDescription.Size = new Size(479, 13);
			lCommandDescription.TabIndex = 8;
			lCommandDescription.Text = "Команда вставки, например \"INSERT INTO table1 VALUES ($SrcIp,$SrcPort,$DstIp,$DstPort)\" :";
			//
			// label3
			//
			label3.AutoSize = true;
			label3.Location = new Point(382, 27);
			label3.Name = "label3";
			label3.Size = new Size(109, 13);
			label3.TabIndex = 9;
			label3.Text = "Разделитель полей:";
			//
			// txSplitter
			//
			txSplitter.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(204)));
			txSplitter.Location = new Point(494, 24);
			txSplitter.Name = "txSplitter";
			txSplitter.Size = new Size(57, 20);
			txSplitter.TabIndex = 10;
			txSplitter.Text = ",";
			txSplitter.TextAlign = HorizontalAlignment.Center;
			//
			// btAddAll
			//
			btAddAll.Location = new Point(385, 91);
			btAddAll.Name = "btAddAll";
			btAddAll.Size = new Size(166, 23);
			btAddAll.TabIndex = 11;
			btAddAll.Text = "Добавить все поля";
			btAddAll.UseVisualStyleBackColor = true;
			btAddAll.Click += new EventHandler(btAddAll_Click);
			//
			// btAddSelected
			//
			btAddSelected.Location = new Point(385, 62);
			btAddSelected.Name = "btAddSelected";
			btAddSelected.Size = new Size(166, 23);
			btAddSelected.TabIndex = 14;
			btAddSelected.Text = "Добавить выделенное поле";
			btAddSelected.UseVisualStyleBackColor = true;
			btAddSelected.Click += new EventHandler(btAddSelected_Click);
			//
			// frmInsertCommandMaster
			//
			AcceptButton = btOK;
			AutoScaleDimensions = new SizeF(6F, 13F);
			AutoScaleMode = AutoScaleMode.Font;
			CancelButton = btCancel;
			ClientSize = new Size(563, 363);
			Controls.Add(btAddSelected);
			Controls.Add(btAddAll);
			Controls.Add(txSplitter);
			Controls.Add(label3);
			Controls.Add(lCommandDescription);
			Controls.Add(txCommand);
			Controls.Add(lbParams);
			Controls.Add(label1);
			Controls.Add(btCancel);
			Controls.Add(btOK);
			FormBorderStyle = FormBorderStyle.FixedSingle;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "frmInsertCommandMaster";
			ShowIcon = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			Text = "Конструктор запросов";
			ResumeLayout(false);
			PerformLayout();
		}
		#endregion
  }
}
