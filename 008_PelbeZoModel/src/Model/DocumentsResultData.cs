using System.Runtime.Serialization;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

namespace PelbeZo.Model
{
    /// <summary>
    /// Documents of a shipping: once Completed, the addresses of all documents in one PDF and of
    /// the shipping label (none for a shipping without the marketplace's label)
    /// </summary>
    [DataContract]
    public partial class DocumentsResultData
    {
        [JsonConverter(typeof(StringEnumConverter))]
        public enum StatusEnum
        {
            [EnumMember(Value = "completed")]
            Completed = 1,
            [EnumMember(Value = "invoice_unavailable")]
            INVOICE_UNAVAILABLE = 2,
            [EnumMember(Value = "label_unavailable")]
            LABEL_UNAVAILABLE = 3
        }

        [DataMember(Name = "status", EmitDefaultValue = false)]
        public StatusEnum? Status { get; set; }

        [DataMember(Name = "all_combined", EmitDefaultValue = false)]
        public string AllCombined { get; set; }

        [DataMember(Name = "shipping_label", EmitDefaultValue = false)]
        public string ShippingLabel { get; set; }
    }
}
