using System.ServiceModel;

namespace MiroRo.IPC
{
    /// <summary>
    /// Ein Startserver für Interprozesskommunikation.
    /// Die Kommunikation direkt von Server zum Client.
    /// Es soll sichergestellt sein, dass die Kommunikation für die Zeit der Remoting-Schnittstelle funktioniert
    /// </summary>
    public class IPCStartServer
    {
        private ServiceHost sH;

        /// <summary>
        /// Der Konstruktor des Startservers
        /// </summary>
        /// <param name="EndPointAdress">Der Endpunkt des eigentlichen Servers</param>
        public IPCStartServer(string EndPointAdress)
        {
            string strEndPointAdress = @"net.tcp:" + EndPointAdress;
            NetTcpBinding binding = new NetTcpBinding(SecurityMode.None);
            // Creating service host
            sH = new ServiceHost(typeof(IPCServer));
            // Add an endpoint to the service.
            sH.AddServiceEndpoint(typeof(IPCContract), binding, strEndPointAdress);
            // Launch the service. Mono's NetTcpBinding opens a transaction-flow listener that leaves its own
            // TransactionScope as this thread's ambient transaction; the DZV connections opened later on
            // this thread would enlist in it ("Nested transactions are not supported"), so it is reset.
            System.Transactions.Transaction pTransaction = System.Transactions.Transaction.Current;
            sH.Open();
            System.Transactions.Transaction.Current = pTransaction;
        }
    }
}
