/*
 * Most public Selektiere methods gather the rows of one family into a list of string arrays, key
 * in the first cell, either from a MiroRo object list or by walking a DBDatei table; Katalog turns
 * that list into a two-dimensional array with Tabelle and passes it to Auswahl, which shows
 * AI_SelektiereDlg modally and hands back the chosen keys. Each family has a multi-select overload
 * that returns the array as it comes, a single overload that folds it through Einzeln and, for
 * number-keyed catalogues, an int overload that folds it through Zahl. No state is kept between
 * calls, so every call reads its source again and opens a new dialog.
 */
using System;
using System.Collections.Generic;
using System.Drawing.Printing;
using System.Windows.Forms;
using HisUsr;
using MiroRo.Basisdaten;
using MiroRo.DrareFen;
using TaldeVik;

namespace HisGui
{
	/// <summary>
	/// The full forms of the selection families. Each builds its list from MiroRo's objects (or the
	/// table where MiroRo keeps no list: customers, label kinds, custom properties), key first, and
	/// shows it in AI_SelektiereDlg. Sort column 1 is the key, 2 the text, 0 the list's own order
	/// (as the SortModus values sort_nr, sort_anzeige, sort_null). The trailing flag sorts the sort
	/// column as numbers. A cancelled selection returns false with null (0 for a number); a
	/// confirmed empty choice returns true with "" (an empty array, 0).
	/// </summary>
	public sealed partial class AI_Selektiere
	{
		private static bool Auswahl(out string[] vstrAuswahl, string[,] vstrAuswahlliste, string strCaption, string[] vstrHeader,
			bool bLeerErlaubt, int iSelSpa, int iSortspa, IWin32Window rfParent, bool bNumerisch, bool bMehrfach)
		{
			// The out parameter has to be set before the early return, so a cancelled dialog gives
			// the caller null rather than an unassigned array.
			vstrAuswahl = null;
			// The using disposes the dialog after its choice has been read; iSelSpa is passed on
			// unchanged, 0 from Katalog and the caller's nKeyColumn (default 1) from
			// SelektiereObj.
			using (AI_SelektiereDlg dlg = new AI_SelektiereDlg(vstrAuswahlliste, strCaption, vstrHeader, bLeerErlaubt, iSelSpa, iSortspa, bNumerisch, bMehrfach))
			{
				// Any result other than OK, including closing the window, counts as a cancel and
				// gives false with null.
				if (dlg.ShowDialog(rfParent) != DialogResult.OK)
					return false;
				// Read while the dialog is still alive, before the using disposes it.
				vstrAuswahl = dlg.Auswahl;
				return true;
			}
		}

		private static bool Einzeln(bool bOk, string[] vstr, out string rfStr)
		{
			// Cancel gives null, a confirmed empty array gives "", otherwise the first element;
			// extra elements are dropped, so {"12","15"} gives "12". bOk is tested first because
			// vstr is null after a cancel and vstr.Length would throw.
			rfStr = !bOk ? null : vstr.Length > 0 ? vstr[0] : "";
			return bOk;
		}

		private static bool Zahl(bool bOk, string[] vstr, out int rfl)
		{
			// Only the first element is converted, trimmed first, so " 42" gives 42; cancel or an
			// empty array give 0. The bOk test comes first since vstr is null after a cancel, and
			// a first element that is not a number makes Convert.ToInt32 throw.
			rfl = bOk && vstr.Length > 0 ? Convert.ToInt32(vstr[0].Trim()) : 0;
			return bOk;
		}

		private static string[,] Tabelle(List<string[]> listZeilen, int iSpalten)
		{
			// Copies the first iSpalten cells of each row; a row with fewer cells throws
			// IndexOutOfRangeException and extra cells are left out. Katalog passes the header
			// count, so the headers decide how many columns show. An empty list gives an array
			// with no rows.
			string[,] a = new string[listZeilen.Count, iSpalten];
			for (int z = 0; z < listZeilen.Count; z++)
				for (int s = 0; s < iSpalten; s++)
					a[z, s] = listZeilen[z][s];
			return a;
		}

		/// <summary>
		/// Key and text of a catalogue: the list's entries, key first.
		/// </summary>
		private static bool Katalog(out string[] vstr, List<string[]> listZeilen, string strCaption, string[] vstrHeader,
			bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch, bool bMehrfach)
		{
			// a number key sorts as a number, the text columns as text
			return Auswahl(out vstr, Tabelle(listZeilen, vstrHeader.Length), strCaption, vstrHeader, bLeerErlaubt, 0, iSortspa,
				rfParent, bNumerisch && iSortspa == 1, bMehrfach);
		}

		// ---------------------------------------------------------------- SelektiereObj
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public static bool SelektiereObj(out string[] rfStrItems, string[,] rfStrAuswahlliste, string rfStrCaption, string[] rfStrHeader,
			bool bLeerErlaubt, int nKeyColumn = 1, int iSortspa = 1, IWin32Window rfParent = null, bool bNumerisch = false)
		{
			// The caller's array is shown as it is, with multiple selection on.
			return Auswahl(out rfStrItems, rfStrAuswahlliste, rfStrCaption, rfStrHeader, bLeerErlaubt, nKeyColumn, iSortspa, rfParent, bNumerisch, true);
		}

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public static bool SelektiereObj(out string rfStrItem, string[,] rfStrAuswahlliste, string rfStrCaption, string[] rfStrHeader,
			bool bLeerErlaubt, int nKeyColumn = 1, int iSortspa = 1, IWin32Window rfParent = null, bool bNumerisch = false)
		{
			string[] vstr;
			// Same dialog with multiple selection off; Einzeln keeps the first key, "" for an
			// empty choice, null on cancel.
			return Einzeln(Auswahl(out vstr, rfStrAuswahlliste, rfStrCaption, rfStrHeader, bLeerErlaubt, nKeyColumn, iSortspa, rfParent, bNumerisch, false), vstr, out rfStrItem);
		}

		// ---------------------------------------------------------------- Firma, Filiale, Lager, Mandant
		private static bool Firmen(out string[] vstr, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bMehrfach)
		{
			// The using on each object disposes it right after its row is built; the number is
			// kept untrimmed as the key, the name is trimmed.
			List<string[]> l = new List<string[]>();
			foreach (AI_Firma o in AI_Firma.getObjList(AI_Firma.SortModus.sort_nr, true))
				using (o)
					l.Add(new[] { o.getNummer(), o.getName1().Trim() });
			// Firm numbers always sort as text, whatever the sort column.
			return Katalog(out vstr, l, "Firma", new[] { "Firma", "Name" }, bLeerErlaubt, iSortspa, rfParent, false, bMehrfach);
		}

		public static bool SelektiereFirma(out string[] rfStrFirmen, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return Firmen(out rfStrFirmen, bLeerErlaubt, iSortspa, rfParent, true);
		}

		public static bool SelektiereFirma(out string rfStrFirm, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			string[] vstr;
			return Einzeln(Firmen(out vstr, bLeerErlaubt, iSortspa, rfParent, false), vstr, out rfStrFirm);
		}

		private static bool Filialen(out string[] vstr, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch, bool bNurLager, bool bMehrfach)
		{
			// Three columns: number, name, short name. bNurLager goes to getObjList and also
			// switches caption and first header between "Lager" and "Filiale".
			List<string[]> l = new List<string[]>();
			foreach (AI_Filiale o in AI_Filiale.getObjList(AI_Filiale.SortModus.sort_nr, true, bNurLager))
				using (o)
					l.Add(new[] { o.getNummer(), o.getName1().Trim(), o.getKurz().Trim() });
			// bNumerisch only takes effect when iSortspa is 1, because Katalog clears it for any
			// other sort column.
			return Katalog(out vstr, l, bNurLager ? "Lager" : "Filiale", new[] { bNurLager ? "Lager" : "Filiale", "Name", "Kurz" },
				bLeerErlaubt, iSortspa, rfParent, bNumerisch, bMehrfach);
		}

		public static bool SelektiereFiliale(out string[] rfStrFilialen, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch)
		{
			return Filialen(out rfStrFilialen, bLeerErlaubt, iSortspa, rfParent, bNumerisch, false, true);
		}

		public static bool SelektiereFiliale(out string rfStrFil, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch)
		{
			string[] vstr;
			return Einzeln(Filialen(out vstr, bLeerErlaubt, iSortspa, rfParent, bNumerisch, false, false), vstr, out rfStrFil);
		}

		public static bool SelektiereLager(out string[] rfStrLager, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch)
		{
			return Filialen(out rfStrLager, bLeerErlaubt, iSortspa, rfParent, bNumerisch, true, true);
		}

		public static bool SelektiereLager(out string rfStrFil, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch)
		{
			string[] vstr;
			return Einzeln(Filialen(out vstr, bLeerErlaubt, iSortspa, rfParent, bNumerisch, true, false), vstr, out rfStrFil);
		}

		/// <summary>
		/// With bBenutzerMandanten only the logged-on user's client and his extra clients.
		/// </summary>
		private static bool Mandanten(out string[] vstr, bool bBenutzerMandanten, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bMehrfach)
		{
			// listErlaubt stays null when no restriction is asked for, and null means every client
			// passes the filter below.
			List<string> listErlaubt = null;
			if (bBenutzerMandanten)
			{
				USR_HisMandant usr = USR_HisMandant.Exemplar();
				// A new list is built from the extra clients so that adding the user's own client
				// leaves getZusatzMandanten's result untouched.
				listErlaubt = new List<string>(usr.getZusatzMandanten());
				listErlaubt.Add(usr.getMandant());
			}
			List<string[]> l = new List<string[]>();
			// The client number is trimmed before the lookup, while the allowed entries are
			// compared exactly as they were returned.
			foreach (AI_Mandant o in AI_Mandant.getObjList(AI_Mandant.SortModus.sort_nr, true))
				using (o)
					if (listErlaubt == null || listErlaubt.Contains(o.getNummer().Trim()))
						l.Add(new[] { o.getNummer(), o.getName().Trim() });
			return Katalog(out vstr, l, "Mandant", new[] { "Mandant", "Name" }, bLeerErlaubt, iSortspa, rfParent, false, bMehrfach);
		}

		public static bool SelektiereMandant(out string[] rfStrMandanten, bool bBenutzerMandanten, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return Mandanten(out rfStrMandanten, bBenutzerMandanten, bLeerErlaubt, iSortspa, rfParent, true);
		}

		public static bool SelektiereMandant(out string rfStrMan, bool bBenutzerMandanten, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			string[] vstr;
			return Einzeln(Mandanten(out vstr, bBenutzerMandanten, bLeerErlaubt, iSortspa, rfParent, false), vstr, out rfStrMan);
		}

		// ---------------------------------------------------------------- Kunde, Personal
		/// <summary>
		/// The customers of client strMandant (all clients' with null) from KUNDEN: number, name,
		/// place.
		/// </summary>
		private static bool Kunden(out string[] vstr, string strMandant, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bMehrfach)
		{
			List<string[]> l = new List<string[]>();
			// KUNDEN is read directly; if it cannot be opened or selected the list stays empty and
			// the dialog still opens with no rows.
			using (DBDatei dbKunden = new DBDatei("KUNDEN"))
			{
				if (dbKunden.isValid() && dbKunden.select() == DBCode.__r4success)
				{
					for (dbKunden.HISTop(); !dbKunden.eof(); dbKunden.HISSkip())
						if (strMandant == null || dbKunden.GetTrim("MANDANT") == strMandant.Trim())
							l.Add(new[] { dbKunden.GetTrim("NUMMER"), (dbKunden.GetTrim("NAME1") + " " + dbKunden.GetTrim("NAME2")).Trim(), dbKunden.GetTrim("ORT") });
					dbKunden.close();
				}
			}
			return Katalog(out vstr, l, "Kunde", new[] { "Kunde", "Name", "Ort" }, bLeerErlaubt, iSortspa, rfParent, false, bMehrfach);
		}

		public static bool SelektiereKunde(out string[] rfStrKunden, string rfStrMandant, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			// A null client becomes "" here, which matches only customers whose MANDANT is blank;
			// only the overloads without a client pass null and list every client's customers.
			return Kunden(out rfStrKunden, rfStrMandant ?? "", bLeerErlaubt, iSortspa, rfParent, true);
		}

		public static bool SelektiereKunde(out string rfStrKunde, string rfStrMandant, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			string[] vstr;
			return Einzeln(Kunden(out vstr, rfStrMandant ?? "", bLeerErlaubt, iSortspa, rfParent, false), vstr, out rfStrKunde);
		}

		public static bool SelektiereKunde(out string[] rfStrKunden, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			// null turns off the client filter in Kunden.
			return Kunden(out rfStrKunden, null, bLeerErlaubt, iSortspa, rfParent, true);
		}

		public static bool SelektiereKunde(out string rfStrKunde, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			string[] vstr;
			return Einzeln(Kunden(out vstr, null, bLeerErlaubt, iSortspa, rfParent, false), vstr, out rfStrKunde);
		}

		private static bool Personal(out string rfStrPersonal, string strMandant, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			List<string[]> l = new List<string[]>();
			// Same null-or-trimmed client filter as for customers; the name is "surname
			// first-name", trimmed so a missing first name leaves no blank.
			foreach (AI_Personal o in AI_Personal.getObjList())
				using (o)
					if (strMandant == null || o.getMandant().Trim() == strMandant.Trim())
						l.Add(new[] { o.getNummer(), (o.getNachname().Trim() + " " + o.getVorname().Trim()).Trim() });
			string[] vstr;
			// Staff selection is single only, so the Katalog result is folded at once.
			return Einzeln(Katalog(out vstr, l, "Personal", new[] { "Personal", "Name" }, bLeerErlaubt, iSortspa, rfParent, false, false), vstr, out rfStrPersonal);
		}

		public static bool SelektierePersonal(out string rfStrPersonal, string rfStrMandant, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			// As with customers, a null client becomes "" and selects only staff with a blank
			// client; the overload without a client passes null for all.
			return Personal(out rfStrPersonal, rfStrMandant ?? "", bLeerErlaubt, iSortspa, rfParent);
		}

		public static bool SelektierePersonal(out string rfStrPersonal, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return Personal(out rfStrPersonal, null, bLeerErlaubt, iSortspa, rfParent);
		}

		// ---------------------------------------------------------------- Lieferant
		/// <summary>
		/// Suppliers; with bILN only those with an ILN, the ILN being the key.
		/// </summary>
		private static bool Lieferanten(out string[] vstr, bool bILN, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bMehrfach)
		{
			List<string[]> l = new List<string[]>();
			foreach (AI_Lieferant o in AI_Lieferant.getObjList(AI_Lieferant.SortModus.sort_liefnr, true))
				using (o)
				{
					// Without bILN the supplier number is the key; with bILN the ILN is the key,
					// the supplier number moves to a third column and suppliers whose ILN is blank
					// are left out.
					if (!bILN)
						l.Add(new[] { o.getNummer().Trim(), o.getName1().Trim() });
					else if (o.getILN().Trim() != "")
						l.Add(new[] { o.getILN().Trim(), o.getName1().Trim(), o.getNummer().Trim() });
				}
			// The ILN list sorts as text, the number list passes true and so sorts as numbers when
			// sort column 1 is chosen.
			return bILN
				? Katalog(out vstr, l, "Lieferant", new[] { "ILN", "Name", "Lieferant" }, bLeerErlaubt, iSortspa, rfParent, false, bMehrfach)
				: Katalog(out vstr, l, "Lieferant", new[] { "Lieferant", "Name" }, bLeerErlaubt, iSortspa, rfParent, true, bMehrfach);
		}

		public static bool SelektiereLief(out string[] rfStrItems, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return Lieferanten(out rfStrItems, false, bLeerErlaubt, iSortspa, rfParent, true);
		}

		public static bool SelektiereLief(out string rfStrLieferer, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			string[] vstr;
			return Einzeln(Lieferanten(out vstr, false, bLeerErlaubt, iSortspa, rfParent, false), vstr, out rfStrLieferer);
		}

		public static bool SelektiereLiefILN(out string rfStrLieferer, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			string[] vstr;
			return Einzeln(Lieferanten(out vstr, true, bLeerErlaubt, iSortspa, rfParent, false), vstr, out rfStrLieferer);
		}

		// ---------------------------------------------------------------- article catalogues
		private static bool WarGrp(out string[] vstr, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch, bool bMehrfach)
		{
			List<string[]> l = new List<string[]>();
			foreach (AI_Warengruppe o in AI_Warengruppe.getObjList(AI_Warengruppe.SortModus.sort_nr, true))
				using (o)
					l.Add(new[] { o.getNummer(), o.getText().Trim() });
			// Unlike firms and clients, the caller's bNumerisch is passed on for product groups.
			return Katalog(out vstr, l, "Warengruppe", new[] { "Warengruppe", "Text" }, bLeerErlaubt, iSortspa, rfParent, bNumerisch, bMehrfach);
		}

		public static bool SelektiereWarGrp(out string[] rfStrItems, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch)
		{
			return WarGrp(out rfStrItems, bLeerErlaubt, iSortspa, rfParent, bNumerisch, true);
		}

		public static bool SelektiereWarGrp(out string rfStrWarGrp, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch)
		{
			string[] vstr;
			return Einzeln(WarGrp(out vstr, bLeerErlaubt, iSortspa, rfParent, bNumerisch, false), vstr, out rfStrWarGrp);
		}

		/// <summary>
		/// A catalogue keyed by number (colours, forms, materials ...): number and text.
		/// </summary>
		private static bool NrKatalog(out string rfStr, List<string[]> l, string strName, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			// Every number-keyed catalogue is single choice and always passes true, so with sort
			// column 1 "10" comes after "9".
			string[] vstr;
			return Einzeln(Katalog(out vstr, l, strName, new[] { strName, "Text" }, bLeerErlaubt, iSortspa, rfParent, true, false), vstr, out rfStr);
		}

		private static List<string[]> Farben()
		{
			List<string[]> l = new List<string[]>();
			// getNr is turned into text here, so the dialog and Einzeln deal only in strings; the
			// int overloads turn it back.
			foreach (AI_Farbe o in AI_Farbe.getObjList())
				using (o)
					l.Add(new[] { o.getNr().ToString(), o.getText().Trim() });
			return l;
		}

		public static bool SelektiereFarbe(out string rfStrFarbe, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return NrKatalog(out rfStrFarbe, Farben(), "Farbe", bLeerErlaubt, iSortspa, rfParent);
		}

		public static bool SelektiereFarbe(out int rflFarbe, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			string str;
			bool b = SelektiereFarbe(out str, bLeerErlaubt, iSortspa, rfParent);
			// A confirmed empty choice ("") is passed as an empty array so Zahl gives 0 instead of
			// converting ""; a choice "17" gives 17, a cancel false with 0.
			return Zahl(b, b && str != "" ? new[] { str } : new string[0], out rflFarbe);
		}

		private static List<string[]> Formen()
		{
			List<string[]> l = new List<string[]>();
			foreach (AI_Form o in AI_Form.getObjList())
				using (o)
					l.Add(new[] { o.getNr().ToString(), o.getText().Trim() });
			return l;
		}

		public static bool SelektiereForm(out string rfStrForm, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return NrKatalog(out rfStrForm, Formen(), "Form", bLeerErlaubt, iSortspa, rfParent);
		}

		public static bool SelektiereForm(out int rflForm, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			string str;
			bool b = SelektiereForm(out str, bLeerErlaubt, iSortspa, rfParent);
			return Zahl(b, b && str != "" ? new[] { str } : new string[0], out rflForm);
		}

		private static List<string[]> Materialien()
		{
			List<string[]> l = new List<string[]>();
			foreach (AI_Material o in AI_Material.getObjList())
				using (o)
					l.Add(new[] { o.getNr().ToString(), o.getText().Trim() });
			return l;
		}

		public static bool SelektiereMaterial(out string rfStrMaterial, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return NrKatalog(out rfStrMaterial, Materialien(), "Material", bLeerErlaubt, iSortspa, rfParent);
		}

		public static bool SelektiereMaterial(out int rflMaterial, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			string str;
			bool b = SelektiereMaterial(out str, bLeerErlaubt, iSortspa, rfParent);
			return Zahl(b, b && str != "" ? new[] { str } : new string[0], out rflMaterial);
		}

		/// <summary>
		/// Seasons; with bMitStdSais the fixed seasons (current, previous, the one before) first.
		/// </summary>
		private static List<string[]> Saisons(bool bMitStdSais)
		{
			List<string[]> l = new List<string[]>();
			// The three fixed seasons are added before the stored ones, keyed by AI_Saison's
			// constants and named by getText; they keep this lead position only when sort column 0
			// is chosen.
			if (bMitStdSais)
				foreach (int i in new[] { AI_Saison.AKTSAISON, AI_Saison.VORSAISON, AI_Saison.VORVORSAISON })
					l.Add(new[] { i.ToString(), AI_Saison.getText(i).Trim() });
			foreach (AI_Saison o in AI_Saison.getObjList())
				using (o)
					l.Add(new[] { o.getNr().ToString(), o.getText().Trim() });
			return l;
		}

		public static bool SelektiereSaison(out string rfStrSaison, bool bMitStdSais, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return NrKatalog(out rfStrSaison, Saisons(bMitStdSais), "Saison", bLeerErlaubt, iSortspa, rfParent);
		}

		public static bool SelektiereSaison(out int rflSaison, bool bMitStdSais, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			string str;
			bool b = SelektiereSaison(out str, bMitStdSais, bLeerErlaubt, iSortspa, rfParent);
			return Zahl(b, b && str != "" ? new[] { str } : new string[0], out rflSaison);
		}

		private static List<string[]> Weiten()
		{
			List<string[]> l = new List<string[]>();
			foreach (AI_Weite o in AI_Weite.getObjList())
				using (o)
					l.Add(new[] { o.getNr().ToString(), o.getText().Trim() });
			return l;
		}

		public static bool SelektiereWeite(out string rfStrWeite, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return NrKatalog(out rfStrWeite, Weiten(), "Weite", bLeerErlaubt, iSortspa, rfParent);
		}

		public static bool SelektiereWeite(out int rflWeite, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			string str;
			bool b = SelektiereWeite(out str, bLeerErlaubt, iSortspa, rfParent);
			return Zahl(b, b && str != "" ? new[] { str } : new string[0], out rflWeite);
		}

		private static List<string[]> Preisklassen()
		{
			List<string[]> l = new List<string[]>();
			foreach (AI_Preisklasse o in AI_Preisklasse.getObjList())
				using (o)
					l.Add(new[] { o.getNr().ToString(), o.getText().Trim() });
			return l;
		}

		public static bool SelektierePreisklasse(out string rfStrPreisklasse, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return NrKatalog(out rfStrPreisklasse, Preisklassen(), "Preisklasse", bLeerErlaubt, iSortspa, rfParent);
		}

		public static bool SelektierePreisklasse(out int rflPreisklasse, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			string str;
			bool b = SelektierePreisklasse(out str, bLeerErlaubt, iSortspa, rfParent);
			return Zahl(b, b && str != "" ? new[] { str } : new string[0], out rflPreisklasse);
		}

		private static bool Preisaktionen(out string[] vstr, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch, bool bMehrfach)
		{
			List<string[]> l = new List<string[]>();
			foreach (AI_Preisaktion o in AI_Preisaktion.getObjList(AI_Preisaktion.SortModus.sort_aktion, true))
				using (o)
					l.Add(new[] { o.getAktion().Trim(), o.getBezeich().Trim() });
			return Katalog(out vstr, l, "Preisaktion", new[] { "Aktion", "Bezeichnung" }, bLeerErlaubt, iSortspa, rfParent, bNumerisch, bMehrfach);
		}

		public static bool SelektierePreisaktion(out string[] rfStrItems, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch)
		{
			return Preisaktionen(out rfStrItems, bLeerErlaubt, iSortspa, rfParent, bNumerisch, true);
		}

		public static bool SelektierePreisaktion(out string rfStrPreisaktion, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch)
		{
			string[] vstr;
			return Einzeln(Preisaktionen(out vstr, bLeerErlaubt, iSortspa, rfParent, bNumerisch, false), vstr, out rfStrPreisaktion);
		}

		private static List<string[]> ArtiArten()
		{
			List<string[]> l = new List<string[]>();
			foreach (AI_ArtikelArt o in AI_ArtikelArt.getObjList())
				using (o)
					l.Add(new[] { o.getNr().ToString(), o.getText().Trim() });
			return l;
		}

		public static bool SelektiereArtiArt(out string rfStrArtiArt, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return NrKatalog(out rfStrArtiArt, ArtiArten(), "Artikelart", bLeerErlaubt, iSortspa, rfParent);
		}

		public static bool SelektiereArtiArt(out int rflArtiArt, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			string str;
			bool b = SelektiereArtiArt(out str, bLeerErlaubt, iSortspa, rfParent);
			return Zahl(b, b && str != "" ? new[] { str } : new string[0], out rflArtiArt);
		}

		/// <summary>
		/// Label kinds from ETIKART (AI_EtikettArt shows no number): number, text, name.
		/// </summary>
		private static List<string[]> EtiArten()
		{
			List<string[]> l = new List<string[]>();
			// Label kinds come straight from ETIKART; an unreadable table gives an empty list.
			// NUMMER is read as an int and written back as text, so leading zeros are dropped.
			using (DBDatei dbEtiArt = new DBDatei("ETIKART"))
			{
				if (dbEtiArt.isValid() && dbEtiArt.select() == DBCode.__r4success)
				{
					for (dbEtiArt.HISTop(); !dbEtiArt.eof(); dbEtiArt.HISSkip())
						l.Add(new[] { dbEtiArt.GetInt("NUMMER").ToString(), dbEtiArt.GetTrim("TEXT") });
					dbEtiArt.close();
				}
			}
			return l;
		}

		public static bool SelektiereEtiArt(out string rfStrEtiArt, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return NrKatalog(out rfStrEtiArt, EtiArten(), "Etikettenart", bLeerErlaubt, iSortspa, rfParent);
		}

		public static bool SelektiereEtiArt(out int rflEtiArt, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			string str;
			bool b = SelektiereEtiArt(out str, bLeerErlaubt, iSortspa, rfParent);
			return Zahl(b, b && str != "" ? new[] { str } : new string[0], out rflEtiArt);
		}

		private static List<string[]> Groessengaenge()
		{
			List<string[]> l = new List<string[]>();
			// Size runs are listed the same way as colours: number as text, trimmed text.
			foreach (AI_Groessen o in AI_Groessen.getObjList())
				using (o)
					l.Add(new[] { o.getNr().ToString(), o.getText().Trim() });
			return l;
		}

		public static bool SelektiereGroessengang(out string rfStrGG, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return NrKatalog(out rfStrGG, Groessengaenge(), "Größengang", bLeerErlaubt, iSortspa, rfParent);
		}

		public static bool SelektiereGroessengang(out int rflGG, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			string str;
			bool b = SelektiereGroessengang(out str, bLeerErlaubt, iSortspa, rfParent);
			return Zahl(b, b && str != "" ? new[] { str } : new string[0], out rflGG);
		}

		public static bool SelektiereZielGrp(out string rfStrZielGrp, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			List<string[]> l = new List<string[]>();
			// Target groups keep getNummer's string as the key and sort as text; the choice is
			// single only.
			foreach (AI_Zielgrp o in AI_Zielgrp.getObjList())
				using (o)
					l.Add(new[] { o.getNummer(), o.getText().Trim() });
			string[] vstr;
			return Einzeln(Katalog(out vstr, l, "Zielgruppe", new[] { "Zielgruppe", "Text" }, bLeerErlaubt, iSortspa, rfParent, false, false), vstr, out rfStrZielGrp);
		}

		public static bool SelektiereSignal(out string rfStrSignal, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			List<string[]> l = new List<string[]>();
			// Signals follow the target-group pattern: string key, text sort, single choice.
			foreach (AI_Signal o in AI_Signal.getObjList())
				using (o)
					l.Add(new[] { o.getNummer(), o.getText().Trim() });
			string[] vstr;
			return Einzeln(Katalog(out vstr, l, "Signal", new[] { "Signal", "Text" }, bLeerErlaubt, iSortspa, rfParent, false, false), vstr, out rfStrSignal);
		}

		// ---------------------------------------------------------------- iShop, FEDAS, printer
		private static bool IShops(out string[] vstr, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch, bool bMehrfach)
		{
			List<string[]> l = new List<string[]>();
			// The shop number is made text for the dialog; the int overloads convert it back.
			foreach (AI_DrareFen o in AI_DrareFen.getObjList())
				using (o)
					l.Add(new[] { o.getShopNr().ToString(), o.getName1().Trim() });
			return Katalog(out vstr, l, "iShop", new[] { "iShop", "Name" }, bLeerErlaubt, iSortspa, rfParent, bNumerisch, bMehrfach);
		}

		public static bool SelektiereIShop(out string[] rflIShop, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch)
		{
			return IShops(out rflIShop, bLeerErlaubt, iSortspa, rfParent, bNumerisch, true);
		}

		public static bool SelektiereIShop(out int[] rflIShop, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			string[] vstr;
			// The int array overload always sorts numerically and converts every chosen key; a
			// confirmed empty choice gives an empty int array, a cancel null.
			bool b = SelektiereIShop(out vstr, bLeerErlaubt, iSortspa, rfParent, true);
			rflIShop = b ? Array.ConvertAll(vstr, s => Convert.ToInt32(s)) : null;
			return b;
		}

		public static bool SelektiereIShop(out string rflIShop, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch)
		{
			string[] vstr;
			return Einzeln(IShops(out vstr, bLeerErlaubt, iSortspa, rfParent, bNumerisch, false), vstr, out rflIShop);
		}

		public static bool SelektiereIShop(out int rflIShop, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch)
		{
			string[] vstr;
			// Single choice folded straight to a number: the first chosen shop, 0 for none or on
			// cancel.
			return Zahl(IShops(out vstr, bLeerErlaubt, iSortspa, rfParent, bNumerisch, false), vstr, out rflIShop);
		}

		private static bool Fedas(out string[] vstr, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch)
		{
			List<string[]> l = new List<string[]>();
			// The text is fetched by number through AI_Fedas.getText, not from the object; the key
			// column always sorts as numbers when sort column 1 is chosen.
			foreach (AI_Fedas o in AI_Fedas.getObjList())
				using (o)
					l.Add(new[] { o.getFedasNr().ToString(), AI_Fedas.getText(o.getFedasNr()).Trim() });
			return Katalog(out vstr, l, "FEDAS-Warengruppe", new[] { "FEDAS", "Text" }, bLeerErlaubt, iSortspa, rfParent, true, false);
		}

		public static bool SelektiereFedas(out string rfStrFedasWarGrp, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch)
		{
			string[] vstr;
			return Einzeln(Fedas(out vstr, bLeerErlaubt, iSortspa, rfParent, bNumerisch), vstr, out rfStrFedasWarGrp);
		}

		public static bool SelektiereFedas(out int rflFedasWarGrp, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch)
		{
			string[] vstr;
			return Zahl(Fedas(out vstr, bLeerErlaubt, iSortspa, rfParent, bNumerisch), vstr, out rflFedasWarGrp);
		}

		/// <summary>
		/// The printers installed on this computer.
		/// </summary>
		public static bool SelektiereDrucker(out string rfStrDrucker, bool bLeerErlaubt, IWin32Window rfParent, bool bNumerisch)
		{
			List<string[]> l = new List<string[]>();
			// Each installed printer name becomes a one-cell row; Auswahl is called directly with
			// column 0 and sort column 1, bypassing Katalog, so bNumerisch is not cleared for
			// other sort columns.
			foreach (string strDrucker in PrinterSettings.InstalledPrinters)
				l.Add(new[] { strDrucker });
			string[] vstr;
			return Einzeln(Auswahl(out vstr, Tabelle(l, 1), "Drucker", new[] { "Drucker" }, bLeerErlaubt, 0, 1, rfParent, bNumerisch, false), vstr, out rfStrDrucker);
		}

		// ---------------------------------------------------------------- custom property
		/// <summary>
		/// A value of custom property strCustPropID: the entries (CUSTPROP: KEY, VALUE, VALUE2) of the
		/// collection the property uses (DEFPROPS.COLL_ID); VALUE2 shows where the collection says
		/// SHOWVAL2. A numeric property gives its key as a plain number ("000042" as "42"). False when
		/// the property or its collection is unknown.
		/// </summary>
		public static bool SelektiereCustomProperty(string strCustPropID, out string rfStrKey, bool bLeerErlaubt, int iSortspa, IWin32Window rfParent, bool bNumerisch)
		{
			// Set first so each early false return leaves the caller null.
			rfStrKey = null;
			List<string[]> l = new List<string[]>();
			string strName = "";
			// The three nested usings close all tables on every path, the early returns included.
			using (DBDatei dbProps = new DBDatei("DEFPROPS"))
			using (DBDatei dbColls = new DBDatei("DEFCOLLS"))
			using (DBDatei dbCust = new DBDatei("CUSTPROP"))
			{
				// Any table that cannot be opened or selected, or a property ID not found in
				// DEFPROPS, gives false without showing a dialog.
				if (!dbProps.isValid() || dbProps.select("DEFPROPS") != DBCode.__r4success
					|| !dbColls.isValid() || dbColls.select("DEFCOLLS") != DBCode.__r4success
					|| !dbCust.isValid() || dbCust.select("CUSTPROP") != DBCode.__r4success
					|| dbProps.HISSeek(strCustPropID) != DBCode.__r4success)
					return false;
				strName = dbProps.GetTrim("NAME");
				string strCollID = dbProps.GetStr("COLL_ID");
				// The collection ID is taken untrimmed from DEFPROPS and used both as the seek key
				// here and as the match value in the loop below.
				if (dbColls.HISSeek(strCollID) != DBCode.__r4success)
					return false;
				bool bValue2 = dbColls.GetBool("SHOWVAL2");
				// The walk starts at the first CUSTPROP record found for the collection and stops
				// at the first record whose ID differs, so only entries stored next to each other
				// under that ID are listed.
				for (dbCust.HISSeek(strCollID); !dbCust.eof() && dbCust.GetStr("ID") == strCollID; dbCust.HISSkip())
				{
					string strKey = dbCust.GetStr("KEY");
					// "000042" becomes 42 and then "42"; a blank key is kept and trimmed to "",
					// while a key that is not a number makes Convert.ToInt32 throw.
					if (bNumerisch && strKey.Trim() != "")
						strKey = Convert.ToInt32(strKey).ToString();
					// SHOWVAL2 on the collection decides for the whole list whether VALUE2 or
					// VALUE fills the text column.
					l.Add(new[] { strKey.Trim(), bValue2 ? dbCust.GetTrim("VALUE2") : dbCust.GetTrim("VALUE") });
				}
			}
			string[] vstr;
			// The caption is the property's NAME from DEFPROPS, the headers are fixed; the
			// caller's bNumerisch both reshapes keys above and sets the numeric sort.
			return Einzeln(Katalog(out vstr, l, strName, new[] { "Schlüssel", "Wert" }, bLeerErlaubt, iSortspa, rfParent, bNumerisch, false), vstr, out rfStrKey);
		}
	}
}
