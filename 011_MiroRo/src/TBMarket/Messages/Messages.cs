namespace MiroRo.TBMarket.Messages {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlRootAttribute("MESSAGE", Namespace="", IsNullable=false)]
    public class typeMessage {
        
        private string mESSAGE_IDField;
        
        private enumMessageType mESSAGE_TYPEField;
        
        private string tB_ORDER_IDField;
        
        private string tB_ORDER_ITEM_IDField;
        
        private string sKUField;
        
        private string cHANNEL_SIGNField;
        
        private string cHANNEL_ORDER_IDField;
        
        private string cHANNEL_ORDER_ITEM_IDField;
        
        private string cHANNEL_SKUField;
        
        private string qUANTITYField;
        
        private string cARRIER_PARCEL_TYPEField;
        
        private string iDCODEField;
        
        private string iDCODE_RETURN_PROPOSALField;
        
        private typeNonNegativeDecimalWithCurrencyAttribute dEDUCTIONField;
        
        private string cOMMENTField;
        
        private string rETURN_CAUSEField;
        
        private string rETURN_STATEField;
        
        private typeService sERVICEField;
        
        private System.DateTime eST_SHIP_DATEField;
        
        private bool eST_SHIP_DATEFieldSpecified;
        
        private bool pROCESSEDField;
        
        private bool pROCESSEDFieldSpecified;
        
        private bool eXPORTEDField;
        
        private bool eXPORTEDFieldSpecified;
        
        private System.DateTime dATE_CREATEDField;
        
        private bool dATE_CREATEDFieldSpecified;
        
        private string dELIVERY_INFORMATIONField;
        
        private System.Xml.XmlAttribute[] anyAttrField;

        [System.Xml.Serialization.XmlElementAttribute(DataType="positiveInteger")]
        public string MESSAGE_ID {
            get {
                return this.mESSAGE_IDField;
            }
            set {
                this.mESSAGE_IDField = value;
            }
        }
        
        public enumMessageType MESSAGE_TYPE {
            get {
                return this.mESSAGE_TYPEField;
            }
            set {
                this.mESSAGE_TYPEField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(DataType="positiveInteger")]
        public string TB_ORDER_ID {
            get {
                return this.tB_ORDER_IDField;
            }
            set {
                this.tB_ORDER_IDField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(DataType="positiveInteger")]
        public string TB_ORDER_ITEM_ID {
            get {
                return this.tB_ORDER_ITEM_IDField;
            }
            set {
                this.tB_ORDER_ITEM_IDField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(DataType="normalizedString")]
        public string SKU {
            get {
                return this.sKUField;
            }
            set {
                this.sKUField = value;
            }
        }
        
        public string CHANNEL_SIGN {
            get {
                return this.cHANNEL_SIGNField;
            }
            set {
                this.cHANNEL_SIGNField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(DataType="normalizedString")]
        public string CHANNEL_ORDER_ID {
            get {
                return this.cHANNEL_ORDER_IDField;
            }
            set {
                this.cHANNEL_ORDER_IDField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(DataType="normalizedString")]
        public string CHANNEL_ORDER_ITEM_ID {
            get {
                return this.cHANNEL_ORDER_ITEM_IDField;
            }
            set {
                this.cHANNEL_ORDER_ITEM_IDField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(DataType="normalizedString")]
        public string CHANNEL_SKU {
            get {
                return this.cHANNEL_SKUField;
            }
            set {
                this.cHANNEL_SKUField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(DataType="nonNegativeInteger")]
        public string QUANTITY {
            get {
                return this.qUANTITYField;
            }
            set {
                this.qUANTITYField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(DataType="normalizedString")]
        public string CARRIER_PARCEL_TYPE {
            get {
                return this.cARRIER_PARCEL_TYPEField;
            }
            set {
                this.cARRIER_PARCEL_TYPEField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(DataType="normalizedString")]
        public string IDCODE {
            get {
                return this.iDCODEField;
            }
            set {
                this.iDCODEField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(DataType="normalizedString")]
        public string IDCODE_RETURN_PROPOSAL {
            get {
                return this.iDCODE_RETURN_PROPOSALField;
            }
            set {
                this.iDCODE_RETURN_PROPOSALField = value;
            }
        }
        
        public typeNonNegativeDecimalWithCurrencyAttribute DEDUCTION {
            get {
                return this.dEDUCTIONField;
            }
            set {
                this.dEDUCTIONField = value;
            }
        }
        
        public string COMMENT {
            get {
                return this.cOMMENTField;
            }
            set {
                this.cOMMENTField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(DataType="normalizedString")]
        public string RETURN_CAUSE {
            get {
                return this.rETURN_CAUSEField;
            }
            set {
                this.rETURN_CAUSEField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(DataType="normalizedString")]
        public string RETURN_STATE {
            get {
                return this.rETURN_STATEField;
            }
            set {
                this.rETURN_STATEField = value;
            }
        }
        
        public typeService SERVICE {
            get {
                return this.sERVICEField;
            }
            set {
                this.sERVICEField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(DataType="date")]
        public System.DateTime EST_SHIP_DATE {
            get {
                return this.eST_SHIP_DATEField;
            }
            set {
                this.eST_SHIP_DATEField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool EST_SHIP_DATESpecified {
            get {
                return this.eST_SHIP_DATEFieldSpecified;
            }
            set {
                this.eST_SHIP_DATEFieldSpecified = value;
            }
        }
        
        public bool PROCESSED {
            get {
                return this.pROCESSEDField;
            }
            set {
                this.pROCESSEDField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool PROCESSEDSpecified {
            get {
                return this.pROCESSEDFieldSpecified;
            }
            set {
                this.pROCESSEDFieldSpecified = value;
            }
        }
        
        public bool EXPORTED {
            get {
                return this.eXPORTEDField;
            }
            set {
                this.eXPORTEDField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool EXPORTEDSpecified {
            get {
                return this.eXPORTEDFieldSpecified;
            }
            set {
                this.eXPORTEDFieldSpecified = value;
            }
        }
        
        public System.DateTime DATE_CREATED {
            get {
                return this.dATE_CREATEDField;
            }
            set {
                this.dATE_CREATEDField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool DATE_CREATEDSpecified {
            get {
                return this.dATE_CREATEDFieldSpecified;
            }
            set {
                this.dATE_CREATEDFieldSpecified = value;
            }
        }
        
        public string DELIVERY_INFORMATION {
            get {
                return this.dELIVERY_INFORMATIONField;
            }
            set {
                this.dELIVERY_INFORMATIONField = value;
            }
        }

        [System.Xml.Serialization.XmlAnyAttributeAttribute()]
        public System.Xml.XmlAttribute[] AnyAttr {
            get {
                return this.anyAttrField;
            }
            set {
                this.anyAttrField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class typeNonNegativeDecimalWithCurrencyAttribute {
        
        private string currencyField;
        
        private decimal valueField;

        [System.Xml.Serialization.XmlAttributeAttribute(DataType="normalizedString")]
        public string currency {
            get {
                return this.currencyField;
            }
            set {
                this.currencyField = value;
            }
        }
        
        [System.Xml.Serialization.XmlTextAttribute()]
        public decimal Value {
            get {
                return this.valueField;
            }
            set {
                this.valueField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class typeDecimalWithCurrencyAttribute {
        
        private string currencyField;
        
        private decimal valueField;

        [System.Xml.Serialization.XmlAttributeAttribute(DataType="normalizedString")]
        public string currency {
            get {
                return this.currencyField;
            }
            set {
                this.currencyField = value;
            }
        }
        
        [System.Xml.Serialization.XmlTextAttribute()]
        public decimal Value {
            get {
                return this.valueField;
            }
            set {
                this.valueField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class typeService {
        
        private string cODEField;
        
        private string dESCField;
        
        private typeDecimalWithCurrencyAttribute pRICEField;

        public string CODE {
            get {
                return this.cODEField;
            }
            set {
                this.cODEField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(DataType="normalizedString")]
        public string DESC {
            get {
                return this.dESCField;
            }
            set {
                this.dESCField = value;
            }
        }
        
        public typeDecimalWithCurrencyAttribute PRICE {
            get {
                return this.pRICEField;
            }
            set {
                this.pRICEField = value;
            }
        }
    }
}
