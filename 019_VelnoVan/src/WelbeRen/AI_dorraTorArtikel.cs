/*
 * Sorts AI_dorraTorArtikel objects by article number or by factory article number. It also holds a
 * record of per-supplier update values and collects stock counts. The stock collector keeps one
 * integer array per branch number, with one slot per size position up to
 * AI_Einstellungen.MaxGroesse, and setzeBestand writes or adds counts into it.
 */
using System;
using System.Collections;                   // ArrayList
using System.Collections.Generic;
using MiroRo;
using System.Windows.Forms;
using MiroRo.Misc;

namespace WelbeRen
{
    #region classen

    // Sortieren ArtikelNr
    public class AI_SortArtikelNr2 : IComparer
    {
        /// <summary>
        /// Throws InvalidCastException unless both items are AI_dorraTorArtikel; article
        /// numbers are compared case-insensitively using the current culture.
        /// </summary>
        int IComparer.Compare(Object x, Object y)
        {
            AI_dorraTorArtikel a = (AI_dorraTorArtikel)x;
            AI_dorraTorArtikel b = (AI_dorraTorArtikel)y;
            return ((new CaseInsensitiveComparer()).Compare(a.ArtikelNr, b.ArtikelNr));
        }
    }

    // Sortieren FabrikArtNr
    public class AI_SortFabArtNr2 : IComparer
    {
        /// <summary>
        /// Orders the same way as AI_SortArtikelNr2 but on FabrikArtikelNr; the casts throw
        /// InvalidCastException for any other item type.
        /// </summary>
        int IComparer.Compare(Object x, Object y)
        {
            AI_dorraTorArtikel a = (AI_dorraTorArtikel)x;
            AI_dorraTorArtikel b = (AI_dorraTorArtikel)y;
            return ((new CaseInsensitiveComparer()).Compare(a.FabrikArtikelNr, b.FabrikArtikelNr));
        }
    }
    #endregion

    #region Artikeldatenupdate
    /// <summary>
    /// Plain holder of the strings passed to the constructor; the fields stay public and can be
    /// changed afterwards.
    /// </summary>
    public class AI_dorraTorArtikeldatenUpdate
    {
        public AI_dorraTorArtikeldatenUpdate(String strLiefNr, String strIShopNr, String strUpdate_IShopKurztext, String strUpdate_IShopText, String strUpdate_IShopFarbe, String strUpdate_Preis, String strUpdate_Bilder)
        {
            m_strLiefNr = strLiefNr;
            m_strIShopNr = strIShopNr;
            m_strUpdate_IShopKurztext = strUpdate_IShopKurztext;
            m_strUpdate_IShopText = strUpdate_IShopText;
            m_strUpdate_IShopFarbe = strUpdate_IShopFarbe;
            m_strUpdate_Preis = strUpdate_Preis;
            m_strUpdate_Bilder = strUpdate_Bilder;
        }

        public String m_strLiefNr;
        public String m_strIShopNr;
        public String m_strUpdate_IShopKurztext;
        public String m_strUpdate_IShopText;
        public String m_strUpdate_IShopFarbe;
        public String m_strUpdate_Preis;
        public String m_strUpdate_Bilder;
    }

    #endregion

    #region Bestandsupdate
    public class AI_dorraTorUpdateBestand
    {
        public AI_dorraTorUpdateBestand(String strIArtNr)
        { m_strIArtNr = strIArtNr; }

        /// <summary>
        /// Positions are 1-based, so iGroePos 3 targets index 2. With bAddieren, calls for the same
        /// branch and size add up (4 then 2 gives 6); without it, the last call wins.
        /// </summary>
        public void setzeBestand(String strFilialNr, int iGroePos, int iBestand, Boolean bAddieren)
        {
            int iMaxGr = AI_Einstellungen.MaxGroesse;
            if (!m_slistFilialBestand.ContainsKey(strFilialNr))
            {
                // The branch entry is created before the range check, so a call with an invalid
                // position still adds that branch with all counts zero.
                m_slistFilialBestand.Add(strFilialNr, new int[AI_Einstellungen.MaxGroesse]);
            }
            // Position 0, negative positions and positions above the maximum are silently ignored.
            if (iGroePos > 0 && iGroePos <= iMaxGr)
            {
                if (bAddieren)
                {
                    m_slistFilialBestand[strFilialNr][iGroePos - 1] += iBestand;
                }
                else
                {
                    m_slistFilialBestand[strFilialNr][iGroePos - 1] = iBestand;
                }
            }
        }

        public String m_strIArtNr;
        /// <summary>
        /// Keys stay sorted, so iterating yields the branches in order of their branch number
        /// strings.
        /// </summary>
        public SortedList<String, Int32[]> m_slistFilialBestand = new SortedList<String, Int32[]>();
    }
    #endregion
}
