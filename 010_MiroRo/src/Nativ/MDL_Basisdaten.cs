using System;
using TaldeVik;

/// <summary>
/// The native master-data module as AI_Mandant calls it: the main client, the number of clients,
/// the costing switches of a client, and the logged-on user.
/// </summary>
internal static unsafe class MDL_Basisdaten
{
	internal static class AI_Mandant
	{
		/// <summary>
		/// The number of the main client: the client whose HAUPTMANDA is set (not blank, "N", "F"
		/// or "0"), else the client with the lowest number; empty without clients.
		/// </summary>
		public static sbyte* getHauptMandant(bool bRefresh)
		{
			DBSatz haupt = null;
			using (DBDatei db = DBSatz.Oeffne("mandant"))
			{
				db.select();
				for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
				{
					DBSatz satz = DBSatz.Aus(db, "mandant");
					string strFlag = satz.GetTrim("hauptmanda", false).ToUpperInvariant();
					if (strFlag != "" && strFlag != "N" && strFlag != "F" && strFlag != "0")
						return Nativ.AnsiText(satz.GetTrim("nummer", false));
					if (haupt == null || DBSatz.VergleicheNr(satz, haupt, "nummer") < 0)
						haupt = satz;
				}
			}
			return Nativ.AnsiText(haupt != null ? haupt.GetTrim("nummer", false) : "");
		}
		public static int getAnzMandanten(bool bRefresh) => throw new NotImplementedException("MDL_Basisdaten.AI_Mandant.getAnzMandanten");
		public static bool getKalkSkonto(CAI_Mandant* p, bool bRefresh) => throw new NotImplementedException("MDL_Basisdaten.AI_Mandant.getKalkSkonto");
		public static bool getKalkTrans(CAI_Mandant* p, bool bRefresh) => throw new NotImplementedException("MDL_Basisdaten.AI_Mandant.getKalkTrans");
		public static bool getKalkZoll(CAI_Mandant* p, bool bRefresh) => throw new NotImplementedException("MDL_Basisdaten.AI_Mandant.getKalkZoll");
	}

	internal static class CUSR_User
	{
		public static void* getUserObj() => throw new NotImplementedException("MDL_Basisdaten.CUSR_User.getUserObj");
		public static sbyte* getUser(void* pUser, bool bRefresh) => throw new NotImplementedException("MDL_Basisdaten.CUSR_User.getUser");
	}
}
