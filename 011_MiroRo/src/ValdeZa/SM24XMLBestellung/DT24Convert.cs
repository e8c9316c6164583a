/*
 * Maps an order document of the form data/orders/order onto classes for
 * System.Xml.Serialization.XmlSerializer. An order holds a customer, an order head, a wrapped list
 * of order positions and a totals block. The head carries customer, delivery and billing name and
 * address fields. orders and totals each hold a single child object, not a list, so the model
 * keeps one order and one total. The classes only carry public get/set properties over private
 * fields, so element names follow the property names. Most values are strings and pass unchecked.
 * The numeric members reject text that does not fit their type, which makes the whole read fail.
 */
namespace ValdeZa.SM24XMLBestellung {
    using System.Xml.Serialization;


    /// <summary>
    /// The root element is named data and has no namespace. AnonymousType=true keeps the type
    /// unnamed in a generated schema, and IsNullable=false means a null root is not written as an
    /// xsi:nil element.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="", IsNullable=false)]
    public class data {
        
        /// <summary>
        /// Stays null when the input has no orders element, so callers must check it before
        /// reaching order.
        /// </summary>
        private dataOrders ordersField;
        
        public dataOrders orders {
            get {
                return this.ordersField;
            }
            set {
                this.ordersField = value;
            }
        }
    }
    
    /// <summary>
    /// orders maps to one order object, not an array, so the model holds a single order per
    /// document.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class dataOrders {
        
        private dataOrdersOrder orderField;
        
        public dataOrdersOrder order {
            get {
                return this.orderField;
            }
            set {
                this.orderField = value;
            }
        }
    }
    
    /// <summary>
    /// The serializer writes the children in the order customer, orderhead, orderpositions, totals,
    /// following the declaration order of the properties.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class dataOrdersOrder {
        
        private dataOrdersOrderCustomer customerField;
        
        private dataOrdersOrderOrderhead orderheadField;
        
        /// <summary>
        /// Null when no orderpositions wrapper is present; a null array writes no wrapper element.
        /// </summary>
        private dataOrdersOrderOrderposition[] orderpositionsField;
        
        private dataOrdersOrderTotals totalsField;
        
        public dataOrdersOrderCustomer customer {
            get {
                return this.customerField;
            }
            set {
                this.customerField = value;
            }
        }
        
        public dataOrdersOrderOrderhead orderhead {
            get {
                return this.orderheadField;
            }
            set {
                this.orderheadField = value;
            }
        }
        
        /// <summary>
        /// orderpositions is a wrapper element with repeated orderposition children, so two
        /// orderposition elements give an array of length 2. IsNullable=false means null items are
        /// not emitted as xsi:nil elements.
        /// </summary>
        [System.Xml.Serialization.XmlArrayItemAttribute("orderposition", IsNullable=false)]
        public dataOrdersOrderOrderposition[] orderpositions {
            get {
                return this.orderpositionsField;
            }
            set {
                this.orderpositionsField = value;
            }
        }
        
        public dataOrdersOrderTotals totals {
            get {
                return this.totalsField;
            }
            set {
                this.totalsField = value;
            }
        }
    }
    
    /// <summary>
    /// All customer values are plain strings, including id. An id such as 007 keeps its leading
    /// zeros, and no format is checked for email_address or telephone.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class dataOrdersOrderCustomer {
        
        private string idField;
        
        private string genderField;
        
        private string firstnameField;
        
        private string lastnameField;
        
        private string email_addressField;
        
        private string telephoneField;
        
        public string id {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }
        
        public string gender {
            get {
                return this.genderField;
            }
            set {
                this.genderField = value;
            }
        }
        
        public string firstname {
            get {
                return this.firstnameField;
            }
            set {
                this.firstnameField = value;
            }
        }
        
        public string lastname {
            get {
                return this.lastnameField;
            }
            set {
                this.lastnameField = value;
            }
        }
        
        public string email_address {
            get {
                return this.email_addressField;
            }
            set {
                this.email_addressField = value;
            }
        }
        
        public string telephone {
            get {
                return this.telephoneField;
            }
            set {
                this.telephoneField = value;
            }
        }
    }
    
    /// <summary>
    /// Order head. Three groups of name and address fields, with the prefixes customers_, delivery_
    /// and billing_, are each read from their own elements. Nothing here copies one group into
    /// another or compares them. Only orders_id, zahlart and his_status are numeric; all other
    /// members are strings accepted as given.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class dataOrdersOrderOrderhead {
        
        /// <summary>
        /// As a uint, the text must be a whole number from 0 to 4294967295, otherwise
        /// deserialization throws. A missing element leaves 0, which cannot be told apart from an
        /// explicit 0.
        /// </summary>
        private uint orders_idField;
        
        private string foreign_idField;
        
        private string customers_idField;
        
        private string customers_firstnameField;
        
        private string customers_lastnameField;
        
        private string customers_companyField;
        
        private string customers_street_addressField;
        
        private string customers_cityField;
        
        private string customers_postcodeField;
        
        /// <summary>
        /// The element name is customer_country_iso_code_2, without the s used by the neighbouring
        /// customers_ members. Matching is exact, so only that spelling fills this value.
        /// </summary>
        private string customer_country_iso_code_2Field;
        
        private string customers_telephoneField;
        
        private string customers_email_addressField;
        
        private string delivery_idField;
        
        private string delivery_firstnameField;
        
        private string delivery_lastnameField;
        
        private string delivery_companyField;
        
        /// <summary>
        /// delivery_name sits beside delivery_firstname and delivery_lastname. Each maps to its own
        /// element, and none is derived from the others.
        /// </summary>
        private string delivery_nameField;
        
        private string delivery_street_addressField;
        
        private string delivery_packstationField;
        
        private string delivery_cityField;
        
        private string delivery_postcodeField;
        
        private string delivery_country_iso_code_2Field;
        
        private string billing_firstnameField;
        
        private string billing_lastnameField;
        
        private string billing_nameField;
        
        private string billing_street_addressField;
        
        private string billing_cityField;
        
        private string billing_postcodeField;
        
        private string billing_country_iso_code_2Field;
        
        /// <summary>
        /// A string, so any date text passes through unchanged; no date format is enforced on read
        /// or write.
        /// </summary>
        private string date_purchasedField;
        
        private string commentsField;
        
        /// <summary>
        /// An unsigned number, so negative text makes the read fail. bezahlt, declared next, is a
        /// string and accepts any text.
        /// </summary>
        private uint zahlartField;
        
        private string bezahltField;
        
        private string currencyField;
        
        private string herkunftField;
        
        private string herkunft_detailField;
        
        /// <summary>
        /// A signed int, so unlike orders_id it accepts negative values such as -1. An absent
        /// element means 0.
        /// </summary>
        private int his_statusField;
        
        public uint orders_id {
            get {
                return this.orders_idField;
            }
            set {
                this.orders_idField = value;
            }
        }
        
        /// <summary>
        /// As a string, an empty element reads as an empty string, while a missing element leaves
        /// null.
        /// </summary>
        public string foreign_id {
            get {
                return this.foreign_idField;
            }
            set {
                this.foreign_idField = value;
            }
        }
        
        public string customers_id {
            get {
                return this.customers_idField;
            }
            set {
                this.customers_idField = value;
            }
        }
        
        public string customers_firstname {
            get {
                return this.customers_firstnameField;
            }
            set {
                this.customers_firstnameField = value;
            }
        }
        
        public string customers_lastname {
            get {
                return this.customers_lastnameField;
            }
            set {
                this.customers_lastnameField = value;
            }
        }
        
        public string customers_company {
            get {
                return this.customers_companyField;
            }
            set {
                this.customers_companyField = value;
            }
        }
        
        public string customers_street_address {
            get {
                return this.customers_street_addressField;
            }
            set {
                this.customers_street_addressField = value;
            }
        }
        
        public string customers_city {
            get {
                return this.customers_cityField;
            }
            set {
                this.customers_cityField = value;
            }
        }
        
        public string customers_postcode {
            get {
                return this.customers_postcodeField;
            }
            set {
                this.customers_postcodeField = value;
            }
        }
        
        public string customer_country_iso_code_2 {
            get {
                return this.customer_country_iso_code_2Field;
            }
            set {
                this.customer_country_iso_code_2Field = value;
            }
        }
        
        public string customers_telephone {
            get {
                return this.customers_telephoneField;
            }
            set {
                this.customers_telephoneField = value;
            }
        }
        
        public string customers_email_address {
            get {
                return this.customers_email_addressField;
            }
            set {
                this.customers_email_addressField = value;
            }
        }
        
        public string delivery_id {
            get {
                return this.delivery_idField;
            }
            set {
                this.delivery_idField = value;
            }
        }
        
        public string delivery_firstname {
            get {
                return this.delivery_firstnameField;
            }
            set {
                this.delivery_firstnameField = value;
            }
        }
        
        public string delivery_lastname {
            get {
                return this.delivery_lastnameField;
            }
            set {
                this.delivery_lastnameField = value;
            }
        }
        
        public string delivery_name {
            get {
                return this.delivery_nameField;
            }
            set {
                this.delivery_nameField = value;
            }
        }
        
        public string delivery_company {
            get {
                return this.delivery_companyField;
            }
            set {
                this.delivery_companyField = value;
            }
        }
        
        public string delivery_street_address {
            get {
                return this.delivery_street_addressField;
            }
            set {
                this.delivery_street_addressField = value;
            }
        }
        
        public string delivery_packstation {
            get {
                return this.delivery_packstationField;
            }
            set {
                this.delivery_packstationField = value;
            }
        }
        
        public string delivery_city {
            get {
                return this.delivery_cityField;
            }
            set {
                this.delivery_cityField = value;
            }
        }
        
        public string delivery_postcode {
            get {
                return this.delivery_postcodeField;
            }
            set {
                this.delivery_postcodeField = value;
            }
        }
        
        public string delivery_country_iso_code_2 {
            get {
                return this.delivery_country_iso_code_2Field;
            }
            set {
                this.delivery_country_iso_code_2Field = value;
            }
        }
        
        public string billing_firstname {
            get {
                return this.billing_firstnameField;
            }
            set {
                this.billing_firstnameField = value;
            }
        }
        
        public string billing_lastname {
            get {
                return this.billing_lastnameField;
            }
            set {
                this.billing_lastnameField = value;
            }
        }
        
        public string billing_name {
            get {
                return this.billing_nameField;
            }
            set {
                this.billing_nameField = value;
            }
        }
        
        public string billing_street_address {
            get {
                return this.billing_street_addressField;
            }
            set {
                this.billing_street_addressField = value;
            }
        }
        
        public string billing_city {
            get {
                return this.billing_cityField;
            }
            set {
                this.billing_cityField = value;
            }
        }
        
        public string billing_postcode {
            get {
                return this.billing_postcodeField;
            }
            set {
                this.billing_postcodeField = value;
            }
        }
        
        public string billing_country_iso_code_2 {
            get {
                return this.billing_country_iso_code_2Field;
            }
            set {
                this.billing_country_iso_code_2Field = value;
            }
        }
        
        public string date_purchased {
            get {
                return this.date_purchasedField;
            }
            set {
                this.date_purchasedField = value;
            }
        }
        
        public string comments {
            get {
                return this.commentsField;
            }
            set {
                this.commentsField = value;
            }
        }
        
        public uint zahlart {
            get {
                return this.zahlartField;
            }
            set {
                this.zahlartField = value;
            }
        }
        
        public string bezahlt {
            get {
                return this.bezahltField;
            }
            set {
                this.bezahltField = value;
            }
        }
        
        public string currency {
            get {
                return this.currencyField;
            }
            set {
                this.currencyField = value;
            }
        }
        
        /// <summary>
        /// herkunft and herkunft_detail are independent strings; neither is derived from or checked
        /// against the other.
        /// </summary>
        public string herkunft {
            get {
                return this.herkunftField;
            }
            set {
                this.herkunftField = value;
            }
        }
        
        public string herkunft_detail {
            get {
                return this.herkunft_detailField;
            }
            set {
                this.herkunft_detailField = value;
            }
        }
        
        public int his_status {
            get {
                return this.his_statusField;
            }
            set {
                this.his_statusField = value;
            }
        }
    }
    
    /// <summary>
    /// One position line. final_price, final_price_netto and tax are decimals parsed with
    /// culture-independent XML rules: 19.99 reads as nineteen point nine nine, while 19,99 makes
    /// deserialization fail.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class dataOrdersOrderOrderposition {
        
        private uint orderposition_idField;
        
        private uint products_idField;
        
        /// <summary>
        /// A string, so leading zeros survive that a numeric type would drop.
        /// </summary>
        private string eanField;
        
        private string modelnumberField;
        
        private string nameField;
        
        private string wws_idField;
        
        private object sizegroupField;
        
        /// <summary>
        /// A byte holds only 0..255, so a sizeid of 256 fails the read. sizename next to it is free
        /// text, and nothing here links it to the id.
        /// </summary>
        private byte sizeidField;
        
        private string sizenameField;
        
        /// <summary>
        /// The quantity is a byte, so one position can hold at most 255 pieces. A larger count in
        /// the XML makes deserialization throw.
        /// </summary>
        private byte countField;
        
        /// <summary>
        /// final_price, final_price_netto and tax are read independently, and nothing here checks
        /// that they agree. For example, 11.90, 10.00 and 1.90 are stored exactly as given.
        /// </summary>
        private decimal final_priceField;
        
        private decimal final_price_nettoField;
        
        private decimal taxField;
        
        private string remarkField;
        
        private int his_statusField;
        
        /// <summary>
        /// Unsigned like orders_id. A missing element leaves 0, so 0 cannot be told apart from
        /// absence.
        /// </summary>
        public uint orderposition_id {
            get {
                return this.orderposition_idField;
            }
            set {
                this.orderposition_idField = value;
            }
        }
        
        public uint products_id {
            get {
                return this.products_idField;
            }
            set {
                this.products_idField = value;
            }
        }
        
        public string ean {
            get {
                return this.eanField;
            }
            set {
                this.eanField = value;
            }
        }
        
        public string modelnumber {
            get {
                return this.modelnumberField;
            }
            set {
                this.modelnumberField = value;
            }
        }
        
        public string name {
            get {
                return this.nameField;
            }
            set {
                this.nameField = value;
            }
        }
        
        public string wws_id {
            get {
                return this.wws_idField;
            }
            set {
                this.wws_idField = value;
            }
        }
        
        public string sizename {
            get {
                return this.sizenameField;
            }
            set {
                this.sizenameField = value;
            }
        }
        
        public byte count {
            get {
                return this.countField;
            }
            set {
                this.countField = value;
            }
        }
        
        public decimal final_price {
            get {
                return this.final_priceField;
            }
            set {
                this.final_priceField = value;
            }
        }
        
        public decimal final_price_netto {
            get {
                return this.final_price_nettoField;
            }
            set {
                this.final_price_nettoField = value;
            }
        }
        
        public decimal tax {
            get {
                return this.taxField;
            }
            set {
                this.taxField = value;
            }
        }
        
        public string remark {
            get {
                return this.remarkField;
            }
            set {
                this.remarkField = value;
            }
        }
        
        /// <summary>
        /// This position-level his_status is separate from the head's member of the same name; each
        /// is read from its own element.
        /// </summary>
        public int his_status {
            get {
                return this.his_statusField;
            }
            set {
                this.his_statusField = value;
            }
        }
    }
    
    /// <summary>
    /// Wraps a single total element, so the model has room for one total per order.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class dataOrdersOrderTotals {
        
        private dataOrdersOrderTotalsTotal totalField;
        
        public dataOrdersOrderTotalsTotal total {
            get {
                return this.totalField;
            }
            set {
                this.totalField = value;
            }
        }
    }
    
    /// <summary>
    /// One total: its amount in value and its kind in class, both read as child elements. The text
    /// of value follows the same invariant decimal format as the position prices.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class dataOrdersOrderTotalsTotal {
        
        private decimal valueField;
        
        private string classField;
        
        /// <summary>
        /// Inside the setter, value is the incoming argument, not this property, so the assignment
        /// stores the new amount in valueField.
        /// </summary>
        public decimal value {
            get {
                return this.valueField;
            }
            set {
                this.valueField = value;
            }
        }
        
        /// <summary>
        /// The @ escapes the C# keyword; the XML element name is class, without the @.
        /// </summary>
        public string @class {
            get {
                return this.classField;
            }
            set {
                this.classField = value;
            }
        }
    }
}
