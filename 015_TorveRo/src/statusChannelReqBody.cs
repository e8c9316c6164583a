/*
 * Carries a status id and a reasonId for one order line number, plus a Returndata object.
 */
namespace TorveRo
{
    public class statusChannelReqBody
    {
        public int salesOrderLineNumber { get; set; }
        public int statusId { get; set; }
        public int reasonId { get; set; }
        public Returndata returnData { get; set; }
    }

}
