using System;
using IO.Swagger.Client;
using IO.Swagger.Model;

namespace IO.Swagger.Api
{
    /// <summary>
    /// Represents a collection of functions to interact with the API endpoints
    /// </summary>
    public interface IDataApi : IApiAccessor
    {
        #region Synchronous Operations
        /// <summary>
        /// Assign line to store for shipping
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="lineId"></param>
        /// <param name="body">Provide line and stpre IDs. (optional)</param>
        /// <returns></returns>
        void OrdersLineLineIdStorePatch (int? lineId, UpdateShippingStoreByLineId body = null);

        /// <summary>
        /// Assign line to store for shipping
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="lineId"></param>
        /// <param name="body">Provide line and stpre IDs. (optional)</param>
        /// <returns>ApiResponse of Object(void)</returns>
        ApiResponse<Object> OrdersLineLineIdStorePatchWithHttpInfo (int? lineId, UpdateShippingStoreByLineId body = null);
        /// <summary>
        /// Get ParcelOptions
        /// </summary>
        /// <remarks>
        /// Returns all information about parcels an store will support.
        /// </remarks>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="page">The requested page (number). (optional)</param>
        /// <param name="count">Number of entries to be returned. (optional)</param>
        /// <returns>ParcelOptions</returns>
        ParcelOptions ParcelsGet (int? page = null, int? count = null);

        /// <summary>
        /// Get ParcelOptions
        /// </summary>
        /// <remarks>
        /// Returns all information about parcels an store will support.
        /// </remarks>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="page">The requested page (number). (optional)</param>
        /// <param name="count">Number of entries to be returned. (optional)</param>
        /// <returns>ApiResponse of ParcelOptions</returns>
        ApiResponse<ParcelOptions> ParcelsGetWithHttpInfo (int? page = null, int? count = null);
        /// <summary>
        /// Store details
        /// </summary>
        /// <remarks>
        /// Returns details about a specific store.
        /// </remarks>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="storeId">Filter stores by internal store number</param>
        /// <returns>Store</returns>
        Store StoreStoreIdGet (int? storeId);

        /// <summary>
        /// Store details
        /// </summary>
        /// <remarks>
        /// Returns details about a specific store.
        /// </remarks>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="storeId">Filter stores by internal store number</param>
        /// <returns>ApiResponse of Store</returns>
        ApiResponse<Store> StoreStoreIdGetWithHttpInfo (int? storeId);
        /// <summary>
        /// Get store list
        /// </summary>
        /// <remarks>
        /// Returns all recognized stores.
        /// </remarks>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="page">Requested page number (optional)</param>
        /// <param name="count">Number of records to return. Minimum 5, Maximum 50. Default 20. (optional)</param>
        /// <returns>StoreListing</returns>
        StoreListing StoresGet (int? page = null, int? count = null);

        /// <summary>
        /// Get store list
        /// </summary>
        /// <remarks>
        /// Returns all recognized stores.
        /// </remarks>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="page">Requested page number (optional)</param>
        /// <param name="count">Number of records to return. Minimum 5, Maximum 50. Default 20. (optional)</param>
        /// <returns>ApiResponse of StoreListing</returns>
        ApiResponse<StoreListing> StoresGetWithHttpInfo (int? page = null, int? count = null);
        #endregion
        #region Asynchronous Operations
        /// <summary>
        /// Assign line to store for shipping
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="lineId"></param>
        /// <param name="body">Provide line and stpre IDs. (optional)</param>
        /// <returns>Task of void</returns>
        System.Threading.Tasks.Task OrdersLineLineIdStorePatchAsync (int? lineId, UpdateShippingStoreByLineId body = null);

        /// <summary>
        /// Assign line to store for shipping
        /// </summary>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="lineId"></param>
        /// <param name="body">Provide line and stpre IDs. (optional)</param>
        /// <returns>Task of ApiResponse</returns>
        System.Threading.Tasks.Task<ApiResponse<Object>> OrdersLineLineIdStorePatchAsyncWithHttpInfo (int? lineId, UpdateShippingStoreByLineId body = null);
        /// <summary>
        /// Get ParcelOptions
        /// </summary>
        /// <remarks>
        /// Returns all information about parcels an store will support.
        /// </remarks>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="page">The requested page (number). (optional)</param>
        /// <param name="count">Number of entries to be returned. (optional)</param>
        /// <returns>Task of ParcelOptions</returns>
        System.Threading.Tasks.Task<ParcelOptions> ParcelsGetAsync (int? page = null, int? count = null);

        /// <summary>
        /// Get ParcelOptions
        /// </summary>
        /// <remarks>
        /// Returns all information about parcels an store will support.
        /// </remarks>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="page">The requested page (number). (optional)</param>
        /// <param name="count">Number of entries to be returned. (optional)</param>
        /// <returns>Task of ApiResponse (ParcelOptions)</returns>
        System.Threading.Tasks.Task<ApiResponse<ParcelOptions>> ParcelsGetAsyncWithHttpInfo (int? page = null, int? count = null);
        /// <summary>
        /// Store details
        /// </summary>
        /// <remarks>
        /// Returns details about a specific store.
        /// </remarks>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="storeId">Filter stores by internal store number</param>
        /// <returns>Task of Store</returns>
        System.Threading.Tasks.Task<Store> StoreStoreIdGetAsync (int? storeId);

        /// <summary>
        /// Store details
        /// </summary>
        /// <remarks>
        /// Returns details about a specific store.
        /// </remarks>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="storeId">Filter stores by internal store number</param>
        /// <returns>Task of ApiResponse (Store)</returns>
        System.Threading.Tasks.Task<ApiResponse<Store>> StoreStoreIdGetAsyncWithHttpInfo (int? storeId);
        /// <summary>
        /// Get store list
        /// </summary>
        /// <remarks>
        /// Returns all recognized stores.
        /// </remarks>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="page">Requested page number (optional)</param>
        /// <param name="count">Number of records to return. Minimum 5, Maximum 50. Default 20. (optional)</param>
        /// <returns>Task of StoreListing</returns>
        System.Threading.Tasks.Task<StoreListing> StoresGetAsync (int? page = null, int? count = null);

        /// <summary>
        /// Get store list
        /// </summary>
        /// <remarks>
        /// Returns all recognized stores.
        /// </remarks>
        /// <exception cref="IO.Swagger.Client.ApiException">Thrown when fails to make API call</exception>
        /// <param name="page">Requested page number (optional)</param>
        /// <param name="count">Number of records to return. Minimum 5, Maximum 50. Default 20. (optional)</param>
        /// <returns>Task of ApiResponse (StoreListing)</returns>
        System.Threading.Tasks.Task<ApiResponse<StoreListing>> StoresGetAsyncWithHttpInfo (int? page = null, int? count = null);
        #endregion
    }

}
