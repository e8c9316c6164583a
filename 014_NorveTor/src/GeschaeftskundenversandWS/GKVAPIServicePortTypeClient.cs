namespace NorveTor.GeschaeftskundenversandWS
{
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class GKVAPIServicePortTypeClient : System.ServiceModel.ClientBase<NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType>, NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType
    {
        
        public GKVAPIServicePortTypeClient()
        {
        }
        
        public GKVAPIServicePortTypeClient(string endpointConfigurationName) : 
                base(endpointConfigurationName)
        {
        }
        
        public GKVAPIServicePortTypeClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress)
        {
        }
        
        public GKVAPIServicePortTypeClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress)
        {
        }
        
        public GKVAPIServicePortTypeClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress)
        {
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NorveTor.GeschaeftskundenversandWS.createShipmentOrderResponse1 NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType.createShipmentOrder(NorveTor.GeschaeftskundenversandWS.createShipmentOrderRequest1 request)
        {
            return base.Channel.createShipmentOrder(request);
        }
        
        public NorveTor.GeschaeftskundenversandWS.CreateShipmentOrderResponse createShipmentOrder(NorveTor.GeschaeftskundenversandWS.AuthentificationType Authentification, NorveTor.GeschaeftskundenversandWS.CreateShipmentOrderRequest CreateShipmentOrderRequest)
        {
            NorveTor.GeschaeftskundenversandWS.createShipmentOrderRequest1 inValue = new NorveTor.GeschaeftskundenversandWS.createShipmentOrderRequest1();
            inValue.Authentification = Authentification;
            inValue.CreateShipmentOrderRequest = CreateShipmentOrderRequest;
            NorveTor.GeschaeftskundenversandWS.createShipmentOrderResponse1 retVal = ((NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType)(this)).createShipmentOrder(inValue);
            return retVal.CreateShipmentOrderResponse;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NorveTor.GeschaeftskundenversandWS.validateShipmentResponse1 NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType.validateShipment(NorveTor.GeschaeftskundenversandWS.validateShipmentRequest request)
        {
            return base.Channel.validateShipment(request);
        }
        
        public NorveTor.GeschaeftskundenversandWS.ValidateShipmentResponse validateShipment(NorveTor.GeschaeftskundenversandWS.AuthentificationType Authentification, NorveTor.GeschaeftskundenversandWS.ValidateShipmentOrderRequest ValidateShipmentOrderRequest)
        {
            NorveTor.GeschaeftskundenversandWS.validateShipmentRequest inValue = new NorveTor.GeschaeftskundenversandWS.validateShipmentRequest();
            inValue.Authentification = Authentification;
            inValue.ValidateShipmentOrderRequest = ValidateShipmentOrderRequest;
            NorveTor.GeschaeftskundenversandWS.validateShipmentResponse1 retVal = ((NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType)(this)).validateShipment(inValue);
            return retVal.ValidateShipmentResponse;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NorveTor.GeschaeftskundenversandWS.deleteShipmentOrderResponse1 NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType.deleteShipmentOrder(NorveTor.GeschaeftskundenversandWS.deleteShipmentOrderRequest1 request)
        {
            return base.Channel.deleteShipmentOrder(request);
        }
        
        public NorveTor.GeschaeftskundenversandWS.DeleteShipmentOrderResponse deleteShipmentOrder(NorveTor.GeschaeftskundenversandWS.AuthentificationType Authentification, NorveTor.GeschaeftskundenversandWS.DeleteShipmentOrderRequest DeleteShipmentOrderRequest)
        {
            NorveTor.GeschaeftskundenversandWS.deleteShipmentOrderRequest1 inValue = new NorveTor.GeschaeftskundenversandWS.deleteShipmentOrderRequest1();
            inValue.Authentification = Authentification;
            inValue.DeleteShipmentOrderRequest = DeleteShipmentOrderRequest;
            NorveTor.GeschaeftskundenversandWS.deleteShipmentOrderResponse1 retVal = ((NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType)(this)).deleteShipmentOrder(inValue);
            return retVal.DeleteShipmentOrderResponse;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NorveTor.GeschaeftskundenversandWS.doManifestResponse1 NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType.doManifest(NorveTor.GeschaeftskundenversandWS.doManifestRequest1 request)
        {
            return base.Channel.doManifest(request);
        }
        
        public NorveTor.GeschaeftskundenversandWS.DoManifestResponse doManifest(NorveTor.GeschaeftskundenversandWS.AuthentificationType Authentification, NorveTor.GeschaeftskundenversandWS.DoManifestRequest DoManifestRequest)
        {
            NorveTor.GeschaeftskundenversandWS.doManifestRequest1 inValue = new NorveTor.GeschaeftskundenversandWS.doManifestRequest1();
            inValue.Authentification = Authentification;
            inValue.DoManifestRequest = DoManifestRequest;
            NorveTor.GeschaeftskundenversandWS.doManifestResponse1 retVal = ((NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType)(this)).doManifest(inValue);
            return retVal.DoManifestResponse;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NorveTor.GeschaeftskundenversandWS.getLabelResponse1 NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType.getLabel(NorveTor.GeschaeftskundenversandWS.getLabelRequest1 request)
        {
            return base.Channel.getLabel(request);
        }
        
        public NorveTor.GeschaeftskundenversandWS.GetLabelResponse getLabel(NorveTor.GeschaeftskundenversandWS.AuthentificationType Authentification, NorveTor.GeschaeftskundenversandWS.GetLabelRequest GetLabelRequest)
        {
            NorveTor.GeschaeftskundenversandWS.getLabelRequest1 inValue = new NorveTor.GeschaeftskundenversandWS.getLabelRequest1();
            inValue.Authentification = Authentification;
            inValue.GetLabelRequest = GetLabelRequest;
            NorveTor.GeschaeftskundenversandWS.getLabelResponse1 retVal = ((NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType)(this)).getLabel(inValue);
            return retVal.GetLabelResponse;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NorveTor.GeschaeftskundenversandWS.getVersionResponse1 NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType.getVersion(NorveTor.GeschaeftskundenversandWS.getVersionRequest request)
        {
            return base.Channel.getVersion(request);
        }
        
        public NorveTor.GeschaeftskundenversandWS.GetVersionResponse getVersion(NorveTor.GeschaeftskundenversandWS.Version Version)
        {
            NorveTor.GeschaeftskundenversandWS.getVersionRequest inValue = new NorveTor.GeschaeftskundenversandWS.getVersionRequest();
            inValue.Version = Version;
            NorveTor.GeschaeftskundenversandWS.getVersionResponse1 retVal = ((NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType)(this)).getVersion(inValue);
            return retVal.GetVersionResponse;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NorveTor.GeschaeftskundenversandWS.getExportDocResponse1 NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType.getExportDoc(NorveTor.GeschaeftskundenversandWS.getExportDocRequest1 request)
        {
            return base.Channel.getExportDoc(request);
        }
        
        public NorveTor.GeschaeftskundenversandWS.GetExportDocResponse getExportDoc(NorveTor.GeschaeftskundenversandWS.AuthentificationType Authentification, NorveTor.GeschaeftskundenversandWS.GetExportDocRequest GetExportDocRequest)
        {
            NorveTor.GeschaeftskundenversandWS.getExportDocRequest1 inValue = new NorveTor.GeschaeftskundenversandWS.getExportDocRequest1();
            inValue.Authentification = Authentification;
            inValue.GetExportDocRequest = GetExportDocRequest;
            NorveTor.GeschaeftskundenversandWS.getExportDocResponse1 retVal = ((NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType)(this)).getExportDoc(inValue);
            return retVal.GetExportDocResponse;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NorveTor.GeschaeftskundenversandWS.getManifestResponse1 NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType.getManifest(NorveTor.GeschaeftskundenversandWS.getManifestRequest1 request)
        {
            return base.Channel.getManifest(request);
        }
        
        public NorveTor.GeschaeftskundenversandWS.GetManifestResponse getManifest(NorveTor.GeschaeftskundenversandWS.AuthentificationType Authentification, NorveTor.GeschaeftskundenversandWS.GetManifestRequest GetManifestRequest)
        {
            NorveTor.GeschaeftskundenversandWS.getManifestRequest1 inValue = new NorveTor.GeschaeftskundenversandWS.getManifestRequest1();
            inValue.Authentification = Authentification;
            inValue.GetManifestRequest = GetManifestRequest;
            NorveTor.GeschaeftskundenversandWS.getManifestResponse1 retVal = ((NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType)(this)).getManifest(inValue);
            return retVal.GetManifestResponse;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NorveTor.GeschaeftskundenversandWS.updateShipmentOrderResponse1 NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType.updateShipmentOrder(NorveTor.GeschaeftskundenversandWS.updateShipmentOrderRequest1 request)
        {
            return base.Channel.updateShipmentOrder(request);
        }
        
        public NorveTor.GeschaeftskundenversandWS.UpdateShipmentOrderResponse updateShipmentOrder(NorveTor.GeschaeftskundenversandWS.AuthentificationType Authentification, NorveTor.GeschaeftskundenversandWS.UpdateShipmentOrderRequest UpdateShipmentOrderRequest)
        {
            NorveTor.GeschaeftskundenversandWS.updateShipmentOrderRequest1 inValue = new NorveTor.GeschaeftskundenversandWS.updateShipmentOrderRequest1();
            inValue.Authentification = Authentification;
            inValue.UpdateShipmentOrderRequest = UpdateShipmentOrderRequest;
            NorveTor.GeschaeftskundenversandWS.updateShipmentOrderResponse1 retVal = ((NorveTor.GeschaeftskundenversandWS.GKVAPIServicePortType)(this)).updateShipmentOrder(inValue);
            return retVal.UpdateShipmentOrderResponse;
        }
    }
}
