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
		public unsafe static MiroRo.Basisdaten.AI_Mandant[] getObjList(MiroRo.Basisdaten.AI_Mandant.SortModus modus, bool bRefresh) => throw new NotImplementedException("AI_Mandant.getObjList");  // AI_Mandant.cs:62 CS1501
		public unsafe static MiroRo.Basisdaten.AI_Mandant getObject(string strNr, bool bRefresh) => throw new NotImplementedException("AI_Mandant.getObject");  // AI_Mandant.cs:74 CS1501
		public unsafe string getNummer(bool bRefresh) => throw new NotImplementedException("AI_Mandant.getNummer");  // AI_Mandant.cs:126 CS1501
		public unsafe string getName(bool bRefresh) => throw new NotImplementedException("AI_Mandant.getName");  // AI_Mandant.cs:131 CS1501
		public unsafe string getWaehrung(bool bRefresh) => throw new NotImplementedException("AI_Mandant.getWaehrung");  // AI_Mandant.cs:136 CS1501
		public unsafe string getSprache(bool bRefresh) => throw new NotImplementedException("AI_Mandant.getSprache");  // AI_Mandant.cs:141 CS1501
		public unsafe string getAIKundNr(bool bRefresh) => throw new NotImplementedException("AI_Mandant.getAIKundNr");  // AI_Mandant.cs:146 CS1501
		public unsafe string getAIKundKenn(bool bRefresh) => throw new NotImplementedException("AI_Mandant.getAIKundKenn");  // AI_Mandant.cs:151 CS1501
		public unsafe System.Collections.Generic.List<double> getMwSt(bool bRefresh) => throw new NotImplementedException("AI_Mandant.getMwSt");  // AI_Mandant.cs:156 CS1501
		public unsafe bool setNummer(bool bDupKey, string strNummer, bool bWrite) => throw new NotImplementedException("AI_Mandant.setNummer");  // AI_Mandant.cs:195 CS1501
		public unsafe bool setName(string strName, bool bWrite) => throw new NotImplementedException("AI_Mandant.setName");  // AI_Mandant.cs:201 CS1501
		public unsafe bool setAIKundNr(string strAIKundNr, bool bWrite) => throw new NotImplementedException("AI_Mandant.setAIKundNr");  // AI_Mandant.cs:207 CS1501
		public unsafe bool setAIKundKenn(string strAIKundKenn, bool bWrite) => throw new NotImplementedException("AI_Mandant.setAIKundKenn");  // AI_Mandant.cs:213 CS1501
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe static string[] getFilialen(string strMandant) => throw new NotImplementedException("AI_Mandant.getFilialen");  // AI_Inventur.cs:2081 CS0117
	}
}
