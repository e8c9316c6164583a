// The Futura4ECS SOAP client (a WCF service reference, generated from the service's WSDL, which the repository does not hold): the client, its contract and the types the import uses, members used only.
namespace VelnoVan.FuturaECS {
    using System;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using System.Xml.Serialization;

    internal static class FuturaNs {
        /// <summary>
        /// Each XmlType on this page and each operation Action is built from this one constant:
        /// GetArticles, for example, sends the action Ns + "GetArticles". If it changes, requests
        /// stop matching the service's schema and its action names.
        /// </summary>
        public const string Ns = "http://ws.futura4retail.com/Futura4ECS/2019/01/";
    }

    /// <summary>
    /// ConfigurationName is the key WCF uses to find an endpoint section in the application config.
    /// The only client constructor below takes its binding and address directly, so that lookup
    /// does not happen when this client is built.
    /// </summary>
    [ServiceContract(Namespace = FuturaNs.Ns, ConfigurationName = "FuturaECS.ECommerceServiceSoap")]
    public interface ECommerceServiceSoap {
        /// <summary>
        /// ReplyAction "*" lets any reply action through. SupportFaults makes SOAP faults
        /// deserialize with XmlSerializer, like the bodies. MessageParameter renames the returned
        /// element to GetArticlesResult so it matches what the service writes. The three operations
        /// below follow the same pattern.
        /// </summary>
        [OperationContract(Action = FuturaNs.Ns + "GetArticles", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        [return: MessageParameter(Name = "GetArticlesResult")]
        ArticleResponse GetArticles(ArticleRequest request);

        [OperationContract(Action = FuturaNs.Ns + "GetStocks", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        [return: MessageParameter(Name = "GetStocksResult")]
        StockResponse GetStocks(StockRequest request);

        [OperationContract(Action = FuturaNs.Ns + "FindStockByArticleOid", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        [return: MessageParameter(Name = "FindStockByArticleOidResult")]
        FindStockResponse FindStockByArticleOid(FindStockByArticleOidRequest request);

        [OperationContract(Action = FuturaNs.Ns + "SendSalesReceipt", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        [return: MessageParameter(Name = "SendSalesReceiptResult")]
        SalesReceiptResponse SendSalesReceipt(SendSalesReceiptRequest request);
    }

    public partial class ECommerceServiceSoapClient : ClientBase<ECommerceServiceSoap>, ECommerceServiceSoap {
        /// <summary>
        /// The binding and address must be supplied by the caller. ClientBase opens its channel on
        /// the first call through Channel, not here.
        /// </summary>
        public ECommerceServiceSoapClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress) {
        }

        /// <summary>
        /// Each method forwards to the channel unchanged. FaultException and CommunicationException
        /// from the call reach the caller directly, and a failed channel must be replaced with a
        /// new client.
        /// </summary>
        public ArticleResponse GetArticles(ArticleRequest request) {
            return base.Channel.GetArticles(request);
        }

        public StockResponse GetStocks(StockRequest request) {
            return base.Channel.GetStocks(request);
        }

        public FindStockResponse FindStockByArticleOid(FindStockByArticleOidRequest request) {
            return base.Channel.FindStockByArticleOid(request);
        }

        public SalesReceiptResponse SendSalesReceipt(SendSalesReceiptRequest request) {
            return base.Channel.SendSalesReceipt(request);
        }
    }

    /// <summary>
    /// XmlSerializer writes each enum member's name as its text value, so the names must match the
    /// service's literals exactly. A value the response carries that is not listed here makes
    /// deserialization throw instead of returning a default. The enums below work the same way.
    /// </summary>
    [XmlType(Namespace = FuturaNs.Ns)]
    public enum ProcessingStatus { OK, WARNING, ERROR }

    [XmlType(Namespace = FuturaNs.Ns)]
    public enum WorkerRecommendation { NONE, RETRY, STOP }

    [XmlType(Namespace = FuturaNs.Ns)]
    public enum MessageLevel { INFO, WARNING, ERROR }

    [XmlType(Namespace = FuturaNs.Ns)]
    public enum MessageErrorCode { NONE, UNKNOWN }

    [XmlType(Namespace = FuturaNs.Ns)]
    public enum ArticleRequestPriority { PRIORITY_ID_FILTER, PRIORITY_EAN_FILTER, PRIORITY_CHANGED_SINCE }

    [XmlType(Namespace = FuturaNs.Ns)]
    public enum ArticleResponseDetails { DEFAULT, INCLUDE_BRANCH_INFO }

    [XmlType(Namespace = FuturaNs.Ns)]
    public enum LineType { ITEM_SALE }

    [XmlType(Namespace = FuturaNs.Ns)]
    public enum SalesMode { NORMAL }

    /// <summary>
    /// XmlInclude lets XmlSerializer accept and emit these subclasses where BaseRequest is the
    /// declared type. The subclass is marked with xsi:type; without it, serializing a derived
    /// request throws.
    /// </summary>
    [XmlInclude(typeof(BaseIterationRequest))]
    [XmlInclude(typeof(BaseIDRequest))]
    [XmlType(Namespace = FuturaNs.Ns)]
    public class BaseRequest : object, System.ComponentModel.INotifyPropertyChanged {
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// The handler is copied to a local before the null check. That way an unsubscribe on
        /// another thread between the check and the call cannot leave it null at the moment of
        /// invocation.
        /// </summary>
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [XmlType(Namespace = FuturaNs.Ns)]
    public class BaseIDRequest : BaseRequest {
    }

    /// <summary>
    /// Order fixes the element sequence inside the schema's sequence. Both values are ints, so they
    /// are always written, as 0 when unset.
    /// </summary>
    [XmlType(Namespace = FuturaNs.Ns)]
    public class IterationConstraints {
        [XmlElement(Order = 0)]
        public int BlockIndex { get; set; }

        [XmlElement(Order = 1)]
        public int BlockSize { get; set; }
    }

    [XmlInclude(typeof(ArticleRequest))]
    [XmlInclude(typeof(StockRequest))]
    [XmlType(Namespace = FuturaNs.Ns)]
    public class BaseIterationRequest : BaseRequest {
        /// <summary>
        /// Base-class elements are serialized before derived ones, so the Order 0 on this property
        /// and on StockRequest.ChangedSinceDate does not conflict. If this property is null, its
        /// element is left out entirely.
        /// </summary>
        [XmlElement(Order = 0)]
        public IterationConstraints IterationConstraints { get; set; }
    }

    [XmlType(Namespace = FuturaNs.Ns)]
    public class StockRequest : BaseIterationRequest {
        /// <summary>
        /// A non-nullable DateTime is always sent, as DateTime.MinValue when unset. Its Kind sets
        /// the offset: a Utc value ends in Z, a Local value carries the machine's offset, and an
        /// Unspecified value has none.
        /// </summary>
        [XmlElement(Order = 0)]
        public DateTime ChangedSinceDate { get; set; }
    }

    [XmlType(Namespace = FuturaNs.Ns)]
    public class FindStockByArticleOidRequest : BaseRequest {
        /// <summary>
        /// A null ArticleOid leaves the element out of the request rather than sending it empty.
        /// </summary>
        [XmlElement(Order = 0)]
        public string ArticleOid { get; set; }
    }

    /// <summary>
    /// The decimals are written in invariant format, so 12.5 goes out as "12.5" whatever the
    /// machine's culture. The enum and int fields are always present.
    /// </summary>
    [XmlType(Namespace = FuturaNs.Ns)]
    public class SalesReceiptPosition {
        [XmlElement(Order = 0)]
        public int Position { get; set; }

        [XmlElement(Order = 1)]
        public LineType LineType { get; set; }

        [XmlElement(Order = 2)]
        public SalesMode SalesMode { get; set; }

        [XmlElement(Order = 3)]
        public string EAN { get; set; }

        [XmlElement(Order = 4)]
        public string ProductGroupId { get; set; }

        [XmlElement(Order = 5)]
        public string SellerId { get; set; }

        [XmlElement(Order = 6)]
        public decimal Quantity { get; set; }

        [XmlElement(Order = 7)]
        public decimal Value { get; set; }

        [XmlElement(Order = 8)]
        public decimal PriceAlteration { get; set; }

        [XmlElement(Order = 9)]
        public string CurrencyISO { get; set; }
    }

    [XmlType(Namespace = FuturaNs.Ns)]
    public class SendSalesReceiptRequest : BaseRequest {
        [XmlElement(Order = 0)]
        public string CashId { get; set; }

        [XmlElement(Order = 1)]
        public int ReceiptNumber { get; set; }

        [XmlElement(Order = 2)]
        public DateTime SalesReceiptTimestamp { get; set; }

        [XmlElement(Order = 3)]
        public string CustomerId { get; set; }

        /// <summary>
        /// XmlArray wraps the items in one SalesReceiptPositions element, with a
        /// SalesReceiptPosition child per entry. A null array omits the wrapper; an empty array
        /// sends it with no children.
        /// </summary>
        [XmlArray(Order = 4)]
        public SalesReceiptPosition[] SalesReceiptPositions { get; set; }
    }

    /// <summary>
    /// IterationStatus is read before the Articles or Stocks of the subclasses, because base
    /// members come first in the serialized order.
    /// </summary>
    [XmlType(Namespace = FuturaNs.Ns)]
    public class BaseIterationResponse : BaseResponse {
        [XmlElement(Order = 0)]
        public IterationStatus IterationStatus { get; set; }
    }

    [XmlType(Namespace = FuturaNs.Ns)]
    public class IdDescription {
        [XmlElement(Order = 0)]
        public string ID { get; set; }

        [XmlElement(Order = 1)]
        public string Description { get; set; }
    }

    [XmlType(Namespace = FuturaNs.Ns)]
    public class BranchPrice {
        [XmlElement(Order = 0)]
        public string BranchId { get; set; }

        [XmlElement(Order = 1)]
        public decimal Price { get; set; }
    }

    /// <summary>
    /// Prices nest three deep: an Article holds ColorEanPrices, each of those holds
    /// EanBranchPrices, and each of those holds one BranchPrice per branch. Reading one price walks
    /// all three arrays.
    /// </summary>
    [XmlType(Namespace = FuturaNs.Ns)]
    public class EanBranchPrices {
        [XmlElement(Order = 0)]
        public string EAN { get; set; }

        [XmlElement(Order = 1)]
        public string Size { get; set; }

        [XmlArray(Order = 2)]
        public BranchPrice[] BranchPrices { get; set; }
    }

    [XmlType(Namespace = FuturaNs.Ns)]
    public class ColorEanPrices {
        [XmlElement(Order = 0)]
        public string ManufacturerId { get; set; }

        [XmlElement(Order = 1)]
        public string ManufacturerDescription { get; set; }

        [XmlArray(Order = 2)]
        public EanBranchPrices[] EanPrices { get; set; }
    }

    [XmlType(Namespace = FuturaNs.Ns)]
    public class Article {
        [XmlElement(Order = 0)]
        public string Oid { get; set; }

        [XmlElement(Order = 1)]
        public string ID { get; set; }

        [XmlElement(Order = 2)]
        public string Description { get; set; }

        [XmlElement(Order = 3)]
        public IdDescription Manufacturer { get; set; }

        [XmlElement(Order = 4)]
        public IdDescription ProductGroup { get; set; }

        [XmlElement(Order = 5)]
        public string Season { get; set; }

        /// <summary>
        /// The reader expects BasePrice whenever an Article element is present, since a
        /// non-nullable decimal has no absent state.
        /// </summary>
        [XmlElement(Order = 6)]
        public decimal BasePrice { get; set; }

        [XmlArray(Order = 7)]
        public ColorEanPrices[] ColorEanPrices { get; set; }
    }

    [XmlType(Namespace = FuturaNs.Ns)]
    public class StockInfo {
        [XmlElement(Order = 0)]
        public string ArticleId { get; set; }

        [XmlElement(Order = 1)]
        public string EAN { get; set; }

        [XmlElement(Order = 2)]
        public string BranchId { get; set; }

        /// <summary>
        /// Stock and ReservedStock are ints, so a missing element reads as 0 and cannot be told
        /// apart from a real zero.
        /// </summary>
        [XmlElement(Order = 3)]
        public int Stock { get; set; }

        [XmlElement(Order = 4)]
        public int ReservedStock { get; set; }
    }

    [XmlType(Namespace = FuturaNs.Ns)]
    public class ArticleResponse : BaseIterationResponse {
        /// <summary>
        /// If the response has no Articles element, this stays null rather than becoming an empty
        /// array, so readers must check for null before looping. Stocks in StockResponse and
        /// FindStockResponse behave the same way.
        /// </summary>
        [XmlArray(Order = 0)]
        public Article[] Articles { get; set; }
    }

    [XmlType(Namespace = FuturaNs.Ns)]
    public class StockResponse : BaseIterationResponse {
        [XmlArray(Order = 0)]
        public StockInfo[] Stocks { get; set; }
    }

    [XmlType(Namespace = FuturaNs.Ns)]
    public class FindStockResponse : BaseResponse {
        [XmlArray(Order = 0)]
        public StockInfo[] Stocks { get; set; }
    }

    /// <summary>
    /// This class declares no fields, so a reply to SendSalesReceipt yields only what BaseResponse
    /// carries.
    /// </summary>
    [XmlType(Namespace = FuturaNs.Ns)]
    public class SalesReceiptResponse : BaseResponse {
    }

    // The other responses the service knows, named by BaseResponse's XmlInclude list; the import reads none of them.
    public class ReturnReasonResponse : BaseResponse { }
    /// <summary>
    /// These empty classes exist so XmlSerializer can resolve every subtype name. A response of one
    /// of these types deserializes with only the BaseResponse fields filled.
    /// </summary>
    public class BaseCreatorResponse : BaseResponse { }
    public class IbtCreatorResponse : BaseResponse { }
    public class UpdateIbtResponse : BaseResponse { }
    public class StatusResponse : BaseResponse { }
    public class SendVoucherResponse : BaseResponse { }
    public class SendOrderResponse : BaseResponse { }
    public class SendInvoiceResponse : BaseResponse { }
    public class SendDeliveryNoteResponse : BaseResponse { }
    public class SendCustomerResponse : BaseResponse { }
    public class CheckDeletedObjectResponse : BaseResponse { }
    public class VatResponse : BaseResponse { }
    public class SystemColourResponse : BaseResponse { }
    public class SendStockCorrectionResponse : BaseResponse { }
    public class SizeRangeResponse : BaseResponse { }
    public class SizeResponse : BaseResponse { }
    public class ShopResponse : BaseResponse { }
    public class SalutationResponse : BaseResponse { }
    public class PaymentTypeResponse : BaseResponse { }
    public class LanguageResponse : BaseResponse { }
    public class ManufacturerColourResponse : BaseResponse { }
    public class DiscountReasonResponse : BaseResponse { }
    public class FindCustomerResponse : BaseResponse { }
    public class CurrencyResponse : BaseResponse { }
    public class CountryResponse : BaseResponse { }
    public class CharacteristicTypeResponse : BaseResponse { }
    public class BrandResponse : BaseResponse { }
    public class FindArticleResponse : BaseResponse { }
    public class DeletedObjectsIterationResponse : BaseResponse { }
    public class VoucherResponse : BaseResponse { }
    public class ProductGroupResponse : BaseResponse { }
    public class OrderStockResponse : BaseResponse { }
    public class OrderResponse : BaseResponse { }
    public class ManufacturerResponse : BaseResponse { }
    public class SendGoodsInAdviceConfirmationResponse : BaseResponse { }
    public class GetGoodsInAdviceResponse : BaseResponse { }
    public class InvoiceResponse : BaseResponse { }
    public class DeliveryNoteResponse : BaseResponse { }
    public class EmployeeResponse : BaseResponse { }
    public class CustomerPurchaseHistoryResponse : BaseResponse { }
    public class CustomerResponse : BaseResponse { }
    public class CharacteristicResponse : BaseResponse { }
    public class BranchResponse : BaseResponse { }
    public class AddressTypeResponse : BaseResponse { }
    public class AdditionalCostDefinitionResponse : BaseResponse { }
}
