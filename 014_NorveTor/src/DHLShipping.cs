/*
 * Builds SOAP requests for a parcel-shipping web service and turns the answers into
 * resultStructure values and files on disk. Each public Start method creates a fresh client
 * through makeWEBClient, which sets the endpoint, a Basic-authenticated HTTPS binding and a
 * version handshake. It then sends one operation with per-call credentials from
 * makeAuthentification and, for most operations, the release number from getVersion.
 * StartShipmentOrderRequest builds the largest request, using getShipper, getReceiver,
 * getShiperbank and getVerfahren to map Adresse and bank data onto the service types. It then
 * saves the label and may create a return label through DHLRetoure. Exceptions raised inside the
 * try blocks are returned in the result rather than thrown, and each method closes its client in
 * finally when the client's state allows it.
 */
using System;
using System.Collections.Generic;
using System.Net;
using NorveTor.GeschaeftskundenversandWS;
using System.ServiceModel;
using Version = NorveTor.GeschaeftskundenversandWS.Version;

namespace NorveTor
{
    /// <summary>
    /// A static class with no instance state; the only shared data is the static fields below,
    /// which are read but never written.
    /// </summary>
    public class DHLShipping
    {
        /// <summary>
        /// These release numbers go into the Version built by getVersion and into the getVersion
        /// handshake in makeWEBClient.
        /// </summary>
        private static string MAJOR_RELEASE = "2";
        private static string MINOR_RELEASE = "2";
        /// <summary>
        /// Date pattern used for shipmentDate and manifestDate: four-digit year, then two-digit
        /// month and day, joined by hyphens.
        /// </summary>
        private static string SDF = "yyyy-MM-dd";
        /// <summary>
        /// Gateway credentials sent as HTTP Basic authentication on the transport. They are
        /// separate from the per-call user and signature in AuthentificationType, and they are also
        /// passed on to DHLRetoure.
        /// </summary>
        private static string CIG_USER = "YOUR_CIG_USER";
        private static string CIG_PWD = "YOUR_CIG_PASSWORD";


        /// <summary>
        /// Wraps the per-call user name and password in the authentication object; the password
        /// goes into signature. Every public method calls this once per request.
        /// </summary>
        private static AuthentificationType makeAuthentification(String dhlUser, String dhlPassword)
        {
            AuthentificationType a = new AuthentificationType
            {
                user = dhlUser,
                signature = dhlPassword
            };
            return a;
        }

        private static GKVAPIServicePortTypeClient makeWEBClient(out Version myVersion)
        {
            // The endpoint configuration name selects a client entry from the application
            // configuration. Address and binding are replaced in code below, so binding settings
            // from that configuration do not take effect.
            GKVAPIServicePortTypeClient c = new GKVAPIServicePortTypeClient("GKVAPISOAP11port0");
            // The setting "DHL_CIG_SOAP" (appSettings) replaces the gateway address, e.g. for a stand-in.
            c.Endpoint.Address = new EndpointAddress(System.Configuration.ConfigurationManager.AppSettings["DHL_CIG_SOAP"] ?? "https://cig.dhl.de/services/production/soap");
            // Transport mode means HTTPS. The client credentials travel as an HTTP Basic header
            // carrying CIG_USER and CIG_PWD.
            BasicHttpBinding b11c = new BasicHttpBinding(BasicHttpSecurityMode.Transport);
            b11c.Security.Transport.ClientCredentialType = HttpClientCredentialType.Basic;
            c.Endpoint.Binding = b11c;            
            c.ClientCredentials.UserName.UserName = CIG_USER;
            c.ClientCredentials.UserName.Password = CIG_PWD;
            Version v = new Version();
            v.majorRelease = MAJOR_RELEASE;
            v.minorRelease = MINOR_RELEASE;
            // This is a network round trip made on every client creation. If it throws,
            // makeWEBClient exits and the caller's catch turns the exception into a failed result.
            // The server's version is copied into myVersion.
            var gvr = c.getVersion(v);
            myVersion = new Version();
            myVersion.majorRelease = gvr.Version.majorRelease;
            myVersion.minorRelease = gvr.Version.minorRelease;
            myVersion.build = gvr.Version.build;
            return c;
        }

        /// <summary>
        /// Maps a product code to the two-character segment placed between the account base and the
        /// participation suffix in StartShipmentOrderRequest. Several codes share "01". An unknown
        /// or null code falls to default and yields two spaces, so the account number keeps the
        /// same length.
        /// </summary>
        private static string getVerfahren(string ProductCode)
        {
            string verf = "";

            switch (ProductCode)
            {
                case "V01PAK":
                    verf = "01";
                    break;
                case "V01PRIO":
                    verf = "01";
                    break;
                case "V06PAK":
                    verf = "06";
                    break;
                case "V53WPAK":
                    verf = "53";
                    break;
                case "V54EPAK":
                    verf = "54";
                    break;
                case "V06TG":
                    verf = "01";
                    break;
                case "V06WZ":
                    verf = "01";
                    break;
                case "V86PARCEL":
                    verf = "86";
                    break;
                case "V87PARCEL":
                    verf = "87";
                    break;
                case "V82PARCEL":
                    verf = "82";
                    break;

                default:
                    verf = "  ";
                    break;
            }

            return verf;
        }

        /// <summary>
        /// Converts the sender Adresse into ShipperType, always including a communication block.
        /// Any exception, including one from a null Absender, returns null; for the main sender,
        /// the caller reports that as "Error Absender".
        /// </summary>
        private static ShipperType getShipper(Adresse Absender)
        {
            ShipperType s = new ShipperType();

            try
            {
                NameType n = new NameType();
                // The person name is the trimmed first name, a space and the trimmed surname. For
                // example, first name "X " and surname " Y" give "X Y". With no first name there
                // is no leading space.
                string Name = String.Empty;
                if ((Absender.Vorname != null) && (Absender.Vorname.Trim().Length > 0))
                {
                    Name = Absender.Vorname.Trim() + " ";
                }

                if (Absender.Name != null)
                    Name += Absender.Name.Trim();

                // A non-blank company, taken untrimmed, wins name1 and pushes the person name into
                // name2, even when that name is empty.
                n.name1 = Absender.Firma;
                if ((n.name1 == null) || (n.name1.Trim().Length == 0))
                {
                    n.name1 = Name;
                }
                else
                {
                    n.name2 = Name;
                }

                // The address addition fills the next free slot. It goes into name3 if name2
                // already holds non-blank text, and into name2 otherwise, including when a blank
                // person name sits there.
                if (Absender.Adresszusatz != null && Absender.Adresszusatz.Trim().Length > 0)
                {
                    if (n.name2 != null && n.name2.Trim().Length > 0)
                    {
                        n.name3 = Absender.Adresszusatz;
                    }
                    else
                    {
                        n.name2 = Absender.Adresszusatz;
                    }
                }
                
                s.Name = n;

                NativeAddressType a = new NativeAddressType();
                a.streetName = Absender.Strasse;
                a.streetNumber = Absender.Hausnummer;
                a.city = Absender.Ort;
                a.zip = Absender.PLZ;

                CountryType c = new CountryType();
                c.countryISOCode = Absender.LKZ;
                a.Origin = c;

                s.Address = a;

                // Unlike the receiver, the shipper always carries a CommunicationType, even when
                // email, contact and phone are all null.
                CommunicationType ct = new CommunicationType();
                ct.email = Absender.EmailAdresse;
                ct.contactPerson = Absender.Ansprechpartner;
                ct.phone = Absender.Telefonnummer;
                s.Communication = ct;

                return s;
            }
            catch (Exception)
            {
                return null;
            }


        }

        /// <summary>
        /// Copies the collection bank details field by field. StartShipmentOrderRequest calls this
        /// only when NachnahmeBank is given and isNachname is true.
        /// </summary>
        private static BankType getShiperbank(BankverbindungNachnahme Bankverbindung)
        {
            BankType b = new BankType();
            b.accountOwner = Bankverbindung.Kontoinhaber;
            b.accountreference = Bankverbindung.accountReferenz;
            b.bankName = Bankverbindung.BankName;
            b.bic = Bankverbindung.BIC;
            b.iban = Bankverbindung.IBAN;
            b.note1 = Bankverbindung.BemerkungBank1;
            b.note2 = Bankverbindung.BemerkungBank2;

            return b;
        }

        /// <summary>
        /// Converts the receiver Adresse into ReceiverType. It picks one of four address shapes by
        /// AdressTyp and refuses cash on delivery for non-street addresses.
        /// </summary>
        private static ReceiverType getReceiver(Adresse Empfänger, bool isNachnahme)
        {
            ReceiverType r = new ReceiverType();


            // Cash on delivery is accepted only for a plain street address. For Packstation,
            // ParcelShop or Postfiliale, the null return makes the caller stop with "Error
            // Empfänger" before anything is sent.
            if ((Empfänger.AdressTyp != AdressTypEnum.Adresse) && isNachnahme)
            {
                return null;
            }

            // Unlike getShipper, the company is trimmed here. A non-empty company becomes name1;
            // otherwise the person name does.
            string Firma = Empfänger.Firma != null ? Empfänger.Firma.Trim() : String.Empty;
            string Name = String.Empty;

            if ((Empfänger.Vorname != null) && (Empfänger.Vorname.Trim().Length > 0))
            {
                Name = Empfänger.Vorname.Trim() + " ";
            }

            if (Empfänger.Name != null)
                Name += Empfänger.Name.Trim();

            if (Firma != String.Empty)
            {
                r.name1 = Firma;
            }
            else
            {
                r.name1 = Name;
            }

            CountryType c = new CountryType();
            c.countryISOCode = Empfänger.LKZ;

            // AdressTyp decides which concrete type becomes r.Item. A value outside these four
            // cases leaves Item unset.
            switch (Empfänger.AdressTyp)
            {
                case AdressTypEnum.Adresse:
                    ReceiverNativeAddressType rn = new ReceiverNativeAddressType();
                    rn.streetName = Empfänger.Strasse;
                    rn.streetNumber = Empfänger.Hausnummer;
                    rn.city = Empfänger.Ort;
                    rn.zip = Empfänger.PLZ;

                    rn.Origin = c;

                    // The person name goes to name2 only when a company already fills name1, so a
                    // private receiver's name is not repeated.
                    if (Firma != String.Empty && Name.Length > 0)
                    {
                        rn.name2 = Name;
                    }

                    if (Empfänger.Adresszusatz != null && Empfänger.Adresszusatz.Trim().Length > 0)
                    {
                        // The trimmed address addition takes name2 if that is still blank,
                        // otherwise name3. For example, company "C", name "N" and addition "A"
                        // give name1 "C", name2 "N", name3 "A".
                        if (rn.name2 == null || rn.name2.Trim().Length == 0)
                        {
                            rn.name2 = Empfänger.Adresszusatz.Trim();
                        }
                        else
                        {
                            rn.name3 = Empfänger.Adresszusatz.Trim();
                        }
                    }

                    // Only the empty string is excluded, so addressAddition ends up as an array
                    // with zero or one element, copied from the list.
                    List<string> Postzusatze = new List<string>();

                    if (Empfänger.Postnummer != "")
                        Postzusatze.Add(Empfänger.Postnummer);

                    string[] Suff = new string[Postzusatze.Count];
                    for (int i = 0; i < Postzusatze.Count; i++)
                        Suff[i] = Postzusatze[i];


                    rn.addressAddition = Suff;

                    r.Item = rn;
                    break;
                case AdressTypEnum.Packstation:
                    // AdressID is sent as the station number, together with Postnummer, postal
                    // code, city and country.
                    PackStationType ps = new PackStationType();
                    ps.packstationNumber = Empfänger.AdressID;
                    ps.postNumber = Empfänger.Postnummer;
                    ps.zip = Empfänger.PLZ;
                    ps.city = Empfänger.Ort;
                    ps.Origin = c;
                    r.Item = ps;
                    break;
                case AdressTypEnum.ParcelShop:
                    // AdressID is sent as the shop number, together with street, house number,
                    // postal code, city and country.
                    ParcelShopType pshop = new ParcelShopType();
                    pshop.parcelShopNumber = Empfänger.AdressID;
                    pshop.streetName = Empfänger.Strasse;
                    pshop.streetNumber = Empfänger.Hausnummer;
                    pshop.zip = Empfänger.PLZ;
                    pshop.city = Empfänger.Ort;
                    pshop.Origin = c;
                    r.Item = pshop;
                    break;
                case AdressTypEnum.Postfiliale:
                    // This branch sends only AdressID as the branch number, plus Postnummer, city
                    // and postal code.
                    PostfilialeType pf = new PostfilialeType();
                    pf.postfilialNumber = Empfänger.AdressID;
                    pf.postNumber = Empfänger.Postnummer;
                    pf.city = Empfänger.Ort;
                    pf.zip = Empfänger.PLZ;
                    r.Item = pf;
                    break;
            }

            // The communication block is attached only when at least one of contact person, email
            // or phone is non-empty.
            if (((Empfänger.Ansprechpartner != null) && (Empfänger.Ansprechpartner.Length > 0)) ||
                ((Empfänger.EmailAdresse != null) && (Empfänger.EmailAdresse.Length > 0)) ||
                ((Empfänger.Telefonnummer != null) && (Empfänger.Telefonnummer.Length > 0)))
            {
                CommunicationType com = new CommunicationType();
                com.email = Empfänger.EmailAdresse;
                com.contactPerson = Empfänger.Ansprechpartner;
                com.phone = Empfänger.Telefonnummer;
                r.Communication = com;
            }

            return r;
        }

        /// <summary>
        /// Builds the request-side version from the constants. This is not the server version that
        /// makeWEBClient reports through its out parameter.
        /// </summary>
        private static Version getVersion()
        {
            Version v = new Version();
            v.majorRelease = MAJOR_RELEASE;
            v.minorRelease = MINOR_RELEASE;
            return v;
        }
        /// <summary>
        /// Creates one shipment, saves its label and optionally a return label. On success it
        /// returns isOK true, the shipment number in Value and any return number in Value2. On a
        /// service error it returns the status code, text and message. On an exception it returns
        /// the exception message in StatusText.
        /// </summary>
        public static resultStructure StartShipmentOrderRequest(string DHL_EKP, string DHL_ProduktCode,
             string DHL_Teilnahme, string DHL_Benutzer, string DHL_Kennwort,
             Adresse Absender, Adresse Empfänger,
             int weightInKg, int lenInCM, int widthInCM, int heightInCM, string kundenReferenzText,
             string PDFPath = ".", string PDFName = "", string PDFNameRet = "", 
             string DHL_RETOURE_EKP = "", string DHL_RETOURE_Teilnahme = "", string DHL_RETOURE_Referenznummer = "",
             Adresse RücksendeAdresse = null, 
             BankverbindungNachnahme NachnahmeBank = null,
             ShipmentOrderTypeLabelResponseType labelResponseType = ShipmentOrderTypeLabelResponseType.URL,
             DHLExportDokument Zollerklärungen = null)
        {
            resultStructure result = new resultStructure();
            GKVAPIServicePortTypeClient c = null;

            // SecurityProtocol is a process-wide setting. The current value is saved here and
            // restored in finally, so whatever the helper below sets does not outlast this call.
            System.Net.SecurityProtocolType protocol = ServicePointManager.SecurityProtocol;
            try
            {
                Misc.AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(false);
                Version V;
                // A separate return label is made only for product "V53WPAK" with a non-blank
                // return participation value. A null DHL_RETOURE_Teilnahme throws here and ends in
                // the catch.
                bool HasRetoure = (!(DHL_RETOURE_Teilnahme.Trim().Length == 0) && (DHL_ProduktCode == "V53WPAK"));
                c = makeWEBClient(out V);
                String Sendungsnummer = String.Empty;

                CreateShipmentOrderRequest r = new CreateShipmentOrderRequest();
                r.Version = getVersion();

                ShipmentOrderType s = new ShipmentOrderType();
                // The request holds exactly one order, with sequence "1", which is why the
                // response is later read only at CreationState[0].
                s.sequenceNumber = "1";

                ShipmentOrderTypeShipment shipment = new ShipmentOrderTypeShipment();
                s.Shipment = shipment;

                ShipperType shipper = getShipper(Absender);
                if (shipper == null)
                {
                    result.StatusText = "Error Absender";
                    return result;
                }
                shipment.Shipper = shipper;

                ReceiverType receiver;

                // The cash-on-delivery flag from NachnahmeBank decides whether getReceiver must
                // reject non-street addresses. Without bank data the flag is false.
                if (NachnahmeBank != null)
                {
                    receiver = getReceiver(Empfänger, NachnahmeBank.isNachname);
                }
                else
                {
                    receiver = getReceiver(Empfänger, false);
                }


                if (receiver == null)
                {
                    result.StatusText = "Error Empfänger";
                    return result;
                }

                shipment.Receiver = receiver;

                ShipmentDetailsTypeType shipmentdetails = new ShipmentDetailsTypeType();

                // The shipment date sent below is two days ahead, formatted as yyyy-MM-dd.
                DateTime tomorrow = DateTime.Today;
                tomorrow = tomorrow.AddDays(2);

                shipmentdetails.product = DHL_ProduktCode;
                shipmentdetails.shipmentDate = tomorrow.ToString(SDF);
                // Worked example: EKP "1234567890", product "V01PAK" and participation "01" give
                // "1234567890" + "01" + "01", which is "12345678900101".
                shipmentdetails.accountNumber = DHL_EKP + getVerfahren(DHL_ProduktCode) + DHL_Teilnahme;

                // With NachnahmeBank and isNachname true, cash on delivery is switched on and bank
                // data is attached. Without NachnahmeBank it is explicitly switched off. With
                // NachnahmeBank but isNachname false, neither is set.
                if (NachnahmeBank != null)
                {
                    if (NachnahmeBank.isNachname)
                    {
                        shipmentdetails.Service.CashOnDelivery.active = ServiceconfigurationCashOnDeliveryActive.Item1;
                        shipmentdetails.BankData = getShiperbank(NachnahmeBank);
                    }
                }
                else
                {
                    shipmentdetails.Service.CashOnDelivery.active = ServiceconfigurationCashOnDeliveryActive.Item0;
                }

                // A return account number is set only when a return base is given and no separate
                // return label will follow. The middle segment depends on the product. For
                // example, "1234567890", product "V86PARCEL" and participation "01" give
                // "12345678908301"; unlisted products use "07".
                if ((DHL_RETOURE_EKP != "") && !HasRetoure)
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
                            shipmentdetails.returnShipmentAccountNumber = DHL_RETOURE_EKP + "07" + DHL_RETOURE_Teilnahme;
                            break;

                        case "V86PARCEL":
                            shipmentdetails.returnShipmentAccountNumber = DHL_RETOURE_EKP + "83" + DHL_RETOURE_Teilnahme;
                            break;

                        case "V87PARCEL":
                            shipmentdetails.returnShipmentAccountNumber = DHL_RETOURE_EKP + "85" + DHL_RETOURE_Teilnahme;
                            break;

                        default:
                            shipmentdetails.returnShipmentAccountNumber = DHL_RETOURE_EKP + "07" + DHL_RETOURE_Teilnahme;
                            break;
                    }

                    shipmentdetails.returnShipmentReference = DHL_RETOURE_Referenznummer;
                }

                // A separate return address is converted with getShipper. Otherwise the sender
                // object itself doubles as the return receiver.
                if (RücksendeAdresse != null)
                {
                    ShipperType returnreceiver = getShipper(RücksendeAdresse);
                    shipment.ReturnReceiver = returnreceiver;
                }
                else
                {
                    shipment.ReturnReceiver = shipper;
                }

                ShipmentItemType shipmentItem = new ShipmentItemType();
                // Weight is sent as a whole number, while the dimensions are sent as strings of
                // whole centimetres.
                shipmentItem.weightInKG = weightInKg;
                shipmentItem.lengthInCM = lenInCM.ToString();
                shipmentItem.widthInCM = widthInCM.ToString();
                shipmentItem.heightInCM = heightInCM.ToString();
                shipmentdetails.ShipmentItem = shipmentItem;
                shipmentdetails.customerReference = kundenReferenzText;

                shipment.ShipmentDetails = shipmentdetails;
                // The response type decides whether LabelData.Item later holds base64 data or a
                // URL; both paths are handled below.
                s.labelResponseType = labelResponseType;

                ShipmentOrderType[] arrShipmentOrder = new ShipmentOrderType[1];
                arrShipmentOrder[0] = s;
                r.ShipmentOrder = arrShipmentOrder;

                AuthentificationType dhlUser = makeAuthentification(DHL_Benutzer, DHL_Kennwort);
                // A status code of "0" means success. Convert.ToInt32 throws on a non-numeric
                // code, which then lands in the catch.
                CreateShipmentOrderResponse dhlResponse = c.createShipmentOrder(dhlUser, r);
                Statusinformation cStatus = dhlResponse.Status;
                result.StatusCode = Convert.ToInt32(cStatus.statusCode);
                if (cStatus.statusCode == "0")
                {
                    result.isOK = true;
                    result.StatusText = dhlResponse.Status.statusText;
                    Sendungsnummer = dhlResponse.CreationState[0].LabelData.shipmentNumber;

                    String ret = String.Empty;

                    // Without PDFName, the file is named after the shipment number. For example,
                    // PDFPath "." and number "N1" combine to "." plus the separator plus "N1.pdf".
                    if (PDFName.Trim().Length == 0)
                    {
                        ret = System.IO.Path.Combine(PDFPath, Sendungsnummer + ".pdf");
                    }
                    else
                    {
                        ret = System.IO.Path.Combine(PDFPath, PDFName);
                    }


                    // Base64 labels are decoded and written, replacing any existing file. URL
                    // labels are downloaded to the same path.
                    if (labelResponseType == ShipmentOrderTypeLabelResponseType.B64)
                    {
                        byte[] Dekodiert = Convert.FromBase64String((String)dhlResponse.CreationState[0].LabelData.Item);
                        System.IO.File.WriteAllBytes(ret, Dekodiert);
                    }
                    else
                    {
                        WebClient downloader = new WebClient();
                        Uri u = new Uri((String)dhlResponse.CreationState[0].LabelData.Item);
                        downloader.DownloadFile(u, ret);
                    }

                    // Value is filled only after the label file is saved. If saving fails, the
                    // catch reports isOK false even though the shipment already exists on the
                    // server.
                    result.Value = Sendungsnummer;

                    if (HasRetoure)
                    {
                        try
                        {
                            // The return reference is the trimmed DHL_RETOURE_Referenznummer,
                            // otherwise the untrimmed customer reference. For example, "  " and
                            // "K1" give "K1".
                            String retref = String.Empty;
                            if (DHL_RETOURE_Referenznummer != null)
                            {
                                retref = DHL_RETOURE_Referenznummer.Trim();
                            }

                            if (retref.Length == 0 && kundenReferenzText != null)
                            {
                                retref = kundenReferenzText;
                            }
                            // With the default empty PDFNameRet, Path.Combine returns PDFPath
                            // itself as the path handed on.
                            string RetPDFName = System.IO.Path.Combine(PDFPath, PDFNameRet);
                            DHLRetoure ret_shipping = new DHLRetoure();
                            // Hands the gateway credentials, the user credentials, the return
                            // participation value, the receiver address, the weight and the
                            // reference to DHLRetoure.
                            resultStructure retoureResult = ret_shipping.DHLRetoureReturn(CIG_USER, CIG_PWD, DHL_Benutzer, DHL_Kennwort,
                                DHL_RETOURE_Teilnahme,
                                Empfänger,
                                weightInKg, retref, RetPDFName);

                            // The return number is taken from the return result's Value, otherwise
                            // from its Value2. A return result that is not OK leaves Value2 unset
                            // while the main result stays OK.
                            if (retoureResult.isOK)
                            {
                                if (retoureResult.Value != null && retoureResult.Value.Trim().Length > 0)
                                {
                                    result.Value2 = retoureResult.Value.Trim();
                                }
                                else if (retoureResult.Value2 != null && retoureResult.Value2.Trim().Length > 0)
                                {
                                    result.Value2 = retoureResult.Value2.Trim();
                                }
                            }
                        }
                        catch (Exception)
                        {
                            throw;
                        }

                    }
                    return result;
                }
                else
                {
                    // On a service error, Value is cleared and isOK keeps its default, with the
                    // service's text and message passed through.
                    result.StatusText = cStatus.statusText;
                    result.StatusMessage = cStatus.statusMessage;
                    result.Value = "";
                    return result;
                }


            }
            catch (Exception e)
            {
                result.isOK = false;
                result.StatusText = e.Message;
                return result;
            }
            finally
            {
                // Closing a faulted WCF channel throws, so only a client that has not faulted is
                // closed here. The saved protocol is restored in every case.
                if (c != null && c.State != CommunicationState.Faulted)
                {
                    c.Close();
                }

                ServicePointManager.SecurityProtocol = protocol;
            }
        }

        /// <summary>
        /// Cancels a single shipment by its number. isOK is true only when the numeric status is 0;
        /// otherwise the status message is added to the result.
        /// </summary>
        public static resultStructure StartShipmentDeleteRequest(string DHL_Benutzer, string DHL_Kennwort, String SendungsNummer)
        {
            GKVAPIServicePortTypeClient c = null;
            resultStructure result = new resultStructure();
            result.isOK = false;
            try
            {
                Version V;

                c = makeWEBClient(out V);
                AuthentificationType dhlUser = makeAuthentification(DHL_Benutzer, DHL_Kennwort);
                DeleteShipmentOrderRequest dshipmentOrder = new DeleteShipmentOrderRequest();
                dshipmentOrder.Version = getVersion();

                String[] dSendungsNummer = new String[1];
                dSendungsNummer[0] = SendungsNummer;
                dshipmentOrder.shipmentNumber = dSendungsNummer;

                DeleteShipmentOrderResponse dResult = c.deleteShipmentOrder(dhlUser, dshipmentOrder);
                result.StatusText = dResult.Status.statusText;
                result.StatusCode = Convert.ToInt32(dResult.Status.statusCode);
                if (Convert.ToInt32(dResult.Status.statusCode) == 0)
                {
                    result.isOK = true;
                    result.StatusCode = 0;
                }
                else
                {
                    result.StatusMessage = dResult.Status.statusMessage;
                }

                return result;
            }
            catch (Exception e)
            {
                result.isOK = false;
                result.StatusText = e.ToString();
                return result;
            }
            finally
            {
                // Only clients in the Opening or Opened state are closed; clients in any other
                // state, including Faulted, are left as they are.
                if (c != null)
                {
                    switch (c.State)
                    {
                        case CommunicationState.Opening:
                            c.Close();
                            break;
                        case CommunicationState.Opened:
                            c.Close();
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Fetches the label of an existing shipment and saves it under PDFPath, named PdfName or
        /// the shipment number plus ".pdf".
        /// </summary>
        public static resultStructure StartShipmentLabelRequest(string DHL_Benutzer, string DHL_Kennwort, String SendungsNummer,
            String PDFPath, String PdfName = "", GetLabelRequestLabelResponseType labelResponseType = GetLabelRequestLabelResponseType.URL)
        {
            GKVAPIServicePortTypeClient c = null;
            resultStructure result = new resultStructure();
            result.isOK = false;
            try
            {
                Version V;

                c = makeWEBClient(out V);
                AuthentificationType dhlUser = makeAuthentification(DHL_Benutzer, DHL_Kennwort);
                GetLabelRequest dshipmentOrder = new GetLabelRequest();
                dshipmentOrder.Version = getVersion();

                String[] dSendungsNummer = new String[1];
                dSendungsNummer[0] = SendungsNummer;
                dshipmentOrder.shipmentNumber = dSendungsNummer;
                dshipmentOrder.labelResponseType = labelResponseType;

                GetLabelResponse xdResult = c.getLabel(dhlUser, dshipmentOrder);
                result.StatusCode = Convert.ToInt32(xdResult.Status.statusCode);
                result.StatusText = xdResult.Status.statusText;
                if (xdResult.Status.statusCode == "0")
                {

                    // get PDF
                    if (!PDFPath.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
                    {
                        PDFPath += System.IO.Path.DirectorySeparatorChar;
                    }
                    string cpdfout = PDFPath;

                    if (PdfName == "")
                    {
                        cpdfout += (SendungsNummer + ".pdf");
                    }
                    else
                    {
                        cpdfout += PdfName;
                    }

                    // URL is the default here, and any other response type is treated as base64
                    // data. The create method does the reverse test, checking for B64 and
                    // downloading otherwise.
                    if (labelResponseType == GetLabelRequestLabelResponseType.URL)
                    {
                        WebClient downloader = new WebClient();
                        Uri u = new Uri((String)xdResult.LabelData[0].Item);
                        downloader.DownloadFile(u, cpdfout);
                    }
                    else
                    {
                        byte[] Dekodiert = Convert.FromBase64String((String)xdResult.LabelData[0].Item);
                        System.IO.File.WriteAllBytes(cpdfout, Dekodiert);
                    }



                    result.isOK = true;
                }
                else
                {
                    result.StatusMessage = xdResult.Status.statusMessage;
                }

                return result;
            }
            catch (Exception e)
            {
                result.isOK = false;
                result.StatusText = e.ToString();
                return result;
            }
            finally
            {
                if (c != null)
                {
                    switch (c.State)
                    {
                        case CommunicationState.Opening:
                            c.Close();
                            break;

                        case CommunicationState.Opened:
                            c.Close();
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Sends a manifest request for a single shipment number. isOK is true only for status 0;
        /// otherwise StatusMessage is filled.
        /// </summary>
        public static resultStructure StartShipmentDoManifestRequest(string DHL_Benutzer, string DHL_Kennwort, String Sendungsnummer)
        {
            GKVAPIServicePortTypeClient c = null;
            resultStructure result = new resultStructure();
            try
            {
                Version V;
                c = makeWEBClient(out V);
                AuthentificationType dhlUser = makeAuthentification(DHL_Benutzer, DHL_Kennwort);
                DoManifestRequest request = new DoManifestRequest();
                request.Version = getVersion();
                String[] SnL = { Sendungsnummer };
                request.shipmentNumber = SnL;
                DoManifestResponse dResult = c.doManifest(dhlUser, request);
                result.StatusCode = Convert.ToInt32(dResult.Status.statusCode);
                result.StatusText = dResult.Status.statusText;
                if (Convert.ToInt32(dResult.Status.statusCode) == 0)
                {
                    result.isOK = true;
                }
                else
                {
                    result.StatusMessage = dResult.Status.statusMessage;
                }

                return result;
            }
            catch (Exception e)
            {
                result.isOK = false;
                result.StatusText = e.ToString();
                return result;
            }
            finally
            {
                if (c != null)
                {
                    switch (c.State)
                    {
                        case CommunicationState.Opening:
                            c.Close();
                            break;

                        case CommunicationState.Opened:
                            c.Close();
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Requests export documents for one shipment, always as a URL, and downloads them to
        /// fileName, which must be a full file path.
        /// </summary>
        public static resultStructure StartShipmentGetExportDocRequest(string DHL_Benutzer, string DHL_Kennwort, string Sendungsnummer, String fileName)
        {
            GKVAPIServicePortTypeClient c = null;
            resultStructure result = new resultStructure();
            try
            {
                Version V;
                c = makeWEBClient(out V);
                AuthentificationType dhlUser = makeAuthentification(DHL_Benutzer, DHL_Kennwort);
                GetExportDocRequest request = new GetExportDocRequest();

                request.exportDocResponseType = GetExportDocRequestExportDocResponseType.URL;
                String[] SnL = { Sendungsnummer };
                request.shipmentNumber = SnL;
                GetExportDocResponse dResult = c.getExportDoc(dhlUser, request);
                result.StatusCode = Convert.ToInt32(dResult.Status.statusCode);
                result.StatusText = dResult.Status.statusText;
                // Success is judged on the numeric StatusCode, and only the first entry of
                // ExportDocData is downloaded.
                if (result.StatusCode == 0)
                {
                    WebClient downloader = new WebClient();
                    Uri u = new Uri((String)dResult.ExportDocData[0].Item);
                    downloader.DownloadFile(u, fileName);
                    result.isOK = true;
                }
                else
                {
                    result.StatusMessage = dResult.Status.statusMessage;
                }

                return result;
            }
            catch (Exception e)
            {
                result.isOK = false;
                result.StatusText = e.ToString();
                return result;
            }
            finally
            {
                if (c != null)
                {
                    switch (c.State)
                    {
                        case CommunicationState.Opening:
                            c.Close();
                            break;

                        case CommunicationState.Opened:
                            c.Close();
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Fetches today's manifest and writes it to outPath as manifest.pdf.
        /// </summary>
        public static resultStructure StartShipmentGetManifestRequest(string DHL_Benutzer, string DHL_Kennwort, string Sendungsnummer, string outPath)
        {
            GKVAPIServicePortTypeClient c = null;
            resultStructure result = new resultStructure();

            // This runs before the try, so a null outPath throws to the caller instead of being
            // reported in the result.
            if (!outPath.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
            {
                outPath += System.IO.Path.DirectorySeparatorChar;
            }

            try
            {
                Version V;
                c = makeWEBClient(out V);
                AuthentificationType dhlUser = makeAuthentification(DHL_Benutzer, DHL_Kennwort);
                GetManifestRequest request = new GetManifestRequest();

                // The request is keyed only by today's date in the SDF format.
                request.manifestDate = DateTime.Today.ToString(SDF);

                GetManifestResponse dResult = c.getManifest(dhlUser, request);
                result.StatusCode = Convert.ToInt32(dResult.Status.statusCode);
                result.StatusText = dResult.Status.statusText;
                if (result.StatusCode == 0)
                {
                    result.isOK = true;
                    // manifestData arrives as raw bytes and is written without decoding. The fixed
                    // file name replaces any earlier manifest in that folder.
                    System.IO.File.WriteAllBytes(outPath + "manifest.pdf", dResult.manifestData);
                }

                return result;
            }
            catch (Exception e)
            {
                result.isOK = false;
                result.StatusText = e.ToString();
                return result;
            }
            finally
            {
                if (c != null)
                {
                    switch (c.State)
                    {
                        case CommunicationState.Opening:
                            c.Close();
                            break;

                        case CommunicationState.Opened:
                            c.Close();
                            break;
                    }
                }
            }
        }
    }
}
