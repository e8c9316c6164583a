/*
 * Holds one cash-desk sale or return from table VERKFEHL, with its extra rebates from VERKFRAB,
 * and books it through AI_Verkauf or AI_Umtausch. insertVerkauf and insertRuecknahme look up
 * prices and pass everything to insert, which draws a fixed-width ID through getNextID and a
 * shared counter, then writes both tables. load, the cached getters and seekIt read a row back;
 * seekIt only moves the cursor when forced or when it had to open the table itself. buchen locks
 * the row and checks register, branch, staff, customer, date and article. It then books a return
 * or a sale, writing the result code, attempt count and booked flag back before unlocking. Booking
 * options come from one static settings object that all instances share and that loadSettings
 * fills.
 */
using System;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.Windows.Forms;

using TaldeVik;
using HisExc;

using MiroRo.Basisdaten;
using MiroRo.Artikel;
using MiroRo.Kunden;
using MiroRo.Misc;
using MiroRo.Verkauf;
using MiroRo.Umtausch;
using MiroRo.Umlagern;
using MiroRo.Reklamation;

namespace MiroRo.BackOffice
{
	/// <summary>
	/// AI_KasseVerkauf
	/// </summary>
	/// <remarks>Diese Klasse repraesentiert einen einzelenen Satz der Tabelle VERKFEHL (KASSENVERKAUF),
	/// auch wenn noch kein Satz fuer ein Objekt existiert</remarks>
	public class AI_KasseVerkauf : AI_Modell
	{
		#region Klassenattribute

		/// <summary>
		/// Backoffice-Toolsettings
		/// </summary>
		protected static AI_BackOfficeSettings m_BackofficeToolSettings;

		#endregion


		#region Objektattribute

		/// <summary>
		/// ID des Satzes
		/// </summary>
		protected string m_strID;

		/// <summary>
		/// Beleg-Nr
		/// </summary>
		protected int m_iBelegNr;

		/// <summary>
		/// Interne ArtikelNr des Artikels
		/// </summary>
		protected string m_strIArtNr;

		/// <summary>
		/// Artikelnummer des Artikels, wird bei Kassenproblemen verwendet, wenn 
		/// Kassenartikelnummer nicht identisch mit interner ArtikelNr ist
		/// </summary>
		protected string m_strArtikelNr;

		/// <summary>
		/// Die Verkäufer-Nr
		/// </summary>
		protected string m_strVerkaeuferNr;

		/// <summary>
		/// Die Filialnr
		/// </summary>
		protected string m_strFiliale;

		/// <summary>
		/// Die Gr, 1 entspricht der kleinsten Gr
		/// </summary>
		protected int m_iGroesseInGG;

		/// <summary>
		/// Der Text der übertragenen Größe
		/// </summary>
		protected string m_strGroessentext;

		/// <summary>
		/// Kassenpreis
		/// </summary>
		protected double m_dPreisIst;

		/// <summary>
		/// Das Datum
		/// </summary>
		protected DateTime m_dtDatum;

		/// <summary>
		/// Kreditkartenart
		/// </summary>
		protected int m_iKreditkartenArt;

		/// <summary>
		/// Die Fehlernummer bzw. das Buchungsergebnis, siehe Misc.BackOfficeFehlerCode
		/// </summary>
		protected int m_iFehler;

		/// <summary>
		/// Die Prämienbonus in der Kassen-Währung
		/// </summary>
		protected double m_dPraemie;

		/// <summary>
		/// Die Kundennr
		/// </summary>
		protected string m_strKundNr;

		/// <summary>
		/// Anzahl der Buchungsversuche
		/// </summary>
		protected int m_iAnzahlBuchungen;

		/// <summary>
		/// Der Preis des Artikels in Euro
		/// </summary>
		protected double m_dPreisSoll;

		/// <summary>
		/// Der Netto-EK
		/// </summary>
		protected double m_dEKnetto;

		/// <summary>
		/// Der Brutto-EK
		/// </summary>
		protected double m_dEKbrutto;

		/// <summary>
		/// Der Status, ob verbucht oder nicht
		/// </summary>
		protected bool m_bIstGebucht;

		/// <summary>
		/// Die Kasse
		/// </summary>
		protected string m_strKasse;

		/// <summary>
		/// Die Personalnummer aus dem Personalkauf
		/// </summary>
		protected string m_strPersNr;

		/// <summary>
		/// Die Alternativfiliale1 wenn ein Kunde den Artikel bei Ihnen im Laden gesehen hat
		/// </summary>
		protected string m_strAlternativFiliale1;

		/// <summary>
		/// Die Alternativfiliale2 wenn ein Kunde den Artikel bei Ihnen im Laden gesehen hat
		/// </summary>
		protected string m_strAlternativFiliale2;

		/// <summary>
		/// Die Zeit im Format hh:mm
		/// </summary>
		protected string m_strZeit;

		/// <summary>
		/// der Aktionspreis
		/// </summary>
		protected double m_dPreisAktiv;

		/// <summary>
		/// der Rabattgrund-Position
		/// </summary>
		protected int m_iRedGrundPosition;

		/// <summary>
		/// der Rabattgrund-Vorgang
		/// </summary>
		protected int m_iRedGrundVorgang;

		/// <summary>
		/// Die Positionsnummer des verkauften Artikels im Beleg
		/// </summary>
		protected int m_iBelegPos;

		/// <summary>
		/// Ist es eine Rücknahme
		/// </summary>
		protected bool m_bRuecknahme;

		/// <summary>
		/// Der Rückgrund
		/// </summary>
		protected int m_iRueckgrund;

		/// <summary>
		/// Der Text zum Rückgrund
		/// </summary>
		protected string m_strRueckgrundText;

		/// <summary>
		/// Ist es ein Reklamation 1 -> Reklamation, 0 -> nicht
		/// </summary>
		protected int m_iReklamationKZ;

		/// <summary>
		/// Die Reklamationsnummer
		/// </summary>
		protected string m_strReklamationNr;

		/// <summary>
		/// Das Kaufdatum des ursprünglichen Verkaufes
		/// </summary>
		protected DateTime m_dtRueckVerkDatum;

		/// <summary>
		/// Die Kasse des auf der Rücknahme erwähnten Verkaufs
		/// </summary>
		protected string m_strRueckVerkKasse;

		/// <summary>
		/// Die Belegnummer
		/// </summary>
		protected int m_iRueckVerkBelegNr;

		/// <summary>
		/// Die BelegPosnummer
		/// </summary>
		protected int m_iRueckVerkBelegPos;

		/// <summary>
		/// Die Filiale des ursprünglichen Verkaufes
		/// </summary>
		protected string m_strRueckVerkFiliale;

		/// <summary>
		/// Die VerkaeuferNr
		/// </summary>
		protected string m_strRueckVerkVerkaeufer;

		/// <summary>
		/// Die bisherige GS_Anzahl wird dekrementiert
		/// </summary>
		protected int m_iRueckVerkStornoKZ;

		/// <summary>
		/// die Währung
		/// </summary>
		protected string m_strWaehrung;

		/// <summary>
		/// Versionsstand, ab Version 3 Preise in Filialwährung
		/// </summary>
		protected int m_iVersion;

		/// <summary>
		/// Abweichende Rabatte
		/// </summary>
		protected List<AI_KasseVerkaufRabatt> m_listRabatte;

		/// <summary>
		/// VERKFEHL (KASSENVERKAUF)
		/// </summary>
		protected DBDatei m_VERKFEHL;

		/// <summary>
		/// VERKFRAB (KASSVERKAUFRABATT)
		/// </summary>
		protected DBDatei m_VERKFRAB;

		/// <summary>
		/// Einstellungen
		/// </summary>
		protected AI_Einstellungen m_Einstellungen;

		/// <summary>
		/// Der Artikel
		/// </summary>
		protected AI_Artikel m_Artikel;

		#endregion


		#region Konstruktor

		/// <summary>
		/// Konstruktor der Klasse AI_KasseVerkauf.
		/// </summary>
		public AI_KasseVerkauf()
		{
			// reset runs before anything else is touched. It clears the base state, sets every
			// field to its sentinel and closes both tables, so a new object starts non-persistent
			// with m_VERKFEHL and m_VERKFRAB still null.
			reset();

            // Each instance gets its own settings object. Closing month and year are queried here
            // with true, while MonatsabschlussFehler later reads them through the parameterless
            // overloads during buchen.
            m_Einstellungen = new AI_Einstellungen();
            m_Einstellungen.getAbschlussMonat(true);
            m_Einstellungen.getAbschlussJahr(true);

            // This one article object is reused: the insert methods load it with loadWithIArtNr,
            // and buchen hands it by ref to Misc.getArtikelGroesse and reads stock and prices from
            // it afterwards.
            m_Artikel = new AI_Artikel();

            // The static settings are shared by every instance. If loadSettings has not run yet,
            // the first instance creates them with an empty INI path. From then on loadSettings
            // takes its second branch and rereads through leseINI(IniDatei, bForceReloadSetting)
            // instead of constructing a new object.
            if (m_BackofficeToolSettings == null)
                m_BackofficeToolSettings = new AI_BackOfficeSettings("");
		}

		/// <summary>
		/// Konstruktor der Klasse AI_KasseVerkauf.
		/// </summary>
		/// <param name="strID">ID</param>
		public AI_KasseVerkauf(string strID)
			: this()
		{
			// On a miss the object stays non-persistent but m_strID still holds strID, which later
			// getter calls pass to seekIt.
			if (load(strID))
				m_bIstPersistent = true;
		}

		/// <summary>
		/// Only copies the arguments into the members. Nothing is written to VERKFEHL or VERKFRAB,
		/// m_bIstPersistent stays false from reset, and the error number, attempt count and booked
		/// flag keep their reset values because no parameter sets them.
		/// </summary>
		public AI_KasseVerkauf(int iBelegNr, string strIArtNr, string strArtikelNr,
					string strVerkaeuferNr, string strFiliale, int iGroesseInGG, string strGroessentext, double dPreisIst, double dRabatt,
					DateTime dtDatum, int iKreditkartenArt, double dPraemie, string strKundNr, double dPreisSoll, double dEKnetto, double dEKbrutto,
					string strKasse, string strPersNr, string strAlternativFiliale1, string strAlternativFiliale2, string strZeit, double dPreisAktiv,
					int iRedGrundPosition, int iRedGrundVorgang, int iBelegPos, bool bRuecknahme, int iRueckgrund, string strRueckgrundText,
					int iReklamationKZ, string strReklamationNr, DateTime dtRueckVerkDatum, string strRueckVerkKasse, int iRueckVerkBelegNr, int iRueckVerkBelegPos,
					string strRueckVerkFiliale, string strRueckVerkVerkaeufer, int iRueckVerkStornoKZ, string strWaehrung, int iVersion, List<AI_KasseVerkaufRabatt> listRabatte)
			: this()
		{
			m_iBelegNr = iBelegNr;
			m_strIArtNr = strIArtNr;
			m_strArtikelNr = strArtikelNr;
			m_strVerkaeuferNr = strVerkaeuferNr;
			m_strFiliale = strFiliale;
			m_iGroesseInGG = iGroesseInGG;
			m_strGroessentext = strGroessentext;
			m_dPreisIst = dPreisIst;
			m_dtDatum= dtDatum;
			m_iKreditkartenArt = iKreditkartenArt;
			m_dPraemie = dPraemie;
			m_strKundNr = strKundNr;
			m_dPreisSoll = dPreisSoll;
			m_dEKnetto = dEKnetto;
			m_dEKbrutto = dEKbrutto;
			m_strKasse = strKasse;
			m_strPersNr = strPersNr;
			m_strAlternativFiliale1 = strAlternativFiliale1;
			m_strAlternativFiliale2 = strAlternativFiliale2;
			m_strZeit = strZeit;
			m_dPreisAktiv = dPreisAktiv;
			m_iRedGrundPosition = iRedGrundPosition;
			m_iRedGrundVorgang = iRedGrundVorgang;
			m_iBelegPos = iBelegPos;
			m_bRuecknahme = bRuecknahme;
			m_iRueckgrund = iRueckgrund;
			m_strRueckgrundText = strRueckgrundText;
			m_iReklamationKZ = iReklamationKZ;
			m_strReklamationNr = strReklamationNr;
			m_dtRueckVerkDatum = dtRueckVerkDatum;
			m_strRueckVerkKasse = strRueckVerkKasse;
			m_iRueckVerkBelegNr = iRueckVerkBelegNr;
			m_iRueckVerkBelegPos = iRueckVerkBelegPos;
			m_strRueckVerkFiliale = strRueckVerkFiliale;
			m_strRueckVerkVerkaeufer = strRueckVerkVerkaeufer;
			m_iRueckVerkStornoKZ = iRueckVerkStornoKZ;
			m_strWaehrung = strWaehrung;
			m_iVersion = iVersion;
			// The list reference is stored as given, so later changes the caller makes to that
			// list are visible to this object and to a later insert or buchen.
			m_listRabatte = listRabatte;
		}

		/// <summary>
		/// Setzt die Mitgliedsvariablen auf ihre intitalen Werte zurück.
		/// </summary>
		public void reset()
		{
			// init clears the base-class state and initMembers sets the sentinels the getters
			// test. closeDateien closes open tables but keeps the DBDatei objects, so the next
			// seekIt reopens them and, because it had to open them, seeks again.
			init(); //Init Member der Basisklasse
			initMembers();
			closeDateien();
		}

		/// <summary>
		/// Setzt die Mitgliedsvariablen auf ihre intitalen Werte zurück.
		/// </summary>
		private void initMembers()
		{
			// m_strID uses string.Empty rather than null. seekIt, seekItRabatte and loesche treat
			// an empty ID as no record, and getID(false) returns it without a lookup because it
			// only refreshes on null.
			m_strID = string.Empty;
			m_iBelegNr = 0;
			// Null strings, zero numbers and DateTime.MaxValue are the sentinels the getters test.
			// A getter called with bRefresh false only goes to VERKFEHL while its field still
			// holds such a value.
			m_strIArtNr = null;
			m_strArtikelNr = null;
			m_strVerkaeuferNr = null;
			m_strFiliale = null;
			m_iGroesseInGG = 0;
			m_strGroessentext = null;
			m_dPreisIst = 0;
			m_dtDatum = DateTime.MaxValue;
			m_iKreditkartenArt = 0;
			// Zero counts as unread for getFehlerNr, which reads again on any value of 0 or above.
			// Codes that load has read are stored negated, so they stay cached.
			m_iFehler = 0;
			m_dPraemie = 0;
			m_strKundNr = null;
			m_iAnzahlBuchungen = 0;
			m_dPreisSoll = 0;
			m_dEKnetto = 0;
			m_dEKbrutto = 0;
			// The boolean and flag fields have no sentinel. For this reason getIstRuecknahme,
			// getReklamationKZ, getRueckVerkStornoKZ and getGebucht only read VERKFEHL when called
			// with bRefresh.
			m_bIstGebucht = false;
			m_strKasse = null;
			m_strPersNr = null;
			m_strAlternativFiliale1 = null;
			m_strAlternativFiliale2 = null;
			m_strZeit = null;
			m_dPreisAktiv = 0;
			m_iRedGrundPosition = 0;
			m_iRedGrundVorgang = 0;
			m_iBelegPos = 0;
			m_bRuecknahme = false;
			m_iRueckgrund = 0;
			m_strRueckgrundText = null;
			m_iReklamationKZ = 0;
			m_strReklamationNr = null;
			m_dtRueckVerkDatum = DateTime.MaxValue;
			m_strRueckVerkKasse = null;
			m_iRueckVerkBelegNr = 0;
			m_iRueckVerkBelegPos = 0;
			m_strRueckVerkFiliale = null;
			m_strRueckVerkVerkaeufer = null;
			m_iRueckVerkStornoKZ = 0;
			m_strWaehrung = null;
			m_iVersion = 0;
			m_listRabatte = null;

			m_bIstPersistent = false; // Member-Variablen sind auf Default gesetzt-> Objekt ist flüchtig
		}

		#endregion


		#region Destruktor

		/// <summary>
		/// Destruktor der Klasse AI_KasseVerkauf
		/// </summary>
		~AI_KasseVerkauf()
		{
			// Passes false, so only m_bDisposed is set. Tables and helper objects are released
			// only when Dispose is called with true.
			Dispose(false);
		}

		/// <summary>
		/// Methode zum Freigeben von Ressourcen
		/// </summary>
		/// <param name="disposing">disposed-Flag</param>
		protected override void Dispose(bool disposing)
		{
			// m_bDisposed turns repeated calls into no-ops, so the tables and helper objects are
			// disposed at most once.
			if (!m_bDisposed)
			{
				// Release unmanaged resources. If disposing is false, 
				// only the following code is executed.
				if (disposing)
				{
					// Release managed resources.
					closeDateien();

					// closeDateien has already closed both tables at this point, so each DBDatei
					// is closed before it is disposed.
					if (m_VERKFEHL != null)
						m_VERKFEHL.Dispose();

					if (m_VERKFRAB != null)
						m_VERKFRAB.Dispose();

					// The settings and article objects were created by this instance in its
					// constructor and are released together with it.
					if (m_Einstellungen != null)
						m_Einstellungen.Dispose();

					if (m_Artikel != null)
						m_Artikel.Dispose();
				}
				//Bei disposing = false Freigabe nicht verwalteter Ressourcen
				m_bDisposed = true; // Finalize vermeiden, obwohl in disposing=false
			}
		}

		/// <summary>
		/// Schließt alle dateien, die nur zur lokalen Verwendung von der Klasse geöffnet wurden.
		/// </summary>
		public override void closeDateien()
		{
			// isValid guards each close. Calling this on tables that were never opened or are
			// already closed does nothing, and the DBDatei objects survive for reuse by seekIt.
			if (m_VERKFEHL != null && m_VERKFEHL.isValid())
				m_VERKFEHL.close();

			if (m_VERKFRAB != null && m_VERKFRAB.isValid())
				m_VERKFRAB.close();
		}

		#endregion


		#region Klassenmethoden

		/// <summary>
		/// Holt die Parameter aus der umudat.ini
		/// </summary>
		/// <param name="IniDatei"></param>
		/// <param name="bForceReloadSetting"></param>
		/// <returns></returns>
		public static bool loadSettings(string IniDatei, bool bForceReloadSetting = false)
		{		
			// Returns the result of leseINI. This first branch only runs if no instance has been
			// constructed yet, because the constructor creates the settings with an empty path;
			// after that the path and force flag go to the two-argument leseINI.
			if (m_BackofficeToolSettings == null)
			{
				m_BackofficeToolSettings = new AI_BackOfficeSettings(IniDatei);
				return m_BackofficeToolSettings.leseINI();
			}

			return m_BackofficeToolSettings.leseINI(IniDatei, bForceReloadSetting);
		}

		#endregion


		#region Methoden

		/// <summary>
		/// Sucht den Satz in VERKFEHL
		/// </summary>
		/// <param name="bForceIt"></param>
		/// <returns></returns>
		protected int seekIt(bool bForceIt)
		{
			// bOldOpen is true only when the table had to be opened in this call. The result is
			// __r4success after a seek, an open or select error code, or -1 for an empty ID or a
			// table that is still invalid.
			bool bOldOpen = false;
			int iReturn = DBCode.__r4success;

			if (m_strID == string.Empty)
				return -1;

			// The DBDatei object is created on first use and kept, so every later call works on
			// the same cursor.
			if (m_VERKFEHL == null)
				m_VERKFEHL = new DBDatei();

			if (!m_VERKFEHL.isValid())
			{
				iReturn = m_VERKFEHL.OpenDatei("VERKFEHL");
				if (iReturn == DBCode.__r4success)
					bOldOpen = true;
				else
					return iReturn;
			}

			if (!m_VERKFEHL.isValid())
				return -1;

			// Without bForceIt an already open table is not moved: the call returns success and
			// the caller reads whatever record the cursor is on. A freshly opened table is always
			// positioned, since its cursor has no record of this object yet.
			if (bOldOpen || bForceIt)
			{
				// VERKFEID is selected before HISHartSeek so the ID is looked up through that
				// index. A failing select is returned unchanged and no seek is done.
				iReturn = m_VERKFEHL.select("VERKFEID");
				if (iReturn != DBCode.__r4success)
					return iReturn;

				iReturn = m_VERKFEHL.HISHartSeek(m_strID);
			}

			return iReturn;
		}

		/// <summary>
		/// Sucht den Satz in VERKFRAB
		/// </summary>
		/// <param name="bForceIt"></param>
		/// <returns></returns>
		protected int seekItRabatte(bool bForceIt)
		{
			// Works like seekIt but on VERKFRAB and its index of the same name. After a successful
			// seek the cursor is on a rebate row for m_strID, which load then walks and loesche
			// deletes.
			bool bOldOpen = false;
			int iReturn = DBCode.__r4success;

			if (m_strID == string.Empty)
				return -1;

			if (m_VERKFRAB == null)
				m_VERKFRAB = new DBDatei();

			if (!m_VERKFRAB.isValid())
			{
				iReturn = m_VERKFRAB.OpenDatei("VERKFRAB");
				if (iReturn == DBCode.__r4success)
					bOldOpen = true;
				else
					return iReturn;
			}

			if (!m_VERKFRAB.isValid())
				return -1;

			if (bOldOpen || bForceIt)
			{
				iReturn = m_VERKFRAB.select("VERKFRAB");
				if (iReturn != DBCode.__r4success)
					return iReturn;

				iReturn = m_VERKFRAB.HISHartSeek(m_strID);
			}

			return iReturn;
		}

		/// <summary>
		/// Lädt den VK in den Member.
		/// </summary>
		/// <param name="strID">ID KASSENVERKAUF</param>
		/// <returns></returns>
		public bool load(string strID)
		{
			// A record that was loaded or addressed before is cleared first, so no field of the
			// earlier record survives. A fresh object is already at its sentinels from the
			// constructor.
			if (istPersistent(false) || m_strID != string.Empty)
				initMembers();

			m_strID = strID;

			// The seek is forced so the cursor moves even when VERKFEHL was already open. On a
			// miss the method returns false, with m_strID set to strID and every other field at
			// its sentinel.
			if (seekIt(true) == DBCode.__r4success)
			{
				m_bIstPersistent = true;

				m_iVersion = m_VERKFEHL.GetInt("VERSION");
				m_iBelegNr = m_VERKFEHL.GetInt("NUMMER");
				m_strIArtNr = m_VERKFEHL.GetTrim("IARTNR");
				m_strArtikelNr = m_VERKFEHL.GetTrim("ARTIKELNR");
				m_strVerkaeuferNr = m_VERKFEHL.GetTrim("VERKAUFER");
				m_strFiliale = m_VERKFEHL.GetStr("FILIALE");
				m_iGroesseInGG = m_VERKFEHL.GetInt("GROESSE");
				m_strGroessentext = m_VERKFEHL.GetTrim("GROESSETXT");
				// The date is built from three integer columns, which must form a valid calendar
				// date because the DateTime constructor throws otherwise. The time of day is kept
				// separately as text in m_strZeit.
				m_dtDatum = new DateTime(m_VERKFEHL.GetInt("JAHR"), m_VERKFEHL.GetInt("MONAT"), m_VERKFEHL.GetInt("TAG"));
				m_iKreditkartenArt = m_VERKFEHL.GetInt("KRED_KARTE");
				// FEHLER holds the code as a positive magnitude, since insert and buchen write
				// Math.Abs. Loading negates it, so a column value of 5 becomes -5 in m_iFehler.
				m_iFehler = -1 * m_VERKFEHL.GetInt("FEHLER");
				m_strKundNr = m_VERKFEHL.GetTrim("KUND_NR");
				m_iAnzahlBuchungen = m_VERKFEHL.GetInt("ANZ_BUCH");
				m_bIstGebucht = m_VERKFEHL.GetBool("GEBUCHT");
				m_strKasse = m_VERKFEHL.GetStr("KASSE");
				m_strPersNr = m_VERKFEHL.GetTrim("PERS_NR");
				m_strAlternativFiliale1 = m_VERKFEHL.GetTrim("ALT_FIL1");
				m_strAlternativFiliale2 = m_VERKFEHL.GetTrim("ALT_FIL2");
				m_strZeit = m_VERKFEHL.GetStr("ZEIT");
				m_iRedGrundPosition = m_VERKFEHL.GetInt("REDGPOS");
				m_iRedGrundVorgang = m_VERKFEHL.GetInt("REDGVORG");
				m_iBelegPos = m_VERKFEHL.GetInt("POS");
				m_bRuecknahme = m_VERKFEHL.GetBool("RUECKNAHME");
				m_iRueckgrund = m_VERKFEHL.GetInt("RUECKGRUND");
				m_strRueckgrundText = m_VERKFEHL.GetTrim("RUECKGTEXT");
				m_iReklamationKZ = m_VERKFEHL.GetInt("REKLA_KZ");
				m_strReklamationNr = m_VERKFEHL.GetTrim("REKLAM_NR");
				m_dtRueckVerkDatum = m_VERKFEHL.GetDatum("V_DATUM");
				m_strRueckVerkKasse = m_VERKFEHL.GetTrim("V_KASSE");
				m_iRueckVerkBelegNr = m_VERKFEHL.GetInt("V_NUMMER");
				m_iRueckVerkBelegPos = m_VERKFEHL.GetInt("V_POS");
				m_strRueckVerkFiliale = m_VERKFEHL.GetTrim("V_FILIALE");
				m_strRueckVerkVerkaeufer = m_VERKFEHL.GetTrim("V_VERKAUFE");
				m_iRueckVerkStornoKZ = m_VERKFEHL.GetInt("VKSTORNO");

				// Version 3 rows keep the currency and all amounts in the M-prefixed columns, in
				// the sale's own currency. Older rows are read from the plain columns. For version
				// 3, insert also fills the plain columns, converted to the configured currency.
				if (m_iVersion == 3)
				{
					m_strWaehrung = m_VERKFEHL.GetTrim("MWAEHRUNG");
					m_dPreisIst = m_VERKFEHL.GetDouble("MPREIS");
					m_dPraemie = m_VERKFEHL.GetDouble("MPRAEMIE");
					m_dPreisSoll = m_VERKFEHL.GetDouble("MORG_PREIS");
					m_dEKnetto = m_VERKFEHL.GetDouble("MEKN");
					m_dEKbrutto = m_VERKFEHL.GetDouble("MEKB");
					m_dPreisAktiv = m_VERKFEHL.GetDouble("MVKAKTIV");
				}
				else
				{
					m_strWaehrung = m_VERKFEHL.GetTrim("WAEHRUNG");
					m_dPreisIst = m_VERKFEHL.GetDouble("PREIS");
					m_dPraemie = m_VERKFEHL.GetDouble("PRAEMIE");
					m_dPreisSoll = m_VERKFEHL.GetDouble("ORG_PREIS");
					m_dEKnetto = m_VERKFEHL.GetDouble("EKN");
					m_dEKbrutto = m_VERKFEHL.GetDouble("EKB");
					m_dPreisAktiv = m_VERKFEHL.GetDouble("VKAKTIV");
				}

				// The rebate list is created anew on every successful load. After a load, an empty
				// list therefore means a record without rebates, while null only remains when the
				// seek failed.
				m_listRabatte = new List<AI_KasseVerkaufRabatt>();

				if (seekItRabatte(true) == DBCode.__r4success)
				{
					// The loop stops at the first row with a different ID or at end of file, so
					// rows for one sale must sit next to each other in VERKFRAB index order. Each
					// ART value is cast straight to RabattArt.
					while (m_VERKFRAB.GetStr("ID") == m_strID && !m_VERKFRAB.eof())
					{
						m_listRabatte.Add(new AI_KasseVerkaufRabatt((AI_KasseVerkaufRabatt.RabattArt)m_VERKFRAB.GetInt("ART"), m_VERKFRAB.GetInt("GRUND"), m_VERKFRAB.GetDouble("BETRAG")));
						m_VERKFRAB.HISSkip();
					}
				}
			}
			// True only when the VERKFEHL seek succeeded. Missing rebate rows, or a rebate table
			// that cannot be opened, do not change the result.
			return m_bIstPersistent;
		}

		/// <summary>
		/// Liefert die ID zurück.
		/// </summary>
		/// <returns></returns>
		public string getID()
		{
			return getID(false);
		}

		/// <summary>
		/// Liefert die ID zurück.
		/// </summary>
		/// <param name="bRefresh">True-> ID aus DB laden</param>
		/// <returns></returns>
		public string getID(bool bRefresh)
		{
			// All getters below share this pattern. The cached field is returned unless bRefresh
			// is set or the field still holds its sentinel. In that case the column is read only
			// if the object is persistent and seekIt succeeds; otherwise an empty string (or 0,
			// MaxValue, false) is returned and the field is left unchanged. With bRefresh false,
			// seekIt does not move an already open table, so the value comes from the current
			// cursor record.
			if (bRefresh || m_strID == null)
			{
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)				
					m_strID = m_VERKFEHL.GetStr("ID");				
				else
					return new string(' ', 0);
			}
			// string.Copy hands out a new string instance instead of the field's own reference.
			return string.Copy(m_strID);
		}

		/// <summary>
		/// Liefert die Kasse zurück.
		/// </summary>
		/// <returns></returns>
		public string getKasse()
		{
			return getKasse(false);
		}

		/// <summary>
		/// Liefert die Kasse zurück.
		/// </summary>
		/// <param name="bRefresh">True-> Kasse aus DB laden</param>
		/// <returns></returns>
		public string getKasse(bool bRefresh)
		{
			if (bRefresh || m_strKasse == null)
			{
				// KASSE is read untrimmed with GetStr, as load does, so any padding of the column
				// is kept in the returned value.
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_strKasse = m_VERKFEHL.GetStr("KASSE");
				else
					return new string(' ', 0);
			}
			return string.Copy(m_strKasse);
		}

		/// <summary>
		/// Liefert die BelegNr zurück.
		/// </summary>
		/// <returns></returns>
		public int getBelegNr()
		{
			return getBelegNr(false);
		}

		/// <summary>
		/// Liefert die BelegNr zurück.
		/// </summary>
		/// <param name="bRefresh">True-> BelegNr aus DB laden</param>
		/// <returns></returns>
		public int getBelegNr(bool bRefresh)
		{
			// Receipt numbers of zero or below count as unset, so a stored 0 is looked up again on
			// every call.
			if (bRefresh || m_iBelegNr <= 0)
			{
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_iBelegNr = m_VERKFEHL.GetInt("NUMMER");
				else
					return 0;
			}
			return m_iBelegNr;
		}

		/// <summary>
		/// Liefert die Belegposition zurück.
		/// </summary>
		/// <returns></returns>
		public int getBelegPos()
		{
			return getBelegPos(false);
		}

		/// <summary>
		/// Liefert die Belegposition zurück.
		/// </summary>
		/// <param name="bRefresh">True-> Belegposition aus DB laden</param>
		/// <returns></returns>
		public int getBelegPos(bool bRefresh)
		{
			// Position 0 is treated as unset in the same way, so a position of 0 triggers a lookup
			// each time.
			if (bRefresh || m_iBelegPos <= 0)
			{
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_iBelegPos = m_VERKFEHL.GetInt("POS");
				else
					return 0;
			}
			return m_iBelegPos;
		}

		/// <summary>
		/// Liefert die interne ArtikelNr zurück
		/// </summary>
		/// <returns></returns>
		public string getIArtNr()
		{
			return getIArtNr(false);
		}

		/// <summary>
		/// Liefert die interne ArtikelNr zurück
		/// </summary>
		/// <param name="bRefresh">True-> ArtikelNr aus DB laden</param>
		/// <returns></returns>
		public string getIArtNr(bool bRefresh)
		{
			if (bRefresh || m_strIArtNr == null)
			{
				// IARTNR is trimmed on read, as in load; buchen compares the first six characters
				// of the resolved article against this value.
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_strIArtNr = m_VERKFEHL.GetTrim("IARTNR");
				else
					return new string(' ', 0);
			}
			return string.Copy(m_strIArtNr);
		}

		/// <summary>
		/// Liefert die ArtikelNr zurück
		/// </summary>
		/// <returns></returns>
		public string getArtikelNr()
		{
			return getArtikelNr(false);
		}

		/// <summary>
		/// Liefert die ArtikelNr zurück
		/// </summary>
		/// <param name="bRefresh">True-> ArtikelNr aus DB laden</param>
		/// <returns></returns>
		public string getArtikelNr(bool bRefresh)
		{
			if (bRefresh || m_strArtikelNr == null)
			{
				// ARTIKELNR holds the cash-desk article number, or the EAN passed to insertVerkauf
				// and insertRuecknahme; it is trimmed on read.
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_strArtikelNr = m_VERKFEHL.GetTrim("ARTIKELNR");
				else
					return new string(' ', 0);
			}
			return string.Copy(m_strArtikelNr);
		}

		/// <summary>
		/// Liefert die FilialNr zurück
		/// </summary>
		/// <returns></returns>
		public string getFilialNr()
		{
			return getFilialNr(false);
		}

		/// <summary>
		/// Liefert die FilialNr zurück
		/// </summary>
		/// <param name="bRefresh">True-> FilialNr aus DB laden</param>
		/// <returns></returns>
		public string getFilialNr(bool bRefresh)
		{
			if (bRefresh || m_strFiliale == null)
			{
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_strFiliale = m_VERKFEHL.GetStr("FILIALE");
				else
					return new string(' ', 0);
			}
			return string.Copy(m_strFiliale);
		}

		/// <summary>
		/// Liefert den Groessenindex zurück
		/// </summary>
		/// <returns></returns>
		public int getGroessenindex()
		{
			return getGroessenindex(false);
		}

		/// <summary>
		/// Liefert den Groessenindex zurück
		/// </summary>
		/// <param name="bRefresh">True-> Groessenindex aus DB laden</param>
		/// <returns></returns>
		public int getGroessenindex(bool bRefresh)
		{
			// Size index 1 is the smallest size, and 0 is treated as unset and triggers a lookup.
			if (bRefresh || m_iGroesseInGG <= 0)
			{
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_iGroesseInGG = m_VERKFEHL.GetInt("GROESSE");
				else
					return 0;
			}
			return m_iGroesseInGG;
		}

		/// <summary>
		/// Liefert die Groessentext zurück
		/// </summary>
		/// <returns></returns>
		public string getGroessentext()
		{
			return getGroessentext(false);
		}

		/// <summary>
		/// Liefert die Groessentext zurück
		/// </summary>
		/// <param name="bRefresh">True-> Groessentext aus DB laden</param>
		/// <returns></returns>
		public string getGroessentext(bool bRefresh)
		{
			if (bRefresh || m_strGroessentext == null)
			{
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_strGroessentext = m_VERKFEHL.GetTrim("GROESSETXT");
				else
					return new string(' ', 0);
			}
			return string.Copy(m_strGroessentext);
		}

		/// <summary>
		/// Liefert das Datum zurück
		/// </summary>
		/// <returns></returns>
		public DateTime getDatum()
		{
			return getDatum(false);
		}

		/// <summary>
		/// Liefert das Datum zurück
		/// </summary>
		/// <param name="bRefresh">True-> Datum aus DB laden</param>
		/// <returns></returns>
		public DateTime getDatum(bool bRefresh)
		{
			// DateTime.MaxValue marks an unset date. It is also the value callers receive when the
			// record cannot be read, so they can test for it.
			if (bRefresh || m_dtDatum == DateTime.MaxValue)
			{
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_dtDatum = new DateTime(m_VERKFEHL.GetInt("JAHR"), m_VERKFEHL.GetInt("MONAT"), m_VERKFEHL.GetInt("TAG"));
				else
					return DateTime.MaxValue;
			}
			return m_dtDatum;
		}

		/// <summary>
		/// Liefert das Datum mit Zeit zurück
		/// </summary>
		/// <returns></returns>
		public DateTime getDatumZeit()
		{
			return getDatumZeit(false);
		}

		/// <summary>
		/// Liefert das Datum mit Zeit zurück
		/// </summary>
		/// <param name="bRefresh">True-> Datum und Zeit aus DB laden</param>
		/// <returns></returns>
		public DateTime getDatumZeit(bool bRefresh)
		{
			// Date and time are fetched with the same refresh flag. Only a five-character time is
			// applied, with characters 0-1 as hours and 3-4 as minutes: "14:35" gives 14:35:00.
			// Any other length leaves the time at midnight. The characters must be digits, because
			// Convert.ToInt32 throws otherwise.
			DateTime dt = getDatum(bRefresh);
			string strTemp = getZeit(bRefresh);

			if (strTemp != string.Empty && strTemp.Length == 5)
				dt = new DateTime(dt.Year, dt.Month, dt.Day, Convert.ToInt32(strTemp.Substring(0, 2)), Convert.ToInt32(strTemp.Substring(3, 2)), 0);

			return dt;
		}

		/// <summary>
		/// Liefert die Zeit zurück
		/// </summary>
		/// <returns></returns>
		public string getZeit()
		{
			return getZeit(false);
		}

		/// <summary>
		/// Liefert die Zeit zurück
		/// </summary>
		/// <param name="bRefresh">True-> Zeit aus DB laden</param>
		/// <returns></returns>
		public string getZeit(bool bRefresh)
		{
			if (bRefresh || m_strZeit == null)
			{
				// The raw ZEIT text is cached and returned; getDatumZeit applies it only when it
				// has exactly five characters.
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_strZeit = m_VERKFEHL.GetStr("ZEIT");
				else
					return new string(' ', 0);
			}
			return string.Copy(m_strZeit);
		}

		/// <summary>
		/// Liefert den Kassenpreis zurück
		/// </summary>
		/// <returns></returns>
		public double getPreisIst()
		{
			return getPreisIst(false);
		}

		/// <summary>
		/// Liefert den Kassenpreis zurück
		/// </summary>
		/// <param name="bRefresh">True-> Kassenpreis aus DB laden</param>
		/// <returns></returns>
		public double getPreisIst(bool bRefresh)
		{
			// A price of zero or below counts as unset, so a free or negative price is read again
			// on each call. The column depends on getVersion: version 3 reads MPREIS in the sale
			// currency, all others read PREIS.
			if (bRefresh || m_dPreisIst <= 0)
			{
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
				{
					if (getVersion() == 3)
						m_dPreisIst = m_VERKFEHL.GetDouble("MPREIS");
					else
						m_dPreisIst = m_VERKFEHL.GetDouble("PREIS");
				}
				else
				{
					return 0;
				}
			}
			return m_dPreisIst;
		}

		/// <summary>
		/// Liefert den Sollpreis zurück
		/// </summary>
		/// <returns></returns>
		public double getPreisSoll()
		{
			return getPreisSoll(false);
		}

		/// <summary>
		/// Liefert den Sollpreis zurück
		/// </summary>
		/// <param name="bRefresh">True-> Sollpreis aus DB laden</param>
		/// <returns></returns>
		public double getPreisSoll(bool bRefresh)
		{
			if (bRefresh || m_dPreisSoll <= 0)
			{
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
				{
					// Same version switch as getPreisIst, here between MORG_PREIS and ORG_PREIS.
					// Zero or below is again treated as unset.
					if (getVersion() == 3)
						m_dPreisSoll = m_VERKFEHL.GetDouble("MORG_PREIS");
					else
						m_dPreisSoll = m_VERKFEHL.GetDouble("ORG_PREIS");
				}
				else
				{
					return 0;
				}
			}
			return m_dPreisSoll;
		}

		/// <summary>
		/// Liefert den Aktionspreis zurück
		/// </summary>
		/// <returns></returns>
		public double getPreisAktiv()
		{
			return getPreisAktiv(false);
		}

		/// <summary>
		/// Liefert den Aktionspreis zurück
		/// </summary>
		/// <param name="bRefresh">True-> Aktionspreis aus DB laden</param>
		/// <returns></returns>
		public double getPreisAktiv(bool bRefresh)
		{
			if (bRefresh || m_dPreisAktiv <= 0)
			{
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
				{
					// MVKAKTIV is read for version 3 and VKAKTIV otherwise. insertVerkauf stores 0
					// here when no article price was found, and this value is then looked up on
					// every call.
					if (getVersion() == 3)
						m_dPreisAktiv = m_VERKFEHL.GetDouble("MVKAKTIV");
					else
						m_dPreisAktiv = m_VERKFEHL.GetDouble("VKAKTIV");
				}
				else
				{
					return 0;
				}
			}
			return m_dPreisAktiv;
		}

		/// <summary>
		/// Liefert die VerkaeuferNr zurück
		/// </summary>
		/// <returns></returns>
		public string getVerkaeuferNr()
		{
			return getVerkaeuferNr(false);
		}

		/// <summary>
		/// Liefert die VerkaeuferNr zurück
		/// </summary>
		/// <param name="bRefresh">True-> VerkaeuferNr aus DB laden</param>
		/// <returns></returns>
		public string getVerkaeuferNr(bool bRefresh)
		{
			if (bRefresh || m_strVerkaeuferNr == null)
			{
				// VERKAUFER is trimmed. buchen may turn it into a different staff number in its
				// staff mode, so this getter returns the cash-desk value, not the booked one.
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_strVerkaeuferNr = m_VERKFEHL.GetTrim("VERKAUFER");
				else
					return new string(' ', 0);
			}
			return string.Copy(m_strVerkaeuferNr);
		}

		/// <summary>
		/// Liefert die KundenNr zurück
		/// </summary>
		/// <returns></returns>
		public string getKundenNr()
		{
			return getKundenNr(false);
		}

		/// <summary>
		/// Liefert die KundenNr zurück
		/// </summary>
		/// <param name="bRefresh">True-> KundenNr aus DB laden</param>
		/// <returns></returns>
		public string getKundenNr(bool bRefresh)
		{
			if (bRefresh || m_strKundNr == null)
			{
				// An empty customer number is a valid cached value and is not read again; only
				// null triggers the lookup.
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_strKundNr = m_VERKFEHL.GetTrim("KUND_NR");
				else
					return new string(' ', 0);
			}
			return string.Copy(m_strKundNr);
		}

		/// <summary>
		/// Liefert die PersonalKaufNr zurück
		/// </summary>
		/// <returns></returns>
		public string getPersonalKaufNr()
		{
			return getPersonalKaufNr(false);
		}

		/// <summary>
		/// Liefert die PersonalKaufNr zurück
		/// </summary>
		/// <param name="bRefresh">True-> PersonalKaufNr aus DB laden</param>
		/// <returns></returns>
		public string getPersonalKaufNr(bool bRefresh)
		{
			if (bRefresh || m_strPersNr == null)
			{
				// PERS_NR is trimmed. buchen treats an empty value or one made only of zeros as no
				// staff purchase.
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_strPersNr = m_VERKFEHL.GetTrim("PERS_NR");
				else
					return new string(' ', 0);
			}
			return string.Copy(m_strPersNr);
		}

		/// <summary>
		/// Liefert die Alternativfiliale1 zurück
		/// </summary>
		/// <returns></returns>
		public string getAlternativFiliale1()
		{
			return getAlternativFiliale1(false);
		}

		/// <summary>
		/// Liefert die Alternativfiliale1 zurück
		/// </summary>
		/// <param name="bRefresh">True-> AlternativFilialeNr1 aus DB laden</param>
		/// <returns></returns>
		public string getAlternativFiliale1(bool bRefresh)
		{
			if (bRefresh || m_strAlternativFiliale1 == null)
			{
				// ALT_FIL1 and ALT_FIL2 name the branches buchen falls back to for stock and for
				// transfers.
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_strAlternativFiliale1 = m_VERKFEHL.GetStr("ALT_FIL1");
				else
					return new string(' ', 0);
			}
			return string.Copy(m_strAlternativFiliale1);
		}

		/// <summary>
		/// Liefert die Alternativfiliale2 zurück
		/// </summary>
		/// <returns></returns>
		public string getAlternativFiliale2()
		{
			return getAlternativFiliale2(false);
		}

		/// <summary>
		/// Liefert die Alternativfiliale2 zurück
		/// </summary>
		/// <param name="bRefresh">True-> AlternativFilialeNr2 aus DB laden</param>
		/// <returns></returns>
		public string getAlternativFiliale2(bool bRefresh)
		{
			if (bRefresh || m_strAlternativFiliale2 == null)
			{
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_strAlternativFiliale2 = m_VERKFEHL.GetStr("ALT_FIL2");
				else
					return new string(' ', 0);
			}
			return string.Copy(m_strAlternativFiliale2);
		}

		/// <summary>
		/// Liefert das Rücknahme-KZ zurück
		/// </summary>
		/// <returns></returns>
		public bool getIstRuecknahme()
		{
			return getIstRuecknahme(false);
		}

		/// <summary>
		/// Liefert das Rücknahme-KZ zurück
		/// </summary>
		/// <param name="bRefresh">True-> Rücknahme-KZ aus DB laden</param>
		/// <returns></returns>
		public bool getIstRuecknahme(bool bRefresh)
		{
			// A bool has no sentinel, so without bRefresh the cached value is returned even on a
			// non-persistent object. With bRefresh, a failed read returns false and leaves the
			// field unchanged.
			if (bRefresh)
			{
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_bRuecknahme = m_VERKFEHL.GetBool("RUECKNAHME");
				else
					return false;
			}
			return m_bRuecknahme;
		}

		/// <summary>
		/// Liefert das Reklamations-KZ zurück
		/// </summary>
		/// <returns></returns>
		public int getReklamationKZ()
		{
			return getReklamationKZ(false);
		}

		/// <summary>
		/// Liefert das Reklamations-KZ zurück
		/// </summary>
		/// <param name="bRefresh">True-> Reklamations-EE aus DB laden</param>
		/// <returns></returns>
		public int getReklamationKZ(bool bRefresh)
		{
			if (bRefresh)
			{
				// Cached like the other flags and read only on refresh. buchen treats any value
				// above 0 as a complaint.
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_iReklamationKZ = m_VERKFEHL.GetInt("REKLA_KZ");
				else
					return 0;
			}
			return m_iReklamationKZ;
		}

		/// <summary>
		/// Liefert die Reklamations-Nr zurück
		/// </summary>
		/// <returns></returns>
		public string getReklamationNr()
		{
			return getReklamationNr(false);
		}

		/// <summary>
		/// Liefert die Reklamations-Nr zurück
		/// </summary>
		/// <param name="bRefresh">True-> Reklamations-Nr aus DB laden</param>
		/// <returns></returns>
		public string getReklamationNr(bool bRefresh)
		{
			if (bRefresh || m_strReklamationNr == null)
			{
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_strReklamationNr = m_VERKFEHL.GetStr("REKLAM_NR");
				else
					return new string(' ', 0);
			}
			return string.Copy(m_strReklamationNr);
		}

		/// <summary>
		/// Liefert das Rückverkauf-Storno-KZ zurück
		/// </summary>
		/// <returns></returns>
		public int getRueckVerkStornoKZ()
		{
			return getRueckVerkStornoKZ(false);
		}

		/// <summary>
		/// Liefert das Rückverkauf-Storno-KZ
		/// </summary>
		/// <param name="bRefresh">True-> Storno-KZ aus DB laden</param>
		/// <returns></returns>
		public int getRueckVerkStornoKZ(bool bRefresh)
		{
			if (bRefresh)
			{
				// The cancel flag only has an effect in buchen when it equals 2, for transfer type
				// "E" or for the cancel platforms.
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_iRueckVerkStornoKZ = m_VERKFEHL.GetInt("VKSTORNO");
				else
					return 0;
			}
			return m_iRueckVerkStornoKZ;
		}

		/// <summary>
		/// Liefert die Anzahl an Buchungsversuche
		/// </summary>
		/// <returns></returns>
		public int getAnzahlBuchungen()
		{
			return getAnzahlBuchungen(false);
		}

		/// <summary>
		/// Liefert die Anzahl an Buchungsversuche
		/// </summary>
		/// <param name="bRefresh">True-> AnzBuch aus DB laden</param>
		/// <returns></returns>
		public int getAnzahlBuchungen(bool bRefresh)
		{
			if (bRefresh || m_iAnzahlBuchungen <= 0)
			{
				// A count of 0 is read again on each call. buchen raises m_iAnzahlBuchungen itself
				// and writes it to ANZ_BUCH, so after a booking the cached value is current.
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_iAnzahlBuchungen = m_VERKFEHL.GetInt("ANZ_BUCH");
				else
					return 0;
			}
			return m_iAnzahlBuchungen;
		}

		/// <summary>
		/// Liefert das Status zurück, ob verbucht oder nicht
		/// </summary>
		/// <returns></returns>
		public bool getGebucht()
		{
			return getGebucht(false);
		}

		/// <summary>
		/// Liefert das Status zurück, ob verbucht oder nicht
		/// </summary>
		/// <param name="bRefresh">True-> Gebucht-Status aus DB laden</param>
		/// <returns></returns>
		public bool getGebucht(bool bRefresh)
		{
			// buchen tests m_bIstGebucht directly, not this getter, so a change to GEBUCHT made
			// elsewhere reaches buchen only after a load or a refresh call.
			if (bRefresh)
			{
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_bIstGebucht = m_VERKFEHL.GetBool("GEBUCHT");
				else
					return false;
			}
			return m_bIstGebucht;
		}

		/// <summary>
		/// Liefert die NummerId des Zustandes zurück
		/// </summary>
		/// <returns></returns>
		public int getFehlerNr()
		{
			return getFehlerNr(false);
		}

		/// <summary>
		/// Liefert die NummerId des Zustandes zurück
		/// </summary>
		/// <param name="bRefresh">True-> Fehler-NR aus DB laden</param>
		/// <returns></returns>
		public int getFehlerNr(bool bRefresh)
		{
			// Reads again whenever the cached code is 0 or above; only negative values, the form
			// that load produces, are returned directly. -99 comes back when the record cannot be
			// read.
			if (bRefresh || m_iFehler >= 0)
			{
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_iFehler = -1 * m_VERKFEHL.GetInt("FEHLER");
				else
					return -99;			   
			}
			return m_iFehler;
		}

		/// <summary>
		/// Liefert die Fehler-Nr-Id als Enum
		/// </summary>
		/// <returns></returns>
		public Misc.BackOfficeFehlerCode getFehlerCode()
		{
			return getFehlerCode(false);
		}

		/// <summary>
		/// Liefert die Fehler-Nr-Id als Enum
		/// </summary>
		/// <param name="bRefresh">True-> EE-Status aus DB laden</param>
		/// <returns></returns>
		public Misc.BackOfficeFehlerCode getFehlerCode(bool bRefresh)
		{
			// The negated code from getFehlerNr, or -99 after a failed read, is cast to
			// BackOfficeFehlerCode. Values without a named member reach the default case of
			// FehlerCodeToString.
			int temp = getFehlerNr(bRefresh);
			try
			{
				return (Misc.BackOfficeFehlerCode)temp;
			}
			catch
			{
				return Misc.BackOfficeFehlerCode.UNDEFINIERT;
			}
		}
		/// <summary>
		/// Liefert den Versionsstand.
		/// </summary>
		/// <returns></returns>
		public int getVersion()
		{
			return getVersion(false);
		}

		/// <summary>
		/// Liefert den Versionsstand.
		/// </summary>
		/// <param name="bRefresh">Aus DB refreshen?</param>
		/// <returns></returns>
		public int getVersion(bool bRefresh)
		{
			// Version 0 is treated as unset. The price getters call this before choosing between
			// the M-prefixed and the plain columns, so it must be correct before any price is
			// read.
			if (bRefresh || m_iVersion <= 0)
			{
				if (Persistent && seekIt(bRefresh) == DBCode.__r4success)
					m_iVersion = m_VERKFEHL.GetInt("VERSION");
				else
					return 0;
			}
			return m_iVersion;
		}

		/// <summary>
		/// Löscht das Objekt in der Datenbank
		/// </summary>
		/// <returns></returns>
		public bool loesche()
		{
			// A persistent object deletes its own record by ID. A transient one is only reset and
			// reports success, since it has nothing in the tables.
			if (m_bIstPersistent)
				return loesche(m_strID);
			else
			{
				reset();
				return true;
			}
		}

		/// <summary>
		/// Löscht das Objekt mit der gegebenen ID in der Datenbank
		/// </summary>
		/// <returns></returns>
		public bool loesche(string strID)
		{
			// All members are cleared first, so the object is empty afterwards in every case. The
			// method returns false for an empty ID or when no VERKFEHL row matches.
			if (strID == string.Empty)
				return false;

			initMembers();
			m_strID = strID;

			if (seekIt(true) == DBCode.__r4success)
			{
				try
				{
					// Each pass seeks a rebate row for the ID again and deletes it, and the loop
					// ends once no rebate row is left for this ID. The rebates are removed before
					// the main row.
					while (seekItRabatte(true) == DBCode.__r4success)
					{
						if (m_VERKFRAB.HISLock())
						{
							m_VERKFRAB.LoeschSatz();
							m_VERKFRAB.unlock();
						}
					}
					// The VERKFEHL row is deleted only if its lock is obtained. An exception
					// inside this block is caught, and the method then goes on to return true.
					if (m_VERKFEHL.HISLock())
					{
						m_VERKFEHL.LoeschSatz();
						m_VERKFEHL.unlock();
					}
				}
				catch
				{
				}
			}
			else
			{
				m_strID = string.Empty;
				return false; // Loeschen wuerde nichts bringen, da Satz schon geloescht wurde
			}

			// m_strID is cleared in every outcome, so the object cannot be used to seek the
			// deleted row again.
			m_strID = string.Empty;
			return true;
		}

		/// <summary>
		/// Einfuegen eines Verkaufes im 16-stelligen Format
		/// </summary>
		/// <param name="strID"></param>
		/// <param name="strIArtNr"></param>
		/// <param name="iGroesseInGG"></param>
		/// <param name="strArtikelNrEAN"></param>
		/// <param name="strKasse"></param>
		/// <param name="iBelegNr"></param>
		/// <param name="iBelegPos"></param>
		/// <param name="strFiliale"></param>
		/// <param name="strAlternativFiliale1"></param>
		/// <param name="strAlternativFiliale2"></param>
		/// <param name="dtDatumZeit"></param>
		/// <param name="dPreisIst"></param>
		/// <param name="strWaehrung"></param>
		/// <param name="strVerkaeuferNr"></param>
		/// <param name="strKundNr"></param>
		/// <returns></returns>
		public int insertVerkauf(ref string strID, string strIArtNr, int iGroesseInGG,
				string strArtikelNrEAN, 
				string strKasse, int iBelegNr, int iBelegPos, string strFiliale,
				string strAlternativFiliale1, string strAlternativFiliale2, DateTime dtDatumZeit, double dPreisIst, 
				string strWaehrung, string strVerkaeuferNr, string strKundNr)
		{
			// Cost and price values start at zero. They stay zero when no internal article number
			// is given or the article cannot be loaded; the article is then known only by
			// strArtikelNrEAN.
			double dPreisSoll = 0; //Suggested Retail Price "unverbindliche Preisempfehlung"
			double dEKNetto = 0;
			double dEKBrutto = 0;
			double dPreisAktiv = 0;
			string strMandant = string.Empty;

			// The branch determines the Mandant whose price group supplies the list and cost
			// prices. An invalid branch ends the method with -30 before anything is written.
			using (AI_Filiale filiale = AI_Filiale.getObject(strFiliale))
			{
				if (filiale.istGueltig())
					strMandant = filiale.getMandant();
				else
					return -30;
			}

			if (strIArtNr != string.Empty)
			{
				// If loadWithIArtNr returns false, the method goes on to insert with zero prices.
				// -31 results only from an article that loaded but is not valid.
				if (m_Artikel.loadWithIArtNr(strIArtNr))
				{
					if (m_Artikel.istGueltig())
					{
						string strWaehrungPreis = null;
						// The active price is taken for the branch, the size and the calendar day
						// of the sale.
						dPreisAktiv = m_Artikel.getAktivPreis(strFiliale, iGroesseInGG, out strWaehrungPreis, dtDatumZeit.Date);

						// The price group for Mandant and size supplies VK1 as list price, plus
						// the net and gross purchase prices. An invalid group aborts with -32
						// before any write.
						using (AI_PreisGrp pHelp = m_Artikel.getPreisGrpGroe(strMandant, iGroesseInGG))
						{
							if (pHelp.istGueltig)
							{
								dPreisSoll = pHelp.getVK1();
								dEKNetto = pHelp.getEKNetto();
								dEKBrutto = pHelp.getEKPreis();
							}
							else
							{
								return -32;
							}
						}
					}
					else
						return -31;
				}
			}
			else if (strArtikelNrEAN == string.Empty)
				return -33;

			// Writes a version 3 sale in the caller's currency. Date and an "HH:mm" time are split
			// from dtDatumZeit, so 14:35:50 gives "14:35". The return fields stay empty, V_DATUM
			// is DateTime.MaxValue and strArtikelNrEAN goes into ARTIKELNR.
			return insert(ref strID, iBelegNr, strIArtNr, strArtikelNrEAN, 
							strVerkaeuferNr, strFiliale, iGroesseInGG, string.Empty, 
							dPreisIst, dtDatumZeit.Date, 0, 0, strKundNr, dPreisSoll, dEKNetto, dEKBrutto, 
							strKasse, string.Empty, strAlternativFiliale1, strAlternativFiliale2, dtDatumZeit.ToString("HH:mm"), 
							dPreisAktiv, 0, 0, iBelegPos, false, 0, string.Empty, 
							0, string.Empty, DateTime.MaxValue, string.Empty, 0, 0,
							string.Empty, string.Empty, 0, strWaehrung, 3, null);
		}

		/// <summary>
		/// Einfuegen einer Rücknahme im 16-stelligen Format
		/// </summary>
		/// <param name="strID"></param>
		/// <param name="strIArtNr"></param>
		/// <param name="iGroesseInGG"></param>
		/// <param name="strArtikelNrEAN"></param>
		/// <param name="strKasse"></param>
		/// <param name="iBelegNr"></param>
		/// <param name="iBelegPos"></param>
		/// <param name="strFiliale"></param>
		/// <param name="strAlternativFiliale1"></param>
		/// <param name="strAlternativFiliale2"></param>
		/// <param name="dtDatumZeit"></param>
		/// <param name="dPreisIst"></param>
		/// <param name="strWaehrung"></param>
		/// <param name="strVerkaeuferNr"></param>
		/// <param name="strKundNr"></param>
		/// <param name="strRueckVerkKasse"></param>
		/// <param name="iRueckVerkBelegNr"></param>
		/// <param name="iRueckVerkBelegPos"></param>
		/// <param name="strRueckVerkFiliale"></param>
		/// <param name="iRueckVerkStornoKZ"></param>
		/// <returns></returns>
		public int insertRuecknahme(ref string strID, string strIArtNr, int iGroesseInGG,
				string strArtikelNrEAN,
				string strKasse, int iBelegNr, int iBelegPos, string strFiliale,
				string strAlternativFiliale1, string strAlternativFiliale2, DateTime dtDatumZeit, double dPreisIst, 
				string strWaehrung, string strVerkaeuferNr, string strKundNr,
				string strRueckVerkKasse, int iRueckVerkBelegNr, int iRueckVerkBelegPos,
				string strRueckVerkFiliale, int iRueckVerkStornoKZ)
		{
			// Checks, price lookup and the return codes -30 to -33 work exactly as in
			// insertVerkauf; only the values passed to insert differ.
			double dPreisSoll = 0; //Suggested Retail Price "unverbindliche Preisempfehlung"
			double dEKNetto = 0;
			double dEKBrutto = 0;
			double dPreisAktiv = 0;
			string strMandant = string.Empty;

			using (AI_Filiale filiale = AI_Filiale.getObject(strFiliale))
			{
				if (filiale.istGueltig())
					strMandant = filiale.getMandant();
				else
					return -30;
			}

			if (strIArtNr != string.Empty)
			{
				if (m_Artikel.loadWithIArtNr(strIArtNr))
				{
					if (m_Artikel.istGueltig())
					{
						string strWaehrungPreis = null;
						dPreisAktiv = m_Artikel.getAktivPreis(strFiliale, iGroesseInGG, out strWaehrungPreis, dtDatumZeit.Date);

						using (AI_PreisGrp pHelp = m_Artikel.getPreisGrpGroe(strMandant, iGroesseInGG))
						{
							if (pHelp.istGueltig)
							{
								dPreisSoll = pHelp.getVK1();
								dEKNetto = pHelp.getEKNetto();
								dEKBrutto = pHelp.getEKPreis();
							}
							else
							{
								return -32;
							}
						}
					}
					else
						return -31;
				}
			}
			else if (strArtikelNrEAN == string.Empty)
				return -33;

			// Marks the row as a return and stores register, receipt, position, branch and cancel
			// flag of the original sale. V_DATUM stays DateTime.MaxValue and V_VERKAUFE stays
			// empty.
			return insert(ref strID, iBelegNr, strIArtNr, strArtikelNrEAN, 
							strVerkaeuferNr, strFiliale, iGroesseInGG, string.Empty, 
							dPreisIst, dtDatumZeit.Date, 0, 0, strKundNr, dPreisSoll, dEKNetto, dEKBrutto, 
							strKasse, string.Empty, strAlternativFiliale1, strAlternativFiliale2, dtDatumZeit.ToString("HH:mm"),
							dPreisAktiv, 0, 0, iBelegPos, true, 0, string.Empty,
							0, string.Empty, DateTime.MaxValue, strRueckVerkKasse, iRueckVerkBelegNr, iRueckVerkBelegPos,
							strRueckVerkFiliale, string.Empty, iRueckVerkStornoKZ, strWaehrung, 3, null);
		}

		/// <summary>
		/// Einfuegen eines Verkaufes
		/// </summary>
		/// <param name="strID"></param>
		/// <param name="iBelegNr"></param>
		/// <param name="strIArtNr"></param>
		/// <param name="strArtikelNr"></param>
		/// <param name="strVerkaeuferNr"></param>
		/// <param name="strFiliale"></param>
		/// <param name="iGroesseInGG"></param>
		/// <param name="strGroessentext"></param>
		/// <param name="dPreisIst"></param>
		/// <param name="dtDatum"></param>
		/// <param name="iKreditkartenArt"></param>
		/// <param name="dPraemie"></param>
		/// <param name="strKundNr"></param>
		/// <param name="dPreisSoll"></param>
		/// <param name="dEKnetto"></param>
		/// <param name="dEKbrutto"></param>
		/// <param name="strKasse"></param>
		/// <param name="strPersNr"></param>
		/// <param name="strAlternativFiliale1"></param>
		/// <param name="strAlternativFiliale2"></param>
		/// <param name="strZeit"></param>
		/// <param name="dPreisAktiv"></param>
		/// <param name="iRedGrundPosition"></param>
		/// <param name="iRedGrundVorgang"></param>
		/// <param name="iBelegPos"></param>
		/// <param name="bRuecknahme"></param>
		/// <param name="iRueckgrund"></param>
		/// <param name="strRueckgrundText"></param>
		/// <param name="iReklamationKZ"></param>
		/// <param name="strReklamationNr"></param>
		/// <param name="dtRueckVerkDatum"></param>
		/// <param name="strRueckVerkKasse"></param>
		/// <param name="iRueckVerkBelegNr"></param>
		/// <param name="iRueckVerkBelegPos"></param>
		/// <param name="strRueckVerkFiliale"></param>
		/// <param name="strRueckVerkVerkaeufer"></param>
		/// <param name="iRueckVerkStornoKZ"></param>
		/// <param name="strWaehrung"></param>
		/// <param name="iVersion"></param>
		/// <param name="listRabatte"></param>
		/// <returns></returns>
		public int insert(ref string strID, int iBelegNr, string strIArtNr, string strArtikelNr,
					string strVerkaeuferNr, string strFiliale, int iGroesseInGG, string strGroessentext, double dPreisIst, 
					DateTime dtDatum, int iKreditkartenArt, double dPraemie, string strKundNr, double dPreisSoll, double dEKnetto, double dEKbrutto,
					string strKasse, string strPersNr, string strAlternativFiliale1, string strAlternativFiliale2, string strZeit, double dPreisAktiv,
					int iRedGrundPosition, int iRedGrundVorgang, int iBelegPos, bool bRuecknahme, int iRueckgrund, string strRueckgrundText,
					int iReklamationKZ, string strReklamationNr, DateTime dtRueckVerkDatum, string strRueckVerkKasse, int iRueckVerkBelegNr, int iRueckVerkBelegPos,
					string strRueckVerkFiliale, string strRueckVerkVerkaeufer, int iRueckVerkStornoKZ, string strWaehrung, int iVersion, List<AI_KasseVerkaufRabatt> listRabatte)
		{
			// Returns 0 on success. Other results: -1 or -2 when VERKFEHL or VERKFRAB cannot be
			// opened, -3 when either is still invalid, -4 when the append fails, -5 when no ID
			// could be drawn, and -6 when the counter is not valid. strID is written only on
			// success.
			double dWaehrKurs = 0;
			string strHelp = string.Empty;

			m_strID = string.Empty; // Nur wenn Insert erfolgreich ist, wird String gefuellt

			if (m_VERKFEHL == null)
				m_VERKFEHL = new DBDatei("VERKFEHL");

			// Both tables are opened before any ID is drawn, so a table that fails to open uses up
			// no counter value.
			if (!m_VERKFEHL.isValid())
			{
				if (m_VERKFEHL.OpenDatei("VERKFEHL") != DBCode.__r4success)
					return -1;
			}

			if (m_VERKFRAB == null)
				m_VERKFRAB = new DBDatei("VERKFRAB");

			if (!m_VERKFRAB.isValid())
			{
				if (m_VERKFRAB.OpenDatei("VERKFRAB") != DBCode.__r4success)
					return -2;
			}

			if (!m_VERKFEHL.isValid() || !m_VERKFRAB.isValid())
				return -3;

			// The counter object lives across ID allocation and append. UnLockZaehler is called
			// after the new ID has been flushed, or right after a failed append.
			using (AI_Zaehler zaehler = new AI_Zaehler(AI_Zaehler.ZAEHLER_ID.ANZAHL_KASSENVERKAUF, true)) //Zaehler vom Stand mitglesen
			{
				if (zaehler.istGueltig())
				{
					// getNextID opens its own VERKFEHL handle, so this instance's cursor stays
					// where it is while the next free number is searched.
					int iID = getNextID(zaehler);
					if (iID > 0)
					{
						// The inner Format builds a pattern from the ID field width: width 8 gives
						// "{0:D08}", so ID 42 becomes "00000042". IDs are therefore fixed-width
						// strings whose order matches their numbers.
						strHelp = string.Format(string.Format("{{0:D0{0}}}", m_VERKFEHL.GetFeldLen("ID")), iID);

						// A failed append releases the counter before returning -4, so other
						// writers are not held up; m_strID stays empty.
						if (m_VERKFEHL.NeuAppend() != DBCode.__r4success)
						{
							zaehler.UnLockZaehler();
							return -4;
						}

						m_strID = strHelp;
						// The ID is written and flushed before the counter is released, so that a
						// following getNextID can find this ID at the end of the VERKFEID index.
						m_VERKFEHL.Put("ID", m_strID);
						m_VERKFEHL.flush();
						zaehler.UnLockZaehler();

						// Member befüllen
						m_iBelegNr = iBelegNr;
						m_strIArtNr = strIArtNr;
						m_strArtikelNr = strArtikelNr;
						m_strVerkaeuferNr = strVerkaeuferNr;
						m_strFiliale = strFiliale;
						m_iGroesseInGG = iGroesseInGG;
						m_strGroessentext = strGroessentext;
						m_dPreisIst = dPreisIst;
						m_dtDatum = dtDatum;
						m_iKreditkartenArt = iKreditkartenArt;
						// Error number, attempt count and booked flag always start at 0, 0 and
						// false for a new row, whatever the other members held before.
						m_iFehler = 0;
						m_dPraemie = dPraemie;
						m_strKundNr = strKundNr;
						m_iAnzahlBuchungen = 0;
						m_dPreisSoll = dPreisSoll;
						m_dEKnetto = dEKnetto;
						m_dEKbrutto = dEKbrutto;
						m_bIstGebucht = false;
						m_strKasse = strKasse;
						m_strPersNr = strPersNr;
						m_strAlternativFiliale1 = strAlternativFiliale1;
						m_strAlternativFiliale2 = strAlternativFiliale2;
						m_strZeit = strZeit;
						m_dPreisAktiv = dPreisAktiv;
						m_iRedGrundPosition = iRedGrundPosition;
						m_iRedGrundVorgang = iRedGrundVorgang;
						m_iBelegPos = iBelegPos;
						m_bRuecknahme = bRuecknahme;
						m_iRueckgrund = iRueckgrund;
						m_strRueckgrundText = strRueckgrundText;
						m_iReklamationKZ = iReklamationKZ;
						m_strReklamationNr = strReklamationNr;
						m_dtRueckVerkDatum = dtRueckVerkDatum;
						m_strRueckVerkKasse = strRueckVerkKasse;
						m_iRueckVerkBelegNr = iRueckVerkBelegNr;
						m_iRueckVerkBelegPos = iRueckVerkBelegPos;
						m_strRueckVerkFiliale = strRueckVerkFiliale;
						m_strRueckVerkVerkaeufer = strRueckVerkVerkaeufer;
						m_iRueckVerkStornoKZ = iRueckVerkStornoKZ;
						m_strWaehrung = strWaehrung;
						m_iVersion = iVersion;
						m_listRabatte =  listRabatte;
						// From here on the object counts as persistent, so the getters read back
						// from this row.
						m_bIstPersistent = true;

						// Automatic AZ handling is switched off while the columns are filled;
						// SchreibeAZ is called once before it is switched back on.
						m_VERKFEHL.SetAutoAZ(false);

						m_VERKFEHL.Put("NUMMER", m_iBelegNr);
						m_VERKFEHL.Put("IARTNR", m_strIArtNr);
						m_VERKFEHL.Put("ARTIKELNR", m_strArtikelNr);
						m_VERKFEHL.Put("VERKAUFER", m_strVerkaeuferNr);
						m_VERKFEHL.Put("FILIALE", m_strFiliale);		
						// GROESSE and O_GROESSE receive the same value, and so do GROESSETXT and
						// O_GROESSET. buchen may later overwrite IARTNR and GROESSE after
						// resolving the article, while the O_ columns keep the size as it arrived.
						m_VERKFEHL.PutZero("GROESSE", m_iGroesseInGG);
						m_VERKFEHL.PutZero("O_GROESSE", m_iGroesseInGG);
						m_VERKFEHL.Put("GROESSETXT", m_strGroessentext);
						m_VERKFEHL.Put("O_GROESSET", m_strGroessentext);	
						//Datum
						m_VERKFEHL.PutZero("JAHR", m_dtDatum.Year);
						m_VERKFEHL.PutZero("MONAT", m_dtDatum.Month);
						m_VERKFEHL.PutZero("TAG", m_dtDatum.Day);
						m_VERKFEHL.Put("KRED_KARTE", m_iKreditkartenArt);
						// FEHLER is always written as a magnitude; with m_iFehler freshly set to 0
						// this stores 0.
						m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));
						m_VERKFEHL.Put("KUND_NR", m_strKundNr);
						m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
						m_VERKFEHL.Put("GEBUCHT", m_bIstGebucht);
						m_VERKFEHL.Put("KASSE", m_strKasse);
						m_VERKFEHL.Put("PERS_NR", m_strPersNr);
						m_VERKFEHL.Put("ALT_FIL1", m_strAlternativFiliale1);
						m_VERKFEHL.Put("ALT_FIL2", m_strAlternativFiliale2);
						m_VERKFEHL.Put("ZEIT", m_strZeit);
						m_VERKFEHL.Put("REDGPOS", m_iRedGrundPosition);
						m_VERKFEHL.Put("REDGVORG", m_iRedGrundVorgang);
						m_VERKFEHL.Put("POS", m_iBelegPos);
						m_VERKFEHL.Put("RUECKNAHME", m_bRuecknahme);
						m_VERKFEHL.Put("RUECKGRUND", m_iRueckgrund);
						m_VERKFEHL.Put("RUECKGTEXT", m_strRueckgrundText);
						m_VERKFEHL.Put("REKLA_KZ", m_iReklamationKZ);
						m_VERKFEHL.Put("REKLAM_NR", m_strReklamationNr);
						//V_DATUM
						m_VERKFEHL.PutDatum("V_DATUM", m_dtRueckVerkDatum);
						m_VERKFEHL.Put("V_KASSE", m_strRueckVerkKasse);
						m_VERKFEHL.Put("V_NUMMER", m_iRueckVerkBelegNr);
						m_VERKFEHL.Put("V_POS", m_iRueckVerkBelegPos);
						m_VERKFEHL.Put("V_FILIALE", m_strRueckVerkFiliale);
						m_VERKFEHL.Put("V_VERKAUFE", m_strRueckVerkVerkaeufer);
						m_VERKFEHL.Put("VKSTORNO", m_iRueckVerkStornoKZ);
						m_VERKFEHL.Put("VERSION", m_iVersion);

						// For version 3 the M columns keep the amounts in the sale currency, and
						// the plain columns receive the same amounts converted to the currency
						// from m_Einstellungen.
						if (m_iVersion == 3)
						{
							m_VERKFEHL.Put("MWAEHRUNG", m_strWaehrung);
							m_VERKFEHL.Put("MPREIS", m_dPreisIst);
							m_VERKFEHL.Put("MPRAEMIE", m_dPraemie);							
							m_VERKFEHL.Put("MORG_PREIS", m_dPreisSoll);
							m_VERKFEHL.Put("MEKN", m_dEKnetto);
							m_VERKFEHL.Put("MEKB", m_dEKbrutto);	
							m_VERKFEHL.Put("MVKAKTIV", m_dPreisAktiv);		

							// The same currency uses rate 1. Otherwise the rate for the sale date
							// is looked up, and a negative result is clamped to 0, which writes
							// zero into every converted column. Example: price 100 at rate 0.9
							// stores MPREIS 100 and PREIS 90.
							if (m_strWaehrung == m_Einstellungen.getWaehrung())
							{
								m_VERKFEHL.Put("WAEHRUNG", m_strWaehrung);
								dWaehrKurs = 1;
							}
							else
							{
								m_VERKFEHL.Put("WAEHRUNG", m_Einstellungen.getWaehrung());
								dWaehrKurs = AI_Waehrung.getWaehrKurs(m_strWaehrung, m_Einstellungen.getWaehrung(), m_dtDatum);

								if (dWaehrKurs < 0)
									dWaehrKurs = 0;
							}
							
							m_VERKFEHL.Put("PREIS", m_dPreisIst * dWaehrKurs);
							m_VERKFEHL.Put("PRAEMIE", m_dPraemie * dWaehrKurs);							
							m_VERKFEHL.Put("ORG_PREIS", m_dPreisSoll * dWaehrKurs);
							m_VERKFEHL.Put("EKN", m_dEKnetto * dWaehrKurs);
							m_VERKFEHL.Put("EKB", m_dEKbrutto * dWaehrKurs);
							m_VERKFEHL.Put("VKAKTIV", m_dPreisAktiv * dWaehrKurs);
						}
						else
						{
							// Other versions store the caller's currency and all amounts
							// unconverted in the plain columns.
							m_VERKFEHL.Put("WAEHRUNG", m_strWaehrung);
							m_VERKFEHL.Put("PREIS", m_dPreisIst);
							m_VERKFEHL.Put("PRAEMIE", m_dPraemie);							
							m_VERKFEHL.Put("ORG_PREIS", m_dPreisSoll);
							m_VERKFEHL.Put("EKN", m_dEKnetto);
							m_VERKFEHL.Put("EKB", m_dEKbrutto);
							m_VERKFEHL.Put("VKAKTIV", m_dPreisAktiv);
						}

						m_VERKFEHL.SchreibeAZ();
						m_VERKFEHL.SetAutoAZ(true);
						// The main row is unlocked before the rebate rows are appended, one row
						// per list entry with the sale ID as key.
						m_VERKFEHL.unlock();

						if (m_listRabatte != null && m_listRabatte.Count > 0)
						{
							foreach (AI_KasseVerkaufRabatt rabatt in m_listRabatte)
							{
								m_VERKFRAB.NeuAppend();

								m_VERKFRAB.Put("ID", m_strID);
								// ART is stored as the integer value of the RabattArt enum, which
								// load casts back when reading.
								m_VERKFRAB.Put("ART", (int)rabatt.Art);
								m_VERKFRAB.Put("GRUND", rabatt.Grund);
								m_VERKFRAB.Put("BETRAG", rabatt.Betrag);

								m_VERKFRAB.unlock();
							}
						}
					}
					else
						return -5;
				}
				else
					return -6;
			}

			// Only reached when all steps succeeded, so the caller's strID changes only together
			// with a return value of 0.
			strID = m_strID;

			return 0;
		}

		/// <summary>
		/// Liefert die naechste ID zurück
		/// </summary>
		/// <returns></returns>
		protected int getNextID(AI_Zaehler zaehler)
		{
			// Returns the next free numeric ID and stores it in the counter. It returns 0 when the
			// table cannot be opened or the last ID is blank, and the counter then stays
			// unchanged.
			int iNextID = 0;
			DBDatei dataFile = new DBDatei("VERKFEHL");

			if (!dataFile.isValid())
				return 0;

			dataFile.select("VERKFEID"); //Index für Hartsuche

			// An empty table, or a deleted last record, falls back to the counter. The ID becomes
			// counter+1 if that is above 1 and the counter is below the maximum, else 1. Example:
			// counter 41 gives 42, counter 0 gives 1.
			if (dataFile.bottom() != DBCode.__r4success || dataFile.deleted()) //DB leer?
			{
				iNextID = 1;
				int iTemp = zaehler.HoleZaehler();
				// The maximum is the largest number the ID field can hold: width 6 gives 10^6 - 1
				// = 999999.
				int iMaxID = Convert.ToInt32(Math.Pow(10, dataFile.GetFeldLen("ID")) - 1);

				if (iTemp + 1 > iNextID && iTemp < iMaxID)	// Zählerstand in Ordnung
					iNextID = iTemp + 1;
			}
			else //letzten Satz suchen
			{
				string strHelp = dataFile.GetStr("ID");

				if (strHelp.Trim() != string.Empty)
				{
					int iMaxID = Convert.ToInt32(Math.Pow(10, dataFile.GetFeldLen("ID")) - 1);
					int iTemp = zaehler.HoleZaehler();

					// Normally the next ID is one past the highest existing ID, raised to
					// counter+1 if the counter is ahead. Example: last ID "00000041" with counter
					// 50 gives 51, and with counter 30 gives 42.
					iNextID = Convert.ToInt32(strHelp) + 1;

					if (iTemp + 1 > iNextID)
						iNextID = iTemp + 1; 

					// When that would go beyond the field width, the table is walked from the top
					// in index order to find the first gap. IDs 1, 2, 4 yield 3, because 4 is
					// greater than 2 + 1.
					if (iNextID > iMaxID)
					{
						dataFile.HISTop();

						if (!dataFile.eof())
						{
							int iTempPrev = 0;
							int iTempHelp = 0;

							do
							{
								iTempHelp = Convert.ToInt32(dataFile.GetStr("ID"));

								if (iTempHelp > iTempPrev + 1)
								{
									iNextID = iTempPrev + 1;
									break;
								}
								else
									iTempPrev = iTempHelp;

								dataFile.HISSkip();
							}
							while (!dataFile.eof());
						}
					}
				}
			}

			// The chosen ID goes into the counter, so the next call starts at least from there,
			// even if the new row is never appended.
			if (iNextID > 0)
				zaehler.PutZaehler(iNextID);

			// The private handle is closed and disposed before returning; insert keeps using its
			// own VERKFEHL cursor.
			dataFile.close();
			dataFile.Dispose();

			return iNextID;
		}

		/// <summary>
		/// Verbuchung eines Verkaufes bzw. Rücknahme mit Uebernahme aller m_-Daten
		/// </summary>
		/// <param name="Verkauf">wird befüllt, wenn korrekt gebucht wurde</param>
		/// <param name="Umtausch">wird befüllt, wenn korrekt gebucht wurde</param>
		/// <param name="listHinweise">Erhaltene Hinweise</param>
		/// <returns></returns>
		public Misc.BackOfficeFehlerCode buchen(ref AI_Verkauf Verkauf, ref AI_Umtausch Umtausch, ref List<Misc.BackOfficeFehlerCode> listHinweise)
		{
			// Takes every booking option from the shared settings. The attempt limit is only
			// enforced when VK_FehlerBuchen is above 0, and a failed attempt always raises the
			// attempt count. Without an earlier loadSettings call, these values come from the
			// settings object created with an empty INI path.
			return buchen(ref Verkauf, ref Umtausch, 
							m_BackofficeToolSettings.VK_FehlerhafteVerkaeufeBuchen,
							m_BackofficeToolSettings.VK_FehlerhafteRuecknahmenBuchen,
							m_BackofficeToolSettings.VK_FehlerhafteReklamationenBuchen,
							m_BackofficeToolSettings.VK_MonatsabschlussBeachten,
							(m_BackofficeToolSettings.VK_FehlerBuchen > 0),
							ref listHinweise, true);
		}

		/// <summary>
		/// Verbuchung eines Verkaufes bzw. Rücknahme mit Uebernahme aller m_-Daten
		/// </summary>
		/// <param name="Verkauf">wird befüllt, wenn korrekt gebucht wurde</param>
		/// <param name="Umtausch">wird befüllt, wenn korrekt gebucht wurde</param>
		/// <param name="bFehlerhafteVerkaeufeBuchen"></param>
		/// <param name="bFehlerhafteRuecknahmenBuchen"></param>
		/// <param name="bFehlerhafteReklamationenBuchen"></param>
		/// <param name="bMonatsabschlussBeachten"></param>
		/// <param name="bBuchungsgrenzeBeachten"></param>
		/// <param name="listHinweise">Erhaltene Hinweise</param>
		/// <param name="bBuchungsanzahlHochsetzen">Soll bei fehlgeschlagener Buchung die Anzahl der Buchungsversuche hochgesetzt werden?</param>
		/// <returns></returns>
		public Misc.BackOfficeFehlerCode buchen(ref AI_Verkauf Verkauf, ref AI_Umtausch Umtausch, 
											bool bFehlerhafteVerkaeufeBuchen, bool bFehlerhafteRuecknahmenBuchen, bool bFehlerhafteReklamationenBuchen,
											bool bMonatsabschlussBeachten, bool bBuchungsgrenzeBeachten, 
                                            ref List<Misc.BackOfficeFehlerCode> listHinweise, bool bBuchungsanzahlHochsetzen)
		{
			// Checks the stored sale step by step: lock, attempt limit, register, branch, staff,
			// customer, date, then article and size. It then books either a return through
			// Umtausch or a sale through Verkauf. Every exit after the lock stores its code in
			// FEHLER, raises ANZ_BUCH when counting is on, and unlocks the row; a new exit must do
			// the same. The returned code is also kept in m_iFehler.
			string strArtikelID = string.Empty;
			string strGroesse;
			int iGroessenindex = 0;
			string strVerkaeuferNr = string.Empty;
			string strKundNr = string.Empty;
			string strPersonalNr = string.Empty;
			int iVerkaufNr = 0;
			string strMandant;
			string strFirma;
			Misc.BackOfficeFehlerCode Fehler = Misc.BackOfficeFehlerCode.OK;
			bool bDorraTor = false;
			// iPlatformID stays -1 for an ordinary register, becomes 0 for transfer type "E" and
			// otherwise holds the register's other-type number. The branch-type, cancel and
			// correction checks below compare against these values.
			int iPlatformID = -1;
			string strPlattformName = "";
			bool bPlattformStorno = false;
			bool bPlattformAltFil = false;
			bool bPlattformKorrektur = false;
			string strFehlerFiliale = "";
			// Language code passed to VerkaufInfos when protocol entries are written for the
			// cancel handling.
			string strSprache = "049";

			// This flag switches to staff mode. Staff and customer records are then built from the
			// Mandant and created on demand instead of being required, and complaints need a
			// return reason.
			bool bPersonalUnterArtikelverwaltung = m_Einstellungen.getSalamander();
			// The static flag read here decides later whether alternative branch 1 is stored as
			// origin branch of the booking.
			bool bPersonalCheckAutomatischMeltatroin = AI_Einstellungen.Meltatro;

			// The caller's list is replaced, not added to, so hints from an earlier call are
			// dropped.
			listHinweise = new List<Misc.BackOfficeFehlerCode>();

			// Non-persistent objects cannot be booked. An object already booked returns OK without
			// touching its row, so a repeated run leaves it unchanged.
			if (!istPersistent())
				return Misc.BackOfficeFehlerCode.UNDEFINIERT;

			if (m_bIstGebucht) // alles bereits gebucht!
				return (Misc.BackOfficeFehlerCode.OK);

			int iArtNrLen = m_Einstellungen.getArtikelLen();

			// A row lock is needed for all later Put calls. If it cannot be obtained, the code is
			// kept in m_iFehler only: nothing is written and the attempt count is not raised.
			if (!m_VERKFEHL.HISLock())
			{
				Fehler = Misc.BackOfficeFehlerCode.DatensatzGesperrt;
				m_iFehler = Convert.ToInt32(Fehler);
				return Fehler;
			}

			//BuchungsVersuemale überprüfen
			if (bBuchungsgrenzeBeachten && m_BackofficeToolSettings.VK_FehlerBuchen > 0 && m_iAnzahlBuchungen >= m_BackofficeToolSettings.VK_FehlerBuchen)
			{
				// Example: with a limit of 3 and 3 earlier attempts, booking stops here. This exit
				// writes FEHLER but does not count another attempt.
				Fehler = Misc.BackOfficeFehlerCode.BuchungsgrenzeUeberschritten;

				m_iFehler = Convert.ToInt32(Fehler);
				m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));
				m_VERKFEHL.unlock();
				return Fehler;
			}
			
			// The register must exist and be active. Both failures are recorded the same way as
			// every later check.
			using (AI_Kasse Kasse = AI_Kasse.getObject(m_strKasse))
			{
				if (!Kasse.istGueltig())
					Fehler = Misc.BackOfficeFehlerCode.KasseFalsch;
                else if (Kasse.getInaktiv())
                    Fehler = Misc.BackOfficeFehlerCode.KasseInaktiv;

				// From this check on, each failure writes FEHLER and, with
				// bBuchungsanzahlHochsetzen, also ANZ_BUCH, before unlocking and returning.
				if (Fehler != Misc.BackOfficeFehlerCode.OK)
				{
					m_iFehler = Convert.ToInt32(Fehler);
                    m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));

					if (bBuchungsanzahlHochsetzen)
					{
						m_iAnzahlBuchungen++;
						m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
					}

					m_VERKFEHL.unlock();
					return Fehler;
				}

				//Plattform der Kasse ermitteln
				if (Kasse.getUebertragungsArt() == "E")
				{
					// Transfer type "E" sets its flag and platform 0. Type "S" with a positive
					// other-type number uses that number as platform ID.
					bDorraTor = true;
					iPlatformID = 0;
					strPlattformName = "cyvimex/dorraTor";
				}
				else if (Kasse.getUebertragungsArt() == "S" && Kasse.getSonstigeKasseArt() > 0)
				{
					iPlatformID = Kasse.getSonstigeKasseArt();

					// The switch only sets a name used in a stock-transfer remark for returns.
					// Numbers not listed leave the name empty, and that remark is then not
					// written.
					switch (iPlatformID)
					{
						case 2:
							strPlattformName = "Alrovan Marktplatz";
							break;
						case 3:
							strPlattformName = "Shopfair24";
							break;
						case 4:
							strPlattformName = "Zalnenia24";
							break;
						case 5:
							strPlattformName = "Elvarel Plentymarkets";
							break;
						case 6:
							strPlattformName = "DALTETEC Plentymarkets";
							break;
						case 7:
							strPlattformName = "R&S Tradebyte";
							break;
						case 99:
							strPlattformName = "Sonst. Kasse Standard";
							break;
					}

					// Cancel handling for cancel flag 2 applies to platforms 4, 6, 7 and 99.
					// Branch substitution applies to 2 to 6 always, and to 7 and 99 only when
					// AlternativFiliale1 is set. Platform 1 allows the correction path for sales
					// without stock.
					bPlattformStorno = (iPlatformID == 4 || iPlatformID == 6 || iPlatformID == 7 || iPlatformID == 99);
					bPlattformAltFil = (iPlatformID >= 2 && iPlatformID <= 6) || ((iPlatformID == 7 || iPlatformID == 99) && m_strAlternativFiliale1 != string.Empty);
					bPlattformKorrektur = (iPlatformID == 1);
				}

				// The error branch is only needed by the cancel handling, so it is read only for
				// transfer type "E" and the cancel platforms.
				if (bDorraTor || bPlattformStorno)
					strFehlerFiliale = Kasse.getFehlerFiliale().Trim();
			}

			// For transfer type "E" and for platforms other than 1 the branch must be of type
			// ONLINE. Platform -1, an ordinary register, skips that test.
			using (AI_Filiale Filiale = AI_Filiale.getObject(m_strFiliale))
			{
				if (!Filiale.istGueltig())
					Fehler = Misc.BackOfficeFehlerCode.FilialeFalsch;
                else if (Filiale.getInaktiv())
                    Fehler = Misc.BackOfficeFehlerCode.FilialeInaktiv;
				else if ((bDorraTor || (iPlatformID > 0 && iPlatformID != 1)) && Filiale.getFilTyp() != AI_Filiale.enumFILIALTYP.ONLINE)
					Fehler = Misc.BackOfficeFehlerCode.FilialtypFalsch;

                if (Fehler != Misc.BackOfficeFehlerCode.OK)
                {
                    m_iFehler = Convert.ToInt32(Fehler);
                    m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));

                    if (bBuchungsanzahlHochsetzen) 
                    {
                        m_iAnzahlBuchungen++;
                        m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                    }

                    m_VERKFEHL.unlock();
                    return Fehler;
                }

				// Mandant and firm of the booking branch are used for staff numbers, customer
				// lookup and the cross-firm checks of returns.
				strMandant = Filiale.getMandant();
				strFirma = Filiale.getFirma();
			}

			//Personal
			if (bPersonalUnterArtikelverwaltung) //Personalkauf über die Artikelverwaltung
				strVerkaeuferNr = string.Format("{0}{1}", strMandant.Substring(strMandant.Length - 1), m_strVerkaeuferNr.Substring(Math.Max(0, m_strVerkaeuferNr.Length - 5))); //Personal-Nr aus Mandant und Verkäufer-Nr bilden
			else
				strVerkaeuferNr = m_strVerkaeuferNr;

			// In staff mode the staff number is the last character of the Mandant followed by the
			// last five characters of the seller number (fewer if shorter). Mandant "01" and
			// seller "0012345" give "112345"; otherwise the seller number is used unchanged. A
			// missing staff record is created in staff mode, named after its number, and is an
			// error otherwise.
			using (AI_Personal Personal = AI_Personal.getObject(strVerkaeuferNr))
			{
				if (!Personal.istGueltig())
				{
					if (bPersonalUnterArtikelverwaltung)
					{
						Personal.insert(strMandant, strVerkaeuferNr);
						Personal.setNachname(strVerkaeuferNr);
					}
					else
					{
						Fehler = Misc.BackOfficeFehlerCode.PersNrVerkaeuferFalsch;
						m_iFehler = Convert.ToInt32(Fehler);
						m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));

						if (bBuchungsanzahlHochsetzen)
						{
							m_iAnzahlBuchungen++;
							m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
						}

						m_VERKFEHL.unlock();
						return Fehler;
					}
				}
			}

			//Personalkauf
			if (m_strPersNr != string.Empty && m_strPersNr != new string('0', m_strPersNr.Length))
			{
				// A purchase number that is empty or all zeros, such as "000", means no staff
				// purchase. Otherwise the staff record is resolved unless staff mode is on and a
				// customer number was given. Its number is built like the seller's, and in staff
				// mode a missing record is created.
				if (!bPersonalUnterArtikelverwaltung || m_strKundNr == string.Empty) // keine PersKaufunterArtikelverwaltung oder keine andere Kundennr angegeben
				{
					if (bPersonalUnterArtikelverwaltung)
						strPersonalNr = string.Format("{0}{1}", strMandant.Substring(strMandant.Length - 1), m_strPersNr.Substring(Math.Max(0, m_strPersNr.Length - 5))); //Personal-Nr aus Mandant und Personalkauf-Nr bilden
					else
						strPersonalNr = m_strPersNr;

					using (AI_Personal Personal = AI_Personal.getObject(strPersonalNr))
					{
						if (!Personal.istGueltig())
						{
							if (bPersonalUnterArtikelverwaltung)
							{
								Personal.insert(strMandant, strPersonalNr);
								Personal.setNachname(strPersonalNr);
							}
							else
							{
								Fehler = Misc.BackOfficeFehlerCode.PersNrPerskaufFalsch;
								m_iFehler = Convert.ToInt32(Fehler);
								m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));

								if (bBuchungsanzahlHochsetzen)
								{
									m_iAnzahlBuchungen++;
									m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
								}

								m_VERKFEHL.unlock();
								return Fehler;
							}
						}

						// In staff mode a staff record without a customer reference gets its own
						// number as one. The booking's customer is the cash-desk customer if
						// given, else that reference.
						if (bPersonalUnterArtikelverwaltung && Personal.getKundenRefNr() == string.Empty)
							Personal.setKundenRefNr(strPersonalNr);

						if (m_strKundNr != string.Empty)
							strKundNr = m_strKundNr;
						else
							strKundNr = Personal.getKundenRefNr();
					}
				}
				else
					strKundNr = m_strKundNr;

				// In staff mode a customer unknown to the Mandant is created. In this
				// staff-purchase branch the purchase-number test always holds, so new customers
				// get the staff-purchase name; in the branch for ordinary sales below it never
				// holds, and they are named as unknown.
				if (bPersonalUnterArtikelverwaltung && strKundNr != string.Empty)
				{
					using (AI_Kunde Kunde = AI_Kunde.getObject(strMandant, strKundNr))
					{
						if (!Kunde.istGueltig())
						{
                            Kunde.insert(strMandant, strKundNr);
							if (m_strPersNr != string.Empty && m_strPersNr != new string('0', m_strPersNr.Length))
							{
								Kunde.setName1("Personalkauf");
                                Kunde.setName2(strKundNr);
							}
							else
							{
								Kunde.setName1("UNBEKANNT");
                                Kunde.setName2(strKundNr);
							}
						}
					}
				}
			}
			else
			{
				// Without a staff purchase the cash-desk customer number is used as it is; an
				// empty one books the sale without a customer.
				strKundNr = m_strKundNr;

				if (bPersonalUnterArtikelverwaltung && strKundNr != string.Empty)
				{
					using (AI_Kunde Kunde = AI_Kunde.getObject(strMandant, strKundNr))
					{
						if (!Kunde.istGueltig())
						{
							Kunde.insert(strMandant, strKundNr);

							if (m_strPersNr != string.Empty && m_strPersNr != new string('0', m_strPersNr.Length))
							{
								Kunde.setName1("Personalkauf");
								Kunde.setName2(strKundNr);
							}
							else
							{
								Kunde.setName1("UNBEKANNT");
                                Kunde.setName2(strKundNr);
							}
						}
					}
				}
			}

			//BuchDatum: darf nicht groesser als aktuelles Datum sein
			if (m_dtDatum > DateTime.Today)
			{
				// The sale date may be today at the latest. A later date and, when the check is
				// enabled, a date in a closed period both yield BuchungsdatumUngueltig, and
				// FehlerCodeToString then shows the date.
				Fehler = Misc.BackOfficeFehlerCode.BuchungsdatumUngueltig;
				m_iFehler = Convert.ToInt32(Fehler);
				m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));

				if (bBuchungsanzahlHochsetzen)
				{
					m_iAnzahlBuchungen++;
					m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
				}

				m_VERKFEHL.unlock();
				return Fehler;
			}

			//oder Buchung vor Monatsabschluss?
			if (bMonatsabschlussBeachten)
			{
				// Whether the period is closed is decided by MonatsabschlussFehler, with
				// bAltesJahrBuchen false.
				if (MonatsabschlussFehler(m_dtDatum, false))
				{
					Fehler = Misc.BackOfficeFehlerCode.BuchungsdatumUngueltig;
					m_iFehler = Convert.ToInt32(Fehler);
					m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));

					if (bBuchungsanzahlHochsetzen)
					{
						m_iAnzahlBuchungen++;
						m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
					}

					m_VERKFEHL.unlock();
					return Fehler;
				}
			}

			// Artikel und Groesse aus Kassendaten ermitteln
			strGroesse = Misc.getArtikelGroesse(ref m_Artikel, m_strIArtNr, m_iGroesseInGG, m_strArtikelNr, m_strGroessentext, bPersonalUnterArtikelverwaltung, strMandant, iArtNrLen);

			// strGroesse carries the resolved article: characters 0-5 are the internal article
			// number and, when it is eight characters long, characters 6-7 are the size index.
			// Differences from the cash-desk values are written back to IARTNR and GROESSE.
			// Example: "12345604" with size 3 stored sets the size to 4.
			if (strGroesse.Length >= 6)
			{
				if (strGroesse.Substring(0, 6) != m_strIArtNr)
				{
					m_strIArtNr = strGroesse.Substring(0, 6);
					m_VERKFEHL.Put("IARTNR", strGroesse.Substring(0, 6));
				}

				if (strGroesse.Length == 8 && strGroesse != string.Format("{0}{1:D02}", m_strIArtNr, m_iGroesseInGG))
				{
					m_iGroesseInGG = Convert.ToInt32(strGroesse.Substring(6));
					m_VERKFEHL.Put("GROESSE", strGroesse.Substring(6));
				}
			}

			//Artikel und Größensuche ist fertig
			bool bArtikelOK = false;

			// The article is accepted when the resolved number matches the loaded article. A size
			// outside getGrVon to getGrBis, or no size at all, is an error unless
			// VK_FalscheGroesseAufKleinsteBuchen moves it to the smallest size with a hint.
			// Secondary articles (IstNebenArtikel) accept any size but must have one.
			if (strGroesse.Length >= 6)
			{
				//Directbuchung mittels ArtNr+Größe
				if (m_Artikel.istGueltig() || m_Artikel.IstNebenArtikel())
				{
					if (strGroesse.Substring(0, 6) == m_Artikel.getIArtNr())
					{
						strArtikelID = m_Artikel.getIArtNr();

						if (strGroesse.Length == 8)
						{
							// From here on strGroesse holds only the two size digits, and
							// iGroessenindex is the 1-based size that all later stock slots use.
							strGroesse = strGroesse.Substring(6);
							iGroessenindex = Convert.ToInt32(strGroesse);

							if (m_Artikel.IstNebenArtikel() || (iGroessenindex >= m_Artikel.getGrVon() && iGroessenindex <= m_Artikel.getGrBis()))
								bArtikelOK = true;
							else
							{
								if (m_BackofficeToolSettings.VK_FalscheGroesseAufKleinsteBuchen)
								{
									listHinweise.Add(Misc.BackOfficeFehlerCode.BuchungFalscheGroesseAufKleinsteBuchen);
									iGroessenindex = (int)m_Artikel.getGrVon();
									bArtikelOK = true;
								}
								else
								{
									//Artikel gefunden, aber Größen nicht zugeordner:
									Fehler = Misc.BackOfficeFehlerCode.GroesseFalsch;
									m_iFehler = Convert.ToInt32(Fehler);
									m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));

									if (bBuchungsanzahlHochsetzen)
									{
										m_iAnzahlBuchungen++;
										m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
									}

									m_VERKFEHL.unlock();
									return Fehler;
								}
							}
						}
						else if (m_Artikel.IstNebenArtikel())
						{
							Fehler = Misc.BackOfficeFehlerCode.GroesseFalsch;
							m_iFehler = Convert.ToInt32(Fehler);
							m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));

							if (bBuchungsanzahlHochsetzen)
							{
								m_iAnzahlBuchungen++;
								m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
							}

							m_VERKFEHL.unlock();
							return Fehler;
						}
						else
						{
							if (m_BackofficeToolSettings.VK_FalscheGroesseAufKleinsteBuchen)
							{
								listHinweise.Add(Misc.BackOfficeFehlerCode.BuchungFalscheGroesseAufKleinsteBuchen);
								iGroessenindex = (int)m_Artikel.getGrVon();
								bArtikelOK = true;
							}
							else
							{
								//Artikel gefunden, aber keine Groesse genannt
								Fehler = Misc.BackOfficeFehlerCode.GroesseFalsch;
								m_iFehler = Convert.ToInt32(Fehler);
								m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));

								if (bBuchungsanzahlHochsetzen)
								{
									m_iAnzahlBuchungen++;
									m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
								}

								m_VERKFEHL.unlock();
								return Fehler;
							}
						}
					}
				}                
			}

			// Without a usable article, the configured substitute article, if any, is booked in
			// its smallest size with a hint. Otherwise, or if the substitute is invalid,
			// ArtikelFalsch ends the run.
			if (!bArtikelOK)
			{
				if (m_BackofficeToolSettings.VK_IArtNrFuerArtikelUnbekannt != string.Empty)
				{
					// Loading the substitute replaces the contents of m_Artikel, so all later
					// stock, price and complaint calls work on the substitute article.
					m_Artikel.loadWithIArtNr(m_BackofficeToolSettings.VK_IArtNrFuerArtikelUnbekannt);

					if (m_Artikel.istGueltig())
					{
						listHinweise.Add(Misc.BackOfficeFehlerCode.BuchungIArtNrFuerArtikelUnbekannt);

						strArtikelID = m_Artikel.getIArtNr();
						iGroessenindex = (int)m_Artikel.getGrVon();
					}
					else
					{
						Fehler = Misc.BackOfficeFehlerCode.ArtikelFalsch;
						m_iFehler = Convert.ToInt32(Fehler);
						m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));

						if (bBuchungsanzahlHochsetzen)
						{
							m_iAnzahlBuchungen++;
							m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
						}

						m_VERKFEHL.unlock();
						return Fehler;
					}
				}
				else
				{
					Fehler = Misc.BackOfficeFehlerCode.ArtikelFalsch;
					m_iFehler = Convert.ToInt32(Fehler);
					m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));

					if (bBuchungsanzahlHochsetzen)
					{
						m_iAnzahlBuchungen++;
						m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
					}

					m_VERKFEHL.unlock();
					return Fehler;
				}
			}

			// The booking time comes from m_strZeit, which must start with "HH" and have the
			// minutes at characters 3-4, as in "09:05"; Substring and Convert.ToInt32 throw on
			// shorter or non-digit text.
			DateTime dtBuchungsDatumZeit = new DateTime(m_dtDatum.Year, m_dtDatum.Month, m_dtDatum.Day,
				Convert.ToInt32(m_strZeit.Substring(0, 2)),
				Convert.ToInt32(m_strZeit.Substring(3, 2)), 0);

			#region Rücknahme
			// Return path. Both firms start as the booking branch's firm. They differ later only
			// when the original sale is found in another branch of another firm, and that triggers
			// a transfer between the branches.
			if (m_bRuecknahme)
			{
				string strVerkaufFilialFirma = strFirma;
				string strRuecknahmeFilialFirma = strFirma;
				string strVerkaufID = string.Empty;


				if (m_BackofficeToolSettings.VK_VerkaufZuRuecknahmeSuchen)
				{
					// The original sale is searched by article, branch, seller number as an
					// integer, two-digit size, price, date and the referenced receipt, so
					// strVerkaeuferNr must be numeric. A result of 0 means none was found.
					iVerkaufNr = Misc.SucheVerkaufZuRuecknahme(ref strVerkaufID, m_strIArtNr, m_strFiliale, Convert.ToInt32(strVerkaeuferNr), string.Format("{0:D02}", iGroessenindex), m_dPreisIst, m_dtDatum, m_strRueckVerkKasse, m_iRueckVerkBelegNr, m_iRueckVerkBelegPos);

					if (iVerkaufNr == 0 && !m_Artikel.IstNebenArtikel())
					{
						// A missing sale blocks ordinary returns (complaint flag 0) unless
						// bFehlerhafteRuecknahmenBuchen is set, and complaints unless
						// bFehlerhafteReklamationenBuchen is set. Secondary articles never need
						// one.
						if ((m_iReklamationKZ == 0 && !bFehlerhafteRuecknahmenBuchen) || (m_iReklamationKZ > 0 && !bFehlerhafteReklamationenBuchen))
						{
							Fehler = Misc.BackOfficeFehlerCode.KeinVerkaufZuRuecknahme;
							m_iFehler = Convert.ToInt32(Fehler);
							m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));

							if (bBuchungsanzahlHochsetzen)
							{
								m_iAnzahlBuchungen++;
								m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
							}

							m_VERKFEHL.unlock();
							return Fehler;
						}
					}
				}

				// In staff mode a complaint needs a return reason, because that reason is later
				// passed on as the complaint's six-digit reason code.
				if (m_iReklamationKZ > 0 && bPersonalUnterArtikelverwaltung && m_iRueckgrund == 0)
				{
					Fehler = Misc.BackOfficeFehlerCode.ReklamationsgrundFehlt;
					m_iFehler = Convert.ToInt32(Fehler);
					m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));

					if (bBuchungsanzahlHochsetzen)
					{
						m_iAnzahlBuchungen++;
						m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
					}

					m_VERKFEHL.unlock();
					return Fehler;
				}

				// The list price is recalculated: secondary articles use the active price, normal
				// articles the first VK price for branch and size, and collective articles keep
				// the stored value.
				if (m_Artikel.IstNebenArtikel())
				{
					m_dPreisSoll = m_dPreisAktiv;
				}
				else if (m_Artikel.getArtikTyp() != AI_Artikel.TypSammelartikel)
				{
					string strHelp;
					double[] dPreisArray;

					m_Artikel.getVkPreise(m_strFiliale, iGroessenindex, out strHelp, out dPreisArray);
					m_dPreisSoll = dPreisArray[0];
				}

				// Return branch and sale branch both start as the booking branch. The sale date
				// comes from V_DATUM and is replaced below when its year is 1.
				AI_Umtausch.RCK_VERKAUF Ruecknahme = new AI_Umtausch.RCK_VERKAUF();

				Ruecknahme.m_dAktivPreis = m_dPreisAktiv;
				Ruecknahme.m_dPreis = m_dPreisIst;
				Ruecknahme.m_dSollPreis = m_dPreisSoll;
				Ruecknahme.m_dtRckDatumZeit = dtBuchungsDatumZeit;
				Ruecknahme.m_dtVkDatumZeit = m_dtRueckVerkDatum;
				Ruecknahme.m_iGrosseInGG = iGroessenindex;
				Ruecknahme.m_strIArtNr = strArtikelID;
				Ruecknahme.m_strKundNr = strKundNr;
				Ruecknahme.m_strPersNr = strVerkaeuferNr;
				Ruecknahme.m_strRckFiliale = m_strFiliale;
				Ruecknahme.m_strVkFiliale = m_strFiliale;
				Ruecknahme.m_vRabatte = new List<AI_Umtausch.VERKAUF_RABATT>();

				//AKTION
				if (m_dPreisSoll != m_dPreisAktiv)
				{
					// A difference between list price and active price is booked as a promotion
					// discount: list 80 and active 60 add a discount of 20 with reason "00".
					AI_Umtausch.VERKAUF_RABATT discount = new AI_Umtausch.VERKAUF_RABATT();
					discount.m_strArt = AI_Verkauf.RABATT_ART_HIS;
					discount.m_strGrund = "00";
					discount.m_dRabatt = m_dPreisSoll - m_dPreisAktiv;
					Ruecknahme.m_vRabatte.Add(discount);
				}

				//Zu erfassende Rabatte
				if (m_listRabatte != null)
				{
					// Cash-desk rebates are added with kind and reason as two-digit strings: kind
					// 3 and reason 7 become "03" and "07".
					foreach (AI_KasseVerkaufRabatt additionalDiscount in m_listRabatte)
					{
						AI_Umtausch.VERKAUF_RABATT discount = new AI_Umtausch.VERKAUF_RABATT();
						discount.m_strArt = string.Format("{0:D02}", Convert.ToInt32(additionalDiscount.Art));
						discount.m_strGrund = string.Format("{0:D02}", additionalDiscount.Grund);
						discount.m_dRabatt = additionalDiscount.Betrag;
						Ruecknahme.m_vRabatte.Add(discount);
					}
				}

				AI_Verkauf VerkaufAIVKR = null;

				if (iVerkaufNr > 0)
				{
					// When the sale is found, it supplies a missing sale date. If it was made in
					// another valid branch, that branch becomes the sale branch, and its firm
					// becomes the sale firm.
					VerkaufAIVKR = new AI_Verkauf(iVerkaufNr);

					if (VerkaufAIVKR.istGueltig())
					{
						if (Ruecknahme.m_dtVkDatumZeit.Year == 1)
							Ruecknahme.m_dtVkDatumZeit = VerkaufAIVKR.getDatum();

						if (VerkaufAIVKR.getFiliale() != m_strFiliale)
						{
							using (AI_Filiale filiale = AI_Filiale.getObject(VerkaufAIVKR.getFiliale()))
							{
								if (filiale.istGueltig())
								{
									Ruecknahme.m_strVkFiliale = VerkaufAIVKR.getFiliale();
									strVerkaufFilialFirma = filiale.getFirma();
								}
							}

							// The return branch is then chosen to match the sale's firm. If the
							// referenced register belongs to the booking branch, the sale branch
							// is used. Otherwise alternative branch 1 and then branch 2 are tried,
							// if they belong to the sale's firm.
							bool bRuecknahmefilialeGefunden = false;

							if (m_strRueckVerkKasse.Trim() != string.Empty)
							{
								using (AI_Kasse Kasse = AI_Kasse.getObject(m_strRueckVerkKasse))
								{
									if (Kasse.istGueltig() && Kasse.getFiliale() == Ruecknahme.m_strRckFiliale)
									{
										Ruecknahme.m_strRckFiliale = Ruecknahme.m_strVkFiliale;
										strRuecknahmeFilialFirma = strVerkaufFilialFirma;
										bRuecknahmefilialeGefunden = true;
									}
								}
							}

							if (!bRuecknahmefilialeGefunden && strRuecknahmeFilialFirma != strVerkaufFilialFirma && m_strAlternativFiliale1 != string.Empty)
							{
								using (AI_Filiale filiale = AI_Filiale.getObject(m_strAlternativFiliale1))
								{
									if (filiale.istGueltig() && strVerkaufFilialFirma == filiale.getFirma())
									{
										Ruecknahme.m_strRckFiliale = m_strAlternativFiliale1;
										strRuecknahmeFilialFirma = filiale.getFirma();
										bRuecknahmefilialeGefunden = true;
									}
								}
							}

							if (!bRuecknahmefilialeGefunden && strRuecknahmeFilialFirma != strVerkaufFilialFirma && m_strAlternativFiliale2 != string.Empty)
							{
								using (AI_Filiale filiale = AI_Filiale.getObject(m_strAlternativFiliale2))
								{
									if (filiale.istGueltig() && strVerkaufFilialFirma == filiale.getFirma())
									{
										Ruecknahme.m_strRckFiliale = m_strAlternativFiliale2;
										strRuecknahmeFilialFirma = filiale.getFirma();
										bRuecknahmefilialeGefunden = true;
									}
								}
							}
						}
					}
				}

				string strIDBuchungsergebnis = null;

				try
				{
					// A sale date that is still missing falls back to the return date.
					if (Ruecknahme.m_dtVkDatumZeit.Year == 1)
						Ruecknahme.m_dtVkDatumZeit = Ruecknahme.m_dtRckDatumZeit;

					string strHelpRckFil = Ruecknahme.m_strRckFiliale;

					// With different firms the return is handed over with the sale branch as
					// return branch. The chosen branch is put back afterwards, because the
					// transfers and the complaint below use it.
					if (strVerkaufFilialFirma != strRuecknahmeFilialFirma)
						Ruecknahme.m_strRckFiliale = Ruecknahme.m_strVkFiliale;

					// durchfuehren_ohne_Verkauf returns the booking ID. A HISException is shown in
					// a message box and leaves the result null, which leads to FehlerBeiBuchung
					// below.
					strIDBuchungsergebnis = Umtausch.durchfuehren_ohne_Verkauf(Ruecknahme);

					Ruecknahme.m_strRckFiliale = strHelpRckFil;
				}
				catch (HISException e)
				{
                    MessageBox.Show(e.getBeschr(), DBCode.DBGetText(117, 2, 68), MessageBoxButtons.OK);
				}

				if (strIDBuchungsergebnis != null && strIDBuchungsergebnis.Length > 0)
				{
					if (iVerkaufNr > 0 && strVerkaufID.Trim() != string.Empty)
						Umtausch.setVerkaufID(strVerkaufID); //nur wenn Verkauf vorhanden, sonst wird automatisch ein Großen-Index 0 Verkauf erzeugt

					// Register, receipt, position and card type are attached once the booking has
					// succeeded. Reduction reasons above 0 are passed as two-digit text, so 5
					// gives "05", and the cash-desk premium only when VK_PraemieVonKasse is set.
					Umtausch.setKasse(m_strKasse);
					Umtausch.setBelegNr(Convert.ToUInt32(m_iBelegNr));
					Umtausch.setPos(m_iBelegPos);
					Umtausch.setKreditkarte(m_iKreditkartenArt);

					if (m_BackofficeToolSettings.VK_PraemieVonKasse)
						Umtausch.setPraemieVonKasse(m_dPraemie);

					if (m_iRedGrundVorgang > 0)
						Umtausch.setRedGVorg(string.Format("{0:D02}", m_iRedGrundVorgang));

					if (m_iRedGrundPosition > 0)
						Umtausch.setRedGPos(string.Format("{0:D02}", m_iRedGrundPosition));

					if (bPersonalCheckAutomatischMeltatroin && m_strAlternativFiliale1 != string.Empty)
						Umtausch.setMeltatroUrsprungsfiliale(m_strAlternativFiliale1);

					// The found sale is marked as exchanged and, for complaints, also as
					// complained.
					if (iVerkaufNr > 0 && VerkaufAIVKR != null && VerkaufAIVKR.istGueltig())
					{
						VerkaufAIVKR.umtauschen();

						if (m_iReklamationKZ > 0)
							VerkaufAIVKR.setReklamiert(true);
					}

					//Umlagerung von Verkaufsfiliale auf Rücknahmefiliale bei unterschiedlichen Firmen
					if (strRuecknahmeFilialFirma != strVerkaufFilialFirma && m_Artikel.getBestAll(Ruecknahme.m_strVkFiliale)[iGroessenindex - 1] > 0)
					{
						// Across firms one unit moves from the sale branch to the return branch,
						// provided the sale branch holds stock in that size. Sizes are 1-based, so
						// size 4 uses slot 3. The transfer is only created when getWindowsUml is
						// set, and any error text is stored as a remark.
						AI_Umlager Umlager = new AI_Umlager();
						int[] iBestUml = new int[m_Einstellungen.getMaxGroesse()];
						iBestUml[iGroessenindex - 1] = 1;

						if (m_Einstellungen.getWindowsUml())
						{
							bool bErrorOutputPopup = false;
							string strErrorOutput = null;
							Umlager.erzeugeWarenverschiebung(strArtikelID, Convert.ToInt32(Ruecknahme.m_strVkFiliale), Convert.ToInt32(Ruecknahme.m_strRckFiliale), iBestUml, AI_Umlager.ArtKassUml, bErrorOutputPopup, out strErrorOutput, true, false, dtBuchungsDatumZeit);

							if (strErrorOutput != null && strErrorOutput.Length > 0)
								Umlager.setBemerkung(string.Concat(strArtikelID, strErrorOutput), string.Format("Firmenübergreifende Rücknahme BelegNr {0}/{1:D06}", m_strKasse, m_iBelegNr));
						}

						Umlager.Dispose();
					}

					//Rücknahme über AltFil1 (oder auch Cyvimex)
					if ((bDorraTor || bPlattformAltFil) && m_strAlternativFiliale1 != string.Empty && m_strAlternativFiliale1 != Ruecknahme.m_strRckFiliale)
					{
						// For transfer type "E" and the substitution platforms the unit then moves
						// on from the return branch to alternative branch 1, if the return branch
						// has stock. The remark also needs a platform name.
						if (m_Artikel.getBestAll(Ruecknahme.m_strRckFiliale)[iGroessenindex - 1] > 0)
						{
							AI_Umlager Umlager = new AI_Umlager();
							int[] iBestUml = new int[m_Einstellungen.getMaxGroesse()];
							iBestUml[iGroessenindex - 1] = 1;

							if (m_Einstellungen.getWindowsUml())
							{
								bool bErrorOutputPopup = false;
								string strErrorOutput = null;
								Umlager.erzeugeWarenverschiebung(strArtikelID, Convert.ToInt32(Ruecknahme.m_strRckFiliale), Convert.ToInt32(m_strAlternativFiliale1), iBestUml, AI_Umlager.ArtKassUml, bErrorOutputPopup, out strErrorOutput, true, false, dtBuchungsDatumZeit);

								if (strErrorOutput != null && strErrorOutput.Length > 0 && strPlattformName != string.Empty)
									Umlager.setBemerkung(string.Concat(strArtikelID, strErrorOutput), string.Format("Rücknahme {0}", strPlattformName));
							}

							Umlager.Dispose();
						}

						//FilialStorno
						if ((bDorraTor || bPlattformStorno) && m_iRueckVerkStornoKZ == 2)
						{
							// With cancel flag 2 the stock adjustment is logged in two protocol
							// entries and applied to alternative branch 1. In the else branch
							// below it is applied to the return branch instead.
							Misc.schreibeProtokollDatei_Plattform24(iPlatformID, "Bestandsanpassungen wegen Storno-KZ 2 für Rücknahme");
							Misc.schreibeProtokollDatei_Plattform24(iPlatformID, VerkaufInfos(strSprache), false);
							Misc.BestandStorno_Plattform24(strArtikelID, iGroessenindex, dtBuchungsDatumZeit, m_strAlternativFiliale1, strFehlerFiliale, iPlatformID);
						}
					}

					//FilialStorno
					else if ((bDorraTor || bPlattformStorno) && m_iRueckVerkStornoKZ == 2)
					{
						Misc.schreibeProtokollDatei_Plattform24(iPlatformID, "Bestandsanpassungen wegen Storno-KZ 2 für Rücknahme");
						Misc.schreibeProtokollDatei_Plattform24(iPlatformID, VerkaufInfos(strSprache), false);
						Misc.BestandStorno_Plattform24(strArtikelID, iGroessenindex, dtBuchungsDatumZeit, Ruecknahme.m_strRckFiliale, strFehlerFiliale, iPlatformID);
					}

					if (m_iReklamationKZ > 0 && !m_Artikel.IstNebenArtikel())
					{
						// A complaint without a number creates an automatic complaint record. One
						// with a number closes the earlier complaint request by taking one unit
						// off the return branch's stock.
						if (m_strReklamationNr == string.Empty)
						{
							string strVonKundeText = string.Empty;
							string strKommentarText = string.Empty;

							// The customer reference is the register and the six-digit receipt
							// number: register "12" and receipt 345 give "12/000345".
							strVonKundeText = string.Format("{0}/{1:D06}", m_strKasse, m_iBelegNr);

							// Outside staff mode the comment collects the cash-desk reason, the
							// referenced receipt, the sale date when its year is above 1, the list
							// price, and any sales texts of this receipt position.
							if (!bPersonalUnterArtikelverwaltung)
							{
								//Kassenreklamationsgrund
								if (m_strRueckgrundText != string.Empty)
									strKommentarText += string.Format("Reklamationsgrund Kasse: {0}\r\n", m_strRueckgrundText);

								//Fremdbelegverweis
								if (m_iRueckVerkBelegNr > 0)
								{
									strKommentarText += string.Format("Reklamation zu BelegNr: {0}/{1:D06}", m_strRueckVerkKasse, m_iRueckVerkBelegNr);

									if (m_iRueckVerkBelegPos > 0)
										strKommentarText += string.Format(" Pos: {0}", m_iRueckVerkBelegPos);

									strKommentarText += "\r\n";
								}

								//Verkaufsdatum
								if (m_dtRueckVerkDatum.Year > 1)
									strKommentarText += string.Format("Verkaufsdatum: {0:dd.MM.yyyy}\r\n", m_dtRueckVerkDatum);

								//Verkaufspreis
								if (m_dPreisSoll > 0)
									strKommentarText += string.Format("VK-Wert: {0}\r\n", m_dPreisSoll);

								//Verkaufstext
								using (DBDatei dbVTXTSAMM = new DBDatei("VTXTSAMM"))
								{
									if (dbVTXTSAMM.isValid())
									{
										string key;
										// The key joins the register with receipt and position
										// padded to their field widths. Widths 6 and 3 give
										// "{0}{1:D06}{2:D03}", so register "12", receipt 345 and
										// position 2 seek "12000345002". Text rows are then read
										// while register, receipt and position still match.
										key = "{0}" + string.Format("{{1:D0{0}}}", dbVTXTSAMM.GetFeldLen("NUMMER")) + string.Format("{{2:D0{0}}}", dbVTXTSAMM.GetFeldLen("POS_NR"));
										dbVTXTSAMM.select("VTXTSAMM");
										if (dbVTXTSAMM.HISSeek(string.Format(key, m_strKasse, m_iBelegNr, m_iBelegPos)) == DBCode.__r4success)
										{
											while (dbVTXTSAMM.GetStr("KASSE") == m_strKasse && dbVTXTSAMM.GetInt("NUMMER") == m_iBelegNr && dbVTXTSAMM.GetInt("POS_NR") == m_iBelegPos)
											{
												strKommentarText += string.Format("{0}\r\n", dbVTXTSAMM.GetTrim("TEXT"));
												dbVTXTSAMM.HISSkip();
											}
										}

										dbVTXTSAMM.close();
									}
								}
							}

							List<int> iListGroessenbestand = new List<int>();

							for (int i = 0; i < AI_Einstellungen.MaxGroesse; i++)
								iListGroessenbestand.Add(0);

							// Exactly one unit of the returned size: slot iGroessenindex - 1 in a
							// list of AI_Einstellungen.MaxGroesse zeros.
							iListGroessenbestand[iGroessenindex - 1] = 1;

							AI_Reklamation Reklamation = null;

							try
							{
								// In staff mode the return reason is passed as six digits, so 12
								// gives "000012". The sale ID and the booking ID link the
								// complaint to the return.
								Reklamation = AI_Reklamation.insert(strArtikelID, AI_Reklamation.REK_TYP.REK_AUTOMATISCH, null, null, Ruecknahme.m_strRckFiliale, m_dtDatum, iListGroessenbestand, bPersonalUnterArtikelverwaltung ? string.Format("{0:D06}", m_iRueckgrund) : string.Empty, string.Empty, string.Empty, strVonKundeText, strKommentarText, true, strVerkaufID, strIDBuchungsergebnis);

								// A complaint that cannot be stored only adds
								// BuchungFehlerReklamation to the hints; the return itself still
								// counts as booked.
								if (Reklamation.IstPersistent())
									Umtausch.setReklamationNr(Reklamation.getReklamNr());
								else
									listHinweise.Add(Misc.BackOfficeFehlerCode.BuchungFehlerReklamation);
							}
							catch
							{
								listHinweise.Add(Misc.BackOfficeFehlerCode.BuchungFehlerReklamation);
							}
							finally
							{
								if (Reklamation != null)
									Reklamation.Dispose();
							}
						}
						else
						{
							// The comment names the request and, when the request is found in
							// RV_KASSE, its register, receipt and date.
							string strKommentar = string.Format("Erl. Rek-Anfr. Nr {0}", m_strReklamationNr);

							using (DBDatei dataFile = new DBDatei("RV_KASSE"))
							{
								if (dataFile.isValid())
								{
									dataFile.select("RV_KASSE");

									if (dataFile.HISSeek(m_strReklamationNr) == DBCode.__r4success)
										strKommentar += string.Format(", B-Nr {0}/{1:D06} vom {2}", dataFile.GetStr("KASSE"), dataFile.GetInt("BELEGNR"), dataFile.GetDatum("DATUM").ToString("dd.MM.yyyy"));

									dataFile.close();
								}
							}

							// A stock difference of -1 in the returned size is booked on the
							// return branch at the return time.
							int[] iListErstReklamationsfilialeBestandsdifferenz = new int[m_Einstellungen.getMaxGroesse()];
							iListErstReklamationsfilialeBestandsdifferenz[iGroessenindex - 1] = -1;
							m_Artikel.korrigiereBestandDiff(Ruecknahme.m_strRckFiliale, iListErstReklamationsfilialeBestandsdifferenz, strKommentar, string.Empty, AI_Artikel.BKorrArtXChangeReklamation, false, false, dtBuchungsDatumZeit);

							Umtausch.setReklamationNr(m_strReklamationNr);
						}
					}

					if (VerkaufAIVKR != null)
						VerkaufAIVKR.Dispose();

					// Success stores OK, the booking ID, the booked flag, and the current date and
					// time as yyyyMMdd and HHmmss. With counting on, a successful run also raises
					// ANZ_BUCH.
					Fehler = Misc.BackOfficeFehlerCode.OK;
					m_iFehler = Convert.ToInt32(Fehler);
					m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));
					m_VERKFEHL.Put("ID_BUCH", strIDBuchungsergebnis);
					m_bIstGebucht = true;
					m_VERKFEHL.Put("GEBUCHT", m_bIstGebucht);
					m_VERKFEHL.Put("BUCHDAT", DateTime.Now.ToString("yyyyMMdd"));
					m_VERKFEHL.Put("BUCHZEIT", DateTime.Now.ToString("HHmmss"));

					if (bBuchungsanzahlHochsetzen)
					{
						m_iAnzahlBuchungen++;
						m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
					}

					m_VERKFEHL.unlock();
					return Fehler;
				}
				else
				{
					// An empty booking ID, also after an exception, records FehlerBeiBuchung and
					// counts the attempt.
					Fehler = Misc.BackOfficeFehlerCode.FehlerBeiBuchung;
					m_iFehler = Convert.ToInt32(Fehler);
					m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));

					if (bBuchungsanzahlHochsetzen)
					{
						m_iAnzahlBuchungen++;
						m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
					}

					m_VERKFEHL.unlock();
					return Fehler;
				}
			}
			#endregion

			#region Verkauf
			// Sale path. strFiliale ends up as the branch whose stock the sale is booked on. Each
			// fallback below only runs while it is still null, in this order: own stock, size
			// correction, alternative branches, collective branch, negative stock, forced
			// correction.
			string strFiliale = null;
			int[] iArrayArtBestand;

			if (m_Artikel.IstNebenArtikel())
			{
				strFiliale = m_strFiliale; // bei Nebenartikeln keine Bestandsueberwachung... filiale moeglich
			}
			else
			{
				iArrayArtBestand = m_Artikel.getBestAll(m_strFiliale);

				// Own stock in the sold size is used directly for ordinary registers. For transfer
				// type "E" and the substitution platforms it is used only when the booking branch
				// is alternative branch 1 itself.
				if (iArrayArtBestand[iGroessenindex - 1] > 0)
				{
					if ((!bDorraTor && !bPlattformAltFil) || m_strFiliale == m_strAlternativFiliale1)
						strFiliale = m_strFiliale;
				}

				if (strFiliale == null && m_BackofficeToolSettings.VK_BestandskorrekturBeiFehlbestand) //aus INI einstellbar
				{
					// With VK_BestandskorrekturBeiFehlbestand the sale may take stock from another
					// size: that size loses one unit and the sold size gains one, so the sale can
					// be booked on the branch. Example: stock 0, 2, 0, 3 in sizes 1 to 4 and size
					// 3 sold; size 4 gives up one unit.
					uint iHelp = SucheGroesseBestandskorrektur(ref iArrayArtBestand, iGroessenindex, m_Artikel.getGrVon(), m_Artikel.getGrBis());

					if (iHelp > 0 && iHelp != iGroessenindex)
					{
						int[] iBestandsDifferenz = new int[AI_Einstellungen.MaxGroesse];
						iBestandsDifferenz[iHelp - 1] = -1;
						iBestandsDifferenz[iGroessenindex - 1] = 1;
						m_Artikel.korrigiereBestandDiff(m_strFiliale, iBestandsDifferenz, string.Format("Umsatz Kasse {0} Beleg {1:D06}", m_strKasse, m_iBelegNr), string.Empty, AI_Artikel.BKorrArtXChangeVerk, false, false, dtBuchungsDatumZeit);

						strFiliale = m_strFiliale;
					}
				}

				// Alternativfiliale1
				if (strFiliale == null && m_strAlternativFiliale1 != string.Empty && m_strAlternativFiliale1 != m_strFiliale)
				{
					// The hint is added as soon as this branch is tried, even if it turns out to
					// have no stock.
					listHinweise.Add(Misc.BackOfficeFehlerCode.BuchungAlternativFiliale1);

					if (m_Artikel.getBestAll(m_strAlternativFiliale1)[iGroessenindex - 1] > 0)
					{
						// With stock there, one unit is either moved to the booking branch and
						// sold there (setting on, transfer type "E" or a substitution platform),
						// or the sale is booked directly on the alternative branch.
						if (m_BackofficeToolSettings.VK_WVBeiUmsatzAlternativFil || bDorraTor || bPlattformAltFil)
						{
							AI_Umlager Umlager = new AI_Umlager();
							int[] iBestUml = new int[m_Einstellungen.getMaxGroesse()];
							iBestUml[iGroessenindex - 1] = 1;

							if (m_Einstellungen.getWindowsUml())
							{
								bool bErrorOutputPopup = false;
								string strErrorOutput = null;
								Umlager.erzeugeWarenverschiebung(strArtikelID, Convert.ToInt32(m_strAlternativFiliale1), Convert.ToInt32(m_strFiliale), iBestUml, AI_Umlager.ArtKassUml, bErrorOutputPopup, out strErrorOutput, true, false, dtBuchungsDatumZeit);

								if (strErrorOutput != null && strErrorOutput.Length > 0)
									Umlager.setBemerkung(string.Concat(strArtikelID, strErrorOutput), string.Format("Umsatz Alternativ-Filiale BelegNr {0}/{1:D06}", m_strKasse, m_iBelegNr));
							}

							strFiliale = m_strFiliale;
							Umlager.Dispose();
						}
						else
							strFiliale = m_strAlternativFiliale1;
					}
				}

				// Alternativfiliale2
				if (strFiliale == null && m_strAlternativFiliale2 != string.Empty && m_strAlternativFiliale2 != m_strFiliale)
				{
					// Same rules as for alternative branch 1, and also only when that branch
					// differs from the booking branch.
					listHinweise.Add(Misc.BackOfficeFehlerCode.BuchungAlternativFiliale2);

					if (m_Artikel.getBestAll(m_strAlternativFiliale2)[iGroessenindex - 1] > 0)
					{
						if (m_BackofficeToolSettings.VK_WVBeiUmsatzAlternativFil || bDorraTor || bPlattformAltFil)
						{
							AI_Umlager Umlager = new AI_Umlager();
							int[] iBestUml = new int[m_Einstellungen.getMaxGroesse()];
							iBestUml[iGroessenindex - 1] = 1;

							if (m_Einstellungen.getWindowsUml())
							{
								bool bErrorOutputPopup = false;
								string strErrorOutput = null;
								Umlager.erzeugeWarenverschiebung(strArtikelID, Convert.ToInt32(m_strAlternativFiliale2), Convert.ToInt32(m_strFiliale), iBestUml, AI_Umlager.ArtKassUml, bErrorOutputPopup, out strErrorOutput, true, false, dtBuchungsDatumZeit);

								if (strErrorOutput != null && strErrorOutput.Length > 0)
									Umlager.setBemerkung(string.Concat(strArtikelID, strErrorOutput), string.Format("Umsatz Alternativ-Filiale BelegNr {0}/{1:D06}", m_strKasse, m_iBelegNr));
							}

							strFiliale = m_strFiliale;
							Umlager.Dispose();
						}
						else
							strFiliale = m_strAlternativFiliale2;
					}
				}

				// SammelFiliale
				if (strFiliale == null && m_Artikel.getArtikTyp() == AI_Artikel.TypSammelartikel && m_Einstellungen.getSammelFiliale() > 0)
				{
					// Collective articles may draw on the configured collective branch, formatted
					// with three digits (7 gives "007"). One unit is moved from it to the booking
					// branch.
					string strSammelFilialNr = string.Format("{0:D03}", m_Einstellungen.getSammelFiliale());

					listHinweise.Add(Misc.BackOfficeFehlerCode.BuchungSammelFiliale);

					if (m_Artikel.getBestAll(strSammelFilialNr)[iGroessenindex - 1] > 0)
					{
						AI_Umlager Umlager = new AI_Umlager();
						int[] iBestUml = new int[m_Einstellungen.getMaxGroesse()];
						iBestUml[iGroessenindex - 1] = 1;

						if (m_Einstellungen.getWindowsUml())
						{
							bool bErrorOutputPopup = false;
							string strErrorOutput = null;
							Umlager.erzeugeWarenverschiebung(strArtikelID, Convert.ToInt32(strSammelFilialNr), Convert.ToInt32(m_strFiliale), iBestUml, AI_Umlager.ArtKassUml, bErrorOutputPopup, out strErrorOutput, true, false, dtBuchungsDatumZeit);

							if (strErrorOutput != null && strErrorOutput.Length > 0)
								Umlager.setBemerkung(string.Concat(strArtikelID, strErrorOutput), string.Format("Umsatz Sammel-Artikel BelegNr {0}/{1:D06}", m_strKasse, m_iBelegNr));
						}

						strFiliale = m_strFiliale;
						Umlager.Dispose();
					}
				}

				// Minusbestand
				if (strFiliale == null && m_Einstellungen.getMinusBestand())
					strFiliale = m_strFiliale;

				// Storno
				if (strFiliale == null && bFehlerhafteVerkaeufeBuchen && !bDorraTor && (iPlatformID < 0 || bPlattformKorrektur))
				{
					// If bFehlerhafteVerkaeufeBuchen is set, for an ordinary register or platform
					// 1, one unit is first added to the sold size so the sale can be booked
					// without stock. An allowed negative stock has already taken precedence just
					// before.
					listHinweise.Add(Misc.BackOfficeFehlerCode.BuchungVerkaufOhneBestand);

					int[] iListErstReklamationsfilialeKorrekturBestandsdifferenz = new int[AI_Einstellungen.MaxGroesse];
					iListErstReklamationsfilialeKorrekturBestandsdifferenz[iGroessenindex - 1] = 1;
					m_Artikel.korrigiereBestandDiff(m_strFiliale, iListErstReklamationsfilialeKorrekturBestandsdifferenz, string.Format("Umsatz Kasse {0} Beleg {1:D06}", m_strKasse, m_iBelegNr), string.Empty, AI_Artikel.BKorrArtXChangeVerk, false, false, dtBuchungsDatumZeit);

					strFiliale = m_strFiliale;
				}

				// No source of stock was found, so the sale is recorded as KeinBestand and counted
				// as an attempt.
				if (strFiliale == null)
				{
					Fehler = Misc.BackOfficeFehlerCode.KeinBestand;
					m_iFehler = Convert.ToInt32(Fehler);
					m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));

					if (bBuchungsanzahlHochsetzen)
					{
						m_iAnzahlBuchungen++;
						m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
					}

					m_VERKFEHL.unlock();
					return Fehler;
				}
			}

			////////////////////////////
			/////////  Verkauf /////////
			////////////////////////////
			if (m_Artikel.IstNebenArtikel())
			{
				// The list price is taken for the branch actually used, which may be an
				// alternative branch.
				m_dPreisSoll = m_dPreisAktiv;
			}
			else if (m_Artikel.getArtikTyp() != AI_Artikel.TypSammelartikel)
			{
				string strHelp;
				double[] dPreisArray;

				m_Artikel.getVkPreise(strFiliale, iGroessenindex, out strHelp, out dPreisArray);
				m_dPreisSoll = dPreisArray[0];
			}

			AI_Verkauf.VERKAUF Verkauf1 = new AI_Verkauf.VERKAUF();

			Verkauf1.m_dAktivPreis = m_dPreisAktiv;
			Verkauf1.m_dPreis = m_dPreisIst;
			Verkauf1.m_dSollPreis = m_dPreisSoll;
			// The sale time is built from m_strZeit as for returns, so the same "HH:mm"
			// requirement applies.
			Verkauf1.m_dtDatumZeit = new DateTime(m_dtDatum.Year, m_dtDatum.Month, m_dtDatum.Day,
									Convert.ToInt32(m_strZeit.Substring(0, 2)), 
									Convert.ToInt32(m_strZeit.Substring(3, 2)), 0);
			Verkauf1.m_iGrosseInGG = iGroessenindex;
			Verkauf1.m_strFiliale = strFiliale;
			Verkauf1.m_strIArtNr = strArtikelID;
			Verkauf1.m_strKundNr = strKundNr;
			Verkauf1.m_strPersNr = strVerkaeuferNr;
			Verkauf1.m_vRabatte = new List<AI_Verkauf.VERKAUF_RABATT>();

			//AKTION
			if (m_dPreisSoll != m_dPreisAktiv)
			{
				// The promotion discount uses kind "01" here, while returns use
				// AI_Verkauf.RABATT_ART_HIS.
				AI_Verkauf.VERKAUF_RABATT discount = new AI_Verkauf.VERKAUF_RABATT();
				discount.m_strArt = "01";
				discount.m_strGrund = "00";
				discount.m_dRabatt = m_dPreisSoll - m_dPreisAktiv;
				Verkauf1.m_vRabatte.Add(discount);
			}

			//Zu erfassende Rabatte
			if (m_listRabatte != null)
			{
				foreach (AI_KasseVerkaufRabatt additionalDiscount in m_listRabatte)
				{
					AI_Verkauf.VERKAUF_RABATT discount = new AI_Verkauf.VERKAUF_RABATT();
					discount.m_strArt = string.Format("{0:D02}", Convert.ToInt32(additionalDiscount.Art));
					discount.m_strGrund = string.Format("{0:D02}", additionalDiscount.Grund);
					discount.m_dRabatt = additionalDiscount.Betrag;
					Verkauf1.m_vRabatte.Add(discount);
				}
			}

			string strIDBuchungsergebnis2 = string.Empty;

			try
			{
				// durchfuehren returns the booking ID. On a HISException a message box is shown,
				// and the empty ID leads to FehlerBeiBuchung.
				strIDBuchungsergebnis2 = Verkauf.durchfuehren(Verkauf1);
			}
			catch (HISException e)
			{
                MessageBox.Show(e.getBeschr(), DBCode.DBGetText(117, 2, 68), MessageBoxButtons.OK);
			}

			if (strIDBuchungsergebnis2 != null && strIDBuchungsergebnis2.Length > 0)
			{
				// The same receipt details are attached as for returns, and the result columns are
				// written in the same way as in the return path.
				Verkauf.setKasse(m_strKasse);
				Verkauf.setBelegNr(Convert.ToUInt32(m_iBelegNr));
				Verkauf.setPos(m_iBelegPos);
				Verkauf.setKreditkarte(m_iKreditkartenArt);

				if (m_BackofficeToolSettings.VK_PraemieVonKasse)
					Verkauf.setPraemieVonKasse(m_dPraemie);

				if (m_iRedGrundVorgang > 0)
					Verkauf.setRedGVorg(string.Format("{0:D02}", m_iRedGrundVorgang));

				if (m_iRedGrundPosition > 0)
					Verkauf.setRedGPos(string.Format("{0:D02}", m_iRedGrundPosition));

				if (bPersonalCheckAutomatischMeltatroin && m_strAlternativFiliale1 != string.Empty)
				{
					Verkauf.setMeltatroUrsprungsfiliale(m_strAlternativFiliale1);
				}

				Fehler = Misc.BackOfficeFehlerCode.OK;
				m_iFehler = Convert.ToInt32(Fehler);
				m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));
				m_VERKFEHL.Put("ID_BUCH", strIDBuchungsergebnis2);
				m_bIstGebucht = true;
				m_VERKFEHL.Put("GEBUCHT", m_bIstGebucht);
				m_VERKFEHL.Put("BUCHDAT", DateTime.Now.ToString("yyyyMMdd"));
				m_VERKFEHL.Put("BUCHZEIT", DateTime.Now.ToString("HHmmss"));

				if (bBuchungsanzahlHochsetzen)
				{
					m_iAnzahlBuchungen++;
					m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
				}

				m_VERKFEHL.unlock();
				return Fehler;
			}
			else
			{
				Fehler = Misc.BackOfficeFehlerCode.FehlerBeiBuchung;
				m_iFehler = Convert.ToInt32(Fehler);
				m_VERKFEHL.Put("FEHLER", Math.Abs(m_iFehler));

				if (bBuchungsanzahlHochsetzen)
				{
					m_iAnzahlBuchungen++;
					m_VERKFEHL.Put("ANZ_BUCH", m_iAnzahlBuchungen);
				}

				m_VERKFEHL.unlock();
				return Fehler;
			}
			#endregion
		}
		
		/// <summary>
		/// Returns the 1-based size between iGroesseVon and iGroesseBis with the most stock, or 0
		/// if none has stock. On a tie the size closer to iGroesse wins. Example: stock 0, 2, 0, 2
		/// for sizes 1 to 4 and iGroesse 3 gives 2, because size 2 is found first and size 4 is not
		/// closer.
		/// </summary>
		private uint SucheGroesseBestandskorrektur(ref int[] vBestFil, int iGroesse, uint iGroesseVon, uint iGroesseBis)
		{
			uint iHelpGroesse = 0;
			int iHelpBestand = 0;

			for (uint i = iGroesseVon; i <= iGroesseBis; i++)
			{
				// vBestFil must hold at least iGroesseBis entries, because slot i - 1 is read for
				// each size.
				int iBest = vBestFil[i - 1];

				if (iBest > 0)
				{
					// uint minus int is computed as long, so the distances do not wrap. The first
					// size with stock always beats the start values 0 and 0.
					if (iBest > iHelpBestand || (iBest == iHelpBestand && Math.Abs(i - iGroesse) < Math.Abs(iHelpGroesse - iGroesse)))
					{
						iHelpGroesse = i;
						iHelpBestand = iBest;
					}
				}
			}

			return iHelpGroesse;
		}

		/// <summary>
		/// Prüft ob das Buchungsdatum im Periodenrahmen liegt
		/// </summary>
		/// <param name="dtBuchungsdatum"></param>
		/// <param name="bAltesJahrBuchen"></param>
		/// <returns></returns>
		private bool MonatsabschlussFehler(DateTime dtBuchungsdatum, bool bAltesJahrBuchen = false)
		{
			// Returns true when the date lies in a closed period. This is judged from the closing
			// month and year in m_Einstellungen together with the business-year start month and
			// plus-one flag from the settings. The message written into dummy is discarded.
			string dummy = "";
			return Misc.MonatsabschlussFehler(dtBuchungsdatum, m_Einstellungen.getAbschlussMonat(), m_Einstellungen.getAbschlussJahr(), m_BackofficeToolSettings.MonatGeschaeftsjahresbeginn, m_BackofficeToolSettings.GeschaeftsjahrPlusEins, ref dummy, bAltesJahrBuchen);
		}

		/// <summary>
		/// Liefert einen String mit Informationen der aktuellen Buchung
		/// </summary>
		/// <param name="strLanguage"></param>
		/// <returns></returns>
		public string VerkaufInfos(string strLanguage)
		{
			string strArtikelInfo;
			string strGroessenInfo;

			// Prefers the internal article number and the size index; without them the cash-desk
			// article number and size text are shown instead.
			if (m_strIArtNr != string.Empty)
				strArtikelInfo = DBCode.DBGetText(117, 6, 6, m_strIArtNr);
			else
				strArtikelInfo = DBCode.DBGetText(117, 6, 7, m_strArtikelNr);

			if (m_iGroesseInGG > 0)
				strGroessenInfo = DBCode.DBGetText(117, 6, 8, m_iGroesseInGG);
			else
				strGroessenInfo = DBCode.DBGetText(117, 6, 9, m_strGroessentext);

			// Joins two text entries: date, branch and time, then receipt/position with the
			// article and size parts. Receipt 345 and position 2 give "345/2".
			return DBCode.DBGetText(117, 6, 4, m_dtDatum.ToString("dd.MM.yyyy"), m_strFiliale, m_strZeit) + ' ' + DBCode.DBGetText(117, 6, 5, string.Format("{0}/{1}", m_iBelegNr, m_iBelegPos), strArtikelInfo, strGroessenInfo);
		}

		public string FehlerCodeToString(string strLanguage)
		{
			// Works on the cached code, so no table access happens unless the code is still unset.
			return FehlerCodeToString(false, strLanguage);
		}

		public string FehlerCodeToString(bool bRefresh, string strLanguage)
		{
			// With bRefresh the code is read again from FEHLER before it is turned into text.
			Misc.BackOfficeFehlerCode Fehler = getFehlerCode(bRefresh);

			return FehlerCodeToString(Fehler, strLanguage);
		}

		public string FehlerCodeToString(Misc.BackOfficeFehlerCode Fehler, string strLanguage)
		{
			// Each code maps to one text entry. Codes about size, article, branch, staff, date,
			// register and attempt count pass the stored offending value into the text. Codes
			// without a case, including unnamed values, fall to the default, which shows m_iFehler
			// itself.
			switch (Fehler)
			{
				case Misc.BackOfficeFehlerCode.OK:
					return DBCode.DBGetText(117, 2, 53, "", "", "", strLanguage);
				case Misc.BackOfficeFehlerCode.GroesseFalsch:
					// Size index and size text are shown together, for example "3 / 42".
					return DBCode.DBGetText(117, 2, 44, string.Format("{0} / {1}", m_iGroesseInGG, m_strGroessentext), "", "", strLanguage); //Groesse
				case Misc.BackOfficeFehlerCode.ArtikelFalsch:
					return DBCode.DBGetText(117, 2, 45, string.Format("{0} / {1}", m_strIArtNr, m_strArtikelNr), "", "", strLanguage);
				case Misc.BackOfficeFehlerCode.KeinBestand:
					return DBCode.DBGetText(117, 2, 46, "", "", "", strLanguage);
				case Misc.BackOfficeFehlerCode.KeinVerkaufZuRuecknahme:
					return DBCode.DBGetText(117, 2, 47, "", "", "", strLanguage);
				case Misc.BackOfficeFehlerCode.Reklamation:
					return DBCode.DBGetText(117, 2, 48, "", "", "", strLanguage);
				case Misc.BackOfficeFehlerCode.BuchungsgrenzeUeberschritten:
					return DBCode.DBGetText(117, 2, 49, m_iAnzahlBuchungen, "", "", strLanguage);
				case Misc.BackOfficeFehlerCode.DatensatzGesperrt:
					return DBCode.DBGetText(117, 2, 50, "", "", "", strLanguage);
				case Misc.BackOfficeFehlerCode.FilialeFalsch:
					return DBCode.DBGetText(117, 2, 34, m_strFiliale, "", "", strLanguage);
				case Misc.BackOfficeFehlerCode.PersNrVerkaeuferFalsch:
					return DBCode.DBGetText(117, 2, 13, m_strVerkaeuferNr, "", "", strLanguage);
				case Misc.BackOfficeFehlerCode.BuchungsdatumUngueltig:
					return DBCode.DBGetText(117, 2, 7, m_dtDatum.ToString("dd.MM.yyyy"), "", "", strLanguage);
				case Misc.BackOfficeFehlerCode.ArtikelartFalsch:
					return DBCode.DBGetText(117, 2, 51, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.FehlerBeiBuchung:
                    return DBCode.DBGetText(117, 2, 52, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.ReklamationsgrundFehlt:
                    return DBCode.DBGetText(117, 2, 60, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.PersNrPerskaufFalsch:
                    return DBCode.DBGetText(117, 2, 61, m_strPersNr, "", "", strLanguage);
				case Misc.BackOfficeFehlerCode.KasseFalsch:
					return DBCode.DBGetText(117, 2, 40, m_strKasse, "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.FilialtypFalsch:
                    return DBCode.DBGetText(117, 2, 121, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.KasseInaktiv:
                    return DBCode.DBGetText(117, 2, 122, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.FilialeInaktiv:
                    return DBCode.DBGetText(117, 2, 123, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.UNDEFINIERT:
					return DBCode.DBGetText(117, 2, 54, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.BuchungIArtNrFuerArtikelUnbekannt:
                    // Shows the cash-desk and internal article numbers next to the substitute
                    // article number from the settings.
                    return DBCode.DBGetText(117, 2, 62, m_strArtikelNr, m_strIArtNr, m_BackofficeToolSettings.VK_IArtNrFuerArtikelUnbekannt, strLanguage);
                case Misc.BackOfficeFehlerCode.BuchungFalscheGroesseAufKleinsteBuchen:
                    return DBCode.DBGetText(117, 2, 63, m_strGroessentext, "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.BuchungAlternativFiliale1:
                    return DBCode.DBGetText(117, 2, 64, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.BuchungAlternativFiliale2:
                    return DBCode.DBGetText(117, 2, 65, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.BuchungVerkaufOhneBestand:
                    return DBCode.DBGetText(117, 2, 66, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.BuchungFehlerReklamation:
                    return DBCode.DBGetText(117, 2, 96, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.BuchungSammelFiliale:
                    return DBCode.DBGetText(117, 2, 115, "", "", "", strLanguage);
				default:
					return DBCode.DBGetText(117, 2, 55, m_iFehler, "", "", strLanguage);
			}
		}

        #endregion
	}
}
