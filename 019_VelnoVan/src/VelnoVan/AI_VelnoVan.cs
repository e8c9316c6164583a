/*
 * Exports articles from the database into one XML file per article and reads such files back.
 * schreibeFilterToXML walks every record of a given database file, showing a cancellable progress
 * window, and calls schreibeXMLArtikel for each internal article number. That method loads the
 * article, copies supplier, price group, size, packing unit and fixed assortment data into an
 * AI_HisXMLArtikel, and hands it to SchreibeXMLDatei, which serializes it under the XML folder.
 * getHisXMLArtikel deserializes one such file. The output folder and the number of size rows are
 * fixed in the constructor from the database path and the settings.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using System.Windows.Forms;
using System.Xml.Serialization;
using MiroRo.Artikel;
using MiroRo.Basisdaten;
using MiroRo.Misc;
using TaldeVik;
using HISForm.Tools;
using System.IO;
using System.Xml;

namespace VelnoVan
{
    public class AI_VelnoVan
    {
        /// <summary>
        /// Root folder for the article files, filled in by the constructor as the database folder
        /// plus XML and a directory separator.
        /// </summary>
        String m_strXMLPfad = "";
        /// <summary>
        /// Number of size rows written per article; the initial 19 is replaced in the constructor
        /// by the configured value.
        /// </summary>
        int m_iMaxGroesse = 19;

        public AI_VelnoVan()
        {
            // GetDBF is concatenated directly, so its result must already end in a directory
            // separator for the XML folder to land inside it.
            m_strXMLPfad = DBCode.GetDBF() + "XML" + Path.DirectorySeparatorChar;
            
            m_iMaxGroesse = AI_Einstellungen.MaxGroesse;
        }

        /// <summary>
        /// Exports every record of the given database file and returns 1, or 0 when the file is
        /// missing, cannot be opened or any exception occurs. A cancelled run still returns 1, and
        /// articles that fail to load only raise a message box while the loop goes on.
        /// </summary>
        public int schreibeFilterToXML(string strDateiname)
        {
            int iRet = 1;

            AI_WaitForm WF = null;

            try
            {
                // A missing file is reported to the user before returning 0, so nothing is opened
                // and no progress window appears.
                if (!File.Exists(strDateiname))
                {
                    MessageBox.Show(DBCode.DBGetText(114, 1, 1, strDateiname));
                    return 0;
                }

                DBDatei dbDatei = new DBDatei();

                if (dbDatei.OpenDatei(strDateiname, DBDatei.SHARED, false, false) != DBCode.__r4success)
                    return 0;

                // Positions on the first record so the eof loop below covers all records.
                dbDatei.HISTop();

                // The record count sets the progress range; iZaehler counts from 1 for the display
                // text, so the third of 40 records shows 3 / 40.
                int iAnzArtikel = dbDatei.recCount();
                int iZaehler = 1;

                WF = new AI_WaitForm("XML-Export", iAnzArtikel, 1);
                WF.TitelText = string.Format("iShop-Export / {0}", DBCode.DBGetText(114, 1, 10));

                string strInfoText = DBCode.DBGetText(114, 1, 5, "???", DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());

                // When the path from GetSCHUH is a UNC path starting with two backslashes, it is
                // shown on a second line of the info text.
                if (DBCode.GetSCHUH().StartsWith(@"\\"))
                    strInfoText = string.Format("{0}\r\n{1}", strInfoText, DBCode.GetSCHUH());

                WF.InfoText = strInfoText;

                WF.Show();

                while(!dbDatei.eof())
                {
                    // Cancel is checked before each record, so the record in progress when the
                    // button is pressed is still written and the file is closed normally.
                    if(WF.Cancelled)
                        break;

                    // The export uses the internal number IARTNR, while the error message shows
                    // ARTNR formatted through the settings' mask.
                    if (schreibeXMLArtikel(dbDatei.GetStr("IARTNR")) < 1)
                        MessageBox.Show(DBCode.DBGetText(114, 1, 2, AI_Einstellungen.ArtikelMitMaske (dbDatei.GetStr("ARTNR"))));
                    
                    WF.Text = string.Format("{0} / {1} ", iZaehler++, iAnzArtikel);
                    WF.stepIt();

                    // Skipping after the progress update keeps the counter in step with the record
                    // just handled.
                    dbDatei.HISSkip();
                }

                dbDatei.close();
                
            }
            catch
            {
                // Any exception, including one from writing a single article, ends the whole
                // export and yields 0.
                iRet = 0;
            }
            finally
            {
                // WF is still null if the failure came before the window was created, so it is
                // closed and disposed only when it exists.
                if (WF != null)
                {
                    WF.Close();
                    WF.Dispose();
                }
            }

            return iRet;
        }

        /// <summary>
        /// Builds and writes the XML file for one internal article number, returning 1 once the
        /// article loaded and 0 otherwise; the result of the file write itself is not checked here.
        /// </summary>
        public int schreibeXMLArtikel(string strIArtNr)
        {
            int iRet = 1;
            AI_HisXMLArtikel HisXMLArtikel = new AI_HisXMLArtikel();

            DateTime Zeitstempel = DateTime.Now;

            // The date uses the short date pattern and the time the long time pattern of the
            // current culture, so their text follows the regional settings.
            String strDate = string.Format("{0:d}", Zeitstempel);
            String strTime = string.Format("{0:T}", Zeitstempel);

            HisXMLArtikel.Datum = strDate;
            HisXMLArtikel.Zeit = strTime;

            DateTime dDate;
            String strDate1;

            AI_Artikel Artikel = new AI_Artikel();

            // An article number that cannot be loaded writes no file and returns 0.
            if (Artikel.loadWithIArtNr(strIArtNr))
            {
                HisXMLArtikel.IArtNr = strIArtNr;
                // Flags are written as the strings 1 and 0 rather than as booleans.
                HisXMLArtikel.Bild = Artikel.getBild() ? "1" : "0";
                HisXMLArtikel.FabrikArtikelNr = Artikel.getLiefNr().TrimEnd();
                HisXMLArtikel.Fabrikbezeichnung = Artikel.getBezeich().TrimEnd();
                HisXMLArtikel.WarengruppenNr = Artikel.getWarGrp();

                HisXMLArtikel.EASWarengruppenNr = Artikel.getEASWarGrp().TrimEnd();

                HisXMLArtikel.HerstellerNr = Artikel.getLieferant();
                HisXMLArtikel.LieferantNr = Artikel.getBezugNr();

                // Manufacturer and supplier are looked up from the article's own numbers; when a
                // lookup returns null the three related fields become empty strings rather than
                // staying null.
                AI_Lieferant Hersteller = AI_Lieferant.getObject(HisXMLArtikel.HerstellerNr);

                if (Hersteller != null)
                {
                    HisXMLArtikel.HerstellerILN = Hersteller.getILN().TrimEnd();
                    HisXMLArtikel.HerstellerName = Hersteller.getName1().TrimEnd();
                    HisXMLArtikel.HerstellerHDSNr = Hersteller.getHDSNr().TrimEnd();
                }
                else
                {
                    HisXMLArtikel.HerstellerILN = "";
                    HisXMLArtikel.HerstellerName = "";
                    HisXMLArtikel.HerstellerHDSNr = "";
                }

                AI_Lieferant Lieferant = AI_Lieferant.getObject(HisXMLArtikel.LieferantNr);

                if (Lieferant != null)
                {
                    HisXMLArtikel.LieferantILN = Lieferant.getILN().TrimEnd();
                    HisXMLArtikel.LieferantName = Lieferant.getName1().TrimEnd();
                    HisXMLArtikel.LieferantHDSNr = Lieferant.getHDSNr().TrimEnd();
                }
                else
                {
                    HisXMLArtikel.LieferantILN = "";
                    HisXMLArtikel.LieferantName = "";
                    HisXMLArtikel.LieferantHDSNr = "";
                }

                // Numeric attribute codes are written with ToString, and their descriptions are
                // trimmed of trailing padding.
                HisXMLArtikel.FarbNr = Artikel.getFarbe().ToString();
                HisXMLArtikel.FarbBezeichnung = Artikel.getFarbTxt().TrimEnd();
                HisXMLArtikel.MaterialNr = Artikel.getMaterial().ToString();
                HisXMLArtikel.MaterialBezeichnung = Artikel.getMaterialTxt().TrimEnd();
                HisXMLArtikel.WeiteNr = Artikel.getWeite().ToString();
                HisXMLArtikel.WeiteBezeichnung = Artikel.getWeiteTxt().TrimEnd();
                HisXMLArtikel.FormNr = Artikel.getForm().ToString();
                HisXMLArtikel.FormBezeichnung = Artikel.getFormTxt().TrimEnd();
                HisXMLArtikel.SaisonNr = Artikel.getSaison().ToString();
                HisXMLArtikel.SaisonBezeichnung = Artikel.getSaisonBez().TrimEnd();

                HisXMLArtikel.KatalogNr = Artikel.getKatNr().TrimEnd();

                HisXMLArtikel.Zusatztext = Artikel.getZusText().TrimEnd();

                HisXMLArtikel.Artikelart = Artikel.getArt().ToString();
                HisXMLArtikel.ECC_ID = Artikel.getECC_ID().TrimEnd();
                HisXMLArtikel.ECC_ARTNR = Artikel.getECC_ArtNr().TrimEnd();

                // Each of the four date fields becomes an eight-digit string of four-digit year,
                // two-digit month and two-digit day, so month 3 is written as 03;
                // DateTime.MinValue stands for no date and yields an empty string.
                dDate = Artikel.getLieferbarAbDatum();
                if (dDate != DateTime.MinValue)
                    strDate1 = string.Format("{0:D04}{1:D02}{2:D02}", dDate.Year, dDate.Month, dDate.Day);
                else
                    strDate1 = "";
                                
                HisXMLArtikel.Lieferbar_ab_Datum = strDate1;

                dDate = dDate = Artikel.getLieferbarBisDatum();
                if (dDate != DateTime.MinValue)
                    strDate1 = string.Format("{0:D04}{1:D02}{2:D02}", dDate.Year, dDate.Month, dDate.Day);
                else
                    strDate1 = "";
                                
                HisXMLArtikel.Lieferbar_bis_Datum = strDate1;

                dDate = dDate = Artikel.getBestellbarAbDatum();
                if (dDate != DateTime.MinValue)
                    strDate1 = string.Format("{0:D04}{1:D02}{2:D02}", dDate.Year, dDate.Month, dDate.Day);
                else
                    strDate1 = "";
                                
                HisXMLArtikel.Bestellbar_ab_Datum = strDate1;

                dDate = dDate = Artikel.getBestellbarBisDatum();
                if (dDate != DateTime.MinValue)
                    strDate1 = string.Format("{0:D04}{1:D02}{2:D02}", dDate.Year, dDate.Month, dDate.Day);
                else
                    strDate1 = "";
                                
                HisXMLArtikel.Bestellbar_bis_Datum = strDate1;

                HisXMLArtikel.Herkunftsland_ISO = Artikel.getHerkunftlandISO().TrimEnd();
                HisXMLArtikel.Zolltarif = Artikel.getZollTarif().TrimEnd();
                HisXMLArtikel.ErsatzArtikel = Artikel.getErsatzArt().TrimEnd();
                // The weight is rounded to a whole number with no decimals, so 12.6 becomes 13.
                HisXMLArtikel.Gewicht = string.Format("{0:0}", Artikel.getArtikelgewicht());

                HisXMLArtikel.Preisgruppen = new AI_HisArtikelPreisgruppen();

                // Price groups are numbered from 1 in the output, so group index 0 is written with
                // GruppenNr 1.
                int iAnzahlPreisgruppen = Artikel.getAnzPreisGrp();
                
                List <AI_HisArtikelPreisgruppe> lstPreisgruppe= new List<AI_HisArtikelPreisgruppe>();

                for (int i = 0; i < iAnzahlPreisgruppen; i++)
                {
                    AI_HisArtikelPreisgruppe Preisgruppe = new AI_HisArtikelPreisgruppe();

                    AI_PreisGrp PreisGruppe = new AI_PreisGrp();

                    PreisGruppe = Artikel.getPreisGrp(i);

                    Preisgruppe.VonGrIndex = PreisGruppe.getGrVon().ToString();
                    Preisgruppe.BisGrIndex = PreisGruppe.getGrBis().ToString();

                    Preisgruppe.GruppenNr = (i + 1).ToString();
                    // Purchase and sale prices use two decimals in the current culture, so 12.5
                    // becomes 12.50 with that culture's decimal separator.
                    Preisgruppe.EKBrutto = string.Format("{0:0.00}", PreisGruppe.getEKPreis());

                    Preisgruppe.EKNetto = string.Format("{0:0.00}", PreisGruppe.getEKNetto());

                    // Every group carries the configured home currency; the foreign amount and
                    // currency code are filled only when the foreign amount is positive, otherwise
                    // both are empty.
                    Preisgruppe.Waehrung = AI_Einstellungen.Waehrung.TrimEnd();
                    if (PreisGruppe.getWaehrBet() > 0.00)
                    {
                        Preisgruppe.EKFremdwaehrung = PreisGruppe.getWaehrBet().ToString();
                        Preisgruppe.Fremdwaehrung = PreisGruppe.getWaehrung().TrimEnd();
                    }
                    else
                    {
                        Preisgruppe.EKFremdwaehrung = "";
                        Preisgruppe.Fremdwaehrung = "";
                    }
                    Preisgruppe.VKPreis = string.Format("{0:0.00}", PreisGruppe.getAktivPreisWert());

                    // Each of the ten discount slots copies type, percentage and text from the
                    // matching getter of the price group; the type goes through Convert.ToString
                    // before trimming.
                    String strVon = Convert.ToString(PreisGruppe.getRabVon1()).TrimEnd();
                    Preisgruppe.RabattArt1 = strVon;
                    Preisgruppe.RabattProz1 = PreisGruppe.getRabProz1().ToString();
                    Preisgruppe.RabattText1 = PreisGruppe.getRabTxt1().TrimEnd();

                    strVon = Convert.ToString(PreisGruppe.getRabVon2()).TrimEnd();
                    Preisgruppe.RabattArt2 = strVon;
                    Preisgruppe.RabattProz2 = PreisGruppe.getRabProz2().ToString();
                    Preisgruppe.RabattText2 = PreisGruppe.getRabTxt2().TrimEnd();

                    strVon = Convert.ToString(PreisGruppe.getRabVon3()).TrimEnd();
                    Preisgruppe.RabattArt3 = strVon;
                    Preisgruppe.RabattProz3 = PreisGruppe.getRabProz3().ToString();
                    Preisgruppe.RabattText3 = PreisGruppe.getRabTxt3().TrimEnd();

                    strVon = Convert.ToString(PreisGruppe.getRabVon4()).TrimEnd();
                    Preisgruppe.RabattArt4 = strVon;
                    Preisgruppe.RabattProz4 = PreisGruppe.getRabProz4().ToString();
                    Preisgruppe.RabattText4 = PreisGruppe.getRabTxt4().TrimEnd();

                    strVon = Convert.ToString(PreisGruppe.getRabVon5()).TrimEnd();
                    Preisgruppe.RabattArt5 = strVon;
                    Preisgruppe.RabattProz5 = PreisGruppe.getRabProz5().ToString();
                    Preisgruppe.RabattText5 = PreisGruppe.getRabTxt5().TrimEnd();


                    strVon = Convert.ToString(PreisGruppe.getRabVon6()).TrimEnd();
                    Preisgruppe.RabattArt6 = strVon;
                    Preisgruppe.RabattProz6 = PreisGruppe.getRabProz6().ToString();
                    Preisgruppe.RabattText6 = PreisGruppe.getRabTxt6().TrimEnd();

                    strVon = Convert.ToString(PreisGruppe.getRabVon7()).TrimEnd();
                    Preisgruppe.RabattArt7 = strVon;
                    Preisgruppe.RabattProz7 = PreisGruppe.getRabProz7().ToString();
                    Preisgruppe.RabattText7 = PreisGruppe.getRabTxt7().TrimEnd();

                    strVon = Convert.ToString(PreisGruppe.getRabVon8()).TrimEnd();
                    Preisgruppe.RabattArt8 = strVon;
                    Preisgruppe.RabattProz8 = PreisGruppe.getRabProz8().ToString();
                    Preisgruppe.RabattText8 = PreisGruppe.getRabTxt8().TrimEnd();

                    strVon = Convert.ToString(PreisGruppe.getRabVon9()).TrimEnd();
                    Preisgruppe.RabattArt9 = strVon;
                    Preisgruppe.RabattProz9 = PreisGruppe.getRabProz9().ToString();
                    Preisgruppe.RabattText9 = PreisGruppe.getRabTxt9().TrimEnd();

                    strVon = Convert.ToString(PreisGruppe.getRabVon10()).TrimEnd();
                    Preisgruppe.RabattArt10 = strVon;
                    Preisgruppe.RabattProz10 = PreisGruppe.getRabProz10().ToString();
                    Preisgruppe.RabattText10 = PreisGruppe.getRabTxt10().TrimEnd();

    
                    lstPreisgruppe.Add(Preisgruppe);
                }

                // The list is copied into an array sized to its count, so with no price groups the
                // array is empty rather than null.
                HisXMLArtikel.Preisgruppen.Preisgruppe = new AI_HisArtikelPreisgruppe[lstPreisgruppe.Count];
                for (int i = 0; i < lstPreisgruppe.Count; i++)
                    HisXMLArtikel.Preisgruppen.Preisgruppe[i] = lstPreisgruppe[i];
                

                // When no size range object is found, Groessengang stays unset and the file
                // carries no size block.
                AI_Groessen gr = AI_Groessen.getObject(Artikel.getGroess());

                if (gr != null)
                {
                    HisXMLArtikel.Groessengang = new AI_HisArtikelGroessengang();
                    HisXMLArtikel.Groessengang.GroessengangNr = gr.getNr().ToString();
                    HisXMLArtikel.Groessengang.GroessengangTxt = gr.getText().TrimEnd();

                    // Always m_iMaxGroesse rows, each with a 1-based GrIndex and the range's text
                    // for that position, whatever span the article itself uses.
                    HisXMLArtikel.Groessengang.Groesse = new AI_HisArtikelGroesse[m_iMaxGroesse];

                    UInt32 uiGrVon = Artikel.getGrVon();
                    UInt32 uiGrBis = Artikel.getGrBis();

                    String [] aEanCodes = Artikel.getEAN_Codes();
                    
                    int iIndex = 0;

                    Boolean bEanWerte = false;

                    // EAN codes are used only when their count matches the article's size span
                    // exactly; for GrVon 3 and GrBis 5 three codes are needed, otherwise every row
                    // gets an empty EAN.
                    if (aEanCodes.Length == uiGrBis - uiGrVon + 1)
                        bEanWerte = true;
                    
                    for (int iRow = 0; iRow < m_iMaxGroesse; iRow++)
                    {
                        HisXMLArtikel.Groessengang.Groesse[iRow] = new AI_HisArtikelGroesse();
                        HisXMLArtikel.Groessengang.Groesse[iRow].Text = gr.getGroesse(iRow + 1).TrimEnd();
                        HisXMLArtikel.Groessengang.Groesse[iRow].GrIndex = (iRow + 1).ToString();
                       
                       // Codes are consumed in order for rows whose 1-based index lies in the
                       // span, so with GrVon 3 the first code goes to the row with index 3, the
                       // next to index 4.
                       if (bEanWerte && ((iRow + 1 >= uiGrVon) && (iRow + 1 <= uiGrBis)))
                            HisXMLArtikel.Groessengang.Groesse[iRow].EAN = aEanCodes[iIndex++].TrimEnd();
                        else
                            HisXMLArtikel.Groessengang.Groesse[iRow].EAN = "";
                    }
                }


                HisXMLArtikel.VPE = new AI_HisArtikelVPE();
                
                object MindestAnzGesamt;
                int[] MindestAnzGroesse;
                int[] MindestAnzSorti;

                // getVPE reports through its return value whether packing unit data exists; if it
                // does not, all three VPE fields are empty strings.
                if (Artikel.getVPE (out MindestAnzGesamt, out MindestAnzGroesse, out MindestAnzSorti))
                {
                    int iAnzahl = 0;
                    // The overall minimum arrives as an object and may be null; null, zero and
                    // negative values all give an empty string.
                    if (MindestAnzGesamt != null)
                        iAnzahl = (int) MindestAnzGesamt;

                    if (iAnzahl > 0)
                        HisXMLArtikel.VPE.Mindesanzahl = iAnzahl.ToString();
                    else
                        HisXMLArtikel.VPE.Mindesanzahl = "";

                    String strWert;

                    // Per-size and per-assortment quantities are joined as three-digit zero-padded
                    // groups, so 2, 10 and 0 become 002010000; appending to the null start value
                    // begins from an empty string.
                    if (MindestAnzGroesse.Length > 0)
                    {
                        strWert = null;
                    
                        for (int i = 0; i < MindestAnzGroesse.Length; i++)
                            strWert += string.Format ("{0:D03}", MindestAnzGroesse[i]);

                        HisXMLArtikel.VPE.AnzahlProGroesse = strWert;
                    }
                    else
                        HisXMLArtikel.VPE.AnzahlProGroesse = "";

                    if (MindestAnzSorti.Length > 0)
                    {
                        strWert = null;
                    
                        for (int i = 0; i < MindestAnzSorti.Length; i++)
                            strWert += string.Format ("{0:D03}", MindestAnzSorti[i]);

                        HisXMLArtikel.VPE.AnzahlProSortiment = strWert;
                    }
                    else
                        HisXMLArtikel.VPE.AnzahlProSortiment = "";
                }
                else
                {
                    HisXMLArtikel.VPE.Mindesanzahl = "";
                    HisXMLArtikel.VPE.AnzahlProGroesse = "";
                    HisXMLArtikel.VPE.AnzahlProSortiment = "";
                }

                // getFestSorti fills the list; only a result of at least 1 builds the array,
                // otherwise Festsortimente is written with no entries.
                ArrayList FestsortimentsArray = new ArrayList();

                HisXMLArtikel.Festsortimente = new AI_HisArtikelFestsortimente();
                
                if (Artikel.getFestSorti(FestsortimentsArray) >= 1)
                {
                    HisXMLArtikel.Festsortimente.Festsortiment = new AI_HisArtikelFestsortiment[FestsortimentsArray.Count];

                    for (int i = 0; i < FestsortimentsArray.Count; i++)
                    {
                        HisXMLArtikel.Festsortimente.Festsortiment[i] = new AI_HisArtikelFestsortiment();
                        
                        AI_Artikel.STRUCT_ArtikelFestSorti FestSortiment;

                        // Entries in the ArrayList are cast back to the article's fixed assortment
                        // type, so an element of another type would throw here.
                        FestSortiment = (AI_Artikel.STRUCT_ArtikelFestSorti)FestsortimentsArray[i];

                        HisXMLArtikel.Festsortimente.Festsortiment[i].FestsortimentsNr = FestSortiment.iNr.ToString();
                        HisXMLArtikel.Festsortimente.Festsortiment[i].FestsorimentsTxt = FestSortiment.strBez;

                        HisXMLArtikel.Festsortimente.Festsortiment[i].Aktiv = (FestSortiment.bAktiv ? "1" : "0");

                        HisXMLArtikel.Festsortimente.Festsortiment[i].EAN = FestSortiment.strEAN;

                        HisXMLArtikel.Festsortimente.Festsortiment[i].Menge = new AI_HisArtikelFestsorimentMenge[FestSortiment.aFestSorti.Count];

                        // Quantities are listed per size position from 1 and summed, so 2, 3 and 1
                        // give GesamtMenge 6.
                        int iGesamtmenge = 0;

                        for (int j = 0; j < FestSortiment.aFestSorti.Count; j++)
                        {
                            HisXMLArtikel.Festsortimente.Festsortiment[i].Menge[j] = new AI_HisArtikelFestsorimentMenge();

                            HisXMLArtikel.Festsortimente.Festsortiment[i].Menge[j].GrIndex = (j + 1).ToString();
                            HisXMLArtikel.Festsortimente.Festsortiment[i].Menge[j].Menge = FestSortiment.aFestSorti[j].ToString();
                            iGesamtmenge += (int) FestSortiment.aFestSorti[j];
                        }

                        HisXMLArtikel.Festsortimente.Festsortiment[i].GesamtMenge = iGesamtmenge.ToString();
                    }
                }
                
                // The article is disposed before writing, since every value needed has already
                // been copied into HisXMLArtikel.
                Artikel.Dispose();
                SchreibeXMLDatei (strIArtNr, ref HisXMLArtikel);
            }
            else
                iRet = 0;

            return iRet;
        }

        /// <summary>
        /// Liest XML-Datei eines Artikel
        /// </summary>
        /// <param name="strXMLDatei">XML-Datei</param>
        /// <returns></returns>
        public AI_HisXMLArtikel getHisXMLArtikel(string strXMLDatei)
        {            
            // Returns the deserialized article, or null when the root element does not match
            // AI_HisXMLArtikel or the file does not exist; only FileNotFoundException is caught,
            // so other read or parse errors reach the caller.
            try
            {
                XmlSerializer serializer = new XmlSerializer(typeof(AI_HisXMLArtikel));

                using (XmlTextReader reader = new XmlTextReader(strXMLDatei))
                {
                    // A null XmlResolver stops the reader from fetching external DTDs or entities
                    // referenced by the file.
                    reader.XmlResolver = null;

                    if (serializer.CanDeserialize(reader))
                    {
                        return (AI_HisXMLArtikel)serializer.Deserialize(reader);
                    }
                }
            }
            catch (FileNotFoundException)
            {
                MessageBox.Show(DBCode.DBGetText(114, 1, 2, strXMLDatei));
            }

            return null;
        }

        /// <summary>
        /// Writes the article to a subfolder named after the first three characters of its internal
        /// number, so 123456 goes to 123456.xml in subfolder 123 of the XML folder; a number
        /// shorter than three characters makes Substring throw. Returns 1 whenever it does not
        /// throw.
        /// </summary>
        int SchreibeXMLDatei(String strIArtNr, ref AI_HisXMLArtikel HisXMLArtikel)
        {
            int iRet = 1;

            string strXMLPath = m_strXMLPfad + strIArtNr.Substring(0, 3) + Path.DirectorySeparatorChar;

            // The subfolder is created on first use; CreateDirectory also creates any missing
            // parent, including the XML root.
            if (!Directory.Exists(strXMLPath))
                Directory.CreateDirectory(strXMLPath);

            string strXMLDatei = strXMLPath + strIArtNr + ".xml";

            XmlSerializer serializer = new XmlSerializer(typeof(AI_HisXMLArtikel));

            // A null encoding gives UTF-8 output, and an existing file of the same name is
            // overwritten.
            XmlTextWriter myXmlTextWriter = new XmlTextWriter(strXMLDatei, null);
            // Nested elements are indented by one tab per level.
            myXmlTextWriter.Indentation = 1;
            myXmlTextWriter.IndentChar = '\t';
            myXmlTextWriter.Formatting = Formatting.Indented;

            serializer.Serialize(myXmlTextWriter, HisXMLArtikel);
            // Closing flushes the buffered output and releases the file.
            myXmlTextWriter.Close();

            return iRet;
        }
    }
}
