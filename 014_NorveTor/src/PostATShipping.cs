/*
 * Builds shipment requests from Adresse records, sends them through ShippingServiceClient, saves
 * the returned base64 PDF labels to disk and reports the outcome in a resultStructure; a second
 * method cancels a shipment by its colli code. Both public methods save
 * ServicePointManager.SecurityProtocol first and widen it with setSecurityProtocolTlsMax before
 * the client is created. They restore the saved value in finally, so the process-wide setting is
 * left as found even when the try body throws. Service errors and exceptions from the try body
 * both end as isOK false with StatusCode and StatusText.
 */
using System;
using System.IO;
using System.Net;
using NorveTor.Misc;
using NorveTor.PostAT;

namespace NorveTor
{
    /// <summary>
    /// Austrian Post labels over the post.ondot.at shipping service (endpoint "PostAT.IShippingService").
    /// </summary>
    public class PostATShipping
    {
        /// <summary>
        /// The person's name is first name plus surname, each trimmed, with one space only when a
        /// first name exists; for example, Vorname " Anna " and Name "Berg" give "Anna Berg", and a
        /// missing Vorname gives "Berg". Without a company, Name2 takes Adresszusatz untrimmed.
        /// </summary>
        private static AddressRow getAddressRow(Adresse adr, bool mitEmail)
        {
            AddressRow row = new AddressRow();
            string strName = string.Empty;
            if (adr.Vorname != null && adr.Vorname.Trim().Length > 0)
                strName = adr.Vorname.Trim() + " ";
            if (adr.Name != null)
                strName += adr.Name.Trim();

            // A company takes Name1 and the person moves to Name2, as with the other carriers.
            if (adr.Firma != null && adr.Firma.Trim().Length > 0)
            {
                row.Name1 = adr.Firma.Trim();
                row.Name2 = strName;
            }
            else
            {
                row.Name1 = strName;
                row.Name2 = adr.Adresszusatz;
            }
            row.AddressLine1 = adr.Strasse;
            row.HouseNumber = adr.Hausnummer;
            row.PostalCode = adr.PLZ;
            row.City = adr.Ort;
            row.CountryID = adr.LKZ;
            row.Tel1 = adr.Telefonnummer;
            // The e-mail address goes along only when tracking notices are wanted.
            if (mitEmail)
                row.Email = adr.EmailAdresse;
            return row;
        }

        /// <summary>
        /// Creates the shipment, writes its label to PDFPath/PDFName and returns the colli code in
        /// Value. With bMitRetoure a return shipment (addresses swapped) is created as well; its
        /// label goes to PDFPath/PDFNameRet and its colli code to Value2.
        /// </summary>
        public static resultStructure StartShipmentOrderRequest(int ClientID, int OrgUnitID, Guid OrgUnitGuid,
                                                                string ProduktCode, Adresse Absender, Adresse Empfänger,
                                                                decimal weightInKg, int lenInCM, int widthInCM, int heightInCM,
                                                                string Labelgroesse, string Papierlayout,
                                                                string PDFPath, string PDFName, string PDFNameRet,
                                                                string Referenz1, string Referenz2,
                                                                bool bMitRetoure, bool bNachverfolgung)
        {
            resultStructure result = new resultStructure();
            ShippingServiceClient client = null;
            SecurityProtocolType protTypeOld = ServicePointManager.SecurityProtocol;
            try
            {
                // Passing false leaves Expect100Continue as it was.
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(false);
                client = new ShippingServiceClient();

                // Pass 0 is the outbound shipment; with bMitRetoure, pass 1 adds the return
                // shipment, which means two service calls and two label files.
                for (int i = 0; i < (bMitRetoure ? 2 : 1); i++)
                {
                    bool bRetoure = (i == 1);
                    ShipmentRow row = new ShipmentRow();
                    row.ClientID = ClientID;
                    row.OrgUnitID = OrgUnitID;
                    row.OrgUnitGuid = OrgUnitGuid;
                    row.DeliveryServiceThirdPartyID = ProduktCode;
                    row.OUShipperAddress = getAddressRow(bRetoure ? Empfänger : Absender, false);
                    // The shipper row never carries e-mail, and the recipient's e-mail is sent
                    // only on the outbound pass with bNachverfolgung, so the original sender gets
                    // no notices for the return.
                    row.OURecipientAddress = getAddressRow(bRetoure ? Absender : Empfänger, bNachverfolgung && !bRetoure);
                    // Both passes use the same weight and dimensions.
                    row.ColloList = new ColloRow[] { new ColloRow { Weight = weightInKg, Length = lenInCM, Width = widthInCM, Height = heightInCM } };
                    row.LabelFormatID = Labelgroesse;
                    row.PaperLayoutID = Papierlayout;
                    row.Reference1 = Referenz1;
                    row.Reference2 = Referenz2;
                    row.ReturnShipment = bRetoure;

                    string zplLabelData, pdfData, shipmentDocuments, errorCode, errorMessage;
                    ColloRow[] colli = client.ImportShipment(out zplLabelData, out pdfData, out shipmentDocuments, out errorCode, out errorMessage, row);

                    // A failure on the return pass returns at once, while the outbound label file
                    // is already written and Value already holds its code.
                    if (!string.IsNullOrEmpty(errorCode) || colli == null || colli.Length == 0)
                    {
                        int iCode;
                        result.isOK = false;
                        // An empty or non-numeric code gives -1; for example, "404" gives 404 and
                        // "E12" gives -1, and so does an empty colli list with no code.
                        result.StatusCode = int.TryParse(errorCode, out iCode) ? iCode : -1;
                        result.StatusText = errorMessage;
                        return result;
                    }

                    // A null or invalid base64 pdfData throws here and ends in the catch; an
                    // existing file of that name is overwritten. Only the first collo's code is
                    // kept.
                    File.WriteAllBytes(Path.Combine(PDFPath, bRetoure ? PDFNameRet : PDFName), Convert.FromBase64String(pdfData));
                    if (bRetoure)
                        result.Value2 = colli[0].ColloCode;
                    else
                        result.Value = colli[0].ColloCode;
                }

                // Reached only after every pass has written its label.
                result.isOK = true;
                return result;
            }
            catch (Exception ex)
            {
                // StatusCode stays 0 on exceptions, which tells them apart from service errors.
                result.isOK = false;
                result.StatusText = ex.Message;
                return result;
            }
            finally
            {
                // Close is called only in the Opened state, since ClientBase.Close on a faulted
                // channel throws.
                if (client != null && client.State == System.ServiceModel.CommunicationState.Opened)
                    client.Close();
                ServicePointManager.SecurityProtocol = protTypeOld;
            }
        }

        /// <summary>
        /// Cancels the shipment with the given colli code.
        /// </summary>
        public static resultStructure CancelShipment(int ClientID, int OrgUnitID, Guid OrgUnitGuid, string Sendungsnummer)
        {
            resultStructure result = new resultStructure();
            ShippingServiceClient client = null;
            SecurityProtocolType protTypeOld = ServicePointManager.SecurityProtocol;
            try
            {
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(false);
                client = new ShippingServiceClient();
                // Sendungsnummer is the colli code that StartShipmentOrderRequest returned in
                // Value or Value2.
                CancelShipmentRow row = new CancelShipmentRow { ClientID = ClientID, OrgUnitID = OrgUnitID, OrgUnitGuid = OrgUnitGuid, Number = Sendungsnummer };
                CancelShipmentResult[] res = client.CancelShipments(new CancelShipmentRow[] { row });

                int iCode;
                // A null or empty result array gives isOK false with StatusCode 0 and no
                // StatusText.
                result.isOK = (res != null && res.Length > 0 && res[0].CancelSuccessful);
                if (!result.isOK && res != null && res.Length > 0)
                {
                    // Uses the same code parsing as shipment creation, with -1 for a non-numeric
                    // code.
                    result.StatusCode = int.TryParse(res[0].ErrorCode, out iCode) ? iCode : -1;
                    result.StatusText = res[0].ErrorMessage;
                }
                return result;
            }
            catch (Exception ex)
            {
                result.isOK = false;
                result.StatusText = ex.Message;
                return result;
            }
            finally
            {
                if (client != null && client.State == System.ServiceModel.CommunicationState.Opened)
                    client.Close();
                ServicePointManager.SecurityProtocol = protTypeOld;
            }
        }
    }
}
