/*
 * Describes one sales order. It holds its number, its date, time, currency, type, comments and
 * marketplace fields as strings, an array of lines and an array of consumer addresses.
 */
using System;

namespace TorveRo
{
    public class salesOrderDataReqBody
    {
        /// <summary>
        /// Int64 holds order numbers beyond the int range.
        /// </summary>
        public Int64 salesOrderNumber { get; set; }
        public string salesOrderDate { get; set; }
        public string salesOrderTime { get; set; }
        public string currency { get; set; }
        public string salesOrderType { get; set; }
        public string commentText { get; set; }
        public string channelMarketplace { get; set; }
        public string marketplaceSalesOrderNumber { get; set; }
        public string others { get; set; }
        public salesOrderLineReqBody[] lines { get; set; }
        public addressObj[] consumerAddresses { get; set; }

    }
}
