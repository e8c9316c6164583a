// Stand-in for the SpreadsheetGear spreadsheet component (Factory, IWorkbook, IWorksheets, IWorksheet, IRange and the search enums), as AI_ExcelSSG (011) uses it, over ClosedXML: xlsx files only.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using ClosedXML.Excel;

namespace SpreadsheetGear
{
    /// <summary>
    /// Values is the only member in this stub; SpreadsheetGear's FindLookIn, like Excel's, also has
    /// Formulas.
    /// </summary>
    public enum FindLookIn
    {
        Values
    }

    /// <summary>
    /// Whole is the only member in this stub; SpreadsheetGear also has Part, which matches the text
    /// anywhere in a cell's value.
    /// </summary>
    public enum LookAt
    {
        Whole
    }

    public enum SearchOrder
    {
        ByRows,
        ByColumns
    }

    public enum SearchDirection
    {
        /// <summary>
        /// Next is the only member in this stub; SpreadsheetGear also has Previous, which searches
        /// backwards.
        /// </summary>
        Next
    }

    public static class Factory
    {
        /// <summary>Opens an xlsx workbook; text entered through IRange.Formula is read in the given culture.</summary>
        public static IWorkbook GetWorkbook(string fileName, CultureInfo culture)
        {
            return new Workbook(new XLWorkbook(fileName), culture);
        }
    }

    public interface IWorkbook
    {
        IWorksheets Worksheets { get; }

        /// <summary>Saves to the file the workbook was opened from.</summary>
        void Save();
        void Close();
    }

    public interface IWorksheets
    {
        int Count { get; }

        /// <summary>0-based.</summary>
        IWorksheet this[int index] { get; }

        /// <summary>Adds a sheet after the last one and makes it the workbook's active sheet.</summary>
        IWorksheet Add();
    }

    public interface IWorksheet
    {
        string Name { get; set; }

        /// <summary>All cells of the sheet; Range is the same.</summary>
        IRange Cells { get; }
        IRange Range { get; }
        void Protect(string password);
        void Unprotect(string password);
    }

    /// <summary>A block of cells. Rows and columns are 0-based and, in the indexers, relative to the block's first cell.</summary>
    public interface IRange
    {
        IRange this[int row, int column] { get; }
        IRange this[int row1, int column1, int row2, int column2] { get; }

        /// <summary>An A1 reference such as "A1" or "A1:B10".</summary>
        IRange this[string address] { get; }

        /// <summary>
        /// The first cell's value: double for numbers, dates and times (as Excel's serial day
        /// number), bool, string, or null when empty. Setting it sets every cell of the block;
        /// a string stays text.
        /// </summary>
        object Value { get; set; }

        /// <summary>Text starting with "=" is a formula; other text is entered as typed: a number or date of the workbook's culture, else text.</summary>
        string Formula { get; set; }
        string NumberFormat { get; set; }
        double ColumnWidth { get; set; }
        IRange EntireRow { get; }
        IRange EntireColumn { get; }
        int Row { get; }
        int Column { get; }
        int RowCount { get; }
        int ColumnCount { get; }
        void Merge();

        /// <summary>Removes the rows (or columns) of an EntireRow (EntireColumn) block; other blocks shift the cells below up.</summary>
        void Delete();

        /// <summary>Copies values and formats to the block starting at the destination's first cell.</summary>
        void Copy(IRange destination);

        /// <summary>
        /// The first cell after "after" (in the given order, wrapping round to the block's start)
        /// whose value, as text, is the whole of what; null if none.
        /// </summary>
        IRange Find(object what, IRange after, FindLookIn lookIn, LookAt lookAt, SearchOrder order, SearchDirection direction, bool matchCase);
    }

    internal sealed class Workbook : IWorkbook
    {
        internal readonly XLWorkbook Book;
        internal readonly CultureInfo Culture;
        private readonly Dictionary<IXLWorksheet, Worksheet> m_sheets = new Dictionary<IXLWorksheet, Worksheet>();

        internal Workbook(XLWorkbook book, CultureInfo culture)
        {
            Book = book;
            Culture = culture ?? CultureInfo.CurrentCulture;
        }

        public IWorksheets Worksheets
        {
            get { return new WorksheetList(this); }
        }

        internal Worksheet Wrap(IXLWorksheet sheet)
        {
            Worksheet wrapped;
            if (!m_sheets.TryGetValue(sheet, out wrapped))
            {
                wrapped = new Worksheet(this, sheet);
                m_sheets.Add(sheet, wrapped);
            }
            return wrapped;
        }

        /// <summary>The sheet marked active in the file, else the first.</summary>
        internal IWorksheet ActiveSheet
        {
            get
            {
                IXLWorksheet sheet = Book.Worksheets.FirstOrDefault(s => s.TabActive) ?? Book.Worksheets.FirstOrDefault();
                return sheet == null ? null : Wrap(sheet);
            }
        }

        internal void Activate(IXLWorksheet active)
        {
            foreach (IXLWorksheet sheet in Book.Worksheets)
            {
                sheet.TabActive = sheet == active;
                sheet.TabSelected = sheet == active;
            }
        }

        public void Save()
        {
            Book.Save();
        }

        public void Close()
        {
            Book.Dispose();
        }
    }

    internal sealed class WorksheetList : IWorksheets
    {
        private readonly Workbook m_book;

        internal WorksheetList(Workbook book)
        {
            m_book = book;
        }

        public int Count
        {
            get { return m_book.Book.Worksheets.Count; }
        }

        public IWorksheet this[int index]
        {
            get { return m_book.Wrap(m_book.Book.Worksheet(index + 1)); }
        }

        public IWorksheet Add()
        {
            int n = Count + 1;
            while (m_book.Book.Worksheets.Any(s => string.Equals(s.Name, "Sheet" + n, StringComparison.OrdinalIgnoreCase))) n++;
            IXLWorksheet sheet = m_book.Book.Worksheets.Add("Sheet" + n);
            m_book.Activate(sheet);
            return m_book.Wrap(sheet);
        }
    }

    internal sealed class Worksheet : IWorksheet
    {
        internal readonly Workbook Workbook;
        internal readonly IXLWorksheet Sheet;

        internal Worksheet(Workbook workbook, IXLWorksheet sheet)
        {
            Workbook = workbook;
            Sheet = sheet;
        }

        public string Name
        {
            get { return Sheet.Name; }
            set { Sheet.Name = value; }
        }

        public IRange Cells
        {
            get { return new CellRange(this, 1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber); }
        }

        public IRange Range
        {
            get { return Cells; }
        }

        public void Protect(string password)
        {
            Sheet.Protect(password);
        }

        public void Unprotect(string password)
        {
            Sheet.Unprotect(password);
        }
    }

    /// <summary>Rows r1..r2 and columns c1..c2 of a sheet, 1-based as ClosedXML counts.</summary>
    internal sealed class CellRange : IRange
    {
        private readonly Worksheet m_sheet;
        private readonly int m_r1, m_c1, m_r2, m_c2;

        internal CellRange(Worksheet sheet, int r1, int c1, int r2, int c2)
        {
            m_sheet = sheet;
            m_r1 = r1;
            m_c1 = c1;
            m_r2 = r2;
            m_c2 = c2;
        }

        private IXLRange Xl
        {
            get { return m_sheet.Sheet.Range(m_r1, m_c1, m_r2, m_c2); }
        }

        private IXLCell First
        {
            get { return m_sheet.Sheet.Cell(m_r1, m_c1); }
        }

        private CultureInfo Culture
        {
            get { return m_sheet.Workbook.Culture; }
        }

        public IRange this[int row, int column]
        {
            get { return new CellRange(m_sheet, m_r1 + row, m_c1 + column, m_r1 + row, m_c1 + column); }
        }

        public IRange this[int row1, int column1, int row2, int column2]
        {
            get { return new CellRange(m_sheet, m_r1 + row1, m_c1 + column1, m_r1 + row2, m_c1 + column2); }
        }

        public IRange this[string address]
        {
            get
            {
                IXLRangeAddress a = m_sheet.Sheet.Range(address).RangeAddress;
                return new CellRange(m_sheet, m_r1 - 1 + a.FirstAddress.RowNumber, m_c1 - 1 + a.FirstAddress.ColumnNumber,
                    m_r1 - 1 + a.LastAddress.RowNumber, m_c1 - 1 + a.LastAddress.ColumnNumber);
            }
        }

        public object Value
        {
            // This stub reads only the first cell, even for a block of many cells.
            // SpreadsheetGear, like Excel, returns a two-dimensional array of all the values for
            // such a block.
            get { return ValueOf(First); }
            set
            {
                foreach (IXLCell cell in Xl.Cells(false))
                {
                    if (value == null) cell.Clear(XLClearOptions.Contents);
                    else if (value is string) cell.SetValue((string)value);
                    else if (value is bool) cell.SetValue((bool)value);
                    else if (value is DateTime) cell.SetValue((DateTime)value);
                    else cell.SetValue(Convert.ToDouble(value, CultureInfo.InvariantCulture));
                }
            }
        }

        private static object ValueOf(IXLCell cell)
        {
            if (cell.IsEmpty()) return null;
            object value = cell.Value;
            if (value is DateTime) return ((DateTime)value).ToOADate();
            if (value is TimeSpan) return ((TimeSpan)value).TotalDays;
            if (value is string && ((string)value).Length == 0 && !cell.HasFormula) return null;
            return value;
        }

        public string Formula
        {
            get
            {
                IXLCell cell = First;
                return cell.HasFormula ? "=" + cell.FormulaA1 : Convert.ToString(ValueOf(cell), Culture);
            }
            set
            {
                foreach (IXLCell cell in Xl.Cells(false))
                {
                    Enter(cell, value ?? "");
                }
            }
        }

        private void Enter(IXLCell cell, string text)
        {
            double number;
            DateTime date;
            if (text.StartsWith("=") && text.Length > 1)
            {
                cell.FormulaA1 = text.Substring(1);
            }
            else if (text.Length == 0)
            {
                cell.Clear(XLClearOptions.Contents);
            }
            else if (double.TryParse(text, NumberStyles.Float | NumberStyles.AllowThousands, Culture, out number))
            {
                cell.SetValue(number);
            }
            else if (DateTime.TryParseExact(text, DateFormats(), Culture, DateTimeStyles.AllowWhiteSpaces, out date))
            {
                cell.SetValue(date);
            }
            else
            {
                cell.SetValue(text);
            }
        }

        private string[] DateFormats()
        {
            DateTimeFormatInfo f = Culture.DateTimeFormat;
            return f.GetAllDateTimePatterns('d').Concat(f.GetAllDateTimePatterns('g')).Concat(f.GetAllDateTimePatterns('G')).ToArray();
        }

        public string NumberFormat
        {
            get { return First.Style.NumberFormat.Format; }
            set { Xl.Style.NumberFormat.Format = value; }
        }

        public double ColumnWidth
        {
            get { return m_sheet.Sheet.Column(m_c1).Width; }
            set
            {
                for (int c = m_c1; c <= m_c2; c++) m_sheet.Sheet.Column(c).Width = value;
            }
        }

        public IRange EntireRow
        {
            get { return new CellRange(m_sheet, m_r1, 1, m_r2, XLHelper.MaxColumnNumber); }
        }

        public IRange EntireColumn
        {
            get { return new CellRange(m_sheet, 1, m_c1, XLHelper.MaxRowNumber, m_c2); }
        }

        public int Row
        {
            get { return m_r1 - 1; }
        }

        public int Column
        {
            get { return m_c1 - 1; }
        }

        public int RowCount
        {
            get { return m_r2 - m_r1 + 1; }
        }

        public int ColumnCount
        {
            get { return m_c2 - m_c1 + 1; }
        }

        public void Merge()
        {
            Xl.Merge();
        }

        /// <summary>
        /// In this stub, any block that is not entire rows or columns always shifts up.
        /// SpreadsheetGear's Delete without a direction, like Excel's, chooses up or left from the
        /// block's shape.
        /// </summary>
        public void Delete()
        {
            if (m_c1 == 1 && m_c2 == XLHelper.MaxColumnNumber) m_sheet.Sheet.Rows(m_r1, m_r2).Delete();
            else if (m_r1 == 1 && m_r2 == XLHelper.MaxRowNumber) m_sheet.Sheet.Columns(m_c1, m_c2).Delete();
            else Xl.Delete(XLShiftDeletedCells.ShiftCellsUp);
        }

        public void Copy(IRange destination)
        {
            Xl.CopyTo(((CellRange)destination).First);
        }

        /// <summary>
        /// This stub never reads lookIn, lookAt or direction. Each search compares a value's whole
        /// text, forward, which matches the only members the enums define here. matchCase is
        /// honoured.
        /// </summary>
        public IRange Find(object what, IRange after, FindLookIn lookIn, LookAt lookAt, SearchOrder order, SearchDirection direction, bool matchCase)
        {
            string text = Convert.ToString(what, Culture);
            StringComparison comparison = matchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            Func<int, int, long> key = (r, c) => order == SearchOrder.ByRows
                ? (long)r * (XLHelper.MaxColumnNumber + 1) + c
                : (long)c * (XLHelper.MaxRowNumber + 1) + r;

            var hits = new List<IXLCell>();
            foreach (IXLCell cell in Xl.CellsUsed())
            {
                string cellText;
                try
                {
                    cellText = Convert.ToString(ValueOf(cell), Culture);
                }
                catch (Exception)
                {
                    continue; // a formula ClosedXML cannot evaluate matches nothing
                }
                if (string.Equals(cellText, text, comparison)) hits.Add(cell);
            }
            if (hits.Count == 0) return null;

            hits.Sort((a, b) => key(a.Address.RowNumber, a.Address.ColumnNumber).CompareTo(key(b.Address.RowNumber, b.Address.ColumnNumber)));
            var start = (CellRange)(after ?? this);
            long startKey = key(start.m_r1, start.m_c1);
            IXLCell found = hits.FirstOrDefault(c => key(c.Address.RowNumber, c.Address.ColumnNumber) > startKey) ?? hits[0];
            return new CellRange(m_sheet, found.Address.RowNumber, found.Address.ColumnNumber, found.Address.RowNumber, found.Address.ColumnNumber);
        }
    }
}
