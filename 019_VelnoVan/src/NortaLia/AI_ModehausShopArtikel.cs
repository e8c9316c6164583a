/*
 * Holds one shop article's data: single text fields, four per-size string arrays and a stock table
 * of int arrays keyed by string. The constructor sets every slot of the per-size arrays to an
 * empty string, so an index read gives "" rather than null. AnzahlGroessen is a separate count
 * that is not tied to the array contents, and ArtikelInfo builds a display string from three of
 * the text fields.
 */
using System;
using System.Collections.Generic;

namespace NortaLia
{
    public class AI_ModehausShopArtikel
    {
        //Member-Variablen
        private int m_iAnzGroessen;
        /// <summary>
        /// Static and shared by all instances. The array initializers below read it, so each new
        /// article gets arrays with 40 slots, indices 0 to 39.
        /// </summary>
        private static int m_iAnzGroessenMax = 40;
        string m_strFilialNr = "";
        /// <summary>
        /// EAN_GTIN, VKPreis_Brutto, UVP_Brutto and Groessen start with the same length, so one
        /// index fits all four. If a setter assigns an array of another length, that index can go
        /// out of range for the others.
        /// </summary>
        string[] m_vstrEAN_GTIN = new string[m_iAnzGroessenMax];
        string[] m_vstrVKPreis_Brutto = new string[m_iAnzGroessenMax];
        string[] m_vstrUVP_Brutto = new string[m_iAnzGroessenMax];
        /// <summary>
        /// Starts empty, and the class never creates or sizes the int arrays, so their lengths are
        /// whatever callers store.
        /// </summary>
        SortedList<string, int[]> m_slistWarenbestand = new SortedList<string, int[]>();
        string m_strArtikelNr = "";
        string m_strGroesse = "";
        string[] m_vstrGroesse = new string[m_iAnzGroessenMax];
        string m_strFarbeLieferant = "";
        string m_strHersteller_Marke = "";
        string m_strWarengruppenName = "";
        string m_strFarbeLieferant_Nummer = "";
        string m_strFarbeLieferant_Name = "";

        /// <summary>
        /// New string arrays hold null elements. The four loops set each of the AnzGroessenMax
        /// slots to "", so a fresh article reads "" at any index from 0 to 39.
        /// </summary>
        public AI_ModehausShopArtikel()
        {
            for (int i = 0; i < AI_ModehausShopArtikel.AnzGroessenMax; i++)
            {
                m_vstrEAN_GTIN[i] = "";
            }

            for (int i = 0; i < AI_ModehausShopArtikel.AnzGroessenMax; i++)
            {
                m_vstrVKPreis_Brutto[i] = "";
            }

            for (int i = 0; i < AI_ModehausShopArtikel.AnzGroessenMax; i++)
            {
                m_vstrUVP_Brutto[i] = "";
            }

            for (int i = 0; i < AI_ModehausShopArtikel.AnzGroessenMax; i++)
            {
                m_vstrGroesse[i] = "";
            }
        }


        //Properties

        public static int AnzGroessenMax
        {
            // Has no setter, so the capacity stays 40 and matches the arrays the constructor
            // fills.
            get
            {
                return m_iAnzGroessenMax;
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

        public string[] EAN_GTIN
        {
            get
            {
                return m_vstrEAN_GTIN;
            }
            set
            {
                m_vstrEAN_GTIN = value;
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

        public string Groesse
        {
            get
            {
                return m_strGroesse;
            }
            set
            {
                m_strGroesse = value;
            }
        }

        /// <summary>
        /// Separate from the single Groesse string, so setting one leaves the other unchanged.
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
        
        public string FarbeLieferant
        {
            get
            {
                return m_strFarbeLieferant;
            }
            set
            {
                m_strFarbeLieferant = value;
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

        public string FarbeLieferant_Nummer
        {
            get
            {
                return m_strFarbeLieferant_Nummer;
            }
            set
            {
                m_strFarbeLieferant_Nummer = value;
            }
        }

        public string FarbeLieferant_Name
        {
            get
            {
                return m_strFarbeLieferant_Name;
            }
            set
            {
                m_strFarbeLieferant_Name = value;
            }
        }

        /// <summary>
        /// Computed on each read and not stored. For example, ArtikelNr "A1", FarbeLieferant "rot"
        /// and Hersteller_Marke "X" give "A1 / rot (X)". A new article with all fields empty gives
        /// " /  ()".
        /// </summary>
        public string ArtikelInfo
        {
            get
            {
                return String.Format("{0} / {1} ({2})", m_strArtikelNr, m_strFarbeLieferant, m_strHersteller_Marke);
            }
        }



        /// <summary>
        /// Starts at 0 and is changed only by callers. Nothing checks it against AnzGroessenMax or
        /// against how many array slots are filled.
        /// </summary>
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
    }
}
