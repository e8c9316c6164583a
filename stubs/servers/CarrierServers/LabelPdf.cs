// Stand-in for the carriers' label printing: writes a one-page PDF with the label's text lines.
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace CarrierServers
{
    public static class LabelPdf
    {
        static string Esc(string s)
        {
            var sb = new StringBuilder();
            foreach (char c in s ?? "")
            {
                if (c == '(' || c == ')' || c == '\\') sb.Append('\\').Append(c);
                else sb.Append(c < 256 && c >= 32 ? c : '?');
            }
            return sb.ToString();
        }

        /// <summary>A6-sized page (298x420 pt), Helvetica 10 pt, one text line per entry.</summary>
        public static byte[] Create(IEnumerable<string> lines)
        {
            var content = new StringBuilder("BT /F1 10 Tf 20 390 Td 13 TL\n");
            foreach (string l in lines) content.Append('(').Append(Esc(l)).Append(") Tj T*\n");
            content.Append("ET");
            Encoding latin1 = Encoding.GetEncoding("ISO-8859-1");
            byte[] stream = latin1.GetBytes(content.ToString());
            string[] objs =
            {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 298 420] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >> >>",
                null,
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>"
            };
            var ms = new MemoryStream();
            var offsets = new List<long>();
            void W(string t) { byte[] b = latin1.GetBytes(t); ms.Write(b, 0, b.Length); }
            W("%PDF-1.4\n");
            for (int i = 0; i < objs.Length; i++)
            {
                offsets.Add(ms.Position);
                W((i + 1) + " 0 obj\n");
                if (objs[i] != null) W(objs[i]);
                else
                {
                    W("<< /Length " + stream.Length + " >>\nstream\n");
                    ms.Write(stream, 0, stream.Length);
                    W("\nendstream");
                }
                W("\nendobj\n");
            }
            long xref = ms.Position;
            W("xref\n0 " + (objs.Length + 1) + "\n0000000000 65535 f \n");
            foreach (long o in offsets) W(o.ToString("D10") + " 00000 n \n");
            W("trailer\n<< /Size " + (objs.Length + 1) + " /Root 1 0 R >>\nstartxref\n" + xref + "\n%%EOF\n");
            return ms.ToArray();
        }
    }
}
