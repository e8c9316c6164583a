// The Tradebyte TBCAT and TBSTOCK classes for XmlSerializer (generated from the feed's schema, which the repository does not hold): the elements the import reads, members used only.
namespace HisTradebyteImport
{
    using System.Xml.Serialization;

    /// <summary>
    /// Root of a catalog document: XmlSerializer maps the TBCATALOG element onto this class.
    /// </summary>
    [XmlRoot("TBCATALOG")]
    public class TBCATALOG
    {
        /// <summary>
        /// Declared as object, but PRODUCTDATA is the only element mapped to it, so after
        /// deserializing Item holds a PRODUCTDATA, or null when the element is absent. Callers have
        /// to cast it.
        /// </summary>
        [XmlElement("PRODUCTDATA", typeof(PRODUCTDATA))]
        public object Item;
    }

    /// <summary>
    /// The type attribute's text must be exactly full or delta, otherwise XmlSerializer throws
    /// while deserializing.
    /// </summary>
    public enum PRODUCTDATAType { full, delta }

    public class PRODUCTDATA
    {
        /// <summary>
        /// Each PRODUCT child becomes one array entry, in document order.
        /// </summary>
        [XmlElement("PRODUCT")]
        public PRODUCT[] PRODUCT;

        /// <summary>
        /// When the attribute is missing, the field keeps the enum default, full.
        /// </summary>
        [XmlAttribute]
        public PRODUCTDATAType type;
    }

    /// <summary>
    /// The member names must match the element names in PRODUCT.Items' XmlElement attributes,
    /// because XmlSerializer uses them to record which element each item came from.
    /// </summary>
    public enum ItemsChoiceType4
    {
        P_NAME, P_TEXT, P_BRAND, P_ACTIVEDATA, P_CATEGORIES, P_COMPONENTDATA, P_TAGS, P_MEDIADATA, P_VARIANTFIELDS, ARTICLEDATA
    }

    public class PRODUCT
    {
        /// <summary>
        /// P_NR and P_NR_EXTERNAL are read from plain child elements of the same names.
        /// </summary>
        public string P_NR;

        public string P_NR_EXTERNAL;

        /// <summary>
        /// A mixed list of product children: each element becomes an object of its mapped type, and
        /// ItemsElementName at the same index names the element. Each mapped type is distinct, so a
        /// type check on the object also tells which element it came from.
        /// </summary>
        [XmlElement("P_NAME", typeof(type255StringNotNullOrTrans))]
        [XmlElement("P_TEXT", typeof(stringOrTrans))]
        [XmlElement("P_BRAND", typeof(typeStringWithKey))]
        [XmlElement("P_ACTIVEDATA", typeof(P_ACTIVEDATA))]
        [XmlElement("P_CATEGORIES", typeof(P_CATEGORIES))]
        [XmlElement("P_COMPONENTDATA", typeof(PRODUCTP_COMPONENTDATA))]
        [XmlElement("P_TAGS", typeof(PRODUCTP_TAGS))]
        [XmlElement("P_MEDIADATA", typeof(P_MEDIADATA))]
        [XmlElement("P_VARIANTFIELDS", typeof(P_VARIANTFIELDS))]
        [XmlElement("ARTICLEDATA", typeof(ARTICLEDATA))]
        [XmlChoiceIdentifier("ItemsElementName")]
        public object[] Items;

        /// <summary>
        /// XmlIgnore keeps this array out of the XML. XmlSerializer fills it in parallel with
        /// Items, so Items[i] came from the element ItemsElementName[i].
        /// </summary>
        [XmlElement("ItemsElementName")]
        [XmlIgnore]
        public ItemsChoiceType4[] ItemsElementName;
    }

    public class type255StringNotNullOrTransVALUE
    {
        /// <summary>
        /// Qualified in the XML namespace, so this reads the xml:lang attribute of each VALUE
        /// element, not a plain lang attribute.
        /// </summary>
        [XmlAttribute(Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://www.w3.org/XML/1998/namespace")]
        public string lang;

        [XmlText]
        public string Value;
    }

    public class type255StringNotNullOrTrans
    {
        [XmlElement("VALUE")]
        public type255StringNotNullOrTransVALUE[] VALUE;
    }

    public class stringOrTransVALUE
    {
        [XmlAttribute(Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://www.w3.org/XML/1998/namespace")]
        public string lang;

        [XmlText]
        public string Value;
    }

    public class stringOrTrans
    {
        [XmlElement("VALUE")]
        public stringOrTransVALUE[] VALUE;
    }

    /// <summary>
    /// Shared by typeStringWithKey and ARTICLEA_TAG. The identifier text must be id, key or name,
    /// and a missing attribute leaves id.
    /// </summary>
    public enum typeIdentifier { id, key, name }

    public class typeStringWithKey
    {
        [XmlAttribute]
        public typeIdentifier identifier;

        [XmlAttribute]
        public string key;

        /// <summary>
        /// The element's text goes into name, and the key attribute goes into key.
        /// </summary>
        [XmlText]
        public string name;
    }

    public class typeStringWithKeyOrTransVALUE
    {
        [XmlAttribute(Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://www.w3.org/XML/1998/namespace")]
        public string lang;

        [XmlText]
        public string Value;
    }

    public class typeStringWithKeyOrTrans
    {
        [XmlAttribute]
        public string key;

        [XmlElement("VALUE")]
        public typeStringWithKeyOrTransVALUE[] VALUE;
    }

    public class P_ACTIVEDATAP_ACTIVE
    {
        [XmlAttribute]
        public string channel;

        /// <summary>
        /// The text is parsed as an int, so P_ACTIVE content that is not numeric makes
        /// deserialization fail.
        /// </summary>
        [XmlText]
        public int Value;
    }

    public class P_ACTIVEDATA
    {
        [XmlElement("P_ACTIVE")]
        public P_ACTIVEDATAP_ACTIVE[] P_ACTIVE;
    }

    public class P_CATEGORIESP_CATEGORY
    {
        [XmlAttribute]
        public string type;

        /// <summary>
        /// The category's text content is stored in the field called key.
        /// </summary>
        [XmlText]
        public string key;
    }

    public class P_CATEGORIES
    {
        [XmlElement("P_CATEGORY")]
        public P_CATEGORIESP_CATEGORY[] P_CATEGORY;
    }

    public class PRODUCTP_COMPONENTDATA
    {
        [XmlElement("P_COMPONENT")]
        public typeStringWithKeyOrTrans[] P_COMPONENT;
    }

    public class typeTagVALUE
    {
        [XmlAttribute]
        public string key;
    }

    public class PRODUCTP_TAGSP_TAG
    {
        [XmlAttribute]
        public string key;

        /// <summary>
        /// VALUE children fill the array named VALUES, and only their key attribute is read.
        /// </summary>
        [XmlElement("VALUE")]
        public typeTagVALUE[] VALUES;
    }

    public class PRODUCTP_TAGS
    {
        [XmlElement("P_TAG")]
        public PRODUCTP_TAGSP_TAG[] P_TAG;
    }

    public class typeMediaRef
    {
        [XmlAttribute]
        public string type;

        [XmlAttribute]
        public string sort;

        [XmlAttribute]
        public string origname;

        [XmlText]
        public string Value;
    }

    public class P_MEDIADATA
    {
        [XmlElement("P_MEDIA")]
        public typeMediaRef[] P_MEDIA;
    }

    public class P_VARIANTFIELDS
    {
        [XmlElement("P_VARIANTFIELD")]
        public typeStringWithKey[] P_VARIANTFIELD;
    }

    public class ARTICLEDATA
    {
        [XmlElement("ARTICLE")]
        public ARTICLE[] ARTICLE;
    }

    public enum typeA_ITEMS { A_NR, A_ARTICLE_ID }

    public class ARTICLEA_TAG
    {
        [XmlAttribute]
        public typeIdentifier identifier;

        [XmlAttribute]
        public string key;

        [XmlElement("VALUE")]
        public typeTagVALUE[] VALUES;
    }

    public class A_PRICEDATAA_PRICE
    {
        [XmlAttribute]
        public string channel;

        /// <summary>
        /// A plain decimal element parsed in XML number format, with a dot as the decimal
        /// separator. When it is missing it stays 0.
        /// </summary>
        public decimal A_UVP;
    }

    public class A_PRICEDATA
    {
        /// <summary>
        /// A_PRICE children go into the field named Items.
        /// </summary>
        [XmlElement("A_PRICE")]
        public A_PRICEDATAA_PRICE[] Items;
    }

    public class ARTICLE
    {
        /// <summary>
        /// A single identifier holding the text of either A_NR or A_ARTICLE_ID, and ItemElementName
        /// tells which of the two it was.
        /// </summary>
        [XmlElement("A_NR", typeof(string))]
        [XmlElement("A_ARTICLE_ID", typeof(string))]
        [XmlChoiceIdentifier("ItemElementName")]
        public string Item;

        /// <summary>
        /// Set by XmlSerializer to the element that filled Item. The enum member names match those
        /// element names.
        /// </summary>
        [XmlIgnore]
        public typeA_ITEMS ItemElementName;

        public string A_ID;

        public string A_PROD_NR;

        public string A_EAN;

        /// <summary>
        /// With no XmlArray attribute, the wrapper element takes the field's name, so this reads an
        /// A_COMPONENTDATA element holding A_COMPONENT entries. The next three arrays follow the
        /// same pattern.
        /// </summary>
        [XmlArrayItem("A_COMPONENT")]
        public typeStringWithKeyOrTrans[] A_COMPONENTDATA;

        [XmlArrayItem("A_VARIANT")]
        public typeStringWithKeyOrTrans[] A_VARIANTDATA;

        [XmlArrayItem("A_TAG")]
        public ARTICLEA_TAG[] A_TAGS;

        [XmlArrayItem("A_MEDIA")]
        public typeMediaRef[] A_MEDIADATA;

        public A_PRICEDATA A_PRICEDATA;
    }
}

namespace HisTradebyteImport.TBStock
{
    using System.Xml.Serialization;

    /// <summary>
    /// Root of a stock document. It lives in its own namespace, so its ARTICLE does not clash with
    /// the catalog's ARTICLE.
    /// </summary>
    [XmlRoot("TBSTOCK")]
    public class TBSTOCK
    {
        /// <summary>
        /// ARTICLE elements sit directly under the root, with no wrapper element.
        /// </summary>
        [XmlElement("ARTICLE")]
        public ARTICLE[] ARTICLE;
    }

    public enum ItemsChoiceType { A_NR, A_ID }

    public class ARTICLEA_STOCK
    {
        /// <summary>
        /// identifier is kept as free text here, unlike the typeIdentifier enum used in the
        /// catalog.
        /// </summary>
        [XmlAttribute]
        public string identifier;

        [XmlAttribute]
        public string key;

        [XmlText]
        public string Value;
    }

    public class ARTICLE
    {
        /// <summary>
        /// Unlike the catalog article, an article here can carry several A_NR and A_ID entries.
        /// Each goes into Items, with its element name at the same index of ItemsElementName.
        /// </summary>
        [XmlElement("A_NR", typeof(string))]
        [XmlElement("A_ID", typeof(string))]
        [XmlChoiceIdentifier("ItemsElementName")]
        public string[] Items;

        [XmlElement("ItemsElementName")]
        [XmlIgnore]
        public ItemsChoiceType[] ItemsElementName;

        /// <summary>
        /// One entry per A_STOCK element, and the quantity stays as text in Value.
        /// </summary>
        [XmlElement("A_STOCK")]
        public ARTICLEA_STOCK[] A_STOCK;
    }
}
