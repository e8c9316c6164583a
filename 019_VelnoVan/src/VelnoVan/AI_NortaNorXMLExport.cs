/*
 * Exports a filtered set of articles into one XML document. schreibeFilterToXML walks the records
 * of a filter database file and calls getArtikelDaten for each internal article number. That call
 * fills an AI_NortaNorArtikeldaten object from the article master, supplier, label type and size
 * run data, and the loaded objects are collected. After the walk they are wrapped with the current
 * date and time in an AI_NortaNorXMLArtikel, the user picks a target file, and SchreibeXMLDatei
 * serialises the wrapper. getArtikelDaten reads prices for the catalogue branch held in a field
 * that only LeseIni sets; until then that field is an empty string. getNortaNorXMLArtikel reads
 * such a file back into the same object model.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;

using TaldeVik;
using HISForm.Tools;

namespace VelnoVan
{
    public class AI_NortaNorXMLExport
    {
        private string m_strXMLPfad;

        private string m_strHausWaehrung;
        private int m_iMaxGroesse;
        private string m_strFiliale_Katalog;
        private string m_strFiliale_Bestand;

        /// <summary>
        /// Takes the highest size index and the house currency from the global settings once per
        /// instance; both branch fields stay empty until LeseIni fills them.
        /// </summary>
        public AI_NortaNorXMLExport()
        {
            m_strXMLPfad = DBCode.GetDBF() + "XML\\";
            m_iMaxGroesse = MiroRo.Misc.AI_Einstellungen.MaxGroesse;
            m_strHausWaehrung = MiroRo.Misc.AI_Einstellungen.Waehrung;

            m_strFiliale_Katalog = "";
            m_strFiliale_Bestand = "";
        }

        /// <summary>
        /// Reads the branch used for catalogue prices and the comma separated branch list for stock
        /// from section NORTANOR; missing keys give empty strings.
        /// </summary>
        public void LeseIni(string strIniDatei)
        {
            // Resolves the passed name to the ini file actually used before any key is read.
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei);

            string strAbschnitt = "NORTANOR";
            m_strFiliale_Katalog = MiroRo.MiroRoNET.GetIni(strAbschnitt, "FILIALE_KATALOG", "", strIniDatei);
            m_strFiliale_Bestand = MiroRo.MiroRoNET.GetIni(strAbschnitt, "FILIALE_BESTAND", "", strIniDatei);
        }// LeseIni

        /// <summary>
        /// Returns 1 when the run completes, which includes runs where no article could be loaded
        /// or the user cancelled before any was collected, because then neither dialog nor file
        /// follows. Returns 0 if the filter file is missing or cannot be opened, if the save dialog
        /// yields no file name, or if any exception is thrown. The target path comes from the
        /// dialog and replaces the passed strDatei.
        /// </summary>
        public int schreibeFilterToXML(string strDateiname, string strDatei, string strIniDatei)
        {
            int functionReturnValue = 1;
            AI_WaitForm waitForm = null;

            try
            {
                // A missing filter file is reported with its name and ends the run with 0 before
                // any ini or database access, so no progress form exists yet.
                if(File.Exists(strDateiname) == false)
                {
                    MessageBox.Show(DBCode.DBGetText(114, 1, 1, strDateiname));
                    return 0;
                }
                strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei);
                // Branch settings are loaded here so that every getArtikelDaten call below uses
                // the same catalogue branch.
                LeseIni(strIniDatei);

                DBDatei artFilter = new DBDatei();
                if (artFilter.OpenDatei(strDateiname, DBDatei.SHARED) != DBCode.__r4success)
                {
                    return 0;
                }

                artFilter.HISTop();
                // The record count sizes the progress form, so one stepIt per record fills it
                // exactly.
                int anzArtikel = artFilter.recCount();
                // Counter
                int counter = 1;

                waitForm = new AI_WaitForm("XML-Export", anzArtikel, 1);
                waitForm.TitelText = string.Format("NortaNor-Export / {0}", DBCode.DBGetText(114, 1, 10));
                string infoText = DBCode.DBGetText(114, 1, 5, "???", DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
                // A value starting with two backslashes (UNC form) is appended on a second line of
                // the info text.
                if (DBCode.GetSCHUH().StartsWith("\\\\"))
                {
                    infoText = string.Format("{0}\r\n{1}", infoText, DBCode.GetSCHUH());
                }
                waitForm.InfoText = infoText;
                waitForm.Show();



                // Artikeldaten Objekt-Array erzeugen
                List<AI_NortaNorArtikeldaten> lNortaNorArtikeldaten = new List<AI_NortaNorArtikeldaten>();

                // Artikel durchlaufen und Artikeldaten schreiben
                while (!artFilter.eof())
                {
                    // Cancelling leaves the loop but keeps the articles collected so far, so they
                    // are still offered for saving.
                    if (waitForm.Cancelled)
                    {
                        break;
                    }

                    AI_NortaNorArtikeldaten artikeldaten = new AI_NortaNorArtikeldaten();
                    // Articles that cannot be loaded are skipped without a message, but the
                    // counter and the progress bar still advance for them.
                    if (getArtikelDaten(artFilter.GetStr("IARTNR"), ref artikeldaten) > 0)
                    {
                        lNortaNorArtikeldaten.Add(artikeldaten);
                    }

                    // Example: on the third of 120 records the caption reads "3 / 120 ".
                    waitForm.Text = string.Format("{0} / {1} ", counter++, anzArtikel);

                    waitForm.stepIt();
                    artFilter.HISSkip();
                } // while

                artFilter.close();
                // Datenarray erzeugen

                if (lNortaNorArtikeldaten.Count > 0)
                {
                    // Only reached with at least one loaded article; otherwise nothing is written
                    // and the method still returns 1.
                    AI_NortaNorXMLArtikel nortaNorArtikelXML = new AI_NortaNorXMLArtikel();
                    DateTime jetzt = DateTime.Now;
                    // The date uses the short date pattern and the time uses the long time pattern
                    // of the current culture, so the text depends on regional settings.
                    string datum = string.Format("{0:d}", jetzt);
                    string zeit = string.Format("{0:T}", jetzt);

                    nortaNorArtikelXML.Datum = datum;
                    nortaNorArtikelXML.Zeit = zeit;

                    // Artikeldaten
                    nortaNorArtikelXML.Artikeldaten = new AI_NortaNorArtikeldaten[lNortaNorArtikeldaten.Count];
                    // The serialiser writes the array field, so the list is copied element by
                    // element into an array of the same length.
                    for (int i = 0; i < lNortaNorArtikeldaten.Count; i++)
                    {
                        nortaNorArtikelXML.Artikeldaten[i] = (AI_NortaNorArtikeldaten)lNortaNorArtikeldaten[i];
                    }

                    // XML Objekt schreiben
                    // Datei zum Speichern anlegen
                    SaveFileDialog saveXM = new SaveFileDialog();
                    saveXM.Filter = "xml  (*.xml)|*.xml|alle Dateien (*.*)|*.*";
                    saveXM.FilterIndex = 1;
                    saveXM.RestoreDirectory = true;
                    // Cancelling the dialog leaves FileName empty, which the check below treats as
                    // an abort.
                    saveXM.ShowDialog();

                    if (saveXM.FileName == string.Empty)
                    {
                        // Returns 0 here; the finally block still closes the progress form.
                        return 0;
                    }

                    strDatei = saveXM.FileName;
                    saveXM.Dispose();

                    // An existing file at the chosen path is deleted before the new one is
                    // written.
                    if (File.Exists(strDatei))
                    {
                        File.Delete(strDatei);
                    }

                    // Any write error is caught below and turns the result into 0.
                    SchreibeXMLDatei(strDatei, ref nortaNorArtikelXML);

                } // if
            }
            catch
            {
                // Every exception, including failures in getArtikelDaten or in serialisation, is
                // swallowed and surfaces only through the return value.
                functionReturnValue = 0;
            }
            finally
            {
                // waitForm is still null when the method leaves before the progress form was
                // created.
                if (waitForm != null)
                {
                    waitForm.Close();
                    waitForm.Dispose();
                }
            }

            return functionReturnValue;
        } // schreibeFilterToXML

        /// <summary>
        /// Fills the passed object for one internal article number and returns 1; if the article
        /// cannot be loaded, the object keeps its constructor defaults and 0 is returned.
        /// </summary>
        public int getArtikelDaten(string strIArtNr, ref AI_NortaNorArtikeldaten Artikeldaten)
        {
            int functionReturnValue = 1;

            MiroRo.Artikel.AI_Artikel oArtikel = new MiroRo.Artikel.AI_Artikel();

            if (oArtikel.loadWithIArtNr(strIArtNr))
            {
                Artikeldaten.IArtNr = strIArtNr;

                // The article number is passed through the configured mask; the picture flag below
                // becomes "1" or "0".
                Artikeldaten.Artikelnummer = MiroRo.Misc.AI_Einstellungen.ArtikelMitMaske(oArtikel.getArtikel_Nr());
                Artikeldaten.Bild = oArtikel.getBild() == true ? "1" : "0";

                Artikeldaten.FabrikArtikelNr = oArtikel.getLiefNr().TrimEnd();
                Artikeldaten.Fabrikbezeichnung = oArtikel.getBezeich().TrimEnd();

                Artikeldaten.WarengruppenNr = oArtikel.getWarGrp().TrimEnd();
                Artikeldaten.WarengruppenText = oArtikel.getWarGrpBez().TrimEnd();
                Artikeldaten.EASWarengruppenNr = oArtikel.getEASWarGrp().TrimEnd();

                Artikeldaten.HerstellerNr = oArtikel.getLieferant().TrimEnd();
                Artikeldaten.LieferantNr = oArtikel.getBezugNr().TrimEnd();
                // An unknown manufacturer number gives a null record, and then all three
                // manufacturer fields are set to empty strings.
                MiroRo.Basisdaten.AI_Lieferant Hersteller_Lieferant =MiroRo.Basisdaten.AI_Lieferant.getObject(Artikeldaten.HerstellerNr);

                if (Hersteller_Lieferant != null)
                {
                    Artikeldaten.HerstellerILN = Hersteller_Lieferant.getILN().TrimEnd();
                    Artikeldaten.HerstellerName = Hersteller_Lieferant.getName1().TrimEnd();
                    Artikeldaten.HerstellerHDSNr = Hersteller_Lieferant.getHDSNr().TrimEnd();
                }
                else
                {
                    Artikeldaten.HerstellerILN = "";
                    Artikeldaten.HerstellerName = "";
                    Artikeldaten.HerstellerHDSNr = "";
                }

                // The purchasing supplier is only looked up for a non-blank number. A blank number
                // and an unknown number both leave its three fields empty.
                if (!string.IsNullOrWhiteSpace(Artikeldaten.LieferantNr))
                {
                    MiroRo.Basisdaten.AI_Lieferant Einkaufs_Lieferant = MiroRo.Basisdaten.AI_Lieferant.getObject(Artikeldaten.LieferantNr);

                    if (Einkaufs_Lieferant != null)
                    {
                        Artikeldaten.LieferantILN = Einkaufs_Lieferant.getILN().TrimEnd();
                        Artikeldaten.LieferantName = Einkaufs_Lieferant.getName1().TrimEnd();
                        Artikeldaten.LieferantHDSNr = Einkaufs_Lieferant.getHDSNr().TrimEnd();
                    }
                    else
                    {
                        Artikeldaten.LieferantILN = "";
                        Artikeldaten.LieferantName = "";
                        Artikeldaten.LieferantHDSNr = "";
                    }
                }
                else
                {
                    Artikeldaten.LieferantILN = "";
                    Artikeldaten.LieferantName = "";
                    Artikeldaten.LieferantHDSNr = "";
                }

                Artikeldaten.FarbNr = oArtikel.getFarbe().ToString().TrimEnd();
                Artikeldaten.FarbText = oArtikel.getFarbeBez().TrimEnd();
                Artikeldaten.FarbBezeichnung = oArtikel.getFarbTxt().TrimEnd();

                Artikeldaten.MaterialNr = oArtikel.getMaterial().ToString().TrimEnd();
                Artikeldaten.MaterialText = oArtikel.getMaterialBez().TrimEnd();
                Artikeldaten.MaterialBezeichnung = oArtikel.getMaterialTxt().TrimEnd();

                Artikeldaten.WeiteNr = oArtikel.getWeite().ToString().TrimEnd();
                Artikeldaten.WeiteText = oArtikel.getWeiteBez().TrimEnd();
                Artikeldaten.WeiteBezeichnung = oArtikel.getWeiteTxt().TrimEnd();

                Artikeldaten.FormNr = oArtikel.getForm().ToString().TrimEnd();
                Artikeldaten.FormText = oArtikel.getFormBez().TrimEnd();
                Artikeldaten.FormBezeichnung = oArtikel.getFormTxt().TrimEnd();

                Artikeldaten.AbwEtiNr = oArtikel.getAbwEti().ToString().TrimEnd();
                Artikeldaten.AbwEtiText = oArtikel.getAbwEtiBez().TrimEnd();

                Artikeldaten.Artikelart = oArtikel.getArt().ToString().TrimEnd();

                // wenn nichts im Artikel selbst hinterlegt, versuchen aus der Artikelart zu lesen
                if (Artikeldaten.AbwEtiNr == "0" )
                {
                    // Fallback when the article stores AbwEtiNr "0": the label type of the article
                    // type replaces it, and its text comes from the label type record. If the
                    // article type is unknown, both values stay as read; if only the label type is
                    // unknown, AbwEtiText keeps the article's value.
                    MiroRo.Basisdaten.AI_ArtikelArt artikelart = MiroRo.Basisdaten.AI_ArtikelArt.getObject(oArtikel.getArt());

                    if (artikelart != null)
                    {
                        Artikeldaten.AbwEtiNr = artikelart.getEtArt().ToString().TrimEnd();
                        MiroRo.Basisdaten.AI_EtikettArt etiart = MiroRo.Basisdaten.AI_EtikettArt.getObject(artikelart.getEtArt());

                        if (etiart != null)
                        {
                            Artikeldaten.AbwEtiText = etiart.getText().ToString().TrimEnd();
                        }
                    }
                }

                Artikeldaten.SaisonNr = oArtikel.getSaison().ToString().TrimEnd();
                Artikeldaten.SaisonText = oArtikel.getSaisonBez().TrimEnd();

                Artikeldaten.KatalogNr = oArtikel.getKatNr().TrimEnd();
                Artikeldaten.Zusatztext = oArtikel.getZusText().TrimEnd();

                // Numbering is shifted by one: Signal1 comes from getKennNr, Signal2 from
                // getSignal1, and so on up to Signal4 from getSignal3.
                Artikeldaten.Signal1 = oArtikel.getKennNr().TrimEnd();
                Artikeldaten.Signal1Text = oArtikel.getKennNrBez().TrimEnd();
                Artikeldaten.Signal2 = oArtikel.getSignal1().TrimEnd();
                Artikeldaten.Signal2Text = oArtikel.getSignal1Bez().TrimEnd();
                Artikeldaten.Signal3 = oArtikel.getSignal2().TrimEnd();
                Artikeldaten.Signal3Text = oArtikel.getSignal2Bez().TrimEnd();
                Artikeldaten.Signal4 = oArtikel.getSignal3().TrimEnd();
                Artikeldaten.Signal4Text = oArtikel.getSignal3Bez().TrimEnd();

                // The size run may be null; then Groesse stays null and the serialiser omits that
                // attribute.
                MiroRo.Basisdaten.AI_Groessen groessengang = MiroRo.Basisdaten.AI_Groessen.getObject(oArtikel.getGroess());

                // Preise und Bestände holen
                Artikeldaten.VKPreise = new AI_NortaNorArtikelVKPreise();
                List<AI_NortaNorArtikelVKPreis> prl = new List<AI_NortaNorArtikelVKPreis>();

                uint grVon = oArtikel.getGrVon();
                uint grBis = oArtikel.getGrBis();
                string waehrung;
                double[] VKPreisGruppen;
                string artnrgr;
                string[] scaneans = oArtikel.getEAN_Codes();
                // EANs are used only when the article has exactly one code per size in
                // grVon..grBis. For example, grVon 3 and grBis 6 need four codes, and then size 3
                // takes scaneans[0] and size 4 takes scaneans[1]. With any other count every EAN
                // attribute is empty.
                int scanindex = 0;
                bool bEANVorhanden = false;
                if(scaneans.Length == grBis - grVon + 1)
                {
                    bEANVorhanden = true;
                }

                // Runs over all size indexes up to the configured maximum, but only sizes inside
                // grVon..grBis produce an entry. The result is one entry per size in ascending
                // order.
                for (int i = 1; i <= m_iMaxGroesse; i++)
                {
                    AI_NortaNorArtikelVKPreis prx = new AI_NortaNorArtikelVKPreis();

                    if (i >= grVon && i <= grBis)
                    {
                        // Preise
                        oArtikel.getVkPreise(m_strFiliale_Katalog, i, out waehrung, out VKPreisGruppen);
                        // waehrung is first set by getVkPreise and then overwritten by
                        // getAktivPreis, so the currency of the active price wins. The three price
                        // groups are read from indexes 0 to 2, and all prices get two decimals
                        // with the current culture's separator.
                        prx.VKPreis = string.Format("{0:0.00}", oArtikel.getAktivPreis(m_strFiliale_Katalog, i, out waehrung));
                        prx.VK1Preis = string.Format("{0:0.00}", VKPreisGruppen[0]);
                        prx.VK2Preis = string.Format("{0:0.00}", VKPreisGruppen[1]);
                        prx.VK3Preis = string.Format("{0:0.00}", VKPreisGruppen[2]);

                        // Basisdaten
                        artnrgr = string.Format("{0}{1:D02}", strIArtNr, i);
                        // The barcode is the internal article number, the size index padded to two
                        // digits, and the check value over both, padded to at least two digits.
                        // For example, IArtNr "12345" and size 7 give "1234507" followed by the
                        // check value.
                        prx.Barcode = string.Format("{0}{1:D02}", artnrgr, GlobaleFunktionen.berechPruefSumme(artnrgr));

                        // EAN-Code nur zuweisen, wenn auch definiert im Artikelstamm
                        if (bEANVorhanden)
                        {
                            prx.EAN = scaneans[scanindex].TrimEnd();
                        }
                        else
                        {
                            prx.EAN = "";
                        }
                        
                        prx.GrIndex = i.ToString().TrimEnd();

                        // An empty currency from the price lookup falls back to the house currency
                        // read in the constructor.
                        if (waehrung == "")
                        {
                            waehrung = m_strHausWaehrung;
                        }

                        prx.Waehrung = waehrung;

                        if (groessengang != null)
                        {
                            prx.Groesse = groessengang.getGroesse(i).TrimEnd();
                        }

                        prl.Add(prx);
                        scanindex++;
                    }
                }

                // Copied into an array because the serialiser writes the array field.
                Artikeldaten.VKPreise.VKPreis = new AI_NortaNorArtikelVKPreis[prl.Count];
                for (int i = 0; i < prl.Count; i++)
                {
                    Artikeldaten.VKPreise.VKPreis[i] = (AI_NortaNorArtikelVKPreis)prl[i];
                }

                string[] FilBest = m_strFiliale_Bestand.Split(',');
                List<string> FilBestL = new List<string>();

                if (FilBest.Length > 0)
                {
                    for (int x = 0; x < FilBest.Length; x++)
                    {
                        FilBestL.Add(FilBest[x]);
                    }
                }

                // The article object is disposed only after all its values have been read.
                oArtikel.Dispose();
            }
            else
                functionReturnValue = 0;

            return functionReturnValue;
        }

        /// <summary>
        /// Returns the deserialised document, or null if the root element does not match the
        /// expected type or the file does not exist; a missing file is also reported with its name.
        /// Other exceptions, such as malformed XML, reach the caller.
        /// </summary>
        public AI_NortaNorXMLArtikel getNortaNorXMLArtikel(string strXMLDatei)
        {
            try
            {
                XmlSerializer mySerializer = new XmlSerializer(typeof(AI_NortaNorXMLArtikel));
                // To read the file, create an XmlTextReader.
                XmlTextReader myFileStream = new XmlTextReader(strXMLDatei);
                // Without a resolver, the reader does not load external resources such as DTDs.
                myFileStream.XmlResolver = null;
                // Call the Deserialize method and cast to the object type.
                if (mySerializer.CanDeserialize(myFileStream))
                {
                    return (AI_NortaNorXMLArtikel)mySerializer.Deserialize(myFileStream);
                }
            }
            catch (System.IO.FileNotFoundException)
            {
                MessageBox.Show(DBCode.DBGetText(114, 1, 2, strXMLDatei));
            }

            return null;
        }

        /// <summary>
        /// Always returns 1; failures surface as exceptions, which schreibeFilterToXML turns into
        /// 0.
        /// </summary>
        private int SchreibeXMLDatei(string strDatei, ref AI_NortaNorXMLArtikel NortaNorXMLArtikel)
        {
            int functionReturnValue = 1;
            XmlSerializer mySerialiser = new XmlSerializer(typeof(AI_NortaNorXMLArtikel));

            // XML Dokument type writer erzeugen

            XmlTextWriter tw = new XmlTextWriter(strDatei, null);
            // A null encoding makes XmlTextWriter write UTF-8, and each nesting level is indented
            // by one tab.
            tw.Indentation = 1;
            tw.IndentChar = '\t';
            tw.Formatting = Formatting.Indented;

            // Daten einlesen

            mySerialiser.Serialize(tw, NortaNorXMLArtikel);

            // persistent object auf Dokument schreiben

            tw.Close();

            return functionReturnValue;
        }
    } // Class AI_NortaNorXMLExport
}
