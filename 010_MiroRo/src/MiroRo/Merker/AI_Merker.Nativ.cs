using System;
using System.Collections;
using System.Collections.Generic;
using HisUsr;
using MiroRo.Artikel;
using TaldeVik;

namespace MiroRo.Merker
{
	/// <summary>
	/// The native half of an article marker list, laid out as the customer markers KMERKER and
	/// KMERKELE: MERKER (ID zero-padded to its width, NAME, TEXT, BENUTZER, ANZ_ART, ERFDAT) and
	/// one MERKELE record (ID, IARTNR) per article of the list.
	/// </summary>
	partial class AI_Merker
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pMerker);
		private string ID => Satz.GetTrim("id", false);

		public unsafe AI_Merker()
		{
			this.m_pMerker = Nativ.Zeiger<CAI_Merker>(new DBSatz("merker"));
		}
		/// <summary>
		/// The marker list with this number (invalid when there is none).
		/// </summary>
		public unsafe AI_Merker(int iMerkId)
		{
			DBSatz s = ArtikelTabellen.Erster("merker", db => db.GetInt("ID") == iMerkId && db.GetTrim("ID") != "");
			this.m_pMerker = Nativ.Zeiger<CAI_Merker>(s ?? new DBSatz("merker"));
		}
		public unsafe void ReleaseNative()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pMerker);
			this.m_pMerker = null;
		}
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		/// <summary>
		/// Whether the article (internal number) is on the list.
		/// </summary>
		public unsafe bool istElem(string strIArtNr)
		{
			if (!istGueltig())
				return false;
			string strID = ID;
			return ArtikelTabellen.Erster("merkele", db => DBSatz.GleicheNr(db.GetStr("ID"), strID) && DBSatz.GleicheNr(db.GetStr("IARTNR"), strIArtNr)) != null;
		}
		/// <summary>
		/// A new marker list with this name for the logged-on user; its number (the highest one
		/// plus 1), 0 when it could not be written.
		/// </summary>
		public unsafe static int insertObj(string strMerker, bool bRefresh)
		{
			int iMax = 0;
			foreach (DBSatz m in ArtikelTabellen.Alle("merker", db => true))
				iMax = Math.Max(iMax, m.GetInt("id", false));
			DBSatz s = new DBSatz("merker");
			s.Set("id", ArtikelTabellen.Nr("merker", "id", (iMax + 1).ToString()), false);
			s.Set("name", strMerker ?? "", false);
			s.Set("benutzer", Benutzer(), false);
			s.Set("anz_art", 0, false);
			s.Set("erfdat", DateTime.Today, false);
			return s.Einfuegen() ? iMax + 1 : 0;
		}
		private static string Benutzer()
		{
			int i = ((USR_User)USR_HisMandant.Exemplar()).GetId();
			return i > 0 ? i.ToString() : "";
		}
		public unsafe void setText(string strMerkerText)
		{
			if (istGueltig())
				Satz.Set("text", strMerkerText ?? "", true);
		}
		/// <summary>
		/// Puts the article (internal number) on the list once and counts it in ANZ_ART.
		/// </summary>
		public unsafe void insertArtikel(string strTemp)
		{
			if (!istGueltig() || (strTemp ?? "").Trim() == "" || istElem(strTemp))
				return;
			DBSatz e = new DBSatz("merkele");
			e.Set("id", ID, false);
			e.Set("iartnr", ArtikelTabellen.Nr("merkele", "iartnr", strTemp), false);
			if (e.Einfuegen())
				Satz.Set("anz_art", Satz.GetInt("anz_art", true) + 1, true);
		}
	}
}
