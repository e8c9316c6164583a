/*
 * Builds a two-level in-memory DataSet of records grouped by a "Von Filiale"/"An Filiale" pair,
 * and deletes selected records from both an UltraGrid and a database file. makeDataSet creates the
 * DataSet on first use: a parent table of per-pair totals and a child table of single records,
 * joined on both branch columns. Later calls to makeDataSet, and calls to refreshDataSetTables,
 * empty the tables instead of rebuilding them. loescheDaten walks grid rows recursively, deleting
 * selected leaf records and then either shrinking each parent's totals or deleting the parent once
 * it has no child rows left. Disposal releases only the settings object, guarded by a flag so it
 * happens once.
 */
using System;
using System.Data;

using System.Windows.Forms;

using TaldeVik;

using Infragistics.Win.UltraWinGrid;
using MiroRo.Misc;

namespace LanlaZo.Umlagern
{
    public partial class PPCUmlager:IDisposable
    {
        /// <summary>
        /// Band keys and column names used both to build the DataSet schema and to look up grid
        /// cells in loescheDaten; changing one string changes the table column and the cell lookup
        /// together.
        /// </summary>
        public string m_rfBandKeyFilialen;
        public string m_rfBandKeyAufnahmen;
        public string m_rfColVonFiliale;
        public string m_rfColAnFiliale;
        public string m_rfColGrInd;
        public string m_rfColMenge;
        public string m_rfColGebucht;
        public string m_rfColDatum;
        public string m_rfColZeit;
        public string m_rfColRecNo;
        /// <summary>
        /// Name of the selection cell read and written by loescheDaten on every row level;
        /// makeDataSet adds no column under this name to either table.
        /// </summary>
        public static string s_rfColAuswahl = "Auswahl";
        public string m_rfColAuswahl;
        public string m_rfColArtikel;
        public string m_rfColGroesse;
        public string m_rfColAnzAufnahmen;
        public string m_rfColCheckedAufnahmen;

        private static string s_rfStrFileDir;
        protected bool m_bDisposed;

        /// <summary>
        /// The DataSet and both tables stay null until makeDataSet runs; setReadOnly and
        /// refreshDataSetTables dereference the tables without a null check, so they rely on
        /// makeDataSet having built them first.
        /// </summary>
        private System.Data.DataSet m_rfDataSet;
        private System.Data.DataTable m_rfTableFilialen;
        private System.Data.DataTable m_rfTableAufnahme;
        /// <summary>
        /// Created here and released only by DisposeNetzwerkServer, which also nulls it so it is
        /// disposed at most once.
        /// </summary>
        private MiroRo.Misc.AI_Einstellungen m_rfEinstellungen;
        //..............................................................................
        //..............................................................................
        public PPCUmlager ( )
        {
            m_bDisposed = false;
            m_rfDataSet = null;
            m_rfTableFilialen = null;
            m_rfTableAufnahme = null;

            m_rfBandKeyFilialen = "Filialen";
            m_rfBandKeyAufnahmen = "Aufnahme";
            m_rfColVonFiliale = "Von Filiale";
            m_rfColAnFiliale = "An Filiale";

            m_rfColMenge = "Menge";
            m_rfColGebucht = "Gebucht";
            m_rfColDatum = "Aufnahmedatum";
            m_rfColZeit = "Aufnahmezeit";
            m_rfColRecNo = "RecNo";

            m_rfColArtikel = "Artikel";
            m_rfColGroesse = "Größe";
            m_rfColGrInd = "GrInd";

            m_rfColAnzAufnahmen = "AnzAufnahmen";
            m_rfColCheckedAufnahmen = "CheckedAufnahmen";

            m_rfEinstellungen = new MiroRo.Misc.AI_Einstellungen();
            
        }//PPCUmlager ( )

        
        //..............................................................................
        //..............................................................................
        unsafe private bool loescheDaten(object rfUmlagerMain, DBDatei PPCINV_DATEI,
            int *lAnzChecked, int *lAnzAktion,
            UltraGridRow rfRow)
        {
            // Returns true only when rfRow itself was deleted from the grid. Both counters are
            // passed by pointer, so every recursion level increments the same two ints:
            // *lAnzChecked counts selected leaf rows, *lAnzAktion counts leaf rows actually
            // deleted.
            UltraGridRow rfRow1;
            bool bRet = false;
            // A row with child bands is treated as an inner row whose totals must be adjusted; a
            // row without them is a leaf that maps to one file record.
            if (rfRow.ChildBands != null)
            {
                int iMengeAll_Child = 0;
                int iGebuchtAll_Child = 0;
                int iAnzChildren_all = 0;
                int iAnzChecked_all = 0;
                int k, i;
                bool bDelete = true;

                // An inner row whose selection is explicitly false is skipped with its whole
                // subtree and returns false; a null selection still lets the children be
                // processed.
                if (rfRow.Cells[s_rfColAuswahl].Value != null)
                {
                    bool bAuswahl = Convert.ToBoolean(rfRow.Cells[s_rfColAuswahl].Value);

                    if (bAuswahl != true)
                    {
                        return false;
                    }
                }


                
                for (k = 0; k < rfRow.ChildBands.Count; k++)
                {
                    UltraGridChildBand rfBand = rfRow.ChildBands[k];
                    
                    for (i = 0; i < rfBand.Rows.Count; i++)
                    {
                        rfRow1 = rfBand.Rows[i];
                        // Read before the recursive call so the value can be compared with what
                        // the call leaves in the cell.
                        int iMenge = Convert.ToInt32(rfRow1.Cells[m_rfColMenge].Value);
                        int iGebucht;
                        int iAnzChildren = 0;
                        int iAnzChecked = 0;

                        // An inner child carries its own totals in its cells: booked quantity,
                        // record count and checked count.
                        if (rfRow1.ChildBands != null )
                        {
                            iGebucht = Convert.ToInt32(rfRow1.Cells[m_rfColGebucht].Value);
                            iAnzChildren = Convert.ToInt32(rfRow1.Cells[m_rfColAnzAufnahmen].Value);
                            iAnzChecked = Convert.ToInt32(rfRow1.Cells[m_rfColCheckedAufnahmen].Value);
                        }
                        else
                        {
                            // In a leaf the Gebucht column is a string. Null or blank counts as 0
                            // booked; any other text counts the whole Menge as booked, e.g. Menge
                            // 5 with a non-blank Gebucht gives 5.
                            if (rfRow1.Cells[m_rfColGebucht].Value == null)
                            {
                                iGebucht = 0;
                            }
                            else
                            {
                                string s = Convert.ToString(rfRow1.Cells[m_rfColGebucht].Value);
                                s = s.Trim();
                                if (s.Length == 0)
                                {
                                    iGebucht = 0;
                                }
                                else
                                {
                                    iGebucht = iMenge;
                                }
                            }
                        }
                        // A true result means rfRow1 was deleted from the band, which moves the
                        // next row into index i; the i-- keeps the loop from skipping that row.
                        if (loescheDaten(rfUmlagerMain, PPCINV_DATEI,
                            lAnzChecked, lAnzAktion,
                            rfRow1) == true)
                        {
                            // lösche ich das gesamte Child
                            // alle Aufnahmen wurden geprüft, damit habe ich auch alle Index-Zeilen gelegt
                            // entferne ich einfach die Zeile aus dem Band
                            // hab ich die Werte schon aufaddiert, falsch da ich sie mit der Zeile lösche
                            // ich veringere nur die Ebene und entferne die Indexzeilen
                            i--;
                            // The deleted child removes all of its amounts, so the values read
                            // before the call are added in full to what this row must lose. A
                            // deleted leaf counts as one record and one checked record.
                            iMengeAll_Child = iMenge + iMengeAll_Child;
                            iGebuchtAll_Child = iGebucht + iGebuchtAll_Child;

                            if (rfRow1.ChildBands != null)
                            {
                                iAnzChildren_all = iAnzChildren + iAnzChildren_all;
                                iAnzChecked_all = iAnzChecked + iAnzChecked_all;
                            }
                            else
                            {
                                iAnzChildren_all++;
                                iAnzChecked_all++;
                            }
                        }
                        else
                        {
                            // Menge wird mit loescheDaten(von unten) aufgerufen auf 0 gesetzt
                            // hier ziehe sie ein weiteres mal ab
                            if (rfRow1.ChildBands != null)
                            {
                                // The recursive call has already lowered the child's own cells.
                                // The old value minus the new value is what was removed below,
                                // e.g. Menge 10 before and 7 after adds 3. A child skipped because
                                // it was not selected still has its old values, so it adds 0.
                                iMengeAll_Child = iMenge - Convert.ToInt32(rfRow1.Cells[m_rfColMenge].Value) +
                                    iMengeAll_Child;
                                iGebuchtAll_Child = iGebucht - Convert.ToInt32(rfRow1.Cells[m_rfColGebucht].Value) 
                                    + iGebuchtAll_Child;
                                iAnzChildren_all = iAnzChildren - Convert.ToInt32(rfRow1.Cells[m_rfColAnzAufnahmen].Value) 
                                    + iAnzChildren_all;
                                iAnzChecked_all = iAnzChecked - Convert.ToInt32(rfRow1.Cells[m_rfColCheckedAufnahmen].Value)
                                    + iAnzChecked_all;
                            }
                        }
                    }//loop rfBand.Rows
                    // Any band still holding rows after the loop keeps this row; the row is
                    // deleted only when every band is empty, or when it has no bands at all.
                    if (rfBand.Rows.Count > 0)
                    {
                        bDelete = false;
                    }
                }
                // jetzt überarbeite ich Menge, Anz-Aufnahmen usw.
                System.Windows.Forms.Application.DoEvents();
                // No adjustment is needed when the row is deleted, because its cells go with it;
                // returning true makes the caller add this row's full amounts.
                if (bDelete == true)
                {
                    rfRow.Delete(false);
                    return true;
                }
                else
                {
                    // Subtracts the accumulated amounts of deleted descendants from this row's
                    // totals, e.g. Menge 12 with 5 removed below becomes 7.
                    int t =  Convert.ToInt32(rfRow.Cells[m_rfColMenge].Value);
                    rfRow.Cells[m_rfColMenge].Value = t - iMengeAll_Child;
                    int u = Convert.ToInt32(rfRow.Cells[m_rfColGebucht].Value);
                    rfRow.Cells[m_rfColGebucht].Value = u - iGebuchtAll_Child;
                    int TempA = Convert.ToInt32(rfRow.Cells[m_rfColAnzAufnahmen].Value);
                    int TempB = TempA - iAnzChildren_all;
                    rfRow.Cells[m_rfColAnzAufnahmen].Value = TempB;
                    int TempC = Convert.ToInt32(rfRow.Cells[m_rfColCheckedAufnahmen].Value);
                    int TempD = TempC - iAnzChecked_all;
                    rfRow.Cells[m_rfColCheckedAufnahmen].Value = TempD;
                    // letztlich noch dem Auswahl-Flag den richtigen Status geben
                    if (TempD == 0)
                    {
                        rfRow.Cells[s_rfColAuswahl].Value = 0;
                    }
                    else
                    {
                        // Example: 5 records with 3 checked; deleting 2 checked ones leaves 3
                        // records and 1 checked, so the flag becomes 0. It becomes 1 only when
                        // every remaining record is checked. The flag is written as an int here,
                        // while leaf rows read it as bool.
                        rfRow.Cells[s_rfColAuswahl].Value =
                            (TempD == TempB)	// alle sind markiert
                                ? 1
                                : 0;
                    }
                }

            }//rfRow.ChildBands != null
            else
            {
                // index-Datei. Die letzte Stufe, keine weitere Alternative
                // nachfragen ob der Datensatz wirklich gelöscht werden soll
                // wenn Auswahl == true;
                bRet = false;
                // A null selection on a leaf counts as not selected; no counter is touched and the
                // row stays.
                bool bAuswahl = (rfRow.Cells[s_rfColAuswahl].Value != null)
                    ? 	(bool) rfRow.Cells[s_rfColAuswahl].Value
                    : false;

                if (bAuswahl == true)
                {
                    int iRecNo;
                    (*lAnzChecked)++;
                    // fahre direkt auf die Adresse der Index-Datei
                    iRecNo = (int) ((System.Data.DataRowView)(rfRow.ListObject)).Row[m_rfColRecNo];
                    // springe in die Datei und lösche sie da
                    if (iRecNo != 0)
                    {
                        // A record number of 0 skips the file access; the leaf is then counted as
                        // checked but is not deleted. The grid row is deleted only when Module1.sq
                        // returns 0, Module1.ss returns non-zero and Module1.st returns 0, and
                        // only then does *lAnzAktion rise.
                        if (Module1.sq(PPCINV_DATEI, iRecNo) == 0)
                        {
                            if (Module1.ss(PPCINV_DATEI) != 0)
                            {
                                if (Module1.st(PPCINV_DATEI) == 0)
                                {
                                    rfRow.Delete(false);
                                    bRet = true;
                                    (*lAnzAktion)++;
                                }
                                // Called whenever ss returned non-zero, including when st failed
                                // and the grid row was kept.
                                Module1.d4unlock(PPCINV_DATEI);
                            }
                        }
                    }// die Änderungen an den Tabellen vornehmen
                }
            }
            // For a leaf this is true only after a successful delete; inner rows that reach this
            // point were adjusted, not deleted, so they return false.
            return (bRet);
        }//loescheDaten()

        //..............................................................................
        //..............................................................................
        public DataSet makeDataSet ( )
        {
            // The first call builds the schema. Any later call keeps the same DataSet object and
            // only empties it through refreshDataSetTables, so callers holding the reference see
            // the cleared tables.
            if (m_rfDataSet == null)
            {
                m_rfDataSet = new DataSet("Verschiebepuffer");
                m_rfTableFilialen = m_rfDataSet.Tables.Add(m_rfBandKeyFilialen);
                m_rfTableAufnahme = m_rfDataSet.Tables.Add(m_rfBandKeyAufnahmen);

                DataColumn rfColExpResult;

                // Parent columns: the branch pair plus per-pair totals; Gebucht here is an Int32
                // sum, unlike the string Gebucht in the child table.
                DataColumn rfColumn = m_rfTableFilialen.Columns.Add(m_rfColVonFiliale, System.Type.GetType("System.String"));
                rfColExpResult = m_rfTableFilialen.Columns.Add(m_rfColAnFiliale, System.Type.GetType("System.String"));
                m_rfTableFilialen.Columns.Add(m_rfColAnzAufnahmen, System.Type.GetType("System.Int32"));
                m_rfTableFilialen.Columns.Add(m_rfColCheckedAufnahmen, System.Type.GetType("System.Int32"));
                m_rfTableFilialen.Columns.Add(m_rfColMenge, System.Type.GetType("System.Int32"));
                m_rfTableFilialen.Columns.Add(m_rfColGebucht, System.Type.GetType("System.Int32"));

                // The child's branch columns are kept as references because the relation joins on
                // this pair.
                DataColumn rfColumn1 = m_rfTableAufnahme.Columns.Add(m_rfColVonFiliale, System.Type.GetType("System.String"));
                DataColumn rfColumn2 = m_rfTableAufnahme.Columns.Add(m_rfColAnFiliale, System.Type.GetType("System.String"));
                m_rfTableAufnahme.Columns.Add(m_rfColArtikel, System.Type.GetType("System.String"));
                m_rfTableAufnahme.Columns.Add(m_rfColGroesse, System.Type.GetType("System.String"));
                m_rfTableAufnahme.Columns.Add(m_rfColGrInd, System.Type.GetType("System.String"));
                m_rfTableAufnahme.Columns.Add(m_rfColMenge, System.Type.GetType("System.Int32"));
                m_rfTableAufnahme.Columns.Add(m_rfColDatum, System.Type.GetType("System.String"));
                m_rfTableAufnahme.Columns.Add(m_rfColZeit, System.Type.GetType("System.String"));
                m_rfTableAufnahme.Columns.Add(m_rfColGebucht, System.Type.GetType("System.String"));
                
                m_rfTableAufnahme.Columns.Add(m_rfColRecNo, System.Type.GetType("System.Int32"));

                DataColumn[] rfColParent = { rfColumn, rfColExpResult };
                DataColumn[] rfColChild = { rfColumn1, rfColumn2 };

                // The relation uses both branch columns as a composite key. With the default
                // constraints, each parent pair must be unique, and every child row needs a parent
                // row with the same pair. The relation is named with the Aufnahme band key, the
                // same string used for the child band.
                m_rfDataSet.Relations.Add(m_rfBandKeyAufnahmen, rfColParent, rfColChild);

                // Default: nur Read - Only
                setReadOnly(true);


            }//if

            else
            {
                // es existiert was ... vielleicht ist es ja noch gefüllt
                refreshDataSetTables();
            }

            return (m_rfDataSet);
        }//makeDataSet ( )

        //..................................................................................
        //..................................................................................
        public DataSet refreshDataSetTables()
        {
            // With no DataSet yet, this builds one. makeDataSet only calls back here when the
            // DataSet exists, so the two methods cannot recurse endlessly.
            if ( m_rfDataSet == null)
            {
                return(makeDataSet());
            }

            // Columns are unlocked for the clear and locked again afterwards, so the tables end in
            // the same read-only state that makeDataSet leaves them in.
            setReadOnly(false);
            // The child table is cleared before the parent so no child row is left without its
            // parent while the relation's constraints apply.
            m_rfTableAufnahme.Clear();
            m_rfTableFilialen.Clear();

            setReadOnly(true);

              return(m_rfDataSet);
        }//refreshDataSetTables()

        //..................................................................................
        //..................................................................................
        public DataSet getDataSet()
        {
            // Unlike makeDataSet, this returns an existing DataSet untouched, without clearing its
            // rows.
            DataSet rfRet = m_rfDataSet;

            if (rfRet == null)
            {
                rfRet = makeDataSet();
            }

            return( rfRet);
        }//getDataSet ( )

        //..................................................................................
        //..................................................................................
        private void setReadOnly(bool bReadOnly)
        {
            //..................................................................................
            int i;
            // Applies one flag to every column of both tables, so it must run only after
            // makeDataSet has created them.
            for (i = 0; i < m_rfTableFilialen.Columns.Count; i++)
            {
                m_rfTableFilialen.Columns[i].ReadOnly = bReadOnly;
            }

            //..................................................................................
            for (i = 0; i < m_rfTableAufnahme.Columns.Count; i++)
            {
                m_rfTableAufnahme.Columns[i].ReadOnly = bReadOnly;
            }


            // The checked-count column of the parent table stays writable even when everything
            // else is locked, so it can be updated while the buffer is read-only.
            if (m_rfTableFilialen.Columns[m_rfColCheckedAufnahmen].ReadOnly == true)
            {
                m_rfTableFilialen.Columns[m_rfColCheckedAufnahmen].ReadOnly = false;
            }


        }//setReadOnly()

        //..................................................................................
        //..................................................................................
        // Eigener destruktor, da nur Managed Objekte verwendet werden

        /// <summary>
        /// Implementation of IDisposable
        /// </summary>
        /// <param name="disposing"></param>
        protected virtual void Dispose(bool disposing)
        {
            // Both branches end in DisposeNetzwerkServer: the true branch goes through dispose,
            // the false branch calls c_dispose directly.
            if (disposing)
            {
                // free other state (managed objects)
                dispose();
            }
            else
            {
                // free your own state (unmanaged objects)
                c_dispose ( );
            }
        }//Dispose()

        //..................................................................................
        //..................................................................................
        // IDisposable
        public void Dispose()
        {
            // Suppressing finalization after the explicit cleanup keeps the garbage collector from
            // running a finalizer for this object later.
            Dispose(true);
            // Unterdrücken des Aufrufs des Finalisierers für dieses Objekt
            GC.SuppressFinalize(this);

        }//Dispose ( )
        //..................................................................................
        //..................................................................................
        private void dispose ( )
        {
            c_dispose ( );
        }

        //..................................................................................
        //..................................................................................
        private void c_dispose ( ) 
	    {
		    DisposeNetzwerkServer ( );
        }//c_dispose()

        //..................................................................................
        //..................................................................................
        private void DisposeNetzwerkServer ( )
	    {
            // The flag makes repeated Dispose calls do nothing after the first one.
            if ( !m_bDisposed ) 
            {
                if ( m_rfEinstellungen != null ) 
                {
                    m_rfEinstellungen.Dispose();
                    m_rfEinstellungen = null;
                    
                }
                // Beachten: dispose von der Datenbank-Verbindung nicht vorzeitig aufrufen,
                // da wir die Top-Level Datei benutzen, die woanders wieder geschlossen wird.
                // sonst korrupt !

                m_bDisposed = true;
            
            }
	    }//DisposeNetzwerkServer ( )
        //..................................................................................
        //..................................................................................

    }//class PPCUmlager

}
