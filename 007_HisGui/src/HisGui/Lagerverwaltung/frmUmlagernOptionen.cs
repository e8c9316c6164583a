/*
 * A dialog for picking a target branch and, in relocation mode, a source branch from the branch
 * list. The constructor sets the mode. It also reads layout settings from the application ini and
 * the registry, then either stretches the form over the screen's working area with scaled fonts or
 * pins it top-left at load. Before showing the form, the caller may set m_strAnFil and m_strVonFil
 * to preselect entries. Load fills both combo boxes, and OK copies their texts back into those
 * fields.
 */
using MiroRo.Basisdaten;
using Microsoft.Win32;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Media;
using System.Windows.Forms;
namespace HisGui.Lagerverwaltung
{
	public class frmUmlagernOptionen : HISForm.AI_Form
	{
		/// <summary>
		/// Preset by the caller before showing the form and overwritten by BtnOK_Click.
		/// </summary>
		public string m_strAnFil;
		public string m_strVonFil;
		private bool m_bNoResize;
		private bool m_bTopLeft;
		private bool m_bUmlagern = true;
		private IContainer components;
		private TableLayoutPanel m_tableLayoutPanelTop;
		private Label m_LblVonFil;
		private Label m_LblAnFil;
		private TextBox m_TxBxVonFil;
		private Button m_BtnCancel;
		private Button m_BtnOK;
		private ComboBox m_CBAnFil;
		private Infragistics.Win.UltraWinDataSource.UltraDataSource ultraDataSource1;
		private Button button4;
		private Button button3;
		private Button button2;
		private Button button1;
		private ComboBox m_CBVonFil;
		public frmUmlagernOptionen(bool bUmlagern)
		{
			this.InitializeComponent();
			this.m_bUmlagern = bUmlagern;
			if (!this.m_bUmlagern)
			{
				this.Text = "Paket aufnehmen";
				this.m_LblVonFil.Hide();
				this.m_CBVonFil.Hide();
				// Moves the target label and combo into the row left empty by the hidden source
				// row, so no gap appears.
				this.m_tableLayoutPanelTop.SetRow(this.m_LblAnFil, this.m_tableLayoutPanelTop.GetRow(this.m_LblVonFil));
				this.m_tableLayoutPanelTop.SetRow(this.m_CBAnFil, this.m_tableLayoutPanelTop.GetRow(this.m_CBVonFil));
			}
			int iniArbApp = MiroRo.MiroRoNET.GetIniArbApp("Global", "TopLeft", -1);
			// A negative ini value means TopLeft is unset, so the registry flag decides instead.
			// CreateSubKey opens the key, creating it if it is missing.
			if (iniArbApp < 0 && (int)Registry.CurrentUser.CreateSubKey("Software\\Syvono Informatik GmbH\\Lagerverwaltung").GetValue("MochaClient", 0) == 1)
			{
				iniArbApp = 1;
			}
			this.m_bTopLeft = (iniArbApp > 0);
			this.m_bNoResize = (MiroRo.MiroRoNET.GetIniArbApp("Global", "NoResize", 1) != 0);
			if (!this.m_bNoResize)
			{
				int width = Screen.PrimaryScreen.WorkingArea.Width;
				int iHoehe = Screen.PrimaryScreen.WorkingArea.Height;
				int iniArbApp2 = MiroRo.MiroRoNET.GetIniArbApp("Global", "Offset", 0);
				if (iniArbApp2 > 0)
				{
					iHoehe -= iniArbApp2;
				}
				// Measured before Size is replaced below. For example, a working width of 1024
				// over a 300 px form gives about 3.41, which is clamped to 3.0; any factor below
				// 1.2 leaves fonts unchanged.
				double dFaktor = (double)width / base.Size.Width;
				base.StartPosition = FormStartPosition.Manual;
				// A positive offset moves the top edge down and shrinks the height by the same
				// amount.
				base.Location = new Point(0, (iniArbApp2 > 0) ? iniArbApp2 : 0);
				base.Size = new Size(width, iHoehe);
				if (dFaktor >= 1.2)
				{
					foreach (Control control in base.Controls)
					{
						base.resizeFonts(control, (dFaktor > 3.0) ? 3.0 : dFaktor, true);
					}
				}
			}
		}
		private void BtnOK_Click(object sender, EventArgs e)
		{
			// Only when both branches are selectable, equal source and target are rejected.
			// DialogResult None keeps the dialog open and leaves the fields untouched.
			if (this.m_bUmlagern && frmUmlagern.SelVonFil)
			{
				if (this.m_CBAnFil.Text.Trim() != this.m_CBVonFil.Text.Trim())
				{
					base.DialogResult = DialogResult.OK;
				}
				else
				{
					base.DialogResult = DialogResult.None;
					return;
				}
			}
			// Otherwise the button's preset DialogResult OK closes the form.
			this.m_strAnFil = this.m_CBAnFil.Text;
			this.m_strVonFil = this.m_CBVonFil.Text;
		}
		private void frmUmlagernOptionen_Load(object sender, EventArgs e)
		{
			if (this.m_bNoResize && this.m_bTopLeft)
			{
				base.StartPosition = FormStartPosition.Manual;
				base.Top = 0;
				base.Left = 0;
			}
			// Replaces the designer's placeholder items with trimmed branch numbers.
			AI_Filiale[] objList = AI_Filiale.getObjList();
			this.m_CBAnFil.Items.Clear();
			for (int i = 0; i < objList.Length; i++)
			{
				AI_Filiale filiale = objList[i];
				this.m_CBAnFil.Items.Add(filiale.getNummer().Trim());
			}
			if (this.m_CBAnFil.Items.Count == 0)
			{
				this.m_BtnOK.Enabled = false;
			}
			else
			{
				if (this.m_strAnFil == null || this.m_strAnFil == string.Empty)
				{
					this.m_CBAnFil.SelectedIndex = 0;
				}
				else
				{
					this.m_CBAnFil.SelectedItem = this.m_strAnFil;
				}
			}
			this.m_CBVonFil.Items.Clear();
			if (this.m_bUmlagern && frmUmlagern.SelVonFil)
			{
				for (int i = 0; i < objList.Length; i++)
				{
					AI_Filiale filiale2 = objList[i];
					this.m_CBVonFil.Items.Add(filiale2.getNummer().Trim());
				}
				this.m_CBVonFil.Enabled = true;
			}
			else
			{
				// The source is fixed to the caller's value and cannot be changed.
				if (this.m_strVonFil != null && this.m_strVonFil.Length > 0)
				{
					this.m_CBVonFil.Items.Add(string.Copy(this.m_strVonFil));
				}
				this.m_CBVonFil.Enabled = false;
			}
			// In the fixed case, OK stays enabled only if m_strVonFil was non-empty.
			if (this.m_CBVonFil.Items.Count == 0)
			{
				this.m_BtnOK.Enabled = false;
				return;
			}
			if (this.m_strVonFil == null || this.m_strVonFil == string.Empty)
			{
				this.m_CBVonFil.SelectedIndex = 0;
				return;
			}
			this.m_CBVonFil.SelectedItem = this.m_strVonFil;
		}
		/// <summary>
		/// These four handlers play system sounds; their buttons start hidden.
		/// </summary>
		private void button1_Click(object sender, EventArgs e)
		{
			SystemSounds.Exclamation.Play();
		}
		private void button2_Click(object sender, EventArgs e)
		{
			SystemSounds.Hand.Play();
		}
		private void button3_Click(object sender, EventArgs e)
		{
			SystemSounds.Beep.Play();
		}
		private void button4_Click(object sender, EventArgs e)
		{
			SystemSounds.Asterisk.Play();
		}
		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}
		private void InitializeComponent()
		{
			this.components = new Container();
			Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Nr");
			Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn2 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Kurz");
			this.m_tableLayoutPanelTop = new TableLayoutPanel();
			this.m_CBVonFil = new ComboBox();
			this.button4 = new Button();
			this.button3 = new Button();
			this.button2 = new Button();
			this.m_BtnOK = new Button();
			this.m_TxBxVonFil = new TextBox();
			this.m_LblVonFil = new Label();
			this.m_LblAnFil = new Label();
			this.m_BtnCancel = new Button();
			this.m_CBAnFil = new ComboBox();
			this.button1 = new Button();
			this.ultraDataSource1 = new Infragistics.Win.UltraWinDataSource.UltraDataSource(this.components);
			this.m_tableLayoutPanelTop.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.ultraDataSource1).BeginInit();
			base.SuspendLayout();
			this.m_tableLayoutPanelTop.ColumnCount = 10;
			this.m_tableLayoutPanelTop.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 10f));
			this.m_tableLayoutPanelTop.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 10f));
			this.m_tableLayoutPanelTop.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 10f));
			this.m_tableLayoutPanelTop.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 10f));
			this.m_tableLayoutPanelTop.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 10f));
			this.m_tableLayoutPanelTop.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 10f));
			this.m_tableLayoutPanelTop.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 10.25641f));
			this.m_tableLayoutPanelTop.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 9.40171f));
			this.m_tableLayoutPanelTop.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 10f));
			this.m_tableLayoutPanelTop.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 10f));
			this.m_tableLayoutPanelTop.Controls.Add(this.m_CBVonFil, 4, 0);
			this.m_tableLayoutPanelTop.Controls.Add(this.button4, 3, 10);
			this.m_tableLayoutPanelTop.Controls.Add(this.button3, 0, 10);
			this.m_tableLayoutPanelTop.Controls.Add(this.button2, 3, 4);
			this.m_tableLayoutPanelTop.Controls.Add(this.m_BtnOK, 5, 18);
			this.m_tableLayoutPanelTop.Controls.Add(this.m_TxBxVonFil, 4, 8);
			this.m_tableLayoutPanelTop.Controls.Add(this.m_LblVonFil, 0, 0);
			this.m_tableLayoutPanelTop.Controls.Add(this.m_LblAnFil, 0, 2);
			this.m_tableLayoutPanelTop.Controls.Add(this.m_BtnCancel, 0, 18);
			this.m_tableLayoutPanelTop.Controls.Add(this.m_CBAnFil, 4, 2);
			this.m_tableLayoutPanelTop.Controls.Add(this.button1, 0, 4);
			this.m_tableLayoutPanelTop.Dock = DockStyle.Fill;
			this.m_tableLayoutPanelTop.Font = new Font("Microsoft Sans Serif", 11.25f, FontStyle.Bold, GraphicsUnit.Point, 0);
			this.m_tableLayoutPanelTop.Location = new Point(0, 0);
			this.m_tableLayoutPanelTop.Name = "m_tableLayoutPanelTop";
			this.m_tableLayoutPanelTop.RowCount = 20;
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5.284553f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 4.471545f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Percent, 5f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Absolute, 19f));
			this.m_tableLayoutPanelTop.RowStyles.Add(new RowStyle(SizeType.Absolute, 20f));
			this.m_tableLayoutPanelTop.Size = new Size(290, 609);
			this.m_tableLayoutPanelTop.TabIndex = 0;
			this.m_CBVonFil.BackColor = SystemColors.Info;
			this.m_tableLayoutPanelTop.SetColumnSpan(this.m_CBVonFil, 6);
			this.m_CBVonFil.Dock = DockStyle.Fill;
			this.m_CBVonFil.DropDownStyle = ComboBoxStyle.DropDownList;
			this.m_CBVonFil.DropDownWidth = 109;
			this.m_CBVonFil.FormattingEnabled = true;
			this.m_CBVonFil.IntegralHeight = false;
			this.m_CBVonFil.Items.AddRange(new object[]
			{
				"501",
				"502"
			});
			this.m_CBVonFil.Location = new Point(119, 3);
			this.m_CBVonFil.Name = "m_CBVonFil";
			this.m_tableLayoutPanelTop.SetRowSpan(this.m_CBVonFil, 2);
			this.m_CBVonFil.Size = new Size(168, 26);
			this.m_CBVonFil.Sorted = true;
			this.m_CBVonFil.TabIndex = 1;
			this.m_CBVonFil.Tag = "1";
			this.m_tableLayoutPanelTop.SetColumnSpan(this.button4, 3);
			this.button4.Dock = DockStyle.Fill;
			this.button4.Location = new Point(90, 303);
			this.button4.Name = "button4";
			this.m_tableLayoutPanelTop.SetRowSpan(this.button4, 3);
			this.button4.Size = new Size(81, 83);
			this.button4.TabIndex = 10;
			this.button4.Tag = "1";
			this.button4.Text = "Asterisk";
			this.button4.UseVisualStyleBackColor = true;
			this.button4.Visible = false;
			this.button4.Click += new EventHandler(this.button4_Click);
			this.m_tableLayoutPanelTop.SetColumnSpan(this.button3, 3);
			this.button3.Dock = DockStyle.Fill;
			this.button3.Location = new Point(3, 303);
			this.button3.Name = "button3";
			this.m_tableLayoutPanelTop.SetRowSpan(this.button3, 3);
			this.button3.Size = new Size(81, 83);
			this.button3.TabIndex = 9;
			this.button3.Tag = "1";
			this.button3.Text = "Beep";
			this.button3.UseVisualStyleBackColor = true;
			this.button3.Visible = false;
			this.button3.Click += new EventHandler(this.button3_Click);
			this.m_tableLayoutPanelTop.SetColumnSpan(this.button2, 3);
			this.button2.Dock = DockStyle.Fill;
			this.button2.Location = new Point(90, 123);
			this.button2.Name = "button2";
			this.m_tableLayoutPanelTop.SetRowSpan(this.button2, 3);
			this.button2.Size = new Size(81, 84);
			this.button2.TabIndex = 7;
			this.button2.Tag = "1";
			this.button2.Text = "Hand";
			this.button2.UseVisualStyleBackColor = true;
			this.button2.Visible = false;
			this.button2.Click += new EventHandler(this.button2_Click);
			this.m_BtnOK.BackColor = Color.Silver;
			this.m_tableLayoutPanelTop.SetColumnSpan(this.m_BtnOK, 5);
			this.m_BtnOK.DialogResult = DialogResult.OK;
			this.m_BtnOK.Dock = DockStyle.Fill;
			this.m_BtnOK.FlatStyle = FlatStyle.Flat;
			this.m_BtnOK.Font = new Font("Microsoft Sans Serif", 14.25f, FontStyle.Bold, GraphicsUnit.Point, 0);
			this.m_BtnOK.Location = new Point(148, 542);
			this.m_BtnOK.Name = "m_BtnOK";
			this.m_tableLayoutPanelTop.SetRowSpan(this.m_BtnOK, 2);
			this.m_BtnOK.Size = new Size(139, 64);
			this.m_BtnOK.TabIndex = 4;
			this.m_BtnOK.Text = "Auswählen";
			this.m_BtnOK.UseVisualStyleBackColor = false;
			this.m_BtnOK.Click += new EventHandler(this.BtnOK_Click);
			this.m_tableLayoutPanelTop.SetColumnSpan(this.m_TxBxVonFil, 5);
			this.m_TxBxVonFil.Dock = DockStyle.Fill;
			this.m_TxBxVonFil.Enabled = false;
			this.m_TxBxVonFil.Location = new Point(119, 243);
			this.m_TxBxVonFil.Name = "m_TxBxVonFil";
			this.m_tableLayoutPanelTop.SetRowSpan(this.m_TxBxVonFil, 2);
			this.m_TxBxVonFil.Size = new Size(137, 24);
			this.m_TxBxVonFil.TabIndex = 8;
			this.m_TxBxVonFil.Tag = "1";
			this.m_TxBxVonFil.Visible = false;
			this.m_tableLayoutPanelTop.SetColumnSpan(this.m_LblVonFil, 4);
			this.m_LblVonFil.Dock = DockStyle.Fill;
			this.m_LblVonFil.Location = new Point(3, 0);
			this.m_LblVonFil.Name = "m_LblVonFil";
			this.m_tableLayoutPanelTop.SetRowSpan(this.m_LblVonFil, 2);
			this.m_LblVonFil.Size = new Size(110, 60);
			this.m_LblVonFil.TabIndex = 0;
			this.m_LblVonFil.Tag = "1";
			this.m_LblVonFil.Text = "Von Filiale";
			this.m_tableLayoutPanelTop.SetColumnSpan(this.m_LblAnFil, 4);
			this.m_LblAnFil.Dock = DockStyle.Fill;
			this.m_LblAnFil.Location = new Point(3, 60);
			this.m_LblAnFil.Name = "m_LblAnFil";
			this.m_tableLayoutPanelTop.SetRowSpan(this.m_LblAnFil, 2);
			this.m_LblAnFil.Size = new Size(110, 60);
			this.m_LblAnFil.TabIndex = 2;
			this.m_LblAnFil.Tag = "1";
			this.m_LblAnFil.Text = "An Filiale";
			this.m_BtnCancel.BackColor = Color.Silver;
			this.m_tableLayoutPanelTop.SetColumnSpan(this.m_BtnCancel, 5);
			this.m_BtnCancel.DialogResult = DialogResult.Cancel;
			this.m_BtnCancel.Dock = DockStyle.Fill;
			this.m_BtnCancel.FlatStyle = FlatStyle.Flat;
			this.m_BtnCancel.Font = new Font("Microsoft Sans Serif", 14.25f, FontStyle.Bold, GraphicsUnit.Point, 0);
			this.m_BtnCancel.Location = new Point(3, 542);
			this.m_BtnCancel.Name = "m_BtnCancel";
			this.m_tableLayoutPanelTop.SetRowSpan(this.m_BtnCancel, 2);
			this.m_BtnCancel.Size = new Size(139, 64);
			this.m_BtnCancel.TabIndex = 5;
			this.m_BtnCancel.Text = "Abbrechen";
			this.m_BtnCancel.UseVisualStyleBackColor = false;
			this.m_CBAnFil.BackColor = SystemColors.Info;
			this.m_tableLayoutPanelTop.SetColumnSpan(this.m_CBAnFil, 6);
			this.m_CBAnFil.Dock = DockStyle.Fill;
			this.m_CBAnFil.DropDownStyle = ComboBoxStyle.DropDownList;
			this.m_CBAnFil.DropDownWidth = 109;
			this.m_CBAnFil.FormattingEnabled = true;
			this.m_CBAnFil.IntegralHeight = false;
			this.m_CBAnFil.Items.AddRange(new object[]
			{
				"501",
				"502"
			});
			this.m_CBAnFil.Location = new Point(119, 63);
			this.m_CBAnFil.Name = "m_CBAnFil";
			this.m_tableLayoutPanelTop.SetRowSpan(this.m_CBAnFil, 2);
			this.m_CBAnFil.Size = new Size(168, 26);
			this.m_CBAnFil.Sorted = true;
			this.m_CBAnFil.TabIndex = 3;
			this.m_CBAnFil.Tag = "1";
			this.m_tableLayoutPanelTop.SetColumnSpan(this.button1, 3);
			this.button1.Dock = DockStyle.Fill;
			this.button1.Location = new Point(3, 123);
			this.button1.Name = "button1";
			this.m_tableLayoutPanelTop.SetRowSpan(this.button1, 3);
			this.button1.Size = new Size(81, 84);
			this.button1.TabIndex = 6;
			this.button1.Tag = "1";
			this.button1.Text = "Exclamation";
			this.button1.UseVisualStyleBackColor = true;
			this.button1.Visible = false;
			this.button1.Click += new EventHandler(this.button1_Click);
			ultraDataColumn.DefaultValue = "";
			ultraDataColumn2.DefaultValue = "";
			this.ultraDataSource1.Band.Columns.AddRange(new object[]
			{
				ultraDataColumn,
				ultraDataColumn2
			});
			base.AcceptButton = this.m_BtnOK;
			base.AITranslateAllControls = true;
			base.AutoScaleMode = AutoScaleMode.Inherit;
			this.BackColor = SystemColors.Window;
			base.CancelButton = this.m_BtnCancel;
			base.ClientSize = new Size(290, 609);
			base.Controls.Add(this.m_tableLayoutPanelTop);
			this.Font = new Font("Microsoft Sans Serif", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
			base.FormBorderStyle = FormBorderStyle.Fixed3D;
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			base.Name = "frmUmlagernOptionen";
			base.ShowIcon = false;
			base.ShowInTaskbar = false;
			base.StartPosition = FormStartPosition.CenterScreen;
			this.Text = "Umlagern";
			base.Load += new EventHandler(this.frmUmlagernOptionen_Load);
			this.m_tableLayoutPanelTop.ResumeLayout(false);
			this.m_tableLayoutPanelTop.PerformLayout();
			((System.ComponentModel.ISupportInitialize)this.ultraDataSource1).EndInit();
			base.ResumeLayout(false);
		}
	}
}
