/*
 * Handles the back-office form's filter controls, reads key values from grid rows, reloads the tab
 * grids, and prints, opens or moves protocol files. Filter changes go through frmBackOfficeFilter,
 * which takes m_BackOfficeFilter by ref. After OK, setzeFilter copies that shared filter onto the
 * controls and ladeDaten reloads each tab that is enabled by both its m_bTab field and its
 * argument. The row helpers return a column value, or a list or joined string of values, and
 * return false when no row qualifies or a cell cannot be read. The cash-register protocol buttons
 * use the "Pfad" column as file paths.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using MiroRo.BackOffice;
using MiroRo.Artikel;
using TaldeVik;
using MiroRo.Basisdaten;
using MiroRo.Misc;
using HisUsr;


namespace HisGui.BackOffice
{
    public partial class frmHISBackOfficeTool : HISForm.AI_Form
    {
        #region btnDrucken_Klick_Protokolle_Kassen
        /// <summary>
        /// Prints the files named in the "Pfad" column of the selected cash-register protocol rows.
        /// Nothing happens when no row is selected or a cell fails to read. The empty printer name
        /// is ignored by druckeDateien, which uses the printer picked in its own dialog.
        /// </summary>
        private void btnDruckeProtokolleKassen_Auswahl_Click(object sender, EventArgs e)
        {
            List<string> listDateien;

            if (ZeilenWaehlen(ugProtokolleKassen, "Pfad", out listDateien))
                druckeDateien(listDateien, "");
        }
        #endregion

        #region btnErledigt_Klick_Protokolle_Kassen
        private void btnErledigeProtokolleKassen_Auswahl_Click(object sender, EventArgs e)
        {
            List<string> listDateien;

            if (ZeilenWaehlen(ugProtokolleKassen, "Pfad", out listDateien))
            {
                // DateTime.Now is read once here, so every file of this action goes into the same
                // timestamp subfolder.
                erledigeDateien(listDateien, DateTime.Now);
                // Only the protocol flag is true, so the sales, goods-in, transfer and document
                // tabs keep their loaded data.
                ladeDaten(m_BackOfficeFilter, false, false, false, false, true);
            }
        }
        #endregion

        #region setzeFilter
        /// <summary>
        /// Copies the filter onto the controls. The status and date settings come from the
        /// parameter, but the branch settings come from the field m_BackOfficeFilter. Every caller
        /// here passes that field, so both refer to the same object.
        /// </summary>
        private void setzeFilter(AI_BackOfficeFilter BackOfficeFilter)
        {
            chkStatusUngebucht.Checked = BackOfficeFilter.m_bStatusUngebucht;
            chkStatusGebucht.Checked = BackOfficeFilter.m_bStatusGebucht;

            chkFilialauswahl.Checked = m_BackOfficeFilter.m_bFilialauswahl;
            txtFilialauswahl.Visible = m_BackOfficeFilter.m_bFilialauswahl;

            // Joins the branches with commas, e.g. ["12","07"] builds "12,07," and TrimEnd makes
            // it "12,07". An empty list gives "".
            string strFilialen = "";
            foreach (string strFiliale in m_BackOfficeFilter.m_listFilialen)
            {
                strFilialen += strFiliale + ",";
            }
            strFilialen = strFilialen.TrimEnd(',');
            txtFilialauswahl.Text = strFilialen;
            btnFilialauswahl.Visible = m_BackOfficeFilter.m_bFilialauswahl;

            // This assignment replaces the one just before it, so the button is visible exactly
            // when the tool is not in branch mode, whatever m_bFilialauswahl says.
            btnFilialauswahl.Visible = !m_HISBackOfficeToolSettings.Filialmodus();

            // In branch mode the branch checkbox and text box are disabled; this method never sets
            // Enabled back to true.
            if (m_HISBackOfficeToolSettings.Filialmodus())
            {
                chkFilialauswahl.Enabled = false;
                txtFilialauswahl.Enabled = false;
            }

            // Each date range fills a date picker and a time picker from the same DateTime. The
            // Von/Bis labels and pickers are visible only while the range's flag is set. The
            // booking and import ranges below follow the same pattern.
            chkVorgangDatum.Checked = BackOfficeFilter.m_bVorgangDatum;
            lblVorgangDatum_Von.Visible = BackOfficeFilter.m_bVorgangDatum;
            dtpVorgangDatum_Von.Value = BackOfficeFilter.m_dtVorgangDatumZeitVon;
            dtpVorgangDatum_Von.Visible = BackOfficeFilter.m_bVorgangDatum;
            dtpVorgangDatumZeit_Von.Value = BackOfficeFilter.m_dtVorgangDatumZeitVon;
            dtpVorgangDatumZeit_Von.Visible = BackOfficeFilter.m_bVorgangDatum;
            lblVorgangDatum_Bis.Visible = BackOfficeFilter.m_bVorgangDatum;
            dtpVorgangDatum_Bis.Value = BackOfficeFilter.m_dtVorgangDatumZeitBis;
            dtpVorgangDatum_Bis.Visible = BackOfficeFilter.m_bVorgangDatum;
            dtpVorgangDatumZeit_Bis.Value = BackOfficeFilter.m_dtVorgangDatumZeitBis;
            dtpVorgangDatumZeit_Bis.Visible = BackOfficeFilter.m_bVorgangDatum;

            chkBuchungDatum.Checked = BackOfficeFilter.m_bBuchungDatum;
            lblBuchungDatum_Von.Visible = BackOfficeFilter.m_bBuchungDatum;
            dtpBuchungDatum_Von.Value = BackOfficeFilter.m_dtBuchungDatumZeitVon;
            dtpBuchungDatum_Von.Visible = BackOfficeFilter.m_bBuchungDatum;
            dtpBuchungDatumZeit_Von.Value = BackOfficeFilter.m_dtBuchungDatumZeitVon;
            dtpBuchungDatumZeit_Von.Visible = BackOfficeFilter.m_bBuchungDatum;
            lblBuchungDatum_Bis.Visible = BackOfficeFilter.m_bBuchungDatum;
            dtpBuchungDatum_Bis.Value = BackOfficeFilter.m_dtBuchungDatumZeitBis;
            dtpBuchungDatum_Bis.Visible = BackOfficeFilter.m_bBuchungDatum;
            dtpBuchungDatumZeit_Bis.Value = BackOfficeFilter.m_dtBuchungDatumZeitBis;
            dtpBuchungDatumZeit_Bis.Visible = BackOfficeFilter.m_bBuchungDatum;

            chkImportDatum.Checked = BackOfficeFilter.m_bImportDatum;
            lblImportDatum_Von.Visible = BackOfficeFilter.m_bImportDatum;
            dtpImportDatum_Von.Value = BackOfficeFilter.m_dtImportDatumZeitVon;
            dtpImportDatum_Von.Visible = BackOfficeFilter.m_bImportDatum;
            dtpImportDatumZeit_Von.Value = BackOfficeFilter.m_dtImportDatumZeitVon;
            dtpImportDatumZeit_Von.Visible = BackOfficeFilter.m_bImportDatum;
            lblImportDatum_Bis.Visible = BackOfficeFilter.m_bImportDatum;
            dtpImportDatum_Bis.Value = BackOfficeFilter.m_dtImportDatumZeitBis;
            dtpImportDatum_Bis.Visible = BackOfficeFilter.m_bImportDatum;
            dtpImportDatumZeit_Bis.Value = BackOfficeFilter.m_dtImportDatumZeitBis;
            dtpImportDatumZeit_Bis.Visible = BackOfficeFilter.m_bImportDatum;
        }
        #endregion

        #region btnFilterAendern_Click
        /// <summary>
        /// Opens the filter dialog. On OK it reapplies the filter to the controls and reloads every
        /// tab whose m_bTab field is set. On cancel nothing is reloaded.
        /// </summary>
        private void btnFilterAendern_Click(object sender, EventArgs e)
        {
            using (frmBackOfficeFilter dlgFilter = new frmBackOfficeFilter(ref m_BackOfficeFilter, m_HISBackOfficeToolSettings.Filialmodus()))
            {
                if (dlgFilter.ShowDialog() == DialogResult.OK)
                {
                    setzeFilter(m_BackOfficeFilter);
                    ladeDaten(m_BackOfficeFilter, m_bTabVerkauf, m_bTabWareneingang, m_bTabWarenverschiebung,
                        m_bTabDokumente, m_bTabProtokolle);
                }
            }
        }
        #endregion

        #region chkFilterCheckBox_Click
        /// <summary>
        /// Shared Click handler for the six filter checkboxes. By the time Click fires, Checked
        /// already holds the toggled value, so bCheckedNeu is the new state. That state is written
        /// into the filter before the dialog opens, so the dialog sees it.
        /// </summary>
        private void chkFilterCheckBox_Click(object sender, EventArgs e)
        {
            HISForm.AI_CheckBox chkFilterCheckBox = (HISForm.AI_CheckBox)sender;
            bool bCheckedNeu = chkFilterCheckBox.Checked;

            if (chkFilterCheckBox == chkStatusUngebucht)
            {
                m_BackOfficeFilter.m_bStatusUngebucht = bCheckedNeu;
            }
            else if (chkFilterCheckBox == chkStatusGebucht)
            {
                m_BackOfficeFilter.m_bStatusGebucht = bCheckedNeu;
            }
            else if (chkFilterCheckBox == chkFilialauswahl)
            {
                m_BackOfficeFilter.m_bFilialauswahl = bCheckedNeu;
            }
            else if (chkFilterCheckBox == chkVorgangDatum)
            {
                m_BackOfficeFilter.m_bVorgangDatum = bCheckedNeu;
            }
            else if (chkFilterCheckBox == chkBuchungDatum)
            {
                m_BackOfficeFilter.m_bBuchungDatum = bCheckedNeu;
            }
            else if (chkFilterCheckBox == chkImportDatum)
            {
                m_BackOfficeFilter.m_bImportDatum = bCheckedNeu;
            }

            // On OK the changed flag stays and the data is reloaded. On cancel the click is undone
            // below.
            using (frmBackOfficeFilter dlgFilter = new frmBackOfficeFilter(ref m_BackOfficeFilter, m_HISBackOfficeToolSettings.Filialmodus()))
            {
                if (dlgFilter.ShowDialog() == DialogResult.OK)
                {
                    setzeFilter(m_BackOfficeFilter);
                    ladeDaten(m_BackOfficeFilter, m_bTabVerkauf, m_bTabWareneingang, m_bTabWarenverschiebung,
                        m_bTabDokumente, m_bTabProtokolle);
                }
                else
                {
                    // Resets the checkbox to its state before the click, then copies it back into
                    // the matching filter flag, so the control and the filter agree again.
                    chkFilterCheckBox.Checked = !bCheckedNeu;

                    if (chkFilterCheckBox == chkStatusUngebucht)
                    {
                        m_BackOfficeFilter.m_bStatusUngebucht = chkFilterCheckBox.Checked;
                    }
                    else if (chkFilterCheckBox == chkStatusGebucht)
                    {
                        m_BackOfficeFilter.m_bStatusGebucht = chkFilterCheckBox.Checked;
                    }
                    else if (chkFilterCheckBox == chkFilialauswahl)
                    {
                        m_BackOfficeFilter.m_bFilialauswahl = chkFilterCheckBox.Checked;
                    }
                    else if (chkFilterCheckBox == chkVorgangDatum)
                    {
                        m_BackOfficeFilter.m_bVorgangDatum = chkFilterCheckBox.Checked;
                    }
                    else if (chkFilterCheckBox == chkBuchungDatum)
                    {
                        m_BackOfficeFilter.m_bBuchungDatum = chkFilterCheckBox.Checked;
                    }
                    else if (chkFilterCheckBox == chkImportDatum)
                    {
                        m_BackOfficeFilter.m_bImportDatum = chkFilterCheckBox.Checked;
                    }
                }
            }
        }
        #endregion

        #region btnFilialauswahl_Click
        /// <summary>
        /// Same sequence as btnFilterAendern_Click: dialog, then reapply and reload only on OK.
        /// </summary>
        private void btnFilialauswahl_Click(object sender, EventArgs e)
        {
            using (frmBackOfficeFilter dlgFilter = new frmBackOfficeFilter(ref m_BackOfficeFilter, m_HISBackOfficeToolSettings.Filialmodus()))
            {
                if (dlgFilter.ShowDialog() == DialogResult.OK)
                {
                    setzeFilter(m_BackOfficeFilter);
                    ladeDaten(m_BackOfficeFilter, m_bTabVerkauf, m_bTabWareneingang, m_bTabWarenverschiebung,
                        m_bTabDokumente, m_bTabProtokolle);
                }
            }
        }
        #endregion

        #region Aktionen Grids
        #region ZeileWaehlen
        /// <summary>
        /// Returns the strKey value of the only selected row. It returns false when zero rows or
        /// more than one row are selected, or when reading the cell throws. strID stays null in
        /// every false case.
        /// </summary>
        private bool ZeileWaehlen(UltraGrid ugGrid, string strKey, out string strID)
        {
            strID = null;
            Infragistics.Win.UltraWinGrid.SelectedRowsCollection selectedRows = ugGrid.Selected.Rows;

            bool bOK;

            if (selectedRows.Count == 1)
            {
                try
                {
                    // A cell whose Value is null makes ToString throw a NullReferenceException,
                    // and so does an unknown column. The catch turns both into false.
                    strID = selectedRows[0].Cells[strKey].Value.ToString();
                    bOK = true;
                }
                catch
                {
                    bOK = false;
                }
            }
            else
                return false;

            return bOK;
        }
        #endregion

        #region AktiveZeileWaehlen
        /// <summary>
        /// Works from the active row instead of the selection, so it succeeds whenever a row is
        /// active, even if none is selected. ladeDaten sets the first protocol rows active after
        /// loading.
        /// </summary>
        private bool AktiveZeileWaehlen(UltraGrid ugGrid, string strKey, out string strID)
        {
            strID = null;

            bool bOK;

            if (ugGrid.ActiveRow != null)
            {
                try
                {
                    strID = ugGrid.ActiveRow.Cells[strKey].Value.ToString();
                    bOK = true;
                }
                catch
                {
                    bOK = false;
                }
            }
            else
                return false;

            return bOK;
        }
        #endregion

        #region ZeilenWaehlen
        /// <summary>
        /// Collects the strKey value of every selected row, in the order of the Selected.Rows
        /// collection. With no selection the list is empty and the result is false. If one row
        /// fails, the list keeps the values read before it and the result is false.
        /// </summary>
        private bool ZeilenWaehlen(UltraGrid ugGrid, string strKey, out List<string> listIDs)
        {
            listIDs = new List<string>();

            Infragistics.Win.UltraWinGrid.SelectedRowsCollection selectedRows = ugGrid.Selected.Rows;

            bool bOK;

            if (selectedRows.Count >= 1)
            {
                try
                {
                    foreach (Infragistics.Win.UltraWinGrid.UltraGridRow row in selectedRows)
                    {
                        listIDs.Add(row.Cells[strKey].Value.ToString());
                    }
                    bOK = true;
                }
                catch
                {
                    bOK = false;
                }
            }
            else
                return false;

            return bOK;
        }
        #endregion

        #region ZeilenWaehlen
        /// <summary>
        /// Joins the selected rows' values with strTrenner, e.g. "A", "B", "C" with ";" give
        /// "A;B;C". The null check keeps a separator from leading the string. After a failure the
        /// partial string remains in strIDs.
        /// </summary>
        private bool ZeilenWaehlen(UltraGrid ugGrid, string strKey, string strTrenner, out string strIDs)
        {
            strIDs = null;

            Infragistics.Win.UltraWinGrid.SelectedRowsCollection selectedRows = ugGrid.Selected.Rows;

            bool bOK;

            if (selectedRows.Count >= 1)
            {
                try
                {
                    foreach (Infragistics.Win.UltraWinGrid.UltraGridRow row in selectedRows)
                    {
                        if (strIDs == null)
                            strIDs = row.Cells[strKey].Value.ToString();
                        else
                            strIDs = strIDs + strTrenner + row.Cells[strKey].Value.ToString();
                    }
                    bOK = true;
                }
                catch
                {
                    bOK = false;
                }
            }
            else
                return false;

            return bOK;
        }
        #endregion

        #region ZeilenAlle
        /// <summary>
        /// Like the list overload of ZeilenWaehlen, but reads every row in ugGrid.Rows regardless
        /// of selection. An empty grid returns false with an empty list.
        /// </summary>
        private bool ZeilenAlle(UltraGrid ugGrid, string strKey, out List<string> listIDs)
        {
            listIDs = new List<string>();

            Infragistics.Win.UltraWinGrid.RowsCollection rows = ugGrid.Rows;

            bool bOK;

            if (rows.Count >= 1)
            {
                try
                {
                    foreach (Infragistics.Win.UltraWinGrid.UltraGridRow row in rows)
                    {
                        listIDs.Add(row.Cells[strKey].Value.ToString());
                    }
                    bOK = true;
                }
                catch
                {
                    bOK = false;
                }
            }
            else
                return false;

            return bOK;
        }
        #endregion

        #region ZeilenAlle
        /// <summary>
        /// Joined-string version over all rows in ugGrid.Rows, built the same way as the
        /// selected-rows variant, e.g. "1", "2" with "," give "1,2".
        /// </summary>
        private bool ZeilenAlle(UltraGrid ugGrid, string strKey, string strTrenner, out string strIDs)
        {
            strIDs = null;

            Infragistics.Win.UltraWinGrid.RowsCollection rows = ugGrid.Rows;

            bool bOK;

            if (rows.Count >= 1)
            {
                try
                {
                    foreach (Infragistics.Win.UltraWinGrid.UltraGridRow row in rows)
                    {
                        if (strIDs == null)
                            strIDs = row.Cells[strKey].Value.ToString();
                        else
                            strIDs = strIDs + strTrenner + row.Cells[strKey].Value.ToString();
                    }
                    bOK = true;
                }
                catch
                {
                    bOK = false;
                }
            }
            else
                return false;

            return bOK;
        }
        #endregion
        #endregion

        #region ladeDaten
        /// <summary>
        /// A tab is reloaded only when its m_bTab field and the matching argument are both true.
        /// bProtokolle covers both protocol tabs. The loaders get the field m_BackOfficeFilter, not
        /// the parameter, and the document and protocol loaders get no filter. The one wait form is
        /// passed by ref to every loader.
        /// </summary>
        private void ladeDaten(AI_BackOfficeFilter BackOfficeFilter, bool bVK, bool bWE, bool bWV,
            bool bDokumente, bool bProtokolle)
        {
            HISForm.Tools.AI_WaitForm wfWartenForm = new HISForm.Tools.AI_WaitForm("", 100, 1);
            wfWartenForm.Show();

            if (m_bTabVerkauf && bVK)
            {
                ladeVerkaufRuecknahme(ref wfWartenForm, m_BackOfficeFilter, ref m_udsVK);
                // Each caption is reset from DBCode.DBGetText and gets the row count appended only
                // when it is non-zero, e.g. 12 rows give "<text> (12)". Without the reset, counts
                // would pile up over reloads.
                TabControl1.TabPages["tabVerkauf"].Text = DBCode.DBGetText(117, 7, 2);
                if (m_udsVK.Rows.Count > 0)
                    TabControl1.TabPages["tabVerkauf"].Text += String.Format(" ({0})", m_udsVK.Rows.Count);
            }

            if (m_bTabWareneingang && bWE)
            {
                ladeWareneingang(ref wfWartenForm, m_BackOfficeFilter, ref m_udsWE);
                TabControl1.TabPages["tabWareneingang"].Text = DBCode.DBGetText(117, 7, 3);
                if (m_udsWE.Rows.Count > 0)
                    TabControl1.TabPages["tabWareneingang"].Text += String.Format(" ({0})", m_udsWE.Rows.Count);
            }

            if (m_bTabWarenverschiebung && bWV)
            {
                ladeWarenverschiebung(ref wfWartenForm, m_BackOfficeFilter, ref m_udsWV);
                TabControl1.TabPages["tabWarenverschiebung"].Text = DBCode.DBGetText(117, 7, 4);
                if (m_udsWV.Rows.Count > 0)
                    TabControl1.TabPages["tabWarenverschiebung"].Text += String.Format(" ({0})", m_udsWV.Rows.Count);
            }

            if (m_bTabDokumente && bDokumente)
            {
                ladeDokumente(ref wfWartenForm, ref m_udsDokumente);
                TabControl1.TabPages["tabDokumente"].Text = DBCode.DBGetText(117, 7, 25);
                if (m_udsDokumente.Rows.Count > 0)
                    TabControl1.TabPages["tabDokumente"].Text += String.Format(" ({0})", m_udsDokumente.Rows.Count);
            }

            if (m_bTabProtokolle && bProtokolle)
            {
                ladeProtokolle(ref wfWartenForm, ref m_udsProtokolle);
                TabControl1.TabPages["tabProtokolle"].Text = DBCode.DBGetText(117, 7, 5);
                if (m_udsProtokolle.Rows.Count > 0)
                {
                    TabControl1.TabPages["tabProtokolle"].Text += String.Format(" ({0})", m_udsProtokolle.Rows.Count);
                    // Makes the first row active so AktiveZeileWaehlen finds a row without a click
                    // from the user.
                    ugProtokolle.ActiveRow = ugProtokolle.Rows[0];
                }
            }

            if (m_bTabProtokolleKassen && bProtokolle)
            {
                ladeProtokolleKassen(ref wfWartenForm, ref m_udsProtokolleKassen);
                TabControl1.TabPages["tabProtokolleKassen"].Text = DBCode.DBGetText(117, 7, 49);
                if (m_udsProtokolleKassen.Rows.Count > 0)
                {
                    TabControl1.TabPages["tabProtokolleKassen"].Text += String.Format(" ({0})", m_udsProtokolleKassen.Rows.Count);
                    ugProtokolleKassen.ActiveRow = ugProtokolleKassen.Rows[0];
                }
            }

            // The wait form is closed only after every requested tab has been loaded.
            wfWartenForm.Close();
            wfWartenForm.Dispose();

            // The cached article is released after each reload. ArtikelDatenFuerGrid calls
            // m_Artikel without a null check on keys of six or more characters, so m_Artikel has
            // to be set again before it is called with such a key.
            if (m_Artikel != null)
            {
                m_Artikel.Dispose();
                m_Artikel = null;
            }
            GC.Collect();
        }
        #endregion

        #region ArtikelDatenFuerGrid
        /// <summary>
        /// Fills grid display fields from a key whose first six characters are an internal article
        /// number and whose optional next two characters are a number. The key is compared with the
        /// cached m_Artikel. Keys shorter than six characters skip both comparisons and fall
        /// through to the last branch without touching m_Artikel.
        /// </summary>
        private void ArtikelDatenFuerGrid(String strArtikelGroe,
            ref String strIArtNr, ref int iGroesseInGG, ref String strArtikelNr, ref String strGroessentext,
            ref String strLiefNr, ref String strLiefName)
        {
            // Valid-article case. Example: key "12345603" with getIArtNr() "123456" gives
            // iGroesseInGG 3 and the size text getGroeBezAll()[2].
            if (strArtikelGroe.Length >= 6 && m_Artikel.istGueltig() && strArtikelGroe.Substring(0, 6) == m_Artikel.getIArtNr())
            {// Da Artikelnummer nicht mehr eindeutig sind, wird int_artikel hierfür benötigt
                strIArtNr = m_Artikel.getIArtNr();
                strArtikelNr = AI_Einstellungen.ArtikelMitMaske(m_Artikel.getArtikel_Nr());
                strLiefNr = m_Artikel.getLieferant();
                using (AI_Lieferant lieferant = AI_Lieferant.getObject(strLiefNr))
                {
                    if (lieferant.istGueltig())
                    {
                        strLiefName = lieferant.getName1();
                    }
                    else
                    {
                        strLiefName = string.Empty;
                    }
                }
                // Only a key of exactly eight characters carries a size. Convert.ToInt32 sits
                // outside the try, so a non-numeric suffix throws out of this method.
                if (strArtikelGroe.Length == 8)
                {
                    iGroesseInGG = Convert.ToInt32(strArtikelGroe.Substring(6));
                    try
                    {
                        // The size index is 1-based. A suffix of "00" gives index -1, and an index
                        // past the array end also throws. Both are caught.
                        strGroessentext = m_Artikel.getGroeBezAll()[iGroesseInGG - 1];
                    }
                    catch
                    {
                        // On failure the caller's size text is kept but wrapped in parentheses,
                        // and the size becomes 0.
                        if (strGroessentext != string.Empty)
                            strGroessentext = String.Format("({0})", strGroessentext);
                        iGroesseInGG = 0;
                    }
                }
                else
                {
                    if (strGroessentext != string.Empty)
                        strGroessentext = String.Format("({0})", strGroessentext);
                    iGroesseInGG = 0;
                    return;
                }
            }
            else if (strArtikelGroe.Length >= 6 && m_Artikel.IstNebenArtikel() && strArtikelGroe.Substring(0, 6) == m_Artikel.getIArtNr())
            {// Artikelart erhält int_artikel
                strIArtNr = m_Artikel.getIArtNr();
                strArtikelNr = string.Empty;
                strLiefNr = string.Empty;
                strLiefName = "Nebenartikel";
                if (strArtikelGroe.Length == 8)
                {
                    iGroesseInGG = Convert.ToInt32(strArtikelGroe.Substring(6));
                    // strGroessentext is cleared before the lookup, so if the lookup throws, the
                    // catch's condition is false and strArtikelNr stays empty.
                    strGroessentext = string.Empty;
                    try
                    {
                        using (AI_ArtikelArt artikelArt = AI_ArtikelArt.getObject(iGroesseInGG))
                        {
                            strArtikelNr = artikelArt.getText();
                        }
                    }
                    catch
                    {
                        if (strGroessentext != string.Empty)
                            strArtikelNr = String.Format("({0})", strGroessentext);
                        iGroesseInGG = 0;
                    }
                }
                else
                {
                    // Without a suffix, any incoming size text is moved into the article number
                    // field in parentheses.
                    if (strGroessentext != string.Empty)
                        strArtikelNr = String.Format("({0})", strGroessentext);
                    iGroesseInGG = 0;
                    return;
                }
            }
            else
            {
                // Fallback when the key does not match m_Artikel. The internal number takes
                // precedence, e.g. strIArtNr "123456" becomes strArtikelNr "(123456)". The
                // internal number and supplier fields are then cleared.
                if (strIArtNr != string.Empty)
                    strArtikelNr = String.Format("({0})", strIArtNr);
                else if (strArtikelNr != string.Empty)
                    strArtikelNr = String.Format("({0})", strArtikelNr);

                strIArtNr = string.Empty;
                strLiefNr = string.Empty;
                strLiefName = string.Empty;
                if (strGroessentext != string.Empty)
                    strGroessentext = String.Format("({0})", strGroessentext);
                iGroesseInGG = 0;
            }
        }
        #endregion

        #region MD

        #region holePersonalName
        /// <summary>
        /// Returns "Nachname, Vorname" for a personnel number. It returns "" for "", for any value
        /// that parses to 0 such as "000", and for records that are not valid. A non-numeric string
        /// makes Convert.ToInt32 throw. The lookup uses the original string, so "007" is passed as
        /// "007".
        /// </summary>
        private string holePersonalName(string strPersonalNr)
        {
            string strPersonalName = string.Empty;

            if (strPersonalNr != string.Empty && Convert.ToInt32(strPersonalNr) != 0)
            {
                using (AI_Personal personal = AI_Personal.getObject(strPersonalNr))
                {
                    if (personal.istGueltig())
                        strPersonalName = personal.getNachname() + ", " + personal.getVorname();
                }
            }

            return strPersonalName;
        }
        #endregion

        #endregion

        #region starteHIS/WIN
        /// <summary>
        /// Starts QuabeTra from the folder returned by DBCode.GetSCHUH(). The path is built by
        /// plain concatenation, so that value has to end with a path separator. "-i &lt;number&gt;"
        /// is passed only for a non-blank number. Disposing the Process object does not end the
        /// started program.
        /// </summary>
        private void starteQUABETRA(String strIArtNr)
        {
            using (System.Diagnostics.Process toStarten = new System.Diagnostics.Process())
            {
                toStarten.StartInfo.FileName = DBCode.GetSCHUH() + "QuabeTra";
                if (strIArtNr != null && strIArtNr.Trim().Length > 0)
                    toStarten.StartInfo.Arguments = "-i " + strIArtNr.Trim();
                toStarten.Start();
            }
        }
        #endregion

        #region Datei Drucken
        /// <summary>
        /// strPrinterName is not used; the printer comes from the dialog. If the user cancels,
        /// nothing is printed. Each file goes to the shell's "PrintTo" verb with the quoted printer
        /// name, so printing depends on the handler registered for the file type.
        /// </summary>
        private void druckeDateien(List<string> listDateien, String strPrinterName)
        {
            using (PrintDialog PrintDlg = new PrintDialog())
            {
                if (PrintDlg.ShowDialog() == DialogResult.OK)
                {
                    foreach (string strDatei in listDateien)
                    {
                        System.Diagnostics.ProcessStartInfo infoDruck = new System.Diagnostics.ProcessStartInfo(strDatei);

                        infoDruck.Arguments = "\"" + PrintDlg.PrinterSettings.PrinterName + "\"";
                        infoDruck.CreateNoWindow = true;
                        infoDruck.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden;
                        infoDruck.UseShellExecute = true;
                        infoDruck.Verb = "PrintTo";

                        System.Diagnostics.Process.Start(infoDruck);
                    }
                }
            }
        }
        #endregion

        #region Datei(en) oeffnen
        /// <summary>
        /// Opens each file with the shell's "open" verb. There is no try, so a file that cannot be
        /// opened throws and the files after it in the list are not opened.
        /// </summary>
        private void oeffneDateien(List<string> listDateien)
        {
            foreach (string strDatei in listDateien)
            {
                System.Diagnostics.ProcessStartInfo infoOeffne = new System.Diagnostics.ProcessStartInfo(strDatei);

                infoOeffne.CreateNoWindow = true;
                infoOeffne.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden;
                infoOeffne.UseShellExecute = true;
                infoOeffne.Verb = "open";

                System.Diagnostics.Process.Start(infoOeffne);
            }
        }
        #endregion

        #region Datei(en) erledigen
        /// <summary>
        /// Moves each file into a subfolder of its own directory, named after dtDatumZeit in the
        /// pattern yyyyMMdd_HHmmss. Files from different directories each get their own subfolder.
        /// </summary>
        private void erledigeDateien(List<string> listDateien, DateTime dtDatumZeit)
        {
            string strDatei;
            string strDateiInDirectory;
            string strVerzeichnisName;

            foreach (string strEintrag in listDateien)
            {
                strDatei = System.IO.Path.GetFileName(strEintrag);
                strVerzeichnisName = System.IO.Path.GetDirectoryName(strEintrag);

                // The subfolder is created before the move, so it exists even when the move below
                // fails.
                if (!System.IO.Directory.Exists(strVerzeichnisName + @"\" + dtDatumZeit.ToString("yyyyMMdd_HHmmss")))
                    System.IO.Directory.CreateDirectory(strVerzeichnisName + @"\" + dtDatumZeit.ToString("yyyyMMdd_HHmmss"));

                strDateiInDirectory = strVerzeichnisName + @"\" + dtDatumZeit.ToString("yyyyMMdd_HHmmss") + @"\" + strDatei;

                // Move errors, such as a locked file or a name already present in the subfolder,
                // are swallowed. The file stays where it was and the loop goes on.
                try
                {
                    System.IO.File.Move(strEintrag, strDateiInDirectory);
                }
                catch
                { }
            }
        }
        #endregion

        #region btnEnde_Click

        private void btnEnde_Click(object sender, EventArgs e)
        {
            Close();
        }
        #endregion

        /// <summary>
        /// Looks for the block file in the current working directory, since the path is relative.
        /// If the file exists, its UTF-8 text is shown in a message box and true is returned.
        /// Otherwise it returns false without a message.
        /// </summary>
        private bool checkBlock()
        {
            String strBlockdatei = "HISBackOfficeTool_Block.txt";
            String strBlockText = "";
            bool bBlockiert = false;

            if (System.IO.File.Exists(strBlockdatei))
            {
                using (StreamReader sr = new StreamReader(strBlockdatei, System.Text.Encoding.UTF8))
                {
                    strBlockText = sr.ReadToEnd();
                }
                bBlockiert = true;

                MessageBox.Show(strBlockText);
            }

            return bBlockiert;
        }
        #region Schreibe Protokoll_MDE

        /// <summary>
        /// Appends one line "yyyy-MM-dd;HH:mm:ss;&lt;Filiale&gt;;&lt;Vorgang&gt;" to
        /// m_strProtokollDatei. Append mode creates the file if it is missing. When the path is
        /// empty, nothing is written.
        /// </summary>
        public void schreibeProtokollMDE(String strFiliale, DateTime dtDatumZeit, string strVorgang)
        {
            if (m_strProtokollDatei != string.Empty)
            {
                using (System.IO.StreamWriter sw = new System.IO.StreamWriter(m_strProtokollDatei, true))
                {
                    sw.WriteLine(dtDatumZeit.ToString("yyyy-MM-dd") + ";"
                                 + dtDatumZeit.ToString("HH:mm:ss") + ";"
                                 + strFiliale + ";"
                                 + strVorgang);

                    sw.Close();
                }
            }
        }
        #endregion
    }
}
