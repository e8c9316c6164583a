using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using TaldeVik;

/// <summary>
/// Field readings of the master-data records beyond DBSatz's typed getters: a character field as
/// one character, "J"/"N" flags, texts cut to a length or handed on as UTF-8, lists of numbers
/// kept in one field.
/// </summary>
internal static class DBSatzFelder
{
	private static readonly Encoding Latin1 = Encoding.GetEncoding(28591);

	/// <summary>
	/// The first character of the field, a blank when it is empty.
	/// </summary>
	public static char GetZeichen(this DBSatz satz, string strFeld, bool bRefresh)
	{
		string s = satz.GetStr(strFeld, bRefresh);
		return s.Length > 0 ? s[0] : ' ';
	}

	/// <summary>
	/// The trimmed text; with bSetUtf8 as the bytes of its UTF-8 form, one character a byte (the
	/// form a native UTF-8 string takes in a managed string). Empty without a record.
	/// </summary>
	public static string Text(this DBSatz satz, string strFeld, bool bSetUtf8)
	{
		string s = satz == null ? "" : satz.GetTrim(strFeld, false);
		return bSetUtf8 ? Latin1.GetString(Encoding.UTF8.GetBytes(s)) : s;
	}

	/// <summary>
	/// The trimmed text cut to iLen characters; a negative iLen keeps all of it. Empty without a
	/// record.
	/// </summary>
	public static string Text(this DBSatz satz, string strFeld, bool bRefresh, int iLen)
	{
		string s = satz == null ? "" : satz.GetTrim(strFeld, bRefresh);
		return iLen >= 0 && s.Length > iLen ? s.Substring(0, iLen) : s;
	}

	/// <summary>
	/// A flag kept as "J" or "N" in a character field.
	/// </summary>
	public static bool GetJN(this DBSatz satz, string strFeld, bool bRefresh) => satz.GetTrim(strFeld, bRefresh).ToUpperInvariant() == "J";
	public static bool SetJN(this DBSatz satz, string strFeld, bool bWert, bool bWrite) => satz.Set(strFeld, bWert ? "J" : "N", bWrite);

	/// <summary>
	/// The numbers of a field that holds them separated by commas ("3,17"); an empty field gives
	/// an empty list.
	/// </summary>
	public static List<int> Zahlen(this DBSatz satz, string strFeld, bool bRefresh)
	{
		List<int> l = new List<int>();
		foreach (string s in satz.GetTrim(strFeld, bRefresh).Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
		{
			int i;
			if (int.TryParse(s.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out i))
				l.Add(i);
		}
		return l;
	}

}

/// <summary>
/// What the master-data classes share: setting a record's number, loading records by a field.
/// </summary>
internal static class Stammdaten
{
	/// <summary>
	/// Sets the record's number; with bDupKey the number is checked first and refused (false)
	/// when another record of the table holds it already.
	/// </summary>
	public static bool SetzeNummer(DBSatz satz, string strFeld, bool bDupKey, string strNummer, bool bWrite)
	{
		if (bDupKey && DBSatz.Finde(satz.Tabelle, s => s.SatzNr != satz.SatzNr && DBSatz.GleicheNr(s.GetTrim(strFeld, false), strNummer)) != null)
			return false;
		return satz.Set(strFeld, strNummer, bWrite);
	}

	/// <summary>
	/// The last date (fields JAHR, MONAT, TAG) of the records of a sales table for the branch;
	/// DateTime.MinValue when it has none.
	/// </summary>
	public static DateTime LetztesDatum(string strTabelle, string strFiliale)
	{
		DateTime dtLetztes = DateTime.MinValue;
		using (DBDatei db = DBSatz.Oeffne(strTabelle))
		{
			db.select();
			for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
			{
				int j, m, t;
				if (DBSatz.GleicheNr(db.GetTrim("filiale"), strFiliale) && int.TryParse(db.GetTrim("jahr"), out j) && int.TryParse(db.GetTrim("monat"), out m)
					&& int.TryParse(db.GetTrim("tag"), out t) && j >= 1 && m >= 1 && m <= 12 && t >= 1 && t <= DateTime.DaysInMonth(j, m))
				{
					DateTime dt = new DateTime(j, m, t);
					if (dt > dtLetztes)
						dtLetztes = dt;
				}
			}
		}
		return dtLetztes;
	}
}

/// <summary>
/// Native ANSI strings (for call sites that read them with Marshal.PtrToStringAnsi), kept in a
/// small ring per thread as Nativ.Text keeps its UTF-16 strings.
/// </summary>
internal static unsafe class NativAnsi
{
	private const int RingGroesse = 16;
	[ThreadStatic] private static IntPtr[] s_Ring;
	[ThreadStatic] private static int s_iRing;

	public static sbyte* Text(string s)
	{
		if (s_Ring == null)
			s_Ring = new IntPtr[RingGroesse];
		if (s_Ring[s_iRing] != IntPtr.Zero)
			System.Runtime.InteropServices.Marshal.FreeHGlobal(s_Ring[s_iRing]);
		IntPtr p = System.Runtime.InteropServices.Marshal.StringToHGlobalAnsi(s ?? "");
		s_Ring[s_iRing] = p;
		s_iRing = (s_iRing + 1) % RingGroesse;
		return (sbyte*)p;
	}
}
