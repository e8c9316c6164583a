/*
 * Extracts plain text from PDF files and merges several PDFs into one, using PDFsharp. getText
 * opens a file read-only and walks each page's content stream recursively through extractText,
 * keeping only the strings drawn by the Tj and TJ text operators. Merge opens each source in
 * import mode and copies its pages, in list order, into one new document via CopyPages. It then
 * saves that document and disposes all the documents. The instance part only carries the dispose
 * pattern inherited from AI_Modell, whose closeDateien hook does nothing here.
 */
using System;
using System.Collections.Generic;
using System.Management;
using System.Linq;
using System.Drawing.Imaging;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;
using PdfSharp.Pdf.Advanced;

namespace MiroRo.BrisaTia
{
    public class AI_PDF : AI_Modell
    {
        protected AI_PDF() : base() 
        {

        }
        /// <summary>
        /// Finalizer path: passing false skips closeDateien, which belongs to managed cleanup only.
        /// </summary>
        ~AI_PDF()
        {
            Dispose(false);
        }

        protected override void Dispose(Boolean disposing)
        {
            // The flag is set after either path, so a second Dispose call skips cleanup entirely.
            if (!this.m_bDisposed)
            {
                if (disposing)
                {
                    closeDateien();
                }
            }
            m_bDisposed = true;
        }

        public override void closeDateien()
        {

        }

        public static string getText(string strDatei)
        {
            string strAntwort = string.Empty;
            // Open the file
            PdfDocument document = PdfSharp.Pdf.IO.PdfReader.Open(strDatei, PdfDocumentOpenMode.ReadOnly);
            // Text of all pages is concatenated with no separator between pages or strings, so
            // word breaks appear only where the PDF's own strings contain spaces.
            foreach (PdfPage page in document.Pages)
            {
                // Get the content of the page
                PdfSharp.Pdf.Content.Objects.CObject c = PdfSharp.Pdf.Content.ContentReader.ReadContent(page);
                // A page's content is normally read as a sequence; a bare string result is still
                // taken as it is.
                if (c is PdfSharp.Pdf.Content.Objects.CString)
                {
                    PdfSharp.Pdf.Content.Objects.CString s = (PdfSharp.Pdf.Content.Objects.CString)c;
                    strAntwort = strAntwort + s.Value;
                }
                else if (c is PdfSharp.Pdf.Content.Objects.CSequence)
                {
                    strAntwort = strAntwort + extractText(c);
                }
            }
            return strAntwort;
        }
        private static string extractText(PdfSharp.Pdf.Content.Objects.CObject obj)
        {
            string strAntwort = string.Empty;
            if (obj is PdfSharp.Pdf.Content.Objects.COperator)
            {
                PdfSharp.Pdf.Content.Objects.COperator op = (PdfSharp.Pdf.Content.Objects.COperator)obj;
                // Only Tj (show a string) and TJ (show strings with spacing) contribute; every
                // other operator, including positioning ones, yields an empty string.
                if ((op.OpCode.Name == PdfSharp.Pdf.Content.Objects.OpCodeName.Tj.ToString()) ||
                    (op.OpCode.Name == PdfSharp.Pdf.Content.Objects.OpCodeName.TJ.ToString()))
                {
                    // TJ's operand mixes strings and kerning numbers; the recursion keeps strings
                    // and nested sequences, while numbers match no branch and add nothing.
                    foreach (PdfSharp.Pdf.Content.Objects.CObject cobj in op.Operands)
                    {
                        strAntwort = strAntwort + extractText(cobj);
                    }
                }
            }
            else if (obj is PdfSharp.Pdf.Content.Objects.CString)
            {
                return ((PdfSharp.Pdf.Content.Objects.CString)obj).Value;
            }
            else if (obj is PdfSharp.Pdf.Content.Objects.CSequence)
            {
                PdfSharp.Pdf.Content.Objects.CSequence seq = (PdfSharp.Pdf.Content.Objects.CSequence)obj;
                foreach (PdfSharp.Pdf.Content.Objects.CObject c in seq)
                {
                    strAntwort = strAntwort + extractText(c);
                }
            }
            return strAntwort;
        }

        public static bool Merge(List<string> aPDFFrom, string strPDFOut)
        {
            bool bAntwort = true;
            try
            {
                // The sources are held in this array so they are disposed only after Save has
                // written the pages imported from them.
                PdfDocument[] aOutputDocument = new PdfDocument[aPDFFrom.Count()];
                PdfDocument output = new PdfDocument();
                int zaehler = 0;
                foreach (var strPDF in aPDFFrom)
                {
                    aOutputDocument[zaehler] = PdfReader.Open(aPDFFrom[zaehler], PdfDocumentOpenMode.Import);
                    CopyPages(aOutputDocument[zaehler], output);
                    zaehler++;
                }
                output.Save(strPDFOut);

                foreach (var n in aOutputDocument)
                {
                    n.Dispose();
                }
                output.Dispose();
            }
            catch
            {
                // Any failure while opening, copying or saving ends here and is reported only as
                // false.
                bAntwort = false;
            }
            return bAntwort;
        }

        // Copies pages from one PDF document to another
        private static void CopyPages(PdfDocument Quelle, PdfDocument Ziel)
        {
            for (int idx = 0; idx < Quelle.PageCount; idx++)
            {
                Ziel.AddPage(Quelle.Pages[idx]);
            }
        }
    }
}
