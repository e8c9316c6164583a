/*
 * Wraps a SpreadsheetGear WorkbookView so callers can open a workbook, pick a worksheet and read
 * or write cells using 1-based row and column numbers, which it converts to the library's 0-based
 * indices. State is shared through fields: openFile sets the workbook, getWorksheets caches its
 * sheet collection, and findWorksheetByName selects the current sheet. Every cell, format, row and
 * column method works on that current sheet, so these calls must come in this order. Each library
 * access sits between a get-lock and release-lock pair. Key-value helpers search a key column for
 * a whole-cell match and read or write the cell beside it.
 */
using System;
using System.Windows.Forms;
using System.IO;

namespace MiroRo.Misc
{
    public class AI_ExcelSSG
    {
        /// <summary>
        /// Holds the active workbook and active worksheet shown to the user. It also provides the
        /// GetLock/ReleaseLock pair used around every library access.
        /// </summary>
        private SpreadsheetGear.Windows.Forms.WorkbookView m_Application;
        private SpreadsheetGear.IWorkbook m_Workbook;
        private SpreadsheetGear.IWorksheets m_Worksheets;
        /// <summary>
        /// The current sheet that all cell methods read and write. It is set by
        /// findWorksheetByName, addWorkSheet and duplicateWorkSheet, and cleared by reset.
        /// </summary>
        private SpreadsheetGear.IWorksheet m_Worksheet;
        /// <summary>
        /// True while this wrapper holds the view's lock. SSG_GetLock and SSG_ReleaseLock use it to
        /// avoid calling GetLock twice or releasing a lock that was never taken.
        /// </summary>
        private bool m_bLocked;
        private string m_strDebugLogFile = "";
        private bool m_bDebugLog;
        private bool m_bVisible;
        private bool m_bSaveChanges = true;
        /// <summary>
        /// Index of the last sheet matched by findWorksheetByName. A follow-up search with
        /// bFindNext resumes one past it; a search without bFindNext resets it to -1.
        /// </summary>
        private int m_iFindWorkSheetByNameLastPos;


        private string m_strEmptyString;


        /// <summary>
        /// Creates the view immediately, so every instance has a non-null m_Application before any
        /// other method runs.
        /// </summary>
        public AI_ExcelSSG()
        {
            initDebugLogFile();
            startExcel();
        }

        public AI_ExcelSSG(bool bVisible) : this()
        {
            m_bVisible = bVisible;
        }

        /// <summary>
        /// After the chained constructors finish, sets the log path and switches logging on, so
        /// later calls such as setzeDatenZeile append lines to this file.
        /// </summary>
        public AI_ExcelSSG(string strDebugLogFile, bool bVisible) : this(bVisible)
        {
            m_strDebugLogFile = strDebugLogFile;
            m_bDebugLog = true;
        }
        private void initDebugLogFile()
        {
            // Logging is enabled only when a path is set and the START line can actually be
            // written.
            if (m_strDebugLogFile != string.Empty)
            {
                m_bDebugLog = writeDebugLogFile("START");
            }
        }

        #region DEBUG
        /// <summary>
        /// Appends one line to the log and returns false on any exception rather than throwing. The
        /// timestamp prefix "dd.MM.yyyy HH:mm:ss: " is 21 characters wide, and each CRLF in the
        /// text is preceded by that many spaces.
        /// </summary>
        private bool writeDebugLogFile(string strText)
        {
            try
            {
                // The second argument opens the file in append mode, so earlier entries are kept.
                StreamWriter objFile = new StreamWriter(m_strDebugLogFile, true);
                objFile.WriteLine(string.Format("{0}: {1}", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss"),
                    strText.Replace("\r\n", new string(' ', 21) + "\r\n")));
                objFile.Flush();
                objFile.Close();
                return true;
            }
            catch
            {
                return false;
            }
        }
        #endregion
        public void setVisible(bool bVisible)
        {
            m_bVisible = bVisible;
            m_Application.Visible = m_bVisible;
        }

        // If a cell's value equals m_strEmptyString, the cell is treated as empty.
        // If m_strEmptyString is null there is no special value.
        public string EmptyString
        {
            get { return m_strEmptyString; }
            set { m_strEmptyString = value; }
        }


        private void startExcel()
        {
            // The view is created only once, so calling this again just reapplies the visibility
            // flag.
            if (m_Application == null)
            {
                m_Application = new SpreadsheetGear.Windows.Forms.WorkbookView();
            }
            m_Application.Visible = m_bVisible;
        }
        public void stopExcel()
        {
        }
        /// <summary>
        /// The lock is not counted. A second call while it is held does nothing, and a single
        /// SSG_ReleaseLock ends it however many times this was called.
        /// </summary>
        private void SSG_GetLock()
        {
            if (!m_bLocked)
            {
                m_Application.GetLock();
            }
            m_bLocked = true;
        }
        private void SSG_ReleaseLock()
        {
            if (m_bLocked)
            {
                m_Application.ReleaseLock();
            }
            m_bLocked = false;
        }
        /// <summary>
        /// Acts on the current sheet chosen by findWorksheetByName, addWorkSheet or
        /// duplicateWorkSheet.
        /// </summary>
        public void SSG_Unprotect(string Passwort)
        {
            SSG_GetLock();
            m_Worksheet.Unprotect(Passwort);
            SSG_ReleaseLock();
        }
        public void SSG_Protect(string Passwort)
        {
            SSG_GetLock();
            m_Worksheet.Protect(Passwort);
            SSG_ReleaseLock();
        }
        /// <summary>
        /// Loads the file through Factory.GetWorkbook, parsing under the current culture, and makes
        /// it both the view's active workbook and the wrapper's m_Workbook. There is no catch
        /// block, so a load failure surfaces as an exception instead of a false return. The finally
        /// block still releases the lock. After this call, getWorksheets and findWorksheetByName
        /// must run before any cell access.
        /// </summary>
        public bool openFile(string strFileName, string strPassword, bool bReadonly = false)
        {
            bool bOpenFileSucessful = false;
            SSG_GetLock();
            try
            {
                SpreadsheetGear.IWorkbook book; 
                book = SpreadsheetGear.Factory.GetWorkbook(strFileName, System.Globalization.CultureInfo.CurrentCulture);
                m_Application.ActiveWorkbook = book;
                m_Workbook = book;
                bOpenFileSucessful = true;
            }
            finally
            {
                SSG_ReleaseLock();
            }
            return bOpenFileSucessful;
        }
        /// <summary>
        /// Returns false when no workbook is open. If Save throws, it shows a German error message
        /// box, returns false, and the lock is still released in finally.
        /// </summary>
        public bool saveFile(bool bSaveChanges = true)
        {
            bool bSaveFileSucessfull = false;
            if (m_Workbook != null)
            {
                SSG_GetLock();
                try
                {
                    m_Workbook.Save();
                    bSaveFileSucessfull = true;
                }
                catch
                {
                    MessageBox.Show("Die Änderungen konnten nicht gespeichert werden, weil die Datei " +
                    "wahrscheinlich von einem anderen Benutzer geöffnet ist! Stellen Sie sicher dass die " +
                    "Datei von keinem anderen Benutzer geöffnet ist und übertragen Sie Daten " +
                    "dann nochmal.", "ACHTUNG", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                finally
                {
                    SSG_ReleaseLock();
                }
            }
            return bSaveFileSucessfull;
        }
        /// <summary>
        /// The workbook is closed whether or not the save succeeded. The result is true only when a
        /// save was requested and succeeded, so closeFile(false) returns false even though it
        /// closed the file. m_Workbook keeps its reference afterwards; call reset to clear it.
        /// </summary>
        public bool closeFile(bool bSaveChanges = true)
        {
            bool bCloseFileSucessfull = false;
            m_bSaveChanges = bSaveChanges;
            if (m_Workbook != null)
            {
                SSG_GetLock();
                if (m_bSaveChanges)
                {
                    try
                    {
                        m_Workbook.Save();
                        bCloseFileSucessfull = true;
                    }
                    catch
                    {
                        MessageBox.Show("Die Änderungen konnten nicht gespeichert werden, weil die Datei " +
                        "wahrscheinlich von einem anderen Benutzer geöffnet ist! Stellen Sie sicher dass die " +
                        "Datei von keinem anderen Benutzer geöffnet ist und übertragen Sie Daten " +
                        "dann nochmal.", "ACHTUNG", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                    m_bSaveChanges = false;
                }
                m_Workbook.Close();
                SSG_ReleaseLock();
            }
            return bCloseFileSucessfull;
        }
        /// <summary>
        /// Drops the sheet, sheet collection and workbook references without closing anything. Cell
        /// methods then return false until a workbook and sheet are selected again.
        /// </summary>
        public void reset()
        {
            m_Worksheet = null;
            m_Worksheets = null;
            m_Workbook = null;
        }
        /// <summary>
        /// Caches the workbook's sheet collection in m_Worksheets, which findWorksheetByName needs.
        /// Returns 0 when no workbook is open.
        /// </summary>
        public int getWorksheets()
        {
            int iReturn = 0;
            if (m_Workbook != null)
            {
                SSG_GetLock();
                try
                {
                    m_Worksheets = m_Workbook.Worksheets;
                    iReturn = m_Worksheets.Count;
                }
                finally
                {
                    SSG_ReleaseLock();
                }
            }
            return iReturn;
        }
        /// <summary>
        /// Runs only when a current sheet already exists. It adds a sheet, then takes whatever
        /// sheet the view reports as active, makes it current and renames it.
        /// </summary>
        public string addWorkSheet(string strWorksheetName)
        {
            string strAddWorkSheetSucessfull = string.Empty;
            if (m_Worksheet != null)
            {
                SSG_GetLock();
                try
                {

                    m_Workbook.Worksheets.Add();
                    m_Worksheets = m_Workbook.Worksheets;
                    m_Worksheet = m_Application.ActiveSheet;
                    m_Worksheet.Name = strWorksheetName;
                }
                finally
                {
                    SSG_ReleaseLock();
                }
            }
            return strAddWorkSheetSucessfull;
        }
        /// <summary>
        /// Unlike the cell methods, the row and column bounds here are passed to the library
        /// unchanged, so they are 0-based. The block is copied to the same position on a new sheet.
        /// Widths are then copied column by column for columns iStartColumn through iEndColumn
        /// inclusive. Afterwards the view's active sheet becomes current and is renamed.
        /// </summary>
        public string duplicateWorkSheet(string strWorksheetName, int iStartRow, int iStartColumn, int iEndRow, int iEndColumn)
        {
            string strAddWorkSheetSucessfull = string.Empty;
            if (m_Worksheet != null)
            {
                SSG_GetLock();
                try
                {
                    SpreadsheetGear.IRange m_Range;
                    SpreadsheetGear.IWorksheet m_Worksheet_New;
                    m_Range = m_Worksheet.Cells;
                    m_Worksheet_New = m_Workbook.Worksheets.Add();
                    m_Range[iStartRow, iStartColumn, iEndRow, iEndColumn].Copy(m_Worksheet_New.Cells[iStartRow, iStartColumn]);

                    for (int iColNW = iStartColumn; iColNW <= iEndColumn; iColNW++)
                    {
                        // Set width of new column
                        m_Worksheet_New.Cells[0, iColNW].ColumnWidth = m_Worksheet.Cells[0,iColNW].ColumnWidth;
                    }

                    m_Worksheets = m_Workbook.Worksheets;
                    m_Worksheet = m_Application.ActiveSheet;
                    m_Worksheet.Name = strWorksheetName;
                }
                finally
                {
                    SSG_ReleaseLock();
                }
            }
            return strAddWorkSheetSucessfull;
        }
        public bool findWorksheetByName(string strWorksheetName)
        {
            return findWorksheetByName(strWorksheetName, false, false);
        }
        public bool findWorksheetByName(string strWorksheetName, bool bAllowPartialName)
        {
            return findWorksheetByName(strWorksheetName, bAllowPartialName, false);
        }
        /// <summary>
        /// Requires m_Worksheets from getWorksheets; otherwise it returns false. Example: with
        /// sheets "Data1" and "Data2", a partial search for "Data" matches index 0, the same call
        /// with bFindNext matches index 1, and a third returns false. The failed search leaves the
        /// position at 1.
        /// </summary>
        public bool findWorksheetByName(string strWorksheetName, bool bAllowPartialName, bool bFindNext)
        {
            bool bWSFound = false;
            int iBegin = 0;
            if (!bFindNext)
            {
                m_iFindWorkSheetByNameLastPos = -1;
            }
            iBegin = m_iFindWorkSheetByNameLastPos + 1;
            if (m_Worksheets != null)
            {
                SSG_GetLock();
                try
                {
                    for (int i = iBegin; i <= (m_Worksheets.Count - 1); i++)
                    {
                        // The current sheet is reassigned on every step. After a failed search it
                        // is left at the last sheet examined, while the view's active sheet is
                        // unchanged.
                        m_Worksheet = m_Worksheets[i];
                        // A partial match means the sheet name starts with the given text. An
                        // exact match is always accepted.
                        if ((bAllowPartialName && m_Worksheet.Name.StartsWith(strWorksheetName)) ||
                                m_Worksheet.Name == strWorksheetName)
                        {
                            m_Application.ActiveWorksheet = m_Worksheets[i];
                            m_iFindWorkSheetByNameLastPos = i;
                            bWSFound = true;
                            break;
                        }
                    }
                }
                finally
                {
                    SSG_ReleaseLock();
                }
            }
            return bWSFound;
        }
        /// <summary>
        /// Reports the wrapper's current sheet. After a failed findWorksheetByName, this may differ
        /// from the sheet the view shows.
        /// </summary>
        public string getActiveWorkSheetName()
        {
            string strReturn = string.Empty;
            if (m_Worksheet != null)
            {
                SSG_GetLock();
                try
                {
                    strReturn = m_Worksheet.Name;
                }
                finally
                {
                    SSG_ReleaseLock();
                }
            }
            return strReturn;
        }
        /// <summary>
        /// Row and column are 1-based, so (1,1) reads A1 at library index [0,0]. An empty cell
        /// yields an empty string and still returns true. A value equal to EmptyString is also
        /// turned into an empty string. False means no current sheet, or a row or column below 1.
        /// </summary>
        public bool getCellValue(int iRow, int iColumn, ref string strValue)
        {
            bool bReturn = false;
            strValue = string.Empty;
            if (m_Worksheet != null && iRow >= 1 && iColumn >= 1)
            {
                SSG_GetLock();
                try
                {
                    strValue = Convert.ToString(m_Worksheet.Cells[iRow - 1, iColumn - 1].Value);
                    if (m_strEmptyString != null && strValue == m_strEmptyString)
                    {
                        strValue = string.Empty;
                    }
                    bReturn = true;
                }
                finally
                {
                    SSG_ReleaseLock();
                }
            }
            return bReturn;
        }
        public bool getCellValue(int iRow, int iColumn, ref int iValue)
        {
            return getCellValue(iRow, iColumn, ref iValue, true);
        }
        /// <summary>
        /// With bEmptyIsZero, an empty cell gives 0 and true; otherwise it gives false and leaves
        /// iValue untouched. Text that Convert.ToInt32 rejects, such as "3.5", returns false.
        /// </summary>
        public bool getCellValue(int iRow, int iColumn, ref int iValue, bool bEmptyIsZero)
        {
            bool bReturn = false;
            string strHelp = string.Empty;
            if (getCellValue(iRow, iColumn, ref strHelp))
            {
                if (m_strEmptyString != null && strHelp == m_strEmptyString)
                {
                    strHelp = string.Empty;
                }
                if (strHelp == null || strHelp == string.Empty)
                {
                    if (bEmptyIsZero)
                    {
                        iValue = 0;
                        bReturn = true;
                    }
                }
                else
                {
                    try
                    {
                        iValue = Convert.ToInt32(strHelp);
                        bReturn = true;
                    }
                    catch
                    {
                    }
                }
            }
            return bReturn;
        }
        public bool getCellValue(int iRow, int iColumn, ref double dValue)
        {
            return getCellValue(iRow, iColumn, ref dValue, true);
        }
        public bool getCellValue(int iRow, int iColumn, ref double dValue, bool bEmptyIsZero)
        {
            bool bReturn = false;
            string strHelp = string.Empty;
            if (getCellValue(iRow, iColumn, ref strHelp))
            {
                if (m_strEmptyString != null && strHelp == m_strEmptyString)
                {
                    strHelp = string.Empty;
                }
                if (strHelp == null || strHelp == string.Empty)
                {
                    if (bEmptyIsZero)
                    {
                        dValue = 0.0;
                        bReturn = true;
                    }
                }
                else
                {
                    try
                    {
                        dValue = Convert.ToDouble(strHelp);
                        bReturn = true;
                    }
                    catch
                    {
                    }
                }
            }
            return bReturn;
        }
        /// <summary>
        /// An empty cell always returns false here. Text containing a dot is parsed as a date
        /// string; otherwise the text is read as a day count from the spreadsheet's serial-date
        /// system.
        /// </summary>
        public bool getCellValue(int iRow, int iColumn, ref DateTime dtValue)
        {
            bool bReturn = false;
            string strHelp = string.Empty;
            if (getCellValue(iRow, iColumn, ref strHelp))
            {
                if (m_strEmptyString != null && strHelp == m_strEmptyString)
                {
                    strHelp = string.Empty;
                }
                if (strHelp == null || strHelp == string.Empty)
                {
                    bReturn = false;
                }
                else
                {
                    try
                    {
                        if (strHelp.IndexOf(".") > -1)
                        {
                            dtValue = Convert.ToDateTime(strHelp);
                        }
                        else
                        {
                            int intDays = Convert.ToInt32(strHelp);
                            // Excel erkennt den 1900 als Sschaltjahr!!!
                            if (intDays > 59)
                            {
                                intDays = intDays - 1;
                            }
                            dtValue = new DateTime(1899, 12, 31);
                            dtValue = dtValue.AddDays(intDays);  // ACHTUNG: TAGE AUS EXCEL!!!!

                        }
                        bReturn = true;
                    }
                    catch
                    {
                        bReturn = false;
                    }
                }
            }
            return bReturn;
        }
        /// <summary>
        /// Like every setter here, it converts the 1-based row and column to 0-based indices and
        /// returns false when there is no current sheet or an index is below 1.
        /// </summary>
        public bool setCellValue(int iRow, int iColumn, string strValue)
        {
            bool bReturn = false;
            if (m_Worksheet != null && iRow >= 1 && iColumn >= 1)
            {
                SSG_GetLock();
                try
                {
                    m_Worksheet.Cells[iRow - 1, iColumn - 1].Value = strValue;
                    bReturn = true;
                }
                finally
                {
                    SSG_ReleaseLock();
                }
            }
            return bReturn;
        }
        public bool setCellValue(int iRow, int iColumn, double dValue)
        {
            bool bReturn = false;
            if (m_Worksheet != null && iRow >= 1 && iColumn >= 1)
            {
                SSG_GetLock();
                try
                {
                    m_Worksheet.Cells[iRow - 1, iColumn - 1].Value = dValue;
                    bReturn = true;
                }
                finally
                {
                    SSG_ReleaseLock();
                }
            }
            return bReturn;
        }
        public bool setCellValue(int iRow, int iColumn, int iValue)
        {
            bool bReturn = false;
            if (m_Worksheet != null && iRow >= 1 && iColumn >= 1)
            {
                SSG_GetLock();
                try
                {
                    m_Worksheet.Cells[iRow - 1, iColumn - 1].Value = iValue;
                    bReturn = true;
                }
                finally
                {
                    SSG_ReleaseLock();
                }
            }
            return bReturn;
        }
        /// <summary>
        /// The text is stored as the cell's formula. Whether it is a formula or a constant depends
        /// on its content, such as a leading "=".
        /// </summary>
        public bool setCellFormula(int iRow, int iColumn, string strFormula)
        {
            bool bReturn = false;
            if (m_Worksheet != null && iRow >= 1 && iColumn >= 1)
            {
                SSG_GetLock();
                try
                {
                    m_Worksheet.Cells[iRow - 1, iColumn - 1].Formula = strFormula;
                    bReturn = true;
                }
                finally
                {
                    SSG_ReleaseLock();
                }

            }
            return bReturn;
        }
        public bool setCellNumberFormat(int iRow, int iColumn, string strFormat)
        {
            bool bReturn = false;
            if (m_Worksheet != null && iRow >= 1 && iColumn >= 1)
            {
                SSG_GetLock();
                try
                {
                    m_Worksheet.Cells[iRow - 1, iColumn - 1].NumberFormat = strFormat;
                    bReturn = true;
                }
                finally
                {
                    SSG_ReleaseLock();
                }

            }
            return bReturn;
        }
        /// <summary>
        /// Both corners are 1-based. The block they span is merged as one range.
        /// </summary>
        public bool mergeCells(int iRow1, int iColumn1, int iRow2, int iColumn2)
        {
            bool bReturn = false;
            if (m_Worksheet != null && iRow1 >= 1 && iColumn1 >= 1 && iRow2 >= 1 && iColumn2 >= 1)
            {
                SSG_GetLock();
                try
                {
                    m_Worksheet.Cells[iRow1 - 1, iColumn1 - 1, iRow2 - 1, iColumn2 - 1].Merge();
                    bReturn = true;
                }
                finally
                {
                    SSG_ReleaseLock();
                }
            }
            return bReturn;
        }
        /// <summary>
        /// Deletes 1-based rows iFirstRow through iLastRow inclusive, and the rows below move up.
        /// For example, deleteRows(2,3) removes rows 2 and 3. The range's first column is used only
        /// to reach the whole rows.
        /// </summary>
        public bool deleteRows(int iFirstRow, int iLastRow)
        {
            bool bReturn = false;
            if (m_Worksheet != null && iFirstRow >= 1 && iLastRow >= iFirstRow)
            {
                SSG_GetLock();
                try
                {
                    m_Worksheet.Cells[iFirstRow - 1, 0, iLastRow - 1, 0].EntireRow.Delete();
                    bReturn = true;
                }
                finally
                {
                    SSG_ReleaseLock();
                }
            }
            return bReturn;
        }
        /// <summary>
        /// Deletes 1-based columns iFirstColumn through iLastColumn inclusive, and the columns to
        /// the right shift left.
        /// </summary>
        public bool deleteColumns(int iFirstColumn, int iLastColumn)
        {
            bool bReturn = false;
            if (m_Worksheet != null && iFirstColumn >= 1 && iLastColumn >= iFirstColumn)
            {
                SSG_GetLock();
                try
                {
                    m_Worksheet.Cells[0, iFirstColumn - 1, 0, iLastColumn - 1].EntireColumn.Delete();
                    bReturn = true;
                }
                finally
                {
                    SSG_ReleaseLock();
                }
            }
            return bReturn;
        }
        public bool getRowColumnCount(ref int iRowCount, ref int iColumnCount)
        {
            bool bReturn = false;
            if (m_Worksheet != null)
            {
                SSG_GetLock();
                try
                {
                    // Cells spans the whole sheet grid, so the counts are the sheet's full
                    // dimensions, not the used area.
                    SpreadsheetGear.IRange importRange = m_Worksheet.Cells;
                    iRowCount = importRange.RowCount;
                    iColumnCount = importRange.ColumnCount;
                    bReturn = true;
                }
                finally
                {
                    SSG_ReleaseLock();
                }
            }
            return bReturn;
        }
        public int findDatarow(string strKey, int iColumn, string strIniFilename, string strIniRegion)
        {
            return findDatarow(strKey, iColumn, true, strIniFilename, strIniRegion);
        }
        public int findDatarow(string strKey, string strIniFilename, string strIniRegion)
        {
            return findDatarow(strKey, 1, true, strIniFilename, strIniRegion);
        }
        public int findDatarow(string strKey, int iColumn)
        {
            return findDatarow(strKey, iColumn, false, "", "");
        }
        public int findDatarow(string strKey)
        {
            return findDatarow(strKey, 1, false, "", "");
        }
        /// <summary>
        /// Returns a 1-based row, or 0 when nothing is found. With bIniVerwenden, the row comes
        /// from MiroRoNET.GetIni with 0 as the default, and the sheet is not read. Otherwise, the
        /// key column is searched down to a row limit.
        /// </summary>
        public int findDatarow(string strKey, int iColumn, bool bIniVerwenden, string strIniFilename, string strIniRegion)
        {
            int iReturn = 0;
            int iMaxZeile = 0;
            if (bIniVerwenden)
            {
                iReturn = MiroRo.MiroRoNET.GetIni(strIniRegion, strKey, 0, strIniFilename);
            }
            else
            {
                SpreadsheetGear.IRange rsuch = null;
                if (m_Worksheet != null)
                {
                    SSG_GetLock();
                    try
                    {
                        // If A1 holds "MaxZeile", B1 gives the last row to search; if B1 cannot be
                        // converted, the limit stays 0 and no search runs. Without that marker,
                        // rows 1 to 9999 are searched.
                        if (Convert.ToString(m_Worksheet.Range["A1"].Value) == "MaxZeile")
                        {
                            try
                            {
                                iMaxZeile = Convert.ToInt32(m_Worksheet.Range["B1"].Value);
                            }
                            catch
                            {
                            }
                        }
                        else
                        {
                            iMaxZeile = 9999;
                        }
                        if (iMaxZeile > 0)
                        {
                            // Only the key column is searched, for a whole-cell match of the value.
                            // Starting after its first cell means that cell is checked last, after
                            // the search wraps around.
                            rsuch = m_Worksheet.Cells[0, iColumn - 1, iMaxZeile - 1, iColumn - 1].Find(strKey, m_Worksheet.Cells[0, iColumn - 1], SpreadsheetGear.FindLookIn.Values, SpreadsheetGear.LookAt.Whole, SpreadsheetGear.SearchOrder.ByRows, SpreadsheetGear.SearchDirection.Next, false);

                            if (rsuch != null)
                            {
                                // Find reports a 0-based row, so adding 1 matches the 1-based
                                // numbering the getters and setters expect.
                                iReturn = Convert.ToInt32(rsuch.Row) + 1;
                            }
                        }
                    }
                    finally
                    {
                        SSG_ReleaseLock();
                    }
                }
            }
            return iReturn;
        }
        public int findDatacolumn(string strKey)
        {
            return findDatacolumn(strKey, 1);
        }

        /// <summary>
        /// Searches row iRow from column A to column ZZ for a whole-cell match of the key. Returns
        /// its 1-based column number, or 0 when the key is not found or there is no current sheet.
        /// </summary>
        public int findDatacolumn(string strKey, int iRow)
        {
            SpreadsheetGear.IRange rsuch = null;
            int iReturn = 0;
            if (m_Worksheet != null)
            {
                SSG_GetLock();
                try
                {
                    rsuch = m_Worksheet.Range[string.Format("A{0}:ZZ{0}", iRow)].Find(strKey, m_Worksheet.Cells[string.Format("A{0}", iRow)], SpreadsheetGear.FindLookIn.Values, SpreadsheetGear.LookAt.Whole, SpreadsheetGear.SearchOrder.ByColumns, SpreadsheetGear.SearchDirection.Next, false);

                    if (rsuch != null)
                    {
                        iReturn = Convert.ToInt32(rsuch.Column) + 1;
                    }
                }
                finally
                {
                    SSG_ReleaseLock();
                }
            }
            return iReturn;
        }
        public bool getDatarowValue(string strKey, ref string strValue)
        {
            return getDatarowValue(strKey, 1, ref strValue, 2);
        }
        /// <summary>
        /// By default the key is looked up in column A and the value is read from column B of the
        /// same row. The lookup and the read each take and release the lock separately.
        /// </summary>
        public bool getDatarowValue(string strKey, int iKeyColumn, ref string strValue, int iValueColumn)
        {
            bool bReturn = false;
            int iZeile = 0;
            iZeile = findDatarow(strKey, iKeyColumn);
            if (iZeile > 0)
            {
                if (getCellValue(iZeile, iValueColumn, ref strValue))
                {
                    if (m_strEmptyString != null && strValue == m_strEmptyString)
                    {
                        strValue = string.Empty;
                    }
                    bReturn = true;
                }
            }
            return bReturn;
        }
        public bool getDatarowValue(string strKey, ref int iValue)
        {
            return getDatarowValue(strKey, 1, ref iValue, 2);
        }
        /// <summary>
        /// Delegates to the integer getter with empty-as-zero, so an empty value cell yields 0 and
        /// true.
        /// </summary>
        public bool getDatarowValue(string strKey, int iKeyColumn, ref int iValue, int iValueColumn)
        {
            bool bReturn = false;
            int iZeile = 0;
            iZeile = findDatarow(strKey, iKeyColumn);
            if (iZeile > 0)
            {
                bReturn = getCellValue(iZeile, iValueColumn, ref iValue);
            }
            return bReturn;
        }
        public bool getDatarowValue(string strKey, ref double dValue)
        {
            return getDatarowValue(strKey, 1, ref dValue, 2);
        }
        public bool getDatarowValue(string strKey, int iKeyColumn, ref double iValue, int dValueColumn)
        {
            bool bReturn = false;
            int iZeile = 0;
            iZeile = findDatarow(strKey, iKeyColumn);
            if (iZeile > 0)
            {
                bReturn = getCellValue(iZeile, dValueColumn, ref iValue);
            }
            return bReturn;
        }
        /// <summary>
        /// Finds the key in column A and writes into column B (library column 1) of that row.
        /// Windows line breaks are reduced to "\n" before writing. The row search takes and
        /// releases the lock before this method takes it again.
        /// </summary>
        public bool setzeDatenZeile(string strSchluesselwort, string strInhalt)
        {
            bool bReturn = false;
            int iZeile = 0;
            iZeile = findDatarow(strSchluesselwort);
            if (iZeile > 0)
            {
                SSG_GetLock();
                try
                {
                    SpreadsheetGear.IRange Range;
                    Range = m_Worksheet.Cells;

                    if (m_bDebugLog)
                    {
                        writeDebugLogFile("SetzeDatenZeile(" + strSchluesselwort + "," + strInhalt + ") in Zeile " + Convert.ToString(iZeile));
                    }
                    m_Worksheet.Cells[iZeile - 1, 1].Formula = strInhalt.Replace("\r\n", "\n");
                    bReturn = true;
                }
                finally
                {
                    SSG_ReleaseLock();
                }
            }
            return bReturn;
        }
        /// <summary>
        /// Writes the array across the key's row starting at column B, so Inhalt[0] goes to B and
        /// Inhalt[1] to C. Nothing is written when the key is not found in column A.
        /// </summary>
        public void SetzeDatenZeile(string Schluesselwort, string[] Inhalt)
        {
            int iZeile = default;
            int iZaehler = default;

            iZeile = findDatarow(Schluesselwort);
            if (iZeile > 0)
            {
                SSG_GetLock();
                try
                {
                    SpreadsheetGear.IRange Range;
                    Range = m_Worksheet.Cells;
                    for (iZaehler = 0; iZaehler <= Inhalt.Length - 1; iZaehler++)
                    {
                        {
                            m_Worksheet.Cells[iZeile - 1, 1 + iZaehler].Formula = Inhalt[iZaehler];
                        }
                    }
                }
                finally
                {
                    SSG_ReleaseLock();
                }
            }
        }
    }
}
