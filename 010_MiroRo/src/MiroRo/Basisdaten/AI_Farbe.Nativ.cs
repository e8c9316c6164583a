/*
 * Wraps records of the farben table as AI_Farbe objects. Each instance holds a native pointer
 * m_pFarbe, which Nativ.Objekt turns back into a DBSatz on every read through Satz. getObjList
 * attaches cached records ordered by number, and the default constructor attaches a new one.
 * ReleaseNative frees the pointer only when m_bPtrToDelete marks it as owned.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Farbe
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pFarbe);
		public unsafe AI_Farbe()
		{
			this.m_pFarbe = Nativ.Zeiger<CAI_Farbe>(new DBSatz("farben"));
		}
		public unsafe void ReleaseNative()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pFarbe);
			// m_pFarbe is cleared whether or not it was freed, so an instance that only borrowed a
			// cached record drops it without freeing it.
			this.m_pFarbe = null;
		}
		/// <summary>
		/// The entries of the catalogue table, by number.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_Farbe[] getObjList(bool bRefresh)
		{
			List<DBSatz> l = Module1.NachNummer(Module1.Farben, "nummer", bRefresh);
			MiroRo.Basisdaten.AI_Farbe[] a = new MiroRo.Basisdaten.AI_Farbe[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Farbe(Nativ.Zeiger<CAI_Farbe>(l[i]));
			return a;
		}
		public unsafe string getText(bool bRefresh, int i1) => Satz.Text("text", bRefresh, i1);
		public unsafe static string getText(int lNo, bool bRefresh)
		{
			using (MiroRo.Basisdaten.AI_Farbe o = getObject(lNo, bRefresh))
				return o.istGueltig() ? o.getText(false) : "";
		}
		public unsafe System.Collections.Generic.List<int> getEASFarbe(bool bRefresh) => Satz.Zahlen("eas_farbe", bRefresh);
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe int getNr() => Satz.GetInt("nummer", false);
	}
}
