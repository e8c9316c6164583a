using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Filter
{
	/// <summary>
	/// The native half of the article filter: the criteria and combination of the last
	/// erzeugeFilter or filterArtikel with criteria, which filterArtikel(strNr, null) tests again.
	/// </summary>
	partial class AI_Filter
	{
		private unsafe FilterZustand Zustand => Nativ.Objekt<FilterZustand>(this.m_pFilter);

		public unsafe AI_Filter()
		{
			this.m_pFilter = Nativ.Zeiger<CAI_Filter>(new FilterZustand());
		}
		public unsafe void ReleaseNative()
		{
			Nativ.Freigeben(this.m_pFilter);
			this.m_pFilter = null;
		}
		public unsafe bool getLogischOR(bool bRefresh) => Zustand.bOR;
		/// <summary>
		/// The articles the criteria give (all of them, or with bOR any), in the order of ARTIKEL;
		/// true when the run was not cancelled in the wait window.
		/// </summary>
		public unsafe bool erzeugeFilter(out MiroRo.Filter.AI_Filter.FILTER[] rfFilter, bool bOR, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, System.Windows.Forms.IWin32Window rfParentWnd)
		{
			Zustand.bOR = bOR;
			Zustand.Infos = infos;
			bool bAbbruch;
			rfFilter = ArtikelFilter.Erzeuge(bOR, infos, bMitSet, bShowWaitWindow, rfParentWnd, out bAbbruch);
			return !bAbbruch;
		}
		public unsafe bool erzeugeFilter(out MiroRo.Filter.AI_Filter.FILTER[] rfFilter, bool bOR, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, object p5)
		{
			return erzeugeFilter(out rfFilter, bOR, infos, bMitSet, bShowWaitWindow, p5 as System.Windows.Forms.IWin32Window);
		}
		/// <summary>
		/// Whether the article (internal number) passes the criteria kept from the last call that
		/// gave some; the second argument is null at every call site.
		/// </summary>
		public unsafe bool filterArtikel(string strNr, object p1)
		{
			return ArtikelFilter.PasstArtikel(strNr, Zustand.bOR, Zustand.Infos, false);
		}
		public unsafe bool filterArtikel(string strNr, bool bLogischOR, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, object p4)
		{
			if (bMitSet)
				throw new NotImplementedException("AI_Filter.filterArtikel(bMitSet)");
			Zustand.bOR = bLogischOR;
			Zustand.Infos = infos;
			return filterArtikel(strNr, p4);
		}
	}
}
