' Adds CSV export of a whole table and reading of table structure (index columns, foreign-key
' constraint names, column definitions) to HisConnection. Each public method picks a
' backend-specific private method by _dbType and throws NotImplementedException for a backend
' without a case. The private methods cast the shared _aidbConnection to the provider's connection
' type, so that connection must be of the matching type and ready for ExecuteReader. Results come
' back as a Boolean plus a ByRef list or a written file, and a caught exception is kept in
' _lastException instead of being rethrown. Both exports stream rows from a data reader into a
' StreamWriter one line at a time, formatting values by column type name.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Common
Imports MySql.Data.MySqlClient
Imports System.Text
Imports Npgsql

Partial Public Class HisConnection
    Implements IDisposable


#Region "Export"
    ''' <summary>
    ''' Only SQL Server and MariaDB can export. Passing the empty default for strDezimaltrenner lets
    ''' each branch pick its own default: "," for MariaDB, "." for SQL Server. strWhere is appended
    ''' verbatim after a single space, so it must bring its own keyword, e.g. "where Id &gt; 10".
    ''' False means either an empty result or an error; _lastException is Nothing in the empty case
    ''' and holds the exception in the error case.
    ''' </summary>
    Public Function exportTableToCSV(ByVal strFileName As String, ByVal strDelimiter As String, ByVal strTabelle As String, Optional ByVal strSchema As String = "", Optional ByVal bMitHeader As Boolean = False, Optional strDezimaltrenner As String = "", Optional strWhere As String = "") As Boolean
        _lastException = Nothing

        Select Case _dbType
            Case DBType.SQLServer
                Return exportTableToCSVSQLServer(strFileName, strDelimiter, strTabelle, strSchema, bMitHeader, strDezimaltrenner, strWhere)
            Case DBType.MariaDB
                Return exportTableToCSVMariaDB(strFileName, strDelimiter, strTabelle, strSchema, bMitHeader, strDezimaltrenner, strWhere)
            Case Else
                Throw New NotImplementedException
        End Select

    End Function

    ''' <summary>
    ''' Writes every row of the MariaDB table to strFileName, one line per row, optionally with a
    ''' header of column names. Neither names nor values are quoted or escaped; strDelimiter is only
    ''' placed between them. Returns True after the file is written, False when the query yields no
    ''' rows or when any step throws.
    ''' </summary>
    Private Function exportTableToCSVMariaDB(ByVal strFileName As String, ByVal strDelimiter As String, ByVal strTabelle As String, ByVal strSchema As String, ByVal bMitHeader As Boolean, Optional strDezimaltrenner As String = ",", Optional strWhere As String = "") As Boolean
        _lastException = Nothing

        Dim drLine As MySqlDataReader = Nothing
        Dim cmdSelect As New MySqlCommand
        Dim twSchreiber As System.IO.TextWriter = Nothing
        Dim strLine As String = String.Empty
        Dim lngZaehler As Integer = 0
        Dim lngIntervall As Integer = 1000

        cmdSelect.Connection = CType(_aidbConnection, MySqlConnection)
        cmdSelect.CommandTimeout = 0 'no SQL-Timeout

        Try

            ' An empty separator from the public wrapper becomes ",", which is also the value that
            ' leaves decimal text untouched further down.
            If strDezimaltrenner = "" Then strDezimaltrenner = ","

            ' Doubling each backtick keeps the name inside one quoted identifier, e.g. table a`b
            ' becomes `a``b`. Without a schema the table is looked up in the connection's current
            ' database.
            If strSchema = "" Then
                cmdSelect.CommandText = "Select * from `" & strTabelle.Replace("`", "``") & "`"
            Else
                cmdSelect.CommandText = "Select * from `" & strSchema.Replace("`", "``") & "`.`" & strTabelle.Replace("`", "``") & "`"
            End If

            If strWhere <> String.Empty Then
                cmdSelect.CommandText &= " " & strWhere
            End If

            drLine = cmdSelect.ExecuteReader

            ' With no rows the method returns False before the StreamWriter is created, so an
            ' existing file of that name is neither created nor overwritten.
            If drLine.HasRows Then
                strLine = String.Empty
                ' The False argument overwrites any existing file instead of appending to it.
                twSchreiber = New System.IO.StreamWriter(strFileName, False) ' textdateiObjekt für den Export öffnen

                ' The header puts the delimiter only between names, so it has no trailing
                ' delimiter, matching the data lines after trimming.
                If bMitHeader Then
                    strLine &= drLine.GetName(0)
                    For i As Integer = 1 To drLine.FieldCount - 1
                        strLine &= strDelimiter & drLine.GetName(i)
                    Next
                    twSchreiber.WriteLine(strLine)
                    twSchreiber.Flush()

                End If


                Do While drLine.Read 'alle gefundenen Sätze
                    ' Counts rows since the last flush; it drives the periodic Flush below.
                    lngZaehler += 1
                    strLine = String.Empty
                    For i As Integer = 0 To drLine.FieldCount - 1 'alle Felder des Satzes


                        ' MariaDB type names are matched in upper case exactly as returned. The
                        ' SQL Server branch upper-cases them first.
                        ' NULL goes to Case Else and prints as an empty field, since DBNull's
                        ' text is "".
                        Select Case If(drLine.IsDBNull(i), "", drLine.GetDataTypeName(i))
                            Case "DATE"
                                strLine &= drLine.GetDateTime(i).ToString("yyyy-MM-dd")
                            Case "DATETIME", "TIMESTAMP"
                                strLine &= drLine.GetDateTime(i).ToString("yyyy-MM-dd HH:mm:ss")
                            Case "TIME"
                                ' The custom TimeSpan format prints only the hours component (0 to
                                ' 23), so a days part is not written.
                                strLine &= drLine.GetTimeSpan(i).ToString("hh\:mm\:ss")
                            ' ToString uses the current culture. With strDezimaltrenner "." a
                            ' value shown as "3,5" is written as "3.5"; with the default "," the
                            ' text is written as ToString gives it.
                            Case "DECIMAL", "FLOAT", "DOUBLE"
                                If strDezimaltrenner <> "," Then
                                    strLine &= CStr(drLine.GetValue(i).ToString.Replace(",", strDezimaltrenner))
                                Else
                                    strLine &= drLine.GetValue(i).ToString
                                End If
                            Case Else
                                strLine &= drLine.GetValue(i).ToString
                        End Select


                        ' The delimiter follows every field, including the last; the check below
                        ' strips exactly one trailing delimiter. Example with ";": fields 1 and x
                        ' build "1;x;", which is written as "1;x".
                        strLine &= strDelimiter
                    Next
                    'ab hier in die gleiche Datei
                    If Not String.IsNullOrEmpty(strDelimiter) AndAlso strLine.EndsWith(strDelimiter, StringComparison.Ordinal) Then
                        strLine = strLine.Substring(0, strLine.Length - strDelimiter.Length) 'letzten Delimiter entfernen
                    End If
                    twSchreiber.WriteLine(strLine)
                    ' The test is "greater than", so a flush happens after every 1001 rows: the
                    ' counter reaches 1001, the writer flushes and the counter restarts at 0.
                    If lngZaehler > lngIntervall Then
                        twSchreiber.Flush()
                        lngZaehler = 0
                    End If
                Loop

                ' The writer and the reader are closed here on success; the Finally block then
                ' sees a closed reader and only disposes.
                twSchreiber.Flush()

                twSchreiber.Close()
                twSchreiber.Dispose()
                drLine.Close()
            Else
                Return False
            End If
            Return True
        Catch ex As Exception
            ' Any failure, including one raised while opening the file or reading a value, ends
            ' here; the partly written file stays on disk.
            _lastException = ex
            Return False
        Finally
            ' Runs on every exit path, including the early Return False, so the reader, the writer
            ' and the command are released in all cases.
            If drLine IsNot Nothing Then
                If Not drLine.IsClosed Then
                    drLine.Close()
                End If
                drLine.Dispose()
            End If
            If twSchreiber IsNot Nothing Then
                twSchreiber.Dispose()
            End If
            cmdSelect.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' SQL Server variant of the export, same flow as the MariaDB one: bracket-quoted identifiers,
    ''' type names compared in upper case, and the delimiter inserted only between fields instead of
    ''' being trimmed afterwards.
    ''' </summary>
    Private Function exportTableToCSVSQLServer(ByVal strFileName As String, ByVal strDelimiter As String, ByVal strTabelle As String, ByVal strSchema As String, ByVal bMitHeader As Boolean, Optional strDezimaltrenner As String = ".", Optional strWhere As String = "") As Boolean
        _lastException = Nothing

        Dim drLine As SqlDataReader = Nothing 'DataReaderobject für Lesezugriff
        Dim cmdSelect As New SqlCommand 'Commandobjekt für die verschiedenen Statements
        Dim twSchreiber As System.IO.TextWriter = Nothing 'Object zum Schreiben der Datei
        Dim strLine As String = String.Empty 'Ausgabestring
        Dim lngZaehler As Integer = 0
        Dim lngIntervall As Integer = 1000


        cmdSelect.Connection = CType(_aidbConnection, SqlConnection)
        cmdSelect.CommandTimeout = 0 'no SQL-Timeout

        Try

            ' An empty separator becomes ".", the one value that triggers the comma-to-point
            ' replacement for numeric types below.
            If strDezimaltrenner = String.Empty Then strDezimaltrenner = "."

            ' Doubling "]" keeps a name such as a]b inside one bracketed identifier as [a]]b].
            ' Without a schema, SQL Server resolves the table through the user's default schema.
            If strSchema = "" Then
                cmdSelect.CommandText = "select * from [" & strTabelle.Replace("]", "]]") & "]"
            Else
                cmdSelect.CommandText = "select * from [" & strSchema.Replace("]", "]]") & "].[" & strTabelle.Replace("]", "]]") & "]"
            End If


            'Where-String einfügen
            If strWhere <> String.Empty Then
                cmdSelect.CommandText &= " " & strWhere
            End If

            drLine = cmdSelect.ExecuteReader

            If drLine.HasRows Then
                strLine = String.Empty

                'Datei einmal als Text öffnen...
                twSchreiber = New System.IO.StreamWriter(strFileName, False) ' textdateiObjekt für den Export öffnen
                If bMitHeader Then
                    strLine &= drLine.GetName(0)
                    For i As Integer = 1 To drLine.FieldCount - 1
                        strLine &= strDelimiter & drLine.GetName(i)
                    Next
                    twSchreiber.WriteLine(strLine)
                    twSchreiber.Flush()
                End If


                Do While drLine.Read 'alle gefundenen Sätze
                    lngZaehler += 1
                    strLine = String.Empty
                    ' NULL yields "" as the case key, so it goes to Case Else and is written as an
                    ' empty field, since DBNull's text is empty.
                    For i As Integer = 0 To drLine.FieldCount - 1 'alle Felder des Satzes
                        'ab hier in die gleiche Datei
                        Select Case If(drLine.IsDBNull(i), "", drLine.GetDataTypeName(i).ToUpper)
                            Case "DATE"
                                strLine &= drLine.GetDateTime(i).ToString("yyyy-MM-dd")
                            Case "DATETIME", "DATETIME2", "SMALLDATETIME"
                                strLine &= drLine.GetDateTime(i).ToString("yyyy-MM-dd HH:mm:ss")
                            Case "TIME"
                                strLine &= drLine.GetTimeSpan(i).ToString("hh\:mm\:ss")
                            ' The logic is the reverse of the MariaDB branch: only when
                            ' strDezimaltrenner is "." are commas replaced, e.g. "12,75" becomes
                            ' "12.75". Any other separator writes the culture's ToString text
                            ' unchanged.
                            Case "SMALLMONEY", "MONEY",
                                "DECIMAL", "FLOAT", "REAL"
                                If strDezimaltrenner = "." Then
                                    strLine &= CStr(drLine.GetValue(i).ToString.Replace(",", "."))
                                Else
                                    strLine &= drLine.GetValue(i).ToString
                                End If

                            Case Else
                                strLine &= drLine.GetValue(i).ToString
                        End Select

                        'nach dem Wert den Trenner
                        If i < drLine.FieldCount - 1 Then
                            ' Putting the delimiter only before a following field means a row with
                            ' fields 1 and x is written as "1;x" with no trailing delimiter to
                            ' remove.
                            strLine &= strDelimiter
                        End If

                    Next
                    twSchreiber.WriteLine(strLine)
                    ' Same rule as in the MariaDB export: a flush after every 1001 rows.
                    If lngZaehler > lngIntervall Then
                        twSchreiber.Flush()
                        lngZaehler = 0
                    End If

                Loop
                twSchreiber.Flush()
                twSchreiber.Close()
                twSchreiber.Dispose()
            Else
                Return False
            End If

            Return True

        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            ' Unlike the MariaDB branch, the reader is only closed here, and only when it is still
            ' open after an early return or an exception.
            If drLine IsNot Nothing AndAlso Not drLine.IsClosed Then
                drLine.Close()
            End If
            If twSchreiber IsNot Nothing Then
                twSchreiber.Dispose()
            End If
            cmdSelect.Dispose()
        End Try

    End Function
#End Region 'Export

#Region "Struktur"
    ''' <summary>
    ''' Schema is only used for PostgreSQL, where an empty value becomes "public". The MariaDB query
    ''' uses the connection's database, and the SQL Server query filters by table name alone.
    ''' </summary>
    Public Function getIndices(ByVal Table As String, ByRef Indices As List(Of IndexStructure),
                            Optional Schema As String = "") As Boolean

        Select Case _dbType
            Case DBType.MariaDB
                Return getIndicesMariaDB(Table, Indices)
            Case DBType.SQLServer
                Return getIndicesSQLServer(Table, Indices)
            Case DBType.Postgres
                Dim s = Schema
                If Schema = "" Then s = "public"
                Return getIndicesPostgreSQL(s, Table, Indices)
            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    ''' <summary>
    ''' Fills Indices with one IndexStructure per index of the table in the connection's current
    ''' database. The column names are listed in seq_in_index order, and unique indexes and PRIMARY
    ''' are included because the query has no filter on them.
    ''' </summary>
    Private Function getIndicesMariaDB(ByVal Table As String, ByRef Indices As List(Of IndexStructure)) As Boolean
        _lastException = Nothing

        Dim strSQL As String = ""
        Dim x As IndexStructure
        Dim Name As String

        ' Unlike the SQL Server and PostgreSQL variants, this one empties the caller's list first,
        ' so repeated calls do not accumulate entries.
        Indices.Clear()

        strSQL = "SELECT * FROM INFORMATION_SCHEMA.STATISTICS"
        strSQL &= " where TABLE_NAME = @table"
        strSQL &= " and TABLE_SCHEMA = @schema"
        ' The grouping loop relies on this order: all rows of one index must be next to each
        ' other, with columns in key order.
        strSQL &= " order by index_name, seq_in_index"

        Dim sqlCommand As New MySqlCommand(strSQL, CType(_aidbConnection, MySqlConnection))
        sqlCommand.Parameters.AddWithValue("@table", If(Table, String.Empty))
        sqlCommand.Parameters.AddWithValue("@schema", _aidbConnection.Database)


        ' ExecuteReader is called before the Try, so an error in the query reaches the caller as
        ' an exception instead of being stored in _lastException.
        Dim drIndices As MySqlDataReader = sqlCommand.ExecuteReader

        Try
            Name = ""
            ' Groups consecutive rows by INDEX_NAME. Rows (ix_a,c1), (ix_a,c2), (ix_b,c3) give
            ' ix_a with [c1,c2] and then ix_b with [c3]. The current structure is added when the
            ' name changes or when the reader runs out. No rows leave the list empty and still
            ' return True.
            If drIndices.HasRows Then
                x = New IndexStructure
                drIndices.Read()
                x.Name = drIndices.GetString("INDEX_NAME")
                Name = x.Name
                Do
                    x.Felder.Add(drIndices.GetString("COLUMN_NAME"))

                    If Not drIndices.Read Then
                        Indices.Add(x)
                        Exit Do
                    End If

                    ' The new name is trimmed before it is compared with the stored one, which is
                    ' not trimmed.
                    If Name <> drIndices.GetString("INDEX_NAME").Trim Then
                        Indices.Add(x)
                        x = New IndexStructure
                        x.Name = drIndices.GetString("INDEX_NAME")
                        Name = x.Name
                    End If
                Loop
            End If
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            drIndices.Close()
            drIndices.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the non-unique, non-primary-key, nonclustered indexes of a user table with this name
    ''' in any schema, one IndexStructure each. Entries are appended to the caller's list without
    ''' clearing it first.
    ''' </summary>
    Private Function getIndicesSQLServer(ByVal Table As String, ByRef Indices As List(Of IndexStructure)) As Boolean

        _lastException = Nothing

        Dim strSelect As String = ""
        Dim Name As String
        Dim x As IndexStructure
        Dim aryField As List(Of String)

        strSelect = "select i.name as Index_NAME, o.name as TABLE_Name, ic.key_ordinal as Column_Order"
        strSelect &= ",ic.is_included_column as IsIncluded"
        strSelect &= ",co.[name] as Column_Name"
        strSelect &= " from sys.indexes i"
        strSelect &= " join sys.objects o on i.object_id = o.object_id"
        strSelect &= " join sys.index_columns ic on ic.object_id = i.object_id and ic.index_id = i.index_id"
        strSelect &= " join sys.columns co on co.object_id = i.object_id and co.column_id = ic.column_id"
        ' Type 2 is a nonclustered index; together with the unique and primary-key filters, only
        ' plain secondary indexes remain. o.[type] = 'U' limits the objects to user tables.
        strSelect &= " where i.[type] = 2" 'andere Werte stehen für CLUSTERED, MutliDimensional etc.
        strSelect &= " And i.is_unique = 0"
        strSelect &= " and i.is_primary_key = 0"
        strSelect &= " And o.[type] = 'U'"
        strSelect &= " and o.[name] = @table"
        ' Sorting by is_included_column places key columns first, in key_ordinal order, and
        ' INCLUDE columns after them; both kinds end up in the same Felder list.
        strSelect &= " order by o.[name], i.[name], ic.is_included_column, ic.key_ordinal"

        Dim sqlCommand As New SqlCommand(strSelect, CType(_aidbConnection, SqlConnection))
        sqlCommand.Parameters.AddWithValue("@table", If(Table, String.Empty))


        Dim drIndices As SqlDataReader = sqlCommand.ExecuteReader

        Try
            Name = ""
            ' Same grouping as the MariaDB variant, except that the columns are collected in a
            ' separate list and assigned to Felder when the index is closed. A fresh list per
            ' index keeps the entries from sharing one list.
            If drIndices.HasRows Then
                aryField = New List(Of String)
                x = New IndexStructure
                drIndices.Read()
                Name = drIndices.GetString(drIndices.GetOrdinal("INDEX_NAME"))
                x.Name = Name

                Do
                    aryField.Add(drIndices.GetString(drIndices.GetOrdinal("COLUMN_NAME")))

                    If Not drIndices.Read Then
                        x.Felder = aryField
                        Indices.Add(x)
                        Exit Do
                    End If

                    If Name <> drIndices.GetString(drIndices.GetOrdinal("INDEX_NAME")) Then

                        x.Felder = aryField
                        Indices.Add(x)
                        x = New IndexStructure
                        aryField = New List(Of String)
                        x.Name = drIndices.GetString(drIndices.GetOrdinal("INDEX_NAME"))
                        Name = x.Name
                    End If

                Loop
            End If
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False

        Finally

            drIndices.Close()

        End Try

    End Function


    ''' <summary>
    ''' Lists the indexes of an ordinary table (relkind 'r') in the given schema by joining each
    ''' column to every pg_index entry whose indkey contains its attribute number. The rows are then
    ''' grouped per index name into the caller's list, which is not cleared first.
    ''' </summary>
    Private Function getIndicesPostgreSQL(ByVal Schema As String, ByVal Table As String, ByRef Indices As List(Of IndexStructure)) As Boolean

        _lastException = Nothing

        Dim strSelect As String
        Dim Name As String
        Dim x As IndexStructure
        Dim aryField As List(Of String)

        strSelect = "SELECT f.attname AS COLUMN_NAME,i.relname as INDEX_NAME,"
        strSelect &= " CASE WHEN p.contype = 'p' THEN 't' ELSE 'f' END AS primarykey,"
        strSelect &= " CASE WHEN p.contype = 'u' THEN 't'  WHEN p.contype = 'p' THEN 't' ELSE 'f' END AS uniquekey"
        strSelect &= " FROM pg_attribute f"
        strSelect &= " JOIN pg_class c ON c.oid = f.attrelid"
        strSelect &= " JOIN pg_type t ON t.oid = f.atttypid"
        strSelect &= " LEFT JOIN pg_attrdef d ON d.adrelid = c.oid AND d.adnum = f.attnum"
        strSelect &= " LEFT JOIN pg_namespace n ON n.oid = c.relnamespace"
        strSelect &= " LEFT JOIN pg_constraint p ON p.conrelid = c.oid AND f.attnum = ANY (p.conkey) "
        strSelect &= " LEFT JOIN pg_class AS g ON p.confrelid = g.oid"
        ' Matching f.attnum against the indkey array pairs each index with each table column it
        ' covers; the i.oid<>0 filter then drops columns that belong to no index.
        strSelect &= " LEFT JOIN pg_index AS ix ON f.attnum = ANY(ix.indkey) and c.oid = f.attrelid and c.oid = ix.indrelid"
        strSelect &= " LEFT JOIN pg_class AS i ON ix.indexrelid = i.oid"
        strSelect &= " WHERE c.relkind = 'r'::char"
        strSelect &= " AND n.nspname = @schema"
        strSelect &= " AND c.relname = @table"
        strSelect &= " AND f.attnum > 0"
        strSelect &= " and i.oid<>0"
        ' Columns are sorted by name within an index, not by their position in the index key, so
        ' Felder is alphabetical here. The primarykey and uniquekey columns are computed but not
        ' read by this method.
        strSelect &= " ORDER BY INDEX_NAME, COLUMN_NAME;"

        Dim sqlCommand As New NpgsqlCommand(strSelect, CType(_aidbConnection, NpgsqlConnection))
        sqlCommand.Parameters.AddWithValue("@schema", If(Schema, String.Empty))
        sqlCommand.Parameters.AddWithValue("@table", If(Table, String.Empty))


        Dim drIndices As NpgsqlDataReader = sqlCommand.ExecuteReader

        Try
            Name = ""
            ' The grouping works as in the SQL Server variant: the list is closed on a change of
            ' INDEX_NAME or at the end of the reader.
            If drIndices.HasRows Then
                aryField = New List(Of String)
                x = New IndexStructure
                drIndices.Read()
                Name = drIndices.GetString(drIndices.GetOrdinal("INDEX_NAME"))
                x.Name = Name

                Do
                    aryField.Add(drIndices.GetString(drIndices.GetOrdinal("COLUMN_NAME")))

                    If Not drIndices.Read Then
                        x.Felder = aryField
                        Indices.Add(x)
                        Exit Do
                    End If

                    If Name <> drIndices.GetString(drIndices.GetOrdinal("INDEX_NAME")) Then

                        x.Felder = aryField
                        Indices.Add(x)
                        x = New IndexStructure
                        aryField = New List(Of String)
                        x.Name = drIndices.GetString(drIndices.GetOrdinal("INDEX_NAME"))
                        Name = x.Name
                    End If

                Loop
            End If
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False

        Finally

            drIndices.Close()

        End Try

    End Function

    ''' <summary>
    ''' Returns the foreign-key constraint names of a table. The schema is fixed per backend: the
    ''' connection's database for MariaDB, "dbo" for SQL Server and "his" for PostgreSQL.
    ''' </summary>
    Public Function getConstraints(ByVal Table As String, ByRef Constraints As List(Of String)) As Boolean

        Select Case _dbType

            Case DBType.MariaDB
                Return getConstraintsMariaDB(Table, Constraints)
            Case DBType.SQLServer

                Return getConstraintsSQLServer("dbo", Table, Constraints)
            Case DBType.Postgres
                Return getConstraintsPostgreSQL("his", Table, Constraints)
            Case Else
                Throw New NotImplementedException
        End Select

    End Function

    ''' <summary>
    ''' Clears the list and fills it with the names of the table's FOREIGN KEY constraints in the
    ''' current database. It returns False both when there are none and on an error; only the error
    ''' path writes _lastException, and nothing here resets it.
    ''' </summary>
    Private Function getConstraintsMariaDB(table As String, ByRef Constraints As List(Of String)) As Boolean

        Try
            Constraints.Clear()

            Dim drResult As MySqlDataReader

            Dim strSQL As String = "SELECT CONSTRAINT_NAME FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS where TABLE_NAME = @table"
            strSQL &= " and CONSTRAINT_SCHEMA = @schema"
            strSQL &= " and CONSTRAINT_TYPE = 'FOREIGN KEY'"
            Dim sqlCommand As New MySqlCommand(strSQL, CType(_aidbConnection, MySqlConnection))
            sqlCommand.Parameters.AddWithValue("@table", If(table, String.Empty))
            sqlCommand.Parameters.AddWithValue("@schema", _aidbConnection.Database)

            drResult = sqlCommand.ExecuteReader

            ' An empty result is reported as False with an empty list, so callers cannot treat
            ' False alone as an error.
            If drResult.HasRows Then

                Do While drResult.Read()
                    Constraints.Add(CStr(drResult.GetValue(0)))
                Loop

            Else
                drResult.Close()
                Return False
            End If
            drResult.Close()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same result as the MariaDB variant, read from SQL Server's INFORMATION_SCHEMA. An empty
    ''' Schema drops both the condition and its parameter, so the table name is then matched in
    ''' every schema.
    ''' </summary>
    Private Function getConstraintsSQLServer(Schema As String, table As String, ByRef Constraints As List(Of String)) As Boolean
        'sehr vereinfacht: keine Berücksivhtigung von mehrfeldrigen Constraints
        Try
            Constraints.Clear()

            Dim drResult As SqlDataReader

            Dim strSQL As String = "SELECT CONSTRAINT_NAME FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS"
            strSQL &= " where TABLE_NAME = @table"
            If Schema <> "" Then
                strSQL &= " and CONSTRAINT_SCHEMA = @schema"
            End If
            strSQL &= " and CONSTRAINT_TYPE = 'FOREIGN KEY'"
            Dim sqlCommand As New SqlCommand(strSQL, CType(_aidbConnection, SqlConnection))
            sqlCommand.Parameters.AddWithValue("@table", If(table, String.Empty))
            If Schema <> "" Then
                sqlCommand.Parameters.AddWithValue("@schema", Schema)
            End If

            ' The reader is closed explicitly on both non-error paths; on an exception it is left
            ' to the provider.
            drResult = sqlCommand.ExecuteReader

            If drResult.HasRows Then

                Do While drResult.Read()
                    Constraints.Add(CStr(drResult.GetValue(0)))
                Loop

            Else
                drResult.Close()
                Return False
            End If
            drResult.Close()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False

        End Try

    End Function
    ''' <summary>
    ''' PostgreSQL counterpart of getConstraintsSQLServer, with identical SQL and the same handling
    ''' of an empty Schema, run through Npgsql.
    ''' </summary>
    Private Function getConstraintsPostgreSQL(Schema As String, table As String, ByRef Constraints As List(Of String)) As Boolean
        'sehr vereinfacht: keine Berücksivhtigung von mehrfeldrigen Constraints
        Try
            Constraints.Clear()

            Dim drResult As NpgsqlDataReader

            Dim strSQL As String = "SELECT CONSTRAINT_NAME FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS where"
            strSQL &= " TABLE_NAME = @table"
            If Schema <> "" Then
                strSQL &= " and CONSTRAINT_SCHEMA = @schema"
            End If
            strSQL &= " and CONSTRAINT_TYPE = 'FOREIGN KEY'"
            Dim sqlCommand As New NpgsqlCommand(strSQL, CType(_aidbConnection, NpgsqlConnection))
            sqlCommand.Parameters.AddWithValue("@table", If(table, String.Empty))
            If Schema <> "" Then
                sqlCommand.Parameters.AddWithValue("@schema", Schema)
            End If

            drResult = sqlCommand.ExecuteReader

            If drResult.HasRows Then

                Do While drResult.Read()
                    Constraints.Add(CStr(drResult.GetValue(0)))
                Loop

            Else
                drResult.Close()
                Return False
            End If
            drResult.Close()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False

        End Try

    End Function

    ''' <summary>
    ''' The schema is fixed per backend: "dbo" for SQL Server and "public" for PostgreSQL. New
    ''' FieldsDefinition entries are appended to the caller's list.
    ''' </summary>
    Public Function getFields(ByVal Tabelle As String, ByRef TableFields As List(Of FieldsDefinition)) As Boolean

        Select Case _dbType
            Case DBType.MariaDB
                Return getFieldsMariaDB(Tabelle, TableFields)
            Case DBType.SQLServer
                Return getFieldsSQLServer("dbo", Tabelle, TableFields)
            Case DBType.Postgres
                Return getFieldsPosgreSQL("public", Tabelle, TableFields)
            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    ''' <summary>
    ''' Reads the name, data type, maximum character length and numeric precision of every column of
    ''' the table in the connection's database and given schema. It appends one FieldsDefinition per
    ''' column and returns True, even when the table has no columns or does not exist.
    ''' </summary>
    Private Function getFieldsPosgreSQL(ByVal Schema As String, ByVal Tabelle As String, ByRef TableFields As List(Of FieldsDefinition)) As Boolean

        Dim cmdCommand As New NpgsqlCommand
        Dim drTable As NpgsqlDataReader = Nothing
        Dim TableField As FieldsDefinition

        _lastException = Nothing
        Try
            cmdCommand.Connection = CType(_aidbConnection, NpgsqlConnection)
            ' coalesce turns a missing length or precision into 0, so a text column gets a Size
            ' and Precision 0, and a numeric column gets Size 0 and its precision.
            cmdCommand.CommandText = "SELECT COLUMN_NAME, DATA_TYPE,coalesce(CHARACTER_MAXIMUM_LENGTH,0),coalesce(NUMERIC_PRECISION,0)"
            cmdCommand.CommandText &= " FROM INFORMATION_SCHEMA.columns WHERE "
            cmdCommand.CommandText &= " TABLE_CATALOG = @catalog"
            cmdCommand.CommandText &= " and TABLE_SCHEMA = @schema"
            cmdCommand.CommandText &= " and TABLE_NAME = @table"
            ' TABLE_CATALOG is compared with the connection's database name, so only columns of
            ' the database this connection is attached to are matched.
            cmdCommand.Parameters.AddWithValue("@catalog", _aidbConnection.Database)
            cmdCommand.Parameters.AddWithValue("@schema", If(Schema, String.Empty))
            cmdCommand.Parameters.AddWithValue("@table", If(Tabelle, String.Empty))
            drTable = cmdCommand.ExecuteReader
            Do While drTable.Read
                TableField = New FieldsDefinition
                TableField.Name = drTable.GetString(0)
                TableField.Typ = drTable.GetString(1)
                If drTable.GetValue(2) IsNot System.DBNull.Value Then
                    TableField.Size = CInt(drTable.GetValue(2))
                    TableField.Precision = CInt(drTable.GetValue(3))
                End If
                ' The list is not cleared, so calling the method twice with the same list repeats
                ' the columns.
                TableFields.Add(TableField)
            Loop
            drTable.Close()
            drTable.Dispose()

            Return True
        Catch ex As Exception
            _lastException = ex
            Return False

        Finally
            ' After the explicit Close on success this only acts when an exception left the reader
            ' open; the command is disposed on every path.
            If drTable IsNot Nothing AndAlso Not drTable.IsClosed Then
                drTable.Close()
            End If

            cmdCommand.Dispose()
        End Try
    End Function
#End Region 'Struktur

End Class
