/*
 * Dialog that finds one article by one of four numbers and then lets the user pick one of its
 * sizes, handing the article's ident number and a size position back to the caller. Return in
 * ProcessCmdKey searches with whichever field has focus. It moves on to the next field when that
 * field is empty, and to the size combo once an article is loaded. Entering the size combo fills
 * it from that article, or first looks one up from the fields itself when none is loaded. Entering
 * any number field drops the loaded article, so editing a number forces a fresh lookup. The OK
 * button copies the result into the public fields m_strIArtNr and m_iGrPos, and the static
 * s_InitCtrl makes the next instance start in the field last searched.
 */
using System;
using System.IO;
using System.Data;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using TaldeVik;
using HisExc;
using HisGui;
using MiroRo.Artikel;
using MiroRo.Misc;

//------------------------------------------------------------------------------
// File:          @(#) PPCInventurArtikelNr.cs
//
// Description:   Hier wird der Artikel gesucht. 
//------------------------------------------------------------------------------
namespace LanlaZo {
    /// <summary>
    /// Summary description for PPCInventurArtikelNr.
    /// Hier wird der Artikel gesucht. 
    /// </summary>
    public class PPCInventurArtikelNr : HISForm.AI_Form {
        /// <summary>
        /// 
        /// </summary>
        private HISForm.AI_Label     m_LblText;
        /// <summary>
        /// 
        /// </summary>
        private System.Windows.Forms.GroupBox m_GrpBoxArtikel;
        /// <summary>
        /// 
        /// </summary>
        private System.Windows.Forms.GroupBox m_GrpBoxGroesse;
        /// <summary>
        /// 
        /// </summary>
        private HISForm.AI_Label     m_LblArtikelnummer;
        /// <summary>
        /// 
        /// </summary>
        private HISForm.AI_Button    m_BtnOK;
        /// <summary>
        /// 
        /// </summary>
        private HISForm.AI_Button    m_BtnCancel;
        /// <summary>
        /// 
        /// </summary>
        private System.Windows.Forms.TextBox       m_TxBxIdentnummer;
        /// <summary>
        /// 
        /// </summary>
        private HISForm.AI_Label     m_LblIdentnummer;
        /// <summary>
        /// 
        /// </summary>
        private System.Windows.Forms.TextBox       m_TxBxFabrikartikelnummer;
        /// <summary>
        /// 
        /// </summary>
        private HISForm.AI_Label     m_LblFabrikartikelnummer;
        /// <summary>
        /// 
        /// </summary>
        private System.Windows.Forms.TextBox       m_TxBxKatalognummer;
        /// <summary>
        /// 
        /// </summary>
        private HISForm.AI_Label     m_LblKatalognummer;
        /// <summary>
        /// 
        /// </summary>
        private HISForm.AI_Label     m_LblGroesse;
        /// <summary>
        /// 
        /// </summary>
        private System.Windows.Forms.ComboBox m_CBGroesse;
        /// <summary>
        /// 
        /// </summary>
        private Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit m_MaskArtikelnummer;
        /// <summary>
        /// 
        /// </summary>
        private MiroRo.Artikel.AI_Artikel m_Artikel;
        /// <summary>
        /// 
        /// </summary>
        public string m_strIArtNr;
        /// <summary>
        /// 
        /// </summary>
        public int    m_iGrPos;
        /// <summary>
        /// 
        /// </summary>
        private System.ComponentModel.Container components;
        /// <summary>
        /// 
        /// </summary>
        private static System.Windows.Forms.Control s_InitCtrl = null;
        /// <summary>
        /// 
        /// </summary>
        public PPCInventurArtikelNr() : base()
        {
            // The caller reads m_strIArtNr and m_iGrPos after the dialog closes with OK; only
            // BtnOK_Click sets them, so a cancelled dialog leaves them at the null and 0 set here.
            try {
                m_Artikel   = null;
                m_strIArtNr = null;
                m_iGrPos    = 0;
                InitializeComponent();
            } catch {
                // If building the controls throws, the half-built form is disposed before the
                // exception is passed on, so no instance reaches the caller.
                Dispose();
                throw;
            }
        }
        /// <summary>
        /// 
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PPCInventurArtikelNr));
            this.m_LblText = new HISForm.AI_Label();
            this.m_GrpBoxArtikel = new System.Windows.Forms.GroupBox();
            this.m_MaskArtikelnummer = new Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit();
            this.m_LblArtikelnummer = new HISForm.AI_Label();
            this.m_TxBxIdentnummer = new System.Windows.Forms.TextBox();
            this.m_LblIdentnummer = new HISForm.AI_Label();
            this.m_TxBxFabrikartikelnummer = new System.Windows.Forms.TextBox();
            this.m_LblFabrikartikelnummer = new HISForm.AI_Label();
            this.m_LblKatalognummer = new HISForm.AI_Label();
            this.m_TxBxKatalognummer = new System.Windows.Forms.TextBox();
            this.m_GrpBoxGroesse = new System.Windows.Forms.GroupBox();
            this.m_CBGroesse = new System.Windows.Forms.ComboBox();
            this.m_LblGroesse = new HISForm.AI_Label();
            this.m_BtnOK = new HISForm.AI_Button();
            this.m_BtnCancel = new HISForm.AI_Button();
            this.m_GrpBoxArtikel.SuspendLayout();
            this.m_GrpBoxGroesse.SuspendLayout();
            this.SuspendLayout();
            // 
            // m_LblText
            // 
            this.m_LblText.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.m_LblText.Location = new System.Drawing.Point(16, 24);
            this.m_LblText.Name = "m_LblText";
            this.m_LblText.Size = new System.Drawing.Size(351, 48);
            this.m_LblText.TabIndex = 0;
            this.m_LblText.Text = "Geben Sie zuerst eine der folgenden Nummern ein, um den Artikel zu suchen. Dann" +
                " wählen Sie die Größe.";
            // 
            // m_GrpBoxArtikel
            // 
            this.m_GrpBoxArtikel.Controls.Add(this.m_MaskArtikelnummer);
            this.m_GrpBoxArtikel.Controls.Add(this.m_LblArtikelnummer);
            this.m_GrpBoxArtikel.Controls.Add(this.m_TxBxIdentnummer);
            this.m_GrpBoxArtikel.Controls.Add(this.m_LblIdentnummer);
            this.m_GrpBoxArtikel.Controls.Add(this.m_TxBxFabrikartikelnummer);
            this.m_GrpBoxArtikel.Controls.Add(this.m_LblFabrikartikelnummer);
            this.m_GrpBoxArtikel.Controls.Add(this.m_LblKatalognummer);
            this.m_GrpBoxArtikel.Controls.Add(this.m_TxBxKatalognummer);
            this.m_GrpBoxArtikel.Location = new System.Drawing.Point(14, 88);
            this.m_GrpBoxArtikel.Name = "m_GrpBoxArtikel";
            this.m_GrpBoxArtikel.Size = new System.Drawing.Size(351, 216);
            this.m_GrpBoxArtikel.TabIndex = 1;
            this.m_GrpBoxArtikel.TabStop = false;
            this.m_GrpBoxArtikel.Text = "Artikel";
            // 
            // m_MaskArtikelnummer
            // 
            this.m_MaskArtikelnummer.DataMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiterals;
            this.m_MaskArtikelnummer.Location = new System.Drawing.Point(152, 32);
            this.m_MaskArtikelnummer.Name = "m_MaskArtikelnummer";
            this.m_MaskArtikelnummer.Size = new System.Drawing.Size(176, 20);
            this.m_MaskArtikelnummer.TabIndex = 1;
            this.m_MaskArtikelnummer.TabNavigation = Infragistics.Win.UltraWinMaskedEdit.MaskedEditTabNavigation.NextControl;
            this.m_MaskArtikelnummer.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this.m_MaskArtikelnummer.Enter += new System.EventHandler(this.Artikelnummer_Enter);
            // 
            // m_LblArtikelnummer
            // 
            this.m_LblArtikelnummer.Location = new System.Drawing.Point(8, 29);
            this.m_LblArtikelnummer.Name = "m_LblArtikelnummer";
            this.m_LblArtikelnummer.Size = new System.Drawing.Size(112, 23);
            this.m_LblArtikelnummer.TabIndex = 0;
            this.m_LblArtikelnummer.Text = "Artikelnummer|101, 11, 4";
            // 
            // m_TxBxIdentnummer
            // 
            this.m_TxBxIdentnummer.Location = new System.Drawing.Point(152, 77);
            this.m_TxBxIdentnummer.Name = "m_TxBxIdentnummer";
            this.m_TxBxIdentnummer.Size = new System.Drawing.Size(176, 20);
            this.m_TxBxIdentnummer.TabIndex = 3;
            this.m_TxBxIdentnummer.Enter += new System.EventHandler(this.Artikelnummer_Enter);
            // 
            // m_LblIdentnummer
            // 
            this.m_LblIdentnummer.Location = new System.Drawing.Point(8, 74);
            this.m_LblIdentnummer.Name = "m_LblIdentnummer";
            this.m_LblIdentnummer.Size = new System.Drawing.Size(112, 23);
            this.m_LblIdentnummer.TabIndex = 2;
            this.m_LblIdentnummer.Text = "Identnummer|101, 11, 5";
            // 
            // m_TxBxFabrikartikelnummer
            // 
            this.m_TxBxFabrikartikelnummer.Location = new System.Drawing.Point(152, 122);
            this.m_TxBxFabrikartikelnummer.Name = "m_TxBxFabrikartikelnummer";
            this.m_TxBxFabrikartikelnummer.Size = new System.Drawing.Size(176, 20);
            this.m_TxBxFabrikartikelnummer.TabIndex = 5;
            this.m_TxBxFabrikartikelnummer.Enter += new System.EventHandler(this.Artikelnummer_Enter);
            // 
            // m_LblFabrikartikelnummer
            // 
            this.m_LblFabrikartikelnummer.Location = new System.Drawing.Point(8, 119);
            this.m_LblFabrikartikelnummer.Name = "m_LblFabrikartikelnummer";
            this.m_LblFabrikartikelnummer.Size = new System.Drawing.Size(112, 23);
            this.m_LblFabrikartikelnummer.TabIndex = 4;
            this.m_LblFabrikartikelnummer.Text = "Fabrikartikelnummer|101, 11, 6";
            // 
            // m_LblKatalognummer
            // 
            this.m_LblKatalognummer.Location = new System.Drawing.Point(8, 164);
            this.m_LblKatalognummer.Name = "m_LblKatalognummer";
            this.m_LblKatalognummer.Size = new System.Drawing.Size(112, 23);
            this.m_LblKatalognummer.TabIndex = 6;
            this.m_LblKatalognummer.Text = "Katalognummer|101, 11, 7";
            // 
            // m_TxBxKatalognummer
            // 
            this.m_TxBxKatalognummer.Location = new System.Drawing.Point(152, 167);
            this.m_TxBxKatalognummer.Name = "m_TxBxKatalognummer";
            this.m_TxBxKatalognummer.Size = new System.Drawing.Size(176, 20);
            this.m_TxBxKatalognummer.TabIndex = 7;
            this.m_TxBxKatalognummer.Enter += new System.EventHandler(this.Artikelnummer_Enter);
            // 
            // m_GrpBoxGroesse
            // 
            this.m_GrpBoxGroesse.Controls.Add(this.m_CBGroesse);
            this.m_GrpBoxGroesse.Controls.Add(this.m_LblGroesse);
            this.m_GrpBoxGroesse.Location = new System.Drawing.Point(14, 320);
            this.m_GrpBoxGroesse.Name = "m_GrpBoxGroesse";
            this.m_GrpBoxGroesse.Size = new System.Drawing.Size(351, 72);
            this.m_GrpBoxGroesse.TabIndex = 2;
            this.m_GrpBoxGroesse.TabStop = false;
            this.m_GrpBoxGroesse.Text = "Größe";
            // 
            // m_CBGroesse
            // 
            this.m_CBGroesse.Location = new System.Drawing.Point(152, 34);
            this.m_CBGroesse.MaxLength = 10;
            this.m_CBGroesse.Name = "m_CBGroesse";
            this.m_CBGroesse.Size = new System.Drawing.Size(176, 21);
            this.m_CBGroesse.TabIndex = 1;
            this.m_CBGroesse.Enter += new System.EventHandler(this.CBGroesse_Enter);
            // 
            // m_LblGroesse
            // 
            this.m_LblGroesse.Location = new System.Drawing.Point(8, 32);
            this.m_LblGroesse.Name = "m_LblGroesse";
            this.m_LblGroesse.Size = new System.Drawing.Size(112, 23);
            this.m_LblGroesse.TabIndex = 0;
            this.m_LblGroesse.Text = "Größenbezeichnung|101, 11, 8";
            // 
            // m_BtnOK
            // 
            this.m_BtnOK.Location = new System.Drawing.Point(105, 408);
            this.m_BtnOK.Name = "m_BtnOK";
            this.m_BtnOK.Size = new System.Drawing.Size(80, 40);
            this.m_BtnOK.TabIndex = 3;
            this.m_BtnOK.Text = "OK|32,1,100035";
            this.m_BtnOK.Click += new System.EventHandler(this.BtnOK_Click);
            // 
            // m_BtnCancel
            // 
            this.m_BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.m_BtnCancel.Location = new System.Drawing.Point(185, 408);
            this.m_BtnCancel.Name = "m_BtnCancel";
            this.m_BtnCancel.Size = new System.Drawing.Size(80, 40);
            this.m_BtnCancel.TabIndex = 4;
            this.m_BtnCancel.Text = "Abbrechen|32,1,100036";

            // 
            // PPCInventurArtikelNr
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.m_BtnCancel;
            this.ClientSize = new System.Drawing.Size(378, 464);
            this.Controls.Add(this.m_BtnOK);
            this.Controls.Add(this.m_GrpBoxGroesse);
            this.Controls.Add(this.m_GrpBoxArtikel);
            this.Controls.Add(this.m_LblText);
            this.Controls.Add(this.m_BtnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "PPCInventurArtikelNr";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Artikel suchen|101, 11, 0";
            this.Closing += new System.ComponentModel.CancelEventHandler(this.PPCInventurArtikelNr_Closing);
            this.Load += new System.EventHandler(this.PPCInventurArtikelNr_Load);
            this.m_GrpBoxArtikel.ResumeLayout(false);
            this.m_GrpBoxArtikel.PerformLayout();
            this.m_GrpBoxGroesse.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #region Ereignisbehandlung: 
        /// <summary>
        /// 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void PPCInventurArtikelNr_Load(object sender, System.EventArgs e) {
            // StartPosition is Manual, so this Location takes effect: the dialog's left edge lines
            // up with the owner's left edge and its bottom edge with the owner's bottom. Without
            // an owner the location is left as it is.
            if(Owner != null) {
                Location = new Point(Owner.Left, Owner.Bottom - Height);
            }

            // Eingabemaske initialisieren
            AI_Einstellungen einstell = new AI_Einstellungen();
            // The configured article mask is copied in, then each comma and each period is
            // replaced by two spaces; a mask written as 999.999 would become 999  999.
            m_MaskArtikelnummer.InputMask = einstell.getArtikelMaske();
            m_MaskArtikelnummer.InputMask = m_MaskArtikelnummer.InputMask.Replace(",", "  ");
            m_MaskArtikelnummer.InputMask = m_MaskArtikelnummer.InputMask.Replace(".", "  ");
            // The settings object is only needed for the mask and is disposed right after reading
            // it.
            if(einstell != null) 
                einstell.Dispose();
            // Unfilled positions of the mask are shown as underscores.
            m_MaskArtikelnummer.PromptChar = '_';
            initCYNEVO();

            // s_InitCtrl is static, so it outlives this form and holds the field in which Return
            // last started a search, possibly from an earlier instance; it stays null until the
            // first search. Only its Name is compared. It is then replaced by this instance's
            // control of the same name, and any other name falls back to the article-number mask.
            if(s_InitCtrl != null) {
                if (s_InitCtrl.Name == m_TxBxIdentnummer.Name) {
					s_InitCtrl = m_TxBxIdentnummer;
				}
				else if (s_InitCtrl.Name == m_TxBxFabrikartikelnummer.Name) {
					s_InitCtrl = m_TxBxFabrikartikelnummer;
				}
				else if (s_InitCtrl.Name == m_TxBxKatalognummer.Name) {
					s_InitCtrl = m_TxBxKatalognummer;
				}
				else {
					s_InitCtrl = m_MaskArtikelnummer;
				}
                // Select and Focus make the restored field the active control, so the cursor
                // starts in the field used last time.
                s_InitCtrl.Select();
                s_InitCtrl.Focus();
            }
        }

        /// <summary>
        /// @(#) $ initialisiert die Maske. Falls Parameter ArtikelMitMaske = False ist, wird nur die 
        ///        die normale Länge benutzt.
        /// </summary>
        private void initCYNEVO() {
            // initCYNEVO runs after the configured mask has been set, so its digit mask
            // overrides that mask.
            if(istCYNEVO()) {
                // The mask is replaced only when the ERP flag is set and masked display is
                // switched off; with display on, the configured mask from the load handler stays.
                if(PPCInventurMain.s_bHIS_ERP && !PPCInventurMain.ArtikelMitMaskeAnzeigen) {
                    // One '9' per character of the ARTIKELNR column of PPCINV as reported by
                    // DBGetFeldLen; a reported length of 8 gives 99999999.
                    m_MaskArtikelnummer.InputMask = new string('9', DBCode.DBGetFeldLen("PPCINV", "ARTIKELNR"));
                }
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="msg"></param>
        /// <param name="keyData"></param>
        /// <returns></returns>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData) {
            // Only Return is handled here. Every other key, and a Return whose branch ends without
            // an article and without an early return, goes on to the base class. Returning true
            // marks the key as handled.
            if (keyData == Keys.Return) {
                string strArtikelnummer     = null;
                string strIdentnummer       = null;
                string strFabrikartikelnr   = null;
                string strKatalognummer     = null;
                string[] strArray           = null;
                string[,] strSelect         = null;
                AI_Artikel Artikel          = null;
                // A new search always starts without an article, so a failed search cannot leave
                // the previous one behind; Return in the size box keeps the article it is for.
                if(!m_CBGroesse.Focused)
                    m_Artikel               = null;

                // Exactly one branch runs, chosen by which control has focus. Each of the four
                // number branches stores its field in s_InitCtrl first, so the next instance
                // starts there even when this search fails.
                try {
                    if(m_MaskArtikelnummer.Focused) {
                        // Suche mit Artikelnummer
                        s_InitCtrl = m_MaskArtikelnummer;
                        // The text is trimmed, so a field holding only blanks counts as empty and
                        // moves focus on instead of searching.
                        strArtikelnummer = m_MaskArtikelnummer.Text.Trim();
                        if(strArtikelnummer.Length != 0) {
                            // The minimum-length check applies without the ERP flag, or with it
                            // when masked display is on. With ArtikelLen 10, for example, a
                            // trimmed entry of 7 characters is rejected before any lookup.
                            if(!istCYNEVO() || istCYNEVO_MitMaske()) {
                                if(strArtikelnummer.Length < AI_Einstellungen.ArtikelLen) {
                                    m_MaskArtikelnummer.Focus();
                                    m_MaskArtikelnummer.SelectAll();
                                    MessageBox.Show(this, 
                                        DBCode.DBGetText(101, 11, 10), Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                                    return true;
                                }
                            }
                            // On a false result from loadWithArtikel_Nr, the new object is
                            // disposed and cleared so m_Artikel stays null. Focus then returns to
                            // the mask with its text selected for retyping.
                            m_Artikel = new AI_Artikel();
                            if(!m_Artikel.loadWithArtikel_Nr(strArtikelnummer)) {
                                m_Artikel.Dispose();
                                m_Artikel = null;
                                m_MaskArtikelnummer.Focus();
                                m_MaskArtikelnummer.SelectAll();
                                MessageBox.Show(this, DBCode.DBGetText(101, 11, 10), 
                                    Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                                return true;
                            }
                        } else {
                            // An empty field is not an error. Return moves on to
                            // m_TxBxIdentnummer, and from there empty fields lead on through
                            // m_TxBxFabrikartikelnummer and m_TxBxKatalognummer to the size box.
                            m_TxBxIdentnummer.Select();
                            m_TxBxIdentnummer.Focus();
                            m_TxBxIdentnummer.SelectAll();
                            return true;
                        }
                    } else if(m_TxBxIdentnummer.Focused) {
                        // Suche mit Identnummer
                        s_InitCtrl = m_TxBxIdentnummer;
                        strIdentnummer = m_TxBxIdentnummer.Text.Trim();
                        if(strIdentnummer.Length != 0) {
                            // Lookup by ident number uses loadWithIArtNr, and its failure shows
                            // DBGetText(101, 11, 9) instead of the (101, 11, 10) text used for the
                            // article number.
                            m_Artikel = new MiroRo.Artikel.AI_Artikel();
                            if(!m_Artikel.loadWithIArtNr(strIdentnummer)) {
                                m_Artikel.Dispose();
                                m_Artikel = null;
                                m_TxBxIdentnummer.Focus();
                                m_TxBxIdentnummer.SelectAll();
                                MessageBox.Show(this, DBCode.DBGetText(101, 11, 9), 
                                    Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                                return true;
                            }
                        } else {
                            m_TxBxFabrikartikelnummer.Select();
                            m_TxBxFabrikartikelnummer.Focus();
                            m_TxBxFabrikartikelnummer.SelectAll();
                            return true;
                        }
                    } else if(m_TxBxFabrikartikelnummer.Focused) {
                        // Suche mit Fabrikartikelnummer
                        s_InitCtrl = m_TxBxFabrikartikelnummer;
                        strFabrikartikelnr = m_TxBxFabrikartikelnummer.Text.Trim();
                        if(strFabrikartikelnr.Length != 0) {
                            // The entries returned by getArtikelMitFabArtNr are passed to
                            // loadWithIArtNr. Zero entries show an error and keep focus in this
                            // field.
                            strArray = AI_Artikel.getArtikelMitFabArtNr(strFabrikartikelnr);
                            if(strArray.Length == 0) {
                                m_TxBxFabrikartikelnummer.Focus();
                                m_TxBxFabrikartikelnummer.SelectAll();
                                MessageBox.Show(this, DBCode.DBGetText(101, 11, 9), 
                                    Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                                return true;
                            }

                            // With one hit it is loaded directly; with several the user chooses
                            // from a list.
                            m_Artikel = new MiroRo.Artikel.AI_Artikel();
                            if(strArray.Length == 1) {
                                if(!m_Artikel.loadWithIArtNr(strArray[0])) {
                                    m_Artikel.Dispose();
                                    m_Artikel = null;
                                    m_TxBxFabrikartikelnummer.Focus();
                                    m_TxBxFabrikartikelnummer.SelectAll();
                                    MessageBox.Show(this, DBCode.DBGetText(101, 11, 9), 
                                        Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                                    return true;
                                }
                            } else {
                                // The object created just above is not used when there are several
                                // hits, so it is disposed. A single scratch AI_Artikel is reloaded
                                // once per hit to fill the table instead.
                                m_Artikel.Dispose();
                                m_Artikel = null;
                                Artikel = null;
                                strSelect = null;
                                try {
                                    Artikel  = new MiroRo.Artikel.AI_Artikel();
                                    // One row per hit with three columns: ident number, article
                                    // number and supplier text from getLieferantBez. Without the
                                    // ERP flag the article number is formatted through
                                    // ArtikelMitMaske; with it the number is only trimmed. A row
                                    // whose load fails stays all null.
                                    strSelect = new String[strArray.Length, 3];
                                    for (int i = 0; i < strSelect.GetLength(0); i++) {
                                        if(Artikel.loadWithIArtNr(strArray[i])) {
                                            strSelect[i, 0] = Artikel.getIArtNr();
                                            if(!istCYNEVO()) {
                                                strSelect[i, 1] = AI_Einstellungen.ArtikelMitMaske(Artikel.getArtikel_Nr());
                                            } else {
                                                strSelect[i, 1] = Artikel.getArtikel_Nr().Trim();
                                            }
                                            strSelect[i, 2] = Artikel.getLieferantBez().Trim();
                                        }
                                    }
                                    Artikel.Dispose();
                                    Artikel = null;
                                    // On a false result from SelektiereObj, focus goes back to
                                    // this field, no article is loaded, and the Return falls
                                    // through to the base class. Otherwise the picked ident number
                                    // comes back in strIdentnummer and is loaded into m_Artikel.
                                    if (!AI_Selektiere.SelektiereObj(
                                        out strIdentnummer,strSelect, 
                                        DBCode.DBGetText(101, 10, 22),null, false, 0, 1, this)) {
                                        m_TxBxFabrikartikelnummer.Focus();
                                        m_TxBxFabrikartikelnummer.SelectAll();
                                    } else {
                                        m_Artikel = new MiroRo.Artikel.AI_Artikel();
                                        if (!m_Artikel.loadWithIArtNr(strIdentnummer)) {
                                            m_Artikel.Dispose();
                                            m_Artikel = null;
                                            m_TxBxFabrikartikelnummer.Focus();
                                            m_TxBxFabrikartikelnummer.SelectAll();
                                            MessageBox.Show(this, DBCode.DBGetText(101, 11, 9), 
                                                Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                                        }
                                    }
                                } catch(HISException) {
                                    // A HISException while building the list or choosing disposes
                                    // only the scratch object. Artikel is set to null right after
                                    // its normal Dispose, so it is not disposed a second time
                                    // here.
                                    if(Artikel != null) {
                                        Artikel.Dispose();
                                    }
                                }
                            }
                        } else {
                            m_TxBxKatalognummer.Select();
                            m_TxBxKatalognummer.Focus();
                            m_TxBxKatalognummer.SelectAll();
                            return true;
                        }
                    } else if(m_TxBxKatalognummer.Focused) {
                        // Follows the m_TxBxFabrikartikelnummer branch, using getArtikelMitKatNr.
                        s_InitCtrl = m_TxBxKatalognummer;
                        strKatalognummer = m_TxBxKatalognummer.Text.Trim();
                        if(strKatalognummer.Length != 0) {
                            strArray = AI_Artikel.getArtikelMitKatNr(strKatalognummer);
                            int len = strArray.Length;
                            if(len == 0) {
                                m_TxBxKatalognummer.Focus();
                                m_TxBxKatalognummer.SelectAll();
                                MessageBox.Show(this, DBCode.DBGetText(101, 11, 9), 
                                    Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                                return true;
                            }

                            if(len == 1) {
                                m_Artikel = new MiroRo.Artikel.AI_Artikel();
                                if(!m_Artikel.loadWithIArtNr(strArray[0])) {
                                    m_Artikel.Dispose();
                                    m_Artikel = null;
                                    m_TxBxKatalognummer.Focus();
                                    m_TxBxKatalognummer.SelectAll();
                                    MessageBox.Show(this, DBCode.DBGetText(101, 11, 9), 
                                        Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                                    return true;
                                }
                            } else if(len > 1) {
                                strSelect = new string[len, 3];
                                Artikel = null;
                                // Unlike the m_TxBxFabrikartikelnummer branch, the selection call
                                // sits outside this try. A HISException while filling the table
                                // therefore only stops the filling, and the list is still shown
                                // with the rows made so far.
                                try {
                                    Artikel = new MiroRo.Artikel.AI_Artikel();
                                    for (int i = 0; i < strSelect.GetLength(0); i++) {
                                        if(Artikel.loadWithIArtNr(strArray[i])) {
                                            strSelect[i, 0] = Artikel.getIArtNr();
                                            if(!istCYNEVO()) {
                                                strSelect[i, 1] = AI_Einstellungen.ArtikelMitMaske(Artikel.getArtikel_Nr());
                                            } else {
                                                strSelect[i, 1] = Artikel.getArtikel_Nr().Trim();
                                            }
                                            strSelect[i, 2] = Artikel.getLieferantBez().Trim();
                                        }
                                    }
                                    Artikel.Dispose();
                                    Artikel = null;
                                } catch(HISException) {
                                    if(Artikel != null) {
                                        Artikel.Dispose();
                                    }
                                }
                                if (!AI_Selektiere.SelektiereObj(out strIdentnummer,
                                    strSelect, DBCode.DBGetText(101, 10, 22), null,
                                    false, 0, 1, this)) {
                                    m_TxBxKatalognummer.Focus();
                                    m_TxBxKatalognummer.SelectAll();
                                } else {
                                    m_Artikel = new MiroRo.Artikel.AI_Artikel();
                                    if (!m_Artikel.loadWithIArtNr(strIdentnummer)) {
                                        m_Artikel.Dispose();
                                        m_Artikel = null;
                                        m_TxBxKatalognummer.Focus();
                                        m_TxBxKatalognummer.SelectAll();
                                        MessageBox.Show(this, DBCode.DBGetText(101, 11, 9), 
                                            Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                                    }
                                }
                            }
                        } else {
                            // m_TxBxKatalognummer is the last number field, so an empty one sends
                            // Return on to the size box, whose Enter handler then tries the fields
                            // itself.
                            m_CBGroesse.Select();
                            m_CBGroesse.Focus();
                            return true;
                        }
                    } else if(m_CBGroesse.Focused) {
                        // While the list is dropped down the combo already holds its pick.
                        // Otherwise the typed text is matched exactly against the items, and a
                        // match is selected so that OK sees a valid SelectedIndex.
                        if(!m_CBGroesse.DroppedDown) {
                            string strGroesse = m_CBGroesse.Text;
                            int iIndex = m_CBGroesse.FindStringExact(strGroesse);
                            if(iIndex >= 0) {
                                m_CBGroesse.SelectedIndex = iIndex;
                            }
                        }
                        // The OK button's click handler does the final check and closes the
                        // dialog, so Return in the size box acts like OK.
                        m_BtnOK.PerformClick();

                        return true;
                    }

                    // Reached after any number branch that loaded an article. Moving focus to the
                    // size box fires CBGroesse_Enter, which finds m_Artikel set and fills the
                    // sizes without a new lookup.
                    if(m_Artikel != null) {
                        m_CBGroesse.Select();
                        m_CBGroesse.Focus();
                        return true;
                    }
                } catch {
                    // Any exception from a lookup drops a partly loaded article and swallows the
                    // Return, so the dialog stays open with no article loaded.
                    if(m_Artikel != null) {
                        m_Artikel.Dispose();
                        m_Artikel = null;
                    }
                    return true;
                }
            }

            return base.ProcessCmdKey (ref msg, keyData);
        }
        /// <summary>
        /// 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void PPCInventurArtikelNr_Closing(object sender, System.ComponentModel.CancelEventArgs e) {
            // Runs on every close, whether by OK or Cancel. BtnOK_Click copies the ident number
            // before calling Close, because the article is disposed here.
            if(m_Artikel != null) {
                m_Artikel.Dispose();
                m_Artikel = null;
            }
        }
        /// <summary>
        /// 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void CBGroesse_Enter(object sender, System.EventArgs e) {
            // The handler looks up an article itself only when none is loaded, as when the user
            // tabs or clicks past Return. The fields are tried in the order article number, ident
            // number, m_TxBxFabrikartikelnummer, m_TxBxKatalognummer. Only the first non-empty one
            // is used, and if it fails the next one is not tried.
            if(m_Artikel == null) {
                string strArtikelnummer     = m_MaskArtikelnummer.Text.Trim();
                // Unlike the Return path, no minimum-length check is made on the article number
                // here.
                if(strArtikelnummer.Length != 0) {
                    m_Artikel = new AI_Artikel();
                    if(!m_Artikel.loadWithArtikel_Nr(strArtikelnummer)) {
                        m_Artikel.Dispose();
                        m_Artikel = null;
                    }
                } else {
                    string strIdentnummer   = m_TxBxIdentnummer.Text.Trim();
                    if(strIdentnummer.Length != 0) {
                        m_Artikel = new MiroRo.Artikel.AI_Artikel();
                        if(!m_Artikel.loadWithIArtNr(strIdentnummer)) {
                            m_Artikel.Dispose();
                            m_Artikel = null;
                        }
                    } else {
                        string strFabrikartikelnr = m_TxBxFabrikartikelnummer.Text.Trim();
                        if(strFabrikartikelnr.Length != 0) {
                            string[] strArray   = AI_Artikel.getArtikelMitFabArtNr(strFabrikartikelnr);
                            // Here the new object is created before the hit count is known; zero
                            // hits dispose it again in the final else.
                            m_Artikel = new MiroRo.Artikel.AI_Artikel();
                            int len = strArray.Length;
                            if(len == 1) {
                                if(!m_Artikel.loadWithIArtNr(strArray[0])) {
                                    m_Artikel.Dispose();
                                    m_Artikel = null;
                                }
                            } else if(len > 1) {
                                // Several hits build the same three-column table as the Return
                                // path. On a false result from the selection m_Artikel is
                                // disposed; otherwise it is reloaded with the picked ident number.
                                string[,] strSelect = new string[len, 3];
                                AI_Artikel Artikel1 = null;
                                try {
                                    Artikel1  = new AI_Artikel();
                                    for (int i = 0; i < strSelect.GetLength(0); i++) {
                                        if(Artikel1.loadWithIArtNr(strArray[i])) {
                                            strSelect[i, 0] = Artikel1.getIArtNr();
                                            if(!istCYNEVO()) {
                                                strSelect[i, 1] = AI_Einstellungen.ArtikelMitMaske(Artikel1.getArtikel_Nr());
                                            } else {
                                                strSelect[i, 1] = Artikel1.getArtikel_Nr().Trim();
                                            }
                                            strSelect[i, 2] = Artikel1.getLieferantBez().Trim();
                                        }
                                    }
                                    Artikel1.Dispose();
                                    Artikel1 = null;
                                } catch(HISException) {
                                    if(Artikel1 != null) {
                                        Artikel1.Dispose();
                                    }
                                }
                                if(!HisGui.AI_Selektiere.SelektiereObj(out strIdentnummer, 
                                    strSelect, DBCode.DBGetText(101, 10, 22), null,
                                    false, 0, 1, this)) {
                                    m_Artikel.Dispose();
                                    m_Artikel = null;
                                } else {
                                    m_Artikel = new AI_Artikel();
                                    if (!m_Artikel.loadWithIArtNr(strIdentnummer)) {
                                        m_Artikel.Dispose();
                                        m_Artikel = null;
                                    }
                                }
                            } else {
                                m_Artikel.Dispose();
                                m_Artikel = null;
                            }
                        } else {
                            string strKatalognummer   = m_TxBxKatalognummer.Text.Trim();
                            if (strKatalognummer.Length != 0) {
                                // Zero hits leave m_Artikel null without a message here; the check
                                // after the lookups reports it.
                                string[] strArray   = AI_Artikel.getArtikelMitKatNr(strKatalognummer);
                                int len = strArray.Length;
                                if(len == 1) {
                                    m_Artikel = new AI_Artikel();
                                    if(!m_Artikel.loadWithIArtNr(strArray[0])) {
                                        m_Artikel.Dispose();
                                        m_Artikel = null;
                                    }
                                } else if (len > 1) {
                                    string[,] strSelect = new string[len, 3];
                                    AI_Artikel Artikel1 = null;
                                    try {
                                        Artikel1  = new AI_Artikel();
                                        for (int i = 0; i < strSelect.GetLength(0); i++) {
                                            if(Artikel1.loadWithIArtNr(strArray[i])) {
                                                strSelect[i, 0] = Artikel1.getIArtNr();
                                                if(!istCYNEVO()) {
                                                    strSelect[i, 1] = MiroRo.Misc.AI_Einstellungen.ArtikelMitMaske(Artikel1.getArtikel_Nr());
                                                } else {
                                                    strSelect[i, 1] = Artikel1.getArtikel_Nr().Trim();
                                                }
                                                strSelect[i, 2] = Artikel1.getLieferantBez().Trim();
                                            }
                                        }
                                        Artikel1.Dispose();
                                        Artikel1 = null;
                                    } catch(HISException) {
                                        if(Artikel1 != null) {
                                            Artikel1.Dispose();
                                        }
                                    }

                                    if(!HisGui.AI_Selektiere.SelektiereObj(
                                        out strIdentnummer,strSelect, 
                                        DBCode.DBGetText(101, 10, 22),null,
                                        false, 0, 1, this)) {
                                        if(m_Artikel != null) {
                                            m_Artikel.Dispose();
                                        }
                                        m_Artikel = null;
                                    } else {
                                        m_Artikel = new MiroRo.Artikel.AI_Artikel();
                                        if (!m_Artikel.loadWithIArtNr(strIdentnummer)) {
                                            m_Artikel.Dispose();
                                            m_Artikel = null;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // Every failed or empty lookup ends here with m_Artikel null. The message is shown and
            // focus goes back to the article-number mask, whose Enter handler clears m_Artikel
            // again.
            if (m_Artikel == null) {
                m_MaskArtikelnummer.Focus();
                m_MaskArtikelnummer.SelectAll();
                MessageBox.Show(this, DBCode.DBGetText(101, 11, 10), Text, 
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            } else {
                // The list is cleared on each entry, so it holds only the current article's sizes.
                m_CBGroesse.Items.Clear();
                // getGrVon and getGrBis are 1-based positions into the size names, both bounds
                // included: GrVon 3 and GrBis 5 add strSizeArray[2], [3] and [4]. If GrVon is
                // above GrBis the list stays empty, and OK will then refuse.
                string[] strSizeArray   = m_Artikel.getGroeBezAll();
                int upperGrVon          = (int) m_Artikel.getGrBis();
                int lowerGrVon          = (int) m_Artikel.getGrVon();
                if(lowerGrVon <= upperGrVon) {
                    do {
                        m_CBGroesse.Items.Add(strSizeArray[lowerGrVon - 1]);
                        lowerGrVon++;
                    } while (lowerGrVon <= upperGrVon);
                }

                // The first size is preselected, so pressing Return or OK right away picks the
                // lowest size in the range.
                if(m_CBGroesse.Items.Count > 0) {
                    m_CBGroesse.SelectedIndex = 0;
                }
            }
        }
        /// <summary>
        /// 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Artikelnummer_Enter(object sender, System.EventArgs e) {
            // This handler is hooked to the Enter event of all four number fields. Entering any of
            // them discards the loaded article, so the next entry into the size box looks it up
            // again from the fields instead of reusing it.
            if(m_Artikel != null) {
                m_Artikel.Dispose();
                m_Artikel = null;
            }
        }
        
        /// <summary>
        /// 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnOK_Click(object sender, System.EventArgs e) {
            // OK needs both a loaded article and a selected size; otherwise the text from
            // DBGetText(101, 11, 9) is shown and the dialog stays open.
            if(m_Artikel != null && m_CBGroesse.SelectedIndex >= 0) {
                m_strIArtNr     = m_Artikel.getIArtNr();
                // SelectedIndex is 0-based and counts from GrVon, so it is turned back into the
                // 1-based position. The second item (index 1) with GrVon 3 gives m_iGrPos 4, the
                // entry that was added from strSizeArray[3].
                m_iGrPos        = m_CBGroesse.SelectedIndex + (int) m_Artikel.getGrVon();
                // DialogResult is set to OK before Close. Close then runs the Closing handler,
                // which disposes m_Artikel after its ident number has been copied.
                DialogResult    = DialogResult.OK;
                Close();
            } else {
                MessageBox.Show(this, DBCode.DBGetText(101, 11, 9), 
                    Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }
        #endregion
        #region Methoden: 
        /// <summary>
        /// 
        /// </summary>
        /// <returns></returns>
        private bool istCYNEVO() {
            // The ERP flag of PPCInventurMain decides how article numbers are masked, checked and
            // shown throughout this form.
            return PPCInventurMain.s_bHIS_ERP;
        }

        /// <summary>
        /// @(#) $ Falls schon mit der Maske Artikel wurden, zeigt man es noch an.
        /// </summary>
        /// <returns></returns>
        private bool istCYNEVO_MitMaske() {
            // Read together with istCYNEVO: when both are true, the configured mask and the
            // minimum article-number length stay in force.
            return PPCInventurMain.ArtikelMitMaskeAnzeigen;
        }
        #endregion
    }//public class PPCInventurArtikelNr 
}//namespace LanlaZo
