using System;

/// <summary>
/// The native object of a sale or return: its record (VERKAUF or RCKNAHME, one piece each) and
/// whether it was carried out; a record read from the table counts as carried out.
/// </summary>
internal sealed class Beleg : NativObjekt
{
	public DBSatz Satz;
	public bool Durchgefuehrt;

	public Beleg(DBSatz satz)
	{
		Satz = satz;
		Durchgefuehrt = satz.IstGueltig;
	}

	/// <summary>
	/// The branch whose stock the piece belongs to: the return branch (RUECKFIL) of a return
	/// when it has one, else the branch (FILIALE).
	/// </summary>
	public string BestandsFiliale => Satz.GetTrim("rueckfil", false) != "" ? Satz.GetTrim("rueckfil", false) : Satz.GetTrim("filiale", false);

	/// <summary>
	/// Moves the piece's stock by iMenge (1 back in, -1 out).
	/// </summary>
	public bool BucheBestand(int iMenge) => Bestand.Buche(Satz.GetTrim("iartnr", false), BestandsFiliale, Satz.GetInt("groesse", false), iMenge);

	/// <summary>
	/// Sets a field; a record of the table is written at once when bWrite.
	/// </summary>
	public bool Setze(string strFeld, object wert, bool bWrite) => Satz.Set(strFeld, wert, bWrite);

	/// <summary>
	/// Writes a new record with the next number (ID), or the changes of a stored one.
	/// </summary>
	public bool Speichere()
	{
		if (Satz.IstGueltig)
			return Satz.Schreibe();
		if (Satz.GetTrim("id", false) == "")
			Satz.Set("id", Saetze.NaechsteNr(Satz.Tabelle, "id"), false);
		return Satz.Einfuegen();
	}
}

internal static unsafe partial class Module1
{
	private static Beleg B(void* p) => Nativ.Objekt<Beleg>(p);

	// The sale (VERKAUF): one record per piece sold, its stock booked when GEBUCHT.

	/// <summary>
	/// Carries the sale out: it needs an article, a known branch and a size.
	/// </summary>
	public static bool ffe(CAI_Verkauf* m_pVerkauf)
	{
		Beleg b = B(m_pVerkauf);
		if (b == null)
			return false;
		if (!b.Durchgefuehrt)
			b.Durchgefuehrt = b.Satz.GetTrim("iartnr", false) != "" && b.Satz.GetInt("groesse", false) >= 1 && Saetze.FilialNr(b.Satz.GetTrim("filiale", false)) != null;
		return b.Durchgefuehrt;
	}
	public static bool ffd(CAI_Verkauf* m_pVerkauf) => B(m_pVerkauf) != null && B(m_pVerkauf).Durchgefuehrt;
	public static bool ffc(CAI_Verkauf* m_pVerkauf) => B(m_pVerkauf) != null && B(m_pVerkauf).Satz.IstGueltig;
	public static bool ffb(CAI_Verkauf* m_pVerkauf) => ffc(m_pVerkauf) && B(m_pVerkauf).Satz.GetBool("gebucht", false);
	public static bool ffa(CAI_Verkauf* m_pVerkauf) => ffc(m_pVerkauf) && B(m_pVerkauf).Satz.GetBool("umtausch", false);
	public static bool fez(CAI_Verkauf* m_pVerkauf) => ffc(m_pVerkauf) && B(m_pVerkauf).Satz.GetBool("reklamiert", false);
	public static bool fex(CAI_Verkauf* m_pVerkauf) => ffc(m_pVerkauf) && !B(m_pVerkauf).Satz.GetBool("storno", false);
	public static NativeChar* fey(CAI_Verkauf* m_pVerkauf) => (NativeChar*)Nativ.Text(B(m_pVerkauf) == null ? "" : B(m_pVerkauf).Satz.GetTrim("filiale", false));
	public static int few(CAI_Verkauf* m_pVerkauf) => B(m_pVerkauf) == null ? 0 : B(m_pVerkauf).Satz.SatzNr;

	private static bool Setze(CAI_Verkauf* p, string strFeld, object wert, bool bWrite) => B(p) != null && B(p).Setze(strFeld, wert, bWrite);
	public static bool jka(CAI_Verkauf* m_pVerkauf, double dVkAktiv) => Setze(m_pVerkauf, "vkaktiv", dVkAktiv, true);
	public static bool jjz(CAI_Verkauf* m_pVerkauf, double dEKB) => Setze(m_pVerkauf, "ekb", dEKB, true);
	public static bool jjy(CAI_Verkauf* m_pVerkauf, double dEKN) => Setze(m_pVerkauf, "ekn", dEKN, true);
	public static bool jjx(CAI_Verkauf* m_pVerkauf, int lKK, bool bWrite) => Setze(m_pVerkauf, "kred_karte", lKK, bWrite);
	public static bool jjv(CAI_Verkauf* m_pVerkauf, uint ulBelegNr, bool bWrite) => Setze(m_pVerkauf, "belegnr", (double)ulBelegNr, bWrite);
	public static bool jju(CAI_Verkauf* m_pVerkauf, int iBelegPos, bool bWrite) => Setze(m_pVerkauf, "pos", iBelegPos, bWrite);
	public static bool jjq(CAI_Verkauf* m_pVerkauf, double dPraemie) => Setze(m_pVerkauf, "praemie", dPraemie, true);
	public static bool jjp(CAI_Verkauf* m_pVerkauf, double dPraemie) => Setze(m_pVerkauf, "mpraemie", dPraemie, true);
	public static bool jjo(CAI_Verkauf* m_pVerkauf, double dPraemie, bool bWrite) => Setze(m_pVerkauf, "praem_kas", dPraemie, bWrite);
	public static bool jjn(CAI_Verkauf* m_pVerkauf, bool bReklamiert, bool bWrite) => Setze(m_pVerkauf, "reklamiert", bReklamiert, bWrite);

	/// <summary>
	/// Marks the stored sale as exchanged.
	/// </summary>
	public static bool jjm(CAI_Verkauf* m_pVerkauf) => ffc(m_pVerkauf) && B(m_pVerkauf).Setze("umtausch", true, true);

	/// <summary>
	/// Writes the carried-out sale (a stored one is overwritten) and, with bMitBuchen, books it.
	/// </summary>
	public static bool jjl(CAI_Verkauf* m_pVerkauf, bool bMitBuchen)
	{
		if (!ffd(m_pVerkauf) || !B(m_pVerkauf).Speichere())
			return false;
		return !bMitBuchen || jjk(m_pVerkauf);
	}

	/// <summary>
	/// Books the stored sale: one piece leaves the branch's stock.
	/// </summary>
	public static bool jjk(CAI_Verkauf* m_pVerkauf)
	{
		if (!ffc(m_pVerkauf))
			return false;
		Beleg b = B(m_pVerkauf);
		if (b.Satz.GetBool("gebucht", false))
			return true;
		return b.BucheBestand(-1) && b.Setze("gebucht", true, true);
	}

	/// <summary>
	/// Marks the stored sale cancelled for the evaluations; it stays booked.
	/// </summary>
	public static bool jjj(CAI_Verkauf* m_pVerkauf) => ffc(m_pVerkauf) && B(m_pVerkauf).Setze("storno", true, true);

	/// <summary>
	/// Cancels the sale as if it never happened: a booked piece goes back into stock and the
	/// record is deleted.
	/// </summary>
	public static bool jji(CAI_Verkauf* m_pVerkauf) => jjh(m_pVerkauf, true);

	/// <summary>
	/// Deletes the stored sale; with bMitBuchen a booked piece goes back into stock.
	/// </summary>
	public static bool jjh(CAI_Verkauf* m_pVerkauf, bool bMitBuchen)
	{
		if (!ffc(m_pVerkauf))
			return false;
		Beleg b = B(m_pVerkauf);
		if (bMitBuchen && b.Satz.GetBool("gebucht", false) && !b.BucheBestand(1))
			return false;
		return b.Satz.Loesche();
	}

	/// <summary>
	/// Books the sale back (the piece returns to stock) and marks it cancelled; the record stays.
	/// </summary>
	public static bool jjg(CAI_Verkauf* m_pVerkauf)
	{
		if (!ffb(m_pVerkauf))
			return false;
		Beleg b = B(m_pVerkauf);
		if (!b.BucheBestand(1))
			return false;
		b.Satz.Set("gebucht", false, false);
		b.Satz.Set("storno", true, false);
		return b.Satz.Schreibe();
	}

	// The return (RCKNAHME): one record per piece taken back, its stock booked when GEBUCHT.

	public static bool fep(CAI_Umtausch* m_pUmtausch) => feq(m_pUmtausch) && B(m_pUmtausch).Satz.GetBool("gebucht", false);
	public static bool feq(CAI_Umtausch* m_pUmtausch) => B(m_pUmtausch) != null && B(m_pUmtausch).Satz.IstGueltig;
	public static bool fer(CAI_Umtausch* m_pUmtausch) => B(m_pUmtausch) != null && B(m_pUmtausch).Durchgefuehrt;

	/// <summary>
	/// Cancels the return: a booked piece leaves stock again, its sale is no longer exchanged,
	/// and the record is deleted.
	/// </summary>
	public static bool fes(CAI_Umtausch* m_pUmtausch)
	{
		if (!feq(m_pUmtausch))
			return false;
		Beleg b = B(m_pUmtausch);
		if (b.Satz.GetBool("gebucht", false) && !b.BucheBestand(-1))
			return false;
		string strVerkId = b.Satz.GetTrim("verk_id", false);
		if (strVerkId != "")
		{
			DBSatz verkauf = DBSatz.Finde("verkauf", s => s.GetTrim("id", false) == strVerkId);
			if (verkauf != null)
				verkauf.Set("umtausch", false, true);
		}
		return b.Satz.Loesche();
	}

	/// <summary>
	/// Carries the return out: a new record (it needs an article, a size and a known branch) is
	/// written with the next number; with bMitBuchen the piece goes back into stock.
	/// </summary>
	public static bool fet(CAI_Umtausch* m_pUmtausch, bool bMitBuchen)
	{
		Beleg b = B(m_pUmtausch);
		if (b == null)
			return false;
		if (!b.Satz.IstGueltig)
		{
			if (b.Satz.GetTrim("iartnr", false) == "" || b.Satz.GetInt("groesse", false) < 1 || Saetze.FilialNr(b.BestandsFiliale) == null || !b.Speichere())
				return false;
			b.Durchgefuehrt = true;
		}
		if (!bMitBuchen || b.Satz.GetBool("gebucht", false))
			return true;
		return b.BucheBestand(1) && b.Setze("gebucht", true, true);
	}

	private static bool Setze(CAI_Umtausch* p, string strFeld, object wert, bool bWrite) => B(p) != null && B(p).Setze(strFeld, wert, bWrite);
	public static bool jin(CAI_Umtausch* m_pUmtausch, int iVkStrorno, bool bWrite) => Setze(m_pUmtausch, "vkstorno", iVkStrorno, bWrite);
	public static bool jiq(CAI_Umtausch* m_pUmtausch, double dPraemie, bool bWrite) => Setze(m_pUmtausch, "praem_kas", dPraemie, bWrite);
	public static bool jir(CAI_Umtausch* m_pUmtausch, double dPraemie) => Setze(m_pUmtausch, "mpraemie", dPraemie, true);
	public static bool jis(CAI_Umtausch* m_pUmtausch, double dPraemie) => Setze(m_pUmtausch, "praemie", dPraemie, true);
	public static bool jiw(CAI_Umtausch* m_pUmtausch, int lKK, bool bWrite) => Setze(m_pUmtausch, "kred_karte", lKK, bWrite);
	public static bool jix(CAI_Umtausch* m_pUmtausch, int iBelegPos, bool bWrite) => Setze(m_pUmtausch, "pos", iBelegPos, bWrite);
	public static bool jiy(CAI_Umtausch* m_pUmtausch, uint ulBelegNr, bool bWrite) => Setze(m_pUmtausch, "belegnr", (double)ulBelegNr, bWrite);
	public static NativeChar* jjc(CAI_Umtausch* m_pUmtausch, bool bRefresh) => (NativeChar*)Nativ.Text(B(m_pUmtausch) == null ? "" : B(m_pUmtausch).Satz.GetTrim("reklam_nr", bRefresh));
	public static NativeChar* jjd(CAI_Umtausch* m_pUmtausch, bool bRefresh) => (NativeChar*)Nativ.Text(B(m_pUmtausch) == null ? "" : B(m_pUmtausch).Satz.GetTrim("verk_id", bRefresh));
}
