/*
 * Wraps a country-of-origin record held behind a native pointer: the static lookups wrap records
 * found in Module1.Herkuenfte, and the getters read trimmed fields from the wrapped record.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Herkunft
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pHerkunft);
		public unsafe AI_Herkunft()
		{
			this.m_pHerkunft = Nativ.Zeiger<CAI_Herkunft>(new DBSatz("herkunft"));
		}
		public unsafe void ReleaseNative()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pHerkunft);
			// The pointer is cleared even when the flag leaves the record unfreed.
			this.m_pHerkunft = null;
		}
		/// <summary>
		/// The countries of origin (table HERKUNFT: NUMMER, LAND, ISO), by number.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_Herkunft[] getObjList(bool bRefresh)
		{
			List<DBSatz> l = Module1.NachNummer(Module1.Herkuenfte, "nummer", bRefresh);
			MiroRo.Basisdaten.AI_Herkunft[] a = new MiroRo.Basisdaten.AI_Herkunft[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Herkunft(Nativ.Zeiger<CAI_Herkunft>(l[i]));
			return a;
		}
		public unsafe static MiroRo.Basisdaten.AI_Herkunft getObject(string strNr, bool bRefresh)
		{
			DBSatz satz = Module1.Herkuenfte.SucheNrText("nummer", strNr, bRefresh);
			// A number with no record gives a wrapper over a new, empty HERKUNFT record instead of
			// null, so callers test istGueltig.
			return satz != null ? new MiroRo.Basisdaten.AI_Herkunft(Nativ.Zeiger<CAI_Herkunft>(satz)) : new MiroRo.Basisdaten.AI_Herkunft();
		}
		public unsafe string getLand(bool bRefresh) => Satz.GetTrim("land", bRefresh);
		public unsafe static string getLand(string strNr, bool bRefresh)
		{
			// The using block disposes the temporary wrapper once the land is read; an invalid
			// wrapper gives "".
			using (MiroRo.Basisdaten.AI_Herkunft h = getObject(strNr, bRefresh))
				return h.istGueltig() ? h.getLand(false) : "";
		}
		public unsafe string getISO(bool bRefresh) => Satz.GetTrim("iso", bRefresh);
		/// <summary>
		/// The null test short-circuits, so IstGueltig is read only when a record is present.
		/// </summary>
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
	}
}
