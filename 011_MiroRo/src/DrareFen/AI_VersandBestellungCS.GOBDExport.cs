/*
 * Exports the closed mail-order documents of a date range into three semicolon-separated CSV files
 * (invoices, credit notes, cancellations), and creates delivery notes from an order. The export
 * walks each document header file by date, looks up the matching order header for branch filter
 * and currency, and sums the document's position records through shared helpers. Delivery-note
 * creation writes a header, then positions and texts into instance file fields that are opened
 * lazily and reused. If no position is written, the header is deleted again. Static adapters open
 * an order by number, delegate to the instance methods and dispose it.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;

using FIL = MiroRo.Basisdaten.AI_Filiale;

// Using - Anweisungen zur Reduzierung von vollqualifizierten Objektnamen
using MIRORO = MiroRo;

namespace MiroRo.DrareFen
{
    /// <summary>
    /// Klasse kapselt den Zugriff auf die Datenbank für Bestellungen im Versandhandel
    /// </summary>
    public partial class AI_VersandBestellungCS : AI_VersandBestellung
    {
        #region GOBD-CSV-Export / GoBS-Pflichtkriterium "Datenträgerüberlassung"

        /// <summary>
        /// Gibt drei csv-Dateien mit abgeschlossenen Dokumenten für den angegebenen Zeitraum im angegebenen Verzeichnis zurück:
        /// VS_Rechnungen.csv, VS_Gutschriften.csv und VS_Stornierungen.csv
        /// </summary>
        /// <param name="dtDatumVon">DateTime: Beginndatum</param>
        /// <param name="dtDatumBis">DateTime: Endedatum</param>
        /// <param name="strExportVerzeichnis">string: Ziel-Verzeichnis</param>
        /// <param name="listFilialen">List(String): zu exportierende Verkaufsfilialen; leer oder null für alle</param>
        public static void GOBDExportCSV(DateTime dtDatumVon, DateTime dtDatumBis, string strExportVerzeichnis, List<String> listFilialen)
        {
            // The seven handles are declared outside the try so the finally block can dispose
            // whichever were opened. The null-conditional dispose covers handles never created
            // because an earlier open or select failed and returned.
            TaldeVik.DBDatei VSK_BEST = null;
            TaldeVik.DBDatei VSK_RECH = null;
            TaldeVik.DBDatei VSP_RECH = null;
            TaldeVik.DBDatei VSK_GUTS = null;
            TaldeVik.DBDatei VSP_GUTS = null;
            TaldeVik.DBDatei VSK_STOR = null;
            TaldeVik.DBDatei VSP_STOR = null;

            // A null branch list is treated like an empty one, and both mean that every branch is
            // exported.
            if (listFilialen == null)
                listFilialen = new List<String>();

            // Computed once; each of the three loops below uses it to decide whether a document
            // needs the branch check against its order.
            bool bExportAlleFilialen = listFilialen.Count == 0;

            // Reused for every row and reset before each document, so a currency from the previous
            // row never leaks into a row whose order is missing.
            String strWaehrung = String.Empty;
            String strNummer;

            //Exportverzeichnis erstellen, falls noch nicht vorhanden:
            if (!Directory.Exists(strExportVerzeichnis))
            {
                // If the directory cannot be created, the method returns silently and writes no
                // file, leaving the caller no error to see.
                try
                {
                    Directory.CreateDirectory(strExportVerzeichnis);
                }
                catch
                {
                    return;
                }
            }

            // Eight digits, year then month then day, so string order matches date order; it is
            // used as the seek key on the three date-ordered header files.
            String strDatumVon = dtDatumVon.ToString("yyyyMMdd");

            try
            {
                // Every file is opened and its order selected before any CSV is written; a failure
                // in any of them returns with no output at all, and the finally block disposes
                // what was already opened.
                VSK_BEST = new TaldeVik.DBDatei("VSK_BEST");
                if (!VSK_BEST.isValid() || VSK_BEST.select("VSK_BN") != TaldeVik.DBCode.__r4success)
                {
                    return;
                }

                VSK_RECH = new TaldeVik.DBDatei("VSK_RECH");
                if (!VSK_RECH.isValid() || VSK_RECH.select("VSK_RDDA") != TaldeVik.DBCode.__r4success)
                {
                    return;
                }
                VSP_RECH = new TaldeVik.DBDatei("VSP_RECH");
                if (!VSP_RECH.isValid() || VSP_RECH.select("VSP_RNP") != TaldeVik.DBCode.__r4success)
                {
                    return;
                }

                VSK_GUTS = new TaldeVik.DBDatei("VSK_GUTS");
                if (!VSK_GUTS.isValid() || VSK_GUTS.select("VSK_GDDA") != TaldeVik.DBCode.__r4success)
                {
                    return;
                }
                VSP_GUTS = new TaldeVik.DBDatei("VSP_GUTS");
                if (!VSP_GUTS.isValid() || VSP_GUTS.select("VSP_GNP") != TaldeVik.DBCode.__r4success)
                {
                    return;
                }

                VSK_STOR = new TaldeVik.DBDatei("VSK_STOR");
                if (!VSK_STOR.isValid() || VSK_STOR.select("VSK_SDDA") != TaldeVik.DBCode.__r4success)
                {
                    return;
                }
                VSP_STOR = new TaldeVik.DBDatei("VSP_STOR");
                if (!VSP_STOR.isValid() || VSP_STOR.select("VSP_SNP") != TaldeVik.DBCode.__r4success)
                {
                    return;
                }


                // Eight columns shared by all three CSV files. String.Format here uses the current
                // culture, so the decimal separator of the amounts follows the machine's settings;
                // dates are always written as dd.MM.yyyy.
                String strHeader = "Nummer;BestellNr;Datum;Betrag;BetragPos;BetragVersand;Waehrung;Status";
                String strFormat = "{0};{1};{2:dd.MM.yyyy};{3:0.00};{4:0.00};{5:0.00};{6};{7}";

                // Holds two meanings in turn: first whether the order header was found, then it is
                // overwritten by the position helper's export flag.
                bool bIstGueltig = false;

                // Rechnungen
                StreamWriter RechFile = new StreamWriter(Path.Combine(strExportVerzeichnis, "VS_Rechnungen.csv"), false);
                // The header is written even when no document falls into the range, so each file
                // exists with at least one line.
                RechFile.WriteLine(strHeader);
                // Positions the cursor at the first invoice on or after the start date; the date
                // is then read from that record to drive the loop.
                VSK_RECH.HISSeek(strDatumVon);
                DateTime dtRechDat = VSK_RECH.GetDatum("RECHDAT");
                DateTime dtStichtag = dtDatumVon;
                // The loop ends at the first invoice dated after the end date or at end of file,
                // so it relies on the selected order visiting invoices in ascending date order.
                while (dtRechDat <= dtDatumBis && !VSK_RECH.eof())
                {
                    // Buffered lines are flushed each time the date moves to a new day, so a
                    // failure later in the run leaves all earlier days fully on disk.
                    if (dtRechDat != dtStichtag)
                    {
                        RechFile.Flush();
                        dtStichtag = dtRechDat;
                    }

                    String strBestNr = VSK_RECH.GetStr("BESTNR");
                    // Seeking positions VSK_BEST on the order, which the branch check and the
                    // currency lookup then read as the current record.
                    bIstGueltig = VSK_BEST.HISSeek(strBestNr) == TaldeVik.DBCode.__r4success;

                    // With a branch filter, invoices whose order is missing or belongs to another
                    // branch are skipped. The cursor must be advanced and the date reread before
                    // continue, otherwise the loop would process the same record forever.
                    if (!bExportAlleFilialen)
                    {
                        if (bIstGueltig &&
                            GOBDExportCSV_VerkFilOK(VSK_BEST, listFilialen))
                        {
                        }
                        else
                        {
                            VSK_RECH.HISSkip();
                            dtRechDat = VSK_RECH.GetDatum("RECHDAT");
                            continue;
                        }
                    }

                    strWaehrung = string.Empty;

                    // Without a branch filter, an invoice whose order is not found is still
                    // exported, but with an empty currency column.
                    if (bIstGueltig)
                    {
                        strWaehrung = GOBDExportCSV_Waehrung(VSK_BEST);
                    }

                    int iStatus = VSK_RECH.GetInt("STATUS");
                    String strStatus = String.Empty;
                    // Paid and open invoices are reported as shipped, cancelled ones as cancelled,
                    // and any other status code as not shipped.
                    if (iStatus == STATUS_RECH_BEZAHLT || iStatus == STATUS_RECH_OFFEN)
                    {
                        strStatus = "versandt";
                    }
                    else if (iStatus == STATUS_RECH_STORNIERT)
                    {
                        strStatus = "storniert";
                    }
                    else
                    {
                        strStatus = "nicht versandt";
                    }

                    // The invoice number is both the first CSV column and the only key for finding
                    // the invoice positions.
                    strNummer = VSK_RECH.GetStr("RECHNR");

                    // No second key and no quantity field are passed, so the helper sums the
                    // stored GESAMT values of the invoice's positions.
                    double dBetragPos = GOBDExportCSV_BetragPos(ref VSP_RECH, strNummer, "RECHNR", "", "", "", out bIstGueltig);
                    double dPauschale = VSK_RECH.GetDouble("VS_BETRAG");
                    // The total column is positions plus flat shipping amount: positions 40.00 and
                    // VS_BETRAG 4.90 give the row values 44.90;40.00;4.90.
                    RechFile.WriteLine(
                        String.Format(
                            strFormat,
                            strNummer, strBestNr, dtRechDat,
                            dBetragPos + dPauschale,
                            dBetragPos, dPauschale,
                            strWaehrung, strStatus
                            )
                        );
                    VSK_RECH.HISSkip();
                    dtRechDat = VSK_RECH.GetDatum("RECHDAT");
                }
                // Flush and close must finish before the next file is opened; the writer is not in
                // a using block, so an exception skips this and is handled only by the outer
                // catch.
                RechFile.Flush();
                RechFile.Close();
                RechFile.Dispose();

                // Gutschriften
                StreamWriter GutsFile = new StreamWriter(Path.Combine(strExportVerzeichnis, "VS_Gutschriften.csv"), false);
                GutsFile.WriteLine(strHeader);
                // Credit notes are read the same way as invoices, starting from the first one on
                // or after the start date.
                VSK_GUTS.HISSeek(strDatumVon);
                DateTime dtGutsDat = VSK_GUTS.GetDatum("GUTSDAT");
                dtStichtag = dtDatumVon;
                // Same ascending-date assumption and end-date cut-off as the invoice loop.
                while (dtGutsDat <= dtDatumBis && !VSK_GUTS.eof())
                {
                    if (dtGutsDat != dtStichtag)
                    {
                        GutsFile.Flush();
                        dtStichtag = dtGutsDat;
                    }

                    String strBestNr = VSK_GUTS.GetStr("BESTNR");
                    // Order lookup for the credit note, again positioning VSK_BEST for branch and
                    // currency.
                    bIstGueltig = VSK_BEST.HISSeek(strBestNr) == TaldeVik.DBCode.__r4success;

                    // Same skip rule as for invoices; the skip branch has to advance the cursor
                    // and reread the date before continue.
                    if (!bExportAlleFilialen)
                    {
                        if (bIstGueltig && GOBDExportCSV_VerkFilOK(VSK_BEST, listFilialen))
                        {
                        }
                        else
                        {
                            VSK_GUTS.HISSkip();
                            dtGutsDat = VSK_GUTS.GetDatum("GUTSDAT");
                            continue;
                        }
                    }

                    strWaehrung = string.Empty;
                    // As with invoices, a missing order yields an empty currency only when all
                    // branches are exported.
                    if (bIstGueltig)
                    {
                        strWaehrung = GOBDExportCSV_Waehrung(VSK_BEST);
                    }

                    // Credit numbers are only unique per order, so the CSV number column is the
                    // order number followed by the credit number, e.g. order 1234 with credit 2
                    // gives 12342.
                    strNummer = VSK_GUTS.GetStr("GUTSNR");
                    // Credit positions are keyed by order number plus credit number; the sum again
                    // uses GESAMT because no quantity field is given.
                    double dBetragPos = GOBDExportCSV_BetragPos(ref VSP_GUTS, strBestNr, "BESTNR", strNummer, "GUTSNR", "", out bIstGueltig);
                    double dPauschale = VSK_GUTS.GetDouble("VS_BETRAG");
                    // Credit notes carry no status lookup; every exported row gets the fixed
                    // status "erstellt".
                    GutsFile.WriteLine(
                        String.Format(
                            strFormat,
                            strBestNr + strNummer, strBestNr, dtGutsDat,
                            dBetragPos + dPauschale,
                            dBetragPos, dPauschale,
                            strWaehrung, "erstellt"
                            )
                        );
                    VSK_GUTS.HISSkip();
                    dtGutsDat = VSK_GUTS.GetDatum("GUTSDAT");
                }
                GutsFile.Flush();
                GutsFile.Close();
                GutsFile.Dispose();

                // Stornierungen
                StreamWriter StorFile = new StreamWriter(Path.Combine(strExportVerzeichnis, "VS_Stornierungen.csv"), false);
                StorFile.WriteLine(strHeader);
                // Cancellations follow the same date-driven walk from the start date.
                VSK_STOR.HISSeek(strDatumVon);
                DateTime dtStorDat = VSK_STOR.GetDatum("STORDAT");
                dtStichtag = dtDatumVon;
                // Same ascending-date assumption and end-date cut-off as the other two loops.
                while (dtStorDat <= dtDatumBis && !VSK_STOR.eof())
                {
                    if (dtStorDat != dtStichtag)
                    {
                        StorFile.Flush();
                        dtStichtag = dtStorDat;
                    }

                    String strBestNr = VSK_STOR.GetStr("BESTNR");
                    // Order lookup for the cancellation, positioning VSK_BEST for branch and
                    // currency.
                    bIstGueltig = VSK_BEST.HISSeek(strBestNr) == TaldeVik.DBCode.__r4success;

                    // Same branch filter rule; skipping needs the cursor advance and date reread
                    // before continue.
                    if (!bExportAlleFilialen)
                    {
                        if (bIstGueltig && GOBDExportCSV_VerkFilOK(VSK_BEST, listFilialen))
                        {
                        }
                        else
                        {
                            VSK_STOR.HISSkip();
                            dtStorDat = VSK_STOR.GetDatum("STORDAT");
                            continue;
                        }
                    }

                    strWaehrung = String.Empty;
                    if (bIstGueltig)
                    {
                        strWaehrung = GOBDExportCSV_Waehrung(VSK_BEST);
                    }

                    // As for credit notes, the number column combines order number and
                    // cancellation number.
                    strNummer = VSK_STOR.GetStr("STORNR");
                    // Passing STOR_MENGE makes the helper compute each position as cancelled
                    // quantity times discounted price, and only shipped positions count.
                    double dBetragPos = GOBDExportCSV_BetragPos(ref VSP_STOR, strBestNr, "BESTNR", strNummer, "STORNR", "STOR_MENGE", out bIstGueltig);
                    double dPauschale = VSK_STOR.GetDouble("VS_BETRAG");
                    // A cancellation is written only if the helper found at least one shipped
                    // position; cancellations of unshipped goods produce no row.
                    if (bIstGueltig)
                    {
                        StorFile.WriteLine(
                            String.Format(
                                strFormat,
                                strBestNr + strNummer, strBestNr, dtStorDat,
                                dBetragPos + dPauschale,
                                dBetragPos, dPauschale,
                                strWaehrung, "erstellt"
                                )
                            );
                    }
                    VSK_STOR.HISSkip();
                    dtStorDat = VSK_STOR.GetDatum("STORDAT");
                }
                // Closes the last file; after this all three exports are complete.
                StorFile.Flush();
                StorFile.Close();
                StorFile.Dispose();
            }
            catch (Exception e)
            {
                // Any exception is shown to the user in a message box and not rethrown; files
                // already written stay on disk as they are.
                MessageBox.Show(e.ToString());
            }
            finally
            {
                // Releases every database handle, whether the export finished, returned early or
                // failed.
                VSK_BEST?.Dispose();
                VSK_RECH?.Dispose();
                VSP_RECH?.Dispose();
                VSK_GUTS?.Dispose();
                VSP_GUTS?.Dispose();
                VSK_STOR?.Dispose();
                VSP_STOR?.Dispose();
            }
        }

        /// <summary>
        /// Testet, ob der Verkaufsfilialdatensatz mit filiale gleich der Filiale im Auftrag Verk_fil
        ///  in listFilialen ist
        /// </summary>
        /// <param name="VSK-BEST">TaldeVik.DBDatei: Datenbankdatei mit geöffneter VSK_BEST - Datenbank</param>
        /// <param name="listFilialen">List<String>: liste mit Filialkuerzeln</param>
        /// <returns>bool true: gleich, false: sonst</returns>
        private static bool GOBDExportCSV_VerkFilOK(TaldeVik.DBDatei VSK_BEST,
                                                    List<string> listFilialen)
        {

            // An exact, case-sensitive List.Contains on the untrimmed GetStr value of VERKFIL, so
            // branch codes in the list must match that value character for character.
            return listFilialen.Contains(VSK_BEST.GetStr("VERKFIL"));
        }

        /// <summary>Ermittle Gesamt der Positionen zu einem Dokument
        /// </summary>
        /// <param name="VSP_XXXX">DBDatei; auf der die Auswertung erfolgen soll</param>
        /// <param name="strNummer1">string; Schlüssel-Nr 1 wonach gesucht wird</param>
        /// <param name="strFeldnameNummer1">string; Dateifeldname zu Schlüssel-Nr 1</param>
        /// <param name="strNummer2">string; Schlüssel-Nr 2 wonach gesucht wird</param>
        /// <param name="strFeldnameNummer2">string; Dateifeldname zu Schlüssel-Nr 2</param>
        /// <param name="strFeldnameMenge">string;</param>
        /// <param name="bExport">out; bool; ob dieser Datensatz exportiert werden kann</param>
        /// <returns>double; Gesamtwert der Positionen</returns>

        private static double GOBDExportCSV_BetragPos(ref TaldeVik.DBDatei VSP_XXXX,
                                                     String strNummer1, String strFeldnameNummer1,
                                                     String strNummer2, String strFeldnameNummer2, String strFeldnameMenge,
                                                     out bool bExport)
        {
            // Running total of the matching positions; it stays 0.0 when the document has no
            // positions.
            double dGesamt = 0.0;
            int iStatus;
            // For invoices and credit notes the export flag starts true. For cancellations it
            // starts false and becomes true only when a shipped position is found below.
            bExport = (VSP_XXXX.alias() != "VSP_STOR");

            // The seek key appends the second number only when a second field name is given, e.g.
            // order 1234 and credit 2 seek "12342"; invoices seek by invoice number alone.
            VSP_XXXX.HISSeek(strNummer1 + (strFeldnameNummer2 != String.Empty ? strNummer2 : ""));
            // Loops while the key fields still match the requested numbers and the file is not at
            // its end, so it relies on the positions of one document lying next to each other in
            // the selected order.
            while (VSP_XXXX.GetStr(strFeldnameNummer1) == strNummer1 &&
                    (strFeldnameNummer2 == String.Empty || VSP_XXXX.GetStr(strFeldnameNummer2) == strNummer2) &&
                    !VSP_XXXX.eof())
            {
                // Invoice positions are counted only with status LIEFERBAR or STORNIERT; any other
                // position is skipped after advancing the cursor.
                if (VSP_XXXX.alias() == "VSP_RECH")
                {
                    iStatus = VSP_XXXX.GetInt("STATUS");
                    if (iStatus != STATUS_RECHPOS_LIEFERBAR &&
                        iStatus != STATUS_RECH_STORNIERT)
                    {
                        VSP_XXXX.HISSkip();
                        continue;
                    }
                }
                else if (VSP_XXXX.alias() == "VSP_STOR")
                {
                    // For cancellations, only positions with the shipped status count, and finding
                    // one makes the document exportable.
                    if (VSP_XXXX.GetInt("STATUS") != STATUS_BESTPOS_VERSANDT)
                    {
                        VSP_XXXX.HISSkip();
                        continue;
                    }
                    else
                    {
                        bExport = true;
                    }
                }
                // Without a quantity field the stored line total GESAMT is summed as it is.
                if (strFeldnameMenge == String.Empty)
                {
                    dGesamt += VSP_XXXX.GetDouble("GESAMT");
                    VSP_XXXX.HISSkip();
                    continue;
                }
                // PROZENT "J" means NACHLASS is a percentage: quantity 2, price 50.00 and discount
                // 10 give 2 * 45.00 = 90.00.
                if (VSP_XXXX.GetStr("PROZENT") == "J")
                {
                    dGesamt += VSP_XXXX.GetInt(strFeldnameMenge) * (VSP_XXXX.GetDouble("PREIS") * (100.0 - VSP_XXXX.GetDouble("NACHLASS")) / 100.0);
                }
                else
                {
                    // Otherwise NACHLASS is an amount off the unit price: quantity 2, price 50.00
                    // and discount 10 give 2 * 40.00 = 80.00.
                    dGesamt += VSP_XXXX.GetInt(strFeldnameMenge) * (VSP_XXXX.GetDouble("PREIS") - VSP_XXXX.GetDouble("NACHLASS"));
                }
                // Advancing after each counted position is what moves the loop forward; each skip
                // branch above does the same before its continue.
                VSP_XXXX.HISSkip();
            }
            return dGesamt;
        }//GOBDExportCSV_BetragPos

        /// <summary>
        /// Ermittelt den Währungscode (alpha 3) zur verkaufenden Filiale
        /// </summary>
        /// <returns>
        /// string: z.B. EUR oder NGN</returns>
        private static string GOBDExportCSV_Waehrung(TaldeVik.DBDatei VSK_BEST)
        {
            // The order's own currency code wins when it is set; trimming makes a blank field
            // count as empty.
            string strAktWaehrung = VSK_BEST.GetTrim("WAEHRUNG");
            if (strAktWaehrung.Length == 0)
            {
                // Falls back to the currency of the selling branch's mandant; when the branch
                // object is not valid the empty string is returned.
                FIL aktFil = FIL.getObject(VSK_BEST.GetStr("VERKFIL"));
                if (aktFil.istGueltig())
                {
                    strAktWaehrung = aktFil.getMandWaehrung().Trim();
                }
            }
            return strAktWaehrung;
        }

        #endregion GOBD-CSV-Export / GoBS-Pflichtkriterium "Datenträgerüberlassung"

        #region Adapter für VBA-Ausdrucke

        /// <summary>
        /// Erzeugt zu einer Bestellung die zugehörige Rechnung
        /// </summary>
        /// <param name="strBestNr">string: Bestellnummer ( am besten direkt die Datei öffnen und Wert holen)</param>
        /// <param name="strRechNr">out string: Nummer der erzeugten Rechnung</param>
        /// <param name="bIstNachlieferung">bool: Flag ob Nachlieferung</param>
        /// <param name="bImmerErzeugen">bool: Rechnung immer erzeugen</param>
        /// <param name="listPos">List(String): Liste der zu berücksichtigenden Positionsnummern</param>
        /// <returns>bool: ob erfolgreich</returns>
        public static bool erzeugeRechnung(string strBestNr, out string strRechNr, bool bIstNachlieferung, bool bImmerErzeugen, List<string> listPos)
        {
            // Opens the order by number for the duration of the call and disposes it afterwards;
            // success means the instance method returned a non-empty invoice number.
            using (MIRORO.DrareFen.AI_VersandBestellungCS BEST = new MIRORO.DrareFen.AI_VersandBestellungCS(strBestNr))
            {
                strRechNr = BEST.erzeugeRechnung(bIstNachlieferung, bImmerErzeugen, listPos);
                return strRechNr != String.Empty;
            }
        }

        /// <summary>
        /// Erzeugt zu einer Bestellung den zugehörigen Lieferschein
        /// </summary>
        /// <param name="strBestNr">string: Bestellnummer ( am besten direkt die Datei öffnen und Wert holen)</param>
        /// <param name="viPositionen">int[]: Liste der zuberücksichtigenden Positionsnummern. nullreferenz, wenn alle berücksichtigt werden sollen.</param>
        /// <returns>string: Nummer des erzeugten Lieferscheines; String.Empty, wenn nicht erfolgreich</returns>
        public static string erzeugeLieferschein(string strBestNr, int[] viPositionen)
        {
            String strLiefNr;
            // Same adapter pattern as above: the delivery-note number is taken out of the using
            // block and returned after the order has been disposed.
            using (MIRORO.DrareFen.AI_VersandBestellungCS BEST = new MIRORO.DrareFen.AI_VersandBestellungCS(strBestNr))
            {
                strLiefNr = BEST.erzeugeLieferschein(viPositionen);
            }
            return strLiefNr;
        }

        #endregion Adapter für VBA-Ausdrucke

        #region Schnittstelle zu den Kassendialogen

        /// <summary>
        /// Erzeugt zu einer Bestellung den zugehörigen Lieferschein
        /// </summary>
        /// <param name="viPositionen">int[]: Liste der zuberücksichtigenden Positionsnummern. nullreferenz, wenn alle berücksichtigt werden sollen.</param>
        /// <returns>string: Nummer des erzeugten Lieferscheines; String.Empty, wenn nicht erfolgreich</returns>
        public string erzeugeLieferschein(int[] viPositionen)
        {
            // Liefernummer initialisieren
            String strLiefNr = String.Empty;

            // Bestellungsnummer aus dem aktuellen Rechord ermitteln
            String strBestNr = getBestNr();

            // The delivery-number counter is held open for the whole creation. The using covers
            // the following if without braces, and nothing is written if the counter is not valid.
            using (MIRORO.Misc.AI_Zaehler ai_Zaehler = new MIRORO.Misc.AI_Zaehler(MIRORO.Misc.AI_Zaehler.ZAEHLER_ID.VORGANG_VERSANDLIEF, true))
                if (ai_Zaehler.istGueltig())
                {
                    // Lieferschein-Kopf schreiben
                    strLiefNr = schreibeLieferscheinKopf(viPositionen != null);
                    // Null and empty both mean no header was created, so no positions are
                    // attempted.
                    if (strLiefNr != null && strLiefNr != String.Empty)
                    {
                        // Positionen schreiben. Wurde keine Position geschrieben, wird der Kopf gleich wieder gelöscht
                        if (schreibeLieferscheinPositionen(strLiefNr, viPositionen))
                        {
                            // Update the parent class variables
                            try
                            {
                                // The new number is also recorded in the parent class; a number
                                // that cannot be converted to int is ignored and does not fail the
                                // delivery note.
                                AI_VersandBestellung.setLastLiefNr(Convert.ToInt32(strLiefNr));
                            }
                            catch (Exception) {; }
                        }
                        else
                        {
                            // Kopf wieder löschen, da keine Position geschrieben wurde
                            if (m_VSK_LIEF == null)
                            {
                                // Normally already open from writing the header; it is opened here
                                // only if the field is still null.
                                m_VSK_LIEF = new TaldeVik.DBDatei("_VSK_LIEF");
                            }
                            // The delivery header order is selected again so that the seek by
                            // delivery number finds the header just written.
                            m_VSK_LIEF.select("VSK_LN");
                            if (m_VSK_LIEF.HISSeek(strLiefNr) == TaldeVik.DBDatei.SUCCESS)
                            {
                                // The header is deleted only if the record can be locked;
                                // otherwise the empty header stays.
                                if (m_VSK_LIEF.HISLock())
                                {
                                    m_VSK_LIEF.LoeschSatz();
                                    m_VSK_LIEF.unlock();
                                }
                            }
                        }
                    }
                }
            // The header writer returns null on failure; callers get String.Empty instead.
            if (strLiefNr == null)
            {
                strLiefNr = String.Empty;
            }
            return strLiefNr;
        }

        /// <summary>
        /// Beschreibt die VSK_LIEF und VST_LIEF-Datendatei
        /// </summary>
        /// <param name="bAllePositionen">bool: Flag, ob über alle Positionen erzeugt werden soll wenn IstProVkPos die Regel erfordert</param>
        /// <returns>String: neue Lieferungsnummer</returns>
        private string schreibeLieferscheinKopf(bool bAllePositionen)
        {
            // Lieferscheinnummer:
            String strLiefNr = null;

            // Datum und Uhrzeit der Lieferung:
            DateTime dtLiefDatZeit = DateTime.Now;

            // Bestellungsnummer aus dem Orginalauftrag holen: VSK_BEST.BESTNR
            String strBestNr = getBestNr();

            // Belege öffnen
            if (m_VSK_LIEF == null)
            {
                // These four file fields are opened once per instance and reused by later calls;
                // the order is selected on every call because other methods may have changed it.
                m_VSK_LIEF = new TaldeVik.DBDatei("VSK_LIEF");
            }
            m_VSK_LIEF.select("VSK_LN");
            if (m_VSK_BEST == null)
            {
                m_VSK_BEST = new TaldeVik.DBDatei("VSK_BEST");
            }
            m_VSK_BEST.select("VSK_BN");
            if (m_VST_LIEF == null)
            {
                m_VST_LIEF = new TaldeVik.DBDatei("VST_LIEF");
            }
            m_VST_LIEF.select("VST_LIEF");
            if (m_VST_BEST == null)
            {
                m_VST_BEST = new TaldeVik.DBDatei("VST_BEST");
            }
            m_VST_BEST.select("VST_BEST");

            // Nothing is created, and null is returned, when the order header is not found.
            if (m_VSK_BEST.HISSeek(strBestNr) == TaldeVik.DBDatei.SUCCESS)
            {
                int iStatus = m_VSK_BEST.GetInt("STATUS");
                // Without explicit positions, a delivery note is created only for orders in one of
                // these in-progress, ready-to-ship or partly-shipped states.
                if (bAllePositionen ||
                    (iStatus == STATUS_BEST_VOLLSTAENDIG_INBEARBEITUNG ||
                    iStatus == STATUS_BEST_TEILWEISE_INBERABEITUNG ||
                    iStatus == STATUS_BEST_VOLLSTAENDIG_VERSANDFERTIG ||
                    iStatus == STATUS_BEST_TEILWEISE_VERSANDFERTIG ||
                    iStatus == STATUS_BEST_TEILWEISE_VERSANDT)
                    )
                {
                    //Liefernummer ermitteln:
                    strLiefNr = holeNaechsteLiefNr();
                    // A null number from holeNaechsteLiefNr means no number could be drawn, and no
                    // header is appended.
                    if (strLiefNr != null)
                    {
                        //Lieferung wird erzeugt:
                        if (m_VSK_LIEF.NeuAppend() == TaldeVik.DBDatei.SUCCESS && m_VSK_LIEF.HISLock())
                        {
                            m_VSK_LIEF.Put("LIEFNR", strLiefNr);
                            // Only day, month and year are stored, so the time of creation is
                            // dropped.
                            m_VSK_LIEF.PutDatum("LIEFDAT", dtLiefDatZeit.Day, dtLiefDatZeit.Month, dtLiefDatZeit.Year);
                            m_VSK_LIEF.Put("BESTNR", strBestNr);
                            m_VSK_LIEF.Put("MANDANT", m_VSK_BEST.GetStr("MANDANT"));
                            m_VSK_LIEF.Put("KUND_NR", m_VSK_BEST.GetStr("KUND_NR"));
                            // The header is marked with a delivery address when the instance
                            // reports one; otherwise the order's own flag is copied.
                            if (this.getLieferAdr())
                            {
                                m_VSK_LIEF.Put("LIEFERADR", "J");
                            }
                            else
                            {
                                m_VSK_LIEF.Put("LIEFERADR", m_VSK_BEST.GetStr("LIEFERADR"));
                            }
                            m_VSK_LIEF.Put("ISTNACHLIE", m_VSK_BEST.GetStr("ISTNACHLIE"));
                            m_VSK_LIEF.Put("NACHLIEREF", m_VSK_BEST.GetStr("NACHLIEREF"));
                            m_VSK_LIEF.Put("ZAHLART", m_VSK_BEST.GetInt("ZAHLART"));
                            m_VSK_LIEF.Put("NACHLASS", m_VSK_BEST.GetDouble("NACHLASS"));
                            m_VSK_LIEF.Put("NACHGRUND", m_VSK_BEST.GetInt("NACHGRUND"));
                            m_VSK_LIEF.Put("PROZENT", m_VSK_BEST.GetStr("PROZENT"));
                            m_VSK_LIEF.Put("VS_KOSTEN", m_VSK_BEST.GetInt("VS_KOSTEN"));
                            m_VSK_LIEF.Put("VS_MWST", m_VSK_BEST.GetDouble("VS_MWST"));
                            m_VSK_LIEF.Put("VS_BETRAG", m_VSK_BEST.GetDouble("VS_BETRAG"));
                            m_VSK_LIEF.Put("VS_ARTTEXT", m_VSK_BEST.GetStr("VS_ARTTEXT"));
                            // New delivery notes start as ready to print, whatever status the
                            // order has.
                            m_VSK_LIEF.Put("STATUS", STATUS_LIEF_DRUCKBEREIT);
                            m_VSK_LIEF.Put("NETTORECH", m_VSK_BEST.GetBool("NETTORECH"));
                            m_VSK_LIEF.Put("HERKUNFT", m_VSK_BEST.GetInt("HERKUNFT"));
                            m_VSK_LIEF.unlock();
                            // Unlock and flush the header before the texts are written.
                            m_VSK_LIEF.flush();

                            // Texte schreiben:
                            if (m_VST_BEST.HISSeek(strBestNr + VST_TEXTTYP_KUNDE) == TaldeVik.DBDatei.SUCCESS)
                            {
                                if (m_VST_LIEF.NeuAppend() == TaldeVik.DBDatei.SUCCESS)
                                {
                                    if (m_VST_LIEF.HISLock())
                                    {
                                        m_VST_LIEF.Put("LIEFNR", strLiefNr);
                                        m_VST_LIEF.Put("TYP", VST_TEXTTYP_KUNDE);
                                        m_VST_LIEF.Put("TEXT", m_VST_BEST.GetStr("TEXT"));
                                        m_VST_LIEF.unlock();
                                        m_VST_LIEF.flush();
                                    }
                                }
                            }
                            if (m_VST_BEST.HISSeek(strBestNr + VST_TEXTTYP_BEZEICHNUNG) == TaldeVik.DBDatei.SUCCESS)
                            {
                                if (m_VST_LIEF.NeuAppend() == TaldeVik.DBDatei.SUCCESS)
                                {
                                    if (m_VST_LIEF.HISLock())
                                    {
                                        m_VST_LIEF.Put("LIEFNR", strLiefNr);
                                        m_VST_LIEF.Put("TYP", VST_TEXTTYP_BEZEICHNUNG);
                                        m_VST_LIEF.Put("TEXT", m_VST_BEST.GetStr("TEXT"));
                                        m_VST_LIEF.unlock();
                                        m_VST_LIEF.flush();
                                    }
                                }
                            }
                        }
                        else
                        {
                            //........... Fehler beim Anlegen des Lieferscheins
                            strLiefNr = null;
                        }
                    }
                }
            }
            return strLiefNr;
        }//schreibeLieferscheinKopf

        /// <summary>
        /// Beschreibt die VSP_LIEF und VST_LIPO-Datendatei
        /// </summary>
        /// <param name="strLiefNr">String: Lieferungsnummer</param>
        /// <param name="viPositionen">int[]: Liste der zuberücksichtigenden Positionsnummern. nullreferenz, wenn alle berücksichtigt werden sollen.</param>
        /// <returns>bool</returns>
        private bool schreibeLieferscheinPositionen(String strLiefNr, int[] viPositionen)
        {
            // Becomes true once any position is written; the caller uses it to decide whether the
            // header is kept.
            bool bSchreibeKopf = false;
            int iStatus;
            DateTime dtRechDatZeit = DateTime.Now;

            // Bestellungsnummer aus dem Orginalauftrag holen: VSK_BEST.BESTNR
            String strBestNr = getBestNr();

            // Belege öffnen
            if (m_VSP_LIEF == null)
            {
                m_VSP_LIEF = new TaldeVik.DBDatei("VSP_LIEF");
            }
            m_VSP_LIEF.select("VSP_LNP");
            if (m_VSP_BEST == null)
            {
                m_VSP_BEST = new TaldeVik.DBDatei("VSP_BEST");
            }
            m_VSP_BEST.select("VSP_BNP");
            if (m_VST_BEPO == null)
            {
                m_VST_BEPO = new TaldeVik.DBDatei("VST_BEPO");
            }
            m_VST_BEPO.select("VST_BEPO");
            if (m_VST_LIPO == null)
            {
                m_VST_LIPO = new TaldeVik.DBDatei("VST_LIPO");
            }
            m_VST_LIPO.select("VST_LIPO");


            // Walks all positions of the order while the order number still matches the current
            // position record.
            m_VSP_BEST.HISSeek(strBestNr);
            while (m_VSP_BEST.GetStr("BESTNR") == strBestNr)
            {
                bool bHolePos = false;

                // Without an explicit list, positions are taken by status: deliverable or in
                // progress.
                if (viPositionen == null)
                {
                    iStatus = m_VSP_BEST.GetInt("STATUS");
                    if (iStatus == STATUS_BESTPOS_LIEFERBAR || iStatus == STATUS_BESTPOS_INBERABEITUNG)
                    {
                        bHolePos = true;
                    }
                }
                else
                {
                    // With an explicit list, a position is taken when its POS number appears in
                    // the array, whatever its status.
                    int vkPos = m_VSP_BEST.GetInt("POS");
                    foreach (int konkVkPos in viPositionen)
                    {
                        if (konkVkPos == vkPos)
                        {
                            bHolePos = true;
                            break;
                        }
                    }
                }

                if (bHolePos)
                {
                    if (m_VSP_LIEF.NeuAppend() == TaldeVik.DBDatei.SUCCESS)
                    {
                        if (m_VSP_LIEF.HISLock())
                        {
                            // Position in Lieferschein
                            m_VSP_LIEF.Put("LIEFNR", strLiefNr);
                            m_VSP_LIEF.PutDatum("LIEFDAT", dtRechDatZeit.Day, dtRechDatZeit.Month, dtRechDatZeit.Year);
                            m_VSP_LIEF.Put("POS", m_VSP_BEST.GetStr("POS"));
                            m_VSP_LIEF.Put("IARTNR", m_VSP_BEST.GetStr("IARTNR"));
                            m_VSP_LIEF.Put("ARTIKEL_NR", m_VSP_BEST.GetStr("ARTIKEL_NR"));
                            m_VSP_LIEF.Put("GROESSE", m_VSP_BEST.GetStr("GROESSE"));
                            m_VSP_LIEF.Put("GROEPOS", m_VSP_BEST.GetStr("GROEPOS"));
                            // The delivery quantity is the full ordered quantity of the position.
                            m_VSP_LIEF.Put("LIEF_MENGE", m_VSP_BEST.GetInt("BEST_MENGE"));
                            m_VSP_LIEF.Put("STATUS", STATUS_LIEF_DRUCKBEREIT);
                            m_VSP_LIEF.Put("PREIS", m_VSP_BEST.GetDouble("PREIS"));
                            m_VSP_LIEF.Put("RED_PREIS", m_VSP_BEST.GetDouble("RED_PREIS"));
                            m_VSP_LIEF.Put("NACHLASS", m_VSP_BEST.GetDouble("NACHLASS"));
                            m_VSP_LIEF.Put("NACHGRUND", m_VSP_BEST.GetInt("NACHGRUND"));
                            m_VSP_LIEF.Put("PROZENT", m_VSP_BEST.GetStr("PROZENT"));
                            m_VSP_LIEF.Put("GESAMT", m_VSP_BEST.GetDouble("GESAMT"));
                            m_VSP_LIEF.Put("PERS_NR", m_VSP_BEST.GetTrim("PERS_NR"));
                            m_VSP_LIEF.Put("MWST", m_VSP_BEST.GetDouble("MWST"));

                            // Marks the order position with delivery number and date; if that lock
                            // fails, the delivery position is still written and counted.
                            if (m_VSP_BEST.HISLock())
                            {
                                m_VSP_BEST.Put("LIEFNR", strLiefNr);
                                m_VSP_BEST.PutDatum("LIEFDAT", dtRechDatZeit.Day, dtRechDatZeit.Month, dtRechDatZeit.Year);
                                m_VSP_BEST.unlock();
                            }
                            bSchreibeKopf = true;

                            m_VSP_LIEF.unlock();

                            // Texte schreiben:
                            String strPosNr = m_VSP_BEST.GetStr("POS");
                            if (m_VST_BEPO.HISSeek(strBestNr + strPosNr) == TaldeVik.DBDatei.SUCCESS)
                            {
                                // Copies every consecutive text record of this position, stopping
                                // at end of file or when order or position no longer match.
                                do
                                {
                                    if (m_VST_LIPO.NeuAppend() == TaldeVik.DBDatei.SUCCESS)
                                    {
                                        if (m_VST_LIPO.HISLock())
                                        {
                                            m_VST_LIPO.Put("LIEFNR", strLiefNr);
                                            m_VST_LIPO.Put("TYP", m_VST_BEPO.GetStr("TYP"));
                                            m_VST_LIPO.Put("POS", strPosNr);
                                            m_VST_LIPO.Put("TEXT", m_VST_BEPO.GetStr("TEXT"));
                                            m_VST_LIPO.unlock();
                                        }
                                    }
                                    m_VST_BEPO.HISSkip();
                                } while (!m_VST_BEPO.eof() && m_VST_BEPO.GetStr("BESTNR") == strBestNr && m_VST_BEPO.GetStr("POS") == strPosNr);
                            }
                        }
                    }
                }
                m_VSP_BEST.HISSkip();
            }
            // The position and text files are flushed once after the loop rather than per record.
            m_VSP_LIEF.flush();
            m_VST_LIPO.flush();
            return bSchreibeKopf;
        }//schreibeLieferscheinPositionen

        /// <summary>
        /// Setzt den Plattformstatus nach Anwendung der Plattformapis im Falle eines Plattformauftrags
        /// </summary>
        /// <param name="strBestNr">string: Bestellnummer</param>
        /// <param name="KopfPlattformStatus">char: Kopf-Plattformstatus</param>
        /// <returns>int:
        ///     0   erfolgreich
        ///     -1  Fehler beim öffnen der VSK_BEST
        ///     -2  Fehler beim Seek
        ///     -3  Satz kann nicht gelockt werden
        ///     -5  sonstiger Fehler
        /// </returns>
        public static int updatePlattformStatus(string strBestNr, char KopfPlattformStatus)
        {
            // Returns 0 on success and a negative code for each failure stage, as listed in the
            // summary.
            TaldeVik.DBDatei VSK_BEST = null;
            try
            {
                VSK_BEST = new TaldeVik.DBDatei("VSK_BEST");
                if (!VSK_BEST.isValid() || VSK_BEST.select("VSK_BN") != TaldeVik.DBCode.__r4success)
                {
                    return -1;
                }
                if (VSK_BEST.HISSeek(strBestNr) != TaldeVik.DBDatei.SUCCESS)
                {
                    return -2;
                }
                if (VSK_BEST.HISLock())
                {
                    // The status character is stored as a one-character string.
                    VSK_BEST.Put("PLATSTATUS", KopfPlattformStatus.ToString());
                    VSK_BEST.unlock();
                }
                else
                {
                    return -3;
                }
                return 0;
            }
            catch
            {
                return -5;
            }
            finally
            {
                // The file is closed only if it was valid, but it is disposed in every case.
                if (VSK_BEST != null)
                {
                    if (VSK_BEST.isValid())
                        VSK_BEST.close();

                    VSK_BEST.Dispose();
                }
            }
        } //updatePlattformStatus

        #endregion Schnittstelle zu den Kassendialogen
    }
}
