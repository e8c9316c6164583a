/*
 * Describes one order line by its integer ids and numbers, with its current status nested in a
 * statusObj.
 */
namespace TorveRo
{
    public class responseGetSalesOrderIdsLines
    {
    public int salesOrderLineId { get; set; }
    public statusObj status { get; set; }
    public int salesOrderLineNumber { get; set; }
    public int salesOrderItemNumber { get; set; }
    public int salesChannelStoreId { get; set; }
    }

}
