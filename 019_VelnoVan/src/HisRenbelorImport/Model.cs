/*
 * Defines the shape of an XML stock export so that XmlSerializer can read it into objects. A Shop
 * root carries branch and export attributes and holds repeated Model elements. Each Model holds
 * Color elements, each Color holds Size elements, each Size holds Branch elements, and each Branch
 * holds Order elements. Every class only pairs backing fields with get/set properties, so all
 * reading and type conversion happen inside XmlSerializer. Prices and the export date stay
 * strings, while the VAT, stock, delivery and quantity fields are converted to numeric types while
 * reading.
 */
namespace HisRenbelorImport
{
    using System.Xml.Serialization;

    /// <summary>
    /// Root of the export tree. XmlRoot renames it, so the serializer expects an element named Shop
    /// in no namespace. A document whose root has any other name or namespace makes Deserialize
    /// throw InvalidOperationException.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.Xml.Serialization.XmlRootAttribute(Namespace = "", IsNullable = false, ElementName = "Shop")]
    public class AI_RenbelorDataExport
    {

        /// <summary>
        /// Backs the repeated Model children of Shop. The XmlElement attribute on the property
        /// places them directly under Shop, with no wrapping collection element.
        /// </summary>
        private AI_RenbelorShopModel[] modelField;

        private string branchnoField;

        private string exportdateField;

        private string exporttypeField;

        [System.Xml.Serialization.XmlElementAttribute("Model")]
        public AI_RenbelorShopModel[] Model
        {
            get
            {
                return this.modelField;
            }
            set
            {
                this.modelField = value;
            }
        }

        /// <summary>
        /// Branchno, Exportdate and Exporttype are read from attributes on the Shop element, not
        /// from child elements. Exportdate stays raw text, so any date parsing is left to whoever
        /// consumes this object.
        /// </summary>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Branchno
        {
            get
            {
                return this.branchnoField;
            }
            set
            {
                this.branchnoField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Exportdate
        {
            get
            {
                return this.exportdateField;
            }
            set
            {
                this.exportdateField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Exporttype
        {
            get
            {
                return this.exporttypeField;
            }
            set
            {
                this.exporttypeField = value;
            }
        }
    }

    /// <summary>
    /// One Model element. Properties without XML attributes bind to child elements named exactly
    /// like the property, such as Code, Modno or Fedas. XML names are case-sensitive, so a child
    /// spelled CODE would not fill Code.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public class AI_RenbelorShopModel
    {

        private string codeField;

        private string modnoField;

        private string brnnoField;

        private string moddenoField;

        private string branddenoField;

        private string itemgroupField;

        private string itemgroupdenoField;

        /// <summary>
        /// Unlike its string siblings, this field is converted to decimal while reading. Text that
        /// is not a valid XML decimal makes Deserialize throw, and a missing Percentvat element
        /// leaves the value at 0.
        /// </summary>
        private decimal percentvatField;

        private string fedasField;

        private AI_RenbelorShopModelColor[] colorField;

        public string Code
        {
            get
            {
                return this.codeField;
            }
            set
            {
                this.codeField = value;
            }
        }

        public string Modno
        {
            get
            {
                return this.modnoField;
            }
            set
            {
                this.modnoField = value;
            }
        }

        public string Brnno
        {
            get
            {
                return this.brnnoField;
            }
            set
            {
                this.brnnoField = value;
            }
        }

        public string Moddeno
        {
            get
            {
                return this.moddenoField;
            }
            set
            {
                this.moddenoField = value;
            }
        }

        public string Branddeno
        {
            get
            {
                return this.branddenoField;
            }
            set
            {
                this.branddenoField = value;
            }
        }

        public string Itemgroup
        {
            get
            {
                return this.itemgroupField;
            }
            set
            {
                this.itemgroupField = value;
            }
        }

        public string Itemgroupdeno
        {
            get
            {
                return this.itemgroupdenoField;
            }
            set
            {
                this.itemgroupdenoField = value;
            }
        }

        public decimal Percentvat
        {
            get
            {
                return this.percentvatField;
            }
            set
            {
                this.percentvatField = value;
            }
        }

        public string Fedas
        {
            get
            {
                return this.fedasField;
            }
            set
            {
                this.fedasField = value;
            }
        }

        /// <summary>
        /// Each Color child of a Model lands in this array, repeated inline under Model with no
        /// wrapper element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Color")]
        public AI_RenbelorShopModelColor[] Color
        {
            get
            {
                return this.colorField;
            }
            set
            {
                this.colorField = value;
            }
        }
    }

    /// <summary>
    /// One colour of a model, holding its own list of sizes.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public class AI_RenbelorShopModelColor
    {

        private string colnoField;

        private string colordenoField;

        private AI_RenbelorShopModelColorSize[] sizeField;

        public string Colno
        {
            get
            {
                return this.colnoField;
            }
            set
            {
                this.colnoField = value;
            }
        }

        public string Colordeno
        {
            get
            {
                return this.colordenoField;
            }
            set
            {
                this.colordenoField = value;
            }
        }

        /// <summary>
        /// Collects the Size children of a Color, repeated inline in the same way as Color under
        /// Model.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Size")]
        public AI_RenbelorShopModelColorSize[] Size
        {
            get
            {
                return this.sizeField;
            }
            set
            {
                this.sizeField = value;
            }
        }
    }

    /// <summary>
    /// One size of a colour, carrying the item number, EAN and list price, plus per-branch stock
    /// data underneath.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public class AI_RenbelorShopModelColorSize
    {

        private string columnxField;

        private string sizedenoField;

        private string itemnoField;

        private string itemdenoField;

        private string eanField;

        /// <summary>
        /// Listprice is kept as a string, so no number format is enforced when the file is loaded.
        /// Converting it, and the Saleprice, Xprice and Qprice strings on Branch, is up to the
        /// consumer.
        /// </summary>
        private string listpriceField;

        private AI_RenbelorShopModelColorSizeBranch[] branchField;

        public string Columnx
        {
            get
            {
                return this.columnxField;
            }
            set
            {
                this.columnxField = value;
            }
        }

        public string Sizedeno
        {
            get
            {
                return this.sizedenoField;
            }
            set
            {
                this.sizedenoField = value;
            }
        }

        public string Itemno
        {
            get
            {
                return this.itemnoField;
            }
            set
            {
                this.itemnoField = value;
            }
        }

        public string Itemdeno
        {
            get
            {
                return this.itemdenoField;
            }
            set
            {
                this.itemdenoField = value;
            }
        }

        public string Ean
        {
            get
            {
                return this.eanField;
            }
            set
            {
                this.eanField = value;
            }
        }

        public string Listprice
        {
            get
            {
                return this.listpriceField;
            }
            set
            {
                this.listpriceField = value;
            }
        }

        /// <summary>
        /// Per-branch entries for this size, one array slot per Branch child element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Branch")]
        public AI_RenbelorShopModelColorSizeBranch[] Branch
        {
            get
            {
                return this.branchField;
            }
            set
            {
                this.branchField = value;
            }
        }
    }

    /// <summary>
    /// Stock and price figures of one size at one branch, along with any pending orders.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public class AI_RenbelorShopModelColorSizeBranch
    {

        private string branchnoField;

        /// <summary>
        /// Stockqty is an int, so text with a decimal point or a value outside the Int32 range
        /// fails deserialization. A missing Stockqty element leaves the value at 0.
        /// </summary>
        private int stockqtyField;

        private string salepriceField;

        private string xpriceField;

        private string qpriceField;

        private AI_RenbelorShopModelColorSizeBranchOrder[] orderField;

        public string Branchno
        {
            get
            {
                return this.branchnoField;
            }
            set
            {
                this.branchnoField = value;
            }
        }

        public int Stockqty
        {
            get
            {
                return this.stockqtyField;
            }
            set
            {
                this.stockqtyField = value;
            }
        }

        public string Saleprice
        {
            get
            {
                return this.salepriceField;
            }
            set
            {
                this.salepriceField = value;
            }
        }

        public string Xprice
        {
            get
            {
                return this.xpriceField;
            }
            set
            {
                this.xpriceField = value;
            }
        }

        public string Qprice
        {
            get
            {
                return this.qpriceField;
            }
            set
            {
                this.qpriceField = value;
            }
        }

        /// <summary>
        /// Order children of a Branch, one array slot for each element, in document order.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Order")]
        public AI_RenbelorShopModelColorSizeBranchOrder[] Order
        {
            get
            {
                return this.orderField;
            }
            set
            {
                this.orderField = value;
            }
        }
    }

    /// <summary>
    /// One pending order for a size at a branch: a delivery value and a quantity, both read as
    /// unsigned numbers.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public class AI_RenbelorShopModelColorSizeBranchOrder
    {

        /// <summary>
        /// Deliverydate is a uint. Negative, fractional or non-numeric text fails deserialization,
        /// as does any value above 4294967295.
        /// </summary>
        private uint deliverydateField;

        /// <summary>
        /// Orderqty is a byte, so only values from 0 to 255 fit. For example, an Order with 300 as
        /// its quantity makes the whole Deserialize call throw rather than storing a truncated
        /// value.
        /// </summary>
        private byte orderqtyField;


        public uint Deliverydate
        {
            get
            {
                return this.deliverydateField;
            }
            set
            {
                this.deliverydateField = value;
            }
        }

        public byte Orderqty
        {
            get
            {
                return this.orderqtyField;
            }
            set
            {
                this.orderqtyField = value;
            }
        }
    }
}
