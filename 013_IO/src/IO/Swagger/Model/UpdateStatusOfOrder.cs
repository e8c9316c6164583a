/*
 * Body of OrdersOrderIdStatusPatch. Its only allowed status is sent as the text "exported", and a
 * null status is left out, which makes the JSON the empty object {}.
 */
using System.Runtime.Serialization;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

namespace IO.Swagger.Model
{
    /// <summary>
    /// New status of an order
    /// </summary>
    [DataContract]
    public partial class UpdateStatusOfOrder
    {
        [JsonConverter(typeof(StringEnumConverter))]
        public enum StatusEnum
        {
            [EnumMember(Value = "exported")]
            Exported = 1
        }

        public UpdateStatusOfOrder(StatusEnum? status = null)
        {
            Status = status;
        }

        [DataMember(Name = "status", EmitDefaultValue = false)]
        public StatusEnum? Status { get; set; }
    }
}
