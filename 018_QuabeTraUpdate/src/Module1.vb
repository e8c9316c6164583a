' Starts the update tool. It checks for netz.mem in the working directory, reads the database and
' memo paths through TaldeVik.DBCode, holds an exclusive lock on QuabeTraDBUpdate.lock,
' initialises CodeBase and then runs frmMain. Each failed step shows a message and returns its own
' exit code, -1 to -4 in that order. The globals set here are the state the form reads afterwards.
Imports System.IO

Module Module1

#Region "Globale Variablendeklarationen"
    Public CodeBaseHandle As Integer
    ''' <summary>
    ''' A leading backslash roots these paths at the current drive;
    ''' Felder_HISGR4_HISGR5_HISGR40_HISGR19_HISPERS6 appends file name and .DBF to them.
    ''' </summary>
    Public cgPfadAenderungsUebertragung As String = "\filueb\"
    Public cgPfadKomplettUebertragung As String = "\filges\"
    Public lAutoStart As Boolean = True
    Public lgVersionV5 As Boolean = False
    Public cgDateiPfad As String
    Public cgHISMemoPfad As String
    Public cgCommandLineArgs As String()
    Public fiLock As FileInfo
#End Region
    Public fsLock As FileStream

    ''' <summary>The name the shared sources of 001 use for the CodeBase handle.</summary>
    Public ReadOnly Property cb As Integer
        Get
            Return CodeBaseHandle
        End Get
    End Property

    ''' <summary>
    ''' Start as in SysaZo: netz.mem and the lock file in the working directory, then CodeBase, then
    ''' frmMain with the arguments after the program name.
    ''' </summary>
    <STAThread()>
    Function Main() As Integer
        If Not File.Exists("netz.mem") Then
            MessageBox.Show("netz.mem nicht im Programmpfad !")
            Return -1
        End If
        Try
            cgDateiPfad = TaldeVik.DBCode.GetDBF
            cgHISMemoPfad = TaldeVik.DBCode.GetMEMO
        Catch ex As Exception
            MessageBox.Show("Pfad in NETZ.MEM evtl. falsch !")
            Return -2
        End Try
        ' The lock file is created empty if missing, so the exclusive open below always has a file
        ' to open.
        If Not File.Exists("QuabeTraDBUpdate.lock") Then File.Create("QuabeTraDBUpdate.lock").Close()
        fiLock = New FileInfo("QuabeTraDBUpdate.lock")
        Try
            ' FileShare.None makes a second process opening the same lock file fail here and
            ' return -3; Main never closes fsLock, so the lock lasts as long as the process.
            fsLock = fiLock.Open(FileMode.Open, FileAccess.Read, FileShare.None)
        Catch ex As Exception
            MessageBox.Show("Programm läuft schon auf einem anderen PC !")
            Return -3
        End Try
        Try
            CodeBaseHandle = code4init()
            code4autoOpen(CodeBaseHandle, 0)
            code4errOpen(CodeBaseHandle, 0)
        Catch ex As Exception
            MessageBox.Show("Codebase-Initialisierung fehlgeschlagen !")
            Return -4
        End Try
        cgCommandLineArgs = Environment.GetCommandLineArgs.Skip(1).ToArray
        Application.Run(New frmMain)
        Return 0
    End Function

End Module
