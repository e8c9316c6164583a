using System.Collections.Generic;
using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// An item of an order with its lines
    /// </summary>
    [DataContract]
    public partial class OrderStatusDataItems
    {
        [DataMember(Name = "lines", EmitDefaultValue = false)]
        public List<OrderStatusDataLines> Lines { get; set; }
    }
}
