using System;
using System.Collections.Generic;
using System.Globalization;
using TaldeVik;

/// <summary>
/// The stock of an article per branch and size as the movements of the native half book it
/// (transfers, sales, returns, goods receipts): the record of ARTDAT with the article (IARTNR) and
/// the branch (FILIALE) holds the stock of size n in BGRn; a missing record is stock 0.
/// </summary>
internal static class Bestand
{
	/// <summary>
	/// The number of size fields BGR1 ... BGRn the table has.
	/// </summary>
	public static int AnzahlGroessen(DBDatei db)
	{
		int n = 0;
		while (db.GetFeldPos("BGR" + (n + 1)) > 0)
			n++;
		return n;
	}

	/// <summary>
	/// The number of sizes the stock table keeps.
	/// </summary>
	public static int Groessen()
	{
		using (DBDatei db = DBSatz.Oeffne("ARTDAT"))
			return AnzahlGroessen(db);
	}

	private static bool Suche(DBDatei db, string strIArtNr, string strFiliale)
	{
		db.select();
		for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
			if (DBSatz.GleicheNr(db.GetStr("IARTNR"), strIArtNr) && DBSatz.GleicheNr(db.GetStr("FILIALE"), strFiliale))
				return true;
		return false;
	}

	/// <summary>
	/// The stock per size (index 0 is size 1).
	/// </summary>
	public static int[] Lies(string strIArtNr, string strFiliale)
	{
		using (DBDatei db = DBSatz.Oeffne("ARTDAT"))
		{
			int[] vi = new int[AnzahlGroessen(db)];
			if (Suche(db, strIArtNr, strFiliale))
				for (int i = 0; i < vi.Length; i++)
					vi[i] = db.GetInt("BGR" + (i + 1));
			return vi;
		}
	}

	/// <summary>
	/// Adds the quantities per size (index 0 is size 1) to the branch's stock, making its record
	/// when there is none; false when the table could not be written.
	/// </summary>
	public static bool Buche(string strIArtNr, string strFiliale, IList<int> viDiff)
	{
		using (DBDatei db = DBSatz.Oeffne("ARTDAT"))
		{
			int n = Math.Min(AnzahlGroessen(db), viDiff.Count);
			if (Suche(db, strIArtNr, strFiliale))
			{
				if (!db.HISLock())
					return false;
			}
			else
			{
				if (db.NeuAppend() != DBCode.__r4success)
					return false;
				db.Put("IARTNR", strIArtNr.Trim());
				db.PutZero("FILIALE", strFiliale.Trim());
			}
			for (int i = 0; i < n; i++)
				if (viDiff[i] != 0)
					db.AddWert("BGR" + (i + 1), viDiff[i]);
			db.SchreibeAZ();
			db.flush();
			db.unlock();
		}
		return true;
	}

	/// <summary>
	/// One piece of one size (1-based), plus or minus.
	/// </summary>
	public static bool Buche(string strIArtNr, string strFiliale, int iGroesse, int iMenge)
	{
		if (iGroesse < 1)
			return false;
		int[] vi = new int[iGroesse];
		vi[iGroesse - 1] = iMenge;
		return Buche(strIArtNr, strFiliale, vi);
	}
}

/// <summary>
/// Record sets and numbering of the movement tables.
/// </summary>
internal static class Saetze
{
	/// <summary>
	/// The records (not deleted) that meet the condition, in record order.
	/// </summary>
	public static List<DBSatz> Alle(string strTabelle, Predicate<DBSatz> bedingung)
	{
		List<DBSatz> l = new List<DBSatz>();
		using (DBDatei db = DBSatz.Oeffne(strTabelle))
		{
			db.select();
			for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
			{
				DBSatz satz = DBSatz.Aus(db, strTabelle);
				if (bedingung == null || bedingung(satz))
					l.Add(satz);
			}
		}
		return l;
	}

	/// <summary>
	/// The record with this number; null when there is none or it is deleted.
	/// </summary>
	public static DBSatz Nr(string strTabelle, int iSatzNr)
	{
		if (iSatzNr <= 0)
			return null;
		using (DBDatei db = DBSatz.Oeffne(strTabelle))
		{
			if (iSatzNr > db.recCount() || db.go(iSatzNr) != DBCode.__r4success || db.deleted())
				return null;
			return DBSatz.Aus(db, strTabelle);
		}
	}

	/// <summary>
	/// The next free number of a numbering field: the highest number it holds plus one, with
	/// leading zeros over the field width.
	/// </summary>
	public static string NaechsteNr(string strTabelle, string strFeld)
	{
		long lMax = 0;
		int iLen;
		using (DBDatei db = DBSatz.Oeffne(strTabelle))
		{
			iLen = db.GetFeldLen(strFeld);
			db.select();
			for (int rc = db.top(); rc == DBCode.__r4success && !db.eof(); rc = db.skip(1))
			{
				long l;
				if (long.TryParse(db.GetTrim(strFeld), NumberStyles.Integer, CultureInfo.InvariantCulture, out l) && l > lMax)
					lMax = l;
			}
		}
		return (lMax + 1).ToString(CultureInfo.InvariantCulture).PadLeft(iLen, '0');
	}

	/// <summary>
	/// A date as the callers hand it over: yyyyMMdd (a time may follow) or dd.MM.yyyy;
	/// DateTime.MinValue when it is neither.
	/// </summary>
	public static DateTime Datum(string strDatum)
	{
		DateTime dt;
		strDatum = (strDatum ?? "").Trim();
		if (strDatum.Length >= 8 && DateTime.TryParseExact(strDatum.Substring(0, 8), "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out dt))
			return dt;
		if (DateTime.TryParseExact(strDatum, new[] { "dd.MM.yyyy", "d.M.yyyy", "dd.MM.yy" }, CultureInfo.InvariantCulture, DateTimeStyles.None, out dt))
			return dt;
		return DateTime.MinValue;
	}

	/// <summary>
	/// The number of the branch as the branch table writes it ("1" finds "001"); null when there
	/// is no such branch.
	/// </summary>
	public static string FilialNr(string strFiliale)
	{
		using (MiroRo.Basisdaten.AI_Filiale fil = MiroRo.Basisdaten.AI_Filiale.getObject((strFiliale ?? "").Trim()))
			return fil.istGueltig() ? fil.getNummer() : null;
	}

	/// <summary>
	/// The sum of a list of quantities.
	/// </summary>
	public static int Summe(IEnumerable<int> vi)
	{
		int s = 0;
		if (vi != null)
			foreach (int i in vi)
				s += i;
		return s;
	}
}
