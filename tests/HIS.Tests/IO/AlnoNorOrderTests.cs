/*
 * Runs the AlnoNorOrder client against an in-process OrderApiServer listening on a free loopback
 * port. The server is seeded from JSON with two orders and one store. Each test checks both what
 * the client returns, including its error text in err, and the order state the server holds
 * afterwards through m_Server.Order. Dispose stops the server and removes the download folder.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using IO.Swagger.Model;
using Newtonsoft.Json.Linq;
using OrderServer;
using QualibetOrder20;
using Xunit;

namespace HIS.Tests.IO
{
    public class AlnoNorOrderTests : IDisposable
    {
        private readonly OrderApiServer m_Server;
        private readonly AlnoNorOrder m_Client;
        /// <summary>
        /// Each test instance gets its own temporary folder for the PDF downloads.
        /// </summary>
        private readonly string m_Dir = Path.Combine(Path.GetTempPath(), "io-" + Guid.NewGuid().ToString("N"));

        public AlnoNorOrderTests()
        {
            m_Server = new OrderApiServer(FreePort());
            m_Server.Load(JObject.Parse(@"{ orders: [ { id: 1, lines: [ { id: 11 }, { id: 12 } ] }, { id: 2, lines: [ { id: 21, article: '4006381333955', quantity: 2 }, { id: 22 } ] } ],
                                           stores: [ { id: 5 } ] }"));
            m_Server.Start();
            m_Client = new AlnoNorOrder("access", "secret", m_Server.BaseUrl);
            Directory.CreateDirectory(m_Dir);
        }

        /// <summary>
        /// Binds to port 0 so the system assigns a free port, reads that port and releases it again
        /// for the server.
        /// </summary>
        private static int FreePort()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        public void Dispose()
        {
            m_Server.Dispose();
            Directory.Delete(m_Dir, true);
        }

        [Fact]
        public void FetchesOrders_ShipsOne_CancelsALineOfTheOther()
        {
            OrderListing listing = m_Client.OrderData(out string err);
            Assert.Equal("", err);
            Assert.Equal(2, listing.Total);
            // Items[1] is order 2, the second in the seed. The "open" status below is not in the
            // seed, so it comes from the server.
            Order listed = listing.Items[1];
            Assert.Equal(new int?[] { 21, 22 }, listed.Lines.Select(l => l.Id));
            Assert.Equal("4006381333955", listed.Lines[0].Article);
            Assert.Equal(2, listed.Lines[0].Quantity);
            Assert.Equal("open", listed.Lines[0].Status);
            Assert.NotNull(m_Client.OrderDataByOrderID(out err, 1));
            Assert.NotNull(m_Client.OrderDataByOrderID(out err, 2));

            int? shippingId = m_Client.OrderShippingFromStore(out err, 1, new ShipParcel());
            Assert.Equal("", err);
            Assert.Equal(shippingId, m_Client.OrderShippingIDByLineID(out err, 12));
            string docs = Path.Combine(m_Dir, "docs.pdf"), label = Path.Combine(m_Dir, "label.pdf");
            // Writes the documents and the label into the folder. The label must then start with
            // the PDF header, and a tracking number must have come back.
            Assert.Equal(ShippingStatus.StatusEnum.Success, m_Client.OrderDokumenteAbholen(out err, shippingId.Value, docs, label, out string tracking, out string trackingReturn));
            Assert.StartsWith("%PDF", File.ReadAllText(label));
            Assert.NotEqual("", tracking);
            Assert.Equal(OrderStatus.StatusEnum.Shipped, m_Client.OrderStatus(out err, 1));

            Assert.NotNull(m_Client.OrderCancel(out err, 2, 22));
            Assert.Equal("", err);

            JObject order1 = m_Server.Order(1), order2 = m_Server.Order(2);
            Assert.Equal("shipped", (string)order1["status"]);
            Assert.Equal(shippingId, (int)order1["lines"][0]["shippingId"]);
            Assert.Equal("open", (string)order2["lines"][0]["status"]);
            Assert.Equal("cancelled", (string)order2["lines"][1]["status"]);
            Assert.Equal("outofstock", (string)order2["lines"][1]["cancelReason"]);
        }

        [Fact]
        public void ConfirmsImport_MovesALineToAnotherStore()
        {
            // Confirming the import of order 2 sets its exported flag and stores the given ERP id
            // on the server.
            m_Client.OrderImportiert(out string err, 2, true, "ERP-2");
            Assert.Equal("", err);
            m_Client.OrderChangeShippingStoreByLine(out err, 21, 5);
            Assert.Equal("", err);

            JObject order2 = m_Server.Order(2);
            Assert.True((bool)order2["exported"]);
            Assert.Equal("ERP-2", (string)order2["erpOrderId"]);
            Assert.Equal(5, (int)order2["lines"][0]["storeId"]);
        }

        [Fact]
        public void UnknownOrder_GivesNullAndTheApiError()
        {
            // An unknown order gives null. err carries both the HTTP status and the API's message.
            Assert.Null(m_Client.OrderDataByOrderID(out string err, 99));
            Assert.Contains("404", err);
            Assert.Contains("Order 99 not found", err);
        }

        [Fact]
        public void FailedDocumentDownload_IsNoSuccess()
        {
            int? shippingId = m_Client.OrderShippingFromStore(out string err, 1, new ShipParcel());
            // The label path points into a folder that does not exist, so writing it fails. The
            // call must then return null, fill err and leave tracking empty.
            string missingDir = Path.Combine(m_Dir, "missing", "label.pdf");
            Assert.Null(m_Client.OrderDokumenteAbholen(out err, shippingId.Value, Path.Combine(m_Dir, "docs.pdf"), missingDir, out string tracking, out _));
            Assert.NotEqual("", err);
            Assert.Equal("", tracking);
        }

        /// <summary>Failed downloads give their connection back: the host's two connections stay usable.</summary>
        [Fact]
        public void FailedDocumentDownloads_LeaveTheServerReachable()
        {
            int? shippingId = m_Client.OrderShippingFromStore(out string err, 1, new ShipParcel());
            string missing = Path.Combine(m_Dir, "missing", "docs.pdf"), docs = Path.Combine(m_Dir, "docs.pdf"), label = Path.Combine(m_Dir, "label.pdf");
            // Two failures match the host's two connections. If each failed call kept its
            // connection, the third call would have none left.
            for (int i = 0; i < 2; i++)
                Assert.Null(m_Client.OrderDokumenteAbholen(out err, shippingId.Value, missing, label, out _, out _));
            // Runs the third call on a task so a blocked call fails the test after 20 seconds
            // instead of hanging it.
            var again = System.Threading.Tasks.Task.Run(() => m_Client.OrderDokumenteAbholen(out err, shippingId.Value, docs, label, out _, out _));
            Assert.True(again.Wait(TimeSpan.FromSeconds(20)), "the server is no longer reachable");
            Assert.Equal(ShippingStatus.StatusEnum.Success, again.Result);
        }
    }
}
