/*
 * Builds the text of one CSV column for one article. The column's Kennung selects which article,
 * shop, stock, disposition, sales or return data is read; Text4CSV (given the column's Ersetzen
 * setting) and Int4CSV format each piece. A Kennung containing '+' is split, each part is resolved
 * by a recursive call, and the results are joined with spaces. Otherwise the Kennung is split on
 * ',' and each part passes through one large switch, its text appended with no separator. Array
 * data comes in three shapes: one element chosen by index, a "_1..n|" list joined by
 * m_strCSVAllgemein_Elementtrenner, and an "_anz1..n" count followed by every element.
 */
using System;
using System.Windows.Forms;

using MiroRo;

namespace VelnoVan
{
	public partial class AI_IShopExport : MiroRo.AI_Modell
	{
        /// <summary>
        /// Returns the text for one export column of one article. The article cases read
        /// elemArtikel without a null check. The shop data, the stock, disposition, sales and
        /// return detail objects, strFiliale and strGLN may each be null and then give an empty
        /// text or 0. iIndexVKPreis is a zero-based fallback position into the article's arrays,
        /// and iModus decides whether an "index" parameter may replace it. oStammdaten is only
        /// handed on to the name lookups and to recursive calls. The result is never null, because
        /// it starts as an empty string and only grows by concatenation.
        /// </summary>
        private string SchreibeCSVExportAllgemein_Artikel2Zeile_getWert(AI_IShopArtikel elemArtikel, AI_IShopStammdaten oStammdaten, AI_IShopDaten oShopDaten, int iModus, int iIndexVKPreis, string strFiliale, AI_CSVAllgemein_ExportSpalte oExportSpalte, string strGLN, AI_IShopArtikelBestandFiliale oBestandFiliale, AI_IShopArtikelDispositionTermin oDispositionTermin, AI_IShopArtikelVerkaufFiliale oVerkaufFiliale, AI_IShopArtikelRuecknahmeFiliale oRuecknahmeFiliale)
        {
            // Collects the column text. Every case appends to it, so a comma-separated Kennung
            // adds its parts in order. A combo cancelled by KOMBIFELDNURALLE, or a custom property
            // that is skipped, can leave it empty.
            string strWert = "";
            // Stays true unless a combo part comes back empty while the column has
            // KOMBIFELDNURALLE set to "1". Once false, the joined combo text is thrown away
            // instead of being appended.
            Boolean bKombiWert;

            // Scratch text shared by all cases. Single-element and list cases reset it before use,
            // and the combo branch builds the joined parts in it. A recursive call has its own
            // locals, so evaluating a combo part cannot overwrite the combo's strTemp.
            string strTemp = "";
            // Position into the article arrays. In single-element cases it ends up as a zero-based
            // index. In the list and count loops it runs from 1 to Length, which is why those
            // loops read element [i - 1]. Every case sets it before reading it, so no value leaks
            // from one case into the next.
            int i;
            // Holds the signed Menge of one sale or return element. It is set to 0 at the start of
            // each such case, so a missing element is written as 0.
            int iIndexReferenz;
            string strTrenner;
            // Receives parameter values from getParameterWert: KOMBIFELDNURALLE, shop, index and
            // text. The switch cases that read it set it to an empty string first, because the
            // same variable is reused across cases and comma-separated parts.
            string strKennung = "";
            string strSprache;
            string strCustPropID;
            string strFiliale2;
            // Unsigned quantity for the stock and disposition quantity cases. It starts each such
            // case at 0, so missing stock data, an index past the end or a null element all write
            // 0.
            uint ui;

            #region erweiterter Index

            // Raw text of the optional "index" parameter. The single-element cases parse it into
            // i, and only a positive integer counts as a valid index.
            string strIndex;
            #endregion


            // A '+' anywhere makes the whole Kennung a combo, even if it also contains commas.
            // Each '+' part is then resolved by the recursive call, whose own comma branch splits
            // any commas inside that part and concatenates their results.
            if (oExportSpalte.Kennung.Contains("+"))
            {
                #region Kombifeld
                // Cleared so that the joined combo text starts empty for this column.
                strTemp = "";
                bKombiWert = true;
                // RemoveEmptyEntries drops the empty pieces produced by a doubled, leading or
                // trailing '+'. Such pieces therefore neither add a space nor count as an empty
                // part under KOMBIFELDNURALLE.
                foreach (string strKennungTemp in oExportSpalte.Kennung.Split(new Char[] { '+' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    // Each part gets its own column object that keeps the parent's Name, Parameter
                    // and Ersetzen. Parameters such as index, sprache or id therefore apply to
                    // every part in the same way, and only the Kennung differs.
                    AI_CSVAllgemein_ExportSpalte oExportSpalte2 = new AI_CSVAllgemein_ExportSpalte(oExportSpalte.Name, strKennungTemp, oExportSpalte.Parameter, oExportSpalte.Ersetzen);

                    // A part contains no '+', so the recursive call always takes the comma branch
                    // and the recursion goes only one level deep. The article, all context
                    // objects, the mode and the fallback index are passed through unchanged.
                    string strTemp2 = SchreibeCSVExportAllgemein_Artikel2Zeile_getWert(elemArtikel, oStammdaten, oShopDaten, iModus, iIndexVKPreis, strFiliale, oExportSpalte2, strGLN, oBestandFiliale, oDispositionTermin, oVerkaufFiliale, oRuecknahmeFiliale);

                    // A part that yields nothing adds nothing, so no double spaces appear between
                    // values. Whether such an empty part cancels the whole combo is decided in the
                    // else branch below.
                    if (strTemp2 != string.Empty)
                    {
                        // wenn kein " Anfang und Ende: Delimiter (in CSV: SPACE) zwischenhängen... 
                        if (strKennungTemp.StartsWith("\"") && strKennungTemp.EndsWith("\""))
                        {
                            // fix-text gefunden: kein Delimiter
                            if (strTemp.EndsWith(" ")) strTemp = strTemp.Substring(0, strTemp.Length - 1);

                            // A quoted literal joins its neighbours directly: the space left by
                            // the previous part is removed and no space follows the literal.
                            // Example: artikelnr+"-"+farbenr with ArtikelNr 123 and FarbNr 45
                            // builds "123 ", then "123-", then "123-45 ". This assumes Text4CSV
                            // returns these pieces unchanged. The test looks at the part's
                            // Kennung, not at its result.
                            strTemp = strTemp + strTemp2;
                        }
                        else
                        {
                            // Every other non-empty part is followed by one space. The space after
                            // the last part is removed by the Trim below, so "123-45 " becomes
                            // "123-45".
                            strTemp = strTemp + strTemp2 + " ";
                        }
                    }
                    else if (oExportSpalte.getParameterWert("KOMBIFELDNURALLE", ref strKennung) && strKennung == "1")
                    {
                        bKombiWert = false;
                    }
                }
                // A cancelled combo appends nothing, so the method returns the empty strWert for
                // this column.
                if (bKombiWert)
                {
                    // Trim removes the trailing separator space and any whitespace at the outer
                    // edges of the first and last values. Spaces inside values and the single
                    // spaces between parts are kept.
                    strWert = strWert + strTemp.Trim();
                }
                #endregion
            }
            else
            {
                // Without '+', each comma-separated part is resolved in turn and its text is
                // appended with no separator. For example, "shopnr,artikelnr" gives the shop
                // number followed directly by the article number. Empty pieces from ",," are
                // dropped by RemoveEmptyEntries.
                foreach (string strKennung2 in oExportSpalte.Kennung.Split(new Char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    // The parameter is rebound to a single-part copy, so the outer switch and
                    // every inner switch compare against one Kennung. Name, Parameter and Ersetzen
                    // carry over, and later iterations copy from this copy. The rebinding changes
                    // only this local reference and leaves the caller's column object as it was.
                    oExportSpalte = new AI_CSVAllgemein_ExportSpalte(oExportSpalte.Name, strKennung2, oExportSpalte.Parameter, oExportSpalte.Ersetzen);
                    // Labels are compared as exact, case-sensitive strings. A Kennung that matches
                    // no label goes to default, which either writes a quoted literal or writes an
                    // empty formatted value.
                    switch (oExportSpalte.Kennung)
                    {
                        #region Stamm
                        // The shop cases read only oShopDaten, which may be null. A missing shop
                        // object or a null field gives an empty text. None of these cases touch
                        // the article.
                        case "shopnr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(oShopDaten != null && oShopDaten.ShopNr != null ? oShopDaten.ShopNr : "", oExportSpalte.Ersetzen);
                            break;
                        case "shopfiliale":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(oShopDaten != null && oShopDaten.FilialNr != null ? oShopDaten.FilialNr : "", oExportSpalte.Ersetzen);
                            break;
                        case "shopkurztext":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(oShopDaten != null && oShopDaten.Kurztext != null ? oShopDaten.Kurztext : "", oExportSpalte.Ersetzen);
                            break;
                        case "shopname1":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(oShopDaten != null && oShopDaten.Name1 != null ? oShopDaten.Name1 : "", oExportSpalte.Ersetzen);
                            break;
                        case "shopname2":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(oShopDaten != null && oShopDaten.Name2 != null ? oShopDaten.Name2 : "", oExportSpalte.Ersetzen);
                            break;

                        // iAktiv is formatted by Int4CSV. The column's Ersetzen setting is not
                        // passed for this value, unlike the text fields.
                        case "aktiv":
                            strWert = strWert + Int4CSV(elemArtikel.iAktiv);
                            break;
                        
                        // Plain text field: a null ArtikelNr becomes an empty string before
                        // formatting. The other single article fields below follow the same
                        // pattern.
                        case "artikelnr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.ArtikelNr != null ? elemArtikel.ArtikelNr : "", oExportSpalte.Ersetzen);
                            break;
                        // Both labels read the same replacement-article text. Each keeps only what
                        // follows its own five-character prefix, "alt: " or "neu: ".
                        case "artikelnr_alt":
                        case "artikelnr_neu":
                            #region ersatzartikel alt/neu
                            strTemp = "";
                            // ErsatzArtikel counts only when its Specified flag is set. It passes
                            // through Text4CSV here, before the prefix test, and the remainder is
                            // formatted again below. Ersetzen rules that change the prefix can
                            // therefore affect the match.
                            strTemp = SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.ErsatzArtikelSpecified && elemArtikel.ErsatzArtikel != null ? elemArtikel.ErsatzArtikel : "", oExportSpalte.Ersetzen);
                            
                            // Example: ErsatzArtikel "alt: 4711" gives "4711" for artikelnr_alt
                            // and an empty text for artikelnr_neu. A value without either prefix
                            // gives empty text for both. The test is case-sensitive and needs the
                            // space after the colon.
                            if ((oExportSpalte.Kennung == "artikelnr_alt" && strTemp.StartsWith("alt: ")) ||
                                (oExportSpalte.Kennung == "artikelnr_neu" && strTemp.StartsWith("neu: ")))
                            {
                                // A value that is exactly the five-character prefix has nothing
                                // after it and yields an empty text. Without this check,
                                // Substring(5) would be called on it.
                                if (strTemp.Length > 5)
                                    strTemp = strTemp.Substring(5);
                                else strTemp = "";
                            }
                            else
                                strTemp = "";
                            // The remainder, or the empty text, is formatted a second time with
                            // the same Ersetzen setting.
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            #endregion
                            break;
                        // Like ArtikelNr, a null FabrikArtikelNr becomes an empty text. Lagerort,
                        // Fabrikbezeichnung and BildNr below are handled the same way, with no
                        // lookup.
                        case "fabrikartikelnr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.FabrikArtikelNr != null ? elemArtikel.FabrikArtikelNr : "", oExportSpalte.Ersetzen);
                            break;
                        case "lagerort":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.Lagerort != null ? elemArtikel.Lagerort : "", oExportSpalte.Ersetzen);
                            break;
                        case "fabrikbezeichnung":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.Fabrikbezeichnung != null ? elemArtikel.Fabrikbezeichnung : "", oExportSpalte.Ersetzen);
                            break;
                        case "bildnr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.BildNr != null ? elemArtikel.BildNr : "", oExportSpalte.Ersetzen);
                            break;

                        // The product group number itself is written. warengruppenname below turns
                        // the same number into a name.
                        case "warengruppennr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.WarengruppenNr != null ? elemArtikel.WarengruppenNr : "", oExportSpalte.Ersetzen);
                            break;
                        // The name's language comes from the "sprache" parameter. A missing or
                        // empty parameter falls back to m_strStandardSprache.
                        case "warengruppenname":
                            strSprache = "";
                            if (!oExportSpalte.getParameterWert("sprache", ref strSprache) || strSprache == string.Empty) strSprache = m_strStandardSprache;
                            // The name is looked up only when the article has a group number;
                            // otherwise the text is empty and getIShopWarengruppenName is not
                            // called.
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.WarengruppenNr != null ? getIShopWarengruppenName(elemArtikel.WarengruppenNr, strSprache, oStammdaten) : "", oExportSpalte.Ersetzen);
                            break;
                        case "farbenr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.FarbNr != null ? elemArtikel.FarbNr : "", oExportSpalte.Ersetzen);
                            break;
                        // Same language rule as warengruppenname. The colour number is resolved
                        // through getIShopFarbName and the master data.
                        case "farbename":
                            strSprache = "";
                            if (!oExportSpalte.getParameterWert("sprache", ref strSprache) || strSprache == string.Empty) strSprache = m_strStandardSprache;
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.FarbNr != null ? getIShopFarbName(elemArtikel.FarbNr, strSprache, oStammdaten) : "", oExportSpalte.Ersetzen);
                            break;
                        case "materialnr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.MaterialNr != null ? elemArtikel.MaterialNr : "", oExportSpalte.Ersetzen);
                            break;
                        // Same language rule. The material number is resolved through
                        // getIShopMaterialName.
                        case "materialname":
                            strSprache = "";
                            if (!oExportSpalte.getParameterWert("sprache", ref strSprache) || strSprache == string.Empty) strSprache = m_strStandardSprache;
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.MaterialNr != null ? getIShopMaterialName(elemArtikel.MaterialNr, strSprache, oStammdaten) : "", oExportSpalte.Ersetzen);
                            break;
                        case "herstellernr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HerstellerNr != null ? elemArtikel.HerstellerNr : "", oExportSpalte.Ersetzen);
                            break;
                        // The manufacturer name comes from getHerstellerName and the master data.
                        // No language parameter is read, so the same name is written whatever
                        // "sprache" says.
                        case "herstellername":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HerstellerNr != null ? getHerstellerName(elemArtikel.HerstellerNr, oStammdaten) : "", oExportSpalte.Ersetzen);
                            break;
                        case "lieferantennr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.LieferantenNr != null ? elemArtikel.LieferantenNr : "", oExportSpalte.Ersetzen);
                            break;
                        // The supplier name uses the same getHerstellerName lookup as the
                        // manufacturer, keyed by LieferantenNr. A null number gives an empty text.
                        case "lieferantenname":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.LieferantenNr != null ? getHerstellerName(elemArtikel.LieferantenNr, oStammdaten) : "", oExportSpalte.Ersetzen);
                            break;
                        case "markennr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.MarkenNr != null ? elemArtikel.MarkenNr : "", oExportSpalte.Ersetzen);
                            break;
                        // The brand name also goes through getHerstellerName, keyed by MarkenNr.
                        case "markenname":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.MarkenNr != null ? getHerstellerName(elemArtikel.MarkenNr, oStammdaten) : "", oExportSpalte.Ersetzen);
                            break;
                        case "groessengangnr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.GroessengangNr != null ? elemArtikel.GroessengangNr : "", oExportSpalte.Ersetzen);
                            break;

                        // The VAT rate is held as text and passed on as text, so its number format
                        // is whatever the article data holds.
                        case "mehrwertsteuersatz":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.Mehrwertsteuersatz != null ? elemArtikel.Mehrwertsteuersatz : "", oExportSpalte.Ersetzen);
                            break;
                            #endregion

                        #region Verkaufspreise
                        // Single sales-price element. Each label reads one field of the price
                        // chosen by the index rule below. grindex2 pads the size index to two
                        // digits, and the EK labels read purchase prices from the same element.
                        case "vkpreise_vkpreis":
                        case "vkpreise_vkpreis_grindex":
                        case "vkpreise_vkpreis_grindex2":
                        case "vkpreise_vkpreis_waehrung":
                        case "vkpreise_vkpreis_vk1":
                        case "vkpreise_vkpreis_vk2":
                        case "vkpreise_vkpreis_vk3":
                        case "vkpreise_vkpreis_altpreispangv":
                        case "vkpreise_vkpreis_groesse":
                        case "vkpreise_vkpreis_groessedruck":
                        case "vkpreise_vkpreis_groesseshop":
                        case "vkpreise_vkpreis_ekbrutto":
                        case "vkpreise_vkpreis_eknetto":
                            strTemp = "";

                            // Modes 0 and 2 accept a 1-based "index" parameter. Any other mode, or
                            // a missing, non-numeric or non-positive index, uses the caller's
                            // zero-based iIndexVKPreis. Example: index "3" selects element [2],
                            // while index "0" or "x" falls back to iIndexVKPreis.
                            strIndex = "";
                            if (iModus == 0 || iModus == 2)
                            {
                                if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                    int.TryParse(strIndex, out i) && i > 0)
                                {
                                    // Converts the 1-based parameter to the zero-based array
                                    // position.
                                    i = i - 1;
                                }
                                else
                                {
                                    i = iIndexVKPreis;
                                }
                            }
                            else
                            {
                                // Outside modes 0 and 2 the "index" parameter is ignored
                                // completely, even when it is set.
                                i = iIndexVKPreis;
                            }

                            // The element is read only if the price array exists, i lies below its
                            // length and the element is not null. Otherwise strTemp stays empty
                            // and an empty value is written.
                            if (elemArtikel.VKPreise != null && elemArtikel.VKPreise.VKPreis != null && elemArtikel.VKPreise.VKPreis.Length > 0 &&
                                i < elemArtikel.VKPreise.VKPreis.Length && elemArtikel.VKPreise.VKPreis[i] != null)
                            {
                                // The inner switch reuses the outer Kennung, so each label selects
                                // exactly one field of the chosen price.
                                switch (oExportSpalte.Kennung)
                                {
                                    #region einzele Werte

                                    case "vkpreise_vkpreis":
                                        strTemp = elemArtikel.VKPreise.VKPreis[i].VKPreis != null ? elemArtikel.VKPreise.VKPreis[i].VKPreis : "";
                                        break;
                                    case "vkpreise_vkpreis_grindex":
                                        strTemp = elemArtikel.VKPreise.VKPreis[i].GrIndex != null ? elemArtikel.VKPreise.VKPreis[i].GrIndex : "";
                                        break;
                                    // Same field as grindex, with two-digit padding applied below.
                                    case "vkpreise_vkpreis_grindex2":
                                        strTemp = elemArtikel.VKPreise.VKPreis[i].GrIndex != null ? elemArtikel.VKPreise.VKPreis[i].GrIndex : "";
                                        // Example: size index "5" becomes "05"; "12" and longer
                                        // values stay as they are, and an empty index stays empty.
                                        if (strTemp != String.Empty && strTemp.Length < 2) strTemp = strTemp.PadLeft(2, '0');
                                        break;
                                    case "vkpreise_vkpreis_waehrung":
                                        strTemp = elemArtikel.VKPreise.VKPreis[i].Waehrung != null ? elemArtikel.VKPreise.VKPreis[i].Waehrung : "";
                                        break;
                                    case "vkpreise_vkpreis_vk1":
                                        strTemp = elemArtikel.VKPreise.VKPreis[i].VK1 != null ? elemArtikel.VKPreise.VKPreis[i].VK1 : "";
                                        break;
                                    case "vkpreise_vkpreis_vk2":
                                        strTemp = elemArtikel.VKPreise.VKPreis[i].VK2 != null ? elemArtikel.VKPreise.VKPreis[i].VK2 : "";
                                        break;
                                    case "vkpreise_vkpreis_vk3":
                                        strTemp = elemArtikel.VKPreise.VKPreis[i].VK3 != null ? elemArtikel.VKPreise.VKPreis[i].VK3 : "";
                                        break;
                                    case "vkpreise_vkpreis_altpreispangv":
                                        strTemp = elemArtikel.VKPreise.VKPreis[i].AltPreisPAngV != null ? elemArtikel.VKPreise.VKPreis[i].AltPreisPAngV : "";
                                        break;
                                    case "vkpreise_vkpreis_groesse":
                                        strTemp = elemArtikel.VKPreise.VKPreis[i].Groesse != null ? elemArtikel.VKPreise.VKPreis[i].Groesse : "";
                                        break;
                                    case "vkpreise_vkpreis_groessedruck":
                                        strTemp = elemArtikel.VKPreise.VKPreis[i].GroesseDruck != null ? elemArtikel.VKPreise.VKPreis[i].GroesseDruck : "";
                                        break;
                                    case "vkpreise_vkpreis_groesseshop":
                                        strTemp = elemArtikel.VKPreise.VKPreis[i].GroesseShop != null ? elemArtikel.VKPreise.VKPreis[i].GroesseShop : "";
                                        break;
                                    case "vkpreise_vkpreis_ekbrutto":
                                        strTemp = elemArtikel.VKPreise.VKPreis[i].EKBrutto != null ? elemArtikel.VKPreise.VKPreis[i].EKBrutto : "";
                                        break;
                                    case "vkpreise_vkpreis_eknetto":
                                        strTemp = elemArtikel.VKPreise.VKPreis[i].EKNetto != null ? elemArtikel.VKPreise.VKPreis[i].EKNetto : "";
                                        break;

                                    #endregion
                                }
                            }
                            // Written in every case, so a missing price still produces one empty
                            // formatted value.
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // List form: the chosen field of every price element is joined with
                        // m_strCSVAllgemein_Elementtrenner into a single text value.
                        case "vkpreise_vkpreis_1..n|":
                        case "vkpreise_vkpreis_grindex_1..n|":
                        case "vkpreise_vkpreis_waehrung_1..n|":
                        case "vkpreise_vkpreis_vk1_1..n|":
                        case "vkpreise_vkpreis_vk2_1..n|":
                        case "vkpreise_vkpreis_vk3_1..n|":
                        case "vkpreise_vkpreis_altpreispangv_1..n|":
                        case "vkpreise_vkpreis_groesse_1..n|":
                        case "vkpreise_vkpreis_groessedruck_1..n|":
                        case "vkpreise_vkpreis_groesseshop_1..n|":
                        case "vkpreise_vkpreis_ekbrutto_1..n|":
                        case "vkpreise_vkpreis_eknetto_1..n|":
                            strTemp = "";

                            // Lists are built only in modes 0 and 2. In any other mode, or when
                            // the article has no prices, the value is an empty text.
                            if ((iModus == 0 || iModus == 2) && elemArtikel.VKPreise != null && elemArtikel.VKPreise.VKPreis != null && elemArtikel.VKPreise.VKPreis.Length > 0)
                            {
                                // The counter runs from 1 to Length and reads element [i - 1].
                                for (i = 1; i <= elemArtikel.VKPreise.VKPreis.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        #region einzele Werte

                                        case "vkpreise_vkpreis_1..n|":
                                            // A null element or field still adds its separator,
                                            // which keeps positions aligned between list columns.
                                            // Example with separator "|": prices "10", "20" and a
                                            // null third element give "10|20||" before the final
                                            // trim.
                                            strTemp = strTemp + (elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].VKPreis != null ? elemArtikel.VKPreise.VKPreis[i - 1].VKPreis : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "vkpreise_vkpreis_grindex_1..n|":
                                            strTemp = strTemp + (elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].GrIndex != null ? elemArtikel.VKPreise.VKPreis[i - 1].GrIndex : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "vkpreise_vkpreis_waehrung_1..n|":
                                            strTemp = strTemp + (elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].Waehrung != null ? elemArtikel.VKPreise.VKPreis[i - 1].Waehrung : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "vkpreise_vkpreis_vk1_1..n|":
                                            strTemp = strTemp + (elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].VK1 != null ? elemArtikel.VKPreise.VKPreis[i - 1].VK1 : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "vkpreise_vkpreis_vk2_1..n|":
                                            strTemp = strTemp + (elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].VK2 != null ? elemArtikel.VKPreise.VKPreis[i - 1].VK2 : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "vkpreise_vkpreis_vk3_1..n|":
                                            strTemp = strTemp + (elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].VK3 != null ? elemArtikel.VKPreise.VKPreis[i - 1].VK3 : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "vkpreise_vkpreis_altpreispangv_1..n|":
                                            strTemp = strTemp + (elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].AltPreisPAngV != null ? elemArtikel.VKPreise.VKPreis[i - 1].AltPreisPAngV : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "vkpreise_vkpreis_groesse_1..n|":
                                            strTemp = strTemp + (elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].Groesse != null ? elemArtikel.VKPreise.VKPreis[i - 1].Groesse : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "vkpreise_vkpreis_groessedruck_1..n|":
                                            strTemp = strTemp + (elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].GroesseDruck != null ? elemArtikel.VKPreise.VKPreis[i - 1].GroesseDruck : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "vkpreise_vkpreis_groesseshop_1..n|":
                                            strTemp = strTemp + (elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].GroesseShop != null ? elemArtikel.VKPreise.VKPreis[i - 1].GroesseShop : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "vkpreise_vkpreis_ekbrutto_1..n|":
                                            strTemp = strTemp + (elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].EKBrutto != null ? elemArtikel.VKPreise.VKPreis[i - 1].EKBrutto : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "vkpreise_vkpreis_eknetto_1..n|":
                                            strTemp = strTemp + (elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].EKNetto != null ? elemArtikel.VKPreise.VKPreis[i - 1].EKNetto : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;

                                        #endregion
                                    }
                                }
                                // Drops the last character, which is the trailing separator when
                                // the separator is one character long. The example above becomes
                                // "10|20|". An empty accumulator stays empty.
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }
                            // The joined list goes through Text4CSV as a single value.
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count form: first the number of price elements, then the chosen field of
                        // each element as its own formatted value.
                        case "vkpreise_vkpreis_anz1..n":
                        case "vkpreise_vkpreis_grindex_anz1..n":
                        case "vkpreise_vkpreis_waehrung_anz1..n":
                        case "vkpreise_vkpreis_vk1_anz1..n":
                        case "vkpreise_vkpreis_vk2_anz1..n":
                        case "vkpreise_vkpreis_vk3_anz1..n":
                        case "vkpreise_vkpreis_altpreispangv_anz1..n":
                        case "vkpreise_vkpreis_groesse_anz1..n":
                        case "vkpreise_vkpreis_groessedruck_anz1..n":
                        case "vkpreise_vkpreis_groesseshop_anz1..n":
                        case "vkpreise_vkpreis_ekbrutto_anz1..n":
                        case "vkpreise_vkpreis_eknetto_anz1..n":
                            // Same mode and presence rule as the list form. If it fails, only a
                            // count of 0 is written and no element values follow.
                            if ((iModus == 0 || iModus == 2) && elemArtikel.VKPreise != null && elemArtikel.VKPreise.VKPreis != null && elemArtikel.VKPreise.VKPreis.Length > 0)
                            {
                                // The count comes before the element values. For example, three
                                // prices give 3 followed by three values.
                                strWert = strWert + Int4CSV(elemArtikel.VKPreise.VKPreis.Length);

                                for (i = 1; i <= elemArtikel.VKPreise.VKPreis.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        #region einzele Werte

                                        case "vkpreise_vkpreis_anz1..n":
                                            strTemp = elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].VKPreis != null ? elemArtikel.VKPreise.VKPreis[i - 1].VKPreis : "") : "";
                                            break;
                                        case "vkpreise_vkpreis_grindex_anz1..n":
                                            strTemp = elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].GrIndex != null ? elemArtikel.VKPreise.VKPreis[i - 1].GrIndex : "") : "";
                                            break;
                                        case "vkpreise_vkpreis_waehrung_anz1..n":
                                            strTemp = elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].Waehrung != null ? elemArtikel.VKPreise.VKPreis[i - 1].Waehrung : "") : "";
                                            break;
                                        case "vkpreise_vkpreis_vk1_anz1..n":
                                            strTemp = elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].VK1 != null ? elemArtikel.VKPreise.VKPreis[i - 1].VK1 : "") : "";
                                            break;
                                        case "vkpreise_vkpreis_vk2_anz1..n":
                                            strTemp = elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].VK2 != null ? elemArtikel.VKPreise.VKPreis[i - 1].VK2 : "") : "";
                                            break;
                                        case "vkpreise_vkpreis_vk3_anz1..n":
                                            strTemp = elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].VK3 != null ? elemArtikel.VKPreise.VKPreis[i - 1].VK3 : "") : "";
                                            break;
                                        case "vkpreise_vkpreis_altpreispangv_anz1..n":
                                            strTemp = elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].AltPreisPAngV != null ? elemArtikel.VKPreise.VKPreis[i - 1].AltPreisPAngV : "") : "";
                                            break;
                                        case "vkpreise_vkpreis_groesse_anz1..n":
                                            strTemp = elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].Groesse != null ? elemArtikel.VKPreise.VKPreis[i - 1].Groesse : "") : "";
                                            break;
                                        case "vkpreise_vkpreis_groessedruck_anz1..n":
                                            strTemp = elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].GroesseDruck != null ? elemArtikel.VKPreise.VKPreis[i - 1].GroesseDruck : "") : "";
                                            break;
                                        case "vkpreise_vkpreis_groesseshop_anz1..n":
                                            strTemp = elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].GroesseShop != null ? elemArtikel.VKPreise.VKPreis[i - 1].GroesseShop : "") : "";
                                            break;
                                        case "vkpreise_vkpreis_ekbrutto_anz1..n":
                                            strTemp = elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].EKBrutto != null ? elemArtikel.VKPreise.VKPreis[i - 1].EKBrutto : "") : "";
                                            break;
                                        case "vkpreise_vkpreis_eknetto_anz1..n":
                                            strTemp = elemArtikel.VKPreise.VKPreis[i - 1] != null ? (elemArtikel.VKPreise.VKPreis[i - 1].EKNetto != null ? elemArtikel.VKPreise.VKPreis[i - 1].EKNetto : "") : "";
                                            break;

                                        #endregion
                                    }
                                    // Each element value gets its own Text4CSV call, unlike the
                                    // list form, which formats one joined text. A null element
                                    // gives an empty value, so the number of values written equals
                                    // the count.
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                // No values follow a count of 0.
                                strWert = strWert + Int4CSV(0);
                            }
                            break;
                        #endregion
                        #region Shoppreise
                        // Shop prices: the value is delegated to getArtikelShoppreise_Wert with
                        // the Kennung, the article's shop prices, the shop id and the element
                        // index.
                        case "shoppreise_vkpreise_shop":
                        case "shoppreise_vkpreise_waehrung":
                        case "shoppreise_vkpreise_vkpreis":
                        case "shoppreise_vkpreise_vkpreis_grindex":
                        case "shoppreise_vkpreise_vkpreis_grindex2":
                        case "shoppreise_vkpreise_vkpreis_vk1":
                        case "shoppreise_vkpreise_vkpreis_vk2":
                        case "shoppreise_vkpreise_vkpreis_vk3":
                        case "shoppreise_vkpreise_vkpreis_altpreispangv":
                            strTemp = "";

                            // The index is chosen by the same mode rule as the sales prices: a
                            // 1-based "index" in modes 0 and 2, otherwise iIndexVKPreis.
                            strIndex = "";
                            if (iModus == 0 || iModus == 2)
                            {
                                if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                    int.TryParse(strIndex, out i) && i > 0)
                                {
                                    i = i - 1;
                                }
                                else
                                {
                                    i = iIndexVKPreis;
                                }
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            strTemp = "";

                            // The "shop" parameter is required. strKennung is reset first because
                            // it is shared scratch text.
                            strKennung = "";
                            // Without a shop id, or when the article has no shop prices, the
                            // lookup is skipped and an empty text is written.
                            if (oExportSpalte.getParameterWert("shop", ref strKennung) && strKennung != string.Empty &&
                                elemArtikel.ShopPreise != null && elemArtikel.ShopPreise.ShopVKPreise != null &&
                                elemArtikel.ShopPreise.ShopVKPreise.Length > 0)
                            {
                                // The Kennung is passed on so the helper can pick the field. i is
                                // already zero-based at this point.
                                strTemp = getArtikelShoppreise_Wert(oExportSpalte.Kennung, elemArtikel.ShopPreise, strKennung, i);
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;
                        #endregion
                        #region Kurzbeschreibungen
                        // Short description in one language, taken from the article's short
                        // descriptions. With no descriptions the value is empty.
                        case "kurzbeschreibungen_kurzbeschreibung_text":
                            strTemp = "";

                            if (elemArtikel.Kurzbeschreibungen != null && elemArtikel.Kurzbeschreibungen.Kurzbeschreibung != null && elemArtikel.Kurzbeschreibungen.Kurzbeschreibung.Length > 0)
                            {
                                strSprache = "";
                                // Language from "sprache", else m_strStandardSprache.
                                if (!oExportSpalte.getParameterWert("sprache", ref strSprache) || strSprache == string.Empty) strSprache = m_strStandardSprache;

                                // The loop does not stop at a match, so when several entries share
                                // the language the last one wins. The comparison is exact and
                                // case-sensitive.
                                foreach (AI_IShopArtikelKurzbeschreibung elemKurzbeschreibung in elemArtikel.Kurzbeschreibungen.Kurzbeschreibung)
                                {
                                    // Null entries and entries without a language are skipped
                                    // instead of causing a failure.
                                    if (elemKurzbeschreibung != null)
                                    {
                                        if (elemKurzbeschreibung.Sprache != null)
                                        {
                                            if (elemKurzbeschreibung.Sprache == strSprache)
                                            {
                                                strTemp = elemKurzbeschreibung.Text != null ? elemKurzbeschreibung.Text : "";
                                            }
                                        }
                                    }
                                }
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;
                        #endregion
                        #region Beschreibungen
                        // Long description, chosen by the same language rule as the short
                        // description. Here too the last matching entry wins.
                        case "beschreibungen_beschreibung_text":
                            strTemp = "";

                            if (elemArtikel.Beschreibungen != null && elemArtikel.Beschreibungen.Beschreibung != null && elemArtikel.Beschreibungen.Beschreibung.Length > 0)
                            {
                                strSprache = "";
                                // Language from "sprache", else m_strStandardSprache.
                                if (!oExportSpalte.getParameterWert("sprache", ref strSprache) || strSprache == string.Empty) strSprache = m_strStandardSprache;

                                foreach (AI_IShopArtikelBeschreibung elemBeschreibung in elemArtikel.Beschreibungen.Beschreibung)
                                {
                                    if (elemBeschreibung != null)
                                    {
                                        if (elemBeschreibung.Sprache != null)
                                        {
                                            if (elemBeschreibung.Sprache == strSprache)
                                            {
                                                strTemp = elemBeschreibung.Text != null ? elemBeschreibung.Text : "";
                                            }
                                        }
                                    }
                                }
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;
                        #endregion
                        #region Artikelkategorien
                        // Category number at a 1-based position given by the "index" parameter.
                        // There is no fallback to iIndexVKPreis and no mode check, so without a
                        // valid index, or with an index beyond the array, the value is empty.
                        case "artikelkategorien_artikelkategorienr":
                            strTemp = "";

                            strKennung = "";
                            // Example: with three categories, index "2" reads Kategorie[1], while
                            // "4" or "0" gives an empty text. The bounds test uses <= Length
                            // because i is still 1-based here.
                            if (oExportSpalte.getParameterWert("index", ref strKennung) && strKennung != string.Empty &&
                                int.TryParse(strKennung, out i) && i > 0 &&
                                elemArtikel.Kategorien != null && elemArtikel.Kategorien.Kategorie != null &&
                                i <= elemArtikel.Kategorien.Kategorie.Length &&
                                elemArtikel.Kategorien.Kategorie[i - 1] != null &&
                                elemArtikel.Kategorien.Kategorie[i - 1].KategorieNr != null)
                            {
                                strTemp = elemArtikel.Kategorien.Kategorie[i - 1].KategorieNr;
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;
                        // Category name at the indexed position, using the same index rule. The
                        // language comes from "sprache" or the default, and the name from
                        // getIShopKategorieName.
                        case "artikelkategorien_artikelkategoriename":
                            strTemp = "";

                            strKennung = "";
                            if (oExportSpalte.getParameterWert("index", ref strKennung) && strKennung != string.Empty &&
                                int.TryParse(strKennung, out i) && i > 0 &&
                                elemArtikel.Kategorien != null && elemArtikel.Kategorien.Kategorie != null &&
                                i <= elemArtikel.Kategorien.Kategorie.Length &&
                                elemArtikel.Kategorien.Kategorie[i - 1] != null)
                            {
                                strSprache = "";
                                if (!oExportSpalte.getParameterWert("sprache", ref strSprache) || strSprache == string.Empty) strSprache = m_strStandardSprache;
                                strTemp = getIShopKategorieName(elemArtikel.Kategorien.Kategorie[i - 1].KategorieNr, strSprache, oStammdaten);
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;
                        // List form over all categories, with no mode check. The number variant
                        // joins the numbers; the name variant joins the names it looks up.
                        case "artikelkategorien_artikelkategorie_1..n|":
                        case "artikelkategorien_artikelkategoriename_1..n|":
                            strTemp = "";

                            if (elemArtikel.Kategorien != null && elemArtikel.Kategorien.Kategorie != null && elemArtikel.Kategorien.Kategorie.Length > 0)
                            {
                                for (i = 1; i <= elemArtikel.Kategorien.Kategorie.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "artikelkategorien_artikelkategorie_1..n|":
                                            strTemp = strTemp + (elemArtikel.Kategorien.Kategorie[i - 1] != null ? (elemArtikel.Kategorien.Kategorie[i - 1].KategorieNr != null ? elemArtikel.Kategorien.Kategorie[i - 1].KategorieNr : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "artikelkategorien_artikelkategoriename_1..n|":
                                            // The language is read again for each element. It
                                            // gives the same value every time because the
                                            // parameters do not change inside the loop.
                                            strSprache = "";
                                            if (!oExportSpalte.getParameterWert("sprache", ref strSprache) || strSprache == string.Empty) strSprache = m_strStandardSprache;
                                            // A null element or null number gives an empty entry
                                            // without a lookup, and its separator is still added.
                                            strTemp = strTemp + (elemArtikel.Kategorien.Kategorie[i - 1] != null ? (elemArtikel.Kategorien.Kategorie[i - 1].KategorieNr != null ? getIShopKategorieName(elemArtikel.Kategorien.Kategorie[i - 1].KategorieNr, strSprache, oStammdaten) : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                    }
                                }
                                // Trailing separator removed, as in the other list forms.
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count form over categories: the count, then one formatted number or name
                        // per category. No categories give a single 0.
                        case "artikelkategorien_artikelkategorie_anz1..n":
                        case "artikelkategorien_artikelkategoriename_anz1..n":
                            if (elemArtikel.Kategorien != null && elemArtikel.Kategorien.Kategorie != null && elemArtikel.Kategorien.Kategorie.Length > 0)
                            {
                                strWert = strWert + Int4CSV(elemArtikel.Kategorien.Kategorie.Length);

                                for (i = 1; i <= elemArtikel.Kategorien.Kategorie.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "artikelkategorien_artikelkategorie_anz1..n":
                                            strTemp = elemArtikel.Kategorien.Kategorie[i - 1] != null ? (elemArtikel.Kategorien.Kategorie[i - 1].KategorieNr != null ? elemArtikel.Kategorien.Kategorie[i - 1].KategorieNr : "") : "";
                                            break;
                                        case "artikelkategorien_artikelkategoriename_anz1..n":
                                            strSprache = "";
                                            if (!oExportSpalte.getParameterWert("sprache", ref strSprache) || strSprache == string.Empty) strSprache = m_strStandardSprache;
                                            strTemp = elemArtikel.Kategorien.Kategorie[i - 1] != null ? (elemArtikel.Kategorien.Kategorie[i - 1].KategorieNr != null ? getIShopKategorieName(elemArtikel.Kategorien.Kategorie[i - 1].KategorieNr, strSprache, oStammdaten) : "") : "";
                                            break;
                                    }
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;
                        #endregion
                        #region Bestände
                        // Stock quantity of one element. Only mode 0 honours the "index" parameter
                        // here; mode 2 and all other modes use iIndexVKPreis.
                        case "bestaende_bestand":
                            ui = 0;

                            strIndex = "";
                            if (iModus == 0 && oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                int.TryParse(strIndex, out i) && i > 0)
                            {
                                // Converts the 1-based parameter to the zero-based position.
                                i = i - 1;
                            }
                            else
                            {
                                i = iIndexVKPreis;

                            }

                            // Missing stock data, an index past the end or a null element leave ui
                            // at 0.
                            if (elemArtikel.Bestaende != null && elemArtikel.Bestaende.Bestand != null && elemArtikel.Bestaende.Bestand.Length > 0 &&
                                i < elemArtikel.Bestaende.Bestand.Length && elemArtikel.Bestaende.Bestand[i] != null)
                            {
                                // Menge is stored in the unsigned ui and written by Int4CSV, not
                                // by Text4CSV.
                                ui = elemArtikel.Bestaende.Bestand[i].Menge;
                            }
                            strWert = strWert + Int4CSV(ui);
                            break;
                        // Size index of one stock element, with the same mode-0-only index rule.
                        // Both labels share this branch.
                        case "bestaende_bestand_grindex":
                        case "bestaende_bestand_grindex2":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 && oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                int.TryParse(strIndex, out i) && i > 0)
                            {
                                i = i - 1;
                            }
                            else
                            {
                                i = iIndexVKPreis;

                            }

                            if (elemArtikel.Bestaende != null && elemArtikel.Bestaende.Bestand != null && elemArtikel.Bestaende.Bestand.Length > 0 &&
                                i < elemArtikel.Bestaende.Bestand.Length && elemArtikel.Bestaende.Bestand[i] != null)
                            {
                                strTemp = elemArtikel.Bestaende.Bestand[i].GrIndex != null ? elemArtikel.Bestaende.Bestand[i].GrIndex : "";
                                // The two-digit padding applies only to the grindex2 label.
                                if (oExportSpalte.Kennung == "bestaende_bestand_grindex2" && strTemp != string.Empty && strTemp.Length < 2) strTemp = strTemp.PadLeft(2, '0');
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // List form over all stock elements. It is built only in mode 0, while
                        // most other price and code lists also allow mode 2.
                        case "bestaende_bestand_1..n|":
                        case "bestaende_bestand_grindex_1..n|":
                            strTemp = "";

                            if (iModus == 0 && elemArtikel.Bestaende != null && elemArtikel.Bestaende.Bestand != null && elemArtikel.Bestaende.Bestand.Length > 0)
                            {
                                for (i = 1; i <= elemArtikel.Bestaende.Bestand.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "bestaende_bestand_1..n|":
                                            // Quantities are converted with ToString directly, not
                                            // through Int4CSV. Null elements give empty entries.
                                            strTemp = strTemp + (elemArtikel.Bestaende.Bestand[i - 1] != null ? elemArtikel.Bestaende.Bestand[i - 1].Menge.ToString() : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "bestaende_bestand_grindex_1..n|":
                                            strTemp = strTemp + (elemArtikel.Bestaende.Bestand[i - 1] != null ? (elemArtikel.Bestaende.Bestand[i - 1].GrIndex != null ? elemArtikel.Bestaende.Bestand[i - 1].GrIndex : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                    }
                                }
                                // Trailing separator removed.
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count form over stock elements, with no mode check. No stock data gives
                        // a single 0.
                        case "bestaende_bestand_anz1..n":
                        case "bestaende_bestand_grindex_anz1..n":
                            if (elemArtikel.Bestaende != null && elemArtikel.Bestaende.Bestand != null && elemArtikel.Bestaende.Bestand.Length > 0)
                            {
                                strWert = strWert + Int4CSV(elemArtikel.Bestaende.Bestand.Length);

                                for (i = 1; i <= elemArtikel.Bestaende.Bestand.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "bestaende_bestand_anz1..n":
                                            strTemp = elemArtikel.Bestaende.Bestand[i - 1] != null ? elemArtikel.Bestaende.Bestand[i - 1].Menge.ToString() : "";
                                            break;
                                        case "bestaende_bestand_grindex_anz1..n":
                                            strTemp = elemArtikel.Bestaende.Bestand[i - 1] != null ? (elemArtikel.Bestaende.Bestand[i - 1].GrIndex != null ? elemArtikel.Bestaende.Bestand[i - 1].GrIndex : "") : "";
                                            break;
                                    }
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;
                        #endregion
                        #region Bestände Details
                        // The per-branch stock detail object comes from the caller. These two
                        // cases write its branch and GLN, or an empty text when the object or
                        // field is null.
                        case "bestaendedetails_filiale":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(oBestandFiliale != null && oBestandFiliale.Filiale != null ? oBestandFiliale.Filiale : "", oExportSpalte.Ersetzen);
                            break;
                        case "bestaendedetails_gln":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(oBestandFiliale != null && oBestandFiliale.GLN != null ? oBestandFiliale.GLN : "", oExportSpalte.Ersetzen);
                            break;
                        // Stock quantity of one element of the detail object. The "index"
                        // parameter counts in modes 0 and 2.
                        case "bestaendedetails_bestand":
                            ui = 0;

                            strIndex = "";
                            strFiliale2 = "";
                            if (iModus == 0 || iModus == 2)
                            {
                                if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                    int.TryParse(strIndex, out i) && i > 0)
                                {
                                    i = i - 1;
                                }
                                else
                                {
                                    i = iIndexVKPreis;
                                }
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            // In mode 1, a "filiale" parameter makes the method look up that
                            // branch's stock detail through
                            // SchreibeCSVExportAllgemein_Artikel2Zeile_getBestandFiliale. The
                            // replacement changes only this call's parameter, so later
                            // comma-separated parts of the same column see it but the caller's
                            // variable does not.
                            if (iModus == 1 && oExportSpalte.getParameterWert("filiale", ref strFiliale2) && strFiliale2 != string.Empty)
                            {
                                // oBestand ggf. neu suchen
                                oBestandFiliale = SchreibeCSVExportAllgemein_Artikel2Zeile_getBestandFiliale(ref elemArtikel, strFiliale2);
                            }

                            // Missing detail data, an index past the end or a null element leave
                            // ui at 0.
                            if (oBestandFiliale != null && oBestandFiliale.Bestand != null && oBestandFiliale.Bestand.Length > 0 &&
                                i < oBestandFiliale.Bestand.Length && oBestandFiliale.Bestand[i] != null)
                            {
                                ui = oBestandFiliale.Bestand[i].Menge;
                            }
                            strWert = strWert + Int4CSV(ui);
                            break;
                        // Size index from the detail object. Unlike the quantity case, it does no
                        // "filiale" lookup and uses the detail object as passed in, or as replaced
                        // by an earlier part of the same column.
                        case "bestaendedetails_bestand_grindex":
                        case "bestaendedetails_bestand_grindex2":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 || iModus == 2)
                            {
                                if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                    int.TryParse(strIndex, out i) && i > 0)
                                {
                                    i = i - 1;
                                }
                                else
                                {
                                    i = iIndexVKPreis;

                                }
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (oBestandFiliale != null && oBestandFiliale.Bestand != null && oBestandFiliale.Bestand.Length > 0 &&
                                i < oBestandFiliale.Bestand.Length && oBestandFiliale.Bestand[i] != null)
                            {
                                strTemp = oBestandFiliale.Bestand[i].GrIndex != null ? oBestandFiliale.Bestand[i].GrIndex : "";
                                // Two-digit padding only for the grindex2 label.
                                if (oExportSpalte.Kennung == "bestaendedetails_bestand_grindex2" && strTemp != string.Empty && strTemp.Length < 2) strTemp = strTemp.PadLeft(2, '0');
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // List form over the detail object's stock elements, built only in modes 0
                        // and 2.
                        case "bestaendedetails_bestand_1..n|":
                        case "bestaendedetails_bestand_grindex_1..n|":
                            strTemp = "";

                            if ((iModus == 0 || iModus == 2) && oBestandFiliale != null && oBestandFiliale.Bestand != null && oBestandFiliale.Bestand.Length > 0)
                            {
                                for (i = 1; i <= oBestandFiliale.Bestand.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "bestaendedetails_bestand_1..n|":
                                            strTemp = strTemp + (oBestandFiliale.Bestand[i - 1] != null ? oBestandFiliale.Bestand[i - 1].Menge.ToString() : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "bestaendedetails_bestand_grindex_1..n|":
                                            strTemp = strTemp + (oBestandFiliale.Bestand[i - 1] != null ? (oBestandFiliale.Bestand[i - 1].GrIndex != null ? oBestandFiliale.Bestand[i - 1].GrIndex : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                    }
                                }
                                // Trailing separator removed.
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count form over the detail object's stock elements, with no mode check.
                        // Without detail data a single 0 is written.
                        case "bestaendedetails_bestand_anz1..n":
                        case "bestaendedetails_bestand_grindex_anz1..n":
                            if (oBestandFiliale != null && oBestandFiliale.Bestand != null && oBestandFiliale.Bestand.Length > 0)
                            {
                                strWert = strWert + Int4CSV(oBestandFiliale.Bestand.Length);

                                for (i = 1; i <= oBestandFiliale.Bestand.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "bestaendedetails_bestand_anz1..n":
                                            strTemp = oBestandFiliale.Bestand[i - 1] != null ? oBestandFiliale.Bestand[i - 1].Menge.ToString() : "";
                                            break;
                                        case "bestaendedetails_bestand_grindex_anz1..n":
                                            strTemp = oBestandFiliale.Bestand[i - 1] != null ? (oBestandFiliale.Bestand[i - 1].GrIndex != null ? oBestandFiliale.Bestand[i - 1].GrIndex : "") : "";
                                            break;
                                    }
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;
                        #endregion
                        #region Barcodes, EAN, ASIN
                        // One barcode element chosen by the mode 0 or 2 index rule. The three
                        // labels read the code, its size index, or the size index padded to two
                        // digits.
                        case "barcodes_barcode":
                        case "barcodes_barcode_grindex":
                        case "barcodes_barcode_grindex2":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 || iModus == 2)
                            {
                                if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                    int.TryParse(strIndex, out i) && i > 0)
                                {
                                    i = i - 1;
                                }
                                else
                                {
                                    i = iIndexVKPreis;
                                }
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            // Without barcodes, or with the index past the end or on a null
                            // element, the value is empty.
                            if (elemArtikel.Barcodes != null && elemArtikel.Barcodes.Barcode != null && elemArtikel.Barcodes.Barcode.Length > 0 &&
                                i < elemArtikel.Barcodes.Barcode.Length && elemArtikel.Barcodes.Barcode[i] != null)
                            {
                                switch (oExportSpalte.Kennung)
                                {
                                    #region einzele Werte

                                    case "barcodes_barcode":
                                        strTemp = elemArtikel.Barcodes.Barcode[i].Barcode != null ? elemArtikel.Barcodes.Barcode[i].Barcode : "";
                                        break;
                                    case "barcodes_barcode_grindex":
                                        strTemp = elemArtikel.Barcodes.Barcode[i].GrIndex != null ? elemArtikel.Barcodes.Barcode[i].GrIndex : "";
                                        break;
                                    case "barcodes_barcode_grindex2":
                                        strTemp = elemArtikel.Barcodes.Barcode[i].GrIndex != null ? elemArtikel.Barcodes.Barcode[i].GrIndex : "";
                                        // "7" becomes "07"; longer and empty indices are left
                                        // alone.
                                        if (strTemp != string.Empty && strTemp.Length < 2) strTemp = strTemp.PadLeft(2, '0');
                                        break;
                                    #endregion
                                }
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // List form over all barcodes, built only in modes 0 and 2.
                        case "barcodes_barcode_1..n|":
                        case "barcodes_barcode_grindex_1..n|":
                            strTemp = "";

                            if ((iModus == 0 || iModus == 2) && elemArtikel.Barcodes != null && elemArtikel.Barcodes.Barcode != null && elemArtikel.Barcodes.Barcode.Length > 0)
                            {
                                for (i = 1; i <= elemArtikel.Barcodes.Barcode.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        #region einzele Werte

                                        case "barcodes_barcode_1..n|":
                                            strTemp = strTemp + (elemArtikel.Barcodes.Barcode[i - 1] != null ? (elemArtikel.Barcodes.Barcode[i - 1].Barcode != null ? elemArtikel.Barcodes.Barcode[i - 1].Barcode : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "barcodes_barcode_grindex_1..n|":
                                            strTemp = strTemp + (elemArtikel.Barcodes.Barcode[i - 1] != null ? (elemArtikel.Barcodes.Barcode[i - 1].GrIndex != null ? elemArtikel.Barcodes.Barcode[i - 1].GrIndex : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;

                                        #endregion
                                    }
                                }
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count form over barcodes. Unlike the stock and category count forms it
                        // also requires mode 0 or 2, and otherwise writes a count of 0.
                        case "barcodes_barcode_anz1..n":
                        case "barcodes_barcode_grindex_anz1..n":
                            if ((iModus == 0 || iModus == 2) && elemArtikel.Barcodes != null && elemArtikel.Barcodes.Barcode != null && elemArtikel.Barcodes.Barcode.Length > 0)
                            {
                                strWert = strWert + Int4CSV(elemArtikel.Barcodes.Barcode.Length);

                                for (i = 1; i <= elemArtikel.Barcodes.Barcode.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        #region einzele Werte

                                        case "barcodes_barcode_anz1..n":
                                            strTemp = elemArtikel.Barcodes.Barcode[i - 1] != null ? (elemArtikel.Barcodes.Barcode[i - 1].Barcode != null ? elemArtikel.Barcodes.Barcode[i - 1].Barcode : "") : "";
                                            break;
                                        case "barcodes_barcode_grindex_anz1..n":
                                            strTemp = elemArtikel.Barcodes.Barcode[i - 1] != null ? (elemArtikel.Barcodes.Barcode[i - 1].GrIndex != null ? elemArtikel.Barcodes.Barcode[i - 1].GrIndex : "") : "";
                                            break;

                                        #endregion
                                    }
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;
                        // One EAN element chosen by the mode 0 or 2 index rule. ean13 pads the
                        // code and grindex2 pads the size index.
                        case "ean_codes_ean":
                        case "ean_codes_ean13":
                        case "ean_codes_ean_grindex":
                        case "ean_codes_ean_grindex2":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 || iModus == 2)
                            {
                                if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                    int.TryParse(strIndex, out i) && i > 0)
                                {
                                    i = i - 1;
                                }
                                else
                                {
                                    i = iIndexVKPreis;
                                }
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            // Missing EAN data, an index past the end or a null element give an
                            // empty text.
                            if (elemArtikel.EANCodes != null && elemArtikel.EANCodes.EAN != null && elemArtikel.EANCodes.EAN.Length > 0 &&
                                i < elemArtikel.EANCodes.EAN.Length && elemArtikel.EANCodes.EAN[i] != null)
                            {
                                switch (oExportSpalte.Kennung)
                                {
                                    #region einzele Werte

                                    case "ean_codes_ean":
                                        strTemp = elemArtikel.EANCodes.EAN[i].EAN != null ? elemArtikel.EANCodes.EAN[i].EAN : "";
                                        break;
                                    case "ean_codes_ean13":
                                        strTemp = elemArtikel.EANCodes.EAN[i].EAN != null ? elemArtikel.EANCodes.EAN[i].EAN : "";
                                        // Codes shorter than 13 characters get leading zeros, so
                                        // "12345" becomes "0000000012345". Codes of 13 or more
                                        // characters and empty codes stay unchanged.
                                        if (strTemp != string.Empty && strTemp.Length < 13) strTemp = strTemp.PadLeft(13, '0');
                                        break;
                                    case "ean_codes_ean_grindex":
                                        strTemp = elemArtikel.EANCodes.EAN[i].GrIndex != null ? elemArtikel.EANCodes.EAN[i].GrIndex : "";
                                        break;
                                    case "ean_codes_ean_grindex2":
                                        strTemp = elemArtikel.EANCodes.EAN[i].GrIndex != null ? elemArtikel.EANCodes.EAN[i].GrIndex : "";
                                        if (strTemp != string.Empty && strTemp.Length < 2) strTemp = strTemp.PadLeft(2, '0');
                                        break;
                                    #endregion
                                }
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // List form over all EAN codes, modes 0 and 2 only. The codes are joined
                        // without the 13-digit padding.
                        case "ean_codes_ean_1..n|":
                        case "ean_codes_ean_grindex_1..n|":
                            strTemp = "";

                            if ((iModus == 0 || iModus == 2) && elemArtikel.EANCodes != null && elemArtikel.EANCodes.EAN != null && elemArtikel.EANCodes.EAN.Length > 0)
                            {
                                for (i = 1; i <= elemArtikel.EANCodes.EAN.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        #region einzele Werte

                                        case "ean_codes_ean_1..n|":
                                            strTemp = strTemp + (elemArtikel.EANCodes.EAN[i - 1] != null ? (elemArtikel.EANCodes.EAN[i - 1].EAN != null ? elemArtikel.EANCodes.EAN[i - 1].EAN : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "ean_codes_ean_grindex_1..n|":
                                            strTemp = strTemp + (elemArtikel.EANCodes.EAN[i - 1] != null ? (elemArtikel.EANCodes.EAN[i - 1].GrIndex != null ? elemArtikel.EANCodes.EAN[i - 1].GrIndex : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        #endregion
                                    }
                                }
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count form over EAN codes, also limited to modes 0 and 2. In any other
                        // mode a count of 0 is written.
                        case "ean_codes_ean_anz1..n":
                        case "ean_codes_ean_grindex_anz1..n":
                            if ((iModus == 0 || iModus == 2) && elemArtikel.EANCodes != null && elemArtikel.EANCodes.EAN != null && elemArtikel.EANCodes.EAN.Length > 0)
                            {
                                strWert = strWert + Int4CSV(elemArtikel.EANCodes.EAN.Length);

                                for (i = 1; i <= elemArtikel.EANCodes.EAN.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        #region einzele Werte

                                        case "ean_codes_ean_anz1..n":
                                            strTemp = elemArtikel.EANCodes.EAN[i - 1] != null ? (elemArtikel.EANCodes.EAN[i - 1].EAN != null ? elemArtikel.EANCodes.EAN[i - 1].EAN : "") : "";
                                            break;
                                        case "ean_codes_ean_grindex_anz1..n":
                                            strTemp = elemArtikel.EANCodes.EAN[i - 1] != null ? (elemArtikel.EANCodes.EAN[i - 1].GrIndex != null ? elemArtikel.EANCodes.EAN[i - 1].GrIndex : "") : "";
                                            break;

                                        #endregion
                                    }
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;
                        // One ASIN element chosen by the mode 0 or 2 index rule, with the same
                        // three field choices as barcodes.
                        case "asin_codes_asin":
                        case "asin_codes_asin_grindex":
                        case "asin_codes_asin_grindex2":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 || iModus == 2)
                            {
                                if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                    int.TryParse(strIndex, out i) && i > 0)
                                {
                                    i = i - 1;
                                }
                                else
                                {
                                    i = iIndexVKPreis;
                                }
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            // Missing ASIN data, an index past the end or a null element give an
                            // empty text.
                            if (elemArtikel.ASINCodes != null && elemArtikel.ASINCodes.ASIN != null && elemArtikel.ASINCodes.ASIN.Length > 0 &&
                                i < elemArtikel.ASINCodes.ASIN.Length && elemArtikel.ASINCodes.ASIN[i] != null)
                            {
                                switch (oExportSpalte.Kennung)
                                {
                                    #region einzele Werte

                                    case "asin_codes_asin":
                                        strTemp = elemArtikel.ASINCodes.ASIN[i].ASIN != null ? elemArtikel.ASINCodes.ASIN[i].ASIN : "";
                                        break;
                                    case "asin_codes_asin_grindex":
                                        strTemp = elemArtikel.ASINCodes.ASIN[i].GrIndex != null ? elemArtikel.ASINCodes.ASIN[i].GrIndex : "";
                                        break;
                                    case "asin_codes_asin_grindex2":
                                        strTemp = elemArtikel.ASINCodes.ASIN[i].GrIndex != null ? elemArtikel.ASINCodes.ASIN[i].GrIndex : "";
                                        if (strTemp != string.Empty && strTemp.Length < 2) strTemp = strTemp.PadLeft(2, '0');
                                        break;
                                    #endregion
                                }
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // List form over ASIN codes, modes 0 and 2 only.
                        case "asin_codes_asin_1..n|":
                        case "asin_codes_asin_grindex_1..n|":
                            strTemp = "";

                            if ((iModus == 0 || iModus == 2) && elemArtikel.ASINCodes != null && elemArtikel.ASINCodes.ASIN != null && elemArtikel.ASINCodes.ASIN.Length > 0)
                            {
                                for (i = 1; i <= elemArtikel.ASINCodes.ASIN.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        #region einzele Werte

                                        case "asin_codes_asin_1..n|":
                                            strTemp = strTemp + (elemArtikel.ASINCodes.ASIN[i - 1] != null ? (elemArtikel.ASINCodes.ASIN[i - 1].ASIN != null ? elemArtikel.ASINCodes.ASIN[i - 1].ASIN : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "asin_codes_asin_grindex_1..n|":
                                            strTemp = strTemp + (elemArtikel.ASINCodes.ASIN[i - 1] != null ? (elemArtikel.ASINCodes.ASIN[i - 1].GrIndex != null ? elemArtikel.ASINCodes.ASIN[i - 1].GrIndex : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        #endregion
                                    }
                                }
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count form over ASIN codes. Unlike the barcode and EAN count forms it
                        // has no mode check, so it writes the codes in every mode.
                        case "asin_codes_asin_anz1..n":
                        case "asin_codes_asin_grindex_anz1..n":
                            if (elemArtikel.ASINCodes != null && elemArtikel.ASINCodes.ASIN != null && elemArtikel.ASINCodes.ASIN.Length > 0)
                            {
                                strWert = strWert + Int4CSV(elemArtikel.ASINCodes.ASIN.Length);

                                for (i = 1; i <= elemArtikel.ASINCodes.ASIN.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        #region einzele Werte

                                        case "asin_codes_asin_anz1..n":
                                            strTemp = elemArtikel.ASINCodes.ASIN[i - 1] != null ? (elemArtikel.ASINCodes.ASIN[i - 1].ASIN != null ? elemArtikel.ASINCodes.ASIN[i - 1].ASIN : "") : "";
                                            break;
                                        case "asin_codes_asin_grindex_anz1..n":
                                            strTemp = elemArtikel.ASINCodes.ASIN[i - 1] != null ? (elemArtikel.ASINCodes.ASIN[i - 1].GrIndex != null ? elemArtikel.ASINCodes.ASIN[i - 1].GrIndex : "") : "";
                                            break;

                                        #endregion
                                    }
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;
                        #endregion
                        #region Modelle
                        // The model family fields come from the Modelle object itself rather than
                        // from an element, so they need no index.
                        case "modellfamilie_modellname":
                            strTemp = "";

                            if (elemArtikel.Modelle != null)
                            {
                                strTemp = elemArtikel.Modelle.Modellname != null ? elemArtikel.Modelle.Modellname : "";
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;
                        case "modellfamilie_herstellernr":
                            strTemp = "";

                            if (elemArtikel.Modelle != null)
                            {
                                strTemp = elemArtikel.Modelle.HerstellerNr != null ? elemArtikel.Modelle.HerstellerNr : "";
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;
                        // Model picture number at the 1-based "index" position. There is no
                        // fallback and no mode check, so a missing or invalid index gives an empty
                        // text.
                        case "modelle_modell_bildnr":
                            strTemp = "";

                            strKennung = "";
                            if (oExportSpalte.getParameterWert("index", ref strKennung) && strKennung != string.Empty &&
                                int.TryParse(strKennung, out i) && i > 0 &&
                                elemArtikel.Modelle != null && elemArtikel.Modelle.Modell != null &&
                                i <= elemArtikel.Modelle.Modell.Length &&
                                elemArtikel.Modelle.Modell[i - 1] != null &&
                                elemArtikel.Modelle.Modell[i - 1].BildNr != null)
                            {
                                strTemp = elemArtikel.Modelle.Modell[i - 1].BildNr;
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;
                        // Same index rule, reading the model's article number.
                        case "modelle_modell_artikelnr":
                            strTemp = "";

                            strKennung = "";
                            if (oExportSpalte.getParameterWert("index", ref strKennung) && strKennung != string.Empty &&
                                int.TryParse(strKennung, out i) && i > 0 &&
                                elemArtikel.Modelle != null && elemArtikel.Modelle.Modell != null &&
                                i <= elemArtikel.Modelle.Modell.Length &&
                                elemArtikel.Modelle.Modell[i - 1] != null &&
                                elemArtikel.Modelle.Modell[i - 1].ArtikelNr != null)
                            {
                                strTemp = elemArtikel.Modelle.Modell[i - 1].ArtikelNr;
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;
                        // Same index rule, reading the model's factory article number.
                        case "modelle_modell_fabrikartikelnr":
                            strTemp = "";

                            strKennung = "";
                            if (oExportSpalte.getParameterWert("index", ref strKennung) && strKennung != string.Empty &&
                                int.TryParse(strKennung, out i) && i > 0 &&
                                elemArtikel.Modelle != null && elemArtikel.Modelle.Modell != null &&
                                i <= elemArtikel.Modelle.Modell.Length &&
                                elemArtikel.Modelle.Modell[i - 1] != null &&
                                elemArtikel.Modelle.Modell[i - 1].FabrikartikelNr != null)
                            {
                                strTemp = elemArtikel.Modelle.Modell[i - 1].FabrikartikelNr;
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // List form over all models, with no mode check. A null model gives an
                        // empty entry.
                        case "modelle_modell_bildnr_1..n|":
                        case "modelle_modell_artikelnr_1..n|":
                        case "modelle_modell_fabrikartikelnr_1..n|":
                            strTemp = "";

                            if (elemArtikel.Modelle != null && elemArtikel.Modelle.Modell != null && elemArtikel.Modelle.Modell.Length > 0)
                            {
                                for (i = 1; i <= elemArtikel.Modelle.Modell.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "modelle_modell_bildnr_1..n|":
                                            strTemp = strTemp + (elemArtikel.Modelle.Modell[i - 1] != null ? (elemArtikel.Modelle.Modell[i - 1].BildNr != null ? elemArtikel.Modelle.Modell[i - 1].BildNr : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "modelle_modell_artikelnr_1..n|":
                                            strTemp = strTemp + (elemArtikel.Modelle.Modell[i - 1] != null ? (elemArtikel.Modelle.Modell[i - 1].ArtikelNr != null ? elemArtikel.Modelle.Modell[i - 1].ArtikelNr : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "modelle_modell_fabrikartikelnr_1..n|":
                                            strTemp = strTemp + (elemArtikel.Modelle.Modell[i - 1] != null ? (elemArtikel.Modelle.Modell[i - 1].FabrikartikelNr != null ? elemArtikel.Modelle.Modell[i - 1].FabrikartikelNr : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                    }
                                }
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count form over all models, with no mode check. No models give a single
                        // 0.
                        case "modelle_modell_bildnr_anz1..n":
                        case "modelle_modell_artikelnr_anz1..n":
                        case "modelle_modell_fabrikartikelnr_anz1..n":
                            if (elemArtikel.Modelle != null && elemArtikel.Modelle.Modell != null && elemArtikel.Modelle.Modell.Length > 0)
                            {
                                strWert = strWert + Int4CSV(elemArtikel.Modelle.Modell.Length);

                                for (i = 1; i <= elemArtikel.Modelle.Modell.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "modelle_modell_bildnr_anz1..n":
                                            strTemp = elemArtikel.Modelle.Modell[i - 1] != null ? (elemArtikel.Modelle.Modell[i - 1].BildNr != null ? elemArtikel.Modelle.Modell[i - 1].BildNr : "") : "";
                                            break;
                                        case "modelle_modell_artikelnr_anz1..n":
                                            strTemp = elemArtikel.Modelle.Modell[i - 1] != null ? (elemArtikel.Modelle.Modell[i - 1].ArtikelNr != null ? elemArtikel.Modelle.Modell[i - 1].ArtikelNr : "") : "";
                                            break;
                                        case "modelle_modell_fabrikartikelnr_anz1..n":
                                            strTemp = elemArtikel.Modelle.Modell[i - 1] != null ? (elemArtikel.Modelle.Modell[i - 1].FabrikartikelNr != null ? elemArtikel.Modelle.Modell[i - 1].FabrikartikelNr : "") : "";
                                            break;
                                    }
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;
                        #endregion 
                        #region Reichweiten
                        // One Reichweite element chosen by the mode 0 or 2 index rule. grindex2
                        // pads the size index to two digits.
                        case "reichweiten_reichweite":
                        case "reichweiten_reichweite_grindex":
                        case "reichweiten_reichweite_grindex2":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 || iModus == 2)
                            {
                                if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                    int.TryParse(strIndex, out i) && i > 0)
                                {
                                    i = i - 1;
                                }
                                else
                                {
                                    i = iIndexVKPreis;
                                }
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            // Missing data, an index past the end or a null element give an empty
                            // text.
                            if (elemArtikel.Reichweiten != null && elemArtikel.Reichweiten.Reichweite != null &&
                                elemArtikel.Reichweiten.Reichweite.Length > 0 &&
                                i < elemArtikel.Reichweiten.Reichweite.Length && elemArtikel.Reichweiten.Reichweite[i] != null)
                            {
                                switch (oExportSpalte.Kennung)
                                {
                                    #region einzele Werte

                                    case "reichweiten_reichweite":
                                        strTemp = elemArtikel.Reichweiten.Reichweite[i].Reichweite != null ? elemArtikel.Reichweiten.Reichweite[i].Reichweite : "";
                                        break;
                                    case "reichweiten_reichweite_grindex":
                                        strTemp = elemArtikel.Reichweiten.Reichweite[i].GrIndex != null ? elemArtikel.Reichweiten.Reichweite[i].GrIndex : "";
                                        break;
                                    case "reichweiten_reichweite_grindex2":
                                        strTemp = elemArtikel.Reichweiten.Reichweite[i].GrIndex != null ? elemArtikel.Reichweiten.Reichweite[i].GrIndex : "";
                                        if (strTemp != string.Empty && strTemp.Length < 2) strTemp = strTemp.PadLeft(2, '0');
                                        break;
                                    #endregion
                                }
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // List form over Reichweiten, modes 0 and 2 only.
                        case "reichweiten_reichweite_1..n|":
                        case "reichweiten_reichweite_grindex_1..n|":
                            strTemp = "";

                            if ((iModus == 0 || iModus == 2) && elemArtikel.Reichweiten != null && elemArtikel.Reichweiten.Reichweite != null && elemArtikel.Reichweiten.Reichweite.Length > 0)
                            {
                                for (i = 1; i <= elemArtikel.Reichweiten.Reichweite.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        #region einzele Werte

                                        case "reichweiten_reichweite_1..n|":
                                            strTemp = strTemp + (elemArtikel.Reichweiten.Reichweite[i - 1] != null ? (elemArtikel.Reichweiten.Reichweite[i - 1].Reichweite != null ? elemArtikel.Reichweiten.Reichweite[i - 1].Reichweite : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "reichweiten_reichweite_grindex_1..n|":
                                            strTemp = strTemp + (elemArtikel.Reichweiten.Reichweite[i - 1] != null ? (elemArtikel.Reichweiten.Reichweite[i - 1].GrIndex != null ? elemArtikel.Reichweiten.Reichweite[i - 1].GrIndex : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;

                                        #endregion
                                    }
                                }
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count form over Reichweiten, with no mode check.
                        case "reichweiten_reichweite_anz1..n":
                        case "reichweiten_reichweite_grindex_anz1..n":
                            if (elemArtikel.Reichweiten != null && elemArtikel.Reichweiten.Reichweite != null && elemArtikel.Reichweiten.Reichweite.Length > 0)
                            {
                                strWert = strWert + Int4CSV(elemArtikel.Reichweiten.Reichweite.Length);

                                for (i = 1; i <= elemArtikel.Reichweiten.Reichweite.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        #region einzele Werte

                                        case "reichweiten_reichweite_anz1..n":
                                            strTemp = elemArtikel.Reichweiten.Reichweite[i - 1] != null ? (elemArtikel.Reichweiten.Reichweite[i - 1].Reichweite != null ? elemArtikel.Reichweiten.Reichweite[i - 1].Reichweite : "") : "";
                                            break;
                                        case "reichweiten_reichweite_grindex_anz1..n":
                                            strTemp = elemArtikel.Reichweiten.Reichweite[i - 1] != null ? (elemArtikel.Reichweiten.Reichweite[i - 1].GrIndex != null ? elemArtikel.Reichweiten.Reichweite[i - 1].GrIndex : "") : "";
                                            break;

                                        #endregion
                                    }
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;

                        #endregion
                        #region HIS
                        // The HIS fields are plain article texts. Each is written as stored, with
                        // null as an empty text, and no lookup or language parameter is involved.
                        case "hiswarengruppennr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisWarengruppenNr != null ? elemArtikel.HisWarengruppenNr : "", oExportSpalte.Ersetzen);
                            break;
                        case "hiswarengruppentext":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisWarengruppenText != null ? elemArtikel.HisWarengruppenText : "", oExportSpalte.Ersetzen);
                            break;

                        case "hisfarbenr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisFarbNr != null ? elemArtikel.HisFarbNr : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisfarbetext":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisFarbText != null ? elemArtikel.HisFarbText : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisfarbetexterweitert":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisFarbTextErweitert != null ? elemArtikel.HisFarbTextErweitert : "", oExportSpalte.Ersetzen);
                            break;

                        case "hismaterialnr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisMaterialNr != null ? elemArtikel.HisMaterialNr : "", oExportSpalte.Ersetzen);
                            break;
                        case "hismaterialtext":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisMaterialText != null ? elemArtikel.HisMaterialText : "", oExportSpalte.Ersetzen);
                            break;
                        case "hismaterialtexterweitert":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisMaterialTextErweitert != null ? elemArtikel.HisMaterialTextErweitert : "", oExportSpalte.Ersetzen);
                            break;

                        case "hisformnr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisFormNr != null ? elemArtikel.HisFormNr : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisformtext":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisFormText != null ? elemArtikel.HisFormText : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisformtexterweitert":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisFormTextErweitert != null ? elemArtikel.HisFormTextErweitert : "", oExportSpalte.Ersetzen);
                            break;

                        case "hisweitenr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisWeiteNr != null ? elemArtikel.HisWeiteNr : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisweitetext":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisWeiteText != null ? elemArtikel.HisWeiteText : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisweitetexterweitert":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisWeiteTextErweitert != null ? elemArtikel.HisWeiteTextErweitert : "", oExportSpalte.Ersetzen);
                            break;

                        case "hissaisonnr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisSaisonNr != null ? elemArtikel.HisSaisonNr : "", oExportSpalte.Ersetzen);
                            break;
                        case "hissaisontext":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisSaisonText != null ? elemArtikel.HisSaisonText : "", oExportSpalte.Ersetzen);
                            break;
                        
                        case "hiszielgruppennr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisZielgruppenNr != null ? elemArtikel.HisZielgruppenNr : "", oExportSpalte.Ersetzen);
                            break;
                        case "hiszielgruppentext":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisZielgruppenText != null ? elemArtikel.HisZielgruppenText : "", oExportSpalte.Ersetzen);
                            break;

                        // The fifteen user texts follow the same plain-field pattern, one label
                        // per property.
                        case "hisbenutzertext1":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisBenutzerText1 != null ? elemArtikel.HisBenutzerText1 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisbenutzertext2":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisBenutzerText2 != null ? elemArtikel.HisBenutzerText2 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisbenutzertext3":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisBenutzerText3 != null ? elemArtikel.HisBenutzerText3 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisbenutzertext4":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisBenutzerText4 != null ? elemArtikel.HisBenutzerText4 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisbenutzertext5":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisBenutzerText5 != null ? elemArtikel.HisBenutzerText5 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisbenutzertext6":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisBenutzerText6 != null ? elemArtikel.HisBenutzerText6 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisbenutzertext7":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisBenutzerText7 != null ? elemArtikel.HisBenutzerText7 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisbenutzertext8":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisBenutzerText8 != null ? elemArtikel.HisBenutzerText8 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisbenutzertext9":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisBenutzerText9 != null ? elemArtikel.HisBenutzerText9 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisbenutzertext10":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisBenutzerText10 != null ? elemArtikel.HisBenutzerText10 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisbenutzertext11":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisBenutzerText11 != null ? elemArtikel.HisBenutzerText11 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisbenutzertext12":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisBenutzerText12 != null ? elemArtikel.HisBenutzerText12 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisbenutzertext13":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisBenutzerText13 != null ? elemArtikel.HisBenutzerText13 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisbenutzertext14":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisBenutzerText14 != null ? elemArtikel.HisBenutzerText14 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hisbenutzertext15":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisBenutzerText15 != null ? elemArtikel.HisBenutzerText15 : "", oExportSpalte.Ersetzen);
                            break;


                        // Signal codes and their texts come in four pairs, each a plain text
                        // field.
                        case "hissignal1":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisSignal1 != null ? elemArtikel.HisSignal1 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hissignaltext1":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisSignalText1 != null ? elemArtikel.HisSignalText1 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hissignal2":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisSignal2 != null ? elemArtikel.HisSignal2 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hissignaltext2":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisSignalText2 != null ? elemArtikel.HisSignalText2 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hissignal3":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisSignal3 != null ? elemArtikel.HisSignal3 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hissignaltext3":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisSignalText3 != null ? elemArtikel.HisSignalText3 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hissignal4":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisSignal4 != null ? elemArtikel.HisSignal4 : "", oExportSpalte.Ersetzen);
                            break;
                        case "hissignaltext4":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisSignalText4 != null ? elemArtikel.HisSignalText4 : "", oExportSpalte.Ersetzen);
                            break;

                        case "hiseinheit":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisEinheit != null ? elemArtikel.HisEinheit : "", oExportSpalte.Ersetzen);
                            break;
                        case "hiseinheittext":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisEinheitText != null ? elemArtikel.HisEinheitText : "", oExportSpalte.Ersetzen);
                            break;

                        case "hiskatalognr":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisKatalogNr != null ? elemArtikel.HisKatalogNr : "", oExportSpalte.Ersetzen);
                            break;

                        case "hiszusatztext":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisZusatztext != null ? elemArtikel.HisZusatztext : "", oExportSpalte.Ersetzen);
                            break;

                        // HisIstAufschlag is also a text field and is passed on without
                        // interpretation.
                        case "hisistaufschlag":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HisIstAufschlag != null ? elemArtikel.HisIstAufschlag : "", oExportSpalte.Ersetzen);
                            break;
                        #endregion

                        // NOS is written as stored text, with null as an empty text.
                        case "nos":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.NOS != null ? elemArtikel.NOS : "", oExportSpalte.Ersetzen);
                            break;

                        #region Dispositionen
                        // The first and last disposition dates are article-level texts. They are
                        // written as stored, with no date formatting here.
                        case "erster_dispotermin":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.Dispodatum_first != null ? elemArtikel.Dispodatum_first : "", oExportSpalte.Ersetzen);
                            break;
                        case "letzter_dispotermin":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.Dispodatum_last != null ? elemArtikel.Dispodatum_last : "", oExportSpalte.Ersetzen);
                            break;
                            
                        // Disposition quantity of one element, chosen by the mode 0 or 2 index
                        // rule. Missing data writes 0.
                        case "dispositionen_dispo":
                            ui = 0;

                            strIndex = "";
                            if (iModus == 0 || iModus == 2)
                            {
                                if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                    int.TryParse(strIndex, out i) && i > 0)
                                {
                                    i = i - 1;
                                }
                                else
                                {
                                    i = iIndexVKPreis;
                                }
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (elemArtikel.Dispositionen != null && elemArtikel.Dispositionen.Disposition != null && elemArtikel.Dispositionen.Disposition.Length > 0 &&
                                i < elemArtikel.Dispositionen.Disposition.Length && elemArtikel.Dispositionen.Disposition[i] != null)
                            {
                                ui = elemArtikel.Dispositionen.Disposition[i].Menge;
                            }
                            strWert = strWert + Int4CSV(ui);
                            break;
                        // Size index of one disposition element. Only mode 0 honours the "index"
                        // parameter here, unlike the quantity case above, which also allows mode
                        // 2.
                        case "dispositionen_dispo_grindex":
                        case "dispositionen_dispo_grindex2":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 && oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                int.TryParse(strIndex, out i) && i > 0)
                            {
                                i = i - 1;
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (elemArtikel.Dispositionen != null && elemArtikel.Dispositionen.Disposition != null && elemArtikel.Dispositionen.Disposition.Length > 0 &&
                                i < elemArtikel.Dispositionen.Disposition.Length && elemArtikel.Dispositionen.Disposition[i] != null)
                            {
                                strTemp = elemArtikel.Dispositionen.Disposition[i].GrIndex != null ? elemArtikel.Dispositionen.Disposition[i].GrIndex : "";
                                if (oExportSpalte.Kennung == "dispositionen_dispo_grindex2" && strTemp != string.Empty && strTemp.Length < 2) strTemp = strTemp.PadLeft(2, '0');
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // List form over dispositions, built only in mode 0.
                        case "dispositionen_dispo_1..n|":
                        case "dispositionen_dispo_grindex_1..n|":
                            strTemp = "";

                            if (iModus == 0 && elemArtikel.Dispositionen != null && elemArtikel.Dispositionen.Disposition != null && elemArtikel.Dispositionen.Disposition.Length > 0)
                            {
                                for (i = 1; i <= elemArtikel.Dispositionen.Disposition.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "dispositionen_dispo_1..n|":
                                            // Writes "0" for any quantity below zero in this list.
                                            // The count form below writes quantities without this
                                            // check.
                                            strTemp = strTemp + (elemArtikel.Dispositionen.Disposition[i - 1] != null ? (elemArtikel.Dispositionen.Disposition[i - 1].Menge < 0 ? "0" : elemArtikel.Dispositionen.Disposition[i - 1].Menge.ToString()) : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "dispositionen_dispo_grindex_1..n|":
                                            strTemp = strTemp + (elemArtikel.Dispositionen.Disposition[i - 1] != null ? (elemArtikel.Dispositionen.Disposition[i - 1].GrIndex != null ? elemArtikel.Dispositionen.Disposition[i - 1].GrIndex : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                    }
                                }
                                // Trailing separator removed.
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count form over dispositions, with no mode check.
                        case "dispositionen_dispo_anz1..n":
                        case "dispositionen_dispo_grindex_anz1..n":
                            if (elemArtikel.Dispositionen != null && elemArtikel.Dispositionen.Disposition != null && elemArtikel.Dispositionen.Disposition.Length > 0)
                            {
                                strWert = strWert + Int4CSV(elemArtikel.Dispositionen.Disposition.Length);

                                for (i = 1; i <= elemArtikel.Dispositionen.Disposition.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "dispositionen_dispo_anz1..n":
                                            strTemp = elemArtikel.Dispositionen.Disposition[i - 1] != null ? elemArtikel.Dispositionen.Disposition[i - 1].Menge.ToString() : "";
                                            break;
                                        case "dispositionen_dispo_grindex_anz1..n":
                                            strTemp = elemArtikel.Dispositionen.Disposition[i - 1] != null ? (elemArtikel.Dispositionen.Disposition[i - 1].GrIndex != null ? elemArtikel.Dispositionen.Disposition[i - 1].GrIndex : "") : "";
                                            break;
                                    }
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;

                        // Branch of the disposition-date detail object passed in by the caller;
                        // empty when it is null.
                        case "dispositionendetails_filiale":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(oDispositionTermin != null && oDispositionTermin.Filiale != null ? oDispositionTermin.Filiale : "", oExportSpalte.Ersetzen);
                            break;
                        // Date of the disposition detail. Labels are compared case-sensitively,
                        // and this one alone is spelled with a capital T, so a Kennung must use
                        // exactly that spelling to reach it.
                        case "dispositionendetails_Termin":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(oDispositionTermin != null && oDispositionTermin.Termin != null ? oDispositionTermin.Termin : "", oExportSpalte.Ersetzen);
                            break;

                        // Quantity of one element of the disposition detail, chosen by the mode 0
                        // or 2 index rule. Missing data writes 0.
                        case "dispositionendetails_dispo":
                            ui = 0;

                            strIndex = "";
                            if (iModus == 0 || iModus == 2)
                            {
                                if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                    int.TryParse(strIndex, out i) && i > 0)
                                {
                                    i = i - 1;
                                }
                                else
                                {
                                    i = iIndexVKPreis;
                                }
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (oDispositionTermin != null && oDispositionTermin.Disposition != null && oDispositionTermin.Disposition.Length > 0 &&
                                i < oDispositionTermin.Disposition.Length && oDispositionTermin.Disposition[i] != null)
                            {
                                ui = oDispositionTermin.Disposition[i].Menge;
                            }
                            strWert = strWert + Int4CSV(ui);
                            break;
                        // Size index from the disposition detail, using the same index rule.
                        // grindex2 pads it to two digits.
                        case "dispositionendetails_dispo_grindex":
                        case "dispositionendetails_dispo_grindex2":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 || iModus == 2)
                            {
                                if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                    int.TryParse(strIndex, out i) && i > 0)
                                {
                                    i = i - 1;
                                }
                                else
                                {
                                    i = iIndexVKPreis;
                                }
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (oDispositionTermin != null && oDispositionTermin.Disposition != null && oDispositionTermin.Disposition.Length > 0 &&
                                i < oDispositionTermin.Disposition.Length && oDispositionTermin.Disposition[i] != null)
                            {
                                strTemp = oDispositionTermin.Disposition[i].GrIndex != null ? oDispositionTermin.Disposition[i].GrIndex : "";
                                if (oExportSpalte.Kennung == "dispositionendetails_dispo_grindex2" && strTemp != string.Empty && strTemp.Length < 2) strTemp = strTemp.PadLeft(2, '0');
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // List form over the disposition detail's elements, modes 0 and 2 only.
                        // Quantities below zero appear as "0".
                        case "dispositionendetails_dispo_1..n|":
                        case "dispositionendetails_dispo_grindex_1..n|":
                            strTemp = "";

                            if ((iModus == 0 || iModus == 2) && oDispositionTermin != null && oDispositionTermin.Disposition != null && oDispositionTermin.Disposition.Length > 0)
                            {
                                for (i = 1; i <= oDispositionTermin.Disposition.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "dispositionendetails_dispo_1..n|":
                                            strTemp = strTemp + (oDispositionTermin.Disposition[i - 1] != null ? (oDispositionTermin.Disposition[i - 1].Menge < 0 ? "0" : oDispositionTermin.Disposition[i - 1].Menge.ToString()) : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "dispositionendetails_dispo_grindex_1..n|":
                                            strTemp = strTemp + (oDispositionTermin.Disposition[i - 1] != null ? (oDispositionTermin.Disposition[i - 1].GrIndex != null ? oDispositionTermin.Disposition[i - 1].GrIndex : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                    }
                                }
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count form over the disposition detail's elements, with no mode check
                        // and no replacement of quantities below zero.
                        case "dispositionendetails_dispo_anz1..n":
                        case "dispositionendetails_dispo_grindex_anz1..n":
                            if (oDispositionTermin != null && oDispositionTermin.Disposition != null && oDispositionTermin.Disposition.Length > 0)
                            {
                                strWert = strWert + Int4CSV(oDispositionTermin.Disposition.Length);

                                for (i = 1; i <= oDispositionTermin.Disposition.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "dispositionendetails_dispo_anz1..n":
                                            strTemp = oDispositionTermin.Disposition[i - 1] != null ? oDispositionTermin.Disposition[i - 1].Menge.ToString() : "";
                                            break;
                                        case "dispositionendetails_dispo_grindex_anz1..n":
                                            strTemp = oDispositionTermin.Disposition[i - 1] != null ? (oDispositionTermin.Disposition[i - 1].GrIndex != null ? oDispositionTermin.Disposition[i - 1].GrIndex : "") : "";
                                            break;
                                    }
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;
                        #endregion
                        
                        #region Crosseslling
                        // One cross-selling article at the 1-based "index" position. The label
                        // picks its picture number, article number or factory article number.
                        // There is no fallback without a valid index, so the value is empty.
                        case "crossselling_bildnr":
                        case "crossselling_artikelnr":
                        case "crossselling_fabrikartikelnr":
                            strTemp = "";

                            strIndex = "";
                            if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                int.TryParse(strIndex, out i) && i > 0 &&
                                elemArtikel.CrossSelling != null && elemArtikel.CrossSelling.CSArtikel != null &&
                                i <= elemArtikel.CrossSelling.CSArtikel.Length &&
                                elemArtikel.CrossSelling.CSArtikel[i - 1] != null)
                            {
                                switch (oExportSpalte.Kennung)
                                {
                                    case "crossselling_bildnr":
                                        strTemp = elemArtikel.CrossSelling.CSArtikel[i - 1].BildNr != null ? elemArtikel.CrossSelling.CSArtikel[i - 1].BildNr : "";
                                        break;
                                    case "crossselling_artikelnr":
                                        strTemp = elemArtikel.CrossSelling.CSArtikel[i - 1].ArtikelNr != null ? elemArtikel.CrossSelling.CSArtikel[i - 1].ArtikelNr : "";
                                        break;
                                    case "crossselling_fabrikartikelnr":
                                        strTemp = elemArtikel.CrossSelling.CSArtikel[i - 1].FabrikartikelNr != null ? elemArtikel.CrossSelling.CSArtikel[i - 1].FabrikartikelNr : "";
                                        break;
                                }
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // List form over all cross-selling articles, with no mode check.
                        case "crossselling_bildnr_1..n|":
                        case "crossselling_artikelnr_1..n|":
                        case "crossselling_fabrikartikelnr_1..n|":
                            strTemp = "";

                            if (elemArtikel.CrossSelling != null && elemArtikel.CrossSelling.CSArtikel != null && elemArtikel.CrossSelling.CSArtikel.Length > 0)
                            {
                                for (i = 1; i <= elemArtikel.CrossSelling.CSArtikel.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "crossselling_bildnr_1..n|":
                                            strTemp = strTemp + (elemArtikel.CrossSelling.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling.CSArtikel[i - 1].BildNr != null ? elemArtikel.CrossSelling.CSArtikel[i - 1].BildNr : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "crossselling_artikelnr_1..n|":
                                            strTemp = strTemp + (elemArtikel.CrossSelling.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling.CSArtikel[i - 1].ArtikelNr != null ? elemArtikel.CrossSelling.CSArtikel[i - 1].ArtikelNr : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "crossselling_fabrikartikelnr_1..n|":
                                            strTemp = strTemp + (elemArtikel.CrossSelling.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling.CSArtikel[i - 1].FabrikartikelNr != null ? elemArtikel.CrossSelling.CSArtikel[i - 1].FabrikartikelNr : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                    }
                                }
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count form over cross-selling articles. None give a single 0.
                        case "crossselling_bildnr_anz1..n":
                        case "crossselling_artikelnr_anz1..n":
                        case "crossselling_fabrikartikelnr_anz1..n":
                            if (elemArtikel.CrossSelling != null && elemArtikel.CrossSelling.CSArtikel != null && elemArtikel.CrossSelling.CSArtikel.Length > 0)
                            {
                                strWert = strWert + Int4CSV(elemArtikel.CrossSelling.CSArtikel.Length);

                                for (i = 1; i <= elemArtikel.CrossSelling.CSArtikel.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "crossselling_bildnr_anz1..n":
                                            strTemp = elemArtikel.CrossSelling.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling.CSArtikel[i - 1].BildNr != null ? elemArtikel.CrossSelling.CSArtikel[i - 1].BildNr : "") : "";
                                            break;
                                        case "crossselling_artikelnr_anz1..n":
                                            strTemp = elemArtikel.CrossSelling.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling.CSArtikel[i - 1].ArtikelNr != null ? elemArtikel.CrossSelling.CSArtikel[i - 1].ArtikelNr : "") : "";
                                            break;
                                        case "crossselling_fabrikartikelnr_anz1..n":
                                            strTemp = elemArtikel.CrossSelling.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling.CSArtikel[i - 1].FabrikartikelNr != null ? elemArtikel.CrossSelling.CSArtikel[i - 1].FabrikartikelNr : "") : "";
                                            break;
                                    }
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;
                        // The second cross-selling list, handled exactly like the first but
                        // reading CrossSelling2.
                        case "crossselling2_bildnr":
                        case "crossselling2_artikelnr":
                        case "crossselling2_fabrikartikelnr":
                            strTemp = "";

                            strIndex = "";
                            if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                int.TryParse(strIndex, out i) && i > 0 &&
                                elemArtikel.CrossSelling2 != null && elemArtikel.CrossSelling2.CSArtikel != null &&
                                i <= elemArtikel.CrossSelling2.CSArtikel.Length &&
                                elemArtikel.CrossSelling2.CSArtikel[i - 1] != null)
                            {
                                switch (oExportSpalte.Kennung)
                                {
                                    case "crossselling2_bildnr":
                                        strTemp = elemArtikel.CrossSelling2.CSArtikel[i - 1].BildNr != null ? elemArtikel.CrossSelling2.CSArtikel[i - 1].BildNr : "";
                                        break;
                                    case "crossselling2_artikelnr":
                                        strTemp = elemArtikel.CrossSelling2.CSArtikel[i - 1].ArtikelNr != null ? elemArtikel.CrossSelling2.CSArtikel[i - 1].ArtikelNr : "";
                                        break;
                                    case "crossselling2_fabrikartikelnr":
                                        strTemp = elemArtikel.CrossSelling2.CSArtikel[i - 1].FabrikartikelNr != null ? elemArtikel.CrossSelling2.CSArtikel[i - 1].FabrikartikelNr : "";
                                        break;
                                }
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // List form over CrossSelling2, with no mode check.
                        case "crossselling2_bildnr_1..n|":
                        case "crossselling2_artikelnr_1..n|":
                        case "crossselling2_fabrikartikelnr_1..n|":
                            strTemp = "";

                            if (elemArtikel.CrossSelling2 != null && elemArtikel.CrossSelling2.CSArtikel != null && elemArtikel.CrossSelling2.CSArtikel.Length > 0)
                            {
                                for (i = 1; i <= elemArtikel.CrossSelling2.CSArtikel.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "crossselling2_bildnr_1..n|":
                                            strTemp = strTemp + (elemArtikel.CrossSelling2.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling2.CSArtikel[i - 1].BildNr != null ? elemArtikel.CrossSelling2.CSArtikel[i - 1].BildNr : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "crossselling2_artikelnr_1..n|":
                                            strTemp = strTemp + (elemArtikel.CrossSelling2.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling2.CSArtikel[i - 1].ArtikelNr != null ? elemArtikel.CrossSelling2.CSArtikel[i - 1].ArtikelNr : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "crossselling2_fabrikartikelnr_1..n|":
                                            strTemp = strTemp + (elemArtikel.CrossSelling2.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling2.CSArtikel[i - 1].FabrikartikelNr != null ? elemArtikel.CrossSelling2.CSArtikel[i - 1].FabrikartikelNr : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                    }
                                }
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count form over CrossSelling2.
                        case "crossselling2_bildnr_anz1..n":
                        case "crossselling2_artikelnr_anz1..n":
                        case "crossselling2_fabrikartikelnr_anz1..n":
                            if (elemArtikel.CrossSelling2 != null && elemArtikel.CrossSelling2.CSArtikel != null && elemArtikel.CrossSelling2.CSArtikel.Length > 0)
                            {
                                strWert = strWert + Int4CSV(elemArtikel.CrossSelling2.CSArtikel.Length);

                                for (i = 1; i <= elemArtikel.CrossSelling2.CSArtikel.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "crossselling2_bildnr_anz1..n":
                                            strTemp = elemArtikel.CrossSelling2.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling2.CSArtikel[i - 1].BildNr != null ? elemArtikel.CrossSelling2.CSArtikel[i - 1].BildNr : "") : "";
                                            break;
                                        case "crossselling2_artikelnr_anz1..n":
                                            strTemp = elemArtikel.CrossSelling2.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling2.CSArtikel[i - 1].ArtikelNr != null ? elemArtikel.CrossSelling2.CSArtikel[i - 1].ArtikelNr : "") : "";
                                            break;
                                        case "crossselling2_fabrikartikelnr_anz1..n":
                                            strTemp = elemArtikel.CrossSelling2.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling2.CSArtikel[i - 1].FabrikartikelNr != null ? elemArtikel.CrossSelling2.CSArtikel[i - 1].FabrikartikelNr : "") : "";
                                            break;
                                    }
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;
                        // The third cross-selling list, reading CrossSelling3 under the same
                        // rules.
                        case "crossselling3_bildnr":
                        case "crossselling3_artikelnr":
                        case "crossselling3_fabrikartikelnr":
                            strTemp = "";

                            strIndex = "";
                            if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                int.TryParse(strIndex, out i) && i > 0 &&
                                elemArtikel.CrossSelling3 != null && elemArtikel.CrossSelling3.CSArtikel != null &&
                                i <= elemArtikel.CrossSelling3.CSArtikel.Length &&
                                elemArtikel.CrossSelling3.CSArtikel[i - 1] != null)
                            {
                                switch (oExportSpalte.Kennung)
                                {
                                    case "crossselling3_bildnr":
                                        strTemp = elemArtikel.CrossSelling3.CSArtikel[i - 1].BildNr != null ? elemArtikel.CrossSelling3.CSArtikel[i - 1].BildNr : "";
                                        break;
                                    case "crossselling3_artikelnr":
                                        strTemp = elemArtikel.CrossSelling3.CSArtikel[i - 1].ArtikelNr != null ? elemArtikel.CrossSelling3.CSArtikel[i - 1].ArtikelNr : "";
                                        break;
                                    case "crossselling3_fabrikartikelnr":
                                        strTemp = elemArtikel.CrossSelling3.CSArtikel[i - 1].FabrikartikelNr != null ? elemArtikel.CrossSelling3.CSArtikel[i - 1].FabrikartikelNr : "";
                                        break;
                                }
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // List form over CrossSelling3.
                        case "crossselling3_bildnr_1..n|":
                        case "crossselling3_artikelnr_1..n|":
                        case "crossselling3_fabrikartikelnr_1..n|":
                            strTemp = "";

                            if (elemArtikel.CrossSelling3 != null && elemArtikel.CrossSelling3.CSArtikel != null && elemArtikel.CrossSelling3.CSArtikel.Length > 0)
                            {
                                for (i = 1; i <= elemArtikel.CrossSelling3.CSArtikel.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "crossselling3_bildnr_1..n|":
                                            strTemp = strTemp + (elemArtikel.CrossSelling3.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling3.CSArtikel[i - 1].BildNr != null ? elemArtikel.CrossSelling3.CSArtikel[i - 1].BildNr : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "crossselling3_artikelnr_1..n|":
                                            strTemp = strTemp + (elemArtikel.CrossSelling3.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling3.CSArtikel[i - 1].ArtikelNr != null ? elemArtikel.CrossSelling3.CSArtikel[i - 1].ArtikelNr : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "crossselling3_fabrikartikelnr_1..n|":
                                            strTemp = strTemp + (elemArtikel.CrossSelling3.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling3.CSArtikel[i - 1].FabrikartikelNr != null ? elemArtikel.CrossSelling3.CSArtikel[i - 1].FabrikartikelNr : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                    }
                                }
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count form over CrossSelling3.
                        case "crossselling3_bildnr_anz1..n":
                        case "crossselling3_artikelnr_anz1..n":
                        case "crossselling3_fabrikartikelnr_anz1..n":
                            if (elemArtikel.CrossSelling3 != null && elemArtikel.CrossSelling3.CSArtikel != null && elemArtikel.CrossSelling3.CSArtikel.Length > 0)
                            {
                                strWert = strWert + Int4CSV(elemArtikel.CrossSelling3.CSArtikel.Length);

                                for (i = 1; i <= elemArtikel.CrossSelling3.CSArtikel.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "crossselling3_bildnr_anz1..n":
                                            strTemp = elemArtikel.CrossSelling3.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling3.CSArtikel[i - 1].BildNr != null ? elemArtikel.CrossSelling3.CSArtikel[i - 1].BildNr : "") : "";
                                            break;
                                        case "crossselling3_artikelnr_anz1..n":
                                            strTemp = elemArtikel.CrossSelling3.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling3.CSArtikel[i - 1].ArtikelNr != null ? elemArtikel.CrossSelling3.CSArtikel[i - 1].ArtikelNr : "") : "";
                                            break;
                                        case "crossselling3_fabrikartikelnr_anz1..n":
                                            strTemp = elemArtikel.CrossSelling3.CSArtikel[i - 1] != null ? (elemArtikel.CrossSelling3.CSArtikel[i - 1].FabrikartikelNr != null ? elemArtikel.CrossSelling3.CSArtikel[i - 1].FabrikartikelNr : "") : "";
                                            break;
                                    }
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;
                        #endregion

                        #region Bilder
                        // Picture name at the 1-based "index" position. A missing, invalid or
                        // out-of-range index gives an empty text.
                        case "bilder_bild":
                            strTemp = "";

                            strIndex = "";
                            if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                int.TryParse(strIndex, out i) && i > 0 &&
                                elemArtikel.Bilder != null && elemArtikel.Bilder.Bild != null &&
                                i <= elemArtikel.Bilder.Bild.Length &&
                                elemArtikel.Bilder.Bild[i - 1] != null &&
                                elemArtikel.Bilder.Bild[i - 1].Name != null)
                            {
                                strTemp = elemArtikel.Bilder.Bild[i - 1].Name;
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // All picture names joined with the element separator, with no mode check.
                        case "bilder_bild_1..n|":
                            strTemp = "";

                            if (elemArtikel.Bilder != null && elemArtikel.Bilder.Bild != null && elemArtikel.Bilder.Bild.Length > 0)
                            {
                                for (i = 1; i <= elemArtikel.Bilder.Bild.Length; i++)
                                {
                                    strTemp = strTemp + (elemArtikel.Bilder.Bild[i - 1] != null ? (elemArtikel.Bilder.Bild[i - 1].Name != null ? elemArtikel.Bilder.Bild[i - 1].Name : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                }
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Number of pictures, followed by each name as its own formatted value.
                        case "bilder_bild_anz1..n":
                            if (elemArtikel.Bilder != null && elemArtikel.Bilder.Bild != null && elemArtikel.Bilder.Bild.Length > 0)
                            {
                                strWert = strWert + Int4CSV(elemArtikel.Bilder.Bild.Length);

                                for (i = 1; i <= elemArtikel.Bilder.Bild.Length; i++)
                                {
                                    strTemp = elemArtikel.Bilder.Bild[i - 1] != null ? (elemArtikel.Bilder.Bild[i - 1].Name != null ? elemArtikel.Bilder.Bild[i - 1].Name : "") : "";
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;
                        #endregion

                        #region Wareneingänge
                        // The capture date and the first and last goods receipt are article-level
                        // texts, written as stored.
                        case "artikelerfassungsdatum":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.Erfassungsdatum != null ? elemArtikel.Erfassungsdatum : "", oExportSpalte.Ersetzen);
                            break;
                        case "erster_wareneingang":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.Wareneingang_first != null ? elemArtikel.Wareneingang_first : "", oExportSpalte.Ersetzen);
                            break;
                        case "letzter_wareneingang":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.Wareneingang_last != null ? elemArtikel.Wareneingang_last : "", oExportSpalte.Ersetzen);
                            break;
                            #endregion

                        // Country of origin and customs tariff number are used only when their
                        // Specified flags are set. Otherwise the value is empty even if text is
                        // present.
                        case "herkunftsland":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.HerkunftslandSpecified && elemArtikel.Herkunftsland != null ? elemArtikel.Herkunftsland : "", oExportSpalte.Ersetzen);
                            break;
                        case "zolltarifnummer":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.ZolltarifnummerSpecified && elemArtikel.Zolltarifnummer != null ? elemArtikel.Zolltarifnummer : "", oExportSpalte.Ersetzen);
                            break;

                        // Same Specified rule for the replacement article. It is written here in
                        // full, prefix included, unlike artikelnr_alt and artikelnr_neu.
                        case "ersatzartikel":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.ErsatzArtikelSpecified && elemArtikel.ErsatzArtikel != null ? elemArtikel.ErsatzArtikel : "", oExportSpalte.Ersetzen);
                            break;
                        // Gewicht is a text field that is written only when GewichtSpecified is
                        // set.
                        case "gewicht":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.GewichtSpecified && elemArtikel.Gewicht != null ? elemArtikel.Gewicht : "", oExportSpalte.Ersetzen);
                            break;

                        #region custprops

                        // Custom property fields. The "id" parameter names the property, and a
                        // helper for each field, such as getArtikelCustProp_Text, reads it from
                        // the article's Custproperties.
                        case "custproperties_custproperty_kurztext":
                        case "custproperties_custproperty_text":
                        case "custproperties_custproperty_datatyp":
                        case "custproperties_custproperty_laenge":
                        case "custproperties_custproperty_dez":
                        case "custproperties_custproperty_mitliste":
                        case "custproperties_custproperty_value1":
                        case "custproperties_custproperty_value2":
                            strTemp = "";

                            strCustPropID = "";
                            // Without an id, continue jumps to the next comma-separated part, so
                            // this part appends nothing at all. Other cases write an empty
                            // formatted value in that situation.
                            if (!oExportSpalte.getParameterWert("id", ref strCustPropID) || strCustPropID == string.Empty) continue;

                            // The same skip happens when the article has no custom properties.
                            if (elemArtikel.Custproperties == null || elemArtikel.Custproperties.CustProperty == null || elemArtikel.Custproperties.CustProperty.Length == 0) continue;

                            switch (oExportSpalte.Kennung)
                            {
                                case "custproperties_custproperty_kurztext":
                                    strTemp = getArtikelCustProp_Kurztext(elemArtikel.Custproperties, strCustPropID);
                                    break;
                                case "custproperties_custproperty_text":
                                    strTemp = getArtikelCustProp_Text(elemArtikel.Custproperties, strCustPropID);
                                    break;
                                case "custproperties_custproperty_datatyp":
                                    strTemp = getArtikelCustProp_Datatyp(elemArtikel.Custproperties, strCustPropID);
                                    break;
                                case "custproperties_custproperty_laenge":
                                    strTemp = getArtikelCustProp_Laenge(elemArtikel.Custproperties, strCustPropID);
                                    break;
                                case "custproperties_custproperty_dez":
                                    strTemp = getArtikelCustProp_Dez(elemArtikel.Custproperties, strCustPropID);
                                    break;
                                case "custproperties_custproperty_mitliste":
                                    strTemp = getArtikelCustProp_MitListe(elemArtikel.Custproperties, strCustPropID);
                                    break;
                                case "custproperties_custproperty_value1":
                                    strTemp = getArtikelCustProp_Value1(elemArtikel.Custproperties, strCustPropID);
                                    break;
                                case "custproperties_custproperty_value2":
                                    strTemp = getArtikelCustProp_Value2(elemArtikel.Custproperties, strCustPropID);
                                    break;
                            }

                            // When both an id and properties exist, the helper's result is
                            // formatted like any other text.
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;
                        #endregion

                        #region Analysen
                        case "verkauf":
                            // A missing Verkauf object gives 0, as verkauf_vkist below gives
                            // an empty cell.
                            strWert = strWert + Int4CSV(elemArtikel.Verkauf != null ? elemArtikel.Verkauf.Menge : 0);
                            break;
                        case "verkauf_vkist":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.Verkauf != null && elemArtikel.Verkauf.VKist != null ? elemArtikel.Verkauf.VKist : "", oExportSpalte.Ersetzen);
                            break;

                        // A missing Ruecknahme object gives 0, and ruecknahme_vkist below gives an
                        // empty text in that case.
                        case "ruecknahme":
                            strWert = strWert + Int4CSV(elemArtikel.Ruecknahme != null ? elemArtikel.Ruecknahme.Menge : 0);
                            break;
                        case "ruecknahme_vkist":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(elemArtikel.Ruecknahme != null && elemArtikel.Ruecknahme.VKist != null ? elemArtikel.Ruecknahme.VKist : "", oExportSpalte.Ersetzen);
                            break;

                        // Sale quantity of one element. Only mode 0 honours the "index" parameter
                        // here; modes 1 and 2 use iIndexVKPreis. Menge is held in the signed
                        // iIndexReferenz.
                        case "verkaeufe_verkauf":
                            iIndexReferenz = 0;

                            strIndex = "";
                            if (iModus == 0 && oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                int.TryParse(strIndex, out i) && i > 0)
                            {
                                i = i - 1;
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            // Missing sales data, an index past the end or a null element give 0.
                            if (elemArtikel.Verkaeufe != null && elemArtikel.Verkaeufe.Verkauf != null && elemArtikel.Verkaeufe.Verkauf.Length > 0 &&
                                i < elemArtikel.Verkaeufe.Verkauf.Length && elemArtikel.Verkaeufe.Verkauf[i] != null)
                            {
                                iIndexReferenz = elemArtikel.Verkaeufe.Verkauf[i].Menge;
                            }
                            strWert = strWert + Int4CSV(iIndexReferenz);
                            break;
                        // Size index of one sale, with the same mode-0-only rule. grindex2 pads it
                        // to two digits.
                        case "verkaeufe_verkauf_grindex":
                        case "verkaeufe_verkauf_grindex2":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 && oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                int.TryParse(strIndex, out i) && i > 0)
                            {
                                i = i - 1;
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (elemArtikel.Verkaeufe != null && elemArtikel.Verkaeufe.Verkauf != null && elemArtikel.Verkaeufe.Verkauf.Length > 0 &&
                                i < elemArtikel.Verkaeufe.Verkauf.Length && elemArtikel.Verkaeufe.Verkauf[i] != null)
                            {
                                strTemp = elemArtikel.Verkaeufe.Verkauf[i].GrIndex != null ? elemArtikel.Verkaeufe.Verkauf[i].GrIndex : "";
                                if (oExportSpalte.Kennung == "verkaeufe_verkauf_grindex2" && strTemp != string.Empty && strTemp.Length < 2) strTemp = strTemp.PadLeft(2, '0');
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Branch of one sale, with the same index rule; empty when missing.
                        case "verkaeufe_verkauf_filiale":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 && oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                int.TryParse(strIndex, out i) && i > 0)
                            {
                                i = i - 1;
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (elemArtikel.Verkaeufe != null && elemArtikel.Verkaeufe.Verkauf != null && elemArtikel.Verkaeufe.Verkauf.Length > 0 &&
                                i < elemArtikel.Verkaeufe.Verkauf.Length && elemArtikel.Verkaeufe.Verkauf[i] != null)
                            {
                                strTemp = elemArtikel.Verkaeufe.Verkauf[i].Filiale != null ? elemArtikel.Verkaeufe.Verkauf[i].Filiale : "";
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // GLN of one sale, with the same index rule.
                        case "verkaeufe_verkauf_gln":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 && oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                int.TryParse(strIndex, out i) && i > 0)
                            {
                                i = i - 1;
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (elemArtikel.Verkaeufe != null && elemArtikel.Verkaeufe.Verkauf != null && elemArtikel.Verkaeufe.Verkauf.Length > 0 &&
                                i < elemArtikel.Verkaeufe.Verkauf.Length && elemArtikel.Verkaeufe.Verkauf[i] != null)
                            {
                                strTemp = elemArtikel.Verkaeufe.Verkauf[i].GLN != null ? elemArtikel.Verkaeufe.Verkauf[i].GLN : "";
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // VKist of one sale as text, with the same index rule.
                        case "verkaeufe_verkauf_vkist":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 && oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                int.TryParse(strIndex, out i) && i > 0)
                            {
                                i = i - 1;
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (elemArtikel.Verkaeufe != null && elemArtikel.Verkaeufe.Verkauf != null && elemArtikel.Verkaeufe.Verkauf.Length > 0 &&
                                i < elemArtikel.Verkaeufe.Verkauf.Length && elemArtikel.Verkaeufe.Verkauf[i] != null)
                            {
                                strTemp = elemArtikel.Verkaeufe.Verkauf[i].VKist != null ? elemArtikel.Verkaeufe.Verkauf[i].VKist : "";
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // List forms over all sales, joining quantity, size index, branch, GLN or
                        // VKist with the element separator. They are built only in mode 0.
                        case "verkaeufe_verkauf_1..n|":
                        case "verkaeufe_verkauf_grindex_1..n|":
                        case "verkaeufe_verkauf_filiale_1..n|":
                        case "verkaeufe_verkauf_gln_1..n|":
                        case "verkaeufe_verkauf_vkist_1..n|":
                            strTemp = "";

                            if (iModus == 0 && elemArtikel.Verkaeufe != null && elemArtikel.Verkaeufe.Verkauf != null && elemArtikel.Verkaeufe.Verkauf.Length > 0)
                            {
                                for (i = 1; i <= elemArtikel.Verkaeufe.Verkauf.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "verkaeufe_verkauf_1..n|":
                                            // Quantities use ToString directly, and null elements
                                            // keep an empty slot.
                                            strTemp = strTemp + (elemArtikel.Verkaeufe.Verkauf[i - 1] != null ? elemArtikel.Verkaeufe.Verkauf[i - 1].Menge.ToString() : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "verkaeufe_verkauf_grindex_1..n|":
                                            strTemp = strTemp + (elemArtikel.Verkaeufe.Verkauf[i - 1] != null ? (elemArtikel.Verkaeufe.Verkauf[i - 1].GrIndex != null ? elemArtikel.Verkaeufe.Verkauf[i - 1].GrIndex : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "verkaeufe_verkauf_filiale_1..n|":
                                            strTemp = strTemp + (elemArtikel.Verkaeufe.Verkauf[i - 1] != null ? (elemArtikel.Verkaeufe.Verkauf[i - 1].Filiale != null ? elemArtikel.Verkaeufe.Verkauf[i - 1].Filiale : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "verkaeufe_verkauf_gln_1..n|":
                                            strTemp = strTemp + (elemArtikel.Verkaeufe.Verkauf[i - 1] != null ? (elemArtikel.Verkaeufe.Verkauf[i - 1].GLN != null ? elemArtikel.Verkaeufe.Verkauf[i - 1].GLN : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "verkaeufe_verkauf_vkist_1..n|":
                                            strTemp = strTemp + (elemArtikel.Verkaeufe.Verkauf[i - 1] != null ? (elemArtikel.Verkaeufe.Verkauf[i - 1].VKist != null ? elemArtikel.Verkaeufe.Verkauf[i - 1].VKist : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                    }
                                }
                                // Trailing separator removed.
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count forms over sales, with no mode check: the count, then one
                        // formatted value per sale.
                        case "verkaeufe_verkauf_anz1..n":
                        case "verkaeufe_verkauf_grindex_anz1..n":
                        case "verkaeufe_verkauf_filiale_anz1..n":
                        case "verkaeufe_verkauf_gln_anz1..n":
                        case "verkaeufe_verkauf_vkist_anz1..n":
                            if (elemArtikel.Verkaeufe != null && elemArtikel.Verkaeufe.Verkauf != null && elemArtikel.Verkaeufe.Verkauf.Length > 0)
                            {
                                strWert = strWert + Int4CSV(elemArtikel.Verkaeufe.Verkauf.Length);

                                for (i = 1; i <= elemArtikel.Verkaeufe.Verkauf.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "verkaeufe_verkauf_anz1..n":
                                            strTemp = elemArtikel.Verkaeufe.Verkauf[i - 1] != null ? elemArtikel.Verkaeufe.Verkauf[i - 1].Menge.ToString() : "";
                                            break;
                                        case "verkaeufe_verkauf_grindex_anz1..n":
                                            strTemp = elemArtikel.Verkaeufe.Verkauf[i - 1] != null ? (elemArtikel.Verkaeufe.Verkauf[i - 1].GrIndex != null ? elemArtikel.Verkaeufe.Verkauf[i - 1].GrIndex : "") : "";
                                            break;
                                        case "verkaeufe_verkauf_filiale_anz1..n":
                                            strTemp = elemArtikel.Verkaeufe.Verkauf[i - 1] != null ? (elemArtikel.Verkaeufe.Verkauf[i - 1].Filiale != null ? elemArtikel.Verkaeufe.Verkauf[i - 1].Filiale : "") : "";
                                            break;
                                        case "verkaeufe_verkauf_gln_anz1..n":
                                            strTemp = elemArtikel.Verkaeufe.Verkauf[i - 1] != null ? (elemArtikel.Verkaeufe.Verkauf[i - 1].GLN != null ? elemArtikel.Verkaeufe.Verkauf[i - 1].GLN : "") : "";
                                            break;
                                        case "verkaeufe_verkauf_vkist_anz1..n":
                                            strTemp = elemArtikel.Verkaeufe.Verkauf[i - 1] != null ? (elemArtikel.Verkaeufe.Verkauf[i - 1].VKist != null ? elemArtikel.Verkaeufe.Verkauf[i - 1].VKist : "") : "";
                                            break;
                                    }
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;

                        // Return quantity of one element, using the same mode-0-only index rule as
                        // sales.
                        case "ruecknahmen_ruecknahme":
                            iIndexReferenz = 0;

                            strIndex = "";
                            if (iModus == 0 && oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                int.TryParse(strIndex, out i) && i > 0)
                            {
                                i = i - 1;
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (elemArtikel.Ruecknahmen != null && elemArtikel.Ruecknahmen.Ruecknahme != null && elemArtikel.Ruecknahmen.Ruecknahme.Length > 0 &&
                                i < elemArtikel.Ruecknahmen.Ruecknahme.Length && elemArtikel.Ruecknahmen.Ruecknahme[i] != null)
                            {
                                iIndexReferenz = elemArtikel.Ruecknahmen.Ruecknahme[i].Menge;
                            }
                            strWert = strWert + Int4CSV(iIndexReferenz);
                            break;
                        // Size index of one return. grindex2 pads it to two digits.
                        case "ruecknahmen_ruecknahme_grindex":
                        case "ruecknahmen_ruecknahme_grindex2":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 && oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                int.TryParse(strIndex, out i) && i > 0)
                            {
                                i = i - 1;
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (elemArtikel.Ruecknahmen != null && elemArtikel.Ruecknahmen.Ruecknahme != null && elemArtikel.Ruecknahmen.Ruecknahme.Length > 0 &&
                                i < elemArtikel.Ruecknahmen.Ruecknahme.Length && elemArtikel.Ruecknahmen.Ruecknahme[i] != null)
                            {
                                strTemp = elemArtikel.Ruecknahmen.Ruecknahme[i].GrIndex != null ? elemArtikel.Ruecknahmen.Ruecknahme[i].GrIndex : "";
                                if (oExportSpalte.Kennung == "ruecknahmen_ruecknahme_grindex2" && strTemp != string.Empty && strTemp.Length < 2) strTemp = strTemp.PadLeft(2, '0');
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Branch of one return, with the same index rule.
                        case "ruecknahmen_ruecknahme_filiale":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 && oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                int.TryParse(strIndex, out i) && i > 0)
                            {
                                i = i - 1;
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (elemArtikel.Ruecknahmen != null && elemArtikel.Ruecknahmen.Ruecknahme != null && elemArtikel.Ruecknahmen.Ruecknahme.Length > 0 &&
                                i < elemArtikel.Ruecknahmen.Ruecknahme.Length && elemArtikel.Ruecknahmen.Ruecknahme[i] != null)
                            {
                                strTemp = elemArtikel.Ruecknahmen.Ruecknahme[i].Filiale != null ? elemArtikel.Ruecknahmen.Ruecknahme[i].Filiale : "";
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // GLN of one return, with the same index rule.
                        case "ruecknahmen_ruecknahme_gln":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 && oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                int.TryParse(strIndex, out i) && i > 0)
                            {
                                i = i - 1;
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (elemArtikel.Ruecknahmen != null && elemArtikel.Ruecknahmen.Ruecknahme != null && elemArtikel.Ruecknahmen.Ruecknahme.Length > 0 &&
                                i < elemArtikel.Ruecknahmen.Ruecknahme.Length && elemArtikel.Ruecknahmen.Ruecknahme[i] != null)
                            {
                                strTemp = elemArtikel.Ruecknahmen.Ruecknahme[i].GLN != null ? elemArtikel.Ruecknahmen.Ruecknahme[i].GLN : "";
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // VKist of one return, with the same index rule.
                        case "ruecknahmen_ruecknahme_vkist":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 && oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                int.TryParse(strIndex, out i) && i > 0)
                            {
                                i = i - 1;
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (elemArtikel.Ruecknahmen != null && elemArtikel.Ruecknahmen.Ruecknahme != null && elemArtikel.Ruecknahmen.Ruecknahme.Length > 0 &&
                                i < elemArtikel.Ruecknahmen.Ruecknahme.Length && elemArtikel.Ruecknahmen.Ruecknahme[i] != null)
                            {
                                strTemp = elemArtikel.Ruecknahmen.Ruecknahme[i].VKist != null ? elemArtikel.Ruecknahmen.Ruecknahme[i].VKist : "";
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // List forms over all returns, mode 0 only.
                        case "ruecknahmen_ruecknahme_1..n|":
                        case "ruecknahmen_ruecknahme_grindex_1..n|":
                        case "ruecknahmen_ruecknahme_filiale_1..n|":
                        case "ruecknahmen_ruecknahme_gln_1..n|":
                        case "ruecknahmen_ruecknahme_vkist_1..n|":
                            strTemp = "";

                            if (iModus == 0 && elemArtikel.Ruecknahmen != null && elemArtikel.Ruecknahmen.Ruecknahme != null && elemArtikel.Ruecknahmen.Ruecknahme.Length > 0)
                            {
                                for (i = 1; i <= elemArtikel.Ruecknahmen.Ruecknahme.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "ruecknahmen_ruecknahme_1..n|":
                                            strTemp = strTemp + (elemArtikel.Ruecknahmen.Ruecknahme[i - 1] != null ? elemArtikel.Ruecknahmen.Ruecknahme[i - 1].Menge.ToString() : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "ruecknahmen_ruecknahme_grindex_1..n|":
                                            strTemp = strTemp + (elemArtikel.Ruecknahmen.Ruecknahme[i - 1] != null ? (elemArtikel.Ruecknahmen.Ruecknahme[i - 1].GrIndex != null ? elemArtikel.Ruecknahmen.Ruecknahme[i - 1].GrIndex : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "ruecknahmen_ruecknahme_filiale_1..n|":
                                            strTemp = strTemp + (elemArtikel.Ruecknahmen.Ruecknahme[i - 1] != null ? (elemArtikel.Ruecknahmen.Ruecknahme[i - 1].Filiale != null ? elemArtikel.Ruecknahmen.Ruecknahme[i - 1].Filiale : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "ruecknahmen_ruecknahme_gln_1..n|":
                                            strTemp = strTemp + (elemArtikel.Ruecknahmen.Ruecknahme[i - 1] != null ? (elemArtikel.Ruecknahmen.Ruecknahme[i - 1].GLN != null ? elemArtikel.Ruecknahmen.Ruecknahme[i - 1].GLN : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "ruecknahmen_ruecknahme_vkist_1..n|":
                                            strTemp = strTemp + (elemArtikel.Ruecknahmen.Ruecknahme[i - 1] != null ? (elemArtikel.Ruecknahmen.Ruecknahme[i - 1].VKist != null ? elemArtikel.Ruecknahmen.Ruecknahme[i - 1].VKist : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                    }
                                }
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count forms over returns, with no mode check.
                        case "ruecknahmen_ruecknahme_anz1..n":
                        case "ruecknahmen_ruecknahme_grindex_anz1..n":
                        case "ruecknahmen_ruecknahme_filiale_anz1..n":
                        case "ruecknahmen_ruecknahme_gln_anz1..n":
                        case "ruecknahmen_ruecknahme_vkist_anz1..n":
                            if (elemArtikel.Ruecknahmen != null && elemArtikel.Ruecknahmen.Ruecknahme != null && elemArtikel.Ruecknahmen.Ruecknahme.Length > 0)
                            {
                                strWert = strWert + Int4CSV(elemArtikel.Ruecknahmen.Ruecknahme.Length);

                                for (i = 1; i <= elemArtikel.Ruecknahmen.Ruecknahme.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "ruecknahmen_ruecknahme_anz1..n":
                                            strTemp = elemArtikel.Ruecknahmen.Ruecknahme[i - 1] != null ? elemArtikel.Ruecknahmen.Ruecknahme[i - 1].Menge.ToString() : "";
                                            break;
                                        case "ruecknahmen_ruecknahme_grindex_anz1..n":
                                            strTemp = elemArtikel.Ruecknahmen.Ruecknahme[i - 1] != null ? (elemArtikel.Ruecknahmen.Ruecknahme[i - 1].GrIndex != null ? elemArtikel.Ruecknahmen.Ruecknahme[i - 1].GrIndex : "") : "";
                                            break;
                                        case "ruecknahmen_ruecknahme_filiale_anz1..n":
                                            strTemp = elemArtikel.Ruecknahmen.Ruecknahme[i - 1] != null ? (elemArtikel.Ruecknahmen.Ruecknahme[i - 1].Filiale != null ? elemArtikel.Ruecknahmen.Ruecknahme[i - 1].Filiale : "") : "";
                                            break;
                                        case "ruecknahmen_ruecknahme_gln_anz1..n":
                                            strTemp = elemArtikel.Ruecknahmen.Ruecknahme[i - 1] != null ? (elemArtikel.Ruecknahmen.Ruecknahme[i - 1].GLN != null ? elemArtikel.Ruecknahmen.Ruecknahme[i - 1].GLN : "") : "";
                                            break;
                                        case "ruecknahmen_ruecknahme_vkist_anz1..n":
                                            strTemp = elemArtikel.Ruecknahmen.Ruecknahme[i - 1] != null ? (elemArtikel.Ruecknahmen.Ruecknahme[i - 1].VKist != null ? elemArtikel.Ruecknahmen.Ruecknahme[i - 1].VKist : "") : "";
                                            break;
                                    }
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;

                        // Branch and GLN of the per-branch sales detail object passed in by the
                        // caller; empty when it is null.
                        case "verkaeufedetails_filiale":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(oVerkaufFiliale != null && oVerkaufFiliale.Filiale != null ? oVerkaufFiliale.Filiale : "", oExportSpalte.Ersetzen);
                            break;
                        case "verkaeufedetails_gln":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(oVerkaufFiliale != null && oVerkaufFiliale.GLN != null ? oVerkaufFiliale.GLN : "", oExportSpalte.Ersetzen);
                            break;
                        // Quantity of one sale in the detail object, chosen by the mode 0 or 2
                        // index rule. Missing data writes 0.
                        case "verkaeufedetails_verkauf":
                            iIndexReferenz = 0;

                            strIndex = "";
                            if (iModus == 0 || iModus == 2)
                            {
                                if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                    int.TryParse(strIndex, out i) && i > 0)
                                {
                                    i = i - 1;
                                }
                                else
                                {
                                    i = iIndexVKPreis;
                                }
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (oVerkaufFiliale != null && oVerkaufFiliale.Verkauf != null && oVerkaufFiliale.Verkauf.Length > 0 &&
                                i < oVerkaufFiliale.Verkauf.Length && oVerkaufFiliale.Verkauf[i] != null)
                            {
                                iIndexReferenz = oVerkaufFiliale.Verkauf[i].Menge;
                            }
                            strWert = strWert + Int4CSV(iIndexReferenz);
                            break;
                        // Size index of one sale in the detail object. grindex2 pads it to two
                        // digits.
                        case "verkaeufedetails_verkauf_grindex":
                        case "verkaeufedetails_verkauf_grindex2":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 || iModus == 2)
                            {
                                if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                    int.TryParse(strIndex, out i) && i > 0)
                                {
                                    i = i - 1;
                                }
                                else
                                {
                                    i = iIndexVKPreis;
                                }
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (oVerkaufFiliale != null && oVerkaufFiliale.Verkauf != null && oVerkaufFiliale.Verkauf.Length > 0 &&
                                i < oVerkaufFiliale.Verkauf.Length && oVerkaufFiliale.Verkauf[i] != null)
                            {
                                strTemp = oVerkaufFiliale.Verkauf[i].GrIndex != null ? oVerkaufFiliale.Verkauf[i].GrIndex : "";
                                if (oExportSpalte.Kennung == "verkaeufedetails_verkauf_grindex2" && strTemp != string.Empty && strTemp.Length < 2) strTemp = strTemp.PadLeft(2, '0');
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;
                            
                        // VKist of one sale in the detail object, with the same index rule.
                        case "verkaeufedetails_verkauf_vkist":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 || iModus == 2)
                            {
                                if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                    int.TryParse(strIndex, out i) && i > 0)
                                {
                                    i = i - 1;
                                }
                                else
                                {
                                    i = iIndexVKPreis;
                                }
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (oVerkaufFiliale != null && oVerkaufFiliale.Verkauf != null && oVerkaufFiliale.Verkauf.Length > 0 &&
                                i < oVerkaufFiliale.Verkauf.Length && oVerkaufFiliale.Verkauf[i] != null)
                            {
                                strTemp = oVerkaufFiliale.Verkauf[i].VKist != null ? oVerkaufFiliale.Verkauf[i].VKist : "";
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;
                            
                        // List forms over the detail object's sales, modes 0 and 2 only.
                        case "verkaeufedetails_verkauf_1..n|":
                        case "verkaeufedetails_verkauf_grindex_1..n|":
                        case "verkaeufedetails_verkauf_vkist_1..n|":
                            strTemp = "";

                            if ((iModus == 0 || iModus == 2) && oVerkaufFiliale != null && oVerkaufFiliale.Verkauf != null && oVerkaufFiliale.Verkauf.Length > 0)
                            {
                                for (i = 1; i <= oVerkaufFiliale.Verkauf.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "verkaeufedetails_verkauf_1..n|":
                                            strTemp = strTemp + (oVerkaufFiliale.Verkauf[i - 1] != null ? oVerkaufFiliale.Verkauf[i - 1].Menge.ToString() : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "verkaeufedetails_verkauf_grindex_1..n|":
                                            strTemp = strTemp + (oVerkaufFiliale.Verkauf[i - 1] != null ? (oVerkaufFiliale.Verkauf[i - 1].GrIndex != null ? oVerkaufFiliale.Verkauf[i - 1].GrIndex : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "verkaeufedetails_verkauf_vkist_1..n|":
                                            strTemp = strTemp + (oVerkaufFiliale.Verkauf[i - 1] != null ? (oVerkaufFiliale.Verkauf[i - 1].VKist != null ? oVerkaufFiliale.Verkauf[i - 1].VKist : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                    }
                                }
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count forms over the detail object's sales, with no mode check.
                        case "verkaeufedetails_verkauf_anz1..n":
                        case "verkaeufedetails_verkauf_grindex_anz1..n":
                        case "verkaeufedetails_verkauf_vkist_anz1..n":
                            if (oVerkaufFiliale != null && oVerkaufFiliale.Verkauf != null && oVerkaufFiliale.Verkauf.Length > 0)
                            {
                                strWert = strWert + Int4CSV(oVerkaufFiliale.Verkauf.Length);

                                for (i = 1; i <= oVerkaufFiliale.Verkauf.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "verkaeufedetails_verkauf_anz1..n":
                                            strTemp = oVerkaufFiliale.Verkauf[i - 1] != null ? oVerkaufFiliale.Verkauf[i - 1].Menge.ToString() : "";
                                            break;
                                        case "verkaeufedetails_verkauf_grindex_anz1..n":
                                            strTemp = oVerkaufFiliale.Verkauf[i - 1] != null ? (oVerkaufFiliale.Verkauf[i - 1].GrIndex != null ? oVerkaufFiliale.Verkauf[i - 1].GrIndex : "") : "";
                                            break;
                                        case "verkaeufedetails_verkauf_vkist_anz1..n":
                                            strTemp = oVerkaufFiliale.Verkauf[i - 1] != null ? (oVerkaufFiliale.Verkauf[i - 1].VKist != null ? oVerkaufFiliale.Verkauf[i - 1].VKist : "") : "";
                                            break;
                                    }
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;

                        // Branch and GLN of the per-branch return detail object passed in by the
                        // caller; empty when it is null.
                        case "ruecknahmendetails_filiale":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(oRuecknahmeFiliale != null && oRuecknahmeFiliale.Filiale != null ? oRuecknahmeFiliale.Filiale : "", oExportSpalte.Ersetzen);
                            break;
                        case "ruecknahmendetails_gln":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(oRuecknahmeFiliale != null && oRuecknahmeFiliale.GLN != null ? oRuecknahmeFiliale.GLN : "", oExportSpalte.Ersetzen);
                            break;
                        // Quantity of one return in the detail object, chosen by the mode 0 or 2
                        // index rule. Missing data writes 0.
                        case "ruecknahmendetails_ruecknahme":
                            iIndexReferenz = 0;

                            strIndex = "";
                            if (iModus == 0 || iModus == 2)
                            {
                                if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                    int.TryParse(strIndex, out i) && i > 0)
                                {
                                    i = i - 1;
                                }
                                else
                                {
                                    i = iIndexVKPreis;
                                }
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (oRuecknahmeFiliale != null && oRuecknahmeFiliale.Ruecknahme != null && oRuecknahmeFiliale.Ruecknahme.Length > 0 &&
                                i < oRuecknahmeFiliale.Ruecknahme.Length && oRuecknahmeFiliale.Ruecknahme[i] != null)
                            {
                                iIndexReferenz = oRuecknahmeFiliale.Ruecknahme[i].Menge;
                            }
                            strWert = strWert + Int4CSV(iIndexReferenz);
                            break;
                        // Size index of one return in the detail object. grindex2 pads it to two
                        // digits.
                        case "ruecknahmendetails_ruecknahme_grindex":
                        case "ruecknahmendetails_ruecknahme_grindex2":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 || iModus == 2)
                            {
                                if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                    int.TryParse(strIndex, out i) && i > 0)
                                {
                                    i = i - 1;
                                }
                                else
                                {
                                    i = iIndexVKPreis;
                                }
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (oRuecknahmeFiliale != null && oRuecknahmeFiliale.Ruecknahme != null && oRuecknahmeFiliale.Ruecknahme.Length > 0 &&
                                i < oRuecknahmeFiliale.Ruecknahme.Length && oRuecknahmeFiliale.Ruecknahme[i] != null)
                            {
                                strTemp = oRuecknahmeFiliale.Ruecknahme[i].GrIndex != null ? oRuecknahmeFiliale.Ruecknahme[i].GrIndex : "";
                                if (oExportSpalte.Kennung == "ruecknahmendetails_ruecknahme_grindex2" && strTemp != string.Empty && strTemp.Length < 2) strTemp = strTemp.PadLeft(2, '0');
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;
                            
                        // VKist of one return in the detail object, with the same index rule.
                        case "ruecknahmendetails_ruecknahme_vkist":
                            strTemp = "";

                            strIndex = "";
                            if (iModus == 0 || iModus == 2)
                            {
                                if (oExportSpalte.getParameterWert("index", ref strIndex) && strIndex != string.Empty &&
                                    int.TryParse(strIndex, out i) && i > 0)
                                {
                                    i = i - 1;
                                }
                                else
                                {
                                    i = iIndexVKPreis;
                                }
                            }
                            else
                            {
                                i = iIndexVKPreis;
                            }

                            if (oRuecknahmeFiliale != null && oRuecknahmeFiliale.Ruecknahme != null && oRuecknahmeFiliale.Ruecknahme.Length > 0 &&
                                i < oRuecknahmeFiliale.Ruecknahme.Length && oRuecknahmeFiliale.Ruecknahme[i] != null)
                            {
                                strTemp = oRuecknahmeFiliale.Ruecknahme[i].VKist != null ? oRuecknahmeFiliale.Ruecknahme[i].VKist : "";
                            }

                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;
                            
                        // List forms over the detail object's returns, modes 0 and 2 only.
                        case "ruecknahmendetails_ruecknahme_1..n|":
                        case "ruecknahmendetails_ruecknahme_grindex_1..n|":
                        case "ruecknahmendetails_ruecknahme_vkist_1..n|":
                            strTemp = "";

                            if ((iModus == 0 || iModus == 2) && oRuecknahmeFiliale != null && oRuecknahmeFiliale.Ruecknahme != null && oRuecknahmeFiliale.Ruecknahme.Length > 0)
                            {
                                for (i = 1; i <= oRuecknahmeFiliale.Ruecknahme.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "ruecknahmendetails_ruecknahme_1..n|":
                                            strTemp = strTemp + (oRuecknahmeFiliale.Ruecknahme[i - 1] != null ? oRuecknahmeFiliale.Ruecknahme[i - 1].Menge.ToString() : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "ruecknahmendetails_ruecknahme_grindex_1..n|":
                                            strTemp = strTemp + (oRuecknahmeFiliale.Ruecknahme[i - 1] != null ? (oRuecknahmeFiliale.Ruecknahme[i - 1].GrIndex != null ? oRuecknahmeFiliale.Ruecknahme[i - 1].GrIndex : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                        case "ruecknahmendetails_ruecknahme_vkist_1..n|":
                                            strTemp = strTemp + (oRuecknahmeFiliale.Ruecknahme[i - 1] != null ? (oRuecknahmeFiliale.Ruecknahme[i - 1].VKist != null ? oRuecknahmeFiliale.Ruecknahme[i - 1].VKist : "") : "") + m_strCSVAllgemein_Elementtrenner;
                                            break;
                                    }
                                }
                                strTemp = strTemp != string.Empty ? strTemp.Substring(0, strTemp.Length - 1) : "";
                            }
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                            break;

                        // Count forms over the detail object's returns, with no mode check.
                        case "ruecknahmendetails_ruecknahme_anz1..n":
                        case "ruecknahmendetails_ruecknahme_grindex_anz1..n":
                        case "ruecknahmendetails_ruecknahme_vkist_anz1..n":
                            if (oRuecknahmeFiliale != null && oRuecknahmeFiliale.Ruecknahme != null && oRuecknahmeFiliale.Ruecknahme.Length > 0)
                            {
                                strWert = strWert + Int4CSV(oRuecknahmeFiliale.Ruecknahme.Length);

                                for (i = 1; i <= oRuecknahmeFiliale.Ruecknahme.Length; i++)
                                {
                                    switch (oExportSpalte.Kennung)
                                    {
                                        case "ruecknahmendetails_ruecknahme_anz1..n":
                                            strTemp = oRuecknahmeFiliale.Ruecknahme[i - 1] != null ? oRuecknahmeFiliale.Ruecknahme[i - 1].Menge.ToString() : "";
                                            break;
                                        case "ruecknahmendetails_ruecknahme_grindex_anz1..n":
                                            strTemp = oRuecknahmeFiliale.Ruecknahme[i - 1] != null ? (oRuecknahmeFiliale.Ruecknahme[i - 1].GrIndex != null ? oRuecknahmeFiliale.Ruecknahme[i - 1].GrIndex : "") : "";
                                            break;
                                        case "ruecknahmendetails_ruecknahme_vkist_anz1..n":
                                            strTemp = oRuecknahmeFiliale.Ruecknahme[i - 1] != null ? (oRuecknahmeFiliale.Ruecknahme[i - 1].VKist != null ? oRuecknahmeFiliale.Ruecknahme[i - 1].VKist : "") : "";
                                            break;
                                    }
                                    strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strTemp, oExportSpalte.Ersetzen);
                                }
                            }
                            else
                            {
                                strWert = strWert + Int4CSV(0);
                            }
                            break;

                        #endregion

                        #region Allgemeines

                        // Fixed text taken from the "text" parameter.
                        case "fixtext":
                            strKennung = "";

                            // The boolean result is not checked, so a missing parameter writes
                            // whatever strKennung holds after the call, starting from the empty
                            // string set above.
                            oExportSpalte.getParameterWert("text", ref strKennung);
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strKennung, oExportSpalte.Ersetzen);
                            break;

                        // The branch passed in by the caller, independent of the article.
                        case "filiale":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strFiliale != null ? strFiliale : "", oExportSpalte.Ersetzen);
                            break;

                        // The GLN passed in by the caller.
                        case "gln":
                            strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(strGLN != null ? strGLN : "", oExportSpalte.Ersetzen);
                            break;

                        default:
                            // A part wrapped in double quotes is a literal: the quotes are
                            // stripped and the inner text is written. For example, "EUR" in quotes
                            // writes EUR. In a combo, the same quotes make the literal join its
                            // neighbours without spaces.
                            if (oExportSpalte.Kennung.StartsWith("\"") && oExportSpalte.Kennung.EndsWith("\""))
                            {
                                strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(oExportSpalte.Kennung.Substring(1, oExportSpalte.Kennung.Length - 2), oExportSpalte.Ersetzen);
                            }
                            else
                            {
                                // Any other unknown Kennung passes an empty text through Text4CSV
                                // instead of writing nothing.
                                strWert = strWert + SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV("", oExportSpalte.Ersetzen);
                            }
                            break;

                        #endregion
                    }
                }
            }

            // The combined text of all parts for this column.
            return (strWert);
        }	   

	}
}
