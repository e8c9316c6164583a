namespace NorveTor.PostAT {
    using System.CodeDom.Compiler;
    using System.ServiceModel;
    
    
    [GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [ServiceContract(Namespace="http://post.ondot.at", ConfigurationName="PostAT.IShippingService")]
    public interface IShippingService {
        
        [OperationContract(Action="http://post.ondot.at/IShippingService/ImportShipment", ReplyAction="http://post.ondot.at/IShippingService/ImportShipmentResponse")]
        ColloRow[] ImportShipment(out string zplLabelData, out string pdfData, out string shipmentDocuments, out string errorCode, out string errorMessage, ShipmentRow row);
        
        [OperationContract(Action="http://post.ondot.at/IShippingService/ImportShipmentAndGenerateBarcode", ReplyAction="http://post.ondot.at/IShippingService/ImportShipmentAndGenerateBarcodeResponse")]
        ColloRow[] ImportShipmentAndGenerateBarcode(out string zplLabelData, out string pdfData, out string shipmentDocuments, out string qrCode, out string code128, out string errorCode, out string errorMessage, ShipmentRow row);
        
        [OperationContract(Action="http://post.ondot.at/IShippingService/ImportShipmentReturnImage", ReplyAction="http://post.ondot.at/IShippingService/ImportShipmentReturnImageResponse")]
        ColloRow[] ImportShipmentReturnImage(out string[] imageData, out string shipmentDocuments, out string errorCode, out string errorMessage, ShipmentRow row);
        
        [OperationContract(Action="http://post.ondot.at/IShippingService/ImportShipmentForce", ReplyAction="http://post.ondot.at/IShippingService/ImportShipmentForceResponse")]
        ColloRow[] ImportShipmentForce(out string zplLabelData, out string pdfData, out string shipmentDocuments, out string errorCode, out string errorMessage, ShipmentRow row);
        
        [OperationContract(Action="http://post.ondot.at/IShippingService/ImportAddress", ReplyAction="http://post.ondot.at/IShippingService/ImportAddressResponse")]
        [return: System.ServiceModel.MessageParameterAttribute(Name="errorCode")]
        string ImportAddress(out string errorMessage, int clientID, int orgUnitID, System.Guid orgUnitGuid, AddressRow[] addresses);
        
        [OperationContract(Action="http://post.ondot.at/IShippingService/PerformEndOfDay", ReplyAction="http://post.ondot.at/IShippingService/PerformEndOfDayResponse")]
        string PerformEndOfDay(out string errorCode, out string errorMessage, int clientID, int orgUnitID, System.Guid orgUnitGuid);
        
        [OperationContract(Action="http://post.ondot.at/IShippingService/PerformEndOfDaySelect", ReplyAction="http://post.ondot.at/IShippingService/PerformEndOfDaySelectResponse")]
        string PerformEndOfDaySelect(out ErrorRow[] errorList, int clientID, int orgUnitID, System.Guid orgUnitGuid, string[] colloCodeList);
        
        [OperationContract(Action="http://post.ondot.at/IShippingService/GetAllowedServicesForCountry", ReplyAction="http://post.ondot.at/IShippingService/GetAllowedServicesForCountryResponse")]
        CarrierServiceRow[] GetAllowedServicesForCountry(out string errorCode, out string errorMessage, int clientID, int orgUnitID, System.Guid orgUnitGuid, string[] countryList);
        
        [OperationContract(Action="http://post.ondot.at/IShippingService/CancelShipments", ReplyAction="http://post.ondot.at/IShippingService/CancelShipmentsResponse")]
        CancelShipmentResult[] CancelShipments(CancelShipmentRow[] shipments);
    }
}
