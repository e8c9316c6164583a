using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Lieferant
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pLieferant);
		public AI_Lieferant()
		{
		}
		public unsafe void FreeNative()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pLieferant);
			this.m_pLieferant = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Lieferant[] getObjList(MiroRo.Basisdaten.AI_Lieferant.SortModus modus, bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getObjList");  // AI_Lieferant.cs:200 CS1501
		public unsafe static MiroRo.Basisdaten.AI_Lieferant getObject(string strNr, MiroRo.Basisdaten.AI_Lieferant.SortModus sort_liefnr, bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getObject");  // AI_Lieferant.cs:227 CS1501
		public unsafe string getNummer(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getNummer");  // AI_Lieferant.cs:249 CS1501
		public unsafe string getName1(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getName1");  // AI_Lieferant.cs:253 CS1501
		public unsafe string getName2(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getName2");  // AI_Lieferant.cs:257 CS1501
		public unsafe string getName3(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getName3");  // AI_Lieferant.cs:261 CS1501
		public unsafe string getZusatz(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getZusatz");  // AI_Lieferant.cs:265 CS1501
		public unsafe string getStrasse(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getStrasse");  // AI_Lieferant.cs:269 CS1501
		public unsafe string getLand(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getLand");  // AI_Lieferant.cs:273 CS1501
		public unsafe string getPLZ(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getPLZ");  // AI_Lieferant.cs:277 CS1501
		public unsafe string getOrt(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getOrt");  // AI_Lieferant.cs:281 CS1501
		public unsafe int getSprache(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getSprache");  // AI_Lieferant.cs:285 CS1501
		public unsafe string getEMail1(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getEMail1");  // AI_Lieferant.cs:289 CS1501
		public unsafe string getEMail2(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getEMail2");  // AI_Lieferant.cs:293 CS1501
		public unsafe string getREMail(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getREMail");  // AI_Lieferant.cs:297 CS1501
		public unsafe string getVEMail(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getVEMail");  // AI_Lieferant.cs:301 CS1501
		public unsafe string getILN(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getILN");  // AI_Lieferant.cs:305 CS1501
		public unsafe string getECC_LiefID(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getECC_LiefID");  // AI_Lieferant.cs:309 CS1501
		public unsafe string getBestNr(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getBestNr");  // AI_Lieferant.cs:317 CS1501
		public unsafe string getVon1(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getVon1");  // AI_Lieferant.cs:339 CS1501
		public unsafe string getVon2(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getVon2");  // AI_Lieferant.cs:342 CS1501
		public unsafe string getVon3(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getVon3");  // AI_Lieferant.cs:345 CS1501
		public unsafe string getVon4(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getVon4");  // AI_Lieferant.cs:348 CS1501
		public unsafe string getVon5(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getVon5");  // AI_Lieferant.cs:351 CS1501
		public unsafe string getVon6(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getVon6");  // AI_Lieferant.cs:354 CS1501
		public unsafe string getVon7(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getVon7");  // AI_Lieferant.cs:357 CS1501
		public unsafe string getVon8(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getVon8");  // AI_Lieferant.cs:360 CS1501
		public unsafe string getVon9(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getVon9");  // AI_Lieferant.cs:363 CS1501
		public unsafe string getVon10(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getVon10");  // AI_Lieferant.cs:366 CS1501
		public unsafe string getTxt1(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getTxt1");  // AI_Lieferant.cs:432 CS1501
		public unsafe string getTxt2(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getTxt2");  // AI_Lieferant.cs:435 CS1501
		public unsafe string getTxt3(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getTxt3");  // AI_Lieferant.cs:438 CS1501
		public unsafe string getTxt4(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getTxt4");  // AI_Lieferant.cs:441 CS1501
		public unsafe string getTxt5(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getTxt5");  // AI_Lieferant.cs:444 CS1501
		public unsafe string getTxt6(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getTxt6");  // AI_Lieferant.cs:447 CS1501
		public unsafe string getTxt7(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getTxt7");  // AI_Lieferant.cs:450 CS1501
		public unsafe string getTxt8(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getTxt8");  // AI_Lieferant.cs:453 CS1501
		public unsafe string getTxt9(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getTxt9");  // AI_Lieferant.cs:456 CS1501
		public unsafe string getTxt10(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getTxt10");  // AI_Lieferant.cs:459 CS1501
		public unsafe double getProz1(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getProz1");  // AI_Lieferant.cs:525 CS1501
		public unsafe double getProz2(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getProz2");  // AI_Lieferant.cs:528 CS1501
		public unsafe double getProz3(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getProz3");  // AI_Lieferant.cs:531 CS1501
		public unsafe double getProz4(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getProz4");  // AI_Lieferant.cs:534 CS1501
		public unsafe double getProz5(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getProz5");  // AI_Lieferant.cs:537 CS1501
		public unsafe double getProz6(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getProz6");  // AI_Lieferant.cs:540 CS1501
		public unsafe double getProz7(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getProz7");  // AI_Lieferant.cs:543 CS1501
		public unsafe double getProz8(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getProz8");  // AI_Lieferant.cs:546 CS1501
		public unsafe double getProz9(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getProz9");  // AI_Lieferant.cs:549 CS1501
		public unsafe double getProz10(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getProz10");  // AI_Lieferant.cs:552 CS1501
		public unsafe double getSkonto(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getSkonto");  // AI_Lieferant.cs:608 CS1501
		public unsafe double getReklaRab(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getReklaRab");  // AI_Lieferant.cs:612 CS1501
		public unsafe char getReklRabVon(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getReklRabVon");  // AI_Lieferant.cs:616 CS1501
		public unsafe int getValuta(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getValuta");  // AI_Lieferant.cs:620 CS1501
		public unsafe double getTrans_Kost(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getTrans_Kost");  // AI_Lieferant.cs:624 CS1501
		public unsafe double getZoll(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getZoll");  // AI_Lieferant.cs:628 CS1501
		public unsafe char getORDRSP_Preis(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getORDRSP_Preis");  // AI_Lieferant.cs:632 CS1501
		public unsafe char getORDRSP_Rabatt(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getORDRSP_Rabatt");  // AI_Lieferant.cs:636 CS1501
		public unsafe char getEck_Preis(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getEck_Preis");  // AI_Lieferant.cs:640 CS1501
		public unsafe char getEck_Typ(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getEck_Typ");  // AI_Lieferant.cs:644 CS1501
		public unsafe bool getWEContainerErzeugen(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getWEContainerErzeugen");  // AI_Lieferant.cs:648 CS1501
		public unsafe bool getAufbestErzeugen(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getAufbestErzeugen");  // AI_Lieferant.cs:652 CS1501
		public unsafe string getEDI_EMail(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getEDI_EMail");  // AI_Lieferant.cs:656 CS1501
		public unsafe string getZTR_ILN(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getZTR_ILN");  // AI_Lieferant.cs:660 CS1501
		public unsafe bool getNoSelect(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getNoSelect");  // AI_Lieferant.cs:664 CS1501
		public unsafe bool getEtiDruck(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getEtiDruck");  // AI_Lieferant.cs:668 CS1501
		public unsafe string getFTP_Name(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getFTP_Name");  // AI_Lieferant.cs:672 CS1501
		public unsafe string getFTP_Passwort(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getFTP_Passwort");  // AI_Lieferant.cs:676 CS1501
		public unsafe string getFTP_URL(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getFTP_URL");  // AI_Lieferant.cs:680 CS1501
		public unsafe string getFTP_ZielOrdner(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getFTP_ZielOrdner");  // AI_Lieferant.cs:684 CS1501
		public unsafe string getFTP_QuellOrdner(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getFTP_QuellOrdner");  // AI_Lieferant.cs:688 CS1501
		public unsafe bool getSlsRptKeinVKist(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getSlsRptKeinVKist");  // AI_Lieferant.cs:692 CS1501
		public unsafe string getFTP_Fingerprint(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getFTP_Fingerprint");  // AI_Lieferant.cs:696 CS1501
		public unsafe bool getFTP_Passiv(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getFTP_Passiv");  // AI_Lieferant.cs:700 CS1501
		public unsafe int getFTP_Port(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getFTP_Port");  // AI_Lieferant.cs:704 CS1501
		public unsafe int getFTP_Mode(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getFTP_Mode");  // AI_Lieferant.cs:708 CS1501
		public unsafe string getSFTP_PrivateKeyPath(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getSFTP_PrivateKeyPath");  // AI_Lieferant.cs:712 CS1501
		public unsafe string getFTP_LokalerZielOrdner(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getFTP_LokalerZielOrdner");  // AI_Lieferant.cs:716 CS1501
		public unsafe string getFTP_LokalerQuellOrdner(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getFTP_LokalerQuellOrdner");  // AI_Lieferant.cs:720 CS1501
		public unsafe string getSPoCCArtikelEingabe(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getSPoCCArtikelEingabe");  // AI_Lieferant.cs:724 CS1501
		public unsafe int getLiefertEDIPreisgueltigkeiten(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getLiefertEDIPreisgueltigkeiten");  // AI_Lieferant.cs:728 CS1501
		public unsafe bool getIst_WortmannWSTN(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getIst_WortmannWSTN");  // AI_Lieferant.cs:807 CS1501
		public unsafe bool getLiefertSPoCCLagerMengen(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getLiefertSPoCCLagerMengen");  // AI_Lieferant.cs:811 CS1501
		public unsafe string getPSV_Name(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getPSV_Name");  // AI_Lieferant.cs:815 CS1501
		public unsafe string getPSV_Land(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getPSV_Land");  // AI_Lieferant.cs:819 CS1501
		public unsafe string getPSV_Plz(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getPSV_Plz");  // AI_Lieferant.cs:823 CS1501
		public unsafe string getPSV_Ort(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getPSV_Ort");  // AI_Lieferant.cs:827 CS1501
		public unsafe string getPSV_Strasse(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getPSV_Strasse");  // AI_Lieferant.cs:831 CS1501
		public unsafe string getPSV_EMail(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getPSV_EMail");  // AI_Lieferant.cs:835 CS1501
		public unsafe string getPSV_AbwHersteMail(bool bRefresh) => throw new NotImplementedException("AI_Lieferant.getPSV_AbwHersteMail");  // AI_Lieferant.cs:839 CS1501
		public unsafe bool setORDRSP_Rabatt(char cOrderRabatt, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setORDRSP_Rabatt");  // AI_Lieferant.cs:850 CS1501
		public unsafe bool setORDRSP_Preis(char cOrderPreis, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setORDRSP_Preis");  // AI_Lieferant.cs:857 CS1501
		public unsafe bool setEck_Preis(char cEck_Preis, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setEck_Preis");  // AI_Lieferant.cs:861 CS1501
		public unsafe bool setEck_Typ(char cEck_Typ, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setEck_Typ");  // AI_Lieferant.cs:865 CS1501
		public unsafe bool setWEContainerErzeugen(bool bWEContainer, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setWEContainerErzeugen");  // AI_Lieferant.cs:869 CS1501
		public unsafe bool setAufbestErzeugen(bool bAufbest, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setAufbestErzeugen");  // AI_Lieferant.cs:873 CS1501
		public unsafe bool setECC_LiefID(string strECC_LiefID, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setECC_LiefID");  // AI_Lieferant.cs:877 CS1501
		public unsafe bool setEDI_EMail(string strEMail, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setEDI_EMail");  // AI_Lieferant.cs:881 CS1501
		public unsafe bool setZTR_ILN(string strILN, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setZTR_ILN");  // AI_Lieferant.cs:885 CS1501
		public unsafe bool setNoSelect(bool bNoSelect, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setNoSelect");  // AI_Lieferant.cs:889 CS1501
		public unsafe bool setILN(string strILN, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setILN");  // AI_Lieferant.cs:893 CS1501
		public unsafe bool setEtiDruck(bool bEtiDruck, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setEtiDruck");  // AI_Lieferant.cs:897 CS1501
		public unsafe bool setFTP_Name(string strFTP_Name, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setFTP_Name");  // AI_Lieferant.cs:901 CS1501
		public unsafe bool setFTP_Passwort(string strFTP_Passwort, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setFTP_Passwort");  // AI_Lieferant.cs:905 CS1501
		public unsafe bool setFTP_URL(string strFTP_URL, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setFTP_URL");  // AI_Lieferant.cs:909 CS1501
		public unsafe bool setFTP_ZielOrdner(string strFTP_ZielOrdner, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setFTP_ZielOrdner");  // AI_Lieferant.cs:913 CS1501
		public unsafe bool setFTP_QuellOrdner(string strFTP_QuellOrdner, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setFTP_QuellOrdner");  // AI_Lieferant.cs:917 CS1501
		public unsafe bool setFTP_Fingerprint(string strFTP_Fingerprint, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setFTP_Fingerprint");  // AI_Lieferant.cs:921 CS1501
		public unsafe bool setSFTP_PrivateKeyPath(string strSFTPPrivateKeyPath, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setSFTP_PrivateKeyPath");  // AI_Lieferant.cs:925 CS1501
		public unsafe bool setSlsRptKeinVKist(bool bKeinVKist, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setSlsRptKeinVKist");  // AI_Lieferant.cs:929 CS1501
		public unsafe bool setFTP_Passiv(bool bFTPPassiv, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setFTP_Passiv");  // AI_Lieferant.cs:933 CS1501
		public unsafe bool setFTP_Mode(int lFTPMode, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setFTP_Mode");  // AI_Lieferant.cs:937 CS1501
		public unsafe bool setFTP_Port(int lFTPPort, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setFTP_Port");  // AI_Lieferant.cs:941 CS1501
		public unsafe bool setFTP_LokalerZielOrdner(string strFTP_LokalerZielOrdner, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setFTP_LokalerZielOrdner");  // AI_Lieferant.cs:945 CS1501
		public unsafe bool setFTP_LokalerQuellOrdner(string strFTP_LokalerQuellOrdner, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setFTP_LokalerQuellOrdner");  // AI_Lieferant.cs:949 CS1501
		public unsafe bool setSPoCCArtikelEingabe(string strSPoCCArtEing, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setSPoCCArtikelEingabe");  // AI_Lieferant.cs:953 CS1501
		public unsafe bool setLiefertEDIPreisgueltigkeiten(int iLiefertEDIPreisgueltigkeiten, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setLiefertEDIPreisgueltigkeiten");  // AI_Lieferant.cs:957 CS1501
		public unsafe bool setIst_WortmannWSTN(bool bIst_WortmannWSTN, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setIst_WortmannWSTN");  // AI_Lieferant.cs:961 CS1501
		public unsafe bool setLiefertSPoCCLagerMengen(bool bLiefertSPoCCLagerMengen, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setLiefertSPoCCLagerMengen");  // AI_Lieferant.cs:965 CS1501
		public unsafe bool setPSV_Name(string strPSV_Name, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setPSV_Name");  // AI_Lieferant.cs:969 CS1501
		public unsafe bool setPSV_Land(string strPSV_Land, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setPSV_Land");  // AI_Lieferant.cs:973 CS1501
		public unsafe bool setPSV_Plz(string strPSV_Plz, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setPSV_Plz");  // AI_Lieferant.cs:977 CS1501
		public unsafe bool setPSV_Ort(string strPSV_Ort, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setPSV_Ort");  // AI_Lieferant.cs:981 CS1501
		public unsafe bool setPSV_Strasse(string strPSV_Strasse, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setPSV_Strasse");  // AI_Lieferant.cs:985 CS1501
		public unsafe bool setPSV_EMail(string strPSV_EMail, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setPSV_EMail");  // AI_Lieferant.cs:989 CS1501
		public unsafe bool setPSV_AbwHersteMail(string strPSV_AbwHersteMail, bool bWrite) => throw new NotImplementedException("AI_Lieferant.setPSV_AbwHersteMail");  // AI_Lieferant.cs:993 CS1501
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe bool loadWithILN(string strGLNNeu, bool bRefresh) => throw new NotImplementedException("AI_Lieferant.loadWithILN");  // AI_dorraTorExport.8.cs:2469 CS1061
		public AI_Lieferant(string strMandant, string strLiefNr) => throw new NotImplementedException("AI_Lieferant.AI_Lieferant(string, string)");
	}
}
