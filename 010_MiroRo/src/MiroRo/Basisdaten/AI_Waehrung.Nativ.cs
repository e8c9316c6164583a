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
			List<DBSatz> l = new List<DBSatz>(Module1.Waehrungen.Saetze(bRefresh));
			MiroRo.Basisdaten.AI_Waehrung[] a = new MiroRo.Basisdaten.AI_Waehrung[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Waehrung(Nativ.Zeiger<CAI_Waehrung>(l[i]));
			return a;
		}
		public unsafe static MiroRo.Basisdaten.AI_Waehrung getObject(string strKurz, bool bRefresh)
		{
			DBSatz satz = Module1.Waehrungen.SucheText("kurz", strKurz, bRefresh);
			return satz != null ? new MiroRo.Basisdaten.AI_Waehrung(Nativ.Zeiger<CAI_Waehrung>(satz)) : new MiroRo.Basisdaten.AI_Waehrung();
		}
		public unsafe string getText(bool bRefresh) => Satz.GetTrim("bezeich", bRefresh);
		public unsafe string getBezeich(bool bRefresh) => Satz.GetTrim("bezeich", bRefresh);
		public unsafe double getFaktor(bool bRefresh) => Satz.GetDouble("faktor", bRefresh);
		public unsafe string getKurz(bool bRefresh) => Satz.GetTrim("kurz", bRefresh);
		public unsafe System.DateTime getDatum(bool bRefresh) => Satz.GetDatum("datum", bRefresh);
		/// <summary>
		/// The amount in the home currency, rounded to iNachkomma decimals, at the rate of the day.
		/// </summary>
		public unsafe static double holeHausBetrag(System.DateTime dtDatum, double dVKFremd, string strFremdWaehrung, string strHausWaehrung, int iNachkomma)
		{
			return MiroRo.Misc.AI_GlobalFnkt.AIRoundFrac(dVKFremd * getWaehrKurs(strFremdWaehrung, strHausWaehrung, dtDatum), iNachkomma);
		}
		public unsafe static double holeHausBetrag(double dVKFremd, string strFremdWaehrung, string strHausWaehrung, int iNachkomma) => holeHausBetrag(DateTime.Today, dVKFremd, strFremdWaehrung, strHausWaehrung, iNachkomma);
		/// <summary>
		/// The rate for the pre-calculation of a season: the rate valid on the season's first day (today
		/// when the season has none); dtGueltigVon is the day the foreign currency's rate holds from.
		/// </summary>
		public unsafe static double getWaehrKursVorkalulation(int iSaison, string m_strEK_Waehrung, string strMandWaehrung, out System.DateTime dtGueltigVon)
		{
			DateTime dt = DateTime.Today;
			using (MiroRo.Basisdaten.AI_Saison s = MiroRo.Basisdaten.AI_Saison.getObject(iSaison, false))
			{
				if (s.istGueltig() && s.getVonDatum(false) != DateTime.MinValue)
					dt = s.getVonDatum(false);
			}
			DBSatz satz = Kurs(m_strEK_Waehrung, dt);
			dtGueltigVon = satz == null ? DateTime.MinValue : satz.GetDatum("datum", false);
			return getWaehrKurs(m_strEK_Waehrung, strMandWaehrung, dt);
		}
		/// <summary>
		/// Units of strMandWaehrung for one unit of the other currency on the day: FAKTOR is the value of
		/// one unit of a currency in the system currency, the record of the currency with the latest
		/// DATUM up to the day counting (an empty DATUM always holds); a currency without one counts 1.
		/// </summary>
		public unsafe static double getWaehrKurs(string m_strTransport_Waehrung, string strMandWaehrung, System.DateTime Now)
		{
			if (string.Equals((m_strTransport_Waehrung ?? "").Trim(), (strMandWaehrung ?? "").Trim(), StringComparison.OrdinalIgnoreCase))
				return 1.0;
			return Faktor(m_strTransport_Waehrung, Now) / Faktor(strMandWaehrung, Now);
		}

		private static double Faktor(string strWaehrung, DateTime dt)
		{
			DBSatz satz = Kurs(strWaehrung, dt);
			double d = satz == null ? 1.0 : satz.GetDouble("faktor", false);
			return d == 0.0 ? 1.0 : d;
		}

		private static DBSatz Kurs(string strWaehrung, DateTime dt)
		{
			DBSatz beste = null;
			foreach (DBSatz s in Module1.Waehrungen.Saetze(false))
			{
				if (!string.Equals(s.GetTrim("kurz", false), (strWaehrung ?? "").Trim(), StringComparison.OrdinalIgnoreCase) || s.GetDatum("datum", false) > dt.Date)
					continue;
				if (beste == null || s.GetDatum("datum", false) >= beste.GetDatum("datum", false))
					beste = s;
			}
			return beste;
		}
	}
}
