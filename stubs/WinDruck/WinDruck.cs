// Stand-in for the WINDRUCK print engine and the printers it prints on: a list (title, subtitles, the rows of its data tables) is rendered as a PDF with PDFsharp; a printer is a folder, and printing puts the PDF into it.
using System;
using System.Collections.Generic;
using System.IO;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;

namespace WinDruck
{
	/// <summary>
	/// One data table of a list: its name, column names and rows.
	/// </summary>
	public sealed class Tabelle
	{
		public string Name = string.Empty;
		public string[] Spalten = new string[0];
		public List<string[]> Zeilen = new List<string[]>();
	}

	/// <summary>
	/// What a list print hands the engine.
	/// </summary>
	public sealed class Liste
	{
		public string Name = string.Empty;
		public string Layout = string.Empty;
		public bool Quer;
		public string Titel = string.Empty;
		public List<string> UnterTitel = new List<string>();
		public List<Tabelle> Tabellen = new List<Tabelle>();
	}

	public static class Druckdienst
	{
		/// <summary>
		/// The engine's font: Segoe WP, which PDFsharp ships, so no installed font is needed.
		/// </summary>
		private sealed class Schriften : IFontResolver
		{
			public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic) => new FontResolverInfo(isBold ? "SegoeWPBold" : "SegoeWP");
			public byte[] GetFont(string faceName) => faceName == "SegoeWPBold" ? PdfSharp.WPFonts.FontDataHelper.SegoeWPBold : PdfSharp.WPFonts.FontDataHelper.SegoeWP;
		}

		private static readonly object s_Sperre = new object();

		private static void Schrift()
		{
			lock (s_Sperre)
				if (GlobalFontSettings.FontResolver == null)
					GlobalFontSettings.FontResolver = new Schriften();
		}

		/// <summary>
		/// The printers: the folders below strDruckerOrdner.
		/// </summary>
		public static string[] Drucker(string strDruckerOrdner)
		{
			if (!Directory.Exists(strDruckerOrdner))
				return new string[0];
			List<string> l = new List<string>();
			foreach (string d in Directory.GetDirectories(strDruckerOrdner))
				l.Add(Path.GetFileName(d));
			l.Sort(StringComparer.OrdinalIgnoreCase);
			return l.ToArray();
		}

		/// <summary>
		/// Prints the PDF on the printer: a copy in its folder (name with the time in front); the
		/// copy's path, null when there is no such printer or no such file.
		/// </summary>
		public static string DruckePdf(string strPdf, string strDruckerOrdner, string strDrucker)
		{
			string strOrdner = Path.Combine(strDruckerOrdner, strDrucker ?? "");
			if (string.IsNullOrEmpty(strDrucker) || !Directory.Exists(strOrdner) || !File.Exists(strPdf))
				return null;
			string strZiel = Path.Combine(strOrdner, DateTime.Now.ToString("yyyyMMdd_HHmmss_fff") + "_" + Path.GetFileName(strPdf));
			File.Copy(strPdf, strZiel, true);
			return strZiel;
		}

		/// <summary>
		/// Renders the list as a PDF: the title and subtitles on every page, then each table with
		/// its column names and rows, pages broken as they fill (A4, landscape with Quer).
		/// </summary>
		public static void SchreibePdf(Liste liste, string strPdf)
		{
			Schrift();
			XPdfFontOptions ansi = new XPdfFontOptions(PdfFontEncoding.WinAnsi);
			XFont titel = new XFont("SegoeWP", 14, XFontStyleEx.Bold, ansi), fett = new XFont("SegoeWP", 8, XFontStyleEx.Bold, ansi), text = new XFont("SegoeWP", 8, XFontStyleEx.Regular, ansi);
			using (PdfDocument doc = new PdfDocument())
			{
				doc.Info.Title = liste.Titel != "" ? liste.Titel : liste.Name;
				doc.Info.Subject = liste.Layout;
				XGraphics g = null;
				double y = 0, dBreite = 0, dHoehe = 0;
				const double dRand = 36, dZeile = 11;
				Action neueSeite = () =>
				{
					g?.Dispose();
					PdfPage seite = doc.AddPage();
					seite.Orientation = liste.Quer ? PdfSharp.PageOrientation.Landscape : PdfSharp.PageOrientation.Portrait;
					g = XGraphics.FromPdfPage(seite);
					dBreite = seite.Width.Point;
					dHoehe = seite.Height.Point;
					y = dRand;
					g.DrawString(liste.Titel != "" ? liste.Titel : liste.Name, titel, XBrushes.Black, new XPoint(dRand, y + 12));
					y += 20;
					foreach (string u in liste.UnterTitel)
						if (!string.IsNullOrEmpty(u))
						{
							g.DrawString(u, text, XBrushes.Black, new XPoint(dRand, y + 8));
							y += dZeile;
						}
					y += dZeile / 2;
				};
				neueSeite();
				foreach (Tabelle t in liste.Tabellen)
				{
					double dSpalte = t.Spalten.Length == 0 ? 0 : (dBreite - 2 * dRand) / t.Spalten.Length;
					Action kopf = () =>
					{
						for (int i = 0; i < t.Spalten.Length; i++)
							g.DrawString(t.Spalten[i], fett, XBrushes.Black, new XPoint(dRand + i * dSpalte, y + 8));
						y += dZeile;
					};
					kopf();
					foreach (string[] z in t.Zeilen)
					{
						if (y + dZeile > dHoehe - dRand)
						{
							neueSeite();
							kopf();
						}
						for (int i = 0; i < z.Length && i < t.Spalten.Length; i++)
							g.DrawString(z[i] ?? "", text, XBrushes.Black, new XRect(dRand + i * dSpalte, y, dSpalte - 2, dZeile), XStringFormats.TopLeft);
						y += dZeile;
					}
					y += dZeile;
				}
				g?.Dispose();
				string strOrdner = Path.GetDirectoryName(Path.GetFullPath(strPdf));
				if (!Directory.Exists(strOrdner))
					Directory.CreateDirectory(strOrdner);
				doc.Save(strPdf);
			}
		}
	}
}
