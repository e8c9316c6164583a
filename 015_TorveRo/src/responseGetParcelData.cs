/*
 * Describes one parcel by three integer ids, with its lines held as an array of lineIdParcelObj.
 */
namespace TorveRo
{
    public class responseGetParcelData
    {
        public int parcelCounter { get; set; }
        public int parcelId { get; set; }
        public int salesChannelStoreId { get; set; }
        public lineIdParcelObj[] lines { get; set; }
    }
}
