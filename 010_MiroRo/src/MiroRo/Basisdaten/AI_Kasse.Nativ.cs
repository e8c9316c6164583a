/*
 * Binds AI_Kasse to records of the filstat table through the native pointer m_pKasse, which Satz
 * resolves into a DBSatz on every call. getObjList and getObject work on the shared collection
 * Module1.Kassen, keyed by the field KASSE rather than NUMMER. Nearly every other member maps one
 * field: getters read it with an optional refresh, and setters hand the value and bWrite to
 * Satz.Set and return its result. Dates come in two forms: DateTime fields read through GetDatum,
 * and ISO dates kept as plain strings. istGueltig is the check to make before trusting a lookup.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Kasse
	{
		/// <summary>
		/// Resolved each time, so every member reads through whatever pointer m_pKasse holds at
		/// that moment.
		/// </summary>
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pKasse);
		public unsafe AI_Kasse()
		{
			// A fresh DBSatz for table filstat, separate from the cached records that getObjList
			// and getObject return.
			this.m_pKasse = Nativ.Zeiger<CAI_Kasse>(new DBSatz("filstat"));
		}
		/// <summary>
		/// Frees the record only when m_bPtrToDelete marks it as owned. m_pKasse is cleared in
		/// every case, so a borrowed cached record is dropped without being freed.
		/// </summary>
		public unsafe void jwm()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pKasse);
			this.m_pKasse = null;
		}
		/// <summary>
		/// The tills of the till table (FILSTAT, as 009 and the ELSTER export read it), by number (sort_nr) or display position (sort_anzeige,
		/// ANZ_POS). The third flag, false at every caller, changes nothing here.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_Kasse[] getObjList(MiroRo.Basisdaten.AI_Kasse.SortModus modus, bool bRefresh, bool bRefresh2)
		{
			// Copies the cached records, so sorting does not reorder the list that
			// Module1.Kassen.Saetze hands out.
			List<DBSatz> l = new List<DBSatz>(Module1.Kassen.Saetze(bRefresh));
			// Sorting by number compares field KASSE through DBSatz.VergleicheNr; any other modus
			// keeps the collection order.
			if (modus == SortModus.sort_nr)
				l.Sort((x, y) => DBSatz.VergleicheNr(x, y, "kasse"));
			else if (modus == SortModus.sort_anzeige)
				l.Sort((x, y) => DBSatz.VergleicheNr(x, y, "anz_pos"));
			MiroRo.Basisdaten.AI_Kasse[] a = new MiroRo.Basisdaten.AI_Kasse[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Kasse(Nativ.Zeiger<CAI_Kasse>(l[i]));
			return a;
		}
		public unsafe static MiroRo.Basisdaten.AI_Kasse getObject(string strNr, bool bRefresh)
		{
			// Looks the till up by KASSE. A miss returns a wrapper on a new record instead of
			// null, so test istGueltig before reading.
			DBSatz satz = Module1.Kassen.SucheNrText("kasse", strNr, bRefresh);
			return satz != null ? new MiroRo.Basisdaten.AI_Kasse(Nativ.Zeiger<CAI_Kasse>(satz)) : new MiroRo.Basisdaten.AI_Kasse();
		}
		/// <summary>
		/// The till number lives in field KASSE, the same field setNummer writes.
		/// </summary>
		public unsafe string getNummer(bool bRefresh) => Satz.GetTrim("kasse", bRefresh);
		public unsafe string getName(bool bRefresh) => Satz.GetTrim("name", bRefresh);
		/// <summary>
		/// Both branch fields are read as trimmed text; nothing here checks them against the
		/// filialen table.
		/// </summary>
		public unsafe string getFiliale(bool bRefresh) => Satz.GetTrim("filiale", bRefresh);
		public unsafe string getFehlerFiliale(bool bRefresh) => Satz.GetTrim("fehler_fil", bRefresh);
		public unsafe string getGlobalIniSection(bool bRefresh) => Satz.GetTrim("ini_sect", bRefresh);
		public unsafe string getUebertragungsArt(bool bRefresh) => Satz.GetTrim("ueb_art", bRefresh);
		/// <summary>
		/// The numeric codes SONST_ART and STATUS are returned as stored, with no mapping to text
		/// in this class.
		/// </summary>
		public unsafe int getSonstigeKasseArt(bool bRefresh) => Satz.GetInt("sonst_art", bRefresh);
		public unsafe int getStatus(bool bRefresh) => Satz.GetInt("status", bRefresh);
		public unsafe string getProgrammversionKasse(bool bRefresh) => Satz.GetTrim("vers_kasse", bRefresh);
		public unsafe string getUpdateAuftrag(bool bRefresh) => Satz.GetTrim("upd_auftr", bRefresh);
		/// <summary>
		/// Each alternative branch comes with from and to dates held as text fields, not as
		/// DateTime, so any parsing or range check is left to the caller.
		/// </summary>
		public unsafe string getAlternativFiliale1(bool bRefresh) => Satz.GetTrim("alt_fil1", bRefresh);
		public unsafe string getAlternativFiliale1VonDatum(bool bRefresh) => Satz.GetTrim("alt_fil1vo", bRefresh);
		public unsafe string getAlternativFiliale1BisDatum(bool bRefresh) => Satz.GetTrim("alt_fil1bi", bRefresh);
		public unsafe string getAlternativFiliale2(bool bRefresh) => Satz.GetTrim("alt_fil2", bRefresh);
		public unsafe string getAlternativFiliale2VonDatum(bool bRefresh) => Satz.GetTrim("alt_fil2vo", bRefresh);
		public unsafe string getAlternativFiliale2BisDatum(bool bRefresh) => Satz.GetTrim("alt_fil2bi", bRefresh);
		/// <summary>
		/// Transfer dates are DateTime values read through GetDatum, while the matching times
		/// UEB_ZEIT and ALT_UEBZT are separate text fields.
		/// </summary>
		public unsafe System.DateTime getLetzteUebertragungDatum(bool bRefresh) => Satz.GetDatum("ueb_datum", bRefresh);
		public unsafe string getLetzteUebertragungZeit(bool bRefresh) => Satz.GetTrim("ueb_zeit", bRefresh);
		public unsafe System.DateTime getAltUebertragungDatum(bool bRefresh) => Satz.GetDatum("alt_uebdat", bRefresh);
		public unsafe string getAltUebertragungZeit(bool bRefresh) => Satz.GetTrim("alt_uebzt", bRefresh);
		public unsafe System.DateTime getLetzteBildUebertragungDatum(bool bRefresh) => Satz.GetDatum("bild_uebdt", bRefresh);
		public unsafe System.DateTime getAltBildUebertragungDatum(bool bRefresh) => Satz.GetDatum("alt_bilddt", bRefresh);
		/// <summary>
		/// Read as a DateTime like the transfer dates; setInventurdatum writes it back as one.
		/// </summary>
		public unsafe System.DateTime getInventurdatum(bool bRefresh) => Satz.GetDatum("inv_datum", bRefresh);
		/// <summary>
		/// The last external IDs for sales and returns are kept as trimmed text, so no numeric
		/// order between them is implied.
		/// </summary>
		public unsafe string getLetzteExterneIDVerkauf(bool bRefresh) => Satz.GetTrim("ext_id_vk", bRefresh);
		public unsafe string getLetzteExterneIDRuecknahme(bool bRefresh) => Satz.GetTrim("ext_id_rck", bRefresh);
		/// <summary>
		/// The inactive flag and its reason code are separate fields, and setting one leaves the
		/// other unchanged.
		/// </summary>
		public unsafe bool getInaktiv(bool bRefresh) => Satz.GetBool("inaktiv", bRefresh);
		public unsafe int getInaktivGrund(bool bRefresh) => Satz.GetInt("inakt_grd", bRefresh);
		/// <summary>
		/// ABFRAGEST is a GetBool flag; the four FF_ text fields below are read independently of
		/// it.
		/// </summary>
		public unsafe bool getAbfragestation(bool bRefresh) => Satz.GetBool("abfragest", bRefresh);
		public unsafe string getAbfragestationFootFit(bool bRefresh) => Satz.GetTrim("ff_funkt", bRefresh);
		public unsafe string getAbfragestationFootFit_Lagerabfrage(bool bRefresh) => Satz.GetTrim("ff_lager", bRefresh);
		public unsafe string getAbfragestationFootFit_BackOffice(bool bRefresh) => Satz.GetTrim("ff_backoff", bRefresh);
		public unsafe string getAbfragestationFootFit_Zeiterfassung(bool bRefresh) => Satz.GetTrim("ff_zeit", bRefresh);
		/// <summary>
		/// Each of these switches is a separate GetBool field, so any combination can be stored.
		/// </summary>
		public unsafe bool getVerkaufAbrufen(bool bRefresh) => Satz.GetBool("verk_abruf", bRefresh);
		public unsafe bool getBackOfficeBuchungenVerarbeiten(bool bRefresh) => Satz.GetBool("bo_buchen", bRefresh);
		public unsafe bool getBetragsruecknahmenVerbuchen(bool bRefresh) => Satz.GetBool("betragsrck", bRefresh);
		public unsafe bool getDatenZurueckuebertragen(bool bRefresh) => Satz.GetBool("daten_rck", bRefresh);
		public unsafe bool getBilderUebertragen(bool bRefresh) => Satz.GetBool("bilder_ueb", bRefresh);
		public unsafe bool getDokumentenVersand(bool bRefresh) => Satz.GetBool("dok_versnd", bRefresh);
		public unsafe bool getVerkNrIstFiliale(bool bRefresh) => Satz.GetBool("verknr_fil", bRefresh);
		/// <summary>
		/// The customer number range is two text fields; nothing here checks that the lower end
		/// does not exceed the upper.
		/// </summary>
		public unsafe string getKundenNrVon(bool bRefresh) => Satz.GetTrim("kundnr_von", bRefresh);
		public unsafe string getKundenNrBis(bool bRefresh) => Satz.GetTrim("kundnr_bis", bRefresh);
		public unsafe int getKundeNeuMerkmal(bool bRefresh) => Satz.GetInt("kd_neumm", bRefresh);
		public unsafe int getKundeGeaendertMerkmal(bool bRefresh) => Satz.GetInt("kd_aendmm", bRefresh);
		/// <summary>
		/// URL and PORT are separate fields: the port is an int, the URL trimmed text.
		/// </summary>
		public unsafe string getURL(bool bRefresh) => Satz.GetTrim("url", bRefresh);
		public unsafe int getPort(bool bRefresh) => Satz.GetInt("port", bRefresh);
		public unsafe int getMailOrderFTP(bool bRefresh) => Satz.GetInt("mo_ftp", bRefresh);
		public unsafe string getLieferantZeigen(bool bRefresh) => Satz.GetTrim("lief_zeig", bRefresh);
		/// <summary>
		/// The password fields are plain trimmed text fields, one per function, each with a
		/// matching setter further down.
		/// </summary>
		public unsafe string getPasswortKasse(bool bRefresh) => Satz.GetTrim("pw_kasse", bRefresh);
		public unsafe string getPasswortStatistik(bool bRefresh) => Satz.GetTrim("pw_statist", bRefresh);
		public unsafe string getPasswortSchublade(bool bRefresh) => Satz.GetTrim("pw_schubl", bRefresh);
		public unsafe string getPasswortStorno(bool bRefresh) => Satz.GetTrim("pw_storno", bRefresh);
		public unsafe string getPasswortAbschluss(bool bRefresh) => Satz.GetTrim("pw_abschl", bRefresh);
		public unsafe string getPasswortJournal(bool bRefresh) => Satz.GetTrim("pw_journal", bRefresh);
		public unsafe string getPasswortZeitaenderung(bool bRefresh) => Satz.GetTrim("pw_zeitaen", bRefresh);
		public unsafe string getPasswortEKAnzeige(bool bRefresh) => Satz.GetTrim("pw_ekanz", bRefresh);
		public unsafe string getPasswortLager(bool bRefresh) => Satz.GetTrim("pw_lager", bRefresh);
		public unsafe string getPasswortGutschein(bool bRefresh) => Satz.GetTrim("pw_gutsch", bRefresh);
		public unsafe string getPasswortProzentCoupon(bool bRefresh) => Satz.GetTrim("pw_prozcou", bRefresh);
		public unsafe string getPasswortBetragsruecknahme(bool bRefresh) => Satz.GetTrim("pw_betrrck", bRefresh);
		public unsafe string getPasswortRKSV(bool bRefresh) => Satz.GetTrim("pw_rksv", bRefresh);
		public unsafe string getPasswortRKSV_MeldungenStoerungen(bool bRefresh) => Satz.GetTrim("pw_rksv_ms", bRefresh);
		public unsafe string getPasswortRKSV_SicherungEArchiv(bool bRefresh) => Satz.GetTrim("pw_rksv_se", bRefresh);
		public unsafe string getCloudConnectorINI_POSXChange(bool bRefresh) => Satz.GetTrim("cc_posxini", bRefresh);
		public unsafe string getAISerienNrKasse(bool bRefresh) => Satz.GetTrim("ai_serienr", bRefresh);
		public unsafe string getKassenRichtlinie(bool bRefresh) => Satz.GetTrim("richtlinie", bRefresh);
		public unsafe string getHardwareHerstellerSysteminfo(bool bRefresh) => Satz.GetTrim("hw_herst", bRefresh);
		public unsafe string getHardwareModellSysteminfo(bool bRefresh) => Satz.GetTrim("hw_modell", bRefresh);
		/// <summary>
		/// The dates from ANSCHAFFDT to EINLAG_DAT are ISO date strings read as trimmed text,
		/// unlike the DateTime fields above; their format is not checked here.
		/// </summary>
		public unsafe string getAnschaffungDatumISO(bool bRefresh) => Satz.GetTrim("anschaffdt", bRefresh);
		public unsafe string getInbetriebnahmeDatumISO(bool bRefresh) => Satz.GetTrim("inbetr_dat", bRefresh);
		public unsafe string getAusserbetriebnahmeDatumISO(bool bRefresh) => Satz.GetTrim("ausserbdat", bRefresh);
		public unsafe string getAusserbetriebnahmeGrund(bool bRefresh) => Satz.GetTrim("ausserbgrd", bRefresh);
		public unsafe string getEinlagerungDatumVonISO(bool bRefresh) => Satz.GetTrim("einlag_dat", bRefresh);
		public unsafe string getEinlagerungFiliale(bool bRefresh) => Satz.GetTrim("einlag_fil", bRefresh);
		public unsafe string getELSTER_MeldungAbwFirma(bool bRefresh) => Satz.GetTrim("elst_abwfa", bRefresh);
		public unsafe string getELSTER_Bemerkungen(bool bRefresh) => Satz.GetTrim("elst_bemer", bRefresh);
		public unsafe string getHardwareHerstellerModellManuell(bool bRefresh) => Satz.GetTrim("hw_manuell", bRefresh);
		/// <summary>
		/// The TSE ID is numeric, while its serial number is text.
		/// </summary>
		public unsafe int getTSEID(bool bRefresh) => Satz.GetInt("tseid", bRefresh);
		public unsafe string getTSESerienNr(bool bRefresh) => Satz.GetTrim("tse_sernr", bRefresh);
		/// <summary>
		/// The till number is the key, so it goes through Stammdaten.SetzeNummer together with
		/// bDupKey; every other setter below calls Satz.Set directly.
		/// </summary>
		public unsafe bool setNummer(bool bDupKey, string strNummer, bool bWrite) => Stammdaten.SetzeNummer(Satz, "kasse", bDupKey, strNummer, bWrite);
		/// <summary>
		/// Each setter passes bWrite on and returns the bool that Satz.Set reports; the value is
		/// passed on with no trimming in this class.
		/// </summary>
		public unsafe bool setName(string strName, bool bWrite) => Satz.Set("name", strName, bWrite);
		public unsafe bool setFiliale(string strFiliale, bool bWrite) => Satz.Set("filiale", strFiliale, bWrite);
		public unsafe bool setFehlerFiliale(string strFehlerFiliale, bool bWrite) => Satz.Set("fehler_fil", strFehlerFiliale, bWrite);
		public unsafe bool setGlobalIniSection(string strGlobalIniSection, bool bWrite) => Satz.Set("ini_sect", strGlobalIniSection, bWrite);
		public unsafe bool setUebertragungsArt(string strUebertragungsArt, bool bWrite) => Satz.Set("ueb_art", strUebertragungsArt, bWrite);
		public unsafe bool setSonstigeKasseArt(int iSonstigeKasseArt, bool bWrite) => Satz.Set("sonst_art", iSonstigeKasseArt, bWrite);
		public unsafe bool setStatus(int iStatus, bool bWrite) => Satz.Set("status", iStatus, bWrite);
		public unsafe bool setProgrammversionKasse(string strProgrammversionKasse, bool bWrite) => Satz.Set("vers_kasse", strProgrammversionKasse, bWrite);
		public unsafe bool setUpdateAuftrag(string strUpdateAuftrag, bool bWrite) => Satz.Set("upd_auftr", strUpdateAuftrag, bWrite);
		public unsafe bool setAlternativFiliale1(string strAlternativFiliale1, bool bWrite) => Satz.Set("alt_fil1", strAlternativFiliale1, bWrite);
		/// <summary>
		/// The from and to dates of an alternative branch are written as separate strings, so the
		/// caller keeps them in step.
		/// </summary>
		public unsafe bool setAlternativFiliale1VonDatum(string strAlternativFiliale1VonDatum, bool bWrite) => Satz.Set("alt_fil1vo", strAlternativFiliale1VonDatum, bWrite);
		public unsafe bool setAlternativFiliale1BisDatum(string strAlternativFiliale1BisDatum, bool bWrite) => Satz.Set("alt_fil1bi", strAlternativFiliale1BisDatum, bWrite);
		public unsafe bool setAlternativFiliale2(string strAlternativFiliale2, bool bWrite) => Satz.Set("alt_fil2", strAlternativFiliale2, bWrite);
		public unsafe bool setAlternativFiliale2VonDatum(string strAlternativFiliale2VonDatum, bool bWrite) => Satz.Set("alt_fil2vo", strAlternativFiliale2VonDatum, bWrite);
		public unsafe bool setAlternativFiliale2BisDatum(string strAlternativFiliale2BisDatum, bool bWrite) => Satz.Set("alt_fil2bi", strAlternativFiliale2BisDatum, bWrite);
		/// <summary>
		/// These DateTime setters pair with the GetDatum getters; the time strings UEB_ZEIT and
		/// ALT_UEBZT are written by their own setters.
		/// </summary>
		public unsafe bool setLetzteUebertragungDatum(System.DateTime dtDatum, bool bWrite) => Satz.Set("ueb_datum", dtDatum, bWrite);
		public unsafe bool setLetzteUebertragungZeit(string strLetzteUebertragungZeit, bool bWrite) => Satz.Set("ueb_zeit", strLetzteUebertragungZeit, bWrite);
		public unsafe bool setAltUebertragungDatum(System.DateTime dtDatum, bool bWrite) => Satz.Set("alt_uebdat", dtDatum, bWrite);
		public unsafe bool setAltUebertragungZeit(string strAltUebertragungZeit, bool bWrite) => Satz.Set("alt_uebzt", strAltUebertragungZeit, bWrite);
		public unsafe bool setLetzteBildUebertragungDatum(System.DateTime dtDatum, bool bWrite) => Satz.Set("bild_uebdt", dtDatum, bWrite);
		public unsafe bool setAltBildUebertragungDatum(System.DateTime dtDatum, bool bWrite) => Satz.Set("alt_bilddt", dtDatum, bWrite);
		public unsafe bool setInventurdatum(System.DateTime dtDatum, bool bWrite) => Satz.Set("inv_datum", dtDatum, bWrite);
		public unsafe bool setLetzteExterneIDVerkauf(string strLetzteExterneIDVerkauf, bool bWrite) => Satz.Set("ext_id_vk", strLetzteExterneIDVerkauf, bWrite);
		public unsafe bool setLetzteExterneIDRuecknahme(string strLetzteExterneIDRuecknahme, bool bWrite) => Satz.Set("ext_id_rck", strLetzteExterneIDRuecknahme, bWrite);
		public unsafe bool setInaktiv(bool bInaktiv, bool bWrite) => Satz.Set("inaktiv", bInaktiv, bWrite);
		public unsafe bool setInaktivGrund(int iInaktivGrund, bool bWrite) => Satz.Set("inakt_grd", iInaktivGrund, bWrite);
		public unsafe bool setAbfragestation(bool bAbfragestation, bool bWrite) => Satz.Set("abfragest", bAbfragestation, bWrite);
		public unsafe bool setAbfragestationFootFit(string strAbfragestationFootFit, bool bWrite) => Satz.Set("ff_funkt", strAbfragestationFootFit, bWrite);
		public unsafe bool setAbfragestationFootFit_Lagerabfrage(string strAbfragestationFootFit_Lagerabfrage, bool bWrite) => Satz.Set("ff_lager", strAbfragestationFootFit_Lagerabfrage, bWrite);
		public unsafe bool setAbfragestationFootFit_BackOffice(string strAbfragestationFootFit_BackOffice, bool bWrite) => Satz.Set("ff_backoff", strAbfragestationFootFit_BackOffice, bWrite);
		public unsafe bool setAbfragestationFootFit_Zeiterfassung(string strAbfragestationFootFit_Zeiterfassung, bool bWrite) => Satz.Set("ff_zeit", strAbfragestationFootFit_Zeiterfassung, bWrite);
		public unsafe bool setVerkaufAbrufen(bool bVerkaufAbrufen, bool bWrite) => Satz.Set("verk_abruf", bVerkaufAbrufen, bWrite);
		public unsafe bool setBackOfficeBuchungenVerarbeiten(bool bBackOfficeBuchungenVerarbeiten, bool bWrite) => Satz.Set("bo_buchen", bBackOfficeBuchungenVerarbeiten, bWrite);
		public unsafe bool setBetragsruecknahmenVerbuchen(bool bBetragsruecknahmenVerbuchen, bool bWrite) => Satz.Set("betragsrck", bBetragsruecknahmenVerbuchen, bWrite);
		public unsafe bool setDatenZurueckuebertragen(bool bDatenZurueckuebertragen, bool bWrite) => Satz.Set("daten_rck", bDatenZurueckuebertragen, bWrite);
		public unsafe bool setBilderUebertragen(bool bBilderUebertragen, bool bWrite) => Satz.Set("bilder_ueb", bBilderUebertragen, bWrite);
		public unsafe bool setDokumentenVersand(bool bDokumentenVersand, bool bWrite) => Satz.Set("dok_versnd", bDokumentenVersand, bWrite);
		public unsafe bool setVerkNrIstFiliale(bool bVerkNrIstFiliale, bool bWrite) => Satz.Set("verknr_fil", bVerkNrIstFiliale, bWrite);
		/// <summary>
		/// The two ends of the customer number range are written one at a time, each with its own
		/// bWrite.
		/// </summary>
		public unsafe bool setKundenNrVon(string strKundenNrVon, bool bWrite) => Satz.Set("kundnr_von", strKundenNrVon, bWrite);
		public unsafe bool setKundenNrBis(string strKundenNrBis, bool bWrite) => Satz.Set("kundnr_bis", strKundenNrBis, bWrite);
		public unsafe bool setKundeNeuMerkmal(int iKundeNeuMerkmal, bool bWrite) => Satz.Set("kd_neumm", iKundeNeuMerkmal, bWrite);
		public unsafe bool setKundeGeaendertMerkmal(int iKundeGeaendertMerkmal, bool bWrite) => Satz.Set("kd_aendmm", iKundeGeaendertMerkmal, bWrite);
		public unsafe bool setURL(string strURL, bool bWrite) => Satz.Set("url", strURL, bWrite);
		public unsafe bool setPort(int lPort, bool bWrite) => Satz.Set("port", lPort, bWrite);
		public unsafe bool setMailOrderFTP(int iMailOrderFTP, bool bWrite) => Satz.Set("mo_ftp", iMailOrderFTP, bWrite);
		public unsafe bool setLieferantZeigen(string strLieferantZeigen, bool bWrite) => Satz.Set("lief_zeig", strLieferantZeigen, bWrite);
		/// <summary>
		/// The password setters hand the string on unchanged; trimming takes place only when the
		/// getters read through GetTrim.
		/// </summary>
		public unsafe bool setPasswortKasse(string strPasswortKasse, bool bWrite) => Satz.Set("pw_kasse", strPasswortKasse, bWrite);
		public unsafe bool setPasswortStatistik(string strPasswortStatistik, bool bWrite) => Satz.Set("pw_statist", strPasswortStatistik, bWrite);
		public unsafe bool setPasswortSchublade(string strPasswortSchublade, bool bWrite) => Satz.Set("pw_schubl", strPasswortSchublade, bWrite);
		public unsafe bool setPasswortStorno(string strPasswortStorno, bool bWrite) => Satz.Set("pw_storno", strPasswortStorno, bWrite);
		public unsafe bool setPasswortAbschluss(string strPasswortAbschluss, bool bWrite) => Satz.Set("pw_abschl", strPasswortAbschluss, bWrite);
		public unsafe bool setPasswortJournal(string strPasswortJournal, bool bWrite) => Satz.Set("pw_journal", strPasswortJournal, bWrite);
		public unsafe bool setPasswortZeitaenderung(string strPasswortZeitaenderung, bool bWrite) => Satz.Set("pw_zeitaen", strPasswortZeitaenderung, bWrite);
		public unsafe bool setPasswortEKAnzeige(string strPasswortEKAnzeige, bool bWrite) => Satz.Set("pw_ekanz", strPasswortEKAnzeige, bWrite);
		public unsafe bool setPasswortLager(string strPasswortLager, bool bWrite) => Satz.Set("pw_lager", strPasswortLager, bWrite);
		public unsafe bool setPasswortGutschein(string strPasswortGutschein, bool bWrite) => Satz.Set("pw_gutsch", strPasswortGutschein, bWrite);
		public unsafe bool setPasswortProzentCoupon(string strPasswortProzentCoupon, bool bWrite) => Satz.Set("pw_prozcou", strPasswortProzentCoupon, bWrite);
		public unsafe bool setPasswortBetragsruecknahme(string strPasswortBetragsruecknahme, bool bWrite) => Satz.Set("pw_betrrck", strPasswortBetragsruecknahme, bWrite);
		public unsafe bool setPasswortRKSV(string strPasswortRKSV, bool bWrite) => Satz.Set("pw_rksv", strPasswortRKSV, bWrite);
		public unsafe bool setPasswortRKSV_MeldungenStoerungen(string strPasswortRKSV_MeldungenStoerungen, bool bWrite) => Satz.Set("pw_rksv_ms", strPasswortRKSV_MeldungenStoerungen, bWrite);
		public unsafe bool setPasswortRKSV_SicherungEArchiv(string strPasswortRKSV_SicherungEArchiv, bool bWrite) => Satz.Set("pw_rksv_se", strPasswortRKSV_SicherungEArchiv, bWrite);
		public unsafe bool setCloudConnectorINI_POSXChange(string strCloudConnectorINI_POSXChange, bool bWrite) => Satz.Set("cc_posxini", strCloudConnectorINI_POSXChange, bWrite);
		public unsafe bool setAISerienNrKasse(string strAISerienNrKasse, bool bWrite) => Satz.Set("ai_serienr", strAISerienNrKasse, bWrite);
		public unsafe bool setKassenRichtlinie(string strKassenRichtlinie, bool bWrite) => Satz.Set("richtlinie", strKassenRichtlinie, bWrite);
		public unsafe bool setHardwareHerstellerSysteminfo(string strHardwareHerstellerSysteminfo, bool bWrite) => Satz.Set("hw_herst", strHardwareHerstellerSysteminfo, bWrite);
		public unsafe bool setHardwareModellSysteminfo(string strHardwareModellSysteminfo, bool bWrite) => Satz.Set("hw_modell", strHardwareModellSysteminfo, bWrite);
		/// <summary>
		/// The ISO date setters take strings and store them without any parsing in this class.
		/// </summary>
		public unsafe bool setAnschaffungDatumISO(string strAnschaffungDatumISO, bool bWrite) => Satz.Set("anschaffdt", strAnschaffungDatumISO, bWrite);
		public unsafe bool setInbetriebnahmeDatumISO(string strInbetriebnahmeDatumISO, bool bWrite) => Satz.Set("inbetr_dat", strInbetriebnahmeDatumISO, bWrite);
		public unsafe bool setAusserbetriebnahmeDatumISO(string strAusserbetriebnahmeDatumISO, bool bWrite) => Satz.Set("ausserbdat", strAusserbetriebnahmeDatumISO, bWrite);
		public unsafe bool setAusserbetriebnahmeGrund(string strAusserbetriebnahmeGrund, bool bWrite) => Satz.Set("ausserbgrd", strAusserbetriebnahmeGrund, bWrite);
		public unsafe bool setEinlagerungDatumVonISO(string strEinlagerungDatumVonISO, bool bWrite) => Satz.Set("einlag_dat", strEinlagerungDatumVonISO, bWrite);
		public unsafe bool setEinlagerungFiliale(string strEinlagerungFiliale, bool bWrite) => Satz.Set("einlag_fil", strEinlagerungFiliale, bWrite);
		public unsafe bool setELSTER_MeldungAbwFirma(string strELSTER_MeldungAbwFirma, bool bWrite) => Satz.Set("elst_abwfa", strELSTER_MeldungAbwFirma, bWrite);
		public unsafe bool setELSTER_Bemerkungen(string strELSTER_Bemerkungen, bool bWrite) => Satz.Set("elst_bemer", strELSTER_Bemerkungen, bWrite);
		public unsafe bool setHardwareHerstellerModellManuell(string strHardwareHerstellerModellManuell, bool bWrite) => Satz.Set("hw_manuell", strHardwareHerstellerModellManuell, bWrite);
		/// <summary>
		/// TSEID is set as an int and its serial number as a string, matching their getters.
		/// </summary>
		public unsafe bool setTSEID(int iTSEID, bool bWrite) => Satz.Set("tseid", iTSEID, bWrite);
		public unsafe bool setTSESerienNr(string strTSESerienNr, bool bWrite) => Satz.Set("tse_sernr", strTSESerienNr, bWrite);
		/// <summary>
		/// True only when Satz resolves to a record and that record reports itself valid.
		/// </summary>
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
	}
}
