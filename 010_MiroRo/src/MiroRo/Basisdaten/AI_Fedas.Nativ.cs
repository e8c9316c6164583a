using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Fedas
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pWarengruppe);
		public unsafe AI_Fedas()
		{
			this.m_pWarengruppe = Nativ.Zeiger<CAI_Fedas>(new DBSatz("fedas"));
		}
		public unsafe void ReleaseNative()
		{
			Nativ.Freigeben(this.m_pWarengruppe);
			this.m_pWarengruppe = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Fedas[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Fedas.getObjList");
		public unsafe static MiroRo.Basisdaten.AI_Fedas getObject(int lNr, bool bRefresh) => throw new NotImplementedException("AI_Fedas.getObject");
		public unsafe static string getText(int lNr, bool bRefresh) => throw new NotImplementedException("AI_Fedas.getText");
		public unsafe int getFedasNr(bool bRefresh) => throw new NotImplementedException("AI_Fedas.getFedasNr");
		public unsafe string getFedasText(bool bRefresh) => throw new NotImplementedException("AI_Fedas.getFedasText");
		public unsafe string[] getEASWgrp(bool bRefresh) => throw new NotImplementedException("AI_Fedas.getEASWgrp");
	}
}
