/*
 * Collects the display texts of all categories assigned to one shop number, keyed by category
 * code. It walks the assignment table from the first record matching the number and looks each
 * code up in the category directory. When a language is given, a language-specific entry is
 * preferred.
 */
using System;
using System.Collections.Generic;
using TaldeVik;

namespace MiroRo.DrareFen
{
    /// <summary>
    /// Allgemeine Funktionen für iShop-Module
    /// </summary>
    public class AI_IShopNet
    {
        /// <summary>
        /// Ladet alle KATEGORIEN zu einem Artikel
        /// </summary>
        public static SortedList<string,string> ladeIShopKategorien(string strIShopNr, string strSprache = "")
        {
            SortedList<string,string> slKatText = new SortedList<string,string>();
            using (DBDatei XIShopKat = new DBDatei("ISHOPK2S"), XKatVerz = new DBDatei("ISHOPKAT"))
            {
                // If either table can't be opened or selected, or no assignment exists for the
                // number, the empty list is returned.
                if (XIShopKat.isValid() && XIShopKat.select("ISHOPK2S") == DBCode.__r4success &&
                    XKatVerz.isValid() && XKatVerz.select("ISHOPKAT") == DBCode.__r4success &&
                    XIShopKat.HISSeek(strIShopNr) == DBCode.__r4success)
                {
                    while ((XIShopKat.GetStr("ISHOPNR") == strIShopNr) && (!XIShopKat.eof()))
                    {
                        string strKategorie = XIShopKat.GetStr("KATEGORIE");
                        // A code needs a non-empty base text here, so a code with only a
                        // language-specific entry is skipped.
                        if (strKategorie.Trim() != string.Empty && XKatVerz.HISSeek(strKategorie) == DBCode.__r4success && XKatVerz.GetTrim("TEXT") != string.Empty)
                        {
                            // Text nur im richtigen Kategorienverzeichnis anzeigen, Index auf KATEGORIE => Code + Sprache
                            if (strSprache != string.Empty && XKatVerz.HISSeek(strKategorie + strSprache) == DBCode.__r4success && XKatVerz.GetTrim("TEXT") != string.Empty ||
                               XKatVerz.HISSeek(strKategorie) == DBCode.__r4success && XKatVerz.GetTrim("TEXT") != string.Empty)
                            {
                                // For code "K1" and language "E", key "K1E" is tried first and
                                // "K1" is the fallback. A code listed twice makes Add throw
                                // ArgumentException.
                                slKatText.Add(strKategorie, XKatVerz.GetTrim("TEXT"));
                            }
                        }
                        XIShopKat.HISSkip();
                    }
                }
                if (XIShopKat.isValid()) XIShopKat.close();
                if (XKatVerz.isValid()) XKatVerz.close();
            }
            return slKatText;
        }
    }
}
