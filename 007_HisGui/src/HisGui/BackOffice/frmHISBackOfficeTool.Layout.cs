/*
 * Puts localized text on the back-office form's title, tab pages and grid column headers by
 * looking each text up with DBCode.DBGetText, and uses the m_bSalamander flag to choose title
 * texts, hide columns and set default sort indicators. The Verkauf, Wareneingang and
 * Warenverschiebung grids share most captions and follow the same show/hide pattern, with small
 * per-grid differences. Two ladeVerkaufRuecknahme overloads call one shared loader with opposite
 * flag pairs: one collects IDs into a fresh data source, the other fills a data source the caller
 * passes in. The InitializeLayout handlers add a date sort comparer to the Datum columns and a
 * price format to the sales grid.
 */
using System;
using System.Collections.Generic;

using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinDataSource;

using TaldeVik;
using HISForm;
using HISForm.Tools;
using MiroRo.BackOffice;
using MiroRo.Basisdaten;

namespace HisGui.BackOffice
{
    public partial class frmHISBackOfficeTool : HISForm.AI_Form
    {
        #region private functions
        /// <summary>
        /// Runs through the whole form in one pass: title, then each tab's text and its grid
        /// captions in tab order. Each column is looked up by key in band 0, so every key used here
        /// must exist in that grid's bound layout.
        /// </summary>
        private void translateNonAIControls()
        {
            // The title depends on two things, the mode flag and whether a Filiale is set, so
            // there are four possible lookups. For example, with the flag off and Filiale "12" the
            // title is text 62 with "12" passed as its first argument.
            if ( m_bSalamander )
            {
                // An empty Filiale uses the plain title text, which takes no arguments.
                if ( m_HISBackOfficeToolSettings.Filiale == String.Empty )
                {
                    this.Text = DBCode.DBGetText( 117, 7, 1 );
                }
                else
                {
                    // The Filiale value is passed as the first fill-in argument, and the two
                    // remaining arguments are left as empty strings.
                    this.Text = DBCode.DBGetText( 117, 7, 6, m_HISBackOfficeToolSettings.Filiale, "", "" );
                }
            }
            else
            {
                if ( m_HISBackOfficeToolSettings.Filiale == String.Empty )
                {
                    this.Text = DBCode.DBGetText( 117, 7, 63 );
                }
                else
                {
                    this.Text = DBCode.DBGetText( 117, 7, 62, m_HISBackOfficeToolSettings.Filiale, "", "" );
                }

            }

            //TAB Verkauf
            TabControl1.TabPages["tabVerkauf"].Text                                        = DBCode.DBGetText( 117, 7, 2 );

            // The sales grid has the widest column set; the same caption ids are reused for the
            // columns that the other two booking grids also have.
            ugVK.DisplayLayout.Bands[0].Columns["Filiale"].Header.Caption                  = DBCode.DBGetText( 117, 7, 9 );
            ugVK.DisplayLayout.Bands[0].Columns["Kasse"].Header.Caption                    = DBCode.DBGetText( 117, 7, 7 );
            // Only the sales grid switches the Nummer caption by mode; the Wareneingang and
            // Warenverschiebung grids always use text 8.
            if ( m_bSalamander )
            {
                ugVK.DisplayLayout.Bands[0].Columns["Nummer"].Header.Caption               = DBCode.DBGetText( 117, 7, 8 );
            }
            else
            {
                ugVK.DisplayLayout.Bands[0].Columns["Nummer"].Header.Caption               = DBCode.DBGetText( 117, 7, 44 );
            }
            ugVK.DisplayLayout.Bands[0].Columns["Datum"].Header.Caption                    = DBCode.DBGetText( 117, 7, 10 );
            ugVK.DisplayLayout.Bands[0].Columns["Zeit"].Header.Caption                     = DBCode.DBGetText( 117, 7, 43 );
            // Zeit, Preis, PersNr, PersName and LiefName are hidden when the flag is set and shown
            // when it is clear.
            ugVK.DisplayLayout.Bands[0].Columns["Zeit"].Hidden                             = m_bSalamander;
            ugVK.DisplayLayout.Bands[0].Columns["ArtikelNr"].Header.Caption                = DBCode.DBGetText( 32, 1, 3106 );
            ugVK.DisplayLayout.Bands[0].Columns["Groesse"].Header.Caption                  = DBCode.DBGetText( 117, 7, 11 );
            ugVK.DisplayLayout.Bands[0].Columns["Menge"].Header.Caption                    = DBCode.DBGetText( 117, 7, 12 );
            // Menge is the one sales column with the inverse rule: it is shown only when the flag
            // is set, while Preis is shown only when it is clear.
            ugVK.DisplayLayout.Bands[0].Columns["Menge"].Hidden                            = !m_bSalamander;
            ugVK.DisplayLayout.Bands[0].Columns["Ruecknahme"].Header.Caption               = DBCode.DBGetText( 117, 7, 39 );
            ugVK.DisplayLayout.Bands[0].Columns["Reklamation"].Header.Caption              = DBCode.DBGetText( 117, 7, 40 );
            ugVK.DisplayLayout.Bands[0].Columns["Preis"].Header.Caption                    = DBCode.DBGetText( 117, 7, 45 );
            ugVK.DisplayLayout.Bands[0].Columns["Preis"].Hidden                            = m_bSalamander;
            ugVK.DisplayLayout.Bands[0].Columns["PersNr"].Header.Caption                   = DBCode.DBGetText( 117, 7, 46 );
            ugVK.DisplayLayout.Bands[0].Columns["PersNr"].Hidden                           = m_bSalamander;
            ugVK.DisplayLayout.Bands[0].Columns["PersName"].Header.Caption                 = DBCode.DBGetText( 117, 7, 47 );
            ugVK.DisplayLayout.Bands[0].Columns["PersName"].Hidden                         = m_bSalamander;
            ugVK.DisplayLayout.Bands[0].Columns["FehlerText"].Header.Caption               = DBCode.DBGetText( 117, 7, 13 );
            ugVK.DisplayLayout.Bands[0].Columns["AnzahlBuchungen"].Header.Caption          = DBCode.DBGetText( 117, 7, 21 );
            ugVK.DisplayLayout.Bands[0].Columns["Gebucht"].Header.Caption                  = DBCode.DBGetText( 117, 7, 38 );
            // The manufacturer caption comes from AI_Lieferant.AttribTextHersteller rather than
            // from the text table, so it follows that attribute's text in all three booking grids.
            ugVK.DisplayLayout.Bands[0].Columns["LiefName"].Header.Caption                 = AI_Lieferant.AttribTextHersteller;
            ugVK.DisplayLayout.Bands[0].Columns["LiefName"].Hidden                         = m_bSalamander;
            // The two alternative-branch columns get captions but no Hidden setting here, so they
            // stay visible in both modes unless set elsewhere.
            ugVK.DisplayLayout.Bands[0].Columns["AlternativFiliale1"].Header.Caption       = DBCode.DBGetText( 117, 7, 64 );
            ugVK.DisplayLayout.Bands[0].Columns["AlternativFiliale2"].Header.Caption       = DBCode.DBGetText( 117, 7, 65 );

            // With the flag clear, Datum and Zeit show a descending sort indicator; with it set,
            // no indicator is assigned here.
            if ( !m_bSalamander )
            {
                ugVK.DisplayLayout.Bands[0].Columns["Datum"].SortIndicator = SortIndicator.Descending;
                ugVK.DisplayLayout.Bands[0].Columns["Zeit"].SortIndicator = SortIndicator.Descending;
            }

            //TAB Wareneingang
            TabControl1.TabPages["tabWareneingang"].Text                                   = DBCode.DBGetText( 117, 7, 3 );

            // Same captions and hide rules as the sales grid, minus the sales-only columns; Menge
            // is not hidden here in either mode.
            ugWE.DisplayLayout.Bands[0].Columns["Filiale"].Header.Caption                  = DBCode.DBGetText( 117, 7, 9 );
            ugWE.DisplayLayout.Bands[0].Columns["Kasse"].Header.Caption                    = DBCode.DBGetText( 117, 7, 7 );
            // Nummer keeps text 8 regardless of the flag, unlike the sales grid.
            ugWE.DisplayLayout.Bands[0].Columns["Nummer"].Header.Caption                   = DBCode.DBGetText( 117, 7, 8 );
            ugWE.DisplayLayout.Bands[0].Columns["Datum"].Header.Caption                    = DBCode.DBGetText( 117, 7, 10 );
            ugWE.DisplayLayout.Bands[0].Columns["Zeit"].Header.Caption                     = DBCode.DBGetText( 117, 7, 43 );
            ugWE.DisplayLayout.Bands[0].Columns["Zeit"].Hidden                             = m_bSalamander;
            ugWE.DisplayLayout.Bands[0].Columns["ArtikelNr"].Header.Caption                = DBCode.DBGetText( 32, 1, 3106 );
            ugWE.DisplayLayout.Bands[0].Columns["Groesse"].Header.Caption                  = DBCode.DBGetText( 117, 7, 11 );
            ugWE.DisplayLayout.Bands[0].Columns["Menge"].Header.Caption                    = DBCode.DBGetText( 117, 7, 12 );
            ugWE.DisplayLayout.Bands[0].Columns["PersNr"].Header.Caption                   = DBCode.DBGetText( 117, 7, 46 );
            ugWE.DisplayLayout.Bands[0].Columns["PersNr"].Hidden                           = m_bSalamander;
            ugWE.DisplayLayout.Bands[0].Columns["PersName"].Header.Caption                 = DBCode.DBGetText( 117, 7, 47 );
            ugWE.DisplayLayout.Bands[0].Columns["PersName"].Hidden                         = m_bSalamander;
            ugWE.DisplayLayout.Bands[0].Columns["FehlerText"].Header.Caption               = DBCode.DBGetText( 117, 7, 13 );
            ugWE.DisplayLayout.Bands[0].Columns["AnzahlBuchungen"].Header.Caption          = DBCode.DBGetText( 117, 7, 21 );
            ugWE.DisplayLayout.Bands[0].Columns["Gebucht"].Header.Caption                  = DBCode.DBGetText( 117, 7, 38 );
            ugWE.DisplayLayout.Bands[0].Columns["LiefName"].Header.Caption                 = AI_Lieferant.AttribTextHersteller;
            ugWE.DisplayLayout.Bands[0].Columns["LiefName"].Hidden                         = m_bSalamander;

            if ( !m_bSalamander )
            {
                ugWE.DisplayLayout.Bands[0].Columns["Datum"].SortIndicator = SortIndicator.Descending;
                ugWE.DisplayLayout.Bands[0].Columns["Zeit"].SortIndicator = SortIndicator.Descending;
            }

            //TAB Warenverschiebung
            TabControl1.TabPages["tabWarenverschiebung"].Text                              = DBCode.DBGetText( 117, 7, 4 );

            // The transfer grid has Art plus source and target branch columns in place of a single
            // Filiale column; the rest follows the Wareneingang pattern.
            ugWV.DisplayLayout.Bands[0].Columns["Art"].Header.Caption                      = DBCode.DBGetText( 117, 7, 18 );
            ugWV.DisplayLayout.Bands[0].Columns["VonFiliale"].Header.Caption               = DBCode.DBGetText( 117, 7, 19 );
            ugWV.DisplayLayout.Bands[0].Columns["AnFiliale"].Header.Caption                = DBCode.DBGetText( 117, 7, 20 );
            ugWV.DisplayLayout.Bands[0].Columns["Kasse"].Header.Caption                    = DBCode.DBGetText( 117, 7, 7 );
            ugWV.DisplayLayout.Bands[0].Columns["Nummer"].Header.Caption                   = DBCode.DBGetText( 117, 7, 8 );
            ugWV.DisplayLayout.Bands[0].Columns["Datum"].Header.Caption                    = DBCode.DBGetText( 117, 7, 10 );
            ugWV.DisplayLayout.Bands[0].Columns["Zeit"].Header.Caption                     = DBCode.DBGetText( 117, 7, 43 );
            ugWV.DisplayLayout.Bands[0].Columns["Zeit"].Hidden                             = m_bSalamander;
            ugWV.DisplayLayout.Bands[0].Columns["ArtikelNr"].Header.Caption                = DBCode.DBGetText( 32, 1, 3106 );
            ugWV.DisplayLayout.Bands[0].Columns["Groesse"].Header.Caption                  = DBCode.DBGetText( 117, 7, 11 );
            ugWV.DisplayLayout.Bands[0].Columns["Menge"].Header.Caption                    = DBCode.DBGetText( 117, 7, 12 );
            ugWV.DisplayLayout.Bands[0].Columns["PersNr"].Header.Caption                   = DBCode.DBGetText( 117, 7, 46 );
            ugWV.DisplayLayout.Bands[0].Columns["PersNr"].Hidden                           = m_bSalamander;
            ugWV.DisplayLayout.Bands[0].Columns["PersName"].Header.Caption                 = DBCode.DBGetText( 117, 7, 47 );
            ugWV.DisplayLayout.Bands[0].Columns["PersName"].Hidden                         = m_bSalamander;
            ugWV.DisplayLayout.Bands[0].Columns["FehlerText"].Header.Caption               = DBCode.DBGetText( 117, 7, 13 );
            ugWV.DisplayLayout.Bands[0].Columns["AnzahlBuchungen"].Header.Caption          = DBCode.DBGetText( 117, 7, 21 );
            ugWV.DisplayLayout.Bands[0].Columns["Gebucht"].Header.Caption                  = DBCode.DBGetText( 117, 7, 38 );
            ugWV.DisplayLayout.Bands[0].Columns["LiefName"].Header.Caption                 = AI_Lieferant.AttribTextHersteller;
            ugWV.DisplayLayout.Bands[0].Columns["LiefName"].Hidden                         = m_bSalamander;

            if ( !m_bSalamander )
            {
                ugWV.DisplayLayout.Bands[0].Columns["Datum"].SortIndicator = SortIndicator.Descending;
                ugWV.DisplayLayout.Bands[0].Columns["Zeit"].SortIndicator = SortIndicator.Descending;
            }

            //TAB Dokumente
            TabControl1.TabPages["tabDokumente"].Text                                      = DBCode.DBGetText( 117, 7, 25 );

            // The documents grid only gets two captions and no mode-dependent settings.
            ugDokumente.DisplayLayout.Bands[0].Columns["Datum"].Header.Caption             = DBCode.DBGetText( 117, 7, 10 );
            ugDokumente.DisplayLayout.Bands[0].Columns["Dateiname"].Header.Caption         = DBCode.DBGetText( 117, 7, 27 );

            //TAB Protokolle
            TabControl1.TabPages["tabProtokolle"].Text                                     = DBCode.DBGetText( 117, 7, 5 );

            ugProtokolle.DisplayLayout.Bands[0].Columns["Datum"].Header.Caption            = DBCode.DBGetText( 117, 7, 10 );
            ugProtokolle.DisplayLayout.Bands[0].Columns["Typ"].Header.Caption              = DBCode.DBGetText( 117, 7, 26 );
            // For both log grids the Datum sort direction flips with the flag: ascending when it
            // is set, descending when it is clear.
            if ( m_bSalamander )
            {
                ugProtokolle.DisplayLayout.Bands[0].Columns["Datum"].SortIndicator = SortIndicator.Ascending;
            }
            else
            {
                ugProtokolle.DisplayLayout.Bands[0].Columns["Datum"].SortIndicator = SortIndicator.Descending;
            }



            // The register-log tab reuses the Datum and Typ caption ids from the Protokolle grid
            // and only has its own tab text.
            TabControl1.TabPages["tabProtokolleKassen"].Text                                    = DBCode.DBGetText( 117, 7, 49 );

            ugProtokolleKassen.DisplayLayout.Bands[0].Columns["Datum"].Header.Caption           = DBCode.DBGetText( 117, 7, 10 );
            ugProtokolleKassen.DisplayLayout.Bands[0].Columns["Typ"].Header.Caption             = DBCode.DBGetText( 117, 7, 26 );
            if ( m_bSalamander )
            {
                ugProtokolleKassen.DisplayLayout.Bands[0].Columns["Datum"].SortIndicator        = SortIndicator.Ascending;
            }
            else
            {
                ugProtokolleKassen.DisplayLayout.Bands[0].Columns["Datum"].SortIndicator        = SortIndicator.Descending;
            }
        }

        /// <summary>
        /// Overload for the ID-collecting path: the shared loader is given true before listIDs and
        /// false after it, along with a new UltraDataSource that exists only for this call.
        /// </summary>
        private void ladeVerkaufRuecknahme( ref AI_WaitForm wait, AI_BackOfficeFilter BackOfficeFilter, out List<string> listIDs )
        {
            UltraDataSource udsVK = new UltraDataSource();
            // The local data source is passed by ref, but its contents are never read after the
            // call, so the results reach the caller only through listIDs.
            ladeVerkaufRuecknahme( ref wait, BackOfficeFilter, true, out listIDs, false, ref udsVK );
        }

        /// <summary>
        /// Overload for the data-source path: it fills the caller's UltraDataSource and swaps the
        /// two flags compared with the ID-collecting overload.
        /// </summary>
        private void ladeVerkaufRuecknahme( ref AI_WaitForm wait, AI_BackOfficeFilter BackOfficeFilter, ref UltraDataSource udsVK )
        {
            List<string> listIDs;
            // listIDs is only here to satisfy the out parameter; whatever the loader assigns to it
            // is discarded when this method returns.
            ladeVerkaufRuecknahme( ref wait, BackOfficeFilter, false, out listIDs, true, ref udsVK );
        }
        #endregion //private functions

        #region private events
        /// <summary>
        /// Runs when the sales grid's layout is initialized; it sets column behaviour that the
        /// caption pass does not cover.
        /// </summary>
        private void ugVK_InitializeLayout( object sender, InitializeLayoutEventArgs e )
        {
            // Datum sorting goes through the supplied comparer object rather than the grid's
            // default comparison of cell values.
            ugVK.DisplayLayout.Bands[0].Columns["Datum"].SortComparer = new AI_UltraGridCellSortComparerDatum();
            // The standard .NET N2 format shows Preis with two decimal places and group
            // separators, for example 1234.5 becomes 1,234.50 in an English culture.
            ugVK.DisplayLayout.Bands[0].Columns["Preis"].Format = "N2";
        }

        /// <summary>
        /// Gives the Wareneingang grid the same Datum comparer as the sales grid, so date sorting
        /// behaves the same on both tabs.
        /// </summary>
        private void ugWE_InitializeLayout( object sender, InitializeLayoutEventArgs e )
        {
            ugWE.DisplayLayout.Bands[0].Columns["Datum"].SortComparer = new AI_UltraGridCellSortComparerDatum();
        }

        /// <summary>
        /// Gives the Warenverschiebung grid the same Datum comparer; the documents and log grids
        /// get none here.
        /// </summary>
        private void ugWV_InitializeLayout( object sender, InitializeLayoutEventArgs e )
        {
            ugWV.DisplayLayout.Bands[0].Columns["Datum"].SortComparer = new AI_UltraGridCellSortComparerDatum();
        }
        #endregion //private events
    }
}
