/*
 * Collects the image files of shop articles under the picture root folder, where each article's
 * images sit in a folder named by its first three characters and in a subfolder named by the full
 * article number. GetFTPBilder compares the newest write time of each article's files with a tick
 * stored per article and shop in the ISHOPFTP table, and adds every selected file of a changed
 * article to the caller's list. GetBilderForXML returns one article's image file names, filtered
 * by the configured image categories, optionally renumbered or padded, and sorted. Both methods
 * read the same settings in m_Einstellungen to choose which filename patterns count. Both read the
 * category at fixed character positions 6 to 8 of a file name.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Collections.Generic;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.Net.Mail;
using System.Windows.Forms;
using RestSharp;
using RestSharp.Authenticators;
using TaldeVik;
using MiroRo;
using System.Xml.Serialization;
using TorveRo;
using Microsoft.VisualBasic;

namespace VelnoVan
{
    public partial class AI_IShopExport : AI_Modell
    {
        #region         int GetFTPBilder(string strIShopNr, int iIndexFTP, List<string> listBilderliste, ref List<AI_IShopBilder> listFTPBilder, int iUpdateModus)
        /// <summary>
        /// Appends one entry per image file for each article in listBilderliste whose newest image
        /// is newer than its stored tick. Every entry carries that newest tick. Returns 1 when
        /// finished or when transfer is switched off, and -1 when the ISHOPFTP table cannot be
        /// opened or selected. Each listBilderliste entry needs at least three characters, because
        /// the first three choose the folder.
        /// </summary>
        private int GetFTPBilder(string strIShopNr, int iIndexFTP, List<string> listBilderliste, ref List<AI_IShopBilder> listFTPBilder, int iUpdateModus)
        {
            int iRet = 1;
            string strPath = ""; //Arbeitspfad
            DirectoryInfo diDir;
            FileInfo[] filesBASIS = null; 
            FileInfo[] filesKAT = null; 
            FileInfo[] filesMOD = null; 
            FileInfo[] filesBASIS_ALT = null; 
            FileInfo[] filesBASIS_NEU = null; 
            long lTicksDB; //Ticks für ein Bild aus ISHOPFTP
            long lTicksFile; //Ticks für ein Bild aus Dateisystem
            string strArtNr;

            // Update modes 2 and 3 collect nothing. With network exchange off, the image flag of
            // the FTP entry at iIndexFTP decides, so iIndexFTP must then be a valid index. With
            // exchange on, that entry is not read.
            if ((m_Einstellungen.bAustauschNetz == false && m_Einstellungen.voEinstellungenFTP[iIndexFTP].bFTPBilduebertragung == false) ||
                (iUpdateModus == 2 || iUpdateModus == 3))
            {
                return iRet;
            }
            // With network exchange on, the global image-transfer flag decides instead of the
            // per-FTP flag.
            if (m_Einstellungen.bAustauschNetz == true && m_Einstellungen.bBilduebertragung == false)
            {
                return iRet;
            }

            strPath = DBCode.GetBILDER();

            using (DBDatei dbBilder = new DBDatei("ISHOPFTP"))
            {
                // A valid handle whose select fails is closed explicitly before returning -1. The
                // using block disposes it in every case.
                if (!dbBilder.isValid() || dbBilder.select("ISHOPFTP") != DBDatei.SUCCESS)
                {
                    if (dbBilder.isValid())
                        dbBilder.close();
                    return -1;
                }
                
                //--------
                for (int i = 0; i < listBilderliste.Count; i++)
                {
                    // Reset for each article, so a missing record or directory cannot carry the
                    // previous article's ticks or files into this one. The add loops below test
                    // these arrays for null.
                    lTicksDB = lTicksFile = 0;
                    filesBASIS = filesKAT = filesMOD = filesBASIS_ALT = filesBASIS_NEU = null;
                    // The record key is the article number followed by the shop number. An empty
                    // TICK or a missing record leaves lTicksDB at 0, so any existing file counts
                    // as newer. A non-numeric TICK makes Convert.ToInt64 throw.
                    if (dbBilder.HISSeek(listBilderliste[i] + strIShopNr) == DBDatei.SUCCESS)
                    {
                        string strTick;
                        strTick = dbBilder.GetTrim("TICK");
                        if (strTick.Length > 0)
                            lTicksDB = Convert.ToInt64(strTick);
                    }
                    //--------
                    strArtNr = listBilderliste[i].Substring(0, 3); //Bilder liegen in Ordnern die immer mit den ersten drei Stellen der Artikelbezeichnung anfangen
                    //--------
                    strPath = DBCode.GetBILDER() + strArtNr + "\\" + listBilderliste[i]; //In Ordner der Bilder liegende Bilder

                    diDir = new DirectoryInfo(strPath);
                    if (diDir.Exists == true)
                    {
                        //Im Sonderfall "Nur Bilder mit definierten Auflösungen" dürfen nur Bilder mit _?_* exportiert werden
                        //Im Sonderfall "Nur Hauptbilder" die Bilder mit "TTXXyyZZ" raussuchen
                        if (m_Einstellungen.bNurDefinierteAufloesung == true)
                        {
                            // Only names of the form article_X_anything are taken. filesBASIS
                            // stays null, and the copy loop below skips it under the same flag.
                            filesMOD = diDir.GetFiles(listBilderliste[i] + "_?_*.*");
                            filesKAT = new FileInfo[filesMOD.Length];
                        }
                        else
                        {
                            // In a GetFiles pattern, ? matches at most one character, so this
                            // takes base images such as ABC123_2.jpg.
                            filesBASIS = diDir.GetFiles(listBilderliste[i] + "_?.*");
                            if (m_Einstellungen.bNurHauptbilder == true)
                            {
                                // The letters TTXXyyZZ are matched literally here, not as
                                // wildcards.
                                filesMOD = diDir.GetFiles(listBilderliste[i] + "TTXXyyZZ.*");
                                filesKAT = new FileInfo[filesBASIS.Length + filesMOD.Length];
                            }
                            else
                            {
                                filesMOD = diDir.GetFiles(listBilderliste[i] + "_?_*.*");
                                filesKAT = new FileInfo[filesBASIS.Length + filesMOD.Length];
                            }
                        }
                        // filesKAT is sized to hold the base files followed by the variant files,
                        // so iCount ends at filesKAT.Length.
                        int iCount = 0;
                        if (m_Einstellungen.bNurDefinierteAufloesung == false)
                        {
                            for (int n = 0; n < filesBASIS.Length; n++)
                            {
                                filesKAT[iCount++] = filesBASIS[n];
                            }
                        }
                        for (int n = 0; n < filesMOD.Length; n++)
                        {
                            filesKAT[iCount++] = filesMOD[n];
                        }
                        //--------
                        for (int j = 0; j < filesKAT.Length; j++)
                        {
                            // Only the newest write time is kept. Removing a file alone therefore
                            // never raises lTicksFile.
                            if (filesKAT[j].LastWriteTime.Ticks > lTicksFile)
                                lTicksFile = filesKAT[j].LastWriteTime.Ticks;
                        }
                    }
                    //--------
                    strPath = DBCode.GetBILDER() + strArtNr; //Im übergeordneten Order immer die Masterbilder liegen
                    diDir = new DirectoryInfo(strPath);
                    if (diDir.Exists == true)
                    {
                        // The parent folder's article_anything files count towards the tick in
                        // every mode. They are later queued without a category check.
                        filesBASIS_NEU = diDir.GetFiles(listBilderliste[i] + "_*.*");
                        for (int j = 0; j < filesBASIS_NEU.Length; j++)
                        {
                            if (filesBASIS_NEU[j].LastWriteTime.Ticks > lTicksFile)
                                lTicksFile = filesBASIS_NEU[j].LastWriteTime.Ticks;
                        }
                        if (m_Einstellungen.bNurDefinierteAufloesung == false)
                        {
                            // Plain article.extension files are only considered when the
                            // resolution restriction is off.
                            filesBASIS_ALT = diDir.GetFiles(listBilderliste[i] + ".*");
                            for (int j = 0; j < filesBASIS_ALT.Length; j++)
                            {
                                if (filesBASIS_ALT[j].LastWriteTime.Ticks > lTicksFile)
                                    lTicksFile = filesBASIS_ALT[j].LastWriteTime.Ticks;
                            }
                        }
                    }

                    // Example: a stored TICK of 100 and a newest file at 150 queue every selected
                    // file of the article, each with lTicks 150. A newest file at 100 queues
                    // nothing. The whole set is queued even if only one file changed.
                    if (lTicksFile > lTicksDB)
                    {
                        if (filesBASIS_NEU != null)
                        {
                            for (int j = 0; j < filesBASIS_NEU.Length; j++)
                            {
                                AI_IShopBilder shopBild = new AI_IShopBilder();
                                // All entries of one article share the newest tick rather than
                                // their own file times.
                                shopBild.lTicks = lTicksFile;
                                shopBild.strDatei = filesBASIS_NEU[j].Name;
                                shopBild.strDateiMitPfad = filesBASIS_NEU[j].FullName;
                                shopBild.strIArtNr = listBilderliste[i];
                                shopBild.bStatusOK = true;
                                listFTPBilder.Add(shopBild);
                            }
                        }
                        if (filesKAT != null)
                        {
                            for (int j = 0; j < filesKAT.Length; j++)
                            {
                                string strKat = "X";
                                // The category is the character at index 7 when index 6 holds an
                                // underscore, so ABC123_2_800.jpg gives 2. Other names get X and
                                // are queued only if X is listed. A name shorter than seven
                                // characters makes Substring throw.
                                if (filesKAT[j].Name.Substring(6, 1) == "_")
                                {
                                    strKat = filesKAT[j].Name.Substring(7, 1);
                                }
                                if (m_Einstellungen.listBildKategorien.Contains(strKat) == true)
                                {
                                    AI_IShopBilder shopBild = new AI_IShopBilder();
                                    shopBild.lTicks = lTicksFile;
                                    shopBild.strDatei = filesKAT[j].Name;
                                    shopBild.strDateiMitPfad = filesKAT[j].FullName;
                                    shopBild.strIArtNr = listBilderliste[i];
                                    shopBild.bStatusOK = true;
                                    listFTPBilder.Add(shopBild);
                                }
                            }
                        }
                        // Names without a category part are queued only when 0 is listed, which
                        // matches the default of 0 that GetBilderForXML gives such names.
                        if (filesBASIS_ALT != null && m_Einstellungen.listBildKategorien.Contains("0") == true)
                        {
                            for (int j = 0; j < filesBASIS_ALT.Length; j++)
                            {
                                AI_IShopBilder shopBild = new AI_IShopBilder();
                                shopBild.lTicks = lTicksFile;
                                shopBild.strDatei = filesBASIS_ALT[j].Name;
                                shopBild.strDateiMitPfad = filesBASIS_ALT[j].FullName;
                                shopBild.strIArtNr = listBilderliste[i];
                                shopBild.bStatusOK = true;
                                listFTPBilder.Add(shopBild);
                            }
                        }
                    }
                }
                //--------
                if (dbBilder.isValid())
                    dbBilder.close();
            }

            // iRet is never changed after it is set, so a completed run returns 1.
            return iRet;
        }
        #endregion
        #region         int GetBilderForXML(string strIArtNr, ref List<string> listBilder)
        /// <summary>
        /// Clears listBilder, then fills it with one article's image file names, searched as in
        /// GetFTPBilder but without a tick comparison. Names may be renamed along the way. Always
        /// returns 1.
        /// </summary>
        private int GetBilderForXML(string strIArtNr, ref List<string> listBilder)
        {
            int iRet = 1;
            listBilder.Clear();
            List<string> listBilderAllg = new List<string>();
            //-------- Dateiliste aufbauen
            string strPath = DBCode.GetBILDER(); //Arbeitspfad
            // strIArtNr needs at least three characters.
            string strARTNr = strIArtNr.Substring(0, 3); //Bilder liegen in Ordnern die immer mit den ersten drei Stellen der Artikelbezeichnung anfangen
            //-------- Quelle a = "Im Artikelordner"
            strPath = DBCode.GetBILDER() + strARTNr + "\\" + strIArtNr; //In diesen Ordner liegende Bilder
            FileInfo[] filesBASIS = null; //Bilder normale Auflösung
            FileInfo[] filesKAT = null;
            FileInfo[] filesMOD = null; //Bilder Sonderauflösung 

            DirectoryInfo diDir = new DirectoryInfo(strPath);
            if (diDir.Exists == true)
            {
                //Im Sonderfall "Nur Bilder mit definierten Auflösungen" dürfen nur Bilder mit _?_* exportiert werden
                //Im Sonderfall "Nur Hauptbilder" die Bilder mit "TTXXyyZZ" raussuchen
                if (m_Einstellungen.bNurDefinierteAufloesung == true)
                {
                    filesMOD = diDir.GetFiles(strIArtNr + "_?_*.*");
                    filesKAT = new FileInfo[filesMOD.Length];
                }
                else
                {
                    filesBASIS = diDir.GetFiles(strIArtNr + "_?.*");
                    if (m_Einstellungen.bNurHauptbilder == true)
                    {
                        filesMOD = diDir.GetFiles(strIArtNr + "TTXXyyZZ.*");
                        filesKAT = new FileInfo[filesBASIS.Length + filesMOD.Length];
                    }
                    else
                    {
                        filesMOD = diDir.GetFiles(strIArtNr + "_?_*.*");
                        filesKAT = new FileInfo[filesBASIS.Length + filesMOD.Length];
                    }
                }
                int iCount = 0;
                if (m_Einstellungen.bNurDefinierteAufloesung == false)
                {
                    for (int i = 0; i < filesBASIS.Length; i++)
                    {
                        filesKAT[iCount++] = filesBASIS[i];
                    }
                }
                for (int i = 0; i < filesMOD.Length; i++)
                {
                    filesKAT[iCount++] = filesMOD[i];
                }
            }
            //-------- Quelle b = "Artikelunterordner"
            strPath = DBCode.GetBILDER() + strARTNr; //Im übergeordneten Order immer die Masterbilder liegen
            // Both stay null when the parent folder is missing, and the collection steps below
            // skip them.
            FileInfo[] filesAllgNEU = null;
            FileInfo[] filesAllgALT = null;

            diDir = new DirectoryInfo(strPath);
            if (diDir.Exists == true)
            {
                filesAllgNEU = diDir.GetFiles(strIArtNr + "_*.*");
                if (m_Einstellungen.bNurDefinierteAufloesung == false)
                {
                    filesAllgALT = diDir.GetFiles(strIArtNr + ".*");
                }
            }
            //-------- gefundene Bilder in Array speichern
            if (filesAllgALT != null)
            {
                for (int i = 0; i < filesAllgALT.Length; i++)
                {
                    listBilderAllg.Add(filesAllgALT[i].Name);
                }
            }
            if (filesAllgNEU != null)
            {
                for (int i = 0; i < filesAllgNEU.Length; i++)
                {
                    listBilderAllg.Add(filesAllgNEU[i].Name);
                }
            }
            if (filesKAT != null)
            {
                for (int i = 0; i < filesKAT.Length; i++)
                {
                    listBilderAllg.Add(filesKAT[i].Name);
                }
            }
            //-------- Nachbearbeitung der Bilder-Ordner (Optionen & Aufbereitung der Bildernamen (2. Stellige Bildkategorie)
            //--------
            string strHelp = "";
            // Each name is checked at fixed positions 6 to 8. A name too short for the position
            // being checked makes IndexOf throw.
            for (int y = 0; y < listBilderAllg.Count; y++)
            {
                strHelp = listBilderAllg[y];
                bool bKat1Geloescht = false;

                // Drops names with an O at index 6, and names with an underscore at 6 and an O at
                // 8.
                if (strHelp.IndexOf('O', 6, 1) != 6)
                {
                    if (strHelp.IndexOf('_', 6, 1) != 6 || strHelp.IndexOf('O', 8, 1) != 8)
                    {
                        // Names without an underscore at index 6, such as ABC123.jpg, fall into
                        // category 0.
                        string strAuslesen = "0";
                        if (strHelp.Substring(6, 1) == "_")
                        {
                            strAuslesen = strHelp.Substring(7, 1);
                        }

                        //Wenn Bildkategorie mit in der Liste vorhanden ist
                        if (m_Einstellungen.listBildKategorien.Contains(strAuslesen) == true)
                        {
                            // Renaming only happens when category 0 is not listed. Otherwise names
                            // stay as found, apart from the optional two-digit step.
                            if (m_Einstellungen.listBildKategorien.Contains("0") == false)
                            {
                                // This is the resolution-variant form, for example
                                // ABC123_1_800.jpg.
                                if (strHelp.IndexOf('_', 6, 1) == 6 && strHelp.IndexOf('_', 8, 1) == 8)
                                {
                                    if (m_Einstellungen.bCSVExportSchroeder == true || m_Einstellungen.bKompBildKatModus == true)
                                    {
                                        //Bildkategorie löschen
                                        if (strHelp.IndexOf('1', 7, 1) == 7)
                                        {
                                            // Example: ABC123_1_800.jpg becomes ABC123_800.jpg.
                                            // bKat1Geloescht stops the two-digit step below from
                                            // inserting a 0 into the shortened name.
                                            strHelp = strHelp.Remove(7, 2);
                                            bKat1Geloescht = true;
                                        }
                                        //Bildkategorie 2-9 -> 1-8
                                        else
                                        {
                                            // Example: ABC123_3_800.jpg becomes ABC123_2_800.jpg.
                                            // A non-digit at index 7 makes Convert.ToInt32 throw,
                                            // and 0 is left unchanged.
                                            int iKat = Convert.ToInt32(strHelp.Substring(7, 1));
                                            if (iKat >= 2 && iKat <= 9)
                                            {
                                                iKat--;
                                                strHelp = strHelp.Remove(7, 1);
                                                strHelp = strHelp.Insert(7, iKat.ToString());
                                            }
                                        }
                                    }
                                    
                                }
                                else
                                {
                                    // Outside the variant form, only the base form
                                    // article_X.extension continues. Any other name is dropped
                                    // from the list.
                                    if (strHelp.IndexOf('_', 6, 1) != 6 || strHelp.IndexOf('.', 8, 1) != 8)
                                        continue;
                                    if (m_Einstellungen.bCSVExportSchroeder == true || m_Einstellungen.bKompBildKatModus == true)
                                    {
                                        //Bildkategorie löschen
                                        if (strHelp.IndexOf('1', 7, 1) == 7)
                                        {
                                            // Example: ABC123_1.jpg becomes ABC123.jpg, because
                                            // removing from index 6 takes the underscore along
                                            // with the category.
                                            strHelp = strHelp.Remove(6, 2);
                                        }
                                        //Bildkategorie 2-9 -> 1-8
                                        else
                                        {
                                            // Example: ABC123_4.jpg becomes ABC123_3.jpg.
                                            int iKat = Convert.ToInt32(strHelp.Substring(7, 1));
                                            if (iKat >= 2 && iKat <= 9)
                                            {
                                                iKat--;
                                                strHelp = strHelp.Remove(7, 1);
                                                strHelp = strHelp.Insert(7, iKat.ToString());
                                            }
                                        }
                                    }
                                    
                                }
                            }

                            // Pads a one-digit category, so ABC123_2.jpg becomes ABC123_02.jpg and
                            // ABC123_2_800.jpg becomes ABC123_02_800.jpg. It runs after any
                            // renumbering, so it pads the shifted value.
                            if (m_Einstellungen.bBildKat2Stellig == true && bKat1Geloescht == false)
                            {
                                if (strHelp.IndexOf('_', 6, 1) == 6 && strHelp.IndexOf('.', 8, 1) == 8)
                                {
                                    strHelp = strHelp.Insert(7, "0");
                                }
                                else if (strHelp.IndexOf('_', 6, 1) == 6 && strHelp.IndexOf('_', 8, 1) == 8)
                                {
                                    strHelp = strHelp.Insert(7, "0");
                                }
                            }

                            // Only names whose category is listed reach this point.
                            listBilder.Add (strHelp);
                        }

                    }
                }
            }
            if (listBilder.Count > 0)
            {
                // Sorted with the default string comparer, so callers get the same order whichever
                // folder a name came from.
                listBilder.Sort();
            }

            // iRet is never changed, so this method always reports 1.
            return iRet;
        }
        #endregion
    }
}
