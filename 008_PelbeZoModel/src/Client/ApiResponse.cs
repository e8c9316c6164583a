using System.Collections.Generic;
using System.Linq;
using System.Net;
using Newtonsoft.Json.Linq;

namespace PelbeZo.Client
{
    /// <summary>
    /// API response: the data of a successful answer, the answer's text, and an error text when it
    /// failed (error status, or no answer at all).
    /// </summary>
    /// <typeparam name="T">Type of the data</typeparam>
    public class ApiResponse<T>
    {
        private readonly int statusCode;
        private readonly string errorMessage;

        /// <param name="statusCode">HTTP status of the answer</param>
        /// <param name="content">Text of the answer</param>
        /// <param name="data">Data of a successful answer</param>
        /// <param name="errorMessage">Why no answer came; null when one came</param>
        public ApiResponse(int statusCode, string content, T data, string errorMessage = null)
        {
            this.statusCode = statusCode;
            this.errorMessage = errorMessage;
            Content = content;
            Data = data;
        }

        public T Data { get; private set; }

        public string Content { get; private set; }

        /// <summary>
        /// True when an answer came with a 2xx status.
        /// </summary>
        public bool Success
        {
            get { return errorMessage == null && statusCode >= 200 && statusCode < 300; }
        }

        /// <summary>
        /// The error as lines: "HTTP 404 NotFound" (or why no answer came), then the message and
        /// each field error of the answer's JSON, or its text when it is no JSON. Empty on success.
        /// </summary>
        /// <param name="bEinruecken">true: each line starts with " - "</param>
        public string getFehlertext(bool bEinruecken = false)
        {
            if (Success)
                return "";
            var lines = new List<string>();
            if (errorMessage != null)
                lines.Add(errorMessage);
            else
                lines.Add("HTTP " + statusCode + " " + (HttpStatusCode)statusCode);
            if (!string.IsNullOrWhiteSpace(Content))
            {
                JObject error = null;
                try { error = JObject.Parse(Content); } catch (Newtonsoft.Json.JsonReaderException) { }
                if (error == null)
                    lines.Add(Content.Trim());
                else
                {
                    if (error["message"] != null)
                        lines.Add((string)error["message"]);
                    if (error["errors"] != null)
                        lines.AddRange(error["errors"].SelectTokens("$..*").Where(t => t.Type == JTokenType.String).Select(t => (string)t));
                }
            }
            return string.Join("\n", lines.Select(l => bEinruecken ? " - " + l : l));
        }
    }
}
