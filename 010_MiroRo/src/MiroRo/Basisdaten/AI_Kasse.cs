/*
 * Wraps a native CAI_Kasse record in a managed class derived from MDL_WrapperBase, holding a raw
 * pointer to it and a flag saying whether the wrapper should delete that pointer. The private
 * constructor first calls init to reset both fields, then adopts a non-null pointer with the
 * delete flag cleared. Most public members are short overloads that forward to a fuller overload
 * of the same name in this partial class: every getter passes false as its last argument and every
 * setter passes true. List retrieval defaults to sorting by number with refresh off. Disposal
 * calls jwm on both the explicit and the finalizer path, and finally blocks make sure the base
 * Dispose is reached either way.
 */
namespace MiroRo.Basisdaten
{
    using System;
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;

    public partial class AI_Kasse : MDL_WrapperBase
    {
        /// <summary>
        /// Set to true by init and cleared to false only when the constructor takes a non-null
        /// pointer from its caller. An instance therefore ends up in one of two states: a null
        /// pointer with the flag true, or a caller's pointer with the flag false.
        /// </summary>
        protected bool m_bPtrToDelete;
        /// <summary>
        /// Raw native pointer, reset to null by init. Only the constructor assigns a non-null
        /// value, so its lifetime and validity depend on whoever passed it in.
        /// </summary>
        private unsafe CAI_Kasse* m_pKasse;

        /// <summary>
        /// Private, so only members of this class can create wrappers. Trace: a non-null pKasse
        /// gives an instance holding that pointer with m_bPtrToDelete false. A null pKasse keeps
        /// init's state, meaning a null pointer with the flag true.
        /// </summary>
        private unsafe AI_Kasse(CAI_Kasse* pKasse)
        {
            // bConstructed stays false only if init throws. The finally block then hands the
            // half-built object to base.Dispose(true), so it is never left registered and
            // undisposed.
            bool bConstructed = false;
            try
            {
                // init must run before the assignment below, because it writes null into m_pKasse
                // and true into the flag. Calling it afterwards would throw away the pointer that
                // was just stored.
                this.init();
                // The only branch that changes init's defaults. Both branches set bConstructed, so
                // a null pointer is still treated as a fully constructed object.
                if (pKasse != null)
                {
                    this.m_pKasse = pKasse;
                    this.m_bPtrToDelete = false;
                    bConstructed = true;
                }
                else
                {
                    // With a null argument nothing is adopted, but construction still counts as
                    // successful and the finally block does not dispose the object.
                    bConstructed = true;
                }
            }
            finally
            {
                if (!bConstructed)
                {
                    // This calls the base implementation directly rather than this class's
                    // override, so Destruct and jwm are not run for an object whose init threw.
                    base.Dispose(true);
                }
            }
        }

        /// <summary>
        /// Called only from Dispose(true). It does the same work that the false branch of Dispose
        /// does inline, so both disposal paths end up calling jwm exactly once for each Dispose
        /// call.
        /// </summary>
        private void Destruct()
        {
            this.jwm();
        }

        /// <summary>
        /// Static list retrieval with several overloads; each one fills in the missing arguments
        /// and calls the three-argument overload, always passing false as the third. Example:
        /// getObjList(SortModus.sort_anzeige, true) becomes getObjList(sort_anzeige, true, false).
        /// </summary>
        public static AI_Kasse[] getObjList(SortModus modus, [MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
            return getObjList(modus, bRefresh, false);
        }

        /// <summary>
        /// The sort mode falls back to SortModus.sort_nr (value 1). For example, getObjList(true)
        /// becomes getObjList(sort_nr, true, false).
        /// </summary>
        public static AI_Kasse[] getObjList([MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
            return getObjList(SortModus.sort_nr, bRefresh, false);
        }

        /// <summary>
        /// Refresh defaults to false here, so getObjList(SortModus.sort_anzeige) becomes
        /// getObjList(sort_anzeige, false, false).
        /// </summary>
        public static AI_Kasse[] getObjList(SortModus modus)
        {
            return getObjList(modus, false, false);
        }

        /// <summary>
        /// All three arguments take their defaults, giving the same call as
        /// getObjList(SortModus.sort_nr, false, false).
        /// </summary>
        public static AI_Kasse[] getObjList()
        {
            return getObjList(SortModus.sort_nr, false, false);
        }

        /// <summary>
        /// Looks up a single record by number string. The second argument is fixed at false,
        /// matching the convention the instance getters follow.
        /// </summary>
        public static AI_Kasse getObject(string strNr)
        {
            return getObject(strNr, false);
        }

        /// <summary>
        /// From here on, each instance getter forwards to its one-argument overload with false. The
        /// return type, whether string, int, bool or DateTime, is whatever that overload produces,
        /// without any conversion at this level.
        /// </summary>
        public string getNummer()
        {
            return this.getNummer(false);
        }

        public string getName()
        {
            return this.getName(false);
        }

        public string getFiliale()
        {
            return this.getFiliale(false);
        }

        public string getFehlerFiliale()
        {
            return this.getFehlerFiliale(false);
        }

        public string getGlobalIniSection()
        {
            return this.getGlobalIniSection(false);
        }

        public string getUebertragungsArt()
        {
            return this.getUebertragungsArt(false);
        }

        public int getSonstigeKasseArt()
        {
            return this.getSonstigeKasseArt(false);
        }

        public int getStatus()
        {
            return this.getStatus(false);
        }

        public string getProgrammversionKasse()
        {
            return this.getProgrammversionKasse(false);
        }

        public string getUpdateAuftrag()
        {
            return this.getUpdateAuftrag(false);
        }

        public string getAlternativFiliale1()
        {
            return this.getAlternativFiliale1(false);
        }

        public string getAlternativFiliale1VonDatum()
        {
            return this.getAlternativFiliale1VonDatum(false);
        }

        public string getAlternativFiliale1BisDatum()
        {
            return this.getAlternativFiliale1BisDatum(false);
        }

        public string getAlternativFiliale2()
        {
            return this.getAlternativFiliale2(false);
        }

        public string getAlternativFiliale2VonDatum()
        {
            return this.getAlternativFiliale2VonDatum(false);
        }

        public string getAlternativFiliale2BisDatum()
        {
            return this.getAlternativFiliale2BisDatum(false);
        }

        /// <summary>
        /// The Datum getters return DateTime, while the matching Zeit getter below returns a
        /// string. A transfer's date and time are therefore read through two members with different
        /// types.
        /// </summary>
        public DateTime getLetzteUebertragungDatum()
        {
            return this.getLetzteUebertragungDatum(false);
        }

        public string getLetzteUebertragungZeit()
        {
            return this.getLetzteUebertragungZeit(false);
        }

        public DateTime getAltUebertragungDatum()
        {
            return this.getAltUebertragungDatum(false);
        }

        public string getAltUebertragungZeit()
        {
            return this.getAltUebertragungZeit(false);
        }

        public DateTime getLetzteBildUebertragungDatum()
        {
            return this.getLetzteBildUebertragungDatum(false);
        }

        public DateTime getAltBildUebertragungDatum()
        {
            return this.getAltBildUebertragungDatum(false);
        }

        /// <summary>
        /// Returns a DateTime, as the transfer-date getters above do; it is forwarded with false in
        /// the same way as every other getter.
        /// </summary>
        public DateTime getInventurdatum()
        {
            return this.getInventurdatum(false);
        }

        public string getLetzteExterneIDVerkauf()
        {
            return this.getLetzteExterneIDVerkauf(false);
        }

        public string getLetzteExterneIDRuecknahme()
        {
            return this.getLetzteExterneIDRuecknahme(false);
        }

        /// <summary>
        /// The return value is marshalled as a single byte (UnmanagedType.U1) rather than the
        /// default four-byte BOOL, so true and false cross the interop boundary as 1 and 0.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool getInaktiv()
        {
            return this.getInaktiv(false);
        }

        public int getInaktivGrund()
        {
            return this.getInaktivGrund(false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool getAbfragestation()
        {
            return this.getAbfragestation(false);
        }

        public string getAbfragestationFootFit()
        {
            return this.getAbfragestationFootFit(false);
        }

        public string getAbfragestationFootFit_Lagerabfrage()
        {
            return this.getAbfragestationFootFit_Lagerabfrage(false);
        }

        public string getAbfragestationFootFit_BackOffice()
        {
            return this.getAbfragestationFootFit_BackOffice(false);
        }

        public string getAbfragestationFootFit_Zeiterfassung()
        {
            return this.getAbfragestationFootFit_Zeiterfassung(false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool getVerkaufAbrufen()
        {
            return this.getVerkaufAbrufen(false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool getBackOfficeBuchungenVerarbeiten()
        {
            return this.getBackOfficeBuchungenVerarbeiten(false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool getBetragsruecknahmenVerbuchen()
        {
            return this.getBetragsruecknahmenVerbuchen(false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool getDatenZurueckuebertragen()
        {
            return this.getDatenZurueckuebertragen(false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool getBilderUebertragen()
        {
            return this.getBilderUebertragen(false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool getDokumentenVersand()
        {
            return this.getDokumentenVersand(false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool getVerkNrIstFiliale()
        {
            return this.getVerkNrIstFiliale(false);
        }

        public string getKundenNrVon()
        {
            return this.getKundenNrVon(false);
        }

        public string getKundenNrBis()
        {
            return this.getKundenNrBis(false);
        }

        public int getKundeNeuMerkmal()
        {
            return this.getKundeNeuMerkmal(false);
        }

        public int getKundeGeaendertMerkmal()
        {
            return this.getKundeGeaendertMerkmal(false);
        }

        public string getURL()
        {
            return this.getURL(false);
        }

        /// <summary>
        /// Returns a 32-bit int. The matching setPort further down also takes an int, so both
        /// directions use the same range.
        /// </summary>
        public int getPort()
        {
            return this.getPort(false);
        }

        public int getMailOrderFTP()
        {
            return this.getMailOrderFTP(false);
        }

        public string getLieferantZeigen()
        {
            return this.getLieferantZeigen(false);
        }

        /// <summary>
        /// The password getters return the stored strings exactly as the fuller overload supplies
        /// them. This layer does not mask or transform them.
        /// </summary>
        public string getPasswortKasse()
        {
            return this.getPasswortKasse(false);
        }

        public string getPasswortStatistik()
        {
            return this.getPasswortStatistik(false);
        }

        public string getPasswortSchublade()
        {
            return this.getPasswortSchublade(false);
        }

        public string getPasswortStorno()
        {
            return this.getPasswortStorno(false);
        }

        public string getPasswortAbschluss()
        {
            return this.getPasswortAbschluss(false);
        }

        public string getPasswortJournal()
        {
            return this.getPasswortJournal(false);
        }

        public string getPasswortZeitaenderung()
        {
            return this.getPasswortZeitaenderung(false);
        }

        public string getPasswortEKAnzeige()
        {
            return this.getPasswortEKAnzeige(false);
        }

        public string getPasswortLager()
        {
            return this.getPasswortLager(false);
        }

        public string getPasswortGutschein()
        {
            return this.getPasswortGutschein(false);
        }

        public string getPasswortProzentCoupon()
        {
            return this.getPasswortProzentCoupon(false);
        }

        public string getPasswortBetragsruecknahme()
        {
            return this.getPasswortBetragsruecknahme(false);
        }

        public string getPasswortRKSV()
        {
            return this.getPasswortRKSV(false);
        }

        public string getPasswortRKSV_MeldungenStoerungen()
        {
            return this.getPasswortRKSV_MeldungenStoerungen(false);
        }

        public string getPasswortRKSV_SicherungEArchiv()
        {
            return this.getPasswortRKSV_SicherungEArchiv(false);
        }

        public string getCloudConnectorINI_POSXChange()
        {
            return this.getCloudConnectorINI_POSXChange(false);
        }

        public string getAISerienNrKasse()
        {
            return this.getAISerienNrKasse(false);
        }

        public string getKassenRichtlinie()
        {
            return this.getKassenRichtlinie(false);
        }

        public string getHardwareHerstellerSysteminfo()
        {
            return this.getHardwareHerstellerSysteminfo(false);
        }

        public string getHardwareModellSysteminfo()
        {
            return this.getHardwareModellSysteminfo(false);
        }

        /// <summary>
        /// Unlike the DateTime getters above, the ISO-named date members work with strings. Any
        /// parsing or format checking has to happen in the caller or in the fuller overload.
        /// </summary>
        public string getAnschaffungDatumISO()
        {
            return this.getAnschaffungDatumISO(false);
        }

        public string getInbetriebnahmeDatumISO()
        {
            return this.getInbetriebnahmeDatumISO(false);
        }

        public string getAusserbetriebnahmeDatumISO()
        {
            return this.getAusserbetriebnahmeDatumISO(false);
        }

        public string getAusserbetriebnahmeGrund()
        {
            return this.getAusserbetriebnahmeGrund(false);
        }

        public string getEinlagerungDatumVonISO()
        {
            return this.getEinlagerungDatumVonISO(false);
        }

        public string getEinlagerungFiliale()
        {
            return this.getEinlagerungFiliale(false);
        }

        public string getELSTER_MeldungAbwFirma()
        {
            return this.getELSTER_MeldungAbwFirma(false);
        }

        public string getELSTER_Bemerkungen()
        {
            return this.getELSTER_Bemerkungen(false);
        }

        public string getHardwareHerstellerModellManuell()
        {
            return this.getHardwareHerstellerModellManuell(false);
        }

        /// <summary>
        /// The TSE identifier is read as an int, while the TSE serial number below is a string. The
        /// two values are stored and read separately.
        /// </summary>
        public int getTSEID()
        {
            return this.getTSEID(false);
        }

        public string getTSESerienNr()
        {
            return this.getTSESerienNr(false);
        }

        /// <summary>
        /// The only setter with two caller arguments. bDupKey is passed through first, and the
        /// fixed trailing true is added after strNummer. The bool result comes straight from the
        /// fuller overload.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setNummer([MarshalAs(UnmanagedType.U1)] bool bDupKey, string strNummer)
        {
            return this.setNummer(bDupKey, strNummer, true);
        }

        /// <summary>
        /// From here on, each setter forwards its single value with a trailing true and returns
        /// that overload's bool result unchanged. Callers should check the result, because this
        /// layer does nothing else to signal failure.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setName(string strName)
        {
            return this.setName(strName, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setFiliale(string strFiliale)
        {
            return this.setFiliale(strFiliale, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setFehlerFiliale(string strFehlerFiliale)
        {
            return this.setFehlerFiliale(strFehlerFiliale, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setGlobalIniSection(string strGlobalIniSection)
        {
            return this.setGlobalIniSection(strGlobalIniSection, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setUebertragungsArt(string strUebertragungsArt)
        {
            return this.setUebertragungsArt(strUebertragungsArt, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setSonstigeKasseArt(int iSonstigeKasseArt)
        {
            return this.setSonstigeKasseArt(iSonstigeKasseArt, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setStatus(int iStatus)
        {
            return this.setStatus(iStatus, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setProgrammversionKasse(string strProgrammversionKasse)
        {
            return this.setProgrammversionKasse(strProgrammversionKasse, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setUpdateAuftrag(string strUpdateAuftrag)
        {
            return this.setUpdateAuftrag(strUpdateAuftrag, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAlternativFiliale1(string strAlternativFiliale1)
        {
            return this.setAlternativFiliale1(strAlternativFiliale1, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAlternativFiliale1VonDatum(string strAlternativFiliale1VonDatum)
        {
            return this.setAlternativFiliale1VonDatum(strAlternativFiliale1VonDatum, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAlternativFiliale1BisDatum(string strAlternativFiliale1BisDatum)
        {
            return this.setAlternativFiliale1BisDatum(strAlternativFiliale1BisDatum, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAlternativFiliale2(string strAlternativFiliale2)
        {
            return this.setAlternativFiliale2(strAlternativFiliale2, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAlternativFiliale2VonDatum(string strAlternativFiliale2VonDatum)
        {
            return this.setAlternativFiliale2VonDatum(strAlternativFiliale2VonDatum, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAlternativFiliale2BisDatum(string strAlternativFiliale2BisDatum)
        {
            return this.setAlternativFiliale2BisDatum(strAlternativFiliale2BisDatum, true);
        }

        /// <summary>
        /// The DateTime setters pass the struct by value. The Zeit counterparts take strings, so
        /// setting a complete transfer timestamp needs two calls.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setLetzteUebertragungDatum(DateTime dtDatum)
        {
            return this.setLetzteUebertragungDatum(dtDatum, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setLetzteUebertragungZeit(string strLetzteUebertragungZeit)
        {
            return this.setLetzteUebertragungZeit(strLetzteUebertragungZeit, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAltUebertragungDatum(DateTime dtDatum)
        {
            return this.setAltUebertragungDatum(dtDatum, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAltUebertragungZeit(string strAltUebertragungZeit)
        {
            return this.setAltUebertragungZeit(strAltUebertragungZeit, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setLetzteBildUebertragungDatum(DateTime dtDatum)
        {
            return this.setLetzteBildUebertragungDatum(dtDatum, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAltBildUebertragungDatum(DateTime dtDatum)
        {
            return this.setAltBildUebertragungDatum(dtDatum, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setInventurdatum(DateTime dtDatum)
        {
            return this.setInventurdatum(dtDatum, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setLetzteExterneIDVerkauf(string strLetzteExterneIDVerkauf)
        {
            return this.setLetzteExterneIDVerkauf(strLetzteExterneIDVerkauf, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setLetzteExterneIDRuecknahme(string strLetzteExterneIDRuecknahme)
        {
            return this.setLetzteExterneIDRuecknahme(strLetzteExterneIDRuecknahme, true);
        }

        /// <summary>
        /// Both the parameter and the return are marshalled as one byte, which keeps bool values
        /// the same size in each direction.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setInaktiv([MarshalAs(UnmanagedType.U1)] bool bInaktiv)
        {
            return this.setInaktiv(bInaktiv, true);
        }

        /// <summary>
        /// Takes a plain int; the EInaktivGrund enum below can supply it by casting, for example
        /// (int)EInaktivGrund.Grund2_NichtMehrGenutzt gives 2.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setInaktivGrund(int iInaktivGrund)
        {
            return this.setInaktivGrund(iInaktivGrund, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAbfragestation([MarshalAs(UnmanagedType.U1)] bool bAbfragestation)
        {
            return this.setAbfragestation(bAbfragestation, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAbfragestationFootFit(string strAbfragestationFootFit)
        {
            return this.setAbfragestationFootFit(strAbfragestationFootFit, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAbfragestationFootFit_Lagerabfrage(string strAbfragestationFootFit_Lagerabfrage)
        {
            return this.setAbfragestationFootFit_Lagerabfrage(strAbfragestationFootFit_Lagerabfrage, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAbfragestationFootFit_BackOffice(string strAbfragestationFootFit_BackOffice)
        {
            return this.setAbfragestationFootFit_BackOffice(strAbfragestationFootFit_BackOffice, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAbfragestationFootFit_Zeiterfassung(string strAbfragestationFootFit_Zeiterfassung)
        {
            return this.setAbfragestationFootFit_Zeiterfassung(strAbfragestationFootFit_Zeiterfassung, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setVerkaufAbrufen([MarshalAs(UnmanagedType.U1)] bool bVerkaufAbrufen)
        {
            return this.setVerkaufAbrufen(bVerkaufAbrufen, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setBackOfficeBuchungenVerarbeiten([MarshalAs(UnmanagedType.U1)] bool bBackOfficeBuchungenVerarbeiten)
        {
            return this.setBackOfficeBuchungenVerarbeiten(bBackOfficeBuchungenVerarbeiten, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setBetragsruecknahmenVerbuchen([MarshalAs(UnmanagedType.U1)] bool bBetragsruecknahmenVerbuchen)
        {
            return this.setBetragsruecknahmenVerbuchen(bBetragsruecknahmenVerbuchen, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setDatenZurueckuebertragen([MarshalAs(UnmanagedType.U1)] bool bDatenZurueckuebertragen)
        {
            return this.setDatenZurueckuebertragen(bDatenZurueckuebertragen, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setBilderUebertragen([MarshalAs(UnmanagedType.U1)] bool bBilderUebertragen)
        {
            return this.setBilderUebertragen(bBilderUebertragen, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setDokumentenVersand([MarshalAs(UnmanagedType.U1)] bool bDokumentenVersand)
        {
            return this.setDokumentenVersand(bDokumentenVersand, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setVerkNrIstFiliale([MarshalAs(UnmanagedType.U1)] bool bVerkNrIstFiliale)
        {
            return this.setVerkNrIstFiliale(bVerkNrIstFiliale, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setKundenNrVon(string strKundenNrVon)
        {
            return this.setKundenNrVon(strKundenNrVon, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setKundenNrBis(string strKundenNrBis)
        {
            return this.setKundenNrBis(strKundenNrBis, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setKundeNeuMerkmal(int iKundeNeuMerkmal)
        {
            return this.setKundeNeuMerkmal(iKundeNeuMerkmal, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setKundeGeaendertMerkmal(int iKundeGeaendertMerkmal)
        {
            return this.setKundeGeaendertMerkmal(iKundeGeaendertMerkmal, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setURL(string strURL)
        {
            return this.setURL(strURL, true);
        }

        /// <summary>
        /// The parameter is a 32-bit int despite its l prefix; the value is passed on unchanged
        /// along with the trailing true.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPort(int lPort)
        {
            return this.setPort(lPort, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setMailOrderFTP(int iMailOrderFTP)
        {
            return this.setMailOrderFTP(iMailOrderFTP, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setLieferantZeigen(string strLieferantZeigen)
        {
            return this.setLieferantZeigen(strLieferantZeigen, true);
        }

        /// <summary>
        /// Password values are forwarded as given, including null or empty strings. Any check on
        /// them is left to the fuller overload.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPasswortKasse(string strPasswortKasse)
        {
            return this.setPasswortKasse(strPasswortKasse, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPasswortStatistik(string strPasswortStatistik)
        {
            return this.setPasswortStatistik(strPasswortStatistik, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPasswortSchublade(string strPasswortSchublade)
        {
            return this.setPasswortSchublade(strPasswortSchublade, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPasswortStorno(string strPasswortStorno)
        {
            return this.setPasswortStorno(strPasswortStorno, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPasswortAbschluss(string strPasswortAbschluss)
        {
            return this.setPasswortAbschluss(strPasswortAbschluss, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPasswortJournal(string strPasswortJournal)
        {
            return this.setPasswortJournal(strPasswortJournal, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPasswortZeitaenderung(string strPasswortZeitaenderung)
        {
            return this.setPasswortZeitaenderung(strPasswortZeitaenderung, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPasswortEKAnzeige(string strPasswortEKAnzeige)
        {
            return this.setPasswortEKAnzeige(strPasswortEKAnzeige, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPasswortLager(string strPasswortLager)
        {
            return this.setPasswortLager(strPasswortLager, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPasswortGutschein(string strPasswortGutschein)
        {
            return this.setPasswortGutschein(strPasswortGutschein, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPasswortProzentCoupon(string strPasswortProzentCoupon)
        {
            return this.setPasswortProzentCoupon(strPasswortProzentCoupon, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPasswortBetragsruecknahme(string strPasswortBetragsruecknahme)
        {
            return this.setPasswortBetragsruecknahme(strPasswortBetragsruecknahme, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPasswortRKSV(string strPasswortRKSV)
        {
            return this.setPasswortRKSV(strPasswortRKSV, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPasswortRKSV_MeldungenStoerungen(string strPasswortRKSV_MeldungenStoerungen)
        {
            return this.setPasswortRKSV_MeldungenStoerungen(strPasswortRKSV_MeldungenStoerungen, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPasswortRKSV_SicherungEArchiv(string strPasswortRKSV_SicherungEArchiv)
        {
            return this.setPasswortRKSV_SicherungEArchiv(strPasswortRKSV_SicherungEArchiv, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setCloudConnectorINI_POSXChange(string strCloudConnectorINI_POSXChange)
        {
            return this.setCloudConnectorINI_POSXChange(strCloudConnectorINI_POSXChange, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAISerienNrKasse(string strAISerienNrKasse)
        {
            return this.setAISerienNrKasse(strAISerienNrKasse, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setKassenRichtlinie(string strKassenRichtlinie)
        {
            return this.setKassenRichtlinie(strKassenRichtlinie, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setHardwareHerstellerSysteminfo(string strHardwareHerstellerSysteminfo)
        {
            return this.setHardwareHerstellerSysteminfo(strHardwareHerstellerSysteminfo, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setHardwareModellSysteminfo(string strHardwareModellSysteminfo)
        {
            return this.setHardwareModellSysteminfo(strHardwareModellSysteminfo, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAnschaffungDatumISO(string strAnschaffungDatumISO)
        {
            return this.setAnschaffungDatumISO(strAnschaffungDatumISO, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setInbetriebnahmeDatumISO(string strInbetriebnahmeDatumISO)
        {
            return this.setInbetriebnahmeDatumISO(strInbetriebnahmeDatumISO, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAusserbetriebnahmeDatumISO(string strAusserbetriebnahmeDatumISO)
        {
            return this.setAusserbetriebnahmeDatumISO(strAusserbetriebnahmeDatumISO, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setAusserbetriebnahmeGrund(string strAusserbetriebnahmeGrund)
        {
            return this.setAusserbetriebnahmeGrund(strAusserbetriebnahmeGrund, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setEinlagerungDatumVonISO(string strEinlagerungDatumVonISO)
        {
            return this.setEinlagerungDatumVonISO(strEinlagerungDatumVonISO, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setEinlagerungFiliale(string strEinlagerungFiliale)
        {
            return this.setEinlagerungFiliale(strEinlagerungFiliale, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setELSTER_MeldungAbwFirma(string strELSTER_MeldungAbwFirma)
        {
            return this.setELSTER_MeldungAbwFirma(strELSTER_MeldungAbwFirma, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setELSTER_Bemerkungen(string strELSTER_Bemerkungen)
        {
            return this.setELSTER_Bemerkungen(strELSTER_Bemerkungen, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setHardwareHerstellerModellManuell(string strHardwareHerstellerModellManuell)
        {
            return this.setHardwareHerstellerModellManuell(strHardwareHerstellerModellManuell, true);
        }

        /// <summary>
        /// Sets the int TSE identifier. The serial number is stored through its own string setter,
        /// so changing only one of them leaves the other as it was.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setTSEID(int iTSEID)
        {
            return this.setTSEID(iTSEID, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setTSESerienNr(string strTSESerienNr)
        {
            return this.setTSESerienNr(strTSESerienNr, true);
        }

        /// <summary>
        /// Returns the same value as isValid below, since both call istGueltig. The two names
        /// always agree, and a change to one should be mirrored in the other.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool IstPersistent()
        {
            return this.istGueltig();
        }

        /// <summary>
        /// A second name for the istGueltig check, with the result marshalled as a one-byte bool.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool isValid()
        {
            return this.istGueltig();
        }

        /// <summary>
        /// Runs first in the constructor. It sets the state used when no pointer is adopted:
        /// m_pKasse null and m_bPtrToDelete true.
        /// </summary>
        protected override unsafe void init()
        {
            this.m_bPtrToDelete = true;
            this.m_pKasse = null;
        }

        protected void checkPtr()
        {
        }

        /// <summary>
        /// This attribute lets the method take part in handling corrupted-state exceptions, such as
        /// access violations raised in native code. Under .NET Framework the runtime otherwise
        /// keeps these from reaching managed handlers.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
        {
            // Both branches do the same work, calling jwm and then the base Dispose. They differ
            // only in whether the call goes through Destruct and in the flag passed on to the
            // base.
            if (b)
            {
                // The finally block makes sure base.Dispose(true) runs even when Destruct throws;
                // the exception still propagates once the base disposal is done.
                try
                {
                    this.Destruct();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                // jwm is called directly here instead of through Destruct. The finally block again
                // makes sure base.Dispose(false) is reached if it throws.
                try
                {
                    this.jwm();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }

        /// <summary>
        /// Members are declared from highest to lowest value, but that order has no effect on their
        /// numbers. getInaktivGrund and setInaktivGrund use int, so cast in either direction; for
        /// example, a stored 1 corresponds to Grund1_NochNichtGenutzt.
        /// </summary>
        public enum EInaktivGrund
        {
            Grund2_NichtMehrGenutzt = 2,
            Grund1_NochNichtGenutzt = 1,
            Grund0_KeineAngabe = 0
        }

        /// <summary>
        /// Values 0 to 7 are contiguous and Art_Standard stands apart at 99. A range check such as
        /// value &lt;= 7 would therefore exclude the standard kind. Convert with an int cast when
        /// calling getSonstigeKasseArt or setSonstigeKasseArt.
        /// </summary>
        public enum ESonstigeKasseArt
        {
            Art_Standard = 99,
            Art_RundS_TB = 7,
            Art_SBSPlenty = 6,
            Art_LippPlenty = 5,
            Art_Rieker24 = 4,
            Art_Shopfair24 = 3,
            Art_AlrovanMarkplatz = 2,
            Art_SyncoreLogware = 1,
            Art_Master24 = 0
        }

        /// <summary>
        /// sort_nr (1) is the value used by the getObjList overloads that take no mode argument.
        /// sort_null (0) is what default(SortModus) gives.
        /// </summary>
        public enum SortModus
        {
            sort_anzeige = 2,
            sort_nr = 1,
            sort_null = 0
        }
    }
}
