using IO.Swagger.Client;
using IO.Swagger.Model;
using RestSharp;

namespace IO.Swagger.Api
{
    /// <summary>
    /// Order operations of the API (the one in use; see IOrdersApi)
    /// </summary>
    public class OrdersApi
    {
        private readonly ApiClient apiClient;

        public OrdersApi(Configuration configuration)
        {
            apiClient = new ApiClient(configuration);
        }

        public void OrdersOrderIdStatusPatch(int? orderId, UpdateStatusOfOrder body = null)
        {
            apiClient.CallApi<object>("OrdersOrderIdStatusPatch", Method.PATCH, "/orders/" + orderId + "/status", body);
        }
    }
}
