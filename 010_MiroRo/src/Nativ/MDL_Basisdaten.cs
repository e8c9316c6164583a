using System;

/// <summary>
/// The native master-data module as AI_Mandant calls it: the main client, the number of clients,
/// the costing switches of a client ("J"/"N" in MANDANT), and the logged-on user.
/// </summary>
internal static unsafe class MDL_Basisdaten
{
	internal static class AI_Mandant
	{
		/// <summary>
		/// The number of the main client: the client whose HAUPTMANDA is "J", else the first one.
		/// </summary>
		public static sbyte* getHauptMandant(bool bRefresh)
		{
			DBSatz satz = Module1.Mandanten.Suche(s => s.GetJN("hauptmanda", false), bRefresh);
			if (satz == null && Module1.Mandanten.Saetze(false).Count > 0)
				satz = Module1.Mandanten.Saetze(false)[0];
			return NativAnsi.Text(satz == null ? "" : satz.GetTrim("nummer", false));
		}
		public static int getAnzMandanten(bool bRefresh) => Module1.Mandanten.Saetze(bRefresh).Count;
		public static bool getKalkSkonto(CAI_Mandant* p, bool bRefresh) => Nativ.Objekt<DBSatz>(p).GetJN("kalkskonto", bRefresh);
		public static bool getKalkTrans(CAI_Mandant* p, bool bRefresh) => Nativ.Objekt<DBSatz>(p).GetJN("kalktrans", bRefresh);
		public static bool getKalkZoll(CAI_Mandant* p, bool bRefresh) => Nativ.Objekt<DBSatz>(p).GetJN("kalkzoll", bRefresh);
	}

	internal static class CUSR_User
	{
		/// <summary>
		/// The logged-on user (017's USR_HisMandant.Exemplar()).
		/// </summary>
		public static void* getUserObj() => Nativ.Zeiger<byte>(HisUsr.USR_HisMandant.Exemplar());

		/// <summary>
		/// The client of the user.
		/// </summary>
		public static sbyte* getUser(void* pUser, bool bRefresh)
		{
			HisUsr.USR_User user = Nativ.Objekt<HisUsr.USR_User>(pUser);
			Nativ.Freigeben(pUser);
			return NativAnsi.Text(user == null ? "" : user.getMandant(bRefresh));
		}
	}
}
