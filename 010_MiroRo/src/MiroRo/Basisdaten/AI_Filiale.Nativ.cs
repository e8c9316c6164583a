/*
 * Binds AI_Filiale to records of the filialen table through the native pointer m_pFiliale, which
 * Satz resolves into a DBSatz for every getter and setter. Lists and lookups go through the shared
 * collection Module1.FilialenColl. getObjList filters and sorts its records, getObject and load
 * find a record by number, and loadWithILN finds one by ILN. Getters read one field with an
 * optional refresh, and setters write one field and pass bWrite on to Satz.Set. getMandant and
 * getMandWaehrung follow the branch to its company and from there to the client.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Filiale
	{
		/// <summary>
		/// Resolved anew on each access, so after load or loadWithILN swap m_pFiliale, every getter
		/// reads the new record.
		/// </summary>
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pFiliale);
		public unsafe AI_Filiale()
		{
			// A fresh DBSatz for table filialen, separate from the cached records that getObjList,
			// getObject and load hand out.
			this.m_pFiliale = Nativ.Zeiger<CAI_Filiale>(new DBSatz("filialen"));
		}
		/// <summary>
		/// Frees the native record only when this instance owns it (m_bPtrToDelete) and leaves
		/// borrowed cached records alone; the pointer is cleared either way.
		/// </summary>
		public unsafe void jxb()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pFiliale);
			this.m_pFiliale = null;
		}
		/// <summary>
		/// The branches of the branch table, by number (sort_nr) or display position (sort_anzeige,
		/// ANZ_POS), optionally only the current user's branches and only those of one type.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_Filiale[] getObjList(MiroRo.Basisdaten.AI_Filiale.SortModus modus, bool bRefresh, bool bNurLager, bool bNurBenutzerFil, MiroRo.Basisdaten.AI_Filiale.enumFILIALTYP filTyp)
		{
			// Copies the cached records, so the filters and sorts below never shrink or reorder
			// the shared collection.
			List<DBSatz> l = new List<DBSatz>(Module1.Liste(Module1.FilialenColl(), bRefresh));
			// The filters apply in order: store flag, then the user's branches, then type; each
			// FindAll builds a new list.
			if (bNurLager)
				l = l.FindAll(s => s.GetJN("ist_lager", false));
			if (bNurBenutzerFil)
			{
				// The object from USR_HisMandant.Exemplar must be a HisUsr.USR_User, or the cast
				// throws. Its branch numbers are compared as exact strings against the trimmed
				// NUMMER, so an entry "12 " matches no branch.
				List<string> filialen = new List<string>(((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).getFilialen());
				l = l.FindAll(s => filialen.Contains(s.GetTrim("nummer", false)));
			}
			// NOTHING turns the type filter off; any other value keeps only records whose TYP
			// equals that value's integer.
			if (filTyp != MiroRo.Basisdaten.AI_Filiale.enumFILIALTYP.NOTHING)
				l = l.FindAll(s => s.GetInt("typ", false) == (int)filTyp);
			// Any other modus leaves the records in the order the collection returned them.
			if (modus == SortModus.sort_nr)
				l.Sort((x, y) => DBSatz.VergleicheNr(x, y, "nummer"));
			else if (modus == SortModus.sort_anzeige)
				l.Sort((x, y) => DBSatz.VergleicheNr(x, y, "anz_pos"));
			MiroRo.Basisdaten.AI_Filiale[] a = new MiroRo.Basisdaten.AI_Filiale[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Filiale(Nativ.Zeiger<CAI_Filiale>(l[i]));
			return a;
		}
		public unsafe static MiroRo.Basisdaten.AI_Filiale getObject(string strNr, bool bRefresh)
		{
			// A miss returns a wrapper on a new DBSatz instead of null, so callers test istGueltig
			// rather than null.
			DBSatz satz = Nativ.Objekt<DBSatzListe>(Module1.FilialenColl()).SucheNrText("nummer", strNr, bRefresh);
			return satz != null ? new MiroRo.Basisdaten.AI_Filiale(Nativ.Zeiger<CAI_Filiale>(satz)) : new MiroRo.Basisdaten.AI_Filiale();
		}
		public unsafe string getNummer(bool bRefresh) => Satz.GetTrim("nummer", bRefresh);
		/// <summary>
		/// Casts the stored TYP number as it is, without checking that it is a defined
		/// enumFILIALTYP member.
		/// </summary>
		public unsafe MiroRo.Basisdaten.AI_Filiale.enumFILIALTYP getFilTyp(bool bRefresh) => (MiroRo.Basisdaten.AI_Filiale.enumFILIALTYP)Satz.GetInt("typ", bRefresh);
		public unsafe string getKurz(bool bRefresh) => Satz.GetTrim("kurz", bRefresh);
		public unsafe string getName1(bool bRefresh) => Satz.GetTrim("name1", bRefresh);
		public unsafe string getName2(bool bRefresh) => Satz.GetTrim("name2", bRefresh);
		public unsafe string getLand(bool bRefresh) => Satz.GetTrim("land", bRefresh);
		public unsafe string getPLZ(bool bRefresh) => Satz.GetTrim("plz", bRefresh);
		public unsafe string getOrt(bool bRefresh) => Satz.GetTrim("ort", bRefresh);
		public unsafe string getStrasse(bool bRefresh) => Satz.GetTrim("strasse", bRefresh);
		public unsafe string getTelefon(bool bRefresh) => Satz.GetTrim("telefon", bRefresh);
		public unsafe string getEMail(bool bRefresh) => Satz.GetTrim("email", bRefresh);
		public unsafe int getTyp(bool bRefresh) => Satz.GetInt("typ", bRefresh);
		public unsafe int getKontoLs(bool bRefresh) => Satz.GetInt("kontols", bRefresh);
		public unsafe string getILN(bool bRefresh) => Satz.GetTrim("ILN", bRefresh);
		public unsafe string getFirma(bool bRefresh) => Satz.GetTrim("firma", bRefresh);
		public unsafe string getAnzPos(bool bRefresh) => Satz.GetTrim("anz_pos", bRefresh);
		public unsafe bool getIst_Lager(bool bRefresh) => Satz.GetJN("ist_lager", bRefresh);
		public unsafe string getEV_Nr(bool bRefresh) => Satz.GetTrim("ev_nr", bRefresh);
		public unsafe string getEV_Nr2(bool bRefresh) => Satz.GetTrim("ev_nr2", bRefresh);
		public unsafe string getEV_Passwort(bool bRefresh) => Satz.GetTrim("ev_passw", bRefresh);
		public unsafe string getEV_Passwort2(bool bRefresh) => Satz.GetTrim("ev_passw2", bRefresh);
		public unsafe bool getIst_EAN(bool bRefresh) => Satz.GetBool("ist_ean", bRefresh);
		public unsafe string getWaehrung(bool bRefresh) => Satz.GetTrim("waehrung", bRefresh);
		/// <summary>
		/// The currency of the branch's client (MANDANT.WAEHRUNG).
		/// </summary>
		public unsafe string getMandWaehrung(bool bRefresh)
		{
			// bRefresh reaches only the reads inside getMandant; the client record itself comes
			// from the cache, and an invalid client wrapper gives an empty string.
			using (AI_Mandant m = AI_Mandant.getObject(getMandant(bRefresh), false))
				return m.istGueltig() ? m.getWaehrung(false) : "";
		}
		/// <summary>
		/// The client of the branch's company (FIRMEN.MANDANT).
		/// </summary>
		public unsafe string getMandant(bool bRefresh)
		{
			// The company is looked up without refresh whatever bRefresh is; only the read of the
			// branch's own FIRMA honours it. An invalid company wrapper gives an empty client.
			using (AI_Firma f = AI_Firma.getObject(getFirma(bRefresh), false))
				return f.istGueltig() ? f.getMandant(false) : "";
		}
		public unsafe int getOrModus(bool bRefresh) => Satz.GetInt("or_modus", bRefresh);
		public unsafe string getOrHaendlerFiliale(bool bRefresh) => Satz.GetTrim("or_hdlfil", bRefresh);
		public unsafe bool getInaktiv(bool bRefresh) => Satz.GetBool("inaktiv", bRefresh);
		public unsafe bool getIst_WortmannWSTN(bool bRefresh) => Satz.GetBool("wortmann", bRefresh);
		public unsafe string getSchliessungsDatumISO(bool bRefresh) => Satz.GetTrim("schliessdt", bRefresh);
		public unsafe string getW_IdNr(bool bRefresh) => Satz.GetTrim("w_idnr", bRefresh);
		/// <summary>
		/// The day of the branch's last sale (VERKAUF) and return (RCKNAHME); DateTime.MinValue when none.
		/// </summary>
		public unsafe System.DateTime getLetztesVerkaufsdatum(bool bRefresh) => Stammdaten.LetztesDatum("verkauf", getNummer(bRefresh));
		public unsafe System.DateTime getLetztesRuecknahmedatum(bool bRefresh) => Stammdaten.LetztesDatum("rcknahme", getNummer(bRefresh));
		/// <summary>
		/// The key field goes through Stammdaten.SetzeNummer together with bDupKey, not through
		/// Satz.Set like the other setters.
		/// </summary>
		public unsafe bool setNummer(bool bDupKey, string strNummer, bool bWrite) => Stammdaten.SetzeNummer(Satz, "nummer", bDupKey, strNummer, bWrite);
		public unsafe bool setFilTyp(MiroRo.Basisdaten.AI_Filiale.enumFILIALTYP ftyp, bool bWrite) => Satz.Set("typ", (int)ftyp, bWrite);
		public unsafe bool setName1(string strName1, bool bWrite) => Satz.Set("name1", strName1, bWrite);
		public unsafe bool setName2(string strName2, bool bWrite) => Satz.Set("name2", strName2, bWrite);
		public unsafe bool setStrasse(string strStrasse, bool bWrite) => Satz.Set("strasse", strStrasse, bWrite);
		public unsafe bool setPLZ(string strPLZ, bool bWrite) => Satz.Set("plz", strPLZ, bWrite);
		public unsafe bool setOrt(string strOrt, bool bWrite) => Satz.Set("ort", strOrt, bWrite);
		public unsafe bool setILN(string strILN, bool bWrite) => Satz.Set("ILN", strILN, bWrite);
		public unsafe bool setEV_Nr(string strEV_Nr, bool bWrite) => Satz.Set("ev_nr", strEV_Nr, bWrite);
		public unsafe bool setEV_Nr2(string strEV_Nr2, bool bWrite) => Satz.Set("ev_nr2", strEV_Nr2, bWrite);
		public unsafe bool setEV_Passwort(string strEV_Passwort, bool bWrite) => Satz.Set("ev_passw", strEV_Passwort, bWrite);
		public unsafe bool setEV_Passwort2(string strEV_Passwort2, bool bWrite) => Satz.Set("ev_passw2", strEV_Passwort2, bWrite);
		/// <summary>
		/// Nothing is set (false) when the caller reports the table without the field.
		/// </summary>
		public unsafe bool setIst_EAN(bool bIst_EAN, bool bFeldVorhanden, bool bWrite) => bFeldVorhanden && Satz.Set("ist_ean", bIst_EAN, bWrite);
		public unsafe bool setInaktiv(bool bInaktiv, bool bWrite) => Satz.Set("inaktiv", bInaktiv, bWrite);
		public unsafe bool setIst_WortmannWSTN(bool bIst_WortmannWSTN, bool bWrite) => Satz.Set("wortmann", bIst_WortmannWSTN, bWrite);
		public unsafe bool setSchliessungsDatumISO(string strSchliessDatISO, bool bWrite) => Satz.Set("schliessdt", strSchliessDatISO, bWrite);
		public unsafe bool setW_IdNr(string strW_IdNr, bool bWrite) => Satz.Set("w_idnr", strW_IdNr, bWrite);
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		/// <summary>
		/// The number of the branch whose orchestrator dealer branch (OR_HDLFIL) is str0; the transfer
		/// branch strUmlagerFiliale when there is none.
		/// </summary>
		public unsafe static string getFilialeAusOrHaendlerFil(string str0, string strUmlagerFiliale)
		{
			// Example: if str0 is "4711" and a branch has OR_HDLFIL 4711 and NUMMER 03, the result
			// is 03. With no such branch, or with str0 null or blank, the result is
			// strUmlagerFiliale, even when some branch has a blank OR_HDLFIL.
			DBSatz satz = Nativ.Objekt<DBSatzListe>(Module1.FilialenColl()).SucheText("or_hdlfil", str0, false);
			return satz != null && (str0 ?? "").Trim() != "" ? satz.GetTrim("nummer", false) : strUmlagerFiliale;
		}
		/// <summary>
		/// The numbers of all branches, in the order of the branch table.
		/// </summary>
		public static unsafe string[] getStringVector()
		{
			// Reads the cached collection without refresh and applies no filter, so store and
			// inactive branches are included.
			List<string> l = new List<string>();
			foreach (DBSatz s in Module1.Liste(Module1.FilialenColl(), false))
				l.Add(s.GetTrim("nummer", false));
			return l.ToArray();
		}
		/// <summary>
		/// The numbers of the branches of one client, in the order of the branch table.
		/// </summary>
		public static unsafe string[] getStringVector(string strMandant)
		{
			List<string> l = new List<string>();
			// Each branch is looked up again by number and disposed after the check. Its client is
			// compared with strMandant trimmed, so strMandant must not be null.
			foreach (string strNr in getStringVector())
				using (AI_Filiale f = getObject(strNr))
					if (f.getMandant() == strMandant.Trim())
						l.Add(strNr);
			return l.ToArray();
		}
		/// <summary>
		/// Asks TaldeVik.DBCode for the length of field nummer in table filialen, independent of
		/// any loaded record.
		/// </summary>
		public unsafe static int getLenNummer() => TaldeVik.DBCode.DBGetFeldLen("filialen", "nummer");
		/// <summary>
		/// Points this wrapper at the branch with this ILN; false when there is none.
		/// </summary>
		public unsafe bool loadWithILN(string strBranch)
		{
			// The search runs before the blank check, but a null or blank strBranch always returns
			// false, even if some branch has an empty ILN.
			DBSatz satz = Nativ.Objekt<DBSatzListe>(Module1.FilialenColl()).SucheText("iln", strBranch, false);
			if (satz == null || (strBranch ?? "").Trim() == "")
				return false;
			// The old record is freed only when owned, and then the wrapper borrows the cached
			// record. Clearing m_bPtrToDelete keeps jxb and later loads from freeing a record the
			// collection still holds.
			if (this.m_bPtrToDelete)
				Nativ.Freigeben(this.m_pFiliale);
			this.m_pFiliale = Nativ.Zeiger<CAI_Filiale>(satz);
			this.m_bPtrToDelete = false;
			return true;
		}
		/// <summary>
		/// Points this wrapper at the branch with this number; false when there is none.
		/// </summary>
		public unsafe bool load(string Key)
		{
			// Unlike loadWithILN, there is no blank check here; the result of SucheNrText alone
			// decides. On a miss the wrapper keeps its current record and ownership.
			DBSatz satz = Nativ.Objekt<DBSatzListe>(Module1.FilialenColl()).SucheNrText("nummer", Key, false);
			if (satz == null)
				return false;
			if (this.m_bPtrToDelete)
				Nativ.Freigeben(this.m_pFiliale);
			this.m_pFiliale = Nativ.Zeiger<CAI_Filiale>(satz);
			this.m_bPtrToDelete = false;
			return true;
		}
	}
}
