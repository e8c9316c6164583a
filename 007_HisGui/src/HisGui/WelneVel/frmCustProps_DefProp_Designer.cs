/*
 * Builds the dialog's controls: the number, position and name fields, OK and Cancel, and two group
 * boxes. One group box holds the field definition: list/no-list radios, data type, length,
 * decimals, mask, collection and show-value-2. The other holds the extra flags, the mapping combo
 * and the group assignment. It wires the control events and the form's Load to handlers in the
 * other partial class. Several controls start disabled, and Load or the handlers enable some of
 * them.
 */
using System.Windows.Forms;

namespace HisGui.WelneVel
{
    partial class frmCustProps_DefProp : HISForm.AI_Form
    {
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Disposes the components container when called with disposing true, then lets the base
        /// form release the rest.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnOK = new HISForm.AI_Button();
            this.btnAbbruch = new HISForm.AI_Button();
            this.lblLabelNr = new HISForm.AI_Label();
            this.lblLabelName = new HISForm.AI_Label();
            this.lblLabelKurzname = new HISForm.AI_Label();
            this.txtNummer = new System.Windows.Forms.TextBox();
            this.lblLabelPos = new HISForm.AI_Label();
            this.chkIstPflicht = new HISForm.AI_CheckBox();
            this.chkListeAUSW = new HISForm.AI_CheckBox();
            this.chkAnzeigKass = new HISForm.AI_CheckBox();
            this.chkShopExport = new HISForm.AI_CheckBox();
            this.txtKurzname = new System.Windows.Forms.TextBox();
            this.txtName = new System.Windows.Forms.TextBox();
            this.nudPos = new System.Windows.Forms.NumericUpDown();
            this.grpFeldDefinition = new System.Windows.Forms.GroupBox();
            this.lblHinweisDS = new HISForm.AI_Label();
            this.radMitListe_1 = new HISForm.AI_RadioButton();
            this.radMitListe_0 = new HISForm.AI_RadioButton();
            this.txtMaske = new System.Windows.Forms.TextBox();
            this.nudLaenge = new System.Windows.Forms.NumericUpDown();
            this.nudDez = new System.Windows.Forms.NumericUpDown();
            this.chkShowVal2 = new HISForm.AI_CheckBox();
            this.cbCollID = new System.Windows.Forms.ComboBox();
            this.lblLabelMaske = new HISForm.AI_Label();
            this.aI_Label2 = new HISForm.AI_Label();
            this.lblLabelLaenge = new HISForm.AI_Label();
            this.cbDatatype = new System.Windows.Forms.ComboBox();
            this.lblLabelDatatype = new HISForm.AI_Label();
            this.grpWeitereEigenschaften = new System.Windows.Forms.GroupBox();
            this.cbMapping = new System.Windows.Forms.ComboBox();
            this.aI_Label1 = new HISForm.AI_Label();
            this.btnDEFPR2WG = new HISForm.AI_Button();
            this.chkDEFPR2WG = new HISForm.AI_CheckBox();
            this.txtDEFPR2WG = new System.Windows.Forms.TextBox();
            this.btnNummer = new HISForm.AI_Button();
            ((System.ComponentModel.ISupportInitialize)(this.nudPos)).BeginInit();
            this.grpFeldDefinition.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudLaenge)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudDez)).BeginInit();
            this.grpWeitereEigenschaften.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnOK.Location = new System.Drawing.Point(504, 406);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(108, 23);
            this.btnOK.TabIndex = 33;
            this.btnOK.Text = "OK|117, 10, 13";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnAbbruch
            // 
            this.btnAbbruch.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAbbruch.Location = new System.Drawing.Point(12, 406);
            this.btnAbbruch.Name = "btnAbbruch";
            this.btnAbbruch.Size = new System.Drawing.Size(108, 23);
            this.btnAbbruch.TabIndex = 34;
            this.btnAbbruch.Text = "Abbrechen|32,1,100036";
            this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
            // 
            // lblLabelNr
            // 
            this.lblLabelNr.AutoSize = true;
            this.lblLabelNr.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLabelNr.Location = new System.Drawing.Point(24, 15);
            this.lblLabelNr.Name = "lblLabelNr";
            this.lblLabelNr.Size = new System.Drawing.Size(65, 16);
            this.lblLabelNr.TabIndex = 35;
            this.lblLabelNr.Text = "Nr|2, 66, 1";
            // 
            // lblLabelName
            // 
            this.lblLabelName.AutoSize = true;
            this.lblLabelName.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLabelName.Location = new System.Drawing.Point(308, 38);
            this.lblLabelName.Name = "lblLabelName";
            this.lblLabelName.Size = new System.Drawing.Size(88, 16);
            this.lblLabelName.TabIndex = 36;
            this.lblLabelName.Text = "Name|2, 66, 3";
            // 
            // lblLabelKurzname
            // 
            this.lblLabelKurzname.AutoSize = true;
            this.lblLabelKurzname.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLabelKurzname.Location = new System.Drawing.Point(24, 43);
            this.lblLabelKurzname.Name = "lblLabelKurzname";
            this.lblLabelKurzname.Size = new System.Drawing.Size(110, 16);
            this.lblLabelKurzname.TabIndex = 37;
            this.lblLabelKurzname.Text = "Kurzname|2, 66, 2";
            // 
            // txtNummer
            // 
            this.txtNummer.Enabled = false;
            this.txtNummer.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtNummer.Location = new System.Drawing.Point(103, 12);
            this.txtNummer.Name = "txtNummer";
            this.txtNummer.Size = new System.Drawing.Size(100, 22);
            this.txtNummer.TabIndex = 40;
            // 
            // lblLabelPos
            // 
            this.lblLabelPos.AutoSize = true;
            this.lblLabelPos.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLabelPos.Location = new System.Drawing.Point(308, 15);
            this.lblLabelPos.Name = "lblLabelPos";
            this.lblLabelPos.Size = new System.Drawing.Size(82, 16);
            this.lblLabelPos.TabIndex = 41;
            this.lblLabelPos.Text = "Pos|2, 66, 12";
            // 
            // chkIstPflicht
            // 
            this.chkIstPflicht.AutoSize = true;
            this.chkIstPflicht.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkIstPflicht.Location = new System.Drawing.Point(16, 24);
            this.chkIstPflicht.Name = "chkIstPflicht";
            this.chkIstPflicht.Size = new System.Drawing.Size(127, 20);
            this.chkIstPflicht.TabIndex = 55;
            this.chkIstPflicht.Text = "Pflichtfeld|2, 66, 9";
            this.chkIstPflicht.UseVisualStyleBackColor = true;
            // 
            // chkListeAUSW
            // 
            this.chkListeAUSW.AutoSize = true;
            this.chkListeAUSW.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkListeAUSW.Location = new System.Drawing.Point(316, 50);
            this.chkListeAUSW.Name = "chkListeAUSW";
            this.chkListeAUSW.Size = new System.Drawing.Size(157, 20);
            this.chkListeAUSW.TabIndex = 55;
            this.chkListeAUSW.Text = "Listen-AUSW|2, 66, 14";
            this.chkListeAUSW.UseVisualStyleBackColor = true;
            // 
            // chkAnzeigKass
            // 
            this.chkAnzeigKass.AutoSize = true;
            this.chkAnzeigKass.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkAnzeigKass.Location = new System.Drawing.Point(16, 50);
            this.chkAnzeigKass.Name = "chkAnzeigKass";
            this.chkAnzeigKass.Size = new System.Drawing.Size(167, 20);
            this.chkAnzeigKass.TabIndex = 56;
            this.chkAnzeigKass.Text = "Anzeige Kasse|2, 66, 15";
            this.chkAnzeigKass.UseVisualStyleBackColor = true;
            // 
            // chkShopExport
            // 
            this.chkShopExport.AutoSize = true;
            this.chkShopExport.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkShopExport.Location = new System.Drawing.Point(316, 24);
            this.chkShopExport.Name = "chkShopExport";
            this.chkShopExport.Size = new System.Drawing.Size(151, 20);
            this.chkShopExport.TabIndex = 57;
            this.chkShopExport.Text = "Shop-Export|2, 66, 10";
            this.chkShopExport.UseVisualStyleBackColor = true;
            // 
            // txtKurzname
            // 
            this.txtKurzname.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtKurzname.Location = new System.Drawing.Point(103, 40);
            this.txtKurzname.Name = "txtKurzname";
            this.txtKurzname.Size = new System.Drawing.Size(120, 22);
            this.txtKurzname.TabIndex = 66;
            // 
            // txtName
            // 
            this.txtName.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtName.Location = new System.Drawing.Point(379, 37);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(216, 22);
            this.txtName.TabIndex = 67;
            // 
            // nudPos
            // 
            this.nudPos.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.nudPos.Location = new System.Drawing.Point(381, 9);
            this.nudPos.Name = "nudPos";
            this.nudPos.Size = new System.Drawing.Size(57, 22);
            this.nudPos.TabIndex = 68;
            // 
            // grpFeldDefinition
            // 
            this.grpFeldDefinition.Controls.Add(this.lblHinweisDS);
            this.grpFeldDefinition.Controls.Add(this.radMitListe_1);
            this.grpFeldDefinition.Controls.Add(this.radMitListe_0);
            this.grpFeldDefinition.Controls.Add(this.txtMaske);
            this.grpFeldDefinition.Controls.Add(this.nudLaenge);
            this.grpFeldDefinition.Controls.Add(this.nudDez);
            this.grpFeldDefinition.Controls.Add(this.chkShowVal2);
            this.grpFeldDefinition.Controls.Add(this.cbCollID);
            this.grpFeldDefinition.Controls.Add(this.lblLabelMaske);
            this.grpFeldDefinition.Controls.Add(this.aI_Label2);
            this.grpFeldDefinition.Controls.Add(this.lblLabelLaenge);
            this.grpFeldDefinition.Controls.Add(this.cbDatatype);
            this.grpFeldDefinition.Controls.Add(this.lblLabelDatatype);
            this.grpFeldDefinition.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.grpFeldDefinition.Location = new System.Drawing.Point(12, 74);
            this.grpFeldDefinition.Name = "grpFeldDefinition";
            this.grpFeldDefinition.Size = new System.Drawing.Size(600, 168);
            this.grpFeldDefinition.TabIndex = 74;
            this.grpFeldDefinition.TabStop = false;
            this.grpFeldDefinition.Text = "Feld-Definition|2, 66, 21";
            // 
            // lblHinweisDS
            // 
            this.lblHinweisDS.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblHinweisDS.ForeColor = System.Drawing.Color.Red;
            this.lblHinweisDS.Location = new System.Drawing.Point(333, 104);
            this.lblHinweisDS.Name = "lblHinweisDS";
            this.lblHinweisDS.Size = new System.Drawing.Size(248, 54);
            this.lblHinweisDS.TabIndex = 86;
            this.lblHinweisDS.Text = "Feld-Definition kann nicht geändert werden, da bereits Werte zu diesem Attribut b" +
    "ei Artikeln eingetragen sind!|2, 66, 31";
            this.lblHinweisDS.Visible = false;
            // 
            // radMitListe_1
            // 
            this.radMitListe_1.AutoSize = true;
            this.radMitListe_1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.radMitListe_1.Location = new System.Drawing.Point(316, 24);
            this.radMitListe_1.Name = "radMitListe_1";
            this.radMitListe_1.Size = new System.Drawing.Size(177, 20);
            this.radMitListe_1.TabIndex = 85;
            this.radMitListe_1.Text = "MIT Auswahl-Liste|2, 66, 7";
            this.radMitListe_1.CheckedChanged += new System.EventHandler(this.radMitListe_1_CheckedChanged);
            // 
            // radMitListe_0
            // 
            this.radMitListe_0.AutoSize = true;
            this.radMitListe_0.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.radMitListe_0.Location = new System.Drawing.Point(16, 24);
            this.radMitListe_0.Name = "radMitListe_0";
            this.radMitListe_0.Size = new System.Drawing.Size(313, 20);
            this.radMitListe_0.TabIndex = 84;
            this.radMitListe_0.Text = "OHNE Auswahl-Liste (manuelle Eingabe)|2, 66, 8";
            this.radMitListe_0.CheckedChanged += new System.EventHandler(this.radMitListe_0_CheckedChanged);
            // 
            // txtMaske
            // 
            this.txtMaske.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtMaske.Location = new System.Drawing.Point(115, 136);
            this.txtMaske.Name = "txtMaske";
            this.txtMaske.Size = new System.Drawing.Size(167, 22);
            this.txtMaske.TabIndex = 83;
            // 
            // nudLaenge
            // 
            this.nudLaenge.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.nudLaenge.Location = new System.Drawing.Point(140, 80);
            this.nudLaenge.Maximum = new decimal(new int[] {
            99,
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
            this.nudLaenge.TabIndex = 82;
            this.nudLaenge.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudLaenge.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nudLaenge.ValueChanged += new System.EventHandler(this.nudLaenge_ValueChanged);
            // 
            // nudDez
            // 
            this.nudDez.Enabled = false;
            this.nudDez.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.nudDez.Location = new System.Drawing.Point(139, 108);
            this.nudDez.Name = "nudDez";
            this.nudDez.Size = new System.Drawing.Size(58, 22);
            this.nudDez.TabIndex = 81;
            this.nudDez.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // chkShowVal2
            // 
            this.chkShowVal2.AutoSize = true;
            this.chkShowVal2.Enabled = false;
            this.chkShowVal2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkShowVal2.Location = new System.Drawing.Point(336, 78);
            this.chkShowVal2.Name = "chkShowVal2";
            this.chkShowVal2.Size = new System.Drawing.Size(173, 20);
            this.chkShowVal2.TabIndex = 80;
            this.chkShowVal2.Text = "Wert 2 anzeigen|2, 66, 13";
            this.chkShowVal2.UseVisualStyleBackColor = true;
            // 
            // cbCollID
            // 
            this.cbCollID.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbCollID.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbCollID.FormattingEnabled = true;
            this.cbCollID.Location = new System.Drawing.Point(336, 48);
            this.cbCollID.Name = "cbCollID";
            this.cbCollID.Size = new System.Drawing.Size(245, 24);
            this.cbCollID.TabIndex = 79;
            this.cbCollID.SelectedIndexChanged += new System.EventHandler(this.cbCollID_SelectedIndexChanged);
            // 
            // lblLabelMaske
            // 
            this.lblLabelMaske.AutoSize = true;
            this.lblLabelMaske.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLabelMaske.Location = new System.Drawing.Point(36, 139);
            this.lblLabelMaske.Name = "lblLabelMaske";
            this.lblLabelMaske.Size = new System.Drawing.Size(99, 16);
            this.lblLabelMaske.TabIndex = 76;
            this.lblLabelMaske.Text = "Maske|2, 66, 11";
            // 
            // aI_Label2
            // 
            this.aI_Label2.AutoSize = true;
            this.aI_Label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label2.Location = new System.Drawing.Point(36, 110);
            this.aI_Label2.Name = "aI_Label2";
            this.aI_Label2.Size = new System.Drawing.Size(139, 16);
            this.aI_Label2.TabIndex = 78;
            this.aI_Label2.Text = "Dezimalstellen|2, 66, 6";
            // 
            // lblLabelLaenge
            // 
            this.lblLabelLaenge.AutoSize = true;
            this.lblLabelLaenge.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLabelLaenge.Location = new System.Drawing.Point(36, 82);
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
            this.cbDatatype.Location = new System.Drawing.Point(116, 50);
            this.cbDatatype.Name = "cbDatatype";
            this.cbDatatype.Size = new System.Drawing.Size(167, 24);
            this.cbDatatype.TabIndex = 74;
            this.cbDatatype.SelectedIndexChanged += new System.EventHandler(this.cbDatatype_SelectedIndexChanged);
            // 
            // lblLabelDatatype
            // 
            this.lblLabelDatatype.AutoSize = true;
            this.lblLabelDatatype.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLabelDatatype.Location = new System.Drawing.Point(36, 51);
            this.lblLabelDatatype.Name = "lblLabelDatatype";
            this.lblLabelDatatype.Size = new System.Drawing.Size(105, 16);
            this.lblLabelDatatype.TabIndex = 75;
            this.lblLabelDatatype.Text = "Datentyp|2, 66, 4";
            // 
            // grpWeitereEigenschaften
            // 
            this.grpWeitereEigenschaften.Controls.Add(this.cbMapping);
            this.grpWeitereEigenschaften.Controls.Add(this.aI_Label1);
            this.grpWeitereEigenschaften.Controls.Add(this.btnDEFPR2WG);
            this.grpWeitereEigenschaften.Controls.Add(this.chkDEFPR2WG);
            this.grpWeitereEigenschaften.Controls.Add(this.chkIstPflicht);
            this.grpWeitereEigenschaften.Controls.Add(this.chkAnzeigKass);
            this.grpWeitereEigenschaften.Controls.Add(this.chkListeAUSW);
            this.grpWeitereEigenschaften.Controls.Add(this.txtDEFPR2WG);
            this.grpWeitereEigenschaften.Controls.Add(this.chkShopExport);
            this.grpWeitereEigenschaften.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.grpWeitereEigenschaften.Location = new System.Drawing.Point(12, 257);
            this.grpWeitereEigenschaften.Name = "grpWeitereEigenschaften";
            this.grpWeitereEigenschaften.Size = new System.Drawing.Size(600, 143);
            this.grpWeitereEigenschaften.TabIndex = 75;
            this.grpWeitereEigenschaften.TabStop = false;
            this.grpWeitereEigenschaften.Text = "Weitere Eigenschaften|2, 66, 30";
            // 
            // cbMapping
            // 
            this.cbMapping.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbMapping.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbMapping.FormattingEnabled = true;
            this.cbMapping.Location = new System.Drawing.Point(336, 101);
            this.cbMapping.Name = "cbMapping";
            this.cbMapping.Size = new System.Drawing.Size(245, 24);
            this.cbMapping.TabIndex = 80;
            // 
            // aI_Label1
            // 
            this.aI_Label1.AutoSize = true;
            this.aI_Label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label1.Location = new System.Drawing.Point(313, 77);
            this.aI_Label1.Name = "aI_Label1";
            this.aI_Label1.Size = new System.Drawing.Size(136, 16);
            this.aI_Label1.TabIndex = 77;
            this.aI_Label1.Text = "Mapping aus|2, 66, 27";
            // 
            // btnDEFPR2WG
            // 
            this.btnDEFPR2WG.Enabled = false;
            this.btnDEFPR2WG.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnDEFPR2WG.Location = new System.Drawing.Point(256, 102);
            this.btnDEFPR2WG.Name = "btnDEFPR2WG";
            this.btnDEFPR2WG.Size = new System.Drawing.Size(32, 23);
            this.btnDEFPR2WG.TabIndex = 69;
            this.btnDEFPR2WG.Text = "...";
            this.btnDEFPR2WG.Click += new System.EventHandler(this.btnDEFPR2WG_Click);
            // 
            // chkDEFPR2WG
            // 
            this.chkDEFPR2WG.AutoSize = true;
            this.chkDEFPR2WG.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkDEFPR2WG.Location = new System.Drawing.Point(16, 76);
            this.chkDEFPR2WG.Name = "chkDEFPR2WG";
            this.chkDEFPR2WG.Size = new System.Drawing.Size(213, 20);
            this.chkDEFPR2WG.TabIndex = 58;
            this.chkDEFPR2WG.Text = "Anzeige WG-abhängig|2, 66, 28";
            this.chkDEFPR2WG.UseVisualStyleBackColor = true;
            this.chkDEFPR2WG.CheckedChanged += new System.EventHandler(this.chkDEFPR2WG_CheckedChanged);
            // 
            // txtDEFPR2WG
            // 
            this.txtDEFPR2WG.Enabled = false;
            this.txtDEFPR2WG.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtDEFPR2WG.Location = new System.Drawing.Point(39, 102);
            this.txtDEFPR2WG.Name = "txtDEFPR2WG";
            this.txtDEFPR2WG.Size = new System.Drawing.Size(211, 22);
            this.txtDEFPR2WG.TabIndex = 67;
            // 
            // btnNummer
            // 
            this.btnNummer.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnNummer.Location = new System.Drawing.Point(210, 10);
            this.btnNummer.Name = "btnNummer";
            this.btnNummer.Size = new System.Drawing.Size(76, 24);
            this.btnNummer.TabIndex = 76;
            this.btnNummer.Text = "Freie Nr|2, 66, 41";
            this.btnNummer.Click += new System.EventHandler(this.btnNummer_Click);
            // 
            // frmCustProps_DefProp
            // 
            this.AITranslateAllControls = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6.0F, 13.0F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(624, 441);
            this.Controls.Add(this.btnNummer);
            this.Controls.Add(this.grpWeitereEigenschaften);
            this.Controls.Add(this.grpFeldDefinition);
            this.Controls.Add(this.nudPos);
            this.Controls.Add(this.txtName);
            this.Controls.Add(this.txtKurzname);
            this.Controls.Add(this.lblLabelPos);
            this.Controls.Add(this.txtNummer);
            this.Controls.Add(this.lblLabelKurzname);
            this.Controls.Add(this.lblLabelName);
            this.Controls.Add(this.lblLabelNr);
            this.Controls.Add(this.btnAbbruch);
            this.Controls.Add(this.btnOK);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmCustProps_DefProp";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Definition Artikel-Attribut";
            this.Load += new System.EventHandler(this.frmCustProps_DefProp_Load);
            ((System.ComponentModel.ISupportInitialize)(this.nudPos)).EndInit();
            this.grpFeldDefinition.ResumeLayout(false);
            this.grpFeldDefinition.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudLaenge)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudDez)).EndInit();
            this.grpWeitereEigenschaften.ResumeLayout(false);
            this.grpWeitereEigenschaften.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private HISForm.AI_Button btnOK;
        private HISForm.AI_Button btnAbbruch;
        private HISForm.AI_Label lblLabelNr;
        private HISForm.AI_Label lblLabelName;
        private HISForm.AI_Label lblLabelKurzname;
        private System.Windows.Forms.TextBox txtNummer;
        private HISForm.AI_Label lblLabelPos;
        private HISForm.AI_CheckBox chkIstPflicht;
        private HISForm.AI_CheckBox chkListeAUSW;
        private HISForm.AI_CheckBox chkAnzeigKass;
        private HISForm.AI_CheckBox chkShopExport;
        private System.Windows.Forms.TextBox txtKurzname;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.NumericUpDown nudPos;
        private GroupBox grpFeldDefinition;
        /// <summary>
        /// Both radio buttons are internal, so other code in the same assembly can reach them.
        /// </summary>
        internal HISForm.AI_RadioButton radMitListe_1;
        internal HISForm.AI_RadioButton radMitListe_0;
        private TextBox txtMaske;
        private NumericUpDown nudLaenge;
        private NumericUpDown nudDez;
        private HISForm.AI_CheckBox chkShowVal2;
        private ComboBox cbCollID;
        private HISForm.AI_Label lblLabelMaske;
        private HISForm.AI_Label lblLabelLaenge;
        private HISForm.AI_Label lblLabelDatatype;
        private ComboBox cbDatatype;
        private GroupBox grpWeitereEigenschaften;
        private HISForm.AI_CheckBox chkDEFPR2WG;
        private TextBox txtDEFPR2WG;
        private HISForm.AI_Button btnDEFPR2WG;
        private HISForm.AI_Label aI_Label1;
        private ComboBox cbMapping;
        private HISForm.AI_Label lblHinweisDS;
        private HISForm.AI_Label aI_Label2;
        private HISForm.AI_Button btnNummer;
    }
}
