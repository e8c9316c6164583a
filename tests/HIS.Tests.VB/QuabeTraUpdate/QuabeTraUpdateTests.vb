Imports System.IO.Compression

''' <summary>QuabeTraUpdate.exe run from a data folder the test writes (helpers in SysaZo/ProgrammLauf.vb).</summary>
Public Class QuabeTraUpdateTests
    Implements IDisposable

    Private Shared ReadOnly Exe As String = New Uri(GetType(QuabeTraUpdate.frmMain).Assembly.CodeBase).LocalPath
    Private Shared ReadOnly SysaZoExe As String = New Uri(GetType(SysaZo.frmMain).Assembly.CodeBase).LocalPath
    Private ReadOnly d As String = NeuerOrdner()

    Public Sub Dispose() Implements IDisposable.Dispose
        LoescheOrdner(d)
    End Sub

    ''' <summary>A field listed in DBUPDATE is added to its table, whose records stay.</summary>
    <Fact>
    Public Sub Q1_ergaenzt_ein_fehlendes_Feld_und_behaelt_die_Saetze()
        SchreibeNetzMem(d)
        SchreibeDbf(d & "DBUPDATE.dbf", DbupdateFelder, {New String() {"ARTIKEL", "FARBE", "C", "10", "0", "T"}}, "dbupdate.dbf", "DBUpdate.dbf")
        SchreibeDbf(d & "ARTIKEL.dbf", {"NR C 5 0", "NAME C 20 0"}, {New String() {"1", "Schuh"}, New String() {"2", "Stiefel"}})

        Starte(Exe, d, 600)

        Dim felder As List(Of String) = Nothing, laengen As List(Of Integer) = Nothing
        Dim zeilen As List(Of String()) = LiesDbf(d & "ARTIKEL.dbf", felder, laengen)
        Assert.Equal(10, laengen(felder.IndexOf("FARBE")))
        Assert.Equal({"Schuh", "Stiefel"}, zeilen.Select(Function(z) z(felder.IndexOf("NAME")).Trim()).ToArray())
    End Sub

    ''' <summary>
    ''' The update on the README's data set, with the numbered copies UA_B2612 and UA_U26 written as it
    ''' writes its tables (X.dbf, X.DBF a link): /UA_UPDATE adds UA_UMS.EKPREIS (a DBUPDATE row) to
    ''' UA_UMS and to UA_U26, once each, and every spelling shows the new table; /UA_INDEXCHECK builds
    ''' the index of UA_B2612 under its full 8-character name, and a second run builds nothing;
    ''' SysaZo's /ZIP_DATEIEN then zips each table once.
    ''' </summary>
    <Fact>
    Public Sub Q4_UA_UPDATE_und_UA_INDEXCHECK_auf_dem_Datenbestand()
        SchreibeDatenbestand(d)
        SchreibeDbf(d & "DBF/UA_B2612.dbf", {"DATUM C 8 0", "FILIALE C 3 0", "WARGRP C 4 0", "SAISON C 2 0", "LIEFERANT C 5 0", "FARBE C 3 0", "FORM C 3 0", "MATERIAL C 3 0", "WEITE C 2 0"},
                    {New String() {"20261201", "001"}}, "UA_B2612.DBF")
        SchreibeDbf(d & "DBF/UA_U26.dbf", {"WARGRP C 4 0", "FILIALE C 3 0", "IARTNR C 10 0", "MENGE N 6 0"}, {New String() {"", "001", "1000", "2"}}, "UA_U26.DBF")

        Starte(Exe, d, 120, "/UA_UPDATE")
        Starte(Exe, d, 120, "/UA_INDEXCHECK")
        Starte(Exe, d, 120, "/UA_INDEXCHECK")
        Starte(SysaZoExe, d, 120, "/ZIP_DATEIEN")

        Dim felder As List(Of String) = Nothing, laengen As List(Of Integer) = Nothing
        For Each strName As String In {"UA_UMS.DBF", "UA_UMS.dbf", "UA_U26.DBF", "UA_U26.dbf"}
            LiesDbf(d & "DBF/" & strName, felder, laengen)
            Assert.Contains("EKPREIS", felder)
        Next
        Dim log As String() = Protokoll(d, "QuabeTraUpdateProtokoll_*.txt").Split(ChrW(10))
        Assert.Equal(1, log.Count(Function(z) z.Contains("Erweitere Datei UA_U26")))
        Assert.Equal({"UA_B2612.ntx"}, Directory.GetFiles(d & "DBF", "UA_B2612*.ntx").Select(Function(f) Path.GetFileName(f)).ToArray())
        Assert.Equal(1, log.Count(Function(z) z.Contains("Erzeuge Indexdatei UA_B2612")))
        Using archiv As ZipArchive = ZipFile.OpenRead(Directory.GetFiles(d & "DBF/Backup", "Dateien.zip", SearchOption.AllDirectories).Single())
            Dim namen As List(Of String) = archiv.Entries.Select(Function(e) e.FullName.ToUpperInvariant()).ToList()
            Assert.Contains("UA_U26.DBF", namen)
            Assert.Equal(namen.Count, namen.Distinct().Count())
        End Using
    End Sub

    ''' <summary>/HISGR4 widens a size column listed in DBUPGRXX to 4 places, keeping the sizes.</summary>
    <Fact>
    Public Sub Q6_HISGR4_verbreitert_die_Mengenspalte()
        SchreibeNetzMem(d)
        SchreibeDbf(d & "DBUPDATE.dbf", DbupdateFelder, New List(Of String()))
        SchreibeDbf(d & "DBUPGRXX.dbf", {"DATEINAME C 8 0", "FELDNAME C 10 0", "HISGR4_5 C 1 0", "HISGR40_19 C 1 0"}, {New String() {"LAGER", "MENGE", "1", "0"}})
        SchreibeDbf(d & "LAGER.dbf", {"NR C 5 0", "MENGE C 3 0"}, {New String() {"1", "  5"}, New String() {"2", " 12"}})

        Starte(Exe, d, 300, "/HISGR4")

        Dim felder As List(Of String) = Nothing, laengen As List(Of Integer) = Nothing
        Dim zeilen As List(Of String()) = LiesDbf(d & "LAGER.dbf", felder, laengen)
        Assert.Equal(4, laengen(felder.IndexOf("MENGE")))
        Assert.Equal({"   5", "  12"}, zeilen.Select(Function(z) z(felder.IndexOf("MENGE"))).ToArray())
    End Sub

    ''' <summary>Fields of DBUPFLEN (as data/make_data.py writes it).</summary>
    Private Shared ReadOnly DbupflenFelder As String() = {"ID C 10 0", "DATEINAME C 10 0", "FELDNAME C 10 0", "REF_DATEI C 10 0", "REF_FELD C 10 0",
        "MOD_LAENGE N 4 0", "DEZ_AEND L 1 0", "REF_DEZIMP N 2 0", "DEZ_IMPLIZ N 2 0", "FKT_AEND C 60 0"}

    ''' <summary>
    ''' /CHECKFLEN with a DBUPFLEN row for GR* that has an ID and a change function: both expanded
    ''' fields GR1 and GR2 are widened to the reference field, and the function right-aligns both.
    ''' </summary>
    <Fact>
    Public Sub CHECKFLEN_Platzhalterzeile_mit_ID_passt_jedes_Feld_an()
        SchreibeNetzMem(d)
        SchreibeDbf(d & "DBUPFLEN.dbf", DbupflenFelder, {New String() {"1", "ARTIKEL", "GR*", "REFGR", "GR", "0", "F", "0", "0", "PUTGR()"}})
        SchreibeDbf(d & "ARTIKEL.dbf", {"NR C 5 0", "GR1 C 2 0", "GR2 C 2 0"}, {New String() {"1", "5", "12"}}, "ARTIKEL.DBF")
        SchreibeDbf(d & "REFGR.dbf", {"GR C 4 0"}, New List(Of String()), "REFGR.DBF")

        Starte(Exe, d, 300, "/CHECKFLEN")

        Dim felder As List(Of String) = Nothing, laengen As List(Of Integer) = Nothing
        Dim zeilen As List(Of String()) = LiesDbf(d & "ARTIKEL.dbf", felder, laengen)
        Assert.Equal({4, 4}, {laengen(felder.IndexOf("GR1")), laengen(felder.IndexOf("GR2"))})
        Assert.Equal({"   5", "  12"}, {zeilen(0)(felder.IndexOf("GR1")), zeilen(0)(felder.IndexOf("GR2"))})
    End Sub

    ''' <summary>
    ''' /CHECKFLEN with a DBUPFLEN row for UA_BEST where only the numbered copy UA_B2612 exists: the
    ''' copy's field is widened to the reference field.
    ''' </summary>
    <Fact>
    Public Sub CHECKFLEN_passt_die_nummerierte_Kopie_ohne_Grunddatei_an()
        SchreibeNetzMem(d)
        SchreibeDbf(d & "DBUPFLEN.dbf", DbupflenFelder, {New String() {"1", "UA_BEST", "FARBE", "REFGR", "GR", "0", "F", "0", "0", ""}})
        SchreibeDbf(d & "UA_B2612.dbf", {"FARBE C 2 0"}, {New String() {"7"}}, "UA_B2612.DBF")
        SchreibeDbf(d & "REFGR.dbf", {"GR C 4 0"}, New List(Of String()), "REFGR.DBF")

        Starte(Exe, d, 300, "/CHECKFLEN")

        Dim felder As List(Of String) = Nothing, laengen As List(Of Integer) = Nothing
        Dim zeilen As List(Of String()) = LiesDbf(d & "UA_B2612.dbf", felder, laengen)
        Assert.Equal(4, laengen(felder.IndexOf("FARBE")))
        Assert.Equal("7   ", zeilen(0)(felder.IndexOf("FARBE")))
    End Sub

    <Fact>
    Public Sub Unbekannter_Schalter_meldet_sich_und_tut_nichts()
        SchreibeNetzMem(d)

        Dim lauf As Lauf = Starte(Exe, d, 120, "/GIBTSNICHT")

        Assert.Equal(1, lauf.Dialoge)
        Assert.Contains("Start mit Parameter /GIBTSNICHT", Protokoll(d, "QuabeTraUpdateProtokoll_*.txt"))
        Assert.Empty(Directory.GetFiles(d, "*.dbf"))
    End Sub

End Class
