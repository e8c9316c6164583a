/*
 * Backs a customer object with one record of the "kunden" table, reached through the native
 * pointer m_pKunde. Each getter and setter passes a fixed field name to that record: text getters
 * go through GetTrim with a refresh flag or through Text with a UTF-8 flag, and setters hand their
 * bWrite flag on to Set. load and the two-argument constructor replace the record with the first
 * table match and take ownership of the new pointer, which FinalizeExec later frees. Static
 * helpers scan whole tables record by record: for customers with the same normalised name, place
 * and street, for numbered extension tables holding a customer, and for the customer's consent
 * records.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Kunden
{
	partial class AI_Kunde
	{
		/// <summary>
		/// Resolved again from m_pKunde on each access, so every getter and setter acts on
		/// whichever record the pointer holds at that moment, including one swapped in by a later
		/// load.
		/// </summary>
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pKunde);
		public unsafe AI_Kunde()
		{
			// Wraps a new, empty "kunden" record; m_bPtrToDelete is not set here, only in Lade.
			this.m_pKunde = Nativ.Zeiger<CAI_Kunde>(new DBSatz("kunden"));
		}
		public unsafe void FinalizeExec()
		{
			// The pointer is freed only when Lade marked it as owned. It is cleared in both cases,
			// so later code cannot reach a freed object through it.
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pKunde);
			this.m_pKunde = null;
		}
		public unsafe string getMandant(bool bRefresh) => Satz.GetTrim("mandant", bRefresh);
		public unsafe string getNummer(bool bRefresh) => Satz.GetTrim("nummer", bRefresh);
		public unsafe string getTitel(bool bRefresh) => Satz.GetTrim("titel", bRefresh);
		public unsafe string getFirma(bool bSetUtf8) => Satz.Text("firma", bSetUtf8);
		public unsafe string getAnrede(bool bSetUtf8) => Satz.Text("anrede", bSetUtf8);
		public unsafe string getAnredeSie(bool bRefresh) => Satz.GetTrim("anredesie", bRefresh);
		public unsafe string getAnredeDu(bool bRefresh) => Satz.GetTrim("anrededu", bRefresh);
		public unsafe string getAnredeIhr(bool bRefresh) => Satz.GetTrim("anredeihr", bRefresh);
		public unsafe string getName1(bool bSetUtf8) => Satz.Text("name1", bSetUtf8);
		public unsafe string getName2(bool bSetUtf8) => Satz.Text("name2", bSetUtf8);
		public unsafe string getZusatz(bool bSetUtf8) => Satz.Text("zusatz", bSetUtf8);
		public unsafe string getLand(bool bSetUtf8) => Satz.Text("land", bSetUtf8);
		public unsafe string getPLZ(bool bSetUtf8) => Satz.Text("plz", bSetUtf8);
		public unsafe string getOrt(bool bSetUtf8) => Satz.Text("ort", bSetUtf8);
		public unsafe string getStrasse(bool bSetUtf8) => Satz.Text("strasse", bSetUtf8);
		public unsafe string getBemerk(int iZeile, bool bSetUtf8) => Satz.Text("bemerk" + iZeile, bSetUtf8);
		/// <summary>
		/// The five remark lines (BEMERK1 ... BEMERK5) as one text, lines joined by CR LF, empty lines at
		/// the end dropped.
		/// </summary>
		public unsafe string getBemerk(bool bRefresh)
		{
			string[] a = new string[5];
			// bRefresh is passed on only with the first of the five reads; the other four always
			// pass false.
			for (int i = 0; i < 5; i++)
				a[i] = Satz.GetTrim("bemerk" + (i + 1), bRefresh && i == 0);
			// Only CR and LF are trimmed, and only at the end. "a","b","","","" gives "a\r\nb",
			// while "a","","c","","" keeps the empty middle line as "a\r\n\r\nc".
			return string.Join("\r\n", a).TrimEnd('\r', '\n');
		}
		public unsafe string getTelefon1(bool bSetUtf8) => Satz.Text("telefon1", bSetUtf8);
		public unsafe string getTelefon1L(bool bSetUtf8) => Satz.Text("telefon1l", bSetUtf8);
		public unsafe string getGroesse(bool bRefresh) => Satz.GetTrim("groesse", bRefresh);
		public unsafe string getWeite(bool bRefresh) => Satz.GetTrim("weite", bRefresh);
		public unsafe string getAbsatz(bool bRefresh) => Satz.GetTrim("absatz", bRefresh);
		public unsafe double getRabatt(bool bRefresh) => Satz.GetDouble("rabatt", bRefresh);
		public unsafe string getRabattArt(bool bRefresh) => Satz.GetTrim("rabatt_art", bRefresh);
		public unsafe bool getGesperrt(bool bRefresh) => Satz.GetJN("gesperrt", bRefresh);
		public unsafe bool getKundenKarte(bool bRefresh) => Satz.GetJN("kundenkart", bRefresh);
		public unsafe string getMobilTel(bool bSetUtf8) => Satz.Text("mobiltel", bSetUtf8);
		public unsafe string getMobilTelL(bool bSetUtf8) => Satz.Text("mobiltell", bSetUtf8);
		public unsafe string getEmail(bool bSetUtf8) => Satz.Text("email", bSetUtf8);
		public unsafe string getEmailL(bool bSetUtf8) => Satz.Text("emaill", bSetUtf8);
		public unsafe string getTelefax(bool bSetUtf8) => Satz.Text("telefax", bSetUtf8);
		public unsafe string getTelefaxL(bool bRefresh) => Satz.GetTrim("telefaxl", bRefresh);
		public unsafe string getGeschlecht(bool bSetUtf8) => Satz.Text("geschlecht", bSetUtf8);
		/// <summary>
		/// The birthday as the table keeps it (yyyyMMdd), empty when none is set.
		/// </summary>
		public unsafe string getGebDatum(bool bSetUtf8) => Satz.Text("gebdatum", bSetUtf8);
		public unsafe string getFirmaL(bool bSetUtf8) => Satz.Text("firmal", bSetUtf8);
		public unsafe string getAnredeL(bool bSetUtf8) => Satz.Text("anredel", bSetUtf8);
		public unsafe string getName1L(bool bSetUtf8) => Satz.Text("name1l", bSetUtf8);
		public unsafe string getName2L(bool bSetUtf8) => Satz.Text("name2l", bSetUtf8);
		public unsafe string getZusatzL(bool bSetUtf8) => Satz.Text("zusatzl", bSetUtf8);
		public unsafe string getLandL(bool bSetUtf8) => Satz.Text("landl", bSetUtf8);
		public unsafe string getPLZL(bool bSetUtf8) => Satz.Text("plzl", bSetUtf8);
		public unsafe string getOrtL(bool bSetUtf8) => Satz.Text("ortl", bSetUtf8);
		public unsafe string getStrasseL(bool bSetUtf8) => Satz.Text("strassel", bSetUtf8);
		public unsafe string getLeitcode(bool bRefresh) => Satz.GetTrim("leitcode", bRefresh);
		public unsafe string getUSTID(bool bSetUtf8) => Satz.Text("ustid", bSetUtf8);
		public unsafe string getRefNummer(bool bRefresh) => Satz.GetTrim("refnummer", bRefresh);
		public unsafe bool setTitel(string strTitel, bool bWrite) => Satz.Set("titel", strTitel, bWrite);
		public unsafe bool setTitelL(string strTitel, bool bWrite) => Satz.Set("titell", strTitel, bWrite);
		public unsafe bool setFirma(string strFirma, bool bWrite) => Satz.Set("firma", strFirma, bWrite);
		public unsafe bool setAnrede(string strAnrede, bool bWrite) => Satz.Set("anrede", strAnrede, bWrite);
		public unsafe bool setAnredeSie(string strAnredeSie, bool bWrite) => Satz.Set("anredesie", strAnredeSie, bWrite);
		public unsafe bool setAnredeIhr(string strAnredeIhr, bool bWrite) => Satz.Set("anredeihr", strAnredeIhr, bWrite);
		public unsafe bool setAnredeDu(string strAnredeDu, bool bWrite) => Satz.Set("anrededu", strAnredeDu, bWrite);
		public unsafe bool setName1(string strName1, bool bWrite) => Satz.Set("name1", strName1, bWrite);
		public unsafe bool setName2(string strName2, bool bWrite) => Satz.Set("name2", strName2, bWrite);
		public unsafe bool setZusatz(string strZusatz, bool bWrite) => Satz.Set("zusatz", strZusatz, bWrite);
		public unsafe bool setLand(string strLand, bool bWrite) => Satz.Set("land", strLand, bWrite);
		public unsafe bool setPLZ(string strPLZ, bool bWrite) => Satz.Set("plz", strPLZ, bWrite);
		public unsafe bool setOrt(string strOrt, bool bWrite) => Satz.Set("ort", strOrt, bWrite);
		public unsafe bool setStrasse(string strStrasse, bool bWrite) => Satz.Set("strasse", strStrasse, bWrite);
		public unsafe bool setBemerk(int iZeile, string strBemerk, bool bWrite) => Satz.Set("bemerk" + iZeile, strBemerk, bWrite);
		/// <summary>
		/// Spreads the text over the five remark lines, one line each; what goes beyond the fifth line is
		/// dropped.
		/// </summary>
		public unsafe bool setBemerk(string strBemerk, bool bWrite)
		{
			// CR LF is turned into LF before splitting, so both line endings split the same way; a
			// lone CR does not split. Null becomes "", which yields one empty element, so all five
			// lines are cleared. For example, "x\r\ny" sets bemerk1 "x", bemerk2 "y", and bemerk3
			// to bemerk5 "".
			string[] a = (strBemerk ?? "").Replace("\r\n", "\n").Split('\n');
			// The first four lines are set with write off; only the bemerk5 call receives bWrite,
			// so any write comes after all five are set. The method's result is that last call's
			// result.
			for (int i = 0; i < 4; i++)
				Satz.Set("bemerk" + (i + 1), i < a.Length ? a[i] : "", false);
			return Satz.Set("bemerk5", a.Length > 4 ? a[4] : "", bWrite);
		}
		public unsafe bool setLeitcode(string strLeitcode, bool bWrite) => Satz.Set("leitcode", strLeitcode, bWrite);
		public unsafe bool setTelefon1(string strTelefon1, bool bWrite) => Satz.Set("telefon1", strTelefon1, bWrite);
		public unsafe bool setTelefon1L(string strTelefon1L, bool bWrite) => Satz.Set("telefon1l", strTelefon1L, bWrite);
		public unsafe bool setGroesse(string strGroesse, bool bWrite) => Satz.Set("groesse", strGroesse, bWrite);
		public unsafe bool setWeite(string strWeite, bool bWrite) => Satz.Set("weite", strWeite, bWrite);
		public unsafe bool setAbrDatum(string Value, bool bWrite) => Satz.Set("abr_datum", Value, bWrite);
		public unsafe bool setAbrSumme(double Value, bool bWrite) => Satz.Set("abr_summe", Value, bWrite);
		public unsafe bool setAbsatz(string strAbsatz, bool bWrite) => Satz.Set("absatz", strAbsatz, bWrite);
		public unsafe bool setRabatt(double dRabatt, bool bWrite) => Satz.Set("rabatt", dRabatt, bWrite);
		public unsafe bool setRabattArt(string strRabattArt, bool bWrite) => Satz.Set("rabatt_art", strRabattArt, bWrite);
		public unsafe bool setGesperrt(bool bGesperrt, bool bWrite) => Satz.SetJN("gesperrt", bGesperrt, bWrite);
		public unsafe bool setKundenKarte(bool bGesperrt, bool bWrite) => Satz.SetJN("kundenkart", bGesperrt, bWrite);
		public unsafe bool setTelefax(string strTelefax, bool bWrite) => Satz.Set("telefax", strTelefax, bWrite);
		public unsafe bool setTelefaxL(string strTelefaxL, bool bWrite) => Satz.Set("telefaxl", strTelefaxL, bWrite);
		public unsafe bool setMobilTel(string strMobilTel, bool bWrite) => Satz.Set("mobiltel", strMobilTel, bWrite);
		public unsafe bool setMobilTelL(string strMobilTel, bool bWrite) => Satz.Set("mobiltell", strMobilTel, bWrite);
		public unsafe bool setDatumKarte(string strText, bool bWrite) => Satz.Set("datumkarte", strText, bWrite);
		public unsafe bool setFamNummer(string strText, bool bWrite) => Satz.Set("famnummer", strText, bWrite);
		public unsafe bool setEmail(string strEmail, bool bWrite) => Satz.Set("email", strEmail, bWrite);
		public unsafe bool setEmailL(string strEmailL, bool bWrite) => Satz.Set("emaill", strEmailL, bWrite);
		public unsafe bool setGeschlecht(string strGeschlecht, bool bWrite) => Satz.Set("geschlecht", strGeschlecht, bWrite);
		public unsafe bool setGebDatum(System.DateTime dt, bool bWrite) => Satz.Set("gebdatum", dt, bWrite);
		public unsafe bool setGebDatum(string strDatum, bool bWrite) => Satz.Set("gebdatum", strDatum, bWrite);
		public unsafe bool setKred_Inst(string strKred_Inst, bool bWrite) => Satz.Set("kred_inst", strKred_Inst, bWrite);
		public unsafe bool setBLZ(int lBLZ, bool bWrite) => Satz.Set("blz", lBLZ, bWrite);
		public unsafe bool setKontoStr(string strKontoStr, bool bWrite) => Satz.Set("konto", strKontoStr, bWrite);
		public unsafe bool setKontoInh(string strKontoStr, bool bWrite) => Satz.Set("kontoinh", strKontoStr, bWrite);
		public unsafe bool setFreiText(string strText, bool bWrite) => Satz.Set("freitext", strText, bWrite);
		public unsafe bool setRefNummer(string strText, bool bWrite) => Satz.Set("refnummer", strText, bWrite);
		public unsafe bool setDupName1(string strText, bool bWrite) => Satz.Set("dup_name1", strText, bWrite);
		public unsafe bool setDupName2(string strText, bool bWrite) => Satz.Set("dup_name2", strText, bWrite);
		public unsafe bool setDupOrt(string strText, bool bWrite) => Satz.Set("dup_ort", strText, bWrite);
		public unsafe bool setDupStrasse(string strText, bool bWrite) => Satz.Set("dup_strass", strText, bWrite);
		public unsafe bool setUSTID(string strUSTID, bool bWrite) => Satz.Set("ustid", strUSTID, bWrite);
		public unsafe bool setFirmaL(string strFirmaL, bool bWrite) => Satz.Set("firmal", strFirmaL, bWrite);
		public unsafe bool setAnredeL(string strAnrede, bool bWrite) => Satz.Set("anredel", strAnrede, bWrite);
		public unsafe bool setAnredeDuL(string strAnrede, bool bWrite) => Satz.Set("anrededul", strAnrede, bWrite);
		public unsafe bool setAnredeSieL(string strAnrede, bool bWrite) => Satz.Set("anredesiel", strAnrede, bWrite);
		public unsafe bool setAnredeIhrL(string strAnrede, bool bWrite) => Satz.Set("anredeihrl", strAnrede, bWrite);
		/// <summary>
		/// The field is picked by number in the same way as the remark lines: iMerkmal 2 reads
		/// "merkmal2".
		/// </summary>
		public unsafe int getMerkmal(int iMerkmal, bool bRefresh) => Satz.GetInt("merkmal" + iMerkmal, bRefresh);
		public unsafe bool setMerkmal(int iZeile, int iMerkmal, bool bWrite) => Satz.Set("merkmal" + iZeile, iMerkmal, bWrite);
		public unsafe bool setName1L(string strName1, bool bWrite) => Satz.Set("name1l", strName1, bWrite);
		public unsafe bool setName2L(string strName2, bool bWrite) => Satz.Set("name2l", strName2, bWrite);
		public unsafe bool setZusatzL(string strZusatz, bool bWrite) => Satz.Set("zusatzl", strZusatz, bWrite);
		public unsafe bool setLandL(string strLand, bool bWrite) => Satz.Set("landl", strLand, bWrite);
		public unsafe bool setPLZL(string strPLZ, bool bWrite) => Satz.Set("plzl", strPLZ, bWrite);
		public unsafe bool setOrtL(string strOrt, bool bWrite) => Satz.Set("ortl", strOrt, bWrite);
		public unsafe bool setStrasseL(string strStrasse, bool bWrite) => Satz.Set("strassel", strStrasse, bWrite);
		/// <summary>
		/// The customers of the client whose names, place and street match these (compared as the
		/// DUP_ fields keep them, see Dup), by number; strOhneKund_Nr is left out.
		/// </summary>
		public unsafe static int[] getDubletten(string strMandant, string strVorname, string strNachname, string strOrt, string strStrasse, string strOhneKund_Nr, bool bRefresh)
		{
			// The search values are normalised once, so each record only has its own fields passed
			// through Dup.
			string n1 = Dup(strVorname), n2 = Dup(strNachname), o = Dup(strOrt), st = Dup(strStrasse);
			List<int> l = new List<int>();
			// The table handle is disposed by the using block, also when the scan throws.
			using (TaldeVik.DBDatei db = DBSatz.Oeffne("kunden"))
			{
				db.select();
				// The scan runs from HISTop and steps with HISSkip(1, true). It stops at the first
				// return code other than success, or at eof, so every record is visited once.
				for (int rc = db.HISTop(); rc == TaldeVik.DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
				{
					// A record counts when the client matches by GleicheNr and all four Dup forms
					// are equal. A blank strOhneKund_Nr leaves nobody out; otherwise the record
					// with that number is skipped.
					if (DBSatz.GleicheNr(db.GetTrim("mandant"), strMandant) && Dup(db.GetStr("name1")) == n1 && Dup(db.GetStr("name2")) == n2
						&& Dup(db.GetStr("ort")) == o && Dup(db.GetStr("strasse")) == st
						&& ((strOhneKund_Nr ?? "").Trim() == "" || !DBSatz.GleicheNr(db.GetTrim("nummer"), strOhneKund_Nr)))
						l.Add(db.GetInt("nummer"));
				}
			}
			// Numbers are in table order. Equal numbers from several records are all kept.
			return l.ToArray();
		}

		/// <summary>
		/// The duplicates of customer strKund_Nr of the client; with bExklusive without the customer
		/// himself. None when there is no such customer.
		/// </summary>
		public unsafe static int[] getDubletten(string strMandant, string strKund_Nr, bool bExklusive, bool bRefresh)
		{
			// A temporary customer is loaded by client and number and disposed after use. When
			// none matches, istGueltig is false and an empty array is returned.
			using (AI_Kunde k = new AI_Kunde(strMandant, strKund_Nr))
				return k.istGueltig() ? k.getDubletten(bExklusive, bRefresh) : new int[0];
		}
		/// <summary>
		/// The number is passed as text, e.g. 42 as "42", and compared through GleicheNr like any
		/// other number.
		/// </summary>
		public unsafe int[] getDubletten(string strMandant, int iKund_Nr, bool bExklusive, bool bRefresh) => getDubletten(strMandant, iKund_Nr.ToString(), bExklusive, bRefresh);
		/// <summary>
		/// The instance's own fields are used as the search values. Only the client read gets
		/// bRefresh. With bExklusive the own number is excluded; with "" the customer itself is
		/// among the results whenever its record is in the table.
		/// </summary>
		public unsafe int[] getDubletten(bool bExklusive, bool bRefresh) => getDubletten(getMandant(bRefresh), getName1(false), getName2(false), getOrt(false), getStrasse(false), bExklusive ? getNummer(false) : "", false);

		/// <summary>
		/// The form of a name the DUP_ fields keep: upper case, without the characters FABTRIM drops
		/// (blanks, - / + # * . ~ ,).
		/// </summary>
		internal static string Dup(string s) => TaldeVik.DBCode.fabtrim((s ?? "").Trim().ToUpperInvariant()).Trim();
		public unsafe bool LeitCodeErmittelbar(bool bRefresh) => throw new NotImplementedException("AI_Kunde.LeitCodeErmittelbar");
		public unsafe string ErmittleLeitCode(bool bRefresh) => throw new NotImplementedException("AI_Kunde.ErmittleLeitCode");
		public unsafe string getKred_Inst(bool bRefresh) => Satz.GetTrim("kred_inst", bRefresh);
		public unsafe int getBLZ(bool bRefresh) => Satz.GetInt("blz", bRefresh);
		public unsafe string getKontoStr(bool bRefresh) => Satz.GetTrim("konto", bRefresh);
		public unsafe string getKontoInhaber(bool bRefresh) => Satz.GetTrim("kontoinh", bRefresh);
		public unsafe string getBIC(bool bRefresh) => Satz.GetTrim("bic", bRefresh);
		public unsafe string getIBAN(bool bRefresh) => Satz.GetTrim("iban", bRefresh);
		public unsafe string getZuElDatVer(bool bRefresh) => Satz.GetTrim("ZUELDATVER", bRefresh);
		public unsafe bool setZuElDatVer(string strZuElDatVer, bool bWrite) => Satz.Set("ZUELDATVER", strZuElDatVer, bWrite);
		public unsafe string getVergessen(bool bSetUtf8) => Satz.Text("VERGESSEN", bSetUtf8);
		public unsafe bool setVergessen(string strVergessen, bool bWrite) => Satz.Set("VERGESSEN", strVergessen, bWrite);
		/// <summary>
		/// The extension customer table (KUNDENnn in the DBF folder, nn from 01) that holds the
		/// customer, by its name without extension; "" when none does.
		/// </summary>
		public unsafe static string IsInThisExtendDatabase(string strMandant, string strKundNr, bool bRefresh)
		{
			// The tables are tried in number order, so the lowest-numbered table holding the
			// customer is returned.
			foreach (string strDatei in ErweiterteDateien())
			{
				// Client and number must both match through GleicheNr.
				if (DBSatz.Finde(strDatei, s => DBSatz.GleicheNr(s.GetTrim("mandant", false), strMandant) && DBSatz.GleicheNr(s.GetTrim("nummer", false), strKundNr)) != null)
					return strDatei;
			}
			return "";
		}

		/// <summary>
		/// The names of the extension customer tables: KUNDENnn.DBF in the DBF folder with a number
		/// nn above 0, in the order of their numbers.
		/// </summary>
		internal static List<string> ErweiterteDateien()
		{
			List<string> l = new List<string>();
			// Every file in the folder returned by GetDBF is checked by name only; subfolders are
			// not searched.
			foreach (string strPfad in System.IO.Directory.GetFiles(TaldeVik.DBCode.GetDBF()))
			{
				// The name is upper-cased so the check does not depend on case, e.g.
				// "kunden03.dbf" counts too.
				string strName = System.IO.Path.GetFileName(strPfad).ToUpperInvariant();
				int iNr;
				// "KUNDEN03.DBF" has length 12 and the digits "03", which give 3 > 0, so
				// "KUNDEN03" is added. "KUNDEN00.DBF" fails the number test and "KUNDEN.DBF" fails
				// the length test.
				if (strName.Length == 12 && strName.StartsWith("KUNDEN") && strName.EndsWith(".DBF") && int.TryParse(strName.Substring(6, 2), out iNr) && iNr > 0)
					l.Add(strName.Substring(0, 8));
			}
			// All names have the same length with two digits, so ordinal order is number order:
			// "KUNDEN02" comes before "KUNDEN10".
			l.Sort(StringComparer.Ordinal);
			return l;
		}
		/// <summary>
		/// Both the record object and its own validity flag are needed.
		/// </summary>
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public AI_Kunde(string strKundNr)
		{
			// The result of load is discarded; callers check istGueltig afterwards, as
			// getDubletten does.
			this.load(strKundNr);
		}
		public AI_Kunde(string strMandant, string strKundNr)
		{
			this.load(strMandant, strKundNr);
		}
		/// <summary>
		/// Loads the customer with this number (of any client).
		/// </summary>
		public unsafe bool load(string strKundNr) => Lade(s => DBSatz.GleicheNr(s.GetTrim("nummer", false), strKundNr));
		/// <summary>
		/// Unlike the one-argument load, the client must match as well, and both comparisons go
		/// through GleicheNr.
		/// </summary>
		public unsafe bool load(string strMandant, string strKundNr) => Lade(s => DBSatz.GleicheNr(s.GetTrim("mandant", false), strMandant) && DBSatz.GleicheNr(s.GetTrim("nummer", false), strKundNr));
		/// <summary>
		/// Loads the first "kunden" record matching the condition. On no match it returns false and
		/// leaves the current record and pointer untouched.
		/// </summary>
		private unsafe bool Lade(Predicate<DBSatz> bedingung)
		{
			DBSatz satz = DBSatz.Finde("kunden", bedingung);
			if (satz == null)
				return false;
			// The old pointer is freed before being overwritten, and only if owned; reversing the
			// order would leave the old object unreachable.
			if (this.m_pKunde != null && this.m_bPtrToDelete)
				Nativ.Freigeben(this.m_pKunde);
			// The new pointer is marked as owned, so FinalizeExec or a later Lade frees it.
			this.m_pKunde = Nativ.Zeiger<CAI_Kunde>(satz);
			this.m_bPtrToDelete = true;
			return true;
		}
		/// <summary>
		/// Appends this customer (with what is set so far) to the customer table under the client
		/// and number.
		/// </summary>
		public unsafe void insert(string strMandant, string strKundNr)
		{
			// Client and number overwrite whatever the record holds and are set without writing;
			// the record is then added through Einfuegen, whose result is discarded.
			Satz.Set("mandant", strMandant, false);
			Satz.Set("nummer", strKundNr, false);
			Satz.Einfuegen();
		}
		/// <summary>
		/// The customer's consent records (table KUNDSGVO: one record per company), in table order.
		/// </summary>
		public unsafe MiroRo.Kunden.AI_Kunde.STRUCT_DSGVO[] getDSGVOData()
		{
			List<STRUCT_DSGVO> l = new List<STRUCT_DSGVO>();
			// The key is read once before the scan, without refresh, and compared against each
			// consent record.
			string strMandant = getMandant(false), strNr = getNummer(false);
			// The consent table is opened in a using block, so it is disposed after the scan, also
			// on an exception.
			using (TaldeVik.DBDatei db = DBSatz.Oeffne("kundsgvo"))
			{
				db.select();
				// Same walk as in getDubletten: from HISTop until a return code other than success
				// or eof.
				for (int rc = db.HISTop(); rc == TaldeVik.DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
				{
					// Records of other customers are skipped; both client and customer number
					// compare through GleicheNr.
					if (!DBSatz.GleicheNr(db.GetTrim("mandant"), strMandant) || !DBSatz.GleicheNr(db.GetTrim("kund_nr"), strNr))
						continue;
					// Each matching record becomes a new struct filled with trimmed field values,
					// so the results share no state with the table handle.
					STRUCT_DSGVO d = new STRUCT_DSGVO();
					d.strFirma = db.GetTrim("firma");
					d.strMandant = db.GetTrim("mandant");
					d.strKund_Nr = db.GetTrim("kund_nr");
					d.strZugestimmt = db.GetTrim("zugestimmt");
					d.strEmail = db.GetTrim("email");
					d.strTelefon = db.GetTrim("telefon");
					d.strPost = db.GetTrim("post");
					d.strSMS = db.GetTrim("sms");
					d.strUserDef1 = db.GetTrim("userdef1");
					d.strUserDef2 = db.GetTrim("userdef2");
					d.strUserDef3 = db.GetTrim("userdef3");
					d.strUserDef4 = db.GetTrim("userdef4");
					d.strUserDef5 = db.GetTrim("userdef5");
					d.strUserDef6 = db.GetTrim("userdef6");
					l.Add(d);
				}
			}
			return l.ToArray();
		}
		public unsafe string getAnredeDuL(bool bSetUtf8) => Satz.Text("anrededul", bSetUtf8);
		public unsafe string getAnredeSieL(bool bSetUtf8) => Satz.Text("anredesiel", bSetUtf8);
	}
}
