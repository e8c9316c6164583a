/*
 * Wraps one SAISONS record through a native pointer resolved by the Satz property. getObjList
 * lists only seasons with a positive number. getSaison scans the same number-sorted list to find
 * the season that contains a given day. The static getText looks a season up by number and
 * disposes the wrapper after reading its text.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Saison
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pSaison);
		public unsafe AI_Saison()
		{
			this.m_pSaison = Nativ.Zeiger<CAI_Saison>(new DBSatz("saisons"));
		}
		public unsafe void OnFinalize()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pSaison);
			this.m_pSaison = null;
		}
		/// <summary>
		/// The entries of the catalogue table, by number; the fixed seasons
		/// (AKTSAISON 0, VORSAISON -1, VORVORSAISON -2) are found by getObject only.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_Saison[] getObjList(bool bRefresh)
		{
			List<DBSatz> l = Module1.NachNummer(Module1.Saisons, "nummer", bRefresh);
			// Drops numbers of 0 and below after sorting, so the numbers -2, 0, 3 and 5 leave 3
			// and 5.
			l = l.FindAll(x => x.GetInt("nummer", false) > 0);
			MiroRo.Basisdaten.AI_Saison[] a = new MiroRo.Basisdaten.AI_Saison[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Saison(Nativ.Zeiger<CAI_Saison>(l[i]));
			return a;
		}
		public unsafe string getText(bool bRefresh, int i1) => Satz.Text("text", bRefresh, i1);
		public unsafe static string getText(int lNo, bool bRefresh)
		{
			using (MiroRo.Basisdaten.AI_Saison o = getObject(lNo, bRefresh))
				return o.istGueltig() ? o.getText(false) : "";
		}
		public unsafe int getNr(bool bRefresh) => Satz.GetInt("nummer", bRefresh);
		public unsafe System.DateTime getVonDatum(bool bRefresh) => Satz.GetDatum("von", bRefresh);
		public unsafe System.DateTime getBisDatum(bool bRefresh) => Satz.GetDatum("bis", bRefresh);
		public unsafe System.Collections.Generic.List<int> getSTDSaison(bool bRefresh) => Satz.Zahlen("std_saison", bRefresh);
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		/// <summary>
		/// The number of the season whose VON-BIS span holds the day; int.MaxValue when none does.
		/// </summary>
		public unsafe static int getSaison(System.DateTime dtUmsatz)
		{
			foreach (DBSatz satz in Module1.NachNummer(Module1.Saisons, "nummer", false))
			{
				// Only positive numbers with a set VON count, and times of day are ignored. An
				// empty BIS leaves the season open-ended. Because the list is in number order,
				// when two spans overlap the lower number wins: if season 1 runs from VON 10 to
				// BIS 20 and season 2 from VON 15, a day in between returns 1.
				if (satz.GetInt("nummer", false) > 0 && satz.GetDatum("von", false) != DateTime.MinValue && satz.GetDatum("von", false) <= dtUmsatz.Date
					&& (satz.GetDatum("bis", false) == DateTime.MinValue || dtUmsatz.Date <= satz.GetDatum("bis", false)))
					return satz.GetInt("nummer", false);
			}
			return int.MaxValue;
		}
	}
}
