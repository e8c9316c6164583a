/*
 * Exposes the order-handling endpoints: listing and reading orders and their status, cancelling,
 * returning and shipping lines, and reading a shipping status. Each method fills in only the HTTP
 * verb, the path with its id, and an optional body or query values. Its own ApiClient then sends
 * the call, deserializes the JSON answer, and throws ApiException on a transport error or on
 * status 400 and above.
 */
using IO.Swagger.Client;
using IO.Swagger.Model;
using RestSharp;

namespace IO.Swagger.Api
{
    /// <summary>
    /// Order handling operations of the API (the ones in use; see IOrderHandlingApi)
    /// </summary>
    public class OrderHandlingApi
    {
        private readonly ApiClient apiClient;

        public OrderHandlingApi(Configuration configuration)
        {
            apiClient = new ApiClient(configuration);
        }

        public OrderListing OrdersGet(bool? exported = null, int? page = null, int? count = null)
        {
            // Null filters are left out of the query. With exported false, page 2 and count 50,
            // the request becomes /orders?exported=false&page=2&count=50, because ApiClient
            // lower-cases booleans.
            return apiClient.CallApi<OrderListing>("OrdersGet", Method.GET, "/orders", null, ("exported", exported), ("page", page), ("count", count));
        }

        public ShippedItem OrdersLineShippingLineIdGet(int? lineId)
        {
            return apiClient.CallApi<ShippedItem>("OrdersLineShippingLineIdGet", Method.GET, "/orders/line/shipping/" + lineId);
        }

        public CancelledLine OrdersOrderIdCancelPost(string orderId, CancelLine body = null)
        {
            return apiClient.CallApi<CancelledLine>("OrdersOrderIdCancelPost", Method.POST, "/orders/" + orderId + "/cancel", body);
        }

        public Order OrdersOrderIdGet(int? orderId)
        {
            return apiClient.CallApi<Order>("OrdersOrderIdGet", Method.GET, "/orders/" + orderId);
        }

        public void OrdersOrderIdPatch(int? orderId, UpdateOrderStatus body = null)
        {
            // The answer body is ignored, so returning without an ApiException is the only sign
            // that the server reported no error for the new export flag or ERP id.
            apiClient.CallApi<object>("OrdersOrderIdPatch", Method.PATCH, "/orders/" + orderId, body);
        }

        public ReturnedItem OrdersOrderIdReturnPost(int? orderId, ReturnItem body = null)
        {
            return apiClient.CallApi<ReturnedItem>("OrdersOrderIdReturnPost", Method.POST, "/orders/" + orderId + "/return", body);
        }

        public ShippedItem OrdersOrderIdShipParcelPost(string orderId, ShipParcel body = null)
        {
            return apiClient.CallApi<ShippedItem>("OrdersOrderIdShipParcelPost", Method.POST, "/orders/" + orderId + "/shipParcel", body);
        }

        public OrderStatus OrdersOrderIdStatusGet(int? orderId)
        {
            return apiClient.CallApi<OrderStatus>("OrdersOrderIdStatusGet", Method.GET, "/orders/" + orderId + "/status");
        }

        public ShippingStatus OrdersShippingShippingIdGet(int? shippingId)
        {
            return apiClient.CallApi<ShippingStatus>("OrdersShippingShippingIdGet", Method.GET, "/orders/shipping/" + shippingId);
        }
    }
}
