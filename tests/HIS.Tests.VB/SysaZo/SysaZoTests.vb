Imports System.IO.Compression

''' <summary>SysaZo.exe run from a data folder the test writes (netz.mem pointing at the folder itself).</summary>
<Collection("CurrentDirectory")>
Public Class SysaZoTests
    Implements IDisposable

    Private Shared ReadOnly Exe As String = New Uri(GetType(SysaZo.frmMain).Assembly.CodeBase).LocalPath
    Private ReadOnly d As String = NeuerOrdner()

    Public Sub Dispose() Implements IDisposable.Dispose
        LoescheOrdner(d)
    End Sub

    ''' <summary>The table whose estimated size after the update passes 2,000,000,000 bytes is named and counted.</summary>
    <Fact>
    Public Sub A1_findet_die_eine_zu_grosse_Tabelle()
        SchreibeNetzMem(d)
        ' Planned: ZUSATZ C 999 for both. BIG: 1,100,000 records of 1 byte -> 2.2 MB * 1000 > 2e9.
        SchreibeDbf(d & "DBUPCHEK.dbf", DbupdateFelder, {New String() {"BIG", "ZUSATZ", "C", "999", "0", "T"}, New String() {"KLEIN", "ZUSATZ", "C", "999", "0", "T"}})
        SchreibeDbf(d & "BIG.DBF", {"NAME C 1 0"}, Enumerable.Repeat(New String() {"x"}, 1100000), "BIG.dbf")
        SchreibeDbf(d & "KLEIN.DBF", {"NAME C 10 0"}, {New String() {"eins"}, New String() {"zwei"}}, "KLEIN.dbf")

        Dim lauf As Lauf = Starte(Exe, d, 180)

        Dim log As String = Protokoll(d, "SysaZoProtokoll_*.txt")
        Assert.Contains("Datei BIG kann nicht erweitert werden!", log)
        Assert.DoesNotContain("Datei KLEIN", log)
        Assert.Equal(1, lauf.ExitCode)
        Assert.Equal(1, lauf.Dialoge)
    End Sub

    <Fact>
    Public Sub A3_zippt_die_Datendateien()
        SchreibeNetzMem(d)
        SchreibeDbf(d & "KUNDEN.dbf", {"NAME C 10 0"}, {New String() {"Meier"}})
        SchreibeDbf(d & "ARTIKEL.dbf", {"NR C 5 0"}, {New String() {"1"}})

        Dim lauf As Lauf = Starte(Exe, d, 120, "/ZIP_DATEIEN")

        Assert.Equal(0, lauf.ExitCode)
        Assert.Equal(0, lauf.Dialoge)
        Dim zip As String = Directory.GetFiles(d & "Backup", "Dateien.zip", SearchOption.AllDirectories).Single()
        Assert.StartsWith("UpdateMandant_", Path.GetFileName(Path.GetDirectoryName(zip)))
        Using archiv As ZipArchive = ZipFile.OpenRead(zip)
            Assert.Equal({"ARTIKEL.dbf", "KUNDEN.dbf"}, archiv.Entries.Select(Function(e) e.FullName).OrderBy(Function(n) n).ToArray())
        End Using
    End Sub

    ''' <summary>Without netz.mem in the working directory the start stops with -1 after its message.</summary>
    <Fact>
    Public Sub A4_ohne_netz_mem_endet_mit_minus_1()

        Dim lauf As Lauf = Starte(Exe, d, 60)

        Assert.True(lauf.ExitCode = 255, lauf.Ausgabe.ToString()) ' -1 as a process exit code
        Assert.Equal(1, lauf.Dialoge)
        Assert.False(File.Exists(d & "QuabeTraDBUpdate.lock"))
    End Sub

    ''' <summary>
    ''' A damaged table is repaired (here by a dosbox.exe standing in for the 64-bit repair, which
    ''' takes longer than five seconds) and opened only once the repair has finished.
    ''' </summary>
    <Fact>
    Public Sub A5_defekte_Tabelle_wird_nach_der_Reparatur_geoeffnet()
        File.WriteAllBytes(d & "ARTIKEL.dbf", {0})
        SchreibeDbf(d & "ARTIKEL.gut", {"NR C 5 0"}, {New String() {"1"}})
        File.WriteAllText(d & "korrdb.exe", "")
        File.WriteAllText(d & "korrdb64.bat", "")
        File.WriteAllText(d & "dosbox.exe", "#!/bin/sh" & vbLf & "sleep 6" & vbLf & "f=${4#korrdb64.bat }" & vbLf & "cp ""$f.gut"" ""$f.dbf""" & vbLf)
        Process.Start(New ProcessStartInfo("chmod", "+x " & d & "dosbox.exe") With {.UseShellExecute = False}).WaitForExit()
        Directory.SetCurrentDirectory(d)
        Dim cb As Integer = CodeBase.code4init()
        Try
            Dim db As Integer = SysaZo.globale_HIS_Funktionen.Oeffne(cb, "ARTIKEL", d)
            Assert.NotEqual(0, db)
            Assert.Equal(1, CodeBase.d4recCount(db))
        Finally
            CodeBase.code4initUndo(cb)
            Directory.SetCurrentDirectory(Path.GetTempPath())
        End Try
    End Sub

End Class
