/*
 * Reads a semicolon-separated CSV of shop article rows, groups the rows by shop article number
 * into AI_FeeShopArtikel objects with per-size data and per-branch stock counts, and turns the
 * qualifying articles into one AI_dorraTorDataExport. ToAI_dorraTorDataExport first reads field
 * mappings and size runs from an INI file. It then finds each column's position from the header
 * row and collects the rows into m_FeeData. After that it opens the five DBDatei lookup tables
 * and, per article, resolves supplier, product group, colour, material and season numbers through
 * GlobaleFunktionen helpers before building stock, price and price-group records. Column indexes,
 * the collector, the lookup caches and the open tables are all instance fields that each call
 * resets or rebuilds. The finally block hands the tables to closeDateien, which Dispose also uses.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using TaldeVik;
using MiroRo;
using WelbeRen;

using VelnoVan;
using MiroRo.Misc;

using System.IO;
using Microsoft.VisualBasic.FileIO;
using RestSharp;
using Newtonsoft.Json;
using System.Collections;

namespace HisFeeImport
{
  //XML-Export
  public class AI_FeeImport : AI_Modell
  {
    #region Variablen
    #region Private

    #region Allgemeine globale Variablen
    /// <summary>
    /// Supplier lookup cache, rebuilt at the start of every export and passed by ref to
    /// GlobaleFunktionen.getMappingLieferant; its keys are indexed by the import's LIEFNR later, so
    /// the helper fills it per supplier number.
    /// </summary>
    private SortedList<string, string> m_slistOR_LIEF;
    /// <summary>
    /// Supplier GLN per import supplier number, filled by the same helper; an empty GLN here makes
    /// the article be skipped.
    /// </summary>
    private SortedList<string, string> m_slistOR_LIEF_GLN;
    /// <summary>
    /// Companion list handed to getMappingLieferant together with the two sorted lists; its content
    /// is managed entirely by that helper.
    /// </summary>
    private List<string> m_listOR_LIEF;

    /// <summary>
    /// The colour, material, season and product-group pairs below work like the supplier cache: a
    /// sorted list and a list per lookup, recreated per export, seeded with an empty key and passed
    /// by ref to the matching getMapping helper.
    /// </summary>
    private SortedList<string, string> m_slistOR_FARB;
    private List<string> m_listOR_FARB;

    private SortedList<string, string> m_slistOR_MAT;
    private List<string> m_listOR_MAT;

    private SortedList<string, string> m_slistOR_SAIS;
    private List<string> m_listOR_SAIS;

    private SortedList<string, string> m_slistOR_WGRP;
    private List<string> m_listOR_WGRP;

    /// <summary>
    /// Lookup tables opened by name during the export; closeDateien closes, disposes and nulls each
    /// one, so null means "not open".
    /// </summary>
    private DBDatei m_OR_FARB = null;
    private DBDatei m_OR_MAT = null;
    private DBDatei m_OR_LIEF = null;
    private DBDatei m_OR_SAIS = null;
    private DBDatei m_OR_WGRP = null;

    /// <summary>
    /// Collector for the parsed CSV rows; it stays null until the first row is stored, which is how
    /// the export detects a file without usable articles.
    /// </summary>
    private AI_FeeDataExport m_FeeData;
    /// <summary>
    /// Stored by setTestModus.
    /// </summary>
    private bool m_bTestModus;
    #endregion

    #region Spaltenkennungen
    /// <summary>
    /// Column positions taken from the header row; -1 means the column is absent, and every field
    /// read below checks for &gt; -1 first.
    /// </summary>
    private int m_iSpalte_STA_ID = -1;
    private int m_iSpalte_STG_ID = -1;
    private int m_iSpalte_ARTIKELNR = -1;
    private int m_iSpalte_FARBNR = -1;
    private int m_iSpalte_LAENGE = -1;
    private int m_iSpalte_LST_ID = -1;
    private int m_iSpalte_GROESSE = -1;
    private int m_iSpalte_FIL_ID = -1;
    private int m_iSpalte_FILIALE = -1;
    private int m_iSpalte_SAI_ID = -1;
    private int m_iSpalte_SAISON = -1;
    private int m_iSpalte_WAR_ID = -1;
    private int m_iSpalte_STUECK = -1;
    private int m_iSpalte_VK = -1;
    private int m_iSpalte_LIEFERANT = -1;
    private int m_iSpalte_SAISONBEZEICHNUNG = -1;
    private int m_iSpalte_WARENGRUPPE = -1;
    private int m_iSpalte_WARENGRUPPENBEZEICHNUNG = -1;
    private int m_iSpalte_LIEFARTIKELBEZEICHNUNG = -1;
    private int m_iSpalte_EIGENEARTIKELNR = -1;
    private int m_iSpalte_KOLLEKTION = -1;
    /// <summary>
    /// Slot n-1 holds the column index of header "INFOn" (or "BILDn"); e.g. a header "INFO3" in
    /// column 7 sets m_viSpalte_INFO[2] = 7.
    /// </summary>
    private int[] m_viSpalte_INFO = new int[AI_FeeShopArtikel.AnzSpalten_INFO];
    private int[] m_viSpalte_BILD = new int[AI_FeeShopArtikel.AnzSpalten_BILD];
    private int m_iSpalte_EANNR = -1;
    private int m_iSpalte_VKWEB = -1;
    private int m_iSpalte_WAR_KURZBEZEICHNUNG = -1;
    private int m_iSpalte_LIEFNR = -1;
    #endregion

    /// <summary>
    /// Size runs read from the INI, keyed by number; each value lists sizes in their wanted order
    /// and drives the reordering of an article's sizes before export.
    /// </summary>
    private SortedList<int, string[]> m_slistGroessengangSortPruefung = new SortedList<int, string[]>();

    // Mehrwertssteuersatz
    private double m_dMwStSatz = 19;
    // Groessen max.
    private int m_iMaxGroesse = AI_Einstellungen.MaxGroesse;

    #endregion
    #endregion

    #region Konstruktor/Destructor
    /// <summary>
    /// Releases the lookup tables only on explicit disposal; the m_bDisposed flag makes a second
    /// call do nothing.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (!m_bDisposed)
      {
        if (disposing)
        {
          closeDateien();

        }
        m_bDisposed = true;
      }
    }
    #endregion

    #region Datenmethoden
    /// <summary>
    /// Each table is closed only when isValid reports it open, but is always disposed and set to
    /// null, so calling this again, as Dispose does after the export's finally block, is a no-op.
    /// </summary>
    public override void closeDateien()
    {
      if (m_OR_FARB != null)
      {
        if (m_OR_FARB.isValid())
        {
          m_OR_FARB.close();
        }
        m_OR_FARB.Dispose();
        m_OR_FARB = null;
      }
      if (m_OR_MAT != null)
      {
        if (m_OR_MAT.isValid())
        {
          m_OR_MAT.close();
        }
        m_OR_MAT.Dispose();
        m_OR_MAT = null;
      }
      if (m_OR_LIEF != null)
      {
        if (m_OR_LIEF.isValid())
        {
          m_OR_LIEF.close();
        }
        m_OR_LIEF.Dispose();
        m_OR_LIEF = null;
      }
      if (m_OR_SAIS != null)
      {
        if (m_OR_SAIS.isValid())
        {
          m_OR_SAIS.close();
        }
        m_OR_SAIS.Dispose();
        m_OR_SAIS = null;
      }
      if (m_OR_WGRP != null)
      {
        if (m_OR_WGRP.isValid())
        {
          m_OR_WGRP.close();
        }
        m_OR_WGRP.Dispose();
        m_OR_WGRP = null;
      }
    }

    /// <summary>
    /// Only stores the flag.
    /// </summary>
    public void setTestModus(bool bTestModus)
    {
      m_bTestModus = bTestModus;
    }

    #region Funktionen Laden in dorraTor-Machart
    /// <summary>
    /// Returns -1 when the file is missing, -2 when reading fails, no row yields an article or a
    /// lookup table cannot be opened, and 0 otherwise; on 0, orData is still null when no article
    /// passed every check, so callers must test it. The wait form is only used for progress.
    /// </summary>
    public int ToAI_dorraTorDataExport(string strDateiname, string strUebergabeFirma, string strORProtokoll, out AI_dorraTorDataExport orData, ref HISForm.Tools.AI_WaitForm wait)
    {
      orData = null;
      // Normalises the firm number to three digits, e.g. "7" becomes "007"; a non-numeric value
      // throws here before any logging, since this line is outside every try block.
      strUebergabeFirma = string.Format("{0:D03}", Convert.ToInt32(strUebergabeFirma));
      int i;
      string strGroesse;
      int iGR;
      int iGrIndex;
      double dBetrag;
      string strShopartikelnr;
      string strMFil;

      #region FeeMapping-Infos holen
      // Firm-specific suffix for the INI keys read below.
      string strUebergabeFirma_INI = AI_dorraTorExport.getUbergabeFirma_INI(strUebergabeFirma);
      // INI file that holds the mapping and size-run settings for this protocol.
      string strFilialMappingDatei = GlobaleFunktionen.getIniDatei_HisImport("", strORProtokoll);
      SortedList<string, string> listMapping = new SortedList<string, string>();

      // The setting is a comma list of KEY:VALUE pairs such as "FARBBEZEICHNUNG:INFO2,VK1:VKWEB";
      // empty entries from doubled commas are dropped.
      string[] vstrMapping = MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_FELDERMAPPING_{0}", strUebergabeFirma_INI), "", strFilialMappingDatei).Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
      for (i = 0; i < vstrMapping.Length; i++)
      {
        string strMapping = vstrMapping[i];
        // An entry is kept only if it has a colon, a non-empty value and a key not seen before, so
        // the first occurrence of a key wins; both parts are trimmed and upper-cased, e.g. " vk1 :
        // vkweb" gives VK1 → VKWEB.
        if (strMapping.Contains(":") && !listMapping.ContainsKey(strMapping.Substring(0, strMapping.IndexOf(":")).ToUpper().Trim())
        && strMapping.Substring(strMapping.IndexOf(":") + 1).ToUpper().Trim() != string.Empty)
        {
          listMapping.Add(strMapping.Substring(0, strMapping.IndexOf(":")).ToUpper().Trim(), strMapping.Substring(strMapping.IndexOf(":") + 1).ToUpper().Trim());
        }
      }
      #endregion

      #region Liste von Größengänge, die zur Prüfung herangezogen werden, wegschreiben
      string strGroessengangSortPruefung;
      // The firm-specific size-run setting is tried first; only when it is empty does the general
      // key apply.
      strGroessengangSortPruefung = MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_GROESSENGANGSORTPRUEF_{0}", strUebergabeFirma_INI), "", strFilialMappingDatei);
      if (strGroessengangSortPruefung == string.Empty)
      {
        strGroessengangSortPruefung = MiroRoNET.GetIni("DORRATOR", "DORRATOR_GROESSENGANGSORTPRUEF", "", strFilialMappingDatei);
      }
      // Fills m_slistGroessengangSortPruefung by ref from the setting, limited by m_iMaxGroesse.
      GlobaleFunktionen.getListenGroessengangPruefung(strGroessengangSortPruefung, m_iMaxGroesse, ref m_slistGroessengangSortPruefung);
      #endregion

      // Checked after the INI settings are read, so a missing file still leaves the size runs
      // loaded; it is reported with -1.
      if (!File.Exists(strDateiname))
      {
        DBCode.Write_Prot(String.Format("Importdatei {0} nicht gefunden!", strDateiname), strORProtokoll, true);
        return -1;
      }


			// All column indexes go back to -1 so a column found in an earlier file cannot be used
			// for a file that lacks it.
			m_iSpalte_STA_ID = m_iSpalte_STG_ID = m_iSpalte_ARTIKELNR = m_iSpalte_FARBNR = m_iSpalte_LAENGE = m_iSpalte_LST_ID = -1;
			m_iSpalte_GROESSE = m_iSpalte_FIL_ID = m_iSpalte_FILIALE = m_iSpalte_SAI_ID = m_iSpalte_SAISON = m_iSpalte_WAR_ID = -1;
			m_iSpalte_STUECK = m_iSpalte_VK = m_iSpalte_LIEFERANT = m_iSpalte_SAISONBEZEICHNUNG = m_iSpalte_WARENGRUPPE = -1;
			m_iSpalte_WARENGRUPPENBEZEICHNUNG = m_iSpalte_LIEFARTIKELBEZEICHNUNG = m_iSpalte_EIGENEARTIKELNR = m_iSpalte_KOLLEKTION = -1;
			m_iSpalte_EANNR = m_iSpalte_VKWEB = m_iSpalte_WAR_KURZBEZEICHNUNG = m_iSpalte_LIEFNR = -1;
			for (i = 0; i < AI_FeeShopArtikel.AnzSpalten_INFO; i++)
			{
				m_viSpalte_INFO[i] = -1;
			}
			for (i = 0; i < AI_FeeShopArtikel.AnzSpalten_BILD; i++)
			{
				m_viSpalte_BILD[i] = -1;
			}

			// Reset so that a null collector after reading really means this file produced no row.
			m_FeeData = null;

      try
      {
        // Uses the system's default ANSI code page, honours quoted fields and splits on ';' only.
        using (TextFieldParser csvReader = new TextFieldParser(strDateiname, Encoding.Default))
        {
          csvReader.HasFieldsEnclosedInQuotes = true;
          csvReader.SetDelimiters(";");
          // Counts records read including the header; it is used in error messages and as the key
          // that identifies where an article first appeared.
          int iLine = 0;
          // Field count of the header; data rows with fewer fields are ignored. It stays -1 if the
          // header cannot be parsed.
          int iLength = -1;


          #region --- Kopfzeile
          string[] headers;
          try
          {
            iLine++;
            // Header names are matched exactly and case-sensitively; an empty file makes
            // ReadFields return null, the Length access throws, and the outer catch turns that
            // into -2.
            headers = csvReader.ReadFields();
            iLength = headers.Length;
            for (i = 0; i < iLength; i++)
            {
              string header = headers[i];
              // If a name appears twice, the later column wins because each match simply
              // overwrites the index.
              switch (header)
              {
                case "STA_ID":
                  m_iSpalte_STA_ID = i;
                  break;
                case "STG_ID":
                  m_iSpalte_STG_ID = i;
                  break;
                case "ARTIKELNR":
                  m_iSpalte_ARTIKELNR = i;
                  break;
                case "FARBNR":
                  m_iSpalte_FARBNR = i;
                  break;
                case "LAENGE":
                  m_iSpalte_LAENGE = i;
                  break;
                case "LST_ID":
                  m_iSpalte_LST_ID = i;
                  break;
                case "GROESSE":
                  m_iSpalte_GROESSE = i;
                  break;
                case "FIL_ID":
                  m_iSpalte_FIL_ID = i;
                  break;
                case "FILIALE":
                  m_iSpalte_FILIALE = i;
                  break;
                case "SAI_ID":
                  m_iSpalte_SAI_ID = i;
                  break;
                case "SAISON":
                  m_iSpalte_SAISON = i;
                  break;
                case "WAR_ID":
                  m_iSpalte_WAR_ID = i;
                  break;
                case "STUECK":
                  m_iSpalte_STUECK = i;
                  break;
                case "VK":
                  m_iSpalte_VK = i;
                  break;
                case "LIEFERANT":
                  m_iSpalte_LIEFERANT = i;
                  break;
                case "SAISONBEZEICHNUNG":
                  m_iSpalte_SAISONBEZEICHNUNG = i;
                  break;
                case "WARENGRUPPE":
                  m_iSpalte_WARENGRUPPE = i;
                  break;
                case "WARENGRUPPENBEZEICHNUNG":
                  m_iSpalte_WARENGRUPPENBEZEICHNUNG = i;
                  break;
                case "LIEFARTIKELBEZEICHNUNG":
                  m_iSpalte_LIEFARTIKELBEZEICHNUNG = i;
                  break;
                case "EIGENEARTIKELNR":
                  m_iSpalte_EIGENEARTIKELNR = i;
                  break;
                case "KOLLEKTION":
                  m_iSpalte_KOLLEKTION = i;
                  break;
                case "EANNR":
                  m_iSpalte_EANNR = i;
                  break;
                case "VKWEB":
									m_iSpalte_VKWEB = i;
                  break;
                case "WAR_KURZBEZEICHNUNG":
                  m_iSpalte_WAR_KURZBEZEICHNUNG = i;
                  break;
                case "LIEFNR":
                  m_iSpalte_LIEFNR = i;
                  break;
                default:
                  // The text after "INFO" or "BILD" must be a number from 1 to the slot count; a
                  // non-numeric suffix or an out-of-range index throws inside the try and is
                  // swallowed, leaving that column unused.
                  if (header.StartsWith("INFO"))
                  {
                    try
                    {
                      int iINFO = Convert.ToInt32(header.Substring(4));
                      if (iINFO >= 0 && iINFO <= AI_FeeShopArtikel.AnzSpalten_INFO)
                      {
                        m_viSpalte_INFO[iINFO - 1] = i;
                      }
                    }
                    catch
                    {
                    }
                  }
                  else if (header.StartsWith("BILD"))
                  {
                    try
                    {
                      int iBILD = Convert.ToInt32(header.Substring(4));
                      if (iBILD >= 0 && iBILD <= AI_FeeShopArtikel.AnzSpalten_BILD)
                      {
                        m_viSpalte_BILD[iBILD - 1] = i;
                      }
                    }
                    catch
                    {
                    }
                  }
                  break;
              }
            }
          }
          catch (MalformedLineException ex)
          {
            DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Falsches CSV-Format: {1}", iLine, ex.Message), strORProtokoll, true);
          }
          #endregion

          // Each pass reads one record; article-level data comes from the first row of an article,
          // later rows add sizes and branch stock.
          while (!csvReader.EndOfData)
          {
            string[] values = null;
            try
            {
              // Incremented before reading so the logged number refers to the record that failed.
              iLine++;
              values = csvReader.ReadFields();
            }
            catch (MalformedLineException ex)
            {
              // A malformed data row is logged and skipped without stopping the import.
              DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Falsches CSV-Format: {1}", iLine, ex.Message), strORProtokoll, true);
              continue;
            }

            // Null Datensatz überspringen
            if (values.Length >= iLength)
            {
              #region Felder auswerten: Shopartikelnr, Größe, Filiale
              // Any exception while handling a row, such as an index outside the row, drops that
              // row silently because the catch below is empty.
              try
              {
                if (m_iSpalte_STA_ID > -1)
                {
                  // Dots are removed so that e.g. "12.345" and "12345" group into the same
                  // article.
                  strShopartikelnr = values[m_iSpalte_STA_ID].Replace(".", "");
                }
                else
                {
                  // The shop article number, size ID and branch are required; since absence is
                  // decided per column, a file without one of these headers stores no row at all.
                  continue;
                }

                if (m_iSpalte_STG_ID > -1)
                {
                  strGroesse = values[m_iSpalte_STG_ID];
                }
                else
                {
                  continue;
                }

                if (m_iSpalte_FILIALE > -1)
                {
                  strMFil = values[m_iSpalte_FILIALE];
                }
                else
                {
                  continue;
                }
                #endregion

                #region ggf. neuen Datensatz in Sammler anlegen und fehlende Felder einlesen
                AI_FeeShopArtikel oFeeShopArtikel;
                // Finds an existing article through two maps: article number → line of first
                // occurrence → article object.
                if (m_FeeData != null && m_FeeData.ListeArtikelNrZeilenNr != null && m_FeeData.ListeArtikelNrZeilenNr.
                  ContainsKey(strShopartikelnr))
                {
                  oFeeShopArtikel = m_FeeData.ListeZeilenNrShopArtikel
                                    [m_FeeData.ListeArtikelNrZeilenNr[strShopartikelnr]];
                }
                else
                {
                  // A new article takes all descriptive fields from this first row only; differing
                  // values in later rows of the same article are ignored.
                  oFeeShopArtikel = new AI_FeeShopArtikel();
                  oFeeShopArtikel.STA_ID = strShopartikelnr;
                  if (m_iSpalte_ARTIKELNR > -1)
                  {
                    oFeeShopArtikel.ARTIKELNR = values[m_iSpalte_ARTIKELNR];
                  }
                  if (m_iSpalte_FARBNR > -1)
                  {
                    oFeeShopArtikel.FARBNR = values[m_iSpalte_FARBNR];
                  }
                  if (m_iSpalte_LAENGE > -1)
                  {
                    oFeeShopArtikel.LAENGE = values[m_iSpalte_LAENGE];
                  }
                  if (m_iSpalte_LST_ID > -1)
                  {
                    oFeeShopArtikel.LST_ID = values[m_iSpalte_LST_ID];
                  }
                  if (m_iSpalte_SAI_ID > -1)
                  {
                    oFeeShopArtikel.SAI_ID = values[m_iSpalte_SAI_ID];
                  }
                  if (m_iSpalte_SAISON > -1)
                  {
                    oFeeShopArtikel.SAISON = values[m_iSpalte_SAISON];
                  }
                  if (m_iSpalte_WAR_ID > -1)
                  {
                    oFeeShopArtikel.WAR_ID = values[m_iSpalte_WAR_ID];
                  }
                  if (m_iSpalte_LIEFERANT > -1)
                  {
                    oFeeShopArtikel.LIEFERANT = values[m_iSpalte_LIEFERANT];
                  }
                  if (m_iSpalte_SAISONBEZEICHNUNG > -1)
                  {
                    oFeeShopArtikel.SAISONBEZEICHNUNG = values[m_iSpalte_SAISONBEZEICHNUNG];
                  }
                  if (m_iSpalte_WARENGRUPPE > -1)
                  {
                    oFeeShopArtikel.WARENGRUPPE = values[m_iSpalte_WARENGRUPPE];
                  }
                  if (m_iSpalte_WARENGRUPPENBEZEICHNUNG > -1)
                  {
                    oFeeShopArtikel.WARENGRUPPENBEZEICHNUNG = values[m_iSpalte_WARENGRUPPENBEZEICHNUNG];
                  }
                  if (m_iSpalte_LIEFARTIKELBEZEICHNUNG > -1)
                  {
                    oFeeShopArtikel.LIEFARTIKELBEZEICHNUNG = values[m_iSpalte_LIEFARTIKELBEZEICHNUNG];
                  }
                  if (m_iSpalte_EIGENEARTIKELNR > -1)
                  {
                    oFeeShopArtikel.EIGENEARTIKELNR = values[m_iSpalte_EIGENEARTIKELNR];
                  }
                  if (m_iSpalte_KOLLEKTION > -1)
                  {
                    oFeeShopArtikel.KOLLEKTION = values[m_iSpalte_KOLLEKTION];
                  }

                  for (i = 0; i < AI_FeeShopArtikel.AnzSpalten_INFO; i++)
                  {
                    if (m_viSpalte_INFO[i] > -1)
                    {
                      oFeeShopArtikel.INFO[i] = values[m_viSpalte_INFO[i]];
                    }
                  }
                  for (i = 0; i < AI_FeeShopArtikel.AnzSpalten_BILD; i++)
                  {
                    if (m_viSpalte_BILD[i] > -1)
                    {
                      oFeeShopArtikel.BILD[i] = values[m_viSpalte_BILD[i]];
                    }
                  }

                  if (m_iSpalte_WAR_KURZBEZEICHNUNG > -1)
                  {
                    oFeeShopArtikel.WAR_KURZBEZEICHNUNG = values[m_iSpalte_WAR_KURZBEZEICHNUNG];
                  }
                  if (m_iSpalte_LIEFNR > -1)
                  {
                    oFeeShopArtikel.LIEFNR = values[m_iSpalte_LIEFNR];
                  }

                  // Colour and material texts come from the INFO field named in the mapping, which
                  // is why this runs after the INFO columns are copied; a mapping to anything
                  // other than INFO1–INFO5 yields an empty text.
                  if (listMapping.ContainsKey("FARBBEZEICHNUNG"))
                  {
                    oFeeShopArtikel.FARBBEZEICHNUNG =
                      ersetzeSonderzeichen(ToAI_dorraTorDataExport_getMappingfeld(ref oFeeShopArtikel, listMapping["FARBBEZEICHNUNG"]));
                  }
                  if (listMapping.ContainsKey("MATERIALBEZEICHNUNG"))
                  {
                    oFeeShopArtikel.MATERIALBEZEICHNUNG =
                      ToAI_dorraTorDataExport_getMappingfeld(ref oFeeShopArtikel, listMapping["MATERIALBEZEICHNUNG"]);
                  }
                }

                // Sizes are identified by STG_ID; a repeat returns its existing slot, so price,
                // size text, EAN and web price are taken from the first row of each size.
                if (oFeeShopArtikel.STG_ID.Contains(strGroesse))
                {
                  iGR = Array.IndexOf(oFeeShopArtikel.STG_ID, strGroesse);
                }
                else
                {
                  // A new size is appended: with two sizes stored, AnzahlGroessen becomes 3 and
                  // the new size goes to slot 2.
                  iGR = ++oFeeShopArtikel.AnzahlGroessen - 1;
                  oFeeShopArtikel.STG_ID[iGR] = strGroesse;
                  if (m_iSpalte_VK > -1)
                  {
                    oFeeShopArtikel.VK[iGR] = values[m_iSpalte_VK];
                  }
                  if (m_iSpalte_GROESSE > -1)
                  {
                    oFeeShopArtikel.GROESSE[iGR] = values[m_iSpalte_GROESSE];
                  }
                  if (m_iSpalte_EANNR > -1)
                  {
                    oFeeShopArtikel.EANNR[iGR] = values[m_iSpalte_EANNR];
                  }
                  if (m_iSpalte_VKWEB > -1)
                  {
                    oFeeShopArtikel.VKWEB[iGR] = values[m_iSpalte_VKWEB];
                  }

                }
                if (m_iSpalte_STUECK > -1)
                {
                  dBetrag = 0;
                  // A non-numeric quantity leaves 0; Convert.ToInt32 rounds half to even and
                  // negatives clamp to 0, e.g. "2,5" gives 2 under a German culture and "-3" gives
                  // 0.
                  Double.TryParse(values[m_iSpalte_STUECK], out dBetrag);
                  iGrIndex = Math.Max(Convert.ToInt32(dBetrag), 0);

                  // Each branch gets an array of AnzGroessenMax counts indexed by size slot; a
                  // later row with the same branch and size overwrites the count.
                  if (!oFeeShopArtikel.ListeSTUECK.ContainsKey(strMFil))
                  {
                    oFeeShopArtikel.ListeSTUECK.Add(strMFil, new int[AI_FeeShopArtikel.AnzGroessenMax]);
                  }
                  oFeeShopArtikel.ListeSTUECK[strMFil][iGR] = iGrIndex;
                }
                #endregion

                // Created lazily here, so it exists only once a row has passed every step above.
                if (m_FeeData == null)
                {
                  m_FeeData = new AI_FeeDataExport();
                }
                // Registers the article once, keyed by the line where it first appeared; later
                // rows only changed the object already stored.
                if (!m_FeeData.ListeArtikelNrZeilenNr.ContainsKey(strShopartikelnr))
                {
                  m_FeeData.ListeArtikelNrZeilenNr.Add(strShopartikelnr, iLine);
                  m_FeeData.ListeZeilenNrShopArtikel.Add(iLine, oFeeShopArtikel);
                }
              }
              catch (Exception)
              {
              }
            }
          }
        }
      }
      catch
      {
        // Covers failures outside the per-row handling, including opening the file; reported as
        // -2.
        DBCode.Write_Prot(String.Format("Importdatei {0} konnte nicht serialisiert werden!", strDateiname), strORProtokoll, true);
        return -2;
      }

      // No row produced an article, e.g. because STA_ID, STG_ID or FILIALE was missing from the
      // header.
      if (m_FeeData == null)
      {
        DBCode.Write_Prot(String.Format("Importdatei {0} enthält keine gültigen Artikeldaten!",strDateiname), strORProtokoll, true);
        return -2;
      }

			#region Artikel serialisieren
			// Articles that pass every check are gathered here; the deletion list goes into the
			// output as is.
			List<AI_dorraTorArtikel> liArtikel = new List<AI_dorraTorArtikel>();
      List<AI_dorraTorArtikelLoeschen> liLoeschArtikel = new List<AI_dorraTorArtikelLoeschen>();
      // Copied into the output as "1" or "0".
      bool bUpdate = m_FeeData.Update;

      // Caches start fresh for each export with an entry for the empty key, so an empty source
      // value finds an entry without a table lookup.
      m_slistOR_LIEF = new SortedList<string, string>();
      m_slistOR_LIEF.Add("", "");
      m_slistOR_LIEF_GLN = new SortedList<string, string>();
      m_slistOR_LIEF_GLN.Add("", "");
      m_listOR_LIEF = new List<string>();

      m_slistOR_FARB = new SortedList<string, string>();
      m_slistOR_FARB.Add("", "");
      m_listOR_FARB = new List<string>();

      m_slistOR_MAT = new SortedList<string, string>();
      // An empty material text is seeded with "0" instead of an empty number.
      m_slistOR_MAT.Add("", "0");
      m_listOR_MAT = new List<string>();

      m_slistOR_SAIS = new SortedList<string, string>();
      m_slistOR_SAIS.Add("", "");
      m_listOR_SAIS = new List<string>();

      m_slistOR_WGRP = new SortedList<string, string>();
      m_slistOR_WGRP.Add("", "");
      m_listOR_WGRP = new List<string>();

      // Each table must open and its index of the same name must select with __r4success; any
      // failure logs and ends the export with -2.
      m_OR_FARB = new DBDatei("OR_FARB");
      if (!m_OR_FARB.isValid())
      {
        DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_FARB"), strORProtokoll, true);
        return -2;
      }
      else if (m_OR_FARB.select("OR_FARB") != DBCode.__r4success)
      {
        DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_FARB"), strORProtokoll, true);
        return -2;
      }

      m_OR_MAT = new DBDatei("OR_MAT");
      if (!m_OR_MAT.isValid())
      {
        DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_MAT"), strORProtokoll, true);
        return -2;
      }
      else if (m_OR_MAT.select("OR_MAT") != DBCode.__r4success)
      {
        DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_MAT"), strORProtokoll, true);
        return -2;
      }

      m_OR_LIEF = new DBDatei("OR_LIEF");
      if (!m_OR_LIEF.isValid())
      {
        DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_LIEF"), strORProtokoll, true);
        return -2;
      }
      else if (m_OR_LIEF.select("OR_LIEF") != DBCode.__r4success)
      {
        DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_LIEF"), strORProtokoll, true);
        return -2;
      }

      m_OR_SAIS = new DBDatei("OR_SAIS");
      if (!m_OR_SAIS.isValid())
      {
        DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_SAIS"), strORProtokoll, true);
        return -2;
      }
      else if (m_OR_SAIS.select("OR_SAIS") != DBCode.__r4success)
      {
        DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_SAIS"), strORProtokoll, true);
        return -2;
      }

      m_OR_WGRP = new DBDatei("OR_WGRP");
      if (!m_OR_WGRP.isValid())
      {
        DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_WGRP"), strORProtokoll, true);
        return -2;
      }
      else if (m_OR_WGRP.select("OR_WGRP") != DBCode.__r4success)
      {
        DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_WGRP"), strORProtokoll, true);
        return -2;
      }

      try
      {

        #region getWaitStep
        // The progress bar advances by iStep per article, with the step size computed by
        // GlobaleFunktionen.getWaitStep from the article count.
        int iStep = 1;
        int iProgIncrement = 0;

        int iStepCount = m_FeeData.ListeZeilenNrShopArtikel.Values.Count;

        iStep = GlobaleFunktionen.getWaitStep(iStepCount);

        // Math.Max keeps the range's upper bound at 1 or more.
        wait.setRange(0, Math.Max(iStepCount, 1), iStep);
        wait.Value = wait.Minimum;
        #endregion


        // Scratch collections reused for each article and cleared before it is built.
        SortedList<string, List<AI_dorraTorArtikelBestand>> slFilialBestand = new SortedList<string, List<AI_dorraTorArtikelBestand>>();
        SortedList<int, AI_dorraTorArtikelVKPreis> slVKPreis = new SortedList<int, AI_dorraTorArtikelVKPreis>();
        SortedList<int, string> slVK = new SortedList<int, string>();
        SortedList<int, AI_dorraTorArtikelPreisgruppe> slPreisGruppe = new SortedList<int, AI_dorraTorArtikelPreisgruppe>();
        uint iGrIndex_Min = 0;
        uint iGrIndex_Max = 0;
        int iGrIndex_akt;
        bool bexportArtikel;

        SortedList<string, string> slistMapping = new SortedList<string, string>();

        // Season number used when the import gives no season description.
        string strSauton_UNBEKANNT = MiroRoNET.GetIni("DORRATOR", "DORRATOR_SAISONNR_UNBEKANNT", "", strFilialMappingDatei);

        string strLiefNr;
        string strWarNr;
        string strFarbNr;
        string strMatNr;
        string strSaiNr;

        #region Artikel durchgehen

        // Each pass either skips the article with a log entry or adds one AI_dorraTorArtikel to
        // liArtikel.
        foreach (AI_FeeShopArtikel oFeeShopArtikel in m_FeeData.ListeZeilenNrShopArtikel.Values)
        {
          #region Progressbar erhöhen

          GlobaleFunktionen.WaitStepIt(ref wait, iStep, ref iProgIncrement);

          #endregion

          #region Leere bzw ungültige Filialeinträge löschen

          // A branch is dropped when all of the article's sizes have a count of 0, e.g. [0,0,0] is
          // removed and [0,2,0] kept; keys are collected first because removing entries while
          // enumerating the dictionary would throw.
          List<string> liKeyErase = new List<string>();
          foreach (KeyValuePair<string, int[]> oFilBestand in oFeeShopArtikel.ListeSTUECK)
          {
            bool bExport = false;
            for (i = 0; i < oFeeShopArtikel.AnzahlGroessen; i++)
            {
              if (oFilBestand.Value[i] > 0)
              {
                bExport = true;
                break;
              }
            }

            if (!bExport && !liKeyErase.Contains(oFilBestand.Key))
            {
              liKeyErase.Add(oFilBestand.Key);
            }
          }
          foreach (string strKeyErase in liKeyErase)
          {
            oFeeShopArtikel.ListeSTUECK.Remove(strKeyErase);
          }
          // Without any branch holding stock the article is not exported.
          if (oFeeShopArtikel.ListeSTUECK.Count == 0)
          {
            DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da kein ausreichender Bestand übermittelt wurde!",
              oFeeShopArtikel.ARTIKELNR4HIS), strORProtokoll, true);
            continue;
          }
          #endregion

          // First pass calls each helper with false; a result of "#" is treated as an unmapped
          // value and recorded, so all unmapped fields of the article are logged together in one
          // message before it is skipped.
          slistMapping.Clear();
          strLiefNr = GlobaleFunktionen.getMappingLieferant(strUebergabeFirma, oFeeShopArtikel.LIEFNR, oFeeShopArtikel.LIEFERANT, ref m_OR_LIEF, ref m_slistOR_LIEF, ref m_slistOR_LIEF_GLN, ref m_listOR_LIEF, false);
          if (strLiefNr == "#")
          {
            slistMapping.Add("Lieferant", oFeeShopArtikel.LIEFNR + " " + oFeeShopArtikel.LIEFERANT);
          }

          // The product-group text joins the short name and the long name with " / " when the long
          // name is non-empty, e.g. "HOSE" and "Jeans" give "HOSE / Jeans".
          strWarNr = GlobaleFunktionen.getMappingWarengruppe(strUebergabeFirma, oFeeShopArtikel.WARENGRUPPE, oFeeShopArtikel.WAR_KURZBEZEICHNUNG + (oFeeShopArtikel.WARENGRUPPENBEZEICHNUNG != null
            && oFeeShopArtikel.WARENGRUPPENBEZEICHNUNG != string.Empty ? " / " + oFeeShopArtikel.WARENGRUPPENBEZEICHNUNG : ""), ref m_OR_WGRP, ref m_slistOR_WGRP, ref m_listOR_WGRP, false);
          if (strWarNr == "#")
          {
            slistMapping.Add("WG", oFeeShopArtikel.WARENGRUPPE + " " + oFeeShopArtikel.WAR_KURZBEZEICHNUNG + (oFeeShopArtikel.WARENGRUPPENBEZEICHNUNG != null
            && oFeeShopArtikel.WARENGRUPPENBEZEICHNUNG != string.Empty ? " / " + oFeeShopArtikel.WARENGRUPPENBEZEICHNUNG : ""));
          }

          strFarbNr = GlobaleFunktionen.getMappingFarbe(strUebergabeFirma, "", oFeeShopArtikel.FARBBEZEICHNUNG, ref m_OR_FARB, ref m_slistOR_FARB, ref m_listOR_FARB, false);
          if (strFarbNr == "#")
          {
            slistMapping.Add("Farbe", oFeeShopArtikel.FARBBEZEICHNUNG);
          }

          strMatNr = GlobaleFunktionen.getMappingMaterial(strUebergabeFirma, "", oFeeShopArtikel.MATERIALBEZEICHNUNG, ref m_OR_MAT, ref m_slistOR_MAT, ref m_listOR_MAT, false);
          if (strMatNr == "#")
          {
            slistMapping.Add("Material", oFeeShopArtikel.MATERIALBEZEICHNUNG);
          }

          strSaiNr = GlobaleFunktionen.getMappingSaison(strUebergabeFirma, oFeeShopArtikel.SAISON, oFeeShopArtikel.SAISONBEZEICHNUNG, ref m_OR_SAIS, ref m_slistOR_SAIS, ref m_listOR_SAIS, false);
          if (strSaiNr == "#")
          {
            slistMapping.Add("Saison", oFeeShopArtikel.SAISON + " " + oFeeShopArtikel.SAISONBEZEICHNUNG);
          }

          // Any unmapped field stops this article after logging.
          if (slistMapping.Count > 0)
          {
            DBCode.Write_Prot(GlobaleFunktionen.getTextStammdatenKeinMapping(oFeeShopArtikel.ARTIKELNR4HIS, ref slistMapping,""), strORProtokoll, true);
            continue;
          }


          #region HISPartner und GLN ermitteln
          // Second pass calls the helpers with true to get the actual numbers; each failure clears
          // bexportArtikel but the remaining checks still run, so every problem of the article
          // gets logged.
          bexportArtikel = true;
          strLiefNr = GlobaleFunktionen.getMappingLieferant(strUebergabeFirma, oFeeShopArtikel.LIEFNR, oFeeShopArtikel.LIEFERANT, ref m_OR_LIEF, ref m_slistOR_LIEF, ref m_slistOR_LIEF_GLN, ref m_listOR_LIEF,true);

          // An empty supplier number skips the article, with the message depending on whether the
          // file named a supplier.
          if (strLiefNr == string.Empty)
          {
            if (oFeeShopArtikel.LIEFERANT.Trim() != string.Empty)
            {
              DBCode.Write_Prot(string.Format("ArtikelNr {0} / Lieferant {1} {2} wird übersprungen, da kein passender HIS-Lieferant ermittelt werden konnte!",
                oFeeShopArtikel.ARTIKELNR4HIS,
                oFeeShopArtikel.LIEFNR,
                oFeeShopArtikel.LIEFERANT),
                strORProtokoll, true);
            }
            else
            {
              DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da kein passender HIS-Lieferant ermittelt werden konnte (kein Lieferant in Importdatei)!",
                oFeeShopArtikel.ARTIKELNR4HIS),
                strORProtokoll, true);
            }
            bexportArtikel = false;
          }
          else if (m_slistOR_LIEF_GLN[oFeeShopArtikel.LIEFNR] == string.Empty)
          {
            // The GLN is looked up by the import's supplier number in the cache the helper filled;
            // an empty GLN also skips the article.
            DBCode.Write_Prot(string.Format("ArtikelNr {0} / Lieferant {1} {2} wird übersprungen, da keine GLN für HIS-Lieferant {3} eingetragen ist !",
              oFeeShopArtikel.ARTIKELNR4HIS,
              oFeeShopArtikel.LIEFNR,
              oFeeShopArtikel.LIEFERANT,
              m_slistOR_LIEF[oFeeShopArtikel.LIEFNR]),
              strORProtokoll, true);
            bexportArtikel = false;
          }
          #endregion

          #region HISwgrupp 
          strWarNr = GlobaleFunktionen.getMappingWarengruppe(strUebergabeFirma, oFeeShopArtikel.WARENGRUPPE, oFeeShopArtikel.WAR_KURZBEZEICHNUNG + 
            (oFeeShopArtikel.WARENGRUPPENBEZEICHNUNG != null && oFeeShopArtikel.WARENGRUPPENBEZEICHNUNG != string.Empty ? " / " + oFeeShopArtikel.WARENGRUPPENBEZEICHNUNG : "")
            , ref m_OR_WGRP, ref m_slistOR_WGRP, ref m_listOR_WGRP, true);

          // Same pattern for the product group: empty result skips, with the message depending on
          // whether the combined text is blank.
          if (strWarNr == string.Empty)
          {
            if ((oFeeShopArtikel.WAR_KURZBEZEICHNUNG +
              (oFeeShopArtikel.WARENGRUPPENBEZEICHNUNG != null && oFeeShopArtikel.WARENGRUPPENBEZEICHNUNG != string.Empty ? " / " + oFeeShopArtikel.WARENGRUPPENBEZEICHNUNG : "")).Trim() != string.Empty)
            {
              DBCode.Write_Prot(string.Format("ArtikelNr {0} / WG {1} {2} wird übersprungen, da keine passende HIS-WG ermittelt werden konnte!",
                oFeeShopArtikel.ARTIKELNR4HIS,
                oFeeShopArtikel.WARENGRUPPE,
                oFeeShopArtikel.WARENGRUPPENBEZEICHNUNG),
                strORProtokoll, true);
            }
            else
            {
              DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da keine passende HIS-WG ermittelt werden konnte (keine WG in Importdatei)!",
                oFeeShopArtikel.ARTIKELNR4HIS),
                strORProtokoll, true);
            }
            bexportArtikel = false;
          }
          #endregion

          #region HISFarbe 
          strFarbNr = GlobaleFunktionen.getMappingFarbe(strUebergabeFirma, "", oFeeShopArtikel.FARBBEZEICHNUNG, ref m_OR_FARB, ref m_slistOR_FARB, ref m_listOR_FARB, true);

          // Empty colour number skips the article.
          if (strFarbNr == string.Empty)
          {
            if (oFeeShopArtikel.FARBBEZEICHNUNG.Trim() != string.Empty)
            {
              DBCode.Write_Prot(string.Format("ArtikelNr {0} / Farbe {1} {2} wird übersprungen, da keine passende HIS-Farbe ermittelt werden konnte!",
                oFeeShopArtikel.ARTIKELNR4HIS,
                "",
                oFeeShopArtikel.FARBBEZEICHNUNG),
                strORProtokoll, true);
            }
            else
            {
              DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da keine passende HIS-Farbe ermittelt werden konnte (keine Farbe in Importdatei)!",
                oFeeShopArtikel.ARTIKELNR4HIS),
                strORProtokoll, true);
            }
            bexportArtikel = false;
          }
          #endregion

          #region HISMat 
          strMatNr = GlobaleFunktionen.getMappingMaterial(strUebergabeFirma, "", oFeeShopArtikel.MATERIALBEZEICHNUNG, ref m_OR_MAT, ref m_slistOR_MAT, ref m_listOR_MAT, true);

          // Empty material number skips the article.
          if (strMatNr == string.Empty)
          {
            if (oFeeShopArtikel.MATERIALBEZEICHNUNG.Trim() != string.Empty)
            {
              DBCode.Write_Prot(string.Format("ArtikelNr {0} / Material {1} {2} wird übersprungen, da kein passendes HIS-Material ermittelt werden konnte!",
                oFeeShopArtikel.ARTIKELNR4HIS,
                "",
                oFeeShopArtikel.MATERIALBEZEICHNUNG),
                strORProtokoll, true);
            }
            else
            {
              DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da kein passendes HIS-Material ermittelt werden konnte (kein Material in Importdatei)!",
                oFeeShopArtikel.ARTIKELNR4HIS),
                strORProtokoll, true);
            }
            bexportArtikel = false;
          }
          #endregion

          #region HISSaison 
          strSaiNr = GlobaleFunktionen.getMappingSaison(strUebergabeFirma, oFeeShopArtikel.SAISON, oFeeShopArtikel.SAISONBEZEICHNUNG, ref m_OR_SAIS, ref m_slistOR_SAIS, ref m_listOR_SAIS, true);

          // Unlike the other fields, a missing season only skips the article when the file carried
          // a season description; with none given, the INI fallback number is used.
          if (strSaiNr == string.Empty)
          {
            if (oFeeShopArtikel.SAISONBEZEICHNUNG.Trim() != string.Empty)
            {
              DBCode.Write_Prot(string.Format("ArtikelNr {0} / Saison {1} {2} wird übersprungen, da keine passende HIS-Saison ermittelt werden konnte!",
                oFeeShopArtikel.ARTIKELNR4HIS,
                oFeeShopArtikel.SAISON,
                oFeeShopArtikel.SAISONBEZEICHNUNG),
                strORProtokoll, true);
              bexportArtikel = false;
            }
            else
            {
              strSaiNr = strSauton_UNBEKANNT;
            }
          }
          #endregion

          // All log entries for this article are written before it is dropped here.
          if (!bexportArtikel)
          {
            continue;
          }

          #region Artikel exportieren
          try
          {
            // Each size must have a size text, an EAN of 12 or 13 characters and a price; the
            // first failing size is logged and the whole article skipped. Only the length of the
            // EAN is checked.
            bool bGroesseOk = true;
            bool bEANOk = true;
            bool bVKOk = true;


            for (i = 0; i < oFeeShopArtikel.AnzahlGroessen; i++)
            {
              if (oFeeShopArtikel.GROESSE[i] == string.Empty)
              {
                bGroesseOk = false;
                DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da für Größe {1} keine EAN eingetragen ist !",
                  oFeeShopArtikel.ARTIKELNR4HIS, oFeeShopArtikel.GROESSE[i]),
                  strORProtokoll, true);
                break;
              }
              if (oFeeShopArtikel.EANNR[i] == string.Empty)
              {
                bEANOk = false;
                DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da für Größe {1} keine EAN eingetragen ist !",
                  oFeeShopArtikel.ARTIKELNR4HIS, oFeeShopArtikel.GROESSE[i]),
                  strORProtokoll, true);
                break;
              }
              if (oFeeShopArtikel.EANNR[i].Length < 12 || oFeeShopArtikel.EANNR[i].Length > 13)
              {
                bEANOk = false;
                DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da für Größe {1} eine EAN mit ungültiger Länge eingetragen ist !",
                  oFeeShopArtikel.ARTIKELNR4HIS, oFeeShopArtikel.GROESSE[i]),
                  strORProtokoll, true);
                break;
              }
              if (oFeeShopArtikel.VK[i] == string.Empty)
              {
                bVKOk = false;
                DBCode.Write_Prot(string.Format("ArtikelNr {0} wird übersprungen, da für Größe {1} kein Verkaufspreis festgelegt ist !",
                  oFeeShopArtikel.ARTIKELNR4HIS, oFeeShopArtikel.GROESSE[i]),
                  strORProtokoll, true);
                break;
              }
            }
            // Größen, EAN oder VKPreis unvollständig
            if (!bGroesseOk || !bEANOk || !bVKOk)
            {
              continue;
            }

            // Scratch data from the previous article is cleared, and the min/max size indexes
            // restart at 0.
            slFilialBestand.Clear();
            slVKPreis.Clear();
            slVK.Clear();
            slPreisGruppe.Clear();
            iGrIndex_Min = 0;
            iGrIndex_Max = 0;

            // Allgemeine Artikeldaten
            AI_dorraTorArtikel artikel = new AI_dorraTorArtikel();
            // The article is always marked active.
            artikel.iAktiv = 1;
            // The shop article number doubles as the picture number.
            artikel.BildNr = oFeeShopArtikel.STA_ID;
            artikel.ArtikelNr = oFeeShopArtikel.ARTIKELNR4HIS;
            artikel.FabrikArtikelNr = oFeeShopArtikel.ARTIKELNR;
            artikel.Fabrikbezeichnung = oFeeShopArtikel.LIEFARTIKELBEZEICHNUNG;
            // Supplier number and GLN from the second mapping pass; the GLN is known to be
            // non-empty at this point.
            artikel.HerstellerNr = strLiefNr;
            artikel.HerstellerGLN = m_slistOR_LIEF_GLN[oFeeShopArtikel.LIEFNR];
            artikel.EASWarengruppenNr = strWarNr;
            artikel.EASFarbeNr = strFarbNr;
            artikel.HisFarbTextErweitert = oFeeShopArtikel.FARBBEZEICHNUNG;
            artikel.EASMaterial = strMatNr;
            artikel.HisMaterialTextErweitert = oFeeShopArtikel.MATERIALBEZEICHNUNG;
            artikel.STDSaison = strSaiNr;
            // Fixed VAT rate from m_dMwStSatz, i.e. "19".
            artikel.Mehrwertsteuersatz = m_dMwStSatz.ToString();

            #region Größen nach Sortgängen umsortieren
            // Size runs are tried in key order; the first non-empty run that contains every size
            // text of the article decides the new order, and if none matches the file order stays.
            foreach (int iGroessengang in m_slistGroessengangSortPruefung.Keys)
            {
              if (m_slistGroessengangSortPruefung[iGroessengang] != null
                  && m_slistGroessengangSortPruefung[iGroessengang].Length != 0)
              {
                string[] vstrGroesseSortPruefung = m_slistGroessengangSortPruefung[iGroessengang];
                bool bVergleichGefunden = true;
                for (i = 0; i < oFeeShopArtikel.AnzahlGroessen; i++)
                {
                  if (!vstrGroesseSortPruefung.Contains(oFeeShopArtikel.GROESSE[i]))
                  {
                    bVergleichGefunden = false;
                    break;
                  }
                }
                if (bVergleichGefunden)
                {
                  // Maps each old slot to its rank in the run; e.g. sizes [L,S,M] against run
                  // [XS,S,M,L,XL] give [2,0,1], so after the moves below the sizes read [S,M,L].
                  int[] vi_DRB1_Unsort = new int[oFeeShopArtikel.AnzahlGroessen];
                  i = 0;
                  foreach (string strGroesseSort in vstrGroesseSortPruefung)
                  {
                    if (Array.IndexOf(oFeeShopArtikel.GROESSE, strGroesseSort) > -1)
                    {
                      vi_DRB1_Unsort[Array.IndexOf(oFeeShopArtikel.GROESSE, strGroesseSort)] = i;
                      i++;
                    }
                  }
                  #region Umsortieren

                  // A copy is needed because scattering into the same array would overwrite values
                  // not yet moved.
                  string[] vstr_in = new string[oFeeShopArtikel.AnzahlGroessen];
                  int[] vi_in = new int[oFeeShopArtikel.AnzahlGroessen];

                  for (i = 0; i < oFeeShopArtikel.AnzahlGroessen; i++)
                  {
                    vstr_in[i] = oFeeShopArtikel.GROESSE[i];
                  }
                  for (i = 0; i < oFeeShopArtikel.AnzahlGroessen; i++)
                  {
                    oFeeShopArtikel.GROESSE[vi_DRB1_Unsort[i]] = vstr_in[i];
                  }
                  for (i = 0; i < oFeeShopArtikel.AnzahlGroessen; i++)
                  {
                    vstr_in[i] = oFeeShopArtikel.STG_ID[i];
                  }
                  for (i = 0; i < oFeeShopArtikel.AnzahlGroessen; i++)
                  {
                    oFeeShopArtikel.STG_ID[vi_DRB1_Unsort[i]] = vstr_in[i];
                  }
                  for (i = 0; i < oFeeShopArtikel.AnzahlGroessen; i++)
                  {
                    vstr_in[i] = oFeeShopArtikel.VK[i];
                  }
                  for (i = 0; i < oFeeShopArtikel.AnzahlGroessen; i++)
                  {
                    oFeeShopArtikel.VK[vi_DRB1_Unsort[i]] = vstr_in[i];
                  }
                  for (i = 0; i < oFeeShopArtikel.AnzahlGroessen; i++)
                  {
                    vstr_in[i] = oFeeShopArtikel.EANNR[i];
                  }
                  for (i = 0; i < oFeeShopArtikel.AnzahlGroessen; i++)
                  {
                    oFeeShopArtikel.EANNR[vi_DRB1_Unsort[i]] = vstr_in[i];
                  }
                  for (i = 0; i < oFeeShopArtikel.AnzahlGroessen; i++)
                  {
                    vstr_in[i] = oFeeShopArtikel.VKWEB[i];
                  }
                  for (i = 0; i < oFeeShopArtikel.AnzahlGroessen; i++)
                  {
                    oFeeShopArtikel.VKWEB[vi_DRB1_Unsort[i]] = vstr_in[i];
                  }
                  // Stock counts of every branch are permuted the same way so they stay with their
                  // sizes; only array elements change, so enumerating the keys is not disturbed.
                  foreach (string str_ in oFeeShopArtikel.ListeSTUECK.Keys)
                  {
                    for (i = 0; i < oFeeShopArtikel.AnzahlGroessen; i++)
                    {
                      vi_in[i] = oFeeShopArtikel.ListeSTUECK[str_][i];
                    }
                    for (i = 0; i < oFeeShopArtikel.AnzahlGroessen; i++)
                    {
                      oFeeShopArtikel.ListeSTUECK[str_][vi_DRB1_Unsort[i]] = vi_in[i];
                    }
                  }
                  #endregion
                  // Only the first matching run is applied.
                  break;
                }
              }
            }
            #endregion

            // Size indexes are 1-based, slot 0 → GrIndex 1, so Min ends at 1 and Max at
            // AnzahlGroessen.
            for (i = 0; i < oFeeShopArtikel.AnzahlGroessen; i++)
            {
              iGrIndex = i + 1;
              if (iGrIndex_Min == 0 || iGrIndex < iGrIndex_Min)
              {
                iGrIndex_Min = (uint)iGrIndex;
              }
              if (iGrIndex_Max == 0 || iGrIndex > iGrIndex_Max)
              {
                iGrIndex_Max = (uint)iGrIndex;
              }
              if (!slVKPreis.ContainsKey(iGrIndex))
              {
                slVKPreis.Add(iGrIndex, new AI_dorraTorArtikelVKPreis());
                slVKPreis[iGrIndex].GrIndex = iGrIndex.ToString();
                slVKPreis[iGrIndex].Groesse = oFeeShopArtikel.GROESSE[i];
                slVKPreis[iGrIndex].EAN = oFeeShopArtikel.EANNR[i];
                slVKPreis[iGrIndex].Waehrung = "EUR";
                // VK1 uses the web price only when the mapping says VK1:VKWEB and that size has
                // one; otherwise the regular price. VK2 and VK3 are fixed "0,00", with a comma as
                // decimal separator.
                slVKPreis[iGrIndex].VK1 = listMapping.ContainsKey("VK1") && listMapping["VK1"] == "VKWEB" && oFeeShopArtikel.VKWEB[i] != string.Empty ? oFeeShopArtikel.VKWEB[i] : oFeeShopArtikel.VK[i];
                slVKPreis[iGrIndex].VK2 = "0,00";
                slVKPreis[iGrIndex].VK3 = "0,00";
                slVKPreis[iGrIndex].VKPreis = slVKPreis[iGrIndex].VK1;
              }

              if (!slVK.ContainsKey(iGrIndex))
              {
                // Per-size purchase value, always "0,00"; it becomes the EKBrutto of the price
                // group.
                slVK.Add(iGrIndex, "0,00");
              }

              // Bestände
              foreach (KeyValuePair<string, int[]> oFilBestand in oFeeShopArtikel.ListeSTUECK)
              {
                // Every remaining branch gets one entry per size, including sizes with 0 stock.
                if (!slFilialBestand.ContainsKey(oFilBestand.Key))
                {
                  slFilialBestand.Add(oFilBestand.Key, new List<AI_dorraTorArtikelBestand>());
                }

                AI_dorraTorArtikelBestand oBestand = new AI_dorraTorArtikelBestand();
                oBestand.GrIndex = iGrIndex.ToString();
                oBestand.GrTxt = oFeeShopArtikel.GROESSE[i];
                oBestand.EAN = oFeeShopArtikel.EANNR[i];
                // Counts above 65535 make Convert.ToUInt16 throw; the per-article catch then logs
                // the error and the article is dropped.
                oBestand.Menge = Convert.ToUInt16(Math.Max(oFilBestand.Value[i], 0));
                slFilialBestand[oFilBestand.Key].Add(oBestand);
              }
            }
            // Branches appear in the sorted key order of slFilialBestand.
            artikel.BestaendeFilialen = new AI_dorraTorArtikelBestaendeFilialen();
            artikel.BestaendeFilialen.BestandFiliale = new AI_dorraTorArtikelBestandFiliale[slFilialBestand.Count];

            i = 0;
            foreach (KeyValuePair<string, List<AI_dorraTorArtikelBestand>> oFilBestand in slFilialBestand)
            {
              artikel.BestaendeFilialen.BestandFiliale[i] = new AI_dorraTorArtikelBestandFiliale();
              artikel.BestaendeFilialen.BestandFiliale[i].Filiale = oFilBestand.Key;
              artikel.BestaendeFilialen.BestandFiliale[i].Bestand = oFilBestand.Value.ToArray();
              i++;
            }

            artikel.VKPreise = new AI_dorraTorArtikelVKPreise();
            // Prices are listed in ascending size index.
            artikel.VKPreise.VKPreis = slVKPreis.Values.ToArray();

            // Consecutive sizes with equal VKPreis, VK1 and VK2 form one group. For prices
            // 49,49,59,59 on sizes 1–4, group 01 covers 01–02 and group 02 covers 03–04: each
            // group starts open to the last index and is closed at the next group's start minus
            // one. VK3 is not compared.
            int iPreisgruppe = 0;
            foreach (KeyValuePair<int, AI_dorraTorArtikelVKPreis> oGrPreis in slVKPreis)
            {
              // The check for iPreisgruppe == 0 comes first so the lookup of slPreisGruppe is
              // never made before a group exists.
              if (iPreisgruppe == 0 ||
                oGrPreis.Value.VKPreis != slPreisGruppe[iPreisgruppe].VKPreis ||
                oGrPreis.Value.VK1 != slPreisGruppe[iPreisgruppe].VK1 ||
                oGrPreis.Value.VK2 != slPreisGruppe[iPreisgruppe].VK2)
              {
                iGrIndex_akt = oGrPreis.Key;
                if (iPreisgruppe > 0)
                {
                  slPreisGruppe[iPreisgruppe].BisGrIndex = string.Format("{0:D02}", iGrIndex_akt - 1);
                }

                iPreisgruppe++;

                slPreisGruppe.Add(iPreisgruppe, new AI_dorraTorArtikelPreisgruppe());
                slPreisGruppe[iPreisgruppe].GruppenNr = string.Format("{0:D02}", iPreisgruppe);
                slPreisGruppe[iPreisgruppe].VonGrIndex = string.Format("{0:D02}", iGrIndex_akt);
                slPreisGruppe[iPreisgruppe].BisGrIndex = string.Format("{0:D02}", iGrIndex_Max);
                slPreisGruppe[iPreisgruppe].VonGroesse = "";
                slPreisGruppe[iPreisgruppe].BisGroesse = "";
                slPreisGruppe[iPreisgruppe].Waehrung = "EUR";
                slPreisGruppe[iPreisgruppe].EKBrutto = slVK[oGrPreis.Key];
                slPreisGruppe[iPreisgruppe].VKPreis = oGrPreis.Value.VK1;
                slPreisGruppe[iPreisgruppe].VK1 = oGrPreis.Value.VK1;
                slPreisGruppe[iPreisgruppe].VK2 = oGrPreis.Value.VK2;
                slPreisGruppe[iPreisgruppe].VK3 = oGrPreis.Value.VK3;
              }
            }
            artikel.Preisgruppen = new AI_dorraTorArtikelPreisgruppen();
            artikel.Preisgruppen.Preisgruppe = slPreisGruppe.Values.ToArray();

            liArtikel.Add(artikel);
          }
          catch (Exception ex)
          {
            // An error while building one article is logged with the full exception and only that
            // article is lost.
            DBCode.Write_Prot(string.Format("Fehler bei Verarbeitung von ArtikelNr {0}: {1}", oFeeShopArtikel.ARTIKELNR4HIS, ex.ToString()), strORProtokoll, true);
          }
          #endregion
        }
        #endregion

				// The result object is built only when at least one article passed; otherwise
				// orData stays null although 0 is returned.
				if (liArtikel.Count > 0)
				{
					orData = new AI_dorraTorDataExport();
					orData.Artikeldaten = new AI_dorraTorArtikeldaten();
					orData.Artikeldaten.Artikel = liArtikel.ToArray();
					orData.GeloeschteArtikel = new AI_dorraTorGeloeschteArtikel();
					orData.GeloeschteArtikel.Artikel = liLoeschArtikel.ToArray();
					// Fixed value for the dorraTor field, with date and time left empty.
					orData.dorraTor = "0100";
					orData.Datum = "";
					orData.Zeit = "";
					orData.Update = bUpdate ? "1" : "0";
					orData.ShopDaten = new AI_dorraTorDaten();
					// The three-digit firm number from the start of the call.
					orData.ShopDaten.OR_Firma = strUebergabeFirma;
				}
			}
			catch (Exception ex)
      {
        // An error outside the per-article handling is logged without an article number; the
        // method still returns 0 and orData may be null.
        DBCode.Write_Prot(string.Format("ArtikelNr {0}: Fehler bei Verarbeitung {1}", "", ex.ToString()), strORProtokoll, true);
      }
      finally
      {
        // Closes the lookup tables on every path through this block, including after an exception.
        closeDateien();
      }
      #endregion
      // Reached after the export phase whether or not errors were logged.
      return 0;
		}

		/// <summary>
		/// Returns the INFO1–INFO5 value named by the mapping, "" for a null value or any other
		/// name, so callers always get a non-null string.
		/// </summary>
		private string ToAI_dorraTorDataExport_getMappingfeld(ref AI_FeeShopArtikel oFeeShopArtikel, string strMappingfeld)
    {
      string strReturn = "";

      switch (strMappingfeld)
      {
        case "INFO1":
          strReturn = oFeeShopArtikel.INFO[0] != null ? oFeeShopArtikel.INFO[0] : "";
          break;
        case "INFO2":
          strReturn = oFeeShopArtikel.INFO[1] != null ? oFeeShopArtikel.INFO[1] : "";
          break;
        case "INFO3":
          strReturn = oFeeShopArtikel.INFO[2] != null ? oFeeShopArtikel.INFO[2] : "";
          break;
        case "INFO4":
          strReturn = oFeeShopArtikel.INFO[3] != null ? oFeeShopArtikel.INFO[3] : "";
          break;
        case "INFO5":
          strReturn = oFeeShopArtikel.INFO[4] != null ? oFeeShopArtikel.INFO[4] : "";
          break;
      }
      return strReturn;
    }

    /// <summary>
    /// Replaces one fixed character sequence with "U"; the input must not be null, which holds for
    /// values from ToAI_dorraTorDataExport_getMappingfeld.
    /// </summary>
    private string ersetzeSonderzeichen(string strText)
    {
      return strText.Replace("Ãº","U");
    }

    #endregion
    #endregion
  }

}
