/*
 * Static FTP and SFTP entry points that fill in default arguments and forward to longer overloads
 * of the same names, plus the disposal wiring for the wrapper instance. Construction runs init,
 * which clears the disposed flag; if init throws, the base part is disposed before the exception
 * leaves the constructor. Dispose(true) goes through _dtor_ and Dispose(false) goes straight to
 * _Dispose, and each ends in the base Dispose with the same flag inside a finally.
 */
using System.Runtime.ExceptionServices;


namespace HisGui.FTP
{
	public partial class AI_InternetSession : GUI_WrapperBase
	{
		/// <summary>
		/// Set by _Dispose so that later disposal calls skip its body; cleared again by init.
		/// </summary>
		private bool m_bDisposed;

		public AI_InternetSession()
		{
			// Stays false if init throws, so the finally block can tell a failed construction from
			// a normal one without catching the exception.
			bool bConstructed = false;
			try
			{
				init();
				bConstructed = true;
			}
			finally
			{
				if (!bConstructed)
				{
					// Releases what the base class set up, because the caller never gets a
					// reference to the half-built object to dispose it.
					base.Dispose(true);
				}
			}
		}

		private void _dtor_()
		{
			_Dispose();
		}

		private void _Dispose()
		{
			// Only the first call flips the flag; repeated Dispose calls fall through.
			if (!m_bDisposed)
			{
				m_bDisposed = true;
			}
		}


		public static bool Connect(
			string rfStrDateiQuelle,
			string rfStrDateiZiel,
			string rfStrPANEL_FTP_SERVER_URL,
			string rfStrPANEL_FTP_SERVER_USERNAME,
			string rfStrPANEL_FTP_SERVER_PASSWORD,
			string rfStrPANEL_FTP_SERVER_DIR,
			bool bSenden,
			bool bLoeschen)
		{
			// Passes 0 and false in the two slots between the directory and bSenden, leaving the
			// send and delete choices to the caller.
			var result = Connect(
				rfStrDateiQuelle,
				rfStrDateiZiel,
				rfStrPANEL_FTP_SERVER_URL,
				rfStrPANEL_FTP_SERVER_USERNAME,
				rfStrPANEL_FTP_SERVER_PASSWORD,
				rfStrPANEL_FTP_SERVER_DIR,
				0,
				false,
				bSenden,
				bLoeschen);

			return result;
		}

		public static bool SFTP_PutGet(
			string rfStrSLSRPTPfad,
			string rfStrSLSRPTDatei,
			string rfStrFTPServer,
			string rfStrFTPVerzeichnis,
			string rfStrFTPUser,
			string rfStrFTPPasswort,
			string rfStrFTPFingerPrint,
			string rfStrFTPTimeOut,
			int iPort)
		{
			// Appends false as a tenth argument; every other value passes through unchanged.
			var result = SFTP_PutGet(
				rfStrSLSRPTPfad,
				rfStrSLSRPTDatei,
				rfStrFTPServer,
				rfStrFTPVerzeichnis,
				rfStrFTPUser,
				rfStrFTPPasswort,
				rfStrFTPFingerPrint,
				rfStrFTPTimeOut,
				iPort,
				false
				 );

			return result;
		}

		public static bool SendFilesOnFTPServerNeu(
			string[] rfVQuelle,
			string[] rfVZiel,
			out string[] rfVFehler,
			string rfStrFTP_SERVER_URL,
			string rfStrFTP_SERVER_USERNAME,
			string rfStrFTP_SERVER_PASSWORD,
			string rfStrFTP_SERVER_DIR,
			int iPort,
			bool bPassiv,
			bool bLoeschen)
		{
			var result = SendFilesOnFTPServerNeu(
				rfVQuelle,
				rfVZiel,
				out rfVFehler, 
				rfStrFTP_SERVER_URL,
				rfStrFTP_SERVER_USERNAME,
				rfStrFTP_SERVER_PASSWORD,
				rfStrFTP_SERVER_DIR,
				iPort,
				bPassiv,
				bLoeschen,
				false
				 );

			return result;
		}


		public static bool SendFilesOnFTPServerNeu
			(
			ref string[] rfVQuelle,
			string[] rfVZiel,
			out string[] rfVFehler,
			string rfStrFTP_SERVER_URL,
			string rfStrFTP_SERVER_USERNAME,
			string rfStrFTP_SERVER_PASSWORD,
			string rfStrFTP_SERVER_DIR,
			bool bLoeschen

			)
		{
			// Calls the ten-parameter overload above with port 0 and passive mode off, which in
			// turn appends false.
			var result = SendFilesOnFTPServerNeu(

				rfVQuelle,
				rfVZiel,
				out rfVFehler,
				rfStrFTP_SERVER_URL,
				rfStrFTP_SERVER_USERNAME,
				rfStrFTP_SERVER_PASSWORD,
				rfStrFTP_SERVER_DIR,
				0,
				false,
				bLoeschen);

			return result;

		}

		public static bool SendFilesOnFTPServer(
			string[] rfVQuelle, 
			string[] rfVZiel,
			out string[] rfVFehler,
			string rfStrPANEL_FTP_SERVER_URL, 
			string rfStrPANEL_FTP_SERVER_USERNAME,
			string rfStrPANEL_FTP_SERVER_PASSWORD, 
			string rfStrPANEL_FTP_SERVER_DIR,
			bool bLoeschen)
		{
			var result = SendFilesOnFTPServer(
				rfVQuelle,
				rfVZiel,
				out rfVFehler,
				rfStrPANEL_FTP_SERVER_URL,
				rfStrPANEL_FTP_SERVER_USERNAME,
				rfStrPANEL_FTP_SERVER_PASSWORD,
				rfStrPANEL_FTP_SERVER_DIR,
				0,
				false,
				bLoeschen);

			return result;
		}

		public static int GetFilesFromFTPServer(
			string rfStrDateiWildcard,	
			string rfStrZielVerzeichniss,
			string rfStrPANEL_FTP_SERVER_URL,
			string rfStrPANEL_FTP_SERVER_USERNAME,
			string rfStrPANEL_FTP_SERVER_PASSWORD,
			string rfStrPANEL_FTP_SERVER_DIR,
			bool bLoeschen)
		{

			// Appends int.MaxValue as the final argument after bLoeschen.
			int result = GetFilesFromFTPServer(
				rfStrDateiWildcard,
				rfStrZielVerzeichniss,
				rfStrPANEL_FTP_SERVER_URL,
				rfStrPANEL_FTP_SERVER_USERNAME,
				rfStrPANEL_FTP_SERVER_PASSWORD,
				rfStrPANEL_FTP_SERVER_DIR,
				bLoeschen,
				int.MaxValue);

			return result;
		}

		protected override void init()
		{
			base.init();
			m_bDisposed = false;
		}

		[HandleProcessCorruptedStateExceptions]///. catches exceptions that actually destroy the memory
		protected override void Dispose(bool bDisposing)
		{
			if (bDisposing)
			{
				try
				{
					_dtor_();
				}
				finally
				{
					// Inside a finally so the base cleanup still runs if _dtor_ throws.
					base.Dispose(true);
				}
			}
			else
			{
				try
				{
					_Dispose();
				}
				finally
				{
					base.Dispose(false);
				}
			}
		}
	}
}
