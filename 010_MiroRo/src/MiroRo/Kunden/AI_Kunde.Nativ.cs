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
		public unsafe string getMandant(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getMandant");  // AI_Kunde.cs:209 CS1501
		public unsafe string getNummer(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getNummer");  // AI_Kunde.cs:214 CS1501
		public unsafe string getTitel(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getTitel");  // AI_Kunde.cs:219 CS1501
		public unsafe string getFirma(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getFirma");  // AI_Kunde.cs:224 CS1501,CS1739
		public unsafe string getAnrede(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getAnrede");  // AI_Kunde.cs:229 CS1501,CS1739
		public unsafe string getAnredeSie(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getAnredeSie");  // AI_Kunde.cs:234 CS1501
		public unsafe string getAnredeDu(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getAnredeDu");  // AI_Kunde.cs:239 CS1501
		public unsafe string getAnredeIhr(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getAnredeIhr");  // AI_Kunde.cs:244 CS1501
		public unsafe string getName1(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getName1");  // AI_Kunde.cs:249 CS1501,CS1739
		public unsafe string getName2(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getName2");  // AI_Kunde.cs:254 CS1501,CS1739
		public unsafe string getZusatz(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getZusatz");  // AI_Kunde.cs:259 CS1501,CS1739
		public unsafe string getLand(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getLand");  // AI_Kunde.cs:264 CS1501,CS1739
		public unsafe string getPLZ(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getPLZ");  // AI_Kunde.cs:269 CS1501,CS1739
		public unsafe string getOrt(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getOrt");  // AI_Kunde.cs:274 CS1501,CS1739
		public unsafe string getStrasse(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getStrasse");  // AI_Kunde.cs:279 CS1501,CS1739
		public unsafe string getBemerk(int iZeile, bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getBemerk");  // AI_Kunde.cs:284 CS1501,CS1739
		public unsafe string getBemerk(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getBemerk");  // AI_Kunde.cs:289 CS1503
		public unsafe string getTelefon1(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getTelefon1");  // AI_Kunde.cs:294 CS1501,CS1739
		public unsafe string getTelefon1L(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getTelefon1L");  // AI_Kunde.cs:299 CS1501,CS1739
		public unsafe string getGroesse(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getGroesse");  // AI_Kunde.cs:304 CS1501
		public unsafe string getWeite(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getWeite");  // AI_Kunde.cs:309 CS1501
		public unsafe string getAbsatz(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getAbsatz");  // AI_Kunde.cs:314 CS1501
		public unsafe double getRabatt(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getRabatt");  // AI_Kunde.cs:323 CS1501
		public unsafe string getRabattArt(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getRabattArt");  // AI_Kunde.cs:328 CS1501
		public unsafe bool getGesperrt(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getGesperrt");  // AI_Kunde.cs:334 CS1501
		public unsafe bool getKundenKarte(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getKundenKarte");  // AI_Kunde.cs:340 CS1501
		public unsafe string getMobilTel(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getMobilTel");  // AI_Kunde.cs:345 CS1501,CS1739
		public unsafe string getMobilTelL(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getMobilTelL");  // AI_Kunde.cs:350 CS1501,CS1739
		public unsafe string getEmail(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getEmail");  // AI_Kunde.cs:355 CS1501,CS1739
		public unsafe string getEmailL(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getEmailL");  // AI_Kunde.cs:360 CS1501,CS1739
		public unsafe string getTelefax(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getTelefax");  // AI_Kunde.cs:365 CS1501,CS1739
		public unsafe string getTelefaxL(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getTelefaxL");  // AI_Kunde.cs:370 CS1501
		public unsafe string getGeschlecht(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getGeschlecht");  // AI_Kunde.cs:375 CS1501,CS1739
		public unsafe string getGebDatum(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getGebDatum");  // AI_Kunde.cs:380 CS1501,CS1739
		public unsafe string getFirmaL(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getFirmaL");  // AI_Kunde.cs:385 CS1501,CS1739
		public unsafe string getAnredeL(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getAnredeL");  // AI_Kunde.cs:390 CS1501,CS1739
		public unsafe string getName1L(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getName1L");  // AI_Kunde.cs:405 CS1501,CS1739
		public unsafe string getName2L(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getName2L");  // AI_Kunde.cs:410 CS1501,CS1739
		public unsafe string getZusatzL(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getZusatzL");  // AI_Kunde.cs:415 CS1501,CS1739
		public unsafe string getLandL(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getLandL");  // AI_Kunde.cs:420 CS1501,CS1739
		public unsafe string getPLZL(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getPLZL");  // AI_Kunde.cs:425 CS1501,CS1739
		public unsafe string getOrtL(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getOrtL");  // AI_Kunde.cs:430 CS1501,CS1739
		public unsafe string getStrasseL(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getStrasseL");  // AI_Kunde.cs:435 CS1501,CS1739
		public unsafe string getLeitcode(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getLeitcode");  // AI_Kunde.cs:440 CS1501
		public unsafe string getUSTID(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getUSTID");  // AI_Kunde.cs:445 CS1501,CS1739
		public unsafe string getRefNummer(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getRefNummer");  // AI_Kunde.cs:450 CS1501
		public unsafe bool setTitel(string strTitel, bool bWrite) => throw new NotImplementedException("AI_Kunde.setTitel");  // AI_Kunde.cs:460 CS1501
		public unsafe bool setTitelL(string strTitel, bool bWrite) => throw new NotImplementedException("AI_Kunde.setTitelL");  // AI_Kunde.cs:467 CS1501
		public unsafe bool setFirma(string strFirma, bool bWrite) => throw new NotImplementedException("AI_Kunde.setFirma");  // AI_Kunde.cs:474 CS1501
		public unsafe bool setAnrede(string strAnrede, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAnrede");  // AI_Kunde.cs:481 CS1501
		public unsafe bool setAnredeSie(string strAnredeSie, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAnredeSie");  // AI_Kunde.cs:488 CS1501
		public unsafe bool setAnredeIhr(string strAnredeIhr, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAnredeIhr");  // AI_Kunde.cs:495 CS1501
		public unsafe bool setAnredeDu(string strAnredeDu, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAnredeDu");  // AI_Kunde.cs:502 CS1501
		public unsafe bool setName1(string strName1, bool bWrite) => throw new NotImplementedException("AI_Kunde.setName1");  // AI_Kunde.cs:509 CS1501
		public unsafe bool setName2(string strName2, bool bWrite) => throw new NotImplementedException("AI_Kunde.setName2");  // AI_Kunde.cs:516 CS1501
		public unsafe bool setZusatz(string strZusatz, bool bWrite) => throw new NotImplementedException("AI_Kunde.setZusatz");  // AI_Kunde.cs:523 CS1501
		public unsafe bool setLand(string strLand, bool bWrite) => throw new NotImplementedException("AI_Kunde.setLand");  // AI_Kunde.cs:530 CS1501
		public unsafe bool setPLZ(string strPLZ, bool bWrite) => throw new NotImplementedException("AI_Kunde.setPLZ");  // AI_Kunde.cs:537 CS1501
		public unsafe bool setOrt(string strOrt, bool bWrite) => throw new NotImplementedException("AI_Kunde.setOrt");  // AI_Kunde.cs:544 CS1501
		public unsafe bool setStrasse(string strStrasse, bool bWrite) => throw new NotImplementedException("AI_Kunde.setStrasse");  // AI_Kunde.cs:551 CS1501
		public unsafe bool setBemerk(int iZeile, string strBemerk, bool bWrite) => throw new NotImplementedException("AI_Kunde.setBemerk");  // AI_Kunde.cs:558 CS1501
		public unsafe bool setBemerk(string strBemerk, bool bWrite) => throw new NotImplementedException("AI_Kunde.setBemerk");  // AI_Kunde.cs:565 CS1503
		public unsafe bool setLeitcode(string strLeitcode, bool bWrite) => throw new NotImplementedException("AI_Kunde.setLeitcode");  // AI_Kunde.cs:572 CS1501
		public unsafe bool setTelefon1(string strTelefon1, bool bWrite) => throw new NotImplementedException("AI_Kunde.setTelefon1");  // AI_Kunde.cs:579 CS1501
		public unsafe bool setTelefon1L(string strTelefon1L, bool bWrite) => throw new NotImplementedException("AI_Kunde.setTelefon1L");  // AI_Kunde.cs:586 CS1501
		public unsafe bool setGroesse(string strGroesse, bool bWrite) => throw new NotImplementedException("AI_Kunde.setGroesse");  // AI_Kunde.cs:593 CS1501
		public unsafe bool setWeite(string strWeite, bool bWrite) => throw new NotImplementedException("AI_Kunde.setWeite");  // AI_Kunde.cs:600 CS1501
		public unsafe bool setAbrDatum(string Value, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAbrDatum");  // AI_Kunde.cs:610 CS1501
		public unsafe bool setAbrSumme(double Value, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAbrSumme");  // AI_Kunde.cs:617 CS1501
		public unsafe bool setAbsatz(string strAbsatz, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAbsatz");  // AI_Kunde.cs:624 CS1501
		public unsafe bool setRabatt(double dRabatt, bool bWrite) => throw new NotImplementedException("AI_Kunde.setRabatt");  // AI_Kunde.cs:637 CS1501
		public unsafe bool setRabattArt(string strRabattArt, bool bWrite) => throw new NotImplementedException("AI_Kunde.setRabattArt");  // AI_Kunde.cs:644 CS1501
		public unsafe bool setGesperrt(bool bGesperrt, bool bWrite) => throw new NotImplementedException("AI_Kunde.setGesperrt");  // AI_Kunde.cs:651 CS1501
		public unsafe bool setKundenKarte(bool bGesperrt, bool bWrite) => throw new NotImplementedException("AI_Kunde.setKundenKarte");  // AI_Kunde.cs:658 CS1501
		public unsafe bool setTelefax(string strTelefax, bool bWrite) => throw new NotImplementedException("AI_Kunde.setTelefax");  // AI_Kunde.cs:665 CS1501
		public unsafe bool setTelefaxL(string strTelefaxL, bool bWrite) => throw new NotImplementedException("AI_Kunde.setTelefaxL");  // AI_Kunde.cs:672 CS1501
		public unsafe bool setMobilTel(string strMobilTel, bool bWrite) => throw new NotImplementedException("AI_Kunde.setMobilTel");  // AI_Kunde.cs:679 CS1501
		public unsafe bool setMobilTelL(string strMobilTel, bool bWrite) => throw new NotImplementedException("AI_Kunde.setMobilTelL");  // AI_Kunde.cs:686 CS1501
		public unsafe bool setDatumKarte(string strText, bool bWrite) => throw new NotImplementedException("AI_Kunde.setDatumKarte");  // AI_Kunde.cs:693 CS1501
		public unsafe bool setFamNummer(string strText, bool bWrite) => throw new NotImplementedException("AI_Kunde.setFamNummer");  // AI_Kunde.cs:700 CS1501
		public unsafe bool setEmail(string strEmail, bool bWrite) => throw new NotImplementedException("AI_Kunde.setEmail");  // AI_Kunde.cs:707 CS1501
		public unsafe bool setEmailL(string strEmailL, bool bWrite) => throw new NotImplementedException("AI_Kunde.setEmailL");  // AI_Kunde.cs:714 CS1501
		public unsafe bool setGeschlecht(string strGeschlecht, bool bWrite) => throw new NotImplementedException("AI_Kunde.setGeschlecht");  // AI_Kunde.cs:721 CS1501
		public unsafe bool setGebDatum(System.DateTime dt, bool bWrite) => throw new NotImplementedException("AI_Kunde.setGebDatum");  // AI_Kunde.cs:732 CS1501
		public unsafe bool setGebDatum(string strDatum, bool bWrite) => throw new NotImplementedException("AI_Kunde.setGebDatum");  // AI_Kunde.cs:739 CS1501
		public unsafe bool setKred_Inst(string strKred_Inst, bool bWrite) => throw new NotImplementedException("AI_Kunde.setKred_Inst");  // AI_Kunde.cs:746 CS1501
		public unsafe bool setBLZ(int lBLZ, bool bWrite) => throw new NotImplementedException("AI_Kunde.setBLZ");  // AI_Kunde.cs:753 CS1501
		public unsafe bool setKontoStr(string strKontoStr, bool bWrite) => throw new NotImplementedException("AI_Kunde.setKontoStr");  // AI_Kunde.cs:760 CS1501
		public unsafe bool setKontoInh(string strKontoStr, bool bWrite) => throw new NotImplementedException("AI_Kunde.setKontoInh");  // AI_Kunde.cs:767 CS1501
		public unsafe bool setFreiText(string strText, bool bWrite) => throw new NotImplementedException("AI_Kunde.setFreiText");  // AI_Kunde.cs:774 CS1501
		public unsafe bool setRefNummer(string strText, bool bWrite) => throw new NotImplementedException("AI_Kunde.setRefNummer");  // AI_Kunde.cs:781 CS1501
		public unsafe bool setDupName1(string strText, bool bWrite) => throw new NotImplementedException("AI_Kunde.setDupName1");  // AI_Kunde.cs:788 CS1501
		public unsafe bool setDupName2(string strText, bool bWrite) => throw new NotImplementedException("AI_Kunde.setDupName2");  // AI_Kunde.cs:795 CS1501
		public unsafe bool setDupOrt(string strText, bool bWrite) => throw new NotImplementedException("AI_Kunde.setDupOrt");  // AI_Kunde.cs:802 CS1501
		public unsafe bool setDupStrasse(string strText, bool bWrite) => throw new NotImplementedException("AI_Kunde.setDupStrasse");  // AI_Kunde.cs:809 CS1501
		public unsafe bool setUSTID(string strUSTID, bool bWrite) => throw new NotImplementedException("AI_Kunde.setUSTID");  // AI_Kunde.cs:816 CS1501
		public unsafe bool setFirmaL(string strFirmaL, bool bWrite) => throw new NotImplementedException("AI_Kunde.setFirmaL");  // AI_Kunde.cs:823 CS1501
		public unsafe bool setAnredeL(string strAnrede, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAnredeL");  // AI_Kunde.cs:830 CS1501
		public unsafe bool setAnredeDuL(string strAnrede, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAnredeDuL");  // AI_Kunde.cs:837 CS1501
		public unsafe bool setAnredeSieL(string strAnrede, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAnredeSieL");  // AI_Kunde.cs:844 CS1501
		public unsafe bool setAnredeIhrL(string strAnrede, bool bWrite) => throw new NotImplementedException("AI_Kunde.setAnredeIhrL");  // AI_Kunde.cs:851 CS1501
		public unsafe int getMerkmal(int iMerkmal, bool bRefresh) => throw new NotImplementedException("AI_Kunde.getMerkmal");  // AI_Kunde.cs:859 CS1501
		public unsafe bool setMerkmal(int iZeile, int iMerkmal, bool bWrite) => throw new NotImplementedException("AI_Kunde.setMerkmal");  // AI_Kunde.cs:868 CS1501
		public unsafe bool setName1L(string strName1, bool bWrite) => throw new NotImplementedException("AI_Kunde.setName1L");  // AI_Kunde.cs:873 CS1501
		public unsafe bool setName2L(string strName2, bool bWrite) => throw new NotImplementedException("AI_Kunde.setName2L");  // AI_Kunde.cs:880 CS1501
		public unsafe bool setZusatzL(string strZusatz, bool bWrite) => throw new NotImplementedException("AI_Kunde.setZusatzL");  // AI_Kunde.cs:887 CS1501
		public unsafe bool setLandL(string strLand, bool bWrite) => throw new NotImplementedException("AI_Kunde.setLandL");  // AI_Kunde.cs:894 CS1501
		public unsafe bool setPLZL(string strPLZ, bool bWrite) => throw new NotImplementedException("AI_Kunde.setPLZL");  // AI_Kunde.cs:901 CS1501
		public unsafe bool setOrtL(string strOrt, bool bWrite) => throw new NotImplementedException("AI_Kunde.setOrtL");  // AI_Kunde.cs:908 CS1501
		public unsafe bool setStrasseL(string strStrasse, bool bWrite) => throw new NotImplementedException("AI_Kunde.setStrasseL");  // AI_Kunde.cs:915 CS1501
		public unsafe bool LeitCodeErmittelbar(bool bRefresh) => throw new NotImplementedException("AI_Kunde.LeitCodeErmittelbar");  // AI_Kunde.cs:924 CS1501
		public unsafe string ErmittleLeitCode(bool bRefresh) => throw new NotImplementedException("AI_Kunde.ErmittleLeitCode");  // AI_Kunde.cs:930 CS1501
		public unsafe static int[] getDubletten(string strMandant, string strVorname, string strNachname, string strOrt, string strStrasse, string strOhneKund_Nr, bool bRefresh) => throw new NotImplementedException("AI_Kunde.getDubletten");  // AI_Kunde.cs:939 CS1501
		public unsafe static int[] getDubletten(string strMandant, string strKund_Nr, bool bExklusive, bool bRefresh) => throw new NotImplementedException("AI_Kunde.getDubletten");  // AI_Kunde.cs:953 CS1501
		public unsafe int[] getDubletten(string strMandant, int iKund_Nr, bool bExklusive, bool bRefresh) => throw new NotImplementedException("AI_Kunde.getDubletten");  // AI_Kunde.cs:967 CS1501
		public unsafe int[] getDubletten(bool bExklusive, bool bRefresh) => throw new NotImplementedException("AI_Kunde.getDubletten");  // AI_Kunde.cs:980 CS1503
		public unsafe string getKred_Inst(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getKred_Inst");  // AI_Kunde.cs:998 CS1501
		public unsafe int getBLZ(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getBLZ");  // AI_Kunde.cs:1007 CS1501
		public unsafe string getKontoStr(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getKontoStr");  // AI_Kunde.cs:1013 CS1501
		public unsafe string getKontoInhaber(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getKontoInhaber");  // AI_Kunde.cs:1019 CS1501
		public unsafe string getBIC(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getBIC");  // AI_Kunde.cs:1024 CS1501
		public unsafe string getIBAN(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getIBAN");  // AI_Kunde.cs:1029 CS1501
		public unsafe string getZuElDatVer(bool bRefresh) => throw new NotImplementedException("AI_Kunde.getZuElDatVer");  // AI_Kunde.cs:1034 CS1501
		public unsafe bool setZuElDatVer(string strZuElDatVer, bool bWrite) => throw new NotImplementedException("AI_Kunde.setZuElDatVer");  // AI_Kunde.cs:1040 CS1501
		public unsafe string getVergessen(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getVergessen");  // AI_Kunde.cs:1044 CS1501,CS1739
		public unsafe bool setVergessen(string strVergessen, bool bWrite) => throw new NotImplementedException("AI_Kunde.setVergessen");  // AI_Kunde.cs:1050 CS1501
		public unsafe static string IsInThisExtendDatabase(string strMandant, string strKundNr, bool bRefresh) => throw new NotImplementedException("AI_Kunde.IsInThisExtendDatabase");  // AI_Kunde.cs:1074 CS1501
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public AI_Kunde(string strKundNr)
		{
			this.load(strKundNr);
		}
		public AI_Kunde(string strMandant, string strKundNr)
		{
			this.load(strMandant, strKundNr);
		}
		public unsafe bool load(string strKundNr) => throw new NotImplementedException("AI_Kunde.load");
		public unsafe bool load(string strMandant, string strKundNr) => throw new NotImplementedException("AI_Kunde.load");
		public unsafe void insert(string strMandant, string strKundNr) => throw new NotImplementedException("AI_Kunde.insert");  // AI_KasseVerkauf.cs:2392 CS1061
		public unsafe MiroRo.Kunden.AI_Kunde.STRUCT_DSGVO[] getDSGVOData() => throw new NotImplementedException("AI_Kunde.getDSGVOData");  // frmProzentnachlassErstellen.cs:239 CS1061
		public unsafe string getAnredeDuL(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getAnredeDuL");
		public unsafe string getAnredeSieL(bool bSetUtf8) => throw new NotImplementedException("AI_Kunde.getAnredeSieL");
	}
}
