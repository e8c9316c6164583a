using System;
using RestSharp;
using IO.Swagger.Client;
using IO.Swagger.Model;

namespace IO.Swagger.Api
{
    /// <summary>
    /// Order handling operations of the API
    /// </summary>
    public interface IOrderHandlingApi : IApiAccessor
    {
        /// <summary>
        /// Get Orders list
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="exported">only return orders which have or have not been exported. If left out all orders will be returned regardless of export flag. (optional)</param>
        /// <param name="page">Paginated listing (optional)</param>
        /// <param name="count">Count of results to return (optional)</param>
        /// <returns>OrderListing</returns>
        OrderListing OrdersGet (bool? exported = null, int? page = null, int? count = null);

        /// <summary>
        /// Get Orders list
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="exported">only return orders which have or have not been exported. If left out all orders will be returned regardless of export flag. (optional)</param>
        /// <param name="page">Paginated listing (optional)</param>
        /// <param name="count">Count of results to return (optional)</param>
        /// <returns>ApiResponse of OrderListing</returns>
        ApiResponse<OrderListing> OrdersGetWithHttpInfo (bool? exported = null, int? page = null, int? count = null);
        /// <summary>
        /// Get current shipping status of an order line
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="lineId">id of line to retrieve status for</param>
        /// <returns>ShippedItem</returns>
        ShippedItem OrdersLineShippingLineIdGet (int? lineId);

        /// <summary>
        /// Get current shipping status of an order line
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="lineId">id of line to retrieve status for</param>
        /// <returns>ApiResponse of ShippedItem</returns>
        ApiResponse<ShippedItem> OrdersLineShippingLineIdGetWithHttpInfo (int? lineId);
        /// <summary>
        /// Cancel individual line of an order
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to cancel</param>
        /// <param name="body">Line to cancel (optional)</param>
        /// <returns>CancelledLine</returns>
        CancelledLine OrdersOrderIdCancelPost (string orderId, CancelLine body = null);

        /// <summary>
        /// Cancel individual line of an order
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to cancel</param>
        /// <param name="body">Line to cancel (optional)</param>
        /// <returns>ApiResponse of CancelledLine</returns>
        ApiResponse<CancelledLine> OrdersOrderIdCancelPostWithHttpInfo (string orderId, CancelLine body = null);
        /// <summary>
        /// Get status and details of an order
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">id of order to get</param>
        /// <returns>Order</returns>
        Order OrdersOrderIdGet (int? orderId);

        /// <summary>
        /// Get status and details of an order
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">id of order to get</param>
        /// <returns>ApiResponse of Order</returns>
        ApiResponse<Order> OrdersOrderIdGetWithHttpInfo (int? orderId);
        /// <summary>
        /// Update status of an order
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to update</param>
        /// <param name="body">New status (optional)</param>
        void OrdersOrderIdPatch (int? orderId, UpdateOrderStatus body = null);

        /// <summary>
        /// Update status of an order
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to update</param>
        /// <param name="body">New status (optional)</param>
        /// <returns>ApiResponse of Object(void)</returns>
        ApiResponse<Object> OrdersOrderIdPatchWithHttpInfo (int? orderId, UpdateOrderStatus body = null);
        /// <summary>
        /// Return in individual line of an order
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to return a line of</param>
        /// <param name="body">Item to return (optional)</param>
        /// <returns>ReturnedItem</returns>
        ReturnedItem OrdersOrderIdReturnPost (int? orderId, ReturnItem body = null);

        /// <summary>
        /// Return in individual line of an order
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to return a line of</param>
        /// <param name="body">Item to return (optional)</param>
        /// <returns>ApiResponse of ReturnedItem</returns>
        ApiResponse<ReturnedItem> OrdersOrderIdReturnPostWithHttpInfo (int? orderId, ReturnItem body = null);
        /// <summary>
        /// Mark Order lines or payment as shipped
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of the order that was sent</param>
        /// <param name="body">Parcel details (optional)</param>
        /// <returns>ShippedItem</returns>
        ShippedItem OrdersOrderIdShipParcelPost (string orderId, ShipParcel body = null);

        /// <summary>
        /// Mark Order lines or payment as shipped
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of the order that was sent</param>
        /// <param name="body">Parcel details (optional)</param>
        /// <returns>ApiResponse of ShippedItem</returns>
        ApiResponse<ShippedItem> OrdersOrderIdShipParcelPostWithHttpInfo (string orderId, ShipParcel body = null);
        /// <summary>
        /// Get status for specified order
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to get the status of</param>
        /// <returns>OrderStatus</returns>
        OrderStatus OrdersOrderIdStatusGet (int? orderId);

        /// <summary>
        /// Get status for specified order
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to get the status of</param>
        /// <returns>ApiResponse of OrderStatus</returns>
        ApiResponse<OrderStatus> OrdersOrderIdStatusGetWithHttpInfo (int? orderId);
        /// <summary>
        /// Get status for a specified shipment
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="shippingId">id of shipping to retrieve status for</param>
        /// <returns>ShippingStatus</returns>
        ShippingStatus OrdersShippingShippingIdGet (int? shippingId);

        /// <summary>
        /// Get status for a specified shipment
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="shippingId">id of shipping to retrieve status for</param>
        /// <returns>ApiResponse of ShippingStatus</returns>
        ApiResponse<ShippingStatus> OrdersShippingShippingIdGetWithHttpInfo (int? shippingId);
        /// <summary>
        /// Get Orders list asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="exported">only return orders which have or have not been exported. If left out all orders will be returned regardless of export flag. (optional)</param>
        /// <param name="page">Paginated listing (optional)</param>
        /// <param name="count">Count of results to return (optional)</param>
        /// <returns>Task of OrderListing</returns>
        System.Threading.Tasks.Task<OrderListing> OrdersGetAsync (bool? exported = null, int? page = null, int? count = null);

        /// <summary>
        /// Get Orders list asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="exported">only return orders which have or have not been exported. If left out all orders will be returned regardless of export flag. (optional)</param>
        /// <param name="page">Paginated listing (optional)</param>
        /// <param name="count">Count of results to return (optional)</param>
        /// <returns>Task of ApiResponse (OrderListing)</returns>
        System.Threading.Tasks.Task<ApiResponse<OrderListing>> OrdersGetAsyncWithHttpInfo (bool? exported = null, int? page = null, int? count = null);
        /// <summary>
        /// Get current shipping status of an order line asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="lineId">id of line to retrieve status for</param>
        /// <returns>Task of ShippedItem</returns>
        System.Threading.Tasks.Task<ShippedItem> OrdersLineShippingLineIdGetAsync (int? lineId);

        /// <summary>
        /// Get current shipping status of an order line asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="lineId">id of line to retrieve status for</param>
        /// <returns>Task of ApiResponse (ShippedItem)</returns>
        System.Threading.Tasks.Task<ApiResponse<ShippedItem>> OrdersLineShippingLineIdGetAsyncWithHttpInfo (int? lineId);
        /// <summary>
        /// Cancel individual line of an order asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to cancel</param>
        /// <param name="body">Line to cancel (optional)</param>
        /// <returns>Task of CancelledLine</returns>
        System.Threading.Tasks.Task<CancelledLine> OrdersOrderIdCancelPostAsync (string orderId, CancelLine body = null);

        /// <summary>
        /// Cancel individual line of an order asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to cancel</param>
        /// <param name="body">Line to cancel (optional)</param>
        /// <returns>Task of ApiResponse (CancelledLine)</returns>
        System.Threading.Tasks.Task<ApiResponse<CancelledLine>> OrdersOrderIdCancelPostAsyncWithHttpInfo (string orderId, CancelLine body = null);
        /// <summary>
        /// Get status and details of an order asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">id of order to get</param>
        /// <returns>Task of Order</returns>
        System.Threading.Tasks.Task<Order> OrdersOrderIdGetAsync (int? orderId);

        /// <summary>
        /// Get status and details of an order asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">id of order to get</param>
        /// <returns>Task of ApiResponse (Order)</returns>
        System.Threading.Tasks.Task<ApiResponse<Order>> OrdersOrderIdGetAsyncWithHttpInfo (int? orderId);
        /// <summary>
        /// Update status of an order asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to update</param>
        /// <param name="body">New status (optional)</param>
        /// <returns>Task of void</returns>
        System.Threading.Tasks.Task OrdersOrderIdPatchAsync (int? orderId, UpdateOrderStatus body = null);

        /// <summary>
        /// Update status of an order asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to update</param>
        /// <param name="body">New status (optional)</param>
        /// <returns>Task of ApiResponse</returns>
        System.Threading.Tasks.Task<ApiResponse<Object>> OrdersOrderIdPatchAsyncWithHttpInfo (int? orderId, UpdateOrderStatus body = null);
        /// <summary>
        /// Return in individual line of an order asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to return a line of</param>
        /// <param name="body">Item to return (optional)</param>
        /// <returns>Task of ReturnedItem</returns>
        System.Threading.Tasks.Task<ReturnedItem> OrdersOrderIdReturnPostAsync (int? orderId, ReturnItem body = null);

        /// <summary>
        /// Return in individual line of an order asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to return a line of</param>
        /// <param name="body">Item to return (optional)</param>
        /// <returns>Task of ApiResponse (ReturnedItem)</returns>
        System.Threading.Tasks.Task<ApiResponse<ReturnedItem>> OrdersOrderIdReturnPostAsyncWithHttpInfo (int? orderId, ReturnItem body = null);
        /// <summary>
        /// Mark Order lines or payment as shipped asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of the order that was sent</param>
        /// <param name="body">Parcel details (optional)</param>
        /// <returns>Task of ShippedItem</returns>
        System.Threading.Tasks.Task<ShippedItem> OrdersOrderIdShipParcelPostAsync (string orderId, ShipParcel body = null);

        /// <summary>
        /// Mark Order lines or payment as shipped asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of the order that was sent</param>
        /// <param name="body">Parcel details (optional)</param>
        /// <returns>Task of ApiResponse (ShippedItem)</returns>
        System.Threading.Tasks.Task<ApiResponse<ShippedItem>> OrdersOrderIdShipParcelPostAsyncWithHttpInfo (string orderId, ShipParcel body = null);
        /// <summary>
        /// Get status for specified order asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to get the status of</param>
        /// <returns>Task of OrderStatus</returns>
        System.Threading.Tasks.Task<OrderStatus> OrdersOrderIdStatusGetAsync (int? orderId);

        /// <summary>
        /// Get status for specified order asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to get the status of</param>
        /// <returns>Task of ApiResponse (OrderStatus)</returns>
        System.Threading.Tasks.Task<ApiResponse<OrderStatus>> OrdersOrderIdStatusGetAsyncWithHttpInfo (int? orderId);
        /// <summary>
        /// Get status for a specified shipment asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="shippingId">id of shipping to retrieve status for</param>
        /// <returns>Task of ShippingStatus</returns>
        System.Threading.Tasks.Task<ShippingStatus> OrdersShippingShippingIdGetAsync (int? shippingId);

        /// <summary>
        /// Get status for a specified shipment asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="shippingId">id of shipping to retrieve status for</param>
        /// <returns>Task of ApiResponse (ShippingStatus)</returns>
        System.Threading.Tasks.Task<ApiResponse<ShippingStatus>> OrdersShippingShippingIdGetAsyncWithHttpInfo (int? shippingId);
    }
}
