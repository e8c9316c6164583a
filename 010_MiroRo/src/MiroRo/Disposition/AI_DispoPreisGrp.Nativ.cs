using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Disposition
{
	partial class AI_DispoPreisGrp
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pDispoPreisGrp);
		public AI_DispoPreisGrp()
		{
		}
		public unsafe void kca() => throw new NotImplementedException("AI_DispoPreisGrp.kca");  // AI_DispoPreisGrp.cs:15 CS0103
		public unsafe bool loadPreisGrp(string strAuftragsnummerIntern, string strMandant, string strFil, int i3) => throw new NotImplementedException("AI_DispoPreisGrp.loadPreisGrp");  // AI_DispoPreisGrp.cs:19 CS1501
		public unsafe string getIArtNr(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getIArtNr");  // AI_DispoPreisGrp.cs:23 CS1501
		public unsafe string getGruppe(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getGruppe");  // AI_DispoPreisGrp.cs:24 CS1501
		public unsafe int getGrAnf(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getGrAnf");  // AI_DispoPreisGrp.cs:25 CS1501
		public unsafe int getGrEnd(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getGrEnd");  // AI_DispoPreisGrp.cs:26 CS1501
		public unsafe int getGrVon(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getGrVon");  // AI_DispoPreisGrp.cs:27 CS1501
		public unsafe int getGrBis(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getGrBis");  // AI_DispoPreisGrp.cs:28 CS1501
		public unsafe double getEKPreis(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getEKPreis");  // AI_DispoPreisGrp.cs:29 CS1501
		public unsafe double getRabattProz(double dEKBrutto, bool bMitSkonto, bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabattProz");  // AI_DispoPreisGrp.cs:35 CS1501
		public unsafe double getRabattProz(bool bMitSkonto, bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabattProz");  // AI_DispoPreisGrp.cs:37 CS1503
		public unsafe double getSkonto(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getSkonto");  // AI_DispoPreisGrp.cs:38 CS1501
		public unsafe int getSkontoTage(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getSkontoTage");  // AI_DispoPreisGrp.cs:39 CS1501
		public unsafe double getReklaRab(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getReklaRab");  // AI_DispoPreisGrp.cs:40 CS1501
		public unsafe double getTransKost(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getTransKost");  // AI_DispoPreisGrp.cs:41 CS1501
		public unsafe int getValuta(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getValuta");  // AI_DispoPreisGrp.cs:42 CS1501
		public unsafe double getRedSkonto(double dEKBrutto, bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRedSkonto");  // AI_DispoPreisGrp.cs:43 CS1501
		public unsafe double getRedSkonto(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRedSkonto");  // AI_DispoPreisGrp.cs:44 CS1503
		public unsafe double getEKNetto(double dEKBrutto, bool bMitSkonto, bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getEKNetto");  // AI_DispoPreisGrp.cs:49 CS1501
		public unsafe double getEKNetto(bool bMitSkonto, bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getEKNetto");  // AI_DispoPreisGrp.cs:51 CS1503
		public unsafe double getVK1(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getVK1");  // AI_DispoPreisGrp.cs:57 CS1501
		public unsafe double getVK2(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getVK2");  // AI_DispoPreisGrp.cs:58 CS1501
		public unsafe double getVK3(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getVK3");  // AI_DispoPreisGrp.cs:59 CS1501
		public unsafe double getPraemie(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getPraemie");  // AI_DispoPreisGrp.cs:60 CS1501
		public unsafe string getKat_Nr(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getKat_Nr");  // AI_DispoPreisGrp.cs:61 CS1501
		public unsafe string getPrAktiv(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getPrAktiv");  // AI_DispoPreisGrp.cs:62 CS1501
		public unsafe string getWaehrung(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getWaehrung");  // AI_DispoPreisGrp.cs:63 CS1501
		public unsafe double getWaehrKurs(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getWaehrKurs");  // AI_DispoPreisGrp.cs:64 CS1501
		public unsafe double getWaehrBet(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getWaehrBet");  // AI_DispoPreisGrp.cs:65 CS1501
		public unsafe int getAktivPreis(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getAktivPreis");  // AI_DispoPreisGrp.cs:66 CS1501
		public unsafe string getRabTxt1(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabTxt1");  // AI_DispoPreisGrp.cs:77 CS1501
		public unsafe string getRabTxt2(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabTxt2");  // AI_DispoPreisGrp.cs:79 CS1501
		public unsafe string getRabTxt3(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabTxt3");  // AI_DispoPreisGrp.cs:81 CS1501
		public unsafe string getRabTxt4(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabTxt4");  // AI_DispoPreisGrp.cs:83 CS1501
		public unsafe string getRabTxt5(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabTxt5");  // AI_DispoPreisGrp.cs:85 CS1501
		public unsafe string getRabTxt6(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabTxt6");  // AI_DispoPreisGrp.cs:87 CS1501
		public unsafe string getRabTxt7(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabTxt7");  // AI_DispoPreisGrp.cs:89 CS1501
		public unsafe string getRabTxt8(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabTxt8");  // AI_DispoPreisGrp.cs:91 CS1501
		public unsafe string getRabTxt9(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabTxt9");  // AI_DispoPreisGrp.cs:93 CS1501
		public unsafe string getRabTxt10(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabTxt10");  // AI_DispoPreisGrp.cs:95 CS1501
		public unsafe char getRabVon1(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabVon1");  // AI_DispoPreisGrp.cs:112 CS1501
		public unsafe char getRabVon2(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabVon2");  // AI_DispoPreisGrp.cs:114 CS1501
		public unsafe char getRabVon3(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabVon3");  // AI_DispoPreisGrp.cs:116 CS1501
		public unsafe char getRabVon4(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabVon4");  // AI_DispoPreisGrp.cs:118 CS1501
		public unsafe char getRabVon5(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabVon5");  // AI_DispoPreisGrp.cs:120 CS1501
		public unsafe char getRabVon6(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabVon6");  // AI_DispoPreisGrp.cs:122 CS1501
		public unsafe char getRabVon7(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabVon7");  // AI_DispoPreisGrp.cs:124 CS1501
		public unsafe char getRabVon8(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabVon8");  // AI_DispoPreisGrp.cs:126 CS1501
		public unsafe char getRabVon9(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabVon9");  // AI_DispoPreisGrp.cs:128 CS1501
		public unsafe char getRabVon10(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabVon10");  // AI_DispoPreisGrp.cs:130 CS1501
		public unsafe double getRabProz1(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabProz1");  // AI_DispoPreisGrp.cs:147 CS1501
		public unsafe double getRabProz2(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabProz2");  // AI_DispoPreisGrp.cs:149 CS1501
		public unsafe double getRabProz3(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabProz3");  // AI_DispoPreisGrp.cs:151 CS1501
		public unsafe double getRabProz4(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabProz4");  // AI_DispoPreisGrp.cs:153 CS1501
		public unsafe double getRabProz5(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabProz5");  // AI_DispoPreisGrp.cs:155 CS1501
		public unsafe double getRabProz6(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabProz6");  // AI_DispoPreisGrp.cs:157 CS1501
		public unsafe double getRabProz7(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabProz7");  // AI_DispoPreisGrp.cs:159 CS1501
		public unsafe double getRabProz8(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabProz8");  // AI_DispoPreisGrp.cs:161 CS1501
		public unsafe double getRabProz9(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabProz9");  // AI_DispoPreisGrp.cs:163 CS1501
		public unsafe double getRabProz10(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabProz10");  // AI_DispoPreisGrp.cs:165 CS1501
		public unsafe bool setGrAnfEnd(int iGrAnf, int iGrEnd, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setGrAnfEnd");  // AI_DispoPreisGrp.cs:206 CS1501
		public unsafe bool setGrVonBis(int iGrVon, int iGrBis, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setGrVonBis");  // AI_DispoPreisGrp.cs:207 CS1501
		public unsafe bool setGrAnf(int iGrAnf, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setGrAnf");  // AI_DispoPreisGrp.cs:208 CS1501
		public unsafe bool setGrEnd(int iGrEnd, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setGrEnd");  // AI_DispoPreisGrp.cs:209 CS1501
		public unsafe bool setGrVon(int iGrVon, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setGrVon");  // AI_DispoPreisGrp.cs:210 CS1501
		public unsafe bool setGrBis(int iGrBis, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setGrBis");  // AI_DispoPreisGrp.cs:211 CS1501
		public unsafe bool setWaehrung(string rfWaehrung, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setWaehrung");  // AI_DispoPreisGrp.cs:212 CS1501
		public unsafe bool setWaehrKurs(string rfWaehrung, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setWaehrKurs");  // AI_DispoPreisGrp.cs:218 CS1501
		public unsafe bool setWaehrKurs(double dWaehrKurs, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setWaehrKurs");  // AI_DispoPreisGrp.cs:219 CS1501
		public unsafe bool setWaehrKursDat(string rfWaehrung, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setWaehrKursDat");  // AI_DispoPreisGrp.cs:220 CS1501
		public unsafe bool setWaehrBet(double dWaehrBet, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setWaehrBet");  // AI_DispoPreisGrp.cs:221 CS1501
		public unsafe bool setWaehrDat(System.DateTime dtDatum, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setWaehrDat");  // AI_DispoPreisGrp.cs:222 CS1501
		public unsafe bool setEKPreis(double dEKPreis, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setEKPreis");  // AI_DispoPreisGrp.cs:223 CS1501
		public unsafe bool setRedSkonto(double dRedSkonto, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRedSkonto");  // AI_DispoPreisGrp.cs:224 CS1501
		public unsafe bool setRabatt(double dRabatt, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabatt");  // AI_DispoPreisGrp.cs:225 CS1501
		public unsafe bool setVK1(double dVK1, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setVK1");  // AI_DispoPreisGrp.cs:226 CS1501
		public unsafe bool setVK2(double dVK2, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setVK2");  // AI_DispoPreisGrp.cs:227 CS1501
		public unsafe bool setVK3(double dVK3, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setVK3");  // AI_DispoPreisGrp.cs:228 CS1501
		public unsafe bool setPrAktiv(string rfPrAktiv, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setPrAktiv");  // AI_DispoPreisGrp.cs:229 CS1501
		public unsafe bool setKat_Nr(string rfKat_Nr, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setKat_Nr");  // AI_DispoPreisGrp.cs:230 CS1501
		public unsafe bool setPraemie(double dPraemie, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setPraemie");  // AI_DispoPreisGrp.cs:231 CS1501
		public unsafe bool setRabTxt1(string strTxt, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabTxt1");  // AI_DispoPreisGrp.cs:242 CS1501
		public unsafe bool setRabTxt2(string strTxt, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabTxt2");  // AI_DispoPreisGrp.cs:244 CS1501
		public unsafe bool setRabTxt3(string strTxt, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabTxt3");  // AI_DispoPreisGrp.cs:246 CS1501
		public unsafe bool setRabTxt4(string strTxt, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabTxt4");  // AI_DispoPreisGrp.cs:248 CS1501
		public unsafe bool setRabTxt5(string strTxt, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabTxt5");  // AI_DispoPreisGrp.cs:250 CS1501
		public unsafe bool setRabTxt6(string strTxt, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabTxt6");  // AI_DispoPreisGrp.cs:252 CS1501
		public unsafe bool setRabTxt7(string strTxt, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabTxt7");  // AI_DispoPreisGrp.cs:254 CS1501
		public unsafe bool setRabTxt8(string strTxt, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabTxt8");  // AI_DispoPreisGrp.cs:256 CS1501
		public unsafe bool setRabTxt9(string strTxt, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabTxt9");  // AI_DispoPreisGrp.cs:258 CS1501
		public unsafe bool setRabTxt10(string strTxt, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabTxt10");  // AI_DispoPreisGrp.cs:260 CS1501
		public unsafe bool setRabVon1(string strVon, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabVon1");  // AI_DispoPreisGrp.cs:277 CS1501
		public unsafe bool setRabVon2(string strVon, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabVon2");  // AI_DispoPreisGrp.cs:279 CS1501
		public unsafe bool setRabVon3(string strVon, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabVon3");  // AI_DispoPreisGrp.cs:281 CS1501
		public unsafe bool setRabVon4(string strVon, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabVon4");  // AI_DispoPreisGrp.cs:283 CS1501
		public unsafe bool setRabVon5(string strVon, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabVon5");  // AI_DispoPreisGrp.cs:285 CS1501
		public unsafe bool setRabVon6(string strVon, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabVon6");  // AI_DispoPreisGrp.cs:287 CS1501
		public unsafe bool setRabVon7(string strVon, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabVon7");  // AI_DispoPreisGrp.cs:289 CS1501
		public unsafe bool setRabVon8(string strVon, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabVon8");  // AI_DispoPreisGrp.cs:291 CS1501
		public unsafe bool setRabVon9(string strVon, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabVon9");  // AI_DispoPreisGrp.cs:293 CS1501
		public unsafe bool setRabVon10(string strVon, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabVon10");  // AI_DispoPreisGrp.cs:295 CS1501
		public unsafe bool setRabProz1(double dProz, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabProz1");  // AI_DispoPreisGrp.cs:312 CS1501
		public unsafe bool setRabProz2(double dProz, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabProz2");  // AI_DispoPreisGrp.cs:314 CS1501
		public unsafe bool setRabProz3(double dProz, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabProz3");  // AI_DispoPreisGrp.cs:316 CS1501
		public unsafe bool setRabProz4(double dProz, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabProz4");  // AI_DispoPreisGrp.cs:318 CS1501
		public unsafe bool setRabProz5(double dProz, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabProz5");  // AI_DispoPreisGrp.cs:320 CS1501
		public unsafe bool setRabProz6(double dProz, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabProz6");  // AI_DispoPreisGrp.cs:322 CS1501
		public unsafe bool setRabProz7(double dProz, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabProz7");  // AI_DispoPreisGrp.cs:324 CS1501
		public unsafe bool setRabProz8(double dProz, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabProz8");  // AI_DispoPreisGrp.cs:326 CS1501
		public unsafe bool setRabProz9(double dProz, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabProz9");  // AI_DispoPreisGrp.cs:328 CS1501
		public unsafe bool setRabProz10(double dProz, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setRabProz10");  // AI_DispoPreisGrp.cs:330 CS1501
		public unsafe bool setSkonto(double dSkonto, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setSkonto");  // AI_DispoPreisGrp.cs:367 CS1501
		public unsafe bool setSkontoTage(int iSkonto, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setSkontoTage");  // AI_DispoPreisGrp.cs:368 CS1501
		public unsafe bool setReklaRab(double dReklRab, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setReklaRab");  // AI_DispoPreisGrp.cs:369 CS1501
		public unsafe bool setTransKost(double dTrans_Kost, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setTransKost");  // AI_DispoPreisGrp.cs:370 CS1501
		public unsafe bool setZins(double dZins, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setZins");  // AI_DispoPreisGrp.cs:371 CS1501
		public unsafe bool setValuta(int lValuta, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setValuta");  // AI_DispoPreisGrp.cs:372 CS1501
		public unsafe bool setMwSt(int iMwSt, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setMwSt");  // AI_DispoPreisGrp.cs:373 CS1501
		public unsafe bool setPreisKopie(uint iPreisKopie, bool bWrite) => throw new NotImplementedException("AI_DispoPreisGrp.setPreisKopie");  // AI_DispoPreisGrp.cs:377 CS1501
		public unsafe bool IstPersistent => throw new NotImplementedException("AI_DispoPreisGrp.IstPersistent");
		public unsafe double getRabatt(bool bRefresh) => throw new NotImplementedException("AI_DispoPreisGrp.getRabatt");
	}
}
