/*
 * Imports article attribute values into articles loaded through AI_Artikel, either from a
 * semicolon-separated CSV file or from a prepared article list, or only checks them when
 * bNurPruefen is set. The public importArtikelAttribute overloads turn the file, or re-bind the
 * given list, into AI_ArtikelAttributeImport_Artikel objects using column settings read from an
 * ini file. They then hand the objects to a private overload that finds each article, validates
 * each value with importArtikelAttribute_pruefeWert and applies it with
 * importArtikelAttribute_setzeWert. Errors are collected per row in a caller-supplied sorted list,
 * which schreibeFehlerprotokollCSV can write to a log file. Lookup results, field lengths, custom
 * property definitions and attribute info are cached in static lists that persist across calls
 * until resetStaticMember clears them.
 */
using TaldeVik;
using MiroRo.Artikel;
using MiroRo.Basisdaten;
using MiroRo.CustPropertyNet;
using MiroRo.Misc;
using Microsoft.VisualBasic.FileIO;
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace MiroRo.ArtikelAttributeImport
{
    /// <summary>
    /// Every member of this class is static, so all import state lives in the static caches below
    /// and is shared by every caller in the process.
    /// </summary>
    public class AI_ArtikelAttributeImport
    {
        #region "Konstanten"

        /// <summary>
        /// Attribute keys: each HIS constant is the exact string that settings attributes carry in
        /// HISAttribut and that error records and the info list use as key. The switch statements
        /// below dispatch on these literal values, so changing one changes which settings entries
        /// match.
        /// </summary>
        public const string s_strHISArtikelNr = "HISARTIKELNR";

        public const string s_strHISIArtNr = "HISIARTNR";

        public const string s_strHISArtikelID = "HISARTIKELID";

        public const string s_strHISFormID = "HISFORM_ID";

        public const string s_strHISFormText = "HISFORM_TEXT";

        public const string s_strHISFormTextHersteller = "HISFORM_TEXTHERSTELLER";

        public const string s_strHISWeiteID = "HISWEITE_ID";

        public const string s_strHISWeiteText = "HISWEITE_TEXT";

        public const string s_strHISWeiteTextHersteller = "HISWEITE_TEXTHERSTELLER";

        public const string s_strHISHerstellerID = "HISHERSTELLER_ID";

        public const string s_strHISHerstellerText = "HISHERSTELLER_TEXT";

        public const string s_strHISLieferantID = "HISLIEFERANT_ID";

        public const string s_strHISLieferantText = "HISLIEFERANT_TEXT";

        public const string s_strHISMarkeID = "HISMARKE_ID";

        public const string s_strHISMarkeText = "HISMARKE_TEXT";

        public const string s_strHISFabrikartikelNr = "HISFABRIKARTIKELNR";

        public const string s_strHISBezeichnung = "HISBEZEICHNUNG";

        public const string s_strHISZusatztext = "HISZUSATZTEXT";

        public const string s_strHISSignal1ID = "HISSIGNAL1_ID";

        public const string s_strHISSignal1Text = "HISSIGNAL1_TEXT";

        public const string s_strHISSignal2ID = "HISSIGNAL2_ID";

        public const string s_strHISSignal2Text = "HISSIGNAL2_TEXT";

        public const string s_strHISSignal3ID = "HISSIGNAL3_ID";

        public const string s_strHISSignal3Text = "HISSIGNAL3_TEXT";

        public const string s_strHISSignal4ID = "HISSIGNAL4_ID";

        public const string s_strHISSignal4Text = "HISSIGNAL4_TEXT";

        public const string s_strHISFarbeID = "HISFARBE_ID";

        public const string s_strHISFarbeText = "HISFARBE_TEXT";

        public const string s_strHISFarbeTextHersteller = "HISFARBE_TEXTHERSTELLER";

        public const string s_strHISSaisonID = "HISSAISON_ID";

        public const string s_strHISSaisonText = "HISSAISON_TEXT";

        public const string s_strHISWarengruppeID = "HISWARENGRUPPE_ID";

        public const string s_strHISWarengruppeText = "HISWARENGRUPPE_TEXT";

        public const string s_strHISKatalognummer = "HISKATALOGNR";

        public const string s_strHISMaterialID = "HISMATERIAL_ID";

        public const string s_strHISMaterialText = "HISMATERIAL_TEXT";

        public const string s_strHISMaterialTextHersteller = "HISMATERIAL_TEXTHERSTELLER";

        public const string s_strHISZielgruppeID = "HISZIELGRUPPE_ID";

        public const string s_strHISZielgruppeText = "HISZIELGRUPPE_TEXT";

        public const string s_strHISModellfamilie = "HISMODELLFAMILIE";

        public const string s_strHISLagerort = "HISLAGERORT";

        public const string s_strHISArtikelartID = "HISARTIKELART_ID";

        public const string s_strHISArtikelartText = "HISARTIKELART_TEXT";

        public const string s_strHISPreisklasseID = "HISPREISKLASSE_ID";

        public const string s_strHISPreisklasseText = "HISPREISKLASSE_TEXT";

        public const string s_strHISBenutzertext1 = "HISBENUTZERTEXT1";

        public const string s_strHISBenutzertext2 = "HISBENUTZERTEXT2";

        public const string s_strHISBenutzertext3 = "HISBENUTZERTEXT3";

        public const string s_strHISBenutzertext4 = "HISBENUTZERTEXT4";

        public const string s_strHISBenutzertext5 = "HISBENUTZERTEXT5";

        public const string s_strHISBenutzertext6 = "HISBENUTZERTEXT6";

        public const string s_strHISBenutzertext7 = "HISBENUTZERTEXT7";

        public const string s_strHISBenutzertext8 = "HISBENUTZERTEXT8";

        public const string s_strHISBenutzertext9 = "HISBENUTZERTEXT9";

        public const string s_strHISBenutzertext10 = "HISBENUTZERTEXT10";

        public const string s_strHISBenutzertext11 = "HISBENUTZERTEXT11";

        public const string s_strHISBenutzertext12 = "HISBENUTZERTEXT12";

        public const string s_strHISBenutzertext13 = "HISBENUTZERTEXT13";

        public const string s_strHISBenutzertext14 = "HISBENUTZERTEXT14";

        public const string s_strHISBenutzertext15 = "HISBENUTZERTEXT15";

        public const string s_strHISHerkunftID = "HISHERKUNFTID";

        public const string s_strHISHerkunftText = "HISHERKUNFTTEXT";

        public const string s_strHISZolltarif = "HISZOLLTARIF";

        public const string s_strHISNOS = "HISNOS";

        /// <summary>
        /// Common prefix of all custom property keys; istCustPropAttribut tests only this prefix,
        /// so any key that begins with it reaches the custom property branches of the switches.
        /// </summary>
        public const string s_strHISCustPropPrefix = "HISCUSTPROP_";

        /// <summary>
        /// The three variant prefixes are joined with a custom property definition key by
        /// getCustPropAttributID, getCustPropAttributTEXT and getCustPropAttributTEXT2; for a
        /// definition key 'K1' the ID variant becomes 'HISCUSTPROP_ID_K1'.
        /// </summary>
        public const string s_strHISCustPropPrefixID = "HISCUSTPROP_ID_";

        public const string s_strHISCustPropPrefixTEXT = "HISCUSTPROP_TEXT_";

        public const string s_strHISCustPropPrefixTEXT2 = "HISCUSTPROP_TEXT2_";

        /// <summary>
        /// Suffixes appended to a label by getAttributInfotext to tell the ID, text, second-text
        /// and manufacturer-text variants of one attribute apart.
        /// </summary>
        private const string m_strAttribTextID = "(Nr/ID)";

        private const string m_strAttribTextText = "(Name/Text)";

        private const string m_strAttribTextText2 = "(Text 2)";

        private const string m_strAttribTextTextHersteller = "(Name/Text Hersteller)";

        /// <summary>
        /// Label format: the label, a space, then the suffix; a label 'X' with the ID suffix gives
        /// 'X (Nr/ID)'.
        /// </summary>
        private const string m_strFormatAttribText = "{0} {1}";

        #endregion

        #region "private/protected members"

        /// <summary>
        /// Built lazily by ladeListeArtikelAttributeInfo and keyed by attribute key;
        /// importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen reads the replace and delete
        /// permissions from it. Null means it has not been loaded yet.
        /// </summary>
        private static SortedList<string, AI_ArtikelAttributeImport_AttributInfo> m_slistArtikelAttributeInfo = null;

        /// <summary>
        /// Built lazily by ladeListeCustPropertyDefinitionen and keyed by definition key; null
        /// means not loaded, so every reader calls the loader before indexing it.
        /// </summary>
        private static SortedList<string, AI_CustPropertyDefinitionNet> m_slistCustPropertyDefinitionen = null;

        /// <summary>
        /// Cache of successful lookups: attribute key, then raw input value, then the resolved
        /// value to store. A repeated input value skips the master data search entirely.
        /// </summary>
        private static SortedList<string, SortedList<string, string>> m_slistAttributWerteOK = new SortedList<string, SortedList<string, string>>();

        /// <summary>
        /// Cache of failed lookups: attribute key, then raw input value, then the error code, which
        /// is returned directly when the same bad value occurs again.
        /// </summary>
        private static SortedList<string, SortedList<string, EArtikelAttributeImport_FehlerCode>> m_slistAttributWerteFEHLER = new SortedList<string, SortedList<string, EArtikelAttributeImport_FehlerCode>>();

        /// <summary>
        /// Maximum text length per attribute key, plus the internal key 'ART_TXT2_TEXT', filled on
        /// first request by pruefeWert_getMaxLaenge; a value of 0 means no length was determined.
        /// </summary>
        private static SortedList<string, int> m_slistHISAttributMaxLaege = new SortedList<string, int>();

        #endregion "private/protected members"

        #region "statische Methoden"

        /// <summary>
        /// Drops every static cache, so the next call rebuilds the attribute info and custom
        /// property definitions and repeats lookups and length reads. Without it, results from an
        /// earlier import in the same process are reused even if master data has changed since,
        /// because none of the caches is ever checked against the database.
        /// </summary>
        public static void resetStaticMember()
        {
            m_slistArtikelAttributeInfo = null;
            m_slistCustPropertyDefinitionen = null;

            m_slistAttributWerteOK = new SortedList<string, SortedList<string, string>>();
            m_slistAttributWerteFEHLER = new SortedList<string, SortedList<string, EArtikelAttributeImport_FehlerCode>>();
            m_slistHISAttributMaxLaege = new SortedList<string, int>();
        }

        /// <summary>
        /// Encoding names accepted by getSpaltenZeilenCSVDatei; the empty string selects
        /// Encoding.Default there, as does any name not listed.
        /// </summary>
        public const string m_strZeichensatz_Standard = "";
        public const string m_strZeichensatz_UTF8 = "UTF-8";
        public const string m_strZeichensatz_Windows1252 = "Windows-1252";
        /// <summary>
        /// Choice list for the encoding: the key is the value to pass on to the import settings,
        /// the value is the text to display.
        /// </summary>
        public static SortedList<string, string> getListeZeichensatz()
        {
            return new SortedList<string, string>
            {
                { m_strZeichensatz_Standard, "Standard"},
                { m_strZeichensatz_UTF8, m_strZeichensatz_UTF8 },
                { m_strZeichensatz_Windows1252, "Windows-1252 (ANSI)"}
            };
        }

        /// <summary>
        /// Returns the display label for an attribute key, built from the label properties of the
        /// matching classes plus a variant suffix. Unknown keys give an empty string, which
        /// schreibeFehlerprotokollCSV treats as the cue to print the raw key instead.
        /// </summary>
        public static string getAttributInfotext(string strHISAttribut)
        {
            string strAttribut = "";
            switch (strHISAttribut)
            {
                case s_strHISArtikelNr:
                    strAttribut = "HIS-ArtikelNr";
                    break;
                case s_strHISIArtNr:
                    strAttribut = "HIS-IdentNr/IArtNr";
                    break;
                case s_strHISArtikelID:
                    strAttribut = "ArtikelID";
                    break;
                case s_strHISFormID:
                    // E.g. HISFORM_ID gives AI_Form.AttribText followed by ' (Nr/ID)'; the ID,
                    // text and manufacturer-text variants of one attribute share the same base
                    // label.
                    strAttribut = string.Format(m_strFormatAttribText, AI_Form.AttribText, m_strAttribTextID);
                    break;
                case s_strHISFormText:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Form.AttribText, m_strAttribTextText);
                    break;
                case s_strHISFormTextHersteller:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Form.AttribText, m_strAttribTextTextHersteller);
                    break;
                case s_strHISWeiteID:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Weite.AttribText, m_strAttribTextID);
                    break;
                case s_strHISWeiteText:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Weite.AttribText, m_strAttribTextText);
                    break;
                case s_strHISWeiteTextHersteller:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Weite.AttribText, m_strAttribTextTextHersteller);
                    break;
                case s_strHISHerstellerID:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Lieferant.AttribTextHersteller, m_strAttribTextID);
                    break;
                case s_strHISHerstellerText:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Lieferant.AttribTextHersteller, m_strAttribTextText);
                    break;
                case s_strHISLieferantID:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Lieferant.AttribTextLieferant, m_strAttribTextID);
                    break;
                case s_strHISLieferantText:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Lieferant.AttribTextLieferant, m_strAttribTextText);
                    break;
                case s_strHISMarkeID:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Lieferant.AttribTextMarke, m_strAttribTextID);
                    break;
                case s_strHISMarkeText:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Lieferant.AttribTextMarke, m_strAttribTextText);
                    break;
                case s_strHISFabrikartikelNr:
                    strAttribut = AI_Artikel.AttribTextFabArtNr;
                    break;
                case s_strHISBezeichnung:
                    strAttribut = AI_Artikel.AttribTextFabArtBez;
                    break;
                case s_strHISZusatztext:
                    strAttribut = AI_Artikel.AttribTextZusatz;
                    break;
                case s_strHISSignal1ID:
                    // The four signal keys are shifted against the AI_Artikel labels: HISSIGNAL1
                    // uses the KennNr label, HISSIGNAL2 the Signal1 label, HISSIGNAL3 Signal2 and
                    // HISSIGNAL4 Signal3; importArtikelAttribute_setzeWert writes them to the
                    // fields in the same shifted way.
                    strAttribut = string.Format(m_strFormatAttribText, AI_Artikel.AttribTextKennNr, m_strAttribTextID);
                    break;
                case s_strHISSignal1Text:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Artikel.AttribTextKennNr, m_strAttribTextText);
                    break;
                case s_strHISSignal2ID:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Artikel.AttribTextSignal1, m_strAttribTextID);
                    break;
                case s_strHISSignal2Text:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Artikel.AttribTextSignal1, m_strAttribTextText);
                    break;
                case s_strHISSignal3ID:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Artikel.AttribTextSignal2, m_strAttribTextID);
                    break;
                case s_strHISSignal3Text:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Artikel.AttribTextSignal2, m_strAttribTextText);
                    break;
                case s_strHISSignal4ID:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Artikel.AttribTextSignal3, m_strAttribTextID);
                    break;
                case s_strHISSignal4Text:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Artikel.AttribTextSignal3, m_strAttribTextText);
                    break;
                case s_strHISFarbeID:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Farbe.AttribText, m_strAttribTextID);
                    break;
                case s_strHISFarbeText:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Farbe.AttribText, m_strAttribTextText);
                    break;
                case s_strHISFarbeTextHersteller:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Farbe.AttribText, m_strAttribTextTextHersteller);
                    break;
                case s_strHISSaisonID:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Saison.AttribText, m_strAttribTextID);
                    break;
                case s_strHISSaisonText:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Saison.AttribText, m_strAttribTextText);
                    break;
                case s_strHISWarengruppeID:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Warengruppe.AttribText, m_strAttribTextID);
                    break;
                case s_strHISWarengruppeText:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Warengruppe.AttribText, m_strAttribTextText);
                    break;
                case s_strHISKatalognummer:
                    strAttribut = AI_Artikel.AttribTextKatNr;
                    break;
                case s_strHISMaterialID:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Material.AttribText, m_strAttribTextID);
                    break;
                case s_strHISMaterialText:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Material.AttribText, m_strAttribTextText);
                    break;
                case s_strHISMaterialTextHersteller:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Material.AttribText, m_strAttribTextTextHersteller);
                    break;
                case s_strHISZielgruppeID:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Zielgrp.AttribText, m_strAttribTextID);
                    break;
                case s_strHISZielgruppeText:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Zielgrp.AttribText, m_strAttribTextText);
                    break;
                case s_strHISModellfamilie:
                    strAttribut = AI_Artikel.AttribTextGrundart;
                    break;
                case s_strHISLagerort:
                    strAttribut = AI_Artikel.AttribTextLagerort;
                    break;
                case s_strHISArtikelartID:
                    strAttribut = string.Format(m_strFormatAttribText, AI_ArtikelArt.AttribText, m_strAttribTextID);
                    break;
                case s_strHISArtikelartText:
                    strAttribut = string.Format(m_strFormatAttribText, AI_ArtikelArt.AttribText, m_strAttribTextText);
                    break;
                case s_strHISPreisklasseID:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Preisklasse.AttribText, m_strAttribTextID);
                    break;
                case s_strHISPreisklasseText:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Preisklasse.AttribText, m_strAttribTextText);
                    break;
                case s_strHISBenutzertext1:
                    strAttribut = AI_Artikel.AttribTextBenutzer1;
                    break;
                case s_strHISBenutzertext2:
                    strAttribut = AI_Artikel.AttribTextBenutzer2;
                    break;
                case s_strHISBenutzertext3:
                    strAttribut = AI_Artikel.AttribTextBenutzer3;
                    break;
                case s_strHISBenutzertext4:
                    strAttribut = AI_Artikel.AttribTextBenutzer4;
                    break;
                case s_strHISBenutzertext5:
                    strAttribut = AI_Artikel.AttribTextBenutzer5;
                    break;
                case s_strHISBenutzertext6:
                    strAttribut = AI_Artikel.AttribTextBenutzer6;
                    break;
                case s_strHISBenutzertext7:
                    strAttribut = AI_Artikel.AttribTextBenutzer7;
                    break;
                case s_strHISBenutzertext8:
                    strAttribut = AI_Artikel.AttribTextBenutzer8;
                    break;
                case s_strHISBenutzertext9:
                    strAttribut = AI_Artikel.AttribTextBenutzer9;
                    break;
                case s_strHISBenutzertext10:
                    strAttribut = AI_Artikel.AttribTextBenutzer10;
                    break;
                case s_strHISBenutzertext11:
                    strAttribut = AI_Artikel.AttribTextBenutzer11;
                    break;
                case s_strHISBenutzertext12:
                    strAttribut = AI_Artikel.AttribTextBenutzer12;
                    break;
                case s_strHISBenutzertext13:
                    strAttribut = AI_Artikel.AttribTextBenutzer13;
                    break;
                case s_strHISBenutzertext14:
                    strAttribut = AI_Artikel.AttribTextBenutzer14;
                    break;
                case s_strHISBenutzertext15:
                    strAttribut = AI_Artikel.AttribTextBenutzer15;
                    break;
                case s_strHISHerkunftID:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Herkunft.AttribText, m_strAttribTextID);
                    break;
                case s_strHISHerkunftText:
                    strAttribut = string.Format(m_strFormatAttribText, AI_Herkunft.AttribText, m_strAttribTextText);
                    break;
                case s_strHISZolltarif:
                    strAttribut = AI_Artikel.AttribTextZolltarif;
                    break;
                case s_strHISNOS:
                    strAttribut = AI_Artikel.AttribTextNOS;
                    break;
                // Custom property keys get the definition's Name plus the suffix of their ID, TEXT
                // or TEXT2 variant; a key whose definition is not in the loaded list yields an
                // empty string.
                default:
                    if (istCustPropAttribut(strHISAttribut))
                    {
                        string strCustPropID = getCustPropID(strHISAttribut);
                        // Loads the definitions on first use, which is why asking for a label can
                        // touch the database.
                        ladeListeCustPropertyDefinitionen(false);
                        if ((strCustPropID != string.Empty) && (m_slistCustPropertyDefinitionen.ContainsKey(strCustPropID)))
                        {
                            if (strHISAttribut == getCustPropAttributID(strCustPropID))
                            {
                                strAttribut = string.Format(m_strFormatAttribText, m_slistCustPropertyDefinitionen[strCustPropID].Name, m_strAttribTextID);
                            }
                            else if (strHISAttribut == getCustPropAttributTEXT(strCustPropID))
                            {
                                strAttribut = string.Format(m_strFormatAttribText, m_slistCustPropertyDefinitionen[strCustPropID].Name, m_strAttribTextText);
                            }
                            else if (strHISAttribut == getCustPropAttributTEXT2(strCustPropID))
                            {
                                strAttribut = string.Format(m_strFormatAttribText, m_slistCustPropertyDefinitionen[strCustPropID].Name, m_strAttribTextText2);
                            }
                            else
                            {
                                // A key that carries the common prefix but none of the three
                                // variant prefixes still gets the bare definition name;
                                // 'HISCUSTPROP_K1' resolves to definition 'K1' through
                                // getCustPropID.
                                strAttribut = m_slistCustPropertyDefinitionen[strCustPropID].Name;
                            }
                        }
                    }
                    break;
            }
            return strAttribut;
        }

        /// <summary>
        /// Decides whether an attribute is offered in the info list. With bNurAktive only
        /// attributes whose Attrib...Aktiv flag is set qualify; for attributes that can be part of
        /// the article number, the ID/Text pair is kept only when its PosInArtNr setting is 0 or
        /// bAuchTeilArtikelNr is true. Custom properties depend on bMitCustProps alone and unknown
        /// keys are never selected.
        /// </summary>
        private static bool getAttribAuswahl(string strHISAttribut, bool bNurAktive, bool bAuchTeilArtikelNr, bool bMitCustProps)
        {
            bool bAuswahl = false;
            switch (strHISAttribut)
            {
                // The article ID key is selected regardless of all three flags.
                case s_strHISArtikelID:
                    bAuswahl = true;
                    break;
                case s_strHISFormID:
                case s_strHISFormText:
                    // Example: with bNurAktive true, AttribAktiv true and PosInArtNrForm 2 the
                    // result is false unless bAuchTeilArtikelNr is set; the manufacturer text of
                    // Form just below ignores PosInArtNr.
                    bAuswahl = ((!bNurAktive) || (AI_Form.AttribAktiv)) && ((AI_Einstellungen.PosInArtNrForm == 0) | bAuchTeilArtikelNr);
                    break;
                case s_strHISFormTextHersteller:
                    bAuswahl = (!bNurAktive) || (AI_Form.AttribAktiv);
                    break;
                case s_strHISWeiteID:
                case s_strHISWeiteText:
                    bAuswahl = ((!bNurAktive) || (AI_Weite.AttribAktiv)) && ((AI_Einstellungen.PosInArtNrWeite == 0) | bAuchTeilArtikelNr);
                    break;
                case s_strHISWeiteTextHersteller:
                    bAuswahl = (!bNurAktive) || (AI_Weite.AttribAktiv);
                    break;
                // Manufacturer and supplier keys are never selected, so they never appear in the
                // info list and therefore count as neither replaceable nor deletable during the
                // import.
                case s_strHISHerstellerID:
                case s_strHISHerstellerText:
                    bAuswahl = false;
                    break;
                case s_strHISLieferantID:
                case s_strHISLieferantText:
                    bAuswahl = false;
                    break;
                case s_strHISMarkeID:
                case s_strHISMarkeText:
                    // Marke depends only on the activity flag of its label class, not on any
                    // article number position.
                    bAuswahl = (!bNurAktive) || (AI_Lieferant.AttribAktivLMarke);
                    break;
                case s_strHISFabrikartikelNr:
                    bAuswahl = (!bNurAktive) || (AI_Artikel.AttribAktivFabArtNr);
                    break;
                case s_strHISBezeichnung:
                    bAuswahl = (!bNurAktive) || (AI_Artikel.AttribAktivFabArtBez);
                    break;
                case s_strHISZusatztext:
                    bAuswahl = (!bNurAktive) || (AI_Artikel.AttribAktivZusatz);
                    break;
                case s_strHISSignal1ID:
                case s_strHISSignal1Text:
                    bAuswahl = (!bNurAktive) || (AI_Artikel.AttribAktivKennNr);
                    break;
                case s_strHISSignal2ID:
                case s_strHISSignal2Text:
                    bAuswahl = (!bNurAktive) || (AI_Artikel.AttribAktivSignal1);
                    break;
                case s_strHISSignal3ID:
                case s_strHISSignal3Text:
                    bAuswahl = (!bNurAktive) || (AI_Artikel.AttribAktivSignal2);
                    break;
                case s_strHISSignal4ID:
                case s_strHISSignal4Text:
                    bAuswahl = (!bNurAktive) || (AI_Artikel.AttribAktivSignal3);
                    break;
                case s_strHISFarbeID:
                case s_strHISFarbeText:
                    bAuswahl = ((!bNurAktive) || (AI_Farbe.AttribAktiv)) && ((AI_Einstellungen.PosInArtNrFarbe == 0) | bAuchTeilArtikelNr);
                    break;
                case s_strHISFarbeTextHersteller:
                    bAuswahl = (!bNurAktive) || (AI_Farbe.AttribAktiv);
                    break;
                case s_strHISSaisonID:
                case s_strHISSaisonText:
                    bAuswahl = ((!bNurAktive) || (AI_Saison.AttribAktiv)) && ((AI_Einstellungen.PosInArtNrSaison == 0) | bAuchTeilArtikelNr);
                    break;
                case s_strHISWarengruppeID:
                case s_strHISWarengruppeText:
                    bAuswahl = ((!bNurAktive) || (AI_Warengruppe.AttribAktiv)) && ((AI_Einstellungen.PosInArtNrWarengruppen == 0) | bAuchTeilArtikelNr);
                    break;
                case s_strHISKatalognummer:
                    bAuswahl = (!bNurAktive) || (AI_Artikel.AttribAktivKatNr);
                    break;
                case s_strHISMaterialID:
                case s_strHISMaterialText:
                    bAuswahl = ((!bNurAktive) || (AI_Material.AttribAktiv)) && ((AI_Einstellungen.PosInArtNrMaterial == 0) | bAuchTeilArtikelNr);
                    break;
                case s_strHISMaterialTextHersteller:
                    bAuswahl = (!bNurAktive) || (AI_Material.AttribAktiv);
                    break;
                case s_strHISZielgruppeID:
                case s_strHISZielgruppeText:
                    // Zielgruppe is filtered by the activity flag only, unlike the other list
                    // attributes above it that also check PosInArtNr.
                    bAuswahl = (!bNurAktive || AI_Zielgrp.AttribAktiv);
                    break;
                case s_strHISModellfamilie:
                    bAuswahl = (!bNurAktive) || (AI_Artikel.AttribAktivGrundart);
                    break;
                case s_strHISLagerort:
                    // Lagerort is offered only while the extended storage location setting is off,
                    // whatever the other flags say.
                    bAuswahl = (((!bNurAktive) || (AI_Artikel.AttribAktivLagerort)) && (!AI_Einstellungen.LagerortErweitert));
                    break;
                case s_strHISArtikelartID:
                case s_strHISArtikelartText:
                    bAuswahl = (!bNurAktive) || (AI_ArtikelArt.AttribAktiv);
                    break;
                case s_strHISPreisklasseID:
                case s_strHISPreisklasseText:
                    bAuswahl = (!bNurAktive) || (AI_Preisklasse.AttribAktiv);
                    break;
                case s_strHISBenutzertext1:
                    bAuswahl = (!bNurAktive || AI_Artikel.AttribAktivBenutzer1);
                    break;
                case s_strHISBenutzertext2:
                    bAuswahl = (!bNurAktive || AI_Artikel.AttribAktivBenutzer2);
                    break;
                case s_strHISBenutzertext3:
                    bAuswahl = (!bNurAktive || AI_Artikel.AttribAktivBenutzer3);
                    break;
                case s_strHISBenutzertext4:
                    bAuswahl = (!bNurAktive || AI_Artikel.AttribAktivBenutzer4);
                    break;
                case s_strHISBenutzertext5:
                    bAuswahl = (!bNurAktive || AI_Artikel.AttribAktivBenutzer5);
                    break;
                case s_strHISBenutzertext6:
                    bAuswahl = (!bNurAktive || AI_Artikel.AttribAktivBenutzer6);
                    break;
                case s_strHISBenutzertext7:
                    bAuswahl = (!bNurAktive || AI_Artikel.AttribAktivBenutzer7);
                    break;
                case s_strHISBenutzertext8:
                    bAuswahl = (!bNurAktive || AI_Artikel.AttribAktivBenutzer8);
                    break;
                case s_strHISBenutzertext9:
                    bAuswahl = (!bNurAktive || AI_Artikel.AttribAktivBenutzer9);
                    break;
                case s_strHISBenutzertext10:
                    bAuswahl = (!bNurAktive || AI_Artikel.AttribAktivBenutzer10);
                    break;
                case s_strHISBenutzertext11:
                    bAuswahl = (!bNurAktive || AI_Artikel.AttribAktivBenutzer11);
                    break;
                case s_strHISBenutzertext12:
                    bAuswahl = (!bNurAktive || AI_Artikel.AttribAktivBenutzer12);
                    break;
                case s_strHISBenutzertext13:
                    bAuswahl = (!bNurAktive || AI_Artikel.AttribAktivBenutzer13);
                    break;
                case s_strHISBenutzertext14:
                    bAuswahl = (!bNurAktive || AI_Artikel.AttribAktivBenutzer14);
                    break;
                case s_strHISBenutzertext15:
                    bAuswahl = (!bNurAktive || AI_Artikel.AttribAktivBenutzer15);
                    break;
                case s_strHISHerkunftID:
                case s_strHISHerkunftText:
                    bAuswahl = (!bNurAktive || AI_Herkunft.AttribAktiv);
                    break;
                case s_strHISZolltarif:
                    bAuswahl = (!bNurAktive || AI_Artikel.AttribAktivZolltarif);
                    break;
                case s_strHISNOS:
                    bAuswahl = (!bNurAktive || AI_Artikel.AttribAktivNOS);
                    break;
                // Other keys count only when they carry the custom property prefix; they are
                // selected according to bMitCustProps alone, regardless of bNurAktive.
                default:
                    if (istCustPropAttribut(strHISAttribut))
                    {
                        bAuswahl = bMitCustProps;
                    }
                    break;
            }
            return bAuswahl;
        }

        /// <summary>
        /// Lists the two ways an article can be identified in the import, keyed by attribute key
        /// with its display label.
        /// </summary>
        public static SortedList<string, string> getListeArtikelIDInfo()
        {
            return new SortedList<string, string>
            {
                { s_strHISArtikelNr, getAttributInfotext(s_strHISArtikelNr) },
                { s_strHISIArtNr, getAttributInfotext(s_strHISIArtNr) }
            };
        }

        /// <summary>
        /// Builds the sorted attribute info list used for selection and for the permission checks:
        /// a fixed list of standard keys plus the key variants of each custom property definition,
        /// filtered through getAttribAuswahl. The result is a SortedList, so entries come out
        /// ordered by key, not in the order they are added below. ArtikelNr and IArtNr are not
        /// included; getListeArtikelIDInfo supplies those.
        /// </summary>
        public static SortedList<string, AI_ArtikelAttributeImport_AttributInfo> getListeArtikelAttributeInfo(bool bNurAktive, bool bAuchTeilArtikelNr, bool bMitCustProps)
        {
            // Candidate keys in a fixed order; the filter further down decides which of them
            // survive.
            List<string> arrHISAttribute = new List<string>();

            arrHISAttribute.Add(s_strHISArtikelID);
            arrHISAttribute.Add(s_strHISFormID);
            arrHISAttribute.Add(s_strHISFormText);
            arrHISAttribute.Add(s_strHISFormTextHersteller);
            arrHISAttribute.Add(s_strHISWeiteID);
            arrHISAttribute.Add(s_strHISWeiteText);
            arrHISAttribute.Add(s_strHISWeiteTextHersteller);
            arrHISAttribute.Add(s_strHISHerstellerID);
            arrHISAttribute.Add(s_strHISHerstellerText);
            arrHISAttribute.Add(s_strHISLieferantID);
            arrHISAttribute.Add(s_strHISLieferantText);
            arrHISAttribute.Add(s_strHISMarkeID);
            arrHISAttribute.Add(s_strHISMarkeText);
            arrHISAttribute.Add(s_strHISFabrikartikelNr);
            arrHISAttribute.Add(s_strHISBezeichnung);
            arrHISAttribute.Add(s_strHISZusatztext);
            arrHISAttribute.Add(s_strHISSignal1ID);
            arrHISAttribute.Add(s_strHISSignal1Text);
            arrHISAttribute.Add(s_strHISSignal2ID);
            arrHISAttribute.Add(s_strHISSignal2Text);
            arrHISAttribute.Add(s_strHISSignal3ID);
            arrHISAttribute.Add(s_strHISSignal3Text);
            arrHISAttribute.Add(s_strHISSignal4ID);
            arrHISAttribute.Add(s_strHISSignal4Text);
            arrHISAttribute.Add(s_strHISFarbeID);
            arrHISAttribute.Add(s_strHISFarbeText);
            arrHISAttribute.Add(s_strHISFarbeTextHersteller);
            arrHISAttribute.Add(s_strHISSaisonID);
            arrHISAttribute.Add(s_strHISSaisonText);
            arrHISAttribute.Add(s_strHISWarengruppeID);
            arrHISAttribute.Add(s_strHISWarengruppeText);
            arrHISAttribute.Add(s_strHISKatalognummer);
            arrHISAttribute.Add(s_strHISMaterialID);
            arrHISAttribute.Add(s_strHISMaterialText);
            arrHISAttribute.Add(s_strHISMaterialTextHersteller);
            arrHISAttribute.Add(s_strHISZielgruppeID);
            arrHISAttribute.Add(s_strHISZielgruppeText);
            arrHISAttribute.Add(s_strHISModellfamilie);
            arrHISAttribute.Add(s_strHISLagerort);
            arrHISAttribute.Add(s_strHISArtikelartID);
            arrHISAttribute.Add(s_strHISArtikelartText);
            arrHISAttribute.Add(s_strHISPreisklasseID);
            arrHISAttribute.Add(s_strHISPreisklasseText);
            arrHISAttribute.Add(s_strHISBenutzertext1);
            arrHISAttribute.Add(s_strHISBenutzertext2);
            arrHISAttribute.Add(s_strHISBenutzertext3);
            arrHISAttribute.Add(s_strHISBenutzertext4);
            arrHISAttribute.Add(s_strHISBenutzertext5);
            arrHISAttribute.Add(s_strHISBenutzertext6);
            arrHISAttribute.Add(s_strHISBenutzertext7);
            arrHISAttribute.Add(s_strHISBenutzertext8);
            arrHISAttribute.Add(s_strHISBenutzertext9);
            arrHISAttribute.Add(s_strHISBenutzertext10);
            arrHISAttribute.Add(s_strHISBenutzertext11);
            arrHISAttribute.Add(s_strHISBenutzertext12);
            arrHISAttribute.Add(s_strHISBenutzertext13);
            arrHISAttribute.Add(s_strHISBenutzertext14);
            arrHISAttribute.Add(s_strHISBenutzertext15);
            arrHISAttribute.Add(s_strHISHerkunftID);
            arrHISAttribute.Add(s_strHISHerkunftText);
            arrHISAttribute.Add(s_strHISZolltarif);
            arrHISAttribute.Add(s_strHISNOS);

            // Custom properties contribute the ID key only for definitions with a value list
            // (MitListe), the TEXT key always, and the TEXT2 key only for list definitions with
            // ShowVal2; a free-text definition 'K1' therefore adds just 'HISCUSTPROP_TEXT_K1'.
            if (bMitCustProps)
            {
                ladeListeCustPropertyDefinitionen(false);
                foreach (KeyValuePair<string, AI_CustPropertyDefinitionNet> oPair in m_slistCustPropertyDefinitionen)
                {
                    if (oPair.Value.MitListe)
                    {
                        arrHISAttribute.Add(getCustPropAttributID(oPair.Key));
                    }
                    arrHISAttribute.Add(getCustPropAttributTEXT(oPair.Key));
                    if (oPair.Value.MitListe && oPair.Value.ShowVal2)
                    {
                        arrHISAttribute.Add(getCustPropAttributTEXT2(oPair.Key));
                    }
                }
            }

            // Keys are distinct, since the standard constants differ and each custom property key
            // combines a unique definition key with one of three different prefixes, so Add below
            // does not meet a duplicate.
            SortedList<string, AI_ArtikelAttributeImport_AttributInfo> slistAttributInfo = new SortedList<string, AI_ArtikelAttributeImport_AttributInfo>();
            foreach (string strHISAttribut in arrHISAttribute)
            {
                // Each surviving key gets its label and its replace, delete and custom property
                // flags computed once here and stored in the info object.
                if (getAttribAuswahl(strHISAttribut, bNurAktive, bAuchTeilArtikelNr, bMitCustProps))
                {
                    slistAttributInfo.Add(strHISAttribut, new AI_ArtikelAttributeImport_AttributInfo(strHISAttribut, getAttributInfotext(strHISAttribut), istErsetzbarAttribut(strHISAttribut), istLoeschbarAttribut(strHISAttribut), istCustPropAttribut(strHISAttribut)));
                }
            }

            return slistAttributInfo;
        }

        /// <summary>
        /// Reads the CSV into a column-major table: the outer key is the 1-based column number, the
        /// inner key the 1-based row number, the value the field text. The first row fixes the
        /// column count; later rows with a different field count are not stored but recorded in
        /// slistZeileFehlerCode, as are rows the parser rejects. iZeileMax ends as the number of
        /// the last row that was stored. A blank path or a file that does not exist returns an
        /// empty table and leaves both ref arguments as they were.
        /// </summary>
        public static SortedList<int, SortedList<int, string>> getSpaltenZeilenCSVDatei(string strCSVDatei, string strZeichensatz, ref SortedList<int, EArtikelAttributeImport_FehlerCode> slistZeileFehlerCode, ref int iZeileMax)
        {
            SortedList<int, SortedList<int, string>> slistSpalteZeile = new SortedList<int, SortedList<int, string>>();
            int iZeile = 0;
            int iSpaltenanzahl = 0;
            if (strCSVDatei.Trim() != string.Empty)
            {
                if (System.IO.File.Exists(strCSVDatei))
                {
                    Encoding oEncoding;
                    // Maps the setting value to an encoding: UTF-8, code page 1252, or the
                    // platform default for the empty string and any unrecognised name.
                    switch (strZeichensatz)
                    {
                        case m_strZeichensatz_UTF8:
                            oEncoding = Encoding.UTF8;
                            break;
                        case m_strZeichensatz_Windows1252:
                            oEncoding = Encoding.GetEncoding(1252);
                            break;
                        default:
                            oEncoding = Encoding.Default;
                            break;
                    }
                    using (TextFieldParser oTextFieldParser = new TextFieldParser(strCSVDatei, oEncoding))
                    {
                        // Quoted fields may contain the semicolon delimiter; the parser strips the
                        // surrounding quotes from them.
                        oTextFieldParser.HasFieldsEnclosedInQuotes = true;
                        oTextFieldParser.SetDelimiters(new string[] { ";" });
                        string[] arrWerte = null;
                        while (!oTextFieldParser.EndOfData)
                        {
                            // iZeile counts every record read, including rejected ones, so the row
                            // numbers in errors and in the table follow the record position in the
                            // file.
                            iZeile++;
                            
                            try
                            {
                                arrWerte = oTextFieldParser.ReadFields();
                                if (arrWerte != null)
                                {
                                    // The first record is taken as the header and one empty column
                                    // list is created per header field. If the header itself fails
                                    // to parse, no columns exist and every later row mismatches
                                    // the column count of 0.
                                    if (iZeile == 1)
                                    {
                                        iSpaltenanzahl = arrWerte.Length;

                                        for (int iSpalte = 1; iSpalte <= iSpaltenanzahl; iSpalte++)
                                        {
                                            slistSpalteZeile.Add(iSpalte, new SortedList<int, string>());
                                        }
                                    }
                                    // Example: with a 5-field header, a row of 4 fields is marked
                                    // ZeileAnzahlSpaltenUngleichKopfzeile and not stored, while a
                                    // row of 5 fields is stored in columns 1 to 5 and moves
                                    // iZeileMax to its row number.
                                    if (arrWerte.Length == iSpaltenanzahl)
                                    {
                                        iZeileMax = iZeile;
                                        for (int iSpalte = 1; iSpalte <= iSpaltenanzahl; iSpalte++)
                                        {
                                            slistSpalteZeile[iSpalte].Add(iZeile, arrWerte[iSpalte - 1]);
                                        }
                                    }
                                    else
                                    {
                                        slistZeileFehlerCode.Add(iZeile, EArtikelAttributeImport_FehlerCode.ZeileAnzahlSpaltenUngleichKopfzeile);
                                    }
                                }
                            }
                            catch 
                            {
                                // Any exception while reading a record, such as a malformed quoted
                                // field, marks that row as invalid CSV and the loop goes on with
                                // the next record.
                                slistZeileFehlerCode.Add(iZeile, EArtikelAttributeImport_FehlerCode.ZeileCSVFormatUngueltig);
                            }
                        }
                        oTextFieldParser.Close();
                    }
                }
            }
            return slistSpalteZeile;
        }

        /// <summary>
        /// Every attribute except the article ID can be replaced; the ID itself only selects the
        /// article.
        /// </summary>
        public static bool istErsetzbarAttribut(string strHISAttribut)
        {
            return (strHISAttribut != s_strHISArtikelID);
        }

        /// <summary>
        /// Fixed table of whether an existing value may be cleared by an empty import value. It is
        /// false for ArtikelID, NOS and the ID/Text keys of Form, Weite, Hersteller, Farbe, Saison,
        /// Warengruppe, Material, Zielgruppe, Artikelart and Preisklasse. The manufacturer texts,
        /// Lieferant, Marke, the signals, Fabrikartikelnummer, Bezeichnung, Zusatztext,
        /// Katalognummer, Modellfamilie, Lagerort, the user texts, Herkunft and Zolltarif are
        /// deletable.
        /// </summary>
        public static bool istLoeschbarAttribut(string strHISAttribut)
        {
            bool bLoeschbar = false;
            switch (strHISAttribut)
            {
                case s_strHISArtikelID:
                    bLoeschbar = false;
                    break;
                case s_strHISFormID:
                case s_strHISFormText:
                    bLoeschbar = false;
                    break;
                case s_strHISFormTextHersteller:
                    bLoeschbar = true;
                    break;
                case s_strHISWeiteID:
                case s_strHISWeiteText:
                    bLoeschbar = false;
                    break;
                case s_strHISWeiteTextHersteller:
                    bLoeschbar = true;
                    break;
                case s_strHISHerstellerID:
                case s_strHISHerstellerText:
                    bLoeschbar = false;
                    break;
                case s_strHISLieferantID:
                case s_strHISLieferantText:
                    bLoeschbar = true;
                    break;
                case s_strHISMarkeID:
                case s_strHISMarkeText:
                    bLoeschbar = true;
                    break;
                case s_strHISFabrikartikelNr:
                    bLoeschbar = true;
                    break;
                case s_strHISBezeichnung:
                    bLoeschbar = true;
                    break;
                case s_strHISZusatztext:
                    bLoeschbar = true;
                    break;
                case s_strHISSignal1ID:
                case s_strHISSignal1Text:
                case s_strHISSignal2ID:
                case s_strHISSignal2Text:
                case s_strHISSignal3ID:
                case s_strHISSignal3Text:
                case s_strHISSignal4ID:
                case s_strHISSignal4Text:
                    bLoeschbar = true;
                    break;
                case s_strHISFarbeID:
                case s_strHISFarbeText:
                    bLoeschbar = false;
                    break;
                case s_strHISFarbeTextHersteller:
                    bLoeschbar = true;
                    break;
                case s_strHISSaisonID:
                case s_strHISSaisonText:
                    bLoeschbar = false;
                    break;
                case s_strHISWarengruppeID:
                case s_strHISWarengruppeText:
                    bLoeschbar = false;
                    break;
                case s_strHISKatalognummer:
                    bLoeschbar = true;
                    break;
                case s_strHISMaterialID:
                case s_strHISMaterialText:
                    bLoeschbar = false;
                    break;
                case s_strHISMaterialTextHersteller:
                    bLoeschbar = true;
                    break;
                case s_strHISZielgruppeID:
                case s_strHISZielgruppeText:
                    bLoeschbar = false;
                    break;
                case s_strHISModellfamilie:
                    bLoeschbar = true;
                    break;
                case s_strHISLagerort:
                    bLoeschbar = true;
                    break;
                case s_strHISArtikelartID:
                case s_strHISArtikelartText:
                    bLoeschbar = false;
                    break;
                case s_strHISPreisklasseID:
                case s_strHISPreisklasseText:
                    bLoeschbar = false;
                    break;
                case s_strHISBenutzertext1:
                case s_strHISBenutzertext2:
                case s_strHISBenutzertext3:
                case s_strHISBenutzertext4:
                case s_strHISBenutzertext5:
                case s_strHISBenutzertext6:
                case s_strHISBenutzertext7:
                case s_strHISBenutzertext8:
                case s_strHISBenutzertext9:
                case s_strHISBenutzertext10:
                case s_strHISBenutzertext11:
                case s_strHISBenutzertext12:
                case s_strHISBenutzertext13:
                case s_strHISBenutzertext14:
                case s_strHISBenutzertext15:
                case s_strHISHerkunftID:
                case s_strHISHerkunftText:
                    bLoeschbar = true;
                    break;
                case s_strHISZolltarif:
                    bLoeschbar = true;
                    break;
                case s_strHISNOS:
                    bLoeschbar = false;
                    break;
                // Custom properties are deletable unless their definition is mandatory
                // (IstPflicht); an unknown definition or any other unknown key is not deletable.
                default:
                    if (istCustPropAttribut(strHISAttribut))
                    {
                        string strCustPropID = getCustPropID(strHISAttribut);
                        if (strCustPropID != string.Empty)
                        {
                            ladeListeCustPropertyDefinitionen(false);
                            if (m_slistCustPropertyDefinitionen.ContainsKey(strCustPropID))
                            {
                                bLoeschbar = !m_slistCustPropertyDefinitionen[strCustPropID].IstPflicht;
                            }
                        }
                    }
                    break;
            }
            return bLoeschbar;
        }

        /// <summary>
        /// Only the common prefix is tested, so the ID, TEXT and TEXT2 variants, and any other key
        /// with this prefix, all count as custom properties.
        /// </summary>
        public static bool istCustPropAttribut(string strHISAttribut)
        {
            return strHISAttribut.StartsWith(s_strHISCustPropPrefix);
        }

        /// <summary>
        /// Returns the definition key embedded in a custom property attribute key, or an empty
        /// string for keys without the prefix.
        /// </summary>
        public static string getCustPropID(string strHISAttribut)
        {
            if (istCustPropAttribut(strHISAttribut))
            {
                // Takes everything after the last underscore: 'HISCUSTPROP_TEXT2_K1' gives 'K1',
                // while 'HISCUSTPROP_ID_' gives an empty string, which the callers treat as no
                // definition.
                return strHISAttribut.Substring(strHISAttribut.LastIndexOf("_") + 1);
            }
            return "";
        }

        /// <summary>
        /// Builds the key under which the ID variant of a definition appears; getCustPropID
        /// reverses this.
        /// </summary>
        public static string getCustPropAttributID(string strCustPropID)
        {
            return s_strHISCustPropPrefixID + strCustPropID;
        }

        public static string getCustPropAttributTEXT(string strCustPropID)
        {
            return s_strHISCustPropPrefixTEXT + strCustPropID;
        }

        public static string getCustPropAttributTEXT2(string strCustPropID)
        {
            return s_strHISCustPropPrefixTEXT2 + strCustPropID;
        }

        /// <summary>
        /// Imports from a CSV file: reads the settings from strIniDatei, parses the file with the
        /// configured encoding, maps settings attributes to columns by header name or by number,
        /// and collects one AI_ArtikelAttributeImport_Artikel per data row that has at least one
        /// mapped value. Row-level problems go to slistZeileWertFehler; the articles themselves are
        /// processed by the private overload.
        /// </summary>
        public static void importArtikelAttribute(string strCSVDatei, string strIniDatei, bool bNurPruefen, ref SortedList<int, List<AI_ArtikelAttributeImport_Fehler>> slistZeileWertFehler)
        {
            List<AI_ArtikelAttributeImport_Artikel> listArtikel = new List<AI_ArtikelAttributeImport_Artikel>();
            SortedList<int, EArtikelAttributeImport_FehlerCode> slistZeileFehlerCode = new SortedList<int, EArtikelAttributeImport_FehlerCode>();
            int iZeileMax = 0;
            SortedList<string, int> slistSpaltenmappingName = null;
            // Settings are read fresh from the ini file on every call; they supply the encoding,
            // the mapping mode, the ID column and the attribute list.
            AI_ArtikelAttributeImport_Settings oSettings = new AI_ArtikelAttributeImport_Settings(strIniDatei);
            // A null list is replaced, so callers may pass null and still receive the errors
            // through the ref parameter.
            if (slistZeileWertFehler == null)
            {
                slistZeileWertFehler = new SortedList<int, List<AI_ArtikelAttributeImport_Fehler>>();
            }
            // Parse errors per row land in slistZeileFehlerCode, and iZeileMax bounds the row loop
            // further down.
            SortedList<int, SortedList<int, string>> slistSpalteZeile = getSpaltenZeilenCSVDatei(strCSVDatei, oSettings.Zeichensatz, ref slistZeileFehlerCode, ref iZeileMax);
            // In header-name mode row 1 of each column is its name. Columns are visited in
            // ascending order and later duplicates are skipped, so on duplicate names the
            // lowest-numbered column wins.
            if (oSettings.SpaltenmappingModus == AI_ArtikelAttributeImport_Settings.ESpaltenmappingModus.SPALTENNAME)
            {
                slistSpaltenmappingName = new SortedList<string, int>();
                foreach (var oPairSpalteZeile in slistSpalteZeile)
                {
                    if (oPairSpalteZeile.Value.ContainsKey(1))
                    {
                        if (!slistSpaltenmappingName.ContainsKey(oPairSpalteZeile.Value[1]))
                        {
                            slistSpaltenmappingName.Add(oPairSpalteZeile.Value[1], oPairSpalteZeile.Key);
                        }
                    }
                }
            }
            // Column 0 is used when the ID column cannot be found; no column has number 0, so
            // every data row then gets ArtikelIDUngueltig.
            int iSpalteArtikelID = 0;
            if (oSettings.SpaltenmappingModus == AI_ArtikelAttributeImport_Settings.ESpaltenmappingModus.SPALTENNAME)
            {
                string strSpalteNameArtikelID = oSettings.getSpalteNameArtikelID();
                if (slistSpaltenmappingName.ContainsKey(strSpalteNameArtikelID))
                {
                    iSpalteArtikelID = slistSpaltenmappingName[strSpalteNameArtikelID];
                }
            }
            else
            {
                iSpalteArtikelID = oSettings.getSpalteNrArtikelID();
            }
            // Data rows start at 2, after the header, and end at the last row that was stored.
            for (int iZeile = 2; iZeile <= iZeileMax; iZeile++)
            {
                // Rows rejected while parsing are reported with their parse error code and without
                // article ID, attribute or value.
                if (slistZeileFehlerCode.ContainsKey(iZeile))
                {
                    importArtikelAttribute_setzeFehler(iZeile, "", "", "", slistZeileFehlerCode[iZeile], ref slistZeileWertFehler);
                    continue;
                }
                // A row with no value in the ID column is reported as an invalid article ID and
                // yields no article.
                if (!slistSpalteZeile.ContainsKey(iSpalteArtikelID) || !slistSpalteZeile[iSpalteArtikelID].ContainsKey(iZeile))
                {
                    importArtikelAttribute_setzeFehler(iZeile, "", "", "", EArtikelAttributeImport_FehlerCode.ArtikelIDUngueltig, ref slistZeileWertFehler);
                    continue;
                }

                // The article records its row number and the raw ID text; the ID is resolved to a
                // record only later in the private overload.
                AI_ArtikelAttributeImport_Artikel oArtikel = new AI_ArtikelAttributeImport_Artikel(iZeile, slistSpalteZeile[iSpalteArtikelID][iZeile]);
                foreach (AI_ArtikelAttributeImport_Attribut oAttribut in oSettings.Attribute)
                {
                    // Settings attributes without a key, and the ID attribute itself, carry no
                    // value to import.
                    if ((oAttribut.HISAttribut != string.Empty) && (oAttribut.HISAttribut != s_strHISArtikelID))
                    {
                        int iSpalte = 0;
                        // iSpalte stays 0 when the header name is not found, and column 0 never
                        // exists, so such an attribute is silently skipped for the row.
                        if (oSettings.SpaltenmappingModus == AI_ArtikelAttributeImport_Settings.ESpaltenmappingModus.SPALTENNAME)
                        {
                            if (slistSpaltenmappingName.ContainsKey(oAttribut.SpalteName))
                            {
                                iSpalte = slistSpaltenmappingName[oAttribut.SpalteName];
                            }
                        }
                        else
                        {
                            iSpalte = oAttribut.SpalteNr;
                        }
                        if (slistSpalteZeile.ContainsKey(iSpalte))
                        {
                            if (slistSpalteZeile[iSpalte].ContainsKey(iZeile))
                            {
                                // Each value gets a new attribute object that pairs the field text
                                // with its settings entry.
                                oArtikel.Attribute.Add(new AI_ArtikelAttributeImport_Attribut(slistSpalteZeile[iSpalte][iZeile], oAttribut));
                            }
                        }
                    }
                }
                // Rows in which no configured column produced a value are dropped without an
                // error.
                if (oArtikel.Attribute.Count > 0)
                {
                    listArtikel.Add(oArtikel);
                }
            }
            // The settings name the key the ID column holds, which decides how the core resolves
            // each article.
            if (listArtikel.Count > 0)
            {
                importArtikelAttribute(oSettings.HISAttribut_ArtikelID, listArtikel, bNurPruefen, ref slistZeileWertFehler);
            }
        }

        /// <summary>
        /// Imports a prepared article list: each attribute is re-bound to the settings entry with
        /// the same SpalteName, and in column-number mode also the same SpalteNr, keeping its Wert,
        /// so its settings come from the ini file rather than from the caller. Attributes without a
        /// matching entry are left as the caller built them.
        /// </summary>
        public static void importArtikelAttribute(List<AI_ArtikelAttributeImport_Artikel> listArtikel, string strIniDatei, bool bNurPruefen, ref SortedList<int, List<AI_ArtikelAttributeImport_Fehler>> slistZeileWertFehler)
        {
            if (slistZeileWertFehler == null)
            {
                slistZeileWertFehler = new SortedList<int, List<AI_ArtikelAttributeImport_Fehler>>();
            }

            AI_ArtikelAttributeImport_Settings oSettings = new AI_ArtikelAttributeImport_Settings(strIniDatei);
            foreach (AI_ArtikelAttributeImport_Artikel oArtikel in listArtikel)
            {
                for (int i = 0; i < oArtikel.Attribute.Count; i++)
                {
                    foreach (AI_ArtikelAttributeImport_Attribut oAttributSettings in oSettings.Attribute)
                    {
                        if (oArtikel.Attribute[i].SpalteName == oAttributSettings.SpalteName)
                        {
                            if ((oSettings.SpaltenmappingModus == AI_ArtikelAttributeImport_Settings.ESpaltenmappingModus.SPALTENNAME) || (oArtikel.Attribute[i].SpalteNr == oAttributSettings.SpalteNr))
                            {
                                oArtikel.Attribute[i] = new AI_ArtikelAttributeImport_Attribut(oArtikel.Attribute[i].Wert, oAttributSettings);
                                // The first matching settings entry wins; later entries with the
                                // same column are not considered.
                                break;
                            }
                        }
                    }
                }
            }
            
            if (listArtikel.Count > 0)
            {
                importArtikelAttribute(oSettings.HISAttribut_ArtikelID, listArtikel, bNurPruefen, ref slistZeileWertFehler);
            }
        }

        /// <summary>
        /// Core loop: for each article, resolve the ID to an AI_Artikel record, then check each
        /// attribute value and, unless bNurPruefen, apply it. Errors go to slistZeileWertFehler
        /// under the article's row number. One AI_Artikel instance is reused for all loads and
        /// disposed at the end.
        /// </summary>
        private static void importArtikelAttribute(string strHISAttribut_ArtikelID, List<AI_ArtikelAttributeImport_Artikel> listArtikel, bool bNurPruefen, ref SortedList<int, List<AI_ArtikelAttributeImport_Fehler>> slistZeileWertFehler)
        {
            // Loads the custom property definitions up front, since the value checks and the
            // length lookups index them.
            ladeListeCustPropertyDefinitionen(false);
            
            // int.MinValue marks that the numbering mode has not been chosen yet; the first
            // article sets it.
            bool bKopfzeileExists = false;
            int iZeile = int.MinValue;

            if (slistZeileWertFehler == null)
            {
                slistZeileWertFehler = new SortedList<int, List<AI_ArtikelAttributeImport_Fehler>>();
            }
            string strArtikelNr;
            EArtikelAttributeImport_FehlerCode iFehlerCode;
            // Length of an article number with its mask applied, measured on a maximum-length
            // number made of nines; if LenArtikel_Nr is 6 and the mask adds one separator, this is
            // 7.
            int iLenArtikelNrMitVZ = AI_Einstellungen.ArtikelMitMaske(new string('9', AI_Einstellungen.LenArtikel_Nr)).Length;
            // A single record object serves every article in the list; each load replaces what the
            // previous article left in it.
            AI_Artikel oHISArtikel = new AI_Artikel();
            for (int i = 0; i < listArtikel.Count; i++)
            {
                AI_ArtikelAttributeImport_Artikel oArtikel = listArtikel[i];
                // The first article decides the numbering: if it carries a positive row number, as
                // articles from the CSV path do, every article's own Zeile is used; otherwise
                // articles are numbered 1, 2, 3 in list order.
                if (iZeile == int.MinValue)
                {
                    iZeile = 0;
                    bKopfzeileExists = oArtikel.Zeile > 0;
                }
                if (bKopfzeileExists)
                {
                    iZeile = oArtikel.Zeile;
                }
                else
                {
                    iZeile++;
                }

                #region "ARTIKEL suchen"

                // An empty ID, or one longer than the maximum for the ID key, skips the article.
                // That maximum is the masked length for HISARTIKELNR and 6 for HISIARTNR; any
                // other ID key resolves to 0 in pruefeWert_getMaxLaenge, so every non-empty ID
                // fails this check.
                int iArtNr;
                if (oArtikel.ArtikelID == string.Empty)
                {
                    importArtikelAttribute_setzeFehler(iZeile, oArtikel.ArtikelID, strHISAttribut_ArtikelID, oArtikel.ArtikelID, EArtikelAttributeImport_FehlerCode.ArtikelIDUngueltig, ref slistZeileWertFehler);

                    continue;
                }
                else if (oArtikel.ArtikelID.TrimEnd().Length > pruefeWert_getMaxLaenge(strHISAttribut_ArtikelID))
                {
                    iFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextZuLang;
                    importArtikelAttribute_setzeFehler(iZeile, oArtikel.ArtikelID, strHISAttribut_ArtikelID, oArtikel.ArtikelID, iFehlerCode, ref slistZeileWertFehler);

                    continue;
                }
                else if (strHISAttribut_ArtikelID == s_strHISArtikelNr)
                {
                    // An ID exactly as long as a masked number is reduced to its digits; with a
                    // masked length of 7, '12-3456' becomes '123456'. IDs of any other length are
                    // passed unchanged.
                    if (oArtikel.ArtikelID.Trim().Length == iLenArtikelNrMitVZ)
                    {
                        strArtikelNr = "";
                        for (int iZeichen = 0; iZeichen < oArtikel.ArtikelID.Length; iZeichen++)
                        {
                            if ("1234567890".Contains(oArtikel.ArtikelID.Substring(iZeichen, 1)))
                            {
                                strArtikelNr += oArtikel.ArtikelID.Substring(iZeichen, 1);
                            }
                        }
                    }
                    else
                    {
                        strArtikelNr = oArtikel.ArtikelID;
                    }

                    // A failed load is reported as an invalid article ID and the article's
                    // attributes are not processed.
                    if (!oHISArtikel.loadWithArtikel_Nr(strArtikelNr))
                    {
                        importArtikelAttribute_setzeFehler(iZeile, oArtikel.ArtikelID, strHISAttribut_ArtikelID, oArtikel.ArtikelID, EArtikelAttributeImport_FehlerCode.ArtikelIDUngueltig, ref slistZeileWertFehler);

                        continue;
                    }
                }
                else if (!int.TryParse(oArtikel.ArtikelID, out iArtNr) || !oHISArtikel.loadWithIArtNr(iArtNr))
                {
                    // For any other ID key the value must parse as an int and be loadable through
                    // loadWithIArtNr; '00123' parses to 123, while 'A123' fails the parse and is
                    // reported without a lookup.
                    importArtikelAttribute_setzeFehler(iZeile, oArtikel.ArtikelID, strHISAttribut_ArtikelID, oArtikel.ArtikelID, EArtikelAttributeImport_FehlerCode.ArtikelIDUngueltig, ref slistZeileWertFehler);

                    continue;
                }

                #endregion

                bool bNichtSchreiben = true;
                bool bSchreibeArtikel = false;

                // Attributes are handled independently: a failure on one is recorded and the loop
                // continues with the next, so one article can collect several errors.
                for (int i2 = 0; i2 < oArtikel.Attribute.Count; i2++)
                {
                    AI_ArtikelAttributeImport_Attribut oAttribut = oArtikel.Attribute[i2];

                    #region "Wert prüfen"

                    // strArtikelNr is reused as the out value of the check and must start empty,
                    // because an empty input skips the check and then reaches
                    // importArtikelAttribute_setzeWert as an empty value, which the replace and
                    // delete rules treat as a request to clear.
                    strArtikelNr = string.Empty;
                    if (oAttribut.HISAttribut != string.Empty)
                    {
                        // Empty input needs no lookup; whether it clears the field is decided
                        // later by the delete flag and the attribute's delete permission.
                        if (oAttribut.Wert == string.Empty)
                        {
                            iFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                        }
                        else
                        {
                            try
                            {
                                // On OK, strArtikelNr holds the value to store, which can differ
                                // from the input, such as a number found for a text.
                                iFehlerCode = importArtikelAttribute_pruefeWert(ref oAttribut, ref strArtikelNr);
                            }
                            catch (Exception ex)
                            {
                                iFehlerCode = EArtikelAttributeImport_FehlerCode.FehlerBeiPruefungWert;
                                // The exception text becomes the error detail so the log shows
                                // what went wrong inside the check.
                                importArtikelAttribute_setzeFehler(iZeile, oArtikel.ArtikelID, oAttribut.HISAttribut, strArtikelNr, iFehlerCode, ref slistZeileWertFehler, ex.ToString());
                            }
                        }
                        if (iFehlerCode == EArtikelAttributeImport_FehlerCode.OK)
                        {
                            #region "Wert setzen"

                            // In check-only mode nothing is set, so the replace and delete rules,
                            // which need the article's current values, are not evaluated and their
                            // errors cannot appear.
                            if (!bNurPruefen)
                            {
                                try
                                {
                                    // A non-OK code here comes from the replace and delete rules,
                                    // such as AttributNichtErsetzt when the field already holds a
                                    // value and replacing is off.
                                    iFehlerCode = importArtikelAttribute_setzeWert(ref oHISArtikel, ref oAttribut, strArtikelNr, bNichtSchreiben);
                                    if (iFehlerCode == EArtikelAttributeImport_FehlerCode.OK)
                                    {
                                        bSchreibeArtikel = true;
                                    }
                                    else
                                    {
                                        importArtikelAttribute_setzeFehler(iZeile, oArtikel.ArtikelID, oAttribut.HISAttribut, strArtikelNr, iFehlerCode, ref slistZeileWertFehler);
                                    }
                                }
                                catch 
                                {
                                    // Exceptions thrown while setting become
                                    // FehlerBeiSchreibenWert without any detail text.
                                    iFehlerCode = EArtikelAttributeImport_FehlerCode.FehlerBeiSchreibenWert;
                                    importArtikelAttribute_setzeFehler(iZeile, oArtikel.ArtikelID, oAttribut.HISAttribut, strArtikelNr, iFehlerCode, ref slistZeileWertFehler);
                                }
                            }

                            #endregion
                        }
                        else
                        {
                            // Check failures are logged with the raw input value, since no
                            // resolved value exists.
                            importArtikelAttribute_setzeFehler(iZeile, oArtikel.ArtikelID, oAttribut.HISAttribut, oAttribut.Wert, iFehlerCode, ref slistZeileWertFehler);
                        }
                    }

                    #endregion
                }
                if (!bNichtSchreiben && bSchreibeArtikel)
                {
                    oHISArtikel.schreibeArtikel();
                }
            }
            // The shared record object is disposed once, after the last article.
            oHISArtikel.Dispose();
        }

        /// <summary>
        /// Shorthand for the overload below with an empty detail text.
        /// </summary>
        public static void importArtikelAttribute_setzeFehler(int iZeile, string strArtikelID, string strHISAttribut, string strWert, EArtikelAttributeImport_FehlerCode iFehlerCode, ref SortedList<int, List<AI_ArtikelAttributeImport_Fehler>> slistZeileFehler)
        {
            importArtikelAttribute_setzeFehler(iZeile, strArtikelID, strHISAttribut, strWert, iFehlerCode, ref slistZeileFehler, "");
        }

        /// <summary>
        /// Appends an error record to the row's list, creating the list on the row's first error;
        /// the row number is both the key and part of the record, and the list must not be null.
        /// </summary>
        public static void importArtikelAttribute_setzeFehler(int iZeile, string strArtikelID, string strHISAttribut, string strWert, EArtikelAttributeImport_FehlerCode iFehlerCode, ref SortedList<int, List<AI_ArtikelAttributeImport_Fehler>> slistZeileFehler, string strFehlerDetail)
        {
            if (!slistZeileFehler.ContainsKey(iZeile))
            {
                slistZeileFehler.Add(iZeile, new List<AI_ArtikelAttributeImport_Fehler>());
            }
            slistZeileFehler[iZeile].Add(new AI_ArtikelAttributeImport_Fehler(iZeile, strArtikelID, strHISAttribut, strWert, iFehlerCode, strFehlerDetail));
        }

        /// <summary>
        /// Validates one raw value against its attribute and resolves it to the value to store,
        /// returned through strWert. Lookup attributes search master data by number or text and
        /// cache the outcome per raw value; free-text attributes are only checked against their
        /// maximum length and are not cached. Returns OK or an error code.
        /// </summary>
        private static EArtikelAttributeImport_FehlerCode importArtikelAttribute_pruefeWert(ref AI_ArtikelAttributeImport_Attribut oAttribut, ref string strWert)
        {
            // strWert stays null on every failure path except an ambiguous custom property text,
            // which sets it to an empty string.
            strWert = null;
            int iNr;
            List<string> listNummern = new List<string>();
            string strHISAttribut = oAttribut.HISAttribut;
            string strWertOrg = oAttribut.Wert;
            // Cache hits return without touching the database; the caches are keyed by the exact
            // raw input, so ' 5' and '5' are separate entries.
            if (m_slistAttributWerteOK.ContainsKey(strHISAttribut))
            {
                if (m_slistAttributWerteOK[strHISAttribut].ContainsKey(strWertOrg))
                {
                    strWert = m_slistAttributWerteOK[strHISAttribut][strWertOrg];   
                    return EArtikelAttributeImport_FehlerCode.OK;
                }
            }
            if (m_slistAttributWerteFEHLER.ContainsKey(strHISAttribut))
            {
                if (m_slistAttributWerteFEHLER[strHISAttribut].ContainsKey(strWertOrg))
                {
                    return m_slistAttributWerteFEHLER[strHISAttribut][strWertOrg];
                }
            }
            // Starting value; it is returned unchanged for keys no case handles, for custom
            // properties without a known definition, for list properties whose table cannot be
            // opened and for custom property keys that are none of the three variants.
            EArtikelAttributeImport_FehlerCode iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.HISAttributUngueltig;
            switch (strHISAttribut)
            {
                #region "Form/Weite"

                // ID branch pattern shared by the lookup attributes: parse the input, fetch the
                // object, require it to be valid and to have non-blank text, then store its
                // number. A non-numeric input or an invalid object gives AttributIDUngueltig, a
                // blank text AttributIDTextLeer, and each outcome is cached.
                case s_strHISFormID:
                    if (int.TryParse(strWertOrg, out iNr))
                    {
                        // The parsed number is passed plus one, so input '3' fetches object 4, and
                        // the stored value is that object's getNr() rather than the input; Weite,
                        // Farbe and Material do the same, Saison, Artikelart and Preisklasse do
                        // not.
                        using (AI_Form oForm = AI_Form.getObject(iNr + 1))
                        {
                            if (oForm.isValid())
                            {
                                if (oForm.getText().Trim() != string.Empty)
                                {
                                    strWert = oForm.getNr().ToString();
                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                                    pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                                }
                                else
                                {
                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDTextLeer;
                                    pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                                }
                            }
                            else
                            {
                                iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                                pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                            }
                        }
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;
                // Text branch pattern: scan the whole master list for entries whose trimmed text
                // equals the trimmed input, case-sensitively, and collect their distinct numbers.
                // Exactly one number is OK, none is AttributTextUngueltig, more than one is
                // AttributTextMehrfach; two entries sharing one number count once.
                case s_strHISFormText:
                    AI_Form[] arrForms = AI_Form.getObjList();
                    for (int iForm = 0; iForm < arrForms.Length; iForm++)
                    {
                        AI_Form oForm = arrForms[iForm];
                        if (oForm.getText().Trim() == strWertOrg.Trim())
                        {
                            if (!listNummern.Contains(oForm.getNr().ToString()))
                            {
                                listNummern.Add(oForm.getNr().ToString());
                            }
                        }
                    }
                    if (listNummern.Count == 1)
                    {
                        strWert = listNummern[0];
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                        pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                    }
                    else if (listNummern.Count == 0)
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextMehrfach;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;
                // Manufacturer texts are free text: accepted as given when their length without
                // trailing spaces fits the limit, else AttributTextZuLang, and neither outcome is
                // cached. With a limit of 40, 'abc  ' counts as 3 characters.
                case s_strHISFormTextHersteller:
                    if (strWertOrg.TrimEnd().Length <= pruefeWert_getMaxLaenge(strHISAttribut))
                    {
                        strWert = strWertOrg;
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextZuLang;
                    }
                    break;
                case s_strHISWeiteID:
                    if (int.TryParse(strWertOrg, out iNr))
                    {
                        // Same offset as Form: the lookup uses the input plus one.
                        using (AI_Weite oWeite = AI_Weite.getObject(iNr + 1))
                        {
                            if (oWeite.isValid())
                            {
                                if (oWeite.getText().Trim() != string.Empty)
                                {
                                    strWert = oWeite.getNr().ToString();
                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                                    pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                                }
                                else
                                {
                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDTextLeer;
                                    pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                                }
                            }
                            else
                            {
                                iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                                pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                            }
                        }
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;
                case s_strHISWeiteText:
                    AI_Weite[] arrWeiten = AI_Weite.getObjList();
                    for (int iWeite = 0; iWeite < arrWeiten.Length; iWeite++)
                    {
                        AI_Weite oWeite = arrWeiten[iWeite];
                        if (oWeite.getText().Trim() == strWertOrg.Trim())
                        {
                            if (!listNummern.Contains(oWeite.getNr().ToString()))
                            {
                                listNummern.Add(oWeite.getNr().ToString());
                            }
                        }
                    }
                    if (listNummern.Count == 1)
                    {
                        strWert = listNummern[0];
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                        pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                    }
                    else if (listNummern.Count == 0)
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextMehrfach;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;
                case s_strHISWeiteTextHersteller:
                    if (strWertOrg.TrimEnd().Length <= pruefeWert_getMaxLaenge(strHISAttribut))
                    {
                        strWert = strWertOrg;
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextZuLang;
                    }
                    break;

                #endregion
                
                #region "Lieferant/Marke/Hersteller"

                case s_strHISHerstellerID:
                case s_strHISLieferantID:
                case s_strHISMarkeID:
                    // Hersteller, Lieferant and Marke IDs all look up AI_Lieferant by the raw
                    // input string, require a non-blank getName1() and store getNummer().
                    using (AI_Lieferant oLieferant = AI_Lieferant.getObject(strWertOrg))
                    {
                        if (oLieferant.isValid())
                        {
                            if (oLieferant.getName1().Trim() != string.Empty)
                            {
                                strWert = oLieferant.getNummer();
                                iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                                pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                            }
                            else
                            {
                                iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDTextLeer;
                                pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                            }
                        }
                        else
                        {
                            iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                            pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                        }
                    }
                    break;
                // All three text keys search the same AI_Lieferant list by getName1(), so a name
                // resolves to the same number whichever role it fills.
                case s_strHISHerstellerText:
                case s_strHISLieferantText:
                case s_strHISMarkeText:
                    AI_Lieferant[] arrLieferanten = AI_Lieferant.getObjList();
                    for (int iLieferant = 0; iLieferant < arrLieferanten.Length; iLieferant++)
                    {
                        AI_Lieferant oLieferant = arrLieferanten[iLieferant];
                        if (oLieferant.getName1().Trim() == strWertOrg.Trim())
                        {
                            if (!listNummern.Contains(oLieferant.getNummer()))
                            {
                                listNummern.Add(oLieferant.getNummer());
                            }
                        }
                    }
                    if (listNummern.Count == 1)
                    {
                        strWert = listNummern[0];
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                        pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                    }
                    else if (listNummern.Count == 0)
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextMehrfach;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;

                #endregion

                #region "FabrikArtNr/Bezeichnung/Zusatztext"

                // The fabric article number, description and additional text are free text limited
                // by the LIEF_NR, BEZEICH and ZUS_TEXT field lengths of ARTIKEL.
                case s_strHISFabrikartikelNr:
                    if (strWertOrg.TrimEnd().Length <= pruefeWert_getMaxLaenge(strHISAttribut))
                    {
                        strWert = strWertOrg;
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextZuLang;
                    }
                    break;
                case s_strHISBezeichnung:
                    if (strWertOrg.TrimEnd().Length <= pruefeWert_getMaxLaenge(strHISAttribut))
                    {
                        strWert = strWertOrg;
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextZuLang;
                    }
                    break;
                case s_strHISZusatztext:
                    if (strWertOrg.TrimEnd().Length <= pruefeWert_getMaxLaenge(strHISAttribut))
                    {
                        strWert = strWertOrg;
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextZuLang;
                    }
                    break;

                #endregion

                #region "Kenn-/Signalnummer"

                case s_strHISSignal1ID:
                case s_strHISSignal2ID:
                case s_strHISSignal3ID:
                case s_strHISSignal4ID:
                    // All four signal IDs look up the same AI_Signal table by the raw input string
                    // and store getNummer().
                    using (AI_Signal oSignal = AI_Signal.getObject(strWertOrg))
                    {
                        if (oSignal.isValid())
                        {
                            if (oSignal.getText().Trim() != string.Empty)
                            {
                                strWert = oSignal.getNummer();
                                iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                                pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                            }
                            else
                            {
                                iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDTextLeer;
                                pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                            }
                        }
                        else
                        {
                            iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                            pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                        }
                    }
                    break;
                case s_strHISSignal1Text:
                case s_strHISSignal2Text:
                case s_strHISSignal3Text:
                case s_strHISSignal4Text:
                    // All four signal text keys search one AI_Signal list, so the same text
                    // resolves identically for every signal slot.
                    AI_Signal[] arrSignale = AI_Signal.getObjList();
                    for (int iSignal = 0; iSignal < arrSignale.Length; iSignal++)
                    {
                        AI_Signal oSignal = arrSignale[iSignal];
                        if (oSignal.getText().Trim() == strWertOrg.Trim())
                        {
                            if (!listNummern.Contains(oSignal.getNummer()))
                            {
                                listNummern.Add(oSignal.getNummer());
                            }
                        }
                    }
                    if (listNummern.Count == 1)
                    {
                        strWert = listNummern[0];
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                        pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                    }
                    else if (listNummern.Count == 0)
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextMehrfach;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;

                #endregion

                #region "Farbe"

                case s_strHISFarbeID:
                    if (int.TryParse(strWertOrg, out iNr))
                    {
                        // The lookup uses the input plus one, as for Form and Weite.
                        using (AI_Farbe oFarbe = AI_Farbe.getObject(iNr + 1))
                        {
                            if (oFarbe.isValid())
                            {
                                if (oFarbe.getText().Trim() != string.Empty)
                                {
                                    strWert = oFarbe.getNr().ToString();
                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                                    pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                                }
                                else
                                {
                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDTextLeer;
                                    pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                                }
                            }
                            else
                            {
                                iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                                pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                            }
                        }
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;
                case s_strHISFarbeText:
                    AI_Farbe[] arrFarben = AI_Farbe.getObjList();
                    for (int iFarbe = 0; iFarbe < arrFarben.Length; iFarbe++)
                    {
                        AI_Farbe oFarbe = arrFarben[iFarbe];
                        if ((oFarbe.getText().Trim() == strWertOrg.Trim()))
                        {
                            if (!listNummern.Contains(oFarbe.getNr().ToString()))
                            {
                                listNummern.Add(oFarbe.getNr().ToString());
                            }
                        }
                    }
                    if (listNummern.Count == 1)
                    {
                        strWert = listNummern[0];
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                        pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                    }
                    else if (listNummern.Count == 0)
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextMehrfach;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg,iGefundeneAttributFehlerCode);
                    }
                    break;
                case s_strHISFarbeTextHersteller:
                    if (strWertOrg.TrimEnd().Length <= pruefeWert_getMaxLaenge(strHISAttribut))
                    {
                        strWert = strWertOrg;
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextZuLang;
                    }
                    break;
                
                #endregion

                #region "Saisongruppe"

                case s_strHISSaisonID:
                    if (int.TryParse(strWertOrg, out iNr))
                    {
                        // Unlike Form, Weite, Farbe and Material, the parsed number is passed
                        // unchanged.
                        using (AI_Saison oSaison = AI_Saison.getObject(iNr))
                        {
                            if (oSaison.isValid())
                            {
                                if (oSaison.getText().Trim() != string.Empty)
                                {
                                    strWert = oSaison.getNr().ToString();
                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                                    pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                                }
                                else
                                {
                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDTextLeer;
                                    pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                                }
                            }
                            else
                            {
                                iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                                pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                            }
                        }
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;
                case s_strHISSaisonText:
                    AI_Saison[] arrSaisons = AI_Saison.getObjList();
                    for (int iSaison = 0; iSaison < arrSaisons.Length; iSaison++)
                    {
                        AI_Saison oSaison = arrSaisons[iSaison];
                        if (oSaison.getText().Trim() == strWertOrg.Trim())
                        {
                            if (!listNummern.Contains(oSaison.getNr().ToString()))
                            {
                                listNummern.Add(oSaison.getNr().ToString());
                            }
                        }
                    }
                    if (listNummern.Count == 1)
                    {
                        strWert = listNummern[0];
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                        pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                    }
                    else if (listNummern.Count == 0)
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextMehrfach;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;

                #endregion

                #region "Warengruppe"

                case s_strHISWarengruppeID:
                    // A Warengruppe ID must have exactly AI_Warengruppe.LenNummer characters after
                    // trailing spaces are removed; with a length of 4, '123' and '12345' both give
                    // AttributIDLaengeFalsch without a lookup.
                    if (strWertOrg.TrimEnd().Length == pruefeWert_getMaxLaenge(strHISAttribut))
                    {
                        using (AI_Warengruppe oWarengruppe = AI_Warengruppe.getObject(strWertOrg))
                        {
                            if (oWarengruppe.isValid())
                            {
                                if (oWarengruppe.getText().Trim() != string.Empty)
                                {
                                    strWert = oWarengruppe.getNummer();
                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                                    pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                                }
                                else
                                {
                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDTextLeer;
                                    pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                                }
                            }
                            else
                            {
                                iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                                pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                            }
                        }
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDLaengeFalsch;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;
                case s_strHISWarengruppeText:
                    AI_Warengruppe[] arrWarengruppe = AI_Warengruppe.getObjList();
                    for (int iWarengruppe = 0; iWarengruppe < arrWarengruppe.Length; iWarengruppe++)
                    {
                        AI_Warengruppe oWarengruppe = arrWarengruppe[iWarengruppe];
                        if (oWarengruppe.getText().Trim() == strWertOrg.Trim())
                        {
                            if (!listNummern.Contains(oWarengruppe.getNummer()))
                            {
                                listNummern.Add(oWarengruppe.getNummer());
                            }
                        }
                    }
                    if (listNummern.Count == 1)
                    {
                        strWert = listNummern[0];
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                        pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                    }
                    else if (listNummern.Count == 0)
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextMehrfach;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;

                #endregion

                #region "Katalognummer"

                // The catalog number is free text limited by the KAT_NR field length.
                case s_strHISKatalognummer:
                    if (strWertOrg.TrimEnd().Length <= pruefeWert_getMaxLaenge(strHISAttribut))
                    {
                        strWert = strWertOrg;
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextZuLang;
                    }
                    break;

                #endregion

                #region "Material"

                case s_strHISMaterialID:
                    if (int.TryParse(strWertOrg, out iNr))
                    {
                        using (AI_Material oMaterial = AI_Material.getObject(iNr + 1))
                        {
                            if (oMaterial.isValid())
                            {
                                if (oMaterial.getText().Trim() != string.Empty)
                                {
                                    strWert = oMaterial.getNr().ToString();
                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                                    pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                                }
                                else
                                {
                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDTextLeer;
                                    pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                                }
                            }
                            else
                            {
                                iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                                pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                            }
                        }
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;
                case s_strHISMaterialText:
                    AI_Material[] arrMaterial = AI_Material.getObjList();
                    for (int iMaterial = 0; iMaterial < arrMaterial.Length; iMaterial++)
                    {
                        AI_Material oMaterial = arrMaterial[iMaterial];
                        if (oMaterial.getText().Trim() == strWertOrg.Trim())
                        {
                            if (!listNummern.Contains(oMaterial.getNr().ToString()))
                            {
                                listNummern.Add(oMaterial.getNr().ToString());
                            }
                        }
                    }
                    if (listNummern.Count == 1)
                    {
                        strWert = listNummern[0];
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                        pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                    }
                    else if (listNummern.Count == 0)
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextMehrfach;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;
                case s_strHISMaterialTextHersteller:
                    if (strWertOrg.TrimEnd().Length <= pruefeWert_getMaxLaenge(strHISAttribut))
                    {
                        strWert = strWertOrg;
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextZuLang;
                    }
                    break;

                #endregion

                #region "Zielgruppe"

                case s_strHISZielgruppeID:
                    // Zielgruppe IDs are looked up by the raw string rather than parsed as a
                    // number, and getNummer() is stored.
                    using (AI_Zielgrp oZielgruppe = AI_Zielgrp.getObject(strWertOrg))
                    {
                        if (oZielgruppe.isValid())
                        {
                            if (oZielgruppe.getText().Trim() != string.Empty)
                            {
                                strWert = oZielgruppe.getNummer();
                                iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                                pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                            }
                            else
                            {
                                iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDTextLeer;
                                pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                            }
                        }
                        else
                        {
                            iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                            pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                        }
                    }
                    break;
                case s_strHISZielgruppeText:
                    AI_Zielgrp[] arrZielgruppe = AI_Zielgrp.getObjList();
                    for (int iZielgruppe = 0; iZielgruppe < arrZielgruppe.Length; iZielgruppe++)
                    {
                        AI_Zielgrp oZielgruppe = arrZielgruppe[iZielgruppe];
                        if (oZielgruppe.getText().Trim() == strWertOrg.Trim())
                        {
                            if (!listNummern.Contains(oZielgruppe.getNummer()))
                            {
                                listNummern.Add(oZielgruppe.getNummer());
                            }
                        }
                    }
                    if (listNummern.Count == 1)
                    {
                        strWert = listNummern[0];
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                        pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                    }
                    else if (listNummern.Count == 0)
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextMehrfach;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;

                #endregion

                #region "Grundart/Lagerort"

                // Modellfamilie and Lagerort are free text limited by the GRUNDART and LAGERORT
                // field lengths.
                case s_strHISModellfamilie:
                    if (strWertOrg.TrimEnd().Length <= pruefeWert_getMaxLaenge(strHISAttribut))
                    {
                        strWert = strWertOrg;
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextZuLang;
                    }
                    break;
                case s_strHISLagerort:
                    if (strWertOrg.TrimEnd().Length <= pruefeWert_getMaxLaenge(strHISAttribut))
                    {
                        strWert = strWertOrg;
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextZuLang;
                    }
                    break;

                #endregion

                #region "Artikelart"

                case s_strHISArtikelartID:
                    if (int.TryParse(strWertOrg, out iNr))
                    {
                        // Artikelart and Preisklasse pass the parsed number unchanged and store
                        // getNr().
                        using (AI_ArtikelArt oArtikelArt = AI_ArtikelArt.getObject(iNr))
                        {
                            if (oArtikelArt.isValid())
                            {
                                if (oArtikelArt.getText().Trim() != string.Empty)
                                {
                                    strWert = oArtikelArt.getNr().ToString();
                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                                    pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                                }
                                else
                                {
                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDTextLeer;
                                    pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                                }
                            }
                            else
                            {
                                iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                                pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                            }
                        }
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;
                case s_strHISArtikelartText:
                    AI_ArtikelArt[] arrArtikelArt = AI_ArtikelArt.getObjList();
                    for (int iArtikelArt = 0; iArtikelArt < arrArtikelArt.Length; iArtikelArt++)
                    {
                        AI_ArtikelArt oArtikelArt = arrArtikelArt[iArtikelArt];
                        if (oArtikelArt.getText().Trim() == strWertOrg.Trim())
                        {
                            if (!listNummern.Contains(oArtikelArt.getNr().ToString()))
                            {
                                listNummern.Add(oArtikelArt.getNr().ToString());
                            }
                        }
                    }
                    if (listNummern.Count == 1)
                    {
                        strWert = listNummern[0];
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                        pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                    }
                    else if (listNummern.Count == 0)
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextMehrfach;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;
                
                #endregion

                #region "Preisklasse"
                case s_strHISPreisklasseID:
                    if (int.TryParse(strWertOrg, out iNr))
                    {
                        using (AI_Preisklasse oPreisklasse = AI_Preisklasse.getObject(iNr))
                        {
                            if (oPreisklasse.isValid())
                            {
                                if (oPreisklasse.getText().Trim() != string.Empty)
                                {
                                    strWert = oPreisklasse.getNr().ToString();
                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                                    pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                                }
                                else
                                {
                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDTextLeer;
                                    pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                                }
                            }
                            else
                            {
                                iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                                pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                            }
                        }
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;
                case s_strHISPreisklasseText:
                    AI_Preisklasse[] arrPreisklasse = AI_Preisklasse.getObjList();
                    for (int iPreisklasse = 0; iPreisklasse < arrPreisklasse.Length; iPreisklasse++)
                    {
                        AI_Preisklasse oPreisklasse = arrPreisklasse[iPreisklasse];
                        if (oPreisklasse.getText().Trim() == strWertOrg.Trim())
                        {
                            if (!listNummern.Contains(oPreisklasse.getNr().ToString()))
                            {
                                listNummern.Add(oPreisklasse.getNr().ToString());
                            }
                        }
                    }
                    if (listNummern.Count == 1)
                    {
                        strWert = listNummern[0];
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                        pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                    }
                    else if (listNummern.Count == 0)
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextMehrfach;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;
                
                #endregion

                #region "Benutzertext1-15"

                // All fifteen user texts share the length limit read for the internal key
                // 'ART_TXT2_TEXT'.
                case s_strHISBenutzertext1:
                case s_strHISBenutzertext2:
                case s_strHISBenutzertext3:
                case s_strHISBenutzertext4:
                case s_strHISBenutzertext5:
                case s_strHISBenutzertext6:
                case s_strHISBenutzertext7:
                case s_strHISBenutzertext8:
                case s_strHISBenutzertext9:
                case s_strHISBenutzertext10:
                case s_strHISBenutzertext11:
                case s_strHISBenutzertext12:
                case s_strHISBenutzertext13:
                case s_strHISBenutzertext14:
                case s_strHISBenutzertext15:
                    if (strWertOrg.TrimEnd().Length <= pruefeWert_getMaxLaenge(strHISAttribut))
                    {
                        strWert = strWertOrg;
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextZuLang;
                    }
                    break;

                #endregion

                #region "Herkunft"

                case s_strHISHerkunftID:
                    // Herkunft is looked up by the raw string, requires a non-blank getLand() and
                    // stores getISO(); the text variant below matches getLand() and collects ISO
                    // values.
                    using (AI_Herkunft oHerkunft = AI_Herkunft.getObject(strWertOrg))
                    {
                        if (oHerkunft.isValid())
                        {
                            if (oHerkunft.getLand().Trim() != string.Empty)
                            {
                                strWert = oHerkunft.getISO();
                                iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                                pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                            }
                            else
                            {
                                iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDTextLeer;
                                pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                            }
                        }
                        else
                        {
                            iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                            pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                        }
                    }
                    break;
                case s_strHISHerkunftText:
                    AI_Herkunft[] arrHerkunft = AI_Herkunft.getObjList();
                    for (int iHerkunft = 0; iHerkunft < arrHerkunft.Length; iHerkunft++)
                    {
                        AI_Herkunft oHerkunft = arrHerkunft[iHerkunft];
                        if (oHerkunft.getLand().Trim() == strWertOrg.Trim())
                        {
                            if (!listNummern.Contains(oHerkunft.getISO()))
                            {
                                listNummern.Add(oHerkunft.getISO());
                            }
                        }
                    }
                    if (listNummern.Count == 1)
                    {
                        strWert = listNummern[0];
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                        pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                    }
                    else if (listNummern.Count == 0)
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextMehrfach;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;
                    
                #endregion

                #region "Zolltarif/NOS"

                case s_strHISZolltarif:
                    // The customs tariff is free text limited by the ZOLLTARIF field length.
                    if (strWertOrg.TrimEnd().Length <= pruefeWert_getMaxLaenge(strHISAttribut))
                    {
                        strWert = strWertOrg;
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextZuLang;
                    }
                    break;
                case s_strHISNOS:
                    // NOS accepts exactly '0' or '1'; anything else, including ' 1' or 'true', is
                    // AttributTextUngueltig and cached.
                    if ((strWertOrg == "0") || (strWertOrg == "1"))
                    {
                        strWert = strWertOrg;
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                        pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                    }
                    else
                    {
                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextUngueltig;
                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                    }
                    break;

                #endregion

                #region "Standard-CUSTPROP"

                // Custom properties: definitions with a ListID are checked against the CUSTPROP
                // value table, those without are free text limited by the definition's Laenge.
                default:
                    if (istCustPropAttribut(strHISAttribut))
                    {
                        string strCustPropID = getCustPropID(strHISAttribut);
                        if (strCustPropID != string.Empty)
                        {
                            ladeListeCustPropertyDefinitionen(false);
                            if (m_slistCustPropertyDefinitionen.ContainsKey(strCustPropID))
                            {
                                // A non-blank ListID marks a definition whose values come from a
                                // list stored in CUSTPROP.
                                string strListID = m_slistCustPropertyDefinitionen[strCustPropID].ListID.Trim();
                                if (strListID != string.Empty)
                                {
                                    //Werteliste=CUSTPROP
                                    using (DBDatei oCustProp = new DBDatei("CUSTPROP"))
                                    {
                                        // If the table cannot be opened the code stays
                                        // HISAttributUngueltig and nothing is cached.
                                        if (oCustProp.isValid())
                                        {
                                            if (strHISAttribut == getCustPropAttributID(strCustPropID))
                                            {
                                                string strSuchWert = strWertOrg;
                                                int iSuchWert;
                                                // For numeric list definitions a numeric input is
                                                // zero-padded to the width of the KEY field, so '42'
                                                // can match a stored key '00042'; non-numeric input
                                                // is searched as given.
                                                if ((m_slistCustPropertyDefinitionen[strCustPropID].DataType == AI_Artikel.CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_NUM) && int.TryParse(strWertOrg, out iSuchWert))
                                                {
                                                    // The inner Format builds a format string from the
                                                    // field width: a width of 5 gives '{0:D05}', which
                                                    // formats 42 as '00042'.
                                                    strSuchWert = string.Format(string.Format("{{0:D0{0}}}", oCustProp.GetStr("KEY").Length), iSuchWert);
                                                }
                                                // The index is searched with the list ID followed by
                                                // the key, and the code treats __r4success as a
                                                // match.
                                                oCustProp.select("CUSTPROP");
                                                if (oCustProp.HISHartSeek(strListID + strSuchWert) == TaldeVik.DBCode.__r4success)
                                                {
                                                    // The value to store is the KEY of the found record,
                                                    // not the input.
                                                    strWert = oCustProp.GetStr("KEY");
                                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                                                    pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                                                }
                                                else
                                                {
                                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributIDUngueltig;
                                                    pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                                                }
                                            }
                                            else if ((strHISAttribut == getCustPropAttributTEXT(strCustPropID)) || (strHISAttribut == getCustPropAttributTEXT2(strCustPropID)))
                                            {
                                                // TEXT searches the CUSTVALU selection and compares
                                                // field VALUE; TEXT2 uses CUSTVAL2 and VALUE2.
                                                string strVALUE;
                                                if (strHISAttribut == getCustPropAttributTEXT(strCustPropID))
                                                {
                                                    //CUSTVALU
                                                    oCustProp.select("CUSTVALU");
                                                    strVALUE = "VALUE";
                                                }
                                                else
                                                {
                                                    //CUSTVAL2
                                                    oCustProp.select("CUSTVAL2");
                                                    strVALUE = "VALUE2";
                                                }
                                                // The input is upper-cased before searching, and the
                                                // duplicate test below upper-cases and trims the
                                                // stored value, so 'red' and 'RED' are looked up
                                                // alike.
                                                string strSuchWert = strWertOrg.ToUpper();
                                                if (oCustProp.HISHartSeek(strListID + strSuchWert) == TaldeVik.DBCode.__r4success)
                                                {
                                                    strWert = oCustProp.GetStr("KEY");
                                                    // After a match the next record is read: if it still
                                                    // has the same list ID and the same upper-cased,
                                                    // trimmed value, the text occurs more than once in
                                                    // the list and is ambiguous.
                                                    oCustProp.HISSkip();
                                                    if ((oCustProp.GetStr("ID") != strListID) || (oCustProp.GetStr(strVALUE).ToUpper().Trim() != strSuchWert))
                                                    {
                                                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                                                        pruefeWert_AttributWerteListeOK(strHISAttribut, strWertOrg, strWert);
                                                    }
                                                    else
                                                    {
                                                        // An ambiguous text clears the key found above and
                                                        // is cached as AttributTextMehrfach.
                                                        strWert = "";
                                                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextMehrfach;
                                                        pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                                                    }
                                                }
                                                else
                                                {
                                                    iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextUngueltig;
                                                    pruefeWert_AttributWerteListeFEHLER(strHISAttribut, strWertOrg, iGefundeneAttributFehlerCode);
                                                }
                                            }
                                            oCustProp.close();
                                        }
                                    }
                                }
                                else
                                {
                                    // Free-text custom properties compare the full length,
                                    // trailing spaces included, unlike the other free-text
                                    // branches, which use TrimEnd.
                                    if (strWertOrg.Length <= pruefeWert_getMaxLaenge(strHISAttribut))
                                    {
                                        strWert = strWertOrg;
                                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                                    }
                                    else
                                    {
                                        iGefundeneAttributFehlerCode = EArtikelAttributeImport_FehlerCode.AttributTextZuLang;
                                    }
                                }
                            }
                        }
                    }
                    break;

                #endregion
            }
            return iGefundeneAttributFehlerCode;
        }

        /// <summary>
        /// Returns the maximum accepted length for an attribute and caches it per key. Limits come
        /// from the string length of a field in the first record of a table, from settings, from a
        /// custom property definition or from a constant.
        /// </summary>
        private static int pruefeWert_getMaxLaenge(string strHISAttribut)
        {
            if (!m_slistHISAttributMaxLaege.ContainsKey(strHISAttribut))
            {
                // The 0 placeholder is stored before the switch, so attributes with no rule,
                // tables that cannot be opened and unknown definitions all cache 0, and later
                // calls return it without retrying.
                m_slistHISAttributMaxLaege.Add(strHISAttribut, 0);
                switch (strHISAttribut)
                {
                    #region "Text 2"

                    // Internal key rather than an attribute: the length of the TEXT field of
                    // ART_TXT2, shared by the manufacturer texts and the fifteen user texts
                    // through the recursive calls below.
                    case "ART_TXT2_TEXT":
                        using (DBDatei oTextA2 = new DBDatei("ART_TXT2"))
                        {
                            if (oTextA2.isValid())
                            {
                                // The limit is the length of the field string of the first record,
                                // which the code treats as the field's width.
                                oTextA2.top();
                                m_slistHISAttributMaxLaege[strHISAttribut] = oTextA2.GetStr("TEXT").Length;
                                oTextA2.close();
                            }
                        }
                        break;
                    
                    #endregion

                    #region "ArtNr/TEILARTNR"

                    // Same masked length as the import loop computes for article numbers.
                    case s_strHISArtikelNr:
                        m_slistHISAttributMaxLaege[strHISAttribut] = AI_Einstellungen.ArtikelMitMaske(new string('9', AI_Einstellungen.LenArtikel_Nr)).Length;
                        break;
                    case s_strHISIArtNr:
                        // The identifier number is limited to a fixed 6 characters.
                        m_slistHISAttributMaxLaege[strHISAttribut] = 6;
                        break;
                           
                    #endregion

                    #region "Form/Weite"

                    case s_strHISFormTextHersteller:
                        // Recursive call; its result is also cached under 'ART_TXT2_TEXT', so the
                        // table is read once for all keys that share it.
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                    case s_strHISWeiteTextHersteller:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                    
                    #endregion
                    
                    #region "FabrikArtNr/Bezeichnung/Zusatztext"

                    case s_strHISFabrikartikelNr:
                        using (DBDatei oArtikel = new DBDatei("ARTIKEL"))
                        {
                            if (oArtikel.isValid())
                            {
                                oArtikel.top();
                                m_slistHISAttributMaxLaege[strHISAttribut] = oArtikel.GetStr("LIEF_NR").Length;
                                oArtikel.close();
                            }
                        }
                        break;
                    case s_strHISBezeichnung:
                        using (DBDatei oArtikel = new DBDatei("ARTIKEL"))
                        {
                            if (oArtikel.isValid())
                            {
                                oArtikel.top();
                                m_slistHISAttributMaxLaege[strHISAttribut] = oArtikel.GetStr("BEZEICH").Length;
                                oArtikel.close();
                            }
                        }
                        break;
                    case s_strHISZusatztext:
                        using (DBDatei oArtikel = new DBDatei("ARTIKEL"))
                        {
                            if (oArtikel.isValid())
                            {
                                oArtikel.top();
                                m_slistHISAttributMaxLaege[strHISAttribut] = oArtikel.GetStr("ZUS_TEXT").Length;
                                oArtikel.close();
                            }
                        }
                        break;

                    #endregion
                    
                    #region "Farbe"

                    case s_strHISFarbeTextHersteller:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                   
                    #endregion

                    #region "Warengruppe"

                    // The Warengruppe ID limit comes from AI_Warengruppe.LenNummer and is used as
                    // an exact required length, not a maximum.
                    case s_strHISWarengruppeID:
                        m_slistHISAttributMaxLaege[strHISAttribut] = AI_Warengruppe.LenNummer;
                        break;
                    
                    #endregion

                    #region "Katalognummer"

                    case s_strHISKatalognummer:
                        using (DBDatei oArtikel = new DBDatei("ARTIKEL"))
                        {
                            if (oArtikel.isValid())
                            {
                                oArtikel.top();
                                m_slistHISAttributMaxLaege[strHISAttribut] = oArtikel.GetStr("KAT_NR").Length;
                                oArtikel.close();
                            }
                        }
                        break;
                    
                    #endregion

                    #region "Material"

                    case s_strHISMaterialTextHersteller:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                    
                    #endregion

                    #region "Grundart/Lagerort"

                    case s_strHISModellfamilie:
                        using (DBDatei oArtikel = new DBDatei("ARTIKEL"))
                        {
                            if (oArtikel.isValid())
                            {
                                oArtikel.top();
                                m_slistHISAttributMaxLaege[strHISAttribut] = oArtikel.GetStr("GRUNDART").Length;
                                oArtikel.close();
                            }
                        }
                        break;
                    case s_strHISLagerort:
                        using (DBDatei oArtikel = new DBDatei("ARTIKEL"))
                        {
                            if (oArtikel.isValid())
                            {
                                oArtikel.top();
                                m_slistHISAttributMaxLaege[strHISAttribut] = oArtikel.GetStr("LAGERORT").Length;
                                oArtikel.close();
                            }
                        }
                        break;
                    #endregion

                    #region "Benutzertext1-15"

                    case s_strHISBenutzertext1:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                    case s_strHISBenutzertext2:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                    case s_strHISBenutzertext3:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                    case s_strHISBenutzertext4:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                    case s_strHISBenutzertext5:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                    case s_strHISBenutzertext6:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                    case s_strHISBenutzertext7:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                    case s_strHISBenutzertext8:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                    case s_strHISBenutzertext9:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                    case s_strHISBenutzertext10:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                    case s_strHISBenutzertext11:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                    case s_strHISBenutzertext12:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                    case s_strHISBenutzertext13:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                    case s_strHISBenutzertext14:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;
                    case s_strHISBenutzertext15:
                        m_slistHISAttributMaxLaege[strHISAttribut] = pruefeWert_getMaxLaenge("ART_TXT2_TEXT");
                        break;

                    #endregion

                    #region "Zolltarif"

                    case s_strHISZolltarif:
                        using (DBDatei oArtikel = new DBDatei("ARTIKEL"))
                        {
                            if (oArtikel.isValid())
                            {
                                oArtikel.top();
                                m_slistHISAttributMaxLaege[strHISAttribut] = oArtikel.GetStr("ZOLLTARIF").Length;
                                oArtikel.close();
                            }
                        }
                        break;
                    
                    #endregion

                    #region "-nichts-"

                    // These lookup attributes are checked against master data, not by length, so
                    // they keep the placeholder 0.
                    case s_strHISFormID:
                        break;
                    case s_strHISFormText:
                        break;
                    case s_strHISWeiteID:
                        break;
                    case s_strHISWeiteText:
                        break;
                    case s_strHISHerstellerID: 
                        break; 
                    case s_strHISHerstellerText:  
                        break;
                    case s_strHISLieferantID:
                        break;
                    case s_strHISLieferantText:
                        break;
                    case s_strHISMarkeID:
                        break;
                    case s_strHISMarkeText:
                        break;
                    case s_strHISSignal1ID:
                        break;
                    case s_strHISSignal1Text:
                        break;
                    case s_strHISSignal2ID: 
                        break;
                    case s_strHISSignal2Text:
                        break;
                    case s_strHISSignal3ID: 
                        break; 
                    case s_strHISSignal3Text:
                        break;   
                    case s_strHISSignal4ID: 
                        break; 
                    case s_strHISSignal4Text:
                        break;       
                    case s_strHISFarbeID:
                        break;
                    case s_strHISFarbeText:
                        break;
                    case s_strHISSaisonID:
                        break;
                    case s_strHISSaisonText:
                        break;
                    case s_strHISWarengruppeText:
                        break;
                    case s_strHISMaterialID:
                        break;
                    case s_strHISMaterialText:
                        break;
                    case s_strHISZielgruppeID:
                        break;
                    case s_strHISZielgruppeText:
                        break;
                    case s_strHISArtikelartID:
                        break;
                    case s_strHISArtikelartText:
                        break;
                    case s_strHISPreisklasseID:
                        break;
                    case s_strHISPreisklasseText:
                        break;
                    case s_strHISHerkunftID:
                        break;
                    case s_strHISHerkunftText:
                        break;
                    case s_strHISNOS:
                        break;

                    #endregion "-nichts-"

                    #region "Standard-CUSTPROP"

                    // Custom properties take their limit from the definition's Laenge, which the
                    // free-text custom property check uses.
                    default:
                        if (istCustPropAttribut(strHISAttribut))
                        {
                            string strCustPropID = getCustPropID(strHISAttribut);
                            if (strCustPropID != string.Empty)
                            {
                                ladeListeCustPropertyDefinitionen(false);
                                if (m_slistCustPropertyDefinitionen.ContainsKey(strCustPropID))
                                {
                                    m_slistHISAttributMaxLaege[strHISAttribut] = m_slistCustPropertyDefinitionen[strCustPropID].Laenge;
                                }
                            }
                        }
                        break;

                    #endregion "Standard-CUSTPROP"
                }
            }
            return m_slistHISAttributMaxLaege[strHISAttribut];
        }

        /// <summary>
        /// Records a successful lookup; only the first result per raw value is kept, so a later
        /// call with the same value is a no-op.
        /// </summary>
        private static void pruefeWert_AttributWerteListeOK(string strHISAttribut, string strWertOrg, string strWert)
        {
            if (!m_slistAttributWerteOK.ContainsKey(strHISAttribut))
            {
                m_slistAttributWerteOK.Add(strHISAttribut, new SortedList<string, string>());
            }
            if (!m_slistAttributWerteOK[strHISAttribut].ContainsKey(strWertOrg))
            {
                m_slistAttributWerteOK[strHISAttribut].Add(strWertOrg, strWert);
            }
        }

        /// <summary>
        /// Records a failed lookup in the same way; once cached, the value fails again with the
        /// same code until resetStaticMember.
        /// </summary>
        private static void pruefeWert_AttributWerteListeFEHLER(string strHISAttribut, string strWertOrg, EArtikelAttributeImport_FehlerCode iFehlerCode)
        {
            if (!m_slistAttributWerteFEHLER.ContainsKey(strHISAttribut))
            {
                m_slistAttributWerteFEHLER.Add(strHISAttribut, new SortedList<string, EArtikelAttributeImport_FehlerCode>());
            }
            if (!m_slistAttributWerteFEHLER[strHISAttribut].ContainsKey(strWertOrg))
            {
                m_slistAttributWerteFEHLER[strHISAttribut].Add(strWertOrg, iFehlerCode);
            }
        }

        /// <summary>
        /// Applies one checked value to the loaded article: for the attribute's key, read the
        /// current field when the rules need it, ask
        /// importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen whether to write, and call the
        /// matching setter with bWrite. Returns OK when the value was written or nothing needed to
        /// change, otherwise the code set by the rules.
        /// </summary>
        private static EArtikelAttributeImport_FehlerCode importArtikelAttribute_setzeWert(ref AI_Artikel oHISArtikel, ref AI_ArtikelAttributeImport_Attribut oAttribut, string strWert, bool bWrite)
        {
            string strHISAttribut = oAttribut.HISAttribut;
            bool bErsetzen = oAttribut.Ersetzen;
            bool bLoeschen = oAttribut.Loeschen;
            string strWertAlt = "";
            EArtikelAttributeImport_FehlerCode iFehlercode = EArtikelAttributeImport_FehlerCode.HISAttributUngueltig;

            switch (strHISAttribut)
            {
                case s_strHISFormID:
                case s_strHISFormText:
                    #region "Form/Weite"

                    // strWertAlt is read only when it matters: when a value is given without
                    // replace, since the field must then be empty, or when an empty value is given
                    // without delete, since it then must already be empty to count as OK.
                    // Otherwise it stays empty and the article is not queried. Value '4', Ersetzen
                    // false and current form 2 give strWertAlt '2' and AttributNichtErsetzt.
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getForm().ToString() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        // The ID and Text keys share one setter because the check resolved both to
                        // a number; the string is converted to an unsigned number here.
                        oHISArtikel.setForm(Convert.ToUInt32(strWert), bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISFormTextHersteller:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getFormTxt().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setFormTxt(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISWeiteID:
                case s_strHISWeiteText:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getWeite().ToString() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setWeite(Convert.ToUInt32(strWert), bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISWeiteTextHersteller:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getWeiteTxt().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setWeiteTxt(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;

                    #endregion

                #region "Lieferant/Marke/Hersteller"

                // Hersteller keys write through setLieferant, Lieferant keys through setBezugNr
                // and Marke keys through setMarke.
                case s_strHISHerstellerID:
                case s_strHISHerstellerText:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getLieferant().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setLieferant(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISLieferantID:
                case s_strHISLieferantText:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getBezugNr().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setBezugNr(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISMarkeID:
                case s_strHISMarkeText:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getMarke().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setMarke(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;

                #endregion

                #region "FabrikArtNr/Bezeichnung/Zusatztext"

                case s_strHISFabrikartikelNr:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getLiefNr().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setLiefNr(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISBezeichnung:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getBezeich().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setBezeich(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISZusatztext:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getZusText().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setZus_Text(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;

                    #endregion

                #region "Kenn-/Signalnummer"

                // The shifted signal mapping continues here: HISSIGNAL1 writes KennNr, HISSIGNAL2
                // Signal1, HISSIGNAL3 Signal2 and HISSIGNAL4 Signal3.
                case s_strHISSignal1ID:
                case s_strHISSignal1Text:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getKennNr().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setKennNr(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISSignal2ID:
                case s_strHISSignal2Text:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getSignal1().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setSignal1(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISSignal3ID:
                case s_strHISSignal3Text:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getSignal2().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setSignal2(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISSignal4ID:
                case s_strHISSignal4Text:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getSignal3().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setSignal3(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;

                    #endregion

                #region "Farbe"

                case s_strHISFarbeID:
                case s_strHISFarbeText:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getFarbe().ToString() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setFarbe(Convert.ToUInt32(strWert), bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISFarbeTextHersteller:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getFarbTxt().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        //ART_TXT2
                        oHISArtikel.setFarbTxt(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;

                    #endregion

                #region "Saisongruppe"

                case s_strHISSaisonID:
                case s_strHISSaisonText:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getSaison().ToString() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        // Saison is converted to a signed int, whereas Form, Weite, Farbe,
                        // Material, Artikelart and Preisklasse are converted to unsigned.
                        oHISArtikel.setSaison(Convert.ToInt32(strWert), bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;

                    #endregion

                #region "Warengruppe"

                case s_strHISWarengruppeID:
                case s_strHISWarengruppeText:
                    // Warengruppe, like the other string-valued fields, compares its current value
                    // after TrimEnd, so a field of spaces counts as empty.
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getWarGrp().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setWarGrp(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;

                    #endregion

                #region "Katalognummer"

                case s_strHISKatalognummer:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getKatNr().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setKat_Nr(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;

                    #endregion

                #region "Material"

                case s_strHISMaterialID:
                case s_strHISMaterialText:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getMaterial().ToString() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setMaterial(Convert.ToUInt32(strWert), bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISMaterialTextHersteller:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getMaterialTxt().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setMaterialTxt(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;

                    #endregion

                #region "Zielgruppe"

                case s_strHISZielgruppeID:
                case s_strHISZielgruppeText:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getZielGrp().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setZielGrp(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;

                    #endregion

                #region "Grundart/Lagerort"

                case s_strHISModellfamilie:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getGrundArt().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setGrundArt(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISLagerort:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getLagerort().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setLagerort(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;

                    #endregion

                #region "Artikelart"

                case s_strHISArtikelartID:
                case s_strHISArtikelartText:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getArt().ToString() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setArt(Convert.ToUInt32(strWert), bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;

                    #endregion

                #region "Preisklasse"

                case s_strHISPreisklasseID:
                case s_strHISPreisklasseText:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getPreisKlass().ToString() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setPreisKlass(Convert.ToUInt32(strWert), bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;

                    #endregion

                #region "Benutzertext1-15"

                case s_strHISBenutzertext1:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getBenutzer1().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        //ART_TXT2
                        oHISArtikel.setBenutzer1(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISBenutzertext2:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getBenutzer2().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setBenutzer2(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISBenutzertext3:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getBenutzer3().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setBenutzer3(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISBenutzertext4:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getBenutzer4().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setBenutzer4(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISBenutzertext5:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getBenutzer5().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setBenutzer5(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISBenutzertext6:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getBenutzer6().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setBenutzer6(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISBenutzertext7:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getBenutzer7().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setBenutzer7(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISBenutzertext8:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getBenutzer8().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setBenutzer8(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISBenutzertext9:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getBenutzer9().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setBenutzer9(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISBenutzertext10:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getBenutzer10().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setBenutzer10(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISBenutzertext11:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getBenutzer11().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setBenutzer11(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISBenutzertext12:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getBenutzer12().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setBenutzer12(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISBenutzertext13:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getBenutzer13().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setBenutzer13(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISBenutzertext14:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getBenutzer14().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setBenutzer14(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISBenutzertext15:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getBenutzer15().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setBenutzer15(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;

                #endregion

                #region "Herkunft"

                case s_strHISHerkunftID:
                case s_strHISHerkunftText:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getHerkunftlandISO().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setHerkunftlandISO(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;

                    #endregion

                #region "Zolltarif/NOS"

                case s_strHISZolltarif:
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getZollTarif().TrimEnd() : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setZollTarif(strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;
                case s_strHISNOS:
                    // The current flag is rendered as '1' or '0', matching the two inputs the
                    // check accepts.
                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? (oHISArtikel.getNOS_Artikel() ? "1" : "0") : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        // Only the exact string '1' sets the flag; '0' and an empty value both
                        // clear it.
                        oHISArtikel.setNOS_Artikel(strWert == "1", bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }
                    break;

                #endregion

                // Every key not listed above is treated as a custom property; the ID, TEXT and
                // TEXT2 variants all read and write the same property, given by getCustPropID.
                default:
                    #region "Standard-CUSTPROP"

                    strWertAlt = ((!bErsetzen && (strWert != string.Empty)) || (!bLoeschen && (strWert == string.Empty))) ? oHISArtikel.getCustProp(getCustPropID(strHISAttribut)) : "";
                    if (importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref oAttribut, strWert, strWertAlt, ref iFehlercode))
                    {
                        oHISArtikel.setCustProp(getCustPropID(strHISAttribut), strWert, bWrite);
                        iFehlercode = EArtikelAttributeImport_FehlerCode.OK;
                    }

                    #endregion
                    break;
            }
            return iFehlercode;
        }

        /// <summary>
        /// Decides whether a value may be written. A non-empty value with Ersetzen is written if
        /// the attribute is replaceable, else AttributNichErsetzbar; without Ersetzen it only goes
        /// into an empty field, else AttributNichtErsetzt. An empty value with Loeschen clears the
        /// field if the attribute is deletable, else AttributNichtLoeschbar; without Loeschen
        /// nothing is written, giving OK for an already empty field and AttributNichtGeloescht
        /// otherwise.
        /// </summary>
        private static bool importArtikelAttribute_setzeWert_pruefeErsetzenLoeschen(ref AI_ArtikelAttributeImport_Attribut oAttribut, string strWert, string strWertAlt, ref EArtikelAttributeImport_FehlerCode iFehlerCode)
        {
            bool bSetzeWert = false;
            bool bErsetzbar = false;
            bool bLoeschbar = false;

            // Permissions come from the cached info list built with active attributes only,
            // without article number parts and with custom properties; an attribute absent from
            // it, such as Hersteller or Lieferant, is neither replaceable nor deletable here.
            ladeListeArtikelAttributeInfo(false);
            if (m_slistArtikelAttributeInfo.ContainsKey(oAttribut.HISAttribut))
            {
                bErsetzbar = m_slistArtikelAttributeInfo[oAttribut.HISAttribut].IstErsetzbar;
                bLoeschbar = m_slistArtikelAttributeInfo[oAttribut.HISAttribut].IstLoeschbar;
            }
            if (strWert != string.Empty)       //Wert != ''
            {
                if (oAttribut.Ersetzen == true)
                {
                    if (bErsetzbar)
                    {
                        bSetzeWert = true;
                    }
                    else
                    {
                        iFehlerCode = EArtikelAttributeImport_FehlerCode.AttributNichErsetzbar;
                    }
                }
                else
                {
                    // Without the replace flag a field that already has a value is left alone; the
                    // caller read strWertAlt for exactly this case.
                    if (strWertAlt == string.Empty)
                    {
                        bSetzeWert = true;
                    }
                    else
                    {
                        iFehlerCode = EArtikelAttributeImport_FehlerCode.AttributNichtErsetzt;
                    }
                }
            }
            else if (oAttribut.Loeschen == true)          //Wert == '' ...
            {
                // Deletion also needs the attribute's own permission from istLoeschbarAttribut, so
                // the delete flag alone cannot clear a mandatory custom property.
                if (bLoeschbar)
                {
                    bSetzeWert = true;
                }
                else
                {
                    iFehlerCode = EArtikelAttributeImport_FehlerCode.AttributNichtLoeschbar;
                }
            }
            else
            {
                // Returning false with OK lets an empty input on an empty field pass without a
                // write and without an error.
                if (strWertAlt == string.Empty)
                {
                    iFehlerCode = EArtikelAttributeImport_FehlerCode.OK;
                }
                else
                {
                    iFehlerCode = EArtikelAttributeImport_FehlerCode.AttributNichtGeloescht;
                }
            }
            return bSetzeWert;
        }

        /// <summary>
        /// Writes the collected errors to 'Protokoll_ImportArtikelAttribute_' plus the timestamp as
        /// yyyyMMdd_HHmmss and '.csv' in strVerzeichnis, one semicolon-separated line per error,
        /// ordered by row and then in recording order.
        /// </summary>
        public static void schreibeFehlerprotokollCSV(string strVerzeichnis, DateTime dtTimestampProtokoll, ref SortedList<int, List<AI_ArtikelAttributeImport_Fehler>> slistZeileWertFehler)
        {
            string strAttribut;
            // The file is opened for appending with the default encoding, so two calls with the
            // same timestamp add to one file, each with its own header line.
            using (StreamWriter oStreamWriter = new StreamWriter(Path.Combine(strVerzeichnis, "Protokoll_ImportArtikelAttribute_" + dtTimestampProtokoll.ToString("yyyyMMdd_HHmmss") + ".csv"), true, Encoding.Default))
            {
                oStreamWriter.WriteLine("Zeile;ArtikelID;Attribut;Wert;Fehler;Fehlerdetail");
                foreach (var oPairZeileWertFehler in slistZeileWertFehler)
                {
                    foreach (AI_ArtikelAttributeImport_Fehler oAttributFehler in oPairZeileWertFehler.Value)
                    {
                        // The label replaces the key where one exists; unknown keys, including the
                        // empty key of row-level errors, are printed as they are.
                        strAttribut = getAttributInfotext(oAttributFehler.HISAttribut);
                        oStreamWriter.WriteLine("{0};{1};{2};{3};{4};{5}", oAttributFehler.Zeile, oAttributFehler.ArtikelID, (strAttribut != string.Empty) ? strAttribut : oAttributFehler.HISAttribut, oAttributFehler.Wert, oAttributFehler.getFehlerText(), oAttributFehler.FehlerDetail);
                    }
                }
                oStreamWriter.Close();
            }
        }

        /// <summary>
        /// Builds the attribute info cache on first use, or again when bForce is set.
        /// </summary>
        private static void ladeListeArtikelAttributeInfo(bool bForce)
        {
            if ((bForce) || (m_slistArtikelAttributeInfo == null))
            {
                // The arguments select active attributes only, no article number parts, and custom
                // properties included, which defines the permissions the replace and delete rules
                // see.
                m_slistArtikelAttributeInfo = getListeArtikelAttributeInfo(true, false, true);
            }
        }

        /// <summary>
        /// Loads the custom property definitions on first use or when bForce is set; the three
        /// false arguments are passed through to holeCustPropertyDefinitionSortedList unchanged.
        /// </summary>
        private static void ladeListeCustPropertyDefinitionen(bool bForce)
        {
            if ((bForce) || (m_slistCustPropertyDefinitionen == null))
            {
                m_slistCustPropertyDefinitionen = AI_CustPropertyDefinitionNet.holeCustPropertyDefinitionSortedList(false, false, false);
            }
        }

        #endregion
    }
}
