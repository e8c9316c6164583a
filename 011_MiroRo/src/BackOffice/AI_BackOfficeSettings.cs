/*
 * Holds the back-office settings for sales, goods receipt and goods transfer in memory, and loads
 * them from or saves them to one INI file. reset sets built-in defaults and creates one
 * per-mandant record for each mandant returned by AI_Mandant.getObjList. Each record starts as a
 * copy of the global value of seven settings that can differ per mandant. leseINI always calls
 * reset first, then reads the global sections, then the per-mandant sections, using the global
 * values just read as their defaults. schreibeINI writes the same keys back in the same order. The
 * per-mandant getters fall back to the global value when a mandant number is unknown.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace MiroRo.BackOffice {
    /// <summary>
    /// One instance owns one INI path and one set of values; callers read and change them through
    /// the properties and the per-mandant get/set methods, then call schreibeINI to save.
    /// </summary>
    public class AI_BackOfficeSettings {
        /// <summary>
        /// Path of the INI file that leseINI and schreibeINI use. An empty string makes both return
        /// false without touching the disk. The leseINI(String, bool) overload can replace it.
        /// </summary>
        private string m_strIniDatei;

        //Environment
        private Boolean m_bSalamander;

        //Allgemeine Einstellungen
        private int m_iMonatGeschaeftsjahresbeginn;
        /// <summary>
        /// Flag kept as an int so it can go to the INI file as a number; the GeschaeftsjahrPlusEins
        /// property reads it as a boolean, where any non-zero value counts as true.
        /// </summary>
        private int m_iGeschaeftsjahrPlusEins;

        //Verkauf
        private int m_iVK_MonatsabschlussBeachten;
        private int m_iVK_FehlerBuchen;
        private int m_iVK_FehlerhafteVerkaeufeBuchen;
        private int m_iVK_VerkaufZuRuecknahmeSuchen;
        private int m_iVK_FehlerhafteRuecknahmenBuchen;
        private int m_iVK_FehlerhafteReklamationenBuchen;
        private int m_iVK_PraemieVonKasse;
        private int m_iVK_WVBeiUmsatzAlternativFil;
        private int m_iVK_BestandskorrekturBeiFehlbestand;
        /// <summary>
        /// Starts as an empty string after reset and is stored in the INI file as text.
        /// </summary>
        private String m_strVK_IArtNrFuerArtikelUnbekannt;
        private int m_iVK_FalscheGroesseAufKleinsteBuchen;
        /// <summary>
        /// Its property setter only accepts 0 to 99, but leseINI assigns the field directly.
        /// </summary>
        private int m_iVK_RedGrundGratisartikel;
        /// <summary>
        /// These four Verkauf values are the global defaults that reset and leseINI copy into each
        /// mandant's record; the per-mandant copies can then differ.
        /// </summary>
        private int m_iVK_KundenumsatzBuchen;
        private int m_iVK_KundenumsatzStandardNr;
        private int m_iVK_PersonalkaufBuchen;
        private String m_strVK_PersonalkaufKundenNr;

        //Wareneingang
        private int m_iWE_MonatsabschlussBeachten;
        private int m_iWE_FehlerBuchen;
        private int m_iWE_TageBuchen;
        private int m_iWE_MitDispo;
        private int m_iWE_DispopreisArtikelUebernehmen;
        private int m_iWE_NurSaisonAendern;
        /// <summary>
        /// Stored in the INI file as the int value of the enum and cast back when it is read.
        /// </summary>
        private WE_ModusUeberlieferungModus m_iWE_ModusUeberlieferung;
        private int m_iWE_TageUeberschreitungLT;

        /// <summary>
        /// Members 0 to 3 are single modes; 10 and 20 are the combined modes and are kept apart
        /// numerically from the single ones.
        /// </summary>
        public enum WE_ModusUeberlieferungModus: int {
            OhneDispo = 0,
            AeltesteDispo = 1,
            NeuesteDispo = 2,
            GenaueDispomenge = 3,
            //kombiniert
            AeltesteDispoOderOhneDispo = 10,
            NeuesteDispoOderOhneDispo = 20
        };

        //Warenverschiebung
        private int m_iWV_MonatsabschlussBeachten;
        private int m_iWV_FehlerBuchen;
        private int m_iWV_TageBuchen;
        private int m_iWV_UmlagerungOhneBestandBuchen;
        private int m_iWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen;
        private int m_iWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen;
        /// <summary>
        /// Written to and read from the INI file as its int value.
        /// </summary>
        private WV_BestandAusAlternativFilialenModus m_iWV_BestandAusAlternativFilialen;

        //hier mandantenabhängig
        private int m_iWV_AutoErlAnfOhneAusgangTage;
        private int m_iWV_AutoErlAnfMitAusgangTage;
        private WV_AutoErlAnfMitAusgangDatummodus m_iWV_AutoErlAnfMitAusgangDatum;

        /// <summary>
        /// Per-mandant copy of the seven mandant-dependent values. Its fields are public so the
        /// outer class can read and assign them in place through the dictionary.
        /// </summary>
        private class MandantenSettings {
            /// <summary>
            /// Mandant number; it is the same string as the dictionary key the record is stored
            /// under.
            /// </summary>
            public String m_strMandant;
            public int m_iVK_KundenumsatzBuchen;
            public int m_iVK_KundenumsatzStandardNr;
            public int m_iVK_PersonalkaufBuchen;
            public String m_strVK_PersonalkaufKundenNr;
            public int m_iWV_AutoErlAnfOhneAusgangTage;
            public int m_iWV_AutoErlAnfMitAusgangTage;
            public WV_AutoErlAnfMitAusgangDatummodus m_iWV_AutoErlAnfMitAusgangDatum;
        };

        /// <summary>
        /// Maps a mandant number to its record. reset replaces the whole dictionary, so any
        /// per-mandant changes not yet saved are lost. Its keys also decide which INI sections the
        /// per-mandant loops in leseINI and schreibeINI read and write.
        /// </summary>
        private Dictionary<String, MandantenSettings> dictMandantenSettings;

        /// <summary>
        /// Aus has the same value, 0, as NichtBeruecksichtigen, so both names compare equal and are
        /// written to the INI file as 0.
        /// </summary>
        public enum WV_BestandAusAlternativFilialenModus : int {
            NichtBeruecksichtigen = 0,
            DirektInAnFilialeVerschieben = 1,
            InVonFilialeVerschieben = 2,
            Aus = NichtBeruecksichtigen
        }
        //hier mandantenabhängig
        public enum WV_AutoErlAnfMitAusgangDatummodus : int {
            Erfassung = 0,
            ErsterWarenausgang = 1,
            LetzterWarenausgang = 2
        }

        //Konstruktor
        public AI_BackOfficeSettings(string IniDatei) {
            this.m_strIniDatei = IniDatei;
            // The using block disposes the AI_Einstellungen object as soon as the flag has been
            // read.
            using(MiroRo.Misc.AI_Einstellungen objEinstellungen = new MiroRo.Misc.AI_Einstellungen()) {
                this.m_bSalamander = objEinstellungen.getSalamander();
            }
            // Sets the defaults and builds the mandant dictionary, so the object is usable before
            // leseINI is ever called.
            this.reset();
        }

        //Reset (Default-Werte)
        public void reset() {
            //Allgemein
            this.m_iMonatGeschaeftsjahresbeginn = 1;
            this.m_iGeschaeftsjahrPlusEins = 0;
            //Verkauf
            this.m_iVK_MonatsabschlussBeachten = 1;
            this.m_iVK_FehlerBuchen = 30;
            this.m_iVK_FehlerhafteVerkaeufeBuchen = 0;
            this.m_iVK_VerkaufZuRuecknahmeSuchen = 1;
            this.m_iVK_FehlerhafteRuecknahmenBuchen = 0;
            this.m_iVK_FehlerhafteReklamationenBuchen = 1;
            this.m_iVK_PraemieVonKasse = 0;
            this.m_iVK_WVBeiUmsatzAlternativFil = 0;
            this.m_iVK_BestandskorrekturBeiFehlbestand = 0;
            this.m_strVK_IArtNrFuerArtikelUnbekannt = String.Empty;
            this.m_iVK_FalscheGroesseAufKleinsteBuchen = 0;
            this.m_iVK_RedGrundGratisartikel = 0;
            // With m_bSalamander true the default is 0 (off), otherwise 1 (on); every mandant
            // record copies this value below.
            this.m_iVK_KundenumsatzBuchen = m_bSalamander ? 0 : 1;
            this.m_iVK_KundenumsatzStandardNr = 0;
            this.m_iVK_PersonalkaufBuchen = 1;
            this.m_strVK_PersonalkaufKundenNr = String.Empty;
            //Wareneingang
            this.m_iWE_MonatsabschlussBeachten = 1;
            this.m_iWE_FehlerBuchen = 30;
            this.m_iWE_TageBuchen = 0;
            this.m_iWE_MitDispo = 1;
            this.m_iWE_DispopreisArtikelUebernehmen = 1;
            this.m_iWE_NurSaisonAendern = 0;
            this.m_iWE_ModusUeberlieferung = WE_ModusUeberlieferungModus.OhneDispo;
            this.m_iWE_TageUeberschreitungLT = 0;
            //Warenverschiebung
            this.m_iWV_MonatsabschlussBeachten = 1;
            this.m_iWV_FehlerBuchen = 30;
            this.m_iWV_TageBuchen = 0;
            this.m_iWV_UmlagerungOhneBestandBuchen = 0;
            this.m_iWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen = 0;
            this.m_iWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen = 0;
            this.m_iWV_BestandAusAlternativFilialen = WV_BestandAusAlternativFilialenModus.NichtBeruecksichtigen;
            // Built-in defaults: 14 and 30 for the two day counts and ErsterWarenausgang for the
            // date mode. Every mandant record copies them until leseINI overrides them.
            this.m_iWV_AutoErlAnfOhneAusgangTage = 14;
            this.m_iWV_AutoErlAnfMitAusgangTage = 30;
            this.m_iWV_AutoErlAnfMitAusgangDatum = WV_AutoErlAnfMitAusgangDatummodus.ErsterWarenausgang;

            // A new dictionary, not a cleared one, so a list earlier returned by Mandanten still
            // holds the old keys.
            dictMandantenSettings = new Dictionary<String, MandantenSettings>();
            // One record per mandant that getObjList returns. Dictionary.Add throws if two
            // mandants return the same number, and a null number throws as well.
            foreach(MiroRo.Basisdaten.AI_Mandant objMandant in MiroRo.Basisdaten.AI_Mandant.getObjList()) {
                String strMandant = objMandant.getNummer();
                MandantenSettings objSettings = new MandantenSettings();
                objSettings.m_strMandant = strMandant;
                // The globals were assigned just above, so each record starts with the defaults,
                // not with any value read earlier from the INI file.
                objSettings.m_iVK_KundenumsatzBuchen = this.m_iVK_KundenumsatzBuchen;
                objSettings.m_iVK_KundenumsatzStandardNr = this.m_iVK_KundenumsatzStandardNr;
                objSettings.m_iVK_PersonalkaufBuchen = this.m_iVK_PersonalkaufBuchen;
                objSettings.m_strVK_PersonalkaufKundenNr = this.m_strVK_PersonalkaufKundenNr;
                objSettings.m_iWV_AutoErlAnfOhneAusgangTage = this.m_iWV_AutoErlAnfOhneAusgangTage;
                objSettings.m_iWV_AutoErlAnfMitAusgangTage = this.m_iWV_AutoErlAnfMitAusgangTage;
                objSettings.m_iWV_AutoErlAnfMitAusgangDatum = this.m_iWV_AutoErlAnfMitAusgangDatum;

                // The key is the mandant number, the same string the get/set methods and the INI
                // section names use.
                this.dictMandantenSettings.Add(strMandant, objSettings);
            }
        }

        //allgemeine Einstellungen
        public int MonatGeschaeftsjahresbeginn { get { return this.m_iMonatGeschaeftsjahresbeginn; } set { this.m_iMonatGeschaeftsjahresbeginn = value; } }
        /// <summary>
        /// Boolean view of an int field: true for any non-zero value; setting it stores 1 or 0.
        /// </summary>
        public Boolean GeschaeftsjahrPlusEins { get { return (this.m_iGeschaeftsjahrPlusEins != 0); } set { this.m_iGeschaeftsjahrPlusEins = value ? 1 : 0; } }

        //Verkauf
        public Boolean VK_MonatsabschlussBeachten { get { return (this.m_iVK_MonatsabschlussBeachten != 0); } set { this.m_iVK_MonatsabschlussBeachten = value ? 1 : 0; } }
        /// <summary>
        /// Plain int pass-through with no range check; the default is 30.
        /// </summary>
        public int VK_FehlerBuchen { get { return this.m_iVK_FehlerBuchen; } set { this.m_iVK_FehlerBuchen = value; } }
        public Boolean VK_FehlerhafteVerkaeufeBuchen { get { return (this.m_iVK_FehlerhafteVerkaeufeBuchen != 0); } set { this.m_iVK_FehlerhafteVerkaeufeBuchen = value ? 1 : 0; } }
        public Boolean VK_VerkaufZuRuecknahmeSuchen { get { return (this.m_iVK_VerkaufZuRuecknahmeSuchen != 0); } set { this.m_iVK_VerkaufZuRuecknahmeSuchen = value ? 1 : 0; } }
        public Boolean VK_FehlerhafteRuecknahmenBuchen { get { return (this.m_iVK_FehlerhafteRuecknahmenBuchen != 0); } set { this.m_iVK_FehlerhafteRuecknahmenBuchen = value ? 1 : 0; } }
        public Boolean VK_FehlerhafteReklamationenBuchen { get { return (this.m_iVK_FehlerhafteReklamationenBuchen != 0); } set { this.m_iVK_FehlerhafteReklamationenBuchen = value ? 1 : 0; } }
        public Boolean VK_PraemieVonKasse { get { return (this.m_iVK_PraemieVonKasse != 0); } set { this.m_iVK_PraemieVonKasse = value ? 1 : 0; } }
        public Boolean VK_WVBeiUmsatzAlternativFil { get { return (this.m_iVK_WVBeiUmsatzAlternativFil != 0); } set { this.m_iVK_WVBeiUmsatzAlternativFil = value ? 1 : 0; } }
        public Boolean VK_BestandskorrekturBeiFehlbestand { get { return (this.m_iVK_BestandskorrekturBeiFehlbestand != 0); } set { this.m_iVK_BestandskorrekturBeiFehlbestand = value ? 1 : 0; } }
        public String VK_IArtNrFuerArtikelUnbekannt { get { return this.m_strVK_IArtNrFuerArtikelUnbekannt; } set { this.m_strVK_IArtNrFuerArtikelUnbekannt = value; } }
        public Boolean VK_FalscheGroesseAufKleinsteBuchen { get { return (this.m_iVK_FalscheGroesseAufKleinsteBuchen != 0); } set { this.m_iVK_FalscheGroesseAufKleinsteBuchen = value ? 1 : 0; } }
        /// <summary>
        /// Values outside 0 to 99 are replaced by 0: setting 42 stores 42, while setting 150 or -1
        /// stores 0.
        /// </summary>
        public int VK_RedGrundGratisartikel { get { return this.m_iVK_RedGrundGratisartikel; } set { this.m_iVK_RedGrundGratisartikel = value >= 0 && value <= 99 ? value : 0; } }
        /// <summary>
        /// Changes only the global value. Existing mandant records keep their own copies; to change
        /// a mandant, use setVK_KundenumsatzBuchen.
        /// </summary>
        public Boolean VK_KundenumsatzBuchen { get { return (this.m_iVK_KundenumsatzBuchen != 0); } set { this.m_iVK_KundenumsatzBuchen = value ? 1 : 0; } }
        /// <summary>
        /// Global value only, like VK_KundenumsatzBuchen; the per-mandant value is reached with
        /// getVK_KundenumsatzStandardNr or setVK_KundenumsatzStandardNr.
        /// </summary>
        public int VK_KundenumsatzStandardNr { get { return this.m_iVK_KundenumsatzStandardNr; } set { this.m_iVK_KundenumsatzStandardNr = value; } }
        public Boolean VK_PersonalkaufBuchen { get { return (this.m_iVK_PersonalkaufBuchen != 0); } set { this.m_iVK_PersonalkaufBuchen = value ? 1 : 0; } }
        /// <summary>
        /// Global text value only; each mandant record holds its own copy, set through
        /// setVK_PersonalkaufKundenNr.
        /// </summary>
        public String VK_PersonalkaufKundenNr { get { return this.m_strVK_PersonalkaufKundenNr; } set { this.m_strVK_PersonalkaufKundenNr = value; } }

        //Wareneingang
        public Boolean WE_MonatsabschlussBeachten { get { return (this.m_iWE_MonatsabschlussBeachten != 0); } set { this.m_iWE_MonatsabschlussBeachten = value ? 1 : 0; } }
        public int WE_FehlerBuchen { get { return this.m_iWE_FehlerBuchen; } set { this.m_iWE_FehlerBuchen = value; } }
        public int WE_TageBuchen { get { return this.m_iWE_TageBuchen; } set { this.m_iWE_TageBuchen = value; } }
        public Boolean WE_MitDispo { get { return (this.m_iWE_MitDispo != 0); } set { this.m_iWE_MitDispo = value ? 1 : 0; } }
        public Boolean WE_DispopreisArtikelUebernehmen { get { return (this.m_iWE_DispopreisArtikelUebernehmen != 0); } set { this.m_iWE_DispopreisArtikelUebernehmen = value ? 1 : 0; } }
        public Boolean WE_NurSaisonAendern { get { return (this.m_iWE_NurSaisonAendern != 0); } set { this.m_iWE_NurSaisonAendern = value ? 1 : 0; } }
        /// <summary>
        /// Accepts any value of the enum type, including ints cast to it that match no named
        /// member.
        /// </summary>
        public WE_ModusUeberlieferungModus WE_ModusUeberlieferung { get { return this.m_iWE_ModusUeberlieferung; } set { this.m_iWE_ModusUeberlieferung = value; } }
        public int WE_TageUeberschreitungLT { get { return this.m_iWE_TageUeberschreitungLT; } set { this.m_iWE_TageUeberschreitungLT = value; } }
        //Warenverschiebung
        public Boolean WV_MonatsabschlussBeachten { get { return (this.m_iWV_MonatsabschlussBeachten != 0); } set { this.m_iWV_MonatsabschlussBeachten = value ? 1 : 0; } }
        public int WV_FehlerBuchen { get { return this.m_iWV_FehlerBuchen; } set { this.m_iWV_FehlerBuchen = value; } }
        public int WV_TageBuchen { get { return this.m_iWV_TageBuchen; } set { this.m_iWV_TageBuchen = value; } }
        public Boolean WV_UmlagerungOhneBestandBuchen { get { return (this.m_iWV_UmlagerungOhneBestandBuchen != 0); } set { this.m_iWV_UmlagerungOhneBestandBuchen = value ? 1 : 0; } }
        public Boolean WV_BestaetigungAnnahmeAnforderungOhneBestandBuchen { get { return (this.m_iWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen != 0); } set { this.m_iWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen = value ? 1 : 0; } }
        public Boolean WV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen { get { return (this.m_iWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen != 0); } set { this.m_iWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen = value ? 1 : 0; } }
        public WV_BestandAusAlternativFilialenModus WV_BestandAusAlternativFilialen { get { return this.m_iWV_BestandAusAlternativFilialen; } set { this.m_iWV_BestandAusAlternativFilialen = value; } }

        /// <summary>
        /// ToList builds a new list on each call, so changing the returned list does not add or
        /// remove mandants here.
        /// </summary>
        public List<String> Mandanten { get { return this.dictMandantenSettings.Keys.ToList<String>(); } }
        /// <summary>
        /// These three properties change only the global values; mandant records are changed
        /// through the set methods that take a mandant number.
        /// </summary>
        public int WV_AutoErlAnfOhneAusgangTage { get { return m_iWV_AutoErlAnfOhneAusgangTage; } set { m_iWV_AutoErlAnfOhneAusgangTage = value; } }
        public int WV_AutoErlAnfMitAusgangTage { get { return m_iWV_AutoErlAnfMitAusgangTage; } set { m_iWV_AutoErlAnfMitAusgangTage = value; } }
        public WV_AutoErlAnfMitAusgangDatummodus WV_AutoErlAnfMitAusgangDatum { get { return m_iWV_AutoErlAnfMitAusgangDatum; } set { m_iWV_AutoErlAnfMitAusgangDatum = value; } }

        /// <summary>
        /// Returns the mandant's own value if the number is a key; otherwise the global value. For
        /// example, an unknown number "99" yields the global value, 14 after reset. A null number
        /// throws in ContainsKey.
        /// </summary>
        public int getWV_AutoErlAnfOhneAusgangTage(String strMandant) {
            if(dictMandantenSettings.ContainsKey(strMandant))
                return dictMandantenSettings[strMandant].m_iWV_AutoErlAnfOhneAusgangTage;
            return m_iWV_AutoErlAnfOhneAusgangTage;
        }

        /// <summary>
        /// Writes only to an existing mandant record and returns true. For an unknown number it
        /// returns false and neither adds a record nor changes the global value.
        /// </summary>
        public bool setWV_AutoErlAnfOhneAusgangTage(String strMandant, int iWV_AutoErlAnfOhneAusgangTage) {
            if(dictMandantenSettings.ContainsKey(strMandant)) {
                dictMandantenSettings[strMandant].m_iWV_AutoErlAnfOhneAusgangTage = iWV_AutoErlAnfOhneAusgangTage;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Same lookup and fallback as getWV_AutoErlAnfOhneAusgangTage, for the day count of the
        /// variant with goods issue.
        /// </summary>
        public int getWV_AutoErlAnfMitAusgangTage(String strMandant) {
            if(dictMandantenSettings.ContainsKey(strMandant))
                return dictMandantenSettings[strMandant].m_iWV_AutoErlAnfMitAusgangTage;
            return m_iWV_AutoErlAnfMitAusgangTage;
        }

        /// <summary>
        /// Returns false and changes nothing when the mandant is not in the dictionary.
        /// </summary>
        public bool setWV_AutoErlAnfMitAusgangTage(String strMandant, int iWV_AutoErlAnfMitAusgangTage) {
            if(dictMandantenSettings.ContainsKey(strMandant)) {
                dictMandantenSettings[strMandant].m_iWV_AutoErlAnfMitAusgangTage = iWV_AutoErlAnfMitAusgangTage;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the mandant's date mode, or the global mode for an unknown mandant;
        /// ErsterWarenausgang after reset.
        /// </summary>
        public WV_AutoErlAnfMitAusgangDatummodus getWV_AutoErlAnfMitAusgangDatum(String strMandant) {
            if(dictMandantenSettings.ContainsKey(strMandant))
                return dictMandantenSettings[strMandant].m_iWV_AutoErlAnfMitAusgangDatum;
            return m_iWV_AutoErlAnfMitAusgangDatum;
        }

        /// <summary>
        /// Stores the mode only in an existing mandant record; the return value tells whether the
        /// mandant was found.
        /// </summary>
        public bool setWV_AutoErlAnfMitAusgangDatum(String strMandant, WV_AutoErlAnfMitAusgangDatummodus iWV_AutoErlAnfMitAusgangDatum) {
            if(dictMandantenSettings.ContainsKey(strMandant)) {
                dictMandantenSettings[strMandant].m_iWV_AutoErlAnfMitAusgangDatum = iWV_AutoErlAnfMitAusgangDatum;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Converts the mandant's stored int to a boolean the same way the global property does:
        /// any non-zero value is true.
        /// </summary>
        public Boolean getVK_KundenumsatzBuchen(String strMandant) {
            if(dictMandantenSettings.ContainsKey(strMandant))
                return (dictMandantenSettings[strMandant].m_iVK_KundenumsatzBuchen != 0);
            return (this.m_iVK_KundenumsatzBuchen != 0);
        }

        /// <summary>
        /// Falls back to the global number, 0 after reset, when the mandant is unknown.
        /// </summary>
        public int getVK_KundenumsatzStandardNr(String strMandant) {
            if(dictMandantenSettings.ContainsKey(strMandant))
                return dictMandantenSettings[strMandant].m_iVK_KundenumsatzStandardNr;
            return m_iVK_KundenumsatzStandardNr;
        }

        /// <summary>
        /// Stores 1 or 0 in the mandant record, so the value written to the INI file is always
        /// normalised.
        /// </summary>
        public Boolean setVK_KundenumsatzBuchen(String strMandant, Boolean bVK_KundenumsatzBuchen) {
            if(dictMandantenSettings.ContainsKey(strMandant)) {
                dictMandantenSettings[strMandant].m_iVK_KundenumsatzBuchen = (bVK_KundenumsatzBuchen ? 1 : 0);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Only known mandants can be changed; false means no record exists for that number.
        /// </summary>
        public Boolean setVK_KundenumsatzStandardNr(String strMandant, int iVK_KundenumsatzStandardNr) {
            if(dictMandantenSettings.ContainsKey(strMandant)) {
                dictMandantenSettings[strMandant].m_iVK_KundenumsatzStandardNr = iVK_KundenumsatzStandardNr;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Any non-zero stored value reads as true, both for the mandant record and for the global
        /// fallback.
        /// </summary>
        public bool getVK_PersonalkaufBuchen(String strMandant) {
            if(dictMandantenSettings.ContainsKey(strMandant))
                return (dictMandantenSettings[strMandant].m_iVK_PersonalkaufBuchen != 0);
            return (this.m_iVK_PersonalkaufBuchen != 0);
        }

        /// <summary>
        /// Stores 1 or 0 in an existing mandant record; returns false for an unknown mandant.
        /// </summary>
        public bool setVK_PersonalkaufBuchen(String strMandant, bool bVK_PersonalkaufBuchen) {
            if(dictMandantenSettings.ContainsKey(strMandant)) {
                dictMandantenSettings[strMandant].m_iVK_PersonalkaufBuchen = (bVK_PersonalkaufBuchen ? 1 : 0);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the mandant's customer number text, or the global one (empty after reset) when
        /// the mandant is unknown.
        /// </summary>
        public String getVK_PersonalkaufKundenNr(String strMandant) {
            if(dictMandantenSettings.ContainsKey(strMandant))
                return dictMandantenSettings[strMandant].m_strVK_PersonalkaufKundenNr;
            return m_strVK_PersonalkaufKundenNr;
        }

        /// <summary>
        /// Assigns the string as given, including null, to an existing mandant record.
        /// </summary>
        public bool setVK_PersonalkaufKundenNr(String strMandant, String strVK_PersonalkaufKundenNr) {
            if(dictMandantenSettings.ContainsKey(strMandant)) {
                dictMandantenSettings[strMandant].m_strVK_PersonalkaufKundenNr = strVK_PersonalkaufKundenNr;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Switches to another INI path and reloads, but only when the path differs or bForceReload
        /// is set.
        /// </summary>
        public bool leseINI(String strIniDatei, bool bForceReload) {
            // The single | evaluates both operands; the result is true when the path changed or a
            // reload is forced.
            if(m_strIniDatei != strIniDatei | bForceReload) {
                // The new path is stored before reading, so it stays set even if the read then
                // fails.
                m_strIniDatei = strIniDatei;
                return leseINI();
            }
            // False here means nothing was done, which the caller cannot tell apart from a failed
            // read.
            return false;
        }

        //INI-Datei lesen
        public bool leseINI() {
            //erst einmal initialisieren
            this.reset();
            // A null path passes the first test, but File.Exists returns false for null, so that
            // case also ends in the else branch with defaults and false.
            if((m_strIniDatei != String.Empty) && (System.IO.File.Exists(this.m_strIniDatei))) {
                try {
                    //Einstellungen lesen
                    ////Allgemein
                    //Geschäftsjahr
                    this.m_iMonatGeschaeftsjahresbeginn = MiroRoNET.GetIni("Allgemein", "MonatGeschaeftsjahresbeginn", this.m_iMonatGeschaeftsjahresbeginn, this.m_strIniDatei);
                    this.m_iGeschaeftsjahrPlusEins = MiroRoNET.GetIni("Allgemein", "GeschaeftsjahrPlusEins", this.m_iGeschaeftsjahrPlusEins, this.m_strIniDatei);
                    ////Verkauf                    
                    this.m_iVK_MonatsabschlussBeachten = MiroRoNET.GetIni("Verkauf", "MonatsabschlussBeachten", this.m_iVK_MonatsabschlussBeachten, this.m_strIniDatei);
                    this.m_iVK_FehlerBuchen = MiroRoNET.GetIni("Verkauf", "FehlerBuchen", this.m_iVK_FehlerBuchen, this.m_strIniDatei);
                    this.m_iVK_FehlerhafteVerkaeufeBuchen = MiroRoNET.GetIni("Verkauf", "FehlerhafteVerkaeufeBuchen", this.m_iVK_FehlerhafteVerkaeufeBuchen, this.m_strIniDatei);
                    this.m_iVK_VerkaufZuRuecknahmeSuchen = MiroRoNET.GetIni("Verkauf", "VerkaufZuRuecknahmeSuchen", this.m_iVK_VerkaufZuRuecknahmeSuchen, this.m_strIniDatei);
                    this.m_iVK_FehlerhafteRuecknahmenBuchen = MiroRoNET.GetIni("Verkauf", "FehlerhafteRuecknahmenBuchen", this.m_iVK_FehlerhafteRuecknahmenBuchen, this.m_strIniDatei);
                    this.m_iVK_FehlerhafteReklamationenBuchen = MiroRoNET.GetIni("Verkauf", "FehlerhafteReklamationenBuchen", this.m_iVK_FehlerhafteReklamationenBuchen, this.m_strIniDatei);
                    this.m_iVK_PraemieVonKasse = MiroRoNET.GetIni("Verkauf", "PraemieVonKasse", this.m_iVK_PraemieVonKasse, this.m_strIniDatei);
                    this.m_iVK_WVBeiUmsatzAlternativFil = MiroRoNET.GetIni("Verkauf", "WVBeiUmsatzAlternativFil", this.m_iVK_WVBeiUmsatzAlternativFil, this.m_strIniDatei);
                    this.m_iVK_BestandskorrekturBeiFehlbestand = MiroRoNET.GetIni("Verkauf", "BestandskorrekturBeiFehlbestand", this.m_iVK_BestandskorrekturBeiFehlbestand, this.m_strIniDatei);
                    this.m_strVK_IArtNrFuerArtikelUnbekannt = MiroRoNET.GetIni("Verkauf", "IArtNrFuerArtikelUnbekannt", this.m_strVK_IArtNrFuerArtikelUnbekannt, this.m_strIniDatei);
                    this.m_iVK_FalscheGroesseAufKleinsteBuchen = MiroRoNET.GetIni("Verkauf", "FalscheGroesseAufKleinsteBuchen", this.m_iVK_FalscheGroesseAufKleinsteBuchen, this.m_strIniDatei);
                    // Assigned directly, so a value from the file is not limited to 0 to 99 the
                    // way the property setter limits it.
                    this.m_iVK_RedGrundGratisartikel = MiroRoNET.GetIni("Verkauf", "RedGrundGratisartikel", this.m_iVK_RedGrundGratisartikel, this.m_strIniDatei);
                    this.m_iVK_KundenumsatzBuchen = MiroRoNET.GetIni("Verkauf", "KundenumsatzBuchen", this.m_iVK_KundenumsatzBuchen, this.m_strIniDatei);
                    this.m_iVK_KundenumsatzStandardNr = MiroRoNET.GetIni("Verkauf", "KundenumsatzStandardNr", this.m_iVK_KundenumsatzStandardNr, this.m_strIniDatei);
                    this.m_iVK_PersonalkaufBuchen = MiroRoNET.GetIni("Verkauf", "PersonalkaufBuchen", this.m_iVK_PersonalkaufBuchen, this.m_strIniDatei);
                    this.m_strVK_PersonalkaufKundenNr = MiroRoNET.GetIni("Verkauf", "PersonalkaufKundenNr", this.m_strVK_PersonalkaufKundenNr, this.m_strIniDatei);
                    ////Wareneingang
                    this.m_iWE_MonatsabschlussBeachten = MiroRoNET.GetIni("Wareneingang", "MonatsabschlussBeachten", this.m_iWE_MonatsabschlussBeachten, this.m_strIniDatei);
                    this.m_iWE_FehlerBuchen = MiroRoNET.GetIni("Wareneingang", "FehlerBuchen", this.m_iWE_FehlerBuchen, this.m_strIniDatei);
                    this.m_iWE_TageBuchen = MiroRoNET.GetIni("Wareneingang", "TageBuchen", this.m_iWE_TageBuchen, this.m_strIniDatei);
                    this.m_iWE_MitDispo = MiroRoNET.GetIni("Wareneingang", "MitDispo", this.m_iWE_MitDispo, this.m_strIniDatei);
                    this.m_iWE_DispopreisArtikelUebernehmen = MiroRoNET.GetIni("Wareneingang", "DispopreisArtikelUebernehmen", this.m_iWE_DispopreisArtikelUebernehmen, this.m_strIniDatei);
                    this.m_iWE_NurSaisonAendern = MiroRoNET.GetIni("Wareneingang", "NurSaisonAendern", this.m_iWE_NurSaisonAendern, this.m_strIniDatei);
                    // The int from the file is cast straight to the enum, so a number such as 5 is
                    // kept even though no member has that value.
                    this.m_iWE_ModusUeberlieferung = (WE_ModusUeberlieferungModus) MiroRoNET.GetIni("Wareneingang", "ModusUeberlieferung", (int) this.m_iWE_ModusUeberlieferung, this.m_strIniDatei);
                    this.m_iWE_TageUeberschreitungLT = MiroRoNET.GetIni("Wareneingang", "TageUeberschreitungLT", this.m_iWE_TageUeberschreitungLT, this.m_strIniDatei);
                    ////Warenverschiebung
                    this.m_iWV_MonatsabschlussBeachten = MiroRoNET.GetIni("Warenverschiebung", "MonatsabschlussBeachten", this.m_iWV_MonatsabschlussBeachten, this.m_strIniDatei);
                    this.m_iWV_FehlerBuchen = MiroRoNET.GetIni("Warenverschiebung", "FehlerBuchen", this.m_iWV_FehlerBuchen, this.m_strIniDatei);
                    this.m_iWV_TageBuchen = MiroRoNET.GetIni("Warenverschiebung", "TageBuchen", this.m_iWV_TageBuchen, this.m_strIniDatei);
                    this.m_iWV_UmlagerungOhneBestandBuchen = MiroRoNET.GetIni("Warenverschiebung", "UmlagerungOhneBestandBuchen", this.m_iWV_UmlagerungOhneBestandBuchen, this.m_strIniDatei);
                    this.m_iWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen = MiroRoNET.GetIni("Warenverschiebung", "BestaetigungAnnahmeAnforderungOhneBestandBuchen", this.m_iWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen, this.m_strIniDatei);
                    this.m_iWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen = MiroRoNET.GetIni("Warenverschiebung", "BestaetigungAnnahmeUmlagerungOhneBestandBuchen", this.m_iWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen, this.m_strIniDatei);
                    // The same direct cast as ModusUeberlieferung; 0 from the file gives
                    // NichtBeruecksichtigen, which is also Aus.
                    this.m_iWV_BestandAusAlternativFilialen = (WV_BestandAusAlternativFilialenModus) MiroRoNET.GetIni("Warenverschiebung", "BestandAusAlternativFilialen", (int) this.m_iWV_BestandAusAlternativFilialen, this.m_strIniDatei);
                    this.m_iWV_AutoErlAnfOhneAusgangTage = MiroRoNET.GetIni("Warenverschiebung", "AutoErlAnfOhneAusgangTage", this.m_iWV_AutoErlAnfOhneAusgangTage, this.m_strIniDatei);
                    this.m_iWV_AutoErlAnfMitAusgangTage = MiroRoNET.GetIni("Warenverschiebung", "AutoErlAnfMitAusgangTage", this.m_iWV_AutoErlAnfMitAusgangTage, this.m_strIniDatei);

                    //mandantenabhängige Einstellungen lesen
                    this.m_iWV_AutoErlAnfMitAusgangDatum = (WV_AutoErlAnfMitAusgangDatummodus) MiroRoNET.GetIni("Warenverschiebung", "AutoErlAnfMitAusgangDatum", (int) this.m_iWV_AutoErlAnfMitAusgangDatum, this.m_strIniDatei);

                    // Only fields of the record objects are assigned, not dictionary entries, so
                    // enumerating Keys while doing this is allowed.
                    foreach(String strMand in this.dictMandantenSettings.Keys) {
                        // The section name is the base name followed by the mandant number: for
                        // mandant "01" the key is looked up in section "Verkauf01", with the
                        // global KundenumsatzBuchen read above as the default.
                        dictMandantenSettings[strMand].m_iVK_KundenumsatzBuchen = MiroRoNET.GetIni("Verkauf" + strMand, "KundenumsatzBuchen", this.m_iVK_KundenumsatzBuchen, this.m_strIniDatei);
                        dictMandantenSettings[strMand].m_iVK_KundenumsatzStandardNr = MiroRoNET.GetIni("Verkauf" + strMand, "KundenumsatzStandardNr", this.m_iVK_KundenumsatzStandardNr, this.m_strIniDatei);
                        dictMandantenSettings[strMand].m_iVK_PersonalkaufBuchen = MiroRoNET.GetIni("Verkauf" + strMand, "PersonalkaufBuchen", this.m_iVK_PersonalkaufBuchen, this.m_strIniDatei);
                        // Uses the VK_PersonalkaufKundenNr property as the default, which returns
                        // the same global field as the other lines use.
                        dictMandantenSettings[strMand].m_strVK_PersonalkaufKundenNr = MiroRoNET.GetIni("Verkauf" + strMand, "PersonalkaufKundenNr", this.VK_PersonalkaufKundenNr, this.m_strIniDatei);
                        // Warenverschiebung values come from sections such as
                        // "Warenverschiebung01", each falling back to the matching global value
                        // read above.
                        dictMandantenSettings[strMand].m_iWV_AutoErlAnfOhneAusgangTage = MiroRoNET.GetIni("Warenverschiebung" + strMand, "AutoErlAnfOhneAusgangTage", this.m_iWV_AutoErlAnfOhneAusgangTage, this.m_strIniDatei);
                        dictMandantenSettings[strMand].m_iWV_AutoErlAnfMitAusgangTage = MiroRoNET.GetIni("Warenverschiebung" + strMand, "AutoErlAnfMitAusgangTage", this.m_iWV_AutoErlAnfMitAusgangTage, this.m_strIniDatei);
                        dictMandantenSettings[strMand].m_iWV_AutoErlAnfMitAusgangDatum = (WV_AutoErlAnfMitAusgangDatummodus) MiroRoNET.GetIni("Warenverschiebung" + strMand, "AutoErlAnfMitAusgangDatum", (int) this.m_iWV_AutoErlAnfMitAusgangDatum, this.m_strIniDatei);
                    }
                    // All global and per-mandant values have now been replaced by file contents or
                    // kept at their defaults.
                    return true;
                } catch {
                    return false;
                }
            } else {
                // Path empty or file absent: the object holds only the defaults from reset.
                return false;
            }
        }

        //INI-Datei schreiben
        public bool schreibeINI() {
            // An empty path is rejected here; a null path passes this test but then fails in
            // File.Create, which throws, so the catch returns false.
            if(m_strIniDatei != String.Empty) {
                try {
                    //Datei anlegen, falls sie nicht existiert
                    if(!System.IO.File.Exists(this.m_strIniDatei)) {
                        // File.Create returns an open FileStream; closing it right away releases
                        // the file so the SetIni calls below can write to it.
                        System.IO.File.Create(this.m_strIniDatei).Close();
                    }

                    //Einstellungen schreiben
                    ////Allgemein
                    MiroRoNET.SetIni(this.m_iMonatGeschaeftsjahresbeginn, "Allgemein", "MonatGeschaeftsjahresbeginn", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iGeschaeftsjahrPlusEins, "Allgemein", "GeschaeftsjahrPlusEins", this.m_strIniDatei);
                    ////Verkauf                    
                    MiroRoNET.SetIni(this.m_iVK_MonatsabschlussBeachten, "Verkauf", "MonatsabschlussBeachten", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iVK_FehlerBuchen, "Verkauf", "FehlerBuchen", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iVK_FehlerhafteVerkaeufeBuchen, "Verkauf", "FehlerhafteVerkaeufeBuchen", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iVK_VerkaufZuRuecknahmeSuchen, "Verkauf", "VerkaufZuRuecknahmeSuchen", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iVK_FehlerhafteRuecknahmenBuchen, "Verkauf", "FehlerhafteRuecknahmenBuchen", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iVK_FehlerhafteReklamationenBuchen, "Verkauf", "FehlerhafteReklamationenBuchen", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iVK_PraemieVonKasse, "Verkauf", "PraemieVonKasse", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iVK_WVBeiUmsatzAlternativFil, "Verkauf", "WVBeiUmsatzAlternativFil", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iVK_BestandskorrekturBeiFehlbestand, "Verkauf", "BestandskorrekturBeiFehlbestand", this.m_strIniDatei);
                    // The string field is written as it stands; with the default it is an empty
                    // string.
                    MiroRoNET.SetIni(this.m_strVK_IArtNrFuerArtikelUnbekannt, "Verkauf", "IArtNrFuerArtikelUnbekannt", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iVK_FalscheGroesseAufKleinsteBuchen, "Verkauf", "FalscheGroesseAufKleinsteBuchen", this.m_strIniDatei);
                    // The field is written as held, so a value that was loaded from the file
                    // outside 0 to 99 is written back unchanged.
                    MiroRoNET.SetIni(this.m_iVK_RedGrundGratisartikel, "Verkauf", "RedGrundGratisartikel", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iVK_KundenumsatzBuchen, "Verkauf", "KundenumsatzBuchen", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iVK_KundenumsatzStandardNr, "Verkauf", "KundenumsatzStandardNr", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iVK_PersonalkaufBuchen, "Verkauf", "PersonalkaufBuchen", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_strVK_PersonalkaufKundenNr, "Verkauf", "PersonalkaufKundenNr", this.m_strIniDatei);
                    ////Wareneingang
                    MiroRoNET.SetIni(this.m_iWE_MonatsabschlussBeachten, "Wareneingang", "MonatsabschlussBeachten", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iWE_FehlerBuchen, "Wareneingang", "FehlerBuchen", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iWE_TageBuchen, "Wareneingang", "TageBuchen", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iWE_MitDispo, "Wareneingang", "MitDispo", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iWE_DispopreisArtikelUebernehmen, "Wareneingang", "DispopreisArtikelUebernehmen", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iWE_NurSaisonAendern, "Wareneingang", "NurSaisonAendern", this.m_strIniDatei);
                    // Enums are written as their int values so leseINI can cast them back.
                    MiroRoNET.SetIni((int) this.m_iWE_ModusUeberlieferung, "Wareneingang", "ModusUeberlieferung", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iWE_TageUeberschreitungLT, "Wareneingang", "TageUeberschreitungLT", this.m_strIniDatei);
                    ////Warenverschiebung
                    MiroRoNET.SetIni(this.m_iWV_MonatsabschlussBeachten, "Warenverschiebung", "MonatsabschlussBeachten", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iWV_FehlerBuchen, "Warenverschiebung", "FehlerBuchen", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iWV_TageBuchen, "Warenverschiebung", "TageBuchen", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iWV_UmlagerungOhneBestandBuchen, "Warenverschiebung", "UmlagerungOhneBestandBuchen", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen, "Warenverschiebung", "BestaetigungAnnahmeAnforderungOhneBestandBuchen", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen, "Warenverschiebung", "BestaetigungAnnahmeUmlagerungOhneBestandBuchen", this.m_strIniDatei);
                    MiroRoNET.SetIni((int) this.m_iWV_BestandAusAlternativFilialen, "Warenverschiebung", "BestandAusAlternativFilialen", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iWV_AutoErlAnfOhneAusgangTage, "Warenverschiebung", "AutoErlAnfOhneAusgangTage", this.m_strIniDatei);
                    MiroRoNET.SetIni(this.m_iWV_AutoErlAnfMitAusgangTage, "Warenverschiebung", "AutoErlAnfMitAusgangTage", this.m_strIniDatei);

                    //mandantenabhängige Einstellungen schreiben
                    MiroRoNET.SetIni((int) this.m_iWV_AutoErlAnfMitAusgangDatum, "Warenverschiebung", "AutoErlAnfMitAusgangDatum", this.m_strIniDatei);

                    // Writes one Verkauf and one Warenverschiebung section per mandant currently
                    // in the dictionary; a mandant that is no longer listed keeps its old sections
                    // in the file untouched.
                    foreach(String strMand in this.dictMandantenSettings.Keys) {

                        // For mandant "01" this writes KundenumsatzBuchen into section
                        // "Verkauf01", the same name leseINI reads from.
                        MiroRoNET.SetIni(dictMandantenSettings[strMand].m_iVK_KundenumsatzBuchen, "Verkauf" + strMand, "KundenumsatzBuchen", this.m_strIniDatei);
                        MiroRoNET.SetIni(dictMandantenSettings[strMand].m_iVK_KundenumsatzStandardNr, "Verkauf" + strMand, "KundenumsatzStandardNr", this.m_strIniDatei);
                        MiroRoNET.SetIni(dictMandantenSettings[strMand].m_iVK_PersonalkaufBuchen, "Verkauf" + strMand, "PersonalkaufBuchen", this.m_strIniDatei);
                        MiroRoNET.SetIni(dictMandantenSettings[strMand].m_strVK_PersonalkaufKundenNr, "Verkauf" + strMand, "PersonalkaufKundenNr", this.m_strIniDatei);
                        MiroRoNET.SetIni(dictMandantenSettings[strMand].m_iWV_AutoErlAnfOhneAusgangTage, "Warenverschiebung" + strMand, "AutoErlAnfOhneAusgangTage", this.m_strIniDatei);
                        MiroRoNET.SetIni(dictMandantenSettings[strMand].m_iWV_AutoErlAnfMitAusgangTage, "Warenverschiebung" + strMand, "AutoErlAnfMitAusgangTage", this.m_strIniDatei);
                        // The mandant's date mode is stored as an int, matching the cast in
                        // leseINI.
                        MiroRoNET.SetIni((int) dictMandantenSettings[strMand].m_iWV_AutoErlAnfMitAusgangDatum, "Warenverschiebung" + strMand, "AutoErlAnfMitAusgangDatum", this.m_strIniDatei);
                    }
                    // Every value has been handed to SetIni without an exception.
                    return true;
                } catch {
                    // Values written before the exception stay in the file; the rest keep their
                    // previous contents there.
                    return false;
                }
            } else {
                // No path is set, so nothing is written.
                return false;
            }
        }
    }
}
