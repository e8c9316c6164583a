using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

using System.Xml.Serialization;

namespace HisValtaliaImport
{
    /// <summary>
    /// Holds the articles read for export, keyed by line number, together with the
    /// article-number-to-line-number map and the update flag; both lists are plain references that
    /// callers may replace.
    /// </summary>
    public class AI_ValtaliaDataExport
    {
        /// <summary>
        /// Flag: Update der Artikel
        /// </summary>
        private bool m_bUpdate = false;

        /// <summary>
        /// Merkt sich die Artikeldaten (ShopShopArtikel in C++-Implementierung)
        /// </summary>
        private SortedList<string, AI_ValtaliaShopArtikel> m_slistShopArtikel = new SortedList<string, AI_ValtaliaShopArtikel>();

        /// <summary>
        /// Mapping: Zeilennummer (SeitenNr in C++-Implementierung) <-> ArtikelNr. Zeilennummer wird in der Reihenfolge des Einlesens hochgezählt,
        /// zu einer Zeilennummer kann es nur genau einen ArtikelNr geben, zu einem ArtikelNr gibt es immer höchstens eine Zeilennummer
        /// </summary>
        private SortedList<string, string> m_slistArtikelNrZeilenNr = new SortedList<string, string>();

        /// <summary>
        /// Liste zum Mapping: Zeilennummer (SeitenNr in C++-Implementierung) -> ShopArtikel
        /// </summary>
        public SortedList<string, AI_ValtaliaShopArtikel> ListeZeilenNrShopArtikel
        {
            get { return m_slistShopArtikel; }
            set { m_slistShopArtikel = value; }
        }

        /// <summary>
        /// Liste zum Mapping: ArtikelNr -> Zeilennummer (SeitenNr in C++-Implementierung)
        /// </summary>
        public SortedList<string, string> ListeArtikelNrZeilenNr
        {
            // Entries here must stay consistent with ListeZeilenNrShopArtikel: each article number
            // maps to at most one line number, and that line number must be a key there.
            get { return m_slistArtikelNrZeilenNr; }
            set { m_slistArtikelNrZeilenNr = value; }
        }

        /// <summary>
        /// Flag: Update der Artikel
        /// </summary>
        public bool Update
        {
            get { return m_bUpdate; }
            set { m_bUpdate = value; }
        }
    }
}
