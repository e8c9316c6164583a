/*
 * Loads sales and return records from the VERKFEHL table into a grid data source and handles the
 * grid's actions: booking, print preview, list printing and deleting. ladeVerkaufRuecknahme walks
 * the table in VERKFEBU index order, once per chosen branch or once over everything. It filters
 * each record by booked state and by booking, transaction and import date ranges. For each record
 * it keeps, it collects the ID, fills a row from a loaded AI_KasseVerkauf, or both. Booking joins
 * the IDs of the chosen grid rows with commas, hands them to frmBatchModus as a command line, and
 * then reloads through ladeDaten. Deleting removes unbooked records and then their rows. List
 * printing copies m_udsVK into a temporary dBase file that the report reads.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinDataSource;
using TaldeVik;
using MiroRo.BackOffice;
using MiroRo.Kunden;
using MiroRo.Artikel;
using MiroRo.Basisdaten;
using HisCloudLib;
using HisGui;

namespace HisGui.BackOffice
{
    public partial class frmHISBackOfficeTool : HISForm.AI_Form
    {
        /// <summary>
        /// Fills udsVK and, optionally, an ID list from the VERKFEHL table. wait may be null, in
        /// which case no progress is shown and nothing can cancel the walk. When bIDListe is false,
        /// listIDs comes back null. When bDataSource is false, udsVK is still cleared but gets no
        /// rows. If the table is not valid, the method returns before udsVK is touched, so the old
        /// rows stay and notifications are never suspended.
        /// </summary>
        private void ladeVerkaufRuecknahme(ref HISForm.Tools.AI_WaitForm wait, AI_BackOfficeFilter BackOfficeFilter, bool bIDListe, out List<string> listIDs, bool bDataSource, ref UltraDataSource udsVK)
        {
            bool bZeigeZeile;

            // Read only when exactly one of the two status filters is off; otherwise its value is
            // never used.
            bool bGebucht = false;
            int iAnzFilialen;

            string strFilialauswahl;
            string mandant;

            string strBelegDatum;
            string strBuchDatumVon;
            string strBuchDatumBis;
            string strVorgangDatum;
            string strVorgangDatumVon;
            string strVorgangDatumBis;
            string strImportDatum;
            string strImportDatumVon;
            string strImportDatumBis;
            // Opened here and closed and disposed after the branch loop, together with
            // KasseVerkauf and Kunde.
            DBDatei dbfVerkaufRuecknahme = new DBDatei("VERKFEHL");
            AI_KasseVerkauf KasseVerkauf = new AI_KasseVerkauf();
            // Builds a format string from the configured length. With m_iLenKundenNr = 6 the
            // result is "{0:D06}", so customer 42 is shown as "000042".
            string strKundenNrFormat = string.Format("{{0:D0{0}}}", m_iLenKundenNr);
            AI_Kunde Kunde = new AI_Kunde();
            // Each flag stays true until a loaded record has a non-blank alternative branch. At
            // the end it decides whether the matching grid column is hidden.
            bool bNurEinName1 = true;
            bool bNurEinName2 = true;
            // The same index is selected in all three booking-filter cases. The seek key and the
            // while condition below expect it to order records by branch, then booking date and
            // time.
            const string cstrIndexOVK = "VERKFEBU";

            // listIDs is an out parameter, so it has to be assigned before the early return below.
            if (bIDListe)
                listIDs = new List<string>();
            else
                listIDs = null;

            if (!dbfVerkaufRuecknahme.isValid())
                return;

            // The bounds use 14 digits in the form yyyyMMddHHmmss. This is the same shape as
            // BUCHDAT + BUCHZEIT, so a string comparison orders them like the timestamps they
            // stand for.
            if (BackOfficeFilter.m_bBuchungDatum)
            {
                dbfVerkaufRuecknahme.select(cstrIndexOVK);
                strBuchDatumVon = BackOfficeFilter.m_dtBuchungDatumZeitVon.ToString("yyyyMMddHHmmss");
                strBuchDatumBis = BackOfficeFilter.m_dtBuchungDatumZeitBis.ToString("yyyyMMddHHmmss");
            }
            else
            {
                // With no booking date filter and booked records excluded, both bounds are 14
                // blanks. A branch walk then seeks to branch + blanks, and it ends at the first
                // record whose booking stamp sorts above blanks, such as any filled-in date. Only
                // records with an empty booking stamp are visited.
                if (!BackOfficeFilter.m_bStatusGebucht)
                {
                    dbfVerkaufRuecknahme.select(cstrIndexOVK);
                    strBuchDatumVon = new string(' ', 14);
                    strBuchDatumBis = new string(' ', 14);
                }
                else
                {
                    // Empty bounds switch off the booking range clauses of the while condition, so
                    // a branch walk covers every record of that branch.
                    dbfVerkaufRuecknahme.select(cstrIndexOVK);
                    strBuchDatumVon = string.Empty;
                    strBuchDatumBis = string.Empty;
                }
            }
            if (BackOfficeFilter.m_bVorgangDatum)
            {
                // This bound is built with a colon between hour and minute, in the same shape as
                // JAHR + MONAT + TAG + ZEIT compared at the Vorgänge step. Both bounds are
                // inclusive.
                strVorgangDatumVon = BackOfficeFilter.m_dtVorgangDatumZeitVon.ToString("yyyyMMddHH:mm");
                strVorgangDatumBis = BackOfficeFilter.m_dtVorgangDatumZeitBis.ToString("yyyyMMddHH:mm");
            }
            else
            {
                strVorgangDatumVon = string.Empty;
                strVorgangDatumBis = string.Empty;
            }
            // Compared with ERFDAT + ERFZEIT in the same 14-digit shape as the booking bounds.
            if (BackOfficeFilter.m_bImportDatum)
            {
                strImportDatumVon = BackOfficeFilter.m_dtImportDatumZeitVon.ToString("yyyyMMddHHmmss");
                strImportDatumBis = BackOfficeFilter.m_dtImportDatumZeitBis.ToString("yyyyMMddHHmmss");
            }
            else
            {
                strImportDatumVon = string.Empty;
                strImportDatumBis = string.Empty;
            }

            #region Anzahl Datensätze holen
            // The progress range is sized to every record in the table, not only the ones the
            // branch walks reach. Each visited record moves the bar one step.
            if (wait != null)
            {
                wait.reset();
                wait.MeldText = DBCode.DBGetText(117, 7, 14);
                wait.setRange(1, dbfVerkaufRuecknahme.recCount() + 1, 1);
                wait.m_ProgressBar.Value = 1;
            }
            #endregion

            // Cleared even when bDataSource is false, so collecting only IDs also empties the
            // grid.
            udsVK.Rows.Clear();
            // Notifications stay suspended until the end of the method, so adding many rows does
            // not refresh the bound grid row by row.
            udsVK.SuspendBindingNotifications();

            // Math.Max forces one pass when the branch filter is on but the list is empty. In that
            // pass the test at the next step fails (1 <= 0 is false), so the whole table is walked
            // from the top.
            if (BackOfficeFilter.m_bFilialauswahl)
                iAnzFilialen = Math.Max(BackOfficeFilter.m_listFilialen.Count(),1);
            else
                iAnzFilialen = 1;
            // The counter is one-based, which is why the list is read at iIndexFilialen2 - 1.
            for (int iIndexFilialen2 = 1; iIndexFilialen2 <= iAnzFilialen; iIndexFilialen2 += 1)
            {
                if (BackOfficeFilter.m_bFilialauswahl && iIndexFilialen2 <= BackOfficeFilter.m_listFilialen.Count())
                {
                    strFilialauswahl = BackOfficeFilter.m_listFilialen[iIndexFilialen2 - 1];
                    mandant = string.Empty;
                    // Seeks to the first key at or after branch + lower booking bound. When the
                    // bound is empty, this is the first record of the branch. Resetting mandant
                    // here makes the client lookup below run again for each new branch.
                    dbfVerkaufRuecknahme.HISSeek(strFilialauswahl + strBuchDatumVon);
                }
                else
                {
                    strFilialauswahl = string.Empty;
                    mandant = string.Empty;
                    // A single pass over all branches. Because strFilialauswahl is empty, the
                    // branch and booking-range clauses of the while condition always pass. The
                    // booking range is then checked per record in the Buchung step instead.
                    dbfVerkaufRuecknahme.HISTop();
                }

                // The loop ends at end of file, on cancel, or, during a branch walk, at the first
                // record of another branch or with a booking stamp outside the bounds. This relies
                // on the index keeping each branch's records together and sorted by stamp. Records
                // after the first mismatch are never looked at.
                while (!dbfVerkaufRuecknahme.eof() && (wait == null || !wait.Cancelled) && (strFilialauswahl == string.Empty || strFilialauswahl == dbfVerkaufRuecknahme.GetStr("FILIALE")) && (strFilialauswahl == string.Empty || strBuchDatumVon == string.Empty || string.Compare(dbfVerkaufRuecknahme.GetStr("BUCHDAT") + dbfVerkaufRuecknahme.GetStr("BUCHZEIT"), strBuchDatumVon) >= 0) && (strFilialauswahl == string.Empty || (strBuchDatumBis == string.Empty || string.Compare(dbfVerkaufRuecknahme.GetStr("BUCHDAT") + dbfVerkaufRuecknahme.GetStr("BUCHZEIT"), strBuchDatumBis) <= 0)))
                {
                    #region Progressanzeige weitertakten
                    if (wait != null)
                    {
                        // Runs for every visited record, shown or not, so progress tracks position
                        // in the table.
                        wait.stepIt();
                        wait.BringToFront();
                    }
                    #endregion

                    bZeigeZeile = true;

                    #region gebuchte und ungebuchte?
                    if (bZeigeZeile)
                    {
                        // With both status flags set, no record is filtered here. With neither
                        // set, the test hides every record: a booked record fails the first half
                        // and an unbooked one fails the second.
                        if (!BackOfficeFilter.m_bStatusGebucht || !BackOfficeFilter.m_bStatusUngebucht)
                        {
                            bGebucht = dbfVerkaufRuecknahme.GetBool("GEBUCHT");
                            if ((bGebucht && !BackOfficeFilter.m_bStatusGebucht) || (!bGebucht && !BackOfficeFilter.m_bStatusUngebucht))
                                bZeigeZeile = false;
                        }
                    }
                    #endregion

                    #region Buchung
                    if (bZeigeZeile)
                    {
                        // Only needed without a chosen branch, because branch walks are already
                        // bounded by the while condition. Both bounds are inclusive.
                        if (BackOfficeFilter.m_bBuchungDatum && strFilialauswahl == string.Empty)
                        {
                            strBelegDatum = dbfVerkaufRuecknahme.GetStr("BUCHDAT") + dbfVerkaufRuecknahme.GetStr("BUCHZEIT");
                            if (string.Compare(strBelegDatum, strBuchDatumVon) < 0 || string.Compare(strBelegDatum, strBuchDatumBis) > 0)
                                bZeigeZeile = false;
                        }
                    }
                    #endregion

                    #region Vorgänge
                    if (bZeigeZeile)
                    {
                        if (BackOfficeFilter.m_bVorgangDatum)
                        {
                            // Combines the year, month, day and time fields into one string that
                            // is compared against the bounds built from the filter.
                            strVorgangDatum = dbfVerkaufRuecknahme.GetStr("JAHR") + dbfVerkaufRuecknahme.GetStr("MONAT") + dbfVerkaufRuecknahme.GetStr("TAG") + dbfVerkaufRuecknahme.GetStr("ZEIT");
                            if (string.Compare(strVorgangDatum, strVorgangDatumVon) < 0 || string.Compare(strVorgangDatum, strVorgangDatumBis) > 0)
                                bZeigeZeile = false;
                        }
                    }
                    #endregion

                    #region Import
                    if (bZeigeZeile)
                    {
                        if (BackOfficeFilter.m_bImportDatum)
                        {
                            // Combines the import date and time fields in the same way.
                            strImportDatum = dbfVerkaufRuecknahme.GetStr("ERFDAT") + dbfVerkaufRuecknahme.GetStr("ERFZEIT");
                            if (string.Compare(strImportDatum, strImportDatumVon) < 0 || string.Compare(strImportDatum, strImportDatumBis) > 0)
                                bZeigeZeile = false;
                        }
                    }
                    #endregion

                    #region Mandanten ermitteln
                    if (bZeigeZeile)
                    {
                        // mandant is reset to empty for every branch and is never empty after a
                        // lookup. With a chosen branch it is therefore looked up once per branch;
                        // without one, the record's own branch is looked up for every shown row.
                        if (strFilialauswahl == string.Empty || mandant == string.Empty)
                        {
                            string strFiliale;
                            if (strFilialauswahl != string.Empty)
                                strFiliale = strFilialauswahl;
                            else
                            {
                                strFiliale = dbfVerkaufRuecknahme.GetStr("FILIALE");
                                mandant = string.Empty;
                            }
                            // The client found here is passed to the article lookup and to the
                            // customer load further down. A customer number is therefore resolved
                            // within the branch's client.
                            using (AI_Filiale Filiale = AI_Filiale.getObject(strFiliale))
                                mandant = Filiale.getMandant();
                        }
                    }
                    #endregion

                    #region DataSource fuellen
                    if (bZeigeZeile)
                    {
                        // The ID is added before the record is loaded. If the load fails, listIDs
                        // can hold IDs that have no grid row.
                        string strID = dbfVerkaufRuecknahme.GetStr("ID");
                        if (bIDListe)
                            listIDs.Add(strID);
                        if (bDataSource)
                        {
                            // KasseVerkauf is reused for every record. A record that fails to load
                            // is skipped without a row or a message.
                            if (KasseVerkauf.load(strID))
                            {
                                UltraDataRow dataRow = udsVK.Rows.Add();
                                dataRow["ID"] = KasseVerkauf.getID();
                                dataRow["Filiale"] = KasseVerkauf.getFilialNr();
                                // When the value is blank, the cell is left unset and the column
                                // can stay hidden.
                                if (KasseVerkauf.getAlternativFiliale1().Trim() != string.Empty)
                                {
                                    dataRow["AlternativFiliale1"] = KasseVerkauf.getAlternativFiliale1();
                                    bNurEinName1 = false;
                                }
                                if (KasseVerkauf.getAlternativFiliale2().Trim() != string.Empty)
                                {
                                    dataRow["AlternativFiliale2"] = KasseVerkauf.getAlternativFiliale2();
                                    bNurEinName2 = false;
                                }
                                dataRow["Nummer"] = KasseVerkauf.getBelegNr();
                                dataRow["BelegPos"] = KasseVerkauf.getBelegPos();
                                dataRow["Kasse"] = KasseVerkauf.getKasse();
                                // Stored as dd.MM.yyyy text. List printing turns it back into a
                                // date with Convert.ToDateTime, which parses using the current
                                // culture.
                                dataRow["Datum"] = KasseVerkauf.getDatum().ToString("dd.MM.yyyy");
                                dataRow["Zeit"] = KasseVerkauf.getZeit();
                                dataRow["Preis"] = KasseVerkauf.getPreisIst();
                                dataRow["PreisSoll"] = KasseVerkauf.getPreisSoll();
                                dataRow["PreisAktiv"] = KasseVerkauf.getPreisAktiv();
                                // The article values read from the record are only a starting
                                // point. The two calls below can replace all four of them.
                                string iArtNr = KasseVerkauf.getIArtNr();
                                int iGroessenindex = KasseVerkauf.getGroessenindex();
                                string strArtikelNr = KasseVerkauf.getArtikelNr();
                                string strGroesse = KasseVerkauf.getGroessentext();
                                string strInfos = string.Empty;
                                string strLieferant = string.Empty;
                                string strPersNr = KasseVerkauf.getVerkaeuferNr();
                                string strPersName = holePersonalName(strPersNr);
                                // Created once and kept on the form across loads. It is handed by
                                // ref to the lookup, which may replace it.
                                if (m_Artikel == null)
                                    m_Artikel = new AI_Artikel();
                                // Misc.getArtikelGroesse resolves the article within the client.
                                // ArtikelDatenFuerGrid then splits its result back into the ref
                                // variables and into strInfos and strLieferant, which fill LiefNr
                                // and LiefName.
                                string strArtikelGroesse = Misc.getArtikelGroesse(ref m_Artikel, iArtNr, iGroessenindex, strArtikelNr, strGroesse, m_bSalamander, mandant, m_iLenArtikelNr);
                                ArtikelDatenFuerGrid(strArtikelGroesse, ref iArtNr, ref iGroessenindex, ref strArtikelNr, ref strGroesse, ref strInfos, ref strLieferant);
                                dataRow["IArtNr"] = iArtNr;
                                dataRow["Groessenindex"] = iGroessenindex;
                                dataRow["ArtikelNr"] = strArtikelNr;
                                dataRow["Groesse"] = strGroesse;
                                // Every record counts as exactly one piece.
                                dataRow["Menge"] = 1;
                                dataRow["Ruecknahme"] = KasseVerkauf.getIstRuecknahme();
                                // The complaint code becomes a bool here; any value above zero
                                // counts as a complaint. ZeilenAlle_VK and ZeilenWaehlen_VK cast
                                // this cell and Ruecknahme to bool.
                                dataRow["Reklamation"] = KasseVerkauf.getReklamationKZ() > 0;
                                dataRow["FehlerNr"] = KasseVerkauf.getFehlerNr();
                                // Error text is only built for unbooked records; booked ones get
                                // an empty string.
                                if (!KasseVerkauf.getGebucht())
                                    dataRow["FehlerText"] = KasseVerkauf.FehlerCodeToString("");
                                else
                                    dataRow["FehlerText"] = "";
                                dataRow["AnzahlBuchungen"] = KasseVerkauf.getAnzahlBuchungen();
                                dataRow["Gebucht"] = KasseVerkauf.getGebucht();
                                dataRow["PersNr"] = strPersNr;
                                dataRow["PersName"] = strPersName;
                                dataRow["LiefNr"] = strInfos;
                                dataRow["LiefName"] = strLieferant;
                                string strKundenNr = KasseVerkauf.getKundenNr();
                                string strKundenName = string.Empty;
                                // An empty or zero customer number is kept as loaded, with no
                                // name. Any other number is padded to the configured length, and
                                // the name is shown as "Name2, Name1" only when the customer loads
                                // and is valid.
                                if (strKundenNr != string.Empty)
                                {
                                    if (Convert.ToInt32(strKundenNr) != 0)
                                    {
                                        strKundenNr = string.Format(strKundenNrFormat, Convert.ToInt32(strKundenNr));
                                        if (Kunde.load(mandant, strKundenNr))
                                            if (Kunde.istGueltig())
                                                strKundenName = Kunde.getName2()+", "+Kunde.getName1();
                                    }
                                }
                                dataRow["KundNr"] = strKundenNr;
                                dataRow["KundName"] = strKundenName;
                            }
                        }
                    }
                    #endregion

                    #region Next
                    // Runs for every visited record, whether it was shown or not; without it the
                    // loop would not move forward.
                    dbfVerkaufRuecknahme.HISSkip();
                    #endregion
                }
            }

            // Closed before it is disposed, on every path that gets past the validity check.
            dbfVerkaufRuecknahme.close();
            dbfVerkaufRuecknahme.Dispose();
            KasseVerkauf.Dispose();
            Kunde.Dispose();

            // These columns are hidden on ugVK when no loaded record had a value for them.
            ugVK.DisplayLayout.Bands[0].Columns["AlternativFiliale1"].Hidden = bNurEinName1;
            ugVK.DisplayLayout.Bands[0].Columns["AlternativFiliale2"].Hidden = bNurEinName2;

            // Each column is sized to the rows currently visible and to its header.
            foreach (UltraGridBand ugc in ugVK.DisplayLayout.Bands)
                foreach (UltraGridColumn ugc1 in ugc.Columns)
                    ugc1.PerformAutoResize(PerformAutoSizeType.VisibleRows, Infragistics.Win.UltraWinGrid.AutoResizeColumnWidthOptions.IncludeHeader);

            // Pairs with the suspend before the branch loop.
            udsVK.ResumeBindingNotifications();
        }

        #region Aktionen Verkauf/Rücknahmen
        /// <summary>
        /// Passes the IArtNr cell of the active row to starteQUABETRA. Nothing happens when
        /// AktiveZeileWaehlen returns false.
        /// </summary>
        private void btnArtikelVK_Click(object sender, EventArgs e)
        {
            string strArtikelBarcode;
            if (AktiveZeileWaehlen(ugVK, "IArtNr", out strArtikelBarcode))
                starteQUABETRA(strArtikelBarcode);
        }

        /// <summary>
        /// When checkBlock returns true, booking is not started.
        /// </summary>
        private void btnBucheVK_Alle_Click(object sender, EventArgs e)
        {
            if (checkBlock())
                return;
            BucheVK(true);
        }

        /// <summary>
        /// Same as booking all rows, but only the selected rows are used.
        /// </summary>
        private void btnBucheVK_Auswahl_Click(object sender, EventArgs e)
        {
            if (checkBlock())
                return;
            BucheVK(false);
        }

        /// <summary>
        /// Collects the IDs of all rows or of the selected rows and books them through a
        /// frmBatchModus dialog. With m_bSalamander set, it uses /BUCHEVK with the
        /// HISBackOfficeTool INI. Otherwise it first asks for options and runs /BUCHEVKFEHLER with
        /// the HISXChangeMaster INI. The grid is reloaded afterwards in every case except when no
        /// rows were collected.
        /// </summary>
        private void BucheVK(bool bAlle)
        {
            string strIDs;
            bool bZeilen;

            bool bHatVerkauf = false;
            bool bHatRuecknahme = false;
            bool bHatReklamation = false;
            // The generic helpers only collect IDs. The _VK helpers also report which kinds of
            // rows are included, and these flags go to the options dialog.
            if (m_bSalamander)
            {
                if (bAlle)
                    bZeilen = ZeilenAlle(this.ugVK, "ID", ",", out strIDs);
                else
                    bZeilen = ZeilenWaehlen(this.ugVK, "ID", ",", out strIDs);
            }
            else
            {
                if (bAlle)
                    bZeilen = ZeilenAlle_VK(ref bHatVerkauf, ref bHatRuecknahme, ref bHatReklamation, ",", out strIDs);
                else
                    bZeilen = ZeilenWaehlen_VK(ref bHatVerkauf, ref bHatRuecknahme, ref bHatReklamation, ",", out strIDs);
            }
            // With no rows, or when collection failed, nothing runs and nothing is reloaded.
            if (bZeilen)
            {
                // The form is disabled while the batch runs and enabled again in finally, even
                // after an exception.
                this.Enabled = false;
                try
                {
                    // Turned on only when m_bSQLBlock is set, and turned off in finally under the
                    // same condition.
                    if (m_bSQLBlock)
                        Misc.SQLBlockON(ref m_fsSQLBlock, m_strArbeitsplatzNr);

                    if (m_bSalamander)
                    {
                        // The whole command goes in as one argument string, with IDs= last, so the
                        // comma-joined list holds no blanks.
                        frmBatchModus dlg = new frmBatchModus(true, new string[] { "/BUCHEVK INI=" + DBCode.GetUSER() + "HISBackOfficeTool.INI IDS=" + strIDs });
                        dlg.setzeWarteSekundenEnde(2);
                        dlg.ShowDialog();
                    }
                    else
                    {
                        // Receives the three flags that record whether the chosen rows contain
                        // sales, plain returns or complaints.
                        frmVerbuchungOptionenVK dlgMonabschl = new frmVerbuchungOptionenVK(DBCode.GetUSER() + "HISXChangeMaster.ini",
                                                                                                                                false, bHatVerkauf, bHatRuecknahme, bHatReklamation);
                        // If the dialog is cancelled, no batch runs, but the finally block still
                        // reloads the grid.
                        if (dlgMonabschl.ShowDialog() == DialogResult.OK)
                        {
                            // Every option is written out explicitly as =1 or =0, so the batch
                            // always receives all five switches. BUCHUNGSANZAHLHOCHSETZEN is
                            // always 0. An example result is " FEHLERHAFTEVERKAEUFEBUCHEN=1
                            // FEHLERHAFTERUECKNAHMENBUCHEN=0 ...", with one leading blank before
                            // each switch.
                            string strOptionen = "";
                            if (dlgMonabschl.FehlerhafteVerkaeufeBuchen)
                                strOptionen += " FEHLERHAFTEVERKAEUFEBUCHEN=1";
                            else
                                strOptionen += " FEHLERHAFTEVERKAEUFEBUCHEN=0";
                            if (dlgMonabschl.FehlerhafteRuecknahmenBuchen)
                                strOptionen += " FEHLERHAFTERUECKNAHMENBUCHEN=1";
                            else
                                strOptionen += " FEHLERHAFTERUECKNAHMENBUCHEN=0";
                            if (dlgMonabschl.FehlerhafteReklamationenBuchen)
                                strOptionen += " FEHLERHAFTEREKLAMATIONENBUCHEN=1";
                            else
                                strOptionen += " FEHLERHAFTEREKLAMATIONENBUCHEN=0";
                            if (dlgMonabschl.MonatsabschlussBeachten)
                                strOptionen += " MONATSABSCHLUSSBEACHTEN=1";
                            else
                                strOptionen += " MONATSABSCHLUSSBEACHTEN=0";
                            if (dlgMonabschl.BuchungsgrenzeBeachten)
                                strOptionen += " BUCHUNGSGRENZEBEACHTEN=1";
                            else
                                strOptionen += " BUCHUNGSGRENZEBEACHTEN=0";
                            strOptionen += " BUCHUNGSANZAHLHOCHSETZEN=0";
                            frmBatchModus dlg = new frmBatchModus(true, new string[] { "/BUCHEVKFEHLER INI=" + DBCode.GetUSER() + "HISXChangeMaster.ini " + strOptionen + " IDS=" + strIDs });
                            dlg.setzeWarteSekundenEnde(2);
                            dlg.ShowDialog();
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Shows the full exception text. The finally block still releases the SQL
                    // block and reloads.
                    System.Windows.Forms.MessageBox.Show(ex.ToString());
                }
                finally
                {
                    if (m_bSQLBlock)
                        Misc.SQLBlockOFF(ref m_fsSQLBlock, m_strArbeitsplatzNr);
                    // Reloads after every booking attempt that had rows, whether it succeeded, was
                    // cancelled or failed.
                    ladeDaten(m_BackOfficeFilter, true, false, false, false, m_bTabProtokolle);
                    this.Enabled = true;
                    this.BringToFront();
                }
            }
        }

        /// <summary>
        /// Any exception from the print preview is caught and ignored.
        /// </summary>
        private void btnDruckeVKAnsicht_Click(object sender, EventArgs e)
        {
            try { this.ugVK.PrintPreview(); }
            catch { }
        }

        /// <summary>
        /// Opens the preview at 100% zoom over the whole working area, scales each page to one page
        /// width, and prints in landscape.
        /// </summary>
        private void ugVK_InitializePrintPreview(object sender, CancelablePrintPreviewEventArgs e)
        {
            e.PrintPreviewSettings.Zoom = 1.0;
            e.PrintPreviewSettings.DialogLeft = SystemInformation.WorkingArea.X;
            e.PrintPreviewSettings.DialogTop = SystemInformation.WorkingArea.Y;
            e.PrintPreviewSettings.DialogWidth = SystemInformation.WorkingArea.Width;
            e.PrintPreviewSettings.DialogHeight = SystemInformation.WorkingArea.Height;
            e.DefaultLogicalPageLayoutInfo.FitWidthToPages = 1;

            // For Headers and Footers on all pages, use PageHeader and PageFooter properties.
            // We will set them to a static text and <#>, which will substitute for the page
            // number.
            e.DefaultLogicalPageLayoutInfo.PageHeader = "Fehlerliste vom "+DateTime.Now.ToShortDateString();
            // Header and footer are each 25 units high with a solid border. The header is centred
            // at 14 points, and the footer is right-aligned and italic.
            e.DefaultLogicalPageLayoutInfo.PageHeaderHeight = 25;
            e.DefaultLogicalPageLayoutInfo.PageHeaderAppearance.FontData.SizeInPoints = 14.0f;
            e.DefaultLogicalPageLayoutInfo.PageHeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center;
            e.DefaultLogicalPageLayoutInfo.PageHeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;

            e.DefaultLogicalPageLayoutInfo.PageFooter = "Seite <#>.";
            e.DefaultLogicalPageLayoutInfo.PageFooterHeight = 25;
            e.DefaultLogicalPageLayoutInfo.PageFooterAppearance.TextHAlign = Infragistics.Win.HAlign.Right;
            e.DefaultLogicalPageLayoutInfo.PageFooterAppearance.FontData.Italic = Infragistics.Win.DefaultableBoolean.True;
            e.DefaultLogicalPageLayoutInfo.PageFooterBorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;

            // ClippingOverride.Yes is set on the page layout.
            e.DefaultLogicalPageLayoutInfo.ClippingOverride = ClippingOverride.Yes;

            // The document name matches the header text without the date.
            e.PrintDocument.DocumentName = "Fehlerliste";
            e.PrintDocument.DefaultPageSettings.Landscape = true;
        }

        /// <summary>
        /// Writes every row of m_udsVK, not only the selected ones, into AUSW001.dbf in the print
        /// temp directory. It then asks for print options and prints the report named
        /// FehlerprotokollUmsatz from that directory. If creating the file fails, the method
        /// returns without a message.
        /// </summary>
        private void btnDruckeVKListe_Click(object sender, EventArgs e)
        {
            // The field types are dBase C, N and D with their widths and decimals. KUNDNR is as
            // wide as the configured customer number length, so the zero-padded numbers from the
            // loader fit exactly. The three price fields hold 9 digits with 2 decimals.
            FIELD4INFONet[] fieldInfo = new FIELD4INFONet[]{    new FIELD4INFONet("ARTIKELNR", 'C', 25, 0, 0),
                                                                new FIELD4INFONet("IARTNR", 'C', 6, 0, 0),
                                                                new FIELD4INFONet("GROESSE", 'C', 2, 0, 0),
                                                                new FIELD4INFONet("GROESSETXT", 'C', 6, 0, 0),
                                                                new FIELD4INFONet("JAHR", 'C', 4, 0, 0),
                                                                new FIELD4INFONet("MONAT", 'C', 2, 0, 0),
                                                                new FIELD4INFONet("TAG", 'C', 2, 0, 0),
                                                                new FIELD4INFONet("DATUM", 'D', 8, 0, 0),
                                                                new FIELD4INFONet("ZEIT", 'C', 5, 0, 0),
                                                                new FIELD4INFONet("KASSE", 'C', 3, 0, 0),
                                                                new FIELD4INFONet("FILIALE", 'C', 3, 0, 0),
                                                                new FIELD4INFONet("ALT_FIL1", 'C', 3, 0, 0),
                                                                new FIELD4INFONet("ALT_FIL2", 'C', 3, 0, 0),
                                                                new FIELD4INFONet("BELEGNR", 'N', 8, 0, 0),
                                                                new FIELD4INFONet("BELEGPOS", 'N', 5, 0, 0),
                                                                new FIELD4INFONet("FEHLER", 'N', 3, 0, 0),
                                                                new FIELD4INFONet("FEHLERTEXT", 'C', 50, 0, 0),
                                                                new FIELD4INFONet("ANZ_BUCH", 'N', 3, 0, 0),
                                                                new FIELD4INFONet("LIEFNR", 'C', 6, 0, 0),
                                                                new FIELD4INFONet("LIEFNAME", 'C', 30, 0, 0),
                                                                new FIELD4INFONet("PERSNR", 'C', 4, 0, 0),
                                                                new FIELD4INFONet("PERSNAME", 'C', 50, 0, 0),
                                                                new FIELD4INFONet("KUNDNR", 'C', Convert.ToUInt16(m_iLenKundenNr), 0, 0),
                                                                new FIELD4INFONet("KUNDNAME", 'C', 50, 0, 0),
                                                                new FIELD4INFONet("VKist", 'N', 9, 2, 0),
                                                                new FIELD4INFONet("VKsoll", 'N', 9, 2, 0),
                                                                new FIELD4INFONet("VKaktiv", 'N', 9, 2, 0)};
            DBDatei dbfAusw001 = new DBDatei();
            string pathTempDir = MiroRo.Drucken.AI_DruckBasis.getTmpDir();

            // The file is created from scratch on each print. Any result other than __r4success
            // aborts the print.
            if (dbfAusw001.HISCreate(pathTempDir + "AUSW001.dbf", fieldInfo, false) != DBCode.__r4success)
                return;
            dbfAusw001.InitFelder();
            // The index is on IARTNR.
            dbfAusw001.CreateIndex(pathTempDir + "AUSW001.NTX", "IARTNR", false);

            // Walks m_udsVK in its row order. Each grid row becomes one appended record.
            foreach (UltraDataRow dr in m_udsVK.Rows)
            {
                dbfAusw001.appendBlank();
                dbfAusw001.Put("ARTIKELNR", Convert.ToString(dr["ArtikelNr"]));
                dbfAusw001.Put("IARTNR", Convert.ToString(dr["IArtNr"]));
                dbfAusw001.Put("GROESSE", Convert.ToString(dr["Groessenindex"]));
                dbfAusw001.Put("GROESSETXT", Convert.ToString(dr["Groesse"]));
                // Datum is parsed back from its dd.MM.yyyy text. Year, month and day are also
                // written separately, padded to 4, 2 and 2 digits.
                dbfAusw001.Put("JAHR", String.Format("{0:D04}", Convert.ToDateTime(dr["Datum"]).Year));
                dbfAusw001.Put("MONAT", String.Format("{0:D02}", Convert.ToDateTime(dr["Datum"]).Month));
                dbfAusw001.Put("TAG", String.Format("{0:D02}", Convert.ToDateTime(dr["Datum"]).Day));
                dbfAusw001.PutDatum("DATUM", Convert.ToDateTime(dr["Datum"]));
                dbfAusw001.Put("ZEIT", Convert.ToString(dr["Zeit"]));
                dbfAusw001.Put("KASSE", Convert.ToString(dr["Kasse"]));
                dbfAusw001.Put("FILIALE", Convert.ToString(dr["Filiale"]));
                // These cells may never have been set by the loader when the source value was
                // blank.
                dbfAusw001.Put("ALT_FIL1", Convert.ToString(dr["AlternativFiliale1"]));
                dbfAusw001.Put("ALT_FIL2", Convert.ToString(dr["AlternativFiliale2"]));
                dbfAusw001.Put("BELEGNR", Convert.ToInt32(dr["Nummer"]));
                dbfAusw001.Put("BELEGPOS", Convert.ToInt32(dr["BelegPos"]));
                dbfAusw001.Put("FEHLER", Convert.ToInt32(dr["FehlerNr"]));
                dbfAusw001.Put("FEHLERTEXT", Convert.ToString(dr["FehlerText"]));
                dbfAusw001.Put("ANZ_BUCH", Convert.ToInt32(dr["AnzahlBuchungen"]));
                dbfAusw001.Put("LIEFNR", Convert.ToString(dr["LiefNr"]));
                dbfAusw001.Put("LIEFNAME", Convert.ToString(dr["LiefName"]));
                dbfAusw001.Put("PERSNR", Convert.ToString(dr["PersNr"]));
                dbfAusw001.Put("PERSNAME", Convert.ToString(dr["PersName"]));
                dbfAusw001.Put("KUNDNR", Convert.ToString(dr["KundNr"]));
                dbfAusw001.Put("KUNDNAME", Convert.ToString(dr["KundName"]));
                dbfAusw001.Put("VKist", Convert.ToDouble(dr["Preis"]));
                dbfAusw001.Put("VKsoll", Convert.ToDouble(dr["PreisSoll"]));
                dbfAusw001.Put("VKaktiv", Convert.ToDouble(dr["PreisAktiv"]));
            }
            // Closed and disposed before the report runs, so the report reads a complete file.
            dbfAusw001.close();
            dbfAusw001.Dispose();

            string strReport;
            string strDrucker;
            string strLandscapeStr;
            bool bSofort;
            // Cancelling leaves the filled file in the temp directory and prints nothing.
            HisGui.Drucken.frmDruckOptionen dlg = new HisGui.Drucken.frmDruckOptionen("FehlerprotokollUmsatz");
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                strReport = dlg.Report;
                strDrucker = dlg.Drucker;
                strLandscapeStr = dlg.Seitenausrichtung;
                bSofort = dlg.Sofortdruck;
            }
            else
                return;
            // bSofort is passed negated. The title text is the same as the print preview's header.
            MiroRo.Drucken.AI_DruckBasis.druckeListe("FehlerprotokollUmsatz", strReport, strDrucker, strLandscapeStr,
                                            pathTempDir, !bSofort, "Fehlerliste vom " + DateTime.Now.ToShortDateString(), "", "", "", "", "", true);
        }

        /// <summary>
        /// Deletes the selected records, but only those that are not booked. Booked rows stay in
        /// the grid without a message. Only rows whose record was actually deleted are removed from
        /// m_udsVK, and the tab caption is then updated with the new count.
        /// </summary>
        private void btnLoescheVK_Auswahl_Click(object sender, EventArgs e)
        {
            List<string> listIDs;
            List<string> listIDsGeloescht = new List<string>();
            string strInfo;

            StreamWriter swProtSpeicher = null;

            // This overload fills a list of ID strings instead of a joined string.
            if (ZeilenWaehlen(this.ugVK, "ID", out listIDs))
            {
                // Cancel at the confirmation leaves the form enabled and untouched.
                if (System.Windows.Forms.MessageBox.Show(DBCode.DBGetText(117, 7, 66), "", System.Windows.Forms.MessageBoxButtons.OKCancel) == DialogResult.Cancel)
                    return;

                this.Enabled = false;

                try
                {
                    // Without m_bSalamander, deletions are appended to one log file per day, named
                    // with yyyyMMdd, under the XChange\Protokolle\zzz folder of the
                    // DBCode.GetDBF() directory. With m_bSalamander, nothing is logged.
                    if (!m_bSalamander)
                        swProtSpeicher = new System.IO.StreamWriter(DBCode.GetDBF()+"\\XChange\\Protokolle\\zzz\\protokoll "+DateTime.Now.ToString("yyyyMMdd")+".txt", true);

                    using (AI_KasseVerkauf KasseVerkauf = new AI_KasseVerkauf())
                    {
                        foreach (string strID in listIDs)
                        {
                            // An ID whose record fails to load is skipped.
                            if (KasseVerkauf.load(strID))
                            {
                                bool bGebucht = KasseVerkauf.getGebucht();
                                if (!bGebucht)
                                {
                                    // The record's description is taken before loesche, so the log
                                    // line can still describe the record afterwards.
                                    strInfo = KasseVerkauf.VerkaufInfos("00");

                                    // Only IDs whose delete reported success are collected. The
                                    // grid cleanup below removes exactly those rows.
                                    if (KasseVerkauf.loesche())
                                    {
                                        listIDsGeloescht.Add(strID);
                                        if (swProtSpeicher != null)
                                            swProtSpeicher.WriteLine(DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + " Ungebuchter Verkauf aus Fehlerprotokoll gelöscht:\r\n" + new string(' ', 20) + strInfo);
                                    }
                                }
                            }
                        }
                    }

                    if (listIDsGeloescht.Count > 0)
                    {
                        this.m_udsVK.SuspendBindingNotifications();
                        // Runs backwards so that RemoveAt does not shift the indexes of rows still
                        // to be checked.
                        for (int i = (this.m_udsVK.Rows.Count - 1); i >= 0; i--)
                        {
                            UltraDataRow dr = this.m_udsVK.Rows[i];
                            // Contains compares the boxed cell value with each string through
                            // Equals, so it only matches when the ID cell holds a string.
                            if (((IEnumerable<object>)listIDsGeloescht).Contains(dr["ID"]))
                            {
                                this.m_udsVK.Rows.RemoveAt(i);
                            }
                        }
                        this.m_udsVK.ResumeBindingNotifications();
                    }
                }
                catch (Exception ex)
                {
                    System.Windows.Forms.MessageBox.Show(ex.ToString());
                }
                finally
                {
                    // Closed and disposed in finally, so the file is released even when a delete
                    // throws.
                    if (swProtSpeicher != null)
                    {
                        swProtSpeicher.Close();
                        swProtSpeicher.Dispose();
                    }
                    // The caption is rebuilt from its base text. The row count is added in
                    // brackets only when rows remain.
                    this.TabControl1.TabPages["tabVerkauf"].Text = DBCode.DBGetText(117, 7, 2);
                    if (this.m_udsVK.Rows.Count > 0)
                        this.TabControl1.TabPages["tabVerkauf"].Text += string.Format(" ({0})", this.m_udsVK.Rows.Count);
                    this.Enabled = true;
                    this.BringToFront();
                }
            }
        }

        private void btnBearbeiteVK_Click(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Joins the ID of every grid row with strTrenner, for example "A,B" for two rows, and
        /// reports which kinds of rows occur. A return flagged as a complaint counts as a
        /// complaint, any other return as a return, and anything else as a sale. It returns false
        /// for an empty grid or on any exception, such as a cell that does not unbox to bool;
        /// strIDs may then hold a partial list.
        /// </summary>
        private bool ZeilenAlle_VK(ref bool bHatVerkauf, ref bool bHatRuecknahme, ref bool bHatReklamation, string strTrenner,
                out string strIDs)
        {
            strIDs = null;
            bHatVerkauf = false;
            bHatRuecknahme = false;
            bHatReklamation = false;
            // Always works on ugVK; the local only shortens the calls.
            UltraGrid ugLager = ugVK;
            string strDecryptIDField = "ID";

            if (ugLager.Rows.Count >= 1)
            {
                try
                {
                    foreach (Infragistics.Win.UltraWinGrid.UltraGridRow dataRow in ugLager.Rows)
                    {
                        // null marks that no ID has been added yet, so no separator comes before
                        // the first one.
                        if (strIDs == null)
                            strIDs = dataRow.Cells[strDecryptIDField].Value.ToString();
                        else
                            strIDs = strIDs + strTrenner + dataRow.Cells[strDecryptIDField].Value.ToString();
                        if ((bool)dataRow.Cells["Ruecknahme"].Value)
                        {
                            if ((bool)dataRow.Cells["Reklamation"].Value)
                                bHatReklamation = true;
                            else
                                bHatRuecknahme = true;
                        }
                        else
                            bHatVerkauf = true;
                    }
                }
                catch
                {
                    return false;
                }
            }
            else
                return false;

            return true;
        }

        /// <summary>
        /// Same as ZeilenAlle_VK, but over ugVK.Selected.Rows, in the order that collection yields
        /// them. It returns false when no row is selected.
        /// </summary>
        private bool ZeilenWaehlen_VK(ref bool bHatVerkauf, ref bool bHatRuecknahme, ref bool bHatReklamation, string strTrenner,
                                     out string strIDs)
        {
            strIDs = null;
            bHatVerkauf = false;
            bHatRuecknahme = false;
            bHatReklamation = false;
            UltraGrid ugLager = ugVK;
            string strDecryptIDField = "ID";

            if (ugLager.Selected.Rows.Count >= 1)
            {
                try
                {
                    foreach (Infragistics.Win.UltraWinGrid.UltraGridRow dataRow in ugLager.Selected.Rows)
                    {
                        if (strIDs == null)
                            strIDs = dataRow.Cells[strDecryptIDField].Value.ToString();
                        else
                            strIDs = strIDs + strTrenner + dataRow.Cells[strDecryptIDField].Value.ToString();
                        if ((bool)dataRow.Cells["Ruecknahme"].Value)
                        {
                            if ((bool)dataRow.Cells["Reklamation"].Value)
                                bHatReklamation = true;
                            else
                                bHatRuecknahme = true;
                        }
                        else
                            bHatVerkauf = true;
                    }
                }
                catch
                {
                    return false;
                }
            }
            else
                return false;

            return true;
        }
        #endregion
    }
}
