/*
 * Holds the back-office tool's settings in memory and moves them to and from an INI file through
 * MiroRoNET.GetIni and SetIni. A non-empty branch number given to the constructor selects branch
 * mode, where only that branch's three MDE import folders are read and written. An empty one
 * selects central mode, which handles the server import and export paths, the AutoModus values and
 * one set of MDE folders per branch. In central mode the per-branch sets live in a dictionary that
 * leseINI builds from AI_Filiale.getObjList(), so the per-branch methods and the branch part of
 * schreibeINI see entries only after leseINI has run on an existing file. Properties only hold
 * values; nothing reaches the file until a write method is called.
 */
using System;
using System.Collections.Generic;
using MiroRo;
using MiroRo.Basisdaten;

namespace MiroRo.BackOffice
{

    public class HISBackOfficeToolSettings
    {

        #region Private Variables

        /// <summary>
        /// An empty path makes leseINI, schreibeINI and schreibeINI_MischEKDatum do nothing.
        /// </summary>
        private string m_strIniDatei;

        /// <summary>
        /// One branch's MDE import folder plus the OK and Fehler folders that go with it, kept in
        /// the INI section "Filiale" followed by the branch number.
        /// </summary>
        private class FilialenSettings
        {
            public string m_strFiliale;
            public string m_strFiliale_PfadImportMDE;
            public string m_strFiliale_PfadImportMDEOK;
            public string m_strFiliale_PfadImportMDEFehler;
        }
        /// <summary>
        /// Keyed by the number from getNummer. Only leseINI in central mode fills it, and it
        /// replaces the whole dictionary on each call.
        /// </summary>
        private Dictionary<String, FilialenSettings> dictFilialenSettings = new Dictionary<String, FilialenSettings>();

        /// <summary>
        /// Each of these 30-day values holds until leseINI reads the file, and leseINI also passes
        /// 30 as the default to GetIni.
        /// </summary>
        private Int32 m_iLoeschTageGebuchteVerkaeufe = 30;
        private Int32 m_iLoeschTageGebuchteWareneingaenge = 30;
        private Int32 m_iLoeschTageGebuchteWarenverschiebungen = 30;
        /// <summary>
        /// Read by leseINI in both modes but written only by schreibeINI_MischEKDatum.
        /// </summary>
        private string m_strMischEKDatum = string.Empty;

        /// <summary>
        /// 99 is both the field default and the default passed to GetIni for Benutzer.
        /// </summary>
        private int m_iAutoModus_Benutzer = 99;
        private string m_strAutoModus_Datei = "";

        private string m_strServer_PfadImportKasse = "";
        private string m_strServer_PfadImportKasseOK = "";
        private string m_strServer_PfadImportKasseFehler = "";
        private string m_strServer_PfadImportVERKTEMP = "";
        private string m_strServer_PfadImportVERKTEMP_OK = "";
        private string m_strServer_PfadImportVERKTEMP_Fehler = "";
        private string m_strServer_PfadImportMDE = "";
        private string m_strServer_PfadImportMDEOK = "";
        private string m_strServer_PfadImportMDEFehler = "";

        private string m_strServer_PfadExportKasseDelta = "";
        private string m_strServer_PfadExportKasseComplete = "";

        private string m_strServer_DateiExportSAPDispo = "";
        private string m_strServer_DateiExportSAPWE = "";

        /// <summary>
        /// Branch number for branch mode; an empty value selects central mode.
        /// </summary>
        private string m_strFiliale = "";
        /// <summary>
        /// Folders of the single branch in branch mode; in central mode the dictionary holds
        /// per-branch values instead.
        /// </summary>
        private string m_strFiliale_PfadImportMDE = "";
        private string m_strFiliale_PfadImportMDEOK = "";
        private string m_strFiliale_PfadImportMDEFehler = "";

        #endregion


        #region Constructor

        /// <summary>
        /// Stores path and branch only; no file access happens until a read or write method runs.
        /// </summary>
        public HISBackOfficeToolSettings(string IniDatei, string Filiale)
        {
            m_strIniDatei = IniDatei;
            m_strFiliale = Filiale;
        }

        #endregion


        /// <summary>
        /// Plain wrappers around the fields; setting a value changes only memory.
        /// </summary>
        public Int32 LoeschTageGebuchteVerkaeufe { get { return m_iLoeschTageGebuchteVerkaeufe; } set { m_iLoeschTageGebuchteVerkaeufe = value; } }
        public Int32 LoeschTageGebuchteWareneingaenge { get { return m_iLoeschTageGebuchteWareneingaenge; } set { m_iLoeschTageGebuchteWareneingaenge = value; } }
        public Int32 LoeschTageGebuchteWarenverschiebungen { get { return m_iLoeschTageGebuchteWarenverschiebungen; } set { m_iLoeschTageGebuchteWarenverschiebungen = value; } }
        public string MischEKDatum { get { return m_strMischEKDatum; } set { m_strMischEKDatum = value; } }
        
        public int AutoModus_Benutzer { get { return m_iAutoModus_Benutzer; } set { m_iAutoModus_Benutzer = value; } }
        public string AutoModus_Datei { get { return m_strAutoModus_Datei; } set { m_strAutoModus_Datei = value; } }

        public string Server_PfadImportKasse { get { return m_strServer_PfadImportKasse; } set { m_strServer_PfadImportKasse = value; } }
        public string Server_PfadImportKasseOK { get { return m_strServer_PfadImportKasseOK; } set { m_strServer_PfadImportKasseOK = value; } }
        public string Server_PfadImportKasseFehler { get { return m_strServer_PfadImportKasseFehler; } set { m_strServer_PfadImportKasseFehler = value; } }
        public string Server_PfadImportVERKTEMP { get { return m_strServer_PfadImportVERKTEMP; } set { m_strServer_PfadImportVERKTEMP = value; } }
        public string Server_PfadImportVERKTEMP_OK { get { return m_strServer_PfadImportVERKTEMP_OK; } set { m_strServer_PfadImportVERKTEMP_OK = value; } }
        public string Server_PfadImportVERKTEMP_Fehler { get { return m_strServer_PfadImportVERKTEMP_Fehler; } set { m_strServer_PfadImportVERKTEMP_Fehler = value; } }
        public string Server_PfadImportMDE { get { return m_strServer_PfadImportMDE; } set { m_strServer_PfadImportMDE = value; } }
        public string Server_PfadImportMDEOK { get { return m_strServer_PfadImportMDEOK; } set { m_strServer_PfadImportMDEOK = value; } }
        public string Server_PfadImportMDEFehler { get { return m_strServer_PfadImportMDEFehler; } set { m_strServer_PfadImportMDEFehler = value; } }

        public string Server_PfadExportKasseDelta { get { return m_strServer_PfadExportKasseDelta; } set { m_strServer_PfadExportKasseDelta = value; } }
        public string Server_PfadExportKasseComplete { get { return m_strServer_PfadExportKasseComplete; } set { m_strServer_PfadExportKasseComplete = value; } }

        public string Server_DateiExportSAPDispo { get { return m_strServer_DateiExportSAPDispo; } set { m_strServer_DateiExportSAPDispo = value; } }
        public string Server_DateiExportSAPWE { get { return m_strServer_DateiExportSAPWE; } set { m_strServer_DateiExportSAPWE = value; } }
      

        /// <summary>
        /// Returns an empty string for a branch not in the dictionary, which looks the same as a
        /// branch whose key is blank in the INI.
        /// </summary>
        public string getFiliale_PfadImportMDE(string strFiliale)
        {
            if (dictFilialenSettings.ContainsKey(strFiliale))
            {
                return dictFilialenSettings[strFiliale].m_strFiliale_PfadImportMDE;
            }
            return "";
        }
        /// <summary>
        /// Changes only branches already loaded by leseINI and returns false otherwise, so a new
        /// branch cannot be added here. The value reaches the file with the next schreibeINI in
        /// central mode.
        /// </summary>
        public bool setFiliale_PfadImportMDE(string strFiliale, string strFiliale_PfadImportMDE)
        {
            if (dictFilialenSettings.ContainsKey(strFiliale))
            {
                dictFilialenSettings[strFiliale].m_strFiliale_PfadImportMDE = strFiliale_PfadImportMDE;
                return true;
            }
            return false;
        }

        public string getFiliale_PfadImportMDEOK(string strFiliale)
        {
            if (dictFilialenSettings.ContainsKey(strFiliale))
            {
                return dictFilialenSettings[strFiliale].m_strFiliale_PfadImportMDEOK;
            }
            return "";
        }
        public bool setFiliale_PfadImportMDEOK(string strFiliale, string strFiliale_PfadImportMDEOK)
        {
            if (dictFilialenSettings.ContainsKey(strFiliale))
            {
                dictFilialenSettings[strFiliale].m_strFiliale_PfadImportMDEOK = strFiliale_PfadImportMDEOK;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Same lookup pattern, for the Fehler folder.
        /// </summary>
        public string getFiliale_PfadImportMDEFehler(string strFiliale)
        {
            if (dictFilialenSettings.ContainsKey(strFiliale))
            {
                return dictFilialenSettings[strFiliale].m_strFiliale_PfadImportMDEFehler;
            }
            return "";
        }
        public bool setFiliale_PfadImportMDEFehler(string strFiliale, string strFiliale_PfadImportMDEFehler)
        {
            if (dictFilialenSettings.ContainsKey(strFiliale))
            {
                dictFilialenSettings[strFiliale].m_strFiliale_PfadImportMDEFehler = strFiliale_PfadImportMDEFehler;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Trims before testing, so a branch number of blanks counts as central mode here. leseINI
        /// and schreibeINI compare without trimming and take such a value as branch mode.
        /// </summary>
        public bool Filialmodus()
        {
            return (m_strFiliale != null && m_strFiliale.Trim() != string.Empty);
        }
        public string Filiale { get { return m_strFiliale; } set { m_strFiliale = value; } }

        /// <summary>
        /// Unlike the per-branch methods above, these hold the folders of the one branch used in
        /// branch mode.
        /// </summary>
        public string Filiale_PfadImportMDE { get { return m_strFiliale_PfadImportMDE; } set { m_strFiliale_PfadImportMDE = value; } }
        public string Filiale_PfadImportMDEOK { get { return m_strFiliale_PfadImportMDEOK;  } set  { m_strFiliale_PfadImportMDEOK = value; } } 
        public string Filiale_PfadImportMDEFehler { get { return m_strFiliale_PfadImportMDEFehler; } set { m_strFiliale_PfadImportMDEFehler = value; } }


        /// <summary>
        /// Does nothing when the path is empty or the file is missing, leaving every value as it
        /// was. The Allgemein keys are read in both modes. The mode then decides whether the own
        /// branch's section is read, or the server sections plus all branch sections.
        /// </summary>
        public void leseINI()
        {
            if (m_strIniDatei != string.Empty && System.IO.File.Exists(m_strIniDatei))
            {
                // Allgemein
                m_iLoeschTageGebuchteVerkaeufe = MiroRoNET.GetIni("Allgemein", "LoeschTageGebuchteVerkaeufe", 30, m_strIniDatei);
                m_iLoeschTageGebuchteWareneingaenge = MiroRoNET.GetIni("Allgemein", "LoeschTageGebuchteWareneingaenge", 30, m_strIniDatei);
                m_iLoeschTageGebuchteWarenverschiebungen = MiroRoNET.GetIni("Allgemein", "LoeschTageGebuchteWarenverschiebungen", 30, m_strIniDatei);
                m_strMischEKDatum = MiroRoNET.GetIni("Allgemein", "MischEKDatum", "", m_strIniDatei);
                
                // The section name is "Filiale" followed by the stored number exactly as given, so
                // Filiale "005" reads section Filiale005 and "5" would read Filiale5.
                if (m_strFiliale != string.Empty)
                {
                    // Filialeinstellungen (Filialmodus)

                    // Import von MDE
                    m_strFiliale_PfadImportMDE = MiroRoNET.GetIni("Filiale" + m_strFiliale, "PfadImportMDE", "", m_strIniDatei);
                    m_strFiliale_PfadImportMDEOK = MiroRoNET.GetIni("Filiale" + m_strFiliale, "PfadImportMDEOK", "", m_strIniDatei);
                    m_strFiliale_PfadImportMDEFehler = MiroRoNET.GetIni("Filiale" + m_strFiliale, "PfadImportMDEFehler", "", m_strIniDatei);
                }
                else
                {
                    // Serversettings (Zentralmodus)

                    // AutoModus
                    m_iAutoModus_Benutzer = MiroRoNET.GetIni("AutoModus", "Benutzer", 99, m_strIniDatei);
                    m_strAutoModus_Datei = MiroRoNET.GetIni("AutoModus", "Datei", "", m_strIniDatei);

                    // Server
                    // Import von Kasse
                    m_strServer_PfadImportKasse = MiroRoNET.GetIni("Server", "PfadImportKasse", "", m_strIniDatei);
                    m_strServer_PfadImportKasseOK = MiroRoNET.GetIni("Server", "PfadImportKasseOK", "", m_strIniDatei);
                    m_strServer_PfadImportKasseFehler = MiroRoNET.GetIni("Server", "PfadImportKasseFehler", "", m_strIniDatei);
                    // Import von VERKTEMP.txt
                    m_strServer_PfadImportVERKTEMP = MiroRoNET.GetIni("Server", "PfadImportVERKTEMP", "", m_strIniDatei);
                    m_strServer_PfadImportVERKTEMP_OK = MiroRoNET.GetIni("Server", "PfadImportVERKTEMP_OK", "", m_strIniDatei);
                    m_strServer_PfadImportVERKTEMP_Fehler = MiroRoNET.GetIni("Server", "PfadImportVERKTEMP_Fehler", "", m_strIniDatei);
                    // Import von MDE
                    m_strServer_PfadImportMDE = MiroRoNET.GetIni("Server", "PfadImportMDE", "", m_strIniDatei);
                    m_strServer_PfadImportMDEOK = MiroRoNET.GetIni("Server", "PfadImportMDEOK", "", m_strIniDatei);
                    m_strServer_PfadImportMDEFehler = MiroRoNET.GetIni("Server", "PfadImportMDEFehler", "", m_strIniDatei);

                    // Export für Kasse
                    m_strServer_PfadExportKasseDelta = MiroRoNET.GetIni("Server", "PfadExportKasseDelta", "", m_strIniDatei);
                    m_strServer_PfadExportKasseComplete = MiroRoNET.GetIni("Server", "PfadExportKasseComplete", "", m_strIniDatei);

                    // Export für SAP
                    m_strServer_DateiExportSAPDispo = MiroRoNET.GetIni("Server", "DateiExportSAPDispo", "", m_strIniDatei);
                    m_strServer_DateiExportSAPWE = MiroRoNET.GetIni("Server", "DateiExportSAPWE", "", m_strIniDatei);


                    // Filialeinstellungen
                    dictFilialenSettings = new Dictionary<string, FilialenSettings>();
                    // Each listed branch gets an entry even when its section is absent, then
                    // holding three empty strings. Dictionary.Add throws ArgumentException if the
                    // list yields the same number twice.
                    foreach (AI_Filiale filiale in AI_Filiale.getObjList())
                    {
                        String strFilNr = filiale.getNummer();

                        FilialenSettings settings = new FilialenSettings();
                        settings.m_strFiliale = strFilNr;
                        settings.m_strFiliale_PfadImportMDE = MiroRoNET.GetIni("Filiale" + strFilNr, "PfadImportMDE", "", m_strIniDatei);
                        settings.m_strFiliale_PfadImportMDEOK = MiroRoNET.GetIni("Filiale" + strFilNr, "PfadImportMDEOK", "", m_strIniDatei);
                        settings.m_strFiliale_PfadImportMDEFehler = MiroRoNET.GetIni("Filiale" + strFilNr, "PfadImportMDEFehler", "", m_strIniDatei);

                        dictFilialenSettings.Add(strFilNr, settings);
                    }
                }
            }
        }


        /// <summary>
        /// Writes the values of the current mode, first creating an empty file if none exists. In
        /// branch mode only the own branch's three folders are written; the Allgemein values are
        /// not.
        /// </summary>
        public void schreibeINI()
        {
            if (m_strIniDatei != string.Empty)
            {
                // Datei anlegen falls nicht vorhanden
                if (!System.IO.File.Exists(m_strIniDatei))
                {
                    // Close releases the FileStream that File.Create returns, so the new file is
                    // not held open while SetIni writes to it.
                    System.IO.File.Create(m_strIniDatei).Close();
                }

                if (m_strFiliale != string.Empty)
                {
                    // Filialeinstellungen (Filialmodus)

                    // Import von MDE
                    MiroRoNET.SetIni(m_strFiliale_PfadImportMDE, "Filiale" + m_strFiliale, "PfadImportMDE", m_strIniDatei);
                    MiroRoNET.SetIni(m_strFiliale_PfadImportMDEOK, "Filiale" + m_strFiliale, "PfadImportMDEOK", m_strIniDatei);
                    MiroRoNET.SetIni(m_strFiliale_PfadImportMDEFehler, "Filiale" + m_strFiliale, "PfadImportMDEFehler", m_strIniDatei);
                }
                else
                {
                    // Serversettings (Zentralmodus)

                    // AutoModus
                    MiroRoNET.SetIni(m_iAutoModus_Benutzer, "AutoModus", "Benutzer", m_strIniDatei);
                    MiroRoNET.SetIni(m_strAutoModus_Datei, "AutoModus", "Datei", m_strIniDatei);

                    // Server
                    // Import von Kasse
                    MiroRoNET.SetIni(m_strServer_PfadImportKasse, "Server", "PfadImportKasse", m_strIniDatei);
                    MiroRoNET.SetIni(m_strServer_PfadImportKasseOK, "Server", "PfadImportKasseOK", m_strIniDatei);
                    MiroRoNET.SetIni(m_strServer_PfadImportKasseFehler, "Server", "PfadImportKasseFehler", m_strIniDatei);
                    // Import von VERKTEMP.txt
                    MiroRoNET.SetIni(m_strServer_PfadImportVERKTEMP, "Server", "PfadImportVERKTEMP", m_strIniDatei);
                    MiroRoNET.SetIni(m_strServer_PfadImportVERKTEMP_OK, "Server", "PfadImportVERKTEMP_OK", m_strIniDatei);
                    MiroRoNET.SetIni(m_strServer_PfadImportVERKTEMP_Fehler, "Server", "PfadImportVERKTEMP_Fehler", m_strIniDatei);
                    // Import von MDE
                    MiroRoNET.SetIni(m_strServer_PfadImportMDE, "Server", "PfadImportMDE", m_strIniDatei);
                    MiroRoNET.SetIni(m_strServer_PfadImportMDEOK, "Server", "PfadImportMDEOK", m_strIniDatei);
                    MiroRoNET.SetIni(m_strServer_PfadImportMDEFehler, "Server", "PfadImportMDEFehler", m_strIniDatei);

                    // Export für Kasse
                    MiroRoNET.SetIni(m_strServer_PfadExportKasseDelta, "Server", "PfadExportKasseDelta", m_strIniDatei);
                    MiroRoNET.SetIni(m_strServer_PfadExportKasseComplete, "Server", "PfadExportKasseComplete", m_strIniDatei);

                    // Export für SAP
                    MiroRoNET.SetIni(m_strServer_DateiExportSAPDispo, "Server", "DateiExportSAPDispo", m_strIniDatei);
                    MiroRoNET.SetIni(m_strServer_DateiExportSAPWE, "Server", "DateiExportSAPWE", m_strIniDatei);


                    // Allgemein
                    MiroRoNET.SetIni(m_iLoeschTageGebuchteVerkaeufe, "Allgemein", "LoeschTageGebuchteVerkaeufe", m_strIniDatei);
                    // The day counts are written only in central mode, although leseINI reads them
                    // in both modes.
                    MiroRoNET.SetIni(m_iLoeschTageGebuchteWareneingaenge, "Allgemein", "LoeschTageGebuchteWareneingaenge", m_strIniDatei);
                    MiroRoNET.SetIni(m_iLoeschTageGebuchteWarenverschiebungen, "Allgemein", "LoeschTageGebuchteWarenverschiebungen", m_strIniDatei);

                    // Filialeinstellungen
                    foreach (string strFilNr in dictFilialenSettings.Keys)
                    {
                        // Only branches loaded by the last leseINI are written, so without that
                        // call no branch sections are written. Sections for other branches already
                        // in the file are left as they are.
                        MiroRoNET.SetIni(dictFilialenSettings[strFilNr].m_strFiliale_PfadImportMDE, "Filiale" + strFilNr, "PfadImportMDE", m_strIniDatei);
                        MiroRoNET.SetIni(dictFilialenSettings[strFilNr].m_strFiliale_PfadImportMDEOK, "Filiale" + strFilNr, "PfadImportMDEOK", m_strIniDatei);
                        MiroRoNET.SetIni(dictFilialenSettings[strFilNr].m_strFiliale_PfadImportMDEFehler, "Filiale" + strFilNr, "PfadImportMDEFehler", m_strIniDatei);
                    }
                }
            }
        }
        /// <summary>
        /// Writes MischEKDatum alone, under Allgemein, in either mode, creating the file first as
        /// schreibeINI does.
        /// </summary>
        public void schreibeINI_MischEKDatum()
        {
            if (m_strIniDatei != string.Empty)
            {
                // Datei anlegen falls nicht vorhanden
                if (!System.IO.File.Exists(m_strIniDatei))
                {
                    System.IO.File.Create(m_strIniDatei).Close();
                }

                // Allgemein
                MiroRoNET.SetIni(m_strMischEKDatum, "Allgemein", "MischEKDatum", m_strIniDatei);
            }
        }
    }
}
