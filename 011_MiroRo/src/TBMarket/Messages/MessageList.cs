namespace MiroRo.TBMarket.Messages {
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlRootAttribute("MESSAGE_LIST", Namespace="", IsNullable=false)]
    public class typeMessageList {
        
        private typeMessage[] mESSAGEField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("MESSAGE")]
        public typeMessage[] MESSAGE {
            get {
                return this.mESSAGEField;
            }
            set {
                this.mESSAGEField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")]
    [System.SerializableAttribute()]
    public enum enumMessageType {
        
        /// <remarks/>
        ORDER_ACKNOWLEDGE,
        
        /// <remarks/>
        MERCHANT_SHIPPING,
        
        /// <remarks/>
        NO_INVENTORY,
        
        /// <remarks/>
        CUST_CANCEL,
        
        /// <remarks/>
        RETURN,
    }
}
