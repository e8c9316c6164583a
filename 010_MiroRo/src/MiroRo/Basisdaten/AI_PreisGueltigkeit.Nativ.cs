using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_PreisGueltigkeit
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pPreisGueltigkeit);
		public AI_PreisGueltigkeit()
		{
		}
		public unsafe void DisposeNative()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pPreisGueltigkeit);
			this.m_pPreisGueltigkeit = null;
		}
		public unsafe string getMandant(bool bRefresh) => throw new NotImplementedException("AI_PreisGueltigkeit.getMandant");  // AI_PreisGueltigkeit.cs:43 CS1501
		public unsafe string getIartNr(bool bRefresh) => throw new NotImplementedException("AI_PreisGueltigkeit.getIartNr");  // AI_PreisGueltigkeit.cs:48 CS1501
		public unsafe string getGruppe(bool bRefresh) => throw new NotImplementedException("AI_PreisGueltigkeit.getGruppe");  // AI_PreisGueltigkeit.cs:53 CS1501
		public unsafe string getDatumAbISO(bool bRefresh) => throw new NotImplementedException("AI_PreisGueltigkeit.getDatumAbISO");  // AI_PreisGueltigkeit.cs:61 CS1501
		public unsafe string getDatumBisISO(bool bRefresh) => throw new NotImplementedException("AI_PreisGueltigkeit.getDatumBisISO");  // AI_PreisGueltigkeit.cs:66 CS1501
		public unsafe double getEKPreis(bool bRefresh) => throw new NotImplementedException("AI_PreisGueltigkeit.getEKPreis");  // AI_PreisGueltigkeit.cs:71 CS1501
		public unsafe double getVKPreis(bool bRefresh) => throw new NotImplementedException("AI_PreisGueltigkeit.getVKPreis");  // AI_PreisGueltigkeit.cs:76 CS1501
		public unsafe bool setMandant(string strMandant, bool bWrite) => throw new NotImplementedException("AI_PreisGueltigkeit.setMandant");  // AI_PreisGueltigkeit.cs:82 CS1501
		public unsafe bool setIartNr(string strIartNr, bool bWrite) => throw new NotImplementedException("AI_PreisGueltigkeit.setIartNr");  // AI_PreisGueltigkeit.cs:88 CS1501
		public unsafe bool setGruppe(string strGruppe, bool bWrite) => throw new NotImplementedException("AI_PreisGueltigkeit.setGruppe");  // AI_PreisGueltigkeit.cs:94 CS1501
		public unsafe bool setDatumAbISO(string strDatumAb, bool bWrite) => throw new NotImplementedException("AI_PreisGueltigkeit.setDatumAbISO");  // AI_PreisGueltigkeit.cs:100 CS1501
		public unsafe bool setDatumBisISO(string strDatumBis, bool bWrite) => throw new NotImplementedException("AI_PreisGueltigkeit.setDatumBisISO");  // AI_PreisGueltigkeit.cs:106 CS1501
		public unsafe bool setEKPreis(double dEKPreis, bool bWrite) => throw new NotImplementedException("AI_PreisGueltigkeit.setEKPreis");  // AI_PreisGueltigkeit.cs:116 CS1501
		public unsafe bool setVKPreis(double dVKPreis, bool bWrite) => throw new NotImplementedException("AI_PreisGueltigkeit.setVKPreis");  // AI_PreisGueltigkeit.cs:122 CS1501
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
	}
}
