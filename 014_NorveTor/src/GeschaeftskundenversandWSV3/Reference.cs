/*
 * Defines the XmlSerializer data types for the business shipping 3.0 messages and the client that
 * sends them. A create request carries Version, repeated ShipmentOrder elements, a request-wide
 * labelResponseType and combinedPrinting. Each order's shipment holds details, either a full
 * shipper or a shipper reference string, a receiver with one of four address kinds, an optional
 * return receiver and an optional export document with customs positions. Replies report
 * CreationState entries whose LabelData can carry three label slots, each as URL or data.
 * GKV3XAPIServicePortTypeClient wraps credentials and payload into request messages and returns
 * each reply's single body member.
 */
namespace NorveTor.GeschaeftskundenversandWSV3 {
    using System.ServiceModel;
    using System.Xml.Serialization;

    // Service reference of DHL business customer shipping 3.1 (only the types and members the
    // shipping code uses). Base types in the cis namespace, the rest in the shipping namespace.

    [XmlType(Namespace = "http://dhl.de/webservice/cisbase")]
    public class AuthentificationType {
        /// <summary>
        /// Sent as a SOAP header by every request message of the client.
        /// </summary>
        public string user;
        public string signature;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class Version {
        /// <summary>
        /// This Version carries only majorRelease and minorRelease.
        /// </summary>
        public string majorRelease;
        public string minorRelease;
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
    /// Receiver addresses add name2 and name3, and each addressAddition entry becomes its own
    /// repeated element.
    /// </summary>
    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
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
        public string postNumber;
        public string packstationNumber;
        public string zip;
        public string city;
        public CountryType Origin;
    }

    /// <summary>
    /// No Origin member, so no country is written for a Postfiliale receiver.
    /// </summary>
    [XmlType(Namespace = "http://dhl.de/webservice/cisbase")]
    public class PostfilialeType {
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

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class ShipperType {
        public NameType Name;
        public NativeAddressType Address;
        public CommunicationType Communication;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class ReceiverType {
        public string name1;
        /// <summary>
        /// The runtime type of Item decides the element: ReceiverNativeAddressType writes Address,
        /// PackStationType writes Packstation, and so on; any other type cannot be serialized, and
        /// reading creates the type that matches the element.
        /// </summary>
        [XmlElement("Address", typeof(ReceiverNativeAddressType))]
        [XmlElement("Packstation", typeof(PackStationType))]
        [XmlElement("Postfiliale", typeof(PostfilialeType))]
        [XmlElement("ParcelShop", typeof(ParcelShopType))]
        public object Item;
        public CommunicationType Communication;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public enum ServiceconfigurationCashOnDeliveryActive {
        /// <summary>
        /// Written as the attribute values 0 and 1; Item0 is the default.
        /// </summary>
        [XmlEnum("0")]
        Item0,
        [XmlEnum("1")]
        Item1,
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class ServiceconfigurationCashOnDelivery {
        [XmlAttribute]
        public ServiceconfigurationCashOnDeliveryActive active;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class ShipmentService {
        /// <summary>
        /// Pre-created, so a CashOnDelivery element with active="0" is written unless changed or
        /// set to null.
        /// </summary>
        public ServiceconfigurationCashOnDelivery CashOnDelivery = new ServiceconfigurationCashOnDelivery();
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class ShipmentItemType {
        /// <summary>
        /// The decimal weight is always written, as 0 when unset; the string dimensions are left
        /// out when null.
        /// </summary>
        public decimal weightInKG;
        public string lengthInCM;
        public string widthInCM;
        public string heightInCM;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class ShipmentDetailsTypeType {
        public string product;
        public string accountNumber;
        public string customerReference;
        public string shipmentDate;
        public string returnShipmentAccountNumber;
        public string returnShipmentReference;
        public ShipmentItemType ShipmentItem;
        /// <summary>
        /// Pre-created, so every shipment's details include a Service element.
        /// </summary>
        public ShipmentService Service = new ShipmentService();
        public BankType BankData;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public enum ExportDocumentTypeExportType {
        /// <summary>
        /// With one member, exportType is always written as OTHER.
        /// </summary>
        OTHER,
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class ExportDocumentTypeExportDocPosition {
        public string description;
        public string countryCodeOrigin;
        public string customsTariffNumber;
        /// <summary>
        /// amount is a string and omitted when null, while the two decimals are always written and
        /// default to 0.
        /// </summary>
        public string amount;
        public decimal netWeightInKG;
        public decimal customsValue;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class ExportDocumentType {
        public string invoiceNumber;
        public ExportDocumentTypeExportType exportType;
        public string exportTypeDescription;
        public string placeOfCommital;
        /// <summary>
        /// additionalFee is a decimal, so it is written even when it was never set.
        /// </summary>
        public decimal additionalFee;
        /// <summary>
        /// Each position becomes its own repeated ExportDocPosition element.
        /// </summary>
        [XmlElement("ExportDocPosition")]
        public ExportDocumentTypeExportDocPosition[] ExportDocPosition;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class ShipmentOrderTypeShipment {
        public ShipmentDetailsTypeType ShipmentDetails;
        /// <summary>
        /// Shipper and ShipperReference are told apart by runtime type: a ShipperType writes
        /// Shipper and a string writes ShipperReference; reading sets Item to whichever arrived.
        /// </summary>
        [XmlElement("Shipper", typeof(ShipperType))]
        [XmlElement("ShipperReference", typeof(string))]
        public object Item;
        public ReceiverType Receiver;
        public ShipperType ReturnReceiver;
        /// <summary>
        /// Left out when null, so shipments without customs data send no ExportDocument element.
        /// </summary>
        public ExportDocumentType ExportDocument;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class ShipmentOrderType {
        public string sequenceNumber;
        public ShipmentOrderTypeShipment Shipment;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public enum CreateShipmentOrderRequestLabelResponseType {
        URL,
        B64,
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public enum GetLabelRequestLabelResponseType {
        URL,
        B64,
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public enum GetExportDocRequestExportDocResponseType {
        URL,
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class CreateShipmentOrderRequest {
        public Version Version;
        [XmlElement("ShipmentOrder")]
        public ShipmentOrderType[] ShipmentOrder;
        /// <summary>
        /// The label format is chosen once per request; as an enum it is always written and
        /// defaults to URL.
        /// </summary>
        public CreateShipmentOrderRequestLabelResponseType labelResponseType;
        /// <summary>
        /// A string, so combinedPrinting is left out when null.
        /// </summary>
        public string combinedPrinting;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class Statusinformation {
        public string statusCode;
        public string statusText;
        [XmlElement("statusMessage")]
        public string[] statusMessage;
    }

    [XmlType(IncludeInSchema = false, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public enum LabelChoice {
        labelUrl,
        labelData,
        returnLabelUrl,
        returnLabelData,
        exportLabelUrl,
        exportLabelData,
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class LabelData {
        public Statusinformation Status;
        public string shipmentNumber;
        /// <summary>
        /// Item, Item1 and Item2 hold the label, return label and export label; all three are
        /// strings, so each paired ElementName field records which element was read, e.g. a
        /// returnLabelData element sets Item1 to its text and Item1ElementName to returnLabelData.
        /// </summary>
        [XmlElement("labelUrl", typeof(string))]
        [XmlElement("labelData", typeof(string))]
        [XmlChoiceIdentifier("ItemElementName")]
        public object Item;
        [XmlIgnore]
        public LabelChoice ItemElementName;
        [XmlElement("returnLabelUrl", typeof(string))]
        [XmlElement("returnLabelData", typeof(string))]
        [XmlChoiceIdentifier("Item1ElementName")]
        public object Item1;
        [XmlIgnore]
        public LabelChoice Item1ElementName;
        [XmlElement("exportLabelUrl", typeof(string))]
        [XmlElement("exportLabelData", typeof(string))]
        [XmlChoiceIdentifier("Item2ElementName")]
        public object Item2;
        [XmlIgnore]
        public LabelChoice Item2ElementName;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class CreationState {
        public string sequenceNumber;
        /// <summary>
        /// shipmentNumber and returnShipmentNumber sit directly on CreationState, beside LabelData.
        /// </summary>
        public string shipmentNumber;
        public string returnShipmentNumber;
        public LabelData LabelData;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class CreateShipmentOrderResponse {
        public Version Version;
        public Statusinformation Status;
        [XmlElement("CreationState")]
        public CreationState[] CreationState;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class DeleteShipmentOrderRequest {
        public Version Version;
        [XmlElement("shipmentNumber")]
        public string[] shipmentNumber;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class DeleteShipmentOrderResponse {
        public Version Version;
        public Statusinformation Status;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class GetLabelRequest {
        public Version Version;
        [XmlElement("shipmentNumber")]
        public string[] shipmentNumber;
        public GetLabelRequestLabelResponseType labelResponseType;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class GetLabelResponse {
        public Version Version;
        public Statusinformation Status;
        [XmlElement("LabelData")]
        public LabelData[] LabelData;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class DoManifestRequest {
        public Version Version;
        [XmlElement("shipmentNumber")]
        public string[] shipmentNumber;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class DoManifestResponse {
        public Version Version;
        public Statusinformation Status;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class GetExportDocRequest {
        public Version Version;
        [XmlElement("shipmentNumber")]
        public string[] shipmentNumber;
        /// <summary>
        /// With one member, the export document is always requested as URL.
        /// </summary>
        public GetExportDocRequestExportDocResponseType exportDocResponseType;
    }

    [XmlType(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class ExportDocData {
        public string shipmentNumber;
        public Statusinformation Status;
        /// <summary>
        /// Item holds the exportDocURL text as a string.
        /// </summary>
        [XmlElement("exportDocURL", typeof(string))]
        public object Item;
    }

    [XmlType(AnonymousType = true, Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0")]
    public class GetExportDocResponse {
        public Version Version;
        public Statusinformation Status;
        [XmlElement("ExportDocData")]
        public ExportDocData[] ExportDocData;
    }

    public class GKV3XAPIServicePortTypeClient : ClientBase<GKV3XAPIServicePortType> {

        /// <summary>
        /// Binds the client to the endpoint of this name in the application configuration.
        /// </summary>
        public GKV3XAPIServicePortTypeClient(string endpointConfigurationName) :
                base(endpointConfigurationName) {
        }

        /// <summary>
        /// Each method here follows the same steps: put the header and payload into a request
        /// message, send it through Channel, and return the reply's single body member, which is
        /// null if the reply lacks it; a SOAP fault is thrown as an exception instead of being
        /// returned.
        /// </summary>
        public CreateShipmentOrderResponse createShipmentOrder(AuthentificationType Authentification, CreateShipmentOrderRequest CreateShipmentOrderRequest) {
            createShipmentOrderRequest inValue = new createShipmentOrderRequest();
            inValue.Authentification = Authentification;
            inValue.CreateShipmentOrderRequest = CreateShipmentOrderRequest;
            return base.Channel.createShipmentOrder(inValue).CreateShipmentOrderResponse;
        }

        /// <summary>
        /// Returns the delete reply's Version and Status; problems reported there raise no
        /// exception.
        /// </summary>
        public DeleteShipmentOrderResponse deleteShipmentOrder(AuthentificationType Authentification, DeleteShipmentOrderRequest DeleteShipmentOrderRequest) {
            deleteShipmentOrderRequest inValue = new deleteShipmentOrderRequest();
            inValue.Authentification = Authentification;
            inValue.DeleteShipmentOrderRequest = DeleteShipmentOrderRequest;
            return base.Channel.deleteShipmentOrder(inValue).DeleteShipmentOrderResponse;
        }

        /// <summary>
        /// In the returned LabelData entries, each ElementName field tells whether its slot holds a
        /// URL or label data.
        /// </summary>
        public GetLabelResponse getLabel(AuthentificationType Authentification, GetLabelRequest GetLabelRequest) {
            getLabelRequest inValue = new getLabelRequest();
            inValue.Authentification = Authentification;
            inValue.GetLabelRequest = GetLabelRequest;
            return base.Channel.getLabel(inValue).GetLabelResponse;
        }

        /// <summary>
        /// Returns only Version and Status, so the caller has to read Status to learn the outcome.
        /// </summary>
        public DoManifestResponse doManifest(AuthentificationType Authentification, DoManifestRequest DoManifestRequest) {
            doManifestRequest inValue = new doManifestRequest();
            inValue.Authentification = Authentification;
            inValue.DoManifestRequest = DoManifestRequest;
            return base.Channel.doManifest(inValue).DoManifestResponse;
        }

        /// <summary>
        /// The reply's ExportDocData entries carry each document's URL in Item.
        /// </summary>
        public GetExportDocResponse getExportDoc(AuthentificationType Authentification, GetExportDocRequest GetExportDocRequest) {
            getExportDocRequest inValue = new getExportDocRequest();
            inValue.Authentification = Authentification;
            inValue.GetExportDocRequest = GetExportDocRequest;
            return base.Channel.getExportDoc(inValue).GetExportDocResponse;
        }
    }
}
