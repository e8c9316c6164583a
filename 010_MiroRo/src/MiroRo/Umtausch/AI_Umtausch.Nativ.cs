using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using MiroRo.Verkauf;

namespace MiroRo.Umtausch
{
	/// <summary>
	/// A return (exchange) is one piece in RCKNAHME: the fields of a sale (AI_Verkauf) with
	/// FILIALE the selling and RUECKFIL the taking-back branch (whose stock gets the piece),
	/// V_DATUM the day of the sale, VERK_ID the sale it belongs to, REKLAM_NR, VKSTORNO. The native
	/// object is a Beleg.
	/// </summary>
	partial class AI_Umtausch
	{
		internal unsafe DBSatz Satz => Nativ.Objekt<Beleg>(this.m_pUmtausch)?.Satz;

		public unsafe void kbt()
		{
			Nativ.Freigeben(this.m_pUmtausch);
			this.m_pUmtausch = null;
		}

		public unsafe AI_Umtausch()
		{
			this.m_pUmtausch = Nativ.Zeiger<CAI_Umtausch>(new Beleg(new DBSatz("rcknahme")));
		}

		/// <summary>
		/// The return with this number (ID).
		/// </summary>
		public unsafe AI_Umtausch(string strUmtNr)
		{
			DBSatz satz = string.IsNullOrEmpty(strUmtNr) ? null : DBSatz.Finde("rcknahme", s => DBSatz.GleicheNr(s.GetTrim("id", false), strUmtNr));
			this.m_pUmtausch = Nativ.Zeiger<CAI_Umtausch>(new Beleg(satz ?? new DBSatz("rcknahme")));
		}

		/// <summary>
		/// The return with this record number.
		/// </summary>
		public unsafe AI_Umtausch(int iIndex)
		{
			this.m_pUmtausch = Nativ.Zeiger<CAI_Umtausch>(new Beleg(Saetze.Nr("rcknahme", iIndex) ?? new DBSatz("rcknahme")));
		}

		private unsafe bool Setze(string strFeld, object wert, bool bWrite) => Satz != null && Satz.Set(strFeld, wert, bWrite);

		public unsafe int getVkStorno(bool bRefresh) => Satz == null ? 0 : Satz.GetInt("vkstorno", bRefresh);
		public unsafe bool setKasse(string strKasse, bool bWrite) => Setze("kasse", (strKasse ?? "").Trim(), bWrite);
		public unsafe bool setRedGPos(string strRedG, bool bWrite) => Setze("redgpos", (strRedG ?? "").Trim(), bWrite);
		public unsafe bool setRedGVorg(string strRedG, bool bWrite) => Setze("redgvorg", (strRedG ?? "").Trim(), bWrite);
		public unsafe bool setMeltatroUrsprungsfiliale(string strMeltatroUrsprungsfiliale, bool bWrite) => Setze("alt_fil1", (strMeltatroUrsprungsfiliale ?? "").Trim(), bWrite);
		public unsafe bool setVerkaufID(string strVerkID, bool bWrite) => Setze("verk_id", (strVerkID ?? "").Trim(), bWrite);
		public unsafe bool setReklamationNr(string strReklamNr, bool bWrite) => Setze("reklam_nr", (strReklamNr ?? "").Trim(), bWrite);

		/// <summary>
		/// Carries the prepared return out with the branch the piece came from (its alternative
		/// branch, ALT_FIL1); with bMitBuchen the piece goes back into stock.
		/// </summary>
		public unsafe bool durchfuehren(string strUrsprungsfiliale, bool bMitBuchen, bool bRefresh)
		{
			if (!string.IsNullOrEmpty(strUrsprungsfiliale))
				Setze("alt_fil1", strUrsprungsfiliale.Trim(), false);
			return durchfuehren(bMitBuchen);
		}

		/// <summary>
		/// Takes back the sale with this record number at the branch on the day.
		/// </summary>
		public unsafe bool durchfuehren(string rfStrDatum, string rfStrFiliale, int lSatzNrVerkauf, bool bRefresh)
		{
			using (AI_Verkauf verkauf = new AI_Verkauf(lSatzNrVerkauf))
				return durchfuehren(rfStrDatum, rfStrFiliale, verkauf, bRefresh);
		}

		/// <summary>
		/// Takes back the stored sale at the branch on the day (yyyyMMdd or dd.MM.yyyy; the time is
		/// now): a booked return of the same piece, prices and people, and the sale is marked
		/// exchanged. False for a sale not stored, cancelled or exchanged already, or an unknown branch.
		/// </summary>
		public unsafe bool durchfuehren(string rfStrDatum, string rfStrFiliale, MiroRo.Verkauf.AI_Verkauf rVerkauf, bool bRefresh)
		{
			DBSatz vk = rVerkauf.Satz;
			DateTime dt = Saetze.Datum(rfStrDatum);
			string strRueckFil = Saetze.FilialNr(rfStrFiliale);
			if (vk == null || !rVerkauf.istGueltig() || rVerkauf.IstUmgetauscht() || dt == DateTime.MinValue || strRueckFil == null)
				return false;
			DBSatz satz = new DBSatz("rcknahme");
			AI_Verkauf.Fuelle(satz, vk.GetTrim("iartnr", false), vk.GetInt("groesse", false), dt.Add(DateTime.Now.TimeOfDay), vk.GetTrim("filiale", false), vk.GetDouble("preis", false),
				vk.GetDouble("org_preis", false), vk.GetDouble("vkaktiv", false), vk.GetTrim("verkaufer", false), vk.GetTrim("kund_nr", false), vk.GetDouble("rabatt", false));
			foreach (string f in new[] { "ekb", "ekn" })
				satz.Set(f, vk.GetDouble(f, false), false);
			satz.Set("rueckfil", strRueckFil, false);
			satz.Set("v_datum", AI_Verkauf.Datum(vk), false);
			satz.Set("verk_id", vk.GetTrim("id", false), false);
			kbt();
			this.m_pUmtausch = Nativ.Zeiger<CAI_Umtausch>(new Beleg(satz));
			return durchfuehren(true) && rVerkauf.umtauschen();
		}

		/// <summary>
		/// Books a return that has no sale behind it and returns its number (ID); "" when it
		/// cannot be carried out (unknown branch, no article or size).
		/// </summary>
		public unsafe string durchfuehren_ohne_Verkauf(MiroRo.Umtausch.AI_Umtausch.RCK_VERKAUF Ruecknahme)
		{
			double dRabatt = 0;
			if (Ruecknahme.m_vRabatte != null)
				foreach (VERKAUF_RABATT r in Ruecknahme.m_vRabatte)
					dRabatt += r.m_dRabatt;
			DBSatz satz = new DBSatz("rcknahme");
			AI_Verkauf.Fuelle(satz, Ruecknahme.m_strIArtNr, Ruecknahme.m_iGrosseInGG, Ruecknahme.m_dtRckDatumZeit, Ruecknahme.m_strVkFiliale, Ruecknahme.m_dPreis, Ruecknahme.m_dSollPreis,
				Ruecknahme.m_dAktivPreis, Ruecknahme.m_strPersNr, Ruecknahme.m_strKundNr, dRabatt);
			satz.Set("rueckfil", Saetze.FilialNr(Ruecknahme.m_strRckFiliale) ?? (Ruecknahme.m_strRckFiliale ?? "").Trim(), false);
			satz.Set("v_datum", Ruecknahme.m_dtVkDatumZeit.Date, false);
			kbt();
			this.m_pUmtausch = Nativ.Zeiger<CAI_Umtausch>(new Beleg(satz));
			return durchfuehren(true) ? satz.GetTrim("id", false) : string.Empty;
		}
	}
}
