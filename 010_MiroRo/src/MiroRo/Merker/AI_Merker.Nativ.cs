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
		public unsafe bool istGueltig() => throw new NotImplementedException("AI_Merker.istGueltig");  // AI_InvBewertung.cs:2023 CS1061
		public unsafe bool istElem(string strIArtNr) => throw new NotImplementedException("AI_Merker.istElem");  // AI_InvBewertung.cs:2134 CS1061
		public AI_Merker(int iMerkId) => throw new NotImplementedException("AI_Merker.AI_Merker(int)");
	}
}
