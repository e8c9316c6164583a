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
		public unsafe static MiroRo.Basisdaten.AI_EckVK[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_EckVK.getObjList");  // AI_ArtikelArt.cs:242 CS1501
		public unsafe double GetEck(double dWert, int iArt, string strWaehrung, int iTyp, bool bRefresh) => throw new NotImplementedException("AI_EckVK.GetEck");  // AI_ArtikelArt.cs:252 CS1501
		public unsafe double GetGreaterEck(double dWert, int iArt, object p2) => throw new NotImplementedException("AI_EckVK.GetGreaterEck");  // AI_ArtikelArt.cs:279 CS1501
		public unsafe double GetLessEck(double dWert, int iArt, object p2) => throw new NotImplementedException("AI_EckVK.GetLessEck");  // AI_ArtikelArt.cs:291 CS1501
		public unsafe string getArt(bool bRefresh) => throw new NotImplementedException("AI_EckVK.getArt");  // AI_ArtikelArt.cs:303 CS1501
		public unsafe double getVK(bool bRefresh) => throw new NotImplementedException("AI_EckVK.getVK");  // AI_ArtikelArt.cs:318 CS1501
		public unsafe int getSatzNr(bool bRefresh) => throw new NotImplementedException("AI_EckVK.getSatzNr");  // AI_ArtikelArt.cs:324 CS1501
		public unsafe string getWaehrung(bool bRefresh) => throw new NotImplementedException("AI_EckVK.getWaehrung");
	}
}
