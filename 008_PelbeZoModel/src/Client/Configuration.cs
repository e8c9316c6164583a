using System.Collections.Generic;

namespace PelbeZo.Client
{
    /// <summary>
    /// Settings shared by the API clients: base path, API keys sent as headers with every request,
    /// and the debug switches of the mail order: a log file for requests and answers, and
    /// ExecuteRequest false to take the answer from ResponseFile instead of sending the request.
    /// </summary>
    public class Configuration
    {
        public Configuration(string basePath)
        {
            BasePath = basePath;
            ApiKey = new Dictionary<string, string>();
            ExecuteRequest = true;
        }

        public string BasePath { get; private set; }

        internal IDictionary<string, string> ApiKey { get; private set; }

        /// <summary>
        /// Adds the key sent as the header of that name, e.g. AddApiKey("x-api-key", key).
        /// </summary>
        public void AddApiKey(string key, string value)
        {
            ApiKey[key] = value;
        }

        /// <summary>
        /// File each request and answer is appended to; null or empty writes no log.
        /// </summary>
        public string DebugLogFile { get; set; }

        public bool ExecuteRequest { get; set; }

        /// <summary>
        /// File whose text is taken as the (successful) answer while ExecuteRequest is false.
        /// </summary>
        public string ResponseFile { get; set; }
    }
}
