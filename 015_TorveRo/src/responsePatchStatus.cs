/*
 * Holds four integer counters, each of which reads 0 unless it is set.
 */
namespace TorveRo
{
    public class responsePatchStatus
    {
        public int toBook { get; set; }
        public int found { get; set; }
        public int updated { get; set; }
        public int statusToOld { get; set; }

    }
}
