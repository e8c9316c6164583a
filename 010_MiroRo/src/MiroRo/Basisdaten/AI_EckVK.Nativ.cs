using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_EckVK
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pEckVK);
		public AI_EckVK()
		{
		}
		public unsafe void ReleaseNative()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pEckVK);
			this.m_pEckVK = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_EckVK[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_EckVK.getObjList");
		public unsafe double GetEck(double dWert, int iArt, string strWaehrung, int iTyp, bool bRefresh) => throw new NotImplementedException("AI_EckVK.GetEck");
		public unsafe double GetGreaterEck(double dWert, int iArt, object p2) => throw new NotImplementedException("AI_EckVK.GetGreaterEck");
		public unsafe double GetLessEck(double dWert, int iArt, object p2) => throw new NotImplementedException("AI_EckVK.GetLessEck");
		public unsafe string getArt(bool bRefresh) => throw new NotImplementedException("AI_EckVK.getArt");
		public unsafe double getVK(bool bRefresh) => throw new NotImplementedException("AI_EckVK.getVK");
		public unsafe int getSatzNr(bool bRefresh) => throw new NotImplementedException("AI_EckVK.getSatzNr");
		public unsafe string getWaehrung(bool bRefresh) => throw new NotImplementedException("AI_EckVK.getWaehrung");
	}
}
