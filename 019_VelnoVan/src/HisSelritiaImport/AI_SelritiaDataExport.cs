/*
 * Holds export data for articles in memory. AI_SelritiaDataExport carries a flag and two sorted
 * lists: one maps an int row number to an article object, and the other maps a string key to an
 * int row number. The int values of the second list are the same type as the keys of the first, so
 * a string key can lead to a row and that row to its article. AI_SelritiaShopArtikel is a plain
 * record of text fields, with size arrays fixed at 40 slots and an image array at 5 slots, all set
 * to empty strings by its constructor. No member here checks, converts or links data, so callers
 * that fill both lists must keep them consistent themselves.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using System.Xml.XPath;
using System.Data.SqlClient;
using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;
using RestSharp;


namespace HisSelritiaImport
{
    /// <summary>
    /// Container for one export run; it only stores state, and every member is a plain get/set over
    /// its field.
    /// </summary>
    public class AI_SelritiaDataExport 
    {
        /// <summary>
        /// Starts false; nothing in this class reads or acts on it.
        /// </summary>
        private bool m_bUpdate = false;
        public bool Update
        {
            get
            {
                return m_bUpdate;
            }
            set
            {
                m_bUpdate = value;
            }
        }

        /// <summary>
        /// SortedList keeps its keys in ascending numeric order, so enumeration follows row number;
        /// Add with a key already present throws ArgumentException, while the indexer setter
        /// replaces the entry.
        /// </summary>
        private SortedList<int, AI_SelritiaShopArtikel> m_slistShopArtikel = new SortedList<int, AI_SelritiaShopArtikel>();
        public SortedList<int, AI_SelritiaShopArtikel> ListeZeilenNrShopArtikel
        {
            get
            {
                return m_slistShopArtikel;
            }
            // Replaces the whole list; the reverse list below is not touched, so its row numbers
            // may then point at entries that no longer exist.
            set
            {
                m_slistShopArtikel = value;
            }
        }

        /// <summary>
        /// String keys are ordered by the default string comparer, which is culture-sensitive and
        /// case-sensitive, so "a1" and "A1" are separate keys; a null key throws.
        /// </summary>
        private SortedList<string, int> m_slistArtikelNrFarbeZeilenNr = new SortedList<string, int>();
        public SortedList<string, int> ListeArtikelNr4HIS_ZeilenNr
        {
            get
            {
                return m_slistArtikelNrFarbeZeilenNr;
            }
            set
            {
                m_slistArtikelNrFarbeZeilenNr = value;
            }
        }
    }

    /// <summary>
    /// One article record whose per-size data lives in parallel string arrays that share the length
    /// AnzGroessenMax.
    /// </summary>
    public class AI_SelritiaShopArtikel
    {
        /// <summary>
        /// Static with no setter, so the image slot count is 5 for every instance; static fields
        /// are set before any instance field initializer runs, so the arrays below see this value.
        /// </summary>
        private static int m_iAnzSpalten_Bild = 5;
        public static int AnzSpalten_Bild
        {
            get
            {
                return m_iAnzSpalten_Bild;
            }
        }

        /// <summary>
        /// Upper bound of size slots: each per-size array gets exactly 40 entries at construction,
        /// and writing index 40 or more throws IndexOutOfRangeException.
        /// </summary>
        private static int m_iAnzGroessenMax = 40;
        public static int AnzGroessenMax
        {
            get
            {
                return m_iAnzGroessenMax;
            }
        }

        private string m_strArtikelBez = "";
        private string m_strBeschreibung = "";
        private string m_strArtikelNr = "";
        /// <summary>
        /// Starts empty and is not filled by the constructor; the int[] values must be created by
        /// whoever adds entries, since nothing here allocates or sizes them.
        /// </summary>
        private SortedList<string, int[]> m_slistWarenbestand = new SortedList<string, int[]>();
        /// <summary>
        /// Same length as the price and Groessen arrays, so one index can be used across all of
        /// them; for example, index 3 reads Groessen[3], EAN_GTIN[3] and VKPreis_Brutto[3].
        /// </summary>
        private string[] m_vstrEAN_GTIN = new string[m_iAnzGroessenMax];
        private string m_strSKU = "";
        private string m_strHerstellerNr = "";
        private string m_strHersteller_Marke = "";
        /// <summary>
        /// Prices are kept as text with no parsing or culture handling, so "19,99" and "19.99" are
        /// both stored exactly as given.
        /// </summary>
        private string[] m_vstrVKPreis_Netto = new string[m_iAnzGroessenMax];
        private string[] m_vstrVKPreis_Brutto = new string[m_iAnzGroessenMax];
        private string[] m_vstrUVP_Brutto = new string[m_iAnzGroessenMax];
        private string m_strArtikelKategorien = "";
        /// <summary>
        /// Weights and dimensions are raw strings; the unit for the weights is held separately in
        /// Gewichtseinheit, and no conversion happens here.
        /// </summary>
        private string m_strNettogewicht = "";
        private string m_strGewichtseinheit = "";
        private string m_strBruttogewicht = "";
        private string m_strLieferdauer_Tage = "";
        private string m_strVolumen_m3 = "";
        private string m_strLaenge_cm = "";
        private string m_strBreite_cm = "";
        private string m_strTiefe_cm = "";
        private string m_strHoehe_cm = "";
        /// <summary>
        /// Five image slots, matching AnzSpalten_Bild.
        /// </summary>
        private string[] m_vstrBilder = new string[m_iAnzSpalten_Bild];
        private string m_strFarbe = "";
        private string m_strSaisonname = "";
        private string m_strFilialNr = "";
        private string m_strHauptwarengruppenName = "";
        private string m_strWarengruppenName = "";
        private string m_strMaterialName = "";
        private string m_strHerstellerFarbname = "";
        private string m_strHauptwarengruppe = "";
        private string m_strWarengruppe = "";
        private string[] m_vstrGroesse = new string[m_iAnzGroessenMax];


        /// <summary>
        /// Fills every slot with "" so a fresh instance never exposes null in its arrays; without
        /// these loops every element would be null, because new string[n] starts with nulls.
        /// </summary>
        public AI_SelritiaShopArtikel()
        {
            for(int i = 0; i < m_iAnzGroessenMax; i++)
            {
                m_vstrEAN_GTIN[i] = "";
            }
            for (int i = 0; i < m_iAnzGroessenMax; i++)
            {
                m_vstrVKPreis_Netto[i] = "";
            }
            for (int i = 0; i < m_iAnzGroessenMax; i++)
            {
                m_vstrVKPreis_Brutto[i] = "";
            }
            for (int i = 0; i < m_iAnzGroessenMax; i++)
            {
                m_vstrUVP_Brutto[i] = "";
            }
            // Uses the image count, not the size maximum, because m_vstrBilder has only 5 slots;
            // looping to 40 here would throw.
            for (int i = 0; i < m_iAnzSpalten_Bild; i++)
            {
                m_vstrBilder[i] = "";
            }
            for (int i = 0; i < m_iAnzGroessenMax; i++)
            {
                m_vstrGroesse[i] = "";
            }

        }

        public string ArtikelBez
        {
            get
            {
                return m_strArtikelBez;
            }
            set
            {
                m_strArtikelBez = value;
            }
        }

        public string Beschreibung
        {
            get
            {
                return m_strBeschreibung;
            }
            set
            {
                m_strBeschreibung = value;
            }
        }

        public string ArtikelNr
        {
            get
            {
                return m_strArtikelNr;
            }
            set
            {
                m_strArtikelNr = value;
            }
        }

        /// <summary>
        /// Returns the live list, so changes a caller makes through the getter change this article
        /// directly.
        /// </summary>
        public SortedList<string, int[]> Warenbestand
        {
            get
            {
                return m_slistWarenbestand;
            }
            set
            {
                m_slistWarenbestand = value;
            }
        }

        public string[] EAN_GTIN
        {
            get
            {
                return m_vstrEAN_GTIN;
            }
            // Accepts any array without a length check or filling, so a replacement may be shorter
            // than 40 or hold nulls, unlike the constructor's array.
            set
            {
                m_vstrEAN_GTIN = value;
            }
        }

        public string SKU
        {
            get
            {
                return m_strSKU; 
            }
            set
            {
                m_strSKU = value;
            }
        }

        public string HerstellerNr
        {
            get
            {
                return m_strHerstellerNr;
            }
            set
            {
                m_strHerstellerNr = value;
            }
        }

        public string Hersteller_Marke
        {
            get
            {
                return m_strHersteller_Marke;
            }
            set
            {
                m_strHersteller_Marke = value;
            }
        }

        /// <summary>
        /// Same rules as EAN_GTIN: the getter hands out the live array and the setter swaps it
        /// unchecked.
        /// </summary>
        public string[] VKPreis_Netto
        {
            get
            {
                return m_vstrVKPreis_Netto;
            }
            set
            {
                m_vstrVKPreis_Netto = value;
            }
        }

        public string[] VKPreis_Brutto
        {
            get
            {
                return m_vstrVKPreis_Brutto;
            }
            set
            {
                m_vstrVKPreis_Brutto = value;
            }
        }

        public string[] UVP_Brutto
        {
            get
            {
                return m_vstrUVP_Brutto;
            }
            set
            {
                m_vstrUVP_Brutto = value;
            }
        }

        public string ArtikelKategorien
        {
            get
            {
                return m_strArtikelKategorien;
            }
            set
            {
                m_strArtikelKategorien = value;
            }
        }

        public string Nettogewicht
        {
            get
            {
                return m_strNettogewicht;
            }
            set
            {
                m_strNettogewicht = value;
            }
        }

        public string Gewichtseinheit
        {
            get
            {
                return m_strGewichtseinheit;
            }
            set
            {
                m_strGewichtseinheit = value;
            }
        }

        public string Bruttogewicht
        {
            get
            {
                return m_strBruttogewicht;
            }
            set
            {
                m_strBruttogewicht = value;
            }
        }

        public string Lieferdauer_Tage
        {
            get
            {
                return m_strLieferdauer_Tage;
            }
            set
            {
                m_strLieferdauer_Tage = value;
            }
        }

        public string Volumen_m3
        {
            get
            {
                return m_strVolumen_m3;
            }
            set
            {
                m_strVolumen_m3 = value;
            }
        }

        public string Laenge_cm
        {
            get
            {
                return m_strLaenge_cm;
            }
            set
            {
                m_strLaenge_cm = value;
            }
        }

        public string Breite_cm
        {
            get
            {
                return m_strBreite_cm;
            }
            set
            {
                m_strBreite_cm = value;
            }
        }

        public string Tiefe_cm
        {
            get
            {
                return m_strTiefe_cm;
            }
            set
            {
                m_strTiefe_cm = value;
            }
        }

        public string Hoehe_cm
        {
            get
            {
                return m_strHoehe_cm;
            }
            set
            {
                m_strHoehe_cm = value;
            }
        }

        /// <summary>
        /// Replacing this array can change its length away from AnzSpalten_Bild, since nothing
        /// enforces the 5-slot count after construction.
        /// </summary>
        public string[] Bilder
        {
            get
            {
                return m_vstrBilder;
            }
            set
            {
                m_vstrBilder = value;
            }
        }

        public string Farbe
        {
            get
            {
                return m_strFarbe;
            }
            set
            {
                m_strFarbe = value;
            }
        }

        public string Saisonname
        {
            get
            {
                return m_strSaisonname;
            }
            set
            {
                m_strSaisonname = value;
            }
        }

        public string FilialNr
        {
            get
            {
                return m_strFilialNr;
            }
            set
            {
                m_strFilialNr = value;
            }
        }

        public string HauptwarengruppenName
        {
            get
            {
                return m_strHauptwarengruppenName;
            }
            set
            {
                m_strHauptwarengruppenName = value;
            }
        }

        public string WarengruppenName
        {
            get
            {
                return m_strWarengruppenName;
            }
            set
            {
                m_strWarengruppenName = value;
            }
        }

        public string MaterialName
        {
            get
            {
                return m_strMaterialName;
            }
            set
            {
                m_strMaterialName = value;
            }
        }

        public string HerstellerFarbname
        {
            get
            {
                return m_strHerstellerFarbname;
            }
            set
            {
                m_strHerstellerFarbname = value;
            }
        }

        public string Hauptwarengruppe
        {
            get
            {
                return m_strHauptwarengruppe;
            }
            set
            {
                m_strHauptwarengruppe = value;
            }
        }

        public string Warengruppe
        {
            get
            {
                return m_strWarengruppe;
            }
            set
            {
                m_strWarengruppe = value;
            }
        }

        /// <summary>
        /// The size labels per slot; AnzahlGroessen is not updated when this array or its elements
        /// change.
        /// </summary>
        public string[] Groessen
        {
            get
            {
                return m_vstrGroesse;
            }
            set
            {
                m_vstrGroesse = value;
            }
        }

        /// <summary>
        /// Built on each read from the article number and brand; for ArtikelNr "12345" and
        /// Hersteller_Marke "Acme" it returns "12345 (Acme)", and with both still at "" it returns
        /// " ()".
        /// </summary>
        public string ArtikelInfo
        {
            get
            {
                return string.Format("{0} ({1})", m_strArtikelNr, m_strHersteller_Marke);
            }
        }

        /// <summary>
        /// Defaults to 0 and is not derived from Groessen; the setter takes any int, including
        /// negatives or values above AnzGroessenMax, so a loop bounded by it must check against the
        /// array length itself.
        /// </summary>
        private int m_iAnzGroessen;
        public int AnzahlGroessen
        {
            get
            {
                return m_iAnzGroessen;
            }
            set
            {
                m_iAnzGroessen = value;
            }
        }

        /// <summary>
        /// Has no initializer, so it is null until set, unlike the other string fields, which start
        /// as "".
        /// </summary>
        private string m_strArtikelNr4HIS;
        public string ArtikelNr4HIS
        {
            get
            {
                return m_strArtikelNr4HIS;
            }
            set 
            {
                m_strArtikelNr4HIS = value;
            }
        }
    }
}
