/*
 * Wraps one record of the shop table ISHOP behind the native pointer m_pDrareFen and exposes its
 * columns as get/set pairs. Each getter reads a column by name through Satz, and each setter hands
 * the value to DBSatz.Set, with bWrite passed along. Objects come from getObjList, which wraps the
 * records of the shop collection, from the shop-number constructor, which borrows a pointer from
 * that collection, or from the parameterless constructor with a new ISHOP record. jyv releases the
 * pointer and frees it only when m_bPtrToDelete is set. The accessors need a pointer that yields a
 * record, which istGueltig checks.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.DrareFen
{
	partial class AI_DrareFen
	{
		/// <summary>
		/// The record is looked up through the pointer on each access rather than kept in a field,
		/// so every getter and setter works on whatever record m_pDrareFen names at that moment.
		/// </summary>
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pDrareFen);
		public unsafe AI_DrareFen()
		{
			// Starts from a new ISHOP record instead of one taken from the shop collection, so
			// this object does not share its record with the objects getObjList builds.
			this.m_pDrareFen = Nativ.Zeiger<CAI_DrareFen>(new DBSatz("ishop"));
		}
		public unsafe void jyv()
		{
			// Frees the native object only when this instance owns it. Pointers borrowed from the
			// shop collection, which the shop-number constructor marks with m_bPtrToDelete false,
			// are only dropped, so the shared record stays usable. The pointer is nulled either
			// way.
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pDrareFen);
			this.m_pDrareFen = null;
		}
		/// <summary>
		/// The shops of the shop table ISHOP, by shop number (sort_nr), display position (sort_anzeige,
		/// ANZ_POS as in the branch table) or in table order.
		/// </summary>
		public unsafe static MiroRo.DrareFen.AI_DrareFen[] getObjList(MiroRo.DrareFen.AI_DrareFen.SortModus modus, bool bRefresh)
		{
			// Copies the shop collection into a list of its own, so the sorts below reorder only
			// this list and not the shared collection; bRefresh is handed to Module1.Liste.
			List<DBSatz> l = new List<DBSatz>(Module1.Liste(Module1.ISShopsColl(), bRefresh));
			// Both sorts compare a numeric column through DBSatz.VergleicheNr, and any other mode
			// keeps the collection's order. List.Sort is not stable, so shops with equal numbers
			// may come out in either order.
			if (modus == SortModus.sort_nr)
				l.Sort((x, y) => DBSatz.VergleicheNr(x, y, "ishopnr"));
			else if (modus == SortModus.sort_anzeige)
				l.Sort((x, y) => DBSatz.VergleicheNr(x, y, "anz_pos"));
			// The array has the length and order of the sorted list, and each element wraps its
			// record through a pointer made by Nativ.Zeiger.
			MiroRo.DrareFen.AI_DrareFen[] a = new MiroRo.DrareFen.AI_DrareFen[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.DrareFen.AI_DrareFen(Nativ.Zeiger<CAI_DrareFen>(l[i]));
			return a;
		}
		/// <summary>
		/// Text columns are read with GetTrim, so surrounding blanks never reach the caller;
		/// bRefresh is passed to the record on every call.
		/// </summary>
		public unsafe string getName1(bool bRefresh) => Satz.GetTrim("NAME1", bRefresh);
		public unsafe string getKurztext(bool bRefresh) => Satz.GetTrim("KURZ", bRefresh);
		public unsafe string getFromEMail(bool bRefresh) => Satz.GetTrim("FROMEMAIL", bRefresh);
		public unsafe string getBCCEMail(bool bRefresh) => Satz.GetTrim("BCCEMAIL", bRefresh);
		public unsafe string getMailServer(bool bRefresh) => Satz.GetTrim("MAILSERVER", bRefresh);
		public unsafe string getMailUser(bool bRefresh) => Satz.GetTrim("MAILUSER", bRefresh);
		public unsafe string getMailPW(bool bRefresh) => Satz.GetTrim("MAILPW", bRefresh);
		public unsafe int getMailPort(bool bRefresh) => Satz.GetInt("MAILPORT", bRefresh);
		public unsafe bool getMailSSL(bool bRefresh) => Satz.GetBool("MAILSSL", bRefresh);
		public unsafe string getFiliale(bool bRefresh) => Satz.GetTrim("FILIALE", bRefresh);
		public unsafe string getLagerFil(bool bRefresh) => Satz.GetTrim("LAGERFIL", bRefresh);
		/// <summary>
		/// The shop's return branch for a company: the branch VS_F2S assigns to this shop and
		/// company, else the shop's own return branch.
		/// </summary>
		public unsafe string getRetourFil(string strFirma, bool bRefresh)
		{
			// A null, empty or blank company skips the lookup and falls through to the shop's own
			// return branch.
			if (strFirma != null && strFirma.Trim().Length > 0)
			{
				// The shop number is the only value here read with bRefresh; the VS_F2S records
				// are read without refresh.
				int iShop = getShopNr(bRefresh);
				// Matches the shop number as an integer and the company through DBSatz.GleicheNr,
				// and takes the record DBSatz.Finde returns for them, or null.
				DBSatz f2s = DBSatz.Finde("VS_F2S", s => s.GetInt("ISHOPNR", false) == iShop && DBSatz.GleicheNr(s.GetTrim("FIRMA", false), strFirma));
				// A mapping whose FILIALE is empty counts as no mapping. For example, for shop 7
				// and company "2", a VS_F2S row 7 / "2" / "15" gives "15"; with FILIALE blank, the
				// shop's RETOURFIL is returned.
				if (f2s != null && f2s.GetTrim("FILIALE", false).Length > 0)
					return f2s.GetTrim("FILIALE", false);
			}
			return getRetourFil(bRefresh);
		}
		/// <summary>
		/// Tests both that the pointer yields a record and that the record reports itself valid.
		/// The accessors do no such test, so callers check this first.
		/// </summary>
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe string getRetourFil(bool bRefresh) => Satz.GetTrim("RETOURFIL", bRefresh);
		/// <summary>
		/// VS_STATEXP, VS_STATPDF and VS_STATTOT are read as integers. The setters for the latter
		/// two take a bool and store it as 1 or 0, so these getters then return 0 or 1.
		/// </summary>
		public unsafe int getVS_StatExp(bool bRefresh) => Satz.GetInt("VS_STATEXP", bRefresh);
		public unsafe int getVS_StatPDF(bool bRefresh) => Satz.GetInt("VS_STATPDF", bRefresh);
		public unsafe int getVS_StatTotal(bool bRefresh) => Satz.GetInt("VS_STATTOT", bRefresh);
		public unsafe bool getVSStatPsiv(bool bRefresh) => Satz.GetBool("VS_STATPSV", bRefresh);
		public unsafe string getVSStatDVZ(bool bRefresh) => Satz.GetTrim("VS_STATDVZ", bRefresh);
		public unsafe string getVSStatFTP(bool bRefresh) => Satz.GetTrim("VS_STATFTP", bRefresh);
		public unsafe int getVSStatPort(bool bRefresh) => Satz.GetInt("VS_STATPRT", bRefresh);
		public unsafe string getVSStatRDVZ(bool bRefresh) => Satz.GetTrim("VS_STATRDV", bRefresh);
		public unsafe string getVSStatPDF(bool bRefresh) => Satz.GetTrim("VS_STATPFD", bRefresh);
		public unsafe string getVSStatUser(bool bRefresh) => Satz.GetTrim("VS_STATUSR", bRefresh);
		public unsafe string getVSStatPwd(bool bRefresh) => Satz.GetTrim("VS_STATPWD", bRefresh);
		public unsafe string getVSStatTrigger(bool bRefresh) => Satz.GetTrim("VS_STATTRG", bRefresh);
		public unsafe int getVSStatSecure(bool bRefresh) => Satz.GetInt("VS_STATSEC", bRefresh);
		public unsafe string getVSStatFingerprint(bool bRefresh) => Satz.GetTrim("VS_STATFPR", bRefresh);
		public unsafe bool getVSRechYes(bool bRefresh) => Satz.GetBool("VS_RECHYES", bRefresh);
		public unsafe int getVSRechCpy(bool bRefresh) => Satz.GetInt("VS_RECHCPY", bRefresh);
		public unsafe int getVSRckCpy(bool bRefresh) => Satz.GetInt("VS_RCKCPY", bRefresh);
		public unsafe string getVSRechnung(bool bRefresh) => Satz.GetTrim("VS_RECHNUN", bRefresh);
		public unsafe string getVSRech2(bool bRefresh) => Satz.GetTrim("VS_RECH2", bRefresh);
		public unsafe string getVSLiefSch(bool bRefresh) => Satz.GetTrim("VS_LIEFSCH", bRefresh);
		public unsafe bool getVSPDFRech(bool bRefresh) => Satz.GetBool("VS_PDFRECH", bRefresh);
		public unsafe int getVSLaufZettel(bool bRefresh) => Satz.GetInt("VS_LAUFZET", bRefresh);
		public unsafe int getVSZahlZiel(bool bRefresh) => Satz.GetInt("VS_ZAHLZIE", bRefresh);
		public unsafe bool getVSImpOhneZuordnung(bool bRefresh) => Satz.GetBool("VS_IMPOHNE", bRefresh);
		public unsafe int getVSImpArt(bool bRefresh) => Satz.GetInt("VS_IMPART", bRefresh);
		public unsafe bool getVSImpMitFil(bool bRefresh) => Satz.GetBool("VS_IMPFIL", bRefresh);
		public unsafe int getVSImpErzeugRech(bool bRefresh) => Satz.GetInt("VS_IMPRECH", bRefresh);
		public unsafe bool getVSImpErzeugRechNurBezahlt(bool bRefresh) => Satz.GetBool("VS_IMPRBEZ", bRefresh);
		public unsafe bool getVSImpErzeugRechNurLager(bool bRefresh) => Satz.GetBool("VS_IMPRLAG", bRefresh);
		public unsafe bool getVSImpErzeugRechDezentral(bool bRefresh) => Satz.GetBool("VS_IMPRDEZ", bRefresh);
		public unsafe bool getVSImpErzeugRechAdrCheck(bool bRefresh) => Satz.GetBool("VS_IMPRADR", bRefresh);
		public unsafe bool getVSImpDruckRech(bool bRefresh) => Satz.GetBool("VS_IMPDRRE", bRefresh);
		public unsafe bool getVSImpDruckLaufz(bool bRefresh) => Satz.GetBool("VS_IMPDRLZ", bRefresh);
		public unsafe string getVSPlattform(bool bRefresh) => Satz.GetTrim("VS_PLATTF", bRefresh);
		public unsafe bool getVSNoImpRet(bool bRefresh) => Satz.GetBool("VS_NOIMPRE", bRefresh);
		public unsafe bool getVSNoDZV(bool bRefresh) => Satz.GetBool("VS_NODZV", bRefresh);
		public unsafe string getVSDTVKst(bool bRefresh) => Satz.GetTrim("VS_DTVKST", bRefresh);
		public unsafe string getVSDTVKto(bool bRefresh) => Satz.GetTrim("VS_DTVKTO", bRefresh);
		public unsafe bool getSchuheDE(bool bRefresh) => Satz.GetBool("SCHUHEDE", bRefresh);
		public unsafe string getOR_Firma(bool bRefresh) => Satz.GetTrim("OR_FIRMA", bRefresh);
		public unsafe bool getDorraTor(bool bRefresh) => Satz.GetBool("DORRATOR", bRefresh);
		public unsafe bool getMaster24(bool bRefresh) => Satz.GetBool("MASTER24", bRefresh);
		public unsafe string getTradeXId(bool bRefresh) => Satz.GetTrim("TRADEXID", bRefresh);
		public unsafe string getTXImpDVZ(bool bRefresh) => Satz.GetTrim("TX_IMPDVZ", bRefresh);
		/// <summary>
		/// Casts the stored integer straight to TypFremdPapiere. C# enum casts do no range check,
		/// so a value that names no member comes back unchanged.
		/// </summary>
		public unsafe MiroRo.DrareFen.AI_DrareFen.TypFremdPapiere getVSTypFremdPapiere(bool bRefresh) => (MiroRo.DrareFen.AI_DrareFen.TypFremdPapiere)Satz.GetInt("VS_FREMDPA", bRefresh);
		/// <summary>
		/// Setters return what DBSatz.Set returns. With bWrite false the change stays in the record
		/// until something writes it.
		/// </summary>
		public unsafe bool setLagerFil(string strFil, bool bWrite) => Satz.Set("LAGERFIL", strFil, bWrite);
		public unsafe bool setRetourFil(string strFil, bool bWrite) => Satz.Set("RETOURFIL", strFil, bWrite);
		public unsafe bool setFromEMail(string strText, bool bWrite) => Satz.Set("FROMEMAIL", strText, bWrite);
		public unsafe bool setBCCEMail(string strText, bool bWrite) => Satz.Set("BCCEMAIL", strText, bWrite);
		public unsafe bool setMailServer(string strText, bool bWrite) => Satz.Set("MAILSERVER", strText, bWrite);
		public unsafe bool setMailUser(string strText, bool bWrite) => Satz.Set("MAILUSER", strText, bWrite);
		public unsafe bool setMailPW(string strText, bool bWrite) => Satz.Set("MAILPW", strText, bWrite);
		public unsafe bool setMailPort(int iPort, bool bWrite) => Satz.Set("MAILPORT", iPort, bWrite);
		public unsafe bool setMailSSL(bool bSSL, bool bWrite) => Satz.Set("MAILSSL", bSSL, bWrite);
		public unsafe bool setVS_StatExp(int iVS_StatExp, bool bWrite) => Satz.Set("VS_STATEXP", iVS_StatExp, bWrite);
		public unsafe bool setVS_StatPDF(bool bVS_StatPDF, bool bWrite) => Satz.Set("VS_STATPDF", bVS_StatPDF ? 1 : 0, bWrite);
		public unsafe bool setVS_StatTotal(bool bVS_StatTotal, bool bWrite) => Satz.Set("VS_STATTOT", bVS_StatTotal ? 1 : 0, bWrite);
		/// <summary>
		/// Unlike VS_STATPDF and VS_STATTOT, VS_STATPSV is given the bool itself, matching
		/// getVSStatPsiv, which reads it with GetBool.
		/// </summary>
		public unsafe bool setVSStatPsiv(bool bVSStatPsiv, bool bWrite) => Satz.Set("VS_STATPSV", bVSStatPsiv, bWrite);
		public unsafe bool setVSStatDVZ(string strText, bool bWrite) => Satz.Set("VS_STATDVZ", strText, bWrite);
		public unsafe bool setVSStatFTP(string strText, bool bWrite) => Satz.Set("VS_STATFTP", strText, bWrite);
		public unsafe bool setVSStatPort(int iVSStat, bool bWrite) => Satz.Set("VS_STATPRT", iVSStat, bWrite);
		public unsafe bool setVSStatRDVZ(string strText, bool bWrite) => Satz.Set("VS_STATRDV", strText, bWrite);
		public unsafe bool setVSStatPDF(string strText, bool bWrite) => Satz.Set("VS_STATPFD", strText, bWrite);
		public unsafe bool setVSStatUser(string strText, bool bWrite) => Satz.Set("VS_STATUSR", strText, bWrite);
		public unsafe bool setVSStatPwd(string strText, bool bWrite) => Satz.Set("VS_STATPWD", strText, bWrite);
		public unsafe bool setVSStatTrigger(string strText, bool bWrite) => Satz.Set("VS_STATTRG", strText, bWrite);
		public unsafe bool setVSStatSecure(int iVSStat, bool bWrite) => Satz.Set("VS_STATSEC", iVSStat, bWrite);
		public unsafe bool setVSStatFingerprint(string strText, bool bWrite) => Satz.Set("VS_STATFPR", strText, bWrite);
		public unsafe bool setVSRechYes(bool bDefaultUeberschreiben, bool bWrite) => Satz.Set("VS_RECHYES", bDefaultUeberschreiben, bWrite);
		public unsafe bool setVSRechnung(string str, bool bWrite) => Satz.Set("VS_RECHNUN", str, bWrite);
		public unsafe bool setVSRech2(string str, bool bWrite) => Satz.Set("VS_RECH2", str, bWrite);
		public unsafe bool setVSLiefSch(string str, bool bWrite) => Satz.Set("VS_LIEFSCH", str, bWrite);
		public unsafe bool setVSRechCpy(int iAnz, bool bWrite) => Satz.Set("VS_RECHCPY", iAnz, bWrite);
		public unsafe bool setVSRckCpy(int iAnz, bool bWrite) => Satz.Set("VS_RCKCPY", iAnz, bWrite);
		public unsafe bool setVSPDFRech(bool bWert, bool bWrite) => Satz.Set("VS_PDFRECH", bWert, bWrite);
		public unsafe bool setVSLaufZettel(int iModus, bool bWrite) => Satz.Set("VS_LAUFZET", iModus, bWrite);
		public unsafe bool setVSZahlZiel(int iAnzTage, bool bWrite) => Satz.Set("VS_ZAHLZIE", iAnzTage, bWrite);
		public unsafe bool setVSImpOhneZuordnung(bool bWert, bool bWrite) => Satz.Set("VS_IMPOHNE", bWert, bWrite);
		public unsafe bool setVSImpArt(int iModus, bool bWrite) => Satz.Set("VS_IMPART", iModus, bWrite);
		public unsafe bool setVSImpMitFil(bool bWert, bool bWrite) => Satz.Set("VS_IMPFIL", bWert, bWrite);
		/// <summary>
		/// Writes the same column, VS_IMPRECH, that getVSImpErzeugRech reads, even though the two
		/// names differ.
		/// </summary>
		public unsafe bool setVSErzeugRech(int iModus, bool bWrite) => Satz.Set("VS_IMPRECH", iModus, bWrite);
		public unsafe bool setVSImpErzeugRechNurBezahlt(bool bWert, bool bWrite) => Satz.Set("VS_IMPRBEZ", bWert, bWrite);
		public unsafe bool setVSImpErzeugRechNurLager(bool bWert, bool bWrite) => Satz.Set("VS_IMPRLAG", bWert, bWrite);
		public unsafe bool setVSImpErzeugRechDezentral(bool bWert, bool bWrite) => Satz.Set("VS_IMPRDEZ", bWert, bWrite);
		public unsafe bool setVSImpErzeugRechAdrCheck(bool bWert, bool bWrite) => Satz.Set("VS_IMPRADR", bWert, bWrite);
		public unsafe bool setVSImpDruckRech(bool bWert, bool bWrite) => Satz.Set("VS_IMPDRRE", bWert, bWrite);
		public unsafe bool setVSImpDruckLaufz(bool bWert, bool bWrite) => Satz.Set("VS_IMPDRLZ", bWert, bWrite);
		public unsafe bool setVSPlattform(string strPltFrm, bool bWrite) => Satz.Set("VS_PLATTF", strPltFrm, bWrite);
		public unsafe bool setVSNoImpRet(bool bWert, bool bWrite) => Satz.Set("VS_NOIMPRE", bWert, bWrite);
		public unsafe bool setVSNoDZV(bool bWert, bool bWrite) => Satz.Set("VS_NODZV", bWert, bWrite);
		public unsafe bool setSchuheDE(bool bWert, bool bWrite) => Satz.Set("SCHUHEDE", bWert, bWrite);
		public unsafe bool setTXImpDVZ(string str, bool bWrite) => Satz.Set("TX_IMPDVZ", str, bWrite);
		/// <summary>
		/// The enum is stored as its integer value, the form getVSTypFremdPapiere reads back.
		/// </summary>
		public unsafe bool setVSTypFremdPapiere(MiroRo.DrareFen.AI_DrareFen.TypFremdPapiere fp, bool bWrite) => Satz.Set("VS_FREMDPA", (int)fp, bWrite);
		// Import kinds (VS_IMPART): 0 is the standard distribution, the others follow in the order
		// verteileAllePositionen tests them.
		public unsafe static int VSIMPART_ESPRIT => 1;
		public unsafe static int VSIMPART_MOD => 2;
		public unsafe static int VSIMPART_KUNDE => 3;
		/// <summary>
		/// ISHOPNR is the key by which getRetourFil looks up VS_F2S and setVSLastRNr finds the
		/// shop.
		/// </summary>
		public unsafe int getShopNr(bool bRefresh) => Satz.GetInt("ISHOPNR", bRefresh);
		public unsafe AI_DrareFen(int lNo)
		{
			// Takes the pointer for lNo from the shop collection through Module1.imx instead of
			// creating a record, so this object shares the record with that collection.
			this.m_pDrareFen = Module1.imx(Module1.ISShopsColl(), lNo, false);
			// The collection keeps ownership, so jyv only drops this pointer and does not free it.
			this.m_bPtrToDelete = false;
		}
		/// <summary>
		/// Keeps the last invoice number issued for the shop (shop number strShop) in its record.
		/// </summary>
		public unsafe static void setVSLastRNr(string strShop, string strRechNr)
		{
			int iShop;
			// A null, blank or non-numeric shop number returns without any effect. The text is
			// trimmed first, so " 12 " finds shop 12.
			if (!int.TryParse((strShop ?? "").Trim(), out iShop))
				return;
			// Looks the shop up by ISHOPNR in the record list behind the shop collection.
			DBSatz satz = Nativ.Objekt<DBSatzListe>(Module1.ISShopsColl()).SucheNr("ishopnr", iShop, false);
			// An unknown shop number is ignored. A found shop gets the invoice number written at
			// once, since bWrite is true.
			if (satz != null)
				satz.Set("VS_LASTRNR", strRechNr, true);
		}
		/// <summary>
		/// NAME2 is read like NAME1, trimmed, with bRefresh passed on.
		/// </summary>
		public unsafe string getName2(bool bRefresh) => Satz.GetTrim("NAME2", bRefresh);
	}
}
