using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Filter
{
	partial class AI_Filter
	{
		public unsafe void ReleaseNative()
		{
			Nativ.Freigeben(this.m_pFilter);
			this.m_pFilter = null;
		}
		public unsafe bool getLogischOR(bool bRefresh) => throw new NotImplementedException("AI_Filter.getLogischOR");
		public unsafe bool erzeugeFilter(out MiroRo.Filter.AI_Filter.FILTER[] rfFilter, bool bOR, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, object p5) => throw new NotImplementedException("AI_Filter.erzeugeFilter");
		public unsafe bool erzeugeFilter(out MiroRo.Filter.AI_Filter.FILTER[] rfFilter, bool bRefresh, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, System.Windows.Forms.IWin32Window rfParentWnd) => throw new NotImplementedException("AI_Filter.erzeugeFilter");
		public unsafe bool filterArtikel(string strNr, object p1) => throw new NotImplementedException("AI_Filter.filterArtikel");
		public unsafe bool filterArtikel(string strNr, bool bLogischOR, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, object p4) => throw new NotImplementedException("AI_Filter.filterArtikel");
	

	}
}
