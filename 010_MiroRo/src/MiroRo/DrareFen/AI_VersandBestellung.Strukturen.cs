/*
 * Defines, inside the partial class AI_VersandBestellung, the plain data holders into which
 * invoice, delivery note, credit note, document and document position records are loaded or
 * filled. It also defines a shipping-order row, two filter records and the status, action, import
 * and foreign-ID enums. Each holder has public fields and a constructor that puts them into a
 * known starting state. Status, payment, origin and document-type defaults come from constants of
 * the outer class. Date fields start at DateTime.MaxValue instead of the default DateTime. Only
 * STRUC_DOKUMENT_POS offers copying, through DeepCopy.
 */
using System;
using System.Collections;
using System.Collections.Generic;


using MiroRo.Artikel;
using MiroRo.Kunden;

namespace MiroRo.DrareFen
{
    public partial class AI_VersandBestellung : MDL_WrapperBase
    {
        #region Struct ---------------------------------------------

        #region STRUC_RECH
        /// <summary>
        /// enthält die Struktur in die ein Rechnungsätzsatz geladen bzw.
        /// gefüllt wird
        /// </summary>
        public partial class STRUC_RECH
        {
            /// <summary>
            /// Puts a new invoice record into its starting state. The status is STATUS_RECH_OFFEN,
            /// the picking status is STATUS_RUEST_KEIN_RUESTEN and the DZV status is NOTHING.
            /// Number strings are empty rather than null, all three dates are DateTime.MaxValue and
            /// both shipping cost values are zero.
            /// </summary>
            public STRUC_RECH()
            {
                m_strRechNr = string.Empty;
                m_strBestNr = string.Empty;
                m_iStatus = AI_VersandBestellung.STATUS_RECH_OFFEN;
                m_iRuestStatus = AI_VersandBestellung.STATUS_RUEST_KEIN_RUESTEN;
                m_DZVStatus = AI_VersandBestellung.DZV_STATUS.NOTHING;
                m_dtRechDatum = DateTime.MaxValue;
                m_dtLaufzDatum = DateTime.MaxValue;
                m_dtFibuDatum = DateTime.MaxValue;
                m_dVSKosten = 0;
                m_iVSKosten = 0;
                // Both label ID lists are created empty here, so callers can add to them without a
                // null check. A SortedList keeps entries ordered by key and throws
                // ArgumentException when Add is given a key that is already present.
                m_slVersandLabelIDs = new System.Collections.Generic.SortedList<string, string>();
                m_slVersandRetourLabelIDs = new System.Collections.Generic.SortedList<string, string>();
            }
        } 
        #endregion

        #region STRUC_LIEF
        /// <summary>
        /// enthaelt die Struktur in die ein Lieferscheinsatz geladen bzw.
        /// gefüllt wird
        /// </summary>
        public class STRUC_LIEF
        {
            public string m_strLiefNr;
            public string m_strBestNr;
            public int m_iStatus;
            public DateTime m_dtLiefDatum;
            public DateTime m_dtDruckDatum;
            public int m_iZahlArt;

            /// <summary>
            /// Unlike the document records below, the delivery note starts with empty strings
            /// rather than null. Its status is STATUS_LIEF_DRUCKBEREIT, its payment type is
            /// ZAHLART_KASSE and both dates are DateTime.MaxValue.
            /// </summary>
            public STRUC_LIEF()
            {
                m_strLiefNr = "";
                m_strBestNr = "";
                m_iStatus = AI_VersandBestellung.STATUS_LIEF_DRUCKBEREIT;
                m_dtLiefDatum = DateTime.MaxValue;
                m_dtDruckDatum = DateTime.MaxValue;
                m_iZahlArt = AI_VersandBestellung.ZAHLART_KASSE;
            }
        }
        #endregion

        #region STRUC_GUTSCHRIFT
        /// <summary>
        /// enthaelt die Struktur in die ein Gutschrift geladen bzw.
        /// gefüllt wird
        /// </summary>
        public class STRUC_GUTSCHRIFT
        {
            public string m_strLfdNr;
            public string m_strBestNr;
            public int m_iStatus;
            public DateTime m_dtDatum;
            public double m_dVSKosten;
            public DateTime m_dtFibuDatum;
            public int m_iTyp;

            /// <summary>
            /// The credit note starts with empty number strings, status STATUS_GUTS_UNDEFINIERT,
            /// type 0, zero shipping cost and both dates at DateTime.MaxValue.
            /// </summary>
            public STRUC_GUTSCHRIFT()
            {
                m_strBestNr = "";
                m_strLfdNr = "";
                m_iStatus = AI_VersandBestellung.STATUS_GUTS_UNDEFINIERT;
                m_dtDatum = DateTime.MaxValue;
                m_dtFibuDatum = DateTime.MaxValue;
                m_dVSKosten = 0;
                m_iTyp = 0;
            }
        }
        #endregion

        #region STRUC_DOKUMENT
        /// <summary>
        /// enthaelt die Struktur in die ein Datensatz geladen bzw.
        /// gefüllt wird
        /// </summary>
        public class STRUC_DOKUMENT
        {   
            /// <summary>
            /// Stored as a plain int; its default 0 matches IMPORTTYP.IMPORT_FREMDSHOP if it is
            /// read as that enum, just as iFremdIDTyp's default 0 matches FREMDIDTYP.NOTHING.
            /// </summary>
            public int iImportTyp;
            public string strNummer;
            public DateTime dtDatum;
            public string strKundennummer;
            public bool bLieferanschriftVerwenden;
            public bool bIstNachlieferung;
            public string strNachLieRefNr;
            public int iZahlungsArt;
            public double dNachlass;
            public int iNachGrund;
            public bool bProzent;
            public int iVersandkosten;
            public int iStatus;
            public string strBemerkung;
            public string strBemerkungIntern;
            public string strBemerkungBemerkung;
            public int iTyp;
            public string strIdentCode;
            public bool bInfoTextVorhanden;
            public int iHerkunft;
            public double dVersandkosten;
            public bool bNettoRech;
            public int iImportNettoRech;
            public string strFremdID;
            public string strFremdID2;
            public string strFremdID3;
            public int iFremdIDTyp;
            public bool bStatusExpo;
            public string strPlattform;
            public string strPlattformStatus;
            public string strOriginLabels;
            public string strOriginDocuments;
            public string strOriginInvoices;
            public bool bOnlyOneShipping;
            public string strLabelAdditionId;
            public string strInvoiceKtoInhaber;
            public string strInvoiceBIC;
            public string strInvoiceIBAN;
            public string strInvoiceBankName;
            public string strInvoiceBLZ;
            public string strInvoiceKtoNr;
            public string strInvoicePurpose;
            public string strInvoiceNote;
            public string strInvoiceZahlziel;
            public int iPaymentPaid;
            public string strPaymentTransId;
            public double dPaymentAmount;
            public AI_Kunde.STRUCT_DSGVO structDSGVO;
            public ArrayList alNachlaesse;

            /// <summary>
            /// Numbers, flags and amounts get explicit starting values: status
            /// STATUS_BEST_NICHT_VERSANDFERTIG and origin VERSANDHERKUNFT_ONLINESHOP. Every string
            /// field, structDSGVO and alNachlaesse are left to their defaults, so the strings stay
            /// null and readers must expect null rather than empty text.
            /// </summary>
            public STRUC_DOKUMENT()
            {
                this.iImportTyp = 0;
                this.dtDatum = DateTime.MaxValue;
                this.bLieferanschriftVerwenden = false;
                this.bIstNachlieferung = false;
                this.iZahlungsArt = 0;
                this.dNachlass = 0;
                this.iNachGrund = 0;
                this.bProzent = false;
                this.iVersandkosten = 0;
                this.iStatus = AI_VersandBestellung.STATUS_BEST_NICHT_VERSANDFERTIG;
                this.iTyp = 0;
                this.bInfoTextVorhanden = false;
                this.iHerkunft = AI_VersandBestellung.VERSANDHERKUNFT_ONLINESHOP;
                this.dVersandkosten = 0;

                this.bNettoRech = false;
                // Starts at -1 rather than 0, unlike the other int fields here, so a test for 0 or
                // 1 does not match a freshly built record.
                this.iImportNettoRech = -1;
                this.iFremdIDTyp = 0;
                this.bStatusExpo = false;
                this.bOnlyOneShipping = false;

                this.iPaymentPaid = 0;
                this.dPaymentAmount = 0.0;
                // Stays null until a caller assigns an ArrayList; adding discounts before that
                // throws NullReferenceException.
                alNachlaesse = null;
            }
        }
        #endregion

        #region STRUC_DOKUMENT_POS
        /// <summary>
        /// enthaelt die Struktur in die ein Datensatz geladen bzw.
        /// gefüllt wird
        /// </summary>
        public class STRUC_DOKUMENT_POS
        {
            public string strNummer;
            public int iPos;
            public string strIartNr;
            public string strArtikelNr;
            public string strGroesse;
            public int iGroePos;
            public string strGTin;
            public int iMenge;
            public int iStatus;
            public double dPreis;
            public double dRed_Preis;
            public double dNachlass;
            public int iNachGrund;
            public bool bProzent;
            public double dGesamt;
            public double dMwStProz;
            public string strBezeichnung;
            public string strZusatzText;
            public string strZusatzTextIntern;
            public string strPersNr;
            public string strFiliale;
            public string strFilialeOLD;
            public string strFremdID;
            public string strFremdID2;
            public string strFremdID3;
            public string strQBLineID;
            public string strUpdate;

            /// <summary>
            /// Every string is set to null explicitly and most numbers to 0. iGroePos starts at 1,
            /// the same starting value SVersandBest uses for m_iGrInd.
            /// </summary>
            public STRUC_DOKUMENT_POS()
            {
                strNummer = null;
                iPos = 0;
                strIartNr = null;
                strArtikelNr = null;
                strGroesse = null;
                iGroePos = 1;
                strGTin = null;
                iMenge = 0;
                iStatus = 0;
                dPreis = 0;
                dRed_Preis = 0;
                dNachlass = 0;
                iNachGrund = 0;
                bProzent = false;
                dGesamt = 0;
                // The VAT rate starts at a tiny positive double instead of 0, so a new position
                // compares unequal to 0 for this field.
                dMwStProz = 2.2250738585072014e-308;
                strBezeichnung = null;
                strZusatzText = null;
                strZusatzTextIntern = null;
                strPersNr = null;
                strFiliale = null;
                strFilialeOLD = null;
                strFremdID = null;
                strFremdID2 = null;
                strFremdID3 = null;
                strQBLineID = null;
                strUpdate = null;
            }

            /// <summary>
            /// Returns an independent copy of the position. MemberwiseClone first copies every
            /// field, then each non-null string field is replaced with a new instance made by
            /// string.Copy, and null strings stay null from the clone. Every field is a value type
            /// or a string, so the copy shares no mutable object with the original and either can
            /// be changed without affecting the other.
            /// </summary>
            public STRUC_DOKUMENT_POS DeepCopy()
            {
                STRUC_DOKUMENT_POS scoRet = null;

                scoRet = (STRUC_DOKUMENT_POS)this.MemberwiseClone();

                // Each field is guarded because string.Copy throws ArgumentNullException when
                // given null.
                if(strNummer != null)
                    scoRet.strNummer = string.Copy(this.strNummer); 
                if(strIartNr != null)
                    scoRet.strIartNr = string.Copy(this.strIartNr);
                if(strArtikelNr != null)
                    scoRet.strArtikelNr = string.Copy(this.strArtikelNr);
                if(strGroesse != null)
                    scoRet.strGroesse = string.Copy(this.strGroesse);
                if (strGTin != null)
                    scoRet.strGTin = string.Copy(this.strGTin);
                if(strBezeichnung != null)
                    scoRet.strBezeichnung = string.Copy(this.strBezeichnung);
                if(strZusatzText != null)
                    scoRet.strZusatzText = string.Copy(this.strZusatzText);
                if(strZusatzTextIntern != null)
                    scoRet.strZusatzTextIntern = string.Copy(this.strZusatzTextIntern);
                if(strPersNr != null)
                    scoRet.strPersNr = string.Copy(this.strPersNr);
                if(strFiliale != null)
                    scoRet.strFiliale = string.Copy(this.strFiliale);
                if (strFilialeOLD != null)
                    scoRet.strFilialeOLD = string.Copy(this.strFilialeOLD);
                if(strFremdID != null)
                    scoRet.strFremdID = string.Copy(this.strFremdID);
                if(strFremdID2 != null)
                    scoRet.strFremdID2 = string.Copy(this.strFremdID2);
                if(strFremdID3 != null)
                    scoRet.strFremdID3 = string.Copy(this.strFremdID3);
                if (strQBLineID != null)
                    scoRet.strQBLineID = string.Copy(this.strQBLineID);
                if (strUpdate != null)
                    scoRet.strUpdate = string.Copy(this.strUpdate);

                return scoRet;
            }
        }
        #endregion

        #region SVersandBest
        /// <summary>
        /// Holds one shipping-order line, with both a head status and a position status, plus the
        /// client, customer, staff, branch and shop references.
        /// </summary>
        public class SVersandBest
        {
            public string m_strIArtNr;
            public string m_strBestNr;
            public string m_strMandant;
			public string m_strRechNr;
			public string m_strPos;
            public int m_iMenge;
            public int m_iStatusKopf;
            public int m_iStatusPos;
            public int m_iGrInd;
            public DateTime m_dtErfDatZeit;
            public DateTime m_dtAendDatZeit;
            public string m_strKundNr;
            public string m_strPersNr;
			public string m_strVerkFil;
			public string m_strIShopID;
			public bool m_bFilBest;

            /// <summary>
            /// Only the two statuses, the size index and the two timestamps are set. The strings
            /// stay null, m_iMenge is 0 and m_bFilBest is false.
            /// </summary>
            public SVersandBest()
            {
				m_iStatusPos = AI_VersandBestellung.STATUS_BESTPOS_UNDEFINIERT;
				m_iStatusKopf = AI_VersandBestellung.STATUS_BEST_NULL;
                m_iGrInd = 1;
                m_dtErfDatZeit = DateTime.MaxValue;
                m_dtAendDatZeit = DateTime.MaxValue;
            }
        }
        #endregion

        #region SVersandDokuFilter
        /// <summary>
        /// Collects the criteria for selecting shipping documents: the document type, order-source
        /// flags, e-route-slip, e-mail and DZV flags, lists of statuses, clients, article numbers
        /// and branches, customer and staff search fields, a date range and tracking options.
        /// </summary>
        public class SVersandDokuFilter
        {
            public int m_doktyp;
            public bool m_bVersandBestellungen;
			public bool m_bFilialBestellungen;
            public bool m_bAuswahlBestellungen;
			public bool m_bELaufzettel;
			public bool m_bKeinELaufzettel;
			public bool m_bEMailAusstehend;
			public bool m_bDZVFehler;
			public bool m_bDZVAntwortAusstehend;
			public bool m_bDZVNichtVersandt;
            public ArrayList m_viStati;
            public List<string> m_vStrMandanten;
            public ArrayList m_vStrIArtNr;

            public string m_strKundNr;
            public string m_strKundeName;
            public string m_strKundeVorName;
            public string m_strKundePLZ;
            public string m_strKundFirma;
            public string m_strPersNr;
            public string m_strPersName;
            public string m_strPersVorName;
            public string m_strSuchtext;
            public int m_iZahlart;
            public int m_iVersandkosten;
            public bool m_bOhneTracking;
            public bool m_bOhneTrackingRet;

            public DateTime m_dtVon;
            public DateTime m_dtBis;

            public ArrayList m_vStrFilialen;
            public bool m_bFilialen;
            public bool m_bUmlFilialen;

            /// <summary>
            /// By default the filter is for DOKUMENTTYP_BESTELLUNG, and all three order-source
            /// flags are on. Every e-route-slip, e-mail, DZV, branch and tracking flag is off.
            /// </summary>
            public SVersandDokuFilter()
            {
                m_doktyp = AI_VersandBestellung.DOKUMENTTYP_BESTELLUNG;

                m_bVersandBestellungen = true;
                m_bFilialBestellungen = true;
                m_bAuswahlBestellungen = true;

                m_bELaufzettel = false;
                m_bKeinELaufzettel = false;
                m_bEMailAusstehend = false;
                m_bDZVFehler = false;
                m_bDZVAntwortAusstehend = false;
                m_bDZVNichtVersandt = false;

                // All four lists are created empty rather than left null, so callers can add
                // entries directly and an empty list can be told apart from a missing one.
                m_vStrMandanten = new List<string>();
                m_viStati = new ArrayList();
                m_vStrIArtNr = new ArrayList();

                m_vStrFilialen = new ArrayList();
                m_bFilialen = false;
                m_bUmlFilialen = false;

                m_strKundNr = string.Empty;
                m_strKundeName = string.Empty;
                m_strKundeVorName = string.Empty;
                m_strKundePLZ = string.Empty;
                m_strKundFirma = string.Empty;
                m_strPersNr = string.Empty;
                m_strPersName = string.Empty;
                m_strPersVorName = string.Empty;
                // Both bounds of the date range start at DateTime.MaxValue, the same value used
                // for unset dates in the record types above.
                m_dtVon = DateTime.MaxValue;
                m_dtBis = DateTime.MaxValue;
                m_strSuchtext = string.Empty;
                m_iZahlart = 0;
                // The shipping cost criterion starts at -1, while the payment type criterion
                // starts at 0.
                m_iVersandkosten = -1;
                m_bOhneTracking = false;
                m_bOhneTrackingRet = false;
            }
        }
        #endregion

        #region SVersandDokuFilterAuswahl
        /// <summary>
        /// Holds one selectable document row: its type, number, date and status, the order number,
        /// the client, and the customer's name and address fields.
        /// </summary>
        public class SVersandDokuFilterAuswahl
        {
            public int m_doktyp;
            public string m_strDokNr;
            public DateTime m_dtDokDatum;
            public int m_iDokStatus;
            public string m_strBestNr;
            public string m_strMandant;
            public string m_strKundNr;
            public string m_strKundFirma;
            public string m_strKundName;
            public string m_strKundVorName;
            public string m_strPLZ;
            public string m_strOrt;
        
            /// <summary>
            /// Only the document type, DOKUMENTTYP_BESTELLUNG, and the date, DateTime.MaxValue, are
            /// set. The strings stay null and m_iDokStatus is 0.
            /// </summary>
            public SVersandDokuFilterAuswahl()
            {
                m_doktyp = AI_VersandBestellung.DOKUMENTTYP_BESTELLUNG;
                m_dtDokDatum = DateTime.MaxValue;
            }
        }
        #endregion

        #endregion //Struct

        #region Enums
		/// <summary>
		/// Many names share one value: BESTAETIGT, filialseitig_angenommen,
		/// STATUS_DZV_ANGENOMMEN_DZV and DZVRechAngenommen are all 3. So a switch cannot list two
		/// of them as separate cases, and ToString on such a value may return any of its names.
		/// Two-digit values sit beside a one-digit member with the same leading digit, such as 21
		/// after 2 and 31 to 39 after 3, so ordering by number (21 &gt; 3) differs from declaration
		/// order.
		/// </summary>
		public enum DZV_STATUS
		{
			NOTHING				        =   0,
			EXPORTFEHLER		        =   1,
			EXPORTIERT			        =   2,
			EXPORTIERT_RESERVED	        =  21,
			BESTAETIGT			        =   3,
            BESTAETIGT_ZENTRALE	        =  31,
			BESTAETIGT_LBLERROR	        =  32,
            BESTAETIGT_Z_LBLERROR       =  33,
			BESTAETIGT_RESERVED	        =  38,
			BESTAETIGT_Z_RESERVED       =  39,
			PAPIERE_BEREIT		        =   4,
			FIL_STORNO			        =   5,
			ZENTRAL_STORNO		        =   6,
			PAPIERE_ABGERUFEN	        =   7,
			VERSANDT			        =   8,
			/// <summary>
			/// Aliases begin here. Each one assigned from another member takes that member's
			/// number; for example, STATUS_DZV_NICHT_LIEFERBAR_BESTAETIGT takes the value of
			/// filialseitig_abgelehnt, which is 51.
			/// </summary>
			none                                = NOTHING,
			nicht_gesetzt                       = NOTHING,
			DZV_STATUS_UNDEFINIERT              = NOTHING,
			noch_nicht_behandelt                = NOTHING,
			Anfragen_an_die_filiale             = EXPORTIERT,
			DZVRechEingang                      = 22,
			DZVRechEingangTeil                  = 23,
			filialseitig_angenommen             = BESTAETIGT,
			STATUS_DZV_ANGENOMMEN_DZV           = BESTAETIGT,
			DZVRechAngenommen                   = BESTAETIGT,
			zentrale_mangelfrei_bestaetigt      = BESTAETIGT_ZENTRALE,
			STATUS_DZV_ANGENOMMEN_AZ            = BESTAETIGT_ZENTRALE,
			erneut_filialseitig_angenommen      = 34,
			erneut_zentral_bestaetigt           = 35,
			DZVRechAngenommenTeil               = 36,
			DZVRechInBearbeitung                = 37,
			DZVRechLieferbar                    = 41,
			DZVRechLieferbarTeil                = 42,
			STATUS_DZV_NICHT_LIEFERBAR_AZ       = 43,
			DZVRechAbgelehnt                    = FIL_STORNO,
			dzv_storniert                       = FIL_STORNO,
			filialseitig_abgelehnt              = 51,
			STATUS_DZV_NICHT_LIEFERBAR_BESTAETIGT = filialseitig_abgelehnt,
			DZVStornierungAbgelehnt             = ZENTRAL_STORNO,
			dzv_nicht_versandt                  = ZENTRAL_STORNO,
			abgeholt                            = PAPIERE_ABGERUFEN,
			DZVVersandpapiereAbgerufen          = PAPIERE_ABGERUFEN,
			DZVVersandGemeldet                  = VERSANDT,
			STATUS_DZV_AUSGELIEFERT             = VERSANDT,
			STATUS_DZV_AUSGELIEFERT_VOR_BESTTIGT = 81,
			STATUS_DZV_AUSGELIEFERT_ANGENOMMEN  = 82
        }

        /// <summary>
        /// Values are declared out of numeric order and skip 4, so casting 4 to AKTION gives a
        /// value for which Enum.IsDefined returns false.
        /// </summary>
        public enum AKTION
        {
            CYVIMEXMAILER      =   1,
            MAILORDER_IMP_RETOURE=  2,
            MAILORDER_IMP_BESTELLUNG=   3,
            GARREREL_IMP_RETOURE  =  7,
            GARREREL_IMP_STORNIERUNG = 8,
            GARREREL_UPD_BESTELLUNG = 6,
            GARREREL_IMP_BESTELLUNG  =   5
        }

        /// <summary>
        /// Values have gaps (5 to 101, 101 to 200, 201 to 300), so converting an int taken from
        /// storage can yield a number that no member names.
        /// </summary>
        public enum IMPORTTYP
        {
            IMPORT_FREMDSHOP = 0,
            IMPORT_RENMEBEXSHOP = 1,
            IMPORT_SONDER_CYRIREX = 2,
            IMPORT_SHOOKSSHOP = 3,
            IMPORT_SCHUHEDESHOP = 4,
            IMPORT_GARRERELSHOP = 5,
            IMPORT_HISAUSWAHL = 101,
            IMPORT_KASSE = 200,
            IMPORT_KASSE_KUNDENBESTELLUNG = 201,
            IMPORT_TRADEX = 300
        }

        /// <summary>
        /// The ANWENDER members follow ANWENDERnn = 79 + nn; for example, ANWENDER05 is 79 + 5 =
        /// 84. They are declared in descending order, and AMAZON, with value 1, is declared last,
        /// so declaration order gives no numeric ordering.
        /// </summary>
        public enum FREMDIDTYP
        {
            NOTHING = 0,
            SHOOKS = 2,
            EBAY = 3,
            FREI_EX_SOBEOS = 4,
            SCHUHEDE = 5,
            GARREREL = 6,
            USERDEFINED = 99,
            TRADEX_AMAZON = 93,
            SHOPWARE = 92,
            KASSE_KUNDENBESTELLUNG = 91,
            ANWENDER10 = 89,
            ANWENDER09 = 88,
            ANWENDER08 = 87,
            ANWENDER07 = 86,
            ANWENDER06 = 85,
            ANWENDER05 = 84,
            ANWENDER04 = 83,
            ANWENDER03 = 82,
            ANWENDER02 = 81,
            ANWENDER01 = 80,
            AMAZON = 1
        }

        /// <summary>
        /// A delegate type for methods that take no arguments and return nothing.
        /// </summary>
        public delegate void MyDelegate();

        /// <summary>
        /// Only NOTHING has an explicit value; the rest count up implicitly, giving CANCELED 1,
        /// SHIPPED 2, RETURNED 3 and OUTOFSTOCK 4. Inserting a name between them shifts every later
        /// number.
        /// </summary>
        public enum STATUS_MESSAGE
        {
            NOTHING = 0,
            CANCELED,
            SHIPPED,
            RETURNED,
            OUTOFSTOCK
        }
        
        #endregion
    }
}
