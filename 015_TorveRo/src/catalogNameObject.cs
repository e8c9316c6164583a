/*
 * Pairs a string id with a string value, both null until set.
 */
namespace TorveRo
{
    public class catalogNameObject
    {
        public string id { get; set; }
        public string value { get; set; }
    }
}
