/*
 * Holds one sales order's ids, its date as unparsed text, and its array of line entries.
 */
namespace TorveRo
{
    public class responseGetSalesOrderIds
    {
    public int consumerId { get; set; }
    public int salesOrderHeadId { get; set; }
    /// <summary>
    /// A long, so numbers beyond the int range still fit.
    /// </summary>
    public long salesOrderNumber { get; set; }
    public string salesOrderDate { get; set; }
    public responseGetSalesOrderIdsLines[] lines { get; set; }
    }

}
