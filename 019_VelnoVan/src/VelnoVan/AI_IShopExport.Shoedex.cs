/*
 * Builds shop exports from article data and imports product pictures from Shoedex. The export side
 * writes one semicolon-separated CSV line per active article, with per-size values joined by '#',
 * or serializes the same export object to XML. The import side fetches *.JPG files by FTP or from
 * a network share into the temp folder "<DBF>Shoedex". It then renames and moves them into
 * per-article folders under the picture path and starts WinShow32 once per affected article.
 * ShoedexImport runs the fetch and then the assignment, and that temp folder is the only state the
 * two steps share. Instance methods read settings from m_Einstellungen, while the static ones load
 * their own copy with LeseIni.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Globalization;
using TaldeVik;
using System.Collections;
using System.Diagnostics;
using System.Windows.Forms;
using System.Net;


namespace VelnoVan
{
  public partial class AI_IShopExport : MiroRo.AI_Modell
  {

    //*********************************************************************
    public int SchreibeCSVExport(string strIShopNr, AI_IShopCSVDataExport Export, string strDebugDatei, string strIniDatei)
    //*********************************************************************
    {
      // The method returns Ok on every path that finishes, and IO or conversion exceptions reach
      // the caller. When the debug file is empty it is derived from the shop number, and the INI
      // name is resolved with it. Here both are only passed on to BackupXML.
      int iRun = (int)Return.Ok;
      if (strDebugDatei == string.Empty)
      {
        strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);
      }
      strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);

      // The file name is relative, so the file lands in the process's current directory.
      // FileMode.Create overwrites an earlier export for the same shop number.
      string strExportFile = "HisExport_" + strIShopNr + ".csv";
      StreamWriter strWriterCSVExport;
      string strSchreibeZeile;
      // There are two separators: ';' splits columns and '#' splits per-size values inside one
      // column. For example, a stock column reads "2#0#5#".
      string strTrenner = ";";
      string strTrenner2 = "#";
      string strKu;

      // bQuadatoMenge drives a size filter used by the price, highest VK1, size, stock, minimum
      // stock and delivery status columns. When it is true, only sizes whose Bestand entry has
      // Menge >= 1 are written, and none are written if Bestand is null.
      bool bQuadatoMenge = DBMem.GetMemBool("SYSTEM.MEM", "P_QUADATO");

      // The current culture's format is cloned and '.' is forced as the decimal separator. This
      // way 59.9 comes out as "59.90" even on a system whose default would be "59,90".
      NumberFormatInfo strNumberFormat = (NumberFormatInfo)NumberFormatInfo.CurrentInfo.Clone();
      strNumberFormat.NumberDecimalSeparator = ".";

      // Encoding.Default is the system ANSI code page, so umlauts in the texts are written as
      // single bytes.
      strWriterCSVExport = new StreamWriter(new FileStream(strExportFile, FileMode.Create), Encoding.Default);
      // The Mifitto variant adds a trailing GTIN column. This header and the extra field appended
      // at the end of each line must stay in step.
      if (m_Einstellungen.bCSVMifitto)
      {
        strWriterCSVExport.WriteLine("Artikelname;Preis;Kurzbeschreibung;kleines Bild;Artikelnr;grosses Bild;ausführliche Beschreibung;Zusatz für Detailansicht;Artikeleigenschaften;Mehrwertsteursatz;Cross Selling;Produktgruppenid;Lagerbestand;Mindestlagerbestand;Lieferstatus;UVP;Hersteller;Kennung freie Felder;aktiv;GTIN");
      }
      else
      {
        strWriterCSVExport.WriteLine("Artikelname;Preis;Kurzbeschreibung;kleines Bild;Artikelnr;grosses Bild;ausführliche Beschreibung;Zusatz für Detailansicht;Artikeleigenschaften;Mehrwertsteursatz;Cross Selling;Produktgruppenid;Lagerbestand;Mindestlagerbestand;Lieferstatus;UVP;Hersteller;Kennung freie Felder;aktiv");
      }
      double dVkPreis = -1.0;
      bool bPreisdifferenz = false;
      bool bZufall = false;
      bool bUvpPreisdifferenz = false;
      // iRandom is only filled in the "Z" branch, where it maps each output position to an article
      // index.
      int[] iRandom = new int[Export.Artikeldaten.Artikel.Length];
      int iArtikelNr = 0;

      // "F" sorts the article array in place with AI_SortFabArtNr. "Z" keeps the array order but
      // builds a random output order. Any other value sorts with AI_SortArtikelNr.
      string aa = m_Einstellungen.strSortierung.ToUpper();
      switch (aa)
      {
      case "F":
          {
            IComparer MyComparer = new AI_SortFabArtNr();
            Array.Sort(Export.Artikeldaten.Artikel, MyComparer);
            break;
          }
      case "Z":
          {
            bZufall = true;
            int iIx = 0;
            DateTime dt = DateTime.Now;
            // Seeding from the clock ticks gives a different order on each run.
            Random rnd = new Random((int)dt.Ticks);
            for (int i = 0; i < Export.Artikeldaten.Artikel.Length; i++)
            {
              iRandom[i] = -1;
            }
            // Each index i goes into a randomly drawn free slot, redrawing until a slot still
            // holding -1 is hit. With 3 articles, draws of 2, 0, then 2 (taken) and 1 give iRandom
            // = {1, 2, 0}, so the output order is article 1, 2, 0. The last placements need more
            // redraws as the array fills.
            for (int i = 0; i < Export.Artikeldaten.Artikel.Length; i++)
            {
              iIx = rnd.Next(Export.Artikeldaten.Artikel.Length);
              while (iRandom[iIx] != -1)
              {
                iIx = rnd.Next(Export.Artikeldaten.Artikel.Length);
              }
              iRandom[iIx] = i;
            }
            break;
          }
      default:
          {
            IComparer MyComparer = new AI_SortArtikelNr();
            Array.Sort(Export.Artikeldaten.Artikel, MyComparer);
            break;
          }
      }

      for (int i = 0; i < Export.Artikeldaten.Artikel.Length; i++)
      {
        if (bZufall)
        {
          iArtikelNr = iRandom[i];
        }
        else
        {
          iArtikelNr = i;
        }

        // Articles with iAktiv == 0 produce no line at all.
        if ((Export.Artikeldaten.Artikel[iArtikelNr].iAktiv) != 0)
        {

          strSchreibeZeile = "";
          // The first column gets the trimmed FabrikArtikelNr.
          strSchreibeZeile += Export.Artikeldaten.Artikel[iArtikelNr].FabrikArtikelNr.TrimEnd() + strTrenner;

          dVkPreis = -1.0;
          bPreisdifferenz = false;
          bUvpPreisdifferenz = false;
          // The first pass compares every VKPreis entry with the first one and with its own VK1.
          // Prices of 59.90, 59.90 and 64.90 set bPreisdifferenz, and a size with VKPreis 49.90
          // and VK1 59.90 sets bUvpPreisdifferenz. If VKPreis is null, the price column stays
          // empty.
          if (Export.Artikeldaten.Artikel[iArtikelNr].VKPreise.VKPreis != null)
          {
            for (int j = 0; j < Export.Artikeldaten.Artikel[iArtikelNr].VKPreise.VKPreis.Length; j++)
            {
              double dPreis = Convert.ToDouble(Export.Artikeldaten.Artikel[iArtikelNr].VKPreise.VKPreis[j].VKPreis);

              if (dVkPreis == -1.0)
              {
                dVkPreis = dPreis;
              }
              if (dVkPreis != dPreis)
              {
                bPreisdifferenz = true;
              }
              if (dPreis != Convert.ToDouble(Export.Artikeldaten.Artikel[iArtikelNr].VKPreise.VKPreis[j].VK1))
              {
                bUvpPreisdifferenz = true;
              }
            }

            // When prices differ, each kept size's price is written with a trailing '#', e.g.
            // "59.90#59.90#64.90#". When they are equal, only VKPreis[0] is written, without '#'.
            if (bPreisdifferenz)
            {
              for (int j = 0; j < Export.Artikeldaten.Artikel[iArtikelNr].VKPreise.VKPreis.Length; j++)
              {
                // When the P_QUADATO flag is set, sizes with no stock are left out. This relies
                // on Bestand having at least as many entries as VKPreis, so that index j lines up
                // with the same size.
                if ((bQuadatoMenge == true && Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand != null && Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand[j].Menge >= 1) || (bQuadatoMenge == false))
                {
                  strSchreibeZeile += String.Format(strNumberFormat, "{0:#.00}", Convert.ToDouble(Export.Artikeldaten.Artikel[iArtikelNr].VKPreise.VKPreis[j].VKPreis)) + strTrenner2;
                }
              }
            }
            else
            {
              strSchreibeZeile += String.Format(strNumberFormat, "{0:#.00}", Convert.ToDouble(Export.Artikeldaten.Artikel[iArtikelNr].VKPreise.VKPreis[0].VKPreis));
            }
          }

          strSchreibeZeile += strTrenner;

          // Only the first short description is used. CR LF becomes "<br>" so the text stays on
          // one CSV line.
          if (Export.Artikeldaten.Artikel[iArtikelNr].Kurzbeschreibungen.Kurzbeschreibung != null)
          {
            strKu = Export.Artikeldaten.Artikel[iArtikelNr].Kurzbeschreibungen.Kurzbeschreibung[0].Text.TrimEnd();
            strKu = strKu.Replace("\r\n", "<br>");
            // Strichpunkt als Trennzeichen im Export ist nicht erwünscht: Strichpunkt durch Komma ersetzen
            strSchreibeZeile += strKu.Replace(';', ',') + strTrenner;
          }
          else
          {
            strSchreibeZeile += strTrenner;
          }

          // The picture columns are built from BildNr with fixed suffixes, so BildNr 4711 gives
          // "4711_list.JPG" and "4711_detail.JPG". The internal ArtikelNr goes between them.
          strSchreibeZeile += Export.Artikeldaten.Artikel[iArtikelNr].BildNr + "_list.JPG" + strTrenner;
          strSchreibeZeile += Export.Artikeldaten.Artikel[iArtikelNr].ArtikelNr + strTrenner;
          strSchreibeZeile += Export.Artikeldaten.Artikel[iArtikelNr].BildNr + "_detail.JPG" + strTrenner;

          // The long description gets the same CR LF and semicolon treatment as the short one, and
          // again only its first entry is used.
          if (Export.Artikeldaten.Artikel[iArtikelNr].Beschreibungen.Beschreibung != null)
          {
            strKu = Export.Artikeldaten.Artikel[iArtikelNr].Beschreibungen.Beschreibung[0].Text.TrimEnd();
            strKu = strKu.Replace("\r\n", "<br>");
            strSchreibeZeile += strKu.Replace(';', ',') + strTrenner;
          }
          else
          {
            strSchreibeZeile += strTrenner;
          }

          // The detail column is filled only when some price differs from its VK1. With differing
          // prices it shows the highest VK1 among the kept sizes, starting from 0.0, so VK1 values
          // 79.90 and 89.90 give "89.90 EUR". Otherwise VKPreis[0].VK1 is used.
          if (bUvpPreisdifferenz)
          {
            if (Export.Artikeldaten.Artikel[iArtikelNr].VKPreise.VKPreis != null)
            {
              if (bPreisdifferenz)
              {
                double dVkUVPpreis = 0.0;
                for (int j = 0; j < Export.Artikeldaten.Artikel[iArtikelNr].VKPreise.VKPreis.Length; j++)
                {
                  if ((bQuadatoMenge == true && Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand != null && Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand[j].Menge >= 1) || (bQuadatoMenge == false))
                  {
                    if (Convert.ToDouble(Export.Artikeldaten.Artikel[iArtikelNr].VKPreise.VKPreis[j].VK1) > dVkUVPpreis)
                    {
                      dVkUVPpreis = Convert.ToDouble(Export.Artikeldaten.Artikel[iArtikelNr].VKPreise.VKPreis[j].VK1);
                    }
                  }
                }
                strSchreibeZeile += String.Format(strNumberFormat, "{0:#.00} EUR", dVkUVPpreis);
              }
              else
              {
                strSchreibeZeile += String.Format(strNumberFormat, "{0:#.00} EUR", Convert.ToDouble(Export.Artikeldaten.Artikel[iArtikelNr].VKPreise.VKPreis[0].VK1));
              }
            }
            strSchreibeZeile += strTrenner;
          }
          else
          {
            strSchreibeZeile += strTrenner;
          }

          // Each size text gets ',' replaced by '.' and ends with ',', so "42,5" and "43" give
          // "42.5,43,". The filter indexes Bestand by the size position j.
          if (Export.Artikeldaten.Artikel[iArtikelNr].Groessengang.Groesse != null)
          {
            for (int j = 0; j < Export.Artikeldaten.Artikel[iArtikelNr].Groessengang.Groesse.Length; j++)
            {
              if ((bQuadatoMenge == true && Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand != null && Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand[j].Menge >= 1) || (bQuadatoMenge == false))
              {
                strSchreibeZeile += Export.Artikeldaten.Artikel[iArtikelNr].Groessengang.Groesse[j].Text.Replace(',', '.') + ",";
              }
            }
          }
          strSchreibeZeile += strTrenner;
          // The VAT rate is formatted like a price, so 19 becomes "19.00".
          strSchreibeZeile += String.Format(strNumberFormat, "{0:#.00}", Convert.ToDouble(Export.Artikeldaten.Artikel[iArtikelNr].Mehrwertsteuersatz)) + strTrenner;

          // Each linked article's ArtikelNr is listed with a trailing ','. The column stays empty
          // when CSArtikel is null.
          if (Export.Artikeldaten.Artikel[iArtikelNr].CrossSelling.CSArtikel != null)
          {
            for (int j = 0; j < Export.Artikeldaten.Artikel[iArtikelNr].CrossSelling.CSArtikel.Length; j++)
            {
              strSchreibeZeile += Export.Artikeldaten.Artikel[iArtikelNr].CrossSelling.CSArtikel[j].ArtikelNr + ",";
            }
          }

          strSchreibeZeile += strTrenner;

          // The product group column holds WarengruppenID first, then every non-empty KategorieID,
          // all comma-terminated, e.g. "12,305,307,".
          if (Export.Artikeldaten.Artikel[iArtikelNr].WarengruppenID.Length > 0)
            strSchreibeZeile += Export.Artikeldaten.Artikel[iArtikelNr].WarengruppenID + ",";

          if (Export.Artikeldaten.Artikel[iArtikelNr].Kategorien.Kategorie != null)
          {
            for (int j = 0; j < Export.Artikeldaten.Artikel[iArtikelNr].Kategorien.Kategorie.Length; j++)
            {
              if (Export.Artikeldaten.Artikel[iArtikelNr].Kategorien.Kategorie[j].KategorieID.Length > 0)
                strSchreibeZeile += Export.Artikeldaten.Artikel[iArtikelNr].Kategorien.Kategorie[j].KategorieID + ",";
            }
          }
          strSchreibeZeile += strTrenner;

          // Stock is written per kept size, each value terminated by '#'.
          if (Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand != null)
          {
            for (int j = 0; j < Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand.Length; j++)
            {
              if ((bQuadatoMenge == true && Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand[j].Menge >= 1) || (bQuadatoMenge == false))
              {
                strSchreibeZeile += "" + Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand[j].Menge + strTrenner2;
              }
            }
          }
          strSchreibeZeile += strTrenner;

          // The minimum stock column writes a fixed "0#" for each kept size, so it has as many
          // entries as the stock column.
          if (Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand != null)
          {
            for (int j = 0; j < Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand.Length; j++)
            {
              if ((bQuadatoMenge == true && Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand[j].Menge >= 1) || (bQuadatoMenge == false))
              {
                strSchreibeZeile += "0" + strTrenner2;
              }
            }
          }
          strSchreibeZeile += strTrenner;
          if (Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand != null)
          {
            //--- Option Lieferstatus 3
            for (int j = 0; j < Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand.Length; j++)
            {
              // With IXBEVIO the size filter is skipped, so every size gets a delivery status. In
              // stock is 1. Out of stock is 3 for HerstellerNr "000001" and 4 for every other
              // maker.
              if (m_Einstellungen.bIXBEVIO == true)
              {
                if (Export.Artikeldaten.Artikel[iArtikelNr].HerstellerNr == "000001")
                {
                  strSchreibeZeile += ((Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand[j].Menge) > 0 ? "1" : "3") + strTrenner2;
                }
                else
                {
                  strSchreibeZeile += ((Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand[j].Menge) > 0 ? "1" : "4") + strTrenner2;
                }
              }
              else
              {
                // Without IXBEVIO the normal size filter applies. If that filter is on, only sizes
                // with Menge >= 1 remain, so every value written is 1. If it is off, out-of-stock
                // sizes get 4.
                if ((bQuadatoMenge == true && Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand[j].Menge >= 1) || (bQuadatoMenge == false))
                {
                  strSchreibeZeile += ((Export.Artikeldaten.Artikel[iArtikelNr].Bestaende.Bestand[j].Menge) > 0 ? "1" : "4") + strTrenner2;
                }
              }
            }
          }
          strSchreibeZeile += strTrenner;

          // This second separator leaves the UVP column empty.
          strSchreibeZeile += strTrenner;
          strSchreibeZeile += Export.Artikeldaten.Artikel[iArtikelNr].HerstellerName + strTrenner;

          // FarbID goes into the "Kennung freie Felder" column, which stays empty when FarbID has
          // no characters.
          if (Export.Artikeldaten.Artikel[iArtikelNr].FarbID.Length > 0)
            strSchreibeZeile += Export.Artikeldaten.Artikel[iArtikelNr].FarbID;
          strSchreibeZeile += strTrenner;
          // The active flag is written as its number. Inactive articles were skipped above, so it
          // is never 0 here.
          strSchreibeZeile += string.Format("{0}", Export.Artikeldaten.Artikel[iArtikelNr].iAktiv);
          if (m_Einstellungen.bCSVMifitto)
          {
            strSchreibeZeile += strTrenner;
            // GTIN lists the trimmed EAN of every size with a trailing ','. No stock filter
            // applies here.
            if (Export.Artikeldaten.Artikel[iArtikelNr].Groessengang.Groesse != null)
            {
              for (int j = 0; j < Export.Artikeldaten.Artikel[iArtikelNr].Groessengang.Groesse.Length; j++)
              {
                strSchreibeZeile += Export.Artikeldaten.Artikel[iArtikelNr].Groessengang.Groesse[j].EAN.Trim() + ",";
              }
            }
          }

          strWriterCSVExport.WriteLine(strSchreibeZeile);
        }


      }
      // The writer is closed before BackupXML, so the written lines are flushed to the file before
      // it is handed over.
      strWriterCSVExport.Close();

      BackupXML(strIShopNr, strExportFile, strDebugDatei, strIniDatei);

      return iRun;
    }



    //*********************************************************************
    public int SchreibeCSV_XMLExport(string strIShopNr, AI_IShopCSVDataExport Export)
    //*********************************************************************
    {
      // The whole export object, inactive articles included, is serialized to "HisExport_<nr>.xml"
      // in the current directory, indented one tab per level. A null encoding makes XmlTextWriter
      // write UTF-8 and leave out the encoding attribute. Serializer or IO exceptions reach the
      // caller, and otherwise the method returns Ok.
      int iRun = (int)Return.Ok;
      string strExportFile;
      XmlSerializer serializer;
      XmlTextWriter tWriter;
      strExportFile = "HisExport_" + strIShopNr + ".xml";


      serializer = new XmlSerializer(typeof(AI_IShopCSVDataExport));


      tWriter = new XmlTextWriter(strExportFile, null);
      tWriter.Indentation = 1;
      tWriter.IndentChar = '\t';
      tWriter.Formatting = Formatting.Indented;


      serializer.Serialize(tWriter, Export);


      tWriter.Close();

      return iRun;
    }

    private int URLTrigger(string strIShopNr, string strDebugDatei, string strIniDatei)
    {
      // A request is sent to the configured trigger URL and the response body is discarded, since
      // only reaching the server matters. A blank URL is logged with the INI file name and returns
      // NichtGefunden. Any exception, such as a bad URI, a connection error or an error status
      // thrown by GetResponse, is logged and also returns NichtGefunden.
      int iRun = (int)Return.Ok;

      if (strDebugDatei == string.Empty)
      {
        strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);
      }
      strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);

      try
      {
        if (m_Einstellungen.strURLTrigger.Trim().Length < 1)
        {
          DBCode.Write_Prot(string.Format("Es wurde kein Eintrag in der {0} für den URL-Trigger gefunden!", Path.GetFileName(strIniDatei)), strDebugDatei, true);
          return (int)Return.NichtGefunden;
        }

        WebRequest oriHttpWReq = WebRequest.Create(new Uri(m_Einstellungen.strURLTrigger));

        WebResponse oriHttpWResp = oriHttpWReq.GetResponse();

        // Closing the stream and the response releases the connection.
        oriHttpWResp.GetResponseStream().Close();
        oriHttpWResp.Close();
      }
      catch (System.Exception e)
      {
        DBCode.Write_Prot(e.ToString(), strDebugDatei, true);
        iRun = (int)Return.NichtGefunden;
      }
      return iRun;
    }

    //*********************************************************************
    /// <summary>Schuhdex FTP-Import.</summary>
    /// <param name="strIShopNr">Die Kundennummer.</param>
    /// <param name="strDebugDatei">Die Debug-Datei.</param>
    /// <param name="strIniDatei">Entweder der passende Dateiname mit Pfad (z.B.: "c:\\his\\SOFT\\HisExportSchuhdex.INI") oder String.Empty (=Standardname). Wenn leer, darf auch strDebugDatei nicht leer sein! (z.B.: C:\\his\\DB\\HIS_IShop.PROT")</param>
    /// <returns>1=OK, 0=keine Dateien, -1=Fehler.</returns>
    //*********************************************************************
    public static int ShoedexFTPImport(string strIShopNr, string strDebugDatei, string strIniDatei)
    {
      // iRun starts at NichtGefunden and only the FTP branch changes it. The network branch
      // therefore returns NichtGefunden whether or not files were copied, and ShoedexImport does
      // not count that as an error.
      int iRun = (int)Return.NichtGefunden;

      if (strDebugDatei == string.Empty)
      {
        strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);
      }
      strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);

      // The wait window is created before the try but only shown by BeginWait further down. The
      // finally still calls EndWait on every exit, including the early returns, and swallows any
      // exception from it.
      HISForm.Tools.AI_Waiter oWarte = new HISForm.Tools.AI_Waiter();
      oWarte.TitelText = string.Format("iShop-Export / {0}", DBCode.DBGetText(114, 1, 8));
      oWarte.InfoText = DBCode.DBGetText(114, 1, 5, strIShopNr, DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
      // When the SCHUH path is a UNC share, it is added to the info text.
      if (DBCode.GetSCHUH().StartsWith(@"\\")) oWarte.InfoText = oWarte.InfoText + "\r\n" + DBCode.GetSCHUH();

      try
      {
        DBCode.Write_Prot("Shoedex FTP-Import wurde gestartet.", strDebugDatei, true);
        // This folder is the hand-over point: this method fills it and ShoedexBildzuordnung reads
        // its *.JPG files. If the folder cannot be created, the method ends with Fehler.
        string strDirTemp = string.Format(@"{0}Shoedex", DBCode.GetDBF());
        if (!Directory.Exists(strDirTemp))
        {
          try
          {
            Directory.CreateDirectory(strDirTemp);
          }
          catch (Exception exc)
          {
            DBCode.Write_Prot(exc.ToString(), strDebugDatei, true);
            return (int)Return.Fehler;
          }
        }
        //*********************************************************************************
        //--- alle noch evtl. vorhandenen Bilder umbenennen
        string[] strShoedexFiles = Directory.GetFiles(strDirTemp, "*.JPG");
        // Renaming leftovers to ".sich" takes them out of the "*.JPG" pattern, so later steps see
        // only newly fetched pictures. An older ".sich" of the same name is deleted first because
        // File.Move does not overwrite. The whole path is lower-cased, so
        // "...\Shoedex\123456-1.JPG" becomes "...\shoedex\123456-1.sich". Any failure returns
        // Fehler and stops the import.
        if (strShoedexFiles.Length > 0)
        {
          foreach (string s in strShoedexFiles)
          {
            try
            {
              string dest = s.ToLower();
              dest = dest.Replace(".jpg", ".sich");
              if (File.Exists(dest))
              {
                File.Delete(dest);
              }
              File.Move(s, dest);
            }
            catch (Exception exc)
            {
              DBCode.Write_Prot(exc.ToString(), strDebugDatei, true);
              return (int)Return.Fehler;
            }
          }
        }
        //*********************************************************************************
        AI_IShopEinstellungen oEinstellungen = new AI_IShopEinstellungen();
        // The settings are read into a local object because this method is static and cannot reach
        // m_Einstellungen.
        LeseIni(strIShopNr, ref oEinstellungen, strDebugDatei, strIniDatei);

        // Network mode replaces FTP. Every *.JPG in the share folder is copied into the temp
        // folder, overwriting existing files, and then deleted from the share, so each picture is
        // taken only once. An empty share returns NichtGefunden without logging the end message.
        if (oEinstellungen.bFTPShoedexAustauschNetz)
        {
          string[] strShoedexNetzFiles = Directory.GetFiles(oEinstellungen.strFTPShoedexNetzVerzeichnis, "*.JPG");
          if (strShoedexNetzFiles.Length > 0)
          {
            foreach (string s in strShoedexNetzFiles)
            {
              try
              {
                if (File.Exists(s))
                {
                  // The name is taken from the full path.
                  string sn = Path.GetFileName(s);
                  File.Copy(Path.Combine(oEinstellungen.strFTPShoedexNetzVerzeichnis, sn), Path.Combine(strDirTemp, sn), true);
                  File.Delete(s);
                }
                else
                {
                  continue;
                }
              }
              catch (Exception exc)
              {
                DBCode.Write_Prot(exc.ToString(), strDebugDatei, true);
                return (int)Return.Fehler;
              }
            }
            DBCode.Write_Prot("Shoedex Datei-Import im Netz wurde beendet.", strDebugDatei, true);
            return iRun;
          }

          iRun = (int)Return.NichtGefunden;
          return iRun;
        }

        // The wait window is shown only in FTP mode.
        oWarte.BeginWait();
        //--- ab hier eigentlicher Transfer
        MiroRo.AI_FTP.AI_FTPArt eFTPART = (MiroRo.AI_FTP.AI_FTPArt)oEinstellungen.iFTPShoedexArt;
        bool keineSicherheit = false;

        // These calls set static AI_FTP state before the connection test, so they apply to both
        // the test and the download.
        MiroRo.AI_FTP.setShowErrorMsg(true);
        MiroRo.AI_FTP.setGiveUpSecurity(false);

        // TestConnection can fill strFTPShoedexFingerprint and keineSicherheit through ref. When
        // keineSicherheit comes back true, the fingerprint is stored in the INI via
        // schreibeINI_ShoedexFTPFingerprint, and the same fingerprint is passed to the download.
        if (MiroRo.AI_FTP.TestConnection(oEinstellungen.strFTPShoedexServer, oEinstellungen.strFTPShoedexBenutzer, oEinstellungen.strFTPShoedexPasswort, oEinstellungen.iFTPShoedexPort, oEinstellungen.bFTPShoedexPassiv, MiroRo.AI_FTP.getProtokoll(eFTPART), MiroRo.AI_FTP.getFtpSecure(eFTPART), ref oEinstellungen.strFTPShoedexFingerprint, ref keineSicherheit, oEinstellungen.iFTPShoedexTimeout, string.Empty))
        {
          if (keineSicherheit)
          {
            schreibeINI_ShoedexFTPFingerprint(strIShopNr, oEinstellungen.strFTPShoedexFingerprint, strIniDatei);
          }
          // The download result becomes the method's return value, while a failed connection test
          // gives Fehler.
          iRun = MiroRo.AI_FTP.GetFilesFromFTPServer("*.JPG", strDirTemp + @"\", oEinstellungen.strFTPShoedexServer, oEinstellungen.strFTPShoedexBenutzer, oEinstellungen.strFTPShoedexPasswort, oEinstellungen.strFTPShoedexVerzeichnis, true, oEinstellungen.iFTPShoedexPort, oEinstellungen.bFTPShoedexPassiv, MiroRo.AI_FTP.getProtokoll(eFTPART), MiroRo.AI_FTP.getFtpSecure(eFTPART), oEinstellungen.iFTPShoedexTimeout, oEinstellungen.strFTPShoedexFingerprint, false, string.Empty);
        }
        else
        {
          iRun = (int)Return.Fehler;
        }

        DBCode.Write_Prot("Shoedex FTP-Import wurde beendet.", strDebugDatei, true);
        //--- Ende eigentlicher Transfer
      }
      finally
      {
        try
        {
          oWarte.EndWait();
          // m_bDebug_AI_Waiter is read from a static method, so it is a static field.
          if (m_bDebug_AI_Waiter)
          {
            DBCode.Write_Prot(string.Format("EndWait AI_Waiter in \"ShoedexFTPImport\""));
          }
        }
        catch { }
      }

      return iRun;
    }

    //*********************************************************************
    /// <summary>Umbennene Dateien aus dem Shoedex-Verzeichnis nach HIS mit Nummernzuordnung (oder Artikelnummer).</summary>
    /// <param name="strIShopNr">Die Kundennummer.</param>
    /// <param name="strDebugDatei">Die Debug-Datei.</param>
    /// <param name="strIniDatei">Entweder der passende Dateiname mit Pfad (z.B.: "c:\\his\\SOFT\\HisExportSchuhdex.INI") oder String.Empty (=Standardname). Wenn leer, darf auch strDebugDatei nicht leer sein! (z.B.: C:\\his\\DB\\HIS_IShop.PROT")</param>
    //*********************************************************************
    public static int ShoedexBildzuordnung(string strIShopNr, string strDebugDatei, string strIniDatei)
    {
      // iRun is never changed, so the method returns NichtGefunden on every path, and problems
      // show up only in the log.
      int iRun = (int)Return.NichtGefunden;
      if (strDebugDatei == string.Empty)
      {
        strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);
      }
      strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);

      DBCode.Write_Prot("Shoedex Bildzuordnung wurde gestartet.", strDebugDatei, true);

      AI_IShopEinstellungen EinstShoedex = new AI_IShopEinstellungen();
      LeseIni(strIShopNr, ref EinstShoedex, strDebugDatei, strIniDatei);

      // An iStandardBildNr of 0 turns off all standard picture handling below.
      int iStandardBildNr = EinstShoedex.iFTPShoedexStandardBildNr;

      string strDirTemp = string.Format(@"{0}Shoedex", DBCode.GetDBF());
      // This is the picture root, and article folders are built under it from the first three
      // characters of the article number.
      string strDirBild = DBCode.GetBILDER();
      string[] strFileName = Directory.GetFiles(strDirTemp, "*.JPG");
      string strName = string.Empty, strArtNr = string.Empty, strBildNr = string.Empty, strTestPath = string.Empty;

      int iBildNr = 0;
      MiroRo.Artikel.AI_Artikel oArtikel = new MiroRo.Artikel.AI_Artikel();
      SortedList dcBildumrechnung = new SortedList();
      SortedList dcStandardbild = new SortedList();

      // The progress range is the file count with one step per file, and it is reset later for
      // each follow-up phase.
      HISForm.Tools.AI_WaitForm oWarte = new HISForm.Tools.AI_WaitForm(null, "Shoedex Bildzuordnung", strFileName.Length, true, false);
      oWarte.TitelText = string.Format("Shoedex Bildzuordnung / {0}", "");
      oWarte.InfoText = DBCode.DBGetText(114, 1, 5, strIShopNr, DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
      if (DBCode.GetSCHUH().StartsWith(@"\\")) oWarte.InfoText = oWarte.InfoText + "\r\n" + DBCode.GetSCHUH();
      oWarte.Show();
      try
      {
        oWarte.MeldText = "Zuordnung der Bilder zu HIS-Artikeln";

        foreach (string absoluterPfad in strFileName)
        {
          oWarte.stepIt();
          strName = absoluterPfad.Substring(absoluterPfad.LastIndexOf("\\") + 1);
          // There are two naming schemes. With bFTPShoedexArtikelNummer, names start with the
          // article number and need at least 7 characters. Otherwise a name must be "NNNNNN-B.JPG"
          // (12 characters) or "NNNNNN-BB.JPG" with '.' at position 9, with '-' or '_' at position
          // 6. Names that fit neither scheme are skipped and stay in the temp folder.
          if (EinstShoedex.bFTPShoedexArtikelNummer)
          {
            if (strName.Length < 7) continue;
          }
          else
          {
            if (strName.Length != 12 && !(strName.Length == 13 && strName.Substring(9, 1) == ".")) continue;
            if (!(strName.Substring(6, 1) == "-" || strName.Substring(6, 1) == "_")) continue;
          }
          try
          {
            if (!EinstShoedex.bFTPShoedexArtikelNummer)
            {
              // In the fixed-position scheme, "123456-3.JPG" becomes "123456_3.JPG" with article
              // "123456" and picture "3". "123456_01.JPG" takes picture "1" from position 8 and
              // drops position 7, giving "123456_1.JPG".
              strName = strName.Replace('-', '_');
              strArtNr = strName.Substring(0, 6);
              strBildNr = strName.Length == 12 ? strName.Substring(7, 1) : strName.Substring(8, 1);
              strName = strName.Length == 12 ? strName : strName.Substring(0, 7) + strName.Substring(8);
            }
            else
            {
              // In the article-number scheme, getArtikelLen gives the length of the article-number
              // prefix. The next iFTPShoedexLaengeBildKatategorie characters hold the picture
              // number, which must parse to 1 through 9. With an article length of 8 and a picture
              // length of 2, characters 8 and 9 of the trimmed name, e.g. "03", give picture 3.
              int iLfdLen = 0;
              using (MiroRo.Misc.AI_Einstellungen oMisc = new MiroRo.Misc.AI_Einstellungen())
              {
                iLfdLen = oMisc.getArtikelLen();
              }
              int iPos = strName.LastIndexOf('.');
              string strArtNrTemp = strName.Substring(0, iPos);
              strArtNrTemp = strArtNrTemp.Replace('_', '-');
              strArtNrTemp = DBCode.fabtrim(strArtNrTemp);

              strBildNr = strArtNrTemp.Substring(iLfdLen, EinstShoedex.iFTPShoedexLaengeBildKatategorie);
              if (Int32.TryParse(strBildNr, out iBildNr) && iBildNr > 0 && iBildNr < 10)
              {
                strBildNr = iBildNr.ToString();
              }
              else
              {
                continue;
              }
              strArtNrTemp = strArtNrTemp.Substring(0, iLfdLen);
              // Unknown article numbers skip the file. A found article's file is renamed to its
              // internal number from getIArtNr, e.g. "<IArtNr>_3.JPG".
              if (oArtikel.loadWithArtikel_Nr(strArtNrTemp))
              {
                strArtNr = oArtikel.getIArtNr();
                // When standard pictures are skipped, numbers above the standard one move down to
                // close the gap, so with standard 1, pictures 2 and 3 are stored as _1 and _2.
                // strBildNr keeps the original number, so the standard check below still sees 3.
                if (EinstShoedex.bFTPShoedexStandardBildUeberspringen && iStandardBildNr != 0 && iBildNr > iStandardBildNr)
                {
                  strName = string.Format("{0}_{1}.JPG", strArtNr, iBildNr - 1);
                }
                else
                {
                  strName = string.Format("{0}_{1}.JPG", strArtNr, strBildNr);
                }
              }
              else
              {
                continue;
              }
            }
            // A non-numeric article or picture number throws here and lands in the per-file catch,
            // which logs it and leaves the file in the temp folder.
            int iArtikelnummer = Convert.ToInt32(strArtNr);
            iBildNr = Convert.ToInt32(strBildNr);

            // The standard picture is copied, not moved, so article "123456" gets
            // "<BILDER>123\123456.JPG". Any existing file is replaced, all timestamps are set to
            // now, and the article is flagged as having a picture.
            if (iStandardBildNr != 0 && iStandardBildNr == iBildNr)
            {
              strTestPath = strDirBild + strArtNr.Substring(0, 3);
              if (!Directory.Exists(strTestPath))
              {
                Directory.CreateDirectory(strTestPath);
              }

              if (File.Exists(strTestPath + "\\" + strArtNr + ".jpg")) File.Delete(strTestPath + "\\" + strArtNr + ".jpg");
              File.Copy(absoluterPfad, strTestPath + "\\" + strArtNr + ".JPG");
              File.SetCreationTime(strTestPath + "\\" + strArtNr + ".JPG", System.DateTime.Now);
              File.SetLastAccessTime(strTestPath + "\\" + strArtNr + ".JPG", System.DateTime.Now);
              File.SetLastWriteTime(strTestPath + "\\" + strArtNr + ".JPG", System.DateTime.Now);
              if (oArtikel.loadWithIArtNr(strArtNr))
              {
                oArtikel.setBild(true);
              }
              // The SortedList serves as a set: a repeated article only overwrites its key, so
              // each article is processed once later, in key order.
              dcStandardbild[strArtNr] = 1;
            }

            // With skipping on, the standard picture's source file is deleted after the copy and
            // is not stored as a numbered picture. Otherwise it is also moved below as a numbered
            // picture.
            if (EinstShoedex.bFTPShoedexStandardBildUeberspringen && iStandardBildNr != 0 && (iBildNr == iStandardBildNr))
            {
              File.Delete(absoluterPfad);
              continue;
            }

            // Numbered pictures go to "<BILDER><first 3>\<ArtNr>\<name>", e.g.
            // "<BILDER>123\123456\123456_2.JPG". An existing file is deleted first because
            // File.Move does not overwrite, and the move removes the file from the temp folder.
            strTestPath = strDirBild + strArtNr.Substring(0, 3) + "\\" + strArtNr;
            if (!Directory.Exists(strTestPath))
            {
              Directory.CreateDirectory(strTestPath);
            }

            if (File.Exists(strTestPath + "\\" + strName)) File.Delete(strTestPath + "\\" + strName);
            File.Move(absoluterPfad, strTestPath + "\\" + strName);
            File.SetCreationTime(strTestPath + "\\" + strName, System.DateTime.Now);
            File.SetLastAccessTime(strTestPath + "\\" + strName, System.DateTime.Now);
            File.SetLastWriteTime(strTestPath + "\\" + strName, System.DateTime.Now);
            dcBildumrechnung[strArtNr] = 1;
          }
          catch
          {
            DBCode.Write_Prot(string.Format("Shoedex Bild {0} konnte nicht zugeordent werden!", absoluterPfad), strDebugDatei, true);
          }
        } // foreach
        //--- und jetzt noch die interne Bildberechnung für den iShop anstossen
        if (EinstShoedex.bFTPShoedexBildumrechnung)
        {
          oWarte.MeldText = "Berechnung der benötigten Bildauflösungen";
          oWarte.setRange(0, Math.Max(dcBildumrechnung.Count, 1), 1);
          oWarte.Value = oWarte.Minimum;
          foreach (DictionaryEntry s in dcBildumrechnung)
          {
            oWarte.stepIt();
            Process p1 = new Process();
            p1.StartInfo = new ProcessStartInfo() { FileName = GlobaleFunktionen.WinShow32, Arguments = "/SHOEDEX " + (string)s.Key };
            p1.Start();
            p1.WaitForExit();
          }
        }
        //--- und jetzt noch die interne Standardbildverkleinerung für den iShop anstossen
        if (EinstShoedex.bFTPShoedexStandardBildVerkleinerung)
        {
          oWarte.MeldText = "Verkleinerung der Standardbilder";
          oWarte.setRange(0, Math.Max(dcStandardbild.Count, 1), 1);
          oWarte.Value = oWarte.Minimum;
          foreach (DictionaryEntry s in dcStandardbild)
          {
            oWarte.stepIt();
            Process p1 = new Process();
            p1.StartInfo = new ProcessStartInfo() { FileName = GlobaleFunktionen.WinShow32, Arguments = "/STANDARDBILD " + (string)s.Key };
            p1.Start();
            p1.WaitForExit();
          }
        }
      }
      catch (Exception exc)
      {
        // An error outside the per-file handling, such as a failing process start, stops the
        // remaining work. It is logged and the method still returns normally.
        DBCode.Write_Prot(String.Format("Fehler bei Shoedex Bildzuordnung:\r\n{0}", exc.ToString()), strDebugDatei, true);
      }
      finally
      {
        // The form is closed and disposed in every case, and errors while doing so are ignored.
        if (oWarte != null)
        {
          try
          {
            oWarte.Close();
            oWarte.Dispose();
          }
          catch { }
        }
      }

      DBCode.Write_Prot("Shoedex Bildzuordnung wurde beendet.", strDebugDatei, true);
      return iRun;
    }

    //*********************************************************************
    /// <summary>Copy & Move von Shoedex-FTP-Bildern in den HIS-Bilderpfad. Bildberechnung und Standardbildzuordnung.</summary>
    /// <param name="strIShopNr">Die Kundennummer.</param>
    /// <param name="strDebugDatei">Die Debug-Datei.</param>
    /// <param name="strIniDatei">Entweder der passende Dateiname mit Pfad (z.B.: "c:\\his\\SOFT\\HisExportSchuhdex.INI") oder String.Empty (=Standardname). Wenn leer, darf auch strDebugDatei nicht leer sein! (z.B.: C:\\his\\DB\\HIS_IShop.PROT")</param>
    /// <returns>1=OK, -1=Fehler.</returns>
    //*********************************************************************
    public static int ShoedexImport(string strIShopNr, string strDebugDatei, string strIniDatei)
    {
      // The FTP or network fetch runs first, and the picture assignment always follows, even after
      // a failed fetch, so files still in the temp folder are placed. Only a fetch result below
      // NichtGefunden turns the return value into Fehler, so "no files" counts as success. The
      // assignment's own result is ignored.
      int iRun = (int)Return.Ok;
      if (strDebugDatei == string.Empty)
      {
        strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);
      }
      strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);

      if (ShoedexFTPImport(strIShopNr, strDebugDatei, strIniDatei) < (int)Return.NichtGefunden) iRun = (int)Return.Fehler;

      ShoedexBildzuordnung(strIShopNr, strDebugDatei, strIniDatei);

      return iRun;
    }

  }
}
