using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Groessen
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pGroessen);
		public unsafe AI_Groessen()
		{
			this.m_pGroessen = Nativ.Zeiger<CAI_Groessen>(new DBSatz("groessen"));
		}
		public unsafe void ZZZLL_Destroy()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pGroessen);
			this.m_pGroessen = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Groessen[] getObjList(bool bRefresh)
		{
			List<DBSatz> l = new List<DBSatz>(Module1.Liste(Module1.GroessenColl(), bRefresh));
			MiroRo.Basisdaten.AI_Groessen[] a = new MiroRo.Basisdaten.AI_Groessen[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Groessen(Nativ.Zeiger<CAI_Groessen>(l[i]));
			return a;
		}
		public unsafe int getNr(bool bRefresh) => Satz.GetInt("gg", bRefresh);
		public unsafe string getGroesse(int lGroessePos, bool bRefresh) => Satz.GetTrim("gr" + lGroessePos, bRefresh);
		public unsafe int getGesamtGGNr(bool bRefresh) => Satz.GetInt("gg_sum", bRefresh);
		public unsafe bool setGesamtGGNr(int lGGSum, bool bWrite) => Satz.Set("gg_sum", lGGSum, bWrite);
		public unsafe int getGroesseGG(int iGrNr, bool bRefresh) => throw new NotImplementedException("AI_Groessen.getGroesseGG");
		public unsafe bool setGroesseGG(int iGrNr, int lGrGG, bool bWrite) => throw new NotImplementedException("AI_Groessen.setGroesseGG");
		public unsafe bool setGroesse(int iGrNr, string strText, bool bWrite) => Satz.Set("gr" + iGrNr, strText, bWrite);
		public unsafe string getDruckText(int lGroessePos, bool bRefresh) => throw new NotImplementedException("AI_Groessen.getDruckText");
		public unsafe bool setDruckText(int lGroessePos, string strText, bool bWrite) => throw new NotImplementedException("AI_Groessen.setDruckText");
		public unsafe string getGroesseNorm(int lGroessePos, bool bRefresh) => throw new NotImplementedException("AI_Groessen.getGroesseNorm");
		public unsafe int getGroePos(string rfStrText, bool bIgnoreCase, bool bTrim, bool bNorm, bool bRefresh) => throw new NotImplementedException("AI_Groessen.getGroePos");
		public unsafe int getGroePosDruTxt(string rfStrText, bool bIgnoreCase, bool bRefresh) => throw new NotImplementedException("AI_Groessen.getGroePosDruTxt");
		public unsafe int getGroeNormPos(string rfStrText, bool bIgnoreCase, bool bRefresh) => throw new NotImplementedException("AI_Groessen.getGroeNormPos");
		public unsafe string getText(bool bRefresh) => Satz.GetTrim("txt", bRefresh);
		public unsafe bool setText(string Text, bool bWrite) => Satz.Set("txt", Text, bWrite);
		/// <summary>
		/// The size run lGG from the cached size table.
		/// </summary>
		public unsafe AI_Groessen(int lGG)
		{
			this.m_pGroessen = Module1.edx((GroessenCollection*)Module1.GroessenColl(), lGG, false);
			this.m_bPtrToDelete = false;
		}
		public unsafe string getGesamtGroessenText(int i0) => throw new NotImplementedException("AI_Groessen.getGesamtGroessenText");
	}
}
