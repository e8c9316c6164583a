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
		/// <summary>
		/// The shops of the shop table ISHOP, by shop number (sort_nr) or in table order; the display
		/// order (sort_anzeige) has no field the code shows.
		/// </summary>
		public unsafe static MiroRo.DrareFen.AI_DrareFen[] getObjList(MiroRo.DrareFen.AI_DrareFen.SortModus modus, bool bRefresh)
		{
			if (modus == SortModus.sort_anzeige)
				throw new NotImplementedException("AI_DrareFen.getObjList(sort_anzeige)");
			List<DBSatz> l = new List<DBSatz>(Module1.Liste(Module1.ISShopsColl(), bRefresh));
			if (modus == SortModus.sort_nr)
				l.Sort((x, y) => DBSatz.VergleicheNr(x, y, "ishopnr"));
			MiroRo.DrareFen.AI_DrareFen[] a = new MiroRo.DrareFen.AI_DrareFen[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.DrareFen.AI_DrareFen(Nativ.Zeiger<CAI_DrareFen>(l[i]));
			return a;
		}
		public unsafe string getName1(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getName1");
		public unsafe string getKurztext(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getKurztext");
		public unsafe string getFromEMail(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getFromEMail");
		public unsafe string getBCCEMail(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getBCCEMail");
		public unsafe string getMailServer(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getMailServer");
		public unsafe string getMailUser(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getMailUser");
		public unsafe string getMailPW(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getMailPW");
		public unsafe int getMailPort(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getMailPort");
		public unsafe bool getMailSSL(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getMailSSL");
		public unsafe string getFiliale(bool bRefresh) => Satz.GetTrim("FILIALE", bRefresh);
		public unsafe string getLagerFil(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getLagerFil");
		public unsafe string getRetourFil(string strFirma, bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getRetourFil");
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe string getRetourFil(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getRetourFil");
		public unsafe int getVS_StatExp(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVS_StatExp");
		public unsafe int getVS_StatPDF(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVS_StatPDF");
		public unsafe int getVS_StatTotal(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVS_StatTotal");
		public unsafe bool getVSStatPsiv(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatPsiv");
		public unsafe string getVSStatDVZ(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatDVZ");
		public unsafe string getVSStatFTP(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatFTP");
		public unsafe int getVSStatPort(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatPort");
		public unsafe string getVSStatRDVZ(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatRDVZ");
		public unsafe string getVSStatPDF(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatPDF");
		public unsafe string getVSStatUser(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatUser");
		public unsafe string getVSStatPwd(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatPwd");
		public unsafe string getVSStatTrigger(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatTrigger");
		public unsafe int getVSStatSecure(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatSecure");
		public unsafe string getVSStatFingerprint(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSStatFingerprint");
		public unsafe bool getVSRechYes(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSRechYes");
		public unsafe int getVSRechCpy(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSRechCpy");
		public unsafe int getVSRckCpy(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSRckCpy");
		public unsafe string getVSRechnung(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSRechnung");
		public unsafe string getVSRech2(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSRech2");
		public unsafe string getVSLiefSch(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSLiefSch");
		public unsafe bool getVSPDFRech(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSPDFRech");
		public unsafe int getVSLaufZettel(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSLaufZettel");
		public unsafe int getVSZahlZiel(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSZahlZiel");
		public unsafe bool getVSImpOhneZuordnung(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpOhneZuordnung");
		public unsafe int getVSImpArt(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpArt");
		public unsafe bool getVSImpMitFil(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpMitFil");
		public unsafe int getVSImpErzeugRech(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpErzeugRech");
		public unsafe bool getVSImpErzeugRechNurBezahlt(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpErzeugRechNurBezahlt");
		public unsafe bool getVSImpErzeugRechNurLager(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpErzeugRechNurLager");
		public unsafe bool getVSImpErzeugRechDezentral(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpErzeugRechDezentral");
		public unsafe bool getVSImpErzeugRechAdrCheck(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpErzeugRechAdrCheck");
		public unsafe bool getVSImpDruckRech(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpDruckRech");
		public unsafe bool getVSImpDruckLaufz(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSImpDruckLaufz");
		public unsafe string getVSPlattform(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSPlattform");
		public unsafe bool getVSNoImpRet(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSNoImpRet");
		public unsafe bool getVSNoDZV(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSNoDZV");
		public unsafe string getVSDTVKst(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSDTVKst");
		public unsafe string getVSDTVKto(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSDTVKto");
		public unsafe bool getSchuheDE(bool bRefresh) => Satz.GetBool("SCHUHEDE", bRefresh);
		public unsafe string getOR_Firma(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getOR_Firma");
		public unsafe bool getDorraTor(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getDorraTor");
		public unsafe bool getMaster24(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getMaster24");
		public unsafe string getTradeXId(bool bRefresh) => Satz.GetTrim("TRADEXID", bRefresh);
		public unsafe string getTXImpDVZ(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getTXImpDVZ");
		public unsafe MiroRo.DrareFen.AI_DrareFen.TypFremdPapiere getVSTypFremdPapiere(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getVSTypFremdPapiere");
		public unsafe bool setLagerFil(string strFil, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setLagerFil");
		public unsafe bool setRetourFil(string strFil, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setRetourFil");
		public unsafe bool setFromEMail(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setFromEMail");
		public unsafe bool setBCCEMail(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setBCCEMail");
		public unsafe bool setMailServer(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setMailServer");
		public unsafe bool setMailUser(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setMailUser");
		public unsafe bool setMailPW(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setMailPW");
		public unsafe bool setMailPort(int iPort, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setMailPort");
		public unsafe bool setMailSSL(bool bSSL, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setMailSSL");
		public unsafe bool setVS_StatExp(int iVS_StatExp, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVS_StatExp");
		public unsafe bool setVS_StatPDF(bool bVS_StatPDF, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVS_StatPDF");
		public unsafe bool setVS_StatTotal(bool bVS_StatTotal, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVS_StatTotal");
		public unsafe bool setVSStatPsiv(bool bVSStatPsiv, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatPsiv");
		public unsafe bool setVSStatDVZ(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatDVZ");
		public unsafe bool setVSStatFTP(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatFTP");
		public unsafe bool setVSStatPort(int iVSStat, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatPort");
		public unsafe bool setVSStatRDVZ(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatRDVZ");
		public unsafe bool setVSStatPDF(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatPDF");
		public unsafe bool setVSStatUser(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatUser");
		public unsafe bool setVSStatPwd(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatPwd");
		public unsafe bool setVSStatTrigger(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatTrigger");
		public unsafe bool setVSStatSecure(int iVSStat, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatSecure");
		public unsafe bool setVSStatFingerprint(string strText, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSStatFingerprint");
		public unsafe bool setVSRechYes(bool bDefaultUeberschreiben, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSRechYes");
		public unsafe bool setVSRechnung(string str, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSRechnung");
		public unsafe bool setVSRech2(string str, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSRech2");
		public unsafe bool setVSLiefSch(string str, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSLiefSch");
		public unsafe bool setVSRechCpy(int iAnz, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSRechCpy");
		public unsafe bool setVSRckCpy(int iAnz, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSRckCpy");
		public unsafe bool setVSPDFRech(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSPDFRech");
		public unsafe bool setVSLaufZettel(int iModus, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSLaufZettel");
		public unsafe bool setVSZahlZiel(int iAnzTage, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSZahlZiel");
		public unsafe bool setVSImpOhneZuordnung(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpOhneZuordnung");
		public unsafe bool setVSImpArt(int iModus, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpArt");
		public unsafe bool setVSImpMitFil(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpMitFil");
		public unsafe bool setVSErzeugRech(int iModus, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSErzeugRech");
		public unsafe bool setVSImpErzeugRechNurBezahlt(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpErzeugRechNurBezahlt");
		public unsafe bool setVSImpErzeugRechNurLager(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpErzeugRechNurLager");
		public unsafe bool setVSImpErzeugRechDezentral(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpErzeugRechDezentral");
		public unsafe bool setVSImpErzeugRechAdrCheck(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpErzeugRechAdrCheck");
		public unsafe bool setVSImpDruckRech(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpDruckRech");
		public unsafe bool setVSImpDruckLaufz(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSImpDruckLaufz");
		public unsafe bool setVSPlattform(string strPltFrm, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSPlattform");
		public unsafe bool setVSNoImpRet(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSNoImpRet");
		public unsafe bool setVSNoDZV(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSNoDZV");
		public unsafe bool setSchuheDE(bool bWert, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setSchuheDE");
		public unsafe bool setTXImpDVZ(string str, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setTXImpDVZ");
		public unsafe bool setVSTypFremdPapiere(MiroRo.DrareFen.AI_DrareFen.TypFremdPapiere fp, bool bWrite) => throw new NotImplementedException("AI_DrareFen.setVSTypFremdPapiere");
		public unsafe static int VSIMPART_ESPRIT => throw new NotImplementedException("AI_DrareFen.VSIMPART_ESPRIT");
		public unsafe static int VSIMPART_MOD => throw new NotImplementedException("AI_DrareFen.VSIMPART_MOD");
		public unsafe static int VSIMPART_KUNDE => throw new NotImplementedException("AI_DrareFen.VSIMPART_KUNDE");
		public unsafe int getShopNr(bool bRefresh) => Satz.GetInt("ISHOPNR", bRefresh);
		public unsafe AI_DrareFen(int lNo)
		{
			this.m_pDrareFen = Module1.imx(Module1.ISShopsColl(), lNo, false);
			this.m_bPtrToDelete = false;
		}
		public unsafe static void setVSLastRNr(string str0, string strRechNr) => throw new NotImplementedException("AI_DrareFen.setVSLastRNr");
		public unsafe string getName2(bool bRefresh) => throw new NotImplementedException("AI_DrareFen.getName2");
	}
}
