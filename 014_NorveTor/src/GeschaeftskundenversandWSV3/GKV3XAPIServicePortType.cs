/*
 * Declares the WCF contract for the business shipping 3.0 SOAP interface with five operations and
 * their message classes. Each request message puts the Authentification object in a SOAP header in
 * the cisbase namespace and its payload unwrapped in the body in the 3.0 shipping namespace, and
 * each reply carries a single body member. GKV3XAPIServicePortTypeClient in Reference.cs builds
 * these messages, calls the operations and unwraps the replies.
 */
namespace NorveTor.GeschaeftskundenversandWSV3 {
    using System.ServiceModel;

    /// <summary>
    /// ConfigurationName must match the contract of the endpoint that the client constructor
    /// selects by endpointConfigurationName.
    /// </summary>
    [ServiceContract(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0", ConfigurationName = "GeschaeftskundenversandWSV3.GKV3XAPIServicePortType")]
    public interface GKV3XAPIServicePortType {

        /// <summary>
        /// XmlSerializerFormat lets the Xml attributes in Reference.cs govern the wire format;
        /// SupportFaults extends it to fault details, and a fault reaches the caller as an
        /// exception.
        /// </summary>
        [OperationContract(Action = "urn:createShipmentOrder", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        createShipmentOrderResponse createShipmentOrder(createShipmentOrderRequest request);

        [OperationContract(Action = "urn:deleteShipmentOrder", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        deleteShipmentOrderResponse deleteShipmentOrder(deleteShipmentOrderRequest request);

        [OperationContract(Action = "urn:getLabel", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        getLabelResponse getLabel(getLabelRequest request);

        [OperationContract(Action = "urn:doManifest", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        doManifestResponse doManifest(doManifestRequest request);

        [OperationContract(Action = "urn:getExportDoc", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        getExportDocResponse getExportDoc(getExportDocRequest request);
    }

    /// <summary>
    /// Unwrapped: the header element comes from Authentification and the body's only child from
    /// CreateShipmentOrderRequest, named after that member in the 3.0 namespace.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    public class createShipmentOrderRequest {
        [MessageHeader(Namespace = "http://dhl.de/webservice/cisbase")]
        public AuthentificationType Authentification;

        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0", Order = 0)]
        public CreateShipmentOrderRequest CreateShipmentOrderRequest;
    }

    /// <summary>
    /// The reply body must hold a CreateShipmentOrderResponse element in the 3.0 namespace;
    /// otherwise this member stays null and the client method returns null.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    public class createShipmentOrderResponse {
        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0", Order = 0)]
        public CreateShipmentOrderResponse CreateShipmentOrderResponse;
    }

    /// <summary>
    /// Deletion uses the same layout, with shipment numbers in the body.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    public class deleteShipmentOrderRequest {
        [MessageHeader(Namespace = "http://dhl.de/webservice/cisbase")]
        public AuthentificationType Authentification;

        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0", Order = 0)]
        public DeleteShipmentOrderRequest DeleteShipmentOrderRequest;
    }

    [MessageContract(IsWrapped = false)]
    public class deleteShipmentOrderResponse {
        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0", Order = 0)]
        public DeleteShipmentOrderResponse DeleteShipmentOrderResponse;
    }

    /// <summary>
    /// Label requests carry shipment numbers plus a labelResponseType under the authentication
    /// header.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    public class getLabelRequest {
        [MessageHeader(Namespace = "http://dhl.de/webservice/cisbase")]
        public AuthentificationType Authentification;

        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0", Order = 0)]
        public GetLabelRequest GetLabelRequest;
    }

    [MessageContract(IsWrapped = false)]
    public class getLabelResponse {
        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0", Order = 0)]
        public GetLabelResponse GetLabelResponse;
    }

    /// <summary>
    /// Manifesting also identifies shipments only by number.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    public class doManifestRequest {
        [MessageHeader(Namespace = "http://dhl.de/webservice/cisbase")]
        public AuthentificationType Authentification;

        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0", Order = 0)]
        public DoManifestRequest DoManifestRequest;
    }

    [MessageContract(IsWrapped = false)]
    public class doManifestResponse {
        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0", Order = 0)]
        public DoManifestResponse DoManifestResponse;
    }

    /// <summary>
    /// Export documents are requested by shipment number; the reply lists ExportDocData entries.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    public class getExportDocRequest {
        [MessageHeader(Namespace = "http://dhl.de/webservice/cisbase")]
        public AuthentificationType Authentification;

        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0", Order = 0)]
        public GetExportDocRequest GetExportDocRequest;
    }

    [MessageContract(IsWrapped = false)]
    public class getExportDocResponse {
        [MessageBodyMember(Namespace = "http://dhl.de/webservices/businesscustomershipping/3.0", Order = 0)]
        public GetExportDocResponse GetExportDocResponse;
    }
}
