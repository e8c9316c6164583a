' Imports dBase files into MariaDB, SQL Server or PostgreSQL over the shared connection
' _aidbConnection, and installs helper SQL functions in MariaDB. Public entry points first resolve
' the file path, either from the "Verzeichnisse"/"Dateien" entry of netzINI or from a passed
' folder. They then branch on _dbType to a backend-specific private method and throw for any other
' type. Nearly every method clears _lastException first and stores a caught exception there while
' returning False, so callers test the Boolean and then read _lastException. loadDBaseFileIntoTemp
' runs createTableFromDBaseFile before loadDBaseFile, and modifyBool is a separate pass over
' Logical columns.
Imports MySql.Data.MySqlClient
Imports System.Data.Common
Imports Npgsql

Partial Public Class HisConnection
    Implements IDisposable

    ''' <summary>
    ''' Runs the CREATE FUNCTION first and writes the version row in `his.routinen` only after that
    ''' succeeds. When newFunction is True it inserts the row, otherwise it updates the existing
    ''' one. Any failure is stored in _lastException and returns False. cmd must already carry an
    ''' open connection.
    ''' </summary>
    Private Function insertFunctionStrZeroMariaDB(ByRef cmd As MySqlCommand, Version As Integer, newFunction As Boolean) As Boolean
        _lastException = Nothing

        Try
            cmd.CommandText = "CREATE DEFINER=`root`@`127.0.0.1` FUNCTION strzero(`Wert` DOUBLE, `Länge` INT, `Nachkommastellen` INT)"
            cmd.CommandText += vbCrLf + "RETURNS TINYTEXT CHARSET utf8"
            cmd.CommandText += vbCrLf + "LANGUAGE Sql"
            cmd.CommandText += vbCrLf + "DETERMINISTIC"
            cmd.CommandText += vbCrLf + "NO SQL"
            cmd.CommandText += vbCrLf + "SQL SECURITY DEFINER"
            cmd.CommandText += vbCrLf + "BEGIN"
            cmd.CommandText += vbCrLf + "DECLARE result tinytext;"
            cmd.CommandText += vbCrLf + "DECLARE r tinytext;"
            ' Example with Wert 1234.5, Länge 8 and Nachkommastellen 2: format gives '1,234.50',
            ' removing the comma gives '1234.50', and lpad to 8+2+1 = 11 gives '00001234.50'. LPAD
            ' also cuts a longer string down to that length.
            cmd.CommandText += vbCrLf + "set r = format(Wert,Nachkommastellen);"
            cmd.CommandText += vbCrLf + "set r = replace(r,',','');"
            cmd.CommandText += vbCrLf + "set result = lpad( r, Länge+Nachkommastellen+1, '0');"
            cmd.CommandText += vbCrLf + "return result;"
            cmd.CommandText += vbCrLf + "END;"

            ' A plain CREATE fails if strzero already exists. In that case the catch returns False
            ' before his.routinen is touched.
            cmd.ExecuteNonQuery()
            If newFunction Then
                cmd.CommandText = "insert into `his.routinen` (`routine`,`version`) values ("
                cmd.CommandText += "'strzero'," + Version.ToString
                cmd.CommandText += ")"
            Else
                cmd.CommandText = "update `his.routinen` set `version` = " + Version.ToString()
                cmd.CommandText += " where `routine` = 'strzero'"
            End If
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Follows the same create-then-record pattern as the strzero installer, with the version row
    ''' keyed by 'isnumeric'.
    ''' </summary>
    Private Function insertFunctionIsNumericMariaDB(ByRef cmd As MySqlCommand, Version As Integer, newFunction As Boolean) As Boolean
        _lastException = Nothing

        Try
            ' Builds isnumeric(myString). It drops at most one leading sign, returns 0 when a
            ' second dot follows the first, and otherwise returns 1 only if nothing but digits and
            ' that one dot remains.
            cmd.CommandText = "CREATE DEFINER=`root`@`127.0.0.1` FUNCTION isnumeric(myString varchar(255))"
            cmd.CommandText += vbCrLf + "RETURNS bit"
            cmd.CommandText += vbCrLf + "LANGUAGE Sql"
            cmd.CommandText += vbCrLf + "DETERMINISTIC"
            cmd.CommandText += vbCrLf + "NO SQL"
            cmd.CommandText += vbCrLf + "SQL SECURITY DEFINER"
            cmd.CommandText += vbCrLf + "BEGIN"
            cmd.CommandText += vbCrLf + "DECLARE aString varchar(255);"
            cmd.CommandText += vbCrLf + "DECLARE bString varchar(255);"
            cmd.CommandText += vbCrLf + "DECLARE posPunkt int;"
            cmd.CommandText += vbCrLf + "set aString = myString;"
            cmd.CommandText += vbCrLf + "IF substring(myString,1,1) = '-' THEN"
            cmd.CommandText += vbCrLf + vbTab + "set aString = substr(myString,2);"
            cmd.CommandText += vbCrLf + "END IF;"
            cmd.CommandText += vbCrLf + "IF substring(myString,1,1) = '+' THEN"
            cmd.CommandText += vbCrLf + vbTab + "set aString = substr(myString,2);"
            cmd.CommandText += vbCrLf + "end if;"
            ' Example '-12.5': aString is '12.5', the dot is at 3 and bString is '5', so the check
            ' passes and the result is 1. For '1.2.3', bString is '2.3' and the function returns
            ' 0. Without a dot, bString stays NULL, so instr yields NULL, the comparison is not
            ' true, and the else branch runs.
            cmd.CommandText += vbCrLf + "set posPunkt = instr(aString,'.');"
            cmd.CommandText += vbCrLf + "if posPunkt > 0 then"
            cmd.CommandText += vbCrLf + vbTab + "set bString = substr(aString,posPunkt+1);"
            cmd.CommandText += vbCrLf + "end if;"
            cmd.CommandText += vbCrLf + "set posPunkt = instr(bString,'.');"
            cmd.CommandText += vbCrLf + "if posPunkt > 0 then"
            cmd.CommandText += vbCrLf + vbTab + "return 0;"
            cmd.CommandText += vbCrLf + "else"
            ' The pattern finds any character other than a digit or the dot, of which at most one
            ' is left here. An empty input contains no such character and therefore yields 1.
            cmd.CommandText += vbCrLf + vbTab + "return not regexp_instr(aString,'[^0-9.]');"
            cmd.CommandText += vbCrLf + "end if;"
            cmd.CommandText += vbCrLf + "END;"

            cmd.ExecuteNonQuery()
            If newFunction Then
                cmd.CommandText = "insert into `his.routinen` (`routine`,`version`) values ("
                cmd.CommandText += "'isnumeric'," + Version.ToString
                cmd.CommandText += ")"
            Else
                cmd.CommandText = "update `his.routinen` set `version` = " + Version.ToString()
                cmd.CommandText += " where `routine` = 'isnumeric'"
            End If
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns False and keeps the exception instead of throwing when the connection cannot be
    ''' opened.
    ''' </summary>
    Public Function open() As Boolean
        _lastException = Nothing

        Try
            _aidbConnection.Open()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Unlike open, an exception from Close is not caught and reaches the caller.
    ''' </summary>
    Public Sub close()
        _lastException = Nothing

        _aidbConnection.Close()
    End Sub
    ''' <summary>
    ''' Wenn in der Ausgangstabelle DBase-Boolfelder vorhanden sind, die Null sein können, muss,
    ''' da die Falseeinträge nicht mitgeladen werden, false eingetragen werden
    ''' </summary>
    Public Function modifyBool(dbaseFile As String, Tabelle As String, Optional Schema As String = "") As Boolean
        _lastException = Nothing

        ' dbaseFile is relative to the configured folder and is joined with a single backslash.
        Dim dbf As String = netzINI("Verzeichnisse")("Dateien") + "\" + dbaseFile

        ' The private methods take Schema before Tabelle, unlike this public signature.
        Select Case _dbType
            Case DBType.MariaDB
                Return modifyBoolMariaDB(dbf, Schema, Tabelle)
            Case DBType.SQLServer
                Return modifyBoolSQLServer(dbf, Schema, Tabelle)
            Case DBType.Postgres
                Return modifyBoolPostgres(dbf, Schema, Tabelle)
            Case Else
                Throw New Exception("Ungültiger Verbindungstyp")
        End Select
    End Function
    ''' <summary>
    ''' For each Logical field in the dBase header, it runs three statements on the target table in
    ''' order. First it sets NULL values to false, then it makes the column NOT NULL, and then it
    ''' sets the default to false. The update must come first, or the NOT NULL change fails on
    ''' existing nulls. The statements are not in a transaction, so a failure leaves earlier columns
    ''' already changed. An error whose text contains "truncated" counts as success and leaves
    ''' _lastException empty.
    ''' </summary>
    Private Function modifyBoolPostgres(dbaseFile As String, Schema As String, Tabelle As String) As Boolean
        _lastException = Nothing
        Dim dbf As DotNetDBF.DBFReader = Nothing
        Dim cmd As New NpgsqlCommand
        Dim write As New NpgsqlCommand
        Dim sCmd As String = ""

        Try
            getDictioFelder(Tabelle)
            cmd.Connection = _aidbConnection
            write.Connection = _aidbConnection

            ' Only the field definitions are read from the file; its records are not used here.
            dbf = New DotNetDBF.DBFReader(dbaseFile)
            Dim b As String = ""
            For spalte = 0 To dbf.Fields.Count - 1
                If dbf.Fields(spalte).DataTyp = DotNetDBF.NativeDbType.Logical Then
                    b = dbf.Fields(spalte).Name
                    'UPDATE [his.235].[dbo].[aufgaben] Set [erledigt] = 0 Where [erledigt] Is null
                    sCmd = "update "
                    ' Without a schema the table name stays unqualified and is resolved through
                    ' the server's search path.
                    If Schema = String.Empty Then
                        sCmd += Tabelle
                    Else
                        sCmd += Schema + "." + Tabelle
                    End If
                    ' Column names are lowercased because PostgreSQL folds unquoted identifiers to
                    ' lower case, so they match columns created unquoted.
                    sCmd += " set " + b.ToLower + " = false"
                    sCmd += " where " + b.ToLower + " is null"
                    cmd.CommandText = sCmd
                    ' 0 removes the command timeout, so large tables can take as long as needed.
                    cmd.CommandTimeout = 0
                    cmd.ExecuteNonQuery()
                    'Alter table [his.235].[dbo].[aufgaben] Alter Column [erledigt] BIT Not Null
                    sCmd = "alter table "
                    If Schema = String.Empty Then
                        sCmd += Tabelle
                    Else
                        sCmd += Schema + "." + Tabelle
                    End If
                    sCmd += " alter column " + b.ToLower + " set Not NULL"
                    cmd.CommandText = sCmd
                    cmd.CommandTimeout = 0
                    cmd.ExecuteNonQuery()
                    'Alter table aufgaben add constraint Df_aufgaben_erledigt Default(0) For erledigt
                    sCmd = "alter table "
                    If Schema = String.Empty Then
                        sCmd += Tabelle
                    Else
                        sCmd += Schema + "." + Tabelle
                    End If
                    sCmd += " alter column " + b.ToLower + " set default false"
                    cmd.CommandText = sCmd
                    cmd.CommandTimeout = 0
                    cmd.ExecuteNonQuery()
                End If
            Next
            Return True
        Catch ex As Exception
            If ex.ToString.Contains("truncated") Then
                Return True
            Else
                _lastException = ex
                Return False
            End If
        Finally
            If Not dbf Is Nothing Then
                dbf.Close()
                dbf.Dispose()
            End If
            write.Dispose()
            cmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Does the same three steps for SQL Server with bracketed names. It defaults to the dbo
    ''' schema, sets nulls to 0, changes the column to BIT NOT NULL and adds a named default
    ''' constraint.
    ''' </summary>
    Private Function modifyBoolSQLServer(dbaseFile As String, Schema As String, Tabelle As String) As Boolean
        _lastException = Nothing
        Dim dbf As DotNetDBF.DBFReader = Nothing
        Dim cmd As New SqlClient.SqlCommand
        Dim write As New SqlClient.SqlCommand
        Dim sCmd As String = ""

        Try
            getDictioFelder(Tabelle)
            cmd.Connection = _aidbConnection
            write.Connection = _aidbConnection

            dbf = New DotNetDBF.DBFReader(dbaseFile)
            Dim b As String = ""
            For spalte = 0 To dbf.Fields.Count - 1
                If dbf.Fields(spalte).DataTyp = DotNetDBF.NativeDbType.Logical Then
                    b = dbf.Fields(spalte).Name
                    'UPDATE [his.235].[dbo].[aufgaben] Set [erledigt] = 0 Where [erledigt] Is null
                    sCmd = "update "
                    If Schema = String.Empty Then
                        sCmd += "[dbo].[" + Tabelle + "]"
                    Else
                        sCmd += "[" + Schema + "].[" + Tabelle + "]"
                    End If
                    ' Field names are used as written in the dBase header, inside brackets.
                    sCmd += " Set [" + b + "] = 0"
                    sCmd += " where [" + b + "] Is null"
                    cmd.CommandText = sCmd
                    cmd.CommandTimeout = 0
                    cmd.ExecuteNonQuery()

                    'Alter table [his.235].[dbo].[aufgaben] Alter Column [erledigt] BIT Not Null
                    sCmd = "alter table "
                    If Schema = String.Empty Then
                        sCmd += "[dbo].[" + Tabelle + "]"
                    Else
                        sCmd += "[" + Schema + "].[" + Tabelle + "]"
                    End If
                    If dbf.Fields(spalte).DataTyp = DotNetDBF.NativeDbType.Logical Then
                        sCmd += " alter column [" + b + "] BIT Not NULL"
                    End If
                    cmd.CommandText = sCmd
                    cmd.CommandTimeout = 0
                    cmd.ExecuteNonQuery()
                    'Alter table aufgaben add constraint Df_aufgaben_erledigt Default(0) For erledigt
                    sCmd = "alter table "
                    If Schema = String.Empty Then
                        sCmd += "[dbo].[" + Tabelle + "]"
                    Else
                        sCmd += "[" + Schema + "].[" + Tabelle + "]"
                    End If

                    If dbf.Fields(spalte).DataTyp = DotNetDBF.NativeDbType.Logical Then
                        ' Example: table aufgaben with field erledigt gives constraint
                        ' DF_aufgaben_erledigt. Constraint names must be unique in a schema, so
                        ' running this again on the same table fails here and returns False,
                        ' unless the error text contains "truncated".
                        sCmd += " add constraint DF_" + Tabelle + "_" + b + " Default (0) For [" + b + "]"
                    End If

                    cmd.CommandText = sCmd
                    cmd.CommandTimeout = 0
                    cmd.ExecuteNonQuery()
                End If
            Next
            Return True
        Catch ex As Exception
            ' Text matching is on the whole exception string, including nested exceptions and
            ' stack text.
            If ex.ToString.Contains("truncated") Then
                Return True
            Else
                _lastException = ex
                Return False
            End If
        Finally
            If Not dbf Is Nothing Then
                dbf.Close()
                dbf.Dispose()
            End If
            write.Dispose()
            cmd.Dispose()
        End Try
    End Function
    Private Function modifyBoolMariaDB(dbaseFile As String, Schema As String, Tabelle As String) As Boolean
        _lastException = Nothing
        Dim dbf As DotNetDBF.DBFReader = Nothing
        Dim cmd As New MySqlCommand
        Dim write As New MySqlCommand
        Dim sCmd As String = ""

        Try
            Return True
        Catch ex As Exception
            If ex.ToString.Contains("truncated") Then
                Return True
            Else
                _lastException = ex
                Return False
            End If
        Finally
            If Not dbf Is Nothing Then
                dbf.Close()
                dbf.Dispose()
            End If
            write.Dispose()
            cmd.Dispose()
        End Try
    End Function
    Public Function createTableFromDBaseFile(dbaseFile As String, Tabelle As String, Optional Schema As String = "", Optional setInt As List(Of String) = Nothing, Optional CharAsVarchar As Boolean = True) As Boolean
        ' Example calls show how the schema is chosen: an empty Schema becomes dbo for SQL Server
        ' and public for PostgreSQL, while MariaDB receives it unchanged.
        _lastException = Nothing
        Dim dbTyp As DBType = _dbType

        ' Each call resolves the file against the configured "Dateien" folder.
        Dim dbf As String = netzINI("Verzeichnisse")("Dateien") + "\" + dbaseFile

        Select Case dbTyp
            Case DBType.MariaDB
                Return createTableFromDBaseFileMariaDB(dbf, Schema, Tabelle, setInt, CharAsVarchar)
            Case DBType.SQLServer
                ' setInt and CharAsVarchar are passed through unchanged to the backend-specific
                ' creator.
                Return createTableFromDBaseFileSQLServer(dbf, If(Schema = "", "dbo", Schema), Tabelle, setInt, CharAsVarchar)
            Case DBType.Postgres
                Return createTableFromDBaseFilePostgres(dbf, If(Schema = "", "public", Schema), Tabelle, setInt, CharAsVarchar)
            Case Else
                Throw New Exception("Ungültiger Verbindungstyp")
        End Select
    End Function
    ''' <summary>
    ''' This overload takes the folder explicitly and adds a backslash only when dbasePath does not
    ''' already end with one. For example, "C:\d" and "C:\d\" both give "C:\d\" plus the file name.
    ''' </summary>
    Public Function createTableFromDBaseFile(dbasePath As String, dbaseFile As String, Schema As String, Tabelle As String, Optional setInt As List(Of String) = Nothing, Optional CharAsVarchar As Boolean = True) As Boolean
        _lastException = Nothing
        Dim dbTyp As DBType = _dbType
        If dbasePath.EndsWith("\") Then
            dbaseFile = dbasePath + dbaseFile
        Else
            dbaseFile = dbasePath + "\" + dbaseFile
        End If


        Select Case dbTyp
            Case DBType.MariaDB
                Return createTableFromDBaseFileMariaDB(dbaseFile, Schema, Tabelle, setInt, CharAsVarchar)
            Case DBType.SQLServer
                ' Unlike the other overload, SQL Server gets Schema unchanged here, even when it
                ' is empty. Only PostgreSQL falls back to public.
                Return createTableFromDBaseFileSQLServer(dbaseFile, Schema, Tabelle, setInt, CharAsVarchar)
            Case DBType.Postgres
                Return createTableFromDBaseFilePostgres(dbaseFile, If(Schema = "", "public", Schema), Tabelle, setInt, CharAsVarchar)
            Case Else
                Throw New Exception("Ungültiger Verbindungstyp")
        End Select
    End Function
    ''' <summary>
    ''' Creates the target table first and loads only when that succeeds. On failure it returns
    ''' early, keeping the exception the creator stored. Existing rows are never deleted by this
    ''' path.
    ''' </summary>
    Public Function loadDBaseFileIntoTemp(dbaseFile As String, Tabelle As String, Schema As String, Optional setInt As List(Of String) = Nothing) As Boolean
        _lastException = Nothing
        Dim Folder As String = netzINI("Verzeichnisse")("Dateien")

        ' This uses the folder overload, so an empty Schema reaches SQL Server as empty rather
        ' than as dbo.
        If Not createTableFromDBaseFile(Folder, dbaseFile, Schema, Tabelle, setInt) Then Return False

        Return loadDBaseFile(Folder, dbaseFile, Tabelle, False, Schema)
    End Function
    ''' <summary>
    ''' Follows the same create-then-load sequence as the other overload, but with a caller-supplied
    ''' folder instead of the configured one.
    ''' </summary>
    Public Function loadDBaseFileIntoTemp(dbasePath As String, dbaseFile As String, Tabelle As String, Schema As String, Optional setInt As List(Of String) = Nothing) As Boolean
        _lastException = Nothing
        If Not createTableFromDBaseFile(dbasePath, dbaseFile, Schema, Tabelle, setInt) Then Return False

        Return loadDBaseFile(dbasePath, dbaseFile, Tabelle, False, Schema)
    End Function
    ''' <summary>
    ''' Resolves the configured folder and fills in the default schema per backend before
    ''' delegating.
    ''' </summary>
    Public Function loadDBaseFile(sourceFile As String, destinationTable As String, Optional deleteExisting As Boolean = False, Optional destinationSchema As String = "") As Boolean
        _lastException = Nothing
        Dim Folder As String = netzINI("Verzeichnisse")("Dateien")

        Select Case _dbType
            Case DBType.MariaDB
                Return loadDBaseFileMariaDB(Folder, sourceFile, destinationSchema, destinationTable, deleteExisting)
            Case DBType.SQLServer
                Return loadDBaseFileSQLServer(Folder, sourceFile, If(destinationSchema = "", "dbo", destinationSchema), destinationTable, deleteExisting)
            Case DBType.Postgres
                Return loadDBaseFilePostgres(Folder, sourceFile, If(destinationSchema = "", "public", destinationSchema), destinationTable, deleteExisting)
            Case Else
                Throw New Exception("Ungültiger Verbindungstyp")
        End Select
    End Function
    ''' <summary>
    ''' SQL Server gets destinationSchema unchanged here. Assigning to the function name makes that
    ''' the return value when the method ends.
    ''' </summary>
    Public Function loadDBaseFile(dBaseFolder As String, sourceFile As String, destinationTable As String, Optional deleteExisting As Boolean = False, Optional destinationSchema As String = "") As Boolean
        _lastException = Nothing

        Select Case _dbType
            Case DBType.SQLServer
                loadDBaseFile = loadDBaseFileSQLServer(dBaseFolder, sourceFile, destinationSchema, destinationTable, deleteExisting)
            Case DBType.MariaDB
                Return loadDBaseFileMariaDB(dBaseFolder, sourceFile, destinationSchema, destinationTable, deleteExisting)
            Case DBType.Postgres
                Return loadDBaseFilePostgres(dBaseFolder, sourceFile, If(destinationSchema = "", "public", destinationSchema), destinationTable, deleteExisting)
            Case Else
                Throw New Exception("Ungültiger Verbindungstyp")
        End Select
    End Function
    ''' <summary>
    ''' Converts the dBase records into a pipe-delimited text file in the temp folder, then hands
    ''' the file to importCSV2MariaDB. The file name is fixed, so every call shares the same temp
    ''' file.
    ''' </summary>
    Private Function loadDBaseFileMariaDB(dBaseFolder As String, sourceFile As String, destinationSchema As String,
                                          destinationTable As String, deleteExisting As Boolean) As Boolean
        _lastException = Nothing
        Dim tempFilePath As String = IO.Path.GetTempPath() + "dbasetemp.csv"
        Dim s As String = ""
        Dim dbReader As DotNetDBF.DBFReader = Nothing
        Dim t As String = String.Empty
        Dim f As String = String.Empty
        Dim delimiter As String = "|"
        Dim csvFile As IO.StreamWriter = Nothing
        Dim spalte As Integer
        Dim zeilennummer As Integer = 0
        Try

            ' Removes a leftover file from an earlier run before writing the new one.
            If IO.File.Exists(tempFilePath) Then IO.File.Delete(tempFilePath)

            dbReader = New DotNetDBF.DBFReader(dBaseFolder + "\" + sourceFile)
            ' Text fields are decoded with code page 437.
            dbReader.CharEncoding = Text.Encoding.GetEncoding(437)

            ' With no records it returns True without calling the import, so deleteExisting has no
            ' effect on an empty source.
            If dbReader.RecordCount > 0 Then
                ' The loop reads one record ahead and ends when NextRecord returns Nothing.
                Dim values() As Object = dbReader.NextRecord

                csvFile = New IO.StreamWriter(tempFilePath, False)
                ' CRLF on every system, as the import's line terminator expects.
                csvFile.NewLine = vbCrLf
                While Not values Is Nothing
                    zeilennummer += 1
                    If zeilennummer = 589 Then
                        Threading.Thread.Sleep(1)
                    End If
                    s = String.Empty
                    For spalte = 0 To dbReader.Fields.Count - 1
                        Dim field As DotNetDBF.DBFField = dbReader.Fields(spalte)
                        ' A field named az, in any letter case, is always written as 0, whatever
                        ' it holds.
                        If field.Name.ToLower() = "az" Then
                            s += "0"
                            s += delimiter

                        ElseIf values(spalte) Is DBNull.Value Then
                            s += "NULL"
                            s += delimiter
                        Else
                            Select Case field.DataTyp
                                Case DotNetDBF.NativeDbType.Character, DotNetDBF.NativeDbType.Memo 'Text
                                    ' Double quotes and the delimiter are removed from text so
                                    ' they cannot break a row. Backslashes are doubled, single
                                    ' quotes are backslash-escaped, and a double or single CRLF
                                    ' becomes \n. For example, a|b is written as ab.
                                    s += values(spalte).ToString.Replace(Chr(34), "").Replace(delimiter, "").Replace("\", "\\").Replace("'", "\'").Replace(vbCrLf + vbCrLf, "\n").Replace(vbCrLf, "\n")
                                    s += delimiter
                                ' The date is written as year/month/day without leading zeros.
                                Case DotNetDBF.NativeDbType.Date
                                    If values(spalte) IsNot Nothing Then
                                        Dim d As Date = values(spalte)
                                        If d.Year = 0 And d.Month = 0 And d.Day = 0 Then
                                            s += "NULL"
                                            s += delimiter
                                        Else
                                            s = s + d.Year.ToString + "/" + d.Month.ToString + "/" + d.Day.ToString
                                            s += delimiter
                                        End If
                                    Else
                                        s += "NULL"
                                        s += delimiter
                                    End If
                                Case DotNetDBF.NativeDbType.Numeric, DotNetDBF.NativeDbType.Float  'Real
                                    Select Case field.DecimalCounter
                                        ' Fields with no decimals go through Convert.ToInt64,
                                        ' which rounds a fraction to the nearest even integer. For
                                        ' example, 2.5 becomes 2 and 3.5 becomes 4.
                                        Case 0 'Integer
                                            s += Convert.ToInt64(values(spalte)).ToString
                                            s += delimiter
                                        Case Else
                                            ' A decimal comma from the current culture becomes a
                                            ' dot, so 3,75 is written as 3.75.
                                            s += values(spalte).ToString.Replace(",", ".")
                                            s += delimiter
                                    End Select
                                Case DotNetDBF.NativeDbType.Logical  'Boolean
                                    ' The bit column takes the field's bytes, so a Logical value
                                    ' is written as byte 1 or as \0 (NUL). Null has already been
                                    ' written as NULL (LOAD DATA knows only the capitals) above.
                                    If values(spalte) = True Then
                                        s += ChrW(1)
                                    Else
                                        s += "\0"
                                    End If
                                    s += delimiter
                                Case Else
                                    s += "null"
                                    s += delimiter
                            End Select
                        End If
                    Next
                    ' Only the delimiter after the last field is cut off.
                    s = s.Remove(s.Length - delimiter.Length)
                    ' WriteLine ends each row with the CRLF set above.
                    csvFile.WriteLine(s)
                    values = dbReader.NextRecord()
                End While

                ' The writer is closed before the import so the whole file is flushed and free to
                ' read.
                csvFile.Close()
                csvFile.Dispose()

                ' A failed import returns False with whatever state importCSV2MariaDB left. The
                ' temp file is not deleted here and stays until the next call removes it.
                If Not importCSV2MariaDB(destinationTable, destinationSchema, tempFilePath, delimiter, deleteExisting) Then
                    Return False
                End If
            Else
                Return True
            End If


            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            ' Runs on every exit path, so the reader is closed even after an early Return.
            If Not dbReader Is Nothing Then
                dbReader.Close()
                dbReader.Dispose()
            End If
            If Not csvFile Is Nothing Then
                csvFile.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Routes the CSV file to SQL Server or MariaDB; any other connection type throws
    ''' NotImplementedException. strSchema is passed on unchanged.
    ''' </summary>
    Public Function importCSVDatei(strFileName As String, strTable As String, Optional strSchema As String = "", Optional strDelimiter As String = "|", Optional bDeleteExistingData As Boolean = False) As Boolean
        _lastException = Nothing
        Select Case _dbType
            Case DBType.SQLServer
                importCSVDatei = importCSV2SqlServer(strTable, strSchema, strFileName, strDelimiter, bDeleteExistingData)
            Case DBType.MariaDB
                importCSVDatei = importCSV2MariaDB(strTable, strSchema, strFileName, strDelimiter, bDeleteExistingData)

            Case Else 'Postgres
                Throw New NotImplementedException
        End Select
    End Function
    ''' <summary>
    ''' Importiert CSV-Daten in eine MSSQL-Datenbank
    ''' </summary>
    Private Function importCSV2SqlServer(strTable As String, strSchema As String, strFileName As String, strDelimiter As String, bDeleteExistingData As Boolean) As Boolean
        ' Loads the whole file into an in-memory DataTable of untyped columns, then writes it with
        ' SqlBulkCopy, mapping columns by position. The first line sets the column count and is
        ' also added as a data row. SqlBulkCopy converts the string values to the destination
        ' column types, and a failed conversion ends in the catch.
        _lastException = Nothing
        Dim datenTabelle As New DataTable 'Daten aus CSV Datei
        Dim CSVZeile As String = Nothing
        Dim lineCount As Integer = 0
        Dim cmd As New SqlClient.SqlCommand

        Try

            ' The truncate runs before the file is read, so a read or copy failure afterwards
            ' leaves the table empty.
            If bDeleteExistingData Then
                cmd.Connection = _aidbConnection
                cmd.CommandTimeout = 0
                ' Uses a three-part name database.schema.table, so strSchema must not be empty
                ' here. The database name is bracketed, as it may contain a dot (his.235).
                cmd.CommandText = "truncate table [" + _aidbConnection.Database + "]." + strSchema + "." + strTable
                cmd.ExecuteNonQuery()
            End If

            'Daten mit StreamReader aus CSV Datei lesen
            Using sr As IO.StreamReader = IO.File.OpenText(strFileName)
                CSVZeile = sr.ReadLine()

                While (Not CSVZeile Is Nothing)
                    ' Only the first character of strDelimiter splits the line. Split never
                    ' returns an empty array, so a blank line becomes a row with one empty field.
                    Dim aktuelleZeile() As String = CSVZeile.Split(CChar(strDelimiter))

                    If (aktuelleZeile.Length > 0) Then 'Fehler vermeiden wenn es eine leere Datei ist.
                        If lineCount = 0 Then 'Erster Durchlauf, also Header

                            For Each planOutput In aktuelleZeile 'Um Datenspalten eins bis eins Spalten zuweisen zu können, wird jeder 
                                datenTabelle.Columns.Add(New DataColumn) 'Ausgabetabelle Spalten hinzugefügt
                            Next

                            lineCount += 1 'Schleifendurchlauf erhöhen
                        End If

                        Dim zeile As DataRow = datenTabelle.NewRow 'legt eine neue Datenzeile an

                        ' A line with more fields than the first line throws here. A line with
                        ' fewer fields leaves its remaining columns at their defaults.
                        zeile.ItemArray = aktuelleZeile 'Daten der aktuellen Datenzeile der neuen Ausgabezeile zuweisen

                        datenTabelle.Rows.Add(zeile) 'neue Ausgabezeile der Ausgabetabelle hinzufügen
                    End If

                    CSVZeile = sr.ReadLine() 'Nächste Zeile auswählen
                End While
            End Using

            'BulkCopy zum Daten hochladen verwenden
            Using blk As New SqlClient.SqlBulkCopy(_aidbConnection)
                'Spaltenmapping (da im BulkCopy spaltendefinierte Zuweisung / ColumnMapping)
                For lineCount = 0 To datenTabelle.Columns.Count - 1
                    blk.ColumnMappings.Add(lineCount, lineCount)
                Next

                ' The name is unbracketed, so it resolves in the connection's current database.
                blk.DestinationTableName = strSchema + "." + strTable 'Tabelle aus CSV Datei zuweisen
                blk.WriteToServer(datenTabelle) 'Bulk Copy zur SQL DB Server starten
            End Using

            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            cmd.Dispose()
        End Try
    End Function
End Class
