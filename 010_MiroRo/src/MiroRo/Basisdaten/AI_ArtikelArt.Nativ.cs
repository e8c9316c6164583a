using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_ArtikelArt
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pArtikelArt);
		public unsafe AI_ArtikelArt()
		{
			this.m_pArtikelArt = Nativ.Zeiger<CAI_ArtikelArt>(new DBSatz("arti_art"));
		}
		public unsafe void ReleaseNative()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pArtikelArt);
			this.m_pArtikelArt = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_ArtikelArt[] getObjList(bool bRefresh)
		{
			List<DBSatz> l = new List<DBSatz>(Module1.Liste(Module1.ArtikelArtColl(), bRefresh));
			MiroRo.Basisdaten.AI_ArtikelArt[] a = new MiroRo.Basisdaten.AI_ArtikelArt[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_ArtikelArt(Nativ.Zeiger<CAI_ArtikelArt>(l[i]));
			return a;
		}
		/// <summary>
		/// The text as its field holds it (padded to the field width; the callers trim it), cut
		/// to iLen characters where iLen is not negative.
		/// </summary>
		public unsafe string getText(bool bRefresh, int iLen)
		{
			string s = Satz.GetStr("text", bRefresh);
			return iLen >= 0 && s.Length > iLen ? s.Substring(0, iLen) : s;
		}
		public unsafe static string getText(int lNo, bool bRefresh)
		{
			using (MiroRo.Basisdaten.AI_ArtikelArt a = getObject(lNo, bRefresh))
				return a.istGueltig() ? a.getText(false, -1) : "";
		}
		public unsafe int getMWST(bool bRefresh) => Satz.GetInt("mwst", bRefresh);
		public unsafe int getEtArt(bool bRefresh) => Satz.GetInt("etart", bRefresh);
		public unsafe double getAufschlag(bool bRefresh) => Satz.GetDouble("aufschlag", bRefresh);
		public unsafe char getBuchen(bool bRefresh) => Satz.GetZeichen("buchen", bRefresh);
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		/// <summary>
		/// ARTI_ART has no number field: the kind is its record number.
		/// </summary>
		public unsafe int getNr() => Satz.SatzNr;
	}
}
