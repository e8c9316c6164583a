/*
 * Three maintenance routines work on the dBase tables in the folder given by
 * TaldeVik.DBCode.GetDBF(). cyvimex_WG4 puts a leading "0" in front of stored goods-group and
 * article-number fields across a fixed set of tables, then changes the number settings in
 * ARTIKNR.MEM and SYSTEM.MEM. cyvimex_ImportWGTextil and cyvimex_ImportCustProps read sheet
 * "Tabelle1" of an .xlsx file the user picks, collect and check all rows first, and write to the
 * tables only when no error text was gathered. Every routine that writes copies each affected file
 * into a new timestamped BACKUP subfolder, to ALT before the change and to NEU after it.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using MiroRo.Basisdaten;
using MiroRo.Misc;
using HISForm.Tools;
using Microsoft.VisualBasic.FileIO;

namespace HISMaintenance
{   
    public static partial class Sonderprogramme
    {
        /// <summary>
        /// Sonderprogramm 'cyvimex_WG4', zur Umstellung von 3- auf 4-stellige Warengruppen
        /// </summary>
        public static int cyvimex_WG4()
        {
            // Result is 0 after a full run and -1 when a table could not be opened or selected; no
            // other value is returned.
            int m_retVal = 0;

            int groscntalt, groscntneu, hilfcnt;
            string bckpPath;
            AI_WaitForm winfo;
            SortedList<string, List<string>> dateiFeldListe;
            string dName = "";
            int dCnt = 0;

            using (AI_Einstellungen ai_Ei = new AI_Einstellungen())
            {
                ai_Ei.getLenWarenGrpNr();
                ai_Ei.getISWargrpLen();
                ai_Ei.getArtikelLen();
            }

            // Backups go to BACKUP below the database folder, in a subfolder named with the start
            // time to the second. ALT receives the tables and memo files before the change and NEU
            // the same files afterwards, each with a MEMO subfolder for ARTIKNR.MEM and
            // SYSTEM.MEM.
            bckpPath = TaldeVik.DBCode.GetDBF() + "BACKUP";
            if (Directory.Exists(bckpPath) == false)
            {
                Directory.CreateDirectory(bckpPath);
            }
            bckpPath = bckpPath + "\\Wartung_WG_3_auf_4_" + DateTime.Now.ToString("yyyyMMdd_HHmmss");
            if (Directory.Exists(bckpPath) == false)
            {
                Directory.CreateDirectory(bckpPath);
            }
            if (Directory.Exists(bckpPath + "\\ALT") == false)
            {
                Directory.CreateDirectory(bckpPath + "\\ALT");
            }
            if (Directory.Exists(bckpPath + "\\ALT\\MEMO") == false)
            {
                Directory.CreateDirectory(bckpPath + "\\ALT\\MEMO");
            }
            if (Directory.Exists(bckpPath + "\\NEU") == false)
            {
                Directory.CreateDirectory(bckpPath + "\\NEU");
            }
            if (Directory.Exists(bckpPath + "\\NEU\\MEMO") == false)
            {
                Directory.CreateDirectory(bckpPath + "\\NEU\\MEMO");
            }

            // The progress window stays open for the whole table loop and cannot be closed with
            // Escape. The loop runs on the UI thread, so the explicit Refresh calls are what
            // repaint it.
            winfo = new AI_WaitForm();
            winfo.NoEscape = true;
            winfo.Text = string.Format("cyvimex WG 3 auf 4 Stellen");
            winfo.m_ProgressBar.Style = ProgressBarStyle.Continuous;
            winfo.m_LbText.Text = "";
            winfo.Show();
            winfo.m_ProgressBar.Value = winfo.m_ProgressBar.Minimum;
            winfo.Refresh();

            // Maps each table name to the fields that get the leading zero. Because this is a
            // SortedList, the loop below visits the tables in sorted key order, not in the order
            // they are added here.
            dateiFeldListe = new SortedList<string, List<string>>();
            List<string> dateiReihenfolge = new List<string>();

            // ARTIKEL is the only table where two fields are changed per record, the article
            // number and the goods group. The RED_ and VSP_ tables change only ARTIKEL_NR, and
            // WFILTER and FILTELEM change only ATTRIBUT.
            dName = "ARTIKEL";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("ARTIKEL_NR");
            dateiFeldListe[dName].Add("WARGRP");
            dateiReihenfolge.Add(dName);

            dName = "WARGRP1";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("NUMMER");
            dateiReihenfolge.Add(dName);

            dName = "EAS2WG";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("WG");
            dateiReihenfolge.Add(dName);

            dName = "ISHOPART";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("WARGRP");

            dName = "ISHOPWRP";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("NUMMER");
            dateiReihenfolge.Add(dName);

            dName = "ISHOPW2H";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("NUMMER");
            dateiFeldListe[dName].Add("HISNUMMER");
            dateiReihenfolge.Add(dName);

            dName = "ISHOPW2K";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("NUMMER");
            dateiReihenfolge.Add(dName);

            dName = "OR_WGRP";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("WGRPNR");

            dName = "WG2CUST";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("NUMMER");
            dateiReihenfolge.Add(dName);

            dName = "UA_UMS";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("WARGRP");
            dateiReihenfolge.Add(dName);

            dName = "WG_MONAT";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("NUMMER");
            dateiReihenfolge.Add(dName);

            dName = "WG_SAIS";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("NUMMER");
            dateiReihenfolge.Add(dName);

            dName = "WFILTER";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("ATTRIBUT");

            dName = "FILTELEM";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("ATTRIBUT");

            dName = "RED_MERK";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("ARTIKEL_NR");
            dateiReihenfolge.Add(dName);

            dName = "RED_POS";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("ARTIKEL_NR");

            dName = "VSP_BEST";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("ARTIKEL_NR");

            dName = "VSP_GUTS";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("ARTIKEL_NR");

            dName = "VSP_LIEF";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("ARTIKEL_NR");

            dName = "VSP_RECH";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("ARTIKEL_NR");

            dName = "VSP_RUST";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("ARTIKEL_NR");

            dName = "VSP_STOR";
            dateiFeldListe.Add(dName, new List<string>());
            dateiFeldListe[dName].Add("ARTIKEL_NR");

            dCnt = 0;
            foreach (System.Collections.Generic.KeyValuePair<string, List<string>> dateiFeld in dateiFeldListe)
            {
                // A table without a DBF file is skipped without notice, so it gets no backup and
                // no change.
                if (File.Exists(TaldeVik.DBCode.GetDBF() + dateiFeld.Key + ".DBF") == true)
                {
                    // The untouched copy goes to ALT before the table is opened, so even a table
                    // that then fails to open has its ALT copy.
                    File.Copy(TaldeVik.DBCode.GetDBF() + dateiFeld.Key + ".DBF", bckpPath + "\\ALT\\" + dateiFeld.Key + ".DBF");
                    dCnt++;

                    TaldeVik.DBDatei db1 = new TaldeVik.DBDatei(dateiFeld.Key);
                    using (db1)
                    {
                        // Both isValid and select must succeed. The && means select is only called
                        // on a valid table.
                        if ((db1.isValid() == true) && (db1.select() == (int)TaldeVik.DBCode.__r4success))
                        {
                            // dCnt counts only tables whose file exists, while the total is all 22
                            // entries. If four files are missing, the last label reads "Datei
                            // 18/22".
                            winfo.m_LbText.Text = string.Format("Datei {0}/{1}: {2}", dCnt, dateiFeldListe.Count, dateiFeld.Key);
                            groscntalt = db1.recCount();
                            // Progress step: for 12000 records, 12000 / 5000 = 2 in integer
                            // division, and times 10 gives 20, so the bar moves every 20th record.
                            // Below 5000 records the division yields 0, and Math.Max keeps the
                            // step at 1, which also keeps the modulo below from dividing by zero.
                            hilfcnt = Math.Max(1, groscntalt / 5000 * 10);
                            groscntneu = 0;

                            winfo.setRange(groscntneu, groscntalt, 1);
                            winfo.m_ProgressBar.Value = winfo.m_ProgressBar.Minimum;
                            db1.top();
                            // Only the first record is checked for the deleted flag here. After
                            // that, the loop advances with HISSkip after every record.
                            if (db1.deleted() == true)
                            {
                                db1.HISSkip();
                            }

                            while (db1.eof() == false)
                            {
                                groscntneu++;
                                // The bar is redrawn on the first record, on every record of
                                // tables under 1000 records, and otherwise on each multiple of the
                                // step.
                                if ((groscntneu == 1) || (groscntalt < 1000) || ((groscntneu % hilfcnt) == 0))
                                {
                                    winfo.m_ProgressBar.Value = groscntneu;
                                    winfo.Refresh();
                                }


                                // In WFILTER and FILTELEM only records with INFOTYP "102" are
                                // changed and the rest are stepped over. HISSkip must come before
                                // continue, or the loop would stay on the same record.
                                if ((dateiFeld.Key == "WFILTER") || (dateiFeld.Key == "FILTELEM"))
                                {
                                    if (db1.GetStr("INFOTYP") != "102")
                                    {
                                        db1.HISSkip();
                                        continue;
                                    }
                                }


                                // A record that cannot be locked is left unchanged, and the loop
                                // moves on without a report.
                                if (db1.HISLock() == true)
                                {
                                    foreach (string feldName in dateiFeld.Value)
                                    {
                                        // Blank fields stay blank. A filled field is rewritten as
                                        // "0" followed by the GetStr value, so WARGRP "123"
                                        // becomes "0123".
                                        if (db1.GetTrim(feldName) != string.Empty)
                                        {
                                            db1.Put(feldName, "0" + db1.GetStr(feldName));
                                        }
                                    }
                                    db1.unlock();
                                }
                                db1.HISSkip();
                            }
                        }
                        else
                        {
                            m_retVal = -1;
                            // Any table that cannot be opened sets -1, shows this message and ends
                            // the run before the remaining tables and the memo settings.
                            MessageBox.Show("Mindestens eine der benötigten Datenbanken (ARTIKEL, ARTI_ART) konnte nicht geöffnet werden. Funktion wird abgebrochen!");
                            winfo.Close();
                            winfo.Dispose();
                            // Tables handled before this one stay converted, with their ALT and
                            // NEU copies in place. The failing table has only its ALT copy.
                            return m_retVal;
                        }
                        if (db1.isValid() == true)
                        {
                            db1.close();
                        }

                        // After the edit pass the table is closed and reopened exclusively to
                        // rebuild its indexes. If the exclusive open fails, no reindex takes place
                        // and the routine continues with the next table.
                        if (db1.OpenDatei(dateiFeld.Key, TaldeVik.DBDatei.EXCLUSIVE) == (int)TaldeVik.DBCode.__r4success)
                        {
                            db1.Reindex();
                            db1.close();
                        }
                    }
                    // The NEU copy is taken after the table is closed again, so it holds the
                    // converted file.
                    File.Copy(TaldeVik.DBCode.GetDBF() + dateiFeld.Key + ".DBF", bckpPath + "\\NEU\\" + dateiFeld.Key + ".DBF");
                }
            }
            winfo.Close();
            winfo.Dispose();

            // This runs only after every existing table opened. The memo files are backed up,
            // changed and backed up again in that order. A_GESLEN becomes 11, A_LEN1 becomes 4,
            // and A_MASKE becomes 9999-99-99999, whose digit groups 4 + 2 + 5 also add up to 11.
            // P_ISWARGRP in SYSTEM.MEM becomes 4.
            File.Copy(TaldeVik.DBCode.GetMEMO() + "ARTIKNR.MEM", bckpPath + "\\ALT\\MEMO\\ARTIKNR.MEM");
            File.Copy(TaldeVik.DBCode.GetMEMO() + "SYSTEM.MEM", bckpPath + "\\ALT\\MEMO\\SYSTEM.MEM");
            TaldeVik.DBMem.SetMemInt("ARTIKNR.MEM", "A_GESLEN", 11);
            TaldeVik.DBMem.SetMemInt("ARTIKNR.MEM", "A_LEN1", 4);
            TaldeVik.DBMem.SetMemStr("ARTIKNR.MEM", "A_MASKE", "9999-99-99999", true);
            TaldeVik.DBMem.SetMemInt("SYSTEM.MEM", "P_ISWARGRP", 4);
            File.Copy(TaldeVik.DBCode.GetMEMO() + "ARTIKNR.MEM", bckpPath + "\\NEU\\MEMO\\ARTIKNR.MEM");
            File.Copy(TaldeVik.DBCode.GetMEMO() + "SYSTEM.MEM", bckpPath + "\\NEU\\MEMO\\SYSTEM.MEM");

            MessageBox.Show("Funktion \"Umstellung auf 4-stlg Warengruppen\" beendet!");

            return m_retVal;
        }

        /// <summary>
        /// Sonderprogramm 'cyvimex_ImportWGTextil', zum Import der Textilwarengruppen (3-stellig)
        /// </summary>
        public static void cyvimex_ImportWGTextil()
        {
            // Variablen mit definierten Werten
            string seitenname = "Tabelle1";     // Name der Seite mit den Informationen
            // Number and text columns overlap. Column 2 holds the level-1 text and the level-2
            // number, column 3 the level-2 text and the level-3 number, and so on, so a row's
            // level shows in which column its number stands.
            int ZG1_Nr = 1;     // Spaltenposition WGR Nr       Oberkategorie
            int ZG1_Text = 2;     // Spaltenposition WGR Text
            int ZG2_Nr = 2;     // Spaltenposition WGR Nr       Kategorie
            int ZG2_Text = 3;     // Spaltenposition WGR Text
            int ZG3_Nr = 3;     // Spaltenposition WGR Nr       Sub-Kategorie
            int ZG3_Text = 4;     // Spaltenposition WGR Text
            int ZG4_Nr = 4;     // Spaltenposition WGR Nr       Sub-Sub-Kategorie
            int ZG4_Text = 5;     // Spaltenposition WGR Text

            int maxZeile = 2500;
            // Placed between the level texts when the full name of a group is built.
            string Ebenentrenner = " ";
            string fehlerberichte = "";

            // nameListe maps each group number to its composed name, and oberKatListe maps the
            // same number to its parent number. Both gain a key at the same point, so every key of
            // nameListe is present in oberKatListe for the write loop below.
            SortedList<string, string> nameListe = new System.Collections.Generic.SortedList<string, string>();
            SortedList<string, string> oberKatListe = new SortedList<string, string>();

            // Excelhandling initialisieren
            MiroRo.Misc.AI_ExcelSSG excelWB = null;
            if (excelWB == null)
            {
                excelWB = new MiroRo.Misc.AI_ExcelSSG(false);
            }
            else
            {
                excelWB.reset();
            }

            // The current directory is saved and restored because the file dialog may change it
            // while the user browses.
            string currFolder = Environment.CurrentDirectory;
            string filePath = "";

            OpenFileDialog odlg = new OpenFileDialog();
            odlg.Filter = "xlsx-Datei (*.xlsx)|*.xlsx";

            if (odlg.ShowDialog() == DialogResult.OK)
            {
                filePath = odlg.FileName;
            }

            Environment.CurrentDirectory = currFolder;

            // Cancelling the dialog leaves filePath empty, and the routine ends without opening or
            // writing anything.
            if (filePath == string.Empty)
            {
                return;
            }

            excelWB.openFile(filePath, "", false);
            excelWB.getWorksheets();

            // Without the sheet, the workbook is closed and nothing is written.
            if (excelWB.findWorksheetByName(seitenname) == false)
            {
                MessageBox.Show("Seite \"" + seitenname + "\" nicht vorhanden", "FEHLER");
                excelWB.closeFile(true);
                return;
            }
            else
            {
                // These keep the number and text last seen on each level and carry over from row
                // to row, so a deeper row is attached to the nearest group above it in the sheet.
                // Level 4 keeps no number because nothing hangs below it.
                string Zg1_wgrNr = "";
                string Zg1_wgrTxt = "";
                string Zg2_wgrNr = "";
                string Zg2_wgrTxt = "";
                string Zg3_wgrNr = "";
                string Zg3_wgrTxt = "";
                string Zg4_wgrTxt = "";

                string dName = "";
                string dOberName = "";
                string hnr1 = "";
                string hnr2 = "";
                string hnr3 = "";
                string hnr4 = "";
                string ident1 = "";
                string ident2 = "";
                string ident3 = "";
                string ident4 = "";
                // Row 1 is read too, so a heading row is only ignored if none of its number cells
                // passes cyvimex_ImportWG_IstWGNummer. maxZeile is exclusive, so rows 1 to 2499
                // are read.
                for (int zg = 1; zg < maxZeile; zg++)
                {
                    int lastEbene = 0;
                    dName = "";
                    dOberName = "";
                    excelWB.getCellValue(zg, ZG1_Nr, ref hnr1);
                    excelWB.getCellValue(zg, ZG1_Text, ref ident1);
                    excelWB.getCellValue(zg, ZG2_Nr, ref hnr2);
                    excelWB.getCellValue(zg, ZG2_Text, ref ident2);
                    excelWB.getCellValue(zg, ZG3_Nr, ref hnr3);
                    excelWB.getCellValue(zg, ZG3_Text, ref ident3);
                    excelWB.getCellValue(zg, ZG4_Nr, ref hnr4);
                    excelWB.getCellValue(zg, ZG4_Text, ref ident4);

                    // The first of the four number cells, checked left to right, that passes
                    // cyvimex_ImportWG_IstWGNummer sets the row's level. A row where none passes
                    // is ignored.
                    if ((hnr1 != string.Empty) && (cyvimex_ImportWG_IstWGNummer(hnr1) == true))
                    {
                        lastEbene = 1;
                        Zg1_wgrNr = hnr1;
                        Zg1_wgrTxt = ident1;
                        dName = hnr1;
                        dOberName = "";
                    }
                    else if ((hnr2 != string.Empty) && (cyvimex_ImportWG_IstWGNummer(hnr2) == true))
                    {
                        lastEbene = 2;
                        Zg2_wgrNr = hnr2;
                        Zg2_wgrTxt = ident2;
                        dName = hnr2;
                        dOberName = Zg1_wgrNr;
                    }
                    else if ((hnr3 != string.Empty) && (cyvimex_ImportWG_IstWGNummer(hnr3) == true))
                    {
                        lastEbene = 3;
                        Zg3_wgrNr = hnr3;
                        Zg3_wgrTxt = ident3;
                        dName = hnr3;
                        dOberName = Zg2_wgrNr;
                    }
                    else if ((hnr4 != string.Empty) && (cyvimex_ImportWG_IstWGNummer(hnr4) == true))
                    {
                        lastEbene = 4;
                        Zg4_wgrTxt = ident4;
                        dName = hnr4;
                        dOberName = Zg3_wgrNr;
                    }

                    // Starting a group on one level clears the remembered values of all deeper
                    // levels, so a later row cannot take a parent or name part from an earlier
                    // branch. A level-3 row directly after a new level-1 row gets an empty parent.
                    if (lastEbene != 0)
                    {
                        for (int xi = lastEbene + 1; xi <= 4; xi++)
                        {
                            switch (xi)
                            {
                                case 1:     // WARENGRUPPE
                                    break;
                                case 2:     // KATEGORIE
                                    Zg2_wgrNr = "";
                                    Zg2_wgrTxt = "";
                                    break;
                                case 3:     // SUBKATEGORIE 1
                                    Zg3_wgrNr = "";
                                    Zg3_wgrTxt = "";
                                    break;
                                case 4:     // SUBKATEGORIE 2
                                    Zg4_wgrTxt = "";
                                    break;
                                default:
                                    break;
                            }
                        }

                        // The name joins the texts of level 1 down to the row's level, each
                        // followed by a separator that TrimEnd removes at the end. A level-3 row
                        // "Hemden" below "Herren" and "Oberteile" becomes "Herren Oberteile
                        // Hemden".
                        string dValue = "";
                        for (int xi = 1; xi <= lastEbene; xi++, dValue += Ebenentrenner)
                        {
                            switch (xi)
                            {
                                case 1:     // HAUPTKATEGORIE
                                    dValue += Zg1_wgrTxt;
                                    break;
                                case 2:     // KATEGORIE
                                    dValue += Zg2_wgrTxt;
                                    break;
                                case 3:     // SUBKATEGORIE 1
                                    dValue += Zg3_wgrTxt;
                                    break;
                                case 4:     // SUBKATEGORIE 2
                                    dValue += Zg4_wgrTxt;
                                    break;
                                default:
                                    break;
                            }
                        }
                        dValue = dValue.TrimEnd();

                        // A number seen again is accepted only if its name and parent match the
                        // first occurrence, which stays in the lists. Any difference is added to
                        // fehlerberichte, and because any report blocks the import, nothing is
                        // written at all.
                        if (nameListe.ContainsKey(dName) == false)
                        {
                            nameListe.Add(dName, dValue);
                        }
                        else if (nameListe[dName] != dValue)
                        {
                            fehlerberichte = fehlerberichte + dName + " Name" + dValue + " / " + nameListe[dName] + "\r\n";
                        }

                        if (oberKatListe.ContainsKey(dName) == false)
                        {
                            oberKatListe.Add(dName, dOberName);
                        }
                        else if (oberKatListe[dName] != dOberName)
                        {
                            fehlerberichte = fehlerberichte + dName + " Oberkategorie " + dOberName + " / " + oberKatListe[dName] + "\r\n";
                        }
                    }
                }
            }
            // The workbook is closed before anything is written, whether or not errors were found.
            excelWB.closeFile(true);

            // Only a sheet without conflicts leads to a backup folder and to writing.
            if (fehlerberichte == string.Empty)
            {
                string bckpPath = TaldeVik.DBCode.GetDBF() + "BACKUP";
                if (Directory.Exists(bckpPath) == false)
                {
                    Directory.CreateDirectory(bckpPath);
                }
                bckpPath = bckpPath + "\\Import_WG_Textil_" + DateTime.Now.ToString("yyyyMMdd_HHmmss");
                if (Directory.Exists(bckpPath) == false)
                {
                    Directory.CreateDirectory(bckpPath);
                }
                if (Directory.Exists(bckpPath + "\\ALT") == false)
                {
                    Directory.CreateDirectory(bckpPath + "\\ALT");
                }
                if (Directory.Exists(bckpPath + "\\NEU") == false)
                {
                    Directory.CreateDirectory(bckpPath + "\\NEU");
                }

                // Every collected group, whatever its level, is written into each of these six
                // tables.
                List<string> importDateien = new System.Collections.Generic.List<string>();
                importDateien.Add("WARGRP1");
                importDateien.Add("ISHOPWRP");
                importDateien.Add("ISHOPW2H");
                importDateien.Add("ISHOPKAT");
                importDateien.Add("ISHOPK2S");
                importDateien.Add("ISHOPW2K");

                // feldnr, feldnr2 and feldnr3 name the fields that take the group number in the
                // current table, so every number field gets the same value. feldobkat takes the
                // parent number, feldname the composed name, and feldnrshop and feldspr the shop
                // and language values. An empty field name skips that Put for the table.
                string feldnr, feldnr2, feldnr3, feldobkat, feldname, feldnrshop, feldspr;
                // Shop number and language are the same constants for every record written.
                string shopNr = "003";
                string sprache = "00";

                foreach (string impDate in importDateien)
                {
                    // There is no existence check before this copy, and File.Copy throws
                    // FileNotFoundException if a table file is absent.
                    File.Copy(TaldeVik.DBCode.GetDBF() + impDate + ".DBF", bckpPath + "\\ALT\\" + impDate + ".DBF");

                    TaldeVik.DBDatei dBase = new TaldeVik.DBDatei(impDate);
                    using (dBase)
                    {
                        feldnr = "";
                        feldnr2 = "";
                        feldnr3 = "";
                        feldobkat = "";
                        feldname = "";
                        feldnrshop = "";
                        feldspr = "";
                        switch (impDate)
                        {
                            case "WARGRP1":
                                feldnr = "NUMMER";
                                feldname = "TEXT";
                                break;
                            case "ISHOPWRP":
                                feldnr2 = "NUMMER";
                                feldname = "TEXT";
                                feldspr = "SPRACHE";
                                break;
                            case "ISHOPW2H":
                                feldnr = "HISNUMMER";
                                feldnr2 = "NUMMER";
                                break;
                            case "ISHOPKAT":
                                feldnr3 = "NUMMER";
                                feldobkat = "OBER_KATNR";
                                feldname = "TEXT";
                                feldspr = "SPRACHE";
                                break;
                            case "ISHOPK2S":
                                feldnr3 = "KATEGORIE";
                                feldnrshop = "ISHOPNR";
                                break;
                            case "ISHOPW2K":
                                feldnr2 = "NUMMER";
                                feldnr3 = "KATEGORIE";
                                feldnrshop = "ISHOPNR";
                                break;
                        }

                        // If the table cannot be selected, no records are appended. The file is
                        // still copied to NEU, and the finish message still appears.
                        if ((dBase.isValid() == true) && (dBase.select(impDate) == (int)TaldeVik.DBCode.__r4success))
                        {
                            // Records are appended in sorted key order of nameListe, without
                            // looking up records already in the table.
                            foreach (System.Collections.Generic.KeyValuePair<string, string> dWGR3 in nameListe)
                            {
                                string kat3 = dWGR3.Key;
                                string kat3Name = dWGR3.Value;

                                dBase.NeuAppend();
                                dBase.HISLock();
                                if (feldnr != string.Empty)
                                {
                                    dBase.Put(feldnr, kat3);
                                }
                                if (feldnr2 != string.Empty)
                                {
                                    dBase.Put(feldnr2, kat3);
                                }
                                if (feldnr3 != string.Empty)
                                {
                                    dBase.Put(feldnr3, kat3);
                                }
                                if (feldobkat != string.Empty)
                                {
                                    // kat3 is always a key here, because both lists were filled
                                    // under the same keys. For a level-1 group the parent is an
                                    // empty string.
                                    dBase.Put(feldobkat, oberKatListe[kat3]);
                                }
                                if (feldname != string.Empty)
                                {
                                    dBase.Put(feldname, kat3Name);
                                }
                                if (feldnrshop != string.Empty)
                                {
                                    dBase.Put(feldnrshop, shopNr);
                                }
                                if (feldspr != string.Empty)
                                {
                                    dBase.Put(feldspr, sprache);
                                }
                                dBase.unlock();
                            }
                        }
                        if (dBase.isValid() == true)
                        {
                            dBase.close();
                        }
                    }
                    File.Copy(TaldeVik.DBCode.GetDBF() + impDate + ".DBF", bckpPath + "\\NEU\\" + impDate + ".DBF");
                }

                MessageBox.Show("Funktion \"Import Warengruppen Textil\" beendet!");
            }
            else
            {
                // When there is any report, nothing is backed up or written. The message lists
                // each conflicting number with the new value and the first-seen value.
                MessageBox.Show(fehlerberichte);
            }
        }
        
        /// <summary>
        /// Sonderprogramm 'cyvimex_ImportCustProps', zum Import der kundespezifischen Warenmerkmale
        /// </summary>
        public static void cyvimex_ImportCustProps()
        {
            // Variablen mit definierten Werten
            string seitenname = "Tabelle1";     // Name der Seite mit den Informationen
            string fehlerberichte = "";

            // Rows that pass the checks are collected here first. Writing starts only after the
            // whole sheet is read and no error was reported.
            List<Cyvimex_CustProp> custPropListe = new List<Cyvimex_CustProp>();

            // Excelhandling initialisieren
            MiroRo.Misc.AI_ExcelSSG excelWB = null;
            if (excelWB == null)
            {
                excelWB = new MiroRo.Misc.AI_ExcelSSG(false);
            }
            else
            {
                excelWB.reset();
            }

            string currFolder = Environment.CurrentDirectory;
            string filePath = "";

            OpenFileDialog odlg = new OpenFileDialog();
            odlg.Filter = "xlsx-Datei (*.xlsx)|*.xlsx";

            if (odlg.ShowDialog() == DialogResult.OK)
            {
                filePath = odlg.FileName;
            }

            Environment.CurrentDirectory = currFolder;

            if (filePath == string.Empty)
            {
                return;
            }

            excelWB.openFile(filePath, "", false);
            excelWB.getWorksheets();

            if (excelWB.findWorksheetByName(seitenname) == false)
            {
                MessageBox.Show("Seite \"" + seitenname + "\" nicht vorhanden", "FEHLER");
                excelWB.closeFile(true);
                return;
            }
            else
            {
                // Only groups that are exactly four characters after trimming, parse to 1000..9999
                // and have a non-blank text are kept, each once. "0123" has four characters but
                // parses to 123 and is left out. Groups named in the sheet but missing here are
                // dropped without a report.
                List<string> valWargrps = new List<string>();
                foreach (AI_Warengruppe attr in MiroRo.Basisdaten.AI_Warengruppe.getObjList())
                {
                    string wgNr = attr.getNummer().Trim();
                    int wgNr2;
                    if ((wgNr.Length == 4) && (int.TryParse(wgNr, out wgNr2) == true)
                        && (wgNr2 >= 1000) && (wgNr2 <= 9999) 
                        && (attr.getText().Trim() != string.Empty) && (valWargrps.Contains(wgNr) == false))
                    {
                        valWargrps.Add(wgNr);
                    }
                }

                // Column positions come from findDatacolumn with these names, and data is read
                // from row 2 to row 1000 inclusive.
                int spAntDefName = excelWB.findDatacolumn("Name");
                int spAntDefKurzname = excelWB.findDatacolumn("Kurzname");
                int spListe = excelWB.findDatacolumn("Liste");
                int spWG = excelWB.findDatacolumn("Warengruppen");
                int spAntWert = excelWB.findDatacolumn("Werte");

                string zQaName = "";
                string zKurzname = "";
                List<string> propWGArr = new List<string>();
                List<string> propWertListe = new List<string>();
                List<string> propWertListeUC = new List<string>();
                List<string> valAntDefName = new List<string>();
                List<string> valAntDefKurzname = new List<string>();

                int maxZeile = 1000;
                for (int zg = 2; zg <= maxZeile; zg++)
                {
                    excelWB.getCellValue(zg, spAntDefName, ref zQaName);
                    excelWB.getCellValue(zg, spAntDefKurzname, ref zKurzname);

                    // Rows with an empty name cell are skipped without a report. Names are
                    // compared upper-cased and trimmed, so "Farbe" and " FARBE" count as the same,
                    // and the later row is reported and skipped.
                    if(zQaName == string.Empty)
                    {
                        continue;
                    }
                    else if (valAntDefName.Contains(zQaName.ToUpper().Trim()) == true)
                    {
                        fehlerberichte = fehlerberichte + zg + ";" + zQaName + ";Doppelter Name\r\n";
                        continue;
                    }
                    else
                    {
                        valAntDefName.Add(zQaName.ToUpper().Trim());
                    }

                    if (valAntDefKurzname.Contains(zKurzname.ToUpper().Trim()) == true)
                    {
                        fehlerberichte = fehlerberichte + zg + ";" + zQaName + ";Doppelter Kurzname:\"" + zKurzname + "\"\r\n";
                        continue;
                    }

                    valAntDefKurzname.Add(zQaName.ToUpper().Trim());

                    // propWGArr and propWertListe are created anew for each row because they are
                    // handed to the Cyvimex_CustProp below and must not be shared between rows.
                    // propWertListeUC only serves the duplicate check and can be cleared instead.
                    string zListe = "";
                    string zWarengrps = "";
                    propWGArr = new List<string>();
                    string zWerte = "";
                    propWertListe = new List<string>();
                    propWertListeUC.Clear();
                    valAntDefName.Add(zQaName.ToUpper().Trim());

                    excelWB.getCellValue(zg, spListe, ref zListe);
                    zListe = zListe.ToUpper().Trim();
                    excelWB.getCellValue(zg, spWG, ref zWarengrps);
                    zWarengrps = zWarengrps.Trim();
                    excelWB.getCellValue(zg, spAntWert, ref zWerte);
                    zWerte = zWerte.Trim();

                    // After upper-casing, Liste must be J or N, so "j" is accepted. J requires at
                    // least one entry in Werte and N requires Werte to be empty. A row failing
                    // either rule is reported and not collected.
                    if ((zListe != "J") && (zListe != "N"))
                    {
                        fehlerberichte = fehlerberichte + zg + ";" + zQaName + ";Fehler in Spalte \"Liste\"\r\n";
                    }
                    else if (((zListe == "J") && (zWerte == string.Empty)) ||
                        ((zListe == "N") && (zWerte != string.Empty)))
                    {
                        fehlerberichte = fehlerberichte + zg + ";" + zQaName + ";Fehler in Spalte \"Liste\" bzw \"Werte\"\r\n";
                    }
                    else
                    {
                        // Entries are split by ";", and each is a single number or a range written
                        // with a hyphen or an en dash. Both ends must lie in 1000..9999 with the
                        // start not above the end. "1000-1003;2005" asks for 1000, 1001, 1002,
                        // 1003 and 2005, and only those found in valWargrps are kept. A bad entry
                        // is reported while the row is still collected, and the report stops the
                        // import anyway.
                        foreach (string zwgrSplit in (zWarengrps.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries)))
                        {
                            int zwgr1 = 0;
                            int zwgr2 = 0;
                            bool zOk = true;
                            // The split is made at the first dash. "1000-1003-5" leaves "1003-5"
                            // on the right, which fails TryParse, so the entry is reported.
                            if (zwgrSplit.Contains("-") == true)
                            {
                                zOk = (int.TryParse(zwgrSplit.Substring(0, zwgrSplit.IndexOf("-")).Trim(), out zwgr1) &&
                                    int.TryParse(zwgrSplit.Substring(zwgrSplit.IndexOf("-") + 1).Trim(), out zwgr2));
                            }
                            else if (zwgrSplit.Contains("–") == true)
                            {
                                zOk = (int.TryParse(zwgrSplit.Substring(0, zwgrSplit.IndexOf("–")).Trim(), out zwgr1) &&
                                    int.TryParse(zwgrSplit.Substring(zwgrSplit.IndexOf("–") + 1).Trim(), out zwgr2));
                            }
                            else
                            {
                                zOk = (int.TryParse(zwgrSplit.Trim(), out zwgr1));
                                if (zOk == true)
                                {
                                    zwgr2 = zwgr1;
                                }
                            }

                            if (zOk == true)
                            {
                                zOk = ((zwgr1 >= 1000) && (zwgr1 <= 9999) && (zwgr2 >= 1000) && (zwgr2 <= 9999) && (zwgr1 <= zwgr2));
                            }

                            if (zOk == true)
                            {
                                for (int xi = zwgr1; xi <= zwgr2; xi++)
                                {
                                    if (valWargrps.Contains(xi.ToString()) == true)
                                    {
                                        propWGArr.Add(xi.ToString());
                                    }
                                }
                            }
                            else
                            {
                                fehlerberichte = fehlerberichte + zg + ";" + zQaName + ";Fehler in Spalte \"Warengruppen\"\r\n";
                            }
                        }

                        // Values are split by ";" and kept untrimmed in sheet order. A value that
                        // matches an earlier one upper-cased and trimmed is reported, unless it is
                        // exactly the same text, which is dropped silently. "rot;rot" keeps one
                        // "rot", while "rot;Rot" is reported.
                        foreach (string zwert in (zWerte.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries)))
                        {
                            if (propWertListeUC.Contains(zwert.ToUpper().Trim()) == true)
                            {
                                if (propWertListe.Contains(zwert) == false)
                                {
                                    fehlerberichte = fehlerberichte + zg + ";" + zQaName + ";Doppelter Wert \"" + zwert + "\"\r\n";
                                }
                            }
                            else
                            {
                                propWertListeUC.Add(zwert.ToUpper().Trim());
                                propWertListe.Add(zwert);
                            }
                        }
                        // ID 0 is a placeholder; the real IDs are assigned after all rows are
                        // read.
                        custPropListe.Add(new Cyvimex_CustProp(0, zQaName, zListe, propWGArr, propWertListe));
                        zQaName = "";
                    }
                }
            }
            excelWB.closeFile(true);

            // A single report line blocks the whole import, so the tables change either with all
            // collected properties or not at all.
            if (fehlerberichte == string.Empty)
            {
                string bckpPath = TaldeVik.DBCode.GetDBF() + "BACKUP";
                if (Directory.Exists(bckpPath) == false)
                {
                    Directory.CreateDirectory(bckpPath);
                }
                bckpPath = bckpPath + "\\Import_CustProps_" + DateTime.Now.ToString("yyyyMMdd_HHmmss");
                if (Directory.Exists(bckpPath) == false)
                {
                    Directory.CreateDirectory(bckpPath);
                }
                if (Directory.Exists(bckpPath + "\\ALT") == false)
                {
                    Directory.CreateDirectory(bckpPath + "\\ALT");
                }
                if (Directory.Exists(bckpPath + "\\NEU") == false)
                {
                    Directory.CreateDirectory(bckpPath + "\\NEU");
                }

                File.Copy(TaldeVik.DBCode.GetDBF() + "DEFPROPS.DBF", bckpPath + "\\ALT\\DEFPROPS.DBF");
                File.Copy(TaldeVik.DBCode.GetDBF() + "DEFCOLLS.DBF", bckpPath + "\\ALT\\DEFCOLLS.DBF");
                File.Copy(TaldeVik.DBCode.GetDBF() + "CUSTPROP.DBF", bckpPath + "\\ALT\\CUSTPROP.DBF");
                File.Copy(TaldeVik.DBCode.GetDBF() + "DEFPR2WG.DBF", bckpPath + "\\ALT\\DEFPR2WG.DBF");
               
                // IDs follow the order in which rows were collected, so the first collected
                // property gets 2000 and the third gets 2002.
                for (int xi = 0; xi < custPropListe.Count; xi++)
                {
                    custPropListe[xi].ID = (2000 + xi);
                }

                using (TaldeVik.DBDatei defpropsDB = new TaldeVik.DBDatei("DEFPROPS"))
                {
                    using (TaldeVik.DBDatei defcollsDB = new TaldeVik.DBDatei("DEFCOLLS"))
                    {
                        using (TaldeVik.DBDatei custropDB = new TaldeVik.DBDatei("CUSTPROP"))
                        {
                            using (TaldeVik.DBDatei defpr2wgDB = new TaldeVik.DBDatei("DEFPR2WG"))
                            {
                                // All four tables must open and select, or nothing is written.
                                // Even then, the NEU copies and the finish message still follow.
                                if ((defpropsDB.isValid() == true) && (defpropsDB.select("DEFPROPS") == (int)TaldeVik.DBCode.__r4success) && 
                                    (defcollsDB.isValid() == true) && (defcollsDB.select("DEFCOLLS") == (int)TaldeVik.DBCode.__r4success) && 
                                    (custropDB.isValid() == true) && (custropDB.select("CUSTPROP") == (int)TaldeVik.DBCode.__r4success) && 
                                    (defpr2wgDB.isValid() == true) && (defpr2wgDB.select("DEFPR2WG") == (int)TaldeVik.DBCode.__r4success))
                                {
                                    // Each format string is built from the length of the string
                                    // GetStr returns for the field on the record where the table
                                    // stands after select. A length of 6 gives "{0:D06}", so ID
                                    // 2002 is written as "002002".
                                    string prefix_defprpos = String.Format("{{0:D0{0}}}", defpropsDB.GetStr("ID").Length);
                                    string prefix_defprcoll = String.Format("{{0:D0{0}}}", defpropsDB.GetStr("COLL_ID").Length);
                                    string prefix_defprpos2 = String.Format("{{0:D0{0}}}", defpropsDB.GetStr("POS").Length);
                                    string prefix_defcil = String.Format("{{0:D0{0}}}", defcollsDB.GetStr("ID").Length);
                                    string prefix_custprpos = String.Format("{{0:D0{0}}}", custropDB.GetStr("ID").Length);
                                    string prefix_custpr = String.Format("{{0:D0{0}}}", custropDB.GetStr("KEY").Length);
                                    string prefix_defpr2wg = String.Format("{{0:D0{0}}}", defpr2wgDB.GetStr("ID").Length);

                                    defpropsDB.SetAutoAZ(false);
                                    defcollsDB.SetAutoAZ(false);
                                    custropDB.SetAutoAZ(false);
                                    defpr2wgDB.SetAutoAZ(false);
                                    foreach (Cyvimex_CustProp cp in custPropListe)
                                    {
                                        // Every property gets one DEFPROPS record. A list property
                                        // (J) has DATATYPE N, a COLL_ID equal to its own ID, and a
                                        // LAENGE of the digit count of its value count but at
                                        // least 2, so 15 values give 2 and 120 values give 3. A
                                        // free-text property has DATATYPE C, LAENGE 200 and an
                                        // empty COLL_ID. POS also takes the ID.
                                        defpropsDB.NeuAppend();
                                        defpropsDB.HISLock();
                                        defpropsDB.Put("ID", String.Format(prefix_defprpos, cp.ID));
                                        defpropsDB.Put("KURZNAME", cp.Name);
                                        defpropsDB.Put("NAME", cp.Name);
                                        defpropsDB.Put("DATATYPE", (cp.Liste == "J" ? "N" : "C"));
                                        defpropsDB.Put("LAENGE", (cp.Liste == "J" ? Math.Max(2, ("" + cp.Werte.Count).Length) : 200));
                                        defpropsDB.Put("DEZ", 0);
                                        defpropsDB.Put("MITLISTE", (cp.Liste == "J"));
                                        defpropsDB.Put("COLL_ID", (cp.Liste == "J" ? String.Format(prefix_defprcoll, cp.ID) : ""));
                                        defpropsDB.Put("SHOPEXPORT", true);
                                        defpropsDB.Put("POS", String.Format(prefix_defprpos2, cp.ID));
                                        // Set to "1" only when at least one goods group survived
                                        // the valWargrps filter.
                                        defpropsDB.Put("DEFPR2WG", (cp.Warengruppen.Count > 0 ? "1" : ""));
                                        defpropsDB.SchreibeAZ();
                                        defpropsDB.unlock();

                                        // A list property also gets one DEFCOLLS record under the
                                        // same ID and one CUSTPROP record per value, keyed 1, 2, 3
                                        // and so on in value order. "rot;blau" gives keys 1 and 2,
                                        // padded to the KEY width.
                                        if (cp.Liste == "J")
                                        {
                                            defcollsDB.NeuAppend();
                                            defcollsDB.HISLock();
                                            defcollsDB.Put("ID", String.Format(prefix_defcil, cp.ID));
                                            defcollsDB.Put("NAME", cp.Name);
                                            defcollsDB.Put("PLURAL", cp.Name);
                                            defcollsDB.Put("DATATYPE", (cp.Liste == "J" ? "N" : "C"));
                                            defcollsDB.Put("LAENGE", (cp.Liste == "J" ? Math.Max(2, ("" + cp.Werte.Count).Length) : 99));
                                            defcollsDB.SchreibeAZ();
                                            defcollsDB.unlock();

                                            for (int xi = 1; xi <= cp.Werte.Count; xi++)
                                            {
                                                custropDB.NeuAppend();
                                                custropDB.HISLock();
                                                custropDB.Put("ID", String.Format(prefix_custprpos, cp.ID));
                                                custropDB.Put("KEY", String.Format(prefix_custpr, xi));
                                                custropDB.Put("VALUE", cp.Werte[xi - 1]);
                                                custropDB.SchreibeAZ();
                                                custropDB.unlock();
                                            }
                                        }

                                        // Each kept goods group becomes its own DEFPR2WG record
                                        // carrying the property ID.
                                        if (cp.Warengruppen.Count > 0)
                                        {
                                            for (int xi = 1; xi <= cp.Warengruppen.Count; xi++)
                                            {
                                                defpr2wgDB.NeuAppend();
                                                defpr2wgDB.HISLock();
                                                defpr2wgDB.Put("ID", String.Format(prefix_defpr2wg, cp.ID));
                                                defpr2wgDB.Put("WARGRP", cp.Warengruppen[xi - 1]);
                                                defpr2wgDB.SchreibeAZ();
                                                defpr2wgDB.unlock();
                                            }
                                        }
                                    }
                                }

                                // Each table is closed whether or not writing took place, before
                                // the using blocks dispose them and before the NEU copies are
                                // taken.
                                if (defpropsDB.isValid() == true)
                                {
                                    defpropsDB.close();
                                }
                                if (defcollsDB.isValid() == true)
                                {
                                    defcollsDB.close();
                                }
                                if (custropDB.isValid() == true)
                                {
                                    custropDB.close();
                                }
                                if (defpr2wgDB.isValid() == true)
                                {
                                    defpr2wgDB.close();
                                }
                            }
                        }
                    }
                }

                // These copies are taken after the tables are closed, so they show the tables
                // after the import.
                File.Copy(TaldeVik.DBCode.GetDBF() + "DEFPROPS.DBF", bckpPath + "\\NEU\\DEFPROPS.DBF");
                File.Copy(TaldeVik.DBCode.GetDBF() + "DEFCOLLS.DBF", bckpPath + "\\NEU\\DEFCOLLS.DBF");
                File.Copy(TaldeVik.DBCode.GetDBF() + "CUSTPROP.DBF", bckpPath + "\\NEU\\CUSTPROP.DBF");
                File.Copy(TaldeVik.DBCode.GetDBF() + "DEFPR2WG.DBF", bckpPath + "\\NEU\\DEFPR2WG.DBF");

                MessageBox.Show("Funktion \"Import CustProps\" beendet!");
            }
            else
            {
                // Report lines have the form row;name;message, for example "5;Farbe;Doppelter
                // Name", and in this case nothing is backed up or written.
                MessageBox.Show(fehlerberichte);
            }
        }
    }
}
