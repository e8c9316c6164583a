/*
 * Works out which articles of one iShop need to be exported again, and records export status on
 * their ISHOPART records. pruefeAufGeaenderteArtikel walks the shop's ISHOPART records, either in
 * index order or in the order kept in a JSON limit file. It runs a chain of GlobaleFunktionen
 * change checks against many related tables and fills an overall list plus optional master-data,
 * price and stock lists. SetzeFlagsISHOPART writes GESEXPORT, LASTEXPORT and related fields for
 * the articles held in the member list m_listBilderliste. Both methods compare against or store
 * the run start stamp m_strTimeStampStart_yyyyMMddHHmmss and read their switches from
 * m_Einstellungen.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.XPath;
using System.IO;
using System.Windows.Forms;
using System.Collections;
using System.Net.Mail;
using Microsoft.VisualBasic.FileIO;
using MiroRo.DrareFen;
using MiroRo.Basisdaten;
using Newtonsoft.Json;

namespace VelnoVan
{
    public partial class AI_IShopExport : MiroRo.AI_Modell
    {

        /// <summary>
        /// Walks every ISHOPART record of strIShopNr and writes status fields, showing its own
        /// progress window. Modes above 0 stamp only the articles in m_listBilderliste. Mode 0
        /// marks every record as exported and sets GESEXPOEXP according to membership in
        /// m_listBilderliste. With bResetBildExport, mode 0 also deletes the ISHOPFTP entry of each
        /// article that is not in that list.
        /// </summary>
        private bool SetzeFlagsISHOPART(string strIShopNr, int iAnzahlShopArtikelGesamt, int iUpdateModus)
        {
            // bResult is never set to false. A false return comes only from the early exits when
            // ISHOPART, or in mode 0 with bResetBildExport also ISHOPFTP, cannot be opened and
            // selected.
            bool bResult = true;
            TaldeVik.DBDatei _DBIPart = new TaldeVik.DBDatei("ISHOPART");
            TaldeVik.DBDatei _DBFTP = null;
            // The loop below seeks the shop number and then reads forward while ISHOPNR still
            // matches, so under index ISHOPAR2 the records of one shop must follow one another.
            if (!_DBIPart.isValid() || _DBIPart.select("ISHOPAR2") != TaldeVik.DBDatei.SUCCESS)
            { return false; }
            // SetAutoAZ stays off while the status fields are written and is switched back on
            // after the loop. pruefeAufGeaenderteArtikel runs its own ISHOPART handle the same
            // way, because its checks compare the record's GetAZ against the last check value.
            _DBIPart.SetAutoAZ(false);
            // ISHOPFTP is opened only under the same condition as the delete branch that uses it.
            // In every other case _DBFTP stays null.
            if (iUpdateModus == 0 && m_Einstellungen.bResetBildExport)
            {
                _DBFTP = new TaldeVik.DBDatei("ISHOPFTP");
                if (!_DBFTP.isValid() || _DBFTP.select("ISHOPFTP") != TaldeVik.DBDatei.SUCCESS)
                { return false; }
            }

            String strIArtNr;
            HISForm.Tools.AI_WaitForm _WaitForm = null;
            int iWaitStep = 1;
            int iWaitNext = 0;

            _WaitForm = new HISForm.Tools.AI_WaitForm(null, true, false);
            _WaitForm.StatusControlBox = true;
            _WaitForm.m_ProgressBar.Style = ProgressBarStyle.Continuous;
            _WaitForm.Show();
            // Only the window title depends on the mode. Mode 3 gets a fixed text and unknown
            // modes get a warning title, but both still run. Any mode above 0 takes the same
            // branch in the loop, so mode 3 behaves like mode 2 and only LASTEXPBES is written.
            switch (iUpdateModus)
	        {
                case 0:
                    _WaitForm.TitelText = String.Format("iShop-Export / {0}", TaldeVik.DBCode.DBGetText(114, 1, 4));
                    break;
                case 1:
                    _WaitForm.TitelText = String.Format("iShop-Export / {0}", TaldeVik.DBCode.DBGetText(114, 1, 3));
                    break;
                case 2:
                    _WaitForm.TitelText = String.Format("iShop-Export / {0}", TaldeVik.DBCode.DBGetText(114, 1, 11));
                    break;
                case 3:
                    _WaitForm.TitelText = String.Format("iShop-Export / {0}", "Komplett-Export (nur Bestand)");
                    break;
                default:
                    _WaitForm.TitelText = String.Format("iShop-Export / {0}", "Export-Modus UNBEKANNT");
                    break;
	        }
            String strInfoText = TaldeVik.DBCode.DBGetText(114, 1, 5, strIShopNr, DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
            // When GetSCHUH returns a path starting with two backslashes, that path is shown on a
            // second line of the info text.
            if (TaldeVik.DBCode.GetSCHUH().StartsWith(@"\\"))
            { strInfoText = String.Format("{0}\r\n{1}", strInfoText, TaldeVik.DBCode.GetSCHUH()); }
            _WaitForm.InfoText = strInfoText;
            _WaitForm.MeldText = "Setze Status-Felder (ISHOPART)";

            // A caller passing 0 gets the record count of the whole file, not just this shop, as
            // the progress range. For example, 1200 records give the range 0 to 1200. Math.Max
            // keeps the upper bound at least 1, so an empty file does not produce an empty range.
            if (iAnzahlShopArtikelGesamt == 0)
            { iAnzahlShopArtikelGesamt = _DBIPart.recCount(); }
            iWaitStep = GlobaleFunktionen.getWaitStep(iAnzahlShopArtikelGesamt);
            _WaitForm.setRange(0, Math.Max(iAnzahlShopArtikelGesamt, 1), iWaitStep);
            _WaitForm.Value = _WaitForm.Minimum;

            // The result of HISSeek is not checked. If nothing matches, the ISHOPNR comparison in
            // the loop condition ends the loop at once.
            _DBIPart.HISSeek(strIShopNr);
            while (_DBIPart.GetTrim("ISHOPNR") == strIShopNr && !_DBIPart.eof())
            {
                // WaitStepIt gets the form by ref together with the step width and the iWaitNext
                // counter, which it carries from call to call.
                GlobaleFunktionen.WaitStepIt(ref _WaitForm, iWaitStep, ref iWaitNext);

                // Deleted records are stepped over without being locked or changed.
                if (_DBIPart.deleted() || _DBIPart.GetTrim("ISHOPNR") != strIShopNr)
                { _DBIPart.HISSkip(); continue; }

                strIArtNr = _DBIPart.GetStr("IARTNR");
                if (iUpdateModus > 0)
                {
                    // Articles outside m_listBilderliste, and records whose HISLock fails, are
                    // left unchanged without any message. Only mode 1 also refreshes LASTEXPORT
                    // and LASTEXPAKT.
                    if (m_listBilderliste.Contains(strIArtNr) && _DBIPart.HISLock())
                    {
                        _DBIPart.Put("LASTEXPBES", m_strTimeStampStart_yyyyMMddHHmmss);
                        if (iUpdateModus == 1)
                        {
                            _DBIPart.Put("LASTEXPORT", m_strTimeStampStart_yyyyMMddHHmmss);
                            _DBIPart.Put("LASTEXPAKT", _DBIPart.GetBool("AKTIV"));
                        }
                        _DBIPart.unlock();
                    }
                }
                else if (_DBIPart.HISLock())
                {
                    // In mode 0 every lockable record gets GESEXPORT true, and GESEXAKTIV copies
                    // the current AKTIV flag. LASTEXPAKT likewise copies AKTIV, which fixes the
                    // active state at the time of export.
                    _DBIPart.Put("GESEXPORT", true);
                    _DBIPart.Put("GESEXAKTIV", _DBIPart.GetBool("AKTIV"));
                    if (m_listBilderliste.Contains(strIArtNr))
                    {
                        // Articles in m_listBilderliste get GESEXPOEXP true and both stamps set to
                        // the run start. The others get GESEXPOEXP false, and their LASTEXPORT and
                        // LASTEXPBES are left as they were.
                        _DBIPart.Put("GESEXPOEXP", true);
                        _DBIPart.Put("LASTEXPORT", m_strTimeStampStart_yyyyMMddHHmmss);
                        _DBIPart.Put("LASTEXPAKT", _DBIPart.GetBool("AKTIV"));
                        _DBIPart.Put("LASTEXPBES", m_strTimeStampStart_yyyyMMddHHmmss);
                    }
                    else
                    {
                        _DBIPart.Put("GESEXPOEXP", false);
                        // The ISHOPFTP key is the untrimmed article number followed directly by
                        // the shop number. The matching record is removed only if it can be
                        // locked.
                        if (m_Einstellungen.bResetBildExport && _DBFTP.HISSeek(strIArtNr + strIShopNr) == TaldeVik.DBCode.__r4success && _DBFTP.HISLock())
                        {
                            _DBFTP.LoeschSatz();
                            _DBFTP.unlock();
                        }
                    }
                    _DBIPart.unlock();
                }

                _DBIPart.HISSkip();
            }
            // The auto setting is restored only on this normal path. The early returns above leave
            // it as it was.
            _DBIPart.SetAutoAZ(true);

            // WaitForm wieder schliessen
            if (_WaitForm != null)
            {
                // Errors while closing or disposing the progress window are ignored, so the
                // cleanup of the files still runs.
                try
                {
                    _WaitForm.Close();
                    _WaitForm.Dispose();
                }
                catch {}
            }

            if (_DBIPart != null)
            {
                if (_DBIPart.isValid())
                {
                    _DBIPart.close();
                }
                _DBIPart.Dispose();
                _DBIPart = null;
            }

            // Closing uses the same condition as opening, so _DBFTP is touched here only when it
            // was created.
            if (iUpdateModus == 0 && m_Einstellungen.bResetBildExport && _DBFTP != null)
            {
                if (_DBFTP.isValid())
                {
                    _DBFTP.close();
                }
                _DBFTP.Dispose();
                _DBFTP = null;
            }

            return bResult;
        }

        /// <summary>
        /// Returns how many articles were marked as changed, and returns 0 as soon as any table
        /// fails to open. The ref lists are cleared first. Passing null for the master-data, price
        /// or stock list switches that list off, which also lets the loop move on after the first
        /// change found. iAnzahlShopArtikelMax above 0 turns on the JSON limit file and the article
        /// cap. iMinutenSucheMax above 0 sets a time limit. slistIArtNrRecno is changed in place.
        /// </summary>
        public int pruefeAufGeaenderteArtikel(string strIShopNr, int iUpdateModus, ref List<String> listUpdateArtikel, ref int iAnzahlShopArtikel, 
            ref List<String> listUpdateArtikel_Stammdaten, ref List<String> listUpdateArtikel_Preise, ref List<String> listUpdateArtikel_Bestand,
            ref HISForm.Tools.AI_WaitForm wait, int iAnzahlShopArtikelGesamt, int iAnzahlShopArtikelMax, int iMinutenSucheMax, SortedList<String, int> slistIArtNrRecno)
        {
            bool bIShopAktiv;                                               // Artikel in iShop aktiv
            bool bIShopExportiert;                                          // Artikel in iShop exportiert
            bool bIShopExportiertAktiv;                                     // Artikel in iShop exportiert und in iShop aktiv
            bool bIShopExportiertBesAktuell;                                // Artikel in iShop exportiert und Bestand bereits aktuell, z.B. Statusänderung
            String strIShopLastExportDate;                                  // letzter Exportzeitpunkt aus iShop
            bool bIShopLastExportDateAktiv;                                 // im iShop aktiv zum letzten Exportzeitpunkt
            String strIArtNr;                                               // IArtNr des gerade bearbeiteten iShop-Internetartikels
            String strLastExportCheckDatum;                                 // Date-Teil des LastExportCheck als Stichtag für die Aktualisierung von Artikeldaten usw.
            bool bArtikelAenderungFound;                                    // Änderung am Artikel
            SortedList<String, String> slistMandanten;                      // zugehörige Mandanten-IDs zu Filialen (Sortierung == gespeicherte AuslFI-Positionen)
            bool bVirtuellBestandVersand;                                   // Virtueller Bestand: Aktualisierung bei Versand aus beliebiger Filiale
            bool bVirtuellBestandVersandAnforderung;                        // Virtueller Bestand: Aktualisierung bei Anforderung + Versand aus beliebiger Filiale
            bool bVirtuellBestandKundenauswahl;                             // Virtueller Bestand: Aktualisierung bei Kundenauswahl in beliebiger Filiale
            bool bVirtuellBestandOnlineVerkauf;                             // Virtueller Bestand: Aktualisierung bei Online-Verkauf
            bool bVirtuellBestandOnlineWE;                                  // Virtueller Bestand: Aktualisierung bei Online-WE
            bool bVirtuellBestandOnlineWV;                                  // Virtueller Bestand: Aktualisierung bei Online-WV
            bool bVirtuellBestandAnforderungen;                             // Virtueller Bestand: Aktualisierung bei Anforderung, Auswahl, WV + WE in beliebiger Filiale
            bool bVirtuellBestandManuell;                                   // Virtueller Bestand: Aktualisierung bei manuellen Bestandsänderungen
            List<string> listBestandsFilialen = new List<string>();         // Filialen für einen bestimmten Artikel, in denen Artikelbestand liegen kann
            List<String> listIShopLieferFilialen;                           // iShop-spezifische Lieferfilialen
            TaldeVik.DBDatei _DBArtikel = new TaldeVik.DBDatei();
            TaldeVik.DBDatei _DBArtTxt2 = new TaldeVik.DBDatei();                 // HiGate zusätzliche Texteinichtungen / Verkaufstexte
            TaldeVik.DBDatei _DBManPrgr = new TaldeVik.DBDatei();                 // Manuelle Preisgruppen
            TaldeVik.DBDatei _DBPreisgrp = new TaldeVik.DBDatei();                 // Preisgruppen
            TaldeVik.DBDatei _DBArtDat = new TaldeVik.DBDatei();                  // Artikelbestände in Filialen
            TaldeVik.DBDatei _DBFilPreise = new TaldeVik.DBDatei();               // spezifische Filialpreise
            TaldeVik.DBDatei _DBAsinCode = new TaldeVik.DBDatei();                // Codes für TradeX bzw. amazon.de
            TaldeVik.DBDatei _DBIPart = new TaldeVik.DBDatei();                   // enthält Artikel in iShop
            TaldeVik.DBDatei _DBIPartTxt = new TaldeVik.DBDatei();                // enthält Texteinstellungen in iShop
            TaldeVik.DBDatei _DBIPFtp = new TaldeVik.DBDatei();                   // FTP-Bilderkennungen aus iShop
            TaldeVik.DBDatei _DBIShFil = new TaldeVik.DBDatei();                  // enthält iShop-spezifische Lieferfilialen in iShop
            TaldeVik.DBDatei _DBIShFil2 = new TaldeVik.DBDatei();                 // enthält Filialen eines iShop (aktiv: "1"==Schalterstellung A)
            TaldeVik.DBDatei _DBVerkTemp = new TaldeVik.DBDatei();                // Onlineverkäufe
            TaldeVik.DBDatei _DBWETemp = new TaldeVik.DBDatei();                  // Onlineanforderungen von anderen Filialen
            TaldeVik.DBDatei _DBWVTemp = new TaldeVik.DBDatei();                  // Onlineauslieferungen zu anderen Filialen
            TaldeVik.DBDatei _DBWVPos = new TaldeVik.DBDatei();                   // D-Versand: AuslFi-Filiale/Auftrag
            TaldeVik.DBDatei _DBLaufD = new TaldeVik.DBDatei();                   // Kundenauswahl vom iPad in beliebiger Filiale
            TaldeVik.DBDatei _DBVSPBest = new TaldeVik.DBDatei();                 // Versendete Bestellungen
            TaldeVik.DBDatei _DBBlockBst = null;                               // Bestandsblockaden
            TaldeVik.DBDatei _DBArtLagr = null;                                // iHotline - Lagerortabfrage
            List<UpdateLimitInfo> listUpdateLimitInfos = null;              // UpdateLimitInfos, falls eingesetzt (iAnzahlShopArtikelMax geg.)
            // The name of the limit file depends on the mode and the shop, so stock-only runs and
            // other runs keep separate progress. For shop "12" in mode 2 it is GetUSER() followed
            // by HISSHOP_UpdateLimitBestand_12.json.
            String strExportLimitFile = String.Format(@"{0}HISSHOP_UpdateLimit{1}_{2}.json", TaldeVik.DBCode.GetUSER(), (iUpdateModus == 2 ? "Bestand" : ""), strIShopNr);
            int iSearchIndex;
            uint ui_LastExportCheck_Azw;
            uint ui_Stichtag_Azw;
            uint uLastExportCheckTest;
            DateTime dtExportLimit;
            String strIShopFiliale;                                         // Artikelwirtschaft zugeordnete Filiale im iShop
            String strIShopMandant;                                         // Mandant zur Filiale im iShop
            List<String> listBestand;                                       // retournierte Bestandsfilialen, in denen der gesuchte Artikel vorkommt
            SortedList<String, String> listPreisAktionRabatt;               // retournierte Filialen, die Promotion-Preise zu einer bestimmten Uhrzeit haben
            SortedList<String, String> listPreisAktionPreis;                // retournierte Filialen, die Promotion-Rabatte zu einer bestimmten Uhrzeit haben
            List<String> listPreisAktionGruppe;                             // retournierte Preisgruppen mit abgelaufenen Aktionen (seit dem letztem Exportes)

            // Exportlimit aus JSON-Datei holen, falls vorhanden
            if (iAnzahlShopArtikelMax > 0 && File.Exists(strExportLimitFile))
            {
                // Content that cannot be parsed is ignored. listUpdateLimitInfos then stays null
                // and is replaced with an empty list below.
                using (StreamReader r = new StreamReader(strExportLimitFile, Encoding.UTF8))
                {
                    try
                    {
                        listUpdateLimitInfos = JsonConvert.DeserializeObject<List<UpdateLimitInfo>>(r.ReadToEnd());
                    }
                    catch (Exception) {}
                    finally { r.Close(); }
                }
            }
            if (listUpdateLimitInfos == null)
            {
                listUpdateLimitInfos = new List<UpdateLimitInfo>();
            }
            iSearchIndex = -1;
            // Reconciles the saved list with the record numbers passed in. Example: the file holds
            // A and B, and slistIArtNrRecno holds B→57 and C→80. A is dropped, B gets RecNo 57 and
            // B is removed from the map. C is then appended as a new entry with RecNo 80. Going
            // backwards keeps RemoveAt(i) from shifting entries that have not yet been visited.
            if (iAnzahlShopArtikelMax > 0 && slistIArtNrRecno != null)
            {
                for (int i = listUpdateLimitInfos.Count - 1; i >= 0; i--)
                {
                    if (slistIArtNrRecno.ContainsKey(listUpdateLimitInfos[i].IArtNr))
                    {
                        listUpdateLimitInfos[i].RecNo = slistIArtNrRecno[listUpdateLimitInfos[i].IArtNr];
                        slistIArtNrRecno.Remove(listUpdateLimitInfos[i].IArtNr);
                    }
                    else
                    {
                        listUpdateLimitInfos.RemoveAt(i);
                    }
                }
                foreach (KeyValuePair<String, int> item in slistIArtNrRecno)
                {
                    listUpdateLimitInfos.Add(new UpdateLimitInfo(item.Key, item.Value));
                }
                // The order set by UpdateLimitInfoComparer becomes the visiting order. Setting
                // iSearchIndex to 0 switches the main loop from the ISHOPART scan to walking this
                // list.
                IComparer<UpdateLimitInfo> myComparer = new UpdateLimitInfoComparer();
                listUpdateLimitInfos.Sort(myComparer);
                iSearchIndex = 0;
            }

            // Vorbereitungen
            listUpdateArtikel.Clear();
            // Each optional list is cleared only if it was supplied. The matching flag records
            // whether that category should be filled.
            bool bListUpdateArtikel_Stammdaten = (listUpdateArtikel_Stammdaten != null);
            if (bListUpdateArtikel_Stammdaten)
            {
                listUpdateArtikel_Stammdaten.Clear();
            }
            bool bListUpdateArtikel_Preise = (listUpdateArtikel_Preise != null);
            if (bListUpdateArtikel_Preise)
            {
                listUpdateArtikel_Preise.Clear();
            }
            bool bListUpdateArtikel_Bestand = (listUpdateArtikel_Bestand != null);
            if (bListUpdateArtikel_Bestand)
            {
                listUpdateArtikel_Bestand.Clear();
            }
            strIArtNr = "";
            ui_LastExportCheck_Azw = 0;
            ui_Stichtag_Azw = 0;
            // The threshold lies 300 below the AZ value of the run start. In list mode it is used
            // to skip entries that have no saved LastExportCheck but whose ISHOPART record has a
            // higher AZ.
            uLastExportCheckTest = GlobaleFunktionen.GetAZWert(m_strTimeStampStart_yyyyMMddHHmmss) - 300;
            dtExportLimit = DateTime.MaxValue;
            strIShopFiliale = "";
            strIShopMandant = "";
            listIShopLieferFilialen = new List<String>();
            listBestand = new List<String>();
            listPreisAktionRabatt = new SortedList<String, String>();
            listPreisAktionPreis = new SortedList<String, String>();
            listPreisAktionGruppe = new List<String>();
            // In mode 2, a non-empty strUpdateTimeStampBestand sets the cutoff. Otherwise
            // strUpdateTimeStamp is used. In scan mode this cutoff is the comparison value for
            // every article.
            if (iUpdateModus == 2 && m_Einstellungen.strUpdateTimeStampBestand != String.Empty)
            {
                ui_Stichtag_Azw = GlobaleFunktionen.GetAZWert(m_Einstellungen.strUpdateTimeStampBestand);
            }
            else
            {
                ui_Stichtag_Azw = GlobaleFunktionen.GetAZWert(m_Einstellungen.strUpdateTimeStamp);
            }
            ui_LastExportCheck_Azw = ui_Stichtag_Azw;
            // The search limit counts from m_dtTimeStampStart, not from the time this method
            // starts. A value of 0 leaves the limit at DateTime.MaxValue.
            if (iMinutenSucheMax > 0)
            {
                dtExportLimit = m_dtTimeStampStart.AddMinutes(iMinutenSucheMax);
            }

            // iShop-Standardinformationen abholen
            {
                // Convert.ToInt32 throws on text that is not a number, so the shop number and the
                // shop's branch must both be numeric here.
                AI_DrareFen _IShop = AI_DrareFen.getObject(Convert.ToInt32(strIShopNr));
                strIShopFiliale = _IShop.getFiliale();
            }
            {
                AI_Filiale _Filiale = AI_Filiale.getObject(Convert.ToInt32(strIShopFiliale));
                strIShopMandant = _Filiale.getMandant();
            }
            slistMandanten = new SortedList<String, String>();
            // The shop's own branch always comes first in slistMandanten and maps to its client.
            // The price check further down uses every entry in this list.
            slistMandanten.Add(strIShopFiliale, strIShopMandant);
            // ggf. zusätzliche Mandanten für besondere iShop-Funktionen (VK-Preise je Mandant)
            if (m_Einstellungen.strAusgabeVKPreiseFuerShop.Length > 0)
            {
                // Each listed shop number is padded on the left to the width of the ISHOPNR field
                // before the seek. With a width of 3, "7" becomes "  7". The width is read from
                // whichever record is current after the select.
                string[] arrAusgabeShop = m_Einstellungen.strAusgabeVKPreiseFuerShop.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                using (TaldeVik.DBDatei _DBISHOP = new TaldeVik.DBDatei("ISHOP"))
                {
                    if (_DBISHOP.isValid() && _DBISHOP.select("ISHOP") == TaldeVik.DBCode.__r4success)
                    {
                        int iLenght = _DBISHOP.GetStr("ISHOPNR").Length;
                        foreach (String strIShopPreisFilialen in arrAusgabeShop)
                        {
                            if (_DBISHOP.HISSeek(strIShopPreisFilialen.PadLeft(iLenght)) == TaldeVik.DBDatei.SUCCESS)
                            {
                                String strIShopFPreis = _DBISHOP.GetTrim("FILIALE");
                                // A branch already in the list, or one that AI_Filiale does not
                                // report as valid, is not added. Duplicates in the setting
                                // therefore do no harm.
                                if (!slistMandanten.ContainsKey(strIShopFPreis))
                                {
                                    using (AI_Filiale _Filiale = AI_Filiale.getObject(strIShopFPreis))
                                    {
                                        if (_Filiale.istGueltig())
                                        {
                                            slistMandanten.Add(strIShopFPreis, _Filiale.getMandant());
                                        }
                                    }
                                }
                            }
                        }
                    }
                    if (_DBISHOP.isValid())
                    {
                        _DBISHOP.close();
                    }
                }
            }
            // virtuellen Bestand zum Ausgabeshop bzw. per Mandant ermitteln
            bVirtuellBestandVersand = MiroRo.Misc.AI_Einstellungen.VirtuellBestandVersand;
            // The virtual-stock switches are read once before the loop. They are then passed to
            // the matching checks for every article.
            bVirtuellBestandVersandAnforderung = MiroRo.Misc.AI_Einstellungen.VirtuellBestandVersandAnforderung;
            bVirtuellBestandKundenauswahl = MiroRo.Misc.AI_Einstellungen.VirtuellBestandKundenauswahl;
            bVirtuellBestandOnlineVerkauf = MiroRo.Misc.AI_Einstellungen.VirtuellBestandOnlineVerkauf;
            bVirtuellBestandOnlineWE = MiroRo.Misc.AI_Einstellungen.VirtuellBestandOnlineWE;
            bVirtuellBestandOnlineWV = MiroRo.Misc.AI_Einstellungen.VirtuellBestandOnlineWV;
            bVirtuellBestandAnforderungen = MiroRo.Misc.AI_Einstellungen.VirtuellBestandAnforderungen;
            bVirtuellBestandManuell = MiroRo.Misc.AI_Einstellungen.VirtuellBestandManuell;

            // benötigte Datenbankdateien öffnen
            if (_DBArtikel.OpenDatei("ARTIKEL") != TaldeVik.DBCode.__r4success || _DBArtikel.select("IARTNR") != TaldeVik.DBCode.__r4success) { return 0; }
            // If any open or select fails, the method returns 0 at once. This is the same result
            // as a run that finds no changed article.
            if (_DBArtTxt2.OpenDatei("ART_TXT2") != TaldeVik.DBCode.__r4success || _DBArtTxt2.select("ART_TXT2") != TaldeVik.DBCode.__r4success) { return 0; }
            if (_DBManPrgr.OpenDatei("MANPRGR") != TaldeVik.DBCode.__r4success || _DBManPrgr.select("MANPRGR") != TaldeVik.DBCode.__r4success) { return 0; }
            if (_DBPreisgrp.OpenDatei("PREISGRP") != TaldeVik.DBCode.__r4success || _DBPreisgrp.select("PREISGRP") != TaldeVik.DBCode.__r4success) { return 0; }
            if (_DBArtDat.OpenDatei("ARTDAT") != TaldeVik.DBCode.__r4success || _DBArtDat.select("ARTDAT") != TaldeVik.DBCode.__r4success) { return 0; }
            if (_DBFilPreise.OpenDatei("FIL_PREI") != TaldeVik.DBCode.__r4success || _DBFilPreise.select("FIL_PREI") != TaldeVik.DBCode.__r4success) { return 0; }
            if (_DBAsinCode.OpenDatei("ASINCODE") != TaldeVik.DBCode.__r4success || _DBAsinCode.select("ASINIART") != TaldeVik.DBCode.__r4success) { return 0; }
            if (_DBIPart.OpenDatei("ISHOPART") != TaldeVik.DBCode.__r4success || _DBIPart.select("ISHOPAR2") != TaldeVik.DBCode.__r4success) { return 0; }
            // SetAutoAZ is turned off on the ISHOPART handle for this run. The loop's skip rule
            // compares this file's GetAZ against uLastExportCheckTest.
            _DBIPart.SetAutoAZ(false);
            if (_DBIPartTxt.OpenDatei("ISHOPATX") != TaldeVik.DBCode.__r4success || _DBIPartTxt.select("ISHOPATX") != TaldeVik.DBCode.__r4success) { return 0; }
            if (_DBIPFtp.OpenDatei("ISHOPFTP") != TaldeVik.DBCode.__r4success || _DBIPFtp.select("ISHOPFTP") != TaldeVik.DBCode.__r4success) { return 0; }
            if (_DBIShFil.OpenDatei("ISHOPF2S") != TaldeVik.DBCode.__r4success || _DBIShFil.select("ISHOPF2S") != TaldeVik.DBCode.__r4success) { return 0; }
            if (_DBIShFil2.OpenDatei("ISHOPFIL") != TaldeVik.DBCode.__r4success || _DBIShFil2.select("ISHOPFIL") != TaldeVik.DBCode.__r4success) { return 0; }
            if (_DBVerkTemp.OpenDatei("VERKTEMP") != TaldeVik.DBCode.__r4success || _DBVerkTemp.select("VERKTART") != TaldeVik.DBCode.__r4success) { return 0; }
            if (_DBWETemp.OpenDatei("WE_TEMP") != TaldeVik.DBCode.__r4success || _DBWETemp.select("WE_TIART") != TaldeVik.DBCode.__r4success) { return 0; }
            if (_DBWVTemp.OpenDatei("WV_TEMP") != TaldeVik.DBCode.__r4success || _DBWVTemp.select("WV_TIART") != TaldeVik.DBCode.__r4success) { return 0; }
            if (_DBWVPos.OpenDatei("WV_POS") != TaldeVik.DBCode.__r4success || _DBWVPos.select("WV_POS") != TaldeVik.DBCode.__r4success) { return 0; }
            if (_DBLaufD.OpenDatei("LAUFDET") != TaldeVik.DBCode.__r4success || _DBLaufD.select("LAUFDINT") != TaldeVik.DBCode.__r4success) { return 0; }
            if (_DBVSPBest.OpenDatei("VSP_BEST") != TaldeVik.DBCode.__r4success || _DBVSPBest.select("VSP_BAID") != TaldeVik.DBCode.__r4success) { return 0; }
            // BLOCKBST is opened only when manual stock changes count, and ART_LAGR only when
            // iExportLagerort is 2. Otherwise these handles stay null, and they are still passed
            // to their checks together with the switch.
            if (bVirtuellBestandManuell)
            {
                _DBBlockBst = new TaldeVik.DBDatei();
                if (_DBBlockBst.OpenDatei("BLOCKBST") != TaldeVik.DBCode.__r4success || _DBBlockBst.select("BLOCKBST") != TaldeVik.DBCode.__r4success) { return 0; }
            }
            if (m_Einstellungen.iExportLagerort == 2) // iHotline
            {
                _DBArtLagr = new TaldeVik.DBDatei();
                if (_DBArtLagr.OpenDatei("ART_LAGR") != TaldeVik.DBCode.__r4success || _DBArtLagr.select("ART_LAGR") != TaldeVik.DBCode.__r4success) { return 0; }
            }
            // iShop-spezifische Lieferfilialen ermitteln
            if (_DBIShFil.HISSeek(strIShopNr) == TaldeVik.DBDatei.SUCCESS)
            {
                // Collects every FILIALE entry of this shop from ISHOPF2S, untrimmed and in file
                // order. getListenBestandsFilialen receives this list.
                while (!_DBIShFil.eof() && _DBIShFil.GetTrim("ISHOPNR") == strIShopNr)
                {
                    listIShopLieferFilialen.Add(_DBIShFil.GetStr("FILIALE"));
                    _DBIShFil.HISSkip();
                }
            }

            // Prüfungsumfang festlegen
            bool bIArtikelAenderung = (iUpdateModus != 2 && m_Einstellungen.bUpdateNeuanlageAusspielen);                    // Änderungen in Artikelstammdaten
            // Mode 2 turns off every category except stock. Stock is checked in mode 2 regardless
            // of bUpdateBestaende.
            bool bBestandAenderung = (iUpdateModus == 2 || m_Einstellungen.bUpdateBestaende);                               // Änderungen am Bestand
            bool bPreisAenderung = (iUpdateModus != 2 && m_Einstellungen.bUpdatePreise);                                    // Änderungen an Preisen
            bool bArtikelTextAenderung = (iUpdateModus != 2 && m_Einstellungen.bUpdateTexte);                               // Artikeltextänderungen (ART_TXT2)
            bool bArtikelDatenAenderung = (iUpdateModus != 2 && m_Einstellungen.bUpdateArtikel);                            // Änderungen an Artikeldaten

            if (bPreisAenderung)
            {
                // The price action data is fetched once, for the run start time. Every article's
                // price check then reuses it.
                GlobaleFunktionen.holePreisaktionInfos(m_dtTimeStampStart, ref listPreisAktionRabatt, ref listPreisAktionPreis, ref listPreisAktionGruppe);
            }

            // WaitForm für Hauptprozess
            bool bWait = wait != null;
            int iWaitStep = 1;
            int iWaitNext = 0;
            if (bWait)
            {
                // A total of 0 falls back to the whole file's record count, the same as in
                // SetzeFlagsISHOPART.
                if (iAnzahlShopArtikelGesamt == 0)
                { iAnzahlShopArtikelGesamt = _DBIPart.recCount(); }
                iWaitStep = GlobaleFunktionen.getWaitStep(iAnzahlShopArtikelGesamt);
                wait.setRange(0, Math.Max(iAnzahlShopArtikelGesamt, 1), iWaitStep);
                wait.Value = wait.Minimum;
            }
            
            // Suche nach geänderten Artikeln in der ISHOPART-Datei
            _DBIPart.HISSeek(strIShopNr);
            
            // Scan mode, when iSearchIndex is negative, reads ISHOPART forward while the shop
            // number matches. List mode runs until every limit entry has been visited. The HISSkip
            // calls in the body only matter in scan mode, because list mode moves to a new record
            // with go on each pass.
            while ((iSearchIndex < 0 && _DBIPart.GetStr("ISHOPNR") == strIShopNr && !_DBIPart.eof()) || (iSearchIndex >= 0 && iSearchIndex < listUpdateLimitInfos.Count))
            {
                if (bWait)
                {
                    // The progress window advances once per pass, and that includes skipped
                    // entries.
                    GlobaleFunktionen.WaitStepIt(ref wait, iWaitStep, ref iWaitNext);
                }

                // Zeitüberschreitung
                if (iMinutenSucheMax > 0 && listUpdateArtikel.Count > 0 && DateTime.Now > dtExportLimit)
                {
                    // The time limit takes effect only after at least one article has been found,
                    // so a slow run still returns something. The log line gives the
                    // LastExportCheck of the entry at iSearchIndex+1, or "UNBEKANNT" when no such
                    // entry exists.
                    string strDebugFile = GlobaleFunktionen.getDebugDatei(strIShopNr);
                    TaldeVik.DBCode.Write_Prot(String.Format("Ende Prüfung auf geänderte Artikel wegen Zeitbeschränkung / LastExportCheck nächster Artikel: {0}", (iSearchIndex + 1 < listUpdateLimitInfos.Count ? listUpdateLimitInfos[iSearchIndex + 1].LastExportCheck : "UNBEKANNT")), strDebugFile, true);
                    break;
                }
                // Artikelmaximum
                if (iAnzahlShopArtikelMax > 0 && listUpdateArtikel.Count >= iAnzahlShopArtikelMax) 
                {
                    // The cap is checked before the next article is examined, so the overall list
                    // reaches the maximum exactly. Entries not yet visited keep their old
                    // LastExportCheck in the saved file.
                    string strDebugFile = GlobaleFunktionen.getDebugDatei(strIShopNr);
                    TaldeVik.DBCode.Write_Prot(String.Format("Ende Prüfung auf geänderte Artikel wegen Artikelbeschränkung / LastExportCheck nächster Artikel: {0}", (iSearchIndex + 1 < listUpdateLimitInfos.Count ? listUpdateLimitInfos[iSearchIndex + 1].LastExportCheck : "UNBEKANNT")), strDebugFile, true);
                    break;
                }

                if (iSearchIndex >= 0)
                {
                    // An entry with RecNo 0 is passed over. It stays in the list and is saved
                    // again.
                    if (listUpdateLimitInfos[iSearchIndex].RecNo == 0) // kein Artikel, sondern nur egen den Exportstatus
                    {
                        iSearchIndex++;
                        continue;
                    }
                    _DBIPart.go(listUpdateLimitInfos[iSearchIndex].RecNo);
                    // The entry is skipped if the record at RecNo no longer belongs to this shop
                    // and article, for example after records have been moved or reused.
                    if (_DBIPart.GetStr("ISHOPNR") != strIShopNr || _DBIPart.GetStr("IARTNR") != listUpdateLimitInfos[iSearchIndex].IArtNr)
                    {
                        iSearchIndex++;
                        continue;
                    }
                    strLastExportCheckDatum = listUpdateLimitInfos[iSearchIndex].LastExportCheck;
                    // An entry that has never been checked is skipped if its ISHOPART record's AZ
                    // lies above the threshold, meaning it changed recently.
                    if (strLastExportCheckDatum == string.Empty && _DBIPart.GetAZ() > uLastExportCheckTest)
                    {
                        iSearchIndex++;
                        continue; // geänderte Getestet-Flags werden übergangen
                    }
                    if (strLastExportCheckDatum != string.Empty)
                    {
                        // The per-article comparison value is the later of the saved check and the
                        // cutoff. Example: with a saved AZ of 5000 and a cutoff of 4000 it is
                        // 5000. With a saved AZ of 3000 it is 4000. In scan mode it stays at the
                        // cutoff throughout.
                        ui_LastExportCheck_Azw = Math.Max(GlobaleFunktionen.GetAZWert(strLastExportCheckDatum), ui_Stichtag_Azw);
                    }
                    else
                    {
                        ui_LastExportCheck_Azw = ui_Stichtag_Azw;
                    }
                    // The run start is stored as this article's last check before any test runs.
                    // This happens even when the article is skipped below, and the stamp is
                    // written to the JSON file at the end.
                    listUpdateLimitInfos[iSearchIndex].LastExportCheck = m_strTimeStampStart_yyyyMMddHHmmss;
                    iSearchIndex++;
                }

                // iAnzahlShopArtikel is never reset here, so it adds to the caller's value. It
                // also counts records that are then skipped.
                iAnzahlShopArtikel++;
                bIShopAktiv = _DBIPart.GetBool("AKTIV");
                bIShopExportiert = _DBIPart.GetBool("GESEXPORT");
                bIShopExportiertAktiv = _DBIPart.GetBool("GESEXAKTIV");
                bIShopExportiertBesAktuell = _DBIPart.GetBool("GESEXPOEXP");
                // Only the first eight characters of LASTEXPORT are kept. An empty result after
                // trimming means the article was never exported.
                strIShopLastExportDate = _DBIPart.GetStr("LASTEXPORT").Substring(0, 8).Trim();
                bIShopLastExportDateAktiv = _DBIPart.GetBool("LASTEXPAKT");

                // Skipped records: deleted ones. In mode 1, never-exported articles, unless
                // bUpdateNeuanlageAusspielen is on outside mode 2. In mode 2, articles with no
                // last export date, unless bUpdateBestand_LastExportLeerAusspielen is on.
                if (_DBIPart.deleted() || (iUpdateModus == 1 && !bIArtikelAenderung && !bIShopExportiert) ||
                    (iUpdateModus == 2 && strIShopLastExportDate == String.Empty && !m_Einstellungen.bUpdateBestand_LastExportLeerAusspielen))
                {
                    _DBIPart.HISSkip();
                    continue;
                }

                // With bNurAktiveArtikel, an exported article that is inactive now and was
                // inactive at its last export is skipped. Four exceptions keep it: it was active
                // at full export with GESEXPOEXP set, the mode-2 setting for empty last export
                // applies, or bUpdateShopwareModus is on.
                if (m_Einstellungen.bNurAktiveArtikel && bIShopExportiert && !bIShopAktiv && !bIShopLastExportDateAktiv)
                {
                    if (!bIShopExportiertAktiv || !bIShopExportiertBesAktuell)
                    {
                        if (iUpdateModus != 2 || !m_Einstellungen.bUpdateBestand_LastExportLeerAusspielen)
                        {
                            if (!m_Einstellungen.bUpdateShopwareModus)
                            {
                                _DBIPart.HISSkip();
                                continue;
                            }
                        }
                    }
                }

                strIArtNr = _DBIPart.GetStr("IARTNR");

                // TradeX bzw. amazon.de
                if (m_Einstellungen.bTradeX_IstAmazon && _DBAsinCode.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
                {
                    // Any undeleted ASINCODE entry of this article newer than the comparison value
                    // marks it as changed in every category list that was supplied.
                    bArtikelAenderungFound = false;
                    while (!_DBAsinCode.eof() && _DBAsinCode.GetStr("IARTNR") == strIArtNr)
                    {
                        if (_DBAsinCode.deleted())
                        {
                            _DBAsinCode.HISSkip();
                            continue;
                        }
                        if (_DBAsinCode.GetAZ() > ui_LastExportCheck_Azw)
                        {
                            bArtikelAenderungFound = true;
                            break;
                        }
                        _DBAsinCode.HISSkip();
                    }
                    if (bArtikelAenderungFound)
                    {
                        if (!listUpdateArtikel.Contains(strIArtNr)) { listUpdateArtikel.Add(strIArtNr); }
                        if (bListUpdateArtikel_Stammdaten && !listUpdateArtikel_Stammdaten.Contains(strIArtNr)) { listUpdateArtikel_Stammdaten.Add(strIArtNr); }
                        if (bListUpdateArtikel_Preise && !listUpdateArtikel_Preise.Contains(strIArtNr)) { listUpdateArtikel_Preise.Add(strIArtNr); }
                        if (bListUpdateArtikel_Bestand && !listUpdateArtikel_Bestand.Contains(strIArtNr)) { listUpdateArtikel_Bestand.Add(strIArtNr); }
                        // This is the early exit used by the chain of checks: once the article is
                        // in the overall list, the remaining checks are needed only to fill a
                        // price or stock list the caller asked for.
                        if (!bListUpdateArtikel_Preise && !bListUpdateArtikel_Bestand)
                        {
                            _DBIPart.HISSkip();
                            continue;
                        }
                    }
                }

                // Neuanlage ohne Bestand (Shopware)
                if (iUpdateModus == 1 && _DBIPart.GetAZ() > ui_LastExportCheck_Azw)
                {
                    // In mode 1, an ISHOPART record newer than the comparison value counts as a
                    // new entry. Price and stock are added only if it was never exported or was
                    // exported without GESEXPOEXP.
                    if (!listUpdateArtikel.Contains(strIArtNr)) { listUpdateArtikel.Add(strIArtNr); }
                    if (bListUpdateArtikel_Stammdaten && !listUpdateArtikel_Stammdaten.Contains(strIArtNr)) { listUpdateArtikel_Stammdaten.Add(strIArtNr); }
                    if (!bIShopExportiert || !bIShopExportiertBesAktuell)
                    {
                        if (bListUpdateArtikel_Preise && !listUpdateArtikel_Preise.Contains(strIArtNr)) { listUpdateArtikel_Preise.Add(strIArtNr); }
                        if (bListUpdateArtikel_Bestand && !listUpdateArtikel_Bestand.Contains(strIArtNr)) { listUpdateArtikel_Bestand.Add(strIArtNr); }
                    }
                    if (!bListUpdateArtikel_Preise && !bListUpdateArtikel_Bestand)
                    {
                        _DBIPart.HISSkip();
                        continue;
                    }
                }

                // Artikeländerungen in ARTIKEL
                if (GlobaleFunktionen.pruefeAufAenderung_ARTIKEL(ref _DBArtikel, strIArtNr, ui_LastExportCheck_Azw, 
                                                                 bArtikelDatenAenderung, ref listUpdateArtikel, 
                                                                 bListUpdateArtikel_Stammdaten, ref listUpdateArtikel_Stammdaten)
                    && !bListUpdateArtikel_Preise && !bListUpdateArtikel_Bestand)
                {
                    // Each pruefeAufAenderung_* call adds the article to the lists it is given and
                    // returns true when it found a change. A true result ends the article only
                    // when neither a price list nor a stock list is wanted.
                    _DBIPart.HISSkip();
                    continue;
                }
                
                // Artikeltextänderungen in ART_TXT2
                if (GlobaleFunktionen.pruefeAufAenderung_ART_TXT2(ref _DBArtTxt2, strIArtNr, ui_LastExportCheck_Azw, 
                                                                  bArtikelDatenAenderung, ref listUpdateArtikel, 
                                                                  bListUpdateArtikel_Stammdaten, ref listUpdateArtikel_Stammdaten)
                    && !bListUpdateArtikel_Preise && !bListUpdateArtikel_Bestand)
                {
                    _DBIPart.HISSkip();
                    continue;
                }

                // iHotline - Lagerortangabe
                if (GlobaleFunktionen.pruefeAufAenderung_ART_LAGR(ref _DBArtLagr, strIArtNr, ui_LastExportCheck_Azw, m_Einstellungen.iExportLagerort,
                                                                  bArtikelDatenAenderung, ref listUpdateArtikel, 
                                                                  bListUpdateArtikel_Stammdaten, ref listUpdateArtikel_Stammdaten)
                    && !bListUpdateArtikel_Preise && !bListUpdateArtikel_Bestand)
                {
                    _DBIPart.HISSkip();
                    continue;
                }

                // HiGate - Zusätzliche Texteinrichtungen / Kurztext 3-5
                if (GlobaleFunktionen.pruefeAufAenderung_ISHOPATX(ref _DBIPartTxt, strIShopNr, strIArtNr, ui_LastExportCheck_Azw, 
                                                                  bArtikelTextAenderung, ref listUpdateArtikel, 
                                                                  bListUpdateArtikel_Stammdaten, ref listUpdateArtikel_Stammdaten)
                    && !bListUpdateArtikel_Preise && !bListUpdateArtikel_Bestand)
                {
                    _DBIPart.HISSkip();
                    continue;
                }

                // Filialpreise, Preisaktionen und Preisgruppen-/Mandantenaktionen
                if (GlobaleFunktionen.pruefeAufAenderung_FIL_PREI_MANPRGR_PREISGRP(ref _DBFilPreise, ref _DBManPrgr, ref _DBPreisgrp, slistMandanten, strIArtNr, ui_LastExportCheck_Azw, strIShopLastExportDate, m_Einstellungen.strUpdateTimeStamp.Substring(0, 8),
                                                                                   listPreisAktionRabatt, listPreisAktionPreis, listPreisAktionGruppe, bPreisAenderung, ref listUpdateArtikel, bListUpdateArtikel_Preise, ref listUpdateArtikel_Preise)
                    && !bListUpdateArtikel_Bestand)
                {
                    // The price check also receives the date part of the article's last export,
                    // the first eight characters of strUpdateTimeStamp and the action lists. Its
                    // early exit depends only on whether a stock list is wanted.
                    _DBIPart.HISSkip();
                    continue;
                }

                // Bestandsdaten prüfen, wenn Artikel noch nicht für "Änderung" markiert, oder wir nur den Bestand holen wollen, aber auch nur Bestände möglich sind
                if (bBestandAenderung)
                {
                    // Stock tables are read only if the article is not yet in the overall list, or
                    // if a stock list was requested and the article is not yet in it.
                    if (!listUpdateArtikel.Contains(strIArtNr) || (bListUpdateArtikel_Bestand && !listUpdateArtikel_Bestand.Contains(strIArtNr)))
                    {
                        // Fills listBestand and listBestandsFilialen from the shop's branches and
                        // delivery branches for this article. The checks that follow use
                        // listBestandsFilialen.
                        GlobaleFunktionen.getListenBestandsFilialen(ref _DBIShFil2, listIShopLieferFilialen, strIArtNr, strIShopNr, ref listBestand, ref listBestandsFilialen);
                        
                        // ARTDAT: Bestandsänderungen
                        if (GlobaleFunktionen.pruefeAufAenderung_ARTDAT(ref _DBArtDat, listBestandsFilialen, strIArtNr, ui_LastExportCheck_Azw, 
                                                                        bBestandAenderung, ref listUpdateArtikel, bListUpdateArtikel_Bestand, ref listUpdateArtikel_Bestand))
                        {
                            // From this point on, any change found ends the article, because stock
                            // is the last category.
                            _DBIPart.HISSkip();
                            continue;
                        }
                    }
                }

                // VERK_TEMP Onlineverkäufe
                if (GlobaleFunktionen.pruefeAufAenderung_VERKTEMP(ref _DBVerkTemp, listBestandsFilialen, strIArtNr, ui_LastExportCheck_Azw, 
                                                                  bVirtuellBestandOnlineVerkauf, bBestandAenderung, ref listUpdateArtikel, bListUpdateArtikel_Bestand, ref listUpdateArtikel_Bestand))
                {
                    // The virtual-stock checks run whatever bBestandAenderung is. Each one
                    // receives its own setting and bBestandAenderung to decide for itself.
                    _DBIPart.HISSkip();
                    continue;
                }

                // D-Versand WV_POS Änderungen
                if (GlobaleFunktionen.pruefeAufAenderung_WV_POS(ref _DBWVPos, listBestandsFilialen, strIArtNr, ui_LastExportCheck_Azw, 
                                                                bVirtuellBestandVersandAnforderung, bVirtuellBestandAnforderungen, bBestandAenderung, ref listUpdateArtikel, bListUpdateArtikel_Bestand, ref listUpdateArtikel_Bestand))
                {
                    _DBIPart.HISSkip();
                    continue;
                }
                
                // V.spb-Bestellungen
                if (GlobaleFunktionen.pruefeAufAenderung_VSP_BEST(ref _DBVSPBest, listBestandsFilialen, strIArtNr, ui_LastExportCheck_Azw, 
                                                                  bVirtuellBestandVersand, bBestandAenderung, ref listUpdateArtikel, bListUpdateArtikel_Bestand, ref listUpdateArtikel_Bestand))
                {
                    _DBIPart.HISSkip();
                    continue;
                }

                 // WV_TEMP Onlineauslieferungen zu anderen Filialen
                if (GlobaleFunktionen.pruefeAufAenderung_WV_TEMP(ref _DBWVTemp, listBestandsFilialen, strIArtNr, ui_LastExportCheck_Azw,
                                                                 bVirtuellBestandOnlineWV, bBestandAenderung, ref listUpdateArtikel, bListUpdateArtikel_Bestand, ref listUpdateArtikel_Bestand))
                {
                    _DBIPart.HISSkip();
                    continue;
                }

                // WE_TEMP Onlineanforderungen von anderen Filialen
                if (GlobaleFunktionen.pruefeAufAenderung_WE_TEMP(ref _DBWETemp, listBestandsFilialen, strIArtNr, ui_LastExportCheck_Azw,
                                                                 bVirtuellBestandOnlineWE, bBestandAenderung, ref listUpdateArtikel, bListUpdateArtikel_Bestand, ref listUpdateArtikel_Bestand))
                {
                    _DBIPart.HISSkip();
                    continue;
                }

                // iShop-Kundenauswahl vom iShop-iPad: _DBLaufD
                if (GlobaleFunktionen.pruefeAufAenderung_LAUFDET(ref _DBLaufD, listBestandsFilialen, strIArtNr, ui_LastExportCheck_Azw,
                                                                 bVirtuellBestandKundenauswahl, bBestandAenderung, ref listUpdateArtikel, bListUpdateArtikel_Bestand, ref listUpdateArtikel_Bestand))
                {
                    _DBIPart.HISSkip();
                    continue;
                }

                // Bestandsblockaden
                if (GlobaleFunktionen.pruefeAufAenderung_BLOCKBST(ref _DBBlockBst, listBestandsFilialen, strIArtNr, ui_LastExportCheck_Azw,
                                                                    bVirtuellBestandManuell, bBestandAenderung, ref listUpdateArtikel, bListUpdateArtikel_Bestand, ref listUpdateArtikel_Bestand))
                {
                    _DBIPart.HISSkip();
                    continue;
                }

                // Articles without any change found are simply passed over. Nothing is removed
                // from the lists.
                _DBIPart.HISSkip();
            }

            // limitInfos ggf. speichern
            if (iAnzahlShopArtikelMax > 0 && listUpdateLimitInfos.Count > 0)
            {
                // The file is rewritten only when a cap is set and the list has entries. The
                // entries are sorted again, with the LastExportCheck stamps updated in this run,
                // so the next run can continue from there.
                IComparer<UpdateLimitInfo> myComparer = new UpdateLimitInfoComparer();
                listUpdateLimitInfos.Sort(myComparer);
                using (StreamWriter sw = new StreamWriter(strExportLimitFile, false, Encoding.Default))
                {
                    sw.Write(JsonConvert.SerializeObject(listUpdateLimitInfos, Newtonsoft.Json.Formatting.Indented));
                    sw.Close();
                }
            }

            // Dateien schließen
            _DBArtikel.close();
            _DBArtTxt2.close();
            _DBManPrgr.close();
            _DBPreisgrp.close();
            _DBArtDat.close();
            _DBFilPreise.close();
            _DBAsinCode.close();
            _DBIPart.close();
            _DBIPartTxt.close();
            _DBIPFtp.close();
            _DBIShFil.close();
            _DBIShFil2.close();
            _DBVerkTemp.close();
            _DBWETemp.close();
            _DBWVTemp.close();
            _DBWVPos.close();
            _DBLaufD.close();
            _DBVSPBest.close();
            // The optional handles are closed only under the same conditions under which they were
            // opened.
            if (bVirtuellBestandManuell && _DBBlockBst != null && _DBBlockBst.isValid()) { _DBBlockBst.close(); }
            if (m_Einstellungen.iExportLagerort == 2 && _DBArtLagr != null && _DBArtLagr.isValid()) { _DBArtLagr.close(); } // iHotline

            // The count of the overall list is returned. The category lists reach the caller
            // through their ref parameters.
            return listUpdateArtikel.Count;
        }
    }
}
