/*
 * Identifies one order line by its head, line and order numbers, and carries two status ids,
 * actualStatusId and statusId, side by side.
 */
namespace TorveRo
{
    public class salesorderStatusId400
    {
        public int salesOrderHeadId { get; set; }
        public int salesOrderLineId { get; set; }
        public long salesOrderNumber { get; set; }
        public int salesOrderLineNumber { get; set; }
        public int actualStatusId { get; set; }
        public int statusId { get; set; }

    }
}
