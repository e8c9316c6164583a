/*
 * Reads a semicolon-separated sales file into VERKTEMP_Salamander records, checks each row against
 * branch, till-day and article data, and writes the accepted rows into a VERKTEMP table. The file
 * overload parses the raw lines and hands the rows that are long enough to the row overload. The
 * row overload converts each row with StringArrayToVERKTEMPSalamander and applies the lookups.
 * Problems are collected per line number in a shared dictFehler dictionary of
 * AI_BackofficeFehlermeldung entries, and the caches for branch mandant and till day are shared
 * through ref parameters. speicherVERKTEMPBuchungen is then called with the accepted list and
 * appends only keys that are not yet in the table.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using TaldeVik;
using MiroRo.Misc;
using PTO = SpreadsheetGear;
using MiroRo.Basisdaten;
using MiroRo.Artikel;
using MiroRo.Kasse;
using System.Collections;
using Microsoft.VisualBasic.FileIO;


namespace MiroRo.BackOffice
{
    public static class AI_VERKTEMP_Salamander
    {
        /// <summary>
        /// Numeric values are written unchanged into the ART column; UNBEKANNT is the value a
        /// record keeps while field 6 has not been parsed.
        /// </summary>
        public enum VERKTEMPBuchungsArt
        {
            Verkauf = 1,
            Ruecknahme = 7,
            UNBEKANNT = 999
        }

        /// <summary>
        /// One parsed and validated line of the import file, filled by field position and later
        /// written by speicherVERKTEMPBuchungen.
        /// </summary>
        public class VERKTEMP_Salamander
        {
            /// <summary>
            /// Line number as counted by the file reader; it keys the record's entries in
            /// dictFehler, including the duplicate-key errors raised while saving.
            /// </summary>
            public int m_iZeile;

            public int m_iKassenNr;
            /// <summary>
            /// Always three digits or more after a successful parse, because field 1 is formatted
            /// with D03, so "7" becomes "007".
            /// </summary>
            public string m_strFiliale;
            public int m_iBelegNr;
            public int m_iBelegPos;
            /// <summary>
            /// Holds any integer from field 6, since a cast to an enum does not reject values
            /// outside Verkauf, Ruecknahme and UNBEKANNT.
            /// </summary>
            public VERKTEMPBuchungsArt m_iArt = VERKTEMPBuchungsArt.UNBEKANNT;
            public string m_strIArtNr;
            public string m_strGroesseDruck;
            /// <summary>
            /// True only when field 7 is exactly "1".
            /// </summary>
            public bool m_bStorniert;
            public double m_dPreis;
            public string m_strWaehrung;
            public int m_iPersNr;
            public int m_iMenge;
            public string m_strZeit;
            public int m_iKundenNr;
            public int m_iRedGrundPos;
            public int m_iRedGrundVorgang;
            /// <summary>
            /// Kept as the raw text; getDatumZeit checks the dd.MM.yyyy layout only when the record
            /// is validated or saved.
            /// </summary>
            public string m_strDatum;
            public string m_strImportDatum;
            public string m_strImportZeit = "";
            /// <summary>
            /// Two-character size position, set only after the article and size range checks pass.
            /// </summary>
            public string m_strGroePos;
            public string m_strAZ = "";
            public string m_strAuswahlNr = "";
            public string m_strAuswahlPos = "";



            /// <summary>
            /// Combines till and receipt into one number, so till 3 with receipt 42 gives 3 *
            /// 1000000 + 42 = 3000042; receipt numbers of one million or more spill into the till
            /// part.
            /// </summary>
            public int KasseBelegNr()
            {
                return m_iKassenNr * 1000000 + m_iBelegNr;
            }

            /// <summary>
            /// Returns DateTime.MinValue when the text does not fit the layout, which callers test
            /// to reject the row.
            /// </summary>
            public DateTime getDatumZeit()
            {
                DateTime dtDatumZeit = DateTime.MinValue;
                // Requires m_strDatum to be "dd.MM.yyyy" (10 characters, dots at index 2 and 5)
                // and m_strZeit to be "HH:mm" (5 characters, colon at index 2); seconds are always
                // set to 0.
                if (m_strDatum.Length == 10 
                    && m_strDatum.Substring(2, 1) == "." 
                    && m_strDatum.Substring(5, 1) == "."
                    && m_strZeit.Length == 5
                    && m_strZeit.Substring(2, 1) == ":")
                {
                    try
                    {
                        // Non-digit parts make Convert.ToInt32 throw, and an impossible day or
                        // month makes the DateTime constructor throw; both are swallowed so
                        // MinValue is returned.
                        dtDatumZeit = new DateTime( Convert.ToInt32(m_strDatum.Substring(6, 4))
                                                  , Convert.ToInt32(m_strDatum.Substring(3, 2))
                                                  , Convert.ToInt32(m_strDatum.Substring(0, 2))
                                                  , Convert.ToInt32(m_strZeit.Substring(0, 2))
                                                  , Convert.ToInt32(m_strZeit.Substring(3, 2))
                                                  , 0);
                    }
                    catch
                    {
                    }
                }
                return dtDatumZeit;
            }
        }

        #region PruefeVERKTEMPDatei

        /// <summary>
        /// A blank or whitespace-only file name reads nothing and leaves all ref collections
        /// untouched.
        /// </summary>
        public static void PruefeVERKTEMPDatei(string strDateiname, ref List<VERKTEMP_Salamander> listBuchungen, ref Dictionary<int, List<AI_BackofficeFehlermeldung>> dictFehler, ref SortedList<string, string> slistFilialeMandant, ref SortedList<string, SortedList<DateTime, bool>> slistFilialeKassentagVorhanden, ref AI_Artikel oArtikel)
        {
            SortedList<int, string[]> slistZeilen = new SortedList<int, string[]>();
            int iZeilenNr = 0;
            // Line numbers start at 1 and count parsed records, so they match what the row
            // overload and the error list use as keys.
            if (strDateiname.Trim() != string.Empty)
            {
                // Einlesen aller Zeilen in einen SortedList<string[]>
                using (TextFieldParser oParser = new TextFieldParser(strDateiname, System.Text.Encoding.Default))
                {
                    // Fields in double quotes may contain semicolons; Encoding.Default is the
                    // system ANSI code page.
                    oParser.HasFieldsEnclosedInQuotes = true;
                    oParser.SetDelimiters(new string[] { ";" });
                    while (!oParser.EndOfData)
                    {
                        // The counter is incremented before reading, so a record that fails to
                        // parse still gets its own number in dictFehler.
                        iZeilenNr++;
                        string[] strZeile = null;
                        try
                        {
                            strZeile = oParser.ReadFields();
                            if (strZeile != null)
                            {
                                // Each accepted row must have at least 22 fields because
                                // StringArrayToVERKTEMPSalamander reads indices 0 through 21
                                // without bounds checks; extra fields are ignored.
                                if (strZeile.Length >= 22)
                                {
                                    slistZeilen.Add(iZeilenNr, strZeile);
                                }
                                else
                                {
                                    // Uses Dictionary.Add, which throws if the caller passed a
                                    // dictFehler that already holds this line number.
                                    dictFehler.Add(iZeilenNr, new List<AI_BackofficeFehlermeldung>());
                                    dictFehler[iZeilenNr].Add(new AI_BackofficeFehlermeldung(117, 2, 118));
                                }
                            }
                        }
                        catch
                        {
                            // ReadFields throws MalformedLineException for badly quoted lines; the
                            // line is recorded with a different text number than a short line and
                            // reading continues with the next record.
                            dictFehler.Add(iZeilenNr, new List<AI_BackofficeFehlermeldung>());
                            dictFehler[iZeilenNr].Add(new AI_BackofficeFehlermeldung(117, 2, 117));
                        }
                    }
                    oParser.Close();
                }
                // The row overload runs only when at least one row has enough fields.
                if (slistZeilen.Count > 0)
                {
                    PruefeVERKTEMPDatei(slistZeilen, ref listBuchungen, ref dictFehler, ref slistFilialeMandant, ref slistFilialeKassentagVorhanden, ref oArtikel);
                }
            }
        }

        /// <summary>
        /// Validates each row in line order and either appends the record to listBuchungen or
        /// records errors for its line. Later checks run only after the earlier ones succeed, and
        /// the first failed lookup skips the row with continue.
        /// </summary>
        public static void PruefeVERKTEMPDatei(SortedList<int, string[]> slistZeilen, ref List<VERKTEMP_Salamander> listBuchungen, ref Dictionary<int, List<AI_BackofficeFehlermeldung>> dictFehler, ref SortedList<string, string> slistFilialeMandant, ref SortedList<string, SortedList<DateTime, bool>> slistFilialeKassentagVorhanden, ref AI_Artikel oArtikel)
        {
            int iZeilenNr = 0;
            DateTime dtFilialDatum = DateTime.MinValue;
            VERKTEMP_Salamander oVT;
            List<AI_BackofficeFehlermeldung> listFehler;
            // Article number length from the settings, read once and passed to every size lookup.
            int iArtikelLen = AI_Einstellungen.ArtikelLen;

            foreach (KeyValuePair<int, string[]> oPair in slistZeilen)
            {
                iZeilenNr = oPair.Key;
                string[] strZeile = oPair.Value;

                listFehler = new List<AI_BackofficeFehlermeldung>();
                oVT = new VERKTEMP_Salamander();
                oVT.m_iZeile = iZeilenNr;
                // Conversion errors are gathered in listFehler and merged into dictFehler after
                // the if; lookup errors below go straight into dictFehler.
                if (StringArrayToVERKTEMPSalamander(strZeile, ref oVT, ref listFehler))
                {
                    // Each branch is looked up only once per run; null is stored first so an
                    // invalid branch stays cached as null and every later row for it fails at
                    // once.
                    if (!slistFilialeMandant.ContainsKey(oVT.m_strFiliale))
                    {
                        slistFilialeMandant.Add(oVT.m_strFiliale, null);
                        using (AI_Filiale oFil = AI_Filiale.getObject(oVT.m_strFiliale))
                        {
                            if (oFil.istGueltig())
                            {
                                slistFilialeMandant[oVT.m_strFiliale] = oFil.getMandant();
                            }
                        }
                    }
                    // A null entry means AI_Filiale reported the branch as invalid.
                    if (slistFilialeMandant[oVT.m_strFiliale] == null)
                    {
                        dictFehlerAdd(ref dictFehler, iZeilenNr, new AI_BackofficeFehlermeldung(117, 2, 34, oVT.m_strFiliale));
                        continue;
                    }
                    // MinValue.Date is still MinValue, so this comparison also catches a failed
                    // date parse.
                    dtFilialDatum = oVT.getDatumZeit().Date;
                    if (dtFilialDatum == DateTime.MinValue)
                    {
                        dictFehlerAdd(ref dictFehler, iZeilenNr, new AI_BackofficeFehlermeldung(117, 2, 7, oVT.m_strDatum));
                        continue;
                    }
                    dtFilialDatum = dtFilialDatum.Date;
                    if (!slistFilialeKassentagVorhanden.ContainsKey(oVT.m_strFiliale))
                    {
                        slistFilialeKassentagVorhanden.Add(oVT.m_strFiliale, new SortedList<DateTime, bool>());
                    }
                    if (!slistFilialeKassentagVorhanden[oVT.m_strFiliale].ContainsKey(dtFilialDatum))
                    {
                        // Caches per branch and day whether Misc.SucheKassentag returned a
                        // positive value, so the lookup runs once for each branch and date in the
                        // file.
                        slistFilialeKassentagVorhanden[oVT.m_strFiliale].Add(dtFilialDatum, 0 < Misc.SucheKassentag(oVT.m_strFiliale, dtFilialDatum));
                    }
                    // Rows for a branch and day that already has a till day are rejected.
                    if (slistFilialeKassentagVorhanden[oVT.m_strFiliale][dtFilialDatum])
                    {
                        dictFehlerAdd(ref dictFehler, iZeilenNr, new AI_BackofficeFehlermeldung(117, 2, 119));
                        continue;
                    }
                    // The article number must be exactly six characters and not all zeros before
                    // the size lookup.
                    if (oVT.m_strIArtNr == null || oVT.m_strIArtNr.Length != 6 || oVT.m_strIArtNr == "000000")
                    {
                        dictFehlerAdd(ref dictFehler, iZeilenNr, new AI_BackofficeFehlermeldung(117, 2, 45, oVT.m_strIArtNr));
                        continue;
                    }
                    string strIGr;
                    // Resolves the printed size text into a combined article and size string and
                    // loads oArtikel for the same article.
                    strIGr = Misc.getArtikelGroesse(ref oArtikel, oVT.m_strIArtNr, 0, "", oVT.m_strGroesseDruck, true, slistFilialeMandant[oVT.m_strFiliale], iArtikelLen);
                    // The result must begin with the six-character article number, and oArtikel
                    // must be valid and carry that number, otherwise the article is treated as
                    // unknown.
                    if (strIGr.Length < 6 || strIGr.Substring(0, 6) != oVT.m_strIArtNr || !oArtikel.istGueltig() || oArtikel.getIArtNr() != oVT.m_strIArtNr)
                    {
                        dictFehlerAdd(ref dictFehler, iZeilenNr, new AI_BackofficeFehlermeldung(117, 2, 45, oVT.m_strIArtNr));
                        continue;
                    }
                    // An eight-character result means six article characters plus two size digits;
                    // any other length counts as a size error.
                    if (strIGr.Length != 8)
                    {
                        dictFehlerAdd(ref dictFehler, iZeilenNr, new AI_BackofficeFehlermeldung(117, 2, 44, oVT.m_strGroesseDruck));
                        continue;
                    }
                    // Example: "12345607" gives size 7, which must lie within the article's GrVon
                    // to GrBis range, both ends included.
                    int iGr = Convert.ToInt32(strIGr.Substring(6));
                    if (iGr < oArtikel.getGrVon() || iGr > oArtikel.getGrBis())
                    {
                        dictFehlerAdd(ref dictFehler, iZeilenNr, new AI_BackofficeFehlermeldung(117, 2, 44, oVT.m_strGroesseDruck));
                        continue;
                    }
                    oVT.m_strGroePos = strIGr.Substring(6);

                    // Only the last five digits of longer numbers are kept, so 1234567 becomes
                    // 34567.
                    if (oVT.m_iPersNr.ToString().Length > 5)
                    {
                        oVT.m_iPersNr = Convert.ToInt32(oVT.m_iPersNr.ToString().Substring(oVT.m_iPersNr.ToString().Length - 5));
                    }
                    // Prefixes the last digit of the branch's mandant, so mandant ending in 2 and
                    // 34567 gives 2 * 100000 + 34567 = 234567; this needs the mandant text to end
                    // in a digit.
                    oVT.m_iPersNr = Convert.ToInt32(slistFilialeMandant[oVT.m_strFiliale].Substring(slistFilialeMandant[oVT.m_strFiliale].Length - 1)) * 100000 + oVT.m_iPersNr;
                }
                // Rows skipped by continue never reach here, so only rows that passed every check
                // are added.
                if (listFehler.Count == 0)
                {
                    listBuchungen.Add(oVT);
                }
                else
                {
                    dictFehlerAdd(ref dictFehler, iZeilenNr, listFehler);
                }
            }
        }

        /// <summary>
        /// When the line has no entry, the given list object itself is stored; otherwise its
        /// messages are appended to the existing list.
        /// </summary>
        private static void dictFehlerAdd(ref Dictionary<int, List<AI_BackofficeFehlermeldung>> dictFehler, int iZeile, List<AI_BackofficeFehlermeldung> listFehler)
        {
            if (!dictFehler.ContainsKey(iZeile))
            {
                dictFehler.Add(iZeile, listFehler);
            }
            else
            {
                foreach (AI_BackofficeFehlermeldung oBackofficeFehlermeldung in listFehler)
                {
                    dictFehler[iZeile].Add(oBackofficeFehlermeldung);
                }
            }
        }

        /// <summary>
        /// Creates the list for the line on first use, so several messages can accumulate under one
        /// line number.
        /// </summary>
        private static void dictFehlerAdd(ref Dictionary<int, List<AI_BackofficeFehlermeldung>> dictFehler, int iZeile, AI_BackofficeFehlermeldung oBackofficeFehlermeldung)
        {
            if (!dictFehler.ContainsKey(iZeile))
            {
                dictFehler.Add(iZeile, new List<AI_BackofficeFehlermeldung>());
            }
            dictFehler[iZeile].Add(oBackofficeFehlermeldung);
        }

        #region Hilfsmethoden

        /// <summary>
        /// Copies fields 0 to 21 by position into the record. Every numeric field is tried even
        /// after an earlier one fails, so one line can report several conversion errors. Returns
        /// true only when no error was added.
        /// </summary>
        private static bool StringArrayToVERKTEMPSalamander(string[] vstrZeile, ref VERKTEMP_Salamander VERKTEMPSalamander, ref List<AI_BackofficeFehlermeldung> listFehler)
        {
            string strCheck = string.Empty;

            strCheck = vstrZeile[0];
            try
            {
                VERKTEMPSalamander.m_iKassenNr = Convert.ToInt32(strCheck);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 40, strCheck));
            }

            strCheck = vstrZeile[1];
            try
            {
                // Convert.ToUInt32 rejects negative and non-numeric text; the value is then padded
                // to at least three digits.
                VERKTEMPSalamander.m_strFiliale = string.Format("{0:D03}", Convert.ToUInt32(strCheck));
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 34, strCheck));
            }

            strCheck = vstrZeile[2];
            try
            {
                // Parsing as unsigned first rejects negatives; values above int.MaxValue then make
                // Convert.ToInt32 throw, which lands in the same catch.
                VERKTEMPSalamander.m_iBelegNr = Convert.ToInt32(Convert.ToUInt32(strCheck));
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 3, strCheck));
            }

            strCheck = vstrZeile[3];
            try
            {
                VERKTEMPSalamander.m_iBelegPos = Convert.ToInt32(Convert.ToUInt32(strCheck));
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 12, strCheck));
            }

            strCheck = vstrZeile[4];
            VERKTEMPSalamander.m_strIArtNr = strCheck;

            strCheck = vstrZeile[5];
            VERKTEMPSalamander.m_strGroesseDruck = strCheck;

            strCheck = vstrZeile[6];
            try
            {
                // Any integer is accepted and cast; no check for defined enum members is made
                // here.
                VERKTEMPSalamander.m_iArt = (VERKTEMPBuchungsArt)Convert.ToInt32(strCheck);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 2, strCheck));
            }

            strCheck = vstrZeile[7];
            VERKTEMPSalamander.m_bStorniert = strCheck == "1";

            strCheck = vstrZeile[8].Replace(".", ",");
            try
            {
                VERKTEMPSalamander.m_dPreis = Convert.ToDouble(strCheck);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 18, strCheck));
            }

            strCheck = vstrZeile[9];
            VERKTEMPSalamander.m_strWaehrung = strCheck;

            strCheck = vstrZeile[10];
            try
            {
                VERKTEMPSalamander.m_iPersNr = Convert.ToInt32(strCheck);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 13, strCheck));
            }

            strCheck = vstrZeile[11];
            try
            {
                VERKTEMPSalamander.m_iMenge = Convert.ToInt32(strCheck);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 16, strCheck));
            }

            strCheck = vstrZeile[12];
            VERKTEMPSalamander.m_strZeit = strCheck;

            strCheck = vstrZeile[13];
            // Fields 13 to 15 are optional: blank or whitespace text leaves the field at 0 and
            // adds no error.
            if (strCheck.Trim() != string.Empty)
            {
                try
                {
                    VERKTEMPSalamander.m_iKundenNr = Convert.ToInt32(strCheck);
                }
                catch
                {
                    listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 9, strCheck));
                }
            }

            strCheck = vstrZeile[14];
            if (strCheck.Trim() != string.Empty)
            {
                try
                {
                    VERKTEMPSalamander.m_iRedGrundPos = Convert.ToInt32(strCheck);
                }
                catch
                {
                    listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 24, strCheck));
                }
            }

            strCheck = vstrZeile[15];
            if (strCheck.Trim() != string.Empty)
            {
                try
                {
                    VERKTEMPSalamander.m_iRedGrundVorgang = Convert.ToInt32(strCheck);
                }
                catch
                {
                    listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 24, strCheck));
                }
            }

            // Date and time text is stored unchecked here; the layout is checked later through
            // getDatumZeit.
            strCheck = vstrZeile[16];
            try
            {
                VERKTEMPSalamander.m_strDatum = strCheck;
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 7, strCheck));
            }

            strCheck = vstrZeile[17];
            try
            {
                VERKTEMPSalamander.m_strImportDatum = strCheck;
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 8, strCheck));
            }

            strCheck = vstrZeile[18];
            VERKTEMPSalamander.m_strImportZeit = strCheck;

            strCheck = vstrZeile[19];
            VERKTEMPSalamander.m_strAZ = strCheck;

            strCheck = vstrZeile[20];
            VERKTEMPSalamander.m_strAuswahlNr = strCheck;

            strCheck = vstrZeile[21];
            VERKTEMPSalamander.m_strAuswahlPos = strCheck;

            // The result depends only on this call's errors only if the caller passed an empty
            // list.
            return listFehler.Count == 0;
        }

        /// <summary>
        /// Behaves like the single-message dictFehlerAdd overload.
        /// </summary>
        private static void addFehler(ref Dictionary<int, List<AI_BackofficeFehlermeldung>> dictFehler, int iZeile, AI_BackofficeFehlermeldung Fehler)
        {
            if (!dictFehler.ContainsKey(iZeile))
            {
                dictFehler.Add(iZeile, new List<AI_BackofficeFehlermeldung>());
            }
            dictFehler[iZeile].Add(Fehler);
        }

        /// <summary>
        /// Appends each record whose key is not yet in the table; records whose key already exists
        /// or whose receipt number is not positive get error 120 on their line instead. Column
        /// widths are read once from the current VERKTEMP record before the loop.
        /// </summary>
        public static bool speicherVERKTEMPBuchungen(ref DBDatei VERKTEMP, ref List<VERKTEMP_Salamander> listBuchungen, ref Dictionary<int, List<AI_BackofficeFehlermeldung>> dictFehler)
        {
            int iRetCode = 0;
            // Builds a key format from the column widths, for example widths 10 and 3 give
            // "{0}{1:D010}{2:D03}", so branch "007", KasseBelegNr 3000042 and position 5 become
            // "0070003000042005".
            string strKeyAlt = string.Format("{{0}}{{1:D0{0}}}{{2:D0{1}}}", VERKTEMP.GetStr("BELEGNR").Length, VERKTEMP.GetStr("POS").Length);
            string strFmtBelegNr = string.Format("{{0:D0{0}}}", VERKTEMP.GetStr("BELEGNR").Length);
            string strFmtPos = string.Format("{{0:D0{0}}}", VERKTEMP.GetStr("POS").Length);
            string strFmtKundNr = string.Format("{{0:D0{0}}}", VERKTEMP.GetStr("KUND_NR").Length);

            foreach (VERKTEMP_Salamander oVT in listBuchungen)
            {
                iRetCode = 0;
                // The key uses the combined till and receipt number, so the same receipt number on
                // different tills does not collide.
                string strKey = string.Format(strKeyAlt, oVT.m_strFiliale, oVT.KasseBelegNr(), oVT.m_iBelegPos);
                // A record is written only when its receipt number is positive and the seek does
                // not report success, meaning the key is not already present.
                if (oVT.m_iBelegNr > 0 && VERKTEMP.HISSeek(strKey) != TaldeVik.DBCode.__r4success)
                {
                    VERKTEMP.NeuAppend();
                    // The new row is locked before the Put calls and unlocked after the last one.
                    VERKTEMP.HISLock();
                    // Import date and time come from the current clock in yyyyMMdd and HHmmss
                    // form, not from the file's import fields.
                    VERKTEMP.Put("IMP_DATUM", System.DateTime.Now.ToString("yyyyMMdd"));
                    VERKTEMP.Put("IMP_ZEIT", System.DateTime.Now.ToString("HHmmss"));

                    VERKTEMP.Put("ART", (int)oVT.m_iArt);
                    // Receipt and position are written zero-padded to the widths used for the key,
                    // so later seeks find the row.
                    VERKTEMP.Put("BELEGNR", string.Format(strFmtBelegNr, oVT.KasseBelegNr()));
                    VERKTEMP.Put("POS", string.Format(strFmtPos, oVT.m_iBelegPos));
                    // Writes the combined date and time from getDatumZeit; validated records never
                    // reach this with MinValue.
                    VERKTEMP.PutDatum("DATUM", oVT.getDatumZeit());
                    VERKTEMP.Put("FILIALE", oVT.m_strFiliale);
                    VERKTEMP.Put("GROESSE", oVT.m_strGroePos);
                    VERKTEMP.Put("IARTNR", oVT.m_strIArtNr);
                    VERKTEMP.Put("KASSE", oVT.m_strFiliale);
                    VERKTEMP.Put("MENGE", oVT.m_iMenge);
                    VERKTEMP.Put("PERSNR", oVT.m_iPersNr);
                    VERKTEMP.Put("PREIS", oVT.m_dPreis);
                    VERKTEMP.Put("WAEHRUNG", oVT.m_strWaehrung);
                    VERKTEMP.Put("ZEIT", oVT.m_strZeit);
                    // A customer number of 0 or less is written as an empty string rather than a
                    // padded zero.
                    if (oVT.m_iKundenNr > 0)
                    {
                        VERKTEMP.Put("KUND_NR", string.Format(strFmtKundNr, oVT.m_iKundenNr));
                    }
                    else
                    {
                        VERKTEMP.Put("KUND_NR", "");
                    }
                    VERKTEMP.Put("REDGRUND_P", oVT.m_iRedGrundPos);
                    VERKTEMP.Put("REDGRUND_V", oVT.m_iRedGrundVorgang);
                    
                    VERKTEMP.Put("AUSWAHLNR", oVT.m_strAuswahlNr);
                    VERKTEMP.Put("AUSWAHLPOS", oVT.m_strAuswahlPos);
                    VERKTEMP.Put("STORNIERT", oVT.m_bStorniert);
                    
                  
                    VERKTEMP.unlock();
                }
                else
                {
                    // Reports the till, receipt and position of the rejected record and keeps
                    // going with the next one.
                    dictFehlerAdd(ref dictFehler, oVT.m_iZeile, new AI_BackofficeFehlermeldung(117, 2, 120, oVT.m_iKassenNr.ToString(), oVT.m_iBelegNr.ToString(), oVT.m_iBelegPos.ToString()));
                    continue;
                }
                
                if (iRetCode < 0)
                {
                    break;
                }
            }

            return iRetCode == 0;
        }

        #endregion

        #endregion

    }
    /// <summary>
    /// One error message described by program, dialog and text numbers plus up to three parameters
    /// that are empty strings when not given.
    /// </summary>
    public class AI_BackofficeFehlermeldung
    {
        public int m_iProgrammNr;
        public int m_iDialogNr;
        public int m_iTextNr;
        public string m_strParameter1 = string.Empty;
        public string m_strParameter2 = string.Empty;
        public string m_strParameter3 = string.Empty;

        /// <summary>
        /// The constructors chain, each one adding one more parameter on top of the shorter one.
        /// </summary>
        public AI_BackofficeFehlermeldung(int ProgrammNr, int DialogNr, int TextNr)
        {
            m_iProgrammNr = ProgrammNr;
            m_iDialogNr = DialogNr;
            m_iTextNr = TextNr;
        }

        public AI_BackofficeFehlermeldung(int ProgrammNr, int DialogNr, int TextNr, string Parameter1)
            : this(ProgrammNr, DialogNr, TextNr)
        {
            m_strParameter1 = Parameter1;
        }

        public AI_BackofficeFehlermeldung(int ProgrammNr, int DialogNr, int TextNr, string Parameter1, string Parameter2)
            : this(ProgrammNr, DialogNr, TextNr, Parameter1)
        {
            m_strParameter2 = Parameter2;
        }

        public AI_BackofficeFehlermeldung(int ProgrammNr, int DialogNr, int TextNr, string Parameter1, string Parameter2, string Parameter3)
            : this(ProgrammNr, DialogNr, TextNr, Parameter1, Parameter2)
        {
            m_strParameter3 = Parameter3;
        }

        /// <summary>
        /// Resolves the text through DBCode.DBGetText in the requested language with all three
        /// parameters.
        /// </summary>
        public string getText(string strLanguage)
        {
            return DBCode.DBGetText(m_iProgrammNr, m_iDialogNr, m_iTextNr, m_strParameter1, m_strParameter2, m_strParameter3, strLanguage);
        }
    }

    /// <summary>
    /// Filter settings in which each boolean switch enables its own criterion and its paired date
    /// range.
    /// </summary>
    public class AI_BackOfficeFilter
    {
        #region Felder

        #region Status
        /// <summary>
        /// By default only entries with status ungebucht are selected.
        /// </summary>
        public bool m_bStatusUngebucht = true;
        public bool m_bStatusGebucht = false;
        #endregion

        #region Filiale
        public bool m_bFilialauswahl = false;

        /// <summary>
        /// Branch numbers used when m_bFilialauswahl is set.
        /// </summary>
        public List<string> m_listFilialen = new List<string>();
        #endregion

        #region VorgangDatum
        public bool m_bVorgangDatum = false;

        /// <summary>
        /// Every range defaults to the whole day on which the filter object is created, from
        /// 00:00:00 to 23:59:59.
        /// </summary>
        public DateTime m_dtVorgangDatumZeitVon = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 0, 0, 0);

        public DateTime m_dtVorgangDatumZeitBis = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 23, 59, 59);
        #endregion

        #region BuchungDatum
        public bool m_bBuchungDatum = false;

        public DateTime m_dtBuchungDatumZeitVon = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 0, 0, 0);

        public DateTime m_dtBuchungDatumZeitBis = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 23, 59, 59);
        #endregion

        #region ImportDatum
        public bool m_bImportDatum = false;

        public DateTime m_dtImportDatumZeitVon = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 0, 0, 0);

        public DateTime m_dtImportDatumZeitBis = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 23, 59, 59);
        #endregion

        /// <summary>
        /// Both WV directions are included by default.
        /// </summary>
        public bool m_bWV_Eingang = true;

        public bool m_bWV_Ausgang = true;

        #endregion;
    }
}
