using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Waehrung
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pWaehrung);
		public unsafe AI_Waehrung()
		{
			this.m_pWaehrung = Nativ.Zeiger<CAI_Waehrung>(new DBSatz("waehrung"));
		}
		public unsafe void OnFinalize()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pWaehrung);
			this.m_pWaehrung = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Waehrung[] getObjList(bool bRefresh)
		{
			List<DBSatz> l = new List<DBSatz>(s_Waehrungen.Saetze(bRefresh));
			MiroRo.Basisdaten.AI_Waehrung[] a = new MiroRo.Basisdaten.AI_Waehrung[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Waehrung(Nativ.Zeiger<CAI_Waehrung>(l[i]));
			return a;
		}
		public unsafe static MiroRo.Basisdaten.AI_Waehrung getObject(string strKurz, bool bRefresh)
		{
			DBSatz satz = s_Waehrungen.SucheText("kurz", strKurz, bRefresh);
			return satz != null ? new MiroRo.Basisdaten.AI_Waehrung(Nativ.Zeiger<CAI_Waehrung>(satz)) : new MiroRo.Basisdaten.AI_Waehrung();
		}
		public unsafe string getText(bool bRefresh) => throw new NotImplementedException("AI_Waehrung.getText");
		public unsafe string getBezeich(bool bRefresh) => Satz.GetTrim("bezeich", bRefresh);
		public unsafe double getFaktor(bool bRefresh) => Satz.GetDouble("faktor", bRefresh);
		public unsafe string getKurz(bool bRefresh) => Satz.GetTrim("kurz", bRefresh);
		public unsafe System.DateTime getDatum(bool bRefresh) => Satz.GetDatum("datum", bRefresh);
		public unsafe static double holeHausBetrag(System.DateTime dtDatum, double dVKFremd, string strFremdWaehrung, string strHausWaehrung, int i4) => throw new NotImplementedException("AI_Waehrung.holeHausBetrag");
		public unsafe static double holeHausBetrag(double dVKFremd, string strFremdWaehrung, string strHausWaehrung, int i3) => throw new NotImplementedException("AI_Waehrung.holeHausBetrag");
		public unsafe static double getWaehrKursVorkalulation(int iSaison, string m_strEK_Waehrung, string strMandWaehrung, out System.DateTime dtGueltigVon) => throw new NotImplementedException("AI_Waehrung.getWaehrKursVorkalulation");
		public unsafe static double getWaehrKurs(string m_strTransport_Waehrung, string strMandWaehrung, System.DateTime Now) => throw new NotImplementedException("AI_Waehrung.getWaehrKurs");
		private static readonly DBSatzListe s_Waehrungen = new DBSatzListe("waehrung");
	}
}
