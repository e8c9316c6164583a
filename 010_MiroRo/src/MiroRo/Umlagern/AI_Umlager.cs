/*
 * Declares a partial wrapper class for stock transfers, together with the nested data types it
 * exchanges: a search filter, transfer records, index/quantity pairs, per-branch data and import
 * rows. Most public methods are convenience overloads that fill in default flags, counts or the
 * current time and forward to a fuller overload of the same name, so each default is fixed in
 * exactly one place per chain. The import path checks and compresses the input list first and only
 * imports when that check returns 0. init resets the two native pointers and the disposed flag,
 * and Dispose runs jwz before the base class cleanup in either disposal mode.
 */
using System;
using System.Collections;
using System.Collections.Generic;


using System.Windows.Forms;
namespace MiroRo.Umlagern
{
	//---------------------------------------------------------------

	public partial class AI_Umlager : MDL_WrapperBase
	{

		/// <summary>
		/// Search criteria for transfers; a new instance has every type, status and print flag off,
		/// empty number ranges and empty branch lists.
		/// </summary>
		public class SWVFilter
		{
			public bool m_bArtUmlager;
			public bool m_bArtAnforder;
			public bool m_bArtWarenein;
			public bool m_bArtRekla;
			public bool m_bArtAuto;
			public bool m_bArtKasse;
			public bool m_bStatErledigt;
			public bool m_bStatTeilErl;
			public bool m_bStatStorn;
			public bool m_bStatOffen;
			public bool m_bStatFehler;
			public bool m_bStatUnterwegs;
			public bool m_bLiefGedruckt;
			public bool m_bLiefNichtGedruckt;
			public DateTime m_dtErfVon;
			public DateTime m_dtErfBis;
			public List<int> m_vlVonFilialen;
			public List<int> m_vlAnFilialen;
			public string m_strLiefNrVon;
			public string m_strLiefNrBis;
			public string m_strTransNrVon;
			public string m_strTransNrBis;
			public string m_strIArtNr;

			public SWVFilter()
			{
				m_bArtUmlager = false;
				m_bArtAnforder = false;
				m_bArtWarenein = false;
				m_bArtRekla = false;
				m_bArtAuto = false;
				m_bArtKasse = false;

				m_bStatErledigt = false;
				m_bStatTeilErl = false;
				m_bStatStorn = false;
				m_bStatOffen = false;
				m_bStatFehler = false;
				m_bStatUnterwegs = false;

				m_bLiefGedruckt = false;
				m_bLiefNichtGedruckt = false;

				// Both dates get the same DateTime.Now value, so a fresh filter's range starts and
				// ends at the instant of construction. Because DateTime is a value type, later
				// changing one bound does not move the other.
				m_dtErfBis = DateTime.Now;
				m_dtErfVon = m_dtErfBis;
				// The lists start empty rather than null, so callers can add branch numbers
				// without creating the lists first.
				m_vlVonFilialen = new List<int>();
				m_vlAnFilialen = new List<int>();

				m_strLiefNrVon = String.Empty;
				m_strLiefNrBis = String.Empty;
				m_strTransNrVon = String.Empty;
				m_strTransNrBis = String.Empty;
				m_strIArtNr = String.Empty;
			}
		};

		/// <summary>
		/// Pairs an index with a quantity; the parameterless constructor gives (0, 0).
		/// </summary>
		public class SWVIndexMengeNet
		{
			public SWVIndexMengeNet()
			{
				m_iGrIndex = 0;
				m_iMenge = 0;
			}

			public SWVIndexMengeNet(int iGrIndex, int iMenge)
			{
				m_iGrIndex = iGrIndex;
				m_iMenge = iMenge;
			}

			public int m_iGrIndex;
			public int m_iMenge;
		};
		
		/// <summary>
		/// One transfer row as strings plus quantity lists; every string starts as String.Empty and
		/// every list as an empty list, so no field is null after construction.
		/// </summary>
		public class SVerschiebungen
		{
			public String m_strIArtNr;
			public String m_strVerSchi_Nr;

			public String m_strArt;
            public String m_strStatus;
            public String m_strVonFil;
			public String m_strNachFil;
			public String m_strDatum;
			public String m_strDruckDatum;
			public String m_strLiefScheinStation;
			public String m_strLiefScheinNr;
            public String m_strDruckDatumRech;
            public String m_strRechStation;
			public String m_strRechNr;
			public String m_strZeit;
			public String m_strLastUser;
			public String m_strErfUser;
			public String m_strRuestID;
			public String m_strBemerkung;
			public String m_strErstesAusgangsdatum;
			public String m_strLetztesAusgangsdatum;

			public List<int> m_vMengen;
			public List<int> m_vErledigt;

			// Summe aller Positionen zu einer Verschiebung
			public int m_lSum;


			// MengenFelder
			public List<int> m_vSoll;
			public List<int> m_vIst ;
			public List<int> m_vUnterwegs;

			public SVerschiebungen()
			{
				m_strIArtNr = String.Empty;
				m_strVerSchi_Nr = String.Empty;

				m_strArt = String.Empty;
				m_strStatus = String.Empty;
				m_strVonFil = String.Empty;
				m_strNachFil = String.Empty;
				m_strDatum = String.Empty;
				m_strDruckDatum = String.Empty;
				m_strLiefScheinStation = String.Empty;
				m_strLiefScheinNr = String.Empty;

				m_strDruckDatumRech = String.Empty;
				m_strRechStation = String.Empty;
				m_strRechNr = String.Empty;
				m_strZeit = String.Empty;
				m_strLastUser = String.Empty;
				m_strErfUser = String.Empty;
				m_strRuestID = String.Empty;
				m_strBemerkung = String.Empty;
				m_strErstesAusgangsdatum = String.Empty;
				m_strLetztesAusgangsdatum = String.Empty;

				m_vMengen = new List<int>();
				m_vErledigt = new List<int>();

				m_lSum = 0;

				// MengenFelder
				m_vSoll = new List<int>();
				m_vIst = new List<int>();
				m_vUnterwegs = new List<int>();
			}
		};
		/// <summary>
		/// Reset to false by init, together with the two native pointers below.
		/// </summary>
		private bool m_bDisposed;
		/// <summary>
		/// Set to null by init.
		/// </summary>
		private unsafe CAI_Umlager* m_pUmlager;
		private unsafe CAI_DruckLiefRech* m_pDruckLiefRech;

		private void DisposeManaged()
		{
			jwz();
		}

		/// <summary>
		/// Discards the compressed map and the error text's sources stay internal: fourth argument
		/// false, sixth true, seventh false. Only the return code and the error text reach the
		/// caller.
		/// </summary>
		public int checkAndCompress(bool bUmlagern, ArrayList alImport, out string rfStrFehler)
		{
			SortedList vMapImport;  // unterdruecken
			int iRet = checkAndCompress(bUmlagern, alImport, out vMapImport, false, out rfStrFehler, true, false);
			return iRet;
		}
        //-----------------------------------------------------------
 
				
		public int checkAndCompress(bool bUmlagern, ArrayList alImport, out SortedList rfmapImport,
									ref string rfStrFehler)
		{
			// Although rfStrFehler arrives by ref, it is passed on as out, so the callee must
			// overwrite it and any incoming value is ignored.
			int iRet = checkAndCompress(bUmlagern, alImport, out rfmapImport, true, out rfStrFehler, true, false);
			return iRet;
		}
		//-----------------------------------------------------------

		public int checkAndCompress(bool bUmlagern, ArrayList alImport, out SortedList rfmapImport)
		{
			string rfStrFehler;  // unterdruecken
			// Same as the ref variant but with the sixth flag false and the error text dropped.
			int iRet = checkAndCompress(bUmlagern, alImport, out rfmapImport, true, out rfStrFehler, false, false);
			return iRet;
		}
		//-----------------------------------------------------------
        public int checkAndCompressPart(ArrayList alImport, out SortedList rfmapImport)
        {
            string rfStrFehler;  // unterdruecken
            // Forces bUmlagern to true and is the only shown caller that sets the seventh argument
            // to true.
            int iRet = checkAndCompress(true, alImport, out rfmapImport, true, out rfStrFehler, false, true);
            return iRet;
        }
        //-----------------------------------------------------------
       
		//-----------------------------------------------------------

		private int importWarenverschieb(ArrayList alImport, out SortedList rfmapImport, out string rfStrFehler,
											bool bMitProtokoll, bool bUmlagern, bool bLiefDruck,
											bool bMitBestaetigung)
		{
			int iRet;
			// Check and compression run first; the private import passes its bMitProtokoll flag in
			// the sixth position and false in the seventh.
			int iChk = checkAndCompress(bUmlagern, alImport, out rfmapImport, true, out rfStrFehler, bMitProtokoll, false);

			// A nonzero code from the check stops the import and is returned unchanged. Example:
			// the check returns 3, so importWarenverschieb is never called and the method returns
			// 3 with the check's error text.
			if (iChk != 0)
			{
				iRet = iChk;
			}
			else
			{
				// On success the compressed map from the check is imported; this call's out
				// parameter overwrites the error text the check produced.
				iRet = importWarenverschieb(rfmapImport, out rfStrFehler, bMitProtokoll, bUmlagern,
					bLiefDruck, bMitBestaetigung);
			}
			return iRet;
		}
		//-----------------------------------------------------------

		public int importWarenverschieb(ArrayList alImport, out SortedList rfmapImport, out string rfStrFehler,
										bool bUmlagern, bool bLiefDruck, bool bMitBestaetigung)
		{
			// The public list overloads differ only in the protocol flag: true here, false in the
			// next one, which also drops the error text.
			int iRet = importWarenverschieb(alImport, out rfmapImport, out rfStrFehler, true, bUmlagern, bLiefDruck, bMitBestaetigung);
			return iRet;
		}
		//-----------------------------------------------------------

		public int importWarenverschieb(ArrayList alImport, out SortedList rfmapImport, bool bUmlagern,
										bool bLiefDruck, bool bMitBestaetigung)
		{
			string rfStrFehler;  // unterdruecken

			int iRet = importWarenverschieb(alImport, out rfmapImport, out rfStrFehler, false, bUmlagern, bLiefDruck, bMitBestaetigung);
			return iRet;
		}
		//-----------------------------------------------------------

		public int importWarenverschieb(SortedList rfmapImport, out string rfStrFehler, bool bUmlagern,
											bool bLiefDruck, bool bMitBestaetigung)
		{
			// Map-based overloads skip the check and go straight to the import, with the protocol
			// flag true here and false below.
			int iRet = importWarenverschieb(rfmapImport, out rfStrFehler, true, bUmlagern, bLiefDruck, bMitBestaetigung);
			return iRet;
		}
		//-----------------------------------------------------------

		public int importWarenverschieb(SortedList rfmapImport, bool bUmlagern,
										bool bLiefDruck, bool bMitBestaetigung)
		{
			string rfStrFehler;  // unterdruecken

			int iRet = importWarenverschieb(rfmapImport, out rfStrFehler, false, bUmlagern, bLiefDruck, bMitBestaetigung);
			return iRet;
		}
		//-----------------------------------------------------------

		public bool erzeugeWarenverschiebung(String rfStrIartNr,
											 int iVonFil, int iAnFil, int[] lVector, String rfStrWVArt,
											 bool bLiefDruck, out String rfStrVerschienr,
											 bool bMitBestand, bool bBestaetUml)
		{
			// The current time is read once here, so the whole transfer gets one timestamp even if
			// the callee takes a while.
			DateTime dtJetzt = DateTime.Now;
			bool bRet = erzeugeWarenverschiebung(rfStrIartNr, iVonFil, iAnFil, lVector, rfStrWVArt, bLiefDruck, out rfStrVerschienr, bMitBestand, bBestaetUml, dtJetzt);
			return bRet;
		}
        /// <summary>
        /// Pointer variant of the same chain; it forwards the pointer unchanged instead of using an
        /// out parameter.
        /// </summary>
        public unsafe bool erzeugeWarenverschiebung(String rfStrIartNr,
                                             int iVonFil, int iAnFil, int[] lVector, String rfStrWVArt,
                                             bool bLiefDruck, [System.Runtime.InteropServices.Out]  String* rfStrVerschienr,
                                             bool bMitBestand, bool bBestaetUml)
        {
            DateTime dtJetzt = DateTime.Now;
            bool bRet = erzeugeWarenverschiebung(rfStrIartNr, iVonFil, iAnFil, lVector, rfStrWVArt, bLiefDruck, rfStrVerschienr, bMitBestand, bBestaetUml, dtJetzt);
            return bRet;
        }
		//-----------------------------------------------------------

		public bool erzeugeWarenverschiebung(String rfStrIartNr,
											 int iVonFil, int iAnFil, int[] lVector, String rfStrWVArt,
											 bool bLiefDruck, out String rfStrVerschienr,
											 bool bMitBestand)
		{
			// Default chain: the seven-argument form sets bMitBestand to true, this form sets
			// bBestaetUml to false, and the nine-argument form adds DateTime.Now.
			bool bRet = erzeugeWarenverschiebung(rfStrIartNr, iVonFil, iAnFil, lVector, rfStrWVArt, bLiefDruck, out rfStrVerschienr, bMitBestand, false);
			return bRet;
		}
        //-----------------------------------------------------------
        public unsafe bool erzeugeWarenverschiebung(String rfStrIartNr,
                                             int iVonFil, int iAnFil, int[] lVector, String rfStrWVArt,
                                             bool bLiefDruck, [System.Runtime.InteropServices.Out]  String* rfStrVerschienr,
                                             bool bMitBestand)
        {
            bool bRet = erzeugeWarenverschiebung(rfStrIartNr, iVonFil, iAnFil, lVector, rfStrWVArt, bLiefDruck, rfStrVerschienr, bMitBestand, false);
            return bRet;
        }
         //-----------------------------------------------------------
		public bool erzeugeWarenverschiebung(String rfStrIartNr,
											 int iVonFil, int iAnFil, int[] lVector, String rfStrWVArt,
											 bool bLiefDruck, out String rfStrVerschienr)
		{
			// Omitting bMitBestand means true.
			bool bRet = erzeugeWarenverschiebung(rfStrIartNr, iVonFil, iAnFil, lVector, rfStrWVArt, bLiefDruck, out rfStrVerschienr, true);
			return bRet;
		}
        //-----------------------------------------------------------
        public unsafe bool erzeugeWarenverschiebung(String rfStrIartNr,
                                             int iVonFil, int iAnFil, int[] lVector, String rfStrWVArt,
                                             bool bLiefDruck, [System.Runtime.InteropServices.Out]  String* rfStrVerschienr)
        {
            bool bRet = erzeugeWarenverschiebung(rfStrIartNr, iVonFil, iAnFil, lVector, rfStrWVArt, bLiefDruck, rfStrVerschienr, true);
            return bRet;
        }
		
		public List<SVerschiebungen> getVerschiebungen(SWVFilter Filter,
														bool bMitMengen, bool bNurBenutzerfilialen)
		{
			// The fourth flag of the full overload is always false through these wrappers; the
			// two-argument form also sets bNurBenutzerfilialen to false.
			List<SVerschiebungen> vlVerschiebungsDaten = getVerschiebungen(Filter, bMitMengen, bNurBenutzerfilialen, false);
			return vlVerschiebungsDaten;
		}
		//-----------------------------------------------------------

		public List<SVerschiebungen> getVerschiebungen(SWVFilter Filter,
													   bool bMitMengen)
		{
			List<SVerschiebungen> vlVerschiebungsDaten = getVerschiebungen(Filter, bMitMengen, false, false);
			return vlVerschiebungsDaten;
		}
		//-----------------------------------------------------------

		public class SWVFilDataNet
		{
			/// <summary>
			/// Defaults: mode 0, empty strings and an empty pair list, so no field is null.
			/// </summary>
			public SWVFilDataNet()
			{
				m_iMode = 0;
				m_strIartNr = String.Empty;
				m_strVerschi_Nr = String.Empty;
				m_strArt = String.Empty;
				m_strVonFil = String.Empty;
				m_strAnFil = String.Empty;
				m_strStatus = String.Empty;
				m_strLastUser = String.Empty;
				m_listVIndexMengeNet = new List<SWVIndexMengeNet>();
			}

			public int m_iMode;
			public String m_strIartNr;
			public String m_strVerschi_Nr;
			public String m_strArt;
			public String m_strVonFil;
			public String m_strAnFil;
			public String m_strStatus;
			public String m_strLastUser;
			public List<SWVIndexMengeNet> m_listVIndexMengeNet;
		}

		/// <summary>
		/// Being a struct without a constructor, default(S_WVImport) has null strings, zero for
		/// both numbers and m_bOK false, unlike the classes above which start with empty strings.
		/// </summary>
		public struct S_WVImport
		{
			public string m_rfStrVonFil;
			public string m_rfStrAnFil;
			public string m_rfStrIartNr;
			public int m_iGrIdx;
			public int m_iMenge;
			public bool m_bOK;

		}

		//-----------------------------------------------------------

		public List<int> VersandteAnforderungen(String strIArtNr,
			String strFiliale)
		{
			// The third argument, true, is the default for both VersandteAnforderungen overloads.
			List<int> vList = VersandteAnforderungen(strIArtNr, strFiliale, true);
			return vList;
		}
		//-----------------------------------------------------------

		public void VersandteAnforderungen(String strIArtNr,
											SortedList<int, List<int>> vList)
		{
			VersandteAnforderungen(strIArtNr, vList, true);
		}
		//-----------------------------------------------------------

		public bool versendeAnforderungen(String strIartNr,
										  String strVerschi_Nr, int iGrPos, String strKontrollNr,
										  DateTime dtAbDatumZeit, int iAnz)
		{
			// The trailing flag is false through both short overloads; the five-argument form also
			// sets iAnz to 1.
			bool bRet = versendeAnforderungen(strIartNr, strVerschi_Nr, iGrPos, strKontrollNr, dtAbDatumZeit, iAnz, false);
			return bRet;
		}
		//-----------------------------------------------------------

		public bool versendeAnforderungen(String strIartNr,
										  String strVerschi_Nr, int iGrPos, String strKontrollNr,
										  DateTime dtAbDatumZeit)
		{
			bool bRet = versendeAnforderungen(strIartNr, strVerschi_Nr, iGrPos, strKontrollNr, dtAbDatumZeit, 1, false);
			return bRet;
		}
		//-----------------------------------------------------------

		public bool EingangAnforderungen(String strIartNr,
										  String strVerschi_Nr, int iGrPos, String strKontrollNr,
										  DateTime dtAnDatumZeit, int iAnz)
		{
			// Same defaults as for sending: the trailing flag is false and iAnz is 1 when omitted.
			bool bRet = EingangAnforderungen(strIartNr, strVerschi_Nr, iGrPos, strKontrollNr, dtAnDatumZeit, iAnz, false);
			return bRet;
		}
		//-----------------------------------------------------------

		public bool EingangAnforderungen(String strIartNr,
										  String strVerschi_Nr, int iGrPos, String strKontrollNr, DateTime dtAnDatumZeit)
		{
			bool bRet = EingangAnforderungen(strIartNr, strVerschi_Nr, iGrPos, strKontrollNr, dtAnDatumZeit, 1, false);
			return bRet;
		}
		//-----------------------------------------------------------

		public static bool druckeLieferscheine(String strLayout, String strDrucker, String strAusricht,
												String[] vVerschieb, String strKeyWINDRUCK, bool bErstdruck, int iSofort)
		{
			// Static print overloads: a missing iSofort becomes 0 and the trailing flag is always
			// false.
			bool bRet = druckeLieferscheine(strLayout, strDrucker, strAusricht, vVerschieb, strKeyWINDRUCK, bErstdruck, iSofort, false);
			return bRet;
		}
		//-----------------------------------------------------------

		public static bool druckeLieferscheine(String strLayout, String strDrucker, String strAusricht, String[] vVerschieb,
												String strKeyWINDRUCK, bool bErstdruck)
		{
			bool bRet = druckeLieferscheine(strLayout, strDrucker, strAusricht, vVerschieb, strKeyWINDRUCK, bErstdruck, 0, false);
			return bRet;
		}
		//-----------------------------------------------------------

		public static bool druckeLieferscheine(String[] vVerschieb, String strKeyWINDRUCK, bool bErstdruck, int iSofort)
		{
			// Variant without layout, printer and orientation, with the same defaults as the
			// longer form.
			bool bRet = druckeLieferscheine(vVerschieb, strKeyWINDRUCK, bErstdruck, iSofort, false);
			return bRet;
		}
		//-----------------------------------------------------------

		public static bool druckeLieferscheine(String[] vVerschieb, String strKeyWINDRUCK, bool bErstdruck)
		{
			bool bRet = druckeLieferscheine(vVerschieb, strKeyWINDRUCK, bErstdruck, 0, false);
			return bRet;
		}
		//-----------------------------------------------------------

		public static bool druckeRechnungen(String[] vVerschieb)
		{
			// Passes 0 as the second argument.
			bool bRet = druckeRechnungen(vVerschieb, 0);
			return bRet;
		}

		//-----------------------------------------------------------

		protected override unsafe void init()
		{
			// Resets the state that Dispose and the native calls depend on; the pointers start as
			// null.
			m_bDisposed = false;
			m_pUmlager = null;
			m_pDruckLiefRech = null;
		}
		//-----------------------------------------------------------

		private void checkPtr()
		{
		}
		//-----------------------------------------------------------

		[System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
		protected override void Dispose(bool bDisposing)
		{
			// Both branches run jwz, directly or through DisposeManaged, before the base cleanup.
			// The finally blocks make sure base.Dispose runs even if jwz throws, and bDisposing is
			// passed on to the base class as true or false.
			if (bDisposing)
			{
				try
				{
					DisposeManaged();
				}
				finally
				{
					base.Dispose(true);
				}
			}
			else
			{
				try
				{
					jwz();
				}
				finally
				{
					base.Dispose(false);
				}
			}
		}
		//-----------------------------------------------------------
	}
	//------------------------------------------------------------------
}
