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
		public unsafe static MiroRo.Basisdaten.AI_Farbe[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Farbe.getObjList");  // AI_EtikettArt.cs:193 CS1501
		public unsafe string getText(bool bRefresh, int i1) => throw new NotImplementedException("AI_Farbe.getText");  // AI_EtikettArt.cs:224 CS1501
		public unsafe static string getText(int lNo, bool bRefresh) => throw new NotImplementedException("AI_Farbe.getText");  // AI_EtikettArt.cs:236 CS1501
		public unsafe System.Collections.Generic.List<int> getEASFarbe(bool bRefresh) => throw new NotImplementedException("AI_Farbe.getEASFarbe");  // AI_EtikettArt.cs:261 CS1501
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe int getNr() => throw new NotImplementedException("AI_Farbe.getNr");  // AI_ArtikelAttributeImport.cs:1767 CS1061
	}
}
