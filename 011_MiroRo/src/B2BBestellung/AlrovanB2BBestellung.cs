/*
 * Queries stock levels from a remote B2B SOAP service for the sizes that belong to a GTIN. The
 * constructor builds the client once, from a basic HTTP binding with transport security and an
 * endpoint URL read from the global INI. Each AlrovanB2BBestand call sends a login block with user
 * ID, password and GLN, then converts the reply into an array of B2BBestandsInfo. The result is an
 * int status of 1, 0 or -1, with the details in the out parameters.
 */
using System;
using System.Management;
using System.Data.Odbc;
using System.Data.Common;
using System.Windows.Forms;

namespace MiroRo.B2BBestellung
{
    public class AlrovanB2BBestellung : AI_Modell
    {
        System.ServiceModel.BasicHttpBinding            m_binding;
        System.ServiceModel.EndpointAddress             m_endpoint;
        string                                          m_endpointStr;
        Jalvino.ServicePublicSoapClient                  m_webService;

        //-------------------------------------------------------------------
        public AlrovanB2BBestellung()
        {
            m_binding = new System.ServiceModel.BasicHttpBinding();
            m_binding.Name = "ServicePublicSoap";
            // Transport mode secures the connection with HTTPS, so the configured URL has to use
            // the https scheme.
            m_binding.Security.Mode = System.ServiceModel.BasicHttpSecurityMode.Transport;

            // A URL value in section AlrovanB2BBestellung of the global INI overrides the built-in
            // default address.
            m_endpointStr = MiroRoNET.GetIniGlobal("AlrovanB2BBestellung", "URL", "https://b2b.alrovan.de/gaborwebservice/servicepublic.asmx");
            m_endpoint = new System.ServiceModel.EndpointAddress(m_endpointStr);
            m_webService = new Jalvino.ServicePublicSoapClient(m_binding, m_endpoint);
        }

        //-------------------------------------------------------------------
        ~AlrovanB2BBestellung()
        {
            // Passes false from the finalizer, so managed file objects are not touched on the
            // finalizer thread.
            Dispose(false);
        }

        //-------------------------------------------------------------------
        protected override void Dispose(bool disposing)
        {
            // m_bDisposed is inherited from AI_Modell. closeDateien runs only for an explicit
            // Dispose, and the flag is set either way, so a second call does nothing.
            if (!m_bDisposed)
            {
                if (disposing)
                {
                    // close all open files
                    closeDateien();
                }
            }
            m_bDisposed = true;
        }

        //-------------------------------------------------------------------
        public override void closeDateien()
        {
        }
        //-------------------------------------------------------------------
        private int openDateien()
        {
            return 1;
        }

        //-------------------------------------------------------------------
        public struct B2BBestandsInfo
        {
            /// <summary>
            /// Because this is a struct, an element copied out of the array into a variable is a
            /// separate copy, and setting a property on that copy leaves the array element
            /// unchanged.
            /// </summary>
            string strGTIN;
            string strGroesse;
            int iMengeLager;
            int iMengeProduktion;
            string strAuslieferungstermin;

            public B2BBestandsInfo(string GTIN, string Groesse, int MengeLager, int MengeProduktion, string Auslieferungstermin)
            {
                strGTIN = GTIN;
                strGroesse = Groesse;
                iMengeLager = MengeLager;
                iMengeProduktion = MengeProduktion;
                strAuslieferungstermin = Auslieferungstermin;
            }

            public string GTIN { get { return strGTIN; } set { strGTIN = value; } }
            public string Groesse { get { return strGroesse; } set { strGroesse = value; } }
            public string Auslieferungstermin { get { return strAuslieferungstermin; } set { strAuslieferungstermin = value; } }

            public int MengeLager { get { return iMengeLager; } set { iMengeLager = value; } }
            public int MengeProduktion { get { return iMengeProduktion; } set { iMengeProduktion = value; } }
        }

        // Bestand einer oder mehrerer Artikelgrößen anhand einer GTIN ermitteln
        //-------------------------------------------------------------------
        public int AlrovanB2BBestand(string strGTIN, string strLoginUserID, string strLoginPasswort, string strLoginGLN, out B2BBestandsInfo[] aB2BBestandsInfo, out string strFehler)
        {
            // Uses "DE" as the language ID.
            return AlrovanB2BBestand(strGTIN, strLoginUserID, strLoginPasswort, strLoginGLN, out aB2BBestandsInfo, out strFehler, "DE");
        }

        // Bestand einer oder mehrerer Artikelgrößen anhand einer GTIN ermitteln
        //-------------------------------------------------------------------
        public int AlrovanB2BBestand(string strGTIN, string strLoginUserID, string strLoginPasswort, string strLoginGLN, out B2BBestandsInfo[] aB2BBestandsInfo, out string strFehler, string strLanguageID)
        {
            // Both out values are set first, so on the 0 and -1 paths the array stays null.
            aB2BBestandsInfo = null;
            strFehler = "";
            try
            {
                Jalvino.LoginControl oLoginControl = new Jalvino.LoginControl();
                Jalvino.ItemAvlInfo oItemAvlInfo = new Jalvino.ItemAvlInfo();
                Jalvino.ItemInfo oItemInfo = new Jalvino.ItemInfo();

                oLoginControl.LoginGLN = strLoginGLN;
                oLoginControl.LoginUserID = strLoginUserID;
                oLoginControl.LoginPassword = strLoginPasswort;

                oItemAvlInfo = m_webService.GetItemAvl(oLoginControl, strLanguageID, strGTIN);

                // An empty MessageID counts as success. Any other value is reported with the item
                // ID and the message description, and the method returns 0.
                if (oItemAvlInfo.MessageID == "")
                {
                    // The array gets exactly one entry per availability record, filled in reply
                    // order. EAN, Size, OnStock, InProduction and InProductionDate become GTIN,
                    // Groesse, MengeLager, MengeProduktion and Auslieferungstermin.
                    aB2BBestandsInfo = new B2BBestandsInfo[oItemAvlInfo.ItemAvls.Length];
                    int i = 0;
                    foreach (Jalvino.ItemAvl oAvl in oItemAvlInfo.ItemAvls)
                    {
                        aB2BBestandsInfo[i++] = new B2BBestandsInfo(oAvl.EAN, oAvl.Size, oAvl.OnStock, oAvl.InProduction, oAvl.InProductionDate);
                    }
                }
                else
                {
                    strFehler = string.Format("ID:{0} {1}", oItemAvlInfo.ItemID, oItemAvlInfo.MessageDescription);
                    return 0;
                }
            }   
            catch (Exception exc)
            {
                // Any exception from building the request, calling the service or converting the
                // reply yields -1, with only the exception message passed back.
                strFehler = exc.Message;
                return -1;
            }        
            return 1;
        }
    }
}
