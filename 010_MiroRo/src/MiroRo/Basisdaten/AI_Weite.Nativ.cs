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
		public unsafe static MiroRo.Basisdaten.AI_Weite[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Weite.getObjList");
		public unsafe string getText(bool bRefresh, int i1) => throw new NotImplementedException("AI_Weite.getText");
		public unsafe static string getText(int lNo, bool bRefresh) => throw new NotImplementedException("AI_Weite.getText");
		public unsafe System.Collections.Generic.List<int> getSTDWeite(bool bRefresh) => throw new NotImplementedException("AI_Weite.getSTDWeite");
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe int getNr() => throw new NotImplementedException("AI_Weite.getNr");
	}
}
