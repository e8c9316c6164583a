/*
 * Holds an update flag and two sorted lookup tables that callers fill and read through properties.
 * One table maps int keys to AI_ModehausShopArtikel objects, and the other maps string keys to int
 * values.
 */
using System.Collections;
using System.Collections.Generic;

namespace NortaLia
{
    public class AI_ModehausDataExport
    {
        //Member-Variablen
        bool m_bUpdate;
        /// <summary>
        /// Starts empty rather than null, so callers can add entries at once; the setter replaces
        /// the whole list and can also set it to null.
        /// </summary>
        private SortedList<int, AI_ModehausShopArtikel> m_slistShopArtikel = new SortedList<int, AI_ModehausShopArtikel>();
        /// <summary>
        /// SortedList keeps its keys in order and throws on Add with a duplicate key, so each
        /// string maps to exactly one int.
        /// </summary>
        private SortedList<string, int> m_slistArtikelNrFarbeZeilenNr = new SortedList<string, int>();


        //Properties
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
        
        public SortedList<int, AI_ModehausShopArtikel> ListeZeilenNrShopArtikel
        {
            get
            {
                return m_slistShopArtikel;
            }
            set
            {
                m_slistShopArtikel = value;
            }
        }

        public SortedList<string, int> ListeArtikelNrFarbeZeilenNr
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
}
