/*
 * Holds integer salesChannelStoreId and custStoreNumber values plus a salesChannelStoreName
 * string.
 */
namespace TorveRo
{
    public class channelStoresReqBody
    {
        public int salesChannelStoreId { get; set; }
        public int custStoreNumber { get; set; }
        public string salesChannelStoreName { get; set; }
    }
}
