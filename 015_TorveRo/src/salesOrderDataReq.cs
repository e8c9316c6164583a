/*
 * Wraps an array of salesOrderDataReqBody, so one object can hold several orders.
 */
namespace TorveRo
{
    public class salesOrderDataReq
    {
        public salesOrderDataReqBody[] salesOrderData { get; set; }
    }
}
