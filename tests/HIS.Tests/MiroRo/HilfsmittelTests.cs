/*
 * Round-trips the spreadsheet class and the zip helpers against real files in the job folder. A
 * workbook is built with ClosedXML, then written and read back through AI_ExcelSSG, and two files
 * are packed into an archive and unpacked again. Both rely on the folder the base class creates
 * and later deletes.
 */
using System.IO;
using ClosedXML.Excel;
using MiroRo.Misc;
using Xunit;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// The spreadsheet and zip utilities.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class HilfsmittelTests : JobDaten
	{
		[Fact]
		public void ExcelTabelleWirdGeschriebenUndGelesen()
		{
			string strDatei = Path.Combine(Ordner, "preise.xlsx");
			using (XLWorkbook wb = new XLWorkbook())
			{
				wb.AddWorksheet("Deckblatt");
				wb.AddWorksheet("Preise");
				wb.SaveAs(strDatei);
			}

			AI_ExcelSSG excel = new AI_ExcelSSG();
			Assert.True(excel.openFile(strDatei, ""));
			Assert.Equal(2, excel.getWorksheets());
			// With the second argument set, the prefix "Pre" is enough to find the sheet "Preise";
			// the later lookup passes the full name.
			Assert.True(excel.findWorksheetByName("Pre", true));
			Assert.True(excel.setCellValue(1, 1, "1234-56"));
			Assert.True(excel.setCellValue(1, 2, 59.95));
			Assert.True(excel.setCellValue(2, 2, 3));
			Assert.True(excel.closeFile(true));

			// A fresh instance opens the file again, so the three values asserted below show that
			// closeFile(true) kept them in the file.
			excel = new AI_ExcelSSG();
			excel.openFile(strDatei, "", true);
			excel.getWorksheets();
			Assert.True(excel.findWorksheetByName("Preise"));
			string s = null;
			int i = 0;
			double d = 0;
			Assert.True(excel.getCellValue(1, 1, ref s));
			Assert.Equal("1234-56", s);
			Assert.True(excel.getCellValue(2, 2, ref i));
			Assert.Equal(3, i);
			Assert.True(excel.getCellValue(1, 2, ref d));
			Assert.Equal(59.95, d, 6);
			Assert.False(excel.findWorksheetByName("Umsatz"));
			excel.closeFile(false);
		}

		[Fact]
		public void ExcelDatenzeileWirdInDieZeileDesSchluesselsGeschrieben()
		{
			string strDatei = Path.Combine(Ordner, "zeilen.xlsx");
			using (XLWorkbook wb = new XLWorkbook())
			{
				wb.AddWorksheet("Daten");
				wb.SaveAs(strDatei);
			}

			AI_ExcelSSG excel = new AI_ExcelSSG();
			Assert.True(excel.openFile(strDatei, ""));
			excel.getWorksheets();
			Assert.True(excel.findWorksheetByName("Daten"));
			Assert.True(excel.setCellValue(1, 1, "Filiale"));
			Assert.True(excel.setCellValue(2, 1, "Umsatz"));
			Assert.True(excel.setzeDatenZeile("Filiale", "Köln"));
			// The key "Umsatz" sits at (2,1), so its two values land at (2,2) and (2,3), which the
			// reads below check.
			excel.SetzeDatenZeile("Umsatz", new[] { "100", "200" });

			string s = null;
			Assert.True(excel.getDatarowValue("Filiale", ref s));
			Assert.Equal("Köln", s);
			Assert.True(excel.getCellValue(2, 2, ref s));
			Assert.Equal("100", s);
			Assert.True(excel.getCellValue(2, 3, ref s));
			Assert.Equal("200", s);
			excel.closeFile(false);
		}

		[Fact]
		public void ZipWirdGepacktUndEntpackt()
		{
			string a = Path.Combine(Ordner, "a.txt"), b = Path.Combine(Ordner, "DBF", "b.dbf");
			File.WriteAllText(a, "Inventur 2024");
			File.WriteAllBytes(b, new byte[] { 3, 124, 1, 1, 0, 0, 0, 0 });
			string strZip = Path.Combine(Ordner, "sicherung.zip");

			// The archive holds a.txt and b.dbf from the DBF subfolder; after extracting, both
			// appear directly under "aus", without that subfolder.
			Assert.True(global::MidaVik.MidaVik.createZip(strZip, new[] { a, b }));
			Assert.True(global::MidaVik.MidaVik.extractZip(strZip, Path.Combine(Ordner, "aus")));

			Assert.Equal("Inventur 2024", File.ReadAllText(Path.Combine(Ordner, "aus", "a.txt")));
			Assert.Equal(File.ReadAllBytes(b), File.ReadAllBytes(Path.Combine(Ordner, "aus", "b.dbf")));
			// An empty file list makes createZip report failure.
			Assert.False(global::MidaVik.MidaVik.createZip(strZip, new string[0]));
		}
	}
}
