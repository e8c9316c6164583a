/*
 * Reads a semicolon-separated article and stock CSV for one recipient firm and turns it into an
 * AI_dorraTorDataExport full import. ToAI_dorraTorDataExport works in two passes. The first pass
 * maps header names to column indices and folds the data rows into AI_ModehausShopArtikel objects.
 * Rows are grouped by brand, article number and supplier colour, with one slot per distinct EAN
 * and a stock array per branch. The second pass drops branches and articles without stock, maps
 * supplier, commodity group and colour through the OR_LIEF, OR_WGRP and OR_FARB tables, reorders
 * sizes by a configured size run, and builds the price, price-group and stock records. The column
 * indices, mapping caches and DBDatei handles are instance state filled during the call;
 * closeDateien releases the handles from the finally block and from Dispose.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using Microsoft.VisualBasic.FileIO;

using TaldeVik;

using MiroRo;
using MiroRo.Misc;
using MiroRo.Basisdaten;

using HISForm.Tools;

using WelbeRen;

using VelnoVan;


namespace NortaLia
{
	/// <summary>
	/// Importklasse für Modehaus-CSV-Format
	/// </summary>
	public class NortaLia : MiroRo.AI_Modell
	{
		#region Konstanten + Enum

		// Spalten der Importdatei
		private int m_iSpalte_FilialNr = -1;
		/// <summary>
		/// Each column index stays -1 until a header cell names that column. A -1 on a mandatory
		/// column makes the row loop skip every data row, while on an optional column (prices,
		/// stock, categories) it only leaves that field unset.
		/// </summary>
		private int m_iSpalte_ArtikelNr = -1;
		private int m_iSpalte_FarbeLieferant = -1;
		private int m_iSpalte_Groessen = -1;
		private int m_iSpalte_EAN_GTIN = -1;
		private int m_iSpalte_Hersteller_Marke = -1;
		private int m_iSpalte_WarengruppenName = -1;
		private int m_iSpalte_VKPreis_Brutto = -1;
		private int m_iSpalte_UVP_Brutto = -1;
		private int m_iSpalte_Warenbestand = -1;

		// Größengänge mit case-sensitiven Größen für die Sortierprüfung
		private SortedList<int, string[]> m_slistGroessengangSortPruefung = new SortedList<int, string[]>();

		/// <summary>
		/// VAT rate written as text into every exported article's Mehrwertsteuersatz; it is not
		/// read from the import file.
		/// </summary>
		private double m_dMwStSatz = 19.0;

		/// <summary>
		/// Upper size count handed to getListenGroessengangPruefung when the configured size runs
		/// are parsed.
		/// </summary>
		private int m_iMaxGroesse = MiroRo.Misc.AI_Einstellungen.MaxGroesse;

		private List<string> listHArtikelNr_FehlerAnzGroessen = new List<string>();
		#endregion

		#region Statische Daten
		/// <summary>
		/// Mapping caches passed by ref to the GlobaleFunktionen mapping helpers; each is recreated
		/// at the start of the second pass with an entry for the empty key.
		/// </summary>
		private SortedList<string, string> m_slistOR_LIEF = null;
		private SortedList<string, string> m_slistOR_LIEF_GLN = null;
		private List<string> m_listOR_LIEF = null;

		private SortedList<string, string> m_slistOR_FARB = null;
		private List<string> m_listOR_FARB = null;

		private SortedList<string, string> m_slistOR_WGRP = null;
		private List<string> m_listOR_WGRP = null;

		/// <summary>
		/// Table handles opened in the second pass after the CSV is read, and closed and nulled by
		/// closeDateien.
		/// </summary>
		private DBDatei m_OR_FARB = null;
		private DBDatei m_OR_LIEF = null;
		private DBDatei m_OR_WGRP = null;

		/// <summary>
		/// Result of the first pass. It stays null until the first accepted row, which is how the
		/// method detects a file with no usable article rows.
		/// </summary>
		private AI_ModehausDataExport m_ModehausData = null;

		private bool m_bTestModus = false;
		#endregion



		#region Memberfunktionen der Exportklasse
		public NortaLia()
			: base()
		{
		}

		#region Kapselung IDispose

		/// <summary>
		/// Closes the tables only when called with disposing true; m_bDisposed makes any later call
		/// a no-op.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (!this.m_bDisposed)
			{
				// Only dispose once
				if (disposing)
					this.closeDateien();

				this.m_bDisposed = true;
			}
		}
		#endregion

		/// <summary>
		/// Each table is closed only if still valid, then disposed and its field set to null, so a
		/// second call finds all fields null and does nothing.
		/// </summary>
		public override void closeDateien()
		{
			if (m_OR_FARB != null)
			{
				if (m_OR_FARB.isValid())
					m_OR_FARB.close();
				m_OR_FARB.Dispose();
				m_OR_FARB = null;
			}

			if (m_OR_LIEF != null)
			{
				if (m_OR_LIEF.isValid())
					m_OR_LIEF.close();
				m_OR_LIEF.Dispose();
				m_OR_LIEF = null;
			}

			if (m_OR_WGRP != null)
			{
				if (m_OR_WGRP.isValid())
					m_OR_WGRP.close();
				m_OR_WGRP.Dispose();
				m_OR_WGRP = null;
			}
		}

		#region Neue Import-Funktionen
		public void setTestModus(bool bTestModus)
		{
			m_bTestModus = bTestModus;
		}

		/// <summary>
		/// Erzeuge später zu importierende Datenstruktur
		/// </summary>
		/// <param name="strDateiname">Kompletter Dateiname der Importdatei</param>
		/// <param name="strUebergabeFirma">Empfängerbezeichnung</param>
		/// <param name="strORProtokoll">dorraTor-Protokolldatei</param>
		/// <param name="orData">Ergebnis des Imports</param>
		/// <param name="wait">Fortschrittsbalken</param>
		/// <returns>0 = OK, sonst kein Artikelimport</returns>
		public int ToAI_dorraTorDataExport(string strDateiname, string strUebergabeFirma, string strORProtokoll,
			out AI_dorraTorDataExport orData, ref AI_WaitForm wait)
		{
			// Declared outside the row loop because FarbeLieferant_Nummer_Name fills them by ref;
			// every row that reaches the colour step sets both before they are stored on a new
			// article.
			string strFarbeNr = "";
			string strFarbeName = "";

			// orData stays null unless at least one article survives the second pass, and the
			// method can return 0 with orData still null, so callers must check it.
			orData = null;
			// Normalises the firm number to three digits, e.g. "7" becomes "007", so it compares
			// equal to AI_Filiale.getFirma(). Non-numeric input makes Convert.ToInt32 throw before
			// anything is logged.
			strUebergabeFirma = string.Format("{0:D03}", Convert.ToInt32(strUebergabeFirma));

			/* Liste aller Filialen dieses dorraTor-Kunden beziehen. */
			string strUbergabeFirmaIni = AI_dorraTorExport.getUbergabeFirma_INI(strUebergabeFirma);
			// The protocol path is passed to getIniDatei_HisImport, and the returned ini file
			// supplies the size-run, encoding and season settings read below.
			string strINIDatei = GlobaleFunktionen.getIniDatei_HisImport("", strORProtokoll);
			// The firm-specific size-run key is tried first.
			string strGroessengangSortPruefung = MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_GROESSENGANGSORTPRUEF_{0}", strUbergabeFirmaIni), "", strINIDatei);
			// Fallback to the general key applies only when the firm-specific value is empty.
			if (strGroessengangSortPruefung == string.Empty)
				strGroessengangSortPruefung = MiroRoNET.GetIni("DORRATOR", "DORRATOR_GROESSENGANGSORTPRUEF", "", strINIDatei);
			// Parsed into m_slistGroessengangSortPruefung; its sorted keys decide which run is
			// tried first during size reordering.
			GlobaleFunktionen.getListenGroessengangPruefung(strGroessengangSortPruefung, m_iMaxGroesse, ref m_slistGroessengangSortPruefung);

			// Importliste prüfen
			if (!File.Exists(strDateiname))
			{
				// Return codes: -1 only for a missing file, -2 for unreadable files or tables, and
				// 0 otherwise, even when no article was exported.
				DBCode.Write_Prot(string.Format("Importdatei {0} nicht gefunden!", strDateiname), strORProtokoll, true);
				return -1;
			}

			// Maps the trimmed branch GLN (ILN) to the dorraTor branch number for this firm only.
			// Branches with an empty ILN are skipped, and on a duplicate GLN the first branch
			// wins. Values from the file are looked up untrimmed.
			SortedList<string, string> slistShopNrFilialNr = new SortedList<string, string>();
			foreach (AI_Filiale oFiliale in AI_Filiale.getObjList())
			{
				if (oFiliale.getFirma() == strUebergabeFirma && oFiliale.getILN().Trim() != string.Empty && !slistShopNrFilialNr.ContainsKey(oFiliale.getILN().Trim()))
					slistShopNrFilialNr.Add(oFiliale.getILN().Trim(), oFiliale.getOrHaendlerFiliale());
			}

			// Reset so that the null check after parsing reflects only this file.
			m_ModehausData = null;

			try
			{
				// Encoding.Default is used unless the ini value is exactly "UTF-8", which is also
				// the default when the key is missing. Any other spelling, e.g. "utf-8", keeps
				// Encoding.Default.
				Encoding etEncoding = Encoding.Default;
				string strEncoding = MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_ENCODING_{0}", strUbergabeFirmaIni), "UTF-8", strINIDatei);
				if (strEncoding == "UTF-8")
					etEncoding = Encoding.UTF8;

                // HasFieldsEnclosedInQuotes keeps semicolons inside quoted fields as part of the
                // field value.
                using (TextFieldParser parser = new TextFieldParser(strDateiname, etEncoding))
				{
					parser.HasFieldsEnclosedInQuotes = true;

					// Semikolon-getrennt
					parser.SetDelimiters(";");

					/* Spaltennamen einlesen. Info auch, wie viele Spalten es in dieser Datei gibt. */
					int iRow = 0;
					// Holds the header's field count; data rows with fewer fields are skipped.
					int iColCount = -1;
					string[] fields;
					try
					{
						// iRow counts every record read, and the header is row 1. It numbers
						// protocol messages and becomes the unique key under which a new article
						// is stored, so articles keep the order of their first row.
						iRow++;
						fields = parser.ReadFields();
						iColCount = fields.Length;
						// Header matching is exact and case-sensitive. "store" and "Filial Nr."
						// both select the branch column, and if a name occurs twice the later
						// column wins. Unknown headers are ignored.
						for (int j = 0; j >= 0 && j < iColCount; j++)
						{
							switch (fields[j])
							{
								case "store":
								case "Filial Nr.":
									m_iSpalte_FilialNr = j;
									break;

								case "gtin":
									m_iSpalte_EAN_GTIN = j;
									break;

								case "salesPriceGross":
									m_iSpalte_VKPreis_Brutto = j;
									break;

								case "rrp":
									m_iSpalte_UVP_Brutto = j;
									break;

								case "stockItems":
									m_iSpalte_Warenbestand = j;
									break;

								case "matCode":
									m_iSpalte_ArtikelNr = j;
									break;

								case "size":
									m_iSpalte_Groessen = j;
									break;

								case "color":
									m_iSpalte_FarbeLieferant = j;
									break;

								case "brand":
									m_iSpalte_Hersteller_Marke = j;
									break;

								case "categories":
									m_iSpalte_WarengruppenName = j;
									break;
							}
						}
					}
					catch (MalformedLineException exc)
					{
						// After a malformed header the data rows are still read, but columns never
						// matched stay -1 and rows depending on them are skipped. An empty file
						// makes ReadFields return null, and the resulting exception reaches the
						// outer catch (-2).
						DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: Falsches CSV-Format: {1}", iRow, exc.Message), strORProtokoll, true);
					}

					// First pass: each data row either updates an article or is skipped with or
					// without a protocol line.
					while (!parser.EndOfData)
					{
						try
						{
							iRow++;
							fields = parser.ReadFields();
						}
						catch (MalformedLineException exc)
						{
							DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: Falsches CSV-Format: {1}", iRow, exc.Message), strORProtokoll, true);
							// The bad record is skipped; iRow was already incremented, so later
							// row numbers stay aligned with the file.
							continue;
						}

						// Short rows are dropped silently; rows with extra fields are accepted.
						if (fields.Length < iColCount)
							continue;

						// Any exception while handling a row is swallowed, and that row is dropped
						// without a protocol line.
						try
						{
							// Pflichtfelder in Datei vorhanden?
							// 1. Filial-GLN
							string strFilialNr = "";
							string strShopFilialNr = "";
							// The branch is mandatory. A missing column skips every row silently,
							// while an empty or unknown GLN is logged per row.
							if (m_iSpalte_FilialNr > -1)
							{
								strFilialNr = fields[m_iSpalte_FilialNr];
								if (strFilialNr == string.Empty)
								{
									DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: Spalte \"Filial-Nr.\" leer", iRow), strORProtokoll, true);
									continue;
								}
								else if (!slistShopNrFilialNr.ContainsKey(strFilialNr))
								{
									DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: Unbekannte Filial-GLN {1}", iRow, strFilialNr), strORProtokoll, true);
									continue;
								}
								else
									strShopFilialNr = slistShopNrFilialNr[strFilialNr];
							}
							else
								continue;

							// 2. ArtikelNr
							string strArtikelNr = "";
							// The article number, colour, brand, size and EAN checks follow the
							// same pattern: if the column is missing the row is skipped silently,
							// and if the field is empty the row is logged and skipped (except for
							// size).
							if (m_iSpalte_ArtikelNr > -1)
							{
								strArtikelNr = fields[m_iSpalte_ArtikelNr];
								if (strArtikelNr == string.Empty)
								{
									DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: Spalte \"matCode\" (ArtikelNr) leer", iRow), strORProtokoll, true);
									continue;
								}
							}
							else
								continue;

							// 3. Farbe Lieferant
							string strFarbeLieferant = "";
							// A colour containing a space is split into number and name by
							// FarbeLieferant_Nummer_Name. Without a space the whole value is the
							// name and the number is empty, e.g. "Navy" gives number "" and name
							// "Navy".
							if (m_iSpalte_FarbeLieferant > -1)
							{
								strFarbeLieferant = fields[m_iSpalte_FarbeLieferant];
								if (strFarbeLieferant == string.Empty)
								{
									DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: Spalte \"color\" (Farbe) leer", iRow), strORProtokoll, true);
									continue;
								}
								else if (strFarbeLieferant.Contains(" "))
									GlobaleFunktionen.FarbeLieferant_Nummer_Name(strFarbeLieferant, ref strFarbeNr, ref strFarbeName, 0);
								else
								{
									strFarbeNr = "";
									strFarbeName = strFarbeLieferant;
								}
							}
							else
								continue;

							// 4. Hersteller_Marke
							string strMarke = "";
							if (m_iSpalte_Hersteller_Marke > -1)
							{
								strMarke = fields[m_iSpalte_Hersteller_Marke];
								if (strMarke == string.Empty)
								{
									DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: Spalte \"brand\" (Marke) leer", iRow), strORProtokoll, true);
									continue;
								}
							}
							else
								continue;

							// 5. Größe
							string strGroesse = "";
							// An empty size becomes "-", so a size-less article still has a
							// non-empty size text in every slot.
							if (m_iSpalte_Groessen > -1)
							{
								strGroesse = fields[m_iSpalte_Groessen];
								if (strGroesse == string.Empty)
								{
									strGroesse = "-";
								}
							}
							else
								continue;

							// 6. EAN
							string strEAN = "";
							// The EAN is mandatory because it identifies the size slot within an
							// article.
							if (m_iSpalte_EAN_GTIN > -1)
							{
								strEAN = fields[m_iSpalte_EAN_GTIN];
								if (strEAN == string.Empty)
								{
									DBCode.Write_Prot(string.Format("Fehler in Zeile {0}: Spalte \"gtin\" (EAN) leer", iRow), strORProtokoll, true);
									continue;
								}
							}
							else
								continue;

							// Ändern wegen doppelter Einträge für "Untergröße"/"Obergröße"
							string strHArtikelNr = strMarke + "_" + strArtikelNr + "_" + strFarbeLieferant;

							// Rows sharing the key brand_article_colour join one article, e.g.
							// brand "Brand", matCode "4711" and colour "01 navy" give
							// "Brand_4711_01 navy".
							AI_ModehausShopArtikel oArt;
							// Lookup goes from key to the first row number to the article; the
							// lists exist only after m_ModehausData has been created.
							if (m_ModehausData != null &&
								m_ModehausData.ListeArtikelNrFarbeZeilenNr != null &&
								m_ModehausData.ListeArtikelNrFarbeZeilenNr.ContainsKey(strHArtikelNr))
							{
								oArt = m_ModehausData.ListeZeilenNrShopArtikel[m_ModehausData.ListeArtikelNrFarbeZeilenNr[strHArtikelNr]];

								// Once the fixed size capacity is reached, further rows with a new
								// EAN for this article are dropped; the warning is written once per
								// article key, tracked in listHArtikelNr_FehlerAnzGroessen.
								if (oArt.AnzahlGroessen == AI_ModehausShopArtikel.AnzGroessenMax && Array.IndexOf(oArt.EAN_GTIN, strEAN) == -1)
								{
									if (!listHArtikelNr_FehlerAnzGroessen.Contains(strHArtikelNr))
									{
										DBCode.Write_Prot(string.Format("Für H-ArtikelNr {0} wurden zu viele Größen gemeldet. Es können maximal {1} Größen übernommen werden. Weitere Größen werden nicht verarbeitet.", strHArtikelNr, AI_ModehausShopArtikel.AnzGroessenMax), strORProtokoll, true);
										listHArtikelNr_FehlerAnzGroessen.Add(strHArtikelNr);
									}
									continue;
								}
							}
							else
							{
								// Colour, brand and commodity group come only from the first row
								// of a key; later rows with the same key never change them.
								oArt = new AI_ModehausShopArtikel();
								oArt.ArtikelNr = strHArtikelNr;
								oArt.FarbeLieferant = strFarbeLieferant;
								oArt.FarbeLieferant_Nummer = strFarbeNr;
								oArt.FarbeLieferant_Name = strFarbeName;
								oArt.Hersteller_Marke = strMarke;
								if (m_iSpalte_WarengruppenName > -1)
									oArt.WarengruppenName = fields[m_iSpalte_WarengruppenName];
							}

							int iGrIndex;
							// A known EAN reuses its slot, so size and prices from its first row
							// stand and only this row's branch stock is written. For example, EAN
							// X at branch A and then at branch B shares slot 0.
							if (oArt.AnzahlGroessen > 0 && Array.IndexOf(oArt.EAN_GTIN, strEAN) > -1)
								iGrIndex = Array.IndexOf(oArt.EAN_GTIN, strEAN);
							else
							{
								// A new EAN takes the next slot. Decimal points become commas,
								// e.g. "49.95" gives "49,95". The EAN, price, UVP and size arrays
								// stay index-aligned per slot.
								oArt.AnzahlGroessen++;
								iGrIndex = oArt.AnzahlGroessen - 1;

								if (m_iSpalte_EAN_GTIN > -1)
									oArt.EAN_GTIN[iGrIndex] = fields[m_iSpalte_EAN_GTIN];
								if (m_iSpalte_VKPreis_Brutto > -1)
									oArt.VKPreis_Brutto[iGrIndex] = fields[m_iSpalte_VKPreis_Brutto].Replace(".", ",");
								if (m_iSpalte_UVP_Brutto > -1)
									oArt.UVP_Brutto[iGrIndex] = fields[m_iSpalte_UVP_Brutto].Replace(".", ",");

								oArt.Groessen[iGrIndex] = strGroesse;
							}

							// Bestand merken
							if (m_iSpalte_Warenbestand > -1)
							{
								// Unparsable stock text leaves 0. Convert.ToInt32 rounds the
								// double, and negatives are clamped to 0, e.g. -2 becomes 0. Each
								// branch gets an array with AnzGroessenMax slots, and a repeated
								// branch and slot overwrites the value rather than adding to it.
								double dBestand = 0.0;
								double.TryParse(fields[m_iSpalte_Warenbestand], out dBestand);
								int iBestand = Math.Max(Convert.ToInt32(dBestand), 0);
								if (!oArt.Warenbestand.ContainsKey(strShopFilialNr))
									oArt.Warenbestand.Add(strShopFilialNr, new int[AI_ModehausShopArtikel.AnzGroessenMax]);
								oArt.Warenbestand[strShopFilialNr][iGrIndex] = iBestand;
							}

							// Created lazily at the first accepted row. Update false is later
							// written to orData.Update as "0".
							if (m_ModehausData == null)
							{
								m_ModehausData = new AI_ModehausDataExport();
								m_ModehausData.Update = false; // Es wird immer ein Full-Import durchgeführt
							}
							// A new article is registered with its current row number. A row
							// rejected before this point never adds its article.
							if (!m_ModehausData.ListeArtikelNrFarbeZeilenNr.ContainsKey(strHArtikelNr))
							{
								m_ModehausData.ListeArtikelNrFarbeZeilenNr.Add(strHArtikelNr, iRow);
								m_ModehausData.ListeZeilenNrShopArtikel.Add(iRow, oArt);
							}

						}
						catch (Exception)
						{ }
					}	// Ende gesamte Importdatei
				}
			}
			catch
			{
				// Exceptions outside the per-row try, such as open or encoding failures, end the
				// import with -2.
				DBCode.Write_Prot(string.Format("Importdatei {0} konnte nicht serialisiert werden!", strDateiname), strORProtokoll, true);
				return -2;
			}

			if (m_ModehausData == null)
			{
				// No row produced an article, so there is nothing to map.
				DBCode.Write_Prot(string.Format("Importdatei {0} enthält keine gültigen Artikeldaten!", strDateiname), strORProtokoll, true);
				return -2;
			}


			// jetzt alle passenden Daten holen
			List<AI_dorraTorArtikel> listOR_Artikel = new List<AI_dorraTorArtikel>();
			List<AI_dorraTorArtikelLoeschen> listOR_ArtikelLoeschen = new List<AI_dorraTorArtikelLoeschen>();

			// Always false here, because the container sets Update to false when it is created.
			bool bUpdate = m_ModehausData.Update;

			// The caches start fresh for this import, each with an entry for the empty key.
			m_slistOR_LIEF = new SortedList<string, string>();			// Key = KundenartikelNr, Value = LieferantNr
			m_slistOR_LIEF.Add("", "");
			m_slistOR_LIEF_GLN = new SortedList<string, string>();		// Key = KundenartikelNr, Value = LieferantGLN
			m_slistOR_LIEF_GLN.Add("", "");
			m_listOR_LIEF = new List<string>();

			m_slistOR_FARB = new SortedList<string, string>();			// Key = KundenartikelNr, Value = Farbe
			m_slistOR_FARB.Add("", "");
			m_listOR_FARB = new List<string>();

			m_slistOR_WGRP = new SortedList<string, string>();			// Key = KundenartikelNr, Value = WGruppe
			m_slistOR_WGRP.Add("", "");
			m_listOR_WGRP = new List<string>();

			// Each table must open and select the index of the same name. Otherwise the import
			// stops with -2 before any article is mapped.
			m_OR_FARB = new DBDatei("OR_FARB");
			if (m_OR_FARB == null || !m_OR_FARB.isValid() ||
				m_OR_FARB.select("OR_FARB") != DBCode.__r4success)
			{
				DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_FARB"), strORProtokoll, true);
				return -2;
			}

			m_OR_LIEF = new DBDatei("OR_LIEF");
			if (m_OR_LIEF == null || !m_OR_LIEF.isValid() ||
				m_OR_LIEF.select("OR_LIEF") != DBCode.__r4success)
			{
				DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_LIEF"), strORProtokoll, true);
				return -2;
			}

			m_OR_WGRP = new DBDatei("OR_WGRP");
			if (m_OR_WGRP == null || !m_OR_WGRP.isValid() ||
				m_OR_WGRP.select("OR_WGRP") != DBCode.__r4success)
			{
				DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_WGRP"), strORProtokoll, true);
				return -2;
			}

			try
			{
				// Per-article working collections, declared once and cleared before each article
				// is built.
				SortedList<string, List<AI_dorraTorArtikelBestand>> slistFilialBestaende = new SortedList<string, List<AI_dorraTorArtikelBestand>>();
				SortedList<int, AI_dorraTorArtikelVKPreis> slistVKPreise = new SortedList<int, AI_dorraTorArtikelVKPreis>();
				SortedList<int, string> slistEKBrutto = new SortedList<int, string>();
				SortedList<int, AI_dorraTorArtikelPreisgruppe> slistPreisgruppen = new SortedList<int, AI_dorraTorArtikelPreisgruppe>();

				// Set from slot numbers 1 to AnzahlGroessen in the slot loop below, so the largest
				// ends as AnzahlGroessen and closes the last price group.
				uint uiKleinsteGroesseMitBestand = 0;
				uint uiGroessteGroesseMitBestand = 0;

				#region Artikel einlesen und in interne Struktur übertragen
				// This ini value is used as STDSaison for every article; the material is fixed to
				// "0".
				string strOR_Artikelnummer_unbekannt2 = MiroRoNET.GetIni("DORRATOR", "DORRATOR_SAISONNR_UNBEKANNT", "", strINIDatei);

				string strHerstellerNr, strWarengruppenNr, strEASFarbeNr;
				string strSaison = strOR_Artikelnummer_unbekannt2;
				string strMaterial = "0";

				int iProzent = 1;
				int n1 = 0;
				// Progress range is the article count, with at least 1 so an empty list still
				// gives a valid range.
				int n2 = m_ModehausData.ListeZeilenNrShopArtikel.Values.Count;
				iProzent = GlobaleFunktionen.getWaitStep(n2);
				wait.setRange(0, Math.Max(n2, 1), iProzent);
				wait.Value = wait.Minimum;

				foreach (AI_ModehausShopArtikel oShopArtikel in m_ModehausData.ListeZeilenNrShopArtikel.Values)
				{
					GlobaleFunktionen.WaitStepIt(ref wait, iProzent, ref n1);

					// Artikelangaben prüfen nach Pflichtangaben, wenn ja, dann exportieren
					bool bArtikelImExport = true;

					// Test: Enthält Artikel vorhandenen HIS-Bestand? Wenn nein, dann Artikel überspringen!!!
					List<string> listInvalidShopFilialNr = new List<string>();
					// A branch is kept if any used slot has stock above 0, e.g. {0,0,2} is kept
					// and {0,0,0} removed. Removals are collected first because the dictionary
					// cannot change while it is enumerated.
					foreach (KeyValuePair<string, int[]> kvpFilialBestand in oShopArtikel.Warenbestand)
					{
						bool bFilialImExport = false;
						for (int i = 0; i < oShopArtikel.AnzahlGroessen; i++)
						{
							if (kvpFilialBestand.Value[i] > 0)
							{
								bFilialImExport = true;
								break;
							}
						}

						// für diese Filiale keine Bestände vorhanden, überspringen
						if (!bFilialImExport && !listInvalidShopFilialNr.Contains(kvpFilialBestand.Key))
							listInvalidShopFilialNr.Add(kvpFilialBestand.Key);
					}

					foreach (string strShopFilialInvalid in listInvalidShopFilialNr)
						oShopArtikel.Warenbestand.Remove(strShopFilialInvalid);

					// An article with no branch left is logged and not exported.
					if (oShopArtikel.Warenbestand.Count == 0)
					{
						DBCode.Write_Prot(string.Format("Artikel {0} wird übersprungen, da kein ausreichender Bestand übermittelt wurde!", oShopArtikel.ArtikelInfo), strORProtokoll, true);
						continue;
					}


					// jetzt erst einmal alle Stammdaten testen vor der Übernahme in den Export
					SortedList<string, string> slist_NichtMapbareStammdaten = new SortedList<string, string>();

					// First mapping round with false: "#" marks a value that cannot be mapped. All
					// failing values of the article are collected into one protocol line before it
					// is skipped.
					strHerstellerNr = GlobaleFunktionen.getMappingLieferant(strUebergabeFirma, "",
						oShopArtikel.Hersteller_Marke, ref m_OR_LIEF,
						ref m_slistOR_LIEF, ref m_slistOR_LIEF_GLN, ref m_listOR_LIEF, false);
					if (strHerstellerNr == "#")
						slist_NichtMapbareStammdaten.Add("Lieferant", oShopArtikel.Hersteller_Marke);

					strWarengruppenNr = GlobaleFunktionen.getMappingWarengruppe(strUebergabeFirma, "",
						oShopArtikel.WarengruppenName, ref m_OR_WGRP,
						ref m_slistOR_WGRP, ref m_listOR_WGRP, false);
					if (strWarengruppenNr == "#")
						slist_NichtMapbareStammdaten.Add("WG", oShopArtikel.WarengruppenName);

					strEASFarbeNr = GlobaleFunktionen.getMappingFarbe(strUebergabeFirma, "",
						oShopArtikel.FarbeLieferant_Name, ref m_OR_FARB,
						ref m_slistOR_FARB, ref m_listOR_FARB, false);
					if (strEASFarbeNr == "#")
						slist_NichtMapbareStammdaten.Add("Farbe", oShopArtikel.FarbeLieferant_Name);

					if (slist_NichtMapbareStammdaten.Count > 0)
					{
						DBCode.Write_Prot(GlobaleFunktionen.getTextStammdatenKeinMapping(oShopArtikel.ArtikelInfo, ref slist_NichtMapbareStammdaten, ""), strORProtokoll, true);
						continue;
					}


					// Second round with true: an empty result rejects the article. All three
					// mappings still run and log separately, and bArtikelImExport blocks the
					// export.
					strHerstellerNr = GlobaleFunktionen.getMappingLieferant(strUebergabeFirma, "",
						oShopArtikel.Hersteller_Marke, ref m_OR_LIEF,
						ref m_slistOR_LIEF, ref m_slistOR_LIEF_GLN, ref m_listOR_LIEF, true);
					if (strHerstellerNr == string.Empty)
					{
						if (oShopArtikel.Hersteller_Marke.Trim() != string.Empty)
							DBCode.Write_Prot(string.Format("Artikel {0} / Lieferant {1} {2} wird übersprungen, da kein passender HIS-Lieferant ermittelt werden konnte!", oShopArtikel.ArtikelInfo, "",
								oShopArtikel.Hersteller_Marke), strORProtokoll, true);
						else
							DBCode.Write_Prot(string.Format("Artikel {0} wird übersprungen, da kein passender HIS-Lieferant ermittelt werden konnte (kein Lieferant in Importdatei)!",
								oShopArtikel.ArtikelInfo), strORProtokoll, true);

						bArtikelImExport = false;
					}
					else if (m_slistOR_LIEF_GLN[oShopArtikel.Hersteller_Marke] == string.Empty)
					{
						DBCode.Write_Prot(string.Format("Artikel {0} / Lieferant {1} wird übersprungen, da keine GLN für HIS-Lieferant {2} eingetragen ist !", oShopArtikel.ArtikelInfo,
							oShopArtikel.Hersteller_Marke, m_slistOR_LIEF[oShopArtikel.Hersteller_Marke]), strORProtokoll, true);

						bArtikelImExport = false;
					}

					strWarengruppenNr = GlobaleFunktionen.getMappingWarengruppe(strUebergabeFirma, "",
						oShopArtikel.WarengruppenName, ref m_OR_WGRP,
						ref m_slistOR_WGRP, ref m_listOR_WGRP, true);
					if (strWarengruppenNr == string.Empty)
					{
						if (oShopArtikel.WarengruppenName.Trim() != string.Empty)
							DBCode.Write_Prot(string.Format("Artikel {0} / WG {1} {2} wird übersprungen, da keine passende HIS-WG ermittelt werden konnte!", oShopArtikel.ArtikelInfo, "",
							oShopArtikel.WarengruppenName), strORProtokoll, true);
						else
							DBCode.Write_Prot(string.Format("Artikel {0} wird übersprungen, da keine passende HIS-WG ermittelt werden konnte (keine WG in Importdatei)!",
								oShopArtikel.ArtikelInfo), strORProtokoll, true);

						bArtikelImExport = false;
					}

					strEASFarbeNr = GlobaleFunktionen.getMappingFarbe(strUebergabeFirma, "",
						oShopArtikel.FarbeLieferant_Name, ref m_OR_FARB,
						ref m_slistOR_FARB, ref m_listOR_FARB, true);
					if (strEASFarbeNr == string.Empty)
					{
						if (oShopArtikel.FarbeLieferant_Name.Trim() != string.Empty)
							DBCode.Write_Prot(string.Format("Artikel {0} / Farbe {1} {2} wird übersprungen, da keine passende HIS-Farbe ermittelt werden konnte!", oShopArtikel.ArtikelInfo, "",
							oShopArtikel.FarbeLieferant_Name), strORProtokoll, true);
						else
							DBCode.Write_Prot(string.Format("Artikel {0} wird übersprungen, da keine passende HIS-Farbe ermittelt werden konnte (keine Farbe in Importdatei)!",
								oShopArtikel.ArtikelInfo), strORProtokoll, true);

						bArtikelImExport = false;
					}

					// The season is reset to the ini default for each article.
					strSaison = strOR_Artikelnummer_unbekannt2;


					// alle Artikel sind vorhanden und haben alle Stammdaten
					if (bArtikelImExport)
					{
						try
						{
							#region Test auf notwendige Dateninhalte
							// EAN/GTIN vorhanden, Größe vorhanden, VK vorhanden?, Bestand vorhanden !!
							bool bGroesseOK = true;
							bool bEAN_OK = true;
							bool bPreis_OK = true;

							// Checks each used slot for size, EAN, and price; EANs must be 12 or
							// 13 characters long. The first failing slot is logged and the article
							// is skipped.
							for (int i = 0; i < oShopArtikel.AnzahlGroessen; i++)
							{
								if (oShopArtikel.Groessen[i] == string.Empty)
								{
									bGroesseOK = false;
									DBCode.Write_Prot(string.Format("Artikel {0} wird übersprungen, da keine Größe eingetragen ist !",
										oShopArtikel.ArtikelInfo, oShopArtikel.Groessen[i]), strORProtokoll, true);
									break;
								}

								if (oShopArtikel.EAN_GTIN[i] == string.Empty)
								{
									bEAN_OK = false;
									DBCode.Write_Prot(string.Format("Artikel {0} wird übersprungen, da für Größe {1} keine EAN eingetragen ist !",
										oShopArtikel.ArtikelInfo, oShopArtikel.Groessen[i]), strORProtokoll, true);
									break;
								}
								else if (oShopArtikel.EAN_GTIN[i].Length < 12 || oShopArtikel.EAN_GTIN[i].Length > 13)
								{
									bEAN_OK = false;
									DBCode.Write_Prot(string.Format("Artikel {0} wird übersprungen, da für Größe {1} eine EAN mit ungültiger Länge eingetragen ist !",
										oShopArtikel.ArtikelInfo, oShopArtikel.Groessen[i]), strORProtokoll, true);
									break;
								}

								if (oShopArtikel.VKPreis_Brutto[i] == string.Empty)
								{
									bPreis_OK = false;
									DBCode.Write_Prot(string.Format("Artikel {0} wird übersprungen, da für Größe {1} kein Verkaufspreis festgelegt ist !",
										oShopArtikel.ArtikelInfo, oShopArtikel.Groessen[i]), strORProtokoll, true);
									break;
								}
							}
							if (!bGroesseOK || !bEAN_OK || !bPreis_OK)
								continue;
							#endregion



							// Cleared here because these collections live outside the article
							// loop.
							slistFilialBestaende.Clear();

							slistVKPreise.Clear();

							slistEKBrutto.Clear();

							slistPreisgruppen.Clear();

							uiKleinsteGroesseMitBestand = 0;
							uiGroessteGroesseMitBestand = 0;


							// erst einmal alles holen
							AI_dorraTorArtikel orArtikel = new AI_dorraTorArtikel();

							// Both ArtikelNr and FabrikArtikelNr carry the composite
							// brand_article_colour key, and HisFarbTextErweitert carries the full
							// supplier colour text.
							orArtikel.iAktiv = 1;
							orArtikel.BildNr = "";
							orArtikel.ArtikelNr = oShopArtikel.ArtikelNr;
							orArtikel.FabrikArtikelNr = oShopArtikel.ArtikelNr;
							orArtikel.HerstellerNr = strHerstellerNr;
							orArtikel.HerstellerGLN = m_slistOR_LIEF_GLN[oShopArtikel.Hersteller_Marke];
							orArtikel.EASWarengruppenNr = strWarengruppenNr;

							orArtikel.EASFarbeNr = strEASFarbeNr;
							orArtikel.HisFarbTextErweitert = oShopArtikel.FarbeLieferant;

							orArtikel.EASMaterial = strMaterial;
							orArtikel.STDSaison = strSaison;

							orArtikel.Mehrwertsteuersatz = m_dMwStSatz.ToString();

							#region Reihenfolge der Größen im Warenkorb ggf. ändern

							// Configured runs are tried in key order, and the first run that
							// contains every size of the article (exact, case-sensitive match)
							// decides the order. iGroesseNeu[old slot] holds the new position in
							// run order. For example, run {"S","M","L"} with sizes ["L","S"] gives
							// iGroesseNeu = [1,0] and sizes ["S","L"].
							foreach (int iGrKey in m_slistGroessengangSortPruefung.Keys)
							{
								if (m_slistGroessengangSortPruefung[iGrKey] == null || m_slistGroessengangSortPruefung[iGrKey].Length < 1)
									continue;

								string[] strCaseSensitiveGroessen = m_slistGroessengangSortPruefung[iGrKey];

								bool bGroessenAlleEnthalten = true;
								for (int i = 0; i < oShopArtikel.AnzahlGroessen; i++)
								{
									if (!strCaseSensitiveGroessen.Contains(oShopArtikel.Groessen[i]))
									{
										bGroessenAlleEnthalten = false;
										break;
									}
								}

								if (bGroessenAlleEnthalten)
								{
									// case-sensitive-Treffer Groessengang
									int[] iGroesseNeu = new int[oShopArtikel.AnzahlGroessen];

									int iPosControl = 0;
									foreach (string strGroesse in strCaseSensitiveGroessen)
									{
										if (Array.IndexOf(oShopArtikel.Groessen, strGroesse) > -1)
										{
											iGroesseNeu[Array.IndexOf(oShopArtikel.Groessen, strGroesse)] = iPosControl;
											iPosControl++;
										}
									}

									// Scratch copies, so each parallel array (size, EAN, VK, UVP,
									// branch stock) is scattered from an unchanged source and all
									// slots stay aligned.
									string[] strGroesse2 = new string[oShopArtikel.AnzahlGroessen];
									int[] iBestand = new int[oShopArtikel.AnzahlGroessen];

									for (int i = 0; i < oShopArtikel.AnzahlGroessen; i++)
										strGroesse2[i] = oShopArtikel.Groessen[i];
									for (int i = 0; i < oShopArtikel.AnzahlGroessen; i++)
										oShopArtikel.Groessen[iGroesseNeu[i]] = strGroesse2[i];

									for (int i = 0; i < oShopArtikel.AnzahlGroessen; i++)
										strGroesse2[i] = oShopArtikel.EAN_GTIN[i];
									for (int i = 0; i < oShopArtikel.AnzahlGroessen; i++)
										oShopArtikel.EAN_GTIN[iGroesseNeu[i]] = strGroesse2[i];

									for (int i = 0; i < oShopArtikel.AnzahlGroessen; i++)
										strGroesse2[i] = oShopArtikel.VKPreis_Brutto[i];
									for (int i = 0; i < oShopArtikel.AnzahlGroessen; i++)
										oShopArtikel.VKPreis_Brutto[iGroesseNeu[i]] = strGroesse2[i];

									for (int i = 0; i < oShopArtikel.AnzahlGroessen; i++)
										strGroesse2[i] = oShopArtikel.UVP_Brutto[i];
									for (int i = 0; i < oShopArtikel.AnzahlGroessen; i++)
										oShopArtikel.UVP_Brutto[iGroesseNeu[i]] = strGroesse2[i];


									foreach (string strFilialNr in oShopArtikel.Warenbestand.Keys)
									{
										for (int i = 0; i < oShopArtikel.AnzahlGroessen; i++)
											iBestand[i] = oShopArtikel.Warenbestand[strFilialNr][i];
										for (int i = 0; i < oShopArtikel.AnzahlGroessen; i++)
											oShopArtikel.Warenbestand[strFilialNr][iGroesseNeu[i]] = iBestand[i];
									}

									// Only the first matching run is applied.
									break;
								}
							}
							#endregion



							// Builds one record per slot with a 1-based index, e.g. slot 0 gets
							// GrIndex "1". VK1 is the file price, while VK2, VK3 and the gross
							// purchase price are "0,00".
							for (int i = 0; i < oShopArtikel.AnzahlGroessen; i++)
							{
								int iGrIndex = i + 1;

								// Artikel-Mindestgröße und Maximalgröße auf Bestand prüfen, davon die Standardmindestdaten abhängig machen
								if (uiKleinsteGroesseMitBestand == 0 || iGrIndex < uiKleinsteGroesseMitBestand)
									uiKleinsteGroesseMitBestand = (uint)iGrIndex;
								if (uiGroessteGroesseMitBestand == 0 || iGrIndex > uiGroessteGroesseMitBestand)
									uiGroessteGroesseMitBestand = (uint)iGrIndex;

								#region Preise
								if (!slistVKPreise.ContainsKey(iGrIndex))
								{
									slistVKPreise.Add(iGrIndex, new AI_dorraTorArtikelVKPreis());

									slistVKPreise[iGrIndex].GrIndex = iGrIndex.ToString();
									slistVKPreise[iGrIndex].Groesse = oShopArtikel.Groessen[i];
									slistVKPreise[iGrIndex].EAN = oShopArtikel.EAN_GTIN[i];

									slistVKPreise[iGrIndex].Waehrung = "EUR";
									slistVKPreise[iGrIndex].VK1 = oShopArtikel.VKPreis_Brutto[i];
									slistVKPreise[iGrIndex].VK2 = "0,00";
									slistVKPreise[iGrIndex].VK3 = "0,00";

									slistVKPreise[iGrIndex].VKPreis = slistVKPreise[iGrIndex].VK1;
								}

								if (!slistEKBrutto.ContainsKey(iGrIndex))
								{
									slistEKBrutto.Add(iGrIndex, "0,00");
								}
								#endregion
								#region Bestände
								// Each branch gets one stock entry per slot. A quantity above
								// 65535 makes Convert.ToUInt16 throw, and the per-article catch
								// logs it and drops the article.
								foreach (KeyValuePair<string, int[]> kvpFilialBestand in oShopArtikel.Warenbestand)
								{
									if (!slistFilialBestaende.ContainsKey(kvpFilialBestand.Key))
										slistFilialBestaende.Add(kvpFilialBestand.Key, new List<AI_dorraTorArtikelBestand>());

									AI_dorraTorArtikelBestand orBestand = new AI_dorraTorArtikelBestand();
									orBestand.GrIndex = iGrIndex.ToString();
									orBestand.GrTxt = oShopArtikel.Groessen[i];
									orBestand.EAN = oShopArtikel.EAN_GTIN[i];
									orBestand.Menge = Convert.ToUInt16(Math.Max(kvpFilialBestand.Value[i], 0));

									slistFilialBestaende[kvpFilialBestand.Key].Add(orBestand);
								}
								#endregion
							}


							// Filialbestände
							orArtikel.BestaendeFilialen = new AI_dorraTorArtikelBestaendeFilialen();
							// Branches are written in the sorted list's key order, one
							// BestandFiliale per branch with stock.
							orArtikel.BestaendeFilialen.BestandFiliale = new AI_dorraTorArtikelBestandFiliale[slistFilialBestaende.Count];
							int iFilCount = 0;
							foreach (KeyValuePair<string, List<AI_dorraTorArtikelBestand>> kvpFilialBestaende in slistFilialBestaende)
							{
								orArtikel.BestaendeFilialen.BestandFiliale[iFilCount] = new AI_dorraTorArtikelBestandFiliale();
								orArtikel.BestaendeFilialen.BestandFiliale[iFilCount].Filiale = kvpFilialBestaende.Key;
								orArtikel.BestaendeFilialen.BestandFiliale[iFilCount].Bestand = kvpFilialBestaende.Value.ToArray();
								iFilCount++;
							}




							// alle VK's ermittelt
							// hat jede Gr. gleichen VK? wenn ja, dann eine Gruppe, wenn nein, dann mehrere Preisgruppen
							orArtikel.VKPreise = new AI_dorraTorArtikelVKPreise();
							// Prices are written in slot order, one entry per size.
							orArtikel.VKPreise.VKPreis = slistVKPreise.Values.ToArray();

							// Consecutive slots with equal VKPreis, VK1 and VK2 share a group. A
							// change closes the previous group at the slot before it and opens a
							// new one that provisionally ends at the largest slot. For example,
							// prices 49,95, 49,95, 59,95 give group 01 for slots 01-02 and group
							// 02 for 03-03.
							int iPreisCount = 0;
							foreach (KeyValuePair<int, AI_dorraTorArtikelVKPreis> kvpVKPreis in slistVKPreise)
							{
								if (iPreisCount == 0 || (kvpVKPreis.Value.VKPreis != slistPreisgruppen[iPreisCount].VKPreis || kvpVKPreis.Value.VK1 != slistPreisgruppen[iPreisCount].VK1 || kvpVKPreis.Value.VK2 != slistPreisgruppen[iPreisCount].VK2))
								{
									int iGrIndex = kvpVKPreis.Key;

									if (iPreisCount > 0)
										slistPreisgruppen[iPreisCount].BisGrIndex = string.Format("{0:D02}", iGrIndex - 1);

									iPreisCount++;
									slistPreisgruppen.Add(iPreisCount, new AI_dorraTorArtikelPreisgruppe());

									slistPreisgruppen[iPreisCount].GruppenNr = string.Format("{0:D02}", iPreisCount);
									slistPreisgruppen[iPreisCount].VonGrIndex = string.Format("{0:D02}", iGrIndex);
									slistPreisgruppen[iPreisCount].BisGrIndex = string.Format("{0:D02}", uiGroessteGroesseMitBestand);
									slistPreisgruppen[iPreisCount].VonGroesse = "";
									slistPreisgruppen[iPreisCount].BisGroesse = "";


									slistPreisgruppen[iPreisCount].Waehrung = "EUR";
									// The purchase price comes from the group's first slot.
									slistPreisgruppen[iPreisCount].EKBrutto = slistEKBrutto[kvpVKPreis.Key];

									slistPreisgruppen[iPreisCount].VKPreis = kvpVKPreis.Value.VK1;
									slistPreisgruppen[iPreisCount].VK1 = kvpVKPreis.Value.VK1;
									slistPreisgruppen[iPreisCount].VK2 = kvpVKPreis.Value.VK2;
									slistPreisgruppen[iPreisCount].VK3 = kvpVKPreis.Value.VK3;
								}
							}

							orArtikel.Preisgruppen = new AI_dorraTorArtikelPreisgruppen();
							orArtikel.Preisgruppen.Preisgruppe = slistPreisgruppen.Values.ToArray();


							// Artikel zum Import freigeben!
							listOR_Artikel.Add(orArtikel);
						}
						catch (Exception e)
						{
							DBCode.Write_Prot(string.Format("Fehler bei Verarbeitung von Artikel {0}: {1}", oShopArtikel.ArtikelInfo, e.ToString()), strORProtokoll, true);
						}
					}
				}	// Ende foreach Artikel
				#endregion



				// Only when at least one article passed is orData created; otherwise it stays null
				// and the method still returns 0.
				if (listOR_Artikel.Count > 0)
				{
					orData = new AI_dorraTorDataExport();

					orData.Artikeldaten = new AI_dorraTorArtikeldaten();
					orData.Artikeldaten.Artikel = listOR_Artikel.ToArray();
					orData.GeloeschteArtikel = new AI_dorraTorGeloeschteArtikel();
					orData.GeloeschteArtikel.Artikel = listOR_ArtikelLoeschen.ToArray();


					// Datum and Zeit are left empty, and Update is "0" because this is always a
					// full import.
					orData.dorraTor = "0100";
					orData.Datum = "";
					orData.Zeit = "";
					orData.Update = bUpdate ? "1" : "0";

					orData.ShopDaten = new AI_dorraTorDaten();
					orData.ShopDaten.OR_Firma = strUebergabeFirma;
				}
			}
			catch (Exception e)
			{
				// A failure in the second pass is logged and the method still returns 0; orData
				// keeps whatever had been assigned before.
				DBCode.Write_Prot(string.Format("Artikel {0}: Fehler bei Verarbeitung {1}", "", e.ToString()), strORProtokoll, true);
			}
			finally
			{
				// The tables are closed on every exit from this try, including exceptions.
				closeDateien();
			}

			// Success here only means the file was read; whether anything is exported is shown by
			// orData.
			return 0;
		}

		#endregion



		#endregion
	}
}
