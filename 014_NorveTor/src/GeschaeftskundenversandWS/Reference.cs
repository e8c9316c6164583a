/*
 * Defines the XmlSerializer data types for the business shipping messages. A create request nests
 * CreateShipmentOrderRequest, ShipmentOrderType and ShipmentOrderTypeShipment, which holds
 * shipment details (product, account, weight, services, bank data), a shipper, a receiver whose
 * address is one of four kinds, and an optional return receiver. Replies report a
 * Statusinformation plus CreationState entries whose LabelData carries a label as either a URL or
 * encoded data. Null reference fields are left out when writing, while enum and decimal fields are
 * always written, defaulting to their first member or zero.
 */
namespace NorveTor.GeschaeftskundenversandWS {
    using System.ServiceModel;
    using System.Xml.Serialization;

    // Service reference of DHL business customer shipping 2.2 (only the types and members the
    // shipping code uses). Base types in the cis namespace, the rest in the shipping namespace.

    [XmlType(Namespace = "http://dhl.de/webservice/cisbase")]
    public class AuthentificationType {
        /// <summary>
        /// Sent as a SOAP header by the request message classes; a null user or signature is simply
        /// omitted.
        /// </summary>
        public string user;
        public string signature;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class Version {
        /// <summary>
        /// Each request body starts with this Version; null parts are left out.
        /// </summary>
        public string majorRelease;
        public string minorRelease;
        public string build;
    }

    [XmlType(Namespace = "http://dhl.de/webservice/cisbase")]
    public class NameType {
        public string name1;
        public string name2;
        public string name3;
    }

    [XmlType(Namespace = "http://dhl.de/webservice/cisbase")]
    public class CountryType {
        public string countryISOCode;
    }

    [XmlType(Namespace = "http://dhl.de/webservice/cisbase")]
    public class NativeAddressType {
        public string streetName;
        public string streetNumber;
        public string zip;
        public string city;
        public CountryType Origin;
    }

    /// <summary>
    /// Unlike NativeAddressType, this receiver address adds name2 and name3, and each
    /// addressAddition entry is written as its own repeated element.
    /// </summary>
    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class ReceiverNativeAddressType {
        public string name2;
        public string name3;
        public string streetName;
        public string streetNumber;
        [XmlElement("addressAddition")]
        public string[] addressAddition;
        public string zip;
        public string city;
        public CountryType Origin;
    }

    [XmlType(Namespace = "http://dhl.de/webservice/cisbase")]
    public class PackStationType {
        /// <summary>
        /// A packstation receiver is addressed by post number and station number instead of a
        /// street.
        /// </summary>
        public string postNumber;
        public string packstationNumber;
        public string zip;
        public string city;
        public CountryType Origin;
    }

    [XmlType(Namespace = "http://dhl.de/webservice/cisbase")]
    public class PostfilialeType {
        /// <summary>
        /// No Origin member here, so no country element is written for this kind of receiver.
        /// </summary>
        public string postfilialNumber;
        public string postNumber;
        public string zip;
        public string city;
    }

    [XmlType(Namespace = "http://dhl.de/webservice/cisbase")]
    public class ParcelShopType {
        public string parcelShopNumber;
        public string streetName;
        public string streetNumber;
        public string zip;
        public string city;
        public CountryType Origin;
    }

    [XmlType(Namespace = "http://dhl.de/webservice/cisbase")]
    public class CommunicationType {
        public string phone;
        public string email;
        public string contactPerson;
    }

    [XmlType(Namespace = "http://dhl.de/webservice/cisbase")]
    public class BankType {
        public string accountOwner;
        public string bankName;
        public string iban;
        public string note1;
        public string note2;
        public string bic;
        public string accountreference;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class ShipperType {
        /// <summary>
        /// The same shipper shape also serves as ReturnReceiver in ShipmentOrderTypeShipment.
        /// </summary>
        public NameType Name;
        public NativeAddressType Address;
        public CommunicationType Communication;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class ReceiverType {
        public string name1;
        /// <summary>
        /// XmlSerializer picks the element from Item's runtime type: a ReceiverNativeAddressType
        /// writes Address, a PackStationType writes Packstation, and so on; on reading, the element
        /// name decides which type is created, and an object of any other type cannot be
        /// serialized.
        /// </summary>
        [XmlElement("Address", typeof(ReceiverNativeAddressType))]
        [XmlElement("Packstation", typeof(PackStationType))]
        [XmlElement("Postfiliale", typeof(PostfilialeType))]
        [XmlElement("ParcelShop", typeof(ParcelShopType))]
        public object Item;
        public CommunicationType Communication;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public enum ServiceconfigurationCashOnDeliveryActive {
        /// <summary>
        /// The attribute values are the strings 0 and 1; Item0 is the default, so an untouched
        /// CashOnDelivery is written as active="0".
        /// </summary>
        [XmlEnum("0")]
        Item0,
        [XmlEnum("1")]
        Item1,
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class ServiceconfigurationCashOnDelivery {
        /// <summary>
        /// Written as an attribute on the CashOnDelivery element, not as a child element.
        /// </summary>
        [XmlAttribute]
        public ServiceconfigurationCashOnDeliveryActive active;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class ShipmentService {
        /// <summary>
        /// Pre-created, so each ShipmentService writes a CashOnDelivery element unless this field
        /// is set to null.
        /// </summary>
        public ServiceconfigurationCashOnDelivery CashOnDelivery = new ServiceconfigurationCashOnDelivery();
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class ShipmentItemType {
        /// <summary>
        /// weightInKG is a decimal and so always written, as 0 when unset, while the dimensions are
        /// strings and vanish when null.
        /// </summary>
        public decimal weightInKG;
        public string lengthInCM;
        public string widthInCM;
        public string heightInCM;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class ShipmentDetailsTypeType {
        public string product;
        public string accountNumber;
        public string customerReference;
        /// <summary>
        /// shipmentDate is a plain string, so its format is entirely up to the caller.
        /// </summary>
        public string shipmentDate;
        public string returnShipmentAccountNumber;
        public string returnShipmentReference;
        public ShipmentItemType ShipmentItem;
        /// <summary>
        /// Also pre-created: with its default CashOnDelivery, every shipment's details carry a
        /// Service element with active="0" unless changed.
        /// </summary>
        public ShipmentService Service = new ShipmentService();
        public BankType BankData;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class ShipmentOrderTypeShipment {
        public ShipmentDetailsTypeType ShipmentDetails;
        public ShipperType Shipper;
        public ReceiverType Receiver;
        /// <summary>
        /// ReturnReceiver is omitted when null.
        /// </summary>
        public ShipperType ReturnReceiver;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class ShipmentOrderType {
        /// <summary>
        /// CreationState also has a sequenceNumber, which allows results to be paired with the
        /// orders sent.
        /// </summary>
        public string sequenceNumber;
        public ShipmentOrderTypeShipment Shipment;
        /// <summary>
        /// Enum field, so labelResponseType is always written and defaults to URL.
        /// </summary>
        public ShipmentOrderTypeLabelResponseType labelResponseType;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public enum GetLabelRequestLabelResponseType {
        URL,
        B64,
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public enum GetExportDocRequestExportDocResponseType {
        URL,
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class CreateShipmentOrderRequest {
        public Version Version;
        /// <summary>
        /// Orders go out as repeated ShipmentOrder elements directly after Version.
        /// </summary>
        [XmlElement("ShipmentOrder")]
        public ShipmentOrderType[] ShipmentOrder;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class Statusinformation {
        public string statusCode;
        public string statusText;
        /// <summary>
        /// Each statusMessage element is read into one array entry; the array stays null when none
        /// arrive.
        /// </summary>
        [XmlElement("statusMessage")]
        public string[] statusMessage;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class LabelData {
        public Statusinformation Status;
        public string shipmentNumber;
        /// <summary>
        /// Both choices are strings, so the runtime type cannot tell them apart and
        /// XmlChoiceIdentifier hands the decision to ItemElementName: reading a labelData element
        /// sets Item to its text and ItemElementName to labelData, and when writing, the enum value
        /// picks the element name.
        /// </summary>
        [XmlElement("labelUrl", typeof(string))]
        [XmlElement("labelData", typeof(string))]
        [XmlChoiceIdentifier("ItemElementName")]
        public object Item;
        [XmlIgnore]
        public LabelChoice ItemElementName;
    }

    /// <summary>
    /// Excluded from the schema; it only names the choices, so its member names must match the
    /// element names exactly.
    /// </summary>
    [XmlType(IncludeInSchema = false, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public enum LabelChoice {
        labelUrl,
        labelData,
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class CreationState {
        public string sequenceNumber;
        public LabelData LabelData;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class CreateShipmentOrderResponse {
        public Version Version;
        public Statusinformation Status;
        [XmlElement("CreationState")]
        public CreationState[] CreationState;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class DeleteShipmentOrderRequest {
        public Version Version;
        [XmlElement("shipmentNumber")]
        public string[] shipmentNumber;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class DeleteShipmentOrderResponse {
        public Version Version;
        public Statusinformation Status;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class GetLabelRequest {
        public Version Version;
        [XmlElement("shipmentNumber")]
        public string[] shipmentNumber;
        /// <summary>
        /// Defaults to URL, the first member, when not set.
        /// </summary>
        public GetLabelRequestLabelResponseType labelResponseType;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class GetLabelResponse {
        public Version Version;
        public Statusinformation Status;
        [XmlElement("LabelData")]
        public LabelData[] LabelData;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class DoManifestRequest {
        public Version Version;
        [XmlElement("shipmentNumber")]
        public string[] shipmentNumber;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class DoManifestResponse {
        public Version Version;
        public Statusinformation Status;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class GetExportDocRequest {
        public Version Version;
        [XmlElement("shipmentNumber")]
        public string[] shipmentNumber;
        /// <summary>
        /// With one member, export documents are always requested as URL.
        /// </summary>
        public GetExportDocRequestExportDocResponseType exportDocResponseType;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class ExportDocData {
        public string shipmentNumber;
        public Statusinformation Status;
        /// <summary>
        /// Item holds the exportDocURL text as a string, although it is typed object.
        /// </summary>
        [XmlElement("exportDocURL", typeof(string))]
        public object Item;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class GetExportDocResponse {
        public Version Version;
        public Statusinformation Status;
        [XmlElement("ExportDocData")]
        public ExportDocData[] ExportDocData;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public enum ShipmentOrderTypeLabelResponseType {
        URL,
        B64,
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class GetVersionResponse {
        public Version Version;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class GetManifestRequest {
        public Version Version;
        /// <summary>
        /// The date goes out as a string in whatever format the caller builds.
        /// </summary>
        public string manifestDate;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class GetManifestResponse {
        public Version Version;
        public Statusinformation Status;
        /// <summary>
        /// The element text is base64 and is decoded into these bytes on reading.
        /// </summary>
        [XmlElement(DataType = "base64Binary")]
        public byte[] manifestData;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class ValidateShipmentOrderRequest {
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class ValidateShipmentResponse {
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class UpdateShipmentOrderRequest {
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping")]
    public class UpdateShipmentOrderResponse {
    }
}
