using System;

/// <summary>
/// The carrier numbers of the shipping types (VERS_PAKETDIENST_*): their values are not shown by
/// the code.
/// </summary>
internal static partial class DB
{
	public static int VERS_PAKETDIENST_DHL => throw new NotImplementedException("DB.VERS_PAKETDIENST_DHL");
	public static int VERS_PAKETDIENST_DPD => throw new NotImplementedException("DB.VERS_PAKETDIENST_DPD");
	public static int VERS_PAKETDIENST_AMZPRIME => throw new NotImplementedException("DB.VERS_PAKETDIENST_AMZPRIME");
	public static int VERS_PAKETDIENST_OEPOST => throw new NotImplementedException("DB.VERS_PAKETDIENST_OEPOST");
}
