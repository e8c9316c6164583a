/*
 * Wraps one PREISGUE record, a price validity entry, through a native pointer resolved by the Satz
 * property on each access. The getters and setters map one to one onto fields. Each setter passes
 * bWrite through to DBSatz.Set, so several values can be set first and written with the last call.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_PreisGueltigkeit
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pPreisGueltigkeit);
		public unsafe AI_PreisGueltigkeit()
		{
			this.m_pPreisGueltigkeit = Nativ.Zeiger<CAI_PreisGueltigkeit>(new DBSatz("preisgue"));
		}
		public unsafe void DisposeNative()
		{
			// Frees only when owned, but always clears the pointer.
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pPreisGueltigkeit);
			this.m_pPreisGueltigkeit = null;
		}
		public unsafe string getMandant(bool bRefresh) => Satz.GetTrim("mandant", bRefresh);
		public unsafe string getIartNr(bool bRefresh) => Satz.GetTrim("iartnr", bRefresh);
		public unsafe string getGruppe(bool bRefresh) => Satz.GetTrim("gruppe", bRefresh);
		/// <summary>
		/// The validity dates are kept as text fields and returned trimmed, not converted to
		/// DateTime.
		/// </summary>
		public unsafe string getDatumAbISO(bool bRefresh) => Satz.GetTrim("datum_ab", bRefresh);
		public unsafe string getDatumBisISO(bool bRefresh) => Satz.GetTrim("datum_bis", bRefresh);
		public unsafe double getEKPreis(bool bRefresh) => Satz.GetDouble("ekpreis", bRefresh);
		public unsafe double getVKPreis(bool bRefresh) => Satz.GetDouble("vkpreis", bRefresh);
		public unsafe bool setMandant(string strMandant, bool bWrite) => Satz.Set("mandant", strMandant, bWrite);
		public unsafe bool setIartNr(string strIartNr, bool bWrite) => Satz.Set("iartnr", strIartNr, bWrite);
		public unsafe bool setGruppe(string strGruppe, bool bWrite) => Satz.Set("gruppe", strGruppe, bWrite);
		/// <summary>
		/// The text is stored as given, with no date check or conversion.
		/// </summary>
		public unsafe bool setDatumAbISO(string strDatumAb, bool bWrite) => Satz.Set("datum_ab", strDatumAb, bWrite);
		public unsafe bool setDatumBisISO(string strDatumBis, bool bWrite) => Satz.Set("datum_bis", strDatumBis, bWrite);
		public unsafe bool setEKPreis(double dEKPreis, bool bWrite) => Satz.Set("ekpreis", dEKPreis, bWrite);
		public unsafe bool setVKPreis(double dVKPreis, bool bWrite) => Satz.Set("vkpreis", dVKPreis, bWrite);
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
	}
}
