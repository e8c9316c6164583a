Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports Npgsql
Imports System.Text
Imports System.IO
Imports System.Threading
Imports DotNetDBF

Partial Public Class HisConnection
    Implements IDisposable

#Region "Properties"

#End Region

#Region "Füllen von Textdateien in Datentabellen"

#End Region

#Region "Schemainformationen aufbereiten"

    ''' <summary>
    ''' Einlesen der Felder und Trage sie in die Tabelle TableFields ein.
    ''' </summary>
    Private Function getFieldsSQLServer(Schema As String, Tabelle As String,
                            ByRef TableFields As List(Of FieldsDefinition)) As Boolean
        ' Reads column metadata for one SQL Server table from INFORMATION_SCHEMA and appends a
        ' FieldsDefinition per column to the caller's list. Entries already in the list are kept.
        ' Returns True on success; on failure it returns False and leaves the exception in
        ' _lastException, so callers must check the result rather than catch.
        Dim cmd As New SqlCommand
        Dim rdr As SqlDataReader = Nothing

        _lastException = Nothing

        Try
            cmd.Connection = _aidbConnection
            ' Because CHARACTER_MAXIMUM_LENGTH and NUMERIC_PRECISION are wrapped in isnull, a
            ' numeric column arrives with length 0 and a text column with precision 0, rather than
            ' DBNull.
            cmd.CommandText = "SELECT COLUMN_NAME, DATA_TYPE,isnull(CHARACTER_MAXIMUM_LENGTH,0),isnull(NUMERIC_PRECISION,0)"
            cmd.CommandText += " FROM INFORMATION_SCHEMA.columns WHERE "
            cmd.CommandText += " TABLE_CATALOG = @catalog"
            cmd.CommandText += " and TABLE_SCHEMA = @schema"
            cmd.CommandText += " and TABLE_NAME = @table"
            ' The catalog filter uses the database of the current connection, so only tables of
            ' the database the connection is logged into are found. _aidbConnection must be an
            ' open SqlConnection here.
            cmd.Parameters.AddWithValue("@catalog", _aidbConnection.Database)
            ' A Nothing schema or table name becomes an empty string, which matches no row, so the
            ' list stays unchanged and the method still returns True.
            cmd.Parameters.AddWithValue("@schema", If(Schema, String.Empty))
            cmd.Parameters.AddWithValue("@table", If(Tabelle, String.Empty))

            rdr = cmd.ExecuteReader()

            While rdr.Read()
                Dim field As FieldsDefinition = New FieldsDefinition()
                field.Name = rdr.GetString(0)
                field.Typ = rdr.GetString(1)
                ' Size and Precision are only set together. A column that yields no rows' worth of
                ' values keeps whatever defaults FieldsDefinition has.
                If rdr.GetValue(2) IsNot DBNull.Value Then
                    field.Size = CInt(rdr.GetValue(2))
                    field.Precision = CInt(rdr.GetValue(3))
                End If
                TableFields.Add(field)
            End While
            rdr.Close()
            rdr.Dispose()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            ' Covers the exception path, where the reader may still be open when the catch returns
            ' False.
            If rdr IsNot Nothing AndAlso rdr.IsClosed = False Then rdr.Close()
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' MariaDB/MySQL counterpart of getFieldsSQLServer. Unlike that method, it clears the caller's
    ''' list first, so the list holds only the columns of this table. Errors are reported the same
    ''' way, through the False result and _lastException.
    ''' </summary>
    Private Function getFieldsMariaDB(Tabelle As String,
                            ByRef TableFields As List(Of FieldsDefinition)) As Boolean
        Dim cmd As New MySqlCommand()
        Dim field As FieldsDefinition

        Dim rdr As MySqlDataReader = Nothing
        _lastException = Nothing

        Try
            TableFields.Clear()
            cmd.Connection = _aidbConnection

            cmd.CommandText = "SELECT COLUMN_NAME, DATA_TYPE,CHARACTER_MAXIMUM_LENGTH,NUMERIC_PRECISION"
            cmd.CommandText += " FROM INFORMATION_SCHEMA.columns WHERE "
            cmd.CommandText += " table_schema = @schema"
            cmd.CommandText += " and table_name = @table"
            ' In MySQL/MariaDB, table_schema holds the database name, so the current database of
            ' the connection selects the schema.
            cmd.Parameters.AddWithValue("@schema", _aidbConnection.Database)
            cmd.Parameters.AddWithValue("@table", If(Tabelle, String.Empty))
            rdr = cmd.ExecuteReader()

            While rdr.Read()
                field = New FieldsDefinition()
                field.Name = rdr.GetString(0)
                field.Typ = rdr.GetString(1)
                ' Length and precision are not wrapped in a null replacement here, so each is
                ' checked for DBNull separately. A column can carry one without the other.
                If rdr.GetValue(2) IsNot DBNull.Value Then
                    ' Length is read as Long and capped at Integer.MaxValue. For example, a
                    ' LONGTEXT length of 4294967295 is stored as 2147483647 instead of overflowing
                    ' in CInt.
                    field.Size = CInt(Math.Min(CLng(rdr.GetValue(2)), Integer.MaxValue))
                End If
                If rdr.GetValue(3) IsNot DBNull.Value Then
                    field.Precision = CInt(rdr.GetValue(3))
                End If
                TableFields.Add(field)
            End While
            rdr.Close()
            rdr.Dispose()
            cmd.Dispose()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            If rdr IsNot Nothing AndAlso rdr.IsClosed = False Then rdr.Close()
            cmd.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Lade eine Liste mit allen Tabellen des aktuell angemeldeten Datenbankschemas (public).
    ''' </summary>
    Public Function getTables() As List(Of String)
        Select Case _dbType
            Case DBType.MariaDB
                Return getTablesMariaDB()
            Case DBType.SQLServer
                Return getTablesSQLServer()
            Case DBType.Postgres
                Return getTablesPostgres("public")
            Case Else
                Throw New NotImplementedException()
        End Select
    End Function
    ''' <summary>
    ''' Lists base tables (views are excluded) of the current database and the given schema, sorted
    ''' by name. A Nothing schema becomes an empty string and yields an empty list.
    ''' </summary>
    Private Function getTablesPostgres(Schema As String) As List(Of String)
        Dim liste As List(Of String) = New List(Of String)()
        Dim cmd As NpgsqlCommand = New NpgsqlCommand
        cmd.Connection = _aidbConnection

        cmd.CommandText = "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_TYPE = 'BASE TABLE'"
        cmd.CommandText += " and table_catalog = @catalog"
        cmd.CommandText += " and table_schema = @schema"
        cmd.CommandText += " order by TABLE_NAME"
        cmd.Parameters.AddWithValue("@catalog", _aidbConnection.Database)
        cmd.Parameters.AddWithValue("@schema", If(Schema, String.Empty))

        Dim rdr As NpgsqlDataReader = cmd.ExecuteReader()

        While rdr.Read()
            liste.Add(rdr.GetString(0))
        End While
        rdr.Close()
        rdr.Dispose()
        cmd.Dispose()
        Return liste
    End Function
    ''' <summary>
    ''' Filters only by catalog, so base tables of every schema in the current database are
    ''' returned. Names come without a schema prefix, so two schemas with equal table names give
    ''' duplicate entries.
    ''' </summary>
    Private Function getTablesSQLServer() As List(Of String)
        Dim liste As List(Of String) = New List(Of String)()
        Dim cmd As SqlCommand = New SqlCommand
        cmd.Connection = _aidbConnection

        cmd.CommandText = "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_TYPE = 'BASE TABLE'"
        cmd.CommandText += " and table_catalog = @catalog"
        cmd.CommandText += " order by TABLE_NAME"
        cmd.Parameters.AddWithValue("@catalog", _aidbConnection.Database)

        Dim rdr As SqlDataReader = cmd.ExecuteReader()

        While rdr.Read()
            liste.Add(rdr.GetString(0))
        End While
        rdr.Close()
        rdr.Dispose()
        cmd.Dispose()
        Return liste
    End Function
    ''' <summary>
    ''' Uses the current database as table_schema and reads the column by name instead of by
    ''' ordinal. The result is sorted by name.
    ''' </summary>
    Private Function getTablesMariaDB() As List(Of String)
        Dim liste As List(Of String) = New List(Of String)()
        Dim cmd As MySqlCommand = New MySqlCommand
        cmd.Connection = _aidbConnection

        cmd.CommandText = "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_TYPE = 'BASE TABLE'"
        cmd.CommandText += " and table_schema = @schema"
        cmd.CommandText += " order by TABLE_NAME"
        cmd.Parameters.AddWithValue("@schema", _aidbConnection.Database)

        Dim rdr As MySqlDataReader = cmd.ExecuteReader()

        While rdr.Read()
            liste.Add(rdr.GetString("TABLE_NAME"))
        End While
        rdr.Close()
        rdr.Dispose()
        cmd.Dispose()
        Return liste
    End Function
#End Region
#Region "Files importieren"
    ''' <summary>
    ''' Optionally truncates the destination table, then loads a delimited text file into it with
    ''' MySqlBulkLoader. Returns True on success; on failure it returns False and stores the
    ''' exception in _lastException.
    ''' </summary>
    Private Function importCSV2MariaDB(strDestinationTable As String, strSchema As String, strFileName As String, strDelimiter As String, bDeleteExistingData As Boolean)
        _lastException = Nothing
#Region "deleting existing data"
        Dim cmd = New MySqlCommand()
        Try
            If bDeleteExistingData Then
                cmd.Connection = _aidbConnection
                ' CommandTimeout 0 means no time limit, so a truncate of a large table cannot time
                ' out.
                cmd.CommandTimeout = 0
                cmd.CommandText = "truncate table "
                ' With an empty schema, only the table name is quoted in backticks and the server
                ' resolves it in the current database. Otherwise the schema is quoted as well,
                ' giving `schema`.`table`.
                If strSchema = String.Empty Then
                    cmd.CommandText += "`" + strDestinationTable + "`"
                Else
                    cmd.CommandText += "`" + strSchema + "`.`" + strDestinationTable + "`"
                End If
                cmd.ExecuteNonQuery()
            End If
#End Region
            Dim loader As MySqlBulkLoader = New MySqlBulkLoader(_aidbConnection)

            loader.Timeout = 0
            loader.FileName = strFileName
            ' Fields are split at strDelimiter and may be enclosed in double quotes, which lets a
            ' quoted value contain the delimiter.
            loader.FieldTerminator = strDelimiter
            loader.FieldQuotationCharacter = Chr(34)
            ' VB string literals do not process escapes, so this is the four-character text
            ' backslash-r-backslash-n as written.
            loader.LineTerminator = "\r\n"
            If strSchema = String.Empty Then
                loader.TableName = "`" + strDestinationTable + "`"
            Else
                loader.TableName = "`" + strSchema + "`.`" + strDestinationTable + "`"
            End If
            ' The truncate and the load run as separate statements. If the load fails after a
            ' truncate, the table stays empty.
            loader.Load()
            Return True
        Catch e As Exception
            _lastException = e
            Return False
        Finally
            cmd.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Reads a dBASE file record by record with DBFReader and writes the rows into a PostgreSQL
    ''' table through generated multi-row INSERT statements. The values are embedded as literals in
    ''' the statement text. Returns True on success or when the file has no records, and False with
    ''' _lastException set on any error.
    ''' </summary>
    Private Function loadDBaseFilePostgres(dBaseFolder As String, sourceFile As String,
                                         destinationSchema As String,
                                         destinationTable As String, deleteExisting As Boolean) As Boolean
        _lastException = Nothing

        Dim rdr As OleDbDataReader = Nothing
        Dim bulkCopy As SqlBulkCopy = Nothing
        _lastException = Nothing
        Dim query As String = ""
        Dim dbreader As DBFReader = Nothing
        Dim val1 As String = String.Empty
        Dim val2 As String = String.Empty
        Dim f As Integer
        Dim rowcount As Integer = 0
        Dim cmd = New NpgsqlCommand()
        cmd.Connection = _aidbConnection

        Try
            If deleteExisting Then
                ' Deletes all rows instead of truncating, before the file is opened. If opening
                ' the file then fails, the table stays emptied.
                cmd.CommandText = "delete from " + destinationSchema + "." + destinationTable
                cmd.ExecuteNonQuery()
            End If
            dbreader = New DBFReader(dBaseFolder + "\" + sourceFile)
            ' Character fields are decoded with code page 437 rather than the default encoding.
            dbreader.CharEncoding = System.Text.Encoding.GetEncoding(437)

            If dbreader.RecordCount > 0 Then
                Dim Recs As Object() = dbreader.NextRecord()
                Dim batchCount = 100000
                While Recs IsNot Nothing

                    ' Rows are grouped into batches of 100000 per INSERT. At row 0 a new statement
                    ' starts. Rows 1 to 99999 append ",(". At row 100000 the accumulated statement
                    ' is executed and a new one is started. The leftover batch is sent after the
                    ' loop.
                    If rowcount Mod batchCount = 0 Then
                        If rowcount > 0 Then
                            cmd.CommandText = query
                            cmd.ExecuteNonQuery()
                        End If
                        query = "insert into " + destinationSchema + "." + destinationTable + " values ("
                        Thread.Sleep(1)
                    Else
                        query = query + ",("
                    End If
                    rowcount += 1

                    ' Values are written in field order with no column list. The DBF field order
                    ' must therefore match the column order of the destination table.
                    For f = 0 To dbreader.Fields.Count - 1
                        Dim field As DBFField = DirectCast(dbreader.Fields(f), DBFField)
                        ' Any field named az, in any casing, is always written as 0, whatever the
                        ' record holds. DBNull values are likewise written as 0, not null.
                        If field.Name.ToLower() = "az" Then
                            query += "0"
                        ElseIf Recs(f) Is DBNull.Value Then
                            query += "0"
                        Else
                            Select Case field.DataTyp
                                Case DotNetDBF.NativeDbType.Memo, DotNetDBF.NativeDbType.Char
                                    val2 = (Recs(f)).ToString()
                                    ' Double quotes, single quotes and pipes are removed.
                                    ' Backslashes are doubled before line breaks become \n inside
                                    ' the E'' escape literal, so the inserted \n is not itself
                                    ' doubled. A doubled CRLF is replaced first and so collapses
                                    ' to one newline. Example: a'b\c followed by CRLF gives
                                    ' E'ab\\c\n'.
                                    query += "E'" + val2.Replace(Chr(34), "").Replace("'", "").Replace("|", "").Replace("\", "\\").Replace(ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10), "\n").Replace(ChrW(13) & ChrW(10), "\n") + "'"
                                Case DotNetDBF.NativeDbType.Date
                                    If Recs(f) IsNot Nothing Then
                                        Dim datum As Date = CDate(Recs(f))
                                        ' Month and day are not zero-padded, so single-digit parts
                                        ' produce one digit in the ISO-style literal.
                                        query += "'" + datum.Year.ToString() + "-" + datum.Month.ToString() + "-" + datum.Day.ToString() + "'"
                                    Else
                                        query += "null"
                                    End If
                                Case DotNetDBF.NativeDbType.Numeric, DotNetDBF.NativeDbType.Float
                                    Dim decCount As Integer = field.DecimalCounter
                                    ' Fields without decimals are converted to Int64, which rounds
                                    ' any fraction. Other values use their string form with a
                                    ' comma turned into a point, so 12,5 becomes 12.5.
                                    If decCount = 0 Then
                                        query += Convert.ToInt64(Recs(f)).ToString()
                                    Else
                                        val1 = Recs(f).ToString()
                                        query += val1.Replace(",", ".")
                                    End If
                                Case DotNetDBF.NativeDbType.Logical
                                    ' The comparison uses late binding against True, so the record
                                    ' value must convert to Boolean.
                                    If (Recs(f)) = True Then
                                        query += "true"
                                    Else
                                        query += "false"
                                    End If
                                Case Else
                                    query += "0"

                            End Select
                        End If
                        query += ","
                    Next

                    ' Removes the trailing separator left by the field loop, then closes the row's
                    ' value list.
                    query = query.TrimEnd(","c)
                    query += ")"
                    Recs = dbreader.NextRecord()
                End While
                If rowcount > 0 Then
                    cmd.CommandText = query
                    cmd.ExecuteNonQuery()
                End If
            Else
                loadDBaseFilePostgres = True
                Exit Function
            End If
            loadDBaseFilePostgres = True
        Catch e As Exception
            _lastException = e
            loadDBaseFilePostgres = False
        Finally
            If bulkCopy IsNot Nothing Then bulkCopy.Close()
            If rdr IsNot Nothing Then
                If rdr.IsClosed = False Then rdr.Close()
                rdr.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Copies a dBASE file into a SQL Server table. It reads the file through the Jet OLE DB dBASE
    ''' IV provider and streams the reader into SqlBulkCopy. Returns True on success, including when
    ''' the file has no rows, and False with _lastException set on error.
    ''' </summary>
    Private Function loadDBaseFileSQLServer(dBaseFolder As String, sourceFile As String,
                                         destinationSchema As String,
                                         destinationTable As String, deleteExisting As Boolean) As Boolean
        _lastException = Nothing

        Dim oleConn As OleDbConnection = Nothing
        Dim rdr As OleDbDataReader = Nothing
        Dim bulkCopy As SqlBulkCopy = Nothing

        Try
            If deleteExisting Then
                Dim cmd As New SqlCommand()
                cmd.Connection = _aidbConnection
                ' The delete runs on _aidbConnection before the file is opened. A failure later
                ' leaves the table emptied.
                cmd.CommandText = "delete from [" + destinationSchema + "].[" + destinationTable + "]"
                cmd.ExecuteNonQuery()
            End If
            ' Connect to the DBF file.
            Dim strConn As String
            strConn = "Provider=Microsoft.Jet.OLEDB.4.0;"
            ' The Data Source is the folder, not the file. The Jet dBASE provider treats each file
            ' in it as a table.
            strConn = strConn + "Data Source=" & dBaseFolder &
                ";Extended Properties=dBASE IV;User ID=Admin;Password="

            oleConn = New OleDbConnection(strConn)
            oleConn.Open()
            ' Read all from the file with the command object.
            Dim strSQL As String
            ' The table name is the lower-cased file name with every ".dbf" removed. For example,
            ' KUNDEN.DBF becomes kunden.
            strSQL = "SELECT * FROM " & sourceFile.ToLower().Replace(".dbf", "")

            Dim cmd2 As OleDbCommand = New OleDbCommand(strSQL, oleConn)
            cmd2.CommandTimeout = 0

            rdr = cmd2.ExecuteReader()
            If rdr.HasRows Then
                ' Without column mappings, SqlBulkCopy maps source columns to destination columns
                ' by position, so the DBF layout must match the table. Unlike the delete above,
                ' the destination name is not bracketed here.
                bulkCopy = New SqlBulkCopy(_aidbConnection)
                bulkCopy.BulkCopyTimeout = 0
                bulkCopy.DestinationTableName = destinationSchema + "." + destinationTable
                bulkCopy.WriteToServer(rdr)
                bulkCopy.Close()
            End If
            rdr.Close()
            Return True

        Catch e As Exception
            _lastException = e
            Return False
        Finally
            If bulkCopy IsNot Nothing Then bulkCopy.Close()
            If rdr IsNot Nothing Then
                If rdr.IsClosed = False Then rdr.Close()
                rdr.Dispose()
            End If
        End Try
    End Function
#End Region

#Region "Schema management"

    ''' <summary>
    ''' Create and index column for ntx-indices 
    ''' </summary>
    ''' <param name="Tabelle">table to process</param>
    Private Function createDictionIndicesPostgreSQL(Tabelle As String, ByRef indices As List(Of DictioStruktur), Optional Schema As String = "public") As Boolean
        Dim cmd As NpgsqlCommand = New NpgsqlCommand
        Dim existingColumns As New List(Of String)

        Try
            cmd.Connection = _aidbConnection
            cmd.CommandTimeout = 0
            Dim IndixName As String
            Dim triggerStament As String
            For Each index As DictioStruktur In indices
                ' Add index column to table
                IndixName = "ix_" + index.Name.ToLower.Replace(".ntx", "")
                ' The column name comes from the index name, lower-cased with ".ntx" removed. For
                ' example, KUNDNR.NTX gives the column ix_kundnr and the index tr_ix_kundnr. The
                ' IF NOT EXISTS clauses let the method run again on the same table.
                cmd.CommandText = "ALTER TABLE " + Schema + "." + Tabelle + " ADD COLUMN IF NOT EXISTS " + IndixName + " text NULL"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "CREATE INDEX if not exists tr_" + IndixName
                cmd.CommandText += " on " + Schema + "." + Tabelle + " using btree"
                cmd.CommandText += " (" + IndixName + ")"
                cmd.ExecuteNonQuery()
            Next

            ' Create trigger function
            triggerStament = "CREATE or replace FUNCTION " + Schema + ".trf_" + Tabelle + "()"
            triggerStament += vbCrLf + "returns trigger"
            triggerStament += vbCrLf + "LANGUAGE 'plpgsql'"
            triggerStament += vbCrLf + "as $BODY$"
            triggerStament += vbCrLf + "begin"

            For Each index As DictioStruktur In indices
                IndixName = "ix_" + index.Name.ToLower.Replace(".ntx", "")
                triggerStament += vbCrLf + "new." + IndixName + "=concat("
                Dim erstesFeld As Boolean = True
                For i = 0 To index.Felder.Count - 1
                    ' Feld and every entry of Feldnamen are lower-cased in place. The later
                    ' translation steps and the name replacement rely on this lower-case text.
                    index.Felder(i).Feld = index.Felder(i).Feld.ToLower()
                    For j = 0 To index.Felder(i).Feldnamen.Count - 1
                        index.Felder(i).Feldnamen(j) = index.Felder(i).Feldnamen(j).ToLower()
                    Next
                    ' Expressions that mention recno are skipped, because recno is appended to
                    ' every index value after the loop.
                    If index.Felder(i).Feld.ToLower().Contains("recno") Then Continue For
                    triggerStament += vbCrLf + vbTab
                    ' erstesFeld keeps the comma out of the first concat argument and puts it
                    ' before each later one.
                    If Not erstesFeld Then triggerStament += ","
                    erstesFeld = False
                    If index.Felder(i).Feld.ToLower().Contains("upper(") Then
                        ' Traced on upper(name): replacing "upper(" gives
                        ' replace(upper(concat(name). TrimEnd strips all trailing parentheses,
                        ' giving replace(upper(concat(name. The appended tail then yields
                        ' replace(upper(concat(name,'@')),'@','').
                        index.Felder(i).Feld = index.Felder(i).Feld.ToLower().Replace("upper(", "replace(upper(concat(")
                        index.Felder(i).Feld = index.Felder(i).Feld.TrimEnd(")"c)
                        index.Felder(i).Feld &= ",'@')),'@','')"
                    End If
                    If index.Felder(i).Feld.ToLower().Contains("fabtrim(") Then
                        index.Felder(i).Feld = index.Felder(i).Feld.Replace("FABTRIM(", "fabtrim(")
                    End If
                    If index.Felder(i).Feld.ToLower().Contains("strzero(") Then
                        index.Felder(i).Feld = index.Felder(i).Feld.Replace("STRZERO(", "strzero(")
                        ' Exactly one comma means strzero was given two arguments, so ",0" is
                        ' added before every closing parenthesis. For example, strzero(nr,5)
                        ' becomes strzero(nr,5,0).
                        If index.Felder(i).Feld.Split(","c).Count = 2 Then index.Felder(i).Feld = index.Felder(i).Feld.Replace(")", ",0)")

                    End If
                    If index.Felder(i).Feld.ToLower().Contains("dtos(") Then
                        index.Felder(i).Feld = index.Felder(i).Feld.Replace("DTOS(", "dtos(")
                    End If
                    If index.Felder(i).Feld.ToLower().Contains("val(") Then
                        index.Felder(i).Feld = index.Felder(i).Feld.Replace("VAL(", "val(")
                    End If
                    If index.Felder(i).Feld.ToLower().Contains("iif(") Then
                        Dim tmp As String = index.Felder(i).Feld.ToLower().Replace("iif(", "case when ")
                        Dim retString As String
                        ' With a comparison, iif(typ=a,1,2) becomes case when typ = 'a' then 1
                        ' else 2 end. The compared value is quoted, and any parentheses are
                        ' stripped from the else part.
                        If tmp.Contains("=") Then
                            Dim parts1 As String() = tmp.Split("="c)
                            Dim parts2 As String() = parts1(1).Split(","c)
                            If parts2(1) = "t" Then parts2(1) = "true"
                            If parts2(2) = "f" Then parts2(2) = "false"
                            retString = parts1(0) + " = '" + parts2(0) + "' then " + parts2(1) + " else " + parts2(2).Replace(")", "") + " end"
                        Else
                            ' Without a comparison, iif(aktiv,t,f) splits into case when aktiv, t
                            ' and f), which gives case when aktiv = true then true else false end.
                            Dim parts2 As String() = tmp.Split(","c)
                            If parts2(1) = "t" Then parts2(1) = "true"
                            If parts2(2) = "f)" Then parts2(2) = "false)"
                            retString = parts2(0) + " = true then " + parts2(1) + " else " + parts2(2).Replace(")", "") + " end"
                        End If
                        index.Felder(i).Feld = retString
                    End If
                    If index.Felder(i).Feld.ToLower().Contains("substr(") Then
                        index.Felder(i).Feld = index.Felder(i).Feld.Replace("substr(", "substring(")
                        index.Felder(i).Feld = index.Felder(i).Feld.Replace("SUBSTR(", "substring(")
                        ' Apart from the rename to substring, only these two exact argument
                        ' patterns have their start position raised by one. Other substr arguments
                        ' pass through unchanged.
                        index.Felder(i).Feld = index.Felder(i).Feld.Replace(",0,2)", ",1,2)")
                        index.Felder(i).Feld = index.Felder(i).Feld.Replace(",3,2)", ",4,2)")
                    End If
                    If index.Felder(i).Feld.ToLower.Contains("descend(") Then
                        index.Felder(i).Feld = index.Felder(i).Feld.Replace("descend(", "")
                        index.Felder(i).Feld = index.Felder(i).Feld.Replace("DESCEND(", "")
                        ' Strips the descend wrapper and one closing parenthesis. For example,
                        ' descend(datum) becomes datum.
                        If index.Felder(i).Feld.EndsWith(")") Then index.Felder(i).Feld = index.Felder(i).Feld.Substring(0, index.Felder(i).Feld.Length - 1)
                    End If
                    For Each feldname As String In index.Felder(i).Feldnamen
                        ' Each field name is replaced as plain text with the quoted new-row
                        ' reference. For example, name becomes new."name" wherever that text
                        ' occurs in the expression.
                        index.Felder(i).Feld = index.Felder(i).Feld.Replace(feldname.ToLower(), "new.""" + feldname.ToLower() + """")
                    Next
                    triggerStament += index.Felder(i).Feld
                Next

                ' Every index value ends with recno padded by strzero to 20 places. This requires
                ' a recno column and a strzero function in the database.
                triggerStament += vbCrLf + ", strzero(new.recno,20,0)"
                triggerStament += ");"

            Next
            triggerStament += vbCrLf + "return new;"
            triggerStament += vbCrLf + "end;"
            triggerStament += vbCrLf + "$BODY$;"
            ' The ownership change is sent in the same command text as the function definition, so
            ' both execute together.
            triggerStament += vbCrLf + "ALTER FUNCTION " + Schema + ".trf_" + Tabelle + "() OWNER TO postgres;"
            cmd.CommandText = triggerStament
            cmd.ExecuteNonQuery()

            'Create a trigger
            triggerStament = "DROP TRIGGER IF EXISTS tr_" + Tabelle + " on " + Schema + "." + Tabelle + ";"
            cmd.CommandText = triggerStament
            cmd.ExecuteNonQuery()

            triggerStament = "CREATE TRIGGER tr_" + Tabelle
            triggerStament += vbCrLf + "BEFORE INSERT OR UPDATE"
            triggerStament += vbCrLf + "on " + Schema + "." + Tabelle
            triggerStament += vbCrLf + "FOR EACH ROW"
            triggerStament += vbCrLf + "EXECUTE PROCEDURE " + Schema + ".trf_" + Tabelle + "()"
            cmd.CommandText = triggerStament
            cmd.ExecuteNonQuery()

            'force trigger to update indices
            cmd.CommandText = "UPDATE " + Schema + "." + Tabelle + " Set locked = true"
            cmd.ExecuteNonQuery()

            cmd.CommandText = "UPDATE " + Schema + "." + Tabelle + " Set locked = true"
            cmd.ExecuteNonQuery()
            Return True
        Catch e As Exception
            ' Unlike the other methods in this class, errors here go to a Windows message box
            ' instead of _lastException.
            System.Windows.Forms.MessageBox.Show(e.ToString())
            Return False
        End Try


    End Function


#End Region

End Class
