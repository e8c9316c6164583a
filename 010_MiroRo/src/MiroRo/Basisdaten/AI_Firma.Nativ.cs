/*
 * Binds AI_Firma to records of the firmen table through the native pointer m_pFirma, which Satz
 * resolves into a DBSatz on every call. getObjList and getObject work on the shared collection
 * Module1.Firmen. Getters read single fields with an optional refresh, and setters write single
 * fields and pass bWrite on. Two getters turn stored codes into text: the legal form through
 * Module1, and the salutation through Module1.Anreden.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Firma
	{
		/// <summary>
		/// Resolved on each access, so all members follow whatever pointer m_pFirma holds at that
		/// moment.
		/// </summary>
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pFirma);
		public unsafe AI_Firma()
		{
			this.m_pFirma = Nativ.Zeiger<CAI_Firma>(new DBSatz("firmen"));
		}
		/// <summary>
		/// Frees the record only when owned (m_bPtrToDelete) and clears m_pFirma in every case.
		/// </summary>
		public unsafe void jxd()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pFirma);
			this.m_pFirma = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Firma[] getObjList(MiroRo.Basisdaten.AI_Firma.SortModus modus, bool bRefresh)
		{
			// Sorts a copy, so Module1.Firmen keeps its own order; any modus other than sort_nr
			// keeps that order in the result as well.
			List<DBSatz> l = new List<DBSatz>(Module1.Firmen.Saetze(bRefresh));
			if (modus == SortModus.sort_nr)
				l.Sort((x, y) => DBSatz.VergleicheNr(x, y, "nummer"));
			MiroRo.Basisdaten.AI_Firma[] a = new MiroRo.Basisdaten.AI_Firma[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Firma(Nativ.Zeiger<CAI_Firma>(l[i]));
			return a;
		}
		public unsafe static MiroRo.Basisdaten.AI_Firma getObject(string strNr, bool bRefresh)
		{
			// A miss gives a wrapper on a new firmen record, never null, so check istGueltig
			// before reading fields.
			DBSatz satz = Module1.Firmen.SucheNrText("nummer", strNr, bRefresh);
			return satz != null ? new MiroRo.Basisdaten.AI_Firma(Nativ.Zeiger<CAI_Firma>(satz)) : new MiroRo.Basisdaten.AI_Firma();
		}
		public unsafe string getNummer(bool bRefresh) => Satz.GetTrim("nummer", bRefresh);
		public unsafe string getName1(bool bRefresh) => Satz.GetTrim("name1", bRefresh);
		public unsafe string getName2(bool bRefresh) => Satz.GetTrim("name2", bRefresh);
		public unsafe string getLand(bool bRefresh) => Satz.GetTrim("land", bRefresh);
		public unsafe string getPLZ(bool bRefresh) => Satz.GetTrim("plz", bRefresh);
		public unsafe string getOrt(bool bRefresh) => Satz.GetTrim("ort", bRefresh);
		public unsafe string getStrasse(bool bRefresh) => Satz.GetTrim("strasse", bRefresh);
		public unsafe string getTelefon(bool bRefresh) => Satz.GetTrim("telefon", bRefresh);
		public unsafe string getILN(bool bRefresh) => Satz.GetTrim("iln", bRefresh);
		public unsafe string getEV_Nr(bool bRefresh) => Satz.GetTrim("ev_nr", bRefresh);
		public unsafe string getUStID(bool bRefresh) => Satz.GetTrim("ustid", bRefresh);
		/// <summary>
		/// The client number that AI_Filiale.getMandant reaches from a branch through its company.
		/// </summary>
		public unsafe string getMandant(bool bRefresh) => Satz.GetTrim("mandant", bRefresh);
		public unsafe int getDHL_Id(bool bRefresh) => Satz.GetInt("dhl_id", bRefresh);
		public unsafe int getVersandXMLExport(bool bRefresh) => Satz.GetInt("vs_xmlexp", bRefresh);
		public unsafe string getECC_ID(bool bRefresh) => Satz.GetTrim("ecc_id", bRefresh);
		public unsafe string getECC_Passwort(bool bRefresh) => Satz.GetTrim("ecc_passw", bRefresh);
		public unsafe int getRechtsForm(bool bRefresh) => Satz.GetInt("rechtsform", bRefresh);
		/// <summary>
		/// The text of the company's legal form (table RECHTSFO, see Module1.gza).
		/// </summary>
		public unsafe string getRechtsFormText(bool bRefresh) => new string(Module1.getStr(Module1.gza(getRechtsForm(bRefresh))));
		public unsafe string getW_IdNr(bool bRefresh) => Satz.GetTrim("w_idnr", bRefresh);
		public unsafe string getElsterSteuerNr(bool bRefresh) => Satz.GetTrim("elst_stnr", bRefresh);
		public unsafe bool getIstNatuerlichePerson(bool bRefresh) => Satz.GetBool("nat_person", bRefresh);
		public unsafe string getNatPersIdNr(bool bRefresh) => Satz.GetTrim("np_idnr", bRefresh);
		public unsafe int getNatPersAnrede(bool bRefresh) => Satz.GetInt("np_anrede", bRefresh);
		/// <summary>
		/// The text of the natural person's salutation number (table ANREDE: NUMMER, TEXT).
		/// </summary>
		public unsafe string getNatPersAnredeText(bool bRefresh)
		{
			// bRefresh serves twice: it re-reads NP_ANREDE and refreshes the salutation search. A
			// number with no ANREDE record gives an empty string.
			DBSatz satz = Module1.Anreden.SucheNr("nummer", getNatPersAnrede(bRefresh), bRefresh);
			return satz == null ? "" : satz.GetTrim("text", false);
		}
		public unsafe string getNatPersVorname(bool bRefresh) => Satz.GetTrim("np_vorname", bRefresh);
		public unsafe string getNatPersNachname(bool bRefresh) => Satz.GetTrim("np_nachnam", bRefresh);
		public unsafe string getNatPersNamenszusatz(bool bRefresh) => Satz.GetTrim("np_zusatz", bRefresh);
		/// <summary>
		/// Read as a DateTime through GetDatum and written back as one by setNatPersGeburtsdatum.
		/// </summary>
		public unsafe System.DateTime getNatPersGeburtsdatum(bool bRefresh) => Satz.GetDatum("np_gebdat", bRefresh);
		/// <summary>
		/// The key goes through Stammdaten.SetzeNummer together with bDupKey, while the field
		/// setters below call Satz.Set directly.
		/// </summary>
		public unsafe bool setNummer(bool bDupKey, string strNummer, bool bWrite) => Stammdaten.SetzeNummer(Satz, "nummer", bDupKey, strNummer, bWrite);
		public unsafe bool setName1(string strName1, bool bWrite) => Satz.Set("name1", strName1, bWrite);
		public unsafe bool setName2(string strName2, bool bWrite) => Satz.Set("name2", strName2, bWrite);
		public unsafe bool setStrasse(string strStrasse, bool bWrite) => Satz.Set("strasse", strStrasse, bWrite);
		public unsafe bool setPLZ(string strPLZ, bool bWrite) => Satz.Set("plz", strPLZ, bWrite);
		public unsafe bool setOrt(string strOrt, bool bWrite) => Satz.Set("ort", strOrt, bWrite);
		public unsafe bool setILN(string strILN, bool bWrite) => Satz.Set("iln", strILN, bWrite);
		public unsafe bool setEV_NR(string strEV_NR, bool bWrite) => Satz.Set("ev_nr", strEV_NR, bWrite);
		public unsafe bool setMandant(string strMandant, bool bWrite) => Satz.Set("mandant", strMandant, bWrite);
		public unsafe bool setECC_ID(string strECC_ID, bool bWrite) => Satz.Set("ecc_id", strECC_ID, bWrite);
		public unsafe bool setECC_Passwort(string strECC_Passwort, bool bWrite) => Satz.Set("ecc_passw", strECC_Passwort, bWrite);
		/// <summary>
		/// Stores the legal form code that getRechtsFormText resolves; nothing here checks that the
		/// code exists.
		/// </summary>
		public unsafe bool setRechtsForm(int lRechtsForm, bool bWrite) => Satz.Set("rechtsform", lRechtsForm, bWrite);
		public unsafe bool setW_IdNr(string strW_IdNr, bool bWrite) => Satz.Set("w_idnr", strW_IdNr, bWrite);
		public unsafe bool setElsterSteuerNr(string strElsterSteuerNr, bool bWrite) => Satz.Set("elst_stnr", strElsterSteuerNr, bWrite);
		public unsafe bool setIstNatuerlichePerson(bool bIstNatuerlichePerson, bool bWrite) => Satz.Set("nat_person", bIstNatuerlichePerson, bWrite);
		public unsafe bool setNatPersIdNr(string strNatPersIdNr, bool bWrite) => Satz.Set("np_idnr", strNatPersIdNr, bWrite);
		/// <summary>
		/// Stores only the salutation number, which getNatPersAnredeText later resolves into text.
		/// </summary>
		public unsafe bool setNatPersAnrede(int iNatPersAnrede, bool bWrite) => Satz.Set("np_anrede", iNatPersAnrede, bWrite);
		public unsafe bool setNatPersVorname(string strNatPersVorname, bool bWrite) => Satz.Set("np_vorname", strNatPersVorname, bWrite);
		public unsafe bool setNatPersNachname(string strNatPersNachname, bool bWrite) => Satz.Set("np_nachnam", strNatPersNachname, bWrite);
		public unsafe bool setNatPersNamenszusatz(string strNatPersNamenszusatz, bool bWrite) => Satz.Set("np_zusatz", strNatPersNamenszusatz, bWrite);
		public unsafe bool setNatPersGeburtsdatum(System.DateTime dtNatPersGeburtsdatum, bool bWrite) => Satz.Set("np_gebdat", dtNatPersGeburtsdatum, bWrite);
		public unsafe bool checkSteuerNummern(bool bRefresh) => throw new NotImplementedException("AI_Firma.checkSteuerNummern");
		/// <summary>
		/// False when Satz resolves to null or the record reports itself invalid.
		/// AI_Filiale.getMandant relies on this to turn a missing company into an empty client.
		/// </summary>
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		/// <summary>
		/// Asks TaldeVik.DBCode for the length of field nummer in table firmen, independent of any
		/// loaded record.
		/// </summary>
		public unsafe static int getLenNummer() => TaldeVik.DBCode.DBGetFeldLen("firmen", "nummer");
	}
}
