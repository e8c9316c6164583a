using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Mandant
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pMandant);
		public unsafe AI_Mandant()
		{
			this.m_pMandant = Nativ.Zeiger<CAI_Mandant>(new DBSatz("mandant"));
		}
		public unsafe void DisposeNative()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pMandant);
			this.m_pMandant = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Mandant[] getObjList(MiroRo.Basisdaten.AI_Mandant.SortModus modus, bool bRefresh)
		{
			List<DBSatz> l = new List<DBSatz>(s_Mandanten.Saetze(bRefresh));
			if (modus == SortModus.sort_nr)
				l.Sort((x, y) => DBSatz.VergleicheNr(x, y, "nummer"));
			MiroRo.Basisdaten.AI_Mandant[] a = new MiroRo.Basisdaten.AI_Mandant[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Mandant(Nativ.Zeiger<CAI_Mandant>(l[i]));
			return a;
		}
		public unsafe static MiroRo.Basisdaten.AI_Mandant getObject(string strNr, bool bRefresh)
		{
			DBSatz satz = s_Mandanten.SucheNrText("nummer", strNr, bRefresh);
			return satz != null ? new MiroRo.Basisdaten.AI_Mandant(Nativ.Zeiger<CAI_Mandant>(satz)) : new MiroRo.Basisdaten.AI_Mandant();
		}
		public unsafe string getNummer(bool bRefresh) => Satz.GetTrim("nummer", bRefresh);
		public unsafe string getName(bool bRefresh) => Satz.GetTrim("name", bRefresh);
		public unsafe string getWaehrung(bool bRefresh) => Satz.GetTrim("waehrung", bRefresh);
		public unsafe string getSprache(bool bRefresh) => Satz.GetTrim("sprache", bRefresh);
		public unsafe string getAIKundNr(bool bRefresh) => throw new NotImplementedException("AI_Mandant.getAIKundNr");
		public unsafe string getAIKundKenn(bool bRefresh) => Satz.GetTrim("aikundkenn", bRefresh);
		public unsafe System.Collections.Generic.List<double> getMwSt(bool bRefresh) => throw new NotImplementedException("AI_Mandant.getMwSt");
		public unsafe bool setNummer(bool bDupKey, string strNummer, bool bWrite) => throw new NotImplementedException("AI_Mandant.setNummer");
		public unsafe bool setName(string strName, bool bWrite) => Satz.Set("name", strName, bWrite);
		public unsafe bool setAIKundNr(string strAIKundNr, bool bWrite) => throw new NotImplementedException("AI_Mandant.setAIKundNr");
		public unsafe bool setAIKundKenn(string strAIKundKenn, bool bWrite) => throw new NotImplementedException("AI_Mandant.setAIKundKenn");
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe static string[] getFilialen(string strMandant) => throw new NotImplementedException("AI_Mandant.getFilialen");
		private static readonly DBSatzListe s_Mandanten = new DBSatzListe("mandant");
	}
}
