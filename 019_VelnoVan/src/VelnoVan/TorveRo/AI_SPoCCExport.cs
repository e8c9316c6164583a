/*
 * Sends master data and article data from the merchandise system to the SPoCC/ECC 2.0 web service.
 * Master data covers stores, manufacturers, staff and product groups, and each kind is sent in one
 * request. Article data is collected per article into three batches: master data, stock and
 * prices. A batch is posted when any one reaches its configured maximum, and the SPOCCART export
 * timestamps are then written for the articles that went through. In update mode,
 * pruefeAufGeaenderteArtikel first compares record change counters against the last export
 * timestamps from the settings. Only the changed articles are then passed to the transfer. All
 * DBDatei fields are shared between these methods and released by closeDateien.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using System.Windows.Forms;
using System.Net;

using TaldeVik;
using MiroRo;
using MiroRo.Artikel;
using MiroRo.Basisdaten;
using MiroRo.DrareFen;
using MiroRo.Misc;
using TorveRo;

namespace VelnoVan.TorveRo
{
    /// <summary>
    /// Export der Stamm- und Artikeldaten an den SPoCC-WebService
    /// </summary>
    public class AI_SPoCCExport : MiroRo.AI_Modell
    {
        // -------------------------------------------------------------------------------------
        // Klassenvariablen
        // -------------------------------------------------------------------------------------

        private global::TorveRo.SPoCCWebService m_oSPoCCWebService = null;

        /// <summary>
        /// Loaded in the constructor by leseIni(true); later leseIni(false) calls keep this
        /// instance, so settings read at construction stay in effect for the object's lifetime.
        /// </summary>
        private AI_SPoCCExport_Settings m_oSPoCCExport_Settings = null;

        /// <summary>
        /// Handed to InitSPoCCWebService on every initialisation; the constructor argument
        /// overrides the default of true.
        /// </summary>
        private bool m_bAutoModus = true;

        /// <summary>
        /// Lazily filled caches of enabled manufacturer numbers, enabled store numbers and, in shop
        /// mode, the shop's stock stores that are also enabled. Every caller passes bForce false,
        /// so each list is loaded at most once per instance.
        /// </summary>
        private List<string> m_listHersteller = null;
        private List<string> m_listFilialen = null;
        private List<string> m_listShopBestandsFilialen = null;

        /// <summary>
        /// Maps shop category keys to SPoCC channel and marketplace IDs; only filled when
        /// Artikelauswahl is set, and read by Uebertragung_Artikeldaten_addChannels.
        /// </summary>
        private SortedList<string, SPoCCKategorieInfo> m_slistIShopKategorie_SPoCCKategorieInfo = null;

        /// <summary>
        /// These defaults are replaced in the constructor from AI_Einstellungen; m_iMaxGroesse
        /// bounds the size positions cached per size run in leseGroessengang.
        /// </summary>
        private int m_iMaxGroesse = 19;
        private int m_iLenFarbNr = 2;
        private string m_strFormatFarbNr = "{0:D02}";
        private int m_iLenLiefNr = 4;
        private int m_iLenWarenGrpNr = 3;
        private int m_iLenEASWarenGrpNr = 3;
        private int m_iLenISWarenGrpNr = 3;

        /// <summary>
        /// Lookup caches filled on demand by the lese* methods so each brand, colour, material,
        /// season, product group and size run is read from the database only once per instance;
        /// getArticleData indexes them directly after calling the matching lese* method.
        /// </summary>
        private SortedList<string, string> m_slistLieferantNr_TextIShopPOS = null;
        private SortedList<int, string> m_slistFarbNr_FarbName = null;
        private SortedList<int, int> m_slistFarbNr_EASFarbNr = null;
        private SortedList<int, string> m_slistMaterialNr_MaterialName = null;
        private SortedList<int, int> m_slistSaisonNr_ECCSaisonCode = null;
        private SortedList<string, int> m_slistWGNr_EASWGNr = null;
        private SortedList<int, SortedList<int, string>> m_slistGGNr_GroePos_Text = null;
        private SortedList<int, SortedList<int, string>> m_slistGGNr_GroePos_DruckText = null;

        /// <summary>
        /// Run start time; the default DateTime (year 1) marks "not yet set". The string form is
        /// what setzeFlagsSPOCCART writes into SPOCCART.
        /// </summary>
        private DateTime m_dtTimeStampStart = new DateTime();
        private string m_strTimeStampStart_yyyyMMddHHmmss = "";

        /// <summary>
        /// Shop number and the shop's own store, set only by holeIShopNrBestandsFilialen; an empty
        /// m_strIShopNr switches every transfer and change check to plain ARTIKEL mode.
        /// </summary>
        private string m_strIShopNr = "";
        private string m_strIShopFilialNr = "";
        private bool m_bAnwenderRundS = false;

        /// <summary>
        /// Database handles opened by the transfer and by the change check and shared with the
        /// helper methods; all are released together by closeDateien.
        /// </summary>
        private DBDatei m_ARTIKEL = null;
        private DBDatei m_EAN_CODE = null;
        private DBDatei m_SPOCCART = null;
        private DBDatei m_MANPRGR = null;
        private DBDatei m_PREISGRP = null;
        private DBDatei m_FIL_PREI = null;
        private DBDatei m_ARTDAT = null;
        private DBDatei m_VERKTEMP = null;
        private DBDatei m_WE_TEMP = null;
        private DBDatei m_WV_TEMP = null;
        private DBDatei m_WV_POS = null;
        private DBDatei m_LAUFDET = null;
        private DBDatei m_VSP_BEST = null;
        private DBDatei m_BLOCKBST = null;
        private DBDatei m_ISHOPART = null;
        private DBDatei m_ISHOPAKA = null;
        private DBDatei m_ISHOPFIL = null;

        // -------------------------------------------------------------------------------------
        // Konstruktor
        // -------------------------------------------------------------------------------------

        public AI_SPoCCExport(bool bAutoModus)
        {
            // Copies the global layout settings once so later formatting does not re-read
            // AI_Einstellungen for every article.
            m_bAutoModus = bAutoModus;
            m_iMaxGroesse = AI_Einstellungen.MaxGroesse;
            m_iLenFarbNr = AI_Einstellungen.LenFarbNr;
            // Builds the colour-number format from its length: a length of 3 gives "{0:D03}", so
            // colour 7 is later written as "007".
            m_strFormatFarbNr = String.Format("{{0:D0{0}}}", m_iLenFarbNr);
            m_iLenLiefNr = AI_Einstellungen.LenLiefNr;
            m_iLenWarenGrpNr = AI_Einstellungen.LenWarenGrpNr;
            m_iLenEASWarenGrpNr = AI_Einstellungen.LenEASWarenGrpNr;
            // A temporary settings object is needed only for getISWargrpLen and is disposed right
            // away.
            using (AI_Einstellungen f = new AI_Einstellungen())
                m_iLenISWarenGrpNr = f.getISWargrpLen();

            m_bAnwenderRundS = AI_Einstellungen.RundSEigenrieden;

            // Forces a fresh read of the export settings; the transfer methods later call
            // leseIni(false), which reuses this result.
            leseIni(true);
        }
        // -------------------------------------------------------------------------------------
        // Destruktoren
        // -------------------------------------------------------------------------------------

        // Allgemeine Destruktor-Methode

        protected override void Dispose(bool disposing)
        {
            // Database files are closed only on an explicit Dispose; a finalizer call with
            // disposing false just marks the object as disposed.
            if (!(this.m_bDisposed))
            {
                if (disposing)
                {
                    closeDateien();
                }
            }
            // The flag is set even on repeated calls, so a second Dispose does nothing.
            this.m_bDisposed = true;
        }

        // Offene DB-Dateien schließen
        public override void closeDateien()
        {
            // Each handle follows the same pattern: close it if it is still valid, dispose it,
            // then null the field. Because of the null check, this method can be called any number
            // of times. The transfer and change-check methods rely on that and call it on every
            // early exit.
            if (m_ARTIKEL != null)
            {
                if (m_ARTIKEL.isValid())
                {
                    m_ARTIKEL.close();
                }
                m_ARTIKEL.Dispose();
                m_ARTIKEL = null;
            }
            if (m_EAN_CODE != null)
            {
                if (m_EAN_CODE.isValid())
                {
                    m_EAN_CODE.close();
                }
                m_EAN_CODE.Dispose();
                m_EAN_CODE = null;
            }
            if (m_SPOCCART != null)
            {
                if (m_SPOCCART.isValid())
                {
                    m_SPOCCART.close();
                }
                m_SPOCCART.Dispose();
                m_SPOCCART = null;
            }
            if (m_MANPRGR != null)
            {
                if (m_MANPRGR.isValid())
                {
                    m_MANPRGR.close();
                }
                m_MANPRGR.Dispose();
                m_MANPRGR = null;
            }
            if (m_PREISGRP != null)
            {
                if (m_PREISGRP.isValid())
                {
                    m_PREISGRP.close();
                }
                m_PREISGRP.Dispose();
                m_PREISGRP = null;
            }
            if (m_FIL_PREI != null)
            {
                if (m_FIL_PREI.isValid())
                {
                    m_FIL_PREI.close();
                }
                m_FIL_PREI.Dispose();
                m_FIL_PREI = null;
            }
            if (m_ARTDAT != null)
            {
                if (m_ARTDAT.isValid())
                {
                    m_ARTDAT.close();
                }
                m_ARTDAT.Dispose();
                m_ARTDAT = null;
            }
            if (m_VERKTEMP != null)
            {
                if (m_VERKTEMP.isValid())
                {
                    m_VERKTEMP.close();
                }
                m_VERKTEMP.Dispose();
                m_VERKTEMP = null;
            }
            if (m_WE_TEMP != null)
            {
                if (m_WE_TEMP.isValid())
                {
                    m_WE_TEMP.close();
                }
                m_WE_TEMP.Dispose();
                m_WE_TEMP = null;
            }
            if (m_WV_TEMP != null)
            {
                if (m_WV_TEMP.isValid())
                {
                    m_WV_TEMP.close();
                }
                m_WV_TEMP.Dispose();
                m_WV_TEMP = null;
            }
            if (m_WV_POS != null)
            {
                if (m_WV_POS.isValid())
                {
                    m_WV_POS.close();
                }
                m_WV_POS.Dispose();
                m_WV_POS = null;
            }
            if (m_LAUFDET != null)
            {
                if (m_LAUFDET.isValid())
                {
                    m_LAUFDET.close();
                }
                m_LAUFDET.Dispose();
                m_LAUFDET = null;
            }
            if (m_VSP_BEST != null)
            {
                if (m_VSP_BEST.isValid())
                {
                    m_VSP_BEST.close();
                }
                m_VSP_BEST.Dispose();
                m_VSP_BEST = null;
            }
            if (m_BLOCKBST != null)
            {
                if (m_BLOCKBST.isValid())
                {
                    m_BLOCKBST.close();
                }
                m_BLOCKBST.Dispose();
                m_BLOCKBST = null;
            }
            if (m_ISHOPART != null)
            {
                if (m_ISHOPART.isValid())
                {
                    m_ISHOPART.close();
                }
                m_ISHOPART.Dispose();
                m_ISHOPART = null;
            }
            if (m_ISHOPAKA != null)
            {
                if (m_ISHOPAKA.isValid())
                {
                    m_ISHOPAKA.close();
                }
                m_ISHOPAKA.Dispose();
                m_ISHOPAKA = null;
            }
            if (m_ISHOPFIL != null)
            {
                if (m_ISHOPFIL.isValid())
                {
                    m_ISHOPFIL.close();
                }
                m_ISHOPFIL.Dispose();
                m_ISHOPFIL = null;
            }

        }


        /// <summary>
        /// Fixes the start time used for SPOCCART flags, the stock POST and the settings
        /// timestamps. Without bForce it is set only on the first call, so several transfers on one
        /// instance share the first run's start time.
        /// </summary>
        private void setzeTimeStampStart(bool bForce)
        {
            // Year 1 is the value of a default-constructed DateTime, meaning no start time was
            // recorded yet.
            if (m_dtTimeStampStart.Year == 1 | bForce)
            {
                m_dtTimeStampStart = DateTime.Now;
                m_strTimeStampStart_yyyyMMddHHmmss = m_dtTimeStampStart.ToString("yyyyMMddHHmmss");
            }
        }


        // -------------------------------------------------------------------------------------
        // Methoden
        // -------------------------------------------------------------------------------------

        #region leseIni

        private void leseIni(bool bForce)
        {
            // Creates and loads the settings only when none exist or when forced; the
            // non-short-circuit | evaluates both operands but has the same result here.
            if (m_oSPoCCExport_Settings == null | bForce)
            {
                m_oSPoCCExport_Settings = new AI_SPoCCExport_Settings();
                // The settings object is passed by ref, and the static reader fills it; the two
                // empty strings are passed unchanged.
                AI_SPoCCExport_Settings.leseIni(ref m_oSPoCCExport_Settings, "", "");
            }
        }

        #endregion


        #region UebertragungStammdaten

        /// <summary>
        /// Convenience overload that sends all four kinds of master data, using the default debug
        /// file when none is given.
        /// </summary>
        public int UebertragungStammdaten(string strDebugDatei)
        {
            if (strDebugDatei == String.Empty)
                strDebugDatei = AI_SPoCCExport_GlobaleFunktionen.getDebugDatei();

            return UebertragungStammdaten(true, true, true, true, strDebugDatei);
        }


        /// <summary>
        /// Runs the selected master-data transfers in a fixed order: stores, manufacturers, staff,
        /// product groups. It returns 0 when all of them succeed and -1 when the service cannot be
        /// initialised or any part fails. It does not return a count. A failing part does not stop
        /// the later ones.
        /// </summary>
        public int UebertragungStammdaten(bool bFilialen, bool bHersteller, bool bMitarbeiter, bool bWarengruppen, string strDebugDatei)
        {
            if (strDebugDatei == String.Empty)
                strDebugDatei = AI_SPoCCExport_GlobaleFunktionen.getDebugDatei();

            DBCode.Write_Prot(String.Format("START - Uebertragung Stammdaten"), strDebugDatei, true);

            int iAnzahl = 0;

            // Settings are normally already loaded by the constructor; this only reloads them when
            // the field is null.
            leseIni(false);

            // ggf. aktuell gesetztes SecurityProtocolType merken, -> weil nur temporär höhere Sicherheitsstufe benötigt wird
            SecurityProtocolType st = ServicePointManager.SecurityProtocol;

            // The try/finally makes sure the previous TLS setting is restored even on early return
            // or exception.
            try
            {
                // ggf. das SecurityProtocolType auf TLS 1.2 setzen (bei Windows XP und Vista kann nur bis TLS 1.0 gesetzt werden)
                MiroRo.Misc.AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);

                // Each Uebertragung method re-runs this initialisation itself, so the sub-methods
                // also work when called without this wrapper.
                if (!AI_SPoCCExport_GlobaleFunktionen.InitSPoCCWebService(ref m_oSPoCCWebService, m_oSPoCCExport_Settings, m_bAutoModus, false))
                {
                    DBCode.Write_Prot(String.Format("FEHLER - ECC 2.0-WebService konnte nicht initialisiert werden!"), strDebugDatei, true);
                    return -1;
                }

                // The && short-circuit means a disabled kind is never called, and a failed kind
                // only marks the overall result as -1.
                if (bFilialen && UebertragungStammdaten_Filialen(strDebugDatei) < 0)
                    iAnzahl = -1;

                if (bHersteller && UebertragungStammdaten_Hersteller(strDebugDatei) < 0)
                    iAnzahl = -1;

                if (bMitarbeiter && UebertragungStammdaten_Mitarbeiter(strDebugDatei) < 0)
                    iAnzahl = -1;

                if (bWarengruppen && UebertragungStammdaten_Warengruppen(strDebugDatei) < 0)
                    iAnzahl = -1;

                DBCode.Write_Prot(String.Format("ENDE - Uebertragung Stammdaten"), strDebugDatei, true);

                // Still 0 here unless a sub-transfer reported a negative result.
                return iAnzahl;
            }
            finally
            {
                // Puts back the protocol captured before the try, undoing
                // setSecurityProtocolTlsMax for the rest of the process.
                ServicePointManager.SecurityProtocol = st;
            }
        }


        /// <summary>
        /// Sends the company record as store 0 plus every enabled store in one POST. After a
        /// successful POST it reads the service's store list back and deletes every store ID that
        /// was not sent. It returns the number of stores posted, 0 when there was nothing to send,
        /// or -1 on failure.
        /// </summary>
        private int UebertragungStammdaten_Filialen(string strDebugDatei)
        {
            if (strDebugDatei == String.Empty)
                strDebugDatei = AI_SPoCCExport_GlobaleFunktionen.getDebugDatei();

            DBCode.Write_Prot(String.Format("START - Uebertragung Stammdaten / Filialen"), strDebugDatei, true);

            int iAnzahl = 0;

            // Loads the enabled store list; with no enabled stores the whole store transfer is
            // skipped with -1.
            if (!holeListeFilialen(false, strDebugDatei))
                return -1;

            if (!AI_SPoCCExport_GlobaleFunktionen.InitSPoCCWebService(ref m_oSPoCCWebService, m_oSPoCCExport_Settings, m_bAutoModus, false))
            {
                DBCode.Write_Prot(String.Format("FEHLER - ECC 2.0-WebService konnte nicht initialisiert werden!"), strDebugDatei, true);
                return -1;
            }

            List<postStoreDataBody> listStoreCreateUpdate = new List<postStoreDataBody>();
            List<int> listvalidStoreIDs = new List<int>();

            // Firma (als Filiale 0)
            using (AI_Firma oFirma = AI_Firma.getObjList()[0])
            {
                string strStrasse;
                string strHausNr;

                // An empty country or "D" is normalised to "DE"; the result also tells
                // getStrasseHausNr how to split the street line into street and house number.
                string strLand = oFirma.getLand().Trim() == String.Empty || oFirma.getLand().Trim() == "D" ? "DE" : oFirma.getLand().Trim();
                AI_GlobaleFunktionenCS.getStrasseHausNr(strLand, oFirma.getStrasse(), out strStrasse, out strHausNr);

                // The company uses fixed values: ID and number 0, currency "EUR" and an empty
                // e-mail. Stores take these values from their own records.
                postStoreDataBody oStore = new postStoreDataBody()
                {
                    storeId = 0,
                    active = 1,
                    storeNumber = 0,
                    storeGln = oFirma.getILN().Trim(),
                    storeName = oFirma.getName1().Trim(),
                    storeShortText = oFirma.getName1().Trim(),
                    storeCountry = strLand,
                    storeCurrency = "EUR",
                    storeCity = oFirma.getOrt().Trim(),
                    storePostalCode = oFirma.getPLZ(),
                    storeStreet = strStrasse,
                    storeHouseNo = strHausNr,
                    storePhone = oFirma.getTelefon().Trim(),
                    storeEMail = "",
                };
                listStoreCreateUpdate.Add(oStore);
                // Store 0 is always a valid ID, so the company is never deleted by the cleanup
                // below.
                listvalidStoreIDs.Add(oStore.storeId);

                DBCode.Write_Prot(String.Format("  Filiale {0} {1}, {2}", oStore.storeNumber, oStore.storeName, oStore.storeCity), strDebugDatei, true);
            }

            // Filialen
            foreach (string strFilialNr in m_listFilialen)
            {
                using (AI_Filiale oFiliale = AI_Filiale.getObject(strFilialNr))
                {
                    int iFilialNr = 0;
                    // A store number that does not parse leaves iFilialNr at 0, so such a store is
                    // sent with the company's ID 0.
                    int.TryParse(oFiliale.getNummer(), out iFilialNr);

                    string strStrasse;
                    string strHausNr;

                    string strLand = oFiliale.getLand().Trim() == String.Empty || oFiliale.getLand().Trim() == "D" ? "DE" : oFiliale.getLand().Trim();
                    AI_GlobaleFunktionenCS.getStrasseHausNr(strLand, oFiliale.getStrasse(), out strStrasse, out strHausNr);

                    postStoreDataBody oStore = new postStoreDataBody()
                    {
                        storeId = iFilialNr,
                        active = 1,
                        storeNumber = iFilialNr,
                        storeGln = oFiliale.getILN().Trim(),
                        storeName = oFiliale.getName1().Trim(),
                        storeShortText = oFiliale.getKurz().Trim(),
                        storeCountry = strLand,
                        storeCurrency = oFiliale.getWaehrung(),
                        storeCity = oFiliale.getOrt().Trim(),
                        storePostalCode = oFiliale.getPLZ(),
                        storeStreet = strStrasse,
                        storeHouseNo = strHausNr,
                        storePhone = oFiliale.getTelefon().Trim(),
                        storeEMail = oFiliale.getEMail().Trim(),
                    };
                    listStoreCreateUpdate.Add(oStore);
                    // The Contains check keeps the valid-ID list free of duplicates when several
                    // stores parse to the same number.
                    if (!listvalidStoreIDs.Contains(oStore.storeId))
                        listvalidStoreIDs.Add(oStore.storeId);

                    DBCode.Write_Prot(String.Format("  Filiale {0} {1}, {2}", oStore.storeNumber, oStore.storeName, oStore.storeCity), strDebugDatei, true);
                }
            }

            // The company record is always added, so this count is at least 1 and the else branch
            // below is only reached if that changes.
            if (listStoreCreateUpdate.Count() > 0)
            {
                globalStock_Result oResult = null;

                // All stores go in a single request; oResult receives the service's answer for the
                // failure log.
                if (m_oSPoCCWebService.SPoCC_GlobalStock_storeData_POST(listStoreCreateUpdate, ref oResult))
                {
                    DBCode.Write_Prot(String.Format("  Uebertragung {0} Filialen: OK", listStoreCreateUpdate.Count), strDebugDatei, true);
                    iAnzahl = listStoreCreateUpdate.Count;
                    // The list is cleared only after its count was stored in iAnzahl.
                    listStoreCreateUpdate.Clear();

                    // gemeldete Filialen in ECC 2.0 ermitteln
                    globalStock_Result oResult_GET = null;
                    // Reads back all stores known to the service. Any ID not among those just sent
                    // is deleted, so the service ends up with exactly the current set.
                    getStoreDataBodyStore[] arrFilialeGET = m_oSPoCCWebService.SPoCC_GlobalStock_storeData_GET(ref oResult_GET).stores;
                    foreach (getStoreDataBodyStore oFilialeGET in arrFilialeGET)
                    {
                        // Example: stores 0, 1 and 3 were sent and the service reports 0, 1, 2 and
                        // 3, so only store 2 is deleted.
                        if (!listvalidStoreIDs.Contains(oFilialeGET.storeId))
                        {
                            globalStock_Result oResult_DELETE = null;
                            if (m_oSPoCCWebService.SPoCC_GlobalStock_storeData_DELETE(ref oResult_DELETE, oFilialeGET.storeId))
                            {
                                DBCode.Write_Prot(String.Format("  Löschung Filiale {0}: OK", oFilialeGET.storeId), strDebugDatei, true);
                            }
                            else
                            {
                                // The error text is logged only when DELETE requests are enabled
                                // in the settings; otherwise the log records the flag value
                                // instead.
                                if (m_oSPoCCExport_Settings.ExecuteRequests_DELETE)
                                    DBCode.Write_Prot(String.Format("  Löschung Filiale {0}: FEHLER\r\n{1}",
                                        oFilialeGET.storeId, (oResult_DELETE != null ? oResult_DELETE.getProtText() : "<NULL>")), strDebugDatei, true);
                                else
                                    DBCode.Write_Prot(String.Format("  Löschung Filialen {0}: ExecuteRequests_DELETE={1}",
                                        oFilialeGET.storeId, m_oSPoCCExport_Settings.ExecuteRequests_DELETE), strDebugDatei, true);
                            }
                        }
                    }
                }
                else
                {
                    // A failed POST skips the deletion step, so stores on the service are left as
                    // they were.
                    iAnzahl = -1;
                    if (m_oSPoCCExport_Settings.ExecuteRequests_POST)
                        DBCode.Write_Prot(String.Format("  Uebertragung {0} Filialen: FEHLER\r\n{1}"
                            , listStoreCreateUpdate.Count, (oResult != null ? oResult.getProtText() : "<NULL>")), strDebugDatei, true);
                    else
                        DBCode.Write_Prot(String.Format("  Uebertragung {0} Filialen: ExecuteRequests_POST={1}"
                            , listStoreCreateUpdate.Count, m_oSPoCCExport_Settings.ExecuteRequests_POST), strDebugDatei, true);
                }
            }
            else
            {
                // Logged as an error, but iAnzahl stays 0, so the caller does not treat it as a
                // failure.
                DBCode.Write_Prot(String.Format("FEHLER - Es konnten keinen Filialen fuer die Uebertragung an ECC 2.0 ermittelt werden!"), strDebugDatei, true);
            }

            DBCode.Write_Prot(String.Format("ENDE - Uebertragung Stammdaten / Filialen"), strDebugDatei, true);

            return iAnzahl;
        }


        /// <summary>
        /// Sends every enabled manufacturer in a single POST. It returns the number sent, 0 when
        /// none were found, or -1 when loading, initialisation or the POST fails. Unlike the store
        /// transfer, nothing is deleted on the service side.
        /// </summary>
        private int UebertragungStammdaten_Hersteller(string strDebugDatei)
        {
            if (strDebugDatei == String.Empty)
                strDebugDatei = AI_SPoCCExport_GlobaleFunktionen.getDebugDatei();

            DBCode.Write_Prot(String.Format("START - Uebertragung Stammdaten / Hersteller"), strDebugDatei, true);

            int iAnzahl = 0;

            if (!holeListeHersteller(false, strDebugDatei))
                return -1;

            if (!AI_SPoCCExport_GlobaleFunktionen.InitSPoCCWebService(ref m_oSPoCCWebService, m_oSPoCCExport_Settings, m_bAutoModus, false))
            {
                DBCode.Write_Prot(String.Format("FEHLER - ECC 2.0-WebService konnte nicht initialisiert werden!"), strDebugDatei, true);
                return -1;
            }

            List<postSupplierDataBody> listSupplierCreateUpdate = new List<postSupplierDataBody>();
            List<int> listvalidSupplierIDs = new List<int>();

            // Hersteller

            foreach (string strLiefNr in m_listHersteller)
            {
                using (AI_Lieferant oHersteller = AI_Lieferant.getObject(strLiefNr))
                {
                    int iLiefNr = 0;
                    // An unparsable manufacturer number becomes ID 0.
                    int.TryParse(oHersteller.getNummer(), out iLiefNr);

                    int iECCHerstellerNr = 0;
                    // The ECC manufacturer ID stays 0 when the stored text is empty or not
                    // numeric.
                    int.TryParse(oHersteller.getECC_LiefID(), out iECCHerstellerNr);

                    string strStrasse;
                    string strHausNr;

                    string strLand = oHersteller.getLand().Trim() == String.Empty || oHersteller.getLand().Trim() == "D" ? "DE" : oHersteller.getLand().Trim();
                    AI_GlobaleFunktionenCS.getStrasseHausNr(strLand, oHersteller.getStrasse(), out strStrasse, out strHausNr);

                    postSupplierDataBody oSupplier = new postSupplierDataBody()
                    {
                        customerSupplierId = iLiefNr,
                        customerSupplierEccId = iECCHerstellerNr,
                        customerSupplierShortName = oHersteller.getName1().Trim(),
                        customerSupplierGln = oHersteller.getILN().Trim(),
                        customerSupplierCountry = strLand,
                        customerSupplierCity = oHersteller.getOrt().Trim(),
                        customerSupplierPostalCode = oHersteller.getPLZ().Trim(),
                        customerSupplierStreet = strStrasse,
                        customerSupplierHouseNo = strHausNr,
                    };
                    // listvalidSupplierIDs is filled but only the POST list is sent; the ID list
                    // is kept unique like the store one.
                    listSupplierCreateUpdate.Add(oSupplier);
                    if (!listvalidSupplierIDs.Contains(oSupplier.customerSupplierId))
                        listvalidSupplierIDs.Add(oSupplier.customerSupplierId);

                    DBCode.Write_Prot(String.Format("  Hersteller {0} {1} (GLN {2})", oSupplier.customerSupplierId, oSupplier.customerSupplierShortName, oSupplier.customerSupplierGln), strDebugDatei, true);
                }
            }

            if (listSupplierCreateUpdate.Count() > 0)
            {
                globalStock_Result oResult = null;

                // ExecuteRequests_POST decides below whether the failure log shows the service's
                // error text or just the flag value.
                if (m_oSPoCCWebService.SPoCC_GlobalStock_supplierData_POST(listSupplierCreateUpdate, ref oResult))

                {
                    DBCode.Write_Prot(String.Format("  Uebertragung {0} Hersteller: OK", listSupplierCreateUpdate.Count), strDebugDatei, true);
                    iAnzahl = listSupplierCreateUpdate.Count;
                }
                else
                {
                    iAnzahl = -1;
                    if (m_oSPoCCExport_Settings.ExecuteRequests_POST)
                        DBCode.Write_Prot(String.Format("  Uebertragung {0} Hersteller: FEHLER\r\n{1}",
                            listSupplierCreateUpdate.Count, (oResult != null ? oResult.getProtText() : "<NULL>")), strDebugDatei, true);
                    else
                        DBCode.Write_Prot(String.Format("  Uebertragung {0} Hersteller: ExecuteRequests_POST={1}",
                            listSupplierCreateUpdate.Count, m_oSPoCCExport_Settings.ExecuteRequests_POST), strDebugDatei, true);
                }
            }
            else
            {
                // An empty enabled list already returns -1 from holeListeHersteller, so this
                // branch is reached only if every entry was dropped.
                DBCode.Write_Prot(String.Format("FEHLER - Es konnten keine Hersteller fuer die Uebertragung an ECC 2.0 ermittelt werden!"), strDebugDatei, true);
            }

            DBCode.Write_Prot(String.Format("ENDE - Uebertragung Stammdaten / Hersteller"), strDebugDatei, true);

            return iAnzahl;
        }


        /// <summary>
        /// Sends all staff members who are employed today as one request with reset set. It returns
        /// the number sent, 0 when nobody qualifies, or -1 on failure. No enabled-list check runs
        /// here; every record from AI_Personal.getObjList is considered.
        /// </summary>
        private int UebertragungStammdaten_Mitarbeiter(string strDebugDatei)
        {
            if (strDebugDatei == String.Empty)
                strDebugDatei = AI_SPoCCExport_GlobaleFunktionen.getDebugDatei();

            DBCode.Write_Prot(String.Format("START - Uebertragung Stammdaten / Mitarbeiter"), strDebugDatei, true);

            int iAnzahl = 0;

            if (!AI_SPoCCExport_GlobaleFunktionen.InitSPoCCWebService(ref m_oSPoCCWebService, m_oSPoCCExport_Settings, m_bAutoModus, false))
            {
                DBCode.Write_Prot(String.Format("FEHLER - ECC 2.0-WebService konnte nicht initialisiert werden!"), strDebugDatei, true);
                return -1;
            }

            List<assistantData> listMitarbeiterCreateUpdate = new List<assistantData>();

            // Mitarbeiter

            foreach (AI_Personal oPersonal in AI_Personal.getObjList())
            {
                int iPersNr = 0;
                int.TryParse(oPersonal.getNummer(), out iPersNr);
                DateTime dtEintritt = oPersonal.getEintrittsdatum();
                DateTime dtAustritt = oPersonal.getAustrittsdatum();
                // An unset date (year 1) counts as open-ended. Example: entry date unset and
                // leaving date yesterday excludes the person, while a leaving date of today still
                // includes them.
                if ((dtEintritt.Year == 1 || dtEintritt.Date <= DateTime.Now.Date) &&
                    (dtAustritt.Year == 1 || dtAustritt.Date >= DateTime.Now.Date))
                {
                    // The last name falls back to "PersNr n" so the field is never empty. Initials
                    // take the first letter of each name part, so "Anna Berg" becomes "A.B." and
                    // an empty first name gives just "B.". Gender is derived only from the
                    // salutations "FRAU" and "HERR"; any other value sends an empty string.
                    assistantData oMitarbeiter = new assistantData()
                    {
                        assistantId = iPersNr,
                        firstName = oPersonal.getVorname().Trim(),
                        lastName = oPersonal.getNachname().Trim() != String.Empty ? oPersonal.getNachname().Trim() : String.Format("PersNr {0}", iPersNr),
                        gender = oPersonal.getAnrede().Trim().ToUpper() == "FRAU" ? "weiblich" : oPersonal.getAnrede().Trim().ToUpper() == "HERR" ? "männlich" : "",
                        initials = (oPersonal.getVorname().Trim() != String.Empty ? oPersonal.getVorname().Trim().ToUpper().Substring(0, 1) + "." : "")
                                 + (oPersonal.getNachname().Trim() != String.Empty ? oPersonal.getNachname().Trim().ToUpper().Substring(0, 1) + "." : ""),
                        active = 1,
                    };
                    listMitarbeiterCreateUpdate.Add(oMitarbeiter);

                    DBCode.Write_Prot(String.Format("  Mitarbeiter {0} {1}, {2}", oMitarbeiter.assistantId, oMitarbeiter.lastName, oMitarbeiter.firstName), strDebugDatei, true);
                }
            }

            if (listMitarbeiterCreateUpdate.Count() > 0)
            {
                assistantPostReqRetailer oAssistantPostReqRetailer = new assistantPostReqRetailer();
                // reset is sent together with the complete list of current staff, so each call
                // transmits the whole set, not individual changes.
                oAssistantPostReqRetailer.reset = true;
                oAssistantPostReqRetailer.assistants = listMitarbeiterCreateUpdate.ToArray();

                globalStock_Result oResult = null;

                if (m_oSPoCCWebService.SPoCC_GlobalStock_assistantData_POST(oAssistantPostReqRetailer, ref oResult))
                {
                    DBCode.Write_Prot(String.Format("  Uebertragung {0} Mitarbeiter: OK", oAssistantPostReqRetailer.assistants.Length), strDebugDatei, true);
                    // The staff list and the request array have the same length, so either count
                    // gives the same number.
                    iAnzahl = listMitarbeiterCreateUpdate.Count();
                }
                else
                {
                    iAnzahl = -1;
                    if (m_oSPoCCExport_Settings.ExecuteRequests_POST)
                        DBCode.Write_Prot(String.Format("  Uebertragung {0} Mitarbeiter: FEHLER\r\n{1}",
                            oAssistantPostReqRetailer.assistants.Length, (oResult != null ? oResult.getProtText() : "<NULL>")), strDebugDatei, true);
                    else
                        DBCode.Write_Prot(String.Format("  Uebertragung {0} Mitarbeiter: ExecuteRequests_POST={1}",
                            oAssistantPostReqRetailer.assistants.Length, m_oSPoCCExport_Settings.ExecuteRequests_POST), strDebugDatei, true);
                }
            }
            else
            {
                DBCode.Write_Prot(String.Format("FEHLER - Es konnten keine Mitarbeiter fuer die Uebertragung an ECC 2.0 ermittelt werden!"), strDebugDatei, true);
            }

            DBCode.Write_Prot(String.Format("ENDE - Uebertragung Stammdaten / Mitarbeiter"), strDebugDatei, true);

            return iAnzahl;
        }


        /// <summary>
        /// Derives the product groups actually used by articles of enabled manufacturers, including
        /// every higher-level prefix. It looks up each group's text and posts the groups with their
        /// layer. It returns the number sent, 0 when none were found, or -1 on failure.
        /// </summary>
        private int UebertragungStammdaten_Warengruppen(string strDebugDatei)
        {
            if (strDebugDatei == String.Empty)
                strDebugDatei = AI_SPoCCExport_GlobaleFunktionen.getDebugDatei();

            DBCode.Write_Prot(String.Format("START - Uebertragung Stammdaten / Warengruppen"), strDebugDatei, true);

            int iAnzahl = 0;

            // The manufacturer list is needed here because only articles of enabled manufacturers
            // contribute product groups.
            if (!holeListeHersteller(false, strDebugDatei))
                return -1;

            if (!AI_SPoCCExport_GlobaleFunktionen.InitSPoCCWebService(ref m_oSPoCCWebService, m_oSPoCCExport_Settings, m_bAutoModus, false))
            {
                DBCode.Write_Prot(String.Format("FEHLER - ECC 2.0-WebService konnte nicht initialisiert werden!"), strDebugDatei, true);
                return -1;
            }

            // 1. Warengruppen der aktiven Hersteller aus den Artikelstammdaten ermitteln (einschließlich aller übergeordneten Stufen)
            List<string> listWarengruppen = new List<string>();
            // A local ARTIKEL handle is used, independent of m_ARTIKEL, and is closed and disposed
            // at the end of the using block.
            using (DBDatei ARTIKEL = new DBDatei("ARTIKEL"))
            {
                // The "ARTNR" index only sets the scan order; if the file or index cannot be
                // opened the list stays empty and the method ends with the "no product groups"
                // log.
                if (ARTIKEL.isValid() && ARTIKEL.select("ARTNR") == DBCode.__r4success)
                {
                    // Only the first record is checked for deletion explicitly; HISSkip moves on
                    // from there.
                    ARTIKEL.HISTop();
                    if (ARTIKEL.deleted())
                        ARTIKEL.HISSkip();

                    for (; !(ARTIKEL.eof()); ARTIKEL.HISSkip())
                    {
                        string strWarengruppe = ARTIKEL.GetTrim("WARGRP");
                        // A group already in the list is skipped entirely, because all of its
                        // prefixes were added together with it.
                        if (m_listHersteller.Contains(ARTIKEL.GetTrim("LIEFERANT")) && strWarengruppe != String.Empty && !listWarengruppen.Contains(strWarengruppe))
                        {
                            // Every prefix becomes its own level. Example: "1234" adds "1", "12",
                            // "123" and "1234", unless a prefix is already present.
                            for (int i = 1; i <= strWarengruppe.Length; i++)
                            {
                                if (!listWarengruppen.Contains(strWarengruppe.Substring(0, i)))
                                {
                                    listWarengruppen.Add(strWarengruppe.Substring(0, i));
                                }
                            }
                        }
                    }
                }

                if (ARTIKEL.isValid())
                    ARTIKEL.close();
            }

            // prüfen, ob Warengruppen mit "0" beginnen
            bool bLayer0 = false;
            // A single group starting with "0" is enough to switch into full-length-only mode.
            foreach (string strWarengruppe in listWarengruppen)
            {
                if (strWarengruppe.StartsWith("0"))
                {
                    bLayer0 = true;
                    break;
                }
            }

            // Prefixes like "0" and "01" would not map to real groups. Example: with
            // AI_Warengruppe.LenNummer 3, the prefixes of "012" shrink to just "012".
            if (bLayer0)
            {
                // dann nur Warengruppen mit voller Nummernlänge übertragen
                int iLen = AI_Warengruppe.LenNummer;

                // den Listeninhalt rückwärts durchgehen, um die Liste anpassen zu können
                for (int i = listWarengruppen.Count - 1; i >= 0; i--)
                {
                    if (listWarengruppen[i].Length < iLen)
                        listWarengruppen.RemoveAt(i);
                }
            }

            // 2. Warengruppen-Definitionen aus dem Warenwirtschaftsystem holen
            List<ProductGroup> listProductGroup = new List<ProductGroup>();

            // Only groups defined in the merchandise system are sent; a derived prefix with no
            // definition is silently dropped.
            foreach (AI_Warengruppe oWG in AI_Warengruppe.getObjList())
            {
                if (listWarengruppen.Contains(oWG.getNummer().Trim()))
                {
                    int iArtikelGruppe = 0;
                    // The number is sent as an integer, so "012" becomes 12. The layer below keeps
                    // the length 3, which preserves the level.
                    int.TryParse(oWG.getNummer(), out iArtikelGruppe);

                    // productGroupLayer is the trimmed number length, so "1", "12" and "123" end
                    // up on layers 1, 2 and 3.
                    ProductGroup oProductGroup = new ProductGroup()
                    {
                        productGroup = iArtikelGruppe,
                        productGroupLayer = oWG.getNummer().Trim().Length,
                        productGroupDefinition = oWG.getText().Trim(),
                    };
                    listProductGroup.Add(oProductGroup);

                    DBCode.Write_Prot(String.Format("  Warengruppe {0} {1}", oProductGroup.productGroup, oProductGroup.productGroupDefinition), strDebugDatei, true);
                }
            }

            // 3. Warengruppen an ECC 2.0 übertragen
            if (listProductGroup.Count() > 0)
            {
                globalStock_Result oResult = null;

                if (m_oSPoCCWebService.SPoCC_GlobalStock_productGroups_POST(listProductGroup, ref oResult))
                {
                    DBCode.Write_Prot(String.Format("  Uebertragung {0} Warengruppen: OK", listProductGroup.Count), strDebugDatei, true);
                    iAnzahl = listProductGroup.Count;
                }
                else
                {
                    iAnzahl = -1;
                    if (m_oSPoCCExport_Settings.ExecuteRequests_POST)
                        DBCode.Write_Prot(String.Format("  Uebertragung {0} Warengruppen: FEHLER\r\n{1}",
                            listProductGroup.Count, (oResult != null ? oResult.getProtText() : "<NULL>")), strDebugDatei, true);
                    else
                        DBCode.Write_Prot(String.Format("  Uebertragung {0} Warengruppen: ExecuteRequests_POST={1}",
                            listProductGroup.Count, m_oSPoCCExport_Settings.ExecuteRequests_POST), strDebugDatei, true);
                }
            }
            else
            {
                DBCode.Write_Prot(String.Format("FEHLER - Es konnten keine Warengruppen fuer die Uebertragung an ECC 2.0 ermittelt werden!"), strDebugDatei, true);
            }

            DBCode.Write_Prot(String.Format("ENDE - Uebertragung Stammdaten / Warengruppen"), strDebugDatei, true);

            return iAnzahl;
        }

        #endregion


        #region Uebertragung_Artikeldaten

        /// <summary>
        /// Convenience overload with a throwaway result object for callers that do not need the
        /// service's answer.
        /// </summary>
        public int Uebertragung_Artikeldaten(bool bUpdate, bool bArtikel, bool bBestaende, bool bPreise, string strDebugDatei)
        {
            if (strDebugDatei == String.Empty)
                strDebugDatei = AI_SPoCCExport_GlobaleFunktionen.getDebugDatei();

            globalStock_Result oResult = null;
            return Uebertragung_Artikeldaten(bUpdate, bArtikel, bBestaende, bPreise, ref oResult, strDebugDatei);
        }


        /// <summary>
        /// Builds the article selection and then delegates to the list-based overload. In update
        /// mode it first runs the change check, shown in a wait dialog. In full mode it passes null
        /// lists, which means "all articles". The return value is that of the list-based overload.
        /// </summary>
        public int Uebertragung_Artikeldaten(bool bUpdate, bool bArtikel, bool bBestaende, bool bPreise, ref global::TorveRo.globalStock_Result oResult, string strDebugDatei)
        {
            if (strDebugDatei == String.Empty)
                strDebugDatei = AI_SPoCCExport_GlobaleFunktionen.getDebugDatei();

            List<string> listUpdateArtikel = null;
            int iAnzahlSPoCCArtikel = 0;
            List<string> listUpdateArtikel_Stammdaten = null;
            List<string> listUpdateArtikel_Bestand = null;
            List<string> listUpdateArtikel_Preise = null;

            // The start time is fixed before the change check, so changes made while the export
            // runs fall after it and are picked up next time.
            setzeTimeStampStart(false);

            leseIni(false);

            if (!holeListeHersteller(false, strDebugDatei))
                return -1;

            if (!holeListeFilialen(false, strDebugDatei))
                return -1;

            // bUpdate is the only switch between full export (listUpdateArtikel null) and update
            // export (a list, possibly empty, that restricts the articles).
            if (bUpdate)
            {
                listUpdateArtikel = new List<string>();
                iAnzahlSPoCCArtikel = 0;

                // Per-kind lists are created only when not all three kinds are requested. When all
                // three are requested they stay null, and an article with any change is sent with
                // master data, stock and prices.
                if (!bArtikel | !bBestaende | !bPreise)
                {
                    if (bArtikel)
                        listUpdateArtikel_Stammdaten = new List<string>();
                    if (bBestaende)
                        listUpdateArtikel_Bestand = new List<string>();
                    if (bPreise)
                        listUpdateArtikel_Preise = new List<string>();
                }

                // The dialog is passed to the change check by ref, which advances its progress
                // bar; it is closed again before the transfer opens its own dialog.
                HISForm.Tools.AI_WaitForm oWF = new HISForm.Tools.AI_WaitForm(null, true, false);
                oWF.StatusControlBox = true;
                oWF.m_ProgressBar.Style = ProgressBarStyle.Continuous;
                oWF.Show();
                oWF.TitelText = String.Format("SPoCC-Export / {0}", bUpdate ? "Update-Export" : "Komplett-Export");
                string strInfoText = String.Format("Start um {0}", DateTime.Now.ToLongDateString());
                if (DBCode.GetSCHUH().StartsWith(@"\\"))
                    strInfoText = String.Format("{0}\r\n{1}", strInfoText, DBCode.GetSCHUH());
                oWF.InfoText = strInfoText;
                oWF.MeldText = "Ermittle geänderte Artikel";

                // The returned count is not used; the result travels in the lists passed by ref.
                // On an early exit listUpdateArtikel stays empty, so the following transfer sends
                // no articles.
                pruefeAufGeaenderteArtikel(ref listUpdateArtikel, ref iAnzahlSPoCCArtikel,
                    ref listUpdateArtikel_Stammdaten, ref listUpdateArtikel_Preise, ref listUpdateArtikel_Bestand, ref oWF, strDebugDatei);

                oWF.Close();
                oWF.Dispose();
            }

            // The selection lists decide which articles and which kinds are sent.
            return Uebertragung_Artikeldaten(bUpdate,
                listUpdateArtikel, bArtikel, listUpdateArtikel_Stammdaten, bBestaende, listUpdateArtikel_Bestand, bPreise, listUpdateArtikel_Preise,
                ref oResult, strDebugDatei);
        }


        /// <summary>
        /// Sends master data, stock and prices for exactly the given article numbers, with no
        /// per-kind restriction.
        /// </summary>
        public int Uebertragung_Artikeldaten(List<string> listUpdateArtikel, ref global::TorveRo.globalStock_Result oResult, string strDebugDatei)
        {
            if (strDebugDatei == String.Empty)
                strDebugDatei = AI_SPoCCExport_GlobaleFunktionen.getDebugDatei();

            // bUpdate true only affects the dialog title; the null per-kind lists mean every
            // listed article gets all three kinds.
            return Uebertragung_Artikeldaten(true,
                listUpdateArtikel, true, null, true, null, true, null, ref oResult, strDebugDatei);
        }


        /// <summary>
        /// Scans ARTIKEL, or ISHOPART in shop mode, and filters each article by the update list,
        /// the shop and the enabled manufacturers. It builds up to three payloads per article and
        /// posts them in batches. After each flush it writes the SPOCCART export timestamps and
        /// finally advances the settings timestamps. It returns 0 on success or when a file cannot
        /// be opened, and -1 on any failed check or batch.
        /// </summary>
        public int Uebertragung_Artikeldaten(bool bUpdate,
            List<string> listUpdateArtikel, bool bArtikel, List<string> listUpdateArtikel_Stammdaten, bool bBestaende, List<string> listUpdateArtikel_Bestand, bool bPreise, List<string> listUpdateArtikel_Preise,
            ref global::TorveRo.globalStock_Result oResult, string strDebugDatei)
        {
            if (strDebugDatei == String.Empty)
                strDebugDatei = AI_SPoCCExport_GlobaleFunktionen.getDebugDatei();

            DBCode.Write_Prot(String.Format("START - Uebertragung Artikeldaten"), strDebugDatei, true);

            int iAnzahl = 0;

            // Without force this keeps the start time set by the update overload, so the change
            // check and the timestamps written here agree.
            setzeTimeStampStart(false);

            leseIni(false);

            if (!holeListeHersteller(false, strDebugDatei))
                return -1;

            if (!holeListeFilialen(false, strDebugDatei))
                return -1;

            // Artikelauswahl turns on shop mode by filling m_strIShopNr and the shop's stock
            // stores; without it m_strIShopNr stays empty and every enabled article is considered.
            if (m_oSPoCCExport_Settings.Artikelauswahl)
            {
                if (!holeIShopNrBestandsFilialen(false, strDebugDatei))
                    return -1;
            }

            // ggf. aktuell gesetztes SecurityProtocolType merken, -> weil nur temporär höhere Sicherheitsstufe benötigt wird
            SecurityProtocolType st = ServicePointManager.SecurityProtocol;

            try
            {
                // ggf. das SecurityProtocolType auf TLS 1.2 setzen (bei Windows XP und Vista kann nur bis TLS 1.0 gesetzt werden)
                MiroRo.Misc.AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);

                // Initialisation happens inside the try so the TLS setting is restored even when
                // this returns -1.
                if (!AI_SPoCCExport_GlobaleFunktionen.InitSPoCCWebService(ref m_oSPoCCWebService, m_oSPoCCExport_Settings, m_bAutoModus, false))
                {
                    DBCode.Write_Prot(String.Format("FEHLER - ECC 2.0-WebService konnte nicht initialisiert werden!"), strDebugDatei, true);
                    return -1;
                }

                // in SPoCC gemeldete Kategorien laden
                //  -> zum Prüfen, dass nur gültige Kanäle und Marktplätze an den Artikeln übermittelt werden
                if (m_oSPoCCExport_Settings.Artikelauswahl)
                {
                    // At least one category with both a channel and a marketplace ID is required.
                    // Without one the shop articles could not be assigned to any channel, so the
                    // run stops with -1.
                    int iAnzahlKategorien = 0;
                    m_slistIShopKategorie_SPoCCKategorieInfo = AI_SPoCCExport_GlobaleFunktionen.getListeIShopKategorieSPoCCKategorieInfo(m_oSPoCCExport_Settings);
                    foreach (SPoCCKategorieInfo oSPoCCKategorieInfo in m_slistIShopKategorie_SPoCCKategorieInfo.Values)
                    {
                        if (oSPoCCKategorieInfo.ChannelID > 0 && oSPoCCKategorieInfo.MarketplaceID > 0)
                            iAnzahlKategorien++;
                    }

                    if (iAnzahlKategorien == 0)
                    {
                        DBCode.Write_Prot(String.Format("FEHLER - Es konnte keine iShop-Kategrorien mit gueltigen Bezeichnern fuer Kanal und Marktplatz ermittelt werden!"), strDebugDatei, true);
                        return -1;
                    }
                }

                // Outside shop mode every enabled store supplies both stock and prices. In shop
                // mode the lists start empty and are filled per article further down.
                List<string> listBestandsFilialen = new List<string>();
                List<string> listPreisFilialen = new List<string>();
                if (m_strIShopNr == String.Empty)
                {
                    foreach (string strFilNr in m_listFilialen)
                    {
                        listBestandsFilialen.Add(strFilNr);
                        listPreisFilialen.Add(strFilNr);
                    }
                }
                // Filled by getListenBestandsFilialen for each shop article.
                List<string> listFilialPreisFilialen = null;

                List<postArticleReqBody> listPostArticleReqBody = new List<postArticleReqBody>();
                List<Pricedata> listPricedata = new List<Pricedata>();
                List<Stockdata> listStockdata = new List<Stockdata>();
                // Reset so the caller does not see a result left over from an earlier run.
                oResult = null;

                // These collect the article numbers whose payload is in the current batches.
                // Entries are removed on a failed POST, and setzeFlagsSPOCCART empties the lists
                // when it stamps SPOCCART.
                List<string> listSPOCCART_IArtNr_Stammdaten = new List<string>();
                List<string> listSPOCCART_IArtNr_Bestand = new List<string>();
                List<string> listSPOCCART_IArtNr_Preis = new List<string>();

                // Artikel
                m_ARTIKEL = new DBDatei("ARTIKEL");
                // Each opening failure closes what is already open and returns 0, which is
                // indistinguishable from a successful run with nothing to send.
                if (!m_ARTIKEL.isValid() || m_ARTIKEL.select("ARTIKEL") != DBCode.__r4success)
                {
                    closeDateien();
                    return 0;
                }

                // SPoCC-Artikel
                m_SPOCCART = new DBDatei("SPOCCART");
                if (!m_SPOCCART.isValid() || m_SPOCCART.select("SPOCCART") != DBCode.__r4success)
                {
                    closeDateien();
                    return 0;
                }

                // Preise zu Filiale
                m_FIL_PREI = new DBDatei("FIL_PREI");
                if (!m_FIL_PREI.isValid() || m_FIL_PREI.select("FIL_PREI") != DBCode.__r4success)
                {
                    closeDateien();
                    return 0;
                }

                // The shop files are needed only in shop mode: ISHOPART drives the scan, ISHOPAKA
                // supplies categories and ISHOPFIL supplies per-article stores.
                if (m_strIShopNr != String.Empty)
                {
                    // Shopspezifische Artikel
                    m_ISHOPART = new DBDatei("ISHOPART");
                    if (!m_ISHOPART.isValid() || m_ISHOPART.select("ISHOPART") != DBCode.__r4success)
                    {
                        closeDateien();
                        return 0;
                    }

                    // Shop-Kategorien der Artikel
                    m_ISHOPAKA = new DBDatei("ISHOPAKA");
                    if (!m_ISHOPAKA.isValid() || m_ISHOPAKA.select("ISHOPAKA") != DBCode.__r4success)
                    {
                        closeDateien();
                        return 0;
                    }

                    // Shopspezifische Artikel pro Filiale
                    m_ISHOPFIL = new DBDatei("ISHOPFIL");
                    if (!m_ISHOPFIL.isValid() || m_ISHOPFIL.select("ISHOPFIL") != DBCode.__r4success)
                    {
                        closeDateien();
                        return 0;
                    }
                }

                // DB is the file the loop walks. m_ARTIKEL is still used for the manufacturer
                // check, so in shop mode it has to be positioned on the article by HISSeek first.
                DBDatei DB;
                if (m_strIShopNr == String.Empty)
                    DB = m_ARTIKEL;
                else
                    DB = m_ISHOPART;

                // A separate progress dialog for the transfer itself, closed only on the normal
                // path.
                HISForm.Tools.AI_WaitForm oWF = new HISForm.Tools.AI_WaitForm(null, true, false);
                oWF.StatusControlBox = true;
                oWF.m_ProgressBar.Style = ProgressBarStyle.Continuous;
                oWF.Show();
                oWF.TitelText = String.Format("SPoCC-Export / {0}", bUpdate ? "Update-Export" : "Komplett-Export");
                oWF.MeldText = "Übertragung der Daten an SPoCC-Server";
                string strInfoText = String.Format("Start um {0}", DateTime.Now.ToLongDateString());
                if (DBCode.GetSCHUH().StartsWith(@"\\"))
                    strInfoText = String.Format("{0}\r\n{1}", strInfoText, DBCode.GetSCHUH());
                oWF.InfoText = strInfoText;

                using (AI_Artikel oArtikel = new AI_Artikel())
                {
                    // The progress range is the scanned file's record count, with at least 1 so an
                    // empty file still gives a valid range.
                    int iWaitStep = 1;
                    int iWaitCount = 0;
                    iWaitStep = GlobaleFunktionen.getWaitStep(DB.recCount());
                    oWF.setRange(0, Math.Max(DB.recCount(), 1), iWaitStep);
                    oWF.Value = oWF.Minimum;

                    // The first record is checked for deletion explicitly, as in the product-group
                    // scan.
                    DB.HISTop();
                    if (DB.deleted())
                        DB.HISSkip();

                    for (; !(DB.eof()); DB.HISSkip())
                    {
                        GlobaleFunktionen.WaitStepIt(ref oWF, iWaitStep, ref iWaitCount);

                        string strIArtNr = DB.GetTrim("IARTNR");
                        // In update mode, articles outside the change list are skipped before any
                        // other lookup; in full mode the list is null and nothing is skipped.
                        if (listUpdateArtikel != null && !listUpdateArtikel.Contains(strIArtNr))
                            continue;

                        // The ISHOPART scan contains entries for all shops, so entries of other
                        // shops are dropped. The HISSeek also positions m_ARTIKEL for the
                        // manufacturer check below.
                        if (m_strIShopNr != String.Empty)
                        {
                            // nur Artikel des Shops, die auch im Artikelstamm vorhanden sind
                            if (DB.GetStr("ISHOPNR") != m_strIShopNr)
                                continue;
                            if (m_ARTIKEL.HISSeek(strIArtNr) != DBCode.__r4success)
                                continue;
                        }
                        //  Hersteller prüfen
                        if (!m_listHersteller.Contains(m_ARTIKEL.GetTrim("LIEFERANT")))
                        {
                            // A log line is written only in shop mode, where the shop explicitly
                            // lists the article; in full mode articles of other manufacturers are
                            // skipped without a log.
                            if (m_strIShopNr != String.Empty)
                                DBCode.Write_Prot(String.Format("  {0} Hersteller {1} ist nicht fuer den Export an ECC 2.0 freigegeben", strIArtNr, m_ARTIKEL.GetTrim("LIEFERANT")), strDebugDatei, true);
                            continue;
                        }

                        // All payload builders read from this loaded article; an article that
                        // cannot be loaded is skipped quietly.
                        if (!oArtikel.loadWithIArtNr(strIArtNr))
                            continue;

                        // ECC-intern Artikelnr darf nicht leer sein
                        int iIArtNrInt = 0;
                        // The internal number becomes the service's articleId, so articles whose
                        // number is empty, non-numeric or 0 are never sent.
                        if (!int.TryParse(oArtikel.getIArtNr(), out iIArtNrInt) || iIArtNrInt == 0)
                            continue;

                        // Size run and first and last size position are shared by the article,
                        // stock and price payloads. Size IDs are built from them as size run * 100
                        // + position in all three.
                        int iGroessenGang = oArtikel.getGroess();
                        int iGroessenanfang = (int) oArtikel.getGrVon();
                        int iGroessenende = (int) oArtikel.getGrBis();

                        string strLog = strIArtNr;

                        // Stammdaten übertragen?
                        if (bArtikel)
                        {
                            // A null per-kind list means this kind is wanted for every selected
                            // article; otherwise only for the listed ones.
                            if (listUpdateArtikel_Stammdaten == null || listUpdateArtikel_Stammdaten.Contains(strIArtNr))
                            {
                                // Artikelstammdaten
                                postArticleReqBody oArticle = Uebertragung_Artikeldaten_getArticleData(oArtikel, iIArtNrInt, iGroessenGang, iGroessenanfang, iGroessenende);
                                if (oArticle != null)
                                {
                                    // bei Shop-Export ist das Aktiv-Flag des Shopartikels maßgebend
                                    if (m_strIShopNr != String.Empty)
                                    {
                                        // In shop mode active comes from the shop entry. DB is
                                        // m_ISHOPART here, so this reads the current scan record.
                                        oArticle.active = m_ISHOPART.GetBool("AKTIV");
                                        // Has to run after active is set, because each channel
                                        // copies the article's active flag.
                                        Uebertragung_Artikeldaten_addChannels(ref oArticle, strIArtNr, ref m_ISHOPAKA, strDebugDatei);
                                    }

                                    listPostArticleReqBody.Add(oArticle);
                                    listSPOCCART_IArtNr_Stammdaten.Add(strIArtNr);
                                    strLog += " Stammdaten";
                                }
                            }
                        }

                        // Bestände aus den konfigurierten Filialen aufbereiten
                        if (m_strIShopNr != String.Empty)
                        {
                            // die zu übertragenden Filialen ggf. einschränken
                            GlobaleFunktionen.getListenBestandsFilialen(ref m_ISHOPFIL, m_listShopBestandsFilialen, strIArtNr, m_strIShopNr,
                                ref listFilialPreisFilialen, ref listBestandsFilialen);
                            // The per-article stock store list from the shop configuration is
                            // narrowed to enabled stores, and each dropped store is logged.
                            if (listFilialPreisFilialen.Count > 0)
                            {
                                for (int i = listBestandsFilialen.Count - 1; i >= 0; i--)
                                {
                                    if (!m_listFilialen.Contains(listBestandsFilialen[i]))
                                    {
                                        DBCode.Write_Prot(String.Format("  {0} Filiale {1} ist nicht fuer den Export an ECC 2.0 freigegeben",
                                            strIArtNr, listBestandsFilialen[i]), strDebugDatei, true);
                                        listBestandsFilialen.RemoveAt(i);
                                    }
                                }
                            }
                            // Price stores are rebuilt per article. With FilialPreise they are a
                            // copy of the stock stores; with IShopFilialPreis the shop's own store
                            // is added once, since getPriceData needs its prices for the default
                            // price list.
                            listPreisFilialen.Clear();
                            if (m_oSPoCCExport_Settings.FilialPreise)
                            {
                                foreach (string strFilNr in listBestandsFilialen)
                                    listPreisFilialen.Add(strFilNr);
                            }
                            if (m_oSPoCCExport_Settings.IShopFilialPreis && !listPreisFilialen.Contains(m_strIShopFilialNr))
                            {
                                listPreisFilialen.Add(m_strIShopFilialNr);
                            }
                        }

                        // Bestandsdaten übertragen?
                        if (bBestaende)
                        {
                            // Stock is built in both modes; outside shop mode listBestandsFilialen
                            // holds all enabled stores.
                            if (listUpdateArtikel_Bestand == null || listUpdateArtikel_Bestand.Contains(strIArtNr))
                            {
                                // getStockData always returns an object, so every selected article
                                // is added to the stock batch, possibly with no stores.
                                Stockdata oStockdata = Uebertragung_Artikeldaten_getStockData(oArtikel, iIArtNrInt, iGroessenGang, iGroessenanfang, iGroessenende, listBestandsFilialen);
                                if (oStockdata != null)
                                {
                                    listStockdata.Add(oStockdata);
                                    listSPOCCART_IArtNr_Bestand.Add(strIArtNr);
                                    strLog += " Bestand";
                                }
                            }
                        }

                        // Preisdaten übertragen?
                        if (bPreise)
                        {
                            if (listUpdateArtikel_Preise == null || listUpdateArtikel_Preise.Contains(strIArtNr))
                            {
                                // FIL_PREI is passed by ref and is moved by HISSeek/HISSkip, so
                                // the price scan leaves it positioned after this article's rows.
                                Pricedata oPricedata = Uebertragung_Artikeldaten_getPriceData(oArtikel, iIArtNrInt, iGroessenGang, ref m_FIL_PREI, listPreisFilialen);
                                if (oPricedata != null)
                                {
                                    listPricedata.Add(oPricedata);
                                    listSPOCCART_IArtNr_Preis.Add(strIArtNr);
                                    strLog += " Preise";
                                }
                            }
                        }

                        DBCode.Write_Prot(String.Format("  {0}", strLog), strDebugDatei, true);

                        // Reaching the limit of any one batch flushes all three batches together,
                        // so the SPOCCART timestamps written next always match the batches that
                        // were sent.
                        if (listPostArticleReqBody.Count >= m_oSPoCCExport_Settings.MaxAnzahl_Artikel_POST
                         || listStockdata.Count >= m_oSPoCCExport_Settings.MaxAnzahl_Bestaende_POST
                         || listPricedata.Count >= m_oSPoCCExport_Settings.MaxAnzahl_Preise_POST)
                        {
                            // Artikel-Stammdaten übertragen?
                            if (listPostArticleReqBody.Count > 0)
                            {
                                oResult = null;
                                if (Uebertragung_Artikeldaten_Artikel_POST(listPostArticleReqBody, ref oResult) > 0)
                                {
                                    DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Stammdaten: OK", listPostArticleReqBody.Count), strDebugDatei, true);
                                }
                                else
                                {
                                    // Clearing the article list for a failed batch keeps
                                    // setzeFlagsSPOCCART from stamping those articles, so the next
                                    // update run picks them up again.
                                    iAnzahl = -1;
                                    listSPOCCART_IArtNr_Stammdaten.Clear();
                                    if (m_oSPoCCExport_Settings.ExecuteRequests_POST)
                                        DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Stammdaten: FEHLER\r\n{1}"
                                            , listPostArticleReqBody.Count, (oResult != null ? oResult.getProtText() : "<NULL>")), strDebugDatei, true);
                                    else
                                        DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Stammdaten: ExecuteRequests_POST={1}"
                                            , listPostArticleReqBody.Count, m_oSPoCCExport_Settings.ExecuteRequests_POST), strDebugDatei, true);
                                }
                                listPostArticleReqBody.Clear();
                            }

                            // Artikel-Bestandsdaten übertragen?
                            if (listStockdata.Count > 0)
                            {
                                oResult = null;
                                if (Uebertragung_Artikeldaten_Bestaende_POST(listStockdata, ref oResult) > 0)
                                {
                                    DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Bestandsdaten: OK", listStockdata.Count), strDebugDatei, true);
                                }
                                else
                                {
                                    iAnzahl = -1;
                                    listSPOCCART_IArtNr_Bestand.Clear();
                                    if (m_oSPoCCExport_Settings.ExecuteRequests_POST)
                                        DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Bestandsdaten: FEHLER\r\n{1}"
                                            , listStockdata.Count, (oResult != null ? oResult.getProtText() : "<NULL>")), strDebugDatei, true);
                                    else
                                        DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Bestandsdaten: ExecuteRequests_POST={1}"
                                            , listStockdata.Count, m_oSPoCCExport_Settings.ExecuteRequests_POST), strDebugDatei, true);
                                }
                                listStockdata.Clear();
                            }

                            // Artikel-Preisdaten übertragen?
                            if (listPricedata.Count > 0)
                            {
                                oResult = null;
                                if (Uebertragung_Artikeldaten_Preise_POST(listPricedata, ref oResult) > 0)
                                {
                                    DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Preisdaten: OK", listPricedata.Count), strDebugDatei, true);
                                }
                                else
                                {
                                    iAnzahl = -1;
                                    listSPOCCART_IArtNr_Preis.Clear();
                                    if (m_oSPoCCExport_Settings.ExecuteRequests_POST)
                                        DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Preisdaten: FEHLER\r\n{1}"
                                            , listPricedata.Count, (oResult != null ? oResult.getProtText() : "<NULL>")), strDebugDatei, true);
                                    else
                                        DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Preisdaten: ExecuteRequests_POST={1}"
                                            , listPricedata.Count, m_oSPoCCExport_Settings.ExecuteRequests_POST), strDebugDatei, true);
                                }
                                listPricedata.Clear();
                            }

                            // Export timestamps are written after every flush for what was sent.
                            setzeFlagsSPOCCART(ref m_SPOCCART,
                                ref listSPOCCART_IArtNr_Stammdaten, ref listSPOCCART_IArtNr_Bestand, ref listSPOCCART_IArtNr_Preis);
                        }
                    }

                    // Restliche gesammelte Daten übertragen
                    if (listPostArticleReqBody.Count > 0)
                    {
                        // Posts whatever is left after the scan, with the same success and failure
                        // handling as the in-loop flush.
                        oResult = null;
                        if (Uebertragung_Artikeldaten_Artikel_POST(listPostArticleReqBody, ref oResult) > 0)
                        {
                            DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Stammdaten: OK", listPostArticleReqBody.Count), strDebugDatei, true);
                        }
                        else
                        {
                            iAnzahl = -1;
                            listSPOCCART_IArtNr_Stammdaten.Clear();
                            if (m_oSPoCCExport_Settings.ExecuteRequests_POST)
                                DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Stammdaten: FEHLER\r\n{1}"
                                    , listPostArticleReqBody.Count, (oResult != null ? oResult.getProtText() : "<NULL>")), strDebugDatei, true);
                            else
                                DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Stammdaten: ExecuteRequests_POST={1}"
                                    , listPostArticleReqBody.Count, m_oSPoCCExport_Settings.ExecuteRequests_POST), strDebugDatei, true);
                        }
                        listPostArticleReqBody.Clear();
                    }

                    if (listStockdata.Count > 0)
                    {
                        oResult = null;
                        if (Uebertragung_Artikeldaten_Bestaende_POST(listStockdata, ref oResult) > 0)
                        {
                            DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Bestandsdaten: OK", listStockdata.Count), strDebugDatei, true);
                        }
                        else
                        {
                            iAnzahl = -1;
                            listSPOCCART_IArtNr_Bestand.Clear();
                            if (m_oSPoCCExport_Settings.ExecuteRequests_POST)
                                DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Bestandsdaten: FEHLER\r\n{1}"
                                    , listStockdata.Count, (oResult != null ? oResult.getProtText() : "<NULL>")), strDebugDatei, true);
                            else
                                DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Bestandsdaten: ExecuteRequests_POST={1}"
                                    , listStockdata.Count, m_oSPoCCExport_Settings.ExecuteRequests_POST), strDebugDatei, true);
                        }
                        listStockdata.Clear();
                    }

                    if (listPricedata.Count > 0)
                    {
                        oResult = null;
                        if (Uebertragung_Artikeldaten_Preise_POST(listPricedata, ref oResult) > 0)
                        {
                            DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Preisdaten: OK", listPricedata.Count), strDebugDatei, true);
                        }
                        else
                        {
                            iAnzahl = -1;
                            listSPOCCART_IArtNr_Preis.Clear();
                            if (m_oSPoCCExport_Settings.ExecuteRequests_POST)
                                DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Preisdaten: FEHLER\r\n{1}"
                                    , listPricedata.Count, (oResult != null ? oResult.getProtText() : "<NULL>")), strDebugDatei, true);
                            else
                                DBCode.Write_Prot(String.Format("  Uebertragung {0} Artikel-Preisdaten: ExecuteRequests_POST={1}"
                                    , listPricedata.Count, m_oSPoCCExport_Settings.ExecuteRequests_POST), strDebugDatei, true);
                        }
                        listPricedata.Clear();
                    }

                    // Stamps the articles of the final batches. After this all three SPOCCART
                    // lists are empty.
                    setzeFlagsSPOCCART(ref m_SPOCCART,
                        ref listSPOCCART_IArtNr_Stammdaten, ref listSPOCCART_IArtNr_Bestand, ref listSPOCCART_IArtNr_Preis);
                }

                // The timestamps of the selected data kinds move to the run start, even when
                // articles were filtered by update lists; not when a batch was not sent.
                if (iAnzahl == 0)
                {
                    // Only the kinds requested in this run advance their settings timestamp, so a
                    // kind that was not requested keeps its older change window.
                    if (bArtikel)
                        AI_SPoCCExport_Settings.schreibeINI_UpdateTimeStamp_Artikeldaten_Artikel(m_dtTimeStampStart, "");
                    if (bBestaende)
                        AI_SPoCCExport_Settings.schreibeINI_UpdateTimeStamp_Artikeldaten_Bestand(m_dtTimeStampStart, "");
                    if (bPreise)
                        AI_SPoCCExport_Settings.schreibeINI_UpdateTimeStamp_Artikeldaten_Preis(m_dtTimeStampStart, "");
                }

                // The dialog and the files are closed only on this path; the early returns above
                // exit before the dialog exists.
                oWF.Close();
                oWF.Dispose();

                closeDateien();

                DBCode.Write_Prot(String.Format("ENDE - Uebertragung Artikeldaten"), strDebugDatei, true);

                // On success this is 0, not the number of articles sent.
                return iAnzahl;
            }
            finally
            {
                ServicePointManager.SecurityProtocol = st;
            }
        }


        /// <summary>
        /// Builds the master-data payload for one article. It looks up names and codes through the
        /// caches, creating entries as needed, and adds one size entry per position from iGrAnf to
        /// iGrEnd. The cache reads below use direct indexing, which works because every needed key
        /// was just filled by the matching lese* call.
        /// </summary>
        private postArticleReqBody Uebertragung_Artikeldaten_getArticleData(AI_Artikel oArtikel, int iIArtNr, int iGG, int iGrAnf, int iGrEnd)
        {
            // ECC_ID des Artikels mitgeben
            int iECCArtikelNr = 0;
            int.TryParse(oArtikel.getECC_ID(), out iECCArtikelNr);

            int iLiefNr = 0;
            int.TryParse(oArtikel.getLieferant(), out iLiefNr);

            int iRetMarkeNr = 0;
            // The reference number is sent as supplier ID only when it is itself an enabled
            // manufacturer; otherwise artSupplierId stays 0.
            if (m_listHersteller.Contains(oArtikel.getBezugNr().Trim()))
                int.TryParse(oArtikel.getBezugNr(), out iRetMarkeNr);

            string strMarkeNr = oArtikel.getMarke().Trim();
            // Each lese* call fills its cache entry only on first use; later articles with the
            // same key reuse it.
            leseMarke(ref m_slistLieferantNr_TextIShopPOS, strMarkeNr, false);

            int iHauptFarbNr = oArtikel.getFarbe();

            // Both colour caches are filled in one call because the name and the EAS colour come
            // from the same record.
            leseFarbe(ref m_slistFarbNr_FarbName, ref m_slistFarbNr_EASFarbNr, iHauptFarbNr, false);

            int iMaterialNr = oArtikel.getMaterial();
            leseMaterial(ref m_slistMaterialNr_MaterialName, iMaterialNr, false);

            int iSaisonNr = oArtikel.getSaison();
            leseSaison(ref m_slistSaisonNr_ECCSaisonCode, iSaisonNr, false);

            string strWarenGrpNr = oArtikel.getWarGrp().Trim();
            leseWarengruppe(ref m_slistWGNr_EASWGNr, strWarenGrpNr, false);

            string strEASWarengrp = oArtikel.getEASWarGrp().Trim();

            leseGroessengang(ref m_slistGGNr_GroePos_Text, ref m_slistGGNr_GroePos_DruckText, iGG, false);

            //Artikelgrößen
            List<Size> listSizeCreateUpdateById = new List<Size>();
            string[] arrEANCodes = oArtikel.getEAN_Codes();
            // Size IDs follow the rule in the comment below: size run 12, position 5 gives 1205.
            // The EAN comes from position - 1 in the article's EAN array, or is empty when the
            // array is shorter. Example: with 4 EANs, position 5 gets "".
            for (int iPos = iGrAnf; iPos <= iGrEnd; iPos++)
            {
                // sizeId und workSize: Größengang * 100 + Position
                Size oSize = new Size()
                {
                    sizeId = iGG * 100 + iPos,
                    workSize = iGG * 100 + iPos,
                    sortId = iPos,
                    displaySize = m_slistGGNr_GroePos_Text[iGG][iPos],
                    labelSize = m_slistGGNr_GroePos_DruckText[iGG][iPos],
                    ean = (arrEANCodes.Length >= iPos ? arrEANCodes[iPos - 1] : ""),
                };

                listSizeCreateUpdateById.Add(oSize);
            }

            // The colour code uses the length from the constructor: colour 7 with length 2 becomes
            // "07". An explicit EAS product group on the article is converted with Convert.ToInt32
            // and must therefore be numeric; otherwise the first EAS group of its product group,
            // or 0, is used.
            return new postArticleReqBody()
            {
                articleId = iIArtNr,
                active = true,
                artNumber = oArtikel.getArtikel_Nr().Trim(),
                artEccId = iECCArtikelNr,
                artManufacturerArticleNo = oArtikel.getLiefNr().Trim(),
                artManufacturerId = iLiefNr,
                artSupplierId = iRetMarkeNr,
                artDescription = oArtikel.getArtBez().Trim(),
                artModel = oArtikel.getGrundArt().Trim(),
                artColorCode = String.Format(m_strFormatFarbNr, iHauptFarbNr),
                artColorName = m_slistFarbNr_FarbName[iHauptFarbNr],
                artBrand = m_slistLieferantNr_TextIShopPOS[strMarkeNr],
                artMaterial = m_slistMaterialNr_MaterialName[iMaterialNr],
                artEasColor = m_slistFarbNr_EASFarbNr[iHauptFarbNr],
                artEasGroup = strEASWarengrp != String.Empty ? Convert.ToInt32(strEASWarengrp) : m_slistWGNr_EASWGNr[strWarenGrpNr],
                artSeasonEcc = m_slistSaisonNr_ECCSaisonCode[iSaisonNr],
                sizes = listSizeCreateUpdateById,
            };
        }


        /// <summary>
        /// Collects the SPoCC channels and marketplaces for a shop article from its ISHOPAKA
        /// categories. Each channel appears once and each marketplace once per channel. Categories
        /// that are unknown or lack a valid ID are logged and skipped. Without any valid category,
        /// channels is set to null.
        /// </summary>
        private void Uebertragung_Artikeldaten_addChannels(ref postArticleReqBody oArticle, string strIArtNr, ref DBDatei ISHOPAKA, string strDebugDatei)
        {
            string strKategorie;
            SPoCCKategorieInfo oKategorieInfo;
            SortedList<int, objectArtChannels> slist_ChanneId_objectArtChannels = new SortedList<int, objectArtChannels>();
            // ISHOPAKA is keyed by article number followed by shop number. The loop then reads
            // every following record of the same pair.
            if (ISHOPAKA.HISSeek(strIArtNr + m_strIShopNr) == DBDatei.SUCCESS)
            {
                while (!ISHOPAKA.eof() && ISHOPAKA.GetStr("IARTNR") == strIArtNr && ISHOPAKA.GetStr("ISHOPNR") == m_strIShopNr)
                {
                    strKategorie = ISHOPAKA.GetStr("KATEGORIE");
                    // The map was loaded in the transfer method and holds only categories known to
                    // SPoCC.
                    if (m_slistIShopKategorie_SPoCCKategorieInfo.ContainsKey(strKategorie))
                    {
                        oKategorieInfo = m_slistIShopKategorie_SPoCCKategorieInfo[strKategorie];

                        // die in SPoCC gemeldeten IDs für KanalID und MarktplatzID werden benötigt
                        if (oKategorieInfo.ChannelID > 0 && oKategorieInfo.MarketplaceID > 0)
                        {
                            // Kanal nur einmal anlegen
                            if (!slist_ChanneId_objectArtChannels.ContainsKey(oKategorieInfo.ChannelID))
                            {
                                // The SortedList keyed by channel ID makes the channel order in
                                // the payload ascending by ID.
                                slist_ChanneId_objectArtChannels.Add(oKategorieInfo.ChannelID, new objectArtChannels());
                                slist_ChanneId_objectArtChannels[oKategorieInfo.ChannelID].channelId = oKategorieInfo.ChannelID;
                                slist_ChanneId_objectArtChannels[oKategorieInfo.ChannelID].active = oArticle.active;
                                slist_ChanneId_objectArtChannels[oKategorieInfo.ChannelID].marketplaces = new List<int>();
                            }

                            // MarktplatzID nur einmal dem Kanal zuweisen
                            if (!slist_ChanneId_objectArtChannels[oKategorieInfo.ChannelID].marketplaces.Contains(oKategorieInfo.MarketplaceID))
                                slist_ChanneId_objectArtChannels[oKategorieInfo.ChannelID].marketplaces.Add(oKategorieInfo.MarketplaceID);
                        }
                        else
                        {
                            // The log names whichever of the two IDs is missing, using the stored
                            // channel or marketplace name.
                            DBCode.Write_Prot(String.Format("  {0} Kategorie {1}:{2}{3}", strIArtNr, strKategorie
                                                       , oKategorieInfo.ChannelID > 0 ? "" : String.Format(" Kanal \"{0}\" ist ungueltig.", oKategorieInfo.ChannelName)
                                                       , oKategorieInfo.MarketplaceID > 0 ? "" : String.Format(" Marktplatz \"{0}\" ist ungueltig.", oKategorieInfo.MarketplaceName)
                                                       ), strDebugDatei, true);
                        }
                    }
                    else
                        DBCode.Write_Prot(String.Format("  {0} Kategorie {1} ist ungueltig oder nicht fuer Shop {2} freigegeben", strIArtNr, strKategorie, m_strIShopNr), strDebugDatei, true);

                    // Skipping here is required; without it the while loop would not advance.
                    ISHOPAKA.HISSkip();
                }
            }


            // Konvertierung der SortList in List, wenn Channels vorhanden
            if (slist_ChanneId_objectArtChannels.Count > 0)
                oArticle.channels = new List<global::TorveRo.objectArtChannels>(slist_ChanneId_objectArtChannels.Values);
            else
                oArticle.channels = null;
        }


        /// <summary>
        /// Builds the stock payload for one article. Virtual stock is read for the given stores and
        /// turned into one entry per store with positive stock, each holding items for its positive
        /// size positions. Store "0" and non-numeric store numbers are skipped.
        /// </summary>
        private Stockdata Uebertragung_Artikeldaten_getStockData(AI_Artikel oArtikel, int iIArtNr, int iGG, int iGrAnf, int iGrEnd, List<string> listBestandsFilialen)
        {
            int iBestand;
            int iFilialNr = 0;

            SortedList<string, int[]> slistBestandsFilialeMenge = new SortedList<string, int[]>();
            // The result maps a store number to an array indexed by size position - 1; stores
            // missing from the map are skipped below.
            slistBestandsFilialeMenge = oArtikel.getVirtuellBestAll(listBestandsFilialen.ToArray(), false, m_bAnwenderRundS);

            List<Store> listStock = new List<Store>();


            foreach (string strFilialNr in listBestandsFilialen)
            {
                if (slistBestandsFilialeMenge.ContainsKey(strFilialNr))
                {
                    // Store 0 is excluded here, since in the store transfer 0 is the company, not
                    // a branch.
                    if (int.TryParse(strFilialNr, out iFilialNr) && iFilialNr != 0)
                    {
                        iBestand = 0;
                        // This first pass only decides whether the store has any positive stock,
                        // so stores with only zero or negative stock add no entry. Example:
                        // quantities 2, 0, -1 give 2.
                        for (int i = iGrAnf; i <= iGrEnd; i++)
                        {
                            if (slistBestandsFilialeMenge[strFilialNr][i - 1] > 0) // nur positive Bestände
                                iBestand += slistBestandsFilialeMenge[strFilialNr][i - 1];
                        }

                        if (iBestand > 0)
                        {
                            List<Item> listItem = new List<Item>();

                            for (int iGroPos = iGrAnf; iGroPos <= iGrEnd; iGroPos++)
                            {
                                if (slistBestandsFilialeMenge[strFilialNr][iGroPos - 1] > 0) // nur positive Bestände
                                {
                                    // indicatedQuantity maps the stock into three bands using the
                                    // two configured thresholds. Example: with MinBestand_Wenig 2
                                    // and MinBestand_Ausreichend 5, a stock of 1 gives 0, 3 gives
                                    // 1 and 6 gives 2.
                                    Item oItem = new Item()
                                    {
                                        customerSizeId = iGG * 100 + iGroPos,
                                        indicatedQuantity = slistBestandsFilialeMenge[strFilialNr][iGroPos - 1] < m_oSPoCCExport_Settings.MinBestand_Ausreichend
                                                          ? slistBestandsFilialeMenge[strFilialNr][iGroPos - 1] < m_oSPoCCExport_Settings.MinBestand_Wenig
                                                          ? 0 : 1 : 2,
                                        realQuantity = slistBestandsFilialeMenge[strFilialNr][iGroPos - 1],
                                    };
                                    listItem.Add(oItem);
                                }
                            }

                            if (listItem.Count > 0)
                            {
                                Store oStore = new Store()
                                {
                                    customerStoreId = iFilialNr,
                                    items = listItem.ToArray(),
                                };
                                listStock.Add(oStore);
                            }
                        }
                    }
                }
            }


            // Also returned with an empty store array, and posted like that.
            return new Stockdata()
            {
                customerArticleId = iIArtNr,
                stores = listStock.ToArray(),
            };
        }

        /// <summary>
        /// Builds the price payload for one article, with one store entry for the default key from
        /// SumZeiFIL and one for each price store with FIL_PREI data. Every entry holds one item
        /// per size of each price group. The article's VK1 and active price form the defaults, and
        /// store VK1s from FIL_PREI override them per group. The article's active price per store
        /// is fetched for every store that has a VK1. In shop mode with IShopFilialPreis, the shop
        /// store's prices replace the defaults and no separate entry is sent for that store.
        /// </summary>
        private Pricedata Uebertragung_Artikeldaten_getPriceData(AI_Artikel oArtikel, int iIArtNr, int iGG, ref DBDatei FIL_PREI, List<string> listFilialPreisFilialen)
        {
            // This key is the store number under which the default prices are sent; it must parse
            // as an integer or the default entry is dropped at the end.
            string strSumZeiFIL = AI_Einstellungen.SumZeiFIL();

            int iGroupFrom;
            int iGroupTo;
            double dVK1;
            double dAktivPreis;

            // zum Zwischenspeichern von Filial-Preisen
            // -> Key = Filiale
            // -> Value = SortedList + GruppenNr/VK1-Preis
            SortedList<string, SortedList<int, double>> slist_FIL_VK1 = new SortedList<string, SortedList<int, double>>();
            SortedList<string, SortedList<int, double>> slist_FIL_AktivPreis = new SortedList<string, SortedList<int, double>>();

            // für alle Preisdaten der Artikels: zum Zwischenspeichern von allen Preisbändern
            // -> Key = Filiale
            // -> Value = Preise
            SortedList<string, List<priceArticleStoreSizeReqBodyRetailer>> slist_FIL_priceArticleStoreSizeReqBody = new SortedList<string, List<priceArticleStoreSizeReqBodyRetailer>>();

            string strIArtNr = oArtikel.getIArtNr();
            AI_PreisGrp oPreisGrp = new AI_PreisGrp();

            // die Preisgruppen des Artikels durchgehen
            for (int iPos = 0; iPos < oArtikel.getAnzPreisGrp(); iPos++)
            {
                oPreisGrp = oArtikel.getPreisGrp(iPos);

                // Price groups are 1-based here so they can be matched against the GRUPPE field of
                // FIL_PREI.
                int iPreisGrpIndex = iPos + 1;

                iGroupFrom = oPreisGrp.getGrVon();
                iGroupTo = oPreisGrp.getGrBis();

                dVK1 = oPreisGrp.getVK1();
                dAktivPreis = oPreisGrp.getAktivPreisWert();

                // Filialpreise einmalig bei der ersten Preisgruppe holen
                if (iPreisGrpIndex == 1)
                {
                    // The default entry is created once, on the first price group, so later groups
                    // append to the same list.
                    slist_FIL_priceArticleStoreSizeReqBody.Add(strSumZeiFIL, new List<priceArticleStoreSizeReqBodyRetailer>());

                    // Reads every FIL_PREI row of this article once. Stores outside
                    // listFilialPreisFilialen are ignored, so outside shop mode this is every
                    // enabled store.
                    FIL_PREI.HISSeek(strIArtNr);
                    while ((FIL_PREI.GetStr("IARTNR") == strIArtNr) && !FIL_PREI.eof())
                    {
                        string strFilNr = FIL_PREI.GetStr("FILIALE");
                        // A store gets an entry as soon as it has any row. If none of its rows has
                        // a valid group, it never enters slist_FIL_VK1 and its entry stays empty.
                        if (listFilialPreisFilialen.Contains(strFilNr))
                        {
                            if (!slist_FIL_priceArticleStoreSizeReqBody.ContainsKey(strFilNr))
                                slist_FIL_priceArticleStoreSizeReqBody.Add(strFilNr, new List<priceArticleStoreSizeReqBodyRetailer>());

                            int iFGruppe = 0;
                            // Only the first row per store and group is used; a GRUPPE of 0 or
                            // non-numeric text is ignored.
                            if (int.TryParse(FIL_PREI.GetStr("GRUPPE"), out iFGruppe) && iFGruppe > 0)
                            {
                                if (!slist_FIL_VK1.ContainsKey(strFilNr))
                                    slist_FIL_VK1.Add(strFilNr, new SortedList<int, double>());

                                // Filialpreis je Preisgruppe nur einmal übernehmen
                                if (!slist_FIL_VK1[strFilNr].ContainsKey(iFGruppe))
                                    slist_FIL_VK1[strFilNr].Add(iFGruppe, FIL_PREI.GetDouble("VK1"));
                            }
                        }

                        // zur nächsten Filiale
                        FIL_PREI.HISSkip();
                    }

                }

                // prüfen, ob für eine Filiale noch keine Filialpreise gefunden wurden, für diese Filialen ggf. ergänzen
                foreach (KeyValuePair<string, SortedList<int, double>> keyValuePair in slist_FIL_VK1)
                {
                    // Fills gaps with the article's own VK1. Example: store "3" has only GRUPPE 1
                    // at 49.95 and the article's second group has VK1 64.95, so store 3 gets 49.95
                    // for group 1 and 64.95 for group 2.
                    if (!keyValuePair.Value.ContainsKey(iPreisGrpIndex))
                        keyValuePair.Value.Add(iPreisGrpIndex, dVK1);
                }

                for (int iGr = iGroupFrom; iGr <= iGroupTo; iGr++)
                {
                    // The store active prices and the shop-store override are set once per group,
                    // at its first size, and reused for the remaining sizes of that group's range.
                    if (iGr == iGroupFrom)
                    {
                        // einmalig pro Preisgruppe die Filial-Aktiv-Preise holen (das Ergebnis ist für den gesamten Gr-Bereich identisch)

                        foreach (KeyValuePair<string, SortedList<int, double>> keyValuePair in slist_FIL_VK1)
                        {
                            string strFilNr = keyValuePair.Key;
                            // The first size of the group is passed on, which is enough because
                            // the price is the same across the group's range.
                            if (!slist_FIL_AktivPreis.ContainsKey(strFilNr))
                                slist_FIL_AktivPreis.Add(strFilNr, new SortedList<int, double>());
                            if (!slist_FIL_AktivPreis[strFilNr].ContainsKey(iPreisGrpIndex))
                                slist_FIL_AktivPreis[strFilNr].Add(iPreisGrpIndex, oArtikel.getAktivPreis(strFilNr, iGr));
                        }

                        // ggf. die Preise der Shop-Filiale als Standardpreise verwenden
                        if (m_strIShopNr != String.Empty && m_oSPoCCExport_Settings.IShopFilialPreis && slist_FIL_VK1.ContainsKey(m_strIShopFilialNr))
                        {
                            // The override happens only if the shop store had its own FIL_PREI
                            // rows; otherwise the article defaults stay in place.
                            dVK1 = slist_FIL_VK1[m_strIShopFilialNr][iPreisGrpIndex];
                            dAktivPreis = slist_FIL_AktivPreis[m_strIShopFilialNr][iPreisGrpIndex];
                        }
                    }

                    // One item per size, with the size ID built as size run * 100 + position as in
                    // the article data; VK1 is sent as both target and recommended price.
                    priceArticleStoreSizeReqBodyRetailer oPriceArticleStoreSizeReqBody = new priceArticleStoreSizeReqBodyRetailer()
                    {
                        customerSizeId = iGG * 100 + iGr,
                        retailPrice = dAktivPreis,
                        targetPrice = dVK1,
                        recommendedRetailPrice = dVK1,
                    };

                    // Every size of every group is added to the default entry, so it covers the
                    // whole size range of the price groups.
                    slist_FIL_priceArticleStoreSizeReqBody[strSumZeiFIL].Add(oPriceArticleStoreSizeReqBody);
                    
                    foreach (KeyValuePair<string, SortedList<int, double>> keyValuePair in slist_FIL_VK1)
                    {
                        string strFilNr = keyValuePair.Key;
                        // The shop store's prices were already used as the defaults, so no
                        // separate entry is added for it.
                        if (m_strIShopNr != String.Empty && m_oSPoCCExport_Settings.IShopFilialPreis && strFilNr == m_strIShopFilialNr)
                            continue;

                        oPriceArticleStoreSizeReqBody = new priceArticleStoreSizeReqBodyRetailer()
                        {
                            customerSizeId = iGG * 100 + iGr,
                            retailPrice = slist_FIL_AktivPreis[strFilNr][iPreisGrpIndex],
                            targetPrice = slist_FIL_VK1[strFilNr][iPreisGrpIndex],
                            recommendedRetailPrice = slist_FIL_VK1[strFilNr][iPreisGrpIndex],
                        };

                        slist_FIL_priceArticleStoreSizeReqBody[strFilNr].Add(oPriceArticleStoreSizeReqBody);
                    }
                }
            }


            // Converts the per-store lists into payload entries in store-number order, as kept by
            // the SortedList.
            List<priceArticleStoreReqBodyRetailer> listPriceArticleStoreReqBody = new List<priceArticleStoreReqBodyRetailer>();
            foreach (KeyValuePair<string, List<priceArticleStoreSizeReqBodyRetailer>> keyValuePair in slist_FIL_priceArticleStoreSizeReqBody)
            {
                strSumZeiFIL = keyValuePair.Key;
                // Skips the shop store's own key if it was created while reading FIL_PREI,
                // matching the per-size skip above.
                if (m_strIShopNr != String.Empty && m_oSPoCCExport_Settings.IShopFilialPreis && strSumZeiFIL == m_strIShopFilialNr)
                    continue;

                int iFilialeNr = 0;
                // Store keys that are not numeric, the default key included, are dropped without a
                // log.
                if (int.TryParse(strSumZeiFIL, out iFilialeNr))
                {
                    priceArticleStoreReqBodyRetailer oPriceArticleStoreReqBody = new priceArticleStoreReqBodyRetailer()
                    {
                        customerStoreId = iFilialeNr,
                        items = keyValuePair.Value.ToArray(),
                    };
                    listPriceArticleStoreReqBody.Add(oPriceArticleStoreReqBody);
                }
            }


            // Returned even when no store entry survives.
            return new Pricedata()
            {
                customerArticleId = iIArtNr,
                stores = listPriceArticleStoreReqBody.ToArray()
            };
        }

        #endregion


        #region POST

        /// <summary>
        /// Posts one article batch and returns its size on success or 0 on failure; the caller
        /// treats 0 as failure, and callers only post non-empty batches.
        /// </summary>
        private int Uebertragung_Artikeldaten_Artikel_POST(List<postArticleReqBody> listArticle, ref globalStock_Result oResult)
        {
            int iAnzahl = 0;

            if (m_oSPoCCWebService.SPoCC_GlobalStock_articleData_POST(listArticle, ref oResult))
                iAnzahl = listArticle.Count;

            return iAnzahl;
        }

        /// <summary>
        /// Posts one stock batch with article and store reset flags and the run start time,
        /// returning the batch size on success or 0 on failure.
        /// </summary>
        private int Uebertragung_Artikeldaten_Bestaende_POST(List<Stockdata> listStockdata, ref globalStock_Result oResult)
        {
            int iAnzahl = 0;

            // Both reset flags are set on every stock request.
            Stockupdateinfo oStockUpdateinfo = new Stockupdateinfo()
            {
                articleReset = true,
                storeReset = true,
            };

            postRetailerStockBody oPostRetailerStockBody = new postRetailerStockBody()
            {
                stockUpdateInfo = oStockUpdateinfo,
                stockdata = listStockdata.ToArray(),
            };

            // The run start time is the same value that is written into SPOCCART and the settings.
            if (m_oSPoCCWebService.SPoCC_GlobalStock_stockData_POST(oPostRetailerStockBody, m_dtTimeStampStart, ref oResult))
            {
                iAnzahl = listStockdata.Count();
            }

            return iAnzahl;
        }

        /// <summary>
        /// Posts one price batch with article and store reset flags, returning the batch size on
        /// success or 0 on failure.
        /// </summary>
        private int Uebertragung_Artikeldaten_Preise_POST(List<Pricedata> listPricedata, ref globalStock_Result oResult)
        {
            int iAnzahl = 0;

            // Same reset flags as for stock.
            Priceupdateinfo oPriceUpdateInfo = new Priceupdateinfo()
            {
                articleReset = true,
                storeReset = true,
            };

            postPriceDataBody oPostPriceDataBody = new postPriceDataBody()
            {
                priceUpdateInfo = oPriceUpdateInfo,
                pricedata = listPricedata.ToArray(),
            };

            if (m_oSPoCCWebService.SPoCC_GlobalStock_priceData_POST(oPostPriceDataBody, ref oResult))
            {
                iAnzahl = listPricedata.Count();
            }

            return iAnzahl;
        }

        #endregion



        /// <summary>
        /// Loads the enabled manufacturers on first use or when forced. It returns false, with a
        /// log entry, when the list is empty. Because the cached list is never reloaded without
        /// bForce, manufacturers enabled after the first call are not seen by this instance.
        /// </summary>
        private bool holeListeHersteller(bool bForce, string strDebugDatei)
        {
            if (m_listHersteller == null | bForce)
            {
                m_listHersteller = AI_SPoCCExport_GlobaleFunktionen.holeListeHersteller();
            }

            // An empty list is logged on every call, not only when loaded.
            if (m_listHersteller.Count == 0)
            {
                DBCode.Write_Prot(String.Format("FEHLER - Es sind keine Hersteller fuer die Uebertragung an ECC 2.0 aktiviert!"), strDebugDatei, true);
            }

            return m_listHersteller.Count > 0;
        }

        /// <summary>
        /// Same lazy load and empty check as holeListeHersteller, for the enabled stores.
        /// </summary>
        private bool holeListeFilialen(bool bForce, string strDebugDatei)
        {
            if (m_listFilialen == null | bForce)
            {
                m_listFilialen = AI_SPoCCExport_GlobaleFunktionen.holeListeFilialen();
            }

            if (m_listFilialen.Count == 0)
            {
                DBCode.Write_Prot(String.Format("FEHLER - Es sind keine Filialen fuer die Uebertragung an ECC 2.0 aktiviert!"), strDebugDatei, true);
            }

            return m_listFilialen.Count > 0;
        }


        /// <summary>
        /// Validates the configured shop and stores its number and own store. It collects the
        /// shop's stock stores from ISHOPF2S, keeping only enabled stores and each store once. Only
        /// then is m_strIShopNr set, which turns on shop mode elsewhere. It returns true only if a
        /// valid shop has at least one such store.
        /// </summary>
        private bool holeIShopNrBestandsFilialen(bool bForce, string strDebugDatei)
        {
            if (m_listShopBestandsFilialen == null | bForce)
            {
                m_strIShopNr = "";
                m_strIShopFilialNr = "";

                // The list is created before any check, so a failed call leaves it empty but
                // non-null. Later calls without bForce skip the reload and go straight to the
                // final check, which returns false.
                if (m_listShopBestandsFilialen == null)
                    m_listShopBestandsFilialen = new List<string>();
                else
                    m_listShopBestandsFilialen.Clear();

                // Shop number and store are reset above, so an invalid configuration also switches
                // off shop mode from an earlier call.
                if (m_oSPoCCExport_Settings.IShopNr == String.Empty)
                {
                    DBCode.Write_Prot(String.Format("FEHLER - Es ist kein Shop ausgewaehlt!"), strDebugDatei, true);
                    return false;
                }

                int iShopNr = 0;
                // The configured shop number is kept as text, but the shop record is looked up by
                // its integer value.
                if (!int.TryParse(m_oSPoCCExport_Settings.IShopNr, out iShopNr))
                {
                    DBCode.Write_Prot(String.Format("FEHLER - ShopNr {0} ist ungueltig!", m_oSPoCCExport_Settings.IShopNr), strDebugDatei, true);
                    return false;
                }

                using (AI_DrareFen oShop = AI_DrareFen.getObject(iShopNr))
                {
                    if (!oShop.istGueltig())
                    {
                        DBCode.Write_Prot(String.Format("FEHLER - ShopNr {0} ist ungueltig!", m_oSPoCCExport_Settings.IShopNr), strDebugDatei, true);
                        return false;
                    }

                    // Shop number and store are stored before ISHOPF2S is read, so if the file
                    // cannot be opened they stay set while the method returns false.
                    m_strIShopNr = m_oSPoCCExport_Settings.IShopNr;
                    m_strIShopFilialNr = oShop.getFiliale();

                    // The ISHOPF2S handle is local, closed explicitly and disposed by the using
                    // block.
                    using (DBDatei oISHOPF2S = new DBDatei("ISHOPF2S"))
                    {
                        if (!oISHOPF2S.isValid() || oISHOPF2S.select("ISHOPF2S") != DBCode.__r4success)
                        {
                            if (oISHOPF2S.isValid())
                                oISHOPF2S.close();

                            DBCode.Write_Prot(String.Format("FEHLER - Datei ISHOPF2S oder Index konnte nicht geöffnet werden!"), strDebugDatei, true);
                            return false;
                        }

                        // Reads the records that follow the seek position for as long as their
                        // shop number matches.
                        oISHOPF2S.HISSeek(m_strIShopNr);
                        while (!oISHOPF2S.eof() && oISHOPF2S.GetTrim("ISHOPNR") == m_strIShopNr)
                        {
                            string strFilialNr = oISHOPF2S.GetStr("FILIALE");

                            // prüfen, ob die Filiale zu exportieren ist
                            if (!m_listFilialen.Contains(strFilialNr))
                            {
                                // Stores assigned to the shop but not enabled are logged and left
                                // out of the stock store list.
                                DBCode.Write_Prot(String.Format("FEHLER - Shop-Bestandsfiliale {0} ist nicht fuer den Export an ECC 2.0 freigegeben", strFilialNr), strDebugDatei, true);
                            }
                            else if (!m_listShopBestandsFilialen.Contains(strFilialNr))
                            {
                                m_listShopBestandsFilialen.Add(strFilialNr); // zu exportierende Filiale
                            }

                            oISHOPF2S.HISSkip();
                        }

                        if (oISHOPF2S.isValid())
                            oISHOPF2S.close();
                    }
                }
            }

            // Also logged when the list came from the cache and is empty.
            if (m_listShopBestandsFilialen.Count == 0)
            {
                DBCode.Write_Prot(String.Format("FEHLER - Dem Shop sind keine Bestandsfilialen zugewiesen, die fuer die Uebertragung an ECC 2.0 aktiviert sind!"), strDebugDatei, true);
            }

            // Both a shop number and at least one stock store are required; an empty shop number
            // returns false even when the list has entries.
            return m_strIShopNr != String.Empty ? m_listShopBestandsFilialen.Count > 0 : false;
        }


        /// <summary>
        /// Caches the display text and print text for positions 1 to m_iMaxGroesse of a size run,
        /// keyed by size run number. Lookups in getArticleData for positions outside that range
        /// would find no key.
        /// </summary>
        private void leseGroessengang(ref SortedList<int, SortedList<int, string>> slistGGNr_GroePos_Text, ref SortedList<int, SortedList<int, string>> slistGGNr_GroePos_DruckText, int iGG, bool bForce)
        {
            if (slistGGNr_GroePos_Text == null)
                slistGGNr_GroePos_Text = new SortedList<int, SortedList<int, string>>();
            if (slistGGNr_GroePos_DruckText == null)
                slistGGNr_GroePos_DruckText = new SortedList<int, SortedList<int, string>>();

            // With bForce an existing entry is cleared and refilled instead of replaced, so
            // references to the inner lists stay valid.
            if (bForce || !slistGGNr_GroePos_Text.ContainsKey(iGG))
            {
                if (!slistGGNr_GroePos_Text.ContainsKey(iGG))
                    slistGGNr_GroePos_Text.Add(iGG, new SortedList<int, string>());
                else
                    slistGGNr_GroePos_Text[iGG].Clear();

                if (!slistGGNr_GroePos_DruckText.ContainsKey(iGG))
                    slistGGNr_GroePos_DruckText.Add(iGG, new SortedList<int, string>());
                else
                    slistGGNr_GroePos_DruckText[iGG].Clear();

                using (AI_Groessen oGR = AI_Groessen.getObject(iGG))
                {
                    // All positions up to the configured maximum are read, not only the article's
                    // own range, so later articles of the same run find every position.
                    for (int i = 1; i <= m_iMaxGroesse; i++)
                    {
                        slistGGNr_GroePos_Text[iGG].Add(i, oGR.getGroesse(i).Trim());
                        slistGGNr_GroePos_DruckText[iGG].Add(i, oGR.getDruckText(i).Trim());
                        // An empty print text falls back to the display text.
                        if (slistGGNr_GroePos_DruckText[iGG][i] == String.Empty)
                            slistGGNr_GroePos_DruckText[iGG][i] = slistGGNr_GroePos_Text[iGG][i];  // wenn leer, Bezeichnung aus Größentabelle
                    }
                }
            }
        }


        /// <summary>
        /// Caches the colour name and first EAS colour for a colour number. Before the lookup both
        /// entries are set to "" and 0, so a colour without a text or EAS colour keeps those
        /// values.
        /// </summary>
        private void leseFarbe(ref SortedList<int, string> slistFarbNr_FarbName, ref SortedList<int, int> slistFarbNr_EASFarbNr, int iFarbNr, bool bForce)
        {
            if (slistFarbNr_FarbName == null)
                slistFarbNr_FarbName = new SortedList<int, string>();
            if (slistFarbNr_EASFarbNr == null)
                slistFarbNr_EASFarbNr = new SortedList<int, int>();

            // Entries are created first so later direct indexing cannot fail, even when the record
            // has no text.
            if (bForce || !slistFarbNr_FarbName.ContainsKey(iFarbNr))
            {
                if (!slistFarbNr_FarbName.ContainsKey(iFarbNr))
                    slistFarbNr_FarbName.Add(iFarbNr, "");
                else
                    slistFarbNr_FarbName[iFarbNr] = "";

                if (!slistFarbNr_EASFarbNr.ContainsKey(iFarbNr))
                    slistFarbNr_EASFarbNr.Add(iFarbNr, 0);
                else
                    slistFarbNr_EASFarbNr[iFarbNr] = 0;

                // The record is fetched with the colour number plus one, as described for
                // materials below; the cache key stays the article's colour number.
                using (AI_Farbe oFarbe = AI_Farbe.getObject(iFarbNr + 1))
                {
                    slistFarbNr_FarbName[iFarbNr] = oFarbe.getText().Trim();

                    // Only the first element of the EAS colour list is used; a null or empty list
                    // leaves the cached value at 0.
                    if (oFarbe.getEASFarbe() != null && oFarbe.getEASFarbe().Count() > 0)
                    {
                        // nur die erste EAS-Farbe verwenden
                        slistFarbNr_EASFarbNr[iFarbNr] = oFarbe.getEASFarbe()[0];
                    }
                }
            }
        }


        /// <summary>
        /// Caches the material name for a material number, with "" as the value when the record has
        /// no text.
        /// </summary>
        private void leseMaterial(ref SortedList<int, string> slistMaterialNr_MaterialName, int iMaterialNr, bool bForce)
        {
            if (slistMaterialNr_MaterialName == null)
                slistMaterialNr_MaterialName = new SortedList<int, string>();

            // Same fill-once rule as the other lese* caches.
            if (bForce || !slistMaterialNr_MaterialName.ContainsKey(iMaterialNr))
            {
                if (!slistMaterialNr_MaterialName.ContainsKey(iMaterialNr))
                    slistMaterialNr_MaterialName.Add(iMaterialNr, "");
                else
                    slistMaterialNr_MaterialName[iMaterialNr] = "";

                // The material record is fetched with the material number plus one, as the colour
                // record above. The cache key stays the unshifted number.
                using (AI_Material oMaterial = AI_Material.getObject(iMaterialNr + 1))
                {
                    slistMaterialNr_MaterialName[iMaterialNr] = oMaterial.getText().Trim();
                }
            }
        }


        private void leseMarke(ref SortedList<string, string> slistLieferantNr_TextIShopPOS, string strMarkeNr, bool bForce)
        {
            if (slistLieferantNr_TextIShopPOS == null)
                slistLieferantNr_TextIShopPOS = new SortedList<string, string>();

            if (bForce || !slistLieferantNr_TextIShopPOS.ContainsKey(strMarkeNr))
            {
                if (!slistLieferantNr_TextIShopPOS.ContainsKey(strMarkeNr))
                    slistLieferantNr_TextIShopPOS.Add(strMarkeNr, "");
                else
                    slistLieferantNr_TextIShopPOS[strMarkeNr] = "";

                // The manufacturer check depends on m_listHersteller being loaded, which the
                // transfer method does before building articles.
                if (strMarkeNr != String.Empty && m_listHersteller.Contains(strMarkeNr))
                {
                    // The brand number is used as a supplier number for this lookup.
                    using (AI_Lieferant oLiefMarke = AI_Lieferant.getObject(strMarkeNr))
                    {
                        // Namenszeile 3 bevorzugen
                        slistLieferantNr_TextIShopPOS[strMarkeNr] = oLiefMarke.getName3().Trim();
                        if (slistLieferantNr_TextIShopPOS[strMarkeNr] == String.Empty)
                        {
                            // ansonsten Namenszeile 1
                            slistLieferantNr_TextIShopPOS[strMarkeNr] = oLiefMarke.getName1().Trim();
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Caches the ECC season code for a season number. Season numbers 0, -1 and -2 get 9
        /// without a record lookup. A season starting before 2008 gets 2, and later seasons get a
        /// code that depends on their start month. A season without a start date keeps 0.
        /// </summary>
        private void leseSaison(ref SortedList<int, int> slistSaisonNr_ECCSaisonCode, int iSaisonNr, bool bForce)
        {
            if (slistSaisonNr_ECCSaisonCode == null)
                slistSaisonNr_ECCSaisonCode = new SortedList<int, int>();

            if (bForce || !slistSaisonNr_ECCSaisonCode.ContainsKey(iSaisonNr))
            {
                if (!slistSaisonNr_ECCSaisonCode.ContainsKey(iSaisonNr))
                    slistSaisonNr_ECCSaisonCode.Add(iSaisonNr, 0);
                else
                    slistSaisonNr_ECCSaisonCode[iSaisonNr] = 0;

                // These three numbers share the fixed code 9 and never look up a season record.
                if (iSaisonNr == 0 || iSaisonNr == -1 || iSaisonNr == -2)
                {
                    slistSaisonNr_ECCSaisonCode[iSaisonNr] = 9;
                    return;
                }

                using (AI_Saison oSaison = AI_Saison.getObject(iSaisonNr))
                {
                    DateTime dtSaisVon = oSaison.getVonDatum();

                    // Year 1 means the season has no start date, so the code stays at its reset
                    // value 0.
                    if (dtSaisVon.Year > 1)
                    {
                        if (dtSaisVon.Year < 2008)
                        {
                            slistSaisonNr_ECCSaisonCode[iSaisonNr] = 2; // vor 2008
                            return;
                        }
                    
                        // ECC-Saisoncode: ab 2008 je Jahr zwei Codes (erstes / zweites Halbjahr)
                        int iECCSaisonCode = 30 + (dtSaisVon.Year - 2008) * 2 + (dtSaisVon.Month > 6 ? 1 : 0);
                        // Worked examples: a season starting in March 2008 gives 30 + 0 + 0 = 30;
                        // one starting in August 2010 gives 30 + 4 + 1 = 35.
                        slistSaisonNr_ECCSaisonCode[iSaisonNr] = iECCSaisonCode;
                    }
                }
            }
        }


        /// <summary>
        /// Caches the first EAS product group of a product group, or 0 when it has none; it is used
        /// only when the article has no EAS group of its own.
        /// </summary>
        private void leseWarengruppe(ref SortedList<string, int> slistWGNr_EASWGNr, string strWGNr, bool bForce)
        {
            if (slistWGNr_EASWGNr == null)
                slistWGNr_EASWGNr = new SortedList<string, int>();

            if (bForce || !slistWGNr_EASWGNr.ContainsKey(strWGNr))
            {
                if (!slistWGNr_EASWGNr.ContainsKey(strWGNr))
                    slistWGNr_EASWGNr.Add(strWGNr, 0);
                else
                    slistWGNr_EASWGNr[strWGNr] = 0;

                using (AI_Warengruppe oWG = AI_Warengruppe.getObject(strWGNr))
                {
                    // A null or empty EAS list leaves the value at 0.
                    if (oWG.getEASWgrp() != null && oWG.getEASWgrp().Count() > 0)
                    {
                        // nur die erste EAS-Warengruppe verwenden
                        slistWGNr_EASWGNr[strWGNr] = oWG.getEASWgrp()[0]; 
                    }
                }
            }
        }


        /// <summary>
        /// Trägt für die übertragenen Artikel die Exportzeitpunkte in die SPOCCART ein und leert dabei die Listen
        /// </summary>
        /// <param name="SPOCCART">geöffnete SPOCCART</param>
        /// <param name="listSPOCCART_IArtNr_Stammdaten">Artikel mit übertragenen Stammdaten</param>
        /// <param name="listSPOCCART_IArtNr_Bestand">Artikel mit übertragenen Beständen</param>
        /// <param name="listSPOCCART_IArtNr_Preis">Artikel mit übertragenen Preisen</param>
        private void setzeFlagsSPOCCART(ref DBDatei SPOCCART, ref List<string> listSPOCCART_IArtNr_Stammdaten, ref List<string> listSPOCCART_IArtNr_Bestand, ref List<string> listSPOCCART_IArtNr_Preis)
        {
            // The three lists are handled in order of precedence. A master-data article is stamped
            // together with any stock and price flags in one lock. Stock articles left over are
            // stamped with their price flags, and then the remaining price-only articles. Each
            // article is therefore locked once per call, and all three lists are empty afterwards.
            string strIArtNr;
            // Fixed true for the first pass; each later pass resets the three flags to fit its
            // list.
            bool bStammdaten = true;
            bool bBestand;
            bool bPreis;

            // zunächst die Stammdaten-Artikel abarbeiten, ggf. mit Bestand / Preis
            for (int i = listSPOCCART_IArtNr_Stammdaten.Count - 1; i >= 0; i--)
            {
                // Walking backwards lets RemoveAt(i) delete the current item without shifting
                // entries that are still to be visited.
                strIArtNr = listSPOCCART_IArtNr_Stammdaten[i];
                bBestand = listSPOCCART_IArtNr_Bestand.Contains(strIArtNr);
                bPreis = listSPOCCART_IArtNr_Preis.Contains(strIArtNr);

                setzeFlagsSPOCCART(ref SPOCCART, strIArtNr, bStammdaten, bBestand, bPreis);

                // Item aus Listen entfernen
                listSPOCCART_IArtNr_Stammdaten.RemoveAt(i);
                if (bBestand)
                    listSPOCCART_IArtNr_Bestand.Remove(strIArtNr);
                if (bPreis)
                    listSPOCCART_IArtNr_Preis.Remove(strIArtNr);
            }

            // Articles that went into the first pass have already been removed from the stock and
            // price lists, so they are not stamped again here.
            bStammdaten = false;
            bBestand = true;
            for (int i = listSPOCCART_IArtNr_Bestand.Count - 1; i >= 0; i--)
            {
                strIArtNr = listSPOCCART_IArtNr_Bestand[i];
                bPreis = listSPOCCART_IArtNr_Preis.Contains(strIArtNr);

                setzeFlagsSPOCCART(ref SPOCCART, strIArtNr, bStammdaten, bBestand, bPreis);

                // Item aus Listen entfernen
                listSPOCCART_IArtNr_Bestand.RemoveAt(i);
                if (bPreis)
                    listSPOCCART_IArtNr_Preis.Remove(strIArtNr);
            }
            
            bStammdaten = false;
            bBestand = false;
            bPreis = true;
            // Only price-only articles remain at this point.
            for (int i = listSPOCCART_IArtNr_Preis.Count - 1; i >= 0; i--)
            {
                strIArtNr = listSPOCCART_IArtNr_Preis[i];

                setzeFlagsSPOCCART(ref SPOCCART, strIArtNr, bStammdaten, bBestand, bPreis);

                // Item aus Listen entfernen
                listSPOCCART_IArtNr_Preis.RemoveAt(i);
            }

        }


		/// <summary>
		/// Writes the run start time into the SPOCCART timestamp field of each kind that was sent.
		/// The record is created for a new article, and the record is locked for the write. If the
		/// lock fails, nothing is written, so the article counts as not exported and shows up in
		/// the next update run.
		/// </summary>
		private void setzeFlagsSPOCCART(ref DBDatei SPOCCART, string strIArtNr, bool bStammdaten, bool bBestand, bool bPreis)
        {
            bool bLocked;

            // The SPOCCART index is searched by internal article number; a miss means this is the
            // article's first export.
            if (SPOCCART.HISSeek(strIArtNr) != DBCode.__r4success)
            {
                // Artikel ist noch nicht in der SPOCCART enthalten
                SPOCCART.NeuAppend();
                // The new record gets its article number only after the lock is obtained.
                bLocked = SPOCCART.HISLock();
                if (bLocked)
                    SPOCCART.Put("IARTNR", strIArtNr);
            }
            else
            {
                // für vorhandenen Artikel die SPOCCART einfach für das folgende Feldupdate locken
                bLocked = SPOCCART.HISLock();
            }

            // All flag updates for one article happen under one lock.
            if (bLocked)
            {
                if (bStammdaten)
                {
                    SPOCCART.Put("LASTEXPART", m_strTimeStampStart_yyyyMMddHHmmss);
                }
                if (bBestand)
                {
                    SPOCCART.Put("LASTEXPBES", m_strTimeStampStart_yyyyMMddHHmmss);
                }
                if (bPreis)
                {
                    SPOCCART.Put("LASTEXPPRE", m_strTimeStampStart_yyyyMMddHHmmss);
                }

                // The unlock runs only when the lock was obtained.
                SPOCCART.unlock();
            }
        }


        /// <summary>
        /// Prüft die durch den letzten Abgleich eingetragenen Zeitstempel, ermittelt und meldet die geänderten Artikel
        /// in den Listen für SPoCC-Update-Export zurück
        /// </summary>
        /// <param name="listUpdateArtikel">Liste aller geänderten Artikel, für die Stammdaten, Preise oder Bestände zu übertragen sind, vor dem Aufruf löschen oder leer übergeben!</param>
        /// <param name="iAnzahlSPoCCArtikel">Anzahl der geprüften Artikel der freigegebenen Hersteller</param>
        /// <param name="listUpdateArtikel_Stammdaten">Liste aller geänderten Artikel, die für eine Stammdatenübertragung zu selektieren sind, oder null</param>
        /// <param name="listUpdateArtikel_Preise">Liste aller geänderten Artikel, die für eine Preisdatenübertragung zu selektieren sind, oder null</param>
        /// <param name="listUpdateArtikel_Bestand">Liste aller geänderten Artikel, die für eine Bestandsdatenübertragung zu selektieren sind, oder null</param>
        /// <param name="wait">Wartedialog oder null</param>
        /// <param name="strDebugDatei">Debugdatei</param>
        /// <returns>Anzahl der geänderten Artikel, 0 wenn Dateien nicht geöffnet werden konnten, oder -1 im Fehlerfall</returns>
        private int pruefeAufGeaenderteArtikel(ref List<string> listUpdateArtikel, ref int iAnzahlSPoCCArtikel,
            ref List<string> listUpdateArtikel_Stammdaten, ref List<string> listUpdateArtikel_Preise, ref List<string> listUpdateArtikel_Bestand, ref HISForm.Tools.AI_WaitForm wait, string strDebugDatei)
        {
            // Ensures settings, manufacturers and stores are loaded, because this can run before
            // the transfer method. The shop branch below is taken only if m_strIShopNr was already
            // set by an earlier holeIShopNrBestandsFilialen on this instance.
            leseIni(false);

            if (!holeListeHersteller(false, strDebugDatei))
                return -1;

            // Filialen mit Mandant
            SortedList<string, string> slistFilialMandant = new SortedList<string, string>();

            if (!holeListeFilialen(false, strDebugDatei))
                return -1;

            // Maps each valid enabled store to its client for the price-change check; invalid
            // stores are left out.
            foreach (string strFilNr in m_listFilialen)
            {
                using (AI_Filiale oFiliale = AI_Filiale.getObject(strFilNr))
                {
                    if (oFiliale.istGueltig() && !slistFilialMandant.ContainsKey(strFilNr))
                        slistFilialMandant.Add(strFilNr, oFiliale.getMandant());
                }
            }

            // In shop mode the shop store is added too when it supplies the default prices, even
            // if it is not among the enabled stores.
            if (m_strIShopNr != String.Empty)
            {
                // ECC 2.0-Bestandsfilialen holen
                if (!holeIShopNrBestandsFilialen(false, strDebugDatei))
                    return -1;

                // Filiale für die Preiskalkulation ShopFilialPreis hinzu
                if (m_oSPoCCExport_Settings.IShopFilialPreis && !slistFilialMandant.ContainsKey(m_strIShopFilialNr))
                {
                    using (AI_Filiale oFiliale = AI_Filiale.getObject(m_strIShopFilialNr))
                    {
                        if (oFiliale.istGueltig())
                            slistFilialMandant.Add(m_strIShopFilialNr, oFiliale.getMandant());
                    }
                }
            }


            bool bStammdaten = false;
            bool bPreis = false;
            bool bBestand = false;
            // listen leeren
            listUpdateArtikel.Clear();
            // A null per-kind list means "not tracked separately". The flags bStammdaten, bPreis
            // and bBestand record which lists exist, and the checks below fill only those.
            bStammdaten = listUpdateArtikel_Stammdaten != null;
            if (bStammdaten)
                listUpdateArtikel_Stammdaten.Clear();
            bPreis = listUpdateArtikel_Preise != null;
            if (bPreis)
                listUpdateArtikel_Preise.Clear();
            bBestand = listUpdateArtikel_Bestand != null;
            if (bBestand)
                listUpdateArtikel_Bestand.Clear();

            // These three switches are fixed true, so the extra master-data files, the stock files
            // and the store prices are always opened and checked.
            bool bStammdatenZusatzParameter = true; // immer auch die zusätzlichen Stammdaten-Dateien prüfen
            bool bBestandDateien = true; // immer auch die Bestandsdateien prüfen
            bool bPreiseFilialpreis = true; // immer auch die Filialpreise prüfen

            // The last export timestamps are converted to change-counter values. An empty
            // timestamp gives 0, so every record with a larger counter counts as changed and a
            // first update run selects every enabled article.
            uint iAZLetzterArtikelExport     = (uint)(m_oSPoCCExport_Settings.UpdateTimeStamp_Artikeldaten_Artikel != String.Empty ? GlobaleFunktionen.GetAZWert(m_oSPoCCExport_Settings.UpdateTimeStamp_Artikeldaten_Artikel) : 0);
            uint iAZLetzterBestandExport     = (uint)(m_oSPoCCExport_Settings.UpdateTimeStamp_Artikeldaten_Bestand != String.Empty ? GlobaleFunktionen.GetAZWert(m_oSPoCCExport_Settings.UpdateTimeStamp_Artikeldaten_Bestand) : 0);
            uint iAZLetzterPreisExport       = (uint)(m_oSPoCCExport_Settings.UpdateTimeStamp_Artikeldaten_Preis   != String.Empty ? GlobaleFunktionen.GetAZWert(m_oSPoCCExport_Settings.UpdateTimeStamp_Artikeldaten_Preis)   : 0);
            // The first eight characters of the price timestamp give the date used in the
            // date-based price checks; a shorter value is passed through unchanged.
            string strLetzterPreisExportSettings_yyyyMMdd = m_oSPoCCExport_Settings.UpdateTimeStamp_Artikeldaten_Preis.Length >= 8
                ? m_oSPoCCExport_Settings.UpdateTimeStamp_Artikeldaten_Preis.Substring(0, 8) : m_oSPoCCExport_Settings.UpdateTimeStamp_Artikeldaten_Preis;


            // locale Variablen mit Filter-Ergebnissen initialisieren
            SortedList<string, string> slistGeaenderteVK1Artikel_Artikel = new SortedList<string, string>();
            SortedList<string, string> slistGeaenderteVK1Artikel_Filiale = new SortedList<string, string>();
            List<string> listPreisRegelFilialen = new List<string>();

            // Starts as the shared enabled-store list; in shop mode getListenBestandsFilialen
            // updates it per article through ref.
            List<string> listFilialenBestand = m_listFilialen;
            List<string> listFilialenPreis = null;

            // Each stock setting below decides whether its file is opened here and checked later,
            // so only the stock sources the installation uses are read.
            bool bVirtuellBestandVersand = MiroRo.Misc.AI_Einstellungen.VirtuellBestandVersand;
            bool bVirtuellBestandVersandAnforderung = MiroRo.Misc.AI_Einstellungen.VirtuellBestandVersandAnforderung;
            bool bVirtuellBestandKundenauswahl = MiroRo.Misc.AI_Einstellungen.VirtuellBestandKundenauswahl;
            bool bVirtuellBestandOnlineVerkauf = MiroRo.Misc.AI_Einstellungen.VirtuellBestandOnlineVerkauf;
            bool bVirtuellBestandOnlineWE = MiroRo.Misc.AI_Einstellungen.VirtuellBestandOnlineWE;
            bool bVirtuellBestandOnlineWV = MiroRo.Misc.AI_Einstellungen.VirtuellBestandOnlineWV;
            bool bVirtuellBestandAnforderungen = MiroRo.Misc.AI_Einstellungen.VirtuellBestandAnforderungen;
            bool bVirtuellBestandManuell = MiroRo.Misc.AI_Einstellungen.VirtuellBestandManuell;


            // DBDateien öffnen
            m_ARTIKEL = new DBDatei("ARTIKEL");
            // This check uses the "IARTNR" index of ARTIKEL. Like the transfer method, every
            // opening failure closes all files and returns 0.
            if (!m_ARTIKEL.isValid() || m_ARTIKEL.select("IARTNR") != DBCode.__r4success)
            {
                closeDateien();
                return 0;
            }

            m_SPOCCART = new DBDatei("SPOCCART");
            if (!m_SPOCCART.isValid() || m_SPOCCART.select("SPOCCART") != DBCode.__r4success)
            {
                closeDateien();
                return 0;
            }


            // EAN codes count as master data, and in shop mode so do shop-article entries.
            if (bStammdatenZusatzParameter)
            {
                m_EAN_CODE = new DBDatei("EAN_CODE");
                if (!m_EAN_CODE.isValid() || m_EAN_CODE.select("EAN_IART") != DBCode.__r4success)
                {
                    closeDateien();
                    return 0;
                }

                if (m_strIShopNr != String.Empty)
                {
                    m_ISHOPART = new DBDatei("ISHOPART");
                    if (!m_ISHOPART.isValid() || m_ISHOPART.select("ISHOPART") != DBCode.__r4success)
                    {
                        closeDateien();
                        return 0;
                    }
                }
            }


            // MANPRGR, PREISGRP and FIL_PREI are all needed by the combined price-change check.
            if (bPreiseFilialpreis)
            {
                m_MANPRGR = new DBDatei("MANPRGR");
                if (!m_MANPRGR.isValid() || m_MANPRGR.select("MANPRGR") != DBCode.__r4success)
                {
                    closeDateien();
                    return 0;
                }

                m_PREISGRP = new DBDatei("PREISGRP");
                if (!m_PREISGRP.isValid() || m_PREISGRP.select("PREISGRP") != DBCode.__r4success)
                {
                    closeDateien();
                    return 0;
                }

                m_FIL_PREI = new DBDatei("FIL_PREI");
                if (!m_FIL_PREI.isValid() || m_FIL_PREI.select("FIL_PREI") != DBCode.__r4success)
                {
                    closeDateien();
                    return 0;
                }
            }


            // ARTDAT is always opened when stock files are checked. The other stock files are
            // opened only when their stock setting is on, and a file that is not opened stays null
            // in its check.
            if (bBestandDateien)
            {
                m_ARTDAT = new DBDatei("ARTDAT");
                if (!m_ARTDAT.isValid() || m_ARTDAT.select("ARTDAT") != DBCode.__r4success)
                {
                    closeDateien();
                    return 0;
                }

                if (bVirtuellBestandOnlineVerkauf)
                {
                    m_VERKTEMP = new DBDatei("VERKTEMP");
                    if (!m_VERKTEMP.isValid() || m_VERKTEMP.select("VERKTART") != DBCode.__r4success)
                    {
                        closeDateien();
                        return 0;
                    }
                }

                if (bVirtuellBestandOnlineWE)
                {
                    m_WE_TEMP = new DBDatei("WE_TEMP");
                    if (!m_WE_TEMP.isValid() || m_WE_TEMP.select("WE_TIART") != DBCode.__r4success)
                    {
                        closeDateien();
                        return 0;
                    }
                }


                if (bVirtuellBestandOnlineWV)
                {
                    m_WV_TEMP = new DBDatei("WV_TEMP");
                    if (!m_WV_TEMP.isValid() || m_WV_TEMP.select("WV_TIART") != DBCode.__r4success)
                    {
                        closeDateien();
                        return 0;
                    }
                }


                // WV_POS feeds two stock settings, so it is opened when either is set.
                if (bVirtuellBestandVersandAnforderung | bVirtuellBestandAnforderungen)
                {
                    m_WV_POS = new DBDatei("WV_POS");
                    if (!m_WV_POS.isValid() || m_WV_POS.select("WV_POS") != DBCode.__r4success)
                    {
                        closeDateien();
                        return 0;
                    }
                }


                if (bVirtuellBestandKundenauswahl)
                {
                    m_LAUFDET = new DBDatei("LAUFDET");
                    if (!m_LAUFDET.isValid() || m_LAUFDET.select("LAUFDINT") != DBCode.__r4success)
                    {
                        closeDateien();
                        return 0;
                    }
                }


                if (bVirtuellBestandVersand)
                {
                    m_VSP_BEST = new DBDatei("VSP_BEST");
                    if (!m_VSP_BEST.isValid() || m_VSP_BEST.select("VSP_BAID") != DBCode.__r4success)
                    {
                        closeDateien();
                        return 0;
                    }
                }

                
                if (bVirtuellBestandManuell)
                {
                    m_BLOCKBST = new DBDatei("BLOCKBST");
                    if (!m_BLOCKBST.isValid() || m_BLOCKBST.select("BLOCKBST") != DBCode.__r4success)
                    {
                        closeDateien();
                        return 0;
                    }
                }


                if (m_strIShopNr != String.Empty)
                {
                    // Shopspezifischen Bestandsfiliale
                    m_ISHOPFIL = new DBDatei("ISHOPFIL");
                    if (!m_ISHOPFIL.isValid() || m_ISHOPFIL.select("ISHOPFIL") != DBCode.__r4success)
                    {
                        closeDateien();
                        return 0;
                    }
                }
            }


            // 1. Preisaktionen ermitteln
            if (bPreiseFilialpreis)
            {
                // Price campaigns are collected once for the whole run, relative to the run start
                // time, and passed to every per-article price check.
                GlobaleFunktionen.holePreisaktionInfos(m_dtTimeStampStart, ref slistGeaenderteVK1Artikel_Artikel, ref slistGeaenderteVK1Artikel_Filiale, ref listPreisRegelFilialen);
            }


            // Shop mode walks ISHOPART, so only the shop's articles are checked, just as in the
            // transfer.
            DBDatei DBArtikel;
            if (m_strIShopNr == String.Empty)
                DBArtikel = m_ARTIKEL;
            else
                DBArtikel = m_ISHOPART;

            // WaitForm initialisieren
            bool bWF = wait != null;
            // Progress is shown only when a dialog was passed; its range is the scanned file's
            // record count, at least 1.
            int iWaitStep = 1;
            int iWaitCount = 0;
            if (bWF)
            {
                iWaitStep = GlobaleFunktionen.getWaitStep(DBArtikel.recCount());
                wait.setRange(0, Math.Max(DBArtikel.recCount(), 1), iWaitStep);
                wait.Value = wait.Minimum;
            }

            // 2. Artikel prüfen
            //    2.1 ARTIKEL
            //    2.2 EAN_CODE
            //    2.3 FIL_PREI/MANPRGR/PREISGRP
            //    2.4 ARTDAT
            //    2.5 VERKTEMP
            //    2.6 WV_POS
            //    2.7 VSP_BEST
            //    2.8 WV_TEMP
            //    2.9 WE_TEMP
            //    2.10 LAUFDET
            //    2.11 BLOCKBST
            for (DBArtikel.HISTop(); !DBArtikel.eof(); DBArtikel.HISSkip())
            {
                // WaitForm aktualisieren
                if (bWF)
                    GlobaleFunktionen.WaitStepIt(ref wait, iWaitStep, ref iWaitCount);

                // Same shop and manufacturer filters as in the transfer, so the change list holds
                // only articles the transfer would accept.
                string strIArtNr = DBArtikel.GetStr("IARTNR");
                // In shop mode the HISSeek positions m_ARTIKEL, so the manufacturer check reads
                // the right article.
                if (m_strIShopNr != String.Empty)
                {
                    // nur Artikel des Shops, die auch im Artikelstamm vorhanden sind
                    if (DBArtikel.GetStr("ISHOPNR") != m_strIShopNr)
                        continue;
                    if (m_ARTIKEL.HISSeek(strIArtNr) != DBCode.__r4success)
                        continue;
                }

                // Hersteller prüfen
                if (!m_listHersteller.Contains(m_ARTIKEL.GetTrim("LIEFERANT")))
                    continue;

                // Artikel-Zähler
                iAnzahlSPoCCArtikel++;

                // A changed shop entry selects the article by its own counter, before the
                // ARTIKEL-based checks.
                if (m_strIShopNr != String.Empty)
                {
                    // The shop entry's change counter is compared with the last master-data
                    // export.
                    if (DBArtikel.GetAZ() > iAZLetzterArtikelExport)
                    {
                        // Shopartikel aufnehmen, wenn der Shopeintrag seit dem letzten Export geändert wurde
                        if (!listUpdateArtikel.Contains(strIArtNr))
                            listUpdateArtikel.Add(strIArtNr);
                        if (bStammdaten && !listUpdateArtikel_Stammdaten.Contains(strIArtNr))
                            listUpdateArtikel_Stammdaten.Add(strIArtNr);

                        // Without separate stock or price lists the article is already selected
                        // for everything, so the remaining checks are skipped. This is the case
                        // when all three kinds are requested, because then all per-kind lists are
                        // null.
                        if(!bPreis && !bBestand)
                            continue;
                    }
                }

                // ARTIKEL
                if (GlobaleFunktionen.pruefeAufAenderung_ARTIKEL(ref m_ARTIKEL, strIArtNr, iAZLetzterArtikelExport, bStammdatenZusatzParameter, ref listUpdateArtikel, bStammdaten, ref listUpdateArtikel_Stammdaten))
                {
                    // Artikel wurde: aufgenommen und ist schon Kandidat für jede Art Export
                    if (!bPreis && !bBestand)
                        continue;
                }

                // EAN_CODE
                if (GlobaleFunktionen.pruefeAufAenderung_EAN_CODE(ref m_EAN_CODE, strIArtNr, iAZLetzterArtikelExport, bStammdatenZusatzParameter, ref listUpdateArtikel, bStammdaten, ref listUpdateArtikel_Stammdaten))
                {
                    // Artikel wurde: aufgenommen und ist schon Kandidat für jede Art Export
                    if (!bPreis && !bBestand)
                        continue;
                }

                // The article's own last price export date from SPOCCART, passed to the price
                // check next to the settings date.
                string strLetzterPreisExport_yyyyMMdd = "";
                // leer, solange der Artikel noch nie an der SPoCC-Schnittstelle gemeldet war
                if (m_SPOCCART.HISSeek(strIArtNr) == DBCode.__r4success)
                    strLetzterPreisExport_yyyyMMdd = m_SPOCCART.GetStr("LASTEXPPRE").Substring(0, 8).Trim();

                // FIL_PREI/MANPRGR/PREISGRP
                if (GlobaleFunktionen.pruefeAufAenderung_FIL_PREI_MANPRGR_PREISGRP(ref m_FIL_PREI, ref m_MANPRGR, ref m_PREISGRP,
                    slistFilialMandant, strIArtNr, iAZLetzterPreisExport, strLetzterPreisExport_yyyyMMdd, strLetzterPreisExportSettings_yyyyMMdd,
                    slistGeaenderteVK1Artikel_Artikel, slistGeaenderteVK1Artikel_Filiale, listPreisRegelFilialen, bPreiseFilialpreis,
                    ref listUpdateArtikel, bPreis, ref listUpdateArtikel_Preise))
                {
                    // Artikel wurde: aufgenommen und ist schon Kandidat für jede Art Export
                    if (!bBestand)
                        continue;
                }


                // die für die Bestandsermittlung zugrunde liegenden Dateien werden als Block geprüft
                if (bBestandDateien)
                {
                    // ARTDAT nur prüfen, wenn der Artikel noch nicht oder noch nicht für den Bestand vorgemerkt ist
                    if (!listUpdateArtikel.Contains(strIArtNr) || bBestand && !listUpdateArtikel_Bestand.Contains(strIArtNr))
                    {
                        // die bestandrelevanten Shop-Filialen holen
                        if (m_strIShopNr != String.Empty)
                            GlobaleFunktionen.getListenBestandsFilialen(ref m_ISHOPFIL, m_listShopBestandsFilialen, strIArtNr, m_strIShopNr, ref listFilialenPreis, ref listFilialenBestand);

                        // ARTDAT
                        if (GlobaleFunktionen.pruefeAufAenderung_ARTDAT(ref m_ARTDAT, listFilialenBestand, strIArtNr, iAZLetzterBestandExport, bBestandDateien, ref listUpdateArtikel, bBestand, ref listUpdateArtikel_Bestand))
                            continue;
                    }

                    // jetzt nach der Prüfung ARTDAT auch immer die weiteren Bestandsdateien prüfen
                    // VERKTEMP
                    if (GlobaleFunktionen.pruefeAufAenderung_VERKTEMP(ref m_VERKTEMP, listFilialenBestand, strIArtNr, iAZLetzterBestandExport, bVirtuellBestandOnlineVerkauf, bBestandDateien, ref listUpdateArtikel, bBestand, ref listUpdateArtikel_Bestand))
                        continue;
                    // WV_POS
                    if (GlobaleFunktionen.pruefeAufAenderung_WV_POS(ref m_WV_POS, listFilialenBestand, strIArtNr, iAZLetzterBestandExport, bVirtuellBestandVersandAnforderung, bVirtuellBestandAnforderungen, bBestandDateien, ref listUpdateArtikel, bBestand, ref listUpdateArtikel_Bestand))
                        continue;
                    // VSP_BEST
                    if (GlobaleFunktionen.pruefeAufAenderung_VSP_BEST(ref m_VSP_BEST, listFilialenBestand, strIArtNr, iAZLetzterBestandExport, bVirtuellBestandVersand, bBestandDateien, ref listUpdateArtikel, bBestand, ref listUpdateArtikel_Bestand))
                        continue;
                    // WV_TEMP
                    if (GlobaleFunktionen.pruefeAufAenderung_WV_TEMP(ref m_WV_TEMP, listFilialenBestand, strIArtNr, iAZLetzterBestandExport, bVirtuellBestandOnlineWV, bBestandDateien, ref listUpdateArtikel, bBestand, ref listUpdateArtikel_Bestand))
                        continue;
                    // WE_TEMP
                    if (GlobaleFunktionen.pruefeAufAenderung_WE_TEMP(ref m_WE_TEMP, listFilialenBestand, strIArtNr, iAZLetzterBestandExport, bVirtuellBestandOnlineWE, bBestandDateien, ref listUpdateArtikel, bBestand, ref listUpdateArtikel_Bestand))
                        continue;
                    // LAUFDET
                    if (GlobaleFunktionen.pruefeAufAenderung_LAUFDET(ref m_LAUFDET, listFilialenBestand, strIArtNr, iAZLetzterBestandExport, bVirtuellBestandKundenauswahl, bBestandDateien, ref listUpdateArtikel, bBestand, ref listUpdateArtikel_Bestand))
                        continue;
                    // BLOCKBST
                    if (GlobaleFunktionen.pruefeAufAenderung_BLOCKBST(ref m_BLOCKBST, listFilialenBestand, strIArtNr, iAZLetzterBestandExport, bVirtuellBestandManuell, bBestandDateien, ref listUpdateArtikel, bBestand, ref listUpdateArtikel_Bestand))
                        continue;
                }
            }

            // All files opened by this method are released here, so the transfer that follows
            // opens its own handles.
            closeDateien();

            // The number of selected articles; the caller uses the lists instead.
            return listUpdateArtikel.Count;
        }

    }
}
