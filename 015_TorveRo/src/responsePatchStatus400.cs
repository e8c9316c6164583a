/*
 * Repeats the four counters of responsePatchStatus without inheriting from it. It adds three more
 * counts, each sitting beside one salesorderStatusId400 detail.
 */
namespace TorveRo
{
    public class responsePatchStatus400
    {
        public int toBook { get; set; }
        public int found { get; set; }
        public int updated { get; set; }
        public int statusToOld { get; set; }
        public int noRequiredReason { get; set; }
        /// <summary>
        /// A single detail object, not an array.
        /// </summary>
        public salesorderStatusId400 salesOrderNoRequiredReason { get; set; }
        public int notAllowedToSet { get; set; }
        public salesorderStatusId400 notAllowedToSetValues { get; set; }
        public int unknownStatus { get; set; }
        public salesorderStatusId400 unknownStatusValues { get; set; }
    }
}
