using PelbeZo.Client;
using PelbeZo.Model;
using RestSharp;

namespace PelbeZo.Api
{
    /// <summary>
    /// Cancel or return single order lines, and the reasons the marketplace takes for that
    /// </summary>
    public class LineUpdatesApi
    {
        private readonly ApiClient apiClient;

        public LineUpdatesApi(string basePath)
        {
            Configuration = new Configuration(basePath);
            apiClient = new ApiClient(Configuration);
        }

        public Configuration Configuration { get; private set; }

        /// <summary>
        /// POST line_cancel/{line_id}: cancels an open line
        /// </summary>
        public ApiResponse<object> LineCancelLineIdPostWithHttpInfo(long? lineId, CancelLineIdBody body = null)
        {
            return apiClient.CallApi<object>(Method.POST, "line_cancel/" + lineId, body);
        }

        /// <summary>
        /// GET line_cancel_reasons
        /// </summary>
        public ApiResponse<GetReasons> LineCancelReasonsGetWithHttpInfo()
        {
            return apiClient.CallApi<GetReasons>(Method.GET, "line_cancel_reasons");
        }

        /// <summary>
        /// POST line_return/{line_id}: reports a shipped line as returned
        /// </summary>
        public ApiResponse<object> LineReturnLineIdPostWithHttpInfo(long? lineId, ReturnLineIdBody body = null)
        {
            return apiClient.CallApi<object>(Method.POST, "line_return/" + lineId, body);
        }

        /// <summary>
        /// GET line_return_reasons
        /// </summary>
        public ApiResponse<GetReasons> LineReturnReasonsGetWithHttpInfo()
        {
            return apiClient.CallApi<GetReasons>(Method.GET, "line_return_reasons");
        }
    }
}
