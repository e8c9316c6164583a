using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Artikel
{
	partial class AI_PreisGrp
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pPreisGrp);
		public unsafe AI_PreisGrp()
		{
			this.m_pPreisGrp = Nativ.Zeiger<CAI_PreisGrp>(new DBSatz("preisgrp"));
		}
		public unsafe void jyt()
		{
			Nativ.Freigeben(this.m_pPreisGrp);
			this.m_pPreisGrp = null;
		}
		public unsafe bool loadPreisGrp(string rfStrIArtNr, int iLfdNr, bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.loadPreisGrp");  // AI_PreisGrp.cs:30 CS1501
		public unsafe string getIArtNr(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getIArtNr");  // AI_PreisGrp.cs:39 CS1501
		public unsafe string getGruppe(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getGruppe");  // AI_PreisGrp.cs:44 CS1501
		public unsafe string getMandant(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getMandant");  // AI_PreisGrp.cs:49 CS1501
		public unsafe int getGrAnf(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getGrAnf");  // AI_PreisGrp.cs:54 CS1501
		public unsafe int getGrEnd(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getGrEnd");  // AI_PreisGrp.cs:59 CS1501
		public unsafe int getGrVon(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getGrVon");  // AI_PreisGrp.cs:64 CS1501
		public unsafe int getGrBis(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getGrBis");  // AI_PreisGrp.cs:69 CS1501
		public unsafe double getEKPreis(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getEKPreis");  // AI_PreisGrp.cs:74 CS1501
		public unsafe double getRabattProz(double dEKBrutto, bool bMitSkonto, bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabattProz");  // AI_PreisGrp.cs:87 CS1501
		public unsafe double getRabattProz(bool bMitSkonto, bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabattProz");  // AI_PreisGrp.cs:104 CS1503
		public unsafe double getSkonto(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getSkonto");  // AI_PreisGrp.cs:109 CS1501
		public unsafe int getSkontoTage(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getSkontoTage");  // AI_PreisGrp.cs:114 CS1501
		public unsafe double getReklaRab(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getReklaRab");  // AI_PreisGrp.cs:119 CS1501
		public unsafe double getRedSkonto(double dEKBrutto, bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRedSkonto");  // AI_PreisGrp.cs:127 CS1501
		public unsafe double getRedSkonto(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRedSkonto");  // AI_PreisGrp.cs:132 CS1503
		public unsafe double getEKNetto(double dEKBrutto, bool bMitSkonto, bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getEKNetto");  // AI_PreisGrp.cs:140 CS1501
		public unsafe double getEKNetto(bool bMitSkonto, bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getEKNetto");  // AI_PreisGrp.cs:153 CS1503
		public unsafe double getVK1(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getVK1");  // AI_PreisGrp.cs:166 CS1501
		public unsafe double getVK2(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getVK2");  // AI_PreisGrp.cs:171 CS1501
		public unsafe double getVK3(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getVK3");  // AI_PreisGrp.cs:176 CS1501
		public unsafe double getPraemie(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getPraemie");  // AI_PreisGrp.cs:181 CS1501
		public unsafe double getMischEKB(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getMischEKB");  // AI_PreisGrp.cs:186 CS1501
		public unsafe double getMischEKN(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getMischEKN");  // AI_PreisGrp.cs:191 CS1501
		public unsafe string getKat_Nr(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getKat_Nr");  // AI_PreisGrp.cs:196 CS1501
		public unsafe string getPrAktiv(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getPrAktiv");  // AI_PreisGrp.cs:201 CS1501
		public unsafe string getWaehrung(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getWaehrung");  // AI_PreisGrp.cs:206 CS1501
		public unsafe double getWaehrKurs(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getWaehrKurs");  // AI_PreisGrp.cs:211 CS1501
		public unsafe double getWaehrBet(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getWaehrBet");  // AI_PreisGrp.cs:216 CS1501
		public unsafe System.DateTime getWaehrDat(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getWaehrDat");  // AI_PreisGrp.cs:221 CS1501
		public unsafe int getMwSt(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getMwSt");  // AI_PreisGrp.cs:226 CS1501
		public unsafe double getMwStProz(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getMwStProz");  // AI_PreisGrp.cs:231 CS1501
		public unsafe double getMischEKBE(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getMischEKBE");  // AI_PreisGrp.cs:236 CS1501
		public unsafe double getMischEKNE(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getMischEKNE");  // AI_PreisGrp.cs:241 CS1501
		public unsafe int getAktivPreis(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getAktivPreis");  // AI_PreisGrp.cs:246 CS1501
		public unsafe double getAktivPreisWert(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getAktivPreisWert");  // AI_PreisGrp.cs:251 CS1501
		public unsafe string getMWaehrung(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getMWaehrung");  // AI_PreisGrp.cs:256 CS1501
		public unsafe string getRabTxt1(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabTxt1");  // AI_PreisGrp.cs:261 CS1501
		public unsafe char getRabVon1(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabVon1");  // AI_PreisGrp.cs:266 CS1501
		public unsafe double getRabProz1(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabProz1");  // AI_PreisGrp.cs:271 CS1501
		public unsafe string getRabTxt2(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabTxt2");  // AI_PreisGrp.cs:276 CS1501
		public unsafe char getRabVon2(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabVon2");  // AI_PreisGrp.cs:281 CS1501
		public unsafe double getRabProz2(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabProz2");  // AI_PreisGrp.cs:286 CS1501
		public unsafe string getRabTxt3(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabTxt3");  // AI_PreisGrp.cs:291 CS1501
		public unsafe char getRabVon3(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabVon3");  // AI_PreisGrp.cs:296 CS1501
		public unsafe double getRabProz3(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabProz3");  // AI_PreisGrp.cs:301 CS1501
		public unsafe string getRabTxt4(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabTxt4");  // AI_PreisGrp.cs:306 CS1501
		public unsafe char getRabVon4(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabVon4");  // AI_PreisGrp.cs:311 CS1501
		public unsafe double getRabProz4(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabProz4");  // AI_PreisGrp.cs:316 CS1501
		public unsafe string getRabTxt5(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabTxt5");  // AI_PreisGrp.cs:321 CS1501
		public unsafe char getRabVon5(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabVon5");  // AI_PreisGrp.cs:326 CS1501
		public unsafe double getRabProz5(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabProz5");  // AI_PreisGrp.cs:331 CS1501
		public unsafe string getRabTxt6(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabTxt6");  // AI_PreisGrp.cs:336 CS1501
		public unsafe char getRabVon6(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabVon6");  // AI_PreisGrp.cs:341 CS1501
		public unsafe double getRabProz6(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabProz6");  // AI_PreisGrp.cs:346 CS1501
		public unsafe string getRabTxt7(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabTxt7");  // AI_PreisGrp.cs:351 CS1501
		public unsafe char getRabVon7(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabVon7");  // AI_PreisGrp.cs:356 CS1501
		public unsafe double getRabProz7(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabProz7");  // AI_PreisGrp.cs:361 CS1501
		public unsafe string getRabTxt8(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabTxt8");  // AI_PreisGrp.cs:366 CS1501
		public unsafe char getRabVon8(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabVon8");  // AI_PreisGrp.cs:371 CS1501
		public unsafe double getRabProz8(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabProz8");  // AI_PreisGrp.cs:376 CS1501
		public unsafe string getRabTxt9(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabTxt9");  // AI_PreisGrp.cs:381 CS1501
		public unsafe char getRabVon9(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabVon9");  // AI_PreisGrp.cs:386 CS1501
		public unsafe double getRabProz9(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabProz9");  // AI_PreisGrp.cs:391 CS1501
		public unsafe string getRabTxt10(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabTxt10");  // AI_PreisGrp.cs:396 CS1501
		public unsafe char getRabVon10(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabVon10");  // AI_PreisGrp.cs:401 CS1501
		public unsafe double getRabProz10(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabProz10");  // AI_PreisGrp.cs:406 CS1501
		public unsafe int getValuta(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getValuta");  // AI_PreisGrp.cs:411 CS1501
		public unsafe double getTransKost(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getTransKost");  // AI_PreisGrp.cs:416 CS1501
		public unsafe double getZoll(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getZoll");  // AI_PreisGrp.cs:421 CS1501
		public unsafe bool setIstEuro(bool bIstEuro, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setIstEuro");  // AI_PreisGrp.cs:430 CS1501
		public unsafe bool setGrAnfEnd(int iGrAnf, int iGrEnd, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setGrAnfEnd");  // AI_PreisGrp.cs:438 CS1501
		public unsafe bool setGrVonBis(int iGrVon, int iGrBis, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setGrVonBis");  // AI_PreisGrp.cs:446 CS1501
		public unsafe bool setGrVon(int iGrVon, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setGrVon");  // AI_PreisGrp.cs:451 CS1501
		public unsafe bool setGrBis(int iGrBis, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setGrBis");  // AI_PreisGrp.cs:456 CS1501
		public unsafe bool setWaehrung(string rfWaehrung, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setWaehrung");  // AI_PreisGrp.cs:461 CS1501
		public unsafe bool setWaehrKurs(string rfWaehrung, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setWaehrKurs");  // AI_PreisGrp.cs:469 CS1501
		public unsafe bool setWaehrKurs(double dWaehrKurs, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setWaehrKurs");  // AI_PreisGrp.cs:477 CS1501
		public unsafe bool setWaehrKursDat(string rfWaehrung, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setWaehrKursDat");  // AI_PreisGrp.cs:485 CS1501
		public unsafe bool setWaehrBet(double dWaehrBet, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setWaehrBet");  // AI_PreisGrp.cs:490 CS1501
		public unsafe bool setWaehrDat(System.DateTime dtDatum, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setWaehrDat");  // AI_PreisGrp.cs:495 CS1501
		public unsafe bool setMwSt(int iMwStSatz, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setMwSt");  // AI_PreisGrp.cs:500 CS1501
		public unsafe bool setEKPreis(double dEKPreis, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setEKPreis");  // AI_PreisGrp.cs:505 CS1501
		public unsafe bool setRedSkonto(double dRedSkonto, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRedSkonto");  // AI_PreisGrp.cs:510 CS1501
		public unsafe bool setRabatt(double dRabatt, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabatt");  // AI_PreisGrp.cs:515 CS1501
		public unsafe bool setVK1(double dVK1, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setVK1");  // AI_PreisGrp.cs:520 CS1501
		public unsafe bool setVK2(double dVK2, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setVK2");  // AI_PreisGrp.cs:525 CS1501
		public unsafe bool setVK3(double dVK3, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setVK3");  // AI_PreisGrp.cs:530 CS1501
		public unsafe bool setPraemie(double p, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setPraemie");  // AI_PreisGrp.cs:535 CS1501
		public unsafe bool setPrAktiv(string rfPrAktiv, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setPrAktiv");  // AI_PreisGrp.cs:540 CS1501
		public unsafe bool setRabTxt1(string strTxt, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabTxt1");  // AI_PreisGrp.cs:545 CS1501
		public unsafe bool setRabVon1(string strVon, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabVon1");  // AI_PreisGrp.cs:553 CS1501
		public unsafe bool setRabProz1(double dProz, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabProz1");  // AI_PreisGrp.cs:558 CS1501
		public unsafe bool setRabTxt2(string strTxt, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabTxt2");  // AI_PreisGrp.cs:563 CS1501
		public unsafe bool setRabVon2(string strVon, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabVon2");  // AI_PreisGrp.cs:568 CS1501
		public unsafe bool setRabProz2(double dProz, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabProz2");  // AI_PreisGrp.cs:573 CS1501
		public unsafe bool setRabTxt3(string strTxt, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabTxt3");  // AI_PreisGrp.cs:578 CS1501
		public unsafe bool setRabVon3(string strVon, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabVon3");  // AI_PreisGrp.cs:583 CS1501
		public unsafe bool setRabProz3(double dProz, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabProz3");  // AI_PreisGrp.cs:588 CS1501
		public unsafe bool setRabTxt4(string strTxt, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabTxt4");  // AI_PreisGrp.cs:593 CS1501
		public unsafe bool setRabVon4(string strVon, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabVon4");  // AI_PreisGrp.cs:598 CS1501
		public unsafe bool setRabProz4(double dProz, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabProz4");  // AI_PreisGrp.cs:603 CS1501
		public unsafe bool setRabTxt5(string strTxt, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabTxt5");  // AI_PreisGrp.cs:608 CS1501
		public unsafe bool setRabVon5(string strVon, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabVon5");  // AI_PreisGrp.cs:613 CS1501
		public unsafe bool setRabProz5(double dProz, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabProz5");  // AI_PreisGrp.cs:618 CS1501
		public unsafe bool setRabTxt6(string strTxt, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabTxt6");  // AI_PreisGrp.cs:623 CS1501
		public unsafe bool setRabVon6(string strVon, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabVon6");  // AI_PreisGrp.cs:628 CS1501
		public unsafe bool setRabProz6(double dProz, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabProz6");  // AI_PreisGrp.cs:633 CS1501
		public unsafe bool setRabTxt7(string strTxt, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabTxt7");  // AI_PreisGrp.cs:638 CS1501
		public unsafe bool setRabVon7(string strVon, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabVon7");  // AI_PreisGrp.cs:643 CS1501
		public unsafe bool setRabProz7(double dProz, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabProz7");  // AI_PreisGrp.cs:648 CS1501
		public unsafe bool setRabTxt8(string strTxt, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabTxt8");  // AI_PreisGrp.cs:653 CS1501
		public unsafe bool setRabVon8(string strVon, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabVon8");  // AI_PreisGrp.cs:658 CS1501
		public unsafe bool setRabProz8(double dProz, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabProz8");  // AI_PreisGrp.cs:663 CS1501
		public unsafe bool setRabTxt9(string strTxt, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabTxt9");  // AI_PreisGrp.cs:668 CS1501
		public unsafe bool setRabVon9(string strVon, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabVon9");  // AI_PreisGrp.cs:673 CS1501
		public unsafe bool setRabProz9(double dProz, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabProz9");  // AI_PreisGrp.cs:678 CS1501
		public unsafe bool setRabTxt10(string strTxt, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabTxt10");  // AI_PreisGrp.cs:683 CS1501
		public unsafe bool setRabVon10(string strVon, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabVon10");  // AI_PreisGrp.cs:688 CS1501
		public unsafe bool setRabProz10(double dProz, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setRabProz10");  // AI_PreisGrp.cs:693 CS1501
		public unsafe bool setMandant(string rfMandant, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setMandant");  // AI_PreisGrp.cs:698 CS1501
		public unsafe bool setSkonto(double dSkonto, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setSkonto");  // AI_PreisGrp.cs:1029 CS1501
		public unsafe bool setSkontoTage(int iSkonto, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setSkontoTage");  // AI_PreisGrp.cs:1034 CS1501
		public unsafe bool setReklaRab(double dReklRab, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setReklaRab");  // AI_PreisGrp.cs:1039 CS1501
		public unsafe bool setReklRabVon(string strVon, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setReklRabVon");  // AI_PreisGrp.cs:1047 CS1501
		public unsafe bool setTrans_Kost(double dTrans_Kost, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setTrans_Kost");  // AI_PreisGrp.cs:1052 CS1501
		public unsafe bool setZoll(double dZoll, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setZoll");  // AI_PreisGrp.cs:1057 CS1501
		public unsafe bool setZins(double dZins, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setZins");  // AI_PreisGrp.cs:1062 CS1501
		public unsafe bool setValuta(int lValuta, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setValuta");  // AI_PreisGrp.cs:1070 CS1501
		public unsafe bool setKat_Nr(string strKat_Nr, bool bWrite) => throw new NotImplementedException("AI_PreisGrp.setKat_Nr");  // AI_PreisGrp.cs:1075 CS1501
		public unsafe double getZins(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getZins");  // AI_PreisGrp.cs:1080 CS1501
		public unsafe bool IstPersistent => throw new NotImplementedException("AI_PreisGrp.IstPersistent");
		public unsafe static int insert(string m_strHisID_Mandant, string strIArtNr, int m_iGruppe, int VKNetto) => throw new NotImplementedException("AI_PreisGrp.insert");  // AI_OrderSheetImport.cs:289 CS0117
		public unsafe void loadPreisGrp(string m_strHisID_Mandant, string strIArtNr, int m_iGruppe) => throw new NotImplementedException("AI_PreisGrp.loadPreisGrp");  // AI_OrderSheetImport.cs:297 CS1503
		public unsafe static int getAktivPreisNr(string str0) => throw new NotImplementedException("AI_PreisGrp.getAktivPreisNr");  // AI_InvBewPreis.cs:1331 CS0117
		public AI_PreisGrp(string strMandant, string strIArtNr, string strGruppe) => throw new NotImplementedException("AI_PreisGrp.AI_PreisGrp(string, string, string)");
		public AI_PreisGrp(string strMandant, string strIArtNr, int iGruppe) => throw new NotImplementedException("AI_PreisGrp.AI_PreisGrp(string, string, int)");
		public unsafe double getRabatt(bool bRefresh) => throw new NotImplementedException("AI_PreisGrp.getRabatt");
	}
}
