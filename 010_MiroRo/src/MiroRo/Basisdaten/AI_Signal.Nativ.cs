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
		public unsafe static MiroRo.Basisdaten.AI_Signal[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Signal.getObjList");
		public unsafe static MiroRo.Basisdaten.AI_Signal getObject(string strNr, bool bRefresh) => throw new NotImplementedException("AI_Signal.getObject");
		public unsafe string getText(bool bRefresh) => throw new NotImplementedException("AI_Signal.getText");
		public unsafe static string getText(string strNr, bool bRefresh) => throw new NotImplementedException("AI_Signal.getText");
		public unsafe string getNummer(bool bRefresh) => throw new NotImplementedException("AI_Signal.getNummer");
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe void OnFinalize()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pSignal);
			this.m_pSignal = null;
		}
	}
}
