using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Weite
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pWeite);
		public AI_Weite()
		{
		}
		public unsafe void OnFinalize()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pWeite);
			this.m_pWeite = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Weite[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Weite.getObjList");  // AI_Weite.cs:48 CS1501
		public unsafe string getText(bool bRefresh, int i1) => throw new NotImplementedException("AI_Weite.getText");  // AI_Weite.cs:77 CS1501
		public unsafe static string getText(int lNo, bool bRefresh) => throw new NotImplementedException("AI_Weite.getText");  // AI_Weite.cs:87 CS1501
		public unsafe System.Collections.Generic.List<int> getSTDWeite(bool bRefresh) => throw new NotImplementedException("AI_Weite.getSTDWeite");  // AI_Weite.cs:110 CS1501
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe int getNr() => throw new NotImplementedException("AI_Weite.getNr");  // AI_ArtikelAttributeImport.cs:1512 CS1061
	}
}
