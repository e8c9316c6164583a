using System;

/// <summary>
/// The native master-data module as AI_Mandant calls it: the main client, the number of clients,
/// the costing switches of a client, and the logged-on user.
/// </summary>
internal static unsafe class MDL_Basisdaten
{
	internal static class AI_Mandant
	{
		public static sbyte* getHauptMandant(bool bRefresh) => throw new NotImplementedException("MDL_Basisdaten.AI_Mandant.getHauptMandant");
		/// <summary>
		/// The clients of the client table (MANDANT); 0 without it.
		/// </summary>
		public static int getAnzMandanten(bool bRefresh)
		{
			using (TaldeVik.DBDatei db = new TaldeVik.DBDatei("MANDANT"))
			{
				if (!db.isValid())
					return 0;
				int n = 0;
				for (int rc = db.HISTop(); rc == TaldeVik.DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
					n++;
				return n;
			}
		}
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
