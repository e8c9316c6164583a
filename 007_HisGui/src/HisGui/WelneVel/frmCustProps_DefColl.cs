/*
 * Edits one selection-list definition record in the DEFCOLLS table: its ID, name, plural, data
 * type, length and a second-value flag. On load, the form reads string lengths from CUSTPROP and
 * DEFCOLLS to set input limits. If an ID was passed in, it loads that record, then enables
 * controls according to the mode and whether globaleFunktionen.pruefeDefCollBenutzt reports the
 * ID. OK runs Speichern, which validates, appends a new record or seeks the existing one, writes
 * the enabled fields and closes with DialogResult.OK on success. The number button scans upward
 * from the lowest allowed ID for the first key HISSeek does not find.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using TaldeVik;
using MiroRo.Misc;
using HisUsr;

namespace HisGui.WelneVel
{
	/// <summary>
	/// Definition einer Auswahl-Liste
	/// </summary>
	public class frmCustProps_DefColl : HISForm.AI_Form 
	{
		private System.ComponentModel.IContainer components;

        #region member 
        /// <summary>
        /// An empty ID means a new record is being created; Speichern stores the saved key here
        /// after writing a new record, and getID returns it.
        /// </summary>
        protected string m_strID = "";
        /// <summary>
        /// Only mode 1 enables data type, length and the flag; mode 2 shows OK only for IDs from
        /// 1000 to 7999.
        /// </summary>
        private int m_iModusBearbeiten;             //0 = Anzeigen, 1 = Editieren, 2 = Zuweisungen bearbeiten
        private bool m_bStandardColl = false;
		/// <summary>
		/// Filled in Load for "C" and "N" only. The SortedList indexer in
		/// cbDatatype_SelectedChanged throws for any key not added here.
		/// </summary>
		SortedList <string, int > m_slistDatatypeMaxLen  = new SortedList <string, int >();
		/// <summary>
		/// A user whose id is int.MaxValue may enter new IDs starting at 1 instead of m_iMinID.
		/// </summary>
		bool m_bAdmin = ((USR_User) USR_HisMandant.Exemplar()).GetId() == int.MaxValue;
		/// <summary>
		/// Key width used to zero-pad IDs; Load replaces it with the length of the DEFCOLLS ID
		/// value.
		/// </summary>
		int m_iLenID = 4;
		int m_iMinID = 1000;
		int m_iMaxID = 7999;
        #endregion member 

		public frmCustProps_DefColl(string strID, int iModusBearbeiten)
		{
            InitializeComponent();
            m_strID = strID;
            m_iModusBearbeiten = iModusBearbeiten;
		}

        public string getID() 
        {
		    return m_strID;
        }

        private void btnOK_Click(object sender, System.EventArgs e) 
        {
            if (Speichern())
            {
                DialogResult = DialogResult.OK;
                Close();
            }
        }

        /// <summary>
        /// Returns true only when a record was found or created and its fields were written; on
        /// failure it returns false so the dialog stays open.
        /// </summary>
        private bool Speichern()
        {
            string strNr = txtNummer.Text.Trim();
            int iNr = 0;

            //sind alle Feldeingaben korrekt?
            if (m_strID == string.Empty)
            {
                // Only new records are range-checked, because an existing ID cannot be edited
                // (txtNummer is disabled).
                int iMinID = m_bAdmin ? 1 : m_iMinID;
                if (strNr == string.Empty ||            //leer
                    !int.TryParse(strNr, out iNr) ||    //keine Ganzzahl
                     iNr < iMinID || iNr > m_iMaxID)    //Fehler bei der Definition. Reale ID muss im Bereich iMinID bis iMaxID liegen
                {
                    MessageBox.Show(DBCode.DBGetText(2,66,38,iMinID,m_iMaxID));
                    txtNummer.Focus();
                    return false;
                }
            }
            if (txtName.Text.Trim() == string.Empty)    //leer
            {
                MessageBox.Show(DBCode.DBGetText(2,66,36));
                txtName.Focus();
                return false;
            }
            if (txtPlural.Text.Trim() == string.Empty)  //leer
            {
                MessageBox.Show(DBCode.DBGetText(2,66,37));
                txtPlural.Focus();
                return false;
            }

			using (DBDatei dbDefCollEdit = new DBDatei("DEFCOLLS"))
			{
				if (dbDefCollEdit.isValid() && dbDefCollEdit.select("DEFCOLLS") == DBCode.__r4success)
				{
					//Normal Nummerische Sortierung
					if (m_strID == string.Empty) 
					{
						// The format becomes "{0:D04}" for width 4, so 42 gives "0042" and 1234
						// gives "1234".
						strNr = String.Format("{0:D0" + m_iLenID + "}", iNr);

						//R4Rxxxx - Prüfung auf freie ID
						if (dbDefCollEdit.HISSeek(strNr) != DBCode.__r4success) 
						{
							// A record is appended only when the key is not found. Its ID is
							// written first so the ID check below matches the current record.
							dbDefCollEdit.NeuAppend();
							dbDefCollEdit.HISLock();
							dbDefCollEdit.Put("ID", strNr);
							dbDefCollEdit.unlock();
						}
						else
						{
							//Gewähle ID ist bereits vorhanden !
							MessageBox.Show(DBCode.DBGetText(2,66,39));
							txtNummer.Focus();
							// Clearing strNr skips the field writes and makes Speichern return
							// false.
							strNr = "";
						}
					}
					else 
					{
						strNr = m_strID;

						if (dbDefCollEdit.HISSeek(strNr) != DBCode.__r4success) 
						{
							MessageBox.Show(DBCode.DBGetText(2,66,40));
							//Hier steht, daß die gewählte Position nicht vorhanden ist.
							strNr = "";
						}
					}
					// Writes go only to the record currently positioned by the seek or append.
					if (strNr != string.Empty && dbDefCollEdit.GetTrim("ID") == strNr) 
					{
						dbDefCollEdit.HISLock();
						// Only enabled controls are written, so fields locked by mode or usage
						// keep their stored values.
						if (txtName.Enabled) 
						{
							dbDefCollEdit.Put("NAME", txtName.Text.Trim());
						}
						if (txtPlural.Enabled) 
						{
							dbDefCollEdit.Put("PLURAL", txtPlural.Text.Trim());
						}
                        if (cbDatatype.Enabled) 
                        {
						    // SelectedValue comes from the DataTable's ID column, so "C" or "N" is
						    // stored.
						    dbDefCollEdit.Put("DATATYPE", cbDatatype.SelectedValue.ToString());
                        }
						if (nudLaenge.Enabled) 
						{
							dbDefCollEdit.Put("LAENGE", Convert.ToInt32(nudLaenge.Value));
						}
						if (chkShowVal2.Enabled) 
						{
							dbDefCollEdit.Put("SHOWVAL2", chkShowVal2.Checked);
						}
						dbDefCollEdit.unlock();
						// Updates m_strID so that getID returns the new record's ID after the
						// dialog closes.
						if (m_strID == string.Empty) 
						{
							m_strID = strNr;
						}
					}
				}
				if (dbDefCollEdit.isValid()) 
				{
					dbDefCollEdit.close();
				}
			}
            return strNr != string.Empty;
        }
        
        #region AI_GUI
		#region AI_GUI
		#region Windows Form Designer generated code
        private HISForm.AI_Button btnOK;
        private HISForm.AI_Button btnAbbruch;
		private HISForm.AI_Label lblLabelNr;
		private HISForm.AI_Label lblLabelName;
		private HISForm.AI_Label lblLabelPlural;
        private TextBox txtNummer;
        private TextBox txtPlural;
        private TextBox txtName;
        private GroupBox grpFeldDefinition;
        private NumericUpDown nudLaenge;
        private HISForm.AI_CheckBox chkShowVal2;
        private HISForm.AI_Label lblLabelLaenge;
        private HISForm.AI_Label lblLabelDatatype;
        private ComboBox cbDatatype;
        private HISForm.AI_Label lblHinweisDS;
        private HISForm.AI_Button btnNummer;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.btnOK = new HISForm.AI_Button();
            this.btnAbbruch = new HISForm.AI_Button();
            this.lblLabelNr = new HISForm.AI_Label();
            this.lblLabelName = new HISForm.AI_Label();
            this.lblLabelPlural = new HISForm.AI_Label();
            this.txtNummer = new System.Windows.Forms.TextBox();
            this.txtPlural = new System.Windows.Forms.TextBox();
            this.txtName = new System.Windows.Forms.TextBox();
            this.grpFeldDefinition = new System.Windows.Forms.GroupBox();
            this.lblHinweisDS = new HISForm.AI_Label();
            this.nudLaenge = new System.Windows.Forms.NumericUpDown();
            this.chkShowVal2 = new HISForm.AI_CheckBox();
            this.lblLabelLaenge = new HISForm.AI_Label();
            this.cbDatatype = new System.Windows.Forms.ComboBox();
            this.lblLabelDatatype = new HISForm.AI_Label();
            this.btnNummer = new HISForm.AI_Button();
            this.grpFeldDefinition.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudLaenge)).BeginInit();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnOK.Location = new System.Drawing.Point(187, 289);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(108, 24);
            this.btnOK.TabIndex = 3;
            this.btnOK.Text = "OK|117, 10, 13";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnAbbruch
            // 
            this.btnAbbruch.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAbbruch.Location = new System.Drawing.Point(12, 289);
            this.btnAbbruch.Name = "btnAbbruch";
            this.btnAbbruch.Size = new System.Drawing.Size(108, 24);
            this.btnAbbruch.TabIndex = 4;
            this.btnAbbruch.Text = "Abbrechen|32,1,100036";
            this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
            // 
            // lblLabelNr
            // 
            this.lblLabelNr.AutoSize = true;
            this.lblLabelNr.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLabelNr.Location = new System.Drawing.Point(19, 15);
            this.lblLabelNr.Name = "lblLabelNr";
            this.lblLabelNr.Size = new System.Drawing.Size(65, 16);
            this.lblLabelNr.TabIndex = 35;
            this.lblLabelNr.Text = "Nr|2, 66, 1";
            // 
            // lblLabelName
            // 
            this.lblLabelName.AutoSize = true;
            this.lblLabelName.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLabelName.Location = new System.Drawing.Point(19, 41);
            this.lblLabelName.Name = "lblLabelName";
            this.lblLabelName.Size = new System.Drawing.Size(88, 16);
            this.lblLabelName.TabIndex = 36;
            this.lblLabelName.Text = "Name|2, 66, 3";
            // 
            // lblLabelPlural
            // 
            this.lblLabelPlural.AutoSize = true;
            this.lblLabelPlural.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLabelPlural.Location = new System.Drawing.Point(19, 69);
            this.lblLabelPlural.Name = "lblLabelPlural";
            this.lblLabelPlural.Size = new System.Drawing.Size(92, 16);
            this.lblLabelPlural.TabIndex = 37;
            this.lblLabelPlural.Text = "Plural|2, 66, 29";
            // 
            // txtNummer
            // 
            this.txtNummer.Enabled = false;
            this.txtNummer.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtNummer.Location = new System.Drawing.Point(79, 12);
            this.txtNummer.Name = "txtNummer";
            this.txtNummer.Size = new System.Drawing.Size(100, 22);
            this.txtNummer.TabIndex = 0;
            // 
            // txtPlural
            // 
            this.txtPlural.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtPlural.Location = new System.Drawing.Point(79, 66);
            this.txtPlural.Name = "txtPlural";
            this.txtPlural.Size = new System.Drawing.Size(216, 22);
            this.txtPlural.TabIndex = 2;
            // 
            // txtName
            // 
            this.txtName.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtName.Location = new System.Drawing.Point(79, 38);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(216, 22);
            this.txtName.TabIndex = 1;
            // 
            // grpFeldDefinition
            // 
            this.grpFeldDefinition.Controls.Add(this.lblHinweisDS);
            this.grpFeldDefinition.Controls.Add(this.nudLaenge);
            this.grpFeldDefinition.Controls.Add(this.chkShowVal2);
            this.grpFeldDefinition.Controls.Add(this.lblLabelLaenge);
            this.grpFeldDefinition.Controls.Add(this.cbDatatype);
            this.grpFeldDefinition.Controls.Add(this.lblLabelDatatype);
            this.grpFeldDefinition.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.grpFeldDefinition.Location = new System.Drawing.Point(12, 104);
            this.grpFeldDefinition.Name = "grpFeldDefinition";
            this.grpFeldDefinition.Size = new System.Drawing.Size(283, 175);
            this.grpFeldDefinition.TabIndex = 74;
            this.grpFeldDefinition.TabStop = false;
            this.grpFeldDefinition.Text = "Feld-Definition|2, 66, 21";
            // 
            // lblHinweisDS
            // 
            this.lblHinweisDS.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblHinweisDS.ForeColor = System.Drawing.Color.Red;
            this.lblHinweisDS.Location = new System.Drawing.Point(12, 111);
            this.lblHinweisDS.Name = "lblHinweisDS";
            this.lblHinweisDS.Size = new System.Drawing.Size(247, 54);
            this.lblHinweisDS.TabIndex = 87;
            this.lblHinweisDS.Text = "Feld-Definition kann nicht geändert werden, da die Auswahl-Liste bereits für Arti" +
                "kel-Attribute genutzt wird!|2, 66, 32";
            // 
            // nudLaenge
            // 
            this.nudLaenge.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.nudLaenge.Location = new System.Drawing.Point(92, 60);
            this.nudLaenge.Maximum = new decimal(new int[] {
            4,
            0,
            0,
            0});
            this.nudLaenge.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nudLaenge.Name = "nudLaenge";
            this.nudLaenge.Size = new System.Drawing.Size(57, 22);
            this.nudLaenge.TabIndex = 1;
            this.nudLaenge.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudLaenge.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // chkShowVal2
            // 
            this.chkShowVal2.AutoSize = true;
            this.chkShowVal2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkShowVal2.Location = new System.Drawing.Point(15, 88);
            this.chkShowVal2.Name = "chkShowVal2";
            this.chkShowVal2.Size = new System.Drawing.Size(173, 20);
            this.chkShowVal2.TabIndex = 2;
            this.chkShowVal2.Text = "Wert 2 anzeigen|2, 66, 13";
            this.chkShowVal2.UseVisualStyleBackColor = true;
            // 
            // lblLabelLaenge
            // 
            this.lblLabelLaenge.AutoSize = true;
            this.lblLabelLaenge.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLabelLaenge.Location = new System.Drawing.Point(12, 62);
            this.lblLabelLaenge.Name = "lblLabelLaenge";
            this.lblLabelLaenge.Size = new System.Drawing.Size(89, 16);
            this.lblLabelLaenge.TabIndex = 78;
            this.lblLabelLaenge.Text = "Länge|2, 66, 5";
            // 
            // cbDatatype
            // 
            this.cbDatatype.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbDatatype.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbDatatype.FormattingEnabled = true;
            this.cbDatatype.Items.AddRange(new object[] {
            "C - Text",
            "N - Zahl",
            "L - ",
            "D - Datum"});
            this.cbDatatype.Location = new System.Drawing.Point(92, 30);
            this.cbDatatype.Name = "cbDatatype";
            this.cbDatatype.Size = new System.Drawing.Size(167, 24);
            this.cbDatatype.TabIndex = 0;
            this.cbDatatype.SelectedIndexChanged += new System.EventHandler(this.cbDatatype_SelectedIndexChanged);
            this.cbDatatype.SelectedValueChanged += new System.EventHandler(this.cbDatatype_SelectedValueChanged);
            // 
            // lblLabelDatatype
            // 
            this.lblLabelDatatype.AutoSize = true;
            this.lblLabelDatatype.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLabelDatatype.Location = new System.Drawing.Point(12, 31);
            this.lblLabelDatatype.Name = "lblLabelDatatype";
            this.lblLabelDatatype.Size = new System.Drawing.Size(105, 16);
            this.lblLabelDatatype.TabIndex = 75;
            this.lblLabelDatatype.Text = "Datentyp|2, 66, 4";
            // 
            // btnNummer
            // 
            this.btnNummer.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnNummer.Location = new System.Drawing.Point(185, 10);
            this.btnNummer.Name = "btnNummer";
            this.btnNummer.Size = new System.Drawing.Size(76, 24);
            this.btnNummer.TabIndex = 5;
            this.btnNummer.Text = "Freie Nr|2, 66, 41";
            this.btnNummer.Click += new System.EventHandler(this.btnNummer_Click);
            // 
            // frmCustProps_DefColl
            // 
            this.AITranslateAllControls = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(313, 325);
            this.Controls.Add(this.btnNummer);
            this.Controls.Add(this.grpFeldDefinition);
            this.Controls.Add(this.txtName);
            this.Controls.Add(this.txtPlural);
            this.Controls.Add(this.txtNummer);
            this.Controls.Add(this.lblLabelPlural);
            this.Controls.Add(this.lblLabelName);
            this.Controls.Add(this.lblLabelNr);
            this.Controls.Add(this.btnAbbruch);
            this.Controls.Add(this.btnOK);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmCustProps_DefColl";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Definition Auswahl-Liste";
            this.Load += new System.EventHandler(this.frmCustProps_DefColl_Load);
            this.grpFeldDefinition.ResumeLayout(false);
            this.grpFeldDefinition.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudLaenge)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
		#endregion
        #endregion AI_GUI
        #endregion AI_GUI

        private void frmCustProps_DefColl_Load(object sender, EventArgs e) 
        {
            translateConrols(Controls);

			//Max-Laengen Dic.
			using (DBDatei dbCustPropX = new DBDatei("CUSTPROP"))
			{
				if (dbCustPropX.isValid()) 
				{
					dbCustPropX.HISTop();
					// Both data types get the same limit: the length of the KEY string on the
					// first CUSTPROP record.
					m_slistDatatypeMaxLen.Add("C",dbCustPropX.GetStr("KEY").Length);	//C=Char
					m_slistDatatypeMaxLen.Add("N",dbCustPropX.GetStr("KEY").Length);	//N=Numeric
				}
			}

            // This two-row table replaces the designer's four items. Setting DataSource can fire
            // the change handlers, which read m_slistDatatypeMaxLen, so the list is filled above
            // first.
            DataTable dt = new DataTable();
            dt.Columns.Add(new DataColumn("ID", typeof(string)));
            dt.Columns.Add(new DataColumn("Text", typeof(string)));
            DataRow dr;
            dr = dt.Rows.Add();
            dr["ID"] = "C";
            dr["Text"] = "Text";
            dr = dt.Rows.Add();
            dr["ID"] = "N";
            dr["Text"] = "Zahl";

            cbDatatype.DataSource = dt;
            cbDatatype.ValueMember = "ID";
            cbDatatype.DisplayMember = "Text";

			using (DBDatei dbDefCollEdit = new DBDatei("DEFCOLLS"))
			{
				if (dbDefCollEdit.isValid()) 
				{
					if (dbDefCollEdit.select("DEFCOLLS") == DBCode.__r4success) 
					{
						// MaxLength values are taken from the string lengths of the first record's
						// fields.
						m_iLenID = dbDefCollEdit.GetStr("ID").Length;
						txtNummer.MaxLength = m_iLenID;
						txtName.MaxLength = dbDefCollEdit.GetStr("NAME").Length;
						txtPlural.MaxLength = dbDefCollEdit.GetStr("PLURAL").Length;

						if (m_strID != string.Empty) 
						{
							if (dbDefCollEdit.HISSeek(m_strID) == DBCode.__r4success) 
							{
								txtNummer.Text = dbDefCollEdit.GetStr("ID");
								txtName.Text = dbDefCollEdit.GetTrim("NAME");
								txtPlural.Text = dbDefCollEdit.GetTrim("PLURAL");
								cbDatatype.SelectedValue = dbDefCollEdit.GetTrim("DATATYPE");
								nudLaenge.Value = dbDefCollEdit.GetInt("LAENGE");
								chkShowVal2.Checked = dbDefCollEdit.GetBool("SHOWVAL2");
								dbDefCollEdit.HISSkip();
							}
						}
						else 
						{
							// Defaults for a new record are the number type with length 2.
							cbDatatype.SelectedValue = "N";
							nudLaenge.Value = 2;
						}
					}
				}
				if (dbDefCollEdit.isValid()) 
				{
					dbDefCollEdit.close();
				}
			}

            // Usage is only checked for an existing ID; a used list shows the red notice and locks
            // its field definition.
            bool bUsed = m_strID != string.Empty && globaleFunktionen.pruefeDefCollBenutzt(m_strID);
			lblHinweisDS.Visible = bUsed;
			txtNummer.Enabled = m_strID == string.Empty ;
			btnNummer.Visible = m_strID == string.Empty ;
			if(m_strID != string.Empty) 
            {
                // Convert.ToInt32 parses the stored ID. IDs outside 1000..7999 allow name and
                // plural edits only in mode 1; IDs inside that range leave them enabled in every
                // mode.
                if (Convert.ToInt32(m_strID) <= 999 || Convert.ToInt32(m_strID) >= 8000)
                {
                    txtName.Enabled = m_iModusBearbeiten == 1;
                    txtPlural.Enabled = m_iModusBearbeiten == 1;
                }
			}

            cbDatatype.Enabled = !bUsed && m_iModusBearbeiten == 1;
            nudLaenge.Enabled = !bUsed && m_iModusBearbeiten == 1;
            chkShowVal2.Enabled = !bUsed && m_iModusBearbeiten == 1;

			// OK appears in mode 1, or in mode 2 for an existing ID between 1000 and 7999;
			// otherwise the dialog can only be cancelled.
			btnOK.Visible = (m_iModusBearbeiten == 1 || 
                            (m_iModusBearbeiten == 2 && m_strID != string.Empty &&
                            Convert.ToInt32(m_strID) > 999 && Convert.ToInt32(m_strID) < 8000));
        }
        private void cbDatatype_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Reads the ID column from the bound DataRowView; both change events pass it to the
            // same method.
            string strDatatype = ((DataRowView)cbDatatype.SelectedItem).Row["ID"].ToString();
			cbDatatype_SelectedChanged(strDatatype);
        }
        private void cbDatatype_SelectedValueChanged(object sender, EventArgs e)
        {
            string strDatatype = ((DataRowView)cbDatatype.SelectedItem).Row["ID"].ToString();
			cbDatatype_SelectedChanged(strDatatype);
		}
        private void cbDatatype_SelectedChanged(string strDatatype)
        {
            //bei Länge ggf. Nummer anpassen
			if (m_slistDatatypeMaxLen[strDatatype] < Convert.ToInt16(nudLaenge.Value))
			{
				nudLaenge.Value = m_slistDatatypeMaxLen[strDatatype];
			}
			nudLaenge.Maximum = m_slistDatatypeMaxLen[strDatatype];
        }

        private void btnAbbruch_Click(object sender, EventArgs e) 
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        
        /// <summary>
        /// Fills txtNummer with the lowest unused ID, padded to m_iLenID, without saving anything.
        /// </summary>
        private void btnNummer_Click(object sender, EventArgs e)
        {
            int iErste = 0;
            string strFreieID = "";
			using (DBDatei dbDefCollEdit = new DBDatei("DEFCOLLS"))
			{
				if (dbDefCollEdit.isValid())
				{ 
					if (dbDefCollEdit.select("DEFCOLLS") == DBCode.__r4success) 
					{
                        iErste = m_iMinID;

						//Ab dieser nummer wird Suchbereich 1 vergeben
						//wenn der Orchestrator installiert
						if (AI_Einstellungen.dorraTor) 
						{
                            // When AI_Einstellungen.dorraTor is set, the search starts at 2000 or
                            // higher.
                            iErste = Math.Max(iErste, 2000);
						}
						strFreieID = String.Format("{0:D0" + m_iLenID + "}", iErste);
						// Steps up while the key exists. Example: if 1000 and 1001 are taken, the
						// result is "1002".
						while (dbDefCollEdit.HISSeek(strFreieID) == DBCode.__r4success) 
						{
							iErste++;
							strFreieID = String.Format("{0:D0" + m_iLenID + "}", iErste);
						}
					}
				}
				if (dbDefCollEdit.isValid()) 
				{
					dbDefCollEdit.close();
				}
			}
			// iErste stays 0 if the table could not be selected, and it exceeds m_iMaxID when
			// every ID up to 7999 is taken; both cases show the message instead of filling the
			// field.
			if (iErste > 0 && iErste <= m_iMaxID) 
			{
				txtNummer.Text = strFreieID;
			}
			else 
			{
                MessageBox.Show(DBCode.DBGetText(2, 66, 42));
			}
		}

    }
}
