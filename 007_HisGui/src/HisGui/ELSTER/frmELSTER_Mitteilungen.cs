/*
 * Shows, in a two-level grid, every company/branch record from an ELSTER export object that needs
 * a report, with its recording systems as child rows, and lets the user confirm the export. On
 * load the form first resolves any tax number change through a dialog and may add delta export
 * records. Then fillGrid copies each record into the data source via addRow, which calls
 * setRowBackColor to colour the row, build its hint text and raise the form-wide error and export
 * flags. Those flags decide whether the export button is enabled and whether btnExportXML_Click
 * closes the form with DialogResult.OK. Double-click opens a detail dialog that can step through
 * sibling rows, right-click shows long cell texts in a message box, and resizing spreads extra
 * width over selected columns by fixed percentages.
 */
using Infragistics.Win.UltraWinDataSource;
using Infragistics.Win.UltraWinGrid;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace HisGui.ELSTER
{
/// <summary>
/// Dialog form; the caller receives DialogResult.OK only through btnExportXML_Click.
/// </summary>
public class frmELSTER_Mitteilungen : HISForm.AI_Form
   {
      /// <summary>
      /// Export object handed in by the caller. Its nested dictionary, keyed by company key and
      /// then branch number, is the grid's only data and is read again on double-click.
      /// </summary>
      private MiroRo.ELSTER.AI_ELSTER_ExportXML m_oELSTER_ExportXML;
      /// <summary>
      /// Set by the caller; when true, btnExportXML_Click demands the system password before
      /// allowing the export.
      /// </summary>
      private bool m_bAenderungStNr;
      /// <summary>
      /// Raised by setRowBackColor when any parent or child row carries errors; once set,
      /// btnExportXML_Click refuses to export.
      /// </summary>
      private bool m_bMeldungJ_Fehler;
      /// <summary>
      /// Raised by setRowBackColor when any reported parent row also has ExportJN; Load uses it to
      /// enable the export button.
      /// </summary>
      private bool m_bExportJN;
      /// <summary>
      /// This and the next flag record whether any row had a natural or a non-natural person, so
      /// fillGrid can choose the captions of the two shared name and ID columns.
      /// </summary>
      private bool m_bAllgAngaben_NatuerlichePerson;
      private bool m_bAllgAngaben_NichtNatuerlichePerson;
      /// <summary>
      /// This and the next flag turn true once any address carries a house number suffix; fillGrid
      /// un-hides the matching column only then, after InitializeLayout hid both.
      /// </summary>
      private bool m_bAllgAngaben_Hausnummernzusatz;
      private bool m_bBetriebsstaette_Hausnummernzusatz;

      private System.ComponentModel.IContainer components;
      private Infragistics.Win.UltraWinDataSource.UltraDataSource m_udsMitteilungen;
      private Infragistics.Win.UltraWinGrid.UltraGrid m_ugMitteilungen;
      private HISForm.AI_Button btnAbbruch;
      internal HISForm.AI_Label AI_Label37;
      internal HISForm.AI_Label aI_Label1;
      private HISForm.AI_Button btnExportXML;

      /// <summary>
      /// Sum of the widths of the visible upper-line columns of band 0, recomputed in
      /// InitializeLayout; the Resize handler measures extra space against it.
      /// </summary>
      private Int32 m_Grid_WidthOrg = 976;
      /// <summary>
      /// Design-time widths of the band 0 columns that grow on resize, captured in InitializeLayout
      /// for the keys of the percent list below.
      /// </summary>
      private SortedList<string, int> m_listBand0ColumnKeysResizeWidthOrg      = new SortedList<string, int>();
      /// <summary>
      /// Share in percent of the extra grid width that each band 0 column receives; the shares add
      /// up to 100 (40+10+20+15+15).
      /// </summary>
      private SortedList<string, int> m_listBand0ColumnKeysResizePercent       = new SortedList<string, int>() {{"GruendeOderFehlerText", 40}, {"StNr", 10}, {"AA_NPPersDaten_NNPFirmenname", 20}, {"AA_Strasse", 15}, {"AA_Ort", 15}};
      private List<string>     m_listBand0ColumnKeysMessageBoxOnRightClick     = new List<string>() {"GruendeOderFehlerText"};

      /// <summary>
      /// Same pair as above for the child band; the band 1 shares also add up to 100 (40+10+20+30).
      /// </summary>
      private SortedList<string, int> m_listBand1ColumnKeysResizeWidthOrg      = new SortedList<string, int>();
      private SortedList<string, int> m_listBand1ColumnKeysResizePercent       = new SortedList<string, int>() {{"AS_GruendeOderFehlerText", 40}, {"AS_SeriennummerAS", 10}, {"AS_Modell", 20}, {"AS_Bemerkungen", 30}};
      private List<string>     m_listBand1ColumnKeysMessageBoxOnRightClick     = new List<string>() {"AS_GruendeOderFehlerText", "AS_Modell", "AS_Bemerkungen"};

      /// <summary>
      /// Columns whose non-empty text is shown in a message box on right-click; this single list,
      /// covering both bands, is the one m_ugMitteilungen_MouseUp checks.
      /// </summary>
      private List<string>     m_listColumnKeysMessageBoxOnRightClick          = new List<string>() {"GruendeOderFehlerText", "BS_Bemerkungen", "AS_GruendeOderFehlerText", "AS_Modell", "AS_Bemerkungen"};

   /// <summary>
   /// Only stores the export object and the flag; the work starts in the Load handler.
   /// </summary>
   public frmELSTER_Mitteilungen(ref MiroRo.ELSTER.AI_ELSTER_ExportXML oELSTER_ExportXML, bool bAenderungStNr)
      {
         InitializeComponent();
         m_oELSTER_ExportXML = oELSTER_ExportXML;
         m_bAenderungStNr = bAenderungStNr;
      }

      /// <summary>
      /// Runs the tax number change dialogs before anything is shown. If the export data is missing
      /// or the user does not confirm the dialog, the form closes itself without filling the grid.
      /// </summary>
      private void frmELSTER_Mitteilungen_Load(object sender, EventArgs e)
      {
         bool bExecuteFillGrid = true;
         // Exporte durchsuchen, ob Veränderung Steuernummer und ggf. Exportsätze ergänzen
         if (m_oELSTER_ExportXML == null
            || m_oELSTER_ExportXML.ListeFirma_Filiale_Aufzeichnung146a_Export == null)
         {
            bExecuteFillGrid = false;
         }

         if (bExecuteFillGrid)
         {
            // Companies whose tax number changed; with none, the grid is filled straight away.
            var dictFirma_AenderungStNr = m_oELSTER_ExportXML.getListeFirma_AenderungStNr();
            if (dictFirma_AenderungStNr.Count > 0)
            {
               if (dictFirma_AenderungStNr.Count == 1)
               {
                  // With a single change the single-entry dialog is used, and its navigation
                  // buttons are hidden since there is nothing to page through.
                  MiroRo.ELSTER.AI_ELSTER_AenderungStNr oAenderungStNr = dictFirma_AenderungStNr.First().Value;
                  var frm = new frmELSTER_AenderungSteuernummer(ref oAenderungStNr);
                  frm.setShowNavigationButtons(false);
                  if (frm.ShowDialog() != DialogResult.OK)
                  {
                     bExecuteFillGrid = false;
                  }
               }
               else
               {
                  // Several changes go to the list dialog, which receives the whole dictionary.
                  var frm = new frmELSTER_AenderungSteuernummern(ref dictFirma_AenderungStNr);
                  if (frm.ShowDialog() != DialogResult.OK)
                  {
                     bExecuteFillGrid = false;
                  }
               }
               if (bExecuteFillGrid)
               {
                  // The extra export records for the changed tax numbers are created only after
                  // confirmation, so fillGrid below sees them in the export list.
                  m_oELSTER_ExportXML.erzeugeDeltaExport4AenderungStNr();
               }
            }
         }
         if (bExecuteFillGrid)
         {
            fillGrid();
            // The button stays disabled unless setRowBackColor, running inside fillGrid, found at
            // least one reported row that is to be exported.
            btnExportXML.Enabled = m_bExportJN;
            this.WindowState = FormWindowState.Maximized;
         }
         else
         {
            // The return keeps the rest of Load from running on a form that is being closed.
            this.Close();
            return;
         }
      }

      /// <summary>
      /// Rebuilds the data source from the export object, adding each record with HIS_MeldungJN
      /// true through addRow. Exceptions from that loop are shown as text, but the layout steps
      /// below still run. Once the rows exist, it sets column visibility and captions from the
      /// flags addRow raised, sets the sort order and expands all child rows.
      /// </summary>
      private void fillGrid()
      {
         try
         {
            // Clearing first means a repeated call does not duplicate entries.
            m_udsMitteilungen.Rows.Clear();
            // DataSource füllen und anzeigen
            string strFirmaNr;
            string strFilialeNr;
            foreach (var itemFirma in m_oELSTER_ExportXML.ListeFirma_Filiale_Aufzeichnung146a_Export)
            {
               strFirmaNr = itemFirma.Key;
               foreach (var itemFiliale in itemFirma.Value)
               {
                  strFilialeNr = itemFiliale.Key;
                  var oAufzeichnung146a = itemFiliale.Value;
                  if (oAufzeichnung146a.HIS_MeldungJN)
                  {
                     addRow(strFirmaNr, strFilialeNr, oAufzeichnung146a);
                  }
               }
            }
         }
         catch (Exception e)
         {
            // Rows added before the exception stay in the grid.
            MessageBox.Show(e.ToString());
         }

         // These columns were hidden in InitializeLayout; they reappear only if addRow met a
         // non-empty house number suffix.
         m_ugMitteilungen.DisplayLayout.Bands[0].Columns["AA_Hausnummernzusatz"].Hidden = !m_bAllgAngaben_Hausnummernzusatz;
         m_ugMitteilungen.DisplayLayout.Bands[0].Columns["BS_Hausnummernzusatz"].Hidden = !m_bBetriebsstaette_Hausnummernzusatz;

         // Both kinds of person present gives combined captions, and only natural persons gives
         // person captions. Otherwise, including when no row had AllgAngaben at all, the company
         // captions are used.
         if (m_bAllgAngaben_NatuerlichePerson)
         {
            if (m_bAllgAngaben_NichtNatuerlichePerson)
            {
               m_ugMitteilungen.DisplayLayout.Bands[0].Columns["AA_NPPersDaten_NNPFirmenname"].Header.Caption = "Angaben nat. Pers. / Firmenname";
               m_ugMitteilungen.DisplayLayout.Bands[0].Columns["AA_NPIdNr_NNPRechtsform"].Header.Caption = "IdNr / Rechtsform";
            }
            else
            {
               m_ugMitteilungen.DisplayLayout.Bands[0].Columns["AA_NPPersDaten_NNPFirmenname"].Header.Caption = "Angaben natürliche Person";
               m_ugMitteilungen.DisplayLayout.Bands[0].Columns["AA_NPIdNr_NNPRechtsform"].Header.Caption = "Identifikationsnummer";
            }
         }
         else
         {
            m_ugMitteilungen.DisplayLayout.Bands[0].Columns["AA_NPPersDaten_NNPFirmenname"].Header.Caption = "Firmenname";
            m_ugMitteilungen.DisplayLayout.Bands[0].Columns["AA_NPIdNr_NNPRechtsform"].Header.Caption = "Rechtsform";
         }

         // Clearing first and then setting the indicators in this order applies the sort keys in
         // this precedence: reported rows, rows with errors, rows with register errors and
         // exported rows first, then company and branch ascending.
         m_ugMitteilungen.DisplayLayout.Bands[0].SortedColumns.Clear();
         m_ugMitteilungen.DisplayLayout.Bands[0].Columns["MeldungJN"].SortIndicator = SortIndicator.Descending;
         m_ugMitteilungen.DisplayLayout.Bands[0].Columns["MeldungJ_Fehler"].SortIndicator = SortIndicator.Descending;
         m_ugMitteilungen.DisplayLayout.Bands[0].Columns["MeldungJ_FehlerAS"].SortIndicator = SortIndicator.Descending;
         m_ugMitteilungen.DisplayLayout.Bands[0].Columns["ExportJN"].SortIndicator = SortIndicator.Descending;
         m_ugMitteilungen.DisplayLayout.Bands[0].Columns["AA_HIS_FirmaNr"].SortIndicator = SortIndicator.Ascending;
         m_ugMitteilungen.DisplayLayout.Bands[0].Columns["BS_HIS_FilialeNr"].SortIndicator = SortIndicator.Ascending;
         m_ugMitteilungen.DisplayLayout.Bands[0].Columns["AA_HIS_FirmaNr_Key"].SortIndicator = SortIndicator.Descending;

         // Aufzeichnungssysteme
         m_ugMitteilungen.DisplayLayout.Bands[1].Columns["AS_ExportJN"].SortIndicator = SortIndicator.Descending;
         // Child band keys: exported, reported and faulty registers first, then by register number
         // ascending.
         m_ugMitteilungen.DisplayLayout.Bands[1].Columns["AS_MeldungJN"].SortIndicator = SortIndicator.Descending;
         m_ugMitteilungen.DisplayLayout.Bands[1].Columns["AS_MeldungJ_Fehler"].SortIndicator = SortIndicator.Descending;
         m_ugMitteilungen.DisplayLayout.Bands[1].Columns["AS_HIS_KasseNr"].SortIndicator = SortIndicator.Ascending;
         //  \Aufzeichnungssysteme

         m_ugMitteilungen.ActiveRow = null;
         // With no active or selected row, nothing is highlighted, so the colours from
         // setRowBackColor stay visible.
         m_ugMitteilungen.Selected.Rows.Clear();
         m_ugMitteilungen.DisplayLayout.Rows.ExpandAll(true);
      }

      /// <summary>
      /// Adds one parent data row for a company and branch and one child row per recording system,
      /// then finds the matching grid row to colour it. Text columns not filled here keep their
      /// default empty string, which setRowBackColor relies on when it casts and trims them.
      /// </summary>
      private void addRow(string strFirmaNr, string strFilialeNr, MiroRo.ELSTER.Aufzeichnung146a oAufzeichnung146a)
      {
         UltraDataRow udr = null;

         if (udr == null)
         {
            udr = m_udsMitteilungen.Rows.Add();
            // The raw key is stored unchanged in a hidden column because it is the key into the
            // export dictionary. It is also what the grid-row lookup below and the double-click
            // handler compare against.
            udr["AA_HIS_FirmaNr_Key"] = strFirmaNr;
            // Only the displayed company number drops trailing 'x' characters: for example, key
            // "12x" shows as "12" while the key column keeps "12x".
            udr["AA_HIS_FirmaNr"] = strFirmaNr.TrimEnd(new char[] { 'x' });
            udr["BS_HIS_FilialeNr"] = strFilialeNr;
         }
         udr["StNr"] = oAufzeichnung146a.Aufzeichnung146a1.StNr;
         udr["MeldungJN"] = oAufzeichnung146a.HIS_MeldungJN;

         bool bMeldungJ_Fehler = false;
         // With a report, errors count when HIS_ListeFehler is not empty, and the export flag and
         // reason texts are copied. Without a report, only the reasons for no report are filled.
         if (oAufzeichnung146a.HIS_MeldungJN)
         {
            bMeldungJ_Fehler = oAufzeichnung146a.HIS_ListeFehler.Count > 0;
            udr["MeldungJ_Fehler"] = bMeldungJ_Fehler;
            if (bMeldungJ_Fehler)
            {
               udr["MeldungN_GruendeText"] = "";
               udr["MeldungJ_FehlerText"] = oAufzeichnung146a.getHIS_ListeFehlerText();
            }
            else
            {
               udr["MeldungN_GruendeText"] = "";
               udr["MeldungJ_FehlerText"] = "";
            }

            udr["ExportJN"] = oAufzeichnung146a.HIS_ExportJN;
            udr["ExportJ_GruendeText"] = oAufzeichnung146a.getHIS_ExportJ_ListeGruendeText();
            udr["ExportN_GruendeText"] = oAufzeichnung146a.getHIS_ExportN_ListeGruendeText();
         }
         else
         {
            udr["MeldungJ_Fehler"] = bMeldungJ_Fehler;
            udr["MeldungN_GruendeText"] = oAufzeichnung146a.getHIS_MeldungN_ListeGruendeText();
            udr["MeldungJ_FehlerText"] = "";
         }

         // Natural person takes precedence: the non-natural branch is read only when
         // NatuerlichePerson is null, and both fill the same two shared columns.
         if (oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben != null)
         {
            if (oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.NatuerlichePerson != null)
            {
               m_bAllgAngaben_NatuerlichePerson = true;
               udr["AA_NPPersDaten_NNPFirmenname"] = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.NatuerlichePerson.getInfoText1Zeile();
               udr["AA_NPIdNr_NNPRechtsform"] = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.NatuerlichePerson.IdNr;
            }
            else if (oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.NichtNatuerlichePerson != null)
            {
               m_bAllgAngaben_NichtNatuerlichePerson = true;
               udr["AA_NPPersDaten_NNPFirmenname"] = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.NichtNatuerlichePerson.Firmenname;
               udr["AA_NPIdNr_NNPRechtsform"] = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.NichtNatuerlichePerson.HIS_RechtsformText;
            }

            // Adresse
            if (oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.Adresse.AdrInl != null)
            {
               udr["AA_Strasse"] = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.Adresse.AdrInl.Strasse;
               udr["AA_Hausnummer"] = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.Adresse.AdrInl.Hausnummer;
               // A non-empty suffix also raises the flag that makes fillGrid un-hide the suffix
               // column.
               if (oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.Adresse.AdrInl.Hausnummernzusatz != String.Empty)
               {
                  m_bAllgAngaben_Hausnummernzusatz = true;
                  udr["AA_Hausnummernzusatz"] = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.Adresse.AdrInl.Hausnummernzusatz;
               }
               udr["AA_PLZ"] = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.Adresse.AdrInl.Postleitzahl;
               udr["AA_Ort"] = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.Adresse.AdrInl.Ort;
            }
            else if (oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.Adresse.AdrAusl != null)
            {
               udr["AA_Strasse"] = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.Adresse.AdrAusl.Strasse;
               udr["AA_Hausnummer"] = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.Adresse.AdrAusl.Hausnummer;
               if (oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.Adresse.AdrAusl.Hausnummernzusatz != String.Empty)
               {
                  m_bAllgAngaben_Hausnummernzusatz = true;
                  udr["AA_Hausnummernzusatz"] = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.Adresse.AdrAusl.Hausnummernzusatz;
               }
               udr["AA_PLZ"] = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.Adresse.AdrAusl.Postleitzahl;
               udr["AA_Ort"] = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.Adresse.AdrAusl.Ort;
               udr["AA_Land"] = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.Adresse.AdrAusl.Land;
            }
            udr["AA_DatenaenderungInfo"] = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.getHIS_ListeDatenaenderungInfoText();
         }

         if (oAufzeichnung146a.Aufzeichnung146a1.AngabenZuBetriebsstaette != null)
         {
            udr["BS_Bezeichnung"] = oAufzeichnung146a.Aufzeichnung146a1.AngabenZuBetriebsstaette.BezeichnungBetriebsstaette;
            udr["BS_AnzahlAufzeichnungssysteme"] = oAufzeichnung146a.Aufzeichnung146a1.AngabenZuBetriebsstaette.AnzahlAufzeichnungssysteme;
            var strA = oAufzeichnung146a.Aufzeichnung146a1.AngabenZuBetriebsstaette.AusserbetriebnahmeBetrieb;
            // The date data columns are typed DateTime, so an empty string becomes null, which
            // leaves the cell blank instead of assigning text.
            udr["BS_AusserbetriebnahmeBetrieb"] = strA != String.Empty ? strA : null;

            // Adresse
            if (oAufzeichnung146a.Aufzeichnung146a1.AngabenZuBetriebsstaette.Adresse != null)
            {
               udr["BS_Strasse"] = oAufzeichnung146a.Aufzeichnung146a1.AngabenZuBetriebsstaette.Adresse.Strasse;
               udr["BS_Hausnummer"] = oAufzeichnung146a.Aufzeichnung146a1.AngabenZuBetriebsstaette.Adresse.Hausnummer;
               if (oAufzeichnung146a.Aufzeichnung146a1.AngabenZuBetriebsstaette.Adresse.Hausnummernzusatz != String.Empty)
               {
                  m_bBetriebsstaette_Hausnummernzusatz = true;
                  udr["BS_Hausnummernzusatz"] = oAufzeichnung146a.Aufzeichnung146a1.AngabenZuBetriebsstaette.Adresse.Hausnummernzusatz;
               }
               udr["BS_PLZ"] = oAufzeichnung146a.Aufzeichnung146a1.AngabenZuBetriebsstaette.Adresse.Postleitzahl;
               udr["BS_Ort"] = oAufzeichnung146a.Aufzeichnung146a1.AngabenZuBetriebsstaette.Adresse.Ort;
            }
            udr["BS_DatenaenderungInfo"] = oAufzeichnung146a.Aufzeichnung146a1.AngabenZuBetriebsstaette.getHIS_ListeDatenaenderungInfoText();
         }

         if (oAufzeichnung146a.Aufzeichnung146a1.AngabenAufzeichnungssystem != null && oAufzeichnung146a.Aufzeichnung146a1.AngabenAufzeichnungssystem.Count > 0)
         {
            foreach (var item in oAufzeichnung146a.Aufzeichnung146a1.AngabenAufzeichnungssystem)
            {
               var strKasseNr = item.HIS_KasseNr;

               // Child rows are added under the parent through the child band named in
               // InitializeComponent.
               var udrSub = udr.GetChildRows("Aufzeichnungssystem").Add();
               udrSub["AS_HIS_KasseNr"] = strKasseNr;
               udrSub["AS_SeriennummerAS"] = item.SeriennummerAS;
               udrSub["AS_Modell"] = item.Modell;
               udrSub["AS_SeriennummerTSE"] = item.SeriennummerTSE;
               var strA = item.InbetriebnahmeTSE;
               // Same empty-to-null rule as for the closing date, applied to each DateTime child
               // column.
               udrSub["AS_InbetriebnahmeTSE"] = strA != String.Empty ? strA : null;
               udrSub["AS_BSIID"] = item.BSIID;
               strA = item.AnschaffungAS;
               udrSub["AS_AnschaffungAS"] = strA != String.Empty ? strA : null;
               strA = item.InbetriebnahmeAS;
               udrSub["AS_InbetriebnahmeAS"] = strA != String.Empty ? strA : null;
               strA = item.AusserbetriebnahmeAS;
               udrSub["AS_AusserbetriebnahmeAS"] = strA != String.Empty ? strA : null;
               udrSub["AS_GrundAusserbetriebnahme"] = item.GrundAusserbetriebnahme;
               udrSub["AS_Bemerkungen"] = item.Bemerkungen;


               udrSub["AS_MeldungJN"] = item.HIS_MeldungJN;

               var bAS_MeldungJ_Fehler = false;
               if (item.HIS_MeldungJN)
               {
                  bAS_MeldungJ_Fehler = item.HIS_ListeFehler.Count > 0;
                  udrSub["AS_MeldungJ_Fehler"] = bAS_MeldungJ_Fehler;
                  if (bAS_MeldungJ_Fehler)
                  {
                     // A faulty register also marks its parent row, which feeds the
                     // MeldungJ_FehlerAS sort key in fillGrid.
                     udr["MeldungJ_FehlerAS"] = true;
                     udrSub["AS_MeldungN_GruendeText"] = "";
                     udrSub["AS_MeldungJ_FehlerText"] = item.getHIS_ListeFehlerText();
                  }
                  else
                  {
                     udrSub["AS_MeldungN_GruendeText"] = "";
                     udrSub["AS_MeldungJ_FehlerText"] = "";
                  }

                  udrSub["AS_ExportJN"] = item.HIS_ExportJN;
                  udrSub["AS_ExportJ_GruendeText"] = item.getHIS_ExportJ_ListeGruendeText();
                  udrSub["AS_ExportN_GruendeText"] = item.getHIS_ExportN_ListeGruendeText();
               }
               else
               {
                  udrSub["AS_MeldungJ_Fehler"] = bAS_MeldungJ_Fehler;
                  udrSub["AS_MeldungN_GruendeText"] = item.getHIS_MeldungN_ListeGruendeText();
                  udrSub["AS_MeldungJ_FehlerText"] = "";
               }

               udrSub["AS_DatenaenderungInfo"] = item.getHIS_ListeDatenaenderungInfoText();
            }
         }

         // The grid row for the new data row is found by scanning top-level rows for the same raw
         // key and branch. Prefixing the branch cell with an empty string turns it into text for
         // the comparison. Only the first match is coloured.
         for (int i = 0; i < m_ugMitteilungen.Rows.Count(); i++)
         {
            UltraGridRow ugRow = m_ugMitteilungen.Rows[i];
            if (((string)ugRow.Cells["AA_HIS_FirmaNr_Key"].Value) == strFirmaNr && ("" + ugRow.Cells["BS_HIS_FilialeNr"].Value) == strFilialeNr)
            {
               setRowBackColor(ref ugRow);
               break;
            }
         }
      }

      /// <summary>
      /// Builds the Hinweise text and background colour of a parent row and each of its child rows
      /// from their flag columns, and raises m_bExportJN and m_bMeldungJ_Fehler. Precedence: no
      /// report shows the reasons for no report; with a report, errors win over export, and export
      /// wins over no export.
      /// </summary>
      private void setRowBackColor(ref UltraGridRow ugRow)
      {
         bool bMeldungJN = (bool)ugRow.Cells["MeldungJN"].Value;
         bool bMeldungJ_Fehler = (bool)ugRow.Cells["MeldungJ_Fehler"].Value;
         bool bExportJN = (bool)ugRow.Cells["ExportJN"].Value;
         string strA;

         // The hint text is reset first, so a repeated call does not keep old text.
         ugRow.Cells["GruendeOderFehlerText"].Value = "";
         if (bMeldungJN)
         {
            if (bExportJN)
            {
               m_bExportJN = true;
            }
            if (bMeldungJ_Fehler)
            {
               m_bMeldungJ_Fehler = true;
               // Errors show only the error list after the "Fehler:" line, together with the error
               // colour.
               ugRow.Cells["GruendeOderFehlerText"].Value = "Fehler:\r\n" + ugRow.Cells["MeldungJ_FehlerText"].Value;
               ugRow.Appearance.BackColor = MiroRo.ELSTER.Misc.s_Farbe_MeldungJ_Fehler;
            }
            else if (bExportJN)
            {
               // An exported row collects export reasons, then branch change notes, then general
               // change notes, each later block after a blank line. Empty blocks are skipped, so a
               // row with only change notes starts with the blank line.
               strA = ((string)ugRow.Cells["ExportJ_GruendeText"].Value).Trim();
               ugRow.Cells["GruendeOderFehlerText"].Value = strA != String.Empty ? "Gründe Export:\r\n" + strA : "";
               strA = ((string)ugRow.Cells["BS_DatenaenderungInfo"].Value).Trim();
               if (strA != String.Empty) ugRow.Cells["GruendeOderFehlerText"].Value += "\r\n\r\nDatenänderungen:\r\n" + strA;
               strA = ((string)ugRow.Cells["AA_DatenaenderungInfo"].Value).Trim();
               if (strA != String.Empty) ugRow.Cells["GruendeOderFehlerText"].Value += "\r\n\r\nDatenänderungen:\r\n" + strA;
               ugRow.Appearance.BackColor = MiroRo.ELSTER.Misc.s_Farbe_MeldungJ_OK;
            }
            else
            {
               strA = ((string)ugRow.Cells["ExportN_GruendeText"].Value).Trim();
               ugRow.Cells["GruendeOderFehlerText"].Value = strA != String.Empty ? "Gründe KEIN Export:\r\n" + strA : "";
               ugRow.Appearance.BackColor = MiroRo.ELSTER.Misc.s_Farbe_MeldungN;
            }
         }
         else
         {
            strA = ((string)ugRow.Cells["MeldungN_GruendeText"].Value).Trim();
            ugRow.Cells["GruendeOderFehlerText"].Value = strA != String.Empty ? "Gründe KEINE Meldung:\r\n" + strA : "";
            ugRow.Appearance.BackColor = MiroRo.ELSTER.Misc.s_Farbe_MeldungN;
         }

         // Child rows follow the same rules with their AS_ columns, except that only the
         // register's own change notes are added and m_bExportJN is not touched.
         for (int k = 0; k < ugRow.ChildBands[0].Rows.Count; k++)
         {
            UltraGridRow ugRowSub = ugRow.ChildBands[0].Rows[k];
            bool bASMeldungJN = (bool)ugRowSub.Cells["AS_MeldungJN"].Value;
            bool bASMeldungJ_Fehler = (bool)ugRowSub.Cells["AS_MeldungJ_Fehler"].Value;
            bool bASExportJN = (bool)ugRowSub.Cells["AS_ExportJN"].Value;

            ugRowSub.Cells["AS_GruendeOderFehlerText"].Value = "";
            if (bASMeldungJN)
            {
               if (bASMeldungJ_Fehler)
               {
                  m_bMeldungJ_Fehler = true;
                  ugRowSub.Cells["AS_GruendeOderFehlerText"].Value = "Fehler:\r\n" + ugRowSub.Cells["AS_MeldungJ_FehlerText"].Value;
                  ugRowSub.Appearance.BackColor = MiroRo.ELSTER.Misc.s_Farbe_MeldungJ_Fehler;
               }
               else if (bASExportJN)
               {
                  strA = ((string)ugRowSub.Cells["AS_ExportJ_GruendeText"].Value).Trim();
                  ugRowSub.Cells["AS_GruendeOderFehlerText"].Value = strA != String.Empty ? "Gründe Export:\r\n" + strA : "";
                  strA = ((string)ugRowSub.Cells["AS_DatenaenderungInfo"].Value).Trim();
                  if (strA != String.Empty) ugRowSub.Cells["AS_GruendeOderFehlerText"].Value += "\r\n\r\nDatenänderungen:\r\n" + strA;
                  ugRowSub.Appearance.BackColor = MiroRo.ELSTER.Misc.s_Farbe_MeldungJ_OK;
               }
               else
               {
                  strA = ((string)ugRowSub.Cells["AS_ExportN_GruendeText"].Value).Trim();
                  ugRowSub.Cells["AS_GruendeOderFehlerText"].Value = strA != String.Empty ? "Gründe KEIN Export:\r\n" + strA : "";
                  ugRowSub.Appearance.BackColor = MiroRo.ELSTER.Misc.s_Farbe_MeldungN;
               }
            }
            else
            {
               strA = ((string)ugRowSub.Cells["AS_MeldungN_GruendeText"].Value).Trim();
               ugRowSub.Cells["AS_GruendeOderFehlerText"].Value = strA != String.Empty ? "Gründe KEINE Meldung:\r\n" + strA : "";
               ugRowSub.Appearance.BackColor = MiroRo.ELSTER.Misc.s_Farbe_MeldungN;
            }
         }
      }

      /// <summary>
      /// Runs when the grid layout is set up and captures the widths the Resize handler scales
      /// from. The width sum counts visible columns whose layout origin Y is 0, i.e. the upper line
      /// of the two-line row layout.
      /// </summary>
      private void m_ugMitteilungen_InitializeLayout(object sender, InitializeLayoutEventArgs e)
      {
         m_Grid_WidthOrg = 0;
         foreach (UltraGridColumn column in m_ugMitteilungen.DisplayLayout.Bands[0].Columns)
         {
            if (column.RowLayoutColumnInfo.OriginY == 0 && !column.Hidden)
            {
               m_Grid_WidthOrg += column.Width;
            }
         }

         // SortedList.Add throws on an existing key, so these captures hold only if the layout is
         // initialized once per form.
         foreach (var item in m_listBand1ColumnKeysResizePercent)
         {
            m_listBand1ColumnKeysResizeWidthOrg.Add(item.Key, m_ugMitteilungen.DisplayLayout.Bands[1].Columns[item.Key].Width);
         }

         foreach (var item in m_listBand0ColumnKeysResizePercent)
         {
            m_listBand0ColumnKeysResizeWidthOrg.Add(item.Key, m_ugMitteilungen.DisplayLayout.Bands[0].Columns[item.Key].Width);
         }
         // Both suffix columns start hidden; fillGrid shows them again when addRow found a suffix.
         m_ugMitteilungen.DisplayLayout.Bands[0].Columns["AA_Hausnummernzusatz"].Hidden = true;
         m_ugMitteilungen.DisplayLayout.Bands[0].Columns["BS_Hausnummernzusatz"].Hidden = true;
      }

      /// <summary>
      /// Spreads extra width over the columns listed in the percent tables. iChange is the grid
      /// width minus the summed original width minus a 45 pixel margin. Above 10, each listed
      /// column gets its original width plus its share of iChange, rounded down; otherwise the
      /// original widths come back. Example: width 1500 and summed width 1000 give iChange 455, so
      /// GruendeOderFehlerText grows by floor(455*40/100) = 182.
      /// </summary>
      private void m_ugMitteilungen_Resize(object sender, EventArgs e)
      {
         Int32 iChange = m_ugMitteilungen.Width - m_Grid_WidthOrg - 45;
         if (iChange > 10)
         {
            foreach (var item in m_listBand0ColumnKeysResizeWidthOrg)
            {
               // iChange * percent is an integer product; dividing by 100.00 makes it a double
               // before Math.Floor.
               m_ugMitteilungen.DisplayLayout.Bands[0].Columns[item.Key].Width = item.Value + (Int32)(Math.Floor(iChange * m_listBand0ColumnKeysResizePercent[item.Key] / 100.00));
            }
            foreach (var item in m_listBand1ColumnKeysResizeWidthOrg)
            {
               m_ugMitteilungen.DisplayLayout.Bands[1].Columns[item.Key].Width = item.Value + (Int32)(Math.Floor(iChange * m_listBand1ColumnKeysResizePercent[item.Key] / 100.00));
            }
         }
         else
         {
            foreach (var item in m_listBand0ColumnKeysResizeWidthOrg)
            {
               m_ugMitteilungen.DisplayLayout.Bands[0].Columns[item.Key].Width = item.Value;
            }
            foreach (var item in m_listBand1ColumnKeysResizeWidthOrg)
            {
               m_ugMitteilungen.DisplayLayout.Bands[1].Columns[item.Key].Width = item.Value;
            }
         }
      }

      /// <summary>
      /// Anzeige Gründe oder Fehler in MessageBox bei rechtem Mausklick
      /// </summary>
      private void m_ugMitteilungen_MouseUp(object sender, MouseEventArgs e)
      {
         if (e.Button != MouseButtons.Right)
            return;

         // The grid element under the mouse gives both the row and the cell; clicks that yield no
         // row or cell, or a column outside the list, are ignored.
         var element = m_ugMitteilungen.DisplayLayout.UIElement.ElementFromPoint(new Point(e.X, e.Y));
         UltraGridRow row = (UltraGridRow)element.GetContext(typeof(UltraGridRow));
         UltraGridCell cell = (UltraGridCell)element.GetContext(typeof(UltraGridCell));
         if (row != null && cell != null && m_listColumnKeysMessageBoxOnRightClick.Contains(cell.Column.Key))
         {
            if (cell.Value.ToString() != String.Empty)
            {
               string strFirmaNr = "";
               string strFilialeNr = "";
               string strSubKasseNr = "";
               bool bMeldungJN = false;
               bool bMeldungJ_Fehler = false;
               bool bExportJN = false;

               // AS_ columns belong to the child band, so the register number and flags come from
               // the child row; other columns read company and branch from the parent row. Error
               // and export flags are read only when a report is needed and otherwise stay false.
               if (cell.Column.Key.StartsWith("AS_"))
               {
                  strSubKasseNr = (string)row.Cells["AS_HIS_KasseNr"].Value;
                  bMeldungJN = (bool)row.Cells["AS_MeldungJN"].Value;
                  if (bMeldungJN)
                  {
                     bMeldungJ_Fehler = (bool)row.Cells["AS_MeldungJ_Fehler"].Value;
                     bExportJN = (bool)row.Cells["AS_ExportJN"].Value;
                  }
               }
               else
               {
                  strFirmaNr = (string)row.Cells["AA_HIS_FirmaNr"].Value;
                  strFilialeNr = (string)row.Cells["BS_HIS_FilialeNr"].Value;
                  bMeldungJN = (bool)row.Cells["MeldungJN"].Value;
                  if (bMeldungJN)
                  {
                     bMeldungJ_Fehler = (bool)row.Cells["MeldungJ_Fehler"].Value;
                     bExportJN = (bool)row.Cells["ExportJN"].Value;
                  }
               }

               string strHeader;
               switch (cell.Column.Key)
               {
                  case "GruendeOderFehlerText":
                     // The title follows the same precedence as setRowBackColor: company 12,
                     // branch 3, a report without errors and with export gives "Firma 12 Filiale 3
                     // Export: Gründe".
                     strHeader = "Firma " + strFirmaNr + " Filiale " + strFilialeNr + " " + (!bMeldungJN ? "Keine Meldung: Gründe" : (bMeldungJ_Fehler ? "Meldung: Fehler" : (bExportJN ? "Export: Gründe" : "KEIN Export: Gründe")));
                     break;
                  case "BS_Bemerkungen":
                     strHeader = "Firma " + strFirmaNr + " Filiale " + strFilialeNr + " Bemerkungen Betriebsstätte";
                     break;
                  case "AS_GruendeOderFehlerText":
                     strHeader = "Kasse " + strSubKasseNr + " " + (!bMeldungJN ? "Keine Meldung: Gründe" : (bMeldungJ_Fehler ? "Meldung: Fehler" : (bExportJN ? "Export: Gründe" : "KEIN Export: Gründe")));
                     break;
                  case "AS_Modell":
                     strHeader = "Kasse " + strSubKasseNr + " Hardware Hersteller + Modell";
                     break;
                  case "AS_Bemerkungen":
                     strHeader = "Kasse " + strSubKasseNr + " Bemerkungen eAs / Kasse";
                     break;
                  default:
                     // Any other listed key falls back to the column key as title.
                     strHeader = cell.Column.Key;
                     break;
               }
               MessageBox.Show(cell.Value.ToString(), strHeader);
            }
         }
      }

      private void btnAbbruch_Click(object sender, EventArgs e)
      {
         this.Close();
      }

      /// <summary>
      /// The checks run in order and each can stop the export: data errors block it outright, a tax
      /// number change needs the system password, and text from getText4FrageExportKasseOhneTSE
      /// needs a confirmation code. Only when all pass does the form close with DialogResult.OK for
      /// its caller.
      /// </summary>
      private void btnExportXML_Click(object sender, EventArgs e)
      {
         if (m_bMeldungJ_Fehler)
         {
            MessageBox.Show("Der Export kann nicht durchgeführt werden, da es Fehler in den Daten gibt!");
            return;
         }

         if (m_bAenderungStNr)
         {
            MessageBox.Show("Es liegt eine Änderung einer ELSTER-Steuernummer vor!\r\nFür den Export wird die Eingabe des Systempassort 4 durch einen Mitarbeiter der Syvono Informatik benötigt!\r\n");
            // A false result from the password dialog ends the handler, and the form stays open.
            if (!HisUsr.HisPasswordForm.SysPass_4())
            {
               return;
            }
         }

         // Export ausgeschlossene Kassen ohne TSE?
         string strExportKasseOhneTSE = m_oELSTER_ExportXML.getText4FrageExportKasseOhneTSE();
         // An empty text means nothing needs confirming, so the dialog is skipped.
         if (strExportKasseOhneTSE != String.Empty)
         {
            int iLinesStandard = 8;
            int iLines = strExportKasseOhneTSE.Split(new Char[] { '\n' }).Count();
            int iWidth = 600;
            // The dialog grows 16 pixels per line above 8; for example, 12 lines give 400 + 4*16 =
            // 464.
            int iHeight = 400 + (iLines > iLinesStandard ? (iLines - iLinesStandard) * 16 : 0);
            // The prompt carries a {0} placeholder for the confirmation code; any result but OK
            // cancels the export.
            var frm = new AI_NachrichtMitBestaetigung(strExportKasseOhneTSE, this.Text, "Falls Sie trotzdem mit dem Export fortfahren möchten,\r\n geben Sie den Bestätigungscode {0} ein, oder brechen Sie ab!", true);
            frm.m_lblNachricht.TextAlign = ContentAlignment.TopLeft;
            frm.Width = iWidth;
            frm.Height = iHeight;
            if (frm.ShowDialog() != DialogResult.OK)
            {
               return;
            }
         }

         this.DialogResult = DialogResult.OK;
         this.Close();
      }

      private void btnVorschau_Click(object sender, EventArgs e)
      {

      }

      /// <summary>
      /// Hides this form while detail dialogs are open and walks the parent rows, so a double-click
      /// on a register row starts from its parent. Retry from the detail dialog moves to the
      /// previous or next sibling and opens that one; any other result or a missing sibling ends
      /// the loop. The finally block shows this form again even after an exception.
      /// </summary>
      private void m_ugMitteilungen_DoubleClickCell(object sender, DoubleClickCellEventArgs e)
      {
         this.Hide(); // damit das FrmMitteilung nicht in den Hintergrund rutscht
         try
         {
            UltraGridRow ugRowParent = e.Cell.Row;

            if (ugRowParent.Band.Key == "Aufzeichnungssystem")
            {
               ugRowParent = ugRowParent.ParentRow;
            }

            while (ugRowParent != null)
            {
               // The hidden raw key, not the trimmed display number, is used because it is the
               // dictionary key.
               string strFirmaNr = (ugRowParent.Cells["AA_HIS_FirmaNr_Key"].Value).ToString();
               string strFilialeNr = (ugRowParent.Cells["BS_HIS_FilialeNr"].Value).ToString();
               // A row whose company and branch are not in the export dictionary ends the loop
               // without a dialog.
               if (m_oELSTER_ExportXML.ListeFirma_Filiale_Aufzeichnung146a_Export.ContainsKey(strFirmaNr)
                  && m_oELSTER_ExportXML.ListeFirma_Filiale_Aufzeichnung146a_Export[strFirmaNr].ContainsKey(strFilialeNr))
               {
                  var oAufzeichnung146a = m_oELSTER_ExportXML.ListeFirma_Filiale_Aufzeichnung146a_Export[strFirmaNr][strFilialeNr];
                  DialogResult drag = DialogResult.Ignore;
                  bool bDirectionPrevious = false;
                  using (var abfrage = new frmELSTER_Mitteilung(ref oAufzeichnung146a))
                  {
                     drag = abfrage.ShowDialog();
                     if (drag == DialogResult.Retry)
                     {
                        // The direction is read inside the using block, before the dialog is
                        // disposed.
                        bDirectionPrevious = abfrage.DirectionPrevious;
                     }
                  }

                  if (drag == DialogResult.Retry)
                  {
                     if (bDirectionPrevious)
                     {
                        if (ugRowParent.HasPrevSibling())
                        {
                           ugRowParent = ugRowParent.GetSibling(SiblingRow.Previous);
                        }
                        else
                        {
                           ugRowParent = null;
                        }
                     }
                     else
                     {
                        if (ugRowParent.HasNextSibling())
                        {
                           ugRowParent = ugRowParent.GetSibling(SiblingRow.Next);
                           ugRowParent.Activated = true;
                        }
                        else
                        {
                           ugRowParent = null;
                        }
                     }
                     // The new row is activated and made the only selected row, so the grid
                     // follows the paging.
                     if (ugRowParent != null)
                     {
                        ugRowParent.Activated = true;
                        m_ugMitteilungen.Selected.Rows.Clear();
                        m_ugMitteilungen.Selected.Rows.Add(ugRowParent);
                     }
                  }
                  else
                  {
                     ugRowParent = null;
                  }
               }
               else
               {
                  break;
               }
            }
         }
         catch (Exception ex)
         {
            MessageBox.Show(ex.ToString());
         }
         finally
         {
            this.Show();
            this.BringToFront();
         }
      }

      /// <summary>
      /// Disposes the component container created in InitializeComponent, then the base form.
      /// </summary>
      protected override void Dispose(bool disposing)
      {
         if (disposing && (components != null))
         {
            components.Dispose();
         }
         base.Dispose(disposing);
      }

      /// <summary>
      /// Designer-built layout: a data source with parent band "Aufzeichnungs146a" and child band
      /// "Aufzeichnungssystem", whose column keys must match the strings used throughout this
      /// class. Boolean columns default to false, most text columns to an empty string, and date
      /// columns have no default. The bound grid is read-only with single row selection and
      /// multi-column header sorting, and it wires the InitializeLayout, DoubleClickCell, MouseUp
      /// and Resize handlers.
      /// </summary>
      private void InitializeComponent()
      {
         this.components = new System.ComponentModel.Container();
         Infragistics.Win.UltraWinDataSource.UltraDataBand ultraDataBand1 = new Infragistics.Win.UltraWinDataSource.UltraDataBand("Aufzeichnungssystem");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn1 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_SeriennummerAS");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn2 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_Modell");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn3 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_SeriennummerTSE");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn4 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_InbetriebnahmeTSE");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn5 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_BSIID");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn6 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_AnschaffungAS");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn7 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_InbetriebnahmeAS");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn8 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_AusserbetriebnahmeAS");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn9 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_GrundAusserbetriebnahme");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn10 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_Bemerkungen");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn11 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_HIS_KasseNr");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn12 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_MeldungJN");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn13 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_MeldungJ_Fehler");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn14 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_MeldungN_GruendeText");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn15 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_MeldungJ_FehlerText");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn16 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_ExportJN");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn17 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_ExportJ_GruendeText");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn18 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_ExportN_GruendeText");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn19 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_GruendeOderFehlerText");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn20 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AS_DatenaenderungInfo");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn21 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("StNr");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn22 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_NPPersDaten_NNPFirmenname");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn23 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_NPIdNr_NNPRechtsform");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn24 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_Strasse");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn25 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_Hausnummer");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn26 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_Hausnummernzusatz");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn27 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_PLZ");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn28 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_Ort");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn29 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_Land");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn30 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_HIS_FirmaNr");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn31 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("BS_Bezeichnung");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn32 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("BS_AnzahlAufzeichnungssysteme");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn33 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("BS_Bemerkungen");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn34 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("BS_AusserbetriebnahmeBetrieb");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn35 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("BS_Strasse");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn36 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("BS_Hausnummer");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn37 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("BS_Hausnummernzusatz");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn38 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("BS_PLZ");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn39 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("BS_Ort");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn40 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("BS_HIS_FilialeNr");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn41 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("MeldungJN");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn42 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("MeldungJ_Fehler");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn43 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("MeldungN_GruendeText");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn44 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("MeldungJ_FehlerText");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn45 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ExportJN");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn46 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ExportJ_GruendeText");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn47 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ExportN_GruendeText");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn48 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("GruendeOderFehlerText");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn49 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("BS_DatenaenderungInfo");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn50 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_DatenaenderungInfo");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn51 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("MeldungJ_FehlerAS");
         Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn52 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AA_HIS_FirmaNr_Key");
         Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
         Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand1 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Aufzeichnungs146a", -1);
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn1 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("StNr");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn2 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_NPPersDaten_NNPFirmenname");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn3 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_NPIdNr_NNPRechtsform", -1, null, 0, Infragistics.Win.UltraWinGrid.SortIndicator.Ascending, false);
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn4 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_Strasse");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn5 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_Hausnummer");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn6 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_Hausnummernzusatz");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn7 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_PLZ");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn8 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_Ort");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn9 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_Land");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn10 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_HIS_FirmaNr");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn11 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("BS_Bezeichnung");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn12 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("BS_AnzahlAufzeichnungssysteme");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn13 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("BS_Bemerkungen");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn14 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("BS_AusserbetriebnahmeBetrieb");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn15 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("BS_Strasse");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn16 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("BS_Hausnummer");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn17 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("BS_Hausnummernzusatz");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn18 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("BS_PLZ");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn19 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("BS_Ort");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn20 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("BS_HIS_FilialeNr");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn21 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("MeldungJN");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn22 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("MeldungJ_Fehler");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn23 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("MeldungN_GruendeText");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn24 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("MeldungJ_FehlerText");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn25 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ExportJN");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn26 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ExportJ_GruendeText");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn27 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ExportN_GruendeText");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn28 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("GruendeOderFehlerText");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn29 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("BS_DatenaenderungInfo");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn30 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_DatenaenderungInfo");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn31 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("MeldungJ_FehlerAS");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn32 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AA_HIS_FirmaNr_Key");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn33 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Aufzeichnungssystem");
         Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
         Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand2 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Aufzeichnungssystem", 0);
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn34 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_SeriennummerAS");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn35 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_Modell");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn36 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_SeriennummerTSE");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn37 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_InbetriebnahmeTSE");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn38 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_BSIID");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn39 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_AnschaffungAS");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn40 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_InbetriebnahmeAS");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn41 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_AusserbetriebnahmeAS");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn42 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_GrundAusserbetriebnahme");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn43 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_Bemerkungen");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn44 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_HIS_KasseNr");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn45 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_MeldungJN");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn46 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_MeldungJ_Fehler");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn47 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_MeldungN_GruendeText");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn48 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_MeldungJ_FehlerText");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn49 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_ExportJN");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn50 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_ExportJ_GruendeText");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn51 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_ExportN_GruendeText");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn52 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_GruendeOderFehlerText");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn53 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AS_DatenaenderungInfo");
         Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
         Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
         Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
         Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
         Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
         Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
         Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
         Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
         Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
         Infragistics.Win.Appearance appearance12 = new Infragistics.Win.Appearance();
         Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
         Infragistics.Win.Appearance appearance14 = new Infragistics.Win.Appearance();
         this.m_udsMitteilungen = new Infragistics.Win.UltraWinDataSource.UltraDataSource(this.components);
         this.m_ugMitteilungen = new Infragistics.Win.UltraWinGrid.UltraGrid();
         this.btnAbbruch = new HISForm.AI_Button();
         this.AI_Label37 = new HISForm.AI_Label();
         this.aI_Label1 = new HISForm.AI_Label();
         this.btnExportXML = new HISForm.AI_Button();
         ((System.ComponentModel.ISupportInitialize)(this.m_udsMitteilungen)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.m_ugMitteilungen)).BeginInit();
         this.SuspendLayout();
         // 
         // m_udsMitteilungen
         // 
         ultraDataColumn1.DefaultValue = "";
         ultraDataColumn2.DefaultValue = "";
         ultraDataColumn3.DefaultValue = "";
         ultraDataColumn4.DataType = typeof(System.DateTime);
         ultraDataColumn5.DefaultValue = "";
         ultraDataColumn6.DataType = typeof(System.DateTime);
         ultraDataColumn7.DataType = typeof(System.DateTime);
         ultraDataColumn8.DataType = typeof(System.DateTime);
         ultraDataColumn9.DefaultValue = "";
         ultraDataColumn10.DefaultValue = "";
         ultraDataColumn11.DefaultValue = "";
         ultraDataColumn12.DataType = typeof(bool);
         ultraDataColumn12.DefaultValue = false;
         ultraDataColumn13.DataType = typeof(bool);
         ultraDataColumn13.DefaultValue = false;
         ultraDataColumn14.DefaultValue = "";
         ultraDataColumn15.DefaultValue = "";
         ultraDataColumn16.DataType = typeof(bool);
         ultraDataColumn16.DefaultValue = false;
         ultraDataColumn17.DefaultValue = "";
         ultraDataColumn18.DefaultValue = "";
         ultraDataColumn19.DefaultValue = "";
         ultraDataColumn20.DefaultValue = "";
         ultraDataBand1.Columns.AddRange(new object[] {
            ultraDataColumn1,
            ultraDataColumn2,
            ultraDataColumn3,
            ultraDataColumn4,
            ultraDataColumn5,
            ultraDataColumn6,
            ultraDataColumn7,
            ultraDataColumn8,
            ultraDataColumn9,
            ultraDataColumn10,
            ultraDataColumn11,
            ultraDataColumn12,
            ultraDataColumn13,
            ultraDataColumn14,
            ultraDataColumn15,
            ultraDataColumn16,
            ultraDataColumn17,
            ultraDataColumn18,
            ultraDataColumn19,
            ultraDataColumn20});
         this.m_udsMitteilungen.Band.ChildBands.AddRange(new object[] {
            ultraDataBand1});
         ultraDataColumn21.DefaultValue = "";
         ultraDataColumn22.DefaultValue = "";
         ultraDataColumn23.DefaultValue = "";
         ultraDataColumn24.DefaultValue = "";
         ultraDataColumn25.DefaultValue = "";
         ultraDataColumn26.DefaultValue = "";
         ultraDataColumn27.DefaultValue = "";
         ultraDataColumn28.DefaultValue = "";
         ultraDataColumn29.DefaultValue = "";
         ultraDataColumn30.DefaultValue = "";
         ultraDataColumn31.DefaultValue = "";
         ultraDataColumn32.DataType = typeof(short);
         ultraDataColumn32.DefaultValue = ((short)(0));
         ultraDataColumn33.DefaultValue = "";
         ultraDataColumn34.DataType = typeof(System.DateTime);
         ultraDataColumn35.DefaultValue = "";
         ultraDataColumn38.DefaultValue = "";
         ultraDataColumn39.DefaultValue = "";
         ultraDataColumn40.DefaultValue = "";
         ultraDataColumn41.DataType = typeof(bool);
         ultraDataColumn41.DefaultValue = false;
         ultraDataColumn42.DataType = typeof(bool);
         ultraDataColumn42.DefaultValue = false;
         ultraDataColumn43.DefaultValue = "";
         ultraDataColumn44.DefaultValue = "";
         ultraDataColumn45.DataType = typeof(bool);
         ultraDataColumn45.DefaultValue = false;
         ultraDataColumn46.DefaultValue = "";
         ultraDataColumn47.DefaultValue = "";
         ultraDataColumn48.DefaultValue = "";
         ultraDataColumn49.DefaultValue = "";
         ultraDataColumn50.DefaultValue = "";
         ultraDataColumn51.DataType = typeof(bool);
         ultraDataColumn51.DefaultValue = false;
         ultraDataColumn52.DefaultValue = "";
         this.m_udsMitteilungen.Band.Columns.AddRange(new object[] {
            ultraDataColumn21,
            ultraDataColumn22,
            ultraDataColumn23,
            ultraDataColumn24,
            ultraDataColumn25,
            ultraDataColumn26,
            ultraDataColumn27,
            ultraDataColumn28,
            ultraDataColumn29,
            ultraDataColumn30,
            ultraDataColumn31,
            ultraDataColumn32,
            ultraDataColumn33,
            ultraDataColumn34,
            ultraDataColumn35,
            ultraDataColumn36,
            ultraDataColumn37,
            ultraDataColumn38,
            ultraDataColumn39,
            ultraDataColumn40,
            ultraDataColumn41,
            ultraDataColumn42,
            ultraDataColumn43,
            ultraDataColumn44,
            ultraDataColumn45,
            ultraDataColumn46,
            ultraDataColumn47,
            ultraDataColumn48,
            ultraDataColumn49,
            ultraDataColumn50,
            ultraDataColumn51,
            ultraDataColumn52});
         this.m_udsMitteilungen.Band.Key = "Aufzeichnungs146a";
         // 
         // m_ugMitteilungen
         // 
         this.m_ugMitteilungen.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
         this.m_ugMitteilungen.DataMember = "Aufzeichnungs146a";
         this.m_ugMitteilungen.DataSource = this.m_udsMitteilungen;
         appearance1.BackColor = System.Drawing.SystemColors.Window;
         appearance1.BorderColor = System.Drawing.SystemColors.InactiveCaption;
         this.m_ugMitteilungen.DisplayLayout.Appearance = appearance1;
         ultraGridColumn1.Header.Caption = "ELSTER-Steuernummer";
         ultraGridColumn1.Header.VisiblePosition = 0;
         ultraGridColumn1.RowLayoutColumnInfo.OriginX = 6;
         ultraGridColumn1.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn1.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn1.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn1.Width = 150;
         ultraGridColumn2.Header.Caption = "Firmenname";
         ultraGridColumn2.Header.VisiblePosition = 1;
         ultraGridColumn2.RowLayoutColumnInfo.OriginX = 8;
         ultraGridColumn2.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn2.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn2.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn2.Width = 150;
         ultraGridColumn3.Header.Caption = "Rechtsform";
         ultraGridColumn3.Header.VisiblePosition = 2;
         ultraGridColumn3.RowLayoutColumnInfo.OriginX = 6;
         ultraGridColumn3.RowLayoutColumnInfo.OriginY = 2;
         ultraGridColumn3.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn3.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn3.Width = 150;
         ultraGridColumn4.Header.Caption = "Straße";
         ultraGridColumn4.Header.VisiblePosition = 3;
         ultraGridColumn4.RowLayoutColumnInfo.OriginX = 10;
         ultraGridColumn4.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn4.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn4.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn4.Width = 150;
         ultraGridColumn5.Header.Caption = "HausNr";
         ultraGridColumn5.Header.ToolTipText = "Hausnummer";
         ultraGridColumn5.Header.VisiblePosition = 24;
         ultraGridColumn5.RowLayoutColumnInfo.OriginX = 12;
         ultraGridColumn5.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn5.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn5.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn5.Width = 40;
         ultraGridColumn6.Header.Caption = "HNrZus";
         ultraGridColumn6.Header.ToolTipText = "Hausnummernzusatz";
         ultraGridColumn6.Header.VisiblePosition = 25;
         ultraGridColumn6.RowLayoutColumnInfo.OriginX = 14;
         ultraGridColumn6.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn6.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn6.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn6.Width = 40;
         ultraGridColumn7.Header.Caption = "PLZ";
         ultraGridColumn7.Header.VisiblePosition = 4;
         ultraGridColumn7.RowLayoutColumnInfo.OriginX = 16;
         ultraGridColumn7.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn7.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn7.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn7.Width = 48;
         ultraGridColumn8.Header.Caption = "Ort";
         ultraGridColumn8.Header.VisiblePosition = 5;
         ultraGridColumn8.RowLayoutColumnInfo.OriginX = 18;
         ultraGridColumn8.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn8.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn8.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn8.Width = 150;
         ultraGridColumn9.Header.Caption = "Land";
         ultraGridColumn9.Header.VisiblePosition = 6;
         ultraGridColumn9.Hidden = true;
         ultraGridColumn9.RowLayoutColumnInfo.OriginX = 16;
         ultraGridColumn9.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn9.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn9.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn9.Width = 40;
         ultraGridColumn10.Header.Caption = "Fir";
         ultraGridColumn10.Header.VisiblePosition = 7;
         ultraGridColumn10.RowLayoutColumnInfo.OriginX = 0;
         ultraGridColumn10.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn10.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn10.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn10.Width = 40;
         ultraGridColumn11.Header.Caption = "Bezeichnung Betriebsstätte";
         ultraGridColumn11.Header.VisiblePosition = 8;
         ultraGridColumn11.RowLayoutColumnInfo.OriginX = 8;
         ultraGridColumn11.RowLayoutColumnInfo.OriginY = 2;
         ultraGridColumn11.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn11.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn11.Width = 150;
         ultraGridColumn12.Header.Caption = "Anz. eAs";
         ultraGridColumn12.Header.ToolTipText = "Anzahl aktive Aufzeichnungssysteme in Betriebsstätte / Filiale";
         ultraGridColumn12.Header.VisiblePosition = 9;
         ultraGridColumn12.RowLayoutColumnInfo.OriginX = 20;
         ultraGridColumn12.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn12.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn12.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn12.Width = 80;
         ultraGridColumn13.CellMultiLine = Infragistics.Win.DefaultableBoolean.True;
         ultraGridColumn13.Header.Caption = "Bemerkungen";
         ultraGridColumn13.Header.VisiblePosition = 10;
         ultraGridColumn13.Hidden = true;
         ultraGridColumn13.RowLayoutColumnInfo.OriginX = 18;
         ultraGridColumn13.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn13.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn13.RowLayoutColumnInfo.SpanY = 4;
         ultraGridColumn13.Width = 150;
         ultraGridColumn14.Header.Caption = "Außerbetr. Betrieb";
         ultraGridColumn14.Header.ToolTipText = "Schließungsdatum der Betriebsstätte / Filiale ";
         ultraGridColumn14.Header.VisiblePosition = 11;
         ultraGridColumn14.RowLayoutColumnInfo.OriginX = 20;
         ultraGridColumn14.RowLayoutColumnInfo.OriginY = 2;
         ultraGridColumn14.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn14.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn14.Width = 80;
         ultraGridColumn15.Header.Caption = "Strasse";
         ultraGridColumn15.Header.VisiblePosition = 12;
         ultraGridColumn15.RowLayoutColumnInfo.OriginX = 10;
         ultraGridColumn15.RowLayoutColumnInfo.OriginY = 2;
         ultraGridColumn15.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn15.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn15.Width = 150;
         ultraGridColumn16.Header.Caption = "HausNr";
         ultraGridColumn16.Header.ToolTipText = "Hausnummer";
         ultraGridColumn16.Header.VisiblePosition = 26;
         ultraGridColumn16.RowLayoutColumnInfo.OriginX = 12;
         ultraGridColumn16.RowLayoutColumnInfo.OriginY = 2;
         ultraGridColumn16.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn16.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn16.Width = 40;
         ultraGridColumn17.Header.Caption = "HNrZus";
         ultraGridColumn17.Header.ToolTipText = "Hausnummernzusatz";
         ultraGridColumn17.Header.VisiblePosition = 27;
         ultraGridColumn17.RowLayoutColumnInfo.OriginX = 14;
         ultraGridColumn17.RowLayoutColumnInfo.OriginY = 2;
         ultraGridColumn17.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn17.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn17.Width = 40;
         ultraGridColumn18.Header.Caption = "PLZ";
         ultraGridColumn18.Header.VisiblePosition = 13;
         ultraGridColumn18.RowLayoutColumnInfo.OriginX = 16;
         ultraGridColumn18.RowLayoutColumnInfo.OriginY = 2;
         ultraGridColumn18.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn18.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn18.Width = 48;
         ultraGridColumn19.Header.Caption = "Ort";
         ultraGridColumn19.Header.VisiblePosition = 14;
         ultraGridColumn19.RowLayoutColumnInfo.OriginX = 18;
         ultraGridColumn19.RowLayoutColumnInfo.OriginY = 2;
         ultraGridColumn19.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn19.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn19.Width = 150;
         ultraGridColumn20.Header.Caption = "Fil";
         ultraGridColumn20.Header.VisiblePosition = 15;
         ultraGridColumn20.RowLayoutColumnInfo.OriginX = 0;
         ultraGridColumn20.RowLayoutColumnInfo.OriginY = 2;
         ultraGridColumn20.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn20.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn20.Width = 40;
         ultraGridColumn21.Header.Caption = "MeldJN";
         ultraGridColumn21.Header.ToolTipText = "ELSTER-Meldung nötig?";
         ultraGridColumn21.Header.VisiblePosition = 16;
         ultraGridColumn21.RowLayoutColumnInfo.OriginX = 2;
         ultraGridColumn21.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn21.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn21.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn21.Width = 40;
         ultraGridColumn22.Header.VisiblePosition = 17;
         ultraGridColumn22.Hidden = true;
         ultraGridColumn23.Header.VisiblePosition = 18;
         ultraGridColumn23.Hidden = true;
         ultraGridColumn24.Header.VisiblePosition = 22;
         ultraGridColumn24.Hidden = true;
         ultraGridColumn25.Header.Caption = "ExpJN";
         ultraGridColumn25.Header.ToolTipText = "ELSTER-Export nötig?";
         ultraGridColumn25.Header.VisiblePosition = 19;
         ultraGridColumn25.RowLayoutColumnInfo.OriginX = 2;
         ultraGridColumn25.RowLayoutColumnInfo.OriginY = 2;
         ultraGridColumn25.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn25.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn25.Width = 40;
         ultraGridColumn26.Header.VisiblePosition = 20;
         ultraGridColumn26.Hidden = true;
         ultraGridColumn27.Header.VisiblePosition = 21;
         ultraGridColumn27.Hidden = true;
         ultraGridColumn28.CellMultiLine = Infragistics.Win.DefaultableBoolean.True;
         ultraGridColumn28.Header.Caption = "Hinweise";
         ultraGridColumn28.Header.VisiblePosition = 23;
         ultraGridColumn28.RowLayoutColumnInfo.OriginX = 4;
         ultraGridColumn28.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn28.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn28.RowLayoutColumnInfo.SpanY = 4;
         ultraGridColumn28.Width = 150;
         ultraGridColumn29.Header.VisiblePosition = 28;
         ultraGridColumn29.Hidden = true;
         ultraGridColumn30.Header.VisiblePosition = 29;
         ultraGridColumn30.Hidden = true;
         ultraGridColumn31.Header.VisiblePosition = 30;
         ultraGridColumn31.Hidden = true;
         ultraGridColumn32.Header.VisiblePosition = 31;
         ultraGridColumn32.Hidden = true;
         ultraGridColumn33.Header.VisiblePosition = 32;
         ultraGridBand1.Columns.AddRange(new object[] {
            ultraGridColumn1,
            ultraGridColumn2,
            ultraGridColumn3,
            ultraGridColumn4,
            ultraGridColumn5,
            ultraGridColumn6,
            ultraGridColumn7,
            ultraGridColumn8,
            ultraGridColumn9,
            ultraGridColumn10,
            ultraGridColumn11,
            ultraGridColumn12,
            ultraGridColumn13,
            ultraGridColumn14,
            ultraGridColumn15,
            ultraGridColumn16,
            ultraGridColumn17,
            ultraGridColumn18,
            ultraGridColumn19,
            ultraGridColumn20,
            ultraGridColumn21,
            ultraGridColumn22,
            ultraGridColumn23,
            ultraGridColumn24,
            ultraGridColumn25,
            ultraGridColumn26,
            ultraGridColumn27,
            ultraGridColumn28,
            ultraGridColumn29,
            ultraGridColumn30,
            ultraGridColumn31,
            ultraGridColumn32,
            ultraGridColumn33});
         appearance2.FontData.SizeInPoints = 8F;
         ultraGridBand1.Header.Appearance = appearance2;
         ultraGridBand1.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect;
         ultraGridBand1.RowLayoutStyle = Infragistics.Win.UltraWinGrid.RowLayoutStyle.ColumnLayout;
         ultraGridBand2.ColHeaderLines = 2;
         ultraGridColumn34.Header.Caption = "Seriennummer eAs / Kasse";
         ultraGridColumn34.Header.VisiblePosition = 0;
         ultraGridColumn34.RowLayoutColumnInfo.OriginX = 8;
         ultraGridColumn34.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn34.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn34.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn34.Width = 150;
         ultraGridColumn35.Header.Caption = "Modell";
         ultraGridColumn35.Header.VisiblePosition = 4;
         ultraGridColumn35.RowLayoutColumnInfo.OriginX = 14;
         ultraGridColumn35.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn35.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn35.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn35.Width = 140;
         ultraGridColumn36.Header.Caption = "Seriennummer TSE";
         ultraGridColumn36.Header.VisiblePosition = 5;
         ultraGridColumn36.RowLayoutColumnInfo.OriginX = 8;
         ultraGridColumn36.RowLayoutColumnInfo.OriginY = 2;
         ultraGridColumn36.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn36.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn36.Width = 150;
         ultraGridColumn37.Header.Caption = "Inb. TSE";
         ultraGridColumn37.Header.ToolTipText = "Datum Inbetriebnahme TSE";
         ultraGridColumn37.Header.VisiblePosition = 6;
         ultraGridColumn37.RowLayoutColumnInfo.OriginX = 10;
         ultraGridColumn37.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn37.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn37.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn37.Width = 80;
         ultraGridColumn38.Header.Caption = "BSI-ID";
         ultraGridColumn38.Header.VisiblePosition = 7;
         ultraGridColumn38.RowLayoutColumnInfo.OriginX = 10;
         ultraGridColumn38.RowLayoutColumnInfo.OriginY = 2;
         ultraGridColumn38.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn38.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn38.Width = 80;
         ultraGridColumn39.Header.Caption = "Anschaff.";
         ultraGridColumn39.Header.ToolTipText = "Datum Anschaffung eAs/ Kasse";
         ultraGridColumn39.Header.VisiblePosition = 8;
         ultraGridColumn39.RowLayoutColumnInfo.OriginX = 6;
         ultraGridColumn39.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn39.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn39.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn39.Width = 80;
         ultraGridColumn40.Header.Caption = "Inbetr.";
         ultraGridColumn40.Header.ToolTipText = "Datum Inbetriebnahme eAs / Kasse";
         ultraGridColumn40.Header.VisiblePosition = 9;
         ultraGridColumn40.RowLayoutColumnInfo.OriginX = 6;
         ultraGridColumn40.RowLayoutColumnInfo.OriginY = 2;
         ultraGridColumn40.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn40.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn40.Width = 80;
         ultraGridColumn41.Header.Caption = "Außerbetr.";
         ultraGridColumn41.Header.ToolTipText = "Datum Außerbetriebnahme eAs/Kasse (in dieser Betriebsstätte / Filiale)";
         ultraGridColumn41.Header.VisiblePosition = 10;
         ultraGridColumn41.RowLayoutColumnInfo.OriginX = 12;
         ultraGridColumn41.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn41.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn41.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn41.Width = 80;
         ultraGridColumn42.Header.Caption = "Außerbetr. Grund";
         ultraGridColumn42.Header.ToolTipText = "Grund für Außerbetriebnahme";
         ultraGridColumn42.Header.VisiblePosition = 11;
         ultraGridColumn42.RowLayoutColumnInfo.OriginX = 12;
         ultraGridColumn42.RowLayoutColumnInfo.OriginY = 2;
         ultraGridColumn42.RowLayoutColumnInfo.SpanX = 4;
         ultraGridColumn42.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn42.Width = 220;
         ultraGridColumn43.CellMultiLine = Infragistics.Win.DefaultableBoolean.True;
         ultraGridColumn43.Header.Caption = "Bemerkungen eAs / Kasse";
         ultraGridColumn43.Header.VisiblePosition = 12;
         ultraGridColumn43.RowLayoutColumnInfo.OriginX = 16;
         ultraGridColumn43.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn43.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn43.RowLayoutColumnInfo.SpanY = 4;
         ultraGridColumn43.Width = 150;
         ultraGridColumn44.Header.Caption = "Kas";
         ultraGridColumn44.Header.VisiblePosition = 13;
         ultraGridColumn44.RowLayoutColumnInfo.OriginX = 0;
         ultraGridColumn44.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn44.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn44.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn44.Width = 40;
         ultraGridColumn45.Header.Caption = "MeldJN";
         ultraGridColumn45.Header.ToolTipText = "ELSTER-Meldung nötig?";
         ultraGridColumn45.Header.VisiblePosition = 1;
         ultraGridColumn45.RowLayoutColumnInfo.OriginX = 2;
         ultraGridColumn45.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn45.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn45.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn45.Width = 40;
         ultraGridColumn46.Header.VisiblePosition = 14;
         ultraGridColumn46.Hidden = true;
         ultraGridColumn47.Header.VisiblePosition = 15;
         ultraGridColumn47.Hidden = true;
         ultraGridColumn48.Header.VisiblePosition = 17;
         ultraGridColumn48.Hidden = true;
         ultraGridColumn49.Header.Caption = "ExpJN";
         ultraGridColumn49.Header.ToolTipText = "ELSTER-Export nötig?";
         ultraGridColumn49.Header.VisiblePosition = 2;
         ultraGridColumn49.RowLayoutColumnInfo.OriginX = 2;
         ultraGridColumn49.RowLayoutColumnInfo.OriginY = 2;
         ultraGridColumn49.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn49.RowLayoutColumnInfo.SpanY = 2;
         ultraGridColumn49.Width = 40;
         ultraGridColumn50.Header.VisiblePosition = 16;
         ultraGridColumn50.Hidden = true;
         ultraGridColumn51.Header.VisiblePosition = 18;
         ultraGridColumn51.Hidden = true;
         ultraGridColumn52.CellMultiLine = Infragistics.Win.DefaultableBoolean.True;
         ultraGridColumn52.Header.Caption = "Hinweise";
         ultraGridColumn52.Header.VisiblePosition = 3;
         ultraGridColumn52.RowLayoutColumnInfo.OriginX = 4;
         ultraGridColumn52.RowLayoutColumnInfo.OriginY = 0;
         ultraGridColumn52.RowLayoutColumnInfo.SpanX = 2;
         ultraGridColumn52.RowLayoutColumnInfo.SpanY = 4;
         ultraGridColumn52.Width = 200;
         ultraGridColumn53.Header.VisiblePosition = 19;
         ultraGridColumn53.Hidden = true;
         ultraGridBand2.Columns.AddRange(new object[] {
            ultraGridColumn34,
            ultraGridColumn35,
            ultraGridColumn36,
            ultraGridColumn37,
            ultraGridColumn38,
            ultraGridColumn39,
            ultraGridColumn40,
            ultraGridColumn41,
            ultraGridColumn42,
            ultraGridColumn43,
            ultraGridColumn44,
            ultraGridColumn45,
            ultraGridColumn46,
            ultraGridColumn47,
            ultraGridColumn48,
            ultraGridColumn49,
            ultraGridColumn50,
            ultraGridColumn51,
            ultraGridColumn52,
            ultraGridColumn53});
         appearance3.FontData.SizeInPoints = 8F;
         ultraGridBand2.Header.Appearance = appearance3;
         ultraGridBand2.Indentation = 80;
         ultraGridBand2.Override.RowSpacingAfter = 3;
         ultraGridBand2.RowLayoutStyle = Infragistics.Win.UltraWinGrid.RowLayoutStyle.ColumnLayout;
         this.m_ugMitteilungen.DisplayLayout.BandsSerializer.Add(ultraGridBand1);
         this.m_ugMitteilungen.DisplayLayout.BandsSerializer.Add(ultraGridBand2);
         this.m_ugMitteilungen.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
         this.m_ugMitteilungen.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
         appearance4.BackColor = System.Drawing.SystemColors.ActiveBorder;
         appearance4.BackColor2 = System.Drawing.SystemColors.ControlDark;
         appearance4.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
         appearance4.BorderColor = System.Drawing.SystemColors.Window;
         this.m_ugMitteilungen.DisplayLayout.GroupByBox.Appearance = appearance4;
         appearance5.ForeColor = System.Drawing.SystemColors.GrayText;
         this.m_ugMitteilungen.DisplayLayout.GroupByBox.BandLabelAppearance = appearance5;
         this.m_ugMitteilungen.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
         this.m_ugMitteilungen.DisplayLayout.GroupByBox.Hidden = true;
         appearance6.BackColor = System.Drawing.SystemColors.ControlLightLight;
         appearance6.BackColor2 = System.Drawing.SystemColors.Control;
         appearance6.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
         appearance6.ForeColor = System.Drawing.SystemColors.GrayText;
         this.m_ugMitteilungen.DisplayLayout.GroupByBox.PromptAppearance = appearance6;
         this.m_ugMitteilungen.DisplayLayout.MaxColScrollRegions = 1;
         this.m_ugMitteilungen.DisplayLayout.MaxRowScrollRegions = 1;
         appearance7.BackColor = System.Drawing.SystemColors.Window;
         appearance7.ForeColor = System.Drawing.SystemColors.ControlText;
         this.m_ugMitteilungen.DisplayLayout.Override.ActiveCellAppearance = appearance7;
         appearance8.BackColor = System.Drawing.SystemColors.Highlight;
         appearance8.ForeColor = System.Drawing.SystemColors.HighlightText;
         this.m_ugMitteilungen.DisplayLayout.Override.ActiveRowAppearance = appearance8;
         this.m_ugMitteilungen.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No;
         this.m_ugMitteilungen.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
         this.m_ugMitteilungen.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True;
         this.m_ugMitteilungen.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.True;
         this.m_ugMitteilungen.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False;
         this.m_ugMitteilungen.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted;
         this.m_ugMitteilungen.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted;
         appearance9.BackColor = System.Drawing.SystemColors.Window;
         this.m_ugMitteilungen.DisplayLayout.Override.CardAreaAppearance = appearance9;
         appearance10.BorderColor = System.Drawing.Color.Silver;
         appearance10.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
         this.m_ugMitteilungen.DisplayLayout.Override.CellAppearance = appearance10;
         this.m_ugMitteilungen.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect;
         this.m_ugMitteilungen.DisplayLayout.Override.CellPadding = 0;
         appearance11.BackColor = System.Drawing.SystemColors.Control;
         appearance11.BackColor2 = System.Drawing.SystemColors.ControlDark;
         appearance11.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
         appearance11.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
         appearance11.BorderColor = System.Drawing.SystemColors.Window;
         this.m_ugMitteilungen.DisplayLayout.Override.GroupByRowAppearance = appearance11;
         appearance12.TextHAlignAsString = "Left";
         this.m_ugMitteilungen.DisplayLayout.Override.HeaderAppearance = appearance12;
         this.m_ugMitteilungen.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
         this.m_ugMitteilungen.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand;
         appearance13.BackColor = System.Drawing.SystemColors.Window;
         appearance13.BorderColor = System.Drawing.Color.Silver;
         this.m_ugMitteilungen.DisplayLayout.Override.RowAppearance = appearance13;
         this.m_ugMitteilungen.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
         this.m_ugMitteilungen.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None;
         this.m_ugMitteilungen.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single;
         appearance14.BackColor = System.Drawing.SystemColors.ControlLight;
         this.m_ugMitteilungen.DisplayLayout.Override.TemplateAddRowAppearance = appearance14;
         this.m_ugMitteilungen.DisplayLayout.UseFixedHeaders = true;
         this.m_ugMitteilungen.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
         this.m_ugMitteilungen.Location = new System.Drawing.Point(12, 12);
         this.m_ugMitteilungen.Margin = new System.Windows.Forms.Padding(4);
         this.m_ugMitteilungen.Name = "m_ugMitteilungen";
         this.m_ugMitteilungen.Size = new System.Drawing.Size(984, 605);
         this.m_ugMitteilungen.TabIndex = 0;
         this.m_ugMitteilungen.Text = "ultraGrid1";
         this.m_ugMitteilungen.InitializeLayout += new Infragistics.Win.UltraWinGrid.InitializeLayoutEventHandler(this.m_ugMitteilungen_InitializeLayout);
         this.m_ugMitteilungen.DoubleClickCell += new Infragistics.Win.UltraWinGrid.DoubleClickCellEventHandler(this.m_ugMitteilungen_DoubleClickCell);
         this.m_ugMitteilungen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.m_ugMitteilungen_MouseUp);
         this.m_ugMitteilungen.Resize += new System.EventHandler(this.m_ugMitteilungen_Resize);
         // 
         // btnAbbruch
         // 
         this.btnAbbruch.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
         this.btnAbbruch.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
         this.btnAbbruch.Location = new System.Drawing.Point(12, 626);
         this.btnAbbruch.Margin = new System.Windows.Forms.Padding(5);
         this.btnAbbruch.Name = "btnAbbruch";
         this.btnAbbruch.Size = new System.Drawing.Size(100, 40);
         this.btnAbbruch.TabIndex = 68;
         this.btnAbbruch.Text = "Abbruch";
         this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
         // 
         // AI_Label37
         // 
         this.AI_Label37.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
         this.AI_Label37.AutoSize = true;
         this.AI_Label37.Location = new System.Drawing.Point(131, 621);
         this.AI_Label37.Name = "AI_Label37";
         this.AI_Label37.Size = new System.Drawing.Size(651, 48);
         this.AI_Label37.TabIndex = 110;
         this.AI_Label37.Text = "Folgende Werte sind für alle eAs / Kassen gleich und werden deswegen nicht pro eAs / Kasse ausgewiesen: \r\nArt eAs: Computergestützte/PC-Kassensysteme\r\nArt TSE: USB-Stick";
         // 
         // aI_Label1
         // 
         this.aI_Label1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
         this.aI_Label1.AutoSize = true;
         this.aI_Label1.Location = new System.Drawing.Point(462, 639);
         this.aI_Label1.Name = "aI_Label1";
         this.aI_Label1.Size = new System.Drawing.Size(215, 32);
         this.aI_Label1.TabIndex = 111;
         this.aI_Label1.Text = "Software: HIS::POS\r\nHersteller: Syvono Informatik GmbH\r\n";
         // 
         // btnExportXML
         // 
         this.btnExportXML.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
         this.btnExportXML.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
         this.btnExportXML.Location = new System.Drawing.Point(896, 628);
         this.btnExportXML.Margin = new System.Windows.Forms.Padding(5);
         this.btnExportXML.Name = "btnExportXML";
         this.btnExportXML.Size = new System.Drawing.Size(100, 40);
         this.btnExportXML.TabIndex = 112;
         this.btnExportXML.Text = "Export XML";
         this.btnExportXML.Click += new System.EventHandler(this.btnExportXML_Click);
         // 
         // frmELSTER_Mitteilungen
         // 
         this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
         this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
         this.ClientSize = new System.Drawing.Size(1008, 681);
         this.Controls.Add(this.btnExportXML);
         this.Controls.Add(this.aI_Label1);
         this.Controls.Add(this.AI_Label37);
         this.Controls.Add(this.btnAbbruch);
         this.Controls.Add(this.m_ugMitteilungen);
         this.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
         this.Margin = new System.Windows.Forms.Padding(4);
         this.Name = "frmELSTER_Mitteilungen";
         this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
         this.Text = "ELSTER-Miiteilungen";
         this.Load += new System.EventHandler(this.frmELSTER_Mitteilungen_Load);
         ((System.ComponentModel.ISupportInitialize)(this.m_udsMitteilungen)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.m_ugMitteilungen)).EndInit();
         this.ResumeLayout(false);
         this.PerformLayout();
      }

   }
}
