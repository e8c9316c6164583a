/*
 * Error code and detail text; DHLRetoure sets code -1 on exceptions.
 */
namespace NorveTor
{
    public class Error
    {
        public int code { get; set; }
        public string detail { get; set; }
    }
}
