using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Merker
{
	partial class AI_Merker
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pMerker);
		public AI_Merker()
		{
		}
		public unsafe void ReleaseNative()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pMerker);
			this.m_pMerker = null;
		}
		public unsafe bool istGueltig() => throw new NotImplementedException("AI_Merker.istGueltig");
		public unsafe bool istElem(string strIArtNr) => throw new NotImplementedException("AI_Merker.istElem");
		public AI_Merker(int iMerkId) => throw new NotImplementedException("AI_Merker.AI_Merker(int)");
		public unsafe static int insertObj(string strMerker, bool bRefresh) => throw new NotImplementedException("AI_Merker.insertObj");
		public unsafe void setText(string strMerkerText) => throw new NotImplementedException("AI_Merker.setText");
		public unsafe void insertArtikel(string strTemp) => throw new NotImplementedException("AI_Merker.insertArtikel");
	}
}
