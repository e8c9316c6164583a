/*
 * Fetches carrier label PDFs for an invoice number and then shows them, prints them or moves them
 * into a configured folder. It also keeps the printer names per key of ValdeZa.ini and offers
 * short overloads that fill in default flags. erstelleLabelFuerRechnung gets a main PDF path and
 * an optional return PDF path from AI_VersandLabel.getLabel. When printing, it reads the matching
 * Printer4Label property. Every printer property reads its key from the Printer section of
 * ValdeZa.ini in DBCode.GetARBEITSPLATZ() on first use and keeps the result in a static field
 * shared by all callers. Dispose runs ExecuteDeferred or ExecuteFinalizer before the base class
 * disposes.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.IO;

using System.Windows.Forms;


using System.Data.SqlTypes;

using TaldeVik;
using HisUsr;
using MiroRo.Drucken;
using System.Runtime.ExceptionServices;

namespace MiroRo.DrareFen
{
    /// <summary>
    /// Klasse, in der Funktionen für den Versand Backoffice abgelegt werden
    /// Beinhaltet die Methoden für das Prüfen, Drucken, Erstellen der Rechnungen sowie Anzeigen der Rückstände.
    /// </summary>
    public partial class AI_VersandBestellung : MDL_WrapperBase
    {
        public partial class STRUC_RECH
        {
            /// <summary>
            /// Plain data holder with public fields and no logic of its own here. None of the
            /// fields has an initializer, so until something assigns them the strings and both
            /// SortedList fields are null, the numeric fields are 0 and the DateTime fields hold
            /// DateTime.MinValue.
            /// </summary>
            public string m_strRechNr;
            public string m_strBestNr;
            public int m_iStatus;
            public int m_iRuestStatus;
            public DZV_STATUS m_DZVStatus;
            public DateTime m_dtRechDatum;
            public DateTime m_dtLaufzDatum;
            public double m_dVSKosten;
            public int m_iVSKosten;
            public DateTime m_dtFibuDatum;
            public SortedList<string, string> m_slVersandLabelIDs;
            public SortedList<string, string> m_slVersandRetourLabelIDs;
        }

        /// <summary>
        /// Main overload. When vsart.m_iPaketdienst matches none of the four carrier constants
        /// tested below, no label is fetched and the method returns true. When getLabel yields no
        /// main path, it returns false at once. Otherwise the result comes from the last show or
        /// print call, or stays true on the folder path. The U1 marshalling attributes only matter
        /// when the method is called through interop, where they pass each bool as one byte.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool erstelleLabelFuerRechnung(string strRechNr, AI_VersandParam.Versandart vsart, [MarshalAs(UnmanagedType.U1)] bool bSofortdruck, [MarshalAs(UnmanagedType.U1)] bool bRechnung)
        {
            string strSrcPDF = null;
            string strSrcPDFRet = null;
            string strDestPDF = null;

            strSrcPDF = null;
            strSrcPDFRet = null;

            // Starts as true and is changed only by zeigePDF or druckePDF, so moving files into
            // the mapped folder never turns the result to false.
            bool bRC = true;

            // Hole ein Label vom Paketdienst
            if (vsart.m_iPaketdienst == (int)(DB.VERS_PAKETDIENST_DHL) 
                || vsart.m_iPaketdienst == (int)(DB.VERS_PAKETDIENST_DPD) 
                || vsart.m_iPaketdienst == (int)(DB.VERS_PAKETDIENST_AMZPRIME)
                || vsart.m_iPaketdienst == (int)(DB.VERS_PAKETDIENST_OEPOST)
                )
            {
                strSrcPDF = null;
                strSrcPDFRet = null;
                try
                {
                    // Vorgangsart for getLabel is 1 when bRechnung is true and 2 when it is false;
                    // the two shorter overloads always pass true.
                    int iVorgangsart = 2;
                    if (bRechnung)
                    {
                        iVorgangsart = 1;
                    }

                    // getLabel writes both paths through its out parameters, and its return value
                    // is then assigned to strSrcPDF over the out value, so the check below uses
                    // the returned main path. strSrcPDFRet keeps whatever getLabel wrote. An
                    // exception from getLabel goes up to the caller with its original stack trace,
                    // because the catch block uses a bare throw.
                    strSrcPDF = AI_VersandLabel.getLabel(out strSrcPDF, out strSrcPDFRet, iVorgangsart, strRechNr, vsart.m_iPaketdienst, null);
                    if (strSrcPDF == null || strSrcPDF.Length == 0)
                    {
                        return false;
                    }
                } catch (Exception)
                {
                    throw;
                }

                // Null and whitespace-only mappings both end up as an empty string after Trim. For
                // example, a mapping of three spaces gives length 0 and sends the labels to the
                // show/print branch instead of a folder.
                string strDstPath = string.Empty;
                if (vsart.m_strGKPMapping != null)
                {
                    strDstPath = vsart.m_strGKPMapping.Trim();
                }

                if (strDstPath.Length == 0)
                {
                    // PDF über Druckerspooler schicken
                    if (bSofortdruck == false)
                    {
                        // Zunächst nur anzeigen
                        bRC = MiroRo.Drucken.AI_DruckBasis.zeigePDF(strSrcPDF);
                    }
                    else
                    {
                        // Each of the four carrier constants picks its own label printer property.
                        // The first read of that property may open ValdeZa.ini and run the printer
                        // search, and later calls use the cached value.
                        string strLabelPrinter = null;
                        if (vsart.m_iPaketdienst == (int)(DB.VERS_PAKETDIENST_DHL))
                        {
                            strLabelPrinter = AI_VersandBestellung.Printer4LabelDHL;
                        }
                        else if (vsart.m_iPaketdienst == (int)(DB.VERS_PAKETDIENST_DPD))
                        {
                            strLabelPrinter = AI_VersandBestellung.Printer4LabelDPD;
                        }
                        else if (vsart.m_iPaketdienst == (int)(DB.VERS_PAKETDIENST_AMZPRIME))
                        {
                            strLabelPrinter = AI_VersandBestellung.Printer4LabelAmzPrime;
                        }
                        else if (vsart.m_iPaketdienst == (int)(DB.VERS_PAKETDIENST_OEPOST))
                        {
                            strLabelPrinter = AI_VersandBestellung.Printer4LabelOePost;
                        }
                        // Wenn ein benannter Drucker angegeben ist, ist Default leer
                        string printer = string.Empty;
                        // A property that returns null is turned into an empty string here, so
                        // druckePDF never receives a null printer name from this method.
                        if (strLabelPrinter != null)
                        {
                            printer = strLabelPrinter;
                        }
                        // bRC now holds the print result of the main label, but it may be replaced
                        // below when a return label exists.
                        bRC = MiroRo.Drucken.AI_DruckBasis.druckePDF(strSrcPDF, printer, false);
                    }

                    // The return label is handled only when getLabel supplied a non-empty path.
                    // bRC is assigned again inside this block, so with a return label the method's
                    // result reflects only this second show or print call.
                    if (strSrcPDFRet != null && strSrcPDFRet.Length > 0)
                    {
                        if (bSofortdruck == false)
                        {
                            // Zunächst nur anzeigen
                            bRC = MiroRo.Drucken.AI_DruckBasis.zeigePDF(strSrcPDFRet);
                        }
                        else
                        {
                            // There are branches only for the DHL, DPD and OePost constants. For
                            // VERS_PAKETDIENST_AMZPRIME, strLabelPrinter stays null and druckePDF
                            // receives an empty printer name. The Printer4LabelAmzPrime property
                            // is not consulted for return labels.
                            string strLabelPrinter = null;
                            if (vsart.m_iPaketdienst == (int)(DB.VERS_PAKETDIENST_DHL))
                            {
                                strLabelPrinter = AI_VersandBestellung.Printer4LabelRetDHL;
                            }
                            else if (vsart.m_iPaketdienst == (int)(DB.VERS_PAKETDIENST_DPD))
                            {
                                strLabelPrinter = AI_VersandBestellung.Printer4LabelRetDPD;
                            }
                            else if (vsart.m_iPaketdienst == (int)(DB.VERS_PAKETDIENST_OEPOST))
                            {
                                strLabelPrinter = AI_VersandBestellung.Printer4LabelRetOePost;
                            }
                            // Wenn ein benannter Drucker angegeben ist, ist Default leer
                            string printer = string.Empty;
                            if (strLabelPrinter != null)
                            {
                                printer = strLabelPrinter;
                            }
                            bRC = MiroRo.Drucken.AI_DruckBasis.druckePDF(strSrcPDFRet, printer, false);
                        }
                    }
                }
                else
                {
                    // PDF in bestimmtes Verzeichnis kopieren
                    if (Directory.Exists(strDstPath) == false)
                    {
                        // Directory.CreateDirectory also creates any missing parent folders, so a
                        // mapping that points several levels into a path that does not exist yet
                        // still works.
                        Directory.CreateDirectory(strDstPath);
                    }

                    // Only the file name of the source is kept. A label whose path ends in
                    // 4711.pdf is placed as 4711.pdf directly inside the mapped folder, so two
                    // labels with the same file name end up at the same destination path.
                    string fName = Path.GetFileName(strSrcPDF);
                    strDestPDF = Path.Combine(strDstPath, fName);
                    try
                    {
                        // File.Move moves the file, so after success the source path no longer
                        // exists. An existing file at the destination makes File.Move throw
                        // IOException, which the handler below deals with.
                        File.Move(strSrcPDF, strDestPDF);
                    }
                    catch (IOException)
                    {
                        // When the IOException came from a file already sitting at the
                        // destination, that file is deleted and the move is tried once more. If
                        // that retry fails, the new exception is not caught here. An IOException
                        // with no file at the destination is rethrown unchanged. Exceptions of
                        // other types, such as UnauthorizedAccessException, are not caught by this
                        // handler.
                        if (File.Exists(strDestPDF))
                        {
                            File.Delete(strDestPDF);
                            File.Move(strSrcPDF, strDestPDF);
                        }
                        else
                        {
                            throw;
                        }
                    }

                    // The return label goes into the same folder under its own file name, using
                    // the same delete-and-retry rule as the main label. strDestPDF is reused, so
                    // after this block it holds the return label's destination.
                    if (strSrcPDFRet != null && strSrcPDFRet.Length > 0)
                    {
                        fName = Path.GetFileName(strSrcPDFRet);
                        strDestPDF = System.IO.Path.Combine(strDstPath, fName);
                        try
                        {
                            File.Move(strSrcPDFRet, strDestPDF);
                        }
                        catch (IOException)
                        {
                            if (File.Exists(strDestPDF))
                            {
                                File.Delete(strDestPDF);
                                File.Move(strSrcPDFRet, strDestPDF);
                            }
                            else
                            {
                                throw;
                            }
                        }
                    }
                }
            }

            // When the carrier did not match, or only the folder branch ran, this is still the
            // initial true.
            return bRC;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool erstelleLabelFuerRechnung(string strRechNr, AI_VersandParam.Versandart vsart, [MarshalAs(UnmanagedType.U1)] bool bSofortdruck)
        {
            // Passes bRechnung as true, so getLabel receives Vorgangsart 1.
            bool bRC = erstelleLabelFuerRechnung(strRechNr, vsart, bSofortdruck, true);
            return bRC;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool erstelleLabelFuerRechnung(string strRechNr, AI_VersandParam.Versandart vsart)
        {
            // Passes bSofortdruck as true. A call with only the invoice number and Versandart
            // therefore prints at once (or moves the files when a mapping is set) and uses
            // Vorgangsart 1.
            bool bRC = erstelleLabelFuerRechnung(strRechNr, vsart, true);
            return bRC;
        }

        //
        // Printer
        //

        static string s_Printer4Bestellung;
        /// <summary>
        /// Each backing field starts as null, and the getters treat null as "not read yet". Once a
        /// field holds any string, including an empty one, its ini key is not read again for the
        /// rest of the process. The exception is a getter that itself stores null.
        /// </summary>
        static string s_Printer4Rechnung;
        static string s_Printer4Rechnung2;
        static string s_Printer4Laufzettel;
        static string s_Printer4Gutschrift;
        static string s_Printer4Lieferschein;
        static string s_Printer4LabelDHL;
        static string s_Printer4LabelRetDHL;
        static string s_Printer4LabelDPD;
        static string s_Printer4LabelRetDPD;
        static string s_Printer4LabelOePost;
        static string s_Printer4LabelRetOePost;
        static string s_Printer4LabelAmzPrime;
        static string s_Printer4LabelSchuheDe;
        static string s_Printer4LiefSchuheDe;
        static string s_Printer4LabelGarreRel;
        static string s_Printer4LiefGarreRel;

        /// <summary>
        /// Each printer property reads the "Printer" section of ValdeZa.ini in the workstation
        /// directory, so every workstation keeps its own printers. The getter loads the value once
        /// and caches it. The setter writes the file first and updates the cache only when SetIni
        /// reports success.
        /// </summary>
        public static string Printer4Bestellung
        {
            get
            {
                // Read path: the value of key Bestellung is cached first. If that value is not
                // empty, it is passed to AI_DruckBasis.sucheGeeignetenDruckerAusListe and the
                // result replaces the cache unless it equals string.Empty. A null result is not
                // equal to string.Empty, so it would be stored and leave the field null, and the
                // next get would read the file again.
                string printer = null;
                if (s_Printer4Bestellung == null)
                {
                    s_Printer4Bestellung = MiroRo.MiroRoNET.GetIni("Printer", "Bestellung", string.Empty, System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini"));
                    // An empty ini value skips the search, and the empty string stays cached.
                    // Callers such as erstelleLabelFuerRechnung then pass an empty printer name.
                    if (s_Printer4Bestellung != string.Empty)
                    {
                        printer = AI_DruckBasis.sucheGeeignetenDruckerAusListe(s_Printer4Bestellung);
                        // If the search returns an empty string, the raw ini value stays in the
                        // cache and is returned as it was written in the file.
                        if (printer != string.Empty)
                        {
                            s_Printer4Bestellung = printer;
                        }
                    }
                }
                return s_Printer4Bestellung;
            }
            // A null value is written to the file as an empty string. The setter stores the value
            // without running sucheGeeignetenDruckerAusListe, so a get after a successful set
            // returns exactly the assigned text until the process restarts.
            set
            {
                string strTemp = null;
                if (value != null)
                {
                    strTemp = value;
                }
                else
                {
                    strTemp = string.Empty;
                }
                if (MiroRo.MiroRoNET.SetIni(strTemp, "Printer", "Bestellung", System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini")))
                {
                    s_Printer4Bestellung = strTemp;
                }
            }
        }

        /// <summary>
        /// Same read, cache and write rules as Printer4Bestellung, applied to key Rechnung in the
        /// Printer section.
        /// </summary>
        public static string Printer4Rechnung
        {
            get
            {
                string printer = null;
                if (s_Printer4Rechnung == null)
                {
                    s_Printer4Rechnung = MiroRo.MiroRoNET.GetIni("Printer", "Rechnung", string.Empty, System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini"));
                    if (s_Printer4Rechnung != string.Empty)
                    {
                        printer = AI_DruckBasis.sucheGeeignetenDruckerAusListe(s_Printer4Rechnung);
                        if (printer != string.Empty)
                        {
                            s_Printer4Rechnung = printer;
                        }
                    }
                }
                return s_Printer4Rechnung;
            }
            set
            {
                string strTemp = null;
                if (value != null)
                {
                    strTemp = value;
                }
                else
                {
                    strTemp = string.Empty;
                }
                if (MiroRo.MiroRoNET.SetIni(strTemp, "Printer", "Rechnung", System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini")))
                {
                    s_Printer4Rechnung = strTemp;
                }
            }
        }

        /// <summary>
        /// Same rules as Printer4Bestellung for key Rechnung2. It has its own backing field, so
        /// setting Printer4Rechnung leaves this value untouched.
        /// </summary>
        public static string Printer4Rechnung2
        {
            get
            {
                string printer = null;
                if (s_Printer4Rechnung2 == null)
                {
                    s_Printer4Rechnung2 = MiroRo.MiroRoNET.GetIni("Printer", "Rechnung2", string.Empty, System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini"));
                    if (s_Printer4Rechnung2 != string.Empty)
                    {
                        printer = AI_DruckBasis.sucheGeeignetenDruckerAusListe(s_Printer4Rechnung2);
                        if (printer != string.Empty)
                        {
                            s_Printer4Rechnung2 = printer;
                        }
                    }
                }
                return s_Printer4Rechnung2;
            }
            set
            {
                string strTemp = null;
                if (value != null)
                {
                    strTemp = value;
                }
                else
                {
                    strTemp = string.Empty;
                }
                if (MiroRo.MiroRoNET.SetIni(strTemp, "Printer", "Rechnung2", System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini")))
                {
                    s_Printer4Rechnung2 = strTemp;
                }
            }
        }

        /// <summary>
        /// Same rules as Printer4Bestellung, using key Laufzettel.
        /// </summary>
        public static string Printer4Laufzettel
        {
            get
            {
                string printer = null;
                if (s_Printer4Laufzettel == null)
                {
                    s_Printer4Laufzettel = MiroRo.MiroRoNET.GetIni("Printer", "Laufzettel", string.Empty, System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini"));
                    if (s_Printer4Laufzettel != string.Empty)
                    {
                        printer = AI_DruckBasis.sucheGeeignetenDruckerAusListe(s_Printer4Laufzettel);
                        if (printer != string.Empty)
                        {
                            s_Printer4Laufzettel = printer;
                        }
                    }
                }
                return s_Printer4Laufzettel;
            }
            set
            {
                string strTemp = null;
                if (value != null)
                {
                    strTemp = value;
                }
                else
                {
                    strTemp = string.Empty;
                }
                if (MiroRo.MiroRoNET.SetIni(strTemp, "Printer", "Laufzettel", System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini")))
                {
                    s_Printer4Laufzettel = strTemp;
                }
            }
        }

        /// <summary>
        /// Same rules as Printer4Bestellung, using key Gutschrift.
        /// </summary>
        public static string Printer4Gutschrift
        {
            get
            {
                string printer = null;
                if (s_Printer4Gutschrift == null)
                {
                    s_Printer4Gutschrift = MiroRo.MiroRoNET.GetIni("Printer", "Gutschrift", string.Empty, System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini"));
                    if (s_Printer4Gutschrift != string.Empty)
                    {
                        printer = AI_DruckBasis.sucheGeeignetenDruckerAusListe(s_Printer4Gutschrift);
                        if (printer != string.Empty)
                        {
                            s_Printer4Gutschrift = printer;
                        }
                    }
                }
                return s_Printer4Gutschrift;
            }
            set
            {
                string strTemp = null;
                if (value != null)
                {
                    strTemp = value;
                }
                else
                {
                    strTemp = string.Empty;
                }
                if (MiroRo.MiroRoNET.SetIni(strTemp, "Printer", "Gutschrift", System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini")))
                {
                    s_Printer4Gutschrift = strTemp;
                }
            }
        }

        /// <summary>
        /// Same rules as Printer4Bestellung, using key Lieferschein.
        /// </summary>
        public static string Printer4Lieferschein
        {
            get
            {
                string printer = null;
                if (s_Printer4Lieferschein == null)
                {
                    s_Printer4Lieferschein = MiroRo.MiroRoNET.GetIni("Printer", "Lieferschein", string.Empty, System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini"));
                    if (s_Printer4Lieferschein != string.Empty)
                    {
                        printer = AI_DruckBasis.sucheGeeignetenDruckerAusListe(s_Printer4Lieferschein);
                        if (printer != string.Empty)
                        {
                            s_Printer4Lieferschein = printer;
                        }
                    }
                }
                return s_Printer4Lieferschein;
            }
            set
            {
                string strTemp = null;
                if (value != null)
                {
                    strTemp = value;
                }
                else
                {
                    strTemp = string.Empty;
                }
                if (MiroRo.MiroRoNET.SetIni(strTemp, "Printer", "Lieferschein", System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini")))
                {
                    s_Printer4Lieferschein = strTemp;
                }
            }
        }

        /// <summary>
        /// Same rules as Printer4Bestellung for key LabelDHL. erstelleLabelFuerRechnung reads it
        /// for main labels when m_iPaketdienst equals VERS_PAKETDIENST_DHL. Printer4LabelRetDHL
        /// also reads it as a fallback.
        /// </summary>
        public static string Printer4LabelDHL
        {
            get
            {
                string printer = null;
                if (s_Printer4LabelDHL == null)
                {
                    s_Printer4LabelDHL = MiroRo.MiroRoNET.GetIni("Printer", "LabelDHL", string.Empty, System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini"));
                    if (s_Printer4LabelDHL != string.Empty)
                    {
                        printer = AI_DruckBasis.sucheGeeignetenDruckerAusListe(s_Printer4LabelDHL);
                        if (printer != string.Empty)
                        {
                            s_Printer4LabelDHL = printer;
                        }
                    }
                }
                return s_Printer4LabelDHL;
            }
            set
            {
                string strTemp = null;
                if (value != null)
                {
                    strTemp = value;
                }
                else
                {
                    strTemp = string.Empty;
                }
                if (MiroRo.MiroRoNET.SetIni(strTemp, "Printer", "LabelDHL", System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini")))
                {
                    s_Printer4LabelDHL = strTemp;
                }
            }
        }

        /// <summary>
        /// Read path like Printer4Bestellung for key LabelRetDHL, plus one extra step: an empty ini
        /// value is replaced by the trimmed value of Printer4LabelDHL before the printer search.
        /// </summary>
        public static string Printer4LabelRetDHL
        {
            get
            {
                string printer = null;
                if (s_Printer4LabelRetDHL == null)
                {
                    s_Printer4LabelRetDHL = MiroRo.MiroRoNET.GetIni("Printer", "LabelRetDHL", string.Empty, System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini"));
                    // The fallback applies only when the LabelRetDHL key yields an empty string.
                    // For example, with LabelRetDHL empty and LabelDHL set to " X ", the return
                    // printer becomes "X", which is then run through
                    // sucheGeeignetenDruckerAusListe again. The Trim call needs Printer4LabelDHL
                    // to return a non-null string.
                    if (s_Printer4LabelRetDHL == string.Empty)
                    {
                        s_Printer4LabelRetDHL = Printer4LabelDHL.Trim();
                    }
                    if (s_Printer4LabelRetDHL != string.Empty)
                    {
                        printer = AI_DruckBasis.sucheGeeignetenDruckerAusListe(s_Printer4LabelRetDHL);
                        if (printer != string.Empty)
                        {
                            s_Printer4LabelRetDHL = printer;
                        }
                    }
                }
                return s_Printer4LabelRetDHL;
            }
            set
            {
                string strTemp = null;
                if (value != null)
                {
                    strTemp = value;
                }
                else
                {
                    strTemp = string.Empty;
                }
                // Assigning null or empty writes an empty key and caches the empty string, so this
                // getter returns empty until restart. After a restart, the fallback to
                // Printer4LabelDHL applies again.
                if (MiroRo.MiroRoNET.SetIni(strTemp, "Printer", "LabelRetDHL", System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini")))
                {
                    s_Printer4LabelRetDHL = strTemp;
                }
            }
        }

        /// <summary>
        /// Same rules as Printer4Bestellung for key LabelDPD. It is read for main labels with
        /// VERS_PAKETDIENST_DPD and as the fallback of Printer4LabelRetDPD.
        /// </summary>
        public static string Printer4LabelDPD
        {
            get
            {
                string printer = null;
                if (s_Printer4LabelDPD == null)
                {
                    s_Printer4LabelDPD = MiroRo.MiroRoNET.GetIni("Printer", "LabelDPD", string.Empty, System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini"));
                    if (s_Printer4LabelDPD != string.Empty)
                    {
                        printer = AI_DruckBasis.sucheGeeignetenDruckerAusListe(s_Printer4LabelDPD);
                        if (printer != string.Empty)
                        {
                            s_Printer4LabelDPD = printer;
                        }
                    }
                }
                return s_Printer4LabelDPD;
            }
            set
            {
                string strTemp = null;
                if (value != null)
                {
                    strTemp = value;
                }
                else
                {
                    strTemp = string.Empty;
                }
                if (MiroRo.MiroRoNET.SetIni(strTemp, "Printer", "LabelDPD", System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini")))
                {
                    s_Printer4LabelDPD = strTemp;
                }
            }
        }

        /// <summary>
        /// Mirrors Printer4LabelRetDHL for key LabelRetDPD: an empty ini value falls back to the
        /// trimmed Printer4LabelDPD before the search. Once loaded, the cached value does not
        /// follow later changes to Printer4LabelDPD.
        /// </summary>
        public static string Printer4LabelRetDPD
        {
            get
            {
                string printer = null;
                if (s_Printer4LabelRetDPD == null)
                {
                    s_Printer4LabelRetDPD = MiroRo.MiroRoNET.GetIni("Printer", "LabelRetDPD", string.Empty, System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini"));
                    if (s_Printer4LabelRetDPD == string.Empty)
                    {
                        // Trim is applied to whatever Printer4LabelDPD returns, so that property
                        // must not be null at this point. The fallback value goes through the
                        // printer search a second time.
                        s_Printer4LabelRetDPD = Printer4LabelDPD.Trim();
                    }
                    if (s_Printer4LabelRetDPD != string.Empty)
                    {
                        printer = AI_DruckBasis.sucheGeeignetenDruckerAusListe(s_Printer4LabelRetDPD);
                        if (printer != string.Empty)
                        {
                            s_Printer4LabelRetDPD = printer;
                        }
                    }
                }
                return s_Printer4LabelRetDPD;
            }
            set
            {
                string strTemp = null;
                if (value != null)
                {
                    strTemp = value;
                }
                else
                {
                    strTemp = string.Empty;
                }
                if (MiroRo.MiroRoNET.SetIni(strTemp, "Printer", "LabelRetDPD", System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini")))
                {
                    s_Printer4LabelRetDPD = strTemp;
                }
            }
        }

        /// <summary>
        /// Same rules as Printer4Bestellung for key LabelOePost, used for main labels with
        /// VERS_PAKETDIENST_OEPOST.
        /// </summary>
        public static string Printer4LabelOePost
        {
            get
            {
                string printer = null;
                if (s_Printer4LabelOePost == null)
                {
                    s_Printer4LabelOePost = MiroRo.MiroRoNET.GetIni("Printer", "LabelOePost", string.Empty, System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini"));
                    if (s_Printer4LabelOePost != string.Empty)
                    {
                        printer = AI_DruckBasis.sucheGeeignetenDruckerAusListe(s_Printer4LabelOePost);
                        if (printer != string.Empty)
                        {
                            s_Printer4LabelOePost = printer;
                        }
                    }
                }
                return s_Printer4LabelOePost;
            }
            set
            {
                string strTemp = null;
                if (value != null)
                {
                    strTemp = value;
                }
                else
                {
                    strTemp = string.Empty;
                }
                if (MiroRo.MiroRoNET.SetIni(strTemp, "Printer", "LabelOePost", System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini")))
                {
                    s_Printer4LabelOePost = strTemp;
                }
            }
        }

        /// <summary>
        /// Follows Printer4Bestellung for key LabelRetOePost. Unlike the DHL and DPD return
        /// properties, it has no fallback, so an empty key gives an empty printer name for OePost
        /// return labels.
        /// </summary>
        public static string Printer4LabelRetOePost
        {
            get
            {
                string printer = null;
                if (s_Printer4LabelRetOePost == null)
                {
                    s_Printer4LabelRetOePost = MiroRo.MiroRoNET.GetIni("Printer", "LabelRetOePost", string.Empty, System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini"));
                    if (s_Printer4LabelRetOePost != string.Empty)
                    {
                        printer = AI_DruckBasis.sucheGeeignetenDruckerAusListe(s_Printer4LabelRetOePost);
                        if (printer != string.Empty)
                        {
                            s_Printer4LabelRetOePost = printer;
                        }
                    }
                }
                return s_Printer4LabelRetOePost;
            }
            set
            {
                string strTemp = null;
                if (value != null)
                {
                    strTemp = value;
                }
                else
                {
                    strTemp = string.Empty;
                }
                if (MiroRo.MiroRoNET.SetIni(strTemp, "Printer", "LabelRetOePost", System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini")))
                {
                    s_Printer4LabelRetOePost = strTemp;
                }
            }
        }

        /// <summary>
        /// Same rules as Printer4Bestellung for key LabelAmzPrime. erstelleLabelFuerRechnung reads
        /// it only for main labels and never for return labels.
        /// </summary>
        public static string Printer4LabelAmzPrime
        {
            get
            {
                string printer = null;
                if (s_Printer4LabelAmzPrime == null)
                {
                    s_Printer4LabelAmzPrime = MiroRo.MiroRoNET.GetIni("Printer", "LabelAmzPrime", string.Empty, System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini"));
                    if (s_Printer4LabelAmzPrime != string.Empty)
                    {
                        printer = AI_DruckBasis.sucheGeeignetenDruckerAusListe(s_Printer4LabelAmzPrime);
                        if (printer != string.Empty)
                        {
                            s_Printer4LabelAmzPrime = printer;
                        }
                    }
                }
                return s_Printer4LabelAmzPrime;
            }
            set
            {
                string strTemp = null;
                if (value != null)
                {
                    strTemp = value;
                }
                else
                {
                    strTemp = string.Empty;
                }
                if (MiroRo.MiroRoNET.SetIni(strTemp, "Printer", "LabelAmzPrime", System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini")))
                {
                    s_Printer4LabelAmzPrime = strTemp;
                }
            }
        }

        /// <summary>
        /// Same rules as Printer4Bestellung, using key LabelSchuheDe.
        /// </summary>
        public static string Printer4LabelSchuheDe
        {
            get
            {
                string printer = null;
                if (s_Printer4LabelSchuheDe == null)
                {
                    s_Printer4LabelSchuheDe = MiroRo.MiroRoNET.GetIni("Printer", "LabelSchuheDe", string.Empty, System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini"));
                    if (s_Printer4LabelSchuheDe != string.Empty)
                    {
                        printer = AI_DruckBasis.sucheGeeignetenDruckerAusListe(s_Printer4LabelSchuheDe);
                        if (printer != string.Empty)
                        {
                            s_Printer4LabelSchuheDe = printer;
                        }
                    }
                }
                return s_Printer4LabelSchuheDe;
            }
            set
            {
                string strTemp = null;
                if (value != null)
                {
                    strTemp = value;
                }
                else
                {
                    strTemp = string.Empty;
                }
                if (MiroRo.MiroRoNET.SetIni(strTemp, "Printer", "LabelSchuheDe", System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini")))
                {
                    s_Printer4LabelSchuheDe = strTemp;
                }
            }
        }

        /// <summary>
        /// Same rules as Printer4Bestellung, using key LiefSchuheDe.
        /// </summary>
        public static string Printer4LiefSchuheDe
        {
            get
            {
                string printer = null;
                if (s_Printer4LiefSchuheDe == null)
                {
                    s_Printer4LiefSchuheDe = MiroRo.MiroRoNET.GetIni("Printer", "LiefSchuheDe", string.Empty, System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini"));
                    if (s_Printer4LiefSchuheDe != string.Empty)
                    {
                        printer = AI_DruckBasis.sucheGeeignetenDruckerAusListe(s_Printer4LiefSchuheDe);
                        if (printer != string.Empty)
                        {
                            s_Printer4LiefSchuheDe = printer;
                        }
                    }
                }
                return s_Printer4LiefSchuheDe;
            }
            set
            {
                string strTemp = null;
                if (value != null)
                {
                    strTemp = value;
                }
                else
                {
                    strTemp = string.Empty;
                }
                if (MiroRo.MiroRoNET.SetIni(strTemp, "Printer", "LiefSchuheDe", System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini")))
                {
                    s_Printer4LiefSchuheDe = strTemp;
                }
            }
        }

        /// <summary>
        /// Same rules as Printer4Bestellung, using key LabelGarreRel.
        /// </summary>
        public static string Printer4LabelGarreRel
        {
            get
            {
                string printer = null;
                if (s_Printer4LabelGarreRel == null)
                {
                    s_Printer4LabelGarreRel = MiroRo.MiroRoNET.GetIni("Printer", "LabelGarreRel", string.Empty, System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini"));
                    if (s_Printer4LabelGarreRel != string.Empty)
                    {
                        printer = AI_DruckBasis.sucheGeeignetenDruckerAusListe(s_Printer4LabelGarreRel);
                        if (printer != string.Empty)
                        {
                            s_Printer4LabelGarreRel = printer;
                        }
                    }
                }
                return s_Printer4LabelGarreRel;
            }
            set
            {
                string strTemp = null;
                if (value != null)
                {
                    strTemp = value;
                }
                else
                {
                    strTemp = string.Empty;
                }
                if (MiroRo.MiroRoNET.SetIni(strTemp, "Printer", "LabelGarreRel", System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini")))
                {
                    s_Printer4LabelGarreRel = strTemp;
                }
            }
        }

        /// <summary>
        /// Same rules as Printer4Bestellung, using key LiefGarreRel.
        /// </summary>
        public static string Printer4LiefGarreRel
        {
            get
            {
                string printer = null;
                if (s_Printer4LiefGarreRel == null)
                {
                    s_Printer4LiefGarreRel = MiroRo.MiroRoNET.GetIni("Printer", "LiefGarreRel", string.Empty, System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini"));
                    if (s_Printer4LiefGarreRel != string.Empty)
                    {
                        printer = AI_DruckBasis.sucheGeeignetenDruckerAusListe(s_Printer4LiefGarreRel);
                        if (printer != string.Empty)
                        {
                            s_Printer4LiefGarreRel = printer;
                        }
                    }
                }
                return s_Printer4LiefGarreRel;
            }
            set
            {
                string strTemp = null;
                if (value != null)
                {
                    strTemp = value;
                }
                else
                {
                    strTemp = string.Empty;
                }
                if (MiroRo.MiroRoNET.SetIni(strTemp, "Printer", "LiefGarreRel", System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), "ValdeZa.ini")))
                {
                    s_Printer4LiefGarreRel = strTemp;
                }
            }
        }

        //////////////////////////
        // Bestellung löschen
        //////////////////////////

        /// <summary>
        /// Überführt die Bestellungen aus der Arbeitstabelle Rechnung in die Tabellen der Vergangenheit. 
        /// Die Löschung wird bei gesetztem Parameter bMitPlausi vorher überprüft
        /// </summary>
        /// <param name="vStrBestNr">vStrBestNr</param>
        /// <param name="bMitPlausi">True: Plausi darf durchgeführt werden</param>
        /// <param name="bMitPDF">True: mit Ausgabe PDF-Lieferschein/Rechnung/Gutschrift</param>
        /// <param name="rfParentWnd">rfParentWnd</param>
        public static int loescheBestellungen(List<string> vStrBestNr, [MarshalAs(UnmanagedType.U1)] bool bMitPlausi, [MarshalAs(UnmanagedType.U1)] bool bMitPDF, IWin32Window rfParentWnd)
        {
            // Passes the given window with true as the fifth argument to the five-parameter
            // overload.
            int iRC = loescheBestellungen(vStrBestNr, bMitPlausi, bMitPDF, rfParentWnd, true);
            return iRC;
        }

        /// <summary>
        /// Überführt die Bestellungen aus der Arbeitstabelle Rechnung in die Tabellen der Vergangenheit. 
        /// Die Löschung wird bei gesetztem Parameter bMitPlausi vorher überprüft
        /// </summary>
        /// <param name="vStrBestNr">vStrBestNr</param>
        /// <param name="bMitPlausi">True: Plausi darf durchgeführt werden</param>
        /// <param name="bMitPDF">True: mit Ausgabe PDF-Lieferschein/Rechnung/Gutschrift</param>
        public static int loescheBestellungen(List<string> vStrBestNr, [MarshalAs(UnmanagedType.U1)] bool bMitPlausi, [MarshalAs(UnmanagedType.U1)] bool bMitPDF)
        {
            // Calls the five-parameter overload with a null window and false as the fifth
            // argument. The one- and two-argument overloads end up here, so they also run without
            // a parent window and with false.
            int iRC = loescheBestellungen(vStrBestNr, bMitPlausi, bMitPDF, (IWin32Window)null, false);
            return iRC;
        }

        /// <summary>
        /// Überführt die Bestellungen aus der Arbeitstabelle Rechnung in die Tabellen der Vergangenheit. 
        /// Die Löschung wird bei gesetztem Parameter bMitPlausi vorher überprüft
        /// </summary>
        /// <param name="vStrBestNr">vStrBestNr</param>
        /// <param name="bMitPlausi">True: Plausi darf durchgeführt werden</param>
        public static int loescheBestellungen(List<string> vStrBestNr, [MarshalAs(UnmanagedType.U1)] bool bMitPlausi)
        {
            // bMitPDF defaults to true. The call then reaches the five-parameter overload through
            // the three-argument one, with a null window and false.
            int iRC = loescheBestellungen(vStrBestNr, bMitPlausi, true);
            return iRC;
        }

        /// <summary>
        /// Überführt die Bestellungen aus der Arbeitstabelle Rechnung in die Tabellen der Vergangenheit. 
        /// </summary>
        /// <param name="vStrBestNr">vStrBestNr</param>
        public static int loescheBestellungen(List<string> vStrBestNr)
        {
            // Both bMitPlausi and bMitPDF default to true. Traced fully, the call becomes
            // loescheBestellungen(vStrBestNr, true, true, null, false).
            int iRC = loescheBestellungen(vStrBestNr, true, true);
            return iRC;
        }

        /// <summary>
        /// Überführen einer Bestellungen aus der Bestellung-Arbeitstabelle in die -Vergangenheitstabelle
        /// </summary>
        /// <param name="strBestNr">strBestNr</param>
        /// <param name="bMitPlausi">True: Plausi darf durchgeführt werden</param>
        /// <returns>True: Bestellung konnte in die Vergangenheit überführt werden</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool loescheBestellung(string strBestNr, [MarshalAs(UnmanagedType.U1)] bool bMitPlausi)
        {
            // Adds true as the third argument of the three-parameter loescheBestellung.
            bool bRC = loescheBestellung(strBestNr, bMitPlausi, true);
            return bRC;
        }

        /// <summary>
        /// Überführen einer Bestellungen aus der Bestellung-Arbeitstabelle in die -Vergangenheitstabelle
        /// </summary>
        /// <param name="strBestNr">strBestNr</param>
        /// <returns>True: Bestellung konnte in die Vergangenheit überführt werden</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool loescheBestellung(string strBestNr)
        {
            // Calls the three-parameter overload directly with true for both flags instead of
            // going through the two-argument one.
            bool bRC = loescheBestellung(strBestNr, true, true);
            return bRC;
        }

        /// <summary>
        /// A null exclusion list counts as "not excluded" and returns false. Otherwise
        /// List.Contains compares with the default string equality, which is case-sensitive. For
        /// example, the list ["010"] matches "010" but not "10" or " 010".
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        private static bool istFilAusgeschlossen(string strFiliale, List<string> vAusschlussFils)
        {
            bool bRC = false;
            if (vAusschlussFils != null)
            {
                bRC = vAusschlussFils.Contains(strFiliale);
            }
            return bRC;
        }

        /// <summary>
        /// With bDisposing true, ExecuteDeferred runs first, and base.Dispose(true) runs in the
        /// finally block even if ExecuteDeferred throws. With false, ExecuteFinalizer takes its
        /// place before base.Dispose(false). Neither path catches the exception; it still
        /// propagates after the base call.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool bDisposing)
        {
            if (bDisposing)
            {
                try
                {
                    ExecuteDeferred();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                try
                {
                    ExecuteFinalizer();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }

        #region Private Konstanten, Variablen und Methoden

        /// <summary>
        /// The status texts and the export and account strings start as null. Any code reading them
        /// must assign them first or handle null.
        /// </summary>
        private static string s_strSTATUSTXT_BESTPOS_UNDEFINIERT = null;
        private static string s_strSTATUSTXT_BESTPOS_NICHTMEHR_LIEFERBAR = null;
        private static string s_strSTATUSTXT_BESTPOS_LIEFERBAR = null;
        private static string s_strSTATUSTXT_BESTPOS_FILIALANFORDERUNG_ERWARTET = null;
        private static string s_strSTATUSTXT_BESTPOS_WARENEINGANG_ERWARTET = null;
        private static string s_strSTATUSTXT_BESTPOS_KUNDENBESTELLUNG_ERWARTET = null;
        private static string s_strSTATUSTXT_BESTPOS_INBEARBEITUNG = null;
        private static string s_strSTATUSTXT_BESTPOS_VERSANDT = null;
        private static string s_strSTATUSTXT_BESTPOS_STORNIERT = null;
        private static string s_strSTATUSTXT_BESTPOS_RETOURNIERT = null;
        private static string s_strSTATUSTXT_BESTPOS_TEILWEISE_RETOURNIERT = null;
        private static string s_strMyFIBUEXPORT_RECHNUNG = null;
        private static string s_strMyFIBUEXPORT_STORNO = null;
        private static string s_strDATEVKtoGutschein = null;

        /// <summary>
        /// static daraus ableiten ob Marktfiliale (HIS-Filiale, keine HIS-Onlinefiliale) ?
        /// </summary>
        private static SortedList<string, bool> s_slTBMarketFils = null;

        /// <summary>
        /// s_slKundNr is a non-generic SortedList, so keys are compared through IComparable. Mixing
        /// key types that cannot be compared makes adding throw.
        /// </summary>
        private static string s_strCyvimexGalaxusRechPraefix = null;
        private static SortedList s_slKundNr = null;

        //
        // Cyvimex
        //

        private static string s_strCyvimexPDFRech = "Rech";
        /// <summary>
        /// The five PDF name strings are the only fields in this region with non-null starting
        /// values; the "2" variants are literal prefixes of their base forms.
        /// </summary>
        private static string s_strCyvimexPDFRech2 = "2Rech";
        private static string s_strCyvimexPDFRck = "Rck";
        private static string s_strCyvimexPDFDhl = "Dhl";

        // Rechnung einer Bestellung, die für eine 2. Filiale gedacht ist
        private static string s_strCyvimexPDFDhl2 = "2Dhl";

        /// <summary>
        /// The Zahlart array has no initializer and is null until assigned. The three account lists
        /// are non-generic SortedLists with object keys and values, so every read needs a cast.
        /// </summary>
        private static AI_VersandParam.Zahlart[] s_vZahlarten;
        private static SortedList s_slBruttoKto = null;
        private static SortedList s_slNettoKto = null;
        private static SortedList s_slSammelKto = null;
        /// <summary>
        /// Starts as null like the other static strings in this region.
        /// </summary>
        private static string strLanteniaFilZENMEVEL = null;
        #endregion

    }
}
