using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.VisualBasic.FileIO;
using Newtonsoft.Json;
using System.Text.RegularExpressions;

using MiroRo;
using VelnoVan;
using WelbeRen;
using TaldeVik;

namespace HisValtaliaImport {
    /// <summary>
    /// Klasse für Handling von Valtalia-ascii-Import
    /// erbt von AI_Modell, da abstract
    /// </summary>
	public class AI_ValtaliaImport : AI_Modell {
        private const string m_strSatzkennzeichen_Datei = "DATEI";
        private const string m_strSatzkennzeichen_Hauptwarengruppe = "HWG";
        private const string m_strSatzkennzeichen_Warengruppe = "WG";
        private const string m_strSatzkennzeichen_Lieferant = "LIEFERANT";
        private const string m_strSatzkennzeichen_Farbe = "FARB";
        private const string m_strSatzkennzeichen_Bestand = "BESTAND"; // Artikel
        private const string m_strSatzkennzeichen_Kollektion = "KOLLEKTION";
        private const string m_strSatzkennzeichen_Material = "MATERIAL";
        private const int m_iAnzSpalten_Datei = 14;
        private const int m_iAnzSpalten_Hauptwarengruppe = 3;
        private const int m_iAnzSpalten_Warengruppe = 6;
        private const int m_iAnzSpalten_Lieferant = 12;
        private const int m_iAnzSpalten_Farbe = 3;
        private const int m_iAnzSpalten_Bestand_Min = 28; // bis und mit 27
        private const int m_iAnzSpalten_Kollektion = 3;
        private const int m_iAnzSpalten_Material = 3;

        private int m_iSpalte_Satzkennzeichen;

        private int m_iSpalte_Datei_AuswahlFiliale = 1;
        private int m_iSpalte_Datei_Jahr = 2;
        private int m_iSpalte_Datei_Monat = 3;
        private int m_iSpalte_Datei_Tag = 4;
        private int m_iSpalte_Datei_Stunde = 5;
        private int m_iSpalte_Datei_Minute = 6;
        private int m_iSpalte_Datei_Sekunde = 7;
        private int m_iSpalte_Datei_UebergabeLagerWert = 8;
        private int m_iSpalte_Datei_UebergabeEanWert = 9;
        private int m_iSpalte_Datei_UebergabeKundenWert = 10;
        private int m_iSpalte_Datei_FilialWaehrung = 11;
        private int m_iSpalte_Datei_MandantenWaehrung = 12;
        private int m_iSpalte_Datei_KursFaktor = 13;

        private int m_iSpalte_Warengruppe_Nummer = 1;
        private int m_iSpalte_Warengruppe_Bezeichnung = 2;
        private int m_iSpalte_Warengruppe_Abteilungsnummer = 3;
        private int m_iSpalte_Warengruppe_Hauptwarengruppennummer = 4;
        private int m_iSpalte_Warengruppe_Umsatzsteuergruppe = 5;

        private int m_iSpalte_Lieferant_Nummer = 1;
        private int m_iSpalte_Lieferant_Name1 = 2;
        private int m_iSpalte_Lieferant_Name2 = 3;
        private int m_iSpalte_Lieferant_Straße = 4;
        private int m_iSpalte_Lieferant_Postfach = 5;
        private int m_iSpalte_Lieferant_Plz = 6;
        private int m_iSpalte_Lieferant_Ort = 7;
        private int m_iSpalte_Lieferant_Telefon1 = 8;
        private int m_iSpalte_Lieferant_Telefon2 = 9;
        private int m_iSpalte_Lieferant_Telefax = 10;
        private int m_iSpalte_Lieferant_Internetadresse = 11;

        private int m_iSpalte_Hauptwarengruppe_Nr = 1;
        private int m_iSpalte_Hauptwarengruppe_Name = 2;

        private int m_iSpalte_Farbe_Nr = 1;
        private int m_iSpalte_Farbe_Bezeichnung = 2;

        private int m_iSpalte_Bestand_Filialnummer = 1;
        private int m_iSpalte_Bestand_Bestandskennzeichen = 2;
        private int m_iSpalte_Bestand_Etikettnummer = 3;
        private int m_iSpalte_Bestand_Abteilungsnummer = 4;
        private int m_iSpalte_Bestand_Hauptwarengruppenummer = 5;
        private int m_iSpalte_Bestand_Warengruppenummer = 6;
        private int m_iSpalte_Bestand_Lieferantennummer = 7;
        private int m_iSpalte_Bestand_Zielgruppennummer = 8;
        private int m_iSpalte_Bestand_ModelleBezeichnung = 9;
        private int m_iSpalte_Bestand_FarbeLieferant = 10;
        private int m_iSpalte_Bestand_Farbnummer = 11;
        private int m_iSpalte_Bestand_Formnummer = 12; // Schnittnummer
        private int m_iSpalte_Bestand_Materialnummer = 13;
        private int m_iSpalte_Bestand_Wareneingangsdatum = 14;
        private int m_iSpalte_Bestand_GroessenBez = 15;
        private int m_iSpalte_Bestand_Menge = 16;
        private int m_iSpalte_Bestand_EkPreis = 17;
        private int m_iSpalte_Bestand_VkPreis = 18;
        private int m_iSpalte_Bestand_RedVkPreis = 19;
        private int m_iSpalte_Bestand_EtiPreis = 20;
        private int m_iSpalte_Bestand_MwStSatz = 21;
        private int m_iSpalte_Bestand_ModelleNr = 22;
        private int m_iSpalte_Bestand_Kollektion = 23;
        private int m_iSpalte_Bestand_Saison = 24;
        private int m_iSpalte_Bestand_SaisonJahr = 25;
        private int m_iSpalte_Bestand_LabelNummer = 26;
        private int m_iSpalte_Bestand_LabelBezeichnung = 27;
        private int m_iSpalte_Bestand_EAN_JSON = 28;

        private int m_iSpalte_Kollektion_Nr = 1;
        private int m_iSpalte_Kollektion_Bezeichnung = 2;

        private int m_iSpalte_Material_Nr = 1;
        private int m_iSpalte_Material_Bezeichnung = 2;

        private int m_iLenFilialnummer = 3; // bleibt so !!!!!!!!!!
        private int m_iLenWarengruppenummer = 6;
        private int m_iLenLieferantennummer = 6;
        private int m_iLenFarbnummer = 4; // bleibt so !!!!!!!!!!
        private int m_iLenMaterialnummer = 4;
        private int m_iLenSaison = 2; // bleibt so !!!!!!!!!!
        private int m_iLenSaisonJahr = 4; // bleibt so !!!!!!!!!!

        private bool m_bLenFilialnummerOK = true;
        private bool m_bLenWarengruppenummerOK = true;
        private bool m_bLenLieferantennummerOK = true;
        private bool m_bLenFarbnummerOK = true;
        private bool m_bLenMaterialnummerOK = true;
        private bool m_bLenSaisonOK = true;
        private bool m_bLenSaisonJahrOK = true;

        private SortedList<string, string> m_slistHauptwarengruppen = new SortedList<string, string>();
        private SortedList<string, string> m_slistWarengruppen = new SortedList<string, string>();
        private SortedList<string, string> m_slistLieferanten = new SortedList<string, string>();
        private SortedList<string, string> m_slistFarben = new SortedList<string, string>();
        private SortedList<string, string> m_slistKollektionen = new SortedList<string, string>();
        private SortedList<string, string> m_slistMaterialien = new SortedList<string, string>();

		// OR-Stammdaten
		private SortedList<string, string> m_slistOR_LIEF;
        private SortedList<string, string> m_slistOR_LIEF_GLN;
        private List<string> m_listOR_LIEF;
        private DBDatei m_OR_FARB;
		private SortedList<string, string> m_slistOR_FARB;
		private List<string> m_listOR_FARB;
		private DBDatei m_OR_MAT;
		private SortedList<string, string> m_slistOR_MAT;
		private List<string> m_listOR_MAT;
		private DBDatei m_OR_LIEF;
		private DBDatei m_OR_SAIS;
		private SortedList<string, string> m_slistOR_SAIS;
		private List<string> m_listOR_SAIS;
		private DBDatei m_OR_WGRP;
		private SortedList<string, string> m_slistOR_WGRP;
		private List<string> m_listOR_WGRP;

		private SortedList<int, string[]> m_slistGroessengangSortPruefung = new SortedList<int, string[]>();
        private int m_iMaxGroesse = MiroRo.Misc.AI_Einstellungen.MaxGroesse;

        private AI_ValtaliaDataExport m_ValtaliaData;
        private Regex m_RegexNumeric = new Regex("^[0-9]+$");

        private bool m_bTestModus = false;

        // Dispose(bool disposing) executes in two distinct scenarios.
        // If disposing equals true, the method has been called directly or indirectly by a user's code. Managed and unmanaged resources can be disposed.
        // If disposing equals false, the method has been called by the runtime from inside the finalizer and you should not reference other objects. Only unmanaged resources can be disposed.
        protected override void Dispose(bool disposing) {
            if (!m_bDisposed) {
                if (disposing) {
                    // Release managed objects
                    closeDateien();
                }

                m_bDisposed = true;
            }
         }

        /// <summary>
        /// Dateien out schließen
        /// </summary>
        public override void closeDateien() {
			if (m_OR_FARB != null) {
				if (m_OR_FARB.isValid()) { m_OR_FARB.close(); }
				m_OR_FARB.Dispose();
				m_OR_FARB = null;
			}

			if (m_OR_MAT != null) {
				if (m_OR_MAT.isValid()) { m_OR_MAT.close(); }
				m_OR_MAT.Dispose();
				m_OR_MAT = null;
			}

			if (m_OR_LIEF != null) {
				if (m_OR_LIEF.isValid()) { m_OR_LIEF.close(); }
				m_OR_LIEF.Dispose();
				m_OR_LIEF = null;
			}

			if (m_OR_SAIS != null) {
				if (m_OR_SAIS.isValid()) { m_OR_SAIS.close(); }
				m_OR_SAIS.Dispose();
				m_OR_SAIS = null;
			}

			if (m_OR_WGRP != null) {
				if (m_OR_WGRP.isValid()) { m_OR_WGRP.close(); }
				m_OR_WGRP.Dispose();
				m_OR_WGRP = null;
			}
		}

        /// <summary>
        /// setTestModus
        /// </summary>
        /// <param name="bTestModus">bool</param>
        public void setTestModus(bool bTestModus) {
            m_bTestModus = bTestModus;
        }

        /// <summary>
        /// ToAI_dorraTorDataExport
        /// </summary>
        /// <param name="strDateiname">string</param>
        /// <param name="strUebergabeFirma">string</param>
        /// <param name="orData">AI_dorraTorDataExport</param>
        /// <param name="wait">AI_WaitForm</param>
        /// <returns></returns>
        public int ToAI_dorraTorDataExport(string strDateiname, string strUebergabeFirma, string strORProtokoll, out AI_dorraTorDataExport orData, ref HISForm.Tools.AI_WaitForm wait) {
            int i, j;
            string str_FarbeLieferant_Nummer = "";
            string str_FarbeLieferant_Name = "";

            orData = null;
            strUebergabeFirma = string.Format("{0:D03}", Convert.ToInt32(strUebergabeFirma));

            string strUebergabeFirmaINI = AI_dorraTorExport.getUbergabeFirma_INI(strUebergabeFirma);
            string strIniDatei = GlobaleFunktionen.getIniDatei_HisImport("", strORProtokoll);

            SortedList<string, string> slistFelderMapping = new SortedList<string, string>();
            string strTmp = MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_FELDERMAPPING_{0}", strUebergabeFirmaINI), "", strIniDatei);
            foreach (string strO1 in strTmp.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries)) {
                if (strO1.Contains(":") == true && slistFelderMapping.ContainsKey(strO1.Substring(0, strO1.IndexOf(":")).ToUpper().Trim()) == false && strO1.Substring(strO1.IndexOf(":") + 1).ToUpper().Trim() != string.Empty) {
                    slistFelderMapping.Add(strO1.Substring(0, strO1.IndexOf(":")).ToUpper().Trim(), strO1.Substring(strO1.IndexOf(":") + 1).ToUpper().Trim());
                }
            }
            strTmp = MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_ERPNRLAENGE_{0}", strUebergabeFirmaINI), "", strIniDatei);
            foreach (string strO1 in strTmp.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries)) {
                if (strO1.Contains(":") == true && strO1.IndexOf(":") > 0 && strO1.Substring(strO1.IndexOf(":") + 1).Trim() != string.Empty) {
                    string strO2 = strO1.Substring(0, strO1.IndexOf(":")).ToUpper().Trim();
                    int iLen = 0;
                    if (int.TryParse(strO1.Substring(strO1.IndexOf(":") + 1).Trim(), out iLen) == true) {
                        switch (strO2) {
                            // [FILNR][WGNR][LIEFNR][FARBNR][MATNR][SAISNR][SAISJAHR]
                            case "FILNR": m_iLenFilialnummer = Math.Max(m_iLenFilialnummer, iLen); break;
                            case "WGNR": m_iLenWarengruppenummer = Math.Max(m_iLenWarengruppenummer, iLen); break;
                            case "LIEFNR": m_iLenLieferantennummer = Math.Max(m_iLenLieferantennummer, iLen); break;
                            case "FARBNR": m_iLenFarbnummer = Math.Max(m_iLenFarbnummer, iLen); break;
                            case "MATNR": m_iLenMaterialnummer = Math.Max(m_iLenMaterialnummer, iLen); break;
                            case "SAISNR": m_iLenSaison = Math.Max(m_iLenSaison, iLen); break;
                            case "SAISJAHR": m_iLenSaisonJahr = Math.Max(m_iLenSaisonJahr, iLen); break;
                        }
                    }
                }
            }
            string strGroessengangPruefung = MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_GROESSENGANGSORTPRUEF_{0}", strUebergabeFirmaINI), "", strIniDatei);
            if (strGroessengangPruefung == string.Empty) {
                strGroessengangPruefung = MiroRoNET.GetIni("DORRATOR", "DORRATOR_GROESSENGANGSORTPRUEF", "", strIniDatei);
            }
            GlobaleFunktionen.getListenGroessengangPruefung(strGroessengangPruefung, m_iMaxGroesse, ref m_slistGroessengangSortPruefung);
            AI_ValtaliaShopArtikel.AnzGroessenMax = MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_ANZGROESSENMAX_{0}", strUebergabeFirmaINI), AI_ValtaliaShopArtikel.AnzGroessenMax, strIniDatei);


			if (File.Exists(strDateiname) == false) {
                DBCode.Write_Prot(string.Format("Importdatei {0} nicht gefunden!", strDateiname), strORProtokoll, true);
                return -1;
            }
            m_ValtaliaData = null;

            try {
                int iWaitInit = 1;
                int iWaitStep = 0;
                string[] astrDateien = Directory.GetFiles(Path.GetDirectoryName(strDateiname), Path.GetFileNameWithoutExtension(strDateiname) + ".*");
                iWaitInit = GlobaleFunktionen.getWaitStep(astrDateien.Length);
                wait.setRange(0, Math.Max(astrDateien.Length, 1), iWaitInit);
                wait.Value = wait.Minimum;

                foreach (string strDatei in astrDateien) {
                    GlobaleFunktionen.WaitStepIt(ref wait, iWaitInit, ref iWaitStep);
                    using (TextFieldParser tfp = new TextFieldParser(strDatei, System.Text.Encoding.Default)) {
                        tfp.HasFieldsEnclosedInQuotes = true;
                        tfp.SetDelimiters(new string[] { ";" });
                        int iRowNo = 0;
                        string strZeilenNr;
                        string strDateinameKurz = Path.GetFileName(strDatei);
                        while (tfp.EndOfData == false) {
                            string[] strSpalte = null;
                            try {
                                iRowNo++;
                                strZeilenNr = string.Format("{0}_{1:D06}", strDateinameKurz, iRowNo);
                                strSpalte = tfp.ReadFields();
						    } catch (MalformedLineException) {
                                DBCode.Write_Prot(string.Format("Zeile {0} hat falsches CSV-Format!", iRowNo), strORProtokoll, true);
#if DEBUG
                                throw;
#else
                                continue;
#endif
                            }

                            switch (strSpalte[m_iSpalte_Satzkennzeichen].ToUpper()) {
                                case m_strSatzkennzeichen_Datei:
                                    if (strSpalte.Length >= m_iAnzSpalten_Datei) {
                                    }
                                    break;
                                case m_strSatzkennzeichen_Hauptwarengruppe:
                                    if (strSpalte.Length >= m_iAnzSpalten_Hauptwarengruppe) {
                                        if (m_slistHauptwarengruppen.ContainsKey(strSpalte[m_iSpalte_Hauptwarengruppe_Nr]) == false && strSpalte[m_iSpalte_Hauptwarengruppe_Name].Trim() != string.Empty) {
                                            m_slistHauptwarengruppen.Add(strSpalte[m_iSpalte_Hauptwarengruppe_Nr], strSpalte[m_iSpalte_Hauptwarengruppe_Name].Trim());
                                        }
                                    }
                                    break;
                                case m_strSatzkennzeichen_Warengruppe:
                                    if (strSpalte.Length >= m_iAnzSpalten_Warengruppe) {
                                        string strWGNr = strSpalte[m_iSpalte_Warengruppe_Nummer].TrimStart(new char[] { '0' }).PadLeft(m_iLenWarengruppenummer, '0');
                                        if (m_slistWarengruppen.ContainsKey(strWGNr) == false && strSpalte[m_iSpalte_Warengruppe_Bezeichnung].Trim() != string.Empty) {
                                            m_slistWarengruppen.Add(strWGNr, strSpalte[m_iSpalte_Warengruppe_Bezeichnung].Trim());
                                            if (m_slistHauptwarengruppen.ContainsKey(strSpalte[m_iSpalte_Warengruppe_Hauptwarengruppennummer]) == true) {
                                                m_slistWarengruppen[strWGNr] = m_slistHauptwarengruppen[strSpalte[m_iSpalte_Warengruppe_Hauptwarengruppennummer]] + " / " + m_slistWarengruppen[strWGNr];
                                            }
                                        }
                                    }
                                    break;
                                case m_strSatzkennzeichen_Lieferant:
                                    if (strSpalte.Length >= m_iAnzSpalten_Lieferant) {
                                        string strLiefNr = strSpalte[m_iSpalte_Lieferant_Nummer].TrimStart(new char[] { '0' }).PadLeft(m_iLenLieferantennummer, '0');
                                        if (m_slistLieferanten.ContainsKey(strLiefNr) == false && strSpalte[m_iSpalte_Lieferant_Name1].Trim() != string.Empty) {
                                            m_slistLieferanten.Add(strLiefNr, strSpalte[m_iSpalte_Lieferant_Name1].Trim() + " " + strSpalte[m_iSpalte_Lieferant_Name2].Trim());
                                        }
                                    }
                                    break;
                                case m_strSatzkennzeichen_Farbe:
                                    if (strSpalte.Length >= m_iAnzSpalten_Farbe) {
                                        string strFarbNr = strSpalte[m_iSpalte_Farbe_Nr].TrimStart(new char[] { '0' }).PadLeft(m_iLenFarbnummer, '0');
                                        if (m_slistFarben.ContainsKey(strFarbNr) == false && strSpalte[m_iSpalte_Farbe_Bezeichnung].Trim() != string.Empty) {
                                            m_slistFarben.Add(strFarbNr, strSpalte[m_iSpalte_Farbe_Bezeichnung].Trim());
                                        }
                                    }
                                    break;
                                case m_strSatzkennzeichen_Kollektion:
                                    if (strSpalte.Length >= m_iAnzSpalten_Kollektion) {
                                        if (m_slistKollektionen.ContainsKey(strSpalte[m_iSpalte_Kollektion_Nr]) == false && strSpalte[m_iSpalte_Kollektion_Bezeichnung].Trim() != string.Empty) {
                                            m_slistKollektionen.Add(strSpalte[m_iSpalte_Kollektion_Nr], strSpalte[m_iSpalte_Kollektion_Bezeichnung].Trim());
                                        }
                                    }
                                    break;
                                case m_strSatzkennzeichen_Material:
                                    if (strSpalte.Length >= m_iAnzSpalten_Material) {
                                        if (strSpalte.Length >= m_iAnzSpalten_Material) {
                                            string strMatNr = strSpalte[m_iSpalte_Material_Nr].TrimStart(new char[] { '0' }).PadLeft(m_iLenMaterialnummer, '0');
                                            if (m_slistMaterialien.ContainsKey(strMatNr) == false && strSpalte[m_iSpalte_Material_Bezeichnung].Trim() != string.Empty) {
                                                m_slistMaterialien.Add(strMatNr, strSpalte[m_iSpalte_Material_Bezeichnung].Trim());
                                            }
                                        }
                                    }
                                    break;
                                case m_strSatzkennzeichen_Bestand:
                                    if (strSpalte.Length >= m_iAnzSpalten_Bestand_Min) {
                                        string strEAN = "";
                                        if (strSpalte[m_iSpalte_Bestand_Bestandskennzeichen] == "E") {
                                            strEAN = strSpalte[m_iSpalte_Bestand_Etikettnummer].Trim().Substring(1);
                                        } else if (strSpalte[m_iSpalte_Bestand_Bestandskennzeichen] == "I" && strSpalte.Length > m_iSpalte_Bestand_EAN_JSON) {
                                            // Etikettnummer an Index Spalte 3 kann EAN enthalten, kann aber leider auch nur ein LockCode von Hilfsartikel enthalten!
                                            string strJSON = strSpalte[m_iSpalte_Bestand_EAN_JSON].Trim();
                                            if (strJSON != string.Empty) {
                                                try {
#pragma warning disable CS8605 // Unboxing einer möglichen NULL-Referenz.
                                                    AI_ValtaliaShopArtikel_EAN_JSON objOrgEAN_JSON = (AI_ValtaliaShopArtikel_EAN_JSON)JsonConvert.DeserializeObject<AI_ValtaliaShopArtikel_EAN_JSON>(strJSON);
#pragma warning restore CS8605 // Unboxing einer möglichen NULL-Referenz.
                                                    if (objOrgEAN_JSON.EanZuIdent != null && objOrgEAN_JSON.EanZuIdent.Length >= m_iAnzSpalten_Lieferant && objOrgEAN_JSON.EanZuIdent.Length <= 13 && m_RegexNumeric.IsMatch(objOrgEAN_JSON.EanZuIdent) == true) {
                                                        strEAN = objOrgEAN_JSON.EanZuIdent.PadLeft(13, '0');
                                                    }
                                                } catch (Exception) {
                                                    // nop
                                                }
                                            }
                                        }
                                        if (strEAN != string.Empty) {
                                            try {
                                                AI_ValtaliaShopArtikel objAVK;
                                                string strLiefNr = strSpalte[m_iSpalte_Bestand_Lieferantennummer].TrimStart(new char[] { '0' }).PadLeft(m_iLenLieferantennummer, '0');
                                                string strFormModNr = strSpalte[m_iSpalte_Bestand_ModelleNr].Trim();
                                                string strFarbeLieferant = strSpalte[m_iSpalte_Bestand_FarbeLieferant].Trim();
                                                strFarbeLieferant = ersetzeSonderzeichen(strFarbeLieferant);
                                                GlobaleFunktionen.FarbeLieferant_Nummer_Name(strFarbeLieferant, ref str_FarbeLieferant_Nummer, ref str_FarbeLieferant_Name, 0);
                                                if (str_FarbeLieferant_Name == string.Empty && strFarbeLieferant != string.Empty) {
                                                    str_FarbeLieferant_Nummer = "";
                                                    str_FarbeLieferant_Name = strFarbeLieferant;
                                                }
                                                string strFormNr = strSpalte[m_iSpalte_Bestand_Formnummer].TrimStart(new char[] { '0' }); // Schnittnummer
                                                string strArtNr4HIS = AI_ValtaliaShopArtikel.getArtikelNr4HIS(strLiefNr, strFormModNr, str_FarbeLieferant_Nummer, str_FarbeLieferant_Name, strFormNr);
                                                string strFilNr = strSpalte[m_iSpalte_Bestand_Filialnummer].TrimStart(new char[] { '0' }).PadLeft(m_iLenFilialnummer, '0');
                                                if (m_ValtaliaData != null && m_ValtaliaData.ListeArtikelNrZeilenNr != null && m_ValtaliaData.ListeArtikelNrZeilenNr.ContainsKey(strArtNr4HIS) == true) {
                                                    objAVK = m_ValtaliaData.ListeZeilenNrShopArtikel[m_ValtaliaData.ListeArtikelNrZeilenNr[strArtNr4HIS]];
                                                } else {
                                                    objAVK = new AI_ValtaliaShopArtikel();
                                                    objAVK.ArtikelNr4HIS = strArtNr4HIS;
                                                    objAVK.Abteilungsnummer = strSpalte[m_iSpalte_Bestand_Abteilungsnummer].TrimStart(new char[] { '0' });
                                                    objAVK.Hauptwarengruppenummer = strSpalte[m_iSpalte_Bestand_Hauptwarengruppenummer].TrimStart(new char[] { '0' });
                                                    string strWGNr = strSpalte[m_iSpalte_Bestand_Warengruppenummer].TrimStart(new char[] { '0' });
                                                    objAVK.Warengruppenummer = strWGNr != string.Empty ? strWGNr.PadLeft(m_iLenWarengruppenummer, '0') : "";
                                                    objAVK.Lieferantennummer = strLiefNr;
                                                    objAVK.Zielgruppennummer = strSpalte[m_iSpalte_Bestand_Zielgruppennummer].TrimStart(new char[] { '0' });
                                                    objAVK.ModelleBezeichnung = strSpalte[m_iSpalte_Bestand_ModelleBezeichnung].Trim();
                                                    objAVK.FarbeLieferant = strFarbeLieferant;
                                                    objAVK.FarbeLieferant_Nummer = str_FarbeLieferant_Nummer;
                                                    objAVK.FarbeLieferant_Name = str_FarbeLieferant_Name;
                                                    objAVK.Farbnummer = strSpalte[m_iSpalte_Bestand_Farbnummer].TrimStart(new char[] { '0' });
                                                    objAVK.Formnummer = strFormNr;
                                                    string strMatNr = strSpalte[m_iSpalte_Bestand_Materialnummer].TrimStart(new char[] { '0' });
                                                    objAVK.Materialnummer = strMatNr.PadLeft(m_iLenMaterialnummer, '0');
                                                    objAVK.Wareneingangsdatum = strSpalte[m_iSpalte_Bestand_Wareneingangsdatum].Trim();
                                                    string strMwStSatz = strSpalte[m_iSpalte_Bestand_MwStSatz].Trim().TrimStart(new char[] { '0' }).PadLeft(3, '0');
                                                    objAVK.MwStSatz = strMwStSatz.Substring(0, strMwStSatz.Length - 2) + "," + strMwStSatz.Substring(strMwStSatz.Length - 2);
                                                    objAVK.ModelleNr = strFormModNr;
                                                    objAVK.Kollektion = strSpalte[m_iSpalte_Bestand_Kollektion].TrimStart(new char[] { '0' });
                                                    string strSaisonNr = strSpalte[m_iSpalte_Bestand_Saison].TrimStart(new char[] { '0' });
                                                    objAVK.Saison = strSaisonNr != string.Empty ? strSaisonNr.PadLeft(m_iLenSaison, '0') : "";
                                                    string strSaisonJahr = strSpalte[m_iSpalte_Bestand_SaisonJahr].TrimStart(new char[] { '0' });
                                                    objAVK.SaisonJahr = strSaisonJahr != string.Empty ? strSaisonJahr.PadLeft(m_iLenSaisonJahr, '0') : "";
                                                    objAVK.LabelNummer = strSpalte[m_iSpalte_Bestand_LabelNummer].TrimStart(new char[] { '0' });
                                                    objAVK.LabelBezeichnung = strSpalte[m_iSpalte_Bestand_LabelBezeichnung].Trim();
                                                }
                                                if (objAVK.Etikettnummer.Contains(strEAN) == true) {
                                                    i = Array.IndexOf(objAVK.Etikettnummer, strEAN);
                                                } else {
                                                    i = objAVK.AnzahlGroessen++;
                                                    objAVK.Etikettnummer[i] = strEAN;
                                                    string strO1 = strSpalte[m_iSpalte_Bestand_GroessenBez].Trim();
                                                    objAVK.GroessenBez[i] = (slistFelderMapping.ContainsKey("GROESSE") == true && slistFelderMapping["GROESSE"] == "GROESSE/FORM" && objAVK.Formnummer != string.Empty) ? strO1 + '/' + objAVK.Formnummer : strO1;
                                                    strO1 = strSpalte[m_iSpalte_Bestand_EkPreis].Trim().TrimStart(new char[] { '0' }).PadLeft(3, '0');
                                                    objAVK.EkPreis[i] = strO1.Substring(0, strO1.Length - 2) + "," + strO1.Substring(strO1.Length - 2);
                                                    strO1 = strSpalte[m_iSpalte_Bestand_VkPreis].Trim().TrimStart(new char[] { '0' }).PadLeft(3, '0');
                                                    objAVK.VkPreis[i] = strO1.Substring(0, strO1.Length - 2) + "," + strO1.Substring(strO1.Length - 2);
                                                    strO1 = strSpalte[m_iSpalte_Bestand_RedVkPreis].Trim().TrimStart(new char[] { '0' }).PadLeft(3, '0');
                                                    objAVK.RedVkPreis[i] = strO1.Substring(0, strO1.Length - 2) + "," + strO1.Substring(strO1.Length - 2);
                                                    strO1 = strSpalte[m_iSpalte_Bestand_EtiPreis].Trim().TrimStart(new char[] { '0' }).PadLeft(3, '0');
                                                    objAVK.EtiPreis[i] = strO1.Substring(0, strO1.Length - 2) + "," + strO1.Substring(strO1.Length - 2);
                                                }

                                                double dblMenge = 0;
                                                strTmp = strSpalte[m_iSpalte_Bestand_Menge].Trim().TrimStart(new char[] { '0' }).PadLeft(3, '0');
                                                double.TryParse(strTmp.Substring(0, strTmp.Length - 2), out dblMenge);
                                                j = Math.Max(Convert.ToInt32(dblMenge), 0);
                                                if (objAVK.ListeMenge.ContainsKey(strFilNr) == false) {
                                                    objAVK.ListeMenge.Add(strFilNr, new int[AI_ValtaliaShopArtikel.AnzGroessenMax]);
                                                }
                                                objAVK.ListeMenge[strFilNr][i] += j;

                                                if (m_ValtaliaData == null) {
                                                    m_ValtaliaData = new AI_ValtaliaDataExport();
                                                }
                                                if (m_ValtaliaData.ListeArtikelNrZeilenNr.ContainsKey(strArtNr4HIS) == false) {
                                                    m_ValtaliaData.ListeArtikelNrZeilenNr.Add(strArtNr4HIS, strZeilenNr);
                                                    m_ValtaliaData.ListeZeilenNrShopArtikel.Add(strZeilenNr, objAVK);
                                                }
                                            } catch (Exception) {
                                                // nop
                                            }
                                        }
                                    }
                                    break;
                            }
                        }
                        tfp.Close();
                    }
                }
            } catch {
                DBCode.Write_Prot(string.Format("Importdatei {0} konnte nicht serialisiert werden!", strDateiname), strORProtokoll, true);
                return -2;
            }
            if (m_ValtaliaData == null) {
                DBCode.Write_Prot(string.Format("Importdatei {0} enthält keine Artikeldaten (= Zeilen mit Kennzeichen \"Bestand\" und Etikettart \"E\")!", strDateiname), strORProtokoll, true);
                return -2;
            }




            List<AI_dorraTorArtikel> listeArtikel = new List<AI_dorraTorArtikel>();
            List<AI_dorraTorArtikelLoeschen> listeArtikelLoeschen = new List<AI_dorraTorArtikelLoeschen>();
            bool bUpdate = m_ValtaliaData.Update;
            string strSaisonNr_unbekannt = MiroRoNET.GetIni("DORRATOR", "DORRATOR_SAISONNR_UNBEKANNT", "", strIniDatei);

            m_slistOR_LIEF = new SortedList<string, string>();
            m_slistOR_LIEF.Add("", "");
            m_slistOR_LIEF_GLN = new SortedList<string, string>();
            m_slistOR_LIEF_GLN.Add("", "");
            m_slistOR_FARB = new SortedList<string, string>();
            m_slistOR_FARB.Add("", "");
            m_slistOR_MAT = new SortedList<string, string>();
            m_slistOR_MAT.Add("", "0");
            m_slistOR_SAIS = new SortedList<string, string>();
            m_slistOR_SAIS.Add("", "");
            m_slistOR_WGRP = new SortedList<string, string>();
            m_slistOR_WGRP.Add("", "");
            m_listOR_LIEF = new List<string>();
            m_listOR_FARB = new List<string>();
            m_listOR_MAT = new List<string>();
            m_listOR_SAIS = new List<string>();
            m_listOR_WGRP = new List<string>();



            // DB-Dateien öffnen
            m_OR_FARB = new DBDatei("OR_FARB");
            if (m_OR_FARB.isValid() == false || m_OR_FARB.select("OR_FARB") != DBCode.__r4success) {
                DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_FARB"), strORProtokoll, true);
                return - 2;
            }
            m_OR_MAT = new DBDatei("OR_MAT");
            if (m_OR_MAT.isValid() == false || m_OR_MAT.select("OR_MAT") != DBCode.__r4success) {
                DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_MAT"), strORProtokoll, true);
                return -2;
            }
            m_OR_LIEF = new DBDatei("OR_LIEF");
            if (m_OR_LIEF.isValid() == false || m_OR_LIEF.select("OR_LIEF") != DBCode.__r4success) {
                DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_LIEF"), strORProtokoll, true);
                return -2;
            }
            m_OR_SAIS = new DBDatei("OR_SAIS");
            if (m_OR_SAIS.isValid() == false || m_OR_SAIS.select("OR_SAIS") != DBCode.__r4success) {
                DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_SAIS"), strORProtokoll, true);
                return -2;
            }
            m_OR_WGRP = new DBDatei("OR_WGRP");
            if (m_OR_WGRP.isValid() == false || m_OR_WGRP.select("OR_WGRP") != DBCode.__r4success) {
                DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_WGRP"), strORProtokoll, true);
                return -2;
            }


            // Für Mapping "keine Materialangabe" in HIS: Sonderwert mit richtiger Länge
            string strMatNrNULL = new string('0', m_iLenMaterialnummer);
            if (m_slistMaterialien.ContainsKey(strMatNrNULL) == false) {
                m_slistMaterialien.Add(strMatNrNULL, "keine Angabe");
            }
            if (m_slistOR_MAT.ContainsKey(strMatNrNULL) == false) {
                m_slistOR_MAT.Add(strMatNrNULL, "0");
            }



            try {
                SortedList<string, List<AI_dorraTorArtikelBestand>> slistBestand = new SortedList<string, List<AI_dorraTorArtikelBestand>>();
                SortedList<int, AI_dorraTorArtikelVKPreis> slistVKPreis = new SortedList<int, AI_dorraTorArtikelVKPreis>();
                SortedList<int, string> slistEKPreis = new SortedList<int, string>();
                SortedList<int, AI_dorraTorArtikelPreisgruppe> slistPreisgruppe = new SortedList<int, AI_dorraTorArtikelPreisgruppe>();
                uint iVonGrIndex = 0;
                uint iBisGrIndex = 0;

                int iGrIndex, iGrIndex_prev;
                bool bOK;
                SortedList<string, string> slistKeinMapping = new SortedList<string, string>();
                string strLieferantNr, strWarengruppenNr, strFarbNr, strMaterialNr, strSaisonNr;



                int iWaitInit = 1;
                int iWaitStep = 0;
                int iCount = m_ValtaliaData.ListeZeilenNrShopArtikel.Values.Count;
                iWaitInit = GlobaleFunktionen.getWaitStep(iCount);
                wait.setRange(0, Math.Max(iCount, 1), iWaitInit);
                wait.Value = wait.Minimum;

                foreach (AI_ValtaliaShopArtikel item in m_ValtaliaData.ListeZeilenNrShopArtikel.Values) {
                    GlobaleFunktionen.WaitStepIt(ref wait, iWaitInit, ref iWaitStep);
                    if (item.AnzahlGroessen == 1) { // bei nur einer Größe könnte *-Sonderwert übermittelt worden sein => Übergabe unterbinden
                        if (item.GroessenBez[0].Contains("*") == true && item.GroessenBez[0] != "*") {
                            DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da keine gültige Größe übermittelt wurde! {1}", item.ArtikelNr4HIS, item.GroessenBez[0]), strORProtokoll, true);
                            continue;
                        }
                    } else { // bei mehreren Größen müssen *-Sonderwerte einzeln und nachfolgende Werte aufgerückt werden
                        int iAnzahlGroessen = item.AnzahlGroessen;
                        string strGroesse_unzulaessig = "";
                        for (i = 0; i < iAnzahlGroessen; ) {
                            if (item.GroessenBez[i].Contains("*") == true) {
                                strGroesse_unzulaessig += item.GroessenBez[i] + ' ';

                                for (j = i + 1; j < iAnzahlGroessen; j++) {
                                    item.GroessenBez[j - 1] = item.GroessenBez[j];
                                    item.Etikettnummer[j - 1] = item.Etikettnummer[j];
                                    item.EkPreis[j - 1] = item.EkPreis[j];
                                    item.VkPreis[j - 1] = item.VkPreis[j];
                                    item.RedVkPreis[j - 1] = item.RedVkPreis[j];
                                    item.EtiPreis[j - 1] = item.EtiPreis[j];
                                    foreach (KeyValuePair<string, int[]> kvp in item.ListeMenge) {
                                        kvp.Value[j - 1] = kvp.Value[j];
                                    }
                                }
                                item.GroessenBez[iAnzahlGroessen - 1] = null;
                                item.Etikettnummer[iAnzahlGroessen - 1] = null;
                                item.EkPreis[iAnzahlGroessen - 1] = null;
                                item.VkPreis[iAnzahlGroessen - 1] = null;
                                item.RedVkPreis[iAnzahlGroessen - 1] = null;
                                item.EtiPreis[iAnzahlGroessen - 1] = null;
                                foreach (KeyValuePair<string, int[]> kvp in item.ListeMenge) {
                                    kvp.Value[iAnzahlGroessen - 1] = 0;
                                }
                                iAnzahlGroessen--;
                            } else {
                                i++;
                            }
                        }
                        item.AnzahlGroessen = iAnzahlGroessen;
                        if (item.AnzahlGroessen == 0) {
                            DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da keine gültige Größe übermittelt wurde! {1}", item.ArtikelNr4HIS, strGroesse_unzulaessig), strORProtokoll, true);
                            continue;
                        }
                    }

                    // "leere" Filialen entfernen (da zwar in der Datei aber ohne Menge) (ggf. Artikel dann ohne Filiale?
                    List<string> listFilZuEntfernen = new List<string>();
                    foreach (KeyValuePair<string, int[]> kvp in item.ListeMenge) {
                        bOK = false;
                        for (i = 0; i < item.AnzahlGroessen; i++) {
                            if (kvp.Value[i] > 0) {
                                bOK = true;
                                break;
                            }
                        }
                        if (bOK == false && !listFilZuEntfernen.Contains(kvp.Key)) {
                            listFilZuEntfernen.Add(kvp.Key);
                        }
                    }
                    // keine Liste gleichzeitig (hier Coll) verändern, sonst aber Exception: Collection was modified; enumeration operation may not execute.
                    foreach (string strFil in listFilZuEntfernen) {
                        item.ListeMenge.Remove(strFil);
                    }

                    if (item.ListeMenge.Count == 0) {
                        DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da kein ausreichender Bestand übermittelt wurde!", item.ArtikelNr4HIS), strORProtokoll, true);
                        continue;
                    }

                    // Lieferanten-Mapping
                    slistKeinMapping.Clear();
                    strLieferantNr = "";
                    if (m_slistLieferanten.ContainsKey(item.Lieferantennummer) == true && item.Lieferantennummer.Length <= m_iLenLieferantennummer) {
                        strLieferantNr = GlobaleFunktionen.getMappingLieferant(strUebergabeFirma, item.Lieferantennummer, m_slistLieferanten[item.Lieferantennummer], ref m_OR_LIEF, ref m_slistOR_LIEF, ref m_slistOR_LIEF_GLN, ref m_listOR_LIEF, false);
                        if (strLieferantNr == "#") {
                            slistKeinMapping.Add("Lieferant", item.Lieferantennummer + " " + m_slistLieferanten[item.Lieferantennummer]);
                        }
                    }

                    // Warengruppen-Mapping
                    strWarengruppenNr = "";
                    if (m_slistWarengruppen.ContainsKey(item.Warengruppenummer) == true && item.Warengruppenummer.Length <= m_iLenWarengruppenummer) {
                        strWarengruppenNr = GlobaleFunktionen.getMappingWarengruppe(strUebergabeFirma, item.Warengruppenummer, m_slistWarengruppen[item.Warengruppenummer], ref m_OR_WGRP, ref m_slistOR_WGRP, ref m_listOR_WGRP, false);
                        if (strWarengruppenNr == "#") {
                            slistKeinMapping.Add(m_strSatzkennzeichen_Warengruppe, item.Warengruppenummer + " " + m_slistWarengruppen[item.Warengruppenummer]);
                        }
                    }

                    // Farben-Mapping
                    strFarbNr = GlobaleFunktionen.getMappingFarbe(strUebergabeFirma, "", item.FarbeLieferant_Name, ref m_OR_FARB, ref m_slistOR_FARB, ref m_listOR_FARB, false);
                    if (strFarbNr == "#") {
                        slistKeinMapping.Add("Farbe", item.FarbeLieferant_Name);
                    }

                    // Material-Mapping
                    strMaterialNr = "";
                    if (m_slistMaterialien.ContainsKey(item.Materialnummer) == true && item.Materialnummer.Length <= m_iLenMaterialnummer) {
                        strMaterialNr = GlobaleFunktionen.getMappingMaterial(strUebergabeFirma, item.Materialnummer, m_slistMaterialien[item.Materialnummer], ref m_OR_MAT, ref m_slistOR_MAT, ref m_listOR_MAT, false);
                        if (strMaterialNr == "#") {
                            slistKeinMapping.Add("Material", item.Materialnummer + " " + m_slistMaterialien[item.Materialnummer]);
                        }
                    }

                    // Saison-Mapping
                    strSaisonNr = "";
                    if (item.Saison != string.Empty && item.SaisonJahr != string.Empty && item.Saison.Length <= m_iLenSaison && item.SaisonJahr.Length <= m_iLenSaisonJahr) {
                        strSaisonNr = GlobaleFunktionen.getMappingSaison(strUebergabeFirma, item.SaisonJahrNummer, item.SaisonJahrName, ref m_OR_SAIS, ref m_slistOR_SAIS, ref m_listOR_SAIS, false);
                        if (strSaisonNr == "#") {
                            slistKeinMapping.Add("Saison", item.SaisonJahrNummer + " " + item.SaisonJahrName);
                        }
                    }

                    if (slistKeinMapping.Count > 0) {
                        DBCode.Write_Prot(GlobaleFunktionen.getTextStammdatenKeinMapping(item.ArtikelNr4HIS, ref slistKeinMapping, ""), strORProtokoll, true);
                        continue;
                    }






                    bOK = true;

                    // Lieferanten-Mapping
                    if (m_slistLieferanten.ContainsKey(item.Lieferantennummer) == false) {
                        DBCode.Write_Prot(string.Format("ArtikelNr {0} / Lieferant {1} {2} wird übersprungen, da kein passender Valtalia-Lieferant ermittelt werden konnte!", item.ArtikelNr4HIS, item.Lieferantennummer, ""), strORProtokoll, true);
                        bOK = false;
                    } else if (item.Lieferantennummer.Length > m_iLenLieferantennummer) {
                        DBCode.Write_Prot(string.Format("ArtikelNr {0} / Lieferant {1} {2} wird übersprungen, da die Lieferantennummer für ein Mapping zu lang ist!", item.ArtikelNr4HIS, item.Lieferantennummer, m_slistLieferanten[item.Lieferantennummer]), strORProtokoll, true);
                        bOK = false;
                    } else {
                        strLieferantNr = GlobaleFunktionen.getMappingLieferant(strUebergabeFirma, item.Lieferantennummer, m_slistLieferanten[item.Lieferantennummer], ref m_OR_LIEF, ref m_slistOR_LIEF, ref m_slistOR_LIEF_GLN, ref m_listOR_LIEF, true);
                        if (strLieferantNr == string.Empty) {
                            if (m_slistLieferanten[item.Lieferantennummer].Trim() != string.Empty) {
                                DBCode.Write_Prot(string.Format("ArtikelNr {0} / Lieferant {1} {2} wird übersprungen, da kein passender HIS-Lieferant ermittelt werden konnte!", item.ArtikelNr4HIS, item.Lieferantennummer, m_slistLieferanten[item.Lieferantennummer]), strORProtokoll, true);
                            } else {
                                DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da kein passender HIS-Lieferant ermittelt werden konnte (kein Lieferant in Importdatei)!", item.ArtikelNr4HIS), strORProtokoll, true);
                            }
                            bOK = false;
                        } else if (m_slistOR_LIEF_GLN[item.Lieferantennummer] == string.Empty) {
                            DBCode.Write_Prot(string.Format("ArtikelNr {0} / Lieferant {1} {2} wird übersprungen, da keine GLN für HIS-Lieferant {3} eingetragen ist !", item.ArtikelNr4HIS, item.Lieferantennummer, m_slistLieferanten[item.Lieferantennummer], m_slistOR_LIEF[item.Lieferantennummer]), strORProtokoll, true);
                            bOK = false;
                        }
                    }

                    // Warengruppen-Mapping
                    if (m_slistWarengruppen.ContainsKey(item.Warengruppenummer) == false) {
                        DBCode.Write_Prot(string.Format("ArtikelNr {0} / WG {1} {2} wird übersprungen, da keine passende Valtalia-WG ermittelt werden konnte!", item.ArtikelNr4HIS, item.Warengruppenummer, ""), strORProtokoll, true);
                        bOK = false;
                    } else if (item.Warengruppenummer.Length > m_iLenWarengruppenummer) {
                        DBCode.Write_Prot(string.Format("ArtikelNr {0} / WG {1} {2} wird übersprungen, da die WG-Nr für ein Mapping zu lang ist !", item.ArtikelNr4HIS, item.Warengruppenummer, m_slistWarengruppen[item.Warengruppenummer]), strORProtokoll, true);
                        bOK = false;
                    } else {
                        strWarengruppenNr = GlobaleFunktionen.getMappingWarengruppe(strUebergabeFirma, item.Warengruppenummer, m_slistWarengruppen[item.Warengruppenummer], ref m_OR_WGRP, ref m_slistOR_WGRP, ref m_listOR_WGRP, true);
                        if (strWarengruppenNr == string.Empty) {
                            if (m_slistWarengruppen[item.Warengruppenummer].Trim() != string.Empty) {
                                DBCode.Write_Prot(string.Format("ArtikelNr {0} / WG {1} {2} wird übersprungen, da keine passende HIS-WG ermittelt werden konnte!", item.ArtikelNr4HIS, item.Warengruppenummer, m_slistWarengruppen[item.Warengruppenummer]), strORProtokoll, true);
                            } else {
                                DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da keine passende HIS-WG ermittelt werden konnte (keine WG in Importdatei)!", item.ArtikelNr4HIS), strORProtokoll, true);
                            }
                            bOK = false;
                        }
                    }

                    // Farben-Mapping
                    // Da keine ValtaliaFarbe in Mapping enthalten wird ValtaliaFarbeLieferant/FarbeNr verwendet wobei die FarbNr hier keine Rolle spielt (kann auch wenig schaden dadrin zu belassen)
                    strFarbNr = GlobaleFunktionen.getMappingFarbe(strUebergabeFirma, "", item.FarbeLieferant_Name, ref m_OR_FARB, ref m_slistOR_FARB, ref m_listOR_FARB, true);
                    if (strFarbNr == string.Empty) {
                        if (item.FarbeLieferant_Name.Trim() != string.Empty) {
                            DBCode.Write_Prot(string.Format("ArtikelNr {0} / Farbe {1} {2} wird übersprungen, da keine passende HIS-Farbe ermittelt werden konnte!", item.ArtikelNr4HIS, "", item.FarbeLieferant_Name), strORProtokoll, true);
                        } else {
                            DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da keine passende HIS-Farbe ermittelt werden konnte (keine Farbe in Importdatei)!", item.ArtikelNr4HIS), strORProtokoll, true);
                        }
                        bOK = false;
                    }

                    // Material-Mapping
                    if (m_slistMaterialien.ContainsKey(item.Materialnummer) == false) {
                        DBCode.Write_Prot(string.Format("ArtikelNr {0} / Material {1} {2} wird übersprungen, da kein passendes Valtalia-Material ermittelt werden konnte!", item.ArtikelNr4HIS, item.Materialnummer, ""), strORProtokoll, true);
                        bOK = false;
                    } else if (item.Materialnummer.Length > m_iLenMaterialnummer) {
                        DBCode.Write_Prot(string.Format("ArtikelNr {0} / Material {1} {2} wird übersprungen, da die Materialnummer für ein Mapping zu lang ist !", item.ArtikelNr4HIS, item.Materialnummer, m_slistMaterialien[item.Materialnummer]), strORProtokoll, true);
                        bOK = false;
                    } else {
                        strMaterialNr = GlobaleFunktionen.getMappingMaterial(strUebergabeFirma, item.Materialnummer, m_slistMaterialien[item.Materialnummer], ref m_OR_MAT, ref m_slistOR_MAT, ref m_listOR_MAT, true);
                        if (strMaterialNr == string.Empty) {
                            if (m_slistMaterialien[item.Materialnummer].Trim() != string.Empty) {
                                DBCode.Write_Prot(string.Format("ArtikelNr {0} / Material {1} {2} wird übersprungen, da kein passendes HIS-Material ermittelt werden konnte!", item.ArtikelNr4HIS, item.Materialnummer, m_slistMaterialien[item.Materialnummer]), strORProtokoll, true);
                            } else {
                                DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da kein passendes HIS-Material ermittelt werden konnte (kein Material in Importdatei)!", item.ArtikelNr4HIS), strORProtokoll, true);
                            }
                            bOK = false;
                        }
                    }

                    // Saison-Mapping
                    if (item.Saison == string.Empty || item.SaisonJahr == string.Empty) {
                        if (item.Saison == string.Empty) {
                            DBCode.Write_Prot(string.Format("ArtikelNr {0} / Saison {1} {2} wird übersprungen, da keine Saisonnummer übergeben wurde !", item.ArtikelNr4HIS, item.Saison, item.SaisonJahr), strORProtokoll, true);
                        }
                        if (item.SaisonJahr == string.Empty) {
                            DBCode.Write_Prot(string.Format("ArtikelNr {0} / Saison {1} {2} wird übersprungen, da kein Saisonjahr !", item.ArtikelNr4HIS, item.Saison, item.SaisonJahr), strORProtokoll, true);
                        }
                        bOK = false;
                    } else if (item.Saison.Length > m_iLenSaison) {
                        DBCode.Write_Prot(string.Format("ArtikelNr {0} / Saison {1} {2} wird übersprungen, da die Saisonnummer für ein Mapping zu lang ist !", item.ArtikelNr4HIS, item.Saison, item.SaisonJahr), strORProtokoll, true);
                        bOK = false;
                    } else if (item.SaisonJahr.Length > m_iLenSaisonJahr) {
                        DBCode.Write_Prot(string.Format("ArtikelNr {0} / Saison {1} {2} wird übersprungen, da das Saisonjahr für ein Mapping zu lang ist !", item.ArtikelNr4HIS, item.Saison, item.SaisonJahr), strORProtokoll, true);
                        bOK = false;
                    } else {
                        strSaisonNr = GlobaleFunktionen.getMappingSaison(strUebergabeFirma, item.SaisonJahrNummer, item.SaisonJahrName, ref m_OR_SAIS, ref m_slistOR_SAIS, ref m_listOR_SAIS, true);
                        if (strSaisonNr == string.Empty) {
                            if ((item.SaisonJahrNummer + item.SaisonJahrName).Trim() != string.Empty) {
                                DBCode.Write_Prot(string.Format("ArtikelNr {0} / Saison {1} {2} wird übersprungen, da keine passende HIS-Saison ermittelt werden konnte!", item.ArtikelNr4HIS, item.Saison, item.SaisonJahr), strORProtokoll, true);
                                bOK = false;
                            } else {
                                strSaisonNr = strSaisonNr_unbekannt;
                            }
                        }
                    }



                    if (bOK == false) {
                        continue;
                    }




                    try {
                        // wegen wichtigem EAN zu der Größe: Wenn eine Etikettnummer nicht vergeben ist verzichten
                        bool bEanOK = true;
                        bool bEanOnlyOK = true;
                        bool bMinVKPreis = true;
                        for (i = 0; i < item.AnzahlGroessen; i++) {
                            if (item.GroessenBez[i] == string.Empty) {
                                bEanOK = false;
                                DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da für Größe {1} keine EAN eingetragen ist !", item.ArtikelNr4HIS, item.GroessenBez[i]), strORProtokoll, true);
                                break;
                            } else if (item.Etikettnummer[i] == string.Empty) {
                                bEanOnlyOK = false;
                                DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da für Größe {1} keine EAN eingetragen ist !", item.ArtikelNr4HIS, item.GroessenBez[i]), strORProtokoll, true);
                                break;
                            } else if (item.Etikettnummer[i].Length < m_iAnzSpalten_Lieferant || item.Etikettnummer[i].Length > 13) {
                                bEanOnlyOK = false;
                                DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da für Größe {1} eine EAN mit ungültiger Länge eingetragen ist !", item.ArtikelNr4HIS, item.GroessenBez[i]), strORProtokoll, true);
                                break;
                            } else if (item.VkPreis[i] == "0,00" && item.RedVkPreis[i] == "0,00") {
                                bMinVKPreis = false;
                                DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da für Größe {1} kein Verkaufspreis festgelegt ist !", item.ArtikelNr4HIS, item.GroessenBez[i]), strORProtokoll, true);
                                break;
                            }
                        }
                        if (bEanOK == false || bEanOnlyOK == false || bMinVKPreis == false) {
                            continue;
                        }

                        slistBestand.Clear();
                        slistVKPreis.Clear();
                        slistEKPreis.Clear();
                        slistPreisgruppe.Clear();
                        iVonGrIndex = 0;
                        iBisGrIndex = 0;

                        AI_dorraTorArtikel objShopArtikel = new AI_dorraTorArtikel();
                        objShopArtikel.iAktiv = 1;
                        objShopArtikel.BildNr = "";
                        objShopArtikel.ArtikelNr = item.ArtikelNr4HIS;
                        objShopArtikel.FabrikArtikelNr = item.ModelleNr;
                        objShopArtikel.Fabrikbezeichnung = item.ModelleBezeichnung;
                        objShopArtikel.HerstellerNr = strLieferantNr;
                        objShopArtikel.HerstellerGLN = m_slistOR_LIEF_GLN[item.Lieferantennummer];
                        objShopArtikel.EASWarengruppenNr = strWarengruppenNr;
                        objShopArtikel.EASFarbeNr = strFarbNr;
                        objShopArtikel.HisFarbTextErweitert = item.FarbeLieferant;
                        objShopArtikel.EASMaterial = strMaterialNr;
                        objShopArtikel.HisMaterialTextErweitert = m_slistMaterialien[item.Materialnummer];
                        objShopArtikel.STDSaison = strSaisonNr;
                        objShopArtikel.Mehrwertsteuersatz = item.MwStSatz;


                        // ggf. GroessenGang-Korrektur durchführen
                        string[] astrListeGroessen;
                        foreach (int iGrTagNo in m_slistGroessengangSortPruefung.Keys) {
                            if (m_slistGroessengangSortPruefung[iGrTagNo] == null || m_slistGroessengangSortPruefung[iGrTagNo].Length == 0) {
                                continue;
                            }
                            astrListeGroessen = m_slistGroessengangSortPruefung[iGrTagNo];
                            bool bSort = true;
                            for (i = 0; i < item.AnzahlGroessen; i++) {
                                if (astrListeGroessen.Contains(item.GroessenBez[i]) == false) {
                                    bSort = false;
                                    break;
                                }
                            }
                            if (bSort == false) {
                                continue;
                            }

                            // Größen ggf. neu sortieren
                            int[] iSortierung = new int[item.AnzahlGroessen];
                            i = 0;
                            foreach (string strGr in astrListeGroessen) {
                                int iIndex = Array.IndexOf(item.GroessenBez, strGr);
                                while (iIndex > -1) {
                                    iSortierung[iIndex] = i++;
                                    if (iIndex + 1 < AI_ValtaliaShopArtikel.AnzGroessenMax) {
                                        iIndex = Array.IndexOf(item.GroessenBez, strGr, iIndex + 1);
                                    } else {
                                        iIndex = -1;
                                    }
                                }
                            }
                            string[] astrGroesseSortiert = new string[item.AnzahlGroessen];
                            int[] iWerteSortiert = new int[item.AnzahlGroessen];
                            for (i = 0; i < item.AnzahlGroessen; i++) { astrGroesseSortiert[i] = item.GroessenBez[i]; }
                            for (i = 0; i < item.AnzahlGroessen; i++) { item.GroessenBez[iSortierung[i]] = astrGroesseSortiert[i]; }
                            for (i = 0; i < item.AnzahlGroessen; i++) { astrGroesseSortiert[i] = item.Etikettnummer[i]; }
                            for (i = 0; i < item.AnzahlGroessen; i++) { item.Etikettnummer[iSortierung[i]] = astrGroesseSortiert[i]; }
                            for (i = 0; i < item.AnzahlGroessen; i++) { astrGroesseSortiert[i] = item.EkPreis[i]; }
                            for (i = 0; i < item.AnzahlGroessen; i++) { item.EkPreis[iSortierung[i]] = astrGroesseSortiert[i]; }
                            for (i = 0; i < item.AnzahlGroessen; i++) { astrGroesseSortiert[i] = item.VkPreis[i]; }
                            for (i = 0; i < item.AnzahlGroessen; i++) { item.VkPreis[iSortierung[i]] = astrGroesseSortiert[i]; }
                            for (i = 0; i < item.AnzahlGroessen; i++) { astrGroesseSortiert[i] = item.RedVkPreis[i]; }
                            for (i = 0; i < item.AnzahlGroessen; i++) { item.RedVkPreis[iSortierung[i]] = astrGroesseSortiert[i]; }
                            foreach (string strFil in item.ListeMenge.Keys) {
                                for (i = 0; i < item.AnzahlGroessen; i++) { iWerteSortiert[i] = item.ListeMenge[strFil][i]; }
                                for (i = 0; i < item.AnzahlGroessen; i++) { item.ListeMenge[strFil][iSortierung[i]] = iWerteSortiert[i]; }
                            }
                            break;
                        }


                        for (i = 0; i < item.AnzahlGroessen; i++) {
                            iGrIndex = i + 1;
                            if (iVonGrIndex == 0 || iGrIndex < iVonGrIndex) { iVonGrIndex = (uint)iGrIndex; }
                            if (iBisGrIndex == 0 || iGrIndex > iBisGrIndex) { iBisGrIndex = (uint)iGrIndex; }
                            if (slistVKPreis.ContainsKey(iGrIndex) == false) {
                                slistVKPreis.Add(iGrIndex, new AI_dorraTorArtikelVKPreis());
                                slistVKPreis[iGrIndex].GrIndex = iGrIndex.ToString();
                                slistVKPreis[iGrIndex].Groesse = item.GroessenBez[i];
                                slistVKPreis[iGrIndex].EAN = item.Etikettnummer[i];
                                slistVKPreis[iGrIndex].Waehrung = "EUR";
                                slistVKPreis[iGrIndex].VK1 = item.RedVkPreis[i] != "0,00" ? item.RedVkPreis[i] : item.VkPreis[i];
                                slistVKPreis[iGrIndex].VK2 = "0,00";
                                slistVKPreis[iGrIndex].VK3 = "0,00";
                                slistVKPreis[iGrIndex].VKPreis = slistVKPreis[iGrIndex].VK1;
                            }

                            if (slistEKPreis.ContainsKey(iGrIndex) == false) {
                                slistEKPreis.Add(iGrIndex, "0,00");
                            }

                            foreach (KeyValuePair<string, int[]> kvp in item.ListeMenge) {
                                if (slistBestand.ContainsKey(kvp.Key) == false) {
                                    slistBestand.Add(kvp.Key, new List<AI_dorraTorArtikelBestand>());
                                }
                                AI_dorraTorArtikelBestand objEOrBest = new AI_dorraTorArtikelBestand();
                                objEOrBest.GrIndex = iGrIndex.ToString();
                                objEOrBest.GrTxt = item.GroessenBez[i];
                                objEOrBest.EAN = item.Etikettnummer[i];
                                objEOrBest.Menge = Convert.ToUInt16(Math.Max(kvp.Value[i], 0));
                                slistBestand[kvp.Key].Add(objEOrBest);
                            }
                        }

                        objShopArtikel.BestaendeFilialen = new AI_dorraTorArtikelBestaendeFilialen();
                        objShopArtikel.BestaendeFilialen.BestandFiliale = new AI_dorraTorArtikelBestandFiliale[slistBestand.Count];
                        i = 0;
                        foreach (KeyValuePair<string, List<AI_dorraTorArtikelBestand>> kvp in slistBestand) {
                            objShopArtikel.BestaendeFilialen.BestandFiliale[i] = new AI_dorraTorArtikelBestandFiliale();
                            objShopArtikel.BestaendeFilialen.BestandFiliale[i].Filiale = kvp.Key;
                            objShopArtikel.BestaendeFilialen.BestandFiliale[i].Bestand = kvp.Value.ToArray();
                            i++;
                        }
                        objShopArtikel.VKPreise = new AI_dorraTorArtikelVKPreise();
                        objShopArtikel.VKPreise.VKPreis = slistVKPreis.Values.ToArray();

                        // VK-Werte bestimmen
                        iGrIndex_prev = 0;
                        foreach (KeyValuePair<int, AI_dorraTorArtikelVKPreis> kvp in slistVKPreis) {
                            if (iGrIndex_prev == 0 || (kvp.Value.VKPreis != slistPreisgruppe[iGrIndex_prev].VKPreis || kvp.Value.VK1 != slistPreisgruppe[iGrIndex_prev].VK1 || kvp.Value.VK2 != slistPreisgruppe[iGrIndex_prev].VK2)) {
                                iGrIndex = kvp.Key;
                                if (iGrIndex_prev > 0) {
                                    slistPreisgruppe[iGrIndex_prev].BisGrIndex = string.Format("{0:D02}", iGrIndex - 1);
                                }
                                iGrIndex_prev++;

                                slistPreisgruppe.Add(iGrIndex_prev, new AI_dorraTorArtikelPreisgruppe());
                                slistPreisgruppe[iGrIndex_prev].GruppenNr = string.Format("{0:D02}", iGrIndex_prev);
                                slistPreisgruppe[iGrIndex_prev].VonGrIndex = string.Format("{0:D02}", iGrIndex);
                                slistPreisgruppe[iGrIndex_prev].BisGrIndex = string.Format("{0:D02}", iBisGrIndex);
                                slistPreisgruppe[iGrIndex_prev].VonGroesse = "";
                                slistPreisgruppe[iGrIndex_prev].BisGroesse = "";
                                slistPreisgruppe[iGrIndex_prev].Waehrung = "EUR";
                                slistPreisgruppe[iGrIndex_prev].EKBrutto = slistEKPreis[kvp.Key];
                                slistPreisgruppe[iGrIndex_prev].VKPreis = kvp.Value.VK1;
                                slistPreisgruppe[iGrIndex_prev].VK1 = kvp.Value.VK1;
                                slistPreisgruppe[iGrIndex_prev].VK2 = kvp.Value.VK2;
                                slistPreisgruppe[iGrIndex_prev].VK3 = kvp.Value.VK3;
                            }
                        }
                        objShopArtikel.Preisgruppen = new AI_dorraTorArtikelPreisgruppen();
                        objShopArtikel.Preisgruppen.Preisgruppe = slistPreisgruppe.Values.ToArray();

                        listeArtikel.Add(objShopArtikel);
                    } catch (Exception e) {
                        DBCode.Write_Prot(string.Format("ArtikelNr {0}: Fehler bei Verarbeitung: {1}", item.ArtikelNr4HIS, e.ToString()), strORProtokoll, true);
                    }
                }

                if (listeArtikel.Count > 0) {
                    orData = new AI_dorraTorDataExport();
                    orData.Artikeldaten = new AI_dorraTorArtikeldaten();
                    orData.Artikeldaten.Artikel = listeArtikel.ToArray();
                    orData.GeloeschteArtikel = new AI_dorraTorGeloeschteArtikel();
                    orData.GeloeschteArtikel.Artikel = listeArtikelLoeschen.ToArray();

                    orData.dorraTor = string.Format("0100");
                    orData.Datum = "";
                    orData.Zeit = "";
                    orData.Update = bUpdate == true ? "1" : "0";
                    orData.ShopDaten = new AI_dorraTorDaten();
                    orData.ShopDaten.OR_Firma = strUebergabeFirma;
                }
            } catch (Exception e) {
                DBCode.Write_Prot(string.Format("ArtikelNr {0}: Fehler bei Verarbeitung: {1}", "", e.ToString()), strORProtokoll, true);
            } finally {
                closeDateien();
            }

            return 0;
        }

        private string ersetzeSonderzeichen(string strText) {
            return strText.Replace("Ã¤", "ä").Replace("Ã¶", "ö").Replace("Ã¼", "ü").Replace("Ã©", "é").Replace("Ãº", "U").Replace("ÃŸ", "ß").Replace("ÃŸ", "ß").Replace("Ã", "");
        }
    }
}
