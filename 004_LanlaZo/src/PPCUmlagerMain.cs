/*
 * A window that lists imported transfer records in a two-level grid and lets the user import,
 * load, check, book, request and delete them. Each button handler shows the progress bar, hands
 * the form (and usually the grid) to the one PPCUmlager held in m_rfUmlager, then hides the bar;
 * that object owns the data set and does the work. After the data first binds, a selection column
 * is added to both bands. Checking a cell spreads down to child rows and up through parent
 * counters, so a parent shows checked, unchecked or mixed. The worker is disposed when the window
 * closes.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Infragistics.Win;
using Infragistics.Win.UltraWinGrid;

namespace LanlaZo
{
	public class PPCUmlagerMain : HISForm.AI_Form
	{
		/// <summary>
		/// Section name used with the next key to read the import folder from the global settings;
		/// every constructor call assigns both statics.
		/// </summary>
		protected static string m_rfStrSectionPPC;

		protected static string m_rfStrKey_PPC_DVZ_ImpWV;

		private System.Windows.Forms.Button BtnPPCLaden;

		private System.Windows.Forms.Button BtnSchliessen;

		private UltraGrid m_DataGrid;

		private Button m_BtnLoeschen;

		private Button m_BtnPruefen;

		/// <summary>
		/// True from construction until FormatiereGrid adds the selection column to the parent
		/// band; m_DataGrid_InitializeRow reads it to decide when a parent row's selection is reset
		/// to false.
		/// </summary>
		private bool m_bFirstInitAuswahl;

		private Button BtnUmlagerpuffer;

		private Button m_BtnUmlagern;

		private Button m_BtnAnfordern;

		public StatusBar m_statusBar;

		public StatusBarPanel Statustext;

		public StatusBarPanel ProgrssText;

		public ProgressBar ProgressBar;

		private Button m_btnSelAll;

		private Button m_btnSelNone;

		private System.ComponentModel.Container components;

		/// <summary>
		/// Worker that owns the data set and performs import, load, check, booking and deletion;
		/// created in the constructor and disposed in PPCUmlagerMain_Closed.
		/// </summary>
		private Umlagern.PPCUmlager m_rfUmlager;

		/// <summary>
		/// Band 0 holds the parent rows and band 1 their child rows; FormatiereGrid skips any band
		/// index the grid does not have.
		/// </summary>
		private int m_iIdxBandFilialen = 0;

		private int m_iIdxBandAufnahmen = 1;

		/// <summary>
		/// Lays out the controls and wires every click, grid and form event; the constructor
		/// replaces the captions set here with texts from DBGetText.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PPCUmlagerMain));
			this.BtnPPCLaden = new System.Windows.Forms.Button();
			this.BtnSchliessen = new System.Windows.Forms.Button();
			this.m_DataGrid = new UltraGrid();
			this.BtnUmlagerpuffer = new System.Windows.Forms.Button();
			this.m_BtnUmlagern = new System.Windows.Forms.Button();
			this.m_BtnAnfordern = new System.Windows.Forms.Button();
			this.m_BtnLoeschen = new System.Windows.Forms.Button();
			this.m_BtnPruefen = new System.Windows.Forms.Button();
			this.m_statusBar = new System.Windows.Forms.StatusBar();
			this.Statustext = new System.Windows.Forms.StatusBarPanel();
			this.ProgrssText = new System.Windows.Forms.StatusBarPanel();
			this.ProgressBar = new System.Windows.Forms.ProgressBar();
			this.m_btnSelAll = new System.Windows.Forms.Button();
			this.m_btnSelNone = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.m_DataGrid)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.Statustext)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ProgrssText)).BeginInit();
			base.SuspendLayout();
			this.BtnPPCLaden.Anchor = System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Bottom;
			this.BtnPPCLaden.Location = new System.Drawing.Point(117, 539);
			this.BtnPPCLaden.Name = "BtnPPCLaden";
			this.BtnPPCLaden.Size = new System.Drawing.Size(113, 39);
			this.BtnPPCLaden.TabIndex = 1;
			this.BtnPPCLaden.Text = "Daten &importieren";
			this.BtnPPCLaden.Click += new System.EventHandler(this.PPCLaden_Click);
			this.BtnSchliessen.Anchor = System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Bottom;
			this.BtnSchliessen.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.BtnSchliessen.Location = new System.Drawing.Point(704, 539);
			this.BtnSchliessen.Name = "BtnSchliessen";
			this.BtnSchliessen.Size = new System.Drawing.Size(87, 39);
			this.BtnSchliessen.TabIndex = 9;
			this.BtnSchliessen.Text = "&Schließen";
			this.BtnSchliessen.Click += new System.EventHandler(this.button1_Click);
			this.m_DataGrid.Anchor = System.Windows.Forms.AnchorStyles.Right | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Top;
			this.m_DataGrid.Location = new System.Drawing.Point(0, 0);
			this.m_DataGrid.Name = "m_DataGrid";
			this.m_DataGrid.Size = new System.Drawing.Size(984, 532);
			this.m_DataGrid.TabIndex = 11;
			this.m_DataGrid.UseFlatMode = Infragistics.Win.DefaultableBoolean.True;
			this.m_DataGrid.InitializeLayout += new InitializeLayoutEventHandler(this.DataGrid_InitializeLayout);
			this.m_DataGrid.InitializeRow += new InitializeRowEventHandler(this.m_DataGrid_InitializeRow);
			this.BtnUmlagerpuffer.Anchor = System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Bottom;
			this.BtnUmlagerpuffer.Location = new System.Drawing.Point(6, 539);
			this.BtnUmlagerpuffer.Name = "BtnUmlagerpuffer";
			this.BtnUmlagerpuffer.Size = new System.Drawing.Size(111, 39);
			this.BtnUmlagerpuffer.TabIndex = 0;
			this.BtnUmlagerpuffer.Text = "&Verschiebungen anzeigen";
			this.BtnUmlagerpuffer.Click += new System.EventHandler(this.BtnInventurpuffer_Click);
			this.m_BtnUmlagern.Anchor = System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Bottom;
			this.m_BtnUmlagern.Location = new System.Drawing.Point(349, 539);
			this.m_BtnUmlagern.Name = "m_BtnUmlagern";
			this.m_BtnUmlagern.Size = new System.Drawing.Size(87, 39);
			this.m_BtnUmlagern.TabIndex = 5;
			this.m_BtnUmlagern.Text = "&Umlagern";
			this.m_BtnUmlagern.Click += new System.EventHandler(this.BtnUmlagern_Click);
			this.m_BtnAnfordern.Anchor = System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Bottom;
			this.m_BtnAnfordern.Location = new System.Drawing.Point(436, 539);
			this.m_BtnAnfordern.Name = "m_BtnAnfordern";
			this.m_BtnAnfordern.Size = new System.Drawing.Size(86, 39);
			this.m_BtnAnfordern.TabIndex = 6;
			this.m_BtnAnfordern.Text = "&Anfordern";
			this.m_BtnAnfordern.Click += new System.EventHandler(this.BtnAnfordern_Click);
			this.m_BtnLoeschen.Anchor = System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Bottom;
			this.m_BtnLoeschen.Location = new System.Drawing.Point(522, 539);
			this.m_BtnLoeschen.Name = "m_BtnLoeschen";
			this.m_BtnLoeschen.Size = new System.Drawing.Size(87, 39);
			this.m_BtnLoeschen.TabIndex = 7;
			this.m_BtnLoeschen.Text = "&Löschen";
			this.m_BtnLoeschen.Click += new System.EventHandler(this.m_BtnLoeschen_Click);
			this.m_BtnPruefen.Anchor = System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Bottom;
			this.m_BtnPruefen.Location = new System.Drawing.Point(609, 539);
			this.m_BtnPruefen.Name = "m_BtnPruefen";
			this.m_BtnPruefen.Size = new System.Drawing.Size(87, 39);
			this.m_BtnPruefen.TabIndex = 8;
			this.m_BtnPruefen.Text = " &Prüfen";
			this.m_BtnPruefen.Click += new System.EventHandler(this.m_BtnPruefen_Click);
			this.m_statusBar.Location = new System.Drawing.Point(0, 583);
			this.m_statusBar.Name = "m_statusBar";
			this.m_statusBar.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {this.Statustext, this.ProgrssText});
			this.m_statusBar.ShowPanels = true;
			this.m_statusBar.Size = new System.Drawing.Size(984, 23);
			this.m_statusBar.TabIndex = 9;
			this.m_statusBar.Text = "Bereit";
			this.Statustext.MinWidth = 506;
			this.Statustext.Name = "Statustext";
			this.Statustext.Text = "Bereit";
			this.Statustext.Width = 506;
			this.ProgrssText.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
			this.ProgrssText.Name = "ProgrssText";
			this.ProgrssText.Width = 461;
			this.ProgressBar.Anchor = System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Bottom;
			this.ProgressBar.Cursor = System.Windows.Forms.Cursors.Default;
			this.ProgressBar.Enabled = false;
			this.ProgressBar.Location = new System.Drawing.Point(0, 585);
			this.ProgressBar.Name = "ProgressBar";
			this.ProgressBar.Size = new System.Drawing.Size(420, 21);
			this.ProgressBar.TabIndex = 10;
			this.ProgressBar.Value = 50;
			this.ProgressBar.Visible = false;
			this.m_btnSelAll.Anchor = System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Bottom;
			this.m_btnSelAll.Location = new System.Drawing.Point(230, 539);
			this.m_btnSelAll.Name = "m_btnSelAll";
			this.m_btnSelAll.Size = new System.Drawing.Size(112, 20);
			this.m_btnSelAll.TabIndex = 3;
			this.m_btnSelAll.Text = "alle aus&wählen";
			this.m_btnSelAll.Click += new System.EventHandler(this.OnBtnSelAll_Click);
			this.m_btnSelNone.Anchor = System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Bottom;
			this.m_btnSelNone.Location = new System.Drawing.Point(230, 559);
			this.m_btnSelNone.Name = "m_btnSelNone";
			this.m_btnSelNone.Size = new System.Drawing.Size(112, 19);
			this.m_btnSelNone.TabIndex = 4;
			this.m_btnSelNone.Text = "&nichts auswählen";
			this.m_btnSelNone.Click += new System.EventHandler(this.OnBtnSelNone_Click);
			// 
			// PPCUmlagerMain
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.BtnSchliessen;
			this.ClientSize = new System.Drawing.Size(984, 606);
			this.Controls.Add(this.m_btnSelAll);
			this.Controls.Add(this.ProgressBar);
			this.Controls.Add(this.m_statusBar);
			this.Controls.Add(this.m_DataGrid);
			this.Controls.Add(this.BtnPPCLaden);
			this.Controls.Add(this.BtnSchliessen);
			this.Controls.Add(this.BtnUmlagerpuffer);
			this.Controls.Add(this.m_BtnUmlagern);
			this.Controls.Add(this.m_BtnAnfordern);
			this.Controls.Add(this.m_BtnLoeschen);
			this.Controls.Add(this.m_BtnPruefen);
			this.Controls.Add(this.m_btnSelNone);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MinimumSize = new System.Drawing.Size(707, 406);
			this.Name = "PPCUmlagerMain";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Importierte Warenverschiebungen";
			this.Closed += new System.EventHandler(this.PPCUmlagerMain_Closed);
			this.Load += new System.EventHandler(this.PPCInventurMain_Load);
			((System.ComponentModel.ISupportInitialize)(this.m_DataGrid)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.Statustext)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ProgrssText)).EndInit();
			this.ResumeLayout(false);
		}

		/// <summary>
		/// If any step throws, bInitOk stays false and the finally block disposes the form before
		/// the exception propagates.
		/// </summary>
		public PPCUmlagerMain()
			: base()
		{
			this.m_iIdxBandFilialen = 0;
			this.m_iIdxBandAufnahmen = 1;
			bool bInitOk = false;
			try
			{
				this.InitializeComponent();
				// Captions come from DBGetText, where the third argument picks the text; 8 feeds
				// both the status bar and its first panel, and 0 is the window title.
				this.BtnPPCLaden.Text = TaldeVik.DBCode.DBGetText(101, 8, 1);
				this.BtnSchliessen.Text = TaldeVik.DBCode.DBGetText(101, 8, 2);
				this.BtnUmlagerpuffer.Text = TaldeVik.DBCode.DBGetText(101, 8, 3);
				this.m_BtnUmlagern.Text = TaldeVik.DBCode.DBGetText(101, 8, 4);
				this.m_BtnAnfordern.Text = TaldeVik.DBCode.DBGetText(101, 8, 5);
				this.m_BtnLoeschen.Text = TaldeVik.DBCode.DBGetText(101, 8, 6);
				this.m_BtnPruefen.Text = TaldeVik.DBCode.DBGetText(101, 8, 7);
				this.m_statusBar.Text = TaldeVik.DBCode.DBGetText(101, 8, 8);
				this.Statustext.Text = TaldeVik.DBCode.DBGetText(101, 8, 8);
				this.m_btnSelAll.Text = TaldeVik.DBCode.DBGetText(101, 8, 9);
				this.m_btnSelNone.Text = TaldeVik.DBCode.DBGetText(101, 8, 10);
				this.Text = TaldeVik.DBCode.DBGetText(101, 8, 0);
				this.m_DataGrid.CellChange += new CellEventHandler(this.DataGrid_CellChange);
				// Leaving DataSource null makes BtnInventurpuffer_Click bind and format the grid
				// on its first click only.
				this.m_DataGrid.DataSource = null;
				this.m_bFirstInitAuswahl = true;
				this.m_rfUmlager = new Umlagern.PPCUmlager();
				PPCUmlagerMain.m_rfStrSectionPPC = "LanlaZo";
				PPCUmlagerMain.m_rfStrKey_PPC_DVZ_ImpWV = "DVZ_ImpWV";
				bInitOk = true;
			}
			finally
			{
				if (!bInitOk)
				{
					base.Dispose(true);
				}
			}
		}

		static PPCUmlagerMain()
		{
		}

		/// <summary>
		/// Picks one of three import calls. If PPC_WvImport is above zero, the user answers
		/// Yes/No/Cancel: Cancel aborts and No falls back to 0. With 0, a set HISASP variable leads
		/// to a folder dialog; otherwise a second Yes/No/Cancel question whose answer becomes the
		/// bool argument.
		/// </summary>
		private void PPCLaden_Click(object sender, System.EventArgs e)
		{
			DialogResult dialogResult = default(DialogResult);
			int iRet = 0;
			bool bHisAsp = false;
			string strOrdner = null;
			int lWvImport = MiroRo.Misc.AI_Einstellungen.PPC_WvImport;
			if (lWvImport > 0)
			{
				dialogResult = MessageBox.Show(TaldeVik.DBCode.DBGetText(101, 8, 11), this.Text, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
				if (dialogResult == DialogResult.Cancel)
				{
					return;
				}
				if (dialogResult == DialogResult.No)
				{
					lWvImport = 0;
				}
			}
			if (lWvImport == 0)
			{
				bHisAsp = this.istHisAsp();
				if (!bHisAsp)
				{
					dialogResult = MessageBox.Show(TaldeVik.DBCode.DBGetText(101, 8, 12), this.Text, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
				}
				else
				{
					if (!Module1.MyFolderBrowserDialog(this, TaldeVik.DBCode.DBGetText(101, 8, 13), false, PPCUmlagerMain.m_rfStrKey_PPC_DVZ_ImpWV))
					{
						return;
					}
					dialogResult = DialogResult.OK;
					// Processes pending window messages so the form can repaint after the dialog
					// closes, before the folder setting is read.
					Application.DoEvents();
					// Reads the folder from the same section and key the dialog was given; an
					// empty value aborts the import.
					strOrdner = MiroRo.MiroRoNET.GetIniArbGlobal(PPCUmlagerMain.m_rfStrSectionPPC, PPCUmlagerMain.m_rfStrKey_PPC_DVZ_ImpWV, "");
					if (strOrdner.Length <= 0)
					{
						return;
					}
				}
				if (dialogResult == DialogResult.Cancel)
				{
					return;
				}
			}
			this.m_rfUmlager.refreshDataSetTables();
			this.ShowProgress(true);
			if (lWvImport != 0)
			{
				iRet = this.m_rfUmlager.importUmlagerdaten(this, lWvImport);
			}
			else if (bHisAsp)
			{
				iRet = this.m_rfUmlager.importUmlagerdaten(this, strOrdner);
			}
			else
			{
				iRet = this.m_rfUmlager.importUmlagerdaten(this, dialogResult == DialogResult.Yes);
			}
			this.ShowProgress(false);
			// Result codes: -1 gives a message that depends on the import source, -2 and -5 each
			// have their own text, and -3 and -4 show nothing. From 2 upward the count goes into
			// the message, so iRet = 3 formats text 19 with 3. Exactly 1 gives text 20, and 0 or
			// any other negative value gives text 21.
			if (iRet == -1)
			{
				if (lWvImport == 0)
				{
					if (bHisAsp)
					{
						MessageBox.Show(TaldeVik.DBCode.DBGetText(101, 8, 14));
					}
					else
					{
						MessageBox.Show(TaldeVik.DBCode.DBGetText(101, 8, 15));
					}
				}
				else
				{
					MessageBox.Show(TaldeVik.DBCode.DBGetText(101, 8, 16));
				}
			}
			else if (iRet == -2)
			{
				MessageBox.Show(TaldeVik.DBCode.DBGetText(101, 8, 17));
			}
			else if (iRet != -3 && iRet != -4)
			{
				if (iRet == -5)
				{
					MessageBox.Show(TaldeVik.DBCode.DBGetText(101, 8, 18));
				}
				else if (iRet >= 2)
				{
					MessageBox.Show(TaldeVik.DBCode.DBGetText(101, 8, 19, iRet));
				}
				else if (iRet >= 1)
				{
					MessageBox.Show(TaldeVik.DBCode.DBGetText(101, 8, 20));
				}
				else
				{
					MessageBox.Show(TaldeVik.DBCode.DBGetText(101, 8, 21));
				}
			}
		}

		private void button1_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void DataGrid_InitializeLayout(object sender, InitializeLayoutEventArgs e)
		{
		}

		/// <summary>
		/// Refills the worker's data set. Only the first click, while DataSource is still null,
		/// binds and formats the grid; later clicks keep the existing binding and columns.
		/// </summary>
		private void BtnInventurpuffer_Click(object sender, System.EventArgs e)
		{
			this.m_rfUmlager.makeDataSet();
			this.ShowProgress(true);
			this.m_rfUmlager.ladeDaten(this);
			this.ShowProgress(false);
			if (this.m_DataGrid.DataSource == null)
			{
				this.m_DataGrid.DataSource = this.m_rfUmlager.getDataSet();
				this.FormatiereGrid();
			}
		}

		/// <summary>
		/// Adds a bool selection column at position 0 to each band the grid has, then hides the
		/// parent band's counter columns and sets alignment and header texts.
		/// </summary>
		private void FormatiereGrid()
		{
			int bandIdx = this.m_iIdxBandFilialen;
			if (this.m_DataGrid.DisplayLayout.Bands.Count > bandIdx)
			{
				UltraGridBand ultraGridBand = this.m_DataGrid.DisplayLayout.Bands[bandIdx];
				UltraGridColumn ultraGridColumn = ultraGridBand.Columns.Add(Umlagern.PPCUmlager.s_rfColAuswahl);
				// From here on, InitializeRow resets new parent rows to unchecked.
				this.m_bFirstInitAuswahl = false;
				ultraGridColumn.DataType = typeof(bool);
				ultraGridColumn.Header.VisiblePosition = 0;
				// The tri-state style lets a parent display null, which setCheckParent writes when
				// only some children are checked.
				ultraGridColumn.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.TriStateCheckBox;
				ultraGridColumn.Header.Caption = TaldeVik.DBCode.DBGetText(101,8,31);
				Color lightYellow = Color.LightYellow;
				ultraGridBand.Override.CellAppearance.BackColor = lightYellow;
				ultraGridBand.Columns[this.m_rfUmlager.m_rfColCheckedAufnahmen].Hidden = true;
				ultraGridBand.Columns[this.m_rfUmlager.m_rfColAnzAufnahmen].Hidden = true;
				ultraGridBand.Columns[this.m_rfUmlager.m_rfColGebucht].CellAppearance.TextHAlign = HAlign.Right;
				this.m_DataGrid.DisplayLayout.Bands[this.m_iIdxBandFilialen].Columns[this.m_rfUmlager.m_rfColMenge].CellAppearance.TextHAlign = HAlign.Right;
				ultraGridBand.Columns[this.m_rfUmlager.m_rfColVonFiliale].Header.Caption = TaldeVik.DBCode.DBGetText(101,8,32);
				ultraGridBand.Columns[this.m_rfUmlager.m_rfColAnFiliale].Header.Caption = TaldeVik.DBCode.DBGetText(101,8,33);
				ultraGridBand.Columns[this.m_rfUmlager.m_rfColMenge].Header.Caption = TaldeVik.DBCode.DBGetText(101,8,34);
				ultraGridBand.Columns[this.m_rfUmlager.m_rfColGebucht].Header.Caption = TaldeVik.DBCode.DBGetText(101,8,35);
			}
			int bandIdx2 = this.m_iIdxBandAufnahmen;
			if (this.m_DataGrid.DisplayLayout.Bands.Count > bandIdx2)
			{
				UltraGridBand ultraGridBand2 = this.m_DataGrid.DisplayLayout.Bands[bandIdx2];
				UltraGridColumn ultraGridColumn2 = ultraGridBand2.Columns.Add(Umlagern.PPCUmlager.s_rfColAuswahl);
				ultraGridColumn2.DataType = typeof(bool);
				ultraGridColumn2.Header.VisiblePosition = 0;
				ultraGridColumn2.Header.Caption = TaldeVik.DBCode.DBGetText(101,8,31);
				ultraGridBand2.Columns[this.m_rfUmlager.m_rfColRecNo].Hidden = true;
				ultraGridBand2.Columns[this.m_rfUmlager.m_rfColGrInd].Hidden = true;
				ultraGridBand2.Columns[this.m_rfUmlager.m_rfColMenge].CellAppearance.TextHAlign = HAlign.Right;
				ultraGridBand2.Columns[this.m_rfUmlager.m_rfColDatum].CellAppearance.TextHAlign = HAlign.Center;
				ultraGridBand2.Columns[this.m_rfUmlager.m_rfColZeit].CellAppearance.TextHAlign = HAlign.Center;
				ultraGridBand2.Columns[this.m_rfUmlager.m_rfColGebucht].CellAppearance.TextHAlign = HAlign.Center;
				ultraGridBand2.Columns[this.m_rfUmlager.m_rfColVonFiliale].Header.Caption = TaldeVik.DBCode.DBGetText(101,8,32);
				ultraGridBand2.Columns[this.m_rfUmlager.m_rfColAnFiliale].Header.Caption = TaldeVik.DBCode.DBGetText(101,8,33);
				ultraGridBand2.Columns[this.m_rfUmlager.m_rfColMenge].Header.Caption = TaldeVik.DBCode.DBGetText(101,8,34);
				ultraGridBand2.Columns[this.m_rfUmlager.m_rfColGebucht].Header.Caption = TaldeVik.DBCode.DBGetText(101,8,35);
				ultraGridBand2.Columns[this.m_rfUmlager.m_rfColArtikel].Header.Caption = TaldeVik.DBCode.DBGetText(101,8,36);
				ultraGridBand2.Columns[this.m_rfUmlager.m_rfColGroesse].Header.Caption = TaldeVik.DBCode.DBGetText(101,8,37);
				ultraGridBand2.Columns[this.m_rfUmlager.m_rfColDatum].Header.Caption = TaldeVik.DBCode.DBGetText(101,8,38);
				ultraGridBand2.Columns[this.m_rfUmlager.m_rfColZeit].Header.Caption = TaldeVik.DBCode.DBGetText(101,8,39);
			}
		}

		private void PPCInventurMain_Load(object sender, System.EventArgs e)
		{
		}

		private void DataGrid_ClickCellButton(object sender, CellEventArgs e)
		{
		}

		/// <summary>
		/// Acts only on the selection column. The cell's current Value is taken as the state before
		/// the click, so the new state is its negation, and null (mixed) becomes true. Updates are
		/// batched between BeginUpdate and EndUpdate, and the wait cursor is restored even if
		/// propagation throws.
		/// </summary>
		private void DataGrid_CellChange(object sender, CellEventArgs e)
		{
			if (e.Cell.Column.Key.CompareTo(Umlagern.PPCUmlager.s_rfColAuswahl) == 0)
			{
				this.Cursor = Cursors.WaitCursor;
				try
				{
					bool bCheck = (e.Cell.Value == null) ? true : (!Convert.ToBoolean(e.Cell.Value));
					this.m_DataGrid.BeginUpdate();
					int lCheckedOld = this.setCheckAuswahl(e.Cell, bCheck);
					this.setCheckParent(e.Cell, lCheckedOld, bCheck);
					this.m_DataGrid.EndUpdate();
				}
				finally
				{
					this.Cursor = Cursors.Default;
				}
			}
		}

		/// <summary>
		/// Sets a cell and its whole subtree to bCheck and returns the checked count the row had
		/// before. A leaf has no stored count, so it returns the opposite of bCheck as 0 or 1. A
		/// parent returns its stored count, then sets it to its total (checking) or 0 (unchecking).
		/// Example: a parent with 4 records, 1 checked, checked again returns 1 and stores 4.
		/// </summary>
		private int setCheckAuswahl(UltraGridCell rfCell, [MarshalAs(UnmanagedType.U1)] bool bCheck)
		{
			int returnValue;
			if (rfCell.Row.ChildBands == null)
			{
				returnValue = (!bCheck) ? 1 : 0;
			}
			else
			{
				returnValue = (int)rfCell.Row.Cells[this.m_rfUmlager.m_rfColCheckedAufnahmen].Value;
				int iCheckedNew;
				if (bCheck)
				{
					iCheckedNew = (int)rfCell.Row.Cells[this.m_rfUmlager.m_rfColAnzAufnahmen].Value;
				}
				else
				{
					iCheckedNew = 0;
				}
				rfCell.Row.Cells[this.m_rfUmlager.m_rfColCheckedAufnahmen].Value = iCheckedNew;
				int iChildBand = 0;
				if (0 < rfCell.Row.ChildBands.Count)
				{
					do
					{
						UltraGridChildBand ultraGridChildBand = rfCell.Row.ChildBands[iChildBand];
						if (ultraGridChildBand.Rows != null)
						{
							Trace.WriteLine(string.Format("Anzahl Kindzeilen {0}", ultraGridChildBand.Rows.Count));
							int iChildRow = 0;
							if (0 < ultraGridChildBand.Rows.Count)
							{
								do
								{
									UltraGridRow ultraGridRow = ultraGridChildBand.Rows[iChildRow];
									// Recursing through every child row keeps each nested parent's
									// count consistent with its children.
									this.setCheckAuswahl(ultraGridRow.Cells[Umlagern.PPCUmlager.s_rfColAuswahl], bCheck);
									iChildRow++;
								}
								while (iChildRow < ultraGridChildBand.Rows.Count);
							}
						}
						iChildBand++;
					}
					while (iChildBand < rfCell.Row.ChildBands.Count);
				}
			}
			rfCell.Value = bCheck;
			return returnValue;
		}

		/// <summary>
		/// Walks from the changed row up to the top, adjusting each ancestor's checked count by the
		/// change below it. For a leaf the change is -1 when its old count was 1, otherwise +1; for
		/// a parent it is its new count minus lCheckedOld. A count of 0 sets false, a full count
		/// sets true, anything else null. Example: a parent with 3 records, 2 checked, gains a
		/// checked leaf, giving 3 and true.
		/// </summary>
		private void setCheckParent(UltraGridCell rfCell, int lCheckedOld, [MarshalAs(UnmanagedType.U1)] bool bCheck)
		{
			if (rfCell.Row.ParentRow != null)
			{
				do
				{
					int iParentAnzAufnahmen = (int)rfCell.Row.ParentRow.Cells[this.m_rfUmlager.m_rfColAnzAufnahmen].Value;
					int iParentCheckedOld = (int)rfCell.Row.ParentRow.Cells[this.m_rfUmlager.m_rfColCheckedAufnahmen].Value;
					int iDelta;
					if (rfCell.Row.ChildBands == null)
					{
						iDelta = -1;
						if (lCheckedOld != 1)
						{
							iDelta = -iDelta;
						}
					}
					else
					{
						iDelta = (int)rfCell.Row.Cells[this.m_rfUmlager.m_rfColCheckedAufnahmen].Value - lCheckedOld;
					}
					int iParentCheckedNew = iDelta + iParentCheckedOld;
					if (iParentCheckedNew == 0)
					{
						rfCell.Row.ParentRow.Cells[Umlagern.PPCUmlager.s_rfColAuswahl].Value = false;
					}
					else if (iParentCheckedNew == iParentAnzAufnahmen)
					{
						rfCell.Row.ParentRow.Cells[Umlagern.PPCUmlager.s_rfColAuswahl].Value = true;
					}
					else
					{
						rfCell.Row.ParentRow.Cells[Umlagern.PPCUmlager.s_rfColAuswahl].Value = null;
					}
					rfCell.Row.ParentRow.Cells[this.m_rfUmlager.m_rfColCheckedAufnahmen].Value = iParentCheckedNew;
					// The ancestor's old count becomes the baseline for the next level up.
					lCheckedOld = iParentCheckedOld;
					rfCell = rfCell.Row.ParentRow.Cells[Umlagern.PPCUmlager.s_rfColAuswahl];
				}
				while (rfCell.Row.ParentRow != null);
			}
		}

		private void m_BtnPruefen_Click(object sender, System.EventArgs e)
		{
			this.ShowProgress(true);
			this.m_rfUmlager.pruefeDaten(this, this.m_DataGrid);
			this.ShowProgress(false);
		}

		/// <summary>
		/// Books the selection after the print options dialog confirms; the true argument and the
		/// dialog flags select this mode, and BtnAnfordern_Click passes false.
		/// </summary>
		private void BtnUmlagern_Click(object sender, System.EventArgs e)
		{
			LanlaZo.PPCDruckAbfrageForm pPCDruckAbfrageForm = new PPCDruckAbfrageForm(true);
			if (pPCDruckAbfrageForm.ShowDialog() == DialogResult.OK)
			{
				this.ShowProgress(true);
				this.m_rfUmlager.bucheDaten(this, this.m_DataGrid, true, pPCDruckAbfrageForm.m_bLiefDruck, pPCDruckAbfrageForm.m_bBestaet, pPCDruckAbfrageForm.m_bLoeschen);
				this.ShowProgress(false);
			}
		}

		private void BtnAnfordern_Click(object sender, System.EventArgs e)
		{
			LanlaZo.PPCDruckAbfrageForm pPCDruckAbfrageForm = new PPCDruckAbfrageForm(false);
			if (pPCDruckAbfrageForm.ShowDialog() == DialogResult.OK)
			{
				this.ShowProgress(true);
				this.m_rfUmlager.bucheDaten(this, this.m_DataGrid, false, pPCDruckAbfrageForm.m_bLiefDruck, pPCDruckAbfrageForm.m_bBestaet, pPCDruckAbfrageForm.m_bLoeschen);
				this.ShowProgress(false);
			}
		}

		/// <summary>
		/// Deletes only after the user confirms with Yes.
		/// </summary>
		private void m_BtnLoeschen_Click(object sender, System.EventArgs e)
		{
			if (Interaction.MsgBox(TaldeVik.DBCode.DBGetText(101, 8, 22), MsgBoxStyle.YesNo | MsgBoxStyle.Question, this.Text) == MsgBoxResult.Yes)
			{
				this.ShowProgress(true);
				this.m_rfUmlager.loescheDaten(this, this.m_DataGrid);
				this.ShowProgress(false);
			}
		}

		/// <summary>
		/// Resets the selection of parent-band rows that have child bands. On a first
		/// initialization this happens only after FormatiereGrid has run; on re-initialization only
		/// while the flag is still true.
		/// </summary>
		private void m_DataGrid_InitializeRow(object sender, InitializeRowEventArgs e)
		{
			UltraGridRow row = e.Row;
			if (row.ChildBands != null)
			{
				if (!e.ReInitialize)
				{
					if (string.Compare(row.Band.Key, this.m_rfUmlager.m_rfBandKeyFilialen) == 0 && !this.m_bFirstInitAuswahl)
					{
						row.Cells[Umlagern.PPCUmlager.s_rfColAuswahl].Value = false;
					}
				}
				else if (string.Compare(row.Band.Key, this.m_rfUmlager.m_rfBandKeyFilialen) == 0 && this.m_bFirstInitAuswahl)
				{
					row.Cells[Umlagern.PPCUmlager.s_rfColAuswahl].Value = false;
				}
			}
		}

		/// <summary>
		/// Hiding also clears the progress text panel.
		/// </summary>
		private void ShowProgress([MarshalAs(UnmanagedType.U1)] bool bShow)
		{
			if (bShow)
			{
				this.ProgressBar.Enabled = true;
				this.ProgressBar.Visible = true;
			}
			else
			{
				this.ProgrssText.Text = "";
				this.ProgressBar.Enabled = false;
				this.ProgressBar.Visible = false;
			}
		}

		private void OnBtnSelAll_Click(object sender, System.EventArgs e)
		{
			this.OnSelAll(true);
		}

		private void OnBtnSelNone_Click(object sender, System.EventArgs e)
		{
			this.OnSelAll(false);
		}

		/// <summary>
		/// Visits only top-level rows; setCheckAuswahl recurses into their children and sets their
		/// counts, and top-level rows have no parent to update.
		/// </summary>
		private void OnSelAll([MarshalAs(UnmanagedType.U1)] bool bAlle)
		{
			int iRow = 0;
			if (0 < this.m_DataGrid.Rows.Count)
			{
				do
				{
					UltraGridCell cell = this.m_DataGrid.Rows[iRow].Cells[Umlagern.PPCUmlager.s_rfColAuswahl];
					this.setCheckAuswahl(cell, bAlle);
					iRow++;
				}
				while (iRow < this.m_DataGrid.Rows.Count);
			}
		}

		/// <summary>
		/// True whenever HISASP is defined, including with an empty value.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		private bool istHisAsp()
		{
			int result;
			if (Environment.GetEnvironmentVariable("HISASP") != null)
			{
				result = 1;
			}
			else
			{
				result = 0;
			}
			return (byte)result != 0;
		}

		/// <summary>
		/// Releases the worker when the window closes.
		/// </summary>
		private void PPCUmlagerMain_Closed(object sender, System.EventArgs e)
		{
			if (this.m_rfUmlager != null)
			{
				((IDisposable)this.m_rfUmlager).Dispose();
			}
		}
	}
}
