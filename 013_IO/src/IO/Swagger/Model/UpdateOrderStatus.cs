using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Export flag and ERP order id of an order
    /// </summary>
    [DataContract]
    public partial class UpdateOrderStatus
    {
        [DataMember(Name = "exported", EmitDefaultValue = false)]
        public bool? Exported { get; set; }

        [DataMember(Name = "erpOrderId", EmitDefaultValue = false)]
        public string ErpOrderId { get; set; }
    }
}
