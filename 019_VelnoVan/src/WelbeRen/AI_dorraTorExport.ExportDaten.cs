/*
 * Builds the in-memory dorraTor export for one web shop by reading the shop, language, branch and
 * article records from the TaldeVik database files into the AI_dorraTorDataExport structure passed
 * by reference. GetExportData first shows a progress form. For change exports it also collects the
 * changed article numbers, so that the main loop can drop every other article. It then loads the
 * shop header, its languages and its default branches, and walks ISHOPART once. Each qualifying
 * record becomes an AI_dorraTorArtikel with price groups, per-size prices, categories, texts,
 * branch stock, mapped attribute values and custom properties. Data problems go to the timestamped
 * protocol file in m_strORProtokoll, which the finally block mails out; exceptions go to the
 * caller's debug file, and iFStatus tells the caller the phase and article where an error
 * happened.
 */
namespace WelbeRen
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.IO;
    using System.Text;
    using System.Windows.Forms;
    using HISForm.Tools;
    using TaldeVik;
    using MiroRo.CustPropertyNet;
    using VelnoVan;

    public partial class AI_dorraTorExport : MiroRo.AI_Modell
    {
        /// <summary>
        /// Zieht die Exportdaten aus den Datenbankdateien heraus.
        /// </summary>
        /// <param name="strIShopNr">Die ausgewählte ShopNr für den dorraTorExport.</param>
        /// <param name="Export">Die Datenstruktur, in die die Artikel eingetragen werden.</param>
        /// <param name="listBilderListe">Die Liste mit den HISNummern, die in den eOrch.-Export kommen sollen.</param>
        /// <param name="iArtikelzaehler">In diese Parameter wird die Anzahl der tatsächlich geladenen Artikel zurückgeschrieben.</param>
        /// <param name="iFStatus">Debug-Parameter, in dem der Funktionsstatus reingeschrieben wird.</param>
        /// <param name="iUpdateModus">iUpdateStatus: 0 == vollständiger Export; 1 == 24H Export; 2 == Stundenexport</param>
        /// <param name="strDebugDatei">Debug-Datei.</param>
        /// <returns>1 - Datei wurde geschrieben</returns>
        /// <returns>-1 - Es ist ein Fehler aufgetreten</returns>
        private int GetExportData(string strIShopNr, ref AI_dorraTorDataExport Export, ref List<string> listBilderListe, ref int iArtikelzaehler, ref int iFStatus, int iUpdateModus, string strDebugDatei)
        {
            // Stays 1 unless the outer catch sets it to 0. The database-open failures return -1
            // directly and the no-changes exit returns 1, so a caller can tell a failed open (-1)
            // from an exception (0).
            int iReturn = 1;
            int iAnzArtikel = 0;
            // Declared outside the try so that the finally block can close and dispose the
            // progress form on every exit, including the early returns inside the try.
            AI_WaitForm sActWaitForm = null;
            // Step width for the progress bar. It is replaced by getWaitStep once the number of
            // expected articles is known, and that value is used both for setRange and for every
            // WaitStepIt call in the loop.
            int iWaitStep = 1;
            // Counter handed by reference to WaitStepIt for every article that passes the shop and
            // change filters.
            int iShopIArtNrCt = 0;
            // Reset at the head of each loop pass, so it names an article only after that
            // article's ISHOPART key has been read.
            string strIArtNr = string.Empty;
            // Copied from the shop record so that the finally block can put the company text into
            // the mail subject. It stays empty when the export ends before the shop record is
            // read.
            string strOR_Firma = string.Empty;

            // Protokolldatei -----
            m_strORProtokoll = string.Format("Debug\\DorraTor\\OR_Export_{0:D04}_{1:D02}_{2:D02}_{3:D02}_{4:D02}_{5:D02}.TXT", dtNow.Year, dtNow.Month, dtNow.Day, dtNow.Hour, dtNow.Minute, dtNow.Second);

            // Arbeitsvariablen
            bool bMeltatro = MiroRo.Misc.AI_Einstellungen.Meltatro;

            // Everything from here on, including the early returns, passes through the finally
            // block. The wait form is therefore closed, the end line is written and the protocol
            // mail is sent even when the export aborts.
            try
            {
                // Wait-Form initialisieren und anzeigen
                sActWaitForm = new AI_WaitForm(null, true, false);
                sActWaitForm.StatusControlBox = true;
                sActWaitForm.m_ProgressBar.Style = ProgressBarStyle.Continuous;
                sActWaitForm.Show();
                // The title suffix is a text-table entry chosen by mode. Mode 2 and mode 1 each
                // have their own entry, and every other value, including the full export 0, uses a
                // third one.
                sActWaitForm.TitelText = string.Format("dorraTor-Export / {0}", iUpdateModus == 2 ? TaldeVik.DBCode.DBGetText(114, 1, 11) : (iUpdateModus == 1 ? TaldeVik.DBCode.DBGetText(114, 1, 3) : TaldeVik.DBCode.DBGetText(114, 1, 4)));
                sActWaitForm.InfoText = TaldeVik.DBCode.DBGetText(114, 1, 5, strIShopNr, DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
                // When GetSCHUH returns a UNC path, which starts with two backslashes, the info
                // text also shows that path below shop number, date and time.
                if (TaldeVik.DBCode.GetSCHUH().StartsWith(@"\\"))
                {
                    sActWaitForm.InfoText = string.Format("{0}\r\n{1}", sActWaitForm.InfoText, TaldeVik.DBCode.GetSCHUH());
                }

                // -----
                int iStepsGesamt = 2;
                // iSteps counts the two phases shown in the wait message against iStepsGesamt:
                // counting the articles first, then loading the article data.
                int iSteps = 0;
                // The protocol file name points into Debug\DorraTor, so this folder must exist
                // before the first Write_Prot to m_strORProtokoll. If it cannot be created, the
                // export ends with -1 after a debug-file entry.
                if (!System.IO.Directory.Exists(@"Debug\DorraTor"))
                {
                    try
                    {
                        System.IO.Directory.CreateDirectory(@"DEBUG\DorraTor");
                    }
                    catch (Exception Exc) { TaldeVik.DBCode.Write_Prot(string.Format(@"Verzeichnis Protokollverzeichnis ""Schuh\Debug\DorraTor"" kann nicht erstellt werden!"), strDebugDatei, true); return -1; }
                }

                // Prüfung wenn geänderte Artikel exportiert werden, ob überhaupt geänderte Artikel vorhanden sind oder alle gelöschten Artikel
                List<string> aListGeaenderteArtikeln = new List<string>();
                // Modes above 0 are change exports. pruefeAufGeaenderteArtikel fills
                // aListGeaenderteArtikeln, which the main loop uses as a whitelist, and returns
                // the count that sizes the progress bar.
                if (iUpdateModus > 0)
                {
                    TaldeVik.DBCode.Write_Prot("Ermittle geänderte Artikel - Start", strDebugDatei, true);
                    iSteps++;
                    sActWaitForm.MeldText = VelnoVan.GlobaleFunktionen.getWaitMeldText(iSteps, iStepsGesamt, @"Ermittle geänderte Artikel");
                    int iGeanderteArtikelAnzahl = 0;
                    int iTmpGeaenderteArtikelAnzahl = pruefeAufGeaenderteArtikel(strIShopNr, iUpdateModus, ref aListGeaenderteArtikeln, ref iGeanderteArtikelAnzahl, ref sActWaitForm);
                    TaldeVik.DBCode.Write_Prot("Ermittle geänderte Artikel - Ende", strDebugDatei, true);

                    if (iTmpGeaenderteArtikelAnzahl < 1)
                    {
                        // This message goes to the export protocol rather than the debug file, so
                        // it becomes part of the mailed report.
                        TaldeVik.DBCode.Write_Prot("Keine Artikel zum Updaten gefunden!", m_strORProtokoll, true);
                        // Returns 1 before anything is written into Export, so the caller sees
                        // success with an unfilled structure. The finally block still logs the end
                        // line and mails the protocol.
                        return 1;
                    }
                    else
                    {
                        TaldeVik.DBCode.Write_Prot("Ermittle Artikeldaten für Export", strDebugDatei, true);
                        iSteps++;
                        sActWaitForm.MeldText = VelnoVan.GlobaleFunktionen.getWaitMeldText(iSteps, iStepsGesamt, string.Format(@"Ermittle Artikeldaten für Export ({0} Artikel)", iTmpGeaenderteArtikelAnzahl));
                        iWaitStep = VelnoVan.GlobaleFunktionen.getWaitStep(iTmpGeaenderteArtikelAnzahl);
                        // Math.Max keeps the upper bound above the lower one; for example a count
                        // of 0 gives the range 0..1 instead of 0..0. The bar is then reset to its
                        // start.
                        sActWaitForm.setRange(0, Math.Max(iTmpGeaenderteArtikelAnzahl, 1), iWaitStep);
                        sActWaitForm.Value = sActWaitForm.Minimum;
                    }
                }
                else
                {
                    // In every other mode every article of the shop is a candidate.
                    // pruefeShopArtikel is called here for the article count, which sizes the
                    // progress bar.
                    TaldeVik.DBCode.Write_Prot("Ermittle Anzahl Shop-Artikel - Start", strDebugDatei, true);
                    iSteps++;
                    sActWaitForm.MeldText = VelnoVan.GlobaleFunktionen.getWaitMeldText(iSteps, iStepsGesamt, @"Ermittle Anzahl Shop-Artikel");
                    SortedList<string, int> sortListDoppelteArtikel = null;
                    int iGesArtikelAnzahl = VelnoVan.GlobaleFunktionen.pruefeShopArtikel(strIShopNr, false, ref sActWaitForm, ref sortListDoppelteArtikel);
                    TaldeVik.DBCode.Write_Prot("Ermittle Anzahl Shop-Artikel - Ende", strDebugDatei, true);

                    TaldeVik.DBCode.Write_Prot("Ermittle Artikeldaten für Export", strDebugDatei, true);
                    iSteps++;
                    sActWaitForm.MeldText = VelnoVan.GlobaleFunktionen.getWaitMeldText(iSteps, iStepsGesamt, string.Format(@"Ermittle Artikeldaten für Export ({0} Artikel)", iGesArtikelAnzahl));
                    iWaitStep = VelnoVan.GlobaleFunktionen.getWaitStep(iGesArtikelAnzahl);
                    // Same range rule as in the change branch, here based on the shop's total
                    // article count.
                    sActWaitForm.setRange(0, Math.Max(iGesArtikelAnzahl, 1), iWaitStep);
                    sActWaitForm.Value = sActWaitForm.Minimum;
                }

                // Exportprotokoll
                TaldeVik.DBCode.Write_Prot("Start dorraTor-Export", m_strORProtokoll, true);

                // Fallback currency for any price whose own currency lookup comes back empty.
                string sWaehrung = MiroRo.Basisdaten.AI_Mandant.HauptMandantObj.getWaehrung();
                // Shop numbers are stored with three digits, so "7" becomes "007". A non-numeric
                // strIShopNr throws here and ends in the outer catch with return value 0.
                string strExpIShop = string.Format("{0:D03}", Convert.ToInt32(strIShopNr));
                DateTime dtNow = DateTime.Now;
                // Short date and long time pattern of the current culture, both taken from the
                // single dtNow timestamp so that the header date and time belong to the same
                // moment.
                string strDate = string.Format("{0:d}", dtNow); ;
                string strTime = string.Format("{0:T}", dtNow); ;


                // OK
                Export.Datum = strDate;
                Export.Zeit = strTime;
                Export.dorraTor = strVersion;
                Export.Update = Convert.ToString(iUpdateModus);


                // Collects the article numbers that share an EAN with another EAN_CODE record. Key
                // and value are the same number, so the SortedList serves as a sorted set for the
                // duplicate report after the loop.
                SortedList<string, string> sortListDebugSaisonToEANs = new SortedList<string, string>();
                // Manufacturer numbers whose supplier record has a blank ILN. Each number is kept
                // once and listed in the protocol after the loop.
                SortedList<string, string> sortListDebugHerstellerNichtGefunden = new SortedList<string, string>();
                // Same idea for supplier (Bezug) numbers whose supplier record has a blank ILN.
                SortedList<string, string> sortListDebugLieferantenNichtGefunden = new SortedList<string, string>();

                // Highest size index. The size loops run from 1 to this value, and the stock sums
                // are sized from it.
                int iMaxGroesse = MiroRo.Misc.AI_Einstellungen.MaxGroesse;
                // When set, the long description of an article comes from an HTML file, provided
                // such a file exists for the article and the language.
                bool bHTMLShopText = MiroRo.Misc.AI_Einstellungen.HTMLShopText;
                // A value of 1 exports the storage location as plain text and 2 as one structured
                // detail entry; any other value leaves the location out.
                int iExportLagerort = m_Einstellungen.iExportLagerort;
                // ---

                TaldeVik.DBDatei sDBDatei_Shop = new TaldeVik.DBDatei("ISHOP");
                TaldeVik.DBDatei sDBDatei_Sprachen = new TaldeVik.DBDatei("ISHOPSPR");
                TaldeVik.DBDatei sDBDatei_Filialen = new TaldeVik.DBDatei("ISHOPF2S");

                iFStatus = 1;
                // Each of the -1 returns below still runs the finally block, so the failure is
                // visible in the mailed protocol only through the missing start data.
                if (!sDBDatei_Shop.isValid() || !sDBDatei_Sprachen.isValid() || !sDBDatei_Filialen.isValid())
                {
                    return -1;
                }

                if (sDBDatei_Shop.select("ISHOP") != TaldeVik.DBDatei.SUCCESS || sDBDatei_Sprachen.select("ISHOPSPR") != TaldeVik.DBDatei.SUCCESS || sDBDatei_Filialen.select("ISHOPF2S") != TaldeVik.DBDatei.SUCCESS)
                {
                    return -1;
                }

                // Positions on the shop record with the three-digit number. A missing shop ends
                // the export with -1 before any shop data is copied.
                sDBDatei_Shop.HISTop();
                iFStatus = 2;
                if (sDBDatei_Shop.HISSeek(strExpIShop) != TaldeVik.DBDatei.SUCCESS)
                {
                    return -1;
                }

                iFStatus = 3;

                // Lade die Daten für den Shop
                Export.ShopDaten = new AI_dorraTorDaten();
                Export.ShopDaten.ShopNr = strExpIShop;
                Export.ShopDaten.OR_Firma = sDBDatei_Shop.GetTrim("OR_FIRMA");
                strOR_Firma = Export.ShopDaten.OR_Firma;
                Export.ShopDaten.FilialNr = sDBDatei_Shop.GetTrim("FILIALE");
                Export.ShopDaten.Name1 = sDBDatei_Shop.GetTrim("NAME1");
                Export.ShopDaten.Name2 = sDBDatei_Shop.GetTrim("NAME2");
                Export.ShopDaten.Kurztext = sDBDatei_Shop.GetTrim("KURZ");

                Export.GeloeschteArtikel = new AI_dorraTorGeloeschteArtikel();

                // Mandant aus Filiale
                MiroRo.Basisdaten.AI_Filiale sDBDatei_Filiale = MiroRo.Basisdaten.AI_Filiale.getObject(Export.ShopDaten.FilialNr);
                string sDBDatei_Mandant = sDBDatei_Filiale.getMandant();

                iFStatus = 4;

                // Sprachen
                List<AI_dorraTorSprache> aListSprache = new List<AI_dorraTorSprache>();
                // ISHOPSPR is keyed by shop number. After the seek, the loop reads consecutive
                // records until the shop number changes or the file ends, and gives each language
                // a 1-based Index in file order.
                if (sDBDatei_Sprachen.HISSeek(strExpIShop) == TaldeVik.DBDatei.SUCCESS)
                {
                    int iCt = 1;
                    while (!sDBDatei_Sprachen.eof() && sDBDatei_Sprachen.GetTrim("ISHOPNR") == strExpIShop)
                    {
                        AI_dorraTorSprache Sprache = new AI_dorraTorSprache();
                        Sprache.Index = Convert.ToString(iCt++);
                        Sprache.SprachNr = sDBDatei_Sprachen.GetStr("SPRACHE");
                        aListSprache.Add(Sprache);
                        sDBDatei_Sprachen.HISSkip();
                    }
                }

                iFStatus = 5;
                Export.ShopDaten.Sprachen = new AI_dorraTorSprachen();
                // With no language records this array is empty, and the description loop further
                // down then runs zero times for every article.
                Export.ShopDaten.Sprachen.Sprache = new AI_dorraTorSprache[aListSprache.Count];
                for (int iCt = 0; iCt < aListSprache.Count; iCt++)
                {
                    Export.ShopDaten.Sprachen.Sprache[iCt] = aListSprache[iCt];
                }

                iFStatus = 6;
                // exportierte Filialen anhand der IShop-Datei f2s
                List<string> aListFilialen = new List<string>();
                // ISHOPF2S lists the shop's default branches in the same keyed way. This list is
                // used only for articles that have no branch entries of their own in ISHOPFIL.
                if (sDBDatei_Filialen.HISSeek(strExpIShop) == TaldeVik.DBDatei.SUCCESS)
                {
                    while (!sDBDatei_Filialen.eof() && sDBDatei_Filialen.GetTrim("ISHOPNR") == strExpIShop)
                    {
                        aListFilialen.Add(sDBDatei_Filialen.GetStr("FILIALE"));
                        sDBDatei_Filialen.HISSkip();
                    }
                }

                iFStatus = 7;
                // The shop-level files are closed before the article files are opened, because
                // everything the loop needs from them now sits in aListSprache and aListFilialen.
                sDBDatei_Filialen.close();
                sDBDatei_Sprachen.close();
                sDBDatei_Shop.close();

                // Artikel
                List<AI_dorraTorArtikel> aListArtikel = new List<AI_dorraTorArtikel>();
                // Setup phases use iFStatus values 1 to 12. Inside the loop the value becomes
                // phase × 1000000 + article number, which the per-article catch decodes again.
                iFStatus = 8;
                TaldeVik.DBDatei sDBDatei_ISHOPART = new TaldeVik.DBDatei("ISHOPART");                  // Exportartikel
                TaldeVik.DBDatei sDBDatei_ISHOPAKA = new TaldeVik.DBDatei("ISHOPAKA");                  // Kategorien
                TaldeVik.DBDatei sDBDatei_ISHOPATX = new TaldeVik.DBDatei("ISHOPATX");                  // Texte
                TaldeVik.DBDatei sDBDatei_ISHOPFIL = new TaldeVik.DBDatei("ISHOPFIL");                  // Bestand pro Filiale
                TaldeVik.DBDatei sDBDatei_Componist = new TaldeVik.DBDatei("ISHOPCS");                  // Artikelzusammenstellung
                TaldeVik.DBDatei sDBDatei_Componist2 = new TaldeVik.DBDatei("ISHOPCS2");                  // Artikelzusammenstellung: Einzelartikel
                TaldeVik.DBDatei sDBDatei_Componist3 = new TaldeVik.DBDatei("ISHOPCS3");                  // Artikelzusammenstellung: Preise
                TaldeVik.DBDatei sDBDatei_Artikel = new TaldeVik.DBDatei("ARTIKEL");
                TaldeVik.DBDatei sDBDatei_EAN13 = new TaldeVik.DBDatei("EAN_CODE");

                iFStatus = 9;
                if (!sDBDatei_ISHOPART.isValid() || !sDBDatei_ISHOPAKA.isValid() || !sDBDatei_ISHOPATX.isValid() || !sDBDatei_ISHOPFIL.isValid() || !sDBDatei_Componist.isValid() || !sDBDatei_Artikel.isValid() || !sDBDatei_Componist2.isValid() || !sDBDatei_Componist3.isValid())
                {
                    return -1;
                }

                iFStatus = 10;
                if (sDBDatei_ISHOPART.select("ISHOPART") != TaldeVik.DBDatei.SUCCESS || sDBDatei_ISHOPAKA.select("ISHOPAKA") != TaldeVik.DBDatei.SUCCESS || sDBDatei_ISHOPATX.select("ISHOPATX") != TaldeVik.DBDatei.SUCCESS || sDBDatei_ISHOPFIL.select("ISHOPFIL") != TaldeVik.DBDatei.SUCCESS || sDBDatei_Componist.select("ISHOPCS") != TaldeVik.DBDatei.SUCCESS || sDBDatei_Componist2.select("ISHOPCS2") != TaldeVik.DBDatei.SUCCESS || sDBDatei_Componist3.select("ISHOPCS3") != TaldeVik.DBDatei.SUCCESS || sDBDatei_Artikel.select("IARTNR") != TaldeVik.DBDatei.SUCCESS || sDBDatei_EAN13.select("EAN_CODE") != TaldeVik.DBDatei.SUCCESS)
                {
                    return -1;
                }

                iFStatus = 11;
                // The scan starts at the first ISHOPART record. Records of other shops are
                // filtered out one by one inside the loop.
                sDBDatei_ISHOPART.HISTop();

                // Debug setting: the scan jumps to the given article key instead of the file top.
                // Together with strDebugExport_IArtNrEnde and iDebugExport_MaxAnzahl, this limits
                // a test export to a slice of the articles.
                if (m_Einstellungen.strDebugExport_IArtNrStart != string.Empty)
                {
                    TaldeVik.DBCode.Write_Prot("DebugExport_IArtNrStart=" + m_Einstellungen.strDebugExport_IArtNrStart, strDebugDatei, true);
                    sDBDatei_ISHOPART.HISSeek(m_Einstellungen.strDebugExport_IArtNrStart);
                }

                // Einheiten laden
                MiroRo.Misc.AI_Einstellungen.getEinheiten();

                iFStatus = 12;
                int iTempArtikel = 0;
                MiroRo.Basisdaten.AI_Filiale sObjFil = new MiroRo.Basisdaten.AI_Filiale();
                // Mapping results for custom properties. They are reset for each property inside
                // the loop; declaring them here only gives them method scope.
                String strArtPropTiefMehr = String.Empty, strArtPropTiefMinder = String.Empty, strArtPropUebergroesseMehr = string.Empty;

                // Custom property definitions keyed by ID, loaded once for all articles. For each
                // article they map blank property values from the article's attributes.
                SortedList<string, AI_CustPropertyDefinitionNet> aCustPropDefs = AI_CustPropertyDefinitionNet.holeCustPropertyDefinitionSortedList(true, true, true);

                // One article object is reused for every record. loadWithIArtNr reloads it per
                // article, and the using block disposes it after the loop.
                using (MiroRo.Artikel.AI_Artikel sDBDateiLokObj = new MiroRo.Artikel.AI_Artikel())
                {
                    // Loop rule: every pass advances ISHOPART exactly once, either through a
                    // HISSkip right before a continue or through the HISSkip at the bottom. A
                    // break leaves the loop without advancing.
                    while (!sDBDatei_ISHOPART.eof())
                    {
                        // Wichtige Variablen für jeden Artikel neu laden
                        AI_dorraTorArtikel Artikel = new AI_dorraTorArtikel();
                        strIArtNr = string.Empty;

                        // Die try-catch-Anweisung wurde eingefügt, da einzelne Artikel mit Zeichen im Text Exportfehler meldeten.
                        try
                        {
                            /// Prüfung, um Artikel nicht zum Shop zugehörig sind
                            if (sDBDatei_ISHOPART.GetStr("ISHOPNR") != strExpIShop)
                            {
                                sDBDatei_ISHOPART.HISSkip();
                                continue;
                            }

                            // Wenn änderungsexport wird nur die geänderten Artikel rausgeschrieben
                            if ((iUpdateModus > 0) && (!aListGeaenderteArtikeln.Contains(sDBDatei_ISHOPART.GetStr("IARTNR"))))
                            {
                                // In a change export only whitelisted article numbers pass.
                                // List.Contains scans the whole list each time, so the cost grows
                                // with the number of changed articles times the number of shop
                                // records.
                                sDBDatei_ISHOPART.HISSkip();
                                continue;
                            }

                            // Progress advances for every shop article that passes the change
                            // filter. This happens before the active, EAN and stock filters, so
                            // dropped articles still move the bar.
                            GlobaleFunktionen.WaitStepIt(ref sActWaitForm, iWaitStep, ref iShopIArtNrCt);

                            // 2017.06.21 Variante: Nur aktive Artikel exportieren
                            if (m_Einstellungen.bNurAktiveArtikel && iUpdateModus == 0 && !sDBDatei_ISHOPART.GetBool("Aktiv"))
                            {
                                // The active-only rule applies only when iUpdateModus is 0. Other
                                // modes also send inactive articles, which then carry iAktiv 0.
                                sDBDatei_ISHOPART.HISSkip();
                                continue;
                            }

                            /// Zählvariable für Artikel.
                            iAnzArtikel++;

                            // Debug limit: with iDebugExport_MaxAnzahl set to 50, the 51st counted
                            // article stops the loop. Articles dropped later by the EAN or stock
                            // filters still count toward the limit.
                            if (m_Einstellungen.iDebugExport_MaxAnzahl > 0 && iAnzArtikel > m_Einstellungen.iDebugExport_MaxAnzahl)
                            {
                                TaldeVik.DBCode.Write_Prot("DebugExport_MaxAnzahl=" + m_Einstellungen.iDebugExport_MaxAnzahl.ToString(), strDebugDatei, true);
                                break;
                            }

                            // ISHOP
                            strIArtNr = sDBDatei_ISHOPART.GetStr("IARTNR");
                            if (m_Einstellungen.iDebugExport_ProtIArtNr > 0)
                            {
                                TaldeVik.DBCode.Write_Prot(strIArtNr, strDebugDatei, true);
                            }

                            // Debug end: the loop stops at the first article number that sorts
                            // after strDebugExport_IArtNrEnde, so it works as a range end only in
                            // ISHOPART's scan order.
                            if (m_Einstellungen.strDebugExport_IArtNrEnde != string.Empty && string.Compare(strIArtNr, m_Einstellungen.strDebugExport_IArtNrEnde) > 0)
                            {
                                TaldeVik.DBCode.Write_Prot("DebugExport_IArtNrEnde=" + m_Einstellungen.strDebugExport_IArtNrEnde, strDebugDatei, true);
                                break;
                            }

                            // The numeric article number feeds only the iFStatus codes. A
                            // non-numeric IARTNR throws here, and the per-article catch logs the
                            // error and moves to the next record.
                            iTempArtikel = Convert.ToInt32(strIArtNr);

                            strFehlerStatus = string.Format(@"Der Artikel ""{0}"" soll geladen werden!", strIArtNr);
                            // Artikelstammobjekt laden
                            sDBDateiLokObj.loadWithIArtNr(strIArtNr);
                            Artikel = new AI_dorraTorArtikel();
                            
                            // Example: article 4711 in this phase gives 13004711. The catch takes
                            // the remainder by 1000000 and logs IArtNr 004711.
                            iFStatus = 13000000 + iTempArtikel;
                            // An article that does not load as valid from the article master is
                            // skipped without a protocol entry, in the else branch at the end of
                            // this block.
                            if (sDBDateiLokObj.istGueltig())
                            {
                                System.Diagnostics.Trace.WriteLine(strIArtNr);

                                // Each EAN string is reduced to its digits; for example "40
                                // 1234-5678901" becomes "4012345678901". The code treats array
                                // position i as size index i + 1.
                                string[] EANcodes = sDBDateiLokObj.getEAN_Codes();
                                for (int iCt = 0; iCt < EANcodes.Length; iCt++)
                                {
                                    char[] aCharArray = EANcodes[iCt].ToCharArray();
                                    EANcodes[iCt] = string.Empty;
                                    foreach (char c in aCharArray)
                                    {
                                        if(char.IsDigit(c))
                                            EANcodes[iCt] += c.ToString();
                                    }
                                }

                                // 1-based positions of the first and last non-empty EAN. A value
                                // of 0 means none was found, and outside Meltatro both stay 0.
                                uint ulShortVonGr = 0;
                                uint ulShortBisGr = 0;
                                // Under Meltatro, the EAN array is cut down to the run from the
                                // first to the last size that has an EAN. Empty sizes inside that
                                // run stay in place.
                                if (bMeltatro == true)
                                {
                                    // bei Meltatro nachsehen welch Mindest- und Höchstgröße der Artikel hat, um alle leeren Eans davor/dahinter weg zu lassen
                                    for (uint iCt = 0; iCt < EANcodes.Length; iCt++)
                                    {
                                        if (EANcodes[iCt] != string.Empty)
                                        {
                                            if (ulShortVonGr == 0)
                                            {
                                                ulShortVonGr = iCt + 1;
                                            }
                                            ulShortBisGr = iCt + 1;
                                        }
                                    }
                                    // A Meltatro article with no EAN at all is not exported.
                                    if (ulShortVonGr == 0)
                                    {
                                        sDBDatei_ISHOPART.HISSkip();
                                        continue;
                                    }

                                    // Moves the run to the front of the array. With EANs "", "",
                                    // A, "", B, "" the run is 3..5, so positions 0..2 receive A,
                                    // "", B, and the resize then cuts the array to 3 entries.
                                    // Copying front to back works because each source index is at
                                    // or after its target.
                                    for (uint iCt = ulShortVonGr; iCt <= ulShortBisGr; iCt++)
                                    {
                                        EANcodes[iCt - ulShortVonGr] = EANcodes[iCt - 1];
                                    }

                                    Array.Resize<string>(ref EANcodes, (int)(ulShortBisGr - ulShortVonGr + 1));
                                }

                                // Counts extra EAN_CODE records that share a code with another
                                // one. Any count above 0 removes the whole article from the
                                // export.
                                int iAbEANAnz = 0;
                                foreach (string strEANCode in EANcodes)
                                {
                                    // Only codes of 12 or 13 digits are checked. The seek lands on
                                    // the first record for the code and its article number is
                                    // remembered; every further record with the same CODE counts
                                    // as a duplicate. Example: a code stored for articles 100 and
                                    // 200 gives one duplicate and adds both numbers to the list.
                                    if (strEANCode.Length >= 12 && strEANCode.Length <= 13 && sDBDatei_EAN13.HISSeek(strEANCode) == TaldeVik.DBCode.__r4success)
                                    {
                                        string strEANIArtNr = sDBDatei_EAN13.GetTrim("IARTNR");
                                        sDBDatei_EAN13.HISSkip();
                                        while (!sDBDatei_EAN13.eof() && strEANCode == sDBDatei_EAN13.GetTrim("CODE"))
                                        {
                                            iAbEANAnz++;

                                            if (!sortListDebugSaisonToEANs.ContainsKey(strEANIArtNr))
                                            {
                                                sortListDebugSaisonToEANs.Add(strEANIArtNr, strEANIArtNr);
                                            }

                                            if (!sortListDebugSaisonToEANs.ContainsKey(sDBDatei_EAN13.GetTrim("IARTNR")))
                                            {
                                                sortListDebugSaisonToEANs.Add(sDBDatei_EAN13.GetTrim("IARTNR"), sDBDatei_EAN13.GetTrim("IARTNR"));
                                            }

                                            sDBDatei_EAN13.HISSkip();
                                        }
                                    }
                                }

                                // An article with a shared EAN is not exported at all. It appears
                                // instead in the duplicate report that is written to the protocol
                                // after the loop.
                                if (iAbEANAnz > 0)
                                {
                                    sDBDatei_ISHOPART.HISSkip();
                                    continue;
                                }


                                // Artikelstammobjekt laden
                                MiroRo.Basisdaten.AI_Groessen sGroessenObj = MiroRo.Basisdaten.AI_Groessen.getObject(sDBDateiLokObj.getGroess());

                                Artikel.ArtikelNr = MiroRo.Misc.AI_Einstellungen.ArtikelMitMaske(sDBDateiLokObj.getArtikel_Nr());
                                // TrimEnd with an empty char array trims trailing white space, the
                                // same as TrimEnd() with no arguments.
                                Artikel.FabrikArtikelNr = sDBDateiLokObj.getLiefNr().TrimEnd(new char[0]);
                                // Case 2 emits a single detail entry, and only when getLagerort
                                // can split the location into its parts. Otherwise no location is
                                // sent for the article.
                                switch (iExportLagerort)
                                {
                                    case 1:
                                        Artikel.Lagerort = sDBDateiLokObj.getLagerort().Trim();
                                        break;
                                    case 2:
                                        string strFil, strEtq, strGgs, strReg, strFch;
                                        if (sDBDateiLokObj.getLagerort(out strFil, out strEtq, out strGgs, out strReg, out strFch))
                                        {
                                            Artikel.LagerorteDetails = new AI_dorraTorArtikelLagerorteDetails();
                                            Artikel.LagerorteDetailsSpecified = true;
                                            Artikel.LagerorteDetails.LagerortDetail = new AI_dorraTorArtikelLagerortDetail[1];
                                            Artikel.LagerorteDetails.LagerortDetail[0] = new AI_dorraTorArtikelLagerortDetail();
                                            Artikel.LagerorteDetails.LagerortDetail[0].Filiale = strFil;
                                            Artikel.LagerorteDetails.LagerortDetail[0].Etage = strEtq;
                                            Artikel.LagerorteDetails.LagerortDetail[0].Gang = strGgs;
                                            Artikel.LagerorteDetails.LagerortDetail[0].Regal = strReg;
                                            Artikel.LagerorteDetails.LagerortDetail[0].Fach = strFch;
                                        }
                                        break;
                                }
                                
                                Artikel.Fabrikbezeichnung = sDBDateiLokObj.getBezeich().TrimEnd(new char[0]);

                                iFStatus = 14000000 + iTempArtikel;

                                // The manufacturer GLN defaults to the placeholder "XXX". It is
                                // replaced by the supplier's ILN when the supplier record exists
                                // and the ILN is not blank. A missing record keeps "XXX" without a
                                // protocol entry; a blank ILN keeps "XXX" and adds the number to
                                // the report. A non-numeric number throws and the article is
                                // skipped.
                                Artikel.HerstellerNr = sDBDateiLokObj.getLieferant();
                                Artikel.HerstellerGLN = "XXX";
                                if (Artikel.HerstellerNr.Length >= 1)
                                {
                                    Artikel.HerstellerGLN = "XXX";
                                    MiroRo.Basisdaten.AI_Lieferant objTempLief = MiroRo.Basisdaten.AI_Lieferant.getObject(Convert.ToInt32(sDBDateiLokObj.getLieferant()));
                                    if (objTempLief != null)
                                    {
                                        Artikel.HerstellerGLN = objTempLief.getILN().Trim();
                                        if (Artikel.HerstellerGLN.Length < 1)
                                        {
                                            Artikel.HerstellerGLN = "XXX";
                                            if (!sortListDebugHerstellerNichtGefunden.ContainsKey(Artikel.HerstellerNr))
                                            {
                                                sortListDebugHerstellerNichtGefunden.Add(Artikel.HerstellerNr, Artikel.HerstellerNr);
                                            }
                                        }
                                    }
                                }

                                // The supplier GLN follows the same rule, except that an empty
                                // supplier number gives an empty GLN instead of "XXX".
                                Artikel.LieferantenNr = sDBDateiLokObj.getBezugNr();
                                Artikel.LieferantenGLN = "";
                                if (Artikel.LieferantenNr.Length >= 1)
                                {
                                    Artikel.LieferantenGLN = "XXX";
                                    MiroRo.Basisdaten.AI_Lieferant objTempLief = MiroRo.Basisdaten.AI_Lieferant.getObject(Convert.ToInt32(sDBDateiLokObj.getBezugNr()));
                                    if (objTempLief != null)
                                    {
                                        Artikel.LieferantenGLN = objTempLief.getILN().Trim();
                                        if (Artikel.LieferantenGLN.Length < 1)
                                        {
                                            Artikel.LieferantenGLN = "XXX";
                                            if (!sortListDebugLieferantenNichtGefunden.ContainsKey(Artikel.LieferantenNr))
                                            {
                                                sortListDebugLieferantenNichtGefunden.Add(Artikel.LieferantenNr, Artikel.LieferantenNr);
                                            }
                                        }
                                    }
                                }

                                // AKTIV is sent as 1 or 0.
                                Artikel.iAktiv = Convert.ToInt32(sDBDatei_ISHOPART.GetBool("AKTIV"));
                                // The picture number is the internal article number. The same
                                // number goes into listBilderListe once the article has passed
                                // every filter.
                                Artikel.BildNr = sDBDatei_ISHOPART.GetStr("IARTNR");

                                #region Preisgruppen

                                iFStatus = 15000000 + iTempArtikel;

                                // Preis
                                Artikel.Preisgruppen = new AI_dorraTorArtikelPreisgruppen();
                                List<AI_dorraTorArtikelPreisgruppe> aListPreisgruppe = new List<AI_dorraTorArtikelPreisgruppe>();
                                int iAnzPreisGrp = sDBDateiLokObj.getAnzPreisGrp();
                                int iZaehlerPreisGrp = 0;

                                // This is the size range of the article. Under Meltatro it is
                                // narrowed to the EAN-bearing run found above, e.g. article range
                                // 1..10 and EAN run 3..6 give 3..6.
                                uint lVonGr = sDBDateiLokObj.getGrVon();
                                uint lBisGr = sDBDateiLokObj.getGrBis();
                                if (bMeltatro == true)
                                {
                                    lVonGr = Math.Max(lVonGr, ulShortVonGr);
                                    lBisGr = Math.Min(lBisGr, ulShortBisGr);
                                }

                                // Currency out-parameter reused by every price lookup. Each value
                                // is checked right after its lookup and replaced by sWaehrung when
                                // it is empty.
                                string strTempWaehrung = "";
                                // Price groups are read in index order. The first group supplies
                                // the VAT rate for the whole article, even when Meltatro clipping
                                // then drops that group.
                                for (int iCt = 0; iCt < iAnzPreisGrp; iCt++)
                                {
                                    // A continue or break inside this using still disposes the
                                    // group object.
                                    using (MiroRo.Artikel.AI_PreisGrp sTmpPreisGrpObj = sDBDateiLokObj.getPreisGrp(iCt))
                                    {
                                        AI_dorraTorArtikelPreisgruppe Preisgruppe = new AI_dorraTorArtikelPreisgruppe();

                                        if (iCt == 0)
                                        {
                                            // "{0:#.00}" gives two decimals with the current
                                            // culture's separator and drops a leading zero; for
                                            // example 19 gives 19.00 and 0.5 gives .50 (shown with
                                            // a dot).
                                            Artikel.Mehrwertsteuersatz = string.Format("{0:#.00}", sTmpPreisGrpObj.getMwStProz());
                                        }

                                        int iGrVon = sTmpPreisGrpObj.getGrVon();
                                        int iGrBis = sTmpPreisGrpObj.getGrBis();
                                        // Under Meltatro each group is clipped to the article
                                        // range. With range 3..6, a group 1..2 is skipped, 1..4
                                        // becomes 3..4 and 5..9 becomes 5..6. The first group that
                                        // starts above 6 ends the loop, so later groups are never
                                        // read.
                                        if (bMeltatro == true)
                                        {
                                            if (iGrBis < lVonGr)
                                            {
                                                continue;
                                            }
                                            if (iGrVon > lBisGr)
                                            {
                                                break;
                                            }
                                            /// Prüfung, falls Gruppe größer und kleiner als Gesamtartikel ist.
                                            /// Haben kleine Artikel eine große Preisgruppe, wird diese auf die Artikelreihe angepasst.
                                            if (iGrVon < lVonGr) iGrVon = (int)lVonGr;
                                            if (iGrBis > lBisGr) iGrBis = (int)lBisGr;
                                        }
                                        // Counted only for groups that survive the clipping, so
                                        // GruppenNr runs 1, 2, 3 without gaps.
                                        iZaehlerPreisGrp++;

                                        Preisgruppe.VonGrIndex = iGrVon.ToString();
                                        Preisgruppe.BisGrIndex = iGrBis.ToString();
                                        Preisgruppe.GruppenNr = iZaehlerPreisGrp.ToString();

                                        // VK pro Gr.-Gruppe
                                        Preisgruppe.VK1 = String.Format(@"{0:0.00}", sTmpPreisGrpObj.getVK1());
                                        Preisgruppe.VK2 = String.Format(@"{0:0.00}", sTmpPreisGrpObj.getVK2());
                                        Preisgruppe.VK3 = String.Format(@"{0:0.00}", sTmpPreisGrpObj.getVK3());

                                        // The active selling price is taken for the group's first
                                        // size in the shop's branch. A group whose sizes differ in
                                        // price therefore shows the price of its lowest exported
                                        // size.
                                        Preisgruppe.VKPreis = String.Format(@"{0:0.00}", sDBDateiLokObj.getAktivPreis(Export.ShopDaten.FilialNr, iGrVon, out strTempWaehrung));
                                        if (strTempWaehrung == "")
                                        {
                                            strTempWaehrung = sWaehrung;
                                        }
                                        Preisgruppe.Waehrung = strTempWaehrung;

                                        // VonGroesse, BisGroesse
                                        Preisgruppe.VonGroesse = sGroessenObj.getGroesse(iGrVon).TrimEnd(new char[0]);
                                        // Size texts come from the article's size table for the
                                        // clipped lower and upper bounds.
                                        Preisgruppe.BisGroesse = sGroessenObj.getGroesse(iGrBis).TrimEnd(new char[0]);
                                        if (bMeltatro == true && sGroessenObj != null)
                                        {
                                            // This applies only for size tables 1, 2, 6 and 7
                                            // under Meltatro. The last digit of the size text is a
                                            // half marker: "375" becomes "37½" and "380" becomes
                                            // "38".
                                            if (sGroessenObj.getNr() == 1 || sGroessenObj.getNr() == 2 || sGroessenObj.getNr() == 6 || sGroessenObj.getNr() == 7)
                                            {
                                                // Example for size table 1: "385" becomes "38½" and
                                                // "390" becomes "39". A text ending in any other
                                                // digit, such as "38", is left unchanged.
                                                if (Preisgruppe.VonGroesse.EndsWith("0") || Preisgruppe.VonGroesse.EndsWith("5"))
                                                {
                                                    Preisgruppe.VonGroesse = Preisgruppe.VonGroesse.Substring(0, Preisgruppe.VonGroesse.Length - 1) + (Preisgruppe.VonGroesse.EndsWith("5") ? "½" : "");
                                                }

                                                if (Preisgruppe.BisGroesse.EndsWith("0") || Preisgruppe.BisGroesse.EndsWith("5"))
                                                {
                                                    Preisgruppe.BisGroesse = Preisgruppe.BisGroesse.Substring(0, Preisgruppe.BisGroesse.Length - 1) + (Preisgruppe.BisGroesse.EndsWith("5") ? "½" : "");
                                                }
                                            }
                                        }

                                        // EkBrutto
                                        Preisgruppe.EKBrutto = sTmpPreisGrpObj.getEKPreis().ToString();

                                        aListPreisgruppe.Add(Preisgruppe);
                                    }
                                }
                                
                                // Copies into the array shape the export type expects. An article
                                // without any surviving group gets an empty array.
                                Artikel.Preisgruppen.Preisgruppe = new AI_dorraTorArtikelPreisgruppe[aListPreisgruppe.Count];
                                for (int iCt = 0; iCt < aListPreisgruppe.Count; iCt++)
                                {
                                    Artikel.Preisgruppen.Preisgruppe[iCt] = aListPreisgruppe[iCt];
                                }

                                #endregion

                                #region VK Preise

                                iFStatus = 16000000 + iTempArtikel;

                                Artikel.VKPreise = new AI_dorraTorArtikelVKPreise();
                                List<AI_dorraTorArtikelVKPreis> aListVKPreis = new List<AI_dorraTorArtikelVKPreis>();
                                // Pro EAN und Gr alle Preise ermitteln -> sehr rechenintensiv, desshalb zugriff direkt aufs Artikelobjekt
                                // Wenn EANs codiert sind, dann nicht die Gr. aus der Liste nehmen
                                bool bEANCodeIsCorrect = false;
                                int iEANCt = 0;
                                // EANs are attached to sizes only when there is exactly one EAN
                                // per size of the range; for example range 3..6 needs 4 EANs.
                                // Otherwise every EAN field is sent empty. The comparison mixes
                                // int and uint, so both sides are compared as long.
                                if (EANcodes.Length == (lBisGr - lVonGr + 1))
                                {
                                    bEANCodeIsCorrect = true;
                                }

                                // Walks all possible size indexes but emits an entry only for
                                // sizes inside lVonGr..lBisGr. iEANCt advances with each emitted
                                // size, so in range 3..6 size 3 gets EANcodes[0] and size 6 gets
                                // EANcodes[3].
                                for (int iCt = 1; iCt <= iMaxGroesse; iCt++)
                                {
                                    AI_dorraTorArtikelVKPreis VKPreise = new AI_dorraTorArtikelVKPreis();
                                    // darf Gr nur bis einschl. bisGr ausgeben werden
                                    if (iCt >= lVonGr && iCt <= lBisGr)
                                    {
                                        double[] VK = null;
                                        // getVkPreise returns up to three selling prices for the
                                        // size, and fewer entries leave the later VK fields unset.
                                        // Its currency output is overwritten by getAktivPreis a
                                        // few lines below.
                                        sDBDateiLokObj.getVkPreise(Export.ShopDaten.FilialNr, iCt, out strTempWaehrung, out VK);
                                        if (VK.Length >= 1)
                                        {
                                            VKPreise.VK1 = String.Format(@"{0:0.00}", VK[0]);
                                        }
                                        if (VK.Length >= 2)
                                        {
                                            VKPreise.VK2 = String.Format(@"{0:0.00}", VK[1]);
                                        }
                                        if (VK.Length >= 3)
                                        {
                                            VKPreise.VK3 = String.Format(@"{0:0.00}", VK[2]);
                                        }

                                        // The active price and its currency for this one size. An
                                        // empty currency falls back to sWaehrung.
                                        VKPreise.VKPreis = String.Format(@"{0:0.00}", sDBDateiLokObj.getAktivPreis(Export.ShopDaten.FilialNr, iCt, out strTempWaehrung));
                                        VKPreise.GrIndex = iCt.ToString();
                                        if (strTempWaehrung == "")
                                        {
                                            strTempWaehrung = sWaehrung;
                                        }
                                        VKPreise.Waehrung = strTempWaehrung;
                                        if (bEANCodeIsCorrect == true)
                                        {
                                            VKPreise.EAN = EANcodes[iEANCt].TrimEnd(new char[0]);
                                        }
                                        else
                                        {
                                            VKPreise.EAN = "";
                                        }

                                        // The size text is filled only when the size table exists,
                                        // and it gets the same half-size rewrite as the price
                                        // groups under Meltatro.
                                        if (sGroessenObj != null)
                                        {
                                            VKPreise.Groesse = sGroessenObj.getGroesse(iCt).TrimEnd(new char[0]);
                                            if (bMeltatro == true)
                                            {
                                                if (sGroessenObj.getNr() == 1 || sGroessenObj.getNr() == 2 || sGroessenObj.getNr() == 6 || sGroessenObj.getNr() == 7)
                                                {
                                                    if (VKPreise.Groesse.EndsWith("0") || VKPreise.Groesse.EndsWith("5"))
                                                    {
                                                        VKPreise.Groesse = VKPreise.Groesse.Substring(0, VKPreise.Groesse.Length - 1) + (VKPreise.Groesse.EndsWith("5") ? "½" : "");
                                                    }
                                                }
                                            }
                                        }

                                        aListVKPreis.Add(VKPreise);
                                        iEANCt++;
                                    }
                                }

                                Artikel.VKPreise.VKPreis = new AI_dorraTorArtikelVKPreis[aListVKPreis.Count];
                                for (int iCt = 0; iCt < aListVKPreis.Count; iCt++)
                                {
                                    Artikel.VKPreise.VKPreis[iCt] = aListVKPreis[iCt];
                                }

                                #endregion

                                #region Kategorien

                                iFStatus = 17000000 + iTempArtikel;

                                // Kategorien
                                Artikel.Kategorien = new AI_dorraTorArtikelKategorien();
                                List<AI_dorraTorArtikelKategorie> aListKategorie = new List<AI_dorraTorArtikelKategorie>();
                                // ISHOPAKA is keyed by article number followed by shop number, and
                                // the loop reads consecutive matching records. Category numbers
                                // are parsed as integers, so "0042" becomes "42"; a non-numeric
                                // value throws and the article is skipped. Without any category
                                // record, Kategorie is left unassigned.
                                if (sDBDatei_ISHOPAKA.HISSeek(strIArtNr + strExpIShop) == TaldeVik.DBDatei.SUCCESS)
                                {
                                    int iCt = 1;
                                    while (!sDBDatei_ISHOPAKA.eof() && sDBDatei_ISHOPAKA.GetStr("IARTNR") == strIArtNr && sDBDatei_ISHOPAKA.GetStr("ISHOPNR") == strExpIShop)
                                    {
                                        AI_dorraTorArtikelKategorie Kategorie = new AI_dorraTorArtikelKategorie();
                                        Kategorie.Index = Convert.ToString(iCt++);
                                        Kategorie.KategorieNr = string.Format("{0}", Convert.ToInt32(sDBDatei_ISHOPAKA.GetStr("KATEGORIE")).ToString());
                                        aListKategorie.Add(Kategorie);
                                        sDBDatei_ISHOPAKA.HISSkip();
                                    }

                                    Artikel.Kategorien.Kategorie = new AI_dorraTorArtikelKategorie[aListKategorie.Count];
                                    for (int iCtKategorie = 0; iCtKategorie < aListKategorie.Count; iCtKategorie++)
                                    {
                                        Artikel.Kategorien.Kategorie[iCtKategorie] = aListKategorie[iCtKategorie];
                                    }
                                }

                                #endregion

                                #region Beschreibungen

                                iFStatus = 18000000 + iTempArtikel;

                                // Beschreibungen
                                Artikel.Kurzbeschreibungen = new AI_dorraTorArtikelKurzbeschreibungen();
                                List<AI_dorraTorArtikelKurzbeschreibung> aListKurz = new List<AI_dorraTorArtikelKurzbeschreibung>();
                                Artikel.Beschreibungen = new AI_dorraTorArtikelBeschreibungen();
                                List<AI_dorraTorArtikelBeschreibung> aListBeschr = new List<AI_dorraTorArtikelBeschreibung>();
                                // For each shop language, the short text comes from ISHOPATX. The
                                // long text comes from an HTML file when bHTMLShopText is set and
                                // the file exists, and otherwise from the LANGTEXT field of the
                                // same record.
                                for (int iCt = 0; iCt < aListSprache.Count; iCt++)
                                {
                                    // HTML-Text bzw. eigene Beschreibung für Beschreibung-Tag holen entweder aus ISHOPATX - LANGTEXT oder aus der HTML-Datei
                                    string strShortSprachNr = aListSprache[iCt].SprachNr;
                                    // The key is article number, shop number and language number
                                    // joined together. A language without an ISHOPATX record gets
                                    // no short text.
                                    if (sDBDatei_ISHOPATX.HISSeek(strIArtNr + strExpIShop + strShortSprachNr) == TaldeVik.DBDatei.SUCCESS)
                                    {
                                        AI_dorraTorArtikelKurzbeschreibung Kurz = new AI_dorraTorArtikelKurzbeschreibung();
                                        Kurz.Sprache = sDBDatei_ISHOPATX.GetStr("SPRACHE");
                                        Kurz.Text = sDBDatei_ISHOPATX.GetTrim("KURZTEXT");
                                        aListKurz.Add(Kurz);
                                    }

                                    // GetDBF is joined to "HTML" without a separator. For shop
                                    // 001, language 1 and article 012345 the file is
                                    // HTML\001\1\012\012345.htm below that folder. An article
                                    // number shorter than three characters makes Substring throw,
                                    // and the article is skipped.
                                    string strHTMLFile = string.Format(@"{0}{1}\{2}\{3}\{4}\{5}.htm", TaldeVik.DBCode.GetDBF(), @"HTML", strExpIShop, strShortSprachNr, strIArtNr.Substring(0, 3), strIArtNr);
                                    if (bHTMLShopText == true && File.Exists(strHTMLFile))
                                    {
                                        string strHTMLText = "";
                                        // The HTML file is read whole with the system default
                                        // encoding and exported unchanged, markup included.
                                        using (StreamReader readStream = new StreamReader(strHTMLFile, Encoding.Default))
                                        {
                                            strHTMLText = readStream.ReadToEnd();
                                        }

                                        AI_dorraTorArtikelBeschreibung Raw = new AI_dorraTorArtikelBeschreibung();
                                        Raw.Sprache = strShortSprachNr;
                                        Raw.Text = strHTMLText;
                                        aListBeschr.Add(Raw);
                                    }
                                    else
                                    {
                                        // Without an HTML file, the long text falls back to the
                                        // LANGTEXT field of the language's ISHOPATX record. No
                                        // record means no long text for that language.
                                        if (sDBDatei_ISHOPATX.HISSeek(strIArtNr + strExpIShop + strShortSprachNr) == TaldeVik.DBDatei.SUCCESS)
                                        {
                                            AI_dorraTorArtikelBeschreibung Raw = new AI_dorraTorArtikelBeschreibung();
                                            Raw.Sprache = sDBDatei_ISHOPATX.GetStr("SPRACHE");
                                            Raw.Text = sDBDatei_ISHOPATX.GetTrim("LANGTEXT");
                                            aListBeschr.Add(Raw);
                                        }
                                    }
                                }

                                // Both text lists become arrays, which are empty when no language
                                // produced a text.
                                Artikel.Kurzbeschreibungen.Kurzbeschreibung = new AI_dorraTorArtikelKurzbeschreibung[aListKurz.Count];
                                Artikel.Beschreibungen.Beschreibung = aListBeschr.ToArray();
                                for (int iCt = 0; iCt < aListKurz.Count; iCt++)
                                {
                                    Artikel.Kurzbeschreibungen.Kurzbeschreibung[iCt] = aListKurz[iCt];
                                }

                                #endregion

                                #region BestaendeFilialen

                                iFStatus = 19000000 + iTempArtikel;

                                // BestaendeFilialen

                                /// Variable für die exportierbaren Filialen.
                                List<string> aListBestand = new List<string>();
                                // ISHOPFIL can list the same stock branch more than once for an
                                // article. The Contains check keeps each branch only once in
                                // aListBestand.
                                if (sDBDatei_ISHOPFIL.HISSeek(strIArtNr + strExpIShop) == TaldeVik.DBDatei.SUCCESS)
                                {
                                    while (!sDBDatei_ISHOPFIL.eof() && sDBDatei_ISHOPFIL.GetStr("IARTNR") == strIArtNr && sDBDatei_ISHOPFIL.GetTrim("ISHOPNR") == strExpIShop)
                                    {
                                        /// Exportfiliale mit Bestand wird je Artikel in das Array eingetragen.
                                        if (!aListBestand.Contains(sDBDatei_ISHOPFIL.GetTrim("BESTANDFIL")))
                                        {
                                            aListBestand.Add(sDBDatei_ISHOPFIL.GetTrim("BESTANDFIL"));
                                        }
                                        sDBDatei_ISHOPFIL.HISSkip();
                                    }
                                }


                                /// Auffüllen der Array mit den Exportregionale.
                                /// Dieses Array wird in die XML exportiert.
                                var aExportArray = new List<string>();

                                /// 08.09.2016
                                if (aListBestand.Count > 0)
                                {
                                    /// Wenn der Artikelexport regional, existiert, diese Filialen ins Array eintragen.
                                    /// Somit werden mehrfahre Einträge je Artikel als Pflichtfeld reduziert.

                                    foreach (var item in aListBestand) aExportArray.Add(item);
                                }
                                else
                                {
                                    /// Wenn kein regionaler Artikelexport vorhanden ist, alle Standardregionale in das Exportarray eintragen.

                                    foreach (var item in aListFilialen) aExportArray.Add(item);
                                }

                                iFStatus = 20000000 + iTempArtikel;

                                /// Prüfung, ob Bestand vorhanden ist.
                                Artikel.BestaendeFilialen = new AI_dorraTorArtikelBestaendeFilialen();

                                // The P_RUNDS flag from SYSTEM.MEM is passed straight through to
                                // the stock query.
                                bool bRunCommand = TaldeVik.DBMem.GetMemBool(@"SYSTEM.MEM", "P_RUNDS");
                                // Returns stock per branch as an int array indexed by size index
                                // minus 1. Only the branches in aExportArray are queried.
                                SortedList<string, int[]> objStorageFil = sDBDateiLokObj.getVirtuellBestAll(aExportArray.ToArray(), false, bRunCommand);
                                int[] iBestandTemp = new int[iMaxGroesse];
                                // Total stock over all sizes and branches. It includes negative
                                // quantities, which lower the total, and it drives the stock
                                // filter below.
                                int iBestandGesAnzahl = 0;
                                if (objStorageFil.Count > 0)
                                {
                                    // One entry per branch that the query returned. The fill loop
                                    // goes through aExportArray in order, writes only the branches
                                    // found in the result, and uses iShortCt as the next free
                                    // slot.
                                    Artikel.BestaendeFilialen.BestandFiliale = new AI_dorraTorArtikelBestandFiliale[objStorageFil.Count];

                                    int[] iTmpBestand = new int[iMaxGroesse];
                                    int iShortCt = 0;
                                    for (int iCt = 0; iCt < aExportArray.Count; iCt++)
                                    {
                                        if (objStorageFil.TryGetValue(aExportArray[iCt].ToString(), out iTmpBestand))
                                        {
                                            // Je FilNr Gesamtbestand kummulieren
                                            for (int iCtBestand = 0; iCtBestand < iTmpBestand.Length; iCtBestand++)
                                            {
                                                iBestandTemp[iCtBestand] += iTmpBestand[iCtBestand];
                                                // Example: a branch holding -1 and 2 on two sizes
                                                // adds 1 to the total, even though the exported
                                                // quantities are 0 and 2.
                                                iBestandGesAnzahl += iTmpBestand[iCtBestand];
                                            }

                                            Artikel.BestaendeFilialen.BestandFiliale[iShortCt] = new AI_dorraTorArtikelBestandFiliale();

                                            Artikel.BestaendeFilialen.BestandFiliale[iShortCt].Filiale = aExportArray[iCt];
                                            // The EAN position restarts for every branch, so each
                                            // branch's stock entries line up with the same EANs as
                                            // the price entries.
                                            iEANCt = 0;
                                            // One stock entry per size in lVonGr..lBisGr; for
                                            // example range 3..6 gives 4 entries with GrIndex 3 to
                                            // 6.
                                            Artikel.BestaendeFilialen.BestandFiliale[iShortCt].Bestand = new AI_dorraTorArtikelBestand[(lBisGr - lVonGr) + 1];

                                            int iCtIndex = 1, iCtArray = 0;
                                            for (; iCtIndex <= iMaxGroesse; iCtIndex++)
                                            {
                                                if (iCtIndex >= lVonGr && iCtIndex <= lBisGr)
                                                {
                                                    Artikel.BestaendeFilialen.BestandFiliale[iShortCt].Bestand[iCtArray] = new AI_dorraTorArtikelBestand();
                                                    Artikel.BestaendeFilialen.BestandFiliale[iShortCt].Bestand[iCtArray].GrIndex = iCtIndex.ToString();
                                                    // Negative stock is exported as 0 because Menge is
                                                    // unsigned.
                                                    if (iTmpBestand[iCtIndex - 1] < 0)
                                                    {
                                                        Artikel.BestaendeFilialen.BestandFiliale[iShortCt].Bestand[iCtArray].Menge = 0;
                                                    }
                                                    else
                                                    {
                                                        Artikel.BestaendeFilialen.BestandFiliale[iShortCt].Bestand[iCtArray].Menge = (uint)iTmpBestand[iCtIndex - 1];
                                                    }

                                                    if (bEANCodeIsCorrect == true)
                                                    {
                                                        Artikel.BestaendeFilialen.BestandFiliale[iShortCt].Bestand[iCtArray].EAN = EANcodes[iEANCt].TrimEnd(new char[0]);
                                                    }
                                                    else
                                                    {
                                                        Artikel.BestaendeFilialen.BestandFiliale[iShortCt].Bestand[iCtArray].EAN = "";
                                                    }

                                                    iCtArray++;
                                                    iEANCt++;
                                                }
                                            }
                                            iShortCt++;
                                        }
                                    }
                                }

                                // With bNurArtikelMitBestand set, a full export drops any article
                                // whose summed stock is below 1. Other modes keep the article
                                // whatever its stock.
                                if (iUpdateModus == 0 && m_Einstellungen.bNurArtikelMitBestand && iBestandGesAnzahl < 1)
                                {
                                    sDBDatei_ISHOPART.HISSkip();
                                    continue;
                                }


                                #endregion

                                #region EAS-Werte und ERP-Werte

                                // Sprachunabhängig

                                iFStatus = 29000000 + iTempArtikel;
                                // EAS and STD values start as the placeholder "XXX". Each is
                                // replaced by the first entry of its lookup list, and an empty
                                // list is written to the protocol with the article's number.
                                Artikel.STDWeite = "XXX";
                                // The width, color and material lookups use the article's stored
                                // value plus 1 as the object number. The season and product group
                                // lookups use the stored value unchanged.
                                using (MiroRo.Basisdaten.AI_Weite sObjWeite = MiroRo.Basisdaten.AI_Weite.getObject(sDBDateiLokObj.getWeite() + 1))
                                {
                                    List<int> aSTDWeite = sObjWeite.getSTDWeite();
                                    if (aSTDWeite.Count > 0)
                                    {
                                        Artikel.STDWeite = aSTDWeite[0].ToString();
                                    }
                                    else
                                    {
                                        TaldeVik.DBCode.Write_Prot(string.Format(@"Für den Artikel {0}/{1} ist keine STD Weite hinterlegt!", sDBDateiLokObj.getArtikel_Nr(), sDBDateiLokObj.getIArtNr()), m_strORProtokoll, true);
                                    }
                                }

                                Artikel.EASFarbeNr = "XXX";
                                using (MiroRo.Basisdaten.AI_Farbe sObjFarbe = MiroRo.Basisdaten.AI_Farbe.getObject(sDBDateiLokObj.getFarbe() + 1))
                                {
                                    List<int> aEASFarbe = sObjFarbe.getEASFarbe();
                                    if (aEASFarbe.Count > 0)
                                    {
                                        Artikel.EASFarbeNr = aEASFarbe[0].ToString();
                                    }
                                    else
                                    {
                                        TaldeVik.DBCode.Write_Prot(string.Format(@"Für den Artikel {0}/{1} ist keine EAS Farbe hinterlegt!", sDBDateiLokObj.getArtikel_Nr(), sDBDateiLokObj.getIArtNr()), m_strORProtokoll, true);
                                    }
                                }

                                Artikel.EASMaterial = "XXX";
                                using (MiroRo.Basisdaten.AI_Material sObjMaterial = MiroRo.Basisdaten.AI_Material.getObject(sDBDateiLokObj.getMaterial() + 1))
                                {
                                    List<int> aEASMaterial = sObjMaterial.getEASMaterial();
                                    if (aEASMaterial.Count > 0)
                                    {
                                        Artikel.EASMaterial = aEASMaterial[0].ToString();
                                    }
                                    else
                                    {
                                        TaldeVik.DBCode.Write_Prot(string.Format(@"Für den Artikel {0}/{1} ist kein EAS Material hinterlegt!", sDBDateiLokObj.getArtikel_Nr(), sDBDateiLokObj.getIArtNr()), m_strORProtokoll, true);
                                    }
                                }

                                Artikel.STDSaison = "XXX";
                                using (MiroRo.Basisdaten.AI_Saison sObjSaison = MiroRo.Basisdaten.AI_Saison.getObject(sDBDateiLokObj.getSaison()))
                                {
                                    List<int> aSTDSaison = sObjSaison.getSTDSaison();
                                    if (aSTDSaison.Count > 0)
                                    {
                                        Artikel.STDSaison = aSTDSaison[0].ToString();
                                    }
                                    else
                                    {
                                        TaldeVik.DBCode.Write_Prot(string.Format(@"Für den Artikel {0}/{1} ist keine STD Saison hinterlegt!", sDBDateiLokObj.getArtikel_Nr(), sDBDateiLokObj.getIArtNr()), m_strORProtokoll, true);
                                    }
                                }

                                Artikel.EASWarengruppenNr = "XXX";
                                using (MiroRo.Basisdaten.AI_Warengruppe sObjWgrp = MiroRo.Basisdaten.AI_Warengruppe.getObject(sDBDateiLokObj.getWarGrp()))
                                {
                                    List<int> aEASWgrp = sObjWgrp.getEASWgrp();
                                    if (aEASWgrp.Count > 0)
                                    {
                                        Artikel.EASWarengruppenNr = aEASWgrp[0].ToString();
                                    }
                                    else
                                    {
                                        TaldeVik.DBCode.Write_Prot(string.Format(@"Für den Artikel {0}/{1} ist keine EAS Warengruppe hinterlegt!", sDBDateiLokObj.getArtikel_Nr(), sDBDateiLokObj.getIArtNr()), m_strORProtokoll, true);
                                    }
                                }

                                // Besides the mapped EAS value, the article's own product group
                                // number and name are exported as they are stored.
                                Artikel.ERPWarengruppenNr = sDBDateiLokObj.getWarGrp().TrimEnd(new char[0]);
                                Artikel.ERPWarengruppenName = sDBDateiLokObj.getWarGrpBez().TrimEnd(new char[0]);

                                Artikel.HisFarbTextErweitert = sDBDateiLokObj.getFarbTxt().TrimEnd(new char[0]);
                                Artikel.HisMaterialTextErweitert = sDBDateiLokObj.getMaterialTxt().TrimEnd(new char[0]);
                                Artikel.HisWeiteTextErweitert = sDBDateiLokObj.getWeiteTxt().TrimEnd(new char[0]);

                                // Custom property export depends on iCustPropExport. A value of 0
                                // or less exports none; 3 and 4 export only IDs listed in
                                // m_listCustPropExportIDs; 2 and 4 drop properties that end up
                                // with no value at all.
                                Artikel.Custproperties = new AI_dorraTorArtikelCustProperties();
                                ArrayList aStructCustObjDef = new ArrayList();
                                // Keyed by property ID, so the properties go out sorted by ID. A
                                // second property with the same ID makes Add throw, and the catch
                                // then skips the whole article.
                                SortedList<string, AI_dorraTorArtikelCustProperty> sortListCust = new SortedList<string, AI_dorraTorArtikelCustProperty>();
                                if ((m_Einstellungen.iCustPropExport > 0) && (sDBDateiLokObj.getAllPropertyPropertiesForIShopExport(aStructCustObjDef) >= 1))
                                {

                                    for (int iCt = 0; iCt < aStructCustObjDef.Count; iCt++)
                                    {
                                        MiroRo.Artikel.AI_Artikel.STRUCT_HISCustExport aCustomPropertyDefinition = (MiroRo.Artikel.AI_Artikel.STRUCT_HISCustExport)aStructCustObjDef[iCt];

                                        if (m_Einstellungen.iCustPropExport == 3 || m_Einstellungen.iCustPropExport == 4)
                                        {
                                            if (!m_listCustPropExportIDs.Contains(aCustomPropertyDefinition.ID))
                                            {
                                                continue;
                                            }
                                        }

                                        string[] sArrMeldText = null;
                                        strArtPropTiefMehr = string.Empty;
                                        strArtPropTiefMinder = string.Empty;
                                        SortedList<string,string> sortListArtPropUebergroesseMehr = null;
                                        strArtPropUebergroesseMehr = string.Empty;


                                        /// 28.10.2016
                                        /// Standard-Mapping der BK-EK Merkmale mit dem Mapping aus der Datei PropertyMappings.xml
                                        if (aCustomPropertyDefinition.strValue1.Trim() == string.Empty && aCustomPropertyDefinition.strValue2.Trim() == string.Empty)
                                        {
                                            // Only properties whose own two values are both blank
                                            // are mapped. The definition's getMapping4Export
                                            // derives values from the article's attributes into
                                            // strArtPropTiefMehr and strArtPropTiefMinder.
                                            // Properties without a definition in aCustPropDefs
                                            // keep their blank values.
                                            if (aCustPropDefs.ContainsKey(aCustomPropertyDefinition.ID))
                                            {
                                                aCustPropDefs[aCustomPropertyDefinition.ID].getMapping4Export(
                                                                                                              ref strArtPropTiefMehr,
                                                                                                              ref strArtPropTiefMinder,
                                                                                                              ref sortListArtPropUebergroesseMehr,
                                                                                                              ref strArtPropUebergroesseMehr,
                                                                                                              sDBDateiLokObj.getWarGrp(),
                                                                                                              sDBDateiLokObj.getArt(),
                                                                                                              sDBDateiLokObj.getFarbe(),
                                                                                                              sDBDateiLokObj.getKennNr(),
                                                                                                              sDBDateiLokObj.getSignal1(),
                                                                                                              sDBDateiLokObj.getSignal2(),
                                                                                                              sDBDateiLokObj.getSignal3(),
                                                                                                              sDBDateiLokObj.getForm(),
                                                                                                              sDBDateiLokObj.getMarke(),
                                                                                                              sDBDateiLokObj.getLieferant(),
                                                                                                              sDBDateiLokObj.getBezugNr(),
                                                                                                              sDBDateiLokObj.getMaterial(),
                                                                                                              sDBDateiLokObj.getPreisKlass(),
                                                                                                              sDBDateiLokObj.getSaison(),
                                                                                                              sDBDateiLokObj.getWeite(),
                                                                                                              sDBDateiLokObj.getZielGrp(),
                                                                                                              sDBDateiLokObj.getHerkunftlandISO().TrimEnd(new char[0]),
                                                                                                              sArrMeldText
                                                                                                             );
                                            }
                                        }


                                        // In modes 2 and 4 a property is dropped when neither its
                                        // own values nor the mapped ones are filled. Modes 1 and 3
                                        // also export blank properties.
                                        if (m_Einstellungen.iCustPropExport == 2 || m_Einstellungen.iCustPropExport == 4)
                                        {
                                            /// 16.08.2016 Startprüfung, ob Artikeleigenschaft gefüllt ist wert 1 und 2 kommen aus den exportierbaren Space
                                            /// Es können nur Space exportiert werden die KEINE Werte haben
                                            if (
                                                    aCustomPropertyDefinition.strValue1.Trim() == string.Empty
                                                    && aCustomPropertyDefinition.strValue2.Trim() == string.Empty
                                                    && strArtPropTiefMehr.Trim() == string.Empty
                                                    && strArtPropTiefMinder.Trim() == string.Empty
                                                )
                                            {
                                                continue;
                                            }
                                        }

                                        /// 16.08.2016 Wenn die Artikelzeigenschaft Space hat, aus der Definition holen und in den Export schreiben.
                                        /// Patch - Wert 1 kommt als Default aus der MD089
                                        AI_dorraTorArtikelCustProperty Property = new AI_dorraTorArtikelCustProperty();
                                        Property.ID = aCustomPropertyDefinition.ID;
                                        // The property's own value wins, and a mapped value is
                                        // used only when the own value is blank. Example: Value1
                                        // "" with mapped "red" gives "red", while Value1 "blue"
                                        // stays "blue".
                                        Property.Value1 = aCustomPropertyDefinition.strValue1.TrimEnd(new char[0]);
                                        if (Property.Value1.Trim() == string.Empty && strArtPropTiefMehr != string.Empty)
                                        {
                                            Property.Value1 = strArtPropTiefMehr.TrimEnd(new char[0]);
                                        }
                                        Property.Value2 = aCustomPropertyDefinition.strValue2.TrimEnd(new char[0]);
                                        if (Property.Value2.Trim() == string.Empty && strArtPropTiefMinder != string.Empty)
                                        {
                                            Property.Value2 = strArtPropTiefMinder.TrimEnd(new char[0]);
                                        }

                                        sortListCust.Add(Property.ID, Property);
                                    }
                                }

                                // Takes the values of the sorted list, so properties go out in
                                // ascending ID order. An article without properties gets an empty
                                // array.
                                Artikel.Custproperties.CustProperty = (new System.Collections.Generic.List<AI_dorraTorArtikelCustProperty>(sortListCust.Values)).ToArray();

                                #endregion

                                // Only articles that passed every filter reach this point. The
                                // counter, the picture list and the article list grow together,
                                // one entry per exported article.
                                iArtikelzaehler++;
                                listBilderListe.Add(strIArtNr);

                                aListArtikel.Add(Artikel);
                            }
                            else
                            {
                                // An article that does not load as valid is skipped silently. The
                                // record is advanced here because continue bypasses the HISSkip at
                                // the bottom of the loop.
                                sDBDatei_ISHOPART.HISSkip();
                                continue;
                            }
                        }
                        catch (Exception Ex)
                        {
                            string strArtikel = "";
                            // Codes above 999999 hold the article number in their last six digits;
                            // for example 15000123 gives 000123. Setup codes such as 12 give no
                            // article number.
                            if (iFStatus > 999999)
                            {
                                strArtikel = (iFStatus%1000000).ToString().PadLeft(6, '0');                                
                            }

                            TaldeVik.DBCode.Write_Prot("Fehler bei Export eines Artikels! FehlerCode: " + iFStatus.ToString() + (strArtikel != string.Empty ? " IArtNr: " + strArtikel : "") + "\r\n" + Ex.ToString(), strDebugDatei, true);
                            // Reset so that the next article does not start with the failed
                            // article's code. The loop then moves on to the next record.
                            iFStatus = 0;
                        }

                        // The regular advance, both for articles that were added and for articles
                        // that failed in the catch.
                        sDBDatei_ISHOPART.HISSkip();
                    }
                }

                sObjFil.Dispose();

                // The article array is built even when no article passed the filters; it is then
                // empty.
                Export.Artikeldaten = new AI_dorraTorArtikeldaten();
                Export.Artikeldaten.Artikel = new AI_dorraTorArtikel[aListArtikel.Count];
                for (int iCt = 0; iCt < aListArtikel.Count; iCt++)
                {
                    Export.Artikeldaten.Artikel[iCt] = aListArtikel[iCt];
                }

                // Each article file is closed only if it is still valid. The shop-level files were
                // already closed before the loop.
                if (sDBDatei_ISHOPART.isValid())
                {
                    sDBDatei_ISHOPART.close();
                }

                if (sDBDatei_ISHOPAKA.isValid())
                {
                    sDBDatei_ISHOPAKA.close();
                }

                if (sDBDatei_ISHOPATX.isValid())
                {
                    sDBDatei_ISHOPATX.close();
                }

                if (sDBDatei_ISHOPFIL.isValid())
                {
                    sDBDatei_ISHOPFIL.close();
                }

                if (sDBDatei_Componist.isValid())
                {
                    sDBDatei_Componist.close();
                }

                if (sDBDatei_Componist2.isValid())
                {
                    sDBDatei_Componist2.close();
                }

                if (sDBDatei_Componist3.isValid())
                {
                    sDBDatei_Componist3.close();
                }

                if (sDBDatei_Artikel.isValid())
                {
                    sDBDatei_Artikel.close();
                }

                if (sDBDatei_EAN13.isValid())
                {
                    sDBDatei_EAN13.close();
                }

                // 31 marks that the article phase has finished and the protocol summary has
                // started.
                iFStatus = 31;



                // The duplicate report is written only when the list holds more than one article
                // number. Each entry is reloaded from the article master to log its article
                // number, manufacturer number and season; numbers whose article fails to load are
                // left out.
                if (sortListDebugSaisonToEANs.Count > 1)
                {
                    TaldeVik.DBCode.Write_Prot(string.Format(@"Folgende Artikel haben doppelte EANs und sind nicht ausgespielt worden!:"), m_strORProtokoll, true);

                    using (MiroRo.Artikel.AI_Artikel sArtikelObj = new MiroRo.Artikel.AI_Artikel())
                    {
                        foreach (KeyValuePair<string, string> aKeyValuePair in sortListDebugSaisonToEANs)
                        {
                            if (sArtikelObj.loadWithIArtNr(aKeyValuePair.Key))
                            {
                                int iTempSaison = sArtikelObj.getSaison();
                                string strTempArtikelNr = sArtikelObj.getArtikel_Nr();
                                string strTempFabrikNr = sArtikelObj.getLiefNr().Trim();

                                TaldeVik.DBCode.Write_Prot(string.Format(@"Artikel: {0} / {1}  FabNr. {2}  Saison {3}", strTempArtikelNr, aKeyValuePair.Key, strTempFabrikNr, iTempSaison.ToString()), m_strORProtokoll, true);
                            }
                        }
                    }
                }
                
                // Each manufacturer number with a blank ILN is listed once, in ascending key
                // order.
                if (sortListDebugHerstellerNichtGefunden.Count > 0)
                {
                    TaldeVik.DBCode.Write_Prot(string.Format(@"Folgende Hersteller haben keine GLN:"), m_strORProtokoll, true);

                    foreach (KeyValuePair<string, string> aKeyValuePair in sortListDebugHerstellerNichtGefunden)
                    {
                        TaldeVik.DBCode.Write_Prot(string.Format(@"Hersteller: {0}", aKeyValuePair.Key), m_strORProtokoll, true);
                    }
                }

                // Same report for supplier numbers whose ILN is blank.
                if (sortListDebugLieferantenNichtGefunden.Count > 0)
                {
                    TaldeVik.DBCode.Write_Prot(string.Format(@"Folgende Lieferanten haben keine GLN:"), m_strORProtokoll, true);

                    foreach (KeyValuePair<string, string> aKeyValuePair in sortListDebugLieferantenNichtGefunden)
                    {
                        TaldeVik.DBCode.Write_Prot(string.Format(@"Lieferant: {0}", aKeyValuePair.Key), m_strORProtokoll, true);
                    }
                }
            }
            catch (Exception e) { TaldeVik.DBCode.Write_Prot(e.ToString(), strDebugDatei, true); iReturn = 0; }
            finally
            {
                // Closing is wrapped in its own try, so a failure while closing the form cannot
                // replace the export's result or stop the mail below.
                if (sActWaitForm != null) { try { sActWaitForm.Close(); sActWaitForm.Dispose(); } catch { } }

                // Written on every exit, so the protocol gets an end line on success, on an early
                // return and after an exception.
                TaldeVik.DBCode.Write_Prot("Ende dorraTor-Export", m_strORProtokoll, true);

                // The protocol is mailed to the configured To, CC and BCC addresses. The shop's
                // company text is in the subject and is empty when the shop record was never read.
                if (File.Exists(m_strORProtokoll))
                {
                    // Protokolldatei per Mail versenden
                    VelnoVan.GlobaleFunktionen.sendEmail(m_Einstellungen.strMailTo, m_Einstellungen.strMailToCC, m_Einstellungen.strMailToBCC, string.Format(@"dorraTor Export für Mandant {0}", strOR_Firma), @"Guten Tag,\n\nBitte kontrollieren Sie den Anhang auf mögliche Fehler!\n\nSyvono Informatik GmbH", m_strORProtokoll, "");
                }
            }

            // Reached only when no early return was taken: it is 1 on success and 0 after an
            // exception in the outer catch.
            return iReturn;
        }
    }
}
