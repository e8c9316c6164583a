namespace MiroRo.TBMarket {
    using System.Xml.Serialization;
    using MiroRo.TBMarket.Messages;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="", IsNullable=false)]
    public class ORDER_LIST {
        
        private typeOrder[] oRDERField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("ORDER")]
        public typeOrder[] ORDER {
            get {
                return this.oRDERField;
            }
            set {
                this.oRDERField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlRootAttribute("ORDER", Namespace="", IsNullable=false)]
    public class typeOrder {
        
        private typeOrderData oRDER_DATAField;
        
        private typeOrderRESERVATION[] rEPLACE_RESERVATIONSField;
        
        private typeCustomer sELL_TOField;
        
        private typeCustomer sHIP_TOField;
        
        private typeShipment sHIPMENTField;
        
        private typePayment pAYMENTField;
        
        private typeUSERDEFINEDVALUE[] uSERDEFINEDField;
        
        private typeReferencesREFERENCE[] rEFERENCESField;
        
        private typeHistoryEvent[] hISTORYField;
        
        private typeService[] sERVICESField;
        
        private typeItem[] iTEMSField;
        
        private typeChannelDataCHANNEL_DATA[] oRDER_CHANNEL_DATAField;
        
        /// <remarks/>
        public typeOrderData ORDER_DATA {
            get {
                return this.oRDER_DATAField;
            }
            set {
                this.oRDER_DATAField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("RESERVATION", IsNullable=false)]
        public typeOrderRESERVATION[] REPLACE_RESERVATIONS {
            get {
                return this.rEPLACE_RESERVATIONSField;
            }
            set {
                this.rEPLACE_RESERVATIONSField = value;
            }
        }
        
        /// <remarks/>
        public typeCustomer SELL_TO {
            get {
                return this.sELL_TOField;
            }
            set {
                this.sELL_TOField = value;
            }
        }
        
        /// <remarks/>
        public typeCustomer SHIP_TO {
            get {
                return this.sHIP_TOField;
            }
            set {
                this.sHIP_TOField = value;
            }
        }
        
        /// <remarks/>
        public typeShipment SHIPMENT {
            get {
                return this.sHIPMENTField;
            }
            set {
                this.sHIPMENTField = value;
            }
        }
        
        /// <remarks/>
        public typePayment PAYMENT {
            get {
                return this.pAYMENTField;
            }
            set {
                this.pAYMENTField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("VALUE", IsNullable=false)]
        public typeUSERDEFINEDVALUE[] USERDEFINED {
            get {
                return this.uSERDEFINEDField;
            }
            set {
                this.uSERDEFINEDField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("REFERENCE", IsNullable=false)]
        public typeReferencesREFERENCE[] REFERENCES {
            get {
                return this.rEFERENCESField;
            }
            set {
                this.rEFERENCESField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("EVENT", IsNullable=false)]
        public typeHistoryEvent[] HISTORY {
            get {
                return this.hISTORYField;
            }
            set {
                this.hISTORYField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("SERVICE", IsNullable=false)]
        public typeService[] SERVICES {
            get {
                return this.sERVICESField;
            }
            set {
                this.sERVICESField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("ITEM", IsNullable=false)]
        public typeItem[] ITEMS {
            get {
                return this.iTEMSField;
            }
            set {
                this.iTEMSField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("CHANNEL_DATA", IsNullable=false)]
        public typeChannelDataCHANNEL_DATA[] ORDER_CHANNEL_DATA {
            get {
                return this.oRDER_CHANNEL_DATAField;
            }
            set {
                this.oRDER_CHANNEL_DATAField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class typeOrderData {
        
        private System.DateTime oRDER_DATEField;
        
        private string tB_IDField;
        
        private string cHANNEL_SIGNField;
        
        private string cHANNEL_IDField;
        
        private string cHANNEL_NOField;
        
        private string bILL_NOField;
        
        private int aPPROVEDField;
        
        private string pAIDField;
        
        private typeOrderDataDOCUMENT_URL[] dOCUMENT_URLField;
        
        private string cUSTOMER_COMMENTField;
        
        private typeSigngroupsSIGNGROUP[] sIGNGROUPSField;
        
        private string iTEM_COUNTField;
        
        private typeNonNegativeDecimalWithCurrencyAttribute tOTAL_ITEM_AMOUNTField;
        
        private System.DateTime dATE_CREATEDField;
        
        private bool dATE_CREATEDFieldSpecified;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(DataType="date")]
        public System.DateTime ORDER_DATE {
            get {
                return this.oRDER_DATEField;
            }
            set {
                this.oRDER_DATEField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public string TB_ID {
            get {
                return this.tB_IDField;
            }
            set {
                this.tB_IDField = value;
            }
        }
        
        /// <remarks/>
        public string CHANNEL_SIGN {
            get {
                return this.cHANNEL_SIGNField;
            }
            set {
                this.cHANNEL_SIGNField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(DataType="normalizedString")]
        public string CHANNEL_ID {
            get {
                return this.cHANNEL_IDField;
            }
            set {
                this.cHANNEL_IDField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(DataType="normalizedString")]
        public string CHANNEL_NO {
            get {
                return this.cHANNEL_NOField;
            }
            set {
                this.cHANNEL_NOField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public string BILL_NO {
            get {
                return this.bILL_NOField;
            }
            set {
                this.bILL_NOField = value;
            }
        }
        
        /// <remarks/>
        public int APPROVED {
            get {
                return this.aPPROVEDField;
            }
            set {
                this.aPPROVEDField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public string PAID {
            get {
                return this.pAIDField;
            }
            set {
                this.pAIDField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("DOCUMENT_URL")]
        public typeOrderDataDOCUMENT_URL[] DOCUMENT_URL {
            get {
                return this.dOCUMENT_URLField;
            }
            set {
                this.dOCUMENT_URLField = value;
            }
        }
        
        /// <remarks/>
        public string CUSTOMER_COMMENT {
            get {
                return this.cUSTOMER_COMMENTField;
            }
            set {
                this.cUSTOMER_COMMENTField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("SIGNGROUP", IsNullable=false)]
        public typeSigngroupsSIGNGROUP[] SIGNGROUPS {
            get {
                return this.sIGNGROUPSField;
            }
            set {
                this.sIGNGROUPSField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(DataType="positiveInteger")]
        public string ITEM_COUNT {
            get {
                return this.iTEM_COUNTField;
            }
            set {
                this.iTEM_COUNTField = value;
            }
        }
        
        /// <remarks/>
        public typeNonNegativeDecimalWithCurrencyAttribute TOTAL_ITEM_AMOUNT {
            get {
                return this.tOTAL_ITEM_AMOUNTField;
            }
            set {
                this.tOTAL_ITEM_AMOUNTField = value;
            }
        }
        
        /// <remarks/>
        public System.DateTime DATE_CREATED {
            get {
                return this.dATE_CREATEDField;
            }
            set {
                this.dATE_CREATEDField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool DATE_CREATEDSpecified {
            get {
                return this.dATE_CREATEDFieldSpecified;
            }
            set {
                this.dATE_CREATEDFieldSpecified = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class typeOrderDataDOCUMENT_URL {
        
        private string typeField;
        
        private string orignameField;
        
        private bool servletField;
        
        private bool servletFieldSpecified;
        
        private string valueField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(DataType="normalizedString")]
        public string type {
            get {
                return this.typeField;
            }
            set {
                this.typeField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(DataType="normalizedString")]
        public string origname {
            get {
                return this.orignameField;
            }
            set {
                this.orignameField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public bool servlet {
            get {
                return this.servletField;
            }
            set {
                this.servletField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool servletSpecified {
            get {
                return this.servletFieldSpecified;
            }
            set {
                this.servletFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlTextAttribute(DataType="normalizedString")]
        public string Value {
            get {
                return this.valueField;
            }
            set {
                this.valueField = value;
            }
        }
    }
}
