namespace MiroRo.Jalvino {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System.ServiceModel;
    using System.Xml.Schema;

    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(WrapperName="PutOrder", WrapperNamespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", IsWrapped=true)]
    public class PutOrderRequest {
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/")]
        public LoginControl LoginControl;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=0)]
        public string LanguageID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=1)]
        public string CustomerOrderNo;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=2)]
        public string DeliveryAddressGLN;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=3)]
        public string DeliveryAddressName1;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=4)]
        public string DeliveryAddressName2;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=5)]
        public string DeliveryAddressStreet;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=6)]
        public string DeliveryAddressCountry;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=7)]
        public string DeliveryAddressZipCode;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=8)]
        public string DeliveryAddressCity;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=9)]
        public PutOrderItem[] PutOrderItems;
        
        public PutOrderRequest() {
        }
        
        public PutOrderRequest(LoginControl LoginControl, string LanguageID, string CustomerOrderNo, string DeliveryAddressGLN, string DeliveryAddressName1, string DeliveryAddressName2, string DeliveryAddressStreet, string DeliveryAddressCountry, string DeliveryAddressZipCode, string DeliveryAddressCity, PutOrderItem[] PutOrderItems) {
            this.LoginControl = LoginControl;
            this.LanguageID = LanguageID;
            this.CustomerOrderNo = CustomerOrderNo;
            this.DeliveryAddressGLN = DeliveryAddressGLN;
            this.DeliveryAddressName1 = DeliveryAddressName1;
            this.DeliveryAddressName2 = DeliveryAddressName2;
            this.DeliveryAddressStreet = DeliveryAddressStreet;
            this.DeliveryAddressCountry = DeliveryAddressCountry;
            this.DeliveryAddressZipCode = DeliveryAddressZipCode;
            this.DeliveryAddressCity = DeliveryAddressCity;
            this.PutOrderItems = PutOrderItems;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(WrapperName="PutOrderResponse", WrapperNamespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", IsWrapped=true)]
    public class PutOrderResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=0)]
        public PutOrderInfo PutOrderResult;
        
        public PutOrderResponse() {
        }
        
        public PutOrderResponse(PutOrderInfo PutOrderResult) {
            this.PutOrderResult = PutOrderResult;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetItemSim", WrapperNamespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", IsWrapped=true)]
    public class GetItemSimRequest {
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/")]
        public LoginControl LoginControl;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=0)]
        public string LanguageID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=1)]
        public string EAN;
        
        public GetItemSimRequest() {
        }
        
        public GetItemSimRequest(LoginControl LoginControl, string LanguageID, string EAN) {
            this.LoginControl = LoginControl;
            this.LanguageID = LanguageID;
            this.EAN = EAN;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetItemSimResponse", WrapperNamespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", IsWrapped=true)]
    public class GetItemSimResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://b2b.alrovan.de/AlrovanWebService/ServicePublic/", Order=0)]
        public ItemSimInfo GetItemSimResult;
        
        public GetItemSimResponse() {
        }
        
        public GetItemSimResponse(ItemSimInfo GetItemSimResult) {
            this.GetItemSimResult = GetItemSimResult;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class ServicePublicSoapClient : System.ServiceModel.ClientBase<ServicePublicSoap>, ServicePublicSoap {
        
        public ServicePublicSoapClient() {
        }
        
        public ServicePublicSoapClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public ServicePublicSoapClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ServicePublicSoapClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ServicePublicSoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetItemInfResponse ServicePublicSoap.GetItemInf(GetItemInfRequest request) {
            return base.Channel.GetItemInf(request);
        }
        
        public ItemInfo GetItemInf(LoginControl LoginControl, string LanguageID, string EAN) {
            GetItemInfRequest inValue = new GetItemInfRequest();
            inValue.LoginControl = LoginControl;
            inValue.LanguageID = LanguageID;
            inValue.EAN = EAN;
            GetItemInfResponse retVal = ((ServicePublicSoap)(this)).GetItemInf(inValue);
            return retVal.GetItemInfResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetItemAvlResponse ServicePublicSoap.GetItemAvl(GetItemAvlRequest request) {
            return base.Channel.GetItemAvl(request);
        }
        
        public ItemAvlInfo GetItemAvl(LoginControl LoginControl, string LanguageID, string EAN) {
            GetItemAvlRequest inValue = new GetItemAvlRequest();
            inValue.LoginControl = LoginControl;
            inValue.LanguageID = LanguageID;
            inValue.EAN = EAN;
            GetItemAvlResponse retVal = ((ServicePublicSoap)(this)).GetItemAvl(inValue);
            return retVal.GetItemAvlResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        PutOrderResponse ServicePublicSoap.PutOrder(PutOrderRequest request) {
            return base.Channel.PutOrder(request);
        }
        
        public PutOrderInfo PutOrder(LoginControl LoginControl, string LanguageID, string CustomerOrderNo, string DeliveryAddressGLN, string DeliveryAddressName1, string DeliveryAddressName2, string DeliveryAddressStreet, string DeliveryAddressCountry, string DeliveryAddressZipCode, string DeliveryAddressCity, PutOrderItem[] PutOrderItems) {
            PutOrderRequest inValue = new PutOrderRequest();
            inValue.LoginControl = LoginControl;
            inValue.LanguageID = LanguageID;
            inValue.CustomerOrderNo = CustomerOrderNo;
            inValue.DeliveryAddressGLN = DeliveryAddressGLN;
            inValue.DeliveryAddressName1 = DeliveryAddressName1;
            inValue.DeliveryAddressName2 = DeliveryAddressName2;
            inValue.DeliveryAddressStreet = DeliveryAddressStreet;
            inValue.DeliveryAddressCountry = DeliveryAddressCountry;
            inValue.DeliveryAddressZipCode = DeliveryAddressZipCode;
            inValue.DeliveryAddressCity = DeliveryAddressCity;
            inValue.PutOrderItems = PutOrderItems;
            PutOrderResponse retVal = ((ServicePublicSoap)(this)).PutOrder(inValue);
            return retVal.PutOrderResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetItemSimResponse ServicePublicSoap.GetItemSim(GetItemSimRequest request) {
            return base.Channel.GetItemSim(request);
        }
        
        public ItemSimInfo GetItemSim(LoginControl LoginControl, string LanguageID, string EAN) {
            GetItemSimRequest inValue = new GetItemSimRequest();
            inValue.LoginControl = LoginControl;
            inValue.LanguageID = LanguageID;
            inValue.EAN = EAN;
            GetItemSimResponse retVal = ((ServicePublicSoap)(this)).GetItemSim(inValue);
            return retVal.GetItemSimResult;
        }
    }
}
