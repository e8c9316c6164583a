/*
 * Holds the data of one Betriebsstaette entry in the Aufzeichnung146a ELSTER message, plus its
 * address, as two XML-serializable classes with value equality, deep copy, validation and
 * plain-text or HTML previews. Every string property setter trims its input. Optional elements
 * have a Specified flag that the XmlSerializer reads to decide whether to write them. The
 * serialized Bemerkungen is also fed from the HIS_Bemerkungen and HIS_BemerkungenAuto texts: every
 * change to those goes through setBemerkungenField and a shared Aufzeichnung146a helper. The same
 * helper class owns the error and change lists, which check() and setHIS_ListeDatenaenderungInfo
 * fill.
 */
namespace MiroRo.ELSTER {
    using System;
    using System.Linq;
    using System.Xml.Serialization;
    /// <summary>
    /// AnonymousType=true makes this an inline type in the aufzeichnung146a namespace, so the XML
    /// element name comes from the property that holds an instance, not from this class name.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://finkonsens.de/elster/elsternachricht/aufzeichnung146a/v1")]
    public class Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette
        : System.IEquatable<Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette> {
        
        /// <summary>
        /// Starts as "", like the other string fields, so a fresh object never returns null. The
        /// setters call Trim, so assigning null throws a NullReferenceException.
        /// </summary>
        private string bezeichnungBetriebsstaetteField = "";

        /// <summary>
        /// Written to XML and shown in the previews. It takes no part in Equals, GetHashCode or the
        /// change list built by setHIS_ListeDatenaenderungInfo.
        /// </summary>
        private int anzahlAufzeichnungssystemeField;

        private string bemerkungenField = "";

        /// <summary>
        /// Backing field for BemerkungenSpecified; while it is false the XmlSerializer leaves the
        /// Bemerkungen element out. setBemerkungenField hands this field by ref to the shared
        /// helper, so it can change without the Bemerkungen setter running.
        /// </summary>
        private bool bemerkungenSpecifiedField;

        private string ausserbetriebnahmeBetriebField = "";

        /// <summary>
        /// Same Specified pattern for AusserbetriebnahmeBetrieb. Apart from direct assignment of
        /// the public flag, only that property's setter updates it.
        /// </summary>
        private bool ausserbetriebnahmeBetriebSpecifiedField;

        /// <summary>
        /// Null means no address. getInfoText, check and both previews test for null before reading
        /// it.
        /// </summary>
        private Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaetteAdresse adresseField;

        public string BezeichnungBetriebsstaette {
            get {
                return this.bezeichnungBetriebsstaetteField;
            }
            set {
                // Trim also runs when the XmlSerializer fills the object through this setter, so
                // whitespace around a loaded value is dropped.
                this.bezeichnungBetriebsstaetteField = value.Trim();
            }
        }

        public int AnzahlAufzeichnungssysteme {
            get {
                return this.anzahlAufzeichnungssystemeField;
            }
            set {
                this.anzahlAufzeichnungssystemeField = value;
            }
        }

        public string Bemerkungen {
            get {
                return this.bemerkungenField;
            }
            set {
                this.bemerkungenField = value.Trim();
                // Deriving the flag from the trimmed text keeps XML output in step with it. A
                // blank or whitespace-only value trims to "" and turns the element off; any other
                // value turns it on.
                this.BemerkungenSpecified = (this.bemerkungenField != null) && (this.bemerkungenField != string.Empty);
            }
        }


        /// <summary>
        /// XmlIgnore keeps the flag itself out of the XML; the serializer still uses it to decide
        /// whether Bemerkungen is written.
        /// </summary>
        [Newtonsoft.Json.JsonIgnore]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool BemerkungenSpecified {
            get {
                return this.bemerkungenSpecifiedField;
            }
            set {
                this.bemerkungenSpecifiedField = value;
            }
        }
        public string AusserbetriebnahmeBetrieb {
            get {
                return this.ausserbetriebnahmeBetriebField;
            }
            set {
                this.ausserbetriebnahmeBetriebField = value.Trim();
                // A date text that trims to "" clears the flag, so the element is omitted. check()
                // and the previews treat "" as no shutdown date.
                this.AusserbetriebnahmeBetriebSpecified = (this.ausserbetriebnahmeBetriebField != null) && (this.ausserbetriebnahmeBetriebField != string.Empty);
            }
        }


        [Newtonsoft.Json.JsonIgnore]
        [System.Xml.Serialization.XmlIgnore()]
        public bool AusserbetriebnahmeBetriebSpecified {
            get {
                return this.ausserbetriebnahmeBetriebSpecifiedField;
            }
            set {
                this.ausserbetriebnahmeBetriebSpecifiedField = value;
            }
        }

        public Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaetteAdresse Adresse {
            get {
                return this.adresseField;
            }
            set {
                this.adresseField = value;
            }
        }

        /// <summary>
        /// CS: Zum Vergleich von zwei Objekten.
        /// </summary>
        public bool Equals(Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette other) {
            // This comparison goes through the overloaded operator ==, which handles null with
            // reference tests and does not call back into this method.
            if (other == null) return false;
            // Compares Bezeichnung, HIS_Bemerkungen (not the serialized Bemerkungen),
            // AusserbetriebnahmeBetrieb and the address. The address is compared through its own
            // == and Equals, so two addresses with equal fields match. Each string pair matches
            // when both are null or ordinally equal.
            if ((this.bezeichnungBetriebsstaetteField == other.bezeichnungBetriebsstaetteField || (this.bezeichnungBetriebsstaetteField != null && this.bezeichnungBetriebsstaetteField.Equals(other.bezeichnungBetriebsstaetteField)))
                && ((HIS_BemerkungenField == other.HIS_BemerkungenField || (HIS_BemerkungenField != null && HIS_BemerkungenField.Equals(other.HIS_BemerkungenField))))
                && ((this.ausserbetriebnahmeBetriebField == other.ausserbetriebnahmeBetriebField || (this.ausserbetriebnahmeBetriebField != null && this.ausserbetriebnahmeBetriebField.Equals(other.ausserbetriebnahmeBetriebField))))
                && ((this.adresseField == other.adresseField || (this.adresseField != null && this.adresseField.Equals(other.adresseField))))
                )
                return true;
            return false;
        }
        /// <summary>
        /// CS: Zum Vergleich von zwei Objekten.
        /// </summary>
        public override bool Equals(object obj) {
            if (obj == null) return false;
            // The as-cast gives null for any other type, so comparing with an object of a
            // different class returns false instead of throwing.
            Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette objAsPart = obj as Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette;
            if (objAsPart == null) return false;
            else return Equals(objAsPart);
        }

        public override int GetHashCode() {
            // Uses the same four fields that Equals compares, so equal objects hash alike; a null
            // field is skipped. Each non-null field multiplies the running value by 23 and adds
            // its own hash. Starting from 17, a first field with hash 5 gives 17 * 23 + 5 = 396.
            int hash = 17;
            if (this.bezeichnungBetriebsstaetteField != null)
                hash = hash * 23 + this.bezeichnungBetriebsstaetteField.GetHashCode();
            if (HIS_BemerkungenField != null)
                hash = hash * 23 + HIS_BemerkungenField.GetHashCode();
            if (this.ausserbetriebnahmeBetriebField != null)
                hash = hash * 23 + this.ausserbetriebnahmeBetriebField.GetHashCode();
            if (this.adresseField != null)
                hash = hash * 23 + this.adresseField.GetHashCode();
            return hash;
        }
        public static bool operator ==(Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette left, Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette right) {
            // Covers the same instance and the case where both sides are null.
            if (Object.ReferenceEquals(left, right)) {
                return true;
            }

            // The casts to object make these plain reference tests. Without them, the test would
            // call this operator again and recurse.
            if (((object)left == null) || ((object)right == null)) {
                return false;
            }

            return left.Equals(right);
        }

        public static bool operator !=(Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette left, Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette right) {
            // Defined through == so the two operators can never disagree.
            return !(left == right);
        }

        // Anwendungsspezifischer Teil
        private bool HIS_FelderSpecifiedField;

        private bool HIS_IstGueltigField;

        /// <summary>
        /// The collections start empty rather than null, so check() and the text getters work on a
        /// fresh object.
        /// </summary>
        private System.Collections.Generic.List<Aufzeichnung146a.ELSTER_FehlerCode> HIS_ListeFehlerField = new System.Collections.Generic.List<Aufzeichnung146a.ELSTER_FehlerCode>();

        private System.Collections.Generic.SortedList<Aufzeichnung146a.ELSTER_FehlerCode, string> HIS_ListeFehlerTextField = new System.Collections.Generic.SortedList<Aufzeichnung146a.ELSTER_FehlerCode, string>();

        /// <summary>
        /// Plain string list that, unlike HIS_ListeFehlerText, is not excluded from XML or JSON.
        /// </summary>
        private System.Collections.Generic.List<string> HIS_ListeFehlerText4ExportInternField = new System.Collections.Generic.List<string>();

        private string HIS_FilialeNrField = "";

        private string HIS_FirmaNrField = "";

        private string HIS_LandISOField = "";

        private string HIS_BemerkungenField = "";

        private string HIS_BemerkungenAutoField = "";

        /// <summary>
        /// The setter of HIS_ExportJ_Grund4BemerkungAuto removes the old value's text from the
        /// automatic remarks unless the old value is UNDEFINIERT.
        /// </summary>
        private Misc.ELSTER_ExportJ_Grund4BemerkungAuto HIS_ExportJ_Grund4BemerkungAutoField;

        private System.Collections.Generic.List<string> HIS_ListeDatenaenderungInfoField = new System.Collections.Generic.List<string>();


        /// <summary>
        /// One switch behind every HIS_*Specified getter. While it is false, the XmlSerializer
        /// writes none of the HIS_ members that have such a getter. While it is true, it writes all
        /// of them.
        /// </summary>
        [Newtonsoft.Json.JsonIgnore]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_FelderSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
            set {
                this.HIS_FelderSpecifiedField = value;
            }
        }


        /// <summary>
        /// Only callers set this value. check() returns its result and does not write it here.
        /// </summary>
        public bool HIS_IstGueltig {
            get {
                return this.HIS_IstGueltigField;
            }
            set {
                this.HIS_IstGueltigField = value;
            }
        }

        /// <summary>
        /// Read-only: it mirrors HIS_FelderSpecified, like the other HIS_*Specified getters, so
        /// this member cannot be switched on its own.
        /// </summary>
        [Newtonsoft.Json.JsonIgnore]
        [System.Xml.Serialization.XmlIgnore()]
        public bool HIS_IstGueltigSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        /// <summary>
        /// The three error collections are passed together by ref to the Aufzeichnung146a helpers.
        /// Replacing one through its setter changes which instance those helpers work on.
        /// </summary>
        public System.Collections.Generic.List<Aufzeichnung146a.ELSTER_FehlerCode> HIS_ListeFehler {
            get {
                return this.HIS_ListeFehlerField;
            }
            set {
                this.HIS_ListeFehlerField = value;
            }
        }

        [Newtonsoft.Json.JsonIgnore]
        [System.Xml.Serialization.XmlIgnore()]
        public bool HIS_ListeFehlerSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        /// <summary>
        /// Maps error codes to texts, kept sorted by code. It is excluded from XML and JSON, so
        /// loading does not restore it. HIS_ListeFehlerText4ExportIntern2SortedListFehlerText
        /// passes it, together with the serialized string list, to the shared helper.
        /// </summary>
        [Newtonsoft.Json.JsonIgnore]
        [System.Xml.Serialization.XmlIgnore()]
        public System.Collections.Generic.SortedList<Aufzeichnung146a.ELSTER_FehlerCode, string> HIS_ListeFehlerText {
            get {
                return this.HIS_ListeFehlerTextField;
            }
            set {
                this.HIS_ListeFehlerTextField = value;
            }
        }

        public System.Collections.Generic.List<string> HIS_ListeFehlerText4ExportIntern {
            get {
                return this.HIS_ListeFehlerText4ExportInternField;
            }
            set {
                this.HIS_ListeFehlerText4ExportInternField = value;
            }
        }

        [Newtonsoft.Json.JsonIgnore]
        [System.Xml.Serialization.XmlIgnore()]
        public bool HIS_ListeFehlerText4ExportInternSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        /// <summary>
        /// Trimmed like the schema fields. This and the other HIS_ number and country values are
        /// not compared by Equals and are not reported by setHIS_ListeDatenaenderungInfo.
        /// </summary>
        public string HIS_FilialeNr {
            get {
                return this.HIS_FilialeNrField;
            }
            set {
                this.HIS_FilialeNrField = value.Trim();
            }
        }

        [Newtonsoft.Json.JsonIgnore]
        [System.Xml.Serialization.XmlIgnore()]
        public bool HIS_FilialeNrSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        public string HIS_FirmaNr {
            get {
                return this.HIS_FirmaNrField;
            }
            set {
                this.HIS_FirmaNrField = value.Trim();
            }
        }

        [Newtonsoft.Json.JsonIgnore]
        [System.Xml.Serialization.XmlIgnore()]
        public bool HIS_FirmaNrSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        public string HIS_LandISO {
            get {
                return this.HIS_LandISOField;
            }
            set {
                this.HIS_LandISOField = value.Trim();
            }
        }

        [Newtonsoft.Json.JsonIgnore]
        [System.Xml.Serialization.XmlIgnore()]
        public bool HIS_LandISOSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        public string HIS_Bemerkungen {
            get {
                return this.HIS_BemerkungenField;
            }
            set {
                this.HIS_BemerkungenField = value.Trim();
                // Passes both HIS_ remark texts and the serialized Bemerkungen with its flag to
                // the helper, so the serialized text can be rebuilt each time either HIS_ text
                // changes.
                setBemerkungenField();
            }
        }


        [Newtonsoft.Json.JsonIgnore]
        [System.Xml.Serialization.XmlIgnore()]
        public bool HIS_BemerkungenSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        public string HIS_BemerkungenAuto {
            get {
                return this.HIS_BemerkungenAutoField;
            }
            set {
                this.HIS_BemerkungenAutoField = value.Trim();
                // Assigning this replaces the whole automatic text. appendHIS_BemerkungAuto and
                // removeHIS_BemerkungAuto instead hand the current text to the helpers by ref; all
                // three paths end in the same rebuild.
                setBemerkungenField();
            }
        }

        [Newtonsoft.Json.JsonIgnore]
        [System.Xml.Serialization.XmlIgnore()]
        public bool HIS_BemerkungenAutoSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        public Misc.ELSTER_ExportJ_Grund4BemerkungAuto HIS_ExportJ_Grund4BemerkungAuto {
            get {
                return this.HIS_ExportJ_Grund4BemerkungAutoField;
            }
            set {
                Misc.ELSTER_ExportJ_Grund4BemerkungAuto exportJ_Grund4BemerkungAutoField = this.HIS_ExportJ_Grund4BemerkungAutoField;
                // Assigning the current value again returns here, so its text is not added to the
                // remarks a second time.
                if (value == exportJ_Grund4BemerkungAutoField) return;
                // For any previous value other than UNDEFINIERT, its text is removed first, so
                // switching from one value to another replaces the text instead of piling up both.
                if (exportJ_Grund4BemerkungAutoField != Misc.ELSTER_ExportJ_Grund4BemerkungAuto.UNDEFINIERT) {
                    removeHIS_BemerkungAuto(Misc.getExportJ_Grund4BemerkungAutoText(exportJ_Grund4BemerkungAutoField));
                }
                this.HIS_ExportJ_Grund4BemerkungAutoField = value;
                // The field is updated before its text is looked up. The new text goes in with
                // bAmAnfang set to true, and appendHIS_BemerkungAuto then rebuilds the serialized
                // Bemerkungen.
                appendHIS_BemerkungAuto(Misc.getExportJ_Grund4BemerkungAutoText(this.HIS_ExportJ_Grund4BemerkungAutoField), true);
            }
        }


        [Newtonsoft.Json.JsonIgnore]
        [System.Xml.Serialization.XmlIgnore()]
        public bool HIS_ExportJ_Grund4BemerkungAutoSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        public System.Collections.Generic.List<string> HIS_ListeDatenaenderungInfo {
            get {
                return this.HIS_ListeDatenaenderungInfoField;
            }
            set {
                this.HIS_ListeDatenaenderungInfoField = value;
            }
        }

        [Newtonsoft.Json.JsonIgnore]
        [System.Xml.Serialization.XmlIgnore()]
        public bool HIS_ListeDatenaenderungInfoSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        // DeepCopy, Listen werden neu angelegt
        public Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette DeepCopy() {
            // MemberwiseClone already gives the copy the strings, flags and enum. Only the address
            // and the four collections need new instances, so that edits to the copy do not reach
            // this object.
            Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette  oObject = (Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette)MemberwiseClone();
            // The copy gets its own address object, or null, so changing the copy's address fields
            // leaves this object's address as it was.
            oObject.adresseField = adresseField != null ? adresseField.DeepCopy() : null;
            // primitive Ausnahmen, flache Kopie
            oObject.HIS_ListeFehlerField = new System.Collections.Generic.List<Aufzeichnung146a.ELSTER_FehlerCode>(HIS_ListeFehlerField);
            // A new collection holding the same elements is enough here, because the elements are
            // enum codes and strings.
            oObject.HIS_ListeFehlerTextField = new System.Collections.Generic.SortedList<Aufzeichnung146a.ELSTER_FehlerCode, string>(HIS_ListeFehlerTextField);
            oObject.HIS_ListeFehlerText4ExportInternField = new System.Collections.Generic.List<string>(HIS_ListeFehlerText4ExportInternField);
            oObject.HIS_ListeDatenaenderungInfoField = new System.Collections.Generic.List<string>(HIS_ListeDatenaenderungInfoField);
            return oObject;
        }

        /// <summary>
        /// Plain-text summary with CRLF line ends. Bezeichnung is always shown, the address lines
        /// only when an address exists, and the shutdown date only when its Specified flag is set.
        /// </summary>
        public string getInfoText() {
            string strTemp = "";
            strTemp = strTemp + "Bezeichnung: " + this.BezeichnungBetriebsstaette + "\r\n";
            if (this.Adresse != null) {
                strTemp = strTemp + this.Adresse.getInfoText();
            }
            if (this.AusserbetriebnahmeBetriebSpecified) {
                strTemp = strTemp + "Außerbetriebnahme: " + this.AusserbetriebnahmeBetrieb + "\r\n";
            }
            return strTemp;
        }

        /// <summary>
        /// Clears all three error collections through the shared helper. check() calls this before
        /// adding codes, so results from earlier runs do not mix with new ones.
        /// </summary>
        public void resetHIS_ListeFehler() {
            Aufzeichnung146a.resetHIS_ListeFehler(ref HIS_ListeFehlerField, ref HIS_ListeFehlerTextField, ref HIS_ListeFehlerText4ExportInternField);
        }

        public void addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode iFehlerCode) {
            // Passes the code and all three collections by ref, so the helper can record the code
            // and its text together.
            Aufzeichnung146a.addHIS_Fehler(iFehlerCode, ref HIS_ListeFehlerField, ref HIS_ListeFehlerTextField, ref HIS_ListeFehlerText4ExportInternField);
        }

        public void HIS_ListeFehlerText4ExportIntern2SortedListFehlerText() {
            // Passes the sorted text list and the serialized string list by ref to the helper of
            // the same name.
            Aufzeichnung146a.HIS_ListeFehlerText4ExportIntern2SortedListFehlerText(ref HIS_ListeFehlerTextField, ref HIS_ListeFehlerText4ExportInternField);
        }

        public string getHIS_ListeFehlerText(string strPrefix = null, string strPostfix = null) {
            // SortedList.Values come in key order, so the texts are listed by error code. A null
            // prefix or postfix falls back to "- " or "\r\n"; an empty string is passed on as
            // given.
            return Misc.getTextStringList(this.HIS_ListeFehlerText.Values.ToList(), (strPrefix != null ? strPrefix : "- "), (strPostfix != null ? strPostfix : "\r\n"));
        }

        public bool check() {
            // The current date in ISO form from the ELSTER settings. It is used only for the
            // future-date test below.
            string strELSTER_NowDatumIso = AI_ELSTER_Settings.getELSTERNowDatumISO(false);

            // Clears the error collections first, so the result reflects this run only; each
            // failed rule below adds its own code.
            resetHIS_ListeFehler();
            // An empty date skips the test. Otherwise the German-format date is converted to ISO
            // and compared as a string. Year-first ISO strings of the same layout sort like the
            // dates they stand for, so a result above zero means the shutdown date lies after
            // today, and that is flagged.
            if ((this.AusserbetriebnahmeBetrieb != string.Empty) && (string.Compare(MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.AusserbetriebnahmeBetrieb), strELSTER_NowDatumIso) > 0)) {
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.BS_AusserbetriebnahmeBetrieb_Zukunft);
            };

            // With no address, none of the four address rules run, so a missing address alone does
            // not fail check(). Hausnummernzusatz is optional and is not checked.
            if (this.Adresse != null) {
                // Pflichtfelder
                if (this.Adresse.Strasse == string.Empty) {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.BS_Adresse_Strasse_fehlt);
                }
                if (this.Adresse.Hausnummer == string.Empty) {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.BS_Adresse_Hausnr_fehlt);
                }
                if (this.Adresse.Postleitzahl == string.Empty) {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.BS_Adresse_Plz_Pflicht);
                };
                if (this.Adresse.Ort == string.Empty) {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.BS_Adresse_Ort_Pflicht);
                };
            };

            // Valid exactly when this run added no code, since the list was cleared at the start.
            return (this.HIS_ListeFehler.Count == 0);
        }

        public void appendHIS_BemerkungAuto(string strBemerkungAuto, bool bAmAnfang = false) {
            // Hands the automatic remark text to the shared helper by ref, then rebuilds the
            // serialized Bemerkungen and its flag from both HIS_ texts.
            Aufzeichnung146a.appendHIS_Text(strBemerkungAuto, ref this.HIS_BemerkungenAutoField, bAmAnfang);
            setBemerkungenField();
        }


        public void removeHIS_BemerkungAuto(string strBemerkungAuto, bool bAmAnfang = false) {
            // The removal also goes through the shared helper by ref and is followed by the same
            // rebuild of Bemerkungen.
            Aufzeichnung146a.removeHIS_Text(strBemerkungAuto, ref this.HIS_BemerkungenAutoField);
            setBemerkungenField();
        }

        private void setBemerkungenField() {
            // Every path that changes a HIS_ remark text ends here: both HIS_ texts, the
            // serialized Bemerkungen and its Specified flag go by ref to one helper.
            Aufzeichnung146a.setBemerkungenField(ref this.HIS_BemerkungenField, ref this.HIS_BemerkungenAutoField, ref this.bemerkungenField, ref this.bemerkungenSpecifiedField);
        }

        // setHIS_ListeDatenaenderungInfo für ELSTER-Formulare ohne Besonderheiten, zB Filiale
        public bool setHIS_ListeDatenaenderungInfo(MiroRo.ELSTER.Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette oBetriebsstaette_Basis) {
            bool    bDatenGeaendert = false;

            if (this.BezeichnungBetriebsstaette != oBetriebsstaette_Basis.BezeichnungBetriebsstaette) {
                bDatenGeaendert = true;
                addHIS_DatenaenderungInfo(this.BezeichnungBetriebsstaette, oBetriebsstaette_Basis.BezeichnungBetriebsstaette, "Bezeichnung Betriebsstätte: ");
            };
            // Compares HIS_Bemerkungen rather than the serialized Bemerkungen, so a change only in
            // HIS_BemerkungenAuto is not listed.
            if (this.HIS_Bemerkungen != oBetriebsstaette_Basis.HIS_Bemerkungen) {
                bDatenGeaendert = true;
                addHIS_DatenaenderungInfo(this.HIS_Bemerkungen, oBetriebsstaette_Basis.HIS_Bemerkungen, "Bemerkungen zur Betriebsstaette: ");
            };
            if (this.AusserbetriebnahmeBetrieb != oBetriebsstaette_Basis.AusserbetriebnahmeBetrieb) {
                bDatenGeaendert = true;
                addHIS_DatenaenderungInfo(this.AusserbetriebnahmeBetrieb, oBetriebsstaette_Basis.AusserbetriebnahmeBetrieb, "Außerbetriebnahme Betriebsstätte: ");
            };
            // The overloaded != compares addresses by value, so this block runs only when a field
            // differs or exactly one side is null. A null side is then read as five empty strings.
            // Example: a null base against an address whose fields are all empty enters the block,
            // yet no field differs and nothing is added.
            if (this.Adresse != oBetriebsstaette_Basis.Adresse) {
                string strStrasse_Aktuell = "";
                string strHausNr_Aktuell = "";
                string strHausNrZusatz_Aktuell = "";
                string strPLZ_Aktuell = "";
                string strOrt_Aktuell = "";
                if (this.Adresse != null) {
                    strStrasse_Aktuell = this.Adresse.Strasse;
                    strHausNr_Aktuell = this.Adresse.Hausnummer;
                    strHausNrZusatz_Aktuell = this.Adresse.Hausnummernzusatz;
                    strPLZ_Aktuell = this.Adresse.Postleitzahl;
                    strOrt_Aktuell = this.Adresse.Ort;
                }
                string strStrasse_Basis = "";
                string strHausNr_Basis = "";
                string strHausNrZusatz_Basis = "";
                string strPLZ_Basis = "";
                string strOrt_Basis = "";
                if (oBetriebsstaette_Basis.Adresse != null) {
                    strStrasse_Basis = oBetriebsstaette_Basis.Adresse.Strasse;
                    strHausNr_Basis = oBetriebsstaette_Basis.Adresse.Hausnummer;
                    strHausNrZusatz_Basis = oBetriebsstaette_Basis.Adresse.Hausnummernzusatz;
                    strPLZ_Basis = oBetriebsstaette_Basis.Adresse.Postleitzahl;
                    strOrt_Basis = oBetriebsstaette_Basis.Adresse.Ort;
                }

                // Each address part is compared and reported on its own, so a changed house number
                // alone adds one entry under its own label.
                if (strStrasse_Aktuell != strStrasse_Basis) {
                    bDatenGeaendert = true;
                    addHIS_DatenaenderungInfo(strStrasse_Aktuell, strStrasse_Basis, "Adresse Straße: ");
                }
                if (strHausNr_Aktuell != strHausNr_Basis) {
                    bDatenGeaendert = true;
                    addHIS_DatenaenderungInfo(strHausNr_Aktuell, strHausNr_Basis, "Adresse Hausnummer: ");
                }
                if (strHausNrZusatz_Aktuell != strHausNrZusatz_Basis) {
                    bDatenGeaendert = true;
                    addHIS_DatenaenderungInfo(strHausNrZusatz_Aktuell, strHausNrZusatz_Basis, "Adresse Hausnummernzusatz: ");
                }
                if (strPLZ_Aktuell != strPLZ_Basis) {
                    bDatenGeaendert = true;
                    addHIS_DatenaenderungInfo(strPLZ_Aktuell, strPLZ_Basis, "Adresse Postleitzahl: ");
                }
                if (strOrt_Aktuell != strOrt_Basis) {
                    bDatenGeaendert = true;
                    addHIS_DatenaenderungInfo(strOrt_Aktuell, strOrt_Basis, "Adresse Ort: ");
                }
            };

            return bDatenGeaendert;
        }

        private void addHIS_DatenaenderungInfo(string strWert_Aktuell, string strWert_Basis, string strPrefix) {
            // Passes the list by ref so the shared helper can add an entry built from the current
            // value, the base value and the label.
            Aufzeichnung146a.addHIS_DatenaenderungInfo(strWert_Aktuell, strWert_Basis, strPrefix, ref this.HIS_ListeDatenaenderungInfoField);
        }

        public string getHIS_ListeDatenaenderungInfoText(string strPrefix = null, string strPostfix = null) {
            // Formats the change entries with the same defaults as getHIS_ListeFehlerText: "- "
            // before and "\r\n" after, unless the caller passes other strings.
            return Misc.getTextStringList(this.HIS_ListeDatenaenderungInfoField, (strPrefix != null ? strPrefix : "- "), (strPostfix != null ? strPostfix : "\r\n"));
        }

        /// <summary>
        /// Indented plain-text preview. The system count is always shown. Bemerkungen, as it would
        /// be serialized, and the shutdown date appear only when non-blank. An "Adresse" heading is
        /// followed by the address lines, or by "- KEINE Angabe -" when there is no address.
        /// </summary>
        public string getVorschauTextTXT() {
            string strVorschau = "";

            strVorschau = strVorschau + "  Bezeichnung Betriebsstätte: " + this.BezeichnungBetriebsstaette + "\r\n";
            strVorschau = strVorschau + "  Anzahl der zugeordneten eAs: " + this.AnzahlAufzeichnungssysteme.ToString() + "\r\n";
            if (this.Bemerkungen.Trim() != string.Empty) {
                strVorschau = strVorschau + "  Bemerkungen zur Betriebsstaette: " + this.Bemerkungen + "\r\n";
            };
            if (this.AusserbetriebnahmeBetrieb.Trim() != string.Empty) {
                strVorschau = strVorschau + "  Außerbetriebnahme Betriebsstätte: " + this.AusserbetriebnahmeBetrieb + "\r\n";
            };
            strVorschau = strVorschau + "Adresse \r\n";
            if (this.Adresse != null) {
                strVorschau = strVorschau + this.Adresse.getVorschauTextTXT();
            } else {
                strVorschau = strVorschau + "- KEINE Angabe -\r\n";
            };

            return strVorschau;
        }

        /// <summary>
        /// Builds rows of a three-column table. Labels span two columns here so their values line
        /// up with the address rows, whose first column holds "Adresse" and whose second holds the
        /// field label.
        /// </summary>
        public string getVorschauTextHTML() {
            string strVorschau = "";

            strVorschau = strVorschau + "  <tr><th align=\"left\" colspan=\"3\">ANGABEN ZUR BETRIEBSSTÄTTE</th></tr>\r\n";
            strVorschau = strVorschau + "  <tr><td align=\"left\" colspan=\"2\" width=250>Bezeichnung Betriebsstätte: </td><td align=\"left\">" + this.BezeichnungBetriebsstaette + "</td></tr>\r\n";
            strVorschau = strVorschau + "  <tr><td align=\"left\" colspan=\"2\">Anzahl der zugeordneten eAs: </td><td align=\"left\">" + this.AnzahlAufzeichnungssysteme.ToString() + "</td></tr>\r\n";
            if (this.Bemerkungen.Trim() != string.Empty) {
                strVorschau = strVorschau + "  <tr><td align=\"left\" colspan=\"2\">Bemerkungen zur Betriebsstaette: </td><td align=\"left\">" + this.Bemerkungen + "</td></tr>\r\n";
            };
            if (this.AusserbetriebnahmeBetrieb.Trim() != string.Empty) {
                strVorschau = strVorschau + "  <tr><td align=\"left\" colspan=\"2\">Außerbetriebnahme Betriebsstätte: </td><td align=\"left\">" + this.AusserbetriebnahmeBetrieb + "</td></tr>\r\n";
            };
            if (this.Adresse != null) {
                strVorschau = strVorschau + this.Adresse.getVorschauTextHTML();
            } else {
                strVorschau = strVorschau + "  <tr><td align=\"left\" width=100>Adresse : </td><td align=\"left\" width=150></td><td align=\"left\">- KEINE Angabe - </td></tr>\r\n";
            };

            // The table tags are added last, so the address rows appended above end up inside the
            // same table.
            strVorschau = "<table border=1 width=100%>\r\n" + strVorschau + "</table>\r\n";

            return strVorschau;
        }
    }

    /// <summary>
    /// Address of the Betriebsstaette. All five parts are trimmed strings that start as "", and
    /// only Hausnummernzusatz is optional in the XML output.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://finkonsens.de/elster/elsternachricht/aufzeichnung146a/v1")]
    public class Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaetteAdresse
        : System.IEquatable<Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaetteAdresse> {
        
        private string strasseField = "";

        private string hausnummerField = "";

        private string hausnummernzusatzField = "";

        private bool hausnummernzusatzSpecifiedField;

        private string postleitzahlField = "";

        private string ortField = "";

        public string Strasse {
            get {
                return this.strasseField;
            }
            set {
                this.strasseField = value.Trim();
            }
        }

        public string Hausnummer {
            get {
                return this.hausnummerField;
            }
            set {
                this.hausnummerField = value.Trim();
            }
        }

        public string Hausnummernzusatz {
            get {
                return this.hausnummernzusatzField;
            }
            set {
                this.hausnummernzusatzField = value.Trim();
                // The flag follows the trimmed text, so the XmlSerializer writes Hausnummernzusatz
                // only when it is non-blank.
                this.HausnummernzusatzSpecified = (this.hausnummernzusatzField != null) && (this.hausnummernzusatzField != string.Empty);
            }
        }


        [Newtonsoft.Json.JsonIgnore]
        [XmlIgnore()]
        public bool HausnummernzusatzSpecified {
            get {
                return this.hausnummernzusatzSpecifiedField;
            }
            set {
                this.hausnummernzusatzSpecifiedField = value;
            }
        }

        public string Postleitzahl {
            get {
                return this.postleitzahlField;
            }
            set {
                this.postleitzahlField = value.Trim();
            }
        }

        public string Ort {
            get {
                return this.ortField;
            }
            set {
                this.ortField = value.Trim();
            }
        }

        /// <summary>
        /// CS: Zum Vergleich von zwei Objekten.
        /// </summary>
        
        public bool Equals(Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaetteAdresse other) {
            if (other == null) return false;
            // Two addresses are equal when all five strings match ordinally. A pair also counts as
            // equal when both sides are null.
            if ((this.strasseField == other.strasseField || (this.strasseField != null && this.strasseField.Equals(other.strasseField)))
                && ((this.hausnummerField == other.hausnummerField || (this.hausnummerField != null && this.hausnummerField.Equals(other.hausnummerField))))
                && ((this.hausnummernzusatzField == other.hausnummernzusatzField || (this.hausnummernzusatzField != null && this.hausnummernzusatzField.Equals(other.hausnummernzusatzField))))
                && ((this.postleitzahlField == other.postleitzahlField || (this.postleitzahlField != null && this.postleitzahlField.Equals(other.postleitzahlField))))
                && ((this.ortField == other.ortField || (this.ortField != null && this.ortField.Equals(other.ortField))))
                )
                return true;
            return false;
        }
        /// <summary>
        /// CS: Zum Vergleich von zwei Objekten.
        /// </summary>
        public override bool Equals(object obj) {
            if (obj == null) return false;
            Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaetteAdresse objAsPart = obj as Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaetteAdresse;
            if (objAsPart == null) return false;
            else return Equals(objAsPart);
        }

        public override int GetHashCode() {
            // Same scheme as the Betriebsstaette hash, over the same five fields that Equals
            // compares, so equal addresses hash alike.
            int hash = 17;
            if (this.strasseField != null)
                hash = hash * 23 + this.strasseField.GetHashCode();
            if (this.hausnummerField != null)
                hash = hash * 23 + this.hausnummerField.GetHashCode();
            if (this.hausnummernzusatzField != null)
                hash = hash * 23 + this.hausnummernzusatzField.GetHashCode();
            if (this.postleitzahlField != null)
                hash = hash * 23 + this.postleitzahlField.GetHashCode();
            if (this.ortField != null)
                hash = hash * 23 + this.ortField.GetHashCode();
            return hash;
        }

        public static bool operator ==(Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaetteAdresse left, Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaetteAdresse right) {
            // Same null handling as the Betriebsstaette operators; the casts to object below keep
            // the null test from calling this operator again.
            if (Object.ReferenceEquals(left, right)) {
                return true;
            }
            if (((object)left == null) || ((object)right == null)) {
                return false;
            }
            return left.Equals(right);
        }

        public static bool operator !=(Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaetteAdresse left, Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaetteAdresse right) {
            return !(left == right);
        }

        // DeepCopy
        public Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaetteAdresse DeepCopy() {
            // MemberwiseClone is a full copy here, since the fields are only strings, which are
            // immutable, and a bool.
            return (Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaetteAdresse)MemberwiseClone();
        }

        // getInfoText für eine Betriebsstätte
        public string getInfoText() {
            // Compact form used by the Betriebsstaette's getInfoText. House number and Zusatz
            // share one line, and the Zusatz appears only when its Specified flag is set.
            string strTemp = "";
            strTemp = strTemp + "Straße: " + this.Strasse + "\r\n";
            strTemp = strTemp + "Hausnummer: " + this.Hausnummer;
            if (this.HausnummernzusatzSpecified) {
                strTemp = strTemp + " / Hausnummernzusatz: " + this.Hausnummernzusatz;
            }
            strTemp = strTemp + "\r\n";
            strTemp = strTemp + "Postleitzahl: " + this.Postleitzahl + "\r\n";
            strTemp = strTemp + "Ort: " + this.Ort + "\r\n";
            return strTemp;
        }

        // getVorschauText
        public string getVorschauTextTXT() {
            string strVorschau = "";

            strVorschau = strVorschau + "  Straße: " + this.Strasse + "\r\n";
            strVorschau = strVorschau + "  Hausnummer: " + this.Hausnummer + "\r\n";
            // Tests the Zusatz string itself rather than its flag, so a flag assigned directly has
            // no effect on this preview.
            if (this.Hausnummernzusatz != string.Empty) {
                strVorschau = strVorschau + "  Hausnummernzusatz: " + this.Hausnummernzusatz + "\r\n";
            };
            strVorschau = strVorschau + "  Postleitzahl: " + this.Postleitzahl + "\r\n";
            strVorschau = strVorschau + "  Ort: " + this.Ort + "\r\n";

            return strVorschau;
        }
        /// <summary>
        /// Rows for the three-column table built in the Betriebsstaette's getVorschauTextHTML. Only
        /// the first row carries the "Adresse" label, and this method adds no table tags, so its
        /// output needs the surrounding table from that method.
        /// </summary>
        public string getVorschauTextHTML() {
            string strVorschau = "";

            strVorschau = strVorschau + "  <tr><td align=\"left\" width=100>Adresse </td><td align=\"left\" width=150>Straße: </td><td align=\"left\">" + this.Strasse + "</td></tr>\r\n";
            strVorschau = strVorschau + "  <tr><td align=\"left\">       </td><td align=\"left\">Hausnummer: </td><td align=\"left\">" + this.Hausnummer + "</td></tr>\r\n";
            if (this.Hausnummernzusatz != string.Empty) {
                strVorschau = strVorschau + "  <tr><td align=\"left\">       </td><td align=\"left\">Hausnummernzusatz: </td><td align=\"left\">" + this.Hausnummernzusatz + "</td></tr>\r\n";
            };
            strVorschau = strVorschau + "  <tr><td align=\"left\">       </td><td align=\"left\">Postleitzahl: </td><td align=\"left\">" + this.Postleitzahl + "</td></tr>\r\n";
            strVorschau = strVorschau + "  <tr><td align=\"left\">       </td><td align=\"left\">Ort: </td><td align=\"left\">" + this.Ort + "</td></tr>\r\n";

            return strVorschau;
        }
    }
}
