/*
 * Declares the request, response and enum types of the cloud shipping service, plus a WCF contract
 * and client for its two operations, setOrder and getParcelShopFinder. Callers fill a request
 * object and pass it to DPDCloudService_v1SoapClient, which forwards it over the ClientBase
 * channel. XmlSerializerFormat makes WCF encode the public fields with XmlSerializer, under the
 * namespace that each XmlType gives. Each call returns its matching response type, whose Ack and
 * ErrorDataList report the outcome.
 */
namespace NorveTor.DPDCloudService {
    using System;
    using System.ServiceModel;
    using System.Xml.Serialization;

    // Service reference of the DPD Cloud web service v1 (only the types and members the shipping
    // code uses).

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public enum ShipServiceType {
        /// <summary>
        /// XmlSerializer writes enum members by name, so renaming a member changes what is sent,
        /// while the numbers (Classic is 0) matter only inside the program.
        /// </summary>
        Classic,
        Classic_COD,
        Classic_Predict,
        Classic_COD_Predict,
        Shop_Delivery,
        Shop_Return,
        Classic_Return,
        Express_830,
        Express_830_COD,
        Express_10,
        Express_10_COD,
        Express_12,
        Express_12_COD,
        Express_18,
        Express_18_COD,
        Express_12_Saturday,
        Express_12_COD_Saturday,
        Express_International,
    }

    /// <summary>
    /// Label_A4 and Label_A6 are the names 011 uses.
    /// </summary>
    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public enum LabelSizeType {
        /// <summary>
        /// PDF_A4 is 0, so an OrderSettingsType whose LabelSize is never set asks for A4 labels.
        /// </summary>
        PDF_A4,
        PDF_A6,
        /// <summary>
        /// The aliases share the values 0 and 1 with the PDF names, and XmlIgnore keeps them out of
        /// the XML enum mapping, so the PDF names are what gets sent.
        /// </summary>
        [XmlIgnore]
        Label_A4 = PDF_A4,
        [XmlIgnore]
        Label_A6 = PDF_A6,
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public enum LabelStartPositionType {
        /// <summary>
        /// UpperLeft is 0 and therefore the start position unless LabelStartPosition is set.
        /// </summary>
        UpperLeft,
        UpperRight,
        LowerLeft,
        LowerRight,
    }

    /// <summary>
    /// erstellen and pruefen are the names 011 uses.
    /// </summary>
    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public enum OrderActionType {
        /// <summary>
        /// startOrder is 0, so it is the OrderAction of a new setOrderRequestType, and
        /// checkOrderData must be chosen explicitly.
        /// </summary>
        startOrder,
        checkOrderData,
        [XmlIgnore]
        erstellen = startOrder,
        [XmlIgnore]
        pruefen = checkOrderData,
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public enum PaymentType {
        /// <summary>
        /// Cash is the only member and the default, so a new CODType sends Cash.
        /// </summary>
        Cash,
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public enum SearchModeType {
        SearchByAddress,
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public enum dpdServiceType {
        StandardService,
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public class ParcelShopType {
    }

    /// <summary>
    /// Raising the event with no handler attached does nothing, because the null-conditional invoke
    /// skips a null delegate.
    /// </summary>
    public class StatusInfo : System.ComponentModel.INotifyPropertyChanged {
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName) {
            PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
        }
    }

    public class ContentItem {
    }

    public class TrackingProperty {
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public class PartnerCredentialType {
        /// <summary>
        /// XmlSerializer writes public fields as elements named after them and leaves out null
        /// strings.
        /// </summary>
        public string Name;
        public string Token;
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public class UserCredentialType {
        /// <summary>
        /// A long field is always written, so when unset it sends 0.
        /// </summary>
        public long cloudUserID;
        public string Token;
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public class OrderSettingsType {
        /// <summary>
        /// A DateTime field is always serialized, so when unset it sends DateTime.MinValue rather
        /// than being left out.
        /// </summary>
        public DateTime ShipDate;
        public LabelSizeType LabelSize;
        public LabelStartPositionType LabelStartPosition;
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public class AddressType {
        /// <summary>
        /// Null fields are left out of the XML, so only the address parts that are set are sent.
        /// </summary>
        public string Company;
        public string Gender;
        public string Salutation;
        public string FirstName;
        public string LastName;
        public string Name;
        public string Street;
        public string HouseNo;
        public string ZipCode;
        public string City;
        public string Country;
        public string State;
        public string Phone;
        public string Mail;
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public class CODType {
        public decimal Amount;
        public PaymentType Payment;
        public string Purpose;
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public class ParcelDataType {
        public string YourInternalID;
        public string Content;
        /// <summary>
        /// Written as a decimal, and as 0 when unset. COD is left out when null.
        /// </summary>
        public decimal Weight;
        public string Reference1;
        public string Reference2;
        public ShipServiceType ShipService;
        public CODType COD;
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public class OrderDataType {
        public long ParcelShopID;
        public AddressType ShipAddress;
        public ParcelDataType ParcelData;
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public class setOrderRequestType {
        public int Version;
        public string Language;
        public PartnerCredentialType PartnerCredentials;
        public UserCredentialType UserCredentials;
        public OrderActionType OrderAction;
        public OrderSettingsType OrderSettings;
        /// <summary>
        /// Each element becomes one order entry in the request XML, and a null array is left out.
        /// </summary>
        public OrderDataType[] OrderDataList;
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public class LabelDataType {
        public string ParcelNo;
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public class LabelResponseType {
        public string LabelPDF;
        public LabelDataType[] LabelDataList;
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public class ErrorDataType {
        public int ErrorID;
        public string ErrorCode;
        public string ErrorMsgLong;
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public class setOrderResponseType {
        /// <summary>
        /// Outcome flag. Error details arrive in ErrorDataList, each with a numeric id, a code and
        /// a long message.
        /// </summary>
        public bool Ack;
        public LabelResponseType LabelResponse;
        public ErrorDataType[] ErrorDataList;
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public class SearchAddressType {
        public string Street;
        public string HouseNo;
        public string ZipCode;
        public string City;
        public string Country;
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public class getParcelShopFinderRequestType {
        public int Version;
        public string Language;
        public PartnerCredentialType PartnerCredentials;
        public UserCredentialType UserCredentials;
        public int MaxReturnValues;
        public dpdServiceType NeedService;
        public SearchModeType SearchMode;
        public SearchAddressType SearchAddress;
    }

    [XmlType(Namespace = "https://cloud.dpd.com/")]
    public class getParcelShopFinderResponseType {
        public bool Ack;
        /// <summary>
        /// ParcelShopType declares no members, so the shops in this list carry no data once
        /// deserialized.
        /// </summary>
        public ParcelShopType[] ParcelShopList;
        public ErrorDataType[] ErrorDataList;
    }

    /// <summary>
    /// ConfigurationName links this contract to the endpoint entries in the application
    /// configuration that the client constructors look up.
    /// </summary>
    [ServiceContract(Namespace = "https://cloud.dpd.com/", ConfigurationName = "DPDCloudService.DPDCloudService_v1Soap")]
    public interface DPDCloudService_v1Soap {

        /// <summary>
        /// Action is the SOAP action WCF sends. XmlSerializerFormat switches the operation, faults
        /// included, to XmlSerializer, and MessageParameter names the result element.
        /// </summary>
        [OperationContract(Action = "https://cloud.dpd.com/setOrder", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        [return: MessageParameter(Name = "setOrderResult")]
        setOrderResponseType setOrder(setOrderRequestType setOrderRequest);

        [OperationContract(Action = "https://cloud.dpd.com/getParcelShopFinder", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        [return: MessageParameter(Name = "getParcelShopFinderResult")]
        getParcelShopFinderResponseType getParcelShopFinder(getParcelShopFinderRequestType getParcelShopFinderRequest);
    }

    public class DPDCloudService_v1SoapClient : ClientBase<DPDCloudService_v1Soap>, DPDCloudService_v1Soap {

        /// <summary>
        /// The parameterless constructor lets ClientBase take the endpoint from configuration,
        /// while the named one picks an endpoint entry by name.
        /// </summary>
        public DPDCloudService_v1SoapClient() {
        }

        public DPDCloudService_v1SoapClient(string endpointConfigurationName) :
                base(endpointConfigurationName) {
        }

        /// <summary>
        /// Each method forwards straight to ClientBase's channel, so opening the channel, timeouts
        /// and faults are handled by WCF.
        /// </summary>
        public setOrderResponseType setOrder(setOrderRequestType setOrderRequest) {
            return base.Channel.setOrder(setOrderRequest);
        }

        public getParcelShopFinderResponseType getParcelShopFinder(getParcelShopFinderRequestType getParcelShopFinderRequest) {
            return base.Channel.getParcelShopFinder(getParcelShopFinderRequest);
        }
    }
}
