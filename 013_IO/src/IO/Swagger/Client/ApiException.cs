using System;

namespace IO.Swagger.Client
{
    /// <summary>
    /// Thrown when an API call fails or the server answers with an error.
    /// </summary>
    public class ApiException : Exception
    {
        public ApiException(string message) : base(message)
        {
        }
    }
}
