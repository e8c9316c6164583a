/*
 * Wraps three generated API clients (order handling, orders, data) behind methods that do not
 * throw to the caller; each reports failure through an out error string and a null or empty
 * result. Every public method follows the same sequence: clear the out parameters, save the
 * process-wide ServicePointManager.SecurityProtocol, widen it with
 * AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax, make one API call, and restore the saved value
 * in finally. The three clients share the one Configuration built in the constructor, so the key
 * headers and base path apply to every request. Shipping ids from the ship-parcel and line lookups
 * feed OrderDokumenteAbholen and OrderShipingStatus, which also uses downloadHTTP to store files.
 */
using System;
using Net = System.Net;

using IO.Swagger.Api;
using IO.Swagger.Client;
using IO.Swagger.Model;
using QualibetOrder20.Misc;

namespace QualibetOrder20 {
    /// <summary>
    /// For the void methods a non-empty strFehlerTxt is the only sign of failure; for most others a
    /// null result comes together with the exception message in strFehlerTxt.
    /// </summary>
    public class AlnoNorOrder  {
        /// <summary>
        /// Read only in the constructor, where the two keys become the access-key and secret-key
        /// headers sent with every request.
        /// </summary>
        private string m_accessKey;
        private string m_secretKey;

        private string m_BasePath;

        // Anbindung an die API einrichten
        IO.Swagger.Api.OrderHandlingApi m_OrderHandlingApi;
        /// <summary>
        /// Used only by OrderImportedInYourSystem; the other order calls go through
        /// m_OrderHandlingApi.
        /// </summary>
        IO.Swagger.Api.OrdersApi m_OrdersApi;
        /// <summary>
        /// Serves the parcel, store and line-to-store calls.
        /// </summary>
        IO.Swagger.Api.DataApi m_DataApi;

        /// <summary>
        /// strBasePath has a fixed default, so callers that target another environment must pass
        /// their own base path.
        /// </summary>
        public AlnoNorOrder(string strAccessKey, string strSecretKey, string strBasePath = "https://api.staging-qb.de/v2/") {
            m_accessKey = strAccessKey;
            m_secretKey = strSecretKey;
            m_BasePath = strBasePath;

            // Anbindung an die API einrichten
            Configuration Config = new Configuration();
            // Added once to the shared Configuration, so all three clients send both keys without
            // any per-call setup.
            Config.AddDefaultHeader("access-key", m_accessKey);
            Config.AddDefaultHeader("secret-key", m_secretKey);
            Config.BasePath = m_BasePath;

            m_OrdersApi = new IO.Swagger.Api.OrdersApi(Config);
            m_OrderHandlingApi = new IO.Swagger.Api.OrderHandlingApi(Config);
            m_DataApi = new IO.Swagger.Api.DataApi(Config);
        }

        public OrderListing OrderData(out string strFehlerTxt, bool? bExported = null, int? iSeite = null, int? iAnzahl = null) {
            strFehlerTxt = "";

            Net.SecurityProtocolType oldSecurityProtocol = Net.ServicePointManager.SecurityProtocol;
            try {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax();

                // Arguments are passed only as a leading run: bExported, then iSeite, then
                // iAnzahl. A later value is dropped when an earlier one is missing; for example
                // bExported=true, iSeite=null, iAnzahl=20 calls OrdersGet(true), so the count of
                // 20 is not passed.
                if (bExported.HasValue && iSeite.HasValue && iAnzahl.HasValue)
                    return m_OrderHandlingApi.OrdersGet(bExported, iSeite, iAnzahl);
                else if (bExported.HasValue && iSeite.HasValue)
                    return m_OrderHandlingApi.OrdersGet(bExported, iSeite);
                else if (bExported.HasValue)
                    return m_OrderHandlingApi.OrdersGet(bExported);
                else
                    return m_OrderHandlingApi.OrdersGet();

            } catch (Exception ex) {
                // Any exception, including an ApiException from the client, becomes a null result
                // plus its message; the exception type and stack are not kept.
                strFehlerTxt = ex.Message;
                return null;
            } finally {
                // Restores the flags saved before the call, so the widened protocol set applies
                // only for the duration of this request.
                Net.ServicePointManager.SecurityProtocol = oldSecurityProtocol;
            }
        }

        public Order OrderDataByOrderID(out string strFehlerTxt, int iOrderID) {
            strFehlerTxt = "";

            Net.SecurityProtocolType oldSecurityProtocol = Net.ServicePointManager.SecurityProtocol;
            try {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax();                
                return m_OrderHandlingApi.OrdersOrderIdGet(iOrderID);

            } catch (Exception ex) {
                strFehlerTxt = ex.Message;
                return null;
            } finally {
                Net.ServicePointManager.SecurityProtocol = oldSecurityProtocol;
            }
        }

        /// <summary>
        /// Sends Exported and the ERP order id in one PATCH; there is no return value, so success
        /// shows only as an empty strFehlerTxt.
        /// </summary>
        public void OrderImportiert(out string strFehlerTxt, int iOrderID, bool bExported, string strERPOderID) {
            strFehlerTxt = "";

            Net.SecurityProtocolType oldSecurityProtocol = Net.ServicePointManager.SecurityProtocol;
            try {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax();

                UpdateOrderStatus updateOrderStatus = new UpdateOrderStatus();
                updateOrderStatus.Exported = bExported;
                updateOrderStatus.ErpOrderId = strERPOderID;
                m_OrderHandlingApi.OrdersOrderIdPatch(iOrderID, updateOrderStatus);
                return;

            } catch (Exception ex) {
                strFehlerTxt = ex.Message;
                return;
            } finally {
                Net.ServicePointManager.SecurityProtocol = oldSecurityProtocol;
            }
        }
        /// <summary>
        /// Reads the status field of the order; if the response carries no status, .Value throws
        /// InvalidOperationException, which the catch turns into a null result with that message.
        /// </summary>
        public OrderStatus.StatusEnum? OrderStatus(out string strFehlerTxt, int iOrderID) {
            strFehlerTxt = "";

            Net.SecurityProtocolType oldSecurityProtocol = Net.ServicePointManager.SecurityProtocol;
            try {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax();

                OrderStatus.StatusEnum? _status = m_OrderHandlingApi.OrdersOrderIdStatusGet(iOrderID).Status;
                return _status.Value;

            } catch (Exception ex) {
                strFehlerTxt = ex.Message;
                return null;
            } finally {
                Net.ServicePointManager.SecurityProtocol = oldSecurityProtocol;
            }
        }

        /// <summary>
        /// The order id is passed to this endpoint as a string; the returned ShippingId is the key
        /// later given to OrderDokumenteAbholen or OrderShipingStatus.
        /// </summary>
        public int? OrderShippingFromStore(out string strFehlerTxt, int iOrderID, ShipParcel shipParcel) {
            strFehlerTxt = "";

            Net.SecurityProtocolType oldSecurityProtocol = Net.ServicePointManager.SecurityProtocol;
            try {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax();

                var shippingId = m_OrderHandlingApi.OrdersOrderIdShipParcelPost(iOrderID.ToString(), shipParcel);
                return shippingId.ShippingId;

            } catch (Exception ex) {
                strFehlerTxt = ex.Message;
                return null;
            } finally {
                Net.ServicePointManager.SecurityProtocol = oldSecurityProtocol;
            }
        }

        /// <summary>
        /// Returns the ShippingId the API holds for one order line, the same kind of id that
        /// OrderShippingFromStore returns.
        /// </summary>
        public int? OrderShippingIDByLineID(out string strFehlerTxt, int iLineID) {
            strFehlerTxt = "";

            Net.SecurityProtocolType oldSecurityProtocol = Net.ServicePointManager.SecurityProtocol;
            try {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax();

                var shippingId = m_OrderHandlingApi.OrdersLineShippingLineIdGet(iLineID);
                return shippingId.ShippingId;

            } catch (Exception ex) {
                strFehlerTxt = ex.Message;
                return null;
            } finally {
                Net.ServicePointManager.SecurityProtocol = oldSecurityProtocol;
            }
        }

        /// <summary>
        /// Requests the shipment status and handles three outcomes: Success downloads the combined
        /// documents and the combined shipping label to the two given file names and fills both
        /// tracking numbers; Error returns the Error status with a fixed message; any other status
        /// is returned with empty text and empty trackings.
        /// </summary>
        public ShippingStatus.StatusEnum? OrderDokumenteAbholen(out string strFehlerTxt, int iShippingId, string strVersandDokumentDateiname, string strLabelDateiname, out string strTracking_Shipping, out string strTracking_Return) {
            strFehlerTxt = "";
            strTracking_Shipping = "";
            strTracking_Return = "";

            Net.SecurityProtocolType oldSecurityProtocol = Net.ServicePointManager.SecurityProtocol;
            try {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax();

                ShippingStatus shippingStatus = m_OrderHandlingApi.OrdersShippingShippingIdGet(iShippingId);
                if (shippingStatus.Status == ShippingStatus.StatusEnum.Success) {
                    // downloadHTTP reports failure only through its bool result
                    if (!downloadHTTP(shippingStatus.Path.CombinedDocuments, strVersandDokumentDateiname) || !downloadHTTP(shippingStatus.Path.CombinedShipping, strLabelDateiname)) {
                        // Because of the || short-circuit the label is not fetched when the
                        // documents download fails; in either failure the result is null and the
                        // trackings stay empty even though the shipment reported Success.
                        strFehlerTxt = "Versanddokumente konnten nicht geladen werden.";
                        return null;
                    }
                    strTracking_Shipping = shippingStatus.Trackings.Shipping;
                    strTracking_Return = shippingStatus.Trackings._Return;
                }
                else if (shippingStatus.Status == ShippingStatus.StatusEnum.Error)
                    strFehlerTxt = "schuhe.de Webservice gibt Fehler zurück.";

                // On Error the status itself is returned, not null, so callers must check
                // strFehlerTxt as well as the result.
                return shippingStatus.Status;

            } catch (Exception ex) {
                strFehlerTxt = ex.Message;
                return null;
            } finally {
                Net.ServicePointManager.SecurityProtocol = oldSecurityProtocol;
            }
        }

        /// <summary>
        /// Same status request as OrderDokumenteAbholen but without downloads and with strFehlerTxt
        /// as the last parameter; trackings are copied whenever present, whatever the status.
        /// </summary>
        public ShippingStatus.StatusEnum? OrderShipingStatus(int iShippingId, out string strTracking_Shipping, out string strTracking_Return, out string strFehlerTxt) {
            strFehlerTxt = string.Empty;
            strTracking_Shipping = string.Empty;
            strTracking_Return = string.Empty;

            Net.SecurityProtocolType oldSecurityProtocol = Net.ServicePointManager.SecurityProtocol;
            try {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax();

                ShippingStatus shippingStatus = m_OrderHandlingApi.OrdersShippingShippingIdGet(iShippingId);
                // A null tracking keeps its string.Empty default; a missing Trackings object
                // throws instead and ends in the catch with a null result.
                if (shippingStatus.Trackings.Shipping != null)
                    strTracking_Shipping = shippingStatus.Trackings.Shipping;
                if (shippingStatus.Trackings._Return != null)
                    strTracking_Return = shippingStatus.Trackings._Return;

                return shippingStatus.Status;

            } catch (Exception ex) {
                strFehlerTxt = ex.Message;
                return null;
            } finally {
                Net.ServicePointManager.SecurityProtocol = oldSecurityProtocol;
            }
        }        

        /// <summary>
        /// With no reason given the return is sent as Noreason; the line id travels in the
        /// ReturnItem body while the order id is the path parameter.
        /// </summary>
        public int? OrderRetoure(out string strFehlerTxt, int iOrderID, int iLineID, ReturnItem.ReasonEnum? grund = null) {
            strFehlerTxt = "";

            Net.SecurityProtocolType oldSecurityProtocol = Net.ServicePointManager.SecurityProtocol;
            try {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax();

                ReturnItem returnItem = null;
                if (!grund.HasValue)
                    returnItem = new ReturnItem(iLineID, ReturnItem.ReasonEnum.Noreason);
                else
                    returnItem = new ReturnItem(iLineID, grund.Value);

                var returnId = m_OrderHandlingApi.OrdersOrderIdReturnPost(iOrderID, returnItem);
                return returnId.ReturnId;

            } catch (Exception ex) {
                strFehlerTxt = ex.Message;
                return null;
            } finally {
                Net.ServicePointManager.SecurityProtocol = oldSecurityProtocol;
            }
        }

        /// <summary>
        /// Without a reason the cancellation is sent as Outofstock; both ids are converted to
        /// strings for this endpoint.
        /// </summary>
        public int? OrderCancel(out string strFehlerTxt, int iOrderID, int iLineID, CancelLine.ReasonEnum? grund = null) {
            strFehlerTxt = "";

            Net.SecurityProtocolType oldSecurityProtocol = Net.ServicePointManager.SecurityProtocol;
            try {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax();

                CancelLine cancelLine = null;
                if (!grund.HasValue)
                    cancelLine = new CancelLine(iLineID.ToString(), CancelLine.ReasonEnum.Outofstock);
                else
                    cancelLine = new CancelLine(iLineID.ToString(), grund.Value);

                Cancellation cancellationId = m_OrderHandlingApi.OrdersOrderIdCancelPost(iOrderID.ToString(), cancelLine);
                return cancellationId.CancellationId;

            } catch (Exception ex) {
                strFehlerTxt = ex.Message;
                return null;
            } finally {
                Net.ServicePointManager.SecurityProtocol = oldSecurityProtocol;
            }
        }

        /// <summary>
        /// Unlike OrderData, page and count are passed straight through to ParcelsGet, nulls
        /// included.
        /// </summary>
        public ParcelOptions DataParcels(out string strFehlerTxt, int? iSeite = null, int? iAnzahl = null) {
            strFehlerTxt = "";

            Net.SecurityProtocolType oldSecurityProtocol = Net.ServicePointManager.SecurityProtocol;
            try {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax();

                return m_DataApi.ParcelsGet(iSeite, iAnzahl);

            } catch (Exception ex) {
                strFehlerTxt = ex.Message;
                return null;
            } finally {
                Net.ServicePointManager.SecurityProtocol = oldSecurityProtocol;
            }
        }

        /// <summary>
        /// Same pass-through of page and count as DataParcels, here to StoresGet.
        /// </summary>
        public StoreListing DataStores(out string strFehlerTxt, int? iSeite = null, int? iAnzahl = null) {
            strFehlerTxt = "";

            Net.SecurityProtocolType oldSecurityProtocol = Net.ServicePointManager.SecurityProtocol;
            try {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax();

                return m_DataApi.StoresGet(iSeite, iAnzahl);

            } catch (Exception ex) {
                strFehlerTxt = ex.Message;
                return null;
            } finally {
                Net.ServicePointManager.SecurityProtocol = oldSecurityProtocol;
            }
        }

        public Store DataStoreByStoreID(out string strFehlerTxt, int iStoreID) {
            strFehlerTxt = "";

            Net.SecurityProtocolType oldSecurityProtocol = Net.ServicePointManager.SecurityProtocol;
            try {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax();

                return m_DataApi.StoreStoreIdGet(iStoreID);

            } catch (Exception ex) {
                strFehlerTxt = ex.Message;
                return null;
            } finally {
                Net.ServicePointManager.SecurityProtocol = oldSecurityProtocol;
            }
        }

        /// <summary>
        /// Reassigns the store that ships one order line; the body is built from storeID and the
        /// line id is the path parameter.
        /// </summary>
        public void OrderChangeShippingStoreByLine(out string strFehlerTxt, int iLineID, int storeID) {
            strFehlerTxt = "";

            Net.SecurityProtocolType oldSecurityProtocol = Net.ServicePointManager.SecurityProtocol;
            try {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax();

                UpdateShippingStoreByLineId updateShippingStoreByLineId = new UpdateShippingStoreByLineId(storeID);
                m_DataApi.OrdersLineLineIdStorePatch(iLineID, updateShippingStoreByLineId);
                return;

            } catch (Exception ex) {
                strFehlerTxt = ex.Message;
                return;
            } finally {
                Net.ServicePointManager.SecurityProtocol = oldSecurityProtocol;
            }
        }

        /// <summary>
        /// Uses m_OrdersApi rather than m_OrderHandlingApi to set the order status to Exported; on
        /// success it returns the request object it sent, not data read back from the server.
        /// </summary>
        public UpdateStatusOfOrder OrderImportedInYourSystem(out string strFehlerTxt, int orderID) {
            strFehlerTxt = "";

            Net.SecurityProtocolType oldSecurityProtocol = Net.ServicePointManager.SecurityProtocol;
            try {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax();

                UpdateStatusOfOrder _info = new UpdateStatusOfOrder(UpdateStatusOfOrder.StatusEnum.Exported);

                m_OrdersApi.OrdersOrderIdStatusPatch(orderID, _info);
                return _info;

            } catch (Exception ex) {
                strFehlerTxt = ex.Message;
                return null;
            } finally {
                Net.ServicePointManager.SecurityProtocol = oldSecurityProtocol;
            }
        }

        /// <summary>
        /// Passes an empty user name, so the request is sent without a NetworkCredential.
        /// </summary>
        public static bool downloadHTTP(string strURL, string strZiel) {
            return downloadHTTP(strURL, strZiel, "", "");
        }

        /// <summary>
        /// Streams the response body to strZiel and returns true only when the whole body was
        /// copied; any exception gives false without a message. File.Create replaces an existing
        /// file, so a failure midway can leave a partial file behind.
        /// </summary>
        public static bool downloadHTTP(string strURL, string strZiel, string strUser, string strPassword) {
            System.IO.FileStream fileStream = null;
            Net.HttpWebResponse response = null;
            Net.SecurityProtocolType oldSecurityProtocol = Net.ServicePointManager.SecurityProtocol;
            try {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax();

                Net.HttpWebRequest req = (Net.HttpWebRequest)Net.HttpWebRequest.Create(strURL);
                req.Method = "GET";
                // Credentials are attached only for a non-empty user name; strPassword is ignored
                // otherwise.
                if (strUser != string.Empty)
                    req.Credentials = new Net.NetworkCredential(strUser, strPassword);

                response = (Net.HttpWebResponse)req.GetResponse();
                System.IO.Stream stream = response.GetResponseStream();

                // Copies in 1024-byte chunks so the whole body is never held in memory at once.
                Int32 iSize = 1024;
                Byte[] buffer = new Byte[iSize];
                Int32 iLen = 0;
                fileStream = System.IO.File.Create(strZiel);
                // Read returns 0 only at the end of the stream, so each pass writes just the iLen
                // bytes actually read.
                while ((iLen = stream.Read(buffer, 0, iSize)) != 0)
                    fileStream.Write(buffer, 0, iLen);

                // Closing here flushes the file before true is returned; the null checks in
                // finally cover the paths where an exception skipped these lines.
                fileStream.Close();
                fileStream.Dispose();
                response.Close();

                return true;

            } catch (Exception) {
                return false;
            } finally {
                Net.ServicePointManager.SecurityProtocol = oldSecurityProtocol;
                if (fileStream != null) {
                    fileStream.Close();
                    fileStream.Dispose();
                }
                // hands the connection back to later requests to the host
                if (response != null)
                    response.Close();
            }
        }
    }
}
