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
		public unsafe static int[] sucheVerkauf(string strIArtNr, int iGr, string strFil, System.DateTime dtDatum, string strKundNr, string strPersonal, double dPreis, bool bRefresh) => throw new NotImplementedException("AI_Verkauf.sucheVerkauf");
		public unsafe bool setKasse(string strKasse, bool bWrite) => throw new NotImplementedException("AI_Verkauf.setKasse");
		public unsafe bool setRedGPos(string strRedG, bool bWrite) => throw new NotImplementedException("AI_Verkauf.setRedGPos");
		public unsafe bool setRedGVorg(string strRedG, bool bWrite) => throw new NotImplementedException("AI_Verkauf.setRedGVorg");
		public unsafe bool setKlauserUrsprungsfiliale(string strKlauserUrsprungsfiliale, bool bWrite) => throw new NotImplementedException("AI_Verkauf.setKlauserUrsprungsfiliale");
		public unsafe bool setKundenNr(string strKundNr) => throw new NotImplementedException("AI_Verkauf.setKundenNr");
		public unsafe System.DateTime getDatumZeit() => throw new NotImplementedException("AI_Verkauf.getDatumZeit");
		public unsafe static string RABATT_ART_HIS => throw new NotImplementedException("AI_Verkauf.RABATT_ART_HIS");
		public unsafe System.DateTime getDatum() => throw new NotImplementedException("AI_Verkauf.getDatum");
		public unsafe string durchfuehren(MiroRo.Verkauf.AI_Verkauf.VERKAUF Verkauf1) => throw new NotImplementedException("AI_Verkauf.durchfuehren");
		public unsafe void setMeltatroUrsprungsfiliale(string m_strAlternativFiliale1) => throw new NotImplementedException("AI_Verkauf.setMeltatroUrsprungsfiliale");
		public AI_Verkauf(string strDatum, string strFiliale, MiroRo.Artikel.AI_Artikel Artikel, int iGGPos, double dVKPreis, string strPersonalnummer) => throw new NotImplementedException("AI_Verkauf.AI_Verkauf(string, string, AI_Artikel, int, double, string)");
		public AI_Verkauf(int iVerkaufNr) => throw new NotImplementedException("AI_Verkauf.AI_Verkauf(int)");
		public AI_Verkauf(long lVkId) => throw new NotImplementedException("AI_Verkauf.AI_Verkauf(long)");
		public AI_Verkauf()
		{
		}
	}
}
