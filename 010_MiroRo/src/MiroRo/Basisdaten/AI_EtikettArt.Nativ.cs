using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_EtikettArt
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pEtikettArt);
		public AI_EtikettArt()
		{
		}
		public unsafe void ReleaseNative()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pEtikettArt);
			this.m_pEtikettArt = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_EtikettArt[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_EtikettArt.getObjList");
		public unsafe string getText(bool bRefresh) => throw new NotImplementedException("AI_EtikettArt.getText");
		public unsafe static string getText(int lNo, bool bRefresh) => throw new NotImplementedException("AI_EtikettArt.getText");
		public unsafe string getName(bool bRefresh) => throw new NotImplementedException("AI_EtikettArt.getName");
		public unsafe sbyte getTyp(bool bRefresh) => throw new NotImplementedException("AI_EtikettArt.getTyp");
	}
}
