/*
 * Declares the WCF service contract for the business shipping SOAP interface and the message
 * classes its nine operations exchange. Every operation but getVersion takes a request message
 * whose Authentification object is sent as a SOAP header in the cisbase namespace, while the
 * payload sits unwrapped in the body. Each reply message carries exactly one body member. All
 * operations use XmlSerializer, so the Xml attributes on the payload types in Reference.cs decide
 * the wire format, and a SOAP fault reaches the caller as an exception.
 */
namespace NorveTor.GeschaeftskundenversandWS {
    using System.ServiceModel;

    /// <summary>
    /// ConfigurationName is the contract name that an endpoint in the application configuration
    /// must use to be bound to this interface.
    /// </summary>
    [ServiceContract(Namespace = "http://dhl.de/webservices/businesscustomershipping", ConfigurationName = "GeschaeftskundenversandWS.GKVAPIServicePortType")]
    public interface GKVAPIServicePortType {

        /// <summary>
        /// Each operation sends its urn value as the SOAP action; the wildcard ReplyAction does not
        /// tie the reply to one action.
        /// </summary>
        [OperationContract(Action = "urn:createShipmentOrder", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        createShipmentOrderResponse1 createShipmentOrder(createShipmentOrderRequest1 request);

        [OperationContract(Action = "urn:validateShipment", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        validateShipmentResponse1 validateShipment(validateShipmentRequest request);

        [OperationContract(Action = "urn:deleteShipmentOrder", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        deleteShipmentOrderResponse1 deleteShipmentOrder(deleteShipmentOrderRequest1 request);

        /// <summary>
        /// doManifest names shipments by number, while getManifest below asks by manifestDate and
        /// its reply carries the manifest as bytes.
        /// </summary>
        [OperationContract(Action = "urn:doManifest", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        doManifestResponse1 doManifest(doManifestRequest1 request);

        /// <summary>
        /// getLabel sends shipment numbers plus a labelResponseType that chooses URL or base64
        /// output.
        /// </summary>
        [OperationContract(Action = "urn:getLabel", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        getLabelResponse1 getLabel(getLabelRequest1 request);

        /// <summary>
        /// getVersion is the one operation whose request carries no authentication header; its body
        /// is just a Version element.
        /// </summary>
        [OperationContract(Action = "urn:getVersion", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        getVersionResponse1 getVersion(getVersionRequest request);

        [OperationContract(Action = "urn:getExportDoc", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        getExportDocResponse1 getExportDoc(getExportDocRequest1 request);

        [OperationContract(Action = "urn:getManifest", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        getManifestResponse1 getManifest(getManifestRequest1 request);

        [OperationContract(Action = "urn:updateShipmentOrder", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        updateShipmentOrderResponse1 updateShipmentOrder(updateShipmentOrderRequest1 request);
    }

    /// <summary>
    /// Unwrapped message: Authentification becomes a SOAP header element and
    /// CreateShipmentOrderRequest becomes the body's only child, named after that member in the
    /// shipping namespace.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    public class createShipmentOrderRequest1 {
        [MessageHeader(Namespace = "http://dhl.de/webservice/cisbase")]
        public AuthentificationType Authentification;

        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public CreateShipmentOrderRequest CreateShipmentOrderRequest;
    }

    /// <summary>
    /// Replies are unwrapped too, so the body's single element is read straight into this member;
    /// an element with another name or namespace leaves it null.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    public class createShipmentOrderResponse1 {
        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public CreateShipmentOrderResponse CreateShipmentOrderResponse;
    }

    [MessageContract(IsWrapped = false)]
    public class validateShipmentRequest {
        [MessageHeader(Namespace = "http://dhl.de/webservice/cisbase")]
        public AuthentificationType Authentification;

        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public ValidateShipmentOrderRequest ValidateShipmentOrderRequest;
    }

    [MessageContract(IsWrapped = false)]
    public class validateShipmentResponse1 {
        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public ValidateShipmentResponse ValidateShipmentResponse;
    }

    /// <summary>
    /// Same header-plus-body layout; the body lists the shipment numbers the operation acts on.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    public class deleteShipmentOrderRequest1 {
        [MessageHeader(Namespace = "http://dhl.de/webservice/cisbase")]
        public AuthentificationType Authentification;

        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public DeleteShipmentOrderRequest DeleteShipmentOrderRequest;
    }

    [MessageContract(IsWrapped = false)]
    public class deleteShipmentOrderResponse1 {
        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public DeleteShipmentOrderResponse DeleteShipmentOrderResponse;
    }

    /// <summary>
    /// The manifest request also sends only shipment numbers under the same header.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    public class doManifestRequest1 {
        [MessageHeader(Namespace = "http://dhl.de/webservice/cisbase")]
        public AuthentificationType Authentification;

        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public DoManifestRequest DoManifestRequest;
    }

    [MessageContract(IsWrapped = false)]
    public class doManifestResponse1 {
        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public DoManifestResponse DoManifestResponse;
    }

    /// <summary>
    /// Both label and export-document requests identify shipments by number under the
    /// authentication header.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    public class getLabelRequest1 {
        [MessageHeader(Namespace = "http://dhl.de/webservice/cisbase")]
        public AuthentificationType Authentification;

        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public GetLabelRequest GetLabelRequest;
    }

    [MessageContract(IsWrapped = false)]
    public class getLabelResponse1 {
        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public GetLabelResponse GetLabelResponse;
    }

    /// <summary>
    /// No MessageHeader member here, so no credentials go out with this request.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    public class getVersionRequest {
        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public Version Version;
    }

    /// <summary>
    /// The reply body is read into GetVersionResponse, which holds only a Version.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    public class getVersionResponse1 {
        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public GetVersionResponse GetVersionResponse;
    }

    /// <summary>
    /// Export documents are requested by shipment number and answered by ExportDocData entries.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    public class getExportDocRequest1 {
        [MessageHeader(Namespace = "http://dhl.de/webservice/cisbase")]
        public AuthentificationType Authentification;

        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public GetExportDocRequest GetExportDocRequest;
    }

    [MessageContract(IsWrapped = false)]
    public class getExportDocResponse1 {
        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public GetExportDocResponse GetExportDocResponse;
    }

    /// <summary>
    /// The manifest request body carries a date string instead of shipment numbers.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    public class getManifestRequest1 {
        [MessageHeader(Namespace = "http://dhl.de/webservice/cisbase")]
        public AuthentificationType Authentification;

        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public GetManifestRequest GetManifestRequest;
    }

    /// <summary>
    /// The reply's GetManifestResponse carries status plus the manifest bytes decoded from base64.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    public class getManifestResponse1 {
        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public GetManifestResponse GetManifestResponse;
    }

    [MessageContract(IsWrapped = false)]
    public class updateShipmentOrderRequest1 {
        [MessageHeader(Namespace = "http://dhl.de/webservice/cisbase")]
        public AuthentificationType Authentification;

        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public UpdateShipmentOrderRequest UpdateShipmentOrderRequest;
    }

    [MessageContract(IsWrapped = false)]
    public class updateShipmentOrderResponse1 {
        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping", Order = 0)]
        public UpdateShipmentOrderResponse UpdateShipmentOrderResponse;
    }
}
