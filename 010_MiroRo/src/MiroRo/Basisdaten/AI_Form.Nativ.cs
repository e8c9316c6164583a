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
		public unsafe static MiroRo.Basisdaten.AI_Form[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Form.getObjList");  // AI_Form.cs:73 CS1501
		public unsafe string getText(bool bRefresh, int i1) => throw new NotImplementedException("AI_Form.getText");  // AI_Form.cs:94 CS1501
		public unsafe static string getText(int lNo, bool bRefresh) => throw new NotImplementedException("AI_Form.getText");  // AI_Form.cs:109 CS1501
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe int getNr() => throw new NotImplementedException("AI_Form.getNr");  // AI_ArtikelAttributeImport.cs:1430 CS1061
	}
}
