/*
 * Shows a read-only grid that compares, per firm number, the old and new ELSTER tax numbers, the
 * general data (natural person or company, domestic or foreign address) and the validity dates,
 * all taken from a sorted list the caller passes in. On Load, fillGrid empties the data source and
 * calls AddOrUpdateRow for each list entry. That pass also sets flags that decide the header
 * captions and whether the house-number-suffix columns are shown. Double-clicking a cell hides
 * this form and opens a per-entry dialog, which can step to the previous or next row. Saved edits
 * go back into the same list object the caller holds. OK and Cancel only set DialogResult and
 * close.
 */
namespace HisGui.ELSTER
{
    using MiroRo.ELSTER;
    using Infragistics.Win.UltraWinDataSource;
    using Infragistics.Win.UltraWinGrid;
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using System.Collections.Generic;

    public class frmELSTER_AenderungSteuernummern : HISForm.AI_Form
    {
        #region Fields (13)

        /// <summary>
        /// These four flags record which kinds of general data appeared in the NEU and ALT blocks.
        /// AddOrUpdateRow only ever sets them to true, and fillGrid reads them to pick the header
        /// captions.
        /// </summary>
        private bool m_bAllgAngaben_NatuerlichePerson_NEU;
        private bool m_bAllgAngaben_NichtNatuerlichePerson_NEU;
        private bool m_bAllgAngaben_NatuerlichePerson_ALT;
        private bool m_bAllgAngaben_NichtNatuerlichePerson_ALT;
        /// <summary>
        /// Set by any non-empty house-number suffix, domestic or foreign, NEU or ALT. One flag
        /// governs both suffix columns.
        /// </summary>
        private bool m_bAllgAngaben_Hausnummernzusatz;
        private System.ComponentModel.IContainer components;
        private Infragistics.Win.UltraWinDataSource.UltraDataSource m_udsAenderungSteuernummern;
        private Infragistics.Win.UltraWinGrid.UltraGrid m_ugAenderungSteuernummern;
        private HISForm.AI_Button btnOK;
        private HISForm.AI_Button btnAbbruch;
        internal HISForm.AI_Label aI_Label1;
        internal HISForm.AI_Label aI_Label5;
        /// <summary>
        /// The constructor replaces this empty list with the caller's list, so the initializer only
        /// matters if the constructor is bypassed.
        /// </summary>
        private SortedList<string, AI_ELSTER_AenderungStNr> m_slistFirmaAenderungSteuernummer = new SortedList<string, AI_ELSTER_AenderungStNr>();

        #endregion Fields

        #region Constructors (1)

        /// <summary>
        /// The parameter is only read. The field stores a reference to the caller's list, so
        /// assignments made on double-click are visible to the caller after the dialog closes.
        /// </summary>
        public frmELSTER_AenderungSteuernummern(
            ref SortedList<string,AI_ELSTER_AenderungStNr> slistFirmaAenderungSteuernummer)
        {
            this.InitializeComponent();
            m_slistFirmaAenderungSteuernummer = slistFirmaAenderungSteuernummer;
        }

        #endregion Constructors

        #region Methods (8)

        // Private Methods (7) 

        private void AddOrUpdateRow(AI_ELSTER_AenderungStNr oAenderungStNr)
        {
            // Fills a grid row from one entry. New rows get every column, while an existing row
            // only gets its two date cells rewritten.
            string strFirmaNr = oAenderungStNr.FirmaNr;

            // Finds the row with a linear scan that compares the firm-number cell as text. If
            // several rows match, the last one found is used.
            UltraDataRow udr = null;
            foreach (UltraDataRow row in m_udsAenderungSteuernummern.Rows) 
            { 
                if (row["AA_HIS_FirmaNr"].ToString() == strFirmaNr) { udr = row; } 
            }

            // Only a new row receives the tax numbers, person data and address. For a row that
            // already exists, this method leaves those cells as they were and falls through to the
            // date assignments at the end.
            if (udr == null)
            {
                udr = m_udsAenderungSteuernummern.Rows.Add();
                udr["AA_HIS_FirmaNr"] = oAenderungStNr.FirmaNr;

                udr["ELSTERStNr_NEU"] = oAenderungStNr.ELSTERStNr_NEU;

                // A natural person takes precedence over a company. If neither is set, both cells
                // keep the column default "" and no flag changes.
                if (oAenderungStNr.AllgAngaben_NEU.NatuerlichePerson != null)
                {
                    m_bAllgAngaben_NatuerlichePerson_NEU = true;
                    udr["AA_NPPersDaten_NNPFirmenname_NEU"] = oAenderungStNr.AllgAngaben_NEU.NatuerlichePerson.getInfoText1Zeile();
                    udr["AA_NPIdNr_NNPRechtsform_NEU"] = oAenderungStNr.AllgAngaben_NEU.NatuerlichePerson.IdNr;
                }
                else if (oAenderungStNr.AllgAngaben_NEU.NichtNatuerlichePerson != null)
                {
                    m_bAllgAngaben_NichtNatuerlichePerson_NEU = true;
                    udr["AA_NPPersDaten_NNPFirmenname_NEU"] = oAenderungStNr.AllgAngaben_NEU.NichtNatuerlichePerson.Firmenname;
                    udr["AA_NPIdNr_NNPRechtsform_NEU"] = oAenderungStNr.AllgAngaben_NEU.NichtNatuerlichePerson.HIS_RechtsformText;
                }

                // A domestic address is preferred over a foreign one. Only the foreign branch
                // fills the Land column, which the layout keeps hidden.
                if (oAenderungStNr.AllgAngaben_NEU.Adresse != null)
                {
                    if (oAenderungStNr.AllgAngaben_NEU.Adresse.AdrInl != null)
                    {
                        udr["AA_Strasse_NEU"] = oAenderungStNr.AllgAngaben_NEU.Adresse.AdrInl.Strasse;
                        udr["AA_Hausnummer_NEU"] = oAenderungStNr.AllgAngaben_NEU.Adresse.AdrInl.Hausnummer;

                        // The suffix cell is written only when the suffix differs from
                        // string.Empty, so an empty suffix leaves the default "" in place.
                        if (oAenderungStNr.AllgAngaben_NEU.Adresse.AdrInl.Hausnummernzusatz != string.Empty)
                        {
                            m_bAllgAngaben_Hausnummernzusatz = true;
                            udr["AA_Hausnummernzusatz_NEU"] = oAenderungStNr.AllgAngaben_NEU.Adresse.AdrInl.Hausnummernzusatz;
                        }
                        udr["AA_PLZ_NEU"] = oAenderungStNr.AllgAngaben_NEU.Adresse.AdrInl.Postleitzahl;
                        udr["AA_Ort_NEU"] = oAenderungStNr.AllgAngaben_NEU.Adresse.AdrInl.Ort;
                    }
                    else if (
                        oAenderungStNr.AllgAngaben_NEU.Adresse.AdrAusl != null)
                    {
                        udr["AA_Strasse_NEU"] = oAenderungStNr.AllgAngaben_NEU.Adresse.AdrAusl.Strasse;
                        udr["AA_Hausnummer_NEU"] = oAenderungStNr.AllgAngaben_NEU.Adresse.AdrAusl.Hausnummer;

                        if (oAenderungStNr.AllgAngaben_NEU.Adresse.AdrAusl.Hausnummernzusatz != string.Empty)
                        {
                            m_bAllgAngaben_Hausnummernzusatz = true;
                            udr["AA_Hausnummernzusatz_NEU"] = oAenderungStNr.AllgAngaben_NEU.Adresse.AdrAusl.Hausnummernzusatz;
                        }
                        udr["AA_PLZ_NEU"] = oAenderungStNr.AllgAngaben_NEU.Adresse.AdrAusl.Postleitzahl;
                        udr["AA_Ort_NEU"] = oAenderungStNr.AllgAngaben_NEU.Adresse.AdrAusl.Ort;
                        udr["AA_Land_NEU"] = oAenderungStNr.AllgAngaben_NEU.Adresse.AdrAusl.Land;
                    }
                }

                // Mirrors the NEU block above, but fills the ALT columns and the ALT flags.
                udr["ELSTERStNr_ALT"] = oAenderungStNr.ELSTERStNr_ALT;

                if (oAenderungStNr.AllgAngaben_ALT.NatuerlichePerson != null)
                {
                    m_bAllgAngaben_NatuerlichePerson_ALT = true;
                    udr["AA_NPPersDaten_NNPFirmenname_ALT"] = oAenderungStNr.AllgAngaben_ALT.NatuerlichePerson.getInfoText1Zeile();
                    udr["AA_NPIdNr_NNPRechtsform_ALT"] = oAenderungStNr.AllgAngaben_ALT.NatuerlichePerson.IdNr;
                }
                else if (oAenderungStNr.AllgAngaben_ALT.NichtNatuerlichePerson != null)
                {
                    m_bAllgAngaben_NichtNatuerlichePerson_ALT = true;
                    udr["AA_NPPersDaten_NNPFirmenname_ALT"] = oAenderungStNr.AllgAngaben_ALT.NichtNatuerlichePerson.Firmenname;
                    udr["AA_NPIdNr_NNPRechtsform_ALT"] = oAenderungStNr.AllgAngaben_ALT.NichtNatuerlichePerson.HIS_RechtsformText;
                }
                
                if (oAenderungStNr.AllgAngaben_ALT.Adresse != null)
                {
                    if (oAenderungStNr.AllgAngaben_ALT.Adresse.AdrInl != null)
                    {
                        udr["AA_Strasse_ALT"] = oAenderungStNr.AllgAngaben_ALT.Adresse.AdrInl.Strasse;
                        udr["AA_Hausnummer_ALT"] = oAenderungStNr.AllgAngaben_ALT.Adresse.AdrInl.Hausnummer;

                        if (oAenderungStNr.AllgAngaben_ALT.Adresse.AdrInl.Hausnummernzusatz != string.Empty)
                        {
                            m_bAllgAngaben_Hausnummernzusatz = true;
                            udr["AA_Hausnummernzusatz_ALT"] = oAenderungStNr.AllgAngaben_ALT.Adresse.AdrInl.Hausnummernzusatz;
                        }
                        udr["AA_PLZ_ALT"] = oAenderungStNr.AllgAngaben_ALT.Adresse.AdrInl.Postleitzahl;
                        udr["AA_Ort_ALT"] = oAenderungStNr.AllgAngaben_ALT.Adresse.AdrInl.Ort;
                    }
                    else if (
                        oAenderungStNr.AllgAngaben_ALT.Adresse.AdrAusl != null)
                    {
                        udr["AA_Strasse_ALT"] = oAenderungStNr.AllgAngaben_ALT.Adresse.AdrAusl.Strasse;
                        udr["AA_Hausnummer_ALT"] = oAenderungStNr.AllgAngaben_ALT.Adresse.AdrAusl.Hausnummer;

                        if (oAenderungStNr.AllgAngaben_ALT.Adresse.AdrAusl.Hausnummernzusatz != string.Empty)
                        {
                            m_bAllgAngaben_Hausnummernzusatz = true;
                            udr["AA_Hausnummernzusatz_ALT"] = oAenderungStNr.AllgAngaben_ALT.Adresse.AdrAusl.Hausnummernzusatz;
                        }
                        udr["AA_PLZ_ALT"] = oAenderungStNr.AllgAngaben_ALT.Adresse.AdrAusl.Postleitzahl;
                        udr["AA_Ort_ALT"] = oAenderungStNr.AllgAngaben_ALT.Adresse.AdrAusl.Ort;
                        udr["AA_Land_ALT"] = oAenderungStNr.AllgAngaben_ALT.Adresse.AdrAusl.Land;
                    }
                }
            }

            // Runs for both new and existing rows, which is why a date change saved on
            // double-click shows up in the grid. The .Date call drops the time of day, so the
            // dd.MM.yyyy columns hold midnight values.
            udr["DatumAb"] = oAenderungStNr.DatumAb.Date;
            udr["DatumBis"] =  oAenderungStNr.getDatumBis().Date;
        }

        /// <summary>
        /// Cancel and OK only set DialogResult before closing, so the caller's ShowDialog returns
        /// it. Entries already replaced in the shared list by a double-click edit are not restored
        /// here.
        /// </summary>
        private void btnAbbruch_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        /// <summary>
        /// Rebuilds the grid from the list in its key order. It then sets the captions and column
        /// visibility from the flags gathered during the rebuild.
        /// </summary>
        private void fillGrid()
        {
            try
            {
                // Clearing first means every entry goes through the new-row path of
                // AddOrUpdateRow.
                m_udsAenderungSteuernummern.Rows.Clear();

                foreach (KeyValuePair<string, AI_ELSTER_AenderungStNr> kvp in m_slistFirmaAenderungSteuernummer ) 
                { 
                    AddOrUpdateRow(kvp.Value);
                }
            }
            catch (Exception ex) 
            {
                // An exception stops the rebuild partway through. Only the entries added before it
                // appear, but the caption and visibility setup below still runs.
                MessageBox.Show(ex.ToString());
            }

            // Both suffix columns stay hidden unless at least one entry in either block had a
            // suffix.
            m_ugAenderungSteuernummern.DisplayLayout.Bands[0].Columns["AA_Hausnummernzusatz_NEU"].Hidden = !m_bAllgAngaben_Hausnummernzusatz;
            m_ugAenderungSteuernummern.DisplayLayout.Bands[0].Columns["AA_Hausnummernzusatz_ALT"].Hidden = !m_bAllgAngaben_Hausnummernzusatz;

            // Caption choice: if both kinds appear, the caption is combined, e.g. "IdNr /
            // Rechtsform". If only natural persons appear, the person captions are used. If only
            // companies appear, or neither, the company captions are used.
            if (m_bAllgAngaben_NatuerlichePerson_NEU)
            {
                if (m_bAllgAngaben_NichtNatuerlichePerson_NEU)
                {
                    m_ugAenderungSteuernummern.DisplayLayout.Bands[0].Columns["AA_NPPersDaten_NNPFirmenname_NEU"].Header.Caption = "Angaben nat. Pers. / Firmenname";
                    m_ugAenderungSteuernummern.DisplayLayout.Bands[0].Columns["AA_NPIdNr_NNPRechtsform_NEU"].Header.Caption = "IdNr / Rechtsform";
                }
                else
                {
                    m_ugAenderungSteuernummern.DisplayLayout.Bands[0].Columns["AA_NPPersDaten_NNPFirmenname_NEU"].Header.Caption = "Angaben natürliche Person";
                    m_ugAenderungSteuernummern.DisplayLayout.Bands[0].Columns["AA_NPIdNr_NNPRechtsform_NEU"].Header.Caption = "Identifikationsnummer";
                }
            }
            else
            {
                m_ugAenderungSteuernummern.DisplayLayout.Bands[0].Columns["AA_NPPersDaten_NNPFirmenname_NEU"].Header.Caption = "Firmenname";
                m_ugAenderungSteuernummern.DisplayLayout.Bands[0].Columns["AA_NPIdNr_NNPRechtsform_NEU"].Header.Caption = "Rechtsform";
            }
            // Marks the NEU columns with " *)" to tie them to the footnote label below the grid.
            // This overwrites the captions set in InitializeComponent. The ALT captions get no
            // marker.
            m_ugAenderungSteuernummern.DisplayLayout.Bands[0].Columns["AA_NPPersDaten_NNPFirmenname_NEU"].Header.Caption += " *)";
            m_ugAenderungSteuernummern.DisplayLayout.Bands[0].Columns["AA_NPIdNr_NNPRechtsform_NEU"].Header.Caption += " *)";

            if (m_bAllgAngaben_NatuerlichePerson_ALT)
            {
                if (m_bAllgAngaben_NichtNatuerlichePerson_ALT)
                {
                    m_ugAenderungSteuernummern.DisplayLayout.Bands[0].Columns["AA_NPPersDaten_NNPFirmenname_ALT"].Header.Caption = "Angaben nat. Pers. / Firmenname";
                    m_ugAenderungSteuernummern.DisplayLayout.Bands[0].Columns["AA_NPIdNr_NNPRechtsform_ALT"].Header.Caption = "IdNr / Rechtsform";
                }
                else
                {
                    m_ugAenderungSteuernummern.DisplayLayout.Bands[0].Columns["AA_NPPersDaten_NNPFirmenname_ALT"].Header.Caption = "Angaben natürliche Person";
                    m_ugAenderungSteuernummern.DisplayLayout.Bands[0].Columns["AA_NPIdNr_NNPRechtsform_ALT"].Header.Caption = "Identifikationsnummer";
                }
            }
            else
            {
                m_ugAenderungSteuernummern.DisplayLayout.Bands[0].Columns["AA_NPPersDaten_NNPFirmenname_ALT"].Header.Caption = "Firmenname";
                m_ugAenderungSteuernummern.DisplayLayout.Bands[0].Columns["AA_NPIdNr_NNPRechtsform_ALT"].Header.Caption = "Rechtsform";
            }

            // Clears the active row and selection left by the rebuild, so no entry looks chosen
            // when the form opens.
            m_ugAenderungSteuernummern.ActiveRow = null; // don't focus any row
            m_ugAenderungSteuernummern.Selected.Rows.Clear(); // don't select any rows
        }

        private void frmELSTER_AenderungSteuernummern_Load(object sender, EventArgs e)
        {
            // Filling on Load rather than in the constructor means the list passed in is already
            // stored when the grid is built.
            this.fillGrid();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Hides this form while per-entry dialogs are open. It then loops, opening one dialog per
        /// row, for as long as the user keeps navigating with Retry.
        /// </summary>
        private void m_ugAenderungSteuernummern_DoubleClickCell(object sender, DoubleClickCellEventArgs e)
        {
            Hide();
            try
            {
                UltraGridRow row = e.Cell.Row;

                while (row != null)
                {
                    // The firm-number cell is the key into the shared list. A number missing from
                    // the list throws KeyNotFoundException, which the catch below reports.
                    string firmaNr = row.Cells["AA_HIS_FirmaNr"].Value.ToString();

                    // Fresh defaults for each pass, so a non-Retry result or an unsaved dialog
                    // cannot inherit the previous row's outcome.
                    DialogResult ret = DialogResult.Ignore;
                    bool directionPrevious = false;
                    bool bAenderungspeicherung = false;

                    AI_ELSTER_AenderungStNr oAenderungStNr =
                        m_slistFirmaAenderungSteuernummer[firmaNr];

                    // The entry is passed by ref, so the dialog may replace the reference. The
                    // variable is written back below only when the dialog reports that data was
                    // saved.
                    using (frmELSTER_AenderungSteuernummer dlg =
                        new frmELSTER_AenderungSteuernummer(ref oAenderungStNr))
                    {
                        ret = dlg.ShowDialog();

                        if (ret == DialogResult.Retry) // Vorherige/nachfolgende Einstellung
                            directionPrevious = dlg.DirectionPrevious;

                        bAenderungspeicherung = dlg.DatenSpeicherung;
                    }

                    // Stores the possibly replaced entry under the same key. AddOrUpdateRow then
                    // finds the existing row and refreshes only its date cells.
                    if (bAenderungspeicherung)
                    {
                        m_slistFirmaAenderungSteuernummer[firmaNr] = oAenderungStNr;
                        AddOrUpdateRow(oAenderungStNr);
                    }

                    // Retry means navigate: DirectionPrevious selects the previous sibling,
                    // otherwise the next one. At the first or last row, row becomes null and the
                    // loop ends. Any other result ends the loop at once.
                    if (ret == DialogResult.Retry)
                    {
                        if (directionPrevious)
                        {
                            if (row.HasPrevSibling())
                                row = row.GetSibling(SiblingRow.Previous);
                            else
                                row = null;
                        }
                        else
                        {
                            if (row.HasNextSibling())
                            {
                                row = row.GetSibling(SiblingRow.Next);
                                row.Activated = true;
                            }
                            else
                                row = null;
                        }

                        // Activating and selecting the new row keeps the grid in step with the
                        // entry whose dialog opens on the next pass.
                        if (row != null)
                        {
                            row.Activated = true;
                            m_ugAenderungSteuernummern.Selected.Rows.Clear();
                            m_ugAenderungSteuernummern.Selected.Rows.Add(row);
                        }
                    }
                    else
                        row = null;
                }
            }
            catch (Exception ex) { MessageBox.Show(ex.ToString()); }
            finally
            {
                // Runs even after an exception, so the hidden form always reappears on top.
                this.Show();
                this.BringToFront();
            }
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_AA_HIS_FirmaNr = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_HIS_FirmaNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_ELSTERStNr_NEU = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ELSTERStNr_NEU");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_DatumAb = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("DatumAb");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_AA_NPPersDaten_NNPFirmenname_NEU = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_NPPersDaten_NNPFirmenname_NEU");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_AA_NPIdNr_NNPRechtsform_NEU = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_NPIdNr_NNPRechtsform_NEU");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_AA_Strasse_NEU = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_Strasse_NEU");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_AA_Hausnummer_NEU = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_Hausnummer_NEU");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_AA_Hausnummernzusatz_NEU = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_Hausnummernzusatz_NEU");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_ELSTERStNr_ALT = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ELSTERStNr_ALT");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_AA_PLZ_NEU = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_PLZ_NEU");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_AA_Ort_NEU = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_Ort_NEU");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_AA_Land_NEU = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_Land_NEU");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_DatumBis = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("DatumBis");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_AA_NPPersDaten_NNPFirmenname_ALT = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_NPPersDaten_NNPFirmenname_ALT");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_AA_NPIdNr_NNPRechtsform_ALT = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_NPIdNr_NNPRechtsform_ALT");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_AA_Strasse_ALT = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_Strasse_ALT");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_AA_Hausnummer_ALT = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_Hausnummer_ALT");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_AA_Hausnummernzusatz_ALT = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_Hausnummernzusatz_ALT");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_AA_PLZ_ALT = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_PLZ_ALT");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_AA_Ort_ALT = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_Ort_ALT");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udc_AA_Land_ALT = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_Land_ALT");
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridBand uDGDB_Stammdaten = new Infragistics.Win.UltraWinGrid.UltraGridBand("Stammdaten", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_AA_HIS_FirmaNr = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_HIS_FirmaNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_AA_NPPersDaten_NNPFirmenname_NEU = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_NPPersDaten_NNPFirmenname_NEU");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_ELSTERStNr_ALT = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ELSTERStNr_ALT");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_DatumBis = new Infragistics.Win.UltraWinGrid.UltraGridColumn("DatumBis");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_ELSTERStNr_NEU = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ELSTERStNr_NEU");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_DatumAb = new Infragistics.Win.UltraWinGrid.UltraGridColumn("DatumAb");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_AA_NPIdNr_NNPRechtsform_NEU = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_NPIdNr_NNPRechtsform_NEU");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_AA_NPIdNr_NNPRechtsform_ALT = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_NPIdNr_NNPRechtsform_ALT");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_AA_NPPersDaten_NNPFirmenname_ALT = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_NPPersDaten_NNPFirmenname_ALT");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_AA_Strasse_NEU = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_Strasse_NEU");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_AA_Strasse_ALT = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_Strasse_ALT");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_AA_Hausnummer_NEU = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_Hausnummer_NEU");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_AA_Hausnummer_ALT = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_Hausnummer_ALT");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_AA_Hausnummernzusatz_ALT = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_Hausnummernzusatz_ALT");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_AA_Hausnummernzusatz_NEU = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_Hausnummernzusatz_NEU");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_AA_PLZ_NEU = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_PLZ_NEU");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_AA_PLZ_ALT = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_PLZ_ALT");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_AA_Ort_NEU = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_Ort_NEU");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_AA_Ort_ALT = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_Ort_ALT");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_AA_Land_NEU = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_Land_NEU");
            Infragistics.Win.UltraWinGrid.UltraGridColumn uDGC_AA_Land_ALT = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_Land_ALT");
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance24 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance25 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance27 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance26 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance28 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance29 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance30 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance31 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance32 = new Infragistics.Win.Appearance();
            m_udsAenderungSteuernummern = new Infragistics.Win.UltraWinDataSource.UltraDataSource(this.components);
            m_ugAenderungSteuernummern = new Infragistics.Win.UltraWinGrid.UltraGrid();
            btnOK = new HISForm.AI_Button();
            btnAbbruch = new HISForm.AI_Button();
            aI_Label1 = new HISForm.AI_Label();
            aI_Label5 = new HISForm.AI_Label();
            ((System.ComponentModel.ISupportInitialize)(m_udsAenderungSteuernummern)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(m_ugAenderungSteuernummern)).BeginInit();
            SuspendLayout();
            // 
            // udc_AA_HIS_FirmaNr
            // 
            udc_AA_HIS_FirmaNr.DefaultValue = "";
            // 
            // udc_ELSTERStNr_NEU
            // 
            udc_ELSTERStNr_NEU.DefaultValue = "";
            // 
            // udc_DatumAb
            // 
            udc_DatumAb.DataType = typeof(System.DateTime);
            // 
            // udc_AA_NPPersDaten_NNPFirmenname_NEU
            // 
            udc_AA_NPPersDaten_NNPFirmenname_NEU.DefaultValue = "";
            // 
            // udc_AA_NPIdNr_NNPRechtsform_NEU
            // 
            udc_AA_NPIdNr_NNPRechtsform_NEU.DefaultValue = "";
            // 
            // udc_AA_Strasse_NEU
            // 
            udc_AA_Strasse_NEU.DefaultValue = "";
            // 
            // udc_AA_Hausnummer_NEU
            // 
            udc_AA_Hausnummer_NEU.DefaultValue = "";
            // 
            // udc_AA_Hausnummernzusatz_NEU
            // 
            udc_AA_Hausnummernzusatz_NEU.DefaultValue = "";
            // 
            // udc_ELSTERStNr_ALT
            // 
            udc_ELSTERStNr_ALT.DefaultValue = "";
            // 
            // udc_AA_PLZ_NEU
            // 
            udc_AA_PLZ_NEU.DefaultValue = "";
            // 
            // udc_AA_Ort_NEU
            // 
            udc_AA_Ort_NEU.DefaultValue = "";
            // 
            // udc_AA_Land_NEU
            // 
            udc_AA_Land_NEU.DefaultValue = "";
            // 
            // udc_DatumBis
            // 
            udc_DatumBis.DataType = typeof(System.DateTime);
            // 
            // udc_AA_NPPersDaten_NNPFirmenname_ALT
            // 
            udc_AA_NPPersDaten_NNPFirmenname_ALT.DefaultValue = "";
            // 
            // udc_AA_NPIdNr_NNPRechtsform_ALT
            // 
            udc_AA_NPIdNr_NNPRechtsform_ALT.DefaultValue = "";
            // 
            // udc_AA_Strasse_ALT
            // 
            udc_AA_Strasse_ALT.DefaultValue = "";
            // 
            // udc_AA_Hausnummer_ALT
            // 
            udc_AA_Hausnummer_ALT.DefaultValue = "";
            // 
            // udc_AA_Hausnummernzusatz_ALT
            // 
            udc_AA_Hausnummernzusatz_ALT.DefaultValue = "";
            // 
            // udc_AA_PLZ_ALT
            // 
            udc_AA_PLZ_ALT.DefaultValue = "";
            // 
            // udc_AA_Ort_ALT
            // 
            udc_AA_Ort_ALT.DefaultValue = "";
            // 
            // udc_AA_Land_ALT
            // 
            udc_AA_Land_ALT.DefaultValue = "";
            // 
            // m_udsAenderungSteuernummern
            // 
            m_udsAenderungSteuernummern.Band.Columns.AddRange(new object[] { udc_AA_HIS_FirmaNr, udc_ELSTERStNr_NEU, udc_DatumAb, udc_AA_NPPersDaten_NNPFirmenname_NEU, udc_AA_NPIdNr_NNPRechtsform_NEU, udc_AA_Strasse_NEU, udc_AA_Hausnummer_NEU, udc_AA_Hausnummernzusatz_NEU, udc_ELSTERStNr_ALT, udc_AA_PLZ_NEU, udc_AA_Ort_NEU, udc_AA_Land_NEU, udc_DatumBis, udc_AA_NPPersDaten_NNPFirmenname_ALT, udc_AA_NPIdNr_NNPRechtsform_ALT, udc_AA_Strasse_ALT, udc_AA_Hausnummer_ALT, udc_AA_Hausnummernzusatz_ALT, udc_AA_PLZ_ALT, udc_AA_Ort_ALT, udc_AA_Land_ALT });
            m_udsAenderungSteuernummern.Band.Key = "Stammdaten";
            // 
            // m_ugAenderungSteuernummern
            // 
            m_ugAenderungSteuernummern.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            m_ugAenderungSteuernummern.DataMember = "Stammdaten";
            m_ugAenderungSteuernummern.DataSource = m_udsAenderungSteuernummern;
            appearance1.BackColor = SystemColors.Window;
            appearance1.BorderColor = Color.Black;
            appearance1.BorderColor2 = Color.Black;
            m_ugAenderungSteuernummern.DisplayLayout.Appearance = appearance1;
            uDGDB_Stammdaten.ColHeaderLines = 2;
            uDGC_AA_HIS_FirmaNr.Header.Caption = "Nr";
            uDGC_AA_HIS_FirmaNr.Header.Fixed = true;
            uDGC_AA_HIS_FirmaNr.Header.ToolTipText = "HIS KassenNr";
            uDGC_AA_HIS_FirmaNr.Header.VisiblePosition = 0;
            uDGC_AA_HIS_FirmaNr.RowLayoutColumnInfo.OriginX = 0;
            uDGC_AA_HIS_FirmaNr.RowLayoutColumnInfo.OriginY = 0;
            uDGC_AA_HIS_FirmaNr.RowLayoutColumnInfo.SpanX = 2;
            uDGC_AA_HIS_FirmaNr.RowLayoutColumnInfo.SpanY = 2;
            uDGC_AA_HIS_FirmaNr.Width = 40;
            uDGC_AA_NPPersDaten_NNPFirmenname_NEU.Header.Fixed = true;
            uDGC_AA_NPPersDaten_NNPFirmenname_NEU.Header.VisiblePosition = 1;
            uDGC_AA_NPPersDaten_NNPFirmenname_NEU.RowLayoutColumnInfo.OriginX = 6;
            uDGC_AA_NPPersDaten_NNPFirmenname_NEU.RowLayoutColumnInfo.OriginY = 0;
            uDGC_AA_NPPersDaten_NNPFirmenname_NEU.RowLayoutColumnInfo.SpanX = 2;
            uDGC_AA_NPPersDaten_NNPFirmenname_NEU.RowLayoutColumnInfo.SpanY = 2;
            uDGC_AA_NPPersDaten_NNPFirmenname_NEU.Width = 250;
            uDGC_ELSTERStNr_ALT.Header.Caption = "ELSTER-StNr ALT";
            uDGC_ELSTERStNr_ALT.Header.ToolTipText = "HIS FilialNr";
            uDGC_ELSTERStNr_ALT.Header.VisiblePosition = 2;
            uDGC_ELSTERStNr_ALT.RowLayoutColumnInfo.OriginX = 2;
            uDGC_ELSTERStNr_ALT.RowLayoutColumnInfo.OriginY = 2;
            uDGC_ELSTERStNr_ALT.RowLayoutColumnInfo.SpanX = 2;
            uDGC_ELSTERStNr_ALT.RowLayoutColumnInfo.SpanY = 2;
            uDGC_ELSTERStNr_ALT.Width = 150;
            uDGC_DatumBis.Format = "dd.MM.yyyy";
            uDGC_DatumBis.Header.Caption = "gültig bis";
            uDGC_DatumBis.Header.ToolTipText = "Inbetriebnahme Datum";
            uDGC_DatumBis.Header.VisiblePosition = 5;
            uDGC_DatumBis.RowLayoutColumnInfo.OriginX = 4;
            uDGC_DatumBis.RowLayoutColumnInfo.OriginY = 2;
            uDGC_DatumBis.RowLayoutColumnInfo.SpanX = 2;
            uDGC_DatumBis.RowLayoutColumnInfo.SpanY = 2;
            uDGC_DatumBis.Width = 80;
            uDGC_ELSTERStNr_NEU.Header.Caption = "ELSTER-StNr NEU";
            uDGC_ELSTERStNr_NEU.Header.VisiblePosition = 3;
            uDGC_ELSTERStNr_NEU.RowLayoutColumnInfo.OriginX = 2;
            uDGC_ELSTERStNr_NEU.RowLayoutColumnInfo.OriginY = 0;
            uDGC_ELSTERStNr_NEU.RowLayoutColumnInfo.SpanX = 2;
            uDGC_ELSTERStNr_NEU.RowLayoutColumnInfo.SpanY = 2;
            uDGC_ELSTERStNr_NEU.Width = 150;
            uDGC_DatumAb.Format = "dd.MM.yyyy";
            uDGC_DatumAb.Header.Caption = "gültig ab";
            uDGC_DatumAb.Header.ToolTipText = "Anschaffung Datum";
            uDGC_DatumAb.Header.VisiblePosition = 4;
            uDGC_DatumAb.RowLayoutColumnInfo.OriginX = 4;
            uDGC_DatumAb.RowLayoutColumnInfo.OriginY = 0;
            uDGC_DatumAb.RowLayoutColumnInfo.SpanX = 2;
            uDGC_DatumAb.RowLayoutColumnInfo.SpanY = 2;
            uDGC_DatumAb.Width = 80;
            uDGC_AA_NPIdNr_NNPRechtsform_NEU.Header.Caption = "AA_NPIdNr_NNPRechtsform_NEU *)";
            uDGC_AA_NPIdNr_NNPRechtsform_NEU.Header.VisiblePosition = 6;
            uDGC_AA_NPIdNr_NNPRechtsform_NEU.RowLayoutColumnInfo.OriginX = 8;
            uDGC_AA_NPIdNr_NNPRechtsform_NEU.RowLayoutColumnInfo.OriginY = 0;
            uDGC_AA_NPIdNr_NNPRechtsform_NEU.RowLayoutColumnInfo.SpanX = 2;
            uDGC_AA_NPIdNr_NNPRechtsform_NEU.RowLayoutColumnInfo.SpanY = 2;
            uDGC_AA_NPIdNr_NNPRechtsform_NEU.Width = 150;
            uDGC_AA_NPIdNr_NNPRechtsform_ALT.Header.VisiblePosition = 7;
            uDGC_AA_NPIdNr_NNPRechtsform_ALT.RowLayoutColumnInfo.OriginX = 8;
            uDGC_AA_NPIdNr_NNPRechtsform_ALT.RowLayoutColumnInfo.OriginY = 2;
            uDGC_AA_NPIdNr_NNPRechtsform_ALT.RowLayoutColumnInfo.SpanX = 2;
            uDGC_AA_NPIdNr_NNPRechtsform_ALT.RowLayoutColumnInfo.SpanY = 2;
            uDGC_AA_NPIdNr_NNPRechtsform_ALT.Width = 150;
            uDGC_AA_NPPersDaten_NNPFirmenname_ALT.Header.VisiblePosition = 8;
            uDGC_AA_NPPersDaten_NNPFirmenname_ALT.RowLayoutColumnInfo.OriginX = 6;
            uDGC_AA_NPPersDaten_NNPFirmenname_ALT.RowLayoutColumnInfo.OriginY = 2;
            uDGC_AA_NPPersDaten_NNPFirmenname_ALT.RowLayoutColumnInfo.SpanX = 2;
            uDGC_AA_NPPersDaten_NNPFirmenname_ALT.RowLayoutColumnInfo.SpanY = 2;
            uDGC_AA_NPPersDaten_NNPFirmenname_ALT.Width = 250;
            uDGC_AA_Strasse_NEU.Header.Caption = "Strasse NEU *)";
            uDGC_AA_Strasse_NEU.Header.VisiblePosition = 9;
            uDGC_AA_Strasse_NEU.RowLayoutColumnInfo.OriginX = 10;
            uDGC_AA_Strasse_NEU.RowLayoutColumnInfo.OriginY = 0;
            uDGC_AA_Strasse_NEU.RowLayoutColumnInfo.SpanX = 2;
            uDGC_AA_Strasse_NEU.RowLayoutColumnInfo.SpanY = 2;
            uDGC_AA_Strasse_NEU.Width = 150;
            uDGC_AA_Strasse_ALT.Header.Caption = "Straße ALT";
            uDGC_AA_Strasse_ALT.Header.VisiblePosition = 10;
            uDGC_AA_Strasse_ALT.RowLayoutColumnInfo.OriginX = 10;
            uDGC_AA_Strasse_ALT.RowLayoutColumnInfo.OriginY = 2;
            uDGC_AA_Strasse_ALT.RowLayoutColumnInfo.SpanX = 2;
            uDGC_AA_Strasse_ALT.RowLayoutColumnInfo.SpanY = 2;
            uDGC_AA_Strasse_ALT.Width = 150;
            uDGC_AA_Hausnummer_NEU.Header.Caption = "Hausnummer NEU *)";
            uDGC_AA_Hausnummer_NEU.Header.VisiblePosition = 11;
            uDGC_AA_Hausnummer_NEU.RowLayoutColumnInfo.OriginX = 12;
            uDGC_AA_Hausnummer_NEU.RowLayoutColumnInfo.OriginY = 0;
            uDGC_AA_Hausnummer_NEU.RowLayoutColumnInfo.SpanX = 2;
            uDGC_AA_Hausnummer_NEU.RowLayoutColumnInfo.SpanY = 2;
            uDGC_AA_Hausnummer_NEU.Width = 40;
            uDGC_AA_Hausnummer_ALT.Header.Caption = "Hausnummer ALT";
            uDGC_AA_Hausnummer_ALT.Header.VisiblePosition = 12;
            uDGC_AA_Hausnummer_ALT.RowLayoutColumnInfo.OriginX = 12;
            uDGC_AA_Hausnummer_ALT.RowLayoutColumnInfo.OriginY = 2;
            uDGC_AA_Hausnummer_ALT.RowLayoutColumnInfo.SpanX = 2;
            uDGC_AA_Hausnummer_ALT.RowLayoutColumnInfo.SpanY = 2;
            uDGC_AA_Hausnummer_ALT.Width = 40;
            uDGC_AA_Hausnummernzusatz_ALT.Header.Caption = "Hausnummernzusatz ALT";
            uDGC_AA_Hausnummernzusatz_ALT.Header.VisiblePosition = 13;
            uDGC_AA_Hausnummernzusatz_ALT.RowLayoutColumnInfo.OriginX = 14;
            uDGC_AA_Hausnummernzusatz_ALT.RowLayoutColumnInfo.OriginY = 2;
            uDGC_AA_Hausnummernzusatz_ALT.RowLayoutColumnInfo.SpanX = 2;
            uDGC_AA_Hausnummernzusatz_ALT.RowLayoutColumnInfo.SpanY = 2;
            uDGC_AA_Hausnummernzusatz_ALT.Width = 40;
            uDGC_AA_Hausnummernzusatz_NEU.Header.Caption = "Hausnummernzusatz NEU *)";
            uDGC_AA_Hausnummernzusatz_NEU.Header.VisiblePosition = 14;
            uDGC_AA_Hausnummernzusatz_NEU.RowLayoutColumnInfo.OriginX = 14;
            uDGC_AA_Hausnummernzusatz_NEU.RowLayoutColumnInfo.OriginY = 0;
            uDGC_AA_Hausnummernzusatz_NEU.RowLayoutColumnInfo.SpanX = 2;
            uDGC_AA_Hausnummernzusatz_NEU.RowLayoutColumnInfo.SpanY = 2;
            uDGC_AA_Hausnummernzusatz_NEU.Width = 40;
            uDGC_AA_PLZ_NEU.Header.Caption = "PLZ NEU *)";
            uDGC_AA_PLZ_NEU.Header.VisiblePosition = 15;
            uDGC_AA_PLZ_NEU.RowLayoutColumnInfo.OriginX = 16;
            uDGC_AA_PLZ_NEU.RowLayoutColumnInfo.OriginY = 0;
            uDGC_AA_PLZ_NEU.RowLayoutColumnInfo.SpanX = 2;
            uDGC_AA_PLZ_NEU.RowLayoutColumnInfo.SpanY = 2;
            uDGC_AA_PLZ_NEU.Width = 48;
            uDGC_AA_PLZ_ALT.Header.Caption = "PLZ ALT";
            uDGC_AA_PLZ_ALT.Header.VisiblePosition = 16;
            uDGC_AA_PLZ_ALT.RowLayoutColumnInfo.OriginX = 16;
            uDGC_AA_PLZ_ALT.RowLayoutColumnInfo.OriginY = 2;
            uDGC_AA_PLZ_ALT.RowLayoutColumnInfo.SpanX = 2;
            uDGC_AA_PLZ_ALT.RowLayoutColumnInfo.SpanY = 2;
            uDGC_AA_PLZ_ALT.Width = 48;
            uDGC_AA_Ort_NEU.Header.Caption = "Ort NEU *)";
            uDGC_AA_Ort_NEU.Header.VisiblePosition = 17;
            uDGC_AA_Ort_NEU.RowLayoutColumnInfo.OriginX = 18;
            uDGC_AA_Ort_NEU.RowLayoutColumnInfo.OriginY = 0;
            uDGC_AA_Ort_NEU.RowLayoutColumnInfo.SpanX = 2;
            uDGC_AA_Ort_NEU.RowLayoutColumnInfo.SpanY = 2;
            uDGC_AA_Ort_NEU.Width = 150;
            uDGC_AA_Ort_ALT.Header.Caption = "Ort ALT";
            uDGC_AA_Ort_ALT.Header.VisiblePosition = 18;
            uDGC_AA_Ort_ALT.RowLayoutColumnInfo.OriginX = 18;
            uDGC_AA_Ort_ALT.RowLayoutColumnInfo.OriginY = 2;
            uDGC_AA_Ort_ALT.RowLayoutColumnInfo.SpanX = 2;
            uDGC_AA_Ort_ALT.RowLayoutColumnInfo.SpanY = 2;
            uDGC_AA_Ort_ALT.Width = 150;
            uDGC_AA_Land_NEU.Header.Caption = "AA_Land_NEU *)";
            uDGC_AA_Land_NEU.Header.VisiblePosition = 19;
            uDGC_AA_Land_NEU.Hidden = true;
            uDGC_AA_Land_ALT.Header.VisiblePosition = 20;
            uDGC_AA_Land_ALT.Hidden = true;
            uDGDB_Stammdaten.Columns.AddRange(new object[] { uDGC_AA_HIS_FirmaNr, uDGC_AA_NPPersDaten_NNPFirmenname_NEU, uDGC_ELSTERStNr_ALT, uDGC_DatumBis, uDGC_ELSTERStNr_NEU, uDGC_DatumAb, uDGC_AA_NPIdNr_NNPRechtsform_NEU, uDGC_AA_NPIdNr_NNPRechtsform_ALT, uDGC_AA_NPPersDaten_NNPFirmenname_ALT, uDGC_AA_Strasse_NEU, uDGC_AA_Strasse_ALT, uDGC_AA_Hausnummer_NEU, uDGC_AA_Hausnummer_ALT, uDGC_AA_Hausnummernzusatz_ALT, uDGC_AA_Hausnummernzusatz_NEU, uDGC_AA_PLZ_NEU, uDGC_AA_PLZ_ALT, uDGC_AA_Ort_NEU, uDGC_AA_Ort_ALT, uDGC_AA_Land_NEU, uDGC_AA_Land_ALT });
            appearance3.FontData.SizeInPoints = 8F;
            appearance3.TextVAlignAsString = "Top";
            uDGDB_Stammdaten.Header.Appearance = appearance3;
            uDGDB_Stammdaten.RowLayoutStyle = Infragistics.Win.UltraWinGrid.RowLayoutStyle.ColumnLayout;
            m_ugAenderungSteuernummern.DisplayLayout.BandsSerializer.Add(uDGDB_Stammdaten);
            m_ugAenderungSteuernummern.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            m_ugAenderungSteuernummern.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
            appearance5.BackColor = SystemColors.ActiveBorder;
            appearance5.BackColor2 = SystemColors.ControlDark;
            appearance5.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance5.BorderColor = SystemColors.Window;
            m_ugAenderungSteuernummern.DisplayLayout.GroupByBox.Appearance = appearance5;
            appearance24.ForeColor = SystemColors.GrayText;
            m_ugAenderungSteuernummern.DisplayLayout.GroupByBox.BandLabelAppearance = appearance24;
            m_ugAenderungSteuernummern.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            m_ugAenderungSteuernummern.DisplayLayout.GroupByBox.Hidden = true;
            appearance25.BackColor = SystemColors.ControlLightLight;
            appearance25.BackColor2 = SystemColors.Control;
            appearance25.BackGradientStyle = Infragistics.Win.GradientStyle.VerticalBump;
            appearance25.ForeColor = SystemColors.GrayText;
            m_ugAenderungSteuernummern.DisplayLayout.GroupByBox.PromptAppearance = appearance25;
            m_ugAenderungSteuernummern.DisplayLayout.MaxColScrollRegions = 1;
            m_ugAenderungSteuernummern.DisplayLayout.MaxRowScrollRegions = 1;
            appearance27.BackColor = SystemColors.Window;
            appearance27.ForeColor = SystemColors.ControlText;
            m_ugAenderungSteuernummern.DisplayLayout.Override.ActiveCellAppearance = appearance27;
            appearance26.BackColor = SystemColors.Highlight;
            appearance26.ForeColor = SystemColors.HighlightText;
            m_ugAenderungSteuernummern.DisplayLayout.Override.ActiveRowAppearance = appearance26;
            m_ugAenderungSteuernummern.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No;
            m_ugAenderungSteuernummern.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
            m_ugAenderungSteuernummern.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False;
            m_ugAenderungSteuernummern.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.False;
            m_ugAenderungSteuernummern.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False;
            m_ugAenderungSteuernummern.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted;
            m_ugAenderungSteuernummern.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted;
            appearance28.BackColor = SystemColors.Window;
            m_ugAenderungSteuernummern.DisplayLayout.Override.CardAreaAppearance = appearance28;
            appearance29.BorderColor = Color.Silver;
            appearance29.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
            m_ugAenderungSteuernummern.DisplayLayout.Override.CellAppearance = appearance29;
            m_ugAenderungSteuernummern.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect;
            m_ugAenderungSteuernummern.DisplayLayout.Override.CellPadding = 0;
            appearance30.BackColor = SystemColors.Control;
            appearance30.BackColor2 = SystemColors.ControlDark;
            appearance30.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
            appearance30.BackGradientStyle = Infragistics.Win.GradientStyle.VerticalBump;
            appearance30.BorderColor = SystemColors.Window;
            m_ugAenderungSteuernummern.DisplayLayout.Override.GroupByRowAppearance = appearance30;
            appearance31.TextHAlignAsString = "Left";
            m_ugAenderungSteuernummern.DisplayLayout.Override.HeaderAppearance = appearance31;
            m_ugAenderungSteuernummern.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortSingle;
            m_ugAenderungSteuernummern.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand;
            appearance32.BackColor = SystemColors.Window;
            appearance32.BorderColor = Color.Black;
            appearance32.BorderColor2 = Color.Black;
            m_ugAenderungSteuernummern.DisplayLayout.Override.RowAppearance = appearance32;
            m_ugAenderungSteuernummern.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            m_ugAenderungSteuernummern.DisplayLayout.Override.RowSpacingAfter = 3;
            m_ugAenderungSteuernummern.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None;
            m_ugAenderungSteuernummern.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single;
            appearance13.BackColor = SystemColors.ControlLight;
            m_ugAenderungSteuernummern.DisplayLayout.Override.TemplateAddRowAppearance = appearance13;
            m_ugAenderungSteuernummern.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
            m_ugAenderungSteuernummern.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            m_ugAenderungSteuernummern.DisplayLayout.UseFixedHeaders = true;
            m_ugAenderungSteuernummern.Font = new Font("Microsoft Sans Serif", 9.75F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            m_ugAenderungSteuernummern.Location = new Point(12, 12);
            m_ugAenderungSteuernummern.Margin = new Padding(4);
            m_ugAenderungSteuernummern.Name = "m_ugAenderungSteuernummern";
            m_ugAenderungSteuernummern.Size = new Size(983, 287);
            m_ugAenderungSteuernummern.TabIndex = 110;
            m_ugAenderungSteuernummern.Text = "ultraGrid1";
            m_ugAenderungSteuernummern.DoubleClickCell += new DoubleClickCellEventHandler(m_ugAenderungSteuernummern_DoubleClickCell);
            // 
            // btnOK
            // 
            btnOK.Anchor = AnchorStyles.Bottom;
            btnOK.Location = new Point(895, 353);
            btnOK.Margin = new Padding(4);
            btnOK.Name = "btnOK";
            btnOK.Size = new Size(100, 40);
            btnOK.TabIndex = 121;
            btnOK.Text = "OK";
            btnOK.Click += new EventHandler(btnOK_Click);
            // 
            // btnAbbruch
            // 
            btnAbbruch.Anchor = AnchorStyles.Bottom;
            btnAbbruch.Location = new Point(16, 353);
            btnAbbruch.Margin = new Padding(4);
            btnAbbruch.Name = "btnAbbruch";
            btnAbbruch.Size = new Size(100, 40);
            btnAbbruch.TabIndex = 120;
            btnAbbruch.Text = "Abbrechen";
            btnAbbruch.Click += new EventHandler(btnAbbruch_Click);
            // 
            // aI_Label1
            // 
            aI_Label1.AutoSize = true;
            aI_Label1.Location = new Point(13, 303);
            aI_Label1.Margin = new Padding(4, 0, 4, 0);
            aI_Label1.Name = "aI_Label1";
            aI_Label1.Size = new Size(540, 16);
            aI_Label1.TabIndex = 125;
            aI_Label1.Text = "Hinweis: Sie können das Datum eines Eintrag durch Doppel-Klick auf die Zeile bearbeiten.";
            // 
            // aI_Label5
            // 
            aI_Label5.Location = new Point(9, 322);
            aI_Label5.Margin = new Padding(4, 0, 4, 0);
            aI_Label5.Name = "aI_Label5";
            aI_Label5.Size = new Size(986, 20);
            aI_Label5.TabIndex = 137;
            aI_Label5.Text = "*) Sollten die angezeigten aktuellen Firmendaten veraltet / falsch sein, müssen diese im Firmenstamm korrigiert werden, BEVOR der Delta-Export durchgeführt wird. ";
            // 
            // frmELSTER_AenderungSteuernummern
            // 
            AutoScaleDimensions = new SizeF(8F, 16F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(1008, 406);
            ControlBox = false;
            Controls.Add(aI_Label5);
            Controls.Add(aI_Label1);
            Controls.Add(btnOK);
            Controls.Add(btnAbbruch);
            Controls.Add(m_ugAenderungSteuernummern);
            Font = new Font("Microsoft Sans Serif", 9.75F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            Margin = new Padding(4);
            Name = "frmELSTER_AenderungSteuernummern";
            SizeGripStyle = SizeGripStyle.Hide;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Änderung Steuernummern";
            Load += new EventHandler(frmELSTER_AenderungSteuernummern_Load);
            ((System.ComponentModel.ISupportInitialize)(m_udsAenderungSteuernummern)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(m_ugAenderungSteuernummern)).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion Methods
    }
}
