/*
 * Builds the in-memory data for the CSV export of one iShop. First it reads the shop's header row,
 * its language rows and its branch rows. Then it walks the iShop article table and, for each
 * article that passes the filters, adds its article data, price groups, size scale, per-size
 * prices, categories, texts, summed stock and cross-selling articles to the Export object. Debug
 * settings can limit which articles are covered and how many. A wait dialog is shown for the whole
 * run, and the finally block always closes it, even on an early return or an exception.
 */
using System;
using System.Collections.Generic;

using TaldeVik;                                    // DBCode

using MiroRo;                                   // AI_Modell
using MiroRo.Artikel;                           // AI_Artikel, AI_PreisGrp
using MiroRo.Basisdaten;                        // AI_Mandant, AI_Lieferant, AI_Groessen
using MiroRo.Misc;                              // AI_Einstellungen

using HISForm;                                  // WaitForm
using HISForm.Tools;                            // AI_Waiter





using System.Windows.Forms;


namespace VelnoVan
{
  /// <summary>
  /// Die Klasse AI_IShopExport basiert auf der abstrakten Basisklasse MiroRo.AI_Modell. Alle abstrakten Methoden werden hier implementiert.
  /// Dies ist das AI_Model-Object für die Klasse AI_XMLExportGUI.
  /// </summary>
  public partial class AI_IShopExport : AI_Modell
  {
    /// <summary>
    /// Returns 1 on success, -1 when a required table cannot be opened or selected or the shop
    /// number is not found, and 0 when an exception is caught and logged to strDebugDatei. Export
    /// receives ShopDaten and Artikeldaten. listBilderListe is appended with the IARTNR of each
    /// exported article. iArtikelzaehler is increased once per exported article flagged active.
    /// </summary>
    private int GetCSVExportData(string IShopNr, ref AI_IShopCSVDataExport Export,ref List<string> listBilderListe, ref int iArtikelzaehler, string strDebugDatei)
    {
      // Stays 1 unless the catch block sets it to 0; the early returns bypass it with -1.
      int iErgebnis = 1;
      int iZaehler = 0;

      // Declared outside the try so the finally block can end the wait dialog even when
      // construction of later objects throws.
      AI_Waiter cAI_Waiter = null;

      try
      {
        System.Object cTmp = null;

        // The title and info texts come from the text table via DBCode.DBGetText; the info text is
        // given the shop number plus the current date and time as format arguments.
        cAI_Waiter = new AI_Waiter(true, false, false, null);
        cAI_Waiter.TitelText = string.Format("iShop-Export / {0}", DBCode.DBGetText(114, 1, 4));

        cTmp = IShopNr;
        cAI_Waiter.InfoText = DBCode.DBGetText(114, 1, 5, cTmp, DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
        
        // When DBCode.GetSCHUH() returns a value starting with two backslashes, that value is
        // appended as a second line of the info text.
        if (DBCode.GetSCHUH().StartsWith(@"\\")==true)
          cAI_Waiter.InfoText = string.Format ("{0}\r\n{1}",cAI_Waiter.InfoText,DBCode.GetSCHUH());        
        cAI_Waiter.BeginWait();

        // Fallback currency for any price whose active price lookup returns an empty currency
        // string.
        string strWaehrungHaupt = AI_Mandant.HauptMandantObj.getWaehrung();
        string strWaehrung;

        // Normalises the shop number to three digits so it matches the stored keys, e.g. "7"
        // becomes "007". A non-numeric IShopNr throws here and the method returns 0.
        string strISHOPNr = string.Format("{0:D03}", System.Convert.ToInt32(IShopNr));

        // Number of size slots used by the price and stock loops below; sizes are numbered 1 to
        // iMaxGroesse.
        int iMaxGroesse = AI_Einstellungen.MaxGroesse;

        DBDatei cISHOP = new DBDatei("ISHOP");
        DBDatei cISHOPSPR = new DBDatei("ISHOPSPR");
        DBDatei cISHOP_FIL2ISHOP = new DBDatei("ISHOPF2S");

        // These three tables are required; if any is invalid or its index cannot be selected, the
        // method returns -1 before Export is touched.
        if (cISHOP.isValid() == false ||
            cISHOPSPR.isValid() == false ||
            cISHOP_FIL2ISHOP.isValid() == false)
          return -1;

        if (cISHOP.select("ISHOP") != DBDatei.SUCCESS
        || cISHOPSPR.select("ISHOPSPR") != DBDatei.SUCCESS
        || cISHOP_FIL2ISHOP.select("ISHOPF2S") != DBDatei.SUCCESS)
          return -1;

        // Positions the shop table at its first row before seeking the normalised shop number.
        cISHOP.HISTop();

        if (cISHOP.HISSeek(strISHOPNr) != DBDatei.SUCCESS) return -1;

        // ShopDaten is created only after the shop row has been found, so on a -1 return Export
        // keeps whatever it held before the call.
        Export.ShopDaten = new AI_IShopCSVDaten();

        Export.ShopDaten.ShopNr = strISHOPNr;
        Export.ShopDaten.FilialNr = cISHOP.GetTrim("FILIALE");
        Export.ShopDaten.Name1 = cISHOP.GetTrim("NAME1");
        Export.ShopDaten.Name2 = cISHOP.GetTrim("NAME2");
        Export.ShopDaten.Kurztext = cISHOP.GetTrim("KURZ");

        List<AI_IShopCSVSprache> listSprachen = new List<AI_IShopCSVSprache>();

        // The language rows are read by seeking the shop number and then walking forward while
        // ISHOPNR still matches, so the rows of one shop must be contiguous in the selected index.
        if (cISHOPSPR.HISSeek(strISHOPNr) == DBDatei.SUCCESS)
        {
          int iI = 1;
          while ((!cISHOPSPR.eof()) && (cISHOPSPR.GetTrim("ISHOPNR") == strISHOPNr))
          {
            AI_IShopCSVSprache cSprache = new AI_IShopCSVSprache();

            // Index is a 1-based running position within this shop's languages, written as text
            // ("1", "2", ...).
            cSprache.Index = System.Convert.ToString (iI++);
            cSprache.SprachNr = cISHOPSPR.GetStr("SPRACHE");

            listSprachen.Add(cSprache);

            cISHOPSPR.HISSkip();
          }
        }

        // The list is copied into a fixed-size array because the export object holds arrays; with
        // no language rows the array is empty rather than null.
        Export.ShopDaten.Sprachen = new AI_IShopCSVSprachen();
        Export.ShopDaten.Sprachen.Sprache = new AI_IShopCSVSprache[listSprachen.Count];
        for (int iL = 0; iL < listSprachen.Count; iL++)
        {
          Export.ShopDaten.Sprachen.Sprache[iL] = listSprachen[iL];
        }

        // Shop-wide branch list. Used later as the stock source for any article that has no branch
        // rows of its own in ISHOPFIL.
        List<string> listFilialen = new List<string>();

        if (cISHOP_FIL2ISHOP.HISSeek(strISHOPNr) == DBDatei.SUCCESS)
        {
          while ((!cISHOP_FIL2ISHOP.eof()) && (cISHOP_FIL2ISHOP.GetTrim("ISHOPNR") == strISHOPNr))
          {
            listFilialen.Add(cISHOP_FIL2ISHOP.GetStr("FILIALE"));
            cISHOP_FIL2ISHOP.HISSkip();
          }
        }

        // The shop-level tables are only needed for the header data and are closed before the
        // article loop starts.
        cISHOP_FIL2ISHOP.close();

        cISHOPSPR.close();

        cISHOP.close();


        List<AI_IShopCSVArtikel> listArtikel = new List<AI_IShopCSVArtikel>();

        DBDatei cISHOPART = new DBDatei("ISHOPART");
        DBDatei cISHOPAKA = new DBDatei("ISHOPAKA");
        DBDatei cISHOPATX = new DBDatei("ISHOPATX");
        DBDatei cISHOPFIL = new DBDatei("ISHOPFIL");
        DBDatei cISHOPKAT = new DBDatei("ISHOPKAT");
        DBDatei cISHOPWRP = new DBDatei("ISHOPWRP");
        DBDatei cISHOPFAB = new DBDatei("ISHOPFAB");
        DBDatei cISHOPMAT = new DBDatei("ISHOPMAT");
        DBDatei cISHOPCS = new DBDatei("ISHOPCS");
        // A second handle on ISHOPART, used only for cross-selling lookups, so that seeking a
        // cross-selling article does not move the cursor of cISHOPART, which drives the main loop.
        DBDatei cISHOPART_IARTNR = new DBDatei("ISHOPART");
        DBDatei cARTIKEL_IARTNR = new DBDatei("ARTIKEL");

        // cISHOPKAT, cISHOPWRP, cISHOPFAB and cISHOPMAT are not part of this check; each of them
        // is tested per lookup, and an invalid table there just yields empty ID texts.
        if (cISHOPART.isValid() == false ||
            cISHOPAKA.isValid() == false ||
            cISHOPATX.isValid() == false ||
            cISHOPFIL.isValid() == false ||
            cISHOPCS.isValid() == false ||
            cISHOPART_IARTNR.isValid() == false ||
            cARTIKEL_IARTNR.isValid() == false)
          return -1;

        // cARTIKEL_IARTNR is selected on the IARTNR index, so cross-selling articles can be found
        // by their internal article number.
        if (cISHOPART.select("ISHOPART") != DBDatei.SUCCESS
         || cISHOPAKA.select("ISHOPAKA") != DBDatei.SUCCESS
         || cISHOPATX.select("ISHOPATX") != DBDatei.SUCCESS
         || cISHOPFIL.select("ISHOPFIL") != DBDatei.SUCCESS
         || cISHOPCS.select("ISHOPCS") != DBDatei.SUCCESS   // ISHOPCS CrossSelling
         || cISHOPART_IARTNR.select("ISHOPART") != DBDatei.SUCCESS   // ISHOPART CrossSelling
         || cARTIKEL_IARTNR.select("IARTNR") != DBDatei.SUCCESS) // ARTIKEL CrossSelling
          return -1;

        cISHOPART.HISTop();

        // With a start IArtNr configured, the loop begins at the position the seek leaves the
        // cursor instead of the first row; the seek result is not checked.
        if (m_Einstellungen.strDebugExport_IArtNrStart != string.Empty)
        {
          DBCode.Write_Prot("DebugExport_IArtNrStart=" + m_Einstellungen.strDebugExport_IArtNrStart, strDebugDatei, true);
          cISHOPART.HISSeek(m_Einstellungen.strDebugExport_IArtNrStart);
        }

        // One article object is reused for all rows and reloaded through loadWithIArtNr for each
        // article.
        AI_Artikel cArtikel = new AI_Artikel();

        // Every path through the loop body either calls HISSkip before continuing or breaks out,
        // so the cursor always moves forward.
        while (cISHOPART.eof() == false)
        {
          // nur aktive Artikel exportieren, wenn so eingestellt
          if (m_Einstellungen.bNurAktiveArtikel)
          {
            // Inactive rows are skipped only when bNurAktiveArtikel is set; otherwise they are
            // exported too and only lack the iArtikelzaehler increment.
            if (cISHOPART.GetBool("Aktiv") == false)
            {
              cISHOPART.HISSkip();
              continue;
            }
          }
          // Nur die für diesen Shop relevanten Artikel gehen in den Export
          if (cISHOPART.GetStr("ISHOPNR") != strISHOPNr)
          {
            // Rows of other shops are skipped one by one, because the loop scans the whole table
            // rather than seeking the shop.
            cISHOPART.HISSkip();
            continue;
          }

          // hier soll die Suche abgebrochen werden.
          iZaehler++;
          // iZaehler counts rows that passed the active and shop filters, even if the article
          // later fails to load. With a maximum of 10, the 11th such row ends the loop and is not
          // exported.
          if (m_Einstellungen.iDebugExport_MaxAnzahl > 0 && (iZaehler > m_Einstellungen.iDebugExport_MaxAnzahl))
          {
            DBCode.Write_Prot("DebugExport_MaxAnzahl=" + m_Einstellungen.iDebugExport_MaxAnzahl.ToString(), strDebugDatei, true);
            break;
          }

          AI_IShopCSVArtikel cArtikelExport = new AI_IShopCSVArtikel();

          string strIARTNR = cISHOPART.GetStr("IARTNR");

          // Any positive iDebugExport_ProtIArtNr writes each processed IARTNR to the debug file,
          // which helps to find the article that causes an exception.
          if (m_Einstellungen.iDebugExport_ProtIArtNr > 0)
          {
            DBCode.Write_Prot(strIARTNR, strDebugDatei, true);
          }

          // Stops at the first IARTNR that sorts after the configured end value, using the
          // culture-sensitive String.Compare. This relies on the table being ordered by IARTNR.
          if (m_Einstellungen.strDebugExport_IArtNrEnde != string.Empty &&
              String.Compare(strIARTNR, m_Einstellungen.strDebugExport_IArtNrEnde) > 0)
          {
            DBCode.Write_Prot("DebugExport_IArtNrEnde=" + m_Einstellungen.strDebugExport_IArtNrEnde, strDebugDatei, true);
            break;
          }

          // Records in strFehlerStatus which article is about to be loaded.
          strFehlerStatus = String.Format("Der Artikel \"{0}\" soll geladen werden!", strIARTNR);

          // If the article cannot be loaded, the else branch skips the row, so it gets neither an
          // export entry nor an entry in listBilderListe.
          if (cArtikel.loadWithIArtNr(strIARTNR))  // Über TIARTNR den Artikel laden
          {
			// The article number goes through getArtikelNrMitMaske4Export; the cross-selling
			// section formats its article numbers the same way.
			cArtikelExport.ArtikelNr = getArtikelNrMitMaske4Export(cArtikel.getArtikel_Nr());

            cArtikelExport.GroessengangNr = string.Format("{0:D}", cArtikel.getGroess());				// Querverweis in der Groessentabelle
            cArtikelExport.FabrikArtikelNr = cArtikel.getLiefNr().TrimEnd();
            cArtikelExport.Fabrikbezeichnung = cArtikel.getBezeich().TrimEnd();

            // Wenn cArtikel.getSignal2 = 100, dann wird als Hersteller '1000' ausgegeben,
            // sonst wird die Lieferantennummer direkt übernommen!
            if (m_Einstellungen.bDratafen)
            {
              // With the bDratafen setting, articles whose Signal2 is "100" get manufacturer
              // "1000". That number is also used for the supplier name lookup below.
              if (cArtikel.getSignal2().Trim() == "100")
              {
                cArtikelExport.HerstellerNr = "1000";
              }
              else
              {
                cArtikelExport.HerstellerNr = cArtikel.getLieferant();
              }
            }
            else
            {
              cArtikelExport.HerstellerNr = cArtikel.getLieferant();
            }

            // The supplier is looked up with HerstellerNr after the bDratafen mapping, so a
            // Signal2 of "100" reads the name of supplier "1000".
            AI_Lieferant cLieferant = AI_Lieferant.getObject(cArtikelExport.HerstellerNr);
            if (cLieferant != null)
            {
              // Name3 is preferred; only if it is empty after trimming does the name fall back to
              // Name1.
              cArtikelExport.HerstellerName = cLieferant.getName3().Trim();
              if (cArtikelExport.HerstellerName.Length == 0)
                cArtikelExport.HerstellerName = cLieferant.getName1().TrimEnd();
            }
            else
              cArtikelExport.HerstellerName = "";

            // Converts the AKTIV flag to 1 or 0; iArtikelzaehler counts only exported articles
            // with 1.
            cArtikelExport.iAktiv = System.Convert.ToInt32(cISHOPART.GetBool("AKTIV"));
            if (cArtikelExport.iAktiv == 1) iArtikelzaehler++;
            cArtikelExport.BildNr = cISHOPART.GetStr("IARTNR");
            
            // The inner Format builds the pattern from the configured length, e.g. ISWargrpLen 4
            // gives "{0:D04}", so WARGRP "12" becomes "0012". A non-numeric WARGRP throws and ends
            // the whole run with 0.
            cArtikelExport.WarengruppenNr = string.Format(string.Format ("{{0:D0{0}}}",AI_Einstellungen.ISWargrpLen), System.Convert.ToInt32( cISHOPART.GetTrim("WARGRP")));	// Querverweis zu einer eigenen Datenbank
            cArtikelExport.FarbNr = string.Format(string.Format("{{0:D0{0}}}", AI_Einstellungen.ISFarbeLen), System.Convert.ToInt32(cISHOPART.GetStr("FARBE")));						// Querverweis zu einer eigenen Datenbank
            cArtikelExport.MaterialNr = string.Format(string.Format("{{0:D0{0}}}", AI_Einstellungen.ISMaterialLen), System.Convert.ToInt32(cISHOPART.GetStr("MATERIAL")));		// Querverweis zu einer eigenen Datenbank

            // Each lookup table is checked and selected again for every article; a missing table
            // or failed select gives an empty ID instead of aborting the export.
            if (cISHOPWRP.isValid())
            {
              if (cISHOPWRP.select("ISHOPWRP") == DBDatei.SUCCESS)
              {
                // Pads the product group number with spaces to six characters and then appends
                // "08", e.g. "0012" becomes "0012  08"; a number longer than six characters makes
                // Substring throw.
                string strUcTmp = "      ";
                if (cISHOPWRP.HISSeek(cArtikelExport.WarengruppenNr + strUcTmp.Substring(0, 6 - cArtikelExport.WarengruppenNr.Length) + "08") == DBDatei.SUCCESS)
                  cArtikelExport.WarengruppenID = cISHOPWRP.GetTrim("TEXT");
                else
                  cArtikelExport.WarengruppenID = "";
              }
              else
                cArtikelExport.WarengruppenID = "";              
            }
            else
              cArtikelExport.WarengruppenID = "";


            if (cISHOPFAB.isValid())
            {
              if (cISHOPFAB.select("ISHOPFAB") == DBDatei.SUCCESS)
              {
                // The colour key is reformatted to three digits regardless of ISFarbeLen, e.g.
                // FarbNr "00005" gives the key "00508".
                if (cISHOPFAB.HISSeek(string.Format("{0:D03}", System.Convert.ToInt32(cArtikelExport.FarbNr)) + "08") == DBDatei.SUCCESS)
                  cArtikelExport.FarbID = cISHOPFAB.GetTrim("TEXT");
                else
                  cArtikelExport.FarbID = "";
              }
              else
                cArtikelExport.FarbID = "";              
            }
            else
              cArtikelExport.FarbID = "";

            if (cISHOPMAT.isValid())
            {
              if (cISHOPMAT.select("ISHOPMAT") == DBDatei.SUCCESS)
              {
                // Same three-digit key plus "08" as for colours, built from MaterialNr.
                if (cISHOPMAT.HISSeek(string.Format("{0:D03}", System.Convert.ToInt32(cArtikelExport.MaterialNr)) + "08") == DBDatei.SUCCESS)
                  cArtikelExport.MaterialID = cISHOPMAT.GetTrim("TEXT");
                else
                  cArtikelExport.MaterialID = "";
              }
              else
                cArtikelExport.MaterialID = "";
            }
            else
              cArtikelExport.MaterialID = "";


            cArtikelExport.Preisgruppen = new AI_IShopCSVArtikelPreisgruppen();

            List<AI_IShopCSVArtikelPreisgruppe> cListPreisgruppen = new List<AI_IShopCSVArtikelPreisgruppe>();

            // The number of price groups comes from the article; each group covers a size range
            // from getGrVon to getGrBis.
            int iAnzPreisgruppen = cArtikel.getAnzPreisGrp();

            // When no size scale object exists for cGrp, the size texts of the price groups are
            // left unset. The size section below also checks for null.
            AI_Groessen cGrp = AI_Groessen.getObject(cArtikel.getGroess());

            // Price groups are numbered 1-based in GruppenNr in the order returned by getPreisGrp.
            for (int iI = 0; iI < iAnzPreisgruppen; iI++)
            {
              AI_IShopCSVArtikelPreisgruppe cPreisgruppe = new AI_IShopCSVArtikelPreisgruppe();

              AI_PreisGrp cPreisGrp = new AI_PreisGrp();

              cPreisGrp = cArtikel.getPreisGrp(iI);

              // Only the first price group sets the VAT rate, so an article without price groups
              // has no Mehrwertsteuersatz. A rate of 19 is written as "19.00", with the decimal
              // separator of the current culture.
              if ( iI == 0 ) // Der Mehrwertsteuersatz wird in der XML-Datei pro Artikel nur 1x benötigt,
                cArtikelExport.Mehrwertsteuersatz = String.Format("{0:#.00}", cPreisGrp.getMwStProz());



              cPreisgruppe.VonGrIndex = cPreisGrp.getGrVon().ToString();
              cPreisgruppe.BisGrIndex = cPreisGrp.getGrBis().ToString();



              cPreisgruppe.GruppenNr = (iI + 1).ToString();
              // The group price is the active price of the shop's branch for the group's first
              // size; the currency comes back through strWaehrung.
              cPreisgruppe.VKPreis = String.Format("{0:0.00}", cArtikel.getAktivPreis(Export.ShopDaten.FilialNr, cPreisGrp.getGrVon(), out strWaehrung));
              //Wenn der aktive Preis (also für eine Filiale) keine Währung hatte, dann setze HauptWährung

              if (strWaehrung == "") strWaehrung = strWaehrungHaupt;

              cPreisgruppe.Waehrung = strWaehrung;

              // Without a size scale, VonGroesse and BisGroesse stay unset while the index fields
              // are still filled.
              if (cGrp != null)
              {
                cPreisgruppe.VonGroesse = cGrp.getGroesse(cPreisGrp.getGrVon()).TrimEnd();
                cPreisgruppe.BisGroesse = cGrp.getGroesse(cPreisGrp.getGrBis()).TrimEnd();
              }

              cListPreisgruppen.Add(cPreisgruppe);
            } // end iI

            cArtikelExport.Preisgruppen.Preisgruppe = new AI_IShopCSVArtikelPreisgruppe[cListPreisgruppen.Count];
            for (int iI = 0; iI < cListPreisgruppen.Count; iI++)
            {
              cArtikelExport.Preisgruppen.Preisgruppe[iI] = cListPreisgruppen[iI];
            }

            // Jetzt den Groessengang zusammenbauen

            System.UInt32 iGrVon = cArtikel.getGrVon();
            // The article's size range, 1-based, e.g. 3 to 6. The size list, the prices and the
            // stock only cover sizes inside this range.
            System.UInt32 iGrBis = cArtikel.getGrBis();

            // Looks up the same size scale as cGrp; when it is null, no Groessengang is set on the
            // export article.
            AI_Groessen cGroesse = AI_Groessen.getObject(cArtikel.getGroess());

            if (cGroesse != null)
            {
              cArtikelExport.Groessengang = new AI_IShopCSVArtikelGroessengang();
              cArtikelExport.Groessengang.GroessengangNr = ((int)cGroesse.getNr()).ToString();
              cArtikelExport.Groessengang.GroessengangTxt = cGroesse.getText().TrimEnd();
              // One slot per size in the range, e.g. 3 to 6 gives 4 slots.
              cArtikelExport.Groessengang.Groesse = new AI_IShopCSVArtikelGroesse[iGrBis - iGrVon + 1];

              // EAN codes are used only when their count equals the number of sizes in the range;
              // otherwise every size gets an empty EAN, so codes cannot be assigned to the wrong
              // size.
              string[] strEanCodes = cArtikel.getEAN_Codes();
              System.Boolean bEanCodesVollstaendig = false;
              if (strEanCodes.Length == iGrBis - iGrVon + 1)
                bEanCodesVollstaendig = true;

              // iX is the dense slot index, while iI is the 0-based position among all sizes. For
              // the range 3 to 6, iI runs 2..5 and fills slots 0..3, and EAN strEanCodes[iX]
              // belongs to size iI + 1.
              int iX = 0;
              for (int iI = 0; iI < m_iMaxGroesse; iI++)
              {
                // This loop is bounded by m_iMaxGroesse, while the price and stock loops use the
                // local iMaxGroesse from AI_Einstellungen.MaxGroesse.
                if (iI + 1 >= iGrVon && iI + 1 <= iGrBis)
                {
                  cArtikelExport.Groessengang.Groesse[iX] = new AI_IShopCSVArtikelGroesse();
                  cArtikelExport.Groessengang.Groesse[iX].Text = cGroesse.getGroesse(iI + 1).TrimEnd();
                  cArtikelExport.Groessengang.Groesse[iX].GrIndex = (iI + 1).ToString();

                  if (bEanCodesVollstaendig)
                  {
                    cArtikelExport.Groessengang.Groesse[iX].EAN = strEanCodes[iX].TrimEnd();
                  }
                  else
                  {
                    cArtikelExport.Groessengang.Groesse[iX].EAN = "";
                  }

                  iX++;
                }
              }
            }


            // Die iShop-Artikel-VK-Preise
            cArtikelExport.VKPreise = new AI_IShopCSVArtikelVKPreise();

            // One entry per size in the range, holding up to three selling prices plus the active
            // price for that size.
            List<AI_IShopCSVArtikelVKPreis> cListVKPreise = new List<AI_IShopCSVArtikelVKPreis>();

            double[] fArtikelVKPreis;

            for (int iI = 1; iI <= iMaxGroesse; iI++)
            {
              AI_IShopCSVArtikelVKPreis cVKPreis = new AI_IShopCSVArtikelVKPreis();

              if (iI >= iGrVon && iI <= iGrBis)
              {

                // getVkPreise returns the price array for one size; VK1 to VK3 are filled only as
                // far as the array reaches, so missing ones stay unset.
                cArtikel.getVkPreise(Export.ShopDaten.FilialNr, iI, out strWaehrung, out fArtikelVKPreis);

                if (fArtikelVKPreis.Length >= 1) cVKPreis.VK1 = String.Format("{0:0.00}", fArtikelVKPreis[0]);
                if (fArtikelVKPreis.Length >= 2) cVKPreis.VK2 = String.Format("{0:0.00}", fArtikelVKPreis[1]);
                if (fArtikelVKPreis.Length >= 3) cVKPreis.VK3 = String.Format("{0:0.00}", fArtikelVKPreis[2]);
                // The second call overwrites strWaehrung, so the currency stored is the one of the
                // active price, with the main currency as fallback when it is empty.
                cVKPreis.VKPreis = String.Format("{0:0.00}", cArtikel.getAktivPreis(Export.ShopDaten.FilialNr, iI, out strWaehrung));
                cVKPreis.GrIndex = iI.ToString();
                //Wenn der aktive Preis (also für eine Filiale) keine Währung hatte, dann setze HauptWährung
                if (strWaehrung == "") strWaehrung = strWaehrungHaupt;
                cVKPreis.Waehrung = strWaehrung;

                cListVKPreise.Add(cVKPreis);
              }
            } // end iI

            cArtikelExport.VKPreise.VKPreis = new AI_IShopCSVArtikelVKPreis[cListVKPreise.Count];
            for (int iI = 0; iI < cListVKPreise.Count; iI++)
            {
              cArtikelExport.VKPreise.VKPreis[iI] = cListVKPreise[iI];
            }

            // Jetzt die Kategorien

            cArtikelExport.Kategorien = new AI_IShopCSVArtikelKategorien();

            // Category rows are keyed by IARTNR plus shop number and read while both fields still
            // match the current article and shop.
            List<AI_IShopCSVArtikelKategorie> cListKategorien = new List<AI_IShopCSVArtikelKategorie>();

            if (cISHOPAKA.HISSeek(strIARTNR + strISHOPNr) == DBDatei.SUCCESS)
            {
              int iI = 1;
              while ((!cISHOPAKA.eof()) && (cISHOPAKA.GetStr("IARTNR") == strIARTNR) && (cISHOPAKA.GetStr("ISHOPNR") == strISHOPNr))
              {
                AI_IShopCSVArtikelKategorie cKategorie = new AI_IShopCSVArtikelKategorie();

                // Index is a 1-based running number per article; KategorieNr is also the start of
                // the ISHOPKAT key, to which "08" is appended.
                cKategorie.Index = System.Convert.ToString(iI++);
                cKategorie.KategorieNr = cISHOPAKA.GetStr("KATEGORIE");

                if (cISHOPKAT.isValid())
                {
                  if (cISHOPKAT.select("ISHOPKAT") == DBDatei.SUCCESS)
                  {
                    if (cISHOPKAT.HISSeek(cKategorie.KategorieNr + "08") == DBDatei.SUCCESS)
                      cKategorie.KategorieID = cISHOPKAT.GetTrim("TEXT");
                    else
                      cKategorie.KategorieID = "";
                  }
                  else
                    cKategorie.KategorieID = "";                  
                }
                else
                  cKategorie.KategorieID = "";


                cListKategorien.Add(cKategorie);

                cISHOPAKA.HISSkip();
              }

              // The Kategorie array is assigned only when the seek found rows; otherwise it stays
              // unassigned on the freshly created Kategorien object.
              cArtikelExport.Kategorien.Kategorie = new AI_IShopCSVArtikelKategorie[cListKategorien.Count];
              for (iI = 0; iI < cListKategorien.Count; iI++)
              {
                cArtikelExport.Kategorien.Kategorie[iI] = cListKategorien[iI];
              } // end iI

            }

            // Jetzt die Kurzbeschreibung

            cArtikelExport.Kurzbeschreibungen = new AI_IShopCSVArtikelKurzbeschreibungen();

            // The short texts and long texts come from the same ISHOPATX rows, one pair per
            // language row, so both lists always have the same length.
            List<AI_IShopCSVArtikelKurzbeschreibung> cListKurzbeschreibungen = new List<AI_IShopCSVArtikelKurzbeschreibung>();

            cArtikelExport.Beschreibungen = new AI_IShopCSVArtikelBeschreibungen();
            List<AI_IShopCSVArtikelBeschreibung> cListBeschreibungen = new List<AI_IShopCSVArtikelBeschreibung>();

            if (cISHOPATX.HISSeek(strIARTNR + strISHOPNr) == DBDatei.SUCCESS)
            {
              while ((!cISHOPATX.eof()) && (cISHOPATX.GetStr("IARTNR") == strIARTNR) && (cISHOPATX.GetStr("ISHOPNR") == strISHOPNr))
              {
                AI_IShopCSVArtikelKurzbeschreibung cItem = new AI_IShopCSVArtikelKurzbeschreibung();
                AI_IShopCSVArtikelBeschreibung cBeschreibung = new AI_IShopCSVArtikelBeschreibung();

                cItem.Sprache = cISHOPATX.GetStr("SPRACHE");
                cItem.Text = cISHOPATX.GetTrim("KURZTEXT");

                // noch nicht RTF-formatiert, also nur Text-Felder

                cBeschreibung.Sprache = cISHOPATX.GetStr("SPRACHE");
                cBeschreibung.Text = cISHOPATX.GetTrim("LANGTEXT");

                cListKurzbeschreibungen.Add(cItem);
                cListBeschreibungen.Add(cBeschreibung);

                cISHOPATX.HISSkip();
              }

              // Both arrays are sized by the short-text count, which is valid because every row
              // adds one entry to each list.
              cArtikelExport.Kurzbeschreibungen.Kurzbeschreibung = new AI_IShopCSVArtikelKurzbeschreibung[cListKurzbeschreibungen.Count];
              cArtikelExport.Beschreibungen.Beschreibung = new AI_IShopCSVArtikelBeschreibung[cListKurzbeschreibungen.Count];
              for (int iI = 0; iI < cListKurzbeschreibungen.Count; iI++)
              {
                cArtikelExport.Kurzbeschreibungen.Kurzbeschreibung[iI] = cListKurzbeschreibungen[iI];

                cArtikelExport.Beschreibungen.Beschreibung[iI] = cListBeschreibungen[iI];
              } // end iI

            }

            // jetzt die Bestände

            List<string> cListFilialen = new List<string>();

            // Collects the stock branches configured for this article in this shop; a branch
            // listed more than once is added only once, so its stock is not counted twice.
            if (cISHOPFIL.HISSeek(strIARTNR + strISHOPNr) == DBDatei.SUCCESS)
            {
              while ((!cISHOPFIL.eof()) && (cISHOPFIL.GetStr("IARTNR") == strIARTNR) && (cISHOPFIL.GetTrim("ISHOPNR") == strISHOPNr))
              {
                if (cListFilialen.Contains(cISHOPFIL.GetTrim("BESTANDFIL")) == false)
                  cListFilialen.Add(cISHOPFIL.GetTrim("BESTANDFIL"));
                cISHOPFIL.HISSkip();
              } // while
            }

            // Article-specific branches take precedence. Only when the article has none are all
            // branches assigned to the shop in ISHOPF2S used.
            List<string> cActListFilialen = new List<string>();

            if (cListFilialen.Count > 0)
            {
              foreach (string strFiliale in cListFilialen)
                cActListFilialen.Add(strFiliale);
            }
            else
            {
              foreach (string strFiliale in listFilialen)
                cActListFilialen.Add(strFiliale);
            }

            // jetzt die einzelnen Bestände je Filiale aufaddieren

            cArtikelExport.Bestaende = new AI_IShopCSVArtikelBestaende();

            // Summed stock per size, indexed by size minus one; sizes outside the range stay at
            // zero and are not exported.
            int[] iMenge = new int[iMaxGroesse];

            // With no branches at all, no stock is read and every size in the range is exported
            // with quantity 0.
            if (cActListFilialen.Count > 0)
            {
              int[] iCountArtikel = new int[iMaxGroesse];

              foreach (string strFiliale in cActListFilialen)
              {
                // getVirtuellBestAll returns the stock per size for one branch; the loop below
                // adds it element by element and relies on the array being no longer than
                // iMaxGroesse.
                iCountArtikel = cArtikel.getVirtuellBestAll(strFiliale);

                for (int iI = 0; iI < iCountArtikel.Length; iI++)
                {
                  iMenge[iI] += iCountArtikel[iI];
                }
              }
            }



            // Same slot count as the size list: one stock entry per size from iGrVon to iGrBis.
            cArtikelExport.Bestaende.Bestand = new AI_IShopCSVArtikelBestand[iGrBis - iGrVon + 1];

            int intB = 0;
            for (int iI = 1; iI <= iMaxGroesse; iI++)
            {
              if (iI >= iGrVon && iI <= iGrBis)
              {
                cArtikelExport.Bestaende.Bestand[intB] = new AI_IShopCSVArtikelBestand();
                cArtikelExport.Bestaende.Bestand[intB].GrIndex = iI.ToString();

                // A negative total, e.g. -2 after summing branches, is clamped to 0 before the
                // cast to uint, which would otherwise produce a very large quantity.
                if (iMenge[iI - 1] < 0) iMenge[iI - 1] = 0;

                cArtikelExport.Bestaende.Bestand[intB].Menge = (uint)iMenge[iI - 1];
                intB++;

              }
            } // end iI


            // The extended export adds the article's own product group, colour, material, form,
            // season, width, target group and five user texts to the row.
            if (m_Einstellungen.bErweiterterArtikelexport)
            {
              cArtikelExport.HisWarengruppenNr = cArtikel.getWarGrp().TrimEnd();
              cArtikelExport.HisWarengruppenText = cArtikel.getWarGrpBez().TrimEnd();

              cArtikelExport.HisFarbNr = cArtikel.getFarbe().ToString();
              cArtikelExport.HisFarbText = cArtikel.getFarbeBez().TrimEnd();
              cArtikelExport.HisFarbTextErweitert = cArtikel.getFarbTxt().TrimEnd();

              cArtikelExport.HisMaterialNr = cArtikel.getMaterial().ToString();
              cArtikelExport.HisMaterialText = cArtikel.getMaterialBez().TrimEnd();
              cArtikelExport.HisMaterialTextErweitert = cArtikel.getMaterialTxt().TrimEnd();

              cArtikelExport.HisFormNr = cArtikel.getForm().ToString();
              cArtikelExport.HisFormText = cArtikel.getFormBez().TrimEnd();
              cArtikelExport.HisFormTextErweitert = cArtikel.getFormTxt().TrimEnd();

              cArtikelExport.HisSaisonNr = cArtikel.getSaison().ToString();
              cArtikelExport.HisSaisonText = cArtikel.getSaisonBez().TrimEnd();

              cArtikelExport.HisWeiteNr = cArtikel.getWeite().ToString();
              cArtikelExport.HisWeiteText = cArtikel.getWeiteBez().TrimEnd();
              cArtikelExport.HisWeiteTextErweitert = cArtikel.getWeiteTxt().TrimEnd();

              cArtikelExport.HisZielgruppenNr = cArtikel.getZielGrp().TrimEnd();
              cArtikelExport.HisZielgruppenText = cArtikel.getZielGrpBez().TrimEnd();

              cArtikelExport.HisBenutzerText1 = cArtikel.getBenutzer1().TrimEnd();
              cArtikelExport.HisBenutzerText2 = cArtikel.getBenutzer2().TrimEnd();
              cArtikelExport.HisBenutzerText3 = cArtikel.getBenutzer3().TrimEnd();
              cArtikelExport.HisBenutzerText4 = cArtikel.getBenutzer4().TrimEnd();
              cArtikelExport.HisBenutzerText5 = cArtikel.getBenutzer5().TrimEnd();
            }


            // einzelnen  CrossSelling-Artikel
            // CrossSelling-Artikel können inaktiv sein, die nicht dann nicht exportiert werden

            cArtikelExport.CrossSelling = new AI_IShopCSVArtikelCrossSelling();

            // A cross-selling entry is exported only if the target article has an ISHOPART row for
            // this shop, is flagged active there, and exists in ARTIKEL; other entries are skipped
            // without being counted.
            List<AI_IShopCSVArtikelCrossSellingArtikel> cListCrossSelling = new List<AI_IShopCSVArtikelCrossSellingArtikel>();

            if (cISHOPCS.HISSeek(strIARTNR + strISHOPNr) == DBDatei.SUCCESS)
            {
              int iI = 1;
              while ((!cISHOPCS.eof()) && (cISHOPCS.GetStr("IARTNR") == strIARTNR) && (cISHOPCS.GetStr("ISHOPNR") == strISHOPNr))
              {
                // jetzt prüfen, ob es diesen CrossSelling-Artikel gibt

                if (cISHOPART_IARTNR.HISSeek(cISHOPCS.GetStr("CS_IARTNR") + strISHOPNr) == DBDatei.SUCCESS
                    && (cISHOPART_IARTNR.GetBool("Aktiv")) == true
                    && cARTIKEL_IARTNR.HISSeek(cISHOPCS.GetStr("CS_IARTNR")) == DBDatei.SUCCESS)
                {
                  AI_IShopCSVArtikelCrossSellingArtikel cCrossSellingArtikel = new AI_IShopCSVArtikelCrossSellingArtikel();
                  // The index counts only the accepted cross-selling articles, so skipped ones
                  // leave no gaps in the numbering.
                  cCrossSellingArtikel.Index = System.Convert.ToString(iI++);
                  cCrossSellingArtikel.BildNr = cISHOPCS.GetStr("CS_IARTNR");
                  cCrossSellingArtikel.ArtikelNr = getArtikelNrMitMaske4Export(cARTIKEL_IARTNR.GetTrim("ARTIKEL_NR"));
                  cCrossSellingArtikel.FabrikartikelNr = cARTIKEL_IARTNR.GetTrim("LIEF_NR");
                  cListCrossSelling.Add(cCrossSellingArtikel);
                }

                cISHOPCS.HISSkip();
              }

              // As with the categories, the CSArtikel array is assigned only when the seek found
              // at least one cross-selling row.
              cArtikelExport.CrossSelling.CSArtikel = new AI_IShopCSVArtikelCrossSellingArtikel[cListCrossSelling.Count];
              for (iI = 0; iI < cListCrossSelling.Count; iI++)
              {
                cArtikelExport.CrossSelling.CSArtikel[iI] = cListCrossSelling[iI];
              } // end iI
            }
          }
          else
          {
            // auf die nächste IARTNR springen
            cISHOPART.HISSkip();
            // An article that fails to load is skipped without being counted in iArtikelzaehler or
            // added to the image list.
            continue;
          }  // end if



          // Jetzt die Bilder in Export-Ausgaben vermerken
          // Hier geht die "IARTNR" bei der Merker-Exportliste hinzu

          listBilderListe.Add(strIARTNR);

          // Den laufenden Artikel wieder an die Ausgabe-Liste hängen
          listArtikel.Add(cArtikelExport);


          // The image list and the article list grow together, so each exported article has
          // exactly one IARTNR entry in listBilderListe.
          cISHOPART.HISSkip();
        } // end while

        // Nun werden alle einzelnen Artikel "exportiert"

        Export.Artikeldaten = new AI_IShopCSVArtikeldaten();
        // The collected articles are copied into the array in table order; after an early break,
        // only the articles gathered up to that point are exported.
        Export.Artikeldaten.Artikel = new AI_IShopCSVArtikel[listArtikel.Count];
        for (int iI = 0; iI < listArtikel.Count; iI++)
        {
          Export.Artikeldaten.Artikel[iI] = listArtikel[iI];
        }

        // Jetzt die Dateien zumachen

        if (cISHOPART.isValid()) cISHOPART.close();
        // The article tables are closed only on the normal path; a return of -1 or an exception
        // leaves this block out.
        if (cISHOPAKA.isValid()) cISHOPAKA.close();
        if (cISHOPATX.isValid()) cISHOPATX.close();
        if (cISHOPFIL.isValid()) cISHOPFIL.close();
        if (cISHOPKAT.isValid()) cISHOPKAT.close();
        if (cISHOPWRP.isValid()) cISHOPWRP.close();
        if (cISHOPFAB.isValid()) cISHOPFAB.close();
        if (cISHOPMAT.isValid()) cISHOPMAT.close();
        if (cISHOPCS.isValid()) cISHOPCS.close();
        if (cISHOPART_IARTNR.isValid()) cISHOPART_IARTNR.close();
        if (cARTIKEL_IARTNR.isValid()) cARTIKEL_IARTNR.close();
      }
      catch (Exception exc)
      {
        // The full exception text is written to the debug file and the result becomes 0, so the
        // caller gets the same result no matter which article failed.
        DBCode.Write_Prot(exc.ToString(), strDebugDatei, true);
        iErgebnis = 0;
      }
      finally
      {
        // Runs on all exits, including the -1 returns, so the wait dialog is ended whenever it was
        // created.
        if (cAI_Waiter != null)
        {
          try
          {
            // Errors while ending the wait dialog are swallowed so that they cannot replace the
            // result already chosen.
            cAI_Waiter.EndWait();
            if (m_bDebug_AI_Waiter == true)
              DBCode.Write_Prot(string.Format("EndWait AI_Waiter in \"GetCSVExportData\""));
          }
          catch
          {
            ;
          }
        }
      } // end if
      // 1 after a complete run, 0 after a logged exception; the -1 cases have already returned
      // from inside the try.
      return iErgebnis;
    }
  }
}
