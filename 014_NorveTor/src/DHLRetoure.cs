using System;
using System.Text;
using RestSharp;
using System.Net;
using Newtonsoft.Json;
using System.IO;
using RestSharp.Deserializers;
using System.ServiceModel;
using RestSharp.Authenticators;
using Newtonsoft.Json.Linq;

namespace NorveTor
{
    public class DHLRetoure
    {
        /// <summary>
        /// Production endpoint. Each request's Resource is appended to this base.
        /// </summary>
        private static string strBaseUrl = System.Configuration.ConfigurationManager.AppSettings["DHL_CIG_REST"] ?? "https://cig.dhl.de/services/production/rest";

        public static string EUR = "EUR";
        public static string GBP = "GBP";
        public static string CHF = "CHF";

        public static string SHIPMENT_LABEL = "SHIPMENT_LABEL";
        public static string QR_LABEL = "QR_LABEL";

        public const string BOTH = "BOTH";

        /// <summary>
        /// Builds a shipment-label return order from the sender address and posts it.
        /// AbsendeAdresse must not be null. On success, Value holds the shipment number. On
        /// failure, StatusCode and StatusText come from the carrier error, or from a local
        /// exception with code -1.
        /// </summary>
        public resultStructure DHLRetoureReturn(string userApp, string passwordAPP, string userAPI, string passwordAPI, string receiverId, Adresse AbsendeAdresse, int weightInKG, string shipmentReference, string PDFNameRet)
        {
            ReturnOrder retoure = new ReturnOrder();
            SimpleAddress senderAddress = new SimpleAddress();
            Country country = new Country();
            resultStructure result = new resultStructure();

            retoure.receiverId = receiverId;
            retoure.customerReference = shipmentReference;
            // Only whole kilograms are accepted. For example, 3 kg becomes 3000 g.
            retoure.weightInGrams = weightInKG * 1000;

            // Gives "Vorname Name", trimmed, for example "Anna Meier". With a blank Vorname it is
            // just "Meier", with no leading space.
            string strName = string.Empty;

            if (AbsendeAdresse.Vorname != null && AbsendeAdresse.Vorname.Trim().Length > 0)
            {
                strName = AbsendeAdresse.Vorname.Trim() + " ";
            }

            if (AbsendeAdresse.Name != null)
            {
                strName += AbsendeAdresse.Name.Trim();
            }

            senderAddress.name1 = AbsendeAdresse.Firma;

            // A blank or whitespace-only Firma counts as no company. The person then takes name1;
            // otherwise the person moves to name2.
            if (senderAddress.name1 == null || senderAddress.name1.Trim().Length == 0)
            {
                senderAddress.name1 = strName;
            }
            else
            {
                senderAddress.name2 = strName;
            }

            // Adresszusatz takes the first free name line: name3 if name2 already holds a person,
            // otherwise name2.
            if (AbsendeAdresse.Adresszusatz != null && AbsendeAdresse.Adresszusatz.Trim().Length > 0)
            {
                if (senderAddress.name2 != null && senderAddress.name2.Trim().Length > 0)
                {
                    senderAddress.name3 = AbsendeAdresse.Adresszusatz;
                }
                else
                {
                    senderAddress.name2 = AbsendeAdresse.Adresszusatz;
                }
            }

            senderAddress.streetName = AbsendeAdresse.Strasse;
            senderAddress.houseNumber = AbsendeAdresse.Hausnummer;
            senderAddress.postCode = AbsendeAdresse.PLZ;
            senderAddress.city = AbsendeAdresse.Ort;

            country.countryISOCode = AbsendeAdresse.LandesISOCodeAlpha3;
            country.country = AbsendeAdresse.LandesNameInternational;
            country.state = AbsendeAdresse.Bundesland;

            senderAddress.country = country;

            retoure.senderAddress = senderAddress;

            // Only a shipment label is requested, so only labelData is decoded below.
            retoure.returnDocumentType = SHIPMENT_LABEL;
             
            ReturnOrderConfirmation roc = new ReturnOrderConfirmation();
            Error error = new Error();

            bool blRet = DHLRetoureReturn(userApp, passwordAPP, userAPI, passwordAPI, retoure, out roc, out error);

            if (blRet == true)
            {
                try
                {
                    // With no file name, success is still reported with the shipment number. An
                    // existing file is overwritten.
                    if (PDFNameRet != null)
                    {
                        File.WriteAllBytes(PDFNameRet, System.Convert.FromBase64String(roc.labelData));
                    }
                    result.isOK = true;
                    result.Value = roc.shipmentNumber;
                }
                catch (Exception ex)
                {
                    result.isOK = false;
                    result.StatusText = ex.Message;
                    return result;
                }
            }
            else
            {
                result.isOK = false;
                result.StatusCode = error.code;
                result.StatusText = error.detail;
            }
            return result;
        }

        /// <summary>
        /// Create a return order
        /// A POST of the return order as JSON with authentication
        /// </summary>
        /// <param name="userApp">The user name for the application. It should be between 2-64 characters and is case sensitive.</param>
        /// <param name="passwordAPP">The password for the application. It should be between 8-64 characters and is case sensitive.</param>
        /// <param name="userAPI">The user name for the DHL rest API. It should be between 2-64 characters and is case sensitive.</param>
        /// <param name="passwordAPI">The password for the DHL rest API</param>
        /// <param name="returnOrder">The return order to create</param>
        /// <param name="roc">The confirmation of the created return order</param>
        /// <param name="error">The error, if the return order could not be created</param>
        /// <returns>true if the return order was created</returns>
        protected bool DHLRetoureReturn(
           string userApp, string passwordAPP, string userAPI, string passwordAPI,
           ReturnOrder returnOrder, out ReturnOrderConfirmation roc,
           out Error error)
        {
            // Both outs start null so every path assigns them. Exactly one is set by the end.
            roc = null;
            error = null;
            bool res = true;
            try
            {
                IRestResponse response = null;
                // API credentials go as Base64 of "user:password" in ISO-8859-1 in this header.
                // The app credentials go separately as HTTP Basic in Execute.
                string credentials = Convert.ToBase64String(Encoding.GetEncoding("ISO-8859-1").GetBytes(userAPI + ":" + passwordAPI));

                RestRequest request = new RestRequest();
                request.AddHeader("DPDHL-User-Authentication-Token", credentials);

                request.Resource = "/returns/";
                request.Method = Method.POST;
                request.RequestFormat = DataFormat.Json;
                request.AddJsonBody(returnOrder);
                response = Execute(userApp, passwordAPP, DHLRetoure.strBaseUrl, request);
                string content = response.Content;
                // Only 201 Created with a body counts as success. Any other status, including 200,
                // is parsed as an Error body.
                if (response.StatusCode == System.Net.HttpStatusCode.Created && response.Content.ToString().Length != 0)
                {
                    roc = JsonConvert.DeserializeObject<ReturnOrderConfirmation>(content);
                }
                else
                {
                    error = JsonConvert.DeserializeObject<Error>(content);
                    if (error == null)
                    {
                        error = new Error();
                        error.code = (int)response.StatusCode;
                        error.detail = response.StatusDescription;
                    }
                    res = false;
                }
            }
            catch (Exception ex)
            {
                error = new Error();
                error.code =-1;
                error.detail = ex.Message;
                res = false;
            }
            return res;
        }

        /// <summary>
        /// Execute the REST call
        /// </summary>
        /// <param name="userApp">The user name for the application. It should be between 2-64 characters and is case sensitive.</param>
        /// <param name="passwordAPP">The password for the application. It should be between 8-64 characters and is case sensitive.</param>
        /// <param name="strBaseUrl">basis URL. see static field strBaseUrl</param>
        /// <param name="request">The request containing headers , parameters and resources.</param>
        /// <returns>The response of the REST call</returns>
        private IRestResponse Execute(string userApp, string passwordAPP, string strBaseUrl, RestRequest request)
        {
            // A new client is built per call, with HTTP Basic from the app credentials.
            var client = new RestClient();
            client.BaseUrl = new Uri(strBaseUrl);
            client.Authenticator = new HttpBasicAuthenticator(userApp, passwordAPP);
            IRestResponse response = client.Execute(request);
            // HTTP error statuses return as normal responses. Only failures where the request
            // itself could not complete set ErrorException.
            if (response.ErrorException != null)
            {
                throw new ApplicationException("DHLRetoure", response.ErrorException);
            }
            return response;
        }
    }
}
