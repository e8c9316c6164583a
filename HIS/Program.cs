/*
 * Main checks the start folder and splits the arguments into the user switch and the rest. It then
 * logs the user on through USR_HisMandant and passes the first remaining argument to Oeffne as the
 * screen name, with the others as that screen's arguments. Oeffne matches the name without regard
 * to case. Main windows run under Application.Run; dialogs open with ShowDialog, and several print
 * their DialogResult to standard output. Oeffne reads the Mandant from the same USR_HisMandant
 * instance that Main initialised, so the logon has to come first.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using HisGui;
using HisGui.BackOffice;
using HisGui.ELSTER;
using HisGui.Lagerverwaltung;
using HisUsr;
using MiroRo.Filter;
using TaldeVik;

namespace HIS
{
	/// <summary>
	/// The program start: HIS /USER=n screen [arguments], from the folder that holds netz.mem.
	/// Logs user n on (017) and opens the screen with the objects it takes; Selektiere and Filter
	/// write what was chosen to the standard output. Exit code 0, -1 without netz.mem, -2 without a
	/// screen or with an unknown one, -3 when the user cannot be logged on.
	/// </summary>
	internal static class Program
	{
		[STAThread]
		private static int Main(string[] args)
		{
			if (!File.Exists("netz.mem"))
			{
				Console.Error.WriteLine("netz.mem fehlt im Startverzeichnis " + Environment.CurrentDirectory);
				return -1;
			}
			// Stays -1 when no /USER= switch is given or its number does not parse, and Init then
			// receives -1. When the switch appears twice, the last one wins.
			int iBenutzer = -1;
			List<string> listArgumente = new List<string>();
			foreach (string strArg in args)
			{
				// Only the upper-cased copy is compared, so "/user=12" also matches; Substring(6)
				// on the original then gives "12" and iBenutzer 12.
				if (strArg.ToUpper().StartsWith("/USER="))
					iBenutzer = int.TryParse(strArg.Substring(6), out int i) ? i : -1;
				else
					listArgumente.Add(strArg);
			}
			// This is checked before the logon, so a call without a screen returns -2 without
			// touching the user table.
			if (listArgumente.Count == 0)
			{
				Console.Error.WriteLine("Aufruf: HIS /USER=n Bildschirm [Argumente]");
				return -2;
			}
			if (!USR_HisMandant.Exemplar().Init(iBenutzer))
			{
				Console.Error.WriteLine("Benutzer " + iBenutzer + " kann nicht angemeldet werden (BENUTZER in " + DBCode.GetDBF() + ")");
				return -3;
			}
			// SetCompatibleTextRenderingDefault throws InvalidOperationException once a window has
			// been created, so both calls must come before Oeffne builds any form.
			Application.EnableVisualStyles();
			Application.SetCompatibleTextRenderingDefault(false);
			// Example: "HIS /USER=3 Selektiere Kunde" gives listArgumente [Selektiere, Kunde], so
			// the screen is "Selektiere" and its argument array is [Kunde].
			return Oeffne(listArgumente[0], listArgumente.Skip(1).ToArray(), iBenutzer);
		}

		/// <summary>
		/// The INI of the back office: HISBackOfficeTool.INI with Salamander, else HISXChangeMaster.INI,
		/// in the user folder (as frmBatchModus chooses it).
		/// </summary>
		private static string BackOfficeIni()
		{
			return DBCode.GetUSER() + (MiroRo.Misc.AI_Einstellungen.Salamander ? "HISBackOfficeTool.INI" : "HISXChangeMaster.INI");
		}

		/// <summary>
		/// Returns the default when the argument is missing; for an empty array, Arg(a, 0,
		/// "Filiale") gives "Filiale".
		/// </summary>
		private static string Arg(string[] vstrArgs, int i, string strStandard)
		{
			return vstrArgs.Length > i ? vstrArgs[i] : strStandard;
		}

		private static int Oeffne(string strBildschirm, string[] a, int iBenutzer)
		{
			string strMandant = USR_HisMandant.Exemplar().getMandant();
			switch (strBildschirm.ToUpper())
			{
				case "BACKOFFICETOOL":
					Application.Run(a.Length > 0 ? new frmHISBackOfficeTool(a[0]) : new frmHISBackOfficeTool());
					return 0;
				case "BATCH":
					using (frmBatchModus frm = new frmBatchModus(true, Arg(a, 0, ""), iBenutzer))
						frm.ShowDialog();
					return 0;
				case "BACKOFFICESETTINGS":
					Application.Run(new frmBackOfficeSettings_Edit(BackOfficeIni()));
					return 0;
				case "ELSTER_EINSTELLUNGEN":
					Application.Run(new frmELSTER_Einstellungen());
					return 0;
				case "ELSTER_KASSEN":
					Application.Run(new frmELSTER_Kassen());
					return 0;
				case "ELSTER_AUSSERBETRIEBNAHME":
					Application.Run(new frmELSTER_AusserbetriebnahmeStapel());
					return 0;
				case "ELSTER_MITTEILUNGEN":
					{
						MiroRo.ELSTER.AI_ELSTER_ExportXML.ExportSettings oSettings = new MiroRo.ELSTER.AI_ELSTER_ExportXML.ExportSettings();
						MiroRo.ELSTER.AI_ELSTER_ExportXML oExport = new MiroRo.ELSTER.AI_ELSTER_ExportXML(ref oSettings);
						// This runs on oExport before the dialog is built, and the
						// getListeFirma_AenderungStNr count is read from the same object
						// afterwards.
						oExport.erzeugeListenFirma_Filiale_Aufzeichnung146a(true);
						using (frmELSTER_Mitteilungen frm = new frmELSTER_Mitteilungen(ref oExport, oExport.getListeFirma_AenderungStNr().Count > 0))
							Console.WriteLine(frm.ShowDialog());
						return 0;
					}
				case "EINSTELLUNGEN":
					// Enum.Parse ignores case here, and a name that is not in OptionsEnum makes it
					// throw ArgumentException. Without an argument the form opens with alle.
					Application.Run(new HisGui.WelneVel.frmEinstellungen(a.Length > 0
						? (HisGui.WelneVel.frmEinstellungen.OptionsEnum)Enum.Parse(typeof(HisGui.WelneVel.frmEinstellungen.OptionsEnum), a[0], true)
						: HisGui.WelneVel.frmEinstellungen.OptionsEnum.alle));
					return 0;
				case "IMPORTMAPPER":
					// The second argument defaults to HISArtikelAttributeImport.INI in the user
					// folder.
					Application.Run(new HisGui.ArtikelAttributeImport.frmImportMapper(Arg(a, 0, ""), Arg(a, 1, DBCode.GetUSER() + "HISArtikelAttributeImport.INI")));
					return 0;
				case "KUNDENFILTER":
					{
						MiroRo.Gutschein_KundenFilter oFilter = new MiroRo.Gutschein_KundenFilter(strMandant, DBCode.GetUSER() + "HISGUT.INI");
						// The INI section carries the Mandant, so Mandant "01" reads and writes
						// "Kundenfilter01". The filter is written back only on OK, so a cancelled
						// dialog leaves the stored filter as it was.
						oFilter.leseINI("Kundenfilter" + strMandant);
						using (HisGui.Gutschein.frmKundenfilter frm = new HisGui.Gutschein.frmKundenfilter(ref oFilter))
						{
							DialogResult dr = frm.ShowDialog();
							if (dr == DialogResult.OK)
								oFilter.schreibeINI("Kundenfilter" + strMandant);
							Console.WriteLine(dr);
						}
						return 0;
					}
				case "MOBILEAPP":
					Application.Run(new HisGui.MobileApp.frmMobileApp_Einstellungen());
					return 0;
				case "ORDERSHEET":
					using (HisGui.OrderSheet.frmOrderSheetArtikelauswahl frm = new HisGui.OrderSheet.frmOrderSheetArtikelauswahl(new List<string>(a)))
						Console.WriteLine(frm.ShowDialog());
					return 0;
				case "PROZENTNACHLASS":
					Application.Run(new HisGui.Prozentnachlass.frmProzentnachlassErstellen(strMandant));
					return 0;
				case "UMLAGERNOPTIONEN":
					using (frmUmlagernOptionen frm = new frmUmlagernOptionen(true))
						if (frm.ShowDialog() == DialogResult.OK)
							Console.WriteLine(frm.m_strVonFil + " -> " + frm.m_strAnFil);
					return 0;
				case "AUSWAHL":
					// int.Parse throws FormatException on a non-numeric argument; without one, 1
					// is used.
					using (HisAuswahlNet.frmFilter frm = new HisAuswahlNet.frmFilter(strMandant, int.Parse(Arg(a, 0, "1"))))
						Console.WriteLine(frm.ShowDialog());
					return 0;
				case "DRUCKOPTIONEN":
					Application.Run(new HisGui.Drucken.frmDruckOptionen(Arg(a, 0, "ProzentCoupon")));
					return 0;
				case "FTPEINSTELLUNGEN":
					using (HisGui.FTP.frmFTPEinstellungen frm = new HisGui.FTP.frmFTPEinstellungen())
						Console.WriteLine(frm.ShowDialog());
					return 0;
				case "SELEKTIERE":
					return Selektiere(Arg(a, 0, "Filiale"), strMandant);
				case "FILTER":
					{
						AI_Filter.FILTER[] vArtikel;
						using (HIS_FilterDlg dlg = new HIS_FilterDlg(null, true))
							if (dlg.ShowDialog(out vArtikel) == DialogResult.OK && vArtikel != null)
								foreach (AI_Filter.FILTER f in vArtikel)
									Console.WriteLine(f.m_rfStrIArtNr + " " + f.m_rfStrArtikNr);
						return 0;
					}
			}
			// Reached only when no case matched, because every case returns on its own.
			Console.Error.WriteLine("Unbekannter Bildschirm: " + strBildschirm);
			return -2;
		}

		/// <summary>
		/// The selection dialog of one family; the chosen keys, one a line.
		/// </summary>
		private static int Selektiere(string strArt, string strMandant)
		{
			// Families that yield several keys fill v, and families that yield one key fill s. The
			// other variable keeps its null.
			string[] v = null;
			string s = null;
			bool b;
			// An unknown family returns -2, the same code as an unknown screen.
			switch (strArt.ToUpper())
			{
				case "FIRMA": b = AI_Selektiere.SelektiereFirma(out v, true); break;
				case "FILIALE": b = AI_Selektiere.SelektiereFiliale(out v, true); break;
				case "LAGER": b = AI_Selektiere.SelektiereLager(out v, true); break;
				case "MANDANT": b = AI_Selektiere.SelektiereMandant(out v, true); break;
				case "KUNDE": b = AI_Selektiere.SelektiereKunde(out v, strMandant, true); break;
				case "PERSONAL": b = AI_Selektiere.SelektierePersonal(out s, strMandant, true); break;
				case "LIEFERANT": b = AI_Selektiere.SelektiereLief(out v, true); break;
				case "LIEFILN": b = AI_Selektiere.SelektiereLiefILN(out s, true); break;
				case "WARENGRUPPE": b = AI_Selektiere.SelektiereWarGrp(out v, true); break;
				case "FARBE": b = AI_Selektiere.SelektiereFarbe(out s, true); break;
				case "FORM": b = AI_Selektiere.SelektiereForm(out s, true); break;
				case "MATERIAL": b = AI_Selektiere.SelektiereMaterial(out s, true); break;
				case "SAISON": b = AI_Selektiere.SelektiereSaison(out s, true, true); break;
				case "WEITE": b = AI_Selektiere.SelektiereWeite(out s, true); break;
				case "PREISKLASSE": b = AI_Selektiere.SelektierePreisklasse(out s, true); break;
				case "PREISAKTION": b = AI_Selektiere.SelektierePreisaktion(out v); break;
				case "ARTIKELART": b = AI_Selektiere.SelektiereArtiArt(out s, true); break;
				case "ETIKETTENART": b = AI_Selektiere.SelektiereEtiArt(out s, true); break;
				case "GROESSENGANG": b = AI_Selektiere.SelektiereGroessengang(out s, true, 1); break;
				case "ZIELGRUPPE": b = AI_Selektiere.SelektiereZielGrp(out s, true); break;
				case "SIGNAL": b = AI_Selektiere.SelektiereSignal(out s, true); break;
				case "ISHOP": b = AI_Selektiere.SelektiereIShop(out v, true); break;
				case "FEDAS": b = AI_Selektiere.SelektiereFedas(out s, true); break;
				case "DRUCKER": b = AI_Selektiere.SelektiereDrucker(out s); break;
				default:
					Console.Error.WriteLine("Unbekannte Auswahl: " + strArt);
					return -2;
			}
			if (b)
				foreach (string strKey in v ?? new[] { s })
					Console.WriteLine(strKey);
			return 0;
		}
	}
}
