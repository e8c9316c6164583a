/*
 * Holds one id and value pair, both as strings, and nothing else.
 */
namespace TorveRo
{
    public class shoetipObject
    {
        public string id { get; set; }
        public string value { get; set; }
    }
}
