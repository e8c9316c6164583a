/*
 * Lists the registers returned by AI_Kasse.getObjList(true) in a read-only grid, with their
 * branch, company, hardware and recording-system (TSE) data, whether an ELSTER report is needed,
 * and whether that report's data has errors. On load the main client's customer ID is read, then
 * fillGrid empties the data source and calls AddOrUpdateRow for each register. AddOrUpdateRow is
 * also reused to refresh a single row after a detail dialog has saved. Double-clicking opens
 * frmELSTER_Kasse for the row and can step through neighbouring rows. DatenSpeicherung tells the
 * caller whether any of those dialogs saved. Row colour follows MeldungJN and MeldungJ_Fehler,
 * resizing spreads extra width over five text columns, and right-click shows their full text.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace HisGui.ELSTER
{
    public class frmELSTER_Kassen : HISForm.AI_Form
    {
        #region Member
        /// <summary>
        /// Set to true as soon as one opened detail dialog reports DatenSpeicherung. Nothing in
        /// this form sets it back to false, so it stays true for the rest of the form's life.
        /// </summary>
        private bool m_bDatenSpeicherung = false;
        public bool DatenSpeicherung { get { return this.m_bDatenSpeicherung; } }

        private IContainer components;
        private Infragistics.Win.UltraWinDataSource.UltraDataSource m_udsKassen;
        private Infragistics.Win.UltraWinGrid.UltraGrid m_ugKassen;
        private HISForm.AI_Button btnEnde;

        /// <summary>
        /// The starting value is overwritten in m_ugKassen_InitializeLayout by the summed width of
        /// the top layout row. m_ugKassen_Resize measures growth against that sum.
        /// </summary>
        private int m_Grid_WidthOrg = 976;
        /// <summary>
        /// Filled in m_ugKassen_InitializeLayout with the designer widths of the keys below.
        /// Resizing always adds growth to these stored widths, so repeated resizes never
        /// accumulate.
        /// </summary>
        private SortedList<string, int> m_listColumnKeysResizeWidthOrg = new SortedList<string, int>();
        /// <summary>
        /// Share of the extra grid width given to each column. The shares add up to 100
        /// (35+10+10+10+35), so apart from rounding all growth is distributed.
        /// </summary>
        private SortedList<string, int> m_listColumnKeysResizePercent = new SortedList<string, int>() { 
                { "MeldungN_GruendeText_MeldungJ_FehlerText", 35 },
                { "AusserbetriebnahmeGrund", 10 },
                { "HardwareHerstellerModellSysteminfo", 10 },
                { "HardwareHerstellerModellManuell", 10 },
                { "ELSTER_Bemerkungen", 35 },
            };

        /// <summary>
        /// Columns whose full, possibly multi-line or truncated text is shown in a message box on
        /// right-click. The keys are the same as in the resize list.
        /// </summary>
        private List<string> m_listColumnKeysMessageBoxOnRightClick = new List<string>() { 
            "MeldungN_GruendeText_MeldungJ_FehlerText",
            "AusserbetriebnahmeGrund",
            "HardwareHerstellerModellSysteminfo",
            "HardwareHerstellerModellManuell",
            "ELSTER_Bemerkungen" };

        /// <summary>
        /// Passed to every frmELSTER_Kasse opened from the grid. It stays empty if the main client
        /// is not valid.
        /// </summary>
        private string m_strAIKundenKennung = "";
        #endregion

        #region Form-Events
        public frmELSTER_Kassen()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Maximizing after filling fires Resize on the grid, which then widens the text columns
        /// from the widths captured in InitializeLayout.
        /// </summary>
        private void frmELSTER_Kassen_Load(object sender, EventArgs e)
        {
            using (var oMandant = MiroRo.Basisdaten.AI_Mandant.getObject(MiroRo.Basisdaten.AI_Mandant.getHauptMandant()))
            {
                if (oMandant.isValid())
                {
                    this.m_strAIKundenKennung = oMandant.getAIKundKenn();
                }
            }

            this.fillGrid();

            this.WindowState = FormWindowState.Maximized;
        }
        #endregion

        #region Grid
        /// <summary>
        /// Rebuilds the grid from scratch. Any exception is shown with its full text and stops the
        /// loading at that register; the rows added before it remain. The sort indicators are
        /// applied whether or not loading failed: reporting registers first, erroneous ones before
        /// correct ones, then by number ascending.
        /// </summary>
        private void fillGrid()
        {
            try
            {
                this.m_udsKassen.Rows.Clear();

                foreach (var item in MiroRo.Basisdaten.AI_Kasse.getObjList(true))
                {
                    this.AddOrUpdateRow(item);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }

            this.m_ugKassen.DisplayLayout.Bands[0].Columns["MeldungJN"].SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Descending;
            this.m_ugKassen.DisplayLayout.Bands[0].Columns["MeldungJ_Fehler"].SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Descending;
            this.m_ugKassen.DisplayLayout.Bands[0].Columns["Nummer"].SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending;

            // Leaves no row active or selected, so no row shows the highlight appearance over its
            // status colour right after loading.
            this.m_ugKassen.ActiveRow = null;
            this.m_ugKassen.Selected.Rows.Clear();
        }

        /// <summary>
        /// Looks up the data row by register number with a linear scan; on duplicates the last
        /// match wins. If no row matches, it appends one. Every column is then rewritten, so a
        /// refresh clears stale values. Finally the bound grid row with the same number gets the
        /// combined text column, its colour and the visibility of the optional columns.
        /// </summary>
        private void AddOrUpdateRow(MiroRo.Basisdaten.AI_Kasse oKasse)
        {
            string strKasseNr = oKasse.getNummer();
            Infragistics.Win.UltraWinDataSource.UltraDataRow oUltraDataRow = null;
            foreach (Infragistics.Win.UltraWinDataSource.UltraDataRow oRow in this.m_udsKassen.Rows)
            {
                if (oRow["Nummer"].ToString() == strKasseNr)
                {
                    oUltraDataRow = oRow;
                }
            }
            if (oUltraDataRow == null)
            {
                oUltraDataRow = this.m_udsKassen.Rows.Add();
                oUltraDataRow["Nummer"] = oKasse.getNummer();
            }

            // Example: a register "12" with a blank name is shown as "Kasse 12".
            string strText = oKasse.getName().Trim(); oUltraDataRow["Name"] = strText != string.Empty ? strText : "Kasse " + strKasseNr;

            string strFilialeNr = oKasse.getFiliale();
            oUltraDataRow["FilialeNr"] = strFilialeNr;
            // If the branch is not valid, the three branch-derived columns are blanked rather than
            // left with the values from an earlier fill.
            using (var oFiliale = MiroRo.Basisdaten.AI_Filiale.getObject(strFilialeNr, true))
            {
                if (oFiliale.istGueltig())
                {
                    oUltraDataRow["FilialeName"] = oFiliale.getName1().Trim();
                    oUltraDataRow["FilialeLandISO"] = MiroRo.ELSTER.Misc.getFilialeLandISO(oFiliale, true);
                    oUltraDataRow["HIS_FirmaNr"] = oFiliale.getFirma();
                }
                else
                {
                    oUltraDataRow["FilialeName"] = "";
                    oUltraDataRow["FilialeLandISO"] = "";
                    oUltraDataRow["HIS_FirmaNr"] = "";
                }
            }

            oUltraDataRow["HIS_AbwFirmaNr"] = oKasse.getELSTER_MeldungAbwFirma().Trim();
            oUltraDataRow["Inaktiv"] = oKasse.getInaktiv();
            oUltraDataRow["Abfragestation"] = oKasse.getAbfragestation();
            // The FootFit flag comes as a string; only "1" counts as true.
            oUltraDataRow["AbfragestationFootFit"] = oKasse.getAbfragestationFootFit() == "1";

            SortedList<MiroRo.ELSTER.Misc.ELSTER_MeldungN_Grund, string> oD_GrundTxt;
            // When no report is needed, the reasons are returned in oD_GrundTxt. Example: reasons
            // "A" and "B" become "- A\r\n- B".
            bool bMeldungJN = MiroRo.ELSTER.Misc.checkKasseMeldungJN(oKasse, out oD_GrundTxt, true);
            if (bMeldungJN)
            {
                oUltraDataRow["MeldungJN"] = true;
                oUltraDataRow["MeldungN_GruendeText"] = "";
            }
            else
            {
                oUltraDataRow["MeldungJN"] = false;
                oUltraDataRow["MeldungN_GruendeText"] = "- " + string.Join("\r\n- ", oD_GrundTxt.Values);
            }

            bool bMeldungJ_Fehler = false;

            oUltraDataRow["AISerienNrKasse"] = oKasse.getAISerienNrKasse();
            // Example: an empty manufacturer with model "X" gives " / X"; both empty gives "". The
            // export-format value on the next line is kept in a hidden column and later decides
            // whether the manual column is unhidden.
            oUltraDataRow["HardwareHerstellerModellSysteminfo"] = oKasse.getHardwareHerstellerSysteminfo().Trim() != string.Empty || oKasse.getHardwareModellSysteminfo().Trim() != string.Empty ? oKasse.getHardwareHerstellerSysteminfo().Trim() + " / " + oKasse.getHardwareModellSysteminfo().Trim() : "";
            oUltraDataRow["HardwareHerstellerModellSysteminfoMeldung"] = MiroRo.Kasse.Misc.getHardwareHerstellerModell4Export(oKasse.getHardwareHerstellerSysteminfo().Trim(), oKasse.getHardwareModellSysteminfo().Trim(), "");
            oUltraDataRow["HardwareHerstellerModellManuell"] = oKasse.getHardwareHerstellerModellManuell().Trim();
            // An empty ISO date yields null, so the DateTime column stays blank. The same pattern
            // is used for the other dates below.
            strText = oKasse.getAnschaffungDatumISO().Trim(); oUltraDataRow["AnschaffungDatum"] = strText != string.Empty ? (object)MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(strText) : null;
            strText = oKasse.getInbetriebnahmeDatumISO().Trim(); oUltraDataRow["InbetriebnahmeDatum"] = strText != string.Empty ? (object)MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(strText) : null;
            strText = oKasse.getAusserbetriebnahmeDatumISO().Trim(); oUltraDataRow["AusserbetriebnahmeDatum"] = strText != string.Empty ? (object)MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(strText) : null;
            oUltraDataRow["AusserbetriebnahmeGrund"] = oKasse.getAusserbetriebnahmeGrund().Trim();
            oUltraDataRow["EinlagerungFiliale"] = oKasse.getEinlagerungFiliale().Trim();
            strText = oKasse.getEinlagerungDatumVonISO().Trim(); oUltraDataRow["EinlagerungDatumAb"] = strText != string.Empty ? (object)MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(strText) : null;
            // Remarks are shown only for registers that need a report.
            oUltraDataRow["ELSTER_Bemerkungen"] = bMeldungJN ? oKasse.getELSTER_Bemerkungen().Trim() : "";

            // The TSE columns are reset first, so a register without a recording system does not
            // keep values from an earlier fill.
            oUltraDataRow["SeriennummerTSE"] = "";
            oUltraDataRow["InbetriebnahmeDatumTSE"] = null;
            oUltraDataRow["BSIID"] = "";

            var oAufzeichnungssystemKasse = MiroRo.ELSTER.AI_ELSTER_ExportXML.getAufzeichnungssystem(oKasse, true);

            // For display, the recording system fetched with false is used when a storage branch
            // is set; otherwise the register's own one is reused. The error checks below always
            // use the register's own object.
            var oAufzeichnungssystem = oKasse.getEinlagerungFiliale().Trim() != string.Empty ? MiroRo.ELSTER.AI_ELSTER_ExportXML.getAufzeichnungssystem(oKasse, false) : oAufzeichnungssystemKasse;

            if (oAufzeichnungssystem != null)
            {
                oUltraDataRow["SeriennummerTSE"] = oAufzeichnungssystem.SeriennummerTSE;
                // Stored as the trimmed string, or null when empty.
                strText = oAufzeichnungssystem.InbetriebnahmeTSE.Trim(); oUltraDataRow["InbetriebnahmeDatumTSE"] = strText != string.Empty ? strText : (object)null;
                oUltraDataRow["BSIID"] = oAufzeichnungssystem.BSIID;
            }

            if (bMeldungJN)
            {
                // If a reporting duty exists, this call runs on the register's own
                // recording-system data when that data is present.
                bMeldungJ_Fehler = oAufzeichnungssystemKasse != null && !oAufzeichnungssystemKasse.check();
                oUltraDataRow["MeldungJ_FehlerText"] = oAufzeichnungssystemKasse != null ? oAufzeichnungssystemKasse.getHIS_ListeFehlerText() : "";


                // The general data of the export company and then the branch site are each
                // checked. A failing check appends its error text, with a CRLF only when an
                // earlier error already exists, and marks the row as erroneous.
                if (oAufzeichnungssystemKasse != null && oAufzeichnungssystemKasse.HIS_ExportFirmaNr != string.Empty)
                {
                    var oAllgAngaben = MiroRo.ELSTER.AI_ELSTER_ExportXML.getAllgAngaben(oAufzeichnungssystemKasse.HIS_ExportFirmaNr);

                    if (!oAllgAngaben.check())
                    {
                        oUltraDataRow["MeldungJ_FehlerText"] += (bMeldungJ_Fehler ? "\r\n" : "") + oAllgAngaben.getHIS_ListeFehlerText();
                        bMeldungJ_Fehler = true;
                    }
                }

                if (oAufzeichnungssystemKasse != null && oAufzeichnungssystemKasse.HIS_ExportFilialNr != string.Empty)
                {
                    var oBetriebsstaette = MiroRo.ELSTER.AI_ELSTER_ExportXML.getBetriebsstaette(oAufzeichnungssystemKasse.HIS_ExportFilialNr);

                    if (!oBetriebsstaette.check())
                    {
                        oUltraDataRow["MeldungJ_FehlerText"] += (bMeldungJ_Fehler ? "\r\n" : "") + oBetriebsstaette.getHIS_ListeFehlerText();
                        bMeldungJ_Fehler = true;
                    }
                }
            }
            else
            {
                bMeldungJ_Fehler = false;
                oUltraDataRow["MeldungJ_FehlerText"] = "";
            }

            oUltraDataRow["MeldungJ_Fehler"] = bMeldungJ_Fehler;

            // Finds the grid row bound to this register. The loop stops at the first match.
            for (int i = 0; i < this.m_ugKassen.Rows.Count(); i++)
            {
                Infragistics.Win.UltraWinGrid.UltraGridRow oRow = this.m_ugKassen.Rows[i];

                if (oRow.Cells["Nummer"].Value.ToString() == strKasseNr)
                {
                    if (bMeldungJN)
                    {
                        if (bMeldungJ_Fehler)
                        {
                            // The combined column shows the error list for reporting registers
                            // with errors, is empty for reporting registers without errors, and
                            // shows the reasons for non-reporting registers.
                            oUltraDataRow["MeldungN_GruendeText_MeldungJ_FehlerText"] = oUltraDataRow["MeldungJ_FehlerText"].ToString();
                        }
                        else
                        {
                            oUltraDataRow["MeldungN_GruendeText_MeldungJ_FehlerText"] = "";
                        }
                    }
                    else
                    {
                        oUltraDataRow["MeldungN_GruendeText_MeldungJ_FehlerText"] = oUltraDataRow["MeldungN_GruendeText"].ToString();
                    }

                    this.setRowBackColor(ref oRow);

                    // Because && binds tighter than ||, the manual column is shown either for a
                    // reporting register whose export-format hardware is empty, or whenever manual
                    // text exists. Both columns are hidden again only in
                    // m_ugKassen_InitializeLayout.
                    if (bMeldungJN && oRow.Cells["HardwareHerstellerModellSysteminfoMeldung"].Value.ToString() == string.Empty || oRow.Cells["HardwareHerstellerModellManuell"].Value.ToString() != string.Empty)
                    {
                        this.m_ugKassen.DisplayLayout.Bands[0].Columns["HardwareHerstellerModellManuell"].Hidden = false;
                    }
                    if (bMeldungJN && oRow.Cells["HIS_AbwFirmaNr"].Value.ToString() != string.Empty)
                    {
                        this.m_ugKassen.DisplayLayout.Bands[0].Columns["HIS_AbwFirmaNr"].Hidden = false;
                    }
                    break;
                }
            }
        }

        /// <summary>
        /// Three colours are possible: report needed with errors, report needed without errors, and
        /// no report needed. Both cells must hold bools, which the bool data columns and
        /// AddOrUpdateRow ensure.
        /// </summary>
        private void setRowBackColor(ref Infragistics.Win.UltraWinGrid.UltraGridRow ugRow)
        {
            bool bMeldungJN = (bool)ugRow.Cells["MeldungJN"].Value;
            bool bMeldungJ_Fehler = (bool)ugRow.Cells["MeldungJ_Fehler"].Value;
            ugRow.Appearance.BackColor = bMeldungJN ? (bMeldungJ_Fehler ? MiroRo.ELSTER.Misc.s_Farbe_MeldungJ_Fehler : MiroRo.ELSTER.Misc.s_Farbe_MeldungJ_OK) : MiroRo.ELSTER.Misc.s_Farbe_MeldungN;
        }

        /// <summary>
        /// Hides the list while detail dialogs are open. Each pass shows the dialog for the current
        /// row. Retry means navigate, in the direction given by DirectionPrevious; any other result
        /// ends the loop. The finally block shows the list again even after an exception.
        /// </summary>
        private void m_ugKassen_DoubleClickCell(object sender, Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs e)
        {
            this.Hide();

            try
            {
                Infragistics.Win.UltraWinGrid.UltraGridRow oDGridRow = e.Cell.Row;

                while (oDGridRow != null)
                {
                    string strKasseNr = oDGridRow.Cells["Nummer"].Value.ToString();

                    var result = DialogResult.Ignore;

                    bool bDirectionPrevious = false;
                    bool bDatenSpeicherung = false;

                    using (var oFRM = new frmELSTER_Kasse(strKasseNr, m_strAIKundenKennung))
                    {
                        result = oFRM.ShowDialog();
                        if (result == DialogResult.Retry)
                        {
                            bDirectionPrevious = oFRM.DirectionPrevious;
                        }
                        bDatenSpeicherung = oFRM.DatenSpeicherung;
                        if (bDatenSpeicherung) { m_bDatenSpeicherung = true; }
                    }

                    // After a save the register is reloaded, and its row is rewritten so the list
                    // matches the stored data.
                    if (bDatenSpeicherung)
                    {
                        using (var oKasse = MiroRo.Basisdaten.AI_Kasse.getObject(strKasseNr, true))
                        {
                            AddOrUpdateRow(oKasse);
                        }
                    }

                    if (result == DialogResult.Retry)
                    {
                        if (bDirectionPrevious)
                        {
                            // At the first or last sibling the loop ends instead of wrapping
                            // around.
                            if (oDGridRow.HasPrevSibling())
                            {
                                oDGridRow = oDGridRow.GetSibling(Infragistics.Win.UltraWinGrid.SiblingRow.Previous);
                            }
                            else
                            {
                                oDGridRow = null;
                            }
                        }
                        else
                        {
                            if (oDGridRow.HasNextSibling())
                            {
                                oDGridRow = oDGridRow.GetSibling(Infragistics.Win.UltraWinGrid.SiblingRow.Next);
                                oDGridRow.Activated = true;
                            }
                            else
                            {
                                oDGridRow = null;
                            }
                        }

                        // Activating and selecting the new row keeps the list in step with the
                        // dialog shown next.
                        if (oDGridRow != null)
                        {
                            oDGridRow.Activated = true;
                            m_ugKassen.Selected.Rows.Clear();
                            m_ugKassen.Selected.Rows.Add(oDGridRow);
                        }
                    }
                    else
                    {
                        oDGridRow = null;
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }
            finally
            {
                this.Show();
                this.BringToFront();
            }
        }

        #endregion

        #region Grid-Aufteilung
        /// <summary>
        /// Records the original width as the sum of the widths of columns whose layout origin is in
        /// the top row (OriginY 0) of the ColumnLayout. It also stores the designer width of each
        /// resizable column. The two optional columns start hidden, and only AddOrUpdateRow unhides
        /// them.
        /// </summary>
        private void m_ugKassen_InitializeLayout(object sender, Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs e)
        {
            this.m_Grid_WidthOrg = 0;
            foreach (var item in this.m_ugKassen.DisplayLayout.Bands[0].Columns)
            {
                if (item.RowLayoutColumnInfo.OriginY == 0)
                {
                    this.m_Grid_WidthOrg += item.Width;
                }
            }
            foreach (var item in this.m_listColumnKeysResizePercent.Keys)
            {
                this.m_listColumnKeysResizeWidthOrg.Add(item, this.m_ugKassen.DisplayLayout.Bands[0].Columns[item].Width);
            }

            this.m_ugKassen.DisplayLayout.Bands[0].Columns["HIS_AbwFirmaNr"].Hidden = true;
            this.m_ugKassen.DisplayLayout.Bands[0].Columns["HardwareHerstellerModellManuell"].Hidden = true;
        }

        /// <summary>
        /// growth = grid width − original width. Only when growth exceeds 10 pixels does each
        /// listed column get its stored width plus growth × percent / 100. That uses integer
        /// division, so the value is already floored before Math.Floor. Example: growth 200 gives
        /// +70 for a 35% column and +20 for a 10% column. Otherwise the stored widths are restored.
        /// </summary>
        private void m_ugKassen_Resize(object sender, EventArgs e)
        {
            int iGridGrowth = this.m_ugKassen.Width - this.m_Grid_WidthOrg;

            if (iGridGrowth > 10)
            {
                foreach (var item in this.m_listColumnKeysResizeWidthOrg)
                {
                    this.m_ugKassen.DisplayLayout.Bands[0].Columns[item.Key].Width = item.Value + (int)(Math.Floor((double)(iGridGrowth * m_listColumnKeysResizePercent[item.Key] / 100)));
                }
            }
            else
            {
                foreach (var item in this.m_listColumnKeysResizeWidthOrg)
                {
                    this.m_ugKassen.DisplayLayout.Bands[0].Columns[item.Key].Width = item.Value;
                }
            }
        }
        #endregion

        #region Buttons
        private void btnEnde_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Hit-tests the mouse position to find the row and cell under the pointer. Only non-empty
        /// cells in the listed columns open a box titled "Kasse &lt;number&gt; &lt;title&gt;".
        /// </summary>
        private void m_ugKassen_MouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                Infragistics.Win.UIElement oUIE = this.m_ugKassen.DisplayLayout.UIElement.ElementFromPoint(new Point(e.X, e.Y));
                Infragistics.Win.UltraWinGrid.UltraGridRow oRow = (Infragistics.Win.UltraWinGrid.UltraGridRow)oUIE.GetContext(typeof(Infragistics.Win.UltraWinGrid.UltraGridRow));
                Infragistics.Win.UltraWinGrid.UltraGridCell oCell = (Infragistics.Win.UltraWinGrid.UltraGridCell)oUIE.GetContext(typeof(Infragistics.Win.UltraWinGrid.UltraGridCell));

                if (oRow != null && oCell != null && this.m_listColumnKeysMessageBoxOnRightClick.Contains(oCell.Column.Key) && oCell.Value.ToString() != string.Empty)
                {
                    string strKasseNr = (string)oRow.Cells["Nummer"].Value;

                    string strTitle;
                    switch (oCell.Column.Key)
                    {
                        case "MeldungN_GruendeText_MeldungJ_FehlerText":
                            // The combined column's title depends on which content it holds:
                            // errors for reporting registers, reasons otherwise.
                            strTitle = (bool)oRow.Cells["MeldungJN"].Value ? "Meldung: Fehler" : "Keine Meldung: Gründe";
                            break;
                        case "AusserbetriebnahmeGrund":
                            strTitle = "Außerbetriebnahme Grund";
                            break;
                        case "HardwareHerstellerModellSysteminfo":
                            strTitle = "Hardware Hersteller + Modell (Systeminfo)";
                            break;
                        case "HardwareHerstellerModellManuell":
                            strTitle = "Hardware Hersteller + Modell (man. Eingabe)";
                            break;
                        case "ELSTER_Bemerkungen":
                            strTitle = "Bemerkungen";
                            break;
                        default:
                            strTitle = oCell.Column.Key;
                            break;
                    }

                    MessageBox.Show(oCell.Value.ToString(), "Kasse " + strKasseNr + " " + strTitle);
                }
            }
        }
        #endregion

        /// <summary>
        /// components owns m_udsKassen, so disposing the container disposes the data source too.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region InitializeComponent
        /// <summary>
        /// Defines 29 data columns and matching grid columns in a two-row ColumnLayout with fixed
        /// number and name columns. The grid is read-only, selects a single whole row on click, and
        /// sorts by several columns from header clicks. The four event handlers above are wired
        /// here.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn1 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Nummer");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn2 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Name");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn3 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("FilialeNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn4 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("FilialeName");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn5 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("FilialeLandISO");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn6 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Inaktiv");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn7 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Abfragestation");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn8 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AbfragestationFootFit");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn9 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("MeldungJN");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn10 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("MeldungJ_Fehler");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn11 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("MeldungJ_FehlerText");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn12 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("MeldungN_GruendeText");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn13 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("MeldungN_GruendeText_MeldungJ_FehlerText");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn14 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AISerienNrKasse");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn15 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AnschaffungDatum");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn16 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("InbetriebnahmeDatum");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn17 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("HardwareHerstellerModellSysteminfo");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn18 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("SeriennummerTSE");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn19 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("InbetriebnahmeDatumTSE");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn20 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("BSIID");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn21 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AusserbetriebnahmeDatum");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn22 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AusserbetriebnahmeGrund");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn23 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ELSTER_Bemerkungen");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn24 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("HIS_AbwFirmaNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn25 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("EinlagerungFiliale");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn26 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("EinlagerungDatumAb");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn27 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("HIS_FirmaNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn28 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("HardwareHerstellerModellManuell");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn dataColumn29 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("HardwareHerstellerModellSysteminfoMeldung");
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand1 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Stammdaten", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn1 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Nummer");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn2 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Name");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn3 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("FilialeNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn4 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("FilialeName");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn5 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("FilialeLandISO");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn6 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Inaktiv");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn7 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Abfragestation");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn8 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AbfragestationFootFit");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn9 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("MeldungJN");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn10 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("MeldungJ_Fehler");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn11 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("MeldungJ_FehlerText");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn12 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("MeldungN_GruendeText");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn13 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("MeldungN_GruendeText_MeldungJ_FehlerText");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn14 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AISerienNrKasse");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn15 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AnschaffungDatum");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn16 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("InbetriebnahmeDatum");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn17 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("HardwareHerstellerModellSysteminfo");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn18 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("SeriennummerTSE");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn19 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("InbetriebnahmeDatumTSE");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn20 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("BSIID");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn21 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AusserbetriebnahmeDatum");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn22 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AusserbetriebnahmeGrund");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn23 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ELSTER_Bemerkungen");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn24 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("HIS_AbwFirmaNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn25 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("EinlagerungFiliale");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn26 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("EinlagerungDatumAb");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn27 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("HIS_FirmaNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn28 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("HardwareHerstellerModellManuell");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn29 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("HardwareHerstellerModellSysteminfoMeldung");
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance12 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
            this.m_udsKassen = new Infragistics.Win.UltraWinDataSource.UltraDataSource(this.components);
            this.m_ugKassen = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.btnEnde = new HISForm.AI_Button();
            ((System.ComponentModel.ISupportInitialize)(this.m_udsKassen)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_ugKassen)).BeginInit();
            this.SuspendLayout();
            // 
            // m_udsKassen
            // 
            dataColumn1.DefaultValue = "";
            dataColumn2.DefaultValue = "";
            dataColumn3.DefaultValue = "";
            dataColumn4.DefaultValue = "";
            dataColumn5.DefaultValue = "";
            dataColumn6.DataType = typeof(bool);
            dataColumn6.DefaultValue = false;
            dataColumn7.DataType = typeof(bool);
            dataColumn7.DefaultValue = false;
            dataColumn8.DataType = typeof(bool);
            dataColumn8.DefaultValue = false;
            dataColumn9.DataType = typeof(bool);
            dataColumn9.DefaultValue = false;
            dataColumn10.DataType = typeof(bool);
            dataColumn10.DefaultValue = false;
            dataColumn12.DefaultValue = "";
            dataColumn13.DefaultValue = "";
            dataColumn14.DefaultValue = "";
            dataColumn15.DataType = typeof(System.DateTime);
            dataColumn16.DataType = typeof(System.DateTime);
            dataColumn17.DefaultValue = "";
            dataColumn18.DefaultValue = "";
            dataColumn19.DataType = typeof(System.DateTime);
            dataColumn20.DefaultValue = "";
            dataColumn21.DataType = typeof(System.DateTime);
            dataColumn22.DefaultValue = "";
            dataColumn23.DefaultValue = "";
            dataColumn24.DefaultValue = "";
            dataColumn26.DataType = typeof(System.DateTime);
            dataColumn27.DefaultValue = "";
            dataColumn28.DefaultValue = "";
            dataColumn29.DefaultValue = "";
            this.m_udsKassen.Band.Columns.AddRange(new object[] {
            dataColumn1,
            dataColumn2,
            dataColumn3,
            dataColumn4,
            dataColumn5,
            dataColumn6,
            dataColumn7,
            dataColumn8,
            dataColumn9,
            dataColumn10,
            dataColumn11,
            dataColumn12,
            dataColumn13,
            dataColumn14,
            dataColumn15,
            dataColumn16,
            dataColumn17,
            dataColumn18,
            dataColumn19,
            dataColumn20,
            dataColumn21,
            dataColumn22,
            dataColumn23,
            dataColumn24,
            dataColumn25,
            dataColumn26,
            dataColumn27,
            dataColumn28,
            dataColumn29});
            this.m_udsKassen.Band.Key = "Stammdaten";
            // 
            // m_ugKassen
            // 
            this.m_ugKassen.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.m_ugKassen.DataMember = "Stammdaten";
            this.m_ugKassen.DataSource = this.m_udsKassen;
            appearance1.BackColor = System.Drawing.SystemColors.Window;
            appearance1.BorderColor = System.Drawing.Color.Black;
            appearance1.BorderColor2 = System.Drawing.Color.Black;
            this.m_ugKassen.DisplayLayout.Appearance = appearance1;
            ultraGridBand1.ColHeaderLines = 2;
            ultraGridColumn1.Header.Caption = "Kas\r\nNr";
            ultraGridColumn1.Header.Fixed = true;
            ultraGridColumn1.Header.ToolTipText = "HIS KassenNr";
            ultraGridColumn1.Header.VisiblePosition = 0;
            ultraGridColumn1.RowLayoutColumnInfo.OriginX = 0;
            ultraGridColumn1.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn1.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn1.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn1.Width = 40;
            ultraGridColumn2.Header.Fixed = true;
            ultraGridColumn2.Header.VisiblePosition = 1;
            ultraGridColumn2.RowLayoutColumnInfo.OriginX = 2;
            ultraGridColumn2.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn2.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn2.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn2.Width = 100;
            ultraGridColumn3.Header.Caption = "Fil\r\nNr";
            ultraGridColumn3.Header.ToolTipText = "HIS FilialNr";
            ultraGridColumn3.Header.VisiblePosition = 2;
            ultraGridColumn3.RowLayoutColumnInfo.OriginX = 0;
            ultraGridColumn3.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn3.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn3.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn3.Width = 40;
            ultraGridColumn4.Header.Caption = "Fil-\r\nName";
            ultraGridColumn4.Header.VisiblePosition = 3;
            ultraGridColumn4.RowLayoutColumnInfo.OriginX = 2;
            ultraGridColumn4.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn4.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn4.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn4.Width = 100;
            ultraGridColumn5.Header.Caption = "Fil-\r\nLand";
            ultraGridColumn5.Header.VisiblePosition = 4;
            ultraGridColumn5.RowLayoutColumnInfo.OriginX = 4;
            ultraGridColumn5.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn5.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn5.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn5.Width = 40;
            ultraGridColumn6.Header.Caption = "Inakt.";
            ultraGridColumn6.Header.ToolTipText = "Kasse inaktiv?";
            ultraGridColumn6.Header.VisiblePosition = 7;
            ultraGridColumn6.RowLayoutColumnInfo.OriginX = 8;
            ultraGridColumn6.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn6.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn6.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn6.Width = 40;
            ultraGridColumn7.Header.Caption = "Abfrag.";
            ultraGridColumn7.Header.ToolTipText = "Kasse Abfragestation?";
            ultraGridColumn7.Header.VisiblePosition = 8;
            ultraGridColumn7.RowLayoutColumnInfo.OriginX = 12;
            ultraGridColumn7.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn7.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn7.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn7.Width = 40;
            ultraGridColumn8.Header.Caption = "Abfrag.\r\nFF";
            ultraGridColumn8.Header.ToolTipText = "Kasse Abfragestation (FootFit-Modus)?";
            ultraGridColumn8.Header.VisiblePosition = 9;
            ultraGridColumn8.RowLayoutColumnInfo.OriginX = 12;
            ultraGridColumn8.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn8.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn8.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn8.Width = 40;
            ultraGridColumn9.Header.Caption = "Meld\r\nJN";
            ultraGridColumn9.Header.ToolTipText = "ELSTER-Meldung nötig?";
            ultraGridColumn9.Header.VisiblePosition = 10;
            ultraGridColumn9.RowLayoutColumnInfo.OriginX = 8;
            ultraGridColumn9.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn9.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn9.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn9.Width = 40;
            ultraGridColumn10.Header.VisiblePosition = 26;
            ultraGridColumn10.Hidden = true;
            ultraGridColumn11.Header.VisiblePosition = 28;
            ultraGridColumn11.Hidden = true;
            ultraGridColumn12.Header.VisiblePosition = 11;
            ultraGridColumn12.Hidden = true;
            ultraGridColumn12.Width = 150;
            ultraGridColumn13.CellMultiLine = Infragistics.Win.DefaultableBoolean.True;
            ultraGridColumn13.Header.Caption = "Keine Meldung: Gründe /\r\nMeldung: Fehler";
            ultraGridColumn13.Header.VisiblePosition = 12;
            ultraGridColumn13.RowLayoutColumnInfo.OriginX = 10;
            ultraGridColumn13.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn13.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn13.RowLayoutColumnInfo.SpanY = 4;
            ultraGridColumn14.Header.Caption = "SerienNrKasse";
            ultraGridColumn14.Header.VisiblePosition = 13;
            ultraGridColumn14.RowLayoutColumnInfo.OriginX = 16;
            ultraGridColumn14.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn14.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn14.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn14.Width = 150;
            ultraGridColumn15.Format = "dd.MM.yyyy";
            ultraGridColumn15.Header.Caption = "Anschaff.";
            ultraGridColumn15.Header.ToolTipText = "Anschaffung Datum";
            ultraGridColumn15.Header.VisiblePosition = 14;
            ultraGridColumn15.RowLayoutColumnInfo.OriginX = 14;
            ultraGridColumn15.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn15.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn15.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn15.Width = 80;
            ultraGridColumn16.Format = "dd.MM.yyyy";
            ultraGridColumn16.Header.Caption = "Inbetr.";
            ultraGridColumn16.Header.ToolTipText = "Inbetriebnahme Datum";
            ultraGridColumn16.Header.VisiblePosition = 15;
            ultraGridColumn16.RowLayoutColumnInfo.OriginX = 14;
            ultraGridColumn16.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn16.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn16.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn16.Width = 80;
            ultraGridColumn17.Header.Caption = "HW Herst / Modell\r\n(Systeminfo)";
            ultraGridColumn17.Header.ToolTipText = "Hardware Hersteller / Modell (aus Systeminfo)";
            ultraGridColumn17.Header.VisiblePosition = 20;
            ultraGridColumn17.RowLayoutColumnInfo.OriginX = 24;
            ultraGridColumn17.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn17.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn17.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn17.Width = 150;
            ultraGridColumn18.Header.Caption = "Seriennummer TSE";
            ultraGridColumn18.Header.VisiblePosition = 22;
            ultraGridColumn18.RowLayoutColumnInfo.OriginX = 16;
            ultraGridColumn18.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn18.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn18.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn18.Width = 150;
            ultraGridColumn19.Format = "dd.MM.yyyy";
            ultraGridColumn19.Header.Caption = "Inbetr.\r\nTSE";
            ultraGridColumn19.Header.ToolTipText = "Inbetriebnahme Datum TSE";
            ultraGridColumn19.Header.VisiblePosition = 23;
            ultraGridColumn19.RowLayoutColumnInfo.OriginX = 26;
            ultraGridColumn19.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn19.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn19.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn19.Width = 80;
            ultraGridColumn20.Header.Caption = "BSI-ID";
            ultraGridColumn20.Header.VisiblePosition = 24;
            ultraGridColumn20.RowLayoutColumnInfo.OriginX = 26;
            ultraGridColumn20.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn20.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn20.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn20.Width = 80;
            ultraGridColumn21.Format = "dd.MM.yyyy";
            ultraGridColumn21.Header.Caption = "Ausserbetr.";
            ultraGridColumn21.Header.ToolTipText = "Außerbetriebnahme Datum";
            ultraGridColumn21.Header.VisiblePosition = 18;
            ultraGridColumn21.RowLayoutColumnInfo.OriginX = 18;
            ultraGridColumn21.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn21.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn21.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn21.Width = 80;
            ultraGridColumn22.Header.Caption = "Ausserbetr.\r\nGrund";
            ultraGridColumn22.Header.ToolTipText = "Grund für Ausserbetriebnahme";
            ultraGridColumn22.Header.VisiblePosition = 19;
            ultraGridColumn22.RowLayoutColumnInfo.OriginX = 18;
            ultraGridColumn22.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn22.RowLayoutColumnInfo.SpanX = 6;
            ultraGridColumn22.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn22.Width = 200;
            ultraGridColumn23.CellMultiLine = Infragistics.Win.DefaultableBoolean.True;
            ultraGridColumn23.Header.Caption = "Bemerkungen";
            ultraGridColumn23.Header.ToolTipText = "Bemerkungen für ELSTER-Meldung";
            ultraGridColumn23.Header.VisiblePosition = 25;
            ultraGridColumn23.RowLayoutColumnInfo.OriginX = 28;
            ultraGridColumn23.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn23.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn23.RowLayoutColumnInfo.SpanY = 4;
            ultraGridColumn23.Width = 150;
            ultraGridColumn24.Header.Caption = "Abw\r\nFirma";
            ultraGridColumn24.Header.VisiblePosition = 6;
            ultraGridColumn24.RowLayoutColumnInfo.OriginX = 6;
            ultraGridColumn24.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn24.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn24.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn24.Width = 40;
            ultraGridColumn25.Header.Caption = "Einlag.\r\nFil-Nr";
            ultraGridColumn25.Header.ToolTipText = "EinlagerungFilialeNr";
            ultraGridColumn25.Header.VisiblePosition = 17;
            ultraGridColumn25.RowLayoutColumnInfo.OriginX = 20;
            ultraGridColumn25.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn25.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn25.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn25.Width = 40;
            ultraGridColumn26.Format = "dd.MM.yyyy";
            ultraGridColumn26.Header.Caption = "Einlag.\r\nDatumAb";
            ultraGridColumn26.Header.VisiblePosition = 16;
            ultraGridColumn26.RowLayoutColumnInfo.OriginX = 22;
            ultraGridColumn26.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn26.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn26.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn26.Width = 80;
            ultraGridColumn27.Header.Caption = "Fir\r\nNr";
            ultraGridColumn27.Header.ToolTipText = "HIS FirmenNr";
            ultraGridColumn27.Header.VisiblePosition = 5;
            ultraGridColumn27.RowLayoutColumnInfo.OriginX = 6;
            ultraGridColumn27.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn27.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn27.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn27.Width = 40;
            ultraGridColumn28.Header.Caption = "HW Herst+Modell\r\n(Manuell)";
            ultraGridColumn28.Header.ToolTipText = "Hardware Hersteller + Modell (manuelle Eingabe)";
            ultraGridColumn28.Header.VisiblePosition = 21;
            ultraGridColumn28.RowLayoutColumnInfo.OriginX = 24;
            ultraGridColumn28.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn28.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn28.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn28.Width = 150;
            ultraGridColumn29.Header.VisiblePosition = 27;
            ultraGridColumn29.Hidden = true;
            ultraGridBand1.Columns.AddRange(new object[] {
            ultraGridColumn1,
            ultraGridColumn2,
            ultraGridColumn3,
            ultraGridColumn4,
            ultraGridColumn5,
            ultraGridColumn6,
            ultraGridColumn7,
            ultraGridColumn8,
            ultraGridColumn9,
            ultraGridColumn10,
            ultraGridColumn11,
            ultraGridColumn12,
            ultraGridColumn13,
            ultraGridColumn14,
            ultraGridColumn15,
            ultraGridColumn16,
            ultraGridColumn17,
            ultraGridColumn18,
            ultraGridColumn19,
            ultraGridColumn20,
            ultraGridColumn21,
            ultraGridColumn22,
            ultraGridColumn23,
            ultraGridColumn24,
            ultraGridColumn25,
            ultraGridColumn26,
            ultraGridColumn27,
            ultraGridColumn28,
            ultraGridColumn29});
            appearance2.FontData.SizeInPoints = 8F;
            appearance2.TextVAlignAsString = "Top";
            ultraGridBand1.Header.Appearance = appearance2;
            ultraGridBand1.RowLayoutStyle = Infragistics.Win.UltraWinGrid.RowLayoutStyle.ColumnLayout;
            this.m_ugKassen.DisplayLayout.BandsSerializer.Add(ultraGridBand1);
            this.m_ugKassen.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Dotted;
            this.m_ugKassen.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
            appearance3.BackColor = System.Drawing.SystemColors.ActiveBorder;
            appearance3.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance3.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance3.BorderColor = System.Drawing.SystemColors.Window;
            this.m_ugKassen.DisplayLayout.GroupByBox.Appearance = appearance3;
            appearance4.ForeColor = System.Drawing.SystemColors.GrayText;
            this.m_ugKassen.DisplayLayout.GroupByBox.BandLabelAppearance = appearance4;
            this.m_ugKassen.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Dotted;
            appearance5.BackColor = System.Drawing.SystemColors.ControlLightLight;
            appearance5.BackColor2 = System.Drawing.SystemColors.Control;
            appearance5.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance5.ForeColor = System.Drawing.SystemColors.GrayText;
            this.m_ugKassen.DisplayLayout.GroupByBox.PromptAppearance = appearance5;
            this.m_ugKassen.DisplayLayout.MaxColScrollRegions = 1;
            this.m_ugKassen.DisplayLayout.MaxRowScrollRegions = 1;
            appearance6.BackColor = System.Drawing.SystemColors.Window;
            appearance6.ForeColor = System.Drawing.SystemColors.ControlText;
            this.m_ugKassen.DisplayLayout.Override.ActiveCellAppearance = appearance6;
            appearance7.BackColor = System.Drawing.SystemColors.Highlight;
            appearance7.ForeColor = System.Drawing.SystemColors.HighlightText;
            this.m_ugKassen.DisplayLayout.Override.ActiveRowAppearance = appearance7;
            this.m_ugKassen.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No;
            this.m_ugKassen.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
            this.m_ugKassen.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True;
            this.m_ugKassen.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.False;
            this.m_ugKassen.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False;
            this.m_ugKassen.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Solid;
            this.m_ugKassen.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Solid;
            appearance8.BackColor = System.Drawing.SystemColors.Window;
            this.m_ugKassen.DisplayLayout.Override.CardAreaAppearance = appearance8;
            appearance9.BorderColor = System.Drawing.Color.Silver;
            appearance9.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
            this.m_ugKassen.DisplayLayout.Override.CellAppearance = appearance9;
            this.m_ugKassen.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect;
            this.m_ugKassen.DisplayLayout.Override.CellPadding = 0;
            appearance10.BackColor = System.Drawing.SystemColors.Control;
            appearance10.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance10.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
            appearance10.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance10.BorderColor = System.Drawing.SystemColors.Window;
            this.m_ugKassen.DisplayLayout.Override.GroupByRowAppearance = appearance10;
            appearance11.TextHAlignAsString = "Left";
            this.m_ugKassen.DisplayLayout.Override.HeaderAppearance = appearance11;
            this.m_ugKassen.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
            this.m_ugKassen.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand;
            appearance12.BackColor = System.Drawing.SystemColors.Window;
            appearance12.BorderColor = System.Drawing.Color.Black;
            appearance12.BorderColor2 = System.Drawing.Color.Black;
            this.m_ugKassen.DisplayLayout.Override.RowAppearance = appearance12;
            this.m_ugKassen.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            this.m_ugKassen.DisplayLayout.Override.RowSpacingAfter = 3;
            this.m_ugKassen.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None;
            this.m_ugKassen.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single;
            appearance13.BackColor = System.Drawing.SystemColors.ControlLight;
            this.m_ugKassen.DisplayLayout.Override.TemplateAddRowAppearance = appearance13;
            this.m_ugKassen.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToLastItem;
            this.m_ugKassen.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            this.m_ugKassen.DisplayLayout.UseFixedHeaders = true;
            this.m_ugKassen.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy;
            this.m_ugKassen.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.m_ugKassen.Location = new System.Drawing.Point(12, 12);
            this.m_ugKassen.Margin = new System.Windows.Forms.Padding(4);
            this.m_ugKassen.Name = "m_ugKassen";
            this.m_ugKassen.Size = new System.Drawing.Size(984, 605);
            this.m_ugKassen.TabIndex = 0;
            this.m_ugKassen.Text = "ultraGrid1";
            this.m_ugKassen.InitializeLayout += new Infragistics.Win.UltraWinGrid.InitializeLayoutEventHandler(this.m_ugKassen_InitializeLayout);
            this.m_ugKassen.DoubleClickCell += new Infragistics.Win.UltraWinGrid.DoubleClickCellEventHandler(this.m_ugKassen_DoubleClickCell);
            this.m_ugKassen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.m_ugKassen_MouseUp);
            this.m_ugKassen.Resize += new System.EventHandler(this.m_ugKassen_Resize);
            // 
            // btnEnde
            // 
            this.btnEnde.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnEnde.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnEnde.Location = new System.Drawing.Point(896, 628);
            this.btnEnde.Margin = new System.Windows.Forms.Padding(4);
            this.btnEnde.Name = "btnEnde";
            this.btnEnde.Size = new System.Drawing.Size(100, 40);
            this.btnEnde.TabIndex = 67;
            this.btnEnde.Text = "Ende";
            this.btnEnde.Click += new System.EventHandler(this.btnEnde_Click);
            // 
            // frmELSTER_Kassen
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1008, 681);
            this.Controls.Add(this.btnEnde);
            this.Controls.Add(this.m_ugKassen);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "frmELSTER_Kassen";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "ELSTER-Daten eAs / Kassen ";
            this.Load += new System.EventHandler(this.frmELSTER_Kassen_Load);
            ((System.ComponentModel.ISupportInitialize)(this.m_udsKassen)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_ugKassen)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
