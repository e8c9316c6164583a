/*
 * Wraps a family of REST endpoints in one class: public methods validate their arguments, build a
 * relative resource path, send it through Execute and turn the JSON reply into typed objects with
 * Json.NET. Execute is the single point where a request leaves the process. It chooses a
 * Basic-auth token per endpoint group, honours per-method execute switches, optionally writes
 * request and response to a log file, and converts transport errors into exceptions.
 * Retailer-scoped global-stock calls go through private POST/GET/DELETE helpers that return a
 * globalStock_Result. The remaining calls repeat one block themselves: send, record the last
 * status and error message in shared fields, and deserialize only accepted 200 bodies.
 * Configuration comes from one of three constructors or the public properties, and every failure
 * is rethrown as a WebException.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text.RegularExpressions;
using System.Text;
using System.Windows.Forms;

using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

using RestSharp;
using RestSharp.Authenticators;

using NeoSmart.Utils;

namespace TorveRo
{
    /// <summary>
    /// All request methods read the configuration fields (test flag, retailer id, tokens, resource
    /// bases) at call time, so a property changed between calls affects only later requests;
    /// m_strLastResonseStatusCode and m_strLastResonseErrorMessage describe the most recent
    /// non-helper request only.
    /// </summary>
    public class SPoCCWebService
    {

        #region SPOCC_globalStock
        /// <summary>
        /// Sendet einen POST-Body an den SPoCC-Endpunkt /transactions/sales/{retailerId}
        /// </summary>
        /// <param name="Sales">Aufbau des JSON-Objektes salesPostReqRetailer ist in der SPoCC-API Dokumentation genau beschrieben</param>
        /// <returns>True, wenn der SPoCC-Webservice "200 OK" zurückliefert, sonst False</returns>
        public bool SPoCC_GlobalStock_transactions_sales_POST(salesPostReqRetailer Sales)
        {
            // The local exists only to satisfy the ref overload; its status code and content are
            // dropped, so this caller sees just true or false and cannot tell a request that was
            // never sent (status 0) from a server-side error.
            globalStock_Result oResult = null;
            return SPoCC_GlobalStock_transactions_sales_POST(Sales, ref oResult);
        }
        /// <summary>
        /// Sendet einen POST-Body an den SPoCC-Endpunkt /transactions/sales/{retailerId}
        /// </summary>
        /// <param name="Sales">Aufbau des JSON-Objektes salesPostReqRetailer ist in der SPoCC-API Dokumentation genau beschrieben</param>
        /// <param name="oResult">Antwort des Endpunktes im Objekt globalStock_Result</param>
        /// <returns>True, wenn der SPoCC-Webservice "200 OK" zurückliefert und das Objekt globalStock_Result.bSuccess auch True ist, sonst False</returns>
        public bool SPoCC_GlobalStock_transactions_sales_POST(salesPostReqRetailer Sales, ref globalStock_Result oResult)
        {
            // Clearing first matters because ref writes reach the caller at once: if
            // SPoCC_GlobalStock_POST throws, the caller's variable is left null instead of still
            // holding the result of an earlier call.
            oResult = null;

            // With m_strRetailerId "42" the extension is /api/transactions/sales/42, which
            // SPoCC_GlobalStock_getURL turns into globalStock/api/transactions/sales/42, or
            // globalStock_test/... in test mode; the retailer id is inserted without any check.
            oResult = SPoCC_GlobalStock_POST("/api/transactions/sales/" + m_strRetailerId, Sales);
            // bSuccess is set by the helper only for HTTP 200, so a switched-off POST, a missing
            // token (both give status 0) or any 4xx/5xx reply return false here without an
            // exception.
            return oResult.bSuccess;
        }
        /// <summary>
        /// Sendet einen POST-Body an den SPoCC-Endpunkt /transactions/stockChanges/{retailerId}
        /// </summary>
        /// <param name="StockChanges">Aufbau des JSON-Objektes stockChangesPostReqRetailer ist in der SPoCC-API Dokumentation genau beschrieben</param>
        /// <returns>True, wenn der SPoCC-Webservice "200 OK" zurückliefert, sonst False</returns>
        public bool SPoCC_GlobalStock_transactions_stockChanges_POST(stockChangesPostReqRetailer StockChanges)
        {
            // As with the sales overload, the filled result is discarded and only the success flag
            // reaches the caller.
            globalStock_Result oResult = null;
            return SPoCC_GlobalStock_transactions_stockChanges_POST(StockChanges, ref oResult);
        }
        /// <summary>
        /// Sendet einen POST-Body an den SPoCC-Endpunkt /transactions/stockChanges/{retailerId}
        /// </summary>
        /// <param name="StockChanges">Aufbau des JSON-Objektes stockChangesPostReqRetailer ist in der SPoCC-API Dokumentation genau beschrieben</param>
        /// <param name="oResult">Antwort des Endpunktes im Objekt globalStock_Result</param>
        /// <returns>True, wenn der SPoCC-Webservice "200 OK" zurückliefert und das Objekt globalStock_Result.bSuccess auch True ist, sonst False</returns>
        public bool SPoCC_GlobalStock_transactions_stockChanges_POST(stockChangesPostReqRetailer StockChanges, ref globalStock_Result oResult)
        {
            oResult = null;

            // Same path shape as the sales call with stockChanges as the resource, e.g.
            // globalStock/api/transactions/stockChanges/42 for retailer 42.
            oResult = SPoCC_GlobalStock_POST("/api/transactions/stockChanges/" + m_strRetailerId, StockChanges);
            return oResult.bSuccess;
        }
        /// <summary>
        /// Holt über den SPoCC-Webservice die Liste der Ersatzebene
        /// </summary>
        /// <returns>Gibt die Liste vom Typ marketPlace zurück, ist der globalStock_Result.bSuccess false, dann wird NULL zurück gegeben</returns>
        public List<marketPlace> SPoCC_GlobalStock_channels_GET()
        {
            // Passes a throwaway result; a null return therefore covers both a failed call and a
            // successful reply with an empty list.
            globalStock_Result oChannels = null;
            List<marketPlace> listChannels = SPoCC_GlobalStock_channels_GET(ref oChannels);
            return listChannels;
        }
        /// <summary>
        /// Holt über den SPoCC-Webservice die Liste der Ersatzebene
        /// </summary>
        /// <param name="oResult">Antwort des Endpunktes im Objekt globalStock_Result</param>
        /// <returns>Gibt die Liste vom Typ marketPlace zurück, ist der globalStock_Result.bSuccess false, dann wird NULL zurück gegeben</returns>
        public List<marketPlace> SPoCC_GlobalStock_channels_GET(ref globalStock_Result oResult)
        {
            // Reset before the call so a thrown WebException leaves the caller's variable null.
            oResult = null;

            List<marketPlace> listMP = null;
            // Unlike the other global-stock resources this path carries no retailer id.
            oResult = SPoCC_GlobalStock_GET("/api/channels");
            // strContent is already null for an empty body or "[]", so an empty channel list
            // returns null here, not an empty List; a non-200 reply also returns null but leaves
            // its status in oResult.
            if (oResult.bSuccess && oResult.strContent != null)
            {
                 listMP = JsonConvert.DeserializeObject<List<marketPlace>>(oResult.strContent);
            }

            return listMP;
        }

        /// <summary>
        /// Shared sender for the retailer-scoped global-stock POSTs: it serializes oObject as JSON,
        /// always uses the globalStock token choice in Execute and returns a fresh result whose
        /// bSuccess stays false for every status except 200. Non-200 replies are returned, not
        /// thrown; only failures raised inside the try block reach the catch.
        /// </summary>
        private globalStock_Result SPoCC_GlobalStock_POST(string strUrlExtention, object oObject)
        {
            globalStock_Result oResult = new globalStock_Result();
            IRestResponse response = null;

            // The URL is built before the try block, so a null extension would throw here as a
            // plain NullReferenceException rather than a WebException.
            string strUrl = SPoCC_GlobalStock_getURL(strUrlExtention);

            try
            {
                RestRequest request = new RestRequest();

                request.Resource = strUrl;
                request.Method = Method.POST;
                request.RequestFormat = DataFormat.Json;
                // RestSharp serializes the object itself; schreibeLogFile_Request later
                // pretty-prints the body parameter it finds under the name application/json.
                request.AddJsonBody(oObject);

                response = Execute(request, SPoCC_Endpunkt.globalStock);
                // The status is stored before the success test so the caller can read it even when
                // bSuccess is false, for example a 400 with the server's explanation left in
                // strContent.
                oResult.iStatusCode = response.StatusCode;
                // The empty RestResponse that Execute returns without a token has Content "", not null.
                oResult.strContent = getGlobalStock_Result_Content(response.Content.ToString());

                // Only exactly 200 counts as success; 201 or 204 replies would leave bSuccess
                // false even though the server accepted the request.
                if (response.StatusCode == HttpStatusCode.OK)
                {
                    oResult.bSuccess = true;
                }
            }
            catch (Exception ex)
            {
                // Any failure, including the ApplicationException Execute raises for transport
                // errors, becomes a new WebException holding only the message and the inner
                // exception; the original exception type and stack trace are not carried over, so
                // callers must catch WebException.
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    // MessageBox.Show is modal and blocks the calling thread until the user closes
                    // it, so debug output should stay off in unattended runs.
                    MessageBox.Show("Exception wird geworfen! " + ex.InnerException?.ToString());
                }
                throw wex;
            }

            return oResult;
        }

        /// <summary>
        /// Same flow as the POST helper without a request body; in addition the caught exception is
        /// stored in oResult.oException before the wrapped exception is thrown.
        /// </summary>
        private globalStock_Result SPoCC_GlobalStock_GET(string strUrlExtention)
        {
            globalStock_Result oResult = new globalStock_Result();
            IRestResponse response = null;

            string strUrl = SPoCC_GlobalStock_getURL(strUrlExtention);

            try
            {

                RestRequest request = new RestRequest();

                request.Resource = strUrl;
                request.Method = Method.GET;
                request.RequestFormat = DataFormat.Json;

                response = Execute(request, SPoCC_Endpunkt.globalStock);
                oResult.iStatusCode = response.StatusCode;
                // The raw body is normalised so that empty and "[]" replies both become null,
                // which is what the GET callers test before deserializing.
                oResult.strContent = getGlobalStock_Result_Content(response.Content.ToString());

                if (response.StatusCode == HttpStatusCode.OK)
                {
                    oResult.bSuccess = true;
                }
            }
            catch (Exception ex)
            {
                oResult.oException = ex;
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.InnerException?.ToString());
                }
                throw wex;
            }

            return oResult;
        }

        /// <summary>
        /// DELETE counterpart of the GET helper; the result's strContent carries the server's
        /// counters or message, but the public DELETE methods decide success by status 200 alone.
        /// </summary>
        private globalStock_Result SPoCC_GlobalStock_DELETE(string strUrlExtention)
        {
            globalStock_Result oResult = new globalStock_Result();
            IRestResponse response = null;

            string strUrl = SPoCC_GlobalStock_getURL(strUrlExtention);

            try
            {

                RestRequest request = new RestRequest();

                request.Resource = strUrl;
                request.Method = Method.DELETE;
                request.RequestFormat = DataFormat.Json;

                response = Execute(request, SPoCC_Endpunkt.globalStock);
                oResult.iStatusCode = response.StatusCode;
                oResult.strContent = getGlobalStock_Result_Content(response.Content.ToString());

                if (response.StatusCode == HttpStatusCode.OK)
                {
                    oResult.bSuccess = true;
                }
            }
            catch (Exception ex)
            {
                oResult.oException = ex;
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.InnerException?.ToString());
                }
                throw wex;
            }

            return oResult;
        }


        /// <summary>
        /// Joins the globalStock base, an optional _test suffix and the extension with its leading
        /// slashes removed, so "/api/channels" and "api/channels" give the same result; with
        /// m_bTest true this yields "globalStock_test/api/channels", which RestSharp resolves
        /// against the base URL set in Execute.
        /// </summary>
        private string SPoCC_GlobalStock_getURL(string strUrlExtention)
        {
            string strUrl = m_strResourceBase_globalStock + (m_bTest ? "_test" : "") + "/" + strUrlExtention.TrimStart('/');

            return strUrl;
        }

        /// <summary>
        /// Maps a null, empty or exactly "[]" body to null and returns any other body unchanged, so
        /// callers can treat strContent != null as "there is data"; a body such as "[ ]" or "{}"
        /// still passes through.
        /// </summary>
        private static string getGlobalStock_Result_Content(string strResponseContent)
        {
            string strContent = null;

            if (strResponseContent != null)
            {
                if (strResponseContent.Length > 0)
                {
                    if (strResponseContent != "[]")
                    {
                        strContent = strResponseContent;
                    }
                }
            }

            return strContent;
        }
        /// <summary>
        /// Returns the message field of a body beginning literally with {"message":; a space after
        /// the brace or a different first key gives null, and any deserialization failure is
        /// swallowed and also yields null.
        /// </summary>
        private static string getGlobalStock_Result_Content_Message(string strResultContent)
        {
            string strMessage = null;

            if (strResultContent != null)
            {
                if (strResultContent.Length > 0)
                {
                    if (strResultContent != "[]")
                    {
                        if (strResultContent.StartsWith("{\"message\":"))
                        {
                            try
                            {
                                globalStock_RestReponse_Content oResponse = JsonConvert.DeserializeObject<globalStock_RestReponse_Content>(strResultContent);

                                strMessage = oResponse.message;
                            }
                            catch (Exception)
                            {

                            }
                        }
                    }
                }
            }

            return strMessage;
        }

        #endregion
        #region articleChannels
        /// <summary>
        /// POST an ../articleChannels/{retailerID}
        /// </summary>
        /// <param name="listArticleChannels"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_articleChannels_POST(List<articleChannel> listArticleChannels)
        {
            // The discarded result means a false return cannot be told apart between status 0 and
            // an HTTP error.
            globalStock_Result oResult = null;
            return SPoCC_GlobalStock_articleChannels_POST(listArticleChannels, ref oResult);
        }
        /// <summary>
        /// POST an ../articleChannels/{retailerID}
        /// </summary>
        /// <param name="listArticleChannels"></param>
        /// <param name="oResult"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_articleChannels_POST(List<articleChannel> listArticleChannels, ref globalStock_Result oResult)
        {
            oResult = null;

            // The list is sent as a JSON array to /api/articleChannels/{retailer}; an empty list
            // is still posted.
            oResult = SPoCC_GlobalStock_POST("/api/articleChannels/" + m_strRetailerId, listArticleChannels);
            return oResult.bSuccess;
        }
        #endregion
        #region articleData
        /// <summary>
        /// POST an ../articleData/{retailerID}
        /// </summary>
        /// <param name="listArticle"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_articleData_POST(List<postArticleReqBody> listArticle)
        {
            // Wrapper that drops the detailed result and returns only the success flag.
            globalStock_Result oResult = null;
            return SPoCC_GlobalStock_articleData_POST(listArticle, ref oResult);
        }
        /// <summary>
        /// POST an ../articleData/{retailerID}
        /// </summary>
        /// <param name="listArticle"></param>
        /// <param name="oResult"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_articleData_POST(List<postArticleReqBody> listArticle, ref globalStock_Result oResult)
        {
            oResult = null;

            // The whole list goes out in one request body; no batching or size limit is applied
            // here.
            oResult = SPoCC_GlobalStock_POST("/api/articleData/" + m_strRetailerId, listArticle);
            return oResult.bSuccess;
        }
        /// <summary>
        /// DELETE /api/articleData/{retailerID}
        /// </summary>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_articleData_DELETE()
        {
            globalStock_Result oResult = null;
            // 0 is the sentinel for "no single article": the full overload turns it into the /full
            // path.
            return SPoCC_GlobalStock_articleData_DELETE(ref oResult, 0);        // Action: DELETE  =  Delete all existing article data
        }
        /// <summary>
        /// DELETE /api/articleData/{retailerID}
        /// </summary>
        /// <param name="oResult"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_articleData_DELETE(ref globalStock_Result oResult)
        {
            // Forwards 0, so this overload also targets the /full path while exposing the result.
            return SPoCC_GlobalStock_articleData_DELETE(ref oResult, 0);
        }
        /// <summary>
        /// DELETE /api/articleData/{retailerID}/{articleId}
        /// </summary>
        /// <param name="iArticleId"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_articleData_DELETE(int iArticleId)
        {
            globalStock_Result oResult = null;
            // Any id of 0 or below reaches the full overload and also selects the /full path,
            // because only a positive id produces a single-article segment.
            return SPoCC_GlobalStock_articleData_DELETE(ref oResult, iArticleId);
        }
        /// <summary>
        /// DELETE /api/articleData/{retailerID}/{articleId}
        /// </summary>
        /// <param name="oResult"></param>
        /// <param name="iArticleId"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_articleData_DELETE(ref globalStock_Result oResult, int iArticleId)
        {
            // Cleared first so that an exception leaves the caller's variable null.
            oResult = null;

            // Retailer 42 with id 7 gives /api/articleData/42/7; with id 0 or less it gives
            // /api/articleData/42/full.
            oResult = SPoCC_GlobalStock_DELETE("/api/articleData/" + m_strRetailerId + (iArticleId > 0 ? "/" + iArticleId.ToString() : "/full"));
            if (oResult.bSuccess && oResult.strContent != null)
            {
                /*
                Added/Changed/Deleted {
                  updateCounter: 10,
                  translations: { added: 0, changed: 0, deleted: 0 },
                  tradeitems: { added: 0, changed: 0, deleted: 0 },
                  articleChannels: { added: 10, changed: 0, deleted: 0 },
                  alternativeEans: { added: 0, changed: 0, deleted: 0 },
                  eans: { added: 9, changed: 0, deleted: 0 },
                  votings: { added: 0, changed: 0, deleted: 0 },
                  hierarchy: { added: 0, changed: 0, deleted: 0 },
                  tradeitemLinks: { added: 0, changed: 0, deleted: 0 },
                  orderableTradeitems: { added: 0, changed: 0, deleted: 0 },
                  orderableTradeItemLinks: { added: 0, changed: 0, deleted: 0 },
                  imprintIds: { added: 0, changed: 0, deleted: 0 },
                  imprintKeys: { added: 0, changed: 0, deleted: 0 },
                  skuGroups: { added: 0, updated: 0, deleted: 0 },
                  skuGroupArticles: { added: 0, deleted: 0 },
                  skuGroupLinks: { added: 0, deleted: 0 },
                  inStoreItems: { added: 0, deleted: 0 },
                  articles: { added: 10, changed: 0, deleted: 0 }
                }
                */


            }

            // The counter object in the reply is not read; success is decided by status 200 alone,
            // and the reply stays available in oResult.strContent.
            return oResult.bSuccess;
        }

        /// <summary>
        /// GET /api/articleDataUniversal/listByIds/{retailerID}
        /// </summary>
        /// <param name="oResult"></param>
        /// <param name="listArticleIds">Liste von articleIds in diesem Artikelstamm-Konto ( im SPoCC WEB Portal in "Customer ID" angezeigt)</param>
        /// <returns>Antwort des SPoCC Webservices</returns>
        public List<getArticleDataUniversal> SPoCC_GlobalStock_articleData_GET_listByIds(ref globalStock_Result oResult, List<int> listArticleIds, int iStoreNumber)
        {
            // Cleared before the request so an exception leaves the caller's variable null.
            oResult = null;

            List<getArticleDataUniversal> listArticles = null;

            // ../api/articleDataUniversal/listByIds/{retailerID}?custArtIds=24054488&custArtIds=24054489&custArtIds=24061002
            string strQuantifier = "?";
            // listArticleIds must not be null; the foreach below would throw before any request is
            // built.
            string strUrl = "/api/articleDataUniversal/listByIds/" + m_strRetailerId;
            // The separator starts as "?" and switches to "&" after the first id, so ids 5 and 7
            // give "?custArtIds=5&custArtIds=7"; duplicates are sent twice.
            foreach (int iCustId in listArticleIds)
            {
                strUrl = strUrl + strQuantifier + "custArtIds=" + iCustId.ToString();
                if (strQuantifier == "?")
                {
                    strQuantifier = "&";
                }
            }
            // &storeNumber=2675
            if (iStoreNumber > 0)
            {
                // Uses whatever separator is current: with no ids the store becomes the first
                // query parameter ("?storeNumber=9"), otherwise it is appended with "&"; a store
                // number of 0 or below is left out.
                strUrl = strUrl + strQuantifier + "storeNumber=" + iStoreNumber.ToString();
            }


            // An empty id list with store 0 requests the bare listByIds path with no query string
            // at all.
            oResult = SPoCC_GlobalStock_GET(strUrl);
            if (oResult.bSuccess && oResult.strContent != null)
            {
                // Deserialized straight from strContent, which is only non-null for a 200 reply
                // with a body other than empty or "[]".
                listArticles = JsonConvert.DeserializeObject<List<getArticleDataUniversal>>(oResult.strContent);
            }

            return listArticles;
        }

        #endregion
        #region assistantData
        /// <summary>
        /// Sendet ein AssistantData-Objekt an den SPoCC_WEBSERVICE /api/assistantData/{retailerID}
        /// </summary>
        /// <param name="oAssistantPostReqRetailer"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_assistantData_POST(assistantPostReqRetailer oAssistantPostReqRetailer)
        {
            // Wrapper that hides the globalStock_Result and returns only the success flag.
            globalStock_Result oResult = null;
            return SPoCC_GlobalStock_assistantData_POST(oAssistantPostReqRetailer, ref oResult);
        }
        /// <summary>
        /// Sendet ein AssistantData-Objekt an den SPoCC_WEBSERVICE /api/assistantData/{retailerID}
        /// </summary>
        /// <param name="oAssistantPostReqRetailer"></param>
        /// <param name="oResult"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_assistantData_POST(assistantPostReqRetailer oAssistantPostReqRetailer, ref globalStock_Result oResult)
        {
            oResult = null;

            // The assistant object is posted as is to /api/assistantData/{retailer}.
            oResult = SPoCC_GlobalStock_POST("/api/assistantData/" + m_strRetailerId, oAssistantPostReqRetailer);
            return oResult.bSuccess;
        }

        /// <summary>
        /// Holt sich über den SPoCC-Webservice die Assistenten-Ressourcen der Ersatzebene (Global Stock)
        /// </summary>
        /// <returns>Gibt die Liste vom Typ getAssistantData zurück, ist der Result.bSuccess false, dann wird NULL zurück gegeben</returns>
        public List<getAssistantData> SPoCC_GlobalStock_assistantData_GET()
        {
            globalStock_Result oAssistentData = null;

            // A null return covers both a failed call and a 200 reply with an empty list.
            List<getAssistantData> listAssistantData = SPoCC_GlobalStock_assistantData_GET(ref oAssistentData);
            return listAssistantData;
        }
        /// <summary>
        /// Holt sich über den SPoCC-Webservice die Assistenten-Ressourcen der Ersatzebene (Global Stock)
        /// </summary>
        /// <param name="oResult">Antwort des Endpunktes im Objekt globalStock_Result</param>
        /// <returns>Gibt die Liste vom Typ getAssistantData zurück, ist der Result.bSuccess false, dann wird NULL zurück gegeben</returns>
        public List<getAssistantData> SPoCC_GlobalStock_assistantData_GET(ref globalStock_Result oResult)
        {
            oResult = null;

            List<getAssistantData> listAD = null;
            // GET and POST share the same retailer-scoped path; only the method differs.
            oResult = SPoCC_GlobalStock_GET("/api/assistantData/" + m_strRetailerId);
            if (oResult.bSuccess && oResult.strContent != null)
            {
                listAD = JsonConvert.DeserializeObject<List<getAssistantData>>(oResult.strContent);
            }

            return listAD;
        }

        #endregion
        #region priceData

        /// <summary>
        /// Setzt das POST an priceData/{retailerID} ab
        /// </summary>
        /// <param name="oPriceBody"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_priceData_POST(postPriceDataBody oPriceBody)
        {
            globalStock_Result oResult = null;
            // The result is discarded; only bSuccess, true for status 200, is returned.
            return SPoCC_GlobalStock_priceData_POST(oPriceBody, ref oResult);
        }
        /// <summary>
        /// Setzt das POST an priceData/{retailerID} ab
        /// </summary>
        /// <param name="oPriceBody"></param>
        /// <param name="oResult"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_priceData_POST(postPriceDataBody oPriceBody, ref globalStock_Result oResult)
        {
            oResult = null;

            // One postPriceDataBody per call, sent to /api/priceData/{retailer}.
            oResult = SPoCC_GlobalStock_POST("/api/priceData/" + m_strRetailerId, oPriceBody);
            return oResult.bSuccess;
        }
        #endregion
        #region productGroups
        /// <summary>
        /// POST an ../productGroups/{retailerId}
        /// </summary>
        /// <param name="listProductGroups"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_productGroups_POST(List<ProductGroup> listProductGroups)
        {
            globalStock_Result oResult = null;
            // Forwards with a throwaway result.
            return SPoCC_GlobalStock_productGroups_POST(listProductGroups, ref oResult);
        }
        /// <summary>
        /// POST an ../productGroups/{retailerId}
        /// </summary>
        /// <param name="listProductGroups"></param>
        /// <param name="oResult"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_productGroups_POST(List<ProductGroup> listProductGroups, ref globalStock_Result oResult)
        {
            oResult = null;

            // The product-group list goes out as one JSON array.
            oResult = SPoCC_GlobalStock_POST("/api/productGroups/" + m_strRetailerId, listProductGroups);
            return oResult.bSuccess;
        }
        /// <summary>
        /// Erfragt die vorhandenen Warengruppen eines Events/ einer Filiale
        /// </summary>
        /// <returns></returns>
        public List<ProductGroup> SPoCC_GlobalStock_productGroups_GET()
        {
            globalStock_Result oResult = null;
            // Forwards with a throwaway result; null means failure or no groups.
            return SPoCC_GlobalStock_productGroups_GET(ref oResult);
        }
        /// <summary>
        /// Erfragt die vorhandenen Warengruppen eines Events/ einer Filiale
        /// </summary>
        /// <param name="oResult"></param>
        /// <returns></returns>
        public List<ProductGroup> SPoCC_GlobalStock_productGroups_GET(ref globalStock_Result oResult)
        {
            oResult = null;

            List<ProductGroup> listPG = null;
            // Reads the same path the POST writes to, so a POST followed by this GET returns what
            // the server stored for the retailer.
            oResult = SPoCC_GlobalStock_GET("/api/productGroups/" + m_strRetailerId);
            if (oResult.bSuccess && oResult.strContent != null)
            {
                // Deserialized only when the helper produced non-null content, i.e. a 200 reply
                // with a non-empty, non-"[]" body.
                listPG = JsonConvert.DeserializeObject<List<ProductGroup>>(oResult.strContent);
            }
            return listPG;
        }
        #endregion
        #region retailerStock
        /// <summary>
        /// Setzt das POST an retailerStock/{datum}/{retailerID} ab
        /// </summary>
        /// <param name="cRetailerStock"></param>
        /// <returns></returns>
        public bool SPoCC_POSTretailerStock(postRetailerStockBody cRetailerStock)
        {
            globalStock_Result oResult = null;
            // Uses DateTime.Now, the local machine date, which the DateTime overload formats as
            // yyyyMMdd.
            return SPoCC_GlobalStock_stockData_POST(cRetailerStock, DateTime.Now, ref oResult);
        }
        /// <summary>
        /// Setzt das POST an retailerStock/{datum}/{retailerID} ab
        /// </summary>
        /// <param name="cRetailerStock"></param>
        /// <param name="strISODate"></param>
        /// <returns></returns>
        public bool SPoCC_POSTretailerStock(postRetailerStockBody cRetailerStock, string strISODate)
        {
            globalStock_Result oResult = null;
            // strISODate is inserted into the path exactly as given, whereas the DateTime
            // overloads produce yyyyMMdd; no conversion or validation happens on this path.
            return SPoCC_GlobalStock_stockData_POST(cRetailerStock, strISODate, ref oResult);
        }
        /// <summary>
        /// Setzt das POST an retailerStock/{datum}/{retailerID} ab
        /// </summary>
        /// <param name="oStockBody"></param>
        /// <param name="dtDatum"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_stockData_POST(postRetailerStockBody oStockBody, DateTime dtDatum)
        {
            globalStock_Result oResult = null;
            // Forwards with a throwaway result.
            return SPoCC_GlobalStock_stockData_POST(oStockBody, dtDatum, ref oResult);
        }
        /// <summary>
        /// Setzt das POST an retailerStock/{datum}/{retailerID} ab
        /// </summary>
        /// <param name="oStockBody"></param>
        /// <param name="dtDatum"></param>
        /// <param name="oResult"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_stockData_POST(postRetailerStockBody oStockBody, DateTime dtDatum, ref globalStock_Result oResult)
        {
            // yyyyMMdd pads month and day to two digits, so month 5 and day 3 end the string in
            // 0503; the time of day is dropped.
            return SPoCC_GlobalStock_stockData_POST(oStockBody, dtDatum.ToString("yyyyMMdd"), ref oResult);
        }
        /// <summary>
        /// Setzt das POST an retailerStock/{datum}/{retailerID} ab
        /// </summary>
        /// <param name="oStockBody"></param>
        /// <param name="strDatumyyyyMMdd"></param>
        /// <param name="oResult"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_stockData_POST(postRetailerStockBody oStockBody, string strDatumyyyyMMdd, ref globalStock_Result oResult)
        {
            oResult = null;

            // Path order is date first, then retailer: /api/retailerStock/{yyyyMMdd}/{retailer}.
            oResult = SPoCC_GlobalStock_POST("/api/retailerStock/" + strDatumyyyyMMdd + "/" + m_strRetailerId, oStockBody);
            return oResult.bSuccess;
        }

        public bool SPoCC_GlobalStock_stockData_DELETE()
        {
            globalStock_Result oResult = null;
            // 0 means no store, so the retailer-level path without a store segment is deleted.
            return SPoCC_GlobalStock_stockData_DELETE(ref oResult, 0);
        }
        public bool SPoCC_GlobalStock_stockData_DELETE(ref globalStock_Result oResult)
        {
            // Forwards 0 and therefore targets the retailer-level path.
            return SPoCC_GlobalStock_stockData_DELETE(ref oResult, 0);
        }
        public bool SPoCC_GlobalStock_stockData_DELETE(int iStoreId)
        {
            globalStock_Result oResult = null;
            // Forwards the store id; an id of 0 or below behaves like the parameterless overload.
            return SPoCC_GlobalStock_stockData_DELETE(ref oResult, iStoreId);
        }
        public bool SPoCC_GlobalStock_stockData_DELETE(ref globalStock_Result oResult, int iStoreId)
        {
            oResult = null;

            // A positive store id adds /{store}; otherwise the path is
            // /api/retailerStock/{retailer}, without the date segment the POST uses.
            oResult = SPoCC_GlobalStock_DELETE("/api/retailerStock/" + m_strRetailerId + (iStoreId > 0 ? "/" + iStoreId.ToString() : ""));
            if (oResult.bSuccess && oResult.strContent != null)
            {
            }
            // Success is status 200 alone; the reply body is not inspected.
            return oResult.bSuccess;
        }
        #endregion
        #region storeData.
        /// <summary>
        /// POST /api/storeData/{retailerID}
        /// Sendet die Kassen- bzw. Filialkennungen des Einzelhändlers.
        /// Mehrere POST-Bodies können mit verschiedenen Filialkennungen erstellt (max 100) werden
        /// </summary>
        /// <param name="listStoreData"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_storeData_POST(List<postStoreDataBody> listStoreData)
        {
            globalStock_Result oResult = null;
            // Forwards with a throwaway result.
            return SPoCC_GlobalStock_storeData_POST(listStoreData, ref oResult);
        }
        /// <summary>
        /// POST /api/storeData/{retailerID}
        /// Sendet die Kassen- bzw. Filialkennungen des Einzelhändlers.
        /// Mehrere POST-Bodies können mit verschiedenen Filialkennungen erstellt (max 100) werden
        /// </summary>
        /// <param name="listStoreData"></param>
        /// <param name="oResult"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_storeData_POST(List<postStoreDataBody> listStoreData, ref globalStock_Result oResult)
        {
            oResult = null;

            // The list is posted as one JSON array; the resource segment here is written StoreData
            // with a capital S.
            oResult = SPoCC_GlobalStock_POST("/api/StoreData/" + m_strRetailerId, listStoreData);
            return oResult.bSuccess;
        }
        /// <summary>
        /// Erfragt die Händler Kenner-Daten (aka Filialen-Konten )
        /// GET /api/storeData/{retailerID}
        /// </summary>
        /// <returns></returns>
        public getStoreDataBody SPoCC_GlobalStock_storeData_GET()
        {
            globalStock_Result oResult = null;
            // Forwards with a throwaway result.
            return SPoCC_GlobalStock_storeData_GET(ref oResult);
        }
        /// <summary>
        /// Erfragt die Händler Kenner-Daten (aka Filialen-Konten )
        /// GET /api/storeData/{retailerID}
        /// </summary>
        /// <param name="oResult"></param>
        /// <returns></returns>
        public getStoreDataBody SPoCC_GlobalStock_storeData_GET(ref globalStock_Result oResult)
        {
            oResult = null;

            getStoreDataBody oStoreDataBody = null;
            // Returns one getStoreDataBody object for the retailer, not a list.
            oResult = SPoCC_GlobalStock_GET("/api/storeData/" + m_strRetailerId);
            if (oResult.bSuccess && oResult.strContent != null)
            {
                oStoreDataBody = JsonConvert.DeserializeObject<getStoreDataBody>(oResult.strContent);
            }
            return oStoreDataBody;
        }
        /// <summary>
        /// Erfragt die Händler Filial-Daten zu der an ../{storeID} gesendeten  Kassenkennung bzw. Filialkennung des Einzelhändlers
        /// GET /api/storeData/{retailerID}/{storeID}
        /// </summary>
        /// <param name="iStoreId"></param>
        /// <returns></returns>
        public getStoreDataBody SPoCC_GlobalStock_storeData_GET(ref globalStock_Result oResult, int iStoreId)
        {
            // Cleared first so an exception leaves the caller's variable null.
            oResult = null;

            getStoreDataBody oStoreDataBody = null;
            // The store id is appended even when it is 0, unlike the retailerStock DELETE
            // overloads, which leave it out.
            oResult = SPoCC_GlobalStock_GET("/api/storeData/" + m_strRetailerId + "/" + iStoreId.ToString());
            if (oResult.bSuccess && oResult.strContent != null)
            {
                oStoreDataBody = JsonConvert.DeserializeObject<getStoreDataBody>(oResult.strContent);
            }
            return oStoreDataBody;
        }
        /// <summary>
        /// Löscht Filialkennung des Einzelhändlers am Global-Stock-Konto
        /// DELETE /api/storeData/{retailerID}/{storeID}
        /// </summary>
        /// <param name="iStoreId"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_storeData_DELETE(int iStoreId)
        {
            globalStock_Result oResult = null;
            // Forwards with a throwaway result.
            return SPoCC_GlobalStock_storeData_DELETE(ref oResult, iStoreId);
        }
        /// <summary>
        /// Löscht Filialkennung des Einzelhändlers am Global-Stock-Konto
        /// DELETE /api/storeData/{retailerID}/{storeID}
        /// </summary>
        /// <param name="iStoreId"></param>
        /// <param name="oResult"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_storeData_DELETE(ref globalStock_Result oResult, int iStoreId)
        {
            oResult = null;

            // Always includes the store segment, so a 0 id is sent as /0.
            oResult = SPoCC_GlobalStock_DELETE("/api/storeData/" + m_strRetailerId + "/" + iStoreId.ToString());
            if (oResult.bSuccess && oResult.strContent != null)
            {
            }
            return oResult.bSuccess;
        }


        #endregion
        #region supplierData
        /// <summary>
        /// POST /api/supplierData/{retailerID}
        /// </summary>
        /// <param name="listSupplierData"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_supplierData_POST(List<postSupplierDataBody> listSupplierData)
        {
            globalStock_Result oResult = null;
            // Forwards with a throwaway result.
            return SPoCC_GlobalStock_supplierData_POST(listSupplierData, ref oResult);
        }
        /// <summary>
        /// POST /api/supplierData/{retailerID}
        /// </summary>
        /// <param name="listSupplierData"></param>
        /// <param name="oResult"></param>
        /// <returns></returns>
        public bool SPoCC_GlobalStock_supplierData_POST(List<postSupplierDataBody> listSupplierData, ref globalStock_Result oResult)
        {
            oResult = null;

            // The supplier list goes out as one JSON array for the retailer.
            oResult = SPoCC_GlobalStock_POST("/api/supplierData/" + m_strRetailerId, listSupplierData);
            return oResult.bSuccess;
        }
        /// <summary>
        /// Erfragt die Hersteller/Lieferanten ohne Bezug zu einer Filialkennung/ - ID
        /// GET /api/supplierData/{retailerID}
        /// </summary>
        /// <returns></returns>
        public List<getSupplierDataBody> SPoCC_GlobalStock_supplierData_GET()
        {
            globalStock_Result oResult = null;
            // Forwards with a throwaway result.
            return SPoCC_GlobalStock_supplierData_GET(ref oResult);
        }
        /// <summary>
        /// Erfragt die Hersteller/Lieferanten ohne Bezug zu einer Filialkennung/ - ID
        /// GET /api/supplierData/{retailerID}
        /// </summary>
        /// <param name="oResult"></param>
        /// <returns></returns>
        public List<getSupplierDataBody> SPoCC_GlobalStock_supplierData_GET(ref globalStock_Result oResult)
        {
            oResult = null;

            List<getSupplierDataBody> listSupplierDataBody = null;
            // Same path as the POST; the reply is expected to be a JSON array.
            oResult = SPoCC_GlobalStock_GET("/api/supplierData/" + m_strRetailerId);
            if (oResult.bSuccess && oResult.strContent != null)
            {
                listSupplierDataBody = JsonConvert.DeserializeObject<List<getSupplierDataBody>>(oResult.strContent);
            }
            return listSupplierDataBody;
        }

        /// <summary>
        /// Chooses which stored token Execute sends: spocc_content_article prefers m_strToken,
        /// globalStock prefers m_strTokenGSuTS and ecc_wws_api prefers m_strTokenReserve, each
        /// falling back to another token when its own is blank. It does not change the URL.
        /// </summary>
        public enum SPoCC_Endpunkt
        {
            spocc_content_article,
            globalStock,
            ecc_wws_api
        }

        /// <summary>
        /// Values map one to one onto the searchCatType query value in SPOCC_GETcatalogsFilter; ALL
        /// leaves the parameter out.
        /// </summary>
        public enum CatType
        {
            ALL = 0,
            CUSTOM = 1,
            UNION = 2,
            GLOBAL = 3
        }

        /// <summary>
        /// ALL sends no filter, UNMAPPED sends onlyUnmapped=true and MAPPED sends
        /// onlyUnmapped=false.
        /// </summary>
        public enum onlyUnmapped
        {
            ALL = 0,
            UNMAPPED = 1,
            MAPPED = 2
        }

        /// <summary>
        /// The numbers are not sent directly: SPOCC_GETcatalogsFilter appends the matching digit 0
        /// to 3 after the season year, and all (-1) suppresses the season parameter.
        /// </summary>
        public enum seasonType
        {
            all = -1,
            yearround = 0,
            springsummer = 1,
            autumnwinter = 2,
            standard = 3
        }

        /// <summary>
        /// The availability query sends stockType=1 for this value and also for any other value
        /// cast into the enum.
        /// </summary>
        public enum stockType
        {
            immediately = 1
        }

        #endregion



        /* ==================================================================================================================================================================================================*/
        #region SPOCC-Webservice-Funktionen


        protected bool m_bTest = false;
        /// <summary>
        /// Checked in Execute only after a token was found, so with no token nothing is sent
        /// regardless of these switches.
        /// </summary>
        protected bool m_bExecuteRequests_GET = true;       // Ist dieser Wert false, dann erfolgt kein SPOCC_Request, sondern er endet innerhalb der Execute-Function
        /// <summary>
        /// The POST, DELETE and PATCH switches act like the GET switch: false makes Execute return
        /// an empty response with status 0, which callers treat as failure, not as an exception.
        /// </summary>
        protected bool m_bExecuteRequests_POST = true;
        protected bool m_bExecuteRequests_DELETE = true;
        protected bool m_bExecuteRequests_PATCH = true;
        /// <summary>
        /// Empty disables request and response logging; checkLogFileDir also resets it to empty
        /// when its directory cannot be created.
        /// </summary>
        protected string m_strLogFile = "";
        protected string m_strBaseUrl = "";               // "https://content-online.net/" wird aus der torvero.ini übergeben
        /// <summary>
        /// Appended to most global-stock paths without validation.
        /// </summary>
        protected string m_strRetailerId = "";
        /// <summary>
        /// The three tokens are decoded by Execute into Basic-auth user and password; which one is
        /// used depends on the SPoCC_Endpunkt passed in.
        /// </summary>
        protected string m_strToken = "";
        protected string m_strTokenGSuTS = "";
        protected string m_strTokenReserve = "";
        protected bool m_bDebugAusgaben = false;            // Zeige Debug-Ausgaben wenn true
        /// <summary>
        /// Default minWidth for the imagesForArticle paths when no width is passed.
        /// </summary>
        protected int m_iMinWidth = 961;
        /// <summary>
        /// Resource bases are the first path segment of each relative resource; test mode inserts
        /// _test right after them, either when the path is built or by string replacement of the
        /// base name.
        /// </summary>
        protected string m_strResourceBase_eccService = "spocc-content-article";
        protected string m_strResourceBase_globalStock = "globalStock";
        protected string m_strResourceBase_transactionService = "spocc.transactionService";
        protected string m_strResourceBase_ecc_wws_api = "ecc-wws-api";
        /// <summary>
        /// Overwritten by most non-helper requests with the HttpStatusCode name, e.g. "OK" or
        /// "NotFound", or "0" for the empty response of a request that was not sent.
        /// </summary>
        protected string m_strLastResonseStatusCode = "";
        /// <summary>
        /// Holds RestSharp's ErrorMessage for the last request, or the 200 body that a method did
        /// not accept as data.
        /// </summary>
        protected string m_strLastResonseErrorMessage = "";

        public bool bTest
        {
            get { return m_bTest; }
            set { m_bTest = value; }
        }
        public bool bExecuteRequests_GET
        {
            get { return m_bExecuteRequests_GET; }
            set { m_bExecuteRequests_GET = value; }
        }
        public bool bExecuteRequests_POST
        {
            get { return m_bExecuteRequests_POST; }
            set { m_bExecuteRequests_POST = value; }
        }
        public bool bExecuteRequests_DELETE
        {
            get { return m_bExecuteRequests_DELETE; }
            set { m_bExecuteRequests_DELETE = value; }
        }
        public bool bExecuteRequests_PATCH
        {
            get { return m_bExecuteRequests_PATCH; }
            set { m_bExecuteRequests_PATCH = value; }
        }
        /// <summary>
        /// Setting the path immediately tries to create its directory; on failure the stored path
        /// becomes empty, so reading it back shows whether logging is active.
        /// </summary>
        public string strLogFile
        {
            get { return m_strLogFile; }
            set { m_strLogFile = value; checkLogFileDir(); }
        }
        public bool bDebugAusgaben
        {
            get { return m_bDebugAusgaben; }
            set { m_bDebugAusgaben = value; }
        }
        public string strBaseUrl
        {
            get { return m_strBaseUrl; }
            set { m_strBaseUrl = value; }
        }
        public string strRetailerID
        {
            get { return m_strRetailerId; }
            set { m_strRetailerId = value; }
        }
        public string strToken
        {
            get { return m_strToken; }
            set { m_strToken = value; }
        }
        public string strTokenGSuTS
        {
            get { return m_strTokenGSuTS; }
            set { m_strTokenGSuTS = value; }
        }
        public string strTokenReserve
        {
            get { return m_strTokenReserve; }
            set { m_strTokenReserve = value; }
        }
        public string strResourceBase_eccService
        {
            get { return m_strResourceBase_eccService; }
            set { m_strResourceBase_eccService = value; }
        }
        public string strResourceBase_globalStock
        {
            get { return m_strResourceBase_globalStock; }
            set { m_strResourceBase_globalStock = value; }
        }
        public string strResourceBase_transactionService
        {
            get { return m_strResourceBase_transactionService; }
            set { m_strResourceBase_transactionService = value; }
        }
        public string strLastResponseStatusCode
        {
            get { return m_strLastResonseStatusCode; }
            set { m_strLastResonseStatusCode = value; }
        }
        public string strLastResponseErrorMessage
        {
            get { return m_strLastResonseErrorMessage; }
            set { m_strLastResonseErrorMessage = value; }
        }


        /// <summary>
        /// Repeats the field defaults and the default base URL; no token or retailer id is set, so
        /// every request returns an empty status-0 response until tokens are assigned.
        /// </summary>
        public SPoCCWebService()
        {
            m_bTest = false;
            m_bExecuteRequests_GET = true;
            m_bExecuteRequests_POST = true;
            m_bExecuteRequests_DELETE = true;
            m_bExecuteRequests_PATCH = true;
            m_strLogFile = "";
            m_strBaseUrl = "https://content-online.net/";
            m_strRetailerId = "";
            m_strToken = "";
            m_strTokenGSuTS = "";
            m_strTokenReserve = "";
            m_bDebugAusgaben = false;
        }

        public SPoCCWebService(string strIniFileName)
        {
            // An empty name means torvero.ini next to the executing assembly, not the working
            // directory.
            if (strIniFileName == "")
                strIniFileName = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "torvero.ini");

            // When the file is missing all settings fall back to defaults, but the DEBUG key below
            // is still read from the same path.
            if (File.Exists(strIniFileName))
            {
                // All keys come from the SPOCC section, with defaults equal to those of the
                // parameterless constructor.
                m_bTest = IniFile.ReadBool(strIniFileName, "SPOCC", "SPOCCTEST", false);
                m_bExecuteRequests_GET = IniFile.ReadBool(strIniFileName, "SPOCC", "SPOCCEXECUTEREQUESTS_GET", true);
                m_bExecuteRequests_POST = IniFile.ReadBool(strIniFileName, "SPOCC", "SPOCCEXECUTEREQUESTS_POST", true);
                m_bExecuteRequests_DELETE = IniFile.ReadBool(strIniFileName, "SPOCC", "SPOCCEXECUTEREQUESTS_DELETE", true);
                m_bExecuteRequests_PATCH = IniFile.ReadBool(strIniFileName, "SPOCC", "SPOCCEXECUTEREQUESTS_PATCH", true);
                m_strLogFile = IniFile.ReadString(strIniFileName, "SPOCC", "SPOCCLOGFILE", "");
                // The INI may replace the base URL; Execute turns it into a Uri on each request,
                // so an invalid value only fails when the first request is sent.
                m_strBaseUrl = IniFile.ReadString(strIniFileName, "SPOCC", "SPOCCBASEURL", "https://content-online.net/");
                m_strRetailerId = IniFile.ReadString(strIniFileName, "SPOCC", "SPOCCRETAILERID", "");
                m_strToken = IniFile.ReadString(strIniFileName, "SPOCC", "SPOCCTOKEN", "");
                m_strTokenGSuTS = IniFile.ReadString(strIniFileName, "SPOCC", "SPOCCTOKENGSUTS", "");
                m_strTokenReserve = IniFile.ReadString(strIniFileName, "SPOCC", "SPOCCTOKENRESERVE", "");
            }
            else
            {
                m_bTest = false;
                m_bExecuteRequests_GET = true;
                m_bExecuteRequests_POST = true;
                m_bExecuteRequests_DELETE = true;
                m_bExecuteRequests_PATCH = true;
                m_strLogFile = "";
                m_strBaseUrl = "https://content-online.net/";
                m_strRetailerId = "";
                m_strToken = "";
                m_strTokenGSuTS = "";
                m_strTokenReserve = "";
            }

            // Only the exact text JA enables debug message boxes; any other value, including
            // lowercase ja, disables them.
            if (IniFile.ReadString(strIniFileName, "SPOCC", "DEBUG", "NEIN") == "JA")
                m_bDebugAusgaben = true;
            else
                m_bDebugAusgaben = false;

            // Runs after m_strLogFile is loaded so a configured log directory is created up front.
            checkLogFileDir();
        }

        /// <summary>
        /// Leaves the execute switches, log file, reserve token and resource bases at their field
        /// initializer values; no log directory check runs because the log path stays empty.
        /// </summary>
        public SPoCCWebService(string strToken, string strTokenGSuTS, string strBaseURL, string strRetailerId, bool bTest = false, bool bDebugMeldungen = false)
        {
            m_bTest = bTest;
            m_strBaseUrl = strBaseURL;
            m_strRetailerId = strRetailerId;
            m_bDebugAusgaben = bDebugMeldungen;
            m_strToken = strToken;
            m_strTokenGSuTS = strTokenGSuTS;
        }

        /// <summary>
        /// Path.GetDirectoryName of a bare file name is empty, Directory.Exists("") is false and
        /// CreateDirectory("") throws, so the catch clears m_strLogFile: a log file must be given
        /// with a directory part to stay enabled.
        /// </summary>
        public void checkLogFileDir()
        {
            if (m_strLogFile != string.Empty)
            {
                if (!Directory.Exists(Path.GetDirectoryName(m_strLogFile)))
                {
                    try
                    {
                        Directory.CreateDirectory(Path.GetDirectoryName(m_strLogFile));
                    }
                    catch
                    {
                        m_strLogFile = "";
                    }
                }
            }
        }

        /// <summary>
        /// Default for the content-article calls, which therefore prefer m_strToken.
        /// </summary>
        private IRestResponse Execute(RestRequest request)
        {
            return Execute(request, SPoCC_Endpunkt.spocc_content_article);
        }

        /// <summary>
        /// Sends one request and returns the response. Picks the token for the endpoint, decodes it
        /// into Basic-auth user and password, and checks the per-method execute switches. An empty
        /// token or a switched-off method sends nothing and returns an empty RestResponse: status 0
        /// and empty content.
        /// </summary>
        private IRestResponse Execute(RestRequest request, SPoCC_Endpunkt EndPunkt)
        {
            string strUser = "";
            string strPassword = "";
            string strTokenAktuell = "";
            bool bExecute = false;
            // The client gets its base URL and authenticator only when a token is present;
            // otherwise it is never used.
            RestClient client = new RestClient();

            // Token je nach Endpunkt wählen, ist er leer, wird auf einen anderen Token ausgewichen
            if (EndPunkt == SPoCC_Endpunkt.spocc_content_article)
            {
                // Blankness is judged after Trim, so a token of only spaces counts as missing and
                // the fallback token is used.
                strTokenAktuell = m_strToken;
                if (strTokenAktuell.Trim().Length == 0)
                    strTokenAktuell = m_strTokenGSuTS;
            }
            else if (EndPunkt == SPoCC_Endpunkt.globalStock)
            {
                strTokenAktuell = m_strTokenGSuTS;
                if (strTokenAktuell.Trim().Length == 0)
                    strTokenAktuell = m_strToken;
            }
            else if (EndPunkt == SPoCC_Endpunkt.ecc_wws_api)
            {
                // The reserve token falls back to m_strToken, not to the global-stock token.
                strTokenAktuell = m_strTokenReserve;
                if (strTokenAktuell.Trim().Length == 0)
                    strTokenAktuell = m_strToken;
            }

            // bExecute stays false when no token is found, so a missing token also yields the
            // empty response even with every execute switch on.
            if (strTokenAktuell.Trim().Length != 0)
            {
                // m_strBaseUrl must be an absolute URI; the Uri constructor throws otherwise, and
                // that exception reaches the caller's catch block and is rethrown as a
                // WebException.
                client.BaseUrl = new Uri(m_strBaseUrl);

                // Der Token enthält base64url-kodiert "Benutzer:Passwort"
                byte[] bytesToken = UrlBase64.Decode(strTokenAktuell);
                // The decoded bytes are read as UTF-8 before being split at the first colon.
                string strTokenDecoded = Encoding.UTF8.GetString(bytesToken);
                int iDoppelpunkt = strTokenDecoded.IndexOf(":");
                // Example: a decoded "user:pw" has the colon at index 4, giving user "user" and
                // password "pw". Text without a colon, or starting with one, leaves both empty,
                // and an authenticator with empty credentials is still attached.
                if (iDoppelpunkt > 0 && iDoppelpunkt + 1 <= strTokenDecoded.Trim().Length)
                {
                    strUser = strTokenDecoded.Substring(0, iDoppelpunkt);
                    strPassword = strTokenDecoded.Substring(iDoppelpunkt + 1);
                }
                client.Authenticator = new HttpBasicAuthenticator(strUser, strPassword);

                // The request is logged before the execute switch is checked, so a suppressed
                // request still appears in the log, with no response entry after it.
                if (m_strLogFile != string.Empty)
                    schreibeLogFile_Request(ref client, ref request);

                switch (request.Method)
                {
                    case Method.GET:
                        {
                            bExecute = m_bExecuteRequests_GET;
                            break;
                        }
                    case Method.POST:
                        {
                            bExecute = m_bExecuteRequests_POST;
                            break;
                        }
                    case Method.DELETE:
                        {
                            bExecute = m_bExecuteRequests_DELETE;
                            break;
                        }
                    case Method.PATCH:
                        {
                            bExecute = m_bExecuteRequests_PATCH;
                            break;
                        }
                    // Methods without their own switch, such as PUT or HEAD, are always sent once
                    // a token exists.
                    default:
                        {
                            bExecute = true;
                            break;
                        }
                }
            }

            if (bExecute)
            {
                // RestSharp does not throw on HTTP error statuses; a 404 or 500 comes back as a
                // normal response here.
                IRestResponse response = client.Execute(request);

                // The response is logged before the error check, so a transport failure is written
                // to the log and then thrown.
                if (m_strLogFile != string.Empty)
                    schreibeLogFile_Response(ref response);

                // RestSharp reports network failures in ErrorException instead of throwing;
                // wrapping them in an ApplicationException makes the callers' catch blocks see
                // them, with the original failure as the inner exception.
                if (response.ErrorException != null)
                {
                    ApplicationException aex = new ApplicationException("Error retrieving response.  Check inner details for more info.", response.ErrorException);
                    if (m_bDebugAusgaben)
                    {
                        MessageBox.Show("Exception wird geworfen! " + response.ErrorException.ToString());
                    }
                    throw aex;
                }
                return response;
            }
            else
            {
                // Status 0 with empty content is how callers recognise that nothing was sent; this
                // case writes no response log entry.
                return new RestResponse();
            }
        }

        /// <summary>
        /// Every I/O error is swallowed, so a log problem never stops or alters a request.
        /// </summary>
        private void schreibeLogFile_Request(ref RestClient client, ref RestRequest request)
        {
            try
            {
                // Opens the file in append mode for each request, so entries accumulate across
                // runs.
                using (StreamWriter sw = new StreamWriter(m_strLogFile, true))
                {
                    // The 80-character line of # marks the start of each request block in the log.
                    sw.WriteLine(new string('#', 80));
                    sw.WriteLine(DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + " REQUEST:");
                    sw.WriteLine(string.Format("client.BaseUrl: {0}", client.BaseUrl));
                    sw.WriteLine(string.Format("request.Method: {0}", request.Method.ToString()));
                    sw.WriteLine(string.Format("request.Resource: {0}", request.Resource));
                    sw.WriteLine(string.Format("request.Parameters.Count: {0}", request.Parameters.Count.ToString()));
                    if (request.Parameters.Count > 0)
                    {
                        for (int i = 0; i < request.Parameters.Count; i++)
                        {
                            sw.WriteLine(string.Format("  request.Parameters[{0}].Name: {1}", i, request.Parameters[i].Name != null ? request.Parameters[i].Name : "<NULL>"));
                            string strValue = request.Parameters[i].Value != null ? request.Parameters[i].Value.ToString() : "<NULL>";
                            // The JSON body is recognised by its parameter name application/json
                            // and pretty-printed; text that does not parse as JSON is written
                            // unchanged.
                            if (strValue != string.Empty && strValue != "<NULL>" && request.Parameters[i].Name != null && request.Parameters[i].Name == "application/json")
                            {
                                try
                                {
                                    strValue = JToken.Parse(strValue).ToString(Formatting.Indented);
                                    // 31 spaces is the width of "  request.Parameters[0].Value: ",
                                    // so for one-digit indexes the continuation lines line up
                                    // under the first character of the value.
                                    strValue = strValue.Replace("\r\n", "\r\n" + new string(' ', 31));
                                }
                                catch
                                {
                                }
                            }
                            sw.WriteLine(string.Format("  request.Parameters[{0}].Value: {1}", i, strValue));
                        }
                    }
                    sw.WriteLine("");
                    sw.Close();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Writes status, error details and content of one response; a null response is logged as
        /// &lt;NULL&gt;, and any I/O error is swallowed.
        /// </summary>
        private void schreibeLogFile_Response(ref IRestResponse response)
        {
            try
            {
                using (StreamWriter sw = new StreamWriter(m_strLogFile, true))
                {
                    sw.WriteLine(DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + " RESPONSE:");
                    if (response != null)
                    {
                        sw.WriteLine(string.Format("  response.ResponseStatus: {0}", response.ResponseStatus.ToString()));
                        sw.WriteLine(string.Format("  response.StatusCode: {0}", response.StatusCode.ToString()));
                        sw.WriteLine(string.Format("  response.StatusDescription: {0}", response.StatusDescription != null ? response.StatusDescription : "<NULL>"));
                        sw.WriteLine(string.Format("  response.ErrorMessage: {0}", response.ErrorMessage != null ? response.ErrorMessage : "<NULL>"));
                        sw.WriteLine(string.Format("  response.ErrorException: {0}", response.ErrorException != null ? response.ErrorException.ToString() : "<NULL>"));
                        if (response.ErrorException != null)
                        {
                            sw.WriteLine(string.Format("  response.ErrorException.InnerException: {0}", response.ErrorException.InnerException != null ? response.ErrorException.InnerException.ToString() : "<NULL>"));
                        }
                        sw.WriteLine(string.Format("  response.ContentType: {0}", response.ContentType != null ? response.ContentType : "<NULL>"));
                        sw.WriteLine(string.Format("  response.ContentLength: {0}", response.ContentLength.ToString()));
                        // The body is written only when the reported ContentLength is above 0.
                        if (response.ContentLength > 0)
                        {
                            string strContent = response.Content != null ? response.Content : "<NULL>";
                            // Only bodies whose content type contains application/json are
                            // pretty-printed; other types are written raw.
                            if (strContent != string.Empty && strContent != "<NULL>" && response.ContentType != null && response.ContentType.Contains("application/json"))
                            {
                                try
                                {
                                    strContent = JToken.Parse(strContent).ToString(Formatting.Indented);
                                    // 20 spaces is the width of "  response.Content: ", so
                                    // indented JSON lines up under the first character of the
                                    // value.
                                    strContent = strContent.Replace("\r\n", "\r\n" + new string(' ', 20));
                                }
                                catch
                                {
                                }
                            }
                            sw.WriteLine(string.Format("  response.Content: {0}", strContent));
                        }
                        sw.WriteLine("");
                    }
                    else
                    {
                        sw.WriteLine("  response: <NULL>");
                        sw.WriteLine("");
                    }
                    sw.Close();
                }
            }
            catch
            {
            }
        }


        //Article_data_simple
       
        #region SPOCC GET ArticleData Simple

        public articleDataSimpleResponseList SPoCC_GETarticleDataSimpleByEanAll(string strEAN)
        {
            // Accepts EANs of 12 to 14 characters after trimming and returns null without a
            // request for any other length.
            if (strEAN.Trim().Length < 12 || strEAN.Trim().Length > 14)
                return null;

            // The URL starts with the content-article base; SPOCC_articleDataSimple inserts _test
            // after it when m_bTest is set.
            string strUrl = m_strResourceBase_eccService + "/api/articleDataSimple/byEanAll/" + strEAN;
            return SPOCC_articleDataSimple(strUrl);
        }

        public articleDataSimpleResponseList SPoCC_GETarticleDataSimpleByEan(string strEAN)
        {
            return SPoCC_GETarticleDataSimpleByEan(strEAN, "");
        }

        public articleDataSimpleResponseList SPoCC_GETarticleDataSimpleByEan(string strEAN, string strSuGln)
        {
            // strSuGln is optional: empty passes, otherwise it must be exactly 13 characters after
            // trimming.
            if (strEAN.Trim().Length < 12 || strEAN.Trim().Length > 14 || (strSuGln.Trim().Length != 0 && strSuGln.Trim().Length != 13))
                return null;

            string strUrl = m_strResourceBase_eccService + "/api/articleDataSimple/byEan/" + strEAN;
            if (strSuGln.Trim().Length != 0)
                strUrl = strUrl + "/" + strSuGln;
            return SPOCC_articleDataSimple(strUrl);
        }

        public articleDataSimpleResponseList SPoCC_GETarticleDataSimpleSuFab(string strSuGln, string strFab)
        {
            // The supplier GLN must be exactly 13 characters and the manufacturer number
            // non-blank, otherwise null is returned without a request.
            if (strSuGln.Trim().Length != 13 || strFab.Trim().Length == 0)
                return null;

            if (strFab.Contains("/"))
                strFab = strFab.Replace("/", "");

            string strUrl = m_strResourceBase_eccService + "/api/articleDataSimple/bySuFab/" + strSuGln + "/" + strFab;
            return SPOCC_articleDataSimple(strUrl);
        }

        /// <summary>
        /// Pattern shared by most content-article GET helpers: rewrite the base for test mode, send
        /// with the content token, record status and error, and deserialize only a 200 body that is
        /// neither empty nor "[]".
        /// </summary>
        private articleDataSimpleResponseList SPOCC_articleDataSimple(string strUrl)
        {
            articleDataSimpleResponseList oArticleDataSimpleResponseList = null;
            IRestResponse response = null;

            // String.Replace changes every occurrence of the base name in the URL, not only the
            // leading segment.
            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_eccService, m_strResourceBase_eccService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;

                response = Execute(request);
                // HttpStatusCode.ToString gives the enum name such as "OK" or "NotFound", or "0"
                // for the empty response of a request that was not sent.
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                // Set from RestSharp first; the else branch may replace it with the body text.
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]" )
                {
                    // für die Deseralisation muss die json-Nachricht an den root node article gedreht werden  article: [...Response des Webservices....]
                    string strContent = response.Content;
                    // Json.NET accepts the unquoted key, so a reply "[{...},{...}]" becomes
                    // "{article:[{...},{...}]}" and fills the article array of the response list.
                    strContent = "{article:" + strContent + "}";
                    oArticleDataSimpleResponseList = JsonConvert.DeserializeObject<articleDataSimpleResponseList>(strContent);
                }
                else
                {
                    // With status 200 this branch is reached only when the body is empty or
                    // exactly "[]", so the stored message is "[]", which marks "no hits" as
                    // opposed to a failed call.
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                // The wrapped exception keeps the original message and inner exception; a null
                // body from RestSharp would surface here as a NullReferenceException turned into a
                // WebException.
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oArticleDataSimpleResponseList;
        }
        #endregion

        #region SPOCC Get_catalogs

        #region by GLN == Filter GLN , catalog name, changeDateFrom/Utc
        public catalogsResponseList SPOCC_GETcatalogsBySuGLN(string strGLN)
        {
            // Only a blank GLN is rejected; length is not checked here.
            if (strGLN.Trim().Length == 0)
                return null;

            string strUrl = m_strResourceBase_eccService + "/api/catalogs/bySuGln/" + strGLN;
            // Reply is wrapped under the root catalog before deserialization.
            return SPOCC_catalogs(strUrl);
        }

        public catalogFilterResponseList SPOCC_GETcatalogsFilterbySuGLN(string strSuGLN)
        {
            // The UTC flag is true but has no effect, because no date is passed.
            return SPOCC_GETcatalogsFilter(strSuGLN, "", "", true, CatType.ALL, "", seasonType.all, false);
        }

        public catalogFilterResponseList SPOCC_GETcatalogFilterbyCatalogName(string strKatalogName)
        {
            // Catalog name is sent as searchCat, which matches catalogs whose name contains the
            // text.
            return SPOCC_GETcatalogsFilter("", strKatalogName, "", true, CatType.ALL, "", seasonType.all, false);
        }

        public catalogFilterResponseList SPOCC_GETcatalogFilterbyChangeDateFrom(string strChangeDateFromANSII)
        {
            // A local-time filter: the date goes out as changeDateFrom because bUtc is false.
            return SPOCC_GETcatalogsFilter("", "", strChangeDateFromANSII, false, CatType.ALL, "", seasonType.all, false);
        }
        public catalogFilterResponseList SPOCC_GETcatalogFilterbyChangeDateFrom(DateTime dtChangeDateFrom)
        {
            // Routes through the DateTime overload, which drops the time of day.
            return SPOCC_GETcatalogsFilter("", "", dtChangeDateFrom, false, CatType.ALL, "", seasonType.all, false);
        }

        public catalogFilterResponseList SPOCC_GETcatalogFilterbyChangeDateFromUtc(string strChangeDateFromANSIIUtc)
        {
            // Same as the local variant but sent as changeDateFromUtc with a trailing Z.
            return SPOCC_GETcatalogsFilter("", "", strChangeDateFromANSIIUtc, true, CatType.ALL, "", seasonType.all, false);
        }
        public catalogFilterResponseList SPOCC_GETcatalogFilterbyChangeDateFromUtc(DateTime dtChangeDateFromUtc)
        {
            return SPOCC_GETcatalogsFilter("", "", dtChangeDateFromUtc, true, CatType.ALL, "", seasonType.all, false);
        }

        /// <summary>
        /// Der Aufrufk überlädt die Funktion mit gleichem Namen und der DateTime als Parameter. Die DateTime wird in einen srting konvertiert
        /// </summary>
        /// <param name="strSuGLN"></param>
        /// <param name="strKatalogName"></param>
        /// <param name="dtChangeDateFrom"></param>
        /// <param name="bUtc"></param>
        /// <param name="enumCatType"></param>
        /// <param name="strSeasonYear"></param>
        /// <param name="enumSeasonType"></param>
        /// <param name="bSeasonExact"></param>
        /// <returns></returns>
        public catalogFilterResponseList SPOCC_GETcatalogsFilter(string strSuGLN, string strKatalogName, DateTime dtChangeDateFrom, bool bUtc, CatType enumCatType, string strSeasonYear, seasonType enumSeasonType, bool bSeasonExact)
        {
            string strChangeDateFrom = "";

            // DateTime.MinValue and MaxValue mean "no date" and produce an empty string, which the
            // string overload ignores.
            if(dtChangeDateFrom == DateTime.MinValue || dtChangeDateFrom == DateTime.MaxValue)
                strChangeDateFrom = "";
            else
                strChangeDateFrom    = dtChangeDateFrom.Year.ToString() + dtChangeDateFrom.Month.ToString().PadLeft(2, '0') + dtChangeDateFrom.Day.ToString().PadLeft(2, '0');

            // Otherwise the date is written as yyyyMMdd with padded month and day, e.g. month 3
            // day 9 ending in 0309.
            return SPOCC_GETcatalogsFilter(strSuGLN, strKatalogName, strChangeDateFrom, bUtc, enumCatType, strSeasonYear, enumSeasonType, bSeasonExact);
        }

        public catalogFilterResponseList SPOCC_GETcatalogsFilter(string strSuGLN, string strKatalogName, string strChangeDateFromANSII, bool bUtc, CatType enumCatType, string strSeasonYear, seasonType enumSeasonType, bool bSeasonExact)
        {
            // API-Aufruf
            // https://content-online.net/api/catalogs/filter? {Parameter1} = { Wert-Von-Parameter1 }& {Parameter2} = { Wert-Von-Parameter2 }
            // Anwendungsbeispiel:
            // https://content-online.net/spocc-content-article/api/catalogs/filter?suGln=4260393610010&searchCat=cat&searchCatType=CUSTOM&seasonFrom=20182&changeDateFrom=2021-03-01T00%3A00%3A00
            // https://content-online.net/api/catalogs/filter?suGln=4000241266418&changeDateFrom=2021-08-19T09%3A25%3A11&searchCat=cat&searchCatType=CUSTOM&seasonFrom=20213

            string strUrl = m_strResourceBase_eccService + "/api/catalogs/filter?";


            // suGln - supplierGLN (Global Location Number) der Lieferantennummer
            if (strSuGLN.Trim().Length != 0)
                strUrl = strUrl + "suGln=" + strSuGLN;

            // searchCat -  The results will contain items where the keyword you seearch for appears in the catalog name.
            if (strKatalogName.Trim().Length != 0)
            {
                // Each parameter block adds "&" only when an earlier parameter was written, so the
                // query never starts with a separator.
                if (strSuGLN.Trim().Length != 0)
                    strUrl = strUrl + "&";
                strUrl = strUrl + "searchCat=" + strKatalogName;
            }
                

            // searchCatType -   if present, only CUSTOM, UNION or GLOBAL catalogs are returned instead of ambiguous result. (optional)
            if (enumCatType != CatType.ALL)
            {
                // searchCatType is sent only for CUSTOM, UNION or GLOBAL; the switch writes the
                // enum name as the value.
                if ((strSuGLN.Trim().Length != 0) || (strKatalogName.Trim().Length != 0))
                    strUrl = strUrl + "&";

                strUrl = strUrl + "searchCatType=";

                switch (enumCatType)
                {
                    case CatType.CUSTOM :
                        {
                            strUrl = strUrl + "CUSTOM";
                            break;
                        }
                    case CatType.UNION:
                        {
                            strUrl = strUrl + "UNION";
                            break;
                        }
                    case CatType.GLOBAL:
                        {
                            strUrl = strUrl + "GLOBAL";
                            break;
                        }
                }
            }
          

            // &seasonFrom / seasonExact - Saison (und Jahr) von-bis (bzw exakt) des Katalogs
            if ((strSeasonYear.Trim().Length != 0 && enumSeasonType != seasonType.all) || (strSeasonYear.Trim().Length == 0 && enumSeasonType == seasonType.standard))
            {
                // Season is sent when a year is given with any type other than all, or when no
                // year is given with standard. Example: year Y with springsummer and bSeasonExact
                // false gives seasonFrom=Y1; no year with standard gives seasonFrom=3.
                if ((strSuGLN.Trim().Length != 0 || strKatalogName.Trim().Length != 0 || enumCatType != CatType.ALL))
                    strUrl = strUrl + "&";

                // bSeasonExact picks seasonExact instead of seasonFrom; the value format is the
                // same.
                if(bSeasonExact)
                    strUrl = strUrl + "seasonExact=";
                else
                    strUrl = strUrl + "seasonFrom=";

                // Jahreszahl
                if(enumSeasonType != seasonType.standard)
                    strUrl = strUrl + strSeasonYear;

                // Saison
                switch (enumSeasonType)
                {
                    // The digit after the year is the enum's numeric value: 0 yearround, 1
                    // springsummer, 2 autumnwinter, 3 standard.
                    case seasonType.yearround:
                        {
                            strUrl = strUrl + "0";
                            break;
                        }
                    case seasonType.springsummer:
                        {
                            strUrl = strUrl + "1";
                            break;
                        }
                    case seasonType.autumnwinter:
                        {
                            strUrl = strUrl + "2";
                            break;
                        }
                    case seasonType.standard:
                        {
                            strUrl = strUrl + "3";     // EIne Saison wird NICHT mit geliefert
                            break;
                        }
                }
            }



            // &changeDateFrom - changeDate Von [dd.MM.yyyy]
            // &changeDateFromUtc- changeDate Von UTC Zeitzone [dd.MM.yyyy]
            // Mindestens 8 Stellen
            if (strChangeDateFromANSII.Trim().Length == 8)
            {
                // https://content-online.net/api/catalogs/filter?suGln=4260476990001&searchCat=bundesweit&searchCatType=UNION&changeDateFrom=2021-10-27T08%3A00%3A28
                // 20211027
                // 2021-10-27T08:00:00
                // 2021-10-27T08%3A00%3A00Z
                string strDatum = strChangeDateFromANSII.Substring(0, 4) + "-" + strChangeDateFromANSII.Substring(4, 2) + "-" + strChangeDateFromANSII.Substring(6, 2) + "T00%3A00%3A00";

                if ((strSuGLN.Trim().Length != 0 || strKatalogName.Trim().Length != 0 || enumCatType != CatType.ALL) || (strSeasonYear.Trim().Length != 0 && enumSeasonType != seasonType.all))
                    strUrl = strUrl + "&";

                // An 8-character yyyyMMdd becomes yyyy-MM-ddT00%3A00%3A00, i.e. midnight with
                // URL-encoded colons; with bUtc a Z is added and the key is changeDateFromUtc. Any
                // other length leaves the date out.
                if (!bUtc)
                    strUrl = strUrl + "changeDateFrom=" + strDatum;
                else
                    strUrl = strUrl + "changeDateFromUtc=" + strDatum + "Z";
            }


            // With no criteria at all the URL ends in "filter?" and is still sent.
            catalogFilterResponseList oCatalogsResponseList = SPOCC_catalogsFilter(strUrl);
            return oCatalogsResponseList;
        }
        #endregion

        #region by GTIN, (+changeDate))
        /// <summary>
        /// SPOCC_GETcatalogsItems: Überladung nur die GTIN wird übergeben
        /// </summary>
        /// <param name="strGTIN"></param>
        /// <returns></returns>
        public catalogItemResponseList SPOCC_GETcatalogsItemsByGTIN(string strGTIN)
        {
            // Accompanying 0 is passed explicitly; the 9-argument overload then sets bUtc true.
            return SPOCC_GETcatalogsItems(strGTIN, "", "", "", "", "", "", "", 0);
        }
        /// <summary>
        /// SPOCC_GETcatalogsItems: Überladung GTIN und changeDateFromANSII werden übergeben
        /// </summary>
        /// <param name="strGTIN"></param>
        /// <returns></returns>
        public catalogItemResponseList SPOCC_GETcatalogsItemsByGTIN(string strGTIN, string strChangeDateFromANSII)
        {
            // Because bUtc defaults to true further down, a date here is sent as
            // changeDateFromUtc.
            return SPOCC_GETcatalogsItems(strGTIN, "", "", "", "", "", "", strChangeDateFromANSII, 0);
        }
        public catalogItemResponseList SPOCC_GETcatalogsItemsByGTIN(string strGTIN, DateTime dtChangeDateFrom)
        {
            // There is no MinValue guard here: year 1 gives "10101", five characters, so the
            // 8-character test later drops the date; years below 1000 are likewise ignored.
            string strChangeDateFromANSII = dtChangeDateFrom.Year.ToString() + dtChangeDateFrom.Month.ToString().PadLeft(2, '0') + dtChangeDateFrom.Day.ToString().PadLeft(2, '0');
            return SPOCC_GETcatalogsItems(strGTIN, "", "", "", "", "", "", strChangeDateFromANSII, 0);
        }
        #endregion
        #region by ECCID
        /// <summary>
        /// SPOCC_GETcatalogsItems: Überladung nur die ECCID wird übergeben
        /// </summary>
        /// <param name="strECCID"></param>
        /// <returns></returns>
        public catalogItemResponseList SPOCC_GETcatalogsItemsByECCID(string strECCID)
        {
            // An ECCID alone passes validation because any non-blank ECCID is accepted.
            return SPOCC_GETcatalogsItems("", strECCID, "", "", "", "", "", "", 0);
        }
        /// <summary>
        /// SPOCC_GETcatalogsItems: Überladung ECCID und changeDateFromANSII werden übergeben
        /// </summary>
        /// <param name="strECCID"></param>
        /// <returns></returns>
        public catalogItemResponseList SPOCC_GETcatalogsItemsByECCID(string strECCID, string strChangeDateFromANSII)
        {
            // The date is added as a UTC filter alongside the ECCID.
            return SPOCC_GETcatalogsItems("", strECCID, "", "", "", "", "", strChangeDateFromANSII, 0);
        }
        public catalogItemResponseList SPOCC_GETcatalogsItemsByECCID(string strECCID, DateTime dtChangeDateFrom)
        {
            string strChangeDateFromANSII = dtChangeDateFrom.Year.ToString() + dtChangeDateFrom.Month.ToString().PadLeft(2, '0') + dtChangeDateFrom.Day.ToString().PadLeft(2, '0');
            return SPOCC_GETcatalogsItems("", strECCID, "", "", "", "", "", strChangeDateFromANSII, 0);
        }
        #endregion


        #region by Lieferant (suGla), Herstellernummer, ArtikelNr., (changeDateFrom)
        public catalogItemResponseList SPOCC_GETcatalogsItemsByMfGLN(string strSuGLN, string strMfGLN)
        {
            // Both GLNs are sent; a 13-character one of them is enough to pass the first
            // validation test.
            return SPOCC_GETcatalogsItems("", "", strSuGLN, strMfGLN, "", "", "", "", 0);
        }
        public catalogItemResponseList SPOCC_GETcatalogsItemsByMfGLN(string strSuGLN, string strMfGLN, string strChangeDateFromANSII)
        {
            return SPOCC_GETcatalogsItems("", "", strSuGLN, strMfGLN, "", "", "", strChangeDateFromANSII, 0);
        }
        public catalogItemResponseList SPOCC_GETcatalogsItemsByMfGLN(string strSuGLN, string strMfGLN, DateTime dtChangeDateFrom)
        {
            string strChangeDateFromANSII = dtChangeDateFrom.Year.ToString() + dtChangeDateFrom.Month.ToString().PadLeft(2, '0') + dtChangeDateFrom.Day.ToString().PadLeft(2, '0');
            return SPOCC_GETcatalogsItems("", "", strSuGLN, strMfGLN, "", "", "", strChangeDateFromANSII, 0);
        }
        #endregion
        #region by Lieferant (suGla), Lief-ArtikelNr. (changeDateFrom)
        public catalogItemResponseList SPOCC_GETcatalogsItemsBySuArticleNumber(string strSuGLN, string strSuArticleNumber)
        {
            // Supplier article numbers need a supplier or manufacturer GLN to pass validation.
            return SPOCC_GETcatalogsItems("", "", strSuGLN, "", strSuArticleNumber, "", "", "", 0);
        }
        public catalogItemResponseList SPOCC_GETcatalogsItemsBySuArticleNumber(string strSuGLN, string strSuArticleNumber, string strChangeDateFromANSII)
        {
            return SPOCC_GETcatalogsItems("", "", strSuGLN, "", strSuArticleNumber, "", "", strChangeDateFromANSII, 0);
        }
        public catalogItemResponseList SPOCC_GETcatalogsItemsBySuArticleNumber(string strSuGLN, string strSuArticleNumber, DateTime dtChangeDateFrom)
        {
            string strChangeDateFromANSII = dtChangeDateFrom.Year.ToString() + dtChangeDateFrom.Month.ToString().PadLeft(2, '0') + dtChangeDateFrom.Day.ToString().PadLeft(2, '0');
            return SPOCC_GETcatalogsItems("", "", strSuGLN, "", strSuArticleNumber, "", "", strChangeDateFromANSII, 0);
        }
        #endregion
        #region by Hersteller (mfGLN), ArtikelNr (changeDateFrom)
        public catalogItemResponseList SPOCC_GETcatalogsItemsByMfArticleNumber(string strSuGLN, string strMfArticleNumber)
        {
            // The first argument, though named strSuGLN, is placed in the mfGln slot, so no
            // supplier GLN is sent.
            return SPOCC_GETcatalogsItems("", "", "", strSuGLN, "", strMfArticleNumber, "", "", 0);
        }
        public catalogItemResponseList SPOCC_GETcatalogsItemsByMfArticleNumber(string strSuGLN, string strMfArticleNumber, string strChangeDateFromANSII)
        {
            return SPOCC_GETcatalogsItems("", "", "", strSuGLN, "", strMfArticleNumber, "", strChangeDateFromANSII, 0);
        }
        public catalogItemResponseList SPOCC_GETcatalogsItemsByMfArticleNumber(string strSuGLN, string strMfArticleNumber, DateTime dtChangeDateFrom)
        {
            string strChangeDateFromANSII = dtChangeDateFrom.Year.ToString() + dtChangeDateFrom.Month.ToString().PadLeft(2, '0') + dtChangeDateFrom.Day.ToString().PadLeft(2, '0');
            return SPOCC_GETcatalogsItems("", "", "", strSuGLN, "", strMfArticleNumber, "", strChangeDateFromANSII, 0);
        }
        #endregion
        #region by Lieferant (suGla), Sucheingabe (changeDateFrom)
        public catalogItemResponseList SPOCC_GETcatalogsItemsBySearchNumber(string strSuGLN, string strSearchNumber)
        {
            // The search number is sent together with the supplier GLN.
            return SPOCC_GETcatalogsItems("", "", strSuGLN, "", "", "", strSearchNumber, "", 0);
        }
        public catalogItemResponseList SPOCC_GETcatalogsItemsBySearchNumber(string strSuGLN, string strSearchNumber, string strChangeDateFromANSII)
        {
            return SPOCC_GETcatalogsItems("", "", strSuGLN, "", "", "", strSearchNumber, strChangeDateFromANSII, 0);
        }
        public catalogItemResponseList SPOCC_GETcatalogsItemsBySearchNumber(string strSuGLN, string strSearchNumber, DateTime dtChangeDateFrom)
        {
            string strChangeDateFromANSII = dtChangeDateFrom.Year.ToString() + dtChangeDateFrom.Month.ToString().PadLeft(2, '0') + dtChangeDateFrom.Day.ToString().PadLeft(2, '0');
            return SPOCC_GETcatalogsItems("", "", strSuGLN, "", "", "", strSearchNumber, strChangeDateFromANSII, 0);
        }
        #endregion
        #region by Hersteller (mfGLN), Sucheingabe (changeDateFrom)
        public catalogItemResponseList SPOCC_GETcatalogsItemsBySearchNumberMf(string strMfGLN, string strSearchNumber)
        {
            // Manufacturer-side search: the GLN goes into mfGln.
            return SPOCC_GETcatalogsItems("", "", "", strMfGLN, "", "", strSearchNumber, "", 0);
        }
        public catalogItemResponseList SPOCC_GETcatalogsItemsBySearchNumbeMf(string strMfGLN, string strSearchNumber, string strChangeDateFromANSII)
        {
            // Same as the manufacturer search but with a date; its name is spelled SearchNumbeMf.
            return SPOCC_GETcatalogsItems("", "", "", strMfGLN, "", "", strSearchNumber, strChangeDateFromANSII, 0);
        }
        public catalogItemResponseList SPOCC_GETcatalogsItemsBySearchNumberMf(string strMfGLN, string strSearchNumber, DateTime dtChangeDateFrom)
        {
            string strChangeDateFromANSII = dtChangeDateFrom.Year.ToString() + dtChangeDateFrom.Month.ToString().PadLeft(2, '0') + dtChangeDateFrom.Day.ToString().PadLeft(2, '0');
            return SPOCC_GETcatalogsItems("", "", "", strMfGLN, "", "", strSearchNumber, strChangeDateFromANSII, 0);
        }
        #endregion

        // SPOCC_GETcatalogsItems hat eine zusätzliche Überladung mit accompanying
        public catalogItemResponseList SPOCC_GETcatalogsItems(string strGTIN, string strECCID, string strSuGLN, string strMfGLN, string strSuArticleNumber, string strMfArticleNumber, string strSearchNumber, string strChangeDateFromANSII)
        {
            // Defaults accompanying to 0.
            return SPOCC_GETcatalogsItems(strGTIN, strECCID, strSuGLN, strMfGLN, strSuArticleNumber, strMfArticleNumber, strSearchNumber, strChangeDateFromANSII, 0);
        }

        public catalogItemResponseList SPOCC_GETcatalogsItems(string strGTIN, string strECCID, string strSuGLN, string strMfGLN, string strSuArticleNumber, string strMfArticleNumber, string strSearchNumber, string strChangeDateFromANSII, int iAccompanying) {
            // Defaults bUtc to true, so every date from the shorter overloads is sent as a UTC
            // filter.
            return SPOCC_GETcatalogsItems(strGTIN, strECCID, strSuGLN, strMfGLN, strSuArticleNumber, strMfArticleNumber, strSearchNumber, strChangeDateFromANSII, iAccompanying, true);
        }

        /// <summary>
        /// Returns null without a request in three cases: when no 13-character GTIN, non-blank
        /// ECCID, 13-character suGln or mfGln, or 8-character date is present; when neither GLN has
        /// 13 characters while both a supplier-side and a manufacturer-side number are given; and
        /// when a date comes without GTIN or ECCID and with only a bare suGln or none, and no
        /// 13-character mfGln with a number. A date plus a bare 13-digit suGln fails; adding mfGln
        /// and mfArticleNumber passes.
        /// </summary>
        public catalogItemResponseList SPOCC_GETcatalogsItems(string strGTIN, string strECCID, string strSuGLN, string strMfGLN, string strSuArticleNumber, string strMfArticleNumber, string strSearchNumber, string strChangeDateFromANSII, int iAccompanying, bool bUtc)
        {
            /// FEHLERÜBERPRÜFUNG -----------------------------------------------------------------------------------------------------------------------------------------------------------------
            if (strGTIN.Trim().Length != 13 && strECCID.Trim().Length == 0 && strSuGLN.Trim().Length != 13 && strMfGLN.Trim().Length != 13 && !(strChangeDateFromANSII.Trim().Length == 8))
                return null;

            // by GLN Lieferant
            if (strSuGLN.Trim().Length != 13 && (strSuArticleNumber.Trim().Length != 0 || strSearchNumber.Trim().Length != 0) && (strMfGLN.Trim().Length != 13 && (strMfArticleNumber.Trim().Length != 0 || strSearchNumber.Trim().Length != 0))  )
                return null;

            // by changeDate
            if (strChangeDateFromANSII.Trim().Length == 8 && strGTIN.Trim().Length != 13 && strECCID.Trim().Length == 0 && ((strChangeDateFromANSII.Trim().Length == 8 && (strSuGLN.Trim().Length != 13 || (strSuGLN.Trim().Length == 13 && ( strMfGLN.Trim().Length == 0 && strSuArticleNumber.Trim().Length == 0 && strMfArticleNumber.Trim().Length == 0 && strSearchNumber.Trim().Length == 0)))   )) && (strMfGLN.Trim().Length != 13 || (strMfArticleNumber.Trim().Length == 0 && strSearchNumber.Trim().Length == 0)))
                return null;



            // https://content-online.net/api/catalogs/items?gtin=8056449253321&suGln=4000124111829&accompanying=1
            // https://content-online.net/api/catalogs/items? {Parameter1} = { Wert-Von-Parameter1 }& {Parameter2} = { Wert-Von-Parameter2 }...&Parameter_n={Wert-von-Parameter_n}
            // Wert-Beispiele: Wertvon  changeDateFrom =20211122, changeDateFrom=2021-11-22, bei suGln muss GLN 13-stellig sein.  
            if (iAccompanying < 0 || iAccompanying > 1)
                iAccompanying = 0;

            // accompanying is forced to 0 or 1 (5 becomes 0) and always sent first, so the URL
            // ends in "&" before the first filter; a GTIN alone gives
            // items?accompanying=0&gtin=....
            string strUrl = m_strResourceBase_eccService + "/api/catalogs/items?accompanying=" + iAccompanying.ToString() + "&";

            // by GTIN
            // Ein Vertriebweg, wie die eigene Filiale (suGln) oder ein Wholesaler (suGln + spGln), setzt sich aus mehreren Parametern zusammen. 
            // Diese können als Liste kombiniert oder einzeln / allein übergeben werden.
            // Die gültigen Parameter sind: gtin, eccId, suGln, mfGln, suArticleNumber, mfArticleNumber, searchNumber, changeDateFrom
            // suGln - supplierGLN (Global Location Number) der Lieferantennummer, die im Webportal als Partner-ID angezeigt wird
            // eccID - die interne eccID, die die im Webportal als ID angezeigt wird.
            // in der Regel sind gtin, eccId, suGln, changeDateFrom von Bedeutung
            if (strGTIN.Trim().Length != 0)
                strUrl = strUrl + "gtin=" + strGTIN;

            // A non-blank ECCID is sent even when a GTIN is present; the separator then joins
            // them.
            if (strECCID.Trim().Length != 0)
            {
                if (strGTIN.Trim().Length != 0)          // weil by GTIN und eccId nicht kombiniert werden können
                    strUrl = strUrl + "&";
                strUrl = strUrl + "eccId=" + strECCID;
            }

            // Each later filter adds "&" if any earlier filter was written, keeping a single
            // separator between parameters.
            if (strSuGLN.Trim().Length != 0)
            {
                if (strGTIN.Trim().Length != 0 || strECCID.Trim().Length != 0)  // weil by Lieferant und by GTIN  bzw ECCID nicht kombiniert werden können
                    strUrl = strUrl + "&";

                strUrl = strUrl + "suGln=" + strSuGLN;
            }

            if (strMfGLN.Trim().Length != 0)
            {
                if (strGTIN.Trim().Length != 0 || strECCID.Trim().Length != 0 || strSuGLN.Trim().Length != 0)  // weil by Hersteller und by GTIN  bzw ECCID nicht kombiniert werden können
                    strUrl = strUrl + "&";

                strUrl = strUrl + "mfGln=" + strMfGLN;
            }

            if (strSuArticleNumber.Trim().Length != 0)
            {
                if (strGTIN.Trim().Length != 0 || strECCID.Trim().Length != 0 || strSuGLN.Trim().Length != 0 || strMfGLN.Trim().Length != 0 )  // weil by Lieferanten, Hersteller und by GTIN  bzw ECCID nicht kombiniert werden können
                    strUrl = strUrl + "&";

                strUrl = strUrl + "suArticleNumber=" + strSuArticleNumber;
            }

            if (strMfArticleNumber.Trim().Length != 0)
            {
                if (strGTIN.Trim().Length != 0 || strECCID.Trim().Length != 0 || strSuGLN.Trim().Length != 0 || strMfGLN.Trim().Length != 0 || strSuArticleNumber.Trim().Length != 0 )  // weil by Lieferanten, Hersteller und by GTIN  bzw ECCID nicht kombiniert werden können
                    strUrl = strUrl + "&";
                strUrl = strUrl + "mfArticleNumber=" + strMfArticleNumber;
            }

            if (strSearchNumber.Trim().Length != 0)
            {
                if (strGTIN.Trim().Length != 0 || strECCID.Trim().Length != 0 || strSuGLN.Trim().Length != 0 || strMfGLN.Trim().Length != 0 || strSuArticleNumber.Trim().Length != 0 || strMfArticleNumber.Trim().Length != 0)  // weil by Lieferanten, Hersteller und by GTIN  bzw ECCID nicht kombiniert werden können
                    strUrl = strUrl + "&";
                strUrl = strUrl + "searchNumber=" + strSearchNumber;
            }

            // changeDateFrom - changeDate Von [dd.MM.yyyy]
            // changeDateFromUtc - changeDate Von UTC Zeitzone [dd.MM.yyyy]
            // Mindestens 8 Stellen
            if (strChangeDateFromANSII.Trim().Length == 8)
            {
                // https://content-online.net/api/catalogs/items?gtin=8056449253321&changeDateFrom=2021-11-24T11:30:00
                // 20211122
                // 2021-11-22T11:30:00
                if (strGTIN.Trim().Length != 0 || strECCID.Trim().Length != 0 || strSuGLN.Trim().Length != 0 || strMfGLN.Trim().Length != 0 || strSuArticleNumber.Trim().Length != 0 || strMfArticleNumber.Trim().Length != 0 || strSearchNumber.Trim().Length != 0)  // weil by Lieferanten, Hersteller und by GTIN  bzw ECCID nicht kombiniert werden können
                    strUrl = strUrl + "&";

                // The time part stays unencoded as T00:00:00 here, unlike the %3A form in the
                // catalogs filter; with bUtc the key is changeDateFromUtc and a Z is appended.
                string strDatum = strChangeDateFromANSII.Substring(0, 4) + "-" + strChangeDateFromANSII.Substring(4, 2) + "-" + strChangeDateFromANSII.Substring(6, 2) + "T00:00:00";
                if (!bUtc)
                    strUrl = strUrl + "changeDateFrom=" + strDatum;
                else
                    strUrl = strUrl + "changeDateFromUtc=" + strDatum + "Z";
            }


            /// FEHLERÜBERPRÜFUNG ENDE -----------------------------------------------------------------------------------------------------------------------------------------------------------------
            catalogItemResponseList oCatalogItemResponseList = SPOCC_catalogsItems(strUrl);
            // Null means either rejected arguments or a reply that was empty, "[]" or not 200.
            return oCatalogItemResponseList;
        }



        /// <summary>
        /// Catalog list by supplier GLN, wrapped under the root catalog for deserialization.
        /// </summary>
        private catalogsResponseList SPOCC_catalogs(string strUrl)
        {
            catalogsResponseList oCatalogsResponseList = null;
            IRestResponse response = null;

            // Replaces every occurrence of the base name with its _test form.
            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_eccService, m_strResourceBase_eccService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;
                response = Execute(request);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    // für die Deseralisation muss die json-Nachricht an den root node catalog gedreht werden  catalog: [...Response des Webservices....]
                    string strContent = response.Content;
                    // A reply "[{...}]" becomes "{catalog:[{...}]}" so it fits the
                    // catalogsResponseList shape.
                    strContent = "{catalog:" + strContent + "}";
                    oCatalogsResponseList = JsonConvert.DeserializeObject<catalogsResponseList>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oCatalogsResponseList;
        }

        /// <summary>
        /// Same flow as SPOCC_catalogs, deserialized into catalogFilterResponseList.
        /// </summary>
        private catalogFilterResponseList SPOCC_catalogsFilter(string strUrl)
        {
            catalogFilterResponseList oCatalogsResponseList = null;
            IRestResponse response = null;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_eccService, m_strResourceBase_eccService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;
                response = Execute(request);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    // für die Deseralisation muss die json-Nachricht an den root node catalog gedreht werden  catalog: [...Response des Webservices....]
                    string strContent = response.Content;
                    strContent = "{catalog:" + strContent + "}";
                    oCatalogsResponseList = JsonConvert.DeserializeObject<catalogFilterResponseList>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oCatalogsResponseList;
        }
        /// <summary>
        /// Same flow with root articles; Json.NET maps the wrapped array onto the response list.
        /// </summary>
        private catalogItemResponseList SPOCC_catalogsItems(string strUrl)
        {
            catalogItemResponseList oCatalogsItemsResponseList = null;

            IRestResponse response = null;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_eccService, m_strResourceBase_eccService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;
                response = Execute(request);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    // für die Deseralisation muss die json-Nachricht an den root node articles gedreht werden  articles: [...Response des Webservices....]
                    string strContent = response.Content;
                    // A reply "[{...}]" becomes "{articles:[{...}]}".
                    strContent = "{articles:" + strContent + "}";
                    oCatalogsItemsResponseList = JsonConvert.DeserializeObject<catalogItemResponseList>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oCatalogsItemsResponseList;
        }
        #endregion
        #region SPOCC_GETcatalogsData
        public articleDataResponseList SPoCC_GETcatalogsData(string strSuGln, string strCatalogId, string strCustomerId)
        {
            // Page 0 selects the all-pages loop with 1000 articles per page.
            return SPoCC_GETcatalogsData(strSuGln, strCatalogId, strCustomerId, 0, 1000);
        }

        public articleDataResponseList SPoCC_GETcatalogsData(string strSuGln, string strCatalogId, string strCustomerId, int iPage)
        {
            // A positive page fetches only that page; 0 or below fetches all.
            return SPoCC_GETcatalogsData(strSuGln, strCatalogId, strCustomerId, iPage, 1000);
        }

        /// <summary>
        /// Es wird die API-Schnittstelle /api/catalogs/data/ { SuGln } / { CatalogId } / { CustomerId } / { Page } / { PageSize } aufgerufen
        /// Beispiel-Aufruf: https://content-online.net/api/catalogs/data/4056236000005/88570/0/1/5
        /// iPage > 0, wird der Webservice mit genau der Seite gerufen
        /// Api-Doku: https://apidoc.gs1de.de/#/maintenanceApis/5f66fa60d57139001bad9f15
        /// </summary>
        /// <param name="strSuGln"> die Lieferanten GLN</param>
        /// <param name="strCatalogId"> Der Katalog der zu ziehen ist</param>
        /// <param name="strCustomerId"> retailerId -> Also der Einzelhändler</param>
        /// <param name="iPage">optional-  die gewünschte Seite, die gezogen werden soll.
        /// Wenn <= 0, werden alle Seiten gezogen
        /// </param>
        /// <param name="iPageSize">Standard-Seitengröße ist = 1000</param>
        /// <returns></returns>
        public articleDataResponseList SPoCC_GETcatalogsData(string strSuGln, string strCatalogId, string strCustomerId, int iPage, int iPageSize)
        {
            // FEHLERÜBERPRÜFUNG -----------------------------------------------------------------------------------------------------------------------------------------------------------------
            if (strSuGln.Trim().Length != 13 || strCatalogId.Trim().Length == 0 || strCustomerId.Trim().Length == 0)
                return null;
            /// FEHLERÜBERPRÜFUNG ENDE -----------------------------------------------------------------------------------------------------------------------------------------------------------------

            if (iPage > 0)
            {
                // Example: supplier G, catalog 88, customer 0, page 2, size 5 gives
                // catalogs/data/G/88/0/2/5.
                string strUrl = m_strResourceBase_eccService + "/api/catalogs/data/" + strSuGln + "/" + strCatalogId + "/" + strCustomerId + "/" + iPage.ToString() + "/" + iPageSize.ToString();
                return SPOCC_catalogsData(strUrl);
            }

            else
            {
                // <PAGE> is a literal marker that SPOCC_catalogsDataAllPages replaces with 1, 2, 3
                // … on successive requests.
                string strUrl = m_strResourceBase_eccService + "/api/catalogs/data/" + strSuGln + "/" + strCatalogId + "/" + strCustomerId + "/<PAGE>/" + iPageSize.ToString();
                return SPOCC_catalogsDataAllPages(strUrl);
            }
        }

        /// <summary>
        /// Die URL lautet https://content-online.net/api/catalogs/data/ {SuGln} / {CatalogId} / { CustomerId } /{Page} /{PageSize}
        /// z.B.       https://content-online.net/api/catalogs/data/4056236000005/88570/0/1/5
        /// </summary>
        /// <param name="strUrl">Aufruf siehe oben</param>
        /// <returns>articleDataResponseList</returns>
        private articleDataResponseList SPOCC_catalogsData(string strUrl)
        {
            // Unlike the catalog lists, the body is deserialized as it comes, without a wrapping
            // root.
            articleDataResponseList oArticleDataResponseList = null;
            IRestResponse response = null;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_eccService, m_strResourceBase_eccService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;
                response = Execute(request);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    string strContent = response.Content;
                    oArticleDataResponseList = JsonConvert.DeserializeObject<articleDataResponseList>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oArticleDataResponseList;
        }

        /// <summary>
        /// Bei dem Aufruf der Funktion sind <PAGE> Platzhalter
        /// Die URL lautet https://content-online.net/api/catalogs/data/ {SuGln} / {CatalogId} / { CustomerId } /{Page} /{PageSize}
        /// z.B.       https://content-online.net/api/catalogs/data/4056236000005/88570/0/1/5
        /// Dort ist {Page} der Platzhalter, der als <PAGE> an diese Funktion übergeben wird. {Page} könnte von 1 bis 999999999 sein....
        /// </summary>
        /// <param name="strUrl">Aufruf siehe oben</param>
        /// <returns>articleDataResponseList</returns>
        private articleDataResponseList SPOCC_catalogsDataAllPages(string strUrl)
        {
            // Fetches pages 1, 2, 3 … from a URL containing <PAGE> and concatenates their articles
            // into one response list.
            articleDataResponseList oArticleDataResponseList = null;
            ArrayList listArticle = new ArrayList();
            IRestResponse response = null;

            int iPageCurrent = 0;
            int iPageTotal = 0;
            int iChangeIdTo = 0;
            int iCount = 0;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_eccService, m_strResourceBase_eccService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                string strUrlVorlage = strUrl;
                int iPageAb = iPageCurrent;
                int iPage = 0;

                bool bIsNumeric = false;
                string strLetzterTeil = "";
                int iLetzterSlash = strUrlVorlage.LastIndexOf("<PAGE>/");
                if (iLetzterSlash > -1)
                {
                    if (strUrlVorlage.Trim().Length > (iLetzterSlash + 6 + 1))
                    {
                        strLetzterTeil = strUrlVorlage.Substring(iLetzterSlash + 6 + 1);
                        bIsNumeric = true;
                        foreach (char c in strLetzterTeil.ToCharArray())
                        {
                            if (!Char.IsDigit(c))
                            {
                                bIsNumeric = false;
                                break;
                            }
                        }
                    }
                }

                if (bIsNumeric)
                    iPageAb = System.Convert.ToInt32(strLetzterTeil);

                while (true)
                {
                    // Page numbers start at 1; each pass requests the next page and stops when a
                    // reply is not 200, is empty or "[]", or contains NO DATA FOUND in any letter
                    // case.
                    iPageCurrent++;
                    strUrl = strUrlVorlage.Replace("<PAGE>", iPageCurrent.ToString());
                    request.Resource = strUrl;
                    // One RestRequest is reused; only its Resource changes between pages.
                    response = Execute(request);
                    m_strLastResonseStatusCode = response.StatusCode.ToString();
                    m_strLastResonseErrorMessage = response.ErrorMessage;

                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]" && !response.Content.ToString().ToUpper().Contains("NO DATA FOUND"))
                    {
                        string strContent = response.Content;
                        oArticleDataResponseList = JsonConvert.DeserializeObject<articleDataResponseList>(strContent);

                        // pageTotal, currentChangeIdTo and count come from the latest page, so the
                        // aggregate reports the last page's values.
                        iPageTotal = oArticleDataResponseList.pageTotal;
                        iChangeIdTo = oArticleDataResponseList.currentChangeIdTo;
                        iPage = oArticleDataResponseList.page;
                        iCount = oArticleDataResponseList.count;
                        // When the server reports count 0, the number of articles on that page is
                        // used instead.
                        if (iCount == 0)
                            iCount = oArticleDataResponseList.articles.Length;
                        listArticle.AddRange(oArticleDataResponseList.articles);
                    }
                    else
                        break;

                    // Stops when the server's page number equals pageTotal: pageTotal 3 gives
                    // requests for pages 1, 2 and 3. If the two never match, only a stop reply
                    // ends the loop.
                    if (iPage == iPageTotal)
                        break;
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }

            // The aggregate is built only when articles were collected; if page 1 fails the method
            // returns null, and if pages succeed with no articles it returns the last deserialized
            // page as is.
            if (listArticle.Count > 0)
            {
                oArticleDataResponseList = new articleDataResponseList();
                oArticleDataResponseList.articles = new articleDataResponse[listArticle.Count];
                listArticle.CopyTo(oArticleDataResponseList.articles);

                oArticleDataResponseList.pageTotal = iPageTotal;
                // page is set to the last requested page number, not to pageTotal.
                oArticleDataResponseList.page = iPageCurrent;
                oArticleDataResponseList.count = iCount;
                oArticleDataResponseList.currentChangeIdTo = iChangeIdTo;
            }

            return oArticleDataResponseList;
        }


        /// <summary>
        /// Anfrage der Artikeldaten Informationen über die gewählten Parameter
        /// </summary>
        /// <param name="strEccCatId">Die Anforderung von Artikeldaten - Mindestens erforderlich.</param>
        /// <returns>Liste von Artikeldaten</returns>
        public articleDataResponseList SPoCC_GETcatalogsArticleData(string strEccCatId)
        {
            // Only the catalog id is required; page 0 selects all pages at size 1000.
            return SPoCC_GETcatalogsArticleData(strEccCatId, "", "", "", 0, 1000);
        }

        /// <summary>
        /// Anfrage der Artikeldaten Informationen über die gewählten Parameter
        /// </summary>
        /// <param name="strEccCatId">Die Anforderung von Artikeldaten - Mindestens erforderlich.</param>
        /// <param name="strEccId"> eccId aus der Artikelliste. Verweigert keine Prüfung auf Berechtigte Daten.</param>
        /// <returns>Liste von Artikeldaten</returns>
        public articleDataResponseList SPoCC_GETcatalogsArticleData(string strEccCatId, string strEccId)
        {
            // Adds an ECCID filter to the catalog query.
            return SPoCC_GETcatalogsArticleData(strEccCatId, strEccId, "", "", 0, 1000);
        }

        /// <summary>
        /// Anfrage der Artikeldaten Informationen über die gewählten Parameter
        /// </summary>
        /// <param name="strEccCatId">Die Anforderung von Artikeldaten - Mindestens erforderlich.</param>
        /// <param name="strEccId"> eccId aus der Artikelliste. Verweigert keine Prüfung auf Berechtigte Daten.</param>
        /// <param name="strMfGLN">MfGln, </param>
        /// <returns>Liste von Artikeldaten</returns>
        public articleDataResponseList SPoCC_GETcatalogsArticleData(string strEccCatId, string strEccId, string strMfGLN)
        {
            // Adds a manufacturer GLN filter.
            return SPoCC_GETcatalogsArticleData(strEccCatId, strEccId, strMfGLN, "", 0, 1000);
        }

        /// <summary>
        /// Anfrage der Artikeldaten Informationen über die gewählten Parameter
        /// </summary>
        /// <param name="strEccCatId">Die Anforderung von Artikeldaten - Mindestens erforderlich.</param>
        /// <param name="strEccId"> eccId aus der Artikelliste. Verweigert keine Prüfung auf Berechtigte Daten.</param>
        /// <param name="strMfGLN">MfGln, </param>
        /// <param name="strChangeDateFromANSII">
        /// changeDateFrom (Format: yyyyMMdd) Optional 
        /// Beispiel: 20201111
        /// </param>
        /// <returns>Liste von Artikeldaten</returns>
        public articleDataResponseList SPoCC_GETcatalogsArticleData(string strEccCatId, string strEccId, string strMfGLN, string strChangeDateFromANSII)
        {
            // Adds a yyyyMMdd change date; other lengths are ignored further down.
            return SPoCC_GETcatalogsArticleData(strEccCatId, strEccId, strMfGLN, strChangeDateFromANSII, 0, 1000);
        }

        /// <summary>
        /// Anfrage der Artikeldaten Informationen über die gewählten Parameter, für genau eine Seite
        /// </summary>
        /// <param name="strEccCatId">Die Anforderung von Artikeldaten - Mindestens erforderlich.</param>
        /// <param name="strEccId"> eccId aus der Artikelliste. Verweigert keine Prüfung auf Berechtigte Daten.</param>
        /// <param name="strMfGLN">MfGln</param>
        /// <param name="strChangeDateFromANSII">changeDateFrom (Format: yyyyMMdd) Optional</param>
        /// <param name="iPage">Seitenzahl</param>
        /// <returns>Liste von Artikeldaten</returns>
        public articleDataResponseList SPoCC_GETcatalogsArticleData(string strEccCatId, string strEccId, string strMfGLN, string strChangeDateFromANSII, int iPage)
        {
            // A positive page fetches only that page; 0 or below fetches all.
            return SPoCC_GETcatalogsArticleData(strEccCatId, strEccId, strMfGLN, strChangeDateFromANSII, iPage, 1000);
        }

        /// <summary>
        /// Hauptfunktion für den Aufruf.
        /// </summary>
        /// <param name="strEccCatId">Die Anforderung von Artikeldaten - Mindestens erforderlich.</param>
        /// <param name="strEccId"> eccId aus der Artikelliste. Verweigert keine Prüfung auf Berechtigte Daten.</param>
        /// <param name="strMfGLN">MfGln</param>
        /// <param name="strChangeDateFromANSII">
        /// changeDateFrom (Format: yyyyMMdd) Optional 
        /// Beispiel: 20201111
        /// </param>
        /// <param name="iPage">Seitenzahl</param>
        /// <param name="iPageSize">Seiten-Größe</param>
        /// <returns>Liste der Artikeldaten</returns>
        public articleDataResponseList SPoCC_GETcatalogsArticleData(string strEccCatId, string strEccId, string strMfGLN, string strChangeDateFromANSII, int iPage, int iPageSize)
        {
            // FEHLERÜBERPRÜFUNG -----------------------------------------------------------------------------------------------------------------------------------------------------------------
            if (strEccCatId.Trim().Length == 0)
                return null;
            /// FEHLERÜBERPRÜFUNG ENDE -----------------------------------------------------------------------------------------------------------------------------------------------------------------

            // https://content-online.net/api/catalogs/articleData/1/5/?eccCatId=eccCat99002001&changeDateFrom=20200709
            string strUrlParameter = "";

            // eccCatId
            if (strEccCatId.Trim().Length != 0)
                strUrlParameter = "eccCatId=" + strEccCatId;

            // eccId
            if (strEccId.Trim().Length != 0)
            {
                // eccCatId is always present at this point because a blank one returned null, so
                // "&" is always added before eccId.
                if (strEccCatId.Trim().Length != 0)
                    strUrlParameter = strUrlParameter + "&";
                strUrlParameter = strUrlParameter + "eccId=" + strEccId;
            }

            // mfGln
            if (strMfGLN.Trim().Length != 0)
            {
                if (strMfGLN.Trim().Length != 0)
                    strUrlParameter = strUrlParameter + "&";
                // The manufacturer GLN is preceded by "&", which is safe because eccCatId always
                // comes first.
                strUrlParameter = strUrlParameter + "mfGln=" + strMfGLN;
            }

            // changeDateFrom
            if (strChangeDateFromANSII.Trim().Length == 8)
            {
                // date  ==> "2019-04-03"
                // changeDateFrom ==  "2019-04-03T00:00:00"
                if (strEccCatId.Trim().Length != 0 || strEccId.Trim().Length != 0)
                    strUrlParameter = strUrlParameter + "&";

                // yyyyMMdd becomes yyyy-MM-ddT00:00:00 with plain colons, sent as changeDateFrom.
                string strDatum = strChangeDateFromANSII.Substring(0, 4) + "-" + strChangeDateFromANSII.Substring(4, 2) + "-" + strChangeDateFromANSII.Substring(6, 2) + "T00:00:00";
                strUrlParameter = strUrlParameter + "changeDateFrom=" + strDatum;
            }


            if (iPage > 0)
            {
                // Page and page size sit in the path before the query, e.g.
                // catalogs/articleData/1/5?eccCatId=X.
                string strUrl = m_strResourceBase_eccService + "/api/catalogs/articleData/" + iPage.ToString() + "/" + iPageSize.ToString() + "?" + strUrlParameter;
                return SPOCC_catalogsData(strUrl);
            }

            else
            {
                // Example with catalog X and page 0: catalogs/articleData/<PAGE>/1000?eccCatId=X,
                // requested as /1/1000, /2/1000 and so on.
                string strUrl = m_strResourceBase_eccService + "/api/catalogs/articleData/<PAGE>/" + iPageSize.ToString() + "?" + strUrlParameter;
                return SPOCC_catalogsDataAllPages(strUrl);
            }

        }
        #endregion
        #region SPOCC_GETcatalogsFile

        /// <summary>
        /// Anfrage der Katalogdaten in EDIFACT PRICAT UN v2.6 D.00B Format
        /// </summary>
        /// <param name="strEccCatId"> Bei der Anfrage wird ein bestimmter Katalog anhand seiner ECC Kataloggruppen-Id angesurft.</param>
        /// <returns>String, Textdatei, die PRICAT Kataloginformationen enthält</returns>
        public string SPoCC_GETcatalogsFileEdifact(string strEccCatId)
        {
            // Returns "" rather than null for a blank id and for any reply that is not accepted,
            // so callers test for an empty string.
            string strValue = "";
            if (strEccCatId.Trim().Length == 0)
                return strValue;

            /// FEHLERÜBERPRÜFUNG ENDE -----------------------------------------------------------------------------------------------------------------------------------------------------------------

            string strUrl = m_strResourceBase_eccService + "/api/catalogs/file/edifact/" + strEccCatId;
            return SPOCC_catalogsFile(strUrl);
        }
        /// <summary>
        /// Anfrage der Katalogdaten in csv-Format (Nicht mehr aktuell - EDIFACT PRICAT ist aktuell)
        /// </summary>
        /// <param name="strEccCatId"> Bei der Anfrage wird ein bestimmter Katalog anhand seiner ECC Kataloggruppen-Id angesurft.</param>
        /// <returns>String, Textdatei, die Kataloginformationen enthält</returns>
        public string SPoCC_GETcatalogsFileCsv(string strEccCatId)
        {
            // Same as the EDIFACT variant but with the csv segment in the path.
            string strValue = "";
            if (strEccCatId.Trim().Length == 0)
                return strValue;

            /// FEHLERÜBERPRÜFUNG ENDE -----------------------------------------------------------------------------------------------------------------------------------------------------------------

            string strUrl = m_strResourceBase_eccService + "/api/catalogs/file/csv/" + strEccCatId;
            return SPOCC_catalogsFile(strUrl);
        }

        /// <summary>
        /// Anfrage der Katalogdatei
        /// 
        /// Beispiel: https://content-online.net/api/catalogs/file/edifact/eccCat72
        /// REST-API: https://apidoc.gs1de.de/#/maintenanceApis/5f9d8e335519eb001bf8bccc
        /// </summary>
        /// <param name="strUrl"> Aufruf siehe oben</param>
        /// <returns></returns>
        private string SPOCC_catalogsFile(string strUrl)
        {
            // Returns the raw body text; no JSON parsing happens for files.
            string strValue = "";
            IRestResponse response = null;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_eccService, m_strResourceBase_eccService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;
                response = Execute(request);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                // "no data found for" is matched case-sensitively here, unlike the all-pages
                // loops, which upper-case the body first.
                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]" && response.Content.ToString().IndexOf("no data found for") == -1)
                {
                    strValue = response.Content.ToString();
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return strValue;
        }


        #endregion
        #region SPOCC_GETarticleDataByEan

        /// <summary>
        /// bei r SPoCC_GETarticleDataByEan(string strEAN, string strCountry) wird als default für Country == "de" weiter gerufen
        /// </summary>
        /// <param name="strEAN">Die EAN die zu suchen ist</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataByEan(string strEAN)
        {
            // Defaults the country to "de".
            return SPoCC_GETarticleDataByEan(strEAN, "de");
        }

        /// <summary>
        /// SPoCC_GETarticleDataByEan mit strEAN, Länderkennzeichen in strCountry
        /// </summary>
        /// <param name="strEAN">die EAN</param>
        /// <param name="strCountry">Länderkennzeichen</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataByEan(string strEAN, string strCountry)
        {
            // EAN must be 12 to 14 characters after trimming and the country non-blank.
            if (strEAN.Trim().Length < 12 || strEAN.Trim().Length > 14 || strCountry.Trim().Length == 0)
                return null;

            // http://apidoc.gs1de.de/#!/maintenanceApis/getMaintenanceArticleDataByEan   /api/articleData/byEanAndSuGln/{ean}/{supplierGln}/{country}
            // https://content-online.net/api/articleData/byEan/4260393610010/de
            string strUrl = m_strResourceBase_eccService + "/api/articleData/byEan/" + strEAN + "/" + strCountry.ToLower();        // in Kleinschreibung     

            // The country is lowercased in the path, so "DE" is sent as "de".
            articleDataResponseList oArticleDataResponseList = SPOCC_articleData(strUrl);
            return oArticleDataResponseList;
        }

        /// <summary>
        /// bei SPoCC_GETarticleDataByEanAndSuGln(string strEAN, string strSuGln, string strCountry) wird als default für Country == "de" weiter gerufen
        /// </summary>
        /// <param name="strEAN">EAN</param>
        /// <param name="strSuGln">GLN des Lieferanten</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataByEanAndSuGln(string strEAN, string strSuGln)
        {
            // Defaults the country to "de".
            return SPoCC_GETarticleDataByEanAndSuGln(strEAN, strSuGln, "de");
        }

        /// <summary>
        /// SPoCC_GETarticleDataByEanAndSuGln mit strEAN, strSuGln, Länderkennzeichen in strCountry
        /// </summary>
        /// <param name="strEAN">die EAN</param>
        /// <param name="strSuGln">GLN des Lieferanten</param>
        /// <param name="strCountry">Länderkennzeichen</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataByEanAndSuGln(string strEAN, string strSuGln, string strCountry)
        {
            // The supplier GLN must be exactly 13 characters; the separate blank test adds nothing
            // to that.
            if (strEAN.Trim().Length < 12 || strEAN.Trim().Length > 14 || strSuGln.Trim().Length == 0 || strSuGln.Trim().Length != 13 || strCountry.Trim().Length == 0)
                return null;

            // http://apidoc.gs1de.de/#!/maintenanceApis/getMaintenanceArticleDataByEan   /api/articleData/byEanAndSuGln/{ean}/{supplierGln}/{country}
            string strUrl = m_strResourceBase_eccService + "/api/articleData/byEanAndSuGln/" + strEAN + "/" + strSuGln + "/" + strCountry.ToLower();       // in Kleinschreibung     

            articleDataResponseList oArticleDataResponseList = SPOCC_articleData(strUrl);
            return oArticleDataResponseList;
        }

        /// <summary>
        /// SPoCC_GETarticleDataBySuGlnAndSeason  mit SuGln und default strSeason == "STANDARD" und strCountry == "de"
        /// </summary>
        /// <param name="strSuGln">GLN des Lieferanten</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataBySuGlnAndSeason(string strSuGln)
        {            
            // STANDARD season, country de and page -1, which selects all pages.
            return SPoCC_GETarticleDataBySuGlnAndSeason(strSuGln, "STANDARD", "de", -1);
        }
        /// <summary>
        /// SPoCC_GETarticleDataBySuGlnAndSeason  mit SuGln, Season und default strCountry == "de"
        /// </summary>
        /// <param name="strSuGln">GLN des Lieferanten</param>
        /// <param name="strSeason">die Season im ANSI-Format</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataBySuGlnAndSeason(string strSuGln, string strSeason)
        {
            // Page -1 selects all pages.
            return SPoCC_GETarticleDataBySuGlnAndSeason(strSuGln, strSeason, "de", -1);
        }
        /// <summary>
        /// SPoCC_GETarticleDataBySuGlnAndSeason  mit SuGln, Season und Country
        /// </summary>
        /// <param name="strSuGln">GLN des Lieferanten</param>
        /// <param name="strSeason">die Season im ANSI-Format</param>
        /// <param name="strCountry">Länderkennzeichen</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataBySuGlnAndSeason(string strSuGln, string strSeason, string strCountry)
        {
            // Page -1 selects all pages.
            return SPoCC_GETarticleDataBySuGlnAndSeason(strSuGln, strSeason, strCountry, -1);
        }
        /// <summary>
        /// SPoCC_GETarticleDataBySuGlnAndSeason  mit (SuGln, Season, Country) und Seite als Parameter
        /// </summary>
        /// <param name="strSuGln">GLN des Lieferanten</param>
        /// <param name="strSeason">die Season im ANSI-Format</param>
        /// <param name="strCountry">Länderkennzeichen</param>
        /// <param name="iPage">die Seite</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataBySuGlnAndSeason(string strSuGln, string strSeason, string strCountry, int iPage)
        {
            // FEHLERÜBERPRÜFUNG -----------------------------------------------------------------------------------------------------------------------------------------------------------------
            if (strSuGln.Trim().Length != 13 || (strSeason.Trim().Length != 5 && strSeason.Trim() != "STANDARD") || strCountry.Trim().Length == 0)
                return null;
            /// FEHLERÜBERPRÜFUNG  ENDE -----------------------------------------------------------------------------------------------------------------------------------------------------------------

            // http://apidoc.gs1de.de/#!/maintenanceApis/getMaintenanceArticleDataBySuGlnAndSeason      /api/articleData/bySuGlnAndSeason/{supplierGln}/{season}/{country}      

            if (iPage > 0)
            {
                // Page sits between season and country:
                // bySuGlnAndSeason/{gln}/{season}/{page}/{country}; the season must be 5
                // characters or exactly STANDARD.
                string strUrl = m_strResourceBase_eccService + "/api/articleData/bySuGlnAndSeason/" + strSuGln + "/" + strSeason + "/" + iPage.ToString() + "/" + strCountry.ToLower();
                return SPOCC_articleData(strUrl);
            }

            else
            {
                string strUrl = m_strResourceBase_eccService + "/api/articleData/bySuGlnAndSeason/" + strSuGln + "/" + strSeason + "/<PAGE>/" + strCountry.ToLower();
                // The all-pages loop follows the page numbers the server reports.
                return SPOCC_articleDataAllPages(strUrl);
            }

        }


        /// <summary>
        /// SPoCC_GETarticleDataBySuGlnAndSeasonStart  mit SuGln und default strSeason == "STANDARD" und strCountry == "de".
        /// </summary>
        /// <param name="strSuGln">GLN des Lieferanten</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataBySuGlnAndSeasonStart(string strSuGln)
        {
            // STANDARD, de and all pages.
            return SPoCC_GETarticleDataBySuGlnAndSeasonStart(strSuGln, "STANDARD", "de", -1);
        }
        /// <summary>
        /// SPoCC_GETarticleDataBySuGlnAndSeasonStart  mit SuGln, Season und default strCountry == "de"
        /// </summary>
        /// <param name="strSuGln">GLN des Lieferanten</param>
        /// <param name="strSeason">die Season im ANSI-Format</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataBySuGlnAndSeasonStart(string strSuGln, string strSeason)
        {
            // Country de and all pages.
            return SPoCC_GETarticleDataBySuGlnAndSeasonStart(strSuGln, strSeason, "de", -1);
        }
        /// <summary>
        /// SPoCC_GETarticleDataBySuGlnAndSeasonStart  mit SuGln, Season, Country
        /// </summary>
        /// <param name="strSuGln">GLN des Lieferanten</param>
        /// <param name="strSeason">die Season im ANSI-Format</param>
        /// <param name="strCountry">Länderkennzeichen</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataBySuGlnAndSeasonStart(string strSuGln, string strSeason, string strCountry)
        {
            // Page -1 selects all pages.
            return SPoCC_GETarticleDataBySuGlnAndSeasonStart(strSuGln, strSeason, strCountry, -1);
        }
        /// <summary>
        /// SPoCC_GETarticleDataBySuGlnAndSeasonStart  mit SuGln, Season, Country, Seite
        /// </summary>
        /// <param name="strSuGln">GLN des Lieferanten</param>
        /// <param name="strSeason">die Season im ANSI-Format</param>
        /// <param name="strCountry">Länderkennzeichen</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataBySuGlnAndSeasonStart(string strSuGln, string strSeason, string strCountry, int iPage)
        {
            // FEHLERÜBERPRÜFUNG -----------------------------------------------------------------------------------------------------------------------------------------------------------------
            if (strSuGln.Trim().Length != 13 || (strSeason.Trim().Length != 5 && strSeason.Trim() != "STANDARD") || strCountry.Trim().Length == 0)
                return null;
            /// FEHLERÜBERPRÜFUNG  ENDE -----------------------------------------------------------------------------------------------------------------------------------------------------------------

            // http://apidoc.gs1de.de/#!/maintenanceApis/getMaintenanceArticleDataBySuGlnAndSeason      /api/articleData/bySuGlnAndSeason/{supplierGln}/{season}/{country}      
            if (iPage > 0)
            {
                // Same layout as bySuGlnAndSeason with the bySuGlnAndSeasonStart resource.
                string strUrl = m_strResourceBase_eccService + "/api/articleData/bySuGlnAndSeasonStart/" + strSuGln + "/" + strSeason + "/" + iPage.ToString() + "/" + strCountry.ToLower();
                return SPOCC_articleData(strUrl);
            }

            else
            {
                string strUrl = m_strResourceBase_eccService + "/api/articleData/bySuGlnAndSeasonStart/" + strSuGln + "/" + strSeason + "/<PAGE>/" + strCountry.ToLower();
                return SPOCC_articleDataAllPages(strUrl);
            }

        }

        /// <summary>
        /// SPoCC_GETarticleDataChangesBySuGln mit SuGln, changeID = 0, Country = de. Lässt sich per changeId bis zur eingestellten Seitengröße nachladen
        /// </summary>
        /// <param name="strSuGln"></param>
        /// <returns></returns>
        public articleDataResponseList SPoCC_GETarticleDataChangesBySuGln(string strSuGln)
        {
            // Change id 0 with country de and all pages.
            return SPoCC_GETarticleDataChangesBySuGln(strSuGln, 0, "de", -1);
        }
        /// <summary>
        /// SPoCC_GETarticleDataChangesBySuGln mit SuGln, changeID, Country = de. Lässt sich per changeId bis zur eingestellten Seitengröße nachladen
        /// </summary>
        /// <param name="strSuGln"></param>
        /// <param name="iChangeId"></param>
        /// <returns></returns>
        public articleDataResponseList SPoCC_GETarticleDataChangesBySuGln(string strSuGln, int iChangeId)
        {
            // Country de and all pages.
            return SPoCC_GETarticleDataChangesBySuGln(strSuGln, iChangeId, "de", -1);
        }
        /// <summary>
        /// SPoCC_GETarticleDataChangesBySuGln mit SuGln, changeID, Country. Lässt sich per changeId bis zur eingestellten Seitengröße nachladen
        /// </summary>
        /// <param name="strSuGln"></param>
        /// <param name="iChangeId"></param>
        /// <param name="strCountry"></param>
        /// <returns></returns>
        public articleDataResponseList SPoCC_GETarticleDataChangesBySuGln(string strSuGln, int iChangeId, string strCountry)
        {
            // Page -1 selects all pages.
            return SPoCC_GETarticleDataChangesBySuGln(strSuGln, iChangeId, strCountry, -1);
        }
        /// <summary>
        /// SPoCC_GETarticleDataChangesBySuGln mit SuGln, changeID, Country, Seite. Lässt sich per changeId bis zur eingestellten Seitengröße nachladen
        /// </summary>
        /// <param name="strSuGln"></param>
        /// <param name="iChangeId"></param>
        /// <param name="strCountry"></param>
        /// <param name="iPage"></param>
        /// <returns></returns>
        public articleDataResponseList SPoCC_GETarticleDataChangesBySuGln(string strSuGln, int iChangeId, string strCountry, int iPage)
        {
            // FEHLERÜBERPRÜFUNG -----------------------------------------------------------------------------------------------------------------------------------------------------------------
            if (strSuGln.Trim().Length != 13 ||  strCountry.Trim().Length == 0 ||  iChangeId < 0)
                return null;
            /// FEHLERÜBERPRÜFUNG  ENDE -----------------------------------------------------------------------------------------------------------------------------------------------------------------

            // /api/articleData/{supplierGln}/changes/{country}/{changeIdFrom}/{page}
            if (iPage > 0)
            {
                // Path order: bySuGln/changes/{gln}/{country}/{changeId}/{page}; a negative change
                // id was rejected above.
                string strUrl = m_strResourceBase_eccService + "/api/articleData/bySuGln/changes/" + strSuGln + "/" + strCountry.ToLower() + "/" + iChangeId.ToString() + "/" + iPage.ToString();
                return SPOCC_articleData(strUrl);
            }

            else
            {
                // Here <PAGE> is the last segment, after the change id.
                string strUrl = m_strResourceBase_eccService + "/api/articleData/bySuGln/changes/" + strSuGln + "/" + strCountry.ToLower() + "/" + iChangeId.ToString() + "/<PAGE>";
                return SPOCC_articleDataAllPages(strUrl);
            }

        }



        /// <summary>
        /// bei SPoCC_GETarticleDataBySuId mit strSuId und Season wird für Country als default de verwendet
        /// </summary>
        /// <param name="strSuId"> interne Id vom Lieferanten</param>
        /// <param name="strSeason">Saison, STANDARD ist möglich</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataBySuId(string strSuId, string strSeason)
        {
            // Defaults the country to "de".
            return SPoCC_GETarticleDataBySuId(strSuId, strSeason, "de");
        }

        /// <summary>
        /// SPoCC_GETarticleDataBySuId mit strSuId, Season und Country
        /// </summary>
        /// <param name="strSuId"> interne Id vom Lieferanten</param>
        /// <param name="strSeason">Saison, STANDARD ist möglich</param>
        /// <param name="strCountry">Länderkennzeichen, de, en, fr, nl, it, es, usw.</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataBySuId(string strSuId, string strSeason, string strCountry)
        {
            // Supplier id, season and country must all be non-blank; no length rules apply.
            if (strSuId.Trim().Length == 0 || strSeason.Trim().Length == 0 || strCountry.Trim().Length == 0)
                return null;

            //  /api/articleData/bySuId/{supplierId}/{season}/{country}     //http://apidoc.gs1de.de/#!/maintenanceApis/getMaintenanceArticleDataBySuId
            string strUrl = m_strResourceBase_eccService + "/api/articleData/bySuId/" + strSuId + "/" + strSeason + "/" + strCountry.ToLower();

            articleDataResponseList oArticleDataResponseList = SPOCC_articleData(strUrl);
            return oArticleDataResponseList;
        }

        /// <summary>
        /// für Country wird als standard "de" verwendet
        /// </summary>
        /// <param name="strEccId">ECC-ID vom Datenkonto</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataByEccId(string strEccId)
        {
            return SPoCC_GETarticleDataByEccId(strEccId, "de");
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="strEccId">ECC-ID vom Datenkonto</param>
        /// <param name="strCountry">Länderkennzeichen, de, en, fr, nl, it, es, usw.</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataByEccId(string strEccId, string strCountry)
        {
            ArrayList listEccIds = new ArrayList();
            // A single id becomes a one-element list so the multi-id path is reused.
            listEccIds.Add(strEccId);
            return SPoCC_GETarticleDataByEccIds(listEccIds, strCountry);
        }

        /// <summary>
        /// für Country wird als standard "de" verwendet
        /// </summary>
        /// <param name="a_strEccIds">ECC-IDs vom Datenkonto</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataByEccIds(ArrayList a_strEccIds)
        {
            // Defaults the country to "de".
            return SPoCC_GETarticleDataByEccIds(a_strEccIds, "de");
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="a_strEccIds">ECC-IDs vom Datenkonto</param>
        /// <param name="strCountry">Länderkennzeichen, de, en, fr, nl, it, es, usw.</param>
        /// <returns>articleDataResponseList, wenn kein Erfolg, wird ein NULL zurück gegeben</returns>
        public articleDataResponseList SPoCC_GETarticleDataByEccIds(ArrayList a_strEccIds, string strCountry)
        {
            // An empty list or blank country returns null without a request; a null list would
            // throw here.
            if(a_strEccIds.Count == 0 || strCountry.Trim().Length == 0)    
                return null;

            string strUrl = m_strResourceBase_eccService + "/api/articleData/byEccIds/";
            // Each id is followed by %2C, the URL-encoded comma.
            foreach (string strId in a_strEccIds)               // /api/articleData/byEccIds
                strUrl = strUrl + strId + "%2C";

            // das letzte %2C entfernen
            int iComma = strUrl.LastIndexOf("%2C");
            // Removes the trailing separator, so ids a and b give byEccIds/a%2Cb/de.
            if(iComma != -1)
                strUrl = strUrl.Substring(0, iComma);
            strUrl = strUrl + "/" + strCountry.ToLower();

            articleDataResponseList oArticleDataResponseList = SPOCC_articleData(strUrl);
            return oArticleDataResponseList;
        }

        /// <summary>
        /// Single-page article-data GET; a 200 body containing "no data found for" is rejected and
        /// stored as the error message.
        /// </summary>
        private articleDataResponseList SPOCC_articleData(string strUrl)
        {
            articleDataResponseList oArticleDataResponseList = null;
            IRestResponse response = null;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_eccService, m_strResourceBase_eccService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;
                response = Execute(request);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                // Because of the text test, a 200 reply with that message returns null and keeps
                // its text in m_strLastResonseErrorMessage.
                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]" && response.Content.ToString().IndexOf("no data found for") == -1)
                {
                    string strContent = response.Content;
                    oArticleDataResponseList = JsonConvert.DeserializeObject<articleDataResponseList>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }
            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oArticleDataResponseList;
        }

        /// <summary>
        /// Loops pages from a &lt;PAGE&gt; template and merges their articles into one response
        /// list.
        /// </summary>
        private articleDataResponseList SPOCC_articleDataAllPages(string strUrl)
        {
            articleDataResponseList oArticleDataResponseList = null;
            ArrayList  listArticle = new ArrayList();
            IRestResponse response = null;

            int iPageCurrent = 0;
            int iPageTotal = 0;
            int iChangeIdTo = 0;
            int iCount = 0;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_eccService, m_strResourceBase_eccService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                string strUrlVorlage = strUrl;

                while (true)
                {
                    // The loop body overwrites the counter with the page the server reports, so
                    // the next request is that page plus one; pages 1 and 2 of pageTotal 2 end
                    // after two requests.
                    iPageCurrent++;
                    strUrl = strUrlVorlage.Replace("<PAGE>", iPageCurrent.ToString());
                    request.Resource = strUrl;
                    response = Execute(request);
                    m_strLastResonseStatusCode = response.StatusCode.ToString();
                    m_strLastResonseErrorMessage = response.ErrorMessage;

                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]" && !response.Content.ToString().ToUpper().Contains("NO DATA FOUND"))
                    {
                        string strContent = response.Content;
                        oArticleDataResponseList = JsonConvert.DeserializeObject<articleDataResponseList>(strContent);

                        iPageTotal = oArticleDataResponseList.pageTotal;
                        iChangeIdTo = oArticleDataResponseList.currentChangeIdTo;
                        iPageCurrent = oArticleDataResponseList.page;           // wird gezählt, ob wirklich bis zur letzten Seite gelesen wurde 
                        iCount = oArticleDataResponseList.count;
                        // Articles are copied one by one into the combined list in page order.
                        for (int i = 0; i < oArticleDataResponseList.articles.GetLength(0); i++)
                            listArticle.Add(oArticleDataResponseList.articles[i]);
                    }
                    else
                        break;

                    if (iPageCurrent == iPageTotal)         // kein Fehler vorhanden und die letzte Seite ist erreicht
                        break;
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }

            if(listArticle.Count > 0)
            {
                oArticleDataResponseList = new articleDataResponseList();
                oArticleDataResponseList.articles = new articleDataResponse[listArticle.Count];

                for (int i = 0; i < listArticle.Count; i++)
                    oArticleDataResponseList.articles.SetValue(listArticle[i], i);

                oArticleDataResponseList.pageTotal = iPageTotal;
                // page in the result is the last page the server reported.
                oArticleDataResponseList.page = iPageCurrent;
                oArticleDataResponseList.count = iCount;
                oArticleDataResponseList.currentChangeIdTo = iChangeIdTo;
            }

            return oArticleDataResponseList;
        }


        #endregion
        #region SPOCC_GET_/api/ecc-wws-api/dave/existingAgreements

        /// <summary>
        /// /api/ecc-wws-api/dave/existingAgreements/{supplierEccId}
        /// </summary>
        /// <param name="strEccId"> 0 oder leer gibt eine Liste aller Lieferanten, Customer ID 0 gibt eine Liste bezogen auf den Lieferanten aus </param>
        /// <param name="strCustomerId">0 oder leer gibt </param>
        /// <returns>Liste von Objekten vom Typ existingAgreementsResponse</returns>
        public List<existingAgreementsResponse> SPOCC_GETexistingAgreements(string strEccId, string strCustomerId)
        {
            List<existingAgreementsResponse> oEAR = null;
            IRestResponse response = null;

            // Both ids blank returns null without a request.
            if (strEccId.Trim().Length == 0 &&  strCustomerId.Trim().Length == 0)
                return oEAR;

            if (strCustomerId.Trim().Length == 0)
                strCustomerId = "0";

            if (strEccId.Trim().Length == 0)
                strEccId = "0";

            string strUrl = m_strResourceBase_ecc_wws_api + "/api/dave/existingAgreements/" + strEccId + "/" + strCustomerId;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_ecc_wws_api, m_strResourceBase_ecc_wws_api + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;
                // Writes the reserve token field before sending so Execute, which picks the
                // reserve token for ecc_wws_api, uses this value; it replaces what strTokenReserve
                // held and stays there for later calls.
                m_strTokenReserve = "<ECC_WWS_API_TOKEN>";
                response = Execute(request, SPoCC_Endpunkt.ecc_wws_api);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    string strContent = response.Content;
                    // The reply is a bare JSON array and is deserialized directly into the list.
                    oEAR = JsonConvert.DeserializeObject<List<existingAgreementsResponse>>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oEAR;
        }
        #endregion
        #region SPOCC_GET_/api/ecc-wws-api/dave/supplier/activatedInterfaces/{supplierEccId}
        /// <summary>
        /// /api/ecc-wws-api/dave/supplier/activatedInterfaces/{supplierEccId}
        /// </summary>
        /// <param name="strEccId"> Leer oder 0 NICHT ERLAUBT</param>
        /// <returns>Liste von Objekten vom Typ activatedInterfacesResponse</returns>
        public List<activatedInterfacesResponse> SPOCC_GETactivatetedInterfaces(string strEccId)
        {
            List<activatedInterfacesResponse> oAIR = null;
            IRestResponse response = null;

            // Blank or "0" is rejected, unlike existingAgreements, where "0" is meaningful.
            if (strEccId.Trim().Length == 0 || strEccId.Trim() == "0")
                return oAIR;


            // /api/ecc-wws-api/dave/supplier/activatedInterfaces/11c83b78-ab6f-11eb-82fb-8f4282aba349
            string strUrl = m_strResourceBase_ecc_wws_api + "/api/dave/supplier/activatedInterfaces/" + strEccId;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_ecc_wws_api, m_strResourceBase_ecc_wws_api + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;
                // Same reserve-token assignment as existingAgreements, which also persists after
                // the call.
                m_strTokenReserve = "<ECC_WWS_API_TOKEN>";
                response = Execute(request, SPoCC_Endpunkt.ecc_wws_api);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    string strContent = response.Content;
                    oAIR = JsonConvert.DeserializeObject<List<activatedInterfacesResponse>>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oAIR;
        }
        #endregion
        #region SPOCC_GetAttributes
        /// <summary>
        /// SPoCC_GETattributes mit Standard-Sprache
        /// </summary>
        /// <returns></returns>
        public attributesResponse SPoCC_GETattributes()
        {
            return SPoCC_GETattributes(-1);
        }
        /// <summary>
        /// SPoCC_GETattributes
        /// </summary>
        /// <param name="iLanguageId"></param>
        /// <returns></returns>
        public attributesResponse SPoCC_GETattributes(int iLanguageId)
        {
            // -1 is replaced by language id 152; any other value is sent as given.
            if (iLanguageId == -1)
                iLanguageId = 152;      // DE?

            string strUrl = m_strResourceBase_eccService + "/api/attributes/" + iLanguageId.ToString();
            return SPOCC_attributes(strUrl);
        }

        /// <summary>
        /// Deserializes the attribute reply into one attributesResponse object.
        /// </summary>
        private attributesResponse SPOCC_attributes(string strUrl)
        {
            attributesResponse oAttributesResponse = null;

            IRestResponse response = null;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_eccService, m_strResourceBase_eccService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;
                response = Execute(request);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]" && response.Content.ToString().IndexOf("no data found for") == -1)
                {
                    string strContent = response.Content;
                    oAttributesResponse = JsonConvert.DeserializeObject<attributesResponse>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oAttributesResponse;
        }


       
 
        /// <summary>
        /// SPoCC_GETattributesList mit Standard-Sprache
        /// </summary>
        /// <returns></returns>
        public List<attributObject> SPoCC_GETattributesList()
        {
            return SPoCC_GETattributesList(-1);
        }
        /// <summary>
        /// SPoCC_GETattributesList
        /// </summary>
        /// <param name="iLanguageId"></param>
        /// <returns></returns>
        public List<attributObject> SPoCC_GETattributesList(int iLanguageId)
        {
            // -1 is replaced by language id 152, as in SPoCC_GETattributes.
            if (iLanguageId == -1)
                iLanguageId = 152;      // DE?

            string strUrl = m_strResourceBase_eccService + "/api/attributes/" + iLanguageId.ToString();

            List<attributObject> oAttributesResponse = null;

            IRestResponse response = null;

            // Replaces every occurrence of the base name with its _test form.
            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_eccService, m_strResourceBase_eccService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;
                response = Execute(request);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]" && response.Content.ToString().IndexOf("no data found for") == -1)
                {
                    string strContent = response.Content;

                    // "gtins":{"053000854678":[4635],"053000968993":[4635],"053000145251":[4635],"053000817079":[4635],"053000951537":[4635],

                    strContent = "[" + strContent.Substring(1);
                    // Together with the previous statement this swaps the outer braces for
                    // brackets: "{...}" becomes "[...]", keeping the content between them.
                    strContent = strContent.Substring(0, strContent.Length - 1);
                    strContent = strContent + "]";

                    // {"id":56268,"name":"123456-654321 (Graphic File)","languageId":52,"type":{"id":5,"text":"Filename EDA","prio":0,"isMultiselectable":false,"language":52},"gtins":{"053000854678":[4635],"053000968993"

                    string strQuerymuster = "\"([^\"]*)\"\\s*:{";
                    // The pattern matches any quoted key followed by optional whitespace and ":{",
                    // at any depth. Example: ["1":{"id":5},"2":{"id":6}] becomes
                    // [{"id":5},{"id":6}], turning a keyed object into an array.
                    Regex rx = new Regex(strQuerymuster);
                    strContent = rx.Replace(strContent, "{");

                    // Die http-Antwort lässt sich so nicht direkt deserialisieren, daher werden mit Regex alle: {...":{ entfernt

                    oAttributesResponse = JsonConvert.DeserializeObject<List<attributObject>>(strContent);

                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oAttributesResponse;
        }

        #endregion



        #region IMAGES
        #region GET
        /// <summary>
        /// Test, http://apidoc.gs1de.de/#!/-----------------------------
        /// </summary>
        /// <param name="strGTIN"></param>
        /// <returns></returns>
        public articleDataResponseList SPoCC_GETimagesGTIN(string strGTIN)
        {
            // Uses the instance default width m_iMinWidth.
            return SPoCC_GETimages(strGTIN, "", "", "", "", m_iMinWidth);
        }
        public articleDataResponseList SPoCC_GETimagesGTIN(string strGTIN, int iMinWidth)
        {
            return SPoCC_GETimages(strGTIN, "", "", "", "", iMinWidth);
        }

        /// <summary>
        /// Test, http://apidoc.gs1de.de/#!/-----------------------------
        /// </summary>
        /// <param name="strEccId"></param>
        /// <returns></returns>
        public articleDataResponseList SPoCC_GETimagesECCID(string strEccId)
        {
            // ECCID lookup with the default width.
            return SPoCC_GETimages("", strEccId, "", "", "", m_iMinWidth);
        }
        public articleDataResponseList SPoCC_GETimagesECCID(string strEccId, int iMinWidth)
        {
            return SPoCC_GETimages("", strEccId, "", "", "", iMinWidth);
        }


        //001046691/011
        //001846691011
        public articleDataResponseList SPoCC_GETimagesFabArtNr(string strMfGln, string strFabArtNr)
        {
            // Manufacturer GLN plus manufacturer article number, default width.
            return SPoCC_GETimages("", "", strMfGln, strFabArtNr, "", m_iMinWidth);
        }
        public articleDataResponseList SPoCC_GETimagesFabArtNr(string strMfGln, string strFabArtNr, int iMinWidth)
        {
            return SPoCC_GETimages("", "", strMfGln, strFabArtNr, "", iMinWidth);
        }

        public articleDataResponseList SPoCC_GETimagesKatNr(string strMfGln, string strKatNr)
        {
            // Manufacturer GLN plus catalogue number, default width.
            return SPoCC_GETimages("", "", strMfGln, "", strKatNr, m_iMinWidth);
        }
        public articleDataResponseList SPoCC_GETimagesKatNr(string strMfGln, string strKatNr, int iMinWidth)
        {
            return SPoCC_GETimages("", "", strMfGln, "", strKatNr, iMinWidth);
        }

        /// <summary>
        /// Test, http://apidoc.gs1de.de/#!/-----------------------------
        /// </summary>
        /// <param name="strGTIN"></param>
        /// <param name="strEccId"></param>
        /// <param name="strMfGln"></param>
        /// <param name="strFabArtNr"></param>
        /// <param name="strKatNr"></param>
        /// <param name="iMinWidth"></param>
        /// <returns></returns>
        protected articleDataResponseList SPoCC_GETimages(string strGTIN, string strEccId, string strMfGln, string strFabArtNr, string strKatNr, int iMinWidth)
        {
            // Picks one lookup in order: GTIN, then ECCID, then mfGln with manufacturer number,
            // then mfGln with catalogue number; later arguments are ignored once an earlier one is
            // non-blank.
            string strUrl = "";

            if (strGTIN.Trim().Length != 0)
                strUrl = m_strResourceBase_eccService + "/api/images/imagesForArticle/" + iMinWidth.ToString() + "?" + "gtin=" + strGTIN.Trim();

            else if (strEccId.Trim().Length != 0)
                strUrl = m_strResourceBase_eccService + "/api/images/imagesForArticle/" + iMinWidth.ToString() + "?" + "eccId=" + strEccId.Trim();

            else if (strMfGln.Trim().Length != 0 && strFabArtNr.Trim().Length != 0)
            {
                // Slashes are removed before the number is put into the query.
                if (strFabArtNr.Contains("/"))
                    strFabArtNr = strFabArtNr.Replace("/", "");

                strUrl = m_strResourceBase_eccService + "/api/images/imagesForArticle/" + iMinWidth.ToString() + "?" + "mfArticleNumber=" + strFabArtNr.Trim() + "&mfGln=" + strMfGln.Trim();
            }

            else if (strMfGln.Trim().Length != 0 && strKatNr.Trim().Length != 0)
            {
                if (strKatNr.Contains("/"))
                    strKatNr = strKatNr.Replace("/", "");

                strUrl = m_strResourceBase_eccService + "/api/images/imagesForArticle/" + iMinWidth.ToString() + "?" + "mfGln=" + strMfGln.Trim() + "&supplierCatalogNumber=" + strKatNr.Trim();
            }
            
            // No usable combination leaves the URL empty and returns null without a request.
            if(strUrl.Trim().Length == 0)
                return null;

            // The reply is read as article data, through the same helper as the articleData calls.
            articleDataResponseList oArticleDataResponseList = SPOCC_articleData(strUrl);
            return oArticleDataResponseList;
        }


        #endregion
        #region GET imagesSearch
        /// <summary>
        /// SPoCC_GETimagesSearchGTIN mit iMinWidth = 300 und iImageType = 1
        /// </summary>
        /// <param name="strGTIN"></param>
        /// <returns></returns>
        public imagesResponseObject[] SPoCC_GETimagesSearchGTIN(string strGTIN)
        {
            // The search array has four pipe-separated slots; the GTIN goes in the fourth, giving
            // "|||" + GTIN.
            string strPipe = "|||" + strGTIN.Trim();
            return SPoCC_GETimagesSearch(strPipe, 300, 1);
        }
        /// <summary>
        /// SPoCC_GETimagesSearchGTIN mit iImageType = 1
        /// </summary>
        /// <param name="strGTIN"></param>
        /// <param name="iMinWidth"></param>
        /// <returns></returns>
        public imagesResponseObject[] SPoCC_GETimagesSearchGTIN(string strGTIN, int iMinWidth)
        {
            string strPipe = "|||" + strGTIN.Trim();
            // Image type 1 is the default for this overload.
            return SPoCC_GETimagesSearch(strPipe, iMinWidth, 1);
        }
        /// <summary>
        /// SPoCC_GETimagesSearchGTIN
        /// </summary>
        /// <param name="strGTIN">GTIN</param>
        /// <param name="iMinWidth">500, 300, 200, 100</param>
        /// <param name="imageType">
        /// 1 = AVAILABLE, 
        /// 2 = ADDITION, 
        /// 3 = ALL_ADDITIONAL, 
        /// 4 = ALL_EXCEPT_ON_PACKING, 
        /// 5 = VARIABLE, 
        /// 6 = BROKEN_PACKAGE
        /// </param>
        /// <returns></returns>
        public imagesResponseObject[] SPoCC_GETimagesSearchGTIN(string strGTIN, int iMinWidth, int imageType)
        {
            string strPipe = "|||" + strGTIN.Trim();
            return SPoCC_GETimagesSearch(strPipe, iMinWidth, imageType);
        }

        /// <summary>
        /// SPoCC_GETimagesSearchECCID, mit iMinWidth = 300 und iImageType = 1
        /// </summary>
        /// <param name="strECCID"></param>
        /// <returns></returns>
        public imagesResponseObject[] SPoCC_GETimagesSearchECCID(string strECCID)
        {
            // The ECCID goes in the second slot: "|" + ECCID + "||".
            string strPipe = "|" + strECCID.Trim() + "||";
            return SPoCC_GETimagesSearch(strPipe, 300, 1);
        }
        /// <summary>
        /// SPoCC_GETimagesSearchECCID, mit iImageType = 1
        /// </summary>
        /// <param name="strECCID"></param>
        /// <param name="iMinWidth"></param>
        /// <returns></returns>
        public imagesResponseObject[] SPoCC_GETimagesSearchECCID(string strECCID, int iMinWidth)
        {
            // Same layout with a caller-chosen width.
            string strPipe = "|" + strECCID.Trim() + "||" ;
            return SPoCC_GETimagesSearch(strPipe, iMinWidth, 1);
        }
        /// <summary>
        /// SPoCC_GETimagesSearchECCID
        /// </summary>
        /// <param name="strECCID">ECCID</param>
        /// <param name="iMinWidth">500, 300, 200, 100</param>
        /// <param name="imageType">
        /// 1 = AVAILABLE, 
        /// 2 = ADDITION, 
        /// 3 = ALL_ADDITIONAL, 
        /// 4 = ALL_EXCEPT_ON_PACKING, 
        /// 5 = VARIABLE, 
        /// 6 = BROKEN_PACKAGE
        /// </param>
        /// <returns></returns>
        public imagesResponseObject[] SPoCC_GETimagesSearchECCID(string strECCID, int iMinWidth, int imageType)
        {
            string strPipe = "|" + strECCID.Trim() + "||";
            return SPoCC_GETimagesSearch(strPipe, iMinWidth, imageType);
        }

        /// <summary>
        /// SPoCC_GETimagesSearchGTINuECCID, mit iMinWidth = 300 und iImageType = 1
        /// </summary>
        /// <param name="strGTIN"></param>
        /// <returns></returns>
        public imagesResponseObject[] SPoCC_GETimagesSearchGTINuECCID(string strGTIN, string strECCID)
        {
            // ECCID in the second slot and GTIN in the fourth; the ECCID is not trimmed here.
            string strPipe = "|" + strECCID + "||" + strGTIN.Trim();
            return SPoCC_GETimagesSearch(strPipe, 300, 1);
        }
        /// <summary>
        /// SPoCC_GETimagesSearchGTINuECCID, mit iImageType = 1
        /// </summary>
        /// <param name="strGTIN"></param>
        /// <param name="iMinWidth"></param>
        /// <returns></returns>
        public imagesResponseObject[] SPoCC_GETimagesSearchGTINuECCID(string strGTIN, string strECCID, int iMinWidth)
        {
            // Same layout with a caller-chosen width and image type 1.
            string strPipe = "|" + strECCID + "||" + strGTIN.Trim();
            return SPoCC_GETimagesSearch(strPipe, iMinWidth, 1);
        }
        /// <summary>
        /// SPoCC_GETimagesSearchGTINuECCID
        /// </summary>
        /// <param name="strGTIN">GTIN</param>
        /// <param name="iMinWidth">500, 300, 200, 100</param>
        /// <param name="imageType">
        /// 1 = AVAILABLE, 
        /// 2 = ADDITION, 
        /// 3 = ALL_ADDITIONAL, 
        /// 4 = ALL_EXCEPT_ON_PACKING, 
        /// 5 = VARIABLE, 
        /// 6 = BROKEN_PACKAGE
        /// </param>
        /// <returns></returns>
        public imagesResponseObject[] SPoCC_GETimagesSearchGTINuECCID(string strGTIN, string strECCID, int iMinWidth, int imageType)
        {
            string strPipe = "|" + strECCID + "||" + strGTIN.Trim();
            return SPoCC_GETimagesSearch(strPipe, iMinWidth, imageType);
        }

        /// <summary>
        /// SPoCC_GETimagesSearch
        /// Anwendungsbeispiel:
        /// /api/images/search/?array=%7C%7C%7C4056759066398&imageType=1&minWidth=300
        /// Erlaubte Werte:
        /// minWidth, 500, 300, 200, 100
        /// imageType: 1 = AVAILABLE, 2 = ADDITION, 3 = ALL_ADDITIONAL, 4 = ALL_EXCEPT_ON_PACKING, 5 = VARIABLE, 6 = BROKEN_PACKAGE
        /// </summary>
        /// <param name="strSearchString"></param>
        /// <returns></returns>
        protected imagesResponseObject[] SPoCC_GETimagesSearch(string strSearchString, int iMinWidth, int iImageType)
        {
            // A blank search string returns null.
            if (strSearchString.Trim().Length == 0)
                return null;

            // Überprüfen ob genau drei "|" enthalten sind
            string strTest = strSearchString.Replace("|", "");
            // Requires exactly three pipes: "|E||" has trimmed length 4 and 1 after removing
            // pipes, and 4 - 3 = 1 passes; two or four pipes return null.
            if (strTest.Trim().Length != strSearchString.Trim().Length - 3 )
            {
                return null;
            }

            // Pipes are URL-encoded, so "|||123" is sent as %7C%7C%7C123.
            strSearchString = strSearchString.Replace("|", "%7C");
            string strUrl = "";

            strUrl = m_strResourceBase_eccService + "/api/images/search/?array=" + strSearchString.Trim() +  "&imageType=" + iImageType.ToString() + "&minWidth=" + iMinWidth.ToString();

            if(strUrl.Trim().Length == 0)
                return null;

            // The reply is a bare JSON array of image objects.
            imagesResponseObject[] oimagesResponseObject = SPOCC_imagesResponse(strUrl);
            return oimagesResponseObject;
        }

        private imagesResponseObject[] SPOCC_imagesResponse(string strUrl)
        {
            imagesResponseObject[] oImagesResponseObject = null;
            IRestResponse response = null;

            // Replaces every occurrence of the base name with its _test form.
            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_eccService, m_strResourceBase_eccService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;
                response = Execute(request);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    string strContent = response.Content;
                    // Deserialized directly as an array, without a wrapping root.
                    oImagesResponseObject = JsonConvert.DeserializeObject<imagesResponseObject[]>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oImagesResponseObject;
        }

        #endregion
        #region POST
        /// <summary>
        /// Neues Bild von einem Payload hochladen
        /// POST /api/images
        /// </summary>
        /// <param name="cArticleDetails"></param>
        /// <returns></returns>
        public articleDataResponseList SPoCC_POSTimages( uploadImageArticleDetails cArticleDetails)
        {
            articleDataResponseList oArticleDataResponseList = null;
            IRestResponse response = null;

            RestRequest request = new RestRequest();
            // The _test suffix is built into the resource directly rather than by replacement.
            request.Resource = (m_bTest ? m_strResourceBase_eccService + "_test" : m_strResourceBase_eccService) + "/api/images";

            try
            {
                request.Method = Method.POST;
                request.RequestFormat = DataFormat.Json;
                // The article details are the whole JSON body.
                request.AddJsonBody(cArticleDetails);

                response = Execute(request);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]" && response.Content.ToString().IndexOf("no data found for") == -1)
                {
                    string strContent = response.Content;
                    // A 200 reply is read as article data.
                    oArticleDataResponseList = JsonConvert.DeserializeObject<articleDataResponseList>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oArticleDataResponseList;
        }


        public int SPoCC_POSTimagesUpload(uploadImageReqBody cImageData, string strDateiPfad)
        {
            // -1 means no upload happened, returned for a blank path.
            int iImageId = -1;
            articleImageId oArticleImageId = null;
            if (strDateiPfad.Trim().Length == 0)
                return iImageId;

            // Reading happens outside the try block, so a missing or unreadable file throws its
            // original exception rather than a WebException.
            byte[] bytes = File.ReadAllBytes(strDateiPfad);
            // The file bytes are sent as a base64 string in the imageData field.
            string encimageData = Convert.ToBase64String(bytes);
            IRestResponse response = null;

            RestRequest request = new RestRequest();
            request.Resource = (m_bTest ? m_strResourceBase_eccService + "_test" : m_strResourceBase_eccService) + "/api/images/upload";

            // Writes the encoded data into the caller's object, which keeps it after the call.
            cImageData.imageData = encimageData;
            request.AddJsonBody(cImageData);

            try
            {
                request.Method = Method.POST;
                request.RequestFormat = DataFormat.Json;
                request.AddJsonBody(cImageData);

                response = Execute(request);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                string strContent = response.Content;
                // The id is read from the body whatever the status code is.
                oArticleImageId = JsonConvert.DeserializeObject<articleImageId>(strContent);
                iImageId = oArticleImageId.imageId;
            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return iImageId;
        }


        #endregion
        #endregion

        /// <summary>
        /// SPoCC_POSTbookmarkArticles
        /// </summary>
        /// <param name="cBookmarkArticle">
        /// iDeviceId: positive integer, represents the device that registered the bookmarked articles, for identification doesn't need a real value.
        /// gtinList: list of product IDs that the device was interested in
        /// deviceStatus: status of the device: 0 = online / 1 = offline
        /// localTimestamp: iso date string that represents the datetime as read from the device's clock. milliseconds after 3 seconds are ignored, converted to UTC
        /// </param>
        /// <returns></returns>
        public bool SPoCC_POSTbookmarkArticles(bookmarkArticlesReqBody cBookmarkArticle)
        {
            bool bResult = false;
            IRestResponse response = null;

            RestRequest request = new RestRequest();
            // Resource is built with the _test suffix directly.
            request.Resource = (m_bTest ? m_strResourceBase_eccService + "_test" : m_strResourceBase_eccService) + "/api/bookmarkArticles";

            try
            {
                request.Method = Method.POST;
                request.RequestFormat = DataFormat.Json;
                request.AddJsonBody(cBookmarkArticle);

                response = Execute(request);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                string strContent = response.Content;
                // True only for HTTP 200; the reply body is not read.
                bResult = (response.StatusCode == HttpStatusCode.OK);
            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return bResult;
        }


        /// <summary>
        /// SPoCC_GETbookmarkedArticles mit Parameter 
        /// iDeviceId "Only 0 is allowed as device id at the moment." = 0, 
        /// str ISODateFrom ""                                          = "", 
        /// strISODateUntil ""                                          = "" und
        /// iDetailLevel     0 (standard)                               = 0
        /// </summary>
        /// <returns>bookmarkArticlesResponseList</returns>
        public bookmarkArticlesResponseList SPoCC_GETbookmarkedArticles()
        {
            
            // Device 0, no date filters, detail level 0.
            return SPoCC_GETbookmarkedArticles(0, "", "", 0) ;
        }
        /// <summary>
        /// SPoCC_GETbookmarkedArticles mit Parameter 
        /// str ISODateFrom ""                                          = "", 
        /// strISODateUntil ""                                          = "" und
        /// iDetailLevel     0 (standard)                               = 0
        /// </summary>
        /// <param name="iDeviceId">device Id - Only 0 is allowed as device id at the moment.</param>
        /// <returns>bookmarkArticlesResponseList</returns>
        public bookmarkArticlesResponseList SPoCC_GETbookmarkedArticles(int iDeviceId)
        {
            // No date filters, detail level 0.
            return SPoCC_GETbookmarkedArticles(iDeviceId, "", "", 0);
        }

        /// <summary>
        /// SPoCC_GETbookmarkedArticles mit Parameter 
        /// strISODateUntil ""                                          = "" und
        /// iDetailLevel     0 (standard)                               = 0
        /// </summary>
        /// <param name="iDeviceId"> Only 0 is allowed as device id at the moment.</param>
        /// <param name="strISODateFrom">filter bookmarks by a time period. optional. date + time in iso-format with second precision, example '2020-11-10T15:42:20'</param> 
        /// <returns>bookmarkArticlesResponseList</returns>
        public bookmarkArticlesResponseList SPoCC_GETbookmarkedArticles(int iDeviceId, string strISODateFrom)
        {
            // No end date, detail level 0.
            return SPoCC_GETbookmarkedArticles(iDeviceId, strISODateFrom, "", 0);
        }
        /// <summary>
        /// SPoCC_GETbookmarkedArticles mit Parameter 
        /// iDetailLevel     0 (standard)                               = 0
        /// </summary>
        /// <param name="iDeviceId">Only 0 is allowed as device id at the moment.</param>
        /// <param name="strISODateFrom">filter bookmarks by a time period. optional. date + time in iso-format with second precision, example '2020-11-10T15:42:20'</param>
        /// <param name="strISODateUntil">strISODateUntil optional. date + time in iso-format with second precision, example '2020-11-10T15:42:20'</param>
        /// <returns>bookmarkArticlesResponseList</returns>
        public bookmarkArticlesResponseList SPoCC_GETbookmarkedArticles(int iDeviceId, string strISODateFrom, string strISODateUntil)
        {
            // Detail level 0.
            return SPoCC_GETbookmarkedArticles(iDeviceId, strISODateFrom, strISODateUntil, 0);
        }

        /// <summary>
        /// SPoCC_GETbookmarkedArticles
        /// </summary>
        /// <param name="iDeviceId">Only 0 is allowed as device id at the moment.</param>
        /// <param name="strISODateFrom">filter bookmarks by a time period. optional. date + time in iso-format with second precision, example '2020-11-10T15:42:20'</param>
        /// <param name="strISODateUntil">strISODateUntil optional. date + time in iso-format with second precision, example '2020-11-10T15:42:20'</param>
        /// <param name="iDetailLevel">
        /// 0 for standard data set 
        /// 1 for extended (only gtin currently)
        /// 2 for full data set(productID, gtin, eccID, supplierGln, manufacturerGln, customerArticleId)
        /// 3 for limited data set(productID, gtin, eccID)
        /// </param>
        /// <returns>bookmarkArticlesResponseList</returns>
        public bookmarkArticlesResponseList SPoCC_GETbookmarkedArticles(int iDeviceId, string strISODateFrom, string strISODateUntil, int iDetailLevel)
        {
            bookmarkArticlesResponseList oBookmarkArticlesResponseList = null;
            IRestResponse response = null;

            RestRequest request = new RestRequest();
            // The device id is the last path segment.
            request.Resource = (m_bTest ? m_strResourceBase_eccService + "_test" : m_strResourceBase_eccService) + "/api/bookmarkArticles/" + iDeviceId.ToString();
            // The from and until filters travel as HTTP headers, not query parameters, and only
            // when non-blank.
            if(strISODateFrom.Trim().Length != 0)
                request.AddHeader("from", strISODateFrom);

            if (strISODateUntil.Trim().Length != 0)
                request.AddHeader("until", strISODateUntil);

            // detailLevel is always sent, even for the default 0.
            request.AddHeader("detailLevel", iDetailLevel.ToString());

            try
            {
                response = Execute(request);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]" )
                {
                    string strContent = response.Content;
                    // A 200 reply that is neither empty nor "[]" is deserialized directly.
                    oBookmarkArticlesResponseList = JsonConvert.DeserializeObject<bookmarkArticlesResponseList>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }
            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oBookmarkArticlesResponseList;
        }
        
        
        
        #region SPOCC_GETsuppliersPricat
        /// <summary>
        /// PricadType = PRIVATE
        /// </summary>
        /// <param name="strCountry">de, at, usw.</param>
        /// <returns>Liste der Lieferanten</returns>
        public SupplierObjectList SPoCC_GETsuppliersPricatPrivate(string strCountry)
        {
            // The country filter is optional and lowercased when given.
            string strUrl = m_strResourceBase_eccService + "/api/suppliers/pricat/private";

            // https://content-online.net/api/suppliers/pricat/private?country=de
            if (strCountry.Trim().Length != 0)
                strUrl = strUrl + "?country=" + strCountry.Trim().ToLower();

            return SPoCC_GETsuppliersPricat(strUrl);
        }

        /// <summary>
        /// pricatType = UNION
        /// </summary>
        /// <param name="strCountry">de, at, usw.</param>
        /// <returns>Liste der Lieferanten</returns>
        public SupplierObjectList SPoCC_GETsuppliersPricatUnion(string strCountry)
        {
            // Same pattern with the union resource.
            string strUrl = m_strResourceBase_eccService + "/api/suppliers/pricat/union";

            // https://content-online.net/api/suppliers/pricat/union?country=de
            if (strCountry.Trim().Length != 0)
                strUrl = strUrl + "?country=" + strCountry.Trim().ToLower();

            return SPoCC_GETsuppliersPricat(strUrl);
        }

        /// <summary>
        /// pricatType = GLOBAL
        /// </summary>
        /// <param name="strCountry">de, at, usw.</param>
        /// <returns>Liste der Lieferanten</returns>
        public SupplierObjectList SPoCC_GETsuppliersPricatGlobal(string strCountry)
        {
            // Same pattern with the global resource.
            string strUrl = m_strResourceBase_eccService + "/api/suppliers/pricat/global";

            // https://content-online.net/api/suppliers/pricat/global?country=de
            if (strCountry.Trim().Length != 0)
                strUrl = strUrl + "?country=" + strCountry.Trim().ToLower();

            return SPoCC_GETsuppliersPricat(strUrl);
        }

        /// <summary>
        /// returns a list of a suppliers that are shared with the current spo retailer with their pricat permissions.
        /// </summary>
        /// <param name="strCountry">de, at, usw.</param>
        /// <returns>Liste der Lieferanten</returns>
        public SupplierObjectList SPoCC_GETsuppliersPricatWithPermissions(string strCountry)
        {
            // Same pattern with the withPermissions resource.
            string strUrl = m_strResourceBase_eccService + "/api/suppliers/pricat/withPermissions";

            // https://content-online.net/api/suppliers/pricat/withPermissions?country=de
            if (strCountry.Trim().Length != 0)
                strUrl = strUrl + "?country=" + strCountry.Trim().ToLower();

            return SPoCC_GETsuppliersPricat(strUrl);
        }


        /// <summary>
        /// Shared GET for the supplier lists; the reply array is wrapped under the root supplier
        /// before deserialization.
        /// </summary>
        private SupplierObjectList SPoCC_GETsuppliersPricat(string strUrl)
        {
            SupplierObjectList oSupplierObjectList = null;
            IRestResponse response = null;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_eccService, m_strResourceBase_eccService + "_test");

            RestRequest request = new RestRequest();
            request.Resource = strUrl;

            try
            {
                response = Execute(request);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    // für die Deseralisation muss die json-Nachricht an den root node supplier gedreht werden  supplier: [...Response des Webservices....]
                    string strContent = response.Content;
                    // "[...]" becomes "{supplier:[...]}".
                    strContent = "{supplier:" + strContent + "}";
                    oSupplierObjectList = JsonConvert.DeserializeObject<SupplierObjectList>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }
            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oSupplierObjectList;
        }


        #endregion
        #region SPOCC_GETsuppliers
        /// <summary>
        /// bei der API-Schnittstelle wird keine suGln übergeben
        /// </summary>
        /// <returns></returns>
        public SupplierObjectList SPoCC_GETsupplierList()
        {
             // An empty GLN selects the list/ resource.
             return SPoCC_GETsupplierList("");
        }
        /// <summary>
        /// Wenn die GLN leer ist, wird list/ übermittelt, sonst die GLN
        /// </summary>
        /// <param name="strGLN">
        /// </param>
        /// <returns></returns>
        public SupplierObjectList SPoCC_GETsupplierList(string strGLN)
        {
            string strUrl = m_strResourceBase_eccService + "/api/suppliers/";

            // A blank GLN requests suppliers/list/; otherwise the GLN becomes the last path
            // segment.
            if (strGLN.Trim().Length == 0)
                strUrl = strUrl + "list/";
            else
                strUrl = strUrl + strGLN;

            return SPoCC_GETsupplierData(strUrl);
        }

        public SupplierObjectList SPoCCGETsupplierListById(string strECC_ID)
        {
            // A blank ECC id returns null without a request.
            if (strECC_ID.Trim().Length == 0)
                return null;

            string strUrl = m_strResourceBase_eccService + "/api/suppliers/byId/";
            strUrl = strUrl + strECC_ID;

            return SPoCC_GETsupplierData(strUrl);
        }



        /// <summary>
        /// Same flow as SPoCC_GETsuppliersPricat, wrapping the reply under supplier.
        /// </summary>
        private SupplierObjectList SPoCC_GETsupplierData(string strUrl)
        {
            SupplierObjectList oSupplierObjectList = null;
            IRestResponse response = null;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_eccService, m_strResourceBase_eccService + "_test");

            RestRequest request = new RestRequest();
            request.Resource = strUrl;

            try
            {
                response = Execute(request);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    // für die Deseralisation muss die json-Nachricht an den root node supplier gedreht werden  supplier: [...Response des Webservices....]
                    string strContent = response.Content;
                    strContent = "{supplier:" + strContent + "}";
                    oSupplierObjectList = JsonConvert.DeserializeObject<SupplierObjectList>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }
            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oSupplierObjectList;
        }

        #endregion

        #region SupplierStockData
        public StocksQueryResponse SPOCC_GETsupplierStockDataAvailabilities(string strSupplierGLNorECCID, string strRetailerGLNorECCID, string strGTIN)
        {
            // Defaults the requested quantity to 1.
            return SPOCC_GETsupplierStockDataAvailabilities(strSupplierGLNorECCID, strRetailerGLNorECCID, strGTIN, 1);
        }

        public StocksQueryResponse SPOCC_GETsupplierStockDataAvailabilities(string strSupplierGLNorECCID, string strRetailerGLNorECCID, string strGTIN, int iMenge)
        {
            // Defaults the stock type to immediately.
            return SPOCC_GETsupplierStockDataAvailabilities(strSupplierGLNorECCID, strRetailerGLNorECCID, strGTIN, iMenge, stockType.immediately);
        }
        public StocksQueryResponse SPOCC_GETsupplierStockDataAvailabilities(string strSupplierGLNorECCID, string strRetailerGLNorECCID, string strGTIN, int iMenge, stockType iTyp)
        {
            StocksQueryResponse oResponse = null;
            IRestResponse response = null;

            // A quantity of 0 returns null; negative quantities are sent.
            if (iMenge == 0)
                return oResponse;

            if (strGTIN.Trim().Length == 0)
                return oResponse;

            if (strSupplierGLNorECCID.Trim().Length == 0)
                return oResponse;

            if (strRetailerGLNorECCID.Trim().Length == 0)
                return oResponse;

            // Ids shorter than 12 are padded to at least 5 characters: "123" becomes "00123",
            // while a 7-character id stays 7 and fails the length test below.
            if(strSupplierGLNorECCID.Trim().Length < 12)
                strSupplierGLNorECCID = strSupplierGLNorECCID.Trim().PadLeft(5, '0');

            if (strRetailerGLNorECCID.Trim().Length < 12)
                strRetailerGLNorECCID = strRetailerGLNorECCID.Trim().PadLeft(5, '0');

            // After padding, only 5, 12 or 13 characters are accepted.
            if (strSupplierGLNorECCID.Trim().Length != 13 && strSupplierGLNorECCID.Trim().Length != 12 && strSupplierGLNorECCID.Trim().Length != 5)
                return oResponse;

            if (strRetailerGLNorECCID.Trim().Length != 13 && strRetailerGLNorECCID.Trim().Length != 12 && strRetailerGLNorECCID.Trim().Length != 5)
                return oResponse;

            // A 12-character id gets a leading 0 to reach 13.
            if (strSupplierGLNorECCID.Trim().Length == 12)
                strSupplierGLNorECCID = "0" + strSupplierGLNorECCID.Trim();

            if (strRetailerGLNorECCID.Trim().Length == 12)
                strRetailerGLNorECCID = "0" + strRetailerGLNorECCID.Trim();

            // Only a GTIN of 12 characters after trimming gets a leading 0; other lengths go out
            // unchanged.
            if (strGTIN.Trim().Length == 12)
                strGTIN = "0" + strGTIN;

            string strTyp = "1";
            // Every enum value maps to "1".
            switch (iTyp)
            {
                case stockType.immediately:
                    {
                        strTyp = "1";
                        break;
                    }
                default:
                    {
                        strTyp = "1";
                        break;
                    }
            }

            // supplierStockData/availabilities/{gtin}/{supplierEccID}/{retailerEccId}?stockType={stockType}&requestedQuantity={requestedQuantity}
            RestRequest request = new RestRequest();
            // Path order: availabilities/{gtin}/{supplier}/{retailer}, with stockType and
            // requestedQuantity as query parameters.
            request.Resource = (m_bTest ? m_strResourceBase_globalStock + "_test" : m_strResourceBase_globalStock) + "/api/supplierStockData/availabilities/" + strGTIN + "/" + strSupplierGLNorECCID + "/" + strRetailerGLNorECCID + "?stockType=" + strTyp + "&requestedQuantity=" + iMenge.ToString();

            try
            {
                // Sent with the global-stock token choice.
                response = Execute(request, SPoCC_Endpunkt.globalStock);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    string strContent = response.Content;
                    oResponse = JsonConvert.DeserializeObject<StocksQueryResponse>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }
            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oResponse;
        }
        public stockListSupplierResponse SPoCC_GETsupplierStockListByIDs(string strSupplierGLNorECCID, string strRetailerGLNorECCID, string strGTIN)
        {
            List<string> strList = new List<string>();
            // A single GTIN becomes a one-element list.
            strList.Add(strGTIN);
            return SPoCC_GETsupplierStockListByIDs(strSupplierGLNorECCID, strRetailerGLNorECCID, strList);
        }

        /// <summary>
        /// HTTP Anweisung: GET /supplierStockData/listByIds/{supplierEccID}/{retailerEccId}?eanList={eanList} 
        /// Dokumentation: http://apidoc.gs1de.de/#!/supplierApi/getSupplierStockListByIds
        ///                https://gitlab.com/GS1Germany/spocc-rest-api-client/-/blob/master/csharp/RestSharp_CSharp.cs
        /// </summary>
        /// <param name="strSupplierGLNorECCID">GLN oder ECCEID des Lieferanten</param>
        /// <param name="strRetailerGLNorECCID">GLN oder ECCEID des Endverbrauchers</param>
        /// <param name="strListOfGTIN">Liste der GTINs</param>
        /// <returns>stockListSupplierResponse </returns>
        public stockListSupplierResponse SPoCC_GETsupplierStockListByIDs(string strSupplierGLNorECCID, string strRetailerGLNorECCID, List<string> strListOfGTIN)
        {
            stockListSupplierResponse oResponse = null;
            IRestResponse response = null;
            string strQuery = "";
            string strGTIN = "";

            if (strSupplierGLNorECCID.Trim().Length == 0)
                return oResponse;

            if (strRetailerGLNorECCID.Trim().Length == 0)
                return oResponse;

            // Same padding and length rules for supplier and retailer ids as in the availability
            // query.
            if (strSupplierGLNorECCID.Trim().Length < 12)
                strSupplierGLNorECCID = strSupplierGLNorECCID.Trim().PadLeft(5, '0');

            if (strRetailerGLNorECCID.Trim().Length < 12)
                strRetailerGLNorECCID = strRetailerGLNorECCID.Trim().PadLeft(5, '0');

            if (strSupplierGLNorECCID.Trim().Length != 13 && strSupplierGLNorECCID.Trim().Length != 12 && strSupplierGLNorECCID.Trim().Length != 5)
                return oResponse;

            if (strRetailerGLNorECCID.Trim().Length != 13 && strRetailerGLNorECCID.Trim().Length != 12 && strRetailerGLNorECCID.Trim().Length != 5)
                return oResponse;

            if (strSupplierGLNorECCID.Trim().Length == 12)
                strSupplierGLNorECCID = "0" + strSupplierGLNorECCID.Trim();

            if (strRetailerGLNorECCID.Trim().Length == 12)
                strRetailerGLNorECCID = "0" + strRetailerGLNorECCID.Trim();

            // An empty GTIN list returns null.
            if (strListOfGTIN.Count == 0)
                return oResponse;

            foreach (string s in strListOfGTIN)
            {
                // Any GTIN that is not 12 or 13 characters after trimming aborts the whole call
                // with null.
                if (s.Trim().Length != 13 && s.Trim().Length != 12)
                    return oResponse;

                strGTIN = s;
                if (s.Trim().Length == 12)
                    strGTIN = "0" + s;

                // Builds repeated keys, so two GTINs give "eanList=A&eanList=B&" before the
                // trailing separator is removed.
                strQuery = strQuery + "eanList=" + strGTIN + "&";
            }

            // Drops the last "&".
            if (strQuery.Trim().Length > 0)
                strQuery = strQuery.Substring(0,strQuery.Length - 1);

            // supplierStockData/listByIds/{supplierEccID}/{retailerEccId}?eanList={eanList}
            RestRequest request = new RestRequest();
            // Path order: listByIds/{supplier}/{retailer}?eanList=...
            request.Resource = (m_bTest ? m_strResourceBase_globalStock + "_test" : m_strResourceBase_globalStock) + "/api/supplierStockData/listByIds/" + strSupplierGLNorECCID + "/" + strRetailerGLNorECCID + "?" + strQuery;

            try
            {
                response = Execute(request, SPoCC_Endpunkt.globalStock);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    string strContent = response.Content;
                    oResponse = JsonConvert.DeserializeObject<stockListSupplierResponse>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }
            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oResponse;
        }


        public stockCheckSupplierResponse SPoCC_POSTsupplierStockDataCheckStock(postCheckEanBody[] cPostCheckEanBodyList, string strGLNorECCID, string strGLNorReailerID)
        {
            stockCheckSupplierResponse oResponse = null;
            // Both ids must be non-blank; no padding or length rules apply here.
            if ((strGLNorECCID.Trim().Length == 0) || (strGLNorReailerID.Trim().Length == 0))
                return oResponse;

            string strUrl = (m_bTest ? m_strResourceBase_globalStock + "_test" : m_strResourceBase_globalStock) + "/api/supplierStockData/checkStock/";
            // Ids are trimmed before going into the path.
            strUrl = strUrl + strGLNorECCID.Trim() + "/" + strGLNorReailerID.Trim();
            IRestResponse response = null;
            RestRequest request = new RestRequest();
            request.Resource = strUrl;

            try
            {
                request.Method = Method.POST;
                request.RequestFormat = DataFormat.Json;
                // The whole array of EAN bodies is the JSON body.
                request.AddJsonBody(cPostCheckEanBodyList);

                response = Execute(request, SPoCC_Endpunkt.globalStock);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                // A 200 body containing "no data found for" is not deserialized and is stored as
                // the error message instead.
                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]" && response.Content.ToString().IndexOf("no data found for") == -1)
                {
                    string strContent = response.Content;
                    oResponse = JsonConvert.DeserializeObject<stockCheckSupplierResponse>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                throw wex;
            }
            return oResponse;
        }
        #endregion

        #region salesOrder
        /// <summary>
        /// Bei der Funktion SPoCC_POSTsalesOrderOrder wird startStatus = 1 angenommen
        /// Status 1, neu angelegt (erzeugtes Verkaufsignal)
        /// </summary>
        /// <param name="cSalesorderDataRequest"></param>
        /// <param name="strGLNorECCID"></param>
        /// <param name="iChannelId"></param>
        /// <returns></returns>
        public bool SPoCC_POSTsalesOrderOrder(salesOrderDataReq cSalesorderDataRequest, string strGLNorECCID, int iChannelId)
        {
            // Start status 1 is the default.
            return SPoCC_POSTsalesOrderOrder(cSalesorderDataRequest, strGLNorECCID, iChannelId, 1);
        }
        /// <summary>
        /// https://apidoc.etailsolutions.com/#!/spoCC/3422b72e-3bec-42cc-932d-15634df97df6
        /// Diese Opration ermöglicht es Verkaufssignale entgegen zu nehmen 
        /// </summary>
        /// <param name="cSalesorderDataRequest"></param>
        /// <param name="strGLNorECCID"></param>
        /// <param name="iChannelId"></param>
        /// <param name="iStartStatus">
        /// 1 neu angelegt (erzeugtes Verkaufsignal)
        /// 2 übermittelt (an den Impulszentrale)
        /// 3 vollständig gemappt (mit Artikel)
        /// 4 erledigt (Verkaufssignal wurde in ein Bestellvorschlag umgesetzt)
        /// 5 Storniert
        /// 6 Technischer Fehler
        /// 7 Manuelle Nacharbeitung</param>
        /// <returns>bool</returns>
        public bool SPoCC_POSTsalesOrderOrder(salesOrderDataReq cSalesorderDataRequest, string strGLNorECCID, int iChannelId, int iStartStatus)
        {
            bool bRetVal = false;

            // A blank id or channel 0 returns false without a request.
            if ((strGLNorECCID.Trim().Length == 0) || iChannelId == 0)
                return bRetVal;

            //  https://apidoc.gs1de.de/#!/spoCC/3422b72e-3bec-42cc-932d-15634df97df6
            //  POST  /salesOrder/order/{ GLN / ECC-ID}/{channelId}?startStatus={startStatus}
            string strUrl = (m_bTest ? m_strResourceBase_transactionService + "_test" : m_strResourceBase_transactionService) + "/api/salesOrder/order/";
            // Example: id G, channel 7, status 1 gives salesOrder/order/G/7?startStatus=1 under
            // the transaction-service base.
            strUrl = strUrl + strGLNorECCID.Trim() + "/" + iChannelId.ToString() + "?startStatus=" + iStartStatus.ToString();

            IRestResponse response = null;
            RestRequest request = new RestRequest();
            request.Resource = strUrl;

            try
            {
                request.Method = Method.POST;
                request.RequestFormat = DataFormat.Json;

                request.AddJsonBody(cSalesorderDataRequest);

                // The transaction-service path is sent with the global-stock token choice.
                response = Execute(request, SPoCC_Endpunkt.globalStock);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;
                string strContent = response.Content;
                // True only for HTTP 200; the body is not read.
                if (response.StatusCode == HttpStatusCode.OK)
                    bRetVal = true;
            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return bRetVal;
        }

        public responseGetSalesOrderIds SPOCC_GETsalesOrderIds(string strGLNorECCID, int iStatusId, int iChannelId)
        {
            // Parcel info off by default.
            return SPOCC_GETsalesOrderIds(strGLNorECCID, iStatusId, iChannelId, false);
        }
        public responseGetSalesOrderIds SPOCC_GETsalesOrderIds(string strGLNorECCID, int iStatusId, int iChannelId, bool bParcelInfo)
        {
            // Shipping info off by default.
            return SPOCC_GETsalesOrderIds(strGLNorECCID, iStatusId, iChannelId, bParcelInfo, false);
        }
        /// <summary>
        /// https://apidoc.gs1de.de/#!/getSalesOrderIds
        /// /salesOrderIds/{ GLN / ECC-ID}/{statusId}/{channelId}?parcelInfo={parcelInfo}&shippingInfo={shippingInfo}
        /// </summary>
        /// <param name="strGLNorECCID"></param>
        /// <param name="iStatusId">
        /// 1 neu angelegt (erzeugtes Verkaufsignal)
        /// 2 übermittelt (an den Impulszentrale)
        /// 3 vollständig gemappt (mit Artikel)
        /// 4 erledigt (Verkaufssignal wurde in ein Bestellvorschlag umgesetzt)
        /// 5 Storniert
        /// 6 Technischer Fehler
        /// 7 Manuelle Nacharbeitung
        /// </param>
        /// <param name="iChannelId"></param>
        /// <param name="bParcelInfo"></param>
        /// <param name="bShippingInfo"></param>
        /// <returns></returns>
        public responseGetSalesOrderIds SPOCC_GETsalesOrderIds(string strGLNorECCID, int iStatusId, int iChannelId, bool bParcelInfo, bool bShippingInfo)
        {
            responseGetSalesOrderIds oResponse = null;

            // Status 0 or channel 0 returns null.
            if ((strGLNorECCID.Trim().Length == 0) || (iStatusId == 0) || iChannelId == 0)
                return oResponse;

            // ../salesOrderIds/{ GLN / ECC-ID}/{statusId}/{channelId}?parcelInfo={parcelInfo}&shippingInfo={shippingInfo}
            // https://apidoc.gs1de.de/#!/getSalesOrderIds
            string strUrl = m_strResourceBase_transactionService + "/api/salesOrderIds/";
            strUrl = strUrl + strGLNorECCID.Trim() + "/" + iStatusId.ToString() + "/" + iChannelId.ToString();
            // bool.ToString writes True or False with a capital letter, e.g.
            // ?parcelInfo=False&shippingInfo=True.
            strUrl = strUrl + "?parcelInfo=" + bParcelInfo.ToString() + "&shippingInfo=" + bShippingInfo.ToString();

            // The test suffix is added inside SPOCC_salesOrderIds by replacement.
            oResponse = SPOCC_salesOrderIds(strUrl);

            return oResponse;
        }

        /// <summary>
        /// Die URL lautet https://content-online.net/../salesOrderIds/{ GLN / ECC-ID}/{statusId}/{channelId}?parcelInfo={parcelInfo}&shippingInfo={shippingInfo}
        /// Ergebnis:
        /// {
        ///     "result":[
        ///          {"orderId":139202785,
        ///           "statusId":1,
        ///           "channelId":7,
        ///           "ecrId":161,
        ///           "where":1,
        ///           "currentStatusSince":"2021-12-15T14:05:14",
        ///           "spgln":"4000765000190",
        ///           "customerOrderId":"...",
        ///           "channelOrderId":"458660940986",
        ///           "totalAmount":5.4000,
        ///           "states":[{"statusId":1,"channelId":7,"statusSince":"2021-12-15T14:05:14","message":"","isOut":false},
        ///           {"statusId":2,"channelId":7,"statusSince":"2021-12-15T14:05:21","message":"","isOut":true},
        ///           {"statusId":4,"channelId":7,"statusSince":"2021-12-15T14:06:15","message":"","isOut":false}],
        ///           "items":[{"ean":"3017620422303","quantity":1},{"ean":"4006381333559","quantity":1}],
        ///           "parcelInfo":[],
        ///           "shippingData":[]
        ///           }]}
        /// </summary>
        /// <param name="strUrl">Aufruf siehe oben</param>
        /// <returns>responseGetSalesOrderIds</returns>
        private responseGetSalesOrderIds SPOCC_salesOrderIds(string strUrl)
        {
            // Deserializes the result object with the order array.
            responseGetSalesOrderIds oResponse = null;
            IRestResponse response = null;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_transactionService, m_strResourceBase_transactionService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;
                // Sent with the global-stock token choice.
                response = Execute(request, SPoCC_Endpunkt.globalStock);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    string strContent = response.Content;
                    oResponse = JsonConvert.DeserializeObject<responseGetSalesOrderIds>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oResponse;
        }

        /// <summary>
        /// Returns a responsePatchStatus400 for both accepted outcomes; the type covers both a 200
        /// and a 400 reply.
        /// </summary>
        public responsePatchStatus400 SPoCC_PATCHsalesOrderStatusChannel(statusChannelReqBodyList cStatusChannelReqBodyList, string strGLNorECCID, int iChannelId, int iSalesOrderNumber)
        {
            responsePatchStatus oResponse = null ;
            responsePatchStatus400 oResponse400 = null ;

            // A blank id, channel 0 or order 0 returns null without a request.
            if ((strGLNorECCID.Trim().Length == 0) || (iChannelId == 0) || iSalesOrderNumber == 0)
                return oResponse400;

            // http://{ host}:{ port}/spocc.transactionService/salesOrder/status/channel/{ supplierGlnOrEccId } /{ channelId } / { salesOrder }
            // http://localhost:7080/spocc.transactionService/salesOrder/status/channel/4056759000008/1/379217
            string strUrl = (m_bTest ? m_strResourceBase_transactionService + "_test" : m_strResourceBase_transactionService) + "/api/salesOrder/status/channel/";
            // Example: id G, channel 1, order 9 gives salesOrder/status/channel/G/1/9.
            strUrl = strUrl + strGLNorECCID.Trim() + "/" + iChannelId.ToString() + "/" + iSalesOrderNumber.ToString();

            IRestResponse response = null;
            RestRequest request = new RestRequest();
            request.Resource = strUrl;

            try
            {
                request.Method = Method.PATCH;
                request.RequestFormat = DataFormat.Json;
                request.AddJsonBody(cStatusChannelReqBodyList);

                // PATCH goes through the PATCH execute switch and the global-stock token choice.
                response = Execute(request, SPoCC_Endpunkt.globalStock);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;
                string strContent = response.Content;

                // Any other status, or a 200 with an empty, "[]" or "no data found" body, leaves
                // the return value null.
                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]" && response.Content.ToString().IndexOf("no data found for") == -1)
                {
                    oResponse = JsonConvert.DeserializeObject<responsePatchStatus>(strContent);

                    // On 200 the four counts are copied and the fields that only a 400 reply fills
                    // are set to -1 or null, so callers can tell a 200 result by noRequiredReason
                    // == -1.
                    oResponse400 = new responsePatchStatus400();
                    oResponse400.toBook = oResponse.toBook;
                    oResponse400.found = oResponse.found;
                    oResponse400.updated = oResponse.updated;
                    oResponse400.statusToOld = oResponse.statusToOld;
                    oResponse400.noRequiredReason = -1;
                    oResponse400.salesOrderNoRequiredReason = null;
                    oResponse400.notAllowedToSet = -1;
                    oResponse400.notAllowedToSetValues = null;
                    oResponse400.unknownStatus = -1;
                    oResponse400.unknownStatusValues = null;
                }
                else if (response.StatusCode == HttpStatusCode.BadRequest)
                {
                    // A 400 body is deserialized as it is, keeping the server's lists of rejected
                    // values.
                    oResponse400 = JsonConvert.DeserializeObject<responsePatchStatus400>(strContent);
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oResponse400;
        }

        public responseGetStatusChannelList SPOCC_GETsalesOrderStatusChannel(string strGLNorECCID, int iChannelId, int iSalesOrderNumber)
        {
            // Line number 0 is the default.
            return SPOCC_GETsalesOrderStatusChannel(strGLNorECCID, iChannelId, iSalesOrderNumber, 0);
        }

        public responseGetStatusChannelList SPOCC_GETsalesOrderStatusChannel(string strGLNorECCID, int iChannelId, int iSalesOrderNumber, int iSalesOrderLineNumber)
        {
            // FEHLERÜBERPRÜFUNG --------------------------------------------------------------------------/
            if ((strGLNorECCID.Trim().Length == 0) || (iChannelId == 0) || iSalesOrderNumber == 0)
                return null;
            // FEHLERÜBERPRÜFUNG ENDE --------------------------------------------------------------------/

            // ../salesOrder/status/channel/{ supplierGlnOrEccId } /{ channelId } / { salesOrder } / { salesOrderLineNumber } 
            string strUrl = m_strResourceBase_transactionService + "/api/salesOrder/status/channel/";

            // The line number is always appended, so 0 is sent as /0.
            strUrl = strUrl + strGLNorECCID.Trim() + "/" + iChannelId.ToString() + "/" + iSalesOrderNumber.ToString() + "/" + iSalesOrderLineNumber.ToString();
            return SPOCC_salesOrderStatusChannel(strUrl);
        }
        private responseGetStatusChannelList SPOCC_salesOrderStatusChannel(string strUrl)
        {
            responseGetStatusChannelList oResponse = null;
            IRestResponse response = null;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_transactionService, m_strResourceBase_transactionService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;
                response = Execute(request, SPoCC_Endpunkt.globalStock);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]" )
                {
                    string strContent = response.Content;
                    oResponse = JsonConvert.DeserializeObject<responseGetStatusChannelList>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oResponse;
        }

        public List<responseStatusPossible> SPOCC_GETsalesOrderStatusPossibleValues()
        {
            // .../salesOrder/status/possibleValues

            string strUrl = m_strResourceBase_transactionService + "/api/salesOrder/status/possibleValues";
            // The transaction-service base is replaced by its _test form inside the helper.
            return SPOCC_salesOrderStatusPossibleValues(strUrl);
        }

        private List<responseStatusPossible> SPOCC_salesOrderStatusPossibleValues(string strUrl)
        {
            List<responseStatusPossible> oListStatusPossible = null;
            IRestResponse response = null;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_transactionService, m_strResourceBase_transactionService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;
                response = Execute(request, SPoCC_Endpunkt.globalStock);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    string strContent = response.Content;
                    // The reply is an object keyed "0", "1", "2"….
                    Dictionary<string, responseStatusPossible> responseDictStaPos = JsonConvert.DeserializeObject<Dictionary<string, responseStatusPossible>>(strContent);

                    oListStatusPossible = new List<responseStatusPossible>();
                    // Keys are read by counting from 0 to Count - 1, so they must be consecutive
                    // from "0"; a gap raises KeyNotFoundException, which is rethrown as a
                    // WebException.
                    for (int i = 0; i < responseDictStaPos.Count; i++)
                        oListStatusPossible.Add(responseDictStaPos[i.ToString()]);

                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oListStatusPossible;
        }

        /// <summary>
        /// SPOCC_GETsalesOrderParcel
        /// </summary>
        /// <param name="strGLNorECCID">GLN oder ECCID</param>
        /// <param name="iChannelId">iChannelId</param>
        /// <param name="iSalesOrderNumber">Id</param>
        /// <returns></returns>
        public responseGetParcelData SPOCC_GETsalesOrderParcel(string strGLNorECCID, int iChannelId, int iSalesOrderNumber)
        {
            // FEHLERÜBERPRÜFUNG --------------------------------------------------------------------------/
            if ((strGLNorECCID.Trim().Length == 0) || (iChannelId == 0) || iSalesOrderNumber == 0)
                return null;
            // FEHLERÜBERPRÜFUNG ENDE --------------------------------------------------------------------/

            // ../salesOrder/parcel/{ GLN / ECC-ID }/{ channelId } /{ salesOrderNumber }
            string strUrl = m_strResourceBase_transactionService + "/api/salesOrder/parcel/";
            // Example: id G, channel 7, order 9 gives salesOrder/parcel/G/7/9.
            strUrl = strUrl + strGLNorECCID.Trim() + "/" + iChannelId.ToString() + "/" + iSalesOrderNumber.ToString();
            return SPOCC_salesOrderParcel(strUrl);
        }

        /// <summary>
        /// Deserializes the parcel data of one order.
        /// </summary>
        private responseGetParcelData SPOCC_salesOrderParcel(string strUrl)
        {
            responseGetParcelData oResponse = null;
            IRestResponse response = null;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_transactionService, m_strResourceBase_transactionService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;
                // Sent with the global-stock token choice.
                response = Execute(request, SPoCC_Endpunkt.globalStock);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    string strContent = response.Content;
                    oResponse = JsonConvert.DeserializeObject<responseGetParcelData>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oResponse;
        }

        public responseGetAvailableShippingInfosList SPOCC_GETsalesOrderShippingParcelInfo(string strGLNorECCID, int iChannelId)
        {
            // FEHLERÜBERPRÜFUNG --------------------------------------------------------------------------/
            if ((strGLNorECCID.Trim().Length == 0) || (iChannelId == 0))
                return null;
            // FEHLERÜBERPRÜFUNG ENDE --------------------------------------------------------------------/

            // ../salesOrder/shipping/parcelInfo/{ GLN / ECC-ID }/{ channelId }
            string strUrl = m_strResourceBase_transactionService + "/api/salesOrder/shipping/parcelInfo/";
            // Path salesOrder/shipping/parcelInfo/{id}/{channel}, also used by the POST.
            strUrl = strUrl + strGLNorECCID.Trim() + "/" + iChannelId.ToString();
            return SPOCC_salesOrderShippingParcelInfo(strUrl);
        }

        /// <summary>
        /// Same flow as the other transaction-service GETs, deserialized into the shipping-info
        /// list.
        /// </summary>
        private responseGetAvailableShippingInfosList SPOCC_salesOrderShippingParcelInfo(string strUrl)
        {
            responseGetAvailableShippingInfosList oResponse = null;
            IRestResponse response = null;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_transactionService, m_strResourceBase_transactionService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;
                response = Execute(request, SPoCC_Endpunkt.globalStock);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    string strContent = response.Content;
                    oResponse = JsonConvert.DeserializeObject<responseGetAvailableShippingInfosList>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oResponse;
        }

        public bool SPoCC_POSTsalesOrderShippingParcelInfo(parcelInfoReqBody cParcelInfosReqBody, string strGLNorECCID, int iChannelId)
        {
            bool bRetVal = false;

            // A blank id or channel 0 returns false.
            if ((strGLNorECCID.Trim().Length == 0) || (iChannelId == 0))
                return bRetVal;

            // https://apidoc.gs1de.de/#!/updateSalesOrderParcelInfo
            // Zulieferung der Paket- bzw. Sendungsdaten 
            // ../salesOrder/shipping/parcelInfo/{GLN / ECC-ID}/{channelId}
            string strUrl = (m_bTest ? m_strResourceBase_transactionService + "_test" : m_strResourceBase_transactionService) + "/api/salesOrder/shipping/parcelInfo/";
            // Same path as the GET; the test suffix is built in directly.
            strUrl = strUrl + strGLNorECCID.Trim() + "/" + iChannelId.ToString();

            IRestResponse response = null;
            RestRequest request = new RestRequest();
            request.Resource = strUrl;

            try
            {
                request.Method = Method.POST;
                request.RequestFormat = DataFormat.Json;
                request.AddJsonBody(cParcelInfosReqBody);

                response = Execute(request, SPoCC_Endpunkt.globalStock);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;
                string strContent = response.Content;
                // True only for HTTP 200.
                if (response.StatusCode == HttpStatusCode.OK)
                    bRetVal = true;
            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return bRetVal;
        }

        public bool SPoCC_POSTsalesOrderShippingDataChannel(shippingChannelReqBody cShippingChannelReqBody, string strGLNorECCID, int iChannelId, int iSalesOrderNumber)
        {
            bool bRetVal = false;

            // Blank id, channel 0 or order 0 returns false without a request.
            if ((strGLNorECCID.Trim().Length == 0) || (iChannelId == 0) || iSalesOrderNumber == 0)
                return false;

            // https://apidoc.gs1de.de/#!/updateSalesOrderShippingDataChannel
            // Zulieferung der Paket- bzw. Sendungsdaten 
            // ../salesOrder/shippingData/channel/{GLN / ECC-ID}/{channelId}/{salesOrderNumber}
            string strUrl = (m_bTest ? m_strResourceBase_transactionService + "_test" : m_strResourceBase_transactionService) + "/api/salesOrder/shippingData/channel/";
            // Path shippingData/channel/{id}/{channel}/{order}.
            strUrl = strUrl + strGLNorECCID.Trim() + "/" + iChannelId.ToString() + "/" + iSalesOrderNumber.ToString();

            IRestResponse response = null;
            RestRequest request = new RestRequest();
            request.Resource = strUrl;

            try
            {
                request.Method = Method.POST;
                request.RequestFormat = DataFormat.Json;
                request.AddJsonBody(cShippingChannelReqBody);

                response = Execute(request, SPoCC_Endpunkt.globalStock);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;
                string strContent = response.Content;
                if (response.StatusCode == HttpStatusCode.OK)
                    bRetVal = true;
            }

            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return bRetVal;
        }

        public bool SPoCC_POSTsalesOrderStores(channelStoresReqBody cChannelStoresReqBody, string strGLNorECCID, int iChannelId)
        {
            bool bRetVal = false;

            // Blank id or channel 0 returns false.
            if ((strGLNorECCID.Trim().Length == 0) || (iChannelId == 0))
                return false;

            // https://apidoc.gs1de.de/#!/salesOrders/updateAvailableSalesOrderStores
            // ../salesOrder/stores/{GLN / ECC-ID}/{channelId}
            string strUrl = (m_bTest ? m_strResourceBase_transactionService + "_test" : m_strResourceBase_transactionService) + "/api/salesOrder/stores/";
            // Same path the stores GET reads from.
            strUrl = strUrl + strGLNorECCID.Trim() + "/" + iChannelId.ToString();

            IRestResponse response = null;
            RestRequest request = new RestRequest();
            request.Resource = strUrl;

            try
            {
                request.Method = Method.POST;
                request.RequestFormat = DataFormat.Json;
                request.AddJsonBody(cChannelStoresReqBody);

                response = Execute(request, SPoCC_Endpunkt.globalStock);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;
                string strContent = response.Content;
                // True only for HTTP 200.
                if (response.StatusCode == HttpStatusCode.OK)
                    bRetVal = true;
            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return bRetVal;
        }

        public responseGetAvailableStoresList SPOCC_GETsalesOrderStores(string strGLNorECCID, int iChannelId)
        {
            // FEHLERÜBERPRÜFUNG --------------------------------------------------------------------------/
            if ((strGLNorECCID.Trim().Length == 0) || (iChannelId == 0))
                return null;
            // FEHLERÜBERPRÜFUNG ENDE --------------------------------------------------------------------/

            //httpGetAvailableSalesOrderStores
            // ../salesOrder/stores/{GLN/ECC-ID}/{channelId}
            string strUrl = m_strResourceBase_transactionService + "/api/salesOrder/stores/";
            // Path salesOrder/stores/{id}/{channel}; the test suffix is added inside the helper.
            strUrl = strUrl + strGLNorECCID.Trim() + "/" + iChannelId.ToString();
            return SPOCC_salesOrderStores(strUrl);
        }

        /// <summary>
        /// Same flow as the other transaction-service GETs.
        /// </summary>
        private responseGetAvailableStoresList SPOCC_salesOrderStores(string strUrl)
        {
            responseGetAvailableStoresList oResponse = null;
            IRestResponse response = null;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_transactionService, m_strResourceBase_transactionService + "_test");

            try
            {
                RestRequest request = new RestRequest();
                request.Resource = strUrl;
                response = Execute(request, SPoCC_Endpunkt.globalStock);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    string strContent = response.Content;
                    oResponse = JsonConvert.DeserializeObject<responseGetAvailableStoresList>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }

            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oResponse;
        }
        #endregion

        #region GPSRContactdataBrand
        public List<gpsrContactDataResponse> SPoCCGETGpsrContactdataAll()
        {
            // "0" stands for all suppliers here, passed on as the path segment.
            return SPoCCGETGpsrContactdataSupplier("0");
        }
        /// <summary>
        /// /{ supplierGlnOrEccId}
        /// unspecified => aktive (oder mit Kommentar: "already approved or active") Adresen des Suppliers
        /// null => alle Adressen des Suppliers zurückgeben
        /// UUID array => A filter, nur Adressen mit den angegebenen Eccids zurückgeben, null wertet alle Adressen mit aktiven und angefordterten Adressen aus
        /// </summary>
        /// <param name="strSupplierGLNorECCID">id What id do you use? The Supplier's GLN or ECCID (Electronic Content Catalog Id). Mandatory</param>
        /// <returns></returns>
        public List<gpsrContactDataResponse> SPoCCGETGpsrContactdataSupplier(string strSupplierGLNorECCID)
        {
            // A blank id returns null; "0" is allowed.
            if (strSupplierGLNorECCID.Trim().Length == 0)
                return null;

            // API-Path:     api/v1/maintenance/gpsr​/contactdata​/{supplierGlnOrEccId}
            // API-Root:     https://content-online.net/spocc-content-article

            string strUrl = m_strResourceBase_eccService + "/api/gpsr/contactdata/";
            // Example: id G gives gpsr/contactdata/G under the content-article base.
            strUrl = strUrl + strSupplierGLNorECCID;

            // API-Full-Path https://content-online.net/spocc-content-article/api/gpsr/contactdata/4000068001002

            return SPoCC_GETGpsrContactdata(strUrl);
        }
        /// <summary>
        /// The reply is a bare JSON array deserialized into the list.
        /// </summary>
        private List<gpsrContactDataResponse> SPoCC_GETGpsrContactdata(string strUrl)
        {
            List<gpsrContactDataResponse> oL_GDRESE = null;

            IRestResponse response = null;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_eccService, m_strResourceBase_eccService + "_test");

            RestRequest request = new RestRequest();
            request.Resource = strUrl;

            try
            {
                response = Execute(request);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    string strContent = response.Content;

                    oL_GDRESE = JsonConvert.DeserializeObject<List<gpsrContactDataResponse>>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }
            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oL_GDRESE;
        }

        #endregion
        #region GPSRMappingBrand
        public List<gpsrMappingBrandsResponse> SPoCCGETGpsrContactdataBrandAll()
        {
            // All suppliers and no mapping filter.
            return SPoCCGETGpsrContactdataBrandSupplier("0", onlyUnmapped.ALL);
        }

        public List<gpsrMappingBrandsResponse> SPoCCGETGpsrContactdataBrandAll(onlyUnmapped enumOnlyUnmapped)
        {
            // All suppliers with the chosen filter.
            return SPoCCGETGpsrContactdataBrandSupplier("0", enumOnlyUnmapped);
        }
        public List<gpsrMappingBrandsResponse> SPoCCGETGpsrContactdataBrandSupplier(string strSupplierGLNorECCID)
        {
            // No mapping filter.
            return SPoCCGETGpsrContactdataBrandSupplier(strSupplierGLNorECCID, onlyUnmapped.ALL);
        }

            /// <summary>
            /// Use ALL to get the unmapped as well as the mapped brands, use UNMAPPED to get only unmapped brands, use MAPPED to get only mapped brands
            /// </summary>
            /// <param name="strSupplierGLNorECCID">id => What id do you use? The Supplier's GLN or ECCID (Electronic Content Catalog Id). Mandatory</param>
            /// <param name="enumOnlyUnmapped">Use ALL to get the unmapped as well as the mapped brands, use UNMAPPED to get only unmapped brands, use MAPPED to get only mapped brands</param>
            /// <returns>Filter to only return UNMAPPED or MAPPED relations, null returns all</returns>
        public List<gpsrMappingBrandsResponse> SPoCCGETGpsrContactdataBrandSupplier(string strSupplierGLNorECCID, onlyUnmapped enumOnlyUnmapped)
        {
            if (strSupplierGLNorECCID.Trim().Length == 0)
                return null;

            // API-Path: api/v1/maintenance/gpsr/mapping/contactdata/brand/{supplierGlnOrEccId}
            // API-Root:     https://content-online.net/spocc-content-article
            string strUrl = m_strResourceBase_eccService + "/api/gpsr/mapping/contactdata/brand/";
            // The supplier id becomes the last path segment.
            strUrl = strUrl + strSupplierGLNorECCID;

            // Available values : ALL, UNMAPPED, MAPPED
            if (enumOnlyUnmapped == onlyUnmapped.MAPPED || enumOnlyUnmapped == onlyUnmapped.UNMAPPED)
                strUrl = strUrl + "?onlyUnmapped=" + (enumOnlyUnmapped == onlyUnmapped.UNMAPPED ? "true" : "false");

            return SPoCC_GETGpsrContactdataBrand(strUrl);
        }
        /// <summary>
        /// Public and takes a full relative URL; in test mode every occurrence of the
        /// content-article base name is replaced.
        /// </summary>
        public List<gpsrMappingBrandsResponse> SPoCC_GETGpsrContactdataBrand(string strUrl)
        {
            List<gpsrMappingBrandsResponse> oL_GMBRESP = null;

            IRestResponse response = null;

            if (m_bTest)
                strUrl = strUrl.Replace(m_strResourceBase_eccService, m_strResourceBase_eccService + "_test");

            RestRequest request = new RestRequest();
            request.Resource = strUrl;

            try
            {
                response = Execute(request);
                m_strLastResonseStatusCode = response.StatusCode.ToString();
                m_strLastResonseErrorMessage = response.ErrorMessage;

                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
                {
                    string strContent = response.Content;
                    oL_GMBRESP = JsonConvert.DeserializeObject<List<gpsrMappingBrandsResponse>>(strContent);
                }
                else
                {
                    if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                        m_strLastResonseErrorMessage = response.Content.ToString();
                }
            }
            catch (Exception ex)
            {
                System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
                if (m_bDebugAusgaben)
                {
                    MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
                }
                throw wex;
            }
            return oL_GMBRESP;
        }
        #endregion

        #region SPoCCGetAssortment
        /// <summary>
        /// Liefert die Anzahl der EAN´s die in der übergebenen assortmentObjectList landen
        /// </summary>
        /// <param name="aASOL"></param>
        /// <param name="strLaenderKennzeichen"></param>
        /// <returns></returns>
        public int SPoCCGetAssormentLength(assortmentObjectList aASOL, string strLaenderKennzeichen)
        {
            // Returns the number of entries for a country code compared after upper-casing and
            // trimming, e.g. " de " matches DE; an unknown code or a null array gives 0.
            int iLength = 0;
            if (strLaenderKennzeichen.ToUpper().Trim() == "DE")
            {
                if (aASOL.de == null)
                    return iLength;
                // GetLength(0) is the array length for these one-dimensional arrays.
                iLength = aASOL.de.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "AT")
            {
                if (aASOL.at == null)
                    return iLength;
                iLength = aASOL.at.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "CH")
            {
                if (aASOL.ch == null)
                    return iLength;
                iLength = aASOL.ch.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "BE")
            {
                if (aASOL.be == null)
                    return iLength;
                iLength = aASOL.be.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "CZ")
            {
                if (aASOL.cz == null)
                    return iLength;
                iLength = aASOL.cz.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "DK")
            {
                if (aASOL.dk == null)
                    return iLength;
                iLength = aASOL.dk.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "EE")
            {
                if (aASOL.ee == null)
                    return iLength;
                iLength = aASOL.ee.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "ES")
            {
                if (aASOL.es == null)
                    return iLength;
                iLength = aASOL.es.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "FI")
            {
                if (aASOL.fi == null)
                    return iLength;
                iLength = aASOL.fi.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "FR")
            {
                if (aASOL.fr == null)
                    return iLength;
                iLength = aASOL.fr.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "GB")
            {
                if (aASOL.gb == null)
                    return iLength;
                iLength = aASOL.gb.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "HU")
            {
                if (aASOL.hu == null)
                    return iLength;
                iLength = aASOL.hu.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "IE")
            {
                if (aASOL.ie == null)
                    return iLength;
                iLength = aASOL.ie.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "IR")
            {
                if (aASOL.ir == null)
                    return iLength;
                iLength = aASOL.ir.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "IT")
            {
                if (aASOL.it == null)
                    return iLength;
                iLength = aASOL.it.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "LU")
            {
                if (aASOL.lu == null)
                    return iLength;
                iLength = aASOL.lu.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "NL")
            {
                if (aASOL.nl == null)
                    return iLength;
                iLength = aASOL.nl.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "NO")
            {
                if (aASOL.no == null)
                    return iLength;
                iLength = aASOL.no.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "PL")
            {
                if (aASOL.pl == null)
                    return iLength;
                iLength = aASOL.pl.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "RU")
            {
                if (aASOL.ru == null)
                    return iLength;
                iLength = aASOL.ru.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "SE")
            {
                if (aASOL.se == null)
                    return iLength;
                iLength = aASOL.se.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "SK")
            {
                if (aASOL.sk == null)
                    return iLength;
                iLength = aASOL.sk.GetLength(0);
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "US")
            {
                if (aASOL.us == null)
                    return iLength;
                iLength = aASOL.us.GetLength(0);
            }
            return iLength;
        }

        /// <summary>
        /// Liefert Attribute in  ArrayList zurück
        /// </summary>
        /// <param name="aASOL"></param>
        /// <param name="strLaenderKennzeichen"></param>
        /// <param name="strAttributeName"></param>
        /// <param name="iGr0bIndex"></param>
        /// <returns></returns>
        public ArrayList SPoCCGetAssortmentListAttribute(assortmentObjectList aASOL, string strLaenderKennzeichen, string strAttributeName, int iGr0bIndex)
        {
            // Null is returned for attribute names other than the two validity lists or when the
            // selected list is null.
            ArrayList listReturnValue = null;

            assortmentObject[] oASO = null;

            // AssortmentListe wählen
            oASO = SPoCCGetAssortment(aASOL, strLaenderKennzeichen);

            // Precondition: the country array must exist and iGr0bIndex must be below
            // SPoCCGetAssormentLength; neither is checked, so a missing country or a bad index
            // throws.
            switch (strAttributeName.ToUpper())
            {
                case "PRIMECOSTVALIDITIES":
                    {
                        if (oASO[iGr0bIndex].primeCostValidities == null)
                            break;

                        // EK-Validitäten
                        listReturnValue = new ArrayList();
                        foreach(primeCostValiditiesObj myPCVO in oASO[iGr0bIndex].primeCostValidities)
                        {
                            if(myPCVO != null)
                            {
                                // Null dates are replaced by "" on the assortment objects
                                // themselves, so the caller's data changes too.
                                if (myPCVO.validFrom == null)
                                    myPCVO.validFrom = "";

                                if (myPCVO.validTo == null)
                                    myPCVO.validTo = "";

                                // Null entries are skipped, so the result can be shorter than the
                                // source list.
                                listReturnValue.Add(myPCVO);
                            }
                        }
                        break;
                    }
                case "RETAILPRICEVALIDITIES":               // Verkaufspreise können sich an Wochentagen unterscheiden
                    {
                        if (oASO[iGr0bIndex].retailPriceValidities == null)
                            break;

                        // Same handling as the prime-cost validities: null entries skipped, null
                        // dates turned into "".
                        listReturnValue = new ArrayList();

                        foreach (retailPriceValiditiesObj myRPVO in oASO[iGr0bIndex].retailPriceValidities)
                        {
                            if(myRPVO != null)
                            {
                                if (myRPVO.validFrom == null)
                                    myRPVO.validFrom = "";

                                if (myRPVO.validTo == null)
                                    myRPVO.validTo = "";

                                listReturnValue.Add(myRPVO);
                            }
                        }
                        break;
                    }
            }
            return listReturnValue;
        }
        /// <summary>
        /// Liefert Attribute in String zurück
        /// </summary>
        /// <param name="aASOL"></param>
        /// <param name="strLaenderKennzeichen"></param>
        /// <param name="strAttributeName"></param>
        /// <param name="iGr0bIndex"></param>
        /// <returns></returns>
        public string SPoCCGetAssortmentAttribute(assortmentObjectList aASOL, string strLaenderKennzeichen, string strAttributeName, int iGr0bIndex)
        {
            // Unknown attribute names return "".
            string strReturnValue ="";

            assortmentObject[] oASO = null;
            
            // AssortmentListe wählen
            oASO = SPoCCGetAssortment(aASOL, strLaenderKennzeichen);

            // Same precondition as the list variant: the country array must exist and the index
            // must be in range.
            switch (strAttributeName.ToUpper())
            {
                case "EAN":
                    {
                        if (oASO[iGr0bIndex].ean != null)
                            strReturnValue = oASO[iGr0bIndex].ean;
                        break;
                    }
                case "SIZE":
                    {
                        if (oASO[iGr0bIndex].size != null)
                            strReturnValue = oASO[iGr0bIndex].size;
                        break;
                    }
                case "SIZE_CODE":
                    {
                        if (oASO[iGr0bIndex].size_code != null)
                            strReturnValue = oASO[iGr0bIndex].size_code;
                        break;
                    }
                case "SORTIDX":
                    {
                        strReturnValue = oASO[iGr0bIndex].sortIdx.ToString();
                        break;
                    }
                case "PRIMECOST":
                    {
                        // Two decimals with a dot whatever the machine culture, e.g. 12.5 becomes
                        // "12.50".
                        strReturnValue = oASO[iGr0bIndex].primeCost.ToString("F2", System.Globalization.CultureInfo.InvariantCulture);
                        break;
                    }
                case "RETAILPRICE":
                    {
                        strReturnValue = oASO[iGr0bIndex].retailPrice.ToString("F2", System.Globalization.CultureInfo.InvariantCulture);
                        break;
                    }
                case "UPC":
                    {
                        if (oASO[iGr0bIndex].upc != null)
                            strReturnValue = oASO[iGr0bIndex].upc;
                        break;
                    }
                // SIZE1 to SIZE5 all return the same size field, and their _CODE forms all return
                // size_code.
                case "SIZE1":
                    {
                        if (oASO[iGr0bIndex].size != null)
                            strReturnValue = oASO[iGr0bIndex].size;
                        break;
                    }
                case "SIZE1_CODE":
                    {

                        if (oASO[iGr0bIndex].size_code != null)
                            strReturnValue = oASO[iGr0bIndex].size_code;
                        break;
                    }
                case "SIZE2":
                    {
                        if (oASO[iGr0bIndex].size != null)
                            strReturnValue = oASO[iGr0bIndex].size;
                        break;
                    }
                case "SIZE2_CODE":
                    {
                        if (oASO[iGr0bIndex].size_code != null)
                            strReturnValue = oASO[iGr0bIndex].size_code;
                        break;
                    }
                case "SIZE3":
                    {
                        if (oASO[iGr0bIndex].size != null)
                            strReturnValue = oASO[iGr0bIndex].size;
                        break;
                    }
                case "SIZE3_CODE":
                    {
                        if (oASO[iGr0bIndex].size_code != null)
                            strReturnValue = oASO[iGr0bIndex].size_code;
                        break;
                    }
                case "SIZE4":
                    {
                        if (oASO[iGr0bIndex].size != null)
                            strReturnValue = oASO[iGr0bIndex].size;
                        break;
                    }
                case "SIZE4_CODE":
                    {
                        if (oASO[iGr0bIndex].size_code != null)
                            strReturnValue = oASO[iGr0bIndex].size_code;
                        break;
                    }
                case "SIZE5":
                    {
                        if (oASO[iGr0bIndex].size != null)
                            strReturnValue = oASO[iGr0bIndex].size;
                        break;
                    }
                case "SIZE5_CODE":
                    {
                        if (oASO[iGr0bIndex].size_code != null)
                            strReturnValue = oASO[iGr0bIndex].size_code;
                        break;
                    }
                case "WMS":
                    {
                        if (oASO[iGr0bIndex].wms != null)
                            strReturnValue = oASO[iGr0bIndex].wms;
                        break;
                    }
                case "WMSDESC":
                    {
                        if (oASO[iGr0bIndex].wmsDesc != null)
                            strReturnValue = oASO[iGr0bIndex].wmsDesc;
                        break;
                    }
                case "DISPLAYSIZE":
                    {
                        if (oASO[iGr0bIndex].displaySize != null)
                            strReturnValue = oASO[iGr0bIndex].displaySize;
                        break;
                    }
                case "FOOTLENGTH":
                    {
                        // footLength is converted with the current culture, unlike the prices.
                        strReturnValue = oASO[iGr0bIndex].footLength.ToString();
                        break;
                    }
                case "SIZEORIGINAL":
                    {
                        if (oASO[iGr0bIndex].sizeOriginal != null)
                            strReturnValue = oASO[iGr0bIndex].sizeOriginal;
                        break;
                    }
                case "SIZECLEARED":
                    {
                        if (oASO[iGr0bIndex].sizeCleared != null)
                            strReturnValue = oASO[iGr0bIndex].sizeCleared;
                        break;
                    }
                case "CURRENCY":        // api/docs/index.html#/article-data-simple; Währung für Verkaufspreis, Währung für EK
                    {
                        if (oASO[iGr0bIndex].currency != null)
                        {
                            currencyObject oCO = oASO[iGr0bIndex].currency;
                            if (oCO != null)
                                strReturnValue = oCO.id;
                            else
                                strReturnValue = "";
                        }

                        // Falls back to currencyNTP when currency is missing or has a blank id.
                        if (strReturnValue.Trim() == "")
                        {
                            if (oASO[iGr0bIndex].currencyNTP != null)
                            {
                                currencyObject oCO = oASO[iGr0bIndex].currencyNTP;
                                if (oCO != null)
                                    strReturnValue = oCO.id;
                                else
                                    strReturnValue = "";
                            }
                        }
                        break;
                    }
            }
            return strReturnValue;
        }

        /// <summary>
        /// Liste
        /// </summary>
        /// <param name="aASOL"></param>
        /// <param name="strLaenderKennzeichen"></param>
        /// <returns></returns>
        public assortmentObject[] SPoCCGetAssortment(assortmentObjectList aASOL, string strLaenderKennzeichen)
        {
            // Returns the country's array or null for an unknown code or a null array; codes are
            // matched after upper-casing and trimming.
            assortmentObject[] oASO = null;
            if (strLaenderKennzeichen.ToUpper().Trim() == "DE")
            {
                if (aASOL.de != null)
                    oASO = aASOL.de;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "AT")
            {
                if (aASOL.at != null)
                    oASO = aASOL.at;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "CH")
            {
                if (aASOL.ch != null)
                    oASO = aASOL.ch;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "BE")
            {
                if (aASOL.be != null)
                    oASO = aASOL.be;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "CZ")
            {
                if (aASOL.cz != null)
                    oASO = aASOL.cz;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "DK")
            {
                if (aASOL.dk != null)
                    oASO = aASOL.dk;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "EE")
            {
                if (aASOL.ee != null)
                    oASO = aASOL.ee;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "ES")
            {
                if (aASOL.es != null)
                    oASO = aASOL.es;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "FI")
            {
                if (aASOL.fi != null)
                    oASO = aASOL.fi;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "FR")
            {
                if (aASOL.fr != null)
                    oASO = aASOL.fr;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "GB")
            {
                if (aASOL.gb != null)
                    oASO = aASOL.gb;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "HU")
            {
                if (aASOL.hu != null)
                    oASO = aASOL.hu;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "IE")
            {
                if (aASOL.ie != null)
                    oASO = aASOL.ie;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "IR")
            {
                if (aASOL.ir != null)
                    oASO = aASOL.ir;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "IT")
            {
                if (aASOL.it != null)
                    oASO = aASOL.it;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "LU")
            {
                if (aASOL.lu != null)
                    oASO = aASOL.lu;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "NL")
            {
                if (aASOL.nl != null)
                    oASO = aASOL.nl;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "NO")
            {
                if (aASOL.no != null)
                    oASO = aASOL.no;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "PL")
            {
                if (aASOL.pl  != null)
                    oASO = aASOL.pl ;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "RU")
            {
                if (aASOL.ru  != null)
                    oASO = aASOL.ru ;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "SE")
            {
                if (aASOL.se != null)
                    oASO = aASOL.se;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "SK")
            {
                if (aASOL.sk  != null)
                    oASO = aASOL.sk ;
            }
            else if (strLaenderKennzeichen.ToUpper().Trim() == "US")
            {
                if (aASOL.us  != null)
                    oASO = aASOL.us ;
            }

            return oASO;
        }

        #endregion
#endregion

    #region SUPPLIER_STOCK

    /// <summary>
    /// Members get the default values 0, 1 and 2 in the order listed.
    /// </summary>
    public enum indicatedQuantity
    {
        noStock,
        lowStock,
        sufficientStock
    }

    public bool SPoCC_POSTsupplierStock(stockArticleReqBodySupplierList cSupplierStockList, string strIStockGLN, string strSupplierGLN)
    {
        DateTime dt = new DateTime();
        dt = DateTime.Today;

        // Today's local date as yyyyMMdd with padded month and day.
        string strDatum = dt.Year.ToString() + dt.Month.ToString().PadLeft(2, '0') + dt.Day.ToString().PadLeft(2, '0');
        // No reset header by default.
        return SPoCC_POSTsupplierStock(cSupplierStockList, strIStockGLN, strSupplierGLN, strDatum, false);
    }
    public bool SPoCC_POSTsupplierStock(stockArticleReqBodySupplierList cSupplierStockList, string strStockGLN, string strSupplierGLN, string strISOStockDate)
    {
        // Reset off; the date string is used as given.
        return SPoCC_POSTsupplierStock(cSupplierStockList, strStockGLN, strSupplierGLN, strISOStockDate, false);
    }

    /// <summary>
    /// supplierStock/{stockDate}/{stockGLN}/{supplierGLN} 
    /// </summary>
    /// <param name="cSupplierStockList"></param>
    /// <param name="strStockGLN"></param>
    /// <param name="strSupplierGLN"></param>
    /// <param name="strISOStockDate"></param>
    /// <param name="bReset"></param>
    /// <returns></returns>
    public bool SPoCC_POSTsupplierStock(stockArticleReqBodySupplierList cSupplierStockList, string strStockGLN, string strSupplierGLN, string strISOStockDate, bool bReset)
    {
        bool bRetVal = false;
        IRestResponse response = null;

        // Stock GLN, supplier GLN and date must all be non-blank; no length or format rules apply.
        if (strStockGLN.Trim().Length == 0            )
            return false;

        if (strSupplierGLN.Trim().Length == 0          )
            return false;

        if (strISOStockDate.Trim().Length == 0         )
            return false;

        RestRequest request = new RestRequest();

        // Path order supplierStock/{date}/{stockGln}/{supplierGln}.
        request.Resource = (m_bTest ? m_strResourceBase_globalStock + "_test" : m_strResourceBase_globalStock) + "/api/supplierStock/" + strISOStockDate + "/" + strStockGLN + "/" + strSupplierGLN;

        if (bReset)
            request.AddHeader("reset", "true");         // Header Parameter so, as given in the Swagger UI
        

        try
        {
            request.Method = Method.POST;
            request.RequestFormat = DataFormat.Json;
            request.AddJsonBody(cSupplierStockList);

            response = Execute(request, SPoCC_Endpunkt.globalStock);
            m_strLastResonseStatusCode = response.StatusCode.ToString();
            m_strLastResonseErrorMessage = response.ErrorMessage;
            string strContent = response.Content;
            // True only for HTTP 200; the body is not read.
            bRetVal = (response.StatusCode == HttpStatusCode.OK);
        }
        catch (Exception ex)
        {
            System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
            if (m_bDebugAusgaben)
            {
                MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
            }
            throw wex;
        }
        
        return bRetVal;
    }

    /// <summary>
    /// retailerStock/{supplierId}/{retailerId}/{changeIdFrom}/{pageSize}/{pageNumber}
    /// </summary>
    /// <param name="strSupplierGLN"></param>
    /// <param name="strBuyerGLN"></param>
    /// <param name="iChangeId"></param>
    /// <param name="iPageSize"></param>
    /// <param name="iPageNumber"></param>
    /// <returns></returns>
    public stockArticleResponseList SPoCC_GETretailerStock(string strSupplierGLN, string strBuyerGLN, int iChangeId, int iPageSize, int iPageNumber)
    {
        stockArticleResponseList oStockArticleResponseList= null;
        IRestResponse response = null;

        // Both GLNs must be exactly 13 characters after trimming.
        if(strSupplierGLN.Trim().Length != 13)
            return oStockArticleResponseList;

        if (strBuyerGLN.Trim().Length != 13)
            return oStockArticleResponseList;

        // Change id must be 0 or more.
        if (iChangeId < 0)
            return oStockArticleResponseList;

        // A page size above 500 is rejected; 0 and negative sizes are sent.
        if (iPageSize > 500)
            return oStockArticleResponseList;

        // Page numbers start at 1.
        if (iPageNumber < 1)
            return oStockArticleResponseList;

        RestRequest request = new RestRequest();

        // Path order retailerStock/{supplier}/{buyer}/{changeId}/{pageSize}/{page}.
        request.Resource = (m_bTest ? m_strResourceBase_globalStock + "_test" : m_strResourceBase_globalStock) + "/api/retailerStock/" + strSupplierGLN + "/" + strBuyerGLN + "/" + iChangeId.ToString() + "/" + iPageSize.ToString() + "/" + iPageNumber.ToString();

        try
        {
            response = Execute(request, SPoCC_Endpunkt.globalStock);
            m_strLastResonseStatusCode = response.StatusCode.ToString();
            m_strLastResonseErrorMessage = response.ErrorMessage;

            if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Length != 0 && response.Content.ToString() != "[]")
            {
                string strContent = response.Content;
                // A 200 reply that is neither empty nor "[]" is deserialized directly.
                oStockArticleResponseList = JsonConvert.DeserializeObject<stockArticleResponseList>(strContent);
            }
            else
            {
                if (response.StatusCode == HttpStatusCode.OK && response.Content.ToString().Trim().Length != 0)
                    m_strLastResonseErrorMessage = response.Content.ToString();
            }
        }
        catch (Exception ex)
        {
            System.Net.WebException wex = new WebException(ex.Message, ex.InnerException);
            if (m_bDebugAusgaben)
            {
                MessageBox.Show("Exception wird geworfen! " + ex.Message.ToString() + (ex.InnerException != null ? "/n" + ex.InnerException.ToString() : ""));
            }
            throw wex;
        }
        return oStockArticleResponseList;
    }

    #endregion
    }
}
