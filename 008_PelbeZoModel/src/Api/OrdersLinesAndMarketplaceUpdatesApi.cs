using PelbeZo.Client;
using PelbeZo.Model;
using RestSharp;

namespace PelbeZo.Api
{
    /// <summary>
    /// Orders, returned lines and the bookings that mark them as taken into the ERP
    /// </summary>
    public class OrdersLinesAndMarketplaceUpdatesApi
    {
        private readonly ApiClient apiClient;

        public OrdersLinesAndMarketplaceUpdatesApi(string basePath)
        {
            Configuration = new Configuration(basePath);
            apiClient = new ApiClient(Configuration);
        }

        public Configuration Configuration { get; private set; }

        /// <summary>
        /// PATCH booking_id/{booking_id}: marks a booking as synchronized into the ERP (or not)
        /// </summary>
        public ApiResponse<object> BookingIdPatchWithHttpInfo(long? bookingId, BookingIdBody body = null)
        {
            return apiClient.CallApi<object>(Method.PATCH, "booking_id/" + bookingId, body);
        }

        /// <summary>
        /// GET lines_returned, one page
        /// </summary>
        /// <param name="exported">only lines whose return booking is (not) exported (optional)</param>
        /// <param name="page">page, from 1 (optional)</param>
        public ApiResponse<ReturnsResult> LinesReturnedGetWithHttpInfo(bool? exported = null, int? page = null)
        {
            return apiClient.CallApi<ReturnsResult>(Method.GET, "lines_returned", null, ("exported", exported), ("page", page));
        }

        /// <summary>
        /// GET orders, one page
        /// </summary>
        /// <param name="exported">only orders whose booking is (not) exported (optional)</param>
        /// <param name="cancelled">only (not) cancelled orders (optional)</param>
        /// <param name="status">only orders of this status, e.g. "processed" (optional)</param>
        /// <param name="page">page, from 1 (optional)</param>
        public ApiResponse<OrdersResult> OrdersGetWithHttpInfo(bool? exported = null, bool? cancelled = null, string status = null, int? page = null)
        {
            return apiClient.CallApi<OrdersResult>(Method.GET, "orders", null, ("exported", exported), ("cancelled", cancelled), ("status", status), ("page", page));
        }

        /// <summary>
        /// GET orders/{order_id}: the order with its items and lines
        /// </summary>
        public ApiResponse<OrderStatus> OrdersOrderIdGetWithHttpInfo(long? orderId)
        {
            return apiClient.CallApi<OrderStatus>(Method.GET, "orders/" + orderId);
        }
    }
}
