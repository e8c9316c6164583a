/*
 * The form is built on the first ShowDialog and then reused, so the texts of its lines survive
 * between calls until _ManagedDispose drops it. Only a result of OK replaces the stored criteria.
 * m_bLeerErlaubt is read only when the form is built, so a later change to it does not reach an
 * existing form.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using MiroRo.Filter;

namespace HisGui
{
	/// <summary>
	/// The article filter dialog: one line per criterion (a choice made with AI_Selektiere, or a
	/// search text); OK keeps the criteria as AI_Filter's INFO_STRUCTs (a choice list each), and
	/// ShowDialog(out FILTER[]) hands them to AI_Filter for the articles that meet all of them.
	/// Without bLeerErlaubt OK needs at least one criterion.
	/// </summary>
	public partial class HIS_FilterDlg
	{
		/// <summary>
		/// Starts empty, so getFilterInfos reports bLeer before any dialog has been confirmed.
		/// </summary>
		private AI_Filter.INFO_STRUCT[] m_vInfos = new AI_Filter.INFO_STRUCT[0];
		private FilterForm m_Form;

		public System.Windows.Forms.DialogResult ShowDialog()
		{
			if (m_Form == null)
				m_Form = new FilterForm(m_bLeerErlaubt);
			System.Windows.Forms.DialogResult r = m_Form.ShowDialog(m_rfParent);
			// Cancel keeps the criteria of the previous confirmed dialog.
			if (r == System.Windows.Forms.DialogResult.OK)
				m_vInfos = m_Form.Infos();
			return r;
		}

		public System.Windows.Forms.DialogResult ShowDialog(out AI_Filter.FILTER[] rfArtikel)
		{
			// Stays null unless the dialog ends with OK.
			rfArtikel = null;
			System.Windows.Forms.DialogResult r = ShowDialog();
			if (r == System.Windows.Forms.DialogResult.OK)
				using (AI_Filter filter = new AI_Filter())
					filter.erzeugeFilter(out rfArtikel, false, m_vInfos, false, true, m_rfParent);
			return r;
		}

		/// <summary>
		/// The criteria of the last confirmed dialog; bLeer when there are none.
		/// </summary>
		public void getFilterInfos(out AI_Filter.INFO_STRUCT[] vInfos, out bool bLeer)
		{
			vInfos = m_vInfos;
			bLeer = m_vInfos.Length == 0;
		}

		private void _ManagedDispose()
		{
			if (m_Form != null)
				m_Form.Dispose();
			m_Form = null;
		}

		private class FilterForm : Form
		{
			/// <summary>
			/// Lets selectors that return a list and selectors that return a single value share one
			/// row builder.
			/// </summary>
			private delegate bool Auswahl(IWin32Window owner, out string[] vstr);

			/// <summary>
			/// Wraps a single-value selector. A cancelled choice gives null, an empty value gives
			/// an empty array, and any other value a one-element array, for example "ROT" gives
			/// {"ROT"}.
			/// </summary>
			private static bool Einer(bool b, string str, out string[] vstr)
			{
				vstr = b ? (str == "" ? new string[0] : new[] { str }) : null;
				return b;
			}

			private readonly bool m_bLeerErlaubt;
			private readonly List<KeyValuePair<AI_Filter.INFO_TYP, TextBox>> m_listKriterien = new List<KeyValuePair<AI_Filter.INFO_TYP, TextBox>>();
			private TextBox txtText;

			internal FilterForm(bool bLeerErlaubt)
			{
				m_bLeerErlaubt = bLeerErlaubt;
				Name = "HIS_FilterDlg";
				Text = "Artikelfilter";
				FormBorderStyle = FormBorderStyle.FixedDialog;
				MaximizeBox = false;
				MinimizeBox = false;
				ShowInTaskbar = false;
				StartPosition = FormStartPosition.CenterParent;
				Zeile(AI_Filter.INFO_TYP.FIL_WARENGRP, "Warengruppe", (IWin32Window o, out string[] v) => AI_Selektiere.SelektiereWarGrp(out v, true, 1, o));
				Zeile(AI_Filter.INFO_TYP.FIL_LIEF, "Lieferant", (IWin32Window o, out string[] v) => AI_Selektiere.SelektiereLief(out v, true, 1, o));
				Zeile(AI_Filter.INFO_TYP.FIL_FARBE, "Farbe", (IWin32Window o, out string[] v) => Einer(AI_Selektiere.SelektiereFarbe(out string s, true, 1, o), s, out v));
				Zeile(AI_Filter.INFO_TYP.FIL_MATERIAL, "Material", (IWin32Window o, out string[] v) => Einer(AI_Selektiere.SelektiereMaterial(out string s, true, 1, o), s, out v));
				Zeile(AI_Filter.INFO_TYP.FIL_SAISON, "Saison", (IWin32Window o, out string[] v) => Einer(AI_Selektiere.SelektiereSaison(out string s, false, true, 1, o), s, out v));
				Zeile(AI_Filter.INFO_TYP.FIL_ZIELGRP, "Zielgruppe", (IWin32Window o, out string[] v) => Einer(AI_Selektiere.SelektiereZielGrp(out string s, true, 1, o), s, out v));
				Zeile(AI_Filter.INFO_TYP.FIL_FILIALE, "Filiale", (IWin32Window o, out string[] v) => AI_Selektiere.SelektiereFiliale(out v, true, 1, o, false));
				// The text line goes below all criterion rows. With the seven rows above, y is 12
				// + 30 * 7 = 222.
				int y = 12 + 30 * m_listKriterien.Count;
				Controls.Add(new Label { Text = "Text", Location = new Point(12, y + 3), Size = new Size(100, 20) });
				txtText = new TextBox { Name = "txtText", Location = new Point(116, y), Size = new Size(300, 22) };
				Controls.Add(txtText);
				Button btnOK = new Button { Name = "btnOK", Text = "OK", Location = new Point(260, y + 40), Size = new Size(80, 26) };
				Button btnAbbruch = new Button { Name = "btnAbbruch", Text = "Abbrechen", DialogResult = DialogResult.Cancel, Location = new Point(346, y + 40), Size = new Size(80, 26) };
				// The OK button has no DialogResult of its own. Clicking it, or pressing Enter
				// through AcceptButton, closes the form only when an empty filter is allowed or at
				// least one line is filled; otherwise the form stays open.
				btnOK.Click += (sender, e) =>
				{
					if (m_bLeerErlaubt || Infos().Length > 0)
						DialogResult = DialogResult.OK;
				};
				Controls.Add(btnOK);
				Controls.Add(btnAbbruch);
				AcceptButton = btnOK;
				CancelButton = btnAbbruch;
				ClientSize = new Size(440, y + 78);
			}

			private void Zeile(AI_Filter.INFO_TYP typ, string strText, Auswahl auswahl)
			{
				// Rows are placed 30 pixels apart from y 12. The row index is the count before
				// this row is added.
				int y = 12 + 30 * m_listKriterien.Count;
				TextBox txt = new TextBox { Name = "txt" + typ, ReadOnly = true, Location = new Point(116, y), Size = new Size(264, 22) };
				Button btn = new Button { Name = "btn" + typ, Text = "...", Location = new Point(386, y - 1), Size = new Size(30, 24) };
				btn.Click += (sender, e) =>
				{
					string[] vstr;
					// A cancelled choice leaves the text as it is. A made choice replaces it,
					// joined by commas, for example {"10","20"} gives "10,20", which Infos splits
					// back into a list.
					if (auswahl(this, out vstr))
						txt.Text = string.Join(",", vstr);
				};
				Controls.Add(new Label { Text = strText, Location = new Point(12, y + 3), Size = new Size(100, 20) });
				Controls.Add(txt);
				Controls.Add(btn);
				// The order of this list is the order of the criteria that Infos returns.
				m_listKriterien.Add(new KeyValuePair<AI_Filter.INFO_TYP, TextBox>(typ, txt));
			}

			/// <summary>
			/// One choice list per filled line, the text as a search text.
			/// </summary>
			internal AI_Filter.INFO_STRUCT[] Infos()
			{
				// The criterion boxes are read-only, so only a choice made with the button can
				// fill them.
				List<AI_Filter.INFO_STRUCT> list = new List<AI_Filter.INFO_STRUCT>();
				foreach (KeyValuePair<AI_Filter.INFO_TYP, TextBox> kvp in m_listKriterien)
					if (kvp.Value.Text.Trim() != "")
						list.Add(new AI_Filter.INFO_STRUCT
						{
							infoTyp = kvp.Key,
							rfInfo = new AI_Filter.strVonBisListe { m_bAlle = false, m_bAuswahl = true, m_vstrAuswahl = kvp.Value.Text.Split(',') }
						});
				// The search text is trimmed and stored in m_strVon rather than as a choice list.
				// It is always added after the criterion rows.
				if (txtText.Text.Trim() != "")
					list.Add(new AI_Filter.INFO_STRUCT
					{
						infoTyp = AI_Filter.INFO_TYP.FIL_TEXT,
						rfInfo = new AI_Filter.strVonBisListe { m_bAlle = false, m_strVon = txtText.Text.Trim() }
					});
				return list.ToArray();
			}
		}
	}
}
