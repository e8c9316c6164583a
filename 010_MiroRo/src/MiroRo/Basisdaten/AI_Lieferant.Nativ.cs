/*
 * Wraps one supplier record of the "lieferer" table, held as a DBSatz behind the native pointer
 * m_pLieferant, and exposes its columns as typed get and set methods. The static getObjList and
 * getObject fetch records from Module1.Lieferanten and wrap each in a new instance. loadWithILN
 * and the client-and-number constructor repoint or build a wrapper from a search. m_bPtrToDelete
 * records whether this wrapper owns the record behind the pointer, and only then does FreeNative
 * or loadWithILN release it through Nativ.Freigeben.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Lieferant
	{
		/// <summary>
		/// Turns the native pointer back into the managed record on each access, so every getter
		/// and setter acts on the record the pointer names at that moment, including after
		/// loadWithILN repoints it.
		/// </summary>
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pLieferant);
		public unsafe AI_Lieferant()
		{
			// Starts with a fresh, empty record for the supplier table; getObject hands out a
			// wrapper built this way when no supplier matches.
			this.m_pLieferant = Nativ.Zeiger<CAI_Lieferant>(new DBSatz("lieferer"));
		}
		public unsafe void FreeNative()
		{
			// Frees the record only when this wrapper owns it; records adopted by loadWithILN or
			// found by the client-and-number constructor are marked as not owned and are left
			// alone. The pointer is cleared either way.
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pLieferant);
			this.m_pLieferant = null;
		}
		/// <summary>
		/// The suppliers of the supplier table (LIEFERER), by number, by name (NAME1) or in table order.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_Lieferant[] getObjList(MiroRo.Basisdaten.AI_Lieferant.SortModus modus, bool bRefresh)
		{
			// Copies the records into a new list, so sorting it does not reorder the sequence
			// Saetze came from.
			List<DBSatz> l = new List<DBSatz>(Module1.Lieferanten.Saetze(bRefresh));
			// sort_liefnr orders by the number column through DBSatz.VergleicheNr, sort_liefname
			// by trimmed NAME1 ignoring case, and any other mode keeps the order Saetze delivered.
			// With OrdinalIgnoreCase "alpha" sorts before "Beta" because both compare as upper
			// case, whereas a plain ordinal compare would put "Beta" first. List.Sort is not
			// stable, so suppliers with equal keys may come out in any order.
			if (modus == SortModus.sort_liefnr)
				l.Sort((x, y) => DBSatz.VergleicheNr(x, y, "nummer"));
			else if (modus == SortModus.sort_liefname)
				l.Sort((x, y) => string.Compare(x.GetTrim("name1", false), y.GetTrim("name1", false), StringComparison.OrdinalIgnoreCase));
			// Wraps each record through the pointer constructor, keeping the sorted order; no
			// records gives an empty array.
			MiroRo.Basisdaten.AI_Lieferant[] a = new MiroRo.Basisdaten.AI_Lieferant[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Lieferant(Nativ.Zeiger<CAI_Lieferant>(l[i]));
			return a;
		}
		/// <summary>
		/// The supplier with this number, or with sort_liefname this name (NAME1).
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_Lieferant getObject(string strNr, MiroRo.Basisdaten.AI_Lieferant.SortModus sort_liefnr, bool bRefresh)
		{
			// The mode only picks the search: sort_liefname searches NAME1 as text, and every
			// other mode searches the number column through SucheNrText. strNr must therefore hold
			// a name or a number to match.
			DBSatz satz = sort_liefnr == SortModus.sort_liefname ? Module1.Lieferanten.SucheText("name1", strNr, bRefresh) : Module1.Lieferanten.SucheNrText("nummer", strNr, bRefresh);
			// No match yields a wrapper around a fresh empty record rather than null, so callers
			// never receive null here.
			return satz != null ? new MiroRo.Basisdaten.AI_Lieferant(Nativ.Zeiger<CAI_Lieferant>(satz)) : new MiroRo.Basisdaten.AI_Lieferant();
		}
		/// <summary>
		/// Each getter reads one column of the current record by its column name; GetTrim returns
		/// the text trimmed, and bRefresh is passed through to the record's read.
		/// </summary>
		public unsafe string getNummer(bool bRefresh) => Satz.GetTrim("nummer", bRefresh);
		public unsafe string getName1(bool bRefresh) => Satz.GetTrim("name1", bRefresh);
		public unsafe string getName2(bool bRefresh) => Satz.GetTrim("name2", bRefresh);
		public unsafe string getName3(bool bRefresh) => Satz.GetTrim("name3", bRefresh);
		public unsafe string getZusatz(bool bRefresh) => Satz.GetTrim("zusatz", bRefresh);
		public unsafe string getStrasse(bool bRefresh) => Satz.GetTrim("strasse", bRefresh);
		public unsafe string getLand(bool bRefresh) => Satz.GetTrim("land", bRefresh);
		public unsafe string getPLZ(bool bRefresh) => Satz.GetTrim("plz", bRefresh);
		public unsafe string getOrt(bool bRefresh) => Satz.GetTrim("ort", bRefresh);
		public unsafe int getSprache(bool bRefresh) => Satz.GetInt("sprache", bRefresh);
		public unsafe string getEMail1(bool bRefresh) => Satz.GetTrim("email1", bRefresh);
		public unsafe string getEMail2(bool bRefresh) => Satz.GetTrim("email2", bRefresh);
		public unsafe string getREMail(bool bRefresh) => Satz.GetTrim("remail", bRefresh);
		public unsafe string getVEMail(bool bRefresh) => Satz.GetTrim("vemail", bRefresh);
		public unsafe string getILN(bool bRefresh) => Satz.GetTrim("iln", bRefresh);
		public unsafe string getECC_LiefID(bool bRefresh) => Satz.GetTrim("ecc_liefid", bRefresh);
		public unsafe string getBestNr(bool bRefresh) => Satz.GetTrim("best_nr", bRefresh);
		/// <summary>
		/// VON1 to VON10 and TXT1 to TXT10 are ten parallel text columns each, read by the same
		/// pattern.
		/// </summary>
		public unsafe string getVon1(bool bRefresh) => Satz.GetTrim("von1", bRefresh);
		public unsafe string getVon2(bool bRefresh) => Satz.GetTrim("von2", bRefresh);
		public unsafe string getVon3(bool bRefresh) => Satz.GetTrim("von3", bRefresh);
		public unsafe string getVon4(bool bRefresh) => Satz.GetTrim("von4", bRefresh);
		public unsafe string getVon5(bool bRefresh) => Satz.GetTrim("von5", bRefresh);
		public unsafe string getVon6(bool bRefresh) => Satz.GetTrim("von6", bRefresh);
		public unsafe string getVon7(bool bRefresh) => Satz.GetTrim("von7", bRefresh);
		public unsafe string getVon8(bool bRefresh) => Satz.GetTrim("von8", bRefresh);
		public unsafe string getVon9(bool bRefresh) => Satz.GetTrim("von9", bRefresh);
		public unsafe string getVon10(bool bRefresh) => Satz.GetTrim("von10", bRefresh);
		public unsafe string getTxt1(bool bRefresh) => Satz.GetTrim("txt1", bRefresh);
		public unsafe string getTxt2(bool bRefresh) => Satz.GetTrim("txt2", bRefresh);
		public unsafe string getTxt3(bool bRefresh) => Satz.GetTrim("txt3", bRefresh);
		public unsafe string getTxt4(bool bRefresh) => Satz.GetTrim("txt4", bRefresh);
		public unsafe string getTxt5(bool bRefresh) => Satz.GetTrim("txt5", bRefresh);
		public unsafe string getTxt6(bool bRefresh) => Satz.GetTrim("txt6", bRefresh);
		public unsafe string getTxt7(bool bRefresh) => Satz.GetTrim("txt7", bRefresh);
		public unsafe string getTxt8(bool bRefresh) => Satz.GetTrim("txt8", bRefresh);
		public unsafe string getTxt9(bool bRefresh) => Satz.GetTrim("txt9", bRefresh);
		public unsafe string getTxt10(bool bRefresh) => Satz.GetTrim("txt10", bRefresh);
		/// <summary>
		/// PROZ1 to PROZ10 and the amounts that follow are read as doubles through GetDouble.
		/// </summary>
		public unsafe double getProz1(bool bRefresh) => Satz.GetDouble("proz1", bRefresh);
		public unsafe double getProz2(bool bRefresh) => Satz.GetDouble("proz2", bRefresh);
		public unsafe double getProz3(bool bRefresh) => Satz.GetDouble("proz3", bRefresh);
		public unsafe double getProz4(bool bRefresh) => Satz.GetDouble("proz4", bRefresh);
		public unsafe double getProz5(bool bRefresh) => Satz.GetDouble("proz5", bRefresh);
		public unsafe double getProz6(bool bRefresh) => Satz.GetDouble("proz6", bRefresh);
		public unsafe double getProz7(bool bRefresh) => Satz.GetDouble("proz7", bRefresh);
		public unsafe double getProz8(bool bRefresh) => Satz.GetDouble("proz8", bRefresh);
		public unsafe double getProz9(bool bRefresh) => Satz.GetDouble("proz9", bRefresh);
		public unsafe double getProz10(bool bRefresh) => Satz.GetDouble("proz10", bRefresh);
		public unsafe double getSkonto(bool bRefresh) => Satz.GetDouble("skonto", bRefresh);
		public unsafe double getReklaRab(bool bRefresh) => Satz.GetDouble("reklarab", bRefresh);
		/// <summary>
		/// REKLRABVON and the ORDRSP and ECK columns are read as one char through GetZeichen.
		/// </summary>
		public unsafe char getReklRabVon(bool bRefresh) => Satz.GetZeichen("reklrabvon", bRefresh);
		public unsafe int getValuta(bool bRefresh) => Satz.GetInt("valuta", bRefresh);
		public unsafe double getTrans_Kost(bool bRefresh) => Satz.GetDouble("trans_kost", bRefresh);
		public unsafe double getZoll(bool bRefresh) => Satz.GetDouble("zoll", bRefresh);
		public unsafe char getORDRSP_Preis(bool bRefresh) => Satz.GetZeichen("ordrsp_pr", bRefresh);
		public unsafe char getORDRSP_Rabatt(bool bRefresh) => Satz.GetZeichen("ordrsp_rab", bRefresh);
		public unsafe char getEck_Preis(bool bRefresh) => Satz.GetZeichen("eck_preis", bRefresh);
		public unsafe char getEck_Typ(bool bRefresh) => Satz.GetZeichen("eck_typ", bRefresh);
		/// <summary>
		/// Yes-or-no columns are read through GetBool.
		/// </summary>
		public unsafe bool getWEContainerErzeugen(bool bRefresh) => Satz.GetBool("we_contain", bRefresh);
		public unsafe bool getAufbestErzeugen(bool bRefresh) => Satz.GetBool("aufbest", bRefresh);
		public unsafe string getEDI_EMail(bool bRefresh) => Satz.GetTrim("edi_email", bRefresh);
		public unsafe string getZTR_ILN(bool bRefresh) => Satz.GetTrim("ztr_iln", bRefresh);
		public unsafe bool getNoSelect(bool bRefresh) => Satz.GetBool("noselect", bRefresh);
		public unsafe bool getEtiDruck(bool bRefresh) => Satz.GetBool("etidruck", bRefresh);
		/// <summary>
		/// The FTP_ and SFTP_ columns hold this supplier's transfer settings; port and mode come
		/// back as int, the passive flag as bool and the rest as trimmed text.
		/// </summary>
		public unsafe string getFTP_Name(bool bRefresh) => Satz.GetTrim("ftp_name", bRefresh);
		public unsafe string getFTP_Passwort(bool bRefresh) => Satz.GetTrim("ftp_passw", bRefresh);
		public unsafe string getFTP_URL(bool bRefresh) => Satz.GetTrim("ftp_url", bRefresh);
		public unsafe string getFTP_ZielOrdner(bool bRefresh) => Satz.GetTrim("ftp_ziel", bRefresh);
		public unsafe string getFTP_QuellOrdner(bool bRefresh) => Satz.GetTrim("ftp_quell", bRefresh);
		public unsafe bool getSlsRptKeinVKist(bool bRefresh) => Satz.GetBool("slsrpt_kvk", bRefresh);
		public unsafe string getFTP_Fingerprint(bool bRefresh) => Satz.GetTrim("ftp_fingpr", bRefresh);
		public unsafe bool getFTP_Passiv(bool bRefresh) => Satz.GetBool("ftp_passiv", bRefresh);
		public unsafe int getFTP_Port(bool bRefresh) => Satz.GetInt("ftp_port", bRefresh);
		public unsafe int getFTP_Mode(bool bRefresh) => Satz.GetInt("ftp_mode", bRefresh);
		public unsafe string getSFTP_PrivateKeyPath(bool bRefresh) => Satz.GetTrim("sftp_key", bRefresh);
		public unsafe string getFTP_LokalerZielOrdner(bool bRefresh) => Satz.GetTrim("ftp_lokzi", bRefresh);
		public unsafe string getFTP_LokalerQuellOrdner(bool bRefresh) => Satz.GetTrim("ftp_lokqu", bRefresh);
		public unsafe string getSPoCCArtikelEingabe(bool bRefresh) => Satz.GetTrim("spocc_arte", bRefresh);
		public unsafe int getLiefertEDIPreisgueltigkeiten(bool bRefresh) => Satz.GetInt("edi_prgue", bRefresh);
		public unsafe bool getIst_WortmannWSTN(bool bRefresh) => Satz.GetBool("wortmann", bRefresh);
		public unsafe bool getLiefertSPoCCLagerMengen(bool bRefresh) => Satz.GetBool("spocc_lagm", bRefresh);
		/// <summary>
		/// The PSV_ columns form a second address block with its own e-mail fields, read as trimmed
		/// text.
		/// </summary>
		public unsafe string getPSV_Name(bool bRefresh) => Satz.GetTrim("psv_name", bRefresh);
		public unsafe string getPSV_Land(bool bRefresh) => Satz.GetTrim("psv_land", bRefresh);
		public unsafe string getPSV_Plz(bool bRefresh) => Satz.GetTrim("psv_plz", bRefresh);
		public unsafe string getPSV_Ort(bool bRefresh) => Satz.GetTrim("psv_ort", bRefresh);
		public unsafe string getPSV_Strasse(bool bRefresh) => Satz.GetTrim("psv_strass", bRefresh);
		public unsafe string getPSV_EMail(bool bRefresh) => Satz.GetTrim("psv_email", bRefresh);
		public unsafe string getPSV_AbwHersteMail(bool bRefresh) => Satz.GetTrim("psv_abwmai", bRefresh);
		/// <summary>
		/// Each setter writes one column of the current record through Satz.Set and returns its
		/// result, with bWrite passed through unchanged. Char values are stored as a one-character
		/// string, so setORDRSP_Rabatt('X', ...) stores "X".
		/// </summary>
		public unsafe bool setORDRSP_Rabatt(char cOrderRabatt, bool bWrite) => Satz.Set("ordrsp_rab", cOrderRabatt.ToString(), bWrite);
		public unsafe bool setORDRSP_Preis(char cOrderPreis, bool bWrite) => Satz.Set("ordrsp_pr", cOrderPreis.ToString(), bWrite);
		public unsafe bool setEck_Preis(char cEck_Preis, bool bWrite) => Satz.Set("eck_preis", cEck_Preis.ToString(), bWrite);
		public unsafe bool setEck_Typ(char cEck_Typ, bool bWrite) => Satz.Set("eck_typ", cEck_Typ.ToString(), bWrite);
		/// <summary>
		/// Bool and int values are handed to Set as they are, without conversion to text.
		/// </summary>
		public unsafe bool setWEContainerErzeugen(bool bWEContainer, bool bWrite) => Satz.Set("we_contain", bWEContainer, bWrite);
		public unsafe bool setAufbestErzeugen(bool bAufbest, bool bWrite) => Satz.Set("aufbest", bAufbest, bWrite);
		public unsafe bool setECC_LiefID(string strECC_LiefID, bool bWrite) => Satz.Set("ecc_liefid", strECC_LiefID, bWrite);
		public unsafe bool setEDI_EMail(string strEMail, bool bWrite) => Satz.Set("edi_email", strEMail, bWrite);
		public unsafe bool setZTR_ILN(string strILN, bool bWrite) => Satz.Set("ztr_iln", strILN, bWrite);
		public unsafe bool setNoSelect(bool bNoSelect, bool bWrite) => Satz.Set("noselect", bNoSelect, bWrite);
		public unsafe bool setILN(string strILN, bool bWrite) => Satz.Set("iln", strILN, bWrite);
		public unsafe bool setEtiDruck(bool bEtiDruck, bool bWrite) => Satz.Set("etidruck", bEtiDruck, bWrite);
		public unsafe bool setFTP_Name(string strFTP_Name, bool bWrite) => Satz.Set("ftp_name", strFTP_Name, bWrite);
		public unsafe bool setFTP_Passwort(string strFTP_Passwort, bool bWrite) => Satz.Set("ftp_passw", strFTP_Passwort, bWrite);
		public unsafe bool setFTP_URL(string strFTP_URL, bool bWrite) => Satz.Set("ftp_url", strFTP_URL, bWrite);
		public unsafe bool setFTP_ZielOrdner(string strFTP_ZielOrdner, bool bWrite) => Satz.Set("ftp_ziel", strFTP_ZielOrdner, bWrite);
		public unsafe bool setFTP_QuellOrdner(string strFTP_QuellOrdner, bool bWrite) => Satz.Set("ftp_quell", strFTP_QuellOrdner, bWrite);
		public unsafe bool setFTP_Fingerprint(string strFTP_Fingerprint, bool bWrite) => Satz.Set("ftp_fingpr", strFTP_Fingerprint, bWrite);
		public unsafe bool setSFTP_PrivateKeyPath(string strSFTPPrivateKeyPath, bool bWrite) => Satz.Set("sftp_key", strSFTPPrivateKeyPath, bWrite);
		public unsafe bool setSlsRptKeinVKist(bool bKeinVKist, bool bWrite) => Satz.Set("slsrpt_kvk", bKeinVKist, bWrite);
		public unsafe bool setFTP_Passiv(bool bFTPPassiv, bool bWrite) => Satz.Set("ftp_passiv", bFTPPassiv, bWrite);
		public unsafe bool setFTP_Mode(int lFTPMode, bool bWrite) => Satz.Set("ftp_mode", lFTPMode, bWrite);
		public unsafe bool setFTP_Port(int lFTPPort, bool bWrite) => Satz.Set("ftp_port", lFTPPort, bWrite);
		public unsafe bool setFTP_LokalerZielOrdner(string strFTP_LokalerZielOrdner, bool bWrite) => Satz.Set("ftp_lokzi", strFTP_LokalerZielOrdner, bWrite);
		public unsafe bool setFTP_LokalerQuellOrdner(string strFTP_LokalerQuellOrdner, bool bWrite) => Satz.Set("ftp_lokqu", strFTP_LokalerQuellOrdner, bWrite);
		public unsafe bool setSPoCCArtikelEingabe(string strSPoCCArtEing, bool bWrite) => Satz.Set("spocc_arte", strSPoCCArtEing, bWrite);
		public unsafe bool setLiefertEDIPreisgueltigkeiten(int iLiefertEDIPreisgueltigkeiten, bool bWrite) => Satz.Set("edi_prgue", iLiefertEDIPreisgueltigkeiten, bWrite);
		public unsafe bool setIst_WortmannWSTN(bool bIst_WortmannWSTN, bool bWrite) => Satz.Set("wortmann", bIst_WortmannWSTN, bWrite);
		public unsafe bool setLiefertSPoCCLagerMengen(bool bLiefertSPoCCLagerMengen, bool bWrite) => Satz.Set("spocc_lagm", bLiefertSPoCCLagerMengen, bWrite);
		/// <summary>
		/// The PSV_ setters mirror the PSV_ getters column for column.
		/// </summary>
		public unsafe bool setPSV_Name(string strPSV_Name, bool bWrite) => Satz.Set("psv_name", strPSV_Name, bWrite);
		public unsafe bool setPSV_Land(string strPSV_Land, bool bWrite) => Satz.Set("psv_land", strPSV_Land, bWrite);
		public unsafe bool setPSV_Plz(string strPSV_Plz, bool bWrite) => Satz.Set("psv_plz", strPSV_Plz, bWrite);
		public unsafe bool setPSV_Ort(string strPSV_Ort, bool bWrite) => Satz.Set("psv_ort", strPSV_Ort, bWrite);
		public unsafe bool setPSV_Strasse(string strPSV_Strasse, bool bWrite) => Satz.Set("psv_strass", strPSV_Strasse, bWrite);
		public unsafe bool setPSV_EMail(string strPSV_EMail, bool bWrite) => Satz.Set("psv_email", strPSV_EMail, bWrite);
		public unsafe bool setPSV_AbwHersteMail(string strPSV_AbwHersteMail, bool bWrite) => Satz.Set("psv_abwmai", strPSV_AbwHersteMail, bWrite);
		/// <summary>
		/// Checks for a null record before asking it, so a wrapper whose pointer resolves to
		/// nothing reports false instead of throwing.
		/// </summary>
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		/// <summary>
		/// Points this wrapper at the supplier with this ILN (GLN); false when there is none.
		/// </summary>
		public unsafe bool loadWithILN(string strGLNNeu, bool bRefresh)
		{
			// Null, empty or whitespace-only input skips the search: for "  " Trim gives "" and
			// satz stays null. The search itself receives strGLNNeu as given, not trimmed.
			DBSatz satz = (strGLNNeu ?? "").Trim() == "" ? null : Module1.Lieferanten.SucheText("iln", strGLNNeu, bRefresh);
			// On no match the wrapper keeps its current record untouched.
			if (satz == null)
				return false;
			// Releases the old record only if this wrapper owns it, before the pointer is
			// overwritten and the old one would be lost.
			if (this.m_pLieferant != null && this.m_bPtrToDelete)
				Nativ.Freigeben(this.m_pLieferant);
			this.m_pLieferant = Nativ.Zeiger<CAI_Lieferant>(satz);
			// The found record comes from the supplier collection, so it is marked as not owned
			// and FreeNative will not free it.
			this.m_bPtrToDelete = false;
			return true;
		}
		/// <summary>
		/// The supplier with this number of this client (MANDANT); an empty record when there is none.
		/// </summary>
		public unsafe AI_Lieferant(string strMandant, string strLiefNr)
		{
			// Scans the supplier records with refresh off, matching both client and number through
			// DBSatz.GleicheNr on trimmed values.
			DBSatz satz = Module1.Lieferanten.Suche(s => DBSatz.GleicheNr(s.GetTrim("mandant", false), strMandant) && DBSatz.GleicheNr(s.GetTrim("nummer", false), strLiefNr), false);
			// Without a match a new empty record is created instead of keeping null, so the
			// accessors always have a record to work on.
			this.m_pLieferant = Nativ.Zeiger<CAI_Lieferant>(satz ?? new DBSatz("lieferer"));
			// Only that newly created empty record is owned and freed by FreeNative; a found
			// record is left alone.
			this.m_bPtrToDelete = satz == null;
		}
	}
}
