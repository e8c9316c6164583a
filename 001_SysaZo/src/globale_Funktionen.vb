''' <summary>
''' Datei-, INI- und Zahlenfunktionen, die alle VB-Teile teilen (in 001 geschrieben, von 018 verlinkt).
''' Dateinamen werden ohne Rücksicht auf Groß-/Kleinschreibung gesucht, wie unter Windows.
''' </summary>
<CLSCompliant(False)> Public Module globale_Funktionen

    ''' <summary>Ordner und Dateiname eines Pfads mit "\" oder "/" als Trennzeichen.</summary>
    Private Sub TeilePfad(ByVal strPfad As String, ByRef strOrdner As String, ByRef strName As String)
        strPfad = strPfad.Replace("\"c, IO.Path.DirectorySeparatorChar).Replace("/"c, IO.Path.DirectorySeparatorChar)
        strOrdner = IO.Path.GetDirectoryName(strPfad)
        If String.IsNullOrEmpty(strOrdner) Then strOrdner = "."
        strName = IO.Path.GetFileName(strPfad)
    End Sub

    ''' <summary>Alle Dateien, deren Name (ohne Groß-/Kleinschreibung) auf die Maske passt, mit Pfad.</summary>
    Private Function SucheDateien(ByVal strMaske As String) As List(Of String)
        Dim strOrdner As String = "", strName As String = ""
        Dim listDateien As New List(Of String)
        TeilePfad(strMaske, strOrdner, strName)
        If IO.Directory.Exists(strOrdner) Then
            For Each strDatei As String In IO.Directory.GetFiles(strOrdner)
                If IO.Path.GetFileName(strDatei).ToUpperInvariant Like strName.ToUpperInvariant Then listDateien.Add(strDatei)
            Next
        End If
        Return listDateien
    End Function

    ''' <summary>Der vorhandene Pfad zu einer Datei gleichen Namens, sonst der Pfad selbst.</summary>
    Private Function FindeDatei(ByVal strDatei As String) As String
        Dim strOrdner As String = "", strName As String = ""
        TeilePfad(strDatei, strOrdner, strName)
        If IO.File.Exists(IO.Path.Combine(strOrdner, strName)) Then Return IO.Path.Combine(strOrdner, strName)
        For Each strGefunden As String In SucheDateien(strDatei.Replace("*", "").Replace("?", ""))
            Return strGefunden
        Next
        Return IO.Path.Combine(strOrdner, strName)
    End Function

    Public Function GibtEsDatei(ByVal strDatei As String) As Boolean
        Return IO.File.Exists(FindeDatei(strDatei))
    End Function

    ''' <summary>Löscht eine Datei oder alle Dateien einer Maske (z.B. "*.ntx"); True, wenn keine übrig bleibt.</summary>
    Public Function LoescheDatei(ByVal strDatei As String, Optional ByVal oUnbenutzt As Object = Nothing) As Boolean
        Dim bOk As Boolean = True
        For Each strGefunden As String In SucheDateien(strDatei)
            Try
                IO.File.Delete(strGefunden)
            Catch ex As Exception
                bOk = False
            End Try
        Next
        Return bOk
    End Function

    Public Function DateiKopieren(ByVal strQuelle As String, ByVal strZiel As String, Optional ByVal oUnbenutzt As Object = Nothing) As Boolean
        Try
            IO.File.Copy(FindeDatei(strQuelle), strZiel.Replace("\"c, IO.Path.DirectorySeparatorChar), True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Die Namen (ohne Pfad) der Dateien, die auf die Maske passen, jeder Name einmal wie unter Windows:
    ''' eine zweite Schreibweise derselben Tabelle (ein Link X.DBF neben X.dbf) wird nicht noch einmal genannt.
    ''' </summary>
    Public Function SafeDir(ByVal strMaske As String, Optional ByVal iAttribute As FileAttribute = FileAttribute.Normal) As List(Of String)
        Dim listNamen As New List(Of String)
        For Each strDatei As String In SucheDateien(strMaske)
            If Not listNamen.Exists(Function(n) String.Equals(n, IO.Path.GetFileName(strDatei), StringComparison.OrdinalIgnoreCase)) Then listNamen.Add(IO.Path.GetFileName(strDatei))
        Next
        Return listNamen
    End Function

    ''' <summary>Zahl mit führenden Nullen auf die Länge gebracht; zu lange Zahlen werden zu Sternen.</summary>
    Public Function StrZero(ByVal nZahl As Long, ByVal iLaenge As Integer) As String
        Dim strZahl As String = Math.Abs(nZahl).ToString.PadLeft(iLaenge - If(nZahl < 0, 1, 0), "0"c)
        If nZahl < 0 Then strZahl = "-" & strZahl
        If strZahl.Length > iLaenge Then Return New String("*"c, iLaenge)
        Return strZahl
    End Function

    Private ReadOnly m_encOem As Text.Encoding = Text.Encoding.GetEncoding(850)
    Private ReadOnly m_encRoh As Text.Encoding = Text.Encoding.GetEncoding(28591)

    ''' <summary>Feldinhalt im OEM-Zeichensatz (ein Zeichen je Byte) in ANSI/Unicode.</summary>
    Public Function Oem2Ansi(ByVal strText As String, Optional ByVal bUnbenutzt As Boolean = False) As String
        If strText Is Nothing Then Return ""
        Return m_encOem.GetString(m_encRoh.GetBytes(strText))
    End Function

    ''' <summary>Text in den OEM-Zeichensatz (ein Zeichen je Byte) für das Feld.</summary>
    Public Function Ansi2Oem(ByVal strText As String) As String
        If strText Is Nothing Then Return ""
        Return m_encRoh.GetString(m_encOem.GetBytes(strText))
    End Function

    Public Function max(ByVal a As Integer, ByVal b As Integer) As Integer
        Return Math.Max(a, b)
    End Function

    Public Function max(ByVal a As Short, ByVal b As Short) As Short
        Return Math.Max(a, b)
    End Function

    Public Function max(ByVal a As Double, ByVal b As Double) As Double
        Return Math.Max(a, b)
    End Function

    Public Function min(ByVal a As Integer, ByVal b As Integer) As Integer
        Return Math.Min(a, b)
    End Function

    Public Function min(ByVal a As Short, ByVal b As Short) As Short
        Return Math.Min(a, b)
    End Function

    Public Function min(ByVal a As Double, ByVal b As Double) As Double
        Return Math.Min(a, b)
    End Function

    ''' <summary>Zahl am Anfang des Textes wie Val; leer oder ungültig gibt 0.</summary>
    Public Function HISValLong(ByVal strText As String) As Long
        If strText Is Nothing Then Return 0
        Dim dWert As Double = Fix(Val(strText))
        If dWert > Long.MaxValue OrElse dWert < Long.MinValue Then Return 0
        Return CLng(dWert)
    End Function

    Public Function HISValInt(ByVal strText As String) As Integer
        Dim nWert As Long = HISValLong(strText)
        If nWert > Integer.MaxValue OrElse nWert < Integer.MinValue Then Return 0
        Return CInt(nWert)
    End Function

    Public Function HISValShort(ByVal strText As String) As Short
        Dim nWert As Long = HISValLong(strText)
        If nWert > Short.MaxValue OrElse nWert < Short.MinValue Then Return 0
        Return CShort(nWert)
    End Function

    Public Function MideRen(ByVal strText As String) As Integer
        Return HISValInt(strText)
    End Function

    ''' <summary>Links mit Leerzeichen auf die Länge gebracht (längere Texte rechts gekürzt).</summary>
    Public Function padl(ByVal strText As String, ByVal iLaenge As Integer) As String
        strText = If(strText, "")
        If strText.Length > iLaenge Then Return strText.Substring(strText.Length - iLaenge)
        Return strText.PadLeft(iLaenge)
    End Function

    ''' <summary>Rechts mit Leerzeichen auf die Länge gebracht (längere Texte gekürzt).</summary>
    Public Function padr(ByVal strText As String, ByVal iLaenge As Integer) As String
        strText = If(strText, "")
        If strText.Length > iLaenge Then Return strText.Substring(0, iLaenge)
        Return strText.PadRight(iLaenge)
    End Function

    '#####################################################################################
    'INI-Dateien (verwaltet, da es unter Mono kein kernel32 gibt)
    '#####################################################################################
    Private ReadOnly m_encIni As Text.Encoding = Text.Encoding.GetEncoding(1252)

    ''' <summary>Wert eines Schlüssels; wie GetPrivateProfileString höchstens iLaenge - 1 Zeichen.</summary>
    Public Function HoleIniWert(ByVal strSektion As String, ByVal strSchluessel As String, ByVal strDefault As String, Optional ByVal iLaenge As Integer = 255, Optional ByVal strDatei As String = "") As String
        Dim strWert As String = strDefault
        Dim bInSektion As Boolean = False
        strDatei = FindeDatei(strDatei)
        If IO.File.Exists(strDatei) Then
            For Each strZeile As String In IO.File.ReadAllLines(strDatei, m_encIni)
                Dim strTrim As String = strZeile.Trim
                If strTrim.StartsWith("[") AndAlso strTrim.EndsWith("]") Then
                    bInSektion = String.Equals(strTrim.Substring(1, strTrim.Length - 2).Trim, strSektion, StringComparison.OrdinalIgnoreCase)
                ElseIf bInSektion AndAlso strTrim.Contains("=") AndAlso String.Equals(strTrim.Substring(0, strTrim.IndexOf("=")).Trim, strSchluessel, StringComparison.OrdinalIgnoreCase) Then
                    strWert = strTrim.Substring(strTrim.IndexOf("=") + 1).Trim
                    Exit For
                End If
            Next
        End If
        If strWert Is Nothing Then strWert = ""
        If iLaenge > 0 AndAlso strWert.Length > iLaenge - 1 Then strWert = strWert.Substring(0, iLaenge - 1)
        Return strWert
    End Function

    ''' <summary>Setzt einen Schlüssel; Sektion und Datei werden bei Bedarf angelegt.</summary>
    Public Function SchreibeIniWert(ByVal strSektion As String, ByVal strSchluessel As String, ByVal strWert As String, ByVal strDatei As String) As Boolean
        Dim listZeilen As New List(Of String)
        Dim iSektion As Integer = -1
        Dim iEnde As Integer = -1
        strDatei = FindeDatei(strDatei)
        If IO.File.Exists(strDatei) Then listZeilen.AddRange(IO.File.ReadAllLines(strDatei, m_encIni))
        For i As Integer = 0 To listZeilen.Count - 1
            Dim strTrim As String = listZeilen(i).Trim
            If strTrim.StartsWith("[") AndAlso strTrim.EndsWith("]") Then
                If iSektion >= 0 AndAlso iEnde < 0 Then iEnde = i
                If String.Equals(strTrim.Substring(1, strTrim.Length - 2).Trim, strSektion, StringComparison.OrdinalIgnoreCase) Then iSektion = i : iEnde = -1
            ElseIf iSektion >= 0 AndAlso iEnde < 0 AndAlso strTrim.Contains("=") AndAlso String.Equals(strTrim.Substring(0, strTrim.IndexOf("=")).Trim, strSchluessel, StringComparison.OrdinalIgnoreCase) Then
                listZeilen(i) = strSchluessel & "=" & strWert
                IO.File.WriteAllLines(strDatei, listZeilen.ToArray, m_encIni)
                Return True
            End If
        Next
        If iSektion < 0 Then
            listZeilen.Add("[" & strSektion & "]")
            listZeilen.Add(strSchluessel & "=" & strWert)
        Else
            If iEnde < 0 Then iEnde = listZeilen.Count
            ' Vor die Leerzeilen am Ende der Sektion
            Do While iEnde - 1 > iSektion AndAlso listZeilen(iEnde - 1).Trim = ""
                iEnde -= 1
            Loop
            listZeilen.Insert(iEnde, strSchluessel & "=" & strWert)
        End If
        Try
            IO.File.WriteAllLines(strDatei, listZeilen.ToArray, m_encIni)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
