/*
 * Imports supplier order sheets, the order templates of one folder, into article and price data,
 * and writes the price groups for articles. The string constants hold the literal key texts and
 * block markers of an order sheet. The nested classes hold the records read from its repeating
 * blocks. importDirectory walks the files of one folder, shows a progress form and passes each
 * file through importOrderSheet, which forwards to the overload that takes a string list.
 * PreisAnlegen fills one stored price group from an OS_Preisgruppe record, using import settings
 * that are read from an ini file once and cached in a static field.
 */
using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using System.IO;
using System.Windows.Forms;

using TaldeVik;
using HISForm.Tools;
using MiroRo.Artikel;
using MiroRo.Basisdaten;
using System.Security.Cryptography;

namespace MiroRo.OrderSheet
{
    public partial class AI_OrderSheetImport
    {
        /// <summary>
        /// Key texts for the single-value entries of an order sheet. Only the string values take
        /// part in matching at run time, so renaming a constant changes no behaviour, while editing
        /// its text changes which key it stands for.
        /// </summary>
        private const string m_strDataKey_VerarbKZ = "VerarbKZ";
        private const string m_strDataKey_OrderNr = "OrderNr";
        private const string m_strDataKey_SaisonText = "SaisonText";
        private const string m_strDataKey_Bestelldatum = "Bestelldatum";
        private const string m_strDataKey_HerstellerNr = "Hersteller-Nr";
        private const string m_strDataKey_HerstellerName = "HerstellerName";
        private const string m_strDataKey_Liefertermin = "Liefertermin";
        private const string m_strDataKey_ArtikelNr = "ArtikelNr";
        private const string m_strDataKey_HisID_Warengruppe = "HisID_Warengruppe";
        private const string m_strDataKey_HisID_Farbe = "HisID_Farbe";
        private const string m_strDataKey_FarbeZusatztext = "FarbeZusatztext";
        private const string m_strDataKey_HisID_Material = "HisID_Material";
        private const string m_strDataKey_MaterialZusatztext = "MaterialZusatztext";
        private const string m_strDataKey_FabrikArtikelNr = "FabrikArtikelNr";
        private const string m_strDataKey_HisID_GG = "HisID_GG";
        private const string m_strDataKey_GroesseVon = "GroesseVon";
        private const string m_strDataKey_GroesseBis = "GroesseBis";
        private const string m_strDataKey_HisID_ArtikelArt = "HisID_ArtikelArt";
        private const string m_strDataKey_HisID_Einheit = "HisID_Einheit";

        private const string m_strDataKey_Modellfamilie = "Modellfamilie";

        private const string m_strDataKey_HisID_Form = "HisID_Form";
        private const string m_strDataKey_FormZusatztext = "FormZusatztext";

        private const string m_strDataKey_WeiteZusatztext = "WeiteZusatztext";

        private const string m_strDataKey_ZusatzText = "ZusatzText";

        private const string m_strDataKey_BildPfad = "BildPfad";
        private const string m_strDataKey_NOS = "NOS";
        private const string m_strDataKey_Option = "Opt";

        private const string m_strDataKey_FarbeWeb = "Fb_W";

        private const string m_strDataKey_MandantBestInfos = "MandantBestInfos";
        /// <summary>
        /// Each Start/Ende pair brackets a repeating block. The keys declared after the pair are
        /// the field names inside that block.
        /// </summary>
        private const string m_strDataKey_MandantBestInfos_Start = "<MandantBestInfos Start>";
        private const string m_strDataKey_MandantBestInfos_Ende = "<MandantBestInfos Ende>";
        private const string m_strDataKey_MandantBestInfos_HisID_Mandant = "HisID_Mandant";
        private const string m_strDataKey_MandantBestInfos_IncoTerms = "IncoTerms";
        private const string m_strDataKey_MandantBestInfos_Kommission = "Kommission";
        private const string m_strDataKey_MandantBestInfos_AVGarantie = "AV-Garantie";
        private const string m_strDataKey_MandantBestInfos_Posten = "Posten";
        private const string m_strDataKey_MandantBestInfos_Optionen = "Optionen";
        private const string m_strDataKey_MandantBestInfos_Bonus = "Bonus";
        private const string m_strDataKey_MandantBestInfos_FutterWeb = "FutterWeb";
        private const string m_strDataKey_MandantBestInfos_ObermaterialWeb = "ObermaterialWeb";
        private const string m_strDataKey_MandantBestInfos_SohleWeb = "SohleWeb";

        private const string m_strDataKey_Signale = "Signale";
        private const string m_strDataKey_Signale_Start = "<Signale Start>";
        private const string m_strDataKey_Signale_Ende = "<Signale Ende>";
        /// <summary>
        /// The text "Nr" is shared with Benutzertexte_Nr, and "HisID_Mandant" appears in two
        /// blocks, so a key alone does not show which block a line belongs to; the surrounding
        /// Start/Ende markers decide that.
        /// </summary>
        private const string m_strDataKey_Signale_Nr = "Nr";
        private const string m_strDataKey_Signale_SignalText = "SignalText";

        private const string m_strDataKey_Benutzertexte = "Benutzertexte";
        private const string m_strDataKey_Benutzertexte_Start = "<Benutzertexte Start>";
        private const string m_strDataKey_Benutzertexte_Ende = "<Benutzertexte Ende>";
        private const string m_strDataKey_Benutzertexte_Nr = "Nr";
        private const string m_strDataKey_Benutzertexte_Text = "Text";

        private const string m_strDataKey_Preisgruppen = "Preisgruppen";
        private const string m_strDataKey_Preisgruppen_Start = "<Preisgruppen Start>";
        private const string m_strDataKey_Preisgruppen_Ende = "<Preisgruppen Ende>";
        /// <summary>
        /// This key contains a space, "Groesse Bis", unlike the top-level key "GroesseBis", so the
        /// two are distinct keys.
        /// </summary>
        private const string m_strDataKey_Preisgruppen_GroesseBis = "Groesse Bis";
        private const string m_strDataKey_Preisgruppen_HisID_Mandant = "HisID_Mandant";
        private const string m_strDataKey_Preisgruppen_EK_Waehrung = "EK_Waehrung";
        private const string m_strDataKey_Preisgruppen_EK_BetragWaehrung = "EK_BetragWaehrung";
        private const string m_strDataKey_Preisgruppen_VK_MandantWaehrung = "VK_MandantWaehrung";
        private const string m_strDataKey_Preisgruppen_Rabatt1Proz = "Rabatt1%";
        private const string m_strDataKey_Preisgruppen_Rabatt2Proz = "Rabatt2%";
        private const string m_strDataKey_Preisgruppen_Rabatt3Proz = "Rabatt3%";
        private const string m_strDataKey_Preisgruppen_Rabatt4Proz = "Rabatt4%";
        private const string m_strDataKey_Preisgruppen_Rabatt5Proz = "Rabatt5%";
        private const string m_strDataKey_Preisgruppen_Rabatt6Proz = "Rabatt6%";
        private const string m_strDataKey_Preisgruppen_Rabatt7Proz = "Rabatt7%";
        private const string m_strDataKey_Preisgruppen_Rabatt8Proz = "Rabatt8%";
        private const string m_strDataKey_Preisgruppen_Rabatt9Proz = "Rabatt9%";
        private const string m_strDataKey_Preisgruppen_Rabatt10Text = "Rabatt10Text";
        private const string m_strDataKey_Preisgruppen_ReklaRabProz = "ReklaRab%";
        /// <summary>
        /// The ...Von constants carry texts ending in "KZ", so the constant names and the key texts
        /// differ. Search by the text when tracing a key from a file.
        /// </summary>
        private const string m_strDataKey_Preisgruppen_Rabatt1Von = "Rabatt1KZ";
        private const string m_strDataKey_Preisgruppen_Rabatt2Von = "Rabatt2KZ";
        private const string m_strDataKey_Preisgruppen_Rabatt3Von = "Rabatt3KZ";
        private const string m_strDataKey_Preisgruppen_Rabatt4Von = "Rabatt4KZ";
        private const string m_strDataKey_Preisgruppen_Rabatt5Von = "Rabatt5KZ";
        private const string m_strDataKey_Preisgruppen_Rabatt6Von = "Rabatt6KZ";
        private const string m_strDataKey_Preisgruppen_Rabatt7Von = "Rabatt7KZ";
        private const string m_strDataKey_Preisgruppen_Rabatt8Von = "Rabatt8KZ";
        private const string m_strDataKey_Preisgruppen_Rabatt9Von = "Rabatt9KZ";
        private const string m_strDataKey_Preisgruppen_ReklaRabVon = "ReklaRabKZ";
        private const string m_strDataKey_Preisgruppen_SkontoProz = "Skonto%";
        private const string m_strDataKey_Preisgruppen_SkontoTage = "SkontoTage";
        private const string m_strDataKey_Preisgruppen_ValutaTage = "ValutaTage";
        private const string m_strDataKey_Preisgruppen_Transport_Waehrung = "Transport_Waehrung";
        private const string m_strDataKey_Preisgruppen_Transport_BetragWaehrung = "Transport_BetragWaehrung";

        private const string m_strDataKey_Festsortimente = "Festsortimente";
        private const string m_strDataKey_Festsortimente_Start = "<Festsortimente Start>";
        private const string m_strDataKey_Festsortimente_Ende = "<Festsortimente Ende>";
        private const string m_strDataKey_Festsortimente_Name = "Name";
        private const string m_strDataKey_Festsortimente_Groesse = "Groesse";
        private const string m_strDataKey_Festsortimente_Menge = "Menge";

        private const string m_strDataKey_Verteilung = "Verteilung";
        private const string m_strDataKey_Verteilung_Start = "<Verteilung Start>";
        private const string m_strDataKey_Verteilung_Ende = "<Verteilung Ende>";
        private const string m_strDataKey_Verteilung_Filiale = "Filiale";
        private const string m_strDataKey_Verteilung_FestSort = "FestSort";
        private const string m_strDataKey_Verteilung_Anzahl = "Anzahl";

        /// <summary>
        /// One entry of the Signale block: its number, text, an update flag and a mode string.
        /// Every field starts as 0, false or empty, so a field the file never sets is not null.
        /// </summary>
        class OS_Signal
        {
            public int m_iNr = 0;
            public bool bUpdate = false;
            public string m_strSignalText = string.Empty;
            public string m_strNachOrderModus = string.Empty;
        }

        /// <summary>
        /// One entry of the Benutzertexte block, with the same layout and defaults as OS_Signal but
        /// a plain text in place of a signal text.
        /// </summary>
        class OS_Benutzertext
        {

            public int m_iNr = 0;
            public bool bUpdate = false;
            public string m_strText = string.Empty;
            public string m_strNachOrderModus = string.Empty;
        }

        /// <summary>
        /// One Mandant entry of the MandantBestInfos block. Every value stays a string as read, and
        /// no field is converted to a number here.
        /// </summary>
        class OS_MandantBestInfos
        {
            public string m_strHisID_Mandant = string.Empty;
            public string m_strIncoTerms = string.Empty;
            public string m_strKommission = string.Empty;
            public string m_strAVGarantie = string.Empty;
            public string m_strPosten = string.Empty;
            public string m_strOptionen = string.Empty;
            public string m_strBonus = string.Empty;
            public string m_strFutterWeb = string.Empty;
            public string m_strObermaterialWeb = string.Empty;
            public string m_strSohleWeb = string.Empty;
        }

        /// <summary>
        /// One price group as read from the Preisgruppen block and passed to PreisAnlegen. Amounts
        /// and percentages are double, the day counts are int, and the discount origins
        /// (RabattNVon) are strings.
        /// </summary>
        class OS_Preisgruppe
        {
            /// <summary>
            /// PreisAnlegen uses m_iGruppe, together with the Mandant and the article number, to
            /// insert and load the stored group. The Groessenindex pair is written through
            /// setGrVonBis.
            /// </summary>
            public int m_iGruppe = 0;
            public int m_iGroessenindexVon = 0;
            public int m_iGroessenindexBis = 0;
            public string m_strGroesseBis = string.Empty;
            public string m_strHisID_Mandant = string.Empty;
            public string m_strEK_Waehrung = string.Empty;
            public double m_dEK_BetragWaehrung = 0;
            public double m_dVK_MandantWaehrung = 0;
            public double m_dRabatt1Proz = 0;
            public double m_dRabatt2Proz = 0;
            public double m_dRabatt3Proz = 0;
            public double m_dRabatt4Proz = 0;
            public double m_dRabatt5Proz = 0;
            public double m_dRabatt6Proz = 0;
            public double m_dRabatt7Proz = 0;
            public double m_dRabatt8Proz = 0;
            public double m_dRabatt9Proz = 0;

            /// <summary>
            /// Discount 10 has only a text. PreisAnlegen writes it straight from this field, while
            /// texts 1 to 9 come from the import settings.
            /// </summary>
            public string m_strRabatt10Text = string.Empty;
            public double m_dReklaRabProz = 0;
            public string m_strRabatt1Von = string.Empty;
            public string m_strRabatt2Von = string.Empty;
            public string m_strRabatt3Von = string.Empty;
            public string m_strRabatt4Von = string.Empty;
            public string m_strRabatt5Von = string.Empty;
            public string m_strRabatt6Von = string.Empty;
            public string m_strRabatt7Von = string.Empty;
            public string m_strRabatt8Von = string.Empty;
            public string m_strRabatt9Von = string.Empty;
            public string m_strReklaRabVon = string.Empty;
            public double m_dSkontoProz = 0;
            public int m_iSkontoTage = 0;
            public int m_iValutaTage = 0;
            public string m_strTransport_Waehrung = string.Empty;
            public double m_dTransport_BetragWaehrung = 0;
        }

        /// <summary>
        /// One line of a fixed assortment: its name, a size, the size index and a quantity.
        /// </summary>
        class OS_Festsortiment
        {
            public int m_iGroessenindex = 0;
            public int m_iMenge = 0;
            public string m_strName = string.Empty;
            public string m_strGroesse = string.Empty;
        }

        /// <summary>
        /// One distribution line: the branch, its Mandant, the fixed assortment it refers to and
        /// how many of it.
        /// </summary>
        class OS_Verteilung
        {
            public int m_iAnzahl = 0;
            public string m_strFiliale = string.Empty;
            public string m_strMandant = string.Empty;
            public string m_strFestSort = string.Empty;
        }

        /// <summary>
        /// importiert alle Bestellvorlagen im Verzeichnis strDirectory
        /// </summary>
        /// <param name="strDirectory">Verzeichnis mit Bestellvorlagen</param>
        public static void importDirectory(string strDirectory, ref List<AI_OrderSheetImportStatus> listImportStatus)
        {
            // A missing folder ends the call at once, with no progress form and the status list
            // left as it was.
            if (Directory.Exists(strDirectory) == false)
                return;
           
            // Every file in the folder is tried, whatever its extension, but subfolders are not
            // searched.
            string[] saFiles = Directory.GetFiles(strDirectory, "*.*", SearchOption.TopDirectoryOnly);
            AI_WaitForm wait = new AI_WaitForm(null, false, true);
            wait.NoEscape = false;
            wait.NachfrageAbbrechen = true;
            wait.Text = DBCode.DBGetText(118, 4, 10);
            // The range runs from 0 to the file count with step 1, so the single stepIt per file
            // fills the bar exactly. For example, 4 files give 4 steps.
            wait.setRange(0, saFiles.Length, 1);
            wait.Show();

            foreach (string strFile in saFiles)
            {
                // The status list and the form are passed by ref, so the per-file import works on
                // the caller's list and on this same form.
                importOrderSheet(strFile, ref listImportStatus, ref wait);
                wait.stepIt();
            }

            // The form is closed and disposed only after the loop over all files has finished.
            wait.Close();
            wait.Dispose();
        }

        /// <summary>
        /// importiert die komplette Bestellvorlage
        /// </summary>
        /// <param name="strFileName">Dateiname mit allen Parametern</param>
        public static void importOrderSheet(string strFileName, ref List<AI_OrderSheetImportStatus> listImportStatus, ref AI_WaitForm wait)
        {
            // The cast of null to List<string> is what selects the four-argument overload.
            importOrderSheet(strFileName, (List<string>)null, ref listImportStatus, ref wait);
        }


        /// <summary>
        /// Inserts or reuses the price group (Mandant, article, group) and fills its sizes,
        /// purchase price, currency data, discounts, cash discount, transport, value days and VAT.
        /// iGrAnf/iGrEnd and strReklaRabVon come from the caller, while the other values come from
        /// the record.
        /// </summary>
        private static void PreisAnlegen(string strIArtNr, int iGrAnf, int iGrEnd, OS_Preisgruppe Preisgruppe, int iMwStSatz, int iSaison, string strReklaRabVon)
        {
            // The settings must be loaded before the discount texts 1 to 9 are read from them
            // below.
            getSettings();

            using (AI_PreisGrp PGObj = new AI_PreisGrp())
            {
                // The group is inserted with a net sales value of 0. Both -1 and DBDatei.SUCCESS
                // let the method go on to load and fill the group; any other result writes nothing
                // more.
                int VKNetto = 0;
                int iRet = AI_PreisGrp.insert(Preisgruppe.m_strHisID_Mandant, strIArtNr, Preisgruppe.m_iGruppe, VKNetto);
                            

                if (iRet == -1 || iRet == DBDatei.SUCCESS)
                {
                    // The group is loaded again by its key, and the fields are set only if the
                    // load found a stored record.
                    PGObj.loadPreisGrp(Preisgruppe.m_strHisID_Mandant, strIArtNr, Preisgruppe.m_iGruppe);   
                    if (PGObj.IstPersistent)
                    {
                        PGObj.setGrAnfEnd(iGrAnf, iGrEnd, true);
                        PGObj.setGrVonBis(Preisgruppe.m_iGroessenindexVon, Preisgruppe.m_iGroessenindexBis, true);

                        // Mandantenwaehrung holen

                        string strMandWaehrung;

                        // The Mandant object is used only to get its currency and is disposed
                        // straight away.
                        using (AI_Mandant MandObj = AI_Mandant.getObject(Preisgruppe.m_strHisID_Mandant))
                        {
                            strMandWaehrung = MandObj.getWaehrung();
                        }

                        // The currencies are compared as exact strings. When they differ, the
                        // purchase price is converted with the season's pre-calculation rate. For
                        // example, 100 in a foreign currency at rate 0.9 gives a purchase price of
                        // 90.
                        if (Preisgruppe.m_strEK_Waehrung != strMandWaehrung)
                        {
                            PGObj.setWaehrung(Preisgruppe.m_strEK_Waehrung, true);

                            DateTime dtGueltigVon;
                            // The rate depends on the season and both currencies. Its validity
                            // date is returned through dtGueltigVon and stored with it.
                            double dVorkalWaehrungKurs = AI_Waehrung.getWaehrKursVorkalulation(iSaison, 
                                                                                               Preisgruppe.m_strEK_Waehrung,
                                                                                               strMandWaehrung,
                                                                                               out dtGueltigVon);
                            PGObj.setWaehrKurs(dVorkalWaehrungKurs, true);
                            PGObj.setWaehrBet(Preisgruppe.m_dEK_BetragWaehrung, true);
                            PGObj.setWaehrDat(dtGueltigVon, true);
                            PGObj.setEKPreis(Preisgruppe.m_dEK_BetragWaehrung * dVorkalWaehrungKurs, true);

                            // EK in Mandantenw. roter Skontobetrag
                            PGObj.setRedSkonto(Preisgruppe.m_dEK_BetragWaehrung * dVorkalWaehrungKurs, true);    
                        }
                        else
                        {
                            PGObj.setWaehrung(Preisgruppe.m_strEK_Waehrung, true);
                            PGObj.setEKPreis(Preisgruppe.m_dEK_BetragWaehrung, true);

                            // EK roter Skontobetrag
                            PGObj.setRedSkonto(Preisgruppe.m_dEK_BetragWaehrung, true);

                        }

                        PGObj.setVK1(Preisgruppe.m_dVK_MandantWaehrung, true);

                        // Each discount 1 to 9 takes its text from the ini settings and its origin
                        // code and percentage from the record.
                        PGObj.setRabTxt1(m_OrderSheetImportSettings.getRabTxt(1));
                        PGObj.setRabVon1(Preisgruppe.m_strRabatt1Von);                  
                        PGObj.setRabProz1(Preisgruppe.m_dRabatt1Proz);

                        PGObj.setRabTxt2(m_OrderSheetImportSettings.getRabTxt(2));
                        PGObj.setRabVon2(Preisgruppe.m_strRabatt2Von);
                        PGObj.setRabProz2(Preisgruppe.m_dRabatt2Proz);

                        PGObj.setRabTxt3(m_OrderSheetImportSettings.getRabTxt(3));
                        PGObj.setRabVon3(Preisgruppe.m_strRabatt3Von);
                        PGObj.setRabProz3(Preisgruppe.m_dRabatt3Proz);

                        PGObj.setRabTxt4(m_OrderSheetImportSettings.getRabTxt(4));
                        PGObj.setRabVon4(Preisgruppe.m_strRabatt4Von);
                        PGObj.setRabProz4(Preisgruppe.m_dRabatt4Proz);

                        PGObj.setRabTxt5(m_OrderSheetImportSettings.getRabTxt(5));
                        PGObj.setRabVon5(Preisgruppe.m_strRabatt5Von);
                        PGObj.setRabProz5(Preisgruppe.m_dRabatt5Proz);

                        PGObj.setRabTxt6(m_OrderSheetImportSettings.getRabTxt(6));
                        PGObj.setRabVon6(Preisgruppe.m_strRabatt6Von);
                        PGObj.setRabProz6(Preisgruppe.m_dRabatt6Proz);

                        PGObj.setRabTxt7(m_OrderSheetImportSettings.getRabTxt(7));
                        PGObj.setRabVon7(Preisgruppe.m_strRabatt7Von);
                        PGObj.setRabProz7(Preisgruppe.m_dRabatt7Proz);

                        PGObj.setRabTxt8(m_OrderSheetImportSettings.getRabTxt(8));
                        PGObj.setRabVon8(Preisgruppe.m_strRabatt8Von);
                        PGObj.setRabProz8(Preisgruppe.m_dRabatt8Proz);

                        PGObj.setRabTxt9(m_OrderSheetImportSettings.getRabTxt(9));
                        PGObj.setRabVon9(Preisgruppe.m_strRabatt9Von);
                        PGObj.setRabProz9(Preisgruppe.m_dRabatt9Proz);

                        PGObj.setRabTxt10(Preisgruppe.m_strRabatt10Text);

                        PGObj.setSkonto(Preisgruppe.m_dSkontoProz);
                        PGObj.setSkontoTage(Preisgruppe.m_iSkontoTage);

                        // Transport costs are converted at the rate for the current date, not at
                        // the season rate. For example, 20 at rate 1.1 gives 22.
                        if (Preisgruppe.m_strTransport_Waehrung != strMandWaehrung)
                        {
                            double dWaehrungKurs = AI_Waehrung.getWaehrKurs(Preisgruppe.m_strTransport_Waehrung, strMandWaehrung, DateTime.Now);
                            PGObj.setTrans_Kost(Preisgruppe.m_dTransport_BetragWaehrung * dWaehrungKurs);
                        }
                        else
                        {
                            PGObj.setTrans_Kost(Preisgruppe.m_dTransport_BetragWaehrung);
                        }

                        PGObj.setValuta(Preisgruppe.m_iValutaTage);
                        PGObj.setReklaRab(Preisgruppe.m_dReklaRabProz);
                        // The complaint discount origin comes from the method's parameter, not
                        // from the record's m_strReklaRabVon.
                        PGObj.setReklRabVon(strReklaRabVon);

                        // Roter Skontobetrag
                        PGObj.setRedSkonto(PGObj.getEKNetto());

                        // The stored discount is the gap between the gross and net purchase price.
                        // For example, 90 minus 81 gives 9.
                        PGObj.setRabatt(PGObj.getEKPreis() - PGObj.getEKNetto());
                        PGObj.setMwSt(iMwStSatz);
                    }
                }

            }
        }

        /// <summary>
        /// The import settings are shared by every static method of the class. They are read once
        /// and then reused until getSettings is called with bForceIt set.
        /// </summary>
        private static AI_OrderSheetImportSettings m_OrderSheetImportSettings = null;
        
        private static void getSettings(bool bForceIt=false)
        {
            // Loads the settings when none are cached or when bForceIt is true, so passing true
            // re-reads the ini file.
            if (m_OrderSheetImportSettings == null | bForceIt == true)
            {
                // The path is built by plain concatenation, so the value from GetUSER decides the
                // folder and has to end with any separator it needs.
                m_OrderSheetImportSettings = new AI_OrderSheetImportSettings(DBCode.GetUSER() + "HISOrderSheetImport.ini");
                m_OrderSheetImportSettings.leseINI();
            }
        }

    }
}
