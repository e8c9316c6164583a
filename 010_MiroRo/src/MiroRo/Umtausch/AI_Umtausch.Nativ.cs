using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Umtausch
{
	partial class AI_Umtausch
	{
		public unsafe int getVkStorno(bool bRefresh) => throw new NotImplementedException("AI_Umtausch.getVkStorno");
		public unsafe bool setKasse(string strKasse, bool bWrite) => throw new NotImplementedException("AI_Umtausch.setKasse");
		public unsafe bool setRedGPos(string strRedG, bool bWrite) => throw new NotImplementedException("AI_Umtausch.setRedGPos");
		public unsafe bool setRedGVorg(string strRedG, bool bWrite) => throw new NotImplementedException("AI_Umtausch.setRedGVorg");
		public unsafe bool setMeltatroUrsprungsfiliale(string strMeltatroUrsprungsfiliale, bool bWrite) => throw new NotImplementedException("AI_Umtausch.setMeltatroUrsprungsfiliale");
		public unsafe bool setVerkaufID(string strVerkID, bool bWrite) => throw new NotImplementedException("AI_Umtausch.setVerkaufID");
		public unsafe bool setReklamationNr(string strReklamNr, bool bWrite) => throw new NotImplementedException("AI_Umtausch.setReklamationNr");
		public unsafe bool durchfuehren(string strUrsprungsfiliale, bool bMitBuchen, bool bRefresh) => throw new NotImplementedException("AI_Umtausch.durchfuehren");
		public unsafe bool durchfuehren(string rfStrDatum, string rfStrFiliale, int lSatzNrVerkauf, bool bRefresh) => throw new NotImplementedException("AI_Umtausch.durchfuehren");
		public unsafe bool durchfuehren(string rfStrDatum, string rfStrFiliale, MiroRo.Verkauf.AI_Verkauf rVerkauf, bool bRefresh) => throw new NotImplementedException("AI_Umtausch.durchfuehren");
		public unsafe void kbt()
		{
			Nativ.Freigeben(this.m_pUmtausch);
			this.m_pUmtausch = null;
		}
		public unsafe string durchfuehren_ohne_Verkauf(MiroRo.Umtausch.AI_Umtausch.RCK_VERKAUF Ruecknahme) => throw new NotImplementedException("AI_Umtausch.durchfuehren_ohne_Verkauf");
		public AI_Umtausch(string strUmtNr) => throw new NotImplementedException("AI_Umtausch.AI_Umtausch(string)");
		public AI_Umtausch(int iIndex) => throw new NotImplementedException("AI_Umtausch.AI_Umtausch(int)");
		public AI_Umtausch()
		{
		}
	}
}
