using System;

namespace MiroRo.DrareFen
{
	/// <summary>
	/// The paper kinds of the ELO archive and the carriers whose shipping papers go out by mail
	/// (both used by AI_VersandBestellung). The code shows no numbers for them: the paper kinds are
	/// numbered in their order, the carriers follow the ones Versandart names (s_iDHL 1 ...
	/// s_iAmzPrime 10).
	/// </summary>
	public partial class AI_VersandParam
	{
		public static int PAPIERART_RECHNUNG => 1;
		public static int PAPIERART_LIEFERSCHEIN => 2;
		public static int PAPIERART_GUTSCHRIFT => 3;
		public static int PAPIERART_RETOURENSCHEIN => 4;

		/// <summary>
		/// Carrier numbers as in Versandart.m_iPaketdienst (VS_ARTEN.PACKDIENST).
		/// </summary>
		public static class Paketdienste
		{
			public static int paketdienstGLS => 11;
			public static int paketdienstCyvimex => 12;
			public static int paketdienstCyvimexDHL => 13;
			public static int paketdienstCyvimexDHLBarcode => 14;
		}
	}
}
