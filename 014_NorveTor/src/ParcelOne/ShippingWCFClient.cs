/*
 * Gives typed, synchronous access to the remote IShippingWCF service through WCF's ClientBase.
 * Each constructor picks how the endpoint is found: from application configuration by default or
 * by name, or from a binding and address supplied in code. Every operation method forwards its
 * arguments unchanged to the same-named operation on the inherited Channel and returns the
 * service's reply as is. All calls on one instance share that channel, so the client's open,
 * faulted or closed state affects every later call.
 */
namespace NorveTor.ParcelOne
{
	/// <summary>
	/// DebuggerStepThrough makes the debugger step over these one-line wrappers instead of stopping
	/// inside them.
	/// </summary>
	[global::System.Diagnostics.DebuggerStepThroughAttribute()]
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	public class ShippingWCFClient : System.ServiceModel.ClientBase<IShippingWCF>, IShippingWCF {
		/// <summary>
		/// With no arguments, ClientBase looks up the endpoint for the IShippingWCF contract in the
		/// application's configuration file.
		/// </summary>
		public ShippingWCFClient() {
		}
		
		public ShippingWCFClient(string endpointConfigurationName) : 
				base(endpointConfigurationName) {
		}
		
		/// <summary>
		/// The string address replaces the address of the named configuration endpoint, while its
		/// binding and other settings are still read from configuration.
		/// </summary>
		public ShippingWCFClient(string endpointConfigurationName, string remoteAddress) : 
				base(endpointConfigurationName, remoteAddress) {
		}
		
		public ShippingWCFClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
				base(endpointConfigurationName, remoteAddress) {
		}
		
		/// <summary>
		/// Binding and address come entirely from code, so no configuration file entry is needed
		/// for this constructor.
		/// </summary>
		public ShippingWCFClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
				base(binding, remoteAddress) {
		}	
		/// <summary>
		/// Channel is created on first access and then reused by this and every other operation on
		/// the instance.
		/// </summary>
		public System.DateTime getDateTime() {
			return base.Channel.getDateTime();
		}
		
		public Customer[] getCustomers() {
			return base.Channel.getCustomers();
		}
		
		public Profile[] getProfiles(int level, string[] Countries) {
			return base.Channel.getProfiles(level, Countries);
		}
		
		public CEP[] getCEPs(string Mandator, int level, string[] Countries) {
			return base.Channel.getCEPs(Mandator, level, Countries);
		}
		
		public Product[] getProducts(string Mandator, string CEP, int level, string[] Countries) {
			return base.Channel.getProducts(Mandator, CEP, level, Countries);
		}
		
		public Service[] getServices(string Mandator, string CEP, string Product, string[] Countries) {
			return base.Channel.getServices(Mandator, CEP, Product, Countries);
		}
		
		/// <summary>
		/// The whole array goes to the service in one call, and the client does not check it for
		/// null or empty input.
		/// </summary>
		public ShipmentResult[] registerShipments(Shipment[] ShippingData) {
			return base.Channel.registerShipments(ShippingData);
		}
		
		public printDocumentsResult[] registerIntDoc(IntDocData[] InternationalDoc) {
			return base.Channel.registerIntDoc(InternationalDoc);
		}
		
		public ClosedResult[] closeShipments(string ClosedStamp, string Mandator, string Consigner, string CEP, Format Format, identifyShipment[] Shipments) {
			return base.Channel.closeShipments(ClosedStamp, Mandator, Consigner, CEP, Format, Shipments);
		}
		
		public printDocumentsResult[] getClosableShipments(string Mandator, string Consigner, string CEP) {
			return base.Channel.getClosableShipments(Mandator, Consigner, CEP);
		}
		
		/// <summary>
		/// The dates are passed as strings exactly as given, so the caller must format them in
		/// whatever form the service accepts.
		/// </summary>
		public string[] getClosedStamps(string Mandator, string Consigner, string CEP, string StartDate, string EndDate) {
			return base.Channel.getClosedStamps(Mandator, Consigner, CEP, StartDate, EndDate);
		}
		
		public ShipmentActionResult[] voidShipments(identifyShipment[] ShippingData) {
			return base.Channel.voidShipments(ShippingData);
		}
		
		public ChargesResult[] getCharges(Charges[] ChargesData) {
			return base.Channel.getCharges(ChargesData);
		}
		
		public ShipmentStatusResult[] getShipmentStatus(identifyShipment[] ShippingData) {
			return base.Channel.getShipmentStatus(ShippingData);
		}
		
		public ShipmentTrackingResult[] getTrackings(identifyShipment[] ShippingData) {
			return base.Channel.getTrackings(ShippingData);
		}
		
		public printDocumentsResult[] printLabel(PrintRequest[] PrintRequests) {
			return base.Channel.printLabel(PrintRequests);
		}
		
		public printDocumentsResult[] printDocuments(PrintRequest[] PrintRequests) {
			return base.Channel.printDocuments(PrintRequests);
		}
		
		public printDocumentsResult[] printInternationalDocuments(PrintRequest[] PrintRequests) {
			return base.Channel.printInternationalDocuments(PrintRequests);
		}
	}
}
