/*
 * Wraps a native supplier record for managed callers. The instance holds a raw CAI_Lieferant
 * pointer and the flag m_bPtrToDelete, which the constructor clears when it is given a non-null
 * pointer. Static lookups fetch a supplier by number or string in a chosen SortModus. Every
 * parameterless getter forwards to its one-flag overload with false, and the indexed accessors
 * route a condition slot from 1 to 10 to one of ten per-slot getters. The lifetime runs in a fixed
 * order: init resets the fields, the private constructor may store a pointer, and Dispose frees
 * native state before the base class cleans up.
 */
using System.Runtime.ExceptionServices;


namespace MiroRo.Basisdaten {
	public partial class AI_Lieferant : MDL_WrapperBase {

        #region Enums

		/// <summary>
		/// sort_null is zero, so default(SortModus) equals sort_null. The parameterless lookups in
		/// this file pass sort_liefnr instead.
		/// </summary>
		public enum SortModus 
		{
			sort_null = 0,
			sort_liefnr = 1,
			sort_liefname = 2
		};


        /// <summary>
        /// The numbers are not contiguous: 32, 38 to 40, 61, 62 and 83 have no member. A loop from
        /// 1 to 117 that casts to FeldEnum therefore produces undefined values. Give new members
        /// new numbers rather than shifting existing ones, because a stored or passed int keeps its
        /// number, not its name.
        /// </summary>
        public enum FeldEnum
		{
			Nummer = 1,
			Name1 = 2,
			Name2 = 3,
			Addition = 4,
			Strasse = 5,
			Land = 6,
			PostalCode = 7,
			City = 8,
			Telefon1 = 9,
			Partner1 = 10,
			Telefon2 = 11,
			Partner2 = 12,
			Txt1 = 13,
			Proz1 = 14,
			From1 = 15,
			Txt2 = 16,
			Proz2 = 17,
			From2 = 18,
			Txt3 = 19,
			Proz3 = 20,
			From3 = 21,
			Txt4 = 22,
			Proz4 = 23,
			From4 = 24,
			Txt5 = 25,
			Proz5 = 26,
			From5 = 27,
			Skonto = 28,
			Valuta = 29,
			TransKost = 30,
			KundNr = 31,
			Anschrift0 = 33,
			Anschrift1 = 34,
			BankCode = 35,
			KontoNr = 36,
			Kreditinstitut = 37,
			TeleFAX1 = 41,
			TelefAX2 = 42,
			RName1 = 43,
			RName2 = 44,
			ReturnAddition = 45,
			RStrasse = 46,
			RLand = 47,
			ReturnPostalCode = 48,
			ReturnCity = 49,
			RTelefon = 50,
			RTelefax = 51,
			VName1 = 52,
			VName2 = 53,
			VStrasse = 54,
			VLand = 55,
			VendorPostalCode = 56,
			VendorCity = 57,
			VTelefon = 58,
			VTelefax = 59,
			VendorAddition = 60,
			Info1 = 63,
			Info2 = 64,
			Info3 = 65,
			Sprache = 66,
			Waehrung = 67,
			Iln = 68,
			Best_Nr = 69,
			Maske = 70,
			Aufschlag = 71,
			Zielgruppe = 72,
			Risiko = 73,
			URL = 74,
			Email1 = 75,
			Email2 = 76,
			REmail = 77,
			VEmail = 78,
			VMobil = 79,
			Mobil1 = 80,
			Mobil2 = 81,
			ReklaRab = 82,
			Txt6 = 84,
			Proz6 = 85,
			From6 = 86,
			Txt7 = 87,
			Proz7 = 88,
			From7 = 89,
			Txt8 = 90,
			Proz8 = 91,
			From8 = 92,
			Txt9 = 93,
			Proz9 = 94,
			From9 = 95,
			Txt10 = 96,
			Proz10 = 97,
			From10 = 98,
			VatId = 99,
			NoSelect = 100,
			SwiftBic = 101,
			IBAN = 102,
			AuftragsUebArt = 103,
			AuftragsFormat = 104,
			OrdrSpPreis = 105,
			OrdrSpRabatt = 106,
			Etidruck = 107,
			ZtrIln = 108,
			EDIMail = 109,
			WEContainerErzeugen = 110,
			ECC_LiefID = 111,
			Name3 = 112,
			FirmenGruppe = 113,
			EckPreis = 114,
			ThresholdType = 115,
			Mandant = 116,
			Zoll = 117,
		}

        #endregion

		/// <summary>
		/// init sets this to true. The constructor clears it only when it receives a non-null
		/// pointer, so a wrapper built with null keeps it true.
		/// </summary>
		protected bool m_bPtrToDelete;

		/// <summary>
		/// Native record the instance wraps. It is null after init and stays null when the
		/// constructor receives null.
		/// </summary>
		private unsafe CAI_Lieferant* m_pLieferant;

        #region Constructors

		/// <summary>
		/// init runs first, so both fields start from their reset values, and only a non-null pLief
		/// replaces them. bConstructed becomes true on both branches, so the finally block disposes
		/// the base only when init or an assignment throws. The half-built object then releases its
		/// base state before the exception propagates.
		/// </summary>
		private unsafe AI_Lieferant(CAI_Lieferant* pLief) {
			bool bConstructed = false;
			try
			{
				init();
				if (pLief != null)
				{
					m_pLieferant = pLief;
					m_bPtrToDelete = false;
					bConstructed = true;
				}
				else
				{
					bConstructed = true;
				}
			}
			finally
			{
				if (!bConstructed)
				{
					base.Dispose(true);
				}
			}
		}

        #endregion

        #region Destructors

        #region dtor

		/// <summary>
		/// This is the disposing path's native release. It ends in FreeNative, the same call the
		/// non-disposing path of Dispose makes directly.
		/// </summary>
		private void Destruct() {
			FreeNative();
		}

        #endregion

        #endregion

        #region Methods

		/// <summary>
		/// The refresh flag defaults to false.
		/// </summary>
		public static AI_Lieferant[] getObjList(AI_Lieferant.SortModus modus) {
			return getObjList(modus, false);
		}

		/// <summary>
		/// With no arguments, the list is ordered by sort_liefnr and not refreshed.
		/// </summary>
		public static AI_Lieferant[] getObjList() {
			return getObjList(SortModus.sort_liefnr, false);
		}

		/// <summary>
		/// Fills the caller-supplied native record from entry lSatz of Module1.LiefColl() and
		/// returns LoadRecord's result unchanged. It neither reads nor changes this instance's
		/// m_pLieferant, even though it is an instance method.
		/// </summary>
		public unsafe bool getObject(int lSatz, CAI_Lieferant* Lief)
		{
			return Module1.LoadRecord(Module1.LiefColl(), lSatz, Lief);
		}

        #region getObject

		/// <summary>
		/// The number is converted to its decimal string and looked up with sort_liefnr.
		/// getObject(4711) and getObject("4711") therefore both end in getObject("4711",
		/// SortModus.sort_liefnr, false).
		/// </summary>
		public static AI_Lieferant getObject(int iLiefNr, bool bRefresh) {
			return getObject(iLiefNr.ToString(), SortModus.sort_liefnr, bRefresh);
		}

		public static AI_Lieferant getObject(int iLiefNr) {
			return getObject(iLiefNr, false);
		}

		/// <summary>
		/// The caller picks the sort mode, and the flag stays false.
		/// </summary>
		public static AI_Lieferant getObject(string strNr, SortModus modus) {
			return getObject(strNr, modus, false);
		}

		public static AI_Lieferant getObject(string strNr) {
			return getObject(strNr, SortModus.sort_liefnr, false);
		}

        #endregion

		/// <summary>
		/// This getter and each parameterless getter after it pass false to the overload that takes
		/// a flag. Call that overload directly to pass true.
		/// </summary>
		public string getNummer() {
			return getNummer(false);
		}

		public string getName1() {
			return getName1(false);
		}

		public string getName2() {
			return getName2(false);
		}

		public string getName3() {
			return getName3(false);
		}

		public string getZusatz() {
			return getZusatz(false);
		}

		public string getStrasse() {
			return getStrasse(false);
		}

		public string getLand() {
			return getLand(false);
		}

		public string getPLZ() {
			return getPLZ(false);
		}

		public string getOrt() {
			return getOrt(false);
		}

		public int getSprache() {
			return getSprache(false);
		}
		
		public string getEMail1() {
			return getEMail1(false);
		}

		public string getEMail2() {
			return getEMail2(false);
		}

		public string getREMail() {
			return getREMail(false);
		}

		public string getVEMail() {
			return getVEMail(false);
		}

		public string getILN() {
			return getILN(false);
		}

        public string getECC_LiefID() {
            return getECC_LiefID(false);
        }

		/// <summary>
		/// getHDSNr is an alias: both overloads read getBestNr. getHDSNr(true) is the same call as
		/// getBestNr(true).
		/// </summary>
		public string getHDSNr(bool bRefresh) {
			return getBestNr(bRefresh);
		}

		public string getHDSNr() {
			return getBestNr(false);
		}

		public string getBestNr() {
			return getBestNr(false);
		}

        #region Konditionen

		/// <summary>
		/// Maps slot idx to getVon1 through getVon10 and forwards bRefresh. An idx outside 1 to 10,
		/// such as 0 or 11, returns "" instead of throwing, so a caller cannot tell an invalid
		/// index from an empty slot.
		/// </summary>
		public string getVon(int idx, bool bRefresh) {
			string result;
			switch (idx)
			{
				case 1:
					result = getVon1(bRefresh);
					break;
				case 2:
					result = getVon2(bRefresh);
					break;
				case 3:
					result = getVon3(bRefresh);
					break;
				case 4:
					result = getVon4(bRefresh);
					break;
				case 5:
					result = getVon5(bRefresh);
					break;
				case 6:
					result = getVon6(bRefresh);
					break;
				case 7:
					result = getVon7(bRefresh);
					break;
				case 8:
					result = getVon8(bRefresh);
					break;
				case 9:
					result = getVon9(bRefresh);
					break;
				case 10:
					result = getVon10(bRefresh);
					break;
				default:
					result = "";
					break;
			}
			return result;
		}

		/// <summary>
		/// Reads the slot without refresh, so getVon(3) is getVon3(false).
		/// </summary>
		public string getVon(int idx) {
			return getVon(idx, false);
		}

		public string getVon1() {
			return getVon1(false);
		}

		public string getVon2() {
			return getVon2(false);
		}

		public string getVon3() {
			return getVon3(false);
		}

		public string getVon4() {
			return getVon4(false);
		}

		public string getVon5() {
			return getVon5(false);
		}

		public string getVon6() {
			return getVon6(false);
		}

		public string getVon7() {
			return getVon7(false);
		}

		public string getVon8() {
			return getVon8(false);
		}

		public string getVon9() {
			return getVon9(false);
		}

		public string getVon10() {
			return getVon10(false);
		}

        #endregion

        #region Konditionen

		/// <summary>
		/// Uses the same slot mapping as getVon, here over getTxt1 to getTxt10. An index outside 1
		/// to 10 returns "".
		/// </summary>
		public string getTxt(int idx, bool bRefresh) {
			string result;
			switch (idx)
			{
				case 1:
					result = getTxt1(bRefresh);
					break;
				case 2:
					result = getTxt2(bRefresh);
					break;
				case 3:
					result = getTxt3(bRefresh);
					break;
				case 4:
					result = getTxt4(bRefresh);
					break;
				case 5:
					result = getTxt5(bRefresh);
					break;
				case 6:
					result = getTxt6(bRefresh);
					break;
				case 7:
					result = getTxt7(bRefresh);
					break;
				case 8:
					result = getTxt8(bRefresh);
					break;
				case 9:
					result = getTxt9(bRefresh);
					break;
				case 10:
					result = getTxt10(bRefresh);
					break;
				default:
					result = "";
					break;
			}
			return result;
		}

		/// <summary>
		/// getTxt(5) is getTxt5(false). An index such as 12 gives "" without reaching any per-slot
		/// getter.
		/// </summary>
		public string getTxt(int idx) {
			return getTxt(idx, false);
		}

		public string getTxt1() {
			return getTxt1(false);
		}

		public string getTxt2() {
			return getTxt2(false);
		}

		public string getTxt3() {
			return getTxt3(false);
		}

		public string getTxt4() {
			return getTxt4(false);
		}

		public string getTxt5() {
			return getTxt5(false);
		}

		public string getTxt6() {
			return getTxt6(false);
		}

		public string getTxt7() {
			return getTxt7(false);
		}

		public string getTxt8() {
			return getTxt8(false);
		}

		public string getTxt9() {
			return getTxt9(false);
		}

		public string getTxt10() {
			return getTxt10(false);
		}

        #endregion

        #region Konditionen

		/// <summary>
		/// Uses the same slot mapping for the percentage getters. An out-of-range idx returns 0.0:
		/// getProz(11) gives 0.0, which looks the same as a slot holding zero percent.
		/// </summary>
		public double getProz(int idx, bool bRefresh) {
			double result;
			switch (idx)
			{
				case 1:
					result = getProz1(bRefresh);
					break;
				case 2:
					result = getProz2(bRefresh);
					break;
				case 3:
					result = getProz3(bRefresh);
					break;
				case 4:
					result = getProz4(bRefresh);
					break;
				case 5:
					result = getProz5(bRefresh);
					break;
				case 6:
					result = getProz6(bRefresh);
					break;
				case 7:
					result = getProz7(bRefresh);
					break;
				case 8:
					result = getProz8(bRefresh);
					break;
				case 9:
					result = getProz9(bRefresh);
					break;
				case 10:
					result = getProz10(bRefresh);
					break;
				default:
					result = 0.0;
					break;
			}
			return result;
		}

		/// <summary>
		/// getProz(2) is getProz2(false).
		/// </summary>
		public double getProz(int idx) {
			return getProz(idx, false);
		}

		public double getProz1() {
			return getProz1(false);
		}

		public double getProz2() {
			return getProz2(false);
		}

		public double getProz3() {
			return getProz3(false);
		}

		public double getProz4() {
			return getProz4(false);
		}

		public double getProz5() {
			return getProz5(false);
		}

		public double getProz6() {
			return getProz6(false);
		}

		public double getProz7() {
			return getProz7(false);
		}

		public double getProz8() {
			return getProz8(false);
		}

		public double getProz9() {
			return getProz9(false);
		}

		public double getProz10() {
			return getProz10(false);
		}

        #endregion

		public double getSkonto() {
			return getSkonto(false);
		}

		public double getReklaRab() {
			return getReklaRab(false);
		}

		public char getReklRabVon() {
			return getReklRabVon(false);
		}

		public int getValuta() {
			return getValuta(false);
		}

		public double getTrans_Kost() {
			return getTrans_Kost(false);
		}

		public double getZoll() {
			return getZoll(false);
		}

		public char getORDRSP_Preis() {
			return getORDRSP_Preis(false);
		}

		public char getORDRSP_Rabatt() {
			return getORDRSP_Rabatt(false);
		}

		public char getEck_Preis() {
			return getEck_Preis(false);
		}

		public char getEck_Typ() {
			return getEck_Typ(false);
		}

		public bool getWEContainerErzeugen() {
			return getWEContainerErzeugen(false);
		}

		public bool getAufbestErzeugen() {
			return getAufbestErzeugen(false);
		}

		public string getEDI_EMail() {
			return getEDI_EMail(false);
		}

		public string getZTR_ILN() {
			return getZTR_ILN(false);
		}

		public bool getNoSelect() {
			return getNoSelect(false);
		}
		
		public bool getEtiDruck() {
			return getEtiDruck(false);
		}

        public string getFTP_Name() {
            return getFTP_Name(false);
        }

        public string getFTP_Passwort() {
            return getFTP_Passwort(false);
        }

        public string getFTP_URL() {
            return getFTP_URL(false);
        }

        public string getFTP_ZielOrdner() {
            return getFTP_ZielOrdner(false);
        }

        public string getFTP_QuellOrdner() {
            return getFTP_QuellOrdner(false);
        }

		public bool getSlsRptKeinVKist() {
			return getSlsRptKeinVKist(false);
		}

		public string getFTP_Fingerprint() {
			return getFTP_Fingerprint(false);
		}

		public bool getFTP_Passiv() {
			return getFTP_Passiv(false);
		}

		public int getFTP_Port() {
			return getFTP_Port(false);
		}

		public int getFTP_Mode() {
			return getFTP_Mode(false);
		}

		public string getSFTP_PrivateKeyPath() {
			return getSFTP_PrivateKeyPath(false);
		}

		public string getFTP_LokalerZielOrdner() {
			return getFTP_LokalerZielOrdner(false);
		}

		public string getFTP_LokalerQuellOrdner() {
			return getFTP_LokalerQuellOrdner(false);
		}

		public string getSPoCCArtikelEingabe() {
			return getSPoCCArtikelEingabe(false);
		}

		public int getLiefertEDIPreisgueltigkeiten() {
			return getLiefertEDIPreisgueltigkeiten(false);
		}

        /// <summary>
        /// Reads the text for attribute id 1000 of Module1.ArtikelAttribute(). new string copies
        /// the native characters up to the terminating null into a managed string, and the copy
        /// replaces the initial "".
        /// </summary>
        public static unsafe string AttribTextLieferant {
            get
            {
                string s = "";
                s = new string(Module1.GetAttributeText(Module1.ArtikelAttribute(), 1000, false));
                return s;
            }
        }

        /// <summary>
        /// Reads the active flag for id 1000, the same id as AttribTextLieferant. The text and flag
        /// properties of each pair must keep the same id to describe the same attribute.
        /// </summary>
        public static unsafe bool AttribAktivLieferant {
            get
            {
                bool b = false;
                b = Module1.IsAttributeActive(Module1.ArtikelAttribute(), 1000, false);
                return b;
            }
        }

        /// <summary>
        /// Uses id 1010, paired with AttribAktivHersteller below.
        /// </summary>
        public static unsafe string AttribTextHersteller {
            get
            {
                string s = "";
                s = new string(Module1.GetAttributeText(Module1.ArtikelAttribute(), 1010, false));
                return s;
            }
        }

        /// <summary>
        /// Uses id 1010, matching AttribTextHersteller.
        /// </summary>
        public static unsafe bool AttribAktivHersteller {
            get
            {
                bool b = false;
                b = Module1.IsAttributeActive(Module1.ArtikelAttribute(), 1010, false);
                return b;
            }
        }

        /// <summary>
        /// Uses id 1043, paired with AttribAktivLMarke below.
        /// </summary>
        public static unsafe string AttribTextMarke {
            get
            {
                string s = "";
                s = new string(Module1.GetAttributeText(Module1.ArtikelAttribute(), 1043, false));
                return s;
            }
        }

        /// <summary>
        /// Uses id 1043, matching AttribTextMarke.
        /// </summary>
        public static unsafe bool AttribAktivLMarke {
            get
            {
                bool b = false;
                b = Module1.IsAttributeActive(Module1.ArtikelAttribute(), 1043, false);
                return b;
            }
        }

        /// <summary>
        /// Property form of the getter below, which always reads without refresh.
        /// </summary>
        public bool IstWortmannWSTN {
            get {
                return getIst_WortmannWSTN();
            }
        }

		public bool getIst_WortmannWSTN() {
			return getIst_WortmannWSTN(false);
		}

		public bool getLiefertSPoCCLagerMengen() {
			return getLiefertSPoCCLagerMengen(false);
		}
		
		public string getPSV_Name() {
			return getPSV_Name(false);
		}

		public string getPSV_Land() {
			return getPSV_Land(false);
		}

		public string getPSV_Plz() {
			return getPSV_Plz(false);
		}

		public string getPSV_Ort() {
			return getPSV_Ort(false);
		}

		public string getPSV_Strasse() {
			return getPSV_Strasse(false);
		}

		public string getPSV_EMail() {
			return getPSV_EMail(false);
		}

		public string getPSV_AbwHersteMail() {
			return getPSV_AbwHersteMail(false);
		}

        #region set

		/// <summary>
		/// Passes true as the second argument. Most single-argument setters here pass false, and
		/// setFTP_Mode, setFTP_Port, setLiefertEDIPreisgueltigkeiten and setLiefertSPoCCLagerMengen
		/// also pass true. Keep each setter's flag as it is when editing, because callers of the
		/// short form get whatever is fixed here.
		/// </summary>
		public bool setORDRSP_Rabatt(char cOrderRabatt) {
			return setORDRSP_Rabatt(cOrderRabatt, true);
		}

		/// <summary>
		/// Passes false, unlike setORDRSP_Rabatt just above, which passes true.
		/// </summary>
		public bool setORDRSP_Preis(char cOrderPreis) {
			return setORDRSP_Preis(cOrderPreis, false);
		}

		public bool setEck_Preis(char cEck_Preis) {
			return setEck_Preis(cEck_Preis, false);
		}

		public bool setEck_Typ(char cEck_Typ) {
			return setEck_Typ(cEck_Typ, false);
		}

		public bool setWEContainerErzeugen(bool bWEContainer) {
			return setWEContainerErzeugen(bWEContainer, false);
		}

		public bool setAufbestErzeugen(bool bAufbest) {
			return setAufbestErzeugen(bAufbest, false);
		}

        public bool setECC_LiefID(string strECC_LiefID) {
            return setECC_LiefID(strECC_LiefID, false);
        }

		public bool setEDI_EMail(string strEMail) {
			return setEDI_EMail(strEMail, false);
		}

		public bool setZTR_ILN(string strILN) {
			return setZTR_ILN(strILN, false);
		}

		public bool setNoSelect(bool bNoSelect) {
			return setNoSelect(bNoSelect, false);
		}

        public bool setILN(string strILN) {
            return setILN(strILN, false);
        }
		
        public bool setEtiDruck(bool bEtiDruck) {
			return setEtiDruck(bEtiDruck, false);
		}

		public bool setFTP_Name(string strFTP_Name) {
			return setFTP_Name(strFTP_Name, false);
		}

        public bool setFTP_Passwort(string strFTP_Passwort) {
            return setFTP_Passwort(strFTP_Passwort, false);
        }

        public bool setFTP_URL(string strFTP_URL) {
            return setFTP_URL(strFTP_URL, false);
        }
        
        public bool setFTP_ZielOrdner(string strFTP_ZielOrdner) {
            return setFTP_ZielOrdner(strFTP_ZielOrdner, false);
        }

        public bool setFTP_QuellOrdner(string strFTP_QuellOrdner) {
            return setFTP_QuellOrdner(strFTP_QuellOrdner, false);
        }

		public bool setFTP_Fingerprint(string strFTP_Fingerprint) {
			return setFTP_Fingerprint(strFTP_Fingerprint, false);
		}

		public bool setSFTP_PrivateKeyPath(string strSFTPPrivateKeyPath) {
			return setSFTP_PrivateKeyPath(strSFTPPrivateKeyPath, false);
		}

		public bool setSlsRptKeinVKist(bool bKeinVKist) {
			return setSlsRptKeinVKist(bKeinVKist, false);
		}
						
		public bool setFTP_Passiv(bool bFTPPassiv) {
			return setFTP_Passiv(bFTPPassiv, false);
		}

		/// <summary>
		/// Passes true, like setFTP_Port below.
		/// </summary>
		public bool setFTP_Mode(int lFTPMode) {
			return setFTP_Mode(lFTPMode, true);
		}

		public bool setFTP_Port(int lFTPPort) {
			return setFTP_Port(lFTPPort, true);
		}

		public bool setFTP_LokalerZielOrdner(string strFTP_LokalerZielOrdner) {
			return setFTP_LokalerZielOrdner(strFTP_LokalerZielOrdner, false);
		}

		public bool setFTP_LokalerQuellOrdner(string strFTP_LokalerQuellOrdner) {
			return setFTP_LokalerQuellOrdner(strFTP_LokalerQuellOrdner, false);
		}
						
		public bool setSPoCCArtikelEingabe(string strSPoCCArtEing) {
			return setSPoCCArtikelEingabe(strSPoCCArtEing, false);
		}

		/// <summary>
		/// Passes true as the second argument, one of the few short setters that do.
		/// </summary>
		public bool setLiefertEDIPreisgueltigkeiten(int iLiefertEDIPreisgueltigkeiten) {
			return setLiefertEDIPreisgueltigkeiten(iLiefertEDIPreisgueltigkeiten, true);
		}

		public bool setIst_WortmannWSTN(bool bIst_WortmannWSTN) {
			return setIst_WortmannWSTN(bIst_WortmannWSTN, false);
		}

		/// <summary>
		/// Passes true as the second argument. setIst_WortmannWSTN just above passes false.
		/// </summary>
		public bool setLiefertSPoCCLagerMengen(bool bLiefertSPoCCLagerMengen) {
			return setLiefertSPoCCLagerMengen(bLiefertSPoCCLagerMengen, true);
		}

		public bool setPSV_Name(string strPSV_Name) {
			return setPSV_Name(strPSV_Name, false);
		}

		public bool setPSV_Land(string strPSV_Land) {
			return setPSV_Land(strPSV_Land, false);
		}

		public bool setPSV_Plz(string strPSV_Plz) {
			return setPSV_Plz(strPSV_Plz, false);
		}

		public bool setPSV_Ort(string strPSV_Ort) {
			return setPSV_Ort(strPSV_Ort, false);
		}

		public bool setPSV_Strasse(string strPSV_Strasse) {
			return setPSV_Strasse(strPSV_Strasse, false);
		}

		public bool setPSV_EMail(string strPSV_EMail) {
			return setPSV_EMail(strPSV_EMail, false);
		}

		public bool setPSV_AbwHersteMail(string strPSV_AbwHersteMail) {
			return setPSV_AbwHersteMail(strPSV_AbwHersteMail, false);
		}

        #endregion

		/// <summary>
		/// IstPersistent and isValid both return istGueltig and therefore always agree.
		/// </summary>
		public bool IstPersistent() {
			return istGueltig();
		}

		public bool isValid() {
			return istGueltig();
		}

		/// <summary>
		/// Sets the state the constructor builds on: pointer null and m_bPtrToDelete true. The
		/// constructor calls this before storing anything, so a wrapper built from null keeps
		/// exactly these values.
		/// </summary>
		protected override unsafe void init() {
			checked {
				m_bPtrToDelete = true;
				m_pLieferant = null;
			}
		}

		protected void checkPtr() {
		}

		/// <summary>
		/// With b true, disposal runs Destruct, which reaches FreeNative. With b false, it calls
		/// FreeNative directly. Either way native release comes first, and the finally block still
		/// runs base.Dispose with the same flag if that release throws. The attribute lets this
		/// method observe corrupted-state exceptions, such as access violations, on .NET Framework.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose(bool b) {
			if (b)
			{
				try
				{
					Destruct();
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
					FreeNative();
				}
				finally
				{
					base.Dispose(false);
				}
			}
		}

        #endregion

	}

}
