/*
 * Reads a fixed-width MDE export file, checks each 72-character record and turns the accepted ones
 * into MDE_Salamander entries, then writes those entries as goods-receipt or transfer rows through
 * AI_KasseWE and AI_KasseWV. The caller first runs PruefeMDEDatei, which fills the caller's
 * listBuchungen with accepted records and dictFehler with error messages keyed by 1-based file
 * line, and then hands that list to speicherWEWVBuchungen with a register id.
 * StringToMDESalamander slices each line into fields. PruefeMDEDatei adds the checks that need
 * context across lines: branch validity, whether a control number was already taken over, and
 * duplicate running numbers within one control number.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using TaldeVik;
using System.IO;
using MiroRo.Basisdaten;


namespace MiroRo.BackOffice
{
    /// <summary>
    /// Zusammenfassung für AI_MDE_Salamander.
    /// 
    /// Klasse zur Prüfung und Übernahme der MDE-Exportdateien des Salamander-Systems
    /// in die Filiale und das Backoffice
    /// Es gibt verschiedene Ausprägungen der MDE-Datei:
    /// 1. Lieferung -> WE (Eingang aus Fremdlieferung) -> WE (Regaleinräumung) -> Umsendung Zentrale-Filiale (WE, WV Ausgang) -> Umsendung Filiale-Filiale (WV Ausgang, WV Eingang)
    /// 2. Lieferung -> WE (Eingang aus Fremdlieferung) -> WV Eingang -> Umsendung Filiale-Filiale (WV Ausgang, WV Eingang)
    /// 3. Lieferung -> WE (Eingang aus fremdlieferung) -> WE (regaleinräumung) -> Umsendung Zentrale-Filiale (WE, WV Ausgang) -> WE (Regaleinräumung aus Umsendung) 
    /// 
    /// Es sind einige Plausibilitätsprüfungen für die Dateien zu gewährleisten, da für dieMDE-Files
    /// keine Umsendungsliste verfügbar ist, diesle aber für die systeminternen Umsendungen
    /// notwendig ist.
    /// Die folgenden Prüfungen sind durchzuführen:
    /// - Ist die Filiale gültig?
    /// - Wurde die Kontrollnr der Filiale bereits übernommen?
    /// - Ist die laufende Nummer zur Kontrollnr doppelt vorhanden?
    /// </summary>
    public static class AI_MDE_Salamander
    {
        // Zeilenlänge
        private static Int32 Zeilenlaenge = 72;

        /// <summary>
        /// aI_MDEBuchungsArt.
        /// 
        /// Enumeration der möglichen Buchungsarten im MDE-File des Salamander-Systems (BuchungsArt im MDE-File)
        /// </summary>
        public enum MDEBuchungsArt
        {
            /// <summary>
            /// The values are the two-digit booking codes read from columns 54-55 of a record.
            /// UNBEKANNT is only the default of a fresh MDE_Salamander, so a record keeps it only
            /// when that field fails to parse.
            /// </summary>
            Wareneingang_aus_Lieferung = 11,
            Wareneingang_aus_Umsendung = 12,
            Warenausgang_bei_Umsendung = 22,
            Inventur = 31,
            UNBEKANNT = 999
        }

        /// <summary>
        /// mDE_Salamander.
        /// 
        /// Inhalt eines Sätzchens im MDE-File
        /// </summary>
        public class MDE_Salamander
        {
            // mandant
            public string m_strMandant;
            // filiale
            public string m_strFiliale;
            // datum
            public string m_strDatum;
            // artikelnummer
            public string m_strArtikelNr;
            // größe
            public string m_strGroesse;
            // menge
            public int m_iMenge;
            // ean
            public string m_strEAN;
            // gegenfiliale
            public string m_strGegenFiliale;
            // kontrollnummer
            public string m_strKontrollNr;
            // laufende nummer
            public string m_strLaufendeNr;
            // regalnummer
            public string m_iRegalNr;
            // buchungsart
            public MDEBuchungsArt m_iArt = MDEBuchungsArt.UNBEKANNT;
            // zeilennummer
            public int m_iZeile;
        }

        /// <summary>
        /// Loads the whole file and passes its lines to the array overload. Returns false without
        /// touching either collection when the name is blank or the file does not exist.
        /// </summary>
        public static Boolean PruefeMDEDatei(string Dateiname, ref List<MDE_Salamander> listBuchungen, 
                                             ref Dictionary<int, List<AI_BackofficeFehlermeldung>> dictFehler)
        {
            Boolean bRes = false;

            if (Dateiname.Trim() != string.Empty && new FileInfo(Dateiname).Exists)
            {
                string[] _BonZeilen;

                using (StreamReader sr = new StreamReader(Dateiname, System.Text.Encoding.Default))
                {
                    // alle Zeilen der Datei in ein Array laden
                    Regex regZeilen = new Regex("\r\n");
                    // Splitting only on CR LF means a file with bare LF line ends arrives as one
                    // long line and fails the length test. A trailing CR LF leaves an empty last
                    // element, which the blank-line test skips.
                    _BonZeilen = regZeilen.Split(sr.ReadToEnd());
                }

                if (_BonZeilen.Length > 0)
                {
                    bRes = PruefeMDEDatei(_BonZeilen, ref listBuchungen, ref dictFehler);
                }
            }

            return bRes;
        }

        /// <summary>
        /// pruefeMDEDatei.
        /// 
        /// Prüfung der eingelesenen Zeilen
        /// </summary>
        /// <param name="BonZeilen">Zeilen der zu prüfenden Datei</param>
        public static Boolean PruefeMDEDatei(string[] BonZeilen, ref List<MDE_Salamander> listBuchungen, 
                                             ref Dictionary<int, List<AI_BackofficeFehlermeldung>> dictFehler)
        {
            // Returns true only when no non-blank line produced an error. Errors are merged into
            // dictFehler, so lists already present for a line number are extended, not replaced.
            Boolean bRes = true;
            Boolean bZeileOK;
            // Counts every element, blank ones too, so dictFehler keys and m_iZeile match 1-based
            // file line numbers.
            int iZeile = 0;
            // These cache the last branch, the last control number and the database lookup for
            // that pair, so the lookup runs only when either value changes. For example, 500
            // consecutive lines of one packing slip trigger one lookup.
            String strLetzteFiliale = String.Empty;
            String strLetzteKontrollNr = String.Empty;
            Boolean bKontrollNrVorhanden = true;
            // Keys of accepted records, each the plain concatenation of branch, control number and
            // running number. For example, "005" + "1234567" + "00012" gives "005123456700012".
            List<string> listSchluessel = new List<string>();
            MDE_Salamander Buchung;
            List<AI_BackofficeFehlermeldung> listFehler;

            foreach (string strZeile in BonZeilen)
            {
                iZeile++;
                listFehler = new List<AI_BackofficeFehlermeldung>();

                // Leerzeilen überspringen
                if (strZeile.Trim().Length >= 2)
                {
                    // Lines whose trimmed text is shorter than two characters are skipped without
                    // an error. Every other line must be exactly Zeilenlaenge (72) characters,
                    // because StringToMDESalamander reads up to offset 72 and Substring would
                    // throw on a shorter line.
                    if (strZeile.Length == Zeilenlaenge)
                    {
                        Buchung = new MDE_Salamander();
                        Buchung.m_iZeile = iZeile;
                        // On a parse failure the field errors are stored, but no branch or
                        // control-number checks run and the line is not added.
                        bZeileOK = StringToMDESalamander(strZeile, ref Buchung, ref listFehler);

                        if (bZeileOK)
                        {
                            // Filiale prüfen
                            if (Buchung.m_strFiliale != strLetzteFiliale)
                            {
                                // Runs only when the branch differs from the previous parsed line,
                                // and strLetzteFiliale is updated below. So an invalid branch gets
                                // error 34 only on the first line of a run of equal branches, and
                                // a flagged line still goes on to the control-number checks and
                                // can be added.
                                using (AI_Filiale Filiale = AI_Filiale.getObject(Buchung.m_strFiliale))
                                {
                                    if (!Filiale.istGueltig())
                                    {
                                        listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 34, Buchung.m_strFiliale));
                                    }
                                }
                            }

                            // Kontrollnr bereits übernommen?
                            if (Buchung.m_strFiliale != strLetzteFiliale || Buchung.m_strKontrollNr != strLetzteKontrollNr)
                            {
                                // The lookup result stays in bKontrollNrVorhanden for every
                                // following line of the same pair, and a true result gives each
                                // such line error 76.
                                strLetzteFiliale = Buchung.m_strFiliale;
                                strLetzteKontrollNr = Buchung.m_strKontrollNr;
                                bKontrollNrVorhanden = Misc.SucheMDEKontrollNr(strLetzteFiliale, strLetzteKontrollNr);
                            }

                            if (!bKontrollNrVorhanden)
                            {
                                // laufende Nummer darf je Kontrollnr nur einmal vorkommen
                                if (!listSchluessel.Contains(strLetzteFiliale + strLetzteKontrollNr + Buchung.m_strLaufendeNr))
                                {
                                    // The first record with a given key is accepted. Any later
                                    // record with the same key gets error 77 and is not added,
                                    // keeping running numbers unique per branch and control number
                                    // within one call.
                                    listSchluessel.Add(strLetzteFiliale + strLetzteKontrollNr + Buchung.m_strLaufendeNr);
                                    listBuchungen.Add(Buchung);
                                }
                                else
                                {
                                    listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 77, strLetzteFiliale, strLetzteKontrollNr, Buchung.m_strLaufendeNr));
                                }
                            }
                            else
                            {
                                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 76, strLetzteKontrollNr, strLetzteFiliale));
                            }
                        }
                    }
                    else
                    {
                        listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 25, ""));
                    }

                    if (listFehler.Count > 0)
                    {
                        bRes = false;

                        // The caller may pass a dictionary that already holds entries, so an
                        // existing list for the line is appended to instead of calling Add, which
                        // would throw on a duplicate key.
                        if (!dictFehler.ContainsKey(iZeile))
                        {
                            dictFehler.Add(iZeile, listFehler);
                        }
                        else
                        {
                            foreach (AI_BackofficeFehlermeldung Fehler in listFehler)
                            {
                                dictFehler[iZeile].Add(Fehler);
                            }
                        }
                    }
                }
            }

            return bRes;
        }

        /// <summary>
        /// StringToMDESalamander.
        /// 
        /// Wandlung eines Sätzchens des MDE-Files in einen Tupel (MDE-Salamander)
        /// </summary>
        /// <param name="strZeile">Zu wandelndes Sätzchen</param>
        /// <param name="MDESalamander">Tupel - referenz</param>
        private static Boolean StringToMDESalamander(string strZeile, ref MDE_Salamander MDESalamander, ref List<AI_BackofficeFehlermeldung> listFehler)
        {
            // Offsets: 3-8 branch, 9-16 date, 17-26 article, 27-29 size, 30-34 quantity, 35-47
            // EAN, 48-53 counter branch, 54-55 booking type, 56-62 control number, 63-67 running
            // number, 68-71 shelf; characters 0-2 are not read. A numeric field that fails
            // conversion adds an error and keeps its default. The method returns true only when
            // listFehler is empty at the end.
            String strWert = String.Empty;

            // Exportfiliale
            strWert = strZeile.Substring(3, 6);

            try
            {
                // Convert.ToUInt32 accepts surrounding blanks but rejects negative values,
                // blanks-only fields and non-digits. D03 pads to at least three digits, so
                // "000005" becomes "005" while "001234" becomes "1234".
                MDESalamander.m_strFiliale = String.Format("{0:D03}", Convert.ToUInt32(strWert));
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 34, strWert));
            }

            // DatumDurchlauf
            strWert = strZeile.Substring(9, 8);
            try
            {
                MDESalamander.m_strDatum = strWert;
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 7, strWert));
            }

            // ArtikelID, Größe
            strWert = strZeile.Substring(17, 10);
            MDESalamander.m_strArtikelNr = strWert.Trim();

            strWert = strZeile.Substring(27, 3);
            MDESalamander.m_strGroesse = strWert.Trim();

            // Menge
            strWert = strZeile.Substring(30, 5);
            try
            {
                // Converting through UInt32 first turns a negative quantity such as "-0003" into
                // error 16 instead of a negative m_iMenge. Five digits always fit into Int32.
                MDESalamander.m_iMenge = Convert.ToInt32(Convert.ToUInt32(strWert));
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 16, strWert));
            }

            // EANNr.
            strWert = strZeile.Substring(35, 13);
            MDESalamander.m_strEAN = strWert.Trim();

            // Gegenfiliale
            strWert = strZeile.Substring(48, 6);
            try
            {
                MDESalamander.m_strGegenFiliale = String.Format("{0:D03}", Convert.ToUInt32(strWert));
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 34, strWert));
            }

            // Buchungsart
            strWert = strZeile.Substring(54, 2);
            try
            {
                // Any parsable integer is cast without a range check, so 31 (Inventur) or a code
                // with no enum member passes here. speicherWEWVBuchungen writes only 11, 12 and
                // 22.
                MDESalamander.m_iArt = (MDEBuchungsArt)(Convert.ToInt32(strWert));
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 2, strWert));
            }

            // PackzettelNr
            strWert = strZeile.Substring(56, 7);
            MDESalamander.m_strKontrollNr = strWert.Trim();

            // Zeilennummer "Packzettel"
            strWert = strZeile.Substring(63, 5);
            MDESalamander.m_strLaufendeNr = strWert.Trim();

            // Regalnr
            strWert = strZeile.Substring(68, 4);
            MDESalamander.m_iRegalNr = strWert;

            return (listFehler.Count == 0);
        }

        private static void addFehler(ref Dictionary<int, List<AI_BackofficeFehlermeldung>> dictFehler, int iZeile, AI_BackofficeFehlermeldung Fehler)
        {
            if (!dictFehler.ContainsKey(iZeile))
            {
                dictFehler.Add(iZeile, new List<AI_BackofficeFehlermeldung>());
            }

            dictFehler[iZeile].Add(Fehler);
        }

        /// <summary>
        /// speicherWareneingangBuchungen.
        /// 
        /// Speichern der Wareneingangs-Buchungen laut Wareneingangsliste
        /// </summary>
        /// <param name="listBuchungen">Liste der Wareneingangsbuchungen</param>
        /// <returns>true, wenn alles o.k., false wenn nicht</returns>
        public static Boolean speicherWEWVBuchungen(ref List<MDE_Salamander> listBuchungen, 
                                                    ref Dictionary<int, List<AI_BackofficeFehlermeldung>> dictFehler,
                                                    string strKasse)
        {
            // Uses AI_KasseWE for booking type 11 and AI_KasseWV for 12 and 22, passing strKasse,
            // the control and running numbers, quantity and raw date. Entries of any other type
            // are skipped and leave iRes at 0. The first negative insert result is logged and
            // stops the loop; inserts already made are not undone here.
            String strID;
            String strArtBezNrStr;
            String strArtBez;
            String strGroesse;
            String strKontrollNr = String.Empty;
            String strLaufendeNr;
            String strAuslieferungFiliale;
            String strEinlieferungFiliale;
            String strReturnWe;
            String strBemerkung = String.Empty;
            int iRes = 0;
            
            using (AI_KasseWE wek = new AI_KasseWE())
            using (AI_KasseWV WVk = new AI_KasseWV())
            {
                foreach (MDE_Salamander Buchung in listBuchungen)
                {
                    // Buchungen in die Datenbank speichern
                    // Speichern in
                    // WE -> Table WEIMPKAS
                    // WV -> Table WVIMPKAS

                    iRes = 0;
                    strID = String.Empty;


                    strKontrollNr = Buchung.m_strKontrollNr;
                    strLaufendeNr = Buchung.m_strLaufendeNr;

                    // After trimming, article text of exactly six characters is passed as article
                    // number, and other non-blank text except "000000" as description. Otherwise
                    // the EAN becomes the description and the size is left empty. Examples:
                    // "123456" goes to the number field, "12345678" to the description, "000000"
                    // falls back to the EAN.
                    if (Buchung.m_strArtikelNr != null && Buchung.m_strArtikelNr != String.Empty && Buchung.m_strArtikelNr != "000000")
                    {
                        // steht die Artikelnr im Buchungssatz
                        if (Buchung.m_strArtikelNr.Length == 6)
                        {
                            strArtBezNrStr = Buchung.m_strArtikelNr;
                            strArtBez = String.Empty;
                        }
                        else
                        {
                            strArtBezNrStr = String.Empty;
                            strArtBez = Buchung.m_strArtikelNr;
                        }

                        strGroesse = Buchung.m_strGroesse;
                    }
                    else
                    {
                        strArtBezNrStr = String.Empty;
                        strArtBez = Buchung.m_strEAN;
                        strGroesse = String.Empty;
                    }

                    switch (Buchung.m_iArt)
                    {
                        // Wareneingang aus Lieferung
                        case MDEBuchungsArt.Wareneingang_aus_Lieferung:
                            iRes = wek.insert(ref strID, strKasse, strKontrollNr, strLaufendeNr, strArtBezNrStr, strArtBez, Buchung.m_strFiliale, 0,
                                              strGroesse, Buchung.m_iMenge, 0, Buchung.m_strDatum, "000000", "", "", "", "", "", "", "");

                            if (iRes < 0)
                            {
                                DBCode.Write_Prot(String.Format("Fehler bei insert in WEIMPKAS: {0}", iRes));
                            }
                            break;
                        // Wareneingang aus Umsendung, Warenausgang bei Umsendung
                        case MDEBuchungsArt.Wareneingang_aus_Umsendung:
                        case MDEBuchungsArt.Warenausgang_bei_Umsendung:

                            // The direction decides sender and receiver. With Filiale 005 and
                            // Gegenfiliale 010, type 22 is an outgoing transfer from 005 to 010,
                            // while type 12 is incoming at 005 from 010.
                            if (Buchung.m_iArt == MDEBuchungsArt.Warenausgang_bei_Umsendung)
                            {
                                strReturnWe = AI_KasseWV.ART_Ausgang;
                                strAuslieferungFiliale = Buchung.m_strFiliale;
                                strEinlieferungFiliale = Buchung.m_strGegenFiliale;
                            }
                            else
                            {
                                strReturnWe = AI_KasseWV.ART_Eingang;
                                strAuslieferungFiliale = Buchung.m_strGegenFiliale;
                                strEinlieferungFiliale = Buchung.m_strFiliale;
                            }

                            iRes = WVk.insert(ref strID, strKasse, strBemerkung, strKontrollNr, strLaufendeNr, strArtBezNrStr, strArtBez, Buchung.m_strFiliale, 
                                              strAuslieferungFiliale, strEinlieferungFiliale, 0, strGroesse, Buchung.m_iMenge, 0, Buchung.m_strDatum, 
                                              "000000", strReturnWe, "", "");

                            if (iRes < 0)
                            {
                                DBCode.Write_Prot(String.Format("Fehler bei insert in WVIMPKAS: {0}", iRes));
                            }
                            break;
                    }

                    // Stopping on a negative result leaves later entries unwritten. Because iRes
                    // is reset on each pass, only the last handled entry decides the return value,
                    // and an empty list returns true.
                    if (iRes < 0) break;
                }
            }

            return (iRes == 0);
        }
    }

}
