/*
 * Places DPD cloud shipping orders with label download, and searches for DPD parcel shops near an
 * address, both through the DPD cloud SOAP client. The order overloads build the same setOrder
 * request as the cloud overloads of DPDShipmentService: credentials, recipient, parcel data with
 * split references and optional cash on delivery. They then write the decoded PDF label and return
 * the parcel number in a resultStructure. The parcel shop search fills a list passed back through
 * an out parameter. Unlike the order request, it does not touch the process-wide security
 * protocol.
 */
using System;
using System.Net;
using NorveTor.DPDCloudService;
using NorveTor.Misc;
using System.IO;

namespace NorveTor
{
    /// <summary>
    /// Klasse mit allen Funktionen für den Kontakt mit DPD.
    /// Login-Daten müssen bei jedem Funktionsaufruf übergeben werden.
    /// </summary>
    public class DPDShipping
    {
        /// <summary>
        /// Ruft eine Sendungsnummer und die zugehörige Labeldatei ab
        /// </summary>
        /// <param name="ProduktCode"></param>
        /// <param name="LoginData"></param>
        /// <param name="Empfänger"></param>
        /// <param name="kundenReferenzText"></param>
        /// <param name="Rechnungsnummer"></param>
        /// <param name="ParcelShopID"></param>
        /// <param name="PDFLabelPath"></param>
        /// <param name="PDFLabelName"></param>
        /// <param name="LabelStartPosition"></param>
        /// <param name="LabelSize"></param>
        /// <param name="PaketInhalt"></param>
        /// <param name="weightInKg"></param>
        /// <returns></returns>
        #region StartShipmentOrderRequest
        //für Abwaertskompatibilität
        public static resultStructure StartShipmentOrderRequest(ShipServiceType ProduktCode,
             DPDZugangsdaten LoginData,
             Adresse Empfänger,
             string kundenReferenzText = "",
             string Rechnungsnummer = "",
             int ParcelShopID = 0,
             string PDFLabelPath = "",
             string PDFLabelName = "",
             LabelStartPositionType LabelStartPosition = LabelStartPositionType.UpperLeft,
             LabelSizeType LabelSize = LabelSizeType.PDF_A4,
             string PaketInhalt = "",
             double weightInKg = 1,
             decimal NachnahmeBetrag = 0,
             BankverbindungNachnahme NachnahmeBank = null,
             OrderActionType ActionType = OrderActionType.startOrder)
        {
            // Forwards with DateTime.Now as the ship date; every other argument is passed through
            // unchanged.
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
        /// Sends one order and, for startOrder, writes its label and returns the parcel number.
        /// Rejections return isOK false with the first error's code in Value and its ID in
        /// StatusCode. Exceptions return isOK false with the message in StatusText.
        /// </summary>
        public static resultStructure StartShipmentOrderRequest(ShipServiceType ProduktCode,
             DPDZugangsdaten LoginData,
             Adresse Empfänger,
             DateTime ShipDate,
             string kundenReferenzText = "",
             string Rechnungsnummer = "",
             int ParcelShopID = 0,
             string PDFPath = "",
             string PDFName = "",
             LabelStartPositionType LabelStartPosition = LabelStartPositionType.UpperLeft,
             LabelSizeType LabelSize = LabelSizeType.PDF_A4,
             string PaketInhalt = "",
             double weightInKg = 1,
             decimal NachnahmeBetrag = 0,
             BankverbindungNachnahme NachnahmeBank = null,
            OrderActionType ActionType = OrderActionType.startOrder)
        {

            #region Variabeln

            resultStructure theResult = null;
            DPDCloudService.setOrderRequestType theRequest = null;
            DPDCloudService.OrderDataType OrderData = null;
            DPDCloudService.OrderDataType[] Orders = null;

            #endregion

            // Saves the global security protocol so that finally can restore it, whatever the
            // helper call below changes.
            SecurityProtocolType MyProtocolType = ServicePointManager.SecurityProtocol;
            try
            {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(false);

                theResult = new resultStructure();
                theRequest = new setOrderRequestType();
                OrderData = new OrderDataType();
                Orders = new OrderDataType[1];

                // Request version and language are fixed values, not caller input.
                theRequest.Version = 100;
                theRequest.Language = "de_DE";
                theRequest.PartnerCredentials = new PartnerCredentialType();
                theRequest.PartnerCredentials.Name = LoginData.DPD_PartnerName;
                theRequest.PartnerCredentials.Token = LoginData.DPD_PartnerToken;
                theRequest.UserCredentials = new UserCredentialType();
                theRequest.UserCredentials.cloudUserID = LoginData.BenutzerNummer;
                theRequest.UserCredentials.Token = LoginData.BenutzerToken;
                theRequest.OrderAction = ActionType;
                theRequest.OrderSettings = new OrderSettingsType();

                theRequest.OrderSettings.LabelSize = LabelSize;
                theRequest.OrderSettings.LabelStartPosition = LabelStartPosition;
                theRequest.OrderSettings.ShipDate = ShipDate;

                // ParcelShopID is sent only when positive; 0 means plain home delivery data.
                if (ParcelShopID > 0)
                {
                    OrderData.ParcelShopID = ParcelShopID;
                }

                //Empfänger
                OrderData.ShipAddress = new AddressType();
                OrderData.ShipAddress.Company = Empfänger.Firma;
                OrderData.ShipAddress.Gender = Empfänger.Geschlecht;
                OrderData.ShipAddress.Salutation = Empfänger.Anrede;
                OrderData.ShipAddress.FirstName = Empfänger.Vorname;
                OrderData.ShipAddress.LastName = Empfänger.Name;
                // A null first name yields " " plus the last name, since concatenation treats null
                // as empty.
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
                OrderData.ParcelData = new ParcelDataType();
                OrderData.ParcelData.YourInternalID = Rechnungsnummer;
                OrderData.ParcelData.Content = PaketInhalt;
                // The weight is in kilograms and goes out as a decimal; the default of 1 applies
                // when the caller gives none.
                OrderData.ParcelData.Weight = (decimal)weightInKg;
                //Durch dpd fest vorgesehene Splittungen
                string kundenRef1 = "";
                string kundenRef2 = "";

                // Texts over 35 characters are split at spaces into Reference1 and Reference2.
                // A word goes into Reference1 only while Reference1 stays within 35 characters.
                if (kundenReferenzText.Length > 35)
                {
                    //Referenzen jeweils an Leerzeichen umbrechen
                    foreach (string referenz in kundenReferenzText.Split(' '))
                    {
                        // Example: an 8-letter word repeated five times gives a 44-character text.
                        // Words 1 to 3 fit, at 9, 18 and 27 characters, because 27+8 is not below
                        // 35. So word 4 starts Reference2, and word 5 follows it even though it is
                        // short.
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
                    ProduktCode == ShipServiceType.Classic_COD      ||
                    ProduktCode == ShipServiceType.Classic_COD_Predict ||
                    ProduktCode == ShipServiceType.Express_10_COD     ||
                    ProduktCode == ShipServiceType.Express_12_COD     ||
                    ProduktCode == ShipServiceType.Express_12_COD_Saturday     ||
                    ProduktCode == ShipServiceType.Express_18_COD     ||
                    ProduktCode == ShipServiceType.Express_830_COD
                    )
                {
                    // Only the seven COD service types listed get cash-on-delivery data. Its
                    // amount is NachnahmeBetrag and its purpose is the invoice number.
                    CODType cashOnDel = new CODType();
                    cashOnDel.Payment = PaymentType.Cash;
                    cashOnDel.Amount = NachnahmeBetrag;
                    cashOnDel.Purpose = Rechnungsnummer;
                    OrderData.ParcelData.COD = cashOnDel;
                }

                Orders[0] = OrderData;
                theRequest.OrderDataList = Orders;

                // The named endpoint configuration must be present in the application
                // configuration, or construction throws into the catch below.
                DPDCloudService.DPDCloudService_v1SoapClient SSClient = new
                    DPDCloudService.DPDCloudService_v1SoapClient("DPDCloudService_v1Soap");

                DPDCloudService.setOrderResponseType SSResponse = new setOrderResponseType();


                //Aufruf
                SSResponse = SSClient.setOrder(theRequest);

                // Ack selects between reading the label response and reading the error list.
                if (SSResponse.Ack)
                {
                    //Gültiger Rückgabecode erhalten

                    DPDCloudService.LabelResponseType theLabelResponse = new LabelResponseType();
                    // For actions other than startOrder the call succeeds without a file or a
                    // parcel number.
                    if (ActionType == OrderActionType.startOrder)
                    {
                        // Return parcels get a parcel number but no label file.
                        if (ProduktCode != ShipServiceType.Classic_Return)
                        {
                            byte[] labelPDF = Convert.FromBase64String(SSResponse.LabelResponse.LabelPDF);

                            // A separator is appended to a non-empty path that lacks one. An empty
                            // path leaves the bare file name, which resolves against the current
                            // working directory.
                            if (PDFPath != "" && !PDFPath.EndsWith(Path.DirectorySeparatorChar.ToString())) { PDFPath = PDFPath + Path.DirectorySeparatorChar; }
                            string PdfFull = PDFPath;
                            if (PDFName == "")
                            {
                                // Without PDFName, the first parcel number becomes the file name.
                                PdfFull = PdfFull + SSResponse.LabelResponse.LabelDataList[0].ParcelNo + ".pdf";
                            }
                            else
                            {

                                PdfFull = PdfFull + PDFName;
                            }
                            // The extension check ignores case, so ".PDF" is kept and a name
                            // without it gains ".pdf".
                            if (!PdfFull.ToLower().EndsWith(".pdf")) { PdfFull = PdfFull + ".pdf"; }

                            // The file is created or overwritten. Failures to write are reported
                            // through the catch.
                            File.WriteAllBytes(PdfFull, labelPDF);
                        }

                        // Value gets the first parcel number from the label data list.
                        theResult.Value = SSResponse.LabelResponse.LabelDataList[0].ParcelNo;
                    }

                    theResult.isOK = true;
                }
                else
                {

                    theResult.isOK = false;
                    theResult.Value = "";
                    theResult.StatusText = "Paket nicht akzeptiert";

                    // Long messages from every error are collected; only the first error supplies
                    // Value and StatusCode.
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
                // Any exception in the try, including base64 decoding and file writing, ends here
                // with its message in StatusText.
                theResult.isOK = false;
                theResult.StatusText = Ex.Message;

                return theResult;
            }
            finally
            {
                // Restores the saved protocol on every exit path.
                ServicePointManager.SecurityProtocol = MyProtocolType; //alte service protocol wieder ein
            }
        }
        #endregion


        //Parcelshop Finder
        public static resultStructure findParcelShop(
            DPDZugangsdaten LoginData,
            Adresse Empfänger,
            out System.Collections.Generic.List<ParcelShopType> results,
            dpdServiceType ServiceTyp = dpdServiceType.StandardService)
        {
            // Searches by the recipient's address and returns up to two parcel shops offering the
            // requested service. There is no try/catch, so exceptions from the client or the call
            // reach the caller.
            resultStructure returnStruc = new resultStructure();

            // The out list is assigned on every normal return, and stays empty when DPD does not
            // acknowledge the request.
            System.Collections.Generic.List<ParcelShopType> results2 = new System.Collections.Generic.List<ParcelShopType>();

            //Cloud 2.0

            getParcelShopFinderRequestType theRequest = new getParcelShopFinderRequestType();


            theRequest.Version = 100;
            theRequest.Language = "de_DE";
            theRequest.PartnerCredentials = new PartnerCredentialType();
            theRequest.PartnerCredentials.Name = LoginData.DPD_PartnerName;
            theRequest.PartnerCredentials.Token = LoginData.DPD_PartnerToken;
            theRequest.UserCredentials = new UserCredentialType();
            theRequest.UserCredentials.cloudUserID = LoginData.BenutzerNummer;
            theRequest.UserCredentials.Token = LoginData.BenutzerToken;



            // At most two shops are requested.
            theRequest.MaxReturnValues = 2;
            theRequest.NeedService = ServiceTyp;
            theRequest.SearchMode = SearchModeType.SearchByAddress;
            theRequest.SearchAddress = new SearchAddressType();
            theRequest.SearchAddress.Country = Empfänger.LKZ;
            theRequest.SearchAddress.ZipCode = Empfänger.PLZ;
            theRequest.SearchAddress.City = Empfänger.Ort;
            theRequest.SearchAddress.Street = Empfänger.Strasse;
            theRequest.SearchAddress.HouseNo = Empfänger.Hausnummer;

            // This client uses the default constructor, unlike the named endpoint used for orders.
            DPDCloudService.DPDCloudService_v1SoapClient SSClient = new DPDCloudService_v1SoapClient();

            getParcelShopFinderResponseType SSResponse = new getParcelShopFinderResponseType();

            SSResponse = SSClient.getParcelShopFinder(theRequest);


            // isOK mirrors Ack directly.
            returnStruc.isOK = SSResponse.Ack;
            if (SSResponse.Ack)
            {
                //Zusammenstellen der Parcelshops im Listenobjekt
                foreach (ParcelShopType theResult in SSResponse.ParcelShopList)
                {
                    // Shops are copied in the order DPD returned them.
                    results2.Add(theResult);
                }
            }
            else
            {
                returnStruc.Value = "";
                // On failure the first error code goes into StatusText, not into Value as in the
                // order methods.
                returnStruc.StatusText = SSResponse.ErrorDataList[0].ErrorCode;

                string[] ErrorMessage = new string[SSResponse.ErrorDataList.Length];
                for (int i = 0; i < SSResponse.ErrorDataList.Length; i++)
                {
                    ErrorMessage[i] = SSResponse.ErrorDataList[i].ErrorMsgLong;
                }
                // StatusMessage holds every long error message in order.
                returnStruc.StatusMessage = ErrorMessage;

            }




            results = results2;
            return returnStruc;
        }

        


    }
}
