/*
 * Gives typed access to one DISPPREI record held through a native pointer that the Satz property
 * resolves on every call. A wrapper starts on a fresh record. loadPreisGrp replaces that record
 * with the group found for an order, client, branch and group number, or with another fresh
 * record. Most getters and setters map one to one onto fields, while the discount, net price and
 * exchange rate values are computed by PreisGruppe from the same record. Each setter passes bWrite
 * through to DBSatz.Set, so a caller can set several fields and write only with the last one.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using MiroRo.Artikel;
using MiroRo.Misc;

namespace MiroRo.Disposition
{
	/// <summary>
	/// The native half of a price group of a purchase order: one record of DISPPREI (AUF_NRINT,
	/// MANDANT, FILIALE, GRUPPE and the price fields of a price group), as 012's
	/// CTaldeVik_DispoPreise names them.
	/// </summary>
	partial class AI_DispoPreisGrp
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pDispoPreisGrp);
		/// <summary>
		/// Reduces a string to its first character, with a space for null or empty: "AB" gives 'A'.
		/// </summary>
		private static char Zeichen(string s) => string.IsNullOrEmpty(s) ? ' ' : s[0];
		public unsafe AI_DispoPreisGrp()
		{
			this.m_pDispoPreisGrp = Nativ.Zeiger<CAI_DispoPreisGrp>(new DBSatz("dispprei"));
		}
		public unsafe void kca()
		{
			// Frees without checking ownership, unlike the other wrappers here, and then clears
			// the pointer.
			Nativ.Freigeben(this.m_pDispoPreisGrp);
			this.m_pDispoPreisGrp = null;
		}
		/// <summary>
		/// Group i3 of a purchase order (AUF_NRINT) for a client and branch.
		/// </summary>
		public unsafe bool loadPreisGrp(string strAuftragsnummerIntern, string strMandant, string strFil, int i3)
		{
			// A blank or null order number skips the search entirely. Otherwise the first record
			// matching all four keys is taken: strings are compared with GleicheNr and the group
			// number exactly.
			DBSatz s = (strAuftragsnummerIntern ?? "").Trim() == "" ? null : ArtikelTabellen.Erster("dispprei", db => DBSatz.GleicheNr(db.GetStr("AUF_NRINT"), strAuftragsnummerIntern)
				&& DBSatz.GleicheNr(db.GetStr("MANDANT"), strMandant) && DBSatz.GleicheNr(db.GetStr("FILIALE"), strFil) && db.GetInt("GRUPPE") == i3);
			// The old record is released only after the search, and then replaced either by the
			// hit or by a fresh DISPPREI record. For example, an order number of "  " returns
			// false and leaves a blank record in place.
			Nativ.Freigeben(this.m_pDispoPreisGrp);
			this.m_pDispoPreisGrp = Nativ.Zeiger<CAI_DispoPreisGrp>(s ?? new DBSatz("dispprei"));
			return s != null;
		}
		public unsafe string getIArtNr(bool bRefresh) => Satz.GetTrim("iartnr", bRefresh);
		public unsafe string getGruppe(bool bRefresh) => Satz.GetTrim("gruppe", bRefresh);
		/// <summary>
		/// Stored values of 0 or below read as 1; the end values GRANF pairs with are not clamped.
		/// </summary>
		public unsafe int getGrAnf(bool bRefresh) => Math.Max(1, Satz.GetInt("granf", bRefresh));
		public unsafe int getGrEnd(bool bRefresh) => Satz.GetInt("grend", bRefresh);
		/// <summary>
		/// Clamped to at least 1 like GRANF, while GRBIS is read as stored.
		/// </summary>
		public unsafe int getGrVon(bool bRefresh) => Math.Max(1, Satz.GetInt("grvon", bRefresh));
		public unsafe int getGrBis(bool bRefresh) => Satz.GetInt("grbis", bRefresh);
		public unsafe double getEKPreis(bool bRefresh) => Satz.GetDouble("ek_preis", bRefresh);
		/// <summary>
		/// Computed by PreisGruppe from this record and the given gross purchase price.
		/// </summary>
		public unsafe double getRabattProz(double dEKBrutto, bool bMitSkonto, bool bRefresh) => PreisGruppe.RabattProz(Satz, dEKBrutto, bMitSkonto, bRefresh);
		/// <summary>
		/// Uses the stored EK_PREIS as the gross price. bRefresh applies only to reading that
		/// field, and RabattProz is passed false.
		/// </summary>
		public unsafe double getRabattProz(bool bMitSkonto, bool bRefresh) => PreisGruppe.RabattProz(Satz, Satz.GetDouble("ek_preis", bRefresh), bMitSkonto, false);
		public unsafe double getSkonto(bool bRefresh) => Satz.GetDouble("skonto", bRefresh);
		public unsafe int getSkontoTage(bool bRefresh) => Satz.GetInt("skontotage", bRefresh);
		public unsafe double getReklaRab(bool bRefresh) => Satz.GetDouble("rekla_rab", bRefresh);
		public unsafe double getTransKost(bool bRefresh) => Satz.GetDouble("trans_kost", bRefresh);
		public unsafe int getValuta(bool bRefresh) => Satz.GetInt("valuta", bRefresh);
		/// <summary>
		/// Unlike the overload without a price, this one does not read RED_SKONTO: it returns
		/// PreisGruppe.EKNetto of the given price with the cash discount included.
		/// </summary>
		public unsafe double getRedSkonto(double dEKBrutto, bool bRefresh) => PreisGruppe.EKNetto(Satz, dEKBrutto, true, bRefresh);
		public unsafe double getRedSkonto(bool bRefresh) => Satz.GetDouble("red_skonto", bRefresh);
		/// <summary>
		/// Net purchase price computed by PreisGruppe; bMitSkonto decides whether the cash discount
		/// is applied.
		/// </summary>
		public unsafe double getEKNetto(double dEKBrutto, bool bMitSkonto, bool bRefresh) => PreisGruppe.EKNetto(Satz, dEKBrutto, bMitSkonto, bRefresh);
		/// <summary>
		/// Same as the overload above, but with the stored EK_PREIS as gross price; the refresh
		/// happens only when that field is read.
		/// </summary>
		public unsafe double getEKNetto(bool bMitSkonto, bool bRefresh) => PreisGruppe.EKNetto(Satz, Satz.GetDouble("ek_preis", bRefresh), bMitSkonto, false);
		public unsafe double getVK1(bool bRefresh) => Satz.GetDouble("vk1", bRefresh);
		public unsafe double getVK2(bool bRefresh) => Satz.GetDouble("vk2", bRefresh);
		public unsafe double getVK3(bool bRefresh) => Satz.GetDouble("vk3", bRefresh);
		public unsafe double getPraemie(bool bRefresh) => Satz.GetDouble("praemie", bRefresh);
		public unsafe string getKat_Nr(bool bRefresh) => Satz.GetTrim("kat_nr", bRefresh);
		public unsafe string getPrAktiv(bool bRefresh) => Satz.GetTrim("pr_aktiv", bRefresh);
		public unsafe string getWaehrung(bool bRefresh) => Satz.GetTrim("waehrung", bRefresh);
		public unsafe double getWaehrKurs(bool bRefresh) => Satz.GetDouble("waehrkurs", bRefresh);
		public unsafe double getWaehrBet(bool bRefresh) => Satz.GetDouble("waehrbet", bRefresh);
		/// <summary>
		/// Reads PR_AKTIV untrimmed and lets PreisGruppe.AktivNr map it to a number; getPrAktiv
		/// returns the trimmed text instead.
		/// </summary>
		public unsafe int getAktivPreis(bool bRefresh) => PreisGruppe.AktivNr(Satz.GetStr("pr_aktiv", bRefresh));
		public unsafe string getRabTxt1(bool bRefresh) => Satz.GetTrim("rabtxt1", bRefresh);
		public unsafe string getRabTxt2(bool bRefresh) => Satz.GetTrim("rabtxt2", bRefresh);
		public unsafe string getRabTxt3(bool bRefresh) => Satz.GetTrim("rabtxt3", bRefresh);
		public unsafe string getRabTxt4(bool bRefresh) => Satz.GetTrim("rabtxt4", bRefresh);
		public unsafe string getRabTxt5(bool bRefresh) => Satz.GetTrim("rabtxt5", bRefresh);
		public unsafe string getRabTxt6(bool bRefresh) => Satz.GetTrim("rabtxt6", bRefresh);
		public unsafe string getRabTxt7(bool bRefresh) => Satz.GetTrim("rabtxt7", bRefresh);
		public unsafe string getRabTxt8(bool bRefresh) => Satz.GetTrim("rabtxt8", bRefresh);
		public unsafe string getRabTxt9(bool bRefresh) => Satz.GetTrim("rabtxt9", bRefresh);
		public unsafe string getRabTxt10(bool bRefresh) => Satz.GetTrim("rabtxt10", bRefresh);
		/// <summary>
		/// Each discount basis is one character; an empty field reads as a space.
		/// </summary>
		public unsafe char getRabVon1(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon1", bRefresh));
		public unsafe char getRabVon2(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon2", bRefresh));
		public unsafe char getRabVon3(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon3", bRefresh));
		public unsafe char getRabVon4(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon4", bRefresh));
		public unsafe char getRabVon5(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon5", bRefresh));
		public unsafe char getRabVon6(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon6", bRefresh));
		public unsafe char getRabVon7(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon7", bRefresh));
		public unsafe char getRabVon8(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon8", bRefresh));
		public unsafe char getRabVon9(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon9", bRefresh));
		public unsafe char getRabVon10(bool bRefresh) => Zeichen(Satz.GetTrim("rabvon10", bRefresh));
		/// <summary>
		/// The ten discount percentages are plain numeric fields; the combined figure comes from
		/// getRabattProz.
		/// </summary>
		public unsafe double getRabProz1(bool bRefresh) => Satz.GetDouble("rabproz1", bRefresh);
		public unsafe double getRabProz2(bool bRefresh) => Satz.GetDouble("rabproz2", bRefresh);
		public unsafe double getRabProz3(bool bRefresh) => Satz.GetDouble("rabproz3", bRefresh);
		public unsafe double getRabProz4(bool bRefresh) => Satz.GetDouble("rabproz4", bRefresh);
		public unsafe double getRabProz5(bool bRefresh) => Satz.GetDouble("rabproz5", bRefresh);
		public unsafe double getRabProz6(bool bRefresh) => Satz.GetDouble("rabproz6", bRefresh);
		public unsafe double getRabProz7(bool bRefresh) => Satz.GetDouble("rabproz7", bRefresh);
		public unsafe double getRabProz8(bool bRefresh) => Satz.GetDouble("rabproz8", bRefresh);
		public unsafe double getRabProz9(bool bRefresh) => Satz.GetDouble("rabproz9", bRefresh);
		public unsafe double getRabProz10(bool bRefresh) => Satz.GetDouble("rabproz10", bRefresh);
		/// <summary>
		/// The first field is set without writing and only the second passes bWrite, so one write
		/// covers both. Because &amp;&amp; short-circuits, a failed first Set skips the second and
		/// writes nothing.
		/// </summary>
		public unsafe bool setGrAnfEnd(int iGrAnf, int iGrEnd, bool bWrite) => Satz.Set("granf", iGrAnf, false) && Satz.Set("grend", iGrEnd, bWrite);
		/// <summary>
		/// Same pattern as setGrAnfEnd for GRVON and GRBIS.
		/// </summary>
		public unsafe bool setGrVonBis(int iGrVon, int iGrBis, bool bWrite) => Satz.Set("grvon", iGrVon, false) && Satz.Set("grbis", iGrBis, bWrite);
		public unsafe bool setGrAnf(int iGrAnf, bool bWrite) => Satz.Set("granf", iGrAnf, bWrite);
		public unsafe bool setGrEnd(int iGrEnd, bool bWrite) => Satz.Set("grend", iGrEnd, bWrite);
		public unsafe bool setGrVon(int iGrVon, bool bWrite) => Satz.Set("grvon", iGrVon, bWrite);
		public unsafe bool setGrBis(int iGrBis, bool bWrite) => Satz.Set("grbis", iGrBis, bWrite);
		/// <summary>
		/// Null is stored as an empty string.
		/// </summary>
		public unsafe bool setWaehrung(string rfWaehrung, bool bWrite) => Satz.Set("waehrung", rfWaehrung ?? "", bWrite);
		/// <summary>
		/// Delegates to PreisGruppe.SetzeKurs with false as third argument; setWaehrKursDat differs
		/// only by passing true.
		/// </summary>
		public unsafe bool setWaehrKurs(string rfWaehrung, bool bWrite) => PreisGruppe.SetzeKurs(Satz, rfWaehrung, false, bWrite);
		/// <summary>
		/// Stores the given rate directly, with no lookup.
		/// </summary>
		public unsafe bool setWaehrKurs(double dWaehrKurs, bool bWrite) => Satz.Set("waehrkurs", dWaehrKurs, bWrite);
		public unsafe bool setWaehrKursDat(string rfWaehrung, bool bWrite) => PreisGruppe.SetzeKurs(Satz, rfWaehrung, true, bWrite);
		public unsafe bool setWaehrBet(double dWaehrBet, bool bWrite) => Satz.Set("waehrbet", dWaehrBet, bWrite);
		public unsafe bool setWaehrDat(System.DateTime dtDatum, bool bWrite) => Satz.Set("waehrdat", dtDatum, bWrite);
		public unsafe bool setEKPreis(double dEKPreis, bool bWrite) => Satz.Set("ek_preis", dEKPreis, bWrite);
		public unsafe bool setRedSkonto(double dRedSkonto, bool bWrite) => Satz.Set("red_skonto", dRedSkonto, bWrite);
		public unsafe bool setRabatt(double dRabatt, bool bWrite) => Satz.Set("rabatt", dRabatt, bWrite);
		public unsafe bool setVK1(double dVK1, bool bWrite) => Satz.Set("vk1", dVK1, bWrite);
		public unsafe bool setVK2(double dVK2, bool bWrite) => Satz.Set("vk2", dVK2, bWrite);
		public unsafe bool setVK3(double dVK3, bool bWrite) => Satz.Set("vk3", dVK3, bWrite);
		public unsafe bool setPrAktiv(string rfPrAktiv, bool bWrite) => Satz.Set("pr_aktiv", rfPrAktiv ?? "", bWrite);
		public unsafe bool setKat_Nr(string rfKat_Nr, bool bWrite) => Satz.Set("kat_nr", rfKat_Nr ?? "", bWrite);
		public unsafe bool setPraemie(double dPraemie, bool bWrite) => Satz.Set("praemie", dPraemie, bWrite);
		/// <summary>
		/// The RABTXT setters store null as an empty string.
		/// </summary>
		public unsafe bool setRabTxt1(string strTxt, bool bWrite) => Satz.Set("rabtxt1", strTxt ?? "", bWrite);
		public unsafe bool setRabTxt2(string strTxt, bool bWrite) => Satz.Set("rabtxt2", strTxt ?? "", bWrite);
		public unsafe bool setRabTxt3(string strTxt, bool bWrite) => Satz.Set("rabtxt3", strTxt ?? "", bWrite);
		public unsafe bool setRabTxt4(string strTxt, bool bWrite) => Satz.Set("rabtxt4", strTxt ?? "", bWrite);
		public unsafe bool setRabTxt5(string strTxt, bool bWrite) => Satz.Set("rabtxt5", strTxt ?? "", bWrite);
		public unsafe bool setRabTxt6(string strTxt, bool bWrite) => Satz.Set("rabtxt6", strTxt ?? "", bWrite);
		public unsafe bool setRabTxt7(string strTxt, bool bWrite) => Satz.Set("rabtxt7", strTxt ?? "", bWrite);
		public unsafe bool setRabTxt8(string strTxt, bool bWrite) => Satz.Set("rabtxt8", strTxt ?? "", bWrite);
		public unsafe bool setRabTxt9(string strTxt, bool bWrite) => Satz.Set("rabtxt9", strTxt ?? "", bWrite);
		public unsafe bool setRabTxt10(string strTxt, bool bWrite) => Satz.Set("rabtxt10", strTxt ?? "", bWrite);
		/// <summary>
		/// Only the first character is stored. Null, empty or a leading space become "" after Trim,
		/// and "xyz" stores "x".
		/// </summary>
		public unsafe bool setRabVon1(string strVon, bool bWrite) => Satz.Set("rabvon1", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabVon2(string strVon, bool bWrite) => Satz.Set("rabvon2", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabVon3(string strVon, bool bWrite) => Satz.Set("rabvon3", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabVon4(string strVon, bool bWrite) => Satz.Set("rabvon4", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabVon5(string strVon, bool bWrite) => Satz.Set("rabvon5", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabVon6(string strVon, bool bWrite) => Satz.Set("rabvon6", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabVon7(string strVon, bool bWrite) => Satz.Set("rabvon7", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabVon8(string strVon, bool bWrite) => Satz.Set("rabvon8", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabVon9(string strVon, bool bWrite) => Satz.Set("rabvon9", Zeichen(strVon).ToString().Trim(), bWrite);
		public unsafe bool setRabVon10(string strVon, bool bWrite) => Satz.Set("rabvon10", Zeichen(strVon).ToString().Trim(), bWrite);
		/// <summary>
		/// Each RABPROZ setter stores its percentage as given.
		/// </summary>
		public unsafe bool setRabProz1(double dProz, bool bWrite) => Satz.Set("rabproz1", dProz, bWrite);
		public unsafe bool setRabProz2(double dProz, bool bWrite) => Satz.Set("rabproz2", dProz, bWrite);
		public unsafe bool setRabProz3(double dProz, bool bWrite) => Satz.Set("rabproz3", dProz, bWrite);
		public unsafe bool setRabProz4(double dProz, bool bWrite) => Satz.Set("rabproz4", dProz, bWrite);
		public unsafe bool setRabProz5(double dProz, bool bWrite) => Satz.Set("rabproz5", dProz, bWrite);
		public unsafe bool setRabProz6(double dProz, bool bWrite) => Satz.Set("rabproz6", dProz, bWrite);
		public unsafe bool setRabProz7(double dProz, bool bWrite) => Satz.Set("rabproz7", dProz, bWrite);
		public unsafe bool setRabProz8(double dProz, bool bWrite) => Satz.Set("rabproz8", dProz, bWrite);
		public unsafe bool setRabProz9(double dProz, bool bWrite) => Satz.Set("rabproz9", dProz, bWrite);
		public unsafe bool setRabProz10(double dProz, bool bWrite) => Satz.Set("rabproz10", dProz, bWrite);
		public unsafe bool setSkonto(double dSkonto, bool bWrite) => Satz.Set("skonto", dSkonto, bWrite);
		public unsafe bool setSkontoTage(int iSkonto, bool bWrite) => Satz.Set("skontotage", iSkonto, bWrite);
		public unsafe bool setReklaRab(double dReklRab, bool bWrite) => Satz.Set("rekla_rab", dReklRab, bWrite);
		public unsafe bool setTransKost(double dTrans_Kost, bool bWrite) => Satz.Set("trans_kost", dTrans_Kost, bWrite);
		public unsafe bool setZins(double dZins, bool bWrite) => Satz.Set("zins", dZins, bWrite);
		public unsafe bool setValuta(int lValuta, bool bWrite) => Satz.Set("valuta", lValuta, bWrite);
		public unsafe bool setMwSt(int iMwSt, bool bWrite) => Satz.Set("mwst", iMwSt, bWrite);
		/// <summary>
		/// The uint is cast to int. In the default unchecked context, values above int.MaxValue
		/// wrap, so 3000000000 is stored as -1294967296.
		/// </summary>
		public unsafe bool setPreisKopie(uint iPreisKopie, bool bWrite) => Satz.Set("preiskopie", (int)iPreisKopie, bWrite);
		/// <summary>
		/// True only when a record is held and it reports itself valid, the same test istGueltig
		/// uses in the other wrappers.
		/// </summary>
		public unsafe bool IstPersistent => Satz != null && Satz.IstGueltig;
		/// <summary>
		/// RABATT is read as stored and is not computed the way getRabattProz is.
		/// </summary>
		public unsafe double getRabatt(bool bRefresh) => Satz.GetDouble("rabatt", bRefresh);
	}
}
