using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// A line to ship, with the ERP's id for it (order number and position)
    /// </summary>
    [DataContract]
    public partial class ShippingorderIdLines
    {
        public ShippingorderIdLines(long? lineId = null, string erpLineId = null)
        {
            LineId = lineId;
            ErpLineId = erpLineId;
        }

        [DataMember(Name = "line_id", EmitDefaultValue = false)]
        public long? LineId { get; set; }

        [DataMember(Name = "erp_line_id", EmitDefaultValue = false)]
        public string ErpLineId { get; set; }
    }
}
