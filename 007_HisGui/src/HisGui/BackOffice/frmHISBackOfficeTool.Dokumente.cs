/*
 * Builds delivery-note temp tables from movement records, collects movement IDs from the movement
 * grid, and fills the document, protocol and station-protocol lists from files under the exchange
 * folder below DBCode.GetDBF(). fuelleTempDateienLieferscheinWV expects both DBDatei temp files to
 * be open already and writes one row per article and one row per branch/article/movement key,
 * adding each quantity into a size column; schliesseTempDateienLieferscheinWV closes and disposes
 * both files afterwards. Each lade* method clears its UltraDataSource, suspends binding
 * notifications, adds one row per file and resumes notifications, even after the wait form is
 * cancelled. The protocol viewer handlers share m_strProtokolle_LetzterSuchText and
 * m_iProtokolle_LetzterSuchPos: a row activation or a new search resets the position, and
 * "continue search" goes on from it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows.Forms;

using TaldeVik;
using MiroRo.Basisdaten;
using MiroRo.BackOffice;
using MiroRo.Misc;

using HISForm;
using HISForm.Tools;
using Infragistics.Win;
using Infragistics.Win.UltraWinDataSource;
using Infragistics.Win.UltraWinGrid;

namespace HisGui.BackOffice
{
    public partial class frmHISBackOfficeTool : HISForm.AI_Form
    {
        #region LieferscheinWV:

        /// <summary>
        /// For each ID the record is loaded into one reused AI_KasseWV; IDs that fail to load are
        /// skipped. The article and size are resolved through getArtikelGroesse into m_Artikel; a
        /// found article gets one row in TEMPDATEI_ARTIKEL, and every loaded record updates one
        /// TEMPDATEI_WV row, so records with the same branch/article/movement key share that row
        /// and each adds its quantity to it.
        /// </summary>
        private void fuelleTempDateienLieferscheinWV(ref AI_WaitForm wait, List<string> listIDs, ref DBDatei TEMPDATEI_WV, ref DBDatei TEMPDATEI_ARTIKEL)
        {
            if (wait != null)
            {
                wait.reset();
                wait.MeldText = DBCode.DBGetText(117, 0007, 16);
                // The range runs from 1 to Count + 1 with the bar starting at 1, so one stepIt per
                // ID brings it to the end; with 3 IDs the range is 1..4 and three steps reach 4.
                wait.setRange(1, listIDs.Count + 1, 1);
                wait.m_ProgressBar.Value = 1;
            }

            string strMandant;
            AI_KasseWV obj_WV = new AI_KasseWV();
            foreach (string strID in listIDs)
            {
                if (wait != null)
                {
                    wait.stepIt();
                    wait.BringToFront();
                }

                if (obj_WV.load(strID))
                {
                    // The record's branch supplies the Mandant that getArtikelGroesse needs to
                    // resolve the article.
                    using (MiroRo.Basisdaten.AI_Filiale obj_Filiale = AI_Filiale.getObject(obj_WV.getFilialNr()))
                    {
                        strMandant = obj_Filiale.getMandant();
                    }

                    bool bArtikelGefunden = false;

                    string strIArtNr = obj_WV.getIArtNr();
                    int iGrIndex = obj_WV.getGroessenindex();
                    string strArtNr = obj_WV.getArtikelNr();
                    string strGgText = obj_WV.getGroessentext();

                    int iStartGr = 0;

                    // m_Artikel is a form field created on first use and reused across records and
                    // calls; it is passed by ref, so getArtikelGroesse may load it or replace it.
                    if (m_Artikel == null)
                    {
                        m_Artikel = new MiroRo.Artikel.AI_Artikel();
                    }

                    string strArtikelGroesse = MiroRo.BackOffice.Misc.getArtikelGroesse(ref m_Artikel, strIArtNr, iGrIndex, strArtNr, strGgText, m_bSalamander, strMandant, m_iLenArtikelNr);
                    // A match needs at least six characters, a valid m_Artikel and the first six
                    // characters equal to its IArtNr; the length test keeps Substring(0, 6) from
                    // throwing on a shorter result.
                    if (strArtikelGroesse.Length >= 6 && m_Artikel.istGueltig() && strArtikelGroesse.Substring(0, 6) == m_Artikel.getIArtNr())
                    {
                        bArtikelGefunden = true;
                        strIArtNr = m_Artikel.getIArtNr();
                        strArtNr = AI_Einstellungen.ArtikelMitMaske(m_Artikel.getArtikel_Nr());
                        // iStartGr holds the lowest size index of the article so that size indexes
                        // can be shifted to 1-based column numbers further down.
                        iStartGr = (int)m_Artikel.getGrVon();

                        // An 8-character result carries the size index in its last two characters,
                        // e.g. six IArtNr characters followed by "07" gives index 7; an index
                        // outside GrVon..GrBis, or a result of any other length, falls back to
                        // index 0.
                        if (strArtikelGroesse.Length == 8)
                        {
                            iGrIndex = System.Convert.ToInt32(strArtikelGroesse.Substring(6));
                            if (iGrIndex < m_Artikel.getGrVon() || iGrIndex > m_Artikel.getGrBis())
                            {
                                iGrIndex = 0;
                            }
                        }
                        else
                        {
                            iGrIndex = 0;
                        }
                    }
                    else
                    {
                        // Without a matching article the number is shown in parentheses,
                        // preferring IArtNr over the article number; iGrIndex becomes 0 and
                        // iStartGr stays 0, so the quantity goes to column BGR0.
                        bArtikelGefunden = false;
                        if (strIArtNr != String.Empty)
                        {
                            strArtNr = String.Format("({0})", strIArtNr);
                        }
                        else if (strArtNr != String.Empty)
                        {
                            strArtNr = String.Format("({0})", strArtNr);
                        }
                        iGrIndex = 0;
                    }

                    if (bArtikelGefunden)
                    {
                        // The seek on IArtNr keeps one row per article: a row is appended and
                        // filled only when the article is not yet in the temp file.
                        if (TEMPDATEI_ARTIKEL.HISSeek(strIArtNr) != DBCode.__r4success)
                        {
                            TEMPDATEI_ARTIKEL.NeuAppend();
                            TEMPDATEI_ARTIKEL.HISLock();

                            TEMPDATEI_ARTIKEL.Put("IARTNR", m_Artikel.getIArtNr());
                            TEMPDATEI_ARTIKEL.Put("ARTIKEL_NR", AI_Einstellungen.ArtikelMitMaske(m_Artikel.getArtikel_Nr()));

                            TEMPDATEI_ARTIKEL.Put("FABARTNR", m_Artikel.getLiefNr());
                            TEMPDATEI_ARTIKEL.Put("GRUNDART", m_Artikel.getGrundArt());
                            TEMPDATEI_ARTIKEL.Put("ZUSATZ", m_Artikel.getZusText());
                            TEMPDATEI_ARTIKEL.Put("BEZEICH", m_Artikel.getBezeich());
                            TEMPDATEI_ARTIKEL.Put("FARBE", m_Artikel.getFarbe());
                            TEMPDATEI_ARTIKEL.Put("FARBTEXT", m_Artikel.getFarbeBez());
                            TEMPDATEI_ARTIKEL.Put("FARBZUS", m_Artikel.getFarbTxt());
                            TEMPDATEI_ARTIKEL.Put("FORM", m_Artikel.getForm());
                            TEMPDATEI_ARTIKEL.Put("FORMTEXT", m_Artikel.getFormBez());
                            TEMPDATEI_ARTIKEL.Put("FORMZUS", m_Artikel.getFormTxt());
                            TEMPDATEI_ARTIKEL.Put("MATERIAL", m_Artikel.getMaterial());
                            TEMPDATEI_ARTIKEL.Put("MATTEXT", m_Artikel.getMaterialBez());
                            TEMPDATEI_ARTIKEL.Put("MATZUS", m_Artikel.getMaterialTxt());
                            TEMPDATEI_ARTIKEL.Put("WEITE", m_Artikel.getWeite());
                            TEMPDATEI_ARTIKEL.Put("WEITTEXT", m_Artikel.getWeiteBez());
                            TEMPDATEI_ARTIKEL.Put("LIEFNR", m_Artikel.getLieferant());

                            using (AI_Lieferant objLieferant = AI_Lieferant.getObject(m_Artikel.getLieferant()))
                            {
                                if (objLieferant.istGueltig())
                                {
                                    TEMPDATEI_ARTIKEL.Put("LIEFNAME", objLieferant.getName1());
                                }
                            }

                            TEMPDATEI_ARTIKEL.Put("KATNR", m_Artikel.getKatNr());
                            // The SIGNAL1..4 columns take KennNr and Signal1..3 in that order, and
                            // SIGTXT1..4 their descriptions in the same order.
                            TEMPDATEI_ARTIKEL.Put("SIGNAL1", m_Artikel.getKennNr());
                            TEMPDATEI_ARTIKEL.Put("SIGNAL2", m_Artikel.getSignal1());
                            TEMPDATEI_ARTIKEL.Put("SIGNAL3", m_Artikel.getSignal2());
                            TEMPDATEI_ARTIKEL.Put("SIGNAL4", m_Artikel.getSignal3());

                            TEMPDATEI_ARTIKEL.Put("SIGTXT1", m_Artikel.getKennNrBez());
                            TEMPDATEI_ARTIKEL.Put("SIGTXT2", m_Artikel.getSignal1Bez());
                            TEMPDATEI_ARTIKEL.Put("SIGTXT3", m_Artikel.getSignal2Bez());
                            TEMPDATEI_ARTIKEL.Put("SIGTXT4", m_Artikel.getSignal3Bez());

                            TEMPDATEI_ARTIKEL.Put("LAGERORT", m_Artikel.getLagerort());
                            TEMPDATEI_ARTIKEL.Put("WARGRP", m_Artikel.getWarGrp());
                            TEMPDATEI_ARTIKEL.Put("WARTEXT", m_Artikel.getWarGrpBez());

                            // The four FEDAS description columns are written only when m_bFedas is
                            // set; otherwise they stay as NeuAppend left them.
                            if (m_bFedas)
                            {
                                TEMPDATEI_ARTIKEL.Put("FEDTXTK", m_Artikel.getFedKatBez());
                                TEMPDATEI_ARTIKEL.Put("FEDTXTE", m_Artikel.getFedErlebBez());
                                TEMPDATEI_ARTIKEL.Put("FEDTXTH", m_Artikel.getFedHauptBez());
                                TEMPDATEI_ARTIKEL.Put("FEDTXTW", m_Artikel.getFedUnterBez());
                            }

                            TEMPDATEI_ARTIKEL.Put("SAISON", m_Artikel.getSaison());
                            TEMPDATEI_ARTIKEL.Put("SAISON_NO", m_Artikel.getSaison());
                            TEMPDATEI_ARTIKEL.Put("SAISTXT", m_Artikel.getSaisonBez());

                            TEMPDATEI_ARTIKEL.Put("GGANG", m_Artikel.getGroess());
                            TEMPDATEI_ARTIKEL.Put("PREISKLASS", m_Artikel.getPreisKlass());
                            TEMPDATEI_ARTIKEL.Put("PREISKLTXT", m_Artikel.getPreisKlassBez());

                            using (MiroRo.Basisdaten.AI_Groessen objGroessen = new AI_Groessen(m_Artikel.getGroess()))
                            {
                                // Each size from GrVon to GrBis goes to column i - iStartGr + 1,
                                // so GrVon 3 and GrBis 5 fill GR1, GR2 and GR3 with size text and
                                // GGD1..GGD3 with print text.
                                for (int i = (int)m_Artikel.getGrVon(); i <= m_Artikel.getGrBis(); i++)
                                {
                                    TEMPDATEI_ARTIKEL.Put(String.Format("GR{0}", i - iStartGr + 1), objGroessen.getGroesse(i).Trim());
                                    TEMPDATEI_ARTIKEL.Put(String.Format("GGD{0}", i - iStartGr + 1), objGroessen.getDruckText(i).Trim());
                                }
                            }

                            TEMPDATEI_ARTIKEL.unlock();
                        }
                    }

                    string strFiliale = obj_WV.getFilialNr();
                    string strVonFiliale = obj_WV.getVonFilialNr();
                    string strAnFiliale = obj_WV.getAnFilialNr();
                    string strBewegungsNr = obj_WV.getNummer();
                    // The key is built from fixed-width fields (3 + 3 + 3 + 6 + 10 characters) so
                    // that values cannot shift into each other; PadRight does not shorten longer
                    // values. A found row is only locked and reused, and the header fields are
                    // written only for a new row.
                    if (TEMPDATEI_WV.HISSeek(strFiliale.PadRight(3) + strVonFiliale.PadRight(3) + strAnFiliale.PadRight(3) + strIArtNr.PadRight(6) + strBewegungsNr.PadRight(10)) == DBCode.__r4success)
                    {
                        TEMPDATEI_WV.HISLock();
                    }
                    else
                    {
                        TEMPDATEI_WV.NeuAppend();
                        TEMPDATEI_WV.HISLock();

                        TEMPDATEI_WV.Put("FILIALE", strFiliale);
                        TEMPDATEI_WV.Put("VONFILIALE", strVonFiliale);
                        // The short names of the sending and receiving branch are written only
                        // when the branch object is valid; otherwise VONFILK or ANFILK stays
                        // unset.
                        using (MiroRo.Basisdaten.AI_Filiale objFiliale = AI_Filiale.getObject(strVonFiliale))
                        {
                            if (objFiliale.istGueltig())
                            {
                                TEMPDATEI_WV.Put("VONFILK", objFiliale.getKurz());
                            }
                        }

                        TEMPDATEI_WV.Put("ANFILIALE", strAnFiliale);
                        using (MiroRo.Basisdaten.AI_Filiale objFiliale = AI_Filiale.getObject(strAnFiliale))
                        {
                            if (objFiliale.istGueltig())
                            {
                                TEMPDATEI_WV.Put("ANFILK", objFiliale.getKurz());
                            }
                        }

                        TEMPDATEI_WV.Put("IARTNR", strIArtNr);
                        TEMPDATEI_WV.Put("ARTIKEL_NR", strArtNr);
                        TEMPDATEI_WV.Put("NUMMER", strBewegungsNr);
                        TEMPDATEI_WV.Put("ARTIKEL_NR", strArtNr);
                    }
                    // A size index is turned into a column number relative to the article's first
                    // size: GrVon 3 and index 5 give BGR3; index 0 always goes to BGR0.
                    if (iGrIndex > 0)
                    {
                        TEMPDATEI_WV.AddWert(String.Format("BGR{0}", iGrIndex - iStartGr + 1), obj_WV.getMenge());
                    }
                    else
                    {
                        TEMPDATEI_WV.AddWert(String.Format("BGR{0}", iGrIndex), obj_WV.getMenge());
                    }
                    // BGRSUMME receives every quantity, whichever size column it went to.
                    TEMPDATEI_WV.AddWert("BGRSUMME", obj_WV.getMenge());

                    TEMPDATEI_WV.unlock();
                }
            }

            obj_WV.Dispose();
        }

        /// <summary>
        /// Call after fuelleTempDateienLieferscheinWV once the temp data is no longer needed; each
        /// file is closed before it is disposed.
        /// </summary>
        private void schliesseTempDateienLieferscheinWV(ref DBDatei TEMPDATEI_WV, ref DBDatei TEMPDATEI_ARTIKEL)
        {
            TEMPDATEI_WV.close();
            TEMPDATEI_WV.Dispose();
            TEMPDATEI_ARTIKEL.close();
            TEMPDATEI_ARTIKEL.Dispose();
        }

        /// <summary>
        /// The "ID" cells of all rows in ugWV are joined with strTrenner, e.g. IDs 5 and 9 with ","
        /// give "5,9". Returns false with strIDs null on an empty grid, and false if a cell access
        /// throws, in which case strIDs may hold only part of the list. The flags are reset first
        /// and stay true once set.
        /// </summary>
        private bool ZeilenAlle_WV(ref bool bHatUmlagerung, ref bool bHatBestaetigungEingang, String strTrenner, out string strIDs)
        {
            strIDs = null;
            bHatUmlagerung = false;
            bHatBestaetigungEingang = false;

            String strID = "ID";
            RowsCollection AI_colGuiRows = ugWV.Rows;
            if (AI_colGuiRows.Count >= 1)
            {
                try
                {
                    foreach (UltraGridRow guiRow in AI_colGuiRows)
                    {
                        if (strIDs == null)
                        {
                            strIDs = guiRow.Cells[strID].Value.ToString();
                        }
                        else
                        {
                            strIDs = strIDs + strTrenner + guiRow.Cells[strID].Value.ToString();
                        }

                        // Relocation is flagged only while KassUml() is above zero and a row has
                        // type "AU" or "EI"; any row of type "BE" sets the confirmation flag.
                        if ((!bHatUmlagerung) && (AI_Einstellungen.KassUml() > 0))
                        {
                            if (guiRow.Cells["Art"].Value.ToString() == "AU" || guiRow.Cells["Art"].Value.ToString() == "EI")
                            {
                                bHatUmlagerung = true;
                            }
                        }

                        if ((!bHatBestaetigungEingang) && (guiRow.Cells["Art"].Value.ToString() == "BE"))
                        {
                            bHatBestaetigungEingang = true;
                        }
                    }
                    return true;
                }
                catch
                {
                    return false;
                }
            }
            return false;
        }

        /// <summary>
        /// Same as ZeilenAlle_WV but only over the selected rows of ugWV, in the order of the
        /// selection collection; no selection returns false.
        /// </summary>
        private bool ZeilenWaehlen_WV(ref bool bHatUmlagerung, ref bool bHatBestaetigungEingang, String strTrenner, out string strIDs)
        {
            strIDs = null;
            bHatUmlagerung = false;
            bHatBestaetigungEingang = false;

            String strID = "ID";
            SelectedRowsCollection AI_colGuiRows = ugWV.Selected.Rows;
            if (AI_colGuiRows.Count >= 1)
            {
                try
                {
                    foreach (UltraGridRow guiRow in AI_colGuiRows)
                    {
                        if (strIDs == null)
                        {
                            strIDs = guiRow.Cells[strID].Value.ToString();
                        }
                        else
                        {
                            strIDs = strIDs + strTrenner + guiRow.Cells[strID].Value.ToString();
                        }

                        if ((!bHatUmlagerung) && (AI_Einstellungen.KassUml() > 0))
                        {
                            if (guiRow.Cells["Art"].Value.ToString() == "AU" || guiRow.Cells["Art"].Value.ToString() == "EI")
                            {
                                bHatUmlagerung = true;
                            }
                        }

                        if ((!bHatBestaetigungEingang) && (guiRow.Cells["Art"].Value.ToString() == "BE"))
                        {
                            bHatBestaetigungEingang = true;
                        }
                    }
                    return true;
                }
                catch
                {
                    return false;
                }
            }
            return false;
        }

    #endregion
        #region Dokumente:

        /// <summary>
        /// Only in branch mode is a folder added (PDFOut below the exchange folder, then the
        /// current branch); in any other mode the list stays empty and the data source is only
        /// cleared. The rows are cleared before notifications are suspended.
        /// </summary>
        private void ladeDokumente(ref AI_WaitForm wait, ref UltraDataSource udsDokumente)
        {
            udsDokumente.Rows.Clear();
            udsDokumente.SuspendBindingNotifications();

            List<string> AI_colPfade = new List<string>();

            if (m_HISBackOfficeToolSettings.Filialmodus())
            {
                AI_colPfade.Add(DBCode.GetDBF() + @"XChange\PDFOut\" + m_strFiliale + @"\");
            }

            foreach (string strPfad in AI_colPfade)
            {
                if (Directory.Exists(strPfad))
                {
                    // All files at the top level of the folder are taken; subfolders are not
                    // searched.
                    string[] AI_colDateien = Directory.GetFiles(strPfad, "*", SearchOption.TopDirectoryOnly);

                    if (AI_colDateien.Length > 0)
                    {
                        if (wait != null)
                        {
                            wait.reset();
                            wait.MeldText = DBCode.DBGetText(117, 0007, 16);
                            wait.setRange(1, AI_colDateien.Length + 1, 1);
                            wait.m_ProgressBar.Value = 1;
                        }

                        foreach (string strDatei in AI_colDateien)
                        {
                            // A cancel stops the loop, but the rows added so far stay, and binding
                            // notifications are still resumed at the end.
                            if (wait != null && wait.Cancelled)
                            {
                                break;
                            }

                            string strDateiName = Path.GetFileName(strDatei);
                            wait.MeldText = strDateiName;
                            wait.stepIt();
                            if (wait != null)
                            {
                                wait.BringToFront();
                            }

                            // Thumbs.db is skipped in any letter case because the name is
                            // upper-cased before the compare.
                            if (String.Compare(strDateiName.ToUpper(), "THUMBS.DB") != 0)
                            {
                                UltraDataRow AI_Row = udsDokumente.Rows.Add();

                                AI_Row["Pfad"] = Path.GetFullPath(strDatei);
                                AI_Row["Dateiname"] = strDateiName;
                                AI_Row["Typ"] = Path.GetExtension(strDatei).ToUpper();

                                FileInfo fileInfo = new FileInfo(strDatei);
                                // If the creation time cannot be read, the Datum cell stays empty
                                // and the row is kept.
                                try
                                {
                                    AI_Row["Datum"] = fileInfo.CreationTime;
                                }
                                catch
                                {
                                }
                            }
                        }
                    }
                }
            }

            udsDokumente.ResumeBindingNotifications();
        }
        private void ugDokumente_AfterRowActivate(object sender, EventArgs e)
        {
        }


        /// <summary>
        /// Prints the files whose paths stand in the "Pfad" column of the selected document rows;
        /// nothing happens when no row is selected.
        /// </summary>
        private void btnDruckeDokumente_Auswahl_Click(object sender, EventArgs e)
        {
            List<string> AI_colPfade;
            if (ZeilenWaehlen(ugDokumente, "Pfad", out AI_colPfade))
            {
                druckeDateien(AI_colPfade, "");
            }
        }

        /// <summary>
        /// Opens the files of the selected document rows by their "Pfad" values.
        /// </summary>
        private void btnOeffneDokument_Auswahl_Click(object sender, EventArgs e)
        {
            List<string> AI_colPfade;
            if (ZeilenWaehlen(ugDokumente, "Pfad", out AI_colPfade))
            {
                oeffneDateien(AI_colPfade);
            }
        }

        private void btnErledigeDokumente_Auswahl_Click(object sender, EventArgs e)
        {
            List<string> AI_colPfade;
            if (ZeilenWaehlen(ugDokumente, "Pfad", out AI_colPfade))
            {
                // The browser view is set to a blank page before the selected files are processed,
                // then the list is reloaded.
                wbDokument.Navigate("about:blank");
                erledigeDateien(AI_colPfade, DateTime.Now);
                // This reload and the one for protocols differ only in which of the two last
                // ladeDaten flags is true.
                ladeDaten(m_BackOfficeFilter, false, false, false, true, false);
            }
        }

        #endregion



        #region Protokolle:

        /// <summary>
        /// With m_bSalamander set, the folders are: the Mandant/branch folder in branch mode; the
        /// "00" folder when the user holds as many Mandanten as AI_Mandant lists; otherwise one
        /// folder per user Mandant. Without it only *.txt files in the "zzz" folder are read, and
        /// all of them are listed.
        /// </summary>
        private void ladeProtokolle(ref AI_WaitForm wait, ref UltraDataSource udsProtokolle)
        {
            udsProtokolle.Rows.Clear();
            udsProtokolle.SuspendBindingNotifications();

            if (m_bSalamander)
            {
                List<string> AI_colPfade = new List<string>();

                if (m_HISBackOfficeToolSettings.Filialmodus())
                {
                    AI_colPfade.Add(DBCode.GetDBF() + @"XChange\Protokolle\" + this.m_strMandant + @"\" + this.m_strFiliale + @"\");
                }
                else if (m_bSalamander && m_vstrUserMandanten.Length == AI_Mandant.getObjList().Length)
                {
                    AI_colPfade.Add(DBCode.GetDBF() + @"XChange\Protokolle\00\");
                }
                else
                {
                    foreach (string strMandant in m_vstrUserMandanten)
                    {
                        AI_colPfade.Add(DBCode.GetDBF() + @"XChange\Protokolle\" + strMandant + @"\");
                    }
                }

                foreach (string strPfad in AI_colPfade)
                {
                    if (Directory.Exists(strPfad))
                    {
                        string[] AI_colDateien = Directory.GetFiles(strPfad, "*", SearchOption.TopDirectoryOnly);

                        if (AI_colDateien.Length > 0)
                        {
                            if (wait != null)
                            {
                                wait.reset();
                                wait.MeldText = DBCode.DBGetText(117, 0007, 16);
                                wait.setRange(1, AI_colDateien.Length + 1, 1);
                                wait.m_ProgressBar.Value = 1;
                            }

                            foreach (string strDatei in AI_colDateien)
                            {
                                if (wait != null && wait.Cancelled)
                                {
                                    break;
                                }

                                string strDateiName = Path.GetFileName(strDatei);
                                wait.MeldText = strDateiName;
                                wait.stepIt();
                                if (wait != null)
                                {
                                    wait.BringToFront();
                                }

                                MiroRo.BackOffice.Misc.BackOfficeProtokollTyp protokollTyp = MiroRo.BackOffice.Misc.BackOfficeProtokollTyp.UNBEKANNT;
                                try
                                {
                                    // The first four characters of the name are read as the
                                    // protocol type; a shorter name or non-digits throw inside the
                                    // try and leave UNBEKANNT.
                                    protokollTyp = (MiroRo.BackOffice.Misc.BackOfficeProtokollTyp)Convert.ToInt32(strDateiName.Substring(0, 4));
                                }
                                catch
                                {
                                }

                                // Outside branch mode every file is listed. In branch mode only
                                // the five relocation and order-status types are listed and every
                                // other file is deleted from disk, with delete errors ignored, so
                                // loading the list in branch mode changes the folder.
                                if (!m_HISBackOfficeToolSettings.Filialmodus()
                                    || protokollTyp == MiroRo.BackOffice.Misc.BackOfficeProtokollTyp.ListenubergabeUmlagerung
                                    || protokollTyp == MiroRo.BackOffice.Misc.BackOfficeProtokollTyp.AbholauftragUmlagerung
                                    || protokollTyp == MiroRo.BackOffice.Misc.BackOfficeProtokollTyp.BestaetigungUmlagerung
                                    || protokollTyp == MiroRo.BackOffice.Misc.BackOfficeProtokollTyp.AuftragAktualisierungUmlagerung
                                    || protokollTyp == MiroRo.BackOffice.Misc.BackOfficeProtokollTyp.AuftragStatus)
                                {
                                    UltraDataRow AI_Row = udsProtokolle.Rows.Add();

                                    AI_Row["Pfad"] = Path.GetFullPath(strDatei);
                                    AI_Row["Dateiname"] = strDateiName;
                                    // Typ starts as the file name and is replaced by the type
                                    // description only when the name passes the check below.
                                    AI_Row["Typ"] = strDateiName;

                                    // Names longer than 20 characters with "_" at index 4 carry
                                    // type number, description and a timestamp: year at 5..8,
                                    // month 9..10, day 11..12, then hour, minute and second at
                                    // 14..19; index 13 is not checked. Each part fails on its own,
                                    // leaving its cells empty.
                                    if (strDateiName.Length > 20 && strDateiName.Substring(4, 1) == "_" && strDateiName.Substring(4, 1) == "_" && strDateiName.Substring(4, 1) == "_")
                                    {
                                        try
                                        {
                                            AI_Row["TypNr"] = protokollTyp;
                                            AI_Row["Typ"] = MiroRo.BackOffice.Misc.BackOfficeProtokollTypBeschreibung(protokollTyp);
                                        }
                                        catch
                                        {
                                        }
                                        try
                                        {
                                            DateTime AI_Datum = new DateTime(Convert.ToInt32(strDateiName.Substring(5, 4)), Convert.ToInt32(strDateiName.Substring(9, 2)), Convert.ToInt32(strDateiName.Substring(11, 2))
                                                                                , Convert.ToInt32(strDateiName.Substring(14, 2)), Convert.ToInt32(strDateiName.Substring(16, 2)), Convert.ToInt32(strDateiName.Substring(18, 2)));
                                            AI_Row["Datum"] = AI_Datum;
                                        }
                                        catch
                                        {
                                        }
                                    }
                                }
                                else if (m_HISBackOfficeToolSettings.Filialmodus())
                                {
                                    try
                                    {
                                        File.Delete(strDatei);
                                    }
                                    catch
                                    {
                                    }
                                }
                            }
                        }
                    }
                }
            }
            else
            {
                string strPfad = DBCode.GetDBF() + @"XChange\Protokolle\zzz\";

                if (Directory.Exists(strPfad))
                {
                    string[] AI_colDateien = Directory.GetFiles(strPfad, "*.txt", SearchOption.TopDirectoryOnly);

                    if (AI_colDateien.Length > 0)
                    {
                        if (wait != null)
                        {
                            wait.reset();
                            wait.MeldText = DBCode.DBGetText(117, 0007, 16);
                            wait.setRange(1, AI_colDateien.Length + 1, 1);
                            wait.m_ProgressBar.Value = 1;
                        }

                        foreach (string strDatei in AI_colDateien)
                        {
                            if (wait != null && wait.Cancelled)
                            {
                                break;
                            }

                            string strDateiName = Path.GetFileName(strDatei);
                            wait.MeldText = strDateiName;
                            wait.stepIt();
                            if (wait != null)
                            {
                                wait.BringToFront();
                            }

                            UltraDataRow AI_Row = udsProtokolle.Rows.Add();

                            AI_Row["Pfad"] = Path.GetFullPath(strDatei);
                            AI_Row["Dateiname"] = strDateiName;
                            AI_Row["Typ"] = "Verbuchung HIS";

                            // Only names of exactly 22 characters with a space at index 9 give a
                            // date, read as year 10..13, month 14..15 and day 16..17; the time is
                            // not parsed.
                            if (strDateiName.Length == 22 && strDateiName.Substring(9, 1) == " ")
                            {
                                try
                                {
                                    DateTime AI_Datum = new DateTime(Convert.ToInt32(strDateiName.Substring(10, 4)), Convert.ToInt32(strDateiName.Substring(14, 2)), Convert.ToInt32(strDateiName.Substring(16, 2)));
                                    AI_Row["Datum"] = AI_Datum;
                                }
                                catch
                                {
                                }
                            }
                        }
                    }
                }
            }

            udsProtokolle.ResumeBindingNotifications();
        }

        /// <summary>
        /// Stops at the first row in grid order whose TypNr equals the type and whose Datum is
        /// strictly later than dtDatum; that row is activated, made the only selection, and the
        /// protocol tab is shown. Rows whose TypNr does not parse are skipped, errors converting
        /// Datum are swallowed and that row is skipped, and without a match the grid stays as it
        /// was.
        /// </summary>
        private void sucheProtokoll(DateTime dtDatum, MiroRo.BackOffice.Misc.BackOfficeProtokollTyp iProtokollTyp)
        {
            foreach (UltraGridRow row in ugProtokolle.Rows)
            {
                int iTmp;
                if (Int32.TryParse(row.Cells["TypNr"].Value.ToString(), out iTmp))
                {
                    try
                    {
                        if (iTmp == (int)iProtokollTyp && Convert.ToDateTime(row.Cells["Datum"].Value) > dtDatum)
                        {
                            ugProtokolle.ActiveRow = row;
                            ugProtokolle.Selected.Rows.Clear();
                            ugProtokolle.Selected.Rows.Add(row);
                            TabControl1.SelectedTab = tabProtokolle;
                            return;
                        }
                    }
                    catch
                    {
                    }
                }
            }
        }

        private void ugProtokolle_AfterRowActivate(object sender, EventArgs e)
        {
            // The whole file is read into the text box; a read error shows an empty text. The
            // search position goes back to 0 and "continue search" is hidden, so the next search
            // starts at the top of the new text.
            string strPfad = ugProtokolle.ActiveRow.Cells["Pfad"].Value.ToString();

            String strTxt;
            try
            {
                using (StreamReader sr = new StreamReader(strPfad))
                {
                    strTxt = sr.ReadToEnd();
                    sr.Close();
                }
            }
            catch
            {
                strTxt = "";
            }

            txtProtokoll.Text = strTxt;
            m_iProtokolle_LetzterSuchPos = 0;
            btnProtokollWeitersuchen.Visible = false;
        }

        private void btnDruckeProtokolle_Auswahl_Click(object sender, EventArgs e)
        {
            List<string> AI_colPfade;
            if (ZeilenWaehlen(ugProtokolle, "Pfad", out AI_colPfade))
            {
                druckeDateien(AI_colPfade, "");
            }
        }

        private void btnErledigeProtokolle_Auswahl_Click(object sender, EventArgs e)
        {
            List<string> AI_colPfade;
            if (ZeilenWaehlen(ugProtokolle, "Pfad", out AI_colPfade))
            {
                erledigeDateien(AI_colPfade, DateTime.Now);
                ladeDaten(m_BackOfficeFilter, false, false, false, false, true);
            }
        }

        private void btnProtokollGeheZuAnfang_Click(object sender, EventArgs e)
        {
            // Moves the caret to the start without a selection and scrolls it into view.
            txtProtokoll.SelectionStart = 0;
            txtProtokoll.SelectionLength = 0;
            txtProtokoll.ScrollToCaret();
            txtProtokoll.Focus();
        }

        private void btnProtokollGeheZuEnde_Click(object sender, EventArgs e)
        {
            // Moves the caret past the last character and scrolls to the end.
            txtProtokoll.SelectionStart = txtProtokoll.Text.Length;
            txtProtokoll.SelectionLength = 0;
            txtProtokoll.ScrollToCaret();
            txtProtokoll.Focus();
        }

        /// <summary>
        /// The text is split at CRLF, and iPos adds each line's length plus 2 until it reaches the
        /// first line that starts with "dd.MM.yyyy HH:mm:ss " and whose date, rearranged as
        /// yyyyMMdd, compares greater than the entered text; with a 3-character first line and a
        /// match on the second, iPos is 5, the start of the second line. Because the compare is
        /// strictly greater, lines with a date equal to the entered text are passed over.
        /// </summary>
        private void btnProtokollGeheZuDatum_Click(object sender, EventArgs e)
        {
            frmProtokollSucheText frmTmp = new frmProtokollSucheText();
            if (frmTmp.ShowDialog() == DialogResult.OK)
            {
                string strSuchText = frmTmp.SuchText;

                int iPos = 0;
                Regex AI_regexZeilenvorschub = new Regex("\r\n");
                String[] AI_Zeilen = AI_regexZeilenvorschub.Split(txtProtokoll.Text);
                foreach (String strZeile in AI_Zeilen)
                {
                    if (strZeile.Length >= 20)
                    {
                        if (strZeile.Substring(2, 1) == "." && strZeile.Substring(5, 1) == "." && strZeile.Substring(10, 1) == " " &&
                            strZeile.Substring(13, 1) == ":" && strZeile.Substring(16, 1) == ":" && strZeile.Substring(19, 1) == " " &&
                            String.Compare(strZeile.Substring(6, 4) + strZeile.Substring(3, 2) + strZeile.Substring(0, 2), strSuchText) > 0)
                        {
                            break;
                        }
                        iPos += strZeile.Length + 2;
                    }
                    else
                    {
                        iPos += strZeile.Length + 2;
                    }
                }

                // Without a match iPos counts 2 more than the text length, because the last line
                // has no CRLF after it, so it is clamped to the text length and the caret ends at
                // the end.
                txtProtokoll.SelectionStart = Math.Min(iPos, txtProtokoll.Text.Length);
                txtProtokoll.SelectionLength = 0;
                txtProtokoll.ScrollToCaret();
            }
            txtProtokoll.Focus();
        }

        private void btnProtokollSucheText_Click(object sender, EventArgs e)
        {
            frmProtokollSucheText frmTmp = new frmProtokollSucheText();
            if (frmTmp.ShowDialog() == DialogResult.OK)
            {
                // A new search always starts from offset 0, and a hit stores its offset as the
                // position for "continue search".
                m_strProtokolle_LetzterSuchText = frmTmp.SuchText;
                m_iProtokolle_LetzterSuchPos = 0;

                int iFundstelle = txtProtokoll.Text.IndexOf(m_strProtokolle_LetzterSuchText, m_iProtokolle_LetzterSuchPos);
                if (iFundstelle > -1)
                {
                    txtProtokoll.SelectionStart = iFundstelle;
                    txtProtokoll.SelectionLength = m_strProtokolle_LetzterSuchText.Length;
                    txtProtokoll.ScrollToCaret();
                    m_iProtokolle_LetzterSuchPos = iFundstelle;
                }
                else
                {
                    MessageBox.Show(DBCode.DBGetText(117, 0007, 53));
                }
            }
            // The button shows only for a non-empty search text and a position above 0, so a hit
            // at offset 0 leaves it hidden; after a cancelled dialog it reflects the previous
            // search.
            btnProtokollWeitersuchen.Visible = m_strProtokolle_LetzterSuchText != String.Empty && m_iProtokolle_LetzterSuchPos > 0;
            txtProtokoll.Focus();
        }

        private void btnProtokollWeitersuchen_Click(object sender, EventArgs e)
        {
            // Searching from the last hit plus one finds the next occurrence, not the same one
            // again.
            int iFundstelle = txtProtokoll.Text.IndexOf(m_strProtokolle_LetzterSuchText, m_iProtokolle_LetzterSuchPos + 1);
            if (iFundstelle > -1)
            {
                txtProtokoll.SelectionStart = iFundstelle;
                txtProtokoll.SelectionLength = m_strProtokolle_LetzterSuchText.Length;
                txtProtokoll.ScrollToCaret();
                m_iProtokolle_LetzterSuchPos = iFundstelle;
            }
            else if (MessageBox.Show(DBCode.DBGetText(117, 0007, 53) + " " + DBCode.DBGetText(117, 0007, 54), "", MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                iFundstelle = txtProtokoll.Text.IndexOf(m_strProtokolle_LetzterSuchText, 0);
                if (iFundstelle > -1)
                {
                    txtProtokoll.SelectionStart = iFundstelle;
                    txtProtokoll.SelectionLength = m_strProtokolle_LetzterSuchText.Length;
                    txtProtokoll.ScrollToCaret();
                    m_iProtokolle_LetzterSuchPos = iFundstelle;
                }
                else
                {
                    MessageBox.Show(DBCode.DBGetText(117, 0007, 53));
                }
            }
            btnProtokollWeitersuchen.Visible = m_strProtokolle_LetzterSuchText != String.Empty && m_iProtokolle_LetzterSuchPos > 0;
            txtProtokoll.Focus();
        }

        #endregion
        #region Stationsprotokolle:

        /// <summary>
        /// Lists the *.txt files in the Stationen folder; each row has Typ "Kasse" unless the name
        /// carries the station data checked below.
        /// </summary>
        private void ladeProtokolleKassen(ref AI_WaitForm wait, ref UltraDataSource udsProtokolleKassen)
        {
            udsProtokolleKassen.Rows.Clear();
            udsProtokolleKassen.SuspendBindingNotifications();

            string strPfad = DBCode.GetDBF() + @"XChange\Protokolle\Stationen\";
            if (Directory.Exists(strPfad))
            {
                string[] AI_colDateien = Directory.GetFiles(strPfad, "*.txt", SearchOption.TopDirectoryOnly);

                if (AI_colDateien.Length > 0)
                {
                    if (wait != null)
                    {
                        wait.reset();
                        wait.MeldText = DBCode.DBGetText(117, 0007, 16);
                        wait.setRange(1, AI_colDateien.Length + 1, 1);
                        wait.m_ProgressBar.Value = 1;
                    }

                    foreach (string strDatei in AI_colDateien)
                    {
                        if (wait != null && wait.Cancelled)
                        {
                            break;
                        }

                        string strDateiName = Path.GetFileName(strDatei);
                        wait.MeldText = strDateiName;
                        wait.stepIt();
                        if (wait != null)
                        {
                            wait.BringToFront();
                        }

                        UltraDataRow AI_Row = udsProtokolleKassen.Rows.Add();

                        AI_Row["Pfad"] = Path.GetFullPath(strDatei);
                        AI_Row["Dateiname"] = strDateiName;
                        AI_Row["Typ"] = "Kasse";

                        // A 33-character name with spaces at 9, 13 and 22 gives the station number
                        // from 10..12 for Typ, the date from 14..21 as yyyyMMdd and the time from
                        // 23..28 as HHmmss; a bad date leaves Datum empty but keeps the station in
                        // Typ.
                        if (strDateiName.Length == 33 && strDateiName.Substring(9, 1) == " " && strDateiName.Substring(13, 1) == " " && strDateiName.Substring(22, 1) == " ")
                        {
                            AI_Row["Typ"] = "Kasse " + strDateiName.Substring(10, 3);
                            try
                            {
                                DateTime AI_Datum = new DateTime(Convert.ToInt32(strDateiName.Substring(14, 4)), Convert.ToInt32(strDateiName.Substring(18, 2)), Convert.ToInt32(strDateiName.Substring(20, 2))
                                                                    , Convert.ToInt32(strDateiName.Substring(23, 2)), Convert.ToInt32(strDateiName.Substring(25, 2)), Convert.ToInt32(strDateiName.Substring(27, 2)));
                                AI_Row["Datum"] = AI_Datum;
                            }
                            catch
                            {
                            }
                        }
                    }
                }
            }

            udsProtokolleKassen.ResumeBindingNotifications();
        }

        private void ugProtokolleKassen_AfterRowActivate(object sender, EventArgs e)
        {
            // Shows the whole file of the active station row; read errors show an empty text, and
            // the protocol search state is not touched.
            string strPfad = ugProtokolleKassen.ActiveRow.Cells["Pfad"].Value.ToString();
            String strTxt;
            try
            {
                using (StreamReader sr = new StreamReader(strPfad))
                {
                    strTxt = sr.ReadToEnd();
                    sr.Close();
                }
            }
            catch
            {
                strTxt = "";
            }

            txtProtokollKassen.Text = strTxt;
        }

        #endregion
    }
}
