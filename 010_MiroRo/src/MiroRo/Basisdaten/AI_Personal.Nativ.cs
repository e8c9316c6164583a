/*
 * Wraps one PERSONAL record through a native pointer that the Satz property resolves for each
 * field read or write. A wrapper comes from the parameterless constructor (a fresh record), from
 * the constructor that searches the PERSONAL index, or from getObjList (all records in table
 * order). insert stamps client and number onto the record and appends it. OnFinalize frees the
 * pointer when this wrapper owns it.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Personal
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pPersonal);
		public unsafe AI_Personal()
		{
			this.m_pPersonal = Nativ.Zeiger<CAI_Personal>(new DBSatz("personal"));
		}
		public unsafe void OnFinalize()
		{
			// Clears the pointer even when it is not freed.
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pPersonal);
			this.m_pPersonal = null;
		}
		public unsafe string getNummer(bool bRefresh) => Satz.GetTrim("nummer", bRefresh);
		public unsafe string getMandant(bool bRefresh) => Satz.GetTrim("mandant", bRefresh);
		public unsafe string getAnrede(bool bRefresh) => Satz.GetTrim("anrede", bRefresh);
		/// <summary>
		/// NACHNAME and VORNAME are addressed in upper case, unlike the other fields of this table.
		/// </summary>
		public unsafe string getNachname(bool bRefresh) => Satz.GetTrim("NACHNAME", bRefresh);
		public unsafe string getVorname(bool bRefresh) => Satz.GetTrim("VORNAME", bRefresh);
		public unsafe string getStrasse(bool bRefresh) => Satz.GetTrim("strasse", bRefresh);
		public unsafe string getLand(bool bRefresh) => Satz.GetTrim("land", bRefresh);
		public unsafe string getPLZ(bool bRefresh) => Satz.GetTrim("plz", bRefresh);
		public unsafe string getOrt(bool bRefresh) => Satz.GetTrim("ort", bRefresh);
		public unsafe string getEMail(bool bRefresh) => Satz.GetTrim("email", bRefresh);
		public unsafe string getTelefon(bool bRefresh) => Satz.GetTrim("telefon", bRefresh);
		public unsafe string getBeschreibung1(bool bRefresh) => Satz.GetTrim("beschreib1", bRefresh);
		public unsafe System.DateTime getGeburtsdatum(bool bRefresh) => Satz.GetDatum("gebdatum", bRefresh);
		public unsafe System.DateTime getEintrittsdatum(bool bRefresh) => Satz.GetDatum("eintritt", bRefresh);
		public unsafe System.DateTime getAustrittsdatum(bool bRefresh) => Satz.GetDatum("austritt", bRefresh);
		public unsafe string getKundenRefNr(bool bRefresh) => Satz.GetTrim("kundrefnr", bRefresh);
		public unsafe string getVWLKonto(bool bRefresh) => Satz.GetTrim("vwlkonto", bRefresh);
		public unsafe bool setMandant(string strMandant, bool bWrite) => Satz.Set("mandant", strMandant, bWrite);
		public unsafe bool setNachname(string strNachname, bool bWrite) => Satz.Set("NACHNAME", strNachname, bWrite);
		public unsafe bool setVorname(string strVorname, bool bWrite) => Satz.Set("VORNAME", strVorname, bWrite);
		public unsafe bool setKundenRefNr(string strKundenRefNr, bool bWrite) => Satz.Set("kundrefnr", strKundenRefNr, bWrite);
		/// <summary>
		/// The staff member's name as "Nachname, Vorname"; empty when there is no such number.
		/// </summary>
		public unsafe static string getText(int lNo, bool bRefresh)
		{
			using (MiroRo.Basisdaten.AI_Personal p = getObject(lNo, bRefresh))
				return p.istGueltig() ? string.Format("{0}, {1}", p.getNachname(false), p.getVorname(false)) : "";
		}
		/// <summary>
		/// The staff member whose number (padded to the index key, as getObject formats it) the
		/// PERSONAL index finds; not found leaves an empty record.
		/// </summary>
		public unsafe AI_Personal(string strNummer, bool bRefresh)
		{
			// When the index search returns null, ?? substitutes a fresh PERSONAL record, so the
			// wrapper is never empty-handed and istGueltig tells the two cases apart.
			this.m_pPersonal = Nativ.Zeiger<CAI_Personal>(DBSatz.SucheIndex("personal", "personal", strNummer) ?? new DBSatz("personal"));
		}
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		/// <summary>
		/// Appends this staff member (with what is set so far) under the client and number.
		/// </summary>
		public unsafe void insert(string strMandant, string strVerkaeuferNr)
		{
			// Both fields are set with bWrite false so that nothing is written on its own;
			// Einfuegen then stores the record with them already in place.
			Satz.Set("mandant", strMandant, false);
			Satz.Set("nummer", strVerkaeuferNr, false);
			Satz.Einfuegen();
		}
		public unsafe static MiroRo.Basisdaten.AI_Personal[] getObjList()
		{
			// Uses the list from Saetze directly, without copying or sorting, so the result keeps
			// table order.
			List<DBSatz> l = Module1.Personal.Saetze(false);
			MiroRo.Basisdaten.AI_Personal[] a = new MiroRo.Basisdaten.AI_Personal[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Personal(Nativ.Zeiger<CAI_Personal>(l[i]));
			return a;
		}
	}
}
