using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Konto
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pKonto);
		public unsafe AI_Konto()
		{
			this.m_pKonto = Nativ.Zeiger<CAI_Konto>(new DBSatz("konten"));
		}
		public unsafe void ZZZLL_Destroy()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pKonto);
			this.m_pKonto = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Konto[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Konto.getObjList");  // AI_Konto.cs:68 CS1501
		public unsafe string getText(bool bRefresh) => throw new NotImplementedException("AI_Konto.getText");  // AI_Konto.cs:89 CS1503
		public unsafe static string getText(int lNo, bool bRefresh) => throw new NotImplementedException("AI_Konto.getText");  // AI_Konto.cs:94 CS1501
		public unsafe int getABLZ(bool bRefresh) => throw new NotImplementedException("AI_Konto.getABLZ");  // AI_Konto.cs:118 CS1501
		public unsafe string getAKto(bool bRefresh) => throw new NotImplementedException("AI_Konto.getAKto");  // AI_Konto.cs:123 CS1501
		public unsafe string getAName0(bool bRefresh) => throw new NotImplementedException("AI_Konto.getAName0");  // AI_Konto.cs:128 CS1501
		public unsafe string getABank(bool bRefresh) => throw new NotImplementedException("AI_Konto.getABank");  // AI_Konto.cs:138 CS1501
		public unsafe string getAOrt(bool bRefresh) => throw new NotImplementedException("AI_Konto.getAOrt");  // AI_Konto.cs:143 CS1501
	}
}
