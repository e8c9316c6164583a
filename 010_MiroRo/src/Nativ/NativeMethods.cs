using System;
using System.Collections.Generic;

/// <summary>
/// Functions of the native half called by name (module teardown, string access, order fields).
/// </summary>
internal static unsafe partial class NativeMethods
{
	public static char* CStringGetString(ATL.NativeChar* p) => (char*)p;

	/// <summary>
	/// Drops the cached collections; they are read again on their next use.
	/// </summary>
	public static void AI_TerminateGlobalCollections() => Module1.VerwirfCollections();
	public static void AI_TerminateAllGlobals() => Module1.VerwirfCollections();

	/// <summary>
	/// Writes the DUP_ fields (DUP_NAME1, DUP_NAME2, DUP_ORT, DUP_STRASS) of every record of the
	/// customer table and its extension tables from the names, place and street.
	/// </summary>
	public static void FuelleDupFelder()
	{
		List<string> l = MiroRo.Kunden.AI_Kunde.ErweiterteDateien();
		l.Insert(0, "kunden");
		foreach (string strDatei in l)
		{
			using (TaldeVik.DBDatei db = DBSatz.Oeffne(strDatei))
			{
				db.select();
				for (int rc = db.HISTop(); rc == TaldeVik.DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
				{
					if (!db.HISLock())
						continue;
					db.Put("dup_name1", MiroRo.Kunden.AI_Kunde.Dup(db.GetStr("name1")));
					db.Put("dup_name2", MiroRo.Kunden.AI_Kunde.Dup(db.GetStr("name2")));
					db.Put("dup_ort", MiroRo.Kunden.AI_Kunde.Dup(db.GetStr("ort")));
					db.Put("dup_strass", MiroRo.Kunden.AI_Kunde.Dup(db.GetStr("strasse")));
					db.flush();
					db.unlock();
				}
			}
		}
	}

	/// <summary>
	/// Whether extension customer tables (KUNDENnn) exist.
	/// </summary>
	public static bool IsExtendDatabase() => MiroRo.Kunden.AI_Kunde.ErweiterteDateien().Count > 0;
}
