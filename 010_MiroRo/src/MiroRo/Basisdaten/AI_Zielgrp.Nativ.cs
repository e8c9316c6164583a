/*
 * Wraps one ZIELGRP record, a target group, through a native pointer resolved by the Satz
 * property. getObjList lists groups in number order. getObject finds one group by its text number
 * and falls back to a fresh record instead of null, so callers check istGueltig.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Zielgrp
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pZielgrp);
		public unsafe AI_Zielgrp()
		{
			this.m_pZielgrp = Nativ.Zeiger<CAI_Zielgrp>(new DBSatz("zielgrp"));
		}
		public unsafe void OnFinalize()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pZielgrp);
			// Frees only when owned, but always clears the pointer.
			this.m_pZielgrp = null;
		}
		/// <summary>
		/// The entries of the catalogue table, by number.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_Zielgrp[] getObjList(bool bRefresh)
		{
			List<DBSatz> l = Module1.NachNummer(Module1.Zielgruppen, "nummer", bRefresh);
			MiroRo.Basisdaten.AI_Zielgrp[] a = new MiroRo.Basisdaten.AI_Zielgrp[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Zielgrp(Nativ.Zeiger<CAI_Zielgrp>(l[i]));
			return a;
		}
		public unsafe static MiroRo.Basisdaten.AI_Zielgrp getObject(string strNr, bool bRefresh)
		{
			DBSatz satz = Module1.Zielgruppen.SucheNrText("nummer", strNr, bRefresh);
			// A fresh record stands in for no match.
			return satz != null ? new MiroRo.Basisdaten.AI_Zielgrp(Nativ.Zeiger<CAI_Zielgrp>(satz)) : new MiroRo.Basisdaten.AI_Zielgrp();
		}
		public unsafe string getText(bool bRefresh) => Satz.GetTrim("text", bRefresh);
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		/// <summary>
		/// Reads without refresh.
		/// </summary>
		public unsafe string getNummer() => Satz.GetTrim("nummer", false);
	}
}
