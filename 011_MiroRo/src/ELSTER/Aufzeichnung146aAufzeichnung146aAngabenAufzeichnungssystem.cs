/*
 * Holds the data of one eAs and its TSE as an element of an Aufzeichnung146a message that
 * XmlSerializer and Newtonsoft.Json write, together with HIS fields for register, branch and
 * company numbers, error codes, export reasons and remarks. String setters trim their input and
 * keep the matching XmlSerializer Specified flags in step, while every HIS_*Specified getter
 * returns the one flag HIS_FelderSpecified, so the HIS elements are written or left out together.
 * check() fills the error list. The delta-export methods compare against an approved base object,
 * fill the ExportJ/ExportN reason lists and the change-info list, and set the automatic remark
 * that the preview and e-mail text methods later render. List work goes to static Aufzeichnung146a
 * helpers that receive the backing fields by ref, and the decision methods only add reasons, so
 * reasons from an earlier run stay unless resetExportJN clears them first.
 */
using System.Linq;


namespace MiroRo.ELSTER
{
    /// <summary>
    /// AnonymousType=true maps this class to an anonymous schema type in the given namespace, so
    /// XmlSerializer names no type of its own for it and uses the property names as element names.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://finkonsens.de/elster/elsternachricht/aufzeichnung146a/v1")]
    public class Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem
    {
        // INFO-Prefixe im Listenfeld Datenaenderungen - Basis bezieht sich auf die Letzte genehmigte Meldung
        private const string s_strInfoPrefix_Art                      = "Art des eAs: ";
        /// <summary>
        /// Each prefix is passed to addHIS_DatenaenderungInfo as the label of a change line and
        /// later matched with StartsWith by removeHIS_DatenaenderungInfo_eAs (ten prefixes) and
        /// removeHIS_DatenaenderungInfo_TSE (four prefixes); as written no prefix begins with
        /// another, so a line matches at most one group, and a new prefix must be added to one of
        /// those two methods or its lines are never removed.
        /// </summary>
        private const string s_strInfoPrefix_Software                 = "Software des eAs: ";
        private const string s_strInfoPrefix_SeriennummerAS           = "Seriennummer des eAs: ";
        private const string s_strInfoPrefix_Hersteller               = "Hersteller des eAs: ";
        private const string s_strInfoPrefix_Modell                   = "Modell des eAs: ";
        private const string s_strInfoPrefix_SeriennummerTSE          = "Seriennummer der TSE: ";
        private const string s_strInfoPrefix_ArtTSE                   = "Art / Bauform der TSE: ";
        private const string s_strInfoPrefix_InbetriebnahmeTSE        = "Inbetriebnahme / Aktivierung der TSE: ";
        /// <summary>
        /// The escaped quotes put a quoted literal into the label; getInfoTextTSE and both preview
        /// methods write the same wording as their own literals instead of using these constants,
        /// so a wording change has to be made in all of them.
        /// </summary>
        private const string s_strInfoPrefix_BSIID                    = "BSI-Zertifizierungs-ID der TSE: \"BSI-K-TR-\": ";
        private const string s_strInfoPrefix_AnschaffungAS            = "Anschaffung des eAs: ";
        private const string s_strInfoPrefix_InbetriebnahmeAS         = "Inbetriebnahme des eAs: ";
        private const string s_strInfoPrefix_AusserbetriebnahmeAS     = "Außerbetriebnahme des eAs: ";
        private const string s_strInfoPrefix_GrundAusserbetriebnahme  = "Grund der Außerbetriebnahme des eAs: ";
        private const string s_strInfoPrefix_Bemerkungen              = "Bemerkungen zum eAs: ";


        /// <summary>
        /// 0 is the unset value for the eAs kind: check() reports it both as a missing mandatory
        /// field and as outside the accepted range 1 to 6.
        /// </summary>
        private int artField;

        /// <summary>
        /// All string fields start as "" and every setter stores value.Trim(), so they stay
        /// non-null; the code throughout relies on that when it tests emptiness with !=
        /// string.Empty instead of string.IsNullOrEmpty.
        /// </summary>
        private string softwareField = "";
        private string seriennummerASField = "";
        private string herstellerField = "";
        private string modellField = "";
        private string seriennummerTSEField = "";
        /// <summary>
        /// Each ...SpecifiedField backs a public XxxSpecified property, which XmlSerializer reads
        /// by name: when it is false the element Xxx is left out. The setters derive the flag from
        /// the stored value, so an input of only spaces is stored as "" and omitted.
        /// </summary>
        private bool seriennummerTSESpecifiedField;

        /// <summary>
        /// 0 means no TSE kind; the ArtTSE setter turns its Specified flag off for 0 or any
        /// negative value.
        /// </summary>
        private int artTSEField; // TR-03153: neu mit Version 1.1 (02.03.2019)
        private bool artTSESpecifiedField;

        private string inbetriebnahmeTSEField = "";
        private bool inbetriebnahmeTSESpecifiedField;

        private string bSIIDField = "";
        private bool bSIIDSpecifiedField;

        /// <summary>
        /// AnschaffungAS, like Art, Software, SeriennummerAS, Hersteller and Modell, has no
        /// Specified partner, so XmlSerializer always writes it, even when empty; check() treats
        /// all six as mandatory.
        /// </summary>
        private string anschaffungASField = "";
        private string inbetriebnahmeASField = "";
        private bool inbetriebnahmeASSpecifiedField;

        private string ausserbetriebnahmeASField = "";
        private bool ausserbetriebnahmeASSpecifiedField;

        private string grundAusserbetriebnahmeField = "";
        private bool grundAusserbetriebnahmeSpecifiedField;

        private string bemerkungenField = "";
        private bool bemerkungenSpecifiedField;


        // Felder für alle Fehlermeldungen einer Kasse und eA

        private System.Collections.Generic.List<MiroRo.ELSTER.Aufzeichnung146a.ELSTER_FehlerCode>   HIS_ListeFehlerField                  = new System.Collections.Generic.List<MiroRo.ELSTER.Aufzeichnung146a.ELSTER_FehlerCode>();
        /// <summary>
        /// SortedList keys are unique, so one code can have only one text here, and its Values come
        /// back in ascending enum order, which fixes the order of the rendered error texts.
        /// </summary>
        private System.Collections.Generic.SortedList<MiroRo.ELSTER.Aufzeichnung146a.ELSTER_FehlerCode, string>   HIS_ListeFehlerTextField              = new System.Collections.Generic.SortedList<MiroRo.ELSTER.Aufzeichnung146a.ELSTER_FehlerCode, string>();
        private System.Collections.Generic.List<string>                  HIS_ListeFehlerText4ExportInternField  = new System.Collections.Generic.List<string>();

        /// <summary>
        /// Reasons for not sending a message, held in the same three forms as the error codes;
        /// addHIS_MeldungN_Grund also takes a free text per reason.
        /// </summary>
        private System.Collections.Generic.List<MiroRo.ELSTER.Misc.ELSTER_MeldungN_Grund>             HIS_MeldungN_ListeGruendeField                = new System.Collections.Generic.List<MiroRo.ELSTER.Misc.ELSTER_MeldungN_Grund>();
        private System.Collections.Generic.SortedList<MiroRo.ELSTER.Misc.ELSTER_MeldungN_Grund, string> HIS_MeldungN_ListeGruendeTextField            = new System.Collections.Generic.SortedList<MiroRo.ELSTER.Misc.ELSTER_MeldungN_Grund, string>();
        private System.Collections.Generic.List<string>                  HIS_MeldungN_ListeGruendeText4ExportInternField = new System.Collections.Generic.List<string>();

        /// <summary>
        /// Reasons for exporting (ExportJ) and against it (ExportN); resetExportJN clears only the
        /// two code lists, while their text SortedLists and string lists keep their entries.
        /// </summary>
        private System.Collections.Generic.List<MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund>             HIS_ExportJ_ListeGruendeField                  = new System.Collections.Generic.List<MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund>();
        private System.Collections.Generic.SortedList<MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund, string> HIS_ExportJ_ListeGruendeTextField              = new System.Collections.Generic.SortedList<MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund, string>();
        private System.Collections.Generic.List<string>                  HIS_ExportJ_ListeGruendeText4ExportInternField = new System.Collections.Generic.List<string>();

        private System.Collections.Generic.List<MiroRo.ELSTER.Misc.ELSTER_ExportN_Grund>             HIS_ExportN_ListeGruendeField                  = new System.Collections.Generic.List<MiroRo.ELSTER.Misc.ELSTER_ExportN_Grund>();
        private System.Collections.Generic.SortedList<MiroRo.ELSTER.Misc.ELSTER_ExportN_Grund, string> HIS_ExportN_ListeGruendeTextField              = new System.Collections.Generic.SortedList<MiroRo.ELSTER.Misc.ELSTER_ExportN_Grund, string>();
        private System.Collections.Generic.List<string>                  HIS_ExportN_ListeGruendeText4ExportInternField = new System.Collections.Generic.List<string>();


        // eAs -- HIS-spezifische Ergänzungen


        private string  HIS_KasseNrField                            = "";
        private string  HIS_FilialNrField                           = "";
        private string  HIS_EinlagerungFilialNrField                = "";
        private string  HIS_ExportFilialNrField                     = "";
        private string  HIS_FirmaNrField                            = "";
        private string  HIS_AbwFirmaNrField                         = "";
        private string  HIS_ExportFirmaNrField                      = "";

        /// <summary>
        /// Hardware vendor and model from system info plus a manual entry;
        /// setDeltaExport_AenderungStNr_Abmeldung copies all three back from the base object when
        /// one is given.
        /// </summary>
        private string  HIS_HardwareHerstellerSysteminfoField       = "";
        private string  HIS_HardwareModellSysteminfoField           = "";
        private string  HIS_HardwareHerstellerModellManuellField    = "";

        /// <summary>
        /// HIS_TSEID moves together with the TSE fields: both fallback paths copy or clear it along
        /// with SeriennummerTSE, ArtTSE, InbetriebnahmeTSE and BSIID.
        /// </summary>
        private string  HIS_TSEIDField                              = "";
        /// <summary>
        /// Set to true only by setExportJN4DeltaExportMitBasis when it copies missing TSE data from
        /// the base; the StNr deregistration path takes it over from the base or resets it to
        /// false.
        /// </summary>
        private bool    HIS_TSEDatenFallbackJNField                 = false;

        /// <summary>
        /// Master switch behind every HIS_*Specified getter; it starts false, so by default
        /// XmlSerializer leaves out every HIS element that has such a flag.
        /// </summary>
        private bool    HIS_FelderSpecifiedField                    = false;

        /// <summary>
        /// HIS_MeldungJN marks the register as one to report and is the first test of every
        /// export-decision method; HIS_ExportJN holds the outcome of the latest decision.
        /// </summary>
        private bool    HIS_MeldungJNField                          = false;
        private bool    HIS_ExportJNField                           = false;
        /// <summary>
        /// No method here reads or writes these delta-export flags except their properties, and
        /// those are ignored by both serializers, so the values exist only in memory.
        /// </summary>
        private bool    HIS_DeltaExport_OKField                     = false;
        private bool    HIS_DeltaExport_BasisJNField                = false;
        private bool    HIS_DeltaExport_BasisMeldungJNField         = false;
        private bool    HIS_DeltaExport_BasisExportJNField          = false;



        // Input-Files - Korrektur
        private string  HIS_BemerkungenField                        = "";
        /// <summary>
        /// The automatic remark part, filled and emptied by the HIS_ExportJ_Grund4BemerkungAuto
        /// setter; setBemerkungenField merges it with HIS_BemerkungenField into the serialized
        /// Bemerkungen.
        /// </summary>
        private string  HIS_BemerkungenAutoField                    = "";

        /// <summary>
        /// Starting at LEER means the first change of the reason has no earlier automatic text to
        /// remove.
        /// </summary>
        private MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund4BemerkungAuto HIS_ExportJ_Grund4BemerkungAutoField = MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund4BemerkungAuto.LEER;

        // Anpassung der Listenfelder an Letzte genehmigte Meldung
        private System.Collections.Generic.List<string>    HIS_ListeDatenaenderungInfoField    = new System.Collections.Generic.List<string>();



        /// <summary>
        /// Stored as given without any range check; a wrong kind shows up only as an error code
        /// from check().
        /// </summary>
        public int Art
        {
            get
            {
                return this.artField;
            }
            set
            {
                this.artField = value;
            }
        }

        /// <summary>
        /// Like every trimming setter here it needs a non-null value, since value.Trim() on null
        /// throws NullReferenceException; "  abc " is stored as "abc".
        /// </summary>
        public string Software
        {
            get
            {
                return this.softwareField;
            }
            set
            {
                this.softwareField = value.Trim();
            }
        }

        public string SeriennummerAS
        {
            get
            {
                return this.seriennummerASField;
            }
            set
            {
                this.seriennummerASField = value.Trim();
            }
        }

        public string Hersteller
        {
            get
            {
                return this.herstellerField;
            }
            set
            {
                this.herstellerField = value.Trim();
            }
        }

        public string Modell
        {
            get
            {
                return this.modellField;
            }
            set
            {
                this.modellField = value.Trim();
            }
        }

        public string SeriennummerTSE
        {
            get
            {
                return this.seriennummerTSEField;
            }
            set
            {
                this.seriennummerTSEField = value.Trim();
                // The flag follows the trimmed value: " " becomes "" with SeriennummerTSESpecified
                // false, so the element is omitted, while any visible text turns it on.
                this.SeriennummerTSESpecified = (this.seriennummerTSEField != null) && (this.seriennummerTSEField != string.Empty);
            }
        }

        /// <summary>
        /// The flag itself is hidden from both serializers; it stays public and settable, but the
        /// next assignment to SeriennummerTSE recomputes it and overwrites a value set here.
        /// </summary>
        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool SeriennummerTSESpecified
        {
            get
            {
                return this.seriennummerTSESpecifiedField;
            }
            set
            {
                this.seriennummerTSESpecifiedField = value;
            }
        }

        public int ArtTSE
        {
            get
            {
                return this.artTSEField;
            }
            set
            {
                this.artTSEField = value;
                // ArtTSE 2 gives true and 0 gives false; check() tests the TSE kind range only
                // while this flag is true, so an unset kind raises no error.
                this.ArtTSESpecified = this.ArtTSE > 0;
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool ArtTSESpecified
        {
            get
            {
                return this.artTSESpecifiedField;
            }
            set
            {
                this.artTSESpecifiedField = value;
            }
        }

        public string InbetriebnahmeTSE
        {
            get
            {
                return this.inbetriebnahmeTSEField;
            }
            set
            {
                this.inbetriebnahmeTSEField = value.Trim();
                // A non-empty InbetriebnahmeTSE is what check() uses to make SeriennummerTSE and
                // BSIID mandatory.
                this.InbetriebnahmeTSESpecified = (this.inbetriebnahmeTSEField != null) && (this.inbetriebnahmeTSEField != string.Empty);
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool InbetriebnahmeTSESpecified
        {
            get
            {
                return this.inbetriebnahmeTSESpecifiedField;
            }
            set
            {
                this.inbetriebnahmeTSESpecifiedField = value;
            }
        }

        public string BSIID
        {
            get
            {
                return this.bSIIDField;
            }
            set
            {
                this.bSIIDField = value.Trim();
                // An empty BSIID is omitted from the XML and counts as an error in check() only
                // when the TSE has an activation date.
                this.BSIIDSpecified = (this.bSIIDField != null) && (this.bSIIDField != string.Empty);
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool BSIIDSpecified
        {
            get
            {
                return this.bSIIDSpecifiedField;
            }
            set
            {
                this.bSIIDSpecifiedField = value;
            }
        }

        public string AnschaffungAS
        {
            get
            {
                return this.anschaffungASField;
            }
            set
            {
                this.anschaffungASField = value.Trim();
            }
        }

        public string InbetriebnahmeAS
        {
            get
            {
                return this.inbetriebnahmeASField;
            }
            set
            {
                this.inbetriebnahmeASField = value.Trim();
                // Unlike AnschaffungAS this date is optional in the XML; when both are set,
                // check() rejects a commissioning date before the acquisition date.
                this.InbetriebnahmeASSpecified = (this.inbetriebnahmeASField != null) && (this.inbetriebnahmeASField != string.Empty);
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool InbetriebnahmeASSpecified
        {
            get
            {
                return this.inbetriebnahmeASSpecifiedField;
            }
            set
            {
                this.inbetriebnahmeASSpecifiedField = value;
            }
        }

        public string AusserbetriebnahmeAS
        {
            get
            {
                return this.ausserbetriebnahmeASField;
            }
            set
            {
                this.ausserbetriebnahmeASField = value.Trim();
                // A non-empty AusserbetriebnahmeAS is what every export-decision method reads as a
                // deregistration.
                this.AusserbetriebnahmeASSpecified = (this.ausserbetriebnahmeASField != null) && (this.ausserbetriebnahmeASField != string.Empty);
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool AusserbetriebnahmeASSpecified
        {
            get
            {
                return this.ausserbetriebnahmeASSpecifiedField;
            }
            set
            {
                this.ausserbetriebnahmeASSpecifiedField = value;
            }
        }

        public string GrundAusserbetriebnahme
        {
            get
            {
                return this.grundAusserbetriebnahmeField;
            }
            set
            {
                this.grundAusserbetriebnahmeField = value.Trim();
                // Filled together with the decommissioning date by the StNr deregistration path,
                // with a text that names the new tax number.
                this.GrundAusserbetriebnahmeSpecified = (this.grundAusserbetriebnahmeField != null) && (this.grundAusserbetriebnahmeField != string.Empty);
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool GrundAusserbetriebnahmeSpecified
        {
            get
            {
                return this.grundAusserbetriebnahmeSpecifiedField;
            }
            set
            {
                this.grundAusserbetriebnahmeSpecifiedField = value;
            }
        }

        /// <summary>
        /// Bemerkungen is the combined remark that gets serialized; setBemerkungenField rewrites
        /// its field and flag whenever HIS_Bemerkungen, HIS_BemerkungenAuto or the automatic reason
        /// changes, so a value set here directly lasts only until the next such change.
        /// </summary>
        public string Bemerkungen
        {
            get
            {
                return this.bemerkungenField;
            }
            set
            {
                this.bemerkungenField = value.Trim();
                this.BemerkungenSpecified = (this.bemerkungenField != null) && (this.bemerkungenField != string.Empty);
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool BemerkungenSpecified
        {
            get
            {
                return this.bemerkungenSpecifiedField;
            }
            set
            {
                this.bemerkungenSpecifiedField = value;
            }
        }




        /// <summary>
        /// Value equality over fourteen fields: Art, ArtTSE and twelve strings, with the manual
        /// HIS_Bemerkungen standing in for the combined Bemerkungen, so differing automatic remarks
        /// do not make two objects unequal; Specified flags, HIS numbers, HIS flags and all lists
        /// play no part.
        /// </summary>
        public bool Equals(Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem other)
        {
            // A null argument is unequal; the == operator handles nulls itself before it calls
            // this method.
            if (ReferenceEquals(null, other)) return false;
            // Each string test passes when both references are the same, including both null, or
            // when string.Equals matches ordinally, so case or accents make a difference; null
            // here against non-null there fails.
            return (this.artField.Equals(other.artField))
                && (this.softwareField == other.softwareField || this.softwareField != null && this.softwareField.Equals(other.softwareField))
                && (this.seriennummerASField == other.seriennummerASField || this.seriennummerASField != null && this.seriennummerASField.Equals(other.seriennummerASField))
                && (this.herstellerField == other.herstellerField || this.herstellerField != null && this.herstellerField.Equals(other.herstellerField))
                && (this.modellField == other.modellField || this.modellField != null && this.modellField.Equals(other.modellField))
                && (this.seriennummerTSEField == other.seriennummerTSEField || this.seriennummerTSEField != null && this.seriennummerTSEField.Equals(other.seriennummerTSEField))
                && (this.artTSEField.Equals(other.artTSEField))
                && (this.inbetriebnahmeTSEField == other.inbetriebnahmeTSEField || this.inbetriebnahmeTSEField != null && this.inbetriebnahmeTSEField.Equals(other.inbetriebnahmeTSEField))
                && (this.bSIIDField == other.bSIIDField || this.bSIIDField != null && this.bSIIDField.Equals(other.bSIIDField))
                && (this.anschaffungASField == other.anschaffungASField || this.anschaffungASField != null && this.anschaffungASField.Equals(other.anschaffungASField))
                && (this.inbetriebnahmeASField == other.inbetriebnahmeASField || this.inbetriebnahmeASField != null && this.inbetriebnahmeASField.Equals(other.inbetriebnahmeASField))
                && (this.ausserbetriebnahmeASField == other.ausserbetriebnahmeASField || this.ausserbetriebnahmeASField != null && this.ausserbetriebnahmeASField.Equals(other.ausserbetriebnahmeASField))
                && (this.grundAusserbetriebnahmeField == other.grundAusserbetriebnahmeField || this.grundAusserbetriebnahmeField != null && this.grundAusserbetriebnahmeField.Equals(other.grundAusserbetriebnahmeField))
                && (this.HIS_BemerkungenField == other.HIS_BemerkungenField || this.HIS_BemerkungenField != null && this.HIS_BemerkungenField.Equals(other.HIS_BemerkungenField))
                ;
        }




        /// <summary>
        /// After the same-reference shortcut the object is cast with as, so null or any object not
        /// of this type is unequal and the rest goes to the typed Equals.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (ReferenceEquals(null, obj)) return false;
            if (ReferenceEquals(this, obj)) return true;
            Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem other = obj as Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem;
            if (ReferenceEquals(null, other)) return false;
            return Equals(other);
        }


        /// <summary>
        /// Mixes in the same fourteen fields as Equals, so equal objects always get equal hashes;
        /// null strings are skipped on both sides alike. The arithmetic runs unchecked unless the
        /// project enables checked arithmetic, so overflow wraps instead of throwing.
        /// </summary>
        public override int GetHashCode()
        {
            int hash = 17;
            // Example: with Art 1 the hash is 17 * 23 + 1 = 392 before the first string is mixed
            // in.
            hash = hash * 23 + this.artField.GetHashCode();
            if (this.softwareField != null)
            {
                hash = hash * 23 + this.softwareField.GetHashCode();
            }
            if (this.seriennummerASField != null)
            {
                hash = hash * 23 + this.seriennummerASField.GetHashCode();
            }
            if (this.herstellerField != null)
            {
                hash = hash * 23 + this.herstellerField.GetHashCode();
            }
            if (this.modellField != null)
            {
                hash = hash * 23 + this.modellField.GetHashCode();
            }
            if (this.seriennummerTSEField != null)
            {
                hash = hash * 23 + this.seriennummerTSEField.GetHashCode();
            }
            hash = hash * 23 + this.artTSEField.GetHashCode();
            if (this.inbetriebnahmeTSEField != null)
            {
                hash = hash * 23 + this.inbetriebnahmeTSEField.GetHashCode();
            }
            if (this.bSIIDField != null)
            {
                hash = hash * 23 + this.bSIIDField.GetHashCode();
            }
            if (this.anschaffungASField != null)
            {
                hash = hash * 23 + this.anschaffungASField.GetHashCode();
            }
            if (this.inbetriebnahmeASField != null)
            {
                hash = hash * 23 + this.inbetriebnahmeASField.GetHashCode();
            }
            if (this.ausserbetriebnahmeASField != null)
            {
                hash = hash * 23 + this.ausserbetriebnahmeASField.GetHashCode();
            }
            if (this.grundAusserbetriebnahmeField != null)
            {
                hash = hash * 23 + this.grundAusserbetriebnahmeField.GetHashCode();
            }
            if (this.HIS_BemerkungenField != null)
            {
                hash = hash * 23 + this.HIS_BemerkungenField.GetHashCode();
            }
            return hash;
        }




        #region Overriden Equality Operators
        /// <summary>
        /// The same instance, or two nulls, compares equal; with exactly one null side the result
        /// is false, so left.Equals is only ever called on a non-null left.
        /// </summary>
        public static bool operator ==(Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem left, Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem right)
        {
            if (ReferenceEquals(left, right))
            {
                return true;
            }

            if (ReferenceEquals(null, left) || ReferenceEquals(null, right))
            {
                return false;
            }

            return left.Equals(right);
        }

        /// <summary>
        /// Defined through == so the two operators can never disagree.
        /// </summary>
        public static bool operator !=(Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem left, Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem right)
        {
            return !(left == right);
        }
        #endregion




        #region eAs -- HIS-spezifische Ergänzungen

        /// <summary>
        /// Setting this one flag switches every HIS_*Specified getter below at once, since they all
        /// return HIS_FelderSpecifiedField and have no setter of their own.
        /// </summary>
        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
            set
            {
                this.HIS_FelderSpecifiedField = value;
            }
        }


        // Listenfelder

        public System.Collections.Generic.List<Aufzeichnung146a.ELSTER_FehlerCode> HIS_ListeFehler
        {
            get
            {
                return this.HIS_ListeFehlerField;
            }
            set
            {
                this.HIS_ListeFehlerField = value;
            }
        }

        /// <summary>
        /// Read-only mirror of HIS_FelderSpecified; XmlSerializer finds it by name and so omits
        /// HIS_ListeFehler whenever the HIS elements are off.
        /// </summary>
        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ListeFehlerSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }

        /// <summary>
        /// Hidden from both serializers; HIS_ListeFehlerText4ExportIntern is the form in which
        /// these texts are written.
        /// </summary>
        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public System.Collections.Generic.SortedList<Aufzeichnung146a.ELSTER_FehlerCode, string> HIS_ListeFehlerText
        {
            get
            {
                return this.HIS_ListeFehlerTextField;
            }
            set
            {
                this.HIS_ListeFehlerTextField = value;
            }
        }

        /// <summary>
        /// This string list is the serialized form of the error texts;
        /// HIS_ListeFehlerText4ExportIntern2SortedListFehlerText passes it together with the sorted
        /// list to the shared helper for the conversion between the two.
        /// </summary>
        public System.Collections.Generic.List<string> HIS_ListeFehlerText4ExportIntern
        {
            get
            {
                return this.HIS_ListeFehlerText4ExportInternField;
            }
            set
            {
                this.HIS_ListeFehlerText4ExportInternField = value;
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ListeFehlerText4ExportInternSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }

        /// <summary>
        /// When false, every export-decision method records KeineMeldungAS, and both e-mail text
        /// pairs return "".
        /// </summary>
        public bool HIS_MeldungJN
        {
            get
            {
                return this.HIS_MeldungJNField;
            }
            set
            {
                this.HIS_MeldungJNField = value;
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_MeldungJNSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }

        public System.Collections.Generic.List<Misc.ELSTER_MeldungN_Grund> HIS_MeldungN_ListeGruende
        {
            get
            {
                return this.HIS_MeldungN_ListeGruendeField;
            }
            set
            {
                this.HIS_MeldungN_ListeGruendeField = value;
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_MeldungN_ListeGruendeSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public System.Collections.Generic.SortedList<Misc.ELSTER_MeldungN_Grund, string> HIS_MeldungN_ListeGruendeText
        {
            get
            {
                return this.HIS_MeldungN_ListeGruendeTextField;
            }
            set
            {
                this.HIS_MeldungN_ListeGruendeTextField = value;
            }
        }

        public System.Collections.Generic.List<string> HIS_MeldungN_ListeGruendeText4ExportIntern
        {
            get
            {
                return this.HIS_MeldungN_ListeGruendeText4ExportInternField;
            }
            set
            {
                this.HIS_MeldungN_ListeGruendeText4ExportInternField = value;
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_MeldungN_ListeGruendeText4ExportInternSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }

        /// <summary>
        /// Outcome of the latest export decision, set by the delta-export methods and reset to
        /// false by resetExportJN; the StNr methods change it only on the early exit of the
        /// registration path.
        /// </summary>
        public bool HIS_ExportJN
        {
            get
            {
                return this.HIS_ExportJNField;
            }
            set
            {
                this.HIS_ExportJNField = value;
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ExportJNSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }

        public System.Collections.Generic.List<Misc.ELSTER_ExportJ_Grund> HIS_ExportJ_ListeGruende
        {
            get
            {
                return this.HIS_ExportJ_ListeGruendeField;
            }
            set
            {
                this.HIS_ExportJ_ListeGruendeField = value;
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ExportJ_ListeGruendeSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public System.Collections.Generic.SortedList<Misc.ELSTER_ExportJ_Grund, string> HIS_ExportJ_ListeGruendeText
        {
            get
            {
                return this.HIS_ExportJ_ListeGruendeTextField;
            }
            set
            {
                this.HIS_ExportJ_ListeGruendeTextField = value;
            }
        }

        public System.Collections.Generic.List<string> HIS_ExportJ_ListeGruendeText4ExportIntern
        {
            get
            {
                return this.HIS_ExportJ_ListeGruendeText4ExportInternField;
            }
            set
            {
                this.HIS_ExportJ_ListeGruendeText4ExportInternField = value;
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ExportJ_ListeGruendeText4ExportInternSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }

        public System.Collections.Generic.List<Misc.ELSTER_ExportN_Grund> HIS_ExportN_ListeGruende
        {
            get
            {
                return this.HIS_ExportN_ListeGruendeField;
            }
            set
            {
                this.HIS_ExportN_ListeGruendeField = value;
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ExportN_ListeGruendeSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public System.Collections.Generic.SortedList<Misc.ELSTER_ExportN_Grund, string> HIS_ExportN_ListeGruendeText
        {
            get
            {
                return this.HIS_ExportN_ListeGruendeTextField;
            }
            set
            {
                this.HIS_ExportN_ListeGruendeTextField = value;
            }
        }

        public System.Collections.Generic.List<string> HIS_ExportN_ListeGruendeText4ExportIntern
        {
            get
            {
                return this.HIS_ExportN_ListeGruendeText4ExportInternField;
            }
            set
            {
                this.HIS_ExportN_ListeGruendeText4ExportInternField = value;
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ExportN_ListeGruendeText4ExportInternSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }


        // Info fuer den Export von erfolgreich generierten Metadaten fuer den DeltaExport

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_DeltaExport_OK
        {
            // HIS_DeltaExport_OK and the three Basis flags below are plain flags without logic
            // here, and as both serializers ignore them they are lost when the object is written
            // and read back.
            get
            {
                return this.HIS_DeltaExport_OKField;
            }
            set
            {
                this.HIS_DeltaExport_OKField = value;
            }
        }


        // Info fuer den DeltaExport

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_DeltaExport_BasisJN
        {
            get
            {
                return this.HIS_DeltaExport_BasisJNField;
            }
            set
            {
                this.HIS_DeltaExport_BasisJNField = value;
            }
        }


        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_DeltaExport_BasisMeldungJN
        {
            get
            {
                return this.HIS_DeltaExport_BasisMeldungJNField;
            }
            set
            {
                this.HIS_DeltaExport_BasisMeldungJNField = value;
            }
        }


        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_DeltaExport_BasisExportJN
        {
            get
            {
                return this.HIS_DeltaExport_BasisExportJNField;
            }
            set
            {
                this.HIS_DeltaExport_BasisExportJNField = value;
            }
        }


        /// <summary>
        /// The register, branch and company numbers are trimmed but not validated; check() reads
        /// only HIS_ExportFilialNr, and HIS_KasseNr appears in the HTML preview header and in all
        /// e-mail texts.
        /// </summary>
        public string HIS_KasseNr
        {
            get
            {
                return this.HIS_KasseNrField;
            }
            set
            {
                this.HIS_KasseNrField = value.Trim();
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_KasseNrSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }


        public string HIS_FilialNr
        {
            get
            {
                return this.HIS_FilialNrField;
            }
            set
            {
                this.HIS_FilialNrField = value.Trim();
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_FilialNrSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }


        public string HIS_EinlagerungFilialNr
        {
            get
            {
                return this.HIS_EinlagerungFilialNrField;
            }
            set
            {
                this.HIS_EinlagerungFilialNrField = value.Trim();
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_EinlagerungFilialNrSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }


        public string HIS_ExportFilialNr
        {
            get
            {
                return this.HIS_ExportFilialNrField;
            }
            set
            {
                this.HIS_ExportFilialNrField = value.Trim();
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ExportFilialNrSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }


        public string HIS_FirmaNr
        {
            get
            {
                return this.HIS_FirmaNrField;
            }
            set
            {
                this.HIS_FirmaNrField = value.Trim();
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_FirmaNrSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }


        public string HIS_AbwFirmaNr
        {
            get
            {
                return this.HIS_AbwFirmaNrField;
            }
            set
            {
                this.HIS_AbwFirmaNrField = value.Trim();
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_AbwFirmaNrSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }


        public string HIS_ExportFirmaNr
        {
            get
            {
                return this.HIS_ExportFirmaNrField;
            }
            set
            {
                this.HIS_ExportFirmaNrField = value.Trim();
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ExportFirmaNrSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }



        // Systeminfo
        public string HIS_HardwareHerstellerSysteminfo
        {
            get
            {
                return this.HIS_HardwareHerstellerSysteminfoField;
            }
            set
            {
                this.HIS_HardwareHerstellerSysteminfoField = value.Trim();
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_HardwareHerstellerSysteminfoSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }


        public string HIS_HardwareModellSysteminfo
        {
            get
            {
                return this.HIS_HardwareModellSysteminfoField;
            }
            set
            {
                this.HIS_HardwareModellSysteminfoField = value.Trim();
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_HardwareModellSysteminfoSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }


        // eigene Datenbankspalten zur Info
        public string HIS_HardwareHerstellerModellManuell
        {
            get
            {
                return this.HIS_HardwareHerstellerModellManuellField;
            }
            set
            {
                this.HIS_HardwareHerstellerModellManuellField = value.Trim();
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_HardwareHerstellerModellManuellSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }


        public string HIS_TSEID
        {
            get
            {
                return this.HIS_TSEIDField;
            }
            set
            {
                this.HIS_TSEIDField = value.Trim();
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_TSEIDSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }

        /// <summary>
        /// Written with the other HIS elements, so a reader of the XML can see that the TSE data
        /// came from the base rather than from this register.
        /// </summary>
        public bool HIS_TSEDatenFallbackJN
        {
            get
            {
                return this.HIS_TSEDatenFallbackJNField;
            }
            set
            {
                this.HIS_TSEDatenFallbackJNField = value;
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_TSEDatenFallbackJNSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }



        //
        // Input-Files - Korrektur

        // Bemerkungen

        public string HIS_Bemerkungen
        {
            get
            {
                return this.HIS_BemerkungenField;
            }
            set
            {
                this.HIS_BemerkungenField = value.Trim();
                // Rebuilding right after the store keeps the combined Bemerkungen in step with the
                // manual part; without it the serialized remark would keep the old text.
                setBemerkungenField();
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_BemerkungenSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }


        public string HIS_BemerkungenAuto
        {
            get
            {
                return this.HIS_BemerkungenAutoField;
            }
            set
            {
                this.HIS_BemerkungenAutoField = value.Trim();
                // The same rebuild for the automatic part, so both parts always reach Bemerkungen.
                setBemerkungenField();
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_BemerkungenAutoSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }


        // andere

        public MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund4BemerkungAuto HIS_ExportJ_Grund4BemerkungAuto
        {
            get
            {
                return this.HIS_ExportJ_Grund4BemerkungAutoField;
            }
            set
            {
                // Only a real change does anything, so assigning the same reason again never adds
                // its text twice. On a change, the old reason's text goes to
                // removeHIS_BemerkungAuto unless the old value was LEER, then the text for the new
                // value is passed to appendHIS_BemerkungAuto with bAmAnfang true, also when the
                // new value is LEER.
                MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund4BemerkungAuto lastValue = this.HIS_ExportJ_Grund4BemerkungAutoField;
                if (value != lastValue)
                {
                    if (lastValue != MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund4BemerkungAuto.LEER) 
                    {
                        removeHIS_BemerkungAuto(MiroRo.ELSTER.Misc.getExportJ_Grund4BemerkungAutoText(lastValue));
                    }

                    this.HIS_ExportJ_Grund4BemerkungAutoField = value;
                    appendHIS_BemerkungAuto(MiroRo.ELSTER.Misc.getExportJ_Grund4BemerkungAutoText(this.HIS_ExportJ_Grund4BemerkungAutoField), true);
                }
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ExportJ_Grund4BemerkungAutoSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }



        // Anpassung der Listenfelder an Letzte genehmigte Meldung

        public System.Collections.Generic.List<string> HIS_ListeDatenaenderungInfo
        {
            get
            {
                return this.HIS_ListeDatenaenderungInfoField;
            }
            set
            {
                this.HIS_ListeDatenaenderungInfoField = value;
            }
        }

        [Newtonsoft.Json.JsonIgnore] // von System.Xml.Serialization.XmlIgnore umbenamt
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ListeDatenaenderungInfoSpecified // == HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
        }




        // Work with lists and arrays

        // Deep copy
        public Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem DeepCopy()
        {
            // MemberwiseClone copies every field; strings, flags and enum values need nothing more
            // since strings cannot be changed in place. The collections are then replaced by new
            // instances so that adding or removing entries on the copy leaves this object's lists
            // alone.
            Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem    newObject = (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem)this.MemberwiseClone();  // Shallow Copy = bit-by-bit field - wichtig, weil nicht alle Felder durch eigene Initialisierung an anderer Stelle erzeugt werden = Optionalfelder
            // Thirteen collection fields are copied here; the elements are enums and strings, so
            // copying the collection is enough for full independence. A collection field added to
            // the class needs its own line here, or copy and original share it.
            newObject.HIS_ListeFehlerField = new System.Collections.Generic.List<Aufzeichnung146a.ELSTER_FehlerCode>(this.HIS_ListeFehlerField);
            // The SortedList constructor taking an IDictionary copies all pairs and sorts them
            // with the default comparer, the same comparer the field's own instance uses, so the
            // key order is unchanged.
            newObject.HIS_ListeFehlerTextField = new System.Collections.Generic.SortedList<Aufzeichnung146a.ELSTER_FehlerCode, string>(this.HIS_ListeFehlerTextField);
            newObject.HIS_ListeFehlerText4ExportInternField = new System.Collections.Generic.List<string>(this.HIS_ListeFehlerText4ExportInternField);

            newObject.HIS_MeldungN_ListeGruendeField = new System.Collections.Generic.List<Misc.ELSTER_MeldungN_Grund>(this.HIS_MeldungN_ListeGruendeField);
            newObject.HIS_MeldungN_ListeGruendeTextField = new System.Collections.Generic.SortedList<Misc.ELSTER_MeldungN_Grund, string>(this.HIS_MeldungN_ListeGruendeTextField);
            newObject.HIS_MeldungN_ListeGruendeText4ExportInternField = new System.Collections.Generic.List<string>(this.HIS_MeldungN_ListeGruendeText4ExportInternField);

            newObject.HIS_ExportJ_ListeGruendeField = new System.Collections.Generic.List<Misc.ELSTER_ExportJ_Grund>(this.HIS_ExportJ_ListeGruendeField);
            newObject.HIS_ExportJ_ListeGruendeTextField = new System.Collections.Generic.SortedList<Misc.ELSTER_ExportJ_Grund, string>(this.HIS_ExportJ_ListeGruendeTextField);
            newObject.HIS_ExportJ_ListeGruendeText4ExportInternField = new System.Collections.Generic.List<string>(this.HIS_ExportJ_ListeGruendeText4ExportInternField);

            newObject.HIS_ExportN_ListeGruendeField = new System.Collections.Generic.List<Misc.ELSTER_ExportN_Grund>(this.HIS_ExportN_ListeGruendeField);
            newObject.HIS_ExportN_ListeGruendeTextField = new System.Collections.Generic.SortedList<Misc.ELSTER_ExportN_Grund, string>(this.HIS_ExportN_ListeGruendeTextField);
            newObject.HIS_ExportN_ListeGruendeText4ExportInternField = new System.Collections.Generic.List<string>(this.HIS_ExportN_ListeGruendeText4ExportInternField);

            newObject.HIS_ListeDatenaenderungInfoField = new System.Collections.Generic.List<string>(this.HIS_ListeDatenaenderungInfoField);

            return newObject;
        }


        // TSE-Info-Bemerkungstext für die Untersuchung im Schema.
        public string getInfoTextTSE()
        {
            string strBemerkung = "";
            // Returns "" when both the TSE serial number and the activation date are empty;
            // otherwise it gives four CRLF-ended lines, including BSIID and the TSE kind text even
            // when those are empty, with two spaces after each colon.
            if (this.SeriennummerTSE != string.Empty || this.InbetriebnahmeTSE != string.Empty)
            {
                strBemerkung += "Seriennummer der TSE:  " + this.SeriennummerTSE + "\r\n";
                strBemerkung += "BSI-Zertifizierungs-ID der TSE: \"BSI-K-TR-\":  " + this.BSIID + "\r\n";
                strBemerkung += "Inbetriebnahme / Aktivierung der TSE:  " + this.InbetriebnahmeTSE + "\r\n";
                strBemerkung += "Art / Bauform der TSE:  " + getArtTSEText() + "\r\n";
            }

            return strBemerkung;
        }


        #region ListeFehler - Funktionen

        // Liste der aktuelle Fehlermeldungen mit Fehlercode und -text für diese eAs / Kasse zurücksetzen
        public void resetHIS_ListeFehler()
        {
            // The three fields go by ref so the helper may clear them or put in new instances, and
            // they are always handled together so codes and texts stay matched.
            MiroRo.ELSTER.Aufzeichnung146a.resetHIS_ListeFehler(ref this.HIS_ListeFehlerField, ref this.HIS_ListeFehlerTextField, ref this.HIS_ListeFehlerText4ExportInternField);
        }

        // Liste der aktuelle Fehlermeldungen mit Fehlercode und -text für diese eAs / Kasse ergänzen
        public void addHIS_Fehler(MiroRo.ELSTER.Aufzeichnung146a.ELSTER_FehlerCode iFehlerCode)
        {
            // The helper receives all three lists, so a code and its text enter together; check()
            // calls this once for every rule that fails.
            MiroRo.ELSTER.Aufzeichnung146a.addHIS_Fehler(iFehlerCode, ref this.HIS_ListeFehlerField, ref this.HIS_ListeFehlerTextField, ref this.HIS_ListeFehlerText4ExportInternField);
        }

        // Liste der aktuelle Fehlermeldungen mit Fehlercode und -Kurztext für diese eAs / Kasse
        // mal für Export einlesen
        public void HIS_ListeFehlerText4ExportIntern2SortedListFehlerText()
        {
            // Used after the lists have been read from serialized data, where only the string list
            // carries the texts; the sorted list itself is never serialized.
            MiroRo.ELSTER.Aufzeichnung146a.HIS_ListeFehlerText4ExportIntern2SortedListFehlerText(ref this.HIS_ListeFehlerTextField, ref this.HIS_ListeFehlerText4ExportInternField);
        }


        // Text der aktuelle Fehlermeldungen als Prefix- und Postfixstring zurückgeben
        public string getHIS_ListeFehlerText(string strPrefix = null, string strPostfix = null)
        {
            // Null stands for the default, so a caller can change only the prefix:
            // getHIS_ListeFehlerText("  - ") keeps "\r\n" as the line end.
            if (strPrefix == null)
            {
                strPrefix = "- ";
            }
            if (strPostfix == null)
            {
                strPostfix = "\r\n";
            }

            // The texts come from the SortedList values, so they follow ascending error-code order
            // rather than the order in which check() found the errors.
            return (MiroRo.ELSTER.Misc.getTextStringList(this.HIS_ListeFehlerText.Values.ToList(), strPrefix, strPostfix));
        }


        // Überprüfe den aktuellen Zustand dieses eA-Objektes auf Fehler = MeldungJ
        public bool check()
        {
            // Today's date as an ISO string from the ELSTER settings is the upper bound for all
            // checks against future dates; every other date is passed through DatumDE2ISO and
            // compared as a string.
            string  strNowISO = AI_ELSTER_Settings.getELSTERNowDatumISO(false); // für eAs

            // Each call starts from an empty error list; without the reset, codes from an earlier
            // call would stay and the result would remain false after the data had been corrected.
            resetHIS_ListeFehler();


            // eAs

            // (HIS-eAs)/ExportFiliale schon geschlossen?
            if (this.HIS_ExportFilialNr != string.Empty)
            {
                // The branch object is created in a using block, so it is disposed as soon as the
                // closing-date test is done.
                using (MiroRo.Basisdaten.AI_Filiale oExportFiliale = MiroRo.Basisdaten.AI_Filiale.getObject(this.HIS_ExportFilialNr, true))
                {
                    // Only when istGueltig() holds and the branch has a non-blank closing date
                    // does the register need a decommissioning date; an open branch, or one for
                    // which istGueltig() is false, adds no error.
                    if (oExportFiliale.istGueltig() && oExportFiliale.getSchliessungsDatumISO().Trim() != string.Empty)
                    {
                        if (this.AusserbetriebnahmeAS == string.Empty)
                        {
                            addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AS_AusserbetriebnahmeAS_bedingt_Pflicht);
                        }
                    }
                }
            }


            // (HIS-eAs) InbetriebnahmeAS zeitlich vor AnschaffungAS
            if (this.InbetriebnahmeAS != string.Empty && this.AnschaffungAS != string.Empty)
            {
                // Both dates go through DatumDE2ISO and string.Compare: a commissioning date one
                // day before the acquisition date sorts lower, gives a negative result and adds
                // the error, while the same day gives 0 and passes.
                if (string.Compare(MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.InbetriebnahmeAS), MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.AnschaffungAS)) < 0)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AS_InbetriebnahmeAS_vor_AnschaffungAS);
                }
            }

            // (HIS-eAs) AusserbetriebnahmeAS zeitlich vor InbetriebnahmeAS
            if (this.AusserbetriebnahmeAS != string.Empty && this.InbetriebnahmeAS != string.Empty)
            {
                // The same ordering rule between decommissioning and commissioning, tested only
                // when both dates are set; the acquisition date takes no part here.
                if (string.Compare(MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.AusserbetriebnahmeAS), MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.InbetriebnahmeAS)) < 0)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AS_AusserbetriebnahmeAS_vor_InbetriebnahmeAS);
                }
            }


            // (HIS-eAs) AnschaffungAS zeitlich in der Zukunft
            if (this.AnschaffungAS != string.Empty)
            {
                // A date later than today compares greater than zero and fails, a date equal to
                // today passes; the next three checks put the same bound on commissioning,
                // decommissioning and TSE activation.
                if (string.Compare(MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.AnschaffungAS), strNowISO) > 0)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AS_AnschaffungAS_Zukunft);
                }
            }

            // (HIS-eAs) InbetriebnahmeAS zeitlich in der Zukunft
            if (this.InbetriebnahmeAS != string.Empty)
            {
                if (string.Compare(MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.InbetriebnahmeAS), strNowISO) > 0)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AS_InbetriebnahmeAS_Zukunft);
                }
            }

            // (HIS-eAs) AusserbetriebnahmeAS zeitlich in der Zukunft
            if (this.AusserbetriebnahmeAS != string.Empty)
            {
                if (string.Compare(MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.AusserbetriebnahmeAS), strNowISO) > 0)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AS_AusserbetriebnahmeAS_Zukunft);
                }
            }

            // (HIS-eAs) InbetriebnahmeTSE zeitlich in der Zukunft
            if (this.InbetriebnahmeTSE != string.Empty)
            {
                if (string.Compare(MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.InbetriebnahmeTSE), strNowISO) > 0)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AS_InbetriebnahmeTSE_Zukunft);
                }
            }


            // (eAs) Art Pflicht
            if (this.Art == 0)
            {
                // This rule and the range rule further down both fail for Art 0, so an unset kind
                // yields two error codes, while Art 7 yields only the range code.
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AS_Art_Pflicht);
            }


            // (eAs) Software Pflicht
            if (this.Software == string.Empty)
            {
                // The mandatory text fields are only tested for emptiness; input of nothing but
                // spaces cannot pass, because the setters trim it to "".
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AS_Software_Pflicht);
            }


            // (eAs) SeriennummerAS Pflicht
            if (this.SeriennummerAS == string.Empty)
            {
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AS_SeriennummerAS_Pflicht);
            }


            // (eAs) Hersteller Pflicht
            if (this.Hersteller == string.Empty)
            {
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AS_Hersteller_Pflicht);
            }


            // (eAs) Modell Pflicht
            if (this.Modell == string.Empty)
            {
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AS_Modell_Pflicht);
            }





            // (eAs/TSE) SeriennummerTSE Pflicht bei TSEAktivierung
            if (this.InbetriebnahmeTSE != string.Empty && this.SeriennummerTSE == string.Empty)
            {
                // An activation date makes the TSE serial number and the BSIID mandatory; without
                // one, both may stay empty.
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AS_SeriennummerTSE_bedingt_Pflicht);
            }


            // (eAs/TSE) BSIID Pflicht bei TSEAktivierung
            if (this.InbetriebnahmeTSE != string.Empty && this.BSIID == string.Empty)
            {
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AS_BSIID_bedingt_Pflicht);
            }



            // (eAs)
            if (this.AnschaffungAS == string.Empty)
            {
                // The acquisition date is required in every case, even for a register that is
                // being decommissioned.
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AS_AnschaffungAS_Pflicht);
            }



            // eAs - eA Art - Wertebereich der aktuellen Auswahlwerte
            if (this.Art != 1
                && this.Art != 2
                && this.Art != 3
                && this.Art != 4
                && this.Art != 5
                && this.Art != 6)
            {
                // The accepted kinds are the literal values 1 to 6; a change in the selectable
                // kinds needs this list changed as well.
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AS_Aktuelle_Auswahlwerte_Art_DynEnum);
            }



            // check - TSE_Art
            if (this.ArtTSESpecified &&
                this.ArtTSE != 1
                && this.ArtTSE != 2
                && this.ArtTSE != 3
                && this.ArtTSE != 4
                )
            {
                // Tested only while ArtTSESpecified is true, with 1 to 4 accepted; if the flag was
                // set directly while ArtTSE is 0, then 0 fails this rule.
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AS_Aktuelle_Auswahlwerte_ArtTSE_DynEnum);
            }


            // True exactly when no rule above added an error code.
            return (this.HIS_ListeFehler.Count == 0);
        }
        #endregion ListeFehler - Funktionen


        #region ListeNichtAusgeloeste_ExportMeldResSchnittstelle - Funktionen

        // Liste der Gruende für 'N' und ggf. mit Fehlertext für diese eAs / Kasse ergänzen
        public void addHIS_MeldungN_Grund(MiroRo.ELSTER.Misc.ELSTER_MeldungN_Grund iMeldungN_Grund, string strMeldungN_GrundText)
        {
            // The optional text goes with the reason into the helper together with all three
            // lists, unlike the ExportJ and ExportN add methods, which pass no string list.
            MiroRo.ELSTER.Aufzeichnung146a.addHIS_MeldungN_Grund(iMeldungN_Grund, strMeldungN_GrundText, ref this.HIS_MeldungN_ListeGruendeField, ref this.HIS_MeldungN_ListeGruendeTextField, ref this.HIS_MeldungN_ListeGruendeText4ExportInternField);
        }

        // Liste der Gruende für 'N' und ggf. mit Fehlertext für diese eAs / Kasse
        // mal für Export einlesen
        public void HIS_MeldungN_ListeGruendeText4ExportIntern2SortedListFehlerText()
        {
            MiroRo.ELSTER.Aufzeichnung146a.HIS_MeldungN_ListeGruendeText4ExportIntern2SortedListFehlerText(ref this.HIS_MeldungN_ListeGruendeTextField, ref this.HIS_MeldungN_ListeGruendeText4ExportInternField);
        }

        // Text dazu
        public string getHIS_MeldungN_ListeGruendeText()
        {
            // Fixed "- " prefix and CRLF line end, unlike the error and ExportJ variants, which
            // accept other values.
            return (MiroRo.ELSTER.Misc.getTextStringList(HIS_MeldungN_ListeGruendeText.Values.ToList(), "- ", "\r\n"));
        }

        /// <summary>
        /// Clears the decision and both reason code lists so a new export decision starts fresh;
        /// the text SortedLists, the string lists, the change-info list and the automatic remark
        /// reason are left as they are.
        /// </summary>
        public void resetExportJN()
        {
            // fuer das mal erst ermittelte ExportJN
            this.HIS_ExportJN = false;
            this.HIS_ExportJ_ListeGruende.Clear();
            this.HIS_ExportN_ListeGruende.Clear();
        }

        // Liste der Gruende für Export 'J' für diese eAs / Kasse ergänzen
        public void addHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund iExportJ_Grund)
        {
            // The helper receives the code list and the text list; the string list is updated only
            // through HIS_ExportJ_SortedListFehlerText2ListeGruendeText4ExportIntern.
            MiroRo.ELSTER.Aufzeichnung146a.addHIS_ExportJ_Grund(iExportJ_Grund, ref this.HIS_ExportJ_ListeGruendeField, ref this.HIS_ExportJ_ListeGruendeTextField);
        }

        // Grund für Export 'J' für diese eAs / Kasse entfernen
        public void removeHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund iExportJ_Grund)
        {
            // The text list goes to the helper along with the code list, so both are handled for
            // the given reason in one call.
            MiroRo.ELSTER.Aufzeichnung146a.removeHIS_ExportJ_Grund(iExportJ_Grund, ref this.HIS_ExportJ_ListeGruendeField, ref this.HIS_ExportJ_ListeGruendeTextField);
        }

        public void HIS_ExportJ_ListeGruendeText4ExportIntern2SortedListFehlerText()
        {
            MiroRo.ELSTER.Aufzeichnung146a.HIS_ExportJ_ListeGruendeText4ExportIntern2SortedListFehlerText(ref this.HIS_ExportJ_ListeGruendeTextField, ref this.HIS_ExportJ_ListeGruendeText4ExportInternField);
        }

        public void HIS_ExportJ_SortedListFehlerText2ListeGruendeText4ExportIntern()
        {
            MiroRo.ELSTER.Aufzeichnung146a.HIS_ExportJ_SortedListFehlerText2ListeGruendeText4ExportIntern(ref this.HIS_ExportJ_ListeGruendeTextField, ref this.HIS_ExportJ_ListeGruendeText4ExportInternField);
        }

        public string getHIS_ExportJ_ListeGruendeText(string strPrefix = null, string strPostfix = null)
        {
            if (strPrefix == null)
            {
                strPrefix = "- ";
            }
            if (strPostfix == null)
            {
                strPostfix = "\r\n";
            }

            // Same defaults as getHIS_ListeFehlerText; the texts follow the ascending order of the
            // reason keys.
            return (MiroRo.ELSTER.Misc.getTextStringList(this.HIS_ExportJ_ListeGruendeText.Values.ToList(), strPrefix, strPostfix));
        }

        // Liste der Gruende für Export 'N' für diese eAs / Kasse ergänzen
        public void addHIS_ExportN_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportN_Grund iExportN_Grund)
        {
            MiroRo.ELSTER.Aufzeichnung146a.addHIS_ExportN_Grund(iExportN_Grund, ref this.HIS_ExportN_ListeGruendeField, ref this.HIS_ExportN_ListeGruendeTextField);
        }

        // Grund für Export 'N' für diese eAs / Kasse entfernen
        public void removeHIS_ExportN_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportN_Grund iExportN_Grund)
        {
            MiroRo.ELSTER.Aufzeichnung146a.removeHIS_ExportN_Grund(iExportN_Grund, ref this.HIS_ExportN_ListeGruendeField, ref this.HIS_ExportN_ListeGruendeTextField);
        }

        public void HIS_ExportN_ListeGruendeText4ExportIntern2SortedListFehlerText()
        {
            MiroRo.ELSTER.Aufzeichnung146a.HIS_ExportN_ListeGruendeText4ExportIntern2SortedListFehlerText(ref this.HIS_ExportN_ListeGruendeTextField, ref this.HIS_ExportN_ListeGruendeText4ExportInternField);
        }

        public void HIS_ExportN_SortedListFehlerText2ListeGruendeText4ExportIntern()
        {
            MiroRo.ELSTER.Aufzeichnung146a.HIS_ExportN_SortedListFehlerText2ListeGruendeText4ExportIntern(ref this.HIS_ExportN_ListeGruendeTextField, ref this.HIS_ExportN_ListeGruendeText4ExportInternField);
        }

        public string getHIS_ExportN_ListeGruendeText()
        {
            return (MiroRo.ELSTER.Misc.getTextStringList(HIS_ExportN_ListeGruendeText.Values.ToList(), "- ", "\r\n"));
        }
        #endregion ListeNichtAusgeloeste_ExportMeldResSchnittstelle - Funktionen



        /// <summary>
        /// Export berechnen ohne diese Meldung mit bestehender aktueller Datenbasis-Meldung zu vergleichen
        /// </summary>
        public bool setExportJ4DeltaExportOhneBasis()
        {
            // Decides without a base: every register to be reported is exported, and the reasons
            // only record which dates are present. Example: no decommissioning, acquisition and
            // commissioning set, no TSE activation gives reasons AnschaffungAS and
            // InbetriebnahmeAS and the remark Anmeldung.
            if (this.HIS_MeldungJN) // nur Meldungsflags JA/NEIN
            {
                // abzumelden?
                if (!string.IsNullOrEmpty(this.AusserbetriebnahmeAS))
                {
                    // A decommissioning date outranks everything here: no registration reasons are
                    // added and the remark becomes Abmeldung.
                    this.HIS_ExportJN = true;
                    addHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.AusserbetriebnahmeAS);
                    this.HIS_ExportJ_Grund4BemerkungAuto = MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund4BemerkungAuto.Abmeldung;
                }
                else
                {
                    // Export is set before any reason is checked, so a register without any of the
                    // three dates is still exported, with no reason and the remark
                    // Aenderungsmeldung.
                    this.HIS_ExportJN = true;

                    if (!string.IsNullOrEmpty(this.AnschaffungAS))
                    {
                        addHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.AnschaffungAS);
                    }
                    if (!string.IsNullOrEmpty(this.InbetriebnahmeAS))
                    {
                        addHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.InbetriebnahmeAS);
                    }
                    if (!string.IsNullOrEmpty(this.InbetriebnahmeTSE))
                    {
                        addHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.InbetriebnahmeTSE);
                    }

                    // The acquisition reason decides between registration and change report;
                    // commissioning or TSE activation alone counts as a change.
                    if (this.HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.AnschaffungAS))
                    {
                        this.HIS_ExportJ_Grund4BemerkungAuto = MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund4BemerkungAuto.Anmeldung;
                    }
                    else
                    {
                        this.HIS_ExportJ_Grund4BemerkungAuto = MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund4BemerkungAuto.Aenderungsmeldung;
                    }
                }
            }
            else
            {
                // Registers not marked for reporting are never exported and get KeineMeldungAS as
                // their reason.
                this.HIS_ExportJN = false;
                addHIS_ExportN_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportN_Grund.KeineMeldungAS);
            }

            // The same value as HIS_ExportJN, so callers may use either.
            return (this.HIS_ExportJN);
        }


        /// <summary>
        /// Export berechnen mit Vergleich gegen diese genehmigte Meldung für den DeltaExport
        /// </summary>
        public bool setExportJN4DeltaExportMitBasis(ref Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem    oAufzeichnungssystem_Basis, bool bAusserbetriebnahmeAS_TSEDatenFallbackJN)
        {
            // Decides against the approved base object, which must not be null while HIS_MeldungJN
            // is true, because one of the tests below always reads it then. It records
            // deregistration, registration of newly set dates, field changes as change lines, and
            // then sets the decision and the remark. If bAusserbetriebnahmeAS_TSEDatenFallbackJN
            // is true, missing TSE data is taken from the base for a deregistration.
            if (this.HIS_MeldungJN) // nur Meldungsflags JA/NEIN
            {
                // abzumelden?
                if (!string.IsNullOrEmpty(this.AusserbetriebnahmeAS) && oAufzeichnungssystem_Basis.HIS_MeldungJN && !string.IsNullOrEmpty(oAufzeichnungssystem_Basis.AusserbetriebnahmeAS))
                {
                    // Both this object and a reported base carry a decommissioning date, so the
                    // deregistration is already known. With cleared reason lists the block further
                    // down is then skipped, as no AusserbetriebnahmeAS reason exists, and the
                    // method returns false with ExportJN false.
                    this.HIS_ExportJN = false;
                    addHIS_ExportN_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportN_Grund.AusserbetriebnahmeASBereitsGemeldet);
                }
                else
                {
                    if (!string.IsNullOrEmpty(this.AusserbetriebnahmeAS))
                    {
                        // A decommissioning date the base does not have yet (or a base not
                        // reported) is a new deregistration.
                        addHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.AusserbetriebnahmeAS);

                        // wenn die TSE getauscht wurde und bei der Basis nicht bekannt ist
                        if (bAusserbetriebnahmeAS_TSEDatenFallbackJN)
                        {
                            // Copies only when the caller asks for it, this object has no TSE
                            // serial number and the base has one; all TSE data including HIS_TSEID
                            // comes from the base. As the TSE fields then equal the base, the
                            // comparison below finds no TSE change.
                            if (string.IsNullOrEmpty(this.SeriennummerTSE) && !string.IsNullOrEmpty(oAufzeichnungssystem_Basis.SeriennummerTSE))
                            {
                                this.HIS_TSEDatenFallbackJN = true;
                                this.SeriennummerTSE = oAufzeichnungssystem_Basis.SeriennummerTSE;
                                this.ArtTSE = oAufzeichnungssystem_Basis.ArtTSE;
                                this.InbetriebnahmeTSE = oAufzeichnungssystem_Basis.InbetriebnahmeTSE;
                                this.BSIID = oAufzeichnungssystem_Basis.BSIID;
                                this.HIS_TSEID = oAufzeichnungssystem_Basis.HIS_TSEID;
                            }
                        }
                    }
                }

                // Entered when there is no decommissioning or when a new one was just recorded;
                // only the already-reported case skips it.
                if (string.IsNullOrEmpty(this.AusserbetriebnahmeAS) || this.HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.AusserbetriebnahmeAS))
                {
                    /////
                    // anzumelden?

                    if (!string.IsNullOrEmpty(this.AnschaffungAS) && string.IsNullOrEmpty(oAufzeichnungssystem_Basis.AnschaffungAS))
                    {
                        // A date counts as new only when it is set here and empty in the base: if
                        // both have an acquisition date, no AnschaffungAS reason is added even if
                        // the dates differ, and the difference shows up as a change line instead.
                        addHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.AnschaffungAS);
                    }
                    if (!string.IsNullOrEmpty(this.InbetriebnahmeAS) && string.IsNullOrEmpty(oAufzeichnungssystem_Basis.InbetriebnahmeAS))
                    {
                        addHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.InbetriebnahmeAS);
                    }
                    if (!string.IsNullOrEmpty(this.InbetriebnahmeTSE) && string.IsNullOrEmpty(oAufzeichnungssystem_Basis.InbetriebnahmeTSE))
                    {
                        addHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.InbetriebnahmeTSE);
                    }

                    /////
                    // Datenaenderungen gegen Basis
                    if (oAufzeichnungssystem_Basis.HIS_MeldungJN && !this.HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.AnschaffungAS))
                    {
                        // Field changes are compared only against a reported base and not when
                        // AnschaffungAS is a reason, so a registration never carries change lines.
                        bool    bDatenAenderung = false;

                        if (this.Art != oAufzeichnungssystem_Basis.Art)
                        {
                            bDatenAenderung = true;
                            // Art is compared as a number but logged through getArtASText on both
                            // sides, so the change line shows the kind texts.
                            addHIS_DatenaenderungInfo(this.getArtASText(), oAufzeichnungssystem_Basis.getArtASText(), s_strInfoPrefix_Art);
                        }
                        if (this.Software != oAufzeichnungssystem_Basis.Software)
                        {
                            bDatenAenderung = true;
                            addHIS_DatenaenderungInfo(this.Software, oAufzeichnungssystem_Basis.Software, s_strInfoPrefix_Software);
                        }
                        if (this.SeriennummerAS != oAufzeichnungssystem_Basis.SeriennummerAS)
                        {
                            bDatenAenderung = true;
                            addHIS_DatenaenderungInfo(this.SeriennummerAS, oAufzeichnungssystem_Basis.SeriennummerAS, s_strInfoPrefix_SeriennummerAS);
                        }
                        if (this.Hersteller != oAufzeichnungssystem_Basis.Hersteller)
                        {
                            bDatenAenderung = true;
                            addHIS_DatenaenderungInfo(this.Hersteller, oAufzeichnungssystem_Basis.Hersteller, s_strInfoPrefix_Hersteller);
                        }
                        if (this.Modell != oAufzeichnungssystem_Basis.Modell)
                        {
                            bDatenAenderung = true;
                            addHIS_DatenaenderungInfo(this.Modell, oAufzeichnungssystem_Basis.Modell, s_strInfoPrefix_Modell);
                        }
                        // TSE fields are compared only when TSE activation is not itself a new
                        // reason.
                        if (!this.HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.InbetriebnahmeTSE))
                        {
                            if (this.SeriennummerTSE != oAufzeichnungssystem_Basis.SeriennummerTSE)
                            {
                                bDatenAenderung = true;
                                addHIS_DatenaenderungInfo(this.SeriennummerTSE, oAufzeichnungssystem_Basis.SeriennummerTSE, s_strInfoPrefix_SeriennummerTSE);
                            }
                            if (this.ArtTSE != oAufzeichnungssystem_Basis.ArtTSE)
                            {
                                bDatenAenderung = true;
                                addHIS_DatenaenderungInfo(this.getArtTSEText(), oAufzeichnungssystem_Basis.getArtTSEText(), s_strInfoPrefix_ArtTSE);
                            }
                            if (this.InbetriebnahmeTSE != oAufzeichnungssystem_Basis.InbetriebnahmeTSE)
                            {
                                bDatenAenderung = true;
                                addHIS_DatenaenderungInfo(this.InbetriebnahmeTSE, oAufzeichnungssystem_Basis.InbetriebnahmeTSE, s_strInfoPrefix_InbetriebnahmeTSE);
                            }
                            if (this.BSIID != oAufzeichnungssystem_Basis.BSIID)
                            {
                                bDatenAenderung = true;
                                addHIS_DatenaenderungInfo(this.BSIID, oAufzeichnungssystem_Basis.BSIID, s_strInfoPrefix_BSIID);
                            }
                        }
                        // Reaching this point means AnschaffungAS is no reason, so a differing
                        // acquisition date is logged as a change.
                        if (this.AnschaffungAS != oAufzeichnungssystem_Basis.AnschaffungAS)
                        {
                            bDatenAenderung = true;
                            addHIS_DatenaenderungInfo(this.AnschaffungAS, oAufzeichnungssystem_Basis.AnschaffungAS, s_strInfoPrefix_AnschaffungAS);
                        }
                        // A commissioning date that just became a reason is not logged a second
                        // time as a change.
                        if (!this.HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.InbetriebnahmeAS)
                            && this.InbetriebnahmeAS != oAufzeichnungssystem_Basis.InbetriebnahmeAS)
                        {
                            bDatenAenderung = true;
                            addHIS_DatenaenderungInfo(this.InbetriebnahmeAS, oAufzeichnungssystem_Basis.InbetriebnahmeAS, s_strInfoPrefix_InbetriebnahmeAS);
                        }
                        // Decommissioning date and reason are compared only when the
                        // deregistration is not new; a new one is already covered by its reason.
                        if (!this.HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.AusserbetriebnahmeAS))
                        {
                            if (this.AusserbetriebnahmeAS != oAufzeichnungssystem_Basis.AusserbetriebnahmeAS)
                            {
                                bDatenAenderung = true;
                                addHIS_DatenaenderungInfo(this.AusserbetriebnahmeAS, oAufzeichnungssystem_Basis.AusserbetriebnahmeAS, s_strInfoPrefix_AusserbetriebnahmeAS);
                            }
                            if (this.GrundAusserbetriebnahme != oAufzeichnungssystem_Basis.GrundAusserbetriebnahme)
                            {
                                bDatenAenderung = true;
                                addHIS_DatenaenderungInfo(this.GrundAusserbetriebnahme, oAufzeichnungssystem_Basis.GrundAusserbetriebnahme, s_strInfoPrefix_GrundAusserbetriebnahme);
                            }
                        }
                        // Compares the manual HIS_Bemerkungen, not the combined Bemerkungen, so
                        // differences in automatic remark texts never count as a change.
                        if (this.HIS_Bemerkungen != oAufzeichnungssystem_Basis.HIS_Bemerkungen)
                        {
                            bDatenAenderung = true;
                            addHIS_DatenaenderungInfo(this.HIS_Bemerkungen, oAufzeichnungssystem_Basis.HIS_Bemerkungen, s_strInfoPrefix_Bemerkungen);
                        }

                        // A single DatenAenderung reason stands for any number of change lines.
                        if (bDatenAenderung)
                        {
                            addHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.DatenAenderung);
                        }
                    }


                    // ExportJ ist gesetzt - mind. ein Grund einer anzumeldenden Datenänderung liegt vor
                    if (this.HIS_ExportJ_ListeGruende.Count > 0)
                    {
                        // Any reason leads to export, and the remark follows the priority
                        // Abmeldung, then Anmeldung, then Aenderungsmeldung; the priority only
                        // picks the remark and removes no reason.
                        this.HIS_ExportJN = true;

                        // die Prioritaet der Gruende entscheidet - die kommen eh alle mit in eine Bestandsmeldung
                        if (this.HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.AusserbetriebnahmeAS))
                        {
                            // Abmeldung wins even when registration reasons are also present.
                            this.HIS_ExportJ_Grund4BemerkungAuto = MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund4BemerkungAuto.Abmeldung;
                        }
                        else if (this.HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.AnschaffungAS))
                        {
                            this.HIS_ExportJ_Grund4BemerkungAuto = MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund4BemerkungAuto.Anmeldung;
                        }
                        else
                        {
                            this.HIS_ExportJ_Grund4BemerkungAuto = MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund4BemerkungAuto.Aenderungsmeldung;
                        }
                    }
                    // ExportJ ist nicht gesetzt
                    else
                    {
                        this.HIS_ExportJN = false;

                        // KeineDatenAenderung is added only if no other ExportN reason exists yet;
                        // setExportJ4DeltaExportBruttoMeldung later removes exactly this reason.
                        if (this.HIS_ExportN_ListeGruende.Count == 0)
                        {
                            addHIS_ExportN_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportN_Grund.KeineDatenAenderung);
                        }
                    }
                }
            }
            else
            {
                // As in the decision without base, an unreported register gets KeineMeldungAS and
                // no export.
                this.HIS_ExportJN = false;
                addHIS_ExportN_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportN_Grund.KeineMeldungAS);
            }

            return (this.HIS_ExportJN);
        }


        /// <summary>
        /// Brutto-Meldung im Delta Export, wenn kein Grund gegen den Export vorliegt
        /// </summary>
        public bool setExportJ4DeltaExportBruttoMeldung()
        {
            // nichts Neues
            if (this.HIS_ExportN_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportN_Grund.KeineDatenAenderung))
            {
                // Removing KeineDatenAenderung first lets an unchanged register still be sent as a
                // brutto message; any other ExportN reason, such as KeineMeldungAS or
                // AusserbetriebnahmeASBereitsGemeldet, blocks it.
                removeHIS_ExportN_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportN_Grund.KeineDatenAenderung);
            }

            // When blocked, HIS_ExportJN is returned as it was; when not, the brutto reason and
            // remark are added on top of any existing ExportJ reasons.
            if (this.HIS_ExportN_ListeGruende.Count == 0)
            {
                addHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.BruttoMeldung);
                // The remark Bruttomeldung makes both delta e-mail text methods return "" for this
                // register.
                this.HIS_ExportJ_Grund4BemerkungAuto = MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund4BemerkungAuto.Bruttomeldung;
                this.HIS_ExportJN = true;
            }
            return (this.HIS_ExportJN);
        }


        /// <summary>
        /// Abmeldung bei Änderung der StNr im Delta Export
        /// </summary>
        public bool setDeltaExport_AenderungStNr_Abmeldung(AI_ELSTER_AenderungStNr oAenderungStNr, Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oAufzeichnungssystem_Basis)
        {
            // Deregisters the register as of the end date of the old tax number: it drops any
            // brutto reason, rolls back data dated after that cutoff, restores TSE and hardware
            // data from the base when one is given, and sets the decommissioning date to the
            // cutoff. The base may be null here. The result is false only for a register acquired
            // after the cutoff, and HIS_ExportJN is never changed by this method.
            string  strDatumISO = oAenderungStNr.getDatumBisISO();
            string  strDatumDE = oAenderungStNr.getDatumBisDE();

            if (this.HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.BruttoMeldung))
            {
                removeHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.BruttoMeldung);
            }

            // The brutto reason is already gone when this early exit is taken, and nothing else
            // has been changed yet.
            string  strAnschaffungAS_ISO = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.AnschaffungAS);

            // erst nach dem Stichtag angeschafft - keine Abmeldung
            if (strAnschaffungAS_ISO.Trim() != string.Empty && string.Compare(strAnschaffungAS_ISO, strDatumISO) > 0)
                return (false);


            string  strInbetriebnahmeAS_ISO = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.InbetriebnahmeAS);

            // erst nach dem Stichtag in Betrieb genommen
            if (strInbetriebnahmeAS_ISO.Trim() != string.Empty && string.Compare(strInbetriebnahmeAS_ISO, strDatumISO) > 0)
            {
                // A commissioning date after the cutoff is cleared, which also turns
                // InbetriebnahmeASSpecified off through the setter.
                this.InbetriebnahmeAS = "";

                if (HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.InbetriebnahmeAS))
                {
                    removeHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.InbetriebnahmeAS);
                }
            }


            string  strInbetriebnahmeTSE_ISO = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.InbetriebnahmeTSE);

            // TSE zurueck
            if (strInbetriebnahmeTSE_ISO.Trim() != string.Empty && string.Compare(strInbetriebnahmeTSE_ISO, strDatumISO) > 0)
            {
                // TSE wieder auf die genehmigte Basis setzen
                if (oAufzeichnungssystem_Basis != null)
                {
                    // A TSE activated after the cutoff is put back to the base's TSE data,
                    // fallback flag included.
                    this.HIS_TSEDatenFallbackJN = oAufzeichnungssystem_Basis.HIS_TSEDatenFallbackJN;
                    this.SeriennummerTSE = oAufzeichnungssystem_Basis.SeriennummerTSE;
                    this.ArtTSE = oAufzeichnungssystem_Basis.ArtTSE;
                    this.InbetriebnahmeTSE = oAufzeichnungssystem_Basis.InbetriebnahmeTSE;
                    this.BSIID = oAufzeichnungssystem_Basis.BSIID;
                    this.HIS_TSEID = oAufzeichnungssystem_Basis.HIS_TSEID;
                }
                else
                {
                    // Without a base all TSE data is cleared; the setters turn the matching
                    // Specified flags off.
                    this.HIS_TSEDatenFallbackJN = false;
                    this.SeriennummerTSE = "";
                    this.ArtTSE = 0;
                    this.InbetriebnahmeTSE = "";
                    this.BSIID = "";
                    this.HIS_TSEID = "";
                }



                if (HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.InbetriebnahmeTSE))
                {
                    removeHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.InbetriebnahmeTSE);
                }

                // TSE-Zeilen im Listenfeld der Datenaenderungen loeschen
                if (HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.DatenAenderung))
                {
                    // TSE change lines go first; the DatenAenderung reason is removed only when no
                    // change line is left.
                    removeHIS_DatenaenderungInfo_TSE();
                    if (HIS_ListeDatenaenderungInfo.Count == 0)
                    {
                        removeHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.DatenAenderung);
                    }
                }
            }

            // sonstige AS-Felder wieder auf die Basis setzen
            if (oAufzeichnungssystem_Basis != null)
            {
                // Only Modell among the eAs fields is restored, together with the three hardware
                // fields; other changed eAs fields keep their current values, while their change
                // lines are removed below.
                this.Modell = oAufzeichnungssystem_Basis.Modell;

                this.HIS_HardwareHerstellerSysteminfo = oAufzeichnungssystem_Basis.HIS_HardwareHerstellerSysteminfo;
                this.HIS_HardwareModellSysteminfo = oAufzeichnungssystem_Basis.HIS_HardwareModellSysteminfo;
                this.HIS_HardwareHerstellerModellManuell = oAufzeichnungssystem_Basis.HIS_HardwareHerstellerModellManuell;
            }

            // eAs-Zeilen im Listenfeld der Datenaenderungen loeschen
            if (HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.DatenAenderung))
            {
                // The eAs change lines are removed only while a DatenAenderung reason exists, and
                // the reason goes when the list ends up empty.
                removeHIS_DatenaenderungInfo_eAs();
                if (HIS_ListeDatenaenderungInfo.Count == 0)
                {
                    removeHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.DatenAenderung);
                }
            }


            string  strAusserbetriebnahmeAS_ISO = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.AusserbetriebnahmeAS);

            // Ausserbetriebnahme auf den Stichtag setzen, wenn noch keine oder eine spaetere erfasst ist
            if (strAusserbetriebnahmeAS_ISO.Trim() == string.Empty || string.Compare(strAusserbetriebnahmeAS_ISO, strDatumISO) > 0)
            {
                // The decommissioning date becomes the cutoff when none is set or when the set one
                // is later; an earlier or equal date stays, and so does its reason text.
                this.AusserbetriebnahmeAS = strDatumDE;
                this.GrundAusserbetriebnahme = string.Format("Besitzübergabe an ELSTER-StNr {0}", oAenderungStNr.ELSTERStNr_NEU);
            }

            // Checked first so the reason is never added twice.
            if (!HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.AusserbetriebnahmeAS))
            {
                addHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.AusserbetriebnahmeAS);
            }
            this.HIS_ExportJ_Grund4BemerkungAuto = MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund4BemerkungAuto.Abmeldung;

            // Reached for every register acquired on or before the cutoff or without an
            // acquisition date.
            return (true);
        }


        /// <summary>
        /// Anmeldung bei Änderung der StNr im Delta Export
        /// </summary>
        public bool setDeltaExport_AenderungStNr_Anmeldung(AI_ELSTER_AenderungStNr oAenderungStNr, Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oAufzeichnungssystem_Basis)
        {
            // Kasse wird neu ab dem Stichtag mit der neuen StNr angemeldet

            string  strDatumISO = oAenderungStNr.getDatumAbISO();
            // Registers the register from the start date under the new tax number: it drops any
            // brutto reason, stops early when decommissioning lies before that cutoff, moves
            // earlier acquisition and commissioning dates to the cutoff and sets the remark.
            // HIS_ExportJN is set only on the early exit; the base parameter is not read.
            string  strDatumDE = oAenderungStNr.getDatumAbDE();


            if (this.HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.BruttoMeldung))
            {
                // The brutto reason is dropped before any other step, so it is gone on both exits.
                removeHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.BruttoMeldung);
            }


            string  strAusserbetriebnahmeAS_ISO = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.AusserbetriebnahmeAS);

            if (strAusserbetriebnahmeAS_ISO.Trim() != string.Empty)
            {
                // vor dem Stichtag ausser Betrieb genommen
                if (string.Compare(strAusserbetriebnahmeAS_ISO, strDatumISO) < 0)
                {
                    // Iterates over a copy because removeHIS_ExportJ_Grund changes the list;
                    // iterating the list itself would throw InvalidOperationException.
                    foreach (Misc.ELSTER_ExportJ_Grund oGrund in new System.Collections.Generic.List<Misc.ELSTER_ExportJ_Grund>(this.HIS_ExportJ_ListeGruende))
                    {
                        removeHIS_ExportJ_Grund(oGrund);
                    }

                    // Decommissioned before the cutoff means nothing is registered under the new
                    // number.
                    HIS_ExportJN = false;
                    addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.AusserbetriebnahmeASBereitsGemeldet);
                    // Through the setter, LEER removes the text of the previous automatic reason.
                    HIS_ExportJ_Grund4BemerkungAuto = Misc.ELSTER_ExportJ_Grund4BemerkungAuto.LEER; ;

                    return (false);
                }
                else
                {
                    if (!this.HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.AusserbetriebnahmeAS))
                    {
                        // A decommissioning date on or after the cutoff is reported together with
                        // the registration.
                        addHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.AusserbetriebnahmeAS);
                    }
                }
            }


            string  strAnschaffungAS_ISO = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.AnschaffungAS);

            if (strAnschaffungAS_ISO.Trim() != string.Empty && string.Compare(strAnschaffungAS_ISO, strDatumISO) < 0)
            {
                // An acquisition date before the cutoff is moved to the cutoff; acquisition on or
                // after the cutoff keeps its date.
                AnschaffungAS = strDatumDE;
                // bAmAnfang true puts the takeover note, with the old tax number and the cutoff
                // date, at the start of the manual remark.
                appendHIS_Bemerkung(string.Format("Besitzübernahme von ELSTER-StNr {0} am {1}", oAenderungStNr.ELSTERStNr_ALT, oAenderungStNr.getDatumAbDE()), true);
            }
            if (!string.IsNullOrEmpty(this.AnschaffungAS))
            {
                if (!this.HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.AnschaffungAS))
                {
                    addHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.AnschaffungAS);
                }
            }


            string  strInbetriebnahmeAS_ISO = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.InbetriebnahmeAS);

            // A commissioning date before the cutoff is moved to the cutoff; a later one keeps its
            // date.
            if (strInbetriebnahmeAS_ISO.Trim() != string.Empty && string.Compare(strInbetriebnahmeAS_ISO, strDatumISO) < 0)
            {
                // vor dem Stichtag in Betrieb genommen - Inbetriebnahme ab Stichtag
                this.InbetriebnahmeAS = strDatumDE;
            }
            if (!string.IsNullOrEmpty(this.InbetriebnahmeAS))
            {
                if (!this.HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.InbetriebnahmeAS))
                {
                    addHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.InbetriebnahmeAS);
                }
            }


            string  strInbetriebnahmeTSE_ISO = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.InbetriebnahmeTSE);

            // TSE-Zeilen im Listenfeld der Datenaenderungen loeschen
            if (strInbetriebnahmeTSE_ISO.Trim() != string.Empty && string.Compare(strInbetriebnahmeTSE_ISO, strDatumISO) < 0)
            {
                // When the TSE was activated before the cutoff, its change lines are dropped, and
                // DatenAenderung goes once no change line remains.
                if (this.HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.DatenAenderung))
                {
                    removeHIS_DatenaenderungInfo_TSE();
                    if (HIS_ListeDatenaenderungInfo.Count == 0)
                    {
                        removeHIS_ExportJ_Grund(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.DatenAenderung);
                    }
                }
            }


            // Text fuer die automatische Bemerkung
            if (this.HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.AusserbetriebnahmeAS))
            {
                // The remark follows whether a deregistration reason is present: Abmeldung if so,
                // Anmeldung otherwise.
                this.HIS_ExportJ_Grund4BemerkungAuto = MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund4BemerkungAuto.Abmeldung;
            }
            else
            {
                this.HIS_ExportJ_Grund4BemerkungAuto = MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund4BemerkungAuto.Anmeldung;
            }



            // Returned for every register not decommissioned before the cutoff.
            return (true);
        }




        public string getArtASText()
        {
            // Text for the eAs kind from the shared helper, used in previews, change lines and
            // comparisons.
            return (MiroRo.ELSTER.Aufzeichnung146a.getArtASText(this.Art));
        }

        public string getArtTSEText()
        {
            return (MiroRo.ELSTER.Aufzeichnung146a.getArtTSEText(this.ArtTSE));
        }


        public void appendHIS_Bemerkung(string strBemerkung, bool bAmAnfang = false)
        {
            // Changes the manual remark through the shared helper, then rebuilds the combined
            // Bemerkungen.
            MiroRo.ELSTER.Aufzeichnung146a.appendHIS_Text(strBemerkung, ref this.HIS_BemerkungenField, bAmAnfang);
            setBemerkungenField();
        }

        public void appendHIS_BemerkungAuto(string strBemerkungAuto, bool bAmAnfang = false)
        {
            // Changes the automatic remark the same way and rebuilds the combined text, which is
            // how the automatic reason setter reaches Bemerkungen.
            MiroRo.ELSTER.Aufzeichnung146a.appendHIS_Text(strBemerkungAuto, ref this.HIS_BemerkungenAutoField, bAmAnfang);
            setBemerkungenField();
        }

        public void removeHIS_BemerkungAuto(string strBemerkungAuto, bool bAmAnfang = false)
        {
            // Removal goes through the shared helper on the automatic part and is followed by the
            // same rebuild.
            MiroRo.ELSTER.Aufzeichnung146a.removeHIS_Text(strBemerkungAuto, ref this.HIS_BemerkungenAutoField);
            setBemerkungenField();
        }

        private void setBemerkungenField()
        {
            // All four fields go by ref, so the helper writes bemerkungenField and its Specified
            // flag directly, without the trimming Bemerkungen setter.
            MiroRo.ELSTER.Aufzeichnung146a.setBemerkungenField(ref this.HIS_BemerkungenField, ref this.HIS_BemerkungenAutoField, ref this.bemerkungenField, ref this.bemerkungenSpecifiedField);
        }

        private void addHIS_DatenaenderungInfo(string strWert_Aktuell, string strWert_Basis, string strPrefix)
        {
            // Called only from setExportJN4DeltaExportMitBasis, once for each differing field,
            // with the current value, the base value and the prefix that later decides which
            // removal method finds the line.
            MiroRo.ELSTER.Aufzeichnung146a.addHIS_DatenaenderungInfo(strWert_Aktuell, strWert_Basis, strPrefix, ref this.HIS_ListeDatenaenderungInfoField);
        }

        public string getHIS_ListeDatenaenderungInfoText(string strPrefix = null, string strPostfix = null)
        {
            if (strPrefix == null)
            {
                strPrefix = "- ";
            }
            if (strPostfix == null)
            {
                strPostfix = "\r\n";
            }

            // Reads the backing list directly, so the lines appear in the order in which the
            // comparison added them.
            return (MiroRo.ELSTER.Misc.getTextStringList(this.HIS_ListeDatenaenderungInfoField, strPrefix, strPostfix));
        }


        private void removeHIS_DatenaenderungInfo_eAs()
        {
            string  strListeDatenaenderungInfo;

            // Walking backwards keeps the indices of unvisited lines valid after RemoveAt. Example
            // with lines eAs, eAs, TSE: index 2 stays, index 1 and then index 0 are removed; a
            // forward loop would shift the second line to index 0 after the first removal and skip
            // it.
            for (int iIndex = this.HIS_ListeDatenaenderungInfoField.Count - 1; iIndex >= 0; iIndex--)
            {
                strListeDatenaenderungInfo = this.HIS_ListeDatenaenderungInfoField[iIndex];
                // nicht die TSE...
                if (strListeDatenaenderungInfo.StartsWith(s_strInfoPrefix_Art)
                    || strListeDatenaenderungInfo.StartsWith(s_strInfoPrefix_Software)
                    || strListeDatenaenderungInfo.StartsWith(s_strInfoPrefix_SeriennummerAS)
                    || strListeDatenaenderungInfo.StartsWith(s_strInfoPrefix_Hersteller)
                    || strListeDatenaenderungInfo.StartsWith(s_strInfoPrefix_Modell)
                    || strListeDatenaenderungInfo.StartsWith(s_strInfoPrefix_AnschaffungAS)
                    || strListeDatenaenderungInfo.StartsWith(s_strInfoPrefix_InbetriebnahmeAS)
                    || strListeDatenaenderungInfo.StartsWith(s_strInfoPrefix_AusserbetriebnahmeAS)
                    || strListeDatenaenderungInfo.StartsWith(s_strInfoPrefix_GrundAusserbetriebnahme)
                    || strListeDatenaenderungInfo.StartsWith(s_strInfoPrefix_Bemerkungen))
                {
                    this.HIS_ListeDatenaenderungInfoField.RemoveAt(iIndex);
                }
            }
        }

        private void removeHIS_DatenaenderungInfo_TSE()
        {
            string  strListeDatenaenderungInfo;

            // The same backward walk, matching only the four TSE prefixes.
            for (int iIndex = this.HIS_ListeDatenaenderungInfoField.Count - 1; iIndex >= 0; iIndex--)
            {
                strListeDatenaenderungInfo = this.HIS_ListeDatenaenderungInfoField[iIndex];
                // nur die TSE...
                if (strListeDatenaenderungInfo.StartsWith(s_strInfoPrefix_SeriennummerTSE)
                    || strListeDatenaenderungInfo.StartsWith(s_strInfoPrefix_ArtTSE)
                    || strListeDatenaenderungInfo.StartsWith(s_strInfoPrefix_InbetriebnahmeTSE)
                    || strListeDatenaenderungInfo.StartsWith(s_strInfoPrefix_BSIID))
                {
                    this.HIS_ListeDatenaenderungInfoField.RemoveAt(iIndex);
                }
            }
        }




        /// <summary>
        /// Plain-text preview with two-space indent: the five eAs fields and the acquisition date
        /// always appear, the rest only when set; Bemerkungen is the combined manual and automatic
        /// remark.
        /// </summary>
        public string getVorschauTextTXT()
        {
            string  strAS = "";

            strAS += "  Art des eAs: " + this.getArtASText() + "\r\n";
            strAS += "  Software des eAs: " + this.Software + "\r\n";
            strAS += "  Seriennummer des eAs: " + this.SeriennummerAS + "\r\n";
            strAS += "  Hersteller des eAs: " + this.Hersteller + "\r\n";
            strAS += "  Modell des eAs: " + this.Modell + "\r\n";

            // The TSE block depends only on the serial number, so a TSE with only an activation
            // date is shown in getInfoTextTSE but not here.
            if (this.SeriennummerTSE != string.Empty)
            {
                strAS += "  Seriennummer der TSE: " + this.SeriennummerTSE + "\r\n";
                strAS += "  Art / Bauform der TSE: " + this.getArtTSEText() + "\r\n";
                strAS += "  Inbetriebnahme / Aktivierung der TSE: " + this.InbetriebnahmeTSE + "\r\n";
                strAS += "  BSI-Zertifizierungs-ID der TSE: \"BSI-K-TR-\": " + this.BSIID + "\r\n";
            }

            strAS += "  Anschaffung des eAs: " + this.AnschaffungAS + "\r\n";
            if (this.InbetriebnahmeAS != string.Empty)
            {
                strAS += "  Inbetriebnahme des eAs: " + this.InbetriebnahmeAS + "\r\n";
            }
            if (this.AusserbetriebnahmeAS != string.Empty)
            {
                strAS += "  Außerbetriebnahme des eAs: " + this.AusserbetriebnahmeAS + "\r\n";
                // The decommissioning reason is shown only together with a decommissioning date.
                if (this.GrundAusserbetriebnahme != string.Empty)
                {
                    strAS += "  Grund der Außerbetriebnahme des eAs: " + this.GrundAusserbetriebnahme + "\r\n";
                }
            }
            if (this.Bemerkungen.Trim() != string.Empty)
            {
                strAS += "  Bemerkungen zum eAs: " + this.Bemerkungen + "\r\n";
            }

            return (strAS);
        }

        /// <summary>
        /// HTML version of the same preview with the same conditions: each field is a two-cell row
        /// under a header that names HIS_KasseNr, and the rows are wrapped in a full-width table.
        /// </summary>
        public string getVorschauTextHTML()
        {
            string  strAS = "";

            strAS += "  <tr><th align=\"left\" colspan=\"2\">ANGABEN ZUM ELEKTRONISCHEN AUFZEICHNUNGSSYSTEM (eAs) / HIS-Kasse " + this.HIS_KasseNr + "</th></tr>\r\n";
            strAS += "  <tr><td align=\"left\" width=250>Art des eAs: </td><td align=\"left\">" + this.getArtASText() + "</td></tr>\r\n";
            strAS += "  <tr><td align=\"left\">Software des eAs: </td><td align=\"left\">" + this.Software + "</td></tr>\r\n";
            strAS += "  <tr><td align=\"left\">Seriennummer des eAs: </td><td align=\"left\">" + this.SeriennummerAS + "</td></tr>\r\n";
            strAS += "  <tr><td align=\"left\">Hersteller des eAs: </td><td align=\"left\">" + this.Hersteller + "</td></tr>\r\n";
            strAS += "  <tr><td align=\"left\">Modell des eAs: </td><td align=\"left\">" + this.Modell + "</td></tr>\r\n";

            if (this.SeriennummerTSE != string.Empty)
            {
                strAS += "  <tr><td align=\"left\">Seriennummer der TSE: </td><td align=\"left\">" + this.SeriennummerTSE + "</td></tr>\r\n";
                strAS += "  <tr><td align=\"left\">Art / Bauform der TSE: </td><td align=\"left\">" + this.getArtTSEText() + "</td></tr>\r\n";
                strAS += "  <tr><td align=\"left\">Inbetriebnahme / Aktivierung der TSE: </td><td align=\"left\">" + this.InbetriebnahmeTSE + "</td></tr>\r\n";
                strAS += "  <tr><td align=\"left\">BSI-Zertifizierungs-ID der TSE: \"BSI-K-TR-\": </td><td align=\"left\">" + this.BSIID + "</td></tr>\r\n";
            }

            strAS += "  <tr><td align=\"left\">Anschaffung des eAs: </td><td align=\"left\">" + this.AnschaffungAS + "</td></tr>\r\n";
            if (this.InbetriebnahmeAS != string.Empty)
            {
                strAS += "  <tr><td align=\"left\">Inbetriebnahme des eAs: </td><td align=\"left\">" + this.InbetriebnahmeAS + "</td></tr>\r\n";
            }
            if (this.AusserbetriebnahmeAS != string.Empty)
            {
                strAS += "  <tr><td align=\"left\">Außerbetriebnahme des eAs: </td><td align=\"left\">" + this.AusserbetriebnahmeAS + "</td></tr>\r\n";
                if (this.GrundAusserbetriebnahme != string.Empty)
                {
                    strAS += "  <tr><td align=\"left\">Grund der Außerbetriebnahme des eAs: </td><td align=\"left\">" + this.GrundAusserbetriebnahme + "</td></tr>\r\n";
                }
            }
            if (this.Bemerkungen.Trim() != string.Empty)
            {
                strAS += "  <tr><td align=\"left\">Bemerkungen zum eAs: </td><td align=\"left\">" + this.Bemerkungen + "</td></tr>\r\n";
            }

            return ("<table border=1 width=100%>\r\n" + strAS + "</table>\r\n");
        }




        public string getEMailTextTXT_MeldungJ_Fehler()
        {
            // Text is produced only for a register marked for reporting that has at least one
            // error code; otherwise the result is "".
            if (!this.HIS_MeldungJN || this.HIS_ListeFehler.Count == 0)
            {
                return ("");
            }

            string  strFehler = "Fehler Kasse " + this.HIS_KasseNr + ":\r\n";
            if (this.HIS_ListeFehlerText.Count > 0)
            {
                // Trim strips the leading spaces of the joined text and its last line break, so
                // the two spaces put in front give the first entry the same indent as the others.
                strFehler += "  " + getHIS_ListeFehlerText("  - ").Trim();
            }

            return (strFehler);
        }

        public string getEMailTextHTML_MeldungJ_Fehler()
        {
            if (!this.HIS_MeldungJN || this.HIS_ListeFehler.Count == 0)
            {
                return ("");
            }

            string  strFehler = "Fehler Kasse " + this.HIS_KasseNr + ":<br>\r\n";
            if (this.HIS_ListeFehlerText.Count > 0)
            {
                strFehler += "<ul>\r\n" + getHIS_ListeFehlerText("<li>", "</li>\r\n").Trim() + "</li>\r\n</ul>\r\n";
            }

            return (strFehler);
        }




        public string getEMailTextTXT_DeltaExportJ()
        {
            // Produced only for a reported, exported, error-free register whose remark is not
            // Bruttomeldung, so brutto messages stay out of the delta e-mail.
            if (!this.HIS_MeldungJN || !this.HIS_ExportJN || this.HIS_ListeFehler.Count > 0 || this.HIS_ExportJ_Grund4BemerkungAuto == Misc.ELSTER_ExportJ_Grund4BemerkungAuto.Bruttomeldung)
            {
                return ("");
            }

            string  strAS = "Meldung Kasse " + this.HIS_KasseNr + " (" + MiroRo.ELSTER.Misc.getExportJ_Grund4BemerkungAutoText(this.HIS_ExportJ_Grund4BemerkungAutoField) + "):\r\n";
            if (this.HIS_ExportJ_ListeGruendeText.Count > 0)
            {
                strAS += "Gründe für Export:\r\n  " + getHIS_ExportJ_ListeGruendeText("  - ").Trim() + "\r\n";
            }
            // Change lines are listed only while the DatenAenderung reason exists; after the StNr
            // methods have removed lines, the reason may be gone along with them.
            if (this.HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.DatenAenderung) && this.HIS_ListeDatenaenderungInfo.Count > 0)
            {
                strAS += "Datenänderungen:\r\n  " + getHIS_ListeDatenaenderungInfoText("  - ").Trim() + "\r\n";
            }

            return (strAS);
        }

        public string getEMailTextHTML_DeltaExportJ()
        {
            // Same conditions as the plain-text version, so both formats list the same registers.
            if (!this.HIS_MeldungJN || !this.HIS_ExportJN || this.HIS_ListeFehler.Count > 0 || this.HIS_ExportJ_Grund4BemerkungAuto == Misc.ELSTER_ExportJ_Grund4BemerkungAuto.Bruttomeldung)
            {
                return ("");
            }

            string  strAS = "Meldung Kasse " + this.HIS_KasseNr + " (" + MiroRo.ELSTER.Misc.getExportJ_Grund4BemerkungAutoText(this.HIS_ExportJ_Grund4BemerkungAutoField) + "):<br>\r\n";
            if (this.HIS_ExportJ_ListeGruendeText.Count > 0)
            {
                strAS += "Gründe für Export:<br>\r\n<ul>\r\n" + getHIS_ExportJ_ListeGruendeText("<li>", "</li>\r\n").Trim() + "</li>\r\n</ul>\r\n";
            }
            if (this.HIS_ExportJ_ListeGruende.Contains(MiroRo.ELSTER.Misc.ELSTER_ExportJ_Grund.DatenAenderung) && this.HIS_ListeDatenaenderungInfo.Count > 0)
            {
                strAS += "Datenänderungen:<br>\r\n<ul>\r\n" + getHIS_ListeDatenaenderungInfoText("<li>", "</li>\r\n").Trim() + "</li>\r\n</ul>\r\n";
            }

            return (strAS);
        }

        #endregion eAs -- HIS-spezifische Ergänzungen
    }
}
