using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

using TaldeVik;
using MiroRo;
using MiroRo.Misc;
using MiroRo.Basisdaten;
using HISForm.Tools;
using MiroRo.DrareFen;
using MiroRo.Artikel;
using VelnoVan;
using HisRenbelorImport;
using HisValvizaImport;
using HisFeeImport;
using HisHFuturaImport;
using HisValtaliaImport;
using HisSelritiaImport;
using HisTradebyteImport;
using NortaLia;

namespace WelbeRen
{
    public partial class AI_dorraTorExport : AI_Modell
    {
        /*********************************************************************************************\
		|*	                            Import-XML                                                        *|
		|* die Rückgabewerte liegen im Bereich -16 bis 0                                                *|
		\*********************************************************************************************/
		public Int32 ImportXML(String strUebergabeFirma, Boolean bNurMapping, Boolean bFuturaVollimport)
        {
            // Modell Meltatro
            Boolean bMeltatro = AI_Einstellungen.Meltatro;

            Int32 iReturn = 0;
            AI_WaitForm _waitForm = null;
            Int32 iWaitStep = 1;
            Int32 iWaitStepIt = 0;
            String strProtokollMailPfad = "";
            // Artikelstamm-Importdatei
            List<String> listImportArtikelDatei = new List<string>();
            // Importdateien mit Stammdaten-Import (kein neuerer Komplettexport vorhanden)
            List<String> listIgnoreArtikelDatei = new List<string>();

            m_strORProtokoll = getORProtokollName(dtNow, strUebergabeFirma);
            SortedList<String, List<String>> slistFehlGLN = new SortedList<String, List<String>>();

            DBDatei odb_ARTDAT = new DBDatei();
            DBDatei odb_EAN_CODE = new DBDatei();
            DBDatei odb_OR_ARTIK = new DBDatei();
            DBDatei odb_OR_CUSTP = new DBDatei();
            DBDatei odb_ISHOPART = new DBDatei();
            DBDatei odb_ISHOPATX = new DBDatei();
            DBDatei odb_ISHOPAKA = new DBDatei();
            DBDatei odb_WG2CUST = new DBDatei();

            DBDatei odb_OR_ARTGR = new DBDatei();
            DBDatei odb_OR_ARSKU = new DBDatei();
            DBDatei odb_OR_WGRP = new DBDatei();
            DBDatei odb_OR_LIEF = new DBDatei();
            DBDatei odb_OR_FARB = new DBDatei();
            DBDatei odb_OR_SAIS = new DBDatei();
            DBDatei odb_OR_LIKOR = new DBDatei();
            DBDatei odb_OR_ARTPR = new DBDatei();

            // Händlerkonfiguration
            Int32 iImportType = 0;
            Int32 iProtLevel = 0;
            Int32 iProtIArtNrNeu = 0;
            Int32 iPreisgruppenNeu = 0;
            Int32 iMapping_ERPWarengruppe = 0;
            Int32 iPosWarengruppeInArtNr = 0;
            Int32 iLenWarengruppeInArtNr = 0;
            Int32 iMapping_ERPHersteller = 0;
            Int32 iMapping_ERPFarbe = 0;
            Int32 iMapping_ERPSaison = 0;
            String strFormatStringCustPropID = "{0:D04}";

            Int32 iMdlStep = 0;
            Int32 iMdlLast = 0;
            Int32 iMdlFile = 0;

            // Parameter für die Wartemeldung und das Protokoll
            string strWaitTitelSub = "";
            string strHaendlerIArtNr = "";
            string strHaendlerArtikelNr = "";
            string strProtSumMail = "";
            string strProtSumDateien = "";

            try
            {
                _waitForm = new AI_WaitForm(null, true, false);
                _waitForm.StatusControlBox = true;
                _waitForm.m_ProgressBar.Style = ProgressBarStyle.Continuous;
                _waitForm.Show();

                if (bFuturaVollimport)
                {
                    _waitForm.TitelText = String.Format("dorraTor-Export / Vollimport XML", TaldeVik.DBCode.DBGetText(114, 1, 9));
                }
                else
                {
                    _waitForm.TitelText = String.Format("dorraTor-Export / Import XML", TaldeVik.DBCode.DBGetText(114, 1, 9));
                }

                strWaitTitelSub = String.Format("Firma-Nr {0} / Start {1} um {2}", strUebergabeFirma, dtNow.ToString("ddd, d MMM yyyy"), dtNow.ToString("HH:mm:ss"));
                using (AI_Firma oFirma = AI_Firma.getObject(strUebergabeFirma))
                {
                    if (oFirma.isValid())
                    {
                        strWaitTitelSub = String.Format("{0}\r\n{1} {2}", strWaitTitelSub, oFirma.getName1().Trim(), oFirma.getOrt().Trim());
                    }
                }
                if (TaldeVik.DBCode.GetSCHUH().StartsWith(@"\\"))
                {
                    strWaitTitelSub = String.Format("{0}\r\n{1}", strWaitTitelSub, TaldeVik.DBCode.GetSCHUH());
                }
                _waitForm.InfoText = strWaitTitelSub;

                // Modell besteht aus 2 Steps
                iMdlLast = 2;
                iMdlFile = 2;
                iMdlStep = 0;
                // falls reimport soll, gibt es kan Artikeldatei
                if (m_oReimportORData != null)
                {
                    iMdlFile = 1;
                    iMdlLast = 1;
                }

                // Log-Verzeichnis überprüfen
                if (!Directory.Exists(@"Debug\DorraTor"))
                {
                    try
                    {
                        Directory.CreateDirectory(@"DEBUG\DorraTor");
                    }
                    catch (Exception)
                    {
                        // Fehler beim erstellen des Pfades
                        TaldeVik.DBCode.Write_Prot(String.Format("Verzeichnis Protokollverzeichnis \"{0}\" kann nicht erstellt werden!",
                            @"Schuh\Debug\DorraTor"), m_strORProtokoll, true);
                        return -1;
                    }
                }

                // Modell ermitteln
                string strIni = GlobaleFunktionen.getIniDatei_HisImport("", m_strORProtokoll);
                string strUbergabeFirmaINI = getUbergabeFirma_INI(strUebergabeFirma);
                m_iLenHaendlerFilialNr = Math.Max(m_iLenHaendlerFilialNr, MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_LEN_HFILNR_{0}", strUbergabeFirmaINI), 0, strIni));
                // This builds a format string with the configured width. For example, width 3
                // gives "{0:D03}", which formats 7 as "007".
                m_strFormatStringHaendlerFilialNr = String.Format("{{0:D0{0}}}", m_iLenHaendlerFilialNr);
                m_iUPC12zuEAN13 = Convert.ToInt32(MiroRoNET.GetIni("DORRATOR", "DORRATOR_UPC12zuEAN13", "0", strIni));

                foreach (AI_DrareFen oShop in AI_DrareFen.getObjList())
                {
                    string strIniShop = GlobaleFunktionen.getIniDatei_HisIShop("", "");
                    string strShop = String.Format("{0:D03}", oShop.getShopNr());
                    string strSektion = "HISSHOP_" + strShop;
                    if (MiroRoNET.GetIni(strSektion, "AktivExport", "0", strIniShop) == "1")
                    {
                        m_slistIShopExportAktiv_WG.Add(strShop, null);
                        m_slistIShopExportAktiv_WGAktiv.Add(strShop, null);
                        String strWG = MiroRoNET.GetIni(strSektion, "dorraTor_WG", "", strIniShop);
                        // A shop's group list is only read if it contains a "-". Without one, the
                        // entry stays null, which means all groups.
                        if (strWG != String.Empty && strWG.Contains("-"))
                        {
                            m_slistIShopExportAktiv_WG[strShop] = getListeWG(strWG);
                        }
                        strWG = MiroRoNET.GetIni(strSektion, "dorraTor_WGAktiv", "", strIniShop);
                        if (strWG != String.Empty)
                        {
                            m_slistIShopExportAktiv_WGAktiv[strShop] = getListeWG(strWG);
                        }
                    }
                }

                if (odb_ARTDAT.OpenDatei("ARTDAT") != DBCode.__r4success ||
                    odb_ARTDAT.select("ARTDAT") != DBCode.__r4success)
                { return -2; }
                odb_ARTDAT.SetAutoAZ(false);

                if (odb_EAN_CODE.OpenDatei("EAN_CODE") != DBCode.__r4success ||
                    odb_EAN_CODE.select("EAN_CODE") != DBCode.__r4success)
                { return -3; }

                if (odb_OR_ARTIK.OpenDatei("OR_ARTIK") != DBCode.__r4success ||
                    odb_OR_ARTIK.select("OR_ARTIK") != DBCode.__r4success)
                { return -4; }

                if (odb_OR_CUSTP.OpenDatei("OR_CUSTP") != DBCode.__r4success ||
                    odb_OR_CUSTP.select("OR_CUSTP") != DBCode.__r4success)
                { return -5; }

                if (odb_ISHOPART.OpenDatei("ISHOPART") != DBCode.__r4success ||
                    odb_ISHOPART.select("ISHOPART") != DBCode.__r4success)
                { return -6; }

                if (odb_ISHOPATX.OpenDatei("ISHOPATX") != DBCode.__r4success ||
                    odb_ISHOPATX.select("ISHOPATX") != DBCode.__r4success)
                { return -7; }

                if (odb_ISHOPAKA.OpenDatei("ISHOPAKA") != DBCode.__r4success ||
                    odb_ISHOPAKA.select("ISHOPAKA") != DBCode.__r4success)
                { return -8; }
                string strFormatStringISkat = String.Format("{{0:D0{0}}}", odb_ISHOPAKA.GetFeldLen("KATEGORIE"));

                if (odb_WG2CUST.OpenDatei("WG2CUST") != DBCode.__r4success ||
                    odb_WG2CUST.select("WG2CUST") != DBCode.__r4success)
                { return -9; }

                if (odb_OR_ARTGR.OpenDatei("OR_ARTGR") != DBCode.__r4success ||
                    odb_OR_ARTGR.select("OR_ARTGR") != DBCode.__r4success)
                { return -10; }
                odb_OR_ARTGR.SetAutoAZ(false);

                if (odb_OR_ARSKU.OpenDatei("OR_ARSKU") != DBCode.__r4success ||
                    odb_OR_ARSKU.select("OR_ARSKU") != DBCode.__r4success)
                { return -10; }
                odb_OR_ARSKU.SetAutoAZ(false);

                if (odb_OR_WGRP.OpenDatei("OR_WGRP") != DBCode.__r4success ||
                    odb_OR_WGRP.select("OR_WGRP") != DBCode.__r4success)
                { return -11; }

                if (odb_OR_LIEF.OpenDatei("OR_LIEF") != DBCode.__r4success ||
                    odb_OR_LIEF.select("OR_LIEF") != DBCode.__r4success)
                { return -12; }

                if (odb_OR_FARB.OpenDatei("OR_FARB") != DBCode.__r4success ||
                    odb_OR_FARB.select("OR_FARB") != DBCode.__r4success)
                { return -13; }

                if (odb_OR_SAIS.OpenDatei("OR_SAIS") != DBCode.__r4success ||
                    odb_OR_SAIS.select("OR_SAIS") != DBCode.__r4success)
                { return -14; }

                if (odb_OR_LIKOR.OpenDatei("OR_LIKOR") != DBCode.__r4success ||
                    odb_OR_LIKOR.select("OR_LIKOR") != DBCode.__r4success)
                { return -15; }

                if (odb_OR_ARTPR.OpenDatei("OR_ARTPR") != DBCode.__r4success ||
                    odb_OR_ARTPR.select("OR_ARTPR") != DBCode.__r4success)
                { return -16; }

                Boolean bFirstRun = true;

                // Only a result of at least 1 starts processing. Any other result counts as "no
                // import file".
                if (ImportZipDelta(strUebergabeFirma, ref listImportArtikelDatei, ref listIgnoreArtikelDatei) >= 1)
                {
                    Int32 ii = listImportArtikelDatei.Count;

                    for (int i = 0; i < listImportArtikelDatei.Count; i++)
                    {

                        // Haendlerkonfiguration
                        iImportType = Convert.ToInt32(MiroRoNET.GetIni("DORRATOR",
                            String.Format("DORRATOR_IMPORTTYP_{0}",
                            strUbergabeFirmaINI), "0", strIni));

                        string strArtikelNrErsetzen = listImportArtikelDatei[i];

                        string strImportDatei = "";
                        string strImportDatei2 = "";
                        string strSicherungVerzeichnis = "";
                        string strImportVZ = "";
                        string strImportVZZip = "";
                        string strImportVerzeichnis = MiroRoNET.GetIni("DORRATOR",
                            String.Format("DORRATOR_IMPORTVERZEICHNIS_FIRMA_{0}",
                            strUbergabeFirmaINI), "", strIni);
                        if (strImportVerzeichnis.Length < 1)
                        {
                            TaldeVik.DBCode.Write_Prot(String.Format("Es wurde kein Importverzeichnis für Firma {0} gefunden!",
                                strUebergabeFirma), m_strORProtokoll, true);
                            return -1;
                        }
                        strSicherungVerzeichnis = strImportVerzeichnis + "Pricat";
                        strImportVZ = strImportVerzeichnis + "Bilder";
                        strImportVZZip = strSicherungVerzeichnis + @"\UNZIP";
                        strProtokollMailPfad = Path.GetDirectoryName(Path.GetDirectoryName(strImportVerzeichnis)) + @"\Protokolle";
                        if (!Directory.Exists(strProtokollMailPfad))
                        {
                            Directory.CreateDirectory(strProtokollMailPfad);
                        }
                        strProtokollMailPfad = strProtokollMailPfad + @"\";

                        if (strArtikelNrErsetzen != String.Empty)
                        {
                            DirectoryInfo oDirectoryInfo = new DirectoryInfo(strImportVZZip);
                            if (!oDirectoryInfo.Exists)
                            {
                                TaldeVik.DBCode.Write_Prot(String.Format("Auf das Importverzeichnis {0} für Firma {1} kann nicht zugegriffen werden!",
                                    strImportVZZip, strUebergabeFirma), m_strORProtokoll, true);
                                return -1;
                            }

                            FileInfo[] infos = null;

                            infos = oDirectoryInfo.GetFiles(strArtikelNrErsetzen);
                            if (infos.Length < 1)
                            {
                                strProtSumMail = "Keine Importdatei vorhanden";
                                TaldeVik.DBCode.Write_Prot(String.Format("Es wurde keine Importdatei für Firma {0} im Importverzeichnis {1}  gefunden!", strUebergabeFirma,
                                    strSicherungVerzeichnis), m_strORProtokoll, true);
                                return -1;
                            }

                            if (!Directory.Exists(strSicherungVerzeichnis + @"\sich\"))
                            {
                                try
                                {
                                    Directory.CreateDirectory(strSicherungVerzeichnis + @"\sich\");
                                }
                                catch (Exception ex)
                                {
                                    TaldeVik.DBCode.Write_Prot(ex.ToString(), m_strORProtokoll, true);
                                    return -1;
                                }
                            }
                            if (!Directory.Exists(strSicherungVerzeichnis + @"\sich_kein_Import\"))
                            {
                                try
                                {
                                    Directory.CreateDirectory(strSicherungVerzeichnis + @"\sich_kein_Import\");
                                }
                                catch (Exception ex)
                                {
                                    TaldeVik.DBCode.Write_Prot(ex.ToString(), m_strORProtokoll, true);
                                    return -1;
                                }
                            }
                            if (!Directory.Exists(strSicherungVerzeichnis + @"\sich_Fehler\"))
                            {
                                try
                                {
                                    Directory.CreateDirectory(strSicherungVerzeichnis + @"\sich_Fehler\");
                                }
                                catch (Exception ex)
                                {
                                    TaldeVik.DBCode.Write_Prot(ex.ToString(), m_strORProtokoll, true);
                                    return -1;
                                }
                            }
                            if (!Directory.Exists(strImportVZ + @"\sich\"))
                            {
                                try
                                {
                                    Directory.CreateDirectory(strImportVZ + @"\sich\");
                                }
                                catch (Exception ex)
                                {
                                    TaldeVik.DBCode.Write_Prot(ex.ToString(), m_strORProtokoll, true);
                                    return -1;
                                }
                            }
                            if (iImportType == 7 && !Directory.Exists(strImportVZ + @"\download\"))
                            {
                                try
                                {
                                    Directory.CreateDirectory(strImportVZ + @"\download\");
                                }
                                catch (Exception ex)
                                {
                                    TaldeVik.DBCode.Write_Prot(ex.ToString(), m_strORProtokoll, true);
                                    return -1;
                                }
                            }

                            if (bFirstRun)
                            {
                                ImportXML_bereinigeVerzeichnisse(strUbergabeFirmaINI, strIni, m_strORProtokoll, iImportType, strSicherungVerzeichnis,
                                    strImportVZ, strProtokollMailPfad);
                                bFirstRun = false;
                            }

                            if (!File.Exists(infos[0].FullName))
                            {
                                TaldeVik.DBCode.Write_Prot(String.Format("Die Datei {0} für Firma {1} kann nicht geladen werden!",
                                    infos[0].FullName, strUebergabeFirma), m_strORProtokoll, true);
                                return -1;
                            }

                            DateTime dtSicherung = System.DateTime.Now;

                            strImportDatei = infos[0].FullName;
                            strImportDatei2 = getDateinameSicherungPrefix(dtSicherung);

                            TaldeVik.DBCode.Write_Prot(String.Format("Start Import für Datei {0}", strImportDatei), m_strORProtokoll, true);
                            // Files in the ignore list have a newer complete export. Type 0 still
                            // processes their deleted-articles section; other types only back up
                            // the file.
                            if (!listIgnoreArtikelDatei.Contains(strArtikelNrErsetzen))
                            {
                                if (iImportType == 0)
                                {
                                    TaldeVik.DBCode.Write_Prot(String.Format("Kein Stammdaten-Import für Datei {0} da es einen neueren Komplettexport gibt. Es wird nur der Bereich \"GeloeschteArtikel\" verarbeitet! Die Datei wird unter \"sich_kein_Import\" gesichert!",
                                                strImportDatei), m_strORProtokoll, true);
                                }
                                else
                                {
                                    TaldeVik.DBCode.Write_Prot(String.Format("Kein Import für Datei {0} da es einen neueren Komplettexport gibt. Die Datei wird unter \"sich_kein_Import\" gesichert!",
                                                strImportDatei), m_strORProtokoll, true);
                                    SicherungImportdatei(iImportType, strImportDatei, strImportDatei2,
                                                strSicherungVerzeichnis, 1, m_strORProtokoll);
                                    continue;
                                }
                            }
                        }

                        // The minimum stock per size is read per company, and 0 disables the
                        // check.
                        m_iMinBestandProGroesse = Convert.ToInt32(MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_MIN_BESTAND_PRO_GROESSE_FIRMA_{0}",
                                strUbergabeFirmaINI), "0", strIni));

                        string strFirmaNr = String.Format(m_strFormatStringFirma, 1);

                        if (isCSVBestand(strArtikelNrErsetzen, iImportType))
                        {
                            if (MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_IMPORTCSVBESTAND_{0}", strUbergabeFirmaINI), 0, strIni) > 0)
                            {
                                ImportXML_importCSVBestand(iImportType, strUebergabeFirma, strFirmaNr, strImportDatei, strImportDatei2,
                                    strSicherungVerzeichnis, m_iMinBestandProGroesse, ref _waitForm);
                            }
                            else
                            {
                                TaldeVik.DBCode.Write_Prot(String.Format("Kein Import für Datei {0} da CSV-Bestandimport nicht aktiv für Händler {1}. Die Datei wird unter \"sich_kein_Import\" gesichert!",
                                        strImportDatei, strUebergabeFirma), m_strORProtokoll, true);
                                SicherungImportdatei(iImportType, strImportDatei, strImportDatei2,
                                    strSicherungVerzeichnis, 1, m_strORProtokoll);
                            }
                        }
                        else
                        {
                            AI_dorraTorDataExport ORData = null;

                            // Modell
                            Boolean bUpdate = false;
                            Boolean bSchreibeARTDATwarUpdate = false;

                            m_iMaxGroesse = AI_Einstellungen.MaxGroesse;
                            // Groessenstamm ermittelt Groessengaenge nach EAS
                            SortedList<UInt32, List<Int32>> slistEASgg = new SortedList<uint, List<int>>();
                            List<Int32> listGrgStd = null;
                            List<List<Int32>> listGgRep = new List<List<int>>();
                            List<Int32> listPruefungGroessenOhneSort = new List<int>();
                            AI_Artikel OArt = null;

                            m_iZaehlerGesamt = 0;
                            m_iZaehlerErfolgreich = 0;
                            m_iZaehlerNeuanlage = 0;
                            m_iZaehlerAktualisierung = 0;
                            m_iZaehlerBestand = 0;
                            m_iAnzahlNeuanlageMax = MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_ANZAHLNEUANLAGEMAX_{0}",
                                strUbergabeFirmaINI), 0, strIni);
                            // A per-company value of 0 falls back to the global limit for new
                            // articles.
                            if (m_iAnzahlNeuanlageMax == 0)
                            {
                                m_iAnzahlNeuanlageMax = MiroRoNET.GetIni("DORRATOR", "DORRATOR_ANZAHLNEUANLAGEMAX", 0, strIni);
                            }
                            m_iBildNummerGleichArtikelNr = Convert.ToInt32(MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_BILDNUMMER_GLEICH_ARTIKELNUMMER_{0}",
                                strUbergabeFirmaINI), "0", strIni));
                            iMapping_ERPWarengruppe = Convert.ToInt32(MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_MAPPINGERP2HIS_WARENGRUPPE_{0}",
                                strUbergabeFirmaINI), "0", strIni));

                            if (iMapping_ERPWarengruppe == 3)
                            {
                                iPosWarengruppeInArtNr = Convert.ToInt32(MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_WARENGRUPPEINARTIKELNRVONPOS_{0}",
                                strUbergabeFirmaINI), "0", strIni));
                                iLenWarengruppeInArtNr = Convert.ToInt32(MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_WARENGRUPPEINARTIKELNRLAENGE_{0}",
                                strUbergabeFirmaINI), "0", strIni));
                            }
                            iMapping_ERPHersteller = Convert.ToInt32(MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_MAPPINGERP2HIS_HERSTELLER_{0}",
                                strUbergabeFirmaINI), "0", strIni));
                            iMapping_ERPFarbe = Convert.ToInt32(MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_MAPPINGERP2HIS_FARBE_{0}",
                                strUbergabeFirmaINI), "0", strIni));
                            iMapping_ERPSaison = Convert.ToInt32(MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_MAPPINGERP2HIS_SAISON_{0}",
                                strUbergabeFirmaINI), "0", strIni));
                            string strIniSaisonUnbekannt = MiroRoNET.GetIni("DORRATOR",
                                "DORRATOR_SAISONNR_UNBEKANNT", "", strIni);
                            iProtLevel = Convert.ToInt32(MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_PROTOKOLLFORTSCHRITT_{0}",
                                strUbergabeFirmaINI), "0", strIni));
                            String strIniNeu = MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_PROT_IARTNR_NEU_{0}",
                                strUbergabeFirmaINI), "", strIni);
                            if (strIniNeu == String.Empty)
                            {
                                strIniNeu = MiroRoNET.GetIni("DORRATOR",
                                    "DORRATOR_PROT_IARTNR_NEU", "0", strIni);
                            }
                            iProtIArtNrNeu = Convert.ToInt32(strIniNeu);
                            // komplette Bestände Firma/Löschung vor Import aller Artikel (nicht reimport)
                            String StrIni_BestandLoeschen_Komplett_OR_ARTIK = MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_BESTANDLOESCHEN_KOMPLETT_OR_ARTIK_{0}", strUbergabeFirmaINI), "", strIni);
                            if (StrIni_BestandLoeschen_Komplett_OR_ARTIK == String.Empty)
                            {
                                StrIni_BestandLoeschen_Komplett_OR_ARTIK = MiroRoNET.GetIni("DORRATOR", "DORRATOR_BESTANDLOESCHEN_KOMPLETT_OR_ARTIK", "0", strIni);
                            }
                            m_iBestandLoeschen_Komplett_OR_ARTIK = Convert.ToInt32(StrIni_BestandLoeschen_Komplett_OR_ARTIK);
                            // In Meltatro mode this delete option is forced off.
                            if (bMeltatro && m_iBestandLoeschen_Komplett_OR_ARTIK > 0)
                            {
                                TaldeVik.DBCode.Write_Prot(String.Format("Einstellung \"DORRATOR_BESTANDLOESCHEN_KOMPLETT_OR_ARTIK\" wird im Modus Meltatro nicht unterstützt. Die Option wird deaktiviert!"), m_strORProtokoll, true);
                                m_iBestandLoeschen_Komplett_OR_ARTIK = 0;
                            }
                            m_iBestandLoeschen_Komplett_OR_ARTIK_MaxAnzFilSeek = MiroRoNET.GetIni("DORRATOR",
                                "DORRATOR_BESTANDLOESCHEN_KOMPLETT_OR_ARTIK_MAXANZFILSEEK",
                                m_iBestandLoeschen_Komplett_OR_ARTIK_MaxAnzFilSeek, strIni);
                            // komplette Bestände Firma/Löschung nach Import aller Artikel (nicht reimport)
                            String StrIni_BestandLoeschenNeu_Komplett = MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_BESTANDLOESCHENNEU_KOMPLETT_{0}", strUbergabeFirmaINI), "", strIni);
                            if (StrIni_BestandLoeschenNeu_Komplett == String.Empty)
                            {
                                StrIni_BestandLoeschenNeu_Komplett = MiroRoNET.GetIni("DORRATOR", "DORRATOR_BESTANDLOESCHENNEU_KOMPLETT", "0", strIni);
                            }
                            m_iBestandLoeschenNeu_Komplett = Convert.ToInt32(StrIni_BestandLoeschenNeu_Komplett);
                            if (bMeltatro && m_iBestandLoeschenNeu_Komplett > 0)
                            {
                                TaldeVik.DBCode.Write_Prot(String.Format("Einstellung \"DORRATOR_BESTANDLOESCHENNEU_KOMPLETT\" wird im Modus Meltatro noch nicht unterstützt. Die Option wird deaktiviert!"), m_strORProtokoll, true);
                                m_iBestandLoeschenNeu_Komplett = 0;
                            }
                            // Bestände Firma/Löschung vor Import einzelner Artikel (Delta-Import)
                            String StrIni_BestandLoeschenNeu_Update = MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_BESTANDLOESCHENNEU_UPDATE_{0}", strUbergabeFirmaINI), "", strIni);
                            if (StrIni_BestandLoeschenNeu_Update == String.Empty)
                            {
                                StrIni_BestandLoeschenNeu_Update = MiroRoNET.GetIni("DORRATOR", "DORRATOR_BESTANDLOESCHENNEU_UPDATE", "0", strIni);
                            }
                            m_iBestandLoeschenNeu_Update = Convert.ToInt32(StrIni_BestandLoeschenNeu_Update);
                            if (bMeltatro && m_iBestandLoeschenNeu_Update > 0)
                            {
                                TaldeVik.DBCode.Write_Prot(String.Format("Einstellung \"DORRATOR_BESTANDLOESCHENNEU_UPDATE\" wird im Modus Meltatro noch nicht unterstützt. Die Option wird deaktiviert!"), m_strORProtokoll, true);
                                m_iBestandLoeschenNeu_Update = 0;
                            }
                            String StrIni_PreisgruppenNeu = MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_PREISGRUPPENNEU_{0}", strUbergabeFirmaINI), "", strIni);
                            if (StrIni_PreisgruppenNeu == String.Empty)
                            {
                                StrIni_PreisgruppenNeu = MiroRoNET.GetIni("DORRATOR", "DORRATOR_PREISGRUPPENNEU", "0", strIni);
                            }
                            iPreisgruppenNeu = Convert.ToInt32(StrIni_PreisgruppenNeu);
                            String StrIni_iArtNr_ArtikelNr = MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_AENDERUNG_IARTNR_ARTIKELNR_{0}", strUbergabeFirmaINI), "", strIni);
                            if (StrIni_iArtNr_ArtikelNr == String.Empty)
                            {
                                StrIni_iArtNr_ArtikelNr = MiroRoNET.GetIni("DORRATOR", "DORRATOR_AENDERUNG_IARTNR_ARTIKELNR", "0", strIni);
                            }
                            m_iAenderung_IArtNr_ArtikelNr = Convert.ToInt32(StrIni_iArtNr_ArtikelNr);
                            String StrIni_ImportArtikelMehrfach = MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_IMPORTARTIKELMEHRFACH_{0}", strUbergabeFirmaINI), "", strIni);
                            if (StrIni_ImportArtikelMehrfach == String.Empty)
                            {
                                StrIni_ImportArtikelMehrfach = MiroRoNET.GetIni("DORRATOR", "DORRATOR_IMPORTARTIKELMEHRFACH", "0", strIni);
                            }
                            m_iImportArtikelMehrfach = Convert.ToInt32(StrIni_ImportArtikelMehrfach);
                            String StrIni_KorrekturSortierungGroessen = MiroRoNET.GetIni("DORRATOR",
                                String.Format("DORRATOR_KORREKTURSORTIERUNGGROESSEN_{0}", strUbergabeFirmaINI), "", strIni);
                            if (StrIni_KorrekturSortierungGroessen == String.Empty)
                            {
                                StrIni_KorrekturSortierungGroessen = MiroRoNET.GetIni("DORRATOR", "DORRATOR_KORREKTURSORTIERUNGGROESSEN", "0", strIni);
                            }
                            m_iKorrekturSortierungGroessen = Convert.ToInt32(StrIni_KorrekturSortierungGroessen);
                            m_iKorrekturSortierungGroessen_Prot = MiroRoNET.GetIni("DORRATOR",
                                "DORRATOR_KORREKTURSORTIERUNGGROESSEN_PROT", 0, strIni);
                            // Größengänge ohne Prüfung der Größensortierung
                            String[] strPruefungGroessenOhneSort = MiroRoNET.GetIni("DORRATOR",
                                "DORRATOR_GROESSENGANGOHNESORTPRUEF", "", strIni).Split(',');
                            foreach (String strGGOSP in strPruefungGroessenOhneSort)
                            {
                                if (strGGOSP.Trim() == String.Empty)
                                {
                                    continue;
                                }
                                if (strGGOSP.Contains("-"))
                                {
                                    Int32 iGroessengangOhneSortPruefVon = 0;
                                    Int32 iGroessengangOhneSortPruefBis = 0;
                                    if (Int32.TryParse(strGGOSP.Substring(0, strGGOSP.IndexOf("-")).Trim(), out iGroessengangOhneSortPruefVon) &&
                                        Int32.TryParse(strGGOSP.Substring(strGGOSP.IndexOf("-") + 1).Trim(), out iGroessengangOhneSortPruefBis) &&
                                        iGroessengangOhneSortPruefVon > 0 && iGroessengangOhneSortPruefBis > 0 &&
                                        iGroessengangOhneSortPruefVon <= iGroessengangOhneSortPruefBis)
                                    {
                                        // A range such as "10-12" adds 10, 11 and 12. Ranges with
                                        // zero, negative values or a start above the end are
                                        // ignored.
                                        for (int iGroessengangOhneSortPruef = iGroessengangOhneSortPruefVon; iGroessengangOhneSortPruef <= iGroessengangOhneSortPruefBis; iGroessengangOhneSortPruef++)
                                        {
                                            if (!listPruefungGroessenOhneSort.Contains(iGroessengangOhneSortPruef))
                                            {
                                                listPruefungGroessenOhneSort.Add(iGroessengangOhneSortPruef);
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    Int32 iGroessengangOhneSortPruef = 0;
                                    if (Int32.TryParse(strGGOSP, out iGroessengangOhneSortPruef) &&
                                        iGroessengangOhneSortPruef > 0)
                                    {
                                        if (!listPruefungGroessenOhneSort.Contains(iGroessengangOhneSortPruef))
                                        {
                                            listPruefungGroessenOhneSort.Add(iGroessengangOhneSortPruef);
                                        }
                                    }
                                }
                            }
                            double dMindiffGrundpreis = MiroRoNET.GetIni("DORRATOR",
                                "DORRATOR_HINWEIS_HAENDLERVK_MINDIFFEUR", 1.0, strIni);
                            strORProtokoll_GLN = MiroRoNET.GetIni("DORRATOR", "DORRATOR_FEHLGLNPROT_PFAD", "", strIni);
                            if (strORProtokoll_GLN != String.Empty && Directory.Exists(strORProtokoll_GLN))
                            {
                                if (!strORProtokoll_GLN.EndsWith(@"\"))
                                {
                                    strORProtokoll_GLN = strORProtokoll_GLN + @"\";
                                }
                                // There is one GLN protocol file per day, named from the start
                                // time as GLN_yyyy-MM-dd.csv. The header is only written when the
                                // file is new.
                                strORProtokoll_GLN = strORProtokoll_GLN + String.Format("GLN_{0:D04}-{1:D02}-{2:D02}.csv", dtNow.Year, dtNow.Month, dtNow.Day);
                                if (!File.Exists(strORProtokoll_GLN))
                                {
                                    try
                                    {
                                        TaldeVik.DBCode.Write_Prot(String.Format(";{0};{1};{2};{3};{4}",
                                            "GLN",
                                            "MarkeName",
                                            "Firma",
                                            "GTIN",
                                            "H-ArtikelNr"
                                            ),
                                            strORProtokoll_GLN, true);
                                    }
                                    catch
                                    {
                                    }
                                }
                            }
                            else
                            {
                                strORProtokoll_GLN = "";
                            }

                            if (m_oReimportORData == null)
                            {
                                // nur beim Start der Datei
                                iMdlStep++;

                                // The file is read and converted for every import (both stock
                                // deletion modes); a reimport brings its data along instead.
                                {
                                    try
                                    {
                                        StreamReader oReader = null;
                                        XmlSerializer serializerArt;
                                        FileStream ofsArt;
                                        Boolean bLeseXML = false;
                                        switch (iImportType)
                                        {
                                            case 0: // dorraTor
                                                bLeseXML = true;
                                                break;
                                            case 1: // Renbelor
                                                _waitForm.MeldText = getWaitMeldText_ImportXML(i, ii, strArtikelNrErsetzen, iMdlStep, iMdlLast, "Konvertiere Renbelor-Daten");
                                                AI_RenbelorImport oRenbelorImport = new AI_RenbelorImport();
                                                oRenbelorImport.setTestModus(true);
                                                if (oRenbelorImport.ToAI_dorraTorDataExport(strImportDatei, strUebergabeFirma, m_strORProtokoll, out ORData,
                                                        ref _waitForm) != 0 || ORData == null)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("Datei {0} konnte nicht konvertiert werden! Die Datei wird unter \"sich_Fehler\" gesichert!",
                                                        strImportDatei), m_strORProtokoll, true);
                                                    SicherungImportdatei(iImportType, strImportDatei, strImportDatei2,
                                                        strSicherungVerzeichnis, 2, m_strORProtokoll);
                                                    return -1;
                                                }
                                                break;
                                            case 2: // Valviza
                                                _waitForm.MeldText = getWaitMeldText_ImportXML(i, ii, strArtikelNrErsetzen, iMdlStep, iMdlLast, "Konvertiere Valviza-Daten");
                                                AI_ValvizaImport oValvizaImport = new AI_ValvizaImport();
                                                oValvizaImport.setTestModus(true);
                                                if (oValvizaImport.ToAI_dorraTorDataExport(strImportDatei, strUebergabeFirma, m_strORProtokoll, out ORData,
                                                        ref _waitForm) != 0 || ORData == null)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("Datei {0} konnte nicht konvertiert werden! Die Datei wird unter \"sich_Fehler\" gesichert!",
                                                        strImportDatei), m_strORProtokoll, true);
                                                    SicherungImportdatei(iImportType, strImportDatei, strImportDatei2,
                                                        strSicherungVerzeichnis, 2, m_strORProtokoll);
                                                    return -1;
                                                }
                                                break;
                                            case 3: // Fee
                                                _waitForm.MeldText = getWaitMeldText_ImportXML(i, ii, strArtikelNrErsetzen, iMdlStep, iMdlLast, "Konvertiere FEE-Daten");
                                                AI_FeeImport oFeeImport = new AI_FeeImport();
                                                oFeeImport.setTestModus(true);
                                                if (oFeeImport.ToAI_dorraTorDataExport(strImportDatei, strUebergabeFirma, m_strORProtokoll, out ORData,
                                                        ref _waitForm) != 0)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("Datei {0} konnte nicht konvertiert werden! Die Datei wird unter \"sich_Fehler\" gesichert!",
                                                        strImportDatei), m_strORProtokoll, true);
                                                    SicherungImportdatei(iImportType, strImportDatei, strImportDatei2,
                                                        strSicherungVerzeichnis, 2, m_strORProtokoll);
                                                    return -1;
                                                }
                                                if (bNurMapping)
                                                {
                                                    // Datei verschieben
                                                    if (File.Exists(strImportDatei))
                                                    {
                                                        try
                                                        {
                                                            File.Move(strImportDatei, String.Format(@"{0}\sich\{1}_{2}", strSicherungVerzeichnis,
                                                                strImportDatei2, Path.GetFileName(strImportDatei)));
                                                        }
                                                        catch (Exception ex)
                                                        {
                                                            TaldeVik.DBCode.Write_Prot(ex.ToString(), m_strORProtokoll, true);
                                                        }
                                                    }

                                                    return 0;
                                                }
                                                // konvertieren
                                                if (ORData == null)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("Es konnten keine Artikel mit korrekten Stammdaten und ausreichendem Bestand in Datei {0} ermittelt werden",
                                                        strImportDatei), m_strORProtokoll, true);
                                                    // Datei verschieben
                                                    if (File.Exists(strImportDatei))
                                                    {
                                                        try
                                                        {
                                                            File.Move(strImportDatei, String.Format(@"{0}\sich\{1}_{2}",
                                                                strSicherungVerzeichnis, strImportDatei2, Path.GetFileName(strImportDatei)));
                                                        }
                                                        catch (Exception ex)
                                                        {
                                                            TaldeVik.DBCode.Write_Prot(ex.ToString(), m_strORProtokoll, true);
                                                        }
                                                    }

                                                    return -1;
                                                }
                                                break;
                                            case 4: // Valtalia
                                                _waitForm.MeldText = getWaitMeldText_ImportXML(i, ii, strArtikelNrErsetzen, iMdlStep, iMdlLast, "Konvertiere Valtalia-Daten");
                                                AI_ValtaliaImport oValtaliaImport = new AI_ValtaliaImport();
                                                oValtaliaImport.setTestModus(true);
                                                if (oValtaliaImport.ToAI_dorraTorDataExport(strImportDatei, strUebergabeFirma, m_strORProtokoll, out ORData,
                                                        ref _waitForm) != 0)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("Datei {0} konnte nicht konvertiert werden! Die Datei wird unter \"sich_Fehler\" gesichert!",
                                                        strImportDatei), m_strORProtokoll, true);
                                                    SicherungImportdatei(iImportType, strImportDatei, strImportDatei2,
                                                        strSicherungVerzeichnis, 2, m_strORProtokoll);
                                                    return -1;
                                                }
                                                if (bNurMapping)
                                                {
                                                    // Datei verschieben
                                                    foreach (String strValtaliaDatei in Directory.GetFiles(Path.GetDirectoryName(strImportDatei),
                                                        String.Format("{0}.*", Path.GetFileNameWithoutExtension(strImportDatei))))
                                                    {
                                                        if (File.Exists(strValtaliaDatei))
                                                        {
                                                            try
                                                            {
                                                                File.Move(strValtaliaDatei, String.Format(@"{0}\sich\{1}_{2}", strSicherungVerzeichnis,
                                                                    strImportDatei2, Path.GetFileName(strValtaliaDatei)));
                                                            }
                                                            catch (Exception ex)
                                                            {
                                                                TaldeVik.DBCode.Write_Prot(ex.ToString(), m_strORProtokoll, true);
                                                            }
                                                        }
                                                    }
                                                    return 0;
                                                }
                                                // konvertieren
                                                if (ORData == null)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("Es konnten keine Artikel mit korrekten Stammdaten und ausreichendem Bestand in Datei {0} ermittelt werden",
                                                        strImportDatei), m_strORProtokoll, true);
                                                    // Datei verschieben
                                                    foreach (String strValtaliaDatei in Directory.GetFiles(Path.GetDirectoryName(strImportDatei),
                                                        String.Format("{0}.*", Path.GetFileNameWithoutExtension(strImportDatei))))
                                                    {
                                                        if (File.Exists(strValtaliaDatei))
                                                        {
                                                            try
                                                            {
                                                                File.Move(strValtaliaDatei, String.Format(@"{0}\sich\{1}_{2}", strSicherungVerzeichnis,
                                                                    strImportDatei2, Path.GetFileName(strValtaliaDatei)));
                                                            }
                                                            catch (Exception ex)
                                                            {
                                                                TaldeVik.DBCode.Write_Prot(ex.ToString(), m_strORProtokoll, true);
                                                            }
                                                        }
                                                    }
                                                    return -1;
                                                }
                                                break;
                                            case 5: // Futura
                                                _waitForm.MeldText = getWaitMeldText_ImportXML(i, ii, strArtikelNrErsetzen, iMdlStep, iMdlLast, "Konvertiere Futura-Daten");
                                                AI_FuturaImport oFuturaImport = new AI_FuturaImport(bNurMapping, bFuturaVollimport, strSicherungVerzeichnis);
                                                oFuturaImport.ToAI_dorraTorDataExport(strImportDatei, strUebergabeFirma, m_strORProtokoll, out ORData,
                                                        ref _waitForm);
                                                if (bNurMapping)
                                                {
                                                    return 0;
                                                }
                                                // konvertieren
                                                if (ORData == null)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("Es konnten keine Artikel mit korrekten Stammdaten ermittelt werden",
                                                        strImportDatei), m_strORProtokoll, true);
                                                    return -1;
                                                }
                                                break;
                                            case 6: // Selritia
                                                _waitForm.MeldText = getWaitMeldText_ImportXML(i, ii, strArtikelNrErsetzen, iMdlStep, iMdlLast, "Konvertiere Selritia-Daten");
                                                AI_SelritiaImport oSelritiaImport = new AI_SelritiaImport();
                                                oSelritiaImport.setTestModus(true);
                                                if (oSelritiaImport.ToAI_dorraTorDataExport(strImportDatei, strUebergabeFirma, m_strORProtokoll, out ORData,
                                                        ref _waitForm) != 0)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("Datei {0} konnte nicht konvertiert werden! Die Datei wird unter \"sich_Fehler\" gesichert!",
                                                        strImportDatei), m_strORProtokoll, true);
                                                    SicherungImportdatei(iImportType, strImportDatei, strImportDatei2,
                                                        strSicherungVerzeichnis, 2, m_strORProtokoll);
                                                    return -1;
                                                }
                                                if (bNurMapping)
                                                {
                                                    // Datei verschieben
                                                    if (File.Exists(strImportDatei))
                                                    {
                                                        try
                                                        {
                                                            File.Move(strImportDatei, String.Format(@"{0}\sich\{1}_{2}", strSicherungVerzeichnis,
                                                                strImportDatei2, Path.GetFileName(strImportDatei)));
                                                        }
                                                        catch (Exception ex)
                                                        {
                                                            TaldeVik.DBCode.Write_Prot(ex.ToString(), m_strORProtokoll, true);
                                                        }
                                                    }

                                                    return 0;
                                                }
                                                // konvertieren
                                                if (ORData == null)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("Es konnten keine Artikel mit korrekten Stammdaten und ausreichendem Bestand in Datei {0} ermittelt werden",
                                                        strImportDatei), m_strORProtokoll, true);
                                                    // Datei verschieben
                                                    if (File.Exists(strImportDatei))
                                                    {
                                                        try
                                                        {
                                                            File.Move(strImportDatei, String.Format(@"{0}\sich\{1}_{2}", strSicherungVerzeichnis,
                                                                strImportDatei2, Path.GetFileName(strImportDatei)));
                                                        }
                                                        catch (Exception ex)
                                                        {
                                                            TaldeVik.DBCode.Write_Prot(ex.ToString(), m_strORProtokoll, true);
                                                        }
                                                    }

                                                    return -1;
                                                }
                                                break;
                                            case 7: // Tradebyte
                                                _waitForm.MeldText = getWaitMeldText_ImportXML(i, ii, strArtikelNrErsetzen, iMdlStep, iMdlLast, "Konvertiere Tradebyte-Daten");
                                                AI_TradebyteImport oTradebyteImport = new AI_TradebyteImport();
                                                oTradebyteImport.setTestModus(true);
                                                if (oTradebyteImport.ToAI_dorraTorDataExport(strImportDatei, strUebergabeFirma, m_strORProtokoll, out ORData,
                                                        ref _waitForm) != 0)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("Datei {0} konnte nicht konvertiert werden! Die Datei wird unter \"sich_Fehler\" gesichert!",
                                                        strImportDatei), m_strORProtokoll, true);
                                                    SicherungImportdatei(iImportType, strImportDatei, strImportDatei2,
                                                        strSicherungVerzeichnis, 2, m_strORProtokoll);
                                                    return -1;
                                                }
                                                if (bNurMapping)
                                                {
                                                    // Datei verschieben
                                                    if (File.Exists(strImportDatei))
                                                    {
                                                        try
                                                        {
                                                            File.Move(strImportDatei, String.Format(@"{0}\sich\{1}_{2}", strSicherungVerzeichnis,
                                                                strImportDatei2, Path.GetFileName(strImportDatei)));
                                                            if (File.Exists(HisTradebyteImport.AI_TradebyteImport.getDateinameTBSTOCK(strImportDatei)))
                                                            {
                                                                File.Move(HisTradebyteImport.AI_TradebyteImport.getDateinameTBSTOCK(strImportDatei),
                                                                    String.Format(@"{0}\sich\{1}_{2}", strSicherungVerzeichnis,
                                                                    strImportDatei2, HisTradebyteImport.AI_TradebyteImport.getDateinameTBSTOCK(Path.GetFileName(strImportDatei))));
                                                            }
                                                        }
                                                        catch (Exception ex)
                                                        {
                                                            TaldeVik.DBCode.Write_Prot(ex.ToString(), m_strORProtokoll, true);
                                                        }
                                                    }

                                                    return 0;
                                                }
                                                // konvertieren
                                                if (ORData == null)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("Es konnten keine Artikel mit korrekten Stammdaten und ausreichendem Bestand in Datei {0} ermittelt werden",
                                                        strImportDatei), m_strORProtokoll, true);
                                                    // Datei verschieben
                                                    if (File.Exists(strImportDatei))
                                                    {
                                                        try
                                                        {
                                                            File.Move(strImportDatei, String.Format(@"{0}\sich\{1}_{2}", strSicherungVerzeichnis,
                                                                strImportDatei2, Path.GetFileName(strImportDatei)));
                                                            if (File.Exists(HisTradebyteImport.AI_TradebyteImport.getDateinameTBSTOCK(strImportDatei)))
                                                            {
                                                                File.Move(HisTradebyteImport.AI_TradebyteImport.getDateinameTBSTOCK(strImportDatei),
                                                                    String.Format(@"{0}\sich\{1}_{2}", strSicherungVerzeichnis,
                                                                    strImportDatei2, HisTradebyteImport.AI_TradebyteImport.getDateinameTBSTOCK(Path.GetFileName(strImportDatei))));
                                                            }
                                                        }
                                                        catch (Exception ex)
                                                        {
                                                            TaldeVik.DBCode.Write_Prot(ex.ToString(), m_strORProtokoll, true);
                                                        }
                                                    }

                                                    return -1;
                                                }
                                                break;
                                            case 8: // Modehaus
                                                _waitForm.MeldText = getWaitMeldText_ImportXML(i, ii, strArtikelNrErsetzen, iMdlStep, iMdlLast, "Konvertiere Modehaus-Daten");
                                                NortaLia.NortaLia oModehausImport = new NortaLia.NortaLia();
                                                oModehausImport.setTestModus(true);
                                                if (oModehausImport.ToAI_dorraTorDataExport(strImportDatei, strUebergabeFirma, m_strORProtokoll, out ORData,
                                                        ref _waitForm) != 0)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("Datei {0} konnte nicht konvertiert werden! Die Datei wird unter \"sich_Fehler\" gesichert!",
                                                        strImportDatei), m_strORProtokoll, true);
                                                    SicherungImportdatei(iImportType, strImportDatei, strImportDatei2,
                                                        strSicherungVerzeichnis, 2, m_strORProtokoll);
                                                    return -1;
                                                }
                                                if (bNurMapping)
                                                {
                                                    // Datei verschieben
                                                    if (File.Exists(strImportDatei))
                                                    {
                                                        try
                                                        {
                                                            File.Move(strImportDatei, String.Format(@"{0}\sich\{1}_{2}", strSicherungVerzeichnis,
                                                                strImportDatei2, Path.GetFileName(strImportDatei)));
                                                        }
                                                        catch (Exception ex)
                                                        {
                                                            TaldeVik.DBCode.Write_Prot(ex.ToString(), m_strORProtokoll, true);
                                                        }
                                                    }

                                                    return 0;
                                                }
                                                // konvertieren
                                                if (ORData == null)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("Es konnten keine Artikel mit korrekten Stammdaten und ausreichendem Bestand in Datei {0} ermittelt werden",
                                                        strImportDatei), m_strORProtokoll, true);
                                                    // Datei verschieben
                                                    if (File.Exists(strImportDatei))
                                                    {
                                                        try
                                                        {
                                                            File.Move(strImportDatei, String.Format(@"{0}\sich\{1}_{2}", strSicherungVerzeichnis,
                                                                strImportDatei2, Path.GetFileName(strImportDatei)));
                                                        }
                                                        catch (Exception ex)
                                                        {
                                                            TaldeVik.DBCode.Write_Prot(ex.ToString(), m_strORProtokoll, true);
                                                        }
                                                    }

                                                    return -1;
                                                }
                                                break;
                                            default:
                                                // dorraTor-Datei
                                                bLeseXML = iImportType == 9999;
                                                break;
                                        }
                                        if (bLeseXML)
                                        {
                                            _waitForm.MeldText = getWaitMeldText_ImportXML(i, ii, strArtikelNrErsetzen, iMdlStep, iMdlLast, "Lese XML-Datei");
                                            oReader = null;
                                            serializerArt = new XmlSerializer(typeof(AI_dorraTorDataExport));
                                            // OpenOrCreate creates an empty file if the path is
                                            // missing, so deserialisation then fails and the catch
                                            // backs the file up.
                                            ofsArt = new FileStream(strImportDatei, FileMode.OpenOrCreate);
                                            if (m_iBildNummerGleichArtikelNr == 1)
                                            {
                                                // With image number equal to article number, the
                                                // file is read with the system code page, not the
                                                // reader's default detection.
                                                oReader = new StreamReader(ofsArt, Encoding.Default);
                                            }
                                            else
                                            {
                                                oReader = new StreamReader(ofsArt);
                                            }
                                            XmlReaderSettings oXmlSettings = new XmlReaderSettings();
                                            // DTD processing is prohibited and no resolver is set,
                                            // so the document cannot pull in external entities.
                                            oXmlSettings.DtdProcessing = DtdProcessing.Prohibit;
                                            oXmlSettings.XmlResolver = null;

                                            try
                                            {
                                                // Artikel holen
                                                ORData = (AI_dorraTorDataExport)serializerArt.Deserialize(XmlReader.Create(oReader, oXmlSettings));

                                                ofsArt.Close();
                                                oReader.Close();
                                            }
                                            catch (Exception ex)
                                            {
                                                ofsArt.Close();
                                                oReader.Close();
                                                TaldeVik.DBCode.Write_Prot(String.Format("Die Datei {0} konnte nicht deserialisert werden! Die Datei wird unter \"sich_Fehler\" gesichert! Fehler: {1}",
                                                    strImportDatei, ex.Message.ToString()), m_strORProtokoll, true);
                                                SicherungImportdatei(iImportType, strImportDatei, strImportDatei2,
                                                    strSicherungVerzeichnis, 2, m_strORProtokoll);
                                                continue;
                                            }
                                        }
                                    }
                                    catch (Exception ex)
                                    {
                                        TaldeVik.DBCode.Write_Prot(String.Format("Die Datei {0} konnte nicht deserialisert werden! Die Datei wird unter \"sich_Fehler\" gesichert! Fehler: {1}", strImportDatei, ex.Message.ToString()), m_strORProtokoll, true);
                                        SicherungImportdatei(iImportType, strImportDatei, strImportDatei2,
                                            strSicherungVerzeichnis, 2, m_strORProtokoll);
                                        continue;
                                    }
                                }
                            }
                            else
                            {
                                ORData = m_oReimportORData;
                            }

                            // Sicherung der Importdatei
                            SicherungImportdatei(iImportType, strImportDatei, strImportDatei2,
                                strSicherungVerzeichnis, listIgnoreArtikelDatei.Contains(strArtikelNrErsetzen) ? 0 : 1, m_strORProtokoll);

                            // Schnittstellenversion
                            Int32 iVorgabeVersion = Convert.ToInt32(strVersion);
                            Int32 iVersion = Convert.ToInt32(ORData.dorraTor);
                            // A file older than the required interface version stops the whole
                            // import with -1.
                            if (iVorgabeVersion > iVersion)
                            {
                                TaldeVik.DBCode.Write_Prot(String.Format("Fehler: Die Datei {0} ({1}) entspricht nicht mehr der Anforderung der Schnittstellenversion {2}!",
                                    strImportDatei, ORData.dorraTor, strVersion), m_strORProtokoll, true);
                                return -1;
                            }

                            // Prüfung Update aus Datei
                            bUpdate = ORData.Update == "1";
                            if (!bUpdate)
                            {
                                // A complete export has one more step, for the stock cleanup, and
                                // the progress text needs to count it.
                                iMdlLast = iMdlFile + 1;
                            }

                            //prüfen, ob Händler in Datei übereinstimmt
                            if (Convert.ToInt32(ORData.ShopDaten.OR_Firma) != Convert.ToInt32(strUebergabeFirma))
                            {
                                TaldeVik.DBCode.Write_Prot(String.Format("Fehler: <OR_Firma>{0}</OR_Firma> in XML-Datei entspricht nicht der Übergabe-Firma /FIRMA={1}",
                                    ORData.ShopDaten.OR_Firma, strUebergabeFirma), m_strORProtokoll, true);
                                return -1;
                            }

                            m_strOR_Firma = String.Format(m_strFormatStringFirma, Convert.ToInt32(ORData.ShopDaten.OR_Firma));

                            // alle Filialen holen
                            // 1. nach Umschlüsselung (für Bestände am Schluss die Händlerfilialnummer des Systems
                            SortedList<String, String> slistOR_Filiale = new SortedList<string, string>();
                            // 2. die echte Filialen aus der Filialdatei
                            m_slistOrHaendlerFilialListe = new SortedList<String, String>();
                            // 3. Umschlüsselliste für die Überprüfung im Protokoll
                            SortedList<String, String> slistOrHaendlerFilialListeCheck = new SortedList<String, String>();

                            // Umschlüsselliste
                            Dictionary<string, string> dictEAN = new Dictionary<string, string>(); // Key: EAN-Code Val: Größe
                            Dictionary<string, string> dictEANrev = new Dictionary<string, string>(); // Key: Größe Val: EAN-Code

                            Dictionary<string, double[,]> dictPreis = new Dictionary<string, double[,]>();
                            Dictionary<string, string> dictGg = new Dictionary<string, string>(); // Key: GrIndex Val: Größenposition

                            System.Collections.Specialized.StringCollection colGroesse = new System.Collections.Specialized.StringCollection();
                            System.Collections.Specialized.StringCollection colGr = new System.Collections.Specialized.StringCollection();

                            ImportXML_getFiliallisten(m_strOR_Firma, strFirmaNr, ref slistOR_Filiale, ref m_slistOrHaendlerFilialListe, ref slistOrHaendlerFilialListeCheck);
                            if (slistOR_Filiale.Count < 1)
                            {
                                TaldeVik.DBCode.Write_Prot(String.Format("Es wurden keine Filialen für die Umschlüsselung gefunden, wahrscheinlich ist der Tag <OR_Firma> {0}  falsch gefüllt!",
                                    m_strOR_Firma), m_strORProtokoll, true);
                                return -1;
                            }

                            // Löschung von ARTDAT alle Firmen Bestände
                            // nicht Reimport
                            if (!bUpdate && !bNurMapping && m_oReimportORData == null && listIgnoreArtikelDatei.Contains(strArtikelNrErsetzen))
                            {
                                if (m_iBestandLoeschenNeu_Komplett == 1)
                                {
                                    TaldeVik.DBCode.Write_Prot(String.Format("Keine Löschung Bestand Firma {0}, da Komplett-Import mit neuem Lösch-Modus nach Artikel-Import", m_strOR_Firma), m_strORProtokoll, true);
                                }
                                else
                                {
                                    TaldeVik.DBCode.Write_Prot(String.Format("Start Löschung Bestand Firma {0}", m_strOR_Firma), m_strORProtokoll, true);
                                    iMdlStep++;
                                    _waitForm.MeldText = getWaitMeldText_ImportXML(i, ii, strArtikelNrErsetzen, iMdlStep, iMdlLast, "Bereinige Bestände");
                                    if (m_iBestandLoeschen_Komplett_OR_ARTIK == 1)
                                    {
                                        // Bestände löschen, bei denen die Artikel im System gefunden wurden
                                        loescheAlleFirmenBestaende(m_strOR_Firma, ref odb_OR_ARTIK, ref _waitForm);
                                    }
                                    else
                                    {
                                        loescheAlleFirmenBestaende(m_strOR_Firma, ref _waitForm);
                                    }
                                    TaldeVik.DBCode.Write_Prot(String.Format("Ende Löschung Bestand Firma {0}", m_strOR_Firma), m_strORProtokoll, true);
                                }
                            }
                            else
                            {
                                if (bNurMapping)
                                {
                                    TaldeVik.DBCode.Write_Prot(String.Format("Keine Löschung Bestand Firma {0}, da Mapping-Import", m_strOR_Firma), m_strORProtokoll, true);
                                }
                                else
                                {
                                    if (m_oReimportORData != null)
                                    {
                                        TaldeVik.DBCode.Write_Prot(String.Format("Keine Löschung Bestand Firma {0}, da Reimport", m_strOR_Firma), m_strORProtokoll, true);
                                    }
                                    else
                                    {
                                        if (!listIgnoreArtikelDatei.Contains(strArtikelNrErsetzen))
                                        {
                                            TaldeVik.DBCode.Write_Prot(String.Format("Keine Löschung Bestand Firma {0}, da nur Verarbeitung \"GeloeschteArtikel\"", m_strOR_Firma), m_strORProtokoll, true);
                                        }
                                        else
                                        {
                                            TaldeVik.DBCode.Write_Prot(String.Format("Keine Löschung Bestand Firma {0}, da Delta-Import", m_strOR_Firma), m_strORProtokoll, true);
                                        }
                                    }
                                }
                            }

                            /////////////////////////////////////////////////////////////////////////
                            // alle Größen holen
                            AI_Groessen[] arr_Groesse = AI_Groessen.getObjList(true);

                            // Lieferantenstamm
                            AI_Lieferant oLief = new AI_Lieferant();

                            if (odb_OR_CUSTP.HISSeek(m_strOR_Firma) == DBCode.__r4success)
                            {
                                m_strCustIARTNR_ID = odb_OR_CUSTP.GetTrim("CST_IARTNR");
                                m_strCustARTNR_ID = odb_OR_CUSTP.GetTrim("CST_ARTNR");
                            }

                            // Update-Einstellungen je Lieferant und Shop
                            SortedList<String, SortedList<String, AI_dorraTorArtikeldatenUpdate>> slistIShopUpdate = null;
                            if (iImportType == 7)
                            {
                                // Tradebyte
                                // Einstellung der von Tradebyte verwendeten Größengänge holen
                                listGrgStd = HisTradebyteImport.AI_TradebyteImport.getListTradebyteGroessengaenge();
                                using (TaldeVik.DBDatei odb_Updates = new TaldeVik.DBDatei("OR_DATUP"))
                                {
                                    if (odb_Updates.isValid() && odb_Updates.select("OR_DATUP") == DBCode.__r4success
                                        && odb_Updates.HISSeek(m_strOR_Firma) == DBCode.__r4success)
                                    {
                                        slistIShopUpdate = new SortedList<string, SortedList<string, AI_dorraTorArtikeldatenUpdate>>();
                                        while (odb_Updates.GetStr("FIRMA") == m_strOR_Firma)
                                        {
                                            string strTBLieferant = odb_Updates.GetStr("LIEFNR");
                                            if (!slistIShopUpdate.ContainsKey(strTBLieferant))
                                            {
                                                slistIShopUpdate.Add(strTBLieferant, new SortedList<string, AI_dorraTorArtikeldatenUpdate>());
                                            }
                                            String strTBIShop = odb_Updates.GetStr("ISHOPNR");
                                            if (!slistIShopUpdate[strTBLieferant].ContainsKey(strTBIShop))
                                            {
                                                slistIShopUpdate[strTBLieferant].Add(strTBIShop,
                                                    new AI_dorraTorArtikeldatenUpdate(strTBLieferant, strTBIShop,
                                                        odb_Updates.GetTrim("ISHOPKTEXT"), odb_Updates.GetTrim("ISHOPLTEXT"), odb_Updates.GetTrim("ISHOPFARBE"),
                                                        odb_Updates.GetTrim("PREIS"), odb_Updates.GetTrim("BILDER")));
                                            }
                                            odb_Updates.HISSkip();
                                        }
                                    }
                                    if (odb_Updates.isValid())
                                    {
                                        odb_Updates.close();
                                    }
                                }
                            }

                            m_listIArtNrUpdateAlle.Clear();
                            m_listIArtNrBearbeitet.Clear();
                            // gelöschte Artikel deaktivieren und deren Bestände löschen
                            // nicht Reimport
                            if (!bNurMapping && m_oReimportORData == null && ORData.GeloeschteArtikel != null)
                            {
                                #region GeloeschteArtikel
                                if (ORData.GeloeschteArtikel.Artikel != null && odb_OR_ARTIK.select("Or_artnr") == DBCode.__r4success)
                                {
                                    using (OArt = new AI_Artikel())
                                    {
                                        foreach (AI_dorraTorArtikelLoeschen oLoeschArtikel in ORData.GeloeschteArtikel.Artikel)
                                        {
                                            if (oLoeschArtikel.ArtikelNr != null && oLoeschArtikel.ArtikelNr != string.Empty)
                                            {
                                                string str = "";
                                                // Separators are removed from the article number so
                                                // it matches the OR_ARTIK key. For example, "12-345"
                                                // becomes "12345" if '-' is a separator.
                                                string[] arrArtikelNrSplit = oLoeschArtikel.ArtikelNr.Split(m_vcArtikelNrTrennzeichen);

                                                foreach (string strArtSplit in arrArtikelNrSplit)
                                                {
                                                    str += strArtSplit;
                                                }
                                                if (odb_OR_ARTIK.HISSeek(m_strOR_Firma + str) == DBCode.__r4success)
                                                {
                                                    String str_OR_ARTIKiArtNr = odb_OR_ARTIK.GetTrim("IARTNR");
                                                    if (bUpdate && m_iBestandLoeschenNeu_Update == 1 && !m_listIArtNrUpdateAlle.Contains(str_OR_ARTIKiArtNr))
                                                    {
                                                        m_listIArtNrUpdateAlle.Add(str_OR_ARTIKiArtNr);
                                                    }

                                                    loescheBestaendeFuerEinenArtikel(str_OR_ARTIKiArtNr, ref slistOR_Filiale, ref odb_ARTDAT);
                                                    if ((!bUpdate && m_iBestandLoeschenNeu_Komplett == 1) ||
                                                       (bUpdate && m_iBestandLoeschenNeu_Update == 1))
                                                    {
                                                        if (!m_listIArtNrBearbeitet.Contains(str_OR_ARTIKiArtNr))
                                                        {
                                                            m_listIArtNrBearbeitet.Add(str_OR_ARTIKiArtNr);
                                                        }
                                                    }

                                                    if (OArt.loadWithIArtNr(str_OR_ARTIKiArtNr))
                                                    {
                                                        odb_OR_ARTIK.HISLock();
                                                        odb_OR_ARTIK.Put("DEAKTIV", "1");
                                                        odb_OR_ARTIK.unlock();
                                                        TaldeVik.DBCode.Write_Prot(String.Format("H-Artikel {0}: Die Artikelzuordnung wurde im Zentralsystem für den Z-Artikel {1} deaktiviert!",
                                                            str, str_OR_ARTIKiArtNr), m_strORProtokoll, true);
                                                    }
                                                }
                                                else
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("H-Artikel {0}: Der Artikel wurde nicht deaktiviert, da der Artikel nicht gefunden wurde!",
                                                        str), m_strORProtokoll, true);
                                                }
                                            }
                                        }
                                    }
                                }
                                // The OR_ARTIK default index is restored after the article-number
                                // lookups above.
                                odb_OR_ARTIK.select("OR_ARTIK");
                                #endregion GeloeschteArtikel
                            }

                            // Files not in the ignore list stop after the deleted-articles
                            // section.
                            if (!listIgnoreArtikelDatei.Contains(strArtikelNrErsetzen))
                            {
                                TaldeVik.DBCode.Write_Prot(String.Format("Verabeitung \"GeloeschteArtikel\" abgeschlossen! Import der Datei wird beendet!",
                                strImportDatei), m_strORProtokoll, true);
                                // Verarbeitung Geloeschteartikel abgeschlossen
                                continue;
                            }
                            else if (ORData.Artikeldaten == null || ORData.Artikeldaten.Artikel == null)
                            {
                                TaldeVik.DBCode.Write_Prot(String.Format("Bereich <Artikeldaten> ist leer, es werden keine Artikeldaten importiert"),
                                m_strORProtokoll, true);
                                continue;
                            }

                            // Bestandsreservierungen
                            SortedList<String, SortedList<String, Int32[]>> slistBlockBestand = AI_VersandBestellung.getBlockBestandDorraTor();

                            // Artikel nach Shop nach EAS-WG nach Kategorie
                            SortedList<String, SortedList<String, List<String>>> slistIShopWG2Kategorie =
                                 new SortedList<string, SortedList<string, List<string>>>();
                            foreach (AI_DrareFen oShop in AI_DrareFen.getObjList())
                            {
                                slistIShopWG2Kategorie.Add(String.Format("{0:D03}", oShop.getShopNr()), GlobaleFunktionen.leseIShopWG2IShopKategorie(String.Format("{0:D03}", oShop.getShopNr())));
                            }

                            // Artikel nach Shop nach Lieferant nach Kategorie
                            SortedList<String, SortedList<Int32, List<String>>> slistIShopLief2IShopKategorie =
                                 new SortedList<string, SortedList<Int32, List<string>>>();
                            foreach (AI_DrareFen oShop in AI_DrareFen.getObjList())
                            {
                                slistIShopLief2IShopKategorie.Add(String.Format("{0:D03}", oShop.getShopNr()), GlobaleFunktionen.leseLieferant2IShopKategorie(String.Format("{0:D03}", oShop.getShopNr())));
                            }

                            // Warengruppenmapping
                            SortedList<String, String> m_slistWarengruppenMapping = null;
                            List<String> m_listWarengruppenMappingFail = null;
                            if (iMapping_ERPWarengruppe > 0)
                            {
                                m_slistWarengruppenMapping = new SortedList<String, String>();
                                m_listWarengruppenMappingFail = new List<String>();
                            }
                            // Herstellernummermapping
                            SortedList<String, String> m_slistHerstellerNrMapping = null;
                            SortedList<String, String> m_slistHerstellerGLNMapping = null;
                            List<String> m_listHerstellerNrMappingFail = null;
                            if (iMapping_ERPHersteller > 0)
                            {
                                m_slistHerstellerNrMapping = new SortedList<String, String>();
                                m_slistHerstellerGLNMapping = new SortedList<String, String>();
                                m_listHerstellerNrMappingFail = new List<String>();
                            }
                            // Farbmapping
                            SortedList<String, String> m_slistFarbMapping = null;
                            List<String> m_listFarbMappingFail = null;
                            if (iMapping_ERPFarbe > 0)
                            {
                                m_slistFarbMapping = new SortedList<String, String>();
                                m_listFarbMappingFail = new List<String>();
                            }
                            // Saisonmapping
                            SortedList<String, String> m_slistSaisonMapping = null;
                            List<String> m_listSaisonMappingFail = null;
                            if (iMapping_ERPSaison > 0)
                            {
                                m_slistSaisonMapping = new SortedList<String, String>();
                                m_listSaisonMappingFail = new List<String>();
                            }
                            // Artikelart je Warengruppe
                            SortedList<String, UInt32> slistWGArtikelart = new SortedList<string, uint>();
                            // noch nicht bestätigte Mappings
                            SortedList<String, String> slistKeinMapping = new SortedList<string, string>();

                            // Artikelstämme einlesen
                            Int32 iMaxIteration = System.Linq.Enumerable.Count(ORData.Artikeldaten.Artikel);
                            iMdlStep++;

                            // hier muss unterschieden werden Update-Modus oder Komplett-Modus
                            if (bUpdate)
                            {
                                _waitForm.MeldText = getWaitMeldText_ImportXML(i, ii, strArtikelNrErsetzen, iMdlStep, iMdlLast,
                                    String.Format("Verarbeite Artikel (Update-Export: {0} Artikel)", iMaxIteration));
                            }
                            else
                            {
                                _waitForm.MeldText = getWaitMeldText_ImportXML(i, ii, strArtikelNrErsetzen, iMdlStep, iMdlLast,
                                    String.Format("Verarbeite Artikel (Komplett-Export: {0} Artikel)", iMaxIteration));
                            }

                            iWaitStep = GlobaleFunktionen.getWaitStep(iMaxIteration);
                            _waitForm.setRange(0, Math.Max(iMaxIteration, 1), iWaitStep);
                            _waitForm.Value = _waitForm.Minimum;

                            Int32 m_iZaehler = 0;
                            Int32 m_iMaxZaehler = System.Linq.Enumerable.Count(ORData.Artikeldaten.Artikel);
                            for (Int32 iZaehlerImport = 0; iZaehlerImport < ORData.Artikeldaten.Artikel.Length; iZaehlerImport++)
                            {
                                strHaendlerIArtNr = "";
                                strHaendlerArtikelNr = "";
                                try
                                {
                                    AI_dorraTorArtikel OArtNr = ORData.Artikeldaten.Artikel[iZaehlerImport];
                                    GlobaleFunktionen.WaitStepIt(ref _waitForm, iWaitStep, ref iWaitStepIt);

                                    m_iZaehler++;

                                    if (iProtLevel == 1)
                                    {
                                        TaldeVik.DBCode.Write_Prot(String.Format("Bearbeite Artikel {0} von {1}: H-IArtNr {2} / H-ArtikelNr {3}",
                                            m_iZaehler, m_iMaxZaehler, OArtNr.BildNr != null ? OArtNr.BildNr : "", OArtNr.ArtikelNr != null ? OArtNr.ArtikelNr : ""),
                                            m_strORProtokoll, true);
                                    }

                                    // falls reimport soll
                                    if (m_oReimportORData != null)
                                    {
                                        // In a reimport, articles beyond the new-article limit are
                                        // queued again instead of processed.
                                        if (m_iZaehlerNeuanlage >= m_iAnzahlNeuanlageMax)
                                        {
                                            if (!m_listReimportBildNrArtikelNrToDo.Contains(OArtNr.getKey4Reimport()))
                                            {
                                                m_listReimportBildNrArtikelNrToDo.Add(OArtNr.getKey4Reimport());
                                            }
                                            continue;
                                        }
                                    }


                                    strHaendlerIArtNr = OArtNr.BildNr;
                                    strHaendlerArtikelNr = OArtNr.ArtikelNr;
                                    String strHaendlerArtikelIArtNrProt = OArtNr.getHaendlerArtikelIArtNrProt(m_iBildNummerGleichArtikelNr);

                                    m_iZaehlerGesamt++;

                                    // VK-Preise vorhanden?
                                    if (OArtNr.VKPreise == null || OArtNr.VKPreise.VKPreis == null)
                                    {
                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Bereich <VKPreise> ist leer, Artikel wird nicht übernommen ",
                                           strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                        continue;
                                    }

                                    // Bestände vorhanden?
                                    if (OArtNr.BestaendeFilialen == null || OArtNr.BestaendeFilialen.BestandFiliale == null)
                                    {
                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Bereich <BestaendeDetails> ist leer, Artikel wird nicht übernommen ",
                                           strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                        continue;
                                    }

                                    String strIArtNrSchreiben = "";
                                    Boolean bM_iArtikelNotFound = false;
                                    Boolean bEANNichtGefunden = false;
                                    Boolean bDoppelteEAN = false;
                                    Boolean bDoppelteGroesse = false;
                                    Boolean bDoppelterGrIndex = false;
                                    Boolean bGroesseFehlt = false;

                                    colGroesse.Clear();
                                    colGr.Clear();

                                    dictEAN.Clear();
                                    dictEANrev.Clear();
                                    dictPreis.Clear();
                                    dictGg.Clear();

                                    // <StandardfarbcodeZusatztext>
                                    if (OArtNr.HisFarbTextErweitert != null && OArtNr.HisFarbTextErweitert != String.Empty)
                                    {
                                        OArtNr.HisFarbTextErweitert = OArtNr.HisFarbTextErweitert.Replace("È", "E");
                                        OArtNr.HisFarbTextErweitert = OArtNr.HisFarbTextErweitert.Replace("Å¡", "Ü");
                                        OArtNr.HisFarbTextErweitert = OArtNr.HisFarbTextErweitert.Replace("Ã¼", "ü");
                                        OArtNr.HisFarbTextErweitert = OArtNr.HisFarbTextErweitert.Replace("Ãº", "Ü");
                                        OArtNr.HisFarbTextErweitert = OArtNr.HisFarbTextErweitert.Replace("Ã©", "é");
                                    }

                                    if (OArtNr.ERPMarkeName != null && OArtNr.ERPMarkeName != String.Empty)
                                    {
                                        OArtNr.ERPMarkeName = OArtNr.ERPMarkeName.Replace("À", "A");
                                        OArtNr.ERPMarkeName = OArtNr.ERPMarkeName.Replace("É", "E");
                                        OArtNr.ERPMarkeName = OArtNr.ERPMarkeName.Replace("È", "E");
                                        OArtNr.ERPMarkeName = OArtNr.ERPMarkeName.Replace("Ê", "E");
                                    }

                                    Int32[] arrEANGroesseGGRep = new Int32[OArtNr.VKPreise.VKPreis.Length];
                                    String[] arrGroessenEAN = new String[OArtNr.VKPreise.VKPreis.Length];
                                    String[] arrGroesseNorm = new String[OArtNr.VKPreise.VKPreis.Length];
                                    String[] arrGroesse = new String[OArtNr.VKPreise.VKPreis.Length];
                                    String[] arrGroessenEANPrep = new String[OArtNr.VKPreise.VKPreis.Length];
                                    String[] arrEANGroesse = new String[OArtNr.VKPreise.VKPreis.Length];
                                    String[] arrGroessenpos = new String[OArtNr.VKPreise.VKPreis.Length];
                                    // enthält Artikelnummern von Tradebyte
                                    String[] arrTBArtikelnummernGroessen = null;

                                    if (iImportType == 7)
                                    {
                                        arrTBArtikelnummernGroessen = new String[OArtNr.VKPreise.VKPreis.Length];
                                    }

                                    odb_EAN_CODE.select("EAN_CODE");
                                    Boolean bImportPreis = true;
                                    List<String> listIArtNr = new List<string>();
                                    // Preise zu dem Artikel sammeln
                                    for (int iPrZaehler = 0; iPrZaehler <= OArtNr.VKPreise.VKPreis.Length - 1; iPrZaehler++)
                                    {
                                        double[,] arrPreise = new double[1, 4];
                                        arrPreise[0, 0] = Convert.ToDouble(OArtNr.VKPreise.VKPreis[iPrZaehler].VK1);
                                        arrPreise[0, 1] = Convert.ToDouble(OArtNr.VKPreise.VKPreis[iPrZaehler].VK2);
                                        arrPreise[0, 2] = Convert.ToDouble(OArtNr.VKPreise.VKPreis[iPrZaehler].VK3);
                                        arrPreise[0, 3] = Convert.ToDouble(OArtNr.VKPreise.VKPreis[iPrZaehler].VKPreis);

                                        // The new-article path needs a positive VKPreis for every
                                        // size. One zero price blocks creation.
                                        bImportPreis = bImportPreis && arrPreise[0, 3] > 0;

                                        arrGroessenpos[iPrZaehler] = OArtNr.VKPreise.VKPreis[iPrZaehler].GrIndex;
                                        // Array.IndexOf returns the first match, so an index below
                                        // the current position means this GrIndex already appeared
                                        // earlier in the same article. For example, GrIndex values
                                        // "01","02","01" flag the third entry.
                                        if (Array.IndexOf(arrGroessenpos, arrGroessenpos[iPrZaehler]) < iPrZaehler)
                                        {
                                            bDoppelterGrIndex = true;
                                        }

                                        // EAN zur Größe
                                        if (OArtNr.VKPreise.VKPreis[iPrZaehler].EAN == null)
                                        {
                                            OArtNr.VKPreise.VKPreis[iPrZaehler].EAN = "";
                                        }

                                        String strEAN = OArtNr.VKPreise.VKPreis[iPrZaehler].EAN.Trim();
                                        if (m_iUPC12zuEAN13 == 1 && strEAN.Length == 12)
                                        {
                                            // With the UPC option on, a 12-digit code gets one
                                            // leading zero so it matches the 13-digit EAN keys.
                                            // For example, 012345678905 becomes 0012345678905.
                                            strEAN = strEAN.PadLeft(13, '0');
                                        }

                                        if (OArtNr.VKPreise.VKPreis[iPrZaehler].Groesse == null)
                                        {
                                            bGroesseFehlt = true;
                                            break;
                                        }
                                        String strGroesse = OArtNr.VKPreise.VKPreis[iPrZaehler].Groesse.Trim();
                                        colGroesse.Add(strGroesse);
                                        colGr.Add(MakeSpezialGr(strGroesse));
                                        arrGroesse[iPrZaehler] = strGroesse;
                                        if (MakeNorm(ref strGroesse))
                                        {
                                            arrGroesseNorm[iPrZaehler] = strGroesse;
                                        }
                                        else
                                        {
                                            arrGroesseNorm[iPrZaehler] = MakeSpezialGr(strGroesse);
                                        }
                                        // This is the same first-match test on the normalised
                                        // size. Two labels that normalise to the same value count
                                        // as a duplicate even if the raw labels differ.
                                        if (Array.IndexOf(arrGroesseNorm, arrGroesseNorm[iPrZaehler]) < iPrZaehler)
                                        {
                                            bDoppelteGroesse = true;
                                        }

                                        arrGroessenEANPrep[iPrZaehler] = strEAN;
                                        arrEANGroesse[iPrZaehler] = OArtNr.VKPreise.VKPreis[iPrZaehler].EAN.Trim();

                                        if (iImportType == 7)
                                        {
                                            arrTBArtikelnummernGroessen[iPrZaehler] = OArtNr.VKPreise.VKPreis[iPrZaehler].ArtikelNrGroesse.Trim();
                                        }

                                        // Only codes of the accepted length take part in the EAN
                                        // lookup. Without the UPC option both 12 and 13 digits
                                        // pass; with it, only 13 digits pass, after padding.
                                        // Anything else is marked -1.
                                        if (m_iUPC12zuEAN13 == 0 && strEAN.Length >= 12 && strEAN.Length <= 13 ||
                                            m_iUPC12zuEAN13 == 1 && strEAN.Length == 13)
                                        {

                                            if (!dictPreis.ContainsKey(strEAN))
                                            {
                                                dictPreis.Add(strEAN, arrPreise);
                                            }
                                            else
                                            {
                                                // doppelter EAN innerhalb des Artikels
                                                bDoppelteEAN = true;
                                            }

                                            if (odb_EAN_CODE.HISSeek(strEAN) == DBCode.__r4success)
                                            {
                                                string strIArtNr = odb_EAN_CODE.GetTrim("IARTNR");
                                                // An EAN record only counts as a hit if it points to
                                                // a six-character IARTNR and a two-character size
                                                // position. Any other hit is marked -2, and that
                                                // position gets no central article.
                                                if (strIArtNr.Length == 6 && odb_EAN_CODE.GetTrim("GROESSE").Length == 2)
                                                {
                                                    arrGroessenEAN[iPrZaehler] = strIArtNr + odb_EAN_CODE.GetTrim("GROESSE");
                                                    // arrEANGroesseGGRep per size means: 1 = EAN found
                                                    // on a valid central article, 0 = EAN unknown
                                                    // centrally, -1 = EAN length not accepted, -2 = EAN
                                                    // found but the record shape is unusable.
                                                    arrEANGroesseGGRep[iPrZaehler] = 1;
                                                    if (!listIArtNr.Contains(strIArtNr))
                                                    {
                                                        if (listIArtNr.Count == 0)
                                                        {
                                                            // The first distinct central article hit becomes the
                                                            // write target. More than one distinct article is
                                                            // handled below as a multiple match.
                                                            strIArtNrSchreiben = strIArtNr;
                                                        }
                                                        listIArtNr.Add(strIArtNr);
                                                    }
                                                }
                                                else
                                                {
                                                    arrEANGroesseGGRep[iPrZaehler] = -2;
                                                }
                                            }
                                            else
                                            {
                                                // EAN im Zentralsystem nicht vorhanden
                                                arrEANGroesseGGRep[iPrZaehler] = 0;
                                                bEANNichtGefunden = true;
                                            }
                                        }
                                        else
                                        {
                                            arrEANGroesseGGRep[iPrZaehler] = -1;
                                        }
                                    }

                                    if (bGroesseFehlt)
                                    {
                                        // Größenbezeichner fehlt
                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Größenbezeichner fehlt, Artikel wird nicht übernommen ",
                                           strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                        continue;
                                    }

                                    if (bDoppelteGroesse)
                                    {
                                        // doppelte Größenbezeichner innerhalb des Artikels
                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Doppelte Größenbezeichner innerhalb des Artikels, Artikel wird nicht übernommen ",
                                           strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                        continue;
                                    }

                                    if (bDoppelterGrIndex)
                                    {
                                        // doppelte GrIndex innerhalb des Artikels
                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Doppelte GrIndex innerhalb des Artikels, Artikel wird nicht übernommen ",
                                           strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                        continue;
                                    }

                                    if (bDoppelteEAN)
                                    {
                                        // doppelter EAN innerhalb des Artikels
                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Doppelte EAN innerhalb des Artikels, Artikel wird nicht übernommen ",
                                           strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                        continue;
                                    }

                                    // The sizes of one retailer article resolve to several central
                                    // articles. Only the stock-assignment path for multiple
                                    // matches may run; the master data is never created or updated
                                    // here.
                                    if (listIArtNr.Count > 1)
                                    {
                                        // doppelte ARTIKELNR für EANs
                                        String strDoppelteIArtNr = "";
                                        foreach (String strIArtNr in listIArtNr)
                                        {
                                            strDoppelteIArtNr = strDoppelteIArtNr + strIArtNr + ",";
                                        }
                                        if (!bNurMapping && m_iImportArtikelMehrfach == 1)
                                        {
                                            ImportXML_ArtikelMehrfach(ref odb_OR_ARTIK, ref odb_OR_ARTGR, ref odb_OR_ARSKU, ref odb_ARTDAT,
                                                ref OArtNr,
                                                ref OArt, bUpdate, listIArtNr,
                                                slistBlockBestand,
                                                arrEANGroesseGGRep, arrGroessenEAN, arrGroessenEANPrep, arrGroessenpos,
                                                arrGroesse, arrEANGroesse, arrTBArtikelnummernGroessen);

                                            TaldeVik.DBCode.Write_Prot(String.Format("{0}: Artikel {1}-fach im Zentralsystem vorhanden IARTNR: {2} Es wird nur der Bestand zugeordnet ",
                                               strHaendlerArtikelIArtNrProt, listIArtNr.Count, strDoppelteIArtNr.TrimEnd(',')), m_strORProtokoll, true);
                                        }
                                        else
                                        {
                                            TaldeVik.DBCode.Write_Prot(String.Format("{0}: Artikel {1}-fach im Zentralsystem vorhanden IARTNR: {2} Artikel wird nicht übernommen ",
                                               strHaendlerArtikelIArtNrProt, listIArtNr.Count, strDoppelteIArtNr.TrimEnd(',')), m_strORProtokoll, true);
                                        }
                                        continue;
                                    }

                                    // No EAN resolved to a central article, so the article goes to
                                    // the new-article block instead of the update block.
                                    if (strIArtNrSchreiben.Length == 0)
                                    {
                                        bM_iArtikelNotFound = true;
                                    }

                                    using (OArt = new AI_Artikel())
                                    {
                                        Boolean bUeberspringen = false;
                                        if (!bM_iArtikelNotFound)
                                        {
                                            // alle Z-Artikel zu den EANs des Artikels ermitteln
                                            List<String> listEANIArtNr = new List<string>();
                                            foreach (String strEANPrep in arrGroessenEANPrep)
                                            {
                                                if (strEANPrep.Length >= 12 && strEANPrep.Length <= 13 && odb_EAN_CODE.HISSeek(strEANPrep) == DBCode.__r4success)
                                                {
                                                    // The EAN index can hold several records with the
                                                    // same CODE. All of them are walked so that every
                                                    // central article sharing a code is collected.
                                                    while (!odb_EAN_CODE.eof() && strEANPrep == odb_EAN_CODE.GetTrim("CODE"))
                                                    {
                                                        if (!listEANIArtNr.Contains(odb_EAN_CODE.GetTrim("IARTNR")))
                                                        {
                                                            listEANIArtNr.Add(odb_EAN_CODE.GetTrim("IARTNR"));
                                                        }
                                                        odb_EAN_CODE.HISSkip();
                                                    }
                                                }
                                            }
                                            // The EANs are spread over several central articles.
                                            // The article is skipped and each conflicting article
                                            // is logged with its season.
                                            if (listEANIArtNr.Count > 1)
                                            {
                                                foreach (String strEANIArtNr in listEANIArtNr)
                                                {
                                                    if (OArt.loadWithIArtNr(strEANIArtNr))
                                                    {
                                                        Int32 iSaisonAlt = OArt.getSaison();
                                                        Int32 iSaisonNeu = 0;
                                                        if (OArtNr.STDSaison != null && OArtNr.STDSaison != String.Empty && OArtNr.STDSaison != "XXX")
                                                        {
                                                            iSaisonNeu = Convert.ToInt32(OArtNr.STDSaison);
                                                        }
                                                        String strCustIArtNr = OArt.getCustProp(m_strCustIARTNR_ID).Trim();
                                                        String strCustArtNr = OArt.getCustProp(m_strCustARTNR_ID).Trim();
                                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Der Artikel FabNr. {1} mit der Saison {2} hat schon EANs für den Artikel {3} aus Saison {4}.",
                                                            strHaendlerArtikelIArtNrProt, OArtNr.FabrikArtikelNr, OArtNr.STDSaison, strCustArtNr, iSaisonAlt.ToString()), m_strORProtokoll, true);
                                                        bUeberspringen = true;
                                                    }
                                                }
                                            }
                                            else if (listEANIArtNr.Count == 1)
                                            {
                                                if (odb_OR_ARTIK.HISSeek(listEANIArtNr[0] + strUebergabeFirma) == DBCode.__r4success)
                                                {
                                                    // Händlernummer vergleichen
                                                    String strFeld = "H_IARTNR";
                                                    String strHaendlerNr = strHaendlerIArtNr;
                                                    if (m_iBildNummerGleichArtikelNr > 0)
                                                    {
                                                        strFeld = "H_ARTNR";
                                                        strHaendlerNr = "";
                                                        foreach (String strArtSplit in OArtNr.ArtikelNr.Split(m_vcArtikelNrTrennzeichen))
                                                        {
                                                            strHaendlerNr += strArtSplit;
                                                        }
                                                    }
                                                    // This walks all OR_ARTIK records for this central
                                                    // article and company. The retailer number differs
                                                    // only when the retailer renumbered the article or
                                                    // the EANs belong to another retailer article.
                                                    while (!odb_OR_ARTIK.eof() && odb_OR_ARTIK.GetTrim("IARTNR") == listEANIArtNr[0] &&
                                                        odb_OR_ARTIK.GetTrim("FIRMA") == strUebergabeFirma)
                                                    {
                                                        if (odb_OR_ARTIK.GetTrim(strFeld) != strHaendlerNr)
                                                        {
                                                            // With the renumbering option the change is only
                                                            // logged and the loop stops, so the new number is
                                                            // written later. Without the option the article is
                                                            // skipped.
                                                            if (m_iAenderung_IArtNr_ArtikelNr > 0)
                                                            {
                                                                if (m_iBildNummerGleichArtikelNr == 0)
                                                                {
                                                                    TaldeVik.DBCode.Write_Prot(String.Format("Änderung Händler-IArtNr für cyvimex IArtNr {0} von {1} auf {2}.",
                                                                        listEANIArtNr[0], odb_OR_ARTIK.GetTrim("H_IARTNR"), strHaendlerNr), m_strORProtokoll, true);
                                                                }
                                                                else
                                                                {
                                                                    TaldeVik.DBCode.Write_Prot(String.Format("Änderung Händler-ArtikelNr für cyvimex IArtNr {0} von {1} auf {2}.",
                                                                        listEANIArtNr[0], odb_OR_ARTIK.GetTrim("H_ARTNRANZ"), strHaendlerNr), m_strORProtokoll, true);
                                                                }
                                                                break;
                                                            }
                                                            TaldeVik.DBCode.Write_Prot(String.Format("{0}: Artikel FabArtNr. {1} wird nicht übernommen, da die EANs schon für Artikel {2} im System vorhanden sind.",
                                                                strHaendlerArtikelIArtNrProt, OArtNr.FabrikArtikelNr, odb_OR_ARTIK.GetTrim("H_ARTNRANZ")), m_strORProtokoll, true);
                                                            bUeberspringen = true;
                                                            break;
                                                        }
                                                        odb_OR_ARTIK.HISSkip();
                                                    }
                                                }
                                                else if (!pruefeBestandOK(OArtNr, m_slistOrHaendlerFilialListe))
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("{0}: Es wurde für keine Filiale / Größe Bestand übergeben ! Der Artikel wird nicht zu IdentNr {1} zugeordnet!",
                                                        strHaendlerArtikelIArtNrProt, strIArtNrSchreiben), m_strORProtokoll, true);
                                                    continue;
                                                }
                                            }
                                        }
                                        if (bUeberspringen)
                                        {
                                            continue;
                                        }

                                        // The non-short-circuit & still yields the right result
                                        // because both sides are plain booleans. The article is
                                        // recorded for the delete-after-update pass.
                                        if (!bM_iArtikelNotFound & bUpdate && m_iBestandLoeschenNeu_Update == 1 && !m_listIArtNrUpdateAlle.Contains(strIArtNrSchreiben))
                                        {
                                            m_listIArtNrUpdateAlle.Add(strIArtNrSchreiben);
                                        }

                                        if (!bM_iArtikelNotFound)
                                        {
                                            // Artikel gefunden, Block zur Aktualisierung
                                            if (bNurMapping)
                                            {
                                                continue;
                                            }

                                            // mapping der Saison anhand der ERP-Saison
                                            if ((iMapping_ERPSaison == 1 &&
                                               (OArtNr.STDSaison == null || OArtNr.STDSaison == "XXX" || OArtNr.STDSaison == ""))
                                               || iMapping_ERPSaison == 2)
                                            {
                                                String strIniSaisonNr = "";
                                                String strIniSaisonName = "";

                                                if ((iMapping_ERPSaison == 1 || iMapping_ERPSaison == 2))
                                                {
                                                    if (OArtNr.ERPSaisonNr != null && OArtNr.ERPSaisonNr != String.Empty)
                                                    {
                                                        strIniSaisonNr = OArtNr.ERPSaisonNr;
                                                    }
                                                    if (OArtNr.ERPSaisonName != null && OArtNr.ERPSaisonName != String.Empty)
                                                    {
                                                        strIniSaisonName = OArtNr.ERPSaisonName;
                                                    }
                                                }
                                                if (strIniSaisonName != String.Empty)
                                                {
                                                    GlobaleFunktionen.getMappingSaison(m_strOR_Firma, strIniSaisonNr, strIniSaisonName, ref odb_OR_SAIS,
                                                                                       ref m_slistSaisonMapping, ref m_listSaisonMappingFail, true);
                                                    // The mapping table is keyed by the ERP number when
                                                    // there is one, otherwise by the name. The same key
                                                    // rule must be used for the lookup as for the call
                                                    // above.
                                                    if (m_slistSaisonMapping[strIniSaisonNr != string.Empty ? strIniSaisonNr : strIniSaisonName] != String.Empty)
                                                    {
                                                        OArtNr.STDSaison = m_slistSaisonMapping[strIniSaisonNr != string.Empty ? strIniSaisonNr : strIniSaisonName];
                                                        using (AI_Saison oSaison = AI_Saison.getObject(Convert.ToInt32(OArtNr.STDSaison)))
                                                        {
                                                            // A mapped season without text in the season master
                                                            // is treated as no season, so the season update
                                                            // further down is skipped.
                                                            if (oSaison.getText().Trim() == "")
                                                            {
                                                                OArtNr.STDSaison = null;
                                                            }
                                                        }
                                                    }
                                                    else
                                                    {
                                                        OArtNr.STDSaison = null;
                                                    }
                                                }
                                                else
                                                {
                                                    OArtNr.STDSaison = null;
                                                }
                                            }

                                            if (strIArtNrSchreiben.Length > 0 && !OArt.loadWithIArtNr(strIArtNrSchreiben))
                                            {
                                                TaldeVik.DBCode.Write_Prot(String.Format("{0}: Z-Artikel {1} kann nicht im Zentralsystem geladen werden, Artikel wird nicht übernommen!",
                                                   strHaendlerArtikelIArtNrProt, strIArtNrSchreiben), m_strORProtokoll, true);
                                                continue;
                                            }

                                            // Bestände Firma/Löschung VOR Import einzelner Artikel (Delta-Import)
                                            if (bUpdate)
                                            {
                                                // In Meltatro mode, stock is cleared only for the
                                                // branches present in this article's data. This
                                                // leaves other branches of the company untouched
                                                // during a delta import.
                                                if (bMeltatro)
                                                {
                                                    if (OArtNr.BestaendeFilialen.BestandFiliale != null)
                                                    {
                                                        SortedList<String, String> lstFilialen = new SortedList<string, string>();
                                                        String okey = "";
                                                        foreach (AI_dorraTorArtikelBestandFiliale Bestand in OArtNr.BestaendeFilialen.BestandFiliale)
                                                        {
                                                            String strFiliale = Bestand.Filiale;

                                                            // Branch numbers are left-padded to the configured
                                                            // length before lookup. For example, with length 3,
                                                            // "7" becomes "007".
                                                            if (strFiliale.Length != m_iLenHaendlerFilialNr)
                                                            {
                                                                strFiliale = String.Format(m_strFormatStringHaendlerFilialNr, Convert.ToInt32(strFiliale));
                                                            }
                                                            if (m_slistOrHaendlerFilialListe.ContainsKey(strFiliale) && m_slistOrHaendlerFilialListe.TryGetValue(strFiliale, out okey))
                                                            {
                                                                lstFilialen.Add(okey, strFiliale);
                                                            }
                                                        }
                                                        if (lstFilialen.Count > 0)
                                                        {
                                                            loescheBestaendeFuerEinenArtikel(strIArtNrSchreiben, ref lstFilialen, ref odb_ARTDAT);
                                                        }
                                                    }
                                                }
                                                else
                                                {
                                                    // Without the delete-after-update option, the delta
                                                    // import clears this article's stock in all mapped
                                                    // branches before writing the new figures.
                                                    if (m_iBestandLoeschenNeu_Update == 0)
                                                    {
                                                        loescheBestaendeFuerEinenArtikel(strIArtNrSchreiben, ref slistOR_Filiale, ref odb_ARTDAT);
                                                    }
                                                }

                                                // An article marked inactive in the retailer system
                                                // gets its assignment deactivated. None of its
                                                // stock, prices or master data are written.
                                                if (OArtNr.iAktiv == 0)
                                                {
                                                    // Artikel im System deaktivieren
                                                    if (m_iBestandLoeschenNeu_Update == 1)
                                                    {
                                                        loescheBestaendeFuerEinenArtikel(strIArtNrSchreiben, ref slistOR_Filiale, ref odb_ARTDAT);
                                                    }

                                                    if (odb_OR_ARTIK.select("OR_ARTIK") == DBCode.__r4success &&
                                                        odb_OR_ARTIK.HISSeek(strIArtNrSchreiben + m_strOR_Firma) == DBCode.__r4success)
                                                    {
                                                        odb_OR_ARTIK.HISLock();
                                                        odb_OR_ARTIK.Put("DEAKTIV", "1");
                                                        odb_OR_ARTIK.unlock();
                                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Der Z-Artikel {1} wurde im Zentralsystem für Händler {2} deaktiviert!",
                                                            strHaendlerArtikelIArtNrProt, strIArtNrSchreiben, m_strOR_Firma), m_strORProtokoll, true);
                                                    }
                                                    // Artikel als bearbeitet kennzeichnen
                                                    if (m_iBestandLoeschenNeu_Update == 1 && !m_listIArtNrBearbeitet.Contains(strIArtNrSchreiben))
                                                    {
                                                        m_listIArtNrBearbeitet.Add(strIArtNrSchreiben);
                                                    }
                                                    continue;
                                                }
                                            }

                                            // EAN_CODE is switched to the IARTNR index here. Later
                                            // seeks therefore use IARTNR + size position, not the
                                            // code.
                                            if (odb_EAN_CODE.select("EAN_IART") != DBCode.__r4success)
                                            {
                                                System.Windows.Forms.MessageBox.Show("EAN_IART");
                                            }
                                            // This builds both lookup directions for the central
                                            // article's existing barcodes: EAN to size position,
                                            // and size position to EAN. Only the first entry per
                                            // key is kept.
                                            if (odb_EAN_CODE.HISSeek(strIArtNrSchreiben) == DBCode.__r4success)
                                            {
                                                while (!odb_EAN_CODE.eof() && strIArtNrSchreiben == odb_EAN_CODE.GetTrim("IARTNR"))
                                                {
                                                    if (!dictEAN.ContainsKey(odb_EAN_CODE.GetTrim("CODE")))
                                                    {
                                                        dictEAN.Add(odb_EAN_CODE.GetTrim("CODE"), odb_EAN_CODE.GetTrim("GROESSE"));
                                                    }
                                                    if (!dictEANrev.ContainsKey(odb_EAN_CODE.GetTrim("GROESSE")))
                                                    {
                                                        dictEANrev.Add(odb_EAN_CODE.GetTrim("GROESSE"), odb_EAN_CODE.GetTrim("CODE"));
                                                    }
                                                    odb_EAN_CODE.HISSkip();
                                                }
                                            }

                                            Int32 iNewVon = 0;

                                            Int32 iGrVon = Convert.ToInt32(OArt.getGrVon());
                                            Int32 iGrBis = Convert.ToInt32(OArt.getGrBis());

                                            // neue EANs zum Artikel einpflegen
                                            if (bEANNichtGefunden && strIArtNrSchreiben.Length > 0)
                                            {
                                                SortedList<Int32, String> slistGroesse = new SortedList<Int32, string>();
                                                for (Int32 iEanGr = 0; iEanGr < arrEANGroesseGGRep.Length; iEanGr++)
                                                {
                                                    // Only codes unknown to the central system (marker
                                                    // 0) are candidates for new barcode records.
                                                    if (arrEANGroesseGGRep[iEanGr] == 0)
                                                    {
                                                        // EAN nicht gefunden
                                                        iNewVon = 0;
                                                        if (arrGroesseNorm[iEanGr] != null)
                                                        {
                                                            // Grössenposition bestimmen
                                                            iNewVon = OArt.getGroeNormPos(arrGroesseNorm[iEanGr], true, true);
                                                            // For Renbelor data, the position is searched again
                                                            // by the special-size form if the normalised size
                                                            // gave no match.
                                                            if (iNewVon == 0 && iImportType == 1)
                                                            {
                                                                iNewVon = OArt.getGroePos(MakeSpezialGr(arrGroesse[iEanGr]), true, true);
                                                            }
                                                        }
                                                        if (iNewVon > 0)
                                                        {
                                                            // Grössenposition gefunden
                                                            if (odb_EAN_CODE.HISSeek(strIArtNrSchreiben + String.Format("{0:D02}", iNewVon)) != DBCode.__r4success)
                                                            {
                                                                // die Grösenposition ist noch nicht in der IARTNR vorhanden
                                                                if (iNewVon >= iGrVon && iNewVon <= iGrBis)
                                                                {
                                                                    // innerhalb der EAN-GroesseVon/Bis
                                                                    if (odb_EAN_CODE.NeuAppend() == DBCode.__r4success
                                                                        && odb_EAN_CODE.HISLock())
                                                                    {
                                                                        // neue EANIArtNr speichern
                                                                        odb_EAN_CODE.Put("IARTNR", strIArtNrSchreiben);
                                                                        odb_EAN_CODE.Put("GROESSE", String.Format("{0:D02}", iNewVon));
                                                                        odb_EAN_CODE.Put("CODE", arrGroessenEANPrep[iEanGr]);
                                                                        odb_EAN_CODE.unlock();
                                                                    }

                                                                    // Umschlüsselung anpassen
                                                                    if (!dictEAN.ContainsKey(arrGroessenEANPrep[iEanGr]))
                                                                    {
                                                                        dictEAN.Add(arrGroessenEANPrep[iEanGr], String.Format("{0:D02}",iNewVon));
                                                                    }
                                                                    if (!dictEANrev.ContainsKey(String.Format("{0:D02}", iNewVon)))
                                                                    {
                                                                        dictEANrev.Add(String.Format("{0:D02}",iNewVon), arrGroessenEANPrep[iEanGr]);
                                                                    }
                                                                }
                                                                else
                                                                {
                                                                    // außerhalb der EAN-GroesseVon/Bis
                                                                    slistGroesse.Add(iNewVon, arrGroessenEANPrep[iEanGr]);
                                                                }
                                                            }
                                                            else
                                                            {
                                                                // für die Größe gibt es schon einen EAN
                                                                TaldeVik.DBCode.Write_Prot(String.Format("{0}: Der EAN Barcode {1} für die Größe {2} im Zentralsystem kann nicht zu Z-IArtNr {3} zugeordnet werden, für die Größe gibt es schon einen EAN-Code! Bestand für diese EAN/Größe wird nicht übernommen!",
                                                                        strHaendlerArtikelIArtNrProt, arrGroessenEANPrep[iEanGr], arrGroesseNorm[iEanGr], strIArtNrSchreiben), m_strORProtokoll, true);

                                                            }
                                                        }
                                                        else
                                                        {
                                                            // die Grössenposition konnte für diesen Artikel nicht bestimmt werden
                                                            TaldeVik.DBCode.Write_Prot(String.Format("{0}: Der EAN Barcode {1} für die Größe {2} im Zentralsystem kann nicht zu Z-IArtNr {3} zugeordnet werden, Größenposition für diese EAN/Grüße kann nicht ermittelt werden! Bestand für diese EAN/Größe wird nicht übernommen!",
                                                                   strHaendlerArtikelIArtNrProt, arrGroessenEANPrep[iEanGr], arrGroesseNorm[iEanGr], strIArtNrSchreiben), m_strORProtokoll, true);
                                                        }
                                                    }
                                                }

                                                // The reachable bounds only grow across an unbroken
                                                // run of new positions next to the current range.
                                                // For example, with range 5..9 and new positions 3
                                                // and 4, the lower bound reaches 3; with only 3, it
                                                // stays 5 because 4 is missing.
                                                Int32 iGrMinReidft = iGrVon; // kleinste mögliche Gr-Von-Position durch angrenzende neue Größen
                                                Int32 iGrMaxReidft = iGrBis; // größte mögliche Gr-Bis-Position durch angrenzende neue Größen

                                                for (Int32 iEanGrPositions = Convert.ToInt32(OArt.getGrVon()) - 1; iEanGrPositions >= 1; iEanGrPositions--)
                                                {
                                                    if (!slistGroesse.ContainsKey(iEanGrPositions))
                                                    {
                                                        break;
                                                    }
                                                    iGrMinReidft = iEanGrPositions;
                                                }
                                                for (Int32 iEanGrPositions = Convert.ToInt32(OArt.getGrBis()) + 1; iEanGrPositions <= m_iMaxGroesse; iEanGrPositions++)
                                                {
                                                    if (!slistGroesse.ContainsKey(iEanGrPositions))
                                                    {
                                                        break;
                                                    }
                                                    iGrMaxReidft = iEanGrPositions;
                                                }

                                                Int32 iGrMin = Convert.ToInt32(OArt.getGrVon());
                                                Int32 iGrMax = Convert.ToInt32(OArt.getGrBis());
                                                if (slistGroesse.Count > 0)
                                                {
                                                    // The range is extended only as far as sizes that
                                                    // actually carry stock in a mapped branch. New
                                                    // positions without stock stay outside.
                                                    if (iGrMinReidft < iGrVon || iGrMaxReidft > iGrBis)
                                                    {
                                                        // Größengang nur bis zu den Größen mit Bestand erweitern
                                                        if (OArtNr.BestaendeFilialen.BestandFiliale != null)
                                                        {
                                                            foreach (AI_dorraTorArtikelBestandFiliale Bestand in OArtNr.BestaendeFilialen.BestandFiliale)
                                                            {
                                                                String strFilOkey = "";
                                                                string okey = "";
                                                                String strFiliale = Bestand.Filiale;
                                                                if (strFiliale.Length != m_iLenHaendlerFilialNr)
                                                                {
                                                                    strFiliale = String.Format(m_strFormatStringHaendlerFilialNr, Convert.ToInt32(strFiliale));
                                                                }
                                                                if (m_slistOrHaendlerFilialListe.TryGetValue(strFiliale, out okey))
                                                                {
                                                                    for (Int32 iBestand = 0; iBestand < Bestand.Bestand.Length; iBestand++)
                                                                    {
                                                                        if (Convert.ToInt32(Bestand.Bestand[iBestand].Menge) > 0)
                                                                        {
                                                                            strFilOkey = "";
                                                                            if (Bestand.Bestand[iBestand].EAN != null)
                                                                            {
                                                                                iNewVon = 0;

                                                                                if (dictEAN.TryGetValue(Bestand.Bestand[iBestand].EAN.Trim(), out strFilOkey))
                                                                                {
                                                                                    iNewVon = Convert.ToInt32(strFilOkey);
                                                                                }
                                                                                else
                                                                                {
                                                                                    // reverse suchen
                                                                                    foreach (KeyValuePair<Int32, String> kvp in slistGroesse)
                                                                                    {
                                                                                        if (kvp.Value == Bestand.Bestand[iBestand].EAN.Trim())
                                                                                        {
                                                                                            iNewVon = kvp.Key;
                                                                                            break;
                                                                                        }
                                                                                    }
                                                                                }
                                                                                if (iNewVon > 0)
                                                                                {
                                                                                    // prüfen, ob die dazugehörende Position kleiner als die erste oder größer als die letzte Position ist
                                                                                    if (iGrMinReidft < iGrVon && iNewVon < iGrVon && iNewVon >= iGrMinReidft && iNewVon < iGrMin)
                                                                                    {
                                                                                        iGrMin = iNewVon;
                                                                                    }
                                                                                    else if (iGrMaxReidft > iGrBis && iNewVon > iGrBis && iNewVon <= iGrMaxReidft && iNewVon > iGrMax)
                                                                                    {
                                                                                        iGrMax = iNewVon;
                                                                                    }
                                                                                }
                                                                            }
                                                                        }
                                                                    }
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                                // This combines reach and stock. For example, reach
                                                // 3, stocked minimum 4 and old start 5 give a new
                                                // start of max(3,4) = 4.
                                                iGrVon = Math.Max(iGrMinReidft, iGrMin);
                                                iGrBis = Math.Min(iGrMaxReidft, iGrMax);

                                                // neuen EAN einpflegen wenn die neue Größenposition innerhalb des erweiterten Bereiches liegt
                                                foreach (KeyValuePair<Int32, String> kvp in slistGroesse)
                                                {
                                                    iNewVon = kvp.Key;
                                                    // Only new positions inside the extended range get a
                                                    // barcode. The rest remain unassigned for this
                                                    // article.
                                                    if (iNewVon >= iGrVon && iNewVon <= iGrBis &&
                                                        odb_EAN_CODE.HISSeek(strIArtNrSchreiben + String.Format("{0:D02}", iNewVon)) != DBCode.__r4success)
                                                    {
                                                        if (odb_EAN_CODE.NeuAppend() == DBCode.__r4success
                                                            && odb_EAN_CODE.HISLock())
                                                        {
                                                            // neue EANIArtNr speichern
                                                            odb_EAN_CODE.Put("IARTNR", strIArtNrSchreiben);
                                                            odb_EAN_CODE.Put("GROESSE", String.Format("{0:D02}", iNewVon));
                                                            odb_EAN_CODE.Put("CODE", kvp.Value);
                                                            odb_EAN_CODE.unlock();
                                                        }

                                                        // Umschlüsselung anpassen
                                                        if (!dictEAN.ContainsKey(kvp.Value))
                                                        {
                                                            dictEAN.Add(kvp.Value, String.Format("{0:D02}",iNewVon));
                                                        }
                                                        if (!dictEANrev.ContainsKey(String.Format("{0:D02}", iNewVon)))
                                                        {
                                                            dictEANrev.Add(String.Format("{0:D02}",iNewVon), kvp.Value);
                                                        }
                                                    }
                                                }
                                            }

                                            // VK-Preisvergleich mit dem Grundpreis des Artikels
                                            foreach (KeyValuePair<String, String> odict in dictEANrev)
                                            {
                                                // Only the first size (in dictionary order) with a
                                                // positive VK1 and a price group with VK1 > 0 is
                                                // compared. The break below ends the comparison
                                                // after that size.
                                                if (dictPreis.ContainsKey(odict.Value) && dictPreis[odict.Value] != null && dictPreis[odict.Value][0, 0] > 0)
                                                {
                                                    AI_PreisGrp oAI_PreisGrp = OArt.getPreisGrpGroe(Convert.ToInt32(odict.Key));
                                                    if (oAI_PreisGrp != null && oAI_PreisGrp.getVK1() > 0)
                                                    {
                                                        if (odb_OR_ARTPR.HISSeek(strIArtNrSchreiben + m_strOR_Firma) == DBCode.__r4success)
                                                        {
                                                            if (odb_OR_ARTPR.HISLock())
                                                            {
                                                                // The retailer's VK1 is recorded only if it exceeds
                                                                // the central base price by at least the configured
                                                                // threshold, which defaults to 1.0. For example,
                                                                // 89.95 - 88.90 = 1.05 is recorded; a smaller
                                                                // difference deletes the existing record.
                                                                if (Math.Round(dictPreis[odict.Value][0, 0] - oAI_PreisGrp.getVK1(), 2) >= dMindiffGrundpreis)
                                                                {
                                                                    odb_OR_ARTPR.Put("IMPORT_DAT", DateTime.Now.ToString("yyyyMMddHHmmss"));
                                                                    odb_OR_ARTPR.Put("VK1", dictPreis[odict.Value][0, 0]);
                                                                    odb_OR_ARTPR.Put("GROESSE", odict.Key);
                                                                    odb_OR_ARTPR.unlock();
                                                                }
                                                                else
                                                                {
                                                                    odb_OR_ARTPR.LoeschSatz();
                                                                }
                                                                odb_OR_ARTPR.unlock();
                                                            }
                                                        }
                                                        else if (Math.Round(dictPreis[odict.Value][0, 0] - oAI_PreisGrp.getVK1(), 2) >= dMindiffGrundpreis &&
                                                            odb_OR_ARTPR.NeuAppend() == DBCode.__r4success && odb_OR_ARTPR.HISLock())
                                                        {
                                                            odb_OR_ARTPR.Put("IARTNR", strIArtNrSchreiben);
                                                            odb_OR_ARTPR.Put("FIRMA", m_strOR_Firma);
                                                            odb_OR_ARTPR.Put("IMPORT_DAT", DateTime.Now.ToString("yyyyMMddHHmmss"));
                                                            odb_OR_ARTPR.Put("VK1", dictPreis[odict.Value][0, 0]);
                                                            odb_OR_ARTPR.Put("GROESSE", odict.Key);
                                                            odb_OR_ARTPR.unlock();
                                                        }
                                                        // nur den ersten Preis vergleichen
                                                        break;
                                                    }
                                                }
                                            }

                                            // Tradebyte: Preise nach den Update-Einstellungen übernehmen
                                            if (iImportType == 7 && slistIShopUpdate != null
                                                && slistIShopUpdate.ContainsKey(OArt.getLieferant()))
                                            {
                                                ImportXML_UpdatePreise(dictEANrev, dictPreis, ref OArt, ref OArtNr,
                                                    slistIShopUpdate[OArt.getLieferant()], strHaendlerArtikelIArtNrProt,
                                                    m_strORProtokoll);
                                            }

                                            // alle Preisgruppen auf den neuen Groessengang anpassen
                                            if (iGrVon != Convert.ToInt64(OArt.getGrVon()) || iGrBis != Convert.ToInt64(OArt.getGrBis()))
                                            {
                                                AI_PreisGrp[] arr_PreisGrp = OArt.getPreisGrp();
                                                for (Int32 iPreisGrp = 0; iPreisGrp < arr_PreisGrp.Length; iPreisGrp++)
                                                {
                                                    arr_PreisGrp[iPreisGrp].setGrAnfEnd(iGrVon, iGrBis);
                                                    if (iPreisGrp == 0)
                                                    {
                                                        arr_PreisGrp[iPreisGrp].setGrVon(iGrVon);
                                                    }
                                                    if (iPreisGrp == arr_PreisGrp.Length - 1)
                                                    {
                                                        arr_PreisGrp[iPreisGrp].setGrBis(iGrBis);
                                                    }
                                                }
                                            }

                                            SortedList<string, int[]> slistBestaendeFilialen_tmp = new SortedList<string, int[]>();
                                            ImportXML_BestaendeSammeln(OArt, OArtNr, ref slistBestaendeFilialen_tmp, slistBlockBestand, dictEAN);

                                            if (slistBestaendeFilialen_tmp.Count > 0 && m_iMinBestandProGroesse > 0)
                                            {
                                                ImportXML_MindestbestandPruefen(ref slistBestaendeFilialen_tmp, iGrVon, iGrBis);
                                            }

                                            if (slistBestaendeFilialen_tmp.Count >= 1)
                                            {
                                                // When stock is deleted afterwards, every mapped
                                                // branch is added with null so schreibeARTDAT also
                                                // handles the branches without reported stock.
                                                if (!bUpdate && m_iBestandLoeschenNeu_Komplett == 1 ||
                                                    bUpdate && m_iBestandLoeschenNeu_Update == 1)
                                                {
                                                    // wenn die Bestände gelöscht werden, alle Filialen der Umschlüsselungsliste mitgeben
                                                    foreach (string key in slistOR_Filiale.Keys)
                                                    {
                                                        if (!slistBestaendeFilialen_tmp.ContainsKey(key))
                                                        {
                                                            slistBestaendeFilialen_tmp.Add(key, null);
                                                        }
                                                    }
                                                }
                                                Int32 iSchreibeARTDATiFilialenAnzahl = schreibeARTDAT(strIArtNrSchreiben, ref odb_ARTDAT,
                                                    slistBestaendeFilialen_tmp, ref bSchreibeARTDATwarUpdate);
                                                // A result below 1 means no branch record was
                                                // written for this article.
                                                if (iSchreibeARTDATiFilialenAnzahl < 1)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("{0}: Die Bestände für Z-IArtNr {1} im Zentralsystem konnten nicht aktualisiert werden!",
                                                        strHaendlerArtikelIArtNrProt, strIArtNrSchreiben), m_strORProtokoll, true);
                                                }
                                                else
                                                {
                                                    if (!bUpdate && m_iBestandLoeschenNeu_Komplett == 1 ||
                                                    bUpdate && m_iBestandLoeschenNeu_Update == 1)
                                                    {
                                                        // Artikel als bearbeitet kennzeichnen
                                                        if (!m_listIArtNrBearbeitet.Contains(strIArtNrSchreiben))
                                                        {
                                                            m_listIArtNrBearbeitet.Add(strIArtNrSchreiben);
                                                        }
                                                    }
                                                    // The stock counter only counts articles whose
                                                    // ARTDAT write reported an update.
                                                    if (bSchreibeARTDATwarUpdate)
                                                    {
                                                        m_iZaehlerBestand++;
                                                    }
                                                }
                                            }

                                            ImportXML_schreibeCustProp_HArtikelNr_HIArtNr(ref OArt, ref OArtNr);

                                            ImportXML_schreibe_OR_ARTIK_ARTGR(ref odb_OR_ARTIK, ref odb_OR_ARTGR, strIArtNrSchreiben, bM_iArtikelNotFound,
                                                m_strOR_Firma, OArtNr.ArtikelNr,
                                                m_iBildNummerGleichArtikelNr == 0 ? OArtNr.BildNr : "", m_iBildNummerGleichArtikelNr,
                                                m_iAenderung_IArtNr_ArtikelNr, m_vcArtikelNrTrennzeichen,
                                                dictEANrev, arrGroessenEANPrep, arrGroessenpos,
                                                arrGroesse, arrEANGroesse);

                                            if (arrTBArtikelnummernGroessen != null)
                                            {
                                                // Tradebyte
                                                // schreibe OR_ARSKU
                                                ImportXML_schreibe_OR_ARSKU(ref odb_OR_ARSKU, strIArtNrSchreiben, bM_iArtikelNotFound,
                                                    m_strOR_Firma,
                                                    dictEANrev, arrGroessenEANPrep, arrGroessenpos,
                                                    arrGroesse, arrEANGroesse, arrTBArtikelnummernGroessen);
                                            }

                                            // Saison des Artikels anpassen
                                            if (!bMeltatro && OArtNr.STDSaison != null && OArtNr.STDSaison != "XXX" && OArtNr.STDSaison != "" &&
                                                OArtNr.STDSaison.TrimStart('0') != strIniSaisonUnbekannt)
                                            {
                                                Int32 iSaisonAlt = OArt.getSaison();
                                                String strSaisonNeu = OArtNr.STDSaison;
                                                // A current season of -2, -1 or 0 is not replaced. A
                                                // new season of -2, -1 or 0 is applied only if its
                                                // master record has text. Otherwise the season may
                                                // only increase.
                                                if (iSaisonAlt != -2 && iSaisonAlt != -1 && iSaisonAlt != 0)
                                                {
                                                    if (Convert.ToInt32(strSaisonNeu) == -2 || Convert.ToInt32(strSaisonNeu) == -1 || Convert.ToInt32(strSaisonNeu) == 0)
                                                    {
                                                        using (AI_Saison oSaison = AI_Saison.getObject(Convert.ToInt32(strSaisonNeu)))
                                                        {
                                                            if (oSaison.getText().Trim() != "" && OArt.setSaison(oSaison.getNr()))
                                                            {
                                                                TaldeVik.DBCode.Write_Prot(String.Format("{0}: Saisonanpassung {1} auf {2} für Z-ArtikelNr {3}",
                                                                    strHaendlerArtikelIArtNrProt, iSaisonAlt.ToString(), oSaison.getNr().ToString(), OArt.getArtikel_Nr()), m_strORProtokoll, true);
                                                            }
                                                        }
                                                    }
                                                    else if (Convert.ToInt32(strSaisonNeu) > iSaisonAlt)
                                                    {
                                                        using (AI_Saison oSaison = AI_Saison.getObject(Convert.ToInt32(strSaisonNeu)))
                                                        {
                                                            if (oSaison.getText().Trim() != "" && oSaison.getNr() > iSaisonAlt && OArt.setSaison(oSaison.getNr()))
                                                            {
                                                                TaldeVik.DBCode.Write_Prot(String.Format("{0}: Saisonanpassung {1} auf {2} für Z-ArtikelNr {3}",
                                                                    strHaendlerArtikelIArtNrProt, iSaisonAlt.ToString(), oSaison.getNr().ToString(), OArt.getArtikel_Nr()), m_strORProtokoll, true);
                                                            }
                                                        }
                                                    }
                                                }
                                            }

                                            // zusätzliche Custproperties einfügen, wenn noch nicht belegt
                                            if (!bMeltatro && OArtNr.Custproperties != null &&
                                                OArtNr.Custproperties.CustProperty != null && OArtNr.Custproperties.CustProperty.Length != 0)
                                            {
                                                if (m_listDorraTorCustPropIDs == null)
                                                {
                                                    m_listDorraTorCustPropIDs = GlobaleFunktionen.getListeDorraTorCustPropIDs();
                                                    if (m_listDorraTorCustPropIDs.Count > 0)
                                                    {
                                                        strFormatStringCustPropID = String.Format("{{0:D0{0}}}", m_listDorraTorCustPropIDs[0].Length);
                                                    }
                                                }
                                                foreach (AI_dorraTorArtikelCustProperty oCustProp in OArtNr.Custproperties.CustProperty)
                                                {
                                                    // A property is only filled if it is not one of the
                                                    // system's own dorraTor IDs and the central
                                                    // article has no value for it yet. IDs are compared
                                                    // after zero-padding to the width of the first ID in
                                                    // the list.
                                                    if (oCustProp.Value1.Trim().Length > 0 &&
                                                        !m_listDorraTorCustPropIDs.Contains(String.Format(strFormatStringCustPropID, Convert.ToInt32(oCustProp.ID))) &&
                                                        OArt.getCustProp(oCustProp.ID).Trim().Length == 0)
                                                    {
                                                        OArt.setCustProp(oCustProp.ID, oCustProp.Value1);
                                                    }
                                                }
                                            }

                                            // einmalige Korrektur des Herstellers
                                            if (odb_OR_LIKOR.HISSeek(strIArtNrSchreiben) == DBCode.__r4success && odb_OR_LIKOR.GetTrim("LIEF_KORR") == String.Empty)
                                            {
                                                String strGLNNeu = "";
                                                if ((iMapping_ERPHersteller == 1 &&
                                                    (OArtNr.HerstellerGLN == null || OArtNr.HerstellerGLN == "")) || iMapping_ERPHersteller == 2)
                                                {
                                                    String strHerstellerNr = "";
                                                    String strHerstellerName = "";
                                                    if ((iMapping_ERPHersteller == 1 || iMapping_ERPHersteller == 2))
                                                    {
                                                        if (OArtNr.ERPMarkeNr != null && OArtNr.ERPMarkeNr != String.Empty)
                                                        {
                                                            strHerstellerNr = OArtNr.ERPMarkeNr;
                                                        }
                                                        if (OArtNr.ERPMarkeName != null && OArtNr.ERPMarkeName != String.Empty)
                                                        {
                                                            strHerstellerName = OArtNr.ERPMarkeName;
                                                        }
                                                    }
                                                    if (strHerstellerName != String.Empty)
                                                    {
                                                        GlobaleFunktionen.getMappingLieferant(m_strOR_Firma, strHerstellerNr, strHerstellerName, ref odb_OR_LIEF,
                                                            ref m_slistHerstellerNrMapping, ref m_slistHerstellerGLNMapping, ref m_listHerstellerNrMappingFail, true);
                                                        if (m_slistHerstellerNrMapping[strHerstellerNr != string.Empty ? strHerstellerNr : strHerstellerName] != String.Empty)
                                                        {
                                                            strGLNNeu = m_slistHerstellerGLNMapping[strHerstellerNr != string.Empty ? strHerstellerNr : strHerstellerName];
                                                        }
                                                    }
                                                }
                                                else if (OArtNr.HerstellerGLN != null)
                                                {
                                                    strGLNNeu = OArtNr.HerstellerGLN.Trim();
                                                }
                                                String strLiefNrNeu = "";
                                                // Only a 13-digit GLN that resolves to a supplier
                                                // can trigger a correction.
                                                if (strGLNNeu.Length == 13 && oLief.loadWithILN(strGLNNeu, true))
                                                {
                                                    strLiefNrNeu = oLief.getNummer();
                                                }
                                                if (strLiefNrNeu != String.Empty)
                                                {
                                                    String strLiefNrAlt = OArt.getLieferant();
                                                    String strGLNAlt = "";
                                                    using (AI_Lieferant oLieferantAlt = AI_Lieferant.getObject(strLiefNrAlt))
                                                    {
                                                        if (oLieferantAlt.istGueltig())
                                                        {
                                                            strGLNAlt = oLieferantAlt.getILN();
                                                        }
                                                    }
                                                    if (strLiefNrNeu != strLiefNrAlt)
                                                    {
                                                        TaldeVik.DBCode.Write_Prot(String.Format("Korrektur Hersteller für IArtNr {0} / ArtikelNr {1} von LiefNr {2} / GLN {3} auf LiefNr {4} / GLN {5} ",
                                                            strIArtNrSchreiben, OArt.getArtikel_Nr(), strLiefNrAlt, strGLNAlt, strLiefNrNeu, strGLNNeu), m_strORProtokoll, true);
                                                        OArt.setLieferant(strLiefNrNeu, true);
                                                    }
                                                    else
                                                    {
                                                        TaldeVik.DBCode.Write_Prot(String.Format("Keine Korrektur Hersteller für IArtNr {0} / ArtikelNr {1}, da gleiche LiefNr {2} ",
                                                            strIArtNrSchreiben, OArt.getArtikel_Nr(), strLiefNrAlt), m_strORProtokoll, true);
                                                    }
                                                    if (odb_OR_LIKOR.HISLock())
                                                    {
                                                        if (strLiefNrNeu != strLiefNrAlt)
                                                        {
                                                            odb_OR_LIKOR.Put("LIEF_KORR", "1");
                                                        }
                                                        else
                                                        {
                                                            odb_OR_LIKOR.Put("LIEF_KORR", "2");
                                                        }
                                                        odb_OR_LIKOR.Put("DATUM_ZEIT", DateTime.Now.ToString("yyyyMMddHHmmss"));
                                                        odb_OR_LIKOR.Put("FIRMA", strUebergabeFirma);
                                                        odb_OR_LIKOR.Put("LIEFNR_ALT", strLiefNrAlt);
                                                        odb_OR_LIKOR.Put("LIEFNR_NEU", strLiefNrNeu);
                                                        odb_OR_LIKOR.Put("GLN_ALT", strGLNAlt);
                                                        odb_OR_LIKOR.Put("GLN_NEU", strGLNNeu);
                                                        odb_OR_LIKOR.unlock();
                                                    }
                                                }
                                            }

                                            // For Tradebyte, web-shop texts and images are updated
                                            // only for suppliers with update settings from
                                            // OR_DATUP. The image step itself runs for every
                                            // Tradebyte article.
                                            if (iImportType == 7 && slistIShopUpdate != null && slistIShopUpdate.ContainsKey(OArt.getLieferant()))
                                            {
                                                ImportXML_UpdateIShopDaten(ref odb_ISHOPART, ref odb_ISHOPATX, ref OArt, ref OArtNr,
                                                    slistIShopUpdate[OArt.getLieferant()], strHaendlerArtikelIArtNrProt, m_strORProtokoll);
                                            }
                                            if (iImportType == 7)
                                            {
                                                ImportXML_UpdateBilder(strImportVZ, ref OArt, ref OArtNr,
                                                    slistIShopUpdate != null && slistIShopUpdate.ContainsKey(OArt.getLieferant()) ? slistIShopUpdate[OArt.getLieferant()] : null,
                                                    strHaendlerArtikelIArtNrProt, strUebergabeFirma, m_strORProtokoll);
                                            }
                                            m_iZaehlerAktualisierung++;
                                        }
                                        else if (!bMeltatro)
                                        {
                                            // Artikel nicht gefunden Block zur Neuanlage

                                            if (!bImportPreis)
                                            {
                                                TaldeVik.DBCode.Write_Prot(String.Format("{0}: Es wurden nicht für alle Größen Preise übergeben! Artikel wird nicht angelegt!",
                                                    strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                                continue;
                                            }

                                            // Artikel nicht im Händlersystem aktiv
                                            if (OArtNr.iAktiv == 0)
                                            {
                                                TaldeVik.DBCode.Write_Prot(String.Format("{0}: Artikel ist im Händlersystem inaktiv! Artikel wird nicht angelegt!",
                                                    strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                                continue;
                                            }

                                            String strPruefung = "";
                                            String strLieferant;
                                            String strFarbeNr = "";
                                            String strSaisonNr = "";
                                            UInt32 iArtikelart;
                                            String strMaterialNr;
                                            String strWeiteNr;
                                            Boolean bartina;

                                            // vorab prüfen, ob alle Mappings bestätigt sind
                                            if (iMapping_ERPWarengruppe > 0 || iMapping_ERPHersteller > 0 || iMapping_ERPFarbe > 0 || iMapping_ERPSaison > 0)
                                            {
                                                slistKeinMapping.Clear();
                                                if ((iMapping_ERPHersteller == 1 &&
                                                    (OArtNr.HerstellerGLN == null || OArtNr.HerstellerGLN == String.Empty)) || iMapping_ERPHersteller == 2)
                                                {
                                                    String strHerstellerNr = "";
                                                    String strHerstellerName = "";
                                                    if ((iMapping_ERPHersteller == 1 || iMapping_ERPHersteller == 2))
                                                    {
                                                        if (OArtNr.ERPMarkeNr != null && OArtNr.ERPMarkeNr != String.Empty)
                                                        {
                                                            strHerstellerNr = OArtNr.ERPMarkeNr;
                                                        }
                                                        if (OArtNr.ERPMarkeName != null && OArtNr.ERPMarkeName != String.Empty)
                                                        {
                                                            strHerstellerName = OArtNr.ERPMarkeName;
                                                        }
                                                    }
                                                    if (strHerstellerName != String.Empty)
                                                    {
                                                        strLieferant = GlobaleFunktionen.getMappingLieferant(m_strOR_Firma, strHerstellerNr, strHerstellerName, ref odb_OR_LIEF,
                                                            ref m_slistHerstellerNrMapping, ref m_slistHerstellerGLNMapping, ref m_listHerstellerNrMappingFail, false);
                                                        if (strLieferant == "#")
                                                        {
                                                            slistKeinMapping.Add("Hersteller", strHerstellerNr + " " + strHerstellerName);
                                                        }
                                                    }
                                                }
                                                if ((iMapping_ERPWarengruppe == 1 &&
                                                    (OArtNr.EASWarengruppenNr == null || OArtNr.EASWarengruppenNr == "XXX" || OArtNr.EASWarengruppenNr == ""))
                                                    || iMapping_ERPWarengruppe == 2 || iMapping_ERPWarengruppe == 3)
                                                {
                                                    String strIniWarengruppenNrName = "";
                                                    String strIniWarengruppenNrName2 = "";
                                                    switch (iMapping_ERPWarengruppe)
                                                    {
                                                        case 1:
                                                        case 2:
                                                            if (OArtNr.ERPWarengruppenNr != null && OArtNr.ERPWarengruppenNr != String.Empty)
                                                            {
                                                                strIniWarengruppenNrName = OArtNr.ERPWarengruppenNr;
                                                            }
                                                            if (OArtNr.ERPWarengruppenName != null && OArtNr.ERPWarengruppenName != String.Empty)
                                                            {
                                                                strIniWarengruppenNrName2 = OArtNr.ERPWarengruppenName;
                                                            }
                                                            break;
                                                        case 3:
                                                            if (iPosWarengruppeInArtNr > 0 && iLenWarengruppeInArtNr > 0 &&
                                                                OArtNr.ArtikelNr.Length >= iPosWarengruppeInArtNr + iLenWarengruppeInArtNr)
                                                            {
                                                                // The position is 1-based, and the length test
                                                                // demands at least one character after the group
                                                                // code. For example, with position 3 and length 2,
                                                                // "AB12XY" gives "12", while "AB12" is rejected.
                                                                strIniWarengruppenNrName = OArtNr.ArtikelNr.Substring(iPosWarengruppeInArtNr - 1, iLenWarengruppeInArtNr);
                                                                // In mode 3 the group code comes from the article
                                                                // number, so there is no ERP name. A fixed text
                                                                // fills the name, which the mapping call requires to
                                                                // be non-empty.
                                                                strIniWarengruppenNrName2 = "unbekannt";
                                                            }
                                                            break;
                                                    }
                                                    if (strIniWarengruppenNrName != String.Empty && strIniWarengruppenNrName2 != String.Empty)
                                                    {
                                                        // The dry-run result is kept in strPruefung, but
                                                        // strPruefung is reset before the real warehouse
                                                        // group lookup below.
                                                        strPruefung = GlobaleFunktionen.getMappingWarengruppe(m_strOR_Firma, strIniWarengruppenNrName, strIniWarengruppenNrName2,
                                                                                                             ref odb_OR_WGRP, ref m_slistWarengruppenMapping, ref m_listWarengruppenMappingFail, false);
                                                        if (strPruefung == "#")
                                                        {
                                                            slistKeinMapping.Add("WG", strIniWarengruppenNrName + " " + strIniWarengruppenNrName2);
                                                        }
                                                    }
                                                }
                                                if ((iMapping_ERPFarbe == 1 &&
                                                    (OArtNr.EASFarbeNr == null || OArtNr.EASFarbeNr == "XXX" || OArtNr.EASFarbeNr == ""))
                                                    || iMapping_ERPFarbe == 2 || iMapping_ERPFarbe == 3 || iMapping_ERPFarbe == 4 || iMapping_ERPFarbe == 5)
                                                {
                                                    String strIniFarbNr = "";
                                                    String strIniFarbName = "";
                                                    switch (iMapping_ERPFarbe)
                                                    {
                                                        case 1:
                                                        case 2:
                                                            if (OArtNr.ERPFarbeNr != null && OArtNr.ERPFarbeNr != String.Empty)
                                                            {
                                                                strIniFarbNr = OArtNr.ERPFarbeNr;
                                                            }
                                                            if (OArtNr.ERPFarbeName != null && OArtNr.ERPFarbeName != String.Empty)
                                                            {
                                                                strIniFarbName = OArtNr.ERPFarbeName;
                                                            }
                                                            break;
                                                        case 3:
                                                        case 4:
                                                            String strIniFarbenTextnr = "";
                                                            // In modes 3 and 4 the colour name comes from the
                                                            // extended colour text. Mode 4 falls back to the
                                                            // factory description, and in the end the whole
                                                            // extended text is used as the name.
                                                            GlobaleFunktionen.FarbeLieferant_Nummer_Name(OArtNr.HisFarbTextErweitert, ref strIniFarbenTextnr, ref strIniFarbName, 1);
                                                            if (strIniFarbName == String.Empty && iMapping_ERPFarbe == 4)
                                                            {
                                                                GlobaleFunktionen.FarbeFabrikbezeichnung(OArtNr.Fabrikbezeichnung, ref strIniFarbName, 0);
                                                            }
                                                            if (strIniFarbName == String.Empty)
                                                            {
                                                                strIniFarbName = OArtNr.HisFarbTextErweitert;
                                                            }
                                                            break;
                                                        case 5:
                                                            GlobaleFunktionen.FarbeFabrikbezeichnung(OArtNr.Fabrikbezeichnung, ref strIniFarbName, 0);
                                                            break;
                                                    }
                                                    if (strIniFarbName != String.Empty)
                                                    {
                                                        strFarbeNr = GlobaleFunktionen.getMappingFarbe(m_strOR_Firma, strIniFarbNr, strIniFarbName, ref odb_OR_FARB,
                                                                                                         ref m_slistFarbMapping, ref m_listFarbMappingFail, false);
                                                        if (strFarbeNr == "#")
                                                        {
                                                            slistKeinMapping.Add("Farbe", strIniFarbNr + " " + strIniFarbName);
                                                        }
                                                    }
                                                }
                                                if ((iMapping_ERPSaison == 1 &&
                                                    (OArtNr.STDSaison == null || OArtNr.STDSaison == "XXX" || OArtNr.STDSaison == ""))
                                                    || iMapping_ERPSaison == 2)
                                                {
                                                    String strIniSaisonNr = "";
                                                    String strIniSaisonName = "";
                                                    if ((iMapping_ERPSaison == 1 || iMapping_ERPSaison == 2))
                                                    {
                                                        if (OArtNr.ERPSaisonNr != null && OArtNr.ERPSaisonNr != String.Empty)
                                                        {
                                                            strIniSaisonNr = OArtNr.ERPSaisonNr;
                                                        }
                                                        if (OArtNr.ERPSaisonName != null && OArtNr.ERPSaisonName != String.Empty)
                                                        {
                                                            strIniSaisonName = OArtNr.ERPSaisonName;
                                                        }
                                                    }
                                                    if (strIniSaisonName != String.Empty)
                                                    {
                                                        strSaisonNr = GlobaleFunktionen.getMappingSaison(m_strOR_Firma, strIniSaisonNr, strIniSaisonName, ref odb_OR_SAIS,
                                                                                                         ref m_slistSaisonMapping, ref m_listSaisonMappingFail, false);
                                                        if (strSaisonNr == "#")
                                                        {
                                                            slistKeinMapping.Add("Saison", strIniSaisonNr + " " + strIniSaisonName);
                                                        }
                                                    }
                                                }
                                                if (slistKeinMapping.Count > 0)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(GlobaleFunktionen.getTextStammdatenKeinMapping(OArtNr.ArtikelNr, ref slistKeinMapping, ""),
                                                        m_strORProtokoll, true);
                                                    continue;
                                                }
                                                if (!pruefeBestandOK(OArtNr, m_slistOrHaendlerFilialListe))
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("{0}: Es wurde für keine Filiale / Größe Bestand übergeben! Der Artikel wird nicht angelegt!",
                                                        strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                                    continue;
                                                }
                                            }

                                            iArtikelart = 1;
                                            strMaterialNr = "";
                                            strWeiteNr = "";

                                            // Hersteller ermitteln
                                            bartina = true;
                                            strLieferant = "";
                                            if ((iMapping_ERPHersteller == 1 &&
                                                (OArtNr.HerstellerGLN == null || OArtNr.HerstellerGLN == "")) || iMapping_ERPHersteller == 2)
                                            {
                                                String strHerstellerNr = "";
                                                String strHerstellerName = "";
                                                if ((iMapping_ERPHersteller == 1 || iMapping_ERPHersteller == 2))
                                                {
                                                    if (OArtNr.ERPMarkeNr != null && OArtNr.ERPMarkeNr != String.Empty)
                                                    {
                                                        strHerstellerNr = OArtNr.ERPMarkeNr;
                                                    }
                                                    if (OArtNr.ERPMarkeName != null && OArtNr.ERPMarkeName != String.Empty)
                                                    {
                                                        strHerstellerName = OArtNr.ERPMarkeName;
                                                    }
                                                }
                                                if (strHerstellerName != String.Empty)
                                                {
                                                    GlobaleFunktionen.getMappingLieferant(m_strOR_Firma, strHerstellerNr, strHerstellerName, ref odb_OR_LIEF,
                                                        ref m_slistHerstellerNrMapping, ref m_slistHerstellerGLNMapping, ref m_listHerstellerNrMappingFail, true);
                                                    if (m_slistHerstellerNrMapping[strHerstellerNr != string.Empty ? strHerstellerNr : strHerstellerName] != String.Empty)
                                                    {
                                                        OArtNr.HerstellerNr = m_slistHerstellerNrMapping[strHerstellerNr != string.Empty ? strHerstellerNr : strHerstellerName];
                                                        OArtNr.HerstellerGLN = m_slistHerstellerGLNMapping[strHerstellerNr != string.Empty ? strHerstellerNr : strHerstellerName];
                                                        strLieferant = m_slistHerstellerNrMapping[strHerstellerNr != string.Empty ? strHerstellerNr : strHerstellerName];
                                                        String strHerstellerGLN = m_slistHerstellerGLNMapping[strHerstellerNr != string.Empty ? strHerstellerNr : strHerstellerName];
                                                        using (AI_Lieferant oLieferant = AI_Lieferant.getObject(strLieferant))
                                                        {
                                                            if (oLieferant.getName1().Trim() == "")
                                                            {
                                                                TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel ist der Hersteller {1} ungültig! Der Artikel wird nicht angelegt!",
                                                                    strHaendlerArtikelIArtNrProt, strLieferant), m_strORProtokoll, true);
                                                                bartina = false;
                                                            }
                                                        }
                                                    }
                                                    else
                                                    {
                                                        // mapping nicht gelungen
                                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: ArtikelNr mit ERP-Marke {1} {2} wird übersprungen, da kein passender HIS-Hersteller ermittelt werden konnte!",
                                                            strHaendlerArtikelIArtNrProt, strHerstellerNr, strHerstellerName), m_strORProtokoll, true);
                                                        bartina = false;
                                                    }
                                                }
                                                else
                                                {
                                                    // keine ERP-Hersteller
                                                    TaldeVik.DBCode.Write_Prot(String.Format("{0}: ArtikelNr wird übersprungen, da keine passender HIS-Hersteller ermittelt werden konnte (keine Hersteller-GLN und keine ERP-Marke) !",
                                                        strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                                    bartina = false;
                                                }
                                            }
                                            // hier muss die Herstellernummer vorhanden sein
                                            else if (OArtNr.HerstellerGLN != null)
                                            {
                                                if (OArtNr.HerstellerGLN.Trim().Length == 13 && oLief.loadWithILN(OArtNr.HerstellerGLN, true))
                                                {
                                                    strLieferant = oLief.getNummer();
                                                }
                                                else
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("{0}: Es ist noch kein Hersteller/Lieferanten mit der GLN {1} und der HändlerherstellerNr {2} im Zentralsystem angelegt! Artikel wird nicht angelegt!",
                                                        strHaendlerArtikelIArtNrProt, OArtNr.HerstellerGLN, OArtNr.HerstellerNr), m_strORProtokoll, true);
                                                    // fehlende GLN im GLN-Protokoll ausgeben
                                                    if (OArtNr.HerstellerGLN.ToUpper() != "XXX" && strORProtokoll_GLN != string.Empty)
                                                    {
                                                        if (!slistFehlGLN.ContainsKey(OArtNr.HerstellerGLN) ||
                                                            !slistFehlGLN[OArtNr.HerstellerGLN].Contains(strHaendlerArtikelIArtNrProt))
                                                        {
                                                            if (!slistFehlGLN.ContainsKey(OArtNr.HerstellerGLN))
                                                            {
                                                                slistFehlGLN.Add(OArtNr.HerstellerGLN, new List<string>());
                                                            }
                                                            if (!slistFehlGLN[OArtNr.HerstellerGLN].Contains(strHaendlerArtikelIArtNrProt))
                                                            {
                                                                slistFehlGLN[OArtNr.HerstellerGLN].Add(strHaendlerArtikelIArtNrProt);
                                                            }
                                                            try
                                                            {
                                                                String strFal = "";
                                                                foreach (AI_dorraTorArtikelVKPreis vkPreis in OArtNr.VKPreise.VKPreis)
                                                                {
                                                                    if (vkPreis != null && vkPreis.EAN != null && vkPreis.EAN != string.Empty)
                                                                    {
                                                                        strFal = vkPreis.EAN;
                                                                        break;
                                                                    }
                                                                }
                                                                // The GLN and EAN are wrapped in quotes so that
                                                                // spreadsheet programs keep the leading zeros.
                                                                TaldeVik.DBCode.Write_Prot(
                                                                    String.Format(";'{0}';{1};{2};'{3}';{4}", OArtNr.HerstellerGLN,
                                                                    OArtNr.ERPMarkeName != null && OArtNr.ERPMarkeName != string.Empty ?
                                                                    OArtNr.ERPMarkeName : "",
                                                                    m_strOR_Firma, strFal, strHaendlerArtikelIArtNrProt),
                                                                    strORProtokoll_GLN, true);
                                                            }
                                                            catch
                                                            {
                                                            }
                                                        }
                                                    }
                                                    bartina = false;
                                                }
                                            }
                                            else
                                            {
                                                // kein Hersteller übergeben Artikel wird nicht importiert
                                                TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel ist keine Hersteller/Lieferanten GLN hinterlegt! Der Artikel wird nicht angelegt!",
                                                    strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                                bartina = false;
                                            }

                                            // Warengruppe ermitteln
                                            strPruefung = "";
                                            if ((iMapping_ERPWarengruppe == 1 &&
                                                (OArtNr.EASWarengruppenNr == null || OArtNr.EASWarengruppenNr == "XXX" || OArtNr.EASWarengruppenNr == ""))
                                                || iMapping_ERPWarengruppe == 2 || iMapping_ERPWarengruppe == 3)
                                            {
                                                String strIniWarengruppenNrName = "";
                                                String strIniWarengruppenNrName2 = "";
                                                switch (iMapping_ERPWarengruppe)
                                                {
                                                    case 1:
                                                    case 2:
                                                        if (OArtNr.ERPWarengruppenNr != null && OArtNr.ERPWarengruppenNr != String.Empty)
                                                        {
                                                            strIniWarengruppenNrName = OArtNr.ERPWarengruppenNr;
                                                        }
                                                        if (OArtNr.ERPWarengruppenName != null && OArtNr.ERPWarengruppenName != String.Empty)
                                                        {
                                                            strIniWarengruppenNrName2 = OArtNr.ERPWarengruppenName;
                                                        }
                                                        break;
                                                    case 3:
                                                        if (iPosWarengruppeInArtNr > 0 && iLenWarengruppeInArtNr > 0 &&
                                                            OArtNr.ArtikelNr.Length >= iPosWarengruppeInArtNr + iLenWarengruppeInArtNr)
                                                        {
                                                            strIniWarengruppenNrName = OArtNr.ArtikelNr.Substring(iPosWarengruppeInArtNr - 1, iLenWarengruppeInArtNr);
                                                            strIniWarengruppenNrName2 = "unbekannt";
                                                        }
                                                        break;
                                                }
                                                if (strIniWarengruppenNrName != String.Empty && strIniWarengruppenNrName2 != String.Empty)
                                                {
                                                    GlobaleFunktionen.getMappingWarengruppe(m_strOR_Firma, strIniWarengruppenNrName, strIniWarengruppenNrName2,
                                                                                           ref odb_OR_WGRP, ref m_slistWarengruppenMapping, ref m_listWarengruppenMappingFail, true);
                                                    if (m_slistWarengruppenMapping[strIniWarengruppenNrName] != String.Empty)
                                                    {
                                                        // The mapped warehouse group must have exactly the
                                                        // system's group-number length. Shorter or longer
                                                        // results reject the article.
                                                        if (m_slistWarengruppenMapping[strIniWarengruppenNrName].Length == m_iLenWarenGrpNr)
                                                        {
                                                            OArtNr.EASWarengruppenNr = m_slistWarengruppenMapping[strIniWarengruppenNrName];
                                                            strPruefung = m_slistWarengruppenMapping[strIniWarengruppenNrName];
                                                            using (AI_Warengruppe oWarengruppe = AI_Warengruppe.getObject(strPruefung))
                                                            {
                                                                if (oWarengruppe.getText().Trim() == "")
                                                                {
                                                                    TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel ist die EAS-Warengruppe {1} ungültig! Der Artikel wird nicht angelegt!", strHaendlerArtikelIArtNrProt, strPruefung), m_strORProtokoll, true);
                                                                    bartina = false;
                                                                }
                                                            }
                                                        }
                                                        else
                                                        {
                                                            TaldeVik.DBCode.Write_Prot(String.Format("{0}: Artikel mit ERP-WG: {1} {2} wird übersprungen, da keine passende {3}-stellige HIS-WG ermittelt werden konnte.  ",
                                                                strHaendlerArtikelIArtNrProt, strIniWarengruppenNrName, strIniWarengruppenNrName2, m_iLenWarenGrpNr), m_strORProtokoll, true);
                                                            bartina = false;
                                                        }
                                                    }
                                                    else
                                                    {
                                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Artikel mit ERP-WG {1} {2} wird übersprungen, da keine passende HIS-WG ermittelt werden konnte!",
                                                            strHaendlerArtikelIArtNrProt, strIniWarengruppenNrName, strIniWarengruppenNrName2), m_strORProtokoll, true);
                                                        bartina = false;
                                                    }
                                                }
                                                else
                                                {
                                                    // keine ERP-Warengruppe vorhanden
                                                    TaldeVik.DBCode.Write_Prot(String.Format("{0}: Artikel wird übersprungen, da keine passende HIS-WG ermittelt werden konnte (keine EAS- und keine ERP-WG) !",
                                                        strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                                    bartina = false;
                                                }
                                            }
                                            // keine EAS-Warengruppe
                                            else if (OArtNr.EASWarengruppenNr == null || OArtNr.EASWarengruppenNr == "XXX" || OArtNr.EASWarengruppenNr == "")
                                            {
                                                TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel ist keine EAS-Warengruppe für die Umrechnung festgelegt! Der Artikel wird nicht angelegt!",
                                                    strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                                bartina = false;
                                            }
                                            else if (OArtNr.EASWarengruppenNr == "0")
                                            {
                                                TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel ist die EASWarengruppe \"0\" ungültig! Der Artikel wird nicht angelegt!",
                                                    strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                                bartina = false;
                                            }
                                            else
                                            {
                                                // Korrektur der Stellen im Warengruppenkonstrukt
                                                strPruefung = OArtNr.EASWarengruppenNr.PadLeft(m_iLenWarenGrpNr, '0');
                                                using (AI_Warengruppe oWarengruppe = AI_Warengruppe.getObject(strPruefung))
                                                {
                                                    if (oWarengruppe.getText().Trim() == "")
                                                    {
                                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel ist die EAS-Warengruppe {1} ungültig! Der Artikel wird nicht angelegt!", strHaendlerArtikelIArtNrProt, strPruefung), m_strORProtokoll, true);
                                                        bartina = false;
                                                    }
                                                }
                                            }

                                            // Farbe ermitteln
                                            strFarbeNr = "";
                                            if ((iMapping_ERPFarbe == 1 &&
                                                (OArtNr.EASFarbeNr == null || OArtNr.EASFarbeNr == "XXX" || OArtNr.EASFarbeNr == ""))
                                                || iMapping_ERPFarbe == 2 || iMapping_ERPFarbe == 3 || iMapping_ERPFarbe == 4 || iMapping_ERPFarbe == 5)
                                            {
                                                String strIniFarbNr = "";
                                                String strIniFarbName = "";

                                                switch (iMapping_ERPFarbe)
                                                {
                                                    case 1:
                                                    case 2:
                                                        if (OArtNr.ERPFarbeNr != null && OArtNr.ERPFarbeNr != String.Empty)
                                                        {
                                                            strIniFarbNr = OArtNr.ERPFarbeNr;
                                                        }
                                                        if (OArtNr.ERPFarbeName != null && OArtNr.ERPFarbeName != String.Empty)
                                                        {
                                                            strIniFarbName = OArtNr.ERPFarbeName;
                                                        }
                                                        break;
                                                    case 3:
                                                    case 4:
                                                        String strIniFarbenTextnr = "";
                                                        GlobaleFunktionen.FarbeLieferant_Nummer_Name(OArtNr.HisFarbTextErweitert, ref strIniFarbenTextnr, ref strIniFarbName, 1);
                                                        if (strIniFarbName == String.Empty && iMapping_ERPFarbe == 4) // und standardfarbcode nicht vorhanden
                                                        {
                                                            GlobaleFunktionen.FarbeFabrikbezeichnung(OArtNr.Fabrikbezeichnung, ref strIniFarbName, 0);
                                                        }
                                                        if (strIniFarbName == String.Empty)
                                                        {
                                                            strIniFarbName = OArtNr.HisFarbTextErweitert;
                                                        }
                                                        break;
                                                    case 5:
                                                        GlobaleFunktionen.FarbeFabrikbezeichnung(OArtNr.Fabrikbezeichnung, ref strIniFarbName, 0);
                                                        break;
                                                }
                                                if (strIniFarbName != String.Empty)
                                                {
                                                    GlobaleFunktionen.getMappingFarbe(m_strOR_Firma, strIniFarbNr, strIniFarbName, ref odb_OR_FARB,
                                                                                     ref m_slistFarbMapping, ref m_listFarbMappingFail, true);
                                                    if (m_slistFarbMapping[strIniFarbNr != string.Empty ? strIniFarbNr : strIniFarbName] != String.Empty)
                                                    {
                                                        OArtNr.EASFarbeNr = m_slistFarbMapping[strIniFarbNr != string.Empty ? strIniFarbNr : strIniFarbName];
                                                        strFarbeNr = m_slistFarbMapping[strIniFarbNr != string.Empty ? strIniFarbNr : strIniFarbName];
                                                        // Colour, material and width master objects are
                                                        // looked up with number + 1. Seasons are looked up
                                                        // with the plain number.
                                                        using (AI_Farbe oFarbe = AI_Farbe.getObject(Convert.ToInt32(strFarbeNr) + 1))
                                                        {
                                                            if (oFarbe.getText().Trim() == "")
                                                            {
                                                                TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel ist die EAS-Farbe {1} ungültig! Der Artikel wird nicht angelegt!",
                                                                    strHaendlerArtikelIArtNrProt, strFarbeNr), m_strORProtokoll, true);
                                                                bartina = false;
                                                            }
                                                        }
                                                    }
                                                    else
                                                    {
                                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Artikel mit ERP-Farbe {1} {2} wird übersprungen, da keine passende HIS-Farbe ermittelt werden konnte!",
                                                            strHaendlerArtikelIArtNrProt, strIniFarbNr, strIniFarbName), m_strORProtokoll, true);
                                                        bartina = false;
                                                    }
                                                }
                                                else
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("{0}: Artikel wird übersprungen, da keine passende HIS-Farbe ermittelt werden konnte (keine EAS-und keine ERP- oder Hersteller-Farbe) !",
                                                        strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                                    bartina = false;
                                                }
                                            }
                                            else if (OArtNr.EASFarbeNr == null || OArtNr.EASFarbeNr == "XXX" || OArtNr.EASFarbeNr == "")
                                            {
                                                // keine EAS-Farbe vorhanden
                                                TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel ist im Händlersystem keine EAS-Farbe für die Umrechnung festgelegt! Der Artikel wird nicht angelegt!",
                                                    strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                                bartina = false;
                                            }
                                            else
                                            {
                                                strFarbeNr = OArtNr.EASFarbeNr;
                                                using (AI_Farbe oFarbe = AI_Farbe.getObject(Convert.ToInt32(strFarbeNr) + 1))
                                                {
                                                    if (oFarbe.getText().Trim() == "")
                                                    {
                                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel ist die EAS-Farbe {1} ungültig! Der Artikel wird nicht angelegt!",
                                                            strHaendlerArtikelIArtNrProt, strFarbeNr), m_strORProtokoll, true);
                                                        bartina = false;
                                                    }
                                                }
                                            }

                                            // EAS-Material leer
                                            if (OArtNr.EASMaterial == null || OArtNr.EASMaterial == "XXX" || OArtNr.EASMaterial == "")
                                            {
                                                // keine EAS-Material
                                                strMaterialNr = "0";
                                            }
                                            else
                                            {
                                                strMaterialNr = OArtNr.EASMaterial;
                                                using (AI_Material oMat = AI_Material.getObject(Convert.ToInt32(strMaterialNr) + 1))
                                                {
                                                    if (oMat.getText().Trim() == "")
                                                    {
                                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den ist das EAS-Material {1} ungültig! Der Artikel wird nicht angelegt!",
                                                            strHaendlerArtikelIArtNrProt, strMaterialNr), m_strORProtokoll, true);
                                                        bartina = false;
                                                    }
                                                }
                                            }

                                            // Saison ermitteln
                                            strSaisonNr = "";
                                            if ((iMapping_ERPSaison == 1 &&
                                                (OArtNr.STDSaison == null || OArtNr.STDSaison == "XXX" || OArtNr.STDSaison == ""))
                                                || iMapping_ERPSaison == 2)
                                            {
                                                String strIniSaisonNr = "";
                                                String strIniSaisonName = "";
                                                if ((iMapping_ERPSaison == 1 || iMapping_ERPSaison == 2))
                                                {
                                                    if (OArtNr.ERPSaisonNr != null && OArtNr.ERPSaisonNr != String.Empty)
                                                    {
                                                        strIniSaisonNr = OArtNr.ERPSaisonNr;
                                                    }
                                                    if (OArtNr.ERPSaisonName != null && OArtNr.ERPSaisonName != String.Empty)
                                                    {
                                                        strIniSaisonName = OArtNr.ERPSaisonName;
                                                    }
                                                }
                                                if (strIniSaisonName != String.Empty)
                                                {
                                                    GlobaleFunktionen.getMappingSaison(m_strOR_Firma, strIniSaisonNr, strIniSaisonName, ref odb_OR_SAIS,
                                                                                       ref m_slistSaisonMapping, ref m_listSaisonMappingFail, true);
                                                    // überschreibt ggfs STDSaison
                                                    if (m_slistSaisonMapping[strIniSaisonNr != string.Empty ? strIniSaisonNr : strIniSaisonName] != String.Empty)
                                                    {
                                                        OArtNr.STDSaison = m_slistSaisonMapping[strIniSaisonNr != string.Empty ? strIniSaisonNr : strIniSaisonName];
                                                        strSaisonNr = m_slistSaisonMapping[strIniSaisonNr != string.Empty ? strIniSaisonNr : strIniSaisonName];
                                                        using (AI_Saison oSaison = AI_Saison.getObject(Convert.ToInt32(strSaisonNr)))
                                                        {
                                                            if (oSaison.getText().Trim() == "")
                                                            {
                                                                TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel ist die STDSaison {1} ungültig! Der Artikel wird nicht angelegt!",
                                                                    strHaendlerArtikelIArtNrProt, strSaisonNr), m_strORProtokoll, true);
                                                                bartina = false;
                                                            }
                                                        }
                                                    }
                                                    else
                                                    {
                                                        // wenn das Mapping nicht gelungen ist, soll der Artikel nicht übernommen werden
                                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Artikel mit ERP-Saison {1} {2} wird übersprungen, da keine passende HIS-Saison ermittelt werden konnte!",
                                                            strHaendlerArtikelIArtNrProt, strIniSaisonNr, strIniSaisonName), m_strORProtokoll, true);
                                                        bartina = false;
                                                    }
                                                }
                                                else
                                                {
                                                    // If the mapping mode applies but the file has no
                                                    // ERP season name, the configured "unknown season"
                                                    // number is used and no validation is done.
                                                    OArtNr.STDSaison = strIniSaisonUnbekannt;
                                                    strSaisonNr = strIniSaisonUnbekannt;
                                                }
                                            }
                                            // keine EAS-Saison vorhanden
                                            else if (OArtNr.STDSaison == null || OArtNr.STDSaison == "XXX" || OArtNr.STDSaison == "")
                                            {
                                                TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel ist keine STDSaison für die Umrechnung festgelegt! Der Artikel wird nicht angelegt!",
                                                    strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                                bartina = false;
                                            }
                                            // EAS-Saison vorhanden
                                            else
                                            {
                                                strSaisonNr = OArtNr.STDSaison;
                                                using (AI_Saison oSaison = AI_Saison.getObject(Convert.ToInt32(strSaisonNr)))
                                                {
                                                    if (oSaison.getText().Trim() == "")
                                                    {
                                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel ist die STDSaison {1} ungültig! Der Artikel wird nicht angelegt!",
                                                            strHaendlerArtikelIArtNrProt, strSaisonNr), m_strORProtokoll, true);
                                                        bartina = false;
                                                    }
                                                }
                                            }

                                            // EAS-Weite leer
                                            if (OArtNr.STDWeite == null || OArtNr.STDWeite == "XXX" || OArtNr.STDWeite == "")
                                            {
                                                // keine EAS-Weite
                                                strWeiteNr = "0";
                                            }
                                            else
                                            {
                                                strWeiteNr = OArtNr.STDWeite;
                                                using (AI_Weite oWeite = AI_Weite.getObject(Convert.ToInt32(strWeiteNr) + 1))
                                                {
                                                    if (oWeite.getText().Trim() == "")
                                                    {
                                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel ist die Std-Weite {1} ungültig! Der Artikel wird nicht angelegt!",
                                                            strHaendlerArtikelIArtNrProt, strWeiteNr), m_strORProtokoll, true);
                                                        bartina = false;
                                                    }
                                                }
                                            }

                                            // Artikelart der Warengruppe
                                            iArtikelart = GlobaleFunktionen.getWarengruppeArtikelart(strPruefung, ref slistWGArtikelart);

                                            // Größengänge der Artikelart ermitteln
                                            GlobaleFunktionen.getArtikelartGG(iArtikelart, ref slistEASgg, strIni);

                                            listGgRep.Clear();

                                            // Candidate lists are tried in order: the Tradebyte
                                            // standard scales first, when present, then the scales
                                            // for the article type.
                                            if (iImportType == 7 && listGrgStd.Count > 0)
                                            {
                                                listGgRep.Add(listGrgStd);
                                            }
                                            if (slistEASgg[iArtikelart].Count > 0)
                                            {
                                                listGgRep.Add(slistEASgg[iArtikelart]);
                                            }

                                            // Größengang ermitteln
                                            Int32 i_auswahllauf = ErmittleHisGG(colGroesse, arr_Groesse, iImportType, listGgRep, listPruefungGroessenOhneSort);
                                            // zweiter Versuch mit den Spezialgrößen
                                            if (i_auswahllauf == 0)
                                            {
                                                // The second attempt uses the special-size labels
                                                // and only runs for Renbelor, FEE and Valtalia data.
                                                switch (iImportType)
                                                {
                                                    case 1: // Renbelor
                                                    case 3: // Fee
                                                    case 4: // Valtalia
                                                        i_auswahllauf = ErmittleHisGG(colGr, arr_Groesse, iImportType, listGgRep, listPruefungGroessenOhneSort);
                                                        break;
                                                    default:
                                                        break;
                                                }
                                            }

                                            if (i_auswahllauf == 0)
                                            {
                                                String strCGRJ = "";
                                                foreach (String strGr in colGroesse)
                                                {
                                                    strCGRJ = strCGRJ + strGr + " ";
                                                }
                                                TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel kann kein Größengang ermittelt werden! Artikel wird nicht angelegt! {1}",
                                                    strHaendlerArtikelIArtNrProt, strCGRJ), m_strORProtokoll, true);
                                                bartina = false;
                                            }

                                            // In mapping-only mode the checks run and the mappings
                                            // get confirmed, but nothing is created.
                                            if (!bartina || bNurMapping)
                                            {
                                                continue;
                                            }

                                            // Neuanlage im Zentralsystem
                                            AI_Groessen oGr = AI_Groessen.getObject(i_auswahllauf);
                                            if (oGr != null)
                                            {
                                                Int32 iCountGr = 0;
                                                Int32 iCountGrTmp = 0;
                                                foreach (String strEANPrep in arrGroessenEANPrep)
                                                {
                                                    // For Renbelor, the raw label, normalised label,
                                                    // special-size form and stored normalised form are
                                                    // tried in turn. The first non-zero position wins.
                                                    if (iImportType == 1)
                                                    {
                                                        iCountGrTmp = oGr.getGroePos(arrGroesse[iCountGr], true, true);
                                                        if (iCountGrTmp == 0)
                                                        {
                                                            iCountGrTmp = oGr.getGroeNormPos(arrGroesse[iCountGr], true, true);
                                                        }
                                                        if (iCountGrTmp == 0)
                                                        {
                                                            iCountGrTmp = oGr.getGroeNormPos(MakeSpezialGr(arrGroesse[iCountGr]), true, true);
                                                        }
                                                        if (iCountGrTmp == 0)
                                                        {
                                                            iCountGrTmp = oGr.getGroeNormPos(arrGroesseNorm[iCountGr]);
                                                        }
                                                    }
                                                    else
                                                    {
                                                        iCountGrTmp = oGr.getGroeNormPos(arrGroesseNorm[iCountGr]);
                                                    }
                                                    // Only sizes with a position and an EAN of the
                                                    // accepted length get a barcode. Barcodes already
                                                    // collected keep priority.
                                                    if (iCountGrTmp >= 1 && strEANPrep.Length >= 12 && strEANPrep.Length <= 13)
                                                    {
                                                        // wenn die Größe/ EAN schon vorhanden ist, nicht überschreiben
                                                        if (!dictEAN.ContainsKey(strEANPrep))
                                                        {
                                                            dictEAN.Add(strEANPrep, String.Format("{0:D02}", iCountGrTmp));
                                                        }
                                                        if (!dictEANrev.ContainsKey(String.Format("{0:D02}", iCountGrTmp)))
                                                        {
                                                            dictEANrev.Add(String.Format("{0:D02}", iCountGrTmp), strEANPrep);
                                                        }
                                                    }
                                                    // dictGg maps the retailer's GrIndex to the central
                                                    // size position, both as two digits, e.g. "03" to
                                                    // "07". A size without a position maps to "00".
                                                    if (!dictGg.ContainsKey(String.Format("{0:D02}", Convert.ToInt32(arrGroessenpos[iCountGr]))))
                                                    {
                                                        dictGg.Add(String.Format("{0:D02}", Convert.ToInt32(arrGroessenpos[iCountGr])), String.Format("{0:D02}",
                                                            iCountGrTmp));
                                                    }
                                                    iCountGr++;
                                                }
                                            }
                                            else
                                            {
                                                String strCGRJ = "";
                                                foreach (String strGr in colGroesse)
                                                {
                                                    strCGRJ = strCGRJ + strGr + " ";
                                                }
                                                TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel kann kein Größengang ermittelt werden! Artikel wird nicht angelegt! {1}",
                                                    strHaendlerArtikelIArtNrProt, strCGRJ), m_strORProtokoll, true);
                                                continue;
                                            }

                                            if (dictEANrev.Count == 0)
                                            {
                                                String strCGRJ = "";
                                                foreach (String strGr in colGroesse)
                                                {
                                                    strCGRJ = strCGRJ + strGr + " ";
                                                }
                                                TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel konnte kein EAN ermittelt werden! Der Artikel wird nicht angelegt! {1}",
                                                    strHaendlerArtikelIArtNrProt, strCGRJ), m_strORProtokoll, true);
                                                continue;
                                            }

                                            // Sortierung der Größenpositionen prüfen
                                            Int32 iGrPosVorher = 0;
                                            Boolean bArtikelSortiert = true;
                                            String strGarrPr = "";
                                            // The positions must not decrease in the order the
                                            // sizes were delivered. The first falling position
                                            // marks the article as unsorted.
                                            foreach (KeyValuePair<String, String> odict in dictGg)
                                            {
                                                if (iGrPosVorher == 0)
                                                {
                                                    iGrPosVorher = Convert.ToInt32(odict.Value);
                                                }
                                                if (Convert.ToInt32(odict.Value) < iGrPosVorher)
                                                {
                                                    foreach (String strGr in colGroesse)
                                                    {
                                                        strGarrPr = strGarrPr + strGr + " ";
                                                    }
                                                    bArtikelSortiert = false;
                                                    break;
                                                }
                                                iGrPosVorher = Convert.ToInt32(odict.Value);
                                            }

                                            if (!bArtikelSortiert)
                                            {
                                                // A correction needs every delivered size in dictGg.
                                                // Otherwise the sizes cannot be reordered
                                                // consistently.
                                                if (dictGg.Count != OArtNr.VKPreise.VKPreis.Length)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel passt die Sortierung für den gefundenen Größengang {1} nicht! Korrektur nicht möglich (nicht alle Größe gefunden), Artikel wird nicht angelegt! {2}",
                                                        strHaendlerArtikelIArtNrProt, i_auswahllauf.ToString(), strGarrPr), m_strORProtokoll, true);
                                                    continue;
                                                }
                                                else if (m_iKorrekturSortierungGroessen != 1)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel passt die Sortierung für den gefundenen Größengang {1} nicht! Artikel wird nicht angelegt! {2}",
                                                        strHaendlerArtikelIArtNrProt, i_auswahllauf.ToString(), strGarrPr), m_strORProtokoll, true);
                                                    continue;
                                                }
                                                else if (!ImportXML_KorrekturSortierungGroessen(ref OArtNr, ref dictGg,
                                                                                  ref arrEANGroesseGGRep, ref arrGroessenEAN, ref arrGroesseNorm, ref arrGroesse, ref arrGroessenEANPrep,
                                                                                  ref arrEANGroesse, ref arrGroessenpos, ref arrTBArtikelnummernGroessen))
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel passt die Sortierung für den gefundenen Größengang {1} nicht! Korrektur nicht möglich, Artikel wird nicht angelegt! {2}",
                                                        strHaendlerArtikelIArtNrProt, i_auswahllauf.ToString(), strGarrPr), m_strORProtokoll, true);
                                                    continue;
                                                }
                                                else if (m_iKorrekturSortierungGroessen_Prot == 1)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel passt die Sortierung für den gefundenen Größengang {1} nicht! Korrektur möglich, Artikel wird angelegt! {2}",
                                                        strHaendlerArtikelIArtNrProt, i_auswahllauf.ToString(), strGarrPr), m_strORProtokoll, true);
                                                }
                                            }

                                            {
                                                // Bestände vorhanden???

                                                Boolean bBestandVorhanden = false;

                                                SortedList<string, int[]> slistBestaendeFilialen_tmp = new SortedList<string, int[]>();
                                                if (OArtNr.BestaendeFilialen.BestandFiliale != null)
                                                {
                                                    foreach (AI_dorraTorArtikelBestandFiliale Bestand in OArtNr.BestaendeFilialen.BestandFiliale)
                                                    {
                                                        String okey = "";
                                                        String strFiliale = Bestand.Filiale;
                                                        if (strFiliale.Length != m_iLenHaendlerFilialNr)
                                                        {
                                                            strFiliale = String.Format(m_strFormatStringHaendlerFilialNr, Convert.ToInt32(strFiliale));
                                                        }

                                                        // The array holds one slot per size position.
                                                        // Position n is stored at index n - 1, e.g. position
                                                        // 07 goes to iGr[6].
                                                        Int32[] iGr = new Int32[m_iMaxGroesse];
                                                        if (m_slistOrHaendlerFilialListe.TryGetValue(strFiliale, out okey))
                                                        {
                                                            for (Int32 iBestand = 0; iBestand < Bestand.Bestand.Length; iBestand++)
                                                            {
                                                                String strFilOkey = "";
                                                                if (Bestand.Bestand[iBestand].EAN == null)
                                                                {
                                                                    Bestand.Bestand[iBestand].EAN = "";
                                                                }
                                                                String strEAN = Bestand.Bestand[iBestand].EAN.Trim();
                                                                if (m_iUPC12zuEAN13 == 1 && strEAN.Length == 12)
                                                                {
                                                                    strEAN = strEAN.PadLeft(13, '0');
                                                                }
                                                                // Stock lines whose EAN has no size position for
                                                                // this article are dropped.
                                                                if (dictEAN.TryGetValue(strEAN, out strFilOkey))
                                                                {
                                                                    iGr[Convert.ToInt32(strFilOkey) - 1] = Convert.ToInt32(Bestand.Bestand[iBestand].Menge);
                                                                }
                                                            }
                                                            if (!slistBestaendeFilialen_tmp.ContainsKey(okey))
                                                            {
                                                                slistBestaendeFilialen_tmp.Add(okey, iGr);
                                                            }
                                                        }
                                                        else if (!m_listFilialeFehlt.Contains(strFiliale))
                                                        {
                                                            TaldeVik.DBCode.Write_Prot(String.Format("H-FilialNr {0}: Für die Filiale gibt es keine Umschlüsselung für Händler {1}!",
                                                                strFiliale, m_strOR_Firma), m_strORProtokoll, true);
                                                            m_listFilialeFehlt.Add(strFiliale);
                                                        }
                                                    }
                                                    if (slistBestaendeFilialen_tmp.Count > 0 && m_iMinBestandProGroesse > 0)
                                                    {
                                                        // Unlike the update path, the minimum-stock check
                                                        // here covers the whole possible range 1..max,
                                                        // because the new article's range is not fixed yet.
                                                        ImportXML_MindestbestandPruefen(ref slistBestaendeFilialen_tmp, 1, m_iMaxGroesse);
                                                    }
                                                    if (slistBestaendeFilialen_tmp.Count >= 1)
                                                    {
                                                        bBestandVorhanden = ImportXML_BestandVorhanden(slistBestaendeFilialen_tmp);
                                                    }
                                                }

                                                if (!bBestandVorhanden)
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("{0}: Für den Artikel wurde kein ausreichender Bestand übermittelt! Artikel wird nicht angelegt!",
                                                        strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                                    continue;
                                                }
                                                // Once the new-article limit is reached, further new
                                                // articles are queued by key and processed by the
                                                // follow-up reimport pass. Zero means no limit.
                                                if (m_iAnzahlNeuanlageMax > 0 && m_iZaehlerNeuanlage >= m_iAnzahlNeuanlageMax)
                                                {
                                                    if (!m_listReimportBildNrArtikelNrToDo.Contains(OArtNr.getKey4Reimport()))
                                                    {
                                                        m_listReimportBildNrArtikelNrToDo.Add(OArtNr.getKey4Reimport());
                                                    }
                                                    continue;
                                                }

                                                OArt.setSaison(Convert.ToInt32(strSaisonNr), false);
                                                OArt.setWarGrp(strPruefung, false);

                                                OArt.setFarbe(Convert.ToUInt32(strFarbeNr), false);

                                                OArt.setMaterial(Convert.ToUInt32(strMaterialNr), false);

                                                OArt.setWeite(Convert.ToUInt32(strWeiteNr), false);

                                                OArt.setLieferant(strLieferant, false);

                                                OArt.setFarbTxt(OArtNr.HisFarbTextErweitert != null ? OArtNr.HisFarbTextErweitert : "", false);
                                                OArt.setMaterialTxt(OArtNr.HisMaterialTextErweitert != null ? OArtNr.HisMaterialTextErweitert : "", false);
                                                OArt.setLiefNr(OArtNr.FabrikArtikelNr != null ? OArtNr.FabrikArtikelNr : "", false);
                                                OArt.setBezeich(OArtNr.Fabrikbezeichnung != null ? OArtNr.Fabrikbezeichnung : "", false);

                                                OArt.setGroess(i_auswahllauf, false);
                                                OArt.setArt(iArtikelart, false);
                                                OArt.setWeiteTxt(OArtNr.HisWeiteTextErweitert != null ? OArtNr.HisWeiteTextErweitert : "", false);
                                                OArt.setKennNr("ZZZZ", false);
                                                string strNummer = "";
                                                // An IArtNr is only assigned if the next article
                                                // number could be generated and set. If the insert
                                                // fails, the article is skipped.
                                                if (OArt.makeNextArtikelNr(out strNummer) && OArt.setArtikel_Nr(strNummer, false))
                                                {
                                                    if (OArt.insert() != DBCode.__r4success)
                                                    {
                                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Es ist ein Fehler bei der Anlage des Artikels im Zentralsystem aufgeteten (Artikel konnte nicht eingefügt werden)!",
                                                           strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                                        continue;
                                                    }

                                                    if (iProtIArtNrNeu == 1)
                                                    {
                                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Neuanlage IArtNr {1}!",
                                                           strHaendlerArtikelIArtNrProt, OArt.getIArtNr()), m_strORProtokoll, true);
                                                    }
                                                }

                                                if (OArt.istGueltig())
                                                {
                                                    strIArtNrSchreiben = OArt.getIArtNr();
                                                    // diesen Artikel in der Bestandslöschroutine einfügen
                                                    if (bUpdate && m_iBestandLoeschenNeu_Update == 1 && !m_listIArtNrUpdateAlle.Contains(strIArtNrSchreiben))
                                                    {
                                                        m_listIArtNrUpdateAlle.Add(strIArtNrSchreiben);
                                                    }

                                                    // With the option to rebuild price groups, the
                                                    // groups from the file are dropped and derived from
                                                    // the per-size prices below.
                                                    if (iPreisgruppenNeu == 1)
                                                    {
                                                        OArtNr.Preisgruppen = null;
                                                    }

                                                    // The flag allows a group end to be stretched up to
                                                    // the start of the next group. It is always set for
                                                    // types 3 to 8 and whenever the groups are derived
                                                    // here.
                                                    bool bPreisgruppenengeKompletCheck = iImportType == 3 || iImportType == 4 || iImportType == 5 || iImportType == 6 ||
                                                        iImportType == 8 || iImportType == 7 ||
                                                        OArtNr.Preisgruppen == null ||
                                                        OArtNr.Preisgruppen.Preisgruppe == null;
                                                    if (OArtNr.Preisgruppen == null || OArtNr.Preisgruppen.Preisgruppe == null)
                                                    {
                                                        Int32 iVKPrZaehler;
                                                        UInt32 uiBestVK = 0;
                                                        UInt32 uiHoechstVK = 0;
                                                        foreach (AI_dorraTorArtikelVKPreis oPreis in OArtNr.VKPreise.VKPreis)
                                                        {
                                                            iVKPrZaehler = Convert.ToInt32(oPreis.GrIndex);
                                                            // This finds the lowest and highest delivered
                                                            // GrIndex. A value of 0 means "not set yet", so a
                                                            // GrIndex of 0 is effectively ignored as a minimum.
                                                            if (uiBestVK == 0 || iVKPrZaehler < uiBestVK)
                                                            {
                                                                uiBestVK = (UInt32)iVKPrZaehler;
                                                            }
                                                            if (uiHoechstVK == 0 || iVKPrZaehler > uiHoechstVK)
                                                            {
                                                                uiHoechstVK = (UInt32)iVKPrZaehler;
                                                            }
                                                        }

                                                        SortedList<int, AI_dorraTorArtikelPreisgruppe> slistVKPreisNeu = new SortedList<int, AI_dorraTorArtikelPreisgruppe>();
                                                        slistVKPreisNeu.Clear();
                                                        Int32 iGrAnf1 = 0;
                                                        Int32 iPreiseInsgesamt = 0;
                                                        foreach (AI_dorraTorArtikelVKPreis vkPreis in OArtNr.VKPreise.VKPreis)
                                                        {
                                                            // A new group starts whenever VKPreis, VK1 or VK2
                                                            // differ from the current group. For example, sizes
                                                            // 01-04 at 79.95 and 05-06 at 89.95 give groups 01
                                                            // (01-04) and 02 (05-06).
                                                            if (iGrAnf1 == 0 || vkPreis.VKPreis != slistVKPreisNeu[iGrAnf1].VKPreis ||
                                                                vkPreis.VK1 != slistVKPreisNeu[iGrAnf1].VK1 || vkPreis.VK2 != slistVKPreisNeu[iGrAnf1].VK2)
                                                            {
                                                                iVKPrZaehler = Convert.ToInt32(vkPreis.GrIndex);
                                                                if (iGrAnf1 > 0)
                                                                {
                                                                    // A closed group ends at the GrIndex of the previous
                                                                    // delivered size. The last group keeps the highest
                                                                    // GrIndex.
                                                                    slistVKPreisNeu[iGrAnf1].BisGrIndex = String.Format("{0:D02}", OArtNr.VKPreise.VKPreis[iPreiseInsgesamt - 1].GrIndex);
                                                                }
                                                                iGrAnf1++;
                                                                slistVKPreisNeu.Add(iGrAnf1, new AI_dorraTorArtikelPreisgruppe());
                                                                slistVKPreisNeu[iGrAnf1].GruppenNr = String.Format("{0:D02}", iGrAnf1);
                                                                slistVKPreisNeu[iGrAnf1].VonGrIndex = String.Format("{0:D02}", iVKPrZaehler);
                                                                slistVKPreisNeu[iGrAnf1].BisGrIndex =
                                                                    String.Format("{0:D02}", uiHoechstVK);
                                                                slistVKPreisNeu[iGrAnf1].VonGroesse = "";
                                                                slistVKPreisNeu[iGrAnf1].BisGroesse = "";
                                                                slistVKPreisNeu[iGrAnf1].Waehrung = "EUR";
                                                                slistVKPreisNeu[iGrAnf1].EKBrutto = "0,00";
                                                                slistVKPreisNeu[iGrAnf1].VKPreis = vkPreis.VK1;
                                                                slistVKPreisNeu[iGrAnf1].VK1 = vkPreis.VK1;
                                                                slistVKPreisNeu[iGrAnf1].VK2 = vkPreis.VK2;
                                                                slistVKPreisNeu[iGrAnf1].VK3 = vkPreis.VK3;
                                                            }
                                                            iPreiseInsgesamt += 1;
                                                        }

                                                        // PREISGRUPPEN muß geändert werden
                                                        OArtNr.Preisgruppen = new AI_dorraTorArtikelPreisgruppen();
                                                        OArtNr.Preisgruppen.Preisgruppe = slistVKPreisNeu.Values.ToArray();
                                                    }

                                                    // gruppenweise neuen Grössengang einlesen
                                                    Int32 iGrAnf = 1;
                                                    Int32 iGrEnd = 40;
                                                    Int32 iGrpVon = 1;
                                                    Int32 iGrpBis = 40;
                                                    Int32 iGrCount = 0;
                                                    foreach (AI_dorraTorArtikelPreisgruppe oPreis in OArtNr.Preisgruppen.Preisgruppe)
                                                    {
                                                        iGrpVon = 1;
                                                        iGrpBis = 40;
                                                        String strIndex = "";
                                                        if (dictGg.TryGetValue(String.Format("{0:D02}", Convert.ToInt32(oPreis.VonGrIndex)), out strIndex))
                                                        {
                                                            iGrpVon = Convert.ToInt32(strIndex);
                                                            if (Convert.ToInt32(oPreis.GruppenNr) == 1)
                                                            {
                                                                iGrAnf = iGrpVon;
                                                            }
                                                        }
                                                        if (dictGg.TryGetValue(String.Format("{0:D02}", Convert.ToInt32(oPreis.BisGrIndex)), out strIndex))
                                                        {
                                                            iGrpBis = Convert.ToInt32(strIndex);
                                                            String strIndexNaechste = "";
                                                            if (bPreisgruppenengeKompletCheck && iGrCount < OArtNr.Preisgruppen.Preisgruppe.Length - 1 &&
                                                                dictGg.TryGetValue(String.Format("{0:D02}", Convert.ToInt32(OArtNr.Preisgruppen.Preisgruppe[iGrCount + 1].VonGrIndex)), out strIndexNaechste))
                                                            {
                                                                // With the stretch flag, a group runs up to one
                                                                // before the next group's first position. This
                                                                // closes gaps between groups.
                                                                iGrpBis = Math.Max(Convert.ToInt32(strIndexNaechste) - 1, iGrpBis);
                                                            }
                                                            if (dictGg.TryGetValue(String.Format("{0:D02}", Convert.ToInt32(arrGroessenpos[arrGroessenpos.Length - 1])), out strIndex))
                                                            {
                                                                iGrEnd = Convert.ToInt32(strIndex);
                                                            }
                                                        }
                                                        else if (iImportType == 1 &&
                                                            Array.IndexOf(arrGroessenpos, String.Format("{0:D02}", Convert.ToInt32(oPreis.BisGrIndex) + 1)) >= 0 &&
                                                             dictGg.TryGetValue(String.Format("{0:D02}", Convert.ToInt32(oPreis.BisGrIndex) + 1), out strIndex))
                                                        {
                                                            iGrpBis = Convert.ToInt32(strIndex) - 1;
                                                            if (dictGg.TryGetValue(String.Format("{0:D02}", Convert.ToInt32(arrGroessenpos[arrGroessenpos.Length - 1])), out strIndex))
                                                            {
                                                                iGrEnd = Convert.ToInt32(strIndex);
                                                            }
                                                        }

                                                        using (AI_PreisGrp oAI_PreisGrp_tmp = new AI_PreisGrp())
                                                        {
                                                            Int32 iGrNr = 0;
                                                            // A return of -1 is accepted like success. The group
                                                            // is then loaded and only filled if it exists.
                                                            Int32 _iReturn = AI_PreisGrp.insert("01", strIArtNrSchreiben, Convert.ToInt32(oPreis.GruppenNr), iGrNr);
                                                            if (_iReturn == -1 || _iReturn == DBDatei.SUCCESS)
                                                            {
                                                                oAI_PreisGrp_tmp.loadPreisGrp("01", strIArtNrSchreiben, Convert.ToInt32(oPreis.GruppenNr));
                                                                if (oAI_PreisGrp_tmp.IstPersistent)
                                                                {
                                                                    oAI_PreisGrp_tmp.setGrAnfEnd(iGrAnf, iGrEnd, true);
                                                                    oAI_PreisGrp_tmp.setGrVonBis(iGrpVon, iGrpBis, true);
                                                                    oAI_PreisGrp_tmp.setWaehrung("EUR", true);
                                                                    oAI_PreisGrp_tmp.setEKPreis(Convert.ToDouble(oPreis.EKBrutto), true);
                                                                    oAI_PreisGrp_tmp.setRedSkonto(Convert.ToDouble(oPreis.EKBrutto), true);
                                                                    Double dVKPreis = Convert.ToDouble(oPreis.VK1);
                                                                    oAI_PreisGrp_tmp.setVK1(dVKPreis, true);
                                                                    oAI_PreisGrp_tmp.setMwSt(1);
                                                                }
                                                            }
                                                        }
                                                        iGrCount++;
                                                    }
                                                    // EANIArtNr einfügen
                                                    foreach (KeyValuePair<String, String> odict in dictEANrev)
                                                    {
                                                        OArt.setEAN_Code(odict.Value, Convert.ToInt32(odict.Key));
                                                    }

                                                    // Bestände schreiben
                                                    if (!bUpdate && m_iBestandLoeschenNeu_Komplett == 1 ||
                                                        bUpdate && m_iBestandLoeschenNeu_Update == 1)
                                                    {
                                                        // wenn die Bestände gelöscht werden, alle Filialen der Umschlüsselungsliste mitgeben
                                                        foreach (string key in slistOR_Filiale.Keys)
                                                        {
                                                            if (!slistBestaendeFilialen_tmp.ContainsKey(key))
                                                            {
                                                                slistBestaendeFilialen_tmp.Add(key, null);
                                                            }
                                                        }
                                                    }
                                                    Int32 iSchreibeARTDATiFilialenAnzahl = schreibeARTDAT(strIArtNrSchreiben, ref odb_ARTDAT,
                                                        slistBestaendeFilialen_tmp, ref bSchreibeARTDATwarUpdate);
                                                    if (iSchreibeARTDATiFilialenAnzahl < 1)
                                                    {
                                                        TaldeVik.DBCode.Write_Prot(String.Format("{0}: Die Bestände Z-IArtNr {1} im Zentralsystem konnten nicht aktualisiert werden!",
                                                            strHaendlerArtikelIArtNrProt, strIArtNrSchreiben), m_strORProtokoll, true);
                                                    }
                                                    else
                                                    {
                                                        if (!bUpdate && m_iBestandLoeschenNeu_Komplett == 1 ||
                                                            bUpdate && m_iBestandLoeschenNeu_Update == 1)
                                                        {
                                                            // Artikel als bearbeitet kennzeichnen
                                                            if (!m_listIArtNrBearbeitet.Contains(strIArtNrSchreiben))
                                                            {
                                                                m_listIArtNrBearbeitet.Add(strIArtNrSchreiben);
                                                            }
                                                        }
                                                        if (bSchreibeARTDATwarUpdate)
                                                        {
                                                            m_iZaehlerBestand++;
                                                        }
                                                    }

                                                    ImportXML_schreibeCustProp_HArtikelNr_HIArtNr(ref OArt, ref OArtNr);

                                                    // Originalartikelnummer und Groessengang in OR_ARTIK und OR_ARTGR schreiben
                                                    ImportXML_schreibe_OR_ARTIK_ARTGR(ref odb_OR_ARTIK, ref odb_OR_ARTGR, strIArtNrSchreiben, bM_iArtikelNotFound,
                                                        m_strOR_Firma, OArtNr.ArtikelNr,
                                                        m_iBildNummerGleichArtikelNr == 0 ? OArtNr.BildNr : "", m_iBildNummerGleichArtikelNr,
                                                        m_iAenderung_IArtNr_ArtikelNr, m_vcArtikelNrTrennzeichen,
                                                        dictEANrev, arrGroessenEANPrep, arrGroessenpos,
                                                        arrGroesse, arrEANGroesse);

                                                    if (arrTBArtikelnummernGroessen != null)
                                                    {
                                                        // Tradebyte
                                                        // schreibe OR_ARSKU
                                                        ImportXML_schreibe_OR_ARSKU(ref odb_OR_ARSKU, strIArtNrSchreiben, bM_iArtikelNotFound,
                                                            m_strOR_Firma,
                                                            dictEANrev, arrGroessenEANPrep, arrGroessenpos,
                                                            arrGroesse, arrEANGroesse, arrTBArtikelnummernGroessen);
                                                    }

                                                    // zusätzliche Custproperties einfügen
                                                    if (OArtNr.Custproperties != null &&
                                                        OArtNr.Custproperties.CustProperty != null && OArtNr.Custproperties.CustProperty.Length != 0)
                                                    {
                                                        if (m_listDorraTorCustPropIDs == null)
                                                        {
                                                            m_listDorraTorCustPropIDs = GlobaleFunktionen.getListeDorraTorCustPropIDs();
                                                            if (m_listDorraTorCustPropIDs.Count > 0)
                                                            {
                                                                strFormatStringCustPropID = String.Format("{{0:D0{0}}}", m_listDorraTorCustPropIDs[0].Length);
                                                            }
                                                        }
                                                        foreach (AI_dorraTorArtikelCustProperty oCustProp in OArtNr.Custproperties.CustProperty)
                                                        {
                                                            if (oCustProp.Value1.Trim().Length > 0 &&
                                                                !m_listDorraTorCustPropIDs.Contains(String.Format(strFormatStringCustPropID, Convert.ToInt32(oCustProp.ID))))
                                                            {
                                                                OArt.setCustProp(oCustProp.ID, oCustProp.Value1);
                                                            }
                                                        }
                                                    }
                                                    else if (odb_WG2CUST.HISSeek(strPruefung.PadRight(odb_WG2CUST.GetStr("NUMMER").Length)) == DBCode.__r4success)
                                                    {
                                                        while (!odb_WG2CUST.eof() && odb_WG2CUST.GetTrim("NUMMER") == strPruefung)
                                                        {
                                                            if (OArt.getCustProp(odb_WG2CUST.GetStr("ID")).Trim() == String.Empty)
                                                            {
                                                                OArt.setCustProp(odb_WG2CUST.GetStr("ID"), odb_WG2CUST.GetStr("KEY"));
                                                            }
                                                            odb_WG2CUST.HISSkip();
                                                        }
                                                    }

                                                    foreach (AI_DrareFen oShop in AI_DrareFen.getObjList())
                                                    {
                                                        String strIShopNr = String.Format("{0:D03}", oShop.getShopNr());
                                                        String strIniWarengruppe = String.Format(m_strFormatStringISWargrp, Convert.ToInt32(OArt.getWarGrp()));
                                                        if (m_slistIShopExportAktiv_WG.ContainsKey(strIShopNr))
                                                        {
                                                            // A shop with no group list (null) exports every
                                                            // warehouse group. Otherwise only the listed groups
                                                            // are exported.
                                                            if (m_slistIShopExportAktiv_WG[strIShopNr] == null ||
                                                                m_slistIShopExportAktiv_WG[strIShopNr].Contains(strIniWarengruppe))
                                                            {
                                                                Int32 iIShopLieferant = Convert.ToInt32(OArt.getLieferant());
                                                                // in ISHOPART
                                                                List<string> listISHOPAKA = new List<string>();
                                                                if (odb_ISHOPART.NeuAppend() == DBCode.__r4success && odb_ISHOPART.HISLock())
                                                                {
                                                                    odb_ISHOPART.Put("IARTNR", strIArtNrSchreiben);
                                                                    odb_ISHOPART.Put("ISHOPNR", strIShopNr);
                                                                    // AKTIV is set only when the article is active and
                                                                    // its group is in the shop's active list, or when
                                                                    // the shop has no active list.
                                                                    odb_ISHOPART.Put("AKTIV", (OArtNr.iAktiv == 1 && (m_slistIShopExportAktiv_WGAktiv[strIShopNr] == null ||
                                                                        m_slistIShopExportAktiv_WGAktiv[strIShopNr].Contains(strIniWarengruppe)))
                                                                    );
                                                                    odb_ISHOPART.Put("WARGRP", strIniWarengruppe);
                                                                    odb_ISHOPART.Put("FARBE", String.Format("{0:D03}", OArt.getFarbe()));
                                                                    odb_ISHOPART.Put("MATERIAL", String.Format("{0:D03}", OArt.getMaterial()));
                                                                    odb_ISHOPART.unlock();
                                                                }
                                                                String strKateg;
                                                                // Kurz- und Langtext
                                                                if (OArtNr.Kurzbeschreibungen != null && OArtNr.Kurzbeschreibungen.Kurzbeschreibung != null)
                                                                {
                                                                    foreach (AI_dorraTorArtikelKurzbeschreibung oKT in OArtNr.Kurzbeschreibungen.Kurzbeschreibung)
                                                                    {
                                                                        if (odb_ISHOPATX.NeuAppend() == DBCode.__r4success && odb_ISHOPATX.HISLock())
                                                                        {
                                                                            odb_ISHOPATX.Put("IARTNR", strIArtNrSchreiben);
                                                                            odb_ISHOPATX.Put("ISHOPNR", strIShopNr);
                                                                            odb_ISHOPATX.Put("SPRACHE", oKT.Sprache);
                                                                            odb_ISHOPATX.Put("KURZTEXT", oKT.Text);
                                                                            odb_ISHOPATX.unlock();
                                                                        }
                                                                    }
                                                                }
                                                                if (OArtNr.Beschreibungen != null && OArtNr.Beschreibungen.Beschreibung != null)
                                                                {
                                                                    foreach (AI_dorraTorArtikelBeschreibung oLT in OArtNr.Beschreibungen.Beschreibung)
                                                                    {
                                                                        // For each language, a text record is created if
                                                                        // there is none yet. The long text is then written
                                                                        // to the current record, whether it is new or was
                                                                        // found.
                                                                        if (odb_ISHOPATX.HISSeek(strIArtNrSchreiben + strIShopNr + oLT.Sprache) != DBCode.__r4success
                                                                            && odb_ISHOPATX.NeuAppend() == DBCode.__r4success && odb_ISHOPATX.HISLock())
                                                                        {
                                                                            odb_ISHOPATX.Put("IARTNR", strIArtNrSchreiben);
                                                                            odb_ISHOPATX.Put("ISHOPNR", strIShopNr);
                                                                            odb_ISHOPATX.Put("SPRACHE", oLT.Sprache);
                                                                            odb_ISHOPATX.unlock();
                                                                        }
                                                                        if (odb_ISHOPATX.HISLock())
                                                                        {
                                                                            odb_ISHOPATX.Put("LANGTEXT", oLT.Text);
                                                                            odb_ISHOPATX.unlock();
                                                                        }
                                                                    }
                                                                }

                                                                // Kategorien aus dem Artikel
                                                                if (OArtNr.Kategorien != null && OArtNr.Kategorien.Kategorie != null)
                                                                {
                                                                    foreach (AI_dorraTorArtikelKategorie oKat in OArtNr.Kategorien.Kategorie)
                                                                    {
                                                                        strKateg = String.Format(strFormatStringISkat, Convert.ToInt32(oKat.KategorieNr));
                                                                        // listISHOPAKA prevents the same category being
                                                                        // added twice from article, group and supplier
                                                                        // sources.
                                                                        if (!listISHOPAKA.Contains(strKateg))
                                                                        {
                                                                            if (odb_ISHOPAKA.NeuAppend() == DBCode.__r4success && odb_ISHOPAKA.HISLock())
                                                                            {
                                                                                listISHOPAKA.Add(strKateg);
                                                                                odb_ISHOPAKA.Put("IARTNR", strIArtNrSchreiben);
                                                                                odb_ISHOPAKA.Put("ISHOPNR", strIShopNr);
                                                                                odb_ISHOPAKA.Put("KATEGORIE", strKateg);
                                                                                odb_ISHOPAKA.unlock();
                                                                            }
                                                                        }
                                                                    }
                                                                }
                                                                // Kategorien zur Warengruppe
                                                                if (slistIShopWG2Kategorie.ContainsKey(strIShopNr) &&
                                                                    slistIShopWG2Kategorie[strIShopNr].ContainsKey(strIniWarengruppe) &&
                                                                    slistIShopWG2Kategorie[strIShopNr][strIniWarengruppe].Count > 0)
                                                                {
                                                                    foreach (String strKategNr in slistIShopWG2Kategorie[strIShopNr][strIniWarengruppe])
                                                                    {
                                                                        strKateg = String.Format(strFormatStringISkat, Convert.ToInt32(strKategNr));
                                                                        if (!listISHOPAKA.Contains(strKateg))
                                                                        {
                                                                            if (odb_ISHOPAKA.NeuAppend() == DBCode.__r4success && odb_ISHOPAKA.HISLock())
                                                                            {
                                                                                listISHOPAKA.Add(strKateg);
                                                                                odb_ISHOPAKA.Put("IARTNR", strIArtNrSchreiben);
                                                                                odb_ISHOPAKA.Put("ISHOPNR", strIShopNr);
                                                                                odb_ISHOPAKA.Put("KATEGORIE", strKateg);
                                                                                odb_ISHOPAKA.unlock();
                                                                            }
                                                                        }
                                                                    }
                                                                }
                                                                // Kategorien zum Lieferanten
                                                                if (slistIShopLief2IShopKategorie.ContainsKey(strIShopNr) &&
                                                                    slistIShopLief2IShopKategorie[strIShopNr].ContainsKey(iIShopLieferant) &&
                                                                    slistIShopLief2IShopKategorie[strIShopNr][iIShopLieferant].Count > 0)
                                                                {
                                                                    foreach (String strKategNr in slistIShopLief2IShopKategorie[strIShopNr][iIShopLieferant])
                                                                    {
                                                                        strKateg = String.Format(strFormatStringISkat, Convert.ToInt32(strKategNr));
                                                                        if (!listISHOPAKA.Contains(strKateg))
                                                                        {
                                                                            if (odb_ISHOPAKA.NeuAppend() == DBCode.__r4success && odb_ISHOPAKA.HISLock())
                                                                            {
                                                                                listISHOPAKA.Add(strKateg);
                                                                                odb_ISHOPAKA.Put("IARTNR", strIArtNrSchreiben);
                                                                                odb_ISHOPAKA.Put("ISHOPNR", strIShopNr);
                                                                                odb_ISHOPAKA.Put("KATEGORIE", strKateg);
                                                                                odb_ISHOPAKA.unlock();
                                                                            }
                                                                        }
                                                                    }
                                                                }
                                                            }
                                                        }
                                                    }

                                                    // Bilder von Tradebyte herunterladen
                                                    if (iImportType == 7 && OArtNr.BilderURLSpecified &&
                                                        OArtNr.BilderURL != null && OArtNr.BilderURL.BildURL != null)
                                                    {
                                                        AI_TradebyteImport.downloadBilder(OArtNr.BilderURL.BildURL, OArtNr.ArtikelNr, strImportVZ,
                                                            strUebergabeFirma, m_strORProtokoll);
                                                    }
                                                }
                                                else
                                                {
                                                    TaldeVik.DBCode.Write_Prot(String.Format("{0}: Es ist ein Fehler bei der Anlage des Artikels im Zentralsystem aufgeteten (Artikel ungültig)!",
                                                       strHaendlerArtikelIArtNrProt), m_strORProtokoll, true);
                                                    continue;
                                                }
                                                m_iZaehlerNeuanlage++;
                                            }
                                        }
                                    }
                                    m_iZaehlerErfolgreich++;
                                }
                                catch (Exception ex)
                                {
                                    TaldeVik.DBCode.Write_Prot(String.Format("Es ist ein unbekannter Fehler aufgetreten beim Import von H-IARTNR {1} / H-ArtikelNr {2} Fehler: {3}",
                                        strUebergabeFirma, strHaendlerIArtNr, strHaendlerArtikelNr, ex.Message.ToString()), m_strORProtokoll, true);
                                }
                            }

                            // After a complete import, stock of every company article not
                            // processed in this file is deleted.
                            if (!bUpdate && !bNurMapping && m_oReimportORData == null)
                            {
                                // alte Bestände der nicht bearbeiteten Artikel löschen
                                if (m_iBestandLoeschenNeu_Komplett == 1)
                                {
                                    TaldeVik.DBCode.Write_Prot(String.Format("Start Löschung Bestand Firma {0} für nicht bearbeitete Artikel",
                                        m_strOR_Firma), m_strORProtokoll, true);
                                    iMdlStep++;
                                    _waitForm.MeldText = getWaitMeldText_ImportXML(i, ii, strArtikelNrErsetzen, iMdlStep, iMdlLast, "Bereinige Bestände");
                                    if (m_iBestandLoeschen_Komplett_OR_ARTIK == 1)
                                    {
                                        loescheAlleFirmenBestaende(m_strOR_Firma, ref m_listIArtNrBearbeitet, ref odb_OR_ARTIK, ref _waitForm);
                                    }
                                    else
                                    {
                                        loescheAlleFirmenBestaende(m_strOR_Firma, ref m_listIArtNrBearbeitet, ref _waitForm);
                                    }
                                    TaldeVik.DBCode.Write_Prot(String.Format("Ende Löschung Bestand Firma {0} für nicht bearbeitete Artikel",
                                        m_strOR_Firma), m_strORProtokoll, true);

                                }
                            }
                            else if (bUpdate && !bNurMapping && m_oReimportORData == null && m_iBestandLoeschenNeu_Update == 1)
                            {
                                // After a delta import, articles that were touched but got no new
                                // stock have their stock deleted.
                                foreach (String strIArtNrUpdate in m_listIArtNrUpdateAlle)
                                {
                                    if (!m_listIArtNrBearbeitet.Contains(strIArtNrUpdate))
                                    {
                                        loescheBestaendeFuerEinenArtikel(strIArtNrUpdate, ref slistOR_Filiale, ref odb_ARTDAT);
                                    }
                                }
                            }

                            // falls reimport noetig ist
                            if (m_listReimportBildNrArtikelNrToDo.Count > 0)
                            {
                                TaldeVik.DBCode.Write_Prot(String.Format("Fertig!  Gesamt:  {0}  Erfolgreich: {1}  Neuanlage: {2} Aktualisierung: {3} Artikel mit Bestand: {4} Neuanlage-ToDo: {5}",
                                    m_iZaehlerGesamt, m_iZaehlerErfolgreich, m_iZaehlerNeuanlage, m_iZaehlerAktualisierung, m_iZaehlerBestand, m_listReimportBildNrArtikelNrToDo.Count), m_strORProtokoll, true);
                                strProtSumDateien = strProtSumDateien + Path.GetFileName(strImportDatei) + ": " +
                                    String.Format("Gesamt:  {0}  Erfolgreich: {1}  Neuanlage: {2} Aktualisierung: {3} Artikel mit Bestand: {4} Neuanlage-ToDo: {5}\r\n",
                                    m_iZaehlerGesamt, m_iZaehlerErfolgreich, m_iZaehlerNeuanlage, m_iZaehlerAktualisierung, m_iZaehlerBestand, m_listReimportBildNrArtikelNrToDo.Count);

                            }
                            else
                            {
                                TaldeVik.DBCode.Write_Prot(String.Format("Fertig!  Gesamt:  {0}  Erfolgreich: {1}  Neuanlage: {2} Aktualisierung: {3} Artikel mit Bestand: {4}",
                                    m_iZaehlerGesamt, m_iZaehlerErfolgreich, m_iZaehlerNeuanlage, m_iZaehlerAktualisierung, m_iZaehlerBestand), m_strORProtokoll, true);
                                strProtSumDateien = strProtSumDateien + Path.GetFileName(strImportDatei) + ": " +
                                    String.Format("Gesamt:  {0}  Erfolgreich: {1}  Neuanlage: {2} Aktualisierung: {3} Artikel mit Bestand: {4}\r\n",
                                    m_iZaehlerGesamt, m_iZaehlerErfolgreich, m_iZaehlerNeuanlage, m_iZaehlerAktualisierung, m_iZaehlerBestand);
                            }
                            TaldeVik.DBCode.Write_Prot(String.Format("Ende Stammdatenimport für Datei {0}", strImportDatei), m_strORProtokoll, true);

                            if (m_iZaehlerGesamt > 0)
                            {
                                // TimeStamp für den Futura-Import schreiben
                                if (iImportType == 5)
                                {
                                    HisHFuturaImport.AI_FuturaImport.schreibeImportTimeStamp(strUebergabeFirma, dtNow, bFuturaVollimport);
                                }
                                // bei Reimport wird der Statistik-Eintrag des ersten Laufs fortgeschrieben
                                string strImportDatOrStat;
                                // A reimport adds to the statistics record of its first run. That
                                // record is found through the stored import time.
                                if (m_oReimportORData == null)
                                {
                                    strImportDatOrStat = DateTime.Now.ToString("yyyyMMddHHmmss");
                                    if (m_listReimportBildNrArtikelNrToDo.Count > 0)
                                    {
                                        m_strReimportImportDat = strImportDatOrStat;
                                    }
                                }
                                else
                                {
                                    strImportDatOrStat = m_strReimportImportDat;
                                }
                                // OR_STAT-Eintrag für Statistik speichern
                                using (TaldeVik.DBDatei odb_STAT = new TaldeVik.DBDatei("OR_STAT"))
                                {
                                    if (odb_STAT.isValid() && odb_STAT.select("OR_STAT") == DBCode.__r4success)
                                    {
                                        if (odb_STAT.HISSeek(m_strOR_Firma + strImportDatOrStat) == DBCode.__r4success)
                                        {
                                            odb_STAT.HISLock();
                                        }
                                        else
                                        {
                                            odb_STAT.NeuAppend();
                                            odb_STAT.HISLock();
                                            odb_STAT.Put("FIRMA", m_strOR_Firma);
                                            odb_STAT.Put("IMPORT_DAT", strImportDatOrStat);
                                        }
                                        if (m_oReimportORData == null)
                                        {
                                            odb_STAT.Put("IMP_UPDATE", bUpdate);
                                            odb_STAT.Put("IMP_ANZGES", m_iZaehlerGesamt);
                                            odb_STAT.Put("IMP_ANZNEU", m_iZaehlerNeuanlage);
                                            // Updates are counted as successful minus new
                                            // articles, so skipped reimport entries are not
                                            // counted as updates.
                                            odb_STAT.Put("IMP_ANZUPD", m_iZaehlerErfolgreich - m_iZaehlerNeuanlage);
                                            odb_STAT.Put("IMP_ANZBES", m_iZaehlerBestand);
                                        }
                                        else
                                        {
                                            // AddWert adds to the totals of the first run instead
                                            // of overwriting them.
                                            odb_STAT.AddWert("IMP_ANZNEU", m_iZaehlerNeuanlage);
                                            odb_STAT.AddWert("IMP_ANZUPD", m_iZaehlerErfolgreich - m_iZaehlerNeuanlage);
                                            odb_STAT.AddWert("IMP_ANZBES", m_iZaehlerBestand);
                                        }
                                        odb_STAT.unlock();
                                    }
                                    else if (odb_STAT.isValid())
                                    {
                                        TaldeVik.DBCode.Write_Prot(String.Format("Index für OR_STAT konnte nicht geöffnet werden!"), m_strORProtokoll, true);
                                    }
                                    else
                                    {
                                        TaldeVik.DBCode.Write_Prot(String.Format("Datei OR_STAT konnte nicht geöffnet werden "), m_strORProtokoll, true);
                                    }
                                    if (odb_STAT.isValid())
                                    {
                                        odb_STAT.close();
                                    }
                                }
                            }

                            // Import der Bilddaten
                            List<String> listVerkleinerteBilder = new List<string>();
                            _waitForm.MeldText = getWaitMeldText_ImportXML(i, ii, strArtikelNrErsetzen, iMdlStep, iMdlLast, "Inport Bilder");
                            ImportBilder(strUebergabeFirma, ref odb_OR_ARTIK, ref listVerkleinerteBilder, ref _waitForm);

                            if (listVerkleinerteBilder.Count > 0)
                            {
                                _waitForm.MeldText = getWaitMeldText_ImportXML(i, ii, strArtikelNrErsetzen, iMdlStep, iMdlLast, "Verkleinerung Bilder");
                                VerkleinerungBilder(listVerkleinerteBilder, ref _waitForm);
                            }
                            // falls reimport noetig ist
                            if (m_listReimportBildNrArtikelNrToDo.Count > 0)
                            {
                                m_bReimport = true;
                                m_oReimportORData = ORData;
                                Int32 iZaehlerAend = -1;
                                // Queued articles are moved to the front of the array, in their
                                // original order, and the array is cut to that count. For example,
                                // if 3 of 10 are queued, the array shrinks to those 3.
                                for (Int32 iZaehlerReimport = 0; iZaehlerReimport <= m_oReimportORData.Artikeldaten.Artikel.Length - 1; iZaehlerReimport++)
                                {
                                    if (m_listReimportBildNrArtikelNrToDo.Contains(m_oReimportORData.Artikeldaten.Artikel[iZaehlerReimport].getKey4Reimport()))
                                    {
                                        iZaehlerAend++;
                                        m_oReimportORData.Artikeldaten.Artikel[iZaehlerAend] = m_oReimportORData.Artikeldaten.Artikel[iZaehlerReimport];
                                    }
                                }
                                if (iZaehlerAend < 0)
                                {
                                    // The file loop is left here, so the caller can start the
                                    // reimport pass with m_oReimportORData set.
                                    break;
                                }
                                Array.Resize(ref m_oReimportORData.Artikeldaten.Artikel, iZaehlerAend + 1);
                                break;
                            }
                        }
                    }
                }
                else
                {
                    strProtSumMail = "Keine Importdatei vorhanden";
                    TaldeVik.DBCode.Write_Prot(String.Format("Es wurde keine Importdatei für Firma {0} gefunden!", strUebergabeFirma), m_strORProtokoll, true);
                    return -1;
                }
            }
            catch (Exception ex)
            {
                TaldeVik.DBCode.Write_Prot(String.Format("Es ist ein unbekannter Fehler beim Import von Firma {0} aufgetreten  bei der Import-IARTNR {1} / ArtikelNr {2} Fehler: {3}",
                    strUebergabeFirma, strHaendlerIArtNr, strHaendlerArtikelNr, ex.Message.ToString()), m_strORProtokoll, true);
                iReturn = -1;
            }// try
            finally
            {
                if (_waitForm != null)
                {
                    try
                    {
                        _waitForm.Close();
                        _waitForm.Dispose();
                    }
                    catch
                    {
                    }
                }

                // Artikel
                if (odb_ARTDAT != null)
                {
                    if (odb_ARTDAT.isValid())
                    {
                        odb_ARTDAT.close();
                    }
                    odb_ARTDAT.Dispose();
                    odb_ARTDAT = null;
                }
                if (odb_EAN_CODE != null)
                {
                    if (odb_EAN_CODE.isValid())
                    {
                        odb_EAN_CODE.close();
                    }
                    odb_EAN_CODE.Dispose();
                    odb_EAN_CODE = null;
                }
                if (odb_OR_CUSTP != null)
                {
                    if (odb_OR_CUSTP.isValid())
                    {
                        odb_OR_CUSTP.close();
                    }
                    odb_OR_CUSTP.Dispose();
                    odb_OR_CUSTP = null;
                }
                if (odb_ISHOPART != null)
                {
                    if (odb_ISHOPART.isValid())
                    {
                        odb_ISHOPART.close();
                    }
                    odb_ISHOPART.Dispose();
                    odb_ISHOPART = null;
                }
                if (odb_ISHOPATX != null)
                {
                    if (odb_ISHOPATX.isValid())
                    {
                        odb_ISHOPATX.close();
                    }
                    odb_ISHOPATX.Dispose();
                    odb_ISHOPATX = null;
                }
                if (odb_ISHOPAKA != null)
                {
                    if (odb_ISHOPAKA.isValid())
                    {
                        odb_ISHOPAKA.close();
                    }
                    odb_ISHOPAKA.Dispose();
                    odb_ISHOPAKA = null;
                }
                if (odb_OR_ARTIK != null)
                {
                    if (odb_OR_ARTIK.isValid())
                    {
                        odb_OR_ARTIK.close();
                    }
                    odb_OR_ARTIK.Dispose();
                    odb_OR_ARTIK = null;
                }
                // Warengruppen
                if (odb_OR_ARTGR != null)
                {
                    if (odb_OR_ARTGR.isValid())
                    {
                        odb_OR_ARTGR.close();
                    }
                    odb_OR_ARTGR.Dispose();
                    odb_OR_ARTGR = null;
                }
                if (odb_OR_ARSKU != null)
                {
                    if (odb_OR_ARSKU.isValid())
                    {
                        odb_OR_ARSKU.close();
                    }
                    odb_OR_ARSKU.Dispose();
                    odb_OR_ARSKU = null;
                }
                if (odb_WG2CUST != null)
                {
                    if (odb_WG2CUST.isValid())
                    {
                        odb_WG2CUST.close();
                    }
                    odb_WG2CUST.Dispose();
                    odb_WG2CUST = null;
                }
                if (odb_OR_WGRP != null)
                {
                    if (odb_OR_WGRP.isValid())
                    {
                        odb_OR_WGRP.close();
                    }
                    odb_OR_WGRP.Dispose();
                    odb_OR_WGRP = null;
                }
                // Hersteller
                if (odb_OR_LIEF != null)
                {
                    if (odb_OR_LIEF.isValid())
                    {
                        odb_OR_LIEF.close();
                    }
                    odb_OR_LIEF.Dispose();
                    odb_OR_LIEF = null;
                }
                // Farben
                if (odb_OR_FARB != null)
                {
                    if (odb_OR_FARB.isValid())
                    {
                        odb_OR_FARB.close();
                    }
                    odb_OR_FARB.Dispose();
                    odb_OR_FARB = null;
                }
                // Saison
                if (odb_OR_SAIS != null)
                {
                    if (odb_OR_SAIS.isValid())
                    {
                        odb_OR_SAIS.close();
                    }
                    odb_OR_SAIS.Dispose();
                    odb_OR_SAIS = null;
                }
                // Herstellerkorrektur
                if (odb_OR_LIKOR != null)
                {
                    if (odb_OR_LIKOR.isValid())
                    {
                        odb_OR_LIKOR.close();
                    }
                    odb_OR_LIKOR.Dispose();
                    odb_OR_LIKOR = null;
                }
                // Preisvergleich
                if (odb_OR_ARTPR != null)
                {
                    if (odb_OR_ARTPR.isValid())
                    {
                        odb_OR_ARTPR.close();
                    }
                    odb_OR_ARTPR.Dispose();
                    odb_OR_ARTPR = null;
                }

                // The protocol is copied for mail on every exit path, including early returns.
                Copy_EMail_Protokoll(m_strORProtokoll, strUebergabeFirma, true, strProtokollMailPfad, true, strProtSumMail, strProtSumMail);
            }// finally
            return iReturn;
        }
    }
}
