using System;
using System.Collections.Generic;
using System.Globalization;
namespace TaldeVik
{
	/// <summary>
	/// Field access by name (or by number, from 1) on the current record. Text goes through the
	/// OEM (CP850) to ANSI conversion both ways; a field the table lacks throws.
	/// </summary>
	public partial class DBDatei
	{
		private readonly Dictionary<string, int> m_Felder = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);

		private unsafe int dat => this.m_pDateiObject->dat;
		private int Feld(string strFeld)
		{
			int f;
			if (!m_Felder.TryGetValue(strFeld, out f))
			{
				f = CodeBase.d4field(dat, strFeld.Trim());
				if (f == 0)
					throw new ArgumentException("Feld \"" + strFeld + "\" in Datei \"" + alias() + "\" nicht gefunden !");
				m_Felder[strFeld] = f;
			}
			return f;
		}
		private int Feld(int iPos)
		{
			int f = CodeBase.d4fieldJ(dat, (short)iPos);
			if (f == 0)
				throw new ArgumentException("Feld " + iPos + " in Datei \"" + alias() + "\" nicht gefunden !");
			return f;
		}
		/// <summary>
		/// Reads the field list of the open table afresh (after HISCreate or a new open).
		/// </summary>
		public void InitFelder()
		{
			m_Felder.Clear();
			for (int j = 1; j <= numFields(); j++)
				m_Felder[CodeBase.f4name(Feld(j)).Trim()] = Feld(j);
		}

		private static string Lies(int f)
		{
			return DBCode.Oem2Ansi(CodeBase.f4type(f) == 'M' ? CodeBase.f4memoStr(f) : CodeBase.f4str(f));
		}
		public string GetStr(string strFeld) => Lies(Feld(strFeld));
		public string GetStr(int iPos) => Lies(Feld(iPos));
		public string GetTrim(string strFeld) => GetStr(strFeld).Trim();
		public string GetTrim(int iPos) => GetStr(iPos).Trim();
		public int GetInt(string strFeld) => CodeBase.f4long(Feld(strFeld));
		public int GetInt(int iPos) => CodeBase.f4long(Feld(iPos));
		public long GetInt64(string strFeld)
		{
			decimal m;
			decimal.TryParse(CodeBase.f4str(Feld(strFeld)).Trim(), NumberStyles.Number, CultureInfo.InvariantCulture, out m);
			return (long)m;
		}
		public double GetDouble(string strFeld) => CodeBase.f4double(Feld(strFeld));
		public double GetDouble(int iPos) => CodeBase.f4double(Feld(iPos));
		public bool GetBool(string strFeld) => IstWahr(Feld(strFeld));
		public bool GetBool(int iPos) => IstWahr(Feld(iPos));
		private static bool IstWahr(int f)
		{
			string s = CodeBase.f4str(f).Trim().ToUpperInvariant();
			return s == "T" || s == "Y";
		}
		/// <summary>
		/// An empty or zero date gives DateTime.MinValue.
		/// </summary>
		public DateTime GetDatum(string strFeld) => Datum(CodeBase.f4str(Feld(strFeld)));
		private static DateTime Datum(string s)
		{
			DateTime dt;
			return DateTime.TryParseExact(s.Trim(), "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out dt) ? dt : DateTime.MinValue;
		}
		/// <summary>
		/// The date as dd.MM.yy (GetDatum2) or dd.MM.yyyy (GetDatum4); empty for an empty date.
		/// </summary>
		public string GetDatum2(string strFeld) => Anzeige(CodeBase.f4str(Feld(strFeld)), "dd.MM.yy");
		public string GetDatum4(string strFeld) => Anzeige(CodeBase.f4str(Feld(strFeld)), "dd.MM.yyyy");
		public string GetDatum4(int iPos) => Anzeige(CodeBase.f4str(Feld(iPos)), "dd.MM.yyyy");
		private static string Anzeige(string s, string strFormat)
		{
			DateTime dt = Datum(s);
			return dt == DateTime.MinValue ? "" : dt.ToString(strFormat, CultureInfo.InvariantCulture);
		}

		public int GetFeldLen(string strFeld) => CodeBase.f4len(Feld(strFeld));
		public int GetFeldDecimals(string strFeld) => CodeBase.f4decimals(Feld(strFeld));
		/// <summary>
		/// Field number from 1; 0 when the table has no such field.
		/// </summary>
		public int GetFeldPos(string strFeld)
		{
			for (int j = 1; j <= numFields(); j++)
				if (string.Equals(CodeBase.f4name(Feld(j)).Trim(), strFeld.Trim(), StringComparison.OrdinalIgnoreCase))
					return j;
			return 0;
		}
		public string GetFeldName(int iPos, out string strTyp)
		{
			int f = Feld(iPos);
			strTyp = ((char)CodeBase.f4type(f)).ToString();
			return CodeBase.f4name(f).Trim();
		}

		/// <summary>
		/// A date field also takes the dd.MM.yyyy form that GetDatum4 gives.
		/// </summary>
		public int Put(string strFeld, string strWert)
		{
			int f = Feld(strFeld);
			DateTime dt;
			if (CodeBase.f4type(f) == 'M')
				return CodeBase.f4memoAssign(f, DBCode.Ansi2Oem(strWert));
			if (CodeBase.f4type(f) == 'D' && DateTime.TryParseExact(strWert, "dd.MM.yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, out dt))
				strWert = dt.ToString("yyyyMMdd");
			CodeBase.f4assign(f, DBCode.Ansi2Oem(strWert));
			return 0;
		}
		public int Put(string strFeld, int iWert)
		{
			CodeBase.f4assignLong(Feld(strFeld), iWert);
			return 0;
		}
		public int Put(string strFeld, double dWert)
		{
			CodeBase.f4assignDouble(Feld(strFeld), dWert);
			return 0;
		}
		public int Put(string strFeld, bool bWert)
		{
			CodeBase.f4assign(Feld(strFeld), bWert ? "T" : "F");
			return 0;
		}
		/// <summary>
		/// Size fields (GR1, BGR1 ...) are plain numbers.
		/// </summary>
		public int PutGr(string strFeld, int iWert) => Put(strFeld, iWert);
		/// <summary>
		/// The number with leading zeros over the whole field width, e.g. 42 in C(6) as 000042.
		/// </summary>
		public int PutZero(string strFeld, int iWert) => PutZero(strFeld, iWert.ToString());
		public int PutZero(string strFeld, string strWert)
		{
			CodeBase.f4assign(Feld(strFeld), strWert.Trim().PadLeft(GetFeldLen(strFeld), '0'));
			return 0;
		}
		public int AddWert(string strFeld, int iWert) => AddWert(strFeld, (double)iWert);
		public int AddWert(string strFeld, double dWert)
		{
			int f = Feld(strFeld);
			CodeBase.f4assignDouble(f, CodeBase.f4double(f) + dWert);
			return 0;
		}
		/// <summary>
		/// DateTime.MinValue empties the field.
		/// </summary>
		public int PutDatum(string strFeld, DateTime dt)
		{
			CodeBase.f4assign(Feld(strFeld), dt == DateTime.MinValue ? "        " : dt.ToString("yyyyMMdd", CultureInfo.InvariantCulture));
			return 0;
		}
		/// <summary>
		/// Today's date.
		/// </summary>
		public int PutDatum(string strFeld) => PutDatum(strFeld, DateTime.Today);
		public int PutDatum(string strFeld, int iTag, int iMonat, int iJahr) => PutDatum(strFeld, new DateTime(iJahr, iMonat, iTag));
		/// <summary>
		/// true empties the date; what false does nothing shows.
		/// </summary>
		public int PutDatum(string strFeld, bool bLeeren) => bLeeren ? PutDatum(strFeld, DateTime.MinValue) : throw new NotImplementedException();

		/// <summary>
		/// The change stamp AZ: 4 characters holding the seconds since 1 Jan 1992, low byte first;
		/// SchreibeAZ() also sets AZDAT (yyyyMMdd) and AZZEIT (HHmmss) where the table has them.
		/// </summary>
		public int SchreibeAZ()
		{
			DateTime jetzt = DateTime.Now;
			SchreibeAZ("AZ", jetzt);
			if (CodeBase.d4field(dat, "AZDAT") != 0)
				CodeBase.f4assign(CodeBase.d4field(dat, "AZDAT"), jetzt.ToString("yyyyMMdd"));
			if (CodeBase.d4field(dat, "AZZEIT") != 0)
				CodeBase.f4assign(CodeBase.d4field(dat, "AZZEIT"), jetzt.ToString("HHmmss"));
			return 0;
		}
		public int SchreibeAZ(string strFeld) => SchreibeAZ(strFeld, DateTime.Now);
		private int SchreibeAZ(string strFeld, DateTime jetzt)
		{
			int f = CodeBase.d4field(dat, strFeld);
			if (f != 0)
			{
				uint u = (uint)(jetzt - new DateTime(1992, 1, 1)).TotalSeconds;
				CodeBase.f4assign(f, new string(new[] { (char)(u & 0xFF), (char)((u >> 8) & 0xFF), (char)((u >> 16) & 0xFF), (char)(u >> 24) }));
			}
			return 0;
		}
		public uint GetAZ()
		{
			string s = CodeBase.f4str(Feld("AZ"));
			return (uint)(s[0] & 0xFF) | (uint)(s[1] & 0xFF) << 8 | (uint)(s[2] & 0xFF) << 16 | (uint)(s[3] & 0xFF) << 24;
		}
		/// <summary>
		/// The stamp is taken from the clock whenever it is written, so switching between the
		/// multi-user mode (true) and the single-user mode (false) needs no counter to be read.
		/// </summary>
		public bool SetAutoAZ(bool bAutoAZ)
		{
			return true;
		}
	}
}
