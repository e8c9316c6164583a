using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using TorveRo;
using Xunit;

namespace HIS.Tests.TorveRo
{
    public class SPoCCWebServiceTests
    {
        // The test's own stand-in of the global-stock store API on 127.0.0.1: keeps what is posted
        // per retailer and answers GET with it, behind Basic auth.
        private sealed class StoreServer : IDisposable
        {
            private readonly HttpListener m_Listener = new HttpListener();
            /// <summary>
            /// Posted stores are kept per customer segment of the path, so two customers never see
            /// each other's stores.
            /// </summary>
            private readonly Dictionary<string, List<JObject>> m_Stores = new Dictionary<string, List<JObject>>();
            public readonly string BaseUrl;
            /// <summary>
            /// Holds the Authorization header of the last request. It is set on the server thread
            /// and read by the test once the client call has returned.
            /// </summary>
            public string Auth;

            public StoreServer()
            {
                BaseUrl = "http://127.0.0.1:" + global::HIS.Tests.MiroRo.JobOrdner.FreierPort() + "/";
                m_Listener.Prefixes.Add(BaseUrl);
                m_Listener.Start();
                new Thread(Serve) { IsBackground = true }.Start();
            }

            private void Serve()
            {
                while (m_Listener.IsListening)
                {
                    HttpListenerContext ctx;
                    // Close in Dispose makes GetContext throw, which ends this loop and the
                    // thread.
                    try { ctx = m_Listener.GetContext(); } catch { return; }
                    Auth = ctx.Request.Headers["Authorization"];
                    // Only paths of exactly four segments are served: globalStock, any second
                    // segment, storeData in any case, and the customer. For example, a base URL
                    // ending in "x/" adds a segment, giving five, and the server answers 404.
                    string[] path = ctx.Request.Url.AbsolutePath.Trim('/').Split('/');
                    string answer = "";
                    ctx.Response.StatusCode = 200;
                    if (path.Length != 4 || path[0] != "globalStock" || !path[2].Equals("storeData", StringComparison.OrdinalIgnoreCase))
                        ctx.Response.StatusCode = 404;
                    else if (ctx.Request.HttpMethod == "POST")
                    {
                        string body = new StreamReader(ctx.Request.InputStream).ReadToEnd();
                        if (!m_Stores.ContainsKey(path[3])) m_Stores[path[3]] = new List<JObject>();
                        // The body must be a JSON array of objects. Each POST appends to the
                        // customer's list and never replaces it.
                        m_Stores[path[3]].AddRange(JArray.Parse(body).Cast<JObject>());
                    }
                    else
                    {
                        var stores = m_Stores.ContainsKey(path[3]) ? m_Stores[path[3]] : new List<JObject>();
                        // The GET answer renames storeName to name and storeCity to city and sends
                        // storeNumber as a string, so the client's read model has to accept these
                        // names and types. The customer segment is parsed as an int.
                        answer = new JObject(new JProperty("customer", int.Parse(path[3])), new JProperty("stores",
                            new JArray(stores.Select(s => new JObject(new JProperty("storeId", s["storeId"]),
                                new JProperty("storeNumber", s["storeNumber"].ToString()), new JProperty("name", s["storeName"]),
                                new JProperty("city", s["storeCity"])))))).ToString();
                    }
                    byte[] bytes = Encoding.UTF8.GetBytes(answer);
                    ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
                    ctx.Response.Close();
                }
            }

            public void Dispose() { m_Listener.Close(); }
        }

        // Answers every request with one status and JSON body, as the transaction service does.
        private sealed class FixedServer : IDisposable
        {
            private readonly HttpListener m_Listener = new HttpListener();
            public readonly string BaseUrl;
            /// <summary>
            /// RawUrl holds the path and the query as sent, which the catalog tests compare
            /// character for character.
            /// </summary>
            public string Url;

            public FixedServer(int status, string body)
            {
                BaseUrl = "http://127.0.0.1:" + global::HIS.Tests.MiroRo.JobOrdner.FreierPort() + "/";
                m_Listener.Prefixes.Add(BaseUrl);
                m_Listener.Start();
                new Thread(() =>
                {
                    while (m_Listener.IsListening)
                    {
                        HttpListenerContext ctx;
                        try { ctx = m_Listener.GetContext(); } catch { return; }
                        Url = ctx.Request.RawUrl;
                        ctx.Response.StatusCode = status;
                        ctx.Response.ContentType = "application/json";
                        byte[] bytes = Encoding.UTF8.GetBytes(body);
                        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
                        ctx.Response.Close();
                    }
                }) { IsBackground = true }.Start();
            }

            public void Dispose() { m_Listener.Close(); }
        }

        [Fact]
        public void PostedStoresAreReadBack()
        {
            using (var server = new StoreServer())
            {
                // The token is "user:password" in base64url, as the settings hold it.
                string token = Convert.ToBase64String(Encoding.UTF8.GetBytes("hs:geheim")).TrimEnd('=').Replace('+', '-').Replace('/', '_');
                // The token goes in the second argument here. The catalog tests pass it in the
                // first argument instead, with the second left empty.
                var ws = new SPoCCWebService("", token, server.BaseUrl, "4711");
                var stores = new List<postStoreDataBody>
                {
                    new postStoreDataBody { storeId = 1, active = 1, storeNumber = 12, storeName = "Filiale Nord", storeCity = "Kiel" },
                    new postStoreDataBody { storeId = 2, active = 1, storeNumber = 13, storeName = "Filiale Süd", storeCity = "Ulm" },
                };
                Assert.True(ws.SPoCC_GlobalStock_storeData_POST(stores));
                Assert.Equal("Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes("hs:geheim")), server.Auth);

                globalStock_Result result = null;
                // The GET fills result through the ref argument. The stores come back in the order
                // they were posted.
                getStoreDataBody read = ws.SPoCC_GlobalStock_storeData_GET(ref result);
                Assert.True(result.bSuccess);
                Assert.Equal(4711, read.customer);
                Assert.Equal(new[] { "12:Filiale Nord:Kiel", "13:Filiale Süd:Ulm" },
                    read.stores.Select(s => s.storeNumber + ":" + s.name + ":" + s.city).ToArray());
            }
        }

        [Fact]
        public void UnknownPathIsNoSuccess()
        {
            using (var server = new StoreServer())
            {
                var ws = new SPoCCWebService("", "aHM6Z2VoZWlt", server.BaseUrl + "x/", "4711");
                globalStock_Result result = null;
                // On 404 the GET returns null. result still records failure and the status code.
                Assert.Null(ws.SPoCC_GlobalStock_storeData_GET(ref result));
                Assert.False(result.bSuccess);
                Assert.Equal(HttpStatusCode.NotFound, result.iStatusCode);
            }
        }

        // Order numbers are the retailer's own and may pass the int range (salesOrderDataReqBody).
        [Fact]
        public void RejectedStatusUpdateNamesAnOrderNumberBeyondTheIntRange()
        {
            // 4294967301 is 2^32 + 5, beyond int.MaxValue (2147483647) and even beyond uint's
            // maximum, so salesOrderNumber has to be read as a long.
            string body = "{\"toBook\":1,\"found\":1,\"updated\":0,\"statusToOld\":0,\"noRequiredReason\":0,\"notAllowedToSet\":1,"
                + "\"notAllowedToSetValues\":{\"salesOrderHeadId\":379217,\"salesOrderLineId\":11,\"salesOrderNumber\":4294967301,"
                + "\"salesOrderLineNumber\":1,\"actualStatusId\":4,\"statusId\":2},\"unknownStatus\":0}";
            using (var server = new FixedServer(400, body))
            {
                var ws = new SPoCCWebService("", "aHM6Z2VoZWlt", server.BaseUrl, "4711");
                var req = new statusChannelReqBodyList { statusChannelReqBody = new[] { new statusChannelReqBody { salesOrderLineNumber = 1, statusId = 2 } } };
                // The 400 answer is not an error to the caller: its body is read into
                // responsePatchStatus400, including the nested values of the line that could not
                // be set.
                responsePatchStatus400 reply = ws.SPoCC_PATCHsalesOrderStatusChannel(req, "4056759000008", 1, 379217);
                Assert.Equal(1, reply.notAllowedToSet);
                Assert.Equal(4294967301L, reply.notAllowedToSetValues.salesOrderNumber);
                Assert.Equal(4, reply.notAllowedToSetValues.actualStatusId);
            }
        }

        [Fact]
        public void StatusAndOrderListNameAnOrderNumberBeyondTheIntRange()
        {
            string status = "{\"ResponseStatusChannel\":[{\"salesOrderNumber\":4294967301,\"salesOrderLineNumber\":1,\"salesOrderHeadId\":379217,\"statusId\":4}]}";
            using (var server = new FixedServer(200, status))
            {
                var ws = new SPoCCWebService("", "aHM6Z2VoZWlt", server.BaseUrl, "4711");
                Assert.Equal(4294967301L, ws.SPOCC_GETsalesOrderStatusChannel("4056759000008", 1, 379217).ResponseStatusChannel[0].salesOrderNumber);
            }
            string orders = "{\"consumerId\":5,\"salesOrderHeadId\":379217,\"salesOrderNumber\":4294967301,\"salesOrderDate\":\"2025-03-10\"}";
            using (var server = new FixedServer(200, orders))
            {
                var ws = new SPoCCWebService("", "aHM6Z2VoZWlt", server.BaseUrl, "4711");
                Assert.Equal(4294967301L, ws.SPOCC_GETsalesOrderIds("4056759000008", 1, 1).salesOrderNumber);
            }
        }

        // A manufacturer's GLN with a search number and a change date is a query of its own.
        [Fact]
        public void CatalogSearchByManufacturerAndChangeDateIsSent()
        {
            using (var server = new FixedServer(200, "[]"))
            {
                var ws = new SPoCCWebService("aHM6Z2VoZWlt", "", server.BaseUrl, "4711");
                ws.SPOCC_GETcatalogsItemsBySearchNumberMf("4000000000024", "PUMPS", new DateTime(2024, 3, 5));
                // The query keeps a fixed order: accompanying=0, mfGln, searchNumber, then
                // changeDateFromUtc. The DateTime is sent as midnight in yyyy-MM-ddTHH:mm:ssZ
                // form.
                Assert.Equal("/spocc-content-article/api/catalogs/items?accompanying=0&mfGln=4000000000024&searchNumber=PUMPS&changeDateFromUtc=2024-03-05T00:00:00Z", server.Url);
            }
        }

        // By manufacturer article number the GLN is the manufacturer's, with a change date as without.
        [Fact]
        public void CatalogSearchByManufacturerArticleNumberSendsTheManufacturerGln()
        {
            using (var server = new FixedServer(200, "[]"))
            {
                var ws = new SPoCCWebService("aHM6Z2VoZWlt", "", server.BaseUrl, "4711");
                // A change date given as a yyyyMMdd string yields the same query as the DateTime
                // overload on the next call.
                ws.SPOCC_GETcatalogsItemsByMfArticleNumber("4000000000024", "PUMPS-1", "20240305");
                Assert.Equal("/spocc-content-article/api/catalogs/items?accompanying=0&mfGln=4000000000024&mfArticleNumber=PUMPS-1&changeDateFromUtc=2024-03-05T00:00:00Z", server.Url);
                ws.SPOCC_GETcatalogsItemsByMfArticleNumber("4000000000024", "PUMPS-1", new DateTime(2024, 3, 5));
                Assert.Equal("/spocc-content-article/api/catalogs/items?accompanying=0&mfGln=4000000000024&mfArticleNumber=PUMPS-1&changeDateFromUtc=2024-03-05T00:00:00Z", server.Url);
            }
        }
    }
}
