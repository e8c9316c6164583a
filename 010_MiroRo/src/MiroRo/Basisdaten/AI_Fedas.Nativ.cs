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
		public unsafe static MiroRo.Basisdaten.AI_Fedas[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Fedas.getObjList");  // AI_EtikettArt.cs:342 CS1501
		public unsafe static MiroRo.Basisdaten.AI_Fedas getObject(int lNr, bool bRefresh) => throw new NotImplementedException("AI_Fedas.getObject");  // AI_EtikettArt.cs:348 CS1501
		public unsafe static string getText(int lNr, bool bRefresh) => throw new NotImplementedException("AI_Fedas.getText");  // AI_EtikettArt.cs:354 CS1501
		public unsafe int getFedasNr(bool bRefresh) => throw new NotImplementedException("AI_Fedas.getFedasNr");  // AI_EtikettArt.cs:360 CS1501
		public unsafe string getFedasText(bool bRefresh) => throw new NotImplementedException("AI_Fedas.getFedasText");  // AI_EtikettArt.cs:366 CS1501
		public unsafe string[] getEASWgrp(bool bRefresh) => throw new NotImplementedException("AI_Fedas.getEASWgrp");  // AI_EtikettArt.cs:372 CS1501
	}
}
