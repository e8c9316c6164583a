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
		public unsafe static MiroRo.Basisdaten.AI_Saison[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Saison.getObjList");
		public unsafe string getText(bool bRefresh, int i1) => throw new NotImplementedException("AI_Saison.getText");
		public unsafe static string getText(int lNo, bool bRefresh) => throw new NotImplementedException("AI_Saison.getText");
		public unsafe int getNr(bool bRefresh) => throw new NotImplementedException("AI_Saison.getNr");
		public unsafe System.DateTime getVonDatum(bool bRefresh) => throw new NotImplementedException("AI_Saison.getVonDatum");
		public unsafe System.DateTime getBisDatum(bool bRefresh) => throw new NotImplementedException("AI_Saison.getBisDatum");
		public unsafe System.Collections.Generic.List<int> getSTDSaison(bool bRefresh) => throw new NotImplementedException("AI_Saison.getSTDSaison");
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe static int getSaison(System.DateTime dtUmsatz) => throw new NotImplementedException("AI_Saison.getSaison");
	}
}
