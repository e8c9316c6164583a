' Reads index definitions from a "dictio" source and uses them to build a MariaDB table from a
' dBase file. getDictioIndices queries the dictio table on the active MariaDB, SQL Server or
' Postgres connection. It splits each stored key expression into its parts and extracts the field
' names used in them. getDictioFelder does a similar but simpler extraction from a dictio.dbf
' file. createTableFromDBaseFileMariaDB calls it first, so that character fields used in an index
' keep fixed-width Char columns. Failures are kept in _lastException and reported as False or
' Nothing rather than rethrown, so callers must check the return value.
Imports System.Data.Common
Imports System.Windows.Forms
Imports DotNetDBF
Imports MySql.Data.MySqlClient

Partial Public Class HisConnection
    Implements IDisposable


    ''' <summary>
    ''' Clears Indices, then adds one DictioStruktur per dictio row whose Datei matches Tabelle. The
    ''' three database branches share the same parsing and differ only in command type, the schema
    ''' prefix and the result when nothing matches. Returns True on success and False after any
    ''' exception, with the exception kept in _lastException.
    ''' </summary>
    Private Function getDictioIndices(Tabelle As String, ByRef Indices As List(Of DictioStruktur), Optional ByVal Schema As String = "") As Boolean
        Dim Productivcmd As DbCommand = Nothing
        Dim daten As DbDataReader = Nothing
        Dim command As String = ""
        Dim dateiParameter As DbParameter = Nothing

        Try
            Indices.Clear()

            Select Case _dbType
                Case DBType.MariaDB
                    command = "Select * from dictio where upper(Datei) = @datei"
                    Productivcmd = New MySqlCommand()
                    Productivcmd.Connection = Me._aidbConnection
                    Productivcmd.CommandText = command
                    dateiParameter = Productivcmd.CreateParameter()
                    dateiParameter.ParameterName = "@datei"
                    ' The name is uppercased before ".DBF" is removed, so "kunden.dbf" becomes
                    ' "KUNDEN" and matches the upper(Datei) comparison in the query.
                    dateiParameter.Value = Tabelle.ToUpper.Replace(".DBF", "")
                    Productivcmd.Parameters.Add(dateiParameter)
                    daten = Productivcmd.ExecuteReader()

                    ' When nothing matches, the MariaDB branch returns True with Indices left
                    ' empty.
                    If Not daten.HasRows Then
                        daten.Close()
                        Return True
                    End If
                    Do While daten.Read
                        Dim neuerIndex As New HisConnection.DictioStruktur
                        ' Columns are read by ordinal: column 1 holds the index name and column 2
                        ' the key expression.
                        neuerIndex.Name = daten.GetString(1)
                        Dim Einzelindices As New List(Of String)
                        Dim s As String = daten.GetString(2)
                        Dim k As Integer = 0
                        Dim s1 As Integer
                        s1 = 0
                        For i As Integer = 1 To s.Length - 1
                            If s.Substring(i, 1) = "(" Then k += 1
                            If s.Substring(i, 1) = ")" Then k -= 1
                            If s.Substring(i, 1) = "+" And k = 0 Then
                                Einzelindices.Add(s.Substring(s1, i - s1))
                                s1 = i + 1
                            End If

                        Next
                        ' Adds the remainder after the last top-level "+". This runs even for an
                        ' empty expression, which yields a single empty part.
                        Einzelindices.Add(s.Substring(s1, s.Length - s1))


                        For Each einExpression In Einzelindices
                            Dim neueFelder As New FeldStruktur()
                            ' Feld keeps the whole part with empty "()" removed, e.g. "RECNO()"
                            ' becomes "RECNO".
                            neueFelder.Feld = einExpression.Replace("()", "")
                            ' A part can still contain "+" inside parentheses, e.g. "STR(A+B)", so
                            ' it is split again. Each piece is then cut at "(" so that
                            ' "UPPER(NAME)" gives "UPPER" and "NAME)".
                            Dim felder() As String = Split(einExpression, "+")
                            For Each fa As String In felder
                                Dim teile() As String = fa.Split("(")
                                For Each feldname In teile
                                    Select Case feldname.ToUpper
                                        ' Known function names are skipped, so the first other
                                        ' token is taken as the field name.
                                        Case "DTOS", "STR", "FABTRIM", "UPPER", "STRZERO", "SUBSTR", "RECNO", "IIF", "VAL", "LEFT", "DESCEND"
                                        Case Else
                                            ' Splitting on "," drops further function arguments:
                                            ' "SUBSTR(KDNR,1,5)" gives "KDNR,1,5)" and then
                                            ' "KDNR". Trailing ")" and the "=J"/"='J'" suffixes
                                            ' are removed before the name is stored.
                                            Dim spl As String() = feldname.Split(",")

                                            If neueFelder.Feldnamen.Contains(spl(0).Replace(")", "")) Then
                                                ' At most one field name is taken from each "+"
                                                ' piece, whether it is new or already listed.
                                                Exit For
                                            End If
                                            neueFelder.Feldnamen.Add(spl(0).Replace(")", "").Replace("=J", "").Replace("='J'", ""))
                                            Exit For
                                    End Select
                                Next
                            Next
                            neuerIndex.Felder.Add(neueFelder)
                        Next
                        Indices.Add(neuerIndex)
                    Loop
                    daten.Close()
                Case DBType.SQLServer
                    ' Without a schema the dictio table is read from dbo. The schema name is
                    ' bracket-quoted and placed directly into the SQL text.
                    command = "Select * from [" & If(Schema = "", "dbo", Schema) & "].[dictio] where upper(Datei) = @datei"
                    Productivcmd = New SqlClient.SqlCommand()
                    Productivcmd.Connection = _aidbConnection
                    Productivcmd.CommandText = command
                    dateiParameter = Productivcmd.CreateParameter()
                    dateiParameter.ParameterName = "@datei"
                    dateiParameter.Value = Tabelle.ToUpper.Replace(".DBF", "")
                    Productivcmd.Parameters.Add(dateiParameter)
                    daten = Productivcmd.ExecuteReader()
                    ' Unlike the MariaDB branch, SQL Server returns False when no dictio row
                    ' matches.
                    If Not daten.HasRows Then
                        daten.Close()
                        Return False
                    End If
                    Do While daten.Read
                        Dim neuerIndex As New HisConnection.DictioStruktur
                        neuerIndex.Name = daten.GetString("1")
                        Dim Einzelindices As New List(Of String)
                        Dim s As String = daten.GetString("2")
                        Dim k As Integer = 0
                        Dim s1 As Integer
                        s1 = 0
                        For i As Integer = 1 To s.Length - 1
                            If s.Substring(i, 1) = "(" Then k += 1
                            If s.Substring(i, 1) = ")" Then k -= 1
                            If s.Substring(i, 1) = "+" And k = 0 Then
                                Einzelindices.Add(s.Substring(s1, i - s1))
                                s1 = i + 1
                            End If

                        Next
                        Einzelindices.Add(s.Substring(s1, s.Length - s1))
                        For Each einExpression In Einzelindices
                            Dim neueFelder As New FeldStruktur()
                            neueFelder.Feld = einExpression.Replace("()", "")
                            Dim felder() As String = Split(einExpression, "+")
                            For Each fa As String In felder
                                Dim teile() As String = fa.Split("(")
                                For Each feldname In teile
                                    Select Case feldname.ToUpper
                                        Case "DTOS", "STR", "FABTRIM", "UPPER", "STRZERO", "SUBSTR", "RECNO", "IIF", "VAL", "LEFT", "DESCEND"
                                        Case Else
                                            Dim spl As String() = feldname.Split(",")

                                            If neueFelder.Feldnamen.Contains(spl(0).Replace(")", "")) Then
                                                Exit For
                                            End If


                                            neueFelder.Feldnamen.Add(spl(0).Replace(")", "").Replace("=J", "").Replace("='J'", ""))
                                            Exit For

                                    End Select
                                Next

                            Next
                            neuerIndex.Felder.Add(neueFelder)
                        Next
                        Indices.Add(neuerIndex)

                    Loop

                    daten.Close()
                Case DBType.Postgres
                    ' Postgres defaults to the public schema. A given schema is inserted unquoted.
                    If Schema = "" Then
                        command = "Select * from public.dictio where upper(Datei) = @datei"
                    Else
                        command = "Select * from " & Schema & ".dictio where upper(Datei) = @datei"
                    End If
                    Productivcmd = New Npgsql.NpgsqlCommand()
                    Productivcmd.Connection = _aidbConnection
                    Productivcmd.CommandText = command
                    dateiParameter = Productivcmd.CreateParameter()
                    dateiParameter.ParameterName = "@datei"
                    dateiParameter.Value = Tabelle.ToUpper.Replace(".DBF", "")
                    Productivcmd.Parameters.Add(dateiParameter)
                    daten = Productivcmd.ExecuteReader()

                    ' Postgres also returns False when no row matches.
                    If Not daten.HasRows Then
                        daten.Close()
                        Return False
                    End If
                    Do While daten.Read
                        Dim neuerIndex As New HisConnection.DictioStruktur
                        neuerIndex.Name = daten.GetString("1")
                        Dim Einzelindices As New List(Of String)
                        Dim s As String = daten.GetString("2")
                        Dim k As Integer = 0
                        Dim s1 As Integer
                        s1 = 0
                        For i As Integer = 1 To s.Length - 1
                            If s.Substring(i, 1) = "(" Then k += 1
                            If s.Substring(i, 1) = ")" Then k -= 1
                            If s.Substring(i, 1) = "+" And k = 0 Then
                                Einzelindices.Add(s.Substring(s1, i - s1))
                                s1 = i + 1
                            End If

                        Next
                        Einzelindices.Add(s.Substring(s1, s.Length - s1))
                        For Each einExpression In Einzelindices
                            Dim neueFelder As New FeldStruktur()
                            neueFelder.Feld = einExpression.Replace("()", "")
                            Dim felder() As String = Split(einExpression, "+")
                            For Each fa As String In felder
                                Dim teile() As String = fa.Split("(")
                                For Each feldname In teile
                                    Select Case feldname.ToUpper
                                        Case "DTOS", "STR", "FABTRIM", "UPPER", "STRZERO", "SUBSTR", "RECNO", "IIF", "VAL", "LEFT", "DESCEND"
                                        Case Else
                                            Dim spl As String() = feldname.Split(",")

                                            If neueFelder.Feldnamen.Contains(spl(0).Replace(")", "")) Then
                                                Exit For
                                            End If


                                            neueFelder.Feldnamen.Add(spl(0).Replace(")", "").Replace("=J", "").Replace("='J'", ""))
                                            Exit For

                                    End Select
                                Next

                            Next
                            neuerIndex.Felder.Add(neueFelder)
                        Next
                        Indices.Add(neuerIndex)

                    Loop

                    daten.Close()
                Case Else
                    ' Any other database type ends up in the Catch block and the method returns
                    ' False.
                    Throw New Exception("unbekannter Datenbantyp")

            End Select

            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            ' The Finally block also runs after the early returns, so the reader is closed and the
            ' command disposed on every path.
            If Not daten Is Nothing Then
                If daten.IsClosed = False Then daten.Close()

            End If

            If Not Productivcmd Is Nothing Then Call Productivcmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Scans every record of dictio.dbf and collects the uppercased, trimmed and de-duplicated
    ''' field names from the key expressions of records whose first column equals Tabelle. The
    ''' comparison ignores case and trims Tabelle. Returns Nothing after showing the exception in a
    ''' message box.
    ''' </summary>
    Private Function getDictioFelder(Tabelle As String) As List(Of String)
        ' The directory comes from the "Dateien" entry of the "Verzeichnisse" section of netzINI.
        Dim dictioFile As String = Me.netzINI("Verzeichnisse")("Dateien") & "\dictio.dbf"
        Dim dictio As New DotNetDBF.DBFReader(dictioFile)
        Dim ergebnis As New List(Of String)
        Dim datensatz As Object()
        Try
            datensatz = dictio.NextRecord()
            While Not datensatz Is Nothing
                If datensatz(0).ToString.ToUpper = Tabelle.ToUpper.Trim Then
                    ' This split ignores parentheses, so "STR(A+B)" becomes "STR(A" and "B)".
                    Dim felder() As String = Split(datensatz(2), "+")
                    For Each fa As String In felder
                        ' Any piece that mentions RECNO is skipped and contributes no field name.
                        If fa.ToUpper.Contains("RECNO") Then
                            Continue For
                        End If

                        Dim feldname As String = fa.ToUpper
                        ' Takes the first "("-separated bit that ends in ")". "DTOS(DATUM)" gives
                        ' "DATUM)", which becomes "DATUM". "UPPER(LEFT(NAME,3))" reaches
                        ' "NAME,3))", and the comma split gives "NAME". A piece without "(" is
                        ' used as it stands.
                        If feldname.Contains("(") Then
                            Dim i() As String = Split(feldname, "(")
                            For Each bit As String In i
                                If bit.EndsWith(")") Then
                                    If bit.Contains(",") Then
                                        feldname = Split(bit, ",")(0)
                                        Exit For
                                    Else
                                        feldname = bit.Replace(")", "")
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                        If Not ergebnis.Contains(feldname.Trim) Then ergebnis.Add(feldname.Trim)
                    Next
                End If

                ' NextRecord returns Nothing after the last record, which ends the loop.
                datensatz = dictio.NextRecord()
            End While
            Return ergebnis
        Catch ex As Exception
            _lastException = ex
            MessageBox.Show(ex.ToString)
            Return Nothing
        Finally
            If Not dictio Is Nothing Then
                dictio.Close()
                dictio.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Drops the target table, then creates it with one column per field of the dBase file, in the
    ''' file's field order. Each column gets a COMMENT holding the original dBase length, or
    ''' "length,decimals" for decimal columns. Returns False on any failure, with the exception kept
    ''' in _lastException.
    ''' </summary>
    Private Function createTableFromDBaseFileMariaDB(dbaseFile As String, Schema As String, Tabelle As String, setInt As List(Of String), CharAsVarchar As Boolean) As Boolean

        ''' Erzeugt eine Tabelle auf Grundlage der angegebennen Datei.

        _lastException = Nothing
        Dim Dbasedatei As DotNetDBF.DBFReader = Nothing
        Dim cmdDBase As New MySqlCommand
        Dim cmdDBasecheck As New MySqlCommand
        Dim Dictiofelder As List(Of String)
        Dim Command As String = ""
        Try
            ' Index field names are needed before any column type is chosen. A Nothing result
            ' means dictio.dbf could not be read, and the method stops before dropping anything.
            Dictiofelder = getDictioFelder(Tabelle)
            If Dictiofelder Is Nothing Then Return False
            cmdDBase.Connection = _aidbConnection
            cmdDBasecheck.Connection = _aidbConnection
            Dbasedatei = New DotNetDBF.DBFReader(dbaseFile)
            If Schema = String.Empty Then
                cmdDBasecheck.CommandText = "drop table If exists " & Tabelle
            Else
                cmdDBasecheck.CommandText = "drop table If exists `" & Schema & "." & Tabelle & "`"
            End If
            ' The drop runs before the CREATE command is built, so a later failure, such as an
            ' unknown field type, leaves the table removed and not recreated.
            cmdDBasecheck.ExecuteNonQuery()
            Command = "create table If Not exists `"
            If Schema = String.Empty Then
                Command &= Tabelle
            Else
                Command &= Schema & "." & Tabelle
            End If
            Command &= "` ("
            Dim Datentyp As NativeDbType
            Dim Laenge As Integer = 0
            Dim DatenTypName As String = ""
            Dim first As Boolean = True
            For i = 0 To Dbasedatei.Fields.Count - 1
                If Not first Then
                    Command &= ","
                End If

                DatenTypName = Dbasedatei.Fields(i).Name

                Laenge = Dbasedatei.Fields(i).FieldLen
                Datentyp = Dbasedatei.Fields(i).DataTyp
                Command &= "`" & DatenTypName & "`"
                ' setInt entries are compared with the lowercased field name, so they must be
                ' lowercase to match. A listed field becomes bigint whatever its dBase type, and
                ' it gets no COMMENT.
                If Not setInt Is Nothing AndAlso setInt.Count > 0 AndAlso setInt.Contains(DatenTypName.ToLower) Then
                    Command &= " bigint"

                ElseIf DatenTypName = "AZ" Then
                    ' A field named exactly "AZ" is always Char(4), regardless of its dBase type
                    ' or length.
                    Command &= " Char(4)"
                Else
                    Select Case Datentyp
                        Case NativeDbType.Double
                            Command &= " double null default null"
                            Command &= " COMMENT '" & Laenge.ToString & "'"
                        Case NativeDbType.Char
                            ' getDictioFelder returns uppercase names, so this match depends on
                            ' the dBase field name being uppercase. A matched field stays fixed
                            ' Char even when CharAsVarchar is True. For example, a length-30 field
                            ' that is not in any index becomes "Varchar (30)" when CharAsVarchar
                            ' is True.
                            If Dictiofelder.Contains(DatenTypName) Then
                                Command &= " Char (" & Laenge.ToString & ") null default null"
                            Else
                                If CharAsVarchar Then
                                    Command &= " Varchar (" & Laenge.ToString & ") null default null"
                                Else
                                    Command &= " Char (" & Laenge.ToString & ") null default null"
                                End If

                            End If
                            Command &= " COMMENT '" & Laenge.ToString & "'"
                        Case NativeDbType.Timestamp, NativeDbType.Date
                            Command &= " datetime null default null"
                            Command &= " COMMENT '" & Laenge.ToString & "'"
                        Case NativeDbType.Float
                            Command &= " float null default null"
                            Command &= " COMMENT '" & Laenge.ToString & "'"
                        Case NativeDbType.Numeric
                            ' A numeric field with no decimals becomes bigint. N 10,2 becomes
                            ' "decimal (10,2)" with COMMENT '10,2'.
                            Dim decimalstellen As Integer = Dbasedatei.Fields(i).decimalCount
                            If decimalstellen = 0 Then
                                Command &= " bigint"
                                Command &= " COMMENT '" & Dbasedatei.Fields(i).FieldLen.ToString & "'"
                            Else
                                Command &= " decimal (" & Laenge.ToString & "," & decimalstellen.ToString & ") null default null"
                                Command &= " COMMENT '" & Laenge.ToString & "," & decimalstellen.ToString & "'"
                            End If
                        Case NativeDbType.Logical
                            ' Logical fields are the only mapped dBase type that is not nullable;
                            ' they default to bit 0.
                            Command &= " bit not null default b'0'"
                            Command &= " COMMENT '" & Laenge.ToString & "'"
                        Case NativeDbType.Memo
                            Command &= " text"
                            Command &= " COMMENT '" & Laenge.ToString & "'"
                        Case Else
                            ' Throwing here skips the CREATE, and the Catch returns False.
                            Throw New Exception("Unbekannter Datentyp " & CType(Datentyp, Integer) & " bei " & DatenTypName)
                    End Select

                End If

                first = False
            Next
            ' The table named "benutzer" gets six extra bigint columns that have no counterpart in
            ' the dBase file.
            If Tabelle.ToLower = "benutzer" Then
                Command &= ", sp_quabetra bigint null"
                Command &= ", sp_setup bigint not null default 0"
                Command &= ", sp_etc1 bigint not null default 0"
                Command &= ", sp_versand bigint not null default 0"
                Command &= ", sp_etc2 bigint not null default 0"
                Command &= ", sp_kunden bigint not null default 0"
            End If
            Command &= ")"

            cmdDBase.CommandText = Command
            cmdDBase.ExecuteNonQuery()

            Return True
        Catch ex As Exception
            _lastException = ex
            Return False

        Finally
            ' Closes the dBase reader and disposes both commands whether creation succeeded or
            ' failed.
            If Not Dbasedatei Is Nothing Then
                Dbasedatei.Close()
                Dbasedatei.Dispose()

            End If
            Call cmdDBasecheck.Dispose()
            Call cmdDBase.Dispose()

        End Try

    End Function

End Class
