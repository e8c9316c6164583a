/*
 * Holds one § 146a notification record for XML and JSON serialization: tax number, optional WIdNr,
 * sender data, one business-site block and a list of recording systems, plus HIS_ fields that hold
 * error codes, error texts and register-number lists. check() first clears the error state, then
 * runs every child's own check() and adds cross-record errors for duplicate serial numbers, a
 * missing system list, or a declared system count that differs from the counted active systems.
 * The two preview methods render the same data as plain text or HTML and list only systems whose
 * HIS_ExportJN flag is set. Equality and hashing cover only the five data fields, while DeepCopy
 * clones the data tree and every HIS_ list.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace MiroRo.ELSTER {
    /// <summary>
    /// AnonymousType=true makes XmlSerializer treat this class as the inline content of its parent
    /// element in this namespace rather than as a named schema type.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://finkonsens.de/elster/elsternachricht/aufzeichnung146a/v1")]
    public class Aufzeichnung146aAufzeichnung146a : System.IEquatable<Aufzeichnung146aAufzeichnung146a> {
        /// <summary>
        /// Starts as an empty string. The StNr setter can't store null because Trim would throw
        /// first, so this field stays non-null except when it is assigned directly.
        /// </summary>
        private string stNrField = "";
        
        private string wIdNrField = "";
        
        /// <summary>
        /// Written by the WIdNr setter but also publicly settable through WIdNrSpecified, so the
        /// last writer wins.
        /// </summary>
        private bool wIdNrSpecifiedField;
        
        private Aufzeichnung146aAufzeichnung146aAllgAngaben allgAngabenField;
        
        private Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette angabenZuBetriebsstaetteField;
        
        /// <summary>
        /// Has no initializer, so it is null until it is assigned. check() and both preview methods
        /// treat null the same as an empty list.
        /// </summary>
        private System.Collections.Generic.List<Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem> angabenAufzeichnungssystemField;
        
        public string StNr {
            get {
                return this.stNrField;
            }
            set {
                // Trimming on every assignment means values that differ only in surrounding spaces
                // compare equal in Equals. A null value throws NullReferenceException here.
                this.stNrField = value.Trim();
            }
        }
        
        public string WIdNr {
            get {
                return this.wIdNrField;
            }
            set {
                this.wIdNrField = value.Trim();
                // After Trim the field can't be null, so the flag is true only for a non-blank
                // value. For example, "  " becomes "" and clears the flag, and XmlSerializer then
                // leaves WIdNr out through the XSpecified convention.
                this.WIdNrSpecified = ((this.wIdNrField != null)
                            && (this.wIdNrField != string.Empty));
            }
        }
        
        /// <summary>
        /// Hidden from both serializers itself; it only decides whether WIdNr is written. A direct
        /// assignment overrides the value the WIdNr setter derived.
        /// </summary>
        [Newtonsoft.Json.JsonIgnoreAttribute()]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool WIdNrSpecified {
            get {
                return this.wIdNrSpecifiedField;
            }
            set {
                this.wIdNrSpecifiedField = value;
            }
        }
        
        public Aufzeichnung146aAufzeichnung146aAllgAngaben AllgAngaben {
            get {
                return this.allgAngabenField;
            }
            set {
                this.allgAngabenField = value;
            }
        }
        
        public Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette AngabenZuBetriebsstaette {
            get {
                return this.angabenZuBetriebsstaetteField;
            }
            set {
                this.angabenZuBetriebsstaetteField = value;
            }
        }
        
        /// <summary>
        /// Writes each list entry as a repeated AngabenAufzeichnungssystem element directly inside
        /// this element, with no wrapper element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("AngabenAufzeichnungssystem")]
        public System.Collections.Generic.List<Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem> AngabenAufzeichnungssystem {
            get {
                return this.angabenAufzeichnungssystemField;
            }
            set {
                this.angabenAufzeichnungssystemField = value;
            }
        }
         /// <summary>
         /// Compares only StNr, WIdNr, AllgAngaben, AngabenZuBetriebsstaette and the system list.
         /// The Specified flags and all HIS_ fields are ignored, so two records with different
         /// error lists can still be equal.
         /// </summary>
         public bool Equals(Aufzeichnung146aAufzeichnung146a other) {
            if (other == null) {
                return (false);
            }
            // Each clause accepts the same reference, including both null, or else uses the
            // field's own Equals. The list clause ignores order: it requires equal counts and that
            // no entry of this list is missing from the other, judged by the element type's
            // default equality. With this check, [A, A, B] and [A, B, B] count as equal.
            return (((this.stNrField == other.stNrField) 
                        || ((this.stNrField != null) 
                            && this.stNrField.Equals(other.stNrField)))
                    && ((this.wIdNrField == other.wIdNrField) 
                        || ((this.wIdNrField != null) 
                            && this.wIdNrField.Equals(other.wIdNrField)))
                    && ((this.allgAngabenField == other.allgAngabenField) 
                        || ((this.allgAngabenField != null) 
                            && this.allgAngabenField.Equals(other.allgAngabenField)))
                    && ((this.angabenZuBetriebsstaetteField == other.angabenZuBetriebsstaetteField) 
                        || ((this.angabenZuBetriebsstaetteField != null) 
                            && this.angabenZuBetriebsstaetteField.Equals(other.angabenZuBetriebsstaetteField)))
                    && ((this.angabenAufzeichnungssystemField == other.angabenAufzeichnungssystemField) 
                        || ((this.angabenAufzeichnungssystemField != null) 
                            && (other.angabenAufzeichnungssystemField != null)
                            && ((this.angabenAufzeichnungssystemField.Count == other.angabenAufzeichnungssystemField.Count) 
                                && !this.angabenAufzeichnungssystemField.Except(other.angabenAufzeichnungssystemField).Any()))));
        }
        /// <summary>
        /// The as-cast returns null for an unrelated type, so such objects compare unequal instead
        /// of throwing. Instances of derived types still reach the typed Equals.
        /// </summary>
        public override bool Equals(object obj) {
            if (obj == null) {
                return (false);
            }
            Aufzeichnung146aAufzeichnung146a other = (obj as Aufzeichnung146aAufzeichnung146a);
            if ((other == null)) {
                return (false);
            }
            return (Equals(other));
        }
        /// <summary>
        /// Combines the same five fields as Equals using the 17/23 multiply-add pattern. Null
        /// fields are skipped. For example, when only StNr is set the result is 17*23 + StNr's
        /// hash, which is 391 + that hash.
        /// </summary>
        public override int GetHashCode() {
            // unchecked lets the repeated multiply wrap around on overflow instead of throwing in
            // a checked build.
            unchecked {
                int hash = 17;
                if ((this.stNrField != null)) {
                    hash = ((hash * 23) + this.stNrField.GetHashCode());
                }
                if ((this.wIdNrField != null)) {
                    hash = ((hash * 23) + this.wIdNrField.GetHashCode());
                }
                if ((this.allgAngabenField != null)) {
                    hash = ((hash * 23) + this.allgAngabenField.GetHashCode());
                }
                if ((this.angabenZuBetriebsstaetteField != null)) {
                    hash = ((hash * 23) + this.angabenZuBetriebsstaetteField.GetHashCode());
                }
                if ((this.angabenAufzeichnungssystemField != null)) {
                    hash = ((hash * 23) + this.angabenAufzeichnungssystemField.GetHashCode());
                }
                return (hash);
            }
        }
        /// <summary>
        /// ReferenceEquals returns true when both sides are null or are the same object. The later
        /// casts to object stop this operator from calling itself recursively.
        /// </summary>
        public static bool operator == (Aufzeichnung146aAufzeichnung146a left, Aufzeichnung146aAufzeichnung146a right) {
            if (Object.ReferenceEquals(left, right)) {
                return (true);
            }
            if (((object)left == null) 
                        || ((object)right == null)) {
                return (false);
            }
            return (left.Equals(right));
        }
        /// <summary>
        /// Defined as the exact negation of ==, so the two operators can't disagree.
        /// </summary>
        public static bool operator != (Aufzeichnung146aAufzeichnung146a left, Aufzeichnung146aAufzeichnung146a right) {
            return !(left == right);
        }

        /// <summary>
        /// One shared flag backs every read-only HIS_*Specified property below. It is false by
        /// default, so none of the HIS_ fields are serialized until it is set to true.
        /// </summary>
        private bool HIS_FelderSpecifiedField;

        [Newtonsoft.Json.JsonIgnoreAttribute()]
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
        /// Starts as an empty list, but the setter accepts null. A null list makes DeepCopy throw,
        /// because the List copy constructor rejects null.
        /// </summary>
        private System.Collections.Generic.List<Aufzeichnung146a.ELSTER_FehlerCode> HIS_ListeFehlerField = new System.Collections.Generic.List<Aufzeichnung146a.ELSTER_FehlerCode>();

        /// <summary>
        /// The error codes collected by check() and the add/remove helpers; it is serialized when
        /// the shared flag allows.
        /// </summary>
        public System.Collections.Generic.List<Aufzeichnung146a.ELSTER_FehlerCode> HIS_ListeFehler {
            get {
                return this.HIS_ListeFehlerField;
            }
            set {
                this.HIS_ListeFehlerField = value;
            }
        }

        /// <summary>
        /// Read-only, so this list can't be switched on alone; it follows HIS_FelderSpecifiedField.
        /// </summary>
        [Newtonsoft.Json.JsonIgnoreAttribute()]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ListeFehlerSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        /// <summary>
        /// Keyed by error code, so each code holds at most one text, and Values come back in
        /// ascending key order. XmlSerializer can't handle this dictionary type, which is why it is
        /// excluded from both serializers.
        /// </summary>
        private System.Collections.Generic.SortedList<Aufzeichnung146a.ELSTER_FehlerCode, string> HIS_ListeFehlerTextField = new System.Collections.Generic.SortedList<Aufzeichnung146a.ELSTER_FehlerCode, string>();

        /// <summary>
        /// Not serialized; the string list HIS_ListeFehlerText4ExportIntern is the serialized
        /// counterpart and is passed together with this list to the conversion helper.
        /// </summary>
        [Newtonsoft.Json.JsonIgnoreAttribute()]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public System.Collections.Generic.SortedList<Aufzeichnung146a.ELSTER_FehlerCode, string> HIS_ListeFehlerText {
            get {
                return this.HIS_ListeFehlerTextField;
            }
            set {
                this.HIS_ListeFehlerTextField = value;
            }
        }

        /// <summary>
        /// Plain string list, so it can be serialized when the shared flag is on.
        /// </summary>
        private System.Collections.Generic.List<string> HIS_ListeFehlerText4ExportInternField = new System.Collections.Generic.List<string>();

        public System.Collections.Generic.List<string> HIS_ListeFehlerText4ExportIntern {
            get {
                return this.HIS_ListeFehlerText4ExportInternField;
            }
            set {
                this.HIS_ListeFehlerText4ExportInternField = value;
            }
        }

        [Newtonsoft.Json.JsonIgnoreAttribute()]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ListeFehlerText4ExportInternSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        private string HIS_ExportFirmaNrField = "";

        /// <summary>
        /// Trimmed on assignment like StNr. Null throws, so the value is never null when set
        /// through this property.
        /// </summary>
        public string HIS_ExportFirmaNr {
            get {
                return this.HIS_ExportFirmaNrField;
            }
            set {
                this.HIS_ExportFirmaNrField = value.Trim();
            }
        }
        [Newtonsoft.Json.JsonIgnoreAttribute()]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ExportFirmaNrSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        private string HIS_ExportFilialNrField = "";

        /// <summary>
        /// Appears in both preview headings as the branch number shown after HIS-FilialNr.
        /// </summary>
        public string HIS_ExportFilialNr {
            get {
                return this.HIS_ExportFilialNrField;
            }
            set {
                this.HIS_ExportFilialNrField = value.Trim();
            }
        }
        [Newtonsoft.Json.JsonIgnoreAttribute()]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ExportFilialNrSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        /// <summary>
        /// Like the four lists that follow, it starts empty, is copied by DeepCopy, and is
        /// serialized only when the shared flag is set.
        /// </summary>
        private System.Collections.Generic.List<string> HIS_ListeKassenNrField = new System.Collections.Generic.List<string>();

        public System.Collections.Generic.List<string> HIS_ListeKassenNr {
            get {
                return this.HIS_ListeKassenNrField;
            }
            set {
                this.HIS_ListeKassenNrField = value;
            }
        }
        [Newtonsoft.Json.JsonIgnoreAttribute()]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ListeKassenNrSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        private System.Collections.Generic.List<string> HIS_ListeKassenNrMeldungJField = new System.Collections.Generic.List<string>();

        public System.Collections.Generic.List<string> HIS_ListeKassenNrMeldungJ {
            get {
                return this.HIS_ListeKassenNrMeldungJField;
            }
            set {
                this.HIS_ListeKassenNrMeldungJField = value;
            }
        }
        [Newtonsoft.Json.JsonIgnoreAttribute()]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ListeKassenNrMeldungJSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        private System.Collections.Generic.List<string> HIS_ListeKassenNrMeldungNField = new System.Collections.Generic.List<string>();

        public System.Collections.Generic.List<string> HIS_ListeKassenNrMeldungN {
            get {
                return this.HIS_ListeKassenNrMeldungNField;
            }
            set {
                this.HIS_ListeKassenNrMeldungNField = value;
            }
        }
        [Newtonsoft.Json.JsonIgnoreAttribute()]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ListeKassenNrMeldungNSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        private System.Collections.Generic.List<string> HIS_ListeKassenNrExportJField = new System.Collections.Generic.List<string>();

        /// <summary>
        /// Joined with ", " into both preview headings. An empty list leaves nothing after
        /// "HIS-KassenNr ".
        /// </summary>
        public System.Collections.Generic.List<string> HIS_ListeKassenNrExportJ {
            get {
                return this.HIS_ListeKassenNrExportJField;
            }
            set {
                this.HIS_ListeKassenNrExportJField = value;
            }
        }
        [Newtonsoft.Json.JsonIgnoreAttribute()]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ListeKassenNrExportJSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        private System.Collections.Generic.List<string> HIS_ListeKassenNrExportNField = new System.Collections.Generic.List<string>();

        public System.Collections.Generic.List<string> HIS_ListeKassenNrExportN {
            get {
                return this.HIS_ListeKassenNrExportNField;
            }
            set {
                this.HIS_ListeKassenNrExportNField = value;
            }
        }
        [Newtonsoft.Json.JsonIgnoreAttribute()]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ListeKassenNrExportNSpecified {
            get {
                return this.HIS_FelderSpecifiedField;
            }
        }

        /// <summary>
        /// MemberwiseClone copies every field first, and the reference-type fields are then
        /// replaced so the copy shares no mutable objects with the original.
        /// </summary>
        public Aufzeichnung146aAufzeichnung146a DeepCopy() {
            // Strings and bools need no further step because strings are immutable, and this also
            // carries over HIS_FelderSpecifiedField and wIdNrSpecifiedField.
            Aufzeichnung146aAufzeichnung146a other = (Aufzeichnung146aAufzeichnung146a)this.MemberwiseClone();
            other.allgAngabenField = (allgAngabenField != null) ? allgAngabenField.DeepCopy() : null;
            other.angabenZuBetriebsstaetteField = (angabenZuBetriebsstaetteField != null) ? angabenZuBetriebsstaetteField.DeepCopy() : null;
            // Cleared first so that a null source list leaves the copy null instead of sharing the
            // cloned reference.
            other.angabenAufzeichnungssystemField = null;
            if (angabenAufzeichnungssystemField != null) {
                other.angabenAufzeichnungssystemField = new System.Collections.Generic.List<Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem>();
                for (int i = 0; i < angabenAufzeichnungssystemField.Count; i++) {
                    // Each entry is deep-copied through its own DeepCopy. A null entry throws
                    // NullReferenceException here.
                    other.angabenAufzeichnungssystemField.Add(angabenAufzeichnungssystemField[i].DeepCopy());
                }
            }
            // Each HIS_ collection becomes a new collection holding the same elements. If any
            // source collection is null, the constructor throws ArgumentNullException.
            other.HIS_ListeFehlerField = new System.Collections.Generic.List<Aufzeichnung146a.ELSTER_FehlerCode>(this.HIS_ListeFehlerField);
            other.HIS_ListeFehlerTextField = new System.Collections.Generic.SortedList<Aufzeichnung146a.ELSTER_FehlerCode, string>(this.HIS_ListeFehlerTextField);
            other.HIS_ListeFehlerText4ExportInternField = new System.Collections.Generic.List<string>(this.HIS_ListeFehlerText4ExportInternField);

            other.HIS_ListeKassenNrField = new System.Collections.Generic.List<string>(this.HIS_ListeKassenNrField);
            other.HIS_ListeKassenNrMeldungJField = new System.Collections.Generic.List<string>(this.HIS_ListeKassenNrMeldungJField);
            other.HIS_ListeKassenNrMeldungNField = new System.Collections.Generic.List<string>(this.HIS_ListeKassenNrMeldungNField);
            other.HIS_ListeKassenNrExportJField = new System.Collections.Generic.List<string>(this.HIS_ListeKassenNrExportJField);
            other.HIS_ListeKassenNrExportNField = new System.Collections.Generic.List<string>(this.HIS_ListeKassenNrExportNField);

            return other;
        }

        /// <summary>
        /// All three error collections are passed by ref to the static helper, so it can change or
        /// replace the list instances themselves, not just their contents.
        /// </summary>
        public void resetHIS_ListeFehler() {
            Aufzeichnung146a.resetHIS_ListeFehler(ref this.HIS_ListeFehlerField, ref this.HIS_ListeFehlerTextField, ref this.HIS_ListeFehlerText4ExportInternField);
        }

        /// <summary>
        /// Adds a code through the shared static helper, which receives the code list and both text
        /// collections, so they are updated in one call.
        /// </summary>
        public void addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode iFehlerCode) {
            Aufzeichnung146a.addHIS_Fehler(iFehlerCode, ref this.HIS_ListeFehlerField, ref this.HIS_ListeFehlerTextField, ref this.HIS_ListeFehlerText4ExportInternField);
        }

        /// <summary>
        /// Counterpart to addHIS_Fehler, using the same three ref collections.
        /// </summary>
        public void removeHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode iFehlerCode) {
            Aufzeichnung146a.removeHIS_Fehler(iFehlerCode, ref this.HIS_ListeFehlerField, ref this.HIS_ListeFehlerTextField, ref this.HIS_ListeFehlerText4ExportInternField);
        }
        /// <summary>
        /// Passes the serialized string list and the sorted text list by ref to the conversion
        /// helper.
        /// </summary>
        public void HIS_ListeFehlerText4ExportIntern2SortedListFehlerText() {
            Aufzeichnung146a.HIS_ListeFehlerText4ExportIntern2SortedListFehlerText(ref this.HIS_ListeFehlerTextField, ref this.HIS_ListeFehlerText4ExportInternField);
        }

        /// <summary>
        /// Passes the texts in ascending error-code order. A null prefix or postfix falls back to
        /// "- " and "\r\n", while an explicit empty string is kept.
        /// </summary>
        public string getHIS_ListeFehlerText(string strPrefix = null, string strPostfix = null) {
            return (Misc.getTextStringList(this.HIS_ListeFehlerText.Values.ToList(), strPrefix != null ? strPrefix : "- ", strPostfix != null ? strPostfix : "\r\n"));
        }

        /// <summary>
        /// Returns false if any part fails. It doesn't stop at the first failure, so one call
        /// collects every error code from this record.
        /// </summary>
        public bool check()
        {
            bool bRetVal = true;

            // Clearing first ensures codes left over from an earlier run don't survive into this
            // result.
            resetHIS_ListeFehler();

            // A missing sender block fails the check but adds no error code at this level.
            if (AllgAngaben != null)
            {
                if(!AllgAngaben.check())
                {
                    bRetVal = false;
                }
            }
            else
            {
                bRetVal = false;
            }

            // A missing business-site block also fails without adding a code. It also skips the
            // later count comparison, because that comparison requires this block.
            if (AngabenZuBetriebsstaette != null)
            {
                if(!AngabenZuBetriebsstaette.check())
                {
                    bRetVal = false;
                }
            }
            else
            {
                bRetVal = false;

            }

            // Both a null list and an empty list lead to the Aufzeichnungssystem_angegeben error
            // in the else branch.
            if (AngabenAufzeichnungssystem != null && AngabenAufzeichnungssystem.Count > 0)
            {
                int AnzahlMeldungJ = 0;
                List<string> ListSeriennummerAS = new List<string>();
                foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem item in AngabenAufzeichnungssystem)
                {
                    // Counts only systems flagged for notification that have no decommission
                    // value. The test is against string.Empty, so a null AusserbetriebnahmeAS is
                    // not counted.
                    if (item.HIS_MeldungJN && item.AusserbetriebnahmeAS == string.Empty)
                    {
                        AnzahlMeldungJ++;
                    }

                    // Empty serial numbers are left out of the uniqueness test, so several systems
                    // without a serial number pass.
                    if (item.SeriennummerAS != string.Empty)
                    {
                        if (!(ListSeriennummerAS.Contains(item.SeriennummerAS)))
                        {
                            ListSeriennummerAS.Add(item.SeriennummerAS);
                        }
                        else
                        {
                            // The first occurrence of a serial is accepted, and each later repeat
                            // calls addHIS_Fehler again. For example, serials "X", "X", "X" make
                            // two calls.
                            addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.SeriennummerAS_eindeutig);
                            bRetVal = false;
                        }
                    }

                    // Each item's own check runs even after a duplicate has been found.
                    if (!item.check())
                    {
                        bRetVal = false;
                    }
                }

                // Compares the declared count with the counted active systems. For example, three
                // systems where one has a decommission value gives AnzahlMeldungJ = 2, so a
                // declared count of 3 adds BS_Anzahl_plausibel.
                if (AngabenZuBetriebsstaette != null && AngabenZuBetriebsstaette.AnzahlAufzeichnungssysteme != AnzahlMeldungJ)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.BS_Anzahl_plausibel);
                    bRetVal = false;
                }
            }
            else
            {
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.Aufzeichnungssystem_angegeben);
                bRetVal = false;
            }

            return(bRetVal);
        }

        /// <summary>
        /// Builds the preview as plain text with "\r\n" line ends. When bHIS_ExportJN is false,
        /// only the heading and a notice are returned.
        /// </summary>
        public string getVorschauTextTXT(bool bHIS_ExportJN)
        {
            string strVorschau = "";

            // The heading is always written, even in the no-export branch.
            strVorschau += "Mitteilung nach § 146a Abs. 4 AO / HIS-FilialNr " + HIS_ExportFilialNr + " / HIS-KassenNr " + String.Join(", ", HIS_ListeKassenNrExportJ) + "\r\n";

            if (bHIS_ExportJN)
            {
                strVorschau += "ELSTER-Steuernummer: " + StNr + "\r\n";
                strVorschau += "\r\n";

                strVorschau += "ANGABEN ZUM ABSENDER\r\n";
                if (AllgAngaben != null)
                {
                    // Each child block supplies its own text lines. This method adds only the
                    // section title and the following blank line.
                    strVorschau += AllgAngaben.getVorschauTextTXT();
                }
                else
                {
                    strVorschau += "- KEINE Angabe -\r\n";
                }
                strVorschau += "\r\n";

                strVorschau += "ANGABEN ZUR BETRIEBSSTÄTTE\r\n";
                if (AngabenZuBetriebsstaette != null)
                {
                    strVorschau += AngabenZuBetriebsstaette.getVorschauTextTXT();
                }
                else
                {
                    strVorschau += "- KEINE Angabe -\r\n";
                }
                strVorschau += "\r\n";

                if (AngabenAufzeichnungssystem != null && AngabenAufzeichnungssystem.Count > 0)
                {
                    foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem item in AngabenAufzeichnungssystem)
                    {
                        // Only systems marked for export are listed. If the list is non-empty but
                        // no entry is marked, no eAs section appears at all, unlike the null or
                        // empty case.
                        if (item.HIS_ExportJN)
                        {
                            strVorschau += "ANGABEN ZUM ELEKTRONISCHEN AUFZEICHNUNGSSYSTEM (eAs)\r\n";
                            strVorschau += item.getVorschauTextTXT();
                            strVorschau += "\r\n";
                        }
                    }
                }
                else
                {
                    // A null or empty list still produces an eAs section containing the "KEINE
                    // Angabe" placeholder.
                    strVorschau += "ANGABEN ZUM ELEKTRONISCHEN AUFZEICHNUNGSSYSTEM (eAs)\r\n";
                    strVorschau += "- KEINE Angabe -\r\n";
                    strVorschau += "\r\n";
                }
            }
            else
            {
                strVorschau += "\r\n";
                // Explains that no notification or XML file needs to be produced for this branch.
                strVorschau += "Vorschau kann nicht angezeigt werden, da für diese Filiale KEINE Mitteilung / XML-Datei erzeugt werden muss!\r\n";
                strVorschau += "\r\n";
            }

            return strVorschau;
        }

        /// <summary>
        /// HTML version of getVorschauTextTXT with the same branches. The heading and tax number go
        /// inside a header element, and the whole result is wrapped in html and body tags.
        /// </summary>
        public string getVorschauTextHTML(bool bHIS_ExportJN)
        {
            string strVorschau = "";

            strVorschau += "<header>\r\n";
            strVorschau += "<h2>Mitteilung nach § 146a Abs. 4 AO / HIS-FilialNr " + HIS_ExportFilialNr + " / HIS-KassenNr " + String.Join(", ", HIS_ListeKassenNrExportJ) + "</h2>\r\n";
            // The header element is closed in both branches, so the markup stays balanced
            // whichever path is taken.
            if (bHIS_ExportJN)
            {
                strVorschau += "<h3>ELSTER-Steuernummer: " + StNr + "</h3>\r\n";
                strVorschau += "</header>\r\n";


                if (AllgAngaben != null)
                {
                    // Only the fallback branches write a section title here, so with data present
                    // the title comes from the child's HTML output.
                    strVorschau += AllgAngaben.getVorschauTextHTML();
                }
                else
                {
                    strVorschau += "ANGABEN ZUM ABSENDER<br>\r\n";
                    strVorschau += "- KEINE Angabe -<br>\r\n";
                }
                strVorschau += "<br>\r\n";

                if (AngabenZuBetriebsstaette != null)
                {
                    strVorschau += AngabenZuBetriebsstaette.getVorschauTextHTML();
                }
                else
                {
                    strVorschau += "ANGABEN ZUR BETRIEBSSTÄTTE<br>\r\n";
                    strVorschau += "- KEINE Angabe -<br>\r\n";
                }

                // Uses the same HIS_ExportJN filter as the text preview, so a list with no
                // exported entries adds nothing here either.
                if (AngabenAufzeichnungssystem != null && AngabenAufzeichnungssystem.Count > 0)
                {
                    foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem item in AngabenAufzeichnungssystem)
                    {
                        if (item.HIS_ExportJN)
                        {
                            strVorschau += item.getVorschauTextHTML();
                            strVorschau += "<br>\r\n";
                        }
                    }
                }
                else
                {
                    strVorschau += "ANGABEN ZUM ELEKTRONISCHEN AUFZEICHNUNGSSYSTEM (eAs)<br>\r\n";
                    strVorschau += "- KEINE Angabe -<br>\r\n";
                    strVorschau += "<br>\r\n";
                }
            }
            else
            {
                // Matches the text preview's notice, rendered as an h3 heading inside the header.
                strVorschau += "<h3>Vorschau kann nicht angezeigt werden, da für diese Filiale KEINE Mitteilung / XML - Datei erzeugt werden muss!</h3>\r\n";
                strVorschau += "</header>\r\n";
            }
            // Everything built above is wrapped here, so callers receive a complete HTML document.
            return "<html><body>\r\n" + strVorschau + "</body></html>";

        }
    }
}
