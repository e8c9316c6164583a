using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Net.Mail;
using TaldeVik;
using MiroRo.Misc;

namespace MiroRo.DrareFen
{
	/// <summary>
	/// The native half's messages and stock: customer mails by mail template (VS_MAIL) through the
	/// shop's SMTP server, status messages to the order's platform, the protocol, stock blocked by
	/// open orders, the distribution of positions to branches, deleting orders and the ELO
	/// archive hand-over.
	/// </summary>
	partial class AI_VersandBestellung
	{
		#region Mail

		/// <summary>
		/// Sends the mails whose template has the trigger and fits the order (its shop and payment
		/// type, VS_MAILC), each for every order of the list.
		/// </summary>
		public unsafe static bool sendMailToCustomer(int iTrigger, System.Collections.Generic.List<string> listBestNr, object p2)
		{
			bool bOk = true;
			foreach (string strBestNr in listBestNr)
				bOk &= sendMailToCustomer(iTrigger, 0, strBestNr, string.Empty, false, (SendCompletedEventHandler)p2);
			return bOk;
		}

		/// <summary>
		/// As above for one order; i1 above 1 means a further invoice of the order, which only goes
		/// out with templates that attach the invoice. True when nothing was to be sent.
		/// </summary>
		public unsafe static bool sendMailToCustomer(int iTrigger, int i1, string strBestNr, string strRechNr, bool bRechnungsNr, System.Net.Mail.SendCompletedEventHandler handler)
		{
			DBSatz kopf = new DBSatz("VSK_BEST");
			if (bRechnungsNr && (strBestNr ?? "").Trim().Length == 0)
				LadeUeber(kopf, "VSK_RECH", "VSK_RN", "RECHNR", strRechNr);
			else
				LadeKopf(kopf, strBestNr);
			if (!kopf.IstGueltig)
				return false;
			bool bOk = true;
			foreach (AI_VersandParam.MailVorlage m in AI_VersandParam.getMails())
			{
				if (m.m_iTrigger != iTrigger || !PasstVorlage(m, kopf) || (i1 > 1 && !m.m_bAnhangRech))
					continue;
				bOk &= SendeVorlage(m, kopf, strRechNr, null, handler);
			}
			return bOk;
		}

		private static bool PasstVorlage(AI_VersandParam.MailVorlage m, DBSatz kopf)
		{
			bool bZahlart = true, bShop = true;
			List<AI_VersandParam.MailVorlage.MailConstraints> z = m.m_listMailConstraints.FindAll(c => c.m_ikennung == 1);
			List<AI_VersandParam.MailVorlage.MailConstraints> s = m.m_listMailConstraints.FindAll(c => c.m_ikennung == 2);
			if (z.Count > 0)
				bZahlart = z.Exists(c => c.m_iId == kopf.GetInt("ZAHLART", false));
			if (s.Count > 0)
				bShop = s.Exists(c => c.m_iId == kopf.GetInt("ISHOPNR", false));
			return bZahlart && bShop;
		}

		/// <summary>
		/// Sends the template strMailParamID (VS_MAIL.ID) for the order, whatever its trigger.
		/// </summary>
		public unsafe static bool sendMailToCustomer(string strMailParamID, string strBestNr, string strRechNr, int iMailTrigger, object p4)
		{
			DBSatz kopf = new DBSatz("VSK_BEST");
			if (!LadeKopf(kopf, strBestNr))
				return false;
			int iId;
			int.TryParse((strMailParamID ?? "").Trim(), out iId);
			AI_VersandParam.MailVorlage m = Array.Find(AI_VersandParam.getMails(), x => x.m_iMailID == iId);
			return m != null && SendeVorlage(m, kopf, strRechNr, null, (SendCompletedEventHandler)p4);
		}

		/// <summary>
		/// Sends the shipping papers of an invoice to the address strEmail (the mail template of the
		/// trigger i3, else a plain mail with the invoice and label PDFs).
		/// </summary>
		public unsafe static bool sendMailToCustomer(string strEmail, string strBestNr, string strRechNr, int i3, System.Net.Mail.SendCompletedEventHandler p4)
		{
			DBSatz kopf = new DBSatz("VSK_BEST");
			if (!LadeKopf(kopf, strBestNr))
				return false;
			AI_VersandParam.MailVorlage m = Array.Find(AI_VersandParam.getMails(), x => x.m_iTrigger == i3 && PasstVorlage(x, kopf));
			if (m == null)
			{
				m = new AI_VersandParam.MailVorlage();
				m.m_strBetreff = "Versandpapiere " + strRechNr;
				m.m_strText = "Versandpapiere zur Rechnung " + strRechNr;
				m.m_bAnhangRech = true;
				m.m_bAnhangLbl = true;
			}
			return SendeVorlage(m, kopf, strRechNr, strEmail, p4);
		}

		/// <summary>
		/// One mail of a template: to the template's addressee, strAn or the customer's e-mail,
		/// with the documents it asks for attached (where their PDF exists), from and through the
		/// order's shop (ISHOP mail fields).
		/// </summary>
		private static bool SendeVorlage(AI_VersandParam.MailVorlage m, DBSatz kopf, string strRechNr, string strAn, SendCompletedEventHandler handler)
		{
			using (AI_DrareFen shop = new AI_DrareFen(kopf.GetInt("ISHOPNR", false)))
			{
				if (!shop.istGueltig() || shop.getMailServer().Trim().Length == 0)
					return false;
				string strEmpf = strAn;
				if (string.IsNullOrEmpty(strEmpf))
					strEmpf = m.m_strAdressat;
				if (string.IsNullOrEmpty(strEmpf))
				{
					Kunden.AI_Kunde.STRUCT_BV bv;
					Kunden.AI_Kunde.STRUCT_DSGVO ds;
					using (Kunden.AI_Kunde k = Kunde(kopf.GetTrim("BESTNR", false), kopf.GetTrim("MANDANT", false), kopf.GetTrim("KUND_NR", false), out bv, out ds))
						strEmpf = k == null ? "" : k.getEmail().Trim();
				}
				if (strEmpf.Length == 0)
					return false;
				MailMessage msg = new MailMessage(shop.getFromEMail().Trim(), strEmpf);
				string strBestNr = kopf.GetTrim("BESTNR", false);
				msg.Subject = Ersetze(m.m_strBetreff, strBestNr, strRechNr);
				msg.Body = Ersetze(m.m_strText, strBestNr, strRechNr);
				if (m.m_strCC.Length > 0)
					msg.CC.Add(m.m_strCC);
				string strBcc = m.m_strBCC.Length > 0 ? m.m_strBCC : shop.getBCCEMail().Trim();
				if (strBcc.Length > 0)
					msg.Bcc.Add(strBcc);
				if (!string.IsNullOrEmpty(strRechNr))
				{
					if (m.m_bAnhangRech)
						Anhang(msg, getPDFFilePathRech(strRechNr, true));
					if (m.m_bAnhangLbl)
						Anhang(msg, getPDFFilePath(strRechNr, 3, true));
				}
				if (m.m_strAnhang.Length > 0)
					Anhang(msg, m.m_strAnhang);
				return sendMailInternal(shop.getMailServer().Trim(), shop.getMailPort(), shop.getMailSSL(), shop.getMailUser().Trim(), shop.getMailPW().Trim(), msg, handler, strBestNr);
			}
		}

		// The order and invoice number in a template's text: %BESTNR% and %RECHNR%.
		private static string Ersetze(string s, string strBestNr, string strRechNr) => (s ?? "").Replace("%BESTNR%", strBestNr).Replace("%RECHNR%", strRechNr ?? "").Trim();

		private static void Anhang(MailMessage msg, string strDatei)
		{
			if (!string.IsNullOrEmpty(strDatei) && File.Exists(strDatei))
				msg.Attachments.Add(new Attachment(strDatei));
		}

		/// <summary>
		/// An error of a mail-order action into the protocol (DBCode.Write_Prot).
		/// </summary>
		public unsafe static void addError2Prot(MiroRo.DrareFen.AI_VersandBestellung.AKTION eAktion, string str1, string Message)
		{
			DBCode.Write_Prot(string.Format("{0}: {1} {2}", eAktion, str1, Message));
		}

		#endregion

		#region Statusmeldungen

		/// <summary>
		/// Reports the action for the positions to the order's platform (its PLATTFORM, else the
		/// shop's): shipped, cancelled (and out of stock) or returned, through the platform API of
		/// AI_VersandBestellungCS. With bReadConfig and no action the shop's configuration for the
		/// trigger (VSP_KONF: ISHOPNR, TRIGGER, AKTION) chooses it. True when there is nothing to
		/// report.
		/// </summary>
		public unsafe bool sendeStatusMeldung(int iTrigger, bool bReadConfig, STATUS_MESSAGE aktion, SortedList<string, int> slistPos)
		{
			if (!IstPersistent(false))
				return false;
			int iShop;
			int.TryParse(getIShopID().Trim(), out iShop);
			if (aktion == STATUS_MESSAGE.NOTHING && bReadConfig)
			{
				using (DBDatei konf = new DBDatei("VSP_KONF"))
				{
					if (konf.isValid())
					{
						konf.select();
						for (int rc = konf.HISTop(); rc == DBCode.__r4success && !konf.eof(); rc = konf.HISSkip(1, true))
							if (konf.GetInt("ISHOPNR") == iShop && konf.GetInt("TRIGGER") == iTrigger)
							{
								aktion = (STATUS_MESSAGE)konf.GetInt("AKTION");
								break;
							}
					}
				}
			}
			if (aktion == STATUS_MESSAGE.NOTHING)
				return true;
			string strPlattform = getPlattform();
			if (strPlattform.Length == 0)
				using (AI_DrareFen shop = new AI_DrareFen(iShop))
					strPlattform = shop.istGueltig() ? shop.getVSPlattform() : "";
			AI_VersandParam.PlattformAPI api;
			if (!Enum.TryParse(strPlattform.Trim(), true, out api))
				return true;
			List<string> listPos = new List<string>(slistPos == null ? new List<string>() : slistPos.Keys);
			if (listPos.Count == 0)
				foreach (DBSatz p in Positionen())
					listPos.Add(p.GetStr("POS", false));
			string strBestNr = getBestNr();
			switch (aktion)
			{
				case STATUS_MESSAGE.SHIPPED:
					return AI_VersandBestellungCS.Plattform_setBestellungLieferbar(api, strBestNr, string.Empty, listPos, true);
				case STATUS_MESSAGE.RETURNED:
					int iMenge = 0;
					if (slistPos != null)
						foreach (int i in slistPos.Values)
							iMenge += i;
					return AI_VersandBestellungCS.Plattform_meldeRetouren(api, strBestNr, listPos, Math.Max(1, iMenge), string.Empty);
				default:
					return AI_VersandBestellungCS.Plattform_meldeStornierungen(api, strBestNr, listPos, string.Empty, true);
			}
		}

		#endregion

		#region Bestand

		// Positions that still hold goods: not shipped, cancelled, returned or no longer deliverable.
		private static bool IstOffen(int iStatus, bool bUnbearbeitet) =>
			iStatus == STATUS_BESTPOS_LIEFERBAR || iStatus == STATUS_BESTPOS_INBERABEITUNG || iStatus == STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET
			|| iStatus == STATUS_BESTPOS_WARENEINGANG_ERWARTET || iStatus == STATUS_BESTPOS_KUNDENBESTELLUNG_ERWARTET || (bUnbearbeitet && iStatus == STATUS_BESTPOS_UNDEFINIERT);

		/// <summary>
		/// The pieces per size that open order positions of the article block, per branch (the
		/// position's branch, an unassigned position its order's selling branch): mail-order lines
		/// (bVersand), lines waiting for a branch request (bAnforderung), lines of customer
		/// selections (bAuswahl). Other sources of virtual stock are not kept in these tables.
		/// </summary>
		private static SortedList<string, SortedList<string, int[]>> Bloecke(string strIArtNr, bool bUnbearbeitet, bool bVersand, bool bAnforderung, bool bAuswahl)
		{
			SortedList<string, SortedList<string, int[]>> erg = new SortedList<string, SortedList<string, int[]>>();
			int iMax = AI_Einstellungen.MaxGroesse;
			Dictionary<string, DBSatz> koepfe = new Dictionary<string, DBSatz>();
			using (DBDatei db = DBSatz.Oeffne("VSP_BEST"))
			{
				db.select();
				for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
				{
					string strArt = db.GetTrim("IARTNR");
					if (strIArtNr != null && !DBSatz.GleicheNr(strArt, strIArtNr))
						continue;
					int iStatus = db.GetInt("STATUS");
					if (!IstOffen(iStatus, bUnbearbeitet))
						continue;
					string strBestNr = db.GetTrim("BESTNR");
					DBSatz kopf;
					if (!koepfe.TryGetValue(strBestNr, out kopf))
					{
						kopf = new DBSatz("VSK_BEST");
						LadeKopf(kopf, strBestNr);
						koepfe[strBestNr] = kopf;
					}
					bool bIstAuswahl = kopf.GetInt("HERKUNFT", false) == VERSANDHERKUNFT_AUSWAHL;
					bool bZaehlt = bIstAuswahl ? bAuswahl : iStatus == STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET ? bAnforderung : bVersand;
					int iGr = db.GetInt("GROEPOS");
					if (!bZaehlt || iGr < 1 || iGr > iMax)
						continue;
					string strFil = db.GetTrim("FILIALE");
					if (strFil.Length == 0)
						strFil = kopf.GetTrim("VERKFIL", false);
					if (!erg.ContainsKey(strArt))
						erg.Add(strArt, new SortedList<string, int[]>());
					if (!erg[strArt].ContainsKey(strFil))
						erg[strArt].Add(strFil, new int[iMax]);
					erg[strArt][strFil][iGr - 1] += db.GetInt("BEST_MENGE") - db.GetInt("GEBUCHTANZ") - db.GetInt("RETOUR_ANZ");
				}
			}
			return erg;
		}

		private static SortedList<string, int[]> BloeckeArtikel(string strIArtNr, bool bUnbearbeitet, bool bVersand, bool bAnforderung, bool bAuswahl)
		{
			foreach (KeyValuePair<string, SortedList<string, int[]>> kv in Bloecke(strIArtNr, bUnbearbeitet, bVersand, bAnforderung, bAuswahl))
				return kv.Value;
			return new SortedList<string, int[]>();
		}

		public unsafe System.Collections.Generic.SortedList<string, int[]> getBlockBestandProFil(string strIArtNr, string[] vInPutFils, bool bUnbearbeitetBlocken, bool bVirtuellBestandVersand, bool bVirtuellBestandVersandAnforderung, bool bVirtuellBestandKundenauswahl, bool bVirtuellBestandOnlineVerkauf, bool bVirtuellBestandAnforderungen, bool bVirtuellBestandOnlineWE, bool bVirtuellBestandOnlineWV, bool bRefresh)
		{
			SortedList<string, int[]> alle = BloeckeArtikel(strIArtNr, bUnbearbeitetBlocken, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl);
			if (vInPutFils == null)
				return alle;
			SortedList<string, int[]> erg = new SortedList<string, int[]>();
			foreach (string f in vInPutFils)
			{
				int i = alle.IndexOfKey(f.Trim());
				if (!erg.ContainsKey(f.Trim()))
					erg.Add(f.Trim(), i >= 0 ? alle.Values[i] : new int[AI_Einstellungen.MaxGroesse]);
			}
			return erg;
		}

		public unsafe static int[] getBlockFilBestand(string strIArtNr, string strFil, bool bVirtuellBestandVersand, bool bVirtuellBestandVersandAnforderung, bool bVirtuellBestandKundenauswahl, bool bVirtuellBestandOnlineVerkauf, bool bVirtuellBestandAnforderungen, bool bVirtuellBestandOnlineWE, bool bVirtuellBestandOnlineWV, bool bRefresh)
		{
			SortedList<string, int[]> l = BloeckeArtikel(strIArtNr, false, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl);
			int i = l.IndexOfKey((strFil ?? "").Trim());
			return i >= 0 ? l.Values[i] : new int[AI_Einstellungen.MaxGroesse];
		}

		public unsafe static int[] getBlockAllBestand(string strIArtNr, bool bVirtuellBestandVersand, bool bVirtuellBestandVersandAnforderung, bool bVirtuellBestandKundenauswahl, bool bVirtuellBestandOnlineVerkauf, bool bVirtuellBestandAnforderungen, bool bVirtuellBestandOnlineWE, bool bVirtuellBestandOnlineWV, bool bRefresh)
		{
			int[] erg = new int[AI_Einstellungen.MaxGroesse];
			foreach (int[] v in BloeckeArtikel(strIArtNr, false, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl).Values)
				for (int i = 0; i < erg.Length && i < v.Length; i++)
					erg[i] += v[i];
			return erg;
		}

		/// <summary>
		/// The blocked pieces of every article with open mail-order positions, per branch.
		/// </summary>
		public unsafe static System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, int[]>> getBlockBestandDorraTor() => Bloecke(null, true, true, true, true);

		/// <summary>
		/// The open order positions of an article (in the branches given; null: all).
		/// </summary>
		public unsafe static MiroRo.DrareFen.AI_VersandBestellung.SVersandBest[] getKundenBestellungen(string strIArtNr, string[] vFilialen)
		{
			List<SVersandBest> l = new List<SVersandBest>();
			using (DBDatei db = DBSatz.Oeffne("VSP_BEST"))
			{
				db.select();
				for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
				{
					if (!DBSatz.GleicheNr(db.GetTrim("IARTNR"), strIArtNr) || !IstOffen(db.GetInt("STATUS"), true))
						continue;
					DBSatz kopf = new DBSatz("VSK_BEST");
					if (!LadeKopf(kopf, db.GetTrim("BESTNR")))
						continue;
					string strFil = db.GetTrim("FILIALE").Length > 0 ? db.GetTrim("FILIALE") : kopf.GetTrim("VERKFIL", false);
					if (vFilialen != null && Array.FindIndex(vFilialen, f => DBSatz.GleicheNr(f, strFil)) < 0)
						continue;
					SVersandBest b = new SVersandBest();
					b.m_strIArtNr = db.GetTrim("IARTNR");
					b.m_strBestNr = db.GetTrim("BESTNR");
					b.m_strMandant = kopf.GetTrim("MANDANT", false);
					b.m_strRechNr = db.GetTrim("RECHNR");
					b.m_strPos = db.GetTrim("POS");
					b.m_iMenge = db.GetInt("BEST_MENGE");
					b.m_iStatusKopf = kopf.GetInt("STATUS", false);
					b.m_iStatusPos = db.GetInt("STATUS");
					b.m_iGrInd = db.GetInt("GROEPOS");
					b.m_dtErfDatZeit = kopf.GetDatum("BESTDAT", false);
					b.m_strKundNr = kopf.GetTrim("KUND_NR", false);
					b.m_strPersNr = db.GetTrim("PERS_NR");
					b.m_strVerkFil = kopf.GetTrim("VERKFIL", false);
					b.m_strIShopID = kopf.GetTrim("ISHOPNR", false);
					b.m_bFilBest = kopf.GetInt("HERKUNFT", false) == VERSANDHERKUNFT_FILIALE;
					l.Add(b);
				}
			}
			return l.ToArray();
		}

		#endregion

		#region Verteilen

		/// <summary>
		/// Gives each position without a branch the first branch of vFilialen (not excluded) whose
		/// virtual stock has the size; that stock is lowered for the next positions. A position
		/// that finds none waits for a branch request (its branch stays empty).
		/// </summary>
		private static List<STRUC_DOKUMENT_POS> Verteile(IEnumerable<string> vFilialen, List<STRUC_DOKUMENT_POS> vInPos, List<string> vAusschlussFils)
		{
			List<string> fils = new List<string>();
			foreach (string f in vFilialen)
				if (f != null && f.Trim().Length > 0 && !fils.Contains(f.Trim()) && !istFilAusgeschlossen(f.Trim(), vAusschlussFils))
					fils.Add(f.Trim());
			SortedList<string, SortedList<string, int[]>> verfueg = new SortedList<string, SortedList<string, int[]>>();
			SortedList<string, SortedList<string, int[]>> verfuegTmp = new SortedList<string, SortedList<string, int[]>>();
			List<STRUC_DOKUMENT_POS> erg = new List<STRUC_DOKUMENT_POS>();
			using (Artikel.AI_Artikel artikel = new Artikel.AI_Artikel())
			{
				foreach (STRUC_DOKUMENT_POS p0 in vInPos)
				{
					STRUC_DOKUMENT_POS p = p0.DeepCopy();
					erg.Add(p);
					if (p.strFiliale != null && p.strFiliale.Trim().Length > 0)
						continue;
					p.iStatus = STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET;
					foreach (string f in fils)
					{
						int[] best = holeVerfuegbarenBestandFuerVerteilePositionen(p.strIartNr, f, true, verfueg, verfuegTmp, artikel);
						if (p.iGroePos >= 1 && p.iGroePos <= best.Length && best[p.iGroePos - 1] >= p.iMenge)
						{
							best[p.iGroePos - 1] -= p.iMenge;
							p.strFiliale = f;
							p.iStatus = STATUS_BESTPOS_LIEFERBAR;
							break;
						}
					}
				}
			}
			return erg;
		}

		private static List<string> FilialenStandard(int lIShopId, string strVerkFil, string strLagerFil)
		{
			List<string> l = new List<string> { strLagerFil, strVerkFil };
			l.AddRange(getUmlagerFilialen(lIShopId));
			return l;
		}

		/// <summary>
		/// Storage branch, selling branch, then the shop's transfer branches (VS_F2S).
		/// </summary>
		public unsafe static System.Collections.Generic.List<MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS> verteilePositionenStandard(int lIShopId, string strVerkFil, string strLagerFil, System.Collections.Generic.List<MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS> vInPos, System.Collections.Generic.List<string> vAusschlussFils) =>
			Verteile(FilialenStandard(lIShopId, strVerkFil, strLagerFil), vInPos, vAusschlussFils);

		/// <summary>
		/// The storage branch only: positions it cannot deliver wait for a request.
		/// </summary>
		public unsafe static System.Collections.Generic.List<MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS> verteilePositionen(int lIShopId, string strVerkFil, string strLagerFil, System.Collections.Generic.List<MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS> vInPos, System.Collections.Generic.List<string> vAusschlussFils) =>
			Verteile(new[] { strLagerFil }, vInPos, vAusschlussFils);

		/// <summary>
		/// Decentral: the shop's transfer branches first, then the storage and selling branch.
		/// </summary>
		public unsafe static System.Collections.Generic.List<MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS> verteilePositionenDezentral(int lIShopId, string strVerkFil, string strLagerFil, System.Collections.Generic.List<MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS> vInPos, System.Collections.Generic.List<string> vAusschlussFils)
		{
			List<string> l = new List<string>(getUmlagerFilialen(lIShopId));
			l.Add(strLagerFil);
			l.Add(strVerkFil);
			return Verteile(l, vInPos, vAusschlussFils);
		}

		/// <summary>
		/// The selling branch, then the shop's transfer branches.
		/// </summary>
		public unsafe static System.Collections.Generic.List<MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS> verteilePositionenLantenia(int lIShopId, string strVerkFil, System.Collections.Generic.List<MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS> vInPos, System.Collections.Generic.List<string> vAusschlussFils)
		{
			List<string> l = new List<string> { strVerkFil };
			l.AddRange(getUmlagerFilialen(lIShopId));
			return Verteile(l, vInPos, vAusschlussFils);
		}

		/// <summary>
		/// The transfer-branch groups of the current weekday and time (VS_F2S by day and hour) in
		/// group order, then the standard order.
		/// </summary>
		public unsafe static System.Collections.Generic.List<MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS> verteilePositionenSyraren(int lIShopId, string strVerkFil, string strLagerFil, System.Collections.Generic.List<MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS> vInPos, System.Collections.Generic.List<string> vAusschlussFils)
		{
			List<string> l = new List<string>();
			foreach (List<string> gruppe in getUmlagerFilialenSyraren().Values)
				l.AddRange(gruppe);
			l.AddRange(FilialenStandard(lIShopId, strVerkFil, strLagerFil));
			return Verteile(l, vInPos, vAusschlussFils);
		}

		/// <summary>
		/// The selling branch first, then the standard order.
		/// </summary>
		public unsafe static System.Collections.Generic.List<MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS> verteilePositionenVelroDex(int i0, string strVerkFil, string strLagerFil, System.Collections.Generic.List<MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS> vInPos, System.Collections.Generic.List<string> vAusschlussFils)
		{
			List<string> l = new List<string> { strVerkFil };
			l.AddRange(FilialenStandard(i0, strVerkFil, strLagerFil));
			return Verteile(l, vInPos, vAusschlussFils);
		}

		#endregion

		#region Löschen, ELO

		/// <summary>
		/// Deletes the orders (see loescheBestellung); returns how many were deleted.
		/// </summary>
		public unsafe static int loescheBestellungen(System.Collections.Generic.List<string> vStrBestNr, bool bMitPlausi, bool bMitPDF, System.Windows.Forms.IWin32Window rfParentWnd, bool bRefresh)
		{
			int n = 0;
			foreach (string s in vStrBestNr)
			{
				if (bMitPDF)
					foreach (STRUC_RECH r in new AI_VersandBestellung(s).getRechnungen())
						if (getPDFFilePathRech(r.m_strRechNr, true).Length == 0)
							druckeRechnung(r.m_strRechNr, string.Empty, 1, true, null, getPDFFilePathRech(r.m_strRechNr), false);
				if (loescheBestellung(s, bMitPlausi, bRefresh))
					n++;
			}
			return n;
		}

		/// <summary>
		/// Deletes an order with its positions, texts, marketplace ids and shop customer. With
		/// bMitPlausi only a finished order goes: every position shipped, returned, cancelled or no
		/// longer deliverable, and no invoice of it open. Invoices and delivery notes stay.
		/// </summary>
		public unsafe static bool loescheBestellung(string strBestNr, bool bMitPlausi, bool bRefresh)
		{
			using (AI_VersandBestellung best = new AI_VersandBestellung(strBestNr))
			{
				if (!best.IstPersistent())
					return false;
				if (bMitPlausi)
				{
					foreach (DBSatz p in best.Positionen())
						if (IstOffen(p.GetInt("STATUS", false), true))
							return false;
					foreach (STRUC_RECH r in best.getRechnungen())
						if (r.m_iStatus == STATUS_RECH_OFFEN || r.m_iStatus == STATUS_RECH_ERZEUGT)
							return false;
				}
				string s = best.getBestNr();
				foreach (DBSatz p in best.Positionen())
					p.Loesche();
				foreach (string[] t in new[] { new[] { "VST_BEST", "VST_BEST" }, new[] { "VST_BEPO", "VST_BEPO" }, new[] { "VSAMAZON", "VSAMAZON" }, new[] { "VSKUNDEN", "VSKUNBNR" } })
					using (DBDatei db = new DBDatei(t[0]))
						if (db.isValid())
							foreach (DBSatz x in Saetze(t[0], t[1], s, "BESTNR"))
								x.Loesche();
				return best.Satz.Loesche();
			}
		}

		/// <summary>
		/// Hands a document's PDF (the record's invoice, delivery note or credit note) to the ELO
		/// archive: a copy into its import folder ([ELO] ImportPfad in the global INI). Without that
		/// folder nothing is archived (false).
		/// </summary>
		public unsafe static bool makeELO(TaldeVik.CDateiObject* VSK_DOK, int iPapierart)
		{
			string strZiel = MiroRoNET.GetIniGlobal("ELO", "ImportPfad", "").Trim();
			if (strZiel.Length == 0)
				return false;
			string strPDF;
			if (iPapierart == AI_VersandParam.PAPIERART_RECHNUNG)
				strPDF = getPDFFilePathRech(Feld(VSK_DOK, "RECHNR"), true);
			else if (iPapierart == AI_VersandParam.PAPIERART_LIEFERSCHEIN)
				strPDF = getPDFFilePathLief(Feld(VSK_DOK, "LIEFNR"), true);
			else
				strPDF = getPDFFilePath(Feld(VSK_DOK, "BESTNR") + Feld(VSK_DOK, "GUTSNR"), 5, true);
			if (strPDF.Length == 0)
				return false;
			Directory.CreateDirectory(strZiel);
			File.Copy(strPDF, Path.Combine(strZiel, iPapierart + "_" + Path.GetFileName(strPDF)), true);
			return true;
		}

		#endregion
	}
}
