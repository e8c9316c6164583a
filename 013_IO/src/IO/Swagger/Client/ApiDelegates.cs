using RestSharp;

namespace IO.Swagger.Client
{
    /// <summary>
    /// Creates the exception to report for a response
    /// returned by the server.
    /// </summary>
    /// <param name="methodName">The calling method's name.</param>
    /// <param name="response">The response returned from server.</param>
    /// <returns>Exception or null if none.</returns>
    public delegate System.Exception ExceptionFactory(string methodName, IRestResponse response);

    /// <summary>
    /// Configuration aspects shared by API clients.
    /// </summary>
    public interface IApiAccessor
    {
        /// <summary>
        /// Gets or sets the configuration object
        /// </summary>
        /// <value>An instance of the Configuration</value>
        Configuration Configuration {get; set;}

        /// <summary>
        /// Gets the base path.
        /// </summary>
        /// <returns>Base path.</returns>
        string GetBasePath();
        
        /// <summary>
        /// Gets or sets the factory that generates 
        /// exceptions returned by the API client.
        /// </summary>
        /// <value>A factory method which can be used to create
        /// exceptions which are returned by the API client.</value>
        ExceptionFactory ExceptionFactory { get; set; }
    }
}
