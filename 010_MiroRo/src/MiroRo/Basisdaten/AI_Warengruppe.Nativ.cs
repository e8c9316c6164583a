/*
 * Wraps one WARGRP record, a product group, through a native pointer resolved by the Satz
 * property. getObjList gives the groups in number order or in table order. getObject looks one
 * group up by number, and the static helpers getText and getWGRPArtiArt read a single field
 * through a wrapper they dispose at once. LenNummer asks the database layer for the stored width
 * of NUMMER.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Warengruppe
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pWarengruppe);
		public unsafe AI_Warengruppe()
		{
			this.m_pWarengruppe = Nativ.Zeiger<CAI_Warengruppe>(new DBSatz("wargrp"));
		}
		public unsafe void OnFinalize()
		{
			// Frees only when owned, but always clears the pointer.
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pWarengruppe);
			this.m_pWarengruppe = null;
		}
		/// <summary>
		/// The entries of the catalogue table, by number (sort_nr) or in table order.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_Warengruppe[] getObjList(MiroRo.Basisdaten.AI_Warengruppe.SortModus modus, bool bRefresh)
		{
			// Only the table-order branch copies Saetze; the sort_nr branch uses the list returned
			// by NachNummer.
			List<DBSatz> l = modus == SortModus.sort_nr ? Module1.NachNummer(Module1.Warengruppen, "nummer", bRefresh) : new List<DBSatz>(Module1.Warengruppen.Saetze(bRefresh));
			MiroRo.Basisdaten.AI_Warengruppe[] a = new MiroRo.Basisdaten.AI_Warengruppe[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Warengruppe(Nativ.Zeiger<CAI_Warengruppe>(l[i]));
			return a;
		}
		public unsafe static MiroRo.Basisdaten.AI_Warengruppe getObject(string strNr, bool bRefresh)
		{
			// Uses SucheText on NUMMER, whereas the signal and target-group tables use SucheNrText
			// for their numbers.
			DBSatz satz = Module1.Warengruppen.SucheText("nummer", strNr, bRefresh);
			return satz != null ? new MiroRo.Basisdaten.AI_Warengruppe(Nativ.Zeiger<CAI_Warengruppe>(satz)) : new MiroRo.Basisdaten.AI_Warengruppe();
		}
		public unsafe string getText(bool bRefresh, int i1) => Satz.Text("text", bRefresh, i1);
		public unsafe static string getText(string strNr, bool bRefresh)
		{
			using (MiroRo.Basisdaten.AI_Warengruppe o = getObject(strNr, bRefresh))
				return o.istGueltig() ? o.getText(false) : "";
		}
		public unsafe string getNummer(bool bRefresh) => Satz.GetTrim("nummer", bRefresh);
		public unsafe System.Collections.Generic.List<int> getEASWgrp(bool bRefresh) => Satz.Zahlen("eas_wgrp", bRefresh);
		public unsafe int getEtArt(bool bRefresh) => Satz.GetInt("etart", bRefresh);
		public unsafe int getArtiArt(bool bRefresh) => Satz.GetInt("artiart", bRefresh);
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		/// <summary>
		/// Queried on every read; nothing is cached.
		/// </summary>
		public unsafe static int LenNummer => TaldeVik.DBCode.DBGetFeldLen("wargrp", "nummer");
		/// <summary>
		/// The article kind of the product group (0 when there is no such group); the plainest table
		/// keeps no kind per supplier, so strLief does not change it.
		/// </summary>
		public unsafe static int getWGRPArtiArt(string strWGrp, string strLief)
		{
			// The wrapper is disposed before the value is returned.
			using (MiroRo.Basisdaten.AI_Warengruppe w = getObject(strWGrp, false))
				return w.istGueltig() ? w.getArtiArt(false) : 0;
		}
	}
}
