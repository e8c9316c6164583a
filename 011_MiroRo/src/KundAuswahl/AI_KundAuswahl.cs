/*
 * Reads, filters, changes, deletes and invoices customer selections. Each selection is a header
 * record in LAUFTRAG and position records in LAUFDET. The static entry points open their own
 * DBDatei handles, seek by selection number (and position), walk the matching records and dispose
 * the handles in finally blocks; a HISException is shown with DoMessageBox and not rethrown.
 * getFilterData builds AuswahlDBData rows for one mandant: it joins each position to its header
 * through getLAUFTAG, adds a customer name cached per file by getKundenName, and keeps the rows
 * that pass IstSatzImFilter. Status changes, deletions and invoices update the header and, when
 * the settings allow, the virtual stock through startLiveStock; invoice order numbers go to a
 * station file that a started ValdeZa process reads.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;
using TaldeVik;
using HisExc;
using MiroRo.Misc;
using MiroRo;


namespace MiroRo.KundAuswahl
{
	/// <summary>
	/// Instance object built on AI_Modell; the work on selections is done by the static methods
	/// below, so callers usually need no instance.
	/// </summary>
	public class AI_KundAuswahl : AI_Modell
	{
		#region Fields
		//Sonstiges
		protected TaldeVik.DBDatei m_LAUFTRAG;
		protected TaldeVik.DBDatei m_LAUFDET;
		//Member
		protected MiroRo.Misc.AI_Einstellungen	m_Einstellungen;
		protected MiroRo.Artikel.AI_Artikel		m_Artikel;
		//Felder
		protected string m_strMandant = "01";
		#endregion //Fields

		#region Constructor/Destructor
		/// <summary>
		/// reset runs before the helpers are created, so init and closeDateien see them still
		/// unset; the mandant passed in replaces the default "01".
		/// </summary>
		public AI_KundAuswahl(string strMandant) : base()
		{
			reset();
			m_Einstellungen = new MiroRo.Misc.AI_Einstellungen();
			m_Artikel       = new MiroRo.Artikel.AI_Artikel();
			m_strMandant = strMandant;
		}

		/// <summary>
		/// The selection number is not used; the object is the same as with the one-argument
		/// constructor.
		/// </summary>
		public AI_KundAuswahl(string strMandant, string strNr) : this(strMandant)
		{
			//nichts zu tun
		}

		/// <summary>
		/// Destruktor
		/// </summary>
		~AI_KundAuswahl()
		{
			// With false only the disposed flag is set; files and member objects are left to their
			// own finalizers.
			Dispose(false);
		}
		private bool load(string strNr)
		{
			return true;
		}

		#endregion //Constructor/Destructor

		#region Destroy

		/// <summary>
		/// The m_bDisposed flag turns a second call into a no-op. With disposing true the files are
		/// closed before the handles and helpers are disposed, so no handle is disposed while still
		/// open.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Jetzt richtig aufr‰umen.
			if (!m_bDisposed)
			{
				if (disposing)
				{
					closeDateien();
					if (m_LAUFTRAG != null) m_LAUFTRAG.Dispose();
					if (m_LAUFDET  != null) m_LAUFDET.Dispose();
					if (m_Einstellungen != null) m_Einstellungen.Dispose();
					if (m_Artikel != null) m_Artikel.Dispose();
				}
				m_bDisposed = true;
			}
		}
		#endregion //Destroy

		#region Methods
		/// <summary>
		/// schlieﬂt alle Dateien
		/// </summary>
		public override void closeDateien()
		{
			// Each file is closed only when its handle exists and reports isValid, so the method
			// can run before anything is opened or more than once.
			if (m_LAUFTRAG != null && m_LAUFTRAG.isValid())
			{
				m_LAUFTRAG.close();
			}
			if (m_LAUFDET != null && m_LAUFDET.isValid())
			{
				m_LAUFDET.close();
			}
		}
		/// <summary>
		/// setzt Objekt zur¸ck
		/// </summary>
		public void reset()
		{
			// Base state is reset first, then any open files are closed.
			init();
			closeDateien();
		}

		// muss dann statisch gehen, wir lesen Filterdaten, die nie ein Objekt haben:
		public static int getFilterData(string strMandant, AuswahlFilter filter, ref ArrayList data)
		{
			// The caller's list is emptied first, so the return value (data.Count) counts only the
			// rows added by this call.
			data.Clear();
			DBDatei dbKUNDAUSWLAUFTAG = new DBDatei();
			DBDatei dbKUNDAUSWLAUFDET = new DBDatei();
			// Cache of customer files keyed by file name, filled by getKundenName_oeffneDatei and
			// closed and disposed in the finally block.
			SortedList<string, DBDatei> slistKUNDEN = new SortedList<string, DBDatei>();
			MiroRo.Artikel.AI_Artikel ArtikelWrapper = new MiroRo.Artikel.AI_Artikel();
			MiroRo.Misc.AI_Einstellungen pEinst = new MiroRo.Misc.AI_Einstellungen();
			MiroRo.Basisdaten.AI_Groessen pGrp = new MiroRo.Basisdaten.AI_Groessen();

			try
			{
				//DB-Dateien sicherstellen:
				if ( dbKUNDAUSWLAUFTAG.OpenDatei("LAUFTRAG") != DBCode.__r4success ||
					dbKUNDAUSWLAUFDET.OpenDatei("LAUFDET") != DBCode.__r4success)
				{
					// Returns 0 when either file cannot be opened or its index cannot be selected;
					// the handles are still disposed in finally.
					return 0;
				}
				// The position file is read in LAUFDETM order, so that a seek on the mandant lands
				// on that mandant's first position and the loop below can stop at the first record
				// of another mandant.
				if (dbKUNDAUSWLAUFTAG.select("LAUFTRAG") != DBCode.__r4success ||
					dbKUNDAUSWLAUFDET.select("LAUFDETM") != DBCode.__r4success)
				{
					return 0;
				}

				// Only positions whose trimmed NUMMER fills the whole field width are used; a
				// shorter number is skipped.
				int iLenNr = dbKUNDAUSWLAUFDET.GetFeldLen("NUMMER");
				if (dbKUNDAUSWLAUFDET.HISSeek(strMandant) == DBDatei.SUCCESS)
				{
					// Walks forward until end of file or the first record of a different mandant.
					while(!dbKUNDAUSWLAUFDET.eof() && dbKUNDAUSWLAUFDET.GetTrim("MANDANT") == strMandant)
					{
						// TrimEnd with an empty array removes trailing white space. A deleted
						// record or a number shorter than the field is skipped, and the skip at
						// the loop end still runs.
						if (!dbKUNDAUSWLAUFDET.deleted() && (dbKUNDAUSWLAUFDET.GetTrim("NUMMER").TrimEnd(new char[0]).Length == iLenNr))
						{
							//die Datenstruktur aufbereiten:
							AuswahlDBData dd = new AuswahlDBData();
							dd.iSatzNr      = dbKUNDAUSWLAUFDET.recNo();
							dd.strNummer    = dbKUNDAUSWLAUFDET.GetTrim("NUMMER");
							dd.strMandant   = dbKUNDAUSWLAUFDET.GetTrim("MANDANT");
							dd.strPosition  = dbKUNDAUSWLAUFDET.GetTrim("POS");
							dd.iArt         = dbKUNDAUSWLAUFDET.GetInt("ART");
							dd.strFiliale   = dbKUNDAUSWLAUFDET.GetTrim("FILIALE");
							dd.strKasse     = dd.strNummer.Substring(0, 3); //KAnn bei KUNDAUSW LAUFTRAG oder LAUFDET stehen
							dd.iStatus      = dbKUNDAUSWLAUFDET.GetInt("STATUS");
							dd.iMenge       = dbKUNDAUSWLAUFDET.GetInt("MENGE");
							dd.dIstPreis    = dbKUNDAUSWLAUFDET.GetDouble("PREIS_IST");
							dd.dSollPreis   = dbKUNDAUSWLAUFDET.GetDouble("PREIS_SOLL");
							dd.strAenderungsdatum = dbKUNDAUSWLAUFDET.GetTrim("AENDDAT");
							dd.strAenderungszeit  = dbKUNDAUSWLAUFDET.GetTrim("AENDZEIT");
							dd.strIArtNr    = dbKUNDAUSWLAUFDET.GetTrim("IARTNR");
							dd.strBestellnummer = dbKUNDAUSWLAUFDET.GetTrim("BESTNR");
							dd.strBestellposition = dbKUNDAUSWLAUFDET.GetTrim("BESTPOS");
							dd.strPersonalnummmer = dbKUNDAUSWLAUFDET.GetTrim("PERS_NR");
							dd.strGroesse   = dbKUNDAUSWLAUFDET.GetTrim("GROESSE");
							// strKundNr is reused below for the internal article number once the
							// customer part is done.
							string strKundNr;
							//Kopfdaten aus dem Tag hinzuf¸gen:
							if(getLAUFTAG(dd.strNummer, ref dbKUNDAUSWLAUFTAG))
							{
								// getLAUFTAG leaves the header handle on the matching record, so
								// KUND_NR and DATUM are read from that header.
								strKundNr = dbKUNDAUSWLAUFTAG.GetStr("KUND_NR");
								// The customer number is padded to the configured width. Example:
								// with LenKundenNr 6 the format becomes "{0:D06}" and "42" becomes
								// "000042". It must be set before IstSatzImFilter runs, because
								// the customer filter compares this padded value.
								if (getKundenName(strKundNr, ref slistKUNDEN, ref dd.strKundenName, dd.strMandant))
								{
									//extra Format:
									string sFormat = string.Format("{{0:D0{0}}}", MiroRo.Misc.AI_Einstellungen.LenKundenNr);
									// A customer number that is not numeric makes Convert.ToInt32
									// throw a FormatException, which the HISException handler does
									// not catch.
									int iExtra = Convert.ToInt32(strKundNr);
									dd.strKundenNr = string.Format(sFormat, iExtra);
								}
								else
								{
									// Without a found customer, name and number stay empty, so the
									// row only passes a filter set to all customers.
									dd.strKundenName = string.Empty;
									dd.strKundenNr = string.Empty;
								}
								// The header date is stored before filtering because the period
								// criteria compare it.
								dd.dtDatum  = dbKUNDAUSWLAUFTAG.GetDatum("DATUM");
							} 
							else
							{
								//schlechter Datensatz! nicht den Tag day er Auswahl!
								dbKUNDAUSWLAUFDET.HISSkip();
								// The skip just above is needed because continue bypasses the skip
								// at the end of the loop. Positions without a header are left out
								// of the result.
								continue;
							}
							//Satz abh‰ngig von Auswahlfilter ¸bernehmen:
							if(IstSatzImFilter(ref filter, ref dd))
							{
								// Article number and size are looked up only for rows that passed
								// the filter. The article number is shown with the settings mask.
								// GROESSE is read as an index into the article's size group, which
								// replaces the raw value read earlier.
								strKundNr = dbKUNDAUSWLAUFDET.GetTrim("IARTNR");
								if (strKundNr.Length > 0 && ArtikelWrapper.loadWithIArtNr(dbKUNDAUSWLAUFDET.GetTrim("IARTNR")))
								{
									dd.strArtikelnummer = pEinst.getArtikelMitMaske(ArtikelWrapper.getArtikel_Nr());
									pGrp = MiroRo.Basisdaten.AI_Groessen.getObject(ArtikelWrapper.getGroess());
									if (pGrp != null)
									{
										dd.strGroesse = pGrp.getGroesse(dbKUNDAUSWLAUFDET.GetInt("GROESSE"));
									}
								}
								else
								{
									dd.strArtikelnummer = string.Empty;
									dd.strGroesse = string.Empty;
								}
								// Rows are added in the index order of the position file.
								data.Add(dd);
							}
						}
						// Advances to the next position for every record that did not take the
						// continue path.
						dbKUNDAUSWLAUFDET.HISSkip();
					}
				}
			}
			catch(HISException hisexc)
			{
				// The error is shown and the method goes on to the finally block and returns the
				// rows collected so far.
				hisexc.DoMessageBox();
			}
			finally
			{
				// Closes every cached customer file that is still open before disposing it, then
				// releases the helper objects.
				if (dbKUNDAUSWLAUFTAG != null)
					dbKUNDAUSWLAUFTAG.Dispose();
				if (dbKUNDAUSWLAUFDET != null)
					dbKUNDAUSWLAUFDET.Dispose();
				foreach(KeyValuePair<string, DBDatei> kvp in slistKUNDEN)
				{
					if (kvp.Value.isValid())
						kvp.Value.close();
					kvp.Value.Dispose();
				}
				if (ArtikelWrapper != null)
					ArtikelWrapper.Dispose();
				if (pEinst != null)
					pEinst.Dispose();
				if (pGrp != null)
					pGrp.Dispose();
			}
			// The number of rows that passed the filter, or 0 when the files could not be opened.
			return data.Count;
		}
		//Holt KAufdaten des Auswahlvorgangs ( LAUFTAG ) herein
		public static bool getLAUFTAG(string strNr, ref DBDatei db)
		{
			// Positions the given handle on the header for strNr. The handle is opened and its
			// LAUFTRAG index selected only when it is not yet valid, so callers can pass an open
			// handle and reuse it across calls. Returns true only on a successful seek.
			try
			{
				// A blank number returns false before any file access.
				if (strNr.Trim() == string.Empty) return false;
				if (db.isValid() == false)
				{
					if (db.OpenDatei("LAUFTRAG") != DBCode.__r4success) return false;
					if (db.select("LAUFTRAG") != DBCode.__r4success)    return false;
				}
				// Any result other than success, including a miss, ends in false.
				if (db.HISSeek(strNr) == DBCode.__r4success)
				{
					return true;
				}
			}
			catch(HISException hisexc)
			{
				hisexc.DoMessageBox();
			}
			return false;
		}

		//Auswahlfilterkriterium anwenden, true wenn im Filter gefunden
		private static bool IstSatzImFilter(ref AuswahlFilter filter, ref AuswahlDBData DataDB)
		{
			// A row passes only when all four criteria below hold; each flag starts false.
			bool gefunden_status   = false;
			bool gefunden_filiale  = false;
			bool gefunden_zeitraum = false;
			bool gefunden_kunde = false;
			//alle erledigten, und alle Unerledigten:
			if ((filter.bErledigt && (DataDB.iStatus >= 1)) ||
				(filter.bUnerledigt && (DataDB.iStatus == 0)))
			{
				// Status 0 counts as open and any status of 1 or more as done; with both filter
				// flags off no row passes, and a negative status never passes.
				gefunden_status = true;
			}
			//alle, von, bis, seit:
			if (filter.iAuswahlZeitraum == 0)
			{
				// Period mode 0 accepts every date, mode 1 an inclusive range, mode 2 any date
				// from dtZRSeit on; any other mode value rejects every row.
				gefunden_zeitraum = true;
			}
			else if (filter.iAuswahlZeitraum == 1) //von bis
			{
				// Example: with range 1.3. to 31.3., a row dated 31.3. passes because both bounds
				// are inclusive.
				if (DataDB.dtDatum >= filter.dtZRVon && DataDB.dtDatum <= filter.dtZRBis)
				{
					gefunden_zeitraum = true;
				}
			}
			else if (filter.iAuswahlZeitraum == 2) //seit
			{
				// The start date itself is included.
				if (DataDB.dtDatum >= filter.dtZRSeit)
				{
					gefunden_zeitraum = true;
				}
			}
			//Filiale, Filter in string array:
			if (filter.iAuswahlFiliale == 0)
			{
				// Branch mode 0 accepts every branch; otherwise the branch must match an entry of
				// strcFilialen exactly.
				gefunden_filiale = true;
			}
			else if (filter.strcFilialen.Contains(DataDB.strFiliale))
			{
				// Matching is by exact string, so branch codes must be trimmed the same way as the
				// FILIALE field.
				gefunden_filiale = true;
			}

			//KundenNr, wenn nicht alle angezeigt werden sollen
			if (filter.iAuswahlKunde == 0) //alle Kunden
			{
				// Customer mode 0 accepts all; otherwise the filter number must equal the padded
				// number stored by getFilterData.
				gefunden_kunde = true;
			}
			else if (filter.strKundenNr == DataDB.strKundenNr)
			{
				// An empty filter number matches rows whose customer could not be found.
				gefunden_kunde = true;
			}



			// All four criteria must hold.
			if (gefunden_status && gefunden_filiale && gefunden_zeitraum && gefunden_kunde)
			{
				return true;
			}
			return false;
		}//IstSatzImFilter

		//Kundennamen einer KundNr herausholen. Bei mehreren KundNr f¸r die KundenNr den ersten Treffner liefern
		private static string m_strFormatKundenNr = string.Format("{{0:D0{0}}}", MiroRo.Misc.AI_Einstellungen.LenKundenNr);
		/// <summary>
		/// Looks up the customer in KUNDEN through the KUNDMAND index and, if that fails and an
		/// extended database exists, in the extended file that IsInThisExtendDatabase names. The
		/// padding format in m_strFormatKundenNr is built once when the class is first initialized.
		/// The name is returned as "NAME2, NAME1".
		/// </summary>
		public static bool getKundenName(string strKundNr, ref SortedList<string, DBDatei> slistDB_KUND, ref string strName, string strMandant)
		{
			try
			{
				// strName is cleared first, so on any false return the caller gets an empty name.
				strName = string.Empty;
				// A blank number returns false without opening any file.
				if (strKundNr.Trim() == string.Empty) return false;

				string strDBF = "KUNDEN";
				string strNTX = "KUNDMAND";

				//sortierten DB-Kontaner ¸ber Namen der DBF ansprechen:
				if (!getKundenName_oeffneDatei(strDBF, strNTX, ref slistDB_KUND)) return false;
				//tats‰chliche KundNr-Suchstring erzeugen:
				int iKundNr = Convert.ToInt32(strKundNr);
				// Example: mandant "01" and number "42" with a width of 6 give the seek key
				// "01000042".
				strKundNr = string.Format(m_strFormatKundenNr, iKundNr);
				// On a hit the cached handle stays on this record for the later name reads.
				if (slistDB_KUND[strDBF].HISSeek(strMandant + strKundNr) == DBCode.__r4success)
				{
					// Builds the name from NAME2, then NAME1, joined by a comma and a space.
					strName = string.Format("{0}, {1}", 
						slistDB_KUND[strDBF].GetTrim("NAME2"),
						slistDB_KUND[strDBF].GetTrim("NAME1"));
					return true;
				}
				//Erweiterte Datenbank er¸ffnen::
				if (MiroRo.Kunden.AI_Kunde.IsExtendDatabase)
				{
					// A null or empty name from IsInThisExtendDatabase means no extended file
					// holds the customer, and the method returns false.
					strDBF = MiroRo.Kunden.AI_Kunde.IsInThisExtendDatabase(strMandant, strKundNr);
					if (strDBF!= null && strDBF.Length > 0)
					{
						// The index name takes the last two characters of the file name; a file
						// name ending in "07" gives "KUMANR07". A name shorter than two characters
						// would make Substring throw.
						strNTX = "KUMANR" + strDBF.Substring(strDBF.Length-2);
						// The extended file is cached under its own name next to KUNDEN, so later
						// lookups reuse the open handle.
						if (getKundenName_oeffneDatei(strDBF, strNTX, ref slistDB_KUND))
						{
							if (slistDB_KUND[strDBF].HISSeek(strMandant + strKundNr) == DBCode.__r4success)
							{
								strName = string.Format("{0}, {1}", 
									slistDB_KUND[strDBF].GetTrim("NAME2"),
									slistDB_KUND[strDBF].GetTrim("NAME1"));
								return true;
							}
						}
					}
				}
			}
			catch(HISException hisexc)
			{
				hisexc.DoMessageBox();
			}
			return false;
		}
		private static bool getKundenName_oeffneDatei(string strDBF, string strNTX,
			ref SortedList<string, DBDatei> slistDB_KUND)
		{
			// Creates the cache entry on first use; the caller's finally block later closes and
			// disposes it.
			if (!slistDB_KUND.ContainsKey(strDBF))
			{
				slistDB_KUND.Add(strDBF, new DBDatei());
			}
			// The file is opened and the index selected only while the handle is not valid. Once
			// open, the handle keeps its first index and strNTX is ignored.
			if (!slistDB_KUND[strDBF].isValid())
			{
				if (slistDB_KUND[strDBF].OpenDatei(strDBF) != DBCode.__r4success) return false;
				// A failed open or index selection returns false, and the entry stays in the
				// cache.
				if (slistDB_KUND[strDBF].select(strNTX) != DBCode.__r4success) return false;
			}
			return true;
		}

		//Statuswerte ver‰ndern:
		public static bool setStatus(string strNummer, string strPos, int iStatus)
		{
			// Sets the status of one position and recomputes the header status. Returns false only
			// when a file cannot be opened or selected; a missed seek or a handled error still
			// returns true.
			DBDatei dbANFAUSWTP   = new DBDatei();
			DBDatei dbANFAUSWART  = new DBDatei();
			// The setting is read once per call; it decides whether stock entries are started.
			bool bLiveStockAnpassen = MiroRo.Misc.AI_Einstellungen.VirtuellBestandKundenauswahl;

			try
			{
				bool bAndereEntnahmen = false;
				if (dbANFAUSWTP.OpenDatei("LAUFTRAG") != DBCode.__r4success ||
					dbANFAUSWART.OpenDatei("LAUFDET")   != DBCode.__r4success)
				{
					return false;
				}
				if (dbANFAUSWTP.select("LAUFTRAG") != DBCode.__r4success ||
					dbANFAUSWART.select("LAUFDET") != DBCode.__r4success)
				{
					return false;
				}
				// The key is the selection number followed by the position, so both must already
				// be in the stored form.
				if (dbANFAUSWART.HISSeek(strNummer + strPos) == DBCode.__r4success)
				{
					// The old status is kept to detect a change across 0 for the stock update
					// below.
					int istIStatus = dbANFAUSWART.GetInt("STATUS");
					// SetAutoAZ is switched on before the write, while the record is locked.
					dbANFAUSWART.HISLock(); dbANFAUSWART.SetAutoAZ(true);
					// Only 0, 1 and 2 are written; any other value leaves the status as it was,
					// although the record is still locked and unlocked.
					if (iStatus == 0)
					{
						dbANFAUSWART.Put("STATUS", iStatus);
					}
					else if (iStatus == 1) //bestellt:
					{
						dbANFAUSWART.Put("STATUS", iStatus);
					}
					else if (iStatus == 2) //Abgeholt
					{
						dbANFAUSWART.Put("STATUS", iStatus);
					}
					// The stock fields below are read from the same record after it is unlocked.
					dbANFAUSWART.unlock();
					//Bei Statuswechsel von 0 oder auf 0 LiveStock anpassen
					if (bLiveStockAnpassen)
					{
						// Stock is touched only when the status crosses 0: 0→1 or 2→0 starts an
						// entry, 1→2 does not.
						if (istIStatus == 0 && iStatus != 0 ||
							istIStatus != 0 && iStatus == 0)
						{
							startLiveStock(
								dbANFAUSWART.GetInt("ART"),
								dbANFAUSWART.GetTrim("IARTNR"),
								dbANFAUSWART.GetTrim("FILIALE"),
								dbANFAUSWART.GetInt("GROESSE")
								);
						}
					}

					//Statussanpassung f¸r Haupttabelle vornehmen:
					if (dbANFAUSWART.HISSeek(strNummer) == DBCode.__r4success)
					{
						// Walks all positions of the selection, the one just changed included,
						// looking for any still at status 0.
						while(!dbANFAUSWART.eof() && dbANFAUSWART.GetTrim("NUMMER") == strNummer)
						{
							if(dbANFAUSWART.GetInt("STATUS") == 0) 
							{
								bAndereEntnahmen = true;
							}
							dbANFAUSWART.HISSkip();
						}
					}
					//lade Kopfsatz, sperre und ‰ndere, entsperre
					if (dbANFAUSWTP.HISSeek(strNummer) == DBCode.__r4success)
					{
						// The header gets 0 while any position is still open and 1 once none is.
						// Example: positions with status 1, 0, 2 give 0; with 1, 2, 2 give 1.
						dbANFAUSWTP.HISLock(); dbANFAUSWTP.SetAutoAZ(true);
						if(bAndereEntnahmen)
						{
							dbANFAUSWTP.Put("STATUS", 0);
						}
						else
						{
							dbANFAUSWTP.Put("STATUS", 1);
						}
						dbANFAUSWTP.unlock();
					}
				}
			}
			catch(HISException hisexc)
			{
				hisexc.DoMessageBox();
			}
			finally
			{
				if (dbANFAUSWTP != null)
					dbANFAUSWTP.Dispose();
				if (dbANFAUSWART != null)
					dbANFAUSWART.Dispose(); 
			}

			return true;
		}

		/// <summary>
		/// Deletes all positions of one selection and then its header. Returns false only when the
		/// files cannot be opened or selected; when no position exists the header is kept and true
		/// is returned.
		/// </summary>
		public static bool loescheAuswahlen(string strNummer)
		{
			DBDatei dbANFAUSWTP   = new DBDatei();
			DBDatei dbANFAUSWART  = new DBDatei();
			bool bLiveStockAnpassen = MiroRo.Misc.AI_Einstellungen.VirtuellBestandKundenauswahl;
			int iStatus;

			int iArt = 0;
			string strIArtNr = "";
			string strFiliale = "";
			int iGGPos = 0;
			try
			{
				// The header is deleted only when at least one position was found, so a header
				// without positions stays.
				bool bAuswahlGefunden = false;
				if (dbANFAUSWTP.OpenDatei("LAUFTRAG") != DBCode.__r4success ||
					dbANFAUSWART.OpenDatei("LAUFDET")   != DBCode.__r4success)
				{
					return false;
				}
				if (dbANFAUSWTP.select("LAUFTRAG") != DBCode.__r4success ||
					dbANFAUSWART.select("LAUFDET")   != DBCode.__r4success)
				{
					return false;
				}
				//suchen , zu dem SSATZ geh‰rt und diese Anwenden
				if (dbANFAUSWART.HISSeek(strNummer) == DBCode.__r4success)
				{
					// Number of the record after the current one, used to go back there after the
					// delete.
					int iRec = 0;
					while(!dbANFAUSWART.eof() && dbANFAUSWART.GetTrim("NUMMER") == strNummer)
					{
						bAuswahlGefunden = true;
						iStatus = dbANFAUSWART.GetInt("STATUS");
						// Stock data is kept only for open positions (status 0); for other
						// positions no stock entry is started.
						if (bLiveStockAnpassen && iStatus == 0)
						{
							iArt = dbANFAUSWART.GetInt("ART");
							strIArtNr = dbANFAUSWART.GetTrim("IARTNR");
							strFiliale = dbANFAUSWART.GetTrim("FILIALE");
							iGGPos = dbANFAUSWART.GetInt("GROESSE");
						}
						//Erst fortschreiten:
						dbANFAUSWART.HISSkip();
						// The loop steps forward to note the next record number, steps back,
						// deletes the current record, and then goes to the noted number. The loop
						// stops when that number is beyond recCount.
						iRec = dbANFAUSWART.recNo();
						
						//Dann wieder darzuckziehen, denn l˛schen trˆpft vermutlich nach
						dbANFAUSWART.HISSkip(-1);
						// The record is locked only for the delete itself.
						dbANFAUSWART.HISLock(); dbANFAUSWART.LoeschSatz(); dbANFAUSWART.unlock();
						
						//Live-Stock:
						if (bLiveStockAnpassen && iStatus == 0)
						{
							// The stock entry is started after the delete, with the values read
							// from the deleted position.
							startLiveStock(iArt, strIArtNr, strFiliale, iGGPos);
						}
						
						//Bei recNo-Fehler im Paradox-Scan.x-Verfahren kann auch -1 gelifert werden:
						if (iRec > dbANFAUSWART.recCount()) break;
						//fehlgeschlagene Skip wiederholen :
						dbANFAUSWART.go(iRec);
					}
					//Kopfsatz l˛schen, wenn Positionen der Auswahl gefunden wurden
					if (bAuswahlGefunden)
					{
						// Seeks the header only after all positions are gone.
						if (dbANFAUSWTP.HISSeek(strNummer) == DBCode.__r4success)
						{
							dbANFAUSWTP.HISLock(); dbANFAUSWTP.LoeschSatz(); dbANFAUSWTP.unlock();
						}
					}
				}
			}
			catch(HISException hisexc)
			{
				hisexc.DoMessageBox();
			}
			finally
			{
				if (dbANFAUSWTP != null)
					dbANFAUSWTP.Dispose();
				if (dbANFAUSWART != null)
					dbANFAUSWART.Dispose(); 
			}

			return true;
		}

		/// <summary>
		/// Deletes the positions and header of every selection in the list, using the same
		/// step-and-return loop as loescheAuswahlen but without stock updates. A selection already
		/// deleted by an earlier row of the list gives a missed seek and is skipped.
		/// </summary>
		public static bool loescheAuswahlenFuerAktuelleFilterauswahl(ref ArrayList data)
		{
			DBDatei dbANFAUSWTP   = new DBDatei();
			DBDatei dbANFAUSWART  = new DBDatei();
			try
			{
				if (dbANFAUSWTP.OpenDatei("LAUFTRAG") != DBCode.__r4success ||
					dbANFAUSWART.OpenDatei("LAUFDET")   != DBCode.__r4success)
				{
					return false;
				}
				if (dbANFAUSWTP.select("LAUFTRAG") != DBCode.__r4success ||
					dbANFAUSWART.select("LAUFDET")   != DBCode.__r4success)
				{
					return false;
				}
				// Rows of the same selection are handled once each; later rows find nothing left
				// to delete.
				foreach(AuswahlDBData d in data)
				{
					// Reset for each row, so a header is deleted only when positions were found
					// for that row.
					bool bAuswahlGefunden = false;
					//suchen , zu dem SSATZ geh‰rt und diese Anwenden
					if (dbANFAUSWART.HISSeek(d.strNummer) == DBCode.__r4success)
					{
						int iRec = 0;
						while(!dbANFAUSWART.eof() && dbANFAUSWART.GetTrim("NUMMER") == d.strNummer)
						{
							bAuswahlGefunden = true;
							//Erst fortschreiten:
							dbANFAUSWART.HISSkip();
							iRec = dbANFAUSWART.recNo();
						
							//Dann wieder darzuckziehen, denn l˛schen trˆpft vermutlich nach
							dbANFAUSWART.HISSkip(-1);
							dbANFAUSWART.HISLock(); dbANFAUSWART.LoeschSatz(); dbANFAUSWART.unlock();
						
							//Bei recNo-Fehler im Paradox-Scan.x-Verfahren kann auch -1 gelifert werden:
							if (iRec > dbANFAUSWART.recCount()) break;
							//fehlgeschlagene Skip wiederholen :
							dbANFAUSWART.go(iRec);
						}
						//Kopfsatz l˛schen, wenn Positionen der Auswahl gefunden wurden
						if (bAuswahlGefunden)
						{
							// Header deletion for this row's selection after its positions are
							// gone.
							if (dbANFAUSWTP.HISSeek(d.strNummer) == DBCode.__r4success)
							{
								dbANFAUSWTP.HISLock(); dbANFAUSWTP.LoeschSatz(); dbANFAUSWTP.unlock();
							}
						}
					}
				}
			}
			catch(HISException hisexc)
			{
				hisexc.DoMessageBox();
			}
			finally
			{
				if (dbANFAUSWTP != null)
					dbANFAUSWTP.Dispose();
				if (dbANFAUSWART != null)
					dbANFAUSWART.Dispose(); 
			}

			return true;
		}

		/// <summary>
		/// Applies one status to the position of each row in the list and recomputes each header,
		/// with the same rules as setStatus. Returns false only on open or select failure.
		/// </summary>
		public static bool setStatusFuerAktuelleFilterauswahl(ref ArrayList data, int iStatus)
		{
			DBDatei dbANFAUSWTP   = new DBDatei();
			DBDatei dbANFAUSWART  = new DBDatei();
			bool bLiveStockAnpassen = MiroRo.Misc.AI_Einstellungen.VirtuellBestandKundenauswahl;

			try
			{
				if (dbANFAUSWTP.OpenDatei("LAUFTRAG") != DBCode.__r4success ||
					dbANFAUSWART.OpenDatei("LAUFDET")   != DBCode.__r4success)
				{
					return false;
				}
				if (dbANFAUSWTP.select("LAUFTRAG") != DBCode.__r4success ||
					dbANFAUSWART.select("LAUFDET") != DBCode.__r4success)
				{
					return false;
				}
				//suchen , zu dem SSATZ geh‰rt und diese Anwenden
				foreach(AuswahlDBData d in data)
				{
					// Reset per row so one selection's open positions do not affect the next
					// header.
					bool bAndereEntnahmen = false;
					// A row whose position is no longer found is skipped without touching the
					// header.
					if (dbANFAUSWART.HISSeek(d.strNummer + d.strPosition) == DBCode.__r4success)
					{
						int istIStatus = dbANFAUSWART.GetInt("STATUS");
						dbANFAUSWART.HISLock(); dbANFAUSWART.SetAutoAZ(true);
						if (iStatus == 0)
						{
							dbANFAUSWART.Put("STATUS", iStatus);
						}
						else if (iStatus == 1) //bestellt:
						{
							dbANFAUSWART.Put("STATUS", iStatus);
						}
						else if (iStatus == 2) //Abgeholt
						{
							dbANFAUSWART.Put("STATUS", iStatus);
						}
						dbANFAUSWART.unlock();
						//Bei Statuswechsel von 0 oder auf 0 LiveStock anpassen
						if (bLiveStockAnpassen)
						{
							if (istIStatus == 0 && iStatus != 0 ||
								istIStatus != 0 && iStatus == 0)
							{
								startLiveStock(
									dbANFAUSWART.GetInt("ART"),
									dbANFAUSWART.GetTrim("IARTNR"),
									dbANFAUSWART.GetTrim("FILIALE"),
									dbANFAUSWART.GetInt("GROESSE")
									);
							}
						}
				
						//Statussanpassung f¸r Haupttabelle vornehmen:
						if (dbANFAUSWART.HISSeek(d.strNummer) == DBCode.__r4success)
						{
							while(!dbANFAUSWART.eof() && dbANFAUSWART.GetTrim("NUMMER") == d.strNummer)
							{
								if(dbANFAUSWART.GetInt("STATUS") == 0) 
								{
									bAndereEntnahmen = true;
								}
								dbANFAUSWART.HISSkip();
							}
						}
						//lade Kopfsatz, sperre und ‰ndere, entsperre
						if (dbANFAUSWTP.HISSeek(d.strNummer) == DBCode.__r4success)
						{
							// Header status: 0 while any position of the selection is still at 0,
							// else 1.
							dbANFAUSWTP.HISLock(); dbANFAUSWTP.SetAutoAZ(true);
							if(bAndereEntnahmen)
							{
								dbANFAUSWTP.Put("STATUS", 0);
							}
							else
							{
								dbANFAUSWTP.Put("STATUS", 1);
							}
							dbANFAUSWTP.unlock();
						}
					}
				}
			}
			catch(HISException hisexc)
			{
				hisexc.DoMessageBox();
			}
			finally
			{
				if (dbANFAUSWTP != null)
					dbANFAUSWTP.Dispose();
				if (dbANFAUSWART != null)
					dbANFAUSWART.Dispose(); 
			}

			return true;
		}

		//Verkauft einen KundAUsch-BUCHUNGSSATZ :
		public static int setVerkauf(string strDatum, string strNummer, string strPos, double dVKPreis)
		{
			// Records one sale per unit of quantity for a single position. Returns 1 after at
			// least one booked sale, 0 when nothing was found or a sale cannot be carried out,
			// -1/-2 for file open or select failures, and -3 to -6 for article, customer number,
			// create and booking failures.
			int iAnzAnverkauft = 0;
			bool bGefunden     = false;
			string strFiliale  = "";
			int iMenge = 0;
			string strIArtNr = "";
			int iGGPos = 0;
			string strKundNr = "";
			string strPersonalnummmer = "";
			DBDatei dbKUND_LAUFTAG = new DBDatei();
			DBDatei dbKUND_LAUDET  = new DBDatei();
			try
			{
				if (dbKUND_LAUFTAG.OpenDatei("LAUFTRAG") != DBCode.__r4success ||
					dbKUND_LAUDET.OpenDatei("LAUFDET")     != DBCode.__r4success)
				{
					// -1 means a file could not be opened.
					return -1;
				}
				if (dbKUND_LAUFTAG.select("LAUFTRAG") != DBCode.__r4success ||
					dbKUND_LAUDET.select("LAUFDET")     != DBCode.__r4success)
				{
					// -2 means an index could not be selected.
					return -2;
				}
				// The position supplies branch, quantity, article, size index and staff number;
				// the header supplies the customer number.
				if (dbKUND_LAUDET.HISSeek(strNummer + strPos) == DBCode.__r4success)
				{
					strFiliale = dbKUND_LAUDET.GetTrim("FILIALE");
					iMenge   = dbKUND_LAUDET.GetInt("MENGE");
					strIArtNr  = dbKUND_LAUDET.GetTrim("IARTNR");
					iGGPos     = dbKUND_LAUDET.GetInt("GROESSE");
					strPersonalnummmer   = dbKUND_LAUDET.GetTrim("PERS_NR");

					// The sale goes ahead only when both position and header are found.
					if (dbKUND_LAUFTAG.HISSeek(strNummer) == DBCode.__r4success)
					{
						//StandardVerkaufsDaten aus LAUFTAG holen:
						strKundNr = dbKUND_LAUFTAG.GetTrim("KUND_NR");
						bGefunden = true;
					}
				}
				//setze ‰ndeung Status in den Verkaufssatz
				if (bGefunden)
				{
					//Aktuellstes Artikel holen:
					MiroRo.Artikel.AI_Artikel Artikel = new MiroRo.Artikel.AI_Artikel(strIArtNr, true);
					// The article is loaded by its internal number; an invalid article gives -3
					// before any sale is created.
					if (Artikel.istGueltig())
					{
						// Each unit is sold separately: quantity 3 gives three sales at dVKPreis
						// each. Quantity 0 or less creates none and returns 0.
						for (int iZaehl = 0; iZaehl < iMenge; iZaehl++)
						{
							// Each sale is carried out, given the customer number, created and
							// booked, in that order; a failure at any step returns at once, and
							// units already booked remain.
							MiroRo.Verkauf.AI_Verkauf Verkauf = new MiroRo.Verkauf.AI_Verkauf(
								strDatum, strFiliale, Artikel, iGGPos, dVKPreis, strPersonalnummmer);
							if (Verkauf.durchfuehren())
							{
								if (Verkauf.setKundenNr(strKundNr) == false)
								{
									return -4; //objekt konnte KundNr nicht setzen
								}
								if (Verkauf.anlegen())
								{
									if (Verkauf.buchen())
									{
										// The result is 1 however many units were booked.
										iAnzAnverkauft = 1;
									}
									else
									{
										return -6; //objekt Buchung-Fehlgeschlagen
									}
								}
								else
								{
									return -5; //Objekt Datenbank-Anlage-Fehlgschlagen!
								}
							}
							else
							{
								// A sale that cannot be carried out returns 0 even after earlier
								// units were booked.
								return 0; //objekt Verkauf nicht durchfegeschlagen
							}
						}
					}
					else
					{
						return -3; // Artikel ung¸ltig
					}
				}
			}
			catch(HISException hisexc)
			{
				hisexc.DoMessageBox();
			}
			finally
			{
				if (dbKUND_LAUFTAG != null)
					dbKUND_LAUFTAG.Dispose();
				if ( dbKUND_LAUDET != null)
					dbKUND_LAUDET.Dispose();
			}
			// 0 when no position or header was found.
			return iAnzAnverkauft;
		}//setVerkauf
		
		//Erstelle die Rechnung in SHOP und gebe sie bei  Erfolg zur¸ck
		public static int erstelleRechnung(string strNummer)
		{
			// Creates one order for an open selection and returns its order number. Other results:
			// -100/-101 for open or select failures, -102 for an open position without a usable
			// article, 0 when nothing qualifies, or the value of 0 or less from insertAuswahl.
			DBDatei dbKUND_LAUFTAG = new DBDatei();
			DBDatei dbKUND_LAUDET  = new DBDatei();
			string strKundNr;
			DateTime dtDatum;
			ArrayList alKundAuswDB = new ArrayList();
			int iPersonalNr = 0;
			int iRet = 0;
			int iLaufdetSatzNr = 0;
			string strFiliale;
			bool bLiveStockAnpassen = MiroRo.Misc.AI_Einstellungen.VirtuellBestandKundenauswahl;
			bool bLiveStockAnpVerfua = MiroRo.Misc.AI_Einstellungen.VirtuellBestandVersand;
			try
			{
				if (dbKUND_LAUFTAG.OpenDatei("LAUFTRAG") != DBCode.__r4success ||
					dbKUND_LAUDET.OpenDatei("LAUFDET")     != DBCode.__r4success)
				{
					return -100; //‰hnlicher Returnwert wie Kopfdaten in DrareFen existieren
				}
				if (dbKUND_LAUFTAG.select("LAUFTRAG") != DBCode.__r4success ||
					dbKUND_LAUDET.select("LAUFDET")     != DBCode.__r4success)
				{
					return -101; //‰hnlicher Returnwert wie Kopfdaten in DrareFen existieren
				}
				//alle posstionen holen, bei denen eine entnahem stadtfindet ST.NR 0
				//und wo die Artnr im KUND-LAUFDET 0 ist und die eine g¸ltige AUSWAHL-Nummer besitzen
				if (dbKUND_LAUFTAG.HISSeek(strNummer) == DBCode.__r4success)
				{
					// The header handle stays on this record; the order number is later written to
					// it without another seek.
					strKundNr = dbKUND_LAUFTAG.GetTrim("KUND_NR");
					strKundNr.Trim();
					int iStatusTag = dbKUND_LAUFTAG.GetInt("Status");
					dtDatum = dbKUND_LAUFTAG.GetDatum("DATUM");
					strFiliale = dbKUND_LAUFTAG.GetTrim("Filiale");
					// Only an open header (status 0) with a customer number of a valid customer
					// and at least one position is invoiced.
					if (iStatusTag == 0 &&
						strKundNr.Length > 0 &&
						(MiroRo.Kunden.AI_Kunde.getObject(strKundNr, dbKUND_LAUFTAG.GetTrim("MANDANT")).istGueltig()) == true &&
						dbKUND_LAUDET.HISSeek(strNummer) == DBCode.__r4success)
					{
						//erste Laufdetsatznummer der AUswahl holen:
						bool bKeineGueldigenPosGefunden = false;
						// The first position's record number is kept so the second pass can
						// restart there.
						iLaufdetSatzNr = dbKUND_LAUDET.recNo();
						//pr¸fe ob es einen Artikel ohne g¸ltige Nummer gibt:
						while(!dbKUND_LAUDET.eof() && dbKUND_LAUDET.GetTrim("NUMMER") == strNummer)
						{
							// First pass: an open position with ART 100 or more, or without an
							// internal article number, stops the whole selection with -102.
							if (dbKUND_LAUDET.GetInt("Status") == 0)
							{
								if (dbKUND_LAUDET.GetInt("ART") >= 100 ||
									dbKUND_LAUDET.GetTrim("IARTNR").Length == 0)
								{
									bKeineGueldigenPosGefunden = true;
									break;
								}
							}
							dbKUND_LAUDET.HISSkip();
						}
						if (bKeineGueldigenPosGefunden)
						{
							// Returns before any order is created or any record is changed.
							return -102;
						}
						// Back to the first position for the collecting pass.
						dbKUND_LAUDET.go(iLaufdetSatzNr);
						//w‰hle nun alle Positionen aus, bei dem die Kundensoll
						//nicht auf Verkauf steht die Preiss verschieden und die ArtNr ungleich null
						while(!dbKUND_LAUDET.eof() && dbKUND_LAUDET.GetTrim("NUMMER") == strNummer)
						{
							// Second pass keeps only open positions with ART below 100 and a
							// non-empty article number; others are skipped.
							if (dbKUND_LAUDET.GetInt("Status") != 0 ||
								dbKUND_LAUDET.GetInt("ART") >= 100 ||
								dbKUND_LAUDET.GetTrim("IARTNR").Length == 0)
							{
								dbKUND_LAUDET.HISSkip();
							}
							else
							{
								//in die KundeAusDSatzStruktur kopieren:
								AuswahlDBData AusDBData = new AuswahlDBData();
								// The record number lets the later write-back reach this position
								// directly with go.
								AusDBData.iSatzNr      = dbKUND_LAUDET.recNo();
								AusDBData.strNummer    = dbKUND_LAUDET.GetTrim("NUMMER");
								AusDBData.strMandant   = dbKUND_LAUDET.GetTrim("MANDANT");
								AusDBData.strPosition  = dbKUND_LAUDET.GetTrim("POS");
								AusDBData.iArt         = dbKUND_LAUDET.GetInt("ART");
								AusDBData.strFiliale   = dbKUND_LAUDET.GetTrim("FILIALE");
								AusDBData.strKasse     = AusDBData.strNummer.Substring(0, 3); //KAnn bei KUNDAUSW LAUFTRAG oder LAUFDET stehen
								AusDBData.iStatus      = dbKUND_LAUDET.GetInt("STATUS");
								AusDBData.iMenge       = dbKUND_LAUDET.GetInt("MENGE");
								AusDBData.dIstPreis    = dbKUND_LAUDET.GetDouble("PREIS_IST");
								AusDBData.dSollPreis   = dbKUND_LAUDET.GetDouble("PREIS_SOLL");
								AusDBData.strAenderungsdatum = dbKUND_LAUDET.GetTrim("AENDDAT");
								AusDBData.strAenderungszeit  = dbKUND_LAUDET.GetTrim("AENDZEIT");
								AusDBData.strIArtNr    = dbKUND_LAUDET.GetTrim("IARTNR");
								AusDBData.strBestellnummer = dbKUND_LAUDET.GetTrim("BESTNR");
								AusDBData.strBestellposition = dbKUND_LAUDET.GetTrim("BESTPOS");
								AusDBData.strGroesse = dbKUND_LAUDET.GetTrim("GROESSE");
								AusDBData.strPersonalnummmer = dbKUND_LAUDET.GetTrim("PERS_NR");
								alKundAuswDB.Add(AusDBData);
								dbKUND_LAUDET.HISSkip();
							}
						}
					}
					//gebe die Liste der KundenAuswahlDaten an den Versanddienst :
					if (alKundAuswDB.Count >= 1)
					{
						// One order line per collected position, in file order, so arrPos[i]
						// matches the i-th collected position.
						MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS[] arrPos = new MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS[alKundAuswDB.Count];
						int izPos = 0;
						foreach (AuswahlDBData DataDB in alKundAuswDB)
						{
							arrPos[izPos] = new MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS();
							// Size and position are stored as text and converted here; non-numeric
							// text makes Convert.ToInt32 throw a FormatException.
							arrPos[izPos].iGroePos = Convert.ToInt32(DataDB.strGroesse);
							arrPos[izPos].iMenge   = DataDB.iMenge;
							arrPos[izPos].strIartNr = DataDB.strIArtNr;
							arrPos[izPos].dPreis     = DataDB.dIstPreis;
							arrPos[izPos].iPos       = Convert.ToInt32(DataDB.strPosition);
							// Overwritten on each line, so the order carries the staff number of
							// the last collected position.
							iPersonalNr = Convert.ToInt32(DataDB.strPersonalnummmer);
							izPos++;
						}
						//ShopAufruF:
						long lBestNr = MiroRo.DrareFen.AI_VersandBestellung.insertAuswahl(
							Convert.ToInt32(strNummer),
							Convert.ToInt32(strKundNr),
							arrPos, 
							strFiliale, dtDatum,
							iPersonalNr);
						// A positive number is the new order number; anything else is passed back
						// as the result.
						if (lBestNr > 0)
						{
							//verbinde die KundAuswdPositionen im LAUFTRAF un LAUFDET mit der Shop-BstNr
							dbKUND_LAUFTAG.HISLock(); dbKUND_LAUFTAG.PutZero("BESTNR", (int)lBestNr); dbKUND_LAUFTAG.unlock(); 
							izPos = 0;
							foreach (AuswahlDBData DataDB in alKundAuswDB)
							{
								// izPos grows even when go fails, so each position keeps the order
								// line with the same index.
								if (dbKUND_LAUDET.go(DataDB.iSatzNr) == DBCode.__r4success)
								{
									dbKUND_LAUDET.HISLock();
									dbKUND_LAUDET.PutZero("BESTNR", (int)lBestNr); //PRIMARY
									// BESTPOS gets the line's position number, which here equals
									// the position's own POS value.
									dbKUND_LAUDET.PutZero("BESTPOS", arrPos[izPos].iPos);
									dbKUND_LAUDET.unlock();
									// Stock is updated when either the selection or the shipping
									// setting is on; startLiveStock applies its own ART and
									// article checks.
									if (bLiveStockAnpassen || bLiveStockAnpVerfua)
									{
										startLiveStock(
											dbKUND_LAUDET.GetInt("ART"),
											dbKUND_LAUDET.GetTrim("IARTNR"),
											dbKUND_LAUDET.GetTrim("FILIALE"),
											dbKUND_LAUDET.GetInt("GROESSE")
										);
									}
								}
								izPos++;
							}
							//in AUSWAHL_RECHDRUCK<Station>.TXT BestNr reinschreiben dann
							// ValdeZa -AUSWAHL auswahl_rechdruck<Station>.txt starten.
							string strDatei = DBCode.GetSCHUH() + string.Format("AUSWAHL_RECHDRUCK{0:D03}.TXT", MiroRo.Misc.AI_Einstellungen.Station);
							// The file for each station is rewritten and passed to ValdeZa,
							// which prints the invoice. The process is only started and not waited
							// for.
							if (File.Exists(strDatei)) File.Delete(strDatei);
							//und neu schreiben:
							using (FileStream fs = File.Create(strDatei))
							{
								// GetBytes does not add the byte-order mark, so the file holds
								// only the order number as UTF-8 text.
								byte[] ret = new UTF8Encoding(true).GetBytes(lBestNr.ToString());
								fs.Write(ret, 0, ret.Length);
								fs.Close();
								//darum lassen wir es im Schuh laufen, und stoﬂen eine
								//Datei an auf die wir warten, ValdeZa.exe -AUSWAHL  strfile ausf¸hren:
								using (Process p = new Process())
								{
									// ValdeZa is looked up in the same directory as the text file,
									// given by GetSCHUH.
									p.StartInfo.FileName     = DBCode.GetSCHUH()  + "ValdeZa";
									p.StartInfo.Arguments    = string.Format("-AUSWAHL {0}", strDatei);
									p.Start();
								}
							}
							// The order number is returned as an int.
							iRet = (int)lBestNr;
						}
						else
						{
							// The caller can tell this failure from "nothing to invoice" only by
							// the sign: 0 here may also come from insertAuswahl.
							iRet = (int)lBestNr; //enth‰lt den <=0 Fehlercode
						}
					}
				}
			}
			catch(HISException hisexc)
			{
				hisexc.DoMessageBox();
			}
			finally
			{
				if (dbKUND_LAUFTAG != null)
					dbKUND_LAUFTAG.Dispose();
				if ( dbKUND_LAUDET != null)
					dbKUND_LAUDET.Dispose();
			}
			return iRet;
		}//erstelleRechnung

		/// <summary>
		/// Batch version of erstelleRechnung. Each selection number is handled only once, headers
		/// that already have an order number are skipped, and errors are collected in aFehler. All
		/// order numbers are printed together in a single ValdeZa run. Returns how many invoices
		/// were created.
		/// </summary>
		public static int erstelleRechnungenFuerAuswahl(ref ArrayList data, ref ArrayList aFehler)
		{
			DBDatei dbKUND_LAUFTAG = new DBDatei();
			DBDatei dbKUND_LAUDET  = new DBDatei();
			string strKundNr, strBestNr;
			DateTime dtDatum;
			ArrayList alKundAuswDB = new ArrayList();
			ArrayList alAusgegangeneBestNr = new ArrayList();
			int iPersonalNr = 0;
			int iLaufdetSatzNr = 0;
			string strFiliale;
			bool bLiveStockAnpassen = MiroRo.Misc.AI_Einstellungen.VirtuellBestandKundenauswahl;
			bool bLiveStockAnpVerfua = MiroRo.Misc.AI_Einstellungen.VirtuellBestandVersand;
			// Holds the selection numbers already handled, so repeated rows of one selection are
			// processed once.
			Dictionary<string, string> dictAuswahlNummern = new Dictionary<string, string>();
			// The error list is emptied at the start, so it only reports this run.
			aFehler.Clear();
			try
			{
				if (dbKUND_LAUFTAG.OpenDatei("LAUFTRAG") != DBCode.__r4success ||
					dbKUND_LAUDET.OpenDatei("LAUFDET")     != DBCode.__r4success)
				{
					return -100; //‰hnlicher Returnwert wie Kopfdaten in DrareFen existieren
				}
				if (dbKUND_LAUFTAG.select("LAUFTRAG") != DBCode.__r4success ||
					dbKUND_LAUDET.select("LAUFDET")     != DBCode.__r4success)
				{
					return -101; //‰hnlicher Returnwert wie Kopfdaten in DrareFen existieren
				}
				//Rechnungen f¸r alle Auswahlen durchf¸hren:
				foreach(AuswahlDBData AuswDaten in data)
				{
					// Cleared per row, so a selection that fails the checks below leaves an empty
					// list and creates no order.
					alKundAuswDB.Clear();
					//brauche jede Auswahlnummer nur einmal zu verarbeiten
					//da multiple Positionen manchmal als eigene Auswahlzeilen eingeschrieben sind
					if (!dictAuswahlNummern.ContainsKey(AuswDaten.strNummer))
					{
						// The number is marked as handled before any check, so a skipped or failed
						// selection is not retried by a later row.
						dictAuswahlNummern.Add(AuswDaten.strNummer, AuswDaten.strNummer);
						//alle posstionen holen, bei denen eine entnahem stadtfindet ST.NR 0
						//und wo die Artnr im KUND-LAUFDET 0 ist und die eine g¸ltige AUSWAHL-Nummer besitzen
						if (dbKUND_LAUFTAG.HISSeek(AuswDaten.strNummer) == DBCode.__r4success)
						{
							strKundNr = dbKUND_LAUFTAG.GetTrim("KUND_NR");
							strKundNr.Trim();
							// A header that already has an order number fails the check below and
							// is skipped without an error message.
							strBestNr = dbKUND_LAUFTAG.GetTrim("BESTNR");
							strBestNr.Trim();
							int iStatusTag = dbKUND_LAUFTAG.GetInt("Status");
							dtDatum = dbKUND_LAUFTAG.GetDatum("DATUM");
							strFiliale = dbKUND_LAUFTAG.GetTrim("Filiale");
							//bei bestellten noch nicht erstellte Rechnungen erzeugen:
							if (iStatusTag == 0 &&
								strBestNr.Length == 0 &&
								strKundNr.Length > 0 &&
								(MiroRo.Kunden.AI_Kunde.getObject(strKundNr, dbKUND_LAUFTAG.GetTrim("MANDANT")).istGueltig()) == true &&
								dbKUND_LAUDET.HISSeek(AuswDaten.strNummer) == DBCode.__r4success)
							{
								//erste Laufdetsatznummer der AUswahl holen:
								bool bKeineGueldigenPosGefunden = false;
								iLaufdetSatzNr = dbKUND_LAUDET.recNo();
								//pr¸fe ob es einen Artikel ohne g¸ltige Nummer gibt:
								while(!dbKUND_LAUDET.eof() && dbKUND_LAUDET.GetTrim("NUMMER") == AuswDaten.strNummer)
								{
									if (dbKUND_LAUDET.GetInt("Status") == 0)
									{
										if (dbKUND_LAUDET.GetInt("ART") >= 100 ||
											dbKUND_LAUDET.GetTrim("IARTNR").Length == 0)
										{
											bKeineGueldigenPosGefunden = true;
											break;
										}
									}
									dbKUND_LAUDET.HISSkip();
								}
								// Unlike erstelleRechnung, an unusable position only adds a
								// message naming the selection and the customer from the row, and
								// the loop goes on with the next row.
								if (bKeineGueldigenPosGefunden)
								{
									aFehler.Add(string.Format("Für die Auswahlnummer {0} konnte für den Kunden {1} keine Rechnung erstellt werden (Artikel ohne gültige Artikelnummer)!",
										AuswDaten.strNummer,
										AuswDaten.strKundenName));
									continue; //geh‰re zu FOREACH-VERARBEITUNG
								}
								// Back to the first position for the collecting pass.
								dbKUND_LAUDET.go(iLaufdetSatzNr);
								//w‰hle nun alle Positionen aus, bei dem die Kundensoll
								//nicht auf Verkauf steht die Preiss verschieden und die ArtNr ungleich null
								while(!dbKUND_LAUDET.eof() && dbKUND_LAUDET.GetTrim("NUMMER") == AuswDaten.strNummer)
								{
									if (dbKUND_LAUDET.GetInt("Status") != 0 ||
										dbKUND_LAUDET.GetInt("ART") >= 100 ||
										dbKUND_LAUDET.GetTrim("IARTNR").Length == 0)
									{
										dbKUND_LAUDET.HISSkip();
									}
									else
									{
										//in die KundeAusDSatzStruktur kopieren:
										AuswahlDBData AusDBData = new AuswahlDBData();
										AusDBData.iSatzNr      = dbKUND_LAUDET.recNo();
										AusDBData.strNummer    = dbKUND_LAUDET.GetTrim("NUMMER");
										AusDBData.strMandant   = dbKUND_LAUDET.GetTrim("MANDANT");
										AusDBData.strPosition  = dbKUND_LAUDET.GetTrim("POS");
										AusDBData.iArt         = dbKUND_LAUDET.GetInt("ART");
										AusDBData.strFiliale   = dbKUND_LAUDET.GetTrim("FILIALE");
										AusDBData.strKasse     = AusDBData.strNummer.Substring(0, 3); //KAnn bei KUNDAUSW LAUFTRAG oder LAUFDET stehen
										AusDBData.iStatus      = dbKUND_LAUDET.GetInt("STATUS");
										AusDBData.iMenge       = dbKUND_LAUDET.GetInt("MENGE");
										AusDBData.dIstPreis    = dbKUND_LAUDET.GetDouble("PREIS_IST");
										AusDBData.dSollPreis   = dbKUND_LAUDET.GetDouble("PREIS_SOLL");
										AusDBData.strAenderungsdatum = dbKUND_LAUDET.GetTrim("AENDDAT");
										AusDBData.strAenderungszeit  = dbKUND_LAUDET.GetTrim("AENDZEIT");
										AusDBData.strIArtNr    = dbKUND_LAUDET.GetTrim("IARTNR");
										AusDBData.strBestellnummer = dbKUND_LAUDET.GetTrim("BESTNR");
										AusDBData.strBestellposition = dbKUND_LAUDET.GetTrim("BESTPOS");
										AusDBData.strGroesse = dbKUND_LAUDET.GetTrim("GROESSE");
										AusDBData.strPersonalnummmer = dbKUND_LAUDET.GetTrim("PERS_NR");
										alKundAuswDB.Add(AusDBData);
										dbKUND_LAUDET.HISSkip();
									}
								}
							}
							//gebe die Liste der KundenAuswahlDaten an den Versanddienst :
							if (alKundAuswDB.Count >= 1)
							{
								// Builds the order lines as in erstelleRechnung; the staff number
								// again comes from the last collected position.
								MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS[] arrPos = new MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS[alKundAuswDB.Count];
								int izPos = 0;
								foreach (AuswahlDBData DataDB in alKundAuswDB)
								{
									arrPos[izPos] = new MiroRo.DrareFen.AI_VersandBestellung.STRUC_DOKUMENT_POS();
									arrPos[izPos].iGroePos = Convert.ToInt32(DataDB.strGroesse);
									arrPos[izPos].iMenge   = DataDB.iMenge;
									arrPos[izPos].strIartNr = DataDB.strIArtNr;
									arrPos[izPos].dPreis     = DataDB.dIstPreis;
									arrPos[izPos].iPos       = Convert.ToInt32(DataDB.strPosition);
									// Non-numeric size, position or staff text throws a
									// FormatException that the HISException handler does not
									// catch.
									iPersonalNr = Convert.ToInt32(DataDB.strPersonalnummmer);
									izPos++;
								}
								//ShopAufruF:
								long lBestNr = MiroRo.DrareFen.AI_VersandBestellung.insertAuswahl(
									Convert.ToInt32(AuswDaten.strNummer),
									Convert.ToInt32(strKundNr),
									arrPos, 
									strFiliale, dtDatum,
									iPersonalNr);
								// Only positive order numbers are written back and collected; any
								// other result adds an error message for this selection.
								if (lBestNr > 0)
								{
									//verbinde die KundAuswdPositionen im LAUFTRAF un LAUFDET mit der Shop-BstNr
									dbKUND_LAUFTAG.HISLock(); dbKUND_LAUFTAG.PutZero("BESTNR", (int)lBestNr); dbKUND_LAUFTAG.unlock(); 
									// Index into arrPos that stays aligned with the collected
									// positions even when go fails.
									izPos = 0;
									foreach (AuswahlDBData DataDB in alKundAuswDB)
									{
										if (dbKUND_LAUDET.go(DataDB.iSatzNr) == DBCode.__r4success)
										{
											dbKUND_LAUDET.HISLock();
											dbKUND_LAUDET.PutZero("BESTNR", (int)lBestNr); //PRIMARY
											dbKUND_LAUDET.PutZero("BESTPOS", arrPos[izPos].iPos);
											dbKUND_LAUDET.unlock();
											if (bLiveStockAnpassen || bLiveStockAnpVerfua)
											{
												startLiveStock(
													dbKUND_LAUDET.GetInt("ART"),
													dbKUND_LAUDET.GetTrim("IARTNR"),
													dbKUND_LAUDET.GetTrim("FILIALE"),
													dbKUND_LAUDET.GetInt("GROESSE")
												);
											}
										}
										izPos++;
									}
									//akumulieren
									alAusgegangeneBestNr.Add(lBestNr.ToString());
								}
								else
								{
									//Fehler f¸r diese Kundenranschaung ausp‰hlen:
									aFehler.Add(string.Format("Für die Auswahlnummer {0} konnte für den Kunden {1} keine Rechnung erstellt werden!",
										AuswDaten.strNummer,
										AuswDaten.strKundenName));

								}
							}
						}
					}
				}
				//bestellte BestNr zu ShuH melden
				if (alAusgegangeneBestNr.Count >= 1)
				{
					//in AUSWAHL_RECHDRUCK<Station>.TXT BestNr reinschreiben dann
					// ValdeZa -AUSWAHL auswahl_rechdruck<Station>.txt starten.
					string strDatei = DBCode.GetSCHUH() + string.Format("AUSWAHL_RECHDRUCK{0:D03}.TXT", MiroRo.Misc.AI_Einstellungen.Station);
					// One file per station; all orders of the run are printed through a single
					// ValdeZa start.
					if (File.Exists(strDatei)) File.Delete(strDatei);
					//und neu schreiben:
					using (FileStream fs = File.Create(strDatei))
					{
						// One order number per line, each ended with CR LF.
						string strText = "";
						foreach (string str in alAusgegangeneBestNr)
						{
							strText += string.Format("{0}\r\n", str);
						}
						// As in erstelleRechnung, GetBytes writes no byte-order mark.
						byte[] ret = new UTF8Encoding(true).GetBytes(strText);
						fs.Write(ret, 0, ret.Length);
						fs.Close();
						//darum lassen wir es im Schuh laufen, und stoﬂen eine
						//Datei an auf die wir warten, ValdeZa.exe -AUSWAHL  strfile ausf¸hren:
						using (Process p = new Process())
						{
							// The process is started and not waited for; disposing the Process
							// object does not stop it.
							p.StartInfo.FileName     = DBCode.GetSCHUH()  + "ValdeZa";
							p.StartInfo.Arguments    = string.Format("-AUSWAHL {0}", strDatei);
							p.Start();
						}
					}
				}
			}
			catch(HISException hisexc)
			{
				hisexc.DoMessageBox();
			}
			finally
			{
				if (dbKUND_LAUFTAG != null)
					dbKUND_LAUFTAG.Dispose();
				if ( dbKUND_LAUDET != null)
					dbKUND_LAUDET.Dispose();
			}
			// Number of orders created in this run, or -100/-101 when the files could not be
			// prepared; errors for single selections are only in aFehler.
			return alAusgegangeneBestNr.Count;
		}//erstelleRechnungenF¸rAuswahl

		/// <summary>
		/// Starts a stock entry for one article, branch and size index.
		/// </summary>
		private static void startLiveStock(int iArt, string strIArtNr, string strFiliale, int iGGPos)
		{
			// Only positions with ART below 100 and an internal article number change stock;
			// others are ignored.
			if (iArt < 100 && strIArtNr != string.Empty)
			{ 
				try
				{
					DBCode.LiveStockStarteEintrag(strIArtNr, strFiliale, iGGPos, true);
				}
				catch (Exception ex)
				{
					// Any exception is written to the log and swallowed, so a stock failure never
					// stops a status change, deletion or invoice.
					TaldeVik.DBCode.Write_Prot(string.Format("Problem bei Aufruf LiveStockStarteEintrag({0}, {1}, {2}, true):{3}", strIArtNr, strFiliale, iGGPos, ex.ToString()));
				}
			}
		}
		#endregion //Methods
	}
}
