using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// Answer of POST shipping/{order_id}
    /// </summary>
    [DataContract]
    public partial class ShipResult
    {
        [DataMember(Name = "data", EmitDefaultValue = false)]
        public ShipResultData Data { get; set; }
    }
}
