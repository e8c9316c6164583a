// Stand-in for SpreadsheetGear's workbook view control (SpreadsheetGear.Windows.Forms.WorkbookView), as AI_ExcelSSG (011) uses it: the active workbook and sheet and the lock; it draws nothing, as no caller puts it on a form.
using System.Threading;

namespace SpreadsheetGear.Windows.Forms
{
    public class WorkbookView
    {
        private readonly object m_lock = new object();

        public bool Visible { get; set; }

        public IWorkbook ActiveWorkbook { get; set; }

        /// <summary>The active sheet of the active workbook, null without a workbook.</summary>
        public IWorksheet ActiveSheet
        {
            get
            {
                var book = ActiveWorkbook as Workbook;
                return book == null ? null : book.ActiveSheet;
            }
        }

        /// <summary>Setting it makes the sheet its workbook's active sheet and that workbook the view's.</summary>
        public IWorksheet ActiveWorksheet
        {
            get { return ActiveSheet; }
            set
            {
                var sheet = (Worksheet)value;
                ActiveWorkbook = sheet.Workbook;
                sheet.Workbook.Activate(sheet.Sheet);
            }
        }

        /// <summary>Takes the view's lock for this thread (re-entrant); each GetLock needs its ReleaseLock.</summary>
        public void GetLock()
        {
            Monitor.Enter(m_lock);
        }

        public void ReleaseLock()
        {
            Monitor.Exit(m_lock);
        }
    }
}
