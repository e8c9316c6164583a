using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace HisGui
{
	/// <summary>
	/// The pick list behind every AI_Selektiere family: one row per entry of the selection array,
	/// one grid column per array column. With fewer headers than columns the leading columns are
	/// hidden (they hold a row number or key) and the headers title the rest; without headers every
	/// column shows untitled. Rows come sorted by the sort column (1-based, 0 keeps the given
	/// order); a header click sorts again. OK returns the selection column (0-based) of the chosen
	/// rows; with an empty choice allowed OK also closes with nothing chosen.
	/// </summary>
	internal class AI_SelektiereDlg : Form
	{
		private readonly bool m_bLeerErlaubt;
		private readonly int m_iSelSpa;
		private DataGridView dgvAuswahl;
		private Button btnOK;
		private Button btnAbbruch;

		internal AI_SelektiereDlg(string[,] vstrAuswahlliste, string strCaption, string[] vstrHeader, bool bLeerErlaubt,
			int iSelSpa, int iSortspa, bool bNumerisch, bool bMehrfach)
		{
			m_bLeerErlaubt = bLeerErlaubt;
			m_iSelSpa = iSelSpa;
			InitializeComponent();
			Text = strCaption ?? "";
			dgvAuswahl.MultiSelect = bMehrfach;

			int iZeilen = vstrAuswahlliste == null ? 0 : vstrAuswahlliste.GetLength(0);
			int iSpalten = vstrAuswahlliste == null ? 0 : vstrAuswahlliste.GetLength(1);
			int iVerdeckt = vstrHeader != null && vstrHeader.Length < iSpalten ? iSpalten - vstrHeader.Length : 0;
			for (int s = 0; s < iSpalten; s++)
			{
				DataGridViewTextBoxColumn col = new DataGridViewTextBoxColumn();
				col.Name = "Spalte" + s;
				col.HeaderText = vstrHeader != null && s >= iVerdeckt && s - iVerdeckt < vstrHeader.Length ? vstrHeader[s - iVerdeckt] ?? "" : "";
				col.Visible = s >= iVerdeckt;
				col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
				dgvAuswahl.Columns.Add(col);
			}
			if (iSpalten > 0)
				dgvAuswahl.Columns[iSpalten - 1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;

			List<string[]> listZeilen = new List<string[]>();
			for (int z = 0; z < iZeilen; z++)
			{
				string[] zeile = new string[iSpalten];
				for (int s = 0; s < iSpalten; s++)
					zeile[s] = vstrAuswahlliste[z, s] ?? "";
				listZeilen.Add(zeile);
			}
			int iSort = iSortspa - 1;
			if (iSort >= 0 && iSort < iSpalten)
			{
				// stable: equal values keep the given order
				List<KeyValuePair<int, string[]>> listStabil = new List<KeyValuePair<int, string[]>>();
				for (int z = 0; z < listZeilen.Count; z++)
					listStabil.Add(new KeyValuePair<int, string[]>(z, listZeilen[z]));
				listStabil.Sort((a, b) =>
				{
					int i = Vergleiche(a.Value[iSort], b.Value[iSort], bNumerisch);
					return i != 0 ? i : a.Key.CompareTo(b.Key);
				});
				listZeilen = listStabil.ConvertAll(kvp => kvp.Value);
			}
			foreach (string[] zeile in listZeilen)
				dgvAuswahl.Rows.Add(zeile);
		}

		private static int Vergleiche(string a, string b, bool bNumerisch)
		{
			double da, db;
			if (bNumerisch && double.TryParse(a.Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, out da)
				&& double.TryParse(b.Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, out db))
				return da.CompareTo(db);
			return string.Compare(a.Trim(), b.Trim(), StringComparison.CurrentCultureIgnoreCase);
		}

		/// <summary>
		/// The selection column of the chosen rows, in the order shown.
		/// </summary>
		internal string[] Auswahl
		{
			get
			{
				List<string> list = new List<string>();
				foreach (DataGridViewRow row in dgvAuswahl.Rows)
					if (row.Selected && m_iSelSpa >= 0 && m_iSelSpa < dgvAuswahl.Columns.Count)
						list.Add((row.Cells[m_iSelSpa].Value ?? "").ToString());
				return list.ToArray();
			}
		}

		private void bestaetige()
		{
			if (dgvAuswahl.SelectedRows.Count == 0 && !m_bLeerErlaubt)
				return;
			DialogResult = DialogResult.OK;
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			bestaetige();
		}

		private void dgvAuswahl_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
		{
			if (e.RowIndex >= 0)
				bestaetige();
		}

		private void AI_SelektiereDlg_Shown(object sender, EventArgs e)
		{
			// nothing is chosen until the user picks a row
			dgvAuswahl.ClearSelection();
			dgvAuswahl.CurrentCell = null;
		}

		private void InitializeComponent()
		{
			this.dgvAuswahl = new DataGridView();
			this.btnOK = new Button();
			this.btnAbbruch = new Button();
			((System.ComponentModel.ISupportInitialize)(this.dgvAuswahl)).BeginInit();
			this.SuspendLayout();
			this.dgvAuswahl.AllowUserToAddRows = false;
			this.dgvAuswahl.AllowUserToDeleteRows = false;
			this.dgvAuswahl.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			this.dgvAuswahl.Location = new Point(8, 8);
			this.dgvAuswahl.Name = "dgvAuswahl";
			this.dgvAuswahl.ReadOnly = true;
			this.dgvAuswahl.RowHeadersVisible = false;
			this.dgvAuswahl.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
			this.dgvAuswahl.Size = new Size(464, 312);
			this.dgvAuswahl.TabIndex = 0;
			this.dgvAuswahl.CellDoubleClick += new DataGridViewCellEventHandler(this.dgvAuswahl_CellDoubleClick);
			this.btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.btnOK.Location = new Point(304, 328);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new Size(80, 26);
			this.btnOK.TabIndex = 1;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new EventHandler(this.btnOK_Click);
			this.btnAbbruch.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.btnAbbruch.DialogResult = DialogResult.Cancel;
			this.btnAbbruch.Location = new Point(392, 328);
			this.btnAbbruch.Name = "btnAbbruch";
			this.btnAbbruch.Size = new Size(80, 26);
			this.btnAbbruch.TabIndex = 2;
			this.btnAbbruch.Text = "Abbrechen";
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnAbbruch;
			this.ClientSize = new Size(480, 362);
			this.Controls.Add(this.dgvAuswahl);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnAbbruch);
			this.MinimizeBox = false;
			this.Name = "AI_SelektiereDlg";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Shown += new EventHandler(this.AI_SelektiereDlg_Shown);
			((System.ComponentModel.ISupportInitialize)(this.dgvAuswahl)).EndInit();
			this.ResumeLayout(false);
		}
	}
}
