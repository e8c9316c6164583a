/*
 * Every API class sends its calls through CallApi. It builds a RestSharp request from the verb,
 * the path, an optional body and query pairs, runs it synchronously, and returns a deserialized
 * value or a default value, or throws ApiException.
 */
using Newtonsoft.Json;
using RestSharp;

namespace IO.Swagger.Client
{
    /// <summary>
    /// Sends the API requests over RestSharp: JSON body, query parameters and default headers of
    /// the Configuration; an error answer or a failed call becomes an ApiException.
    /// </summary>
    public class ApiClient
    {
        private readonly Configuration configuration;
        private readonly RestClient restClient;

        public ApiClient(Configuration configuration)
        {
            this.configuration = configuration;
            // BasePath is read only here, so changing it in the Configuration later does not move
            // an existing client, while headers are read again on every call.
            restClient = new RestClient(configuration.BasePath);
        }

        public T CallApi<T>(string methodName, Method method, string path, object body = null, params (string Name, object Value)[] queryParams)
        {
            var request = new RestRequest(path, method);
            foreach (var header in configuration.DefaultHeader)
                request.AddHeader(header.Key, header.Value);
            // Null values are skipped, so an unset page or count never reaches the query, and
            // booleans are sent as "true"/"false" rather than .NET's "True"/"False".
            foreach (var param in queryParams)
                if (param.Value != null)
                    request.AddQueryParameter(param.Name, param.Value is bool ? param.Value.ToString().ToLowerInvariant() : param.Value.ToString());
            if (body != null)
                request.AddParameter("application/json", JsonConvert.SerializeObject(body), ParameterType.RequestBody);

            IRestResponse response = restClient.Execute(request);
            if (response.ResponseStatus != ResponseStatus.Completed)
                throw new ApiException("Error calling " + methodName + ": " + response.ErrorMessage);
            if ((int)response.StatusCode >= 400)
                throw new ApiException("Error calling " + methodName + ": " + (int)response.StatusCode + " " + response.Content);
            // An empty body yields default(T), which is null for the CallApi<object> calls of the
            // PATCH methods, so those calls return without any parsing.
            return string.IsNullOrEmpty(response.Content) ? default(T) : JsonConvert.DeserializeObject<T>(response.Content);
        }
    }
}
