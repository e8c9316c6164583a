Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Starts SysaZo.exe or QuabeTraUpdate.exe as a user does (mono, MONO_IOMAP=all, from the data
''' folder) on an Xvfb display of its own, and answers each message box of the run with Enter
''' (OK, or the default Yes). Also writes the small DBF and .MEM files the tests need.
''' </summary>
Public Module ProgrammLauf

    Public Class Lauf
        Public ExitCode As Integer
        Public Dialoge As Integer
        Public Ausgabe As New StringBuilder
    End Class

    ''' <summary>Titles of the message boxes the tests meet: none, the /HISGR* questions and the /CHECKFLEN question.</summary>
    Private ReadOnly DialogTitel As String() = {"", "Frage", "ACHTUNG"}

    ''' <summary>
    ''' Starts the program with the given switches on an Xvfb display of its own and polls until it
    ''' exits. Each message box seen on two polls in a row gets Enter. It returns the exit code, the
    ''' number of boxes answered and the combined stdout/stderr. If the run takes longer than
    ''' timeoutSek it throws, and the Finally block ends both processes.
    ''' </summary>
    Public Function Starte(ByVal exe As String, ByVal ordner As String, ByVal timeoutSek As Integer, ByVal ParamArray args As String()) As Lauf
        Dim xvfb As Process = Nothing
        Dim dpy As IntPtr = IntPtr.Zero
        Dim p As Process = Nothing
        Dim n As Integer
        Dim zufall As New Random()
        ' A window of the program can close between listing and reading it (BadWindow); Xlib's own
        ' handler would end the test host then.
        XSetErrorHandler(IgnoriereXFehler)
        ' Up to ten display numbers are tried; on the eleventh pass, with still no connection, the
        ' Xvfb start counts as failed.
        Try
            ' A free display of its own: another number when that server cannot start.
            For versuch As Integer = 1 To 11
                If dpy <> IntPtr.Zero Then Exit For
                If versuch = 11 Then Throw New InvalidOperationException("Xvfb startet nicht")
                n = zufall.Next(200, 2000)
                ' A lock file means a server already holds that number, so the attempt is skipped
                ' without starting Xvfb.
                If File.Exists("/tmp/.X" & n & "-lock") Then Continue For
                xvfb = Process.Start(New ProcessStartInfo("Xvfb", ":" & n & " -screen 0 1024x768x24 -nolisten tcp") With {.UseShellExecute = False, .RedirectStandardError = True})
                ' Waits up to about ten seconds (100 × 100 ms) for the new server to accept a
                ' connection, and stops early if Xvfb has already ended.
                For i As Integer = 1 To 100
                    If xvfb.HasExited Then Exit For
                    dpy = XOpenDisplay(":" & n)
                    If dpy <> IntPtr.Zero Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                ' If a connection opened although our Xvfb has exited, some other server answered
                ' on that number; the connection is dropped so the next number is tried.
                If dpy <> IntPtr.Zero AndAlso xvfb.HasExited Then XCloseDisplay(dpy) : dpy = IntPtr.Zero
                ' If our server is alive but never accepted a connection, it is killed and the
                ' lock file and socket it leaves are removed before the next try.
                If dpy = IntPtr.Zero AndAlso Not xvfb.HasExited Then xvfb.Kill() : xvfb.WaitForExit() : File.Delete("/tmp/.X" & n & "-lock") : File.Delete("/tmp/.X11-unix/X" & n)
            Next
            ' Only the exe path is quoted; the switches are joined with single spaces, so a switch
            ' must not contain a space.
            Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", args)) With {.WorkingDirectory = ordner, .UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True}
            ' MONO_IOMAP=all lets the program's Windows-style paths (backslashes, other letter
            ' case) resolve on the case-sensitive file system.
            psi.EnvironmentVariables("MONO_IOMAP") = "all"
            psi.EnvironmentVariables("DISPLAY") = ":" & n
            Dim lauf As New Lauf
            p = Process.Start(psi)
            ' Both streams report on their own threads, so appends to the shared StringBuilder are
            ' locked. The final null Data at stream end adds an empty line.
            Dim mitschreiben As DataReceivedEventHandler = Sub(s, e)
                                                               SyncLock lauf.Ausgabe
                                                                   lauf.Ausgabe.AppendLine(e.Data)
                                                               End SyncLock
                                                           End Sub
            AddHandler p.ErrorDataReceived, mitschreiben
            AddHandler p.OutputDataReceived, mitschreiben
            p.BeginErrorReadLine()
            p.BeginOutputReadLine()
            ' Handle of the dialog found on the previous poll; Enter goes only to a handle seen on
            ' two consecutive polls, about 400 ms apart.
            Dim gesehen As IntPtr = IntPtr.Zero
            Dim ende As DateTime = DateTime.Now.AddSeconds(timeoutSek)
            Do Until p.WaitForExit(400)
                ' The timeout message carries all output captured so far, so a hanging run shows
                ' where it stopped.
                If DateTime.Now > ende Then Throw New TimeoutException(exe & " läuft nach " & timeoutSek & " s noch: " & lauf.Ausgabe.ToString())
                Dim dialog As IntPtr = SucheDialog(dpy)
                ' Answered on the second look, so the box is shown and has the focus.
                If dialog <> IntPtr.Zero AndAlso dialog = gesehen Then
                    DrueckeEnter(dpy, dialog)
                    lauf.Dialoge += 1
                    ' Cleared after pressing, so a box that stays open must again be seen twice
                    ' before it gets a second Enter.
                    gesehen = IntPtr.Zero
                Else
                    gesehen = dialog
                End If
            Loop
            ' The parameterless wait also waits for the asynchronous output handlers to finish, so
            ' Ausgabe is complete when the result is returned.
            p.WaitForExit()
            lauf.ExitCode = p.ExitCode
            Return lauf
        Finally
            ' Reached after a timeout or exception too, so no program, display connection or Xvfb
            ' outlives the test.
            If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill()
            If dpy <> IntPtr.Zero Then XCloseDisplay(dpy)
            ' A killed Xvfb leaves its lock file and its socket behind.
            If xvfb IsNot Nothing AndAlso Not xvfb.HasExited Then xvfb.Kill() : xvfb.WaitForExit() : File.Delete("/tmp/.X" & n & "-lock") : File.Delete("/tmp/.X11-unix/X" & n)
        End Try
    End Function

    ''' <summary>
    ''' Lists the top-level windows (children of the root) and returns a viewable one whose title is
    ''' in DialogTitel. With several matches the last one listed wins; with none it returns zero.
    ''' </summary>
    Private Function SucheDialog(ByVal dpy As IntPtr) As IntPtr
        Dim root, parent, kinder As IntPtr, anzahl As Integer
        ' XQueryTree returns 0 on failure; no children list is allocated then, so nothing needs
        ' freeing.
        If XQueryTree(dpy, XDefaultRootWindow(dpy), root, parent, kinder, anzahl) = 0 Then Return IntPtr.Zero
        Dim gefunden As IntPtr = IntPtr.Zero
        ' 256 bytes hold the XWindowAttributes structure; the offsets read below follow its layout
        ' in a 64-bit process.
        Dim attr As IntPtr = Marshal.AllocHGlobal(256)
        Try
            For i As Integer = 0 To anzahl - 1
                ' The children array holds Window IDs of pointer size.
                Dim w As IntPtr = Marshal.ReadIntPtr(kinder, i * IntPtr.Size)
                ' Offset 92 is map_state; 2 means the window is mapped and viewable, which skips
                ' hidden or withdrawn windows.
                If XGetWindowAttributes(dpy, w, attr) <> 0 AndAlso Marshal.ReadInt32(attr, 92) = 2 Then ' IsViewable
                    Dim pName As IntPtr
                    XFetchName(dpy, w, pName)
                    ' A window without a name gives a null pointer, read as "" and so matched by
                    ' the empty title in DialogTitel.
                    Dim titel As String = If(pName = IntPtr.Zero, "", Marshal.PtrToStringAnsi(pName))
                    If pName <> IntPtr.Zero Then XFree(pName)
                    If DialogTitel.Contains(titel) Then gefunden = w
                End If
            Next
        Finally
            Marshal.FreeHGlobal(attr)
            If kinder <> IntPtr.Zero Then XFree(kinder)
        End Try
        Return gefunden
    End Function

    ''' <summary>
    ''' Moves the pointer to the window's centre, so the box under it takes the keys, then presses
    ''' and releases Return.
    ''' </summary>
    Private Sub DrueckeEnter(ByVal dpy As IntPtr, ByVal w As IntPtr)
        Dim attr As IntPtr = Marshal.AllocHGlobal(256)
        Try
            XGetWindowAttributes(dpy, w, attr)
            ' Offsets 0, 4, 8 and 12 are x, y, width and height; the integer division binds before
            ' the addition, e.g. x 300, width 200 gives 400.
            XTestFakeMotionEvent(dpy, -1, Marshal.ReadInt32(attr, 0) + Marshal.ReadInt32(attr, 8) \ 2, Marshal.ReadInt32(attr, 4) + Marshal.ReadInt32(attr, 12) \ 2, IntPtr.Zero)
        Finally
            Marshal.FreeHGlobal(attr)
        End Try
        ' &HFF0D is the X keysym for Return, mapped to this server's keycode.
        Dim taste As Integer = XKeysymToKeycode(dpy, New IntPtr(&HFF0D))
        XTestFakeKeyEvent(dpy, taste, True, IntPtr.Zero)
        XTestFakeKeyEvent(dpy, taste, False, IntPtr.Zero)
        ' Xlib buffers requests, so without the flush the fake key events might not reach the
        ' server before the next poll.
        XFlush(dpy)
    End Sub

    Private Delegate Function XFehlerBehandlung(ByVal dpy As IntPtr, ByVal fehler As IntPtr) As Integer
    ''' <summary>
    ''' Returns 0 to ignore every X error. It is held in a module field so the delegate handed to
    ''' native code is not collected while Xlib still calls it.
    ''' </summary>
    Private ReadOnly IgnoriereXFehler As XFehlerBehandlung = Function(dpy, fehler) 0

    <DllImport("libX11.so.6")> Private Function XSetErrorHandler(ByVal behandlung As XFehlerBehandlung) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Function XOpenDisplay(ByVal name As String) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Function XCloseDisplay(ByVal dpy As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XDefaultRootWindow(ByVal dpy As IntPtr) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Function XQueryTree(ByVal dpy As IntPtr, ByVal w As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef kinder As IntPtr, ByRef anzahl As Integer) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XGetWindowAttributes(ByVal dpy As IntPtr, ByVal w As IntPtr, ByVal attr As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XFetchName(ByVal dpy As IntPtr, ByVal w As IntPtr, ByRef name As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XFree(ByVal p As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XFlush(ByVal dpy As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XKeysymToKeycode(ByVal dpy As IntPtr, ByVal keysym As IntPtr) As Byte
    End Function
    <DllImport("libXtst.so.6")> Private Function XTestFakeKeyEvent(ByVal dpy As IntPtr, ByVal keycode As Integer, ByVal gedrueckt As Boolean, ByVal verzoegerung As IntPtr) As Integer
    End Function
    <DllImport("libXtst.so.6")> Private Function XTestFakeMotionEvent(ByVal dpy As IntPtr, ByVal screen As Integer, ByVal x As Integer, ByVal y As Integer, ByVal verzoegerung As IntPtr) As Integer
    End Function

    '#####################################################################################
    ' Testdaten
    '#####################################################################################

    ''' <summary>
    ''' A new data folder (path with closing "/") holding only the log folder Debug/QuabeTraUpdate,
    ''' which the programs cannot create under Mono ("Debug\QuabeTraUpdate" is not mapped there).
    ''' </summary>
    Public Function NeuerOrdner() As String
        ' A random 8-hex-digit folder under the temp path; the closing "/" lets callers append
        ' file names directly.
        Dim ordner As String = Path.Combine(Path.GetTempPath(), "his-vb-" & Guid.NewGuid().ToString("N").Substring(0, 8)) & "/"
        Directory.CreateDirectory(ordner & "Debug/QuabeTraUpdate")
        Return ordner
    End Function

    ''' <summary>Deletes the folder with rm: under MONO_IOMAP, Directory.Delete cannot remove the folder "Debug\QuabeTraUpdate" the programs make.</summary>
    Public Sub LoescheOrdner(ByVal ordner As String)
        Process.Start(New ProcessStartInfo("rm", "-rf " & ordner) With {.UseShellExecute = False}).WaitForExit()
    End Sub

    ''' <summary>The README's data set in the folder, written by the scripts in data/ (tables below DBF/).</summary>
    Public Sub SchreibeDatenbestand(ByVal ordner As String, <Runtime.CompilerServices.CallerFilePath> Optional ByVal src As String = "")
        For Each skript As String In {"make_data.py", "make_update_data.py"}
            ' The script paths are built from the caller's source file path, which CallerFilePath
            ' fills in at compile time, three folders up and then into data/. Each script gets the
            ' folder as its only argument.
            Process.Start(New ProcessStartInfo("python3", """" & Path.Combine(Path.GetDirectoryName(src), "..", "..", "..", "data", skript) & """ " & ordner) With {.UseShellExecute = False}).WaitForExit()
        Next
    End Sub

    ''' <summary>netz.mem in the folder, naming the folder as DBF, MEMO and USER path.</summary>
    Public Sub SchreibeNetzMem(ByVal ordner As String)
        ' Writes a memory file: per variable a 32-byte header followed by its NUL-terminated
        ' value, ending with the 0x1A end marker.
        Dim ms As New MemoryStream
        For Each name As String In {"N_DBF", "N_MEMO", "N_USER"}
            Dim wert As Byte() = Encoding.ASCII.GetBytes(ordner & ChrW(0))
            Dim kopf(31) As Byte
            Encoding.ASCII.GetBytes(name, 0, name.Length, kopf, 0)
            ' Type byte 'C' with the high bit set, as the memory-file format marks character
            ' variables.
            kopf(11) = CByte(AscW("C"c) Or &H80)
            ' The value length goes into bytes 16–17, little-endian, NUL included. A 21-character
            ' folder path gives 22 in byte 16 and 0 in byte 17.
            kopf(16) = CByte(wert.Length And &HFF)
            kopf(17) = CByte(wert.Length >> 8)
            ms.Write(kopf, 0, 32)
            ms.Write(wert, 0, wert.Length)
        Next
        ms.WriteByte(&H1A)
        File.WriteAllBytes(ordner & "netz.mem", ms.ToArray())
    End Sub

    ''' <summary>
    ''' A dBase III table: felder as "NAME TYP LAENGE DEZ", one row per String array (C left-, N
    ''' right-aligned, L as T/F). weitereNamen get symbolic links (other letter case of the name).
    ''' </summary>
    Public Sub SchreibeDbf(ByVal datei As String, ByVal felder As String(), ByVal zeilen As IEnumerable(Of String()), ByVal ParamArray weitereNamen As String())
        Dim f = felder.Select(Function(s) s.Split(" "c)).ToArray()
        ' One extra byte per record for the deletion flag; e.g. NR C 5 and NAME C 20 give 26.
        Dim satzLaenge As Integer = 1 + f.Sum(Function(x) CInt(x(2)))
        Using fs As New FileStream(datei, FileMode.Create), bw As New BinaryWriter(fs)
            bw.Write(CByte(3)) : bw.Write(CByte(DateTime.Today.Year - 1900)) : bw.Write(CByte(DateTime.Today.Month)) : bw.Write(CByte(DateTime.Today.Day))
            ' The record count at offset 4 is written as 0 here and patched once all rows are
            ' written.
            bw.Write(0)
            ' Header length is 32 bytes plus 32 per field plus the 0x0D terminator; two fields
            ' give 97.
            bw.Write(CShort(32 + 32 * f.Length + 1)) : bw.Write(CShort(satzLaenge))
            bw.Write(New Byte(19) {})
            For Each x In f
                Dim kopf(31) As Byte
                Encoding.ASCII.GetBytes(x(0), 0, x(0).Length, kopf, 0)
                ' Each descriptor has the name in bytes 0–10, the type letter at 11, the length at
                ' 16 and the decimals at 17.
                kopf(11) = CByte(AscW(x(1)(0)))
                kopf(16) = CByte(CInt(x(2)))
                kopf(17) = CByte(CInt(x(3)))
                bw.Write(kopf)
            Next
            bw.Write(CByte(&HD))
            Dim anzahl As Integer = 0
            For Each z In zeilen
                Dim satz As New StringBuilder(" ")
                For i As Integer = 0 To f.Length - 1
                    ' Missing trailing values become blanks; padding then Substring trims each
                    ' value to exactly the field length, e.g. "2" in N 6 becomes "     2".
                    Dim wert As String = If(i < z.Length, z(i), "")
                    satz.Append(If(f(i)(1) = "N", wert.PadLeft(CInt(f(i)(2))), wert.PadRight(CInt(f(i)(2)))).Substring(0, CInt(f(i)(2))))
                Next
                ' Code page 28591 (Latin-1) writes one byte per character, so each record is
                ' exactly satzLaenge bytes.
                bw.Write(Encoding.GetEncoding(28591).GetBytes(satz.ToString()))
                anzahl += 1
            Next
            bw.Write(CByte(&H1A))
            fs.Position = 4
            bw.Write(anzahl)
        End Using
        For Each name As String In weitereNamen
            ' Links are relative and made in the table's folder, so each extra spelling points at
            ' the written file.
            Process.Start(New ProcessStartInfo("ln", "-s " & Path.GetFileName(datei) & " " & name) With {.WorkingDirectory = Path.GetDirectoryName(datei), .UseShellExecute = False}).WaitForExit()
        Next
    End Sub

    ''' <summary>Fields of the update tables DBUPDATE, DBUPCHEK, TEMPDBUP.</summary>
    Public ReadOnly DbupdateFelder As String() = {"DATEINAME C 20 0", "FELDNAME C 10 0", "FELDTYP C 1 0", "FELDLAENGE C 3 0", "FELDDECLEN C 2 0",
        "INHAUPTDB L 1 0", "INAENDDB L 1 0", "INKOMPLDB L 1 0", "VERKUERZEN L 1 0", "INFO C 40 0", "FKT_NEU C 60 0", "FKT_AEND C 60 0", "ID C 4 0"}

    ''' <summary>Field names and rows of a dBase III table (rows as the raw field texts).</summary>
    Public Function LiesDbf(ByVal datei As String, ByRef felder As List(Of String), ByRef laengen As List(Of Integer)) As List(Of String())
        ' Reads header and record lengths from offsets 8 and 10 and descriptors up to the 0x0D
        ' terminator. It then slices each record after its deletion-flag byte by the field
        ' lengths.
        Dim b As Byte() = File.ReadAllBytes(datei)
        Dim kopfLaenge As Integer = BitConverter.ToInt16(b, 8), satzLaenge As Integer = BitConverter.ToInt16(b, 10)
        felder = New List(Of String) : laengen = New List(Of Integer)
        Dim i As Integer = 32
        Do While b(i) <> &HD
            felder.Add(Encoding.ASCII.GetString(b, i, 11).TrimEnd(ChrW(0)))
            laengen.Add(b(i + 16))
            i += 32
        Loop
        Dim zeilen As New List(Of String())
        ' Row count comes from offset 4; records start at the header length, so any padding after
        ' the terminator is skipped.
        For s As Integer = 0 To BitConverter.ToInt32(b, 4) - 1
            Dim pos As Integer = kopfLaenge + s * satzLaenge + 1
            Dim z(felder.Count - 1) As String
            For j As Integer = 0 To felder.Count - 1
                z(j) = Encoding.GetEncoding(28591).GetString(b, pos, laengen(j))
                pos += laengen(j)
            Next
            zeilen.Add(z)
        Next
        Return zeilen
    End Function

    Public Function Protokoll(ByVal ordner As String, ByVal muster As String) As String
        ' All matching log files are joined with line feeds; with none the result is an empty
        ' string.
        Return String.Join(vbLf, Directory.GetFiles(ordner & "Debug/QuabeTraUpdate", muster).Select(Function(d) File.ReadAllText(d)))
    End Function

End Module
