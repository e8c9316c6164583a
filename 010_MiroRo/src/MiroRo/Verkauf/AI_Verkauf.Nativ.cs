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
		public unsafe bool setKundenNr(string strKundNr) => throw new NotImplementedException("AI_Verkauf.setKundenNr");  // AI_KundAuswahl.cs:817 CS1061
		public unsafe System.DateTime getDatumZeit() => throw new NotImplementedException("AI_Verkauf.getDatumZeit");  // AI_VersandBestellungCS.10.cs:910 CS1061
		public unsafe static string RABATT_ART_HIS => throw new NotImplementedException("AI_Verkauf.RABATT_ART_HIS");
		public unsafe System.DateTime getDatum() => throw new NotImplementedException("AI_Verkauf.getDatum");  // AI_KasseVerkauf.cs:2754 CS1061
		public unsafe string durchfuehren(MiroRo.Verkauf.AI_Verkauf.VERKAUF Verkauf1) => throw new NotImplementedException("AI_Verkauf.durchfuehren");  // AI_KasseVerkauf.cs:3308 CS1501
		public unsafe void setMeltatroUrsprungsfiliale(string m_strAlternativFiliale1) => throw new NotImplementedException("AI_Verkauf.setMeltatroUrsprungsfiliale");  // AI_KasseVerkauf.cs:3333 CS1061
		public AI_Verkauf(string strDatum, string strFiliale, MiroRo.Artikel.AI_Artikel Artikel, int iGGPos, double dVKPreis, string strPersonalnummer) => throw new NotImplementedException("AI_Verkauf.AI_Verkauf(string, string, AI_Artikel, int, double, string)");
		public AI_Verkauf(int iVerkaufNr) => throw new NotImplementedException("AI_Verkauf.AI_Verkauf(int)");
		public AI_Verkauf(long lVkId) => throw new NotImplementedException("AI_Verkauf.AI_Verkauf(long)");
		public AI_Verkauf()
		{
		}
	}
}
