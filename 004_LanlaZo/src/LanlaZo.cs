/*
 * Copies a fixed list of .dat and .idx files into a target directory while advancing a progress
 * bar, and holds inventory count data in memory as a three-table DataSet linked by key relations.
 * DatenExport keeps each source path in its own field, and kopiereDateien starts copying only when
 * all of them are set; any copy error is shown in a message box. PPCInventur builds its DataSet
 * through makeDataSet or lazily through getDataSet and empties it through refreshDataSetTables.
 * Between changes it keeps the columns read-only. It also checks whether a count record may be
 * taken for a branch and article, caching the inventory's filter and per-branch data after first
 * use.
 */
namespace LanlaZo {
	using System;
	using System.IO;
	using System.Windows.Forms;
	using System.ComponentModel;
	using TaldeVik;
	using System.Runtime.InteropServices;
	using System.Runtime.Remoting;
	using System.Resources;

  public partial class DatenExport
  : IDisposable
  {
    private MiroRo.Misc.AI_Einstellungen m_rfEinstellungen = new MiroRo.Misc.AI_Einstellungen();

    /// <summary>
    /// Full source paths for kopiereDateien, one field per target file, from m_refstrArtikelDAT
    /// through m_refstrBestand2IDX; null means not yet set. The three m_refstrVerkauf fields are
    /// not read by kopiereDateien.
    /// </summary>
    private string m_refstrArtikelDAT = null;
    private string m_refstrIartnr1IDX = null;
    private string m_refstrIartnr2IDX = null;
    private string m_refstrArtikel1IDX = null;
    private string m_refstrArtikel2IDX = null;
    private string m_refstrFabartnr1IDX = null;
    private string m_refstrFabartnr2IDX = null;
    private string m_refstrKatnr1IDX = null;
    private string m_refstrKatnr2IDX = null;
    private string m_refstrLiefererDAT = null;
    private string m_refstrLieferer1IDX = null;
    private string m_refstrLieferer2IDX = null;
    private string m_refstrGroessenDAT = null;
    private string m_refstrGroess1NTX = null;
    private string m_refstrGroess2NTX = null;
    private string m_refstrPreisgrpDAT = null;
    private string m_refstrPreisg1IDX = null;
    private string m_refstrPreisg2IDX = null;
    private string m_refstrFilialenDAT = null;
    private string m_refstrEan_codeDAT = null;
    private string m_refstrBestandDAT = null;
    private string m_refstrBestand1IDX = null;
    private string m_refstrBestand2IDX = null;
    private string m_refstrVerkaufDAT = null;
    private string m_refstrVerkauf1IDX = null;
    private string m_refstrVerkauf2IDX = null;

    public DatenExport()
    {
    }

    private void destruct(){}

    /// <summary>
    /// Copies each source file into rfStrDir under a fixed device name, overwriting existing files.
    /// Returns false without touching the UI when any of the copied paths is null.
    /// </summary>
    [return: MarshalAs (UnmanagedType.U1)]
    public bool kopiereDateien(object rfPPCMain, string rfStrDir)
    {
      // All 23 paths that are copied below must be non-null, so a partly configured instance
      // copies nothing. It also shows no message, and the caller only sees false.
      if ( (m_refstrArtikelDAT != null)
        && (m_refstrIartnr1IDX != null)
        && (m_refstrIartnr2IDX != null)
        && (m_refstrArtikel1IDX != null)
        && (m_refstrArtikel2IDX != null)
        && (m_refstrFabartnr1IDX != null)
        && (m_refstrFabartnr2IDX != null)
        && (m_refstrKatnr1IDX != null)
        && (m_refstrKatnr2IDX != null)
        && (m_refstrLiefererDAT != null)
        && (m_refstrLieferer1IDX != null)
        && (m_refstrLieferer2IDX != null)
        && (m_refstrGroessenDAT != null)
        && (m_refstrGroess1NTX != null)
        && (m_refstrGroess2NTX != null)
        && (m_refstrPreisgrpDAT != null) && (m_refstrPreisg1IDX != null) && (m_refstrPreisg2IDX != null)
        && (m_refstrFilialenDAT != null) && (m_refstrEan_codeDAT != null)
        && (m_refstrBestandDAT != null) && (m_refstrBestand1IDX != null) && (m_refstrBestand2IDX != null)
         )
      {
        string strFileName = null;
        
        try
        {
          // The wait cursor is set before the first copy so it covers the whole run, including the
          // time spent before an exception lands in the catch.
          Cursor.Current = Cursors.WaitCursor;
          // rfPPCMain must be a LanlaZoMainForm. Anything else throws InvalidCastException,
          // which the catch below reports.
          LanlaZoMainForm rfMainForm = (LanlaZoMainForm) rfPPCMain;

          // The bar runs 0..1000 and starts at 1 with step 1. Each PerformStep adds one, so after
          // the first step Value is 2, and after all 24 steps in this method it is 25.
          rfMainForm.ProgressBar.Minimum = 0;
          rfMainForm.ProgressBar.Maximum = 1000;
          rfMainForm.ProgressBar.Value = 1;
          rfMainForm.ProgressBar.Step = 1;
                
          // Each step is preceded by this wrap check: once Value has reached Maximum it drops to
          // 0, so PerformStep never runs against a full bar.
          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          // The target name is fixed per field and built by joining rfStrDir and a backslash, so
          // it does not depend on the source file's name.
          strFileName = rfStrDir + @"\" + "artikel.dat";
          // Overwrite is true, so an existing target is replaced. A missing source or directory
          // throws and ends the run, and files already copied stay in place.
          System.IO.File.Copy(m_refstrArtikelDAT, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "iartnr1.idx";
          System.IO.File.Copy(m_refstrIartnr1IDX, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "iartnr2.idx";
          System.IO.File.Copy(m_refstrIartnr2IDX, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "artikel1.idx";
          System.IO.File.Copy(m_refstrArtikel1IDX, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "artikel2.idx";
          System.IO.File.Copy(m_refstrArtikel2IDX, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "fabart1.idx";
          System.IO.File.Copy(m_refstrFabartnr1IDX, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "fabart2.idx";
          System.IO.File.Copy(m_refstrFabartnr2IDX, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "katnr1.idx";
          System.IO.File.Copy(m_refstrKatnr1IDX, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "katnr2.idx";
          System.IO.File.Copy(m_refstrKatnr2IDX, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "lieferer.dat";
          System.IO.File.Copy(m_refstrLiefererDAT, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "liefer1.idx";
          System.IO.File.Copy(m_refstrLieferer1IDX, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "liefer2.idx";
          System.IO.File.Copy(m_refstrLieferer2IDX, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "groessen.dat";
          System.IO.File.Copy(m_refstrGroessenDAT, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "groess1.idx";
          // The groess targets take their source from the NTX fields, although the target files
          // end in .idx.
          System.IO.File.Copy(m_refstrGroess1NTX, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "groess2.idx";
          System.IO.File.Copy(m_refstrGroess2NTX, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "groess2.idx";
          System.IO.File.Copy(m_refstrGroess2NTX, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "preisgrp.dat";
          System.IO.File.Copy(m_refstrPreisgrpDAT, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "preisg1.idx";
          System.IO.File.Copy(m_refstrPreisg1IDX, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "preisg2.idx";
          System.IO.File.Copy(m_refstrPreisg2IDX, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "filialen.dat";
          System.IO.File.Copy(m_refstrFilialenDAT, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "ean_code.dat";
          System.IO.File.Copy(m_refstrEan_codeDAT, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "bestand.dat";
          System.IO.File.Copy(m_refstrBestandDAT, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "bestand1.idx";
          System.IO.File.Copy(m_refstrBestand1IDX, strFileName, true);

          if (rfMainForm.ProgressBar.Value >= rfMainForm.ProgressBar.Maximum)
          {
            rfMainForm.ProgressBar.Value = 0;
          }

          rfMainForm.ProgressBar.PerformStep();
          strFileName = rfStrDir + @"\" + "bestand2.idx";
          // Copies run strictly in this order, so after a failure the files up to the failing one
          // exist in rfStrDir and the rest still hold their previous contents, if any.
          System.IO.File.Copy(m_refstrBestand2IDX, strFileName, true);
        }
        catch (Exception rfException)
        {
          // Any exception from the cast, the progress bar or a copy ends up here. Its message is
          // shown with a stop icon and the method reports failure.
          MessageBox.Show(rfException.Message, "Schwerer Fehler", MessageBoxButtons.OK, MessageBoxIcon.Hand);
          return false;
        }

        // Reached only when every copy finished without throwing.
        return true;
      }

      return false;
    }

    [return: MarshalAs (UnmanagedType.U1)]
    public bool loescheDateien()
    {
      // Does no work and always reports success.
      return true;
    }

    [return: MarshalAs (UnmanagedType.U1)]
    public bool erzeugeUpdates(object rfPPCMain)
    {
      // Forwards with a null second argument to the two-argument overload.
      return erzeugeUpdates(rfPPCMain, null);
    }

    protected virtual void Dispose([MarshalAs (UnmanagedType.U1)] bool bDisposing)
    {
    }

    public void Dispose()
    {
      // Dispose(true) does nothing for this class, so both Dispose paths leave the fields
      // unchanged.
      this.Dispose(true);
      GC.SuppressFinalize(this);
    }
  }
}

namespace LanlaZo.Inventur
{
  using System;
  using System.Data;
  using System.Windows.Forms;
  using System.Runtime.InteropServices;
  using TaldeVik;
  using MiroRo.Inventur;

  public partial class PPCInventur
  : IDisposable
  {
    /// <summary>
    /// Public state set by callers: m_rfInventur is the source for pruefeAufnahme, and m_Filter is
    /// filled lazily from it there and disposed in releaseResources.
    /// </summary>
    public bool m_bWInv = false;
    public AI_Inventur m_rfInventur = null;
    public MiroRo.Filter.AI_FilterXt m_Filter = null;

    /// <summary>
    /// Guards releaseResources so that repeated Dispose calls release the settings and filter only
    /// once.
    /// </summary>
    protected bool m_bDisposed = false;

    /// <summary>
    /// The DataSet and its tables and key columns exist only after makeDataSet; until then the
    /// getTable methods return null.
    /// </summary>
    private DataSet m_rfDataSet = null;
    private DataTable m_rfTableFilialen = null;
    private DataTable m_rfTableRegale = null;
    private DataTable m_rfTableAufnahme = null;
    private DataColumn m_pkColFilialenFiliale = null;
    private DataColumn m_pkColRegaleFiliale = null;
    private DataColumn m_pkColRegaleRegale = null;
    private DataColumn m_pkColAufnahmeFiliale = null;
    private DataColumn m_pkColAufnahmeRegale = null;

    /// <summary>
    /// These names serve both as table names and as relation names. The Regale and Aufnahme tables
    /// share their names with the relations that point to them.
    /// </summary>
    public string m_rfBandKeyFilialen = "Filialen";
    public string m_rfBandKeyRegale = "FilialenRegal";
    public string m_rfBandKeyAufnahmen = "RegaleAufnahme";

    /// <summary>
    /// Column names are read when makeDataSet runs, so changing one of these strings afterwards
    /// does not rename an existing column but makes lookups by the new name fail.
    /// </summary>
    public string m_rfColFiliale = "Filiale";
    public string m_rfColRegal = "Regal";
    public string m_rfColMenge = "Menge";
    public string m_rfColGebucht = "Gebucht";
    public string m_rfColDatum = "Aufnahmedatum";
    public string m_rfColZeit = "Aufnahmezeit";
    public string m_rfColPersonal = "Personal";
    public string m_rfColRecNo = "RecNo";
    public string m_rfColArtikel = "Artikel";
    public string m_rfColFabArtNr = "FabArtNr";
    public string m_rfColGroesse = "Größe";
    public string m_rfColGrPos = "GrPos";
    public string m_rfColInventurID = "InventurID";
    public string m_rfColInventurTxt = "Inventur";
    public string m_rfColAnzAufnahmen = "AnzAufnahmen";
    public string m_rfColCheckedAufnahmen = "CheckedAufnahmen";

    /// <summary>
    /// Static fields are shared by every PPCInventur instance; s_ArtikelBestand in particular is
    /// replaced only through newArtikelBestand.
    /// </summary>
    private static string s_rfStrFileDir = null;
    private static string s_rfStrTextDurchsuche = null;
    private static System.Collections.SortedList s_ArtikelBestand = null;
    private string m_rfStrNichtZugeordnet = null;
    public static string s_rfColAuswahl = "Auswahl";
    public static string s_rfColZaehl = "Zaehl";
    /// <summary>
    /// Filled from the inventory on the first full pruefeAufnahme check and then reused, keyed by
    /// the branch string as passed in.
    /// </summary>
    private System.Collections.SortedList m_listFilSichDat = null;
    private MiroRo.Misc.AI_Einstellungen m_rfEinstellungen = new MiroRo.Misc.AI_Einstellungen();

    public PPCInventur()
    {
      // The text is fetched once per process and then reused by later instances.
      if (s_rfStrTextDurchsuche == null) {
        s_rfStrTextDurchsuche = TaldeVik.DBCode.DBGetText(896);
      }
    }

    private void destruct(){releaseResources();}

    /// <summary>
    /// Both Dispose paths end here. Nulling the references after Dispose keeps a second pass from
    /// touching disposed objects even without the flag.
    /// </summary>
    private void releaseResources()
    {
      if (!m_bDisposed)
      {
        if (m_rfEinstellungen != null) {
          m_rfEinstellungen.Dispose();
          m_rfEinstellungen = null;
        }
        if (m_Filter != null) {
          m_Filter.Dispose();
          m_Filter = null;
        }
        m_bDisposed = true;
      }
    }

    /// <summary>
    /// Any existing DataSet is disposed and a new one is built from scratch, so earlier rows and
    /// references to the old tables are no longer valid after this call.
    /// </summary>
    public DataSet makeDataSet()
    {
      if (m_rfDataSet != null) {
        m_rfDataSet.Dispose();
        m_rfDataSet = null;
      }

      if (m_rfDataSet == null)
      {
        m_rfDataSet = new DataSet("Inventurpuffer");
        // Case-sensitive comparison means keys such as "A1" and "a1" count as different shelves
        // and do not collide on the primary keys.
        m_rfDataSet.CaseSensitive = true;

        // Tables are added parent first, because the relations further down need both parent and
        // child columns to exist.
        m_rfTableFilialen = m_rfDataSet.Tables.Add(m_rfBandKeyFilialen);
        m_rfTableRegale = m_rfDataSet.Tables.Add(m_rfBandKeyRegale);
        m_rfTableAufnahme = m_rfDataSet.Tables.Add(m_rfBandKeyAufnahmen);

        // Filialen is keyed by Filiale alone, so each branch can appear only once; Menge and
        // Gebucht are integer totals here.
        m_rfTableFilialen.Columns.Add(m_rfColAnzAufnahmen, System.Type.GetType("System.Int32"));
        m_rfTableFilialen.Columns.Add(m_rfColCheckedAufnahmen, System.Type.GetType("System.Int32"));
        m_pkColFilialenFiliale = m_rfTableFilialen.Columns.Add(m_rfColFiliale, System.Type.GetType("System.String"));
        m_rfTableFilialen.PrimaryKey = new DataColumn[1]{m_pkColFilialenFiliale};
        m_rfTableFilialen.Columns.Add(m_rfColMenge, System.Type.GetType("System.Int32"));
        m_rfTableFilialen.Columns.Add(m_rfColGebucht, System.Type.GetType("System.Int32"));

        m_rfTableRegale.Columns.Add(m_rfColAnzAufnahmen, System.Type.GetType("System.Int32"));
        m_rfTableRegale.Columns.Add(m_rfColCheckedAufnahmen, System.Type.GetType("System.Int32"));
        m_pkColRegaleFiliale = m_rfTableRegale.Columns.Add(m_rfColFiliale, System.Type.GetType("System.String"));
        m_pkColRegaleRegale = m_rfTableRegale.Columns.Add(m_rfColRegal, System.Type.GetType("System.String"));
        // Regale uses the pair Filiale plus Regal as key, so the same shelf name may occur in
        // different branches but only once per branch.
        m_rfTableRegale.PrimaryKey = new DataColumn[2]{m_pkColRegaleFiliale, m_pkColRegaleRegale};
        m_rfTableRegale.Columns.Add(m_rfColMenge, System.Type.GetType("System.Int32"));
        m_rfTableRegale.Columns.Add(m_rfColGebucht, System.Type.GetType("System.Int32"));

        // Aufnahme has no primary key, so any number of count records may share a branch and
        // shelf. Gebucht is a string in this table, unlike the integer column of the same name in
        // the two parent tables.
        m_pkColAufnahmeFiliale = m_rfTableAufnahme.Columns.Add(m_rfColFiliale, System.Type.GetType("System.String"));
        m_pkColAufnahmeRegale  = m_rfTableAufnahme.Columns.Add(m_rfColRegal, System.Type.GetType("System.String"));
        m_rfTableAufnahme.Columns.Add(m_rfColArtikel, System.Type.GetType("System.String"));
        m_rfTableAufnahme.Columns.Add(m_rfColFabArtNr, System.Type.GetType("System.String"));
        m_rfTableAufnahme.Columns.Add(m_rfColGroesse, System.Type.GetType("System.String"));
        m_rfTableAufnahme.Columns.Add(m_rfColGrPos, System.Type.GetType("System.Int32"));
        m_rfTableAufnahme.Columns.Add(m_rfColMenge, System.Type.GetType("System.Int32"));
        m_rfTableAufnahme.Columns.Add(m_rfColGebucht, System.Type.GetType("System.String"));
        m_rfTableAufnahme.Columns.Add(m_rfColInventurID, System.Type.GetType("System.Int32"));
        m_rfTableAufnahme.Columns.Add(m_rfColInventurTxt, System.Type.GetType("System.String"));
        m_rfTableAufnahme.Columns.Add(m_rfColDatum, System.Type.GetType("System.String"));
        m_rfTableAufnahme.Columns.Add(m_rfColZeit, System.Type.GetType("System.String"));
        m_rfTableAufnahme.Columns.Add(m_rfColPersonal, System.Type.GetType("System.String"));
        m_rfTableAufnahme.Columns.Add(m_rfColRecNo, System.Type.GetType("System.Int32"));

        // Relations.Add creates constraints by default, so a Regale row needs a matching Filialen
        // row, and an Aufnahme row needs a Regale row with the same Filiale and Regal.
        m_rfDataSet.Relations.Add(m_rfBandKeyRegale, m_pkColFilialenFiliale, m_pkColRegaleFiliale);
        m_rfDataSet.Relations.Add(m_rfBandKeyAufnahmen,
                                  new DataColumn[2]{m_pkColRegaleFiliale, m_pkColRegaleRegale},
                                  new DataColumn[2]{m_pkColAufnahmeFiliale, m_pkColAufnahmeRegale});

        // The new tables are empty but locked at once; code that fills them must call
        // setReadOnly(false) first.
        setReadOnly(true);
      }
      else
      {
        refreshDataSetTables();
      }

      return m_rfDataSet;
    }

    /// <summary>
    /// Builds the DataSet if none exists; otherwise it empties all three tables while keeping the
    /// same table objects.
    /// </summary>
    public DataSet refreshDataSetTables()
    {
      if (m_rfDataSet == null) {
        return makeDataSet();
      }

      setReadOnly(false);
      // Child tables are cleared before their parents; clearing a parent first while child rows
      // still exist would run into the foreign-key constraints.
      m_rfTableAufnahme.Clear();
      m_rfTableRegale.Clear();
      m_rfTableFilialen.Clear();
      // Restores the locked state that makeDataSet establishes.
      setReadOnly(true);

      return m_rfDataSet;
    }

    /// <summary>
    /// Lazy accessor: the first call builds the DataSet, and later calls return the same instance
    /// until makeDataSet replaces it.
    /// </summary>
    public DataSet getDataSet()
    {
      if (m_rfDataSet == null) {
        return makeDataSet();
      }

      return m_rfDataSet;
    }

    public DataTable getTableFilialen()
    {
      return m_rfTableFilialen;
    }

    public DataTable getTableRegale()
    {
      return m_rfTableRegale;
    }

    public DataTable getTableAufnahme()
    {
      return m_rfTableAufnahme;
    }

    /// <summary>
    /// Looks up a count in s_ArtikelBestand, a two-level map from article number to branch to an
    /// array of counts per size position. Example: "0042", " 3 ", 2 reads element 1 of the array
    /// stored under 42 and "3". Any missing level yields 0.
    /// </summary>
    public int getAufnahmeAnz(string strIArtNr, string strFiliale, int GrPos)
    {
      int nAnz = 0;

      // Before newArtikelBestand has been called, every lookup returns 0.
      if (s_ArtikelBestand != null)
      {
        int nIArtNr = 0;

        try
        {
          // An unparsable or empty article number leaves nIArtNr at 0, which the next check turns
          // into a result of 0.
          nIArtNr = Convert.ToInt32(strIArtNr);
        }
        catch (Exception) {}

        // GrPos is 1-based; zero or negative positions return 0. A position beyond the array
        // length is not checked and throws.
        if ((nIArtNr != 0) && (GrPos > 0))
        {
          // The outer key is the boxed int, so "42" and "042" find the same entry.
          System.Collections.SortedList list = (System.Collections.SortedList) s_ArtikelBestand[nIArtNr];

          if (list != null)
          {
            // The branch key is trimmed before the lookup, so the stored keys must be trimmed too;
            // a null strFiliale throws here.
            int[] Anz = (int[]) list[strFiliale.Trim()];

            if (Anz != null)
            {
              nAnz = Anz[GrPos - 1];
            }
          }
        }
      }

      return nAnz;
    }

    /// <summary>
    /// Replaces the shared map with an empty one for every instance; getAufnahmeAnz then returns 0
    /// until entries are added.
    /// </summary>
    public static void newArtikelBestand()
    {
      s_ArtikelBestand = new System.Collections.SortedList();
    }

    /// <summary>
    /// Loaded from the text table on first access and cached per instance.
    /// </summary>
    public string StrNichtZugeoerdetText
    {
      get {
        if (m_rfStrNichtZugeordnet == null) {
          m_rfStrNichtZugeordnet = TaldeVik.DBCode.DBGetText(872);
        }

        return m_rfStrNichtZugeordnet;
      }
    }

    /// <summary>
    /// True whenever HISASP is set in the process environment, whatever its value.
    /// </summary>
    [return: MarshalAs (UnmanagedType.U1)]
    private bool istHisAsp()
    {
      return System.Environment.GetEnvironmentVariable("HISASP") != null;
    }

    /// <summary>
    /// Applies one ReadOnly setting to every column of the three tables; CheckedAufnahmen on
    /// Filialen and Regale is then always left writable, so bReadOnly never locks those two
    /// columns.
    /// </summary>
    private void setReadOnly([MarshalAs (UnmanagedType.U1)] bool bReadOnly)
    {
      int nI = 0;

      for (nI = 0; nI < m_rfTableFilialen.Columns.Count; ++nI) {
        m_rfTableFilialen.Columns[nI].ReadOnly = bReadOnly;
      }

      for (nI = 0; nI < m_rfTableRegale.Columns.Count; ++nI) {
        m_rfTableRegale.Columns[nI].ReadOnly = bReadOnly;
      }

      for (nI = 0; nI < m_rfTableAufnahme.Columns.Count; ++nI) {
        m_rfTableAufnahme.Columns[nI].ReadOnly = bReadOnly;
      }

      //__________________________________________
      // Radioboxen von Dirtystate befreien

      // Leider fällt dieser Schutz später
      // Da in der PPC alle Tabellen- in einer Tabelle liefen

      // Aus diesem Gründen wird für dieses nachgestrickte Feld
      // der Readonly-Flag jetzt ausgeschaltet.

      if (m_rfTableFilialen.Columns[m_rfColCheckedAufnahmen].ReadOnly)
      {
        // Runs after the loops, so the exception holds for both true and false.
        m_rfTableFilialen.Columns[m_rfColCheckedAufnahmen].ReadOnly = false;
      }

      if (m_rfTableRegale.Columns[m_rfColCheckedAufnahmen].ReadOnly)
      {
        m_rfTableRegale.Columns[m_rfColCheckedAufnahmen].ReadOnly = false;
      }
    }

    /// <summary>
    /// Checks in order: the inventory exists, the branch is in its filter, the article passes the
    /// filter, and the branch has backup data without a block. bNurFilter 1 stops after the branch
    /// check, 2 after the article check, and any other value runs all checks.
    /// </summary>
    [return: MarshalAs (UnmanagedType.U1)]
    private bool pruefeAufnahme(string rfStrFil,
                                   string rfStrIArtNr,
                             ref string rfStrFehler,
                                    int bNurFilter)
    {
      // rfStrFehler receives a message only if the caller passed a non-null string, so callers
      // that want the text must pass, for example, an empty string.
      AI_Inventur rfInventur = m_rfInventur;

      if (rfInventur == null) {
        if (rfStrFehler != null) {
          rfStrFehler = DBCode.DBGetText(101, 5, 76);
        }
        return false;
      }
      // The filter is fetched once and reused, so a later change of m_rfInventur keeps the old
      // filter until m_Filter is reset.
      if (m_Filter == null) {
        m_Filter = rfInventur.getFilter(true);
      }

      // Pruefung: Ist Filiale ueberhaupt im Inventur-Filter
      //
      bool bFil = false;
      // The branch is compared as a number, so "03" matches a filter entry "3". A non-numeric
      // branch or filter entry throws FormatException, which this method does not catch.
      int i, nFil = Convert.ToInt32(rfStrFil);
      string[] listStrFil = m_Filter.getFilialen();

      for (i = 0; i < listStrFil.Length; i++) {
        if (nFil == Convert.ToInt32(listStrFil[i])) {
          bFil = true;
          break;
        }
      }

      if (!bFil) {
        if (rfStrFehler != null) {
          rfStrFehler = DBCode.DBGetText(101, 5, 77, rfStrFil);
        }
        return false;
      }

      if (bNurFilter == 1) {
        return true;
      }

      // Pruefung: Artikel vorhanden
      //
      if (!m_Filter.filterArtikel(rfStrIArtNr, true)) {
        // Reached when the filter rejects the article number; the text includes the article
        // number.
        if (rfStrFehler != null) {
          rfStrFehler = DBCode.DBGetText(101, 5, 78, rfStrIArtNr);
        }
        return false;
      }

      if (bNurFilter == 2) {
        return true;
      }

      // Pruefung: Aufamedaten vorhanden?
      if (m_listFilSichDat == null) {
        // Loaded once per instance and then reused, so later changes to the inventory's branch
        // data are not seen.
        m_listFilSichDat = rfInventur.getFilialSichDat();
      }

      // Unlike the filter check, this lookup uses the raw string, so "03" passes the filter but
      // fails here if the key is "3".
      if (!m_listFilSichDat.ContainsKey(rfStrFil))
      {
        if (rfStrFehler != null) {
          rfStrFehler = DBCode.DBGetText(101, 5, 77, rfStrFil);
        }
        return false;
      }
      else
      {
        // Filiale auf Freigabe 'wird belegt' pruefen
        //
        AI_Inventur.structFilSichDat sTmp =
          (AI_Inventur.structFilSichDat) m_listFilSichDat[rfStrFil];

        // DateTime.MaxValue and MinValue both mean no entry; any other date blocks the branch and
        // gives its own error text.
        if ((sTmp.m_dtSollIst != DateTime.MaxValue) &&
            (sTmp.m_dtSollIst != DateTime.MinValue))
        {
          if (rfStrFehler != null) {
            rfStrFehler = DBCode.DBGetText(101, 5, 79, rfStrFil);
          }
          return false;
        }
      }

      // All checks passed, and rfStrFehler is left unchanged.
      return true;
    }

    [return: MarshalAs (UnmanagedType.U1)]
    private bool pruefeAufnahme(string rfStrFil,
                                   string rfStrIArtNr,
                             ref string rfStrFehler)
    {
      // Runs the full check, since 0 matches neither early-exit level.
      return pruefeAufnahme(rfStrFil, rfStrIArtNr, ref rfStrFehler, 0);
    }

    protected virtual void Dispose([MarshalAs (UnmanagedType.U1)] bool bDisposing)
    {
      // The disposing path goes through destruct, which calls releaseResources, so both branches
      // release the same objects.
      if (bDisposing) {
        destruct();
        return;
      }
      releaseResources();
    }

    public void Dispose()
    {
      // SuppressFinalize follows the release so that a finalizer does not run the same cleanup
      // again.
      this.Dispose(true);
      GC.SuppressFinalize(this);
    }
  }
}
