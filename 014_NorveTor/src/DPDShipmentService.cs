/*
 * Sends one parcel order to DPD and reports the outcome in a resultStructure, through either of
 * two services. The first overload uses the ShipmentService 4.4 client (storeOrders). It builds
 * PDF print options and general shipment data, and it converts both Adresse objects through
 * getAddressWithType. The cloud overloads use setOrder. They fill in credentials, the recipient,
 * parcel data and optional cash on delivery, then decode the returned base64 label and write it to
 * a PDF file. The cloud overload without a ShipDate forwards to the full one with the current
 * time.
 */
using System;
using System.Net;
using NorveTor.DPDShipmentServiceV4_4;
using NorveTor.Misc;
using System.IO;
using NorveTor.DPDCloudService;

namespace NorveTor
{
    /// <summary>
    /// Klasse mit allen Funktionen für den Kontakt mit DPD.
    /// Login-Daten müssen bei jedem Funktionsaufruf übergeben werden.
    /// </summary>
    public class DPDShipmentService
    {
        /// <summary>
        /// Übergibt einen Auftrag an den DPD ShipmentService 4.4
        /// </summary>
        /// <param name="auth"></param>
        /// <param name="strDepot"></param>
        /// <param name="produkt"></param>
        /// <param name="PaperFormat"></param>
        /// <param name="StartPosition"></param>
        /// <param name="strRef1"></param>
        /// <param name="strRef2"></param>
        /// <param name="lGewichtInGramm"></param>
        /// <param name="VersenderAdresse"></param>
        /// <param name="EmpfaengerAdresse"></param>
        /// <returns></returns>
        public static resultStructure StartShipmentOrderRequest(
            //DPD4.0
            authentication auth,
            string strDepot,
            generalShipmentDataProduct produkt,
            printOptionPaperFormat PaperFormat,
            startPosition StartPosition,
            string strRef1,
            string strRef2,
            int lGewichtInGramm,
            //Cloud2.0
            Adresse VersenderAdresse, Adresse EmpfaengerAdresse)
        {

            #region Variabeln


            // theResult reports whether DPD accepted the order: the parcel number in Value, or the
            // first fault code in Value and all fault messages in StatusMessage.
            resultStructure theResult = new resultStructure();
            //DPD.4.0
            storeOrders DPD_StoreOrders = new storeOrders();

            // One storeOrders request carries exactly one shipmentServiceData, which wraps the
            // general shipment data built below.
            shipmentServiceData DPD_ShipmentServiceData = new shipmentServiceData();
            generalShipmentData DPD_GeneralShipmentData = new generalShipmentData();
            #endregion

            // Print options ask for a PDF label with splitByParcel set, in the caller's paper
            // format and start position.
            DPD_StoreOrders.printOptions = new printOptions();
            DPD_StoreOrders.printOptions.splitByParcel = true;
            DPD_StoreOrders.printOptions.printOption = new printOption[1];
            DPD_StoreOrders.printOptions.printOption[0] = new printOption();
            DPD_StoreOrders.printOptions.printOption[0].outputFormat = OutputFormatType.PDF;
            DPD_StoreOrders.printOptions.printOption[0].paperFormat = PaperFormat;
            // The enum fields are value types, so the XmlSerializer-generated proxy sends them
            // only when the matching Specified flag is true; without these flags the paper format
            // and start position would be left out of the request.
            DPD_StoreOrders.printOptions.printOption[0].paperFormatSpecified = true;

            DPD_StoreOrders.printOptions.printOption[0].startPosition = StartPosition;
            DPD_StoreOrders.printOptions.printOption[0].startPositionSpecified = true;
            DPD_GeneralShipmentData = new generalShipmentData();
            // A null reference is sent as an empty string rather than being omitted.
            DPD_GeneralShipmentData.mpsCustomerReferenceNumber1 = strRef1 == null ? string.Empty : strRef1;
            DPD_GeneralShipmentData.mpsCustomerReferenceNumber2 = strRef2 == null ? string.Empty : strRef2;

            DPD_GeneralShipmentData.identificationNumber = "identificationNumber";
            DPD_GeneralShipmentData.sendingDepot = strDepot;
            DPD_GeneralShipmentData.product = produkt;
            // A weight of zero or less leaves mpsWeightSpecified false, so no weight is sent at
            // all.
            if (lGewichtInGramm > 0)
            {
                // Converts grams to units of 10 g and rounds any remainder up: 1234 g gives 123
                // plus 1, so 124; 1230 g gives exactly 123.
                DPD_GeneralShipmentData.mpsWeight = lGewichtInGramm/10;
                if (lGewichtInGramm %10>0){
                    DPD_GeneralShipmentData.mpsWeight+= 1;
                }


                DPD_GeneralShipmentData.mpsWeightSpecified = true;
            }

            // Sender and recipient go through the same mapping, so the name and address-line rules
            // in getAddressWithType apply to both.
            DPD_GeneralShipmentData.sender = getAddressWithType(VersenderAdresse);

            DPD_GeneralShipmentData.recipient = getAddressWithType(EmpfaengerAdresse);

            DPD_ShipmentServiceData.generalShipmentData = DPD_GeneralShipmentData;
            DPD_StoreOrders.order = new shipmentServiceData[1];
            DPD_StoreOrders.order[0] = DPD_ShipmentServiceData;

            // An exception from creating the client or from storeOrders leaves isOK false and its
            // message in StatusText.
            try
            {
                // The client is built with its default constructor, so its endpoint and binding
                // come from the application configuration.
                ShipmentService_4_4Client DPD_SSClient = new ShipmentService_4_4Client();
                //Dies ist der Aufruf zu DPD aktuell 20.06.2014
                storeOrdersResponseType DPD_Response = DPD_SSClient.storeOrders(auth,
                    DPD_StoreOrders);
                // Only the first shipment response is read, which matches the single order placed
                // in the request.
                shipmentResponse DPD_ShipmentResponse = DPD_Response.shipmentResponses[0];
                // A null faults array counts as acceptance; only then is the parcel label number
                // of the first parcel returned.
                if (DPD_ShipmentResponse.faults == null)
                {
                    theResult.Value = DPD_ShipmentResponse.parcelInformation[0].parcelLabelNumber;
                    theResult.isOK = true;
                }
                else
                {
                    // On rejection the caller gets the first fault's code in Value, and isOK stays
                    // at its default.
                    theResult.Value = DPD_ShipmentResponse.faults[0].faultCode;
                    theResult.StatusText = "Paket nicht akzeptiert";
                    // Every fault message is kept, in the order DPD returned them.
                    theResult.StatusMessage = Array.ConvertAll(DPD_ShipmentResponse.faults, f => f.message);
                }
            }
            catch (Exception Ex)
            {
                // This catch also covers a response that lacks the expected arrays, such as
                // missing parcel information.
                theResult.StatusText = Ex.Message;

            }


            return theResult;
        }


        /// <summary>
        /// Übergabe der Adresse in DPD Struktur
        /// </summary>
        /// <param name="Absender"></param>
        /// <returns></returns>
        public static addressWithType getAddressWithType(Adresse Absender)
        {
            // Builds the DPD address from an Adresse. The company goes in name1 and the person's
            // name in name2. When there is no company, the person's name takes name1 and name2 is
            // left free for the address supplement.
            addressWithType theAddr = new addressWithType();



            // Builds "Vorname Name", trimmed. A first name that is null or blank adds nothing, so
            // the result can be just the last name, or empty when both are missing.
            string anredeundNameundVorName = string.Empty;
            if (Absender.Vorname != null && Absender.Vorname.Trim().Length > 0)
            {
                anredeundNameundVorName = Absender.Vorname.Trim() + " ";
            }
            if (Absender.Name != null)
            {
                anredeundNameundVorName += Absender.Name.Trim();
            }


            // Firma is trimmed without a null check, so the caller must supply a non-null company,
            // even an empty one.
            theAddr.name1 = Absender.Firma.Trim();
            // Example: Firma is blank and Vorname and Name are set. Then name1 becomes "Vorname
            // Name", name2 stays null, and the supplement below can take it.
            if (theAddr.name1 == null || theAddr.name1.Trim().Length == 0)
            {
                theAddr.name1 = anredeundNameundVorName;
            }
            else
            {
                theAddr.name2 = anredeundNameundVorName;
            }

            // The address supplement never overwrites name2. It is used only when name2 is still
            // empty, for example when there is no company, or when there is a company but no
            // person's name.
            if (Absender.Adresszusatz != null && Absender.Adresszusatz.Trim().Length > 0)
            {
                if (theAddr.name2 == null || theAddr.name2.Trim().Length == 0)
                {
                    theAddr.name2 = Absender.Adresszusatz;
                }
            }

            theAddr.street = Absender.Strasse;
            theAddr.houseNo = Absender.Hausnummer;

            // No state or region is sent. Country, zip code and city are passed through untrimmed.
            theAddr.state = null;
            theAddr.country = Absender.LKZ;
            theAddr.zipCode = Absender.PLZ;
            theAddr.city = Absender.Ort;
            theAddr.email = Absender.EmailAdresse;
            theAddr.phone = Absender.Telefonnummer;
            // The one Telefonnummer fills both the phone field and the mobile field.
            theAddr.mobile = Absender.Telefonnummer;


            return theAddr;
        }

        #region StartShipmentOrderRequest
        //für Abwaertskompatibilität
        public static resultStructure StartShipmentOrderRequest(DPDCloudService.ShipServiceType ProduktCode,
             DPDZugangsdaten LoginData,
             Adresse Empfänger,
             string kundenReferenzText = "",
             string Rechnungsnummer = "",
             int ParcelShopID = 0,
             string PDFLabelPath = "",
             string PDFLabelName = "",
             DPDCloudService.LabelStartPositionType LabelStartPosition = DPDCloudService.LabelStartPositionType.UpperLeft,
             DPDCloudService.LabelSizeType LabelSize = DPDCloudService.LabelSizeType.PDF_A4,
             string PaketInhalt = "",
             double weightInKg = 1,
             decimal NachnahmeBetrag = 0,
             BankverbindungNachnahme NachnahmeBank = null,
             DPDCloudService.OrderActionType ActionType = DPDCloudService.OrderActionType.startOrder)
        {
            // Uses DateTime.Now as the ship date, so callers of this overload always ship with the
            // current date and time.
            return StartShipmentOrderRequest(
                ProduktCode,
                LoginData,
                Empfänger,
                DateTime.Now,
                kundenReferenzText,
                Rechnungsnummer,
                ParcelShopID,
                PDFLabelPath,
                PDFLabelName,
                LabelStartPosition,
                LabelSize,
                PaketInhalt,
                weightInKg,
                NachnahmeBetrag,
                NachnahmeBank,
                ActionType);
        }


        /// <summary>
        /// Ruft eine Sendungsnummer und die zugehörige Labeldatei ab
        /// </summary>
        public static resultStructure StartShipmentOrderRequest(DPDCloudService.ShipServiceType ProduktCode,
             DPDZugangsdaten LoginData,
             Adresse Empfänger,
             DateTime ShipDate,
             string kundenReferenzText = "",
             string Rechnungsnummer = "",
             int ParcelShopID = 0,
             string PDFPath = "",
             string PDFName = "",
             DPDCloudService.LabelStartPositionType LabelStartPosition = DPDCloudService.LabelStartPositionType.UpperLeft,
             DPDCloudService.LabelSizeType LabelSize = DPDCloudService.LabelSizeType.PDF_A4,
             string PaketInhalt = "",
             double weightInKg = 1,
             decimal NachnahmeBetrag = 0,
             BankverbindungNachnahme NachnahmeBank = null,
            DPDCloudService.OrderActionType ActionType = DPDCloudService.OrderActionType.startOrder)
        {

            #region Variabeln

            // These are declared outside the try so that the catch block can fill theResult and
            // return it.
            resultStructure theResult = null;
            DPDCloudService.setOrderRequestType theRequest = null;
            DPDCloudService.OrderDataType OrderData = null;
            DPDCloudService.OrderDataType[] Orders = null;

            #endregion

            // The process-wide ServicePointManager setting is saved here and restored in finally.
            // Whatever the helper below sets therefore lasts only for this call, including when it
            // throws.
            SecurityProtocolType MyProtocolType = ServicePointManager.SecurityProtocol;
            try
            {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(false);

                theResult = new resultStructure();
                theRequest = new DPDCloudService.setOrderRequestType();
                OrderData = new DPDCloudService.OrderDataType();
                Orders = new DPDCloudService.OrderDataType[1];

                // Request version and language are fixed values, not caller input.
                theRequest.Version = 100;
                theRequest.Language = "de_DE";
                theRequest.PartnerCredentials = new DPDCloudService.PartnerCredentialType();
                theRequest.PartnerCredentials.Name = LoginData.DPD_PartnerName;
                theRequest.PartnerCredentials.Token = LoginData.DPD_PartnerToken;
                theRequest.UserCredentials = new DPDCloudService.UserCredentialType();
                theRequest.UserCredentials.cloudUserID = LoginData.BenutzerNummer;
                theRequest.UserCredentials.Token = LoginData.BenutzerToken;
                theRequest.OrderAction = ActionType;
                theRequest.OrderSettings = new DPDCloudService.OrderSettingsType();

                theRequest.OrderSettings.LabelSize = LabelSize;
                theRequest.OrderSettings.LabelStartPosition = LabelStartPosition;
                theRequest.OrderSettings.ShipDate = ShipDate;

                // A parcel shop is set only for a positive ID; with 0 the order is not tied to a
                // shop.
                if (ParcelShopID > 0)
                {
                    OrderData.ParcelShopID = ParcelShopID;
                }

                //Empfänger
                OrderData.ShipAddress = new DPDCloudService.AddressType();
                OrderData.ShipAddress.Company = Empfänger.Firma;
                OrderData.ShipAddress.Gender = Empfänger.Geschlecht;
                OrderData.ShipAddress.Salutation = Empfänger.Anrede;
                OrderData.ShipAddress.FirstName = Empfänger.Vorname;
                OrderData.ShipAddress.LastName = Empfänger.Name;
                // Name joins first and last name with a space. A null first name gives " " plus
                // the last name, because string concatenation treats null as empty.
                OrderData.ShipAddress.Name = Empfänger.Vorname + " " + Empfänger.Name;
                OrderData.ShipAddress.Street = Empfänger.Strasse;
                OrderData.ShipAddress.HouseNo = Empfänger.Hausnummer;
                OrderData.ShipAddress.ZipCode = Empfänger.PLZ;
                OrderData.ShipAddress.City = Empfänger.Ort;
                OrderData.ShipAddress.Country = Empfänger.LKZ;
                OrderData.ShipAddress.State = Empfänger.Bundesland;
                OrderData.ShipAddress.Phone = Empfänger.Telefonnummer;
                OrderData.ShipAddress.Mail = Empfänger.EmailAdresse;

                //Paket Inhalt
                OrderData.ParcelData = new DPDCloudService.ParcelDataType();
                OrderData.ParcelData.YourInternalID = Rechnungsnummer;
                OrderData.ParcelData.Content = PaketInhalt;
                // Weight is sent in kilograms, converted from double to decimal, with a default of
                // 1.
                OrderData.ParcelData.Weight = (decimal)weightInKg;
                //Durch dpd fest vorgesehene Splittungen
                string kundenRef1 = "";
                string kundenRef2 = "";

                // Texts longer than 35 characters are split at spaces. A word goes into
                // Reference1 only while Reference1 stays within 35 characters; the remaining words
                // go to Reference2.
                if (kundenReferenzText.Length > 35)
                {
                    //Referenzen jeweils an Leerzeichen umbrechen
                    foreach (string referenz in kundenReferenzText.Split(' '))
                    {
                        // Example: ten words "abc" give a 39-character text. Before the k-th word,
                        // Reference1 holds 4(k-1) characters, and 4(k-1)+3 < 35 holds up to k = 8.
                        // Reference1 therefore gets eight words (32 characters) and Reference2
                        // gets the last two. Once Reference2 is non-empty, every later word goes
                        // there. Both references keep a trailing space.
                        if (kundenRef2 == "" && kundenRef1.Length + referenz.Length < 35)
                        {
                            kundenRef1 += referenz + " ";
                        }
                        else
                        {
                            kundenRef2 += referenz + " ";
                        }
                    }
                }
                else
                {
                    kundenRef1 = kundenReferenzText;
                }

                OrderData.ParcelData.Reference1 = kundenRef1;
                OrderData.ParcelData.Reference2 = kundenRef2;
                OrderData.ParcelData.ShipService = ProduktCode;

                //Nachnahmebetrag einfügen
                if (
                    ProduktCode == DPDCloudService.ShipServiceType.Classic_COD      ||
                    ProduktCode == DPDCloudService.ShipServiceType.Classic_COD_Predict ||
                    ProduktCode == DPDCloudService.ShipServiceType.Express_10_COD     ||
                    ProduktCode == DPDCloudService.ShipServiceType.Express_12_COD     ||
                    ProduktCode == DPDCloudService.ShipServiceType.Express_12_COD_Saturday     ||
                    ProduktCode == DPDCloudService.ShipServiceType.Express_18_COD     ||
                    ProduktCode == DPDCloudService.ShipServiceType.Express_830_COD
                    )
                {
                    // Cash on delivery is attached only for the seven listed COD service types.
                    // For any other type NachnahmeBetrag is ignored. The invoice number serves as
                    // the payment purpose.
                    DPDCloudService.CODType cashOnDel = new DPDCloudService.CODType();
                    cashOnDel.Payment = DPDCloudService.PaymentType.Cash;
                    cashOnDel.Amount = NachnahmeBetrag;
                    cashOnDel.Purpose = Rechnungsnummer;
                    OrderData.ParcelData.COD = cashOnDel;
                }

                Orders[0] = OrderData;
                theRequest.OrderDataList = Orders;

                // The client is built by endpoint configuration name, so a matching endpoint entry
                // must exist in the application configuration.
                DPDCloudService.DPDCloudService_v1SoapClient SSClient = new
                    DPDCloudService.DPDCloudService_v1SoapClient("DPDCloudService_v1Soap");

                DPDCloudService.setOrderResponseType SSResponse = new DPDCloudService.setOrderResponseType();


                //Aufruf
                SSResponse = SSClient.setOrder(theRequest);

                // Ack decides success. When it is false, the error list is read instead of the
                // label.
                if (SSResponse.Ack)
                {
                    //Gültiger Rückgabecode erhalten

                    DPDCloudService.LabelResponseType theLabelResponse = new DPDCloudService.LabelResponseType();
                    // A label is written and a parcel number returned only for startOrder. For any
                    // other action the result is OK with Value left unset.
                    if (ActionType == DPDCloudService.OrderActionType.startOrder)
                    {
                        // For Classic_Return no file is written, but the parcel number is still
                        // returned.
                        if (ProduktCode != DPDCloudService.ShipServiceType.Classic_Return)
                        {
                            // The label arrives base64-encoded. A malformed string throws
                            // FormatException, which the catch below turns into StatusText.
                            byte[] labelPDF = Convert.FromBase64String(SSResponse.LabelResponse.LabelPDF);

                            // A trailing directory separator is added to a given PDFPath. An empty
                            // PDFPath puts the label in the current folder, as with DHL and Post.at.
                            if (PDFPath != "" && !PDFPath.EndsWith(Path.DirectorySeparatorChar.ToString())) { PDFPath = PDFPath + Path.DirectorySeparatorChar; }
                            string PdfFull = PDFPath;
                            // Without a file name, the label is named after the first parcel
                            // number. For example, PDFPath "labels" gives "labels" plus the
                            // separator plus the parcel number plus ".pdf".
                            if (PDFName == "")
                            {
                                PdfFull = PdfFull + SSResponse.LabelResponse.LabelDataList[0].ParcelNo + ".pdf";
                            }
                            else
                            {

                                PdfFull = PdfFull + PDFName;
                            }
                            // The check ignores case, so "Label.PDF" is kept as is and "label"
                            // becomes "label.pdf".
                            if (!PdfFull.ToLower().EndsWith(".pdf")) { PdfFull = PdfFull + ".pdf"; }

                            // WriteAllBytes creates or overwrites the file. A missing folder or a
                            // write error lands in the catch.
                            File.WriteAllBytes(PdfFull, labelPDF);
                        }

                        // Only the first parcel's number is returned, matching the single order
                        // sent.
                        theResult.Value = SSResponse.LabelResponse.LabelDataList[0].ParcelNo;
                    }

                    theResult.isOK = true;
                }
                else
                {

                    theResult.isOK = false;
                    theResult.Value = "";
                    theResult.StatusText = "Paket nicht akzeptiert";

                    // All long error messages are kept in order. Only the first error supplies
                    // Value (its ErrorCode) and StatusCode (its ErrorID).
                    string[] ErrorMessage = new string[SSResponse.ErrorDataList.Length];
                    for (int i = 0; i < SSResponse.ErrorDataList.Length; i++)
                    {
                        ErrorMessage[i] = SSResponse.ErrorDataList[i].ErrorMsgLong;
                        if (i == 0)
                        {
                            theResult.Value = SSResponse.ErrorDataList[i].ErrorCode;
                            theResult.StatusCode = SSResponse.ErrorDataList[i].ErrorID;

                        }
                    }
                    theResult.StatusMessage = ErrorMessage;
                }



                return theResult;
            }
            catch (Exception Ex)
            {
                // Exceptions from building the request, from the call itself and from writing the
                // file all end here with isOK false.
                theResult.isOK = false;
                theResult.StatusText = Ex.Message;

                return theResult;
            }
            finally
            {
                // Runs on every path, including the early returns in try and catch.
                ServicePointManager.SecurityProtocol = MyProtocolType; //alte service protocol wieder ein
            }
        }
        #endregion
    }
}
