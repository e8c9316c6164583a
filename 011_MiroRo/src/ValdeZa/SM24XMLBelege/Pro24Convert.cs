/*
 * Maps an XML document of the form docdata/doc/head and docdata/doc/positions/position onto plain
 * classes for System.Xml.Serialization.XmlSerializer. The root holds a flat list of doc entries.
 * Each doc has one head and a wrapped list of positions. A position carries a two-level chain of
 * successor phases and a size breakdown. Every class is only public get/set properties over
 * private fields, so the serializer alone decides the mapping. Element names follow the property
 * names unless an attribute overrides them. Text is converted to the declared CLR type, and the
 * whole read fails when a value does not fit that type.
 */
namespace ValdeZa.SM24XMLBelege {
    using System.Xml.Serialization;


    /// <summary>
    /// AnonymousType=true keeps this type out of a generated schema as a named type. The root
    /// element is named docdata after the class and has no namespace. IsNullable=false means a null
    /// root is not written as an xsi:nil element.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="", IsNullable=false)]
    public class docdata {
        
        private docdataDoc[] docField;
        
        /// <summary>
        /// XmlElement on an array makes each doc a direct child of docdata with no wrapper element,
        /// so three doc elements give an array of length 3. Changing the name "doc" changes both
        /// what is read and what is written.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("doc")]
        public docdataDoc[] doc {
            get {
                return this.docField;
            }
            set {
                this.docField = value;
            }
        }
    }
    
    /// <summary>
    /// One document: the serializer writes head first and then positions, following the declaration
    /// order of the properties.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class docdataDoc {
        
        private docdataDocHead headField;
        
        /// <summary>
        /// A null array writes no positions element at all.
        /// </summary>
        private docdataDocPosition[] positionsField;
        
        public docdataDocHead head {
            get {
                return this.headField;
            }
            set {
                this.headField = value;
            }
        }
        
        /// <summary>
        /// XmlArrayItem turns positions into a wrapper element with repeated position children, so
        /// &lt;positions&gt;&lt;position/&gt;&lt;position/&gt;&lt;/positions&gt; yields two
        /// entries. IsNullable=false means a null item is not emitted as an xsi:nil element.
        /// </summary>
        [System.Xml.Serialization.XmlArrayItemAttribute("position", IsNullable=false)]
        public docdataDocPosition[] positions {
            get {
                return this.positionsField;
            }
            set {
                this.positionsField = value;
            }
        }
    }
    
    /// <summary>
    /// Header of one document. Only orderheadid and sbhorderid are numeric. Every other member,
    /// including docdate and docamountgross, is kept as raw text, so the serializer accepts any
    /// content for them and no format is checked here.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class docdataDocHead {
        
        /// <summary>
        /// As a uint, the text must be a whole number from 0 to 4294967295, so a negative or
        /// fractional value makes Deserialize throw. There is no Specified companion, so the value
        /// is always written, and a missing element leaves 0, which cannot be told apart from a
        /// real 0.
        /// </summary>
        private uint orderheadidField;
        
        /// <summary>
        /// As a string, an empty element reads as an empty string, while a missing element leaves
        /// null.
        /// </summary>
        private string foreignorderidField;
        
        private string doctypeField;
        
        private string sbhordernumberField;
        
        /// <summary>
        /// A ulong rather than a uint like orderheadid, so values above 4294967295 are accepted
        /// here. A missing element reads as 0.
        /// </summary>
        private ulong sbhorderidField;
        
        /// <summary>
        /// Kept as a string, so no date format is enforced on read or write, and the text passes
        /// through unchanged.
        /// </summary>
        private string docdateField;
        
        private string docsourceField;
        
        private string doccompletedField;
        
        private string doccurrencyField;
        
        /// <summary>
        /// Amount as text, so no decimal separator or culture rules apply, unlike the decimal
        /// members of the order position classes.
        /// </summary>
        private string docamountgrossField;
        
        private string doccommentField;
        
        private string docpayedField;
        
        private string doccustomerinformedField;
        
        private string docpaymentField;
        
        private string docshippingtypeField;
        
        private string docshippingmodeField;
        
        private docdataDocHeadItem[] doctrackingidsField;
        
        public uint orderheadid {
            get {
                return this.orderheadidField;
            }
            set {
                this.orderheadidField = value;
            }
        }
        
        public string foreignorderid {
            get {
                return this.foreignorderidField;
            }
            set {
                this.foreignorderidField = value;
            }
        }
        
        public string doctype {
            get {
                return this.doctypeField;
            }
            set {
                this.doctypeField = value;
            }
        }
        
        public string sbhordernumber {
            get {
                return this.sbhordernumberField;
            }
            set {
                this.sbhordernumberField = value;
            }
        }
        
        public ulong sbhorderid {
            get {
                return this.sbhorderidField;
            }
            set {
                this.sbhorderidField = value;
            }
        }
        
        public string docdate {
            get {
                return this.docdateField;
            }
            set {
                this.docdateField = value;
            }
        }
        
        public string docsource {
            get {
                return this.docsourceField;
            }
            set {
                this.docsourceField = value;
            }
        }
        
        public string doccompleted {
            get {
                return this.doccompletedField;
            }
            set {
                this.doccompletedField = value;
            }
        }
        
        public string doccurrency {
            get {
                return this.doccurrencyField;
            }
            set {
                this.doccurrencyField = value;
            }
        }
        
        public string docamountgross {
            get {
                return this.docamountgrossField;
            }
            set {
                this.docamountgrossField = value;
            }
        }
        
        public string doccomment {
            get {
                return this.doccommentField;
            }
            set {
                this.doccommentField = value;
            }
        }
        
        public string docpayed {
            get {
                return this.docpayedField;
            }
            set {
                this.docpayedField = value;
            }
        }
        
        public string doccustomerinformed {
            get {
                return this.doccustomerinformedField;
            }
            set {
                this.doccustomerinformedField = value;
            }
        }
        
        public string docpayment {
            get {
                return this.docpaymentField;
            }
            set {
                this.docpaymentField = value;
            }
        }
        
        public string docshippingtype {
            get {
                return this.docshippingtypeField;
            }
            set {
                this.docshippingtypeField = value;
            }
        }
        
        public string docshippingmode {
            get {
                return this.docshippingmodeField;
            }
            set {
                this.docshippingmodeField = value;
            }
        }
        
        /// <summary>
        /// The property name gives the wrapper element doctrackingids, and the attribute gives its
        /// repeated child name item. Each item maps to one docdataDocHeadItem.
        /// </summary>
        [System.Xml.Serialization.XmlArrayItemAttribute("item", IsNullable=false)]
        public docdataDocHeadItem[] doctrackingids {
            get {
                return this.doctrackingidsField;
            }
            set {
                this.doctrackingidsField = value;
            }
        }
    }
    
    /// <summary>
    /// One tracking entry with three string values. The element name shipper_service includes the
    /// underscore exactly as written.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class docdataDocHeadItem {
        
        private string trackingidField;
        
        private string shipperField;
        
        private string shipper_serviceField;
        
        public string trackingid {
            get {
                return this.trackingidField;
            }
            set {
                this.trackingidField = value;
            }
        }
        
        public string shipper {
            get {
                return this.shipperField;
            }
            set {
                this.shipperField = value;
            }
        }
        
        public string shipper_service {
            get {
                return this.shipper_serviceField;
            }
            set {
                this.shipper_serviceField = value;
            }
        }
    }
    
    /// <summary>
    /// One position. Three value-type members, wwsid, shopid and webshoporderposid, are optional
    /// through Specified flags. sbhposid has no flag, so it is always written and reads as 0 when
    /// absent.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class docdataDocPosition {
        
        private ulong sbhposidField;
        
        private string postypeField;
        
        private string serviceField;
        
        private uint wwsidField;
        
        /// <summary>
        /// Backing store for wwsidSpecified. XmlSerializer writes the wwsid element only when this
        /// is true and sets it to true when the element is read. A wwsid assigned in code therefore
        /// stays out of the output unless this flag is set as well.
        /// </summary>
        private bool wwsidFieldSpecified;
        
        private uint shopidField;
        
        private bool shopidFieldSpecified;
        
        private byte webshoporderposidField;
        
        private bool webshoporderposidFieldSpecified;
        
        private docdataDocPositionPossuccessors possuccessorsField;
        
        private string posstatusField;
        
        private docdataDocPositionSizes sizesField;
        
        private string pospayedField;
        
        public ulong sbhposid {
            get {
                return this.sbhposidField;
            }
            set {
                this.sbhposidField = value;
            }
        }
        
        public string postype {
            get {
                return this.postypeField;
            }
            set {
                this.postypeField = value;
            }
        }
        
        public string service {
            get {
                return this.serviceField;
            }
            set {
                this.serviceField = value;
            }
        }
        
        public uint wwsid {
            get {
                return this.wwsidField;
            }
            set {
                this.wwsidField = value;
            }
        }
        
        /// <summary>
        /// XmlIgnore keeps the flag itself out of the XML. The serializer pairs it with wwsid by
        /// the name pattern member plus Specified, so renaming either property breaks the pairing.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool wwsidSpecified {
            get {
                return this.wwsidFieldSpecified;
            }
            set {
                this.wwsidFieldSpecified = value;
            }
        }
        
        public uint shopid {
            get {
                return this.shopidField;
            }
            set {
                this.shopidField = value;
            }
        }
        
        /// <summary>
        /// The same pairing applies to shopid: setting shopid to 5 without setting this flag to
        /// true writes no shopid element.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool shopidSpecified {
            get {
                return this.shopidFieldSpecified;
            }
            set {
                this.shopidFieldSpecified = value;
            }
        }
        
        /// <summary>
        /// A byte limits the value to 0..255, so an element holding 300 makes deserialization fail.
        /// The flag below decides whether the value is written.
        /// </summary>
        public byte webshoporderposid {
            get {
                return this.webshoporderposidField;
            }
            set {
                this.webshoporderposidField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool webshoporderposidSpecified {
            get {
                return this.webshoporderposidFieldSpecified;
            }
            set {
                this.webshoporderposidFieldSpecified = value;
            }
        }
        
        /// <summary>
        /// A single wrapper object, not an array. It holds exactly one possuccessor, which in turn
        /// can hold one more level.
        /// </summary>
        public docdataDocPositionPossuccessors possuccessors {
            get {
                return this.possuccessorsField;
            }
            set {
                this.possuccessorsField = value;
            }
        }
        
        public string posstatus {
            get {
                return this.posstatusField;
            }
            set {
                this.posstatusField = value;
            }
        }
        
        /// <summary>
        /// One sizes object per position. A missing sizes element leaves this null, so check it
        /// before reaching size or count.
        /// </summary>
        public docdataDocPositionSizes sizes {
            get {
                return this.sizesField;
            }
            set {
                this.sizesField = value;
            }
        }
        
        public string pospayed {
            get {
                return this.pospayedField;
            }
            set {
                this.pospayedField = value;
            }
        }
    }
    
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class docdataDocPositionPossuccessors {
        
        private docdataDocPositionPossuccessorsPossuccessor possuccessorField;
        
        public docdataDocPositionPossuccessorsPossuccessor possuccessor {
            get {
                return this.possuccessorField;
            }
            set {
                this.possuccessorField = value;
            }
        }
    }
    
    /// <summary>
    /// First successor level: an id, three phase texts and a nested possuccessors for the second
    /// level. possuccphasenumber is a string, so leading zeros or non-digit text are kept as given.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class docdataDocPositionPossuccessorsPossuccessor {
        
        private ulong possuccidField;
        
        private string possuccphaseField;
        
        private string possuccphaseshortField;
        
        private string possuccphasenumberField;
        
        private docdataDocPositionPossuccessorsPossuccessorPossuccessors possuccessorsField;
        
        public ulong possuccid {
            get {
                return this.possuccidField;
            }
            set {
                this.possuccidField = value;
            }
        }
        
        public string possuccphase {
            get {
                return this.possuccphaseField;
            }
            set {
                this.possuccphaseField = value;
            }
        }
        
        public string possuccphaseshort {
            get {
                return this.possuccphaseshortField;
            }
            set {
                this.possuccphaseshortField = value;
            }
        }
        
        public string possuccphasenumber {
            get {
                return this.possuccphasenumberField;
            }
            set {
                this.possuccphasenumberField = value;
            }
        }
        
        public docdataDocPositionPossuccessorsPossuccessorPossuccessors possuccessors {
            get {
                return this.possuccessorsField;
            }
            set {
                this.possuccessorsField = value;
            }
        }
    }
    
    /// <summary>
    /// Second-level wrapper. Its possuccessor class has no possuccessors property, so nesting stops
    /// here. Deeper elements in the input are not mapped to any property and are skipped by the
    /// serializer.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class docdataDocPositionPossuccessorsPossuccessorPossuccessors {
        
        private docdataDocPositionPossuccessorsPossuccessorPossuccessorsPossuccessor possuccessorField;
        
        public docdataDocPositionPossuccessorsPossuccessorPossuccessorsPossuccessor possuccessor {
            get {
                return this.possuccessorField;
            }
            set {
                this.possuccessorField = value;
            }
        }
    }
    
    /// <summary>
    /// Carries the same four members as the first level but is a separate class. A change to one
    /// level's members must be repeated in the other to keep both levels alike.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class docdataDocPositionPossuccessorsPossuccessorPossuccessorsPossuccessor {
        
        private ulong possuccidField;
        
        private string possuccphaseField;
        
        private string possuccphaseshortField;
        
        private string possuccphasenumberField;
        
        public ulong possuccid {
            get {
                return this.possuccidField;
            }
            set {
                this.possuccidField = value;
            }
        }
        
        public string possuccphase {
            get {
                return this.possuccphaseField;
            }
            set {
                this.possuccphaseField = value;
            }
        }
        
        public string possuccphaseshort {
            get {
                return this.possuccphaseshortField;
            }
            set {
                this.possuccphaseshortField = value;
            }
        }
        
        public string possuccphasenumber {
            get {
                return this.possuccphasenumberField;
            }
            set {
                this.possuccphasenumberField = value;
            }
        }
    }
    
    /// <summary>
    /// Size breakdown of a position: one size element plus a count. The count is a byte, so it must
    /// stay within 0..255.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class docdataDocPositionSizes {
        
        private docdataDocPositionSizesSize sizeField;
        
        private byte countField;
        
        public docdataDocPositionSizesSize size {
            get {
                return this.sizeField;
            }
            set {
                this.sizeField = value;
            }
        }
        
        /// <summary>
        /// This count is separate from the per-size counters; nothing here sums count_open,
        /// count_delivered and count_returned into it.
        /// </summary>
        public byte count {
            get {
                return this.countField;
            }
            set {
                this.countField = value;
            }
        }
    }
    
    /// <summary>
    /// Per-size counters, all bytes. A value of 256, or a negative number, in any of sizeid,
    /// count_open, count_delivered or count_returned fails the whole deserialization. Missing
    /// elements read as 0.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class docdataDocPositionSizesSize {
        
        private byte sizeidField;
        
        private byte count_openField;
        
        private byte count_deliveredField;
        
        private byte count_returnedField;
        
        public byte sizeid {
            get {
                return this.sizeidField;
            }
            set {
                this.sizeidField = value;
            }
        }
        
        public byte count_open {
            get {
                return this.count_openField;
            }
            set {
                this.count_openField = value;
            }
        }
        
        public byte count_delivered {
            get {
                return this.count_deliveredField;
            }
            set {
                this.count_deliveredField = value;
            }
        }
        
        public byte count_returned {
            get {
                return this.count_returnedField;
            }
            set {
                this.count_returnedField = value;
            }
        }
    }
}
