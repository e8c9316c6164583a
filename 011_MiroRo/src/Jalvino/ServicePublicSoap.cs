namespace MiroRo.Jalvino {
    using System.Xml.Serialization;
    using System.ServiceModel;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", ConfigurationName="Jalvino.ServicePublicSoap")]
    public interface ServicePublicSoap {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/GetItemInf", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetItemInfResponse GetItemInf(GetItemInfRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/GetItemAvl", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetItemAvlResponse GetItemAvl(GetItemAvlRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/PutOrder", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        PutOrderResponse PutOrder(PutOrderRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/GetItemSim", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetItemSimResponse GetItemSim(GetItemSimRequest request);
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetItemInf", WrapperNamespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", IsWrapped=true)]
    public class GetItemInfRequest {
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/")]
        public LoginControl LoginControl;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=0)]
        public string LanguageID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=1)]
        public string EAN;
        
        public GetItemInfRequest() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetItemInfResponse", WrapperNamespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", IsWrapped=true)]
    public class GetItemInfResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=0)]
        public ItemInfo GetItemInfResult;
        
        public GetItemInfResponse() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetItemAvl", WrapperNamespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", IsWrapped=true)]
    public class GetItemAvlRequest {
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/")]
        public LoginControl LoginControl;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=0)]
        public string LanguageID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=1)]
        public string EAN;
        
        public GetItemAvlRequest() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetItemAvlResponse", WrapperNamespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", IsWrapped=true)]
    public class GetItemAvlResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=0)]
        public ItemAvlInfo GetItemAvlResult;
        
        public GetItemAvlResponse() {
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/")]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/")]
    public partial class LoginControl {
        
        private string loginGLNField;
        
        private string loginUserIDField;
        
        private string loginPasswordField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        [System.Runtime.Serialization.DataMemberAttribute(Order=0)]
        public string LoginGLN {
            get {
                return this.loginGLNField;
            }
            set {
                this.loginGLNField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        [System.Runtime.Serialization.DataMemberAttribute(Order=1)]
        public string LoginUserID {
            get {
                return this.loginUserIDField;
            }
            set {
                this.loginUserIDField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public string LoginPassword {
            get {
                return this.loginPasswordField;
            }
            set {
                this.loginPasswordField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/")]
    public partial class ItemInfo {
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/")]
    public partial class ItemAvlInfo {
        
        private string messageIDField;
        
        private string messageDescriptionField;
        
        private string itemIDField;
        
        private ItemAvl[] itemAvlsField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string MessageID {
            get {
                return this.messageIDField;
            }
            set {
                this.messageIDField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string MessageDescription {
            get {
                return this.messageDescriptionField;
            }
            set {
                this.messageDescriptionField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string ItemID {
            get {
                return this.itemIDField;
            }
            set {
                this.itemIDField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayAttribute(Order=3)]
        public ItemAvl[] ItemAvls {
            get {
                return this.itemAvlsField;
            }
            set {
                this.itemAvlsField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/")]
    public partial class ItemAvl {
        
        private string eANField;
        
        private string sizeField;
        
        private int onStockField;
        
        private int inProductionField;
        
        private string inProductionDateField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string EAN {
            get {
                return this.eANField;
            }
            set {
                this.eANField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string Size {
            get {
                return this.sizeField;
            }
            set {
                this.sizeField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public int OnStock {
            get {
                return this.onStockField;
            }
            set {
                this.onStockField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public int InProduction {
            get {
                return this.inProductionField;
            }
            set {
                this.inProductionField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public string InProductionDate {
            get {
                return this.inProductionDateField;
            }
            set {
                this.inProductionDateField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/")]
    public partial class ItemSimInfo {
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/")]
    public partial class PutOrderInfo {
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/")]
    public partial class PutOrderItem {
    }
}
