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
		public unsafe static MiroRo.Basisdaten.AI_Preisklasse[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Preisklasse.getObjList");  // AI_Preisklasse.cs:46 CS1501
		public unsafe string getText(bool bRefresh) => throw new NotImplementedException("AI_Preisklasse.getText");  // AI_Preisklasse.cs:74 CS1503
		public unsafe static string getText(int lNo, bool bRefresh) => throw new NotImplementedException("AI_Preisklasse.getText");  // AI_Preisklasse.cs:79 CS1501
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe int getNr() => throw new NotImplementedException("AI_Preisklasse.getNr");  // AI_ArtikelAttributeImport.cs:2235 CS1061
	}
}
