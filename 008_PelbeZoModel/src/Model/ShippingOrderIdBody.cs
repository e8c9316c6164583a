using System.Collections.Generic;
using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// Body of POST shipping/{order_id}: the ERP's store the lines leave from, the shipping whose
    /// label this one joins (multi-piece shipment), the lines, and the ERP's own tracking
    /// </summary>
    [DataContract]
    public partial class ShippingOrderIdBody
    {
        public ShippingOrderIdBody(string erpStoreId = null, string labelAdditionId = null, List<ShippingorderIdLines> lines = null, ShippingorderIdTracking tracking = null)
        {
            ErpStoreId = erpStoreId;
            LabelAdditionId = labelAdditionId;
            Lines = lines;
            Tracking = tracking;
        }

        [DataMember(Name = "erp_store_id", EmitDefaultValue = false)]
        public string ErpStoreId { get; set; }

        [DataMember(Name = "label_addition_id", EmitDefaultValue = false)]
        public string LabelAdditionId { get; set; }

        [DataMember(Name = "lines", EmitDefaultValue = false)]
        public List<ShippingorderIdLines> Lines { get; set; }

        [DataMember(Name = "tracking", EmitDefaultValue = false)]
        public ShippingorderIdTracking Tracking { get; set; }
    }
}
