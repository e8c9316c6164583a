using PelbeZo.Client;
using PelbeZo.Model;
using RestSharp;

namespace PelbeZo.Api
{
    /// <summary>
    /// Marketplaces enabled for the access of the API key
    /// </summary>
    public class MarketplacesApi
    {
        private readonly ApiClient apiClient;

        public MarketplacesApi(string basePath)
        {
            Configuration = new Configuration(basePath);
            apiClient = new ApiClient(Configuration);
        }

        public Configuration Configuration { get; private set; }

        /// <summary>
        /// GET marketplaces
        /// </summary>
        public ApiResponse<MarketplacesResult> MarketplacesGetWithHttpInfo()
        {
            return apiClient.CallApi<MarketplacesResult>(Method.GET, "marketplaces");
        }
    }
}
