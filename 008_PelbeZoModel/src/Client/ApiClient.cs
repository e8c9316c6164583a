/*
 * Builds RestSharp requests and runs them all through Execute: NewRequest adds the Accept header
 * and the query values, CallApi adds a JSON body, and Execute adds the key headers and logs the
 * request. Execute then either reads the response file or sends the request. Missing answers come
 * back as status 0 and error statuses as their HTTP status, both inside an ApiResponse, with data
 * only for 2xx.
 */
using System;
using System.IO;
using Newtonsoft.Json;
using RestSharp;

namespace PelbeZo.Client
{
    /// <summary>
    /// Sends the API requests over RestSharp with the API keys of the Configuration as headers and
    /// returns every answer, error status included, as an ApiResponse; writes the debug log and
    /// answers from the response file while ExecuteRequest is off.
    /// </summary>
    public class ApiClient
    {
        private readonly Configuration configuration;
        private readonly RestClient restClient;

        public ApiClient(Configuration configuration)
        {
            this.configuration = configuration;
            // One trailing slash is ensured, so a base ending in api or api/ both put relative
            // paths like orders below it.
            restClient = new RestClient(configuration.BasePath.TrimEnd('/') + "/");
        }

        public RestRequest NewRequest(Method method, string path, params (string Name, object Value)[] queryParams)
        {
            var request = new RestRequest(path, method);
            request.AddHeader("Accept", "application/json");
            foreach (var param in queryParams)
                if (param.Value != null)
                    request.AddQueryParameter(param.Name, param.Value is bool ? param.Value.ToString().ToLowerInvariant() : param.Value.ToString());
            return request;
        }

        public ApiResponse<T> CallApi<T>(Method method, string path, object body = null, params (string Name, object Value)[] queryParams)
        {
            var request = NewRequest(method, path, queryParams);
            string json = null;
            if (body != null)
            {
                json = JsonConvert.SerializeObject(body);
                request.AddParameter("application/json", json, ParameterType.RequestBody);
            }
            return Execute<T>(request, json);
        }

        /// <param name="logText">What the log shows of the request's body</param>
        public ApiResponse<T> Execute<T>(RestRequest request, string logText)
        {
            // Key headers are added here rather than in NewRequest, so requests that callers build
            // with NewRequest and pass straight to Execute get them too.
            foreach (var key in configuration.ApiKey)
                request.AddHeader(key.Key, key.Value);
            Log(request.Method + " " + restClient.BuildUri(request) + (logText != null ? "\n" + logText : ""));
            if (!configuration.ExecuteRequest)
            {
                // Without an existing response file the result has status 0 and an error text, so
                // Success is false.
                if (string.IsNullOrEmpty(configuration.ResponseFile) || !File.Exists(configuration.ResponseFile))
                    return new ApiResponse<T>(0, null, default(T), "Response file " + configuration.ResponseFile + " not found");
                string text = File.ReadAllText(configuration.ResponseFile);
                Log("Answer from " + configuration.ResponseFile + "\n" + text);
                // The file's text counts as a 200 answer, whatever the request was.
                return new ApiResponse<T>(200, text, Deserialize<T>(text));
            }

            IRestResponse response = restClient.Execute(request);
            if (response.ResponseStatus != ResponseStatus.Completed)
            {
                Log("No answer: " + response.ErrorMessage);
                // The RestSharp status name stands in when there is no error message.
                return new ApiResponse<T>(0, response.Content, default(T), response.ErrorMessage ?? response.ResponseStatus.ToString());
            }
            int status = (int)response.StatusCode;
            Log("Answer " + status + "\n" + response.Content);
            // Only 2xx bodies are deserialized; other bodies stay in Content, where getFehlertext
            // reads them.
            return new ApiResponse<T>(status, response.Content, status >= 200 && status < 300 ? Deserialize<T>(response.Content) : default(T));
        }

        private static T Deserialize<T>(string content)
        {
            return string.IsNullOrEmpty(content) ? default(T) : JsonConvert.DeserializeObject<T>(content);
        }

        private void Log(string text)
        {
            // A null or empty file name writes nothing.
            if (!string.IsNullOrEmpty(configuration.DebugLogFile))
                File.AppendAllText(configuration.DebugLogFile, DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + " " + text + Environment.NewLine);
        }
    }
}
