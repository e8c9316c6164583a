/*
 * Builds fixed-width article, barcode and size-price export files per client and branch, a
 * semicolon-separated customer file per client, and two reduction files, and keeps shadow tables
 * (SALAARTI, SALAGRPR, SALAKUND) that hold what was last exported. DatenAufbereiten and
 * KundenAufbereiten compare each source row with its shadow row and write only new or changed
 * records. They stamp every visited shadow row with the run's timestamp in PRUEFDAT and, unless a
 * reset was requested, then export as deleted and drop every shadow row of a selected client whose
 * stamp is older. KomplettdatenExportieren rewrites the whole exported state from the shadow
 * tables behind a reset header, and exportiereSonderReduzierungSalamander writes reduction headers
 * and positions whose INT_STATUS is below 10 and raises it by 10. The private writers
 * ArtikelExport, BarcodeExport and the two GroessenPreiseExport overloads lay out every article,
 * barcode and price line, and KundenExport every customer line.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TaldeVik;

namespace MiroRo.BackOffice
{
    /// <summary>
    /// Every member is static and keeps no state between calls; each public method opens its own
    /// DBDatei tables and StreamWriters and, on its normal path, closes and disposes them before
    /// returning, so successive calls affect each other only through the rows left in the shadow
    /// tables and the files written.
    /// </summary>
    public static class AI_BackofficeLogwareExport
    {
        /// <summary>
        /// Prices of one article for one branch, indexed by size position: slot i holds the price
        /// of size number GrVon + i, so slot 0 is the first size. The 40 slots match the
        /// GROESSE1..GROESSE40 and PREIS1..PREIS40 columns of SALAGRPR; only the first Anzahl slots
        /// are compared, stored or written to the 043 lines.
        /// </summary>
        private class Preise
        {
            /// <summary>
            /// Currency code written into the 043 price lines, where GroessenPreiseExport pads it
            /// on the left to three characters; it is also compared against the WAEHRUNG column of
            /// SALAGRPR.
            /// </summary>
            public string Waehrung = "";
            /// <summary>
            /// Number of size slots in use; it becomes the two-digit count field of the 043 line
            /// and the ANZAHL column of SALAGRPR.
            /// </summary>
            public int Anzahl;
            public double[] PreiseHeute = new double[40];
            public double[] PreiseMorgen = new double[40];
            /// <summary>
            /// Set when at least one size has a different price for the following day; it makes
            /// DatenAufbereiten store a second dated SALAGRPR row and GroessenPreiseExport write a
            /// second 043 type 2 line dated the next day.
            /// </summary>
            public bool bPreiseMorgen = false;
            /// <summary>
            /// Set when the comparison with SALAGRPR found a difference; a later branch that reuses
            /// this same object reads it to decide whether its old prices must be deleted first.
            /// </summary>
            public bool bExportieren = false;
            /// <summary>
            /// Starts as true, so GroessenPreiseExport puts a 043 type 5 delete line before the new
            /// prices; it is cleared when the article has no "000" price row yet and in
            /// KomplettdatenExportieren, where the type 1 header line already starts from nothing.
            /// </summary>
            public bool bAltePreiseLoeschen = true;
        }

        #region Formate und Konstanten

        // Logware SA Format 47
        // --------------------

        // 01-02 Modulkennziffer          -> 047
        // 03-03 Satzart                  -> 0 (Deaktivierung), 1(Einlesen: evt. bestehende Daten werden gelöscht,
        //                                      alle nachfolgenden vollständig eingelesen) ,2 (Stammdaten werden ergänzt,
        //                                      vorhandene Stammdaten werden überschrieben, Integritätsprüfung Preisgruppe),
        //                                      5 (nur Löschen: IArtNr bestimmt, was gelöscht wird)
        // 04-15 Datum                    -> aktivierungsdatum
        // 16-35 AnkerArtikelnummer       -> Artikelnummer der Basisrechnerkasse wird verwendet, wenn Import über Kommunikation mit LW-SA  
        //                                   möglich, wenn nicht, dann wird für beide Artikelnr. der Anker www. genutzt (EAN101db, Präfix www.)
        // 36-55 Artikelnummer            -> Artikelnummer der Zielkasse, wenn Import über Kommunikation mit LW-SA
        //                                   möglich, wenn nicht, dann wird für beide Artikelnr. der Anker verwendet und der Export-Ausgabepfad gewechselt
        //                                   (EAN101db, Präfix www.)
        // 56-59 Artikelsaison            -> Artikelsaison
        // 60-61 Bekleidungsgruppe        -> Anzahl Cent (für die Schuhgrößen)
        // 62-66 Bekleidungsart           -> unbelegt
        // 67-71 Bekleidungsart2          -> unbelegt
        // 72-79 Gerät                    -> unbelegt
        // 80-97 Bezeichnung              -> gekürzte Artikelbezeichnung
        // 98-109 EK                       -> unbelegt
        // 110-121 MischEK                 -> Mischeinkaufspreis (EK)
        // 122-123 Grundmarge              -> unbelegt
        // 124-124 Serienpreis             -> unbelegt
        // 125-125 Rabattoption            -> unbelegt
        // 126-126 Vaterartikel            -> unbelegt
        // 127-128 Mwst                    -> logC-index = 01: 7%, 02: 13%, 03: 16%, 04: 19%, 05: 20% 
        // 129-129 ZentraleEK_AwP          -> unbelegt
        // 130-130 DezentraleVK_AwP        -> unbelegt
        // 131-131 Aktivitätskennziffer    -> 0 (aktiv in ... (zentral oder dezentral)), 1
        // 135-154 Lieferante              -> 20 Stelle alphanumerisch
        // 156-155 Fabrikartikelnummer     -> 20 Stelle alphanumerisch
        // 156-161 Lieferantenummer        -> 6 Stelle alphanumerisch
        // 162-167 Zolltarifnummer         -> Die Zolltarifnummer, 6 Stelle alphanumerisch
        // 168-172 Währung
        // 173-181 unbelegt
        // 182-185 Langbezeichnung         -> unbelegt
        // 186-189 ZolltarifGruppe         -> unbelegt
        // 190-194 Jahr                    -> unbelegt

        // Logware SA Format 43
        // --------------------

        // 01-02 Modulkennziffer          -> 043
        // 03-03 Satzart                  -> 0 (Deaktivierung), 1(Einlesen: evt. bestehende Daten werden gelöscht,
        //                                      alle nachfolgenden vollständig eingelesen) ,2 (Stammdaten werden ergänzt,
        //                                      vorhandene Stammdaten und Preise  werden überschrieben)
        //                                                          5 (nur Löschen vorhandene Größen / Preise: (Integrität: 
        //                                                          IArtNr muss für die betreffende Filiale in der Liste der Artikel (Format 47) vorhanden
        //                                                          ArtikelNr ausgefüllt sein Größen/Preise werden nicht gelöscht)
        // 04-15 Datum                    -> aktivierungsdatum
        // 16-35 AnkerArtikelnummer       -> Artikelnummer der Basisrechnerkasse wird verwendet, wenn Import über Kommunikation mit LW-SA  
        //                                   möglich, wenn nicht, dann wird für beide Artikelnr. der Anker www. genutzt (EAN101db, Präfix www.)
        // 36-55 Artikelnummer            -> Artikelnummer der Zielkasse, wenn Import über Kommunikation mit LW-SA
        //                                   möglich, wenn nicht, dann wird für beide Artikelnr. der Anker verwendet und der Export-Ausgabepfad gewechselt
        //                                   (EAN101db, Präfix www.)
        // 56-57 Waehrung                 -> Währung
        // 58-xx Ab hier n x 18 Bytes für Groesse & Preis

        // Logware SA Format 014
        // ---------------------

        // 01-02 Modulkennziffer          -> 014
        // 03-03 Satzart                  -> 0 (Deaktivierung), 1(Einlesen: evt. bestehende Barcodes werden gelöscht,
        //                                      alle nachfolgenden vollständig eingelesen) ,2 (im Kassensystem neu bzw. geänderte Barcodes mit
        //                                      al diesen Satzarten werden in LW-SA dipatchet
        //                                                          5 (nur Löschen Barcode) 
        // 04-15 Datum                    -> aktivierungsdatum
        // 16-35 Ankerbarcode             -> Ankerbarcode / vom reg Logware System zugewiesener EAN, Barcode / vom Logware System zugewiesener EAN, 
        //                              mögliche Barcodetypen -> EAN,Code39, Code128. BisDatum ggf. zum Löschen verwenden
        //                                   
        // 36-55 Artikelnummer            -> die Artikelnummer des zugeordneten Barcodes, wenn Ankerbarcodes mit Code39 o code128
        //                                   so ist die Artikelnummer der im (neuen?/synchronen?) Artikelstamm verwendete EAN / diese muss also in der
        //                                   gleichen Filiale verfügbar sein

        public static void DatenAufbereiten(bool bAutoModus, bool Reset, string[] ExportMandanten, string ExportPfad, BackgroundWorker worker, DoWorkEventArgs e)
        {
            // DatenAufbereiten is the incremental article export. It backs up the two shadow
            // tables, optionally clears them, finds the clients and branches to serve, opens one
            // article and one barcode file per client and one price file per branch, then walks
            // the article master and writes only what differs from SALAARTI and SALAGRPR. Unless
            // Reset is set, a last pass exports as deleted every shadow article row this run did
            // not stamp. worker and e give progress and cancellation; bAutoModus false shows a
            // closing message box.
            TaldeVik.DBDatei pF_ARTI = new DBDatei("SALAARTI");
            TaldeVik.DBDatei pF_GRPR = new DBDatei("SALAGRPR");

            // Source tables: the article master drives the main loop, EAN_CODE supplies extra
            // barcodes per size, FIL_PREI tells whether a branch has its own prices, PREISGRP must
            // hold the article for it to be exported at all, and MANPRGR tells whether the article
            // is assigned to a client and holds its MMISCHEKN value.
            TaldeVik.DBDatei pF_IARTAM = new DBDatei("ARTIKEL");
            TaldeVik.DBDatei pF_EANAM = new DBDatei("EAN_CODE");

            TaldeVik.DBDatei pF_IARTPR = new DBDatei("FIL_PREI");
            TaldeVik.DBDatei pF_PREI = new DBDatei("PREISGRP");
            TaldeVik.DBDatei pF_MANDPR = new DBDatei("MANPRGR");


            // Set to strNow further down; every SALAARTI and SALAGRPR row visited in this run gets
            // this value in PRUEFDAT, which is what the closing pass uses to tell visited rows
            // from stale ones.
            string strPruefDatum;
            string strIArtNr, strArtikelNr, strKatNr, strSaison, strArtikelNr_Kasse, strVSS;
            string strWarengruppe, strBezeichnung, strLiefNr, strLiefName, strFabrikartikelNr, strZolltarif, strMwstIndex, strMandant, strBarcode;


            double dMischEKB;
            bool bUsaSalamander;
            string[] ArtikelGroessen;
            int iGrVon = 0; int iGrBis = 0;
            string strWaehrung;

            Int32 k, cnt, maxcnt;


            using (MiroRo.Misc.AI_Einstellungen Einstellungen = new MiroRo.Misc.AI_Einstellungen())
            {
                bUsaSalamander = Einstellungen.getSalamander();
            }
            // Starting values only; both are replaced by the column widths read at the select step
            // before any article is processed.
            int iCydetecLen = 20;
            int iCydetecLen2 = 20;


            // One timestamp serves as backup folder name, file-name suffix and PRUEFDAT stamp. Its
            // yyyyMMddHHmmss layout makes an ordinal text comparison agree with time order, which
            // the closing pass relies on.
            String strNow = System.DateTime.Now.ToString("yyyyMMddHHmmss");

            // The database folder, its Backup subfolder and a subfolder named after strNow are
            // created as needed, and the two shadow tables are copied there before any row
            // changes, so the state before this run can be restored. File.Copy throws if a source
            // file is missing, which ends the run before any export file is opened.
            string strDBFPath = TaldeVik.DBCode.GetDBF();
            if (!System.IO.Directory.Exists(strDBFPath))
            {
                System.IO.Directory.CreateDirectory(strDBFPath);
            }

            strDBFPath += "Backup\\";
            if (!System.IO.Directory.Exists(strDBFPath))
            {
                System.IO.Directory.CreateDirectory(strDBFPath);
            }

            strDBFPath = strDBFPath + strNow + "\\";
            if (!System.IO.Directory.Exists(strDBFPath))
            {
                System.IO.Directory.CreateDirectory(strDBFPath);
            }

            System.IO.File.Copy(TaldeVik.DBCode.GetDBF() + "SALAARTI.DBF", strDBFPath + "SALAARTI.DBF");
            System.IO.File.Copy(TaldeVik.DBCode.GetDBF() + "SALAGRPR.DBF", strDBFPath + "SALAGRPR.DBF");


            strPruefDatum = strNow;

            // Activation date for the records: a run up to 18:59 uses today, a run from 19:00 on
            // uses the next day. tomorrow is always one day after that, so a run at 19:05 dates
            // current prices for the next day and follow-up prices for the day after.
            DateTime date = (System.DateTime.Now.Hour <= 18) ? DateTime.Now : System.DateTime.Now.AddDays(1);
            DateTime tomorrow = date.AddDays(1);

            // A reset clears the shadow tables, so every article later counts as new (k = 2) and
            // is written in full; the type 1 header lines written when the files open tell the
            // receiver to drop its existing data.
            if (Reset)
            {
                // default(string[]) is null, so a null or empty client list means all clients and
                // the whole table is zapped; otherwise only rows whose MANDANT equals a listed
                // number are deleted one by one.
                if ((ExportMandanten == default(string[])) || ExportMandanten.Length == 0)
                {
                    pF_ARTI.zap();
                    pF_GRPR.zap();
                }
                else
                {
                    pF_ARTI.HISTop();
                    while (!pF_ARTI.eof())
                    {
                        // The stored MANDANT text is compared exactly as GetStr returns it, so a
                        // listed number must match the column's width and padding to be found.
                        if (Array.Exists(ExportMandanten, element => element == pF_ARTI.GetStr("MANDANT")))
                        {
                            pF_ARTI.HISLock();
                            pF_ARTI.LoeschSatz();
                            pF_ARTI.unlock();
                        }
                        pF_ARTI.HISSkip();
                    }
                    pF_GRPR.HISTop();

                    while (!pF_GRPR.eof())
                    {
                        if (Array.Exists(ExportMandanten, element => element == pF_GRPR.GetStr("MANDANT")))
                        {
                            pF_GRPR.HISLock();
                            pF_GRPR.LoeschSatz();
                            pF_GRPR.unlock();
                        }
                        pF_GRPR.HISSkip();
                    }
                }
            }

            #region Mandanten/Filiale

            // A branch is served only if one of its cash registers qualifies: with the
            // getSalamander setting every register counts, otherwise only those with transfer type
            // "S" and other-register kind 1. The register must also have data return switched on,
            // be active and name a non-blank branch; each branch number is listed once.
            List<string> FilialNrList = new List<string>();

            foreach (MiroRo.Basisdaten.AI_Kasse Kasse in MiroRo.Basisdaten.AI_Kasse.getObjList())
            {
                if (bUsaSalamander || (Kasse.getUebertragungsArt() == "S" && Kasse.getSonstigeKasseArt() == 1))
                {
                    if (Kasse.getDatenZurueckuebertragen() && !Kasse.getInaktiv() && Kasse.getFiliale().Trim() != String.Empty)
                    {
                        if (FilialNrList.Contains(Kasse.getFiliale()) == false)
                        {
                            FilialNrList.Add(Kasse.getFiliale());
                        }
                    }
                }
            }

            // Groups the served branches under the client each branch belongs to; clients without
            // a served branch get no entry and so no export files.
            MiroRo.Basisdaten.AI_Filiale[] Filialen = MiroRo.Basisdaten.AI_Filiale.getObjList();
            Dictionary<string, List<string>> MandantenFiliale = new Dictionary<string, List<string>>();
            foreach (MiroRo.Basisdaten.AI_Filiale Filiale in Filialen)
            {
                string lFilial = Filiale.getNummer();
                strMandant = Filiale.getMandant();
                if (FilialNrList.Contains(lFilial))
                {
                    if (!MandantenFiliale.ContainsKey(strMandant)) { MandantenFiliale.Add(strMandant, new List<String>()); }
                    MandantenFiliale[strMandant].Add(lFilial);
                }
            }
            // Keeps a client when it has served branches and either no client filter was given or
            // its number is in ExportMandanten; the main loop works only on this list.
            List<MiroRo.Basisdaten.AI_Mandant> Mandanten = new List<MiroRo.Basisdaten.AI_Mandant>();
            foreach (MiroRo.Basisdaten.AI_Mandant Mandant in MiroRo.Basisdaten.AI_Mandant.getObjList())
            {
                if (MandantenFiliale.ContainsKey(Mandant.getNummer()))
                {
                    if ((ExportMandanten == default(string[])) || ExportMandanten.Length == 0 || Array.Exists(ExportMandanten, element => element == Mandant.getNummer()))
                    {
                        Mandanten.Add(Mandant);
                    }
                }
            }


            #endregion Mandanten/Filiale


            MiroRo.Artikel.AI_Artikel Artikelstamm = new MiroRo.Artikel.AI_Artikel();

            // Each select sets the index that the later HISSeek and seek calls search, so the key
            // strings built below (IArtNr + client, IArtNr + client + branch, client + IArtNr)
            // must follow these indexes.
            pF_ARTI.select("SALAARTI");
            pF_GRPR.select("SALAGRPR");
            pF_IARTAM.select("IARTNR");
            pF_EANAM.select("EAN_IART");
            pF_IARTPR.select("FIL_PREI");
            pF_PREI.select("PREISGRP");
            pF_MANDPR.select("MANPRGR");

            // The widths of the LIEFNAME and FABARTNR values as GetStr returns them; the supplier
            // name and factory article number are cut to these lengths so that what Put stores and
            // what GetTrim reads back in the change check can match.
            iCydetecLen = pF_ARTI.GetStr("LIEFNAME").Length;
            iCydetecLen2 = pF_ARTI.GetStr("FABARTNR").Length;

            // File names are built by plain concatenation, so the path must end with a backslash.
            if (!ExportPfad.EndsWith("\\")) { ExportPfad += "\\"; }

            // Writers keyed by client number for articles and barcodes and by branch number for
            // prices; the main loop looks them up by those keys, so every client in Mandanten and
            // every branch in its list needs an entry before the loop starts.
            Dictionary<string, StreamWriter> LogwareArtikelFile = new Dictionary<string, StreamWriter>();
            Dictionary<string, StreamWriter> LogwareBarcodeFile = new Dictionary<string, StreamWriter>();
            Dictionary<string, StreamWriter> LogwarePreisFile = new Dictionary<string, StreamWriter>();

            foreach (MiroRo.Basisdaten.AI_Mandant Mandant in Mandanten)
            {
                if (MandantenFiliale.ContainsKey(Mandant.getNummer()))
                {
                    // A client "01" gets files named like 01_ARTST_ARTIKEL_<strNow>.DAT and
                    // 01_ARTST_BARCODES_<strNow>.DAT in the export folder.
                    LogwareArtikelFile.Add(Mandant.getNummer(), new StreamWriter(string.Format("{0}{1}_ARTST_ARTIKEL_{2}.DAT", ExportPfad, Mandant.getNummer(), strNow)));
                    LogwareBarcodeFile.Add(Mandant.getNummer(), new StreamWriter(string.Format("{0}{1}_ARTST_BARCODES_{2}.DAT", ExportPfad, Mandant.getNummer(), strNow)));

                    // On reset each file starts with a type 1 line carrying only the activation
                    // date and blank fields.
                    if (Reset)
                    {
                        ArtikelExport(LogwareArtikelFile[Mandant.getNummer()], 1, date, "", "", "", "", "", "", "", "", "", "", "", 0);
                        BarcodeExport(LogwareBarcodeFile[Mandant.getNummer()], 1, date, "", "");
                    }
                    foreach (string Filial in MandantenFiliale[Mandant.getNummer()])
                    {
                        // Price files are keyed by branch alone, so a branch listed a second time
                        // reuses the writer and header already made.
                        if (!LogwarePreisFile.ContainsKey(Filial))
                        {
                            LogwarePreisFile.Add(Filial, new StreamWriter(string.Format("{0}{1}_{2}_ARTST_PREISE_{3}.DAT", ExportPfad, Mandant.getNummer(), Filial, strNow)));
                            if (Reset)
                            {
                                // The header passes zero sizes, so the size loop in the writer
                                // never runs and the null arrays are never read.
                                GroessenPreiseExport(LogwarePreisFile[Filial], 1, date, "", "", "", 0, null, null);
                            }
                        }
                    }
                }
            }

            // Progress is cnt * 100 / maxcnt over all article master rows, including the ones
            // skipped below.
            cnt = 0;
            maxcnt = pF_IARTAM.recCount();
            pF_IARTAM.HISTop();
            while (!pF_IARTAM.eof())
            {
                strIArtNr = pF_IARTAM.GetStr("IARTNR");
                // Skips deleted articles, articles with an empty number and articles with no
                // price-group record, up to the end of the file.
                while (!pF_IARTAM.eof() && (pF_IARTAM.deleted() || strIArtNr.Trim() == string.Empty || pF_PREI.HISSeek(strIArtNr) != DBDatei.SUCCESS))
                {
                    cnt++;
                    // A cancel here leaves only the skip loop; the check right after it sees the
                    // still pending request and ends the main loop as well.
                    if (worker.CancellationPending)
                    {
                        e.Cancel = true;
                        break;
                    }
                    worker.ReportProgress(cnt * 100 / maxcnt, strIArtNr); pF_IARTAM.HISSkip();
                    strIArtNr = pF_IARTAM.GetStr("IARTNR");
                }
                // Reached either on a usable article or at end of file after skipping; at end of
                // file the main loop ends here, so the skip at the bottom of the loop is not
                // needed.
                cnt++;
                if (pF_IARTAM.eof() || worker.CancellationPending)
                {
                    if (worker.CancellationPending)
                    {
                        e.Cancel = true;
                        break;
                    }
                    break;
                }
                worker.ReportProgress(cnt * 100 / maxcnt, strIArtNr);

                // Loads the article once; its number, texts, sizes and price groups serve every
                // client and branch below.
                Artikelstamm.loadWithIArtNr(strIArtNr);

                strArtikelNr = Artikelstamm.getArtikel_Nr();
                strKatNr = Artikelstamm.getKatNr().Trim();
                strWarengruppe = Artikelstamm.getWarGrp().Trim();
                strSaison = "";
                strBezeichnung = "";
                strLiefNr = Artikelstamm.getLieferant().Trim();
                strLiefName = Artikelstamm.getLiefBez().Trim();
                // Example: with a column width of 20, a 25-character supplier name keeps its first
                // 20 characters, then trailing blanks are trimmed again.
                strLiefName = strLiefName.Substring(0, Math.Min(iCydetecLen, strLiefName.Length)).Trim();
                strFabrikartikelNr = Artikelstamm.getLiefNr().Trim();
                strFabrikartikelNr = strFabrikartikelNr.Substring(0, Math.Min(iCydetecLen2, strFabrikartikelNr.Length)).Trim();
                strZolltarif = Artikelstamm.getZollTarif().Trim();
                // The VAT value of the article kind is formatted as two digits with a leading
                // zero, so 4 becomes "04", matching the two-character VAT field of the 047 line.
                strMwstIndex = String.Format("{0:D02}", MiroRo.Basisdaten.AI_ArtikelArt.getObject(Artikelstamm.getArt()).getMWST());
                dMischEKB = 0;

                // With the getSalamander setting and a non-blank getBenutzer15 value, the change
                // check is bypassed and the article is rewritten and exported for every client it
                // is assigned to.
                bool lFlagSalamander = (bUsaSalamander && Artikelstamm.getBenutzer15().Trim() != string.Empty);

                // Size numbers run from getGrVon to getGrBis; slot i of ArtikelGroessen holds the
                // print text of size iGrVon + i.
                iGrVon = (int)Artikelstamm.getGrVon();
                iGrBis = (int)Artikelstamm.getGrBis();
                ArtikelGroessen = new string[iGrBis - iGrVon + 1];

                using (MiroRo.Basisdaten.AI_Groessen Groessen = new MiroRo.Basisdaten.AI_Groessen(Artikelstamm.getGroess()))
                {
                    for (int i = iGrVon; i <= iGrBis; i++)
                    {
                        ArtikelGroessen[i - iGrVon] = Groessen.getDruckText(i).Trim();
                    }
                }

                // Trailing blank size texts are dropped by lowering iGrBis. Example: sizes 36 to
                // 46 where only 36 to 42 have text give iGrBis = 42 and seven slots. If every text
                // is blank, iGrBis and the array stay as they were.
                for (int i = ArtikelGroessen.Count() - 1; i >= 0; i--)
                {
                    if (ArtikelGroessen[i].Trim() != string.Empty)
                    {
                        iGrBis = iGrVon + i;
                        break;
                    }
                }

                // Shortens the array so its length always equals iGrBis - iGrVon + 1; later code
                // uses ArtikelGroessen.Count() as the size count.
                if (ArtikelGroessen.Count() != iGrBis - iGrVon + 1) { Array.Resize(ref ArtikelGroessen, iGrBis - iGrVon + 1); }

                foreach (MiroRo.Basisdaten.AI_Mandant Mandant in Mandanten)
                {
                    // k is both a state and the Satzart written: 0 means unchanged, 2 a new shadow
                    // row, 3 a changed row and 5 a removal; only k > 0 produces article and
                    // barcode lines.
                    k = 0;
                    strMandant = Mandant.getNummer();
                    strWaehrung = Mandant.getWaehrung();
                    strArtikelNr_Kasse = string.Empty;

                    // The extra barcode prefix strVSS is set only with the getSalamander setting:
                    // for client "02" a 9-character catalogue number ending in "D" gives its first
                    // 8 characters; for any client other than "06" an 8-character catalogue number
                    // is used as is; otherwise it stays empty and no extra barcode is written.
                    if (bUsaSalamander && strMandant == "02" && strKatNr.Length == 9 && strKatNr.EndsWith("D"))
                    {
                        strVSS = strKatNr.Substring(0, 8);
                    }
                    else if (bUsaSalamander && strMandant != "06" && strKatNr.Length == 8)
                    {
                        strVSS = strKatNr;
                    }
                    else
                    {
                        strVSS = string.Empty;
                    }

                    // A MANPRGR row for client + IArtNr marks the article as assigned to this
                    // client; without it the else branch further down removes the client's shadow
                    // rows and exports deletions.
                    if (pF_MANDPR.HISSeek(strMandant + strIArtNr) == DBDatei.SUCCESS)
                    {
                        using (MiroRo.Basisdaten.AI_Saison Saison = MiroRo.Basisdaten.AI_Saison.getObject(Artikelstamm.getSaison()))
                        {
                            // The season text is shortened to four characters by keeping its first
                            // two and last two, so "ABCDEF" becomes "ABEF"; texts of up to four
                            // characters stay unchanged.
                            strSaison = Saison.getText(false, Convert.ToInt32(Mandant.getSprache())).Trim();
                            if (strSaison.Length > 4) strSaison = strSaison.Substring(0, 2) + strSaison.Substring(strSaison.Length - 2);
                        }
                        // The form index of the article is stored zero-based, so one is added to
                        // fetch the matching AI_Form entry; its text in the client's language
                        // becomes the description.
                        using (MiroRo.Basisdaten.AI_Form Form = MiroRo.Basisdaten.AI_Form.getObject(Artikelstamm.getForm() + 1))
                        {
                            strBezeichnung = Form.getText(false, Convert.ToInt32(Mandant.getSprache())).Trim();
                        }

                        dMischEKB = pF_MANDPR.GetDouble("MMISCHEKN");

                        // No shadow row yet: a new row is appended and locked right away with its
                        // key fields, and k = 2 makes it count as new below.
                        if (pF_ARTI.HISSeek(strIArtNr + strMandant) != DBDatei.SUCCESS)
                        {
                            k = 2;
                            pF_ARTI.NeuAppend();
                            pF_ARTI.HISLock();
                            pF_ARTI.Put("IARTNR", strIArtNr);
                            pF_ARTI.Put("MANDANT", strMandant);
                        }

                        // The article number stored at the last export, read before it is
                        // overwritten; if it differs from the current number, old lines under it
                        // must be deleted on the receiving side.
                        strArtikelNr_Kasse = pF_ARTI.GetTrim("ARTIKELNR");

                        // Any difference in the exported fields, in the size count or in the first
                        // size number counts as a change. VSS and PRUEFDAT are left out of the
                        // check, since they are written either way.
                        if (k == 2 || lFlagSalamander ||
                            pF_ARTI.GetTrim("ARTIKELNR") != strArtikelNr || pF_ARTI.GetTrim("SAISON") != strSaison ||
                            pF_ARTI.GetTrim("WG") != strWarengruppe || pF_ARTI.GetTrim("BEZEICHNUN") != strBezeichnung ||
                            pF_ARTI.GetTrim("WAEHRUNG") != strWaehrung || pF_ARTI.GetTrim("LIEFNR") != strLiefNr ||
                            pF_ARTI.GetTrim("LIEFNAME") != strLiefName || pF_ARTI.GetTrim("FABARTNR") != strFabrikartikelNr ||
                            pF_ARTI.GetTrim("ZOLLTARIF") != strZolltarif || pF_ARTI.GetTrim("MWSTINDEX") != strMwstIndex ||
                            pF_ARTI.GetDouble("MMISCHEK") != dMischEKB || pF_ARTI.GetInt("ANZAHL") != ArtikelGroessen.Count() ||
                            pF_ARTI.GetInt("GRANF") != iGrVon)
                        {
                            // A new row is still locked from the append, so only an existing row
                            // is locked here.
                            if (k != 2) pF_ARTI.HISLock();

                            pF_ARTI.Put("ARTIKELNR", strArtikelNr);
                            pF_ARTI.Put("SAISON", strSaison);
                            pF_ARTI.Put("WG", strWarengruppe);
                            pF_ARTI.Put("BEZEICHNUN", strBezeichnung);
                            pF_ARTI.Put("WAEHRUNG", strWaehrung);
                            pF_ARTI.Put("LIEFNR", strLiefNr);
                            pF_ARTI.Put("LIEFNAME", strLiefName);
                            pF_ARTI.Put("FABARTNR", strFabrikartikelNr);
                            pF_ARTI.Put("ZOLLTARIF", strZolltarif);
                            pF_ARTI.Put("MWSTINDEX", strMwstIndex);
                            pF_ARTI.Put("MMISCHEK", dMischEKB);
                            pF_ARTI.Put("VSS", strVSS);
                            pF_ARTI.Put("ANZAHL", ArtikelGroessen.Count());
                            pF_ARTI.Put("GRANF", iGrVon);
                            // All 40 size columns are written, blanking those past the count, so
                            // sizes left over from a longer earlier range cannot survive.
                            for (int i = 0; i < 40; i++)
                            {
                                if (i < ArtikelGroessen.Count())
                                {
                                    pF_ARTI.Put("GROESSE" + Convert.ToString(i + 1), ArtikelGroessen[i]);
                                }
                                else
                                {
                                    pF_ARTI.Put("GROESSE" + Convert.ToString(i + 1), "");
                                }
                            }
                            pF_ARTI.Put("PRUEFDAT", strPruefDatum);
                            pF_ARTI.unlock();

                            // Only an existing row becomes k = 3; a new row keeps k = 2.
                            if (k == 0) { k = 3; }
                        }
                        else
                        {
                            // Unchanged articles are still stamped, so the closing pass does not
                            // take them as deleted, and VSS is refreshed without causing an
                            // export.
                            pF_ARTI.HISLock();
                            pF_ARTI.Put("PRUEFDAT", strPruefDatum);
                            pF_ARTI.Put("VSS", strVSS);
                            pF_ARTI.unlock();
                        }

                        if (k > 0)
                        {
                            // When a changed article also changed its number, a type 5 line under
                            // the old number removes it and a type 2 line adds it under the new
                            // number. An empty stored number means nothing needs removing.
                            if (k == 3 & !(strArtikelNr_Kasse == string.Empty | strArtikelNr_Kasse == strArtikelNr))
                            {
                                ArtikelExport(LogwareArtikelFile[strMandant], 5, date, strIArtNr, strArtikelNr_Kasse, strSaison, strWarengruppe, strBezeichnung, strWaehrung,
                                    strLiefNr, strLiefName, strFabrikartikelNr, strZolltarif, strMwstIndex, dMischEKB);
                                ArtikelExport(LogwareArtikelFile[strMandant], 2, date, strIArtNr, strArtikelNr, strSaison, strWarengruppe, strBezeichnung, strWaehrung,
                                    strLiefNr, strLiefName, strFabrikartikelNr, strZolltarif, strMwstIndex, dMischEKB);
                            }
                            else
                            {
                                ArtikelExport(LogwareArtikelFile[strMandant], k, date, strIArtNr, strArtikelNr, strSaison, strWarengruppe, strBezeichnung, strWaehrung,
                                    strLiefNr, strLiefName, strFabrikartikelNr, strZolltarif, strMwstIndex, dMischEKB);
                            }


                            // Every size gets a barcode line mapping the unchanged IArtNr followed
                            // by the size text to the article number followed by the same size
                            // text; with a VSS prefix a second line maps VSS plus size to the same
                            // target.
                            for (int i = 0; i < ArtikelGroessen.Count(); i++)
                            {
                                BarcodeExport(LogwareBarcodeFile[strMandant], k, date, strIArtNr + ArtikelGroessen[i], strArtikelNr + ArtikelGroessen[i]);
                                if (strVSS != string.Empty)
                                {
                                    BarcodeExport(LogwareBarcodeFile[strMandant], k, date, strVSS + ArtikelGroessen[i], strArtikelNr + ArtikelGroessen[i]);
                                }
                            }
                            // EAN_CODE rows of this article follow one another under the EAN_IART
                            // index, so the loop reads from the first match until IARTNR changes
                            // or the file ends.
                            if (pF_EANAM.seek(strIArtNr) == DBDatei.SUCCESS)
                            {
                                while (!pF_EANAM.eof() && pF_EANAM.GetStr("IARTNR") == strIArtNr)
                                {
                                    strBarcode = pF_EANAM.GetTrim("CODE");
                                    string strGroesse = pF_EANAM.GetTrim("GROESSE");
                                    if (strBarcode != string.Empty && strGroesse != string.Empty)
                                    {
                                        // GROESSE holds a size number; the code is exported only
                                        // if it falls inside the trimmed size range, and it then
                                        // points to the article number plus that size's print
                                        // text. Codes without a size are skipped.
                                        int lGrNr = Convert.ToInt32(strGroesse);
                                        if (lGrNr >= iGrVon && lGrNr <= (iGrVon + ArtikelGroessen.Count() - 1))
                                        {
                                            BarcodeExport(LogwareBarcodeFile[strMandant], k, date, strBarcode, strArtikelNr + ArtikelGroessen[lGrNr - iGrVon]);
                                        }
                                    }
                                    pF_EANAM.HISSkip();
                                }
                            }
                        }

                        // Prices computed for the first branch of this client that has no own
                        // prices; later such branches reuse this same object instead of computing
                        // again. It is reset for each client.
                        Preise Vorverkauf = null;

                        if (MandantenFiliale.ContainsKey(strMandant))
                        {
                            foreach (string lFiliale in MandantenFiliale[strMandant])
                            {
                                Preise Filialpreise = new Preise();
                                Filialpreise.Waehrung = Mandant.getWaehrung();

                                bool lFlagStammPreis = false;
                                bool lFlagAltePreiseLoeschen = false;
                                bool lFlagExport = false;
                                bool lFlagExportUeberNeuenstamm = false;
                                bool lFlagExportUeberVorverkauf = false;
                                // lFlagvorverkaufdaten: the branch has its own price rows in
                                // FIL_PREI. lFlagstammdaten: SALAGRPR already holds rows under
                                // this branch's own key.
                                bool lFlagvorverkaufdaten = pF_IARTPR.seek(strIArtNr + lFiliale) == DBDatei.SUCCESS;
                                bool lFlagstammdaten = pF_GRPR.seek(strIArtNr + strMandant + lFiliale) == DBDatei.SUCCESS;

                                // A branch with own prices is computed and compared under its own
                                // key further down.
                                if (lFlagvorverkaufdaten)
                                {
                                    lFlagStammPreis = true;
                                }
                                else
                                {
                                    // A branch without own prices shares the client's "000"
                                    // prices: the first one computes them and stores them in
                                    // Vorverkauf, later ones reuse that object and delete their
                                    // old prices if the first one found a change.
                                    if (Vorverkauf != null)
                                    {
                                        lFlagAltePreiseLoeschen = Vorverkauf.bExportieren;
                                        Filialpreise = Vorverkauf;
                                    }
                                    else
                                    {
                                        lFlagExportUeberVorverkauf = true;
                                    }

                                    // The branch used to have own price rows, but now shares the
                                    // "000" prices, so its own rows are removed and the receiver
                                    // is told to delete the old prices.
                                    if (lFlagstammdaten)
                                    {
                                        lFlagAltePreiseLoeschen = true;
                                        while (pF_GRPR.seek(strIArtNr + strMandant + lFiliale) == DBDatei.SUCCESS)
                                        {
                                            pF_GRPR.HISLock();
                                            pF_GRPR.LoeschSatz();
                                            pF_GRPR.unlock();
                                        }
                                    }
                                }

                                // Reached by the first shared-price branch of a client and by
                                // every branch with own prices; reusing branches skip straight to
                                // the export decision.
                                if (lFlagExportUeberVorverkauf | lFlagStammPreis)
                                {
                                    Filialpreise.Anzahl = iGrBis - iGrVon + 1;

                                    foreach (MiroRo.Artikel.AI_PreisGrp Preisgruppe in Artikelstamm.getPreisGrp())
                                    {
                                        string akt_datum;
                                        // getAktivPreis is asked at the first size of each price
                                        // group for the activation date and for the day after,
                                        // giving the current and the follow-up price.
                                        double akt_preis = Artikelstamm.getAktivPreis(lFiliale, Preisgruppe.getGrVon(), out akt_datum, date);
                                        string newakt_datum;
                                        double newakt_preis = Artikelstamm.getAktivPreis(lFiliale, Preisgruppe.getGrVon(), out newakt_datum, tomorrow);

                                        if (akt_datum != string.Empty)
                                        {
                                            Filialpreise.Waehrung = akt_datum;
                                        }

                                        // Every size of the group gets the group's price. Example:
                                        // a group from 38 to 40 with iGrVon = 36 fills slots 2, 3
                                        // and 4.
                                        for (int i = Preisgruppe.getGrVon(); i <= Preisgruppe.getGrBis(); i++)
                                        {
                                            Filialpreise.PreiseHeute[i - iGrVon] = akt_preis;
                                            Filialpreise.PreiseMorgen[i - iGrVon] = newakt_preis;
                                        }
                                    }

                                    // Only the first Anzahl slots are compared; one difference is
                                    // enough to need a follow-up price row.
                                    for (int i = 0; i <= Filialpreise.Anzahl - 1; i++)
                                    {
                                        if (Filialpreise.PreiseHeute[i] != Filialpreise.PreiseMorgen[i])
                                        {
                                            Filialpreise.bPreiseMorgen = true;
                                            break;
                                        }
                                    }

                                    // "000" is the key of the client-wide price rows that
                                    // shared-price branches use.
                                    string strStammpreisFiliale = "000";

                                    // The key ends in twelve blanks, the empty AKTIDATUM, so the
                                    // seek finds the current-price row and not a dated follow-up.
                                    // Without such a row the prices are new and there is nothing
                                    // for the receiver to delete.
                                    if (pF_GRPR.seek(strIArtNr + strMandant + strStammpreisFiliale + new String(' ', 12)) != DBDatei.SUCCESS)
                                    {
                                        lFlagExportUeberNeuenstamm = true;
                                        Filialpreise.bAltePreiseLoeschen = false;
                                    }
                                    else if (Vorverkauf != null)
                                    {
                                        Filialpreise.bAltePreiseLoeschen = Vorverkauf.bAltePreiseLoeschen;
                                    }
                                    // A branch with own prices is compared and stored under its
                                    // own number as key; a missing row there also makes the prices
                                    // new.
                                    if (lFlagStammPreis)
                                    {
                                        strStammpreisFiliale = lFiliale;
                                        if (pF_GRPR.seek(strIArtNr + strMandant + strStammpreisFiliale + new String(' ', 12)) != DBDatei.SUCCESS)
                                        {
                                            lFlagExportUeberNeuenstamm = true;
                                        }
                                    }

                                    // A new key, a different size count or a different currency is
                                    // enough to rewrite the prices; only otherwise are the columns
                                    // compared one by one.
                                    if (lFlagExportUeberNeuenstamm | pF_GRPR.GetInt("ANZAHL") != Filialpreise.Anzahl | pF_GRPR.GetTrim("WAEHRUNG") != Filialpreise.Waehrung)
                                    {
                                        lFlagExport = true;
                                        Filialpreise.bExportieren = true;
                                    }
                                    else
                                    {
                                        // Compares the 40 size and price columns of the current
                                        // row: slots up to Anzahl must match the sizes and today's
                                        // prices, later slots must be blank and zero. The loop
                                        // stops at the first difference.
                                        int i = 0;
                                        while (!lFlagExport && i < 40)
                                        {
                                            if (i < Filialpreise.Anzahl)
                                            {
                                                if (pF_GRPR.GetTrim("GROESSE" + Convert.ToString(i + 1)) != ArtikelGroessen[i] ||
                                                    pF_GRPR.GetDouble("PREIS" + Convert.ToString(i + 1)) != Filialpreise.PreiseHeute[i]) { lFlagExport = true; Filialpreise.bExportieren = true; }
                                            }
                                            else
                                            {
                                                if (pF_GRPR.GetTrim("GROESSE" + Convert.ToString(i + 1)) != "" ||
                                                pF_GRPR.GetDouble("PREIS" + Convert.ToString(i + 1)) != 0) { lFlagExport = true; Filialpreise.bExportieren = true; }
                                            }
                                            i++;
                                        }

                                        // The row after the current one is the dated follow-up row
                                        // if it has the same article, client and key. A follow-up
                                        // row with no follow-up prices now, follow-up prices that
                                        // differ, or new follow-up prices without a stored row
                                        // each force a rewrite.
                                        if (!lFlagExport)
                                        {
                                            pF_GRPR.HISSkip();
                                            if (!pF_GRPR.eof() && pF_GRPR.GetTrim("IARTNR") == strIArtNr &&
                                                pF_GRPR.GetTrim("MANDANT") == strMandant && pF_GRPR.GetTrim("FILIALE") == strStammpreisFiliale)
                                            {
                                                if (!Filialpreise.bPreiseMorgen) { lFlagExport = true; Filialpreise.bExportieren = true; }
                                                else
                                                {
                                                    i = 0;
                                                    while (!lFlagExport && i < 40)
                                                    {
                                                        if (i < Filialpreise.Anzahl)
                                                        {
                                                            if (pF_GRPR.GetTrim("GROESSE" + Convert.ToString(i + 1)) != ArtikelGroessen[i] ||
                                                                pF_GRPR.GetDouble("PREIS" + Convert.ToString(i + 1)) != Filialpreise.PreiseMorgen[i]) { lFlagExport = true; Filialpreise.bExportieren = true; }
                                                        }
                                                        else
                                                        {
                                                            if (pF_GRPR.GetTrim("GROESSE" + Convert.ToString(i + 1)) != "" ||
                                                                pF_GRPR.GetDouble("PREIS" + Convert.ToString(i + 1)) != 0) { lFlagExport = true; Filialpreise.bExportieren = true; }
                                                        }
                                                        i++;
                                                    }
                                                }
                                            }
                                            else
                                            {
                                                if (Filialpreise.bPreiseMorgen) { lFlagExport = true; Filialpreise.bExportieren = true; }
                                            }
                                        }
                                        // The checks moved the record pointer to the follow-up
                                        // row; seeking again puts it back on the current row,
                                        // which the unchanged branch below stamps first.
                                        pF_GRPR.seek(strIArtNr + strMandant + strStammpreisFiliale + new String(' ', 12));
                                    }

                                    // A rewrite first deletes every row under article + client +
                                    // key, the current row and any follow-up, by repeating the
                                    // seek until it fails, then appends fresh rows.
                                    if (lFlagExport)
                                    {
                                        while (pF_GRPR.seek(strIArtNr + strMandant + strStammpreisFiliale) == DBDatei.SUCCESS)
                                        {
                                            pF_GRPR.HISLock();
                                            pF_GRPR.LoeschSatz();
                                            pF_GRPR.unlock();
                                        }

                                        pF_GRPR.NeuAppend();
                                        pF_GRPR.HISLock();
                                        pF_GRPR.Put("IARTNR", strIArtNr);
                                        pF_GRPR.Put("MANDANT", strMandant);
                                        pF_GRPR.Put("FILIALE", strStammpreisFiliale);
                                        // A blank AKTIDATUM marks the current-price row, the one
                                        // the seek with twelve blanks finds.
                                        pF_GRPR.Put("AKTIDATUM", new String(' ', 12));
                                        pF_GRPR.Put("WAEHRUNG", Filialpreise.Waehrung);
                                        pF_GRPR.Put("ANZAHL", Filialpreise.Anzahl);
                                        for (int i = 0; i < 40; i++)
                                        {
                                            if (i < Filialpreise.Anzahl)
                                            {
                                                pF_GRPR.Put("GROESSE" + Convert.ToString(i + 1), ArtikelGroessen[i]);
                                                pF_GRPR.Put("PREIS" + Convert.ToString(i + 1), Filialpreise.PreiseHeute[i]);
                                            }
                                            else
                                            {
                                                pF_GRPR.Put("GROESSE" + Convert.ToString(i + 1), "");
                                                pF_GRPR.Put("PREIS" + Convert.ToString(i + 1), 0);
                                            }
                                        }
                                        pF_GRPR.Put("PRUEFDAT", strPruefDatum);
                                        pF_GRPR.unlock();

                                        // The follow-up row carries the next day in AKTIDATUM as
                                        // yyyyMMdd followed by 0000, twelve characters like the
                                        // blank key part of the current row.
                                        if (Filialpreise.bPreiseMorgen)
                                        {
                                            pF_GRPR.NeuAppend();
                                            pF_GRPR.HISLock();
                                            pF_GRPR.Put("IARTNR", strIArtNr);
                                            pF_GRPR.Put("MANDANT", strMandant);
                                            pF_GRPR.Put("FILIALE", strStammpreisFiliale);
                                            pF_GRPR.Put("AKTIDATUM", tomorrow.ToString("yyyyMMdd0000"));
                                            pF_GRPR.Put("WAEHRUNG", Filialpreise.Waehrung);
                                            pF_GRPR.Put("ANZAHL", Filialpreise.Anzahl);
                                            for (int i = 0; i < 40; i++)
                                            {
                                                if (i < Filialpreise.Anzahl)
                                                {
                                                    pF_GRPR.Put("GROESSE" + Convert.ToString(i + 1), ArtikelGroessen[i]);
                                                    pF_GRPR.Put("PREIS" + Convert.ToString(i + 1), Filialpreise.PreiseMorgen[i]);
                                                }
                                                else
                                                {
                                                    pF_GRPR.Put("GROESSE" + Convert.ToString(i + 1), "");
                                                    pF_GRPR.Put("PREIS" + Convert.ToString(i + 1), 0);
                                                }
                                            }
                                            pF_GRPR.Put("PRUEFDAT", strPruefDatum);
                                            pF_GRPR.unlock();
                                        }
                                    }
                                    else
                                    {
                                        // Unchanged prices: the current row and, if present, its
                                        // follow-up row are only stamped, so they stay current.
                                        pF_GRPR.HISLock();
                                        pF_GRPR.Put("PRUEFDAT", strPruefDatum);
                                        pF_GRPR.unlock();
                                        pF_GRPR.HISSkip();
                                        if (!pF_GRPR.eof() && pF_GRPR.GetTrim("IARTNR") == strIArtNr &&
                                            pF_GRPR.GetTrim("MANDANT") == strMandant && pF_GRPR.GetTrim("FILIALE") == strStammpreisFiliale)
                                        {
                                            pF_GRPR.HISLock();
                                            pF_GRPR.Put("PRUEFDAT", strPruefDatum);
                                            pF_GRPR.unlock();
                                        }
                                    }
                                }


                                // Only the branch that computed the shared prices stores them, so
                                // later shared-price branches see Vorverkauf set.
                                if (lFlagExportUeberVorverkauf) { Vorverkauf = Filialpreise; }

                                // Prices are written when they changed, when old own prices were
                                // deleted, when the article number differs from the last export,
                                // or when the article itself was new or changed.
                                if (lFlagExport | lFlagAltePreiseLoeschen || ((strArtikelNr_Kasse != string.Empty && strArtikelNr_Kasse != strArtikelNr) || k > 0))
                                {
                                    GroessenPreiseExport(LogwarePreisFile[lFiliale], date, strIArtNr, strArtikelNr, strArtikelNr_Kasse, ArtikelGroessen, Filialpreise, tomorrow);
                                }
                            }
                        }
                    }
                    else
                    {
                        // Article not assigned to this client: its shadow row, if any, is deleted
                        // and type 5 lines remove the article and its barcodes under the article
                        // number stored at the last export.
                        strArtikelNr_Kasse = strArtikelNr;

                        if (pF_ARTI.HISSeek(strIArtNr + strMandant) == DBDatei.SUCCESS)
                        {
                            strArtikelNr_Kasse = pF_ARTI.GetTrim("ARTIKELNR");
                            k = 5;
                            pF_ARTI.HISLock();
                            pF_ARTI.LoeschSatz();
                            pF_ARTI.unlock();

                            ArtikelExport(LogwareArtikelFile[strMandant], k, date, strIArtNr, strArtikelNr_Kasse, strSaison,
                                    strWarengruppe, strBezeichnung, strWaehrung, strLiefNr, strLiefName, strFabrikartikelNr,
                                    strZolltarif, strMwstIndex, dMischEKB);

                            for (int i = 0; i < ArtikelGroessen.Count(); i++)
                            {
                                BarcodeExport(LogwareBarcodeFile[strMandant], k, date, strIArtNr + ArtikelGroessen[i], strArtikelNr_Kasse + ArtikelGroessen[i]);
                                if (strVSS != string.Empty)
                                {
                                    BarcodeExport(LogwareBarcodeFile[strMandant], k, date, strVSS + ArtikelGroessen[i], strArtikelNr_Kasse + ArtikelGroessen[i]);
                                }
                            }

                            if (pF_EANAM.seek(strIArtNr) == DBDatei.SUCCESS)
                            {
                                while (!pF_EANAM.eof() && pF_EANAM.GetStr("IARTNR") == strIArtNr)
                                {
                                    strBarcode = pF_EANAM.GetTrim("CODE");
                                    string strGroesse = pF_EANAM.GetTrim("GROESSE");
                                    if (strBarcode != string.Empty && strGroesse != string.Empty)
                                    {
                                        int lGrNr = Convert.ToInt32(strGroesse);
                                        if (lGrNr >= iGrVon && lGrNr <= (iGrVon + ArtikelGroessen.Count() - 1))
                                        {
                                            BarcodeExport(LogwareBarcodeFile[strMandant], k, date, strBarcode, strArtikelNr_Kasse + ArtikelGroessen[lGrNr - iGrVon]);
                                        }
                                    }
                                    pF_EANAM.HISSkip();
                                }
                            }
                        }

                        // Price rows under the client's "000" key; if they exist, every served
                        // branch of the client gets a delete line.
                        bool lflagstammeintrag = pF_GRPR.HISSeek(strIArtNr + strMandant + "000") == DBDatei.SUCCESS;

                        if (MandantenFiliale.ContainsKey(strMandant))
                        {
                            foreach (string lFiliale in MandantenFiliale[strMandant])
                            {
                                // A branch is skipped only when neither the "000" rows nor rows
                                // under its own key exist; otherwise it gets a type 5 price line
                                // and its own rows are removed.
                                if (!lflagstammeintrag && pF_GRPR.HISSeek(strIArtNr + strMandant + lFiliale) != DBDatei.SUCCESS) continue;

                                // Zero sizes and null arrays give a delete line without a size
                                // part.
                                GroessenPreiseExport(LogwarePreisFile[lFiliale], 5, date, strIArtNr, strArtikelNr_Kasse, "", 0, null, null);

                                while (pF_GRPR.HISSeek(strIArtNr + strMandant + lFiliale) == DBDatei.SUCCESS)
                                {
                                    pF_GRPR.HISLock();
                                    pF_GRPR.LoeschSatz();
                                    pF_GRPR.unlock();
                                }
                            }
                        }

                        // The shared "000" rows are removed only after the branch loop, because
                        // that loop reads lflagstammeintrag from them.
                        if (lflagstammeintrag)
                        {
                            while (pF_GRPR.HISSeek(strIArtNr + strMandant + "000") == DBDatei.SUCCESS)
                            {
                                pF_GRPR.HISLock();
                                pF_GRPR.LoeschSatz();
                                pF_GRPR.unlock();
                            }
                        }
                    }
                }

                // Moves to the next article; every client of the current article has been handled
                // at this point.
                pF_IARTAM.HISSkip();
            }

            // After a reset every remaining shadow row was written in this run, so the stale-row
            // pass is left out.
            if (!Reset)
            {
                // The files are flushed before the long pass, so the lines written so far are on
                // disk while deletions are collected.
                foreach (StreamWriter outFile in LogwareArtikelFile.Values)
                {
                    outFile.Flush();
                }
                foreach (StreamWriter outFile in LogwareBarcodeFile.Values)
                {
                    outFile.Flush();
                }
                foreach (StreamWriter outFile in LogwarePreisFile.Values)
                {
                    outFile.Flush();
                }

                // select with no tag changes the order away from the SALAARTI index; every row is
                // judged on its own, so the order does not matter here.
                pF_ARTI.select();
                pF_ARTI.HISTop();
                // The extra one keeps the percentage below 100 up to the last row.
                maxcnt = pF_ARTI.recCount() + 1;
                cnt = 0;
                while (!pF_ARTI.eof())
                {
                    cnt++;
                    // CancellationPending stays set after a cancel in the main loop, so this pass
                    // then stops at its first row and deletes nothing.
                    if (worker.CancellationPending)
                    {
                        e.Cancel = true;
                        break;
                    }
                    worker.ReportProgress(cnt * 100 / maxcnt, "");
                    strMandant = pF_ARTI.GetStr("MANDANT");
                    if ((ExportMandanten == default(string[])) || ExportMandanten.Length == 0 || Array.Exists(ExportMandanten, element => element == strMandant))
                    {
                        // PRUEFDAT holds yyyyMMddHHmmss, so an ordinal string comparison orders it
                        // like a date. A row older than this run was not visited and is exported
                        // as deleted, for a client that has an export file.
                        if (LogwareArtikelFile.ContainsKey(strMandant) && string.Compare(pF_ARTI.GetStr("PRUEFDAT"), strPruefDatum) < 0)
                        {
                            strIArtNr = pF_ARTI.GetStr("IARTNR");
                            strArtikelNr = pF_ARTI.GetTrim("ARTIKELNR");
                            ArtikelExport(LogwareArtikelFile[strMandant], 5, date, strIArtNr, strArtikelNr, "", "", "", "", "", "", "", "", "", 0);

                            // The seek by article + client covers every branch key of the article,
                            // so all its price rows are removed with the shadow article row.
                            while (pF_GRPR.HISSeek(strIArtNr + strMandant) == DBCode.__r4success)
                            {
                                pF_GRPR.HISLock();
                                pF_GRPR.LoeschSatz();
                                pF_GRPR.unlock();
                            }

                            pF_ARTI.HISLock();
                            pF_ARTI.LoeschSatz();
                            pF_ARTI.unlock();
                        }
                    }
                    pF_ARTI.HISSkip();
                }
                // Packing drops the rows marked as deleted in this run from the two tables.
                pF_ARTI.pack();
                pF_GRPR.pack();
            }

            // Closing the writers completes the export files; only then are the tables disposed.
            foreach (StreamWriter outFile in LogwareArtikelFile.Values)
            {
                outFile.Flush();
                outFile.Close();
            }
            foreach (StreamWriter outFile in LogwareBarcodeFile.Values)
            {
                outFile.Flush();
                outFile.Close();
            }
            foreach (StreamWriter outFile in LogwarePreisFile.Values)
            {
                outFile.Flush();
                outFile.Close();
            }

            pF_ARTI.Dispose();
            pF_GRPR.Dispose();
            pF_IARTAM.Dispose();
            pF_EANAM.Dispose();
            pF_IARTPR.Dispose();
            pF_PREI.Dispose();
            pF_MANDPR.Dispose();
            Artikelstamm.Dispose();

            // The message box appears only when run by hand; automatic runs stay silent.
            if (bAutoModus == false)
            {
                MessageBox.Show(DBCode.DBGetText(117, 6, 12), DBCode.DBGetText(117, 6, 16), MessageBoxButtons.OK);
            }
        }

        public static void KomplettdatenExportieren(string[] ExportFilialen, string ExportPfad)
        {
            // KomplettdatenExportieren writes the full exported state from SALAARTI and SALAGRPR
            // for the given branches, without reading the article master or changing any row.
            // Every file starts with a type 1 reset line dated today, followed by type 2 lines for
            // each article, its barcodes and the prices of each branch.
            String strMandanten;
            String strNow = System.DateTime.Now.ToString("yyyyMMddHHmmss");
            // All lines of this export carry today at midnight as activation date, independent of
            // the evening cutoff in DatenAufbereiten.
            DateTime DateToday = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 0, 0, 0);
            TaldeVik.DBDatei pF_ARTI = new DBDatei("SALAARTI");
            TaldeVik.DBDatei pF_GRPR = new DBDatei("SALAGRPR");
            TaldeVik.DBDatei pF_EANAM = new DBDatei("EAN_CODE");
            string strIArtNr = string.Empty;
            string strArtikelNr = string.Empty;
            string[] ArtikelGroessen;
            Int32 iAnzahl = 0;
            Int32 iGrVon = 0;
            string strPreisArt = string.Empty;
            int i = 0;

            pF_ARTI.select("SALAARTI");
            pF_GRPR.select("SALAGRPR");
            pF_EANAM.select("EAN_IART");

            if (!ExportPfad.EndsWith("\\")) { ExportPfad += "\\"; }

            Dictionary<string, StreamWriter> LogwareArtikelFile = new Dictionary<string, StreamWriter>();
            Dictionary<string, StreamWriter> LogwareBarcodeFile = new Dictionary<string, StreamWriter>();
            Dictionary<string, StreamWriter> LogwarePreisFile = new Dictionary<string, StreamWriter>();
            Dictionary<string, string> Filialen = new Dictionary<string, string>();

            // Each branch gets one price file named after its client and itself; a client gets its
            // article and barcode files only once, when its first branch appears. A branch listed
            // twice is handled only once.
            foreach (String lFiliale in ExportFilialen)
            {
                strMandanten = MiroRo.Basisdaten.AI_Filiale.getObject(lFiliale).getMandant();
                if (!LogwarePreisFile.ContainsKey(lFiliale))
                {
                    Filialen.Add(lFiliale, strMandanten);
                    LogwarePreisFile.Add(lFiliale, new StreamWriter(string.Format("{0}{1}_{2}_ARTST_PREISE_{3}.DAT", ExportPfad, strMandanten, lFiliale, strNow)));
                    GroessenPreiseExport(LogwarePreisFile[lFiliale], 1, DateToday, "", "", "", 0, null, null);
                    if (!LogwareArtikelFile.ContainsKey(strMandanten))
                    {
                        LogwareArtikelFile.Add(strMandanten, new StreamWriter(string.Format("{0}{1}_ARTST_ARTIKEL_{2}.DAT", ExportPfad, strMandanten, strNow)));
                        LogwareBarcodeFile.Add(strMandanten, new StreamWriter(string.Format("{0}{1}_ARTST_BARCODES_{2}.DAT", ExportPfad, strMandanten, strNow)));

                        ArtikelExport(LogwareArtikelFile[strMandanten], 1, DateToday, "", "", "", "", "", "", "", "", "", "", "", 0);
                        BarcodeExport(LogwareBarcodeFile[strMandanten], 1, DateToday, "", "");
                    }
                }
            }

            // The wait form counts one step per group of shadow rows; its range uses the row count
            // plus one.
            HISForm.Tools.AI_WaitForm m_WaitForm = new HISForm.Tools.AI_WaitForm();
            m_WaitForm.NoEscape = false;
            m_WaitForm.NachfrageAbbrechen = true;
            m_WaitForm.m_LbText.Text = "Daten werden aufbereitet ...";
            m_WaitForm.setRange(1, pF_ARTI.recCount() + 1, 1);
            m_WaitForm.Show();
            if (m_WaitForm != null) m_WaitForm.BringToFront();
            pF_ARTI.HISTop();

            // The outer loop does not skip by itself: the inner loop moves through all SALAARTI
            // rows with the same IArtNr, one per client, and always reads at least the first, so
            // every pass moves on.
            while (!pF_ARTI.eof())
            {
                strIArtNr = pF_ARTI.GetStr("IARTNR");
                strArtikelNr = pF_ARTI.GetTrim("ARTIKELNR");
                m_WaitForm.stepIt();

                while (pF_ARTI.GetStr("IARTNR") == strIArtNr)
                {
                    strMandanten = pF_ARTI.GetStr("MANDANT");
                    iAnzahl = pF_ARTI.GetInt("ANZAHL");
                    iGrVon = pF_ARTI.GetInt("GRANF");

                    // Rows of clients without an export file are skipped, which also skips every
                    // client without a listed branch.
                    if (!LogwareArtikelFile.ContainsKey(strMandanten))
                    {
                        pF_ARTI.HISSkip();
                        continue;
                    }

                    // The article number used is the one read from the first row of the group, and
                    // all other fields come from the current client's row.
                    ArtikelExport(LogwareArtikelFile[strMandanten], 2, DateToday, pF_ARTI.GetStr("IARTNR"), strArtikelNr, pF_ARTI.GetTrim("SAISON"), pF_ARTI.GetTrim("WG"), pF_ARTI.GetTrim("BEZEICHNUN"), pF_ARTI.GetTrim("WAEHRUNG"), pF_ARTI.GetTrim("LIEFNR"), pF_ARTI.GetTrim("LIEFNAME"), pF_ARTI.GetTrim("FABARTNR"), pF_ARTI.GetTrim("ZOLLTARIF"), pF_ARTI.GetTrim("MWSTINDEX"), pF_ARTI.GetDouble("MMISCHEK"));

                    // Unlike DatenAufbereiten, this writes one barcode line for the bare IArtNr
                    // and, if set, one for the VSS prefix, both without size text.
                    BarcodeExport(LogwareBarcodeFile[strMandanten], 2, DateToday, strIArtNr, strArtikelNr);

                    string strVSS = pF_ARTI.GetTrim("VSS");

                    if (strVSS != string.Empty)
                    {
                        BarcodeExport(LogwareBarcodeFile[strMandanten], 2, DateToday, strVSS, strArtikelNr);
                    }

                    if (pF_EANAM.seek(strIArtNr) == DBDatei.SUCCESS)
                    {
                        while (!pF_EANAM.eof() && pF_EANAM.GetStr("IARTNR") == strIArtNr)
                        {
                            string lbarcode = pF_EANAM.GetTrim("CODE");
                            String lGroesse = pF_EANAM.GetTrim("GROESSE");
                            if (lbarcode != String.Empty && lGroesse != string.Empty)
                            {
                                int lGrNr = Convert.ToInt32(lGroesse);
                                // GROESSE from EAN_CODE is a size number; inside GRANF to GRANF +
                                // ANZAHL - 1 it maps to the stored size column GROESSEn with n =
                                // size number - GRANF + 1.
                                if (lGrNr >= iGrVon && lGrNr <= (iGrVon + iAnzahl - 1))
                                {
                                    BarcodeExport(LogwareBarcodeFile[strMandanten], 2, DateToday, lbarcode, strArtikelNr + pF_ARTI.GetTrim("GROESSE" + Convert.ToString(lGrNr - iGrVon + 1)));
                                }
                            }
                            pF_EANAM.HISSkip();
                        }
                    }
                    pF_ARTI.HISSkip();
                }

                // For each branch, rows under its own key win over the client's "000" rows; with
                // neither, the branch gets no price lines for this article.
                foreach (string lFiliale in Filialen.Keys)
                {
                    strPreisArt = string.Empty;
                    if (pF_GRPR.HISSeek(strIArtNr + Filialen[lFiliale] + lFiliale) == DBDatei.SUCCESS)
                    {
                        strPreisArt = lFiliale;
                    }
                    else if (pF_GRPR.HISSeek(strIArtNr + Filialen[lFiliale] + "000") == DBDatei.SUCCESS)
                    {
                        strPreisArt = "000";
                    }

                    if (strPreisArt != string.Empty)
                    {
                        DateTime Preisdatum = DateToday;
                        // bAltePreiseLoeschen is cleared because the type 1 header of the price
                        // file already stands for dropping everything.
                        Preise lPreise = new Preise();
                        lPreise.bAltePreiseLoeschen = false;
                        lPreise.Anzahl = pF_GRPR.GetInt("ANZAHL");
                        lPreise.Waehrung = pF_GRPR.GetStr("WAEHRUNG");
                        ArtikelGroessen = new string[lPreise.Anzahl];
                        for (i = 0; i < lPreise.Anzahl; i++)
                        {
                            ArtikelGroessen[i] = pF_GRPR.GetTrim(string.Format("GROESSE{0:d}", i + 1));
                            lPreise.PreiseHeute[i] = pF_GRPR.GetDouble(string.Format("PREIS{0:d}", i + 1));
                        }
                        // The row after the current one is read as the follow-up only if its key
                        // matches and its AKTIDATUM is set.
                        pF_GRPR.HISSkip();
                        if (pF_GRPR.GetStr("FILIALE") == strPreisArt && pF_GRPR.GetStr("MANDANT") == Filialen[lFiliale]
                                    && pF_GRPR.GetStr("IARTNR") == strIArtNr && pF_GRPR.GetTrim("AKTIDATUM") != string.Empty)
                        {
                            String lAktivDatum = pF_GRPR.GetTrim("AKTIDATUM");
                            // AKTIDATUM holds yyyyMMdd followed by 0000; only the date part is
                            // parsed.
                            Preisdatum = new DateTime(Convert.ToInt32(lAktivDatum.Substring(0, 4)), Convert.ToInt32(lAktivDatum.Substring(4, 2)), Convert.ToInt32(lAktivDatum.Substring(6, 2)), 0, 0, 0);
                            // A future date keeps the follow-up prices for a second dated line; a
                            // date already reached means those prices are active now and replace
                            // today's prices, with no second line.
                            if (DateToday < Preisdatum)
                            {
                                lPreise.bPreiseMorgen = true;
                                for (int j = 0; j < lPreise.Anzahl; j++)
                                {
                                    lPreise.PreiseMorgen[j] = pF_GRPR.GetDouble(string.Format("PREIS{0:d}", j + 1));
                                }
                            }
                            else
                            {
                                for (int j = 0; j < lPreise.Anzahl; j++)
                                {
                                    lPreise.PreiseHeute[j] = pF_GRPR.GetDouble(string.Format("PREIS{0:d}", j + 1));
                                }
                            }
                        }
                        // Preisdatum is today when there is no future follow-up, and then it is
                        // not used because bPreiseMorgen is false.
                        GroessenPreiseExport(LogwarePreisFile[lFiliale], DateToday, strIArtNr, strArtikelNr, "", ArtikelGroessen, lPreise, Preisdatum);
                    }
                }
            }
            m_WaitForm.Close();
            foreach (StreamWriter outFile in LogwareArtikelFile.Values)
            {
                outFile.Flush();
                outFile.Close();
            }
            foreach (StreamWriter outFile in LogwareBarcodeFile.Values)
            {
                outFile.Flush();
                outFile.Close();
            }
            foreach (StreamWriter outFile in LogwarePreisFile.Values)
            {
                outFile.Flush();
                outFile.Close();
            }

            pF_ARTI.Dispose();
            pF_GRPR.Dispose();
            pF_EANAM.Dispose();
        }

        #region Satzformate
        /// <summary>
        /// Writes one 047 article line. Each field is padded on the left to its width with spaces;
        /// PadLeft never shortens, so a longer value widens the line and moves every later field.
        /// With the fixed widths used here a line is 255 characters when no value is too long;
        /// iModKZ becomes one digit, 1, 2, 3 or 5.
        /// </summary>
        private static void ArtikelExport(StreamWriter sr, Int32 iModKZ, DateTime dtAktivierungsdatum, String strIArtNr, String strArtikelNr, String strSaison,
                                    String strWarengruppe, String strBezeichnung, String strWaehrung, String strLiefNr, String strLiefName,
                                    String strFabrikartikelNr, String strZolltarif, String strMwstIndex, double dMischEKB)
        {
            String strOutput = string.Empty;

            strOutput += "047";
            strOutput += Convert.ToString(iModKZ);
            // The date is written as yyyyMMdd and filled to twelve characters with zeros, so a
            // date reads as the date followed by 0000.
            strOutput += dtAktivierungsdatum.ToString("yyyyMMdd").PadRight(12, '0');
            // Both 20-character article number fields carry strArtikelNr.
            strOutput += strArtikelNr.PadLeft(20);
            strOutput += strArtikelNr.PadLeft(20);
            strOutput += strSaison.PadLeft(4);
            strOutput += strWarengruppe.PadLeft(16);
            strOutput += new String(' ', 6);
            strOutput += new String(' ', 5);
            strOutput += new String(' ', 8);
            strOutput += strBezeichnung.PadLeft(20);
            // The price is written in hundredths, rounded by Convert.ToInt32: 12.50 becomes
            // "1250", padded on the left to twelve characters.
            strOutput += String.Format("{0}", Convert.ToInt32(dMischEKB * 100)).PadLeft(12);
            strOutput += new String(' ', 12);
            strOutput += new String(' ', 12);
            strOutput += "0";
            strOutput += "00";
            strOutput += strMwstIndex.PadLeft(2);
            strOutput += "0";
            strOutput += "0";
            strOutput += "1";
            strOutput += new String(' ', 20);
            strOutput += strLiefName.PadLeft(20);
            strOutput += strFabrikartikelNr.PadLeft(20);
            strOutput += strLiefNr.PadLeft(6);
            strOutput += strZolltarif.PadLeft(6);
            strOutput += strWaehrung.PadLeft(3);
            strOutput += new String(' ', 16);
            strOutput += "0000";
            strOutput += "0";

            sr.WriteLine(strOutput);
        }
        /// <summary>
        /// Writes one 014 barcode line: code, Satzart digit, the twelve-character date, then the
        /// barcode and the article number it maps to, each padded on the left to 20 characters,
        /// giving 56 characters for values that fit.
        /// </summary>
        private static void BarcodeExport(StreamWriter sr, Int32 iModKZ, DateTime dtAktivierungsdatum, String strBarcode, String strArtikelNr)
        {
            String strOutput = string.Empty;
            strOutput += "014";
            strOutput += Convert.ToString(iModKZ);
            strOutput += dtAktivierungsdatum.ToString("yyyyMMdd").PadRight(12, '0');
            strOutput += strBarcode.PadLeft(20);
            strOutput += strArtikelNr.PadLeft(20);

            sr.WriteLine(strOutput);
        }
        /// <summary>
        /// Writes the price lines for one article and branch: an optional type 5 line deleting old
        /// prices under the previously exported number when one is known, else under the current
        /// number, then a type 2 line with today's prices and, if follow-up prices exist, a second
        /// type 2 line dated dDatumMorgen.
        /// </summary>
        private static void GroessenPreiseExport(StreamWriter sr, DateTime dtAktivierungsdatum, String strIArtNr, String strArtikelNr, String strArtikelNrKasse,
                                                String[] ArtikelGroessen, Preise Filialpreise, DateTime dDatumMorgen)
        {
            if (Filialpreise.bAltePreiseLoeschen)
            {
                if (strArtikelNrKasse != string.Empty)
                {
                    GroessenPreiseExport(sr, 5, dtAktivierungsdatum, strIArtNr, strArtikelNrKasse, Filialpreise.Waehrung, 0, null, null);
                }
                else
                {
                    GroessenPreiseExport(sr, 5, dtAktivierungsdatum, strIArtNr, strArtikelNr, Filialpreise.Waehrung, 0, null, null);
                }
            }

            GroessenPreiseExport(sr, 2, dtAktivierungsdatum, strIArtNr, strArtikelNr, Filialpreise.Waehrung, Filialpreise.Anzahl, ArtikelGroessen, Filialpreise.PreiseHeute);

            if (Filialpreise.bPreiseMorgen)
            {
                GroessenPreiseExport(sr, 2, dDatumMorgen, strIArtNr, strArtikelNr, Filialpreise.Waehrung, Filialpreise.Anzahl, ArtikelGroessen, Filialpreise.PreiseMorgen);
            }
        }
        /// <summary>
        /// Writes one 043 price line: code, Satzart digit, twelve-character date, article number
        /// padded to 20, currency padded to 3, a two-digit size count, then for each size six
        /// characters of size text and twelve of price in hundredths. Example: two sizes "38" and
        /// "39" at 60.00 give count "02" and two 18-character pairs with price "6000".
        /// </summary>
        private static void GroessenPreiseExport(StreamWriter sr, Int32 iModKZ, DateTime dtAktivierungsdatum, String strIArtNr, String strArtikelNr,
                                                String strWaehrung, Int32 iAnzahl, String[] ArtikelGroessen, double[] Preise)
        {
            String strOutput = string.Empty;

            strOutput += "043";
            strOutput += Convert.ToString(iModKZ);
            strOutput += dtAktivierungsdatum.ToString("yyyyMMdd").PadRight(12, '0');
            strOutput += strArtikelNr.PadLeft(20);
            strOutput += strWaehrung.PadLeft(3);
            // The count is filled with a leading zero to two digits, so 7 becomes "07".
            strOutput += Convert.ToString(iAnzahl).PadLeft(2, '0');

            for (int i = 0; i < iAnzahl; i++)
            {
                strOutput += ArtikelGroessen[i].PadLeft(6);
                // With iAnzahl zero this loop never runs, so header and delete calls may pass null
                // for both arrays.
                strOutput += String.Format("{0}", Convert.ToInt32(Preise[i] * 100)).PadLeft(12);
            }
            sr.WriteLine(strOutput);
        }
        #endregion


        #endregion Formate und Konstanten

        #region Reduzierungen für Salamander, CSV-Format
        /// <summary>
        /// Exportiert die wirksamen Reduzierungen für Salamander
        /// Reduzierungen &lt; 10 "noch nicht exportiert"
        /// nach Export Status um +10 erhöhen &lt;- "exportiert"
        /// </summary>
        public static int exportiereSonderReduzierungSalamander(bool bAutoModus, int iTage, string strExportPfad, BackgroundWorker worker, DoWorkEventArgs e)
        {
            // Each header row with INT_STATUS below 10 and at least one position row is written
            // with its pending positions; positions are marked exported by adding 10, and the
            // header too when every pending position could be locked. Returns -1 without writing
            // when the folder is missing or a table cannot be opened or indexed, and 0 otherwise,
            // also after a cancel.
            string strID, strSatz;

            int iStatus;

            Int32 j;
            bool bOk;


            StreamWriter srBC = null;
            StreamWriter srKo = null;

            // Exportdatum
            String strNow = System.DateTime.Now.ToString("yyyyMMddHHmmss");

            // A null, blank or missing folder ends the call before any table is opened.
            if (strExportPfad == null || strExportPfad.Trim() == string.Empty || !System.IO.Directory.Exists(strExportPfad))
            {
                return -1;
            }

            if (!strExportPfad.EndsWith("\\")) { strExportPfad += "\\"; }

            TaldeVik.DBDatei DBDatei_Red_Kopf = new DBDatei("RED_KOPF");
            TaldeVik.DBDatei DBDatei_Red_Pos = new DBDatei("RED_POS");


            if (DBDatei_Red_Kopf.OpenDatei("RED_KOPF") != DBCode.__r4success || DBDatei_Red_Pos.OpenDatei("RED_POS") != DBCode.__r4success)
            {
                return -1;
            }
            if (DBDatei_Red_Kopf.select("RED_KOPF") != DBCode.__r4success || DBDatei_Red_Pos.select("RED_POS") != DBCode.__r4success)
            {
                return -1;
            }
            // Builds a format string padded to the field width: for an INT_STATUS width of 2 it
            // yields "{0:D02}", so status 3 + 10 is stored as "13".
            string strStatusKopf = string.Format("{{0:D0{0}}}", DBDatei_Red_Kopf.GetFeldLen("INT_STATUS"));
            string strStatusPos = string.Format("{{0:D0{0}}}", DBDatei_Red_Pos.GetFeldLen("INT_STATUS"));

            j = 0;
            Int32 cnt = DBDatei_Red_Kopf.recCount();
            DBDatei_Red_Kopf.HISTop();

            while (!DBDatei_Red_Kopf.eof())
            {
                j++;
                if (worker.CancellationPending) { e.Cancel = true; break; }
                worker.ReportProgress(j * 100 / cnt, "");
                iStatus = DBDatei_Red_Kopf.GetInt("INT_STATUS");
                // Headers already at 10 or more were exported in an earlier run and are passed
                // over.
                if (iStatus < 10)
                {
                    // The two files are created only when the first pending header appears, so a
                    // run with nothing to export leaves no files behind.
                    if (srKo == null)
                    {
                        srKo = new StreamWriter(string.Format("{0}{1}_ENG_FIXF_{2}.DAT", strExportPfad, "03", strNow));
                    }
                    if (srBC == null)
                    {
                        srBC = new StreamWriter(string.Format("{0}{1}_ENG_FIXT_{2}.DAT", strExportPfad, "03", strNow));
                    }
                    strID = DBDatei_Red_Kopf.GetStr("ID");


                    // A header is processed only if position rows with its ID exist and the header
                    // row can be locked; otherwise it stays pending for a later run.
                    if (DBDatei_Red_Pos.HISSeek(strID) == DBCode.__r4success && DBDatei_Red_Kopf.HISLock())
                    {
                        bOk = true;
                        // Kopfsatz
                        // ohne CRLF: 53
                        // 01-03	Satzart Kopfsatz -> immer 101
                        // 04-04	Modifikationsschlüssel -> "0" - Deaktiviert
                        //			<- 0		Deaktiviert
                        //			<- 1		Löschen Kopf, bestehende Reduzierung löschen
                        //			<- 2		Updaten (nicht mehr verwendet, Löschen und Einfügen verwenden)
                        //			<- 3		Einfügen
                        // 05-12	ID (z.B. Sommer2011)
                        // 13-32	Reduzierungsname
                        // 33-40	Startdatum (z.B. 20100601)
                        // 41-48	Enddatum (z.B. 20110501)
                        // 49-53	Prozentuale Reduzierung (z.B. 1234  für 12,34%)

                        strSatz = "101";
                        // GELOESCHT is written unchanged as the one-character change key, and the
                        // ID keeps the width of its column.
                        strSatz += DBDatei_Red_Kopf.GetStr("GELOESCHT");
                        strSatz += DBDatei_Red_Kopf.GetStr("ID");
                        // The name and the reduction text are filled with spaces and cut to
                        // exactly 20 characters, so they keep the fixed layout whatever their
                        // length.
                        strSatz += DBDatei_Red_Kopf.GetTrim("NAME").PadRight(20).Substring(0, 20);
                        strSatz += DBDatei_Red_Kopf.GetDatum("STARTDATUM").ToString("yyyyMMdd");
                        strSatz += DBDatei_Red_Kopf.GetDatum("ENDDATUM").ToString("yyyyMMdd");
                        // The discount is written in hundredths, padded on the left to five
                        // characters: 12.5 becomes "1250".
                        strSatz += String.Format("{0}", Convert.ToInt32(DBDatei_Red_Kopf.GetDouble("NACHLASS") * 100)).PadLeft(5);   // 0..9999 = 0,00..99,99% Nachlass
                        strSatz += "0";                             // Warengruppennachlass ab wievielten allgemeinen Nachlass möglich (z.B. wenn Artikel MB-Nachlass zusätzlich zu allgem. Nachlass)
                        strSatz += "0";                             // Nachlasskennung
                        strSatz += DBDatei_Red_Kopf.GetTrim("RED_TEXT").PadRight(20).Substring(0, 20);
                        strSatz += new string(' ', 8);              // Satzversion
                        strSatz += new string(' ', 6);              // Lagken
                        srKo.WriteLine(strSatz);
                        srKo.Flush();

                        while (!DBDatei_Red_Pos.eof() && DBDatei_Red_Pos.GetStr("ID") == strID)
                        {
                            iStatus = DBDatei_Red_Pos.GetInt("INT_STATUS");
                            // Only pending positions are written; positions already at 10 or more
                            // are passed over but the loop still walks every position of the ID.
                            if (iStatus < 10)
                            {
                                if (DBDatei_Red_Pos.HISLock())
                                {
                                    // Detailsatz, Satzart 102
                                    // ohne CRLF: 123
                                    // 03-03	Modifikationsschlüssel für den Sonderreduzierungskopf
                                    //			<- 0		nicht ändern
                                    //			<- 1		Löschen Position, Eintrag zu durch Filiale, IArtNr --> Friend Function löschenSAS
                                    //			<- 3		Einfügen, Eintrag durch Filiale und IArtNr mit aktuellem Datum bestimmt durch Friend Function einfuegenReduSAS
                                    // 04-11	ID Reduzierung
                                    // 12-14	Filiale
                                    // 15-34	IArtNr 		20 Stelle alphanumerisch
                                    // 35-42	Startdatum Filialartikel
                                    // 43-48	Reserve
                                    // 49-49	Neuer Status

                                    strSatz = "102";
                                    strSatz += DBDatei_Red_Pos.GetStr("GELOESCHT");
                                    strSatz += DBDatei_Red_Pos.GetStr("ID");
                                    strSatz += DBDatei_Red_Pos.GetStr("FILIALE");
                                    strSatz += DBDatei_Red_Pos.GetStr("ARTIKEL_NR");
                                    strSatz += new string(' ', 8);              // Startdatum Filialartikel
                                    strSatz += new string(' ', 6);              // Reserve
                                    strSatz += DBDatei_Red_Pos.GetStr("STATUS");
                                    srBC.WriteLine(strSatz);
                                    srBC.Flush();
                                    // The position is marked exported right after its line is
                                    // flushed, while it is still locked.
                                    DBDatei_Red_Pos.Put("INT_STATUS", string.Format(strStatusPos, iStatus + 10));
                                    DBDatei_Red_Pos.unlock();
                                }
                                else
                                {
                                    bOk = false;
                                }
                            }
                            DBDatei_Red_Pos.HISSkip();
                        }

                        // The header is marked exported only when no pending position failed to
                        // lock; otherwise it stays pending and its remaining positions are picked
                        // up next run.
                        if (bOk) { DBDatei_Red_Kopf.Put("INT_STATUS", string.Format(strStatusKopf, iStatus + 10)); }
                        DBDatei_Red_Kopf.unlock();
                    }
                }
                DBDatei_Red_Kopf.HISSkip();
            }
            if (srKo != null)
            {
                srKo.Flush();
                srKo.Close();
            }

            if (srBC != null)
            {
                srBC.Flush();
                srBC.Close();
            }

            // Both tables were opened with OpenDatei above and are closed here, before Dispose.
            if (DBDatei_Red_Kopf != default(DBDatei) && DBDatei_Red_Kopf.isValid()) { DBDatei_Red_Kopf.close(); }
            if (DBDatei_Red_Pos != default(DBDatei) && DBDatei_Red_Pos.isValid()) { DBDatei_Red_Pos.close(); }

            DBDatei_Red_Kopf.Dispose();
            DBDatei_Red_Pos.Dispose();

            if (bAutoModus == false)
            {
                MessageBox.Show(DBCode.DBGetText(117, 6, 12), DBCode.DBGetText(117, 6, 17), MessageBoxButtons.OK);
            }

            return 0;
        }
        #endregion

        #region Kunden für Salamander, CSV-Format

        /// <summary>
        /// KundenAufbereiten is the incremental customer export: it backs up SALAKUND, optionally
        /// clears it, writes one CSV file per client with an "N" line for each customer new to
        /// SALAKUND and an "A" line for each changed one, and, unless reset, an "L" line for each
        /// SALAKUND row not stamped in this run, which is then deleted.
        /// </summary>
        public static void KundenAufbereiten(bool bAutoModus, bool bReset, string[] vstrExportMandanten, string strExportPfad, BackgroundWorker worker, DoWorkEventArgs e)
        {
            TaldeVik.DBDatei pF_SALAKUND = new DBDatei("SALAKUND");
            TaldeVik.DBDatei pF_KUNDEN = new DBDatei("KUNDEN");
            List<string> vstrMandanten = new List<string>();

            string strMandant, strKundenNr;
            bool bSalamander;


            uint nAZ;
            Int32 j;
            String strPruefDatum, strModKZ;
            // Dateien
            SortedList<string, StreamWriter> pF_Out;

            // Zeitstempel für Kundendateinamen
            String strNow = System.DateTime.Now.ToString("yyyyMMddHHmmss");

            // CydetecMander-Mode Personenkasse?
            using (MiroRo.Misc.AI_Einstellungen Einstellungen = new MiroRo.Misc.AI_Einstellungen())
            {
                bSalamander = Einstellungen.getSalamander();
            }

            // The SALAKUND table is copied into Backup\<strNow>\ under the database folder before
            // any row changes; a missing source file makes File.Copy throw and ends the run.
            string strDBFPath = TaldeVik.DBCode.GetDBF();
            if (!System.IO.Directory.Exists(strDBFPath))
            {
                System.IO.Directory.CreateDirectory(strDBFPath);
            }

            strDBFPath += "Backup\\";
            if (!System.IO.Directory.Exists(strDBFPath))
            {
                System.IO.Directory.CreateDirectory(strDBFPath);
            }

            strDBFPath = strDBFPath + strNow + "\\";
            if (!System.IO.Directory.Exists(strDBFPath))
            {
                System.IO.Directory.CreateDirectory(strDBFPath);
            }

            System.IO.File.Copy(TaldeVik.DBCode.GetDBF() + "SALAKUND.DBF", strDBFPath + "SALAKUND.DBF");




            // A reset deletes all SALAKUND rows, or only those of the listed clients, so every
            // customer is later exported as new.
            if (bReset)
            {
                if ((vstrExportMandanten == default(string[])) || vstrExportMandanten.Length == 0)
                {
                    pF_SALAKUND.zap();
                }
                else
                {
                    pF_SALAKUND.HISTop();
                    while (!pF_SALAKUND.eof())
                    {
                        if (Array.Exists(vstrExportMandanten, element => element == pF_SALAKUND.GetStr("MANDANT")))
                        {
                            pF_SALAKUND.HISLock();
                            pF_SALAKUND.LoeschSatz();
                            pF_SALAKUND.unlock();
                        }
                        pF_SALAKUND.HISSkip();
                    }
                }
            }

            // Without a client filter every known client is exported; otherwise exactly the listed
            // numbers, each once, even ones with no client record.
            if ((vstrExportMandanten == default(string[])) || vstrExportMandanten.Length == 0)
            {
                foreach (MiroRo.Basisdaten.AI_Mandant Mandant in MiroRo.Basisdaten.AI_Mandant.getObjList())
                {
                    if (!vstrMandanten.Contains(Mandant.getNummer()))
                    {
                        vstrMandanten.Add(Mandant.getNummer());
                    }
                }
            }
            else
            {
                foreach (string P_Mandant in vstrExportMandanten)
                {
                    if (!vstrMandanten.Contains(P_Mandant))
                    {
                        vstrMandanten.Add(P_Mandant);
                    }
                }
            }

            pF_KUNDEN.select("KUNDEN");
            pF_SALAKUND.select("SALAKUND");

            if (!strExportPfad.EndsWith("\\")) { strExportPfad += "\\"; }

            pF_Out = new SortedList<string, StreamWriter>();

            foreach (string P_Mandant in vstrMandanten)
            {
                // Every client in the list gets a file such as 01_KUNDEN_<strNow>.csv, so
                // pF_Out[strMandant] exists for every customer that passes the filter below.
                pF_Out.Add(P_Mandant, new StreamWriter(string.Format("{0}{1}_KUNDEN_{2}.csv", strExportPfad, P_Mandant, strNow)));
                // Schnittstelle neu erstellt -> vorher alle Kunden löschen
                if (bReset)
                {
                    // On reset the file starts with a "K" line with empty fields; it ends in three
                    // "0" flags, because an empty date and empty flags are written that way.
                    KundenExport(pF_Out[P_Mandant], "K", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", DateTime.MinValue, "", "", "");
                }
            }

            #region Kundensätze

            j = 0;
            Int32 cnt = pF_KUNDEN.recCount();
            pF_KUNDEN.HISTop();
            while (!pF_KUNDEN.eof())
            {

                strKundenNr = pF_KUNDEN.GetStr("NUMMER");
                strMandant = pF_KUNDEN.GetStr("MANDANT");
                // Deleted rows, blank numbers and customers of other clients are skipped; with the
                // getSalamander setting, numbers below 1000 are skipped too, which needs a numeric
                // customer number for Convert.ToInt32.
                while (!pF_KUNDEN.eof() &&
                    (pF_KUNDEN.deleted() || strKundenNr.Trim() == string.Empty || !vstrMandanten.Contains(strMandant) || (bSalamander && Convert.ToInt32(strKundenNr) < 1000)))
                {
                    j++;
                    if (worker.CancellationPending) { e.Cancel = true; break; }
                    worker.ReportProgress(j * 100 / cnt, strKundenNr); pF_KUNDEN.HISSkip();
                    strKundenNr = pF_KUNDEN.GetStr("NUMMER"); strMandant = pF_KUNDEN.GetStr("MANDANT");
                }
                j++;
                if (pF_KUNDEN.eof() || worker.CancellationPending)
                {
                    if (worker.CancellationPending) { e.Cancel = true; break; }
                    break;
                }
                worker.ReportProgress(j * 100 / cnt, strKundenNr);

                bool lFlagUpdate = false;
                strModKZ = "";
                nAZ = 0;

                // A customer without a SALAKUND row under client + number is new: a row is
                // appended and locked and its line gets the key "N".
                if (pF_SALAKUND.HISSeek(strMandant + strKundenNr) != DBDatei.SUCCESS)
                {
                    strModKZ = "N";
                    pF_SALAKUND.NeuAppend();
                    pF_SALAKUND.HISLock();
                    pF_SALAKUND.Put("NUMMER", strKundenNr);
                    pF_SALAKUND.Put("MANDANT", strMandant);
                }
                else
                {
                    try
                    {

                        // PRUEFDAT holds yyyyMMddHHmmss and is turned into seconds since a fixed
                        // reference date. If it cannot be parsed, nAZ stays 0, so any GetAZ()
                        // value above 0 counts as a change.
                        strPruefDatum = pF_SALAKUND.GetStr("PRUEFDAT");
                        int strPruefDatum_Year = Convert.ToInt32(strPruefDatum.Substring(0, 4));
                        int strPruefDatum_Month = Convert.ToInt32(strPruefDatum.Substring(4, 2));
                        int strPruefDatum_Day = Convert.ToInt32(strPruefDatum.Substring(6, 2));
                        int hour = Convert.ToInt32(strPruefDatum.Substring(8, 2));
                        int minute = Convert.ToInt32(strPruefDatum.Substring(10, 2));
                        int sec = Convert.ToInt32(strPruefDatum.Substring(12, 2));

                        System.DateTime date1 = new DateTime(1992, 1, 1);
                        System.DateTime date2 = new DateTime(strPruefDatum_Year, strPruefDatum_Month, strPruefDatum_Day, hour, minute, sec);
                        // Seit wievielen Sekunden existiert der Datensatz?
                        System.TimeSpan diff1 = date2.Subtract(date1);

                        nAZ = Convert.ToUInt32(diff1.TotalSeconds);
                    }
                    catch
                    {
                    }
                }

                // A new customer, or one whose stored stamp in seconds is below the value GetAZ()
                // returns for the customer row, gets stamped and exported, with "A" for an
                // existing row.
                if ((strModKZ == "N") | lFlagUpdate || nAZ < pF_KUNDEN.GetAZ())
                {
                    if (strModKZ != "N") pF_SALAKUND.HISLock();
                    pF_SALAKUND.Put("PRUEFDAT", strNow);
                    pF_SALAKUND.unlock();
                    if (strModKZ == string.Empty) strModKZ = "A";
                }
                else
                {
                    // Unchanged customers are only stamped, so the closing pass does not take them
                    // as deleted.
                    pF_SALAKUND.HISLock();
                    pF_SALAKUND.Put("PRUEFDAT", strNow);
                    pF_SALAKUND.unlock();
                }
                if (strModKZ != string.Empty)
                {
                    KundenExport(pF_Out[strMandant], strModKZ, strMandant, strKundenNr, pF_KUNDEN.GetTrim("ANREDE"),
                        pF_KUNDEN.GetTrim("TITEL"), pF_KUNDEN.GetTrim("NAME1"), pF_KUNDEN.GetTrim("NAME2"), pF_KUNDEN.GetTrim("ZUSATZ"),
                        pF_KUNDEN.GetTrim("FIRMA"), pF_KUNDEN.GetTrim("STRASSE"), pF_KUNDEN.GetTrim("PLZ"), pF_KUNDEN.GetTrim("ORT"), pF_KUNDEN.GetTrim("LAND"),
                        pF_KUNDEN.GetTrim("EMAIL"), pF_KUNDEN.GetTrim("TELEFON1"), pF_KUNDEN.GetTrim("MOBILTEL"), pF_KUNDEN.GetDatum("GEBDATUM"),
                        pF_KUNDEN.GetTrim("ZUELDATVER").ToUpper(), pF_KUNDEN.GetTrim("NEWSLETTER").ToUpper(), pF_KUNDEN.GetTrim("GESPERRT").ToUpper());
                }
                pF_KUNDEN.HISSkip();
            }


            #endregion
            #region gelöschte Kunden
            // Without a reset, every SALAKUND row of a listed client whose PRUEFDAT is older than
            // this run belongs to a customer that was not visited and is exported with the key "L"
            // and deleted.
            if (!bReset)
            {
                foreach (StreamWriter outFile in pF_Out.Values)
                {
                    outFile.Flush();
                }

                pF_SALAKUND.select();
                pF_SALAKUND.HISTop();
                cnt = pF_SALAKUND.recCount() + 1;
                j = 0;
                while (!pF_SALAKUND.eof())
                {
                    j++;
                    if (worker.CancellationPending) { e.Cancel = true; break; }
                    worker.ReportProgress(j * 100 / cnt, "");
                    strMandant = pF_SALAKUND.GetStr("MANDANT");
                    if (vstrMandanten.Contains(strMandant))
                    {
                        // PRUEFDAT and strNow are both yyyyMMddHHmmss, so the ordinal text
                        // comparison is a time comparison.
                        if (string.Compare(pF_SALAKUND.GetStr("PRUEFDAT"), strNow) < 0)
                        {
                            strKundenNr = pF_SALAKUND.GetStr("NUMMER");
                            KundenExport(pF_Out[strMandant], "L", strMandant, strKundenNr,
                                                                    "", "", "", "", "", "", "", "", "", "", "", "", "", DateTime.MinValue,
                                                                    "", "", "");
                            pF_SALAKUND.HISLock();
                            pF_SALAKUND.LoeschSatz();
                            pF_SALAKUND.unlock();
                        }
                    }
                    pF_SALAKUND.HISSkip();
                }
                // Packing removes the rows marked as deleted in this pass.
                pF_SALAKUND.pack();
            }
            #endregion

            foreach (StreamWriter outFile in pF_Out.Values)
            {
                outFile.Flush();
                outFile.Close();
            }

            pF_SALAKUND.Dispose();
            pF_KUNDEN.Dispose();

            if (bAutoModus == false)
            {
                MessageBox.Show(DBCode.DBGetText(117, 6, 12), DBCode.DBGetText(117, 6, 16), MessageBoxButtons.OK);
            }
        }

        /// <summary>
        /// Export in CSV-Format
        /// </summary>
        private static void KundenExport(StreamWriter sr, string strModKZ, string strMandantNr, string strKundenNr,
                                        string strAnrede, string strTitel, string strName1, string strName2, string strZusatz,
                                        string strFirma, string strStrasse, string strPLZ, string strOrt, string strLandKZ,
                                        string strEMail, string strTelefon1, string strMobilTel, DateTime dtGeburtsdatum,
                                        string strZustimmungDaten, string strNewsletter, string strGesperrt)
        {
            // Writes one line of 20 semicolon-separated fields with no trailing separator.
            // Semicolons are removed from the text fields so they cannot split a field; the second
            // field is client number followed by customer number. A DateTime.MinValue birth date
            // gives an empty field, and each flag is "1" for "1" or "J" and "0" for anything else.
            string delim = ";";
            string strOutput = string.Empty;
            strOutput += strModKZ + delim;
            strOutput += strMandantNr + strKundenNr + delim;
            strOutput += strKundenNr + delim;
            strOutput += strAnrede.Replace(delim, "") + delim;
            strOutput += strTitel.Replace(delim, "") + delim;
            strOutput += strName1.Replace(delim, "") + delim;
            strOutput += strName2.Replace(delim, "") + delim;
            strOutput += strZusatz.Replace(delim, "") + delim;
            strOutput += strFirma.Replace(delim, "") + delim;
            strOutput += strStrasse.Replace(delim, "") + delim;
            strOutput += strPLZ.Replace(delim, "") + delim;
            strOutput += strOrt.Replace(delim, "") + delim;
            strOutput += strLandKZ.Replace(delim, "") + delim;
            strOutput += strEMail.Replace(delim, "") + delim;
            strOutput += strTelefon1.Replace(delim, "") + delim;
            strOutput += strMobilTel.Replace(delim, "") + delim;
            strOutput += (dtGeburtsdatum > DateTime.MinValue ? dtGeburtsdatum.ToString("yyyyMMdd") : "") + delim;
            strOutput += (strZustimmungDaten == "1" || strZustimmungDaten == "J" ? "1" : "0") + delim;
            strOutput += (strNewsletter == "1" || strNewsletter == "J" ? "1" : "0") + delim;
            strOutput += strGesperrt == "1" || strGesperrt == "J" ? "1" : "0";
            sr.WriteLine(strOutput);
        }
        #endregion
    }
}
