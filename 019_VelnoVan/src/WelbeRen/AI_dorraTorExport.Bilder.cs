using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

namespace WelbeRen
{
    public partial class AI_dorraTorExport : MiroRo.AI_Modell
    {
        #region Unterfunktionen
        /// <summary>
        /// Es wird die Listen mit dem Namen der Artikelbilder gefüllt
        /// </summary>
        /// <param name="strIArtNr">Art.-Nr. zu der die angehängten Bilder ausgelesen werden soll</param>
        /// <param name="listBilder">Liste als Stringarray für die Artikel-Bilder mit der gesuchten Bildern => wird in der Funktion beschrieben</param>
        /// <returns>Liefert immer 1</returns>
        private int GetBilderForXML(string strIArtNr, ref List<string> listBilder)
        {
            int nI = 1;
          
            // Anything the caller already had in the list is discarded.
            listBilder.Clear();
            List<string> listBilderAll = new List<string>();


            string strBildPath = TaldeVik.DBCode.GetBILDER();
            //Bsp.: [z:\!HiDa\Bilder\]
            //daraus ergibt sich der Bilder-Pfad
            string strTeilstrichpath = strIArtNr.Substring(0, 3);
            //Bsp.: [123]
            string strSubPath = strBildPath + strTeilstrichpath + @"\" + strIArtNr;
            //Bsp.: [z:\!HiDa\Bilder\123\123456]
            FileInfo[] Dateien = null;
            FileInfo[] DateienBasis = null;
            FileInfo[] DateienZusatz = null;
            FileInfo[] DateienBasisSchloss = null;
            FileInfo[] DateienZusatzSchloss = null;
            DirectoryInfo di = new DirectoryInfo(strSubPath);
            DirectoryInfo diSchloss;
            // Wenn das Verzeichnis vorhanden ist können Bilder darin sein
            if (di.Exists)
            {
                // Wenn nur bestimmte Bildauflösungen im Export sein dürfen
                if (m_Einstellungen.bNurDefinierteAufloesung)
                {
                    //alle Dateien Suchen und Extra Auflösung, da "_" sollen nicht mit bei DateienZusatz sein
                    DateienZusatz = di.GetFiles(strIArtNr + @"_?_*.*");
                    // Only the resolution files are taken in this mode, so the array is sized to
                    // them alone.
                    Dateien = new FileInfo[DateienZusatz.Length];
                }
                else
                {
                    DateienBasis = di.GetFiles(strIArtNr + @"_?.*");
                    if (m_Einstellungen.bNurHauptbilder)
                    {
                        //alle Dateien Suchen und Extra Auflösung, da "_" sollen nicht mit bei DateienZusatz sein
                        DateienZusatz = di.GetFiles(strIArtNr + @"TTXXyyZZ.*");
                        Dateien = new FileInfo[DateienBasis.Length + DateienZusatz.Length];
                    }
                    else
                    {
                        //alle Dateien Suchen und Extra Auflösung, da "_" sollen nicht mit bei DateienZusatz sein
                        DateienZusatz = di.GetFiles(strIArtNr + @"_?_*.*");
                        Dateien = new FileInfo[DateienBasis.Length + DateienZusatz.Length];
                    }
                }
                int nDatei = 0;
                // Base images go in front of the resolution images in Dateien.
                if (!m_Einstellungen.bNurDefinierteAufloesung)
                {
                    //ersten schreiben die die Nummer als Basis haben
                    for (int nBildC = 0; nBildC < DateienBasis.Length; nBildC++)
                    {
                        Dateien[nDatei++] = DateienBasis[nBildC];
                    }
                }
                //dann die Dateien einlesen die eine Auflösung hinter haben
                for (int nBildC = 0; nBildC < DateienZusatz.Length; nBildC++)
                {
                    Dateien[nDatei++] = DateienZusatz[nBildC];
                }
            }
            // The shared three-digit folder is searched even when the article folder is missing.
            // Its files come first in the collected list, but the final sort does away with that
            // order.
            diSchloss = new DirectoryInfo(strBildPath + strTeilstrichpath);
            if (diSchloss.Exists)
            {
                //alle Dateien Suchen und Extra Auflösung, da "_" sollen nicht mit bei DateienZusatz sein
                DateienZusatzSchloss = diSchloss.GetFiles(strIArtNr + @"_*.*");
                // Base files from the shared folder are skipped when only defined resolutions may
                // be exported.
                if (!m_Einstellungen.bNurDefinierteAufloesung)
                {
                    //alle Dateien Suchen und Extra Auflösung, da "_" sollen nicht mit bei DateienZusatz sein
                    DateienBasisSchloss = diSchloss.GetFiles(strIArtNr + @".*");
                }
            }
            //jetzt in der Liste alles eintragen
            if (DateienBasisSchloss != null)
            {
                for (int nBildC = 0; nBildC < DateienBasisSchloss.Length; nBildC++)
                {
                    listBilderAll.Add(DateienBasisSchloss[nBildC].Name);
                }
            }
            if (DateienZusatzSchloss != null)
            {
                for (int nBildC = 0; nBildC < DateienZusatzSchloss.Length; nBildC++)
                {
                    listBilderAll.Add(DateienZusatzSchloss[nBildC].Name);
                }
            }
            if (Dateien != null)
            {
                for (int nBildC = 0; nBildC < Dateien.Length; nBildC++)
                {
                    listBilderAll.Add(Dateien[nBildC].Name);
                }
            }
            // alle gesuchten Bilder in die Output-Liste
            string strSortBild = "";

            for (int nI2 = 0; nI2 < listBilderAll.Count; nI2++)
            {
                //auf Bestimmte Auflösungen prüfen
                strSortBild = listBilderAll[nI2];
                bool bKat1Geloescht = false;
                // auf schon geliferte Bilder prüfen um doppelung zu vermeiden
                if (strSortBild.IndexOf('O', 6, 1) != 6)
                {
                    //wenn schon geliefert weiter gehen
                    if (!((strSortBild.IndexOf('_', 6, 1) == 6)
                        && (strSortBild.IndexOf('O', 8, 1) == 8)))
                    {
                        //checken ob in der Bildkategorie vorhanden
                        string strBildKatSort = "0";
                        // The image category is the single character after the underscore at index
                        // 6. A name with no underscore there, such as "123456.jpg", counts as
                        // category "0".
                        if (strSortBild.Substring(6, 1) == "_")
                        {
                            strBildKatSort = strSortBild.Substring(7, 1);
                        }
                        // Only names whose category character is in the configured list are kept.
                        if (m_Einstellungen.listBildKategorien.Contains(strBildKatSort))
                        {
                            // Categories are reshaped only when "0" is not a configured category.
                            // If it is, names pass through unchanged apart from padding.
                            if (!m_Einstellungen.listBildKategorien.Contains("0"))
                            {
                                if ((strSortBild.IndexOf('_', 6, 1) == 6) && (strSortBild.IndexOf('_', 8, 1) == 8))
                                {
                                    if (m_Einstellungen.bCSVExportRenmebex || m_Einstellungen.bKompBildKatModus)
                                    {
                                        //im Kompatibilitätsmodus muss die Bildkat anders interpretiert werden
                                        //da die 1 Hauptbild sein soll, dort aber die 3 ist
                                        if (strSortBild.IndexOf('1', 7, 1) == 7)
                                        {
                                            // Category 1 in a name like "123456_1_A.jpg" loses
                                            // "1_" and becomes "123456_A.jpg".
                                            strSortBild = strSortBild.Remove(7, 2);
                                            bKat1Geloescht = true;
                                        }
                                        else
                                        {
                                            // Convert.ToInt32 throws if the character at index 7
                                            // is not a digit. Only categories 2 to 9 are shifted
                                            // down by one, for example "123456_3_A.jpg" becomes
                                            // "123456_2_A.jpg".
                                            int nOffset = Convert.ToInt32(strSortBild.Substring(7, 1));
                                            if ((nOffset >= 2) && (nOffset <= 9))
                                            {
                                                nOffset--;
                                                strSortBild = strSortBild.Remove(7, 1);
                                                strSortBild = strSortBild.Insert(7, nOffset.ToString());
                                            }
                                        }

                                    }
                                }
                                else if ((strSortBild.IndexOf('_', 6, 1) == 6) && (strSortBild.IndexOf('.', 8, 1) == 8))
                                {
                                    if (m_Einstellungen.bCSVExportRenmebex || m_Einstellungen.bKompBildKatModus)
                                    {
                                        //im Kompatibilitätsmodus muss die Bildkat anders interpretiert werden
                                        //da die 1 Hauptbild sein soll, dort aber die 3 ist
                                        if (strSortBild.IndexOf('1', 7, 1) == 7)
                                        {
                                            // Category 1 in the plain form drops "_1" completely.
                                            // "123456_1.jpg" becomes "123456.jpg", the base image
                                            // name.
                                            strSortBild = strSortBild.Remove(6, 2);
                                        }
                                        else
                                        {
                                            // Same shift as above for the short form, for example
                                            // "123456_4.jpg" becomes "123456_3.jpg".
                                            int nOffset = Convert.ToInt32(strSortBild.Substring(7, 1));
                                            if ((nOffset >= 2) && (nOffset <= 9))
                                            {
                                                nOffset--;
                                                strSortBild = strSortBild.Remove(7, 1);
                                                strSortBild = strSortBild.Insert(7, nOffset.ToString());
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    // With "0" not configured, a name that has neither the "_x_"
                                    // nor the "_x." shape is dropped.
                                    continue;
                                }
                            }
                            //wenn Bildkat 2 stellig sein muss _8. jetzt _08.
                            // aber nur den ersten die Bilder der 2. Auflösung nicht !!!
                            if (m_Einstellungen.bBildKat2Stellig && !bKat1Geloescht)
                            {
                                // Padding runs after renumbering, so it pads the renumbered value.
                                // "123456_8.jpg" becomes "123456_08.jpg". A name that was turned
                                // back into a base name no longer matches and stays as it is.
                                if ((strSortBild.IndexOf('_', 6, 1) == 6) && (strSortBild.IndexOf('.', 8, 1) == 8))
                                {
                                    strSortBild = strSortBild.Insert(7, "0");
                                }
                                else if ((strSortBild.IndexOf('_', 6, 1) == 6) && (strSortBild.IndexOf('_', 8, 1) == 8))
                                {
                                    strSortBild = strSortBild.Insert(7, "0");
                                }
                            }
                            listBilder.Add(strSortBild);
                        }
                    }
                }
            }
            //Liste sortieren
            if (listBilder.Count > 0)
            {
                // Sorting uses the default string comparison. Two-digit padding makes "_08" sort
                // before "_10".
                listBilder.Sort();
            }
            // The result is always 1. The found names are returned through listBilder.
            return nI;
        }


        #endregion

    }
}
