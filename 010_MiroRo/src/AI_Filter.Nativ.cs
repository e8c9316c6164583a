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
		public unsafe bool getLogischOR(bool bRefresh) => throw new NotImplementedException("AI_Filter.getLogischOR");  // AI_Filter.cs:113 CS1501
		public unsafe bool erzeugeFilter(out MiroRo.Filter.AI_Filter.FILTER[] rfFilter, bool bOR, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, object p5) => throw new NotImplementedException("AI_Filter.erzeugeFilter");  // AI_Filter.cs:123 CS1501
		public unsafe bool erzeugeFilter(out MiroRo.Filter.AI_Filter.FILTER[] rfFilter, bool bRefresh, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, System.Windows.Forms.IWin32Window rfParentWnd) => throw new NotImplementedException("AI_Filter.erzeugeFilter");  // AI_Filter.cs:142 CS1501
		public unsafe bool filterArtikel(string strNr, object p1) => throw new NotImplementedException("AI_Filter.filterArtikel");  // AI_Filter.cs:181 CS1501
		public unsafe bool filterArtikel(string strNr, bool bLogischOR, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, object p4) => throw new NotImplementedException("AI_Filter.filterArtikel");  // AI_Filter.cs:187 CS1501
	

	}
}
