/*
 * Builds the shop's XML export file and manages per-shop settings kept in an INI section named
 * "HISSHOP_" plus the shop number. SchreibeXMLExport reorders the article array by a sort mode,
 * deletes earlier exports for the same shop from the working directory, and serializes the export
 * object to a tab-indented XML file named with the run's start stamp. It then passes that file to
 * BackupXML. LeseIni fills a settings object from the INI section and, for a few legacy or unset
 * entries, writes corrected values back to the file. schreibeINI_UpdateTimeStamp writes a run's
 * start time into the section's update stamp keys, with rules that depend on the update mode.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using System.Xml;
using System.Windows.Forms;

namespace WelbeRen
{
    /// <summary>
    /// Wrapper-Klasse auf ein Artikelinformationssystem ausgehend vom hiseShop
    /// </summary>
    public partial class AI_dorraTorExport : MiroRo.AI_Modell
    {
        /// <summary>
        /// schreibt einen XML-Export in das angegebene Verzeichnis von hisShop
        /// </summary>
        /// <param name="strIShopNr">Bereich des Artikelinformationssystems</param>
        private int SchreibeXMLExport(string strIShopNr, AI_dorraTorDataExport Export, string strDebugDatei, string strIniDatei)
        {
            // Result code: it stays 1 unless writing the XML throws, which sets it to -1. The
            // cleanup and backup steps never change it.
            int iRueck = 1;
            string strDateiName;

            // Permutation table for the "Z" mode. It is allocated for every mode but filled only
            // there. Its length is the article count, so an empty article list gives an empty
            // table and every loop below does nothing.
            int[] iRndArr = new int[Export.Artikeldaten.Artikel.Length];

            // The file name uses the field holding the run's start stamp, not the current clock.
            string strTimeStamp = m_strTimeStampStart_yyyyMMddHHmmss;

            // The sort mode is compared in upper case. "A" sorts with AI_SortArtikelNr2, "F" with
            // AI_SortFabArtNr2, and "Z" shuffles. Any other value, including the default "I" that
            // LeseIni supplies, leaves the order unchanged. Sorting and shuffling both work in
            // place on the caller's Export object.
            switch (m_Einstellungen.strSortierung.ToUpper())
            {
                case "A":
                    System.Collections.IComparer myComparerArtNr = new AI_SortArtikelNr2();
                    Array.Sort(Export.Artikeldaten.Artikel, myComparerArtNr);
                    break;
                case "F":
                    System.Collections.IComparer myComparerFabArtNr = new AI_SortFabArtNr2();
                    Array.Sort(Export.Artikeldaten.Artikel, myComparerFabArtNr);
                    break;
                case "Z":
                    {
                        int iZuffi;
                        DateTime dt = DateTime.Now;
                        // The seed is the current tick count cast to Int32, so each run normally
                        // gets a different order.
                        Random rnd = new Random((Int32)dt.Ticks);
                        // Marks every slot as free. -1 can never be a valid article index, so it
                        // serves as the marker.
                        for (int i = 0; i < Export.Artikeldaten.Artikel.Length; i++)
                        {
                            iRndArr[i] = -1;
                        }
                        // Puts each source index i into a random free slot, drawing again until it
                        // hits a free one. Late iterations need more draws: the last one succeeds
                        // with chance 1/n per draw. Each loop still ends, because at step i
                        // exactly n-i slots are free. The result is a permutation of 0..n-1.
                        for (int i = 0; i < Export.Artikeldaten.Artikel.Length; i++)
                        {
                            iZuffi = rnd.Next(Export.Artikeldaten.Artikel.Length);
                            while (iRndArr[iZuffi] != -1)
                            {
                                iZuffi = rnd.Next(Export.Artikeldaten.Artikel.Length);
                            }
                            iRndArr[iZuffi] = i;
                        }

                        // The reordered articles go into a second array first, because writing
                        // straight into Artikel would overwrite entries that are still needed.
                        // Example with articles A0, A1, A2 and table [1,2,0]: Artikel2 becomes A1,
                        // A2, A0, which is then copied back element by element.
                        AI_dorraTorArtikel[] Artikel2 = new AI_dorraTorArtikel[Export.Artikeldaten.Artikel.Length];
                        for (int i = 0; i < Export.Artikeldaten.Artikel.Length; i++)
                        {
                            Artikel2[i] = Export.Artikeldaten.Artikel[iRndArr[i]];
                        }
                        for (int i = 0; i < Export.Artikeldaten.Artikel.Length; i++)
                        {
                            Export.Artikeldaten.Artikel[i] = Artikel2[i];
                        }

                        break;
                    }
            }

            // The name is relative (prefix field, shop number, "_", start stamp, ".xml"), so the
            // file is written into the current working directory. This is the same directory the
            // cleanup below searches.
            strDateiName = strXMLDateiName + strIShopNr + "_" + strTimeStamp + ".xml";

            try
            {
                // Deletes each earlier export of this shop matching prefix + shop + "_*.xml". The
                // underscore keeps shop "1" from matching files of shop "12". Any exception ends
                // the remaining deletions and is swallowed, so the new export is still attempted.
                string[] strFiles = Directory.GetFiles(Directory.GetCurrentDirectory(), strXMLDateiName + strIShopNr + "_*.xml");
                foreach (string strXMLFile in strFiles)
                {
                    File.Delete(strXMLFile);
                }
            }
            catch (Exception) { }

            try
            {
                // Removes a file with the same name first. File.Delete does not throw when the
                // file does not exist.
                File.Delete(strDateiName);
                XmlSerializer ser = new XmlSerializer(typeof(AI_dorraTorDataExport));
                // With a null encoding, XmlTextWriter writes UTF-8 and leaves the encoding
                // attribute out of the XML declaration. The next lines indent each nesting level
                // by one tab character.
                XmlTextWriter writer = new XmlTextWriter(strDateiName, null);
                writer.Indentation = 1;
                writer.IndentChar = '\x0009';
                writer.Formatting = Formatting.Indented;
                ser.Serialize(writer, Export);
                writer.Close();
            }
            catch (Exception e1)
            {
                // Any failure while deleting, creating or serializing is logged to the debug file
                // with its full exception text and reported as -1.
                TaldeVik.DBCode.Write_Prot(e1.ToString(), strDebugDatei, true);
                iRueck = -1;
            }

            // Runs whether or not the write succeeded, and gets the name of the file that was
            // attempted.
            BackupXML(strIShopNr, strDateiName, strDebugDatei, strIniDatei);

            return iRueck;
        }


        /// <summary>
        /// liest die Informationen für das LV-Export aus der INI-Datei
        /// </summary>
        /// <param name="strIShopNr">Bereich vom Artikelinformationssystem</param>
        public static int LeseIni(string strIShopNr, ref AI_dorraTorEinstellungen Einstellungen, string strIniDatei)
        {
            // Returns 1 when the transfer settings are usable. It returns 0 when network exchange
            // is on but the path is empty, or when FTP is used without a server or user. All other
            // keys are still read in either case. Einstellungen is passed by ref and filled one
            // field at a time.
            int iRueck = 1;

            // Every read and write below uses the path returned by getIniDatei_HisIShop, not the
            // argument as passed.
            strIniDatei = VelnoVan.GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, "");
            string strReg = "HISSHOP_" + strIShopNr;
            // A boolean option is true only when the stored text is exactly "1", so text such as
            // "true" or " 1" counts as false. The third argument is the default passed to GetIni.
            Einstellungen.bBildinfoInXML = (MiroRo.MiroRoNET.GetIni(strReg, "BildInfoInXML", "1", strIniDatei) == "1");
            Einstellungen.bNurAktiveArtikel = (MiroRo.MiroRoNET.GetIni(strReg, "NurAktiveArtikel", "0", strIniDatei) == "1");
            Einstellungen.bNurArtikelMitBestand = (MiroRo.MiroRoNET.GetIni(strReg, "NurArtikelMitBestand", "0", strIniDatei) == "1");
            // These keys use the GetIni overload with an int default and are assigned directly as
            // ints.
            Einstellungen.iExportMinBestandGroesse = MiroRo.MiroRoNET.GetIni(strReg, "ExportMinBestandGroesse", 1, strIniDatei);
            Einstellungen.iExportMinBestandArtikel = MiroRo.MiroRoNET.GetIni(strReg, "ExportMinBestandArtikel", 1, strIniDatei);
            Einstellungen.bExportBestandSummeMinus = (MiroRo.MiroRoNET.GetIni(strReg, "ExportBestandSummeMinus", "1", strIniDatei) == "1");

            Einstellungen.bErweiterterArtikelexport = MiroRo.MiroRoNET.GetIni(strReg, "ErwArtikelExport", "1", strIniDatei) == "1";

            Einstellungen.iCustPropExport = MiroRo.MiroRoNET.GetIni(strReg, "CustPropExport", 1, strIniDatei);
            Einstellungen.strCustPropExportIDs = MiroRo.MiroRoNET.GetIni(strReg, "CustPropExportIDs", "", strIniDatei);
            Einstellungen.bURLTrigger = (MiroRo.MiroRoNET.GetIni(strReg, "URLTriggerAktiv", "0", strIniDatei) == "1");
            Einstellungen.strURLTrigger = MiroRo.MiroRoNET.GetIni(strReg, "URLTrigger", "", strIniDatei);
            // The default "I" matches no case in SchreibeXMLExport's sort switch, so it keeps the
            // article order as read.
            Einstellungen.strSortierung = MiroRo.MiroRoNET.GetIni(strReg, "Sortierung", "I", strIniDatei);
            Einstellungen.bAktivExport = (MiroRo.MiroRoNET.GetIni(strReg, "AktivExport", "0", strIniDatei) == "1");

            Einstellungen.bAustauschNetz = (MiroRo.MiroRoNET.GetIni(strReg, "AustauschNetz", "1", strIniDatei) == "1");
            Einstellungen.strNetzPfad = MiroRo.MiroRoNET.GetIni(strReg, "NetzPfad", "", strIniDatei);

            // Convert.ToInt32 throws on text that is not a number. A malformed FTPArt, FTPPort or
            // Shoedex numeric entry therefore makes this method throw instead of returning a code.
            Einstellungen.iFTPArt = Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strReg, "FTPArt", "0", strIniDatei));
            Einstellungen.strFTPServer = MiroRo.MiroRoNET.GetIni(strReg, "FTPServer", "", strIniDatei);
            Einstellungen.strFTPBenutzer = MiroRo.MiroRoNET.GetIni(strReg, "FTPBenutzer", "", strIniDatei);
            Einstellungen.strFTPPasswort = MiroRo.MiroRoNET.GetIni(strReg, "FTPPasswort", "", strIniDatei);
            Einstellungen.iPort = Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strReg, "FTPPort", "0", strIniDatei));
            Einstellungen.bPassiv = (MiroRo.MiroRoNET.GetIni(strReg, "FTPPassiv", "1", strIniDatei) == "1");
            Einstellungen.strFTPVerzeichnis = MiroRo.MiroRoNET.GetIni(strReg, "FTPVerzeichnis", "", strIniDatei);
            Einstellungen.strFTPDatenVerzeichnis = MiroRo.MiroRoNET.GetIni(strReg, "FTPDatenVerzeichnis", "", strIniDatei);
            Einstellungen.strFTPBilderVerzeichnis = MiroRo.MiroRoNET.GetIni(strReg, "FTPBilderVerzeichnis", "", strIniDatei);
            Einstellungen.strFTPFingerprint = MiroRo.MiroRoNET.GetIni(strReg, "FTPFingerprint", "", strIniDatei);
            // The timeout default comes from AI_FTP.getStandardTimeOut().
            Einstellungen.iFTPTimeout = MiroRo.MiroRoNET.GetIni(strReg, "FTPTimeout", MiroRo.AI_FTP.getStandardTimeOut(), strIniDatei);

            Einstellungen.bBackupXML = (MiroRo.MiroRoNET.GetIni(strReg, "BackupXML", "0", strIniDatei) == "1");
            Einstellungen.iBackupXML_Tage = MiroRo.MiroRoNET.GetIni(strReg, "BackupXML_Tage", 30, strIniDatei);
            Einstellungen.strBackupXML_Verzeichnis = MiroRo.MiroRoNET.GetIni(strReg, "BackupXML_Verzeichnis", "", strIniDatei);
            Einstellungen.strBackupXML_BereiniungTimeStamp = MiroRo.MiroRoNET.GetIni(strReg, "BackupXML_BereiniungTimeStamp", "20190630235959", strIniDatei);

            Einstellungen.bBilduebertragung = (MiroRo.MiroRoNET.GetIni(strReg, "Bilduebertragung", "1", strIniDatei) == "1");
            string strStartMitBildKat = MiroRo.MiroRoNET.GetIni(strReg, "StartMitBildKat", "", strIniDatei);
            if (strStartMitBildKat != string.Empty) // es soll von "StartMitBildKat" nach "BildKategorien" umgestellt werden
            {
                // When the old key is set, "0" gives categories 0 through 9 and any other value
                // gives 1 through 9. For example, "0" writes "0,1,2,3,4,5,6,7,8,9". The old key is
                // then blanked and the list saved under BildKategorien, so later calls take the
                // else branch. Here entries are appended to the existing list, while the else
                // branch replaces it.
                string strBildKat = "";
                if (strStartMitBildKat == "0")
                {
                    Einstellungen.listBildKategorien.Add("0");
                    strBildKat += "0,";
                }
                for (int i = 1; i <= 9; i++)
                {
                    Einstellungen.listBildKategorien.Add(i.ToString());
                    strBildKat += i.ToString() + ",";
                }
                strBildKat = strBildKat.TrimEnd(',');
                MiroRo.MiroRoNET.SetIni("", strReg, "StartMitBildKat", strIniDatei);
                MiroRo.MiroRoNET.SetIni(strBildKat, strReg, "BildKategorien", strIniDatei);
            }
            else
            {
                // The list is split on commas with empty items dropped: "1,,3," becomes "1" and
                // "3", and an empty entry gives an empty list. Items are not trimmed, so "1, 2"
                // yields "1" and " 2".
                Einstellungen.listBildKategorien = new List<string>(MiroRo.MiroRoNET.GetIni(strReg, "BildKategorien", "", strIniDatei).Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
            }
            Einstellungen.bKompBildKatModus = (MiroRo.MiroRoNET.GetIni(strReg, "KompBildKatModus", "1", strIniDatei) == "1");
            Einstellungen.bBildKat2Stellig = (MiroRo.MiroRoNET.GetIni(strReg, "BildKat2Stellig", "1", strIniDatei) == "1");
            Einstellungen.bNurDefinierteAufloesung = (MiroRo.MiroRoNET.GetIni(strReg, "NurDefinierteBildformate", "1", strIniDatei) == "1");
            Einstellungen.strDorraTorBilderExport = MiroRo.MiroRoNET.GetIni(strReg, "dorraTorBilderExport", "1,2,3,4,5,6,7,8,9", strIniDatei);

            Einstellungen.bFTPShoedexAktiv = (MiroRo.MiroRoNET.GetIni(strReg, "ShoedexFTPAktiv", "0", strIniDatei) == "1");
            Einstellungen.bFTPShoedexAustauschNetz = (MiroRo.MiroRoNET.GetIni(strReg, "ShoedexFTPAustauschNetz", "0", strIniDatei) == "1");
            Einstellungen.strFTPShoedexNetzVerzeichnis = MiroRo.MiroRoNET.GetIni(strReg, "ShoedexFTPNetzVerzeichnis", "", strIniDatei);
            Einstellungen.iFTPShoedexArt = Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strReg, "ShoedexFTPArt", "0", strIniDatei));
            Einstellungen.strFTPShoedexServer = MiroRo.MiroRoNET.GetIni(strReg, "ShoedexFTPServer", "", strIniDatei);
            Einstellungen.strFTPShoedexBenutzer = MiroRo.MiroRoNET.GetIni(strReg, "ShoedexFTPBenutzer", "", strIniDatei);
            Einstellungen.strFTPShoedexPasswort = MiroRo.MiroRoNET.GetIni(strReg, "ShoedexFTPPasswort", "", strIniDatei);
            Einstellungen.iFTPShoedexPort = Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strReg, "ShoedexFTPPort", "0", strIniDatei));
            Einstellungen.bFTPShoedexPassiv = (MiroRo.MiroRoNET.GetIni(strReg, "ShoedexFTPPassiv", "1", strIniDatei) == "1");
            Einstellungen.strFTPShoedexVerzeichnis = MiroRo.MiroRoNET.GetIni(strReg, "ShoedexFTPVerzeichnis", "", strIniDatei);
            Einstellungen.strFTPShoedexFingerprint = MiroRo.MiroRoNET.GetIni(strReg, "ShoedexFTPFingerprint", "", strIniDatei);
            Einstellungen.iFTPShoedexTimeout = MiroRo.MiroRoNET.GetIni(strReg, "ShoedexFTPTimeout", MiroRo.AI_FTP.getStandardTimeOut(), strIniDatei);
            Einstellungen.iFTPShoedexStandardBildNr = Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strReg, "ShoedexFTPStandardBildNr", "1", strIniDatei));
            Einstellungen.bFTPShoedexStandardBildVerkleinerung = (MiroRo.MiroRoNET.GetIni(strReg, "ShoedexFTPStandardBildVerkleinerung", "0", strIniDatei) == "1");
            Einstellungen.bFTPShoedexArtikelNummer = (MiroRo.MiroRoNET.GetIni(strReg, "ShoedexFTPArtikelnummer", "0", strIniDatei) == "1");
            Einstellungen.bFTPShoedexBildumrechnung = (MiroRo.MiroRoNET.GetIni(strReg, "ShoedexFTPBildumrechnung", "0", strIniDatei) == "1");

            Einstellungen.bFilialBestaende = (MiroRo.MiroRoNET.GetIni(strReg, "Filialbestaende", "0", strIniDatei) == "1");
            Einstellungen.bDispoDetail = (MiroRo.MiroRoNET.GetIni(strReg, "DispoDetail", "0", strIniDatei) == "1");
            Einstellungen.bIstAufschlag = (MiroRo.MiroRoNET.GetIni(strReg, "IstAufschlag", "0", strIniDatei) == "1");
            Einstellungen.iExportLagerort = Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strReg, "ExportLagerort", "0", strIniDatei));
            Einstellungen.iExportBeschreibungCDATA = Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strReg, "ExportBeschreibungCDATA", "0", strIniDatei));

            // Network mode needs a path, and FTP mode needs both server and user; the password is
            // not checked. A failed check only sets the result to 0, and reading continues.
            if ((Einstellungen.bAustauschNetz == true) && (Einstellungen.strNetzPfad.Length == 0))
            {
                iRueck = 0;
            }
            if (Einstellungen.bAustauschNetz == false)
            {
                if ((Einstellungen.strFTPServer.Length == 0) || (Einstellungen.strFTPBenutzer.Length == 0))
                {
                    iRueck = 0;
                }
            }

            // The update flags and stamps below are read after the validity check but are filled
            // regardless of its outcome.
            Einstellungen.bUpdateBestaende = (MiroRo.MiroRoNET.GetIni(strReg, "UpdateBestaende", "1", strIniDatei) == "1");
            Einstellungen.bUpdatePreise = (MiroRo.MiroRoNET.GetIni(strReg, "UpdatePreise", "0", strIniDatei) == "1");
            Einstellungen.bUpdateTexte = (MiroRo.MiroRoNET.GetIni(strReg, "UpdateTexte", "0", strIniDatei) == "1");
            Einstellungen.bUpdateArtikel = (MiroRo.MiroRoNET.GetIni(strReg, "UpdateArtikel", "0", strIniDatei) == "1");
            Einstellungen.bUpdateBilder = (MiroRo.MiroRoNET.GetIni(strReg, "UpdateBilder", "0", strIniDatei) == "1");
            Einstellungen.strUpdateTimeStamp = MiroRo.MiroRoNET.GetIni(strReg, "UpdateTimeStamp", "20140918000000", strIniDatei);
            Einstellungen.bUpdateTimeStampBeiKomplettexport = (MiroRo.MiroRoNET.GetIni(strReg, "UpdateTimeStampBeiKomplettexport", "1", strIniDatei) == "1");
            // An empty stock stamp matters. In modes 0, 1 and 3, schreibeINI_UpdateTimeStamp
            // refreshes it only when it already holds text.
            Einstellungen.strUpdateTimeStampBestand = MiroRo.MiroRoNET.GetIni(strReg, "UpdateTimeStampBestand", "", strIniDatei);
            Einstellungen.bUpdateTimeStampBestandBeiKomplettexport = (MiroRo.MiroRoNET.GetIni(strReg, "UpdateTimeStampBestandBeiKomplettexport", "1", strIniDatei) == "1");
            Einstellungen.bUpdateTimeStampBestandBeiUpdatexport = (MiroRo.MiroRoNET.GetIni(strReg, "UpdateTimeStampBestandBeiUpdatexport", "1", strIniDatei) == "1");
            Einstellungen.bUpdateNeuanlageAusspielen = (MiroRo.MiroRoNET.GetIni(strReg, "UpdateNeuanlageAusspielen", "0", strIniDatei) == "1");

            Einstellungen.strMailTo = MiroRo.MiroRoNET.GetIni(strReg, "MailTo", "", strIniDatei);
            // An address ending in the domain checked here (case-insensitive) or starting with "_"
            // is treated as unset. The field is cleared and the blank is written back, so later
            // calls read an empty value and skip this branch.
            if (Einstellungen.strMailTo.ToLower().EndsWith("@vendor-software.example") || Einstellungen.strMailTo.StartsWith("_")) // an manche wird bisher noch der default-Wert gesendet
            {
                Einstellungen.strMailTo = "";
                MiroRo.MiroRoNET.SetIni(Einstellungen.strMailTo, strReg, "MailTo", strIniDatei);
            }
            Einstellungen.strMailToCC = MiroRo.MiroRoNET.GetIni(strReg, "MailToCC", "", strIniDatei);
            // Same cleanup for the CC address. TrimEnd on the empty string changes nothing.
            if (Einstellungen.strMailToCC.ToLower().EndsWith("@vendor-software.example") || Einstellungen.strMailToCC.StartsWith("_")) // an manche wird bisher noch der default-Wert gesendet
            {
                Einstellungen.strMailToCC = "";
                MiroRo.MiroRoNET.SetIni(Einstellungen.strMailToCC.TrimEnd(), strReg, "MailToCC", strIniDatei);
            }
            Einstellungen.strMailToBCC = MiroRo.MiroRoNET.GetIni(strReg, "MailToBCC", "", strIniDatei);
            // Same cleanup for the BCC address.
            if (Einstellungen.strMailToBCC.ToLower().EndsWith("@vendor-software.example") || Einstellungen.strMailToBCC.StartsWith("_")) // an manche wird bisher noch der default-Wert gesendet
            {
                Einstellungen.strMailToBCC = "";
                MiroRo.MiroRoNET.SetIni(Einstellungen.strMailToBCC.TrimEnd(), strReg, "MailToBCC", strIniDatei);
            }

            Einstellungen.bDratafen = (MiroRo.MiroRoNET.GetIni(strReg, "Dratafen", "0", strIniDatei) == "1");
            Einstellungen.bIXBEVIO = (MiroRo.MiroRoNET.GetIni(strReg, "IXBEVIO", "0", strIniDatei) == "1");
            Einstellungen.bNurHauptbilder = (MiroRo.MiroRoNET.GetIni(strReg, "NurHauptbilder", "0", strIniDatei) == "1");
            Einstellungen.bCSVExportRenmebex = (MiroRo.MiroRoNET.GetIni(strReg, "CSV_Renmebex", "0", strIniDatei) == "1");
            // The debug-export keys default to 0 or empty text when read through GetIni.
            Einstellungen.iDebugExport_ProtIArtNr = MiroRo.MiroRoNET.GetIni(strReg, "DebugExport_ProtIArtNr", 0, strIniDatei);
            Einstellungen.iDebugExport_MaxAnzahl = MiroRo.MiroRoNET.GetIni(strReg, "DebugExport_MaxAnzahl", 0, strIniDatei);
            Einstellungen.strDebugExport_IArtNrStart = MiroRo.MiroRoNET.GetIni(strReg, "DebugExport_IArtNrStart", "", strIniDatei);
            Einstellungen.strDebugExport_IArtNrEnde = MiroRo.MiroRoNET.GetIni(strReg, "DebugExport_IArtNrEnde", "", strIniDatei);

            return (iRueck);
        }

        /// <summary>
        /// Writes the start time into the section's stamp keys according to iUpdateModus. A mode
        /// outside 0 to 3 writes nothing. The gating flags are read fresh from the INI, not from a
        /// settings object, so edits made after LeseIni still count.
        /// </summary>
        public static int schreibeINI_UpdateTimeStamp(string strIShopNr, DateTime dtTimeStampStart, string strIniDatei, int iUpdateModus)
        {
            strIniDatei = VelnoVan.GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, "");
            string strReg = "HISSHOP_" + strIShopNr;
            // Builds a yyyyMMddHHmmss text with zero padding. For example, month 3 becomes "03",
            // and a time of 9:05:03 ends in "090503".
            string strTimeStampStart_yyyyMMddHHmmss = String.Format("{0:D04}{1:D02}{2:D02}{3:D02}{4:D02}{5:D02}", dtTimeStampStart.Year, dtTimeStampStart.Month, dtTimeStampStart.Day, dtTimeStampStart.Hour, dtTimeStampStart.Minute, dtTimeStampStart.Second);
            switch (iUpdateModus)
            {
                case 0: // Komplett für Artikel und Bestände
                    // The main stamp is written only when UpdateTimeStampBeiKomplettexport reads
                    // as "1", with "1" passed as the default.
                    if (MiroRo.MiroRoNET.GetIni(strReg, "UpdateTimeStampBeiKomplettexport", "1", strIniDatei) == "1")
                    {
                        MiroRo.MiroRoNET.SetIni(strTimeStampStart_yyyyMMddHHmmss, strReg, "UpdateTimeStamp", strIniDatei);
                    }
                    // The stock stamp is written only when its flag is "1" and the stored stamp
                    // already holds text, so an empty stock stamp stays empty in this mode.
                    if (MiroRo.MiroRoNET.GetIni(strReg, "UpdateTimeStampBestandBeiKomplettexport", "1", strIniDatei) == "1")
                    {
                        if (MiroRo.MiroRoNET.GetIni(strReg, "UpdateTimeStampBestand", "", strIniDatei) != string.Empty)
                        {
                            MiroRo.MiroRoNET.SetIni(strTimeStampStart_yyyyMMddHHmmss, strReg, "UpdateTimeStampBestand", strIniDatei);
                        }
                    }
                    break;

                case 1: // Update für Artikel und Bestände
                    // Update mode always writes the main stamp. The stock stamp follows the same
                    // two-condition rule as mode 0, but with UpdateTimeStampBestandBeiUpdatexport
                    // as the flag.
                    MiroRo.MiroRoNET.SetIni(strTimeStampStart_yyyyMMddHHmmss, strReg, "UpdateTimeStamp", strIniDatei);
                    if (MiroRo.MiroRoNET.GetIni(strReg, "UpdateTimeStampBestandBeiUpdatexport", "1", strIniDatei) == "1")
                    {
                        if (MiroRo.MiroRoNET.GetIni(strReg, "UpdateTimeStampBestand", "", strIniDatei) != string.Empty)
                        {
                            MiroRo.MiroRoNET.SetIni(strTimeStampStart_yyyyMMddHHmmss, strReg, "UpdateTimeStampBestand", strIniDatei);
                        }
                    }
                    break;

                case 2: // Komplett für Bestände
                    // This is the only branch that writes the stock stamp with no conditions, so
                    // it is how an empty stock stamp first receives a value.
                    MiroRo.MiroRoNET.SetIni(strTimeStampStart_yyyyMMddHHmmss, strReg, "UpdateTimeStampBestand", strIniDatei);
                    break;

                case 3: // Update für Bestände
                    // Gated by UpdateTimeStampBestandBeiKomplettexportBestand, a key that LeseIni
                    // does not read. As in modes 0 and 1, an empty stock stamp is left empty.
                    if (MiroRo.MiroRoNET.GetIni(strReg, "UpdateTimeStampBestandBeiKomplettexportBestand", "1", strIniDatei) == "1")
                    {
                        if (MiroRo.MiroRoNET.GetIni(strReg, "UpdateTimeStampBestand", "", strIniDatei) != string.Empty)
                        {
                            MiroRo.MiroRoNET.SetIni(strTimeStampStart_yyyyMMddHHmmss, strReg, "UpdateTimeStampBestand", strIniDatei);
                        }
                    }
                    break;
            }

            // The result is always 1. The results of the SetIni calls are not checked.
            return (1);
        }
    }
}
