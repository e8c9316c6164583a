/*
 * Order as deserialized from the orders endpoints. Its status reuses OrderStatus.StatusEnum, so a
 * JSON value such as "shipped" maps to Shipped, and members missing from the JSON stay null.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Order with its lines, as the API sends it
    /// </summary>
    [DataContract]
    public partial class Order
    {
        [DataMember(Name = "id", EmitDefaultValue = false)]
        public int? Id { get; set; }

        [DataMember(Name = "status", EmitDefaultValue = false)]
        public OrderStatus.StatusEnum? Status { get; set; }

        [DataMember(Name = "exported", EmitDefaultValue = false)]
        public bool? Exported { get; set; }

        [DataMember(Name = "lines", EmitDefaultValue = false)]
        public List<OrderLines> Lines { get; set; }
    }
}
