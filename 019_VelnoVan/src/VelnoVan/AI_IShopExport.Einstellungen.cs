/*
 * Writes and reads the per-shop export settings kept in INI files, and stamps a tick value into
 * the ISHOPFTP table for one shop. The static writers resolve the INI path through
 * GlobaleFunktionen and store each setting under the section "HISSHOP_" plus the shop number, with
 * booleans written as "1" or "0". The instance readers LeseEinstellungen and LeseEinstellungenCSV
 * call LeseIni or LeseIniCSV to fill m_Einstellungen or m_EinstellungenCSV. They then check the
 * transfer settings and normalize the network path, returning 0 at the first failed check and 1
 * otherwise. LeseEinstellungen also loads a TradeX ID and the custom property IDs linked to it.
 * BildWartung walks the ISHOPFTP table and writes a tick value into every row that belongs to the
 * shop.
 */
using System;
using System.IO;
using System.Windows.Forms;

using MiroRo;
using TaldeVik;
using MiroRo.DrareFen;

namespace VelnoVan
{
    public partial class AI_IShopExport : AI_Modell
    {
        /// <summary>
        /// Copies every field of Einstellungen into the shop's section of the main INI file, one
        /// SetIni call per key, and returns 1 without checking any SetIni result. Renaming a key
        /// string here changes where the value lands in the file, and several keys differ from
        /// their field names, so search by the key string rather than the field name.
        /// </summary>
        public static int SchreibeIni(string strIShopNr, AI_IShopEinstellungen Einstellungen, string strIniDatei)
        {
            // The helper gets an empty debug file here, while the readers pass their debug file to
            // the same helper.
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, "");

            // All three writers use this section name, e.g. shop number "3" gives "HISSHOP_3";
            // SchreibeIniCSV uses it in a different file.
            string strCompany = "HISSHOP_" + strIShopNr;

            // Booleans are stored as the strings "1" and "0"; integers further down go to SetIni
            // unchanged.
            MiroRoNET.SetIni(Einstellungen.bBildinfoInXML ? "1" : "0", strCompany, "BildInfoInXML", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bNurAktiveArtikel ? "1" : "0", strCompany, "NurAktiveArtikel", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bNurArtikelMitBestand ? "1" : "0", strCompany, "NurArtikelMitBestand", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iExportMinBestandGroesse, strCompany, "ExportMinBestandGroesse", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iExportMinBestandArtikel, strCompany, "ExportMinBestandArtikel", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bExportBestandSummeMinus ? "1" : "0", strCompany, "ExportBestandSummeMinus", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bVorhandeneDispoBeruecksichtigen ? "1" : "0", strCompany, "VorhandeneDispoBeruecksichtigen", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bFilialBestaende ? "1" : "0", strCompany, "Filialbestaende", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bNurFilialenMitBestand ? "1" : "0", strCompany, "NurFilialenMitBestand", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bDispoDetail ? "1" : "0", strCompany, "DispoDetail", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iDispoMaxTage, strCompany, "DispoMaxTage", strIniDatei);

            MiroRoNET.SetIni(Einstellungen.bAktivExport ? "1" : "0", strCompany, "AktivExport", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bAustauschNetz ? "1" : "0", strCompany, "AustauschNetz", strIniDatei);
            // TrimEnd removes only trailing whitespace. Leading blanks stay, and a null string
            // throws before any later key is written.
            MiroRoNET.SetIni(Einstellungen.strNetzPfad.TrimEnd(), strCompany, "NetzPfad", strIniDatei);
            // The loop count is fixed at 1, so only voEinstellungenFTP[0] is written and that
            // array needs only one element for this method.
            int iAnzFTP = 1;
            for (int i = 0; i < iAnzFTP; i++)
            {
                // Index 0 gets no suffix, so its keys are plain names like "FTPArt"; index 1 would
                // give "_2", as in "FTPArt_2".
                string strAnhang = i > 0 ? String.Format("_{0}", i + 1) : "";
                MiroRoNET.SetIni(Einstellungen.voEinstellungenFTP[i].iFTPArt, strCompany, "FTPArt" + strAnhang, strIniDatei);
                MiroRoNET.SetIni(Einstellungen.voEinstellungenFTP[i].strFTPServer.TrimEnd(), strCompany, "FTPServer" + strAnhang, strIniDatei);
                MiroRoNET.SetIni(Einstellungen.voEinstellungenFTP[i].strFTPBenutzer.TrimEnd(), strCompany, "FTPBenutzer" + strAnhang, strIniDatei);
                MiroRoNET.SetIni(Einstellungen.voEinstellungenFTP[i].strFTPPasswort.TrimEnd(), strCompany, "FTPPasswort" + strAnhang, strIniDatei);
                MiroRoNET.SetIni(Einstellungen.voEinstellungenFTP[i].iFTPPort, strCompany, "FTPPort" + strAnhang, strIniDatei);
                MiroRoNET.SetIni(Einstellungen.voEinstellungenFTP[i].bFTPPassiv ? "1" : "0", strCompany, "FTPPassiv" + strAnhang, strIniDatei);
                MiroRoNET.SetIni(Einstellungen.voEinstellungenFTP[i].strFTPVerzeichnis.TrimEnd(), strCompany, "FTPVerzeichnis" + strAnhang, strIniDatei);
                MiroRoNET.SetIni(Einstellungen.voEinstellungenFTP[i].strFTPDatenVerzeichnis.TrimEnd(), strCompany, "FTPDatenVerzeichnis" + strAnhang, strIniDatei);
                MiroRoNET.SetIni(Einstellungen.voEinstellungenFTP[i].strFTPBilderVerzeichnis.TrimEnd(), strCompany, "FTPBilderVerzeichnis" + strAnhang, strIniDatei);
                MiroRoNET.SetIni(Einstellungen.voEinstellungenFTP[i].strFTPFingerprint.TrimEnd(), strCompany, "FTPFingerprint" + strAnhang, strIniDatei);
                MiroRoNET.SetIni(Einstellungen.voEinstellungenFTP[i].iFTPTimeout, strCompany, "FTPTimeout" + strAnhang, strIniDatei);
                
                // The first FTP entry gets no FTPBilduebertragung key; only entries from index 1
                // on, such as "FTPBilduebertragung_2", would.
                if (i != 0)
                    MiroRoNET.SetIni(Einstellungen.voEinstellungenFTP[i].bFTPBilduebertragung ? "1" : "0", strCompany, "FTPBilduebertragung" + strAnhang, strIniDatei);
            }

            MiroRoNET.SetIni(Einstellungen.bZipXML ? "1" : "0", strCompany, "ZIP_XML", strIniDatei);

            MiroRoNET.SetIni(Einstellungen.bBackupXML ? "1" : "0", strCompany, "BackupXML", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iBackupXML_Tage, strCompany, "BackupXML_Tage", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strBackupXML_Verzeichnis, strCompany, "BackupXML_Verzeichnis", strIniDatei);

            MiroRoNET.SetIni(Einstellungen.bErweiterterArtikelexport ? "1" : "0", strCompany, "ErwArtikelExport", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bShopGroessenExport ? "1" : "0", strCompany, "ShopGroessenExport", strIniDatei);
            // The key name is not the field name: bOberKatExport is stored as "OberKatNrExport".
            MiroRoNET.SetIni(Einstellungen.bOberKatExport ? "1" : "0", strCompany, "OberKatNrExport", strIniDatei);
            // CustPropExport is stored as an integer, while the chosen IDs go separately into
            // CustPropExportIDs below as a string.
            MiroRoNET.SetIni(Einstellungen.iCustPropExport, strCompany, "CustPropExport", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bBarcodeExport ? "1" : "0", strCompany, "BarcodeExport", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bHerkunfslandExport ? "1" : "0", strCompany, "HerkunfslandExport", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bZolltarifExport ? "1" : "0", strCompany, "ZolltarifExport", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bAltPreisPAngVExport ? "1" : "0", strCompany, "AltPreisPAngVExport", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bErsatzArtikelExport ? "1" : "0", strCompany, "ErsatzArtikelExport", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bHerstellerInfosExport ? "1" : "0", strCompany, "HerstellerInfosExport", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bGewichtExport ? "1" : "0", strCompany, "GewichtExport", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strCustPropExportIDs, strCompany, "CustPropExportIDs", strIniDatei);

            // The flag and its text share a prefix but use different keys: "URLTriggerAktiv" for
            // the switch and "URLTrigger" for the value.
            MiroRoNET.SetIni(Einstellungen.bURLTrigger ? "1" : "0", strCompany, "URLTriggerAktiv", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strURLTrigger.TrimEnd(), strCompany, "URLTrigger", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strSortierung.TrimEnd(), strCompany, "Sortierung", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bBilduebertragung ? "1" : "0", strCompany, "Bilduebertragung", strIniDatei);
            // Joins the picture categories into one comma list. For ["A","B"] the loop builds
            // "A,B," and TrimEnd(',') gives "A,B". An empty list gives "". Trailing empty items
            // disappear too: ["A",""] becomes "A,," and then "A".
            string strBildKategorien = "";
            foreach (string strBildKategorie in Einstellungen.listBildKategorien)
            {
                strBildKategorien += strBildKategorie + ",";
            }
            strBildKategorien = strBildKategorien.TrimEnd(',');

            MiroRoNET.SetIni(strBildKategorien, strCompany, "BildKategorien", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bKompBildKatModus ? "1" : "0", strCompany, "KompBildKatModus", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bBildKat2Stellig ? "1" : "0", strCompany, "BildKat2Stellig", strIniDatei);
            // bNurDefinierteAufloesung is stored under the key "NurDefinierteBildformate".
            MiroRoNET.SetIni(Einstellungen.bNurDefinierteAufloesung ? "1" : "0", strCompany, "NurDefinierteBildformate", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bResetBildExport ? "1" : "0", strCompany, "ResetBildExport", strIniDatei);

            // The Shoedex block keeps its own complete set of transfer values, separate from the
            // voEinstellungenFTP entries, with every key prefixed "ShoedexFTP".
            MiroRoNET.SetIni(Einstellungen.bFTPShoedexAktiv ? "1" : "0", strCompany, "ShoedexFTPAktiv", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bFTPShoedexAustauschNetz ? "1" : "0", strCompany, "ShoedexFTPAustauschNetz", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPShoedexNetzVerzeichnis.TrimEnd(), strCompany, "ShoedexFTPNetzVerzeichnis", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iFTPShoedexArt, strCompany, "ShoedexFTPArt", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPShoedexServer.TrimEnd(), strCompany, "ShoedexFTPServer", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPShoedexBenutzer.TrimEnd(), strCompany, "ShoedexFTPBenutzer", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPShoedexPasswort.TrimEnd(), strCompany, "ShoedexFTPPasswort", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iFTPShoedexPort, strCompany, "ShoedexFTPPort", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bFTPShoedexPassiv ? "1" : "0", strCompany, "ShoedexFTPPassiv", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPShoedexVerzeichnis.TrimEnd(), strCompany, "ShoedexFTPVerzeichnis", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPShoedexFingerprint.TrimEnd(), strCompany, "ShoedexFTPFingerprint", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iFTPShoedexTimeout, strCompany, "ShoedexFTPTimeout", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iFTPShoedexStandardBildNr, strCompany, "ShoedexFTPStandardBildNr", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bFTPShoedexStandardBildVerkleinerung ? "1" : "0", strCompany, "ShoedexFTPStandardBildVerkleinerung", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bFTPShoedexArtikelNummer ? "1" : "0", strCompany, "ShoedexFTPArtikelnummer", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bFTPShoedexBildumrechnung ? "1" : "0", strCompany, "ShoedexFTPBildumrechnung", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iFTPShoedexLaengeBildKatategorie, strCompany, "ShoedexFTPLaengeBildKatategorie", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bFTPShoedexStandardBildUeberspringen ? "1" : "0", strCompany, "ShoedexFTPStandardBildUeberspringen", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bIstAufschlag ? "1" : "0", strCompany, "IstAufschlag", strIniDatei);

            // The branch-stock block values are all passed through as stored, and the branch
            // selection stays a single string.
            MiroRoNET.SetIni(Einstellungen.iBlockFilialbestand, strCompany, "BlockFilialbestand", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iBlockFilialbestand_AnzahlTage, strCompany, "BlockFilialbestand_AnzahlTage", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iBlockFilialbestand_ModusFilialen, strCompany, "BlockFilialbestand_ModusFilialen", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strBlockFilialbestand_Filialen, strCompany, "BlockFilialbestand_Filialen", strIniDatei);

            // Verkauf-Export
            MiroRoNET.SetIni(Einstellungen.iExportVerkauf, strCompany, "ExportVerkauf", strIniDatei);
            // Sales export uses the same three-part pattern as the branch-stock block: a day
            // count, an integer mode for the branch choice, and a string of branches.
            MiroRoNET.SetIni(Einstellungen.iExportVerkauf_AnzahlTage, strCompany, "ExportVerkauf_AnzahlTage", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bExportVerkauf_VerkaufRuecknahmeGetrennt ? "1" : "0", strCompany, "ExportVerkauf_VerkaufRuecknahmeGetrennt", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iExportVerkauf_ModusFilialen, strCompany, "ExportVerkauf_ModusFilialen", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strExportVerkauf_Filialen, strCompany, "ExportVerkauf_Filialen", strIniDatei);

            // These three options are integers, not "1"/"0" flags, so they can hold more than two
            // states.
            MiroRoNET.SetIni(Einstellungen.iExportEKPreis, strCompany, "ExportEKPreis", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iExportLagerort, strCompany, "ExportLagerort", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iExportBeschreibungCDATA, strCompany, "ExportBeschreibungCDATA", strIniDatei);



            // Update
            MiroRoNET.SetIni(Einstellungen.bUpdateNeuanlageAusspielen ? "1" : "0", strCompany, "UpdateNeuanlageAusspielen", strIniDatei);
            // Each update component is a separate "1"/"0" key, so one part of the update export
            // can be switched on or off without touching the others.
            MiroRoNET.SetIni(Einstellungen.bUpdateBestaende ? "1" : "0", strCompany, "UpdateBestaende", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bUpdatePreise ? "1" : "0", strCompany, "UpdatePreise", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bUpdateTexte ? "1" : "0", strCompany, "UpdateTexte", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bUpdateArtikel ? "1" : "0", strCompany, "UpdateArtikel", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bUpdateBilder ? "1" : "0", strCompany, "UpdateBilder", strIniDatei);

            MiroRoNET.SetIni(Einstellungen.bUpdateBestand_ExportHersteller ? "1" : "0", strCompany, "UpdateBestand_ExportHersteller", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bUpdateBestand_LastExportLeerAusspielen ? "1" : "0", strCompany, "UpdateBestand_LastExportLeerAusspielen", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bUpdateShopwareModus ? "1" : "0", strCompany, "UpdateShopwareModus", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iUpdateShopwareAnzahlAlt, strCompany, "UpdateShopwareAnzahlAlt", strIniDatei);

            // Success and error mail sending are stored as integers. Only the success mail has its
            // own recipient, server and login keys below.
            MiroRoNET.SetIni(Einstellungen.iErfolgEMailSenden, strCompany, "ErfolgEMailSenden", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iFehlerEMailSenden, strCompany, "FehlerEMailSenden", strIniDatei);

            MiroRoNET.SetIni(Einstellungen.strErfolgEMailEmpfaenger, strCompany, "ErfolgEMailEmpfaenger", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strErfolgEMailKopie, strCompany, "ErfolgEMailKopie", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strErfolgEMailAbsender, strCompany, "ErfolgEMailAbsender", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strErfolgEMailSMTPServer, strCompany, "ErfolgEMailSMTPServer", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strErfolgEMailAnmeldename, strCompany, "ErfolgEMailAnmeldename", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strErfolgEMailPasswort, strCompany, "ErfolgEMailPasswort", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iErfolgEMailSMTPPort, strCompany, "ErfolgEMailSMTPPort", strIniDatei);
            // The SSL flag uses the same "1"/"0" encoding as the other booleans, while the port is
            // stored as an integer.
            MiroRoNET.SetIni(Einstellungen.bErfolgEMailSMTPSSL ? "1" : "0", strCompany, "ErfolgEMailSMTPSSL", strIniDatei);

            // Kuden-Export

            MiroRoNET.SetIni(Einstellungen.bDratafen ? "1" : "0", strCompany, "Dratafen", strIniDatei);
            // Like Dratafen above it, IXBEVIO is a plain "1"/"0" key whose name matches the field.
            MiroRoNET.SetIni(Einstellungen.bIXBEVIO ? "1" : "0", strCompany, "IXBEVIO", strIniDatei);

            // CSV-Export
            MiroRoNET.SetIni(Einstellungen.bNurHauptbilder ? "1" : "0", strCompany, "NurHauptbilder", strIniDatei);
            // Several CSV keys do not match their fields: bCSVExportRenmebex is stored as
            // "CSV_Renmebex" and bCSVMifitto as "MIFITTO_CSV".
            MiroRoNET.SetIni(Einstellungen.bCSVExportRenmebex ? "1" : "0", strCompany, "CSV_Renmebex", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bCSVMifitto ? "1" : "0", strCompany, "MIFITTO_CSV", strIniDatei);

            MiroRoNET.SetIni(Einstellungen.bSabuCSV ? "1" : "0", strCompany, "SABU_CSV", strIniDatei);
            // The SABU keys are stored in upper case, unlike most keys in this section.
            MiroRoNET.SetIni(Einstellungen.bSabuVK2Bezug ? "1" : "0", strCompany, "SABU_VK2BEZUG", strIniDatei);

            MiroRoNET.SetIni(Einstellungen.iCSVExportAllgemein, strCompany, "CSV_Allgemein", strIniDatei);
            // The config file name is written as given, without trimming.
            MiroRoNET.SetIni(Einstellungen.strCSVExportAllgemein_KonfigDatei, strCompany, "CSVExportAllgemein_KonfigDatei", strIniDatei);


            MiroRoNET.SetIni(Einstellungen.iExportFormat, strCompany, "ExportFormat", strIniDatei);
            // bAlleAuchOhneEAN is stored under "Schuhe_DE_AuchOhneEAN", and the VK price fields
            // below use the "Ausgabe_VKPreise_Fuer_iShop" key family.
            MiroRoNET.SetIni(Einstellungen.bAlleAuchOhneEAN ? "1" : "0", strCompany, "Schuhe_DE_AuchOhneEAN", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bArtikelnummerCyvimex ? "1" : "0", strCompany, "ArtikelnummerCyvimex", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strAusgabeVKPreiseFuerShop, strCompany, "Ausgabe_VKPreise_Fuer_iShop", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iAusgabeVKPreiseFuerShopNurMitKategorie, strCompany, "Ausgabe_VKPreise_Fuer_iShop_NurMitKategorie", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strAusgabeVKPreiseFuerShopNurMitKategoriePrefix, strCompany, "Ausgabe_VKPreise_Fuer_iShop_NurMitKategorie_Prefix", strIniDatei);

            // The three timestamp flags cover complete exports and update exports separately.
            MiroRoNET.SetIni(Einstellungen.bUpdateTimeStampBeiKomplettexport ? "1" : "0", strCompany, "UpdateTimeStampBeiKomplettexport", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bUpdateTimeStampBestandBeiKomplettexport ? "1" : "0", strCompany, "UpdateTimeStampBestandBeiKomplettexport", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bUpdateTimeStampBestandBeiUpdatexport ? "1" : "0", strCompany, "UpdateTimeStampBestandBeiUpdatexport", strIniDatei);


            // The method returns 1 in every case that does not throw.
            return 1;
        }

        /// <summary>
        /// Writes only the article count of the last complete export, so that one value can change
        /// without rewriting all the other settings. It uses the same path helper and section as
        /// SchreibeIni and returns 1.
        /// </summary>
        public static int SchreibeIni_KomplettExport_LetzteAnzahlArtikel(string strIShopNr, AI_IShopEinstellungen Einstellungen, string strIniDatei)
        {
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, "");

            string strCompany = "HISSHOP_" + strIShopNr;

            // The value is written as an integer through the SetIni overload used for other
            // numbers.
            MiroRoNET.SetIni(Einstellungen.iKomplettExport_LetzteAnzahlArtikel, strCompany, "KomplettExport_LetzteAnzahlArtikel", strIniDatei);

            return 1;
        }

        /// <summary>
        /// Writes the CSV transfer settings into the separate CSV INI file, using the same
        /// "HISSHOP_" section naming as the main file.
        /// </summary>
        public static int SchreibeIniCSV(string strIShopNr, AI_IShopEinstellungenCSV EinstellungenCSV, string strIniDateiCSV)
        {
            strIniDateiCSV = GlobaleFunktionen.getIniDatei_HisIShopCSV(strIniDateiCSV, "");

            string strCompany = "HISSHOP_" + strIShopNr;

            // Network and FTP transfer have separate flags here, so the CSV settings can enable
            // both, one, or neither.
            MiroRoNET.SetIni(EinstellungenCSV.bAustauschNetz ? "1" : "0", strCompany, "AustauschNetz", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.strNetzPfad.TrimEnd(), strCompany, "NetzPfad", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.bAustauschFTP ? "1" : "0", strCompany, "AustauschFTP", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.iFTPArt, strCompany, "FTPArt", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.strFTPServer.TrimEnd(), strCompany, "FTPServer", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.strFTPBenutzer.TrimEnd(), strCompany, "FTPBenutzer", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.strFTPPasswort.TrimEnd(), strCompany, "FTPPasswort", strIniDateiCSV);
            // The field iPort is stored under the key "FTPPort".
            MiroRoNET.SetIni(EinstellungenCSV.iPort, strCompany, "FTPPort", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.bPassiv ? "1" : "0", strCompany, "FTPPassiv", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.strFTPVerzeichnis.TrimEnd(), strCompany, "FTPVerzeichnis", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.strFTPDatenVerzeichnis.TrimEnd(), strCompany, "FTPDatenVerzeichnis", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.strFTPBilderVerzeichnis.TrimEnd(), strCompany, "FTPBilderVerzeichnis", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.strFTPFingerprint.TrimEnd(), strCompany, "FTPFingerprint", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.iFTPTimeout, strCompany, "FTPTimeout", strIniDateiCSV);
            // File names use Trim, which strips both ends, while the paths and FTP values around
            // them use TrimEnd only.
            MiroRoNET.SetIni(EinstellungenCSV.strDateinameKomplettExport.Trim(), strCompany, "DateinameKomplettExport", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.strDateinameUpdateExport.Trim(), strCompany, "DateinameUpdateExport", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.bZipCSV ? "1" : "0", strCompany, "ZIP_CSV", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.bBilduebertragung ? "1" : "0", strCompany, "Bilduebertragung", strIniDateiCSV);
            // Same comma join as in SchreibeIni: the trailing comma is removed, an empty list
            // gives "", and empty trailing items are dropped.
            string strBildKategorien = "";
            foreach (string strBildKategorie in EinstellungenCSV.listBildKategorien)
            {
                strBildKategorien += strBildKategorie + ",";
            }
            strBildKategorien = strBildKategorien.TrimEnd(',');

            MiroRoNET.SetIni(strBildKategorien, strCompany, "BildKategorien", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.bKompBildKatModus ? "1" : "0", strCompany, "KompBildKatModus", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.bBildKat2Stellig ? "1" : "0", strCompany, "BildKat2Stellig", strIniDateiCSV);
            MiroRoNET.SetIni(EinstellungenCSV.bNurDefinierteAufloesung ? "1" : "0", strCompany, "NurDefinierteBildformate", strIniDateiCSV);


            // Like the other writers, this returns 1 whenever no exception is thrown.
            return 1;
        }

        /// <summary>
        /// Loads the main settings into m_Einstellungen and checks them. Returns 0 if LeseIni fails
        /// or a transfer check fails, and 1 otherwise. The order matters: the debug file is settled
        /// first because the INI path helper and LeseIni both take it. The network path may be
        /// changed here, and TradeX data is filled in only after all checks pass.
        /// </summary>
        private int LeseEinstellungen(string strIShopNr, string strDebugDatei, string strIniDatei)
        {
            // Only an empty string is replaced with the shop's default debug file. A null value is
            // not equal to String.Empty and passes through unchanged.
            if (strDebugDatei == String.Empty)
                strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);
            
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);


            // m_Einstellungen is passed by ref, so LeseIni fills or replaces the instance field
            // that the checks below read.
            if (LeseIni(strIShopNr, ref m_Einstellungen, strDebugDatei, strIniDatei) == 0)
                return 0;

            // Network transfer with a blank path fails at once. Whitespace counts as blank because
            // of Trim.
            if (m_Einstellungen.bAustauschNetz && m_Einstellungen.strNetzPfad.Trim().Length == 0)
            {
                return 0;
            }

            if (m_Einstellungen.bAustauschNetz && m_Einstellungen.strNetzPfad.Trim().Length > 0)
            {
                // The existence check uses the untrimmed path, so surrounding blanks stay part of
                // the name that is checked.
                if (!Directory.Exists(m_Einstellungen.strNetzPfad))
                    return 0;

                // A trailing backslash is added so file names can be appended directly, e.g.
                // "X:\export" becomes "X:\export\"; a path that already ends in "\" is left alone.
                if (!m_Einstellungen.strNetzPfad.EndsWith(@"\"))
                    m_Einstellungen.strNetzPfad += @"\";
            }

            // Without network transfer, FTP entry 0 must have a server and a user name. The
            // password, port and folders are not checked.
            if (!m_Einstellungen.bAustauschNetz && m_Einstellungen.voEinstellungenFTP[0].strFTPServer.Trim().Length == 0)
            {
                return 0;
            }

            if (!m_Einstellungen.bAustauschNetz && m_Einstellungen.voEinstellungenFTP[0].strFTPBenutzer.Trim().Length == 0)
            {
                return 0;
            }


            // The shop number string is converted with Convert.ToInt32 and no try block, so a
            // non-numeric number throws to the caller. The using block disposes the object even
            // when istGueltig is false. In that case strTradeX_ID keeps whatever value it already
            // had.
            using (MiroRo.DrareFen.AI_DrareFen AIISShop = MiroRo.DrareFen.AI_DrareFen.getObject(Convert.ToInt32(strIShopNr)))
            {
                if (AIISShop.istGueltig())
                    m_Einstellungen.strTradeX_ID = AIISShop.getTradeXId().Trim();
            }

            // TradeX data is loaded only when an ID is set. An empty ID leaves the TradeX fields
            // as LeseIni left them.
            if (m_Einstellungen.strTradeX_ID != String.Empty)
            {
                m_Einstellungen.bTradeX_IstAmazon = false;
                using (AI_TradeX_Net AITradeX = new AI_TradeX_Net(Convert.ToInt32(strIShopNr), m_Einstellungen.strTradeX_ID, AI_TradeX_Net.getDebugDatei(Convert.ToInt32(strIShopNr))))
                {
                    // The export mode for articles is taken from the TradeX object and replaces
                    // the value in the settings.
                    m_Einstellungen.strTradeX_ExportModusArtikel = AITradeX.ExportModusArtikel;

                    // The special ID list is cleared first so that IDs from an earlier call do not
                    // pile up before it is passed on below.
                    m_Einstellungen.slistTradeX_SpezialCustPropIDs.Clear();

                    if (m_Einstellungen.bTradeX_IstAmazon)
                    {
                        m_Einstellungen.slistTradeX_SpezialCustPropIDs.Add("RecommendedBrowseNode", "");
                        m_Einstellungen.slistTradeX_SpezialCustPropIDs.Add("Color", "");
                        m_Einstellungen.slistTradeX_SpezialCustPropIDs.Add("ColorMap", "");
                    }

                    // The special list is passed by ref, so getCustPropIDs4Export can change or
                    // replace it. Its result becomes the list of custom property IDs for export.
                    m_Einstellungen.listTradeX_CustPropIDs = AITradeX.getCustPropIDs4Export(ref m_Einstellungen.slistTradeX_SpezialCustPropIDs);
                }
            }



            return 1;
        }

        /// <summary>
        /// CSV version of LeseEinstellungen with the same debug file and network path handling.
        /// Here the FTP checks depend on bAustauschFTP rather than on network transfer being off.
        /// With both flags off, only the result of LeseIniCSV decides success.
        /// </summary>
        private int LeseEinstellungenCSV(string strIShopNr, string strDebugDatei, string strIniDateiCSV)
        {
            if (strDebugDatei == String.Empty)
                strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);

            // The CSV path helper gets the resolved debug file, just as the main reader passes its
            // own.
            strIniDateiCSV = GlobaleFunktionen.getIniDatei_HisIShopCSV(strIniDateiCSV, strDebugDatei);


            // m_EinstellungenCSV is filled by ref, and every check below reads the instance field.
            if (LeseIniCSV(strIShopNr, ref m_EinstellungenCSV, strDebugDatei, strIniDateiCSV) == 0)
                return 0;

            if (m_EinstellungenCSV.bAustauschNetz && m_EinstellungenCSV.strNetzPfad.Trim().Length == 0)
            {
                return 0;
            }

            if (m_EinstellungenCSV.bAustauschNetz && m_EinstellungenCSV.strNetzPfad.Trim().Length > 0)
            {
                // As in the main reader, the untrimmed path must exist, and a backslash is added
                // only after that check succeeds.
                if (!Directory.Exists(m_EinstellungenCSV.strNetzPfad))
                    return 0;

                if (!m_EinstellungenCSV.strNetzPfad.EndsWith(@"\"))
                    m_EinstellungenCSV.strNetzPfad += @"\";
            }

            // With FTP enabled, the server and the user name must be non-blank after trimming.
            // Other FTP values are not checked.
            if (m_EinstellungenCSV.bAustauschFTP && m_EinstellungenCSV.strFTPServer.Trim().Length == 0)
            {
                return 0;
            }

            if (m_EinstellungenCSV.bAustauschFTP && m_EinstellungenCSV.strFTPBenutzer.Trim().Length == 0)
            {
                return 0;
            }

            return 1;
        }

        /// <summary>
        /// Sets the TICK column of every ISHOPFTP row for the shop to dtDatumZeit.Ticks, a count of
        /// 100-nanosecond intervals written as a decimal string. Returns -1 if the table cannot be
        /// opened or selected, 0 if an exception was logged, and 1 otherwise, including when no row
        /// matched or no row could be locked.
        /// </summary>
        public static int BildWartung(string strIShopNr, DateTime dtDatumZeit, string strDebugDatei)
        {
            int iRueckgabe = 1;
            try
            {
                // The using block disposes DBFile on every path, including the early returns
                // below.
                using (DBDatei DBFile = new DBDatei("ISHOPFTP"))
                {
                    if (!DBFile.isValid())
                        return -1;

                    // On a failed select, the file is closed only while it is still valid, then -1
                    // is returned.
                    if (DBFile.select("ISHOPFTP") != DBDatei.SUCCESS)
                    {
                        if (DBFile.isValid())
                            DBFile.close();

                        return -1;
                    }
                    
                    // Every row is visited from the top, not just the matching ones.
                    DBFile.HISTop();
                    while (!DBFile.eof())
                    {
                        // This is an exact string comparison with no trimming, so the stored
                        // ISHOPNR must equal strIShopNr character for character.
                        if (DBFile.GetStr("ISHOPNR") == strIShopNr)
                        {
                            // A row that cannot be locked is skipped silently and keeps its old
                            // TICK, and the method still returns 1.
                            if (DBFile.HISLock())
                            {
                                DBFile.Put("TICK", dtDatumZeit.Ticks.ToString());
                                DBFile.unlock();
                            }
                        }

                        // The skip sits outside the match test so that the cursor moves past every
                        // row; inside the test, the first row that did not match would loop
                        // forever.
                        DBFile.HISSkip();
                    }

                    if (DBFile.isValid())
                        DBFile.close();
                }
            }
            catch (System.Exception hErc)
            {
                // The exception text goes to the shop's debug file, and 0 tells the caller that
                // the run did not finish.
                TaldeVik.DBCode.Write_Prot(hErc.ToString(), strDebugDatei, true);
                iRueckgabe = 0;
            }

            return iRueckgabe;
        }

    }
}
