/*
 * Confirmation dialog that asks which data of one or more attributes should be deleted: article
 * values, mappings, the attribute definition and product-group restrictions. The constructor
 * receives names and counts, fills the "{0}"/"{1}" placeholders in the designer texts, and hides
 * options that have no data. On OK the checkbox choices are validated and copied into fields. The
 * caller reads them through the get properties once DialogResult is OK.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Linq;

namespace HisGui.WelneVel
{
	public partial class frmCustProps_DefPropsLoeschen : HISForm.AI_Form
	{
		/// <summary>
		/// The constructor replaces these empty initial lists with the caller's list instances.
		/// </summary>
		private SortedList<string, string> m_slistID_Name = new SortedList<string, string>();
		private SortedList<string, int> m_slistARTCUST_Anzahl = new SortedList<string, int>();
		private SortedList<string, int> m_slistHATTRI2CUST_Anzahl = new SortedList<string, int>();
		private SortedList<string, string> m_slistHATTRI2CUST_Info = new SortedList<string, string>();
		private int m_iAnzahlArtikel;
		private int m_iAnzahlMapping;
		private bool m_bEinschraenkungWarengruppe;
		private int m_iAnzahlWarengruppe;

		/// <summary>
		/// These are set only in btnOK_Click, so they stay false if the dialog is cancelled or
		/// closed any other way.
		/// </summary>
		private bool m_bARTCUST;
		private bool m_bHATTRI2CUST;
		private bool m_bDEFPROPS;
		private bool m_bDEFPR2WG;

		public frmCustProps_DefPropsLoeschen(SortedList<string, string> slistID_Name,
																				 SortedList<string, int> slistARTCUST_Anzahl,
																				 int iAnzahlArtikel,
																				 SortedList<string, int> slistHATTRI2CUST_Anzahl,
																				 SortedList<string, string> slistHATTRI2CUST_Info,
																				 int iAnzahlMapping,
																				 bool bEinschraenkungWarengruppe,
																				 int iAnzahlWarengruppe)
		{
			// This must run first, because the String.Format calls below use the designer texts as
			// their format templates.
			InitializeComponent();

			m_slistID_Name = slistID_Name;
			m_slistARTCUST_Anzahl = slistARTCUST_Anzahl;
			m_iAnzahlArtikel = iAnzahlArtikel;
			m_slistHATTRI2CUST_Anzahl = slistHATTRI2CUST_Anzahl;
			m_slistHATTRI2CUST_Info = slistHATTRI2CUST_Info;
			m_iAnzahlMapping = iAnzahlMapping;
			m_bEinschraenkungWarengruppe = bEinschraenkungWarengruppe;
			m_iAnzahlWarengruppe = iAnzahlWarengruppe;

			// Informationszeilen füllen
			if (m_slistID_Name.Count == 1)
			{
				lblID.Text = m_slistID_Name.ElementAt(0).Key;
				lblName.Text = m_slistID_Name.ElementAt(0).Value;
			}
			else
			{
				// With several attributes, for example 3, the ID label shows "3 Attribute" and the
				// name label is cleared. A count of 0 also lands here and shows "0 Attribute".
				lblID.Text = String.Format("{0} Attribute", m_slistID_Name.Count.ToString());
				lblName.Text = "";
			}

			if (m_slistARTCUST_Anzahl.Count == 1)
			{
				// Only with exactly one entry does its key fill the checkbox placeholder. Both
				// branches show the same total m_iAnzahlArtikel.
				chkARTCUST.Text = String.Format(chkARTCUST.Text, m_slistARTCUST_Anzahl.ElementAt(0).Key);
				lblARTCUST.Text = String.Format(lblARTCUST.Text, m_iAnzahlArtikel);
			}
			else
			{
				chkARTCUST.Text = String.Format(chkARTCUST.Text, "ART_CUST, ARTCUST?");
				lblARTCUST.Text = String.Format(lblARTCUST.Text, m_iAnzahlArtikel);
			}

			if (m_slistHATTRI2CUST_Anzahl.Count == 1)
			{
				chkHATTRI2CUST.Text = String.Format(chkHATTRI2CUST.Text, m_slistHATTRI2CUST_Anzahl.ElementAt(0).Key);
				// The info indexer throws KeyNotFoundException if m_slistHATTRI2CUST_Info lacks
				// the key of the single count entry.
				lblHATTRI2CUST.Text = String.Format(lblHATTRI2CUST.Text,
																						m_slistHATTRI2CUST_Info[m_slistHATTRI2CUST_Anzahl.ElementAt(0).Key],
																						m_iAnzahlMapping);
			}
			else
			{
				chkHATTRI2CUST.Text = String.Format(chkHATTRI2CUST.Text, "???2CUST");
				lblHATTRI2CUST.Text = String.Format(lblHATTRI2CUST.Text, "div. Attributen", m_iAnzahlMapping);
			}

			// kein Mapping vorhanden -> kann nicht gelöscht werden
			chkHATTRI2CUST.Checked = (m_slistHATTRI2CUST_Anzahl.Count > 0);
			// With no mapping entries the checkbox is unchecked and hidden, and btnOK_Click then
			// skips the mapping requirement.
			chkHATTRI2CUST.Visible = (m_slistHATTRI2CUST_Anzahl.Count > 0);
			lblHATTRI2CUST.Visible = (m_slistHATTRI2CUST_Anzahl.Count > 0);

			// ergänzend: sollen auch Warengruppenbeschränkungen entfernt werden?
			lblDEFPR2WG.Text = String.Format(lblDEFPR2WG.Text, m_iAnzahlWarengruppe);
			// The designer disables this checkbox, so the user cannot toggle it; it only follows
			// chkDEFPROPS through the CheckedChanged handler.
			chkDEFPR2WG.Checked = m_bEinschraenkungWarengruppe;
			chkDEFPR2WG.Visible = m_bEinschraenkungWarengruppe;
			lblDEFPR2WG.Visible = m_bEinschraenkungWarengruppe;
		}

		private void chkDEFPROPS_CheckedChanged(object sender, EventArgs e)
		{
			// Without a restriction, the hidden checkbox stays unchecked whatever chkDEFPROPS
			// does.
			if (m_bEinschraenkungWarengruppe)
				chkDEFPR2WG.Checked = chkDEFPROPS.Checked;
		}

		private void btnAbbruch_Click(object sender, EventArgs e)
		{
			this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.Close();
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			if (chkDEFPROPS.Checked)
			{
				// Deleting the definition also requires deleting the article values, and the
				// mappings whenever any exist. Otherwise a message is shown and the dialog stays
				// open with no result stored.
				if (!chkARTCUST.Checked || (m_slistHATTRI2CUST_Anzahl.Count > 0 && !chkHATTRI2CUST.Checked))
				{
					if (m_slistHATTRI2CUST_Anzahl.Count > 0)
						MessageBox.Show("Die Definition des Attributs kann nur geöscht werden, wenn auch die beim Artikel eingetragenen Werte und die Mappings gelöscht werden.");
					else
						MessageBox.Show("Die Definition des Attributs kann nur geöscht werden, wenn auch die beim Artikel eingetragenen Werte gelöscht werden.");

					return;
				}
			}

			// The choices are stored only after validation has passed.
			m_bARTCUST = chkARTCUST.Checked;
			m_bHATTRI2CUST = chkHATTRI2CUST.Checked;
			m_bDEFPROPS = chkDEFPROPS.Checked;
			m_bDEFPR2WG = chkDEFPR2WG.Checked;

			//diese Form wird mit OK beendet
			this.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.Close();
		}

		/// <summary>
		/// This reflects the user's choice only after the dialog ended with OK; otherwise it is
		/// false.
		/// </summary>
		public bool getARTCUST
		{
			get { return m_bARTCUST; }
		}

		public bool getHATTRI2CUST
		{
			get { return m_bHATTRI2CUST; }
		}

		public bool getDEFPROPS
		{
			get { return m_bDEFPROPS; }
		}

		public bool getDEFPR2WG
		{
			get { return m_bDEFPR2WG; }
		}
	}
}
