/*
 * Wraps one PREISAKT record, a price promotion, through a native pointer that the Satz property
 * resolves. getObjList can sort wrappers by promotion key. getObject finds one record by that key
 * and falls back to a fresh record instead of null. Prices are read as integers and the dates as
 * DateTime.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Preisaktion
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pPreisaktion);
		public unsafe AI_Preisaktion()
		{
			this.m_pPreisaktion = Nativ.Zeiger<CAI_Preisaktion>(new DBSatz("preisakt"));
		}
		public unsafe void DisposeNative()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pPreisaktion);
			this.m_pPreisaktion = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Preisaktion[] getObjList(MiroRo.Basisdaten.AI_Preisaktion.SortModus modus, bool bRefresh)
		{
			// Works on a copy so the sort leaves the source collection alone.
			List<DBSatz> l = new List<DBSatz>(Module1.Preisaktionen.Saetze(bRefresh));
			if (modus == SortModus.sort_aktion)
				l.Sort((x, y) => string.CompareOrdinal(x.GetTrim("aktion", false), y.GetTrim("aktion", false)));
			MiroRo.Basisdaten.AI_Preisaktion[] a = new MiroRo.Basisdaten.AI_Preisaktion[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Preisaktion(Nativ.Zeiger<CAI_Preisaktion>(l[i]));
			return a;
		}
		public unsafe static MiroRo.Basisdaten.AI_Preisaktion getObject(string strKurz, bool bRefresh)
		{
			DBSatz satz = Module1.Preisaktionen.SucheText("aktion", strKurz, bRefresh);
			// A fresh record stands in for no match; check istGueltig before use.
			return satz != null ? new MiroRo.Basisdaten.AI_Preisaktion(Nativ.Zeiger<CAI_Preisaktion>(satz)) : new MiroRo.Basisdaten.AI_Preisaktion();
		}
		public unsafe string getBezeich(bool bRefresh) => Satz.GetTrim("bezeich", bRefresh);
		public unsafe int getAlt_Preis(bool bRefresh) => Satz.GetInt("alt_preis", bRefresh);
		public unsafe int getPreis(bool bRefresh) => Satz.GetInt("preis", bRefresh);
		public unsafe System.DateTime getStartdat(bool bRefresh) => Satz.GetDatum("startdat", bRefresh);
		public unsafe System.DateTime getEnddat(bool bRefresh) => Satz.GetDatum("enddat", bRefresh);
		public unsafe string getAktion(bool bRefresh) => Satz.GetTrim("aktion", bRefresh);
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
	}
}
