/*
 * Maps the storeOrders SOAP operation onto .NET types that WCF serializes with XmlSerializer. A
 * caller fills a storeOrders body (print options plus an array of orders, each with general
 * shipment data and sender and recipient addresses) and an authentication object, and passes both
 * to ShipmentService_4_4Client.storeOrders. That method wraps them in a storeOrdersRequest
 * message, sends it through the WCF channel and unwraps orderResult from the reply. The
 * credentials travel in the SOAP header and the orders in the unwrapped body. The result lists
 * per-shipment responses holding parcel label numbers and faults.
 */
namespace NorveTor.DPDShipmentServiceV4_4 {
    using System.ServiceModel;
    using System.Xml.Schema;
    using System.Xml.Serialization;

    // Service reference of the DPD ShipmentService 4.4 (only what DPDShipmentService uses).

    [XmlType(Namespace = "http://dpd.com/common/service/types/Authentication/2.0")]
    public class authentication {
        /// <summary>
        /// These values travel as a SOAP header next to every storeOrders body (see
        /// storeOrdersRequest), not inside the orders; a null field is left out of the header
        /// element.
        /// </summary>
        public string delisId;
        public string authToken;
        public string messageLanguage;
    }

    [XmlType(Namespace = "http://dpd.com/common/service/types/ShipmentService/4.4")]
    public enum generalShipmentDataProduct {
        CL,
        E830,
        E10,
        E12,
        E18,
        IE2,
        PL,
        PL_,
        MAIL,
        MAX,
        PM2,
    }

    [XmlType(Namespace = "http://dpd.com/common/service/types/ShipmentService/4.4")]
    public enum OutputFormatType {
        PDF,
    }

    [XmlType(Namespace = "http://dpd.com/common/service/types/ShipmentService/4.4")]
    public enum printOptionPaperFormat {
        /// <summary>
        /// XmlEnum makes the serializer write and read these members as the bare names A4, A6 and
        /// A7, so the C# names never appear on the wire.
        /// </summary>
        [XmlEnum("A4")]
        Lbl_Format_A4,
        [XmlEnum("A6")]
        Lbl_Format_A6,
        [XmlEnum("A7")]
        Lbl_Format_A7,
    }

    [XmlType(Namespace = "http://dpd.com/common/service/types/ShipmentService/4.4")]
    public enum startPosition {
        UpperLeft,
        UpperRight,
        LowerLeft,
        LowerRight,
    }

    [XmlType(Namespace = "http://dpd.com/common/service/types/ShipmentService/4.4")]
    public class printOption {
        /// <summary>
        /// An enum field cannot be omitted, and this enum has one member, so outputFormat is always
        /// written as PDF.
        /// </summary>
        public OutputFormatType outputFormat;
        public printOptionPaperFormat paperFormat;
        /// <summary>
        /// XmlSerializer pairs this flag with paperFormat by name: paperFormat is written only
        /// while the flag is true, so a set paperFormat with the flag left false sends no paper
        /// format.
        /// </summary>
        [XmlIgnore]
        public bool paperFormatSpecified;
        public startPosition startPosition;
        /// <summary>
        /// Same pairing for startPosition; on reading, the serializer sets the flag to show whether
        /// the element arrived.
        /// </summary>
        [XmlIgnore]
        public bool startPositionSpecified;
    }

    [XmlType(Namespace = "http://dpd.com/common/service/types/ShipmentService/4.4")]
    public class printOptions {
        /// <summary>
        /// Each entry becomes its own printOption element directly inside printOptions, with no
        /// wrapping array element.
        /// </summary>
        [XmlElement("printOption")]
        public printOption[] printOption;
        public bool splitByParcel;
    }

    [XmlType(Namespace = "http://dpd.com/common/service/types/ShipmentService/4.4")]
    public class addressWithType {
        public string name1;
        public string name2;
        public string street;
        public string houseNo;
        public string state;
        public string country;
        public string zipCode;
        public string city;
        public string phone;
        public string mobile;
        public string email;
    }

    [XmlType(Namespace = "http://dpd.com/common/service/types/ShipmentService/4.4")]
    public class generalShipmentData {
        public string mpsCustomerReferenceNumber1;
        public string mpsCustomerReferenceNumber2;
        public string identificationNumber;
        public string sendingDepot;
        /// <summary>
        /// Being an enum, product is always written and defaults to CL, its first member, when not
        /// set.
        /// </summary>
        public generalShipmentDataProduct product;
        /// <summary>
        /// Written only when mpsWeightSpecified is true; otherwise the weight is omitted whatever
        /// its value.
        /// </summary>
        public long mpsWeight;
        [XmlIgnore]
        public bool mpsWeightSpecified;
        public addressWithType sender;
        public addressWithType recipient;
    }

    [XmlType(Namespace = "http://dpd.com/common/service/types/ShipmentService/4.4")]
    public class shipmentServiceData {
        public generalShipmentData generalShipmentData;
    }

    /// <summary>
    /// Anonymous type, so its element name comes from the storeOrders body member; orders follow
    /// printOptions as repeated order elements.
    /// </summary>
    [XmlType(AnonymousType = true, Namespace = "http://dpd.com/common/service/types/ShipmentService/4.4")]
    public class storeOrders {
        public printOptions printOptions;
        [XmlElement("order")]
        public shipmentServiceData[] order;
    }

    [XmlType(Namespace = "http://dpd.com/common/service/types/ShipmentService/4.4")]
    public class storeOrdersResponseType {
        /// <summary>
        /// Response elements here and below are matched without a namespace (Unqualified); a
        /// namespace-qualified element would not match and leaves the field null.
        /// </summary>
        [XmlElement("shipmentResponses", Form = XmlSchemaForm.Unqualified)]
        public shipmentResponse[] shipmentResponses;
    }

    [XmlType(Namespace = "http://dpd.com/common/service/types/ShipmentService/4.4")]
    public class shipmentResponse {
        [XmlElement("parcelInformation", Form = XmlSchemaForm.Unqualified)]
        public parcelInformationType[] parcelInformation;
        /// <summary>
        /// Faults come back as plain data beside parcelInformation, so they raise no exception and
        /// callers have to check this array.
        /// </summary>
        [XmlElement("faults", Form = XmlSchemaForm.Unqualified)]
        public faultCodeType[] faults;
    }

    [XmlType(Namespace = "http://dpd.com/common/service/types/ShipmentService/4.4")]
    public class parcelInformationType {
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public string parcelLabelNumber;
    }

    [XmlType(Namespace = "http://dpd.com/common/service/types/ShipmentService/4.4")]
    public class faultCodeType {
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public string faultCode;
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public string message;
    }

    /// <summary>
    /// Unwrapped: authentication goes into the SOAP header and storeOrders sits directly in the
    /// body under that member's name and namespace.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    public class storeOrdersRequest {
        [MessageHeader(Namespace = "http://dpd.com/common/service/types/Authentication/2.0")]
        public authentication authentication;

        [MessageBodyMember(Namespace = "http://dpd.com/common/service/types/ShipmentService/4.4", Order = 0)]
        public storeOrders storeOrders;
    }

    /// <summary>
    /// Wrapped reply: the body is read as a storeOrdersResponse element in the shipment-service
    /// namespace containing an unqualified orderResult.
    /// </summary>
    [MessageContract(WrapperName = "storeOrdersResponse", WrapperNamespace = "http://dpd.com/common/service/types/ShipmentService/4.4", IsWrapped = true)]
    public class storeOrdersResponse {
        [MessageBodyMember(Namespace = "", Order = 0)]
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public storeOrdersResponseType orderResult;
    }

    [ServiceContract(Namespace = "http://dpd.com/common/service/ShipmentService/4.4", ConfigurationName = "DPDShipmentServiceV4_4.ShipmentService_4_4")]
    public interface ShipmentService_4_4 {

        /// <summary>
        /// XmlSerializerFormat makes the Xml attributes above govern the wire format, and
        /// SupportFaults extends that to fault details.
        /// </summary>
        [OperationContract(Action = "http://dpd.com/common/service/ShipmentService/4.4/storeOrders", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        storeOrdersResponse storeOrders(storeOrdersRequest request);
    }

    public class ShipmentService_4_4Client : ClientBase<ShipmentService_4_4> {

        /// <summary>
        /// Takes its endpoint from the application configuration entry whose contract matches the
        /// ConfigurationName of ShipmentService_4_4.
        /// </summary>
        public ShipmentService_4_4Client() {
        }

        /// <summary>
        /// Returns only orderResult, dropping the reply wrapper; a SOAP fault from the service
        /// surfaces as an exception from this call rather than as a return value.
        /// </summary>
        public storeOrdersResponseType storeOrders(authentication authentication, storeOrders storeOrders) {
            storeOrdersRequest inValue = new storeOrdersRequest();
            inValue.authentication = authentication;
            inValue.storeOrders = storeOrders;
            return base.Channel.storeOrders(inValue).orderResult;
        }
    }
}
