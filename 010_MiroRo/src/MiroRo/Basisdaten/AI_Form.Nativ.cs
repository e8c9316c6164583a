/*
 * Binds AI_Form to records of the formen table through m_pForm. getObjList wraps the cached
 * records of Module1.Formen ordered by number, and getText reads the TEXT field. ZZZLL_Destroy
 * frees the pointer only when m_bPtrToDelete marks it as owned.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Form
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pForm);
		public unsafe AI_Form()
		{
			this.m_pForm = Nativ.Zeiger<CAI_Form>(new DBSatz("formen"));
		}
		public unsafe void ZZZLL_Destroy()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pForm);
			this.m_pForm = null;
		}
		/// <summary>
		/// The entries of the catalogue table, by number.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_Form[] getObjList(bool bRefresh)
		{
			List<DBSatz> l = Module1.NachNummer(Module1.Formen, "nummer", bRefresh);
			MiroRo.Basisdaten.AI_Form[] a = new MiroRo.Basisdaten.AI_Form[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Form(Nativ.Zeiger<CAI_Form>(l[i]));
			return a;
		}
		public unsafe string getText(bool bRefresh, int i1) => Satz.Text("text", bRefresh, i1);
		/// <summary>
		/// Returns an empty string when no valid record has number lNo; the wrapper is disposed
		/// when the using block ends.
		/// </summary>
		public unsafe static string getText(int lNo, bool bRefresh)
		{
			using (MiroRo.Basisdaten.AI_Form o = getObject(lNo, bRefresh))
				return o.istGueltig() ? o.getText(false) : "";
		}
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe int getNr() => Satz.GetInt("nummer", false);
	}
}
