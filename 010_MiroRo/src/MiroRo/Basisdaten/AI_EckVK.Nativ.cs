using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_EckVK
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pEckVK);
		public unsafe AI_EckVK()
		{
			this.m_pEckVK = Nativ.Zeiger<CAI_EckVK>(new DBSatz("eckvk"));
		}
		public unsafe void ReleaseNative()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pEckVK);
			this.m_pEckVK = null;
		}
		/// <summary>
		/// The price points (ECKVK: ART, VK, WAEHRUNG) in table order.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_EckVK[] getObjList(bool bRefresh)
		{
			List<DBSatz> l = Module1.EckVK.Saetze(bRefresh);
			MiroRo.Basisdaten.AI_EckVK[] a = new MiroRo.Basisdaten.AI_EckVK[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_EckVK(Nativ.Zeiger<CAI_EckVK>(l[i]));
			return a;
		}
		/// <summary>
		/// The price point of kind iArt (and currency strWaehrung, any when empty) for the price: with
		/// iTyp 0 the nearest one (the higher on a tie), above 0 the next at or above it, below 0 the
		/// next at or below it; the price itself when there is none.
		/// </summary>
		public unsafe double GetEck(double dWert, int iArt, string strWaehrung, int iTyp, bool bRefresh)
		{
			double dHoeher = double.NaN, dTiefer = double.NaN;
			foreach (DBSatz s in Module1.EckVK.Saetze(bRefresh))
			{
				if (s.GetInt("art", false) != iArt || ((strWaehrung ?? "").Trim() != "" && !string.Equals(s.GetTrim("waehrung", false), strWaehrung.Trim(), StringComparison.OrdinalIgnoreCase)))
					continue;
				double d = s.GetDouble("vk", false);
				if (d >= dWert && (double.IsNaN(dHoeher) || d < dHoeher))
					dHoeher = d;
				if (d <= dWert && (double.IsNaN(dTiefer) || d > dTiefer))
					dTiefer = d;
			}
			if (iTyp > 0 || (iTyp == 0 && !double.IsNaN(dHoeher) && (double.IsNaN(dTiefer) || dHoeher - dWert <= dWert - dTiefer)))
				return double.IsNaN(dHoeher) ? dWert : dHoeher;
			return double.IsNaN(dTiefer) ? (iTyp == 0 && !double.IsNaN(dHoeher) ? dHoeher : dWert) : dTiefer;
		}
		public unsafe double GetGreaterEck(double dWert, int iArt, object p2) => GetEck(dWert, iArt, p2 as string, 1, false);
		public unsafe double GetLessEck(double dWert, int iArt, object p2) => GetEck(dWert, iArt, p2 as string, -1, false);
		public unsafe string getArt(bool bRefresh) => Satz.GetTrim("art", bRefresh);
		public unsafe double getVK(bool bRefresh) => Satz.GetDouble("vk", bRefresh);
		public unsafe int getSatzNr(bool bRefresh) => Satz.SatzNr;
		public unsafe string getWaehrung(bool bRefresh) => Satz.GetTrim("waehrung", bRefresh);
	}
}
