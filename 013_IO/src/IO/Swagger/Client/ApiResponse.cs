namespace IO.Swagger.Client
{
    /// <summary>
    /// API response (named by the I*Api interfaces; the clients return the data itself)
    /// </summary>
    /// <typeparam name="T">Type of the data</typeparam>
    public class ApiResponse<T>
    {
    }
}
