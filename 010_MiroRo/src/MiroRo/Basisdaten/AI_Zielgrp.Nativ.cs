using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Zielgrp
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pZielgrp);
		public AI_Zielgrp()
		{
		}
		public unsafe void OnFinalize()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pZielgrp);
			this.m_pZielgrp = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Zielgrp[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Zielgrp.getObjList");
		public unsafe static MiroRo.Basisdaten.AI_Zielgrp getObject(string strNr, bool bRefresh) => throw new NotImplementedException("AI_Zielgrp.getObject");
		public unsafe string getText(bool bRefresh) => throw new NotImplementedException("AI_Zielgrp.getText");
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe string getNummer() => throw new NotImplementedException("AI_Zielgrp.getNummer");
	}
}
