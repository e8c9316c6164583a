using System;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.InteropServices;
using TaldeVik;

/// <summary>
/// An object of the native half that keeps one handle for all pointers to it while it lives.
/// </summary>
internal abstract class NativObjekt
{
	private GCHandle m_Handle;

	/// <summary>
	/// Held by a cached list: its handle lives as long as the list.
	/// </summary>
	public bool Gecacht;

	public IntPtr Handle
	{
		get
		{
			if (!m_Handle.IsAllocated)
				m_Handle = GCHandle.Alloc(this);
			return GCHandle.ToIntPtr(m_Handle);
		}
	}

	public void FreigebenHandle()
	{
		if (m_Handle.IsAllocated)
			m_Handle.Free();
	}
}

/// <summary>
/// The native object of a record class: one record of a dBase table, its fields as the table holds
/// them (the DBF text of each field), read and written through 003's DBDatei. A new record (SatzNr
/// 0) keeps what is set until Einfuegen appends it.
/// </summary>
internal sealed class DBSatz : NativObjekt
{
	public readonly string Tabelle;
	public int SatzNr;
	private readonly Dictionary<string, string> m_Werte = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
	private readonly Dictionary<string, object> m_Offen = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
	public DBSatz(string strTabelle)
	{
		Tabelle = strTabelle;
	}

	/// <summary>
	/// The record the table stands on.
	/// </summary>
	public static DBSatz Aus(DBDatei db, string strTabelle)
	{
		DBSatz satz = new DBSatz(strTabelle);
		satz.Uebernimm(db);
		return satz;
	}

	public bool IstGueltig => SatzNr > 0;

	/// <summary>
	/// The names of the fields read (in table order) or set.
	/// </summary>
	public IEnumerable<string> Felder => m_Werte.Keys;

	/// <summary>
	/// Forgets the record: no values, not in the table (as a new DBSatz).
	/// </summary>
	public void Leere()
	{
		m_Werte.Clear();
		m_Offen.Clear();
		SatzNr = 0;
	}

	/// <summary>
	/// Orders two records by a field holding a number (numbers before other text).
	/// </summary>
	public static int VergleicheNr(DBSatz x, DBSatz y, string strFeld)
	{
		double dx, dy;
		bool bx = double.TryParse(x.GetTrim(strFeld, false), NumberStyles.Float, CultureInfo.InvariantCulture, out dx);
		bool by = double.TryParse(y.GetTrim(strFeld, false), NumberStyles.Float, CultureInfo.InvariantCulture, out dy);
		if (bx && by)
			return dx.CompareTo(dy);
		if (bx != by)
			return bx ? -1 : 1;
		return string.CompareOrdinal(x.GetTrim(strFeld, false), y.GetTrim(strFeld, false));
	}

	/// <summary>
	/// The table, shared, with its index tags or (bIndex false) without them.
	/// </summary>
	public static DBDatei Oeffne(string strTabelle, bool bIndex = true)
	{
		DBDatei db = new DBDatei();
		if (db.OpenDatei(strTabelle, DBDatei.SHARED, bIndex) != DBCode.__r4success)
		{
			db.Dispose();
			throw new ApplicationException("Datei \"" + strTabelle + "\" kann nicht geöffnet werden !");
		}
		return db;
	}

	/// <summary>
	/// The first record of the table (not deleted) that meets the condition; null when none does.
	/// </summary>
	public static DBSatz Finde(string strTabelle, Predicate<DBSatz> bedingung)
	{
		using (DBDatei db = Oeffne(strTabelle))
		{
			db.select();
			for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
			{
				DBSatz satz = Aus(db, strTabelle);
				if (bedingung(satz))
					return satz;
			}
		}
		return null;
	}

	/// <summary>
	/// The record the index tag finds for the key (not deleted); null when there is none.
	/// </summary>
	public static DBSatz SucheIndex(string strTabelle, string strTag, string strSchluessel)
	{
		using (DBDatei db = Oeffne(strTabelle))
		{
			if (db.select(strTag) != DBCode.__r4success || db.HISSeek(strSchluessel, true) != DBCode.__r4success)
				return null;
			return Aus(db, strTabelle);
		}
	}

	/// <summary>
	/// Two numbers as the tables keep them: equal as numbers ("001" and "1"), else as trimmed text.
	/// </summary>
	public static bool GleicheNr(string a, string b)
	{
		long la, lb;
		a = (a ?? "").Trim();
		b = (b ?? "").Trim();
		if (long.TryParse(a, out la) && long.TryParse(b, out lb))
			return la == lb;
		return string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
	}

	public void Uebernimm(DBDatei db)
	{
		m_Werte.Clear();
		m_Offen.Clear();
		for (int j = 1; j <= db.numFields(); j++)
		{
			string strTyp;
			m_Werte[db.GetFeldName(j, out strTyp)] = db.GetStr(j);
		}
		SatzNr = db.recNo();
	}

	/// <summary>
	/// Reads the record afresh from the table (a record not yet in the table keeps its values).
	/// </summary>
	public void Aktualisiere()
	{
		if (SatzNr <= 0)
			return;
		using (DBDatei db = Oeffne(Tabelle))
		{
			db.go(SatzNr);
			Uebernimm(db);
		}
	}

	private string Roh(string strFeld, bool bRefresh)
	{
		if (bRefresh)
			Aktualisiere();
		string s;
		return m_Werte.TryGetValue(strFeld, out s) ? s : "";
	}

	public string GetStr(string strFeld, bool bRefresh) => Roh(strFeld, bRefresh);
	public string GetTrim(string strFeld, bool bRefresh) => Roh(strFeld, bRefresh).Trim();
	public double GetDouble(string strFeld, bool bRefresh)
	{
		double d;
		return double.TryParse(Roh(strFeld, bRefresh).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? d : 0.0;
	}
	public int GetInt(string strFeld, bool bRefresh) => (int)GetDouble(strFeld, bRefresh);
	public bool GetBool(string strFeld, bool bRefresh)
	{
		string s = Roh(strFeld, bRefresh).Trim().ToUpperInvariant();
		return s == "T" || s == "Y";
	}
	/// <summary>
	/// An empty date gives DateTime.MinValue.
	/// </summary>
	public DateTime GetDatum(string strFeld, bool bRefresh)
	{
		DateTime dt;
		return DateTime.TryParseExact(Roh(strFeld, bRefresh).Trim(), "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out dt) ? dt : DateTime.MinValue;
	}

	/// <summary>
	/// Sets the field; with bWrite a record of the table is written back at once (a new record
	/// waits for Einfuegen). False when the table could not be written.
	/// </summary>
	public bool Set(string strFeld, object wert, bool bWrite)
	{
		m_Offen[strFeld] = wert;
		m_Werte[strFeld] = Text(wert);
		return !bWrite || SatzNr <= 0 || Schreibe();
	}

	private static string Text(object wert)
	{
		if (wert is DateTime)
			return (DateTime)wert == DateTime.MinValue ? "" : ((DateTime)wert).ToString("yyyyMMdd", CultureInfo.InvariantCulture);
		if (wert is bool)
			return (bool)wert ? "T" : "F";
		if (wert is IFormattable)
			return ((IFormattable)wert).ToString(null, CultureInfo.InvariantCulture);
		return wert == null ? "" : wert.ToString();
	}

	private static void Put(DBDatei db, string strFeld, object wert)
	{
		if (wert is DateTime)
			db.PutDatum(strFeld, (DateTime)wert);
		else if (wert is bool)
			db.Put(strFeld, (bool)wert);
		else if (wert is int || wert is short || wert is byte || wert is char)
			db.Put(strFeld, Convert.ToInt32(wert));
		else if (wert is IConvertible && !(wert is string))
			db.Put(strFeld, Convert.ToDouble(wert, CultureInfo.InvariantCulture));
		else
			db.Put(strFeld, wert == null ? "" : wert.ToString());
	}

	/// <summary>
	/// Writes the values set since the last read into the table's record.
	/// </summary>
	public bool Schreibe()
	{
		if (SatzNr <= 0)
			return false;
		using (DBDatei db = Oeffne(Tabelle))
		{
			if (db.go(SatzNr) != DBCode.__r4success || !db.HISLock())
				return false;
			foreach (KeyValuePair<string, object> kv in m_Offen)
				Put(db, kv.Key, kv.Value);
			db.SchreibeAZ();
			db.flush();
			db.unlock();
			Uebernimm(db);
		}
		return true;
	}

	/// <summary>
	/// Appends the record with the values set so far.
	/// </summary>
	public bool Einfuegen()
	{
		using (DBDatei db = Oeffne(Tabelle))
		{
			if (db.NeuAppend() != DBCode.__r4success)
				return false;
			foreach (KeyValuePair<string, object> kv in m_Offen)
				Put(db, kv.Key, kv.Value);
			db.flush();
			db.unlock();
			Uebernimm(db);
		}
		return true;
	}

	/// <summary>
	/// Deletes the table's record (LoeschSatz: blanked and marked).
	/// </summary>
	public bool Loesche()
	{
		if (SatzNr <= 0)
			return false;
		using (DBDatei db = Oeffne(Tabelle))
		{
			if (db.go(SatzNr) != DBCode.__r4success || !db.HISLock())
				return false;
			db.LoeschSatz();
			db.flush();
			db.unlock();
		}
		SatzNr = 0;
		return true;
	}
}

/// <summary>
/// A cached list of the records of one table (the native collections of Module1), loaded on first
/// use and again on a refresh; a record read again keeps its object and handle.
/// </summary>
internal sealed class DBSatzListe : NativObjekt
{
	public readonly string Tabelle;
	private List<DBSatz> m_Saetze;

	public DBSatzListe(string strTabelle)
	{
		Tabelle = strTabelle;
	}

	public List<DBSatz> Saetze(bool bRefresh)
	{
		if (m_Saetze == null || bRefresh)
			Lade();
		return m_Saetze;
	}

	public void Verwirf()
	{
		m_Saetze = null;
	}

	private void Lade()
	{
		Dictionary<int, DBSatz> alt = new Dictionary<int, DBSatz>();
		if (m_Saetze != null)
			foreach (DBSatz s in m_Saetze)
				alt[s.SatzNr] = s;
		List<DBSatz> neu = new List<DBSatz>();
		using (DBDatei db = DBSatz.Oeffne(Tabelle))
		{
			db.select();
			for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
			{
				DBSatz satz;
				if (alt.TryGetValue(db.recNo(), out satz))
					satz.Uebernimm(db);
				else
					satz = DBSatz.Aus(db, Tabelle);
				satz.Gecacht = true;
				neu.Add(satz);
			}
		}
		m_Saetze = neu;
	}

	public DBSatz Suche(Predicate<DBSatz> bedingung, bool bRefresh)
	{
		return Saetze(bRefresh).Find(bedingung);
	}

	/// <summary>
	/// The record whose field holds the number (a number field or a text field with digits).
	/// </summary>
	public DBSatz SucheNr(string strFeld, int iNr, bool bRefresh)
	{
		return Suche(s => s.GetTrim(strFeld, false) != "" && s.GetInt(strFeld, false) == iNr, bRefresh);
	}

	/// <summary>
	/// By number where strNr is one (so "1" finds "001"), else by the text.
	/// </summary>
	public DBSatz SucheNrText(string strFeld, string strNr, bool bRefresh)
	{
		int iNr;
		return int.TryParse((strNr ?? "").Trim(), out iNr) ? SucheNr(strFeld, iNr, bRefresh) : SucheText(strFeld, strNr, bRefresh);
	}

	public DBSatz SucheText(string strFeld, string strWert, bool bRefresh)
	{
		return Suche(s => string.Equals(s.GetTrim(strFeld, false), (strWert ?? "").Trim(), StringComparison.OrdinalIgnoreCase), bRefresh);
	}
}
