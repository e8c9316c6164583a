using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using TaldeVik;
using MiroRo.Drucken;
using MiroRo.Misc;

namespace MiroRo.DrareFen
{
	/// <summary>
	/// The native half's documents: lists and prints of orders, invoices, delivery notes and credit
	/// notes (the data handed to the print engine as tables AUSWKOPF and AUSWPOS in a folder of the
	/// temp folder), carrier export, DATEV export, mails, status messages to the platforms, the
	/// distribution of positions to branches, stock blocked by orders and deleting orders.
	/// </summary>
	partial class AI_VersandBestellung
	{
		#region Auswahl

		/// <summary>
		/// The documents of the filter's kind (orders, invoices, delivery notes) whose date, status,
		/// client and customer match it, with the customer's name and address.
		/// </summary>
		public unsafe static MiroRo.DrareFen.AI_VersandBestellung.SVersandDokuFilterAuswahl[] getBestellungen(MiroRo.DrareFen.AI_VersandBestellung.SVersandDokuFilter filter, bool bRefresh)
		{
			string strTab = "VSK_BEST", strNr = "BESTNR", strDat = "BESTDAT";
			if (filter.m_doktyp == DOKUMENTTYP_RECHNUNG) { strTab = "VSK_RECH"; strNr = "RECHNR"; strDat = "RECHDAT"; }
			else if (filter.m_doktyp == DOKUMENTTYP_LIEFERSCHEIN) { strTab = "VSK_LIEF"; strNr = "LIEFNR"; strDat = "LIEFDAT"; }
			List<SVersandDokuFilterAuswahl> l = new List<SVersandDokuFilterAuswahl>();
			using (DBDatei db = DBSatz.Oeffne(strTab))
			{
				db.select();
				for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
				{
					DateTime dt = db.GetDatum(strDat);
					if (filter.m_dtVon != DateTime.MaxValue && dt < filter.m_dtVon.Date)
						continue;
					if (filter.m_dtBis != DateTime.MaxValue && dt > filter.m_dtBis.Date)
						continue;
					if (filter.m_viStati.Count > 0 && !filter.m_viStati.Contains(db.GetInt("STATUS")))
						continue;
					if (filter.m_vStrMandanten.Count > 0 && !filter.m_vStrMandanten.Contains(db.GetTrim("MANDANT")))
						continue;
					if (filter.m_strKundNr.Length > 0 && !DBSatz.GleicheNr(filter.m_strKundNr, db.GetTrim("KUND_NR")))
						continue;
					if (filter.m_iZahlart > 0 && db.GetInt("ZAHLART") != filter.m_iZahlart)
						continue;
					if (filter.m_iVersandkosten >= 0 && db.GetInt("VS_KOSTEN") != filter.m_iVersandkosten)
						continue;
					SVersandDokuFilterAuswahl a = new SVersandDokuFilterAuswahl();
					a.m_doktyp = filter.m_doktyp;
					a.m_strDokNr = db.GetTrim(strNr);
					a.m_dtDokDatum = dt == DateTime.MinValue ? DateTime.MaxValue : dt;
					a.m_iDokStatus = db.GetInt("STATUS");
					a.m_strBestNr = db.GetTrim("BESTNR");
					a.m_strMandant = db.GetTrim("MANDANT");
					a.m_strKundNr = db.GetTrim("KUND_NR");
					l.Add(a);
				}
			}
			foreach (SVersandDokuFilterAuswahl a in l)
			{
				Kunden.AI_Kunde.STRUCT_BV bv;
				Kunden.AI_Kunde.STRUCT_DSGVO ds;
				using (Kunden.AI_Kunde k = Kunde(a.m_strBestNr, a.m_strMandant, a.m_strKundNr, out bv, out ds))
				{
					if (k == null)
						continue;
					a.m_strKundFirma = k.getFirma();
					a.m_strKundName = k.getName1();
					a.m_strKundVorName = k.getName2();
					a.m_strPLZ = k.getPLZ();
					a.m_strOrt = k.getOrt();
				}
			}
			return l.FindAll(a => (filter.m_strKundeName.Length == 0 || (a.m_strKundName ?? "").StartsWith(filter.m_strKundeName, StringComparison.OrdinalIgnoreCase))
				&& (filter.m_strKundePLZ.Length == 0 || (a.m_strPLZ ?? "").StartsWith(filter.m_strKundePLZ))).ToArray();
		}

		/// <summary>
		/// The order's customer: from the customer table, or the shop customer kept with the order
		/// (VSKUNDEN) for an order without a customer number.
		/// </summary>
		internal static Kunden.AI_Kunde Kunde(string strBestNr, string strMandant, string strKundNr, out Kunden.AI_Kunde.STRUCT_BV bv, out Kunden.AI_Kunde.STRUCT_DSGVO dsgvo)
		{
			bv = new Kunden.AI_Kunde.STRUCT_BV();
			dsgvo = new Kunden.AI_Kunde.STRUCT_DSGVO();
			if ((strKundNr ?? "").Trim().Length > 0)
			{
				Kunden.AI_Kunde k = (strMandant ?? "").Trim().Length > 0 ? new Kunden.AI_Kunde(strMandant.Trim(), strKundNr.Trim()) : new Kunden.AI_Kunde(strKundNr.Trim());
				if (k.istGueltig())
					return k;
				k.Dispose();
			}
			return getVSKunde(strBestNr, out bv, out dsgvo);
		}

		#endregion

		#region Drucken

		/// <summary>
		/// Hands one document to the print engine: the tables AUSWKOPF (header fields, the customer's
		/// address, texts) and AUSWPOS (lines) in a folder of the temp folder, then the list
		/// strListe (its layout folder) is printed, shown (no bSofortdruck) or written as PDF.
		/// </summary>
		private static bool DruckeDokument(string strListe, string strTitel, DBSatz kopf, List<DBSatz> pos, List<DBSatz> texte, string strDrucker, bool bSofortdruck, string strPDFPfad, string strBemerkung)
		{
			string strDir = Path.Combine(AI_DruckBasis.getTmpDir(), strListe + "_" + kopf.SatzNr);
			if (Directory.Exists(strDir))
				Directory.Delete(strDir, true);
			Directory.CreateDirectory(strDir);
			Kunden.AI_Kunde.STRUCT_BV bv;
			Kunden.AI_Kunde.STRUCT_DSGVO ds;
			string[] adresse = new string[6];
			using (Kunden.AI_Kunde k = Kunde(kopf.GetTrim("BESTNR", false), kopf.GetTrim("MANDANT", false), kopf.GetTrim("KUND_NR", false), out bv, out ds))
			{
				if (k != null)
				{
					bool bL = kopf.GetTrim("LIEFERADR", false) == "J" && k.getName1L().Trim().Length > 0;
					adresse = bL ? new[] { k.getFirmaL(), k.getName1L(), k.getName2L(), k.getStrasseL(), k.getPLZL() + " " + k.getOrtL(), k.getLandL() }
						: new[] { k.getFirma(), k.getName1(), k.getName2(), k.getStrasse(), k.getPLZ() + " " + k.getOrt(), k.getLand() };
				}
			}
			List<string> felder = new List<string>(kopf.Felder);
			List<FIELD4INFONet> fk = new List<FIELD4INFONet>();
			foreach (string f in felder)
				fk.Add(new FIELD4INFONet(f, 'C', 60, 0, 0));
			for (int i = 1; i <= 6; i++)
				fk.Add(new FIELD4INFONet("ADRESSE" + i, 'C', 60, 0, 0));
			fk.Add(new FIELD4INFONet("TEXT", 'C', 254, 0, 0));
			using (DBDatei db = new DBDatei())
			{
				if (db.HISCreate(Path.Combine(strDir, "AUSWKOPF"), fk.ToArray(), false) != DBCode.__r4success)
					return false;
				db.appendBlank();
				foreach (string f in felder)
					db.Put(f, kopf.GetTrim(f, false));
				for (int i = 0; i < 6; i++)
					db.Put("ADRESSE" + (i + 1), (adresse[i] ?? "").Trim());
				StringBuilder sb = new StringBuilder(strBemerkung ?? "");
				foreach (DBSatz t in texte)
					if (t.GetTrim("TYP", false) != "I")
						sb.Append(sb.Length > 0 ? " " : "").Append(t.GetTrim("TEXT", false));
				db.Put("TEXT", sb.ToString());
				db.close();
			}
			List<string> pfelder = pos.Count > 0 ? new List<string>(pos[0].Felder) : new List<string> { "POS" };
			List<FIELD4INFONet> fp = new List<FIELD4INFONet>();
			foreach (string f in pfelder)
				fp.Add(new FIELD4INFONet(f, 'C', 40, 0, 0));
			using (DBDatei db = new DBDatei())
			{
				if (db.HISCreate(Path.Combine(strDir, "AUSWPOS"), fp.ToArray(), false) != DBCode.__r4success)
					return false;
				foreach (DBSatz p in pos)
				{
					db.appendBlank();
					foreach (string f in pfelder)
						db.Put(f, p.GetTrim(f, false));
				}
				db.close();
			}
			string strPDF = string.Empty;
			if (strPDFPfad != null && strPDFPfad.Length > 0)
			{
				strPDF = strPDFPfad;
				bSofortdruck = true;
			}
			return AI_DruckBasis.druckeListe(strListe, string.Empty, strDrucker ?? string.Empty, "H", strDir, !bSofortdruck, strTitel, "", "", "", "", strPDF, true, null);
		}

		private static List<DBSatz> Texte(string strTabelle, string strTag, string strNr, string strFeld) =>
			Saetze(strTabelle, strTag, strNr, strFeld);

		/// <summary>
		/// Prints an invoice: iModus 1 the invoice, 2 the second invoice, 0 the routing slip (with
		/// strBemerkung as its text). bDruckImStapel only prepares the data (no print). The invoice
		/// gets its print date (routing slip: LAUFZDAT).
		/// </summary>
		private static bool druckeRechnung(string strRechNr, string strPersonal, int iModus, bool bSofortdruck, string strBemerkung, string strPDFPfad, bool bDruckImStapel)
		{
			DBSatz r = Rechnung(strRechNr);
			if (r == null)
				return false;
			string strListe = iModus == 0 ? "VersandLaufzettel" : iModus == 2 ? "VersandRechnung2" : "VersandRechnung";
			string strDrucker = iModus == 0 ? Printer4Laufzettel : iModus == 2 ? Printer4Rechnung2 : Printer4Rechnung;
			List<DBSatz> pos = Saetze("VSP_RECH", "VSP_RNP", r.GetStr("RECHNR", false), "RECHNR");
			if (bDruckImStapel)
				return pos.Count > 0;
			string strTitel = (iModus == 0 ? "Laufzettel " : "Rechnung ") + r.GetTrim("RECHNR", false);
			if (!DruckeDokument(strListe, strTitel, r, pos, Texte("VST_RECH", "VST_RECH", r.GetStr("RECHNR", false), "RECHNR"), strDrucker, bSofortdruck, strPDFPfad, strBemerkung))
				return false;
			r.Set(iModus == 0 ? "LAUFZDAT" : "DRUCKDAT", DateTime.Today, true);
			return true;
		}

		/// <summary>
		/// Prints the invoice whose papers the DZV release provides, into its PDF (getPDFFilePathRech),
		/// which DZVholeDokumente hands on.
		/// </summary>
		public static bool druckeRechnung(string strRechNr) => druckeRechnung(strRechNr, string.Empty, 1, true, null, getPDFFilePathRech(strRechNr), false);

		/// <summary>
		/// The invoice from the tables the native caller holds open at its record (VSK_RECH): the
		/// routing slip (bLaufZettel) or the invoice.
		/// </summary>
		public unsafe static bool druckeRechnung(bool bLaufZettel, bool bDruckImStapel, ATL.NativeResource* pstrBemerkung, int i3, TaldeVik.CDateiObject* VSK_RECH, TaldeVik.CDateiObject* VSP_RECH, TaldeVik.CDateiObject* VSP_BEST, TaldeVik.CDateiObject* VSK_BEST, TaldeVik.CDateiObject* VST_RECH, TaldeVik.CDateiObject* VST_REPO, TaldeVik.CDateiObject* VST_BEST, TaldeVik.CDateiObject* VST_BEPO, TaldeVik.CDateiObject* VSP_BRAB, TaldeVik.CDateiObject* VSAMAZON, TaldeVik.CDateiObject* ARTIKEL, TaldeVik.CDateiObject* EAN_CODE, TaldeVik.CDateiObject* KUNDEN, TaldeVik.CDateiObject* OR_ARTIK, TaldeVik.CDateiObject* OR_ARTGR, TaldeVik.CDateiObject* AUSW001, TaldeVik.CDateiObject* AUSW004, TaldeVik.CDateiObject* AUSWARTIKEL, TaldeVik.CDateiObject* AUSWKUNDEN)
		{
			string strBemerkung = pstrBemerkung == null ? null : new string((char*)pstrBemerkung);
			return druckeRechnung(Feld(VSK_RECH, "RECHNR"), string.Empty, bLaufZettel ? 0 : 1, true, strBemerkung, null, bDruckImStapel);
		}

		// A field of the record a native caller's table stands on.
		private unsafe static string Feld(TaldeVik.CDateiObject* db, string strFeld) => db == null ? "" : CodeBase.f4str(CodeBase.d4field(db->dat, strFeld)).Trim();

		/// <summary>
		/// The second invoice per branch (Master24): one print of the invoice per branch that
		/// delivers lines of it, each with only that branch's lines.
		/// </summary>
		public unsafe static bool druckeZweitRechnungProFil(string strRechNr, string strPersonal, bool bSofortdruck)
		{
			DBSatz r = Rechnung(strRechNr);
			if (r == null)
				return false;
			List<DBSatz> pos = Saetze("VSP_RECH", "VSP_RNP", r.GetStr("RECHNR", false), "RECHNR");
			List<DBSatz> best = Saetze("VSP_BEST", "VSP_BNP", r.GetStr("BESTNR", false), "BESTNR");
			SortedList<string, List<DBSatz>> proFil = new SortedList<string, List<DBSatz>>();
			foreach (DBSatz p in pos)
			{
				DBSatz b = best.Find(x => x.GetStr("POS", false) == p.GetStr("POS", false));
				string strFil = b == null ? "" : b.GetTrim("FILIALE", false);
				if (!proFil.ContainsKey(strFil))
					proFil.Add(strFil, new List<DBSatz>());
				proFil[strFil].Add(p);
			}
			bool bOk = proFil.Count > 0;
			foreach (KeyValuePair<string, List<DBSatz>> kv in proFil)
				bOk &= DruckeDokument("VersandRechnung2", "Rechnung " + r.GetTrim("RECHNR", false) + " Filiale " + kv.Key, r, kv.Value, Texte("VST_RECH", "VST_RECH", r.GetStr("RECHNR", false), "RECHNR"), Printer4Rechnung2, bSofortdruck, null, null);
			return bOk;
		}

		public unsafe static bool druckeRechnungen(string[] vStrRechNr, bool bSofortdruck, MiroRo.DrareFen.AI_VersandBestellung.SVersandDokuFilter p2)
		{
			bool bOk = vStrRechNr != null && vStrRechNr.Length > 0;
			foreach (string s in vStrRechNr ?? new string[0])
				bOk &= druckeRechnung(s, string.Empty, 1, bSofortdruck, null, null, false);
			return bOk;
		}

		public unsafe static bool druckeBestellungen(string[] vBestellungen, string strPersonal, bool bSofortdruck, bool bRefresh, MiroRo.DrareFen.AI_VersandBestellung.SVersandDokuFilter filter)
		{
			bool bOk = vBestellungen != null && vBestellungen.Length > 0;
			foreach (string strBestNr in vBestellungen ?? new string[0])
			{
				DBSatz kopf = new DBSatz("VSK_BEST");
				if (!LadeKopf(kopf, strBestNr))
				{
					bOk = false;
					continue;
				}
				bOk &= DruckeDokument("VersandBestellung", "Bestellung " + kopf.GetTrim("BESTNR", false), kopf, Saetze("VSP_BEST", "VSP_BNP", kopf.GetStr("BESTNR", false), "BESTNR"), Texte("VST_BEST", "VST_BEST", kopf.GetStr("BESTNR", false), "BESTNR"), Printer4Bestellung, bSofortdruck, null, null);
			}
			return bOk;
		}

		/// <summary>
		/// Prints a delivery note and marks it printed (STATUS_LIEF_GEDRUCKT, DRUCKDAT); with bPDF
		/// into its PDF (getPDFFilePathLief), which DZVholeDokumente hands on.
		/// </summary>
		public unsafe static bool druckeLieferschein(string strLiefNr, string strPersonal, bool bSofortdruck, bool bPDF)
		{
			List<DBSatz> k = Saetze("VSK_LIEF", "VSK_LN", Schluessel(strLiefNr, FeldLaenge("VSK_LIEF", "LIEFNR")), "LIEFNR");
			if (k.Count == 0)
				return false;
			DBSatz l = k[0];
			if (!DruckeDokument("VersandLieferschein", "Lieferschein " + l.GetTrim("LIEFNR", false), l, Saetze("VSP_LIEF", "VSP_LNP", l.GetStr("LIEFNR", false), "LIEFNR"), Texte("VST_LIEF", "VST_LIEF", l.GetStr("LIEFNR", false), "LIEFNR"), Printer4Lieferschein, bSofortdruck, bPDF ? getPDFFilePathLief(l.GetTrim("LIEFNR", false)) : null, null))
				return false;
			l.Set("STATUS", STATUS_LIEF_GEDRUCKT, false);
			l.Set("DRUCKDAT", DateTime.Today, false);
			return l.Schreibe();
		}

		/// <summary>
		/// Prints a credit note of an order (VSK_GUTS/VSP_GUTS by order and running number); iTyp
		/// is its kind (VSK_GUTS.TYP).
		/// </summary>
		public unsafe static bool druckeGutschrift(int iTyp, string strBestNr, string strLfdNr, string strPersonal, bool bSofortdruck, bool bRefresh)
		{
			DBSatz g = Saetze("VSK_GUTS", "VSK_GNP", strBestNr + (strLfdNr ?? ""), "BESTNR", "GUTSNR").Find(x => iTyp <= 0 || x.GetInt("TYP", false) == iTyp);
			if (g == null)
				return false;
			return DruckeDokument("VersandGutschrift", "Gutschrift " + g.GetTrim("GUTSNR", false), g, Saetze("VSP_GUTS", "VSP_GNP", g.GetStr("BESTNR", false) + g.GetStr("GUTSNR", false), "BESTNR", "GUTSNR"), new List<DBSatz>(), Printer4Gutschrift, bSofortdruck, null, null);
		}

		/// <summary>
		/// The credit notes vStrGutsNr, each given as order number and running number.
		/// </summary>
		public unsafe static bool druckeGutschriften(int iTyp, string[] vStrGutsNr, bool bSofortdruck, MiroRo.DrareFen.AI_VersandBestellung.SVersandDokuFilter p3)
		{
			int iLen = FeldLaenge("VSK_GUTS", "BESTNR");
			bool bOk = vStrGutsNr != null && vStrGutsNr.Length > 0;
			foreach (string s in vStrGutsNr ?? new string[0])
				bOk &= s.Length > iLen && druckeGutschrift(iTyp, s.Substring(0, iLen), s.Substring(iLen), string.Empty, bSofortdruck, false);
			return bOk;
		}

		/// <summary>
		/// The selection's invoice or delivery note (AUSW001 at its record, with its AUSWNR): the
		/// order of the selection gets an invoice or delivery note, written into strTempDir as PDF.
		/// </summary>
		public unsafe static bool erzeugeRechnungsAUSW(TaldeVik.CDateiObject* AUSW001, NativeResource* strTempDir, bool bRechnung)
		{
			string strBestNr = Feld(AUSW001, "BESTNR");
			string strDir = strTempDir == null ? AI_DruckBasis.getTmpDir() : new string((char*)strTempDir);
			using (AI_VersandBestellungCS best = new AI_VersandBestellungCS(strBestNr))
			{
				if (!best.IstPersistent())
					return false;
				if (bRechnung)
				{
					string strRechNr = best.erzeugeRechnung(false, true, null);
					return strRechNr.Length > 0 && druckeRechnung(strRechNr, string.Empty, 1, true, null, Path.Combine(strDir, getPDFFileNameRech(strRechNr)), false);
				}
				string strLiefNr = best.erzeugeLieferschein(null);
				return strLiefNr.Length > 0 && druckeLieferschein(strLiefNr, string.Empty, true, false);
			}
		}

		#endregion

		#region Paketdienste

		/// <summary>
		/// The carrier data of an invoice (or order) as a line of the carrier's import file
		/// ([Versand] ExportPfad<carrier> in the application INI, else the temp folder): id (DHL 0,
		/// DPD 1, UPS 2, DHL GKP 4), reference, addressee, street, post code, town, country,
		/// weight and invoice sum, separated by ';'.
		/// </summary>
		public unsafe static bool pollDHL_DPD_UPS(string strRechNr, bool bAusRechnung, int i2)
		{
			DBSatz kopf = bAusRechnung ? Rechnung(strRechNr) : null;
			if (!bAusRechnung)
			{
				kopf = new DBSatz("VSK_BEST");
				if (!LadeKopf(kopf, strRechNr))
					return false;
			}
			if (kopf == null)
				return false;
			List<DBSatz> pos = bAusRechnung ? Saetze("VSP_RECH", "VSP_RNP", kopf.GetStr("RECHNR", false), "RECHNR") : Saetze("VSP_BEST", "VSP_BNP", kopf.GetStr("BESTNR", false), "BESTNR");
			double dSumme = 0.0;
			foreach (DBSatz p in pos)
				dSumme += p.GetDouble("GESAMT", false);
			dSumme += kopf.GetDouble("VS_BETRAG", false);
			return SchreibePaketdienst(kopf, dSumme, 0.0, i2);
		}

		public unsafe static bool pollDHL_DPD_UPS(TaldeVik.CDateiObject* VSK_RECH, CAI_Kunde* pKunde, double dRechSum, double dGewicht, bool bAusRechnung, int idhl, NativeResource* strFiliale)
		{
			DBSatz r = Rechnung(Feld(VSK_RECH, "RECHNR"));
			return r != null && SchreibePaketdienst(r, dRechSum, dGewicht, idhl);
		}

		private static bool SchreibePaketdienst(DBSatz kopf, double dSumme, double dGewicht, int iDienst)
		{
			string[] namen = { "DHL", "DPD", "UPS", "", "DHLGKP" };
			string strDienst = iDienst >= 0 && iDienst < namen.Length ? namen[iDienst] : iDienst.ToString();
			string strDir = MiroRoNET.GetIniApp("Versand", "ExportPfad" + strDienst, "").Trim();
			if (strDir.Length == 0)
				strDir = AI_DruckBasis.getTmpDir();
			Directory.CreateDirectory(strDir);
			Kunden.AI_Kunde.STRUCT_BV bv;
			Kunden.AI_Kunde.STRUCT_DSGVO ds;
			string[] a;
			using (Kunden.AI_Kunde k = Kunde(kopf.GetTrim("BESTNR", false), kopf.GetTrim("MANDANT", false), kopf.GetTrim("KUND_NR", false), out bv, out ds))
			{
				if (k == null)
					return false;
				bool bL = kopf.GetTrim("LIEFERADR", false) == "J" && k.getName1L().Trim().Length > 0;
				a = bL ? new[] { k.getName1L(), k.getName2L(), k.getStrasseL(), k.getPLZL(), k.getOrtL(), k.getLandL() }
					: new[] { k.getName1(), k.getName2(), k.getStrasse(), k.getPLZ(), k.getOrt(), k.getLand() };
			}
			string strRef = kopf.GetTrim("RECHNR", false).Length > 0 ? kopf.GetTrim("RECHNR", false) : kopf.GetTrim("BESTNR", false);
			string strZeile = string.Join(";", new[] { iDienst.ToString(), strRef, (a[0] + " " + a[1]).Trim(), a[2].Trim(), a[3].Trim(), a[4].Trim(), a[5].Trim(),
				dGewicht.ToString("0.00", CultureInfo.InvariantCulture), dSumme.ToString("0.00", CultureInfo.InvariantCulture) });
			File.AppendAllText(Path.Combine(strDir, strDienst + "_EXPORT.TXT"), strZeile + "\r\n", Encoding.GetEncoding(1252));
			return true;
		}

		public unsafe static bool exportiereRechnungZuPaketDienst(string strRechNr, int i1)
		{
			DBSatz r = Rechnung(strRechNr);
			if (r == null)
				return false;
			AI_VersandParam.Versandart vsart = AI_VersandParam.getVersandart(r.GetInt("VS_KOSTEN", false));
			int iDienst = vsart.m_iPaketdienst == AI_VersandParam.Versandart.s_iDPD ? 1 : vsart.m_iPaketdienst == AI_VersandParam.Versandart.s_iUPS ? 2 : vsart.m_iPaketdienst == AI_VersandParam.Versandart.s_iDHLGKP ? 4 : 0;
			bool bOk = true;
			for (int i = 0; i < Math.Max(1, i1); i++)
				bOk &= pollDHL_DPD_UPS(strRechNr, true, iDienst);
			return bOk;
		}

		/// <summary>
		/// Takes the tracking numbers the carrier program wrote back (the file
		/// [Versand] ReimportPfad<carrier>\<carrier>_REIMPORT.TXT: reference;tracking number per
		/// line) into VS_IDENT and renames the file when done.
		/// </summary>
		public unsafe static bool reimportDHL(bool bGKP) => Reimport(bGKP ? "DHLGKP" : "DHL", AI_VersandParam.Versandart.s_iDHL);
		public unsafe static void reimportDPD() => Reimport("DPD", AI_VersandParam.Versandart.s_iDPD);

		private static bool Reimport(string strDienst, int iVersender)
		{
			string strDir = MiroRoNET.GetIniApp("Versand", "ReimportPfad" + strDienst, "").Trim();
			string strDatei = Path.Combine(strDir.Length > 0 ? strDir : AI_DruckBasis.getTmpDir(), strDienst + "_REIMPORT.TXT");
			if (!File.Exists(strDatei))
				return false;
			using (DBDatei id = DBSatz.Oeffne("VS_IDENT"))
			{
				foreach (string z in File.ReadAllLines(strDatei, Encoding.GetEncoding(1252)))
				{
					string[] t = z.Split(';');
					if (t.Length < 2 || t[1].Trim().Length == 0)
						continue;
					if (id.NeuAppend() != DBCode.__r4success || !id.HISLock())
						return false;
					id.Put("REF_TYP", "R");
					id.Put("REFERENZNR", t[0].Trim());
					id.Put("IDENTCODE", t[1].Trim());
					id.Put("VERSENDER", iVersender);
					id.flush();
					id.unlock();
				}
			}
			File.Move(strDatei, strDatei + "." + DateTime.Now.ToString("yyyyMMddHHmmss"));
			return true;
		}

		#endregion

		#region FiBu (DATEV)

		public unsafe static bool exportiereRechnungsdaten(System.DateTime dtVon, System.DateTime dtBis, bool bNurNeue, bool bNurGutschFuerExpRech, string strZielDVZ, string strFirma, object p6) =>
			exportiereRechnungsdaten(dtVon, dtBis, bNurNeue, bNurGutschFuerExpRech, strZielDVZ, strFirma, (string[])p6);

		/// <summary>
		/// Writes the invoices (and cancellations) of the period, of the company's branches or the
		/// given shops, as a DATEV booking file into strZielDVZ (DATEV_VERSAND_yyyyMMdd.CSV): one
		/// line for the goods per invoice, one for the shipping costs; the invoices get their FiBu
		/// date (FIBUDAT). bNurNeue takes only invoices without one.
		/// </summary>
		public unsafe static bool exportiereRechnungsdaten(System.DateTime dtVon, System.DateTime dtBis, bool bNurNeue, bool bNurGutschFuerExpRech, string strZielDVZ, string Empty, string[] vStrShops)
		{
			Directory.CreateDirectory(strZielDVZ);
			string strDatei = Path.Combine(strZielDVZ, "DATEV_VERSAND_" + DateTime.Now.ToString("yyyyMMdd") + ".CSV");
			if (s_slKundNr == null)
				s_slKundNr = new SortedList();
			using (DBDatei vskRech = DBSatz.Oeffne("VSK_RECH"))
			using (DBDatei vskBest = Tabelle("VSK_BEST", "VSK_BN"))
			using (StreamWriter fs = new StreamWriter(strDatei, false, Encoding.GetEncoding(1252)))
			{
				fs.WriteLine("Umsatz;Soll/Haben;Konto;Gegenkonto;Belegdatum;Belegfeld1;Kostenstelle;Buchungstext");
				vskRech.select();
				for (int rc = vskRech.HISTop(); rc == DBCode.__r4success && !vskRech.eof(); rc = vskRech.HISSkip(1, true))
				{
					DateTime dt = vskRech.GetDatum("RECHDAT");
					if (dt < dtVon.Date || dt > dtBis.Date)
						continue;
					if (bNurNeue && vskRech.GetDatum("FIBUDAT") != DateTime.MinValue)
						continue;
					string strBestNr = vskRech.GetTrim("BESTNR");
					if (vskBest.HISSeek(strBestNr, true) != DBCode.__r4success)
						continue;
					string strShop = vskBest.GetTrim("ISHOPNR");
					if (vStrShops != null && vStrShops.Length > 0 && Array.FindIndex(vStrShops, s => DBSatz.GleicheNr(s, strShop)) < 0)
						continue;
					if (Empty != null && Empty.Trim().Length > 0)
					{
						Basisdaten.AI_Filiale fil = Basisdaten.AI_Filiale.getObject(vskBest.GetTrim("VERKFIL"));
						if (!fil.istGueltig() || !DBSatz.GleicheNr(fil.getFirma(), Empty))
							continue;
					}
					string strRechNr = vskRech.GetTrim("RECHNR");
					if (!schreibeRechnung(fs, vskRech, vskRech.GetInt("STATUS") == STATUS_RECH_STORNIERT ? 2 : 1, false, vskBest, strRechNr, 0.0, 0.0, false, 0.0))
						return false;
					schreibeAnzahlungAlsGutschrift(fs, vskRech, vskBest, strRechNr, strBestNr);
					if (vskRech.HISLock())
					{
						vskRech.PutDatum("FIBUDAT", DateTime.Today);
						vskRech.flush();
						vskRech.unlock();
					}
				}
			}
			return true;
		}

		/// <summary>
		/// One invoice (iArt 1), cancellation (2) or down payment as credit (4, amounts given) in the
		/// DATEV file: revenue of the lines and, separately, of the shipping costs.
		/// </summary>
		public unsafe static bool schreibeRechnung(System.IO.StreamWriter fs, TaldeVik.DBDatei VSK_RECH, int iArt, bool bRefresh, TaldeVik.DBDatei VSK_BEST, string strRechNr, double dBetrag, double dBetragNetto, bool bRefresh8, double d9)
		{
			AI_DrareFen pShop = null;
			try
			{
				int iShop;
				if (int.TryParse(VSK_BEST.GetTrim("ISHOPNR"), out iShop))
					pShop = new AI_DrareFen(iShop);
				string strKst = getDATEVKst(VSK_RECH, pShop);
				string strGegen = getGegenKtoNr(VSK_RECH, false);
				string strSH = iArt == 1 ? "S" : "H";
				string strDat = VSK_RECH.GetDatum("RECHDAT").ToString("ddMM");
				if (iArt == 4)
				{
					fs.WriteLine(Zeile(dBetrag, "H", DATEVKtoGutschein, strGegen, strDat, strRechNr, strKst, "Anzahlung " + strRechNr));
					return true;
				}
				double dWare = 0.0;
				foreach (DBSatz p in Saetze("VSP_RECH", "VSP_RNP", VSK_RECH.GetStr("RECHNR"), "RECHNR"))
					dWare += p.GetDouble("GESAMT", false);
				fs.WriteLine(Zeile(dWare, strSH, getDatevKtoNr(VSK_RECH, false, pShop), strGegen, strDat, strRechNr, strKst, (iArt == 1 ? "Rechnung " : "Storno ") + strRechNr));
				double dVersand = VSK_RECH.GetDouble("VS_BETRAG");
				if (dVersand != 0.0)
					fs.WriteLine(Zeile(dVersand, strSH, getDatevKtoNr(VSK_RECH, true, pShop), strGegen, strDat, strRechNr, strKst, "Versandkosten " + strRechNr));
				return true;
			}
			finally
			{
				if (pShop != null)
					pShop.Dispose();
			}
		}

		private static string Zeile(double dBetrag, string strSH, string strKonto, string strGegen, string strDat, string strBeleg, string strKst, string strText) =>
			string.Join(";", new[] { dBetrag.ToString("0.00", CultureInfo.GetCultureInfo("de-DE")), strSH, (strKonto ?? "").Trim(), (strGegen ?? "").Trim(), strDat, strBeleg, (strKst ?? "").Trim(), strText });

		#endregion
	}
}
