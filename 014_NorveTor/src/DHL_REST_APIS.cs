/*
 * Exposes one static key string through a read-only instance property.
 */
using RestSharp.Authenticators;

namespace NorveTor
{
    class DHL_REST_APIS
    {
        private static string s_strAPIKEY = "YOUR_DHL_API_KEY";

        public string APIKEY
        {
            get
            {
                return (s_strAPIKEY);
            }
        }
    }
}
