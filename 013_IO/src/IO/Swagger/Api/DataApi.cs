/*
 * Wraps four master-data endpoints. Each method builds its path or query values and hands them to
 * one private ApiClient, which sends the request and either turns the JSON answer into the return
 * type or throws ApiException.
 */
using IO.Swagger.Client;
using IO.Swagger.Model;
using RestSharp;

namespace IO.Swagger.Api
{
    /// <summary>
    /// Master data operations of the API (see IDataApi)
    /// </summary>
    public class DataApi
    {
        private readonly ApiClient apiClient;

        public DataApi(Configuration configuration)
        {
            apiClient = new ApiClient(configuration);
        }

        /// <summary>
        /// The body goes out as JSON by PATCH, and the answer is read as object and then dropped,
        /// so an ApiException is the only sign of failure.
        /// </summary>
        public void OrdersLineLineIdStorePatch(int? lineId, UpdateShippingStoreByLineId body = null)
        {
            apiClient.CallApi<object>("OrdersLineLineIdStorePatch", Method.PATCH, "/orders/line/" + lineId + "/store", body);
        }

        public ParcelOptions ParcelsGet(int? page = null, int? count = null)
        {
            return apiClient.CallApi<ParcelOptions>("ParcelsGet", Method.GET, "/parcels", null, ("page", page), ("count", count));
        }

        public Store StoreStoreIdGet(int? storeId)
        {
            return apiClient.CallApi<Store>("StoreStoreIdGet", Method.GET, "/store/" + storeId);
        }

        public StoreListing StoresGet(int? page = null, int? count = null)
        {
            return apiClient.CallApi<StoreListing>("StoresGet", Method.GET, "/stores", null, ("page", page), ("count", count));
        }
    }
}
