using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Filter
{
	/// <summary>
	/// The native half of a saved article filter: its record in FILTER (ID, ODER) and its criteria
	/// in FILTELEM (see ArtikelFilter), tested as AI_Filter tests them.
	/// </summary>
	partial class AI_FilterXt
	{
		private unsafe FilterZustand Zustand => Nativ.Objekt<FilterZustand>(this.m_pFilter);

		public unsafe AI_FilterXt()
		{
			this.m_pFilter = Nativ.Zeiger<CAI_FilterXT>(new FilterZustand());
		}
		/// <summary>
		/// The saved filter lID, with its criteria when bWithLoadElem (else read on first use).
		/// </summary>
		public AI_FilterXt(int lID, bool bRefresh) : this()
		{
			load(lID, bRefresh);
		}
		public unsafe void ReleaseNative()
		{
			Nativ.Freigeben(this.m_pFilter);
			this.m_pFilter = null;
		}
		public unsafe bool load(int lID, bool bRefresh)
		{
			FilterZustand z = Zustand;
			z.Satz = ArtikelFilter.FilterSatz(lID);
			z.ID = z.Satz == null ? 0 : lID;
			z.bOR = z.Satz != null && z.Satz.GetBool("oder", false);
			z.Infos = z.Satz != null && bRefresh ? ArtikelFilter.LadeElemente(lID) : null;
			return z.Satz != null;
		}
		private unsafe AI_Filter.INFO_STRUCT[] Infos
		{
			get
			{
				FilterZustand z = Zustand;
				if (z.Infos == null)
					z.Infos = z.ID > 0 ? ArtikelFilter.LadeElemente(z.ID) : new AI_Filter.INFO_STRUCT[0];
				return z.Infos;
			}
		}
		public unsafe bool getLogischOR(bool bRefresh)
		{
			if (bRefresh && Zustand.Satz != null)
				Zustand.bOR = Zustand.Satz.GetBool("oder", true);
			return Zustand.bOR;
		}
		/// <summary>
		/// Sets how the criteria combine; with bWrite a saved filter keeps it (ODER).
		/// </summary>
		public unsafe bool setLogischOR(bool bLogischOR, bool bWrite)
		{
			Zustand.bOR = bLogischOR;
			return Zustand.Satz == null || Zustand.Satz.Set("oder", bLogischOR, bWrite);
		}
		public unsafe bool erzeugeFilter(out MiroRo.Filter.AI_Filter.FILTER[] rfFilter, bool bOR, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, System.Windows.Forms.IWin32Window rfParentWnd)
		{
			bool bAbbruch;
			rfFilter = ArtikelFilter.Erzeuge(bOR, infos, bMitSet, bShowWaitWindow, rfParentWnd, out bAbbruch);
			return !bAbbruch;
		}
		public unsafe bool erzeugeFilter(MiroRo.Filter.AI_Filter.FILTER[]* rfFilter, bool bOR, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, System.Windows.Forms.IWin32Window rfParentWnd)
		{
			AI_Filter.FILTER[] v;
			bool b = erzeugeFilter(out v, bOR, infos, bMitSet, bShowWaitWindow, rfParentWnd);
			*rfFilter = v;
			return b;
		}
		public unsafe bool erzeugeFilter(out MiroRo.Filter.AI_Filter.FILTER[] rfFilter, bool bOR, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, object p5)
		{
			return erzeugeFilter(out rfFilter, bOR, infos, bMitSet, bShowWaitWindow, p5 as System.Windows.Forms.IWin32Window);
		}
		public unsafe bool erzeugeFilter(MiroRo.Filter.AI_Filter.FILTER[]* rfFilter, bool bOR, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, object p5)
		{
			return erzeugeFilter(rfFilter, bOR, infos, bMitSet, bShowWaitWindow, p5 as System.Windows.Forms.IWin32Window);
		}
		/// <summary>
		/// Whether the article (internal number) passes the saved criteria; bIgnoreFil leaves the
		/// branch and company criteria out. The third argument is null at every call site.
		/// </summary>
		public unsafe bool filterArtikel(string rfStrNr, bool bIgnoreFil, object p2)
		{
			return ArtikelFilter.PasstArtikel(rfStrNr, Zustand.bOR, Infos, bIgnoreFil);
		}
		/// <summary>
		/// Deletes the saved filter and its criteria.
		/// </summary>
		public unsafe bool deleteRec()
		{
			FilterZustand z = Zustand;
			if (z.Satz == null || !z.Satz.IstGueltig)
				return false;
			int iID = z.ID;
			bool b = true;
			foreach (DBSatz e in MiroRo.Artikel.ArtikelTabellen.Alle("filtelem", db => db.GetInt("ID") == iID))
				b &= e.Loesche();
			b &= z.Satz.Loesche();
			z.ID = 0;
			z.Infos = null;
			return b;
		}
		/// <summary>
		/// The branches the filter covers (all when it names none).
		/// </summary>
		public unsafe string[] getFilialen() => ArtikelFilter.Filialen(Infos);
		public unsafe MiroRo.Filter.AI_Filter.INFO_STRUCT[] getFilterInfos() => Infos;
	}
}
