/*
 * Wraps one price-group record, a DBSatz held behind the native handle m_pPreisGrp, and passes
 * each get and set on to it with the caller's bRefresh or bWrite. The constructors either start
 * from a fresh PREISGRP record or load one: loadPreisGrp tries the client's MANPRGR first and
 * falls back to PREISGRP, and Lade swaps the handle for the record found. Derived values (net
 * purchase price, total discount, active sales price, exchange rate) come from the static
 * PreisGruppe, which works on the DBSatz directly and also does the record lookups. Setters that
 * touch several fields pass false for all but the last, so one call writes the whole change.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using TaldeVik;
using MiroRo.Basisdaten;
using MiroRo.Misc;

namespace MiroRo.Artikel
{
	/// <summary>
	/// The native half of a price group: one record of the main price list PREISGRP (IARTNR,
	/// GRUPPE) or of a client's list MANPRGR (with MANDANT and the client-currency fields M...),
	/// fields as 012's CTaldeVik_Preisgrp names them; the discounts RABTXT1-10, RABVON1-10 and
	/// RABPROZ1-10.
	/// </summary>
	partial class AI_PreisGrp
	{
		/// <summary>
		/// Resolves the handle back to its DBSatz on each access, so every getter and setter works
		/// on whatever record a constructor or Lade last put behind m_pPreisGrp.
		/// </summary>
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pPreisGrp);
		/// <summary>
		/// First character of the text, or a blank for null or empty; the RABVON getters use it so
		/// an empty field reads as ' ', the setters so that "Brutto" is cut to "B".
		/// </summary>
		private static char Zeichen(string s) => string.IsNullOrEmpty(s) ? ' ' : s[0];
		public unsafe AI_PreisGrp()
		{
			// Starts with a new, empty PREISGRP record, so the getters have a record to read
			// before any load and when the string constructor gets no number.
			this.m_pPreisGrp = Nativ.Zeiger<CAI_PreisGrp>(new DBSatz("preisgrp"));
		}
		/// <summary>
		/// A group record read by the article (its handle lives with this wrapper).
		/// </summary>
		internal unsafe AI_PreisGrp(DBSatz satz)
		{
			// Wraps a record the caller has already read; no lookup happens here.
			this.m_pPreisGrp = Nativ.Zeiger<CAI_PreisGrp>(satz);
		}
		/// <summary>
		/// The client's group (MANPRGR, else the main list PREISGRP) with this group number.
		/// </summary>
		public AI_PreisGrp(string strMandant, string strIArtNr, string strGruppe) : this()
		{
			// The group text is trimmed and parsed: " 12" loads group 12, while "A" or null loads
			// nothing and leaves the empty record from this() in place.
			int i;
			if (int.TryParse((strGruppe ?? "").Trim(), out i))
				loadPreisGrp(strMandant, strIArtNr, i);
		}
		public AI_PreisGrp(string strMandant, string strIArtNr, int iGruppe) : this()
		{
			loadPreisGrp(strMandant, strIArtNr, iGruppe);
		}
		public unsafe void jyt()
		{
			Nativ.Freigeben(this.m_pPreisGrp);
			this.m_pPreisGrp = null;
		}
		private unsafe bool Lade(DBSatz satz)
		{
			// The old handle is freed before the new one is made; with no match a fresh empty
			// PREISGRP record takes its place, and the return value tells the two cases apart.
			Nativ.Freigeben(this.m_pPreisGrp);
			this.m_pPreisGrp = Nativ.Zeiger<CAI_PreisGrp>(satz ?? new DBSatz("preisgrp"));
			return satz != null;
		}
		/// <summary>
		/// Group iLfdNr of the article in the main price list (PREISGRP).
		/// </summary>
		public unsafe bool loadPreisGrp(string rfStrIArtNr, int iLfdNr, bool bRefresh) => Lade(PreisGruppe.Suche("preisgrp", null, rfStrIArtNr, iLfdNr));
		public unsafe string getIArtNr(bool bRefresh) => Satz.GetTrim("iartnr", bRefresh);
		public unsafe string getGruppe(bool bRefresh) => Satz.GetTrim("gruppe", bRefresh);
		public unsafe string getMandant(bool bRefresh) => Satz.GetTrim("mandant", bRefresh);
		/// <summary>
		/// Ranges start at 1: a stored 0 or negative GRANF (likewise GRVON below) reads as 1, while
		/// GREND and GRBIS come back as stored.
		/// </summary>
		public unsafe int getGrAnf(bool bRefresh) => Math.Max(1, Satz.GetInt("granf", bRefresh));
		public unsafe int getGrEnd(bool bRefresh) => Satz.GetInt("grend", bRefresh);
		public unsafe int getGrVon(bool bRefresh) => Math.Max(1, Satz.GetInt("grvon", bRefresh));
		public unsafe int getGrBis(bool bRefresh) => Satz.GetInt("grbis", bRefresh);
		public unsafe double getEKPreis(bool bRefresh) => Satz.GetDouble("ek_preis", bRefresh);
		public unsafe double getRabattProz(double dEKBrutto, bool bMitSkonto, bool bRefresh) => PreisGruppe.RabattProz(Satz, dEKBrutto, bMitSkonto, bRefresh);
		/// <summary>
		/// EK_PREIS is read with bRefresh first and RabattProz then gets false, since the record is
		/// already current by then.
		/// </summary>
		public unsafe double getRabattProz(bool bMitSkonto, bool bRefresh) => PreisGruppe.RabattProz(Satz, Satz.GetDouble("ek_preis", bRefresh), bMitSkonto, false);
		public unsafe double getSkonto(bool bRefresh) => Satz.GetDouble("skonto", bRefresh);
		public unsafe int getSkontoTage(bool bRefresh) => Satz.GetInt("skontotage", bRefresh);
		public unsafe double getReklaRab(bool bRefresh) => Satz.GetDouble("rekla_rab", bRefresh);
		/// <summary>
		/// This overload does not read RED_SKONTO: it returns EKNetto with SKONTO applied, the same
		/// as getEKNetto(dEKBrutto, true, bRefresh); the overload below reads the field.
		/// </summary>
		public unsafe double getRedSkonto(double dEKBrutto, bool bRefresh) => PreisGruppe.EKNetto(Satz, dEKBrutto, true, bRefresh);
		public unsafe double getRedSkonto(bool bRefresh) => Satz.GetDouble("red_skonto", bRefresh);
		public unsafe double getEKNetto(double dEKBrutto, bool bMitSkonto, bool bRefresh) => PreisGruppe.EKNetto(Satz, dEKBrutto, bMitSkonto, bRefresh);
		/// <summary>
		/// Same order as getRabattProz(bool, bool): EK_PREIS is read with bRefresh, EKNetto gets
		/// false.
		/// </summary>
		public unsafe double getEKNetto(bool bMitSkonto, bool bRefresh) => PreisGruppe.EKNetto(Satz, Satz.GetDouble("ek_preis", bRefresh), bMitSkonto, false);
		public unsafe double getVK1(bool bRefresh) => Satz.GetDouble("vk1", bRefresh);
		public unsafe double getVK2(bool bRefresh) => Satz.GetDouble("vk2", bRefresh);
		public unsafe double getVK3(bool bRefresh) => Satz.GetDouble("vk3", bRefresh);
		public unsafe double getPraemie(bool bRefresh) => Satz.GetDouble("praemie", bRefresh);
		public unsafe double getMischEKB(bool bRefresh) => Satz.GetDouble("mischekb", bRefresh);
		public unsafe double getMischEKN(bool bRefresh) => Satz.GetDouble("mischekn", bRefresh);
		public unsafe string getKat_Nr(bool bRefresh) => Satz.GetTrim("kat_nr", bRefresh);
		public unsafe string getPrAktiv(bool bRefresh) => Satz.GetTrim("pr_aktiv", bRefresh);
		public unsafe string getWaehrung(bool bRefresh) => Satz.GetTrim("waehrung", bRefresh);
		public unsafe double getWaehrKurs(bool bRefresh) => Satz.GetDouble("waehrkurs", bRefresh);
		public unsafe double getWaehrBet(bool bRefresh) => Satz.GetDouble("waehrbet", bRefresh);
		public unsafe System.DateTime getWaehrDat(bool bRefresh) => Satz.GetDatum("waehrdat", bRefresh);
		public unsafe int getMwSt(bool bRefresh) => Satz.GetInt("mwst", bRefresh);
		/// <summary>
		/// Looks up the percentage for the stored MWST code through a new AI_Einstellungen on each
		/// call.
		/// </summary>
		public unsafe double getMwStProz(bool bRefresh) => new AI_Einstellungen().getUmsatzSteuer(Satz.GetInt("mwst", bRefresh));
		public unsafe double getMischEKBE(bool bRefresh) => Satz.GetDouble("mischekbe", bRefresh);
		public unsafe double getMischEKNE(bool bRefresh) => Satz.GetDouble("mischekne", bRefresh);
		/// <summary>
		/// PR_AKTIV "VK2" or "2" gives 2; blank or out-of-range text gives 1.
		/// </summary>
		public unsafe int getAktivPreis(bool bRefresh) => PreisGruppe.AktivNr(Satz.GetStr("pr_aktiv", bRefresh));
		/// <summary>
		/// Reads VK1, VK2 or VK3 by the active number without refresh, since PR_AKTIV was just read
		/// with bRefresh.
		/// </summary>
		public unsafe double getAktivPreisWert(bool bRefresh) => Satz.GetDouble("vk" + getAktivPreis(bRefresh), false);
		public unsafe string getMWaehrung(bool bRefresh) => Satz.GetTrim("mwaehrung", bRefresh);
		public unsafe string getRabTxt1(bool bRefresh) => Satz.GetTrim("rabtxt1", bRefresh);
		public unsafe char getRabVon1(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon1", bRefresh));
		public unsafe double getRabProz1(bool bRefresh) => Satz.GetDouble("rabproz1", bRefresh);
		public unsafe string getRabTxt2(bool bRefresh) => Satz.GetTrim("rabtxt2", bRefresh);
		public unsafe char getRabVon2(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon2", bRefresh));
		public unsafe double getRabProz2(bool bRefresh) => Satz.GetDouble("rabproz2", bRefresh);
		public unsafe string getRabTxt3(bool bRefresh) => Satz.GetTrim("rabtxt3", bRefresh);
		public unsafe char getRabVon3(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon3", bRefresh));
		public unsafe double getRabProz3(bool bRefresh) => Satz.GetDouble("rabproz3", bRefresh);
		public unsafe string getRabTxt4(bool bRefresh) => Satz.GetTrim("rabtxt4", bRefresh);
		public unsafe char getRabVon4(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon4", bRefresh));
		public unsafe double getRabProz4(bool bRefresh) => Satz.GetDouble("rabproz4", bRefresh);
		public unsafe string getRabTxt5(bool bRefresh) => Satz.GetTrim("rabtxt5", bRefresh);
		public unsafe char getRabVon5(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon5", bRefresh));
		public unsafe double getRabProz5(bool bRefresh) => Satz.GetDouble("rabproz5", bRefresh);
		public unsafe string getRabTxt6(bool bRefresh) => Satz.GetTrim("rabtxt6", bRefresh);
		public unsafe char getRabVon6(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon6", bRefresh));
		public unsafe double getRabProz6(bool bRefresh) => Satz.GetDouble("rabproz6", bRefresh);
		public unsafe string getRabTxt7(bool bRefresh) => Satz.GetTrim("rabtxt7", bRefresh);
		public unsafe char getRabVon7(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon7", bRefresh));
		public unsafe double getRabProz7(bool bRefresh) => Satz.GetDouble("rabproz7", bRefresh);
		public unsafe string getRabTxt8(bool bRefresh) => Satz.GetTrim("rabtxt8", bRefresh);
		public unsafe char getRabVon8(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon8", bRefresh));
		public unsafe double getRabProz8(bool bRefresh) => Satz.GetDouble("rabproz8", bRefresh);
		public unsafe string getRabTxt9(bool bRefresh) => Satz.GetTrim("rabtxt9", bRefresh);
		public unsafe char getRabVon9(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon9", bRefresh));
		public unsafe double getRabProz9(bool bRefresh) => Satz.GetDouble("rabproz9", bRefresh);
		public unsafe string getRabTxt10(bool bRefresh) => Satz.GetTrim("rabtxt10", bRefresh);
		public unsafe char getRabVon10(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon10", bRefresh));
		public unsafe double getRabProz10(bool bRefresh) => Satz.GetDouble("rabproz10", bRefresh);
		public unsafe int getValuta(bool bRefresh) => Satz.GetInt("valuta", bRefresh);
		public unsafe double getTransKost(bool bRefresh) => Satz.GetDouble("trans_kost", bRefresh);
		public unsafe double getZoll(bool bRefresh) => Satz.GetDouble("zoll", bRefresh);
		/// <summary>
		/// IST_EURO is stored as text "1" or "0".
		/// </summary>
		public unsafe bool setIstEuro(bool bIstEuro, bool bWrite) => Satz.Set("ist_euro", bIstEuro ? "1" : "0", bWrite);
		/// <summary>
		/// GRANF is set without writing and GREND with bWrite, so one write stores both; if the
		/// first Set fails, &amp;&amp; skips the second and nothing is written. setGrVonBis follows
		/// the same pattern.
		/// </summary>
		public unsafe bool setGrAnfEnd(int iGrAnf, int iGrEnd, bool bWrite) => Satz.Set("granf", iGrAnf, false) && Satz.Set("grend", iGrEnd, bWrite);
		public unsafe bool setGrVonBis(int iGrVon, int iGrBis, bool bWrite) => Satz.Set("grvon", iGrVon, false) && Satz.Set("grbis", iGrBis, bWrite);
		public unsafe bool setGrVon(int iGrVon, bool bWrite) => Satz.Set("grvon", iGrVon, bWrite);
		public unsafe bool setGrBis(int iGrBis, bool bWrite) => Satz.Set("grbis", iGrBis, bWrite);
		public unsafe bool setWaehrung(string rfWaehrung, bool bWrite) => Satz.Set("waehrung", rfWaehrung ?? "", bWrite);
		/// <summary>
		/// Stores the currency and today's rate to the system currency but leaves WAEHRDAT;
		/// setWaehrKursDat below also stamps WAEHRDAT with today.
		/// </summary>
		public unsafe bool setWaehrKurs(string rfWaehrung, bool bWrite) => PreisGruppe.SetzeKurs(Satz, rfWaehrung, false, bWrite);
		public unsafe bool setWaehrKurs(double dWaehrKurs, bool bWrite) => Satz.Set("waehrkurs", dWaehrKurs, bWrite);
		public unsafe bool setWaehrKursDat(string rfWaehrung, bool bWrite) => PreisGruppe.SetzeKurs(Satz, rfWaehrung, true, bWrite);
		public unsafe bool setWaehrBet(double dWaehrBet, bool bWrite) => Satz.Set("waehrbet", dWaehrBet, bWrite);
		public unsafe bool setWaehrDat(System.DateTime dtDatum, bool bWrite) => Satz.Set("waehrdat", dtDatum, bWrite);
		public unsafe bool setMwSt(int iMwStSatz, bool bWrite) => Satz.Set("mwst", iMwStSatz, bWrite);
		/// <summary>
		/// Goes through SetzePreis, so in MANPRGR MEK_PREIS is set as well; the VK and RED_SKONTO
		/// setters do the same.
		/// </summary>
		public unsafe bool setEKPreis(double dEKPreis, bool bWrite) => SetzePreis("ek_preis", "mek_preis", dEKPreis, bWrite);
		public unsafe bool setRedSkonto(double dRedSkonto, bool bWrite) => SetzePreis("red_skonto", "mred_skont", dRedSkonto, bWrite);
		public unsafe bool setRabatt(double dRabatt, bool bWrite) => Satz.Set("rabatt", dRabatt, bWrite);
		public unsafe bool setVK1(double dVK1, bool bWrite) => SetzePreis("vk1", "mvk1", dVK1, bWrite);
		public unsafe bool setVK2(double dVK2, bool bWrite) => SetzePreis("vk2", "mvk2", dVK2, bWrite);
		public unsafe bool setVK3(double dVK3, bool bWrite) => SetzePreis("vk3", "mvk3", dVK3, bWrite);
		/// <summary>
		/// A client's group (MANPRGR) holds its prices in the client's currency in the M fields beside
		/// the plain ones, and the valuation and the price protocol read those: a price set there is
		/// kept in its M field too, where the table has one.
		/// </summary>
		private unsafe bool SetzePreis(string strFeld, string strMFeld, double d, bool bWrite)
		{
			// The M field is set only for MANPRGR and only when the table has that field, matched
			// without case; it is never written on its own, the plain field's Set with bWrite
			// stores both, and only that Set decides the return value.
			if (Satz.Tabelle == "manprgr" && Satz.Felder.Contains(strMFeld, StringComparer.OrdinalIgnoreCase))
				Satz.Set(strMFeld, d, false);
			return Satz.Set(strFeld, d, bWrite);
		}
		public unsafe bool setPraemie(double p, bool bWrite) => Satz.Set("praemie", p, bWrite);
		public unsafe bool setPrAktiv(string rfPrAktiv, bool bWrite) => Satz.Set("pr_aktiv", rfPrAktiv ?? "", bWrite);
		public unsafe bool setRabTxt1(string strTxt, bool bWrite) => Satz.Set("rabtxt1", strTxt ?? "", bWrite);
		/// <summary>
		/// Only the first character is kept and a blank is trimmed away: "Brutto" stores "B", null
		/// or "" stores "", which EKNetto treats as a discount off the running price.
		/// </summary>
		public unsafe bool setRabVon1(string strVon, bool bWrite) => Satz.Set("rabvon1", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabProz1(double dProz, bool bWrite) => Satz.Set("rabproz1", dProz, bWrite);
		public unsafe bool setRabTxt2(string strTxt, bool bWrite) => Satz.Set("rabtxt2", strTxt ?? "", bWrite);
		public unsafe bool setRabVon2(string strVon, bool bWrite) => Satz.Set("rabvon2", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabProz2(double dProz, bool bWrite) => Satz.Set("rabproz2", dProz, bWrite);
		public unsafe bool setRabTxt3(string strTxt, bool bWrite) => Satz.Set("rabtxt3", strTxt ?? "", bWrite);
		public unsafe bool setRabVon3(string strVon, bool bWrite) => Satz.Set("rabvon3", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabProz3(double dProz, bool bWrite) => Satz.Set("rabproz3", dProz, bWrite);
		public unsafe bool setRabTxt4(string strTxt, bool bWrite) => Satz.Set("rabtxt4", strTxt ?? "", bWrite);
		public unsafe bool setRabVon4(string strVon, bool bWrite) => Satz.Set("rabvon4", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabProz4(double dProz, bool bWrite) => Satz.Set("rabproz4", dProz, bWrite);
		public unsafe bool setRabTxt5(string strTxt, bool bWrite) => Satz.Set("rabtxt5", strTxt ?? "", bWrite);
		public unsafe bool setRabVon5(string strVon, bool bWrite) => Satz.Set("rabvon5", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabProz5(double dProz, bool bWrite) => Satz.Set("rabproz5", dProz, bWrite);
		public unsafe bool setRabTxt6(string strTxt, bool bWrite) => Satz.Set("rabtxt6", strTxt ?? "", bWrite);
		public unsafe bool setRabVon6(string strVon, bool bWrite) => Satz.Set("rabvon6", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabProz6(double dProz, bool bWrite) => Satz.Set("rabproz6", dProz, bWrite);
		public unsafe bool setRabTxt7(string strTxt, bool bWrite) => Satz.Set("rabtxt7", strTxt ?? "", bWrite);
		public unsafe bool setRabVon7(string strVon, bool bWrite) => Satz.Set("rabvon7", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabProz7(double dProz, bool bWrite) => Satz.Set("rabproz7", dProz, bWrite);
		public unsafe bool setRabTxt8(string strTxt, bool bWrite) => Satz.Set("rabtxt8", strTxt ?? "", bWrite);
		public unsafe bool setRabVon8(string strVon, bool bWrite) => Satz.Set("rabvon8", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabProz8(double dProz, bool bWrite) => Satz.Set("rabproz8", dProz, bWrite);
		public unsafe bool setRabTxt9(string strTxt, bool bWrite) => Satz.Set("rabtxt9", strTxt ?? "", bWrite);
		public unsafe bool setRabVon9(string strVon, bool bWrite) => Satz.Set("rabvon9", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabProz9(double dProz, bool bWrite) => Satz.Set("rabproz9", dProz, bWrite);
		public unsafe bool setRabTxt10(string strTxt, bool bWrite) => Satz.Set("rabtxt10", strTxt ?? "", bWrite);
		public unsafe bool setRabVon10(string strVon, bool bWrite) => Satz.Set("rabvon10", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabProz10(double dProz, bool bWrite) => Satz.Set("rabproz10", dProz, bWrite);
		public unsafe bool setMandant(string rfMandant, bool bWrite) => Satz.Set("mandant", rfMandant ?? "", bWrite);
		public unsafe bool setSkonto(double dSkonto, bool bWrite) => Satz.Set("skonto", dSkonto, bWrite);
		public unsafe bool setSkontoTage(int iSkonto, bool bWrite) => Satz.Set("skontotage", iSkonto, bWrite);
		public unsafe bool setReklaRab(double dReklRab, bool bWrite) => Satz.Set("rekla_rab", dReklRab, bWrite);
		public unsafe bool setReklRabVon(string strVon, bool bWrite) => Satz.Set("reklrabvon", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setTrans_Kost(double dTrans_Kost, bool bWrite) => Satz.Set("trans_kost", dTrans_Kost, bWrite);
		public unsafe bool setZoll(double dZoll, bool bWrite) => Satz.Set("zoll", dZoll, bWrite);
		public unsafe bool setZins(double dZins, bool bWrite) => Satz.Set("zins", dZins, bWrite);
		public unsafe bool setValuta(int lValuta, bool bWrite) => Satz.Set("valuta", lValuta, bWrite);
		public unsafe bool setKat_Nr(string strKat_Nr, bool bWrite) => Satz.Set("kat_nr", strKat_Nr ?? "", bWrite);
		public unsafe double getZins(bool bRefresh) => Satz.GetDouble("zins", bRefresh);
		/// <summary>
		/// Tests the record behind the handle for null before asking it whether it is valid.
		/// </summary>
		public unsafe bool IstPersistent => Satz != null && Satz.IstGueltig;
		/// <summary>
		/// Appends the group (a client's in MANPRGR, without a client in PREISGRP) with VK1 =
		/// VKNetto; 0 when written, -1 when the group already stands there or could not be
		/// written.
		/// </summary>
		public unsafe static int insert(string m_strHisID_Mandant, string strIArtNr, int m_iGruppe, int VKNetto)
		{
			// A blank or null client picks PREISGRP, any other text MANPRGR; the existence check
			// below uses the same table and client.
			bool bMandant = (m_strHisID_Mandant ?? "").Trim() != "";
			string strTabelle = bMandant ? "manprgr" : "preisgrp";
			// A blank article number or a group already in the table returns -1 before any record
			// is built.
			if ((strIArtNr ?? "").Trim() == "" || PreisGruppe.Suche(strTabelle, m_strHisID_Mandant, strIArtNr, m_iGruppe) != null)
				return -1;
			DBSatz s = new DBSatz(strTabelle);
			if (bMandant)
				s.Set("mandant", ArtikelTabellen.Nr(strTabelle, "mandant", m_strHisID_Mandant), false);
			s.Set("iartnr", ArtikelTabellen.Nr(strTabelle, "iartnr", strIArtNr), false);
			s.Set("gruppe", ArtikelTabellen.Nr(strTabelle, "gruppe", m_iGruppe.ToString()), false);
			// The integer VKNetto is stored as a double; every field is set without writing, and
			// Einfuegen appends the record.
			s.Set("vk1", (double)VKNetto, false);
			return s.Einfuegen() ? DBCode.__r4success : -1;
		}
		/// <summary>
		/// The client's group (MANPRGR); without one the main list's (PREISGRP), as 009 reads them.
		/// </summary>
		public unsafe bool loadPreisGrp(string m_strHisID_Mandant, string strIArtNr, int m_iGruppe)
		{
			// A blank client skips MANPRGR; when the client has no record for this group the
			// PREISGRP one is used, and when neither exists Lade puts an empty record in place and
			// false comes back.
			DBSatz s = (m_strHisID_Mandant ?? "").Trim() == "" ? null : PreisGruppe.Suche("manprgr", m_strHisID_Mandant, strIArtNr, m_iGruppe);
			return Lade(s ?? PreisGruppe.Suche("preisgrp", null, strIArtNr, m_iGruppe));
		}
		/// <summary>
		/// Static form of the PR_AKTIV mapping: "VK3" gives 3, "7" gives 1.
		/// </summary>
		public unsafe static int getAktivPreisNr(string str0) => PreisGruppe.AktivNr(str0);
		public unsafe double getRabatt(bool bRefresh) => Satz.GetDouble("rabatt", bRefresh);
	}

	/// <summary>
	/// What the price-group records (PREISGRP, MANPRGR, DISPPREI) share: the active price and the
	/// purchase price after discounts.
	/// </summary>
	internal static class PreisGruppe
	{
		/// <summary>
		/// The group of an article (and client, in MANPRGR) with this number; null when none.
		/// </summary>
		public static DBSatz Suche(string strTabelle, string strMandant, string strIArtNr, int iGruppe)
		{
			// Without an article number no table is read.
			if ((strIArtNr ?? "").Trim() == "")
				return null;
			// Reads the table in record order and returns the first match on IARTNR, GRUPPE and,
			// when strMandant is not null, MANDANT; a null client matches any, and later
			// duplicates are never reached.
			return ArtikelTabellen.Erster(strTabelle, db => DBSatz.GleicheNr(db.GetStr("IARTNR"), strIArtNr) && db.GetInt("GRUPPE") == iGruppe
				&& (strMandant == null || DBSatz.GleicheNr(db.GetStr("MANDANT"), strMandant)));
		}

		/// <summary>
		/// The number of the active VK named by PR_AKTIV ("1"-"3" or "VK1"-"VK3"); 1 when it names
		/// none.
		/// </summary>
		public static int AktivNr(string strPrAktiv)
		{
			// Trimmed and upper-cased first, so " vk2" is handled like "VK2"; the VK prefix is cut
			// and only 1 to 3 are kept.
			string s = (strPrAktiv ?? "").Trim().ToUpperInvariant();
			if (s.StartsWith("VK"))
				s = s.Substring(2);
			int i;
			// "4", "0", "X" and "" all give 1.
			return int.TryParse(s, out i) && i >= 1 && i <= 3 ? i : 1;
		}

		/// <summary>
		/// The purchase price after the discounts RABPROZ1-10, each taken off the price reached so
		/// far, or off the gross price where its RABVON is 'B'; with bMitSkonto also after the
		/// cash discount SKONTO.
		/// </summary>
		public static double EKNetto(DBSatz s, double dEKBrutto, bool bMitSkonto, bool bRefresh)
		{
			// Refreshing once here lets every read in the loop pass false.
			if (bRefresh)
				s.Aktualisiere();
			double d = dEKBrutto;
			for (int i = 1; i <= 10; i++)
			{
				// A zero percent slot is skipped, so gaps among the ten slots do no harm.
				double dProz = s.GetDouble("rabproz" + i, false);
				if (dProz != 0.0)
					d -= (s.GetTrim("rabvon" + i, false).ToUpperInvariant() == "B" ? dEKBrutto : d) * dProz / 100.0;
			}
			if (bMitSkonto)
				d -= d * s.GetDouble("skonto", false) / 100.0;
			return Module1.AIRoundFrac(d, 2);
		}
		/// <summary>
		/// The total discount in percent of the gross purchase price.
		/// </summary>
		public static double RabattProz(DBSatz s, double dEKBrutto, bool bMitSkonto, bool bRefresh)
		{
			// A zero gross price returns 0 rather than dividing by zero.
			if (dEKBrutto == 0.0)
				return 0.0;
			// Gross 100 and net 74.97 give (100 - 74.97) / 100 * 100 = 25.03.
			return Module1.AIRoundFrac((dEKBrutto - EKNetto(s, dEKBrutto, bMitSkonto, bRefresh)) / dEKBrutto * 100.0, 2);
		}
		/// <summary>
		/// The currency with its rate to the system currency today (and, with bDatum, the date of
		/// the rate).
		/// </summary>
		public static bool SetzeKurs(DBSatz s, string strWaehrung, bool bDatum, bool bWrite)
		{
			// Only the final Set uses bWrite, so currency, date and rate are stored by one write
			// and the result is that of the rate; a null currency is stored as empty text.
			s.Set("waehrung", strWaehrung ?? "", false);
			if (bDatum)
				s.Set("waehrdat", DateTime.Today, false);
			// The rate is asked for the currency against AI_Einstellungen.Waehrung at the current
			// time, while WAEHRDAT above takes today's date.
			return s.Set("waehrkurs", AI_Waehrung.getWaehrKurs(strWaehrung ?? "", AI_Einstellungen.Waehrung, DateTime.Now), bWrite);
		}
	}
}
