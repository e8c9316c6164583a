using System;
using System.Collections.Generic;
using RestSharp;
using IO.Swagger.Client;
using IO.Swagger.Model;

namespace IO.Swagger.Api
{
    /// <summary>
    /// Order submission and status operations of the API
    /// </summary>
    public interface IOrdersApi : IApiAccessor
    {
        /// <summary>
        /// Update status of an order
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to update</param>
        /// <param name="body">New status (optional)</param>
        void OrdersOrderIdStatusPatch (int? orderId, UpdateStatusOfOrder body = null);

        /// <summary>
        /// Update status of an order
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to update</param>
        /// <param name="body">New status (optional)</param>
        /// <returns>ApiResponse of Object(void)</returns>
        ApiResponse<Object> OrdersOrderIdStatusPatchWithHttpInfo (int? orderId, UpdateStatusOfOrder body = null);
        /// <summary>
        /// Send orders
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="body">List of Orders</param>
        void OrdersPost (SendOrders body = null);

        /// <summary>
        /// Send orders
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="body">List of Orders</param>
        /// <returns>ApiResponse of Object(void)</returns>
        ApiResponse<Object> OrdersPostWithHttpInfo (SendOrders body = null);
        /// <summary>
        /// Update status of an order asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to update</param>
        /// <param name="body">New status (optional)</param>
        /// <returns>Task of void</returns>
        System.Threading.Tasks.Task OrdersOrderIdStatusPatchAsync (int? orderId, UpdateStatusOfOrder body = null);

        /// <summary>
        /// Update status of an order asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="orderId">Id of Order to update</param>
        /// <param name="body">New status (optional)</param>
        /// <returns>Task of ApiResponse</returns>
        System.Threading.Tasks.Task<ApiResponse<Object>> OrdersOrderIdStatusPatchAsyncWithHttpInfo (int? orderId, UpdateStatusOfOrder body = null);
        /// <summary>
        /// Send orders asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="body">List of Orders</param>
        /// <returns>Task of void</returns>
        System.Threading.Tasks.Task OrdersPostAsync (SendOrders body = null);

        /// <summary>
        /// Send orders asynchronously
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="body">List of Orders</param>
        /// <returns>Task of ApiResponse</returns>
        System.Threading.Tasks.Task<ApiResponse<Object>> OrdersPostAsyncWithHttpInfo (SendOrders body = null);
    }
}
