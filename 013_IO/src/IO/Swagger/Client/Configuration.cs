using System.Collections.Generic;

namespace IO.Swagger.Client
{
    /// <summary>
    /// Settings shared by the API clients: base path and headers sent with every request.
    /// </summary>
    public class Configuration
    {
        public Configuration()
        {
            DefaultHeader = new Dictionary<string, string>();
        }

        public string BasePath { get; set; }

        public IDictionary<string, string> DefaultHeader { get; set; }

        public void AddDefaultHeader(string key, string value)
        {
            DefaultHeader[key] = value;
        }
    }
}
