/*
 * Loads every export setting for one shop from the INI section "HISSHOP_" plus the shop number
 * into the settings object the caller passes in. Before reading, it works out the debug and INI
 * file paths. Most entries are flags that count as true only for "1", integers, or raw strings,
 * and each has its own default for a missing key. The FTP targets go into an array sized by
 * FTPAnzahl, and later targets fall back on the first target's transfer flags. A legacy key,
 * StartMitBildKat, is migrated by writing back into the same file. The result is 1, or 0 when the
 * transfer settings are incomplete, but every key is read either way.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data.OleDb;
using System.Runtime.InteropServices;


using MiroRo;
using MiroRo.Misc;
using TaldeVik;
using System.Net.Mail;

namespace VelnoVan
{
    public partial class AI_IShopExport : AI_Modell
    {
        /// <summary>
        /// Fills the fields of Einstellungen directly and returns a status code. strDebugDatei and
        /// strIniDatei are plain value parameters, so the paths resolved below stay local to this
        /// call. Only the settings object and the INI writes of the StartMitBildKat migration are
        /// seen by the caller.
        /// </summary>
        public static int LeseIni(string strIShopNr, ref AI_IShopEinstellungen Einstellungen, string strDebugDatei, string strIniDatei)
        {
            // Starts as success. Only the two validation checks after the transfer settings can
            // set it to 0, and no path returns early, so the whole settings object is filled even
            // when the result is 0.
            int iRet = 1;

            // Only an exactly empty name triggers the fallback derived from the shop number. A
            // null name is not equal to string.Empty, so it is handed on unchanged.
            if (strDebugDatei == string.Empty)
            {
                strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);
            }
            // The resolved path replaces the parameter, and every GetIni and SetIni call below
            // uses it. For example, shop number "3" gives the section "HISSHOP_3".
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);
            string strSektionIShop = "HISSHOP_" + strIShopNr;
            
            // Flags are true only for the exact text "1". Values such as "true", "yes" or " 1"
            // give false. A default of "1" means that a missing key turns the option on.
            Einstellungen.bBildinfoInXML = (MiroRoNET.GetIni(strSektionIShop, "BildInfoInXML", "1", strIniDatei) == "1");

            Einstellungen.bNurAktiveArtikel = (MiroRoNET.GetIni(strSektionIShop, "NurAktiveArtikel", "0", strIniDatei) == "1");
            Einstellungen.bNurArtikelMitBestand = (MiroRoNET.GetIni(strSektionIShop, "NurArtikelMitBestand", "0", strIniDatei) == "1");
            // The integer overload of GetIni takes an int default, so no Convert call is needed
            // here. The keys read through Convert.ToInt32 instead depend on the stored text being
            // numeric.
            Einstellungen.iExportMinBestandGroesse = MiroRoNET.GetIni(strSektionIShop, "ExportMinBestandGroesse", 1, strIniDatei);
            Einstellungen.iExportMinBestandArtikel = MiroRoNET.GetIni(strSektionIShop, "ExportMinBestandArtikel", 1, strIniDatei);
            Einstellungen.bExportBestandSummeMinus = (MiroRoNET.GetIni(strSektionIShop, "ExportBestandSummeMinus", "1", strIniDatei) == "1");
            Einstellungen.bVorhandeneDispoBeruecksichtigen = (MiroRoNET.GetIni(strSektionIShop, "VorhandeneDispoBeruecksichtigen", "0", strIniDatei) == "1");
            Einstellungen.bFilialBestaende = (MiroRoNET.GetIni(strSektionIShop, "Filialbestaende", "0", strIniDatei) == "1");
            Einstellungen.bNurFilialenMitBestand = (MiroRoNET.GetIni(strSektionIShop, "NurFilialenMitBestand", "0", strIniDatei) == "1");
            Einstellungen.bDispoDetail = (MiroRoNET.GetIni(strSektionIShop, "DispoDetail", "0", strIniDatei) == "1");
            // Convert.ToInt32 on a string throws FormatException for text that is not an integer.
            // Such an exception leaves LeseIni with the settings only partly filled.
            Einstellungen.iDispoMaxTage = Convert.ToInt32(MiroRoNET.GetIni(strSektionIShop, "DispoMaxTage", "0", strIniDatei));

            Einstellungen.bAktivExport = (MiroRoNET.GetIni(strSektionIShop, "AktivExport", "0", strIniDatei) == "1");

            // Defaults to on, so a shop with no AustauschNetz key uses the network path. It also
            // picks which of the two validation checks near the end applies.
            Einstellungen.bAustauschNetz = (MiroRoNET.GetIni(strSektionIShop, "AustauschNetz", "1", strIniDatei) == "1");
            Einstellungen.strNetzPfad = MiroRoNET.GetIni(strSektionIShop, "NetzPfad", "", strIniDatei);

            // Sets the number of FTP targets; a missing key gives one. When network exchange is
            // off, the validation below reads element 0, so that path needs a count of at least 1.
            Einstellungen.iFTPAnzahl = Convert.ToInt32(MiroRoNET.GetIni(strSektionIShop, "FTPAnzahl", "1", strIniDatei));

            // Each call builds a new array, replacing any targets the settings object held before.
            Einstellungen.voEinstellungenFTP = new AI_IShopEinstellungen_FTP[Einstellungen.iFTPAnzahl];
            for (int i = 0; i < Einstellungen.iFTPAnzahl; i++)
            {
                Einstellungen.voEinstellungenFTP[i] = new AI_IShopEinstellungen_FTP();

                // The first target reads the bare key names, and later targets add a one-based
                // suffix. With i=1 the key is "FTPServer_2", and with i=2 it is "FTPServer_3".
                string strSuffix = i > 0 ? string.Format("_{0}", i + 1) : "";

                Einstellungen.voEinstellungenFTP[i].iFTPArt = Convert.ToInt32(MiroRoNET.GetIni(strSektionIShop, "FTPArt" + strSuffix, "0", strIniDatei));
                Einstellungen.voEinstellungenFTP[i].strFTPServer = MiroRoNET.GetIni(strSektionIShop, "FTPServer" + strSuffix, "", strIniDatei);
                Einstellungen.voEinstellungenFTP[i].strFTPBenutzer = MiroRoNET.GetIni(strSektionIShop, "FTPBenutzer" + strSuffix, "", strIniDatei);
                Einstellungen.voEinstellungenFTP[i].strFTPPasswort = MiroRoNET.GetIni(strSektionIShop, "FTPPasswort" + strSuffix, "", strIniDatei);
                Einstellungen.voEinstellungenFTP[i].iFTPPort = Convert.ToInt32(MiroRoNET.GetIni(strSektionIShop, "FTPPort" + strSuffix, "0", strIniDatei));
                Einstellungen.voEinstellungenFTP[i].bFTPPassiv = MiroRoNET.GetIni(strSektionIShop, "FTPPassiv" + strSuffix, "1", strIniDatei) == "1";
                Einstellungen.voEinstellungenFTP[i].strFTPVerzeichnis = MiroRoNET.GetIni(strSektionIShop, "FTPVerzeichnis" + strSuffix, "", strIniDatei);
                Einstellungen.voEinstellungenFTP[i].strFTPDatenVerzeichnis = MiroRoNET.GetIni(strSektionIShop, "FTPDatenVerzeichnis" + strSuffix, "", strIniDatei);
                Einstellungen.voEinstellungenFTP[i].strFTPBilderVerzeichnis = MiroRoNET.GetIni(strSektionIShop, "FTPBilderVerzeichnis" + strSuffix, "", strIniDatei 
);
                Einstellungen.voEinstellungenFTP[i].strFTPFingerprint = MiroRoNET.GetIni(strSektionIShop, "FTPFingerprint" + strSuffix, "", strIniDatei);
                // A missing timeout falls back on the standard value that
                // AI_FTP.getStandardTimeOut returns.
                Einstellungen.voEinstellungenFTP[i].iFTPTimeout = MiroRoNET.GetIni(strSektionIShop, "FTPTimeout" + strSuffix, AI_FTP.getStandardTimeOut(), strIniDatei);
                
                // The first target's transfer flags default to "1" each. Later targets use the
                // first target's results as their defaults, which works because element 0 is
                // always filled in the first pass of the loop.
                if (i == 0)
                {
                    Einstellungen.voEinstellungenFTP[i].bFTPKomplettExport = (MiroRoNET.GetIni(strSektionIShop, "FTPKomplettExport" + strSuffix, "1", strIniDatei) == "1");
                    Einstellungen.voEinstellungenFTP[i].bFTPUpdateExport = (MiroRoNET.GetIni(strSektionIShop, "FTPUpdateExport" + strSuffix, "1", strIniDatei) == "1");
                    Einstellungen.voEinstellungenFTP[i].bFTPUpdateBestandExport = (MiroRoNET.GetIni(strSektionIShop, "FTPUpdateBestandExport" + strSuffix, "1", strIniDatei) == "1");
                    Einstellungen.voEinstellungenFTP[i].bFTPKomplettBestandExport = (MiroRoNET.GetIni(strSektionIShop, "FTPKomplettBestandExport" + strSuffix, "1", strIniDatei) == "1");
                    // For the first target the picture flag comes from the key "Bilduebertragung",
                    // the same key the shop-wide bBilduebertragung reads further down. Later
                    // targets read "FTPBilduebertragung" with a suffix instead.
                    Einstellungen.voEinstellungenFTP[i].bFTPBilduebertragung = (MiroRoNET.GetIni(strSektionIShop, "Bilduebertragung", "1", strIniDatei) == "1");
                    Einstellungen.voEinstellungenFTP[i].bFTPRenameFile = (MiroRoNET.GetIni(strSektionIShop, "FTPRenameFile", "1", strIniDatei) == "1");
                    Einstellungen.voEinstellungenFTP[i].bFTPCheckUpload = (MiroRoNET.GetIni(strSektionIShop, "FTPCheckUpload", "1", strIniDatei) == "1");
                }
                else
                {
                    // A missing suffixed key inherits the first target's resolved value. For
                    // example, with FTPKomplettExport=0 and no FTPKomplettExport_2, target 2 is
                    // also false, while FTPKomplettExport_2=1 switches it on for target 2 alone.
                    Einstellungen.voEinstellungenFTP[i].bFTPKomplettExport = (MiroRoNET.GetIni(strSektionIShop, "FTPKomplettExport" + strSuffix, Einstellungen.voEinstellungenFTP[0].bFTPKomplettExport ? "1" : "0", strIniDatei) == "1");
                    Einstellungen.voEinstellungenFTP[i].bFTPUpdateExport = (MiroRoNET.GetIni(strSektionIShop, "FTPUpdateExport" + strSuffix, Einstellungen.voEinstellungenFTP[0].bFTPUpdateExport ? "1" : "0", strIniDatei) == "1");
                    Einstellungen.voEinstellungenFTP[i].bFTPUpdateBestandExport = (MiroRoNET.GetIni(strSektionIShop, "FTPUpdateBestandExport" + strSuffix, Einstellungen.voEinstellungenFTP[0].bFTPUpdateBestandExport ? "1" : "0", strIniDatei) == "1");
                    Einstellungen.voEinstellungenFTP[i].bFTPKomplettBestandExport = (MiroRoNET.GetIni(strSektionIShop, "FTPKomplettBestandExport" + strSuffix, Einstellungen.voEinstellungenFTP[0].bFTPKomplettBestandExport ? "1" : "0", strIniDatei) == "1");
                    Einstellungen.voEinstellungenFTP[i].bFTPBilduebertragung = (MiroRoNET.GetIni(strSektionIShop, "FTPBilduebertragung" + strSuffix, Einstellungen.voEinstellungenFTP[0].bFTPBilduebertragung ? "1" : "0", strIniDatei) == "1");
                    Einstellungen.voEinstellungenFTP[i].bFTPRenameFile = (MiroRoNET.GetIni(strSektionIShop, "FTPRenameFile" + strSuffix, Einstellungen.voEinstellungenFTP[0].bFTPRenameFile ? "1" : "0", strIniDatei) == "1");
                    Einstellungen.voEinstellungenFTP[i].bFTPCheckUpload = (MiroRoNET.GetIni(strSektionIShop, "FTPCheckUpload" + strSuffix, Einstellungen.voEinstellungenFTP[0].bFTPCheckUpload ? "1" : "0", strIniDatei) == "1");
                }
            }

            Einstellungen.bZipXML = (MiroRoNET.GetIni(strSektionIShop, "ZIP_XML", "0", strIniDatei) == "1");

            Einstellungen.bBackupXML = (MiroRoNET.GetIni(strSektionIShop, "BackupXML", "0", strIniDatei) == "1");
            // The backup retention defaults to 30 through the integer overload.
            Einstellungen.iBackupXML_Tage = MiroRoNET.GetIni(strSektionIShop, "BackupXML_Tage", 30, strIniDatei);
            Einstellungen.strBackupXML_Verzeichnis = MiroRoNET.GetIni(strSektionIShop, "BackupXML_Verzeichnis", "", strIniDatei);
            // The cleanup timestamp is kept as raw text with a fixed default. It is not parsed or
            // checked here.
            Einstellungen.strBackupXML_BereiniungTimeStamp = MiroRoNET.GetIni(strSektionIShop, "BackupXML_BereiniungTimeStamp", "20190630235959", strIniDatei);

            Einstellungen.bErweiterterArtikelexport = (MiroRoNET.GetIni(strSektionIShop, "ErwArtikelExport", "1", strIniDatei) == "1");
            Einstellungen.bShopGroessenExport = (MiroRoNET.GetIni(strSektionIShop, "ShopGroessenExport", "0", strIniDatei) == "1");

            Einstellungen.bOberKatExport = (MiroRoNET.GetIni(strSektionIShop, "OberKatNrExport", "0", strIniDatei) == "1");
            Einstellungen.bBarcodeExport = (MiroRoNET.GetIni(strSektionIShop, "BarcodeExport", "0", strIniDatei) == "1");
            Einstellungen.bHerkunfslandExport = (MiroRoNET.GetIni(strSektionIShop, "HerkunfslandExport", "0", strIniDatei) == "1");
            Einstellungen.bZolltarifExport = (MiroRoNET.GetIni(strSektionIShop, "ZolltarifExport", "0", strIniDatei) == "1");
            Einstellungen.bAltPreisPAngVExport = (MiroRoNET.GetIni(strSektionIShop, "AltPreisPAngVExport", "0", strIniDatei) == "1");
            Einstellungen.bErsatzArtikelExport = (MiroRoNET.GetIni(strSektionIShop, "ErsatzArtikelExport", "0", strIniDatei) == "1");
            Einstellungen.bHerstellerInfosExport = (MiroRoNET.GetIni(strSektionIShop, "HerstellerInfosExport", "1", strIniDatei) == "1");

            Einstellungen.bGewichtExport = (MiroRoNET.GetIni(strSektionIShop, "GewichtExport", "0", strIniDatei) == "1");
            // CustPropExport is a numeric mode that defaults to 1. The list of IDs on the next
            // line is stored as unsplit text.
            Einstellungen.iCustPropExport = MiroRoNET.GetIni(strSektionIShop, "CustPropExport", 1, strIniDatei);
            Einstellungen.strCustPropExportIDs = MiroRoNET.GetIni(strSektionIShop, "CustPropExportIDs", "", strIniDatei);

            Einstellungen.bURLTrigger = (MiroRoNET.GetIni(strSektionIShop, "URLTriggerAktiv", "0", strIniDatei) == "1");
            Einstellungen.strURLTrigger = MiroRoNET.GetIni(strSektionIShop, "URLTrigger", "", strIniDatei);

            // The sort setting is stored as text with the default "I". No check against allowed
            // values happens here.
            Einstellungen.strSortierung = MiroRoNET.GetIni(strSektionIShop, "Sortierung", "I", strIniDatei);

            // Reads the same "Bilduebertragung" key as the first FTP target, so both flags always
            // end up with the same value.
            Einstellungen.bBilduebertragung = (MiroRoNET.GetIni(strSektionIShop, "Bilduebertragung", "1", strIniDatei) == "1");

            // StartMitBildKat is a one-time migration key. A missing or empty value means the
            // category list is taken from BildKategorien, which is split at commas with empty
            // entries dropped.
            string strBildKatAktiv = MiroRoNET.GetIni(strSektionIShop, "StartMitBildKat", "", strIniDatei);
            // Any non-empty value triggers the migration, not just "0" or "1".
            if (strBildKatAktiv != string.Empty)
            {
                string strBildKategorien = "";
                // Only the exact value "0" adds category "0" in front. Any other non-empty value,
                // such as "1" or "x", starts the list at 1.
                if (strBildKatAktiv == "0") 
                {
                    // Appends to the list the settings object already holds, while the else branch
                    // replaces the list with a new one.
                    Einstellungen.listBildKategorien.Add("0");
                    strBildKategorien += "0,";
                }
                // Adds the categories 1 to 9. With "0" the text becomes "0,1,2,3,4,5,6,7,8,9", and
                // with any other value it becomes "1,2,3,4,5,6,7,8,9".
                for (int i = 1; i <= 9; i++)
                {
                    Einstellungen.listBildKategorien.Add(i.ToString());
                    strBildKategorien += i.ToString() + ",";
                }
                // Removes the trailing comma that the loop leaves after the last number.
                strBildKategorien = strBildKategorien.TrimEnd(new char[]{','});

                // SetIni takes the value first, then section, key and file, unlike GetIni.
                // Blanking StartMitBildKat makes the next run take the BildKategorien branch and
                // read back the list written here.
                MiroRoNET.SetIni("", strSektionIShop, "StartMitBildKat", strIniDatei);
                MiroRoNET.SetIni(strBildKategorien, strSektionIShop, "BildKategorien", strIniDatei);
            }
            else
                Einstellungen.listBildKategorien = new List<string>(MiroRoNET.GetIni(strSektionIShop, "BildKategorien", "", strIniDatei).Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries));

            // These picture options default to on, so an old section without these keys keeps the
            // on behaviour.
            Einstellungen.bKompBildKatModus = (MiroRoNET.GetIni(strSektionIShop, "KompBildKatModus", "1", strIniDatei) == "1");
            Einstellungen.bBildKat2Stellig = (MiroRoNET.GetIni(strSektionIShop, "BildKat2Stellig", "1", strIniDatei) == "1"); // 31.10.13 Wert 1 war immer voreingestellt
            Einstellungen.bNurDefinierteAufloesung = (MiroRoNET.GetIni(strSektionIShop, "NurDefinierteBildformate", "1", strIniDatei) == "1");

            // Defaults to off; stored as a flag only, with no reset carried out while reading.
            Einstellungen.bResetBildExport = (MiroRoNET.GetIni(strSektionIShop, "ResetBildExport", "0", strIniDatei) == "1");

            // A second, separate FTP setup with its own ShoedexFTP keys. It does not belong to the
            // FTPAnzahl array and is not covered by the validation further down.
            Einstellungen.bFTPShoedexAktiv = (MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPAktiv", "0", strIniDatei) == "1");
            Einstellungen.bFTPShoedexAustauschNetz = (MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPAustauschNetz", "0", strIniDatei) == "1");
            Einstellungen.strFTPShoedexNetzVerzeichnis = MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPNetzVerzeichnis", "", strIniDatei);
            Einstellungen.iFTPShoedexArt = Convert.ToInt32(MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPArt", "0", strIniDatei));
            Einstellungen.strFTPShoedexServer = MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPServer", "", strIniDatei);
            Einstellungen.strFTPShoedexBenutzer = MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPBenutzer", "", strIniDatei);
            Einstellungen.strFTPShoedexPasswort = MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPPasswort", "", strIniDatei);
            // Port and type are parsed with Convert.ToInt32, so non-numeric text in these keys
            // throws, as with the main FTP targets.
            Einstellungen.iFTPShoedexPort = Convert.ToInt32(MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPPort", "0", strIniDatei));
            Einstellungen.bFTPShoedexPassiv = MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPPassiv", "1", strIniDatei) == "1";
            Einstellungen.strFTPShoedexVerzeichnis = MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPVerzeichnis", "", strIniDatei);
            Einstellungen.strFTPShoedexFingerprint = MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPFingerprint", "", strIniDatei);
            // Uses the same standard timeout fallback as the main FTP targets.
            Einstellungen.iFTPShoedexTimeout = MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPTimeout", AI_FTP.getStandardTimeOut(), strIniDatei);
            // The standard picture number defaults to 1 and is parsed from text.
            Einstellungen.iFTPShoedexStandardBildNr = Convert.ToInt32(MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPStandardBildNr", "1", strIniDatei));
            Einstellungen.bFTPShoedexStandardBildVerkleinerung = (MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPStandardBildVerkleinerung", "0", strIniDatei) == "1");
            Einstellungen.bFTPShoedexArtikelNummer = (MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPArtikelnummer", "0", strIniDatei) == "1");
            Einstellungen.bFTPShoedexBildumrechnung = (MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPBildumrechnung", "0", strIniDatei) == "1");
            // The category length is read through the integer overload with a default of 1.
            Einstellungen.iFTPShoedexLaengeBildKatategorie = MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPLaengeBildKatategorie", 1, strIniDatei);
            Einstellungen.bFTPShoedexStandardBildUeberspringen = (MiroRoNET.GetIni(strSektionIShop, "ShoedexFTPStandardBildUeberspringen", "0", strIniDatei) == "1");

            Einstellungen.bIstAufschlag = (MiroRoNET.GetIni(strSektionIShop, "IstAufschlag", "0", strIniDatei) == "1");

            // Branch stock blocking: the mode defaults to 0, the day count to 28, and the branch
            // list is kept as raw text.
            Einstellungen.iBlockFilialbestand = Convert.ToInt32(MiroRoNET.GetIni(strSektionIShop, "BlockFilialbestand", "0", strIniDatei));
            Einstellungen.iBlockFilialbestand_AnzahlTage = Convert.ToInt32(MiroRoNET.GetIni(strSektionIShop, "BlockFilialbestand_AnzahlTage", "28", strIniDatei));
            Einstellungen.iBlockFilialbestand_ModusFilialen = Convert.ToInt32(MiroRoNET.GetIni(strSektionIShop, "BlockFilialbestand_ModusFilialen", "0", strIniDatei));
            Einstellungen.strBlockFilialbestand_Filialen = MiroRoNET.GetIni(strSektionIShop, "BlockFilialbestand_Filialen", "", strIniDatei);
  
            // The sales export defaults to mode 0 and a period of 14 days. The branch list is
            // stored unsplit, as for the blocking settings above.
            Einstellungen.iExportVerkauf = Convert.ToInt32(MiroRoNET.GetIni(strSektionIShop, "ExportVerkauf", "0", strIniDatei));
            Einstellungen.iExportVerkauf_AnzahlTage = Convert.ToInt32(MiroRoNET.GetIni(strSektionIShop, "ExportVerkauf_AnzahlTage", "14", strIniDatei));
            Einstellungen.bExportVerkauf_VerkaufRuecknahmeGetrennt = MiroRoNET.GetIni(strSektionIShop, "ExportVerkauf_VerkaufRuecknahmeGetrennt", "0", strIniDatei) == "1";
            Einstellungen.iExportVerkauf_ModusFilialen = Convert.ToInt32(MiroRoNET.GetIni(strSektionIShop, "ExportVerkauf_ModusFilialen", "0", strIniDatei));
            Einstellungen.strExportVerkauf_Filialen = MiroRoNET.GetIni(strSektionIShop, "ExportVerkauf_Filialen", "", strIniDatei);

            // Numeric mode for exporting purchase prices, parsed from text with a default of 0.
            Einstellungen.iExportEKPreis = Convert.ToInt32(MiroRoNET.GetIni(strSektionIShop, "ExportEKPreis", "0", strIniDatei));

            Einstellungen.iExportLagerort = Convert.ToInt32(MiroRoNET.GetIni(strSektionIShop, "ExportLagerort", "0", strIniDatei));

            Einstellungen.iExportBeschreibungCDATA = Convert.ToInt32(MiroRoNET.GetIni(strSektionIShop, "ExportBeschreibungCDATA", "0", strIniDatei)); // 27.02.19

            // With network exchange on, an empty path marks the result as failed. This check does
            // not look at the FTP settings.
            if (Einstellungen.bAustauschNetz && Einstellungen.strNetzPfad.Length == 0)
                iRet = 0; // Error: Keine Netz-Einstellungen
            // With network exchange off, the first FTP target needs both a server and a user name.
            // Neither the password nor any further targets are checked. For example,
            // AustauschNetz=0 with FTPServer set but no FTPBenutzer gives 0.
            if (!Einstellungen.bAustauschNetz)
            {
                if (Einstellungen.voEinstellungenFTP[0].strFTPServer.Length == 0 ||
                    Einstellungen.voEinstellungenFTP[0].strFTPBenutzer.Length == 0)
                    iRet = 0; // Error: Keine FTP-Einstellungen
            }

            // Of the update flags, only UpdateBestaende defaults to on; the others default to off.
            Einstellungen.bUpdateNeuanlageAusspielen = (MiroRoNET.GetIni(strSektionIShop, "UpdateNeuanlageAusspielen", "0", strIniDatei) == "1");
            Einstellungen.bUpdateBestaende = (MiroRoNET.GetIni(strSektionIShop, "UpdateBestaende", "1", strIniDatei) == "1");
            Einstellungen.bUpdatePreise = (MiroRoNET.GetIni(strSektionIShop, "UpdatePreise", "0", strIniDatei) == "1");
            Einstellungen.bUpdateTexte = (MiroRoNET.GetIni(strSektionIShop, "UpdateTexte", "0", strIniDatei) == "1");
            Einstellungen.bUpdateArtikel = (MiroRoNET.GetIni(strSektionIShop, "UpdateArtikel", "0", strIniDatei) == "1");
            Einstellungen.bUpdateBilder = (MiroRoNET.GetIni(strSektionIShop, "UpdateBilder", "0", strIniDatei) == "1");

            Einstellungen.bUpdateBestand_ExportHersteller = (MiroRoNET.GetIni(strSektionIShop, "UpdateBestand_ExportHersteller", "0", strIniDatei) == "1");
            Einstellungen.bUpdateBestand_LastExportLeerAusspielen = (MiroRoNET.GetIni(strSektionIShop, "UpdateBestand_LastExportLeerAusspielen", "0", strIniDatei) == "1");

            Einstellungen.bUpdateShopwareModus = (MiroRoNET.GetIni(strSektionIShop, "UpdateShopwareModus", "0", strIniDatei) == "1");
            // Numeric companion to the flag above; defaults to 0 through the integer overload.
            Einstellungen.iUpdateShopwareAnzahlAlt = MiroRoNET.GetIni(strSektionIShop, "UpdateShopwareAnzahlAlt", 0, strIniDatei);

            // The e-mail settings are handed to LeseIni_ErfolgFehlerEMail, with the target fields
            // passed by ref so it can write into the settings object. It gets the resolved INI and
            // debug paths from above, not the caller's original arguments.
            LeseIni_ErfolgFehlerEMail(strIShopNr, strDebugDatei, strIniDatei,
                                        ref Einstellungen.iErfolgEMailSenden,
                                        ref Einstellungen.iFehlerEMailSenden,
                                        ref Einstellungen.strErfolgEMailEmpfaenger,
                                        ref Einstellungen.strErfolgEMailKopie,
                                        ref Einstellungen.strErfolgEMailAbsender,
                                        ref Einstellungen.strErfolgEMailSMTPServer,
                                        ref Einstellungen.strErfolgEMailAnmeldename,
                                        ref Einstellungen.strErfolgEMailPasswort,
                                        ref Einstellungen.iErfolgEMailSMTPPort,
                                        ref Einstellungen.bErfolgEMailSMTPSSL);

            // Export variant switches, each off by default and true only for "1".
            Einstellungen.bDratafen = (MiroRoNET.GetIni(strSektionIShop, "Dratafen", "0", strIniDatei) == "1");
            Einstellungen.bIXBEVIO = (MiroRoNET.GetIni(strSektionIShop, "IXBEVIO", "0", strIniDatei) == "1");
            Einstellungen.bNurHauptbilder = (MiroRoNET.GetIni(strSektionIShop, "NurHauptbilder", "0", strIniDatei) == "1");

            // Each CSV format has its own switch. The general CSV export on a later line is a
            // numeric mode with its own configuration file name instead.
            Einstellungen.bCSVExportRenmebex = (MiroRoNET.GetIni(strSektionIShop, "CSV_Renmebex", "0", strIniDatei) == "1");
            Einstellungen.bCSVMifitto = (MiroRoNET.GetIni(strSektionIShop, "MIFITTO_CSV", "0", strIniDatei) == "1");
            Einstellungen.bSabuCSV = (MiroRoNET.GetIni(strSektionIShop, "SABU_CSV", "0", strIniDatei) == "1");
            Einstellungen.bSabuVK2Bezug = (MiroRoNET.GetIni(strSektionIShop, "SABU_VK2BEZUG", "0", strIniDatei) == "1");
            Einstellungen.iCSVExportAllgemein = MiroRoNET.GetIni(strSektionIShop, "CSV_Allgemein", 0, strIniDatei);
            Einstellungen.strCSVExportAllgemein_KonfigDatei = MiroRoNET.GetIni(strSektionIShop, "CSVExportAllgemein_KonfigDatei", "", strIniDatei);

            // Both entries are stored as raw strings with empty defaults, with no check that they
            // are filled.
            Einstellungen.strCSVExportArendicom_HerstellerCustPropID = MiroRoNET.GetIni(strSektionIShop, "CSVExportArendicom_HerstellerCustPropID", "", strIniDatei);
            Einstellungen.strCSVExportArendicom_MerchantID = MiroRoNET.GetIni(strSektionIShop, "CSVExportArendicom_MerchantID", "", strIniDatei);

            // Numeric export format, read through the integer overload with a default of 0.
            Einstellungen.iExportFormat = MiroRoNET.GetIni(strSektionIShop, "ExportFormat", 0, strIniDatei);

            // The key name "Schuhe_DE_AuchOhneEAN" does not match the field name. The value is
            // stored in bAlleAuchOhneEAN.
            Einstellungen.bAlleAuchOhneEAN = (MiroRoNET.GetIni(strSektionIShop, "Schuhe_DE_AuchOhneEAN", "0", strIniDatei) == "1");
            Einstellungen.bArtikelnummerCyvimex = (MiroRoNET.GetIni(strSektionIShop, "ArtikelnummerCyvimex", "0", strIniDatei) == "1");

            // The price output entries are a raw text value, a numeric switch and a prefix. None
            // of them is interpreted while reading.
            Einstellungen.strAusgabeVKPreiseFuerShop = MiroRoNET.GetIni(strSektionIShop, "Ausgabe_VKPreise_Fuer_iShop", "", strIniDatei);
            Einstellungen.iAusgabeVKPreiseFuerShopNurMitKategorie = MiroRoNET.GetIni(strSektionIShop, "Ausgabe_VKPreise_Fuer_iShop_NurMitKategorie", 0, strIniDatei);
            Einstellungen.strAusgabeVKPreiseFuerShopNurMitKategoriePrefix = MiroRoNET.GetIni(strSektionIShop, "Ausgabe_VKPreise_Fuer_iShop_NurMitKategorie_Prefix", "", strIniDatei);

            // UpdateTimeStamp: letzter Export-Zeitpunkt
            Einstellungen.strUpdateTimeStamp = MiroRoNET.GetIni(strSektionIShop, "UpdateTimeStamp", "20140918000000", strIniDatei);
            // The timestamp from the last export is written to the debug log on every call,
            // together with the shop number.
            DBCode.Write_Prot(string.Format("UpdateTimeStamp ALT für Shop {0}: {1}", strIShopNr, Einstellungen.strUpdateTimeStamp), strDebugDatei, true);

            Einstellungen.bUpdateTimeStampBeiKomplettexport = (MiroRoNET.GetIni(strSektionIShop, "UpdateTimeStampBeiKomplettexport", "1", strIniDatei) == "1");

            // The stock timestamp defaults to empty and is logged only when it is set. Unlike the
            // main timestamp, it has no fixed fallback value.
            Einstellungen.strUpdateTimeStampBestand = MiroRoNET.GetIni(strSektionIShop, "UpdateTimeStampBestand", "", strIniDatei);
            if (Einstellungen.strUpdateTimeStampBestand != string.Empty)
                DBCode.Write_Prot(string.Format("UpdateTimeStamp Bestand ALT für Shop {0}: {1}", strIShopNr, Einstellungen.strUpdateTimeStampBestand), strDebugDatei, true);

            // Both flags default to on, so the stock timestamp is handled after both full and
            // update exports unless switched off.
            Einstellungen.bUpdateTimeStampBestandBeiKomplettexport = (MiroRoNET.GetIni(strSektionIShop, "UpdateTimeStampBestandBeiKomplettexport", "1", strIniDatei) == "1");
            Einstellungen.bUpdateTimeStampBestandBeiUpdatexport = (MiroRoNET.GetIni(strSektionIShop, "UpdateTimeStampBestandBeiUpdatexport", "1", strIniDatei) == "1");

            // Only the shop number is passed here, not the resolved INI path. The three
            // replacement lists are filled through ref parameters.
            LeseIni_Sonderzeichen(strIShopNr, ref
                                  Einstellungen.slistReplaceHTMLChars_Beschreibung,
                                  ref Einstellungen.slistReplaceHTMLChars_CustProperty,
                                  ref Einstellungen.slistReplaceHTMLChars_Fabrikbezeichnung);

            // Debug export limits: numbers default to 0 and the start and end article numbers to
            // empty strings.
            Einstellungen.iDebugExport_ProtIArtNr = MiroRoNET.GetIni(strSektionIShop, "DebugExport_ProtIArtNr", 0, strIniDatei);
            Einstellungen.iDebugExport_MaxAnzahl = MiroRoNET.GetIni(strSektionIShop, "DebugExport_MaxAnzahl", 0, strIniDatei);
            Einstellungen.strDebugExport_IArtNrStart = MiroRoNET.GetIni(strSektionIShop, "DebugExport_IArtNrStart", "", strIniDatei);
            Einstellungen.strDebugExport_IArtNrEnde = MiroRoNET.GetIni(strSektionIShop, "DebugExport_IArtNrEnde", "", strIniDatei);

            // Status values for the full, update and stock update exports, each defaulting to 1
            // through the integer overload.
            Einstellungen.iISHOPART_StatusKomplett = MiroRoNET.GetIni(strSektionIShop, "ISHOPART_StatusKomplett", 1, strIniDatei);
            Einstellungen.iISHOPART_StatusUpdate = MiroRoNET.GetIni(strSektionIShop, "ISHOPART_StatusUpdate", 1, strIniDatei);
            Einstellungen.iISHOPART_StatusUpdateBestand = MiroRoNET.GetIni(strSektionIShop, "ISHOPART_StatusUpdateBestand", 1, strIniDatei);

            // When AI_Einstellungen.dorraTor is set, the allowed deviation defaults to 10
            // percent, otherwise to 0.
            Einstellungen.iKomplettExport_MaxAbweichungProzent = MiroRoNET.GetIni(strSektionIShop, "KomplettExport_MaxAbweichungProzent", AI_Einstellungen.dorraTor ? 10 : 0, strIniDatei);
            // Together with the allowed deviation above, this holds the article count of a
            // previous full export. It defaults to 0.
            Einstellungen.iKomplettExport_LetzteAnzahlArtikel = MiroRoNET.GetIni(strSektionIShop, "KomplettExport_LetzteAnzahlArtikel", 0, strIniDatei);

            // Limits for the update exports; 0 is the default for both the article count and the
            // search minutes.
            Einstellungen.iUpdateExport_MaxAnzahlArtikel = MiroRoNET.GetIni(strSektionIShop, "UpdateExport_MaxAnzahlArtikel", 0, strIniDatei); // 15.07.16
            Einstellungen.iUpdateExport_MaxMinutenSuche = MiroRoNET.GetIni(strSektionIShop, "UpdateExport_MaxMinutenSuche", 0, strIniDatei); // 15.07.16
            // Stock update limits, read the same way as the update limits above.
            Einstellungen.iUpdateBestandExport_MaxAnzahlArtikel = MiroRoNET.GetIni(strSektionIShop, "UpdateBestandExport_MaxAnzahlArtikel", 0, strIniDatei); // 30.09.16
            Einstellungen.iUpdateBestandExport_MaxMinutenSuche = MiroRoNET.GetIni(strSektionIShop, "UpdateBestandExport_MaxMinutenSuche", 0, strIniDatei); // 30.09.16

            // Returns 1 when both checks passed and 0 when one of them failed. The settings object
            // is fully filled in both cases.
            return iRet;
        }
    }
}
