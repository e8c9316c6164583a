/*
 * Store read from StoreStoreIdGet or from a StoreListing page, taking its values from the JSON
 * members id and name.
 */
using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Store details
    /// </summary>
    [DataContract]
    public partial class Store
    {
        [DataMember(Name = "id", EmitDefaultValue = false)]
        public int? Id { get; set; }

        [DataMember(Name = "name", EmitDefaultValue = false)]
        public string Name { get; set; }
    }
}
