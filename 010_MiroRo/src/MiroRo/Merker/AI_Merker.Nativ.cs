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
	}
}
