// Stands in for DevExpress: the PDF export of a grid, written as a small plain PDF of text lines (own small code).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace DevExpress.XtraPrinting
{
    /// <summary>Writes a table as monospaced text lines on A4 landscape pages (Courier, WinAnsi text).</summary>
    public static partial class PdfText
    {
        const int LinesPerPage = 60, MaxChars = 160;

        /// <summary>
        /// The cells are cut or padded to fixed widths of at most 40 characters and written as
        /// Courier text lines. DevExpress's grid export keeps the grid's cell layout.
        /// </summary>
        public static void Write(string path, List<string[]> table)
        {
            int cols = table.Count == 0 ? 0 : table.Max(r => r.Length);
            var widths = Enumerable.Range(0, cols).Select(i => Math.Min(40, table.Max(r => i < r.Length ? (r[i] ?? "").Length : 0))).ToArray();
            var lines = table.Select(r => string.Join("  ", r.Select((c, i) => Fit(c ?? "", widths[i])))).ToList();
            if (table.Count > 0) lines.Insert(1, new string('-', Math.Min(MaxChars, lines[0].Length)));
            Write(path, lines);
        }
        static string Fit(string s, int w) { return s.Length > w ? s.Substring(0, w) : s.PadRight(w); }

        public static void Write(string path, IList<string> lines)
        {
            var pages = new List<List<string>>();
            for (int i = 0; i < Math.Max(1, lines.Count); i += LinesPerPage) pages.Add(lines.Skip(i).Take(LinesPerPage).ToList());
            var objs = new List<string>
            {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [" + string.Join(" ", pages.Select((p, i) => (4 + 2 * i) + " 0 R")) + "] /Count " + pages.Count + " >>",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Courier /Encoding /WinAnsiEncoding >>"
            };
            foreach (var p in pages)
            {
                var sb = new StringBuilder("BT /F1 7 Tf 9 TL 28 560 Td\n");
                foreach (var l in p) sb.Append('(').Append(Escape(l.Length > MaxChars ? l.Substring(0, MaxChars) : l)).Append(") Tj T*\n");
                sb.Append("ET");
                string content = sb.ToString();
                objs.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 842 595] /Resources << /Font << /F1 3 0 R >> >> /Contents " + (objs.Count + 2) + " 0 R >>");
                objs.Add("<< /Length " + Latin1.GetByteCount(content) + " >>\nstream\n" + content + "\nendstream");
            }
            using (var ms = new MemoryStream())
            {
                var offsets = new List<long>();
                WriteText(ms, "%PDF-1.4\n");
                for (int i = 0; i < objs.Count; i++) { offsets.Add(ms.Position); WriteText(ms, (i + 1) + " 0 obj\n" + objs[i] + "\nendobj\n"); }
                long xref = ms.Position;
                var x = new StringBuilder("xref\n0 " + (objs.Count + 1) + "\n0000000000 65535 f \n");
                foreach (var o in offsets) x.Append(o.ToString("D10")).Append(" 00000 n \n");
                x.Append("trailer\n<< /Size " + (objs.Count + 1) + " /Root 1 0 R >>\nstartxref\n" + xref + "\n%%EOF\n");
                WriteText(ms, x.ToString());
                File.WriteAllBytes(path, ms.ToArray());
            }
        }

        static readonly Encoding Latin1 = Encoding.GetEncoding("iso-8859-1");
        static void WriteText(Stream s, string t) { var b = Latin1.GetBytes(t); s.Write(b, 0, b.Length); }

        /// <summary>PDF string escaping; Turkish letters outside WinAnsi become their plain Latin letters.</summary>
        static string Escape(string s)
        {
            var sb = new StringBuilder();
            foreach (char c0 in s)
            {
                char c = c0 == 'ğ' ? 'g' : c0 == 'Ğ' ? 'G' : c0 == 'ş' ? 's' : c0 == 'Ş' ? 'S' : c0 == 'ı' ? 'i' : c0 == 'İ' ? 'I' : c0;
                if (c == '(' || c == ')' || c == '\\') sb.Append('\\').Append(c);
                else if (c > 255) sb.Append('?');
                else sb.Append(c);
            }
            return sb.ToString();
        }
    }
}
