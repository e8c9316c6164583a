using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using MiroRo;

namespace HisGui.FTP
{
	/// <summary>
	/// The transfers of the session, handed on to MiroRo's AI_FTP (FTP unless SFTP is named). Port 0
	/// is the protocol's standard port.
	/// </summary>
	public partial class AI_InternetSession
	{
		private static int Port(int iPort, AI_FTP.Protocol protokoll)
		{
			return iPort != 0 ? iPort : AI_FTP.getStandardPort(protokoll, AI_FTP.FtpSecure.None);
		}

		/// <summary>
		/// Sends (bSenden) or fetches one file.
		/// </summary>
		public static bool Connect(string rfStrDateiQuelle, string rfStrDateiZiel, string rfStrPANEL_FTP_SERVER_URL, string rfStrPANEL_FTP_SERVER_USERNAME,
			string rfStrPANEL_FTP_SERVER_PASSWORD, string rfStrPANEL_FTP_SERVER_DIR, int iPort, bool bPassiv, bool bSenden, bool bLoeschen)
		{
			return AI_FTP.Connect(rfStrDateiQuelle, rfStrDateiZiel, rfStrPANEL_FTP_SERVER_URL, rfStrPANEL_FTP_SERVER_USERNAME, rfStrPANEL_FTP_SERVER_PASSWORD,
				rfStrPANEL_FTP_SERVER_DIR, Port(iPort, AI_FTP.Protocol.Ftp), bPassiv, bSenden, bLoeschen);
		}

		/// <summary>
		/// SFTP: puts file rfStrSLSRPTDatei of folder rfStrSLSRPTPfad into the server folder, or with
		/// bHolen gets it from there into that folder. The time-out is in seconds (empty: standard).
		/// </summary>
		public static bool SFTP_PutGet(string rfStrSLSRPTPfad, string rfStrSLSRPTDatei, string rfStrFTPServer, string rfStrFTPVerzeichnis, string rfStrFTPUser,
			string rfStrFTPPasswort, string rfStrFTPFingerPrint, string rfStrFTPTimeOut, int iPort, bool bHolen)
		{
			int iTimeOut;
			if (!int.TryParse((rfStrFTPTimeOut ?? "").Trim(), out iTimeOut))
				iTimeOut = 0;
			string strLokal = Path.Combine(rfStrSLSRPTPfad ?? "", rfStrSLSRPTDatei);
			int iSftpPort = Port(iPort, AI_FTP.Protocol.SFTP);
			return bHolen
				? AI_FTP.download(rfStrSLSRPTDatei, strLokal, rfStrFTPServer, rfStrFTPUser, rfStrFTPPasswort, rfStrFTPVerzeichnis, false, iSftpPort, false,
					AI_FTP.Protocol.SFTP, AI_FTP.FtpSecure.None, iTimeOut, rfStrFTPFingerPrint)
				: AI_FTP.upload(strLokal, rfStrSLSRPTDatei, rfStrFTPServer, rfStrFTPUser, rfStrFTPPasswort, rfStrFTPVerzeichnis, false, iSftpPort, false,
					AI_FTP.Protocol.SFTP, AI_FTP.FtpSecure.None, iTimeOut, rfStrFTPFingerPrint);
		}

		/// <summary>
		/// Sends the files (bDirekt: without AI_FTP's temporary name); with bLoeschen the local
		/// files that arrived are deleted. rfVFehler holds the error of each file that failed.
		/// </summary>
		public static bool SendFilesOnFTPServerNeu(string[] rfVQuelle, string[] rfVZiel, out string[] rfVFehler, string rfStrFTP_SERVER_URL, string rfStrFTP_SERVER_USERNAME,
			string rfStrFTP_SERVER_PASSWORD, string rfStrFTP_SERVER_DIR, int iPort, bool bPassiv, bool bLoeschen, bool bDirekt)
		{
			string[] vQuelle = rfVQuelle, vZiel = rfVZiel;
			bool b = AI_FTP.SendFilesOnFTPServer(ref vQuelle, ref vZiel, out rfVFehler, rfStrFTP_SERVER_URL, rfStrFTP_SERVER_USERNAME, rfStrFTP_SERVER_PASSWORD,
				rfStrFTP_SERVER_DIR, Port(iPort, AI_FTP.Protocol.Ftp), bPassiv, bDirekt);
			if (b && bLoeschen)
				foreach (string strDatei in rfVQuelle)
					if (File.Exists(strDatei))
						File.Delete(strDatei);
			return b;
		}

		public static bool SendFilesOnFTPServer(string[] rfVQuelle, string[] rfVZiel, out string[] rfVFehler, string rfStrPANEL_FTP_SERVER_URL,
			string rfStrPANEL_FTP_SERVER_USERNAME, string rfStrPANEL_FTP_SERVER_PASSWORD, string rfStrPANEL_FTP_SERVER_DIR, int iPort, bool bPassiv, bool bLoeschen)
		{
			return SendFilesOnFTPServerNeu(rfVQuelle, rfVZiel, out rfVFehler, rfStrPANEL_FTP_SERVER_URL, rfStrPANEL_FTP_SERVER_USERNAME,
				rfStrPANEL_FTP_SERVER_PASSWORD, rfStrPANEL_FTP_SERVER_DIR, iPort, bPassiv, bLoeschen, false);
		}

		/// <summary>
		/// Fetches at most iMaxAnzahl files matching the wildcard into the target folder (with
		/// bLoeschen they are deleted on the server); the number fetched, -1 on an error.
		/// </summary>
		public static int GetFilesFromFTPServer(string rfStrDateiWildcard, string rfStrZielVerzeichniss, string rfStrPANEL_FTP_SERVER_URL,
			string rfStrPANEL_FTP_SERVER_USERNAME, string rfStrPANEL_FTP_SERVER_PASSWORD, string rfStrPANEL_FTP_SERVER_DIR, bool bLoeschen, int iMaxAnzahl)
		{
			int iPort = Port(0, AI_FTP.Protocol.Ftp);
			if (iMaxAnzahl == int.MaxValue)
				return AI_FTP.GetFilesFromFTPServer(rfStrDateiWildcard, rfStrZielVerzeichniss, rfStrPANEL_FTP_SERVER_URL, rfStrPANEL_FTP_SERVER_USERNAME,
					rfStrPANEL_FTP_SERVER_PASSWORD, rfStrPANEL_FTP_SERVER_DIR, bLoeschen, iPort);
			List<string> listDateien;
			if (!AI_FTP.getRemoteFiles(out listDateien, rfStrPANEL_FTP_SERVER_URL, rfStrPANEL_FTP_SERVER_USERNAME, rfStrPANEL_FTP_SERVER_PASSWORD,
				rfStrPANEL_FTP_SERVER_DIR, iPort))
				return -1;
			Regex maske = new Regex("^" + Regex.Escape(rfStrDateiWildcard ?? "*").Replace(@"\*", ".*").Replace(@"\?", ".") + "$", RegexOptions.IgnoreCase);
			int iAnzahl = 0;
			foreach (string strDatei in listDateien)
			{
				if (iAnzahl >= iMaxAnzahl)
					break;
				if (!maske.IsMatch(Path.GetFileName(strDatei)))
					continue;
				if (!AI_FTP.download(Path.GetFileName(strDatei), Path.Combine(rfStrZielVerzeichniss, Path.GetFileName(strDatei)), rfStrPANEL_FTP_SERVER_URL,
					rfStrPANEL_FTP_SERVER_USERNAME, rfStrPANEL_FTP_SERVER_PASSWORD, rfStrPANEL_FTP_SERVER_DIR, bLoeschen, iPort))
					return -1;
				iAnzahl++;
			}
			return iAnzahl;
		}
	}
}
