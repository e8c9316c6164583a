/*
 * Sends JSON POST requests to a cloud endpoint and reports the outcome through a bool result plus
 * ref strings for the response body or error details. It also builds, and creates where missing,
 * the per-connection exchange and polling folders and a polling lock file. The request timeout is
 * shared static state: setTimeOut or setStandardTimeOut changes it, and every later CloudRequest
 * call uses it.
 */
using System;
using System.Net;
using System.Text;
using System.IO;
using HisCloudLib;

using RestSharp;
using MiroRo.Misc;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json;
using TaldeVik;

namespace MiroRo
{
	public static class HisCloud
	{
		/// <summary>
		/// Current timeout in milliseconds that each CloudRequest applies; s_iStandardTimeOut is
		/// the fallback it returns to.
		/// </summary>
		private static int s_iTimeOut = 30 * 1000;                                              // 30 Sekunden ist allgemein ok.
		private static int s_iStandardTimeOut = 30 * 1000;                                      // 30 Sekunden ist allgemein ok.

		/// <summary>
		/// Error codes of the cloud's answers ("errorcode"); 0 is success.
		/// </summary>
		public enum Errorcode
		{
			FEHLER_AI_KUNDENKENNUNG = 23,                                                       // {"errortext":"Angegebene AI-Kundenkennung ist nicht vorhanden","errorcode":23}
			FEHLER_UNBEKANNT = (int)HisCloudLib.Basis.Errorcode.Unknown
		}

		#region TimeOut
		public static void setTimeOut(int iTimeOut)
		{
			// Zero or negative input falls back to the standard value, e.g. setTimeOut(-5) sets
			// 30000 ms.
			s_iTimeOut = iTimeOut > 0 ? iTimeOut : s_iStandardTimeOut;
		}

		public static int getStandardTimeOut()
		{
			return s_iStandardTimeOut;
		}

		public static void setStandardTimeOut()
		{
			s_iTimeOut = s_iStandardTimeOut;
		}
		#endregion

		/// <summary>
		/// Returns true only for a 200 OK or 201 Created response, with strData set to the body. On
		/// an exception it returns false and strErrortext holds the exception plus request details.
		/// Any other status that does not throw returns false and leaves both ref strings
		/// unchanged.
		/// </summary>
		public static bool CloudRequest(CloudConnection oCloudConnection, string strAIKundenkennung, string strVersion, string strService, JObject @params, ref string strData, ref string strErrortext)
		{
			bool b = false;

			Anfrage oAnfrage = new Anfrage();
			oAnfrage.sysid = oCloudConnection.sysid;
			oAnfrage.syssubid = oCloudConnection.syssubid;
			oAnfrage.syskey = oCloudConnection.syskey;
			oAnfrage.user = oCloudConnection.BenutzerName;
			oAnfrage.pass = oCloudConnection.BenutzerKennwort;
			oAnfrage.cname = strAIKundenkennung;                            // Kundenkennung AI-Kunde
			oAnfrage.cversion = strVersion;                                 // Version AI-Kunde
			oAnfrage.service = strService;                                  // gewünschter Dienst
			oAnfrage.@params = @params;

			// The security protocol is process-wide, so it is saved here and restored in finally
			// after the TLS change below.
			SecurityProtocolType orginalSecurityProtocol = ServicePointManager.SecurityProtocol;
			HttpWebRequest myWebRequest = null;
			string strWebRequest = "";
			try
			{
				AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);

				myWebRequest = (HttpWebRequest)WebRequest.Create(oCloudConnection.url);
				myWebRequest.ContentType = "application/json";
				myWebRequest.Method = "POST";
				myWebRequest.Timeout = s_iTimeOut;
				myWebRequest.Credentials = CredentialCache.DefaultCredentials;

				// Serialized before anything is sent, so a non-empty strWebRequest tells the catch
				// block that the request body was built.
				strWebRequest = JsonConvert.SerializeObject(oAnfrage);

				// UTF8Encoding(false) writes the JSON without a byte-order mark.
				using (var streamWriter = new StreamWriter(myWebRequest.GetRequestStream(), new UTF8Encoding(false)))
				{
					streamWriter.Write(strWebRequest);
				}

				using (var httpResponse = (HttpWebResponse)myWebRequest.GetResponse())
				{
				if ((httpResponse.StatusCode == HttpStatusCode.OK) || (httpResponse.StatusCode == HttpStatusCode.Created))
				{
					b = true;
					using (var streamReader = new StreamReader(httpResponse.GetResponseStream(), Encoding.UTF8))
					{
						strData = streamReader.ReadToEnd();
					}
				}
				}
			}
			catch (Exception e)
			{
				strErrortext = e.ToString();
				if (myWebRequest != null)
				{
					// Reading these properties could itself throw; swallowing that keeps the
					// exception text already collected.
					try
					{
						strErrortext += "\nWebRequest.RequestUri: " + myWebRequest.RequestUri.ToString();
						strErrortext += "\nWebRequest.ContentType: " + myWebRequest.ContentType;
						strErrortext += "\nWebRequest.Method: " + myWebRequest.Method;
						strErrortext += "\nWebRequest.Timeout: " + myWebRequest.Timeout.ToString();
					}
					catch { }
				}
				if (strWebRequest != string.Empty)
				{
					// The password is masked before the request is serialized into the error text.
					oAnfrage.pass = "***";
					strErrortext += "\nRequest: " + JsonConvert.SerializeObject(oAnfrage);
				}
			}
			finally
			{
				// Runs on both success and failure, so other requests in the process keep their
				// protocol setting.
				ServicePointManager.SecurityProtocol = orginalSecurityProtocol;
			}

			return b;
		}

		/// <summary>
		/// Builds DBF/XChange/CloudConnector/sysid_subid_nr, creating each level if missing; e.g.
		/// "1", "2", "3" gives a final folder named "1_2_3".
		/// </summary>
		public static string getXChangePath(string strSysID, string strSysSubID, string strConnectionNr)
		{
			string strPath = Path.Combine(DBCode.GetDBF(), "XChange");
			if (!Directory.Exists(strPath))
			{
				Directory.CreateDirectory(strPath);
			}
			strPath = Path.Combine(strPath, "CloudConnector");
			if (!Directory.Exists(strPath))
			{
				Directory.CreateDirectory(strPath);
			}
			strPath = Path.Combine(strPath, string.Format("{0}_{1}_{2}", strSysID, strSysSubID, strConnectionNr));
			if (!Directory.Exists(strPath))
			{
				Directory.CreateDirectory(strPath);
			}
			return strPath;
		}

		public static string getPollingVerzeichnis(string strXChangePath)
		{
			string strVerzeichnis = Path.Combine(strXChangePath, "Polling");
			if (!Directory.Exists(strVerzeichnis))
			{
				Directory.CreateDirectory(strVerzeichnis);
			}
			return strVerzeichnis;
		}

		/// <summary>
		/// OK and Fehler both sit under Polling, which getPollingVerzeichnis creates first if
		/// needed.
		/// </summary>
		public static string getPollingVerzeichnis_Ok(string strXChangePath)
		{
			string strVerzeichnis = Path.Combine(getPollingVerzeichnis(strXChangePath), "OK");
			if (!Directory.Exists(strVerzeichnis))
			{
				Directory.CreateDirectory(strVerzeichnis);
			}
			return strVerzeichnis;
		}
		public static string getPollingVerzeichnis_Fehler(string strXChangePath)
		{
			string strVerzeichnis = Path.Combine(getPollingVerzeichnis(strXChangePath), "Fehler");
			if (!Directory.Exists(strVerzeichnis))
			{
				Directory.CreateDirectory(strVerzeichnis);
			}
			return strVerzeichnis;
		}

		/// <summary>
		/// Creates an empty lock file in the GetSCHUH folder if it does not exist and returns its
		/// path. Close releases the handle at once, and an existing file is left untouched.
		/// </summary>
		public static string getPollingWorkerLockFile(string strSysID, string strSysSubID, string strConnectionNr)
		{
			string strFilename = Path.Combine(DBCode.GetSCHUH(), string.Format("HisCloudWorker_{0}_{1}_{2}_Polling.LOCK", strSysID, strSysSubID, strConnectionNr));
			if (!File.Exists(strFilename))
			{
				File.Create(strFilename).Close();
			}
			return strFilename;
		}
	}
}
