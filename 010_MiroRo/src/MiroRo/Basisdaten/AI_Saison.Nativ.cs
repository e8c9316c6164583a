using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Saison
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pSaison);
		public AI_Saison()
		{
		}
		public unsafe void OnFinalize()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pSaison);
			this.m_pSaison = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Saison[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Saison.getObjList");  // AI_Saison.cs:78 CS1501
		public unsafe string getText(bool bRefresh, int i1) => throw new NotImplementedException("AI_Saison.getText");  // AI_Saison.cs:107 CS1501
		public unsafe static string getText(int lNo, bool bRefresh) => throw new NotImplementedException("AI_Saison.getText");  // AI_Saison.cs:117 CS1501
		public unsafe int getNr(bool bRefresh) => throw new NotImplementedException("AI_Saison.getNr");  // AI_Saison.cs:140 CS1501
		public unsafe System.DateTime getVonDatum(bool bRefresh) => throw new NotImplementedException("AI_Saison.getVonDatum");  // AI_Saison.cs:145 CS1501
		public unsafe System.DateTime getBisDatum(bool bRefresh) => throw new NotImplementedException("AI_Saison.getBisDatum");  // AI_Saison.cs:150 CS1501
		public unsafe System.Collections.Generic.List<int> getSTDSaison(bool bRefresh) => throw new NotImplementedException("AI_Saison.getSTDSaison");  // AI_Saison.cs:155 CS1501
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe static int getSaison(System.DateTime dtUmsatz) => throw new NotImplementedException("AI_Saison.getSaison");  // Sonderprogramme.2.cs:521 CS0117
	}
}
