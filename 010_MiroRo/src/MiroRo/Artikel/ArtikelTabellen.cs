using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using TaldeVik;

namespace MiroRo.Artikel
{
	/// <summary>
	/// The reads of the article tables that the native half of the article classes shares: records
	/// found by a test on the open table, numbers padded to the width of their key field, and the
	/// size-indexed fields (BGR1, GR1 ...) of a table.
	/// </summary>
	internal static class ArtikelTabellen
	{
		/// <summary>
		/// The table without its index tags (the reads here go in record order).
		/// </summary>
		public static DBDatei Oeffne(string strTabelle) => DBSatz.Oeffne(strTabelle, false);

		/// <summary>
		/// The records (not deleted) of the table for which the test on the open table holds, in
		/// record order.
		/// </summary>
		public static List<DBSatz> Alle(string strTabelle, Func<DBDatei, bool> bedingung)
		{
			List<DBSatz> l = new List<DBSatz>();
			using (DBDatei db = Oeffne(strTabelle))
			{
				db.select();
				for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
					if (bedingung(db))
						l.Add(DBSatz.Aus(db, strTabelle));
			}
			return l;
		}

		/// <summary>
		/// The first record the test finds; null when none.
		/// </summary>
		public static DBSatz Erster(string strTabelle, Func<DBDatei, bool> bedingung)
		{
			using (DBDatei db = Oeffne(strTabelle))
			{
				db.select();
				for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
					if (bedingung(db))
						return DBSatz.Aus(db, strTabelle);
			}
			return null;
		}

		/// <summary>
		/// The records of one article (field IARTNR).
		/// </summary>
		public static List<DBSatz> DesArtikels(string strTabelle, string strIArtNr)
		{
			return Alle(strTabelle, db => DBSatz.GleicheNr(db.GetStr("IARTNR"), strIArtNr));
		}

		/// <summary>
		/// A number as its key field holds it: digits padded with zeros to the field's width
		/// ("1" in FILIALE C(3) gives "001"); other text as it is.
		/// </summary>
		public static string Nr(string strTabelle, string strFeld, string strWert)
		{
			strWert = (strWert ?? "").Trim();
			long l;
			if (strWert == "" || !long.TryParse(strWert, out l) || l < 0)
				return strWert;
			int iLen = DBCode.DBGetFeldLen(strTabelle, strFeld);
			return iLen > strWert.Length ? strWert.PadLeft(iLen, '0') : strWert;
		}

		/// <summary>
		/// How many numbered fields strPraefix1, strPraefix2 ... the table has (BGR1..BGR40 gives
		/// 40); 0 when the table is missing.
		/// </summary>
		public static int AnzahlFelder(string strTabelle, string strPraefix)
		{
			int n = 0;
			using (DBDatei db = new DBDatei())
			{
				if (db.OpenDatei(strTabelle, DBDatei.SHARED, false) != DBCode.__r4success)
					return 0;
				Regex r = new Regex("^" + Regex.Escape(strPraefix) + "([0-9]+)$", RegexOptions.IgnoreCase);
				for (int j = 1; j <= db.numFields(); j++)
				{
					string strTyp;
					Match m = r.Match(db.GetFeldName(j, out strTyp));
					if (m.Success)
						n = Math.Max(n, int.Parse(m.Groups[1].Value));
				}
				db.close();
			}
			return n;
		}

		/// <summary>
		/// The numbered fields strPraefix1 ... strPraefixN of the record as numbers (index 0 is
		/// field 1); a null record gives zeros.
		/// </summary>
		public static int[] Groessen(DBSatz satz, string strPraefix, int iAnzahl)
		{
			int[] vi = new int[iAnzahl];
			if (satz != null)
				for (int i = 0; i < iAnzahl; i++)
					vi[i] = satz.GetInt(strPraefix + (i + 1), false);
			return vi;
		}

		/// <summary>
		/// A date held as text (liefbarab ...): yyyyMMdd or dd.MM.yyyy; empty gives
		/// DateTime.MinValue.
		/// </summary>
		public static DateTime TextDatum(string s)
		{
			DateTime dt;
			return DateTime.TryParseExact((s ?? "").Trim(), new[] { "yyyyMMdd", "dd.MM.yyyy", "dd.MM.yy" }, CultureInfo.InvariantCulture, DateTimeStyles.None, out dt) ? dt : DateTime.MinValue;
		}
	}
}
