namespace HisCloudLib.Basis
{
	/// <summary>
	/// What every answer carries: its error code (an Errorcode as int, 0 is success).
	/// </summary>
	public class Antwort
	{
		public int errorcode { get; set; }

		/// <summary>
		/// Whether the sender should send its message again later: when it could not be stored
		/// for a reason on the receiving side that may pass (a table could not be opened, the till
		/// is not set up yet, an unknown error). A stored message, or one with faulty content, is
		/// not sent again.
		/// </summary>
		public static bool getResend(Errorcode errorcode)
		{
			switch (errorcode)
			{
				case Errorcode.ERR_FOPEN:
				case Errorcode.ERR_KASSE_NICHT_GEFUNDEN:
				case Errorcode.ERR_UNBEKANNTER_FEHLER:
					return true;
				default:
					return false;
			}
		}
	}
}
