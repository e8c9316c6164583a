/*
 * Reports the status of one order line. It holds the order and line identifiers, a status id with
 * its text and date as strings, and a reason given both as a number and as a Reason object.
 */
namespace TorveRo
{
    public class responseGetStatusChannel
    {
        public long salesOrderNumber { get; set; }
        public int salesOrderLineNumber { get; set; }
        public int salesOrderHeadId { get; set; }
        public int salesOrderLineId { get; set; }
        public int statusId { get; set; }
        public string statusText { get; set; }
        public string statusDate { get; set; }
        /// <summary>
        /// Stays 0 when it is never set.
        /// </summary>
        public int reasonId { get; set; }
        public Reason reason { get; set; }
    }

}
