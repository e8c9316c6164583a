/*
 * Caches a DPD login token per DELIS ID in a DELIS_<id>.INI file in the current working directory,
 * so the web service is asked only when needed. getAuthToken opens that file with no sharing and
 * keeps it locked for the object's life. It loads the stored key=value lines into the string
 * fields and calls getAuth only when forced, when no token is stored, or when the stored creation
 * date is before today. Dispose then rewrites the whole file from the fields and releases it, so
 * each getAuthToken call needs a Dispose for the token to persist and for other processes to open
 * the file.
 */
using System;
using System.Threading;
using System.IO;

using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Xml.Serialization;

using NorveTor.DPDLoginServiceV2_0;

namespace NorveTor
{
	public class DPDLoginService : IDisposable
	{
		protected string m_strDelisID;
		protected string m_strDelisPWD;
		protected string m_strToken;
		protected string m_strTokenNr;
		/// <summary>
		/// Holds DateTime.ToBinary() as decimal text, read from and written to the CREATED key.
		/// </summary>
		protected string m_strErstellungsdatum;
		protected string m_strTmStmp;
		protected string m_strDepot;

		/// <summary>
		/// Stays open with FileShare.None from the first getAuthToken until Dispose(true), acting
		/// as a lock between processes that use the same DELIS ID.
		/// </summary>
		protected FileStream m_INIFile;
		protected string m_strINIPath;
		protected string m_strINIFile;

		public DPDLoginService(string strDelisID, string strDelisPWD)
		{
			m_strDelisID = strDelisID;
			m_strDelisPWD = strDelisPWD;
		}

		public string DelisID
		{
			get
			{
				if (m_strDelisID != null)
					return m_strDelisID;
				else
					return string.Empty;
			}
		}
		public string DelisPWD
		{
			get
			{
				if (m_strDelisPWD != null)
					return m_strDelisPWD;
				else
					return string.Empty;
			}
		}

		public string Token
		{
			get
			{
				if (m_strToken != null)
					return m_strToken;
				else
					return string.Empty;
			}
		}

		/// <summary>
		/// Missing, empty or non-numeric text reads as 0 rather than throwing.
		/// </summary>
		public uint TokenNr
		{
			get
			{
				try 
				{
					if (m_strTokenNr == null || m_strTokenNr == string.Empty)
						return 0;
					else 
						return Convert.ToUInt32(m_strTokenNr);
				}
				catch (Exception)
				{
					return 0;
				}
			}
			set
			{
				m_strTokenNr = value.ToString();
			}
		}

		/// <summary>
		/// Null or unparsable text yields DateTime.MinValue, which getAuthToken treats as an
		/// expired token.
		/// </summary>
		public DateTime DateCreated
		{
			
			get
			{
				if (m_strErstellungsdatum == null)
					return DateTime.MinValue;
				try
				{
					return DateTime.FromBinary(Convert.ToInt64(m_strErstellungsdatum));
				}
				catch (Exception)
				{
					return DateTime.MinValue;
				}

			}
			protected set
			{
				try
				{
					m_strErstellungsdatum = value.ToBinary().ToString();
				}
				catch (Exception)
				{
					m_strErstellungsdatum = string.Empty;
				}
			}
		}

		public	DateTime TmStmp
		{

			get
			{
				if (m_strTmStmp == null)
					return DateTime.MinValue;
				try
				{
					return DateTime.FromBinary(Convert.ToInt64(m_strTmStmp));
				}
				catch (Exception)
				{
					return DateTime.MinValue;
				}

			}
		}

		public string Depot
		{
			get
			{
				if (m_strDepot != null)
					return m_strDepot;
				else
					return string.Empty;
			}
			set
			{
				m_strDepot = value;
			}
		}
		public string getAuthToken(bool bImmerNeuHolen = false, int iTimeoutInMSek = 10000)
		{
			if (DelisID.Length == 0)
				throw new ApplicationException("DELIS ID nicht vorhanden");

			m_strINIPath = Directory.GetCurrentDirectory();
			m_strINIFile = string.Format("DELIS_{0}.INI", DelisID);
			// Starting at -1000 makes the first failure count as 0 ms. With the default 10000,
			// eleven failures each sleep one second, and the twelfth failure, at 11000, throws.
			int iTimerMS = -1000;
			do
			{
				try
				{
					// A second call reuses the open stream and rereads the file from the start.
					if (m_INIFile == null)
						m_INIFile = File.Open(Path.Combine(m_strINIPath, m_strINIFile),
							FileMode.OpenOrCreate,
							FileAccess.ReadWrite, FileShare.None);
					else
						m_INIFile.Position = 0;
				}
				catch (Exception)
				{
					iTimerMS += 1000;
					if (iTimerMS > iTimeoutInMSek)
						throw new ApplicationException("DPD Service ist bereits aktiv.");
					Thread.Sleep(1000);
					continue;
				}
				break;
			} while (iTimerMS <= iTimeoutInMSek);

		        

			// Each byte becomes one char, so the file is read as single-byte text, then split on
			// CR or LF with empty lines dropped.
			byte[] data = new byte[m_INIFile.Length];
			int iLength = (int) m_INIFile.Length;
			m_INIFile.Read(data, 0, iLength);
			char[] chData = new char[data.Length];
			for (int i = 0; i < data.Length; i++)
			{
				chData[i] = Convert.ToChar(data[i]);
			}

			string strData = new string(chData);
			string[] strLines = strData.Split(new char[] { '\r', '\n' }
					, StringSplitOptions.RemoveEmptyEntries);

			for( int iLine = 0; iLine < strLines.Length ; iLine++)
			{
				// Lines without '=' are ignored, and keys other than TOKEN, CREATED, TOKEN_NR and
				// TMSTMP, such as DEPOT, are skipped.
				string[] strParms = strLines[iLine].Split(new char[] { '=' }); ;

				if( strParms.Length > 1) 
				{
					if (strParms[0] == "DELISID")
						continue;
					
					if (strParms[0] == "TOKEN")
						m_strToken = strParms[1];
					
					else if( strParms[0] == "CREATED" )
						m_strErstellungsdatum  = strParms[1];

					else if (strParms[0] == "TOKEN_NR")
						m_strTokenNr = strParms[1];

					else if (strParms[0] == "TMSTMP")
						m_strTmStmp = strParms[1];

				}
			}

			bool bTokenEmit = false;
			if (bImmerNeuHolen)
			{
				bTokenEmit = true;
			}
			else if (Token == string.Empty)
			{
				bTokenEmit = true;
			}
			else
			{
				// Only calendar dates are compared, so a token created at 23:59 is refetched a
				// minute later.
				DateTime dtNow = DateTime.Now;
				if (DateCreated.Date < dtNow.Date)

					bTokenEmit = true;
			}

			if (bTokenEmit)
			{
				// Exceptions from getAuth propagate, and the new token is kept only in memory
				// until Dispose writes it.
				DPDLoginServiceV2_0.LoginServiceClient clsLogService = new LoginServiceClient();
				DPDLoginServiceV2_0.Login clsResult = clsLogService.getAuth(DelisID, DelisPWD, "de_DE");
				m_strToken = clsResult.authToken;
				Depot = clsResult.depot;
				DateCreated = DateTime.Now;
				TokenNr = 1;
			}
			return Token;
		}

		/// <summary>
		/// Dispose(false) writes nothing, so an undisposed object never saves a fetched token.
		/// </summary>
		~DPDLoginService()
		{
			Dispose(false);
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		protected void Dispose(bool disposing)
		{

			if (disposing && m_INIFile != null)
			{
				// Truncating first makes the rewritten text replace the old content completely.
				m_INIFile.SetLength(0);
				string strData = string.Empty;
				strData += "DELISID=";
				strData += DelisID;
				strData += "\r\n";
				strData += "DEPOT=";
				strData += Depot;
				strData += "\r\n";
				strData += "TOKEN=";
				strData += Token;
				strData += "\r\n";
				strData += "ERSTELLT=";
				// 20100615101712123
				// Datumsformat yyyyMMddHHmmssiii

				DateTime dt = DateCreated;
				// A DateCreated of DateTime.MinValue, from an unreadable CREATED value, is written
				// as 00010101000000000.
				strData += string.Format("{0}{1:D02}{2:D02}{3:D02}{4:D02}{5:D02}{6:D03}"
							, dt.Year
							, dt.Month
							, dt.Day
							, dt.Hour
							, dt.Minute
							, dt.Second
							, dt.Millisecond);

				strData += "\r\n";
				strData += "CREATED=";
				strData += m_strErstellungsdatum == null ? string.Empty : m_strErstellungsdatum;
				strData += "\r\n";
				strData += "TOKEN_NR=";
				strData += m_strTokenNr;
				strData += "\r\n";
                strData += "TMSTMP=";

				// One Now value feeds both TMSTMP, as ToBinary text, and the readable TMSTMPTXT.
				dt = DateTime.Now;
				long ltimeStamp = dt.ToBinary();
				try
				{
					m_strTmStmp = ltimeStamp.ToString();
				}
				catch (Exception) {}
				strData += m_strTmStmp;
				strData += "\r\n";
				strData += "TMSTMPTXT=";
				strData += string.Format("{0}{1:D02}{2:D02}{3:D02}{4:D02}{5:D02}{6:D03}"
							, dt.Year
							, dt.Month
							, dt.Day
							, dt.Hour
							, dt.Minute
							, dt.Second
							, dt.Millisecond);
				strData += "\r\n";
				// Each char must fit one byte. Convert.ToByte throws OverflowException for a char
				// above 255 in any written value, and the file then stays open and truncated.
				byte[] datawrite = new byte[strData.Length];
				for (int i = 0; i < strData.Length; i++)
				{
					datawrite[i] = Convert.ToByte(strData[i]);
				}

				m_INIFile.Write(datawrite, 0, datawrite.Length);
				m_INIFile.Close();
				// Setting the field to null makes a repeated Dispose skip the write.
				m_INIFile = null;
			}
		}
	}
}
