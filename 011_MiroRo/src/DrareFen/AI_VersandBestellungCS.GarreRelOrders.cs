/*
 * Wraps the garreRel order, shipping and line-update endpoints as static helpers that each report
 * success as a bool and a German error text through an out parameter. Every public call builds its
 * own API client from the platform URL, sends the shop-specific key as the x-api-key header,
 * optionally writes JSON to a debug log and, through a per-call debug switch, assigns a response
 * file instead of executing the request. The process-wide TLS setting is raised before each call
 * and restored in a finally block. The paged list calls for orders and returned lines collect
 * their results into sorted lists keyed by ids. The status lookup by order number first maps that
 * number to the remote order id through a local database file, then tags the returned status lines
 * with local positions.
 */
using System;
using System.IO;
using System.Net;
using System.Collections;
using System.Collections.Generic;

using PelbeZo.Model;
using PelbeZo.Client;
using PelbeZo.Api;

using Newtonsoft.Json.Linq;

using TaldeVik;
using MiroRo.Misc;

namespace MiroRo.DrareFen {
	public partial class AI_VersandBestellungCS : AI_VersandBestellung {

		#region Orders
		/// <summary>
		/// Fetches all orders in two passes, one per status filter, and sorts them by each order's
		/// own status into a pending list (Processed) and an opened list, both keyed by order id.
		/// Returns true only if both passes reach their last page. Any failed or malformed page
		/// clears both lists, sets the error text and returns false at once, even when the first
		/// pass had already finished. Exceptions from the client are not caught here and reach the
		/// caller after the TLS setting is restored.
		/// </summary>
		public static bool garreRelAPI_getOrders(int iIshopNr,
			out SortedList<long, Order> slistOrderID_OrderPending,
			out SortedList<long, Order> slistOrderID_OrderOpened,
			out string strFehlerText) {
			bool bSuccess = false;

			slistOrderID_OrderPending = new SortedList<long, Order>();
			slistOrderID_OrderOpened = new SortedList<long, Order>();
			strFehlerText = "";

			// The security protocol is a process-wide static, so the previous value is saved here
			// and put back in the finally block; without that, the raised setting would stay in
			// effect for every other connection of the process.
			var before = ServicePointManager.SecurityProtocol;
			try {
				AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);

				// Configure API connection
				var apiInstance = new OrdersLinesAndMarketplaceUpdatesApi(AI_VersandParam.garreRelAPIPlattform.URL);
				if (AI_VersandParam.garreRelAPIPlattform.WriteDebugLogJSON()) {
					apiInstance.Configuration.DebugLogFile = getDebugDatei(AI_VersandParam.garreRelAPIPlattform.BaseNameDebugLogJSON);
				}
				// The key depends on the shop number, so each shop is queried with its own
				// credentials.
				apiInstance.Configuration.AddApiKey("x-api-key", AI_VersandParam.garreRelAPIPlattform.getAPIKeyIShop(iIshopNr));
				// When the per-call debug switch turns execution off, the client is given a
				// response file from the platform settings instead of sending the request.
				apiInstance.Configuration.ExecuteRequest = AI_VersandParam.garreRelAPIPlattform.Debug_Execute_getOrders();
				if (!AI_VersandParam.garreRelAPIPlattform.Debug_Execute_getOrders()) {
					apiInstance.Configuration.ResponseFile = AI_VersandParam.garreRelAPIPlattform.Debug_ReponseFile_getOrders();
				}

				// The filters are the lowercased enum names, passed as the third query argument;
				// the same paging loop runs once for each of them.
				List<string> listResults = new List<string>() { OrderStatusData.StatusEnum.Processed.ToString().ToLower(), OrderStatusData.StatusEnum.Opened.ToString().ToLower()};
				foreach (string strPendAfterWhat in listResults) {
					// Pages start at 1; setting i to 0 ends the loop after the last page, and errors
					// return at once.
					for (int i = 1; i > 0; ) {
						var apiResponse = apiInstance.OrdersGetWithHttpInfo(false, false, strPendAfterWhat, i);
						if (apiResponse.Success) {
							if (apiResponse.Data != null && apiResponse.Data.Data != null) {
								garreRel_getOrders_addToSortedList(apiResponse.Data.Data, ref slistOrderID_OrderPending, ref slistOrderID_OrderOpened);

								// Page data without paging meta counts as an error, because the
								// loop would have no page numbers to decide whether to go on.
								if (apiResponse.Data != null && apiResponse.Data.Meta != null) {
									// Example: with LastPage 3, pages 1 and 2 increment i, and
									// page 3 sets i to 0 and marks success; if LastPage is not
									// above CurrentPage, the first page already ends the pass.
									if (apiResponse.Data.Meta.CurrentPage < apiResponse.Data.Meta.LastPage) {
										i++;
									} else {
										i = 0;
										bSuccess = true;
									}
								} else {
									i = 0;
									slistOrderID_OrderPending.Clear();
									slistOrderID_OrderOpened.Clear();
									strFehlerText = "Fehler bei Abruf der Orders von garreRel:\n" + apiResponse.getFehlertext();
									return false;
								}
							} else {
								// A successful response without a data list is taken as an empty
								// result: the pass ends and counts as success.
								i = 0;
								bSuccess = true;
							}
						} else {
							i = 0;
							slistOrderID_OrderPending.Clear();
							slistOrderID_OrderOpened.Clear();
							strFehlerText = "Fehler bei Abruf der Orders von garreRel:\n" + apiResponse.getFehlertext();
							return false;
						}
					}
				}
			} finally {
				// Restores the saved protocol even when the client throws or the loop returns
				// early with an error.
				ServicePointManager.SecurityProtocol = before;
			}
			return bSuccess;
		}

		/// <summary>
		/// Adds one page of orders to the two lists. Entries without a positive OrderId and
		/// BookingId, or without a status, are skipped, and statuses other than Processed and
		/// Opened are ignored. When an order id is already in its list, the first entry is kept and
		/// later ones are dropped, so an order repeated across pages appears once. Example: orders
		/// 10 (Processed), 11 (Opened), 10 (Processed) give pending {10} and opened {11}.
		/// </summary>
		private static void garreRel_getOrders_addToSortedList(List<Order> listOrders,
			ref SortedList<long, Order> slistOrderID_OrderPending,
			ref SortedList<long, Order> slistOrderID_OrderOpened) {
			foreach (var oOrder in listOrders) {
				// Orders are keyed by OrderId alone; BookingId only has to be positive for the
				// order to be taken.
				if (oOrder.OrderId != null && oOrder.OrderId > 0 && oOrder.BookingId != null && oOrder.BookingId > 0) {
					long lOrderID = oOrder.OrderId.Value;
					long lBookingID = oOrder.BookingId.Value;
					if (oOrder.Status != null) {
						switch (oOrder.Status.Value) {
							case Order.StatusEnum.Processed:
								if (slistOrderID_OrderPending.ContainsKey(lOrderID)) {
									// Inside a switch within foreach, continue moves on to the
									// next order, which has the same effect here as the break in
									// the Opened case.
									continue;
								}
								slistOrderID_OrderPending.Add(lOrderID, oOrder);
								break;
							case Order.StatusEnum.Opened:
								if (!slistOrderID_OrderOpened.ContainsKey(lOrderID)) {
									slistOrderID_OrderOpened.Add(lOrderID, oOrder);
								}
								break;
						}
					}
				}
			}
		}
		#endregion Orders

		#region OrdersStatus
		// version basierend auf v2.8.3.2 von orders/orders_order_id_get
		public static bool garreRelAPI_getOrderIdStatus(int iIShopNr, string strBestNr,
			out OrderStatusData oOrderStatus,
			out string strFehlerText) {
			// Resolves the local order number to the remote order id, fetches that order's status
			// through the overload below, then walks the local records of the order and copies
			// each position number onto the status line whose Id matches the record's QB_LINEID.
			// Every failure, exceptions included, returns false with a text; oOrderStatus may
			// already be set when a later step throws.
			oOrderStatus = null;
			strFehlerText = "";

			long lOrderId = 0;
			DBDatei oDBDatei = null;

			try {
				oDBDatei = new DBDatei("VSAMAZON");
				if (!oDBDatei.isValid()) {
					strFehlerText = "Datenbankfehler";
					return false;
				}

				oDBDatei.select("VSAMAZON");

				// The seek puts the cursor on the first record with this order number; FREMDID of
				// that record holds the remote order id, and a missing or non-numeric value ends
				// the call.
				if (oDBDatei.HISSeek(strBestNr) != DBCode.__r4success) {
					strFehlerText = string.Format("garreRel OrderId zu Velora-BestellNr {0} konnte nicht ermittelt werden", strBestNr);
					return false;
				}
				if (!long.TryParse(oDBDatei.GetTrim("FREMDID"), out lOrderId)) {
					strFehlerText = string.Format("garreRel OrderId zu Velora-BestellNr {0} konnte nicht ermittelt werden", strBestNr);
					return false;
				}

				string strOrderStatusJSON;
				if (!garreRelAPI_getOrderIdStatus(iIShopNr, lOrderId, out oOrderStatus, out strOrderStatusJSON, out strFehlerText)) {
					return false;
				}

				// The loop relies on all records of one order number lying next to each other
				// after the seek; it walks forward until BESTNR changes, and each record supplies
				// a BESTPOS and a QB_LINEID.
				while (oDBDatei.GetStr("BESTNR") == strBestNr) {
					string strBestPos = oDBDatei.GetTrim("BESTPOS");
					long lLineId;
					// Records with a non-numeric QB_LINEID, or an order without items, leave the
					// lines untouched. Example: a record with BESTPOS 2 and QB_LINEID 4711 writes
					// 2 into HIS_BestPos of every line whose Id is 4711, across all items.
					if (oOrderStatus.Items != null && oOrderStatus.Items.Count > 0 && long.TryParse(oDBDatei.GetTrim("QB_LINEID"), out lLineId)) {
						foreach (OrderStatusDataItems oOrderStatusItem in oOrderStatus.Items) {
							if (oOrderStatusItem.Lines != null && oOrderStatusItem.Lines.Count > 0) {
								foreach (var oOrderStatusLine in oOrderStatusItem.Lines) {
									if (oOrderStatusLine.Id != null) {
										if (oOrderStatusLine.Id.Value == lLineId) {
											oOrderStatusLine.HIS_BestPos = strBestPos; // erweitern
										}
									}
								}
							}
						}
					}

					// Advancing the cursor is what lets the loop reach a record with another order
					// number and stop.
					oDBDatei.HISSkip();
				}
				return true;

			} catch (System.Exception x) {
				// The exception message is preferred; the full ToString is used only when Message
				// is null.
				strFehlerText = x.Message != null ? x.Message : x.ToString();
				return false;
			} finally {
				// The file is closed only if it is valid, but it is disposed in every case once
				// constructed, including the early returns above.
				if (oDBDatei != null) {
					if (oDBDatei.isValid()) {
						oDBDatei.close();
					}
					oDBDatei.Dispose();
				}
			}
		}

		// version basierend auf v2.8.3.2 von orders/orders_order_id_get
		public static bool garreRelAPI_getOrderIdStatus(int iIShopNr, long lOrderId,
			out OrderStatusData oOrderStatus,
			out string strOrderStatusJSON,
			out string strFehlerText) {
			// Fetches one order's status and also returns the raw response body as indented JSON.
			// Returns true only when the response carries data. A successful call with an empty
			// body returns false with an empty error text, so callers must not rely on the text to
			// detect failure.
			bool bSuccess = false;

			oOrderStatus = null;
			strOrderStatusJSON = "";
			strFehlerText = "";

			var before = ServicePointManager.SecurityProtocol;
			try {
				AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);

				// Configure API connection
				var apiInstance = new OrdersLinesAndMarketplaceUpdatesApi(AI_VersandParam.garreRelAPIPlattform.URL);
				if (AI_VersandParam.garreRelAPIPlattform.WriteDebugLogJSON()) {
					apiInstance.Configuration.DebugLogFile = getDebugDatei(AI_VersandParam.garreRelAPIPlattform.BaseNameDebugLogJSON);
				}
				apiInstance.Configuration.AddApiKey("x-api-key", AI_VersandParam.garreRelAPIPlattform.getAPIKeyIShop(iIShopNr));
				apiInstance.Configuration.ExecuteRequest = AI_VersandParam.garreRelAPIPlattform.Debug_Execute_getOrderIdStatus();
				if (!AI_VersandParam.garreRelAPIPlattform.Debug_Execute_getOrderIdStatus()) {
					apiInstance.Configuration.ResponseFile = AI_VersandParam.garreRelAPIPlattform.Debug_ReponseFile_getOrderIdStatus();
				}

				var apiResponse = apiInstance.OrdersOrderIdGetWithHttpInfo(lOrderId);
				if (apiResponse.Success) {
					if (apiResponse.Data != null && apiResponse.Data.Data != null) {
						oOrderStatus = apiResponse.Data.Data;

						// https://stackoverflow.com/questions/8738671/how-to-pretty-print-using-general-generic-xmldocument/8739285#8739285
						try {
							// Reformatting is best-effort: if the content does not parse as JSON,
							// the unformatted content is returned and the call still succeeds.
							strOrderStatusJSON = JToken.Parse(apiResponse.Content).ToString(Newtonsoft.Json.Formatting.Indented);
						} catch {
							strOrderStatusJSON = apiResponse.Content;
						}

						bSuccess = true;
					}
				} else {
					strFehlerText = string.Format("Fehler bei Abruf des OrderStatus OrderId {0} garreRel:\n", lOrderId) + apiResponse.getFehlertext();
				}
			} finally {
				ServicePointManager.SecurityProtocol = before;
			}
			return bSuccess;
		}

		/// <summary>
		/// Collects all returned lines page by page into a two-level list keyed by order id, then
		/// by booking id, holding the line data. Unlike the order fetch, an error does not return
		/// at once: it clears the list, sets the text and ends the loop, and the method returns
		/// false. A successful response without a data list ends paging with success, so an empty
		/// result yields true and an empty list.
		/// </summary>
		public static bool garreRelAPI_getLinesReturned(int iIshopNr,
			out SortedList<long, SortedList<long, ReturnsResultData>> slistOrderID_BookingID_LineReturned,
			out string strFehlerText) {
			bool bSuccess = false;

			slistOrderID_BookingID_LineReturned = new SortedList<long, SortedList<long, ReturnsResultData>>();
			strFehlerText = "";

			var before = ServicePointManager.SecurityProtocol;
			try {
				AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);

				// Configure API connection
				var apiInstance = new OrdersLinesAndMarketplaceUpdatesApi(AI_VersandParam.garreRelAPIPlattform.URL);
				if (AI_VersandParam.garreRelAPIPlattform.WriteDebugLogJSON()) {
					apiInstance.Configuration.DebugLogFile = getDebugDatei(AI_VersandParam.garreRelAPIPlattform.BaseNameDebugLogJSON);
				}
				apiInstance.Configuration.AddApiKey("x-api-key", AI_VersandParam.garreRelAPIPlattform.getAPIKeyIShop(iIshopNr));
				apiInstance.Configuration.ExecuteRequest = AI_VersandParam.garreRelAPIPlattform.Debug_Execute_getLinesReturned();
				if (!AI_VersandParam.garreRelAPIPlattform.Debug_Execute_getLinesReturned()) {
					apiInstance.Configuration.ResponseFile = AI_VersandParam.garreRelAPIPlattform.Debug_ReponseFile_getLinesReturned();
				}

				// Same paging rule as the order fetch: i counts pages from 1, rises while
				// CurrentPage is below LastPage and drops to 0 to end the loop.
				for (int i = 1; i > 0; ) {
					var apiResponse = apiInstance.LinesReturnedGetWithHttpInfo(false, i);
					if (apiResponse.Success) {
						if (apiResponse.Data != null && apiResponse.Data.Data != null) {
							garreRel_getLinesReturned_addToSortedList(apiResponse.Data.Data, ref slistOrderID_BookingID_LineReturned);

							// Page data without paging meta is treated as an error and discards
							// everything collected from earlier pages.
							if (apiResponse.Data != null && apiResponse.Data.Meta != null) {
								if (apiResponse.Data.Meta.CurrentPage < apiResponse.Data.Meta.LastPage) {
									i++;
								} else {
									i = 0;
									bSuccess = true;
								}
							} else {
								i = 0;
								slistOrderID_BookingID_LineReturned.Clear();
								strFehlerText = "Fehler bei Abruf der Retouren von garreRel:\n" + apiResponse.getFehlertext();
							}
						} else {
							i = 0;
							bSuccess = true;
						}
					} else {
						i = 0;
						slistOrderID_BookingID_LineReturned.Clear();
						strFehlerText = "Fehler bei Abruf der Retouren von garreRel:\n" + apiResponse.getFehlertext();
					}
				}
			} finally {
				ServicePointManager.SecurityProtocol = before;
			}
			return bSuccess;
		}

		private static void garreRel_getLinesReturned_addToSortedList(List<ReturnsResultData> listLinesReturned,
			ref SortedList<long, SortedList<long, ReturnsResultData>> slistOrderID_BookingID_LineReturned) {
			foreach (var lineReturned in listLinesReturned) {
				if (lineReturned.OrderId != null && lineReturned.OrderId > 0 && lineReturned.BookingId != null && lineReturned.BookingId > 0 && lineReturned.LineId != null && lineReturned.LineId > 0) {
					long lOrderID = lineReturned.OrderId.Value;
					long lBookingID = lineReturned.BookingId.Value;
					long lLineID = lineReturned.LineId.Value;
	
					// The inner list is created with the first valid entry of an order, so every
					// order key present holds at least one booking.
					if (!slistOrderID_BookingID_LineReturned.ContainsKey(lOrderID)) {
						slistOrderID_BookingID_LineReturned.Add(lOrderID, new SortedList<long, ReturnsResultData>());
					}
					if (!slistOrderID_BookingID_LineReturned[lOrderID].ContainsKey(lBookingID)) {
						slistOrderID_BookingID_LineReturned[lOrderID].Add(lBookingID, lineReturned);
					}
				}
			}
		}
		#endregion OrdersStatus

		#region OrdersShipping
		// version basierend auf v2.8.3.2 von shipping/shipping_OrderId_post
		public static bool garreRelAPI_shipOrderIdErpStoreId(int iIShopNr,
			long lOrderId,
			string strErpStoreId,
			string strLabelAdditionId,
			List<ShippingorderIdLines> listLines,
			ShippingorderIdTracking oTracking,
			out long? lShippingId,
			out string strFehlerText) {
			// Posts a shipment for the order from the given ERP store, with the passed lines,
			// label addition id and tracking, and returns the new shipping id. Success requires
			// the response to contain that id; a successful call without one returns false with an
			// empty error text.
			bool bSuccess = false;

			lShippingId = null;
			strFehlerText = "";

			var before = ServicePointManager.SecurityProtocol;
			try {
				AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);

				// Configure API connection
				var apiInstance = new ShippingApi(AI_VersandParam.garreRelAPIPlattform.URL);
				apiInstance.Configuration.AddApiKey("x-api-key", AI_VersandParam.garreRelAPIPlattform.getAPIKeyIShop(iIShopNr));
				if (AI_VersandParam.garreRelAPIPlattform.WriteDebugLogJSON()) {
					apiInstance.Configuration.DebugLogFile = getDebugDatei(AI_VersandParam.garreRelAPIPlattform.BaseNameDebugLogJSON);
				}
				apiInstance.Configuration.ExecuteRequest = AI_VersandParam.garreRelAPIPlattform.Debug_Execute_shipOrderIdErpStoreId();
				if (!AI_VersandParam.garreRelAPIPlattform.Debug_Execute_shipOrderIdErpStoreId()) {
					apiInstance.Configuration.ResponseFile = AI_VersandParam.garreRelAPIPlattform.Debug_ReponseFile_shipOrderIdErpStoreId();
				}

				var bodyParam = new ShippingOrderIdBody(strErpStoreId, strLabelAdditionId, listLines, oTracking);

				var apiResponse = apiInstance.ShippingOrderIdPostWithHttpInfo(lOrderId, bodyParam);
				if (apiResponse.Success) {
					if (apiResponse.Data != null && apiResponse.Data.Data != null && apiResponse.Data.Data.ShippingId != null) {
						bSuccess = true;
						lShippingId = apiResponse.Data.Data.ShippingId.Value;
					}
				} else {
					strFehlerText = string.Format("Fehler bei Shipping für orderId {0} / StoreId {1} in garreRel:\n", lOrderId, strErpStoreId) + apiResponse.getFehlertext();
				}
			} finally {
				ServicePointManager.SecurityProtocol = before;
			}
			return bSuccess;
		}

		// version basierend auf v2.8.3.2 von shipping/shipping_documents_shipping_id_get
		public static bool garreRelAPI_getShippingIdDocuments(int iIShopNr,
			long lShippingId,
			ref string strDocumentsPDF,ref string strLabelPDF,
			out DocumentsResultData.StatusEnum? iStatus,
			out string strFehlerText) {
			// strDocumentsPDF and strLabelPDF are local target paths, and null or empty means that
			// file is not wanted. iStatus is set whenever the response has a status, so the caller
			// can tell a status other than Completed, which returns false with no text, from a
			// failed call, which leaves iStatus null.
			bool bSuccess = false;

			iStatus = null;
			strFehlerText = "";

			var before = ServicePointManager.SecurityProtocol;
			try {
				AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);

				// Configure API connection
				var apiInstance = new ShippingApi(AI_VersandParam.garreRelAPIPlattform.URL);
				apiInstance.Configuration.AddApiKey("x-api-key", AI_VersandParam.garreRelAPIPlattform.getAPIKeyIShop(iIShopNr));
				if (AI_VersandParam.garreRelAPIPlattform.WriteDebugLogJSON()) {
					apiInstance.Configuration.DebugLogFile = getDebugDatei(AI_VersandParam.garreRelAPIPlattform.BaseNameDebugLogJSON);
				}
				apiInstance.Configuration.ExecuteRequest = AI_VersandParam.garreRelAPIPlattform.Debug_Execute_getShippingIdDocuments();
				if (!AI_VersandParam.garreRelAPIPlattform.Debug_Execute_getShippingIdDocuments()) {
					apiInstance.Configuration.ResponseFile = AI_VersandParam.garreRelAPIPlattform.Debug_ReponseFile_getShippingIdDocuments();
				}

				var apiResponse = apiInstance.ShippingDocumentsShippingIdGetWithHttpInfo(lShippingId);
				if (apiResponse.Success) {
					if (apiResponse.Data != null && apiResponse.Data.Data != null && apiResponse.Data.Data.Status != null) {
						iStatus = apiResponse.Data.Data.Status.Value;
						if (iStatus == DocumentsResultData.StatusEnum.Completed) {
							bool bDownloadPDF = true;
							// The combined document counts only if its URL is present, the
							// download reports success and the file then exists at the target
							// path.
							if (strDocumentsPDF != null && strDocumentsPDF != string.Empty) {
								bDownloadPDF = apiResponse.Data.Data.AllCombined != null 
									&& apiResponse.Data.Data.AllCombined != string.Empty 
									&& AI_GlobaleFunktionenCS.downloadHTTP(apiResponse.Data.Data.AllCombined, strDocumentsPDF) 
									&& File.Exists(strDocumentsPDF);
							}
							bool bDownloadLabel = true;
							if (strLabelPDF != null && strLabelPDF != string.Empty) {
								// A requested label that the response does not provide is not an
								// error: the path is cleared to an empty string, so the caller
								// sees that no label file was written, and the label part counts
								// as success.
								if (apiResponse.Data.Data.ShippingLabel == null) {
									strLabelPDF = "";
									bDownloadLabel = true;
								} else {
									bDownloadLabel = apiResponse.Data.Data.ShippingLabel != null
										&& apiResponse.Data.Data.ShippingLabel != string.Empty && AI_GlobaleFunktionenCS.downloadHTTP(apiResponse.Data.Data.ShippingLabel, strLabelPDF)
										&& File.Exists(strLabelPDF);
								}
							}

							// Both parts must succeed, and a part that was not requested counts as
							// true. Example: documents requested and downloaded with an empty
							// label path gives true.
							bSuccess = bDownloadPDF && bDownloadLabel;
						}
					}
				} else {
					strFehlerText = string.Format("Fehler bei Holen der Dokumente / Label zu ShippingId {0} in garreRel:\n", lShippingId) + apiResponse.getFehlertext();
				}
			} finally {
				ServicePointManager.SecurityProtocol = before;
			}
			return bSuccess;
		}

		// version basierend auf v2.8.3.2 von shipping/shipping_order_id_get
		public static bool garreRelAPI_getOrderIdShippingData(int iIShopNr,
			long lOrderId,
			out List<ShippingResultData> listShippingResultData,
			out string strFehlerText) {
			// Returns all shipping records of an order; true only when the response contains a
			// list, which may be empty, and false with an empty text when a successful call
			// carries none.
			bool bSuccess = false;

			listShippingResultData = null;
			strFehlerText = "";

			var before = ServicePointManager.SecurityProtocol;
			try {
				AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);

				// Configure API connection
				var apiInstance = new ShippingApi(AI_VersandParam.garreRelAPIPlattform.URL);
				apiInstance.Configuration.AddApiKey("x-api-key", AI_VersandParam.garreRelAPIPlattform.getAPIKeyIShop(iIShopNr));
				if (AI_VersandParam.garreRelAPIPlattform.WriteDebugLogJSON()) {
					apiInstance.Configuration.DebugLogFile = getDebugDatei(AI_VersandParam.garreRelAPIPlattform.BaseNameDebugLogJSON);
				}
				apiInstance.Configuration.ExecuteRequest = AI_VersandParam.garreRelAPIPlattform.Debug_Execute_getOrderIdShippingData();
				if (!AI_VersandParam.garreRelAPIPlattform.Debug_Execute_getOrderIdShippingData()) {
					apiInstance.Configuration.ResponseFile = AI_VersandParam.garreRelAPIPlattform.Debug_ReponseFile_getOrderIdShippingData();
				}

				var apiResponse = apiInstance.ShippingOrderIdGetWithHttpInfo(lOrderId);
				if (apiResponse.Success) {
					if (apiResponse.Data != null && apiResponse.Data.Data != null) {
						bSuccess = true;
						listShippingResultData = apiResponse.Data.Data;
					}
				} else {
					strFehlerText = string.Format("Fehler bei Holen der Shipping-Daten zu OrderId {0} in garreRel:\n", lOrderId) + apiResponse.getFehlertext();
				}
			} finally {
				ServicePointManager.SecurityProtocol = before;
			}
			return bSuccess;
		}

		// version basierend auf v2.8.3.2 von shipping/shipping_tracking_shipping_id_get
		public static bool garreRelAPI_getShippingIdTrackingData(int iIShopNr, long lShippingId, out TrackingResultData oTrackingResultData, out string strFehlerText) {
			// Returns the tracking data for one shipping id; true only when the response contains
			// data, with an empty error text if a successful call carries none.
			bool bSuccess = false;

			oTrackingResultData = null;
			strFehlerText = "";

			var before = ServicePointManager.SecurityProtocol;
			try {
				AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);

				// Configure API connection
				var apiInstance = new ShippingApi(AI_VersandParam.garreRelAPIPlattform.URL);
				apiInstance.Configuration.AddApiKey("x-api-key", AI_VersandParam.garreRelAPIPlattform.getAPIKeyIShop(iIShopNr));
				if (AI_VersandParam.garreRelAPIPlattform.WriteDebugLogJSON()) {
					apiInstance.Configuration.DebugLogFile = getDebugDatei(AI_VersandParam.garreRelAPIPlattform.BaseNameDebugLogJSON);
				}
				apiInstance.Configuration.ExecuteRequest = AI_VersandParam.garreRelAPIPlattform.Debug_Execute_getShippingIdTrackingData();
				if (!AI_VersandParam.garreRelAPIPlattform.Debug_Execute_getShippingIdTrackingData()) {
					apiInstance.Configuration.ResponseFile = AI_VersandParam.garreRelAPIPlattform.Debug_ReponseFile_getShippingIdTrackingData();
				}

				var apiResponse = apiInstance.ShippingTrackingShippingIdGetWithHttpInfo(lShippingId);
				if (apiResponse.Success) {
					if (apiResponse.Data != null && apiResponse.Data.Data != null) {
						bSuccess = true;
						oTrackingResultData = apiResponse.Data.Data;
					}
				} else {
					strFehlerText = string.Format("Fehler bei Holen der Tracking-Daten zu ShippingId{0} in garreRel:\n", lShippingId) + apiResponse.getFehlertext();
				}
			} finally {
				ServicePointManager.SecurityProtocol = before;
			}
			return bSuccess;
		}
		#endregion OrdersShipping

		#region OrdersLineUpdates
		// version basierend auf v2.8.3.2 von line_updates/line_cancel_line_id_post
		public static bool garreRelAPI_cancelLineId(int iIShopNr, long lLineId, string strCancellationReason, out string strFehlerText) {
			// Cancels a single order line with the given reason. Success depends only on the
			// response status; no response data is read.
			bool bSuccess = false;

			strFehlerText = "";

			var before = ServicePointManager.SecurityProtocol;
			try {
				AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);

				// Configure API connection
				var apiInstance = new LineUpdatesApi(AI_VersandParam.garreRelAPIPlattform.URL);
				apiInstance.Configuration.AddApiKey("x-api-key", AI_VersandParam.garreRelAPIPlattform.getAPIKeyIShop(iIShopNr));
				if (AI_VersandParam.garreRelAPIPlattform.WriteDebugLogJSON()) {
					apiInstance.Configuration.DebugLogFile = getDebugDatei(AI_VersandParam.garreRelAPIPlattform.BaseNameDebugLogJSON);
				}
				apiInstance.Configuration.ExecuteRequest = AI_VersandParam.garreRelAPIPlattform.Debug_Execute_cancelLineId();
				if (!AI_VersandParam.garreRelAPIPlattform.Debug_Execute_cancelLineId()) {
					apiInstance.Configuration.ResponseFile = AI_VersandParam.garreRelAPIPlattform.Debug_ReponseFile_cancelLineId();
				}

				var bodyParam = new CancelLineIdBody(strCancellationReason);

				var apiResponse = apiInstance.LineCancelLineIdPostWithHttpInfo(lLineId, bodyParam);
				if (apiResponse.Success) {
					bSuccess = true;
				} else {
					strFehlerText = string.Format("Fehler bei Cancel LineId {0} / Grund {1} in garreRel:\n", lLineId, strCancellationReason) + apiResponse.getFehlertext();
				}
			} finally {
				ServicePointManager.SecurityProtocol = before;
			}
			return bSuccess;
		}

		// version basierend auf v2.8.3.2 von line_updates/line_return_line_id_post
		public static bool garreRelAPI_returnLineId(int iIShopNr, long lLineId, string strReturnReason, out string strFehlerText) {
			// Reports a single line as returned with the given reason; as with cancelling, only
			// the response status decides success.
			bool bSuccess = false;

			strFehlerText = "";

			var before = ServicePointManager.SecurityProtocol;
			try {
				AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);

				// Configure API connection
				var apiInstance = new LineUpdatesApi(AI_VersandParam.garreRelAPIPlattform.URL);
				apiInstance.Configuration.AddApiKey("x-api-key", AI_VersandParam.garreRelAPIPlattform.getAPIKeyIShop(iIShopNr));
				if (AI_VersandParam.garreRelAPIPlattform.WriteDebugLogJSON()) {
					apiInstance.Configuration.DebugLogFile = getDebugDatei(AI_VersandParam.garreRelAPIPlattform.BaseNameDebugLogJSON);
				}
				apiInstance.Configuration.ExecuteRequest = AI_VersandParam.garreRelAPIPlattform.Debug_Execute_returnLineId();
				if (!AI_VersandParam.garreRelAPIPlattform.Debug_Execute_returnLineId()) {
					apiInstance.Configuration.ResponseFile = AI_VersandParam.garreRelAPIPlattform.Debug_ReponseFile_returnLineId();
				}

				var bodyParam = new ReturnLineIdBody(strReturnReason);

				var apiResponse = apiInstance.LineReturnLineIdPostWithHttpInfo(lLineId, bodyParam);
				if (apiResponse.Success) {
					bSuccess = true;
				} else {
					strFehlerText = string.Format("Fehler bei Return LineId {0} / Grund {1} in garreRel:\n", lLineId, strReturnReason.ToString()) + apiResponse.getFehlertext();
				}
			} finally {
				ServicePointManager.SecurityProtocol = before;
			}
			return bSuccess;
		}
		#endregion OrdersLineUpdates
	}
}
