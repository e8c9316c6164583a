/*
 * Loads and saves the import configuration in an INI file. The file holds the HIS attribute used
 * for the article ID, how columns are mapped to attributes, the character set, and a numbered list
 * of attribute mappings. The constructor reads everything at once, and the properties change the
 * values only in memory; nothing reaches the file until schreibeIni writes the whole state back.
 * The article ID column is found by scanning the attribute list for the HIS attribute
 * "HISARTIKELID".
 */
using System;
using System.Collections.Generic;

namespace MiroRo.ArtikelAttributeImport
{
    /// <summary>
    /// Objekt zur INI-Datei-Verwaltung zur Konfiguration des Imports.
    /// </summary>
    public class AI_ArtikelAttributeImport_Settings
    {
        /// <summary>
        /// Festlegung, nach welcher Methode die Spalten/Attribut-Zuordnung gemappt wird.
        /// </summary>
        public enum ESpaltenmappingModus
        {
            /// <summary>
            /// Stored in the INI as an int; by default enum numbering SPALTENNAME is 0 and
            /// SPALTENNAME_UND_NUMMER is 1.
            /// </summary>
            SPALTENNAME, SPALTENNAME_UND_NUMMER
        }

        /// <summary>
        /// The path is kept even when the file does not exist yet, so schreibeIni can later create
        /// the file at this path.
        /// </summary>
        private string m_strIniDatei = "";
        private string m_strHISAttribut_ArtikelID = "HISIARTNR";
        private ESpaltenmappingModus m_iSpaltenmappingModus = ESpaltenmappingModus.SPALTENNAME_UND_NUMMER;
        private string m_strZeichensatz = "";
        private List<AI_ArtikelAttributeImport_Attribut> m_listAttribute = new List<AI_ArtikelAttributeImport_Attribut>();


        public AI_ArtikelAttributeImport_Settings(string strIniDatei)
        {
            m_strIniDatei = strIniDatei;
            // With an empty path or a missing file, every field keeps its initializer and the
            // attribute list stays empty.
            if (m_strIniDatei == string.Empty || !System.IO.File.Exists(m_strIniDatei))
            {
                return;
            }
            m_strHISAttribut_ArtikelID = MiroRoNET.GetIni("Allgemein", "HISAttribut_ArtikelID", m_strHISAttribut_ArtikelID, m_strIniDatei);
            // Read as an int and cast to the enum; a number other than 0 or 1 is not rejected and
            // becomes an enum value that has no name.
            m_iSpaltenmappingModus = (ESpaltenmappingModus)MiroRoNET.GetIni("Allgemein", "SpaltenmappingModus", (int)m_iSpaltenmappingModus, m_strIniDatei);
            m_strZeichensatz = MiroRoNET.GetIni("Allgemein", "Zeichensatz", m_strZeichensatz, m_strIniDatei);

            // Anzahl decides how many Attribut sections are read; with 0, no section is read.
            int iAnzahl = MiroRoNET.GetIni("Allgemein", "Anzahl", 0, m_strIniDatei);
            for (int i = 1; i <= iAnzahl; i++)
            {
                // D03 pads the index to three digits, so i = 7 reads section "Attribut007" and i =
                // 12 reads section "Attribut012".
                string strSektion = string.Format("Attribut{0:D03}", i);
                // Each read passes the value of a fresh attribute as its default: "" for the
                // names, 0 for SpalteNr, replace on and delete off.
                AI_ArtikelAttributeImport_Attribut oAttribut = new AI_ArtikelAttributeImport_Attribut();
                oAttribut.HISAttribut = MiroRoNET.GetIni(strSektion, "HISAttribut", oAttribut.HISAttribut, m_strIniDatei);
                oAttribut.SpalteNr = MiroRoNET.GetIni(strSektion, "SpalteNr", oAttribut.SpalteNr, m_strIniDatei);
                oAttribut.SpalteName = MiroRoNET.GetIni(strSektion, "SpalteName", oAttribut.SpalteName, m_strIniDatei);
                // The flags are stored as 1 or 0, and any number other than 1 is read as false.
                oAttribut.Ersetzen = MiroRoNET.GetIni(strSektion, "Ersetzen", oAttribut.Ersetzen ? 1 : 0, m_strIniDatei) == 1;
                oAttribut.Loeschen = MiroRoNET.GetIni(strSektion, "Loeschen", oAttribut.Loeschen ? 1 : 0, m_strIniDatei) == 1;
                m_listAttribute.Add(oAttribut);
            }
        }

        public string HISAttribut_ArtikelID
        {
            get
            {
                return m_strHISAttribut_ArtikelID;
            }
            set
            {
                m_strHISAttribut_ArtikelID = value;
            }
        }

        public ESpaltenmappingModus SpaltenmappingModus
        {
            get
            {
                return m_iSpaltenmappingModus;
            }
            set
            {
                m_iSpaltenmappingModus = value;
            }
        }

        public string Zeichensatz
        {
            get
            {
                return m_strZeichensatz;
            }
            set
            {
                m_strZeichensatz = value;
            }
        }

        public List<AI_ArtikelAttributeImport_Attribut> Attribute
        {
            get
            {
                return m_listAttribute;
            }
            set
            {
                m_listAttribute = value;
            }
        }


        //-------------------------------------------------------------------
        public void schreibeIni()
        {
            // Without a path, nothing is written.
            if (m_strIniDatei == string.Empty)
            {
                return;
            }
            if (System.IO.File.Exists(m_strIniDatei))
            {
                // A failed delete is swallowed, and writing goes on into the existing file.
                try
                {
                    System.IO.File.Delete(m_strIniDatei);
                }
                catch
                {
                }
            }

            MiroRoNET.SetIni(m_strHISAttribut_ArtikelID, "Allgemein", "HISAttribut_ArtikelID", m_strIniDatei);
            MiroRoNET.SetIni((int)m_iSpaltenmappingModus, "Allgemein", "SpaltenmappingModus", m_strIniDatei);
            MiroRoNET.SetIni(m_strZeichensatz, "Allgemein", "Zeichensatz", m_strIniDatei);
            // The new count is written to Anzahl, and sections Attribut001 up to that count are
            // filled from the list in order, with list index i - 1 going to section i.
            int iAzAttribute = m_listAttribute.Count;
            int iAzAttribute_alt = MiroRoNET.GetIni("Allgemein", "Anzahl", 0, m_strIniDatei);
            MiroRoNET.SetIni(iAzAttribute, "Allgemein", "Anzahl", m_strIniDatei);
            AI_ArtikelAttributeImport_Attribut oAttribut;

            // Neue Attribut-Liste in INI schreiben
            for (int i = 1; i <= iAzAttribute; i++)
            {
                string strSektion = string.Format("Attribut{0:D03}", i);
                oAttribut = m_listAttribute[i - 1];
                MiroRoNET.SetIni(oAttribut.HISAttribut, strSektion, "HISAttribut", m_strIniDatei);
                MiroRoNET.SetIni(oAttribut.SpalteNr, strSektion, "SpalteNr", m_strIniDatei);
                MiroRoNET.SetIni(oAttribut.SpalteName, strSektion, "SpalteName", m_strIniDatei);
                MiroRoNET.SetIni(oAttribut.Ersetzen ? 1 : 0, strSektion, "Ersetzen", m_strIniDatei);
                MiroRoNET.SetIni(oAttribut.Loeschen ? 1 : 0, strSektion, "Loeschen", m_strIniDatei);
            }

            // Rest der alten Attributliste in der INI löschen
            oAttribut = new AI_ArtikelAttributeImport_Attribut();
            // Sections numbered above the new count, up to the count read into iAzAttribute_alt,
            // are overwritten with a default attribute's values. Example: with 3 new entries and 5
            // read, Attribut004 and Attribut005 get "", 0, 1 and 0.
            for (int i = iAzAttribute + 1; i <= iAzAttribute_alt; i++)
            {
                string strSektion = string.Format("Attribut{0:D03}", i);
                MiroRoNET.SetIni(oAttribut.HISAttribut, strSektion, "HISAttribut", m_strIniDatei);
                MiroRoNET.SetIni(oAttribut.SpalteNr, strSektion, "SpalteNr", m_strIniDatei);
                MiroRoNET.SetIni(oAttribut.SpalteName, strSektion, "SpalteName", m_strIniDatei);
                MiroRoNET.SetIni(oAttribut.Ersetzen ? 1 : 0, strSektion, "Ersetzen", m_strIniDatei);
                MiroRoNET.SetIni(oAttribut.Loeschen ? 1 : 0, strSektion, "Loeschen", m_strIniDatei);
            }
        }

        /// <summary>
        ///  Die Spaltennummer der Artikel-ID (HIS-Attribut: HISARTIKELID)
        /// </summary>
        public int getSpalteNrArtikelID()
        {
            // Returns the SpalteNr of the first entry whose HISAttribut equals "HISARTIKELID"
            // (case-sensitive), or 0 if no entry matches. The HISAttribut_ArtikelID setting is not
            // consulted here.
            int iSpalteNr = 0;
            foreach (AI_ArtikelAttributeImport_Attribut oAttribut in m_listAttribute)
            {
                if (oAttribut.HISAttribut == "HISARTIKELID")
                {
                    iSpalteNr = oAttribut.SpalteNr;
                    break;
                }
            }
            return iSpalteNr;
        }

        /// <summary>
        ///  Der Spaltenname der Artikel-ID (HIS-Attribut: HISARTIKELID)
        /// </summary>
        public string getSpalteNameArtikelID()
        {
            // Runs the same search as getSpalteNrArtikelID but returns the column name, or "" when
            // no entry matches.
            string strSpalteName = "";
            foreach (AI_ArtikelAttributeImport_Attribut oAttribut in m_listAttribute)
            {
                if (oAttribut.HISAttribut == "HISARTIKELID")
                {
                    strSpalteName = oAttribut.SpalteName;
                    break;
                }
            }
            return strSpalteName;
        }
    }
}
