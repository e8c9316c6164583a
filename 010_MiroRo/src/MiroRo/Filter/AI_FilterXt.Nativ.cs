using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Filter
{
	partial class AI_FilterXt
	{
		public unsafe bool load(int lID, bool bRefresh) => throw new NotImplementedException("AI_FilterXt.load");  // AI_FilterXt.cs:17 CS1501
		public unsafe bool getLogischOR(bool bRefresh) => throw new NotImplementedException("AI_FilterXt.getLogischOR");  // AI_FilterXt.cs:26 CS1501
		public unsafe bool setLogischOR(bool bLogischOR, bool bWrite) => throw new NotImplementedException("AI_FilterXt.setLogischOR");  // AI_FilterXt.cs:35 CS1501
		public unsafe bool erzeugeFilter(out MiroRo.Filter.AI_Filter.FILTER[] rfFilter, bool bOR, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, object p5) => throw new NotImplementedException("AI_FilterXt.erzeugeFilter");  // AI_FilterXt.cs:45 CS1501
		public unsafe bool erzeugeFilter(MiroRo.Filter.AI_Filter.FILTER[]* rfFilter, bool bOR, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, object p5) => throw new NotImplementedException("AI_FilterXt.erzeugeFilter");  // AI_FilterXt.cs:55 CS1501
		public unsafe bool erzeugeFilter(out MiroRo.Filter.AI_Filter.FILTER[] rfFilter, bool bRefresh, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, System.Windows.Forms.IWin32Window rfParentWnd) => throw new NotImplementedException("AI_FilterXt.erzeugeFilter");  // AI_FilterXt.cs:90 CS1501
		public unsafe bool erzeugeFilter(MiroRo.Filter.AI_Filter.FILTER[]* rfFilter, bool bRefresh, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, System.Windows.Forms.IWin32Window rfParentWnd) => throw new NotImplementedException("AI_FilterXt.erzeugeFilter");  // AI_FilterXt.cs:97 CS1501
		public unsafe bool filterArtikel(string rfStrNr, bool bIgnoreFil, object p2) => throw new NotImplementedException("AI_FilterXt.filterArtikel");  // AI_FilterXt.cs:148 CS1501
		public unsafe bool deleteRec() => throw new NotImplementedException("AI_FilterXt.deleteRec");  // AI_FilterXt.cs:170 CS1061
		public unsafe void ReleaseNative()
		{
			Nativ.Freigeben(this.m_pFilter);
			this.m_pFilter = null;
		}
		public AI_FilterXt(int lID, bool bRefresh) => throw new NotImplementedException("AI_FilterXt.AI_FilterXt");
		public unsafe string[] getFilialen() => throw new NotImplementedException("AI_FilterXt.getFilialen");  // AI_Inventur.cs:286 CS1061
		public unsafe MiroRo.Filter.AI_Filter.INFO_STRUCT[] getFilterInfos() => throw new NotImplementedException("AI_FilterXt.getFilterInfos");  // AI_InvBewertung.cs:2005 CS1061
		public AI_FilterXt()
		{
		}
	}
}
