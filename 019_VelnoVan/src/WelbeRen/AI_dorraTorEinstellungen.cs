/*
 * Holds the export configuration as public fields and has no logic of its own. It covers filters
 * on active articles and stock, image export switches, network or FTP transfer for dorraTor and
 * separately for ShoeDex, XML backup, URL trigger, update flags with stored timestamps, error-mail
 * recipients, interface variants and a debug range. Unset bools start false, ints start zero and
 * strings start null. The exceptions are the debug range strings, which start empty, and
 * listBildKategorien, which starts as an empty list.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace WelbeRen
{
    public class AI_dorraTorEinstellungen
    {
        public bool bBildinfoInXML;
        /// <summary>
        /// Created up front so callers can add categories without a null check.
        /// </summary>
        public List<string> listBildKategorien = new List<string>();        
        public bool bNurAktiveArtikel;
        public bool bNurArtikelMitBestand;
        public int iExportMinBestandGroesse;
        public int iExportMinBestandArtikel;
        public bool bExportBestandSummeMinus;
        public bool bErweiterterArtikelexport;
        public int iCustPropExport;
        public string strCustPropExportIDs;
        
        #region Bild-Export
        public bool bBilduebertragung;
        public bool bKompBildKatModus;
        public bool bBildKat2Stellig;
        #endregion

        public bool bNurDefinierteAufloesung;

        // dorraTor
        public string strDorraTorBilderExport;

        #region FTP-Export - dorraTor
        public bool bAktivExport;

        public bool bAustauschNetz;
        public string strNetzPfad;

        public int iFTPArt;

        public string strFTPServer;
        public string strFTPBenutzer;
        public string strFTPPasswort;

        public int iPort;
        public bool bPassiv;

        public string strFTPVerzeichnis;
        public string strFTPFingerprint;

        public int iFTPTimeout;

        public string strFTPDatenVerzeichnis;
        public string strFTPBilderVerzeichnis;

        public bool bBackupXML;
        public int iBackupXML_Tage;
        public string strBackupXML_Verzeichnis;
        public string strBackupXML_BereiniungTimeStamp;

        public bool bURLTrigger;
        public string strURLTrigger;

        // nach Artikelnr oder FabrArtNr sortieren
        public string strSortierung;

        #endregion


        #region FTP Einstellung - ShoeDex

        /// <summary>
        /// The ShoeDex block repeats the transfer fields of the dorraTor block under its own names,
        /// so the two targets are configured independently and changing one does not affect the
        /// other.
        /// </summary>
        public bool bFTPShoedexAktiv;

        public bool bFTPShoedexAustauschNetz;
        public string strFTPShoedexNetzVerzeichnis;
        public int iFTPShoedexArt;

        public string strFTPShoedexServer;
        public string strFTPShoedexBenutzer;
        public string strFTPShoedexPasswort;

        public int iFTPShoedexPort;
        public bool bFTPShoedexPassiv;

        public string strFTPShoedexVerzeichnis;
        public string strFTPShoedexFingerprint;

        public int iFTPShoedexTimeout;

        public int iFTPShoedexStandardBildNr;
        public bool bFTPShoedexStandardBildVerkleinerung;
        public bool bFTPShoedexArtikelNummer;

        public bool bFTPShoedexBildumrechnung;
        #endregion

        #region neue Felder ElveTo Orchestrator
        public bool bFilialBestaende;
        public bool bDispoDetail;
        public bool bIstAufschlag;
        public int iExportLagerort;
        public int iExportBeschreibungCDATA;
        #endregion

        #region Update-Flags 
        /// <summary>
        /// Each flag is independent; this class does not tie them to one another or to the
        /// timestamps below.
        /// </summary>
        public bool bUpdateBestaende;
        public bool bUpdatePreise;
        public bool bUpdateTexte;
        public bool bUpdateArtikel;
        public bool bUpdateBilder;

        /// <summary>
        /// Timestamps are stored as strings, so any parsing or comparison happens in the code that
        /// reads them.
        /// </summary>
        public string strUpdateTimeStamp;
        public bool bUpdateTimeStampBeiKomplettexport;

        public string strUpdateTimeStampBestand;
        public bool bUpdateTimeStampBestandBeiKomplettexport;
        public bool bUpdateTimeStampBestandBeiUpdatexport;
        public bool bUpdateNeuanlageAusspielen;
        #endregion

        #region Fehler - Mail - Report
        public string strMailTo;
        public string strMailToCC;
        public string strMailToBCC;
        #endregion

        // Schnittstellen-Varianten
        public bool bDratafen;
        public bool bIXBEVIO;

        #region --- Bild ---
        public bool bNurHauptbilder;
        #endregion


        #region Renmebex
        public bool bCSVExportRenmebex;
        #endregion
        #region Debug-Export
        /// <summary>
        /// Initialized to empty strings rather than null, so instance calls on an unset range do
        /// not throw a NullReferenceException.
        /// </summary>
        public string strDebugExport_IArtNrStart = "";
        public string strDebugExport_IArtNrEnde = "";
        public int iDebugExport_ProtIArtNr;
        public int iDebugExport_MaxAnzahl;
        #endregion
    }
}
