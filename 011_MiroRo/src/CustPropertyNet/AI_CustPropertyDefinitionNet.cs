/*
 * Loads custom property definitions from the DEFPROPS table and, for export, maps an article's
 * attributes to a custom property value through per-attribute mapping tables. The static loaders
 * walk DEFPROPS record by record, build one definition per record with holeCustPropertyDefinition,
 * check its list against DEFCOLLS and filter by the caller's flags. On an instance,
 * getMapping4Export tries the enabled attribute mappings in a fixed order and returns the first
 * hit. Each lookup goes first to a per-attribute cache, then to the attribute's mapping table,
 * then to CUSTPROP and CUSTLANG for the value and its translations. The caches live on the
 * instance, so a definition object reused across articles avoids repeating database seeks.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TaldeVik;

namespace MiroRo.CustPropertyNet
{
	/// <summary>
	/// A single custom property definition read from one DEFPROPS record, together with lazily
	/// built caches of its attribute mappings.
	/// </summary>
	public class AI_CustPropertyDefinitionNet
	{
		private string m_strID = "";
		private string m_strKurzname = "";
		private string m_strName = "";
		/// <summary>
		/// Set from the DATATYPE letter in holeCustPropertyDefinition; besides giving the type, NUM
		/// also makes mapped keys get normalised to plain integers.
		/// </summary>
		private Artikel.AI_Artikel.CUSTPROP_DATATYPE_NET m_strDatatype;
		private int m_iLaenge;
		private int m_iDezimalstellen;
		private bool m_bMitListe;
		private bool m_bIstPflicht;
		private bool m_bShopExport;
        private bool m_bShowVal2;
		/// <summary>
		/// Reset to empty together with m_bMitListe when COLL_ID is blank or not found in DEFCOLLS,
		/// so after loading a non-empty value names a list that existed at load time.
		/// </summary>
		private string m_strList_ID = "";
		/// <summary>
		/// Per-attribute switches read from the ...2CUST columns; each is true only when the
		/// trimmed column text is exactly "1".
		/// </summary>
		private bool m_bMappingWG = false;
		private bool m_bMappingArtikelart = false;
		private bool m_bMappingFarbe = false;
		private bool m_bMappingSignal = false;
		private bool m_bMappingForm = false;
		private bool m_bMappingLieferant = false;
		private bool m_bMappingMaterial = false;
		private bool m_bMappingPreisklasse = false;
		private bool m_bMappingSaison = false;
		private bool m_bMappingWeite = false;
		private bool m_bMappingZielgruppe = false;
		private bool m_bMappingHerkunft = false;
		/// <summary>
		/// When false, getMapping4Export drops the caller's language list, so no translations are
		/// looked up.
		/// </summary>
		private bool m_bTranslate = false;
		/// <summary>
		/// Per-attribute caches from attribute value to mapping result; they stay null until the
		/// first lookup, and a stored null marks a value already known to have no mapping. Numeric
		/// attributes use int keys, the others string keys.
		/// </summary>
		private SortedList<string, CustPropValues> m_slistMappingWG;
		private SortedList<int, CustPropValues> m_slistMappingArtikelart;
		private SortedList<int, CustPropValues> m_slistMappingFarbe;
		private SortedList<string, CustPropValues> m_slistMappingSignal;
		private SortedList<int, CustPropValues> m_slistMappingForm;
		private SortedList<int, CustPropValues> m_slistMappingLieferant;
		private SortedList<int, CustPropValues> m_slistMappingMaterial;
		private SortedList<int, CustPropValues> m_slistMappingPreisklasse;
		private SortedList<int, CustPropValues> m_slistMappingSaison;
		private SortedList<int, CustPropValues> m_slistMappingWeite;
		private SortedList<string, CustPropValues> m_slistMappingZielgruppe;
		private SortedList<string, CustPropValues> m_slistMappingHerkunft;

		public string ID
		{
			get {
				return m_strID;
			}
		}
		public string Kurzname
		{
			get {
				return m_strKurzname;
			}
		}
		public string Name
		{
			get {
				return m_strName;
			}
		}
		public Artikel.AI_Artikel.CUSTPROP_DATATYPE_NET DataType
		{
			get {
				return m_strDatatype;
			}
		}
		public int Laenge
		{
			get {
				return m_iLaenge;
			}
		}
		public int Dezimalstellen
		{
			get {
				return m_iDezimalstellen;
			}
		}
		public bool MitListe
		{
			get {
				return m_bMitListe;
			}
		}
		public bool ShopExport
		{
			get {
				return m_bShopExport;
			}
		}
		public bool IstPflicht
		{
			get {
				return m_bIstPflicht;
			}
		}
        public bool ShowVal2
        {
            get
            {
                return m_bShowVal2;
            }
        }
		public string ListID
		{
			get {
				return m_strList_ID;
			}
		}
		/// <summary>
		/// True if any of the twelve mapping switches is set; m_bTranslate does not count.
		/// </summary>
		public bool MitMapping
		{
			get {
				return m_bMappingWG
					|| m_bMappingArtikelart
					|| m_bMappingFarbe
					|| m_bMappingSignal
					|| m_bMappingForm
					|| m_bMappingLieferant
					|| m_bMappingMaterial
					|| m_bMappingPreisklasse
					|| m_bMappingSaison
					|| m_bMappingWeite
					|| m_bMappingZielgruppe
					|| m_bMappingHerkunft;
			}
		}

        /// <summary>
        /// Returns the definitions keyed and sorted by ID. Each flag, when true, narrows the
        /// result: bNurMitListe to definitions with a valid list, bNurShopExport to those marked
        /// for shop export, bNurMitMapping to those with at least one mapping switch. If either
        /// table cannot be opened or selected, the result is empty; both tables are closed and
        /// disposed before returning.
        /// </summary>
        public static SortedList<string, AI_CustPropertyDefinitionNet> holeCustPropertyDefinitionSortedList(Boolean bNurMitListe, Boolean bNurShopExport, Boolean bNurMitMapping)
        {
            SortedList<string, AI_CustPropertyDefinitionNet> slistProperties = new SortedList<string, AI_CustPropertyDefinitionNet>();

            // DEFCOLLS is needed only so holeCustPropertyDefinition can verify each list ID during
            // the scan.
            DBDatei DEFPROPS = new DBDatei("DEFPROPS");
            DBDatei DEFCOLLS = new DBDatei("DEFCOLLS");
            if (DEFPROPS.isValid() && DEFPROPS.select("DEFPROPS") == DBCode.__r4success &&
                DEFCOLLS.isValid() && DEFCOLLS.select("DEFCOLLS") == DBCode.__r4success)
            {
                DEFPROPS.HISTop();
                while (!DEFPROPS.eof())
                {
                    // Deleted records are skipped.
                    if (!DEFPROPS.deleted())
                    {
                        // The raw MITLISTE and SHOPEXPORT columns are checked first, so no
                        // definition is built for a record that would be dropped anyway.
                        if (!bNurMitListe || DEFPROPS.GetBool("MITLISTE"))
                        {
                            if (!bNurShopExport || DEFPROPS.GetBool("SHOPEXPORT"))
                            {
                                AI_CustPropertyDefinitionNet propDef = holeCustPropertyDefinition(ref DEFPROPS, ref DEFCOLLS);
                                // Checked again after building because holeCustPropertyDefinition
                                // clears MitListe when the list ID is missing from DEFCOLLS. &&
                                // binds tighter than ||, so this reads (only-with-list and no
                                // list) or (only-with-mapping and no switch set).
                                if (bNurMitListe && !propDef.MitListe ||
                                    bNurMitMapping && !propDef.m_bMappingWG &&
                                                        !propDef.m_bMappingArtikelart &&
                                                        !propDef.m_bMappingFarbe &&
                                                        !propDef.m_bMappingSignal &&
                                                        !propDef.m_bMappingForm &&
                                                        !propDef.m_bMappingLieferant &&
                                                        !propDef.m_bMappingMaterial &&
                                                        !propDef.m_bMappingPreisklasse &&
                                                        !propDef.m_bMappingSaison &&
                                                        !propDef.m_bMappingWeite &&
                                                        !propDef.m_bMappingZielgruppe &&
                                                        !propDef.m_bMappingHerkunft)
                                {
                                    // The skip must happen here because continue bypasses the one
                                    // at the bottom of the loop; without it the loop would read
                                    // the same record forever.
                                    DEFPROPS.HISSkip();
                                    continue;
                                }
                                // Add throws if two records share the same trimmed ID.
                                slistProperties.Add(propDef.m_strID, propDef);
                            }
                        }
                    }
                    DEFPROPS.HISSkip();
                }
            }

            // Close only a table that was opened, but dispose both in every case.
            if (DEFPROPS.isValid())
                DEFPROPS.close();
            DEFPROPS.Dispose();
            if (DEFCOLLS.isValid())
                DEFCOLLS.close();
            DEFCOLLS.Dispose();

            return slistProperties;
        }
        /// <summary>
        /// Same filtering as the sorted variant; the list keeps ID order.
        /// </summary>
        public static List<AI_CustPropertyDefinitionNet> holeCustPropertyDefinitionList(Boolean bNurMitListe, Boolean bNurShopExport, Boolean bNurMitMapping)
        {
            return holeCustPropertyDefinitionSortedList(bNurMitListe, bNurShopExport, bNurMitMapping).Values.ToList();
        }

        /// <summary>
        /// Builds a definition from the record DEFPROPS currently points at, without moving
        /// DEFPROPS; DEFCOLLS is repositioned by the seek that checks the list ID.
        /// </summary>
        public static AI_CustPropertyDefinitionNet holeCustPropertyDefinition(ref DBDatei DEFPROPS,
                                                                                ref DBDatei DEFCOLLS)
		{
			AI_CustPropertyDefinitionNet propDef=new AI_CustPropertyDefinitionNet();
			propDef.m_strID=DEFPROPS.GetTrim("ID");
			propDef.m_strKurzname=DEFPROPS.GetTrim("KURZNAME");
			propDef.m_strName=DEFPROPS.GetTrim("NAME");
			string strDatatype = DEFPROPS.GetTrim("DATATYPE");
			// The letter is matched in either case: N is numeric, D date, B or L boolean, and
			// anything else, blank included, falls back to alphanumeric.
			if (strDatatype == "N" || strDatatype == "n")
				propDef.m_strDatatype = Artikel.AI_Artikel.CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_NUM;
			else if (strDatatype == "D" || strDatatype == "d")
				propDef.m_strDatatype = Artikel.AI_Artikel.CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_DATE;
			else if (strDatatype == "B" || strDatatype == "b" || strDatatype == "L" || strDatatype == "l")
				propDef.m_strDatatype = Artikel.AI_Artikel.CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_BOOL;
			else
				propDef.m_strDatatype = Artikel.AI_Artikel.CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_ALPHA;
			propDef.m_iLaenge = DEFPROPS.GetInt("LAENGE");
			propDef.m_iDezimalstellen = DEFPROPS.GetInt("DEZ");
			propDef.m_bMitListe = DEFPROPS.GetBool("MITLISTE");
			propDef.m_bIstPflicht = DEFPROPS.GetBool("ISTPFLICHT");
			propDef.m_bShopExport = DEFPROPS.GetBool("SHOPEXPORT");
            propDef.m_bShowVal2 = DEFPROPS.GetBool("SHOWVAL2");
			// Mapping switches are stored as text, so only an exact "1" after trimming enables
			// them; "0", blank or "Y" all leave them off.
			propDef.m_bMappingWG = DEFPROPS.GetTrim("WG2CUST") == "1";
			propDef.m_bMappingArtikelart = DEFPROPS.GetTrim("AART2CUST") == "1";
			propDef.m_bMappingFarbe = DEFPROPS.GetTrim("FARB2CUST") == "1";
			propDef.m_bMappingSignal = DEFPROPS.GetTrim("FKEN2CUST") == "1";
			propDef.m_bMappingForm = DEFPROPS.GetTrim("FORM2CUST") == "1";
			propDef.m_bMappingLieferant = DEFPROPS.GetTrim("LIEF2CUST") == "1";
			propDef.m_bMappingMaterial = DEFPROPS.GetTrim("MAT2CUST") == "1";
			propDef.m_bMappingPreisklasse = DEFPROPS.GetTrim("PRKL2CUST") == "1";
			propDef.m_bMappingSaison = DEFPROPS.GetTrim("SAIS2CUST") == "1";
			propDef.m_bMappingWeite = DEFPROPS.GetTrim("WEIT2CUST") == "1";
			propDef.m_bMappingZielgruppe = DEFPROPS.GetTrim("ZIEL2CUST") == "1";
			propDef.m_bMappingHerkunft = DEFPROPS.GetTrim("HERK2CUST") == "1";
			propDef.m_bTranslate = DEFPROPS.GetBool("TRANSLATE");
			propDef.m_strList_ID=DEFPROPS.GetTrim("COLL_ID");
			// A list counts only when MITLISTE is set and COLL_ID is non-empty and found in
			// DEFCOLLS; in every other case both values are reset so callers see no list.
			if(propDef.m_bMitListe && propDef.m_strList_ID!=String.Empty)
			{
				// m_strList_ID muss in den Listen vorhanden sein
				if(DEFCOLLS.HISSeek(propDef.m_strList_ID) != DBCode.__r4success)
				{
					propDef.m_bMitListe=false;
					propDef.m_strList_ID="";
				}
			}
			else
			{
				propDef.m_bMitListe=false;
				propDef.m_strList_ID="";
			}
			return propDef;
		}

		/// <summary>
		/// Finds the first enabled mapping for an article, writes its key and values into the ref
		/// parameters and returns true; returns false and leaves them unchanged when nothing
		/// matches. The order is WG, article type, colour, signals 1 to 4, form, brand,
		/// manufacturer, supplier, material, price class, season, width, target group, origin. Only
		/// the WG branch fills slistValues1; the other branches leave it as the caller passed it.
		/// </summary>
		public bool getMapping4Export(
			ref string strKey,
			ref string strValue1, ref SortedList<string, string> slistValues1, ref string strValue2,
			string strWG,
			int iArtikelart,
			int iFarbe,
			string strSignal1, string strSignal2, string strSignal3, string strSignal4,
			int iForm,
			string strMarke, string strHersteller, string strLieferant,
			int iMaterial,
			int iPreisklasse,
			int iSaison,
			int iWeite,
			string strZielgruppe,
			string strHerkunft,
			string[] vstrShopZusatzsprachen)
		{
			// Lese alle ids von lieferern, herstellern und marken aus, 
			// zu sätzlich kann es für zweit und drittname noch einträge 
			// geben, das alles soll dann auf unter und oberbegriff 
			// überprüft werden. Dies reduziert zwar die trefferquote, 
			// ist allerdings performanter.
			// Was wäre sonst, wenn sich bei 1000 einträgen im customer 
			// mapping die marke ändert(eine liste mit 1000 itemID lesen 
			// zu müssen ist performancetechnisch für 2cent ).
			int iMarke = strMarke.Trim() == String.Empty? 0 : Convert.ToInt32(strMarke.Trim());
			// Blank IDs become 0; any other text must be an integer, or Convert.ToInt32 throws a
			// FormatException.
			int iHersteller = strHersteller.Trim() == String.Empty? 0 : Convert.ToInt32(strHersteller.Trim());
			int iLieferant = strLieferant.Trim() == String.Empty? 0 : Convert.ToInt32(strLieferant.Trim());
			// Without translation enabled, the language list is dropped, so no CUSTLANG reads
			// happen and cached values carry no translations.
			if(!m_bTranslate)
				vstrShopZusatzsprachen = null;

			// When the lookup returns true, the cache holds a non-null entry for that value, so
			// the indexer reads below cannot miss.
			if (m_bMappingWG
				&& getMapping4Export(strWG, ref m_slistMappingWG,
				"WG2CUST", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingWG[strWG].Key;
				strValue1 = m_slistMappingWG[strWG].Value1;
				slistValues1 = m_slistMappingWG[strWG].Values1;
				strValue2 = m_slistMappingWG[strWG].Value2;
				return true;
			}
			// Negative numeric attribute values are treated as unset and skipped; season below
			// uses -2 as its lower limit instead.
			if (m_bMappingArtikelart
				&& iArtikelart >= 0
				&& getMapping4Export(iArtikelart,
				ref m_slistMappingArtikelart,
				"AART2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingArtikelart[iArtikelart].Key;
				strValue1 = m_slistMappingArtikelart[iArtikelart].Value1;
				strValue2 = m_slistMappingArtikelart[iArtikelart].Value2;
				return true;
			}
			if (m_bMappingFarbe
				&& iFarbe >= 0
				&& getMapping4Export(iFarbe, ref m_slistMappingFarbe,
				"FARB2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingFarbe[iFarbe].Key;
				strValue1 = m_slistMappingFarbe[iFarbe].Value1;
				strValue2 = m_slistMappingFarbe[iFarbe].Value2;
				return true;
			}
			// First pass tries the non-empty signals 1 to 4 in order.
			if (m_bMappingSignal
				&& strSignal1 != String.Empty
				&& getMapping4Export(strSignal1,
				ref m_slistMappingSignal, "FKEN2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingSignal[strSignal1].Key;
				strValue1 = m_slistMappingSignal[strSignal1].Value1;
				strValue2 = m_slistMappingSignal[strSignal1].Value2;
				return true;
			}
			if (m_bMappingSignal
				&& strSignal2 != String.Empty
				&& getMapping4Export(strSignal2,
				ref m_slistMappingSignal, "FKEN2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingSignal[strSignal2].Key;
				strValue1 = m_slistMappingSignal[strSignal2].Value1;
				strValue2 = m_slistMappingSignal[strSignal2].Value2;
				return true;
			}
			if (m_bMappingSignal
				&& strSignal3 != String.Empty
				&& getMapping4Export(strSignal3,
				ref m_slistMappingSignal, "FKEN2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingSignal[strSignal3].Key;
				strValue1 = m_slistMappingSignal[strSignal3].Value1;
				strValue2 = m_slistMappingSignal[strSignal3].Value2;
				return true;
			}
			if (m_bMappingSignal
				&& strSignal4 != String.Empty
				&& getMapping4Export(strSignal4,
				ref m_slistMappingSignal, "FKEN2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingSignal[strSignal4].Key;
				strValue1 = m_slistMappingSignal[strSignal4].Value1;
				strValue2 = m_slistMappingSignal[strSignal4].Value2;
				return true;
			}
			// Second pass, reached only when no non-empty signal matched: an empty signal is
			// looked up as the blank-padded key, so a mapping stored under a blank number serves
			// as a fallback. For example, signals "A", "", "", "" with no mapping for "A" end up
			// looking up the blank key here.
			if (m_bMappingSignal
				&& strSignal1 == String.Empty
				&& getMapping4Export(strSignal1,
				ref m_slistMappingSignal, "FKEN2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingSignal[strSignal1].Key;
				strValue1 = m_slistMappingSignal[strSignal1].Value1;
				strValue2 = m_slistMappingSignal[strSignal1].Value2;
				return true;
			}
			if (m_bMappingSignal
				&& strSignal2 == String.Empty
				&& getMapping4Export(strSignal2,
				ref m_slistMappingSignal, "FKEN2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingSignal[strSignal2].Key;
				strValue1 = m_slistMappingSignal[strSignal2].Value1;
				strValue2 = m_slistMappingSignal[strSignal2].Value2;
				return true;
			}
			if (m_bMappingSignal
				&& strSignal3 == String.Empty
				&& getMapping4Export(strSignal3,
				ref m_slistMappingSignal, "FKEN2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingSignal[strSignal3].Key;
				strValue1 = m_slistMappingSignal[strSignal3].Value1;
				strValue2 = m_slistMappingSignal[strSignal3].Value2;
				return true;
			}
			if (m_bMappingSignal
				&& strSignal4 == String.Empty
				&& getMapping4Export(strSignal4,
				ref m_slistMappingSignal, "FKEN2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingSignal[strSignal4].Key;
				strValue1 = m_slistMappingSignal[strSignal4].Value1;
				strValue2 = m_slistMappingSignal[strSignal4].Value2;
				return true;
			}
			if (m_bMappingForm
				&& iForm >= 0
				&& getMapping4Export(iForm, ref m_slistMappingForm,
				"FORM2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingForm[iForm].Key;
				strValue1 = m_slistMappingForm[iForm].Value1;
				strValue2 = m_slistMappingForm[iForm].Value2;
				return true;
			}
			// Brand, manufacturer and supplier share the supplier mapping table; each positive ID
			// is tried in that order before any zero ID.
			if (m_bMappingLieferant
				&& iMarke > 0
				&& getMapping4Export(iMarke, ref m_slistMappingLieferant,
				"LIEF2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingLieferant[iMarke].Key;
				strValue1 = m_slistMappingLieferant[iMarke].Value1;
				strValue2 = m_slistMappingLieferant[iMarke].Value2;
				return true;
			}
			if (m_bMappingLieferant
				&& iHersteller > 0
				&& getMapping4Export(iHersteller,
				ref m_slistMappingLieferant,
				"LIEF2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingLieferant[iHersteller].Key;
				strValue1 = m_slistMappingLieferant[iHersteller].Value1;
				strValue2 = m_slistMappingLieferant[iHersteller].Value2;
				return true;
			}
			if (m_bMappingLieferant
				&& iLieferant > 0
				&& getMapping4Export(iLieferant,
				ref m_slistMappingLieferant,
				"LIEF2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingLieferant[iLieferant].Key;
				strValue1 = m_slistMappingLieferant[iLieferant].Value1;
				strValue2 = m_slistMappingLieferant[iLieferant].Value2;
				return true;
			}
			// Zero IDs, including those that were blank, are looked up as 0 only after every
			// positive ID failed.
			if (m_bMappingLieferant
				&& iMarke == 0
				&& getMapping4Export(iMarke, ref m_slistMappingLieferant,
				"LIEF2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingLieferant[iMarke].Key;
				strValue1 = m_slistMappingLieferant[iMarke].Value1;
				strValue2 = m_slistMappingLieferant[iMarke].Value2;
				return true;
			}
			if (m_bMappingLieferant
				&& iHersteller == 0
				&& getMapping4Export(iHersteller,
				ref m_slistMappingLieferant,
				"LIEF2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingLieferant[iHersteller].Key;
				strValue1 = m_slistMappingLieferant[iHersteller].Value1;
				strValue2 = m_slistMappingLieferant[iHersteller].Value2;
				return true;
			}
			if (m_bMappingLieferant
				&& iLieferant == 0
				&& getMapping4Export(iLieferant,
				ref m_slistMappingLieferant,
				"LIEF2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingLieferant[iLieferant].Key;
				strValue1 = m_slistMappingLieferant[iLieferant].Value1;
				strValue2 = m_slistMappingLieferant[iLieferant].Value2;
				return true;
			}
			if (m_bMappingMaterial
				&& iMaterial >= 0
				&& getMapping4Export(iMaterial,
				ref m_slistMappingMaterial, "MAT2CUST", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingMaterial[iMaterial].Key;
				strValue1 = m_slistMappingMaterial[iMaterial].Value1;
				strValue2 = m_slistMappingMaterial[iMaterial].Value2;
				return true;
			}
			if (m_bMappingPreisklasse
				&& iPreisklasse >= 0
				&& getMapping4Export(iPreisklasse,
				ref m_slistMappingPreisklasse,
				"PRKL2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingPreisklasse[iPreisklasse].Key;
				strValue1 = m_slistMappingPreisklasse[iPreisklasse].Value1;
				strValue2 = m_slistMappingPreisklasse[iPreisklasse].Value2;
				return true;
			}
			// Season accepts -1 and -2 as well as non-negative values.
			if (m_bMappingSaison
				&& iSaison >= -2
				&& getMapping4Export(iSaison, ref m_slistMappingSaison,
				"SAIS2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingSaison[iSaison].Key;
				strValue1 = m_slistMappingSaison[iSaison].Value1;
				strValue2 = m_slistMappingSaison[iSaison].Value2;
				return true;
			}
			if (m_bMappingWeite
				&& iWeite >= 0
				&& getMapping4Export(iWeite, ref m_slistMappingWeite,
				"WEIT2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingWeite[iWeite].Key;
				strValue1 = m_slistMappingWeite[iWeite].Value1;
				strValue2 = m_slistMappingWeite[iWeite].Value2;
				return true;
			}
			// Target group and origin are looked up without any emptiness check.
			if (m_bMappingZielgruppe
				&& getMapping4Export(strZielgruppe, ref m_slistMappingZielgruppe,
				"ZIEL2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingZielgruppe[strZielgruppe].Key;
				strValue1 = m_slistMappingZielgruppe[strZielgruppe].Value1;
				strValue2 = m_slistMappingZielgruppe[strZielgruppe].Value2;
				return true;
			}
			if (m_bMappingHerkunft
				&& getMapping4Export(strHerkunft, ref m_slistMappingHerkunft,
				"HERK2CUS", vstrShopZusatzsprachen))
			{
				strKey = m_slistMappingHerkunft[strHerkunft].Key;
				strValue1 = m_slistMappingHerkunft[strHerkunft].Value1;
				strValue2 = m_slistMappingHerkunft[strHerkunft].Value2;
				return true;
			}
			return false;
		}

		/// <summary>
		/// String overload: forwards to the shared lookup with an unused numeric list.
		/// </summary>
		private bool getMapping4Export(
			string strHisAttri,
			ref SortedList<string, CustPropValues> slistMapping, 
			string strDatei,
			string[] vstrShopZusatzsprachen)
		{
			SortedList<int, CustPropValues> slistMappingInt = null;
			return getMapping4Export(strHisAttri, ref slistMapping, 0, ref slistMappingInt,
				true, strDatei, vstrShopZusatzsprachen);
		}
		/// <summary>
		/// Numeric overload: forwards to the shared lookup with an unused string list.
		/// </summary>
		private bool getMapping4Export(
			int iHisAttri,
			ref SortedList<int, CustPropValues> slistMapping, 
			string strDatei,
			string[] vstrShopZusatzsprachen)
		{
			SortedList<string, CustPropValues> slistMappingString = null;
			return getMapping4Export(null, ref slistMappingString, iHisAttri, ref slistMapping,
				false, strDatei, vstrShopZusatzsprachen);
		}
		/// <summary>
		/// Shared lookup for both key kinds; bString selects which key and list are used. On a
		/// cache miss it seeks the attribute's mapping table by padded number plus property ID,
		/// resolves the stored KEY through DummyHJMFunktion and caches the result. Whatever the
		/// outcome, the value ends up in the cache, null on failure, so each attribute value
		/// reaches the database at most once per instance. As the cache key is only the attribute
		/// value, translations from the first lookup are returned to later calls whatever languages
		/// they pass.
		/// </summary>
		private bool getMapping4Export(
			string strHisAttri, ref SortedList<string, CustPropValues> slistMappingStr, 
			int iHisAttri, ref SortedList<int, CustPropValues> slistMappingNum,
			bool bString,
			string strDatei,
			string[] vstrZusatzsprachen)
		{
			// Lists are created here and written back through ref, which is how the caller's field
			// gets its cache.
			if (bString && slistMappingStr == null)
				slistMappingStr = new SortedList<string, CustPropValues>();
			if (!bString && slistMappingNum == null)
				slistMappingNum = new SortedList<int, CustPropValues>();

			if ((bString && !slistMappingStr.ContainsKey(strHisAttri))
				|| (!bString && !slistMappingNum.ContainsKey(iHisAttri)))
			{
				using (DBDatei MERKAL = new DBDatei(strDatei))
				{
					if(MERKAL.isValid() && MERKAL.select(strDatei)==DBCode.__r4success)
					{
						string strNummer = "";
						// The key must match the stored width of NUMMER. Strings are padded right
						// with blanks, and numbers are zero-padded on the left. For example, with
						// a NUMMER width of 4 the inner Format builds "{0:D04}", and 7 becomes
						// "0007"; a negative number gets one digit less, so -2 becomes "-002".
						if (bString)
							strNummer = strHisAttri.PadRight(MERKAL.GetStr("NUMMER").Length);
						else
							strNummer = String.Format(String.Format("{{0:D0{0}}}", MERKAL.GetStr("NUMMER").Length - (iHisAttri < 0 ? 1 : 0)),
								iHisAttri);
						// The seek key is the padded attribute number followed by this
						// definition's ID.
						if(!String.IsNullOrEmpty(strNummer)
							&& MERKAL.HISSeek(strNummer+m_strID)==DBCode.__r4success)
						{
							string strKey = MERKAL.GetTrim("KEY");
							// A blank KEY counts as no mapping.
							if (strKey != String.Empty)
							{
								string strValue1 = "";
								SortedList<string, string> slistValues1 = null;
								string strValue2 = "";
								// A mapping is cached only when CUSTPROP has the entry and its
								// VALUE is non-empty.
								if (DummyHJMFunktion(m_strList_ID, strKey,
									ref strValue1, ref slistValues1, ref strValue2,
									vstrZusatzsprachen) && strValue1 != String.Empty)
								{
	                                // Numeric properties store keys in integer form, e.g. "0042"
	                                // becomes "42"; keys that do not parse as an int are kept
	                                // unchanged.
	                                if (m_strDatatype == Artikel.AI_Artikel.CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_NUM)
	                                {
	                                    try
	                                    {
	                                        strKey = String.Format("{0}", Convert.ToInt32(strKey));
	                                    }
	                                    catch { }
	                                }
									if (bString)
										slistMappingStr.Add(strHisAttri, new CustPropValues(
											strKey,
											strValue1, slistValues1, strValue2));
									else
										slistMappingNum.Add(iHisAttri, new CustPropValues(
											strKey,
											strValue1, slistValues1, strValue2));
								}
							}
						}
					}
					MERKAL.close();
					MERKAL.Dispose();
				}
			}

			// Misses are recorded as null so repeated calls for the same value skip the database.
			if (bString)
			{
				if (!slistMappingStr.ContainsKey(strHisAttri))
					slistMappingStr.Add(strHisAttri, null);
				return slistMappingStr[strHisAttri] != null;
			}
			else
			{
				if (!slistMappingNum.ContainsKey(iHisAttri))
					slistMappingNum.Add(iHisAttri, null);
				return slistMappingNum[iHisAttri] != null;
			}
		}
		/// <summary>
		/// Looks up the value pair for a key in list strCollID from CUSTPROP and, if languages are
		/// given, its translations from CUSTLANG. Returns true only when CUSTPROP has the entry;
		/// the ref values are reset first, so on failure they are empty strings and a null list.
		/// </summary>
		private bool DummyHJMFunktion(string strCollID, string strKey,
			ref string strValue1, ref SortedList<string, string> slistValues1, ref string strValue2,
			string[] vstrZusatzsprachen)
		{
			Boolean bRetVal=false;
			strValue1 = "";
			strValue2 = "";
			slistValues1 = null;

			using (DBDatei CUSTPROP = new DBDatei("CUSTPROP"))
			{
				if (CUSTPROP.isValid() && CUSTPROP.select("CUSTPROP") == DBCode.__r4success
					&& CUSTPROP.HISSeek(strCollID + strKey) == DBCode.__r4success)
				{
					strValue1 = CUSTPROP.GetTrim("VALUE");
					strValue2 = CUSTPROP.GetTrim("VALUE2");
					bRetVal = true;
				}
				CUSTPROP.close();
			}

			// Every requested language gets an entry, empty when CUSTLANG has no translation, so
			// callers can index by language without checks. A duplicate language code makes Add
			// throw. Translations are read even when CUSTPROP had no entry.
			if (vstrZusatzsprachen != null && vstrZusatzsprachen.Length > 0)
			{
				slistValues1 = new SortedList<string, string>();
				foreach (string strZusatzsprache in vstrZusatzsprachen)
					slistValues1.Add(strZusatzsprache, "");

				using (DBDatei CUSTLANG = new DBDatei("CUSTLANG"))
				{
					if (CUSTLANG.isValid() && CUSTLANG.select("CUSTLANG") == DBCode.__r4success)
					{
						foreach (string strZusatzsprache in vstrZusatzsprachen)
							if (CUSTLANG.HISSeek(strCollID + strKey + strZusatzsprache) == DBCode.__r4success)
								slistValues1[strZusatzsprache] = CUSTLANG.GetTrim("VALUE");
					}
					CUSTLANG.close();
				}
			}

			return bRetVal;
		}

		/// <summary>
		/// Result of one successful mapping lookup as stored in the caches; it has no setters, and
		/// Values1 is null when no languages were requested.
		/// </summary>
		private class CustPropValues
		{
			private string m_strKey;
			private string m_strValue1;
			private SortedList<string, string> m_slistValues1;
			private string m_strValue2;
			public CustPropValues(string strKey,
				string strValue1, SortedList<string, string> slistValues1, string strValue2)
			{
				m_strKey = strKey;
				m_strValue1 = strValue1;
				m_slistValues1 = slistValues1;
				m_strValue2 = strValue2;
			}

			public string Key
			{
				get
				{
					return m_strKey;
				}
			}
			public string Value1
			{
				get
				{
					return m_strValue1;
				}
			}
			public SortedList<string, string> Values1
			{
				get
				{
					return m_slistValues1;
				}
			}
			public string Value2
			{
				get
				{
					return m_strValue2;
				}
			}
		}
	}
}
