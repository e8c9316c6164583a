/*
 * Holds the sender details of an ELSTER record as a serializable node: either a natural or a
 * non-natural person, plus a domestic or foreign address, along with bookkeeping fields prefixed
 * HIS_ for error codes, error texts, identifiers and change notes. check() clears the error lists,
 * records one error code for each broken mandatory or exclusion rule through the shared static
 * helpers on Aufzeichnung146a, and reports success only when nothing was recorded.
 * setHIS_ListeDatenaenderungInfo compares against a base instance and appends change lines only
 * when the person variant has switched. getInfoText, getVorschauTextTXT and getVorschauTextHTML
 * render the data as plain text or as an HTML table, and DeepCopy duplicates the whole tree. The
 * single flag HIS_FelderSpecified decides whether the HIS_ fields are written to XML.
 */
namespace MiroRo.ELSTER
{
    using System;
    using System.Linq;
    using System.Collections;
    using System.Collections.Generic;
    using System.Xml.Serialization;
    using System.Windows.Forms;
    using System.Xml;

    using Newtonsoft.Json;
    using MiroRo.Misc;

    /// <summary>
    /// AnonymousType means XmlSerializer treats this as the inline type of an element within the
    /// given namespace; renaming the class does not change the XML element names.
    /// </summary>
    [System.Xml.Serialization.XmlType(AnonymousType = true, Namespace = "http://finkonsens.de/elster/elsternachricht/aufzeichnung146a/v1")]
    public class Aufzeichnung146aAufzeichnung146aAllgAngaben : System.IEquatable<Aufzeichnung146aAufzeichnung146aAllgAngaben>
    {
        /// <summary>
        /// At most one of the two person fields is meant to be set; check() records an error when
        /// both or neither are set.
        /// </summary>
        private Aufzeichnung146aAufzeichnung146aAllgAngabenNatuerlichePerson natuerlichePersonField;
        private Aufzeichnung146aAufzeichnung146aAllgAngabenNichtNatuerlichePerson nichtNatuerlichePersonField;
        /// <summary>
        /// Starts as an empty address object, so the unguarded Adresse accesses in check() work on
        /// a fresh instance; after an explicit null assignment, check() would throw.
        /// </summary>
        private Aufzeichnung146aAufzeichnung146aAllgAngabenAdresse adresseField = new Aufzeichnung146aAufzeichnung146aAllgAngabenAdresse();
        /// <summary>
        /// Error codes recorded by check(); an empty list after check() is what makes it return
        /// true.
        /// </summary>
        private List<Aufzeichnung146a.ELSTER_FehlerCode> HIS_ListeFehlerField = new List<Aufzeichnung146a.ELSTER_FehlerCode>();
        /// <summary>
        /// Error texts keyed by error code, so enumerating Values yields them in code order, and a
        /// repeated code can hold only one text.
        /// </summary>
        private SortedList<Aufzeichnung146a.ELSTER_FehlerCode, string> HIS_ListeFehlerTextField = new SortedList<Aufzeichnung146a.ELSTER_FehlerCode, string>();

        /// <summary>
        /// Plain string form of the error texts; unlike the sorted list above it is not marked as
        /// ignored, so it is what the serializers carry.
        /// </summary>
        private List<string> HIS_ListeFehlerText4ExportInternField = new List<string>();

        /// <summary>
        /// Master switch read by every HIS_…Specified getter below; false by default, so the HIS_
        /// fields are left out of XML until it is set.
        /// </summary>
        private bool HIS_FelderSpecifiedField;
        /// <summary>
        /// String HIS_ fields start as "" rather than null, so the == string.Empty tests in check()
        /// work before any value has been assigned.
        /// </summary>
        private string HIS_FirmaNrField = "";
        private string HIS_ElsterSteuerNrField = "";
        private string HIS_WIdNrField = "";
        private bool HIS_IstGueltigField = false;

        /// <summary>
        /// Change notes appended by setHIS_ListeDatenaenderungInfo; nothing in this class clears
        /// the list, so repeated calls add further lines.
        /// </summary>
        private List<string> HIS_ListeDatenaenderungInfoField = new List<string>();

        public Aufzeichnung146aAufzeichnung146aAllgAngabenNichtNatuerlichePerson NichtNatuerlichePerson
        {
            get
            {
                return nichtNatuerlichePersonField;
            }
            set
            {
                nichtNatuerlichePersonField = value;
            }
        }

        public Aufzeichnung146aAufzeichnung146aAllgAngabenNatuerlichePerson NatuerlichePerson
        {
            get
            {
                return natuerlichePersonField;
            }
            set
            {
                natuerlichePersonField = value;
            }
        }

        public Aufzeichnung146aAufzeichnung146aAllgAngabenAdresse Adresse
        {
            get
            {
                return this.adresseField;
            }
            set
            {
                this.adresseField = value;
            }
        }

        /// <summary>
        /// Equality looks only at which person variants are present, not at their contents, the
        /// address or any HIS_ field. Example: two instances that both hold a natural person with
        /// different names compare equal.
        /// </summary>
        public bool Equals(Aufzeichnung146aAufzeichnung146aAllgAngaben other)
        {
            if (other ==null)
            {
                return false;
            }

            // Both sides compare null-ness, so "neither set" on one side matches "neither set" on
            // the other.
            return (((this.NatuerlichePerson == null) == (other.NatuerlichePerson == null)) 
                 && ((this.NichtNatuerlichePerson == null) == (other.NichtNatuerlichePerson == null)));
        }

        public override bool Equals(System.Object obj)
        {
            //Check for null values and compare run-time types.
            if (obj == null)
            {
                return false;
            }

            // The as-cast yields null for any other run-time type, so a foreign object compares
            // unequal instead of throwing.
            Aufzeichnung146aAufzeichnung146aAllgAngaben other = obj as Aufzeichnung146aAufzeichnung146aAllgAngaben;
            if (other == null)
            {
                return false;
            }

            return Equals(other);
        }

        /// <summary>
        /// The hash uses the same presence test as Equals, so equal instances get equal hashes.
        /// Example: with no person set the result is 17; with only NatuerlichePerson set it is 17 *
        /// 23 plus the hash of that fixed string.
        /// </summary>
        public override int GetHashCode()
        {
            int hash = 17;

            if (this.NatuerlichePerson != null)
                hash = hash * 23 + "NatuerlichePerson".GetHashCode();

            if (this.NichtNatuerlichePerson != null)
                hash = hash * 23 + "NichtNatuerlichePerson".GetHashCode();

            return hash;

        }

        public static bool operator ==(Aufzeichnung146aAufzeichnung146aAllgAngaben left, Aufzeichnung146aAufzeichnung146aAllgAngaben right)
        {
            // ReferenceEquals covers the case where both sides are null, as well as the same
            // instance.
            if (Object.ReferenceEquals(left, right))
            {
                return true;
            }

            // If one is null, but not both, return false.
            if (((object)left == null) || ((object)right == null))
            {
                return false;
            }

            return left.Equals(right);
        }

        public static bool operator !=(Aufzeichnung146aAufzeichnung146aAllgAngaben left, Aufzeichnung146aAufzeichnung146aAllgAngaben right)
        {
            return !(left == right);
        }

        #region Property

        /// <summary>
        /// XmlSerializer treats a public bool named XSpecified as the switch for emitting X, so
        /// this flag and the read-only Specified getters below decide whether the HIS_ members
        /// appear in XML.
        /// </summary>
        [Newtonsoft.Json.JsonIgnoreAttribute]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
            // The new value is pushed down only to NichtNatuerlichePerson, and only if one is
            // present at the time of the call; a person assigned later keeps its own flag.
            set
            {
                this.HIS_FelderSpecifiedField = value;

                if (NichtNatuerlichePerson != null)
                {
                    this.NichtNatuerlichePerson.HIS_FelderSpecified = value;
                }
            }
        }

        /// <summary>
        /// The getter returns the live list, so callers that add codes directly bypass the text
        /// lists that addHIS_Fehler fills alongside it.
        /// </summary>
        public List<Aufzeichnung146a.ELSTER_FehlerCode> HIS_ListeFehler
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

        [Newtonsoft.Json.JsonIgnoreAttribute]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ListeFehlerSpecified
        {
            get
            {
                return HIS_FelderSpecifiedField;
            }
        }

        /// <summary>
        /// Excluded from both XML and JSON, so after deserialization this sorted list is whatever
        /// the field initializer or a later call makes it, not the stored texts.
        /// </summary>
        [Newtonsoft.Json.JsonIgnoreAttribute]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public SortedList<Aufzeichnung146a.ELSTER_FehlerCode, string> HIS_ListeFehlerText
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
        /// Serializable counterpart of HIS_ListeFehlerText;
        /// HIS_ListeFehlerText4ExportIntern2SortedListFehlerText works on both lists together.
        /// </summary>
        public List<string> HIS_ListeFehlerText4ExportIntern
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

        [Newtonsoft.Json.JsonIgnoreAttribute]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ListeFehlerText4ExportInternSpecified
        {
            get
            {
                return HIS_FelderSpecifiedField;
            }
        }

        /// <summary>
        /// Only stored here; nothing in this class sets it from the result of check().
        /// </summary>
        public bool HIS_IstGueltig
        {
            get
            {
                return HIS_IstGueltigField;
            }
            set
            {
                this.HIS_IstGueltigField = value;
            }
        }

        [Newtonsoft.Json.JsonIgnoreAttribute]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_IstGueltigSpecified
        {
            get
            {
                return HIS_FelderSpecifiedField;
            }
        }

        /// <summary>
        /// Values are trimmed on assignment, so whitespace-only input becomes "" and fails the ==
        /// string.Empty tests in check(); assigning null throws NullReferenceException from Trim.
        /// </summary>
        public string HIS_FirmaNr
        {
            get
            {
                return HIS_FirmaNrField;
            }
            set
            {
                HIS_FirmaNrField = value.Trim();
            }
        }

        [Newtonsoft.Json.JsonIgnoreAttribute]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_FirmaNrSpecified
        {
            get
            {
                return HIS_FelderSpecifiedField;
            }
        }

        /// <summary>
        /// Trimmed like HIS_FirmaNr; check() requires this value to be non-empty and records an
        /// error when it is filled together with HIS_WIdNr.
        /// </summary>
        public string HIS_ELSTERSteuerNr
        {
            get
            {
                return HIS_ElsterSteuerNrField;
            }
            set
            {
                HIS_ElsterSteuerNrField = value.Trim();
            }
        }

        [Newtonsoft.Json.JsonIgnoreAttribute]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ELSTERSteuerNrSpecified
        {
            get
            {
                return HIS_FelderSpecifiedField;
            }
        }

        /// <summary>
        /// Trimmed on assignment; check() only tests whether it is non-empty alongside
        /// HIS_ELSTERSteuerNr.
        /// </summary>
        public string HIS_WIdNr
        {
            get
            {
                return HIS_WIdNrField;
            }
            set
            {
                HIS_WIdNrField = value.Trim();
            }
        }

        [Newtonsoft.Json.JsonIgnoreAttribute]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_WIdNrSpecified
        {
            get
            {
                return HIS_FelderSpecifiedField;
            }
        }

        public List<string> HIS_ListeDatenaenderungInfo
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

        [Newtonsoft.Json.JsonIgnoreAttribute]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool HIS_ListeDatenaenderungInfoSpecified
        {
            get
            {
                return HIS_FelderSpecifiedField;
            }
        }

        #endregion

        /// <summary>
        /// MemberwiseClone copies the bool and string fields, which is sufficient because strings
        /// are immutable; every reference field is then replaced so the clone shares no mutable
        /// object with the original.
        /// </summary>
        public Aufzeichnung146aAufzeichnung146aAllgAngaben DeepCopy()
        {
            Aufzeichnung146aAufzeichnung146aAllgAngaben oClone = (Aufzeichnung146aAufzeichnung146aAllgAngaben)this.MemberwiseClone();
            // Each child type's own DeepCopy is used, and a null child stays null in the clone.
            oClone.natuerlichePersonField = this.natuerlichePersonField != null ? this.natuerlichePersonField.DeepCopy() : null;
            oClone.nichtNatuerlichePersonField = this.nichtNatuerlichePersonField != null ? this.nichtNatuerlichePersonField.DeepCopy() : null;
            oClone.adresseField = this.adresseField != null ? this.adresseField.DeepCopy() : null;

            // The new lists copy elements one for one; the elements are enum codes and strings, so
            // the clone's lists are fully independent.
            oClone.HIS_ListeFehlerField = new List<Aufzeichnung146a.ELSTER_FehlerCode>(this.HIS_ListeFehlerField);
            // Copying from the existing SortedList keeps the key order; later additions to either
            // copy do not affect the other.
            oClone.HIS_ListeFehlerTextField = new SortedList<Aufzeichnung146a.ELSTER_FehlerCode, string>(this.HIS_ListeFehlerTextField);

            oClone.HIS_ListeFehlerText4ExportInternField = new List<string>(this.HIS_ListeFehlerText4ExportInternField);

            oClone.HIS_ListeDatenaenderungInfoField = new List<string>(this.HIS_ListeDatenaenderungInfoField);

            return oClone;
        }

        /// <summary>
        /// Informationstext mit allgemeinen Angaben aus den Daten des XML-Schemas generieren
        /// </summary>
        /// <returns>String mit allgemeinen Angaben</returns>
        public string getInfoText()
        {
            // Builds the short info text: the tax number line first, then whichever person parts
            // and the address are present, each supplying its own text.
            string strText = "";

            strText += "ELSTER-Steuernummer: " + HIS_ELSTERSteuerNr + "\r\n";

            // natürliche Person
            if (this.NatuerlichePerson != null)
            {
                strText += this.NatuerlichePerson.getInfoText();
            }

            // nicht natürliche Person
            if (this.NichtNatuerlichePerson != null)
            {
                strText += this.NichtNatuerlichePerson.getInfoText();
            }

            // eigene Adresse
            if (this.Adresse != null)
            {
                // The address is told whether a natural person is present, so it can format itself
                // to suit that case.
                strText += this.Adresse.getInfoText(this.NatuerlichePerson != null);
            }

            return strText;
        }

        #region Check

        /// <summary>
        /// Passed by ref so the shared helper can clear or replace all three error lists together,
        /// keeping them in step.
        /// </summary>
        public void resetHIS_ListeFehler()
        {
            MiroRo.ELSTER.Aufzeichnung146a.resetHIS_ListeFehler(ref this.HIS_ListeFehlerField
                                                              , ref this.HIS_ListeFehlerTextField
                                                              , ref this.HIS_ListeFehlerText4ExportInternField
                                                               );
        }

        /// <summary>
        /// One call records a single code in the code list and its text in both text lists through
        /// the shared helper, which may replace any of the three fields because they are passed by
        /// ref.
        /// </summary>
        public void addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode iFehlerCode)
        {
            MiroRo.ELSTER.Aufzeichnung146a.addHIS_Fehler(iFehlerCode
                                                       , ref this.HIS_ListeFehlerField
                                                       , ref this.HIS_ListeFehlerTextField
                                                       , ref this.HIS_ListeFehlerText4ExportInternField
                                                        );
        }

        public void HIS_ListeFehlerText4ExportIntern2SortedListFehlerText()
        {

            // Only the two text lists are handed over; the code list HIS_ListeFehler is left
            // untouched by this call.
            MiroRo.ELSTER.Aufzeichnung146a.HIS_ListeFehlerText4ExportIntern2SortedListFehlerText(ref this.HIS_ListeFehlerTextField
                                                                                               , ref this.HIS_ListeFehlerText4ExportInternField
                                                                                                );
        }

        /// <summary>
        /// Null arguments fall back to "- " and "\r\n"; an empty string is kept as given, so ""
        /// really removes the prefix.
        /// </summary>
        public string getHIS_ListeFehlerText(string strPrefix = null, string strPostfix = null)
        {
            // Values of the SortedList are taken in ascending error-code order, so the output
            // order follows the codes, not the order in which they were added.
            return Misc.getTextStringList(HIS_ListeFehlerText.Values.ToList()
                                        , strPrefix != null ? strPrefix : "- "
                                        , strPostfix != null ? strPostfix : "\r\n");
        }

        /// <summary>
        /// Check Aufzeichnung146a_AllgAngaben
        /// 
        /// Bispiel einer Ausschlussbedingung:
        /// XSD: <xs:element name="NatuerlichePerson" type="AllgAngaben_NatuerlichePerson" minOccurs="0"/>
        /// XSD: <xs:element name="NichtNatuerlichePerson" type="AllgAngaben_NichtNatuerlichePerson" minOccurs="0"/>
        /// Pflicht: Eine von "NatuerlichePerson" or "NichtNatuerlichePerson" muß angegeben werden.
        /// Ausschluss: Wenn "NatuerlichePerson" angegeben wird, darf "NichtNatuerlichePerson" nicht angegeben werden.
        /// </summary>
        /// <returns></returns>
        public bool check()
        {
            // Errors are reset first, so each call reflects only the current data and the result
            // is true exactly when no rule below added a code. strNow holds today's date as an ISO
            // string for the future-date test.
            string strNow = AI_ELSTER_Settings.getELSTERNowDatumISO(false);

            // ++ Gesamtes Layout "Aufzeichnung146a_AllgAngaben"
            // ++ Fehler reset
            resetHIS_ListeFehler();
            // -- Fehler reset

            // Pflicht
            if (this.HIS_ELSTERSteuerNr == string.Empty)
            {
                // Mandatory tax number; a value that was only whitespace counts as empty here
                // because the setter trims it.
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.StNr_Pflicht);
            }

            // Ausschluss
            if ((this.HIS_ELSTERSteuerNr != string.Empty) && (this.HIS_WIdNr != string.Empty))
            {
                // Tax number and HIS_WIdNr are treated as mutually exclusive: when both are
                // non-empty this code is recorded.
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_NichtNatuerlichePerson_WIdNr_Pflicht);
            }

            // Pflicht/Ausschluss Variante
            if ((this.NatuerlichePerson == null) && (this.NichtNatuerlichePerson == null))
            {
                // Neither person variant set records AA_Person_Pflicht; both set records
                // AA_Person_Ausschluss below. Exactly one set passes both tests.
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_Person_Pflicht);
            }

            if ((this.NatuerlichePerson != null) && (this.NichtNatuerlichePerson != null))
            {
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_Person_Ausschluss);
            }

            // ++ Pflicht: "natuerlichePersonField.IdNr", "natuerlichePersonField.Name", "natuerlichePersonField.Vorname"
            if (this.NatuerlichePerson != null)
            {
                // Pflicht: IdNr
                if (this.NatuerlichePerson.IdNr == string.Empty)
                {
                    // The natural-person checks run even when a non-natural person is also
                    // present, so a data set with both variants can collect errors from both
                    // branches.
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_NatuerlichePerson_IdNr_Pflicht);
                }

                // Pflicht: Anrede
                if (this.NatuerlichePerson.Anrede <= 0)
                {
                    // Anrede is numeric; zero, the unset value, and any negative value count as
                    // missing.
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_NatuerlichePerson_Anrede_Pflicht);
                }

                // Pflicht: Name
                if (this.NatuerlichePerson.Name == string.Empty)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_NatuerlichePerson_Name_Pflicht);
                }

                // Pflicht: Vorname
                if (this.NatuerlichePerson.Vorname == string.Empty)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_NatuerlichePerson_Vorname_Pflicht);
                }

                // Pflicht: Geburtsdatum
                if (this.NatuerlichePerson.Geburtsdatum == string.Empty)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_NatuerlichePerson_Geburtsdatum_Pflicht);
                }

                // Inhalt Geburtsdatum nicht in der Zukunft
                if ((this.NatuerlichePerson.Geburtsdatum != string.Empty)
                 && (string.Compare(MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.NatuerlichePerson.Geburtsdatum), strNow) > 0)
                   )
                {
                    // The dates are compared as strings, which matches chronological order only
                    // when both sides use the same fixed-width year-month-day layout. Example:
                    // "2030-01-01" against "2024-05-10" gives a positive result, so the code is
                    // recorded.
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_NatuerlichePerson_Geburtsdatum_Zukunft);
                }
            }
            // -- Pflicht: "natuerlichePersonField.IdNr", "natuerlichePersonField.Name", "natuerlichePersonField.Vorname"

            // ++ Pflich/Verzeigungen: "natuerlichePersonField", "nichtNatuerlichePersonField"
            if (this.NichtNatuerlichePerson != null)
            {
                // Pflicht: Firmenname
                if (this.NichtNatuerlichePerson.Firmenname == string.Empty)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_NichtNatuerlichePerson_Firmenname_Pflicht);
                }

                // Pflicht: Rechtsform
                if (this.NichtNatuerlichePerson.Rechtsform == 0)
                {
                    // Rechtsform is numeric and only 0 counts as missing; unlike Anrede, negative
                    // values pass.
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_NichtNatuerlichePerson_Rechtsform_Pflicht);
                }
            }
            // -- Pflich/Verzeigungen: "natuerlichePersonField", "nichtNatuerlichePersonField"

            // ++ Pflich/Verzeigungen: "adresseField.AdrInl", "adresseField.AdrAusl"
            // Pflicht: Adresse
            if ((this.Adresse.AdrInl == null) && (this.Adresse.AdrAusl == null))
            {
                // Adresse is dereferenced without a null test, so check() requires a non-null
                // address object.
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_Adresse_Adresse_Pflicht);
            }

            // Ausschluss: Adresse
            if ((this.Adresse.AdrInl != null) && (this.Adresse.AdrAusl != null))
            {
                // Domestic and foreign addresses exclude each other, mirroring the person rule:
                // both present records AA_Adresse_Adresse_Ausschluss.
                addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_Adresse_Adresse_Ausschluss);
            }

            // inländische Adresse
            if (this.Adresse.AdrInl != null)
            {
                // Pflicht: Straße
                if (this.Adresse.AdrInl.Strasse == string.Empty)
                {
                    // Both address branches can run when both addresses are set, so a conflicting
                    // address adds its missing-field codes on top of the exclusion code.
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_Adresse_AdrInl_Strasse_fehlt);
                }

                // Pflicht: Hausnummer
                if (this.Adresse.AdrInl.Hausnummer == string.Empty)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_Adresse_AdrInl_Hausnr_fehlt);
                }

                // Pflicht: Postleitzahl
                if (this.Adresse.AdrInl.Postleitzahl == string.Empty)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_Adresse_AdrInl_Plz_Pflicht);
                }

                // Pflicht: Ort
                if (this.Adresse.AdrInl.Ort == string.Empty)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_Adresse_AdrInl_Ort_Pflicht);
                }
            }

            // ausländische Adresse
            if (this.Adresse.AdrAusl != null)
            {
                // Pflicht: Straße
                if (this.Adresse.AdrAusl.Strasse == string.Empty)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_Adresse_AdrAusl_Strasse_fehlt);
                }

                // Pflicht: Hausnummer
                if (this.Adresse.AdrAusl.Hausnummer == string.Empty)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_Adresse_AdrAusl_Hausnr_fehlt);
                }

                // Pflicht: Postleitzahl
                if (this.Adresse.AdrAusl.Postleitzahl == string.Empty)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_Adresse_AdrAusl_Plz_Pflicht);
                }

                // Pflicht: Ort
                if (this.Adresse.AdrAusl.Ort == string.Empty)
                {
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_Adresse_AdrAusl_Ort_Pflicht);
                }

                // Pflicht: Land
                if (this.Adresse.AdrAusl.Land == string.Empty)
                {
                    // Only the foreign address requires Land; the domestic branch has no country
                    // check.
                    addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.AA_Adresse_AdrAusl_Land_Pflicht);
                }
            }
            // -- Pflich/Verzeigungen: "adresseField.AdrInl", "adresseField.AdrAusl"

            // -- Gesamtes Layout "Aufzeichnung146a_AllgAngaben"

            return (this.HIS_ListeFehler.Count == 0);
        }

        #endregion // Check

        /// <summary>
        /// Datenaenderungs-Information bestimmen
        /// </summary>
        /// <param name="oAllgAngaben_Basis">Basisdaten gegenüber denen die Datenänderung generiert wird</param>
        /// <returns>true: Datenänderung erkannt; false: keine Datenänderung erkannt</returns>
        public bool setHIS_ListeDatenaenderungInfo(Aufzeichnung146aAufzeichnung146aAllgAngaben oAllgAngaben_Basis)
        {
            // The base instance must not be null, because its person fields are read without a
            // guard.
            bool bRetVal = false;

            bool bAktIstNatuerlichePerson = (this.NatuerlichePerson != null);
            bool bAktIstNichtNatuerlichePerson = (this.NichtNatuerlichePerson != null);
            bool bBasisIstNatuerlichePerson = (oAllgAngaben_Basis.NatuerlichePerson != null);
            bool bBasisIstNichtNatuerlichePerson = (oAllgAngaben_Basis.NichtNatuerlichePerson != null);

            // Change notes are produced only when the person variant switched, for example from
            // natural to non-natural person; edits within the same variant return false here and
            // add nothing.
            if( (bAktIstNatuerlichePerson == bBasisIstNatuerlichePerson)
             && (bAktIstNichtNatuerlichePerson == bBasisIstNichtNatuerlichePerson)
             )
            {
                // keine Stammdatenänderung möglich
                return false;
            }

            // Stammdaten Aktuell (Sammlung der Stammdaten)
            string strAnredeText_Aktuell = "";
            string strName_Aktuell = "";
            string strVorname_Aktuell = "";
            string strNamenszusatz_Aktuell = "";
            string strGeburtsdatum_Aktuell = "";
            string strIdNr_Aktuell = "";

            string strFirmenname_Aktuell = "";
            string strRechtsform_Aktuell = "";

            // Fields of a variant that is absent stay "", so after a switch every non-empty field
            // of the vanished variant shows up as a change against "".
            if (this.NatuerlichePerson != null)
            {
                strAnredeText_Aktuell = this.NatuerlichePerson.HIS_AnredeText;
                strName_Aktuell = this.NatuerlichePerson.Name;
                strVorname_Aktuell = this.NatuerlichePerson.Vorname;
                strNamenszusatz_Aktuell = this.NatuerlichePerson.Namenszusatz;
                strGeburtsdatum_Aktuell = this.NatuerlichePerson.Geburtsdatum;
                strIdNr_Aktuell = this.NatuerlichePerson.IdNr;
            }

            // Stammdaten Basis (Sammlung der Stammdaten)
            string strAnredeText_Basis = "";
            string strName_Basis = "";
            string strVorname_Basis = "";
            string strNamenszusatz_Basis = "";
            string strGeburtsdatum_Basis = "";
            string strIdNr_Basis = "";

            string strFirmenname_Basis = "";
            string strRechtsform_Basis = "";
            if (oAllgAngaben_Basis.NatuerlichePerson != null)
            {
                strAnredeText_Basis = oAllgAngaben_Basis.NatuerlichePerson.HIS_AnredeText;
                strName_Basis = oAllgAngaben_Basis.NatuerlichePerson.Name;
                strVorname_Basis = oAllgAngaben_Basis.NatuerlichePerson.Vorname;
                strNamenszusatz_Basis = oAllgAngaben_Basis.NatuerlichePerson.Namenszusatz;
                strGeburtsdatum_Basis = oAllgAngaben_Basis.NatuerlichePerson.Geburtsdatum;
                strIdNr_Basis = oAllgAngaben_Basis.NatuerlichePerson.IdNr;
            }

            // Vergleiche
            if (strIdNr_Aktuell != strIdNr_Basis)
            {
                // Example: base natural person with IdNr "123", current non-natural person: ""
                // differs from "123", so an IdNr line is appended together with both values.
                addHIS_DatenaenderungInfo(strIdNr_Aktuell, strIdNr_Basis, "Natürliche Person IdNr: ");       
            }

            if (strAnredeText_Aktuell != strAnredeText_Basis)
            {
                addHIS_DatenaenderungInfo(strAnredeText_Aktuell, strAnredeText_Basis, "Natürliche Person Anrede: ");  
            }

            if (strName_Aktuell != strName_Basis)
            {
                addHIS_DatenaenderungInfo(strName_Aktuell, strName_Basis, "Natürliche Person Name: ");
            }

            if (strVorname_Aktuell != strVorname_Basis)
            {
                addHIS_DatenaenderungInfo(strVorname_Aktuell, strVorname_Basis, "Natürliche Person Vorname: ");
            }

            if (strNamenszusatz_Aktuell != strNamenszusatz_Basis)
            {
                addHIS_DatenaenderungInfo(strNamenszusatz_Aktuell, strNamenszusatz_Basis, "Natürliche Person Namenszusatz: ");
            }

            if (strGeburtsdatum_Aktuell != strGeburtsdatum_Basis)
            {
                addHIS_DatenaenderungInfo(strGeburtsdatum_Aktuell, strGeburtsdatum_Basis, "Natürliche Person Geburtsdatum: ");
            }

            // The company data is gathered after the natural-person comparisons, so in the list
            // natural-person lines always come before company lines.
            if (this.NichtNatuerlichePerson != null)
            {
                strFirmenname_Aktuell = this.NichtNatuerlichePerson.Firmenname;
                strRechtsform_Aktuell = this.NichtNatuerlichePerson.HIS_RechtsformText;
            }

            if (oAllgAngaben_Basis.NichtNatuerlichePerson != null)
            {
                strFirmenname_Basis = oAllgAngaben_Basis.NichtNatuerlichePerson.Firmenname;
                strRechtsform_Basis = oAllgAngaben_Basis.NichtNatuerlichePerson.HIS_RechtsformText;
            }


            // String != compares values, so null and "" count as different if a child property
            // returns null.
            if (strFirmenname_Aktuell != strFirmenname_Basis)
            {
                addHIS_DatenaenderungInfo(strFirmenname_Aktuell, strFirmenname_Basis, "Nicht natürliche Person Firmenname: ");
            }

            if (strRechtsform_Aktuell != strRechtsform_Basis)
            {
                addHIS_DatenaenderungInfo(strRechtsform_Aktuell, strRechtsform_Basis, "Nicht natürliche Person Rechtsform: ");
            }

            // Once the variant switch has been detected the result is true, even if every compared
            // field happened to match and no line was appended.
            bRetVal = true;

            return bRetVal;
        }

        private void addHIS_DatenaenderungInfo(string strWert_Aktuell, string strWert_Basis, string strPrefix)
        {
            // Passed by ref so the shared helper can append to the list or replace it; the current
            // value comes before the base value.
            Aufzeichnung146a.addHIS_DatenaenderungInfo(strWert_Aktuell, strWert_Basis, strPrefix, ref this.HIS_ListeDatenaenderungInfoField);
        }


        /// <summary>
        /// Uses the same defaults as getHIS_ListeFehlerText, but lines keep their insertion order
        /// because this is a plain list.
        /// </summary>
        public string getHIS_ListeDatenaenderungInfoText(string strPrefix = null, string strPostfix = null)
        {
            return Misc.getTextStringList(this.HIS_ListeDatenaenderungInfoField
                                        , strPrefix != null ? strPrefix : "- "
                                        , strPostfix != null ? strPostfix : "\r\n");
        }

        public string getVorschauTextTXT()
        {
            string strOut = "";

            // The else-if chain means a natural person hides a non-natural one when both are set,
            // so the preview shows only one variant.
            if (this.NatuerlichePerson != null)
            {
                strOut += "Natürliche Person \r\n";
                strOut += "  IdNr: " + NatuerlichePerson.IdNr + "\r\n";
                strOut += "  Anrede: " + NatuerlichePerson.HIS_AnredeText + "\r\n";
                strOut += "  Name: " + NatuerlichePerson.Name + "\r\n";
                strOut += "  Vorname: " + NatuerlichePerson.Vorname + "\r\n";
                strOut += "  Namenszusatz: " + NatuerlichePerson.Namenszusatz + "\r\n";
                strOut += "  Geburtsdatum: " + NatuerlichePerson.Geburtsdatum + "\r\n";
            }
            else if (this.NichtNatuerlichePerson != null)
            {
                strOut += "Nicht natürliche Person \r\n";
                strOut += "  Firmenname: " + NichtNatuerlichePerson.Firmenname + "\r\n";
                strOut += "  Rechtsform: " + NichtNatuerlichePerson.HIS_RechtsformText + "\r\n";
            }
            else
            {
                strOut += "- KEINE Angabe -\r\n";
            }

            // The "Adresse" heading is always written; the lines under it come from the domestic
            // address first, otherwise the foreign one, otherwise a placeholder.
            strOut += "Adresse \r\n";
            if (this.Adresse != null)
            {
                if (this.Adresse.AdrInl != null)
                {
                    strOut += "  Straße: " + Adresse.AdrInl.Strasse + "\r\n";
                    strOut += "  Hausnummer: " + Adresse.AdrInl.Hausnummer + "\r\n";
                    // The house-number suffix line is written only when the suffix differs from
                    // "".
                    if(Adresse.AdrInl.Hausnummernzusatz != string.Empty)
                    {
                        strOut += "  Hausnummernzusatz: " + Adresse.AdrInl.Hausnummernzusatz + "\r\n";
                    }

                    strOut += "  Postleitzahl: " + Adresse.AdrInl.Postleitzahl + "\r\n";
                    strOut += "  Ort: " + Adresse.AdrInl.Ort + "\r\n";
                }
                else if (this.Adresse.AdrAusl != null)
                {
                    strOut += "  Straße: " + Adresse.AdrAusl.Strasse + "\r\n";
                    strOut += "  Hausnummer: " + Adresse.AdrAusl.Hausnummer + "\r\n";
                    if (Adresse.AdrAusl.Hausnummernzusatz != string.Empty)
                    {
                        strOut += "  Hausnummernzusatz: " + Adresse.AdrAusl.Hausnummernzusatz + "\r\n";
                    }

                    strOut += "  Postleitzahl: " + Adresse.AdrAusl.Postleitzahl + "\r\n";
                    strOut += "  Ort: " + Adresse.AdrAusl.Ort + "\r\n";
                    strOut += "  Land: " + Adresse.AdrAusl.Land + "\r\n";
                }
                else
                {
                    strOut += "- KEINE Angabe -\r\n";
                }
            }
            else
            {
                strOut += "- KEINE Angabe -\r\n";
            }

            return strOut;
        }

        /// <summary>
        /// Produces the rows of a three-column table, which are wrapped in a bordered table element
        /// at the end; headings span all three columns and data rows use two columns for the label.
        /// </summary>
        public string getVorschauTextHTML()
        {
            string strOut = "";

            strOut += "  <tr><th align=\"left\" colspan=\"3\">ANGABEN ZUM ABSENDER</th></tr>\r\n";

            // Same precedence as the text preview: a natural person is shown in preference to a
            // non-natural one.
            if (this.NatuerlichePerson != null)
            {
                strOut += "  <tr><th align=\"left\" colspan=\"3\">Natürliche Person </th></tr>\r\n";
                strOut += "  <tr><td align=\"left\" colspan=\"2\">IdNr: </td><td align=\"left\">" + NatuerlichePerson.IdNr + "</td></tr>\r\n";
                strOut += "  <tr><td align=\"left\" colspan=\"2\">Anrede: </td><td align=\"left\">" + NatuerlichePerson.HIS_AnredeText + "</td></tr>\r\n";
                strOut += "  <tr><td align=\"left\" colspan=\"2\">Name: </td><td align=\"left\">" + NatuerlichePerson.Name + "</td></tr>\r\n";
                strOut += "  <tr><td align=\"left\" colspan=\"2\">Vorname: </td><td align=\"left\">" + NatuerlichePerson.Vorname + "</td></tr>\r\n";
                strOut += "  <tr><td align=\"left\" colspan=\"2\">Namenszusatz: </td><td align=\"left\">" + NatuerlichePerson.Namenszusatz + "</td></tr>\r\n";
                strOut += "  <tr><td align=\"left\" colspan=\"2\">Geburtsdatum: </td><td align=\"left\">" + NatuerlichePerson.Geburtsdatum + "</td></tr>\r\n";
            }
            else if (this.NichtNatuerlichePerson != null)
            {
                strOut += "  <tr><th align=\"left\" colspan=\"3\">Nicht natürliche Person </th></tr>\r\n";
                strOut += "  <tr><td align=\"left\" colspan=\"2\">Firmenname: </td><td align=\"left\">" + NichtNatuerlichePerson.Firmenname + "</td></tr>\r\n";
                strOut += "  <tr><td align=\"left\" colspan=\"2\">Rechtsform: </td><td align=\"left\">" + NichtNatuerlichePerson.HIS_RechtsformText + "</td></tr>\r\n";
            }
            else
            {
                strOut += "  <tr><th align=\"left\" colspan=\"3\">- KEINE Angabe -</th></tr>\r\n";
            }

            if (this.Adresse != null)
            {
                if (this.Adresse.AdrInl != null)
                {
                    // Only the first domestic row sets fixed column widths; the following rows
                    // leave the label column blank so "Adresse" appears once.
                    strOut += "  <tr><td align=\"left\" width=100>Adresse </td><td align=\"left\" width=150>Straße: </td><td align=\"left\">" + Adresse.AdrInl.Strasse + "</td></tr>\r\n";
                    strOut += "  <tr><td align=\"left\">       </td><td align=\"left\">Hausnummer: </td><td align=\"left\">" + Adresse.AdrInl.Hausnummer + "</td></tr>\r\n";
                    if (Adresse.AdrInl.Hausnummernzusatz != string.Empty)
                    {
                        strOut += "  <tr><td align=\"left\">       </td><td align=\"left\">Hausnummernzusatz: </td><td align=\"left\">" + Adresse.AdrInl.Hausnummernzusatz + "</td></tr>\r\n";
                    }
                    strOut += "  <tr><td align=\"left\">       </td><td align=\"left\">Postleitzahl: </td><td align=\"left\">" + Adresse.AdrInl.Postleitzahl + "</td></tr>\r\n";
                    strOut += "  <tr><td align=\"left\">       </td><td align=\"left\">Ort: </td><td align=\"left\">" + Adresse.AdrInl.Ort + "</td></tr>\r\n";
                }
                else if(this.Adresse.AdrAusl != null)
                {
                    // The foreign branch writes its first row without the width attributes that
                    // the domestic branch sets.
                    strOut += "  <tr><td align=\"left\">Adresse </td><td align=\"left\">Straße: </td><td align=\"left\">" + Adresse.AdrAusl.Strasse + "</td></tr>\r\n";
                    strOut += "  <tr><td align=\"left\">       </td><td align=\"left\">Hausnummer: </td><td align=\"left\">" + Adresse.AdrAusl.Hausnummer + "</td></tr>\r\n";
                    if (Adresse.AdrAusl.Hausnummernzusatz != string.Empty)
                    {
                        strOut += "  <tr><td align=\"left\">       </td><td align=\"left\">Hausnummernzusatz: </td><td align=\"left\">" + Adresse.AdrAusl.Hausnummernzusatz + "</td></tr>\r\n";
                    }
                    strOut += "  <tr><td align=\"left\">       </td><td align=\"left\">Postleitzahl: </td><td align=\"left\">" + Adresse.AdrAusl.Postleitzahl + "</td></tr>\r\n";
                    strOut += "  <tr><td align=\"left\">       </td><td align=\"left\">Ort: </td><td align=\"left\">" + Adresse.AdrAusl.Ort + "</td></tr>\r\n";
                    strOut += "  <tr><td align=\"left\">       </td><td align=\"left\">Land: </td><td align=\"left\">" + Adresse.AdrAusl.Land + "</td></tr>\r\n";
                }
                else
                {
                    strOut += "  <tr><td align=\"left\" width=100>Adresse </td><td align=\"left\" width=150></td><td align=\"left\">- KEINE Angabe -</td></tr>\r\n";
                }
            }
            else
            {
                // "Adresse ".TrimEnd() + ": " yields "Adresse: ", so this label carries a colon
                // that the other branches lack.
                strOut += "  <tr><td align=\"left\" width=100>" + "Adresse ".TrimEnd() + ": </td><td align=\"left\" width=150></td><td align=\"left\">- KEINE Angabe - </td></tr>\r\n";
            }

            // The rows are only valid inside the table element added here, so callers receive a
            // complete table, not bare rows.
            return "<table border=1 width=100%>\r\n" + strOut + "</table>\r\n";
        }
    }
}
