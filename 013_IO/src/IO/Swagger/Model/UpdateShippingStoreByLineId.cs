/*
 * PATCH body that names the store a line ships from. Built with no argument, StoreId stays null
 * and is left out of the JSON.
 */
using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Store to ship a line from
    /// </summary>
    [DataContract]
    public partial class UpdateShippingStoreByLineId
    {
        public UpdateShippingStoreByLineId(int? storeId = null)
        {
            StoreId = storeId;
        }

        [DataMember(Name = "storeId", EmitDefaultValue = false)]
        public int? StoreId { get; set; }
    }
}
