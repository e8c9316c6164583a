/*
 * Wraps one PREISKL record, a price class, through a native pointer resolved by the Satz property.
 * getObjList returns the classes in number order. The static getText reads one class's text by
 * number and disposes the wrapper before returning.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Preisklasse
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pPreisklasse);
		public unsafe AI_Preisklasse()
		{
			this.m_pPreisklasse = Nativ.Zeiger<CAI_Preisklasse>(new DBSatz("preiskl"));
		}
		public unsafe void OnFinalize()
		{
			// Frees only when owned, but always clears the pointer.
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pPreisklasse);
			this.m_pPreisklasse = null;
		}
		/// <summary>
		/// The entries of the catalogue table, by number.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_Preisklasse[] getObjList(bool bRefresh)
		{
			List<DBSatz> l = Module1.NachNummer(Module1.Preisklassen, "nummer", bRefresh);
			MiroRo.Basisdaten.AI_Preisklasse[] a = new MiroRo.Basisdaten.AI_Preisklasse[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Preisklasse(Nativ.Zeiger<CAI_Preisklasse>(l[i]));
			return a;
		}
		public unsafe string getText(bool bRefresh) => Satz.GetTrim("text", bRefresh);
		public unsafe static string getText(int lNo, bool bRefresh)
		{
			using (MiroRo.Basisdaten.AI_Preisklasse o = getObject(lNo, bRefresh))
				return o.istGueltig() ? o.getText(false) : "";
		}
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		/// <summary>
		/// Reads without refresh.
		/// </summary>
		public unsafe int getNr() => Satz.GetInt("nummer", false);
	}
}
