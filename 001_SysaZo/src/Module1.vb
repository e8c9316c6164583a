''' <summary>
''' Startup routine that checks for netz.mem in the working directory, reads the database path into
''' cgDateiPfad, takes an exclusive lock file, initializes CodeBase into cb, and then runs frmMain
''' with an optional mode argument. Each failed setup step shows a message and returns its own
''' negative code, -1 to -4, and an exception while the form runs returns -999. Otherwise the exit
''' code is ngAnzahlDateien as it stands when the form closes.
''' </summary>
Module Module1
    Public cgDateiPfad As String
    Public cb As Integer
    Public fiLock As IO.FileInfo
    Public fsLock As IO.FileStream
    Public ngAnzahlDateien As Integer = 0

    <STAThread()> _
    Function Main() As Integer
        Dim mem As New TaldeVik.DBMem

        If IO.File.Exists("netz.mem") = True Then
            Try
                cgDateiPfad = TaldeVik.DBCode.GetDBF
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("Pfad in NETZ.MEM evtl. falsch !")
                Main = -2
                Exit Function
            End Try
            If IO.File.Exists("QuabeTraDBUpdate.lock") = False Then
                IO.File.Create("QuabeTraDBUpdate.lock").Close()
            End If
            fiLock = New IO.FileInfo("QuabeTraDBUpdate.lock")
            Try
                ' FileShare.None makes this fail while another process holds the file open; fsLock
                ' is never closed here, so the lock lasts until the process exits.
                fsLock = fiLock.Open(IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("Programm läuft schon auf einem anderen PC !")
                Main = -3
                Exit Function
            End Try

            Try
                cb = CodeBase.code4init
                CodeBase.code4autoOpen(cb, 0)
                CodeBase.code4errOpen(cb, 0)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("Codebase-Initialisierung fehlgeschlagen !")
                Main = -4
                Exit Function
            End Try
        Else
            System.Windows.Forms.MessageBox.Show("netz.mem nicht im Programmpfad !")
            Main = -1
            Exit Function
        End If

        Dim myArgs As String() = System.Environment.GetCommandLineArgs

        Try
            ' Element 0 is the program path, so a length of 1 means no parameters; the mode check
            ' is case-insensitive.
            If myArgs.GetLength(0) = 1 Then
                System.Windows.Forms.Application.Run(New frmMain(""))
            ElseIf myArgs(1).ToUpper = "/UA_CHECK" OrElse _
              myArgs(1).ToUpper = "/ZIP_DATEIEN" Then
                System.Windows.Forms.Application.Run(New frmMain(myArgs(1).ToUpper))
            Else
                ' An invalid parameter still falls through and returns ngAnzahlDateien, not an
                ' error code.
                System.Windows.Forms.MessageBox.Show(("Ungültiger Aufrufparameter: " & myArgs(1)))
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show((ex.ToString))
            Main = -999
            Exit Function
        End Try
        Main = ngAnzahlDateien
    End Function

End Module
