using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Kasse
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pKasse);
		public AI_Kasse()
		{
		}
		public unsafe void jwm()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pKasse);
			this.m_pKasse = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Kasse[] getObjList(MiroRo.Basisdaten.AI_Kasse.SortModus modus, bool bRefresh, bool bRefresh2) => throw new NotImplementedException("AI_Kasse.getObjList");  // AI_Kasse.cs:72 CS1501
		public unsafe static MiroRo.Basisdaten.AI_Kasse getObject(string strNr, bool bRefresh) => throw new NotImplementedException("AI_Kasse.getObject");  // AI_Kasse.cs:104 CS1501
		public unsafe string getNummer(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getNummer");  // AI_Kasse.cs:113 CS1501
		public unsafe string getName(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getName");  // AI_Kasse.cs:118 CS1501
		public unsafe string getFiliale(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getFiliale");  // AI_Kasse.cs:123 CS1501
		public unsafe string getFehlerFiliale(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getFehlerFiliale");  // AI_Kasse.cs:128 CS1501
		public unsafe string getGlobalIniSection(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getGlobalIniSection");  // AI_Kasse.cs:133 CS1501
		public unsafe string getUebertragungsArt(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getUebertragungsArt");  // AI_Kasse.cs:138 CS1501
		public unsafe int getSonstigeKasseArt(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getSonstigeKasseArt");  // AI_Kasse.cs:146 CS1501
		public unsafe int getStatus(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getStatus");  // AI_Kasse.cs:151 CS1501
		public unsafe string getProgrammversionKasse(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getProgrammversionKasse");  // AI_Kasse.cs:156 CS1501
		public unsafe string getUpdateAuftrag(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getUpdateAuftrag");  // AI_Kasse.cs:161 CS1501
		public unsafe string getAlternativFiliale1(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAlternativFiliale1");  // AI_Kasse.cs:166 CS1501
		public unsafe string getAlternativFiliale1VonDatum(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAlternativFiliale1VonDatum");  // AI_Kasse.cs:171 CS1501
		public unsafe string getAlternativFiliale1BisDatum(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAlternativFiliale1BisDatum");  // AI_Kasse.cs:176 CS1501
		public unsafe string getAlternativFiliale2(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAlternativFiliale2");  // AI_Kasse.cs:181 CS1501
		public unsafe string getAlternativFiliale2VonDatum(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAlternativFiliale2VonDatum");  // AI_Kasse.cs:186 CS1501
		public unsafe string getAlternativFiliale2BisDatum(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAlternativFiliale2BisDatum");  // AI_Kasse.cs:191 CS1501
		public unsafe System.DateTime getLetzteUebertragungDatum(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getLetzteUebertragungDatum");  // AI_Kasse.cs:200 CS1501
		public unsafe string getLetzteUebertragungZeit(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getLetzteUebertragungZeit");  // AI_Kasse.cs:205 CS1501
		public unsafe System.DateTime getAltUebertragungDatum(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAltUebertragungDatum");  // AI_Kasse.cs:214 CS1501
		public unsafe string getAltUebertragungZeit(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAltUebertragungZeit");  // AI_Kasse.cs:219 CS1501
		public unsafe System.DateTime getLetzteBildUebertragungDatum(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getLetzteBildUebertragungDatum");  // AI_Kasse.cs:224 CS1501
		public unsafe System.DateTime getAltBildUebertragungDatum(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAltBildUebertragungDatum");  // AI_Kasse.cs:229 CS1501
		public unsafe System.DateTime getInventurdatum(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getInventurdatum");  // AI_Kasse.cs:234 CS1501
		public unsafe string getLetzteExterneIDVerkauf(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getLetzteExterneIDVerkauf");  // AI_Kasse.cs:239 CS1501
		public unsafe string getLetzteExterneIDRuecknahme(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getLetzteExterneIDRuecknahme");  // AI_Kasse.cs:244 CS1501
		public unsafe bool getInaktiv(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getInaktiv");  // AI_Kasse.cs:254 CS1501
		public unsafe int getInaktivGrund(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getInaktivGrund");  // AI_Kasse.cs:262 CS1501
		public unsafe bool getAbfragestation(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAbfragestation");  // AI_Kasse.cs:268 CS1501
		public unsafe string getAbfragestationFootFit(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAbfragestationFootFit");  // AI_Kasse.cs:273 CS1501
		public unsafe string getAbfragestationFootFit_Lagerabfrage(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAbfragestationFootFit_Lagerabfrage");  // AI_Kasse.cs:278 CS1501
		public unsafe string getAbfragestationFootFit_BackOffice(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAbfragestationFootFit_BackOffice");  // AI_Kasse.cs:283 CS1501
		public unsafe string getAbfragestationFootFit_Zeiterfassung(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAbfragestationFootFit_Zeiterfassung");  // AI_Kasse.cs:288 CS1501
		public unsafe bool getVerkaufAbrufen(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getVerkaufAbrufen");  // AI_Kasse.cs:294 CS1501
		public unsafe bool getBackOfficeBuchungenVerarbeiten(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getBackOfficeBuchungenVerarbeiten");  // AI_Kasse.cs:300 CS1501
		public unsafe bool getBetragsruecknahmenVerbuchen(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getBetragsruecknahmenVerbuchen");  // AI_Kasse.cs:306 CS1501
		public unsafe bool getDatenZurueckuebertragen(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getDatenZurueckuebertragen");  // AI_Kasse.cs:312 CS1501
		public unsafe bool getBilderUebertragen(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getBilderUebertragen");  // AI_Kasse.cs:318 CS1501
		public unsafe bool getDokumentenVersand(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getDokumentenVersand");  // AI_Kasse.cs:324 CS1501
		public unsafe bool getVerkNrIstFiliale(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getVerkNrIstFiliale");  // AI_Kasse.cs:330 CS1501
		public unsafe string getKundenNrVon(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getKundenNrVon");  // AI_Kasse.cs:339 CS1501
		public unsafe string getKundenNrBis(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getKundenNrBis");  // AI_Kasse.cs:344 CS1501
		public unsafe int getKundeNeuMerkmal(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getKundeNeuMerkmal");  // AI_Kasse.cs:349 CS1501
		public unsafe int getKundeGeaendertMerkmal(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getKundeGeaendertMerkmal");  // AI_Kasse.cs:354 CS1501
		public unsafe string getURL(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getURL");  // AI_Kasse.cs:359 CS1501
		public unsafe int getPort(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPort");  // AI_Kasse.cs:364 CS1501
		public unsafe int getMailOrderFTP(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getMailOrderFTP");  // AI_Kasse.cs:369 CS1501
		public unsafe string getLieferantZeigen(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getLieferantZeigen");  // AI_Kasse.cs:374 CS1501
		public unsafe string getPasswortKasse(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortKasse");  // AI_Kasse.cs:379 CS1501
		public unsafe string getPasswortStatistik(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortStatistik");  // AI_Kasse.cs:384 CS1501
		public unsafe string getPasswortSchublade(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortSchublade");  // AI_Kasse.cs:389 CS1501
		public unsafe string getPasswortStorno(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortStorno");  // AI_Kasse.cs:394 CS1501
		public unsafe string getPasswortAbschluss(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortAbschluss");  // AI_Kasse.cs:399 CS1501
		public unsafe string getPasswortJournal(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortJournal");  // AI_Kasse.cs:404 CS1501
		public unsafe string getPasswortZeitaenderung(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortZeitaenderung");  // AI_Kasse.cs:409 CS1501
		public unsafe string getPasswortEKAnzeige(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortEKAnzeige");  // AI_Kasse.cs:414 CS1501
		public unsafe string getPasswortLager(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortLager");  // AI_Kasse.cs:419 CS1501
		public unsafe string getPasswortGutschein(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortGutschein");  // AI_Kasse.cs:424 CS1501
		public unsafe string getPasswortProzentCoupon(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortProzentCoupon");  // AI_Kasse.cs:429 CS1501
		public unsafe string getPasswortBetragsruecknahme(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortBetragsruecknahme");  // AI_Kasse.cs:434 CS1501
		public unsafe string getPasswortRKSV(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortRKSV");  // AI_Kasse.cs:439 CS1501
		public unsafe string getPasswortRKSV_MeldungenStoerungen(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortRKSV_MeldungenStoerungen");  // AI_Kasse.cs:444 CS1501
		public unsafe string getPasswortRKSV_SicherungEArchiv(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getPasswortRKSV_SicherungEArchiv");  // AI_Kasse.cs:449 CS1501
		public unsafe string getCloudConnectorINI_POSXChange(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getCloudConnectorINI_POSXChange");  // AI_Kasse.cs:454 CS1501
		public unsafe string getAISerienNrKasse(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAISerienNrKasse");  // AI_Kasse.cs:459 CS1501
		public unsafe string getKassenRichtlinie(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getKassenRichtlinie");  // AI_Kasse.cs:464 CS1501
		public unsafe string getHardwareHerstellerSysteminfo(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getHardwareHerstellerSysteminfo");  // AI_Kasse.cs:469 CS1501
		public unsafe string getHardwareModellSysteminfo(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getHardwareModellSysteminfo");  // AI_Kasse.cs:474 CS1501
		public unsafe string getAnschaffungDatumISO(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAnschaffungDatumISO");  // AI_Kasse.cs:483 CS1501
		public unsafe string getInbetriebnahmeDatumISO(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getInbetriebnahmeDatumISO");  // AI_Kasse.cs:488 CS1501
		public unsafe string getAusserbetriebnahmeDatumISO(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAusserbetriebnahmeDatumISO");  // AI_Kasse.cs:493 CS1501
		public unsafe string getAusserbetriebnahmeGrund(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getAusserbetriebnahmeGrund");  // AI_Kasse.cs:498 CS1501
		public unsafe string getEinlagerungDatumVonISO(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getEinlagerungDatumVonISO");  // AI_Kasse.cs:503 CS1501
		public unsafe string getEinlagerungFiliale(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getEinlagerungFiliale");  // AI_Kasse.cs:508 CS1501
		public unsafe string getELSTER_MeldungAbwFirma(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getELSTER_MeldungAbwFirma");  // AI_Kasse.cs:513 CS1501
		public unsafe string getELSTER_Bemerkungen(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getELSTER_Bemerkungen");  // AI_Kasse.cs:518 CS1501
		public unsafe string getHardwareHerstellerModellManuell(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getHardwareHerstellerModellManuell");  // AI_Kasse.cs:523 CS1501
		public unsafe int getTSEID(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getTSEID");  // AI_Kasse.cs:528 CS1501
		public unsafe string getTSESerienNr(bool bRefresh) => throw new NotImplementedException("AI_Kasse.getTSESerienNr");  // AI_Kasse.cs:533 CS1501
		public unsafe bool setNummer(bool bDupKey, string strNummer, bool bWrite) => throw new NotImplementedException("AI_Kasse.setNummer");  // AI_Kasse.cs:543 CS1501
		public unsafe bool setName(string strName, bool bWrite) => throw new NotImplementedException("AI_Kasse.setName");  // AI_Kasse.cs:551 CS1501
		public unsafe bool setFiliale(string strFiliale, bool bWrite) => throw new NotImplementedException("AI_Kasse.setFiliale");  // AI_Kasse.cs:557 CS1501
		public unsafe bool setFehlerFiliale(string strFehlerFiliale, bool bWrite) => throw new NotImplementedException("AI_Kasse.setFehlerFiliale");  // AI_Kasse.cs:563 CS1501
		public unsafe bool setGlobalIniSection(string strGlobalIniSection, bool bWrite) => throw new NotImplementedException("AI_Kasse.setGlobalIniSection");  // AI_Kasse.cs:569 CS1501
		public unsafe bool setUebertragungsArt(string strUebertragungsArt, bool bWrite) => throw new NotImplementedException("AI_Kasse.setUebertragungsArt");  // AI_Kasse.cs:575 CS1501
		public unsafe bool setSonstigeKasseArt(int iSonstigeKasseArt, bool bWrite) => throw new NotImplementedException("AI_Kasse.setSonstigeKasseArt");  // AI_Kasse.cs:581 CS1501
		public unsafe bool setStatus(int iStatus, bool bWrite) => throw new NotImplementedException("AI_Kasse.setStatus");  // AI_Kasse.cs:587 CS1501
		public unsafe bool setProgrammversionKasse(string strProgrammversionKasse, bool bWrite) => throw new NotImplementedException("AI_Kasse.setProgrammversionKasse");  // AI_Kasse.cs:593 CS1501
		public unsafe bool setUpdateAuftrag(string strUpdateAuftrag, bool bWrite) => throw new NotImplementedException("AI_Kasse.setUpdateAuftrag");  // AI_Kasse.cs:599 CS1501
		public unsafe bool setAlternativFiliale1(string strAlternativFiliale1, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAlternativFiliale1");  // AI_Kasse.cs:605 CS1501
		public unsafe bool setAlternativFiliale1VonDatum(string strAlternativFiliale1VonDatum, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAlternativFiliale1VonDatum");  // AI_Kasse.cs:611 CS1501
		public unsafe bool setAlternativFiliale1BisDatum(string strAlternativFiliale1BisDatum, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAlternativFiliale1BisDatum");  // AI_Kasse.cs:617 CS1501
		public unsafe bool setAlternativFiliale2(string strAlternativFiliale2, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAlternativFiliale2");  // AI_Kasse.cs:623 CS1501
		public unsafe bool setAlternativFiliale2VonDatum(string strAlternativFiliale2VonDatum, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAlternativFiliale2VonDatum");  // AI_Kasse.cs:629 CS1501
		public unsafe bool setAlternativFiliale2BisDatum(string strAlternativFiliale2BisDatum, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAlternativFiliale2BisDatum");  // AI_Kasse.cs:635 CS1501
		public unsafe bool setLetzteUebertragungDatum(System.DateTime dtDatum, bool bWrite) => throw new NotImplementedException("AI_Kasse.setLetzteUebertragungDatum");  // AI_Kasse.cs:645 CS1501
		public unsafe bool setLetzteUebertragungZeit(string strLetzteUebertragungZeit, bool bWrite) => throw new NotImplementedException("AI_Kasse.setLetzteUebertragungZeit");  // AI_Kasse.cs:655 CS1501
		public unsafe bool setAltUebertragungDatum(System.DateTime dtDatum, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAltUebertragungDatum");  // AI_Kasse.cs:661 CS1501
		public unsafe bool setAltUebertragungZeit(string strAltUebertragungZeit, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAltUebertragungZeit");  // AI_Kasse.cs:667 CS1501
		public unsafe bool setLetzteBildUebertragungDatum(System.DateTime dtDatum, bool bWrite) => throw new NotImplementedException("AI_Kasse.setLetzteBildUebertragungDatum");  // AI_Kasse.cs:673 CS1501
		public unsafe bool setAltBildUebertragungDatum(System.DateTime dtDatum, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAltBildUebertragungDatum");  // AI_Kasse.cs:679 CS1501
		public unsafe bool setInventurdatum(System.DateTime dtDatum, bool bWrite) => throw new NotImplementedException("AI_Kasse.setInventurdatum");  // AI_Kasse.cs:685 CS1501
		public unsafe bool setLetzteExterneIDVerkauf(string strLetzteExterneIDVerkauf, bool bWrite) => throw new NotImplementedException("AI_Kasse.setLetzteExterneIDVerkauf");  // AI_Kasse.cs:691 CS1501
		public unsafe bool setLetzteExterneIDRuecknahme(string strLetzteExterneIDRuecknahme, bool bWrite) => throw new NotImplementedException("AI_Kasse.setLetzteExterneIDRuecknahme");  // AI_Kasse.cs:697 CS1501
		public unsafe bool setInaktiv(bool bInaktiv, bool bWrite) => throw new NotImplementedException("AI_Kasse.setInaktiv");  // AI_Kasse.cs:707 CS1501
		public unsafe bool setInaktivGrund(int iInaktivGrund, bool bWrite) => throw new NotImplementedException("AI_Kasse.setInaktivGrund");  // AI_Kasse.cs:713 CS1501
		public unsafe bool setAbfragestation(bool bAbfragestation, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAbfragestation");  // AI_Kasse.cs:719 CS1501
		public unsafe bool setAbfragestationFootFit(string strAbfragestationFootFit, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAbfragestationFootFit");  // AI_Kasse.cs:725 CS1501
		public unsafe bool setAbfragestationFootFit_Lagerabfrage(string strAbfragestationFootFit_Lagerabfrage, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAbfragestationFootFit_Lagerabfrage");  // AI_Kasse.cs:731 CS1501
		public unsafe bool setAbfragestationFootFit_BackOffice(string strAbfragestationFootFit_BackOffice, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAbfragestationFootFit_BackOffice");  // AI_Kasse.cs:737 CS1501
		public unsafe bool setAbfragestationFootFit_Zeiterfassung(string strAbfragestationFootFit_Zeiterfassung, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAbfragestationFootFit_Zeiterfassung");  // AI_Kasse.cs:743 CS1501
		public unsafe bool setVerkaufAbrufen(bool bVerkaufAbrufen, bool bWrite) => throw new NotImplementedException("AI_Kasse.setVerkaufAbrufen");  // AI_Kasse.cs:749 CS1501
		public unsafe bool setBackOfficeBuchungenVerarbeiten(bool bBackOfficeBuchungenVerarbeiten, bool bWrite) => throw new NotImplementedException("AI_Kasse.setBackOfficeBuchungenVerarbeiten");  // AI_Kasse.cs:755 CS1501
		public unsafe bool setBetragsruecknahmenVerbuchen(bool bBetragsruecknahmenVerbuchen, bool bWrite) => throw new NotImplementedException("AI_Kasse.setBetragsruecknahmenVerbuchen");  // AI_Kasse.cs:761 CS1501
		public unsafe bool setDatenZurueckuebertragen(bool bDatenZurueckuebertragen, bool bWrite) => throw new NotImplementedException("AI_Kasse.setDatenZurueckuebertragen");  // AI_Kasse.cs:767 CS1501
		public unsafe bool setBilderUebertragen(bool bBilderUebertragen, bool bWrite) => throw new NotImplementedException("AI_Kasse.setBilderUebertragen");  // AI_Kasse.cs:773 CS1501
		public unsafe bool setDokumentenVersand(bool bDokumentenVersand, bool bWrite) => throw new NotImplementedException("AI_Kasse.setDokumentenVersand");  // AI_Kasse.cs:779 CS1501
		public unsafe bool setVerkNrIstFiliale(bool bVerkNrIstFiliale, bool bWrite) => throw new NotImplementedException("AI_Kasse.setVerkNrIstFiliale");  // AI_Kasse.cs:785 CS1501
		public unsafe bool setKundenNrVon(string strKundenNrVon, bool bWrite) => throw new NotImplementedException("AI_Kasse.setKundenNrVon");  // AI_Kasse.cs:795 CS1501
		public unsafe bool setKundenNrBis(string strKundenNrBis, bool bWrite) => throw new NotImplementedException("AI_Kasse.setKundenNrBis");  // AI_Kasse.cs:801 CS1501
		public unsafe bool setKundeNeuMerkmal(int iKundeNeuMerkmal, bool bWrite) => throw new NotImplementedException("AI_Kasse.setKundeNeuMerkmal");  // AI_Kasse.cs:807 CS1501
		public unsafe bool setKundeGeaendertMerkmal(int iKundeGeaendertMerkmal, bool bWrite) => throw new NotImplementedException("AI_Kasse.setKundeGeaendertMerkmal");  // AI_Kasse.cs:813 CS1501
		public unsafe bool setURL(string strURL, bool bWrite) => throw new NotImplementedException("AI_Kasse.setURL");  // AI_Kasse.cs:819 CS1501
		public unsafe bool setPort(int lPort, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPort");  // AI_Kasse.cs:828 CS1501
		public unsafe bool setMailOrderFTP(int iMailOrderFTP, bool bWrite) => throw new NotImplementedException("AI_Kasse.setMailOrderFTP");  // AI_Kasse.cs:834 CS1501
		public unsafe bool setLieferantZeigen(string strLieferantZeigen, bool bWrite) => throw new NotImplementedException("AI_Kasse.setLieferantZeigen");  // AI_Kasse.cs:840 CS1501
		public unsafe bool setPasswortKasse(string strPasswortKasse, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortKasse");  // AI_Kasse.cs:846 CS1501
		public unsafe bool setPasswortStatistik(string strPasswortStatistik, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortStatistik");  // AI_Kasse.cs:852 CS1501
		public unsafe bool setPasswortSchublade(string strPasswortSchublade, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortSchublade");  // AI_Kasse.cs:858 CS1501
		public unsafe bool setPasswortStorno(string strPasswortStorno, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortStorno");  // AI_Kasse.cs:864 CS1501
		public unsafe bool setPasswortAbschluss(string strPasswortAbschluss, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortAbschluss");  // AI_Kasse.cs:870 CS1501
		public unsafe bool setPasswortJournal(string strPasswortJournal, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortJournal");  // AI_Kasse.cs:876 CS1501
		public unsafe bool setPasswortZeitaenderung(string strPasswortZeitaenderung, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortZeitaenderung");  // AI_Kasse.cs:882 CS1501
		public unsafe bool setPasswortEKAnzeige(string strPasswortEKAnzeige, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortEKAnzeige");  // AI_Kasse.cs:888 CS1501
		public unsafe bool setPasswortLager(string strPasswortLager, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortLager");  // AI_Kasse.cs:894 CS1501
		public unsafe bool setPasswortGutschein(string strPasswortGutschein, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortGutschein");  // AI_Kasse.cs:900 CS1501
		public unsafe bool setPasswortProzentCoupon(string strPasswortProzentCoupon, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortProzentCoupon");  // AI_Kasse.cs:906 CS1501
		public unsafe bool setPasswortBetragsruecknahme(string strPasswortBetragsruecknahme, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortBetragsruecknahme");  // AI_Kasse.cs:912 CS1501
		public unsafe bool setPasswortRKSV(string strPasswortRKSV, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortRKSV");  // AI_Kasse.cs:918 CS1501
		public unsafe bool setPasswortRKSV_MeldungenStoerungen(string strPasswortRKSV_MeldungenStoerungen, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortRKSV_MeldungenStoerungen");  // AI_Kasse.cs:924 CS1501
		public unsafe bool setPasswortRKSV_SicherungEArchiv(string strPasswortRKSV_SicherungEArchiv, bool bWrite) => throw new NotImplementedException("AI_Kasse.setPasswortRKSV_SicherungEArchiv");  // AI_Kasse.cs:930 CS1501
		public unsafe bool setCloudConnectorINI_POSXChange(string strCloudConnectorINI_POSXChange, bool bWrite) => throw new NotImplementedException("AI_Kasse.setCloudConnectorINI_POSXChange");  // AI_Kasse.cs:936 CS1501
		public unsafe bool setAISerienNrKasse(string strAISerienNrKasse, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAISerienNrKasse");  // AI_Kasse.cs:942 CS1501
		public unsafe bool setKassenRichtlinie(string strKassenRichtlinie, bool bWrite) => throw new NotImplementedException("AI_Kasse.setKassenRichtlinie");  // AI_Kasse.cs:948 CS1501
		public unsafe bool setHardwareHerstellerSysteminfo(string strHardwareHerstellerSysteminfo, bool bWrite) => throw new NotImplementedException("AI_Kasse.setHardwareHerstellerSysteminfo");  // AI_Kasse.cs:954 CS1501
		public unsafe bool setHardwareModellSysteminfo(string strHardwareModellSysteminfo, bool bWrite) => throw new NotImplementedException("AI_Kasse.setHardwareModellSysteminfo");  // AI_Kasse.cs:960 CS1501
		public unsafe bool setAnschaffungDatumISO(string strAnschaffungDatumISO, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAnschaffungDatumISO");  // AI_Kasse.cs:969 CS1501
		public unsafe bool setInbetriebnahmeDatumISO(string strInbetriebnahmeDatumISO, bool bWrite) => throw new NotImplementedException("AI_Kasse.setInbetriebnahmeDatumISO");  // AI_Kasse.cs:975 CS1501
		public unsafe bool setAusserbetriebnahmeDatumISO(string strAusserbetriebnahmeDatumISO, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAusserbetriebnahmeDatumISO");  // AI_Kasse.cs:981 CS1501
		public unsafe bool setAusserbetriebnahmeGrund(string strAusserbetriebnahmeGrund, bool bWrite) => throw new NotImplementedException("AI_Kasse.setAusserbetriebnahmeGrund");  // AI_Kasse.cs:987 CS1501
		public unsafe bool setEinlagerungDatumVonISO(string strEinlagerungDatumVonISO, bool bWrite) => throw new NotImplementedException("AI_Kasse.setEinlagerungDatumVonISO");  // AI_Kasse.cs:993 CS1501
		public unsafe bool setEinlagerungFiliale(string strEinlagerungFiliale, bool bWrite) => throw new NotImplementedException("AI_Kasse.setEinlagerungFiliale");  // AI_Kasse.cs:999 CS1501
		public unsafe bool setELSTER_MeldungAbwFirma(string strELSTER_MeldungAbwFirma, bool bWrite) => throw new NotImplementedException("AI_Kasse.setELSTER_MeldungAbwFirma");  // AI_Kasse.cs:1005 CS1501
		public unsafe bool setELSTER_Bemerkungen(string strELSTER_Bemerkungen, bool bWrite) => throw new NotImplementedException("AI_Kasse.setELSTER_Bemerkungen");  // AI_Kasse.cs:1011 CS1501
		public unsafe bool setHardwareHerstellerModellManuell(string strHardwareHerstellerModellManuell, bool bWrite) => throw new NotImplementedException("AI_Kasse.setHardwareHerstellerModellManuell");  // AI_Kasse.cs:1017 CS1501
		public unsafe bool setTSEID(int iTSEID, bool bWrite) => throw new NotImplementedException("AI_Kasse.setTSEID");  // AI_Kasse.cs:1023 CS1501
		public unsafe bool setTSESerienNr(string strTSESerienNr, bool bWrite) => throw new NotImplementedException("AI_Kasse.setTSESerienNr");  // AI_Kasse.cs:1029 CS1501
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
	}
}
