using System;
using MiroRo.DrareFen;

/// <summary>
/// The carriers that get labels through AI_VersandLabel (VERS_PAKETDIENST_*), as Versandart numbers
/// them and AI_VersandLabel.getLabel dispatches them: DHL business customer API 6, DPD Cloud 7,
/// Austrian Post 8, Amazon Prime 10.
/// </summary>
internal static partial class DB
{
	public static int VERS_PAKETDIENST_DHL => AI_VersandParam.Versandart.s_iDHLGKPAPI;
	public static int VERS_PAKETDIENST_DPD => AI_VersandParam.Versandart.s_iDPDCloud;
	public static int VERS_PAKETDIENST_AMZPRIME => AI_VersandParam.Versandart.s_iAmzPrime;
	public static int VERS_PAKETDIENST_OEPOST => AI_VersandParam.Versandart.s_iOePost;
}
