namespace NorveTor.ParcelOne {
    using System;
    using System.Runtime.CompilerServices;
    using System.ServiceModel;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="ParcelOne.IShippingWCF")]
    public interface IShippingWCF {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/getDateTime", ReplyAction="http://tempuri.org/IShippingWCF/getDateTimeResponse")]
        System.DateTime getDateTime();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/getCustomers", ReplyAction="http://tempuri.org/IShippingWCF/getCustomersResponse")]
        Customer[] getCustomers();

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/getProfiles", ReplyAction="http://tempuri.org/IShippingWCF/getProfilesResponse")]
        Profile[] getProfiles(int level, string[] Countries);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/getCEPs", ReplyAction="http://tempuri.org/IShippingWCF/getCEPsResponse")]
        CEP[] getCEPs(string Mandator, int level, string[] Countries);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/getProducts", ReplyAction="http://tempuri.org/IShippingWCF/getProductsResponse")]
        Product[] getProducts(string Mandator, string CEP, int level, string[] Countries);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/getServices", ReplyAction="http://tempuri.org/IShippingWCF/getServicesResponse")]
        Service[] getServices(string Mandator, string CEP, string Product, string[] Countries);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/registerShipments", ReplyAction="http://tempuri.org/IShippingWCF/registerShipmentsResponse")]
        ShipmentResult[] registerShipments(Shipment[] ShippingData);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/registerIntDoc", ReplyAction="http://tempuri.org/IShippingWCF/registerIntDocResponse")]
        printDocumentsResult[] registerIntDoc(IntDocData[] InternationalDoc);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/closeShipments", ReplyAction="http://tempuri.org/IShippingWCF/closeShipmentsResponse")]
        ClosedResult[] closeShipments(string ClosedStamp, string Mandator, string Consigner, string CEP, Format Format, identifyShipment[] Shipments);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/getClosableShipments", ReplyAction="http://tempuri.org/IShippingWCF/getClosableShipmentsResponse")]
        printDocumentsResult[] getClosableShipments(string Mandator, string Consigner, string CEP);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/getClosedStamps", ReplyAction="http://tempuri.org/IShippingWCF/getClosedStampsResponse")]
        string[] getClosedStamps(string Mandator, string Consigner, string CEP, string StartDate, string EndDate);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/voidShipments", ReplyAction="http://tempuri.org/IShippingWCF/voidShipmentsResponse")]
        ShipmentActionResult[] voidShipments(identifyShipment[] ShippingData);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/getCharges", ReplyAction="http://tempuri.org/IShippingWCF/getChargesResponse")]
        ChargesResult[] getCharges(Charges[] ChargesData);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/getShipmentStatus", ReplyAction="http://tempuri.org/IShippingWCF/getShipmentStatusResponse")]
        ShipmentStatusResult[] getShipmentStatus(identifyShipment[] ShippingData);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/getTrackings", ReplyAction="http://tempuri.org/IShippingWCF/getTrackingsResponse")]
        ShipmentTrackingResult[] getTrackings(identifyShipment[] ShippingData);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/printLabel", ReplyAction="http://tempuri.org/IShippingWCF/printLabelResponse")]
        printDocumentsResult[] printLabel(PrintRequest[] PrintRequests);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/printDocuments", ReplyAction="http://tempuri.org/IShippingWCF/printDocumentsResponse")]
        printDocumentsResult[] printDocuments(PrintRequest[] PrintRequests);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IShippingWCF/printInternationalDocuments", ReplyAction="http://tempuri.org/IShippingWCF/printInternationalDocumentsResponse")]
        printDocumentsResult[] printInternationalDocuments(PrintRequest[] PrintRequests);
    }
}
