using System;

namespace MiroRo.DrareFen
{
	/// <summary>
	/// The paper kinds of the ELO archive and the carriers whose shipping papers go out by mail
	/// (both used by AI_VersandBestellung). Their numbers are shown nowhere in the code.
	/// </summary>
	public partial class AI_VersandParam
	{
		public static int PAPIERART_RECHNUNG => throw new NotImplementedException("AI_VersandParam.PAPIERART_RECHNUNG");
		public static int PAPIERART_LIEFERSCHEIN => throw new NotImplementedException("AI_VersandParam.PAPIERART_LIEFERSCHEIN");
		public static int PAPIERART_GUTSCHRIFT => throw new NotImplementedException("AI_VersandParam.PAPIERART_GUTSCHRIFT");
		public static int PAPIERART_RETOURENSCHEIN => throw new NotImplementedException("AI_VersandParam.PAPIERART_RETOURENSCHEIN");

		/// <summary>
		/// Carrier numbers as in Versandart.m_iPaketdienst, beside the ones Versandart names
		/// (s_iDHL ... s_iAmzPrime).
		/// </summary>
		public static class Paketdienste
		{
			public static int paketdienstGLS => throw new NotImplementedException("AI_VersandParam.Paketdienste.paketdienstGLS");
			public static int paketdienstCyvimex => throw new NotImplementedException("AI_VersandParam.Paketdienste.paketdienstCyvimex");
			public static int paketdienstCyvimexDHL => throw new NotImplementedException("AI_VersandParam.Paketdienste.paketdienstCyvimexDHL");
			public static int paketdienstCyvimexDHLBarcode => throw new NotImplementedException("AI_VersandParam.Paketdienste.paketdienstCyvimexDHLBarcode");
		}
	}
}
