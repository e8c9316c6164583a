using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Kasse
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pKasse);
		public unsafe AI_Kasse()
		{
			this.m_pKasse = Nativ.Zeiger<CAI_Kasse>(new DBSatz("filstat"));
		}
		private static readonly DBSatzListe s_Kassen = new DBSatzListe("filstat");
		public unsafe void jwm()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pKasse);
			this.m_pKasse = null;
		}
		/// <summary>
		/// The tills of FILSTAT, by till number with sort_nr; the third flag, false in every call,
		/// is not shown by the code.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_Kasse[] getObjList(MiroRo.Basisdaten.AI_Kasse.SortModus modus, bool bRefresh, bool bRefresh2)
		{
			if (bRefresh2)
				throw new NotImplementedException("AI_Kasse.getObjList(bRefresh2)");
			List<DBSatz> l = s_Kassen.Saetze(bRefresh).FindAll(s => s.GetTrim("kasse", false) != "");
			if (modus == SortModus.sort_nr)
				l.Sort((x, y) => DBSatz.VergleicheNr(x, y, "kasse"));
			MiroRo.Basisdaten.AI_Kasse[] a = new MiroRo.Basisdaten.AI_Kasse[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Kasse(Nativ.Zeiger<CAI_Kasse>(l[i]));
			return a;
		}
		public unsafe static MiroRo.Basisdaten.AI_Kasse getObject(string strNr, bool bRefresh)
		{
			DBSatz satz = s_Kassen.SucheNrText("kasse", strNr, bRefresh);
			return satz != null ? new MiroRo.Basisdaten.AI_Kasse(Nativ.Zeiger<CAI_Kasse>(satz)) : new MiroRo.Basisdaten.AI_Kasse();
		}
		public unsafe string getNummer(bool bRefresh) => Satz.GetTrim("kasse", bRefresh);
		public unsafe string getName(bool bRefresh) => Satz.GetTrim("name", bRefresh);
		public unsafe string getFiliale(bool bRefresh) => Satz.GetTrim("filiale", bRefresh);
		public unsafe string getFehlerFiliale(bool bRefresh) => Satz.GetTrim("fehler_fil", bRefresh);
		public unsafe string getGlobalIniSection(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getGlobalIniSection");
		public unsafe string getUebertragungsArt(bool bRefresh) => Satz.GetTrim("ueb_art", bRefresh);
		public unsafe int getSonstigeKasseArt(bool bRefresh) => Satz.GetInt("sonst_art", bRefresh);
		public unsafe int getStatus(bool bRefresh) => Satz.GetInt("status", bRefresh);
		public unsafe string getProgrammversionKasse(bool bRefresh) => Satz.GetTrim("vers_kasse", bRefresh);
		public unsafe string getUpdateAuftrag(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getUpdateAuftrag");
		public unsafe string getAlternativFiliale1(bool bRefresh) => Satz.GetTrim("alt_fil1", bRefresh);
		public unsafe string getAlternativFiliale1VonDatum(bool bRefresh) => Satz.GetTrim("alt1_von", bRefresh);
		public unsafe string getAlternativFiliale1BisDatum(bool bRefresh) => Satz.GetTrim("alt1_bis", bRefresh);
		public unsafe string getAlternativFiliale2(bool bRefresh) => Satz.GetTrim("alt_fil2", bRefresh);
		public unsafe string getAlternativFiliale2VonDatum(bool bRefresh) => Satz.GetTrim("alt2_von", bRefresh);
		public unsafe string getAlternativFiliale2BisDatum(bool bRefresh) => Satz.GetTrim("alt2_bis", bRefresh);
		public unsafe System.DateTime getLetzteUebertragungDatum(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getLetzteUebertragungDatum");
		public unsafe string getLetzteUebertragungZeit(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getLetzteUebertragungZeit");
		public unsafe System.DateTime getAltUebertragungDatum(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAltUebertragungDatum");
		public unsafe string getAltUebertragungZeit(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAltUebertragungZeit");
		public unsafe System.DateTime getLetzteBildUebertragungDatum(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getLetzteBildUebertragungDatum");
		public unsafe System.DateTime getAltBildUebertragungDatum(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAltBildUebertragungDatum");
		public unsafe System.DateTime getInventurdatum(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getInventurdatum");
		public unsafe string getLetzteExterneIDVerkauf(bool bRefresh) => Satz.GetTrim("lextid_vk", bRefresh);
		public unsafe string getLetzteExterneIDRuecknahme(bool bRefresh) => Satz.GetTrim("lextid_rk", bRefresh);
		public unsafe bool getInaktiv(bool bRefresh) => Satz.GetBool("inaktiv", bRefresh);
		public unsafe int getInaktivGrund(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getInaktivGrund");
		public unsafe bool getAbfragestation(bool bRefresh) => Satz.GetBool("abfrage", bRefresh);
		public unsafe string getAbfragestationFootFit(bool bRefresh) => Satz.GetTrim("abfr_ff", bRefresh);
		public unsafe string getAbfragestationFootFit_Lagerabfrage(bool bRefresh) => Satz.GetTrim("abfr_ff_la", bRefresh);
		public unsafe string getAbfragestationFootFit_BackOffice(bool bRefresh) => Satz.GetTrim("abfr_ff_bo", bRefresh);
		public unsafe string getAbfragestationFootFit_Zeiterfassung(bool bRefresh) => Satz.GetTrim("abfr_ff_ze", bRefresh);
		public unsafe bool getVerkaufAbrufen(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getVerkaufAbrufen");
		public unsafe bool getBackOfficeBuchungenVerarbeiten(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getBackOfficeBuchungenVerarbeiten");
		public unsafe bool getBetragsruecknahmenVerbuchen(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getBetragsruecknahmenVerbuchen");
		public unsafe bool getDatenZurueckuebertragen(bool bRefresh) => Satz.GetBool("daten_zur", bRefresh);
		public unsafe bool getBilderUebertragen(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getBilderUebertragen");
		public unsafe bool getDokumentenVersand(bool bRefresh) => Satz.GetBool("dok_vers", bRefresh);
		public unsafe bool getVerkNrIstFiliale(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getVerkNrIstFiliale");
		public unsafe string getKundenNrVon(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getKundenNrVon");
		public unsafe string getKundenNrBis(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getKundenNrBis");
		public unsafe int getKundeNeuMerkmal(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getKundeNeuMerkmal");
		public unsafe int getKundeGeaendertMerkmal(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getKundeGeaendertMerkmal");
		public unsafe string getURL(bool bRefresh) => Satz.GetTrim("url", bRefresh);
		public unsafe int getPort(bool bRefresh) => Satz.GetInt("port", bRefresh);
		public unsafe int getMailOrderFTP(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getMailOrderFTP");
		public unsafe string getLieferantZeigen(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getLieferantZeigen");
		public unsafe string getPasswortKasse(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortKasse");
		public unsafe string getPasswortStatistik(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortStatistik");
		public unsafe string getPasswortSchublade(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortSchublade");
		public unsafe string getPasswortStorno(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortStorno");
		public unsafe string getPasswortAbschluss(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortAbschluss");
		public unsafe string getPasswortJournal(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortJournal");
		public unsafe string getPasswortZeitaenderung(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortZeitaenderung");
		public unsafe string getPasswortEKAnzeige(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortEKAnzeige");
		public unsafe string getPasswortLager(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortLager");
		public unsafe string getPasswortGutschein(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortGutschein");
		public unsafe string getPasswortProzentCoupon(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortProzentCoupon");
		public unsafe string getPasswortBetragsruecknahme(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortBetragsruecknahme");
		public unsafe string getPasswortRKSV(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortRKSV");
		public unsafe string getPasswortRKSV_MeldungenStoerungen(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortRKSV_MeldungenStoerungen");
		public unsafe string getPasswortRKSV_SicherungEArchiv(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortRKSV_SicherungEArchiv");
		public unsafe string getCloudConnectorINI_POSXChange(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getCloudConnectorINI_POSXChange");
		public unsafe string getAISerienNrKasse(bool bRefresh) => Satz.GetTrim("ai_sernr", bRefresh);
		public unsafe string getKassenRichtlinie(bool bRefresh) => Satz.GetTrim("richtlinie", bRefresh);
		public unsafe string getHardwareHerstellerSysteminfo(bool bRefresh) => Satz.GetTrim("hw_herst", bRefresh);
		public unsafe string getHardwareModellSysteminfo(bool bRefresh) => Satz.GetTrim("hw_modell", bRefresh);
		public unsafe string getAnschaffungDatumISO(bool bRefresh) => Satz.GetTrim("ansch_dat", bRefresh);
		public unsafe string getInbetriebnahmeDatumISO(bool bRefresh) => Satz.GetTrim("inbetr_dat", bRefresh);
		public unsafe string getAusserbetriebnahmeDatumISO(bool bRefresh) => Satz.GetTrim("ausser_dat", bRefresh);
		public unsafe string getAusserbetriebnahmeGrund(bool bRefresh) => Satz.GetTrim("ausser_grd", bRefresh);
		public unsafe string getEinlagerungDatumVonISO(bool bRefresh) => Satz.GetTrim("einl_dat", bRefresh);
		public unsafe string getEinlagerungFiliale(bool bRefresh) => Satz.GetTrim("einl_fil", bRefresh);
		public unsafe string getELSTER_MeldungAbwFirma(bool bRefresh) => Satz.GetTrim("el_abwfirm", bRefresh);
		public unsafe string getELSTER_Bemerkungen(bool bRefresh) => Satz.GetTrim("el_bemerk", bRefresh);
		public unsafe string getHardwareHerstellerModellManuell(bool bRefresh) => Satz.GetTrim("hw_manuell", bRefresh);
		public unsafe int getTSEID(bool bRefresh) => Satz.GetInt("tse_id", bRefresh);
		public unsafe string getTSESerienNr(bool bRefresh) => Satz.GetTrim("tse_sernr", bRefresh);
		public unsafe bool setNummer(bool bDupKey, string strNummer, bool bWrite) => throw new NotImplementedException("AI_Kasse.setNummer");
		public unsafe bool setName(string strName, bool bWrite) => Satz.Set("name", strName, bWrite);
		public unsafe bool setFiliale(string strFiliale, bool bWrite) => Satz.Set("filiale", strFiliale, bWrite);
		public unsafe bool setFehlerFiliale(string strFehlerFiliale, bool bWrite) => Satz.Set("fehler_fil", strFehlerFiliale, bWrite);
		public unsafe bool setGlobalIniSection(string strGlobalIniSection, bool bWrite) => throw new NotImplementedException("AI_Kasse.setGlobalIniSection");
		public unsafe bool setUebertragungsArt(string strUebertragungsArt, bool bWrite) => Satz.Set("ueb_art", strUebertragungsArt, bWrite);
		public unsafe bool setSonstigeKasseArt(int iSonstigeKasseArt, bool bWrite) => Satz.Set("sonst_art", iSonstigeKasseArt, bWrite);
		public unsafe bool setStatus(int iStatus, bool bWrite) => Satz.Set("status", iStatus, bWrite);
		public unsafe bool setProgrammversionKasse(string strProgrammversionKasse, bool bWrite) => Satz.Set("vers_kasse", strProgrammversionKasse, bWrite);
		public unsafe bool setUpdateAuftrag(string strUpdateAuftrag, bool bWrite) => throw new NotImplementedException("AI_Kasse.setUpdateAuftrag");
		public unsafe bool setAlternativFiliale1(string strAlternativFiliale1, bool bWrite) => Satz.Set("alt_fil1", strAlternativFiliale1, bWrite);
		public unsafe bool setAlternativFiliale1VonDatum(string strAlternativFiliale1VonDatum, bool bWrite) => Satz.Set("alt1_von", strAlternativFiliale1VonDatum, bWrite);
		public unsafe bool setAlternativFiliale1BisDatum(string strAlternativFiliale1BisDatum, bool bWrite) => Satz.Set("alt1_bis", strAlternativFiliale1BisDatum, bWrite);
		public unsafe bool setAlternativFiliale2(string strAlternativFiliale2, bool bWrite) => Satz.Set("alt_fil2", strAlternativFiliale2, bWrite);
		public unsafe bool setAlternativFiliale2VonDatum(string strAlternativFiliale2VonDatum, bool bWrite) => Satz.Set("alt2_von", strAlternativFiliale2VonDatum, bWrite);
		public unsafe bool setAlternativFiliale2BisDatum(string strAlternativFiliale2BisDatum, bool bWrite) => Satz.Set("alt2_bis", strAlternativFiliale2BisDatum, bWrite);
		public unsafe bool setLetzteUebertragungDatum(System.DateTime dtDatum, bool bWrite) => throw new NotImplementedException("AI_Kasse.setLetzteUebertragungDatum");
		public unsafe bool setLetzteUebertragungZeit(string strLetzteUebertragungZeit, bool bWrite) => throw new NotImplementedException("AI_Kasse.setLetzteUebertragungZeit");
		public unsafe bool setAltUebertragungDatum(System.DateTime dtDatum, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAltUebertragungDatum");
		public unsafe bool setAltUebertragungZeit(string strAltUebertragungZeit, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAltUebertragungZeit");
		public unsafe bool setLetzteBildUebertragungDatum(System.DateTime dtDatum, bool bWrite) => throw new NotImplementedException("AI_Kasse.setLetzteBildUebertragungDatum");
		public unsafe bool setAltBildUebertragungDatum(System.DateTime dtDatum, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAltBildUebertragungDatum");
		public unsafe bool setInventurdatum(System.DateTime dtDatum, bool bWrite) => throw new NotImplementedException("AI_Kasse.setInventurdatum");
		public unsafe bool setLetzteExterneIDVerkauf(string strLetzteExterneIDVerkauf, bool bWrite) => Satz.Set("lextid_vk", strLetzteExterneIDVerkauf, bWrite);
		public unsafe bool setLetzteExterneIDRuecknahme(string strLetzteExterneIDRuecknahme, bool bWrite) => Satz.Set("lextid_rk", strLetzteExterneIDRuecknahme, bWrite);
		public unsafe bool setInaktiv(bool bInaktiv, bool bWrite) => Satz.Set("inaktiv", bInaktiv, bWrite);
		public unsafe bool setInaktivGrund(int iInaktivGrund, bool bWrite) => throw new NotImplementedException("AI_Kasse.setInaktivGrund");
		public unsafe bool setAbfragestation(bool bAbfragestation, bool bWrite) => Satz.Set("abfrage", bAbfragestation, bWrite);
		public unsafe bool setAbfragestationFootFit(string strAbfragestationFootFit, bool bWrite) => Satz.Set("abfr_ff", strAbfragestationFootFit, bWrite);
		public unsafe bool setAbfragestationFootFit_Lagerabfrage(string strAbfragestationFootFit_Lagerabfrage, bool bWrite) => Satz.Set("abfr_ff_la", strAbfragestationFootFit_Lagerabfrage, bWrite);
		public unsafe bool setAbfragestationFootFit_BackOffice(string strAbfragestationFootFit_BackOffice, bool bWrite) => Satz.Set("abfr_ff_bo", strAbfragestationFootFit_BackOffice, bWrite);
		public unsafe bool setAbfragestationFootFit_Zeiterfassung(string strAbfragestationFootFit_Zeiterfassung, bool bWrite) => Satz.Set("abfr_ff_ze", strAbfragestationFootFit_Zeiterfassung, bWrite);
		public unsafe bool setVerkaufAbrufen(bool bVerkaufAbrufen, bool bWrite) => throw new NotImplementedException("AI_Kasse.setVerkaufAbrufen");
		public unsafe bool setBackOfficeBuchungenVerarbeiten(bool bBackOfficeBuchungenVerarbeiten, bool bWrite) => throw new NotImplementedException("AI_Kasse.setBackOfficeBuchungenVerarbeiten");
		public unsafe bool setBetragsruecknahmenVerbuchen(bool bBetragsruecknahmenVerbuchen, bool bWrite) => throw new NotImplementedException("AI_Kasse.setBetragsruecknahmenVerbuchen");
		public unsafe bool setDatenZurueckuebertragen(bool bDatenZurueckuebertragen, bool bWrite) => Satz.Set("daten_zur", bDatenZurueckuebertragen, bWrite);
		public unsafe bool setBilderUebertragen(bool bBilderUebertragen, bool bWrite) => throw new NotImplementedException("AI_Kasse.setBilderUebertragen");
		public unsafe bool setDokumentenVersand(bool bDokumentenVersand, bool bWrite) => Satz.Set("dok_vers", bDokumentenVersand, bWrite);
		public unsafe bool setVerkNrIstFiliale(bool bVerkNrIstFiliale, bool bWrite) => throw new NotImplementedException("AI_Kasse.setVerkNrIstFiliale");
		public unsafe bool setKundenNrVon(string strKundenNrVon, bool bWrite) => throw new NotImplementedException("AI_Kasse.setKundenNrVon");
		public unsafe bool setKundenNrBis(string strKundenNrBis, bool bWrite) => throw new NotImplementedException("AI_Kasse.setKundenNrBis");
		public unsafe bool setKundeNeuMerkmal(int iKundeNeuMerkmal, bool bWrite) => throw new NotImplementedException("AI_Kasse.setKundeNeuMerkmal");
		public unsafe bool setKundeGeaendertMerkmal(int iKundeGeaendertMerkmal, bool bWrite) => throw new NotImplementedException("AI_Kasse.setKundeGeaendertMerkmal");
		public unsafe bool setURL(string strURL, bool bWrite) => Satz.Set("url", strURL, bWrite);
		public unsafe bool setPort(int lPort, bool bWrite) => Satz.Set("port", lPort, bWrite);
		public unsafe bool setMailOrderFTP(int iMailOrderFTP, bool bWrite) => throw new NotImplementedException("AI_Kasse.setMailOrderFTP");
		public unsafe bool setLieferantZeigen(string strLieferantZeigen, bool bWrite) => throw new NotImplementedException("AI_Kasse.setLieferantZeigen");
		public unsafe bool setPasswortKasse(string strPasswortKasse, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortKasse");
		public unsafe bool setPasswortStatistik(string strPasswortStatistik, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortStatistik");
		public unsafe bool setPasswortSchublade(string strPasswortSchublade, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortSchublade");
		public unsafe bool setPasswortStorno(string strPasswortStorno, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortStorno");
		public unsafe bool setPasswortAbschluss(string strPasswortAbschluss, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortAbschluss");
		public unsafe bool setPasswortJournal(string strPasswortJournal, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortJournal");
		public unsafe bool setPasswortZeitaenderung(string strPasswortZeitaenderung, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortZeitaenderung");
		public unsafe bool setPasswortEKAnzeige(string strPasswortEKAnzeige, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortEKAnzeige");
		public unsafe bool setPasswortLager(string strPasswortLager, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortLager");
		public unsafe bool setPasswortGutschein(string strPasswortGutschein, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortGutschein");
		public unsafe bool setPasswortProzentCoupon(string strPasswortProzentCoupon, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortProzentCoupon");
		public unsafe bool setPasswortBetragsruecknahme(string strPasswortBetragsruecknahme, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortBetragsruecknahme");
		public unsafe bool setPasswortRKSV(string strPasswortRKSV, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortRKSV");
		public unsafe bool setPasswortRKSV_MeldungenStoerungen(string strPasswortRKSV_MeldungenStoerungen, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortRKSV_MeldungenStoerungen");
		public unsafe bool setPasswortRKSV_SicherungEArchiv(string strPasswortRKSV_SicherungEArchiv, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortRKSV_SicherungEArchiv");
		public unsafe bool setCloudConnectorINI_POSXChange(string strCloudConnectorINI_POSXChange, bool bWrite) => throw new NotImplementedException("AI_Kasse.setCloudConnectorINI_POSXChange");
		public unsafe bool setAISerienNrKasse(string strAISerienNrKasse, bool bWrite) => Satz.Set("ai_sernr", strAISerienNrKasse, bWrite);
		public unsafe bool setKassenRichtlinie(string strKassenRichtlinie, bool bWrite) => Satz.Set("richtlinie", strKassenRichtlinie, bWrite);
		public unsafe bool setHardwareHerstellerSysteminfo(string strHardwareHerstellerSysteminfo, bool bWrite) => Satz.Set("hw_herst", strHardwareHerstellerSysteminfo, bWrite);
		public unsafe bool setHardwareModellSysteminfo(string strHardwareModellSysteminfo, bool bWrite) => Satz.Set("hw_modell", strHardwareModellSysteminfo, bWrite);
		public unsafe bool setAnschaffungDatumISO(string strAnschaffungDatumISO, bool bWrite) => Satz.Set("ansch_dat", strAnschaffungDatumISO, bWrite);
		public unsafe bool setInbetriebnahmeDatumISO(string strInbetriebnahmeDatumISO, bool bWrite) => Satz.Set("inbetr_dat", strInbetriebnahmeDatumISO, bWrite);
		public unsafe bool setAusserbetriebnahmeDatumISO(string strAusserbetriebnahmeDatumISO, bool bWrite) => Satz.Set("ausser_dat", strAusserbetriebnahmeDatumISO, bWrite);
		public unsafe bool setAusserbetriebnahmeGrund(string strAusserbetriebnahmeGrund, bool bWrite) => Satz.Set("ausser_grd", strAusserbetriebnahmeGrund, bWrite);
		public unsafe bool setEinlagerungDatumVonISO(string strEinlagerungDatumVonISO, bool bWrite) => Satz.Set("einl_dat", strEinlagerungDatumVonISO, bWrite);
		public unsafe bool setEinlagerungFiliale(string strEinlagerungFiliale, bool bWrite) => Satz.Set("einl_fil", strEinlagerungFiliale, bWrite);
		public unsafe bool setELSTER_MeldungAbwFirma(string strELSTER_MeldungAbwFirma, bool bWrite) => Satz.Set("el_abwfirm", strELSTER_MeldungAbwFirma, bWrite);
		public unsafe bool setELSTER_Bemerkungen(string strELSTER_Bemerkungen, bool bWrite) => Satz.Set("el_bemerk", strELSTER_Bemerkungen, bWrite);
		public unsafe bool setHardwareHerstellerModellManuell(string strHardwareHerstellerModellManuell, bool bWrite) => Satz.Set("hw_manuell", strHardwareHerstellerModellManuell, bWrite);
		public unsafe bool setTSEID(int iTSEID, bool bWrite) => Satz.Set("tse_id", iTSEID, bWrite);
		public unsafe bool setTSESerienNr(string strTSESerienNr, bool bWrite) => Satz.Set("tse_sernr", strTSESerienNr, bWrite);
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
	}
}
