/*
 * Holds the shipping setup and the code that loads and saves it: nested value classes for discount
 * kinds, EU VAT rates, mail templates, shipping methods, payment kinds and carrier label options,
 * plus static accessors for marketplace and DZV settings kept in INI files. The static get methods
 * open a TaldeVik.DBDatei on one table, seek or walk it, copy each record into a fresh object and
 * return an array; the matching set methods take such arrays back and write them.
 * setNachlassarten, setMwStEU and setMails act on each item's m_iChanged flag, where 2 deletes and
 * 1 inserts or updates; setVersandarten instead deletes every VS_ARTEN record and appends the
 * given list, and setZahlarten only updates records it finds. Many static members cache what they
 * read in static fields on first access, and some take a bRefresh flag to reload. When VS_ARTEN
 * opens but yields no usable method, built-in methods with IDs 0 to 4 are made from INI values
 * instead.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using MiroRo.DrareFen;

namespace MiroRo.DrareFen
{
	/// <summary>
	/// Klasse enthält alle Parameter, die zur Abwicklung des Versands notwendig sind
	/// </summary>
	public partial class AI_VersandParam : AI_Modell
	{
		public AI_VersandParam() : base()
		{
		}

		/// <summary>
		/// Re-runs the base init and then calls closeDateien through its virtual slot; the override
		/// in this class returns at once, so here only the base state is reset.
		/// </summary>
		public void reset()
		{
			base.init();
			closeDateien();
		}

		/// <summary>
		/// Finalizer path: passes false, so closeDateien is skipped and only the disposed flag is
		/// set.
		/// </summary>
		~AI_VersandParam()
		{
			Dispose(false);
		}

		/// <summary>
		/// Dispose pattern: m_bDisposed turns a second call into a no-op, and the managed cleanup
		/// runs only for disposing == true, never from the finalizer.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(!m_bDisposed)
			{
				if(disposing)
				{
					// Freigabecode für verwaltete Ressourcen
					closeDateien();
				}

				// Freigabecode für nicht verwaltete Ressourcen
				m_bDisposed=true;
			}
		}
		/// <summary>
		/// Empty override that both reset and Dispose(true) call, so any cleanup added here runs on
		/// both paths.
		/// </summary>
		public override void closeDateien()
		{
			// hier einfach mal nichts tun
			return;
		}
		#region Klassen für die EasyLog-/ Intraship-Produkte
		/// <summary>
		/// One discount or surcharge kind, copied from a VSRABATT record by getNachlassart and
		/// getNachlassarten and written back by setNachlassarten.
		/// </summary>
		public class Nachlassart
		{
			/// <summary>
			/// Edit state read by setNachlassarten: 2 deletes the record with m_strID, 1 inserts
			/// (empty m_strID) or updates it, any other value leaves the record alone.
			/// </summary>
			public int		m_iChanged;
			/// <summary>
			/// Record key as read from the ID column; an empty value marks a kind that is not
			/// stored yet, which setNachlassarten handles as an insert.
			/// </summary>
			public string	m_strID;
			public string	m_strName;
			public string	m_strBemerkung;
			public bool		m_bAufschlag;
			public bool		m_bProzent;
			public bool		m_bReduzierVk;
			public bool		m_bFibuExport;
			/// <summary>
			/// Defaults: name and remark "Rabatt", m_bProzent, m_bReduzierVk and m_bFibuExport
			/// true, m_bAufschlag false, and an empty m_strID, so a new instance counts as unsaved.
			/// </summary>
			public Nachlassart()
			{
				m_iChanged		= 0;
				m_strID			= string.Empty;
				m_strName		= "Rabatt";
				m_strBemerkung	= "Rabatt";
				m_bAufschlag	= false;
				m_bProzent		= true;
				m_bReduzierVk	= true;
				m_bFibuExport	= true;
			}
		}
		/// <summary>
		/// One VAT rate per company, country and rate number, loaded from LAENMWST by getMwStEU and
		/// saved by setMwStEU; LaenderEU is a shared country lookup that does not use the instance
		/// fields.
		/// </summary>
		public class MwStEU
		{
			public int		m_iChanged;
			/// <summary>
			/// Built by getMwStEU as FIRMA + trimmed LAND_ISO + SATZNR text and used by setMwStEU
			/// as the seek key; an empty value means a record still to be appended.
			/// </summary>
			public string	m_strID;
			public string	m_strFirma;
			public string	m_strLandISO;
			public int		m_iSatzNr;
			public double	m_dProzent;
			/// <summary>
			/// Filled once by LaenderEU and kept for the life of the process; nothing in this class
			/// clears it.
			/// </summary>
			private static SortedList<string, string> s_slLaenderEU;
			public MwStEU()
			{
				m_iChanged		= 0;
				m_strID			= string.Empty;
				m_strFirma		= string.Empty;
				m_strLandISO	= string.Empty;
				m_iSatzNr		= 0;
				// Starts at -1.0; getMwStEU overwrites it with the stored PROZENT, so only
				// instances made in code keep the negative value until it is set.
				m_dProzent		= -1.0;
			}
			/// <summary>
			/// Maps ISO3166_A2 code to country name for every LAENDER record flagged IST_EU, read
			/// in LAEN_A2 order on first access.
			/// </summary>
			public static SortedList<string, string> LaenderEU
			{
				get
				{
					// Only the first access reads the table; later calls return the same list
					// object, so a caller that changes it changes it for every other caller too.
					if (AI_VersandParam.MwStEU.s_slLaenderEU == null)
					{
						AI_VersandParam.MwStEU.s_slLaenderEU = new SortedList<string, string>();
						using (TaldeVik.DBDatei dBDatei = new TaldeVik.DBDatei("LAENDER"))
						{
							dBDatei.select("LAEN_A2");
							dBDatei.HISTop();
							while (!dBDatei.eof())
							{
								if (dBDatei.GetBool("IST_EU"))
								{
									// SortedList.Add throws ArgumentException on a duplicate code;
									// because the field was assigned before the loop, a later
									// access would then return the list filled up to that point.
									AI_VersandParam.MwStEU.s_slLaenderEU.Add(dBDatei.GetTrim("ISO3166_A2"), dBDatei.GetTrim("LAND"));
								}
								dBDatei.HISSkip();
							}
						}
					}
					return AI_VersandParam.MwStEU.s_slLaenderEU;
				}
			}
		}
		/// <summary>
		/// One mail template from VS_MAIL with its constraint rows from VS_MAILC; getMails fills it
		/// and setMails writes head and constraints.
		/// </summary>
		public class MailVorlage
		{
			/// <summary>
			/// eine Restriktion auf die eine Mail basierend auf den inhalt der Mail faellt 
			/// </summary>
			public class MailConstraints
			{				
				/// <summary>
				/// KennungsNr
				/// </summary>
				public int m_ikennung;
				
				/// <summary>
				/// ID für die Kennung
				/// </summary>
				public int m_iId;

				/// <summary>
				/// Kennung Zahlart
				/// </summary>
				public static int KENN_ZAHLART
				{
					get
					{
						// Returns s_KENN_ZAHLART, set to 1; m_ikennung of a constraint is written
						// to KENNUNG as it stands, so it is not checked against this value or
						// KENN_SHOP here.
						return AI_VersandParam.MailVorlage.MailConstraints.s_KENN_ZAHLART;
					}
				}
				/// <summary>
				/// Kennung ISHOP
				/// </summary>
				public static int KENN_SHOP
				{
					get
					{
						// Returns s_KENN_SHOP, set to 2.
						return AI_VersandParam.MailVorlage.MailConstraints.s_KENN_SHOP;
					}
				}
				/// <summary>
				/// Konstruktor
				/// </summary>
				public MailConstraints()
				{					
					// Both fields zero; setMails still writes such a constraint as a VS_MAILC row
					// if it is in the list.
					this.m_ikennung = 0;
					this.m_iId = 0;
				}
				/// <summary>
				/// Konstruktor
				/// </summary>
				/// <param name="ikennung">Kennung</param>
				/// <param name="iId">ID</param>
				public MailConstraints(int ikennung,int iId)
				{					
					this.m_ikennung = ikennung;
					this.m_iId = iId;
				}

				/// <summary>
				/// Private static fields behind KENN_ZAHLART and KENN_SHOP; nothing in this class
				/// changes them after initialisation.
				/// </summary>
				private static int s_KENN_ZAHLART = 1;
				private static int s_KENN_SHOP = 2;
			}

			/// <summary>
			/// VS_MAIL ID; values below 1 mean the template is not stored yet, and setMails then
			/// assigns a new ID and writes it back into this field.
			/// </summary>
			public int m_iMailID;
			public int m_iMenuPos;
			public string m_strMenuText;
			public string m_strBetreff;
			public string m_strText;
			public int m_iMailApp;
			public int m_iTrigger;
			public string m_strAdressat;
			public string m_strCC;
			public string	m_strBCC;
			public bool m_bAnhangRech;
			public bool m_bAnhangLaufz;
			public bool m_bAnhangLief;
			public bool m_bAnhangGuts;
			public bool m_bAnhangLbl;
			public bool m_bAnhangFremdPapiere;
			public string m_strAnhang;
			public bool m_bFilialInfo;
			public int m_iModusArtikNr;
			/// <summary>
			/// Edit state for setMails: 2 deletes head and constraints, 1 writes them, and 0, which
			/// getMails sets, skips the template.
			/// </summary>
			public int m_iChanged;
							
			/// <summary>
			/// Constraint rows; setMails deletes every stored row of the template and appends
			/// these, so the list replaces the stored set instead of merging with it.
			/// </summary>
			public  List<MailConstraints> m_listMailConstraints;
			
			public MailVorlage()
			{
				m_iChanged		= 0;
				// -1 falls in the range that setMails treats as not stored (m_iMailID <= 0).
				m_iMailID		= -1;
				m_iMenuPos		= 0;
				m_strMenuText	= string.Empty;
				m_strBetreff	= string.Empty;
				m_strText		= string.Empty;
				m_iMailApp		= 1;
				m_iTrigger		= 0;
				m_strAdressat	= string.Empty;
				m_strCC			= string.Empty;
				m_strBCC		= string.Empty;
				m_listMailConstraints  = new List<MailConstraints>();
				m_bAnhangRech	= false;
				m_bAnhangLaufz	= false;
				m_bAnhangLief	= false;
				m_bAnhangGuts	= false;
				m_bAnhangLbl	= false;
				m_bAnhangFremdPapiere = false;
				m_strAnhang		= string.Empty;
				m_bFilialInfo	= false;
				m_iModusArtikNr	= 0;		// 0 = Artikelnummer "wie im Auftrag vorhanden " verwenden, 1 = Artikelnummer aus dem Shopartikelcode verwenden
			}

		}

		/// <summary>
		/// One shipping method as stored in VS_ARTEN, with the settings of every carrier interface
		/// in one flat set of fields; m_iPaketdienst decides which of them getVersandart and
		/// setVersandarten read and write. IComparable orders by display text for getVersandarten
		/// with bSortAlpha.
		/// </summary>
		public class Versandart : IComparable
		{
			#region von AI_VersandParam.Versandart
			/// <summary>
			/// der Paketdienst DHL EasyLog (alte Variante, Schnittstelle)
			/// </summary>
			public const int		s_iDHL				= 1;
			/// <summary>
			/// der Paketdienst DHL EasyLog (Text für Anzeige)
			/// </summary>
			public const string		s_strDHL			= "DHL EasyLog";
			/// <summary>
			/// der Paketdienst DHL EasyLog (Text für Anzeige)
			/// </summary>
			public const string		s_strDHL_kurz		= "DHL";

			/// <summary>
			/// der Paketdienst DHL Intraship (neue Variante, Schnittstelle)
			/// </summary>
			public const int		s_iDHL_Intraship		= 2;
			/// <summary>
			/// der Paketdienst DHL Intraship (Text für Anzeige)
			/// </summary>
			public const string		s_strDHL_Intraship		= "DHL Intraship Online";
			/// <summary>
			/// der Paketdienst DHL Intraship (Text für Anzeige)
			/// </summary>
			public const string		s_strDHL_Intraship_kurz	= "DHL";

			/// <summary>
			/// der Paketdienst DPD (Text für Anzeige)
			/// </summary>
			public const int		s_iDPD				= 3;
			/// <summary>
			/// der Paketdienst DPD (Text für Anzeige)
			/// </summary>
			public const string		s_strDPD			= "DPD Delis";
			/// <summary>
			/// der Paketdienst DPD (Text für Anzeige)
			/// </summary>
			public const string		s_s_strDPD_kurz	= "DPD";
			/// <summary>
			/// der Paketdienst UPS Worldship (Text für Anzeige)
			/// </summary>
			public const int		s_iUPS				= 4;
			/// <summary>
			/// der Paketdienst UPS Worldship (Text für Anzeige)
			/// </summary>
			public const string		s_strUPS			= "UPS Worldship";
			/// <summary>
			/// der Paketdienst UPS Worldship (Text für Anzeige)
			/// </summary>
			public const string		s_strUPS_kurz	= "UPS";
			/// <summary>
			/// der Paketdienst DHL Pollingclient (alte Variante, Schnittstelle)
			/// </summary>
			public const int		s_iDHLGKP			= 5;
			/// <summary>
			/// der Paketdienst DHL Pollingclient (Text für Anzeige)
			/// </summary>
			public const string		s_strDHLGKP		= "DHL Pollingclient";
			/// <summary>
			/// der Paketdienst DHL Pollingclient (Text für Anzeige)
			/// </summary>
			public const string		s_strDHLGKP_kurz	= "DHL";
			/// <summary>
			/// der Paketdienst DHL Geschäftskundenportal
			/// </summary>
			public const int		s_iDHLGKPAPI		= 6;
			/// <summary>
			/// der Paketdienst DHL Geschäftskundenportal
			/// </summary>
			public const string		s_strDHLGKPAPI		= "DHL Geschäftskundenportal";
			/// <summary>
			/// der Paketdienst DHL Geschäftskundenportal
			/// </summary>
			public const string		s_strDHLGKPAPI_kurz	= "DHL";
			/// <summary>
			/// der Paketdienst DPD Cloud (Text für Anzeige)
			/// </summary>
			public const int		s_iDPDCloud				= 7;
			/// <summary>
			/// der Paketdienst DPD (Text für Anzeige)
			/// </summary>
			public const string		s_strDPDCloud			= "DPD Cloud";
			/// <summary>
			/// der Paketdienst DPD (Text für Anzeige)
			/// </summary>
			public const string		s_strDPDCloud_kurz	= "DPD";
			/// <summary>
			/// der Paketdienst Ö Post WebService (Text für Anzeige)
			/// </summary>
			public const int		s_iOePost				= 8;
			/// <summary>
			/// der Paketdienst Ö Post Webservice (Text für Anzeige)
			/// </summary>
			public const string		s_strOePostWebservice			= "Ö-Post Webservice";
			/// <summary>
			/// der Paketdienst Ö Post Webservice (Text für Anzeige)
			/// </summary>
			public const string		s_strOePostWebservice_kurz	= "Ö-Post";

			/// <summary>
			/// der Warenauslieferer ParcelOne Webservice (Text für Anzeige)
			/// </summary>
			public const int		s_iParcelOne			 = 9;
			/// <summary>
			/// der Warenauslieferer ParcelOne (Text für Anzeige)
			/// </summary>
			public const string		s_strParcelOneWebservice		 = "ParcelOne Shipping";
			/// <summary>
			/// der Warenauslieferer ParcelOne (Text für Anzeige)
			/// </summary>
			public const string		s_strParcelOneWebservice_kurz  = "ParcelOne";
			
			/// <summary>
			/// der Paketdienst Amazon Webservice (Text für Anzeige)
			/// </summary>
			public const int		s_iAmzPrime			 = 10;
			/// <summary>
			/// der Paketdienst Amazon Webservice (Text für Anzeige)
			/// </summary>
			public const string		s_strAmzPrimeWebservice		 = "Amazon MWS";
			/// <summary>
			/// der Paketdienst Amazon Webservice (Text für Anzeige)
			/// </summary>
			public const string		s_strAmzPrimeWebservice_kurz  = "Amazon";
			#endregion
			#region Ites
			/// <summary>
			/// VS_ARTEN ID; getVersandart seeks it as six digits, and IDs 0 to 4 also have built-in
			/// defaults when no record exists.
			/// </summary>
			public int		m_iID;
			public string	m_strText;
			/// <summary>
			/// Shipping charge; the built-in methods take it from VALDEZA.INI section RECHNUNG.
			/// </summary>
			public double	m_dBetrag;
			public double	m_dMwSt;
			public string	m_strLKZ;
			public bool		m_bLeitcode;
			public bool		m_bAktiv;
			/// <summary>
			/// Carrier code matching one of the s_i constants (1 to 10) or 0 for none; it selects
			/// which DB columns feed the carrier fields in getVersandart and setVersandarten.
			/// </summary>
			public int		m_iPaketdienst;
			public string	m_strVersenderName;
			public string	m_strVersenderVersandart;
			/// <summary>
			/// Field set shared by the s_iDHL and s_iDHLGKPAPI carriers; s_iDHL_Intraship reuses
			/// only m_strDHL_Teilnahme and m_strDHL_Nachnahme.
			/// </summary>
			public string	m_strDHL_Verfahren;
			public string	m_strDHL_Produkt;
			public string	m_strDHL_Teilnahme;
			public string	m_strDHL_Service;
			public string	m_strDHL_Nachnahme;
			public string	m_strDHL_Sender;
			/// <summary>
			/// Return-label fields; they live in the INTRAPKART, DPD_NN and DPD columns, which
			/// other carriers use too, and are read back only when NO_DHL_INI is set.
			/// </summary>
			public string	m_strDHL_VerfahrenRet;
			public string	m_strDHL_ProduktRet;
			public string	m_strDHL_TeilnahmeRet;
			public double	m_dDHLGewicht;
			public string	m_IntraFirma;
			public string	m_IntraAnsprechpartner;
			public string	m_IntraEmail;
			public string	m_IntraPackArt;
			public string	m_IntraKundenNr;
			public string	m_IntraProduktcode;
			public bool		m_bIntraBelegloseNN;
			public bool		m_bIntraSendMail;
			public bool		m_bIntraSendCC;
			public string	m_strIntraCCEmail;
			public double	m_dIntraGewicht;
			/// <summary>
			/// DPD product ID as text; getPaketDienstServiceText parses it for s_iDPDCloud, and for
			/// s_iDHLGKPAPI the same DPD column holds m_strDHL_VerfahrenRet.
			/// </summary>
			public string m_strDPD;
			public string m_strDPD_NN;
			public bool m_bDPDFlexMail;
			public int	m_iDPDDatumAdd;
			/// <summary>
			/// IDs from getDPDLblFormate and getDPDLblPositionen, resolved back to objects by
			/// getDPDLblFormat and getDPDLblPosition.
			/// </summary>
			public int	m_iDPDLblFormat;
			public int	m_iDPDLblPos;
			public double	m_dDPDGewicht;
			public string	m_strDPDPaketinhalt;
			public string	m_strUPS_Service;
			public string	m_strUPS_Frankatur;
			public string	m_strUPS_Paket;
			public string	m_strUPS_Sender;
			/// <summary>
			/// For s_iDHLGKP these four are kept in DHLVERFAHR, DHLPRODUKT, DHLTEILNAH and
			/// DHLSERVICE; for s_iDHLGKPAPI m_strGKPAbrechnungsnr is kept in INTRAKDNR instead.
			/// </summary>
			public string	m_strGKPAbrechnungsnr;
			public string	m_strGKP_ProduktService;
			public string	m_strGKPAbrechnungsnrRetoure;
			public string	m_strGKP_ProduktServiceRetoure;
			public double	m_dGKPGewicht;
			public bool m_bGKPRetLblPDF;
			public bool m_bGKPRetLblKeinAusdruck;
			public bool m_bGKPRESTAPI;
			/// <summary>
			/// For s_iOePost the product code, label size and paper layout reuse DHLPRODUKT,
			/// DHLTEILNAH and DHLVERFAHR, and the return-label flag is a non-empty INTRAPKART.
			/// </summary>
			public string m_strOePostProduktCode;
			public string m_strOePostEtikettengroesse;
			public string m_strOePostPapierlayout;
			public bool m_bOePostMitRetourenlabel;
			public bool m_bGewichtAusArtikel;
			/// <summary>
			/// Read from and written to DHLGEWICHT; setVersandarten writes that column more than
			/// once, so a carrier-specific weight written later replaces it.
			/// </summary>
			public double m_dStandardGewicht;
			/// <summary>
			/// Package dimensions, stored in PKT_LAENGE, PKT_BREITE and PKT_HOEHE; the constructor
			/// starts each at 1.
			/// </summary>
			public int m_iPkt_Laenge;
			public int m_iPkt_Breite;
			public int m_iPkt_Hoehe;
			/// <summary>
			/// Ten free text columns FREI1 to FREI10, copied both ways without interpretation in
			/// this class.
			/// </summary>
			public string m_strFrei1;
			public string m_strFrei2;
			public string m_strFrei3;
			public string m_strFrei4;
			public string m_strFrei5;
			public string m_strFrei6;
			public string m_strFrei7;
			public string m_strFrei8;
			public string m_strFrei9;
			public string m_strFrei10;
			public string	m_strGKPMapping;
			public string m_strBenutzer;
			public string m_strBenuPwd;
			public bool m_bMailExport;
			public bool m_bTelefonExport;
			/// <summary>
			/// Customs text choice; int.MaxValue means none: a blank or non-numeric VSARTZOLL reads
			/// as int.MaxValue, and setVersandarten writes that value or any negative one back as
			/// an empty string.
			/// </summary>
			public int m_iVsArtZoll;
			public string m_strErsatzHausNr;
			/// <summary>
			/// Shop numbers the method applies to, filled from VS_ARTSH, or with every shop from
			/// AI_DrareFen.getObjList when there are no rows; setVersandarten does not write this
			/// list.
			/// </summary>
			public System.Collections.Generic.List<int>	m_listShops;
			/// <summary>
			/// Cast from the S24TYP integer without a range check, so a number outside the enum
			/// gives an unnamed enum value.
			/// </summary>
			public Versandart.S24_Tpye m_eType;
			#endregion
			#region statische Methoden
			/// <summary>
			/// Maps a carrier code to its display name, or with bkurz to the short name; an unknown
			/// code, including 0, gives an empty string. Example: 7 with bkurz returns
			/// s_strDPDCloud_kurz.
			/// </summary>
			public static string getPaketDienstText(int iPaketdienst, bool bkurz = false)
			{
				string strOutput = string.Empty;
				switch (iPaketdienst)
				{
					case AI_VersandParam.Versandart.s_iDHL:
						if (bkurz)
							return AI_VersandParam.Versandart.s_strDHL_kurz;
						else
							return AI_VersandParam.Versandart.s_strDHL;
					case AI_VersandParam.Versandart.s_iDHLGKPAPI:
						if (bkurz)
							return AI_VersandParam.Versandart.s_strDHLGKPAPI_kurz;
						else
							return AI_VersandParam.Versandart.s_strDHLGKPAPI;
					case AI_VersandParam.Versandart.s_iDHL_Intraship:
						if (bkurz)
							return AI_VersandParam.Versandart.s_strDHL_Intraship_kurz;
						else
							return AI_VersandParam.Versandart.s_strDHL_Intraship;
					case AI_VersandParam.Versandart.s_iDPD:
						if (bkurz)
							return AI_VersandParam.Versandart.s_s_strDPD_kurz;
						else
							return AI_VersandParam.Versandart.s_strDPD;
					case AI_VersandParam.Versandart.s_iUPS:
						if (bkurz)
							return AI_VersandParam.Versandart.s_strUPS_kurz;
						else
							return AI_VersandParam.Versandart.s_strUPS;
					case AI_VersandParam.Versandart.s_iDHLGKP:
						if (bkurz)
							return AI_VersandParam.Versandart.s_strDHLGKP_kurz;
						else
							return AI_VersandParam.Versandart.s_strDHLGKP;
					case AI_VersandParam.Versandart.s_iDPDCloud:
						if (bkurz)
							return AI_VersandParam.Versandart.s_strDPDCloud_kurz;
						else
							return AI_VersandParam.Versandart.s_strDPDCloud;
					case AI_VersandParam.Versandart.s_iOePost:
						if (bkurz)
							return AI_VersandParam.Versandart.s_strOePostWebservice_kurz;
						else
							return AI_VersandParam.Versandart.s_strOePostWebservice;
					case AI_VersandParam.Versandart.s_iAmzPrime:
						if (bkurz)
							return AI_VersandParam.Versandart.s_strAmzPrimeWebservice_kurz;
						else
							return AI_VersandParam.Versandart.s_strAmzPrimeWebservice;
					case AI_VersandParam.Versandart.s_iParcelOne:
						if (bkurz)
							return AI_VersandParam.Versandart.s_strParcelOneWebservice_kurz;
						else
							return AI_VersandParam.Versandart.s_strParcelOneWebservice;
				}
				// Reached only for codes without a case, returning the empty string.
				return strOutput;
			}
			/// <summary>
			/// Derives a service label from the carrier code and a stored product field: codes 1, 5
			/// and 6 inspect m_strDHL_Produkt, 3 always gives classic, 7 parses m_strDPD, and any
			/// other code gives an empty string. Trim on a null field would throw
			/// NullReferenceException.
			/// </summary>
			public static string getPaketDienstServiceText(AI_VersandParam.Versandart vs)
			{
				int iPaketdienst = vs.m_iPaketdienst;
				string strOutput;
				// Code 1 (s_iDHL) is handled in the outer else branch, which compares numeric
				// product codes.
				if (iPaketdienst != 1)
				{
					if (iPaketdienst != 6)
					{
						// Code 5 (s_iDHLGKP) searches the product text for the codes in the order
						// shown; the first hit wins and no hit gives "Paket".
						if (iPaketdienst == 5)
						{
							// Upper-casing makes the code search ignore case.
							string strProduktGKP = vs.m_strDHL_Produkt.Trim().ToUpper();
							if (strProduktGKP.IndexOf("V01PAK") > 0)
							{
								return "Paket";
							}
							if (strProduktGKP.IndexOf("V01PRIO") > 0)
							{
								return "Prio";
							}
							if (strProduktGKP.IndexOf("V53WPAK") > 0)
							{
								return "Paket International";
							}
							if (strProduktGKP.IndexOf("V54EPAK") > 0)
							{
								return "EuroPaket";
							}
							if (strProduktGKP.IndexOf("V55PAK") > 0)
							{
								return "Paket Connect";
							}
							if (strProduktGKP.IndexOf("V62WP") > 0)
							{
								return "Warenpost";
							}
							return "Paket";
						}
						// Code 3 (s_iDPD) always gives classic; code 7 (s_iDPDCloud) is decided
						// from m_strDPD below.
						if (iPaketdienst != 3)
						{
							if (iPaketdienst != 7)
							{
								return string.Empty;
							}
							string strDPD = vs.m_strDPD.Trim();
							try
							{
								// m_strDPD holds a product ID from getDPDProdukte, where 6 to 16
								// are the express entries; so "8" gives "DPD Express" and "2"
								// gives "DPD Classic".
								if (Convert.ToInt32(strDPD) >= 6 && Convert.ToInt32(strDPD) <= 16)
								{
									strOutput = "DPD Express";
								}
								else
								{
									strOutput = "DPD Classic";
								}
							}
							catch (Exception)
							{
								// A blank or non-numeric m_strDPD makes Convert.ToInt32 throw a
								// FormatException, which lands here and gives classic.
								strOutput = "DPD Classic";
							}
						}
						else
						{
							strOutput = "DPD Classic";
						}
					}
					else
					{
						// Code 6 (s_iDHLGKPAPI) needs an exact code after trimming and
						// upper-casing; anything else, including an empty field, gives "Paket".
						string strProdukt = vs.m_strDHL_Produkt.Trim().ToUpper();
						if (strProdukt == "V01PAK")
						{
							strOutput = "Paket";
						}
						else
						{
							if (strProdukt == "V01PRIO")
							{
								strOutput = "Prio";
							}
							else
							{
								if (strProdukt == "V53WPAK")
								{
									strOutput = "Paket International";
								}
								else
								{
									if (strProdukt == "V54EPAK")
									{
										strOutput = "EuroPaket";
									}
									else
									{
										if (strProdukt == "V55PAK")
										{
											strOutput = "Paket Connect";
										}
										else
										{
											if (strProdukt == "V62WP")
											{
												strOutput = "Warenpost";
											}
											else
											{
												strOutput = "Paket";
											}
										}
									}
								}
							}
						}
					}
				}
				else
				{
					// Code 1 compares the trimmed field with numeric codes: "1" or "01" gives
					// "Paket", "53" the international parcel, "54" and "69" EuroPaket, "72" and
					// "99" Express, and any other text such as "001" falls back to "Paket".
					string strProdukt = vs.m_strDHL_Produkt.Trim();
					if (strProdukt == "1" || strProdukt == "01")
					{
						strOutput = "Paket";
					}
					else
					{
						if (strProdukt == "53")
						{
							strOutput = "Paket International";
						}
						else
						{
							if (strProdukt == "54")
							{
								strOutput = "EuroPaket";
							}
							else
							{
								if (strProdukt == "69")
								{
									strOutput = "EuroPaket";
								}
								else
								{
									if (strProdukt == "72")
									{
										strOutput = "Express";
									}
									else
									{
										if (strProdukt == "99")
										{
											strOutput = "Express";
										}
										else
										{
											strOutput = "Paket";
										}
									}
								}
							}
						}
					}
				}
				return strOutput;
			}
			#endregion
			#region Methoden
			/// <summary>
			/// Every string field starts empty rather than null, so the Trim calls in
			/// getPaketDienstServiceText and the Put calls in setVersandarten work on a fresh
			/// instance; m_iPaketdienst 0 means no carrier.
			/// </summary>
			public Versandart() : base()
			{
				this.m_iID						= 0;
				this.m_strText					= string.Empty;
				this.m_dBetrag					= 0.0;
				this.m_dMwSt						= 0.0;
				this.m_strLKZ					= string.Empty;
				this.m_bLeitcode				= true;
				this.m_bAktiv					= true;
				this.m_iPaketdienst				= 0;
				this.m_bGewichtAusArtikel		= false;
				this.m_dStandardGewicht			= 0.0;
				this.m_strVersenderName			= string.Empty;
				this.m_strVersenderVersandart	= string.Empty;

				// EasyLog-Daten:
				this.m_strDHL_Verfahren			= string.Empty;
				this.m_strDHL_Produkt			= string.Empty;
				this.m_strDHL_Teilnahme			= string.Empty;
				this.m_strDHL_Service			= string.Empty;
				this.m_strDHL_Nachnahme			= string.Empty;
				this.m_strDHL_Sender			= string.Empty;
				this.m_strDHL_VerfahrenRet		= string.Empty;
				this.m_strDHL_ProduktRet		= string.Empty;
				this.m_strDHL_TeilnahmeRet		= string.Empty;
				this.m_dDHLGewicht				= 0.0;

				// Intraship-Daten:
				this.m_IntraFirma				= string.Empty;
				this.m_IntraAnsprechpartner		= string.Empty;
				this.m_IntraEmail				= string.Empty;
				this.m_IntraPackArt				= string.Empty;
				this.m_IntraKundenNr			= string.Empty;
				this.m_IntraProduktcode			= string.Empty;
				this.m_bIntraBelegloseNN		= false;
				this.m_bIntraSendMail			= false;
				this.m_bIntraSendCC				= false;
				this.m_strIntraCCEmail			= string.Empty;
				this.m_dIntraGewicht			= 0.0;		// 0.0:	Artikelgewicht dominiert

				// DPD-Daten
				this.m_strDPD					= string.Empty;
				this.m_strDPD_NN				= string.Empty;
				this.m_bDPDFlexMail             = false;
				this.m_iDPDDatumAdd				= 0;
				this.m_iDPDLblFormat			= 0;
				this.m_iDPDLblPos				= 0;
				this.m_dDPDGewicht				= 0.0;		// 0.0:	Artikelgewicht dominiert
				this.m_strDPDPaketinhalt		= string.Empty;

				// UPS-Daten
				this.m_strUPS_Service			= string.Empty;
				this.m_strUPS_Frankatur			= string.Empty;
				this.m_strUPS_Paket				= string.Empty;			// 9506, Paketkennung (siehe UPS WorldShip - Undocumented WorldShip API Keywords)
				this.m_strUPS_Sender			= string.Empty;			// 00: wir, UPS: abhängig vom Shop

				// Geschäftskundenportal (GKP)
				this.m_strGKPAbrechnungsnr		= string.Empty;
				this.m_strGKP_ProduktService	= string.Empty;
				this.m_strGKPAbrechnungsnrRetoure   = string.Empty;
				this.m_strGKP_ProduktServiceRetoure = string.Empty;
				this.m_dGKPGewicht				= 0.0;					// 0.0:	Artikelgewicht dominiert

				this.m_bGKPRetLblPDF			= false;
				this.m_bGKPRetLblKeinAusdruck   = false;
				this.m_bGKPRESTAPI				= false;

				this.m_strFrei1                 = string.Empty;
				this.m_strFrei2                 = string.Empty;
				this.m_strFrei3                 = string.Empty;
				this.m_strFrei4                 = string.Empty;
				this.m_strFrei5                 = string.Empty;
				this.m_strFrei6                 = string.Empty;
				this.m_strFrei7                 = string.Empty;
				this.m_strFrei8                = string.Empty;
				this.m_strFrei9                 = string.Empty;
				this.m_strFrei10                 = string.Empty;
				this.m_strGKPMapping			= string.Empty;
				// Dimensions start at 1, not 0.
				this.m_iPkt_Laenge              = 1;
				this.m_iPkt_Breite              = 1;
				this.m_iPkt_Hoehe               = 1;
				
				this.m_strBenutzer				= string.Empty;
				this.m_strBenuPwd				= string.Empty;
				this.m_bMailExport				= false;       // (elektronischer Export des Paketlabels versenden)
				this.m_bTelefonExport           = false;

				//Zollart. Versender wählt aus, welchen Zolltext er zu seinem Paket ausdrucken will.
				this.m_iVsArtZoll               = int.MaxValue;
				this.m_strErsatzHausNr			= string.Empty;
				this.m_listShops				= new List<int>();
				m_eType							= AI_VersandParam.Versandart.S24_Tpye.NULL;
			}

			/// <summary>
			/// Orders by m_strText with the culture-sensitive String.CompareTo; any argument that
			/// is not a Versandart, null included, throws ArgumentException. Array.Sort in
			/// getVersandarten relies on it.
			/// </summary>
			public int CompareTo(Object obj)
			{
				if(obj is AI_VersandParam.Versandart)
				{
					AI_VersandParam.Versandart v = (AI_VersandParam.Versandart)obj;
					return m_strText.CompareTo(v.m_strText);
				}
				throw new ArgumentException("Error IComparable Versandart");
			}
			#endregion
			#region Enums
			/// <summary>
			/// Stored as an integer in S24TYP; the values form the groups 1 to 3, 11 to 13 and 20,
			/// and getVersandart casts whatever number is stored.
			/// </summary>
			public enum S24_Tpye
			{
				NULL			= 0,	// Software24 nicht verwendet
				INLAND			= 1,	// Software24 Inland, kein Rückscheinformular
				INLAND_RUECK	= 2,	// Software24 Inland, Rückscheinformular aktiv  
                INLAND_TRACK	= 3,	// DHL-Webschnittstelle für Inland
                AUSLAND			= 11,	// Software24 Ausland, kein Rückscheinformular
				AUSLAND_RUECK	= 12,	// Software24 Ausland, Rückscheinformular aktiv
				AUSLAND_TRACK	= 13,   // DHL-Webschnittstelle für Ausland
				HSP				= 20,	// DHL, Inland oder Ausland nach der Produktnummer
            }
			#endregion
		}

		/// <summary>
		/// API kinds for marketplace platforms; garreRelAPIPlattform.PlattformAPI returns garreRel
		/// (3).
		/// </summary>
		public enum PlattformAPI
		{
			SchuheDe = 1,
			SchuheDeQB2 = 2,
			garreRel = 3
		}


		/// <summary>
		/// Base of the option lists below (DPD products, label formats and positions, Ö-Post
		/// entries): an ID matched by the lookup methods and a display text.
		/// </summary>
		public class DPD_ID
		{
			protected int	m_iID;
			protected string	m_strText;
			public DPD_ID(int iID, string strText)
			{
				this.m_iID		= iID;
				this.m_strText	= strText;
			}
			public int ID
			{
				get
				{
					return this.m_iID;
				}
				set
				{
					this.m_iID = value;
				}
			}
			public string Text
			{
				get
				{
					return this.m_strText;
				}
				set
				{
					this.m_strText = value;
				}
			}
			/// <summary>
			/// Puts the ID in front only when it is positive: (5, "Shop Delivery") gives "5 Shop
			/// Delivery", while the fallback entries with ID 0 show only their text, which is
			/// empty.
			/// </summary>
			public override string ToString()
			{
				string result;
				if (this.m_iID > 0)
				{
					result = this.m_iID + " " + this.m_strText;
				}
				else
				{
					result = this.m_strText;
				}
				return result;
			}
		}

		/// <summary>
		/// Pairs an option entry with a NorveTor.DPDCloudService service type and a
		/// cash-on-delivery flag; the three-argument constructor leaves the flag false.
		/// </summary>
		public class DPD_Produkt : AI_VersandParam.DPD_ID
		{
			private NorveTor.DPDCloudService.ShipServiceType	m_DPD;
			private bool					m_bNachnahme;
			public DPD_Produkt(int iID, string strText, NorveTor.DPDCloudService.ShipServiceType DPD) : base(iID, strText)
			{
				this.m_DPD			= DPD;
				this.m_bNachnahme	= false;
			}
			public DPD_Produkt(int iID, string strText, NorveTor.DPDCloudService.ShipServiceType DPD, bool bIstNachnahme) : this(iID, strText, DPD)
			{
				this.m_bNachnahme = bIstNachnahme;
			}
			public NorveTor.DPDCloudService.ShipServiceType Produkt
			{
				get
				{
					return this.m_DPD;
				}
				set
				{
					this.m_DPD = value;
				}
			}
			public bool istNachnahme
			{
				get
				{
					return this.m_bNachnahme;
				}
				set
				{
					this.m_bNachnahme = value;
				}
			}
		}
		/// <summary>
		/// Holds a label size for two service APIs at once; each constructor takes one value and
		/// derives the other, where A6 maps to A6 and every other value to A4.
		/// </summary>
		public class DPD_LblFormat : AI_VersandParam.DPD_ID
		{
			private NorveTor.DPDCloudService.LabelSizeType	m_DPD;							// für DPD-Cloud
			private NorveTor.DPDShipmentServiceV4_4.printOptionPaperFormat m_PaperFormat;	// für DPD-Webservice
			public DPD_LblFormat(int iID, string strText, NorveTor.DPDCloudService.LabelSizeType DPD) : base(iID, strText)
			{
				this.m_DPD = DPD;
				if (DPD == NorveTor.DPDCloudService.LabelSizeType.Label_A6)
				{
					m_PaperFormat = NorveTor.DPDShipmentServiceV4_4.printOptionPaperFormat.Lbl_Format_A6;
				}
				else
				{
					m_PaperFormat = NorveTor.DPDShipmentServiceV4_4.printOptionPaperFormat.Lbl_Format_A4;
				}
			}
			/// <summary>
			/// Only Lbl_Format_A6 maps to Label_A6, so Lbl_Format_A7, used for return labels in
			/// getDPDLblFormate, becomes Label_A4 on the cloud side.
			/// </summary>
			public DPD_LblFormat(int iID, string strText, NorveTor.DPDShipmentServiceV4_4.printOptionPaperFormat PaperFormat) : base(iID, strText)
			{
				this.m_PaperFormat = PaperFormat;
				if (PaperFormat == NorveTor.DPDShipmentServiceV4_4.printOptionPaperFormat.Lbl_Format_A6)
				{
					m_DPD = NorveTor.DPDCloudService.LabelSizeType.Label_A6;
				}
				else
				{
					m_DPD = NorveTor.DPDCloudService.LabelSizeType.Label_A4;
				}
			}
			/// <summary>
			/// Setting Format or paperFormat later changes only that one field; the pair is not
			/// brought back in step.
			/// </summary>
			public NorveTor.DPDCloudService.LabelSizeType Format
			{
				get
				{
					return this.m_DPD;
				}
				set
				{
					this.m_DPD = value;
				}
			}
			public NorveTor.DPDShipmentServiceV4_4.printOptionPaperFormat paperFormat
			{
				get
				{
					return this.m_PaperFormat;
				}
				set
				{
					this.m_PaperFormat = value;
				}
			}
		}
		/// <summary>
		/// Same two-API mapping for label start positions; each constructor derives the other API's
		/// value.
		/// </summary>
		public class DPD_LblPosition : AI_VersandParam.DPD_ID
		{
			private NorveTor.DPDCloudService.LabelStartPositionType  m_DPD;					// für DPD-Cloud
			private NorveTor.DPDShipmentServiceV4_4.startPosition		m_StartPosition;		// für DPD-Webservice
			public DPD_LblPosition(int iID, string strText, NorveTor.DPDCloudService.LabelStartPositionType DPD) : base(iID, strText)
			{
				this.m_DPD = DPD;
				// Explicit cases for three corners; UpperLeft and any value not listed share the
				// default.
				switch (DPD)
				{
					case NorveTor.DPDCloudService.LabelStartPositionType.LowerRight:
						this.m_StartPosition = NorveTor.DPDShipmentServiceV4_4.startPosition.LowerRight;
						break;
					case NorveTor.DPDCloudService.LabelStartPositionType.UpperRight:
						this.m_StartPosition = NorveTor.DPDShipmentServiceV4_4.startPosition.UpperRight;
						break;
					case NorveTor.DPDCloudService.LabelStartPositionType.LowerLeft:
						this.m_StartPosition = NorveTor.DPDShipmentServiceV4_4.startPosition.LowerLeft;
						break;
					default:
						this.m_StartPosition = NorveTor.DPDShipmentServiceV4_4.startPosition.UpperLeft;
						break;
				}
			}

			public DPD_LblPosition(int iID, string strText, NorveTor.DPDShipmentServiceV4_4.startPosition startpos)
					: base(iID, strText)
			{
				this.m_StartPosition = startpos;
				switch (startpos)
				{
					case NorveTor.DPDShipmentServiceV4_4.startPosition.LowerRight:
						this.m_DPD = NorveTor.DPDCloudService.LabelStartPositionType.LowerRight;
						break;
					case NorveTor.DPDShipmentServiceV4_4.startPosition.UpperRight:
						this.m_DPD = NorveTor.DPDCloudService.LabelStartPositionType.UpperRight;
						break;
					case NorveTor.DPDShipmentServiceV4_4.startPosition.LowerLeft:
						this.m_DPD = NorveTor.DPDCloudService.LabelStartPositionType.LowerLeft;
						break;
					default:
						this.m_DPD = NorveTor.DPDCloudService.LabelStartPositionType.UpperLeft;
						break;
				}

			}

			public NorveTor.DPDCloudService.LabelStartPositionType Position
			{
				get
				{
					return this.m_DPD;
				}
				// As with the label format, setting Position or StartPosition leaves the other
				// field unchanged.
				set
				{
					this.m_DPD = value;
				}
			}
			public NorveTor.DPDShipmentServiceV4_4.startPosition StartPosition
			{
				get
				{
					return this.m_StartPosition;
				}
				set
				{
					this.m_StartPosition = value;
				}
			}
		}

		/// <summary>
		/// Plain ID and text entry that reuses the DPD_ID properties and ToString.
		/// </summary>
		public class OePost_Produkt : AI_VersandParam.DPD_ID
		{ 
			public OePost_Produkt(int iID, string strText)
					: base(iID, strText)
			{
			}
		}

        /// <summary>
        /// Adds the raw format string to ID and text, e.g. (150, ..., "100x150") in
        /// getOePostEtiketten.
        /// </summary>
        public class OePost_LblFormat : AI_VersandParam.DPD_ID
        {
			private string m_OePost;
            public OePost_LblFormat(int iID, string strText, string str): base(iID, strText)
            {
                this.m_OePost = str; 
            }
            public string Format
            {
                get
                {
                    return this.m_OePost;
                }
                set
                {
                    this.m_OePost = value;
                }
            }
        }


		/// <summary>
		/// Zahlart
		/// </summary>
		public class Zahlart : IComparable
		{
			

				
			/// <summary>
			/// Kasse
			/// </summary>
			public static int KASSE
			{
				// These static properties forward to constants in AI_VersandBestellung, so the
				// numeric payment IDs are defined there; getZahlarten always leaves out KASSE and
				// filters UEBERWEISUNG by a setting.
				get { return AI_VersandBestellung.ZAHLART_KASSE; }
				
			}

			/// <summary>
			/// Bar
			/// </summary>
			public static int BAR
			{
				get { return AI_VersandBestellung.ZAHLART_BAR; }
				
			}
			/// <summary>
			/// Nachnahme
			/// </summary>
			public static int NACHNAHME
			{
				get { return AI_VersandBestellung.ZAHLART_NACHNAHME; }
				
			}
			/// <summary>
			/// Rechnung
			/// </summary>
			public static int RECHNUNG
			{
				get { return AI_VersandBestellung.ZAHLART_RECHNUNG; }
				
			}
			/// <summary>
			/// Kreditkarte
			/// </summary>
			public static int KREDITKARTE
			{
				get { return AI_VersandBestellung.ZAHLART_KREDITKARTE; }
				
			}
			/// <summary>
			/// Lastschrift
			/// </summary>
			public static int LASTSCHRIFT
			{
				get { return AI_VersandBestellung.ZAHLART_LASTSCHRIFT; }
				
			}
			/// <summary>
			/// Paymorrow
			/// </summary>
			public static int PAYMORROW
			{
				get { return AI_VersandBestellung.ZAHLART_PAYMORROW; }
			}
			/// <summary>
			/// Amazon PAY
			/// </summary>
			public static int AMAZON
			{
				get { return AI_VersandBestellung.ZAHLART_AMAZON; }
				
			}
			/// <summary>
			/// PayPal
			/// </summary>
			public static int PAYPAL
			{
				get { return AI_VersandBestellung.ZAHLART_PAYPAL; }
				
			}
			/// <summary>
			/// Vorkasse
			/// </summary>
			public static int VORKASSE
			{
				get { return AI_VersandBestellung.ZAHLART_VORKASSE; }
				
			}
			/// <summary>
			/// Überweisung
			/// </summary>
			public static int UEBERWEISUNG
			{
				get { return AI_VersandBestellung.ZAHLART_UEBERWEISUNG; }
				
			}
			/// <summary>
			/// Gutschein (als Zahlmittel, kein Kundengutschein!)
			/// </summary>
			public static int GUTSCHEIN
			{
				get { return AI_VersandBestellung.ZAHLART_GUTSCHEIN; }
				
			}
			/// <summary>
			/// Giropay
			/// </summary>
			public static int GIROPAY
			{
				get { return AI_VersandBestellung.ZAHLART_GIROPAY; }
				
			}
			/// <summary>
			/// Sofortüberweisung
			/// </summary>
			public static int SOFORTUEBERWEISUNG
			{
				get { return AI_VersandBestellung.ZAHLART_SOFORTUEBERWEISUNG; }
				
			}
			/// <summary>
			/// ShopGate
			/// </summary>
			public static int SHOPGATE
			{
				get { return AI_VersandBestellung.ZAHLART_SHOPGATE; }
			}
			/// <summary>
			/// Billsafe
			/// </summary>
			public static int BILLSAFE
			{
				get { return AI_VersandBestellung.ZAHLART_BILLSAFE; }
			}
			/// <summary>
			/// AMAZON PAYMENTS
			/// </summary>
			public static int AMAZON_PAYMENTS
			{
				get { return AI_VersandBestellung.ZAHLART_AMAZON_PAYMENTS; }
			}
			/// <summary>
			/// SCHUHE.DE
			/// </summary>
			public static int SCHUHE_DE
			{
				get { return AI_VersandBestellung.ZAHLART_SCHUHE_DE; }
			}

			/// <summary>
			/// VSZALART ID; getText and setZahlarten pad it to the ID field length before seeking.
			/// </summary>
			public int m_iID;
			/// <summary>
			/// Display position: CoparerClassPos sorts by it and setZahlarten stores it in POS.
			/// </summary>
			public	int		m_iPos;
			public string	m_strText;
			public string m_strHisBezeich;
			/// <summary>
			/// Inverse of the NICHTAKTIV column, both when read in getZahlarten and when written in
			/// setZahlarten.
			/// </summary>
			public bool	m_bAktiv;
			public bool	m_bBezahlt;
			public bool	m_bFibuNoExport;
			public string m_strFibuDebit;
			public string m_strFibuErloes;
			public string m_strFibuKost;
			#region statische Methoden
			/// <summary>
			/// Process-wide cache of payment texts by ID, filled by getText; an entry is replaced
			/// only when getText runs with bRefresh.
			/// </summary>
			private static SortedList<int, string>	s_listZahlartenTexte		= null;
			/// <summary>
			/// Cached lookup without refresh.
			/// </summary>
			public static string getText(int iZahlart)
			{
				return AI_VersandParam.Zahlart.getText(iZahlart, false);
			}
			/// <summary>
			/// Returns the cached text for the ID unless bRefresh is set; otherwise seeks VSZALART,
			/// takes TEXT or, when that is blank, HISBEZEICH, and caches the result. An unknown ID
			/// caches an empty string, so later calls without refresh do not query the table again.
			/// </summary>
			public static string getText(int iZahlart, bool bRefresh)
			{
				string strOutput = string.Empty;

				if (AI_VersandParam.Zahlart.s_listZahlartenTexte == null)
				{
					AI_VersandParam.Zahlart.s_listZahlartenTexte = new SortedList<int, string>();
				}
				if (AI_VersandParam.Zahlart.s_listZahlartenTexte.ContainsKey(iZahlart) && !bRefresh)
				{
					strOutput = AI_VersandParam.Zahlart.s_listZahlartenTexte[iZahlart];
				}
				else
				{
					// Declared outside the try so finally can dispose it whatever step fails; any
					// exception is swallowed and the text found so far, usually empty, is returned
					// without caching if the failure came before the cache write.
					TaldeVik.DBDatei dBDatei = null;
					try
					{
						dBDatei = new TaldeVik.DBDatei("VSZALART");
						dBDatei.select("VSZALART");
						// Builds the key format from the ID field length: with length 3 fmt
						// becomes "{0:D03}", so ID 7 is sought as "007".
						string fmt = string.Format("{{0:D0{0}}}", dBDatei.GetFeldLen("ID"));
						string index = string.Format(fmt, iZahlart);
						if (dBDatei.HISSeek(index) == TaldeVik.DBCode.__r4success)
						{
							strOutput = dBDatei.GetTrim("TEXT");
							if (strOutput.Length == 0)
							{
								strOutput = dBDatei.GetStr("HISBEZEICH");
							}
						}

						// The indexer replaces a refreshed entry; Add is used only for a new key,
						// since Add throws on an existing one.
						if (AI_VersandParam.Zahlart.s_listZahlartenTexte.ContainsKey(iZahlart))
						{
							AI_VersandParam.Zahlart.s_listZahlartenTexte[iZahlart] = strOutput;
						}
						else
						{
							AI_VersandParam.Zahlart.s_listZahlartenTexte.Add(iZahlart, strOutput);
						}


					}
					catch (Exception)
					{

					}
					finally
					{
						if (dBDatei != null)
						{
							dBDatei.Dispose();
						}
					}
				}

				return strOutput;
			}
			#endregion
			#region Methoden
			/// <summary>
			/// Konstruktor 
			/// </summary>
			public Zahlart()
				: base()
			{
				// Starts inactive and unpaid at position 1; getZahlarten overwrites every field
				// from the record.
				this.m_iID				= 0;
				this.m_iPos				= 1;
				this.m_strText			= string.Empty;
				this.m_strHisBezeich	= string.Empty;
				this.m_bAktiv			= false;
				this.m_bBezahlt			= false;
				this.m_bFibuNoExport	= false;
				this.m_strFibuDebit		= string.Empty;
				this.m_strFibuErloes	= string.Empty;
				this.m_strFibuKost		= string.Empty;
				
				
			}

			/// <summary>
			/// Vergleichsmethode für die DrareFen-Liste zu sortieren
			/// </summary>
			public int CompareTo(Object obj)
			{
				// Compares with an int ID, not with another Zahlart: it returns m_iID minus the
				// given number, so ID 5 against 3 gives 2; any other argument type throws
				// ArgumentException.
				if (obj is int)
					return this.m_iID - (int) obj;
				else
					throw (new ArgumentException("Error IComparable Zahlart"));
			}
			#endregion
			#region Vergleichsklassen
			/// <summary>
			/// Vergleichsklasse nach Anzeigekoordinaten im Bestell/ Auftragsformular
			/// </summary>
			public class CoparerClassPos : System.Collections.IComparer
			{
				/// <summary>
				/// Orders by m_iPos through subtraction: positions 4 and 9 give -5, so lower
				/// positions come first; getZahlarten uses it when bSortPos is set.
				/// </summary>
				int System.Collections.IComparer.Compare(Object x, Object y)
				{
					if ((x is AI_VersandParam.Zahlart) && (y is AI_VersandParam.Zahlart))
						return ((AI_VersandParam.Zahlart)x).m_iPos - ((AI_VersandParam.Zahlart)y).m_iPos;
					else
						throw (new ArgumentException("Error IComparable Zahlart"));
				}
			}
			#endregion
		}

		/// <summary>
		/// One-character codes for marketplace platforms; istSchuheDE_Plattform,
		/// istGarreRelAPI_Plattform and getText look only at the first character of a stored
		/// platform string.
		/// </summary>
		public static class Plattform
		{
			/// <summary>
			/// Exposed through the properties below, while the switch statements in this class
			/// repeat the same literals, so a changed code has to be changed in both places.
			/// </summary>
			private const char s_strSchuheDe					= 'S';
			private const char s_strSchuheDe_Zalando			= 'Z';
			private const char s_strSchuheDe_ebay				= 'E';
			private const char s_strSchuheDe_amazon				= 'A';
			private const char s_strSchuheDe_amazon_direct		= 'a';
			private const char s_strSchuheDe_spartoo			= 's';
			private const char s_strSchuheDe_allyouneed			= 'Y';
			private const char s_strSchuheDe_hitmeister			= 'H';
			private const char s_strComercus_ZalandoCR			= '1';
			private const char s_strGarreRel_API					= 'I';
			private const char s_strGarreRel_XML					= 'i';

			public static char SchuheDe
			{
				get
				{
					return s_strSchuheDe;
				}
			}
			public static char SchuheDe_Zalando
			{
				get
				{
					return s_strSchuheDe_Zalando;
				}
			}
			public static char SchuheDe_ebay
			{
				get
				{
					return s_strSchuheDe_ebay;
				}
			}
			public static char SchuheDe_amazon
			{
				get
				{
					return s_strSchuheDe_amazon;
				}
			}
			public static char SchuheDe_amazon_direct
			{
				get
				{
					return s_strSchuheDe_amazon_direct;
				}
			}
			public static char SchuheDe_spartoo
			{
				get
				{
					return s_strSchuheDe_spartoo;
				}
			}
			public static char SchuheDe_allyouneed
			{
				get
				{
					return s_strSchuheDe_allyouneed;
				}
			}
			public static char SchuheDe_hitmeister
			{
				get
				{
					return s_strSchuheDe_hitmeister;
				}
			}
			public static char Comercus_ZalandoCR
			{
				get
				{
					return s_strComercus_ZalandoCR;
				}
			}
			public static char garreRel_API
			{
				get
				{
					return s_strGarreRel_API;
				}
			}
			public static char garreRel_XML
			{
				get
				{
					return s_strGarreRel_XML;
				}
			}

			/// <summary>
			/// True when the trimmed string starts with one of the eight codes S, Z, E, A, a, s, Y
			/// or H; null or blank gives false. The test is case-sensitive, so 'a' and 'A' are
			/// separate codes that both count.
			/// </summary>
			public static bool istSchuheDE_Plattform(string strPlattformkuerzel)
			{
				if (strPlattformkuerzel == null)
				{
					return false;
				}
				// Trimmed first, so a leading blank is skipped: " Z" still matches.
				string strKuerzel = strPlattformkuerzel.Trim();
				if (strKuerzel.Length == 0)
				{
					return false;
				}
				char cKuerzel = strKuerzel[0];
				switch (cKuerzel)
				{
					case 'S':
					case 'Z':
					case 'E':
					case 'A':
					case 'a':
					case 's':
					case 'Y':
					case 'H':
						return true;
				}
				return false;
			}

			/// <summary>
			/// Tests the untrimmed first character against 'I' only: blank-only input gives false,
			/// " I" also gives false, and the XML code 'i' does not count.
			/// </summary>
			public static bool istGarreRelAPI_Plattform(string strPlattformkuerzel)
			{
				if (strPlattformkuerzel == null || strPlattformkuerzel.Trim().Length == 0)
				{
					return false;
				}
				return strPlattformkuerzel[0] == 'I';
			}

			/// <summary>
			/// Display name per code; any code without a case gives an empty string.
			/// </summary>
			public static string getText(char cPlattform)
			{
				string result = string.Empty;
				switch (cPlattform)
				{
					case 'S':
						result = "schuhe.de";
						break;
					case 'Z':
						result = "schuhe.de::zalando";
						break;
					case 'E':
						result = "schuhe.de::ebay";
						break;
					case 'A':
						result = "schuhe.de::amazon";
						break;
					case 'a':
						result = "amazon direct";
						break;
					case 's':
						result = "schuhe.de::spartoo.de";
						break;
					case 'Y':
						result = "schuhe.de::AllYouNeed";
						break;
					case 'H':
						result = "schuhe.de::HIT MEISTER";
						break;
					case '1':
						result = "Zalando-CR";
						break;
					case 'I':
						result = "garreRel (API)";
						break;
					case 'i':
						result = "garreRel (XML)";
						break;
				}

				return result;
			}
		}

		/// <summary>
		/// Order status codes kept as the first character of a status string, each with a test and
		/// a German display text.
		/// </summary>
		public static class PlattformStatus
		{
			private const char s_strPending = 'p';
			private const char s_strOpened = 'o';
			private const char s_strFulfilled = 'f';
			private const char s_strCancelled = 'c';
			public static char StatusPending
			{
				get
				{
					return s_strPending;
				}
			}
			public static char StatusOpened
			{
				get
				{
					return s_strOpened;
				}

			}
			public static char StatusFulfilled
			{
				get
				{
					return s_strFulfilled;
				}
			}
			public static char StatusCancelled
			{
				get
				{
					return s_strCancelled;
				}
			}

			/// <summary>
			/// Null or whitespace-only gives false; otherwise only the first character counts, so
			/// "pending" and "p" match while " p" does not.
			/// </summary>
			public static bool istPending(string strPlattformStatus)
			{
				bool result;
				if (strPlattformStatus == null || strPlattformStatus.Trim().Length == 0)
				{
					result = false;
				}
				else
				{
					result = (strPlattformStatus[0] == s_strPending);
				}
				return result;
			}

			/// <summary>
			/// Same first-character test as istPending, for 'o'.
			/// </summary>
			public static bool istOpened(string strPlattformStatus)
			{
				bool result;
				if (strPlattformStatus == null || strPlattformStatus.Trim().Length == 0)
				{
					result = false;
				}
				else
				{
					result = (strPlattformStatus[0] == s_strOpened);
				}
				return result;
			}

			/// <summary>
			/// Same test for 'f'.
			/// </summary>
			public static bool istFulfilled(string strPlattformStatus)
			{
				bool result;
				if (strPlattformStatus == null || strPlattformStatus.Trim().Length == 0)
				{
					result = false;
				}
				else
				{
					result = (strPlattformStatus[0] == s_strFulfilled);
				}
				return result;
			}

			/// <summary>
			/// Same test for 'c'.
			/// </summary>
			public static bool istCancelled(string strPlattformStatus)
			{
				bool result;
				if (strPlattformStatus == null || strPlattformStatus.Trim().Length == 0)
				{
					result = false;
				}
				else
				{
					result = (strPlattformStatus[0] == s_strCancelled);
				}
				return result;
			}

			/// <summary>
			/// The switch uses the private constants, so it cannot drift from the properties; an
			/// unknown code gives an empty string.
			/// </summary>
			public static string getText(char cPlattform)
			{
				string result = string.Empty;
				switch (cPlattform)
				{
					case s_strPending:
						result = "wartend";
						break;
					case s_strOpened:
						result = "offen";
						break;
					case s_strFulfilled:
						result = "ausgeliefert";
						break;
					case s_strCancelled:
						result = "storniert";
						break;
				}
				return result;
			}

		}

		/// <summary>
		/// Order origin codes 'b', 'm' and 'e' with the same first-character tests, a short name
		/// per code and a longer description from getInfoText.
		/// </summary>
		public class Origin
		{
			private const char s_strBlocked = 'b';
			private const char s_strMarketplace = 'm';
			private const char s_strExternal = 'e';
			public static char OriginBlocked
			{
				get
				{
					return s_strBlocked;
				}
			}
			public static char OriginMarketplace
			{
				get
				{
					return s_strMarketplace;
				}
			}
			public static char OriginExternal
			{
				get
				{
					return s_strExternal;
				}
			}

			/// <summary>
			/// Null or blank gives false; only the untrimmed first character is compared, here with
			/// 'b'.
			/// </summary>
			public static bool istBlocked(string strOrigin)
			{
				bool result;
				if (strOrigin == null || strOrigin.Trim().Length == 0)
				{
					result = false;
				}
				else
				{
					result = (strOrigin[0] == s_strBlocked);
				}
				return result;
			}

			public static bool istMarketplace(string strOrigin)
			{
				bool result;
				if (strOrigin == null || strOrigin.Trim().Length == 0)
				{
					result = false;
				}
				else
				{
					result = (strOrigin[0] == s_strMarketplace);
				}
				return result;
			}

			public static bool istExternal(string strOrigin)
			{
				bool result;
				if (strOrigin == null || strOrigin.Trim().Length == 0)
				{
					result = false;
				}
				else
				{
					result = (strOrigin[0] == s_strExternal);
				}
				return result;
			}

			public static string getText(char cOrigin)
			{
				string result = string.Empty;
				switch (cOrigin)
				{
					case s_strBlocked:
						result = "Geblockt";
						break;
					case s_strMarketplace:
						result = "Marktplatz";
						break;
					case s_strExternal:
						result = "ExternERP";
						break;
				}
				return result;
			}

			/// <summary>
			/// Switches on the untrimmed first character of the whole string; null, blank or an
			/// unknown code gives an empty string.
			/// </summary>
			public static string getInfoText(string strOrigin)
			{
				string result = string.Empty;
				if (strOrigin != null && strOrigin.Trim().Length > 0)
				{
					switch (strOrigin[0])
					{
						case 'b':
							result = "Abruf manuell in Ihrem garreRel-/Marktplatz-Zugang";
							break;
						case 'm':
							result = "Abruf von garreRel durch HIS::Mailorder";
							break;
						case 'e':
							result = "Erzeugung und Upload zu garreRel durch HIS::Mailorder";
							break;
					}
				}
				return result;
			}
		}

		/// <summary>
		/// Settings of one marketplace connection: keys and base URI sit in ValdeZa.ini in the user
		/// directory, read with GetIni and SetIni, and the flags in application INI section
		/// schuhe_de, read with GetIniApp and SetIniApp. Several flags depend on the API version
		/// parsed from the URI, where "v2" turns on the keys ending in QB2.
		/// </summary>
		public static class SchuheDePlattform
		{

			/// <summary>
			/// -1 means not read yet; the first WaitMilliSec access reads the INI, with 3000 as the
			/// value passed for a missing key.
			/// </summary>
			private static int s_iWaitMilliSec = -1;
			public static int WaitMilliSec
			{
				get
				{
					if (s_iWaitMilliSec < 0)
					{
						// A negative INI value keeps the field below zero, so the INI is then read
						// again on every access.
						s_iWaitMilliSec = MiroRo.MiroRoNET.GetIniApp("schuhe_de", "schuhedewait", 3000);
					}
					return s_iWaitMilliSec;
				}
			}
			/// <summary>
			/// Read and written on every access without caching; a missing key reads as an empty
			/// string.
			/// </summary>
			public static string AccessKey
			{
				get
				{
					return MiroRo.MiroRoNET.GetIni("schuhe_de", "AccessKey", string.Empty, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
				set
				{
					MiroRo.MiroRoNET.SetIni(value, "schuhe_de", "AccessKey", System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
			}
			public static string SecretKey
			{
				get
				{
					return MiroRo.MiroRoNET.GetIni("schuhe_de", "SecretKey", string.Empty, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
				set
				{
					MiroRo.MiroRoNET.SetIni(value, "schuhe_de", "SecretKey", System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
			}
			/// <summary>
			/// Falls back to DefaultBasePath when the Uri key is missing.
			/// </summary>
			public static string BasePath
			{
				get
				{
					return MiroRo.MiroRoNET.GetIni("schuhe_de", "Uri", AI_VersandParam.SchuheDePlattform.DefaultBasePath, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
				set
				{
					MiroRo.MiroRoNET.SetIni(value, "schuhe_de", "Uri", System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
			}

			public static string QualibetVersion
			{
				// Reads BasePath from the INI on every call; AutoStorno, CheckReserved,
				// ZentralerVersand and DefaultParcelID call it each time they are used.
				get { return AI_VersandParam.SchuheDePlattform.getQualibetVersion((string) AI_VersandParam.SchuheDePlattform.BasePath.Clone()); }
			}

			/// <summary>
			/// Returns the last path segment, ignoring one trailing slash, or "v1" when no slash is
			/// found after position 0. Examples: "x/api/v2" and "x/api/v2/" give "v2", while "v2"
			/// or "/v2" give "v1". A null argument throws.
			/// </summary>
			public static string getQualibetVersion(string strBasePath)
			{
				string version = "v1";
				int pos;
				if ((pos = strBasePath.LastIndexOfAny(new char[] { '/' })) > 0)
				{
					if (pos < (strBasePath.Length - 1))
					{
						version = strBasePath.Substring(pos + 1);
					}
					else if ((pos = strBasePath.LastIndexOfAny(new char[] { '/' }, strBasePath.Length - 2)) > 0)
					{
						// Length - pos - 2 drops the trailing slash: for "x/api/v2/" (length 9,
						// previous slash at 5) it takes 2 characters from index 6.
						version = strBasePath.Substring(pos + 1, strBasePath.Length - pos - 2);
					}
				}
				return version;
			}

			/// <summary>
			/// Its last segment parses as "v1" in getQualibetVersion.
			/// </summary>
			public static string DefaultBasePath
			{
				get { return "https://api.qb-schuhe.de/v1"; }
			}

			/// <summary>
			/// Stored as "1" or "0"; a missing key counts as true because 1 is passed as default,
			/// and any other number reads as false.
			/// </summary>
			public static bool BeimRechnungsdruck
			{
				get
				{
					return MiroRo.MiroRoNET.GetIniApp("schuhe_de", "Rechdruck", 1) == 1;
				}
				set
				{
					MiroRo.MiroRoNET.SetIniApp(value ? "1" : "0", "schuhe_de", "Rechdruck");
				}
			}
			public static bool RetourenMelden
			{
				get
				{
					return MiroRo.MiroRoNET.GetIniApp("schuhe_de", "Retouren", 1) == 1;
				}
				set
				{
					MiroRo.MiroRoNET.SetIniApp(value ? "1" : "0", "schuhe_de", "Retouren");
				}
			}
			public static bool RetourenHISBarcode
			{
				get
				{
					return MiroRo.MiroRoNET.GetIniApp("schuhe_de", "HISBarcode", 1) == 1;
				}
				set
				{
					MiroRo.MiroRoNET.SetIniApp(value ? "1" : "0", "schuhe_de", "HISBarcode");
				}
			}
			/// <summary>
			/// True for every version except "v2", where AutoStornoQB2 decides; the setter writes
			/// only under v2, so setting it under another version has no effect.
			/// </summary>
			public static bool AutoStorno
			{
				get
				{
					return QualibetVersion != "v2" || MiroRo.MiroRoNET.GetIniApp("schuhe_de", "AutoStornoQB2", 1) == 1;
				}
				set
				{
					if (QualibetVersion == "v2")
					{
						MiroRo.MiroRoNET.SetIniApp(value ? "1" : "0", "schuhe_de", "AutoStornoQB2");
					}
				}
			}
			/// <summary>
			/// Opposite default: false for every version except "v2", where CheckReservedQB2
			/// (default 1) decides.
			/// </summary>
			public static bool CheckReserved
			{
				get
				{
					return QualibetVersion == "v2" && MiroRo.MiroRoNET.GetIniApp("schuhe_de", "CheckReservedQB2", 1) == 1;
				}
				set
				{
					if (QualibetVersion == "v2")
					{
						MiroRo.MiroRoNET.SetIniApp(value ? "1" : "0", "schuhe_de", "CheckReservedQB2");
					}
				}
			}
			/// <summary>
			/// True outside "v2"; under v2 ZentralerVersandQB2 defaults to 0, i.e. false.
			/// </summary>
			public static bool ZentralerVersand
			{
				get
				{
					return QualibetVersion != "v2" || MiroRo.MiroRoNET.GetIniApp("schuhe_de", "ZentralerVersandQB2", 0) == 1;
				}
				set
				{
					if (QualibetVersion == "v2")
					{
						MiroRo.MiroRoNET.SetIniApp(value ? "1" : "0", "schuhe_de", "ZentralerVersandQB2");
					}
				}
			}

			/// <summary>
			/// 0 outside "v2"; the setter writes "0" if writing the value throws.
			/// </summary>
			public static int DefaultParcelID
			{
				get
				{
					if (QualibetVersion == "v2")
					{
						return MiroRo.MiroRoNET.GetIniApp("schuhe_de", "ParcelID", 0);
					}
					return 0;
				}
				set
				{
					if (QualibetVersion == "v2")
					{
						try
						{
							MiroRo.MiroRoNET.SetIniApp(value.ToString(), "schuhe_de", "ParcelID");
						}
						catch (Exception)
						{
							MiroRo.MiroRoNET.SetIniApp("0", "schuhe_de", "ParcelID");
						}
					}
				}
			}
		}

		/// <summary>
		/// Settings and debug switches of the garreRel API connection. URL and API keys are in
		/// ValdeZa.ini in the user directory, feature flags in application INI section garreRelAPI,
		/// and last-import bookkeeping in section garreRelAPI_LastImport. Debug values are cached
		/// in nullable statics and reloaded when their method is called with bRefresh.
		/// </summary>
		public class garreRelAPIPlattform
		{
			private const AI_VersandParam.PlattformAPI	s_iPlattformAPI = AI_VersandParam.PlattformAPI.garreRel;

			/// <summary>
			/// Null until hatAPIKeyProFirma first reads the INI; it is not reset afterwards.
			/// </summary>
			private static bool? s_bHatAPIKeyProFirma = null;

			/// <summary>
			/// Cache of the resolved API key per shop number, filled by getAPIKeyIShop.
			/// </summary>
			private static SortedList<int, string> s_slistIShopNrAPIKey = null;

			private static int s_iWaitMilliSec = -1;
			/// <summary>
			/// Key prefixes for the two import kinds in garreRelAPI_LastImport, giving keys such as
			/// "Orders_DatumZeit".
			/// </summary>
			private static string s_strLastImportInfos_Art_Orders = "Orders";
			private static string s_strLastImportInfos_Art_LinesReturned = "LinesReturned";

			private static SortedList<string, string> s_slistReturnReasons = null;
			private static SortedList<string, string> s_slistCancellationReasons = null;

			/// <summary>
			/// Null means the garreRelAPI_Debug entry in ValdeZa.ini is read on the next access.
			/// </summary>
			private static bool? s_bWriteDebugLogJSON = null;
			private const string s_strBaseNameDebugLogJSON = "garreRelAPI_JSON";



			/// <summary>
			/// Each API call has an Execute flag and a response file path, both cached; the Debug_
			/// methods below share one pattern.
			/// </summary>
			private static bool? s_bDebug_Execute_patchBookingId = null;
			private static string s_strDebug_ReponseFile_patchBookingId = null;
			private static bool? s_bDebug_Execute_getOrders = null;
			private static string s_strDebug_ReponseFile_getOrders = null;
			private static bool? s_bDebug_Execute_getOrderIdStatus = null;
			private static string s_strDebug_ReponseFile_getOrderIdStatus = null;

			private static bool? s_bDebug_Execute_getLinesCancelled = null;
			private static string s_strDebug_ReponseFile_getLinesCancelled = null;
			
			private static bool? s_bDebug_Execute_getLinesReturned = null;
			private static string s_strDebug_ReponseFile_getLinesReturned = null;

			private static bool? s_bDebug_Execute_shipOrderIdErpStoreId = null;
			private static string s_strDebug_ReponseFile_shipOrderIdErpStoreId = null;

			private static bool? s_bDebug_Execute_getShippingIdDocuments = null;
			private static string s_strDebug_ReponseFile_getShippingIdDocuments = null;

			private static bool? s_bDebug_Execute_getOrderIdShippingData = null;
			private static string s_strDebug_ReponseFile_getOrderIdShippingData = null;

			private static bool? s_bDebug_Execute_getShippingIdTrackingData = null;
			private static string s_strDebug_ReponseFile_getShippingIdTrackingData = null;

			private static bool? s_bDebug_Execute_cancelLineId = null;
			private static string s_strDebug_ReponseFile_cancelLineId = null;

			private static bool? m_bDebug_Execute_returnLineId = null;
			private static string m_strDebug_ReponseFile_returnLineId = null;

			private static bool? m_bDebug_Execute_uploadInvoiceOrderId = null;
			private static string m_strDebug_ReponseFile_uploadInvoiceOrderId = null;

			public static AI_VersandParam.PlattformAPI PlattformAPI
			{
				get
				{
					return AI_VersandParam.PlattformAPI.garreRel;
				}
			}

			public static bool hatAPIKeyProFirma
			{
				get
				{
					if (!AI_VersandParam.garreRelAPIPlattform.s_bHatAPIKeyProFirma.HasValue)
					{
						// Any value above 0 turns per-company keys on; the result is kept for the
						// rest of the process.
						AI_VersandParam.garreRelAPIPlattform.s_bHatAPIKeyProFirma = new bool?(MiroRo.MiroRoNET.GetIniApp("garreRelAPI", "APIKeyProFirma", 0) > 0);
					}
					return AI_VersandParam.garreRelAPIPlattform.s_bHatAPIKeyProFirma.Value;
				}
			}

			public static string URL
			{
				get
				{
					return MiroRo.MiroRoNET.GetIni("garreRelAPI", "URL", AI_VersandParam.garreRelAPIPlattform.DefaultURL, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
				set
				{
					MiroRo.MiroRoNET.SetIni(value, "garreRelAPI", "URL", System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
			}
			/// <summary>
			/// With per-company keys on and a company given, reads APIKey_Firma_&lt;company&gt; and
			/// falls back to the plain APIKey when that entry is empty; otherwise reads APIKey
			/// directly. Example: company "01" tries APIKey_Firma_01 first.
			/// </summary>
			public static string getAPIKey(string strFirma = "")
			{
				string strNameStandard = "APIKey";
				string strName = strNameStandard;
				if (AI_VersandParam.garreRelAPIPlattform.hatAPIKeyProFirma && strFirma != string.Empty)
				{
					strName = string.Format("APIKey_Firma_{0}", strFirma);
				}
				string strAPIKey = MiroRo.MiroRoNET.GetIni("garreRelAPI", strName, string.Empty, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				// The names differ only when a company-specific name was built, so the fallback
				// read happens at most once.
				if (strAPIKey == string.Empty && strNameStandard != strName)
				{
					strAPIKey = MiroRo.MiroRoNET.GetIni("garreRelAPI", strNameStandard, string.Empty, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
				return strAPIKey;
			}

			/// <summary>
			/// Resolves and caches the key for a shop: first the general key, then, for shop
			/// numbers above 0 with per-company keys on, the key of the company of the shop's
			/// branch. bRefresh drops the cached entry so it is resolved again.
			/// </summary>
			public static string getAPIKeyIShop(int iIShopNr, bool bRefresh = false)
			{
				if (AI_VersandParam.garreRelAPIPlattform.s_slistIShopNrAPIKey == null)
				{
					AI_VersandParam.garreRelAPIPlattform.s_slistIShopNrAPIKey = new SortedList<int, string>();
				}
				if (bRefresh && AI_VersandParam.garreRelAPIPlattform.s_slistIShopNrAPIKey.ContainsKey(iIShopNr))
				{
					AI_VersandParam.garreRelAPIPlattform.s_slistIShopNrAPIKey.Remove(iIShopNr);
				}
				if (!AI_VersandParam.garreRelAPIPlattform.s_slistIShopNrAPIKey.ContainsKey(iIShopNr))
				{
					// The general key is stored first, so the entry exists even when shop, branch
					// or company lookup yields nothing.
					AI_VersandParam.garreRelAPIPlattform.s_slistIShopNrAPIKey.Add(iIShopNr, AI_VersandParam.garreRelAPIPlattform.getAPIKey("").Trim());
					if (iIShopNr > 0 && AI_VersandParam.garreRelAPIPlattform.hatAPIKeyProFirma)
					{
						using (AI_DrareFen ishop = AI_DrareFen.getObject(iIShopNr))
						{
							// An invalid shop, a blank branch or a blank company keeps the general
							// key.
							if (ishop.istGueltig())
							{
								string strFiliale = ishop.getFiliale().Trim();
								if (strFiliale.Length > 0)
								{
									using (MiroRo.Basisdaten.AI_Filiale filiale = MiroRo.Basisdaten.AI_Filiale.getObject(strFiliale))
									{
										string firma = filiale.getFirma().Trim();
										if (firma.Length > 0)
										{
											AI_VersandParam.garreRelAPIPlattform.s_slistIShopNrAPIKey[iIShopNr] = AI_VersandParam.garreRelAPIPlattform.getAPIKey(firma).Trim();
										}
									}
								}
							}
						}
					}
				}
				return AI_VersandParam.garreRelAPIPlattform.s_slistIShopNrAPIKey[iIShopNr];
			}

			/// <summary>
			/// Uses the same naming as getAPIKey: without per-company keys the company argument is
			/// ignored and the plain APIKey is written. Entries already cached by getAPIKeyIShop
			/// stay as they were.
			/// </summary>
			public static void setAPIKey(string strAPIKey, string strFirma = "")
			{
				string strName = "APIKey";
				if (AI_VersandParam.garreRelAPIPlattform.hatAPIKeyProFirma && strFirma != string.Empty)
				{
					strName = string.Format("APIKey_Firma_{0}", strFirma);
				}
				MiroRo.MiroRoNET.SetIni(strAPIKey, "garreRelAPI", strName, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
			}
			public static string DefaultURL
			{
				get { return "https://api.app.garrerel.io/erp/v1"; }
			}

			/// <summary>
			/// The flags below read "1" as true, use the given default for a missing key and read
			/// any other number as false; setters write "1" or "0".
			/// </summary>
			public static bool VSPapiereBeimRechnungsdruck
			{
				get
				{
					return MiroRo.MiroRoNET.GetIniApp("garreRelAPI", "VSPapiereBeimRechnungsdruck", 1) == 1;
				}
				set
				{
					MiroRo.MiroRoNET.SetIniApp(value ? "1" : "0", "garreRelAPI", "VSPapiereBeimRechnungsdruck");
				}
			}
			public static bool CheckVSPapiereVorRechnungsdruck
			{
				get
				{
					return MiroRo.MiroRoNET.GetIniApp("garreRelAPI", "CheckVSPapiereVorRechnungsdruck", 1) == 1;
				}
				set
				{
					MiroRo.MiroRoNET.SetIniApp(value ? "1" : "0", "garreRelAPI", "CheckVSPapiereVorRechnungsdruck");
				}
			}
			public static bool RetourenMelden
			{
				get
				{
					return MiroRo.MiroRoNET.GetIniApp("garreRelAPI", "RetourenMelden", 1) == 1;
				}
				set
				{
					MiroRo.MiroRoNET.SetIniApp(value ? "1" : "0", "garreRelAPI", "RetourenMelden");
				}
			}
			public static bool AutoStorno
			{
				get
				{
					return MiroRo.MiroRoNET.GetIniApp("garreRelAPI", "AutoStorno", 1) == 1;
				}
				set
				{
					MiroRo.MiroRoNET.SetIniApp(value ? "1" : "0", "garreRelAPI", "AutoStorno");
				}
			}
			public static bool StornierungenMelden
			{
				get
				{
					return MiroRo.MiroRoNET.GetIniApp("garreRelAPI", "StornierungenMelden", 1) == 1;
				}
				set
				{
					MiroRo.MiroRoNET.SetIniApp(value ? "1" : "0", "garreRelAPI", "StornierungenMelden");
				}
			}
			public static bool RetourenHISBarcode
			{
				get
				{
					return MiroRo.MiroRoNET.GetIniApp("garreRelAPI", "RetourenHISBarcode", 1) == 1;
				}
				set
				{
					MiroRo.MiroRoNET.SetIniApp(value ? "1" : "0", "garreRelAPI", "RetourenHISBarcode");
				}
			}
			public static bool ZentralerVersand
			{
				get
				{
					// Defaults to 0, so central shipping is off unless configured.
					return MiroRo.MiroRoNET.GetIniApp("garreRelAPI", "ZentralerVersand", 0) == 1;
				}
				set
				{
					MiroRo.MiroRoNET.SetIniApp(value ? "1" : "0", "garreRelAPI", "ZentralerVersand");
				}
			}
			public static bool RechnungUploadBeiErstdruck
			{
				get
				{
					return MiroRo.MiroRoNET.GetIniApp("garreRelAPI", "RechnungUploadBeiErstdruck", 1) == 1;
				}
				set
				{
					MiroRo.MiroRoNET.SetIniApp(value ? "1" : "0", "garreRelAPI", "RechnungUploadBeiErstdruck");
				}
			}
			public static bool RetourenAbrufen
			{
				get
				{
					return MiroRo.MiroRoNET.GetIniApp("garreRelAPI", "RetourenAbrufen", 1) == 1;
				}
				set
				{
					MiroRo.MiroRoNET.SetIniApp(value ? "1" : "0", "garreRelAPI", "RetourenAbrufen");
				}
			}

			/// <summary>
			/// Read once with 3000 as default; a negative INI value is read again on each access.
			/// </summary>
			public static int WaitMilliSec
			{
				get
				{
					if (s_iWaitMilliSec < 0)
					{
						s_iWaitMilliSec = MiroRo.MiroRoNET.GetIniApp("garreRelAPI", "WaitMilliSec", 3000);
					}
					return s_iWaitMilliSec;
				}
			}

			/// <summary>
			/// Stores the time as yyyyMMddHHmmss, the 14-character form getLastImportInfos parses
			/// back.
			/// </summary>
			private static void setLastImportInfos_DatumZeit(string strArt, DateTime dtDatumZeit)
			{
				MiroRo.MiroRoNET.SetIniApp(dtDatumZeit.ToString("yyyyMMddHHmmss"), "garreRelAPI_LastImport", strArt + "_DatumZeit");
			}

			/// <summary>
			/// Stores each map of order ID to booking IDs as compact JSON, or an empty string when
			/// the map is null, so an older list does not survive a run without one.
			/// </summary>
			private static void setLastImportInfos_FehlerOrderIdBookingIds(string strArt, SortedList<long, List<long>> slistOrderIdBookingIds_Fehler, SortedList<long, List<long>> slistOrderIdBookingIds_StatusUnbekannt)
			{
				if (slistOrderIdBookingIds_Fehler != null)
				{
					// Newtonsoft writes the long keys as JSON property names, e.g. {"1001":[5,6]}.
					string value = Newtonsoft.Json.JsonConvert.SerializeObject(slistOrderIdBookingIds_Fehler, Newtonsoft.Json.Formatting.None);
					MiroRo.MiroRoNET.SetIniApp(value, "garreRelAPI_LastImport", strArt + "_OrderIdBookingIds_Fehler");
				}
				else
				{
					MiroRo.MiroRoNET.SetIniApp("", "garreRelAPI_LastImport", strArt + "_OrderIdBookingIds_Fehler");
				}
				if (slistOrderIdBookingIds_StatusUnbekannt != null)
				{
					string value2 = Newtonsoft.Json.JsonConvert.SerializeObject(slistOrderIdBookingIds_StatusUnbekannt, Newtonsoft.Json.Formatting.None);
					MiroRo.MiroRoNET.SetIniApp(value2, "garreRelAPI_LastImport", strArt + "_OrderIdBookingIds_StatusUnbekannt");
					return;
				}
				MiroRo.MiroRoNET.SetIniApp("", "garreRelAPI_LastImport", strArt + "_OrderIdBookingIds_StatusUnbekannt");
			}

			/// <summary>
			/// Writes the time first, then both lists.
			/// </summary>
			private static void setLastImportInfos(string strArt, DateTime dtDatumZeit, SortedList<long, List<long>> slistOrderIdBookingIds_Fehler, SortedList<long, List<long>> slistOrderIdBookingIds_StatusUnbekannt)
			{
				AI_VersandParam.garreRelAPIPlattform.setLastImportInfos_DatumZeit(strArt, dtDatumZeit);
				AI_VersandParam.garreRelAPIPlattform.setLastImportInfos_FehlerOrderIdBookingIds(strArt, slistOrderIdBookingIds_Fehler, slistOrderIdBookingIds_StatusUnbekannt);
			}

			public static void setLastImportInfos_Orders(DateTime dtDatumZeit, SortedList<long, List<long>> slistOrderIdBookingId_Fehler, SortedList<long, List<long>> slistOrderIdBookingId_StatusUnbekannt)
			{
				AI_VersandParam.garreRelAPIPlattform.setLastImportInfos(AI_VersandParam.garreRelAPIPlattform.s_strLastImportInfos_Art_Orders, dtDatumZeit, slistOrderIdBookingId_Fehler, slistOrderIdBookingId_StatusUnbekannt);
			}

			public static void setLastImportInfos_LinesReturned(DateTime dtDatumZeit, SortedList<long, List<long>> slistOrderIdBookingId_Fehler, SortedList<long, List<long>> slistOrderIdBookingId_StatusUnbekannt)
			{
				AI_VersandParam.garreRelAPIPlattform.setLastImportInfos(AI_VersandParam.garreRelAPIPlattform.s_strLastImportInfos_Art_LinesReturned, dtDatumZeit, slistOrderIdBookingId_Fehler, slistOrderIdBookingId_StatusUnbekannt);
			}

			private static string getLastImportInfos_DatumZeit(string strArt)
			{
				return MiroRo.MiroRoNET.GetIniApp("garreRelAPI_LastImport", strArt + "_DatumZeit", "");
			}

			private static string getLastImportInfos_OrderIdBookingIds_Fehler(string strArt)
			{
				return MiroRo.MiroRoNET.GetIniApp("garreRelAPI_LastImport", strArt + "_OrderIdBookingIds_Fehler", "");
			}

			private static string getLastImportInfos_OrderIdBookingIds_StatusUnbekannt(string strArt)
			{
				return MiroRo.MiroRoNET.GetIniApp("garreRelAPI_LastImport", strArt + "_OrderIdBookingIds_StatusUnbekannt", "");
			}

			/// <summary>
			/// Reads back what setLastImportInfos stored: a missing or malformed time gives
			/// DateTime.MinValue, and each list stays null unless its text starts with '{', ends
			/// with '}' and deserialises.
			/// </summary>
			private static void getLastImportInfos(string strArt, out DateTime dtDatumZeit, out SortedList<long, List<long>> slistOrderIdBookingIds_Fehler, out SortedList<long, List<long>> slistOrderIdBookingIds_StatusUnbekannt)
			{
				dtDatumZeit = DateTime.MinValue;
				slistOrderIdBookingIds_Fehler = null;
				slistOrderIdBookingIds_StatusUnbekannt = null;
				string strWert = AI_VersandParam.garreRelAPIPlattform.getLastImportInfos_DatumZeit(strArt);
				// The 14 characters split into year (4) and month, day, hour, minute and second (2
				// each); a part out of range makes the DateTime constructor throw, and the catch
				// keeps MinValue.
				if (strWert.Length == 14)
				{
					try
					{
						int year = Convert.ToInt32(strWert.Substring(0, 4));
						int month = Convert.ToInt32(strWert.Substring(4, 2));
						int day = Convert.ToInt32(strWert.Substring(6, 2));
						int hour = Convert.ToInt32(strWert.Substring(8, 2));
						int minute = Convert.ToInt32(strWert.Substring(10, 2));
						int second = Convert.ToInt32(strWert.Substring(12, 2));
						dtDatumZeit = new DateTime(year, month, day, hour, minute, second);
					}
					catch
					{
						dtDatumZeit = DateTime.MinValue;
					}
				}
				strWert = AI_VersandParam.garreRelAPIPlattform.getLastImportInfos_OrderIdBookingIds_Fehler(strArt);
				// An empty map stored as "{}" passes this check and comes back as an empty list,
				// not null.
				if (strWert != string.Empty && strWert.StartsWith("{") && strWert.EndsWith("}"))
				{
					try
					{
						slistOrderIdBookingIds_Fehler = Newtonsoft.Json.JsonConvert.DeserializeObject<SortedList<long, List<long>>>(strWert);
					}
					catch
					{
						slistOrderIdBookingIds_Fehler = null;
					}
				}
				strWert = AI_VersandParam.garreRelAPIPlattform.getLastImportInfos_OrderIdBookingIds_StatusUnbekannt(strArt);
				if (strWert != string.Empty && strWert.StartsWith("{") && strWert.EndsWith("}"))
				{
					try
					{
						slistOrderIdBookingIds_StatusUnbekannt = Newtonsoft.Json.JsonConvert.DeserializeObject<SortedList<long, List<long>>>(strWert);
					}
					catch
					{
						slistOrderIdBookingIds_StatusUnbekannt = null;
					}
				}
			}
			public static void getLastImportInfos_Orders(out DateTime dtDatumZeit, out SortedList<long, List<long>> slistOrderIdBookingIds_Fehler, out SortedList<long, List<long>> slistOrderIdBookingIds_StatusUnbekannt)
			{
				AI_VersandParam.garreRelAPIPlattform.getLastImportInfos(AI_VersandParam.garreRelAPIPlattform.s_strLastImportInfos_Art_Orders, out dtDatumZeit, out slistOrderIdBookingIds_Fehler, out slistOrderIdBookingIds_StatusUnbekannt);
			}
			public static void getLastImportInfos_LinesReturned(out DateTime dtDatumZeit, out SortedList<long, List<long>> slistOrderIdBookingIds_Fehler, out SortedList<long, List<long>> slistOrderIdBookingIds_StatusUnbekannt)
			{
				AI_VersandParam.garreRelAPIPlattform.getLastImportInfos(AI_VersandParam.garreRelAPIPlattform.s_strLastImportInfos_Art_LinesReturned, out dtDatumZeit, out slistOrderIdBookingIds_Fehler, out slistOrderIdBookingIds_StatusUnbekannt);
			}
			/// <summary>
			/// Gibt es überhaupt Fehler beim letzten Import von Orders? 
			/// </summary>
			public static bool getLastImportHatOrders_Fehler()
			{
				// A length above 2 tells real content from "" and "{}", so an empty map counts as
				// no errors without parsing the JSON.
				return AI_VersandParam.garreRelAPIPlattform.getLastImportInfos_OrderIdBookingIds_Fehler(AI_VersandParam.garreRelAPIPlattform.s_strLastImportInfos_Art_Orders).Length > 2;
			}
			/// <summary>
			/// Gibt es überhaupt Fehler beim letzten Import von OrdersStatusUnbekannt? 
			/// </summary>
			public static bool getLastImportHatOrders_StatusUnbekannt()
			{
				return AI_VersandParam.garreRelAPIPlattform.getLastImportInfos_OrderIdBookingIds_StatusUnbekannt(AI_VersandParam.garreRelAPIPlattform.s_strLastImportInfos_Art_Orders).Length > 2;
			}

			/// <summary>
			/// Gibt es überhaupt Fehler beim letzten Import von LinesReturned? 
			/// </summary>
			public static bool getLastImportHatLinesReturned_Fehler()
			{
				return AI_VersandParam.garreRelAPIPlattform.getLastImportInfos_OrderIdBookingIds_Fehler(AI_VersandParam.garreRelAPIPlattform.s_strLastImportInfos_Art_LinesReturned).Length > 2;
			}
			/// <summary>
			/// Gibt es überhaupt Fehler beim letzten Import von LinesReturned? 
			/// </summary>
			public static bool getLastImportHatLinesReturned_StatusUnbekannt()
			{
				return AI_VersandParam.garreRelAPIPlattform.getLastImportInfos_OrderIdBookingIds_StatusUnbekannt(AI_VersandParam.garreRelAPIPlattform.s_strLastImportInfos_Art_LinesReturned).Length > 2;
			}

			/// <summary>
			/// Loaded once: asks the API through AI_VersandBestellungCS for the "DE" reasons and,
			/// if that fails or returns none, uses PelbeZo.Model.CancellationReasons as both key
			/// and text. A failed API call therefore leaves the fallback cached for the rest of the
			/// process.
			/// </summary>
			public static SortedList<string, string> CancellationReasons(string strSprache = "DE")
			{
				if (s_slistCancellationReasons == null)
				{
					SortedList<string, string> slistCancellationReasons_IsohubDoku = null;
					string strError = "";
					if (AI_VersandBestellungCS.garreRelAPI_getCancellationReasons("DE", out slistCancellationReasons_IsohubDoku, out strError) && slistCancellationReasons_IsohubDoku != null && slistCancellationReasons_IsohubDoku.Count > 0)
					{
						s_slistCancellationReasons = slistCancellationReasons_IsohubDoku;
					}
					else
					{
						s_slistCancellationReasons = new SortedList<string, string>();
						foreach (string cancelReason in PelbeZo.Model.CancellationReasons.CancellationReasonsList)
						{
							// Add throws if the fallback list holds the same reason twice.
							s_slistCancellationReasons.Add(cancelReason, cancelReason);
						}
					}
				}
				return s_slistCancellationReasons;
			}

			/// <summary>
			/// Same load-once logic as CancellationReasons, with the API return reasons and
			/// PelbeZo.Model.ReturnReasons as fallback.
			/// </summary>
			public static SortedList<string, string> ReturnReasons(string strSprache = "DE")
			{
				if (s_slistReturnReasons == null)
				{
					SortedList<string, string> slistReturnReasons_IsohubDoku = null;
					string strError = "";
					if (AI_VersandBestellungCS.garreRelAPI_getReturnReasons("DE", out slistReturnReasons_IsohubDoku, out strError) && slistReturnReasons_IsohubDoku != null && slistReturnReasons_IsohubDoku.Count > 0)
					{
						s_slistReturnReasons = slistReturnReasons_IsohubDoku;
					}
					else
					{
						s_slistReturnReasons = new SortedList<string, string>();
						foreach (string returnReason in PelbeZo.Model.ReturnReasons.ReturnReasonsList)
						{
							s_slistReturnReasons.Add(returnReason, returnReason);
						}
					}
				}
				return s_slistReturnReasons;
			}

			/// <summary>
			/// Cached flag from ValdeZa.ini, on (1) when the key is missing; bRefresh clears the
			/// cache first.
			/// </summary>
			public static bool WriteDebugLogJSON(bool bRefresh = false)
			{
				if (bRefresh)
				{
					s_bWriteDebugLogJSON = null;
				}
				if (!s_bWriteDebugLogJSON.HasValue)
				{
					s_bWriteDebugLogJSON = new bool?(MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "WriteDebugLogJSON", 1, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")) == 1);
				}
				return s_bWriteDebugLogJSON.Value;
			}
			public static string BaseNameDebugLogJSON
			{
				get
				{
					return AI_VersandParam.garreRelAPIPlattform.s_strBaseNameDebugLogJSON;
				}
			}

			/// <summary>
			/// Execute flag for one API call, on by default; every Debug_Execute_ method below
			/// works the same way with its own key and field.
			/// </summary>
			public static bool Debug_Execute_patchBookingId(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_patchBookingId = null;
				}
				if (!AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_patchBookingId.HasValue)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_patchBookingId = new bool?(MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "Execute_patchBookingId", 1, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")) == 1);
				}
				return AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_patchBookingId.Value;
			}
			public static string Debug_ReponseFile_patchBookingId(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_patchBookingId = null;
				}
				if (AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_patchBookingId == null)
				{
					// getDebugDatei("xxx") is called only for its directory; GetDirectoryName
					// drops the file name and the default path ends in a .prt file named after the
					// call.
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_patchBookingId = MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "ReponseFile_patchBookingId", System.IO.Path.Combine(System.IO.Path.GetDirectoryName(AI_VersandBestellungCS.getDebugDatei("xxx")), "garreRelAPI_ReponseFile_patchBookingId.prt"), System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
				return AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_patchBookingId;
			}

			public static bool Debug_Execute_getOrders(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getOrders = null;
				}
				if (!AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getOrders.HasValue)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getOrders = new bool?(MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "Execute_getOrders", 1, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")) == 1);
				}
				return AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getOrders.Value;
			}
			public static string Debug_ReponseFile_getOrders(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getOrders = null;
				}
				if (AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getOrders == null)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getOrders = MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "ReponseFile_getOrders", System.IO.Path.Combine(System.IO.Path.GetDirectoryName(AI_VersandBestellungCS.getDebugDatei("xxx")), "garreRelAPI_ReponseFile_getOrders.prt"), System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
				return AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getOrders;
			}

			public static bool Debug_Execute_getOrderIdStatus(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getOrderIdStatus = null;
				}
				if (!AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getOrderIdStatus.HasValue)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getOrderIdStatus = new bool?(MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "Execute_getOrderIdStatus", 1, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")) == 1);
				}
				return AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getOrderIdStatus.Value;
			}
			public static string Debug_ReponseFile_getOrderIdStatus(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getOrderIdStatus = null;
				}
				if (AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getOrderIdStatus == null)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getOrderIdStatus = MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "ReponseFile_getOrderIdStatus", System.IO.Path.Combine(System.IO.Path.GetDirectoryName(AI_VersandBestellungCS.getDebugDatei("xxx")), "garreRelAPI_ReponseFile_getOrderIdStatus.prt"), System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
				return AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getOrderIdStatus;
			}

			public static bool Debug_Execute_getLinesCancelled(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getLinesCancelled = null;
				}
				if (!AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getLinesCancelled.HasValue)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getLinesCancelled = new bool?(MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "Execute_getLinesCancelled", 1, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")) == 1);
				}
				return AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getLinesCancelled.Value;
			}
			public static string Debug_ReponseFile_getLinesCancelled(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getLinesCancelled = null;
				}
				if (AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getLinesCancelled == null)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getLinesCancelled = MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "ReponseFile_getLinesCancelled", System.IO.Path.Combine(System.IO.Path.GetDirectoryName(AI_VersandBestellungCS.getDebugDatei("xxx")), "garreRelAPI_ReponseFile_getLinesCancelled.prt"), System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
				return AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getLinesCancelled;
			}

			public static bool Debug_Execute_getLinesReturned(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getLinesReturned = null;
				}
				if (!AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getLinesReturned.HasValue)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getLinesReturned = new bool?(MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "Execute_getLinesReturned", 1, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")) == 1);
				}
				return AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getLinesReturned.Value;
			}
			public static string Debug_ReponseFile_getLinesReturned(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getLinesReturned = null;
				}
				if (AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getLinesReturned == null)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getLinesReturned = MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "ReponseFile_getLinesReturned", System.IO.Path.Combine(System.IO.Path.GetDirectoryName(AI_VersandBestellungCS.getDebugDatei("xxx")), "garreRelAPI_ReponseFile_getLinesReturned.prt"), System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
				return AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getLinesReturned;
			}

			public static bool Debug_Execute_shipOrderIdErpStoreId(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_shipOrderIdErpStoreId = null;
				}
				if (!AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_shipOrderIdErpStoreId.HasValue)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_shipOrderIdErpStoreId = new bool?(MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "Execute_shipOrderIdErpStoreId", 1, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")) == 1);
				}
				return AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_shipOrderIdErpStoreId.Value;
			}
			public static string Debug_ReponseFile_shipOrderIdErpStoreId(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_shipOrderIdErpStoreId = null;
				}
				if (AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_shipOrderIdErpStoreId == null)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_shipOrderIdErpStoreId = MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "ReponseFile_shipOrderIdErpStoreId", System.IO.Path.Combine(System.IO.Path.GetDirectoryName(AI_VersandBestellungCS.getDebugDatei("xxx")), "garreRelAPI_ReponseFile_shipOrderIdErpStoreId.prt"), System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
				return AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_shipOrderIdErpStoreId;
			}

			public static bool Debug_Execute_getShippingIdDocuments(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getShippingIdDocuments = null;
				}
				if (!AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getShippingIdDocuments.HasValue)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getShippingIdDocuments = new bool?(MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "Execute_getShippingIdDocuments", 1, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")) == 1);
				}
				return AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getShippingIdDocuments.Value;
			}
			public static string Debug_ReponseFile_getShippingIdDocuments(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getShippingIdDocuments = null;
				}
				if (AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getShippingIdDocuments == null)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getShippingIdDocuments = MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "ReponseFile_getShippingIdDocuments", System.IO.Path.Combine(System.IO.Path.GetDirectoryName(AI_VersandBestellungCS.getDebugDatei("xxx")), "garreRelAPI_ReponseFile_getShippingIdDocuments.prt"), System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
				return AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getShippingIdDocuments;
			}

			public static bool Debug_Execute_getOrderIdShippingData(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getOrderIdShippingData = null;
				}
				if (!AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getOrderIdShippingData.HasValue)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getOrderIdShippingData = new bool?(MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "Execute_getOrderIdShippingData", 1, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")) == 1);
				}
				return AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getOrderIdShippingData.Value;
			}
			public static string Debug_ReponseFile_getOrderIdShippingData(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getOrderIdShippingData = null;
				}
				if (AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getOrderIdShippingData == null)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getOrderIdShippingData = MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "ReponseFile_getOrderIdShippingData", System.IO.Path.Combine(System.IO.Path.GetDirectoryName(AI_VersandBestellungCS.getDebugDatei("xxx")), "garreRelAPI_ReponseFile_getOrderIdShippingData.prt"), System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
				return AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getOrderIdShippingData;
			}

			public static bool Debug_Execute_getShippingIdTrackingData(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getShippingIdTrackingData = null;
				}
				if (!AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getShippingIdTrackingData.HasValue)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getShippingIdTrackingData = new bool?(MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "Execute_getShippingIdTrackingData", 1, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")) == 1);
				}
				return AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_getShippingIdTrackingData.Value;
			}
			public static string Debug_ReponseFile_getShippingIdTrackingData(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getShippingIdTrackingData = null;
				}
				if (AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getShippingIdTrackingData == null)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getShippingIdTrackingData = MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "ReponseFile_getShippingIdTrackingData", System.IO.Path.Combine(System.IO.Path.GetDirectoryName(AI_VersandBestellungCS.getDebugDatei("xxx")), "garreRelAPI_ReponseFile_getShippingIdTrackingData.prt"), System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
				return AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_getShippingIdTrackingData;
			}

			public static bool Debug_Execute_cancelLineId(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_cancelLineId = null;
				}
				if (!AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_cancelLineId.HasValue)
				{
					AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_cancelLineId = new bool?(MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "Execute_cancelLineId", 1, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")) == 1);
				}
				return AI_VersandParam.garreRelAPIPlattform.s_bDebug_Execute_cancelLineId.Value;
			}
			public static string Debug_ReponseFile_cancelLineId(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_cancelLineId = null;
				}
				if (AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_cancelLineId == null)
				{
					AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_cancelLineId = MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "ReponseFile_cancelLineId", System.IO.Path.Combine(System.IO.Path.GetDirectoryName(AI_VersandBestellungCS.getDebugDatei("xxx")), "garreRelAPI_ReponseFile_cancelLineId.prt"), System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
				return AI_VersandParam.garreRelAPIPlattform.s_strDebug_ReponseFile_cancelLineId;
			}

			/// <summary>
			/// Same pattern; these backing fields carry an m_ prefix but are static like the
			/// others, so one value serves the whole process.
			/// </summary>
			public static bool Debug_Execute_returnLineId(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.m_bDebug_Execute_returnLineId = null;
				}
				if (!AI_VersandParam.garreRelAPIPlattform.m_bDebug_Execute_returnLineId.HasValue)
				{
					AI_VersandParam.garreRelAPIPlattform.m_bDebug_Execute_returnLineId = new bool?(MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "Execute_returnLineId", 1, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")) == 1);
				}
				return AI_VersandParam.garreRelAPIPlattform.m_bDebug_Execute_returnLineId.Value;
			}
			public static string Debug_ReponseFile_returnLineId(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.m_strDebug_ReponseFile_returnLineId = null;
				}
				if (AI_VersandParam.garreRelAPIPlattform.m_strDebug_ReponseFile_returnLineId == null)
				{
					AI_VersandParam.garreRelAPIPlattform.m_strDebug_ReponseFile_returnLineId = MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "ReponseFile_returnLineId", System.IO.Path.Combine(System.IO.Path.GetDirectoryName(AI_VersandBestellungCS.getDebugDatei("xxx")), "garreRelAPI_ReponseFile_returnLineId.prt"), System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
				return AI_VersandParam.garreRelAPIPlattform.m_strDebug_ReponseFile_returnLineId;
			}

			public static bool Debug_Execute_uploadInvoiceOrderId(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.m_bDebug_Execute_uploadInvoiceOrderId = null;
				}
				if (!AI_VersandParam.garreRelAPIPlattform.m_bDebug_Execute_uploadInvoiceOrderId.HasValue)
				{
					AI_VersandParam.garreRelAPIPlattform.m_bDebug_Execute_uploadInvoiceOrderId = new bool?(MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "Execute_uploadInvoiceOrderId", 1, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")) == 1);
				}
				return AI_VersandParam.garreRelAPIPlattform.m_bDebug_Execute_uploadInvoiceOrderId.Value;
			}
			public static string Debug_ReponseFile_uploadInvoiceOrderId(bool bRefresh = false)
			{
				if (bRefresh)
				{
					AI_VersandParam.garreRelAPIPlattform.m_strDebug_ReponseFile_uploadInvoiceOrderId = null;
				}
				if (AI_VersandParam.garreRelAPIPlattform.m_strDebug_ReponseFile_uploadInvoiceOrderId == null)
				{
					AI_VersandParam.garreRelAPIPlattform.m_strDebug_ReponseFile_uploadInvoiceOrderId = MiroRo.MiroRoNET.GetIni("garreRelAPI_Debug", "ReponseFile_uploadInvoiceOrderId", System.IO.Path.Combine(System.IO.Path.GetDirectoryName(AI_VersandBestellungCS.getDebugDatei("xxx")), "garreRelAPI_ReponseFile_uploadInvoiceOrderId.prt"), System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
				}
				return AI_VersandParam.garreRelAPIPlattform.m_strDebug_ReponseFile_uploadInvoiceOrderId;
			}
		}

		/// <summary>
		/// Cached integer settings in section DZV of ValdeZa.ini; -1 in a field means not read yet.
		/// Setters ignore negative values and update the cache only when SetIni reports success.
		/// </summary>
		public class DZV
		{
			private static int s_iModus	= -1;
			public static int Modus
			{
				get
				{
					if (s_iModus < 0)
					{
						s_iModus = MiroRo.MiroRoNET.GetIni("DZV", "Mode", 0, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
					}
					return s_iModus;
				}
				set
				{
					// A failed write leaves the cached value as it was, so the getter keeps
					// returning the old mode.
					if (value >= 0 && MiroRo.MiroRoNET.SetIni(value.ToString(), "DZV", "Mode", System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")))
					{
						s_iModus = value;
					}
				}
			}
			/// <summary>
			/// Fixed numbers 2, 3 and 4 exposed as properties, not read from the INI.
			/// </summary>
			public static int ModusTypRechnung
			{
				get
				{
					return 2;
				}
			}
			public static int ModusTypBestellungDezentral
			{
				get
				{
					return 3;
				}
			}
			public static int ModusTypBestellungZentral
			{
				get
				{
					return 4;
				}
			}

			private static int s_iRechnungVersenden = -1;
			public static int RechnungVersenden
			{
				get
				{
					if (s_iRechnungVersenden < 0)
					{
						s_iRechnungVersenden = MiroRo.MiroRoNET.GetIni("DZV", "RechnungVersenden", 0, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
					}
					return s_iRechnungVersenden;
				}
				set
				{
					if (value >= 0 && MiroRo.MiroRoNET.SetIni(value.ToString(), "DZV", "RechnungVersenden", System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")))
					{
						s_iRechnungVersenden = value;
					}
				}
			}

			private static int s_iLieferscheinVersenden = -1;
			public static int LieferscheinVersenden
			{
				get
				{
					if (s_iLieferscheinVersenden < 0)
					{
						s_iLieferscheinVersenden = MiroRo.MiroRoNET.GetIni("DZV", "LieferscheinVersenden", 0, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
					}
					return s_iLieferscheinVersenden;
				}
				set
				{
					if (value >= 0 && MiroRo.MiroRoNET.SetIni(value.ToString(), "DZV", "LieferscheinVersenden", System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")))
					{
						s_iLieferscheinVersenden = value;
					}
				}
			}

			private static int s_iLabelVersenden = -1;
			public static int LabelVersenden
			{
				get
				{
					if (s_iLabelVersenden < 0)
					{
						// Defaults to 1, unlike RechnungVersenden and LieferscheinVersenden, which
						// default to 0.
						s_iLabelVersenden = MiroRo.MiroRoNET.GetIni("DZV", "LabelVersenden", 1, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
					}
					return s_iLabelVersenden;
				}
				set
				{
					if (value >= 0 && MiroRo.MiroRoNET.SetIni(value.ToString(), "DZV", "LabelVersenden", System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")))
					{
						s_iLabelVersenden = value;
					}
				}
			}

			private static int s_iPosAusgeliefertAuto = -1;
			public static int PosAusgeliefertAuto
			{
				get
				{
					if (s_iPosAusgeliefertAuto < 0)
					{
						s_iPosAusgeliefertAuto = MiroRo.MiroRoNET.GetIni("DZV", "PosAusgeliefertAuto", 1, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini"));
					}
					return s_iPosAusgeliefertAuto;
				}
				set
				{
					if (value >= 0 && MiroRo.MiroRoNET.SetIni(value.ToString(), "DZV", "PosAusgeliefertAuto", System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "ValdeZa.ini")))
					{
						s_iPosAusgeliefertAuto = value;
					}
				}
			}
			
			/// <summary>
			/// Read once from HisCloudConnectorWin.ini, section Connection, key dbServer, trimmed,
			/// with a fixed fallback name; there is no setter and no refresh.
			/// </summary>
			private static string s_strDBServer = null;
			public static string DBServer
			{
				get
				{
					if (s_strDBServer == null)
					{
						string file = System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "HisCloudConnectorWin.ini");
						const string defaultValue = "MariaDB1";
						s_strDBServer = MiroRo.MiroRoNET.GetIni("Connection", "dbServer", defaultValue, file).Trim();
					}
					return s_strDBServer;
				}
			}

			/// <summary>
			/// Turns a cloud label size into "LABEL_A4" or "LABEL_A6"; any other size gives an
			/// empty string.
			/// </summary>
			public static string getLblFormat(NorveTor.DPDCloudService.LabelSizeType dpdLabelSizeType)
			{
				string result;
				switch (dpdLabelSizeType)
				{
					case NorveTor.DPDCloudService.LabelSizeType.Label_A4:
						result = "LABEL_A4";
						break;
					case NorveTor.DPDCloudService.LabelSizeType.Label_A6:
						result = "LABEL_A6";
						break;
					default:
						result = string.Empty;
						break;
				}
				return result;
			}
		}
		#endregion

		#region Paketdienst-Parameter (DPD, Ö-Post)
		/// <summary>
		/// Liste der Ö-Post-Produkte
		/// </summary>
		public static AI_VersandParam.OePost_Produkt[] getOePostProdukte()
		{
			// Fixed list of five entries; the last slot is addressed as iAnzahl - 1, so raising
			// iAnzahl without filling the new slots would leave null entries in the array.
			int iAnzahl = 5;
			AI_VersandParam.OePost_Produkt[] produkte = new AI_VersandParam.OePost_Produkt[iAnzahl];
			produkte[0] = new AI_VersandParam.OePost_Produkt(10, "Paket Österreich");
			produkte[1] = new AI_VersandParam.OePost_Produkt(14, "Premium light");
			produkte[2] = new AI_VersandParam.OePost_Produkt(30, "Premium Select");
			produkte[3] = new AI_VersandParam.OePost_Produkt(70, "Paket Plus Int. Outbound");
			produkte[iAnzahl - 1] = new AI_VersandParam.OePost_Produkt(45, "Paket Premium International");
			return produkte;
		}
		/// <summary>
		/// Liste der Ö-Post-Etikettengrößen
		/// </summary>
		public static AI_VersandParam.OePost_LblFormat[] getOePostEtiketten()
		{
			// The ID matches the label length in the text, and the third argument is the raw size
			// string stored for the method.
			return new AI_VersandParam.OePost_LblFormat[]
			{
				new AI_VersandParam.OePost_LblFormat(200, "100x200mm (lange Etiketten)", "100x200"),
				new AI_VersandParam.OePost_LblFormat(150, "100x150mm (kurze Etiketten)", "100x150")
			};
		}
		/// <summary>
		/// Liste der Ö-Post-PDF-Papierlayouts
		/// </summary>
		public static AI_VersandParam.OePost_LblFormat[] getOePostPDFLayouts()
		{
			// IDs 1 to 3, each with the raw layout string.
			return new AI_VersandParam.OePost_LblFormat[]
			{
				new AI_VersandParam.OePost_LblFormat(1, "2 x A5 auf A4", "2xA5inA4"),
				new AI_VersandParam.OePost_LblFormat(2, "A5", "A5"),
				new AI_VersandParam.OePost_LblFormat(3, "A4", "A4")
			};
		}
		/// <summary>
		/// DPD-Produkt zur ID holen
		/// </summary>
		public static AI_VersandParam.DPD_Produkt getDPDProdukt(int iID)
		{
			// Linear search over a freshly built list; an unknown ID returns a placeholder with ID
			// 0, empty text and Classic, never null.
			foreach (AI_VersandParam.DPD_Produkt produkt in AI_VersandParam.getDPDProdukte())
			{
				if (produkt.ID == iID)
				{
					return produkt;
				}
			}
			return new AI_VersandParam.DPD_Produkt(0, string.Empty, NorveTor.DPDCloudService.ShipServiceType.Classic, false);
		}
		/// <summary>
		/// Liste der DPD-Produkte
		/// </summary>
		public static AI_VersandParam.DPD_Produkt[] getDPDProdukte()
		{
			// Each call builds new objects; the entries built with the fourth argument true are
			// the ones whose istNachnahme is true, and IDs 6 to 16 are the range that
			// getPaketDienstServiceText treats as express.
			return new AI_VersandParam.DPD_Produkt[]
			{
				new AI_VersandParam.DPD_Produkt(1, "Classic", NorveTor.DPDCloudService.ShipServiceType.Classic),
				new AI_VersandParam.DPD_Produkt(2, "Classic mit Nachnahme", NorveTor.DPDCloudService.ShipServiceType.Classic_COD, true),
				new AI_VersandParam.DPD_Produkt(3, "Classic Predict", NorveTor.DPDCloudService.ShipServiceType.Classic_Predict),
				new AI_VersandParam.DPD_Produkt(4, "Classic Predict mit Nachnahme", NorveTor.DPDCloudService.ShipServiceType.Classic_COD_Predict, true),
				new AI_VersandParam.DPD_Produkt(5, "Shop Delivery", NorveTor.DPDCloudService.ShipServiceType.Shop_Delivery),
				new AI_VersandParam.DPD_Produkt(6, "Express 830", NorveTor.DPDCloudService.ShipServiceType.Express_830),
				new AI_VersandParam.DPD_Produkt(7, "Express 830 mit Nachnahme", NorveTor.DPDCloudService.ShipServiceType.Express_830_COD, true),
				new AI_VersandParam.DPD_Produkt(8, "Express 10", NorveTor.DPDCloudService.ShipServiceType.Express_10),
				new AI_VersandParam.DPD_Produkt(9, "Express 10 mit Nachnahme", NorveTor.DPDCloudService.ShipServiceType.Express_10_COD, true),
				new AI_VersandParam.DPD_Produkt(10, "Express 12", NorveTor.DPDCloudService.ShipServiceType.Express_12),
				new AI_VersandParam.DPD_Produkt(11, "Express 12 mit Nachnahme", NorveTor.DPDCloudService.ShipServiceType.Express_12_COD, true),
				new AI_VersandParam.DPD_Produkt(12, "Express 18", NorveTor.DPDCloudService.ShipServiceType.Express_18),
				new AI_VersandParam.DPD_Produkt(13, "Express 18 mit Nachnahme", NorveTor.DPDCloudService.ShipServiceType.Express_18_COD, true),
				new AI_VersandParam.DPD_Produkt(14, "Express 12 Saturday", NorveTor.DPDCloudService.ShipServiceType.Express_12_Saturday),
				new AI_VersandParam.DPD_Produkt(15, "Express 12 Saturday mit Nachnahme", NorveTor.DPDCloudService.ShipServiceType.Express_12_COD_Saturday, true),
				new AI_VersandParam.DPD_Produkt(16, "Express International", NorveTor.DPDCloudService.ShipServiceType.Express_International)
			};
		}
		/// <summary>
		/// DPD-Retourenprodukt zur ID holen
		/// </summary>
		public static AI_VersandParam.DPD_Produkt getDPDReturnProdukt(int iID)
		{
			// Same search over the return products; an unknown ID gives a placeholder with
			// Classic_Return.
			foreach (AI_VersandParam.DPD_Produkt produkt in AI_VersandParam.getDPDReturnProdukte())
			{
				if (produkt.ID == iID)
				{
					return produkt;
				}
			}
			return new AI_VersandParam.DPD_Produkt(0, string.Empty, NorveTor.DPDCloudService.ShipServiceType.Classic_Return);
		}
		/// <summary>
		/// Liste der DPD-Retourenprodukte
		/// </summary>
		public static AI_VersandParam.DPD_Produkt[] getDPDReturnProdukte()
		{
			return new AI_VersandParam.DPD_Produkt[]
			{
				new AI_VersandParam.DPD_Produkt(1, "Shop Return", NorveTor.DPDCloudService.ShipServiceType.Shop_Return),
				new AI_VersandParam.DPD_Produkt(2, "Classic Return", NorveTor.DPDCloudService.ShipServiceType.Classic_Return)
			};
		}
		/// <summary>
		/// DPD-Labelformat zur ID holen
		/// </summary>
		public static AI_VersandParam.DPD_LblFormat getDPDLblFormat(int iID)
		{
			// Searches only the cloud list, so ID 3 (A7, which only the webservice return list
			// holds) is not found and yields the A4 placeholder.
			foreach (AI_VersandParam.DPD_LblFormat format in AI_VersandParam.getDPDLblFormate(true, false))
			{
				if (format.ID == iID)
				{
					return format;
				}
			}
			return new AI_VersandParam.DPD_LblFormat(0, string.Empty, NorveTor.DPDCloudService.LabelSizeType.Label_A4);
		}
		/// <summary>
		/// Liste der DPD-Labelformate
		/// </summary>
		/// <param name="bDPDCloud">Formate für DPD-Cloud, sonst für den DPD-Webservice</param>
		/// <param name="bReturn">Formate für Retourenlabel (nur DPD-Webservice)</param>
		public static AI_VersandParam.DPD_LblFormat[] getDPDLblFormate(bool bDPDCloud = true, bool bReturn = false)
		{
			// Cloud: IDs 1 and 2; webservice: the same IDs plus 3 for A7 when bReturn is set.
			// bReturn has no effect on the cloud list.
			AI_VersandParam.DPD_LblFormat[] formate = null;
			if (bDPDCloud)
			{
				formate = new AI_VersandParam.DPD_LblFormat[2];
				formate[0] = new AI_VersandParam.DPD_LblFormat(1, "PDF A4", NorveTor.DPDCloudService.LabelSizeType.Label_A4);
				formate[1] = new AI_VersandParam.DPD_LblFormat(2, "PDF A6", NorveTor.DPDCloudService.LabelSizeType.Label_A6);
			}
			else
			{
				formate = new AI_VersandParam.DPD_LblFormat[bReturn ? 3 : 2];
				formate[0] = new AI_VersandParam.DPD_LblFormat(1, "PDF A4", NorveTor.DPDShipmentServiceV4_4.printOptionPaperFormat.Lbl_Format_A4);
				formate[1] = new AI_VersandParam.DPD_LblFormat(2, "PDF A6", NorveTor.DPDShipmentServiceV4_4.printOptionPaperFormat.Lbl_Format_A6);
				if (bReturn)
				{
					formate[2] = new AI_VersandParam.DPD_LblFormat(3, "PDF A7", NorveTor.DPDShipmentServiceV4_4.printOptionPaperFormat.Lbl_Format_A7);
				}
			}
			return formate;
		}
		/// <summary>
		/// DPD-Labelposition zur ID holen
		/// </summary>
		public static AI_VersandParam.DPD_LblPosition getDPDLblPosition(int iID)
		{
			// Searches the cloud list for IDs 1 to 4; an unknown ID gives ID 0 with UpperLeft.
			foreach (AI_VersandParam.DPD_LblPosition position in AI_VersandParam.getDPDLblPositionen(true))
			{
				if (position.ID == iID)
				{
					return position;
				}
			}
			return new AI_VersandParam.DPD_LblPosition(0, string.Empty, NorveTor.DPDCloudService.LabelStartPositionType.UpperLeft);
		}
		/// <summary>
		/// Liste der DPD-Labelpositionen
		/// </summary>
		/// <param name="bDPDCloud">Positionen für DPD-Cloud, sonst für den DPD-Webservice</param>
		public static AI_VersandParam.DPD_LblPosition[] getDPDLblPositionen(bool bDPDCloud = true)
		{
			// Both lists use the same IDs and texts; only the constructor overload differs, and
			// each entry derives the other API's value.
			AI_VersandParam.DPD_LblPosition[] positionen = new AI_VersandParam.DPD_LblPosition[4];
			if (bDPDCloud)
			{
				positionen[0] = new AI_VersandParam.DPD_LblPosition(1, "Oben links", NorveTor.DPDCloudService.LabelStartPositionType.UpperLeft);
				positionen[1] = new AI_VersandParam.DPD_LblPosition(2, "Oben rechts", NorveTor.DPDCloudService.LabelStartPositionType.UpperRight);
				positionen[2] = new AI_VersandParam.DPD_LblPosition(3, "Unten links", NorveTor.DPDCloudService.LabelStartPositionType.LowerLeft);
				positionen[3] = new AI_VersandParam.DPD_LblPosition(4, "Unten rechts", NorveTor.DPDCloudService.LabelStartPositionType.LowerRight);
			}
			else
			{
				positionen[0] = new AI_VersandParam.DPD_LblPosition(1, "Oben links", NorveTor.DPDShipmentServiceV4_4.startPosition.UpperLeft);
				positionen[1] = new AI_VersandParam.DPD_LblPosition(2, "Oben rechts", NorveTor.DPDShipmentServiceV4_4.startPosition.UpperRight);
				positionen[2] = new AI_VersandParam.DPD_LblPosition(3, "Unten links", NorveTor.DPDShipmentServiceV4_4.startPosition.LowerLeft);
				positionen[3] = new AI_VersandParam.DPD_LblPosition(4, "Unten rechts", NorveTor.DPDShipmentServiceV4_4.startPosition.LowerRight);
			}
			return positionen;
		}
		#endregion

		#region Versandarten
		/// <summary>
		/// gibt die Versandartbezeichnung zur ID zurück
		/// </summary>
		/// <param name="iID">Versandart-ID</param>
		/// <returns>Versandartbezeichnung</returns>
		public static string getVersandartText(int iID)
		{
			// Goes through getVersandart, which reads the full record and its shop list; an
			// unknown ID outside 0 to 4 gives an empty string.
			return AI_VersandParam.getVersandart(iID).m_strText;
		}
		/// <summary>
		/// gibt den Betrag zur ID zurück
		/// </summary>
		/// <param name="iID">Versandart-ID</param>
		/// <returns>Versandartbetrag</returns>
		public static double getVersandartBetrag(int iID)
		{
			// An unknown ID outside 0 to 4 gives 0.0; IDs 0 to 4 without a record give the INI
			// defaults.
			return AI_VersandParam.getVersandart(iID).m_dBetrag;
		}
		/// <summary>
		/// Ermittlung versandart ID anhand von Länderkode und ShopId
		/// </summary>
		/// <param name="iShopId"></param>
		/// <param name="strLKZ"></param>
		/// <remarks>
		/// Die Versandart muss entweder nur nach der Shopnummer oder nach dem Land ermittelt werden. (Ersteres ist vorrangig)
		/// - iShopId == 0 und das Land wird bei Versandart nicht erfasst
		/// - iShopId richtig und das Land wird bei Versandart nicht erfasst
		/// - iShopId == 0 und das Land wird bei Versandart richtig erfasst
		/// </remarks>
		/// <returns></returns>
		public static int ermittleVersandkosten(int iShopId, string strLKZ, int iGewicht = 0)
		{
			// Converts the country code to its numeric ISO code and delegates; returns -1 when
			// AI_Einstellungen.ErmittleLandISO fails, and Convert.ToInt32 throws if the returned
			// code is not numeric.
			string strISO;
			string strISO_A2;
			if (MiroRo.Misc.AI_Einstellungen.ErmittleLandISO(strLKZ, out strISO, out strISO_A2))
			{
				return ermittleVersandkosten(iShopId, Convert.ToInt32(strISO), iGewicht);
			}
			return -1;
		}
		/// <summary>
		/// Ermittlung versandart ID anhand von Länderkode und ShopId
		/// </summary>
		/// <param name="iShopId"></param>
		/// <param name="iISO"></param>
		/// <remarks>
		/// Die Versandart muss entweder nur nach der Shopnummer oder nach dem Land ermittelt werden. (Ersteres ist vorrangig)
		/// - iShopId == 0 und das Land wird bei Versandart nicht erfasst
		/// - iShopId richtig und das Land wird bei Versandart nicht erfasst
		/// - iShopId == 0 und das Land wird bei Versandart richtig erfasst
		/// </remarks>
		/// <returns></returns>
		public static int ermittleVersandkosten(int iShopId, int iISO, int iGewicht = 0)
		{
			// Ermittlung Versandkosten

			if (iISO > 0 && iShopId >= 0)
			{
				// Tries VS_ARTLD keys in this order: exact country and shop, the country with shop
				// 999999, country 0 with the shop, and finally 0 with 999999; the first hit
				// returns its ID_VS_ART. Only positive ISO codes and non-negative shop numbers get
				// here, anything else returns -1.
				using (TaldeVik.DBDatei dBDatei = new TaldeVik.DBDatei("VS_ARTLD"))
				{
					dBDatei.select("VS_ARTLL");
					// The key is both numbers zero-padded to their field lengths and joined: with
					// ISO3166 length 3 and ISHOPNR length 6, country 40 and shop 12 give
					// "040000012".
					string fmt = string.Format("{{0:D0{0}}}{{1:D0{1}}}", dBDatei.GetFeldLen("ISO3166"), dBDatei.GetFeldLen("ISHOPNR"));
					string index = string.Format(fmt, iISO, iShopId);
					if (dBDatei.HISSeek(index) == TaldeVik.DBCode.__r4success)
					{
						return dBDatei.GetInt("ID_VS_ART");
					}
					// "Alle" Shops - ISO spezifisch
					index = string.Format(fmt, iISO, 999999);
					if (dBDatei.HISSeek(index) == TaldeVik.DBCode.__r4success)
					{
						return dBDatei.GetInt("ID_VS_ART");
					}
					// Shop spezifisch - "Alle"  ISOs
					index = string.Format(fmt, 0, iShopId);
					if (dBDatei.HISSeek(index) == TaldeVik.DBCode.__r4success)
					{
						return dBDatei.GetInt("ID_VS_ART");
					}
					// "Alle" Shops - "Alle" ISOs
					index = string.Format(fmt, 0, 999999);
					if (dBDatei.HISSeek(index) == TaldeVik.DBCode.__r4success)
					{
						return dBDatei.GetInt("ID_VS_ART");
					}
				}
			}
			// -1 means no rule matched or the input was out of range.
			return -1;
		}

		/// <summary>
		/// gibt eine Liste der ISO3166-Codes aus VS_ARTL zu einer Versandart zurück
		/// </summary>
		/// <param name="strVSId">Die Versandartkennung für die Länderliste</param>
		/// <returns>Liste der ISO3166-Codes</returns>
		public static List<string> getVSKostenLaender(string strVSId)
		{
			// Collects ISO3166 of every VS_ARTLD row whose ID_VS_ART equals the padded ID, walking
			// forward from the first match; strVSId must be numeric or Convert.ToInt32 throws.
			List<string> listLaender = new List<string>();
			using (TaldeVik.DBDatei dBDatei = new TaldeVik.DBDatei("VS_ARTLD"))
			{
				dBDatei.select("VS_ARTLD");
				string fmt = string.Format("{{0:D0{0}}}", dBDatei.GetFeldLen("ID_VS_ART"));
				string index = string.Format(fmt, Convert.ToInt32(strVSId));
				if (dBDatei.HISSeek(index) == TaldeVik.DBCode.__r4success)
				{
					do
					{
						// The loop condition compares the stored ID_VS_ART text with the padded
						// key, so it stops at the first row of another method or at the end of the
						// table.
						listLaender.Add(dBDatei.GetStr("ISO3166"));
						dBDatei.HISSkip();
					}
					while (!dBDatei.eof() && index == dBDatei.GetStr("ID_VS_ART"));
				}
			}

			return listLaender;
		}


		/// <summary>
		/// gibt eine Liste der IShopNr aus VS_ARTSH zu einer Versandart zurück
		/// </summary>
		/// <param name="strVSId">Die Versandartkennung für die Shopliste</param>
		/// <returns>Liste der Shopnummern</returns>
		public static List<string> getVSKostenShops(string strVSId)
		{
			// Same walk as getVSKostenLaender over VS_ARTSH, collecting ISHOPNR as text.
			List<string> listShops = new List<string>();
			using (TaldeVik.DBDatei dBDatei = new TaldeVik.DBDatei("VS_ARTSH"))
			{
				dBDatei.select("VS_ARTSH");
				string fmt = string.Format("{{0:D0{0}}}", dBDatei.GetFeldLen("ID_VS_ART"));
				string index = string.Format(fmt, Convert.ToInt32(strVSId));
				if (dBDatei.HISSeek(index) == TaldeVik.DBCode.__r4success)
				{
					do
					{
						listShops.Add(dBDatei.GetStr("ISHOPNR"));
						dBDatei.HISSkip();
					}
					while (!dBDatei.eof() && index == dBDatei.GetStr("ID_VS_ART"));
				}
			}

			return listShops;
		}


		/// <summary>
		/// gibt das DHL-Produkt zur ID aus HisINI zurück
		/// </summary>
		/// <param name="iVS_Kosten">Versandart-ID</param>
		/// <returns>Versandart DHL Produkt</returns>
		private static string getDHLProdukt(int iVS_Kosten)
		{
			// Maps the AI_VersandBestellung.VERSANDKOSTEN_ constants to sections of ValdeZaDHL.ini
			// and reads PRODUKT there, with "7202" for express, "5302" abroad and "101" otherwise;
			// the file name is appended to GetUSER() by concatenation, not Path.Combine. Any other
			// ID gives "101".
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_EXPRESS)
			{
				return MiroRo.MiroRoNET.GetIni("EXPRESS", "PRODUKT", "7202", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_AUSLAND) // Ausland
			{
				return MiroRo.MiroRoNET.GetIni("AUSLAND", "PRODUKT", "5302", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_PAECKCHEN) // altes Päckchen
			{
				return MiroRo.MiroRoNET.GetIni("PAECKCHEN", "PRODUKT", "101", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_NEIN)
			{
				return MiroRo.MiroRoNET.GetIni("NEIN", "PRODUKT", "101", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_JA)
			{
				return MiroRo.MiroRoNET.GetIni("JA", "PRODUKT", "101", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			return "101";
		}
		/// <summary>
		/// gibt den DHL-Servicecode zur ID aus HisINI zurück
		/// </summary>
		/// <param name="iVS_Kosten">Versandart-ID</param>
		/// <returns>Versandart DHL Service</returns>
		private static string getDHLService(int iVS_Kosten)
		{
			// Same section choice with key SERVICE, empty by default.
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_EXPRESS)
			{
				return MiroRo.MiroRoNET.GetIni("EXPRESS", "SERVICE", "", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_AUSLAND) // Ausland
			{
				return MiroRo.MiroRoNET.GetIni("AUSLAND", "SERVICE", "", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_PAECKCHEN) // altes Päckchen
			{
				return MiroRo.MiroRoNET.GetIni("PAECKCHEN", "SERVICE", "", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_NEIN)
			{
				return MiroRo.MiroRoNET.GetIni("NEIN", "SERVICE", "", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_JA)
			{
				return MiroRo.MiroRoNET.GetIni("JA", "SERVICE", "", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			return string.Empty;
		}
		/// <summary>
		/// gibt die Nachnahmeüberweisungsnummer zur ID aus HisINI zurück
		/// </summary>
		/// <param name="iVS_Kosten">Versandart-ID</param>
		/// <returns>Versandart DHL Nachnahme</returns>
		private static string getDHLNachnahme(int iVS_Kosten)
		{
			// Same section choice with key NACHNAHME, empty by default.
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_EXPRESS)
			{
				return MiroRo.MiroRoNET.GetIni("EXPRESS", "NACHNAHME", "", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_AUSLAND) // Ausland
			{
				return MiroRo.MiroRoNET.GetIni("AUSLAND", "NACHNAHME", "", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_PAECKCHEN) // altes Päckchen
			{
				return MiroRo.MiroRoNET.GetIni("PAECKCHEN", "NACHNAHME", "", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_NEIN)
			{
				return MiroRo.MiroRoNET.GetIni("NEIN", "NACHNAHME", "", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_JA)
			{
				return MiroRo.MiroRoNET.GetIni("JA", "NACHNAHME", "", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			return string.Empty;
		}
		/// <summary>
		/// gibt die Sendungsverfahren-Nr zur ID aus HisINI zurück
		/// </summary>
		/// <param name="iVS_Kosten">Versandart-ID</param>
		/// <returns>Versandart DHL Verfahren</returns>
		private static string getDHLVerfahren(int iVS_Kosten)
		{
			// Key VERFAHREN: default "72" for express, "53" abroad, "1" otherwise and for unknown
			// IDs.
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_EXPRESS)
			{
				return MiroRo.MiroRoNET.GetIni("EXPRESS", "VERFAHREN", "72", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_AUSLAND) // Ausland
			{
				return MiroRo.MiroRoNET.GetIni("AUSLAND", "VERFAHREN", "53", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_PAECKCHEN) // altes Päckchen
			{
				return MiroRo.MiroRoNET.GetIni("PAECKCHEN", "VERFAHREN", "1", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_NEIN)
			{
				return MiroRo.MiroRoNET.GetIni("NEIN", "VERFAHREN", "1", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_JA)
			{
				return MiroRo.MiroRoNET.GetIni("JA", "VERFAHREN", "1", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			return "1";
		}
		/// <summary>
		/// gibt die Teilnahmenr zur ID aus HisINI zurück
		/// </summary>
		/// <param name="iVS_Kosten">Versandart-ID</param>
		/// <returns>Versandart DHL Teilnahme</returns>
		private static string getDHLTeilnahme(int iVS_Kosten)
		{
			// Key TEILNAHME: default "02" abroad, "01" otherwise and for unknown IDs.
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_EXPRESS)
			{
				return MiroRo.MiroRoNET.GetIni("EXPRESS", "TEILNAHME", "01", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_AUSLAND) // Ausland
			{
				return MiroRo.MiroRoNET.GetIni("AUSLAND", "TEILNAHME", "02", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_PAECKCHEN) // altes Päckchen
			{
				return MiroRo.MiroRoNET.GetIni("PAECKCHEN", "TEILNAHME", "01", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_NEIN)
			{
				return MiroRo.MiroRoNET.GetIni("NEIN", "TEILNAHME", "01", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			if (iVS_Kosten == AI_VersandBestellung.VERSANDKOSTEN_JA)
			{
				return MiroRo.MiroRoNET.GetIni("JA", "TEILNAHME", "01", TaldeVik.DBCode.GetUSER() + "ValdeZaDHL.ini");
			}
			return "01";
		}
		/// <summary>
		/// gibt die Daten der Versandart as der DB zurück
		/// </summary>
		/// <param name="iID">Versandart-ID</param>
		/// <returns>Versandartstruktur</returns>
		public static AI_VersandParam.Versandart getVersandart(int iID)
		{
			// Builds one method: a found record fills the fields from VS_ARTEN plus the shop list
			// from VS_ARTSH; IDs 0 to 4 without a record get built-in defaults; any other missing
			// ID returns a fresh default instance with ID 0 and empty text. The result is never
			// null.
			AI_VersandParam.Versandart vsOutput = new AI_VersandParam.Versandart();

			using (TaldeVik.DBDatei dBDatei = new TaldeVik.DBDatei())
			{
				dBDatei.OpenDatei("VS_ARTEN");
				dBDatei.select("VS_ARTEN");
				// The key is the ID padded to six digits, e.g. 7 becomes "000007"; unlike the
				// other lookups here the width is fixed, not read from the field length.
				if (dBDatei.HISSeek(string.Format("{0:D06}", iID)) == TaldeVik.DBCode.__r4success)
				{
					// ID wurde gefunden, Daten laden
					vsOutput.m_iID				= dBDatei.GetInt("ID");
					vsOutput.m_strText			= dBDatei.GetTrim("TEXT");
					vsOutput.m_strLKZ			= dBDatei.GetTrim("LKZ");
					vsOutput.m_bLeitcode		= dBDatei.GetBool("LEITCODE");
					vsOutput.m_dBetrag			= dBDatei.GetDouble("BETRAG");
					vsOutput.m_dMwSt				= dBDatei.GetDouble("MWSTPROZ");
					vsOutput.m_bAktiv			= dBDatei.GetBool("AKTIV");
					// An empty PACKDIENST picks a carrier from the settings, a non-numeric one
					// gives 0.
					vsOutput.m_iPaketdienst	= getPaketDienst(dBDatei.GetTrim("PACKDIENST"));
					vsOutput.m_strVersenderName = dBDatei.GetTrim("VERSENDER");
					// A blank sender name falls back to the carrier's short text, e.g. code 3
					// gives s_s_strDPD_kurz, and stays empty for code 0.
					if (vsOutput.m_strVersenderName.Length == 0)
					{
						vsOutput.m_strVersenderName = AI_VersandParam.Versandart.getPaketDienstText(vsOutput.m_iPaketdienst, true);
					}

					vsOutput.m_strVersenderVersandart = dBDatei.GetTrim("VERSANDART");
					vsOutput.m_strDPD				= dBDatei.GetTrim("DPD");
					vsOutput.m_strDPD_NN				= dBDatei.GetTrim("DPD_NN");
                    // DPD_MAIL is stored as an integer and only 1 counts as true.
                    vsOutput.m_bDPDFlexMail         = dBDatei.GetInt("DPD_MAIL") == 1;
					vsOutput.m_iDPDDatumAdd			= dBDatei.GetInt("DPDDATUMAD");
					vsOutput.m_iDPDLblFormat			= dBDatei.GetInt("DPDFORMAT");
					vsOutput.m_iDPDLblPos			= dBDatei.GetInt("DPDLBLPOS");
					// DHLGEWICHT is read as a double, so the DPD weight keeps its decimals. The
					// same column also feeds m_dStandardGewicht and the
					// DHL and GKP weights.
					vsOutput.m_dDPDGewicht			= dBDatei.GetDouble("DHLGEWICHT");
					vsOutput.m_strDPDPaketinhalt		= dBDatei.GetTrim("DPDPKTINH");
					if (vsOutput.m_iPaketdienst == AI_VersandParam.Versandart.s_iDHL || vsOutput.m_iPaketdienst == AI_VersandParam.Versandart.s_iDHLGKPAPI)
					{
						// When NO_DHL_INI is set, the DHL values come from the record. Otherwise
						// they come from ValdeZaDHL.ini, keyed by the method ID.
						if (dBDatei.GetBool("NO_DHL_INI"))
						{
							vsOutput.m_strDHL_Produkt			= dBDatei.GetTrim("DHLPRODUKT");
							vsOutput.m_strDHL_Service			= dBDatei.GetTrim("DHLSERVICE");
							vsOutput.m_strDHL_Teilnahme			= dBDatei.GetTrim("DHLTEILNAH");
							vsOutput.m_strDHL_Verfahren			= dBDatei.GetTrim("DHLVERFAHR");
							vsOutput.m_strDHL_Nachnahme			= dBDatei.GetTrim("DHLNACHNAH");
							vsOutput.m_strDHL_Sender			= dBDatei.GetTrim("DHLSENDER");
							vsOutput.m_dDHLGewicht				= dBDatei.GetDouble("DHLGEWICHT");
							// Return fields and account number come from columns named for other
							// carriers (INTRAPKART, DPD_NN, DPD, INTRAKDNR); setVersandarten
							// writes them back to those columns only for s_iDHLGKPAPI.
							vsOutput.m_strDHL_ProduktRet		= dBDatei.GetTrim("INTRAPKART");
							vsOutput.m_strDHL_TeilnahmeRet		= dBDatei.GetTrim("DPD_NN");
							vsOutput.m_strDHL_VerfahrenRet		= dBDatei.GetTrim("DPD");
							vsOutput.m_strGKPAbrechnungsnr		= dBDatei.GetTrim("INTRAKDNR");
							vsOutput.m_bGKPRetLblPDF			= dBDatei.GetBool("GKPRETPDF");
							vsOutput.m_bGKPRetLblKeinAusdruck	= dBDatei.GetBool("GKPRETNODR");
							vsOutput.m_bGKPRESTAPI				= dBDatei.GetBool("GKPRESTAPI");
						}
						else
						{
							// These helpers map only the AI_VersandBestellung.VERSANDKOSTEN_
							// constants to INI sections; any other ID gets their fixed fallbacks
							// such as "101".
							vsOutput.m_strDHL_Produkt			= AI_VersandParam.getDHLProdukt(iID);
							vsOutput.m_strDHL_Service			= AI_VersandParam.getDHLService(iID);
							vsOutput.m_strDHL_Teilnahme			= AI_VersandParam.getDHLTeilnahme(iID);
							vsOutput.m_strDHL_Verfahren			= AI_VersandParam.getDHLVerfahren(iID);
							vsOutput.m_strDHL_Nachnahme			= AI_VersandParam.getDHLNachnahme(iID);
						}
					}
					else if (vsOutput.m_iPaketdienst == AI_VersandParam.Versandart.s_iOePost)
					{
						vsOutput.m_strOePostProduktCode		= dBDatei.GetTrim("DHLPRODUKT");
						vsOutput.m_strOePostEtikettengroesse	= dBDatei.GetTrim("DHLTEILNAH");
						vsOutput.m_strOePostPapierlayout		= dBDatei.GetTrim("DHLVERFAHR");
						// Any non-empty INTRAPKART counts as a return label; setVersandarten
						// writes "1" or an empty string.
						vsOutput.m_bOePostMitRetourenlabel		= dBDatei.GetTrim("INTRAPKART").Length > 0;
					}
					// The UPS and Intraship columns are read for every carrier, so INTRAPKART and
					// INTRAKDNR also land in m_IntraPackArt and m_IntraKundenNr when they hold DHL
					// or Ö-Post data.
					vsOutput.m_strUPS_Service			= dBDatei.GetTrim("UPSSERVICE");
					vsOutput.m_strUPS_Frankatur			= dBDatei.GetTrim("UPSFRANK");
					vsOutput.m_strUPS_Paket				= dBDatei.GetTrim("UPSPAKET");
					vsOutput.m_strUPS_Sender			= dBDatei.GetTrim("UPSSENDER");
					vsOutput.m_IntraFirma				= dBDatei.GetTrim("INTRAFIRMA");
					vsOutput.m_IntraAnsprechpartner		= dBDatei.GetTrim("INTRAANSPR");
					vsOutput.m_IntraEmail				= dBDatei.GetTrim("INTRAMAIL");
					vsOutput.m_bIntraBelegloseNN		= dBDatei.GetBool("INTRANN");
					vsOutput.m_bIntraSendMail			= dBDatei.GetBool("INTRASEND");
					vsOutput.m_bIntraSendCC				= dBDatei.GetBool("INTRACC");
					vsOutput.m_strIntraCCEmail			= dBDatei.GetTrim("INTRACCADR");
					vsOutput.m_dIntraGewicht			= dBDatei.GetDouble("INTRAGEW");
					vsOutput.m_IntraPackArt				= dBDatei.GetTrim("INTRAPKART");
					vsOutput.m_IntraKundenNr				= dBDatei.GetTrim("INTRAKDNR");
					vsOutput.m_IntraProduktcode			= dBDatei.GetTrim("INTRAPCODE");
					// For s_iDHL_Intraship the shared DHLTEILNAH and DHLNACHNAH columns fill the
					// DHL fields.
					if (vsOutput.m_iPaketdienst == AI_VersandParam.Versandart.s_iDHL_Intraship)
					{
						vsOutput.m_strDHL_Teilnahme		= dBDatei.GetTrim("DHLTEILNAH");
						vsOutput.m_strDHL_Nachnahme		= dBDatei.GetTrim("DHLNACHNAH");
					}
					// s_iDHLGKP maps the DHL columns to its account and product fields and reads
					// its weight from DHLGEWICHT.
					if (vsOutput.m_iPaketdienst == AI_VersandParam.Versandart.s_iDHLGKP)
					{
						vsOutput.m_strGKPAbrechnungsnr		= dBDatei.GetTrim("DHLVERFAHR");
						vsOutput.m_strGKP_ProduktService		= dBDatei.GetTrim("DHLPRODUKT");
						vsOutput.m_strGKPAbrechnungsnrRetoure   = dBDatei.GetTrim("DHLTEILNAH");
						vsOutput.m_strGKP_ProduktServiceRetoure = dBDatei.GetTrim("DHLSERVICE");
						vsOutput.m_strDHL_Sender				= dBDatei.GetTrim("DHLSENDER");
						vsOutput.m_dGKPGewicht					= dBDatei.GetDouble("DHLGEWICHT");
					}
					vsOutput.m_strFrei1 = dBDatei.GetTrim("FREI1");
					vsOutput.m_strFrei2 = dBDatei.GetTrim("FREI2");
					vsOutput.m_strFrei3 = dBDatei.GetTrim("FREI3");
					vsOutput.m_strFrei4 = dBDatei.GetTrim("FREI4");
					vsOutput.m_strFrei5 = dBDatei.GetTrim("FREI5");
					vsOutput.m_strFrei6 = dBDatei.GetTrim("FREI6");
					vsOutput.m_strFrei7 = dBDatei.GetTrim("FREI7");
					vsOutput.m_strFrei8 = dBDatei.GetTrim("FREI8");
					vsOutput.m_strFrei9 = dBDatei.GetTrim("FREI9");
					vsOutput.m_strFrei10 =dBDatei.GetTrim("FREI10");
					vsOutput.m_strGKPMapping = dBDatei.GetTrim("GKPMAPPING");
					vsOutput.m_bGewichtAusArtikel		= dBDatei.GetBool("GEW_BERECH");
					vsOutput.m_dStandardGewicht			= dBDatei.GetDouble("DHLGEWICHT");
					vsOutput.m_iPkt_Laenge	= dBDatei.GetInt("PKT_LAENGE");
					vsOutput.m_iPkt_Breite    = dBDatei.GetInt("PKT_BREITE");
					vsOutput.m_iPkt_Hoehe    = dBDatei.GetInt("PKT_HOEHE");
					vsOutput.m_strBenutzer			= dBDatei.GetTrim("BENUTZER");
					vsOutput.m_strBenuPwd				= dBDatei.GetTrim("BENUPWD");
					vsOutput.m_bMailExport			    = dBDatei.GetBool("MAILEXPORT");
					vsOutput.m_bTelefonExport			= dBDatei.GetBool("TELEFONEXP");
					
					try
					{
						// A blank VSARTZOLL makes Convert.ToInt32 throw and becomes int.MaxValue;
						// "3" gives 3.
						vsOutput.m_iVsArtZoll = Convert.ToInt32(dBDatei.GetTrim("VSARTZOLL"));
					}
					catch (Exception)
					{
						vsOutput.m_iVsArtZoll = int.MaxValue;
					}
					vsOutput.m_strErsatzHausNr = dBDatei.GetTrim("HAUSNR");
					vsOutput.m_eType = (AI_VersandParam.Versandart.S24_Tpye) dBDatei.GetInt("S24TYP");
					// Shop list: VS_ARTSH is sought with the ID text as stored and read while
					// ID_VS_ART matches; with no rows the method applies to every shop from
					// AI_DrareFen.getObjList.
					using (TaldeVik.DBDatei dBDatei2 = new TaldeVik.DBDatei("VS_ARTSH"))
					{
						dBDatei2.select("VS_ARTSH");
						if (dBDatei2.HISSeek(dBDatei.GetStr("ID")) == TaldeVik.DBCode.__r4success)
						{
							// The first row is added before any check; the eof test after HISSkip
							// ends the loop at the table end before the next ID comparison.
							do
							{
								vsOutput.m_listShops.Add(dBDatei2.GetInt("ISHOPNR"));
								dBDatei2.HISSkip();
								if (dBDatei2.eof())
								{
									break;
								}
							}
							while (vsOutput.m_iID == dBDatei2.GetInt("ID_VS_ART"));
						}
						else
						{
							// No VS_ARTSH rows means no restriction, so every known shop number is
							// listed.
							AI_DrareFen[] arrayList = AI_DrareFen.getObjList();
							for (int i = 0; i < arrayList.Length; i++)
							{
								AI_DrareFen aI_DrareFen = arrayList[i];
								vsOutput.m_listShops.Add(aI_DrareFen.getShopNr());
							}
						}
					}
				}
				else if (iID >= 0 && iID <= 4)
				{
					// Versandart-Struktur neu aufsetzen
					double dMwSt = 0;
					// Built-in method for an ID of 0 to 4 without a record: VAT from
					// getUmsatzSteuer1, charges from VALDEZA.INI section RECHNUNG with defaults
					// 4.9, 15.0, 9.5 and 3.9, carrier s_iDHL only when DHL polling is set, and
					// every shop. An ID matching none of the constants gets empty text and 0.0.
					using (MiroRo.Misc.AI_Einstellungen ai_Einstellungen = new MiroRo.Misc.AI_Einstellungen())
					{
						dMwSt = ai_Einstellungen.getUmsatzSteuer1();
					}
					vsOutput.m_iID = iID;
					if (vsOutput.m_iID == AI_VersandBestellung.VERSANDKOSTEN_NEIN)
					{
						vsOutput.m_strText = "Nein";
						vsOutput.m_dBetrag = 0.0;
					}
					else if (vsOutput.m_iID == AI_VersandBestellung.VERSANDKOSTEN_JA)
					{
						vsOutput.m_strText = "Ja";
						vsOutput.m_dBetrag = MiroRo.MiroRoNET.GetIni("RECHNUNG", "PORTO", 4.9, TaldeVik.DBCode.GetUSER() + "VALDEZA.INI");
					}
					else if (vsOutput.m_iID == AI_VersandBestellung.VERSANDKOSTEN_EXPRESS)
					{
						vsOutput.m_strText = "Express";
						vsOutput.m_dBetrag = MiroRo.MiroRoNET.GetIni("RECHNUNG", "EXPRESS", 15.0, TaldeVik.DBCode.GetUSER() + "VALDEZA.INI");
					}
					else if (vsOutput.m_iID == AI_VersandBestellung.VERSANDKOSTEN_AUSLAND)
					{
						vsOutput.m_strText = "Ausland";
						vsOutput.m_dBetrag = MiroRo.MiroRoNET.GetIni("RECHNUNG", "AUSLAND", 9.5, TaldeVik.DBCode.GetUSER() + "VALDEZA.INI");
					}
					else if (vsOutput.m_iID == AI_VersandBestellung.VERSANDKOSTEN_PAECKCHEN)
					{
						vsOutput.m_strText = "Päckchen";
						vsOutput.m_dBetrag = MiroRo.MiroRoNET.GetIni("RECHNUNG", "PAECKCHEN", 3.9, TaldeVik.DBCode.GetUSER() + "VALDEZA.INI");
					}
					else
					{
						vsOutput.m_strText = "";
						vsOutput.m_dBetrag = 0.0;
					}
					vsOutput.m_dMwSt = dMwSt;
					vsOutput.m_strLKZ = "";
					vsOutput.m_bLeitcode = true;
					vsOutput.m_bAktiv = true;
					if (MiroRo.Misc.AI_Einstellungen.VersandDHLPoll)
					{
						vsOutput.m_iPaketdienst = AI_VersandParam.Versandart.s_iDHL;
					}
					else
					{
						vsOutput.m_iPaketdienst = 0;
					}
					vsOutput.m_strDHL_Produkt = getDHLProdukt(iID);
					vsOutput.m_strDHL_Service = getDHLService(iID);
					vsOutput.m_strDHL_Teilnahme = getDHLTeilnahme(iID);
					vsOutput.m_strDHL_Verfahren = getDHLVerfahren(iID);
					vsOutput.m_strDHL_Nachnahme = getDHLNachnahme(iID);
					foreach (AI_DrareFen aI_DrareFen in AI_DrareFen.getObjList())
					{
						vsOutput.m_listShops.Add(aI_DrareFen.getShopNr());
					}
				}
				// Closed explicitly before the using block disposes the file.
				dBDatei.close();
			}
			return vsOutput;
		}
		/// <summary>
		/// Liste der aktiven Versandarten holen
		/// </summary>
		/// <param name="iShop">gibt den Shop an, in dem diese Versandart aktiviert sein soll</param>
		/// <returns>Liste der Versandarten</returns>
		public static Versandart[] getVersandarten(int iShop = -1)
		{
			// Unsorted, active methods only, optionally restricted to one shop.
			return AI_VersandParam.getVersandarten(false, true, iShop);
		}
		/// <summary>
		/// Liste der aktiven Versandarten holen
		/// </summary>
		/// <param name="bSortAlpha">alphanumerisch sortieren, falls nicht, so wird in der Reihenfolge der Aufnahme sortiert</param>
		/// <param name="bNurAktive">nur aktiv geschaltete Versandarten holen</param>
		/// <param name="iShop">gibt den Shop an, in dem diese Versandart aktiviert sein soll</param>
		/// <returns>Liste der Versandarten</returns>
		public static Versandart[] getVersandarten(bool bSortAlpha, bool bNurAktive, int iShop = -1)
		{
			// Walks all VS_ARTEN records in index order with one VS_ARTSH handle for the shop
			// lists, copying fields as getVersandart does. With iShop >= 0 a method is kept only
			// if VS_ARTSH lists that shop or has no rows for it. If VS_ARTEN is valid but nothing
			// qualifies, five built-in methods are returned; if it is not valid, the result is an
			// empty array.
			bool bNoVS_ART				= false;
			ArrayList arrayListOutput	= new ArrayList();
			using (TaldeVik.DBDatei dBDatei = new TaldeVik.DBDatei())
			{
				dBDatei.OpenDatei("VS_ARTEN");
				if (dBDatei.isValid())
				{
					dBDatei.select("VS_ARTEN");
					dBDatei.HISTop();
					TaldeVik.DBDatei dBDatei2 = null;
					try
					{
						// Opened once before the loop and closed in finally, so an exception while
						// reading still releases it.
						dBDatei2 = new TaldeVik.DBDatei("VS_ARTSH");
						dBDatei2.select("VS_ARTSH");
						while (!dBDatei.eof())
						{
							// With bNurAktive false inactive methods are included too.
							if (!bNurAktive || dBDatei.GetBool("AKTIV"))
							{
								AI_VersandParam.Versandart vsOutput = new AI_VersandParam.Versandart();

								// ID wurde gefunden, Daten laden
								vsOutput.m_iID = dBDatei.GetInt("ID");
								vsOutput.m_strText = dBDatei.GetTrim("TEXT");
								vsOutput.m_strLKZ = dBDatei.GetTrim("LKZ");
								vsOutput.m_bLeitcode = dBDatei.GetBool("LEITCODE");
								vsOutput.m_dBetrag = dBDatei.GetDouble("BETRAG");
								vsOutput.m_dMwSt = dBDatei.GetDouble("MWSTPROZ");
								vsOutput.m_bAktiv = dBDatei.GetBool("AKTIV");
								vsOutput.m_iPaketdienst = AI_VersandParam.getPaketDienst(dBDatei.GetTrim("PACKDIENST"));
								vsOutput.m_strVersenderName = dBDatei.GetTrim("VERSENDER");
								if (vsOutput.m_strVersenderName.Length == 0)
								{
									vsOutput.m_strVersenderName = AI_VersandParam.Versandart.getPaketDienstText(vsOutput.m_iPaketdienst, true);
								}

								vsOutput.m_strVersenderVersandart = dBDatei.GetTrim("VERSANDART");
								vsOutput.m_strDPD = dBDatei.GetTrim("DPD");
								vsOutput.m_strDPD_NN = dBDatei.GetTrim("DPD_NN");
								vsOutput.m_bDPDFlexMail = dBDatei.GetInt("DPD_MAIL") == 1;
								vsOutput.m_iDPDDatumAdd = dBDatei.GetInt("DPDDATUMAD");
								vsOutput.m_iDPDLblFormat = dBDatei.GetInt("DPDFORMAT");
								vsOutput.m_iDPDLblPos = dBDatei.GetInt("DPDLBLPOS");
								vsOutput.m_dDPDGewicht = dBDatei.GetDouble("DHLGEWICHT");
								vsOutput.m_strDPDPaketinhalt = dBDatei.GetTrim("DPDPKTINH");
								if (vsOutput.m_iPaketdienst == AI_VersandParam.Versandart.s_iDHL || vsOutput.m_iPaketdienst == AI_VersandParam.Versandart.s_iDHLGKPAPI)
								{
									if (dBDatei.GetBool("NO_DHL_INI"))
									{
										vsOutput.m_strDHL_Produkt = dBDatei.GetTrim("DHLPRODUKT");
										vsOutput.m_strDHL_Service = dBDatei.GetTrim("DHLSERVICE");
										vsOutput.m_strDHL_Teilnahme = dBDatei.GetTrim("DHLTEILNAH");
										vsOutput.m_strDHL_Verfahren = dBDatei.GetTrim("DHLVERFAHR");
										vsOutput.m_strDHL_Nachnahme = dBDatei.GetTrim("DHLNACHNAH");
										vsOutput.m_strDHL_Sender = dBDatei.GetTrim("DHLSENDER");
										vsOutput.m_dDHLGewicht = dBDatei.GetDouble("DHLGEWICHT");
										vsOutput.m_strDHL_ProduktRet = dBDatei.GetTrim("INTRAPKART");
										vsOutput.m_strDHL_TeilnahmeRet = dBDatei.GetTrim("DPD_NN");
										vsOutput.m_strDHL_VerfahrenRet = dBDatei.GetTrim("DPD");
										vsOutput.m_strGKPAbrechnungsnr = dBDatei.GetTrim("INTRAKDNR"); // Übernahme aus anderem Feld zur Kompatibilität
										vsOutput.m_bGKPRetLblPDF = dBDatei.GetBool("GKPRETPDF");
										vsOutput.m_bGKPRetLblKeinAusdruck = dBDatei.GetBool("GKPRETNODR");
										vsOutput.m_bGKPRESTAPI = dBDatei.GetBool("GKPRESTAPI");
									}
									else
									{
										vsOutput.m_strDHL_Produkt = AI_VersandParam.getDHLProdukt(vsOutput.m_iID);
										vsOutput.m_strDHL_Service = AI_VersandParam.getDHLService(vsOutput.m_iID);
										vsOutput.m_strDHL_Teilnahme = AI_VersandParam.getDHLTeilnahme(vsOutput.m_iID);
										vsOutput.m_strDHL_Verfahren = AI_VersandParam.getDHLVerfahren(vsOutput.m_iID);
										vsOutput.m_strDHL_Nachnahme = AI_VersandParam.getDHLNachnahme(vsOutput.m_iID);
									}
								}
								else if (vsOutput.m_iPaketdienst == AI_VersandParam.Versandart.s_iOePost)
								{
									vsOutput.m_strOePostProduktCode = dBDatei.GetTrim("DHLPRODUKT");
									vsOutput.m_strOePostEtikettengroesse = dBDatei.GetTrim("DHLTEILNAH");
									vsOutput.m_strOePostPapierlayout = dBDatei.GetTrim("DHLVERFAHR");
									vsOutput.m_bOePostMitRetourenlabel = dBDatei.GetTrim("INTRAPKART").Length > 0;
								}
								vsOutput.m_strUPS_Service = dBDatei.GetTrim("UPSSERVICE");
								vsOutput.m_strUPS_Frankatur = dBDatei.GetTrim("UPSFRANK");
								vsOutput.m_strUPS_Paket = dBDatei.GetTrim("UPSPAKET");
								vsOutput.m_strUPS_Sender = dBDatei.GetTrim("UPSSENDER");
								vsOutput.m_IntraFirma = dBDatei.GetTrim("INTRAFIRMA");
								vsOutput.m_IntraAnsprechpartner = dBDatei.GetTrim("INTRAANSPR");
								vsOutput.m_IntraEmail = dBDatei.GetTrim("INTRAMAIL");
								vsOutput.m_bIntraBelegloseNN = dBDatei.GetBool("INTRANN");
								vsOutput.m_bIntraSendMail = dBDatei.GetBool("INTRASEND");
								vsOutput.m_bIntraSendCC = dBDatei.GetBool("INTRACC");
								vsOutput.m_strIntraCCEmail = dBDatei.GetTrim("INTRACCADR");
								vsOutput.m_dIntraGewicht = dBDatei.GetDouble("INTRAGEW");
								vsOutput.m_IntraPackArt = dBDatei.GetTrim("INTRAPKART");
								vsOutput.m_IntraKundenNr = dBDatei.GetTrim("INTRAKDNR");
								vsOutput.m_IntraProduktcode = dBDatei.GetTrim("INTRAPCODE");
								if (vsOutput.m_iPaketdienst == AI_VersandParam.Versandart.s_iDHL_Intraship)
								{
									vsOutput.m_strDHL_Teilnahme = dBDatei.GetTrim("DHLTEILNAH");
									vsOutput.m_strDHL_Nachnahme = dBDatei.GetTrim("DHLNACHNAH");
								}
								if (vsOutput.m_iPaketdienst == AI_VersandParam.Versandart.s_iDHLGKP)
								{
									vsOutput.m_strGKPAbrechnungsnr = dBDatei.GetTrim("DHLVERFAHR");
									vsOutput.m_strGKP_ProduktService = dBDatei.GetTrim("DHLPRODUKT"); ;
									vsOutput.m_strGKPAbrechnungsnrRetoure = dBDatei.GetTrim("DHLTEILNAH"); ;
									vsOutput.m_strGKP_ProduktServiceRetoure = dBDatei.GetTrim("DHLSERVICE"); ;
									vsOutput.m_strDHL_Sender = dBDatei.GetTrim("DHLSENDER"); ;
									vsOutput.m_dGKPGewicht = dBDatei.GetDouble("DHLGEWICHT");
								}
								vsOutput.m_strFrei1 = dBDatei.GetTrim("FREI1");
								vsOutput.m_strFrei2 = dBDatei.GetTrim("FREI2");
								vsOutput.m_strFrei3 = dBDatei.GetTrim("FREI3");
								vsOutput.m_strFrei4 = dBDatei.GetTrim("FREI4");
								vsOutput.m_strFrei5 = dBDatei.GetTrim("FREI5");
								vsOutput.m_strFrei6 = dBDatei.GetTrim("FREI6");
								vsOutput.m_strFrei7 = dBDatei.GetTrim("FREI7");
								vsOutput.m_strFrei8 = dBDatei.GetTrim("FREI8");
								vsOutput.m_strFrei9 = dBDatei.GetTrim("FREI9");
								vsOutput.m_strFrei10 = dBDatei.GetTrim("FREI10");
								vsOutput.m_strGKPMapping = dBDatei.GetTrim("GKPMAPPING");
								vsOutput.m_bGewichtAusArtikel = dBDatei.GetBool("GEW_BERECH");
								vsOutput.m_dStandardGewicht = dBDatei.GetDouble("DHLGEWICHT");
								vsOutput.m_iPkt_Laenge = dBDatei.GetInt("PKT_LAENGE");
								vsOutput.m_iPkt_Breite = dBDatei.GetInt("PKT_BREITE");
								vsOutput.m_iPkt_Hoehe = dBDatei.GetInt("PKT_HOEHE");
								vsOutput.m_strBenutzer = dBDatei.GetTrim("BENUTZER");
								vsOutput.m_strBenuPwd = dBDatei.GetTrim("BENUPWD");
								vsOutput.m_bMailExport = dBDatei.GetBool("MAILEXPORT");
								vsOutput.m_bTelefonExport = dBDatei.GetBool("TELEFONEXP");
								
								try
								{
									vsOutput.m_iVsArtZoll = Convert.ToInt32(dBDatei.GetTrim("VSARTZOLL"));
								}
								catch (Exception)
								{
									vsOutput.m_iVsArtZoll = int.MaxValue;
								}
								vsOutput.m_strErsatzHausNr = dBDatei.GetTrim("HAUSNR");
								vsOutput.m_eType = (AI_VersandParam.Versandart.S24_Tpye) dBDatei.GetInt("S24TYP");
								// Shopliste laden
								Boolean bAdd = false;
								// bAdd records whether the requested shop is among the method's
								// VS_ARTSH rows; a method without rows applies to every shop and
								// is kept.
								if (dBDatei2.HISSeek(dBDatei.GetStr("ID")) == TaldeVik.DBCode.__r4success)
								{
									do
									{
										int iV = dBDatei2.GetInt("ISHOPNR");
										vsOutput.m_listShops.Add(iV);
										if (iShop >= 0 && iShop == iV)
										{
											bAdd = true;
										}
										dBDatei2.HISSkip();
										if (dBDatei2.eof())
										{
											break;
										}
									}
									while (vsOutput.m_iID == dBDatei2.GetInt("ID_VS_ART"));
								}
								else
								{
									AI_DrareFen[] arrayList = AI_DrareFen.getObjList();
									for (int i = 0; i < arrayList.Length; i++)
									{
										AI_DrareFen aI_DrareFen = arrayList[i];
										vsOutput.m_listShops.Add(aI_DrareFen.getShopNr());
									}
									bAdd = true;
								}
								// iShop < 0 means no shop filter. Example: iShop 3 keeps a method
								// with rows for shops 1 and 3 and drops one with rows only for 1
								// and 2.
								if (iShop < 0 || bAdd)
								{
									arrayListOutput.Add(vsOutput);
								}
							}
							dBDatei.HISSkip();
						}
					}
					finally
					{
						if (dBDatei2 != null)
						{
							dBDatei2.close();
							dBDatei2.Dispose();
						}
					}
					dBDatei.close();

					// Also set when the shop filter removed every method, so a shop without
					// matches gets the five built-in methods, which list every shop.
					if (arrayListOutput.Count == 0)
					{
						bNoVS_ART = true;
					}
				}
			}
			Versandart[] vsOut = null;
			if (!bNoVS_ART)
			{
				vsOut = new AI_VersandParam.Versandart[arrayListOutput.Count];
				for (int i = 0; i < arrayListOutput.Count; i++)
				{
					vsOut[i] = (AI_VersandParam.Versandart)arrayListOutput[i];

				}
			}
			else
			{
				// Versandart-Struktur neu aufsetzen
				double dMwSt = 0;
				using (MiroRo.Misc.AI_Einstellungen ai_Einstellungen = new MiroRo.Misc.AI_Einstellungen())
				{
					dMwSt = ai_Einstellungen.getUmsatzSteuer1();
				}
				AI_DrareFen[] arrayList = AI_DrareFen.getObjList();
				// Five slots whose index is the ID; each is compared with the AI_VersandBestellung
				// constants, and an index matching none of them gets empty text and 0.0.
				vsOut = new AI_VersandParam.Versandart[5];
				for (int u = 0; u < vsOut.Length; u++)
				{
					vsOut[u] = new AI_VersandParam.Versandart();
					vsOut[u].m_iID = u;
					if (vsOut[u].m_iID == AI_VersandBestellung.VERSANDKOSTEN_NEIN)
					{
						vsOut[u].m_strText = "Nein";
						vsOut[u].m_dBetrag = 0.0;
					}
					else if (vsOut[u].m_iID == AI_VersandBestellung.VERSANDKOSTEN_JA)
					{
						vsOut[u].m_strText = "Ja";
						vsOut[u].m_dBetrag = MiroRo.MiroRoNET.GetIni("RECHNUNG", "PORTO", 4.9, TaldeVik.DBCode.GetUSER() + "VALDEZA.INI");
					}
					else if (vsOut[u].m_iID == AI_VersandBestellung.VERSANDKOSTEN_EXPRESS)
					{
						vsOut[u].m_strText = "Express";
						vsOut[u].m_dBetrag = MiroRo.MiroRoNET.GetIni("RECHNUNG", "EXPRESS", 15.0, TaldeVik.DBCode.GetUSER() + "VALDEZA.INI");
					}
					else if (vsOut[u].m_iID == AI_VersandBestellung.VERSANDKOSTEN_AUSLAND)
					{
						vsOut[u].m_strText = "Ausland";
						vsOut[u].m_dBetrag = MiroRo.MiroRoNET.GetIni("RECHNUNG", "AUSLAND", 9.5, TaldeVik.DBCode.GetUSER() + "VALDEZA.INI");
					}
					else if (vsOut[u].m_iID == AI_VersandBestellung.VERSANDKOSTEN_PAECKCHEN)
					{
						vsOut[u].m_strText = "Päckchen";
						vsOut[u].m_dBetrag = MiroRo.MiroRoNET.GetIni("RECHNUNG", "PAECKCHEN", 3.9, TaldeVik.DBCode.GetUSER() + "VALDEZA.INI");
					}
					else
					{
						vsOut[u].m_strText = "";
						vsOut[u].m_dBetrag = 0.0;
					}
					vsOut[u].m_dMwSt = dMwSt;
					vsOut[u].m_strLKZ = "";
					vsOut[u].m_bLeitcode = true;
					vsOut[u].m_bAktiv = true;
					if (MiroRo.Misc.AI_Einstellungen.VersandDHLPoll)
					{
						vsOut[u].m_iPaketdienst = AI_VersandParam.Versandart.s_iDHL;
					}
					else
					{
						vsOut[u].m_iPaketdienst = 0;
					}
					vsOut[u].m_strDHL_Produkt = getDHLProdukt(u);
					vsOut[u].m_strDHL_Service = getDHLService(u);
					vsOut[u].m_strDHL_Teilnahme = getDHLTeilnahme(u);
					vsOut[u].m_strDHL_Verfahren = getDHLVerfahren(u);
					vsOut[u].m_strDHL_Nachnahme = getDHLNachnahme(u);
					for (int i = 0; i < arrayList.Length; i++)
					{
						AI_DrareFen aI_DrareFen = arrayList[i];
						vsOut[u].m_listShops.Add(aI_DrareFen.getShopNr());
					}
				}
			}
			// Sorts by text through Versandart.CompareTo; without bSortAlpha the order is that of
			// VS_ARTEN or of the built-in IDs.
			if (bSortAlpha)
			{
				Array.Sort<Versandart>(vsOut);
			}
			return vsOut;
		}
		#endregion

		#region Zahlarten
		/// <summary>
		/// Liste der aktiven Zahlarten holen
		/// </summary>
		/// <returns>Liste der Zahlarten</returns>
		public static Zahlart[] getZahlarten()
		{
			// Sorted by position and active only.
			return AI_VersandParam.getZahlarten(true, true);
		}
		/// <summary>
		/// Liste aller Zahlarten holen
		/// </summary>
		/// <param name="bSortPos">nach Position sortieren, falls nicht, so wird in der Reihenfolge der Aufnahme sortiert</param>
		/// <param name="bNurAktive">nur aktiv geschaltete Zahlarten holen</param>
		/// <returns>Liste der Zahlarten</returns>
		public static Zahlart[] getZahlarten(bool bSortPos, bool bNurAktive)
		{
			// Reads VSZALART in index order, leaves out KASSE always, inactive kinds when
			// bNurAktive is set, and UEBERWEISUNG unless AI_Einstellungen.VersandAoA is set. An
			// invalid table gives an empty array.
			ArrayList arrayListOutput = new ArrayList();
			using (TaldeVik.DBDatei dBDatei = new TaldeVik.DBDatei())
			{
				dBDatei.OpenDatei("VSZALART");
				if (dBDatei.isValid())
				{
					dBDatei.select("VSZALART");
					dBDatei.HISTop();
					while (!dBDatei.eof())
					{
						int iNeu = dBDatei.GetInt("ID");
						if (iNeu != AI_VersandParam.Zahlart.KASSE)
						{
							if (!bNurAktive || !dBDatei.GetBool("NICHTAKTIV"))
							{
								if (iNeu != AI_VersandParam.Zahlart.UEBERWEISUNG || MiroRo.Misc.AI_Einstellungen.VersandAoA)
								{
									AI_VersandParam.Zahlart zaOutput = new AI_VersandParam.Zahlart();
									// ID wurde gefunden, Daten laden
									zaOutput.m_iID = iNeu;
									zaOutput.m_iPos = dBDatei.GetInt("POS");
									zaOutput.m_strText = dBDatei.GetTrim("TEXT");
									zaOutput.m_strHisBezeich = dBDatei.GetTrim("HISBEZEICH");
									// A blank HISBEZEICH gets a fixed name only for
									// AMAZON_PAYMENTS and SCHUHE_DE, and that name also fills a
									// blank TEXT; other kinds keep their blanks.
									if (zaOutput.m_strHisBezeich.Length == 0)
									{
										if (iNeu == AI_VersandParam.Zahlart.AMAZON_PAYMENTS)
										{
											zaOutput.m_strHisBezeich = "amazonpayments";
											if (zaOutput.m_strText.Length == 0)
											{
												zaOutput.m_strText = (string)zaOutput.m_strHisBezeich.Clone();
											}
										}
										else if (iNeu == AI_VersandParam.Zahlart.SCHUHE_DE)
										{
											zaOutput.m_strHisBezeich = "schuhe.de";
											if (zaOutput.m_strText.Length == 0)
											{
												zaOutput.m_strText = (string)zaOutput.m_strHisBezeich.Clone();
											}
										}
									}
									zaOutput.m_bAktiv = !(dBDatei.GetBool("NICHTAKTIV"));
									zaOutput.m_bBezahlt = dBDatei.GetBool("BEZAHLT");
									zaOutput.m_bFibuNoExport = dBDatei.GetBool("FIBUNOEXPO");
									zaOutput.m_strFibuDebit = dBDatei.GetTrim("FIBUDEBIT");
									zaOutput.m_strFibuErloes = dBDatei.GetTrim("FIBUERLOES");
									zaOutput.m_strFibuKost = dBDatei.GetTrim("FIBUKOST");
									arrayListOutput.Add(zaOutput);
								}
							}
						}
						dBDatei.HISSkip();
					}
					dBDatei.close();
				}
			}
			Zahlart[] zaOut = new AI_VersandParam.Zahlart[arrayListOutput.Count];
			for (int i = 0; i < arrayListOutput.Count; i++)
			{
				zaOut[i] = (AI_VersandParam.Zahlart)arrayListOutput[i];
			}
			if (bSortPos)
			{
				// CoparerClassPos orders by m_iPos; Array.Sort is not stable, so kinds with the
				// same position may come out in any order.
				Array.Sort(zaOut, new AI_VersandParam.Zahlart.CoparerClassPos());
			}

			return zaOut;
		}
		#endregion

		#region Set Versandarten + Nachlassarten + Zahlarten
		/// <summary>
		/// Nachlassart zur ID holen
		/// </summary>
		/// <param name="iID">Nachlassart-ID</param>
		/// <returns>Nachlassart oder null, falls nicht gefunden</returns>
		public static AI_VersandParam.Nachlassart getNachlassart(int iID)
		{
			// Converts the ID to text for the string overload, which parses it back.
			return AI_VersandParam.getNachlassart(iID.ToString());
		}
		/// <summary>
		/// Nachlassart zur ID holen
		/// </summary>
		/// <param name="strID">Nachlassart-ID</param>
		/// <returns>Nachlassart oder null, falls nicht gefunden</returns>
		public static AI_VersandParam.Nachlassart getNachlassart(string strID)
		{
			// Returns null when the table is invalid, the ID is not found or strID is not numeric;
			// the FormatException from Convert.ToInt32 is swallowed.
			AI_VersandParam.Nachlassart naOutput = null;
			using (TaldeVik.DBDatei dBDatei = new TaldeVik.DBDatei("VSRABATT"))
			{
				if (dBDatei.isValid())
				{
					dBDatei.select("VSRABATT");
					try
					{
						// Pads to the ID field length, so "5" with length 4 is sought as "0005".
						string index = string.Format(string.Format("{{0:D0{0}}}", dBDatei.GetFeldLen("ID")), Convert.ToInt32(strID));
						if (dBDatei.HISSeek(index) == TaldeVik.DBCode.__r4success)
						{
							naOutput = new AI_VersandParam.Nachlassart();
							naOutput.m_iChanged		= 0;
							// m_strID keeps the ID text as stored, which setNachlassarten seeks
							// directly without padding again.
							naOutput.m_strID		= dBDatei.GetStr("ID");
							naOutput.m_strName		= dBDatei.GetTrim("NAME");
							naOutput.m_strBemerkung	= dBDatei.GetTrim("BEMERKUNG");
							naOutput.m_bAufschlag	= dBDatei.GetBool("AUFSCHLAG");
							naOutput.m_bProzent		= dBDatei.GetBool("PROZENT");
							naOutput.m_bReduzierVk	= dBDatei.GetBool("REDUZIERVK");
							naOutput.m_bFibuExport	= dBDatei.GetBool("FIBUEXPORT");
						}
					}
					catch (Exception)
					{
					}
					dBDatei.close();
				}
			}
			return naOutput;
		}
		/// <summary>
		/// Nachlassarten holen
		/// </summary>
		public static AI_VersandParam.Nachlassart[] getNachlassarten()
		{
			// All VSRABATT records in index order, each with m_iChanged 0; an invalid table gives
			// an empty array.
			ArrayList arrayListOutput = new ArrayList();
			using (TaldeVik.DBDatei dBDatei = new TaldeVik.DBDatei("VSRABATT"))
			{
				if (dBDatei.isValid())
				{
					dBDatei.select("VSRABATT");
					dBDatei.HISTop();
					while (!dBDatei.eof())
					{
						AI_VersandParam.Nachlassart na = new AI_VersandParam.Nachlassart();
						na.m_iChanged		= 0;
						na.m_strID			= dBDatei.GetStr("ID");
						na.m_strName		= dBDatei.GetTrim("NAME");
						na.m_strBemerkung	= dBDatei.GetTrim("BEMERKUNG");
						na.m_bAufschlag		= dBDatei.GetBool("AUFSCHLAG");
						na.m_bProzent		= dBDatei.GetBool("PROZENT");
						na.m_bReduzierVk	= dBDatei.GetBool("REDUZIERVK");
						na.m_bFibuExport	= dBDatei.GetBool("FIBUEXPORT");
						arrayListOutput.Add(na);

						dBDatei.HISSkip();
					}
					dBDatei.close();
				}
			}

			AI_VersandParam.Nachlassart[] naOutput = new AI_VersandParam.Nachlassart[arrayListOutput.Count];
			for (int i = 0; i < arrayListOutput.Count; i++)
			{
				naOutput[i] = (AI_VersandParam.Nachlassart)arrayListOutput[i];
			}
			return naOutput;
		}
		/// <summary>
		/// Nachlassarten setzen
		/// </summary>
		/// <param name="vNachlassarten"></param>
		/// <returns></returns>
		public static bool setNachlassarten(AI_VersandParam.Nachlassart[] vNachlassarten)
		{
			// Applies each entry by m_iChanged: 2 deletes the record found by m_strID if it can be
			// locked, 1 appends a new record when m_strID is empty or updates the found one, other
			// values are skipped. Returns false for an invalid table or a failed insert or update,
			// stopping at the first such failure with earlier entries already written.
			using (TaldeVik.DBDatei dBDatei = new TaldeVik.DBDatei("VSRABATT"))
			{
				if (!dBDatei.isValid())
				{
					// Zugriff 
					return false;
				}
				// Automatic writing is switched off and each change is followed by an explicit
				// SchreibeAZ.
				dBDatei.SetAutoAZ(false);
				dBDatei.select("VSRABATT");
				bool bReturn = true;
				foreach (AI_VersandParam.Nachlassart na in vNachlassarten)
				{
					if (na.m_iChanged == 2)
					{
						if (na.m_strID != null && na.m_strID != string.Empty)
						{
							// Deletes are best effort: a missing record or a failed lock does not
							// change the return value.
							if (dBDatei.HISSeek(na.m_strID) == TaldeVik.DBCode.__r4success)
							{
								if (dBDatei.HISLock())
								{
									dBDatei.LoeschSatz();
									dBDatei.SchreibeAZ();
									dBDatei.unlock();
								}
							}
						}
					}
					else
					{
						if (na.m_iChanged == 1)
						{
							if (na.m_strID == null || na.m_strID == string.Empty)
							{
								if (dBDatei.NeuAppend() != TaldeVik.DBCode.__r4success)
								{
									bReturn = false;
									// break ends the whole loop, so the entries after a failure
									// are not processed.
									break;
								}
								// A new kind gets the next free ID, the key it is read and changed by.
								dBDatei.Put("ID", Saetze.NaechsteNr("VSRABATT", "ID"));
							}
							else
							{
								// An update seeks by the stored ID text; a record that no longer
								// exists counts as failure.
								if (dBDatei.HISSeek(na.m_strID) != TaldeVik.DBCode.__r4success)
								{
									bReturn = false;
									break;
								}
							}
							if (!dBDatei.HISLock())
							{
								bReturn = false;
								break;
							}
							dBDatei.Put("NAME", na.m_strName);
							dBDatei.Put("BEMERKUNG", na.m_strBemerkung);
							dBDatei.Put("AUFSCHLAG", na.m_bAufschlag);
							dBDatei.Put("PROZENT", na.m_bProzent);
							dBDatei.Put("REDUZIERVK", na.m_bReduzierVk);
							dBDatei.Put("FIBUEXPORT", na.m_bFibuExport);
							// Written and unlocked per record, so the lock is held only for this
							// entry.
							dBDatei.SchreibeAZ();
	
							
							dBDatei.unlock();
						}
					}
				}
				return bReturn;
			}
		}
		/// <summary>
		/// MwSt.EU-Daten ermitteln
		/// </summary>
		public static AI_VersandParam.MwStEU[] getMwStEU()
		{
			// All LAENMWST records in index order, each with m_iChanged 0 and a composite m_strID.
			ArrayList arrayListOutput = new ArrayList();
			using (TaldeVik.DBDatei dBDatei = new TaldeVik.DBDatei("LAENMWST"))
			{
				if (dBDatei.isValid())
				{
					dBDatei.select("LAENMWST");
					dBDatei.HISTop();
					while (!dBDatei.eof())
					{
						AI_VersandParam.MwStEU mweu = new AI_VersandParam.MwStEU();
						mweu.m_iChanged	= 0;
						mweu.m_strFirma	= dBDatei.GetStr("FIRMA");
						mweu.m_strLandISO	= dBDatei.GetTrim("LAND_ISO");
						mweu.m_iSatzNr	= dBDatei.GetInt("SATZNR");
						mweu.m_dProzent	= dBDatei.GetDouble("PROZENT");
						// FIRMA is taken as read with GetStr, LAND_ISO trimmed, SATZNR as read;
						// setMwStEU seeks with this concatenation.
						mweu.m_strID		= mweu.m_strFirma + mweu.m_strLandISO + dBDatei.GetStr("SATZNR");
						arrayListOutput.Add(mweu);

						dBDatei.HISSkip();
					}
					dBDatei.close();
				}
			}

			AI_VersandParam.MwStEU[] mweuOutput = new AI_VersandParam.MwStEU[arrayListOutput.Count];
			for (int i = 0; i < arrayListOutput.Count; i++)
			{
				mweuOutput[i] = (AI_VersandParam.MwStEU)arrayListOutput[i];

			}
			return mweuOutput;
		}
		/// <summary>
		/// MwSt.EU-Daten setzen
		/// </summary>
		/// <param name="vMwSt"></param>
		/// <returns></returns>
		public static bool setMwStEU(AI_VersandParam.MwStEU[] vMwSt)
		{
			// Same m_iChanged handling as setNachlassarten, but an appended record gets no
			// generated key and m_strID of the object stays empty; FIRMA, LAND_ISO and SATZNR come
			// from the object's fields.
			using (TaldeVik.DBDatei dBDatei = new TaldeVik.DBDatei("LAENMWST"))
			{
				if (!dBDatei.isValid())
				{
					// Zugriff 
					return false;
				}
				dBDatei.SetAutoAZ(false);
				dBDatei.select("LAENMWST");
				// Alle Einträge anhängen
				bool bReturn = true;
				foreach (AI_VersandParam.MwStEU mw in vMwSt)
				{
					if (mw.m_iChanged == 2)
					{
						if (mw.m_strID != null && mw.m_strID != string.Empty)
						{
							if (dBDatei.HISSeek(mw.m_strID) == TaldeVik.DBCode.__r4success)
							{
								if (dBDatei.HISLock())
								{
									dBDatei.LoeschSatz();
									dBDatei.SchreibeAZ();
									dBDatei.unlock();
								}
							}
						}
					}
					else
					{
						if (mw.m_iChanged == 1)
						{
							if (mw.m_strID == null || mw.m_strID == string.Empty)
							{
								if (dBDatei.NeuAppend() != TaldeVik.DBCode.__r4success)
								{
									bReturn = false;
									break;
								}
							}
							else
							{
								if (dBDatei.HISSeek(mw.m_strID) != TaldeVik.DBCode.__r4success)
								{
									bReturn = false;
									break;
								}
							}
							if (!dBDatei.HISLock())
							{
								bReturn = false;
								break;
							}
							dBDatei.Put("FIRMA", mw.m_strFirma);
							dBDatei.Put("LAND_ISO", mw.m_strLandISO);
							// SATZNR is written as text.
							dBDatei.Put("SATZNR", mw.m_iSatzNr.ToString());
							dBDatei.Put("PROZENT", mw.m_dProzent);
							dBDatei.SchreibeAZ();
							dBDatei.unlock();
						}
					}
				}
				return bReturn;
			}
		}
		/// <summary>
		/// Immer eine bzw. zwei Maildaten
		/// </summary>
		public static AI_VersandParam.MailVorlage[] getMails()
		{
			// Reads every VS_MAIL template in VS_MLPOS order and attaches its VS_MAILC constraint
			// rows; an invalid VS_MAIL gives an empty array.
			ArrayList arrayListOutput = new ArrayList();
			using (TaldeVik.DBDatei dBDatei = new TaldeVik.DBDatei("VS_MAIL"))
			{
				if (dBDatei.isValid())
				{
					dBDatei.select("VS_MLPOS");
					using (TaldeVik.DBDatei dBDatei2 = new TaldeVik.DBDatei("VS_MAILC"))
					{
						dBDatei2.select("VS_MAILC");
						dBDatei.HISTop();
						while (!dBDatei.eof()) 
						{
							AI_VersandParam.MailVorlage mlOut = new AI_VersandParam.MailVorlage();
							mlOut.m_iChanged = 0;
							mlOut.m_iMailID = dBDatei.GetInt("ID");
							mlOut.m_iMenuPos = dBDatei.GetInt("MENUPOS");
							mlOut.m_strMenuText = dBDatei.GetStr("MENUTEXT");
							mlOut.m_strBetreff = dBDatei.GetStr("BETREFF");
							mlOut.m_strText = dBDatei.GetStr("TEXT");
							mlOut.m_iMailApp = dBDatei.GetInt("MAILAPP");
							mlOut.m_iTrigger = dBDatei.GetInt("TRIGGER");
							mlOut.m_strAdressat = dBDatei.GetTrim("ADRESSAT");
							mlOut.m_strBCC = dBDatei.GetTrim("BCC");
							mlOut.m_strCC = dBDatei.GetTrim("CC");
							mlOut.m_bAnhangGuts = dBDatei.GetBool("ANHANGGUTS");
							mlOut.m_bAnhangRech = dBDatei.GetBool("ANHANGRECH");
							mlOut.m_bAnhangLaufz = dBDatei.GetBool("ANHANGLAUF");
							mlOut.m_bAnhangLief = dBDatei.GetBool("ANHANGLIEF");
							mlOut.m_strAnhang = dBDatei.GetTrim("ANHANG");
							mlOut.m_bAnhangLbl = dBDatei.GetBool("ANHANGLBL");
							mlOut.m_bAnhangFremdPapiere = dBDatei.GetBool("ANHANGFRMD");
							mlOut.m_bFilialInfo = dBDatei.GetBool("FILIALINFO");
							mlOut.m_iModusArtikNr = dBDatei.GetInt("ARTIK_INFO");

							//Constraints
							string strMailId = dBDatei.GetStr("ID");
							// The constraint table is sought with the template's ID text, and rows
							// are collected while their MENUPOS equals that text; with no match
							// the list stays empty.
							if(dBDatei2.HISSeek(strMailId) == TaldeVik.DBDatei.SUCCESS)
							{
								do
								{
									// KENNUNG becomes the kind and the row's ID column the
									// constraint ID.
									mlOut.m_listMailConstraints.Add(new AI_VersandParam.MailVorlage.MailConstraints(dBDatei2.GetInt("KENNUNG"), dBDatei2.GetInt("ID")));								
									
									dBDatei2.HISSkip();
								}
								while(!(dBDatei2.eof() || dBDatei2.GetStr("MENUPOS") != strMailId));
							}
							
							arrayListOutput.Add(mlOut);

							dBDatei.HISSkip();
						}
						// Closed only when valid; the using block disposes it either way.
						if (dBDatei2.isValid())
						{
							dBDatei2.close();
						}
					}
					dBDatei.close();
				}
			}

			AI_VersandParam.MailVorlage[] mlOutput = new AI_VersandParam.MailVorlage[arrayListOutput.Count];
			for (int i = 0; i < arrayListOutput.Count; i++)
			{
				mlOutput[i] = (AI_VersandParam.MailVorlage)arrayListOutput[i];

			}
			return mlOutput;
		}
		/// <summary>
		/// Set Mails
		/// 06.07.06: Die ID 0 (oder <1) ist für "noch nicht verwendet"
		/// </summary>
		/// <param name="mails"></param>
		/// <returns></returns>
		public static bool setMails(AI_VersandParam.MailVorlage[] mails)
		{
			// Per template: 2 deletes its VS_MAILC rows and then its VS_MAIL head, 1 writes the
			// head (new or existing) and replaces all its constraint rows. A failure sets the
			// result false, but processing goes on with the next template, unlike
			// setNachlassarten.
			using (TaldeVik.DBDatei dBDateiHead = new TaldeVik.DBDatei("VS_MAIL"))
			{
				if (!dBDateiHead.isValid())
				{
					return false;
				}
				using (TaldeVik.DBDatei dBDateiRec = new TaldeVik.DBDatei("VS_MAILC"))
				{
					if (!dBDateiRec.isValid())
					{
						return false;
					}
					
					bool result = true;
					dBDateiHead.SetAutoAZ(false);
					dBDateiHead.select("VS_MAIL");

					dBDateiRec.SetAutoAZ(false);
					dBDateiRec.select("VS_MAILC");
					// Alle Einträge anhängen					
					foreach (AI_VersandParam.MailVorlage mail in mails) 
						{
							if (mail.m_iChanged == 2)
							{
								// A template with ID <= 0 was never stored, so there is nothing to
								// delete.
								if (mail.m_iMailID > 0)
								{
									bool bError = false;
									// Constraints löschen
									string strMenuPos = string.Format(string.Format("{{0:D0{0}}}",dBDateiRec.GetFeldLen("MENUPOS")), mail.m_iMailID);
									if (dBDateiRec.HISSeek(strMenuPos) == TaldeVik.DBCode.__r4success)
									{
										// Löschen aller Constraints
										do
										{
											// The number of the next record is taken before the
											// delete; afterwards the loop jumps there instead of
											// stepping from the deleted record.
											int iRecNo = dBDateiRec.recNo();
											int iRecNoNext = 0;
											if (dBDateiRec.HISSkip() == TaldeVik.DBCode.__r4success)
											{
												iRecNoNext = dBDateiRec.recNo();
											}
											if (dBDateiRec.go(iRecNo) != TaldeVik.DBCode.__r4success || !dBDateiRec.HISLock())
											{
												bError = true;
												break;
											}
											if (dBDateiRec.LoeschSatz() != TaldeVik.DBCode.__r4success)
											{
												dBDateiRec.unlock();
												bError = true;
												break;
											}
											dBDateiRec.unlock();
											// iRecNoNext stays 0 when HISSkip did not succeed, and
											// the loop then ends.
											if (iRecNoNext == 0)
											{
												break;
											}
											if (dBDateiRec.go(iRecNoNext) != TaldeVik.DBCode.__r4success)
											{
												bError = true;
												break;
											}
										}
										while (dBDateiRec.eof() == false && strMenuPos == dBDateiRec.GetStr("MENUPOS"));
									}
									// The head is deleted only after all constraint rows went; a
									// failed lock on the head reports an error, a missing head
									// does not.
									if (!bError)
									{
										// Löschen Kopf
										strMenuPos = string.Format(string.Format("{{0:D0{0}}}", dBDateiHead.GetFeldLen("ID")), mail.m_iMailID);
										if (dBDateiHead.HISSeek(strMenuPos) == TaldeVik.DBCode.__r4success)
										{
											bError = true;
											if (dBDateiHead.HISLock())
											{
												dBDateiHead.LoeschSatz();
												dBDateiHead.unlock();
												bError = false;
											}
										}
									}
									if (bError)
									{
										result = false;
									}
								}
							}
							else
							{
								if (mail.m_iChanged == 1)
								{
									// An existing template (ID > 0) must be found by seek; a new
									// one gets a fresh ID first.
									bool bLockOk = mail.m_iMailID <= 0;
									if (!bLockOk)
									{
										// LOCKEN alter Satz
										bLockOk = false;
										string strIndex = string.Format(string.Format("{{0:D0{0}}}", dBDateiHead.GetFeldLen("ID")), mail.m_iMailID);
										if (dBDateiHead.HISSeek(strIndex) != TaldeVik.DBCode.__r4success)
										{
											result = false;
										}
										else
										{
											bLockOk = true;
										}
									}
									else
									{
										// Neuer Satz
										bLockOk = false;
										int iNeueID = 1;
										// The new ID is one above the ID of the record reached by
										// bottom, or 1 if there is none or it is deleted. With a
										// 3-digit ID field the limit is 10^3, so after 999 the
										// next ID would be 1000 and the template is skipped with
										// result false.
										if (dBDateiHead.bottom() == TaldeVik.DBCode.__r4success && !dBDateiHead.deleted())
										{
											// gibt es schon Sätze hole die höchste Nummer und erhöhe um das
											iNeueID							= dBDateiHead.GetInt("ID") + 1;
											if (iNeueID >= Math.Pow(10, dBDateiHead.GetFeldLen("ID")))
											{
												// zuviele Einträge
												result = false;
												continue;
											}
										}
										if (dBDateiHead.NeuAppend() != TaldeVik.DBCode.__r4success)
										{
											result = false;
										}
										else
										{
											mail.m_iMailID				= iNeueID;	// ID aktualisieren
											// The ID is written and flushed right after the
											// append, before the other fields, and m_iMailID is
											// updated so the caller sees the new key.
											dBDateiHead.PutZero("ID", iNeueID);
											dBDateiHead.unlock();
											dBDateiHead.flush();
											bLockOk						= true;
										}
									}
									if (bLockOk)
									{
										// Locked again for the field writes; if the lock fails the
										// template keeps only its ID and the result is not
										// changed.
										if (dBDateiHead.HISLock())
										{
											dBDateiHead.PutZero("MENUPOS", mail.m_iMenuPos);
											dBDateiHead.Put("MENUTEXT", mail.m_strMenuText);
											dBDateiHead.Put("BETREFF", mail.m_strBetreff);
											dBDateiHead.Put("TEXT", mail.m_strText);
											dBDateiHead.PutZero("MAILAPP", mail.m_iMailApp);
											dBDateiHead.PutZero("TRIGGER", mail.m_iTrigger);
											dBDateiHead.Put("FILIALINFO", mail.m_bFilialInfo);
											// With branch info set the addressee is stored empty;
											// a null or empty addressee is stored empty too.
											if (mail.m_bFilialInfo)
											{
												dBDateiHead.Put("ADRESSAT", string.Empty);
											}
											else
											{
												if (mail.m_strAdressat != null && mail.m_strAdressat.Length > 0)
												{
													dBDateiHead.Put("ADRESSAT", mail.m_strAdressat);
												}
												else
												{
													dBDateiHead.Put("ADRESSAT", string.Empty);
												}
											}
											dBDateiHead.Put("BCC", mail.m_strBCC);
											dBDateiHead.Put("CC", mail.m_strCC);
											dBDateiHead.Put("ANHANGGUTS", mail.m_bAnhangGuts);
											dBDateiHead.Put("ANHANGRECH", mail.m_bAnhangRech);
											dBDateiHead.Put("ANHANGLAUF", mail.m_bAnhangLaufz);
											dBDateiHead.Put("ANHANGLIEF", mail.m_bAnhangLief);
											dBDateiHead.Put("ANHANGLBL", mail.m_bAnhangLbl);
											dBDateiHead.Put("ANHANGFRMD", mail.m_bAnhangFremdPapiere);
											
											// A null attachment is written as an empty string.
											if (mail.m_strAnhang != null)
											{
												dBDateiHead.Put("ANHANG", mail.m_strAnhang);
											}
											else
											{
												dBDateiHead.Put("ANHANG", "");
											}
											dBDateiHead.Put("ARTIK_INFO", mail.m_iModusArtikNr);
											dBDateiHead.SchreibeAZ();
											dBDateiHead.unlock();
											
											// Constraints
											bool bError = false;
											// Old constraint rows are removed with the same delete
											// loop as above before the new ones are appended, so
											// the stored set follows m_listMailConstraints.
											string strMenuPos = string.Format(string.Format("{{0:D0{0}}}", dBDateiRec.GetFeldLen("MENUPOS")), mail.m_iMailID);
											if (dBDateiRec.HISSeek(strMenuPos) == TaldeVik.DBCode.__r4success)
											{
												// Löschen aller Constraints
												do
												{
													int iRecNo = dBDateiRec.recNo();
													int iRecNoNext = 0;
													if (dBDateiRec.HISSkip() == TaldeVik.DBCode.__r4success)
													{
														iRecNoNext					= dBDateiRec.recNo();
													}
													if (dBDateiRec.go(iRecNo) != TaldeVik.DBCode.__r4success || !dBDateiRec.HISLock())
													{
														bError = true;
														break;
													}
													if (dBDateiRec.LoeschSatz() != TaldeVik.DBCode.__r4success)
													{
														dBDateiRec.unlock();
														bError = true;
														break;
													}
													dBDateiRec.unlock();
													if (iRecNoNext == 0)
													{
														break;
													}
													if (dBDateiRec.go(iRecNoNext) != TaldeVik.DBCode.__r4success)
													{
														bError = true;
														break;
													}
												}
												while (dBDateiRec.eof() == false && strMenuPos == dBDateiRec.GetStr("MENUPOS"));
											}
											if (bError)
											{
												result = false;
												// A failed delete skips appending, so the template
												// may be left with part or none of its old
												// constraints.
												continue;
											}

											if (mail.m_listMailConstraints != null && mail.m_listMailConstraints.Count > 0)
											{
												// Eintragen aller Shopconstraints
												foreach (AI_VersandParam.MailVorlage.MailConstraints cts in mail.m_listMailConstraints)
												{
													// A failed append sets false and moves on to the
													// next constraint.
													if (dBDateiRec.NeuAppend() != TaldeVik.DBCode.__r4success)
													{
														result = false;
														continue;
													}													
													dBDateiRec.PutZero("MENUPOS", mail.m_iMailID);
													dBDateiRec.PutZero("KENNUNG", cts.m_ikennung);
													dBDateiRec.Put("ID", cts.m_iId.ToString());																									
												}																								
											}
										}
									}
								}
							}
						}
					return result;
				}
			}
		}
		/// <summary>
		/// Versandarten setzen
		/// </summary>
		/// <param name="versandarten"></param>
		/// <returns></returns>
		public static bool setVersandarten(AI_VersandParam.Versandart[] versandarten)
		{
			// Replaces the whole VS_ARTEN table: every record is deleted first, then each given
			// method is appended; nothing is appended when a delete fails. VS_ARTSH shop rows are
			// not touched.
			using (TaldeVik.DBDatei dBDatei = new TaldeVik.DBDatei("VS_ARTEN"))
			{
				if (!dBDatei.isValid())
				{
					return false;
				}
				// erst mal alle löschen und dann neu aufnehmen
				bool bError = true;
				// bError starts true, stays true only while every step succeeds and is the return
				// value, so true means success.
				dBDatei.SetAutoAZ(false);
				dBDatei.select("VS_ARTEN");
				dBDatei.HISTop();
				// Uses the same next-record bookkeeping as the delete loops in setMails.
				while (!dBDatei.eof() & bError == true)
				{
					int iRecNo = dBDatei.recNo();
					int iRecNoNext = 0;
					if (dBDatei.HISSkip() == TaldeVik.DBCode.__r4success)
					{
						iRecNoNext = dBDatei.recNo();
					}
					if (dBDatei.go(iRecNo) != TaldeVik.DBCode.__r4success || !dBDatei.HISLock())
					{
						bError = false;
						break;
					}
					// A failed delete sets bError false, and the loop condition then stops.
					bError = (dBDatei.LoeschSatz() == TaldeVik.DBCode.__r4success);
					dBDatei.unlock();
					if (iRecNoNext == 0)
					{
						break;
					}
					if (dBDatei.go(iRecNoNext) != TaldeVik.DBCode.__r4success)
					{
						bError = false;
						break;
					}
				}
				if (bError)
				{
					foreach (AI_VersandParam.Versandart vs in versandarten)
					{
						if (dBDatei.NeuAppend() != TaldeVik.DBCode.__r4success)
						{
							bError = false;
							// A failed append sets false but the remaining methods are still
							// appended.
							continue;
						}
						dBDatei.PutZero("ID", vs.m_iID);
						dBDatei.Put("TEXT", vs.m_strText);
						dBDatei.Put("LKZ", vs.m_strLKZ);
						dBDatei.Put("LEITCODE", vs.m_bLeitcode);
						dBDatei.Put("BETRAG", vs.m_dBetrag);
						dBDatei.Put("MWSTPROZ", vs.m_dMwSt);
						dBDatei.Put("AKTIV", vs.m_bAktiv);
						dBDatei.PutZero("PACKDIENST", vs.m_iPaketdienst);
						dBDatei.Put("VERSENDER", vs.m_strVersenderName);
						dBDatei.Put("VERSANDART", vs.m_strVersenderVersandart);
						dBDatei.Put("GEW_BERECH", vs.m_bGewichtAusArtikel);
						// DHLGEWICHT is written here and may be overwritten below by the DHL, DPD
						// cloud or GKP weight, so the last matching write wins: for s_iDPDCloud,
						// m_dDPDGewicht is stored, and getVersandart reads it back into every
						// weight field.
						dBDatei.Put("DHLGEWICHT", vs.m_dStandardGewicht);
						dBDatei.Put("BENUTZER", vs.m_strBenutzer);
						dBDatei.Put("BENUPWD", vs.m_strBenuPwd);
						dBDatei.Put("MAILEXPORT", vs.m_bMailExport);
						dBDatei.Put("TELEFONEXP", vs.m_bTelefonExport);

						// int.MaxValue and negative values are stored as an empty VSARTZOLL, which
						// getVersandart reads back as int.MaxValue.
						if (vs.m_iVsArtZoll < 0 || vs.m_iVsArtZoll == int.MaxValue)
						{
							dBDatei.Put("VSARTZOLL", "");
						}
						else
						{
							dBDatei.Put("VSARTZOLL", vs.m_iVsArtZoll.ToString());
						}

						dBDatei.Put("HAUSNR", vs.m_strErsatzHausNr);
						dBDatei.Put("S24TYP", (int)vs.m_eType);
						if (vs.m_iPaketdienst == AI_VersandParam.Versandart.s_iDHL || vs.m_iPaketdienst == AI_VersandParam.Versandart.s_iDHLGKPAPI )
						{
							dBDatei.Put("DHLPRODUKT", vs.m_strDHL_Produkt);
							dBDatei.Put("DHLSERVICE", vs.m_strDHL_Service);
							dBDatei.Put("DHLTEILNAH", vs.m_strDHL_Teilnahme);
							dBDatei.Put("DHLVERFAHR", vs.m_strDHL_Verfahren);
							dBDatei.Put("DHLNACHNAH", vs.m_strDHL_Nachnahme);
							dBDatei.Put("DHLSENDER", vs.m_strDHL_Sender);
							dBDatei.Put("DHLGEWICHT", vs.m_dDHLGewicht);
						}
						// NO_DHL_INI is always written as "J". After a save, getVersandart
						// therefore reads the DHL values from the DB fields and not from
						// ValdeZaDHL.ini.
						dBDatei.Put("NO_DHL_INI", "J");
						dBDatei.Put("DPD", vs.m_strDPD);
						dBDatei.Put("DPD_NN", vs.m_strDPD_NN);
                        dBDatei.Put("DPD_MAIL", vs.m_bDPDFlexMail?1:0);
						dBDatei.Put("DPDDATUMAD", vs.m_iDPDDatumAdd);
						dBDatei.Put("DPDFORMAT", vs.m_iDPDLblFormat);
						dBDatei.Put("DPDLBLPOS", vs.m_iDPDLblPos);
						// Only s_iDPDCloud stores its own weight in DHLGEWICHT.
						if (vs.m_iPaketdienst == AI_VersandParam.Versandart.s_iDPDCloud)
						{
							dBDatei.Put("DHLGEWICHT", vs.m_dDPDGewicht);
						}
						dBDatei.Put("DPDPKTINH", vs.m_strDPDPaketinhalt);
						// The UPS and Intraship writes sit in try blocks that swallow exceptions,
						// so a Put that throws skips the rest of its block but not the record.
						try
						{
							dBDatei.Put("UPSSERVICE", vs.m_strUPS_Service);
							dBDatei.Put("UPSFRANK", vs.m_strUPS_Frankatur);
							dBDatei.Put("UPSPAKET", vs.m_strUPS_Paket);
							dBDatei.Put("UPSSENDER", vs.m_strUPS_Sender);
							dBDatei.Put("INTRAFIRMA", vs.m_IntraFirma);
							dBDatei.Put("INTRAANSPR", vs.m_IntraAnsprechpartner);
							try
							{
								dBDatei.Put("INTRAMAIL", vs.m_IntraEmail);
								dBDatei.Put("INTRANN", vs.m_bIntraBelegloseNN);
								dBDatei.Put("INTRASEND", vs.m_bIntraSendMail);
								dBDatei.Put("INTRACC", vs.m_bIntraSendCC);
								dBDatei.Put("INTRACCADR", vs.m_strIntraCCEmail);
								dBDatei.Put("INTRAGEW", vs.m_dIntraGewicht);
							}
							catch (Exception)
							{} // nicht bei DHL EasyLog vorhanden!
							dBDatei.Put("INTRAPKART", vs.m_IntraPackArt);
							dBDatei.Put("INTRAKDNR", vs.m_IntraKundenNr);
							dBDatei.Put("INTRAPCODE", vs.m_IntraProduktcode);
							if (vs.m_iPaketdienst == AI_VersandParam.Versandart.s_iDHL_Intraship)
							{
								dBDatei.Put("DHLTEILNAH", vs.m_strDHL_Teilnahme);
								dBDatei.Put("DHLNACHNAH", vs.m_strDHL_Nachnahme);
							}
						}
						catch (Exception)
						{
						}
						try
						{
							dBDatei.Put("FREI1", vs.m_strFrei1);
							dBDatei.Put("FREI2", vs.m_strFrei2);
							dBDatei.Put("FREI3", vs.m_strFrei3);
							dBDatei.Put("FREI4", vs.m_strFrei4);
							dBDatei.Put("FREI5", vs.m_strFrei5);
							dBDatei.Put("FREI6", vs.m_strFrei6);
							dBDatei.Put("FREI7", vs.m_strFrei7);
							dBDatei.Put("FREI8", vs.m_strFrei8);
							dBDatei.Put("FREI9", vs.m_strFrei9);
							dBDatei.Put("FREI10", vs.m_strFrei10);
							dBDatei.Put("GKPMAPPING", vs.m_strGKPMapping);
							dBDatei.Put("PKT_LAENGE", vs.m_iPkt_Laenge);
							dBDatei.Put("PKT_BREITE", vs.m_iPkt_Breite);
							dBDatei.Put("PKT_HOEHE", vs.m_iPkt_Hoehe);
						}
						catch (Exception)
						{
							
						}
						dBDatei.Put("GKPRETPDF", vs.m_bGKPRetLblPDF);
						dBDatei.Put("GKPRETNODR", vs.m_bGKPRetLblKeinAusdruck);
						try
						{
							dBDatei.Put("GKPRESTAPI", vs.m_bGKPRESTAPI);
						}
						catch (Exception)
						{} // nicht bei DHL EasyLog vorhanden!
						// These branches run after the generic writes, so for s_iDHLGKP the DHL
						// columns end up with the GKP values, and for s_iDHLGKPAPI INTRAKDNR,
						// INTRAPKART, DPD_NN and DPD are overwritten with the account and return
						// fields.
						if (vs.m_iPaketdienst == AI_VersandParam.Versandart.s_iDHLGKP)
                        {
                            dBDatei.Put("DHLVERFAHR", vs.m_strGKPAbrechnungsnr);
                            dBDatei.Put("DHLPRODUKT", vs.m_strGKP_ProduktService);
                            dBDatei.Put("DHLTEILNAH", vs.m_strGKPAbrechnungsnrRetoure);
                            dBDatei.Put("DHLSERVICE", vs.m_strGKP_ProduktServiceRetoure);
                            dBDatei.Put("DHLGEWICHT", vs.m_dGKPGewicht);
                            dBDatei.Put("DHLSENDER", vs.m_strDHL_Sender);
						}
						else if (vs.m_iPaketdienst == AI_VersandParam.Versandart.s_iDHLGKPAPI)
						{
							dBDatei.Put("INTRAKDNR", vs.m_strGKPAbrechnungsnr);	// Übernahme in anderes Feld zur Kompatibilität
							dBDatei.Put("INTRAPKART", vs.m_strDHL_ProduktRet);
							dBDatei.Put("DPD_NN", vs.m_strDHL_TeilnahmeRet);
							dBDatei.Put("DPD", vs.m_strDHL_VerfahrenRet);
						}
						else if (vs.m_iPaketdienst == AI_VersandParam.Versandart.s_iOePost)
						{
							// s_iOePost puts product, label size and layout in DHL columns and the
							// return-label flag in INTRAPKART as "1" or empty.
							dBDatei.Put("DHLPRODUKT", vs.m_strOePostProduktCode);
							dBDatei.Put("DHLTEILNAH", vs.m_strOePostEtikettengroesse);
							dBDatei.Put("DHLVERFAHR", vs.m_strOePostPapierlayout);
							dBDatei.Put("INTRAPKART", vs.m_bOePostMitRetourenlabel?"1":string.Empty);
						}
						// Each appended record is written and unlocked before the next one.
						dBDatei.SchreibeAZ();
						dBDatei.unlock();
					}
				}
				return bError;
			}
		}
		/// <summary>
		/// Zahlarten setzen
		/// </summary>
		/// <param name="zahlarten"></param>
		/// <returns></returns>
		public static bool setZahlarten(AI_VersandParam.Zahlart[] zahlarten)
		{
			// Updates existing VSZALART records only; IDs not found or not lockable are skipped
			// without changing the result. Any exception returns false, otherwise true.
			try
			{
				using(TaldeVik.DBDatei dBDatei = new TaldeVik.DBDatei("VSZALART"))
				{
					if (!dBDatei.isValid())
					{
						return false;
					}
	                dBDatei.SetAutoAZ(false);
	                // Same padding as getText: with length 3, ID 12 is sought as "012".
	                string fmt = string.Format("{{0:D0{0}}}", dBDatei.GetFeldLen("ID"));
					foreach (AI_VersandParam.Zahlart za in zahlarten)
					{
						if (dBDatei.HISSeek(string.Format(fmt, za.m_iID)) == TaldeVik.DBCode.__r4success)
						{
							if (dBDatei.HISLock())
							{
								dBDatei.Put("TEXT", za.m_strText);
								dBDatei.Put("FIBUNOEXPO", za.m_bFibuNoExport);
								dBDatei.Put("FIBUDEBIT", za.m_strFibuDebit);
								dBDatei.Put("FIBUERLOES", za.m_strFibuErloes);
								dBDatei.Put("FIBUKOST", za.m_strFibuKost);
								// Active is stored inverted as NICHTAKTIV.
								dBDatei.Put("NICHTAKTIV", !za.m_bAktiv);
								dBDatei.Put("BEZAHLT", za.m_bBezahlt);
								dBDatei.PutZero("POS", za.m_iPos);
								dBDatei.SchreibeAZ();
								dBDatei.unlock();
							}
						}
					}
					return true;
				}
			}
			catch (Exception)
			{
				return false;
			}
		}

		/// <summary>
		/// Parses PACKDIENST. An empty value picks a default from the settings in the order
		/// VersandAoA (s_iDHL_Intraship), DHL polling (s_iDHL), DPD polling (s_iDPD), else 0; a
		/// non-numeric value gives 0. str must not be null, since its Length is read first.
		/// </summary>
		private static int getPaketDienst(string str)
		{
			if (str.Length == 0)
			{
				//gültiger Standard
				if (MiroRo.Misc.AI_Einstellungen.VersandAoA)
				{
					return AI_VersandParam.Versandart.s_iDHL_Intraship;
				}
				if (MiroRo.Misc.AI_Einstellungen.VersandDHLPoll)
				{
					return AI_VersandParam.Versandart.s_iDHL;
				}
				if (MiroRo.Misc.AI_Einstellungen.VersandDPDPoll)
				{
					return AI_VersandParam.Versandart.s_iDPD;
				}
				return 0;
			}
			try
			{
				return Convert.ToInt32(str);
			}
			catch (Exception)
			{
				//gültiger Standard
				return 0;
			}
		}
		#endregion
	}
}
