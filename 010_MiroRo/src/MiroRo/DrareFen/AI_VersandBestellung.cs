/*
 * Wraps a per-instance unmanaged pointer and a set of database file handles, and publishes the
 * fixed status, document-type, payment and origin codes as static read-only properties. The static
 * text helpers turn status codes into display strings: getBestPostext reads each text from the
 * database and falls back to a built-in literal, while getRechPostext uses fixed literals only.
 * Most configuration flags are read lazily from SYSTEM.MEM or INI files and kept in static fields
 * of Module1 or of this class. A negative Module1 field or a null string field means the value is
 * not yet read. The cache is filled on first access and then shared by every instance for the life
 * of the process.
 */
using System.Collections;
using System.Collections.Generic;
using System.IO;

namespace MiroRo.DrareFen
{

	public partial class AI_VersandBestellung : MDL_WrapperBase
	{
		protected FileStream m_fs;
		protected BinaryWriter m_writer;
		/// <summary>
		/// Database file handles, one per table named in the field suffix; this part of the class
		/// only declares them.
		/// </summary>
		protected TaldeVik.DBDatei m_VSK_BEST;
		protected TaldeVik.DBDatei m_VSP_BEST;
		protected TaldeVik.DBDatei m_VST_BEST;
		protected TaldeVik.DBDatei m_VST_BEPO;
		protected TaldeVik.DBDatei m_VSK_RECH;
		protected TaldeVik.DBDatei m_VSP_RECH;
		protected TaldeVik.DBDatei m_VST_RECH;
		protected TaldeVik.DBDatei m_VST_REPO;
		protected TaldeVik.DBDatei m_VSP_BDZV;
		protected TaldeVik.DBDatei m_VSK_LIEF;
		protected TaldeVik.DBDatei m_VSP_LIEF;
		protected TaldeVik.DBDatei m_VST_LIEF;
		protected TaldeVik.DBDatei m_VST_LIPO;

		private bool m_bDisposed;

		/// <summary>
		/// Unmanaged pointer owned by each instance, unlike the static pointers below, which every
		/// instance shares.
		/// </summary>
		private unsafe CAI_VersandBestellung* m_pVerBest;
		/// <summary>
		/// Static native pointers and lists start as null and are shared across all instances.
		/// </summary>
		private static unsafe CAI_Kunde* s_pKunde = null;
		private static unsafe CAI_Artikel* s_pArtikel = null;

		private static unsafe CAI_Personal* s_pPersonal = null;
		private static ArrayList s_alStrIArtNr = null;
		private static List<string> s_lStrKundNr = null;
		private static MiroRo.Kunden.AI_Kunde s_pAoAKunde = null;

		/// <summary>
		/// The flag b becomes true only after both init and initUnmanagedPtr return. If either
		/// throws, the finally block calls base.Dispose(true) to release what was already set up,
		/// and the exception still propagates because there is no catch. init must run before
		/// initUnmanagedPtr.
		/// </summary>
		public AI_VersandBestellung(string strBestellNr)
		{
			var b = false;
			try
			{
				init();
				initUnmanagedPtr(strBestellNr);
				b = true;
			}
			finally
			{
				if (!b)
				{
					base.Dispose(true);
				}
			}
		}

		/// <summary>
		/// Same guarded two-step setup as the order-number constructor, except that
		/// initUnmanagedPtr gets no argument.
		/// </summary>
		public AI_VersandBestellung()
		{
			var b = false;
			try
			{
				init();
				initUnmanagedPtr();
				b = true;
			}
			finally
			{
				if (!b)
				{
					base.Dispose(true);
				}
			}
		}

		/// <summary>
		/// Forwards to kcj on this instance and adds nothing of its own.
		/// </summary>
		private void ExecuteDeferred()
		{
			this.kcj();
		}

		/// <summary>
		/// Delegates entirely to AI_VersandParam.Zahlart.getText, so unknown codes behave as that
		/// method decides.
		/// </summary>
		public static string getZahlartText(int iZahlart)
		{
			return AI_VersandParam.Zahlart.getText(iZahlart);
		}

		/// <summary>
		/// Passes the code straight to Module1.jvl and returns its double result unchanged.
		/// </summary>
		public static double getVersandkosten(int iVSKosten)
		{
			return Module1.jvl(iVSKosten);
		}

		/// <summary>
		/// The status constants are properties, not const fields, so they cannot serve as case
		/// labels; an if/else chain is used instead. Each matching branch queries DBGetText(113, 3,
		/// n) on every call and overwrites the matching static text field, so the field is
		/// refreshed rather than reused. If the text trims to empty, the German literal replaces
		/// it. A non-blank text is returned untrimmed.
		/// </summary>
		public static string getBestPostext(int iPosStatus)
		{
			string tmpgetBestPostext;
			// Example: status 8 (VERSANDT) reads entry 223; if that entry is blank, "versandt" is
			// returned. Status 7, 10, 11 or any other value has no branch and gets a single space.
			if (iPosStatus == (AI_VersandBestellung.STATUS_BESTPOS_UNDEFINIERT))
			{
				s_strSTATUSTXT_BESTPOS_UNDEFINIERT = TaldeVik.DBCode.DBGetText(113, 3, 5);
				if (s_strSTATUSTXT_BESTPOS_UNDEFINIERT.Trim().Length == 0)
				{
					s_strSTATUSTXT_BESTPOS_UNDEFINIERT = "unbearbeitet";
				}
				tmpgetBestPostext = s_strSTATUSTXT_BESTPOS_UNDEFINIERT;
			}
			else if (iPosStatus == (AI_VersandBestellung.STATUS_BESTPOS_NICHTMEHR_LIEFERBAR))
			{
				s_strSTATUSTXT_BESTPOS_NICHTMEHR_LIEFERBAR = TaldeVik.DBCode.DBGetText(113, 3, 217);
				if (s_strSTATUSTXT_BESTPOS_NICHTMEHR_LIEFERBAR.Trim().Length == 0)
				{
					s_strSTATUSTXT_BESTPOS_NICHTMEHR_LIEFERBAR = "nicht mehr lieferbar";
				}
				tmpgetBestPostext = s_strSTATUSTXT_BESTPOS_NICHTMEHR_LIEFERBAR;
			}
			else if (iPosStatus == (AI_VersandBestellung.STATUS_BESTPOS_LIEFERBAR))
			{
				s_strSTATUSTXT_BESTPOS_LIEFERBAR = TaldeVik.DBCode.DBGetText(113, 3, 218);
				if (s_strSTATUSTXT_BESTPOS_LIEFERBAR.Trim().Length == 0)
				{
					s_strSTATUSTXT_BESTPOS_LIEFERBAR = "lieferbar";
				}
				tmpgetBestPostext = s_strSTATUSTXT_BESTPOS_LIEFERBAR;
			}
			else if (iPosStatus == (AI_VersandBestellung.STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET))
			{
				s_strSTATUSTXT_BESTPOS_FILIALANFORDERUNG_ERWARTET = TaldeVik.DBCode.DBGetText(113, 3, 219);
				if (s_strSTATUSTXT_BESTPOS_FILIALANFORDERUNG_ERWARTET.Trim().Length == 0)
				{
					s_strSTATUSTXT_BESTPOS_FILIALANFORDERUNG_ERWARTET = "Filialanforderung erwartet";
				}
				tmpgetBestPostext = s_strSTATUSTXT_BESTPOS_FILIALANFORDERUNG_ERWARTET;
			}
			else if (iPosStatus == (AI_VersandBestellung.STATUS_BESTPOS_WARENEINGANG_ERWARTET))
			{
				s_strSTATUSTXT_BESTPOS_WARENEINGANG_ERWARTET = TaldeVik.DBCode.DBGetText(113, 3, 220);
				if (s_strSTATUSTXT_BESTPOS_WARENEINGANG_ERWARTET.Trim().Length == 0)
				{
					s_strSTATUSTXT_BESTPOS_WARENEINGANG_ERWARTET = "Wareneingang erwartet";
				}
				tmpgetBestPostext = s_strSTATUSTXT_BESTPOS_WARENEINGANG_ERWARTET;
			}
			else if (iPosStatus == (AI_VersandBestellung.STATUS_BESTPOS_KUNDENBESTELLUNG_ERWARTET))
			{
				s_strSTATUSTXT_BESTPOS_KUNDENBESTELLUNG_ERWARTET = TaldeVik.DBCode.DBGetText(113, 3, 221);
				if (s_strSTATUSTXT_BESTPOS_KUNDENBESTELLUNG_ERWARTET.Trim().Length == 0)
				{
					s_strSTATUSTXT_BESTPOS_KUNDENBESTELLUNG_ERWARTET = "Kundenbestellung erwartet";
				}
				tmpgetBestPostext = s_strSTATUSTXT_BESTPOS_KUNDENBESTELLUNG_ERWARTET;
			}
			else if (iPosStatus == (AI_VersandBestellung.STATUS_BESTPOS_INBERABEITUNG))
			{
				s_strSTATUSTXT_BESTPOS_INBEARBEITUNG = TaldeVik.DBCode.DBGetText(113, 3, 222);
				if (s_strSTATUSTXT_BESTPOS_INBEARBEITUNG.Trim().Length == 0)
				{
					s_strSTATUSTXT_BESTPOS_INBEARBEITUNG = "in Bearbeitung";
				}
				tmpgetBestPostext = s_strSTATUSTXT_BESTPOS_INBEARBEITUNG;
			}
			else if (iPosStatus == (AI_VersandBestellung.STATUS_BESTPOS_VERSANDT))
			{
				s_strSTATUSTXT_BESTPOS_VERSANDT = TaldeVik.DBCode.DBGetText(113, 3, 223);
				if (s_strSTATUSTXT_BESTPOS_VERSANDT.Trim().Length == 0)
				{
					s_strSTATUSTXT_BESTPOS_VERSANDT = "versandt";
				}
				tmpgetBestPostext = s_strSTATUSTXT_BESTPOS_VERSANDT;
			}
			else if (iPosStatus == (AI_VersandBestellung.STATUS_BESTPOS_STORNIERT))
			{
				s_strSTATUSTXT_BESTPOS_STORNIERT = TaldeVik.DBCode.DBGetText(113, 3, 224);
				if (s_strSTATUSTXT_BESTPOS_STORNIERT.Trim().Length == 0)
				{
					s_strSTATUSTXT_BESTPOS_STORNIERT = "storniert";
				}
				tmpgetBestPostext = s_strSTATUSTXT_BESTPOS_STORNIERT;
			}
			else if (iPosStatus == (AI_VersandBestellung.STATUS_BESTPOS_RETOURNIERT))
			{
				s_strSTATUSTXT_BESTPOS_RETOURNIERT = TaldeVik.DBCode.DBGetText(113, 3, 225);
				if (s_strSTATUSTXT_BESTPOS_RETOURNIERT.Trim().Length == 0)
				{
					s_strSTATUSTXT_BESTPOS_RETOURNIERT = "retourniert";
				}
				tmpgetBestPostext = s_strSTATUSTXT_BESTPOS_RETOURNIERT;
			}
			else if (iPosStatus == (AI_VersandBestellung.STATUS_BESTPOS_TEILWEISE_RETOURNIERT))
			{
				s_strSTATUSTXT_BESTPOS_TEILWEISE_RETOURNIERT = TaldeVik.DBCode.DBGetText(113, 3, 226);
				if (s_strSTATUSTXT_BESTPOS_TEILWEISE_RETOURNIERT.Trim().Length == 0)
				{
					s_strSTATUSTXT_BESTPOS_TEILWEISE_RETOURNIERT = "teilweise retourniert";
				}
				tmpgetBestPostext = s_strSTATUSTXT_BESTPOS_TEILWEISE_RETOURNIERT;
			}
			else
			{
				// A single space, not an empty string, marks an unknown position status.
				tmpgetBestPostext = " ";
			}
			return tmpgetBestPostext;
		}

		/// <summary>
		/// Uses fixed literals with no database lookup. Both position status 5 and the
		/// whole-invoice status 99 map to "storniert". Nachlass 88 maps to "Rabatt" and Aufschlag
		/// 77 to "Aufschlag". Anything else, for example 4, gives a single space.
		/// </summary>
		public static string getRechPostext(int iRechPosStatus)
		{
			string tmpgetRechPostext;
			if (iRechPosStatus == (AI_VersandBestellung.STATUS_RECHPOS_LIEFERBAR))
			{
				tmpgetRechPostext = "lieferbar";
			}
			else if (iRechPosStatus == (AI_VersandBestellung.STATUS_RECHPOS_NICHTMEHR_LIEFERBAR))
			{
				tmpgetRechPostext = "nicht mehr lieferbar";
			}
			else if (iRechPosStatus == (AI_VersandBestellung.STATUS_RECHPOS_WIRD_NACHGELIEFERT))
			{
				tmpgetRechPostext = "wird nachgeliefert";
			}
			else if (iRechPosStatus == (AI_VersandBestellung.STATUS_RECHPOS_STORNIERT) || iRechPosStatus == (AI_VersandBestellung.STATUS_RECH_STORNIERT))
			{
				tmpgetRechPostext = "storniert";
			}
			else if (iRechPosStatus == (AI_VersandBestellung.STATUS_RECHPOS_NACHLASS))
			{
				tmpgetRechPostext = "Rabatt";
			}
			else if (iRechPosStatus == (AI_VersandBestellung.STATUS_RECHPOS_AUFSCHLAG))
			{
				tmpgetRechPostext = "Aufschlag";
			}
			else
			{
				tmpgetRechPostext = " ";
			}
			return tmpgetRechPostext;
		}

		/*class constants properties*/
		public static int DOKUMENTTYP_BESTELLUNG
		{
			// Each constant getter returns a fixed literal through a temporary. The document type
			// values run 1 to 6 in declaration order.
			get
			{
				int tmpDOKUMENTTYP_BESTELLUNG;
				tmpDOKUMENTTYP_BESTELLUNG = 1;
				return tmpDOKUMENTTYP_BESTELLUNG;
			}
		}

		public static int DOKUMENTTYP_LIEFERSCHEIN
		{
			get
			{
				int tmpDOKUMENTTYP_LIEFERSCHEIN;
				tmpDOKUMENTTYP_LIEFERSCHEIN = 2;
				return tmpDOKUMENTTYP_LIEFERSCHEIN;
			}
		}

		public static int DOKUMENTTYP_RECHNUNG
		{
			get
			{
				int tmpDOKUMENTTYP_RECHNUNG;
				tmpDOKUMENTTYP_RECHNUNG = 3;
				return tmpDOKUMENTTYP_RECHNUNG;
			}
		}

		public static int DOKUMENTTYP_RABATT
		{
			get
			{
				int tmpDOKUMENTTYP_RABATT;
				tmpDOKUMENTTYP_RABATT = 4;
				return tmpDOKUMENTTYP_RABATT;
			}
		}

		public static int DOKUMENTTYP_STORNO
		{
			get
			{
				int tmpDOKUMENTTYP_STORNO;
				tmpDOKUMENTTYP_STORNO = 5;
				return tmpDOKUMENTTYP_STORNO;
			}
		}

		public static int DOKUMENTTYP_RETOURE
		{
			get
			{
				int tmpDOKUMENTTYP_RETOURE;
				tmpDOKUMENTTYP_RETOURE = 6;
				return tmpDOKUMENTTYP_RETOURE;
			}
		}

		public static int STATUS_BEST_NULL
		{
			// Order status values run 0 to 7, then jump to 10 and 11; 8 and 9 are not used in this
			// set.
			get
			{
				int tmpSTATUS_BEST_NULL;
				tmpSTATUS_BEST_NULL = 0;
				return tmpSTATUS_BEST_NULL;
			}
		}

		public static int STATUS_BEST_NICHT_VERSANDFERTIG
		{
			get
			{
				int tmpSTATUS_BEST_NICHT_VERSANDFERTIG;
				tmpSTATUS_BEST_NICHT_VERSANDFERTIG = 1;
				return tmpSTATUS_BEST_NICHT_VERSANDFERTIG;
			}
		}

		public static int STATUS_BEST_TEILWEISE_VERSANDFERTIG
		{
			get
			{
				int tmpSTATUS_BEST_TEILWEISE_VERSANDFERTIG;
				tmpSTATUS_BEST_TEILWEISE_VERSANDFERTIG = 2;
				return tmpSTATUS_BEST_TEILWEISE_VERSANDFERTIG;
			}
		}

		public static int STATUS_BEST_VOLLSTAENDIG_VERSANDFERTIG
		{
			get
			{
				int tmpSTATUS_BEST_VOLLSTAENDIG_VERSANDFERTIG;
				tmpSTATUS_BEST_VOLLSTAENDIG_VERSANDFERTIG = 3;
				return tmpSTATUS_BEST_VOLLSTAENDIG_VERSANDFERTIG;
			}
		}

		public static int STATUS_BEST_TEILWEISE_VERSANDT
		{
			get
			{
				int tmpSTATUS_BEST_TEILWEISE_VERSANDT;
				tmpSTATUS_BEST_TEILWEISE_VERSANDT = 4;
				return tmpSTATUS_BEST_TEILWEISE_VERSANDT;
			}
		}

		public static int STATUS_BEST_VOLLSTAENDIG_VERSANDT
		{
			get
			{
				int tmpSTATUS_BEST_VOLLSTAENDIG_VERSANDT;
				tmpSTATUS_BEST_VOLLSTAENDIG_VERSANDT = 5;
				return tmpSTATUS_BEST_VOLLSTAENDIG_VERSANDT;
			}
		}

		public static int STATUS_BEST_TEILWEISE_INBERABEITUNG
		{
			get
			{
				int tmpSTATUS_BEST_TEILWEISE_INBERABEITUNG;
				tmpSTATUS_BEST_TEILWEISE_INBERABEITUNG = 6;
				return tmpSTATUS_BEST_TEILWEISE_INBERABEITUNG;
			}
		}

		public static int STATUS_BEST_VOLLSTAENDIG_INBEARBEITUNG
		{
			get
			{
				int tmpSTATUS_BEST_VOLLSTAENDIG_INBEARBEITUNG;
				tmpSTATUS_BEST_VOLLSTAENDIG_INBEARBEITUNG = 7;
				return tmpSTATUS_BEST_VOLLSTAENDIG_INBEARBEITUNG;
			}
		}

		public static int STATUS_BEST_VOLLSTAENDIG_STORNIERT
		{
			get
			{
				int tmpSTATUS_BEST_VOLLSTAENDIG_STORNIERT;
				tmpSTATUS_BEST_VOLLSTAENDIG_STORNIERT = 10;
				return tmpSTATUS_BEST_VOLLSTAENDIG_STORNIERT;
			}
		}

		public static int STATUS_BEST_VOLLSTAENDIG_RETOURNIERT
		{
			get
			{
				int tmpSTATUS_BEST_VOLLSTAENDIG_RETOURNIERT;
				tmpSTATUS_BEST_VOLLSTAENDIG_RETOURNIERT = 11;
				return tmpSTATUS_BEST_VOLLSTAENDIG_RETOURNIERT;
			}
		}
		/// <summary>
		/// Delegates entirely to AI_VersandBestellungCS.istXMLExportFil and returns its int
		/// unchanged.
		/// </summary>
		public static int istXMLExportFil(string strFil)
		{
			return AI_VersandBestellungCS.istXMLExportFil(strFil);
		}

		public static int STATUS_BESTPOS_UNDEFINIERT
		{
			// Position status values are 0 to 6, then 8, 9, 12 and 13. getBestPostext has one
			// branch for each of these eleven values.
			get
			{
				int tmpSTATUS_BESTPOS_UNDEFINIERT;
				tmpSTATUS_BESTPOS_UNDEFINIERT = 0;
				return tmpSTATUS_BESTPOS_UNDEFINIERT;
			}
		}

		public static int STATUS_BESTPOS_LIEFERBAR
		{
			get
			{
				int tmpSTATUS_BESTPOS_LIEFERBAR;
				tmpSTATUS_BESTPOS_LIEFERBAR = 1;
				return tmpSTATUS_BESTPOS_LIEFERBAR;
			}
		}

		public static int STATUS_BESTPOS_NICHTMEHR_LIEFERBAR
		{
			get
			{
				int tmpSTATUS_BESTPOS_NICHTMEHR_LIEFERBAR;
				tmpSTATUS_BESTPOS_NICHTMEHR_LIEFERBAR = 2;
				return tmpSTATUS_BESTPOS_NICHTMEHR_LIEFERBAR;
			}
		}

		public static int STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET
		{
			get
			{
				int tmpSTATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET;
				tmpSTATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET = 3;
				return tmpSTATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET;
			}
		}

		public static int STATUS_BESTPOS_WARENEINGANG_ERWARTET
		{
			get
			{
				int tmpSTATUS_BESTPOS_WARENEINGANG_ERWARTET;
				tmpSTATUS_BESTPOS_WARENEINGANG_ERWARTET = 4;
				return tmpSTATUS_BESTPOS_WARENEINGANG_ERWARTET;
			}
		}

		public static int STATUS_BESTPOS_KUNDENBESTELLUNG_ERWARTET
		{
			get
			{
				int tmpSTATUS_BESTPOS_KUNDENBESTELLUNG_ERWARTET;
				tmpSTATUS_BESTPOS_KUNDENBESTELLUNG_ERWARTET = 5;
				return tmpSTATUS_BESTPOS_KUNDENBESTELLUNG_ERWARTET;
			}
		}

		public static int STATUS_BESTPOS_INBERABEITUNG
		{
			get
			{
				int tmpSTATUS_BESTPOS_INBERABEITUNG;
				tmpSTATUS_BESTPOS_INBERABEITUNG = 6;
				return tmpSTATUS_BESTPOS_INBERABEITUNG;
			}
		}

		public static int STATUS_BESTPOS_VERSANDT
		{
			get
			{
				int tmpSTATUS_BESTPOS_VERSANDT;
				tmpSTATUS_BESTPOS_VERSANDT = 8;
				return tmpSTATUS_BESTPOS_VERSANDT;
			}
		}

		public static int STATUS_BESTPOS_STORNIERT
		{
			get
			{
				int tmpSTATUS_BESTPOS_STORNIERT;
				tmpSTATUS_BESTPOS_STORNIERT = 9;
				return tmpSTATUS_BESTPOS_STORNIERT;
			}
		}

		public static int STATUS_BESTPOS_RETOURNIERT
		{
			get
			{
				int tmpSTATUS_BESTPOS_RETOURNIERT;
				tmpSTATUS_BESTPOS_RETOURNIERT = 12;
				return tmpSTATUS_BESTPOS_RETOURNIERT;
			}
		}

		public static int STATUS_BESTPOS_TEILWEISE_RETOURNIERT
		{
			get
			{
				int tmpSTATUS_BESTPOS_TEILWEISE_RETOURNIERT;
				tmpSTATUS_BESTPOS_TEILWEISE_RETOURNIERT = 13;
				return tmpSTATUS_BESTPOS_TEILWEISE_RETOURNIERT;
			}
		}

		public static int STATUS_RECH_ERZEUGT
		{
			// Invoice status values are not ascending in declaration order: BEZAHLT is 5 and
			// ERZEUGT_BEZAHLT is 6. STORNIERT is 99, which getRechPostext also accepts.
			get
			{
				int tmpSTATUS_RECH_ERZEUGT;
				tmpSTATUS_RECH_ERZEUGT = 0;
				return tmpSTATUS_RECH_ERZEUGT;
			}
		}

		public static int STATUS_RECH_OFFEN
		{
			get
			{
				int tmpSTATUS_RECH_OFFEN;
				tmpSTATUS_RECH_OFFEN = 1;
				return tmpSTATUS_RECH_OFFEN;
			}
		}

		public static int STATUS_RECH_ERZEUGT_BEZAHLT
		{
			get
			{
				int tmpSTATUS_RECH_ERZEUGT_BEZAHLT;
				tmpSTATUS_RECH_ERZEUGT_BEZAHLT = 6;
				return tmpSTATUS_RECH_ERZEUGT_BEZAHLT;
			}
		}

		public static int STATUS_RECH_BEZAHLT
		{
			get
			{
				int tmpSTATUS_RECH_BEZAHLT;
				tmpSTATUS_RECH_BEZAHLT = 5;
				return tmpSTATUS_RECH_BEZAHLT;
			}
		}

		public static int STATUS_RECH_STORNIERT
		{
			get
			{
				int tmpSTATUS_RECH_STORNIERT;
				tmpSTATUS_RECH_STORNIERT = 99;
				return tmpSTATUS_RECH_STORNIERT;
			}
		}

		public static int STATUS_RECHPOS_LIEFERBAR
		{
			// Invoice position values are 1, 2, 3 and 5, plus 88 for Nachlass and 77 for
			// Aufschlag; getRechPostext covers all six.
			get
			{
				int tmpSTATUS_RECHPOS_LIEFERBAR;
				tmpSTATUS_RECHPOS_LIEFERBAR = 1;
				return tmpSTATUS_RECHPOS_LIEFERBAR;
			}
		}

		public static int STATUS_RECHPOS_NICHTMEHR_LIEFERBAR
		{
			get
			{
				int tmpSTATUS_RECHPOS_NICHTMEHR_LIEFERBAR;
				tmpSTATUS_RECHPOS_NICHTMEHR_LIEFERBAR = 2;
				return tmpSTATUS_RECHPOS_NICHTMEHR_LIEFERBAR;
			}
		}

		public static int STATUS_RECHPOS_WIRD_NACHGELIEFERT
		{
			get
			{
				int tmpSTATUS_RECHPOS_WIRD_NACHGELIEFERT;
				tmpSTATUS_RECHPOS_WIRD_NACHGELIEFERT = 3;
				return tmpSTATUS_RECHPOS_WIRD_NACHGELIEFERT;
			}
		}

		public static int STATUS_RECHPOS_STORNIERT
		{
			get
			{
				int tmpSTATUS_RECHPOS_STORNIERT;
				tmpSTATUS_RECHPOS_STORNIERT = 5;
				return tmpSTATUS_RECHPOS_STORNIERT;
			}
		}

		public static int STATUS_RECHPOS_NACHLASS
		{
			get
			{
				int tmpSTATUS_RECHPOS_NACHLASS;
				tmpSTATUS_RECHPOS_NACHLASS = 88;
				return tmpSTATUS_RECHPOS_NACHLASS;
			}
		}

		public static int STATUS_RECHPOS_AUFSCHLAG
		{
			get
			{
				int tmpSTATUS_RECHPOS_AUFSCHLAG;
				tmpSTATUS_RECHPOS_AUFSCHLAG = 77;
				return tmpSTATUS_RECHPOS_AUFSCHLAG;
			}
		}

		public static int STATUS_RUEST_KEIN_RUESTEN
		{
			// Preparation status values run 0 to 4.
			get
			{
				int tmpSTATUS_RUEST_KEIN_RUESTEN;
				tmpSTATUS_RUEST_KEIN_RUESTEN = 0;
				return tmpSTATUS_RUEST_KEIN_RUESTEN;
			}
		}

		public static int STATUS_RUEST_ZU_RUESTEN
		{
			get
			{
				int tmpSTATUS_RUEST_ZU_RUESTEN;
				tmpSTATUS_RUEST_ZU_RUESTEN = 1;
				return tmpSTATUS_RUEST_ZU_RUESTEN;
			}
		}

		public static int STATUS_RUEST_WIRD_GERUESTET
		{
			get
			{
				int tmpSTATUS_RUEST_WIRD_GERUESTET;
				tmpSTATUS_RUEST_WIRD_GERUESTET = 2;
				return tmpSTATUS_RUEST_WIRD_GERUESTET;
			}
		}

		public static int STATUS_RUEST_GEPARKT
		{
			get
			{
				int tmpSTATUS_RUEST_GEPARKT;
				tmpSTATUS_RUEST_GEPARKT = 3;
				return tmpSTATUS_RUEST_GEPARKT;
			}
		}

		public static int STATUS_RUEST_ZU_DRUCKEN
		{
			get
			{
				int tmpSTATUS_RUEST_ZU_DRUCKEN;
				tmpSTATUS_RUEST_ZU_DRUCKEN = 4;
				return tmpSTATUS_RUEST_ZU_DRUCKEN;
			}
		}

		public static int STATUS_LIEF_DRUCKBEREIT
		{
			// Delivery-note status values are 1 and 2.
			get
			{
				int tmpSTATUS_LIEF_DRUCKBEREIT;
				tmpSTATUS_LIEF_DRUCKBEREIT = 1;
				return tmpSTATUS_LIEF_DRUCKBEREIT;
			}
		}

		public static int STATUS_LIEF_GEDRUCKT
		{
			get
			{
				int tmpSTATUS_LIEF_GEDRUCKT;
				tmpSTATUS_LIEF_GEDRUCKT = 2;
				return tmpSTATUS_LIEF_GEDRUCKT;
			}
		}

		public static int STATUS_GUTS_UNDEFINIERT
		{
			get
			{
				int tmpSTATUS_GUTS_UNDEFINIERT;
				tmpSTATUS_GUTS_UNDEFINIERT = 0;
				return tmpSTATUS_GUTS_UNDEFINIERT;
			}
		}

		public static int VERSANDKOSTEN_NEIN
		{
			// Shipping cost codes run 0 to 4.
			get
			{
				int tmpVERSANDKOSTEN_NEIN;
				tmpVERSANDKOSTEN_NEIN = 0;
				return tmpVERSANDKOSTEN_NEIN;
			}
		}

		public static int VERSANDKOSTEN_JA
		{
			get
			{
				int tmpVERSANDKOSTEN_JA;
				tmpVERSANDKOSTEN_JA = 1;
				return tmpVERSANDKOSTEN_JA;
			}
		}

		public static int VERSANDKOSTEN_EXPRESS
		{
			get
			{
				int tmpVERSANDKOSTEN_EXPRESS;
				tmpVERSANDKOSTEN_EXPRESS = 2;
				return tmpVERSANDKOSTEN_EXPRESS;
			}
		}

		public static int VERSANDKOSTEN_AUSLAND
		{
			get
			{
				int tmpVERSANDKOSTEN_AUSLAND;
				tmpVERSANDKOSTEN_AUSLAND = 3;
				return tmpVERSANDKOSTEN_AUSLAND;
			}
		}

		public static int VERSANDKOSTEN_PAECKCHEN
		{
			get
			{
				int tmpVERSANDKOSTEN_PAECKCHEN;
				tmpVERSANDKOSTEN_PAECKCHEN = 4;
				return tmpVERSANDKOSTEN_PAECKCHEN;
			}
		}

		public static int ZAHLART_KASSE
		{
			// Payment codes are not in declaration order: KASSE is 0 and BAR is 11, UEBERWEISUNG
			// is 99, and the rest cover 1 to 16. No two codes share a value.
			get
			{
				int tmpZAHLART_KASSE;
				tmpZAHLART_KASSE = 0;
				return tmpZAHLART_KASSE;
			}
		}

		public static int ZAHLART_BAR
		{
			get
			{
				int tmpZAHLART_BAR;
				tmpZAHLART_BAR = 11;
				return tmpZAHLART_BAR;
			}
		}

		public static int ZAHLART_NACHNAHME
		{
			get
			{
				int tmpZAHLART_NACHNAHME;
				tmpZAHLART_NACHNAHME = 1;
				return tmpZAHLART_NACHNAHME;
			}
		}

		public static int ZAHLART_RECHNUNG
		{
			get
			{
				int tmpZAHLART_RECHNUNG;
				tmpZAHLART_RECHNUNG = 2;
				return tmpZAHLART_RECHNUNG;
			}
		}

		public static int ZAHLART_KREDITKARTE
		{
			get
			{
				int tmpZAHLART_KREDITKARTE;
				tmpZAHLART_KREDITKARTE = 3;
				return tmpZAHLART_KREDITKARTE;
			}
		}

		public static int ZAHLART_LASTSCHRIFT
		{
			get
			{
				int tmpZAHLART_LASTSCHRIFT;
				tmpZAHLART_LASTSCHRIFT = 4;
				return tmpZAHLART_LASTSCHRIFT;
			}
		}

		public static int ZAHLART_PAYMORROW
		{
			get
			{
				int tmpZAHLART_PAYMORROW;
				tmpZAHLART_PAYMORROW = 12;
				return tmpZAHLART_PAYMORROW;
			}
		}

		public static int ZAHLART_AMAZON
		{
			get
			{
				int tmpZAHLART_AMAZON;
				tmpZAHLART_AMAZON = 5;
				return tmpZAHLART_AMAZON;
			}
		}

		public static int ZAHLART_PAYPAL
		{
			get
			{
				int tmpZAHLART_PAYPAL;
				tmpZAHLART_PAYPAL = 6;
				return tmpZAHLART_PAYPAL;
			}
		}

		public static int ZAHLART_VORKASSE
		{
			get
			{
				int tmpZAHLART_VORKASSE;
				tmpZAHLART_VORKASSE = 7;
				return tmpZAHLART_VORKASSE;
			}
		}

		public static int ZAHLART_UEBERWEISUNG
		{
			get
			{
				int tmpZAHLART_UEBERWEISUNG;
				tmpZAHLART_UEBERWEISUNG = 99;
				return tmpZAHLART_UEBERWEISUNG;
			}
		}

		public static int ZAHLART_GUTSCHEIN
		{
			get
			{
				int tmpZAHLART_GUTSCHEIN;
				tmpZAHLART_GUTSCHEIN = 8;
				return tmpZAHLART_GUTSCHEIN;
			}
		}

		public static int ZAHLART_GIROPAY
		{
			get
			{
				int tmpZAHLART_GIROPAY;
				tmpZAHLART_GIROPAY = 9;
				return tmpZAHLART_GIROPAY;
			}
		}

		public static int ZAHLART_SOFORTUEBERWEISUNG
		{
			get
			{
				int tmpZAHLART_SOFORTUEBERWEISUNG;
				tmpZAHLART_SOFORTUEBERWEISUNG = 10;
				return tmpZAHLART_SOFORTUEBERWEISUNG;
			}
		}

		public static int ZAHLART_SHOPGATE
		{
			get
			{
				int tmpZAHLART_SHOPGATE;
				tmpZAHLART_SHOPGATE = 13;
				return tmpZAHLART_SHOPGATE;
			}
		}

		public static int ZAHLART_BILLSAFE
		{
			get
			{
				int tmpZAHLART_BILLSAFE;
				tmpZAHLART_BILLSAFE = 14;
				return tmpZAHLART_BILLSAFE;
			}
		}

		public static int ZAHLART_AMAZON_PAYMENTS
		{
			get
			{
				int tmpZAHLART_AMAZON_PAYMENTS;
				tmpZAHLART_AMAZON_PAYMENTS = 15;
				return tmpZAHLART_AMAZON_PAYMENTS;
			}
		}

		public static int ZAHLART_SCHUHE_DE
		{
			get
			{
				int tmpZAHLART_SCHUHE_DE;
				tmpZAHLART_SCHUHE_DE = 16;
				return tmpZAHLART_SCHUHE_DE;
			}
		}

		public static int VERSANDHERKUNFT_TELEFON
		{
			// Origin codes are 1, 2 and 3, then FILIALE 0 and AUSWAHL 9.
			get
			{
				int tmpVERSANDHERKUNFT_TELEFON;
				tmpVERSANDHERKUNFT_TELEFON = 1;
				return tmpVERSANDHERKUNFT_TELEFON;
			}
		}

		public static int VERSANDHERKUNFT_FAXPOST
		{
			get
			{
				int tmpVERSANDHERKUNFT_FAXPOST;
				tmpVERSANDHERKUNFT_FAXPOST = 2;
				return tmpVERSANDHERKUNFT_FAXPOST;
			}
		}

		public static int VERSANDHERKUNFT_ONLINESHOP
		{
			get
			{
				int tmpVERSANDHERKUNFT_ONLINESHOP;
				tmpVERSANDHERKUNFT_ONLINESHOP = 3;
				return tmpVERSANDHERKUNFT_ONLINESHOP;
			}
		}

		public static int VERSANDHERKUNFT_FILIALE
		{
			get
			{
				int tmpVERSANDHERKUNFT_FILIALE;
				tmpVERSANDHERKUNFT_FILIALE = 0;
				return tmpVERSANDHERKUNFT_FILIALE;
			}
		}

		public static int VERSANDHERKUNFT_AUSWAHL
		{
			get
			{
				int tmpVERSANDHERKUNFT_AUSWAHL;
				tmpVERSANDHERKUNFT_AUSWAHL = 9;
				return tmpVERSANDHERKUNFT_AUSWAHL;
			}
		}

		public static int MailTrigger_RechDruck
		{
			// Unlike the literal constants, the mail trigger codes are read from Module1 static
			// fields on every access. Their values are whatever those fields hold at that moment.
			get
			{
				int MailTrigger_RechDruck_ = Module1.bdd;
				return MailTrigger_RechDruck_;
			}
		}

		public static int MailTrigger_RechErzeug
		{
			get
			{
				int MailTrigger_RechErzeug_ = Module1.bdc;
				return MailTrigger_RechErzeug_;
			}
		}

		public static int MailTrigger_LiefDruck
		{
			get
			{
				int MailTrigger_LiefDruck_ = Module1.bdb;
				return MailTrigger_LiefDruck_;
			}
		}

		public static int MailTrigger_Retoure
		{
			get
			{
				int MailTrigger_Retoure_ = Module1.bda;
				return MailTrigger_Retoure_;
			}
		}

		public static int MailTrigger_Import
		{
			get
			{
				int MailTrigger_Import_ = Module1.bcz;
				return MailTrigger_Import_;
			}
		}

		public static int MailTrigger_TrackImport
		{
			get
			{
				int MailTrigger_TrackImport_ = Module1.bcy;
				return MailTrigger_TrackImport_;
			}
		}

		public static int StatusTrigger_RechDruck
		{
			// Status trigger codes run 0 to 9 with no gaps or duplicates.
			get
			{
				int StatusTrigger_RechDruck_ = 0;
				return StatusTrigger_RechDruck_;
			}
		}

		public static int StatusTrigger_RetoureImStapel
		{
			get
			{
				int StatusTrigger_RetoureImStapel_ = 1;
				return StatusTrigger_RetoureImStapel_;
			}
		}

		public static int StatusTrigger_ReimportVersender
		{
			get
			{
				int StatusTrigger_ReimportVersender_ = 2;
				return StatusTrigger_ReimportVersender_;
			}
		}

		public static int StatusTrigger_MailMitLbL
		{
			get
			{
				int StatusTrigger_MailMitLbL_ = 3;
				return StatusTrigger_MailMitLbL_;
			}
		}

		public static int StatusTrigger_RetoureImportXML
		{
			get
			{
				int StatusTrigger_RetoureImportXML_ = 4;
				return StatusTrigger_RetoureImportXML_;
			}
		}

		public static int StatusTrigger_RetoureManuell
		{
			get
			{
				int StatusTrigger_RetoureManuell_ = 5;
				return StatusTrigger_RetoureManuell_;
			}
		}

		public static int StatusTrigger_DZV_Versendet
		{
			get
			{
				int StatusTrigger_DZV_Versendet_ = 6;
				return StatusTrigger_DZV_Versendet_;
			}
		}

		public static int StatusTrigger_Storno
		{
			get
			{
				int StatusTrigger_Storno_ = 7;
				return StatusTrigger_Storno_;
			}
		}

		public static int StatusTrigger_Nicht_Lieferbar
		{
			get
			{
				int StatusTrigger_Nicht_Lieferbar_ = 8;
				return StatusTrigger_Nicht_Lieferbar_;
			}
		}

		public static int StatusTrigger_StornoImStapel
		{
			get
			{
				int StatusTrigger_StornoImStapel_ = 9;
				return StatusTrigger_StornoImStapel_;
			}
		}

		public static int StatusAmz_Shipment
		{
			// Codes 1 and 2 for shipment and return.
			get
			{
				int StatusAmz_Shipment_ = 1;
				return StatusAmz_Shipment_;
			}
		}

		public static int StatusAmz_Retoure
		{
			get
			{
				int StatusAmz_Retoure_ = 2;
				return StatusAmz_Retoure_;
			}
		}

		public static int ERKAUF_NICHT_GEBUCHT
		{
			// Sale booking states run 0 to 3 and are returned directly, without a temporary.
			get
			{
				return 0;
			}
		}

		public static int VERKAUF_BESTAND_GEBUCHT
		{
			get
			{
				return 1;
			}
		}

		public static int VERKAUF_VORHANDEN
		{
			get
			{
				return 2;
			}
		}

		public static int VERKAUF_GEBUCHT
		{
			get
			{
				return 3;
			}
		}

		public static int LenBestNr
		{
			// Each of these three length properties calls into Module1 on every read; nothing is
			// cached here.
			get
			{
				int LenBestNr_ = Module1.jvk();
				return LenBestNr_;
			}
		}

		public static int LenRechNr
		{
			get
			{
				int LenRechNr_ = Module1.jvj();
				return LenRechNr_;
			}
		}

		public static int LenLiefNr
		{
			get
			{
				int LenLiefNr_ = Module1.jvi();
				return LenLiefNr_;
			}
		}

		public static unsafe string BezeichnungBenutz1
		{
			// Builds a new managed string from the native character pointer on each read. Like the
			// other three label properties, it calls its Module1 function with false every time
			// and caches nothing.
			get
			{
				string BezeichnungBenutz1_ = new string(Module1.glu((NativeChar*)Module1.jvh(false)));
				return BezeichnungBenutz1_;
			}
		}

		public static unsafe string BezeichnungBenutz2
		{
			get
			{
				string BezeichnungBenutz2_ = new string(Module1.glu((NativeChar*)Module1.jvf(false)));
				return BezeichnungBenutz2_;
			}
		}

		public static unsafe string BezeichnungBenutz3
		{
			get
			{
				string BezeichnungBenutz3_ = new string(Module1.glu((NativeChar*)Module1.jvd(false)));
				return BezeichnungBenutz3_;
			}
		}

		public static unsafe string BezeichnungBenutz4
		{
			get
			{
				string BezeichnungBenutz4_ = new string(Module1.glu((NativeChar*)Module1.jvb(false)));
				return BezeichnungBenutz4_;
			}
		}

		private static bool IstMivalio
		{
			// The same lazy pattern is used by most Ist properties below. A negative Module1.azk
			// means the flag is not yet read. The first call reads P_MIVALIO from SYSTEM.MEM and
			// stores 1 or 0. Later calls skip the memory read, so a flag changed afterwards is not
			// seen until the process restarts.
			get
			{
				if (Module1.azk < 0)
				{
					Module1.azk = TaldeVik.DBMem.GetMemBool("SYSTEM.MEM", "P_MIVALIO") ? 1 : 0;
				}
				bool IstMivalio_;
				// Example: on the first call with P_MIVALIO set, azk becomes 1 and this call and
				// every later one return true.
				if (Module1.azk > 0)
				{
					IstMivalio_ = true;
				}
				else
				{
					IstMivalio_ = false;
				}
				return IstMivalio_;
			}
		}

		protected static bool IstSelmeBex
		{
			// Same lazy pattern as IstMivalio, cached in Module1.azj and read from P_SELMEBEX;
			// this one is protected, so derived classes can use it.
			get
			{
				if (Module1.azj < 0)
				{
					Module1.azj = TaldeVik.DBMem.GetMemBool("SYSTEM.MEM", "P_SELMEBEX") ? 1 : 0;
				}
				bool IstSelmeBex_;
				if (Module1.azj > 0)
				{
					IstSelmeBex_ = true;
				}
				else
				{
					IstSelmeBex_ = false;
				}
				return IstSelmeBex_;
			}
		}

		private static string DATEVKtoGutschein
		{
			// A null field means not yet read. The first access takes the FibuExport/KtoGutschein
			// INI value, or "46040" when the key is absent, and later INI changes are not picked
			// up.
			get
			{
				if (s_strDATEVKtoGutschein == null)
				{
					s_strDATEVKtoGutschein = MiroRo.MiroRoNET.GetIniApp("FibuExport", "KtoGutschein", "46040");
				}
				string DATEVKtoGutschein_;
				DATEVKtoGutschein_ = s_strDATEVKtoGutschein;
				return DATEVKtoGutschein_;
			}
		}


		private static bool IstLanlavia
		{
			// Cached in Module1.azi and read from the SYSTEM.MEM key P_JALVIDOR.
			get
			{
				if (Module1.azi < 0)
				{
					Module1.azi = TaldeVik.DBMem.GetMemBool("SYSTEM.MEM", "P_JALVIDOR") ? 1 : 0;
				}
				bool IstLanlavia_;
				if (Module1.azi > 0)
				{
					IstLanlavia_ = true;
				}
				else
				{
					IstLanlavia_ = false;
				}
				return IstLanlavia_;
			}
		}

		private static bool IstDalnoRa
		{
			// No local cache: AI_Einstellungen.DalnoRaObranor is queried on every access.
			get
			{
				return MiroRo.Misc.AI_Einstellungen.DalnoRaObranor;
			}
		}

		private static bool IstJalridor
		{
			// Cached in Module1.azh and read from P_JALRIDOR.
			get
			{
				if (Module1.azh < 0)
				{
					Module1.azh = TaldeVik.DBMem.GetMemBool("SYSTEM.MEM", "P_JALRIDOR") ? 1 : 0;
				}
				bool IstJalridor_;
				if (Module1.azh > 0)
				{
					IstJalridor_ = true;
				}
				else
				{
					IstJalridor_ = false;
				}
				return IstJalridor_;
			}
		}

		private static bool IstGarterex
		{
			// No local cache; it reads AI_Einstellungen.Garterex on each access.
			get
			{
				return MiroRo.Misc.AI_Einstellungen.Garterex;
			}
		}

		/// <summary>
		/// Spezielle Bedingung für den Orderexport an einen angebundenen Store.
		/// </summary>
		private static bool Garterex2Valvivik
		{
			get
			{
				bool Garterex2Valvivik_;
				// When IstGarterex is false, the INI file is not read at all and the result is
				// false.
				if (!IstGarterex)
				{
					Garterex2Valvivik_ = false;
				}
				else
				{
					// Unlike the cached flags, this read runs on every access and overwrites
					// Module1.azg. The default of 1 makes a missing key count as enabled. Only
					// exactly 1 gives true, so a value of 2 gives false.
					Module1.azg = MiroRo.MiroRoNET.GetIniGlobal("Garterex_Valvivik", "Orderexport", 1);
					int tmpGarterex2Valvivik_;
					if (Module1.azg == 1)
					{
						tmpGarterex2Valvivik_ = 1;
					}
					else
					{
						tmpGarterex2Valvivik_ = 0;
					}
					Garterex2Valvivik_ = tmpGarterex2Valvivik_ != 0;
				}
				return Garterex2Valvivik_;
			}
		}

		public static bool TBMarketAktiv
		{
			get
			{
				// The cache in Module1.azf fills on first access. Because && short-circuits, the
				// cyvimex INI value is only read when AI_Einstellungen.dorraTor is true. Either
				// way the result, 1 or 0, is stored, so later changes to either source are not
				// seen.
				if (Module1.azf < 0)
				{
					int tmpTBMarketAktiv;
					if (MiroRo.Misc.AI_Einstellungen.dorraTor && MiroRo.MiroRoNET.GetIniApp("cyvimex", "TBMarketAktiv", 0) != 0)
					{
						tmpTBMarketAktiv = 1;
					}
					else
					{
						tmpTBMarketAktiv = 0;
					}
					Module1.azf = tmpTBMarketAktiv;
				}
				int tmpTBMarketAktiv2;
				// The cache only ever holds 0 or 1, so comparing with 1 reproduces the stored
				// flag.
				if (Module1.azf == 1)
				{
					tmpTBMarketAktiv2 = 1;
				}
				else
				{
					tmpTBMarketAktiv2 = 0;
				}
				bool TBMarketAktiv_ = tmpTBMarketAktiv2 != 0;
				return TBMarketAktiv_;
			}
		}

		public static bool istTBMarketFil(string strFil)
		{
			// Answers per branch code and remembers each answer, including false, in
			// s_slTBMarketFils for the life of the process. strFil must not be null, because the
			// sorted list rejects null keys. Keys are stored as passed and not trimmed, so "01"
			// and "01 " get separate entries.
			string strFirma;
			MiroRo.Basisdaten.AI_Filiale pFil = null;
			strFirma = null;
			if (s_slTBMarketFils == null)
			{
				// The list is created on the first call only.
				s_slTBMarketFils = new SortedList<string, bool>();
			}

			if (!s_slTBMarketFils.ContainsKey(strFil))
			{
				// Zustand nachbauen
				var istTBM = false;
				// An unknown branch or a branch with a blank company name keeps istTBM false, and
				// that false is cached like any other result.
				pFil = MiroRo.Basisdaten.AI_Filiale.getObject(strFil);

				if (pFil != null)
				{
					strFirma = pFil.getFirma().Trim();
					if (strFirma.Length > 0)
					{
						// Only an import type of exactly 7 counts as a marketplace branch. Any
						// other value, including the default 0 when the key is missing, gives
						// false. The key is built from the trimmed company, so for company "X" it
						// reads DORRATOR_IMPORTTYP_X.
						int iType = MiroRo.MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_IMPORTTYP_{0}", strFirma), 0, System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "HisImport.ini"));
						int tmpistTBMarketFil;
						if (iType == 7)
						{
							tmpistTBMarketFil = 1;
						}
						else
						{
							tmpistTBMarketFil = 0;
						}
						istTBM = tmpistTBMarketFil != 0;
					}
				}
				// Add cannot hit a duplicate key here, because this point is only reached when
				// ContainsKey returned false.
				s_slTBMarketFils.Add(strFil, istTBM);
			}
			bool istTBMarketFil_ = s_slTBMarketFils[strFil];
			return istTBMarketFil_;
		}

		public static int CyvimexSportMarkenFil
		{
			get
			{
				// Cached in Module1.aze with a default of 0. A negative INI value is returned, but
				// because it stays below zero, the INI file is read again on the next call.
				if (Module1.aze < 0)
				{
					Module1.aze = MiroRo.MiroRoNET.GetIniApp("cyvimex", "SportMarkenFil", 0);
				}
				int CyvimexSportMarkenFil_ = Module1.aze;
				return CyvimexSportMarkenFil_;
			}
		}

		private static int CyvimexGalaxusShop
		{
			get
			{
				// Same caching as CyvimexSportMarkenFil, using Module1.azd and the GalaxusShop
				// key.
				if (Module1.azd < 0)
				{
					Module1.azd = MiroRo.MiroRoNET.GetIniApp("cyvimex", "GalaxusShop", 0);
				}
				int CyvimexGalaxusShop_ = Module1.azd;
				return CyvimexGalaxusShop_;
			}
		}

		private static string CyvimexGalaxusRechPraefix
		{
			get
			{
				// Cached on first read; "GDELR_EXPINV_" is used when the GalaxusPraefix key is
				// absent.
				if (s_strCyvimexGalaxusRechPraefix == null)
				{
					s_strCyvimexGalaxusRechPraefix = MiroRo.MiroRoNET.GetIniApp("cyvimex", "GalaxusPraefix", "GDELR_EXPINV_");
				}
				string CyvimexGalaxusRechPraefix_;
				CyvimexGalaxusRechPraefix_ = s_strCyvimexGalaxusRechPraefix;
				return CyvimexGalaxusRechPraefix_;
			}
		}

		private static bool IstRalteria
		{
			get
			{
				// Cached in Module1.azc and read from P_RALTERIA.
				if (Module1.azc < 0)
				{
					Module1.azc = TaldeVik.DBMem.GetMemBool("SYSTEM.MEM", "P_RALTERIA") ? 1 : 0;
				}
				bool IstRalteria_;
				if (Module1.azc > 0)
				{
					IstRalteria_ = true;
				}
				else
				{
					IstRalteria_ = false;
				}
				return IstRalteria_;
			}
		}

		private static bool IstStrauch
		{
			get
			{
				// Delegates to AI_Einstellungen.Strauch on every read, with no cache.
				bool IstStrauch_;
				IstStrauch_ = MiroRo.Misc.AI_Einstellungen.Strauch;

				return IstStrauch_;
			}
		}

		private static bool IstSolvilorCham
		{
			get
			{
				// Cached in Module1.azb and read from the key P_BRATAVIA.
				if (Module1.azb < 0)
				{
					Module1.azb = TaldeVik.DBMem.GetMemBool("SYSTEM.MEM", "P_BRATAVIA") ? 1 : 0;
				}
				bool IstSolvilorCham_;
				if (Module1.azb > 0)
				{
					IstSolvilorCham_ = true;
				}
				else
				{
					IstSolvilorCham_ = false;
				}
				return IstSolvilorCham_;
			}
		}

		private static bool IstIxnolio
		{
			get
			{
				// Cached in Module1.aza and read from P_IXNOLIO.
				if (Module1.aza < 0)
				{
					Module1.aza = TaldeVik.DBMem.GetMemBool("SYSTEM.MEM", "P_IXNOLIO") ? 1 : 0;
				}
				bool IstIxnolio_;
				if (Module1.aza > 0)
				{
					IstIxnolio_ = true;
				}
				else
				{
					IstIxnolio_ = false;
				}
				return IstIxnolio_;
			}
		}
		private static bool IstFenvitro
		{
			get
			{
				// Delegates to AI_Einstellungen.Fenvitro on every read, with no cache.
				bool IstFenvitro_;
				IstFenvitro_ = MiroRo.Misc.AI_Einstellungen.Fenvitro;

				return IstFenvitro_;
			}
		}

		private static bool IstSYRINEX
		{
			get
			{
				// Cached in Module1.ayz and read from P_KND_SYRINEX.
				if (Module1.ayz < 0)
				{
					Module1.ayz = TaldeVik.DBMem.GetMemBool("SYSTEM.MEM", "P_KND_SYRINEX") ? 1 : 0;
				}
				bool IstSYRINEX_;
				if (Module1.ayz > 0)
				{
					IstSYRINEX_ = true;
				}
				else
				{
					IstSYRINEX_ = false;
				}
				return IstSYRINEX_;
			}
		}

		private static bool IstGarteVik
		{
			get
			{
				// Cached in Module1.ayy and read from the key P_KDBEQUEM.
				if (Module1.ayy < 0)
				{
					Module1.ayy = TaldeVik.DBMem.GetMemBool("SYSTEM.MEM", "P_KDBEQUEM") ? 1 : 0;
				}
				bool IstGarteVik_;
				if (Module1.ayy > 0)
				{
					IstGarteVik_ = true;
				}
				else
				{
					IstGarteVik_ = false;
				}
				return IstGarteVik_;
			}
		}

	}
}
