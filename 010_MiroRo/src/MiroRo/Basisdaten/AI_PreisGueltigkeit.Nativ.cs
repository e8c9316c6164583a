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
		public unsafe string getMandant(bool bRefresh) => throw new NotImplementedException("AI_PreisGueltigkeit.getMandant");
		public unsafe string getIartNr(bool bRefresh) => throw new NotImplementedException("AI_PreisGueltigkeit.getIartNr");
		public unsafe string getGruppe(bool bRefresh) => throw new NotImplementedException("AI_PreisGueltigkeit.getGruppe");
		public unsafe string getDatumAbISO(bool bRefresh) => throw new NotImplementedException("AI_PreisGueltigkeit.getDatumAbISO");
		public unsafe string getDatumBisISO(bool bRefresh) => throw new NotImplementedException("AI_PreisGueltigkeit.getDatumBisISO");
		public unsafe double getEKPreis(bool bRefresh) => throw new NotImplementedException("AI_PreisGueltigkeit.getEKPreis");
		public unsafe double getVKPreis(bool bRefresh) => throw new NotImplementedException("AI_PreisGueltigkeit.getVKPreis");
		public unsafe bool setMandant(string strMandant, bool bWrite) => throw new NotImplementedException("AI_PreisGueltigkeit.setMandant");
		public unsafe bool setIartNr(string strIartNr, bool bWrite) => throw new NotImplementedException("AI_PreisGueltigkeit.setIartNr");
		public unsafe bool setGruppe(string strGruppe, bool bWrite) => throw new NotImplementedException("AI_PreisGueltigkeit.setGruppe");
		public unsafe bool setDatumAbISO(string strDatumAb, bool bWrite) => throw new NotImplementedException("AI_PreisGueltigkeit.setDatumAbISO");
		public unsafe bool setDatumBisISO(string strDatumBis, bool bWrite) => throw new NotImplementedException("AI_PreisGueltigkeit.setDatumBisISO");
		public unsafe bool setEKPreis(double dEKPreis, bool bWrite) => throw new NotImplementedException("AI_PreisGueltigkeit.setEKPreis");
		public unsafe bool setVKPreis(double dVKPreis, bool bWrite) => throw new NotImplementedException("AI_PreisGueltigkeit.setVKPreis");
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
	}
}
