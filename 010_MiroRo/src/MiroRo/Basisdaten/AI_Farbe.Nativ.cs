using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Farbe
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pFarbe);
		public AI_Farbe()
		{
		}
		public unsafe void ReleaseNative()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pFarbe);
			this.m_pFarbe = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Farbe[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Farbe.getObjList");
		public unsafe string getText(bool bRefresh, int i1) => throw new NotImplementedException("AI_Farbe.getText");
		public unsafe static string getText(int lNo, bool bRefresh) => throw new NotImplementedException("AI_Farbe.getText");
		public unsafe System.Collections.Generic.List<int> getEASFarbe(bool bRefresh) => throw new NotImplementedException("AI_Farbe.getEASFarbe");
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe int getNr() => throw new NotImplementedException("AI_Farbe.getNr");
	}
}
