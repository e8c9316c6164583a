/*
 * Refreshes, books, deletes and prints stock transfer records shown in the ugWV grid, whose rows
 * live in the UltraDataSource m_udsWV. Booking collects the IDs of the chosen rows as a
 * comma-joined string and holds an optional SQL block around the work. With m_bSalamander it books
 * directly through Misc.bucheWVIMPKAS; otherwise it asks for options and runs a batch form with a
 * built command line. In every case it then reloads those rows through
 * aktualisiereWarenverschiebung and reloads the form data. Printing turns booked records into two
 * dBASE temp tables in the print temp directory, which a report then reads; the form field
 * m_Artikel is created lazily while rows are refreshed and disposed after printing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinDataSource;
using Infragistics.Win.UltraWinEditors;
using TaldeVik;
using MiroRo.BackOffice;

namespace HisGui.BackOffice
{
    public partial class frmHISBackOfficeTool : HISForm.AI_Form
    {
        #region Warenverschiebung

        /// <summary>
        /// Only rows whose ID is in listIDs are overwritten with freshly loaded data; rows not
        /// listed, or whose record fails to load, keep their old values. wait may be null, in which
        /// case no progress is shown.
        /// </summary>
        private void aktualisiereWarenverschiebung(ref HISForm.Tools.AI_WaitForm wait, List<string> listIDs, ref UltraDataSource udsWV)
        {
            string strMandant;
            string strIArtNr;
            int iGroessenindex;
            string strArtikelNr;
            string strGroesse;
            string strReplace;
            string strColorBez;
            string strPersonalNr;
            string strPersonalname;
            string strLiefName;
            string strTime;
            string strActionTime;

            // One AI_KasseWV is reused for every row, and each load replaces its contents; it is
            // disposed only after the loop.
            MiroRo.BackOffice.AI_KasseWV kasseWV = new MiroRo.BackOffice.AI_KasseWV();

            if (wait != null)
            {
                wait.reset();
                wait.MeldText = DBCode.DBGetText(117, 7, 16); // Liste wird erstellt...
                // The range runs from 1 to the row count plus one and starts at 1, so one step per
                // row ends exactly at the maximum; with 10 rows it runs from 1 to 11 in ten steps.
                wait.setRange(1, udsWV.Rows.Count + 1, 1);
                wait.m_ProgressBar.Value = 1;
            }

            // Binding notifications stay off while cells are written, so bound controls are not
            // updated once per cell; the matching resume after the loop must not be skipped.
            udsWV.SuspendBindingNotifications();

            foreach (UltraDataRow o in udsWV.Rows)
            {
                if (wait != null)
                {
                    wait.stepIt();
                    wait.BringToFront();
                }
                // IDs are compared as plain strings with List.Contains, so the grid value and the
                // list entry must have exactly the same text; the search is linear for each row.
                string strUmlagerungID = o["ID"].ToString();

                if (listIDs.Contains(strUmlagerungID))
                {
                    if (kasseWV.load(strUmlagerungID))
                    {
                        // Mandant ermitteln (Artikel kann bei großen Mandanten unter Umständen nicht gefunden werden) 
                        string strID = kasseWV.getFilialNr();
                        strMandant = string.Empty;

                        // The branch object is disposed right after its Mandant is read; the
                        // Mandant is only needed as an argument for the article size lookup below.
                        using (MiroRo.Basisdaten.AI_Filiale o1 = MiroRo.Basisdaten.AI_Filiale.getObject(strID))
                        {
                            strMandant = o1.getMandant();
                        }


                        // These raw article values are passed by ref into ArtikelDatenFuerGrid
                        // below, so the values written to the grid may differ from the record's.
                        strIArtNr = kasseWV.getIArtNr();
                        iGroessenindex = kasseWV.getGroessenindex();
                        strArtikelNr = kasseWV.getArtikelNr();
                        strGroesse = kasseWV.getGroessentext();

                        strColorBez = string.Empty;
                        strLiefName = string.Empty;

                        strPersonalNr = kasseWV.getPersonalNr();
                        strPersonalname = holePersonalName(strPersonalNr);

                        // The article object lives on the form and is shared across rows and
                        // calls; druckeLieferscheine disposes it and sets it to null, so the next
                        // refresh creates a new one here.
                        if (m_Artikel == null)
                        {
                            m_Artikel = new MiroRo.Artikel.AI_Artikel();
                        }

                        // getArtikelGroesse returns a string that ArtikelDatenFuerGrid turns back
                        // into article number, size, colour text and supplier name through its ref
                        // parameters; colour and supplier start empty so a row shows empty text
                        // when nothing is filled in.
                        strReplace = MiroRo.BackOffice.Misc.getArtikelGroesse(ref m_Artikel, strIArtNr, iGroessenindex, strArtikelNr, strGroesse, m_bSalamander, strMandant, m_iLenArtikelNr);
                        ArtikelDatenFuerGrid(strReplace, ref strIArtNr, ref iGroessenindex, ref strArtikelNr, ref strGroesse, ref strColorBez, ref strLiefName);

                        o["ID"] = kasseWV.getID();
                        o["Art"] = kasseWV.getArt();
                        o["VonFiliale"] = kasseWV.getVonFilialNr();
                        o["AnFiliale"] = kasseWV.getAnFilialNr();
                        o["Nummer"] = kasseWV.getNummer();
                        o["Kasse"] = kasseWV.getKasse();

                        string strDate = kasseWV.getDatum();
                        // The stored date is cut by position: characters 6-7, 4-5 and 0-3 become
                        // day, month and year, so a YYYYMMDD value is shown as DD.MM.YYYY; a value
                        // shorter than eight characters makes Substring throw.
                        string strDatum = string.Format("{0}.{1}.{2}", strDate.Substring(6, 2), strDate.Substring(4, 2), strDate.Substring(0, 4));
                        o["Datum"] = strDatum;
                        strTime = kasseWV.getZeit();
                        // The stored time is cut into three two-character parts, HHMMSS becoming
                        // HH:MM:SS; it needs at least six characters or Substring throws.
                        strActionTime = string.Format("{0}:{1}:{2}", strTime.Substring(0, 2), strTime.Substring(2, 2), strTime.Substring(4, 2));
                        o["Zeit"] = strActionTime;

                        o["IArtNr"] = strIArtNr;
                        o["Groessenindex"] = iGroessenindex;
                        o["ArtikelNr"] = strArtikelNr;
                        o["Groesse"] = strGroesse;
                        o["Menge"] = kasseWV.getMenge();
                        o["FehlerNr"] = kasseWV.getFehlerNr();

                        if (kasseWV.getGebucht() == false)
                        {
                            o["FehlerText"] = kasseWV.FehlerCodeToString("");
                        }
                        else
                        {
                            o["FehlerText"] = kasseWV.FehlerCodeToString("");
                        }

                        o["AnzahlBuchungen"] = kasseWV.getAnzahlBuchungen();
                        o["Gebucht"] = kasseWV.getGebucht();
                        o["PersNr"] = strPersonalNr;
                        o["PersName"] = strPersonalname;
                        o["LiefName"] = strLiefName;
                    }
                }
            }

            kasseWV.Dispose();

            udsWV.ResumeBindingNotifications();
        }

        /// <summary>
        /// The article number is read from the active grid row, and QUABETRA is started only when
        /// AktiveZeileWaehlen reports success.
        /// </summary>
        private void btnArtikelWV_Click(object sender, EventArgs e)
        {
            string strIArtnrPos;

            if (AktiveZeileWaehlen(ugWV, "IArtNr", out strIArtnrPos) == true)
            {
                starteQUABETRA(strIArtnrPos);
            }
        }

        /// <summary>
        /// When checkBlock returns false, the booking of every row is bracketed by start and end
        /// entries in the MDE protocol; the end entry is written even if the user cancels the
        /// options dialog inside bucheWV.
        /// </summary>
        private void btnBucheWV_Alle_Click(object sender, EventArgs e)
        {
            if (checkBlock() == false)
            {
                schreibeProtokollMDE(m_strFiliale, DateTime.Now, "Buchung WV (Alle) - Start");
                bucheWV(true);
                schreibeProtokollMDE(m_strFiliale, DateTime.Now, "Buchung WV (Alle) - Ende");
            }
        }

        /// <summary>
        /// Same as booking all rows, but only the rows selected in the grid are booked.
        /// </summary>
        private void btnBucheWV_Auswahl_Click(object sender, EventArgs e)
        {
            if (checkBlock() == false)
            {
                schreibeProtokollMDE(m_strFiliale, DateTime.Now, "Buchung WV (Auswahl) - Start");
                bucheWV(false);
                schreibeProtokollMDE(m_strFiliale, DateTime.Now, "Buchung WV (Auswahl) - Ende");
            }
        }

        /// <summary>
        /// bAlle chooses all grid rows or only the selected ones; the IDs travel as one
        /// comma-separated string to the booking and to the refresh afterwards.
        /// </summary>
        private void bucheWV(bool bAlle)
        {
            string strIDs;
            bool bReady;
            bool bSchnittstelleMDE = false;
            bool bSchnittstelleStandard = false;
            DateTime dtStart = DateTime.Now;

            // In m_bSalamander mode the generic helpers only join the ID column; the WV-specific
            // helpers also set the two interface flags, which are passed on to the options dialog.
            if (m_bSalamander)
            {
                if (bAlle)
                {
                    bReady = ZeilenAlle(ugWV, "ID", ",", out strIDs);
                }
                else
                {
                    bReady = ZeilenWaehlen(ugWV, "ID", ",", out strIDs);
                }
            }
            else
            {
                if (bAlle)
                {
                    bReady = ZeilenAlle_WV(ref bSchnittstelleMDE, ref bSchnittstelleStandard, ",", out strIDs);
                }
                else
                {
                    bReady = ZeilenWaehlen_WV(ref bSchnittstelleMDE, ref bSchnittstelleStandard, ",", out strIDs);
                }
            }

            if (bReady == true)
            {
                // The form stays disabled for the whole booking and is enabled again only in the
                // finally block.
                base.Enabled = false;

                try
                {
                    // The SQL block is taken only when m_bSQLBlock is set and is released in
                    // finally under the same condition, so it is released even after an exception.
                    if (m_bSQLBlock == true)
                    {
                        Misc.SQLBlockON(ref m_fsSQLBlock, m_strArbeitsplatzNr);
                    }

                    if (m_bSalamander)
                    {
                        // The joined string is split back on commas, so no ID may itself contain a
                        // comma.
                        List<string> list = strIDs.Split(',').ToList<string>();
                        Misc.bucheWVIMPKAS(false, list, DBCode.GetUSER() + m_strIniDatei, true, true, null, null);
                    }
                    else
                    {
                        // If the dialog is not confirmed with OK nothing is booked, but the
                        // finally block still refreshes the rows and reloads the form data.
                        frmVerbuchungOptionenWV opt = new frmVerbuchungOptionenWV(DBCode.GetUSER() + "HISXChangeMaster.ini", false, bSchnittstelleMDE, bSchnittstelleStandard);
                        if (opt.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                        {
                            // Each option adds a leading space and KEY=1 or KEY=0, so the result
                            // is a space-separated list; with all options off it reads "
                            // UMLAGERUNGOHNEBESTANDBUCHEN=0 ... TAGEBEACHTEN=0
                            // BUCHUNGSANZAHLHOCHSETZEN=0".
                            string strParameterBatch = "";
                            if (opt.UmlagerungOhneBestandBuchen)
                            {
                                strParameterBatch += " UMLAGERUNGOHNEBESTANDBUCHEN=1";
                            }
                            else
                            {
                                strParameterBatch += " UMLAGERUNGOHNEBESTANDBUCHEN=0";
                            }

                            if (opt.BestaetigungAnnahmeAnforderungOhneBestandBuchen)
                            {
                                strParameterBatch += " BESTAETIGUNGANNAHMEANFORDERUNGOHNEBESTANDBUCHEN=1";
                            }
                            else
                            {
                                strParameterBatch += " BESTAETIGUNGANNAHMEANFORDERUNGOHNEBESTANDBUCHEN=0";
                            }

                            if (opt.BestaetigungAnnahmeUmlagerungOhneBestandBuchen)
                            {
                                strParameterBatch += " BESTAETIGUNGANNAHMEUMLAGERUNGOHNEBESTANDBUCHEN=1";
                            }
                            else
                            {
                                strParameterBatch += " BESTAETIGUNGANNAHMEUMLAGERUNGOHNEBESTANDBUCHEN=0";
                            }

                            if (opt.MonatsabschlussBeachten)
                            {
                                strParameterBatch += " MONATSABSCHLUSSBEACHTEN=1";
                            }
                            else
                            {
                                strParameterBatch += " MONATSABSCHLUSSBEACHTEN=0";
                            }

                            if (opt.BuchungsgrenzeBeachten)
                            {
                                strParameterBatch += " BUCHUNGSGRENZEBEACHTEN=1";
                            }
                            else
                            {
                                strParameterBatch += " BUCHUNGSGRENZEBEACHTEN=0";
                            }

                            if (opt.TageBeachten)
                            {
                                strParameterBatch += " TAGEBEACHTEN=1";
                            }
                            else
                            {
                                strParameterBatch += " TAGEBEACHTEN=0";
                            }

                            // This parameter is always sent as 0 and does not come from the
                            // dialog.
                            strParameterBatch += " BUCHUNGSANZAHLHOCHSETZEN=0";

                            // The batch form gets one argument string, /BUCHEWVFEHLER INI=<ini
                            // path> <options> IDS=<comma list>, and is shown modally, so the
                            // refresh below starts only after it closes.
                            frmBatchModus f = new frmBatchModus(true, new string[] { string.Format(@"/BUCHEWVFEHLER INI={0} {1} IDS={2}", DBCode.GetUSER() + "HISXChangeMaster.ini", strParameterBatch, strIDs) });
                            f.setzeWarteSekundenEnde(2);
                            f.ShowDialog();
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Any error is shown with its full text, and execution continues into the
                    // finally block.
                    System.Windows.Forms.MessageBox.Show(ex.ToString());
                }
                finally
                {
                    if (m_bSQLBlock == true)
                    {
                        MiroRo.BackOffice.Misc.SQLBlockOFF(ref m_fsSQLBlock, m_strArbeitsplatzNr);
                    }

                    // A separate wait form is used only for the refresh and is closed and disposed
                    // right after it.
                    HISForm.Tools.AI_WaitForm wait = new HISForm.Tools.AI_WaitForm("", 100, 1);
                    wait.Show();
                    // Liste nachladen, da sich UMLDATEN geändert haben kann
                    aktualisiereWarenverschiebung(ref wait, strIDs.Split(',').ToList<string>(), ref m_udsWV);
                    wait.Close();
                    wait.Dispose();

                    // Both branches of the booking end here, so the rest of the form shows current
                    // data before it is enabled again.
                    ladeDaten(m_BackOfficeFilter, false, false, false, false, m_bTabProtokolle);   // Bestände in CS ggf. geändert
                    base.Enabled = true;
                    base.BringToFront();

                    if (m_bSalamander)
                    {
                        // dtStart is taken before the IDs are collected, so every protocol entry
                        // written during this booking lies after it.
                        sucheProtokoll(dtStart, MiroRo.BackOffice.Misc.BackOfficeProtokollTyp.VerbuchungKasseWV);
                    }
                }
            }
        }

        /// <summary>
        /// Only records that load and are still unbooked are deleted; booked records among the
        /// selection are left alone without a message.
        /// </summary>
        private void btnLoescheWV_Auswahl_Click(object sender, EventArgs e)
        {
            List<string> listIDs;

            List<string> pListID_geloescht = new List<string>();

            if (ZeilenWaehlen(ugWV, "ID", out listIDs) == true)
            {
                base.Enabled = false;

                try
                {
                    // One AI_KasseWV is reused for each ID and is disposed by the using block even
                    // if a delete throws.
                    using (MiroRo.BackOffice.AI_KasseWV o = new MiroRo.BackOffice.AI_KasseWV())
                    {
                        foreach (string strUmlagerungID in listIDs)
                        {
                            if ((o.load(strUmlagerungID) == true) && (o.getGebucht() == false))
                            {
                                if (m_bSalamander)
                                {
                                    // In m_bSalamander mode the protocol line is written before
                                    // the delete, so it appears whether or not the delete
                                    // succeeds.
                                    DBCode.Write_Prot(string.Format("HISBackOfficeTool: loesche ungebuchte WV: Filiale: {0} KontrollNr: {1} LaufNr: {2}", o.getFilialNr(), o.getNummer(), o.getLaufNummer()));
                                }
                                if (o.loesche() == true)
                                {
                                    // Only IDs whose delete returns true are collected, so grid
                                    // rows of failed deletes remain visible.
                                    pListID_geloescht.Add(strUmlagerungID);
                                }
                            }
                        }
                    }

                    if (pListID_geloescht.Count > 0)
                    {
                        m_udsWV.SuspendBindingNotifications();

                        // Walking backwards keeps the indexes of rows not yet visited valid;
                        // removing index 3 of five rows shifts only the rows after it, which have
                        // already been checked.
                        for (int i = m_udsWV.Rows.Count - 1; i >= 0; i--)
                        {
                            var o = m_udsWV.Rows[i];
                            if (pListID_geloescht.Contains(o["ID"] as string))
                            {
                                m_udsWV.Rows.RemoveAt(i);
                            }
                        }

                        m_udsWV.ResumeBindingNotifications();
                    }
                }
                catch (Exception ex)
                {
                    System.Windows.Forms.MessageBox.Show(ex.ToString());
                }
                finally
                {
                    // The tab caption is reset to its base text and the remaining row count
                    // appended only when rows remain, for example " (12)"; it runs in finally, so
                    // it is updated even after an error.
                    TabControl1.TabPages["tabWarenverschiebung"].Text = DBCode.DBGetText(117, 7, 4);
                    if (m_udsWV.Rows.Count > 0)
                    {
                        TabControl1.TabPages["tabWarenverschiebung"].Text += string.Format(" ({0})", m_udsWV.Rows.Count);
                    }
                    base.Enabled = true;
                    base.BringToFront();
                }
            }
        }

        

        private void btnBearbeiteWV_Click(object sender, EventArgs e)
        {
        }

        #endregion

        #region Lieferscheine

        /// <summary>
        /// Passing null makes druckeLieferscheine ask for a filter first; the form is disabled
        /// while printing and enabled again in finally.
        /// </summary>
        private void btnDruckeLieferscheine_Click(object sender, EventArgs e)
        {
            base.Enabled = false;

            try
            {
                druckeLieferscheine(null);
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString());
            }
            finally
            {
                base.Enabled = true;
                base.BringToFront();
            }
        }

        /// <summary>
        /// Every selected row must be booked and have Art "AU"; the first row that fails shows a
        /// message and cancels the whole print. Any exception during the check, such as a Gebucht
        /// cell that is not a bool, also cancels it without a message.
        /// </summary>
        private void btnDruckeLieferscheineAuswahl_Click(object sender, EventArgs e)
        {
            bool bReady = true;
            List<string> lst_IDs = new List<string>();

            SelectedRowsCollection selRows = ugWV.Selected.Rows;
            if (selRows.Count >= 1)
            {
                try
                {
                    foreach (UltraGridRow row in selRows)
                    {
                        // check, ob Lieferscheine für Warenverschiebung nicht ausgewählt werden
                        if ((bool)row.Cells["Gebucht"].Value && row.Cells["Art"].Value.ToString() == "AU")
                        {
                            lst_IDs.Add(row.Cells["ID"].Value.ToString());
                        }
                        else
                        {
                            System.Windows.Forms.MessageBox.Show(DBCode.DBGetText(117, 7, 42), DBCode.DBGetText(117, 2, 68), MessageBoxButtons.OK);
                            bReady = false;
                            break;
                        }
                    }
                }
                catch
                {
                    bReady = false;
                }
            }
            else
            {
                bReady = false;
            }

            if (bReady == true)
            {
                base.Enabled = false;

                try
                {
                    druckeLieferscheine(lst_IDs);
                }
                catch (Exception ex)
                {
                    System.Windows.Forms.MessageBox.Show(ex.ToString());
                }
                finally
                {
                    base.Enabled = true;
                    base.BringToFront();
                }
            }
        }

        /// <summary>
        /// With a null list a filter dialog chooses the records, preset to booked records with the
        /// booking date filter and the branches of the current form filter. Cancelling leaves the
        /// list null, and nothing is printed.
        /// </summary>
        private void druckeLieferscheine(List<string> listIDs)
        {
            HISForm.Tools.AI_WaitForm wait = new HISForm.Tools.AI_WaitForm("", 100, 1);

            // Wenn listIDs == null => Filterdialog aufrufen!
            if (listIDs == null)
            {
                AI_BackOfficeFilter filter = new AI_BackOfficeFilter();
                filter.m_bStatusUngebucht = false;
                filter.m_bStatusGebucht = true;
                // Branch selection is switched on only when the current filter holds at least one
                // branch, and those branches are copied rather than shared.
                filter.m_bFilialauswahl = (m_BackOfficeFilter.m_listFilialen.Count > 0);
                foreach (string strFilial in m_BackOfficeFilter.m_listFilialen)
                {
                    filter.m_listFilialen.Add(strFilial);
                }
                filter.m_bBuchungDatum = true;
                filter.m_bWV_Eingang = false;

                // The filter is passed by ref, so the settings chosen in the dialog are the ones
                // used to load the IDs.
                using (frmBackOfficeFilter o = new frmBackOfficeFilter(ref filter, m_HISBackOfficeToolSettings.Filialmodus(), false))
                {
                    if (o.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    {
                        wait.Show();

                        // Aktive Warenverschiebungen laden
                        ladeWarenverschiebung(ref wait, filter, out listIDs);
                        wait.Hide();
                    }
                    else
                    {
                        listIDs = null;
                    }
                }
            }

            // An empty list is treated like a cancelled dialog, so a filter that finds nothing
            // prints nothing.
            if ((listIDs != null) && (listIDs.Count > 0))
            {
                wait.Show();

                // Informationen ermitteln und in Temporaere Datei schreiben
                DBDatei TEMPDATEI_WV;
                DBDatei TEMPDATEI_ARTIKEL;
                string strTempDir;
                // The tables are filled and closed only when both temp files were created.
                if (erzeugeTempDateienLieferscheinWV(out TEMPDATEI_WV, out TEMPDATEI_ARTIKEL, out strTempDir) == true)
                {
                    fuelleTempDateienLieferscheinWV(ref wait, listIDs, ref TEMPDATEI_WV, ref TEMPDATEI_ARTIKEL);
                    // The temp tables are closed before druckeListe reads the temp directory.
                    schliesseTempDateienLieferscheinWV(ref TEMPDATEI_WV, ref TEMPDATEI_ARTIKEL);
                }

                // Lieferscheine drucken
                MiroRo.Drucken.AI_DruckBasis.druckeListe("BackOfficeLieferscheinWV40", strTempDir);

                // The wait form is closed only when something was printed, but it is disposed in
                // every case.
                wait.Close();
            }
            wait.Dispose();

            // The shared article object is released after printing; aktualisiereWarenverschiebung
            // creates a new one when it next needs it.
            if (m_Artikel != null)
            {
                m_Artikel.Dispose();
                m_Artikel = null;
            }
        }


        /// <summary>
        /// Builds the field layouts of two dBASE tables, creates AUSW201.dbf for the transfers and
        /// AUSW001.dbf for the article data in the print temp directory, and gives each an NTX
        /// index. Returns true only when both files were created; the out parameters are assigned
        /// in every case.
        /// </summary>
        private bool erzeugeTempDateienLieferscheinWV(out DBDatei TEMPDATEI_WV, out DBDatei TEMPDATEI_ARTIKEL, out string strTempDir)
        {
            // The branch number columns take their width from FILIALEN.NUMMER and the article
            // columns from the ARTIKEL table, so the temp tables match the live column widths.
            int iLenFilialen = TaldeVik.DBCode.DBGetFeldLen("FILIALEN", "NUMMER");
            int iMaxGroesse = MiroRo.Misc.AI_Einstellungen.MaxGroesse;

            // Temporaere Datei mit Artikelinformation
            DBDatei TMPDBArt = new TaldeVik.DBDatei("ARTIKEL");
            // The ARTIKEL table object above is used only to read column widths for both layouts.
            FIELD4INFONet[] fieldinfo = new FIELD4INFONet[]
            {
                new FIELD4INFONet("FILIALE",    'C', System.Convert.ToUInt16(3), 0, 0),
                new FIELD4INFONet("VONFILIALE", 'C', System.Convert.ToUInt16(iLenFilialen), 0, 0),
                new FIELD4INFONet("ANFILIALE",  'C', System.Convert.ToUInt16(iLenFilialen), 0, 0),
                new FIELD4INFONet("IARTNR",     'C', System.Convert.ToUInt16(6), 0, 0),
                new FIELD4INFONet("ARTIKEL_NR", 'C', System.Convert.ToUInt16(TMPDBArt.GetFeldLen("ARTIKEL_NR")), 0, 0),
                new FIELD4INFONet("NUMMER", 'C', System.Convert.ToUInt16(10), 0, 0),
                new FIELD4INFONet("VONFILK", 'C', System.Convert.ToUInt16(15), 0, 0),
                new FIELD4INFONet("ANFILK", 'C', System.Convert.ToUInt16(15), 0, 0),
                new FIELD4INFONet("BGRSUMME",   'N', System.Convert.ToUInt16(4), 0, 0)
            };
            // One numeric column BGR0..BGRn is added per size index; the loop bound is inclusive,
            // so iMaxGroesse 3 turns the 9 fixed fields into 13.
            int l = fieldinfo.Length;
            Array.Resize(ref fieldinfo, l + iMaxGroesse + 1);
            for (int i = 0; i <= iMaxGroesse; i++)
            {
                fieldinfo[l + i] = new FIELD4INFONet(string.Format("BGR{0}", i), 'N', System.Convert.ToUInt16(4), 0, 0);
            }

            // Some widths depend on form settings: LAGERORT is 20 or 10 characters by
            // m_bLagerortErweitert, and WARTEXT is 80 or 35 by m_bFedas.
            FIELD4INFONet[] fieldinfo_ARTIKEL = new FIELD4INFONet[]
            {
                new FIELD4INFONet("IARTNR",     'C', System.Convert.ToUInt16(6), 0, 0),
                new FIELD4INFONet("ARTIKEL_NR", 'C', System.Convert.ToUInt16(TMPDBArt.GetFeldLen("ARTIKEL_NR")), 0, 0),
                new FIELD4INFONet("FABARTNR",   'C', System.Convert.ToUInt16(TMPDBArt.GetFeldLen("LIEF_NR")), 0, 0),
                new FIELD4INFONet("GRUNDART",   'C', System.Convert.ToUInt16(TMPDBArt.GetFeldLen("GRUNDART")), 0, 0),
                new FIELD4INFONet("ZUSATZ",     'C', System.Convert.ToUInt16(TMPDBArt.GetFeldLen("ZUS_TEXT")), 0, 0),
                new FIELD4INFONet("BEZEICH",    'C', System.Convert.ToUInt16(TMPDBArt.GetFeldLen("BEZEICH")), 0, 0),
                new FIELD4INFONet("FARBE",      'N', System.Convert.ToUInt16(TMPDBArt.GetFeldLen("FARBE")), 0, 0),
                new FIELD4INFONet("FARBTEXT",   'C', System.Convert.ToUInt16(40), 0, 0),
                new FIELD4INFONet("FARBZUS",    'C', System.Convert.ToUInt16(40), 0, 0),
                new FIELD4INFONet("FORM",       'N', System.Convert.ToUInt16(TMPDBArt.GetFeldLen("FORM")), 0, 0),
                new FIELD4INFONet("FORMTEXT",   'C', System.Convert.ToUInt16(40), 0, 0),
                new FIELD4INFONet("FORMZUS",    'C', System.Convert.ToUInt16(40), 0, 0),
                new FIELD4INFONet("MATERIAL",   'N', System.Convert.ToUInt16(TMPDBArt.GetFeldLen("MATERIAL")), 0, 0),
                new FIELD4INFONet("MATTEXT",    'C', System.Convert.ToUInt16(40), 0, 0),
                new FIELD4INFONet("MATZUS",     'C', System.Convert.ToUInt16(40), 0, 0),
                new FIELD4INFONet("WEITE",      'N', System.Convert.ToUInt16(TMPDBArt.GetFeldLen("WEITE")), 0, 0),
                new FIELD4INFONet("WEITTEXT",   'C', System.Convert.ToUInt16(40), 0, 0),
                new FIELD4INFONet("LIEFNAME",   'C', System.Convert.ToUInt16(TaldeVik.DBCode.DBGetFeldLen("LIEFERER", "NAME1")), 0, 0),
                new FIELD4INFONet("LIEFNR",     'N', System.Convert.ToUInt16(TMPDBArt.GetFeldLen("LIEFERANT")), 0, 0),
                new FIELD4INFONet("LIEFZUS",    'C', System.Convert.ToUInt16(TaldeVik.DBCode.DBGetFeldLen("LIEFERER", "ZUSATZ")), 0, 0),
                new FIELD4INFONet("KATNR",      'C', System.Convert.ToUInt16(TMPDBArt.GetFeldLen("KAT_NR")), 0, 0),
                new FIELD4INFONet("SIGNAL1",    'C', System.Convert.ToUInt16(TMPDBArt.GetFeldLen("KENNNR")), 0, 0),
                new FIELD4INFONet("SIGNAL2",    'C', System.Convert.ToUInt16(TMPDBArt.GetFeldLen("SIGNAL1")), 0, 0),
                new FIELD4INFONet("SIGNAL3",    'C', System.Convert.ToUInt16(TMPDBArt.GetFeldLen("SIGNAL2")), 0, 0),
                new FIELD4INFONet("SIGNAL4",    'C', System.Convert.ToUInt16(TMPDBArt.GetFeldLen("SIGNAL3")), 0, 0),
                new FIELD4INFONet("SIGTXT1",    'C', System.Convert.ToUInt16(50), 0, 0),
                new FIELD4INFONet("SIGTXT2",    'C', System.Convert.ToUInt16(50), 0, 0),
                new FIELD4INFONet("SIGTXT3",    'C', System.Convert.ToUInt16(50), 0, 0),
                new FIELD4INFONet("SIGTXT4",    'C', System.Convert.ToUInt16(50), 0, 0),
                new FIELD4INFONet("LAGERORT",   'C', System.Convert.ToUInt16(m_bLagerortErweitert ? 20 : 10), 0, 0),
                new FIELD4INFONet("WARGRP",     'C', System.Convert.ToUInt16(m_iMaxStellenWarengruppen), 0, 0),
                new FIELD4INFONet("WARTEXT",    'C', System.Convert.ToUInt16(m_bFedas ? 80 : 35), 0, 0),
                new FIELD4INFONet("FEDTXTK",    'C', System.Convert.ToUInt16(35), 0, 0),
                new FIELD4INFONet("FEDTXTE",    'C', System.Convert.ToUInt16(35), 0, 0),
                new FIELD4INFONet("FEDTXTH",    'C', System.Convert.ToUInt16(35), 0, 0),
                new FIELD4INFONet("FEDTXTW",    'C', System.Convert.ToUInt16(35), 0, 0),
                new FIELD4INFONet("SAISON",     'C', System.Convert.ToUInt16(2), 0, 0),
                new FIELD4INFONet("SAISON_NO",  'N', System.Convert.ToUInt16(2), 0, 0),
                new FIELD4INFONet("SAISTXT",    'C', System.Convert.ToUInt16(40), 0, 0),
                new FIELD4INFONet("VERTCODE",   'N', System.Convert.ToUInt16(2), 0, 0),
                new FIELD4INFONet("GGANG",      'N', System.Convert.ToUInt16(3), 0, 0),
                new FIELD4INFONet("PREISKLASS", 'N', System.Convert.ToUInt16(2), 0, 0),
                new FIELD4INFONet("PREISKLTXT", 'C', System.Convert.ToUInt16(20), 0, 0)
            };
            l = fieldinfo_ARTIKEL.Length;
            // Two text columns per size index are interleaved after the 43 fixed fields: GRi at
            // 43+2i and GGDi at 44+2i; iMaxGroesse 2 places GR0 at 43 and GGD2 at 48, in 49
            // fields.
            Array.Resize(ref fieldinfo_ARTIKEL, l + 2 * (iMaxGroesse + 1));
            for (int i = 0; i <= iMaxGroesse; i++)
            {
                fieldinfo_ARTIKEL[l + 2 * i] = new FIELD4INFONet(string.Format("GR{0}", i), 'C', System.Convert.ToUInt16(4), 0, 0);
                fieldinfo_ARTIKEL[l + (2 * i + 1)] = new FIELD4INFONet(string.Format("GGD{0}", i), 'C', System.Convert.ToUInt16(6), 0, 0);
            }

            // Both table objects are created before either file, so callers get non-null objects
            // even when false is returned.
            strTempDir = MiroRo.Drucken.AI_DruckBasis.getTmpDir();
            TEMPDATEI_ARTIKEL = new DBDatei();
            TEMPDATEI_WV = new DBDatei();
            if (TEMPDATEI_WV.HISCreate(strTempDir + "AUSW201.dbf", fieldinfo, false) == DBCode.__r4success)
            {
                TEMPDATEI_WV.InitFelder();
                TEMPDATEI_WV.SetAutoAZ(false);
                // The index key joins branch, sending branch, receiving branch, article and
                // number, which orders the transfer records by these fields in that order.
                TEMPDATEI_WV.CreateIndex(strTempDir + "AUSW201.NTX", "FILIALE+VONFILIALE+ANFILIALE+IARTNR+NUMMER", false);
                TEMPDATEI_WV.select("AUSW201");

                // The article file is created only after the transfer file succeeded; if it fails,
                // false is returned although the transfer file already exists.
                if (TEMPDATEI_ARTIKEL.HISCreate(strTempDir + "AUSW001.dbf", fieldinfo_ARTIKEL, false) == DBCode.__r4success)
                {
                    TEMPDATEI_ARTIKEL.InitFelder();
                    TEMPDATEI_ARTIKEL.SetAutoAZ(false);
                    TEMPDATEI_ARTIKEL.CreateIndex(strTempDir + "AUSW001.NTX", "IARTNR", false);
                    TEMPDATEI_ARTIKEL.select("AUSW001");

                    return true;
                }
            }
            return false;
        }

        #endregion
    }
}
