/*
 * Holds the inventory valuation settings of one parameter set. A header record in WINVPRLT is
 * keyed by a zero-padded ID, and detail records in WINVABWE are keyed by ID plus INFOTYP; id 0
 * stands for the defaults kept in AI_Einstellungen. Header getters read lazily through seekIt and
 * cache the value, while setters lock the header record, write one field and unlock. Detail lists
 * are read with seek(typ) and then skipping while ID and INFOTYP still match; they are written by
 * deleting every record of a type and appending new ones. getAbschlagProz loads all detail lists
 * once through initAbwertungParam and adds discount percentages up to a maximum, and
 * sperre/entsperre manage a per-parameter lock file through static streams shared by every
 * instance.
 */
using System;
using System.IO;
using System.Collections;

using TaldeVik;
using MiroRo.Artikel;
using MiroRo.Basisdaten;
using MiroRo.Misc;
using MiroRo.Drucken;
using HisUsr;


namespace MiroRo.Inventur {


	/// <summary>
	///  Einstellungsparameter (einschliesslich der diversen Abwertungsparameter) der Inventur-
	///  bzw. Auszeichnen-Schritte.
	///  Persistente Daten werden in den DB-Files WINVPRLT (Kopf) und WINVABWE (Detail-Tabelle)
	///  gehalten.
	/// </summary>
	public class AI_InvParam : AI_Modell, IComparable {

		/// <summary>
		/// Info-Typ der Detailsaetze in WINVABWE.
		/// </summary>
		protected enum INFO_TYP {
			/// <summary>
			/// Values are stored in INFOTYP zero-padded to the field width and appended to the
			/// padded ID to form the WINVABWE seek key. Values 1 to 3 are single option records
			/// whose value is in ATTRIBUT; the others are lists with one record per KENNUNG. The
			/// numeric order groups options before lists, which the printing code relies on when it
			/// walks records of one id.
			/// </summary>
			PARAM_OPTIONEN_SCHEMA	= 1,
			PARAM_OPTIONEN_EKMISCH	= 2,
			PARAM_OPTIONEN_ROH_G	= 3,
			PARAM_WARGRP			= 101,
			PARAM_SAISON			= 102,
			PARAM_ARTIART			= 103,
			PARAM_FARBE				= 201,
			PARAM_WEITE				= 202,
			PARAM_MATERIAL			= 203,
			PARAM_FORM				= 204,
			PARAM_PREISKL			= 205,
			PARAM_SIGNAL			= 206,
			PARAM_FEDAS				= 207,
			PARAM_SCHEMA1			= 301,
			PARAM_SCHEMA2			= 302,
		};


		/// <summary>
		/// List entry keyed by an integer number (article type, colour, width, material, form,
		/// price class, Fedas). The getters fill m_strText from the master data; the writer stores
		/// only m_iNr as KENNUNG and m_dProzent as ABWERTUNG, and skips entries with m_dProzent
		/// &lt;= 0.
		/// </summary>
		public struct structBasisDaten {
			public int	m_iNr;
			public string m_strText;
			public double m_dProzent;
		};
		/// <summary>
		/// Season entry: m_dProzent goes to ABWERTUNG, m_dMaxProzent to MAXIMUM and m_iSchema to
		/// ATTRIBUT. In getAbschlagProz m_dMaxProzent caps the total discount, and m_iSchema 2
		/// selects quantity scheme 2 while any other positive value selects scheme 1.
		/// </summary>
		public struct structSaison {
			public int	m_iNr;
			public string m_strText;
			public double m_dProzent;
			public double m_dMaxProzent;
			public int	m_iSchema;
		};
		/// <summary>
		/// Product group entry keyed by its trimmed number string; getAbschlagProz matches
		/// successively shorter prefixes of an article's product group against these keys.
		/// </summary>
		public struct structWarGrp {
			public string m_strNr;
			public string m_strText;
			public double m_dProzent;
		};
		/// <summary>
		/// Signal entry: m_bKommissionsware is stored as ATTRIBUT "1" or "0", and
		/// m_bBewertungOhneAbschlag as MAXIMUM 1.0, read back as MAXIMUM &gt; 0.
		/// </summary>
		public struct structSignale {
			public string m_strNr;
			public string m_strText;
			public double m_dProzent;
			public bool m_bKommissionsware;
			public bool m_bBewertungOhneAbschlag;
		};
		/// <summary>
		/// One quantity scheme step: m_iAnzahl is the quantity threshold (ATTRIBUT), m_dProzent the
		/// extra discount (ABWERTUNG), and the array index is stored as KENNUNG.
		/// </summary>
		public struct structMengenschema : IComparable {
			public int m_iAnzahl;
			public double m_dProzent;

			/// <summary>
			/// Orders ascending by m_iAnzahl, so Array.Sort in initAbwertungParam puts the smallest
			/// threshold first. Example: slots with thresholds 10, 0, 3 sort to 0, 3, 10.
			/// getAbschlagProz takes the first step whose threshold exceeds the quantity, so this
			/// order decides which step applies.
			/// </summary>
			public int CompareTo(object obj) {
				return (this.m_iAnzahl - ((structMengenschema)obj).m_iAnzahl);
			}
		};


		#region properties

		#region static
		/// <summary>
		/// Static, so one process holds at most one lock file at a time. sperre returns true as
		/// soon as s_fs is set, whichever instance or id opened it.
		/// </summary>
		private static FileStream	s_fs		= null;
		private static BinaryWriter s_writer	= null;
		#endregion
		// int
		protected int				m_iId		= 0;
		// string
		protected string			m_strName	= null;
		/// <summary>
		/// Null means "not yet read"; the string getters then seek the header and fill it.
		/// </summary>
		protected string			m_strText	= null;
		// DateTime
		protected DateTime			m_dtParamDatum	= DateTime.MaxValue;
		/// <summary>
		/// DateTime.MaxValue marks both dates as "not read or empty"; an empty date read from the
		/// table (DateTime.MinValue) is mapped to MaxValue too.
		/// </summary>
		protected DateTime			m_dtStichtag	= DateTime.MaxValue;
		// Sonstige
		protected int				m_iLastUser		= -1;
		/// <summary>
		/// Read once in the default constructor; it decides whether initAbwertungParam and
		/// getAbschlagProz use the Fedas list or the product group list.
		/// </summary>
		protected bool				m_bFedas;
		/// <summary>
		/// True only on the instance whose sperre opened the lock file; reset uses it to decide
		/// whether to close the shared static streams.
		/// </summary>
		private bool				m_bSperrt		= false;


		// exzessiver (DBIII)-Datei-Betrieb
		protected DBDatei			m_WINVPRLT	= null;
		/// <summary>
		/// Both handles are created and opened lazily by seekIt and openWINVABWE and then reused.
		/// closeDateien closes them, and Dispose(true) also disposes them.
		/// </summary>
		protected DBDatei			m_WINVABWE	= null;

		/// <summary>
		/// Number of slots in a quantity scheme. Rows whose KENNUNG is not below this count are
		/// ignored when reading, and getMengenschema pads an empty result to this size.
		/// </summary>
		protected int				m_iAnzStueckzahl = 5;

		// die Abwertungs-Tabellen werden bei Bedarf geladen
		private bool				m_bAbwertInit		= false;
		/// <summary>
		/// Caches filled by initAbwertungParam and only meaningful while m_bAbwertInit is true.
		/// reset clears the flag, so the next getAbschlagProz or istKommissionsartikel reloads them
		/// for the current id.
		/// </summary>
		private SortedList			m_listSaisons;
		private structMengenschema[] m_vMengenschema1;
		private structMengenschema[] m_vMengenschema2;
		private SortedList			m_listWarGrp;
		private SortedList			m_listFedas;
		private SortedList			m_listSignale;
		private SortedList			m_listFarben;
		private SortedList			m_listArtikelArt;
		private SortedList			m_listMaterial;
		private SortedList			m_listFormen;
		private SortedList			m_listWeiten;
		private SortedList			m_listPreisklassen;

		#endregion properties



//
//  Konstruktoren & Destruktoren
//

		/// <summary>
		/// Default-Konstruktur
		/// </summary>
		public AI_InvParam() {

			// reset leaves m_iId at 0, so a default-constructed object refers to the default
			// settings until load or insert assigns another id.
			this.reset();
			m_bFedas = MiroRo.Misc.AI_Einstellungen.Fedas;
		}

		/// <summary>
		/// ReConstruktor.
		/// </summary>
		/// <param name="iID"></param>
		public AI_InvParam(
					 int	iID
					) : this() {

			// With iID 0 the option properties still read AI_Einstellungen, because they test
			// m_iId and not persistence; kopiere relies on this.
			if(load(iID)) {
				m_bIstPersistent = true;
			}
		}

		/// <summary>
		/// Info bei Expliziter Selection (Inv_Param-Liste)
		/// </summary>
		/// <param name="WINVPRLT"></param>
		protected AI_InvParam(
					DBDatei																								// an explicit DBDatei obj for WINVPRLT
					WINVPRLT
					) 
					: this() {

			// Builds the object from the current record of a caller-owned, already positioned
			// handle without any seek. m_WINVPRLT stays null until seekIt opens its own handle,
			// and STICHTAG is not read here, so getStichtag will seek later.
			m_bIstPersistent	= true;
			m_iId				= WINVPRLT.GetInt("ID");
			m_strName			= WINVPRLT.GetStr("NAME");
			m_strText			= WINVPRLT.GetStr("TEXT");
			// sonstige
			m_dtParamDatum		= WINVPRLT.GetDatum("PARAMDATUM");
			if(m_dtParamDatum == DateTime.MinValue) {
				m_dtParamDatum	= DateTime.MaxValue;
			}
			m_iLastUser			= WINVPRLT.GetInt("LASTUSER");
		}

		/// <summary>
		/// Objekt laden.
		/// </summary>
		/// <param name="iID"></param>
		/// <returns>true falls iID GUELTIGE Id zugeordnet ist.</returns>
		public bool load(
					 int	iID
					) {

			// m_iId is 0 after construction, so reset runs on every load unless the id is
			// negative; it closes open tables and drops cached values and lists.
			if(m_iId >= 0) {
				reset();
			}
			m_iId = iID;
			// seekIt(true) forces a fresh select and a hard seek on the zero-padded id, even if
			// the table is already open at another record.
			if(seekIt(true) == DBCode.__r4success) {
				m_bIstPersistent	= true;
				m_iId				= m_WINVPRLT.GetInt("ID");
				m_strName			= m_WINVPRLT.GetStr("NAME");
				m_strText			= m_WINVPRLT.GetStr("TEXT");
				// sonstige
				m_dtParamDatum		= m_WINVPRLT.GetDatum("PARAMDATUM");
				if(m_dtParamDatum == DateTime.MinValue) {
					m_dtParamDatum	= DateTime.MaxValue;
				}
				m_iLastUser			= m_WINVPRLT.GetInt("LASTUSER");
			}
			return (m_bIstPersistent);
		}

		/// <summary>
		/// reset
		/// </summary>
		public new void reset() {

			// base.init resets the inherited state before this class clears its own fields.
			base.init();
			// Clearing the flag makes getAbschlagProz reload the detail lists, which would
			// otherwise still belong to the previous id.
			m_bAbwertInit = false;
			m_iId = 0;
			m_strName = null;
			m_strText = null;
			m_dtParamDatum = DateTime.MaxValue;
			m_dtStichtag = DateTime.MaxValue;
			m_iLastUser = -1;

			// The edit lock from sperre lives in static fields shared by all instances. Resetting
			// the instance that took it closes it, and the lock file stays on disk.
			if(m_bSperrt && s_writer != null) {
				s_writer.Close();
				s_writer = null;
			}
			if(m_bSperrt && s_fs != null) {
				s_fs.Close();
				s_fs = null;
			}
			m_bSperrt = false;
			// closeDateien closes the handles but keeps the DBDatei objects, so seekIt and
			// openWINVABWE reopen them on next use.
			this.closeDateien();
		}

		/// <summary>
		/// Destruktor
		/// </summary>
		~AI_InvParam() {
			// Passes false, so the finalizer only sets m_bDisposed and never touches the DBDatei
			// handles.
			this.Dispose(false);
		}

		/// <summary>
		/// IDisposable
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose(bool disposing) {
			// m_bDisposed makes a second call a no-op.
			if(!m_bDisposed) {
				if(disposing) {
					this.closeDateien();
					if(m_WINVPRLT != null) {
						m_WINVPRLT.Dispose();
					}
					if(m_WINVABWE != null) {
						m_WINVABWE.Dispose();
					}
				}
				m_bDisposed = true;
			}
		}


//  isPersistent (Exemplar) wird inheritiert

		/// <summary>
		/// bRefresh = true: Datensatz neu laden
		/// </summary>
		/// <param name="bRefresh"></param>
		/// <returns></returns>
		public override bool istPersistent(bool bRefresh) {

			// A refresh goes through load, which resets and re-reads the header. Ids <= 0,
			// including the default id 0, are reported as not persistent without touching the
			// table.
			if(bRefresh) {
				if(m_iId <= 0) {
					return false;
				}
				return load(m_iId);
			} else {
				// Without refresh the answer comes from the inherited validity check and no table
				// is read.
				return base.istGueltig();
			}
		}


		/// <summary>
		///  Bei einem Objektzusammenbruch muessen die Dateien geschlossen werden!!!
		/// </summary>
		public override void closeDateien() {

			// Only open handles are closed; the objects remain so the lazy openers can reuse them.
			if(m_WINVPRLT != null && m_WINVPRLT.isValid()) {
				m_WINVPRLT.close();
			}
			if(m_WINVABWE != null && m_WINVABWE.isValid()) {
				m_WINVABWE.close();
			}
		}

		/// <summary>
		/// Abwertungsberechnung welches Mengenschema?
		/// 1 = Menge im Artikel (bis zur eingegebenen Anz. Stueck) abwerten
		/// 0 = Artikel komplett abwerten
		/// 2 = Warengruppe * Menge
		/// </summary>
		public int InvBewSchema {
            // Delegates to getInvBewSchema and setInvBewSchema; the setter drops the bool result,
            // so a failed write is not visible through the property.
            get {
                return this.getInvBewSchema();
            }
            set {
                this.setInvBewSchema(value);
            }
        }

		/// <summary>
		/// Mischmode?
		/// </summary>
		public bool InvMischEK {
            // Id 0 reads the global setting. Ids > 0 look for a single PARAM_OPTIONEN_EKMISCH
            // record whose ATTRIBUT starts with '1'; a missing record, a negative id or any other
            // text gives false.
            get {
                // Einstellungen vom Voreinstellungs-Schema (Id == 0)
                if(m_iId == 0) {
                    return AI_Einstellungen.InvMisch;

                } else if(m_iId > 0 && (seek(INFO_TYP.PARAM_OPTIONEN_EKMISCH) == DBCode.__r4success)) {
                    string attribut = m_WINVABWE.GetTrim("ATTRIBUT");
                    if(attribut.Length > 0 && attribut[0] == '1') {
                        return true;
                    }
                }
                return false;
            }
            // For ids > 0 the old record is always deleted first and a new one is written only for
            // true, so false is stored as the absence of a record. If opening or deleting fails,
            // the setter returns silently and the old state remains.
            set {
                // Einstellungen vom Voreinstellungs-Schema (Id == 0)
                if(m_iId == 0) {
                    AI_Einstellungen.InvMisch = value;

                } else if(m_iId > 0) {
                    if(this.openWINVABWE() != DBCode.__r4success) {
                        return;
                    }
                    if(!this.loescheBasisDaten(INFO_TYP.PARAM_OPTIONEN_EKMISCH)) {
                        return;
                    }
                    if(value) {
                        this.schreibeParam(INFO_TYP.PARAM_OPTIONEN_EKMISCH, "1");
                    }
                }
            }
        }

		/// <summary>
		/// RoG-Aufschlag
		/// </summary>
		public double RohGewinnAufschlag {
            // Id 0 reads the global value; ids > 0 parse ATTRIBUT of the PARAM_OPTIONEN_ROH_G
            // record as double. A missing record or a negative id gives 0.
            get {
                // Einstellungen vom Voreinstellungs-Schema (Id == 0)
                if(m_iId == 0) {
                    return AI_Einstellungen.InvRohG;

                } else if(m_iId > 0 && (this.seek(INFO_TYP.PARAM_OPTIONEN_ROH_G) == DBCode.__r4success)) {
                    return m_WINVABWE.GetDouble("ATTRIBUT");
                }
                return 0;
            }
            // The record is deleted first and values <= 0 write nothing, so zero and negative
            // values both read back as 0.
            set {
                // Einstellungen vom Voreinstellungs-Schema (Id == 0)
                if(m_iId == 0) {
                    AI_Einstellungen.InvRohG = value;

                } else if(m_iId > 0) {
                    if(this.openWINVABWE() != DBCode.__r4success) {
                        return;
                    }
                    if(!this.loescheBasisDaten(INFO_TYP.PARAM_OPTIONEN_ROH_G)) {
                        return;
                    }
                    if(value > 0) {
                        this.schreibeParam(INFO_TYP.PARAM_OPTIONEN_ROH_G, value);
                    }
                }
            }
        }


		/// <summary>
		/// die Werte einlesen (, falls noetig)
		/// </summary>
		/// <returns></returns>
		public int getId() {
			// Returns the cached id whenever it is not negative, without any table access.
			return this.getId(false);
		}
		/// <summary>
		/// liest die Id, bei Bedarf aus WINVPRLT
		/// </summary>
		/// <param name="bRefresh">
		/// true = Aktuellen Wert holen
		/// </param>
		/// <returns></returns>
		public int getId(bool bRefresh) {
			// The cached id is used unless a refresh is asked for or the id is negative; otherwise
			// ID is re-read from the header, which also checks that the record still exists.
			if(!bRefresh && (m_iId >= 0)) {
				return m_iId;
			}
			if(!Persistent || (this.seekIt(bRefresh) != DBCode.__r4success)) {
				return -1;
			}
			m_iId = m_WINVPRLT.GetInt("ID");
			return m_iId;
		}


		/// <summary>
		/// liest den Namen des Inventur-Parameters, bei Bedarf aus Tabelle WINVPRLT.
		/// </summary>
		public string getName() {
			return this.getName(false);
		}

		/// <summary>
		/// Null in m_strName means "not read". A failed seek returns an empty string but leaves the
		/// cache null, so the next call seeks again.
		/// </summary>
		public string getName(bool bRefresh) {
			if(!bRefresh && (m_strName != null)) {
				return string.Copy(m_strName);
			}
			if(!Persistent || (seekIt(bRefresh) != DBCode.__r4success)) {
				// new string(' ', 0) is simply an empty string.
				return new string(' ', 0);
			}
			m_strName = m_WINVPRLT.GetStr("NAME");
			return string.Copy(m_strName);
		}

		/// <summary>
		/// liest den Text des Inventur-Parameters, bei Bedarf aus Tabelle WINVPRLT.
		/// </summary>
		public string getText() {
			return this.getText(false);
		}

		public string getText(bool bRefresh) {
			// Same caching rule as getName, applied to TEXT.
			if(!bRefresh && (m_strText != null)) {
				return string.Copy(m_strText);
			}
			if(!Persistent || (seekIt(bRefresh) != DBCode.__r4success)) {
				return new string(' ', 0);
			}
			m_strText = m_WINVPRLT.GetStr("TEXT");
			return string.Copy(m_strText);
		}

		/// <summary>
		/// param_datum ist evtl. DateTime.MaxValue (nicht konvertierbare Wert! Im Konstr.)
		/// </summary>
		public DateTime getParamDatum() {
			return this.getParamDatum(false);
		}

		public DateTime getParamDatum(bool bRefresh) {
			// MaxValue is both the "not read" marker and the failure result. An empty stored date
			// keeps the cache at MaxValue, so every call seeks again.
			if(!bRefresh && m_dtParamDatum != DateTime.MaxValue) {
				return m_dtParamDatum;
			}
			if(!Persistent || (seekIt(bRefresh) != DBCode.__r4success)) {
				return DateTime.MaxValue;
			}
			m_dtParamDatum = m_WINVPRLT.GetDatum("PARAMDATUM");
			if(m_dtParamDatum == DateTime.MinValue) {
				m_dtParamDatum = DateTime.MaxValue;
			}
			return m_dtParamDatum;
		}

		/// <summary>
		/// Stichtag ist evtl. DateTime.MaxValue (nicht konvertierbarer Wert)
		/// </summary>
		public DateTime getStichtag() {
			return this.getStichtag(false);
		}

		public DateTime getStichtag(bool bRefresh) {
			// Same rule as getParamDatum, applied to STICHTAG.
			if(!bRefresh && m_dtStichtag != DateTime.MaxValue) {
				return m_dtStichtag;
			}
			if(!Persistent || (seekIt(bRefresh) != DBCode.__r4success)) {
				return DateTime.MaxValue;
			}
			m_dtStichtag = m_WINVPRLT.GetDatum("STICHTAG");
			if(m_dtStichtag == DateTime.MinValue) {
				m_dtStichtag = DateTime.MaxValue;
			}
			return m_dtStichtag;
		}

		/// <summary>
		/// Abwertungsberechnung welches Mengenschema?
		/// 1 = Menge im Artikel (bis zur eingegebenen Anz. Stueck) abwerten
		/// 0 = Artikel komplett abwerten
		/// 2 = Warengruppe * Menge
		/// </summary>
		/// <returns></returns>
		public int getInvBewSchema() {

			// Einstellungen vom Voreinstellungs-Schema (Id == 0)
			if(m_iId == 0) {
				// Id 0 reads the global setting; ids > 0 read the integer ATTRIBUT of the
				// PARAM_OPTIONEN_SCHEMA record.
				return AI_Einstellungen.InvBewSchema;

			} else if(m_iId > 0 && (this.seek(INFO_TYP.PARAM_OPTIONEN_SCHEMA) == DBCode.__r4success)) {
				return m_WINVABWE.GetInt("ATTRIBUT");
			}
			// Without a record, or with a negative id, scheme 1 is assumed.
			return 1;
		}

		/// <summary>
		/// Saison. Rueckgabe-Struct-Array hat 3 + Saison-Anzahl Eintraege
		/// </summary>
		/// <returns></returns>
		public structSaison[] getSaisonsParam() {

			// Loaded fresh on each call, independent of the cached lists used by getAbschlagProz.
			SortedList list = this.holeSaisonsParam();

			// im geladenen array-structure sind nur  die vorhandenen Eintraege zum Vorschein
			// (Move) bzw. hier durch 0 initialisiert
			AI_Saison[] saisonListe = AI_Saison.getObjList();

			// Three fixed entries for numbers -2, -1 and 0 come first, followed by one entry per
			// season from AI_Saison. Example: with 4 seasons the array has 7 entries, and index 3
			// holds the first season from the list.
			structSaison[] rueckgabe = new structSaison[3 + saisonListe.Length];
			int paramSaisonIndex = 0;
			for(int saisonIndex = -2; saisonIndex <= 0; saisonIndex ++) {

				rueckgabe[paramSaisonIndex].m_iNr = saisonIndex;
				rueckgabe[paramSaisonIndex].m_strText = AI_Saison.getText(saisonIndex);
				// The stored list is keyed by boxed ints, and a SortedList returns null for a
				// missing key, so seasons without a stored record fall into the zero branch.
				if(list[rueckgabe[paramSaisonIndex].m_iNr] != null) {
					rueckgabe[paramSaisonIndex].m_dProzent =
						(
							(structSaison)
							list[rueckgabe[paramSaisonIndex].m_iNr]
						).m_dProzent;
					rueckgabe[paramSaisonIndex].m_dMaxProzent =
						(
							(structSaison)
							list[rueckgabe[paramSaisonIndex].m_iNr]
						).m_dMaxProzent;
					rueckgabe[paramSaisonIndex].m_iSchema =
						(
							(structSaison)
							list[rueckgabe[paramSaisonIndex].m_iNr]
						).m_iSchema;
				} else {
					// noch Saison-ABWERTUNG = 0 (i.E. schlecht)
					rueckgabe[paramSaisonIndex].m_dProzent = 0;
					// noch Saison-MAXIMUM = 0 (i.E. ABWERTUNGSVERBOT)
					rueckgabe[paramSaisonIndex].m_dMaxProzent = 0;
					rueckgabe[paramSaisonIndex].m_iSchema = 0;
				}
				paramSaisonIndex ++;
			}
			// Real seasons continue at index 3, after the three fixed entries.
			for(int i = 0; i < saisonListe.Length; i ++) {
				rueckgabe[paramSaisonIndex].m_iNr = saisonListe[i].getNr();
				rueckgabe[paramSaisonIndex].m_strText = saisonListe[i].getText();
				if(list[rueckgabe[paramSaisonIndex].m_iNr] != null) {
					rueckgabe[paramSaisonIndex].m_dProzent =
						(
							(structSaison)
							list[rueckgabe[paramSaisonIndex].m_iNr]
						).m_dProzent;
					rueckgabe[paramSaisonIndex].m_dMaxProzent =
						(
							(structSaison)
							list[rueckgabe[paramSaisonIndex].m_iNr]
						).m_dMaxProzent;
					rueckgabe[paramSaisonIndex].m_iSchema =
						(
							(structSaison)
							list[rueckgabe[paramSaisonIndex].m_iNr]
						).m_iSchema;
				} else {
					// noch Saison-ABWERTUNG = 0 (i.E. schlecht)
					rueckgabe[paramSaisonIndex].m_dProzent = 0;
					// noch Saison-MAXIMUM = 0 (i.E. ABWERTUNGSVERBOT)
					rueckgabe[paramSaisonIndex].m_dMaxProzent = 0;
					rueckgabe[paramSaisonIndex].m_iSchema = 0;
				}
				paramSaisonIndex ++;
			}
			return rueckgabe;
		}

		/// <summary>
		/// iNr: Schema Nr 1 oder 2
		/// Groesse des Schemas: AnzStueckzahl = 5, Indizes 0 bis 4
		/// </summary>
		/// <param name="iNr"></param>
		/// <returns></returns>
		public structMengenschema[] getMengenschema(
				int	iNr
				) {
			// An invalid scheme number or a scheme without records yields an empty array, which is
			// replaced by m_iAnzStueckzahl zero-filled slots, so callers always get 5 entries.
			structMengenschema[] rueckgabe = this.holeMengenschemaParam(iNr);
			if(rueckgabe.Length == 0) {
				// Zero-filled slots carry threshold 0 and are dropped again by schreibeBasisDaten.
				return new structMengenschema[m_iAnzStueckzahl];
			}
			return rueckgabe;
		}

		/// <summary>
		/// WarGrp
		/// </summary>
		/// <returns></returns>
		public structWarGrp[] getWarGrpParam() {

			// One entry per product group from the master data; numbers are trimmed so they match
			// the trimmed KENNUNG keys from holeBasisDaten.
			SortedList list = this.holeWarGrpParam();

			// im geladenen array-structure sind nur  die vorhandenen Eintraege zum Vorschein
			// (Move) bzw. hier durch 0 initialisiert
			AI_Warengruppe[] warGrpListe = AI_Warengruppe.getObjList();

			structWarGrp[] rueckgabe = new structWarGrp[warGrpListe.Length];
			for(int i = 0; i < warGrpListe.Length; i ++) {
				rueckgabe[i].m_strNr = warGrpListe[i].getNummer().Trim();
				rueckgabe[i].m_strText = warGrpListe[i].getText().Trim();
				// The stored values are boxed doubles; groups without a record get 0.
				if(list[rueckgabe[i].m_strNr] != null) {
					rueckgabe[i].m_dProzent =
						(double)
						list[rueckgabe[i].m_strNr];
				} else {
					rueckgabe[i].m_dProzent = 0;
				}
			}
			return rueckgabe;
		}

		/// <summary>
		/// Signal
		/// </summary>
		/// <returns></returns>
		public structSignale[] getSignaleParam() {

			// One entry per master signal, with percent and both flags taken from the stored
			// record when one exists.
			SortedList list = this.holeSignaleParam();

			// im geladenen array-structure sind nur  die vorhandenen Eintraege zum Vorschein
			// (Move) bzw. hier durch 0 initialisiert
			AI_Signal[] signalListe = AI_Signal.getObjList();

			structSignale[] rueckgabe = new structSignale[signalListe.Length];
			for(int i = 0; i < signalListe.Length; i ++) {
				rueckgabe[i].m_strNr = signalListe[i].getNummer().Trim();
				rueckgabe[i].m_strText = signalListe[i].getText().Trim();
				// A master signal without a stored record gets 0 percent and both flags false.
				if(list[rueckgabe[i].m_strNr] != null) {
					rueckgabe[i].m_dProzent =
						(
							(structSignale)
							list[rueckgabe[i].m_strNr]
						).m_dProzent;
					rueckgabe[i].m_bKommissionsware =
						(
							(structSignale)
							list[rueckgabe[i].m_strNr]
						).m_bKommissionsware;
					rueckgabe[i].m_bBewertungOhneAbschlag =
						(
							(structSignale)
							list[rueckgabe[i].m_strNr]
						).m_bBewertungOhneAbschlag;
				} else {
					rueckgabe[i].m_dProzent = 0;
					rueckgabe[i].m_bKommissionsware = false;
					rueckgabe[i].m_bBewertungOhneAbschlag = false;
				}
			}
			return rueckgabe;
		}

		/// <summary>
		/// Farbe
		/// </summary>
		/// <returns></returns>
		public structBasisDaten[] getFarbenParam() {

			// Colour numbers are integer keys that match the GetInt KENNUNG keys of
			// holeBasisDaten.
			SortedList list = this.holeFarbenParam();

			// im geladenen array-structure sind nur  die vorhandenen Eintraege zum Vorschein
			// (Move) bzw. hier durch 0 initialisiert
			AI_Farbe[] farbenListe = AI_Farbe.getObjList();

			structBasisDaten[] rueckgabe = new structBasisDaten[farbenListe.Length];
			for(int i = 0; i < farbenListe.Length; i ++) {
				rueckgabe[i].m_iNr = farbenListe[i].getNr();
				rueckgabe[i].m_strText = farbenListe[i].getText().Trim();
				if(list[rueckgabe[i].m_iNr] != null) {
					rueckgabe[i].m_dProzent =
						(double)
						list[rueckgabe[i].m_iNr];
				} else {
					rueckgabe[i].m_dProzent = 0;
				}
			}
			return rueckgabe;
		}

		/// <summary>
		/// Artikelart
		/// </summary>
		/// <returns></returns>
		public structBasisDaten[] getArtikelArtParam() {

			SortedList list = this.holeArtikelArtParam();

			// im geladenen array-structure sind nur  die vorhandenen Eintraege zum Vorschein
			// (Move) bzw. hier durch 0 initialisiert
			AI_ArtikelArt[] artikelArtenListe = AI_ArtikelArt.getObjList();

			structBasisDaten[] rueckgabe = new structBasisDaten[artikelArtenListe.Length];
			for(int i = 0; i < artikelArtenListe.Length; i ++) {
				rueckgabe[i].m_iNr = artikelArtenListe[i].getNr();
				rueckgabe[i].m_strText = artikelArtenListe[i].getText().Trim();
				if(list[rueckgabe[i].m_iNr] != null) {
					rueckgabe[i].m_dProzent =
						(double)
						list[rueckgabe[i].m_iNr];
				} else {
					rueckgabe[i].m_dProzent = 0;
				}
			}
			return rueckgabe;
		}

		/// <summary>
		/// Material
		/// </summary>
		/// <returns></returns>
		public structBasisDaten[] getMaterialParam() {

			// Material entries without a stored record keep the struct default of 0, because the
			// array is freshly allocated.
			SortedList list = this.holeMaterialParam();

			// im geladenen array-structure sind nur  die vorhandenen Eintraege zum Vorschein
			// (Move) bzw. hier durch 0 initialisiert
			AI_Material[] materialListe = AI_Material.getObjList();

			structBasisDaten[] rueckgabe = new structBasisDaten[materialListe.Length];
			// Same integer-key lookup as the other number lists.
			for(int i = 0; i < materialListe.Length; i ++) {
				rueckgabe[i].m_iNr = materialListe[i].getNr();
				rueckgabe[i].m_strText = materialListe[i].getText().Trim();
				if(list[rueckgabe[i].m_iNr] != null) {
					rueckgabe[i].m_dProzent =
						(double)
						list[rueckgabe[i].m_iNr];
				}
			}
			return rueckgabe;
		}

		/// <summary>
		/// Formen
		/// </summary>
		/// <returns></returns>
		public structBasisDaten[] getFormenParam() {

			SortedList list = this.holeFormenParam();

			// im geladenen array-structure sind nur  die vorhandenen Eintraege zum Vorschein
			// (Move) bzw. hier durch 0 initialisiert
			AI_Form[] formenListe = AI_Form.getObjList();

			structBasisDaten[] rueckgabe = new structBasisDaten[formenListe.Length];
			for(int i = 0; i < formenListe.Length; i ++) {
				rueckgabe[i].m_iNr = formenListe[i].getNr();
				rueckgabe[i].m_strText = formenListe[i].getText().Trim();
				if(list[rueckgabe[i].m_iNr] != null) {
					rueckgabe[i].m_dProzent =
						(double)
						list[rueckgabe[i].m_iNr];
				} else {
					rueckgabe[i].m_dProzent = 0;
				}
			}
			return rueckgabe;
		}

		/// <summary>
		/// Weiten
		/// </summary>
		/// <returns></returns>
		public structBasisDaten[] getWeitenParam() {

			SortedList list = this.holeWeitenParam();

			// im geladenen array-structure sind nur  die vorhandenen Eintraege zum Vorschein
			// (Move) bzw. hier durch 0 initialisiert
			AI_Weite[] weitenListe = AI_Weite.getObjList();

			structBasisDaten[] rueckgabe = new structBasisDaten[weitenListe.Length];
			for(int i = 0; i < weitenListe.Length; i ++) {
				rueckgabe[i].m_iNr = weitenListe[i].getNr();
				rueckgabe[i].m_strText = weitenListe[i].getText().Trim();
				if(list[rueckgabe[i].m_iNr] != null) {
					rueckgabe[i].m_dProzent =
						(double)
						list[rueckgabe[i].m_iNr];
				} else {
					rueckgabe[i].m_dProzent = 0;
				}
			}
			return rueckgabe;
		}

		/// <summary>
		/// Preisklassen
		/// </summary>
		/// <returns></returns>
		public structBasisDaten[] getPreisklassenParam() {

			SortedList list = this.holePreisklassenParam();

			// im geladenen array-structure sind nur  die vorhandenen Eintraege zum Vorschein
			// (Move) bzw. hier durch 0 initialisiert
			AI_Preisklasse[] preisklassenListe = AI_Preisklasse.getObjList();

			structBasisDaten[] rueckgabe = new structBasisDaten[preisklassenListe.Length];
			for(int i = 0; i < preisklassenListe.Length; i ++) {
				rueckgabe[i].m_iNr = preisklassenListe[i].getNr();
				rueckgabe[i].m_strText = preisklassenListe[i].getText().Trim();
				if(list[rueckgabe[i].m_iNr] != null) {
					rueckgabe[i].m_dProzent =
						(double)
						list[rueckgabe[i].m_iNr];
				} else {
					rueckgabe[i].m_dProzent = 0;
				}
			}
			return rueckgabe;
		}

		/// <summary>
		/// Fedas
		/// </summary>
		/// <returns></returns>
		public structBasisDaten[] getFedasParam() {

			// The Fedas number from getFedasNr is the integer key; getAbschlagProz builds the same
			// key from four article fields.
			SortedList list = this.holeFedasParam();

			// im geladenen array-structure sind nur  die vorhandenen Eintraege zum Vorschein
			// (Move) bzw. hier durch 0 initialisiert
			AI_Fedas[] fedasList = AI_Fedas.getObjList();

			structBasisDaten[] rueckgabe = new structBasisDaten[fedasList.Length];
			for(int i = 0; i < fedasList.Length; i ++) {
				rueckgabe[i].m_iNr = fedasList[i].getFedasNr();
				rueckgabe[i].m_strText = fedasList[i].getFedasText().Trim();
				if(list[rueckgabe[i].m_iNr] != null) {
					rueckgabe[i].m_dProzent =
						(double)
						list[rueckgabe[i].m_iNr];
				} else {
					rueckgabe[i].m_dProzent = 0;
				}
			}
			return rueckgabe;
		}

		/// <summary>
		/// AUXILIARY WinvPrlt, Saison
		/// </summary>
		/// <returns></returns>
		protected SortedList holeSaisonsParam() {

			// seek lands on the first record with key id plus type. The loop then reads records
			// until end of file, another ID or another INFOTYP. SortedList.Add throws if one
			// KENNUNG appears twice within the type.
			SortedList list = new SortedList();
			if(m_iId >= 0 && (seek(INFO_TYP.PARAM_SAISON) == DBCode.__r4success)) {
				// do-while, because a successful seek already stands on a matching record.
				do {
					structSaison entry = new structSaison();
					entry.m_iNr			= m_WINVABWE.GetInt("KENNUNG");
					entry.m_dProzent	= m_WINVABWE.GetDouble("ABWERTUNG");
					entry.m_dMaxProzent	= m_WINVABWE.GetDouble("MAXIMUM");
					entry.m_iSchema		= m_WINVABWE.GetInt("ATTRIBUT");
					// Keys are boxed ints, so callers must index with int values such as getSaison
					// results.
					list.Add(entry.m_iNr, entry);
					m_WINVABWE.HISSkip();
				} while(!m_WINVABWE.eof() && m_iId == m_WINVABWE.GetInt("ID") && (INFO_TYP.PARAM_SAISON == (INFO_TYP)Convert.ToInt32(m_WINVABWE.GetTrim("INFOTYP"))));
			}
			return list;
		}

		/// <summary>
		/// AUXILIARY WinvPrlt, Mengenschema
		/// </summary>
		/// <param name="iNr"></param>
		/// <returns></returns>
		protected structMengenschema[] holeMengenschemaParam(
				int iNr
				) {

			// Only schemes 1 and 2 exist; any other number gives an empty array, which
			// getMengenschema pads.
			if(iNr < 1 || iNr > 2) {
				return new structMengenschema[0];
			}

			int iResult;
			INFO_TYP typ;
			switch(iNr) {
				case 1:	iResult = seek(INFO_TYP.PARAM_SCHEMA1); typ = INFO_TYP.PARAM_SCHEMA1; break;
				case 2:	iResult = seek(INFO_TYP.PARAM_SCHEMA2); typ = INFO_TYP.PARAM_SCHEMA2; break;
				default: return new structMengenschema[0];
			}
			if(iResult != DBCode.__r4success) {
				return new structMengenschema[0];
			}
			// KENNUNG is the slot index written by schreibeBasisDaten; slots without a record stay
			// 0 percent with threshold 0.
			structMengenschema[] rueckgabe = new structMengenschema[m_iAnzStueckzahl];
			do {
				int iIndex = m_WINVABWE.GetInt("KENNUNG");
				// Rows whose index lies beyond the array are skipped, but the walk continues so
				// the loop still ends at the type boundary.
				if(iIndex < rueckgabe.Length) {
					rueckgabe[iIndex].m_dProzent = m_WINVABWE.GetDouble("ABWERTUNG");
					rueckgabe[iIndex].m_iAnzahl = m_WINVABWE.GetInt("ATTRIBUT");
				}
				m_WINVABWE.HISSkip();
			} while (!m_WINVABWE.eof() && m_iId == m_WINVABWE.GetInt("ID") && (int)typ == Convert.ToInt32(m_WINVABWE.GetTrim("INFOTYP")));
			return rueckgabe;
		}

		/// <summary>
		/// WarGrp
		/// </summary>
		/// <returns></returns>
		protected SortedList holeWarGrpParam() {
			// These wrappers only choose the INFO_TYP; holeBasisDaten does the reading and the key
			// type.
			return holeBasisDaten(INFO_TYP.PARAM_WARGRP);
		}
		/// <summary>
		/// Farbe
		/// </summary>
		/// <returns></returns>
		protected SortedList holeFarbenParam() {
			return holeBasisDaten(INFO_TYP.PARAM_FARBE);
		}
		/// <summary>
		/// Artikelart
		/// </summary>
		/// <returns></returns>
		protected SortedList holeArtikelArtParam() {
			return holeBasisDaten(INFO_TYP.PARAM_ARTIART);
		}
		/// <summary>
		/// Material
		/// </summary>
		/// <returns></returns>
		protected SortedList holeMaterialParam() {
			return holeBasisDaten(INFO_TYP.PARAM_MATERIAL);
		}
		/// <summary>
		/// Form
		/// </summary>
		/// <returns></returns>
		protected SortedList holeFormenParam() {
			return holeBasisDaten(INFO_TYP.PARAM_FORM);
		}
		/// <summary>
		/// Preisklasse
		/// </summary>
		/// <returns></returns>
		protected SortedList holePreisklassenParam() {
			return holeBasisDaten(INFO_TYP.PARAM_PREISKL);
		}
		/// <summary>
		/// Weite
		/// </summary>
		/// <returns></returns>
		protected SortedList holeWeitenParam() {
			return holeBasisDaten(INFO_TYP.PARAM_WEITE);
		}
		/// <summary>
		/// Fedas
		/// </summary>
		/// <returns></returns>
		protected SortedList holeFedasParam() {
			return holeBasisDaten(INFO_TYP.PARAM_FEDAS);
		}

		/// <summary>
		/// Signale
		/// </summary>
		/// <returns></returns>
		protected SortedList holeSignaleParam() {

			// Same walk as holeSaisonsParam; keys are trimmed KENNUNG strings, matching the
			// trimmed article signal codes in getAbschlagProz.
			SortedList list = new SortedList();
			if(m_iId >= 0 && seek(INFO_TYP.PARAM_SIGNAL) == DBCode.__r4success) {
				do {
					structSignale entry = new structSignale();
					entry.m_strNr					= m_WINVABWE.GetTrim("KENNUNG");
					entry.m_dProzent				= m_WINVABWE.GetDouble("ABWERTUNG");
					// Any non-zero ATTRIBUT counts as consignment; schreibeBasisDaten writes only
					// "1" or "0".
					entry.m_bKommissionsware = ((m_WINVABWE.GetInt("ATTRIBUT") == 0) ? false : true);
					entry.m_bBewertungOhneAbschlag = ((m_WINVABWE.GetDouble("MAXIMUM") > 0) ? true : false);
					list.Add(entry.m_strNr, entry);
					m_WINVABWE.HISSkip();
				} while(!m_WINVABWE.eof() && m_iId == m_WINVABWE.GetInt("ID") && (INFO_TYP.PARAM_SIGNAL == (INFO_TYP)Convert.ToInt32(m_WINVABWE.GetTrim("INFOTYP"))));
			}
			return list;
		}


		/// <summary>
		/// Name setzen
		/// </summary>
		public bool setName(string strName) {
			return this.setName(strName, true);
		}
		public bool setName(
					string	strName,														// neuer Name
					bool	bWrite															// zusaetzl. change in tabelle? sonst nur im member
					) {

			// m_bLocked is cleared first and set only when the record lock fails, so after a false
			// result callers can tell a lock conflict from a missing record or a failed Put.
			m_bLocked	= false;
			bool result	= true;

			// With bWrite false only the member changes; insert later writes members set this way.
			if(!bWrite) {																	// nur im member
				m_strName = string.Copy(strName);
			} else if(seekIt(false) != DBCode.__r4success) {								// Kopf-Tabelle nix gefunden?? Dann weg!
				result	= false;

			} else if(!m_WINVPRLT.HISLock()) {												// gefunden kann auch noch gelocked sein
				m_bLocked	= true;
				result		= false;

			} else {
				// The cache is updated only after Put succeeds, so member and table stay equal.
				if(m_WINVPRLT.Put("NAME", strName) == DBCode.__r4success) {
					m_strName = string.Copy(strName);
				} else {
					result	= false;
				}
				// The record lock is released on both the success and the failed-Put path.
				m_WINVPRLT.unlock();
			}
			return (result);
		}



		/// <summary>
		/// Text setzen
		/// </summary>
		public bool setText(string strText) {
			return this.setText(strText, true);
		}
		public bool setText(
					string	strText,														// neuer Text
					bool	bWrite															// zusaetzl. change in tabelle? sonst nur im member
					) {

			// Same lock and write sequence as setName, applied to TEXT.
			m_bLocked	= false;
			bool result	= true;

			// nur im member
			if(!bWrite) {
				m_strText = string.Copy(strText);
			// Kopf-Tabelle nix gefunden?? Dann weg!
			} else if(seekIt(false) != DBCode.__r4success) {
				result	= false;
			// gefunden kann auch noch gelocked sein
			} else if(!m_WINVPRLT.HISLock()) {
				m_bLocked	= true;
				result		= false;
			} else {
				if(m_WINVPRLT.Put("TEXT", strText) == DBCode.__r4success) {
					m_strText = string.Copy(strText);
				} else {
					result	= false;
				}
				m_WINVPRLT.unlock();
			}
			return result;
		}


		/// <summary>
		/// ParamDatum setzen
		/// </summary>
		/// <param name="dtParamDatum"></param>
		/// <returns></returns>
		public bool setParamDatum(DateTime dtParamDatum) {
			return this.setParamDatum(dtParamDatum, true);
		}
		public bool setParamDatum(
					DateTime dtParamDatum,														// neues ParamDatum
					bool	 bWrite																// zusaetzl. change in tabelle? sonst nur im member
					) {

			// Same sequence, writing a date field through PutDatum.
			m_bLocked	= false;
			bool result	= true;

			// nur im member
			if(!bWrite) {
				m_dtParamDatum = dtParamDatum;
			// Kopf-Tabelle nix gefunden?? Dann weg!
			} else if(seekIt(false) != DBCode.__r4success) {
				result	= false;
			// gefunden kann auch noch gelockt sein
			} else if(!m_WINVPRLT.HISLock()) {
				m_bLocked	= true;
				result		= false;
			} else {
				if(m_WINVPRLT.PutDatum("PARAMDATUM", dtParamDatum) == DBCode.__r4success) {
					m_dtParamDatum = dtParamDatum;
				} else {
					result	= false;
				}
				m_WINVPRLT.unlock();
			}
			return result;
		}


		/// <summary>
		///  Stichtag setzen
		/// </summary>
		/// <param name="dtStichtag"></param>
		/// <returns></returns>
		public bool setStichtag(DateTime dtStichtag) {
			return this.setStichtag(dtStichtag, true);
		}
		public bool setStichtag(
					DateTime dtStichtag,														// neues Stichtag
					bool	 bWrite																// zusaetzl. change in tabelle? sonst nur im member
					) {

			// Same sequence for STICHTAG.
			m_bLocked	= false;
			bool result	= true;

			// nur im member
			if(!bWrite) {
				m_dtStichtag = dtStichtag;
			// Kopf-Tabelle nix gefunden?? Dann weg!
			} else if(seekIt(false) != DBCode.__r4success) {
				result	= false;
			// gefunden kann auch noch gelockt sein
			} else if(!m_WINVPRLT.HISLock()) {
				m_bLocked	= true;
				result		= false;
			} else {
				if(m_WINVPRLT.PutDatum("STICHTAG", dtStichtag) == DBCode.__r4success) {
					m_dtStichtag = dtStichtag;
				} else {
					result	= false;
				}
				m_WINVPRLT.unlock();
			}
			return result;
		}

		/// <summary>
		/// letzten Bearbeiter setzen
		/// </summary>
		/// <param name="iLastUser"></param>
		/// <returns></returns>
		public bool setLastUser(int iLastUser) {
			return setLastUser(iLastUser, true);
		}
		public bool setLastUser(
					int	iLastUser,															// letzter Bearbeiter, neu
					bool bWrite																// zusaetzl. change in tabelle? sonst nur im member
					) {

			m_bLocked = false;
			// Negative user ids are rejected before any change; m_bLocked is already false at this
			// point.
			if(iLastUser < 0) {
				return false;
			}
			bool result = true;
			// nur im member
			if(!bWrite) {
				m_iLastUser = iLastUser;
			// Kopf-Tabelle nix gefunden?? Dann weg!
			} else if(seekIt(false) != DBCode.__r4success) {
				result = false;
			// gefunden kann auch noch gelockt sein
			} else if(!m_WINVPRLT.HISLock()) {
				m_bLocked	= true;
				result		= false;
			} else {
				// Builds a format string from the field width. Example: width 4 gives "{0:D04}",
				// so user 7 is written as "0007".
				string format = string.Format("{{0:D0{0}}}", m_WINVPRLT.GetFeldLen("LASTUSER"));
				if(m_WINVPRLT.Put("LASTUSER", (string.Format(format, iLastUser))) == DBCode.__r4success) {
					m_iLastUser = iLastUser;
				} else {
					result	= false;
				}
				m_WINVPRLT.unlock();
			}
			return result;
		}

		/// <summary>
		/// aktuellen Benutzer als letzten Bearbeiter setzen
		/// </summary>
		/// <returns></returns>
		public bool setLastUser() {
			return setLastUser(true);
		}
		public bool setLastUser(
					bool bWrite																	// zusaetzl. change in tabelle? sonst nur im member
					) {
			// Uses the id of the current user from USR_HisMandant.
			return setLastUser(((HisUsr.USR_User)USR_HisMandant.Exemplar()).GetId(), bWrite);
		}

		/// <summary>
		/// Abwertungsberechnung welches Mengenschema?
		/// 1 = Menge im Artikel (bis zur eingegebenen Anz. Stueck) abwerten
		/// 0 = Artikel komplett abwerten
		/// 2 = Warengruppe * Menge
		/// </summary>
		/// <param name="iInvBewSchema"></param>
		/// <returns></returns>
		public bool setInvBewSchema(int iInvBewSchema) {

			// Einstellungen vom Voreinstellungs-Schema (Id == 0)
			if(m_iId == 0) {
				// Id 0 writes the global setting and always reports success.
				AI_Einstellungen.InvBewSchema = iInvBewSchema;
				return true;

			} else if(m_iId > 0) {
				if(openWINVABWE() != DBCode.__r4success) {
					return false;
				}
				if(!loescheBasisDaten(INFO_TYP.PARAM_OPTIONEN_SCHEMA)) {
					return false;
				}
				// A negative schema only deletes the record and returns false; reading then falls
				// back to scheme 1.
				if(iInvBewSchema >= 0) {
					return schreibeParam(INFO_TYP.PARAM_OPTIONEN_SCHEMA, iInvBewSchema);
				}
			}
			return false;
		}

		/// <summary>
		/// WarGrp
		/// </summary>
		/// <param name="vWarGrp"></param>
		/// <returns></returns>
		public bool setWarGrpParam(structWarGrp[] vWarGrp) {
			// Each set*Param replaces all records of its type: schreibeBasisDaten deletes the old
			// ones and appends only entries whose values pass its filter.
			return schreibeBasisDaten(INFO_TYP.PARAM_WARGRP, vWarGrp);
		}

		/// <summary>
		/// Signal
		/// </summary>
		/// <param name="vSignale"></param>
		/// <returns></returns>
		public bool setSignaleParam(structSignale[] vSignale) {

			return schreibeBasisDaten(INFO_TYP.PARAM_SIGNAL, vSignale);
		}

		/// <summary>
		/// Farbe
		/// </summary>
		/// <param name="vFarben"></param>
		/// <returns></returns>
		public bool setFarbenParam(structBasisDaten[] vFarben) {

			return schreibeBasisDaten(INFO_TYP.PARAM_FARBE, vFarben);
		}

		/// <summary>
		/// Artikelart
		/// </summary>
		/// <param name="vArtikelArten"></param>
		/// <returns></returns>
		public bool setArtikelArtenParam(structBasisDaten[] vArtikelArten) {

			return schreibeBasisDaten(INFO_TYP.PARAM_ARTIART, vArtikelArten);
		}

		/// <summary>
		/// Material
		/// </summary>
		/// <param name="vMaterial"></param>
		/// <returns></returns>
		public bool setMaterialParam(structBasisDaten[] vMaterial) {
			return schreibeBasisDaten(INFO_TYP.PARAM_MATERIAL, vMaterial);
		}

		/// <summary>
		/// Weiten
		/// </summary>
		/// <param name="vWeiten"></param>
		/// <returns></returns>
		public bool setWeitenParam(structBasisDaten[] vWeiten) {
			return schreibeBasisDaten(INFO_TYP.PARAM_WEITE, vWeiten);
		}

		/// <summary>
		/// Formen
		/// </summary>
		/// <param name="vFormen"></param>
		/// <returns></returns>
		public bool setFormenParam(structBasisDaten[] vFormen) {
			return schreibeBasisDaten(INFO_TYP.PARAM_FORM, vFormen);
		}

		/// <summary>
		/// Preisklassen
		/// </summary>
		/// <param name="vPreisklassen"></param>
		/// <returns></returns>
		public bool setPreisklassenParam(structBasisDaten[] vPreisklassen) {
			return schreibeBasisDaten(INFO_TYP.PARAM_PREISKL, vPreisklassen);
		}

		/// <summary>
		/// Fedas
		/// </summary>
		/// <param name="vFedas"></param>
		/// <returns></returns>
		public bool setFedasParam(structBasisDaten[] vFedas) {
			return schreibeBasisDaten(INFO_TYP.PARAM_FEDAS, vFedas);
		}

		/// <summary>
		/// Saison
		/// </summary>
		/// <param name="vSaisons"></param>
		/// <returns></returns>
		public bool setSaisonsParam(structSaison[] vSaisons) {

			return schreibeBasisDaten(INFO_TYP.PARAM_SAISON, vSaisons);
		}

		/// <summary>
		/// Mengenschema 1 oder 2 schreiben
		/// </summary>
		/// <param name="iNr"></param>
		/// <param name="vSchema"></param>
		/// <returns></returns>
		public bool setMengenschema(
			int					iNr,
			structMengenschema[] vSchema
			) {

			// A negative id or a scheme number other than 1 and 2 writes nothing.
			if(m_iId < 0) {
				return false;
			}
			if(iNr < 1 || iNr > 2) {
				return false;
			}
			// Number 1 maps to PARAM_SCHEMA1 and 2 to PARAM_SCHEMA2; records are keyed by slot
			// index.
			return schreibeBasisDaten((iNr == 1) ? INFO_TYP.PARAM_SCHEMA1 : INFO_TYP.PARAM_SCHEMA2, vSchema);
		}


		/// <summary>
		///  !!!! ACHTUNG - SEHR TEUER!!!!!!
		///  insert a new record, if id will be > 9999
		///  will find first hole (id < 9999)
		/// </summary>
		/// <returns></returns>
		//  Bei Aenderung TabellenStruktur anpassen
		public int insert() { 

			// insert opens its own header handle if needed; an open failure returns 0.
			if(m_WINVPRLT == null) {
				m_WINVPRLT = new DBDatei("WINVPRLT");
			}
			if(!m_WINVPRLT.isValid()) {
				m_WINVPRLT.OpenDatei("WINVPRLT");
			}
			if(!m_WINVPRLT.isValid()) {
				return 0;
			}

			// Automatic AZ handling is switched off while the record is built and restored in
			// finally on every exit; SchreibeAZ is called explicitly once the fields are set.
			bool bOldAutoAZ	= m_WINVPRLT.SetAutoAZ(false);
			m_WINVPRLT.select("WINVPRLT");

			try {
				// halte Zaehler-Lock waehrend der Anlage
				using(AI_Zaehler zaehler = new AI_Zaehler(AI_Zaehler.ZAEHLER_ID.Z_INVABWPAR, true)) {
					// An invalid counter returns -1 from inside the using block; finally still
					// restores the AZ setting.
					if(!zaehler.istGueltig()) {
						return -1;
					}
					// getNextID opens a separate handle, finds the next free id and closes it
					// again.
					m_iId = getNextID();
					if(m_iId > 0) {
						// If appending fails m_iId goes back to 0, so the method returns 0 and the
						// object again refers to the defaults.
						if(m_WINVPRLT.NeuAppend() != DBCode.__r4success) {
							// Zaehler bleibt unveraendert
							m_iId = 0;
						} else {
							string format = string.Format("{{0:D0{0}}}", m_WINVPRLT.GetFeldLen("ID"));
							m_WINVPRLT.Put("ID",		(string.Format(format, m_iId)));

							// The ID is flushed before the other fields are set, and only then is
							// the object marked persistent.
							m_WINVPRLT.flush();
							m_bIstPersistent = true;

							// Values set earlier through the set*(…, false) overloads are written
							// now; unset members keep the table's empty defaults.
							if(m_strName != null) {
								m_WINVPRLT.Put("NAME",	m_strName);
							}
							if(m_strText != null) {
								m_WINVPRLT.Put("TEXT",	m_strText);
							}
							if(m_dtParamDatum != DateTime.MaxValue) {
								m_WINVPRLT.PutDatum("PARAMDATUM", m_dtParamDatum);
							}
							if(m_dtStichtag != DateTime.MaxValue) {
								m_WINVPRLT.PutDatum("STICHTAG", m_dtStichtag);
							}
							int iLastUser	= ((USR_User)USR_HisMandant.Exemplar()).GetId();
							if(iLastUser >= 0) {
								format = string.Format("{{0:D0{0}}}", m_WINVPRLT.GetFeldLen("LASTUSER"));
								m_WINVPRLT.Put("LASTUSER",		(string.Format(format, iLastUser)));
							}
							m_WINVPRLT.SchreibeAZ();
							m_WINVPRLT.unlock();

							// Default
							InvBewSchema	= AI_Einstellungen.InvBewSchema;
							InvMischEK		= false;
							// die Artikelartverteilungsliste wird als Default bei 100% initialisiert
							AI_ArtikelArt[] artikelArtenListe = AI_ArtikelArt.getObjList();
							// Every article type starts at 100 percent, so the article type cap in
							// getAbschlagProz does not lower the season maximum.
							structBasisDaten[] artikelArten = new structBasisDaten[artikelArtenListe.Length];
							for(int i = 0; i < artikelArtenListe.Length; i ++) {
								artikelArten[i].m_iNr		= artikelArtenListe[i].getNr();
								artikelArten[i].m_dProzent	= 100;
							}
							setArtikelArtenParam(artikelArten);
							// die Saison-Abwertungsliste wird als Default mit 100% Maximum initialisiert
							AI_Saison[] saisonListe = AI_Saison.getObjList();
							// Fixed seasons -2 to 0 and all listed seasons get maximum 100 and no
							// discount; they are kept because schreibeBasisDaten stores seasons
							// with m_dMaxProzent > 0.
							structSaison[] saison = new structSaison[3 + saisonListe.Length];
							int saisonIndexDs = 0;
							for(int saisonIndex = -2; saisonIndex <= 0; saisonIndex ++) {
								saison[saisonIndexDs].m_iNr			= saisonIndex;
								saison[saisonIndexDs].m_dMaxProzent	= 100;
								saisonIndexDs ++;
							}
							for(int i = 0; i < saisonListe.Length; i ++) {
								saison[saisonIndexDs].m_iNr			= saisonListe[i].getNr();
								saison[saisonIndexDs].m_dMaxProzent	= 100;
								saisonIndexDs ++;
							}
							setSaisonsParam(saison);
						}
					}
					// The counter is unlocked explicitly before the using block disposes it.
					zaehler.UnLockZaehler();
				}
			} finally {
				m_WINVPRLT.SetAutoAZ(bOldAutoAZ);
			}
			// Returns the new id; 0 for an open, id or append failure, -1 for an invalid counter.
			return m_iId;
		}


		/// <summary>
		/// Copies all detail records of one id to another after deleting the target's details; the
		/// target header is never changed.
		/// </summary>
		public static bool kopiere(
								int iIdQuelle,
								int iIdZiel
							  ) {

			// erstmal die alten Zielparameter
			using(AI_InvParam zielParam = new  AI_InvParam()) {
				// A temporary object is forced to the target id and marked persistent without
				// loading, so loescheParam deletes the target details directly.
				zielParam.m_iId = iIdZiel;
				zielParam.m_bIstPersistent = true;
				zielParam.loescheParam();
			}

			// With source 0 the three options come from AI_Einstellungen through the properties
			// and are written as detail records of the target, because the property setters act on
			// m_iId > 0.
			if(iIdQuelle == 0) {
				// Voreinstellungen aus der Einstellungstabelle werden benutzt
				using(AI_InvParam quellParam = new  AI_InvParam(0)) {
					using(AI_InvParam zielParam = new  AI_InvParam(iIdZiel)) {
						zielParam.InvBewSchema		= quellParam.InvBewSchema;
						zielParam.InvMischEK		= quellParam.InvMischEK;
						zielParam.RohGewinnAufschlag	= quellParam.RohGewinnAufschlag;
					}
				}
			}

			DBDatei hisQuelle	= null;
			DBDatei hisZiel	= null;
			try {
				// Source Tabelle
				hisQuelle = new DBDatei("WINVABWE");
				// Two separate handles on WINVABWE: one walks the source records while the other
				// appends copies.
				hisZiel = new DBDatei("WINVABWE");
				if(!hisQuelle.isValid() || !hisZiel.isValid()) {
					return false;
				}
				hisQuelle.select("WINVABWE");
				hisZiel.select("WINVABWE");
				hisZiel.SetAutoAZ(false);
				string format = string.Format("{{0:D0{0}}}", hisQuelle.GetFeldLen("ID"));
				// Seeks on ID alone, so every detail type of the source is copied. Each copy gets
				// the target ID and is written and flushed before the source moves on.
				if(hisQuelle.HISSeek(string.Format(format, iIdQuelle)) == DBCode.__r4success) {
					do {
						hisZiel.copyRecord(hisQuelle);
						hisZiel.Put("ID", (string.Format(format, iIdZiel)));
						hisZiel.SchreibeAZ();
						hisZiel.flush();
						hisQuelle.HISSkip();
					} while(!hisQuelle.eof() && hisQuelle.GetInt("ID") == iIdQuelle);
				}
			} finally {
				if(hisQuelle != null && hisQuelle.isValid()) {
					hisQuelle.close();
				}
				if(hisZiel != null && hisZiel.isValid()) {
					hisZiel.close();
				}
			}
			// Also returns true when the source has no detail records.
			return true;
		}


		/// Bei Aenderung TabellenStruktur anpassen
		/// <summary>
		/// Loescht Param und dazugehoerende Details.
		/// </summary>
		/// <returns></returns>
		public bool loesche() {

			// Details are deleted before the header, so a failure on the header leaves a header
			// without details.
			if(!Persistent) {
				return false;
			}
			// getId(true) re-reads ID from the header, which confirms the record exists before
			// anything is deleted.
			int id = this.getId(true);
			if(id < 0) {
				return false;
			}

			bool bResult = false;
			// do/while(true) with break serves as a single-pass block that allows early exits.
			do {
				if(loescheParam() != DBCode.__r4success) {
					break;
				}

				if(m_WINVPRLT == null) {
					m_WINVPRLT = new DBDatei("WINVPRLT");
				}
				if(!m_WINVPRLT.isValid()) {
					bResult = false;
					break;
				}

				m_WINVPRLT.select("WINVPRLT");

				string format = string.Format("{{0:D0{0}}}", m_WINVPRLT.GetFeldLen("ID"));
				// If the hard seek fails, bResult stays false even though the details are already
				// gone.
				if(m_WINVPRLT.HISHartSeek(string.Format(format, id)) == DBCode.__r4success) {
					if(m_WINVPRLT.HISLock()) {
						bResult = true;
						m_WINVPRLT.LoeschSatz();
						m_WINVPRLT.unlock();
					} else {
						bResult = false;
					}
				}
				break;
			} while(true);

			// Only a successful delete resets the object, which drops its id and closes its
			// tables.
			if(bResult) {
				reset();
			}
			return bResult;
		}

		/// Bei Aenderung TabellenStruktur anpassen
		/// <summary>
		/// alle dazugehoerenden Detailsaetze loeschen
		/// </summary>
		/// <returns></returns>
		public int loescheParam() {

			// Walks every record of the current id across all types, starting at the first record
			// found by seek on the ID alone.
			int result = -1;

			// seek() uses the id only, so the walk starts at the lowest INFOTYP of this id.
			result = seek();									// alle Details mit dem ID
			if(result == DBCode.__r4success) {
				int iId = getId();
				while(!m_WINVABWE.eof()) {						// Satz fuer Satz testen, ob Index dem Param-index entspricht
					if(m_WINVABWE.GetInt("ID") != iId) {		// andere ID: fertig
						break;
					}

					// The next record number is taken before deleting and the handle then returns
					// to the current record; after the delete it jumps straight to the saved next
					// record. A record whose lock fails is left in place and the walk goes on.
					int iCurRec = m_WINVABWE.recNo();
					int iNextRec = 0;
					// Satz-Nr-Einzelsaetze, ueber ID verbunden
					if(m_WINVABWE.HISSkip() == DBCode.__r4success) {
						iNextRec = m_WINVABWE.recNo();
					}
					m_WINVABWE.go(iCurRec);
					if(m_WINVABWE.HISLock()) {
						m_WINVABWE.LoeschSatz();
						m_WINVABWE.unlock();
					}
					// No next record (the skip failed) ends the walk.
					if(iNextRec <= 0) {							// Ende-REC ohne Fehler-Status: stop deleting ids!
						break;
					}
					m_WINVABWE.go(iNextRec);
				}
			} else if(result == DBCode.__r4eof || result == DBCode.__r4after) {
				result = DBCode.__r4success;
			}

			return result;
		}


		/// <summary>
		/// untersucht, ob der Param strName frei ist oder nicht.
		/// wird ein dup gefunden (unter Ignorieren der space-trailing im strName) wird
		/// dessen Id zurueckgegeben
		/// </summary>
		public static bool istNameFrei(string strName, ref int iId) {

			// Linear scan of the header table comparing trimmed names exactly with ==. Example:
			// "Winter " matches a stored "Winter"; "winter" does not.
			using(DBDatei WINVPRLT = new DBDatei("WINVPRLT")) {
				if(!WINVPRLT.isValid()) {
					iId = -1;
					// If the table cannot be opened the name is reported as not free, with iId -1.
					return false;
				}
				WINVPRLT.select("WINVPRLT");
				WINVPRLT.HISTop();
				// Only the requested name is trimmed once; each stored name is trimmed inside the
				// loop.
				string parAllName = strName.Trim();
				while(!WINVPRLT.eof()) {
					string strParAusNeu = WINVPRLT.GetStr("NAME").Trim();
					if(strParAusNeu == parAllName) {
						iId = WINVPRLT.GetInt("ID");
						return false;
					}
					WINVPRLT.HISSkip();
				}
				iId = -1;
				return true;
			}
		}


		/// <summary>
		/// Liste aller Inventur-Parameter, nach Namen sortiert
		/// </summary>
		/// <returns></returns>
		// Bei Aenderung TabellenStruktur anpassen
		public static AI_InvParam[] getInvParamListe() {

			// One object per header record through the protected constructor, which reads from the
			// shared handle without seeking.
			ArrayList alAbwertParams = new ArrayList();
			using(DBDatei WINVPRLT = new DBDatei("WINVPRLT")) {
				if(WINVPRLT.isValid()) {
					WINVPRLT.select("WINVPRLT");
					WINVPRLT.HISTop();

					while(!WINVPRLT.eof()) {
						alAbwertParams.Add(new AI_InvParam(WINVPRLT));
						WINVPRLT.HISSkip();
					}
					WINVPRLT.close();
				}
			}
			// ArrayList.Sort calls CompareTo, which compares trimmed names.
			alAbwertParams.Sort();										// Vergleich ueber den Namen
			AI_InvParam[] rueckgabe = new AI_InvParam[alAbwertParams.Count];
			for(int i = 0; i < alAbwertParams.Count; i ++) {
				rueckgabe[i] = (AI_InvParam)alAbwertParams[i];
			}
			return rueckgabe;
		}

		/// <summary>
		/// Druckt die Bewertungseinstellungen des Parameters (ueber temporaere Tabellen AUSW201/AUSW301).
		/// Mit strDruckTempDir werden nur die Tabellen erzeugt, ohne Druck.
		/// </summary>
		/// <param name="param"></param>
		/// <param name="strDruckTempDir"></param>
		/// <returns></returns>
		public static bool druckeBewertungseinstellungen(
			AI_InvParam param,
			string		strDruckTempDir
			) {

			if(!param.istPersistent()) {
				return false;
			}

			DBDatei	dbWINVABWE	= null;
			DBDatei	dbAUSW201	= null;
			DBDatei	dbAUSW301	= null;
			try {
				// With a temp directory the two tables are only built there and nothing is
				// printed; the result then tells whether any heading was written.
				bool bTmpDir	= (strDruckTempDir != null) ? true : false;
				string strTemp	= (bTmpDir) ? strDruckTempDir : AI_DruckBasis.getTmpDir(true);
				dbWINVABWE			= new DBDatei();
				if(dbWINVABWE.OpenDatei("WINVABWE") != DBCode.__r4success) {
					return false;
				}
				dbWINVABWE.select("WINVABWE");

				// Temp. file for WinvAbwe
				dbAUSW201			= new DBDatei();
				string	strRelTabAUSW201	= "AUSW201";
				string	strRelDbfAUSW201	= strRelTabAUSW201 + ".DBF";
				string	strRelNtxAUSW201	= strRelTabAUSW201 + ".NTX";
				// AUSW201 gets one line per printed detail. POS fixes the section order: 00
				// article type, 01 season, 02/03 schemes, 04 product group or Fedas, 05 colour, 06
				// form, 07 material, 08 width, 10 price class, 11 signal. The index is on POS.
				FIELD4INFONet[] feldInAUSW201 = {
					new FIELD4INFONet("POS",		'C', (ushort) 2, (ushort) 0,(ushort) 0),
					new FIELD4INFONet("INFOTYP",	'C', (ushort) 3, (ushort) 0,(ushort) 0),
					new FIELD4INFONet("NR",			'C', (ushort)10, (ushort) 0,(ushort) 0),
					new FIELD4INFONet("BEZEICH",	'C', (ushort)30, (ushort) 0,(ushort) 0),
					new FIELD4INFONet("PROZ1",		'N', (ushort) 6, (ushort) 2,(ushort) 0),
					new FIELD4INFONet("PROZ2",		'N', (ushort) 6, (ushort) 2,(ushort) 0),
					new FIELD4INFONet("ATTRIBUT",	'C', (ushort)10, (ushort) 0,(ushort) 0)
				};
				dbAUSW201.HISCreate(strTemp + strRelDbfAUSW201, feldInAUSW201, false);
				if(!dbAUSW201.isValid()) {
					return false;
				}
				dbAUSW201.InitFelder();
				if(dbAUSW201.CreateIndex(strTemp + strRelNtxAUSW201, "POS", false) != DBCode.__r4success) {
					return false;
				}
				dbAUSW201.SetAutoAZ(false);
				dbAUSW201.select(strRelTabAUSW201);

				// Temp. file for WinvAbweInfo
				dbAUSW301			= new DBDatei();
				string	strRelTabAUSW301	= "AUSW301";
				string	strRelDbfAUSW301	= strRelTabAUSW301 + ".DBF";
				string	strRelNtxAUSW301	= strRelTabAUSW301 + ".NTX";
				// AUSW301 gets one heading line per info type that produced at least one AUSW201
				// line.
				FIELD4INFONet[] feldInAUSW301 = {
					new FIELD4INFONet("INFOTYP",	'C', (ushort) 3, (ushort) 0,(ushort) 0),
					new FIELD4INFONet("BEZEICH",	'C', (ushort)30, (ushort) 0,(ushort) 0),
				};
				dbAUSW301.HISCreate(strTemp + strRelDbfAUSW301, feldInAUSW301, false);
				if(!dbAUSW301.isValid()) {
					return false;
				}
				dbAUSW301.InitFelder();
				if(dbAUSW301.CreateIndex(strTemp + strRelNtxAUSW301, "INFOTYP", false) != DBCode.__r4success) {
					return false;
				}
				dbAUSW301.SetAutoAZ(false);
				dbAUSW301.select(strRelTabAUSW301);

				bool bInfoTypFound = false;
				bool bDetailFound = false;
				int iSchema		= 0;
				double dMindest	= 0;
				// bMisch starts from the global setting and is replaced only if the parameter has
				// an EKMISCH record; iSchema and dMindest start at 0.
				bool bMisch		= AI_Einstellungen.InvMisch;
				string strTyp;
				string format = string.Format("{{0:D0{0}}}", dbWINVABWE.GetFeldLen("ID"));

				// Seeks on ID only; records arrive ordered by ID and INFOTYP, which the heading
				// logic at the end of the loop relies on.
				dbWINVABWE.HISSeek(string.Format(format, param.getId()));
				while(!dbWINVABWE.eof() && dbWINVABWE.GetInt("ID") == param.getId()) {

					strTyp = dbWINVABWE.GetTrim("INFOTYP");
					// INFOTYP is parsed with Convert.ToInt32, so non-numeric text throws; finally
					// still closes the tables.
					switch((INFO_TYP)Convert.ToInt32(strTyp)) {
					case INFO_TYP.PARAM_OPTIONEN_SCHEMA:
						iSchema = dbWINVABWE.GetInt("ATTRIBUT");
						break;
					case INFO_TYP.PARAM_OPTIONEN_ROH_G:
						dMindest = Convert.ToDouble(dbWINVABWE.GetTrim("ATTRIBUT"));
						break;
					case INFO_TYP.PARAM_OPTIONEN_EKMISCH:
						// Only exactly 1 counts here, while the InvMischEK getter tests the first
						// character for '1'.
						bMisch = (dbWINVABWE.GetInt("ATTRIBUT") == 1) ? true : false;
						break;
					case INFO_TYP.PARAM_WARGRP:
						if(dbAUSW201.NeuAppend() == DBCode.__r4success) {
							bDetailFound = true;
							dbAUSW201.Put("POS",		"04");
							dbAUSW201.Put("INFOTYP",	strTyp);
							dbAUSW201.Put("NR",			dbWINVABWE.GetTrim("KENNUNG"));
							dbAUSW201.Put("BEZEICH",	AI_Warengruppe.getText(dbWINVABWE.GetTrim("KENNUNG")));
							dbAUSW201.Put("PROZ1",		dbWINVABWE.GetDouble("ABWERTUNG"));
							dbAUSW201.unlock();
						}
						break;
					case INFO_TYP.PARAM_FEDAS:
						if(dbAUSW201.NeuAppend() == DBCode.__r4success) {
							bDetailFound = true;
							dbAUSW201.Put("POS",		"04");
							dbAUSW201.Put("INFOTYP",	strTyp);
							dbAUSW201.Put("NR",			dbWINVABWE.GetTrim("KENNUNG"));
							dbAUSW201.Put("BEZEICH",	AI_Fedas.getText(dbWINVABWE.GetInt("KENNUNG")));
							dbAUSW201.Put("PROZ1",		dbWINVABWE.GetDouble("ABWERTUNG"));
							dbAUSW201.unlock();
						}
						break;
					case INFO_TYP.PARAM_SAISON:
						int attribut = dbWINVABWE.GetInt("ATTRIBUT");
						// Season lines are printed only when they differ from the insert defaults:
						// a scheme, a discount, or a maximum strictly between 0 and 100. Example:
						// ABWERTUNG 0, MAXIMUM 100, ATTRIBUT 0 is skipped; MAXIMUM 80 is printed.
						if(	attribut > 0				||
							dbWINVABWE.GetDouble("ABWERTUNG")	> 0	||
							(dbWINVABWE.GetDouble("MAXIMUM") > 0 && dbWINVABWE.GetDouble("MAXIMUM") < 100)
						) {
							if(dbAUSW201.NeuAppend() == DBCode.__r4success) {
								bDetailFound = true;
								dbAUSW201.Put("POS",		"01");
								dbAUSW201.Put("INFOTYP",	strTyp);
								int kennung	= dbWINVABWE.GetInt("KENNUNG");
								// Numbers <= 0 are printed as 0, but the text is still looked up
								// with the original number.
								if(kennung > 0) {
									dbAUSW201.Put("NR",		kennung);
								} else {
									dbAUSW201.Put("NR",		0);
								}
								dbAUSW201.Put("BEZEICH",AI_Saison.getText(kennung));
								dbAUSW201.Put("PROZ1",	dbWINVABWE.GetDouble("ABWERTUNG"));
								dbAUSW201.Put("PROZ2",	dbWINVABWE.GetDouble("MAXIMUM"));

								if(attribut > 0) {
									dbAUSW201.Put("ATTRIBUT",	attribut);
								}
								dbAUSW201.unlock();
							}
						}
						break;
					case INFO_TYP.PARAM_SCHEMA1:
						if(dbAUSW201.NeuAppend() == DBCode.__r4success) {
							bDetailFound = true;
							dbAUSW201.Put("POS",		"02");
							dbAUSW201.Put("INFOTYP",	strTyp);
							dbAUSW201.Put("NR",			dbWINVABWE.GetTrim("KENNUNG"));
							dbAUSW201.Put("PROZ1",		dbWINVABWE.GetDouble("ABWERTUNG"));
							dbAUSW201.Put("ATTRIBUT",	dbWINVABWE.GetTrim("ATTRIBUT"));
							dbAUSW201.unlock();
						}
						break;
					case INFO_TYP.PARAM_SCHEMA2:
						if(dbAUSW201.NeuAppend() == DBCode.__r4success) {
							bDetailFound = true;
							dbAUSW201.Put("POS",		"03");
							dbAUSW201.Put("INFOTYP",	strTyp);
							dbAUSW201.Put("NR",			dbWINVABWE.GetTrim("KENNUNG"));
							dbAUSW201.Put("PROZ1",		dbWINVABWE.GetDouble("ABWERTUNG"));
							dbAUSW201.Put("ATTRIBUT",	dbWINVABWE.GetTrim("ATTRIBUT"));
							dbAUSW201.unlock();
						}
						break;
					case INFO_TYP.PARAM_ARTIART:
						int iKennung	= dbWINVABWE.GetInt("KENNUNG");
						string	artArtText	= AI_ArtikelArt.getText(iKennung).Trim();
						// Article types without master text are skipped and produce no heading.
						if(artArtText != string.Empty && dbAUSW201.NeuAppend() == DBCode.__r4success) {
							bDetailFound = true;
							dbAUSW201.Put("POS",		"00");
							dbAUSW201.Put("INFOTYP",	strTyp);
							dbAUSW201.Put("NR",			iKennung);
							dbAUSW201.Put("BEZEICH",	artArtText);
							dbAUSW201.Put("PROZ1",		dbWINVABWE.GetDouble("ABWERTUNG"));
							dbAUSW201.unlock();
						}
						break;
					case INFO_TYP.PARAM_FARBE:
						if(dbAUSW201.NeuAppend() == DBCode.__r4success) {
							bDetailFound = true;
							dbAUSW201.Put("POS", "05");
							int farbNr	= dbWINVABWE.GetInt("KENNUNG");
							dbAUSW201.Put("INFOTYP",	strTyp);
							// NR is right-aligned to width 3. Example: 7 becomes "  7".
							dbAUSW201.Put("NR",			string.Format("{0,3}", farbNr));
							// Colour, material, width and form texts are looked up with the number
							// plus one; price class uses the number itself.
							dbAUSW201.Put("BEZEICH",	AI_Farbe.getText(farbNr + 1));
							dbAUSW201.Put("PROZ1",		dbWINVABWE.GetDouble("ABWERTUNG"));
							dbAUSW201.unlock();
						}
						break;
					case INFO_TYP.PARAM_MATERIAL:
						if(dbAUSW201.NeuAppend() == DBCode.__r4success) {
							bDetailFound = true;
							dbAUSW201.Put("POS", "07");
							int materialNr	= dbWINVABWE.GetInt("KENNUNG");
							dbAUSW201.Put("INFOTYP",	strTyp);
							dbAUSW201.Put("NR",			string.Format("{0,3}", materialNr));
							dbAUSW201.Put("BEZEICH",	AI_Material.getText(materialNr + 1));
							dbAUSW201.Put("PROZ1",		dbWINVABWE.GetDouble("ABWERTUNG"));
							dbAUSW201.unlock();
						}
						break;
					case INFO_TYP.PARAM_WEITE:
						if(dbAUSW201.NeuAppend() == DBCode.__r4success) {
							bDetailFound = true;
							dbAUSW201.Put("POS", "08");
							int weiteNr	= dbWINVABWE.GetInt("KENNUNG");
							dbAUSW201.Put("INFOTYP",	strTyp);
							dbAUSW201.Put("NR",			string.Format("{0,3}", weiteNr));
							dbAUSW201.Put("BEZEICH",	AI_Weite.getText(weiteNr + 1));
							dbAUSW201.Put("PROZ1",		dbWINVABWE.GetDouble("ABWERTUNG"));
							dbAUSW201.unlock();
						}
						break;
					case INFO_TYP.PARAM_FORM:
						if(dbAUSW201.NeuAppend() == DBCode.__r4success) {
							bDetailFound = true;
							dbAUSW201.Put("POS", "06");
							int formNr	= dbWINVABWE.GetInt("KENNUNG");
							dbAUSW201.Put("INFOTYP",	strTyp);
							dbAUSW201.Put("NR",			string.Format("{0,3}", formNr));
							dbAUSW201.Put("BEZEICH",	AI_Form.getText(formNr + 1));
							dbAUSW201.Put("PROZ1",		dbWINVABWE.GetDouble("ABWERTUNG"));
							dbAUSW201.unlock();
						}
						break;
					case INFO_TYP.PARAM_PREISKL:
						if(dbAUSW201.NeuAppend() == DBCode.__r4success) {
							bDetailFound = true;
							dbAUSW201.Put("POS", "10");
							int preisklNr	= dbWINVABWE.GetInt("KENNUNG");
							dbAUSW201.Put("INFOTYP",	strTyp);
							dbAUSW201.Put("NR",			string.Format("{0,3}", preisklNr));
							dbAUSW201.Put("BEZEICH",	AI_Preisklasse.getText(preisklNr));
							dbAUSW201.Put("PROZ1",		dbWINVABWE.GetDouble("ABWERTUNG"));
							dbAUSW201.unlock();
						}
						break;
					case INFO_TYP.PARAM_SIGNAL:
						// Only signals with ATTRIBUT 0, that is not marked as consignment, are
						// printed.
						if(dbWINVABWE.GetInt("ATTRIBUT") == 0) {
							if(dbAUSW201.NeuAppend() == DBCode.__r4success) {
								bDetailFound = true;
								dbAUSW201.Put("POS", "11");
								dbAUSW201.Put("INFOTYP",	strTyp);
								dbAUSW201.Put("NR",			dbWINVABWE.GetTrim("KENNUNG"));
								dbAUSW201.Put("BEZEICH",	AI_Signal.getText(dbWINVABWE.GetTrim("KENNUNG")));
								dbAUSW201.Put("PROZ1",		dbWINVABWE.GetDouble("ABWERTUNG"));
								dbAUSW201.unlock();
							}
						}
						break;
					}

					// Ende, andere Id oder anderer Infotyp: Ueberschrift fuer den bisherigen Infotyp schreiben
					if(dbWINVABWE.HISSkip() != DBCode.__r4success || dbWINVABWE.GetInt("ID") != param.getId() || strTyp != dbWINVABWE.GetTrim("INFOTYP")) {
						if(bDetailFound) {
							if(dbAUSW301.NeuAppend() == DBCode.__r4success) {
								bInfoTypFound = true;
								dbAUSW301.Put("INFOTYP",	strTyp);
								switch((INFO_TYP)Convert.ToInt32(strTyp)) {
								case INFO_TYP.PARAM_WARGRP:
								case INFO_TYP.PARAM_FEDAS:
									dbAUSW301.Put("BEZEICH",	AI_Warengruppe.AttribText);	break;
								case INFO_TYP.PARAM_SAISON:
									dbAUSW301.Put("BEZEICH",	AI_Saison.AttribText);		break;
								case INFO_TYP.PARAM_SCHEMA1:
									dbAUSW301.Put("BEZEICH",	DBCode.DBGetText(26, 2, 7)); break;
								case INFO_TYP.PARAM_SCHEMA2:
									dbAUSW301.Put("BEZEICH",	DBCode.DBGetText(26, 2, 8)); break;
								case INFO_TYP.PARAM_ARTIART:
									dbAUSW301.Put("BEZEICH",	AI_ArtikelArt.AttribText);	break;
								case INFO_TYP.PARAM_FARBE:
									dbAUSW301.Put("BEZEICH",	AI_Farbe.AttribText);		break;
								case INFO_TYP.PARAM_WEITE:
									dbAUSW301.Put("BEZEICH",	AI_Weite.AttribText);		break;
								case INFO_TYP.PARAM_MATERIAL:
									dbAUSW301.Put("BEZEICH",	AI_Material.AttribText);	break;
								case INFO_TYP.PARAM_FORM:
									dbAUSW301.Put("BEZEICH",	AI_Form.AttribText);		break;
								case INFO_TYP.PARAM_PREISKL:
									dbAUSW301.Put("BEZEICH",	AI_Preisklasse.AttribText); break;
								case INFO_TYP.PARAM_SIGNAL:
									dbAUSW301.Put("BEZEICH",	AI_Signal.AttribText);		break;
								}
								dbAUSW301.unlock();
							}
							bDetailFound = false;
						}
					}
				}
				// Printing needs at least one heading and no temp directory. The left header text
				// depends on iSchema: 0, 1 with or without mixing, or a fixed text for any other
				// value.
				if(bInfoTypFound && !bTmpDir) {
					string strReportLinks	= "";
					string strReportRechts	= "";
					if(iSchema == 0) {
						strReportLinks			= DBCode.DBGetText(26, 2, 4);
						if(dMindest > 0) {
							strReportRechts			= DBCode.DBGetText(26, 2, 6, dMindest);
						}
					} else if(iSchema == 1) {
						if(bMisch) {
							strReportLinks		= DBCode.DBGetText(26, 2, 18);
						} else {
							strReportLinks		= DBCode.DBGetText(26, 2, 5);
						}
					} else {
						strReportLinks = "AIS";
					}
					// The list is always opened as a preview, with the parameter name in the
					// title.
					return AI_DruckBasis.druckeListe(
											"InventurSchema",						// strListenArt
											strTemp,								// strTempDir,	
											true,									// bAlsPreview,	
											DBCode.DBGetText(26, 2, 3, param.getName()),
											strReportLinks,
											strReportRechts);
				}
				// Reached only with a temp directory or without any heading.
				return bInfoTypFound;

			} finally {
				// All three tables are closed on every path, including the early returns above.
				if(dbWINVABWE != null) {
					dbWINVABWE.close();
				}
				if(dbAUSW301 != null) {
					dbAUSW301.close();
				}
				if(dbAUSW201 != null) {
					dbAUSW201.close();
				}
			}
		}


		/// <summary>
		/// Es wird ein Inventurparam exklusiv zum Editieren, d.h. fuer andere Benutzer 
		/// nicht editierbar, freigegeben.
		/// bei Gelingen muss zwingend vor Programmende entsperrt werden
		/// entsperren
		/// </summary>
		public bool sperre() {

			// Only persistent parameters can be locked.
			if(!Persistent) {
				return false;
			}
			// Any open lock file held by this process counts as success.
			if(s_fs != null) {
				return true;
			}
			// The header must be positioned so its ID string can form the lock file name.
			if(seekIt(false) != DBCode.__r4success) {
				return false;
			}
			try {
				// The lock file is a path from DBCode.GetUSER() plus INVPRLT, the ID and .LOCK,
				// opened for read/write while others may only read. A second writer gets an
				// IOException, which means someone else holds the lock.
				s_fs = new FileStream(
						DBCode.GetUSER() + "INVPRLT" + m_WINVPRLT.GetStr("ID") + ".LOCK",
						FileMode.OpenOrCreate,
						FileAccess.ReadWrite,
						FileShare.Read);
			}
			catch(IOException) {
				// bereits von einem anderen Benutzer gesperrt
				return false;
			}

			// The locking user's id is written as a 4-byte int and flushed, so werSperrt can read
			// it through the shared-read access.
			s_writer = new BinaryWriter(s_fs);
			int iLastUser	= ((USR_User)USR_HisMandant.Exemplar()).GetId();
			s_writer.Write(iLastUser);
			s_writer.Flush();
			m_bSperrt = true;
			return true;
		}

		/// <summary>
		/// entsperren
		/// </summary>
		public void entsperre() {

			// Closes and deletes the lock file for any persistent instance, whether or not this
			// instance set m_bSperrt.
			if(Persistent) {
				m_bSperrt = false;
				if(s_writer != null) {
					s_writer.Close();
					s_writer = null;
				}
				if(s_fs != null) {
					s_fs.Close();
					// The stream still knows its Name after Close, so the file can be deleted by
					// path.
					File.Delete(s_fs.Name);
					s_fs = null;
				}
			}
		}

		/// <summary>
		/// liefert die Id des sperrenden Benutzers (0 = nicht gesperrt, -1 = unbekannt)
		/// </summary>
		public int werSperrt() {

			// Returns 0 when the file is missing or can be opened for writing, the id stored in
			// the file when a holder blocks writing, and -1 when the header is missing or the file
			// cannot be read.
			FileStream fs2 = null;
			if(this.seekIt(true) != DBCode.__r4success) {
				return(-1);
			}
			// Opening for read/write fails with IOException while a holder shares only reading,
			// which is the signal that the lock is held.
			try {
				fs2 = new FileStream(DBCode.GetUSER() + "INVPRLT" + m_WINVPRLT.GetStr("ID") + ".LOCK", FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite);
				fs2.Close();
				return(0);
			} catch(FileNotFoundException) {
				// Datei existiert nicht, kann also auch kein User sperren!
				return(0);
			} catch(IOException) {
			}

			// A read-only open that allows write sharing can coexist with the holder's handle, so
			// the stored user id can be read.
			try {
				fs2 = new FileStream(DBCode.GetUSER() + "INVPRLT" + m_WINVPRLT.GetStr("ID") + ".LOCK", FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
			} catch(FileNotFoundException) {
				return 0;
			} catch(IOException) {
				return -1;
			}
			BinaryReader reader = null;
			try {
				reader = new BinaryReader(fs2);
				// Reads the int written by sperre.
				return (reader.ReadInt32());
			} finally {
				if(reader != null) {
					reader.Close();
				}
				if(fs2 != null) {
					fs2.Close();
				}
			}
		}
//
//	INVABWE-Tabelle
//
		/// <summary>
		/// laedt alle Abwertungs-Parameter
		/// </summary>
		/// <returns></returns>
		public bool initAbwertungParam() {

			// The flag is set before loading, so the lists count as loaded even when the id has no
			// detail records.
			m_bAbwertInit			= true;
			// holt Angaben für alle möglichen Saisonwerte, egal, ob Param vorhanden
			m_listSaisons			= holeSaisonsParam();
			m_vMengenschema1		= holeMengenschemaParam(1);
			// Sorting by threshold lets getAbschlagProz take the first step whose threshold is
			// above the quantity.
			Array.Sort(m_vMengenschema1);
			m_vMengenschema2		= holeMengenschemaParam(2);
			Array.Sort(m_vMengenschema2);
			// Only one of the two group lists is loaded; getAbschlagProz reads only the one that
			// matches m_bFedas.
			if(m_bFedas) {
				m_listFedas			= holeFedasParam();
			} else {
				m_listWarGrp		= holeWarGrpParam();
			}
			m_listSignale			= holeSignaleParam();
			m_listFarben			= holeFarbenParam();
			m_listArtikelArt		= holeArtikelArtParam();
			m_listMaterial			= holeMaterialParam();
			m_listFormen			= holeFormenParam();
			m_listWeiten			= holeWeitenParam();
			m_listPreisklassen		= holePreisklassenParam();

			return m_bAbwertInit;
		}

		/// <summary>
		/// true, wenn eines der 4 Signale des Artikels als Kommissionsware markiert ist
		/// </summary>
		/// <param name="Artikel"></param>
		/// <returns></returns>
		public bool istKommissionsartikel(
				AI_Artikel	Artikel
				) {

			// Checks the article's KennNr and three signal codes, each trimmed, against the signal
			// list; the first consignment flag found gives true.
			if(Artikel != null && Artikel.IstPersistent()) {

				if(!m_bAbwertInit) {
					initAbwertungParam();
				}

				object obj;
				if((obj = m_listSignale[Artikel.getKennNr().Trim()]) != null && ((structSignale)obj).m_bKommissionsware) {
					return true;
				}
				if((obj = m_listSignale[Artikel.getSignal1().Trim()]) != null && ((structSignale)obj).m_bKommissionsware) {
					return true;
				}
				if((obj = m_listSignale[Artikel.getSignal2().Trim()]) != null && ((structSignale)obj).m_bKommissionsware) {
					return true;
				}
				if((obj = m_listSignale[Artikel.getSignal3().Trim()]) != null && ((structSignale)obj).m_bKommissionsware) {
					return true;
				}
			}
			return false;
		}

		/// <summary>
		///  getAbschlagProz berechnet den Inventurabschlag zum angegebenen Stichtag, wenn der Artikel
		///  am Lager ist haette liegen SOLLEN.
		/// </summary>
		/// <param name="dtStichTag"></param>
		/// <param name="Artikel"></param>
		/// <param name="iMenge"></param>
		/// <returns></returns>
		public double getAbschlagProz(
				DateTime	dtStichTag,															// StichTag, Datum, an dem Abschlag ermittelt werden soll
				AI_Artikel	Artikel,															// fuer Artikel ...
				int			iMenge																// Menge am Lager
				) {

			// Null or non-persistent articles get no discount.
			if(Artikel == null || !Artikel.IstPersistent()) {
				return 0;
			}

			if(!m_bAbwertInit) {
				initAbwertungParam();
			}

			// Steps: a signal flagged "without discount" returns 0; season maximum and article
			// type set the cap; the season discount is added; then quantity scheme, product group
			// or Fedas, colour, form, material, width, price class and four signals are each added
			// only while the total is below the cap; the result is clamped to the cap.
			double dMaxAbschlag	= 0;								// Obergrenze der Abwertung
			object obj			= null;
			object objSaison	= null;
			structSaison		structSaisonle = new structSaison();
			structSaisonle.m_iSchema = 0;
			structSaisonle.m_dProzent = 0;
			structSaisonle.m_dMaxProzent = 0;
// MAXIMUM: falls der Artikel den Eintrag "ohne Abschlag an der Inventur" hat ist der Abschlag 0
			// ueberpruefung ueber die 4 Signale
			if((obj = m_listSignale[Artikel.getKennNr().Trim()]) != null && ((structSignale)obj).m_bBewertungOhneAbschlag) {
				return 0;
			}
			if((obj = m_listSignale[Artikel.getSignal1().Trim()]) != null && ((structSignale)obj).m_bBewertungOhneAbschlag) {
				return 0;
			}
			if((obj = m_listSignale[Artikel.getSignal2().Trim()]) != null && ((structSignale)obj).m_bBewertungOhneAbschlag) {
				return 0;
			}
			if((obj = m_listSignale[Artikel.getSignal3().Trim()]) != null && ((structSignale)obj).m_bBewertungOhneAbschlag) {
				return 0;
			}
// MAXIMUM: Obergrenze fuer Abwertung durch den Saison-Eintrag berechnen
			objSaison = m_listSaisons[Artikel.getSaison(dtStichTag)];
			// No season entry for the article's season at the cutoff date means a cap of 0 and no
			// discount. insert writes maximum 100 for every season.
			if(objSaison == null) {
				dMaxAbschlag = 0;
			} else {
				structSaisonle = (structSaison)objSaison;
				dMaxAbschlag = structSaisonle.m_dMaxProzent;
			}
			if(dMaxAbschlag <= 0) {
				return 0;
			}
// MAXIMUM: die Obergrenze wird evtl. von der Artikelart-Obergrenze gedrueckt
			obj = m_listArtikelArt[Artikel.getArt()];
			// The article type value works as a second cap; a missing entry sets the cap to 0.
			// Example: season maximum 60 with article type 100 gives cap 60; with article type 40
			// the cap is 40.
			if(obj == null) {
				dMaxAbschlag = 0;
			} else {
				if(dMaxAbschlag > (double)obj) {
					dMaxAbschlag	= (double)obj;
				}
			}
//------------------------------------------------------------------------------
			if(dMaxAbschlag <= 0) {
				return 0;
			}
			double dAbschlag	= 0;
			// The season discount is always added and may exceed the cap; the final clamp handles
			// that.
			dAbschlag += structSaisonle.m_dProzent;
// MENGENSCHEMA:
//	ergaenzt nur, solange der Abschlag die Obergrenze noch nicht erreicht. Aenderung kann nur den Abschlag erhoehen
			if(dMaxAbschlag > dAbschlag && structSaisonle.m_iSchema > 0) {
				// Schema 2 uses scheme 2; any other positive schema uses scheme 1.
				structMengenschema[] structMengenschemaistTmp = (structSaisonle.m_iSchema == 2) ? m_vMengenschema2 : m_vMengenschema1;
				foreach(structMengenschema structMengenschemaist in structMengenschemaistTmp) {
					// Uses the first step, in ascending threshold order, whose threshold is above
					// iMenge and whose percent is positive. Example: steps (3, 10%) and (10, 5%):
					// quantity 2 adds 10, quantity 5 adds 5, quantity 12 adds nothing.
					if(iMenge < structMengenschemaist.m_iAnzahl && structMengenschemaist.m_dProzent > 0) {
						dAbschlag	+= structMengenschemaist.m_dProzent;
						break;
					}
				}
			}
// Warengruppe ergaenzt nur, solange der Abschlag die Obergrenze noch nicht erreicht.
//	Aenderung kann nur den Abschlag erhoehen
			if(dMaxAbschlag > dAbschlag) {
				if(m_bFedas) {
					// The four Fedas parts are concatenated, trimmed and parsed as int to match
					// the integer keys; non-numeric text throws FormatException.
					string strFedas = (	Artikel.getFedKat() +
										Artikel.getFedErleb() +
										Artikel.getFedHaupt() +
										Artikel.getFedUnter()).Trim();
					if(strFedas != string.Empty) {
						obj	= m_listFedas[Convert.ToInt32(strFedas)];
						if(obj != null) {
							dAbschlag	+= (double)obj;
						}
					}
				} else {
					string strWarGrpFull = Artikel.getWarGrp().Trim();
					double dAbschlagLokal  = 0;
					// Longest prefix wins. Example: for group "12345" the keys "12345", "1234",
					// "123", "12", "1" are tried in turn, and if only "12" is stored with 8, 8 is
					// added.
					for(int iIndexWarGrp = strWarGrpFull.Length; dAbschlagLokal <= 0 && iIndexWarGrp > 0; iIndexWarGrp --) {
						obj = m_listWarGrp[strWarGrpFull.Substring(0, iIndexWarGrp)];
						if(obj != null) {
							dAbschlagLokal = (double)obj;
						}
					}
					dAbschlag	+= dAbschlagLokal;
				}
			}
// ergaenzt erst wenn alle bisherigen Abschlaege noch nicht hoch genug sind, Aenderung kann nur den Abschlag erhoehen
			if(dMaxAbschlag > dAbschlag) {
				// Farbe
				obj	= m_listFarben[Artikel.getFarbe()];
				// Each further attribute is added only while the total is still below the cap;
				// once the cap is reached the rest are skipped.
				if(obj != null) {
					dAbschlag	+= (double)obj;
				}
			}
			if(dMaxAbschlag > dAbschlag) {
				obj	= m_listFormen[Artikel.getForm()];
				if(obj != null) {
					dAbschlag	+= (double)obj;
				}
			}
			if(dMaxAbschlag > dAbschlag) {
				obj	= m_listMaterial[Artikel.getMaterial()];
				if(obj != null) {
					dAbschlag	+= (double)obj;
				}
			}
			if(dMaxAbschlag > dAbschlag) {
				obj	= m_listWeiten[Artikel.getWeite()];
				if(obj != null) {
					dAbschlag	+= (double)obj;
				}
			}
			if(dMaxAbschlag > dAbschlag) {
				obj	= m_listPreisklassen[Artikel.getPreisKlass()];
				if(obj != null) {
					dAbschlag	+= (double)obj;
				}
			}
			// alle 4 Signale sind bewertungsrelevant
			if(dMaxAbschlag > dAbschlag) {
				// All four signal codes can add their percent; the same code in two fields is
				// counted twice. Example: cap 50, season 20, group 15, colour 10 gives 45; a form
				// with 10 makes 55, and the clamp returns 50.
				obj	= m_listSignale[Artikel.getKennNr().Trim()];
				if(obj != null) {
					dAbschlag	+= ((structSignale)obj).m_dProzent;
				}
			}
			if(dMaxAbschlag > dAbschlag) {
				obj	= m_listSignale[Artikel.getSignal1().Trim()];
				if(obj != null) {
					dAbschlag	+= ((structSignale)obj).m_dProzent;
				}
			}
			if(dMaxAbschlag > dAbschlag) {
				obj	= m_listSignale[Artikel.getSignal2().Trim()];
				if(obj != null) {
					dAbschlag	+= ((structSignale)obj).m_dProzent;
				}
			}
			if(dMaxAbschlag > dAbschlag) {
				obj	= m_listSignale[Artikel.getSignal3().Trim()];
				if(obj != null) {
					dAbschlag	+= ((structSignale)obj).m_dProzent;
				}
			}
// MAXIMUM: den bis jetzt ermittelten Abschlag maximal begrenzen
			if(dMaxAbschlag < dAbschlag) {
				// Final clamp, so the result never exceeds the cap from season and article type.
				dAbschlag = dMaxAbschlag;
			}
// Ergebnis......
			return dAbschlag;
		}


		/// <summary>
		/// Primaer-Index der Kopftabelle! !!!! ACHTUNG - SEHR TEUER (Tabellen-Sperrung)!!!!!!
		/// </summary>
		/// <param name="bForceIt"></param>
		protected int seekIt(bool bForceIt) {										

			// Opens the header table if needed. It seeks only when the table was just opened or
			// bForceIt is set; otherwise it returns success and leaves the current record, which
			// callers expect to be this header from an earlier seek.
			bool bNewDatei	= false;
			int iResult		= DBCode.__r4success;

			if(m_iId < 0) {
				return -1;
			}

			if(m_WINVPRLT == null) {
				m_WINVPRLT = new DBDatei();
			}
			if(!m_WINVPRLT.isValid()) {
				iResult = m_WINVPRLT.OpenDatei("WINVPRLT");
				if(iResult == DBCode.__r4success) {
					bNewDatei = true;
				} else {
					return iResult;
				}
			}
			if(!m_WINVPRLT.isValid()) {
				return -1;
			}

			// A plain | on two bools, equal to || here.
			if(bNewDatei | bForceIt) {
				iResult = m_WINVPRLT.select("WINVPRLT");
				if(iResult != DBCode.__r4success) {
					return iResult;
				}
				// The key is zero-padded to the ID field width. Example: width 4 and id 12 give
				// "0012".
				string format = string.Format("{{0:D0{0}}}", m_WINVPRLT.GetFeldLen("ID"));
				iResult = m_WINVPRLT.HISHartSeek(string.Format(format, m_iId));
			}
			return iResult;
		}

		/// <summary>
		/// Positions on the first detail record of one id and type.
		/// </summary>
		protected int seek(INFO_TYP typ) {
			if(m_iId < 0) {
				return -1;
			}
			int iResult = openWINVABWE();
			if(iResult == DBCode.__r4success) {
				string format1 = string.Format("{{0:D0{0}}}", m_WINVABWE.GetFeldLen("ID"));
				string format2 = string.Format("{{0:D0{0}}}", m_WINVABWE.GetFeldLen("INFOTYP"));
				// Composite key of padded ID and padded INFOTYP. Example: ID width 4, INFOTYP
				// width 3, id 12, type 205 give "0012205".
				iResult = m_WINVABWE.HISSeek(string.Format(format1, m_iId) + string.Format(format2, (int)typ));
			}
			return iResult;
		}

		/// <summary>
		/// ID-only key, landing on the first detail record of the id whatever its type.
		/// </summary>
		protected int seek() {
			if(m_iId < 0) {
				return -1;
			}
			int iResult = openWINVABWE();
			if(iResult == DBCode.__r4success) {
				string format1 = string.Format("{{0:D0{0}}}", m_WINVABWE.GetFeldLen("ID"));
				iResult = m_WINVABWE.HISSeek(string.Format(format1, m_iId));
			}
			return iResult;
		}

		/// <summary>
		/// Negative ids are refused before any file access.
		/// </summary>
		protected int openWINVABWE() {

			if(m_iId < 0) {
				return -1;
			}

			bool bNewDatei	= false;
			int iResult		= DBCode.__r4success;

			if(m_WINVABWE == null) {
				m_WINVABWE = new DBDatei();
			}
			if(!m_WINVABWE.isValid()) {
				iResult = m_WINVABWE.OpenDatei("WINVABWE");
				if(iResult == DBCode.__r4success) {
					bNewDatei = true;
				} else {
					return (iResult);
				}
			}
			// Select happens only on a fresh open; an already open handle keeps its position and
			// selection.
			if(bNewDatei) {
				iResult = m_WINVABWE.select("WINVABWE");
			}
			return iResult;

		}

		//  Bei Aenderung TabellenStruktur anpassen
		protected int getNextID() { 
			// Uses its own handle and closes and disposes it on the normal path.
			int id = 0;
			DBDatei WINVPRLT = new DBDatei("WINVPRLT");
			if(!WINVPRLT.isValid()) {
				return 0;
			}
			WINVPRLT.select("WINVPRLT");
			// An empty table, or a deleted last record, gives id 1.
			if(WINVPRLT.bottom() != DBCode.__r4success || WINVPRLT.deleted()) {
				id = 1;
			} else {
				string str = WINVPRLT.GetStr("ID");
				if(str.Trim() != string.Empty) {
					// The highest id the field can hold. Example: width 4 gives 10^4 - 1 = 9999;
					// with last id 9999 the increment overflows and a gap search starts.
					int iOverFlow = Convert.ToInt32(Math.Pow(10, WINVPRLT.GetFeldLen("ID")) - 1);
					id = Convert.ToInt32(str) + 1;
					if(id > iOverFlow) {
						WINVPRLT.HISTop();
						if(!WINVPRLT.eof()) {
							int idDb		= 0;
							int idDbLast	= 0;
							do {
								idDb = Convert.ToInt32(WINVPRLT.GetStr("ID"));
								// idDbLast starts at 0, so a missing id 1 is found as well.
								// Example: ids 1, 2, 5 give 3. Without a gap the incremented value
								// is returned.
								if(idDb > idDbLast + 1) {
									id = idDbLast + 1;
									break;
								}
								idDbLast = idDb;
								WINVPRLT.HISSkip();
							} while(!WINVPRLT.eof());
						}
					}
				}
			}
			WINVPRLT.close();
			WINVPRLT.Dispose();
			return id;
		}

		/// <summary>
		/// Reads one list type into a SortedList, with boxed doubles as values.
		/// </summary>
		protected SortedList holeBasisDaten(INFO_TYP typ) {

			SortedList list = new SortedList();
			if(m_iId >= 0 && (seek(typ) == DBCode.__r4success)) {
				do {
					switch(typ) {
					case INFO_TYP.PARAM_ARTIART:
					case INFO_TYP.PARAM_FARBE:
					case INFO_TYP.PARAM_WEITE:
					case INFO_TYP.PARAM_MATERIAL:
					case INFO_TYP.PARAM_FORM:
					case INFO_TYP.PARAM_PREISKL:
					case INFO_TYP.PARAM_FEDAS:
						// Number lists use GetInt keys, so zero-padded KENNUNG text such as "007"
						// reads back as 7.
						list.Add(m_WINVABWE.GetInt("KENNUNG"),		m_WINVABWE.GetDouble("ABWERTUNG"));
						break;
					case INFO_TYP.PARAM_WARGRP:
						// Product groups keep their trimmed KENNUNG text as the key.
						list.Add(m_WINVABWE.GetTrim("KENNUNG"),		m_WINVABWE.GetDouble("ABWERTUNG"));
						break;
					case INFO_TYP.PARAM_SIGNAL:
					default:
						break;
					}
					m_WINVABWE.HISSkip();
				} while(!m_WINVABWE.eof() && m_iId == m_WINVABWE.GetInt("ID") && ((int) typ == Convert.ToInt32(m_WINVABWE.GetTrim("INFOTYP"))));
			}
			return list;
		}


		/// <summary>
		/// AUXILLIARY
		/// </summary>
		/// <param name="typ"></param>
		/// <param name="vDaten"></param>
		/// <returns></returns>
		protected bool schreibeBasisDaten(INFO_TYP typ, object vDaten) {

			// All records of the type are deleted first; if that fails nothing is written. An
			// append failure returns false after earlier entries were written, so the list can be
			// partly stored.
			if(!loescheBasisDaten(typ)) {
				return false;
			}
			if(openWINVABWE() != DBCode.__r4success) {
				return false;
			}
			// strId and strTyp are padded once and reused for every appended record.
			string format1 = string.Format("{{0:D0{0}}}", m_WINVABWE.GetFeldLen("ID"));
			string strId = string.Format(format1, m_iId);
			format1 = string.Format("{{0:D0{0}}}", m_WINVABWE.GetFeldLen("INFOTYP"));
			string strTyp = string.Format(format1, (int) typ);

			switch(typ) {
			case INFO_TYP.PARAM_ARTIART:
			case INFO_TYP.PARAM_FARBE:
			case INFO_TYP.PARAM_WEITE:
			case INFO_TYP.PARAM_MATERIAL:
			case INFO_TYP.PARAM_FORM:
			case INFO_TYP.PARAM_PREISKL:
			case INFO_TYP.PARAM_FEDAS:
				// KENNUNG is padded to its field width for number lists. Example: width 3 turns 7
				// into "007".
				format1 = string.Format("{{0:D0{0}}}", m_WINVABWE.GetFeldLen("KENNUNG"));
				foreach(structBasisDaten grp in (structBasisDaten[])vDaten) {
					if(grp.m_dProzent > 0) {
						if(m_WINVABWE.NeuAppend() != DBCode.__r4success) {									// id-ueberpruefung faellt weg da explicite sperrung stattfand!!!
							m_WINVABWE.unlock();
							return false;
						}
						m_WINVABWE.Put("ID",		strId);
						m_WINVABWE.Put("INFOTYP",	strTyp);
						m_WINVABWE.Put("KENNUNG",	(string.Format(format1, grp.m_iNr)));
						m_WINVABWE.Put("ABWERTUNG",	grp.m_dProzent);
						m_WINVABWE.unlock();
					}
				}
				break;
			case INFO_TYP.PARAM_WARGRP:
				foreach(structWarGrp grp in (structWarGrp[])vDaten) {
					if(grp.m_dProzent > 0) {
						if(m_WINVABWE.NeuAppend() != DBCode.__r4success) {			// id-ueberpruefung faellt weg da explicite sperrung stattfand!!!
							m_WINVABWE.unlock();
							return false;
						}
						m_WINVABWE.Put("ID",		strId);
						m_WINVABWE.Put("INFOTYP",	strTyp);
						m_WINVABWE.Put("KENNUNG",	grp.m_strNr);
						m_WINVABWE.Put("ABWERTUNG",	grp.m_dProzent);
						m_WINVABWE.unlock();
					}
				}
				break;
			case INFO_TYP.PARAM_SIGNAL:
				foreach(structSignale signale in (structSignale[])vDaten) {
					// A signal is kept if it has a percent or either flag set.
					if(signale.m_dProzent > 0 || signale.m_bKommissionsware || signale.m_bBewertungOhneAbschlag) {
						if(m_WINVABWE.NeuAppend() != DBCode.__r4success) {		// id-ueberpruefung faellt weg da explicite sperrung stattfand!!!
							m_WINVABWE.unlock();
							return false;
						}
						m_WINVABWE.Put("ID",		strId);
						m_WINVABWE.Put("INFOTYP",	strTyp);
						m_WINVABWE.Put("KENNUNG",	signale.m_strNr);
						m_WINVABWE.Put("ABWERTUNG", signale.m_dProzent);
						m_WINVABWE.Put("ATTRIBUT",	(signale.m_bKommissionsware ? "1" : "0"));
						if(signale.m_bBewertungOhneAbschlag) {
							m_WINVABWE.Put("MAXIMUM",	1.0);
						}
						m_WINVABWE.unlock();
					}
				}
				break;
			case INFO_TYP.PARAM_SAISON:
				foreach(structSaison saison in (structSaison[])vDaten) {
					// A season is kept if any of its three values is positive, so the insert
					// default of maximum 100 alone is enough.
					if(saison.m_dProzent > 0 || saison.m_dMaxProzent > 0 || saison.m_iSchema > 0) {
						if(m_WINVABWE.NeuAppend() != DBCode.__r4success) {						// id-ueberpruefung faellt weg da explicite sperrung stattfand!!!
							m_WINVABWE.unlock();
							return false;
						}
						m_WINVABWE.Put("ID",		strId);
						m_WINVABWE.Put("INFOTYP",	strTyp);
						m_WINVABWE.Put("KENNUNG",	saison.m_iNr);
						m_WINVABWE.Put("ABWERTUNG",	saison.m_dProzent);
						m_WINVABWE.Put("MAXIMUM",	saison.m_dMaxProzent);
						m_WINVABWE.Put("ATTRIBUT",	saison.m_iSchema);
						m_WINVABWE.unlock();
					}
				}
				break;
			case INFO_TYP.PARAM_SCHEMA1:
			case INFO_TYP.PARAM_SCHEMA2:
				structMengenschema[] schema = (structMengenschema[])vDaten;
				// The slot index is stored as KENNUNG; slots with threshold <= 0 are dropped and
				// read back as zero-filled slots.
				for(int iIndex = 0; iIndex < schema.Length; iIndex ++) {
					if(schema[iIndex].m_iAnzahl > 0) {
						if(m_WINVABWE.NeuAppend() != DBCode.__r4success) {																		// id-ueberpruefung faellt weg da explicite sperrung stattfand!!!
							m_WINVABWE.unlock();
							return false;
						}
						m_WINVABWE.Put("ID",		strId);
						m_WINVABWE.Put("INFOTYP",	strTyp);
						m_WINVABWE.Put("KENNUNG",	iIndex);
						m_WINVABWE.Put("ABWERTUNG",	schema[iIndex].m_dProzent);
						m_WINVABWE.Put("ATTRIBUT",	schema[iIndex].m_iAnzahl);
					}
				}
				break;
			}
			return true;
		}


		/// <summary>
		/// loescht alle Detailsaetze eines Infotyps
		/// </summary>
		/// <param name="typ"></param>
		/// <returns></returns>
		private bool loescheBasisDaten(
					INFO_TYP typ
					) {

			// Returns true when there is nothing to delete; returns false only when a record lock
			// fails, leaving that record and the ones after it.
			if(seek(typ) == DBCode.__r4success) {
				int iNextRec = 0;
				do {
					// The next record number is saved first, then HISSkip(-1) steps back so the
					// current record can be locked and deleted, after which go jumps to the saved
					// record.
					if(m_WINVABWE.HISSkip() == DBCode.__r4success) {
						iNextRec = m_WINVABWE.recNo();
					} else {
						iNextRec = 0;
					}
					// Steps back to the record that is about to be deleted.
					m_WINVABWE.HISSkip(-1);
					if(!m_WINVABWE.HISLock()) {
						return false;
					}
					m_WINVABWE.LoeschSatz();
					m_WINVABWE.unlock();
					if(iNextRec <= 0) {
						// Ende-REC ohne Fehler-Status: stop deleting ids!
						break;
					}
					m_WINVABWE.go(iNextRec);
		
				} while(!m_WINVABWE.eof() && m_iId == m_WINVABWE.GetInt("ID") && (int) typ == Convert.ToInt32(m_WINVABWE.GetTrim("INFOTYP")));
			}
			return true;
		}

//
//  Localoperation / helfershelfer
//
		/// <summary>
		/// Abwertungs-Parameter
		/// </summary>
		/// <param name="typ"></param>
		/// <param name="data"></param>
		/// <returns></returns>
		protected bool schreibeParam(
						 INFO_TYP	typ,
						 object		data
						) {
			// Appends one option record without deleting first; the property setters call
			// loescheBasisDaten beforehand so only one record per option exists.
			if(openWINVABWE() != DBCode.__r4success) {
				return false;
			}
			if(m_WINVABWE.NeuAppend() != DBCode.__r4success) {
				m_WINVABWE.unlock();
				return false;
			}
			string strId	= string.Format(string.Format("{{0:D0{0}}}", m_WINVABWE.GetFeldLen("ID")), m_iId);
			string strTyp	= string.Format(string.Format("{{0:D0{0}}}", m_WINVABWE.GetFeldLen("INFOTYP")), (int) typ);
			m_WINVABWE.Put("ID",		strId);
			m_WINVABWE.Put("INFOTYP",	strTyp);
			// The value is stored as text through ToString, under the current culture for doubles.
			// Example: 2 becomes "2", 12.5 becomes "12.5".
			m_WINVABWE.Put("ATTRIBUT",	data.ToString());
			m_WINVABWE.unlock();
			return true;
		}

		public int CompareTo(Object obj) {

			// Compares trimmed names with the culture-sensitive string.Compare; getName may seek
			// the header for objects whose name is not cached. getInvParamListe sorts by this.
			return string.Compare(getName().Trim(), ((AI_InvParam)obj).getName().Trim());
		}
	}
}
