/*
 * Wraps an array of catalogFilterResponse entries in one catalog property, null until assigned.
 */
namespace TorveRo
{
    public class catalogFilterResponseList
    {
        public catalogFilterResponse[] catalog { get; set; }
    }
}
