' Reads and writes key=value entries grouped under [section] headers in a text INI file. Callers
' index the file by section and then by key, as in ini("SQLServer")("ServerList"). The Section
' object passes each request to IniReadValue or IniWriteValue, which call the profile functions
' with the path given to the constructor. A missing file, section or key reads as an empty string,
' and a write creates whichever of these is missing.
Imports System.Data.Common
Imports System.IO
Imports System.Text

''' <summary>
''' Each read and write goes straight to the file through the profile functions below. Nothing is
''' cached, and every index creates a new Section.
''' </summary>
Public Class IniFile 'Deklaration von WritePrivateProfileStringA() und 
    ' Managed in place of the KERNEL32.DLL functions, same names and arguments: sections and keys
    ' match without regard to case, a Nothing value deletes the key. The file is read and written in
    ' Windows-1252, the ANSI code page of the A functions, without a byte-order mark.
    Private Function WritePrivateProfileStringA(ByVal Section As String, ByVal key As String, ByVal val As String, ByVal filestrFilename As String) As Long 'GetPrivateProfileStringA() aus der 
        Dim lines As New List(Of String)
        If IO.File.Exists(filestrFilename) Then lines.AddRange(IO.File.ReadAllLines(filestrFilename, Encoding.GetEncoding(1252)))
        ' start is the matching header's line and ende the first line after that section, or the
        ' line count if the section is last. zeile is the last matching key line inside the
        ' section. A value of -1 means not found.
        Dim start As Integer = -1, ende As Integer = lines.Count, zeile As Integer = -1
        For i As Integer = 0 To lines.Count - 1
            Dim t As String = lines(i).Trim()
            If t.StartsWith("[") AndAlso t.Contains("]") Then
                ' Stops at the first header after the matching section, so only the first section
                ' of that name is searched.
                If start >= 0 Then ende = i : Exit For
                If String.Equals(t.Substring(1, t.IndexOf("]") - 1).Trim(), Section, StringComparison.OrdinalIgnoreCase) Then start = i
            ElseIf start >= 0 AndAlso t.Contains("=") AndAlso String.Equals(t.Substring(0, t.IndexOf("=")).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                zeile = i
            End If
        Next
        If val Is Nothing Then
            If zeile >= 0 Then lines.RemoveAt(zeile)
        ElseIf zeile >= 0 Then
            lines(zeile) = key & "=" & val
        ElseIf start >= 0 Then
            ' Blank lines at the end of the section are skipped so the new key follows the last
            ' entry. For "[A]", "x=1", a blank line, then "[B]", the new line goes right after x=1
            ' and the blank line before [B] stays.
            Do While ende > start + 1 AndAlso lines(ende - 1).Trim() = ""
                ende -= 1
            Loop
            lines.Insert(ende, key & "=" & val)
        Else
            ' No such section exists, so it is appended at the end of the file together with the
            ' key.
            lines.Add("[" & Section & "]")
            lines.Add(key & "=" & val)
        End If
        ' Each write rewrites the whole file with CRLF line ends.
        IO.File.WriteAllText(filestrFilename, String.Join(vbCrLf, lines) & vbCrLf, Encoding.GetEncoding(1252))
        Return 1
    End Function
    Private Function GetPrivateProfileStringA(ByVal Section As String, ByVal key As String, ByVal def As String, ByVal retVal As StringBuilder, ByVal size As Integer, ByVal filestrFilename As String) As Integer 'KERNEL32.DLL
        Dim wert As String = def
        If IO.File.Exists(filestrFilename) Then
            Dim inSection As Boolean = False
            For Each zeile As String In IO.File.ReadAllLines(filestrFilename, Encoding.GetEncoding(1252))
                Dim t As String = zeile.Trim()
                If t.StartsWith("[") AndAlso t.Contains("]") Then
                    ' Each header decides anew whether the following lines belong to the wanted
                    ' section, and the first matching key wins.
                    inSection = String.Equals(t.Substring(1, t.IndexOf("]") - 1).Trim(), Section, StringComparison.OrdinalIgnoreCase)
                ElseIf inSection AndAlso t.Contains("=") AndAlso String.Equals(t.Substring(0, t.IndexOf("=")).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                    ' Quotes around the whole value are dropped, as the Win32 function does.
                    wert = t.Substring(t.IndexOf("=") + 1).Trim()
                    If wert.Length > 1 AndAlso (wert(0) = """"c OrElse wert(0) = "'"c) AndAlso wert(wert.Length - 1) = wert(0) Then wert = wert.Substring(1, wert.Length - 2)
                    Exit For
                End If
            Next
        End If
        ' The value is cut to size - 1 characters. IniReadValue passes 255, so at most 254
        ' characters come back.
        If wert.Length > size - 1 Then wert = wert.Substring(0, size - 1)
        retVal.Length = 0
        retVal.Append(wert)
        Return wert.Length
    End Function
    Private strFilename As String
    Public Sub New(INIstrFilename As String)
        strFilename = INIstrFilename
    End Sub
    ''' <summary>
    ''' Each access returns a new Section that holds only the name and this file, no data.
    ''' </summary>
    Default Public ReadOnly Property Sektion(Section As String) As Section
        Get
            Return New Section(Section, Me)
        End Get
    End Property
    Protected Sub IniWriteValue(ByVal Section As String, ByVal Key As String, ByVal Value As String) 'Sub zum Speichern eines Schlüssels
        WritePrivateProfileStringA(Section, Key, Value, strFilename)
    End Sub
    Protected Function IniReadValue(ByVal Section As String, ByVal Key As String) As String 'Function zum Auslesen eines Schlüssels
        Dim SB As New System.Text.StringBuilder(255)
        GetPrivateProfileStringA(Section, Key, "", SB, 255, strFilename)
        Return SB.ToString()
    End Function
    Public Class Section
        Private Name As String
        Private File As IniFile
        Public Sub New(ByVal name As String, ByVal file As IniFile)
            Me.Name = name
            Me.File = file
        End Sub
        Default Public Property Item(ByVal Key As String) As String
            Get
                Return File.IniReadValue(Name, Key)
            End Get
            Set(ByVal value As String)
                ' Writes only when the new value differs from the stored one, which saves a
                ' rewrite. A missing key reads as "", so assigning "" to it writes nothing, while
                ' assigning Nothing to a key that has a value deletes that key.
                If value <> Me(Key) Then
                    File.IniWriteValue(Name, Key, value)
                End If
            End Set
        End Property

        Public Function GetStr(Key As String, Optional DefaultValue As String = "") As String
            Dim X As String = File.IniReadValue(Name, Key)
            If X = "" Then
                Return DefaultValue
            Else
                Return X
            End If
        End Function

        ''' <summary>
        ''' An empty or missing value returns DefaultValue. Non-numeric text makes Convert.ToInt32
        ''' throw FormatException.
        ''' </summary>
        Public Function GetInt(Key As String, Optional DefaultValue As Integer = 0) As Integer
            Dim X As String = File.IniReadValue(Name, Key)
            If X = "" Then
                Return DefaultValue
            Else
                Return Convert.ToInt32(X)
            End If
        End Function
    End Class
End Class
