using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Filter
{
	partial class AI_FilterXt
	{
		public unsafe bool load(int lID, bool bRefresh) => throw new NotImplementedException("AI_FilterXt.load");
		public unsafe bool getLogischOR(bool bRefresh) => throw new NotImplementedException("AI_FilterXt.getLogischOR");
		public unsafe bool setLogischOR(bool bLogischOR, bool bWrite) => throw new NotImplementedException("AI_FilterXt.setLogischOR");
		public unsafe bool erzeugeFilter(out MiroRo.Filter.AI_Filter.FILTER[] rfFilter, bool bOR, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, object p5) => throw new NotImplementedException("AI_FilterXt.erzeugeFilter");
		public unsafe bool erzeugeFilter(MiroRo.Filter.AI_Filter.FILTER[]* rfFilter, bool bOR, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, object p5) => throw new NotImplementedException("AI_FilterXt.erzeugeFilter");
		public unsafe bool erzeugeFilter(out MiroRo.Filter.AI_Filter.FILTER[] rfFilter, bool bRefresh, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, System.Windows.Forms.IWin32Window rfParentWnd) => throw new NotImplementedException("AI_FilterXt.erzeugeFilter");
		public unsafe bool erzeugeFilter(MiroRo.Filter.AI_Filter.FILTER[]* rfFilter, bool bRefresh, MiroRo.Filter.AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, System.Windows.Forms.IWin32Window rfParentWnd) => throw new NotImplementedException("AI_FilterXt.erzeugeFilter");
		public unsafe bool filterArtikel(string rfStrNr, bool bIgnoreFil, object p2) => throw new NotImplementedException("AI_FilterXt.filterArtikel");
		public unsafe bool deleteRec() => throw new NotImplementedException("AI_FilterXt.deleteRec");
		public unsafe void ReleaseNative()
		{
			Nativ.Freigeben(this.m_pFilter);
			this.m_pFilter = null;
		}
		public AI_FilterXt(int lID, bool bRefresh) => throw new NotImplementedException("AI_FilterXt.AI_FilterXt");
		public unsafe string[] getFilialen() => throw new NotImplementedException("AI_FilterXt.getFilialen");
		public unsafe MiroRo.Filter.AI_Filter.INFO_STRUCT[] getFilterInfos() => throw new NotImplementedException("AI_FilterXt.getFilterInfos");
		public AI_FilterXt()
		{
		}
	}
}
