using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TaldeVik;
using MiroRo.Misc;

namespace MiroRo.DrareFen
{
	/// <summary>
	/// The native half's order operations: insert, sale booking, status, cancelling and settling of
	/// positions, document numbers and the PDF folder.
	/// </summary>
	partial class AI_VersandBestellung
	{
		#region Anlegen

		/// <summary>
		/// Inserts an order: the header in VSK_BEST (number = shop number in three digits and a
		/// running number), its positions in VSP_BEST, texts in VST_BEST/VST_BEPO, marketplace ids
		/// in VSAMAZON and, for a customer not (yet) in the customer table, the address in
		/// VSKUNDEN. Returns the order number, or -3 (tables), -4 (unknown shop), -5 (order
		/// already imported: same shop reference or marketplace id), -1 (write failed).
		/// </summary>
		public unsafe static long insert(int lPersonal, MiroRo.Kunden.AI_Kunde Kunde, MiroRo.Kunden.AI_Kunde.STRUCT_BV bankv, int lIShopId, MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT BestKopf, MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS[] vPos, string strVerkaufsFiliale)
		{
			bool bOhneShop = BestKopf.iImportTyp == (int)IMPORTTYP.IMPORT_HISAUSWAHL || BestKopf.iImportTyp == (int)IMPORTTYP.IMPORT_KASSE_KUNDENBESTELLUNG || BestKopf.iImportTyp == (int)IMPORTTYP.IMPORT_KASSE;
			using (DBDatei vskBest = new DBDatei("VSK_BEST"))
			using (DBDatei vspBest = new DBDatei("VSP_BEST"))
			using (DBDatei vsAmazon = new DBDatei("VSAMAZON"))
			{
				if (!vskBest.isValid() || !vspBest.isValid() || !vsAmazon.isValid())
					return -3;
				string strVerkFil = strVerkaufsFiliale;
				string strWaehrung = "";
				if (!bOhneShop || lIShopId > 0)
				{
					using (AI_DrareFen shop = new AI_DrareFen(lIShopId))
					{
						if (!shop.istGueltig())
							return -4;
						if (strVerkFil == null || strVerkFil.Trim().Length == 0)
							strVerkFil = shop.getFiliale();
					}
				}
				if (strVerkFil != null && strVerkFil.Trim().Length > 0)
				{
					Basisdaten.AI_Filiale fil = Basisdaten.AI_Filiale.getObject(strVerkFil.Trim());
					if (fil.istGueltig())
						strWaehrung = fil.getWaehrung();
				}
				int iLenBest = vskBest.GetFeldLen("BESTNR");
				string strShop = lIShopId.ToString("D03");

				// Schon importiert? Shop reference or marketplace id.
				long lRef;
				if (BestKopf.strNummer != null && long.TryParse(BestKopf.strNummer.Trim(), out lRef) && lRef > 0 && !bOhneShop)
				{
					vskBest.select("VSK_BREF");
					if (vskBest.HISSeek(strShop + lRef.ToString().PadLeft(vskBest.GetFeldLen("REFSHOP") - 3, '0'), true) == DBCode.__r4success)
						return -5;
				}
				if (BestKopf.iFremdIDTyp > 0 && !string.IsNullOrEmpty(BestKopf.strFremdID))
				{
					vsAmazon.select("VSAMZFID");
					if (vsAmazon.HISSeek(BestKopf.iFremdIDTyp.ToString().PadLeft(vsAmazon.GetFeldLen("FREMDIDTYP"), '0') + BestKopf.strFremdID, true) == DBCode.__r4success)
						return -5;
				}

				string strBestNr = NaechsteNr("VSK_BEST", "BESTNR", strShop);
				if (strBestNr == null)
					return -1;
				DateTime dtJetzt = DateTime.Now;
				if (vskBest.NeuAppend() != DBCode.__r4success || !vskBest.HISLock())
					return -1;
				vskBest.Put("BESTNR", strBestNr);
				if (BestKopf.strNummer != null && long.TryParse(BestKopf.strNummer.Trim(), out lRef) && lRef > 0)
					vskBest.Put("REFSHOP", strShop + lRef.ToString().PadLeft(vskBest.GetFeldLen("REFSHOP") - 3, '0'));
				vskBest.Put("ISHOPNR", lIShopId);
				vskBest.PutDatum("BESTDAT", BestKopf.dtDatum == DateTime.MaxValue ? dtJetzt : BestKopf.dtDatum);
				vskBest.Put("ERFDAT", dtJetzt.ToString("yyyyMMdd"));
				bool bKundeGueltig = Kunde != null && Kunde.istGueltig();
				if (bKundeGueltig)
				{
					vskBest.Put("MANDANT", Kunde.getMandant());
					vskBest.Put("KUND_NR", Kunde.getNummer().Trim().PadLeft(vskBest.GetFeldLen("KUND_NR"), '0'));
				}
				vskBest.Put("VERKFIL", strVerkFil ?? "");
				vskBest.Put("WAEHRUNG", strWaehrung);
				vskBest.Put("LIEFERADR", BestKopf.bLieferanschriftVerwenden ? "J" : "N");
				vskBest.Put("ISTNACHLIE", BestKopf.bIstNachlieferung ? "J" : "N");
				vskBest.Put("NACHLIEREF", BestKopf.strNachLieRefNr ?? "");
				vskBest.Put("ZAHLART", BestKopf.iZahlungsArt);
				vskBest.Put("NACHLASS", BestKopf.dNachlass);
				vskBest.Put("NACHGRUND", BestKopf.iNachGrund);
				vskBest.Put("PROZENT", BestKopf.bProzent);
				vskBest.Put("VS_KOSTEN", BestKopf.iVersandkosten);
				vskBest.Put("VS_BETRAG", BestKopf.dVersandkosten);
				vskBest.Put("VS_ARTTEXT", AI_VersandParam.getVersandartText(BestKopf.iVersandkosten) ?? "");
				vskBest.Put("STATUS", BestKopf.iStatus);
				vskBest.Put("HERKUNFT", BestKopf.iHerkunft);
				bool bNetto = BestKopf.iImportNettoRech >= 0 ? BestKopf.iImportNettoRech > 0 : BestKopf.bNettoRech;
				vskBest.Put("NETTORECH", bNetto);
				vskBest.Put("STATUSEXPO", BestKopf.bStatusExpo);
				vskBest.Put("PLATTFORM", BestKopf.strPlattform ?? "");
				vskBest.Put("PLATSTATUS", BestKopf.strPlattformStatus ?? "");
				vskBest.Put("ORIGINLABS", BestKopf.strOriginLabels ?? "");
				vskBest.Put("ORIGINDOCS", BestKopf.strOriginDocuments ?? "");
				vskBest.Put("ORIGININVS", BestKopf.strOriginInvoices ?? "");
				vskBest.Put("ONLYONESHP", BestKopf.bOnlyOneShipping);
				vskBest.Put("PERS_NR", lPersonal.ToString());
				vskBest.Put("IDENTCODE", BestKopf.strIdentCode ?? "");
				vskBest.Put("PAY_PAID", BestKopf.iPaymentPaid);
				vskBest.Put("PAY_TRANS", BestKopf.strPaymentTransId ?? "");
				vskBest.Put("PAY_AMOUNT", BestKopf.dPaymentAmount);
				vskBest.flush();
				vskBest.unlock();

				// Texte
				SchreibeText("VST_BEST", strBestNr, null, "K", BestKopf.strBemerkung);
				SchreibeText("VST_BEST", strBestNr, null, "I", BestKopf.strBemerkungIntern);
				SchreibeText("VST_BEST", strBestNr, null, "S", BestKopf.strBemerkungBemerkung);

				// Positionen
				int iLenIArt = vspBest.GetFeldLen("IARTNR");
				for (int i = 0; i < vPos.Length; i++)
				{
					STRUC_DOKUMENT_POS p = vPos[i];
					int iPos = p.iPos > 0 ? p.iPos : i + 1;
					string strPos = PosNr(iPos);
					if (vspBest.NeuAppend() != DBCode.__r4success || !vspBest.HISLock())
						return -1;
					vspBest.Put("BESTNR", strBestNr);
					vspBest.Put("POS", strPos);
					string strIArtNr = (p.strIartNr ?? "").Trim();
					string strArtikelNr = p.strArtikelNr;
					string strGroesse = p.strGroesse;
					if (strIArtNr.Length > 0 && (strArtikelNr == null || strGroesse == null))
					{
						using (Artikel.AI_Artikel art = new Artikel.AI_Artikel(strIArtNr))
						{
							if (art.istGueltig())
							{
								if (strArtikelNr == null)
									strArtikelNr = art.getArtikel_Nr();
								string[] vGroessen = strGroesse == null ? art.getGroeBezAll() : null;
								if (vGroessen != null && p.iGroePos >= 1 && p.iGroePos <= vGroessen.Length)
									strGroesse = vGroessen[p.iGroePos - 1].Trim();
							}
						}
					}
					vspBest.Put("IARTNR", strIArtNr.Length > 0 ? strIArtNr.PadLeft(iLenIArt, '0') : "");
					vspBest.Put("ARTIKEL_NR", strArtikelNr ?? "");
					vspBest.Put("GROESSE", strGroesse ?? "");
					vspBest.Put("GROEPOS", p.iGroePos);
					vspBest.Put("BEST_MENGE", p.iMenge);
					vspBest.Put("STATUS", p.iStatus);
					vspBest.Put("PREIS", p.dPreis);
					vspBest.Put("RED_PREIS", p.dRed_Preis);
					vspBest.Put("NACHLASS", p.dNachlass);
					vspBest.Put("NACHGRUND", p.iNachGrund);
					vspBest.Put("PROZENT", p.bProzent);
					vspBest.Put("GESAMT", p.dGesamt != 0 ? p.dGesamt : p.dPreis * p.iMenge);
					vspBest.Put("MWST", p.dMwStProz == 2.2250738585072014e-308 ? new AI_Einstellungen().getUmsatzSteuer1() : p.dMwStProz);
					vspBest.Put("PERS_NR", p.strPersNr ?? lPersonal.ToString());
					vspBest.Put("FILIALE", p.strFiliale ?? "");
					vspBest.flush();
					vspBest.unlock();

					SchreibeText("VST_BEPO", strBestNr, strPos, "B", p.strBezeichnung);
					SchreibeText("VST_BEPO", strBestNr, strPos, "K", p.strZusatzText);
					SchreibeText("VST_BEPO", strBestNr, strPos, "I", p.strZusatzTextIntern);

					if (BestKopf.iFremdIDTyp > 0 || !string.IsNullOrEmpty(p.strFremdID) || !string.IsNullOrEmpty(p.strQBLineID))
					{
						if (vsAmazon.NeuAppend() != DBCode.__r4success || !vsAmazon.HISLock())
							return -1;
						vsAmazon.Put("BESTNR", strBestNr);
						vsAmazon.Put("BESTPOS", strPos);
						vsAmazon.Put("FREMDIDTYP", BestKopf.iFremdIDTyp.ToString().PadLeft(vsAmazon.GetFeldLen("FREMDIDTYP"), '0'));
						vsAmazon.Put("FREMDID", BestKopf.strFremdID ?? "");
						vsAmazon.Put("FREMDID2", BestKopf.strFremdID2 ?? "");
						vsAmazon.Put("FREMDID3", BestKopf.strFremdID3 ?? "");
						vsAmazon.Put("FREMDIDPOS", p.strFremdID ?? "");
						vsAmazon.Put("FREMDID2PS", p.strFremdID2 ?? "");
						vsAmazon.Put("FREMDID3PS", p.strFremdID3 ?? "");
						vsAmazon.Put("QB_LINEID", p.strQBLineID ?? "");
						vsAmazon.Put("LABELADDID", BestKopf.strLabelAdditionId ?? "");
						vsAmazon.flush();
						vsAmazon.unlock();
					}
				}

				if (!bKundeGueltig && Kunde != null)
				{
					using (DBDatei vsKunden = new DBDatei("VSKUNDEN"))
					{
						if (!vsKunden.isValid() || vsKunden.NeuAppend() != DBCode.__r4success || !vsKunden.HISLock())
							return -1;
						vsKunden.Put("BESTNR", strBestNr);
						if (BestKopf.strKundennummer != null && BestKopf.strKundennummer.Length > 0)
							vsKunden.Put("REFSHOP", BestKopf.strKundennummer);
						schreibeVSKUNDEN(Kunde, bankv, vsKunden, BestKopf);
						vsKunden.flush();
						vsKunden.unlock();
					}
				}
				using (AI_VersandBestellung best = new AI_VersandBestellung(strBestNr))
					best.aktualisiereBestStatus(true);
				return Convert.ToInt64(strBestNr);
			}
		}

		private static void SchreibeText(string strTabelle, string strBestNr, string strPos, string strTyp, string strText)
		{
			if (strText == null || strText.Trim().Length == 0)
				return;
			using (DBDatei db = DBSatz.Oeffne(strTabelle))
			{
				if (db.NeuAppend() != DBCode.__r4success || !db.HISLock())
					return;
				db.Put("BESTNR", strBestNr);
				if (strPos != null)
					db.Put("POS", strPos);
				db.Put("TYP", strTyp);
				db.Put("TEXT", strText.Trim());
				db.flush();
				db.unlock();
			}
		}

		#endregion

		#region Status

		/// <summary>
		/// The order status from its positions: cancelled or returned when all are, else shipped,
		/// in processing, ready to ship, each complete or partial over the positions still to be
		/// delivered (neither cancelled nor no longer deliverable).
		/// </summary>
		public unsafe int berechneBestStatus(bool bRefresh)
		{
			List<DBSatz> pos = Positionen();
			if (pos.Count == 0)
				return STATUS_BEST_NULL;
			List<int> st = pos.ConvertAll(p => p.GetInt("STATUS", false));
			if (st.TrueForAll(s => s == STATUS_BESTPOS_STORNIERT))
				return STATUS_BEST_VOLLSTAENDIG_STORNIERT;
			if (st.TrueForAll(s => s == STATUS_BESTPOS_RETOURNIERT || s == STATUS_BESTPOS_STORNIERT))
				return STATUS_BEST_VOLLSTAENDIG_RETOURNIERT;
			List<int> offen = st.FindAll(s => s != STATUS_BESTPOS_STORNIERT && s != STATUS_BESTPOS_NICHTMEHR_LIEFERBAR);
			if (offen.Count == 0)
				return STATUS_BEST_VOLLSTAENDIG_STORNIERT;
			Predicate<int> versandt = s => s == STATUS_BESTPOS_VERSANDT || s == STATUS_BESTPOS_RETOURNIERT || s == STATUS_BESTPOS_TEILWEISE_RETOURNIERT;
			if (offen.TrueForAll(versandt))
				return STATUS_BEST_VOLLSTAENDIG_VERSANDT;
			if (offen.Exists(versandt))
				return STATUS_BEST_TEILWEISE_VERSANDT;
			if (offen.TrueForAll(s => s == STATUS_BESTPOS_INBERABEITUNG))
				return STATUS_BEST_VOLLSTAENDIG_INBEARBEITUNG;
			if (offen.Exists(s => s == STATUS_BESTPOS_INBERABEITUNG))
				return STATUS_BEST_TEILWEISE_INBERABEITUNG;
			if (offen.TrueForAll(s => s == STATUS_BESTPOS_LIEFERBAR))
				return STATUS_BEST_VOLLSTAENDIG_VERSANDFERTIG;
			if (offen.Exists(s => s == STATUS_BESTPOS_LIEFERBAR))
				return STATUS_BEST_TEILWEISE_VERSANDFERTIG;
			return STATUS_BEST_NICHT_VERSANDFERTIG;
		}

		/// <summary>
		/// Computes the order status and writes it into the header; returns it.
		/// </summary>
		public unsafe int aktualisiereBestStatus(bool bRefresh)
		{
			if (!IstPersistent(bRefresh))
				return STATUS_BEST_NULL;
			int iStatus = berechneBestStatus(bRefresh);
			if (getStatus(false) != iStatus)
				setStatus(iStatus, true);
			return iStatus;
		}

		#endregion

		#region Positionen

		// The position's record (VSP_BEST) with its number as the table keeps it.
		private DBSatz PositionOderFehler(string strPos)
		{
			if (!IstPersistent(false))
				return null;
			return Position(strPos);
		}

		/// <summary>
		/// Books the sale of a position ("" or null: of every position that is not yet booked):
		/// with iBuchungsStufe VERKAUF_GEBUCHT each piece becomes a sale (AI_Verkauf) in the
		/// position's branch (else the selling branch), linked in VSP_BVKA; lower stages only mark
		/// the position (GEBUCHTANZ stays). The position keeps the booked quantity and date.
		/// </summary>
		public unsafe bool bucheVerkaeufe(string strPos, int iBuchungsStufe, System.DateTime dt)
		{
			if (!IstPersistent(false))
				return false;
			List<DBSatz> pos = Positionen();
			if (strPos != null && strPos.Trim().Length > 0)
				pos = pos.FindAll(p => p.GetStr("POS", false) == Schluessel(strPos, 3));
			if (pos.Count == 0)
				return false;
			bool bOk = true;
			foreach (DBSatz p in pos)
			{
				int iOffen = p.GetInt("BEST_MENGE", false) - p.GetInt("GEBUCHTANZ", false);
				if (iOffen <= 0)
					continue;
				if (iBuchungsStufe == VERKAUF_GEBUCHT)
				{
					string strFil = p.GetTrim("FILIALE", false);
					if (strFil.Length == 0)
						strFil = getVerkFil();
					for (int i = 0; i < iOffen; i++)
					{
						Verkauf.AI_Verkauf.VERKAUF vk = new Verkauf.AI_Verkauf.VERKAUF();
						vk.m_strIArtNr = p.GetTrim("IARTNR", false);
						vk.m_iGrosseInGG = p.GetInt("GROEPOS", false);
						vk.m_dtDatumZeit = dt;
						vk.m_strFiliale = strFil;
						vk.m_dPreis = p.GetInt("BEST_MENGE", false) > 0 ? p.GetDouble("GESAMT", false) / p.GetInt("BEST_MENGE", false) : p.GetDouble("PREIS", false);
						vk.m_dAktivPreis = p.GetDouble("PREIS", false);
						vk.m_dSollPreis = p.GetDouble("PREIS", false);
						vk.m_strPersNr = p.GetTrim("PERS_NR", false);
						vk.m_strKundNr = getKundNr();
						vk.m_vRabatte = new List<Verkauf.AI_Verkauf.VERKAUF_RABATT>();
						string strVerkId;
						using (Verkauf.AI_Verkauf verkauf = new Verkauf.AI_Verkauf())
							strVerkId = verkauf.durchfuehren(vk);
						if (string.IsNullOrEmpty(strVerkId))
						{
							bOk = false;
							break;
						}
						using (DBDatei bvka = DBSatz.Oeffne("VSP_BVKA"))
						{
							if (bvka.NeuAppend() != DBCode.__r4success || !bvka.HISLock())
								return false;
							bvka.Put("BESTNR", getBestNr());
							bvka.Put("POS", p.GetStr("POS", false));
							bvka.Put("VERKID", strVerkId);
							bvka.flush();
							bvka.unlock();
						}
						p.Set("GEBUCHTANZ", p.GetInt("GEBUCHTANZ", false) + 1, false);
					}
				}
				p.Set("VKDATUM", dt, false);
				p.Set("VKHAUSWAER", p.GetDouble("GESAMT", false), false);
				if (!p.Schreibe())
					bOk = false;
			}
			return bOk;
		}

		/// <summary>
		/// Sets a position to "goods receipt expected" with the branch and the expected decade.
		/// </summary>
		public unsafe bool setPosWEErwartet(string strPos, string strFil, string strDekade, string strMonat, string strJahr, string strAufNrInt, string strLiefNr)
		{
			DBSatz p = PositionOderFehler(strPos);
			if (p == null)
				return false;
			p.Set("STATUS", STATUS_BESTPOS_WARENEINGANG_ERWARTET, false);
			p.Set("FILIALE", strFil ?? "", false);
			p.Set("WE_DEKADE", strDekade ?? "", false);
			p.Set("WE_MONAT", strMonat ?? "", false);
			p.Set("WE_JAHR", strJahr ?? "", false);
			p.Set("AUFNR_INT", strAufNrInt ?? "", false);
			if (strLiefNr != null && strLiefNr.Length > 0)
				p.Set("LIEFNR", strLiefNr, false);
			return p.Schreibe();
		}

		/// <summary>
		/// Cancels the order: every position that is not shipped yet (bNurOffene), or every
		/// position, is cancelled; returns the number of cancelled positions.
		/// </summary>
		public unsafe int storniere(bool bNurOffene, string strPersonal, int iEtiDruck, bool bRefresh)
		{
			int n = 0;
			foreach (DBSatz p in Positionen())
			{
				int iStatus = p.GetInt("STATUS", false);
				if (iStatus == STATUS_BESTPOS_STORNIERT || iStatus == STATUS_BESTPOS_RETOURNIERT)
					continue;
				if (bNurOffene && (iStatus == STATUS_BESTPOS_VERSANDT || iStatus == STATUS_BESTPOS_TEILWEISE_RETOURNIERT || iStatus == STATUS_BESTPOS_INBERABEITUNG))
					continue;
				if (stornierePosition(2, p.GetStr("POS", false), strPersonal, int.MaxValue, iEtiDruck))
					n++;
			}
			aktualisiereBestStatus(true);
			return n;
		}

		public unsafe bool stornierePosition(string strPos, string strPersonal, int MaxValue) => stornierePosition(strPos, strPersonal, MaxValue, 0);
		public unsafe bool stornierePosition(int iPos, string strPersonal, int MaxValue) => stornierePosition(PosNr(iPos), strPersonal, MaxValue, 0);

		/// <summary>
		/// Takes back menge pieces of a position (int.MaxValue: all): a shipped position is
		/// returned (RETOUR_ANZ; returned or partly returned), any other is cancelled. Booked sales
		/// of those pieces are cancelled; isrueckgabe (the return label print) needs no table.
		/// </summary>
		public unsafe bool stornierePosition(string strPos, string strPersonal, int menge, int isrueckgabe)
		{
			DBSatz p = PositionOderFehler(strPos);
			if (p == null)
				return false;
			int iStatus = p.GetInt("STATUS", false);
			return NimmZurueck(p, iStatus == STATUS_BESTPOS_VERSANDT || iStatus == STATUS_BESTPOS_TEILWEISE_RETOURNIERT, menge);
		}

		/// <summary>
		/// As above with the kind given: 2 cancels the pieces (update's "S" lines), any other kind
		/// takes them back as the four-argument form does. A cancel of part of the quantity lowers
		/// the ordered quantity; the rest of the position stays as it is.
		/// </summary>
		public unsafe bool stornierePosition(int iArt, string strPos, string strPersonal, int menge, int rueckgabe)
		{
			DBSatz p = PositionOderFehler(strPos);
			if (p == null)
				return false;
			if (iArt != 2)
				return stornierePosition(strPos, strPersonal, menge, rueckgabe);
			return NimmZurueck(p, false, menge);
		}

		/// <summary>
		/// Returns (bRetoure) or cancels up to menge pieces of the position; booked sales of them
		/// are cancelled.
		/// </summary>
		private bool NimmZurueck(DBSatz p, bool bRetoure, int menge)
		{
			int iMenge = p.GetInt("BEST_MENGE", false);
			int iRetour = p.GetInt("RETOUR_ANZ", false);
			int iAnz = Math.Min(menge, iMenge - iRetour);
			if (iAnz <= 0)
				return false;
			StornoVerkaeufe(p, iAnz);
			if (bRetoure)
			{
				iRetour += iAnz;
				p.Set("RETOUR_ANZ", iRetour, false);
				p.Set("STATUS", iRetour >= iMenge ? STATUS_BESTPOS_RETOURNIERT : STATUS_BESTPOS_TEILWEISE_RETOURNIERT, false);
			}
			else if (iAnz >= iMenge - iRetour)
				p.Set("STATUS", STATUS_BESTPOS_STORNIERT, false);
			else
			{
				double dStueck = iMenge > 0 ? p.GetDouble("GESAMT", false) / iMenge : 0.0;
				p.Set("BEST_MENGE", iMenge - iAnz, false);
				p.Set("GESAMT", Module1.AIRoundFrac(dStueck * (iMenge - iAnz), 2), false);
			}
			return p.Schreibe();
		}

		/// <summary>
		/// Cancels up to iAnz booked sales of the position (the newest first) and lowers its booked
		/// quantity.
		/// </summary>
		private void StornoVerkaeufe(DBSatz p, int iAnz)
		{
			if (p.GetInt("GEBUCHTANZ", false) <= 0)
				return;
			List<DBSatz> vk = Saetze("VSP_BVKA", "VSP_BVKA", getBestNr() + p.GetStr("POS", false), "BESTNR", "POS").FindAll(b => b.GetTrim("VERKID", false).Length > 0 && b.GetTrim("RCKID", false).Length == 0);
			for (int i = vk.Count - 1; i >= 0 && iAnz > 0; i--, iAnz--)
			{
				long lId;
				if (!long.TryParse(vk[i].GetTrim("VERKID", false), out lId))
					continue;
				using (Verkauf.AI_Verkauf verkauf = new Verkauf.AI_Verkauf(lId))
				{
					if (verkauf.istGueltig() && verkauf.stornieren())
					{
						vk[i].Set("RCKID", "S", true);
						p.Set("GEBUCHTANZ", Math.Max(0, p.GetInt("GEBUCHTANZ", false) - 1), false);
					}
				}
			}
		}

		/// <summary>
		/// Takes back pieces of a position through a branch (OR mode): the branch filialeNr becomes
		/// the position's branch, then as stornierePosition.
		/// </summary>
		public unsafe bool stornierePositionOR(string filialeNr, int i1, string str2, int menge, int isrueckgabe)
		{
			DBSatz p = PositionOderFehler(PosNr(i1));
			if (p == null)
				return false;
			if (filialeNr != null && filialeNr.Trim().Length > 0)
				p.Set("FILIALE", filialeNr.Trim(), false);
			return stornierePosition(PosNr(i1), str2, menge, isrueckgabe);
		}

		public bool stornierePositionOR(int iPos, string strPersonal, int menge) => stornierePositionOR(string.Empty, iPos, strPersonal, menge, 0);

		/// <summary>
		/// Settles a position: sold (shipped, its open sales booked) or not (no longer
		/// deliverable).
		/// </summary>
		public unsafe bool erledigePos(bool bVerkauft, string strPos, int MaxValue)
		{
			DBSatz p = PositionOderFehler(strPos);
			if (p == null)
				return false;
			if (bVerkauft)
			{
				if (!bucheVerkaeufe(strPos, VERKAUF_GEBUCHT, DateTime.Now))
					return false;
				p.Aktualisiere();
				p.Set("STATUS", STATUS_BESTPOS_VERSANDT, false);
				p.Set("LIEFDAT", DateTime.Today, false);
			}
			else
				p.Set("STATUS", STATUS_BESTPOS_NICHTMEHR_LIEFERBAR, false);
			return p.Schreibe();
		}
		public unsafe bool erledigePos(bool bVerkauft, int iPos, int MaxValue) => erledigePos(bVerkauft, PosNr(iPos), MaxValue);

		/// <summary>
		/// Undoes erledigePos: a settled position becomes deliverable again, its sales cancelled.
		/// </summary>
		public unsafe bool storniereErledigePos(string strPos, int MaxValue)
		{
			DBSatz p = PositionOderFehler(strPos);
			if (p == null)
				return false;
			int iStatus = p.GetInt("STATUS", false);
			if (iStatus != STATUS_BESTPOS_VERSANDT && iStatus != STATUS_BESTPOS_NICHTMEHR_LIEFERBAR)
				return false;
			StornoVerkaeufe(p, Math.Min(MaxValue, p.GetInt("GEBUCHTANZ", false)));
			p.Set("STATUS", STATUS_BESTPOS_LIEFERBAR, false);
			p.Set("LIEFDAT", DateTime.MinValue, false);
			return p.Schreibe();
		}
		public unsafe bool storniereErledigePos(int iPos, int MaxValue) => storniereErledigePos(PosNr(iPos), MaxValue);

		#endregion

		#region Rechnungen stornieren, Nummern

		/// <summary>
		/// Cancels an invoice of this order: the invoice and its lines get STATUS_RECH_STORNIERT,
		/// the order positions on it are released (no invoice, deliverable again, their sales
		/// cancelled).
		/// </summary>
		public bool storniereRechnung(string strRechNr, string strGrund)
		{
			DBSatz r = Rechnung(strRechNr);
			if (r == null || r.GetTrim("BESTNR", false) != getBestNr().Trim() || r.GetInt("STATUS", false) == STATUS_RECH_STORNIERT)
				return false;
			foreach (DBSatz rp in Saetze("VSP_RECH", "VSP_RNP", r.GetStr("RECHNR", false), "RECHNR"))
				if (!storniereRechnungPos(rp))
					return false;
			r.Set("STATUS", STATUS_RECH_STORNIERT, false);
			r.Set("STORNOGRND", strGrund ?? "", false);
			bool bOk = r.Schreibe();
			aktualisiereBestStatus(true);
			return bOk;
		}

		/// <summary>
		/// Cancels one line of an invoice and releases its order position.
		/// </summary>
		public bool storniereRechnungPos(string strRechNr, string strPos)
		{
			DBSatz r = Rechnung(strRechNr);
			if (r == null)
				return false;
			DBSatz rp = Saetze("VSP_RECH", "VSP_RNP", r.GetStr("RECHNR", false) + Schluessel(strPos, 3), "RECHNR", "POS").Find(x => x.GetInt("STATUS", false) != STATUS_RECH_STORNIERT);
			if (rp == null || !storniereRechnungPos(rp))
				return false;
			aktualisiereBestStatus(true);
			return true;
		}

		private bool storniereRechnungPos(DBSatz rp)
		{
			if (rp.GetInt("STATUS", false) == STATUS_RECH_STORNIERT)
				return true;
			DBSatz p = Position(rp.GetTrim("POS", false));
			if (p != null && p.GetTrim("RECHNR", false) == rp.GetTrim("RECHNR", false))
			{
				StornoVerkaeufe(p, p.GetInt("GEBUCHTANZ", false));
				p.Set("RECHNR", "", false);
				p.Set("RECHDAT", DateTime.MinValue, false);
				if (p.GetInt("STATUS", false) != STATUS_BESTPOS_STORNIERT)
					p.Set("STATUS", STATUS_BESTPOS_LIEFERBAR, false);
				if (!p.Schreibe())
					return false;
			}
			return rp.Set("STATUS", STATUS_RECH_STORNIERT, true);
		}

		/// <summary>
		/// The next invoice number: with AI_Einstellungen.VersandRechNrMitPraefix the shop number
		/// (three digits) leads, mode 2 counting on from the shop's last number (ISHOP.VS_LASTRNR);
		/// else one above the highest number. Called while the RECHNR counter is held.
		/// </summary>
		protected unsafe string holeNaechsteRechNr(string strBestNr)
		{
			int iModus = AI_Einstellungen.VersandRechNrMitPraefix;
			if (iModus <= 0)
				return NaechsteNr("VSK_RECH", "RECHNR", "");
			string strShop = getIShopID().Trim();
			int iShop;
			int.TryParse(strShop, out iShop);
			string strPraefix = iShop.ToString("D03");
			string strNr = NaechsteNr("VSK_RECH", "RECHNR", strPraefix);
			if (iModus == 2)
			{
				using (AI_DrareFen shop = new AI_DrareFen(iShop))
				{
					long lLetzte;
					if (shop.istGueltig() && long.TryParse(Nativ.Objekt<DBSatz>(Module1.imx(Module1.ISShopsColl(), iShop, true)).GetTrim("VS_LASTRNR", false), out lLetzte))
					{
						int iLen = FeldLaenge("VSK_RECH", "RECHNR");
						string strLetzte = (lLetzte + 1).ToString().PadLeft(iLen, '0');
						if (string.CompareOrdinal(strLetzte, strNr ?? "") > 0)
							strNr = strLetzte;
					}
				}
			}
			return strNr;
		}

		/// <summary>
		/// The next delivery note number: one above the last one used (the counter) and above every
		/// number in VSK_LIEF.
		/// </summary>
		protected string holeNaechsteLiefNr()
		{
			string strNr = NaechsteNr("VSK_LIEF", "LIEFNR", "");
			int iLen = FeldLaenge("VSK_LIEF", "LIEFNR");
			string strZaehler = ((long)getLastLiefNr() + 1).ToString().PadLeft(iLen, '0');
			return strNr == null || string.CompareOrdinal(strZaehler, strNr) > 0 ? strZaehler : strNr;
		}

		/// <summary>
		/// The next running number of the order's discounts (VSP_BRAB.LFDNR), as text.
		/// </summary>
		public unsafe static string holeNaechsteNachlassNr(string strBestNr)
		{
			int iMax = 0;
			foreach (DBSatz b in Saetze("VSP_BRAB", "VSP_BRAB", strBestNr, "BESTNR"))
				iMax = Math.Max(iMax, b.GetInt("LFDNR", false));
			return (iMax + 1).ToString();
		}

		#endregion

		#region PDF-Dateien

		/// <summary>
		/// The folder of the mail-order PDFs: [Versand] PDFPfad in the global INI, else PDF\ in the
		/// N_USER folder.
		/// </summary>
		internal static string PDFOrdner()
		{
			string s = MiroRoNET.GetIniGlobal("Versand", "PDFPfad", "").Trim();
			if (s.Length == 0)
				s = Path.Combine(DBCode.GetUSER(), "PDF");
			if (!Directory.Exists(s))
				Directory.CreateDirectory(s);
			return s;
		}

		/// <summary>
		/// The folder of one document kind (0 order, 1 invoice, 2 delivery note, 3 label, 4 return
		/// label, 5 credit note): a sub-folder of the PDF folder.
		/// </summary>
		internal static string PDFOrdner(int iModus)
		{
			string[] unter = { "Bestellung", "Rechnung", "Lieferschein", "Label", "Label", "Gutschrift" };
			string s = Path.Combine(PDFOrdner(), iModus >= 0 && iModus < unter.Length ? unter[iModus] : "");
			if (!Directory.Exists(s))
				Directory.CreateDirectory(s);
			return s;
		}

		public unsafe static string getPDFFileName(string strfile, int iModus)
		{
			string[] praefix = { "Best", "Rech", "Lief", "Label", "LabelRet", "Guts" };
			return (iModus >= 0 && iModus < praefix.Length ? praefix[iModus] : "") + (strfile ?? "").Trim() + ".pdf";
		}
		public unsafe static string getPDFFileNameRech(string strDokNr) => getPDFFileName(strDokNr, 1);
		public unsafe static string getPDFFileNameLief(string strDokNr) => getPDFFileName(strDokNr, 2);
		public unsafe static string getPDFFileNameLabel(string strDokNr) => getPDFFileName(strDokNr, 3);
		public unsafe static string getPDFFileNameLabelRet(string strDokNr) => getPDFFileName(strDokNr, 4);
		public unsafe static string getPDFFilePath(string strDokNr, int iModus, bool bValidate)
		{
			string s = Path.Combine(getPDFFilePath(iModus), getPDFFileName(strDokNr, iModus));
			return !bValidate || File.Exists(s) ? s : string.Empty;
		}
		public static string getPDFFilePathRech(string strDokNr) => getPDFFilePath(strDokNr, 1, false);
		public static string getPDFFilePathLief(string strDokNr) => getPDFFilePath(strDokNr, 2, false);
		public unsafe static string getPDFFilePathLabel(string strRechNr) => getPDFFilePath(strRechNr, 3, false);
		public unsafe static string getPDFFilePathLabelRet(string strRechNr) => getPDFFilePath(strRechNr, 4, false);

		#endregion
	}
}
