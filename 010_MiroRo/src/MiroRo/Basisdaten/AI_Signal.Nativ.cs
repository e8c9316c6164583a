/*
 * Wraps one SIGNALE record through a native pointer resolved by the Satz property. getObjList
 * returns signals in number order. getObject finds one signal by its text number and falls back to
 * a fresh record instead of null. The static getText relies on that fallback and returns an empty
 * string for unknown numbers.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Signal
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pSignal);
		public unsafe AI_Signal()
		{
			this.m_pSignal = Nativ.Zeiger<CAI_Signal>(new DBSatz("signale"));
		}
		/// <summary>
		/// The entries of the catalogue table, by number.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_Signal[] getObjList(bool bRefresh)
		{
			List<DBSatz> l = Module1.NachNummer(Module1.Signale, "nummer", bRefresh);
			MiroRo.Basisdaten.AI_Signal[] a = new MiroRo.Basisdaten.AI_Signal[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Signal(Nativ.Zeiger<CAI_Signal>(l[i]));
			return a;
		}
		public unsafe static MiroRo.Basisdaten.AI_Signal getObject(string strNr, bool bRefresh)
		{
			// The number is passed as text to SucheNrText, the same lookup that the client and
			// target-group tables use.
			DBSatz satz = Module1.Signale.SucheNrText("nummer", strNr, bRefresh);
			return satz != null ? new MiroRo.Basisdaten.AI_Signal(Nativ.Zeiger<CAI_Signal>(satz)) : new MiroRo.Basisdaten.AI_Signal();
		}
		public unsafe string getText(bool bRefresh) => Satz.GetTrim("text", bRefresh);
		public unsafe static string getText(string strNr, bool bRefresh)
		{
			using (MiroRo.Basisdaten.AI_Signal o = getObject(strNr, bRefresh))
				return o.istGueltig() ? o.getText(false) : "";
		}
		public unsafe string getNummer(bool bRefresh) => Satz.GetTrim("nummer", bRefresh);
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe void OnFinalize()
		{
			// Frees only when owned, but always clears the pointer.
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pSignal);
			this.m_pSignal = null;
		}
	}
}
