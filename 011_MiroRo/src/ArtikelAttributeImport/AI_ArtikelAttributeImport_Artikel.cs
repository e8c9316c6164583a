/*
 * Holds one article read from the import, pairing its article ID with the attribute values found
 * for it and, if given, the source row number. The attribute list is created empty with the
 * object, and the property hands out that same list, so callers add values to it directly.
 */
using System.Collections.Generic;

namespace MiroRo.ArtikelAttributeImport
{
    /// <summary>
    /// Objekt zur Speicherung eines Artikels mit allen Attributen.
    /// </summary>
    public class AI_ArtikelAttributeImport_Artikel
    {
        /// <summary>
        /// Stays -1 when the single-argument constructor is used, which marks that no source row
        /// was given.
        /// </summary>
        private int m_iZeile = -1;
        private string m_strArtikelID;
        private List<AI_ArtikelAttributeImport_Attribut> m_listAttribute = new List<AI_ArtikelAttributeImport_Attribut>();

        public AI_ArtikelAttributeImport_Artikel(string strArtikelID)
        {
            m_strArtikelID = strArtikelID;
        }

        public AI_ArtikelAttributeImport_Artikel(int iZeile, string strArtikelID)
        {
            m_iZeile = iZeile;
            m_strArtikelID = strArtikelID;
        }

        public int Zeile
        {
            get
            {
                return m_iZeile;
            }
            set
            {
                m_iZeile = value;
            }
        }

        public string ArtikelID
        {
            get
            {
                return m_strArtikelID;
            }
            set
            {
                m_strArtikelID = value;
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
    }
}
