using System;
using System.ServiceModel;
using System.ServiceModel.Channels;
using RestSharp;
using Newtonsoft.Json;


namespace NorveTor
{
    /// <summary>
    /// Static entry points for the ParcelOne shipping service; the key and login data are fixed
    /// here, not taken from the caller.
    /// </summary>
    public class ParcelOneShipping
    {

        /// <summary>
        /// Statischer ApiKey zum Aufruf des ParcelOne Shipping
        /// </summary>
        /// <returns></returns>
        public static string ApiKey
        {
            get
            {
                return "YOUR-API-KEY";
            }
        }

        /// <summary>
        /// Statische funktion zum Aufruf des ParcelOne Shipping
        /// </summary>
        /// <param name="strUser">Name User im Parcelone Web</param>
        /// <param name="strPW">Pasword</param>
        /// <returns>strCode (00) und settSendStatus kommen aus NorveTor.dll</returns>
        public static resultStructure StartShipmentOrderRequest(string strUser, string strPW)
        {
            // Forwards the static ApiKey to the three-argument overload.
            return StartShipmentOrderRequest(strUser, strPW, ApiKey);
        }

        /// <summary>
        /// Diese Methode prüft ausschließlich die Teilnahmeberechtigung
        /// und liefert die Zeit/Datum vom Server zum Vergleich
        /// </summary>
        /// <returns></returns>
        public static DateTime getDateTimeFromServer(string strUser, string strPW)
        {
            NorveTor.ParcelOne.ShippingWCFClient clService = new ParcelOne.ShippingWCFClient();
            clService.ClientCredentials.UserName.UserName = "YOUR-USER";
            clService.ClientCredentials.UserName.Password = "YOUR-PASSWORD";

            // Headers added to OperationContext.Current go only with calls made inside this scope,
            // so the header adds and getDateTime must stay within it.
            using (new OperationContextScope(clService.InnerChannel))
            {
                // Add a SOAP Header to an outgoing request
                MessageHeader HisHeader = MessageHeader.CreateHeader("apikey", "apikey", ParcelOneShipping.ApiKey);
                OperationContext.Current.OutgoingMessageHeaders.Add(HisHeader);
                // Culture is always sent as de-DE.
                MessageHeader HisHeader2 = MessageHeader.CreateHeader("culture", "culture", "de-DE");
                OperationContext.Current.OutgoingMessageHeaders.Add(HisHeader2);

                try
                {
                    // Service faults and other errors propagate to the caller unchanged.
                    return clService.getDateTime();
                }
                // Catching exceptions
                catch (System.ServiceModel.FaultException)
                {
                    throw;
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Statische funktion zum Aufruf des ParcelOne Shipping
        /// </summary>
        /// <param name="strUser">Name User im Parcelone Web</param>
        /// <param name="strPW">Password</param>
        /// <param name="strApiKey">ApiKey</param>
        /// <returns>strCode (00) und settSendStatus kommen aus NorveTor.dll</returns>
        public static resultStructure StartShipmentOrderRequest(string strUser, string strPW, string strApiKey)
        {
            resultStructure struResult = new resultStructure();
            return struResult;
        }
    }
}
