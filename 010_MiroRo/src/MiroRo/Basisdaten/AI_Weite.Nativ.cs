/*
 * Wraps one WEITEN record through a native pointer resolved by the Satz property. getObjList
 * returns entries in number order. The static getText looks an entry up by number, reads its text
 * and disposes the wrapper, returning an empty string when no valid entry exists.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Weite
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pWeite);
		public unsafe AI_Weite()
		{
			this.m_pWeite = Nativ.Zeiger<CAI_Weite>(new DBSatz("weiten"));
		}
		public unsafe void OnFinalize()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pWeite);
			// Clears the pointer even when this wrapper does not free it.
			this.m_pWeite = null;
		}
		/// <summary>
		/// The entries of the catalogue table, by number.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_Weite[] getObjList(bool bRefresh)
		{
			List<DBSatz> l = Module1.NachNummer(Module1.Weiten, "nummer", bRefresh);
			MiroRo.Basisdaten.AI_Weite[] a = new MiroRo.Basisdaten.AI_Weite[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Weite(Nativ.Zeiger<CAI_Weite>(l[i]));
			return a;
		}
		public unsafe string getText(bool bRefresh, int i1) => Satz.Text("text", bRefresh, i1);
		public unsafe static string getText(int lNo, bool bRefresh)
		{
			using (MiroRo.Basisdaten.AI_Weite o = getObject(lNo, bRefresh))
				return o.istGueltig() ? o.getText(false) : "";
		}
		/// <summary>
		/// STD_WEITE is read as a list of integers through Zahlen.
		/// </summary>
		public unsafe System.Collections.Generic.List<int> getSTDWeite(bool bRefresh) => Satz.Zahlen("std_weite", bRefresh);
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		/// <summary>
		/// Reads without refresh.
		/// </summary>
		public unsafe int getNr() => Satz.GetInt("nummer", false);
	}
}
