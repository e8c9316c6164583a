using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Signal
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pSignal);
		public AI_Signal()
		{
		}
		public unsafe static MiroRo.Basisdaten.AI_Signal[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Signal.getObjList");  // AI_Signal.cs:49 CS1501
		public unsafe static MiroRo.Basisdaten.AI_Signal getObject(string strNr, bool bRefresh) => throw new NotImplementedException("AI_Signal.getObject");  // AI_Signal.cs:54 CS1501
		public unsafe string getText(bool bRefresh) => throw new NotImplementedException("AI_Signal.getText");  // AI_Signal.cs:59 CS1503
		public unsafe static string getText(string strNr, bool bRefresh) => throw new NotImplementedException("AI_Signal.getText");  // AI_Signal.cs:64 CS1501
		public unsafe string getNummer(bool bRefresh) => throw new NotImplementedException("AI_Signal.getNummer");  // AI_Signal.cs:102 CS1501
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe void OnFinalize()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pSignal);
			this.m_pSignal = null;
		}
	}
}
