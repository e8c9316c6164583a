using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Verkauf
{
	partial class AI_Verkauf
	{
		public unsafe void kbr()
		{
			Nativ.Freigeben(this.m_pVerkauf);
			this.m_pVerkauf = null;
		}
		public unsafe static int[] sucheVerkauf(string strIArtNr, int iGr, string strFil, System.DateTime dtDatum, string strKundNr, string strPersonal, double dPreis, bool bRefresh) => throw new NotImplementedException("AI_Verkauf.sucheVerkauf");  // AI_Verkauf.cs:92 CS1501
		public unsafe bool setKasse(string strKasse, bool bWrite) => throw new NotImplementedException("AI_Verkauf.setKasse");  // AI_Verkauf.cs:275 CS1501
		public unsafe bool setRedGPos(string strRedG, bool bWrite) => throw new NotImplementedException("AI_Verkauf.setRedGPos");  // AI_Verkauf.cs:336 CS1501
		public unsafe bool setRedGVorg(string strRedG, bool bWrite) => throw new NotImplementedException("AI_Verkauf.setRedGVorg");  // AI_Verkauf.cs:346 CS1501
		public unsafe bool setKlauserUrsprungsfiliale(string strKlauserUrsprungsfiliale, bool bWrite) => throw new NotImplementedException("AI_Verkauf.setKlauserUrsprungsfiliale");  // AI_Verkauf.cs:356 CS1501
	}
}
