using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Kunden
{
	partial class AI_Kunde
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pKunde);
		public unsafe AI_Kunde()
		{
			this.m_pKunde = Nativ.Zeiger<CAI_Kunde>(new DBSatz("kunden"));
		}
		public unsafe void FinalizeExec()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pKunde);
			this.m_pKunde = null;
		}
		public unsafe string getMandant(bool bRefresh) => Satz.GetTrim("mandant", bRefresh);
		public unsafe string getNummer(bool bRefresh) => Satz.GetTrim("nummer", bRefresh);
		public unsafe string getTitel(bool bRefresh) => Satz.GetTrim("titel", bRefresh);
		public unsafe string getFirma(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getFirma(bSetUtf8)") : Satz.GetTrim("firma", false);
		public unsafe string getAnrede(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getAnrede(bSetUtf8)") : Satz.GetTrim("anrede", false);
		public unsafe string getAnredeSie(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getAnredeSie");
		public unsafe string getAnredeDu(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getAnredeDu");
		public unsafe string getAnredeIhr(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getAnredeIhr");
		public unsafe string getName1(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getName1(bSetUtf8)") : Satz.GetTrim("name1", false);
		public unsafe string getName2(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getName2(bSetUtf8)") : Satz.GetTrim("name2", false);
		public unsafe string getZusatz(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getZusatz(bSetUtf8)") : Satz.GetTrim("zusatz", false);
		public unsafe string getLand(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getLand(bSetUtf8)") : Satz.GetTrim("land", false);
		public unsafe string getPLZ(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getPLZ(bSetUtf8)") : Satz.GetTrim("plz", false);
		public unsafe string getOrt(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getOrt(bSetUtf8)") : Satz.GetTrim("ort", false);
		public unsafe string getStrasse(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getStrasse(bSetUtf8)") : Satz.GetTrim("strasse", false);
		public unsafe string getBemerk(int iZeile, bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getBemerk(bSetUtf8)") : Satz.GetTrim("bemerk" + iZeile, false);
		public unsafe string getBemerk(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getBemerk");
		public unsafe string getTelefon1(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getTelefon1(bSetUtf8)") : Satz.GetTrim("telefon1", false);
		public unsafe string getTelefon1L(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getTelefon1L(bSetUtf8)") : Satz.GetTrim("telefon1l", false);
		public unsafe string getGroesse(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getGroesse");
		public unsafe string getWeite(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getWeite");
		public unsafe string getAbsatz(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getAbsatz");
		public unsafe double getRabatt(bool bRefresh) => Satz.GetDouble("rabatt", bRefresh);
		public unsafe string getRabattArt(bool bRefresh) => Satz.GetTrim("rabatt_art", bRefresh);
		public unsafe bool getGesperrt(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getGesperrt");
		public unsafe bool getKundenKarte(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getKundenKarte");
		public unsafe string getMobilTel(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getMobilTel(bSetUtf8)") : Satz.GetTrim("mobiltel", false);
		public unsafe string getMobilTelL(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getMobilTelL(bSetUtf8)") : Satz.GetTrim("mobiltell", false);
		public unsafe string getEmail(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getEmail(bSetUtf8)") : Satz.GetTrim("email", false);
		public unsafe string getEmailL(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getEmailL(bSetUtf8)") : Satz.GetTrim("emaill", false);
		public unsafe string getTelefax(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getTelefax(bSetUtf8)") : Satz.GetTrim("telefax", false);
		public unsafe string getTelefaxL(bool bRefresh) => Satz.GetTrim("telefaxl", bRefresh);
		public unsafe string getGeschlecht(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getGeschlecht(bSetUtf8)") : Satz.GetTrim("geschlecht", false);
		public unsafe string getGebDatum(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getGebDatum");
		public unsafe string getFirmaL(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getFirmaL(bSetUtf8)") : Satz.GetTrim("firmal", false);
		public unsafe string getAnredeL(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getAnredeL(bSetUtf8)") : Satz.GetTrim("anredel", false);
		public unsafe string getName1L(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getName1L(bSetUtf8)") : Satz.GetTrim("name1l", false);
		public unsafe string getName2L(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getName2L(bSetUtf8)") : Satz.GetTrim("name2l", false);
		public unsafe string getZusatzL(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getZusatzL(bSetUtf8)") : Satz.GetTrim("zusatzl", false);
		public unsafe string getLandL(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getLandL(bSetUtf8)") : Satz.GetTrim("landl", false);
		public unsafe string getPLZL(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getPLZL(bSetUtf8)") : Satz.GetTrim("plzl", false);
		public unsafe string getOrtL(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getOrtL(bSetUtf8)") : Satz.GetTrim("ortl", false);
		public unsafe string getStrasseL(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getStrasseL(bSetUtf8)") : Satz.GetTrim("strassel", false);
		public unsafe string getLeitcode(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getLeitcode");
		public unsafe string getUSTID(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getUSTID");
		public unsafe string getRefNummer(bool bRefresh) => Satz.GetTrim("refnummer", bRefresh);
		public unsafe bool setTitel(string strTitel, bool bWrite) => Satz.Set("titel", strTitel, bWrite);
		public unsafe bool setTitelL(string strTitel, bool bWrite) => throw new NotImplementedException("AI_Kunde.setTitelL");
		public unsafe bool setFirma(string strFirma, bool bWrite) => Satz.Set("firma", strFirma, bWrite);
		public unsafe bool setAnrede(string strAnrede, bool bWrite) => Satz.Set("anrede", strAnrede, bWrite);
		public unsafe bool setAnredeSie(string strAnredeSie, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAnredeSie");
		public unsafe bool setAnredeIhr(string strAnredeIhr, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAnredeIhr");
		public unsafe bool setAnredeDu(string strAnredeDu, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAnredeDu");
		public unsafe bool setName1(string strName1, bool bWrite) => Satz.Set("name1", strName1, bWrite);
		public unsafe bool setName2(string strName2, bool bWrite) => Satz.Set("name2", strName2, bWrite);
		public unsafe bool setZusatz(string strZusatz, bool bWrite) => throw new NotImplementedException("AI_Kunde.setZusatz");
		public unsafe bool setLand(string strLand, bool bWrite) => Satz.Set("land", strLand, bWrite);
		public unsafe bool setPLZ(string strPLZ, bool bWrite) => Satz.Set("plz", strPLZ, bWrite);
		public unsafe bool setOrt(string strOrt, bool bWrite) => Satz.Set("ort", strOrt, bWrite);
		public unsafe bool setStrasse(string strStrasse, bool bWrite) => Satz.Set("strasse", strStrasse, bWrite);
		public unsafe bool setBemerk(int iZeile, string strBemerk, bool bWrite) => Satz.Set("bemerk" + iZeile, strBemerk, bWrite);
		public unsafe bool setBemerk(string strBemerk, bool bWrite) => throw new NotImplementedException("AI_Kunde.setBemerk");
		public unsafe bool setLeitcode(string strLeitcode, bool bWrite) => throw new NotImplementedException("AI_Kunde.setLeitcode");
		public unsafe bool setTelefon1(string strTelefon1, bool bWrite) => Satz.Set("telefon1", strTelefon1, bWrite);
		public unsafe bool setTelefon1L(string strTelefon1L, bool bWrite) => Satz.Set("telefon1l", strTelefon1L, bWrite);
		public unsafe bool setGroesse(string strGroesse, bool bWrite) => throw new NotImplementedException("AI_Kunde.setGroesse");
		public unsafe bool setWeite(string strWeite, bool bWrite) => throw new NotImplementedException("AI_Kunde.setWeite");
		public unsafe bool setAbrDatum(string Value, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAbrDatum");
		public unsafe bool setAbrSumme(double Value, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAbrSumme");
		public unsafe bool setAbsatz(string strAbsatz, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAbsatz");
		public unsafe bool setRabatt(double dRabatt, bool bWrite) => Satz.Set("rabatt", dRabatt, bWrite);
		public unsafe bool setRabattArt(string strRabattArt, bool bWrite) => Satz.Set("rabatt_art", strRabattArt, bWrite);
		public unsafe bool setGesperrt(bool bGesperrt, bool bWrite) => throw new NotImplementedException("AI_Kunde.setGesperrt");
		public unsafe bool setKundenKarte(bool bGesperrt, bool bWrite) => throw new NotImplementedException("AI_Kunde.setKundenKarte");
		public unsafe bool setTelefax(string strTelefax, bool bWrite) => Satz.Set("telefax", strTelefax, bWrite);
		public unsafe bool setTelefaxL(string strTelefaxL, bool bWrite) => Satz.Set("telefaxl", strTelefaxL, bWrite);
		public unsafe bool setMobilTel(string strMobilTel, bool bWrite) => Satz.Set("mobiltel", strMobilTel, bWrite);
		public unsafe bool setMobilTelL(string strMobilTel, bool bWrite) => Satz.Set("mobiltell", strMobilTel, bWrite);
		public unsafe bool setDatumKarte(string strText, bool bWrite) => throw new NotImplementedException("AI_Kunde.setDatumKarte");
		public unsafe bool setFamNummer(string strText, bool bWrite) => Satz.Set("famnummer", strText, bWrite);
		public unsafe bool setEmail(string strEmail, bool bWrite) => Satz.Set("email", strEmail, bWrite);
		public unsafe bool setEmailL(string strEmailL, bool bWrite) => Satz.Set("emaill", strEmailL, bWrite);
		public unsafe bool setGeschlecht(string strGeschlecht, bool bWrite) => Satz.Set("geschlecht", strGeschlecht, bWrite);
		public unsafe bool setGebDatum(System.DateTime dt, bool bWrite) => throw new NotImplementedException("AI_Kunde.setGebDatum");
		public unsafe bool setGebDatum(string strDatum, bool bWrite) => throw new NotImplementedException("AI_Kunde.setGebDatum");
		public unsafe bool setKred_Inst(string strKred_Inst, bool bWrite) => Satz.Set("kred_inst", strKred_Inst, bWrite);
		public unsafe bool setBLZ(int lBLZ, bool bWrite) => Satz.Set("blz", lBLZ, bWrite);
		public unsafe bool setKontoStr(string strKontoStr, bool bWrite) => throw new NotImplementedException("AI_Kunde.setKontoStr");
		public unsafe bool setKontoInh(string strKontoStr, bool bWrite) => Satz.Set("kontoinh", strKontoStr, bWrite);
		public unsafe bool setFreiText(string strText, bool bWrite) => throw new NotImplementedException("AI_Kunde.setFreiText");
		public unsafe bool setRefNummer(string strText, bool bWrite) => Satz.Set("refnummer", strText, bWrite);
		public unsafe bool setDupName1(string strText, bool bWrite) => Satz.Set("dup_name1", strText, bWrite);
		public unsafe bool setDupName2(string strText, bool bWrite) => Satz.Set("dup_name2", strText, bWrite);
		public unsafe bool setDupOrt(string strText, bool bWrite) => Satz.Set("dup_ort", strText, bWrite);
		public unsafe bool setDupStrasse(string strText, bool bWrite) => Satz.Set("dup_strass", strText, bWrite);
		public unsafe bool setUSTID(string strUSTID, bool bWrite) => throw new NotImplementedException("AI_Kunde.setUSTID");
		public unsafe bool setFirmaL(string strFirmaL, bool bWrite) => Satz.Set("firmal", strFirmaL, bWrite);
		public unsafe bool setAnredeL(string strAnrede, bool bWrite) => Satz.Set("anredel", strAnrede, bWrite);
		public unsafe bool setAnredeDuL(string strAnrede, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAnredeDuL");
		public unsafe bool setAnredeSieL(string strAnrede, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAnredeSieL");
		public unsafe bool setAnredeIhrL(string strAnrede, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAnredeIhrL");
		public unsafe int getMerkmal(int iMerkmal, bool bRefresh) => throw new NotImplementedException("AI_Kunde.getMerkmal");
		public unsafe bool setMerkmal(int iZeile, int iMerkmal, bool bWrite) => throw new NotImplementedException("AI_Kunde.setMerkmal");
		public unsafe bool setName1L(string strName1, bool bWrite) => Satz.Set("name1l", strName1, bWrite);
		public unsafe bool setName2L(string strName2, bool bWrite) => Satz.Set("name2l", strName2, bWrite);
		public unsafe bool setZusatzL(string strZusatz, bool bWrite) => throw new NotImplementedException("AI_Kunde.setZusatzL");
		public unsafe bool setLandL(string strLand, bool bWrite) => Satz.Set("landl", strLand, bWrite);
		public unsafe bool setPLZL(string strPLZ, bool bWrite) => Satz.Set("plzl", strPLZ, bWrite);
		public unsafe bool setOrtL(string strOrt, bool bWrite) => Satz.Set("ortl", strOrt, bWrite);
		public unsafe bool setStrasseL(string strStrasse, bool bWrite) => Satz.Set("strassel", strStrasse, bWrite);
		public unsafe bool LeitCodeErmittelbar(bool bRefresh) => throw new NotImplementedException("AI_Kunde.LeitCodeErmittelbar");
		public unsafe string ErmittleLeitCode(bool bRefresh) => throw new NotImplementedException("AI_Kunde.ErmittleLeitCode");
		public unsafe static int[] getDubletten(string strMandant, string strVorname, string strNachname, string strOrt, string strStrasse, string strOhneKund_Nr, bool bRefresh) => throw new NotImplementedException("AI_Kunde.getDubletten");
		public unsafe static int[] getDubletten(string strMandant, string strKund_Nr, bool bExklusive, bool bRefresh) => throw new NotImplementedException("AI_Kunde.getDubletten");
		public unsafe int[] getDubletten(string strMandant, int iKund_Nr, bool bExklusive, bool bRefresh) => throw new NotImplementedException("AI_Kunde.getDubletten");
		public unsafe int[] getDubletten(bool bExklusive, bool bRefresh) => throw new NotImplementedException("AI_Kunde.getDubletten");
		public unsafe string getKred_Inst(bool bRefresh) => Satz.GetTrim("kred_inst", bRefresh);
		public unsafe int getBLZ(bool bRefresh) => Satz.GetInt("blz", bRefresh);
		public unsafe string getKontoStr(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getKontoStr");
		public unsafe string getKontoInhaber(bool bRefresh) => Satz.GetTrim("kontoinh", bRefresh);
		public unsafe string getBIC(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getBIC");
		public unsafe string getIBAN(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getIBAN");
		public unsafe string getZuElDatVer(bool bRefresh) => Satz.GetTrim("ZUELDATVER", bRefresh);
		public unsafe bool setZuElDatVer(string strZuElDatVer, bool bWrite) => Satz.Set("ZUELDATVER", strZuElDatVer, bWrite);
		public unsafe string getVergessen(bool bSetUtf8) => bSetUtf8 ? throw new NotImplementedException("getVergessen(bSetUtf8)") : Satz.GetTrim("VERGESSEN", false);
		public unsafe bool setVergessen(string strVergessen, bool bWrite) => Satz.Set("VERGESSEN", strVergessen, bWrite);
		public unsafe static string IsInThisExtendDatabase(string strMandant, string strKundNr, bool bRefresh) => throw new NotImplementedException("AI_Kunde.IsInThisExtendDatabase");
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public AI_Kunde(string strKundNr)
		{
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
		public unsafe bool load(string strMandant, string strKundNr) => Lade(s => DBSatz.GleicheNr(s.GetTrim("mandant", false), strMandant) && DBSatz.GleicheNr(s.GetTrim("nummer", false), strKundNr));
		private unsafe bool Lade(Predicate<DBSatz> bedingung)
		{
			DBSatz satz = DBSatz.Finde("kunden", bedingung);
			if (satz == null)
				return false;
			if (this.m_pKunde != null && this.m_bPtrToDelete)
				Nativ.Freigeben(this.m_pKunde);
			this.m_pKunde = Nativ.Zeiger<CAI_Kunde>(satz);
			this.m_bPtrToDelete = true;
			return true;
		}
		public unsafe void insert(string strMandant, string strKundNr) => throw new NotImplementedException("AI_Kunde.insert");
		public unsafe MiroRo.Kunden.AI_Kunde.STRUCT_DSGVO[] getDSGVOData() => throw new NotImplementedException("AI_Kunde.getDSGVOData");
		public unsafe string getAnredeDuL(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getAnredeDuL");
		public unsafe string getAnredeSieL(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getAnredeSieL");
	}
}
