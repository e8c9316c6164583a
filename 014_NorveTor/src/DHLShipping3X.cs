/*
 * Wraps a SOAP business-customer shipping service, API version 3.1, in static calls that create,
 * delete, re-fetch labels for, manifest and fetch export papers for shipments, and that save the
 * returned PDFs to disk. Each public method saves ServicePointManager.SecurityProtocol, lets a
 * shared helper adjust TLS, builds a client through makeWEBClient, and signs its request with
 * makeAuthentification and getVersion. In finally, each one closes the channel and restores the
 * protocol. StartShipmentOrderRequest turns Adresse objects into sender and receiver types via
 * getShipper and getReceiver, derives account numbers from product codes, and passes label URLs to
 * downloadHTTP. Every public method catches exceptions and reports its outcome through
 * resultStructure.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.ServiceModel;
using NorveTor.GeschaeftskundenversandWSV3;
using Version = NorveTor.GeschaeftskundenversandWSV3.Version;

namespace NorveTor
{
	public class DHLShipping3X
	{
		/// <summary>
		/// Together with MINOR_RELEASE, this is sent as version 3.1 in the Version element that
		/// getVersion builds for the requests.
		/// </summary>
		static string MAJOR_RELEASE = "3";
		static string MINOR_RELEASE = "1";
		/// <summary>
		/// Format used for shipmentDate: four-digit year, two-digit month and two-digit day,
		/// separated by hyphens.
		/// </summary>
		static string SDF = "yyyy-MM-dd";

		/// <summary>
		/// HTTP Basic credentials for the transport. They are set on every client in makeWEBClient
		/// and are also handed to DHLRetoure for exchange returns.
		/// </summary>
		static string CIG_USER = "YOUR_CIG_USER";
		static string CIG_PWD = "YOUR_CIG_PASSWORD";

		/// <summary>
		/// Builds the SOAP-level login sent with each call, separate from the transport
		/// credentials. The password travels in the signature field.
		/// </summary>
		private static AuthentificationType makeAuthentification(string dhlUser, string dhlPassword)
		{
			AuthentificationType auth = new AuthentificationType();
			auth.user = dhlUser;
			auth.signature = dhlPassword;

			return auth;
		}

		/// <summary>
		/// Creates the client from the named endpoint configuration, then replaces its binding with
		/// a BasicHttpBinding that uses transport security and sends CIG_USER/CIG_PWD as Basic
		/// credentials. The out parameter receives getVersion(), but the callers set
		/// request.Version themselves.
		/// </summary>
		private static GKV3XAPIServicePortTypeClient makeWEBClient(out Version myVersion)
		{
			GKV3XAPIServicePortTypeClient client = new GKV3XAPIServicePortTypeClient("GKV3XAPISOAP11port0");
			// Transport security mode requires an https endpoint address; an http address fails.
			BasicHttpBinding binding = new BasicHttpBinding(BasicHttpSecurityMode.Transport);
			binding.Security.Transport.ClientCredentialType = HttpClientCredentialType.Basic;

			client.Endpoint.Binding = binding;
			client.ClientCredentials.UserName.UserName = CIG_USER;
			client.ClientCredentials.UserName.Password = CIG_PWD;
			Version myVers = new Version();
			myVers.majorRelease = MAJOR_RELEASE;
			myVers.minorRelease = MINOR_RELEASE;
			myVersion = getVersion();

			return client;
		}

		/// <summary>
		/// Derives the two-character procedure code that goes between EKP and participation in the
		/// account number.
		/// </summary>
		private static string getVerfahren(string ProductCode)
		{
			// These two product codes map to "01" explicitly and do not use the positional rule
			// below.
			if (ProductCode == "V06TG" || ProductCode == "V06WZ")
			{
				return "01";
			}
			else if (ProductCode != null && ProductCode.Length > 3)
			{
				// Takes characters 1 and 2: "V01PAK" gives "01", "V53WPAK" gives "53", "V86PARCEL"
				// gives "86".
				return ProductCode.Substring(1, 2);
			}
			else
			{
				// A null code, or one of three characters or fewer, gives an empty procedure, so
				// the account number becomes EKP plus participation only.
				return string.Empty;
			}
		}

		/// <summary>
		/// Maps an Adresse to the sender type, putting the company first when one is present and
		/// otherwise the person's name.
		/// </summary>
		private static ShipperType getShipper(Adresse Absender)
		{
			ShipperType shipper = new ShipperType();
			try
			{
				NameType orgName = new NameType();
				string absenderTitel = string.Empty;

				// Builds "Vorname Name" from trimmed parts. With no first name only the trimmed
				// surname remains, and with both null the result is empty.
				if ((Absender.Vorname != null) && (Absender.Vorname.Trim().Length > 0))
					absenderTitel = Absender.Vorname.Trim() + " ";

				if (Absender.Name != null)
					absenderTitel += Absender.Name.Trim();

				orgName.name1 = Absender.Firma;
				// With a company, name1 is the company and name2 the person. Without one, name1 is
				// the person and name2 stays unset.
				if ((orgName.name1 == null) || (orgName.name1.Trim().Length == 0))
					orgName.name1 = absenderTitel;
				else
					orgName.name2 = absenderTitel;

				// The address suffix fills the first free slot: name3 if name2 already holds a
				// non-blank person name, otherwise name2. A company with a blank person name
				// therefore gets the suffix in name2.
				if ((Absender.Adresszusatz != null) && (Absender.Adresszusatz.Trim().Length > 0))
				{
					if ((orgName.name2 != null) && (orgName.name2.Trim().Length > 0))
						orgName.name3 = Absender.Adresszusatz;
					else
						orgName.name2 = Absender.Adresszusatz;
				}

				shipper.Name = orgName;

				NativeAddressType nat = new NativeAddressType();
				nat.streetName = Absender.Strasse;
				nat.streetNumber = Absender.Hausnummer;
				nat.city = Absender.Ort;
				nat.zip = Absender.PLZ;

				CountryType country = new CountryType();
				country.countryISOCode = Absender.LKZ;
				nat.Origin = country;
				shipper.Address = nat;

				CommunicationType shipperComm = new CommunicationType();
				shipperComm.email = Absender.EmailAdresse;
				shipperComm.contactPerson = Absender.Ansprechpartner;
				shipperComm.phone = Absender.Telefonnummer;
				shipper.Communication = shipperComm;

				return shipper;
			}
			catch (Exception)
			{
				// Any exception, such as a null Absender, yields null. The order method reports
				// this as "Error Absender"; for a return address it simply leaves ReturnReceiver
				// null.
				return null;
			}
		}

		/// <summary>
		/// Copies the cash-on-delivery bank details one field to one field. A null argument throws,
		/// which reaches the order method's outer catch.
		/// </summary>
		private static BankType getShiperbank(BankverbindungNachnahme Bankverbindung)
		{
			var bank = new BankType
			{
				accountOwner = Bankverbindung.Kontoinhaber,
				accountreference = Bankverbindung.accountReferenz,
				bankName = Bankverbindung.BankName,
				bic = Bankverbindung.BIC,
				iban = Bankverbindung.IBAN,
				note1 = Bankverbindung.BemerkungBank1,
				note2 = Bankverbindung.BemerkungBank2
			};

			return bank;
		}

		/// <summary>
		/// Maps an Adresse to the receiver. It returns null when cash on delivery is requested for
		/// anything other than a street address, and the caller turns that into "Error Empfänger".
		/// </summary>
		private static ReceiverType getReceiver(Adresse Empfänger, bool isNachnahme)
		{
			ReceiverType receiver = new ReceiverType();
			// Cash on delivery is only accepted for AdressTypEnum.Adresse, so Packstation,
			// ParcelShop and Postfiliale receivers are rejected when isNachnahme is true.
			if ((Empfänger.AdressTyp != AdressTypEnum.Adresse) && (isNachnahme == true))
				return null;

			string strFirma = (Empfänger.Firma != null ? Empfänger.Firma.Trim() : string.Empty);
			string strEmpfängerName = string.Empty;
			if ((Empfänger.Vorname != null) && (Empfänger.Vorname.Trim().Length > 0))
				strEmpfängerName = Empfänger.Vorname.Trim() + " ";

			if (Empfänger.Name != null)
				strEmpfängerName += Empfänger.Name.Trim();

			// name1 holds the trimmed company when it is non-empty, otherwise the trimmed person
			// name.
			if (strFirma != string.Empty)
				receiver.name1 = strFirma;
			else
				receiver.name1 = strEmpfängerName;

			CountryType country = new CountryType();
			country.countryISOCode = Empfänger.LKZ;

			switch (Empfänger.AdressTyp)
			{
				case AdressTypEnum.Adresse:
					ReceiverNativeAddressType addr = new ReceiverNativeAddressType();
					addr.streetName = Empfänger.Strasse;
					addr.streetNumber = Empfänger.Hausnummer;
					addr.city = Empfänger.Ort;
					addr.zip = Empfänger.PLZ;
					addr.Origin = country;

					// The person name becomes name2 only when name1 already holds the company, so
					// it is not repeated.
					if ((strFirma != string.Empty) && (strEmpfängerName.Length > 0))
						addr.name2 = strEmpfängerName;

					if ((Empfänger.Adresszusatz != null) && (Empfänger.Adresszusatz.Trim().Length > 0))
					{
						// The address suffix goes to name2 if that is still blank, otherwise to
						// name3, mirroring getShipper.
						if ((addr.name2 == null) || (addr.name2.Trim().Length == 0))
							addr.name2 = Empfänger.Adresszusatz.Trim();
						else
							addr.name3 = Empfänger.Adresszusatz.Trim();
					}

					var addressAddition = new List<string>();

					// A Postnummer other than the empty string becomes the single address-addition
					// entry. Otherwise the array is empty.
					if (Empfänger.Postnummer != "") addressAddition.Add(Empfänger.Postnummer);

					string[] addressAdditionArray = new string[addressAddition.Count];
					for (int i = 0; i < addressAddition.Count; i++)
					{
						addressAdditionArray[i] = addressAddition[i];
					}

					addr.addressAddition = addressAdditionArray;

					receiver.Item = addr;
					break;

				case AdressTypEnum.Packstation:
					PackStationType pack = new PackStationType();
					// For a Packstation, AdressID is the station number and Postnummer the
					// customer's post number.
					pack.packstationNumber = Empfänger.AdressID;
					pack.postNumber = Empfänger.Postnummer;
					pack.zip = Empfänger.PLZ;
					pack.city = Empfänger.Ort;
					pack.Origin = country;

					receiver.Item = pack;
					break;

				case AdressTypEnum.ParcelShop:
					ParcelShopType pshop = new ParcelShopType();
					// For a ParcelShop, AdressID is the shop number.
					pshop.parcelShopNumber = Empfänger.AdressID;
					pshop.streetName = Empfänger.Strasse;
					pshop.streetNumber = Empfänger.Hausnummer;
					pshop.zip = Empfänger.PLZ;
					pshop.city = Empfänger.Ort;
					pshop.Origin = country;

					receiver.Item = pshop;
					break;

				case AdressTypEnum.Postfiliale:
					PostfilialeType post = new PostfilialeType();
					// For a Postfiliale, AdressID is the branch number and Postnummer the post
					// number; no Origin is assigned.
					post.postfilialNumber = Empfänger.AdressID;
					post.postNumber = Empfänger.Postnummer;
					post.city = Empfänger.Ort;
					post.zip = Empfänger.PLZ;

					receiver.Item = post;
					break;
			}

			// Contact data is attached only when at least one of contact person, email or phone is
			// non-empty; otherwise Communication stays null.
			if (((Empfänger.Ansprechpartner != null) && (Empfänger.Ansprechpartner.Length > 0)) ||
				((Empfänger.EmailAdresse != null) && (Empfänger.EmailAdresse.Length > 0)) ||
				((Empfänger.Telefonnummer != null) && (Empfänger.Telefonnummer.Length > 0)))
			{
				CommunicationType receiverComm = new CommunicationType();
				receiverComm.email = Empfänger.EmailAdresse;
				receiverComm.contactPerson = Empfänger.Ansprechpartner;
				receiverComm.phone = Empfänger.Telefonnummer;

				receiver.Communication = receiverComm;
			}

			return receiver;
		}

		/// <summary>
		/// Builds a new Version object with 3 and 1 on each call, and each request gets its own
		/// instance.
		/// </summary>
		private static Version getVersion()
		{
			Version vers = new Version();
			vers.majorRelease = MAJOR_RELEASE;
			vers.minorRelease = MINOR_RELEASE;
			return vers;
		}

		/// <summary>
		/// Builds one shipment order, sends it, and saves the outbound, return and export PDFs
		/// under PDFPath. result.Value receives the shipment number and result.Value2 the return
		/// shipment number. On a service error, StatusText and StatusMessage carry the service's
		/// text.
		/// </summary>
		public static resultStructure StartShipmentOrderRequest(string DHL_EKP, string DHL_ProduktCode,
																string DHL_Teilnahme, string DHL_Benutzer,
																string DHL_Kennwort, string strAbsenderref,
																Adresse Absender, Adresse Empfänger, int weightInKg,
																int lenInCM, int widthInCM, int heightInCM,
																string kundenReferenzText, string PDFPath = ".",
																string PDFName = "", string PDFNameRet = "",
																string DHL_RETOURE_EKP = "",
																string DHL_RETOURE_Teilnahme = "",
																string DHL_RETOURE_Referenznummer = "",
																Adresse RücksendeAdresse = null,
																bool bCombinedDocs = true, bool bPDFRetNoDownload = false,
																BankverbindungNachnahme NachnahmeBank = null,
																DHLExportDokument Zollerklärungen = null,
																CreateShipmentOrderRequestLabelResponseType labelResponseType = GeschaeftskundenversandWSV3.CreateShipmentOrderRequestLabelResponseType.URL
		)
		{
			resultStructure result = new resultStructure();
			GKV3XAPIServicePortTypeClient client = null;
			
			// The process-wide protocol setting is captured before the helper changes it, so that
			// finally can put it back.
			SecurityProtocolType protTypeOld = ServicePointManager.SecurityProtocol;
			try
			{
				// TLS 1.1 und 1.2 erlauben
				Misc.AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(false);

				Version myVersion;
				// An exchange shipment is product V53WPAK with a return participation. It gets no
				// return account number here; a separate return is created later through
				// DHLRetoure. A null DHL_RETOURE_Teilnahme throws here and ends in the outer
				// catch.
				bool bIsUmtauschsendung = (DHL_RETOURE_Teilnahme.Trim().Length > 0 && DHL_ProduktCode == "V53WPAK");

				client = makeWEBClient(out myVersion);

				string strUsedSendungsnummer = string.Empty;
				string strReturnSendungsnummer = string.Empty;

				CreateShipmentOrderRequest request = new CreateShipmentOrderRequest();

				request.Version = getVersion();

				ShipmentOrderType shipmentOrder = new ShipmentOrderType();
				// The request carries a single order, numbered "1", so the response is read from
				// CreationState[0].
				shipmentOrder.sequenceNumber = "1";

				ShipmentOrderTypeShipment shipment = new ShipmentOrderTypeShipment();

				// Export document positions are copied one-to-one from listPositionen. The
				// quantity is sent as a string, and weight and value are cast to decimal.
				if (Zollerklärungen != null)
				{
					shipment.ExportDocument = new ExportDocumentType();
					shipment.ExportDocument.invoiceNumber = Zollerklärungen.strRechnungsnummer;
					shipment.ExportDocument.exportType = ExportDocumentTypeExportType.OTHER;
					shipment.ExportDocument.exportTypeDescription = "Permanent";
					shipment.ExportDocument.placeOfCommital = Zollerklärungen.strOrtDerEinlieferung;
					shipment.ExportDocument.additionalFee = (decimal)Zollerklärungen.dVersandkosten;

					ExportDocumentTypeExportDocPosition[] exportPos = new ExportDocumentTypeExportDocPosition[Zollerklärungen.listPositionen.Count()];
					for (int i = 0; i < Zollerklärungen.listPositionen.Count(); i++)
					{
						exportPos[i] = new ExportDocumentTypeExportDocPosition();
						exportPos[i].description = Zollerklärungen.listPositionen[i].strBeschreibung;
						exportPos[i].countryCodeOrigin = Zollerklärungen.listPositionen[i].strLaenderCodeHerkunft;
						exportPos[i].customsTariffNumber = Zollerklärungen.listPositionen[i].strZolltarifNr;
						exportPos[i].amount = Zollerklärungen.listPositionen[i].iMenge.ToString();
						exportPos[i].netWeightInKG = (decimal)Zollerklärungen.listPositionen[i].dGewichtInKG;
						exportPos[i].customsValue = (decimal)Zollerklärungen.listPositionen[i].dWarenWert;
					}
					shipment.ExportDocument.ExportDocPosition = exportPos;
				}

				shipmentOrder.Shipment = shipment;

				ShipperType myShipper = null;
				// A non-blank sender reference replaces the full sender address. myShipper then
				// stays null, which also becomes ReturnReceiver when no RücksendeAdresse is given.
				if (strAbsenderref != null && strAbsenderref.Trim() != "")
				{
					shipment.Item = strAbsenderref;
				}
				else
				{
					myShipper = getShipper(Absender);
					if (myShipper == null)
					{
						result.StatusText = "Error Absender";
						return result;
					}
					shipment.Item = myShipper;
				}

				ReceiverType myReceiver = null;
				// Cash on delivery is requested only when a bank object is given and its
				// isNachname flag is set.
				if (NachnahmeBank != null)
					myReceiver = getReceiver(Empfänger, NachnahmeBank.isNachname);
				else
					myReceiver = getReceiver(Empfänger, false);

				if (myReceiver == null)
				{
					result.StatusText = "Error Empfänger";
					return result;
				}
				shipment.Receiver = myReceiver;

				ShipmentDetailsTypeType shipmentDetails = new ShipmentDetailsTypeType();
				DateTime tmpDate = DateTime.Today;
				// The shipment date is today plus two calendar days, formatted with SDF.
				tmpDate = tmpDate.AddDays(2.0);

				shipmentDetails.product = DHL_ProduktCode;
				shipmentDetails.shipmentDate = tmpDate.ToString(SDF);
				// Example: EKP "1234567890", product "V01PAK" and participation "01" give
				// "1234567890" + "01" + "01".
				shipmentDetails.accountNumber = DHL_EKP + getVerfahren(DHL_ProduktCode) + DHL_Teilnahme;
				// With a bank object whose isNachname is false, CashOnDelivery.active is left as
				// it is. Only a null bank object explicitly sets Item0.
				if (NachnahmeBank != null)
				{
					if (NachnahmeBank.isNachname)
					{
						shipmentDetails.Service.CashOnDelivery.active = GeschaeftskundenversandWSV3.ServiceconfigurationCashOnDeliveryActive.Item1;
						shipmentDetails.BankData = getShiperbank(NachnahmeBank);
					}
				}
				else
				{
					shipmentDetails.Service.CashOnDelivery.active = GeschaeftskundenversandWSV3.ServiceconfigurationCashOnDeliveryActive.Item0;
				}

				// The return account uses the return EKP, a procedure code chosen from the
				// product, and the return participation. Unlisted products fall back to "07".
				if (DHL_RETOURE_EKP != "")
				{
					if (!bIsUmtauschsendung)
					{
						switch (DHL_ProduktCode)
						{
							case "V01PAK":
							case "V01PRIO":
							case "V06PAK":
							case "V53WPAK":
							case "V54EPAK":
							case "V55PAK":
							case "V06TG":
							case "V06WZ":
								// Example: return EKP "1234567890" and participation "01" give
								// "1234567890" + "07" + "01".
								shipmentDetails.returnShipmentAccountNumber = DHL_RETOURE_EKP + "07" + DHL_RETOURE_Teilnahme;//"07" oder "91" alternativ
								break;

							case "V86PARCEL":
								shipmentDetails.returnShipmentAccountNumber = DHL_RETOURE_EKP + "83" + DHL_RETOURE_Teilnahme;//"83" oder "92" alternativ
								break;

							case "V87PARCEL":
								shipmentDetails.returnShipmentAccountNumber = DHL_RETOURE_EKP + "85" + DHL_RETOURE_Teilnahme;
								break;

							default:
								shipmentDetails.returnShipmentAccountNumber = DHL_RETOURE_EKP + "07" + DHL_RETOURE_Teilnahme;
								break;
						}
						shipmentDetails.returnShipmentReference = DHL_RETOURE_Referenznummer;
						// combinedPrinting is set only in this branch. Without a return EKP, or
						// for an exchange shipment, it stays null, and the separate return-label
						// download below never runs.
						request.combinedPrinting = (bCombinedDocs ? "1" : "0");
					}
				}

				// The return receiver is the explicit return address if one is given, otherwise
				// the sender built above.
				if (RücksendeAdresse != null)
				{
					ShipperType retourShipper = getShipper(RücksendeAdresse);
					shipment.ReturnReceiver = retourShipper;//<ReturnReceiver>
				}
				else
				{
					shipment.ReturnReceiver = myShipper; //<ReturnReceiver>
				}

				ShipmentItemType shipmentItem = new ShipmentItemType();
				// Weight is sent as whole kilograms, and the dimensions are sent as centimetre
				// strings.
				shipmentItem.weightInKG = weightInKg;
				shipmentItem.lengthInCM = lenInCM.ToString();
				shipmentItem.widthInCM = widthInCM.ToString();
				shipmentItem.heightInCM = heightInCM.ToString();
				shipmentDetails.ShipmentItem = shipmentItem;

				shipmentDetails.customerReference = kundenReferenzText;

				shipment.ShipmentDetails = shipmentDetails;

				ShipmentOrderType[] sOT_ar = new ShipmentOrderType[] { shipmentOrder };

				request.ShipmentOrder = sOT_ar;

				request.labelResponseType = labelResponseType;

				AuthentificationType myAuth = makeAuthentification(DHL_Benutzer, DHL_Kennwort);
				// This is the only network call. Everything before it only builds the request
				// object.
				CreateShipmentOrderResponse response = client.createShipmentOrder(myAuth, request);

				Statusinformation sT = response.Status;
				// The label status of the first creation state takes precedence over the overall
				// status when present, because it carries the per-shipment outcome.
				if ((response.CreationState != null) && (response.CreationState.Length != 0) &&
					(response.CreationState[0] != null) && (response.CreationState[0].LabelData.Status != null))
				{
					sT = response.CreationState[0].LabelData.Status;
				}
				// A non-numeric status code throws FormatException, which the outer catch reports
				// as a failure.
				result.StatusCode = Convert.ToInt32(sT.statusCode);
				if (sT.statusCode == "0")
				{
					result.isOK = true;
					// On success the text comes from the overall status, while StatusCode comes
					// from the label status chosen above.
					result.StatusText = response.Status.statusText;

					strUsedSendungsnummer = response.CreationState[0].shipmentNumber;
					if ((response.CreationState[0].returnShipmentNumber != null) && (response.CreationState[0].returnShipmentNumber.Trim().Length > 0))
						strReturnSendungsnummer = response.CreationState[0].returnShipmentNumber;

					string strPDF1Name = string.Empty;
					// The default file name is the shipment number plus ".pdf" inside PDFPath.
					if (PDFName.Trim().Length == 0)
						strPDF1Name = System.IO.Path.Combine(PDFPath, strUsedSendungsnummer + ".pdf");
					else
						strPDF1Name = System.IO.Path.Combine(PDFPath, PDFName);

					// In B64 mode a decode or write error is not caught locally. It reaches the
					// outer catch and marks the whole call failed, even though the shipment was
					// already created.
					if (labelResponseType == GeschaeftskundenversandWSV3.CreateShipmentOrderRequestLabelResponseType.B64)
					{
						// write Label Data if avail
						byte[] voucherPDF = System.Convert.FromBase64String(response.CreationState[0].LabelData.Item as string);
						File.WriteAllBytes(strPDF1Name, voucherPDF);
					}
					else
					{
						// A failed URL download is ignored and downloadHTTP's false result is
						// discarded, so isOK stays true even when the label file is missing.
						try
						{
							downloadHTTP(new Uri(response.CreationState[0].LabelData.Item as string),
										 strPDF1Name,
										 "", ""
							);
						}
						catch (Exception) { }
					}


					// A separate return label file exists only when combined printing was off
					// ("0") and the caller did not suppress the return download.
					if ((DHL_RETOURE_EKP != string.Empty) &&
						(!bIsUmtauschsendung) &&
						(request.combinedPrinting != null) &&
						(request.combinedPrinting.Length > 0) &&
						(request.combinedPrinting == "0") &&
						(!bPDFRetNoDownload))//combinedprinting = 0 -> sep. Label File
					{
						string strPDF1NameRet = string.Empty;
						if (PDFNameRet.Trim().Length == 0)
							strPDF1NameRet = System.IO.Path.Combine(PDFPath, "Ret" + strUsedSendungsnummer + ".pdf");
						else
							strPDF1NameRet = System.IO.Path.Combine(PDFPath, PDFNameRet);

						if (labelResponseType == GeschaeftskundenversandWSV3.CreateShipmentOrderRequestLabelResponseType.B64)
						{
							// write Label Data if avail
							byte[] voucherReturnPDF = System.Convert.FromBase64String(response.CreationState[0].LabelData.Item1 as string);
							File.WriteAllBytes(strPDF1NameRet, voucherReturnPDF);
						}
						else
						{
							try
							{
								downloadHTTP(new Uri(response.CreationState[0].LabelData.Item1 as string),
											strPDF1NameRet,
											"", "");
							}
							catch (Exception) { }
						}
					}

					//Export Document Download
					if (Zollerklärungen != null)
					{
						// The export document is named "Ex" plus the label file name, e.g. "Ex" +
						// number + ".pdf" in PDFPath. Its errors are swallowed in both modes.
						string strZollPDF = System.IO.Path.Combine(PDFPath, "Ex" + System.IO.Path.GetFileName(strPDF1Name));
						if (labelResponseType == GeschaeftskundenversandWSV3.CreateShipmentOrderRequestLabelResponseType.B64)
						{
							// write Label Data if avail
							try
							{
								byte[] exportPDF = System.Convert.FromBase64String(response.CreationState[0].LabelData.Item2 as string);
								File.WriteAllBytes(strZollPDF, exportPDF);
							}
							catch (Exception) { }
						}
						else
						{
							try
							{
								downloadHTTP(new Uri(response.CreationState[0].LabelData.Item2 as string),
											 strZollPDF,
											 "", "");
							}
							catch (Exception) { }
						}
					}

					// Value is set only after the downloads, so a B64 failure above returns no
					// shipment number.
					result.Value = strUsedSendungsnummer;
					if (!bIsUmtauschsendung)
					{
						result.Value2 = strReturnSendungsnummer;
					}
					else
					{
						//Retourensendung für Umtauschsendung erstellen
						try
						{
							//Für den Umtausch gibt es auch keinen vollständigen Sendungsnummernkreis
							//also eigene holen und im PDF-Verzeichnis ablegen.
							string strRefNbrDoppelt = string.Empty;
							// The exchange return reuses the return reference when it is
							// non-blank, and otherwise the customer reference text.
							if (DHL_RETOURE_Referenznummer != null)
								strRefNbrDoppelt = DHL_RETOURE_Referenznummer.Trim();
							if (strRefNbrDoppelt.Length == 0 && kundenReferenzText != null)
								strRefNbrDoppelt = kundenReferenzText;

							// With an empty PDFNameRet this is just PDFPath itself.
							string strPDFRetName = System.IO.Path.Combine(PDFPath, PDFNameRet); ;
							DHLRetoure dhlRet = new DHLRetoure();

							// Passing null instead of a path asks DHLRetoure to skip saving the
							// return PDF.
							resultStructure resultRet = dhlRet.DHLRetoureReturn(CIG_USER, CIG_PWD,
																				DHL_Benutzer,
																				DHL_Kennwort,
																				DHL_RETOURE_Teilnahme,
																				Empfänger,
																				weightInKg,
																				strRefNbrDoppelt,
																				bPDFRetNoDownload ? null : strPDFRetName);

							// Value2 takes the return helper's Value if it is non-blank, else its
							// Value2. If the helper fails, Value2 stays null.
							if (resultRet.isOK)
							{
								if ((resultRet.Value != null) && (resultRet.Value.Trim().Length > 0))
									result.Value2 = resultRet.Value.Trim();
								else if ((resultRet.Value2 != null) && (resultRet.Value2.Trim().Length > 0))
									result.Value2 = resultRet.Value2.Trim();
							}
						}
						catch (Exception)
						{
							// The rethrow reaches the outer catch, which turns the result into a
							// failure although Value already holds the outbound shipment number.
							throw;
						}
					}

					return result;
				}
				else
				{
					// On a non-zero status, Value is cleared and the service's text and message
					// are returned.
					result.StatusText = sT.statusText;
					result.StatusMessage = sT.statusMessage;
					result.Value = "";
					return result;
				}
			}
			catch (Exception ex)
			{
				// Any exception gives isOK false with only the message text. The other public
				// methods return ex.ToString() instead.
				result.isOK = false;
				result.StatusText = ex.Message;
				return result;
			}
			finally
			{
				// Like the other methods, only Opening or Opened channels are closed.
				if (client != null && (client.State == CommunicationState.Opening || client.State == CommunicationState.Opened))
					client.Close();

				// The protocol is restored last, after the channel has been closed.
				ServicePointManager.SecurityProtocol = protTypeOld;
			}
		}

		/// <summary>
		/// Cancels one shipment by number. isOK is true only for status code 0, and any other code
		/// adds the service's statusMessage.
		/// </summary>
		public static resultStructure StartShipmentDeleteRequest(string DHL_Benutzer, string DHL_Kennwort, string SendungsNummer)
		{
			GKV3XAPIServicePortTypeClient client = null;
			resultStructure result = new resultStructure();
			result.isOK = false;
			SecurityProtocolType protTypeOld = ServicePointManager.SecurityProtocol;
			try
			{
				// TLS 1.1 und 1.2 erlauben
				Misc.AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(false);

				Version myVersion;
				client = makeWEBClient(out myVersion);

				AuthentificationType myAuth = makeAuthentification(DHL_Benutzer, DHL_Kennwort);

				//Prepare request
				DeleteShipmentOrderRequest request = new DeleteShipmentOrderRequest();
				request.Version = getVersion();//<Version>

				string[] numbers = new string[1];
				numbers[0] = SendungsNummer;
				request.shipmentNumber = numbers; //<shipmentNumber>

				//send request
				DeleteShipmentOrderResponse response = client.deleteShipmentOrder(myAuth, request);

				result.StatusText = response.Status.statusText;
				result.StatusCode = Convert.ToInt32(response.Status.statusCode);
				// The status string is parsed twice. A non-numeric code throws before this
				// comparison and is reported by the catch.
				if (Convert.ToInt32(response.Status.statusCode) == 0)
				{
					result.isOK = true;
					result.StatusCode = 0;
				}
				else
				{
					result.StatusMessage = response.Status.statusMessage;
				}
				return result;
			}
			catch (Exception ex)
			{
				result.isOK = false;
				result.StatusText = ex.ToString();
				return result;
			}
			finally
			{
				if (client != null)
				{
					switch (client.State)
					{
						case CommunicationState.Opening:
						case CommunicationState.Opened:
							client.Close();
							break;
					}
				}
				ServicePointManager.SecurityProtocol = protTypeOld;
			}
		}

		/// <summary>
		/// Fetches the label of an existing shipment and saves it as PDFPath plus PdfName, or plus
		/// the shipment number and ".pdf". In URL mode, isOK reflects whether the download
		/// succeeded.
		/// </summary>
		public static resultStructure StartShipmentLabelRequest(string DHL_Benutzer, string DHL_Kennwort, string SendungsNummer, string PDFPath, string PdfName = "",
												  GetLabelRequestLabelResponseType labelResponseType = GeschaeftskundenversandWSV3.GetLabelRequestLabelResponseType.URL)
		{
			//labelResponseType: URL (standard) or B64

			GKV3XAPIServicePortTypeClient client = null;
			resultStructure result = new resultStructure();
			result.isOK = false;

			SecurityProtocolType protTypeOld = ServicePointManager.SecurityProtocol;
			try
			{
				// TLS 1.1 und 1.2 erlauben
				Misc.AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(false);

				Version myVersion;

				client = makeWEBClient(out myVersion);

				AuthentificationType myAuth = makeAuthentification(DHL_Benutzer, DHL_Kennwort);

				//Prepare request
				GetLabelRequest request = new GetLabelRequest();
				request.Version = getVersion();//<Version>

				string[] numbers = new string[1];
				numbers[0] = SendungsNummer;
				request.shipmentNumber = numbers; //<shipmentNumber>

				request.labelResponseType = labelResponseType;

				//send request
				GetLabelResponse response = client.getLabel(myAuth, request);

				result.StatusCode = Convert.ToInt32(response.Status.statusCode);
				result.StatusText = response.Status.statusText;

				//2010-08-05 Internal CR #7919
				//check for statuscode = ok
				if (response.Status.statusCode == "0")
				{
					//get and saveoutput file
					if (!PDFPath.EndsWith(Path.DirectorySeparatorChar.ToString()))
						PDFPath = PDFPath + Path.DirectorySeparatorChar;
					// PDFPath now ends with a separator, so plain concatenation forms a valid
					// path, e.g. "labels" + separator + number + ".pdf".
					string outfilepath = PDFPath;

					if (PdfName == "")
					{
						outfilepath = outfilepath + SendungsNummer + ".pdf";
					}
					else
					{
						outfilepath = outfilepath + PdfName;
					}

					// B64 mode keeps this true, because a write failure throws instead and lands
					// in the catch.
					bool bLabelSaved = true;
					if (labelResponseType == GeschaeftskundenversandWSV3.GetLabelRequestLabelResponseType.URL)
					{
						bLabelSaved = downloadHTTP(new Uri(response.LabelData[0].Item as string),
										outfilepath,
										"", "");
					}
					else
					{
						// write Label Data if avail
						byte[] voucherPDF = System.Convert.FromBase64String(response.LabelData[0].Item as string);
						// LabelData[0] is used because exactly one shipment number was requested.
						File.WriteAllBytes(outfilepath, voucherPDF);
					}
					result.isOK = bLabelSaved;
				}
				else
				{
					result.StatusMessage = response.Status.statusMessage;
				}

				return result;
			}
			catch (Exception ex)
			{
				result.isOK = false;
				result.StatusText = ex.ToString();
				return result;
			}
			finally
			{
				if (client != null)
				{
					switch (client.State)
					{
						case CommunicationState.Opening:
						case CommunicationState.Opened:
							client.Close();
							break;
					}
				}
				ServicePointManager.SecurityProtocol = protTypeOld;
			}
		}

		/// <summary>
		/// Sendung manifestieren
		/// </summary>
		/// <param name="DHL_Benutzer">DHL-Benutzername</param>
		/// <param name="DHL_Kennwort">DHL-Kennwort</param>
		/// <param name="Sendungsnummer">Sendungsnummer der zu manifestierenden Sendung</param>
		/// <returns></returns>
		public static resultStructure StartShipmentDoManifestRequest(string DHL_Benutzer, string DHL_Kennwort, string Sendungsnummer)
		{
			// Manifests a single shipment. It follows the same client, authentication and cleanup
			// pattern as StartShipmentDeleteRequest.
			GKV3XAPIServicePortTypeClient client = null;
			resultStructure result = new resultStructure();
			SecurityProtocolType protTypeOld = ServicePointManager.SecurityProtocol;
			try
			{
				// TLS 1.1 und 1.2 erlauben
				Misc.AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(false);

				Version myVersion;
				client = makeWEBClient(out myVersion);

				AuthentificationType myAuth = makeAuthentification(DHL_Benutzer, DHL_Kennwort);

				DoManifestRequest request = new DoManifestRequest();
				request.Version = getVersion();//<Version>

				string[] numbers = new string[1];
				numbers[0] = Sendungsnummer;
				request.shipmentNumber = numbers; //<shipmentNumber>

				//Request absenden
				DoManifestResponse response = client.doManifest(myAuth, request);

				result.StatusCode = Convert.ToInt32(response.Status.statusCode);
				result.StatusText = response.Status.statusText;
				// Status code 0 means the shipment was manifested; other codes add the service's
				// message.
				if (Convert.ToInt32(response.Status.statusCode) == 0)
				{
					result.isOK = true;
				}
				else
				{
					result.StatusMessage = response.Status.statusMessage;
				}

				return result;
			}
			catch (Exception ex)
			{
				result.isOK = false;
				result.StatusText = ex.ToString();
				return result;
			}
			finally
			{
				if (client != null)
				{
					switch (client.State)
					{
						case CommunicationState.Opening:
						case CommunicationState.Opened:
							client.Close();
							break;
					}
				}
				ServicePointManager.SecurityProtocol = protTypeOld;
			}
		}

		//im Moment nur URL-Modus supported
		public static resultStructure StartShipmentGetExportDocRequest(string DHL_Benutzer, string DHL_Kennwort, string Sendungsnummer, string fileName)
		{
			// Requests the export document in URL mode only and downloads it to fileName.
			GKV3XAPIServicePortTypeClient client = null;
			resultStructure result = new resultStructure();
			SecurityProtocolType protTypeOld = ServicePointManager.SecurityProtocol;
			try
			{
				// TLS 1.1 und 1.2 erlauben
				Misc.AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(false);

				Version myVersion;
				client = makeWEBClient(out myVersion);

				AuthentificationType myAuth = makeAuthentification(DHL_Benutzer, DHL_Kennwort);

				GetExportDocRequest request = new GetExportDocRequest();
				// Only URL mode is requested, so ExportDocData[0].Item is always treated as a
				// download address.
				request.exportDocResponseType = GeschaeftskundenversandWSV3.GetExportDocRequestExportDocResponseType.URL;

				string[] numbers = new string[1];
				numbers[0] = Sendungsnummer;
				request.shipmentNumber = numbers;//<shipmentNumber>

				//send request
				GetExportDocResponse response = client.getExportDoc(myAuth, request);

				// Unlike the label method, success is tested on the parsed integer, so "0" and
				// "00" both count as success.
				result.StatusCode = Convert.ToInt32(response.Status.statusCode);
				result.StatusText = response.Status.statusText;

				//2010-08-05 Internal CR #7919
				//check for statuscode = ok
				if (result.StatusCode == 0)
				{
					// isOK tells whether the export document was saved.
					result.isOK = downloadHTTP(new Uri(response.ExportDocData[0].Item as string),
								 fileName,
								 "", "");
				}
				else
				{
					result.StatusMessage = response.Status.statusMessage;
				}

				return result;
			}
			catch (Exception ex)
			{
				result.isOK = false;
				result.StatusText = ex.ToString();
				return result;
			}
			finally
			{
				if (client != null)
				{
					switch (client.State)
					{
						case CommunicationState.Opening:
						case CommunicationState.Opened:
							client.Close();
							break;
					}
				}
				ServicePointManager.SecurityProtocol = protTypeOld;
			}
		}

		/// <summary>
		/// simple file download using HttpWebRequest
		/// </summary>
		/// <param name="requestUri">The Uri object from which to retrieve data.</param>
		/// <param name="strZiel">destination file</param>
		/// <param name="strUser">username for (optional) file download authentication</param>
		/// <param name="strPassword">password for (optional) file download authentication</param>
		/// <returns>true if success, false if failure</returns>
		static bool downloadHTTP(Uri requestUri, string strZiel, string strUser = "", string strPassword = "")
		{
			// Both handles are declared outside try so that finally can release them on any exit
			// path.
			FileStream writeStream = null;
			HttpWebResponse response = null;
			// This saves the setting the caller's helper call established, so after the download
			// the caller's TLS choice is back in effect.
			SecurityProtocolType protTypeOld = ServicePointManager.SecurityProtocol;
			try
			{
				// TLS 1.1 und 1.2 erlauben
				Misc.AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);

				HttpWebRequest request = (HttpWebRequest)WebRequest.Create(requestUri);
				request.Method = "GET";

				// Credentials are attached only for a non-empty user name. Every caller in this
				// class passes "".
				if (strUser != string.Empty)
					request.Credentials = new NetworkCredential(strUser, strPassword);

				response = (HttpWebResponse)request.GetResponse();
				Stream readStream = response.GetResponseStream();

				// Copies in 1024-byte chunks until Read returns 0 at the end of the response
				// stream.
				int iBufferLen = 1024; //bytes
				byte[] bytes = new byte[iBufferLen];
				int len = 0;

				// File.Create overwrites an existing file of the same name.
				writeStream = File.Create(strZiel);
				while ((len = readStream.Read(bytes, 0, iBufferLen)) != 0)
				{
					writeStream.Write(bytes, 0, len);
				}

				writeStream.Close();
				writeStream.Dispose();

				return true;
			}
			catch (Exception)
			{
				// Any failure, whether network, HTTP error status or file I/O, yields false. A
				// partly written file can remain at strZiel.
				return false;
			}
			finally
			{
				// The stream is closed again here for the exception path; repeated Close/Dispose
				// on a FileStream has no further effect.
				ServicePointManager.SecurityProtocol = protTypeOld;
				if (writeStream != null)
				{
					writeStream.Close();
					writeStream.Dispose();
				}
				// hands the connection back to later requests to the host
				if (response != null)
					response.Close();
			}
		}
	}
}
