using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Line of an order: article, quantity, the store it ships from and its status
    /// </summary>
    [DataContract]
    public partial class OrderLines
    {
        [DataMember(Name = "id", EmitDefaultValue = false)]
        public int? Id { get; set; }

        [DataMember(Name = "article", EmitDefaultValue = false)]
        public string Article { get; set; }

        [DataMember(Name = "quantity", EmitDefaultValue = false)]
        public int? Quantity { get; set; }

        [DataMember(Name = "storeId", EmitDefaultValue = false)]
        public int? StoreId { get; set; }

        [DataMember(Name = "status", EmitDefaultValue = false)]
        public string Status { get; set; }
    }
}
