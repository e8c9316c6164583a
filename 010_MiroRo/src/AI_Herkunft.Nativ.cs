using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Herkunft
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pHerkunft);
		public AI_Herkunft()
		{
		}
		public unsafe void ReleaseNative()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pHerkunft);
			this.m_pHerkunft = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Herkunft[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Herkunft.getObjList");
		public unsafe static MiroRo.Basisdaten.AI_Herkunft getObject(string strNr, bool bRefresh) => throw new NotImplementedException("AI_Herkunft.getObject");
		public unsafe string getLand(bool bRefresh) => throw new NotImplementedException("AI_Herkunft.getLand");
		public unsafe static string getLand(string strNr, bool bRefresh) => throw new NotImplementedException("AI_Herkunft.getLand");
		public unsafe string getISO(bool bRefresh) => throw new NotImplementedException("AI_Herkunft.getISO");
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
	}
}
