using PelbeZo.Client;
using PelbeZo.Model;
using RestSharp;

namespace PelbeZo.Api
{
    /// <summary>
    /// Shipping of order lines, with the shipping documents and the tracking of a shipping
    /// </summary>
    public class ShippingApi
    {
        private readonly ApiClient apiClient;

        public ShippingApi(string basePath)
        {
            Configuration = new Configuration(basePath);
            apiClient = new ApiClient(Configuration);
        }

        public Configuration Configuration { get; private set; }

        /// <summary>
        /// GET shipping/documents/{shipping_id}: status and addresses of the shipping's documents
        /// </summary>
        public ApiResponse<DocumentsResult> ShippingDocumentsShippingIdGetWithHttpInfo(long? shippingId)
        {
            return apiClient.CallApi<DocumentsResult>(Method.GET, "shipping/documents/" + shippingId);
        }

        /// <summary>
        /// GET shipping/{order_id}: the shippings of an order
        /// </summary>
        public ApiResponse<ShippingResult> ShippingOrderIdGetWithHttpInfo(long? orderId)
        {
            return apiClient.CallApi<ShippingResult>(Method.GET, "shipping/" + orderId);
        }

        /// <summary>
        /// POST shipping/{order_id}: ships lines of the order from a store
        /// </summary>
        public ApiResponse<ShipResult> ShippingOrderIdPostWithHttpInfo(long? orderId, ShippingOrderIdBody body = null)
        {
            return apiClient.CallApi<ShipResult>(Method.POST, "shipping/" + orderId, body);
        }

        /// <summary>
        /// GET shipping/tracking/{shipping_id}
        /// </summary>
        public ApiResponse<TrackingResult> ShippingTrackingShippingIdGetWithHttpInfo(long? shippingId)
        {
            return apiClient.CallApi<TrackingResult>(Method.GET, "shipping/tracking/" + shippingId);
        }
    }
}
