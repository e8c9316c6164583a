using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Form
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pForm);
		public AI_Form()
		{
		}
		public unsafe void ZZZLL_Destroy()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pForm);
			this.m_pForm = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Form[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Form.getObjList");
		public unsafe string getText(bool bRefresh, int i1) => throw new NotImplementedException("AI_Form.getText");
		public unsafe static string getText(int lNo, bool bRefresh) => throw new NotImplementedException("AI_Form.getText");
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe int getNr() => throw new NotImplementedException("AI_Form.getNr");
	}
}
