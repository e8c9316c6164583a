using System;
using System.Collections.Generic;

namespace HisValtaliaImport
{
    /// <summary>
    /// Data holder for one article row, split by colour; every per-size array has AnzGroessenMax
    /// slots regardless of how many sizes the article really has.
    /// </summary>
    public class AI_ValtaliaShopArtikel
    {
        /// <summary>
        /// Maximale Anzahl der Größen je Artikel, bestimmt die Länge der Listen je Größe.
        /// </summary>
        static int m_iAnzGroessenMax = 40;

        /// <summary>
        /// Changing this only affects arrays created afterwards, since the field initializers read
        /// it at construction; existing instances keep their old array length, so set it before any
        /// article is built.
        /// </summary>
        public static int AnzGroessenMax
        {
            get { return AI_ValtaliaShopArtikel.m_iAnzGroessenMax; }
            set { AI_ValtaliaShopArtikel.m_iAnzGroessenMax = value; }
        }

        /// <summary>
        /// m_iAnzGroessen: Anzahl der Größen des Artikels
        /// </summary>
        private int m_iAnzGroessen;

        /// <summary>
        /// TABLE_ShopArtikel:
        /// </summary>
        private string m_strBestandskennzeichen = "";
        /// <summary>
        /// Per-size arrays start filled with null, not empty strings; only indices below
        /// AnzahlGroessen are meant to carry values, and readers must tolerate null in the rest.
        /// </summary>
        private string[] m_vstrEtikettnummer = new string[m_iAnzGroessenMax];       // (String[])
        private string m_strAbteilungsnummer = "";
        private string m_strHauptwarengruppenummer = "";
        private string m_strWarengruppenummer = "";
        private string m_strLieferantennummer = "";
        private string m_strZielgruppennummer = "";
        private string m_strModelleBezeichnung = "";
        private string m_strFarbeLieferant = "";
        private string m_strFarbnummer = "";
        private string m_strFormnummer = "";
        private string m_strMaterialnummer = "";
        private string m_strWareneingangsdatum = "";

        /// <summary>
        /// TABLE_ShopArtikelGroesse
        /// </summary>
        private string[] m_vstrGroessenBez = new string[m_iAnzGroessenMax];                                     // (String[])

        /// <summary>
        /// Assoziative Liste < Lieferantenname, Liste der Mengen je Groesse >
        /// </summary>
        private SortedList<string, int[]> m_slistMenge = new SortedList<string, int[]>();

        /// <summary>
        /// EkPreis, VkPreis, RedVkPreis and EtiPreis are indexed like GroessenBez, so index i in
        /// each refers to the same size.
        /// </summary>
        private string[] m_vstrEkPreis = new string[m_iAnzGroessenMax];     // (String[])
        private string[] m_vstrVkPreis = new string[m_iAnzGroessenMax];     // (String[])
        private string[] m_vstrRedVkPreis = new string[m_iAnzGroessenMax];
        private string[] m_vstrEtiPreis = new string[m_iAnzGroessenMax];    // (String[])

        /// <summary>
        /// TABLE_ShopDetail:
        /// </summary>
        private string m_strMwStSatz = "";
        private string m_strModelleNr = "";
        private string m_strKollektion = "";
        private string m_strSaison = "";
        private string m_strSaisonJahr = "";
        private string m_strLabelNummer = "";
        private string m_strLabelBezeichnung = "";

        /// <summary>
        /// TABLE_FARBE_IN_HIS
        /// </summary>
        private string m_strArtikelNr4HIS = "";
        private string m_strFarbeLieferant_Nummer = "";
        private string m_strFarbeLieferant_Name = "";

        /// <summary>
        /// Konstruktor
        /// </summary>
        public AI_ValtaliaShopArtikel()
        {
        }


        public string Bestandskennzeichen
        {
            get { return m_strBestandskennzeichen; }
            set { m_strBestandskennzeichen = value; }
        }


        /// <summary>
        /// Pro Zeile (Artikel getrennt nach Farben) können maximal AnzGroessenMax Etikettnummern abgelegt werden.
        /// </summary>
        public string[] Etikettnummer
        {
            get { return m_vstrEtikettnummer; }
            set { m_vstrEtikettnummer = value; }
        }


        /// <summary>
        /// Ab hier: Infos zu Abteilungs-, Warengruppen-, Lieferanten- und Zielgruppennummer.
        /// </summary>
        public string Abteilungsnummer
        {
            get { return m_strAbteilungsnummer; }
            set { m_strAbteilungsnummer = value; }
        }

        public string Hauptwarengruppenummer
        {
            get { return m_strHauptwarengruppenummer; }
            set { m_strHauptwarengruppenummer = value; }
        }

        public string Warengruppenummer
        {
            get { return m_strWarengruppenummer; }
            set { m_strWarengruppenummer = value; }
        }

        public string Lieferantennummer
        {
            get { return m_strLieferantennummer; }
            set { m_strLieferantennummer = value; }
        }

        public string Zielgruppennummer
        {
            get { return m_strZielgruppennummer; }
            set { m_strZielgruppennummer = value; }
        }


        /// <summary>
        /// Modellbezeichnung und Farbe des Lieferanten
        /// </summary>
        public string ModelleBezeichnung
        {
            get { return m_strModelleBezeichnung; }
            set { m_strModelleBezeichnung = value; }
        }

        public string FarbeLieferant
        {
            get { return m_strFarbeLieferant; }
            set { m_strFarbeLieferant = value; }
        }

        /// <summary>
        /// FarbeNr, FormNr und MaterialNr
        /// </summary>
        public string Farbnummer
        {
            get { return m_strFarbnummer; }
            set { m_strFarbnummer = value; }
        }

        public string Formnummer
        {
            get { return m_strFormnummer; }
            set { m_strFormnummer = value; }
        }

        public string Materialnummer
        {
            get { return m_strMaterialnummer; }
            set { m_strMaterialnummer = value; }
        }


        public string Wareneingangsdatum
        {
            get { return m_strWareneingangsdatum; }
            set { m_strWareneingangsdatum = value; }
        }


        /// <summary>
        /// Bezeichnungen der Größen
        /// </summary>
        public string[] GroessenBez
        {
            get { return m_vstrGroessenBez; }
            set { m_vstrGroessenBez = value; }
        }


        /// <summary>
        /// Liste der Mengen-Anzahl pro Größe je Artikel.
        /// </summary>
        public SortedList<string, int[]> ListeMenge
        {
            // Each int array is indexed by size like GroessenBez; the list starts empty, and a
            // supplier key added twice throws, since SortedList rejects duplicate keys.
            get { return m_slistMenge; }
            set { m_slistMenge = value; }
        }


        /// <summary>
        /// Liste der Preise je Größe je Artikel
        /// </summary>
        public string[] EkPreis
        {
            get { return m_vstrEkPreis; }
            set { m_vstrEkPreis = value; }
        }

        public string[] VkPreis
        {
            get { return m_vstrVkPreis; }
            set { m_vstrVkPreis = value; }
        }

        public string[] RedVkPreis
        {
            get { return m_vstrRedVkPreis; }
            set { m_vstrRedVkPreis = value; }
        }

        public string[] EtiPreis
        {
            get { return m_vstrEtiPreis; }
            set { m_vstrEtiPreis = value; }
        }


        /// <summary>
        /// Mehrwersteuersatz zum Artikel
        /// </summary>
        public string MwStSatz
        {
            get { return m_strMwStSatz; }
            set { m_strMwStSatz = value; }
        }


        /// <summary>
        /// Modellenummer des Artikels
        /// </summary>
        public string ModelleNr
        {
            get { return m_strModelleNr; }
            set { m_strModelleNr = value; }
        }


        /// <summary>
        /// Kollektion, Saison, Saison-Jahr
        /// </summary>
        public string Kollektion
        {
            get { return m_strKollektion; }
            set { m_strKollektion = value; }
        }

        public string Saison
        {
            get { return m_strSaison; }
            set { m_strSaison = value; }
        }

        public string SaisonJahr
        {
            get { return m_strSaisonJahr; }
            set { m_strSaisonJahr = value; }
        }


        /// <summary>
        /// Label-Nummer und -Bezeichnung
        /// </summary>
        public string LabelNummer
        {
            get { return m_strLabelNummer; }
            set { m_strLabelNummer = value; }
        }

        public string LabelBezeichnung
        {
            get { return m_strLabelBezeichnung; }
            set { m_strLabelBezeichnung = value; }
        }


        /// <summary>
        /// Alle Infos zusammengenommen ergeben die ArtikelNr.
        /// Siehe: AI_ValtaliaShopArtikel.getArtikelNr4HIS
        /// </summary>
        public string ArtikelNr4HIS
        {
            get { return m_strArtikelNr4HIS; }
            set { m_strArtikelNr4HIS = value; }
        }


        /// <summary>
        /// Saison-Nummer ist Saison-Jahr gefolgt von der Saison, Saison-Name ist "Saison-Jahr-Saison".
        /// </summary>
        public string SaisonJahrNummer
        {
            // Plain concatenation with no separator, e.g. SaisonJahr "2014" and Saison "1" give
            // "20141"; with either part empty the result is just the other part.
            get { return m_strSaisonJahr + m_strSaison; }
        }
        public string SaisonJahrName
        {
            // Same parts with a hyphen, e.g. "2014-1"; an empty Saison still leaves the trailing
            // hyphen, as in "2014-".
            get { return m_strSaisonJahr + "-" + m_strSaison; }
        }


        /// <summary>
        /// Anzahl der Größen des Ursprungs
        /// </summary>
        public int AnzahlGroessen
        {
            // Not checked against AnzGroessenMax; a value above the array length leads to
            // out-of-range access for callers that loop up to it.
            get { return m_iAnzGroessen; }
            set { m_iAnzGroessen = value; }
        }


        /// <summary>
        /// Farbe des Lieferanten (Nummer und Name)
        /// </summary>
        public string FarbeLieferant_Nummer
        {
            get { return m_strFarbeLieferant_Nummer; }
            set { m_strFarbeLieferant_Nummer = value; }
        }
        public string FarbeLieferant_Name
        {
            get { return m_strFarbeLieferant_Name; }
            set { m_strFarbeLieferant_Name = value; }
        }

        /// <summary>
        /// Gibt ArtikelNr4HIS zusammengesetzt zurück
        /// </summary>
        public static string getArtikelNr4HIS(string strLieferantennummer, string strModelleNr,
                                              string strFarbeLieferant_Nummer, string strFarbeLieferant_Name, string strFormnummer)
        {
            // Composes supplier, model and colour with underscores, e.g. "123", "M45", colour
            // number "07", form "F2" give "123_M45_07_F2". The colour name stands in when the
            // colour number is null or empty. The form part, with its underscore, is left out
            // when the form is null or empty, e.g. "123_M45_07".
            return strLieferantennummer + "_" + strModelleNr + "_" +
                (!string.IsNullOrEmpty(strFarbeLieferant_Nummer) ? strFarbeLieferant_Nummer : strFarbeLieferant_Name) +
                ((strFormnummer != null && strFormnummer != string.Empty) ? "_" + strFormnummer : "");
        }
    }

    /// <summary>
    /// Pair of strings for one label number with check digit and its matching EAN ident; public
    /// fields and the parameterless constructor allow serializers to fill it.
    /// </summary>
    public class AI_ValtaliaShopArtikel_EAN_JSON
    {
        public string EtikettMitPZ;
        public string EanZuIdent;

        public AI_ValtaliaShopArtikel_EAN_JSON()
        {
        }
    }
}
