using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Preisklasse
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pPreisklasse);
		public AI_Preisklasse()
		{
		}
		public unsafe void OnFinalize()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pPreisklasse);
			this.m_pPreisklasse = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Preisklasse[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Preisklasse.getObjList");
		public unsafe string getText(bool bRefresh) => throw new NotImplementedException("AI_Preisklasse.getText");
		public unsafe static string getText(int lNo, bool bRefresh) => throw new NotImplementedException("AI_Preisklasse.getText");
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe int getNr() => throw new NotImplementedException("AI_Preisklasse.getNr");
	}
}
