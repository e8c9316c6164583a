/*
 * Builds the field values for a CSV export of shop articles: it cleans text for CSV cells, formats
 * numbers, and looks up sizes, purchase prices, names of groups, colours, materials, categories
 * and manufacturers, and custom article properties from master data. Most lookups fill a
 * member-level sorted list the first time a key is requested, storing an empty string or null when
 * nothing matches. Later requests for that key are answered from the list without searching the
 * master data again, so these lists are state shared by every row of one export. Further helpers
 * reformat article and group numbers, zip the export file into a backup folder and prune old
 * backups once per day, count the records of the ISHOPART table, and order update candidates by
 * their last export check.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Windows.Forms;
using System.IO;
using MiroRo;
using TaldeVik;
using System.Xml.Xsl;
using System.Xml.Serialization;
using Newtonsoft.Json;

namespace VelnoVan
{
    public partial class AI_IShopExport : MiroRo.AI_Modell
    {
        /// <summary>
        /// Ersetzt den Text nach der übergebenen Liste von AI_CSVAllgemein_ExportSpalte.AI_CSVAllgemein_ExportSpalte_Ersetzen und ersetzt außerdem Spaltentrenner, Zeilenumbrüche etc.
        /// </summary>
        private string SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(string strText, List<AI_CSVAllgemein_ExportSpalte.AI_CSVAllgemein_ExportSpalte_Ersetzen> listErsetzen)
        {
            // Rules run in list order, and each works on the result of the previous one, so a
            // later rule can match text that an earlier rule produced. A null or empty list skips
            // straight to the escaping steps below.
            if (listErsetzen != null && listErsetzen.Count > 0)
            {
                foreach (AI_CSVAllgemein_ExportSpalte.AI_CSVAllgemein_ExportSpalte_Ersetzen rETemp in listErsetzen)
                {
                    if (rETemp.Alt != null && rETemp != null)
                    {
                        // An empty Alt is a default value rather than a search pattern: it
                        // replaces the text only when the text is currently empty. For example,
                        // Alt "" with Neu "-" turns "" into "-" but leaves "abc" unchanged.
                        // String.Replace does not accept an empty search string, so this case has
                        // to be handled separately.
                        if (rETemp.Alt == string.Empty)
                            strText = (strText == string.Empty) ? rETemp.Neu : strText;
                        else
                            strText = strText.Replace(rETemp.Alt, rETemp.Neu);
                    }
                }
            }
            // Escaping runs after the user rules, so a column separator or line break introduced
            // by a replacement value is still substituted and cannot split the field or the row.
            // strText must not be null at this point.
            strText = strText.Replace(m_strCSVAllgemein_Spaltentrenner.ToString(), m_strCSVAllgemein_SpaltentrennerErsatz);
            // The CR LF pair is replaced before the single characters. If the order were reversed,
            // "a\r\nb" would receive the CR substitute followed by the LF substitute instead of
            // the single CRLF substitute.
            strText = strText.Replace("\r\n", m_strCSVAllgemein_CRLFErsatz);
            strText = strText.Replace("\r", m_strCSVAllgemein_CRErsatz);
            strText = strText.Replace("\n", m_strCSVAllgemein_LFErsatz);
            return strText;
        }

        /// <summary>
        /// Liefert aus einer Int-32 einen String, der als Feldinhalt im CSV-Export zulässig ist.
        /// </summary>
        private string Int4CSV(int iInt)
        {
            // ToString() without a format string writes plain digits without group separators. The
            // uint overload below lets unsigned values through without a cast.
            return iInt.ToString();
        }
        /// <summary>
        /// Liefert aus einer UInt-32 einen String, der als Feldinhalt im CSV-Export zulässig ist.
        /// </summary>
        private string Int4CSV(uint iInt)
        {
            return iInt.ToString();
        }

        /// <summary>
        /// Liefert die Shopgröße nach Größenganggröße(strGroessenGangNr), Herstellernummer(strHerstellerNr) und Größennummer(strGrIndex)
        /// </summary>
        /// <param name="strGroessenGangNr">GroessenGangNr</param>
        /// <param name="strHerstellerNr">HerstellerNr</param>
        /// <param name="strGrIndex">Größennummer</param>
        /// <returns>Die Größe als String</returns>
        private string getShopGroesse(string strGroessenGangNr, string strHerstellerNr, string strGrIndex, AI_IShopStammdaten oStammdaten)
        {
            // The result stays empty when the size index is not a positive integer, when the size
            // run number has no table, or when neither the manufacturer key nor the fallback key
            // exists.
            string strGroesse = "";
            int iGrIndex = 0;
            // A failed parse leaves iGrIndex at 0, which the check below treats like a missing
            // index.
            int.TryParse(strGrIndex, out iGrIndex);
            if (iGrIndex > 0 && m_slistCSVAllgemein_ShopGroessen.ContainsKey(strGroessenGangNr))
            {
                // A manufacturer without its own size list falls back to the list stored under the
                // empty key, which serves as the default list for this size run.
                if (!m_slistCSVAllgemein_ShopGroessen[strGroessenGangNr].ContainsKey(strHerstellerNr))
                    strHerstellerNr = "";
                // The size index is 1-based. For strGrIndex "3", the element at position 2 of the
                // selected list is returned with surrounding blanks trimmed.
                if (m_slistCSVAllgemein_ShopGroessen[strGroessenGangNr].ContainsKey(strHerstellerNr))
                    strGroesse = m_slistCSVAllgemein_ShopGroessen[strGroessenGangNr][strHerstellerNr][iGrIndex - 1].Trim();
            }
            return strGroesse;
        }
        /// <summary>
        /// Liefert den Preis nach Größennummer(strGrIndex) und Einkaufspreisgruppen(oPreisgruppen)
        /// </summary>
        /// <param name="strGrIndex">Größennummer</param>
        /// <param name="oPreisgruppen">Einkaufspreisgruppen</param>
        /// <param name="bEKNetto">=true: NettoPreis wird verwendet, sonst BruttoPreis</param>
        /// <returns>Der Preis als String</returns>
        private string getEKPreis(string strGrIndex, AI_IShopArtikelPreisgruppen oPreisgruppen, bool bEKNetto)
        {
            string strPreis = "";
            int iVon, iBis, iGrIndex;
            // A size index that is not numeric yields an empty price without any group being
            // examined. oPreisgruppen and its Preisgruppe array are used without a null check.
            if (int.TryParse(strGrIndex, out iGrIndex))
            {
                foreach (AI_IShopArtikelPreisgruppe oPreisgruppe in oPreisgruppen.Preisgruppe)
                {
                    // VonGrIndex and BisGrIndex bound an inclusive range of size indexes. Groups
                    // with a non-numeric bound are skipped, and the first matching group in array
                    // order wins. Example: with groups 1–5 and 6–10, strGrIndex "7" returns the
                    // price of the second group.
                    if (int.TryParse(oPreisgruppe.VonGrIndex, out iVon) && int.TryParse(oPreisgruppe.BisGrIndex, out iBis) && (iGrIndex >= iVon) && (iGrIndex <= iBis))
                    {
                        // bEKNetto selects which of the two stored price strings is returned. The
                        // value is passed through as text, without any numeric conversion.
                        if (bEKNetto)
                        {
                            strPreis = oPreisgruppe.EKNetto;
                            break;
                        }
                        else
                        {
                            strPreis = oPreisgruppe.EKBrutto;
                            break;
                        }
                    }
                }
            }
            return strPreis;
        }

        /// <summary>
        /// Liefert den IShop-Warengruppenname zur IShop-Warengruppen-Nr und Sprache.
        /// Die Texte werden nur einmalig errechnet und in der internen Liste abgelegt.
        /// </summary>
        /// <param name="striShopWarengruppenNr">iShopWarengruppe</param>
        /// <param name="strSprache">Sprachkürzel (DE, EN, ...)</param>
        /// <returns>IShop-Warengruppenname</returns>
        private string getIShopWarengruppenName(string striShopWarengruppenNr, string strSprache, AI_IShopStammdaten oStammdaten)
        {
            // Each language is cached separately per group number.
            if (!m_slistCSVAllgemein_IShopWarengruppen.ContainsKey(striShopWarengruppenNr) || !m_slistCSVAllgemein_IShopWarengruppen[striShopWarengruppenNr].ContainsKey(strSprache))
            {
                // The outer list maps the goods group number to an inner list keyed by language
                // code, so each group and language pair has its own cached text.
                if (!m_slistCSVAllgemein_IShopWarengruppen.ContainsKey(striShopWarengruppenNr))
                    m_slistCSVAllgemein_IShopWarengruppen.Add(striShopWarengruppenNr, new SortedList<string, string>());
                // The empty placeholder is stored before the search. A group or language that is
                // not found is therefore cached as "", and later calls return it at once. Because
                // the list is a member field, the master data passed on later calls is not
                // consulted for a pair that is already cached.
                m_slistCSVAllgemein_IShopWarengruppen[striShopWarengruppenNr].Add(strSprache, "");
                // If the master data or its group array is null or empty, the placeholder stays in
                // place and "" is returned.
                if ((oStammdaten != null) && (oStammdaten.Warengruppen != null) && (oStammdaten.Warengruppen.Warengruppe != null) && (oStammdaten.Warengruppen.Warengruppe.Length > 0))
                {
                    foreach (AI_IShopStammdatenWarengruppe oItem in oStammdaten.Warengruppen.Warengruppe)
                    {
                        // Group numbers are compared as exact strings, so "43" and "043" are
                        // different entries.
                        if (oItem.WarengruppenNr == striShopWarengruppenNr)
                        {
                            if ((oItem.Sprache != null) && (oItem.Sprache.Length > 0))
                            {
                                foreach (AI_IShopStammdatenSprachTexte oSprachText in oItem.Sprache)
                                {
                                    // Null entries, texts for other languages and null texts are
                                    // skipped. The first entry whose language code matches
                                    // exactly, including case, supplies the text.
                                    if (oSprachText != null && oSprachText.Sprache != null && oSprachText.Sprache == strSprache && oSprachText.Text != null)
                                    {
                                        m_slistCSVAllgemein_IShopWarengruppen[striShopWarengruppenNr][strSprache] = oSprachText.Text;
                                        // The jump leaves both nested loops at once after the text
                                        // has been stored.
                                        goto NextIShopWg;
                                    }
                                }
                            }
                            // Only the first group entry with this number is examined. If it has
                            // no text for the language, the search ends here and the cached value
                            // stays empty, even when a later entry with the same number would have
                            // one.
                            break; // wenn z.B. 4Innen im Stammdatenfile falsch benannt ist (z.B. 043_Schuhe_Innen), ich die Nr aber falsch ins Gangfile eintrage! 2012-07-17
                        }
                    }
                }
            }
        NextIShopWg: ;
            // The cached path and the freshly searched path both read the value from the list, so
            // callers get the same string either way.
            return m_slistCSVAllgemein_IShopWarengruppen[striShopWarengruppenNr][strSprache];
        }

        /// <summary>
        /// Liefert den IShop-Farbname zur IShop-Farb-Nr und Sprache.
        /// Die Texte werden nur einmalig errechnet und in der internen Liste abgelegt.
        /// </summary>
        /// <param name="strIShopFarbNr">IShopFarbe</param>
        /// <param name="strSprache">Sprachkürzel (DE, EN, ...)</param>
        /// <returns>IShop-Farbname</returns>
        private string getIShopFarbName(string strIShopFarbNr, string strSprache, AI_IShopStammdaten oStammdaten)
        {
            // Each language is cached separately per colour number.
            if (!m_slistCSVAllgemein_IShopFarben.ContainsKey(strIShopFarbNr) || !m_slistCSVAllgemein_IShopFarben[strIShopFarbNr].ContainsKey(strSprache))
            {
                // This is the same two-level cache as for goods groups, keyed here by colour
                // number and then by language code. The search and its handling of misses are
                // identical.
                if (!m_slistCSVAllgemein_IShopFarben.ContainsKey(strIShopFarbNr))
                    m_slistCSVAllgemein_IShopFarben.Add(strIShopFarbNr, new SortedList<string, string>());
                // The placeholder is stored first, so a colour or language without a text is
                // cached as an empty string and is not searched for again.
                m_slistCSVAllgemein_IShopFarben[strIShopFarbNr].Add(strSprache, "");
                if ((oStammdaten != null) && (oStammdaten.Farben != null) && (oStammdaten.Farben.Farbe != null) && (oStammdaten.Farben.Farbe.Length > 0))
                {
                    foreach (AI_IShopStammdatenFarbe oItem in oStammdaten.Farben.Farbe)
                    {
                        if (oItem.FarbNr == strIShopFarbNr)
                        {
                            if ((oItem.Sprache != null) && (oItem.Sprache.Length > 0))
                            {
                                foreach (AI_IShopStammdatenSprachTexte oSprachText in oItem.Sprache)
                                {
                                    // The first entry with an exactly matching language code and a
                                    // non-null text wins.
                                    if (oSprachText != null && oSprachText.Sprache != null && oSprachText.Sprache == strSprache && oSprachText.Text != null)
                                    {
                                        m_slistCSVAllgemein_IShopFarben[strIShopFarbNr][strSprache] = oSprachText.Text;
                                        goto NextIShopFarb;
                                    }
                                }
                            }
                            // The search stops at the first entry with this colour number, whether
                            // or not that entry had a text for the language.
                            break; // wenn z.B. 4Innen im Stammdatenfile falsch benannt ist (z.B. 043_Schuhe_Innen), ich die Nr aber falsch ins Gangfile eintrage! 2012-07-17
                        }
                    }
                }
            }
        NextIShopFarb: ;
            return m_slistCSVAllgemein_IShopFarben[strIShopFarbNr][strSprache];
        }

        /// <summary>
        /// Liefert den IShop-Materialname zur IShop-Material-Nr und Sprache.
        /// Die Texte werden nur einmalig errechnet und in der internen Liste abgelegt.
        /// </summary>
        /// <param name="strIShopMaterialNr">IShopMaterial</param>
        /// <param name="strSprache">Sprachkürzel (DE, EN, ...)</param>
        /// <returns>IShop-Materialname</returns>
        private string getIShopMaterialName(string strIShopMaterialNr, string strSprache, AI_IShopStammdaten oStammdaten)
        {
            // Each language is cached separately per material number.
            if (!m_slistCSVAllgemein_IShopMaterialien.ContainsKey(strIShopMaterialNr) || !m_slistCSVAllgemein_IShopMaterialien[strIShopMaterialNr].ContainsKey(strSprache))
            {
                // The material names use the same cache layout: material number first, then
                // language code.
                if (!m_slistCSVAllgemein_IShopMaterialien.ContainsKey(strIShopMaterialNr))
                    m_slistCSVAllgemein_IShopMaterialien.Add(strIShopMaterialNr, new SortedList<string, string>());
                // A miss is cached as "" before the search, so later calls for the same material
                // and language skip the master data.
                m_slistCSVAllgemein_IShopMaterialien[strIShopMaterialNr].Add(strSprache, "");
                if ((oStammdaten != null) && (oStammdaten.Materialien != null) && (oStammdaten.Materialien.Material != null) && (oStammdaten.Materialien.Material.Length > 0))
                {
                    foreach (AI_IShopStammdatenMaterial oItem in oStammdaten.Materialien.Material)
                    {
                        if (oItem.MaterialNr == strIShopMaterialNr)
                        {
                            if ((oItem.Sprache != null) && (oItem.Sprache.Length > 0))
                            {
                                foreach (AI_IShopStammdatenSprachTexte oSprachText in oItem.Sprache)
                                {
                                    // Language codes are compared exactly, and null entries or
                                    // null texts are passed over.
                                    if (oSprachText != null && oSprachText.Sprache != null && oSprachText.Sprache == strSprache && oSprachText.Text != null)
                                    {
                                        m_slistCSVAllgemein_IShopMaterialien[strIShopMaterialNr][strSprache] = oSprachText.Text;
                                        goto NextIShopMaterial;
                                    }
                                }
                            }
                            // Only the first material entry with a matching number is searched for
                            // the language.
                            break; // wenn z.B. 4Innen im Stammdatenfile falsch benannt ist (z.B. 043_Schuhe_Innen), ich die Nr aber falsch ins Gangfile eintrage! 2012-07-17
                        }
                    }
                }
            }
        NextIShopMaterial: ;
            return m_slistCSVAllgemein_IShopMaterialien[strIShopMaterialNr][strSprache];
        }

        /// <summary>
        /// Liefert den Hersteller-Name zur Hersteller-Nr.
        /// Die Texte werden nur einmalig errechnet und in der internen Liste abgelegt.
        /// </summary>
        /// <param name="strHerstellerNr">Hersteller-Nr</param>
        /// <returns>Hersteller-Name</returns>
        private string getHerstellerName(string strHerstellerNr, AI_IShopStammdaten oStammdaten)
        {
            // This cache is keyed by manufacturer number only, with no language level. A miss is
            // cached as an empty string.
            if (!m_slistCSVAllgemein_Hersteller.ContainsKey(strHerstellerNr))
            {
                m_slistCSVAllgemein_Hersteller.Add(strHerstellerNr, "");
                if ((oStammdaten != null) && (oStammdaten.Hersteller != null) && (oStammdaten.Hersteller.HerstellerItem != null) && (oStammdaten.Hersteller.HerstellerItem.Count > 0))
                {
                    foreach (AI_IShopStammdatenHerstellerItem oItem in oStammdaten.Hersteller.HerstellerItem)
                    {
                        if (oItem.HerstellerNr == strHerstellerNr)
                        {
                            // The first item with an exactly equal number wins. Its Text is stored
                            // as it is, so a null text is cached and returned as null.
                            m_slistCSVAllgemein_Hersteller[strHerstellerNr] = oItem.Text;
                            break;
                        }
                    }
                }
            }
            return m_slistCSVAllgemein_Hersteller[strHerstellerNr];
        }

        /// <summary>
        /// Liefert den IShop-Kategoriename zur IShop-Kategorie-Nr und Sprache.
        /// Die Texte werden nur einmalig errechnet und in der internen Liste abgelegt.
        /// </summary>
        /// <param name="strIShopKategorieNr">IShopKategorie-Nr.</param>
        /// <param name="strSprache">Sprachkürzel (DE, EN, ...)</param>
        /// <returns>IShop-Kategoriename</returns>
        private string getIShopKategorieName(string strIShopKategorieNr, string strSprache, AI_IShopStammdaten oStammdaten)
        {
            // Each language is cached separately per category number.
            if (!m_slistCSVAllgemein_IShopKategorien.ContainsKey(strIShopKategorieNr) || !m_slistCSVAllgemein_IShopKategorien[strIShopKategorieNr].ContainsKey(strSprache))
            {
                // Categories follow the same two-level cache as goods groups, keyed by category
                // number and then by language code.
                if (!m_slistCSVAllgemein_IShopKategorien.ContainsKey(strIShopKategorieNr))
                    m_slistCSVAllgemein_IShopKategorien.Add(strIShopKategorieNr, new SortedList<string, string>());
                // The placeholder makes an unknown category or language return "" on this call and
                // on every later call.
                m_slistCSVAllgemein_IShopKategorien[strIShopKategorieNr].Add(strSprache, "");
                if ((oStammdaten != null) && (oStammdaten.Kategorien != null) && (oStammdaten.Kategorien.Kategorie != null) && (oStammdaten.Kategorien.Kategorie.Length > 0))
                {
                    foreach (AI_IShopStammdatenKategorie oItem in oStammdaten.Kategorien.Kategorie)
                    {
                        if (oItem.KategorieNr == strIShopKategorieNr)
                        {
                            if ((oItem.Sprache != null) && (oItem.Sprache.Length > 0))
                            {
                                foreach (AI_IShopStammdatenSprachTexte oSprachText in oItem.Sprache)
                                {
                                    if (oSprachText != null && oSprachText.Sprache != null && oSprachText.Sprache == strSprache && oSprachText.Text != null)
                                    {
                                        m_slistCSVAllgemein_IShopKategorien[strIShopKategorieNr][strSprache] = oSprachText.Text;
                                        // The label is local to this method, so its name can
                                        // repeat the one used in the goods group lookup.
                                        goto NextIShopWg;
                                    }
                                }
                            }
                            // Only the first category entry with this number is searched for the
                            // language.
                            break; // wenn z.B. 4Innen im Stammdatenfile falsch benannt ist (z.B. 043_Schuhe_Innen), ich die Nr aber falsch ins Gangfile eintrage! 2012-07-17
                        }
                    }
                }
            }
        NextIShopWg: ;
            return m_slistCSVAllgemein_IShopKategorien[strIShopKategorieNr][strSprache];
        }

        /// <summary>
        /// Liefert den Kurztext der mit ID eindeutig identifizierbaren AI_IShopArtikelCustProperties.
        /// Die Kurztexte werden nur einmalig geholt und in der internen Liste abgelegt.
        /// </summary>
        /// <param name="oCustProperties">Artikelweite CustProperties</param>
        /// <param name="strCustPropID">ID der CustProperty</param>
        /// <returns>Der Custom-Kurz-Text</returns>
        private string getArtikelCustProp_Kurztext(AI_IShopArtikelCustProperties oCustProperties, string strCustPropID)
        {
            string strCustPropKurztext = "";

            // The cache is keyed only by the property ID and is shared by every
            // getArtikelCustProp_ method. Whichever of them first sees an ID decides which
            // property object is stored. Later calls with the same ID ignore the oCustProperties
            // they receive, even when it belongs to a different article.
            if (!m_slistCSVAllgemein_ArtikelCustProps.ContainsKey(strCustPropID))
            {
                // null is stored first, so an ID with no matching property is cached as a miss and
                // not searched for again.
                m_slistCSVAllgemein_ArtikelCustProps.Add(strCustPropID, null);
                if ((oCustProperties != null) && (oCustProperties.CustProperty != null) && (oCustProperties.CustProperty.Length > 0))
                {
                    foreach (AI_IShopArtikelCustProperty oCustProperty in oCustProperties.CustProperty)
                    {
                        if (oCustProperty != null)
                        {
                            // IDs are compared as exact strings, and the first property with an
                            // equal ID is stored.
                            if (oCustProperty.ID == strCustPropID)
                            {
                                m_slistCSVAllgemein_ArtikelCustProps[strCustPropID] = oCustProperty;
                                break;
                            }
                        }
                    }
                }
            }
            // Both the cached object and the requested field are checked for null, so a missing
            // property or a null Kurztext yields an empty string.
            if ((m_slistCSVAllgemein_ArtikelCustProps[strCustPropID] != null) && (m_slistCSVAllgemein_ArtikelCustProps[strCustPropID].Kurztext != null))
                strCustPropKurztext = m_slistCSVAllgemein_ArtikelCustProps[strCustPropID].Kurztext;

            return strCustPropKurztext;
        }
        /// <summary>
        /// Liefert den Text der mit ID eindeutig identifizierbaren AI_IShopArtikelCustProperties.
        /// Die Texte werden nur einmalig geholt und in der internen Liste abgelegt.
        /// </summary>
        /// <param name="oCustProperties">Artikelweite CustProperties</param>
        /// <param name="strCustPropID">ID der CustProperty</param>
        /// <returns>Der Custom-Text</returns>
        private string getArtikelCustProp_Text(AI_IShopArtikelCustProperties oCustProperties, string strCustPropID)
        {
            string strCustPropText = "";

            // This uses the same shared cache as the Kurztext getter. If any getter already looked
            // up this ID, the stored property is used and oCustProperties is not searched.
            if (!m_slistCSVAllgemein_ArtikelCustProps.ContainsKey(strCustPropID))
            {
                m_slistCSVAllgemein_ArtikelCustProps.Add(strCustPropID, null);
                if ((oCustProperties != null) && (oCustProperties.CustProperty != null) && (oCustProperties.CustProperty.Length > 0))
                {
                    foreach (AI_IShopArtikelCustProperty oCustProperty in oCustProperties.CustProperty)
                    {
                        if (oCustProperty != null)
                        {
                            if (oCustProperty.ID == strCustPropID)
                            {
                                m_slistCSVAllgemein_ArtikelCustProps[strCustPropID] = oCustProperty;
                                break;
                            }
                        }
                    }
                }
            }
            // A missing property or a null Text gives an empty string.
            if ((m_slistCSVAllgemein_ArtikelCustProps[strCustPropID] != null) && (m_slistCSVAllgemein_ArtikelCustProps[strCustPropID].Text != null))
                strCustPropText = m_slistCSVAllgemein_ArtikelCustProps[strCustPropID].Text;

            return strCustPropText;
        }
        /// <summary>
        /// Liefert den Datatyp der mit ID eindeutig identifizierbaren AI_IShopArtikelCustProperties.
        /// Die Textdaten werden nur einmalig geholt und in der internen Liste abgelegt.
        /// </summary>
        /// <param name="oCustProperties">Artikelweite CustProperties</param>
        /// <param name="strCustPropID">ID der CustProperty</param>
        /// <returns>Der Custom-Datatyp</returns>
        private string getArtikelCustProp_Datatyp(AI_IShopArtikelCustProperties oCustProperties, string strCustPropID)
        {
            string strCustPropDatatyp = "";

            // Shares the ID-keyed cache with the other property getters. The first lookup of an ID
            // by any of them fixes the stored object.
            if (!m_slistCSVAllgemein_ArtikelCustProps.ContainsKey(strCustPropID))
            {
                m_slistCSVAllgemein_ArtikelCustProps.Add(strCustPropID, null);
                if ((oCustProperties != null) && (oCustProperties.CustProperty != null) && (oCustProperties.CustProperty.Length > 0))
                {
                    foreach (AI_IShopArtikelCustProperty oCustProperty in oCustProperties.CustProperty)
                    {
                        if (oCustProperty != null)
                        {
                            if (oCustProperty.ID == strCustPropID)
                            {
                                m_slistCSVAllgemein_ArtikelCustProps[strCustPropID] = oCustProperty;
                                break;
                            }
                        }
                    }
                }
            }
            // A missing property or a null Datatyp gives an empty string. The value is returned as
            // text, exactly as stored.
            if ((m_slistCSVAllgemein_ArtikelCustProps[strCustPropID] != null) && (m_slistCSVAllgemein_ArtikelCustProps[strCustPropID].Datatyp != null))
                strCustPropDatatyp = m_slistCSVAllgemein_ArtikelCustProps[strCustPropID].Datatyp;

            return strCustPropDatatyp;
        }
        /// <summary>
        /// Liefert die Länge der mit ID eindeutig identifizierbaren AI_IShopArtikelCustProperties.
        /// Die Texte werden nur einmalig geholt und in der internen Liste abgelegt.
        /// </summary>
        /// <param name="oCustProperties">Artikelweite CustProperties</param>
        /// <param name="strCustPropID">ID der CustProperty</param>
        /// <returns>Die Custom-Länge</returns>
        private string getArtikelCustProp_Laenge(AI_IShopArtikelCustProperties oCustProperties, string strCustPropID)
        {
            string strCustPropLaenge = "";

            // Shares the ID-keyed cache, so this search runs only if no other getter has seen this
            // ID yet.
            if (!m_slistCSVAllgemein_ArtikelCustProps.ContainsKey(strCustPropID))
            {
                m_slistCSVAllgemein_ArtikelCustProps.Add(strCustPropID, null);
                if ((oCustProperties != null) && (oCustProperties.CustProperty != null) && (oCustProperties.CustProperty.Length > 0))
                {
                    foreach (AI_IShopArtikelCustProperty oCustProperty in oCustProperties.CustProperty)
                    {
                        if (oCustProperty != null)
                        {
                            if (oCustProperty.ID == strCustPropID)
                            {
                                m_slistCSVAllgemein_ArtikelCustProps[strCustPropID] = oCustProperty;
                                break;
                            }
                        }
                    }
                }
            }
            // Laenge is returned as the stored string, with no numeric conversion. A missing
            // property gives "".
            if ((m_slistCSVAllgemein_ArtikelCustProps[strCustPropID] != null) && (m_slistCSVAllgemein_ArtikelCustProps[strCustPropID].Laenge != null))
                strCustPropLaenge = m_slistCSVAllgemein_ArtikelCustProps[strCustPropID].Laenge;

            return strCustPropLaenge;
        }
        /// <summary>
        /// Liefert die Dezimalzahl der mit ID eindeutig identifizierbaren AI_IShopArtikelCustProperties.
        /// Die Texte werden nur einmalig geholt und in der internen Liste abgelegt.
        /// </summary>
        /// <param name="oCustProperties">Artikelweite CustProperties</param>
        /// <param name="strCustPropID">ID der CustProperty</param>
        /// <returns>Der Custom-Dezimalzahl</returns>
        private string getArtikelCustProp_Dez(AI_IShopArtikelCustProperties oCustProperties, string strCustPropID)
        {
            string strCustPropDez = "";

            // Shares the ID-keyed cache, and a miss is stored as null.
            if (!m_slistCSVAllgemein_ArtikelCustProps.ContainsKey(strCustPropID))
            {
                m_slistCSVAllgemein_ArtikelCustProps.Add(strCustPropID, null);
                if ((oCustProperties != null) && (oCustProperties.CustProperty != null) && (oCustProperties.CustProperty.Length > 0))
                {
                    foreach (AI_IShopArtikelCustProperty oCustProperty in oCustProperties.CustProperty)
                    {
                        if (oCustProperty != null)
                        {
                            if (oCustProperty.ID == strCustPropID)
                            {
                                m_slistCSVAllgemein_ArtikelCustProps[strCustPropID] = oCustProperty;
                                break;
                            }
                        }
                    }
                }
            }
            // Dez is returned as the stored string. A missing property or a null value gives "".
            if ((m_slistCSVAllgemein_ArtikelCustProps[strCustPropID] != null) && (m_slistCSVAllgemein_ArtikelCustProps[strCustPropID].Dez != null))
                strCustPropDez = m_slistCSVAllgemein_ArtikelCustProps[strCustPropID].Dez;

            return strCustPropDez;
        }
        /// <summary>
        /// Liefert den MitListen-Wert der mit ID eindeutig identifizierbaren AI_IShopArtikelCustProperties.
        /// Die Texte werden nur einmalig geholt und in der internen Liste abgelegt.
        /// </summary>
        /// <param name="oCustProperties">Artikelweite CustProperties</param>
        /// <param name="strCustPropID">ID der CustProperty</param>
        /// <returns>Der Custom-MitListen-Wert</returns>
        private string getArtikelCustProp_MitListe(AI_IShopArtikelCustProperties oCustProperties, string strCustPropID)
        {
            string strCustPropInList = "";

            // Shares the ID-keyed cache used by every property getter.
            if (!m_slistCSVAllgemein_ArtikelCustProps.ContainsKey(strCustPropID))
            {
                m_slistCSVAllgemein_ArtikelCustProps.Add(strCustPropID, null);
                if ((oCustProperties != null) && (oCustProperties.CustProperty != null) && (oCustProperties.CustProperty.Length > 0))
                {
                    foreach (AI_IShopArtikelCustProperty oCustProperty in oCustProperties.CustProperty)
                    {
                        if (oCustProperty != null)
                        {
                            if (oCustProperty.ID == strCustPropID)
                            {
                                m_slistCSVAllgemein_ArtikelCustProps[strCustPropID] = oCustProperty;
                                break;
                            }
                        }
                    }
                }
            }
            // MitListe is returned as stored. A missing property or a null value gives "".
            if ((m_slistCSVAllgemein_ArtikelCustProps[strCustPropID] != null) && (m_slistCSVAllgemein_ArtikelCustProps[strCustPropID].MitListe != null))
                strCustPropInList = m_slistCSVAllgemein_ArtikelCustProps[strCustPropID].MitListe;

            return strCustPropInList;
        }
        /// <summary>
        /// Liefert den Value1 der mit ID eindeutig identifizierbaren AI_IShopArtikelCustProperties.
        /// Die Texte werden nur einmalig geholt und in der internen Liste abgelegt.
        /// </summary>
        /// <param name="oCustProperties">Artikelweite CustProperties</param>
        /// <param name="strCustPropID">ID der CustProperty</param>
        /// <returns>Der Value1-Wert</returns>
        private string getArtikelCustProp_Value1(AI_IShopArtikelCustProperties oCustProperties, string strCustPropID)
        {
            string strCustPropValue1 = "";

            // Shares the ID-keyed cache, so the first getter to see an ID decides the stored
            // property.
            if (!m_slistCSVAllgemein_ArtikelCustProps.ContainsKey(strCustPropID))
            {
                m_slistCSVAllgemein_ArtikelCustProps.Add(strCustPropID, null);
                if ((oCustProperties != null) && (oCustProperties.CustProperty != null) && (oCustProperties.CustProperty.Length > 0))
                {
                    foreach (AI_IShopArtikelCustProperty oCustProperty in oCustProperties.CustProperty)
                    {
                        if (oCustProperty != null)
                        {
                            if (oCustProperty.ID == strCustPropID)
                            {
                                m_slistCSVAllgemein_ArtikelCustProps[strCustPropID] = oCustProperty;
                                break;
                            }
                        }
                    }
                }
            }
            // A missing property or a null Value1 gives an empty string.
            if ((m_slistCSVAllgemein_ArtikelCustProps[strCustPropID] != null) && (m_slistCSVAllgemein_ArtikelCustProps[strCustPropID].Value1 != null))
                strCustPropValue1 = m_slistCSVAllgemein_ArtikelCustProps[strCustPropID].Value1;

            return strCustPropValue1;
        }
        /// <summary>
        /// Liefert den Value2 der mit ID eindeutig identifizierbaren AI_IShopArtikelCustProperties.
        /// Die Texte werden nur einmalig geholt und in der internen Liste abgelegt.
        /// </summary>
        /// <param name="oCustProperties">Artikelweite CustProperties</param>
        /// <param name="strCustPropID">ID der CustProperty</param>
        /// <returns>Der Value2-Wert</returns>
        private string getArtikelCustProp_Value2(AI_IShopArtikelCustProperties oCustProperties, string strCustPropID)
        {
            string strCustPropValue2 = "";

            // Shares the ID-keyed cache with every other property getter.
            if (!m_slistCSVAllgemein_ArtikelCustProps.ContainsKey(strCustPropID))
            {
                m_slistCSVAllgemein_ArtikelCustProps.Add(strCustPropID, null);
                if ((oCustProperties != null) && (oCustProperties.CustProperty != null) && (oCustProperties.CustProperty.Length > 0))
                {
                    foreach (AI_IShopArtikelCustProperty oCustProperty in oCustProperties.CustProperty)
                    {
                        if (oCustProperty != null)
                        {
                            if (oCustProperty.ID == strCustPropID)
                            {
                                m_slistCSVAllgemein_ArtikelCustProps[strCustPropID] = oCustProperty;
                                break;
                            }
                        }
                    }
                }
            }
            // A missing property or a null Value2 gives an empty string.
            if ((m_slistCSVAllgemein_ArtikelCustProps[strCustPropID] != null) && (m_slistCSVAllgemein_ArtikelCustProps[strCustPropID].Value2 != null))
                strCustPropValue2 = m_slistCSVAllgemein_ArtikelCustProps[strCustPropID].Value2;

            return strCustPropValue2;
        }

        /// <summary>
        /// Gibt zu den übergebenen Parametern K-ennung, AI_IShopArtikelShopPreise(oShoppreise), Shop und Index.
        /// Parameter CustProps
        /// </summary>
        /// <param name="strKennung">
        /// Kennung für die Rückgabe
        /// </param>
        /// <param name="oShoppreise">
        /// AI_IShopArtikelShopPreise
        /// </param>
        /// <param name="strShop">
        /// ShopId 
        /// </param>
        /// <param name="iIndexTemp">
        /// Index für die AI_ISP_ShopVKPreis[]
        /// - vom Schleifenzähler der aktuell ausgewählten USP-Kategorie(5./6./7.) abhängig
        /// </param>
        /// <returns>
        /// Rückgabe des ErgebnisArray
        /// </returns>
        private string getArtikelShoppreise_Wert(string strKennung, AI_IShopArtikelShopPreise oShoppreise, string strShop, int iIndexTemp)
        {
            string strReturn = "";

            // The result is an empty string when the price data is null or empty, when no entry
            // matches the shop, or when the key is not one of the handled strings.
            if ((oShoppreise != null) && (oShoppreise.ShopVKPreise != null) && (oShoppreise.ShopVKPreise.Length > 0))
            {
                foreach (AI_IShopArtikelShopVKPreise oShop in oShoppreise.ShopVKPreise)
                {
                    // The first entry for the shop that also has at least one price row is used.
                    // An entry for the same shop with no price rows is passed over, and the search
                    // continues.
                    if ((oShop != null) && (oShop.Shop == strShop) && (oShop.ShopVKPreis != null) && (oShop.ShopVKPreis.Length > 0))
                    {
                        // The two shop-level keys read fields of the shop entry itself and ignore
                        // iIndexTemp. Every other key falls into the per-row branch.
                        switch (strKennung)
                        {
                            case "shoppreise_vkpreise_shop":
                                strReturn = (oShop.Shop != null) ? oShop.Shop : "";
                                break;
                            case "shoppreise_vkpreise_waehrung":
                                strReturn = (oShop.Waehrung != null) ? oShop.Waehrung : "";
                                break;
                            default:    // hier ist es auf jeden Fall der ShopVKPreis[]-Zweig
                                // The row index must be below the number of price rows, and that
                                // row must not be null; otherwise the result stays empty.
                                if ((oShop.ShopVKPreis != null) && (oShop.ShopVKPreis != null) && (oShop.ShopVKPreis.Length > 0) && ((iIndexTemp < oShop.ShopVKPreis.Length) && (oShop.ShopVKPreis[iIndexTemp] != null)))
                                {
                                    switch (strKennung)
                                    {
                                        case "shoppreise_vkpreise_vkpreis":
                                            strReturn = (oShop.ShopVKPreis[iIndexTemp].VKPreis != null) ? oShop.ShopVKPreis[iIndexTemp].VKPreis : "";
                                            break;
                                        case "shoppreise_vkpreise_vkpreis_grindex":
                                            strReturn = (oShop.ShopVKPreis[iIndexTemp].GrIndex != null) ? oShop.ShopVKPreis[iIndexTemp].GrIndex : "";
                                            break;
                                        // This returns the same value as the plain size index, but
                                        // a single character is padded on the left with a zero, so
                                        // "7" becomes "07". Empty strings and values of two or
                                        // more characters are returned unchanged.
                                        case "shoppreise_vkpreise_vkpreis_grindex2":
                                            strReturn = (oShop.ShopVKPreis[iIndexTemp].GrIndex != null) ? oShop.ShopVKPreis[iIndexTemp].GrIndex : "";
                                            if ((strReturn != string.Empty) && (strReturn.Length < 2))
                                                strReturn = strReturn.PadLeft(2, '0');
                                            break;
                                        case "shoppreise_vkpreise_vkpreis_vk1":
                                            strReturn = (oShop.ShopVKPreis[iIndexTemp].VK1 != null) ? oShop.ShopVKPreis[iIndexTemp].VK1 : "";
                                            break;
                                        case "shoppreise_vkpreise_vkpreis_vk2":
                                            strReturn = (oShop.ShopVKPreis[iIndexTemp].VK2 != null) ? oShop.ShopVKPreis[iIndexTemp].VK2 : "";
                                            break;
                                        case "shoppreise_vkpreise_vkpreis_vk3":
                                            strReturn = (oShop.ShopVKPreis[iIndexTemp].VK3 != null) ? oShop.ShopVKPreis[iIndexTemp].VK3 : "";
                                            break;
                                        case "shoppreise_vkpreise_vkpreis_altpreispangv":
                                            strReturn = (oShop.ShopVKPreis[iIndexTemp].AltPreisPAngV != null) ? oShop.ShopVKPreis[iIndexTemp].AltPreisPAngV : "";
                                            break;
                                    }
                                }
                                break;
                        }
                        // Leaves the shop loop after the first matching entry, whichever key was
                        // requested.
                        break;
                    }
                }
            }
            return strReturn;
        }

        /// <summary>
        /// Formats the article number with the global article mask. When m_bDorraTor is set and
        /// m_iLenWarenGrpNr is 4, it then drops one leading zero, so "0123" becomes "123".
        /// </summary>
        public string getArtikelNrMitMaske4Export(string strArtikelNr)
        {
            string strResult = MiroRo.Misc.AI_Einstellungen.ArtikelMitMaske(strArtikelNr);
            if (m_bDorraTor && m_iLenWarenGrpNr == 4)
            {
                // Only a single zero is removed, so "00123" becomes "0123".
                if (strResult.StartsWith("0"))
                    strResult = strResult.Substring(1);
            }
            return strResult;
        }

        public string getWarengruppenNr4Export(string strWarengruppenNr)
        {
            // The leading zero is dropped only when the number has exactly m_iLenWarenGrpNr
            // characters. With a length of 4, "0123" becomes "123", while "123" and "01234" stay
            // as they are.
            if (m_bDorraTor && m_iLenWarenGrpNr == 4 && strWarengruppenNr.Length == m_iLenWarenGrpNr && strWarengruppenNr.StartsWith("0"))
                strWarengruppenNr = strWarengruppenNr.Substring(1);
            return strWarengruppenNr;
        }

        public string getISWarengruppenNr4Export(string strISWarengruppenNr)
        {
            // The inner Format builds a format string from the configured length. For example,
            // ISWargrpLen 4 gives "{0:D04}", which pads the number to at least four digits, so
            // "12" becomes "0012". The input must parse as an Int32, and leading zeros in it
            // disappear in the conversion before the padding is applied.
            strISWarengruppenNr = string.Format(string.Format("{{0:D0{0}}}", MiroRo.Misc.AI_Einstellungen.ISWargrpLen), System.Convert.ToInt32(strISWarengruppenNr));

            // Unlike the goods group variant, this has no length check. With a length of 4 it
            // removes one of the zeros just added, so "0012" becomes "012".
            if (m_bDorraTor && m_iLenWarenGrpNr == 4 && strISWarengruppenNr.StartsWith("0"))
                strISWarengruppenNr = strISWarengruppenNr.Substring(1);
            return strISWarengruppenNr;
        }

        /// <summary>
        /// Zips the finished export file into a backup folder. Once per calendar day, it also
        /// deletes backup zips older than the configured number of days and records that cleanup in
        /// the ini file.
        /// </summary>
        private void BackupXML(string strIShopNr, string strDateiname, string strDebugDatei, string strIniDatei)
        {
            // Nothing is written or pruned unless backups are enabled in the settings.
            if (!m_Einstellungen.bBackupXML)
                return;
            // An empty debug file name is replaced by the default log file for this shop number,
            // and the ini file is resolved from it. Both are used for the log lines and for the
            // cleanup timestamp below.
            if (strDebugDatei == string.Empty)
                strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);
            string strBackupVerzeichnis = m_Einstellungen.strBackupXML_Verzeichnis;
            // Without a configured directory, a default folder under DBCode.GetSCHUH() is used and
            // created on demand. A configured directory is never created; if it is missing, the
            // backup is skipped after a log entry.
            if (strBackupVerzeichnis == string.Empty)
            {
                strBackupVerzeichnis = DBCode.GetSCHUH() + "BackupIShopExport";
                if (!Directory.Exists(strBackupVerzeichnis))
                    Directory.CreateDirectory(strBackupVerzeichnis);
            }
            else
            {
                if (!Directory.Exists(strBackupVerzeichnis))
                {
                    DBCode.Write_Prot(string.Format("Verzeichnis {0} für Backup iShop-Export existiert nicht. Datei kann nicht gesichert werden.", strBackupVerzeichnis), strDebugDatei, true);
                    return;
                }
            }
            // The trailing backslash is needed because the zip path below is built by plain string
            // concatenation.
            if (!strBackupVerzeichnis.EndsWith("\\"))
                strBackupVerzeichnis += "\\";

            string strBackupDateiname, strBackupDateinamePfad, strZeitStempel;
            DateTime datumTemp = DateTime.Now;
            strZeitStempel = datumTemp.ToString("yyyyMMdd_HHmmss");
            // The zip name is the local time in yyyyMMdd_HHmmss form, an underscore, and the
            // export file name without its extension. The cleanup below depends on this layout,
            // with underscores at positions 8 and 15.
            strBackupDateinamePfad = string.Format("{0}{1}_{2}{3}", strBackupVerzeichnis, strZeitStempel, Path.GetFileNameWithoutExtension(strDateiname), ".zip");
            DBCode.Write_Prot(string.Format("Erstelle Backup des Exports nach Zip-Datei {0}{1}", strBackupVerzeichnis, strBackupDateinamePfad), strDebugDatei, true);
            // The result of createZip only decides which log line is written. The method goes on
            // to the cleanup either way.
            if (MidaVik.MidaVik.createZip(strBackupDateinamePfad, new string[] { strDateiname }, true, true))
                DBCode.Write_Prot(string.Format("Zip-Datei {0} wurde erstellt.", strBackupDateinamePfad), strDebugDatei, true);
            else
                DBCode.Write_Prot(string.Format("Zip-Datei {0} konnte nicht erstellt werden.", strBackupDateinamePfad), strDebugDatei, true);

            // A retention of 0 days disables pruning completely.
            if (m_Einstellungen.iBackupXML_Tage == 0)
                return;

            datumTemp = DateTime.Now;
            // This stamp uses yyyyMMddHHmmss without an underscore, so its first eight characters
            // are the date, as in the stored value it is compared with.
            strZeitStempel = datumTemp.ToString("yyyyMMddHHmmss");
            // Pruning runs at most once per calendar day: if the stored stamp has today's date,
            // the method stops here. The stored value needs at least eight characters for this
            // Substring call.
            if (m_Einstellungen.strBackupXML_BereiniungTimeStamp.Substring(0, 8) == strZeitStempel.Substring(0, 8))
                return;

            datumTemp = DateTime.Now;
            datumTemp = datumTemp.AddDays(-1 * m_Einstellungen.iBackupXML_Tage);
            // The limit is the last second of the day N days ago, in the same yyyyMMdd_HHmmss form
            // as the file names, so the two compare as strings. Example: with iBackupXML_Tage 7,
            // every backup from seven days ago or earlier sorts below the limit and is deleted.
            // Today's backups and those of the six days before are kept.
            string strZeitGrenze = datumTemp.ToString("yyyyMMdd") + "_" + "235959";
            string[] arrstrDateien = Directory.GetFiles(strBackupVerzeichnis, "*.zip");
            foreach (string strDatei in arrstrDateien)
            {
                strBackupDateiname = Path.GetFileName(strDatei);
                // Files that do not match the name layout (longer than 16 characters, underscores
                // at positions 8 and 15) are left untouched. For matching files, the first 15
                // characters are the timestamp compared with the limit.
                if (strBackupDateiname.Length > 16 && strBackupDateiname.Substring(8, 1) == "_" && strBackupDateiname.Substring(15, 1) == "_" && string.Compare(strBackupDateiname.Substring(0, 15), strZeitGrenze) < 0)
                {
                    // A failed delete is logged, and the loop continues with the next file.
                    try
                    {
                        System.IO.File.Delete(strDatei);
                    }
                    catch (Exception ex)
                    {
                        DBCode.Write_Prot(string.Format("Fehler beim Löschen von Backup-Zip-Datei {0}:\r\n{1}", strDatei, ex.ToString()), strDebugDatei, true);
                    }
                }
            }

            // Storing today's stamp makes later calls on the same day skip the pruning above.
            schreibeINI_BackupXML_BereiniungTimeStamp(strIShopNr, strZeitStempel, strDebugDatei, strIniDatei);
        }

        /// <summary>
        /// Gibt die Anzahl der Einträge in ISHOPART zurück. Falls ein Fehler auftritt wird 0 zurückgegeben.
        /// </summary>
        /// <returns>Anzahl der Datensätze in ISHOPART.</returns>
        public static int pruefeShopArtikelSchuheDe()
        {
            DBDatei dbdIShopArt = new DBDatei();
            // If opening or selecting the table fails, 0 is returned, so a caller cannot tell an
            // error from an empty table.
            if (dbdIShopArt.OpenDatei("ISHOPART") != DBCode.__r4success || dbdIShopArt.select("ISHOPART") != DBCode.__r4success)
                return 0;
            // The record count is read before the table is closed. The validity check guards the
            // close call.
            int iAnzArtikel = dbdIShopArt.recCount();
            if (dbdIShopArt != null && dbdIShopArt.isValid()) dbdIShopArt.close();
            return iAnzArtikel;
        }

        /// <summary>
        /// One update candidate, holding its article number, its last export check value and its
        /// record number.
        /// </summary>
        private class UpdateLimitInfo
        {
            public UpdateLimitInfo(string strIArtNr, int iRecNo)
            {
                IArtNr = strIArtNr;
                // LastExportCheck starts empty, so a new entry sorts ahead of every entry that has
                // a check value under the comparer below.
                LastExportCheck = "";
                RecNo = iRecNo;
            }
            public string IArtNr { get; set; }
            public string LastExportCheck { get; set; }
            /// <summary>
            /// Newtonsoft.Json leaves RecNo out of serialized JSON, so only IArtNr and
            /// LastExportCheck are written.
            /// </summary>
            [JsonIgnore]
            public int RecNo { get; set; }
        }

        /// <summary>
        /// Comparer zum Sortieren der eindeutigen updatefähigen Artikel. Sortiert zuerst nach letztem erfolgreichem Export (aufsteigend) und danach nach iArtNr.
        /// </summary>
        private class UpdateLimitInfoComparer : IComparer<UpdateLimitInfo>
        {
            public int Compare(UpdateLimitInfo x, UpdateLimitInfo y)
            {
                // Entries are ordered by LastExportCheck first, so an empty value sorts before any
                // non-empty one, and ties are broken by IArtNr. Both comparisons use
                // string.CompareTo, a culture-sensitive text comparison, not a date or numeric
                // comparison.
                if (x.LastExportCheck != y.LastExportCheck)
                {
                    return x.LastExportCheck.CompareTo(y.LastExportCheck);
                }
                return x.IArtNr.CompareTo(y.IArtNr);
            }
        }
    }
}
