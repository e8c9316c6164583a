/*
 * Exports web-shop article data for one shop number as XML: either every article record assigned
 * to that shop, or only those whose change counter is newer than the timestamp kept in the shop's
 * INI section. Both export methods first set the shop number and the mandant from the shop's
 * branch, then read the INI, build the sorted branch list of that mandant and call getArtikelDaten
 * per article. getArtikelDaten fills descriptive properties, texts from ISHOPATX and per-branch
 * stock and price rows, with FIL_PREI deciding which branches get their own prices. The collected
 * records are serialized with XmlSerializer, moved into the configured export directory, and the
 * run's start time is stored as the next delta timestamp. Further helpers convert timestamps to
 * seconds since a fixed reference point, and upload a marker file and the XML via FTP and delete
 * the marker again.
 */
using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;

using TaldeVik;
using HISForm.Tools;
using VelnoVan;

namespace HisCydetecExport
{
    /// <summary>
    /// Holds the INI settings, the branch list and two open tables as instance state, so one
    /// instance serves one export run at a time; getArtikelDaten depends on state that the export
    /// methods set up before calling it.
    /// </summary>
    public class AI_CydetecXMLExport
    {
        // Felder
        private string m_strXMLPfad;
        /// <summary>
        /// Taken from the settings in the constructor; getArtikelDaten itself takes the currency
        /// from each price lookup rather than from this field.
        /// </summary>
        private string m_strHausWaehrung;
        /// <summary>
        /// Number of size slots per article; it sizes the price and stock arrays in getArtikelDaten
        /// and is replaced by the configured value in the constructor.
        /// </summary>
        private int m_iMaxGroesse = 19;

        private string m_strFiliale_Katalog = "";
        /// <summary>
        /// Default only; both export methods replace it with the mandant of the shop's branch
        /// before LeseIni, because the INI key for the export directory is built from it.
        /// </summary>
        private string m_strMandant = "01";
        /// <summary>
        /// Default only; both export methods overwrite it with the three-digit shop number before
        /// LeseIni, because the timestamp key and the ISHOPATX seek key include it.
        /// </summary>
        private string m_strShopNr = "100";
        /// <summary>
        /// Cast to MiroRo.AI_FTP.AI_FTPArt by the FTP helpers to pick the protocol and security
        /// mode.
        /// </summary>
        public int m_iFTPArt = 0;
        private string m_strFTPServer = "";
        private string m_strFTPBenutzer = "";
        private string m_strFTPPasswort = "";
        /// <summary>
        /// The INI default for FTPPort is "0", which replaces this 21 whenever LeseIni runs and the
        /// key is missing.
        /// </summary>
        private int m_iPort = 21;
        private bool m_bPassiv = true;
        private string m_strFTPVerzeichnis = "";
        private string m_strFTPDatenVerzeichnis = "";
        /// <summary>
        /// Passed by ref to TestConnection in StartFTP, which may replace it; the new value is then
        /// written back to the INI.
        /// </summary>
        public string m_strFTPFingerprint;
        public int m_iFTPTimeout = 0;
        private string m_strTimeStamp = "";
        /// <summary>
        /// Seconds since the reference point, parsed from m_strTimeStamp; records whose change
        /// counter is above it count as changed in the delta export.
        /// </summary>
        private uint m_ulTimeStamp = 0;
        /// <summary>
        /// Taken at the start of each export run and written by SchreibeIni, so changes made while
        /// the run is in progress fall after the next run's threshold.
        /// </summary>
        private DateTime m_dtTimeStampStart;
        private String m_strExportVerzeichnis = "";
        /// <summary>
        /// Sorted branch numbers of the current mandant; null until an export method fills it, so
        /// getArtikelDaten needs one of them to have run first.
        /// </summary>
        private string[] m_aStrFil = null;
        /// <summary>
        /// When 1, getArtikelDaten leaves out branches whose summed stock over all sizes is zero.
        /// </summary>
        private int m_iNurFilMitBestand = 0;

        /// <summary>
        /// Used as a set (key equals value) for fast membership checks of branch numbers against
        /// FIL_PREI records; cleared at the start of each run.
        /// </summary>
        private Dictionary<string, string> m_MandentenFilialListe = new Dictionary<string, string>();

        /// <summary>
        /// Debug settings: log each article number, start the scan at a given article number, and
        /// stop after a given number of shop articles.
        /// </summary>
        private int m_iDebugExport_ProtIArtNr = 0;
        private string m_strDebugExport_IArtNrStart = "";
        private string m_strDebugExport_IArtNrEnde = "";
        private int m_iDebugExport_MaxAnzahl = 0;

        /// <summary>
        /// Chooses the HisTotal or HisDelta file name; the total export sets it to true, the delta
        /// export to false.
        /// </summary>
        private bool m_bTotal = false;

        /// <summary>
        /// Opened once in the constructor and shared by all getArtikelDaten calls, so each call
        /// moves its record pointer.
        /// </summary>
        private DBDatei m_FIL_PREI = new DBDatei();
        private DBDatei m_ISHOPATX = new DBDatei();



        // Konstruktor
        public AI_CydetecXMLExport()
        {

            // XML subfolder below the database directory returned by DBCode.GetDBF().
            m_strXMLPfad = DBCode.GetDBF() + "XML\\";

            //-------------------------------------------------
            // Maximale Größenzahl aus dem EINSTELL.DBF holen
            //-------------------------------------------------
            m_iMaxGroesse = MiroRo.Misc.AI_Einstellungen.MaxGroesse;
            //-------------------------------------------------

            //-------------------------------------------------
            // Haus-Währung aus dem EINSTELL.DBF holen
            //-------------------------------------------------
            m_strHausWaehrung = MiroRo.Misc.AI_Einstellungen.Waehrung;
            //-------------------------------------------------

            //-------------------------------------------------
            // Dateien öffnen
            //-------------------------------------------------
            m_FIL_PREI.OpenDatei("FIL_PREI");
            // getArtikelDaten relies on this selected order when it seeks by article number and
            // then walks records while IARTNR still matches.
            m_FIL_PREI.select("FIL_PREI");

            m_ISHOPATX.OpenDatei("ISHOPATX");
            // Seeks on this table use the concatenated key of article number, shop number and
            // language number.
            m_ISHOPATX.select("ISHOPATX");
            //-------------------------------------------------

        }
        // End of class constructor




        // Destruktor
        ~AI_CydetecXMLExport()
        {

        }
        // End of class destructor




        //********************************************************************
        // Lese die Ini-Datei :
        private void LeseIni(string strIniDatei)
        {
            // Resolves the passed name to the shop INI file; all reads below go to the
            // ARTIKELGESAMTEXPORT section of that file.
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, "");
            string strAbschnitt = "ARTIKELGESAMTEXPORT";

            m_strFiliale_Katalog = MiroRo.MiroRoNET.GetIni(strAbschnitt, "FILIALE_KATALOG", "", strIniDatei);

            // Convert.ToInt32 throws a FormatException on a non-numeric entry; the export methods
            // call LeseIni inside their try, so such a value ends the run in the catch.
            m_iFTPArt = Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strAbschnitt, "FTPArt", "0", strIniDatei));
            m_strFTPServer = MiroRo.MiroRoNET.GetIni(strAbschnitt, "FTPServer", "", strIniDatei);
            m_strFTPBenutzer = MiroRo.MiroRoNET.GetIni(strAbschnitt, "FTPBenutzer", "", strIniDatei);
            m_strFTPPasswort = MiroRo.MiroRoNET.GetIni(strAbschnitt, "FTPPasswort", "", strIniDatei);
            m_iPort = Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strAbschnitt, "FTPPort", "0", strIniDatei));
            // Only the exact string "1" means passive mode; the default "1" keeps passive mode
            // when the key is absent.
            m_bPassiv = (MiroRo.MiroRoNET.GetIni(strAbschnitt, "FTPPassiv", "1", strIniDatei) == "1");
            m_strFTPVerzeichnis = MiroRo.MiroRoNET.GetIni(strAbschnitt, "FTPVerzeichnis", "", strIniDatei);
            m_strFTPDatenVerzeichnis = MiroRo.MiroRoNET.GetIni(strAbschnitt, "FTPDatenVerzeichnis", "", strIniDatei);
            m_strFTPFingerprint = MiroRo.MiroRoNET.GetIni(strAbschnitt, "FTPFingerprint", "", strIniDatei);
            m_iFTPTimeout = MiroRo.MiroRoNET.GetIni(strAbschnitt, "FTPTimeout", MiroRo.AI_FTP.getStandardTimeOut(), strIniDatei);

            // The key carries the shop number, so each shop keeps its own delta threshold; a
            // missing key falls back to the fixed 14-digit default.
            m_strTimeStamp = MiroRo.MiroRoNET.GetIni(strAbschnitt, string.Format("TimeStamp{0}", m_strShopNr), "20130101100000", strIniDatei);
            // A value that is not 14 characters long yields 0, so every record with a change
            // counter above 0 counts as changed.
            m_ulTimeStamp = GetAZWert(m_strTimeStamp);

            // Per-mandant key; the default is a fixed local path, and SchreibeIni writes the value
            // in use back so it appears in the file after the first run.
            m_strExportVerzeichnis = MiroRo.MiroRoNET.GetIni(strAbschnitt, string.Format("Exportverzeichnis{0}", m_strMandant), @"s:\daten\ishop\", strIniDatei);
            m_iNurFilMitBestand = MiroRo.MiroRoNET.GetIni(strAbschnitt, "NurFilMitBestand", 0, strIniDatei);

            m_iDebugExport_ProtIArtNr = MiroRo.MiroRoNET.GetIni(strAbschnitt, "DebugExport_ProtIArtNr", 0, strIniDatei);
            m_iDebugExport_MaxAnzahl = MiroRo.MiroRoNET.GetIni(strAbschnitt, "DebugExport_MaxAnzahl", 0, strIniDatei);
            m_strDebugExport_IArtNrStart = MiroRo.MiroRoNET.GetIni(strAbschnitt, "DebugExport_IArtNrStart", "", strIniDatei);
            m_strDebugExport_IArtNrEnde = MiroRo.MiroRoNET.GetIni(strAbschnitt, "DebugExport_IArtNrEnde", "", strIniDatei);

        }
        // End of LeseIni




        //********************************************************************
        // Schreibe die Ini-Datei :
        private bool SchreibeIni(string strIniDatei)
        {
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, "");
            string strAbschnitt = "ARTIKELGESAMTEXPORT";

            // Builds yyyyMMddHHmmss with zero padding, the exact 14-character layout
            // GetAZWert(string) parses; hour 9 and minute 5 become "09" and "05".
            String strTimeStamp = String.Format("{0:D04}{1:D02}{2:D02}{3:D02}{4:D02}{5:D02}",
                                                        m_dtTimeStampStart.Year,
                                                        m_dtTimeStampStart.Month,
                                                        m_dtTimeStampStart.Day,
                                                        m_dtTimeStampStart.Hour,
                                                        m_dtTimeStampStart.Minute,
                                                        m_dtTimeStampStart.Second);
            // The export directory is written too, but only the result of the timestamp write is
            // returned.
            MiroRo.MiroRoNET.SetIni(m_strExportVerzeichnis, strAbschnitt, string.Format("Exportverzeichnis{0}", m_strMandant), strIniDatei);
            return MiroRo.MiroRoNET.SetIni(strTimeStamp, strAbschnitt, string.Format("TimeStamp{0}", m_strShopNr), strIniDatei);
        }
        // End of SchreibeIni




        //********************************************************************
        // Schreibe ein neues FTP Fingerprint in die Ini-Datei :
        private bool schreibeINI_FTPFingerprint(string strIniDatei)
        {
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, "");
            string strAbschnitt = "ARTIKELGESAMTEXPORT";
            // Called only after TestConnection reported a changed fingerprint, so the next run
            // connects with the accepted value.
            return MiroRo.MiroRoNET.SetIni(m_strFTPFingerprint, strAbschnitt, "FTPFingerprint", strIniDatei);
        }
        // End of schreibeINI_FTPFingerprint




        // alle Artikeldaten f. einen IArtNr holen
        public int getArtikelDaten(string strIArtNr, string strSprachNr, ref AI_CydetecArtikeldaten Artikeldaten)
        {
            // 0 when loadWithIArtNr fails; none of the fields below are filled then.
            int iRV = 1;


            // Returns 1 after filling Artikeldaten from the article loaded by IArtNr; uses
            // m_aStrFil, m_MandentenFilialListe and the shared FIL_PREI and ISHOPATX tables, so
            // those must be set up before the call.
            MiroRo.Artikel.AI_Artikel IShopArt = new MiroRo.Artikel.AI_Artikel();

            if (IShopArt.loadWithIArtNr(strIArtNr)) {

                // Every text field is first reset to an empty string so properties or texts that
                // are not found still serialize as empty values rather than keeping earlier
                // contents.
                Artikeldaten.IArtNr = strIArtNr;


                //---------------
                Artikeldaten.Artikelnummer = MiroRo.Misc.AI_Einstellungen.ArtikelMitMaske(IShopArt.getArtikel_Nr());

                //---------------

                // hier die nötigen Daten holen
                Artikeldaten.SaisonNr = IShopArt.getSaison().ToString();
                Artikeldaten.SaisonText = IShopArt.getSaisonBez().Trim();

                Artikeldaten.FarbeWeb = "";
                Artikeldaten.ObermaterialWeb = "";
                Artikeldaten.SohleWeb = "";
                Artikeldaten.FutterWeb = "";
                Artikeldaten.AbsatzhoeheWeb = "";
                Artikeldaten.WGWWeb = "";
                Artikeldaten.EtikettentextWeb = "";
                Artikeldaten.WeiteWeb = "";
                Artikeldaten.Marke = "";
                Artikeldaten.Modellfammilie = "";
                Artikeldaten.Set1 = "";
                Artikeldaten.Artikelkennzeichen = "";
                Artikeldaten.Beschreibung = "";
                Artikeldaten.Kurzbeschreibung = "";

                ArrayList arrProps = new ArrayList();
                // Each property with a known ID fills one web field; IDs outside the switch are
                // ignored, and a later entry with the same ID overwrites the earlier one.
                if (IShopArt.getAllPropertyPropertiesForIShopExport(arrProps) >= 1)
                {
                    for (int i = 0; i < arrProps.Count; i++) {
                        MiroRo.Artikel.AI_Artikel.STRUCT_HISCustExport PropData = (MiroRo.Artikel.AI_Artikel.STRUCT_HISCustExport)arrProps[i];
                        switch (PropData.ID)
                        {
                            case "1001":
                                Artikeldaten.FarbeWeb = PropData.strValue1.TrimEnd();
                                break;
                            case "1002":
                                Artikeldaten.ObermaterialWeb = PropData.strValue1.TrimEnd();
                                break;
                            case "1003":
                                Artikeldaten.SohleWeb = PropData.strValue1.TrimEnd();
                                break;
                            case "1004":
                                Artikeldaten.FutterWeb = PropData.strValue1.TrimEnd();
                                break;
                            case "1005":
                                Artikeldaten.AbsatzhoeheWeb = PropData.strValue1.TrimEnd();
                                break;
                            case "1006":
                                Artikeldaten.WGWWeb = PropData.strValue1.TrimEnd();
                                break;
                            case "1007":
                                Artikeldaten.EtikettentextWeb = PropData.strValue1.TrimEnd();
                                break;
                        }
                    }
                }


                Artikeldaten.WeiteWeb = IShopArt.getWeiteTxt().Trim();
                Artikeldaten.Marke = IShopArt.getZusText().Trim();
                Artikeldaten.Modellfammilie = IShopArt.getGrundArt().Trim();
                Artikeldaten.Set1 = IShopArt.getBenutzer9().Trim();
                Artikeldaten.Artikelkennzeichen = IShopArt.getBenutzer7().Trim();

                // Long and short text come from ISHOPATX keyed by article number, shop number and
                // language number; without a match both stay empty.
                if (this.m_ISHOPATX.HISSeek(strIArtNr + this.m_strShopNr + strSprachNr) == DBDatei.SUCCESS)
                {
                    Artikeldaten.Beschreibung = m_ISHOPATX.GetTrim("LANGTEXT");
                    Artikeldaten.Kurzbeschreibung = m_ISHOPATX.GetTrim("KURZTEXT");
                }

                // May return null; then the size labels below stay unset while stock and price are
                // still filled.
                MiroRo.Basisdaten.AI_Groessen Groessen = MiroRo.Basisdaten.AI_Groessen.getObject(IShopArt.getGroess());
                uint iGrVon = IShopArt.getGrVon();
                uint iGrBis = IShopArt.getGrBis();

                // Collects branches that have their own price record for this article and belong
                // to the current mandant; only these get branch-specific prices.
                Dictionary<string, string> PreisDict = new Dictionary<string, string>();

                MiroRo.Artikel.AI_PreisGrp[] arrArtPrGrp = IShopArt.getPreisGrp();
                // Overwritten by the out parameter of every price lookup, so each exported row
                // carries the currency of the most recent lookup.
                string strWaehrung = "EUR";

                // Size-indexed with offset 0 for size 1; slots not covered by any price group stay
                // 0.
                double[] dPreis = new double[m_iMaxGroesse];
                double[] dFilPreis = new double[m_iMaxGroesse];
                for (int i = 0; i < arrArtPrGrp.Length; i++) {
                    // One price per price group, spread over the group's size range: a group
                    // covering sizes 1 to 4 writes offsets 0 to 3.
                    double dMandantPreise = IShopArt.getAktivPreisMandant(m_strMandant, arrArtPrGrp[i].getGrVon(), out strWaehrung);
                    for (int iGrOfs = (int)arrArtPrGrp[i].getGrVon() - 1; iGrOfs < arrArtPrGrp[i].getGrBis(); iGrOfs++) {
                        dPreis[iGrOfs] = dMandantPreise;
                    }
                }

                // Filiale-Preise checken, ob der Preis einer Filiale vom Haupt-Preis abweicht
                // Wenn Ja, dann "Preis-Liste" für die Filiale aufmachen sonst leer lassen
                // Die Filialen die einen Sonderpreis haben in der Filialpreis.xml bestücken
                if (m_FIL_PREI.HISSeek(IShopArt.getIArtNr()) == DBDatei.SUCCESS)
                {
                    // The seek lands on the first FIL_PREI record for this article; the loop stops
                    // at end of file or at the first record of another article.
                    while (!m_FIL_PREI.eof() &&
                           m_FIL_PREI.GetStr("IARTNR") == IShopArt.getIArtNr())
                    {
                        // The ContainsKey check keeps a branch with several price records from
                        // being added twice, which would make Dictionary.Add throw.
                        if (this.m_MandentenFilialListe.ContainsKey(m_FIL_PREI.GetStr("FILIALE")) &&
                            !PreisDict.ContainsKey(m_FIL_PREI.GetStr("FILIALE")))
                        {
                            PreisDict.Add(m_FIL_PREI.GetStr("FILIALE"), m_FIL_PREI.GetStr("FILIALE"));
                        }
                        m_FIL_PREI.HISSkip();
                    }
                }

                Artikeldaten.BestaendeFilialen = new AI_CydetecArtikelBestaendeFilialen();
                List<AI_CydetecArtikelBestandFiliale> BestaendeFilialen = new List<AI_CydetecArtikelBestandFiliale>();

                // gesamtbestände für z.b. 30 großen
                int[] Gesamt = new int[m_iMaxGroesse];
                int iFilBestSum = 0;


                // Each branch of the mandant gets its summed stock over all sizes checked, and
                // possibly a price list and a stock row.
                if (m_aStrFil.Length >= 1)
                {

                    int[] Bestand = new int[m_iMaxGroesse];
                    int iGeBestand = 0;
                    for (int i = 0; i < m_aStrFil.Length; i++)
                    {
                        // Virtual stock per size slot for this branch; index 0 is size 1.
                        Bestand = IShopArt.getVirtuellBestAll(m_aStrFil[i], false, false);

                        iGeBestand = 0;
                        for (int iGrOfs = 0; iGrOfs < Bestand.Length; iGrOfs++)
                        {
                            Gesamt[iGrOfs] += Bestand[iGrOfs];
                            iFilBestSum = iFilBestSum + (Bestand[iGrOfs]);
                            iGeBestand = iGeBestand + Bestand[iGrOfs];
                        }

                        // Example: with NurFilMitBestand=1 a branch with stock 0 in every size is
                        // skipped; with any other value it is listed with zero quantities.
                        if ((m_iNurFilMitBestand != 1) || (iGeBestand != 0))
                        {
                            #region Filiale hat andere Preise

                            double[] dTmpPrei;

                            // Branches with their own price record get per-size prices from the
                            // branch lookup; all others reuse the mandant prices computed above.
                            if (PreisDict.ContainsKey(m_aStrFil[i].ToString()))
                            {
                                // alles Preisgruppen durchlaufen und die jeweilige Preise für die Größen abelegen.
                                foreach (MiroRo.Artikel.AI_PreisGrp pgr in arrArtPrGrp)
                                {
                                    double dFilPreise = IShopArt.getAktivPreis(m_aStrFil[i].ToString(), pgr.getGrVon(), out strWaehrung);
                                    for (int iGrOfs = (int)pgr.getGrVon() - 1; iGrOfs < pgr.getGrBis(); iGrOfs++)
                                    {
                                        dFilPreis[iGrOfs] = dFilPreise;
                                    }
                                }
                                // dFilPreis is one shared array, so each branch with its own
                                // prices overwrites the slots its price groups cover.
                                dTmpPrei = dFilPreis;
                            }
                            else
                            {
                                dTmpPrei = dPreis;
                            }

                            #endregion

                            AI_CydetecArtikelBestandFiliale BestandFiliale = new AI_CydetecArtikelBestandFiliale();
                            BestandFiliale.Filiale = m_aStrFil[i].ToString();
                            // One entry per size from iGrVon to iGrBis inclusive: sizes 3 to 5
                            // give 3 entries.
                            BestandFiliale.Bestand = new AI_CydetecArtikelBestand[(iGrBis - iGrVon) + 1];


                            int iIntFinalNr = 0;
                            double dTmpPreis = 0;
                            for (int iGrößenIndex = 1; iGrößenIndex <= m_iMaxGroesse; iGrößenIndex++)
                            {
                                // Only sizes inside the article's range produce rows; with sizes 3
                                // to 5, size index 3 reads stock and price at offset 2 and fills
                                // entry 0.
                                if (iGrößenIndex >= iGrVon && iGrößenIndex <= iGrBis)
                                {
                                    BestandFiliale.Bestand[iIntFinalNr] = new AI_CydetecArtikelBestand();
                                    // Größe
                                    if (Groessen != null)
                                    {
                                        BestandFiliale.Bestand[iIntFinalNr].Groesse = Groessen.getGroesse(iGrößenIndex).Trim();
                                    }
                                    BestandFiliale.Bestand[iIntFinalNr].Menge = Bestand[iGrößenIndex - 1];
                                    dTmpPreis = dTmpPrei[iGrößenIndex - 1];
                                    BestandFiliale.Bestand[iIntFinalNr].Waehrung = strWaehrung.Trim();
                                    // Price goes out in hundredths as an integer string; 49.95
                                    // becomes "4995", and Convert.ToInt32 rounds halves to the
                                    // nearest even number.
                                    BestandFiliale.Bestand[iIntFinalNr].VKPreis = string.Format("{0}", Convert.ToInt32(dTmpPreis * 100));
                                    iIntFinalNr++;
                                }
                            }
                            BestaendeFilialen.Add(BestandFiliale);
                        }
                    }
                }
                // When the mandant has no branches this becomes an empty array rather than null.
                Artikeldaten.BestaendeFilialen.BestandFiliale = BestaendeFilialen.ToArray();

                // Disposed only on the success path; when loading fails no article data was filled
                // and 0 is returned.
                IShopArt.Dispose();
                if (Groessen != null)
                {
                    Groessen.Dispose();
                }

            }
            else
                iRV = 0;

            return iRV;
        }
        // End of getArtikelDaten




        public AI_CydetecXMLArtikel getZenmevelXMLArtikel(string strXMLDatei)
        {
            // Reads an export file back into the object model; returns null when the file is
            // missing (after a message box) or when its root element does not match the type.
            try
            {
                XmlSerializer s = new XmlSerializer(typeof(AI_CydetecXMLArtikel));

                XmlTextReader r = new XmlTextReader(strXMLDatei);
                // With no resolver, external DTDs and entities referenced by the file are not
                // fetched.
                r.XmlResolver = null;

                // CanDeserialize checks the root element without consuming the document, so
                // Deserialize can read from the same reader afterwards.
                if (s.CanDeserialize(r))
                {
                    return (AI_CydetecXMLArtikel)s.Deserialize(r);
                }
            }
            catch (FileNotFoundException)
            {
                MessageBox.Show(DBCode.DBGetText(114, 1, 2, strXMLDatei));
            }

            return null;
        }

        private int SchreibeXMLDatei(string strDatei, ref AI_CydetecXMLArtikel ZenmevelXMLArtikel)
        {
            // Returns 1 whenever it returns; serializer or file errors are thrown to the caller,
            // where the export methods' catch handles them.
            int iRV = 1;

            XmlSerializer s = new XmlSerializer(typeof(AI_CydetecXMLArtikel));
            // A null encoding makes XmlTextWriter write UTF-8; elements are indented with one tab
            // per level.
            XmlTextWriter w = new XmlTextWriter(strDatei, null);
            w.Indentation = 1;
            w.IndentChar = '\t';
            w.Formatting = Formatting.Indented;
            s.Serialize(w, ZenmevelXMLArtikel);
            w.Close();

            return iRV;
        }

        /// <summary>
        /// Uploads the fixed-name HisTotal.xml or HisDelta.xml from the DBCode.GetSCHUH()
        /// directory; returns 1 on success and 0 when the connection or transfer fails.
        /// </summary>
        private int SchreibeFTP_XML()
        {

            // Daten per FTP uebertragen...

            string strLokaleDatei, strFTPZiel;
            if (m_bTotal)
            {
                strFTPZiel = "HisTotal.xml";
                strLokaleDatei = "HisTotal.xml";
            }
            else
            {
                strFTPZiel = "HisDelta.xml";
                strLokaleDatei = "HisDelta.xml";
            }

            string strVerzeichnis;

            // With a base FTP directory the data directory becomes a subfolder of it; otherwise
            // the data directory alone is used.
            if (m_strFTPVerzeichnis.Trim().Length > 0)
            {
                strVerzeichnis = m_strFTPVerzeichnis + "/" + m_strFTPDatenVerzeichnis;
            }
            else
            {
                strVerzeichnis = m_strFTPDatenVerzeichnis;
            }

            MiroRo.AI_FTP.AI_FTPArt iFTPArt = (MiroRo.AI_FTP.AI_FTPArt)m_iFTPArt;

            // Error dialogs are turned off, so failures are reported only through the return value
            // 0.
            MiroRo.AI_FTP.setShowErrorMsg(false);
            if (!MiroRo.AI_FTP.Connect(DBCode.GetSCHUH() + strLokaleDatei, strFTPZiel,
                                        m_strFTPServer, m_strFTPBenutzer, m_strFTPPasswort, strVerzeichnis,
                                        m_iPort, m_bPassiv, true, false, MiroRo.AI_FTP.getProtokoll(iFTPArt), MiroRo.AI_FTP.getFtpSecure(iFTPArt),
                                        m_iFTPTimeout, m_strFTPFingerprint, false, ""))
            {
                return 0;
            }

            return 1;
        }




        /// <summary>
        /// Creates the local marker file holding the current time, tests the connection, then
        /// uploads the marker into the base FTP directory; returns 0 when the test or the upload
        /// fails.
        /// </summary>
        private int StartFTP(string strIniDatei)
        {
            string strLokaleDatei, strFTPZiel;
            strLokaleDatei = strFTPZiel = "upload.aktiv";

            // Lege eine Datei mit dem Namen "upload.aktiv" im Root-Verzeichnis an, 
            //um dem WebServer mitzuteilen, daß gerade ein Upload läuft.
            if (File.Exists(strLokaleDatei))
            {
                // Any earlier marker is deleted first so File.Create starts from a fresh file.
                File.Delete(strLokaleDatei);
            }
            using (FileStream fs = File.Create(strLokaleDatei, 1024))
            {
                // UTF8Encoding(true) emits a byte order mark, but GetBytes returns only the text
                // bytes, so the file holds just the time string.
                Byte[] info = new UTF8Encoding(true).GetBytes(DateTime.Now.ToString());
                // Add some information to the file.
                fs.Write(info, 0, info.Length);
            }

            MiroRo.AI_FTP.AI_FTPArt iFTPArt = (MiroRo.AI_FTP.AI_FTPArt)m_iFTPArt;

            bool bFingerprintChanged = false;
            MiroRo.AI_FTP.setShowErrorMsg(false);
            MiroRo.AI_FTP.setGiveUpSecurity(false);
            if (!MiroRo.AI_FTP.TestConnection(m_strFTPServer, m_strFTPBenutzer, m_strFTPPasswort,
                                              m_iPort, m_bPassiv,
                                              MiroRo.AI_FTP.getProtokoll(iFTPArt), MiroRo.AI_FTP.getFtpSecure(iFTPArt),
                                              ref m_strFTPFingerprint, ref bFingerprintChanged, m_iFTPTimeout, ""))
            {
                return 0;
            }

            if (bFingerprintChanged)
            {
                // Persisted right after the test so the new fingerprint is kept even if the
                // following upload fails.
                schreibeINI_FTPFingerprint(strIniDatei);
            }

            if (!MiroRo.AI_FTP.Connect(DBCode.GetSCHUH() + strLokaleDatei, strFTPZiel,
                                        m_strFTPServer, m_strFTPBenutzer, m_strFTPPasswort, m_strFTPVerzeichnis,
                                        m_iPort, m_bPassiv, true, false, MiroRo.AI_FTP.getProtokoll(iFTPArt), MiroRo.AI_FTP.getFtpSecure(iFTPArt),
                                        m_iFTPTimeout, m_strFTPFingerprint, false, ""))
            {
                return 0;
            }

            return 1;
        }

        /// <summary>
        /// Deletes the remote marker from the same base FTP directory StartFTP uploaded it to;
        /// returns 0 if the deletion fails.
        /// </summary>
        private int EndeFTP()
        {
            string strLokaleDatei = "upload.aktiv";

            MiroRo.AI_FTP.AI_FTPArt iFTPArt = (MiroRo.AI_FTP.AI_FTPArt)m_iFTPArt;

            MiroRo.AI_FTP.setShowErrorMsg(false);
            if (!MiroRo.AI_FTP.LoescheDatei(strLokaleDatei, m_strFTPServer, m_strFTPBenutzer, m_strFTPPasswort, m_strFTPVerzeichnis,
                                      m_iPort, m_bPassiv, MiroRo.AI_FTP.getProtokoll(iFTPArt), MiroRo.AI_FTP.getFtpSecure(iFTPArt),
                                      m_iFTPTimeout, m_strFTPFingerprint, ""))
            {
                return 0;
            }

            return 1;
        }

        /// <summary>
        /// Current local time as seconds since the reference point, plus 3600 while daylight saving
        /// time is in effect.
        /// </summary>
        private uint GetAZWert()
        {
            DateTime start = new DateTime(1992, 1, 1);     // eindeutiger Referenzpunkt
            DateTime current = DateTime.Now;
            TimeSpan interval = current - start;
            uint uival = Convert.ToUInt32(interval.TotalSeconds);
            if (current.IsDaylightSavingTime())
            {
                uival += 3600;
            }
            return uival;
        }

        /// <summary>
        /// Parses yyyyMMddHHmmss into seconds since the same reference point, without the
        /// daylight-saving adjustment; input of any other length yields 0.
        /// </summary>
        private uint GetAZWert(string strDateTime)
        {
            if (strDateTime.Length != 14)
                return 0;

            DateTime start = new DateTime(1992, 1, 1);     // eindeutiger Referenzpunkt
            // Non-digit parts throw FormatException, and an impossible month or day throws
            // ArgumentOutOfRangeException from the DateTime constructor.
            DateTime timestamp = new DateTime(Convert.ToInt32(strDateTime.Substring(0, 4)), Convert.ToInt32(strDateTime.Substring(4, 2)), Convert.ToInt32(strDateTime.Substring(6, 2)), Convert.ToInt32(strDateTime.Substring(8, 2)), Convert.ToInt32(strDateTime.Substring(10, 2)), Convert.ToInt32(strDateTime.Substring(12, 2)));
            TimeSpan interval = timestamp - start;
            // Convert.ToUInt32 throws an OverflowException for a timestamp before the reference
            // point, because the seconds are then negative.
            uint uival = Convert.ToUInt32(interval.TotalSeconds);
            return uival;
        }

        /// <summary>
        /// Delta export: collects the shop's article numbers whose change counter exceeds the
        /// stored timestamp, loads each via getArtikelDaten and writes one HisDelta file; returns
        /// 1, or 0 on cancel, error or a table that cannot be opened.
        /// </summary>
        public int schreibeGeaenderteShopArtikelToXML(int iIShopNr, string strIniDatei)
        {
            // Timestamp Start
            m_dtTimeStampStart = DateTime.Now;


            // XML-Datei, die immer neu erzeugt wird :
            string strXMLDatei;

            // GESAMTBESTAND-Filiale
            string strFilGesamt = MiroRo.Misc.AI_Einstellungen.SumZeiFIL();

            // Set to 0 only by the catch; the early returns inside the try return 0 directly.
            int iRV = 1;

            int iArtCount = 0;
            m_bTotal = false;
            long lNumArtikel = 0;
            bool bErrorState = false;
            string strIArtNr = "";

            string m_strSprachNr = "00";

            // Must be set before LeseIni, whose timestamp key and the ISHOPATX seek key depend on
            // the three-digit form: shop 7 becomes "007".
            m_strShopNr = string.Format("{0:D03}", iIShopNr);

            DBCode.Write_Prot(string.Format("Delta-Export für Shop {0} per XML wurde gestartet", m_strShopNr));

            // The mandant of the shop's branch replaces the default before LeseIni, because the
            // export directory key and the branch list depend on it.
            using (MiroRo.DrareFen.AI_DrareFen IShop = MiroRo.DrareFen.AI_DrareFen.getObject(iIShopNr))
            {
                using (MiroRo.Basisdaten.AI_Filiale Filiale = MiroRo.Basisdaten.AI_Filiale.getObject(IShop.getFiliale()))
                {
                    if (Filiale.isValid())
                    {
                        this.m_strMandant = Filiale.getMandant();
                    }
                }
            }

            AI_WaitForm WF = null;

            try
            {
                m_MandentenFilialListe.Clear();

                // Runs inside the try, so malformed INI numbers or timestamps end in the catch
                // with return value 0.
                LeseIni(strIniDatei);
                //-------------------------------------

                //------------------------
                //    Datenbanken öffnen
                //------------------------

                DBDatei dbArtikel = new DBDatei();
                // Only ISHOPART is iterated below; the other tables are opened, positioned and
                // closed again.
                DBDatei dbManPrGr = new DBDatei();
                DBDatei dbArtDat = new DBDatei();
                DBDatei dbFilPrei = new DBDatei();
                DBDatei dbIShArt = new DBDatei();
                Dictionary<string, string> ArtikelDicTmp = new Dictionary<string, string>();

                // Artikel
                if (dbArtikel.OpenDatei("ARTIKEL") != DBCode.__r4success ||
                    dbArtikel.select("IARTNR") != DBCode.__r4success)
                {
                    return 0;
                }

                if (dbManPrGr.OpenDatei("MANPRGR") != DBCode.__r4success ||
                    dbManPrGr.select("MANPRGR") != DBCode.__r4success)
                {
                    return 0;
                }

                if (dbArtDat.OpenDatei("ARTDAT") != DBCode.__r4success ||
                    dbArtDat.select("ARTDAT") != DBCode.__r4success)
                {
                    return 0;
                }

                if (dbFilPrei.OpenDatei("FIL_PREI") != DBCode.__r4success ||
                    dbFilPrei.select("FIL_PREI") != DBCode.__r4success)
                {
                    return 0;
                }

                if (dbIShArt.OpenDatei("ISHOPART") != DBCode.__r4success ||
                    dbIShArt.select("ISHOPART") != DBCode.__r4success)
                {
                    return 0;
                }
                dbArtikel.HISTop();
                dbArtDat.HISTop();
                dbManPrGr.HISTop();
                dbFilPrei.HISTop();
                dbIShArt.HISTop();

                // With a debug start number the scan begins at that article instead of the first
                // record.
                if (m_strDebugExport_IArtNrStart != string.Empty)
                {
                    DBCode.Write_Prot("DebugExport_IArtNrStart=" + m_strDebugExport_IArtNrStart);
                    dbIShArt.HISSeek(m_strDebugExport_IArtNrStart);
                }

                // The sorted branch list drives the per-branch order of stock rows in
                // getArtikelDaten.
                m_aStrFil = MiroRo.Basisdaten.AI_Filiale.getStringVector(this.m_strMandant);
                Array.Sort(m_aStrFil);

                foreach (string str in this.m_aStrFil) {
                    // The ContainsKey guard keeps a repeated branch number from making
                    // Dictionary.Add throw.
                    if (!this.m_MandentenFilialListe.ContainsKey(str))
                        this.m_MandentenFilialListe.Add(str, str);
                }

                //--------------------------------------------------------
                // Artikel der Shop-Gruppe finden (Delta-Prüfung)
                //--------------------------------------------------------
                while (!dbIShArt.eof())
                {
                    // Deleted records and records of other shops are skipped without counting
                    // toward the debug limit.
                    if (dbIShArt.deleted())
                    {
                        dbIShArt.HISSkip();
                        continue;
                    }

                    strIArtNr = dbIShArt.GetStr("IARTNR");

                    if (dbIShArt.GetStr("ISHOPNR") != this.m_strShopNr)
                    {
                        dbIShArt.HISSkip();
                        continue;
                    }

                    iArtCount++;

                    // The debug limit counts shop records, changed or not; with a limit of 100 the
                    // scan stops at the 101st record of this shop.
                    if (m_iDebugExport_MaxAnzahl > 0 && iArtCount > m_iDebugExport_MaxAnzahl)
                    {
                        DBCode.Write_Prot("DebugExport_MaxAnzahl=" + m_iDebugExport_MaxAnzahl.ToString());
                        break;
                    }

                    strIArtNr = dbIShArt.GetStr("IARTNR");
                    if (m_iDebugExport_ProtIArtNr > 0)
                    {
                        DBCode.Write_Prot(strIArtNr);
                    }

                    // Artikel uebernehmen, wenn seit m_ulTimeStamp geaendert
                    if (dbIShArt.GetAZ() > m_ulTimeStamp)
                    {
                        if (!ArtikelDicTmp.ContainsKey(strIArtNr))
                        {
                            ArtikelDicTmp.Add(strIArtNr, strIArtNr);
                        }
                        dbIShArt.HISSkip();
                        continue;
                    }

                    dbIShArt.HISSkip();
                }

                // Tables are closed before the slow per-article phase; getArtikelDaten uses its
                // own loaded objects and the two tables opened in the constructor.
                dbArtikel.close();
                dbManPrGr.close();
                dbArtDat.close();
                dbFilPrei.close();
                dbIShArt.close();

                //----

                //============================================
                //  Waitform vorbereiten.
                //============================================
                int intArtTotal = ArtikelDicTmp.Count;
                int intArtCounter = 1;

                // The progress total is the number of changed articles collected above.
                WF = new AI_WaitForm(string.Format("XML-Export für Shop {0}", m_strShopNr), intArtTotal, 1);
                WF.TitelText = string.Format("Shop-Export / {0}", DBCode.DBGetText(114, 1, 3));
                string strInfo = DBCode.DBGetText(114, 1, 5, m_strShopNr, DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
                // A UNC path for the data directory is added to the info text.
                if (DBCode.GetSCHUH().StartsWith(@"\\"))
                {
                    strInfo = string.Format("{0}\r\n{1}", strInfo, DBCode.GetSCHUH());
                }
                WF.InfoText = strInfo;
                WF.Show();

                List<AI_CydetecArtikeldaten> XMLArtikelList = new List<AI_CydetecArtikeldaten>();

                foreach (string strTmpIArtNr in ArtikelDicTmp.Keys)
                {
                    // A cancel returns 0 at once; bErrorState suppresses the completion log line,
                    // and finally still closes the wait form.
                    if (WF.Cancelled)
                    {
                        DBCode.Write_Prot(string.Format("Delta-Export für Shop {0} per XML wurde abgebrochen!", m_strShopNr));
                        bErrorState = true;
                        return 0;
                    }

                    AI_CydetecArtikeldaten ASALArtikeldaten = new AI_CydetecArtikeldaten();
                    // Articles that cannot be loaded are left out of the file but still advance
                    // the progress counter.
                    if (getArtikelDaten(strTmpIArtNr, m_strSprachNr, ref ASALArtikeldaten) > 0)
                    {
                        lNumArtikel = lNumArtikel + 1;

                        XMLArtikelList.Add(ASALArtikeldaten);
                    }

                    WF.Text = string.Format("{0} / {1} ", intArtCounter++, intArtTotal);
                    WF.stepIt();
                }


                // Hole die Daten soo viel Daten 
                if (XMLArtikelList.Count > 0)
                {
                    // den XML-DateiNamen zusammen stellen
                    AI_CydetecXMLArtikel XMLdaten = new AI_CydetecXMLArtikel();
                    DateTime dtNow = DateTime.Now;
                    string strDate = string.Format("{0:d}", dtNow);
                    string strTime = string.Format("{0:T}", dtNow);
                    XMLdaten.Datum = strDate;
                    XMLdaten.Zeit = strTime;
                    XMLdaten.Mandant = m_strMandant;
                    XMLdaten.Artikeldaten = new AI_CydetecArtikeldaten[XMLArtikelList.Count];

                    for (int i = 0; i < ArtikelDicTmp.Count; i++) {
                        XMLdaten.Artikeldaten[i] = (AI_CydetecArtikeldaten)XMLArtikelList[i];
                    }

                    // File name carries shop number and run time to the second, so consecutive
                    // runs produce distinct names.
                    strXMLDatei = "";
                    if (m_bTotal)
                    {
                        strXMLDatei = string.Format("HisTotal_{0}_{1:yyyyMMdd_HHmmss}.xml", m_strShopNr, dtNow);
                    }
                    else
                    {
                        strXMLDatei = string.Format("HisDelta_{0}_{1:yyyyMMdd_HHmmss}.xml", m_strShopNr, dtNow);
                    }

                    // The file is written in the current working directory first and then moved;
                    // the delete clears a leftover with the same name.
                    if (System.IO.File.Exists(strXMLDatei))
                    {
                        System.IO.File.Delete(strXMLDatei);
                    }
                    SchreibeXMLDatei(strXMLDatei, ref XMLdaten);

                    // File.Move throws if a file with that name already exists in the export
                    // directory, which ends the run in the catch.
                    System.IO.File.Move(strXMLDatei, m_strExportVerzeichnis + strXMLDatei);

                    // Written only after the file reached the export directory, so a failed run
                    // keeps the old threshold and its articles are exported again next time.
                    SchreibeIni(strIniDatei);
                }
            }
            catch
            {
                // Any exception in the try ends here: the run is logged as failed and 0 is
                // returned.
                DBCode.Write_Prot(string.Format("Delta-Export für Shop {0} per XML wurde mit einem Fehler beendet", m_strShopNr));

                bErrorState = true;
                iRV = 0;
            }
            finally
            {
                // The completion line with the article count is logged unless the run was
                // cancelled or failed.
                if (!bErrorState)
                {
                    DBCode.Write_Prot(string.Format("Delta-Export für Shop {0} per XML wurde beendet (Anzahl: {1})", m_strShopNr, lNumArtikel));
                }

                if (WF != null)
                {
                    WF.Close();
                    WF.Dispose();
                }
            }
            return iRV;
        }
        // End of schreibeGeaenderteShopArtikelToXML






        public int schreibeGesamteShopArtikelToXML(int iIShopNr, string strIniDatei)
        {
            // Total export: walks every ISHOPART record of the shop regardless of its change
            // counter, loads each via getArtikelDaten and writes one HisTotal file; returns 1, or
            // 0 on cancel, error or when the table cannot be opened.
            int iRV = 1;

            int iArtCount = 0;
            m_bTotal = true;
            bool bErrorState = false;
            string strIArtNr = "";

            m_dtTimeStampStart = DateTime.Now;

            // Set before LeseIni for the same reason as in the delta export.
            m_strShopNr = string.Format("{0:D03}", iIShopNr);

            string m_strSprachNr = "00";

            DBCode.Write_Prot(string.Format("Gesamtendatenexport fuer Shop {0} ueber alle iShop Artikel per XML wurde gestartet", m_strShopNr));

            using (MiroRo.DrareFen.AI_DrareFen IShop = MiroRo.DrareFen.AI_DrareFen.getObject(iIShopNr))
            {
                using (MiroRo.Basisdaten.AI_Filiale Filiale = MiroRo.Basisdaten.AI_Filiale.getObject(IShop.getFiliale()))
                {
                    if (Filiale.isValid())
                    {
                        this.m_strMandant = Filiale.getMandant();
                    }
                }
            }

            AI_WaitForm WF = null;
            List<AI_CydetecArtikeldaten> XMLArtikelList = new List<AI_CydetecArtikeldaten>();

            long lNumArtikel = 0;

            try
            {
                m_MandentenFilialListe.Clear();

                LeseIni(strIniDatei);

                DBDatei dbIShArt = new DBDatei();

                // Artikel
                if (dbIShArt.OpenDatei("ISHOPART") != DBCode.__r4success ||
                    dbIShArt.select("ISHOPART") != DBCode.__r4success)
                {
                    return 0;
                }

                m_aStrFil = MiroRo.Basisdaten.AI_Filiale.getStringVector(this.m_strMandant);
                Array.Sort(m_aStrFil);

                foreach (string str in this.m_aStrFil) {
                    m_MandentenFilialListe.Add(str, str);
                }

                dbIShArt.HISTop();
                if (m_strDebugExport_IArtNrStart != string.Empty)
                {
                    DBCode.Write_Prot("DebugExport_IArtNrStart=" + m_strDebugExport_IArtNrStart);
                    dbIShArt.HISSeek(m_strDebugExport_IArtNrStart);
                }

                //============================================
                //  Waitform vorbereiten.
                //============================================
                int intArtTotal = dbIShArt.recCount();
                int intArtCounter = 1;

                WF = new AI_WaitForm("XML-Export", intArtTotal, 1);
                WF.TitelText = string.Format("Shop-Export / {0}", DBCode.DBGetText(114, 1, 4));
                string strInfo = DBCode.DBGetText(114, 1, 5, m_strShopNr, DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
                if (DBCode.GetSCHUH().StartsWith(@"\\"))
                {
                    strInfo = string.Format("{0}\r\n{1}", strInfo, DBCode.GetSCHUH());
                }
                WF.InfoText = strInfo;
                WF.Show();

                // alle Artikeldatensätze loopen
                while (!dbIShArt.eof())
                {
                    if (WF.Cancelled)
                    {
                        DBCode.Write_Prot(string.Format("Gesamtendatenexport fuer Shop {0} ueber alle iShop Artikel wurde abgebrochen!", m_strShopNr));
                        bErrorState = true;
                        return 0;
                    }

                    if (dbIShArt.deleted())
                    {
                        dbIShArt.HISSkip();
                        WF.stepIt();
                        continue;
                    }

                    strIArtNr = dbIShArt.GetStr("IARTNR");
                    // Only records of this shop are exported; this comparison relies on the
                    // three-digit shop number set above.
                    if (dbIShArt.GetStr("ISHOPNR") != this.m_strShopNr)
                    {
                        dbIShArt.HISSkip();
                        WF.stepIt();
                        continue;
                    }

                    iArtCount++;

                    if (m_iDebugExport_MaxAnzahl > 0 && iArtCount > m_iDebugExport_MaxAnzahl)
                    {
                        DBCode.Write_Prot("DebugExport_MaxAnzahl=" + m_iDebugExport_MaxAnzahl.ToString());
                        break;
                    }

                    strIArtNr = dbIShArt.GetStr("IARTNR");
                    if (m_iDebugExport_ProtIArtNr > 0)
                    {
                        DBCode.Write_Prot(strIArtNr);
                    }

                    AI_CydetecArtikeldaten ASALArtikeldaten = new AI_CydetecArtikeldaten();
                    // Unlike the delta export, articles are loaded during the table scan, so
                    // ISHOPART stays open until the loop ends.
                    if (getArtikelDaten(strIArtNr, m_strSprachNr, ref ASALArtikeldaten) > 0)
                    {
                        lNumArtikel = lNumArtikel + 1;

                        XMLArtikelList.Add(ASALArtikeldaten);
                    }

                    WF.Text = string.Format("{0} / {1} ", intArtCounter++, intArtTotal);
                    WF.stepIt();

                    dbIShArt.HISSkip();
                }

                dbIShArt.close();

                // Hole die Daten soo viel Daten 
                if (XMLArtikelList.Count > 0)
                {
                    // den XML-DateiNamen zusammen stellen
                    AI_CydetecXMLArtikel XMLdaten = new AI_CydetecXMLArtikel();
                    DateTime dtNow = DateTime.Now;
                    string strDate = string.Format("{0:d}", dtNow);
                    string strTime = string.Format("{0:T}", dtNow);
                    XMLdaten.Datum = strDate;
                    XMLdaten.Zeit = strTime;
                    XMLdaten.Mandant = m_strMandant;
                    XMLdaten.Artikeldaten = new AI_CydetecArtikeldaten[XMLArtikelList.Count];

                    for (int i = 0; i < XMLArtikelList.Count; i++)
                    {
                        XMLdaten.Artikeldaten[i] = (AI_CydetecArtikeldaten)XMLArtikelList[i];
                    }

                    string strXMLDatei = "";
                    if (m_bTotal)
                    {
                        strXMLDatei = string.Format("HisTotal_{0}_{1:yyyyMMdd_HHmmss}.xml", m_strShopNr, dtNow);
                    }
                    else
                    {
                        strXMLDatei = string.Format("HisDelta_{0}_{1:yyyyMMdd_HHmmss}.xml", m_strShopNr, dtNow);
                    }

                    if (System.IO.File.Exists(strXMLDatei))
                    {
                        System.IO.File.Delete(strXMLDatei);
                    }
                    SchreibeXMLDatei(strXMLDatei, ref XMLdaten);

                    System.IO.File.Move(strXMLDatei, m_strExportVerzeichnis + strXMLDatei);

                    // The total run also stores its start time, so a following delta export only
                    // picks up changes made after this run began.
                    SchreibeIni(strIniDatei);
                }
            }
            catch
            {
                // Exceptions from INI reading, loading, serializing or moving all end here with
                // return value 0.
                DBCode.Write_Prot(string.Format("Gesamtendatenexport fuer Shop {0} ueber alle iShop Artikel wurde mit einem Fehler beendet.", m_strShopNr));

                bErrorState = true;
                iRV = 0;
            }
            finally
            {
                if (!bErrorState)
                {
                    DBCode.Write_Prot(string.Format("Gesamtendatenexport fuer Shop {0} ueber alle iShop Artikel per XML wurde beendet (Anzahl: {1})", m_strShopNr, lNumArtikel));
                }

                if (WF != null)
                {
                    WF.Close();
                    WF.Dispose();
                }
            }
            return iRV;
        }
        // End of schreibeGesamteShopArtikelToXML

    }
    // End of class
}
// End of namespace
