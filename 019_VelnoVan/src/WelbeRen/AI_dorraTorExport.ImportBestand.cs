/*
 * Brings dealer stock quantities and size data into the central article tables. The CSV path reads
 * a semicolon-separated file and finds the branch, EAN and quantity columns by their header names.
 * It maps each row through branch and EAN lookups to an internal article number and size,
 * subtracts blocked stock, and collects the results per article for setzeUpdateBestand before
 * passing the file to SicherungImportdatei. The XML path splits one parsed article into its
 * identity numbers, collects and checks per-branch stock, and writes article, size, SKU and stock
 * rows. Instance fields carry the protocol name, branch maps, counters and lists of handled
 * numbers across these calls.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using TaldeVik;
using MiroRo;
using MiroRo.Artikel;
using MiroRo.Basisdaten;
using MiroRo.Misc;
using HISForm.Tools;
using System.Xml.Serialization;
using Microsoft.VisualBasic.FileIO;
using MiroRo.DrareFen;
using System.Linq;

namespace WelbeRen
{
    /// <summary>
    /// Klasse zur Verwaltung des dorraTor-Exports und Imports
    /// </summary>
    public partial class AI_dorraTorExport : AI_Modell
    {
        // ===========================================================================
        private static DateTime dtNow = DateTime.Now;

        /// <summary>
        /// Handed unchanged to ImportXML_schreibe_OR_ARTIK_ARTGR for every identity number written
        /// in ImportXML_ArtikelMehrfach.
        /// </summary>
        private static char[] m_vcArtikelNrTrennzeichen = new[] { '.', '-', ' ', '/' }; // Zeichen zwischen Artikelnummerteil1 und 2 welches ignoriert werden soll, wenn diese zusammengefasst werden sollen

        /// <summary>
        /// Reads the CSV in a fixed order: header row, then data rows, then one update call. Each
        /// data row must pass every lookup in turn or it is logged and skipped: branch number (with
        /// GLN mapping for type 8), central branch, EAN length, OR_ARTGR match and quantity.
        /// Accepted rows go into slistUpdateFehlt per internal article number. The file is then
        /// passed to SicherungImportdatei with mode 0 or 2.
        /// </summary>
        private void ImportXML_importCSVBestand(int iImportTyp, string strHaendlerFirma, string strShopFirma, string strDateiname, string strDateinameSicherungPrefix, string strImportVerzeichnisPricat, int iMinBestandProGroesse, ref AI_WaitForm wait)
        {
            // Funktion liest Bestände aus csv Datei und fügt sie den Artikeln im System
            string strKonstante;
            // Filled by ImportXML_getFiliallisten from the dealer and shop firms; the
            // dealer-branch-number to central-branch map is what later turns a row's branch into
            // strOR_Haendler_Filiale_Nr.
            SortedList<string, string> slistOrFirmaToHaendlerFilialeNr = new SortedList<string, string>();
            SortedList<string, string> slistHaendlerFilialeNrToOrFirma = new SortedList<string, string>();
            SortedList<string, string> slistOrFirmaToICO = new SortedList<string, string>();

            ImportXML_getFiliallisten(strHaendlerFirma, strShopFirma, ref slistOrFirmaToHaendlerFilialeNr, ref slistHaendlerFilialeNrToOrFirma, ref slistOrFirmaToICO);

            SortedList<string, string> slistiLNFilialNr = new SortedList<string, string>(); // stellt sicher dass nur eine Umschlüsselung per ILN möglich ist (in dieser Funktion)
            // Only import type 8 delivers GLN/ILN values in the branch column. The map covers each
            // branch of the dealer firm with a non-blank ILN, and when two branches share an ILN
            // the first one listed keeps it.
            if (iImportTyp == 8)
            {
                //52 dorraTor spezifischer Teil:   Umschlüsselung ILN nach H_FILIALNR
                foreach (var Filiale in AI_Filiale.getObjList())
                {
                    if (Filiale.getFirma() == strHaendlerFirma && Filiale.getILN().Trim() != string.Empty && !slistiLNFilialNr.ContainsKey(Filiale.getILN().Trim()))
                    {
                        slistiLNFilialNr.Add(Filiale.getILN().Trim(), Filiale.getOrHaendlerFiliale());
                    }
                }
            }

            int
                COL_Filiale_Nr = -1,
                COL_EanNr,
                COL_Bestand_VKNetto_VKBrutto;

            string
                strFilialNr = "",
                strEAN,
                strBestand_VKNetto_VKBrutto,
                strOR_Haendler_Filiale_Nr;

            int
                iBestand;

            string[]
                strSpalten;

            // Konstanten
            COL_Filiale_Nr = -1;
            // All three column indexes start at -1, meaning not found in the header; the checks
            // after the header read depend on this value.
            COL_EanNr = -1;
            COL_Bestand_VKNetto_VKBrutto = -1;

            // Keyed by internal article number (IARTNR): one AI_dorraTorUpdateBestand per article,
            // collecting every branch and size that the file delivers for it.
            SortedList<string, AI_dorraTorUpdateBestand> slistUpdateFehlt;

            // A missing file is only logged; the method returns before either SicherungImportdatei
            // call.
            if (!File.Exists(strDateiname))
            {
                DBCode.Write_Prot(string.Format("Importdatei {0} nicht gefunden!", strDateiname), m_strORProtokoll, true);
                return;
            }

            slistUpdateFehlt = new SortedList<string, AI_dorraTorUpdateBestand>();
            // Any exception not handled further down, for example when the file cannot be opened,
            // ends here: it is logged, the file goes to SicherungImportdatei with mode 2, and no
            // further update is made.
            try
            {
                Encoding encoding = Encoding.Default;

                using (TextFieldParser CSVReader = new TextFieldParser(strDateiname, encoding))
                {
                    // Quoted fields may contain the semicolon delimiter without being split.
                    CSVReader.HasFieldsEnclosedInQuotes = true;

                    // 2. Delimiter alle 
                    CSVReader.SetDelimiters(new string[] { ";" });

                    int
                        iZeile;

                    iZeile = 0;
                    int iCOL;

                    int iSpalten = -1;
                    int iEANGefunden = 0;
                    int iMitBestand = 0;

                    try
                    {
                        iZeile++;

                        // hier wird der Reader eine Zeile weitergeschaltet
                        strSpalten = CSVReader.ReadFields();
                        // The header's field count; a later row with fewer fields is skipped
                        // without a protocol entry.
                        iSpalten = strSpalten.Length;
                        for (iCOL = 0; iCOL < iSpalten; iCOL++)
                        {
                            // Exact, case-sensitive match on the untrimmed header text, so "FILNR
                            // " with a trailing space is not found. If a name appears in two
                            // columns, the later column wins.
                            switch (strSpalten[iCOL])
                            {
                                case "Filial Nr.":
                                case "FILNR":
                                case "FILIALE":
                                    COL_Filiale_Nr = iCOL;
                                    break;
                                case "EAN/GTIN":
                                case "gtin":
                                case "EANNR":
                                    COL_EanNr = iCOL;
                                    break;
                                case "Warenbestand":
                                case "stockItems":
                                case "STUECK":
                                    COL_Bestand_VKNetto_VKBrutto = iCOL;
                                    break;
                            }
                        }
                    }
                    catch (MalformedLineException e)
                    {
                        // After a malformed header every column index is still -1, so all three
                        // checks below report and the method returns.
                        DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: Falsches CSV-Format: {1}", iZeile, e.Message), m_strORProtokoll, true);
                    }
                    if (COL_Filiale_Nr < 0)
                    {
                        DBCode.Write_Prot(string.Format("Spalte für FilialNr (\"Filial Nr.\" oder \"FILNR\") nicht vorhanden!"), m_strORProtokoll, true);
                    }
                    if (COL_EanNr < 0)
                    {
                        DBCode.Write_Prot(string.Format("Spalte für EAN bzw GTIN (\"EAN/GTIN\", \"gtin\" oder \"EANNR\" nicht vorhanden!"), m_strORProtokoll, true);
                    }
                    if (COL_Bestand_VKNetto_VKBrutto < 0)
                    {
                        DBCode.Write_Prot(string.Format("Spalte für Bestand (\"Warenbestand\", \"stockItems\" oder \"STUECK\" nicht vorhanden!"), m_strORProtokoll, true);
                    }
                    // This return happens before OR_ARTGR is opened, and neither
                    // SicherungImportdatei call is reached.
                    if (COL_Filiale_Nr < 0 || COL_EanNr < 0 || COL_Bestand_VKNetto_VKBrutto < 0)
                    {
                        CSVReader.Close();
                        return;
                    }


                    // The index OR_ARTG3 must be selected so that HISSeek can find a record by
                    // dealer firm plus EAN. If the table is invalid or the select fails, no data
                    // row is read, slistUpdateFehlt stays empty and the file later gets mode 2.
                    using (TaldeVik.DBDatei OR_ARTGR = new TaldeVik.DBDatei("OR_ARTGR"))
                    {
                        if (OR_ARTGR.isValid() && OR_ARTGR.select("OR_ARTG3") == TaldeVik.DBCode.__r4success)
                        {
                            int iGroesse_OR = 0;

                            // The width is taken from the H_EAN value of the record current after
                            // select, so a shorter EAN is padded with trailing spaces to match it.
                            // For example, a 12-digit EAN in a 13-wide field gets one space.
                            int iLenHaendlerEAN = OR_ARTGR.GetStr("H_EAN").Length; // für PadRight


                            //52 dorraTor spezifischer Teil:   Blockbestände einlesen
                            SortedList<string, SortedList<string, int[]>> eOr_Blockbestand = AI_VersandBestellung.getBlockBestandDorraTor();


                            // eOr_Blockbestand is indexed as [internal article number][central
                            // branch][size - 1] and is read once, before the loop, for all rows.
                            while (!CSVReader.EndOfData)
                            {
                                strSpalten = null;
                                try
                                {
                                    iZeile++;

                                    // hier wird der Reader eine Zeile weitergeschaltet
                                    strSpalten = CSVReader.ReadFields();
                                }
                                catch (MalformedLineException e)
                                {
                                    // A malformed data row is logged and skipped, and reading goes
                                    // on with the next record.
                                    DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: Falsches CSV-Format: {1}", iZeile, e.Message), m_strORProtokoll, true);
                                    continue;
                                }
                                // Rows shorter than the header are dropped silently. Inside the
                                // try below, any exception not caught by an inner handler (such as
                                // Convert.ToInt32 on a non-numeric branch number) ends in the
                                // empty catch, and the row is lost without a protocol entry.
                                if (strSpalten.Length >= iSpalten)
                                {
                                    try
                                    {
                                        strFilialNr = strSpalten[COL_Filiale_Nr].Trim();
                                        if (strFilialNr == string.Empty)
                                        {
                                            DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: Spalte für FilialNr leer", iZeile), m_strORProtokoll, true);
                                            continue;
                                        }
                                        else
                                        {
                                            // For type 8 the column holds a GLN, which must first
                                            // be mapped to the dealer branch number before the
                                            // common formatting step.
                                            if (iImportTyp == 8)
                                            {
                                                //52 dorraTor spezifischer Teil:   Umschlüsselung ILN nach H_FILIALNR
                                                if (slistiLNFilialNr.ContainsKey(strFilialNr))
                                                {
                                                    strFilialNr = slistiLNFilialNr[strFilialNr];
                                                }
                                                else
                                                {
                                                    DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: GLN {1}: Für die GLN gibt es keine Umschlüsselung für Händler {2}!", iZeile, strFilialNr, strHaendlerFirma), m_strORProtokoll, true);
                                                    continue;
                                                }
                                            }

                                            // Convert.ToInt32 drops leading zeros before the
                                            // number is formatted to the dealer branch format. So
                                            // "042" and "42" give the same key, while a
                                            // non-numeric value throws.
                                            strFilialNr = string.Format(m_strFormatStringHaendlerFilialNr, Convert.ToInt32(strFilialNr));
                                            if (slistHaendlerFilialeNrToOrFirma.ContainsKey(strFilialNr))
                                            {
                                                strOR_Haendler_Filiale_Nr = slistHaendlerFilialeNrToOrFirma[strFilialNr];
                                            }
                                            else
                                            {
                                                DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: H-FilialNr {1}: Für die Filiale gibt es keine Umschlüsselung für Händler {2}!", iZeile, strFilialNr, strHaendlerFirma), m_strORProtokoll, true);
                                                continue;
                                            }
                                        }




                                        strEAN = strSpalten[COL_EanNr].Trim();
                                        if (strEAN == string.Empty)
                                        {
                                            DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: Spalte für EAN/GTINr leer", iZeile), m_strORProtokoll, true);
                                            continue;
                                        }
                                        // Only the length is checked, not whether the characters
                                        // are digits.
                                        if (strEAN.Length != 12 && strEAN.Length != 13)
                                        {
                                            DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: Falsche Länge für EAN/GTIN {1} (ungleich 12 oder 13)", iZeile, strEAN), m_strORProtokoll, true);
                                            continue;
                                        }
                                        // OR_ARTGR aus EAN
                                        if (OR_ARTGR.HISSeek(strHaendlerFirma + strEAN.PadRight(iLenHaendlerEAN)) == TaldeVik.DBCode.__r4success)
                                        {
                                            // strKonstante is the internal article number and
                                            // iGroesse_OR the 1-based size, used below as
                                            // [iGroesse_OR - 1].
                                            strKonstante = OR_ARTGR.GetStr("IARTNR");
                                            iGroesse_OR = OR_ARTGR.GetInt("GROESSE");
                                        }
                                        else
                                        {
                                            DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: H-EAN {1}: Für diese EAN/GTIN gibt es keine Zuordnung für Händler {2}!", iZeile, strEAN, strHaendlerFirma), m_strORProtokoll, true);
                                            continue;
                                        }

                                        // Counts rows whose EAN matched, whether or not their
                                        // quantity turns out valid or positive.
                                        iEANGefunden++;


                                        double dBestand_VK;
                                        strBestand_VKNetto_VKBrutto = strSpalten[COL_Bestand_VKNetto_VKBrutto].Trim();
                                        if (strBestand_VKNetto_VKBrutto == string.Empty)
                                        {
                                            DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: Spalte für Bestand leer", iZeile), m_strORProtokoll, true);
                                            continue;
                                        }
                                        try
                                        {
                                            // For type 3, a failed TryParse leaves 0.
                                            // Convert.ToInt32(double) rounds to the nearest
                                            // integer with ties to even, so 2.6 gives 3, 2.5 gives
                                            // 2 and 3.5 gives 4. Other types accept only integer
                                            // text: "2,00" throws and ends as 0 in the catch
                                            // below.
                                            if (iImportTyp == 3)    // bei einem FTP-Import kann die Anzahl z.B. als "2" anstatt "2,00" übergeben werden
                                            {   //Bestand
                                                double.TryParse(strBestand_VKNetto_VKBrutto, out dBestand_VK);
                                                // Math.Max clamps negative quantities to 0.
                                                iBestand = Math.Max(0, Convert.ToInt32(dBestand_VK));
                                            }
                                            else
                                            {   //Bestand
                                                iBestand = Math.Max(0, Convert.ToInt32(strBestand_VKNetto_VKBrutto));
                                            }



                                            //52 dorraTor spezifischer Teil:   Blockbestand von Bestand abziehen
                                            if (iBestand > 0 && eOr_Blockbestand.ContainsKey(strKonstante) && eOr_Blockbestand[strKonstante].ContainsKey(strOR_Haendler_Filiale_Nr))
                                            {
                                                iBestand = Math.Max(0, iBestand - eOr_Blockbestand[strKonstante][strOR_Haendler_Filiale_Nr][iGroesse_OR - 1]);
                                            }

                                        }
                                        catch
                                        {
                                            // This catch covers both parsing and the block-stock
                                            // lookup; the row is still recorded, with 0.
                                            DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: Ungültiger Wert für Bestand {1}, es wird 0 verwendet", iZeile, strBestand_VKNetto_VKBrutto), m_strORProtokoll, true);
                                            iBestand = 0;
                                        }

                                        // iMitBestand counts rows still positive after the block
                                        // subtraction.
                                        if (iBestand > 0)
                                        {
                                            iMitBestand++;
                                        }

                                        // The first row of an article creates its entry. It passes
                                        // int.MinValue for every size from 1 to
                                        // AI_Einstellungen.MaxGroesse, but only for that row's
                                        // branch. Later branches of the same article receive only
                                        // the sizes the file lists.
                                        if (!slistUpdateFehlt.ContainsKey(strKonstante))
                                        {
                                            slistUpdateFehlt.Add(strKonstante, new AI_dorraTorUpdateBestand(strKonstante));
                                            for (int iGroesse = 1; iGroesse <= AI_Einstellungen.MaxGroesse; iGroesse++)
                                            {
                                                slistUpdateFehlt[strKonstante].setzeBestand(strOR_Haendler_Filiale_Nr, iGroesse, int.MinValue, false);
                                            }
                                        }
                                        // GROESSE is read again from the same current OR_ARTGR
                                        // record, so it equals iGroesse_OR.
                                        slistUpdateFehlt[strKonstante].setzeBestand(strOR_Haendler_Filiale_Nr, OR_ARTGR.GetInt("GROESSE"), iBestand, false);
                                    }
                                    catch (Exception)
                                    {
                                    }
                                }
                            }

                            // Closes the reader only on the path where the select succeeded; the
                            // using block disposes it in every case.
                            CSVReader.Close();
                        }

                        if (OR_ARTGR.isValid()) OR_ARTGR.close();

                        // The line total includes the header row; the last figure counts articles,
                        // not rows.
                        DBCode.Write_Prot(string.Format("   Anzahl Zeilen Gesamt: {0}  EAN Gefunden: {1}  Mit Bestand {2} / Anzahl Artikel {3}", iZeile, iEANGefunden, iMitBestand, slistUpdateFehlt.Count), m_strORProtokoll, true);

                        // setzeUpdateBestand receives the collected articles as a list, in key
                        // order of slistUpdateFehlt.
                        if (slistUpdateFehlt.Count > 0)
                        {
                            setzeUpdateBestand(slistUpdateFehlt.Values.ToList(), m_strORProtokoll, ref wait);
                        }
                    }
                }
            }

            catch
            {
                // Any exception in the read or update ends here, and the file goes to
                // SicherungImportdatei with mode 2.
                DBCode.Write_Prot(string.Format("Importdatei {0} konnte nicht serialisiert werden!", strDateiname), m_strORProtokoll, true);
                SicherungImportdatei(iImportTyp, strDateiname, strDateinameSicherungPrefix, strImportVerzeichnisPricat, 2, m_strORProtokoll);
                return;
            }
            // Mode 0 is chosen as soon as at least one article was collected, whatever its
            // quantities; otherwise mode 2 is used.
            if (slistUpdateFehlt.Count > 0)
            {
                // wenn ein Bestand größer 0 gefunden wurde erzeugen wir eine Sicherheitskopie der Datei
                SicherungImportdatei(iImportTyp, strDateiname, strDateinameSicherungPrefix, strImportVerzeichnisPricat, 0, m_strORProtokoll);
            }
            else
            {
                //Datei(en) löschen
                SicherungImportdatei(iImportTyp, strDateiname, strDateinameSicherungPrefix, strImportVerzeichnisPricat, 2, m_strORProtokoll);
            }
        }




        /// <summary>
        /// Processes one XML article for each identity number in listIArtNr. The _Org arrays are
        /// indexed by XML price position, and each entry of vstrIArtNrGroePos_Org starts with an
        /// identity number and carries a two-character size code at offset 6. For each identity
        /// number the method keeps only its own positions, collects per-branch stock, and writes
        /// tables only if stock exists or the number is already in OR_ARTIK.
        /// </summary>
        private void ImportXML_ArtikelMehrfach(ref DBDatei OR_ARTIK, ref DBDatei OR_ARTGR, ref DBDatei OR_ARSKU, ref DBDatei ARTDAT, ref AI_dorraTorArtikel XMLArtikel, ref AI_Artikel Artikel, bool bUpdate, List<string> listIArtNr, SortedList<string, SortedList<string, int[]>> eOrBlockbestand, int[] viXMLEAN_Status_Org, string[] vstrIArtNrGroePos_Org, string[] vstrXMLEAN_Org, string[] vstrXMLPOS_Org, string[] vstrXMLGroessenOrg_Org, string[] vstrXMLEANOrg_Org, string[] vstrHArtikelNrGroesse_Org)
        {
            // EAN_POS_GG maps EAN to size code and POS_Gg_EAN maps size code to EAN; both are
            // rebuilt for each identity number.
            Dictionary<string, string>
                EAN_POS_GG = new Dictionary<string, string>(),
                POS_Gg_EAN = new Dictionary<string, string>();

            // All working arrays are sized to the number of VKPreis entries, so every _Org array
            // must be at least that long.
            int iGroessenMax = XMLArtikel.VKPreise.VKPreis.Length;

            int[]
                viXMLEAN_Status = new int[iGroessenMax];

            string[]
                vstrIArtNrGroePos = new string[iGroessenMax],
                vstrXMLEAN = new string[iGroessenMax],
                vstrXMLPOS = new string[iGroessenMax],
                vstrXMLGroessen = new string[iGroessenMax],
                vstrXMLEANOrg = new string[iGroessenMax],
                vstrHArtikelNrGroesse = null; // vstrHArtikelNrGroesse wird nur initialisiert wenn vstrHArtikelNrGroesse_Org verwendet wird, um Speicher zu sparen

            // Whether this array is null later decides whether OR_ARSKU is written at all.
            if (vstrHArtikelNrGroesse_Org != null)
                vstrHArtikelNrGroesse = new string[iGroessenMax];

            // bImportiert becomes true once any identity number passes the stock-or-existence
            // test. bIgnorierteStyles becomes true once any of them still has stock after the
            // ARTDAT write.
            bool bIgnorierteStyles = false;
            bool bImportiert = false;

            // The caller's Artikel reference is replaced by this new instance. The same object is
            // reloaded for each identity number and disposed in the finally block.
            AI_Artikel ArtikelNeu = Artikel = new AI_Artikel();
            try
            {
                foreach (string strIArtNr in listIArtNr)
                {

                    // importiere hRANr die sich bereits unter einer HIArtNr befinden
                    if (strIArtNr.Length > 0 && !Artikel.loadWithIArtNr(strIArtNr))
                    {
                        DBCode.Write_Prot(string.Format("{0}: Z-Artikel {1} kann nicht im Zentralsystem geladen werden, Artikel wird nicht übernommen!", XMLArtikel.getHaendlerArtikelIArtNrProt(m_iBildNummerGleichArtikelNr), strIArtNr), m_strORProtokoll, true);
                    }
                    else
                    {

                        // Cleared for each identity number so that EANs of one number never leak
                        // into the next.
                        EAN_POS_GG.Clear();
                        POS_Gg_EAN.Clear();


                        //fülle die Arrays
                        for (int iPOS_XML = 0; iPOS_XML < XMLArtikel.VKPreise.VKPreis.Length; iPOS_XML++)
                        {
                            // Prefix match: a position belongs to the current identity number when
                            // its identity-plus-size string starts with it.
                            if (vstrIArtNrGroePos_Org[iPOS_XML] != null && vstrIArtNrGroePos_Org[iPOS_XML].StartsWith(strIArtNr))
                            {
                                if (vstrXMLEAN_Org[iPOS_XML] != null)
                                {
                                    // Dictionary.Add throws on a duplicate EAN or size code within
                                    // one identity number. That leaves the whole loop, and only
                                    // the finally block runs.
                                    EAN_POS_GG.Add(vstrXMLEAN_Org[iPOS_XML], vstrIArtNrGroePos_Org[iPOS_XML].Substring(6, 2));
                                    POS_Gg_EAN.Add(vstrIArtNrGroePos_Org[iPOS_XML].Substring(6, 2), vstrXMLEAN_Org[iPOS_XML]);
                                }

                                viXMLEAN_Status[iPOS_XML] = viXMLEAN_Status_Org[iPOS_XML];

                                vstrIArtNrGroePos[iPOS_XML] = vstrIArtNrGroePos_Org[iPOS_XML] != null ? vstrIArtNrGroePos_Org[iPOS_XML] : null;
                                vstrXMLEAN[iPOS_XML] = vstrXMLEAN_Org[iPOS_XML] != null ? vstrXMLEAN_Org[iPOS_XML] : null;
                                vstrXMLPOS[iPOS_XML] = vstrXMLPOS_Org[iPOS_XML] != null ? vstrXMLPOS_Org[iPOS_XML] : null;
                                vstrXMLGroessen[iPOS_XML] = vstrXMLGroessenOrg_Org[iPOS_XML] != null ? vstrXMLGroessenOrg_Org[iPOS_XML] : null;
                                vstrXMLEANOrg[iPOS_XML] = vstrXMLEANOrg_Org[iPOS_XML] != null ? vstrXMLEANOrg_Org[iPOS_XML] : null;

                                if (vstrHArtikelNrGroesse_Org != null)
                                    vstrHArtikelNrGroesse[iPOS_XML] = vstrHArtikelNrGroesse_Org[iPOS_XML] != null ? vstrHArtikelNrGroesse_Org[iPOS_XML] : null;
                            }
                            else
                            {
                                // Foreign positions get status -1 and null entries, so the writers
                                // below see only this identity number's sizes.
                                viXMLEAN_Status[iPOS_XML] = -1;
                                vstrIArtNrGroePos[iPOS_XML] = null;
                                vstrXMLEAN[iPOS_XML] = null;
                                vstrXMLPOS[iPOS_XML] = null;
                                vstrXMLGroessen[iPOS_XML] = null;
                                vstrXMLEANOrg[iPOS_XML] = null;
                                if (vstrHArtikelNrGroesse_Org != null)
                                    vstrHArtikelNrGroesse[iPOS_XML] = null;
                            }
                        }


                        // Central branch number mapped to an int[] of quantities indexed by size -
                        // 1.
                        SortedList<string, int[]> FilialBestaende = new SortedList<string, int[]>();
                        // Bestände sammeln für alle Filialen!

                        ImportXML_BestaendeSammeln(Artikel, XMLArtikel, ref FilialBestaende, eOrBlockbestand, EAN_POS_GG);


                        // The minimum check runs only when some branch was collected and a minimum
                        // is configured.
                        if (FilialBestaende.Count > 0 && m_iMinBestandProGroesse > 0)
                        {
                            ImportXML_MindestbestandPruefen(ref FilialBestaende, (int)Artikel.getGrVon(), (int)Artikel.getGrBis());
                        }

                        // gibt es Filialbestände mit einem Wert größer 0
                        bool bBestandVorhanden = ImportXML_BestandVorhanden(FilialBestaende);

                        // gibt es die Ident-Nr, also einen Artikel im System
                        bool bIdentNrVorhanden = OR_ARTIK.HISSeek(strIArtNr + m_strOR_Firma) == DBCode.__r4success;

                        // Either stock exists or the article is already in OR_ARTIK (key identity
                        // number plus central firm); otherwise nothing is written.
                        if (bBestandVorhanden | bIdentNrVorhanden)
                        {
                            bImportiert = true; // Erfolgreich-Zähler

                            // In update mode with the delete setting on, each identity number is
                            // recorded once in m_listIArtNrUpdateAlle.
                            if (bUpdate && m_iBestandLoeschenNeu_Update == 1 && !m_listIArtNrUpdateAlle.Contains(strIArtNr))
                            {
                                // benötigt für Proto
                                m_listIArtNrUpdateAlle.Add(strIArtNr);
                            }

                            ImportXML_schreibeCustProp_HArtikelNr_HIArtNr(ref Artikel, ref XMLArtikel);

                            //schreibe Artikel mit verschiedenen Größen in OR_ArtGr
                            ImportXML_schreibe_OR_ARTIK_ARTGR(ref OR_ARTIK, ref OR_ARTGR, strIArtNr, false, m_strOR_Firma, XMLArtikel.ArtikelNr, m_iBildNummerGleichArtikelNr == 0 ? XMLArtikel.BildNr : "", m_iBildNummerGleichArtikelNr, m_iAenderung_IArtNr_ArtikelNr, m_vcArtikelNrTrennzeichen, POS_Gg_EAN, vstrXMLEAN, vstrXMLPOS, vstrXMLGroessen, vstrXMLEANOrg);

                            //schreibe Größen mit SKUs in OR_ARSKU wenn vorhanden
                            if (vstrHArtikelNrGroesse != null)
                                ImportXML_schreibe_OR_ARSKU(ref OR_ARSKU, strIArtNr, false, m_strOR_Firma, POS_Gg_EAN, vstrXMLEAN, vstrXMLPOS, vstrXMLGroessen, vstrXMLEANOrg, vstrHArtikelNrGroesse);

                            // schreibeARTDAT takes bBestandVorhanden by ref and may change it, and
                            // the value it leaves decides bIgnorierteStyles below.
                            int iAnzahlZeilenAktualisiert = schreibeARTDAT(strIArtNr, ref ARTDAT, FilialBestaende, ref bBestandVorhanden);
                            if (iAnzahlZeilenAktualisiert < 1)
                            {
                                DBCode.Write_Prot(string.Format("{0}: Die Bestände für Z-IArtNr {1} im Zentralsystem konnten nicht aktualisiert werden!", XMLArtikel.getHaendlerArtikelIArtNrProt(m_iBildNummerGleichArtikelNr), strIArtNr), m_strORProtokoll, true);
                            }
                            else
                            {
                                // The identity number is recorded once in m_listIArtNrBearbeitet
                                // when the delete setting for the current mode (complete or
                                // update) is 1.
                                if ((!bUpdate && m_iBestandLoeschenNeu_Komplett == 1) || (bUpdate && m_iBestandLoeschenNeu_Update == 1))
                                {
                                    // benötigt für Proto
                                    if (!m_listIArtNrBearbeitet.Contains(strIArtNr))
                                    {
                                        m_listIArtNrBearbeitet.Add(strIArtNr);
                                    }
                                }

                                if (bBestandVorhanden)
                                {
                                    bIgnorierteStyles = true;
                                }
                            }
                        }
                        else
                        {
                            DBCode.Write_Prot(string.Format("{0}: Es wurde für keine Filiale / Größe Bestand übergeben ! Der Artikel wird nicht zu IdentNr {1} zugeordnet!", XMLArtikel.getHaendlerArtikelIArtNrProt(m_iBildNummerGleichArtikelNr), strIArtNr), m_strORProtokoll, true);
                        }
                    }
                }
            }
            finally
            {
                // Disposes the article created above, also when an exception leaves the loop.
                if (ArtikelNeu != null) ArtikelNeu.Dispose();
            }

            // The counters rise at most once per call, however many identity numbers succeeded.
            if (bImportiert)
            {
                m_iZaehlerErfolgreich++; // für Proto
                m_iZaehlerAktualisierung++; // für Proto

                if (bIgnorierteStyles) m_iZaehlerBestand++;
            }
        }




        /// <summary>
        /// Reorders every per-size array of one XML article so that XML positions follow the sorted
        /// order of their central positions. It returns false without changing anything when two
        /// XML positions share a central position or a position has no mapping. Example: the map
        /// {"01":"03","02":"01","03":"02"} gives viReihenfolge [2,0,1], so the element at index 0
        /// moves to index 2, and afterwards the map reads {"01":"01","02":"02","03":"03"}.
        /// </summary>
        private bool ImportXML_KorrekturSortierungGroessen(ref AI_dorraTorArtikel XMLArtikel, ref Dictionary<string, string> POSXML2POSeOR, ref int[] viXMLEAN_Status, ref string[] astrIArtNr, ref string[] astrXMLGroessen, ref string[] astrXMLGroessenOrg, ref string[] astrXMLEAN, ref string[] astrXMLEANOrg, ref string[] astrXMLPOS, ref string[] astrHArtikelNrGroesse)
        {
            bool bSortierungOk = true;
            // The inverse map is sorted by central position; for two-digit codes the string order
            // equals the numeric order.
            SortedList<string, string> EOrPOSPOSXML = new SortedList<string, string>();

            foreach (var POS in POSXML2POSeOR)
            {
                if (!EOrPOSPOSXML.ContainsKey(POS.Value))
                {
                    EOrPOSPOSXML.Add(POS.Value, POS.Key);
                }
                else
                {
                    // Every false return happens before any array is modified.
                    return false;
                }
            }

            // viReihenfolge[i] holds the new index of XML position i. The arrays must have the
            // VKPreis length and the XML positions must be distinct, so that this forms a
            // permutation.
            int[] viReihenfolge = new int[XMLArtikel.VKPreise.VKPreis.Length];
            string strKey;

            //Ermittle die Reihenfolge der XML-Größen
            for (int iPOS = 0; iPOS < astrXMLPOS.Length; iPOS++)
            {
                // The XML position is normalised to two digits, so "3" looks up "03".
                if (POSXML2POSeOR.TryGetValue(string.Format("{0:D02}", Convert.ToInt32(astrXMLPOS[iPOS])), out strKey))
                {
                    // The rank of the central position among all central positions becomes the new
                    // index.
                    viReihenfolge[iPOS] = EOrPOSPOSXML.IndexOfKey(strKey);
                    if (viReihenfolge[iPOS] == -1)
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }
            }

            int[] viReihenfolgeOrg;

            // Each array below is moved the same way: the old array is kept, a new one is
            // allocated, and element i is placed at viReihenfolge[i].
            viReihenfolgeOrg = viXMLEAN_Status;
            viXMLEAN_Status = new int[viReihenfolgeOrg.Length];
            for (int i = 0; i < viReihenfolge.Length; i++)
            {
                int k = viReihenfolge[i];
                viXMLEAN_Status[k] = viReihenfolgeOrg[i];
            }

            string[] strReihenfolgeOrg;
            strReihenfolgeOrg = astrIArtNr;
            astrIArtNr = new string[strReihenfolgeOrg.Length];

            for (int i = 0; i < viReihenfolge.Length; i++)
            {
                int k = viReihenfolge[i];

                // A null source entry leaves the target slot null.
                if (strReihenfolgeOrg[i] != null)
                    astrIArtNr[k] = strReihenfolgeOrg[i];
            }

            strReihenfolgeOrg = astrXMLGroessen;
            astrXMLGroessen = new string[strReihenfolgeOrg.Length];
            for (int i = 0; i < viReihenfolge.Length; i++)
            {
                int k = viReihenfolge[i];
                if (strReihenfolgeOrg[i] != null)
                    astrXMLGroessen[k] = strReihenfolgeOrg[i];
            }

            strReihenfolgeOrg = astrXMLGroessenOrg;
            astrXMLGroessenOrg = new string[strReihenfolgeOrg.Length];
            for (int i = 0; i < viReihenfolge.Length; i++)
            {
                int k = viReihenfolge[i];
                if (strReihenfolgeOrg[i] != null)
                    astrXMLGroessenOrg[k] = strReihenfolgeOrg[i];
            }

            strReihenfolgeOrg = astrXMLEAN;
            astrXMLEAN = new string[strReihenfolgeOrg.Length];
            for (int i = 0; i < viReihenfolge.Length; i++)
            {
                int k = viReihenfolge[i];
                if (strReihenfolgeOrg[i] != null)
                    astrXMLEAN[k] = strReihenfolgeOrg[i];
            }

            strReihenfolgeOrg = astrXMLEANOrg;
            astrXMLEANOrg = new string[strReihenfolgeOrg.Length];
            for (int i = 0; i < viReihenfolge.Length; i++)
            {
                int k = viReihenfolge[i];
                if (strReihenfolgeOrg[i] != null)
                    astrXMLEANOrg[k] = strReihenfolgeOrg[i];
            }

            SortedList<string, string> slistNeu = new SortedList<string, string>();

            strReihenfolgeOrg = astrXMLPOS;
            astrXMLPOS = new string[strReihenfolgeOrg.Length];
            for (int i = 0; i < viReihenfolge.Length; i++)
            {
                int k = viReihenfolge[i];
                // The new keys are the new positions k + 1 and the values keep their central
                // positions. astrXMLPOS becomes "1" to "n" in order.
                slistNeu.Add(string.Format("{0:D02}", k + 1), POSXML2POSeOR[string.Format("{0:D02}", Convert.ToInt32(strReihenfolgeOrg[i]))]);
                astrXMLPOS[i] = (i + 1).ToString();
            }
            // Clearing and refilling changes the caller's dictionary object in place instead of
            // swapping the reference.
            POSXML2POSeOR.Clear();
            foreach (var item in slistNeu)
            {
                POSXML2POSeOR.Add(item.Key, item.Value);
            }

            if (astrHArtikelNrGroesse != null)
            {
                strReihenfolgeOrg = astrHArtikelNrGroesse;
                astrHArtikelNrGroesse = new string[strReihenfolgeOrg.Length];

                for (int i = 0; i < viReihenfolge.Length; i++)
                {
                    int k = viReihenfolge[i];

                    if (strReihenfolgeOrg[i] != null)
                        astrHArtikelNrGroesse[k] = strReihenfolgeOrg[i];
                }
            }

            AI_dorraTorArtikelVKPreis[] XMLVKPreisOrg;
            XMLVKPreisOrg = XMLArtikel.VKPreise.VKPreis;
            XMLArtikel.VKPreise.VKPreis = new AI_dorraTorArtikelVKPreis[XMLVKPreisOrg.Length];
            for (int i = 0; i < viReihenfolge.Length; i++)
            {
                int k = viReihenfolge[i];
                // The null test reads strReihenfolgeOrg, which here holds the original
                // astrHArtikelNrGroesse when that array exists and otherwise the original
                // astrXMLPOS.
                if (strReihenfolgeOrg[i] != null)
                {
                    XMLArtikel.VKPreise.VKPreis[k] = XMLVKPreisOrg[i];
                    // GrIndex is renumbered to the new 1-based position.
                    XMLArtikel.VKPreise.VKPreis[k].GrIndex = (k + 1).ToString();
                }
            }

            // Each branch's stock array is moved with the same order, and the null test again uses
            // strReihenfolgeOrg as described above.
            for (int i = 0; XMLArtikel.BestaendeFilialen.BestandFiliale != null && i < XMLArtikel.BestaendeFilialen.BestandFiliale.Length; i++)
            {
                AI_dorraTorArtikelBestand[] BestaendeOrg = XMLArtikel.BestaendeFilialen.BestandFiliale[i].Bestand;
                XMLArtikel.BestaendeFilialen.BestandFiliale[i].Bestand = new AI_dorraTorArtikelBestand[BestaendeOrg.Length];
                for (int j = 0; j < viReihenfolge.Length; j++)
                {
                    int k = viReihenfolge[j];
                    if (strReihenfolgeOrg[j] != null)
                    {
                        XMLArtikel.BestaendeFilialen.BestandFiliale[i].Bestand[k] = BestaendeOrg[j];
                        XMLArtikel.BestaendeFilialen.BestandFiliale[i].Bestand[k].GrIndex = (k + 1).ToString();
                    }
                }
            }

            // The price groups are removed from the article after the reordering.
            XMLArtikel.Preisgruppen = null;

            return bSortierungOk;
        }

        /// <summary>
        /// Builds one quantity array per central branch for the loaded article. Stock is matched by
        /// EAN to a size code and kept only within the article's size range, and blocked stock is
        /// subtracted. Dealer branches without a central mapping are logged once per run.
        /// </summary>
        private void ImportXML_BestaendeSammeln(AI_Artikel Artikel, AI_dorraTorArtikel XMLArtikel, ref SortedList<string, int[]> FilialBestaende, SortedList<string, SortedList<string, int[]>> eOrBlockbestand, Dictionary<string, string> EAN_POS_GG)
        {
            // Ab jetzt Bestände //
            if (XMLArtikel.BestaendeFilialen.BestandFiliale != null)
            {
                string strOR_Haendler_Filiale_Nr, strEAN;
                int iGr;

                // The article's size range; XML sizes outside it are ignored.
                int iGrAnf = (int)Artikel.getGrVon();
                int iGrEnd = (int)Artikel.getGrBis();
                string strKonstante = Artikel.getIArtNr();

                foreach (var FilBestand in XMLArtikel.BestaendeFilialen.BestandFiliale)
                {
                    // Filialnr sichern
                    string strFilnr = "";
                    strOR_Haendler_Filiale_Nr = FilBestand.Filiale;
                    // A branch number not at the configured length is brought to it through the
                    // dealer branch format; a non-numeric value throws to the caller.
                    if (strOR_Haendler_Filiale_Nr.Length != m_iLenHaendlerFilialNr)
                    {
                        strOR_Haendler_Filiale_Nr = string.Format(m_strFormatStringHaendlerFilialNr, Convert.ToInt32(strOR_Haendler_Filiale_Nr));
                    }
                    // Bestände zusammenstellen
                    int[] viBestand = new int[m_iMaxGroesse];
                    // strFilnr receives the central branch number used as the key for
                    // FilialBestaende and the block stock.
                    if (m_slistOrHaendlerFilialListe.TryGetValue(strOR_Haendler_Filiale_Nr, out strFilnr))
                    {
                        for (int i = 0; i < FilBestand.Bestand.Length; i++)
                        {
                            string strGg;
                            // A null EAN is replaced by an empty string, which cannot match any
                            // entry.
                            if (FilBestand.Bestand[i].EAN == null) FilBestand.Bestand[i].EAN = "";

                            strEAN = FilBestand.Bestand[i].EAN.Trim();

                            // With the setting on, a 12-digit UPC gets one leading '0' so that it
                            // matches the 13-digit key.
                            if (m_iUPC12zuEAN13 == 1 && strEAN.Length == 12) strEAN = strEAN.PadLeft(13, '0');

                            if (EAN_POS_GG.TryGetValue(strEAN, out strGg))
                            {

                                iGr = Convert.ToInt32(strGg);
                                // When several items hit the same size, the last one wins.
                                if (iGr >= iGrAnf && iGr <= iGrEnd)
                                {
                                    viBestand[iGr - 1] = Convert.ToInt32(FilBestand.Bestand[i].Menge);
                                }
                            }
                        }

                        // Nur wenn Filiale noch nicht vorhanden verarbeiten
                        if (!FilialBestaende.ContainsKey(strFilnr))
                        {
                            //52 dorraTor spezifischer Teil:   Blockbestand von Bestand abziehen
                            if (eOrBlockbestand.ContainsKey(strKonstante) && eOrBlockbestand[strKonstante].ContainsKey(strFilnr))
                            {
                                // Blocked stock is subtracted without clamping, so 1 - 3 gives -2
                                // here. ImportXML_BestandVorhanden treats such values as no stock.
                                for (int iGroesse = 0; iGroesse < m_iMaxGroesse; iGroesse++)
                                {
                                    iGr = iGroesse + 1;
                                    if (iGr >= iGrAnf && iGr <= iGrEnd)
                                    {
                                        viBestand[iGroesse] -= eOrBlockbestand[strKonstante][strFilnr][iGroesse];
                                    }
                                }
                            }



                            // Only the first record of a central branch is kept; later dealer
                            // branches mapping to it are dropped after their array is built.
                            FilialBestaende.Add(strFilnr, viBestand);
                        }
                    }
                    else if (!m_listFilialeFehlt.Contains(strOR_Haendler_Filiale_Nr))
                    {
                        // m_listFilialeFehlt makes sure each unmapped branch is logged only once
                        // across calls.
                        DBCode.Write_Prot(string.Format("H-FilialNr {0}: Für die Filiale gibt es keine Umschlüsselung für Händler {1}!", strOR_Haendler_Filiale_Nr, m_strOR_Firma), m_strORProtokoll, true);
                        m_listFilialeFehlt.Add(strOR_Haendler_Filiale_Nr);
                    }
                }
            }
        }


        /// <summary>
        /// Es wird sichergestellt, dass pro Größe der übergebene Bestand vorhanden ist, wenn mindestens ein oder mehrere Filialen diesen Wert enthalten
        /// wenn der Bestand nicht erreicht wird wird der Bestand für den Artikel / die Größe auf 0 gesetzt
        /// </summary>
        private void ImportXML_MindestbestandPruefen(ref SortedList<string, int[]> slistFilialBestaende, int iGrAnf, int iGrEnd)
        {
            // Sums each size over all branches and zeroes the positive branch quantities of every
            // size whose total is below the minimum. The int[] values are changed in place.
            if (m_iMinBestandProGroesse > 0)
            {
                int[] viBestand = new int[m_iMaxGroesse];
                foreach (var Filiale in slistFilialBestaende)
                {
                    for (int Groesse = iGrAnf; Groesse <= iGrEnd; Groesse++)
                    {
                        viBestand[Groesse - 1] += Filiale.Value[Groesse - 1];
                    }
                }
                for (int Groesse = iGrAnf; Groesse <= iGrEnd; Groesse++)
                {
                    foreach (var Filiale in slistFilialBestaende)
                    {
                        // Example with minimum 3: branches with 1 and 1 give a total of 2, so both
                        // are set to 0, while 2 and 1 give 3 and are kept. Negative values are
                        // never changed, but they lower the total.
                        if (viBestand[Groesse - 1] < m_iMinBestandProGroesse && Filiale.Value[Groesse - 1] > 0)
                        {
                            Filiale.Value[Groesse - 1] = 0;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// prüft schnell ob Bestände gegeben sind
        /// </summary>
        private bool ImportXML_BestandVorhanden(SortedList<string, int[]> slistFilialBestaende)
        {
            // Stops at the first positive quantity; an empty list or one with only zero or
            // negative values gives false.
            bool bBestandVorhanden = false;
            foreach (var Filiale in slistFilialBestaende)
            {
                for (int iGr = 0; iGr < m_iMaxGroesse; iGr++)
                {
                    bBestandVorhanden = Filiale.Value[iGr] > 0;
                    if (bBestandVorhanden) break;
                }
                if (bBestandVorhanden) break;
            }
            return bBestandVorhanden;
        }

        /// <summary>
        /// Holds, for one firm, its number and name, whether it was an update, and its total, new,
        /// updated and stock counts; the constructor only copies its arguments.
        /// </summary>
        private class ImportStatus
        {
            public string m_strFirmaNr;
            public string m_strFirmaName;
            public bool m_bUpdate;
            public int m_iAnzahlGesamt;
            public int m_iAnzahlNeu;
            public int m_iAnzahlUpdate;
            public int m_iAnzahlBestand;

            public ImportStatus(string strFirmaNr, string strFirmaName, bool bUpdate, int iAnzahlGesamt, int iAnzahlNeu, int iAnzahlUpdate, int iAnzahlBestand)
            {
                m_strFirmaNr = strFirmaNr;
                m_strFirmaName = strFirmaName;
                m_bUpdate = bUpdate;
                m_iAnzahlGesamt = iAnzahlGesamt;
                m_iAnzahlNeu = iAnzahlNeu;
                m_iAnzahlUpdate = iAnzahlUpdate;
                m_iAnzahlBestand = iAnzahlBestand;
            }
        }
    }
}
