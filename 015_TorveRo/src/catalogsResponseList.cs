/*
 * Wraps an array of catalogsResponse entries in one catalog property, null until assigned.
 */
namespace TorveRo
{
    public class catalogsResponseList
    {
        public catalogsResponse[] catalog { get; set; }
    }
}
