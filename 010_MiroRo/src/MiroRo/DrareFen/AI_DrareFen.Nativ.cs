using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.DrareFen
{
	partial class AI_DrareFen
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pDrareFen);
		public unsafe AI_DrareFen()
		{
			this.m_pDrareFen = Nativ.Zeiger<CAI_DrareFen>(new DBSatz("ishop"));
		}
		public unsafe void jyv()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pDrareFen);
			this.m_pDrareFen = null;
		}
		public unsafe static MiroRo.DrareFen.AI_DrareFen[] getObjList(MiroRo.DrareFen.AI_DrareFen.SortModus sort_nr, bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getObjList");  // AI_DrareFen.cs:87 CS1501
		public unsafe string getName1(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getName1");  // AI_DrareFen.cs:130 CS1501
		public unsafe string getKurztext(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getKurztext");  // AI_DrareFen.cs:142 CS1501
		public unsafe string getFromEMail(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getFromEMail");  // AI_DrareFen.cs:148 CS1501
		public unsafe string getBCCEMail(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getBCCEMail");  // AI_DrareFen.cs:154 CS1501
		public unsafe string getMailServer(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getMailServer");  // AI_DrareFen.cs:160 CS1501
		public unsafe string getMailUser(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getMailUser");  // AI_DrareFen.cs:166 CS1501
		public unsafe string getMailPW(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getMailPW");  // AI_DrareFen.cs:172 CS1501
		public unsafe int getMailPort(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getMailPort");  // AI_DrareFen.cs:178 CS1501
		public unsafe bool getMailSSL(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getMailSSL");  // AI_DrareFen.cs:189 CS1501
		public unsafe string getFiliale(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getFiliale");  // AI_DrareFen.cs:195 CS1501
		public unsafe string getLagerFil(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getLagerFil");  // AI_DrareFen.cs:201 CS1501
		public unsafe string getRetourFil(string strFirma, bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getRetourFil");  // AI_DrareFen.cs:211 CS1501
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe string getRetourFil(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getRetourFil");  // AI_DrareFen.cs:217 CS1503
		public unsafe int getVS_StatExp(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVS_StatExp");  // AI_DrareFen.cs:223 CS1501
		public unsafe int getVS_StatPDF(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVS_StatPDF");  // AI_DrareFen.cs:235 CS1501
		public unsafe int getVS_StatTotal(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVS_StatTotal");  // AI_DrareFen.cs:243 CS1501
		public unsafe bool getVSStatPsiv(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatPsiv");  // AI_DrareFen.cs:250 CS1501
		public unsafe string getVSStatDVZ(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatDVZ");  // AI_DrareFen.cs:256 CS1501
		public unsafe string getVSStatFTP(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatFTP");  // AI_DrareFen.cs:262 CS1501
		public unsafe int getVSStatPort(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatPort");  // AI_DrareFen.cs:268 CS1501
		public unsafe string getVSStatRDVZ(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatRDVZ");  // AI_DrareFen.cs:274 CS1501
		public unsafe string getVSStatPDF(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatPDF");  // AI_DrareFen.cs:280 CS1501
		public unsafe string getVSStatUser(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatUser");  // AI_DrareFen.cs:286 CS1501
		public unsafe string getVSStatPwd(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatPwd");  // AI_DrareFen.cs:292 CS1501
		public unsafe string getVSStatTrigger(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatTrigger");  // AI_DrareFen.cs:298 CS1501
		public unsafe int getVSStatSecure(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatSecure");  // AI_DrareFen.cs:304 CS1501
		public unsafe string getVSStatFingerprint(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatFingerprint");  // AI_DrareFen.cs:310 CS1501
		public unsafe bool getVSRechYes(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSRechYes");  // AI_DrareFen.cs:317 CS1501
		public unsafe int getVSRechCpy(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSRechCpy");  // AI_DrareFen.cs:323 CS1501
		public unsafe int getVSRckCpy(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSRckCpy");  // AI_DrareFen.cs:329 CS1501
		public unsafe string getVSRechnung(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSRechnung");  // AI_DrareFen.cs:335 CS1501
		public unsafe string getVSRech2(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSRech2");  // AI_DrareFen.cs:341 CS1501
		public unsafe string getVSLiefSch(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSLiefSch");  // AI_DrareFen.cs:347 CS1501
		public unsafe bool getVSPDFRech(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSPDFRech");  // AI_DrareFen.cs:354 CS1501
		public unsafe int getVSLaufZettel(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSLaufZettel");  // AI_DrareFen.cs:360 CS1501
		public unsafe int getVSZahlZiel(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSZahlZiel");  // AI_DrareFen.cs:366 CS1501
		public unsafe bool getVSImpOhneZuordnung(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpOhneZuordnung");  // AI_DrareFen.cs:373 CS1501
		public unsafe int getVSImpArt(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpArt");  // AI_DrareFen.cs:379 CS1501
		public unsafe bool getVSImpMitFil(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpMitFil");  // AI_DrareFen.cs:386 CS1501
		public unsafe int getVSImpErzeugRech(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpErzeugRech");  // AI_DrareFen.cs:392 CS1501
		public unsafe bool getVSImpErzeugRechNurBezahlt(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpErzeugRechNurBezahlt");  // AI_DrareFen.cs:399 CS1501
		public unsafe bool getVSImpErzeugRechNurLager(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpErzeugRechNurLager");  // AI_DrareFen.cs:406 CS1501
		public unsafe bool getVSImpErzeugRechDezentral(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpErzeugRechDezentral");  // AI_DrareFen.cs:413 CS1501
		public unsafe bool getVSImpErzeugRechAdrCheck(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpErzeugRechAdrCheck");  // AI_DrareFen.cs:420 CS1501
		public unsafe bool getVSImpDruckRech(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpDruckRech");  // AI_DrareFen.cs:427 CS1501
		public unsafe bool getVSImpDruckLaufz(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpDruckLaufz");  // AI_DrareFen.cs:434 CS1501
		public unsafe string getVSPlattform(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSPlattform");  // AI_DrareFen.cs:440 CS1501
		public unsafe bool getVSNoImpRet(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSNoImpRet");  // AI_DrareFen.cs:447 CS1501
		public unsafe bool getVSNoDZV(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSNoDZV");  // AI_DrareFen.cs:454 CS1501
		public unsafe string getVSDTVKst(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSDTVKst");  // AI_DrareFen.cs:460 CS1501
		public unsafe string getVSDTVKto(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSDTVKto");  // AI_DrareFen.cs:466 CS1501
		public unsafe bool getSchuheDE(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getSchuheDE");  // AI_DrareFen.cs:473 CS1501
		public unsafe string getOR_Firma(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getOR_Firma");  // AI_DrareFen.cs:479 CS1501
		public unsafe bool getDorraTor(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getDorraTor");  // AI_DrareFen.cs:486 CS1501
		public unsafe bool getMaster24(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getMaster24");  // AI_DrareFen.cs:493 CS1501
		public unsafe string getTradeXId(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getTradeXId");  // AI_DrareFen.cs:499 CS1501
		public unsafe string getTXImpDVZ(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getTXImpDVZ");  // AI_DrareFen.cs:505 CS1501
		public unsafe MiroRo.DrareFen.AI_DrareFen.TypFremdPapiere getVSTypFremdPapiere(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSTypFremdPapiere");  // AI_DrareFen.cs:515 CS1501
		public unsafe bool setLagerFil(string strFil, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setLagerFil");  // AI_DrareFen.cs:522 CS1501
		public unsafe bool setRetourFil(string strFil, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setRetourFil");  // AI_DrareFen.cs:529 CS1501
		public unsafe bool setFromEMail(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setFromEMail");  // AI_DrareFen.cs:536 CS1501
		public unsafe bool setBCCEMail(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setBCCEMail");  // AI_DrareFen.cs:543 CS1501
		public unsafe bool setMailServer(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setMailServer");  // AI_DrareFen.cs:550 CS1501
		public unsafe bool setMailUser(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setMailUser");  // AI_DrareFen.cs:557 CS1501
		public unsafe bool setMailPW(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setMailPW");  // AI_DrareFen.cs:564 CS1501
		public unsafe bool setMailPort(int iPort, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setMailPort");  // AI_DrareFen.cs:571 CS1501
		public unsafe bool setMailSSL(bool bSSL, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setMailSSL");  // AI_DrareFen.cs:578 CS1501
		public unsafe bool setVS_StatExp(int iVS_StatExp, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVS_StatExp");  // AI_DrareFen.cs:585 CS1501
		public unsafe bool setVS_StatPDF(bool bVS_StatPDF, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVS_StatPDF");  // AI_DrareFen.cs:592 CS1501
		public unsafe bool setVS_StatTotal(bool bVS_StatTotal, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVS_StatTotal");  // AI_DrareFen.cs:599 CS1501
		public unsafe bool setVSStatPsiv(bool bVSStatPsiv, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatPsiv");  // AI_DrareFen.cs:606 CS1501
		public unsafe bool setVSStatDVZ(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatDVZ");  // AI_DrareFen.cs:613 CS1501
		public unsafe bool setVSStatFTP(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatFTP");  // AI_DrareFen.cs:620 CS1501
		public unsafe bool setVSStatPort(int iVSStat, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatPort");  // AI_DrareFen.cs:627 CS1501
		public unsafe bool setVSStatRDVZ(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatRDVZ");  // AI_DrareFen.cs:634 CS1501
		public unsafe bool setVSStatPDF(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatPDF");  // AI_DrareFen.cs:641 CS1501
		public unsafe bool setVSStatUser(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatUser");  // AI_DrareFen.cs:648 CS1501
		public unsafe bool setVSStatPwd(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatPwd");  // AI_DrareFen.cs:655 CS1501
		public unsafe bool setVSStatTrigger(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatTrigger");  // AI_DrareFen.cs:662 CS1501
		public unsafe bool setVSStatSecure(int iVSStat, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatSecure");  // AI_DrareFen.cs:669 CS1501
		public unsafe bool setVSStatFingerprint(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatFingerprint");  // AI_DrareFen.cs:676 CS1501
		public unsafe bool setVSRechYes(bool bDefaultUeberschreiben, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSRechYes");  // AI_DrareFen.cs:683 CS1501
		public unsafe bool setVSRechnung(string str, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSRechnung");  // AI_DrareFen.cs:690 CS1501
		public unsafe bool setVSRech2(string str, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSRech2");  // AI_DrareFen.cs:697 CS1501
		public unsafe bool setVSLiefSch(string str, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSLiefSch");  // AI_DrareFen.cs:704 CS1501
		public unsafe bool setVSRechCpy(int iAnz, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSRechCpy");  // AI_DrareFen.cs:711 CS1501
		public unsafe bool setVSRckCpy(int iAnz, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSRckCpy");  // AI_DrareFen.cs:718 CS1501
		public unsafe bool setVSPDFRech(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSPDFRech");  // AI_DrareFen.cs:725 CS1501
		public unsafe bool setVSLaufZettel(int iModus, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSLaufZettel");  // AI_DrareFen.cs:732 CS1501
		public unsafe bool setVSZahlZiel(int iAnzTage, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSZahlZiel");  // AI_DrareFen.cs:739 CS1501
		public unsafe bool setVSImpOhneZuordnung(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpOhneZuordnung");  // AI_DrareFen.cs:746 CS1501
		public unsafe bool setVSImpArt(int iModus, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpArt");  // AI_DrareFen.cs:753 CS1501
		public unsafe bool setVSImpMitFil(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpMitFil");  // AI_DrareFen.cs:760 CS1501
		public unsafe bool setVSErzeugRech(int iModus, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSErzeugRech");  // AI_DrareFen.cs:767 CS1501
		public unsafe bool setVSImpErzeugRechNurBezahlt(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpErzeugRechNurBezahlt");  // AI_DrareFen.cs:774 CS1501
		public unsafe bool setVSImpErzeugRechNurLager(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpErzeugRechNurLager");  // AI_DrareFen.cs:781 CS1501
		public unsafe bool setVSImpErzeugRechDezentral(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpErzeugRechDezentral");  // AI_DrareFen.cs:788 CS1501
		public unsafe bool setVSImpErzeugRechAdrCheck(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpErzeugRechAdrCheck");  // AI_DrareFen.cs:795 CS1501
		public unsafe bool setVSImpDruckRech(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpDruckRech");  // AI_DrareFen.cs:802 CS1501
		public unsafe bool setVSImpDruckLaufz(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpDruckLaufz");  // AI_DrareFen.cs:809 CS1501
		public unsafe bool setVSPlattform(string strPltFrm, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSPlattform");  // AI_DrareFen.cs:816 CS1501
		public unsafe bool setVSNoImpRet(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSNoImpRet");  // AI_DrareFen.cs:823 CS1501
		public unsafe bool setVSNoDZV(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSNoDZV");  // AI_DrareFen.cs:830 CS1501
		public unsafe bool setSchuheDE(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setSchuheDE");  // AI_DrareFen.cs:837 CS1501
		public unsafe bool setTXImpDVZ(string str, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setTXImpDVZ");  // AI_DrareFen.cs:844 CS1501
		public unsafe bool setVSTypFremdPapiere(MiroRo.DrareFen.AI_DrareFen.TypFremdPapiere fp, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSTypFremdPapiere");  // AI_DrareFen.cs:851 CS1501
		public unsafe static int VSIMPART_ESPRIT => throw new NotImplementedException("AI_DrareFen.VSIMPART_ESPRIT");
		public unsafe static int VSIMPART_MOD => throw new NotImplementedException("AI_DrareFen.VSIMPART_MOD");
		public unsafe static int VSIMPART_KUNDE => throw new NotImplementedException("AI_DrareFen.VSIMPART_KUNDE");
		public unsafe int getShopNr(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getShopNr");
		public unsafe AI_DrareFen(int lNo)
		{
			this.m_pDrareFen = Module1.imx(Module1.ISShopsColl(), lNo, false);
			this.m_bPtrToDelete = false;
		}
		public unsafe static void setVSLastRNr(string str0, string strRechNr) => throw new NotImplementedException("AI_DrareFen.setVSLastRNr");  // AI_VersandBestellungCS.8.cs:176 CS0117
		public unsafe string getName2(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getName2");
	}
}
