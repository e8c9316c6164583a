' Builds and changes table structures for whichever database engine the connection uses. It can
' create a table from the field list of a dBase file on PostgreSQL or SQL Server. On SQL Server
' and MariaDB it adds primary keys and indexes and drops indexes. The public methods reset
' _lastException, pick an engine-specific private method by _dbType, and throw for engine types
' they do not handle. Each private method builds its statement text by concatenation, runs it on
' the shared _aidbConnection, and on failure stores the exception in _lastException and returns
' False instead of throwing. The key and index methods switch to Datenbank when it is given and
' differs from the current database, and switch back in Finally.
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Data.SqlClient

Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports MySql.Data.Types
Imports DotNetDBF

Imports Npgsql
Imports NpgsqlTypes
Partial Public Class HisConnection
    Implements IDisposable

    ''' <summary>
    ''' Recreates Schema.Tabelle on PostgreSQL with one column per dBase field and returns True once
    ''' the create statement has run. It copies no rows; only the structure is built. The steps run
    ''' in the order schema, drop, create, so an error in the column loop, such as an unsupported
    ''' field type, comes after the old table has been dropped and ends as False with the exception
    ''' in _lastException.
    ''' </summary>
    Private Function createTableFromDBaseFilePostgres(dbaseFile As String,
                                  Schema As String,
                                  Tabelle As String,
                                  setInt As List(Of String),
                                  CharAsVarchar As Boolean
        ) As Boolean
        _lastException = Nothing
        Dim dbfr As DBFReader = Nothing
        Dim sqlCmd As String
        Dim dbCmd As New Npgsql.NpgsqlCommand
        Try
            dbCmd.Connection = _aidbConnection
            ' The reader is opened before any statement runs, so a missing or unreadable dBase
            ' file fails before the schema or table is touched.
            dbfr = New DBFReader(dbaseFile)   ' create an instance of the DBFReader class
            ' Names in this list are compared case-sensitively with the raw dBase field name. A
            ' matching character field becomes fixed-length character with explicit null and
            ' ignores CharAsVarchar.
            Dim dictioFelder As List(Of String) = getDictioFelder(Tabelle)

            '0 Schema schon da ?
            If Schema <> "public" Then
                dbCmd.CommandText = "CREATE SCHEMA if not exists " & Schema
                dbCmd.ExecuteNonQuery()
            End If

            ' We delete the table first
            dbCmd.CommandText = "drop table if exists " & Schema & "." & Tabelle
            ' In ADO.NET a timeout of 0 removes the time limit. The setting stays on dbCmd, so it
            ' also covers the create statement that later runs on the same command.
            dbCmd.CommandTimeout = 0
            dbCmd.ExecuteNonQuery()
            '1 create table
            sqlCmd = "create table " & Schema & "." & Tabelle.ToLower & " ("
            Dim dataType As String = ""
            Dim dataLen As Integer = 0    ' in bytes, not in characters
            Dim fieldName As String = ""

            ' firstTime puts a comma before every column except the first.
            Dim firstTime As Boolean = True
            For i As Integer = 0 To dbfr.Fields.Count - 1
                If (Not firstTime) Then
                    sqlCmd &= ","
                End If
                ' recognize the datatype of the field
                fieldName = dbfr.Fields(i).Name
                dataLen = dbfr.Fields(i).FieldLen
                dataType = dbfr.Fields(i).DataTyp
                sqlCmd &= """" & fieldName.ToLower & """"
                ' setInt overrides the dBase type with bigint. The lookup uses the lowercased
                ' field name, so entries must be lowercase: "kdnr" matches the field KDNR, but
                ' "KDNR" does not. A null or empty list skips the override.
                If (setInt IsNot Nothing AndAlso setInt.Count > 0 AndAlso setInt.Contains(fieldName.ToLower)) Then
                    sqlCmd &= " bigint"

                ElseIf fieldName = "AZ" Then ' nur im ERP relevant, deswegen hart verkabelt
                    ' Only a field named exactly AZ in upper case reaches this branch, unless
                    ' setInt already claimed it. It gets character(4) whatever its dBase width.
                    sqlCmd &= " character(4)"

                Else
                    Select Case dataType
                        Case NativeDbType.Char
                            ' character
                            If dictioFelder.Contains(fieldName) Then
                                ' Felder dürfen NULL sein
                                sqlCmd &= " character(" & dataLen.ToString & ") null"
                            Else
                                If (CharAsVarchar) Then
                                    sqlCmd &= " character varying(" & dataLen.ToString & ")"
                                Else
                                    sqlCmd &= " character(" & dataLen.ToString & ")"
                                End If

                            End If

                        Case NativeDbType.Date, NativeDbType.Timestamp
                            'immer "null" erlauben

                            sqlCmd &= " timestamp null"

                        Case NativeDbType.Double
                            sqlCmd &= " double precision"
                        Case NativeDbType.Float
                            sqlCmd &= " double precision"
                        Case NativeDbType.Numeric
                            ' With no decimals, every numeric becomes bigint whatever its width.
                            ' Otherwise the precision is one less than the field width: width 10
                            ' with 2 decimals gives numeric(9,2), which leaves seven digits before
                            ' the point.
                            Dim dez As Integer = dbfr.Fields(i).decimalCount
                            If (dez = 0) Then
                                sqlCmd &= " bigint"
                            Else
                                sqlCmd &= " numeric(" & (dataLen - 1).ToString & "," & dez.ToString & ")"
                            End If
                        Case NativeDbType.Logical
                            sqlCmd &= " boolean"
                        Case NativeDbType.Memo
                            ' text
                            sqlCmd &= " text"
                        Case Else
                            ' The throw is caught below, so callers see it only as False, with the
                            ' message in _lastException.
                            Throw New Exception("Unbekannter Datentyp " & dataType & " bei " & fieldName)
                    End Select
                End If
                firstTime = False
            Next

            ' beim ersten create table prüfen, ob neue Felder eingefügt werden müssen
            If Tabelle.ToLower = "benutzer" Then
                sqlCmd &= ", sp_quabetra bigint null"
                sqlCmd &= ", sp_setup bigint not null default 0"
                sqlCmd &= ", sp_etc1 bigint not null default 0"
                sqlCmd &= ", sp_versand bigint not null default 0"
                sqlCmd &= ", sp_etc2 bigint not null default 0"
                sqlCmd &= ", sp_kunden bigint not null default 0"
            End If
            sqlCmd &= ")"

            dbCmd.CommandText = sqlCmd
            dbCmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            ' dbfr stays Nothing when the DBFReader constructor fails, so the check skips closing
            ' a reader that was never opened.
            If Not dbfr Is Nothing Then
                dbfr.Close()
                dbfr.Dispose()
            End If
            dbCmd.Dispose()
        End Try
    End Function ' createTableFromDBaseFile

    ''' <summary>
    ''' Does the same job as the PostgreSQL variant, for SQL Server. It checks for the schema and
    ''' the table through INFORMATION_SCHEMA and drops an existing table before creating it. Names
    ''' are bracketed and keep their original case. The type mapping differs in its numeric rules
    ''' and in using nchar and nvarchar for character fields.
    ''' </summary>
    Private Function createTableFromDBaseFileSQLServer(dbaseFile As String,
                                 Schema As String,
                                 Tabelle As String,
                                 setInt As List(Of String),
                                  CharAsVarchar As Boolean) As Boolean
        _lastException = Nothing
        Dim dbfr As DBFReader = Nothing
        Dim sqlCmd As String
        Dim dbCmd As New SqlClient.SqlCommand
        Try
            dbCmd.Connection = _aidbConnection
            dbfr = New DBFReader(dbaseFile)   ' create an instance of the DBFReader class
            Dim dictioFelder As List(Of String) = getDictioFelder(Tabelle)

            '0  Schema schon da ?
            sqlCmd = "SELECT COUNT(*) From INFORMATION_SCHEMA.SCHEMATA As S" & " Where S.SCHEMA_NAME = @schema"
            dbCmd.CommandText = sqlCmd
            ' The @schema parameter stays on dbCmd and is reused by the table-existence query
            ' below, which only adds @table.
            dbCmd.Parameters.AddWithValue("@schema", Schema)
            If CType(dbCmd.ExecuteScalar, Integer) = 0 Then
                ' A missing schema is created with dbo as its owner.
                sqlCmd = "CREATE SCHEMA " & Schema & " AUTHORIZATION dbo"
                dbCmd.CommandText = sqlCmd
                dbCmd.ExecuteNonQuery()
            End If

            dbCmd.CommandText = "select count(*) from INFORMATION_SCHEMA.TABLES"
            dbCmd.CommandText &= " where TABLE_SCHEMA = @schema"
            dbCmd.CommandText &= " and TABLE_NAME = @table"
            dbCmd.Parameters.AddWithValue("@table", Tabelle)

            ' The drop runs only when the count is 1, meaning the table exists. The timeout of 0
            ' is set only on this path, so a create without a preceding drop keeps the command's
            ' default timeout.
            If CType(dbCmd.ExecuteScalar, Integer) = 1 Then
                '1a delete table
                dbCmd.CommandText = "drop table [" & Schema & "].[" & Tabelle & "]"
                dbCmd.CommandTimeout = 0

                dbCmd.ExecuteNonQuery()
            End If
            ' The parameters are cleared because the create statement that follows on the same
            ' command uses none.
            dbCmd.Parameters.Clear()


            '1 create table
            sqlCmd = "create table [" & Schema & "].[" & Tabelle & "] ("

            Dim dataType As String = ""
            Dim dataLen As Integer = 0    ' in bytes, not in characters
            Dim fieldName As String = ""

            Dim firstTime As Boolean = True
            For i As Integer = 0 To dbfr.Fields.Count - 1
                If (Not firstTime) Then
                    sqlCmd &= ","
                End If
                ' recognize the datatype of the field
                fieldName = dbfr.Fields(i).Name
                dataLen = dbfr.Fields(i).FieldLen
                dataType = dbfr.Fields(i).DataTyp
                ' Field names are bracketed as given, so SQL Server columns keep the dBase case,
                ' unlike on the PostgreSQL path.
                sqlCmd &= "[" & fieldName & "]"

                If (setInt IsNot Nothing AndAlso setInt.Count > 0 AndAlso setInt.Contains(fieldName.ToLower)) Then
                    sqlCmd &= " [bigint]"

                ElseIf fieldName = "AZ" Then ' nur im ERP relevant, deswegen hart verkabelt
                    sqlCmd &= " [char](4)"
                Else
                    Select Case dataType
                        Case DotNetDBF.NativeDbType.Char
                            ' A character field in the dictionary list becomes nullable nchar. Any
                            ' other character field becomes nvarchar when CharAsVarchar is set and
                            ' nchar otherwise, with the field width as the length.
                            If dictioFelder.Contains(fieldName) Then
                                ' Felder dürfen NULL sein
                                sqlCmd &= " [nchar] (" & dataLen.ToString & ") null"
                            Else
                                If (CharAsVarchar) Then

                                    sqlCmd &= " [nvarchar] (" & dataLen.ToString & ")"
                                Else
                                    sqlCmd &= " [nchar] (" & dataLen.ToString & ")"

                                End If

                            End If
                        Case DotNetDBF.NativeDbType.Date, DotNetDBF.NativeDbType.Timestamp
                            ' Unlike the PostgreSQL path, no null is written here, so the column's
                            ' nullability follows the session's defaults.
                            sqlCmd &= " [datetime2]"
                        Case DotNetDBF.NativeDbType.Double
                            sqlCmd &= " [float]"
                        Case DotNetDBF.NativeDbType.Float
                            sqlCmd &= " [float]"
                        Case DotNetDBF.NativeDbType.Numeric
                            Dim dez As Integer = dbfr.Fields(i).decimalCount
                            ' The decimal count picks the type. 0 gives int or bigint by width,
                            ' exactly 2 gives money whatever the width, and any other count gives
                            ' decimal with the full field width as precision. For example, width 8
                            ' with 3 decimals gives decimal(8,3), whereas the PostgreSQL path
                            ' subtracts one from the width.
                            Select Case dez
                                Case 0
                                    ' Numeric fields without decimals and fewer than ten positions
                                    ' become int here, which holds values up to 2,147,483,647.
                                    ' Longer fields become bigint, as on the PostgreSQL path.
                                    If dataLen >= 10 Then
                                        sqlCmd &= " [bigint]"
                                    Else
                                        sqlCmd &= " [int]"
                                    End If
                                Case 2
                                    sqlCmd &= " [money]"
                                Case Else
                                    sqlCmd &= " [decimal] (" & dataLen.ToString & "," & dez.ToString & ")"

                            End Select

                        Case DotNetDBF.NativeDbType.Logical
                            sqlCmd &= " [bit]"
                        Case DotNetDBF.NativeDbType.Memo
                            sqlCmd &= " [text]"
                        Case Else
                            Throw New Exception("Unbekannter Datentyp " & dataType & " bei " & fieldName)
                    End Select
                End If
                firstTime = False
            Next

            ' beim ersten create table prüfen, ob neue Felder eingefügt werden müssen
            If Tabelle.ToLower = "benutzer" Then
                sqlCmd &= ", sp_quabetra bigint null"
                sqlCmd &= ", sp_setup bigint not null default 0"
                sqlCmd &= ", sp_etc1 bigint not null default 0"
                sqlCmd &= ", sp_versand bigint not null default 0"
                sqlCmd &= ", sp_etc2 bigint not null default 0"
                sqlCmd &= ", sp_kunden bigint not null default 0"
            End If
            sqlCmd &= ")"

            dbCmd.CommandText = sqlCmd
            dbCmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            If Not dbfr Is Nothing Then
                dbfr.Close()
                dbfr.Dispose()
            End If
            dbCmd.Dispose()
        End Try


    End Function ' createTableFromDBaseFileSQLServer

    ''' <summary>
    ''' Adds a primary key over Felder, in the order given. Only SQL Server and MariaDB are handled;
    ''' any other connection type throws to the caller instead of setting _lastException.
    ''' </summary>
    Public Function createPrimaryKey(Felder As List(Of String), Tabelle As String, Optional Schema As String = "", Optional Datenbank As String = "") As Boolean
        _lastException = Nothing
        Select Case _dbType
            Case DBType.SQLServer
                Return createPrimaryKeySQLServer(Felder, Tabelle, Schema, Datenbank)
            Case DBType.MariaDB
                Return createPrimaryKeyMariaDB(Felder, Tabelle, Schema, Datenbank)
            Case Else
                Throw New Exception("Ungültiger Verbindungstyp")
        End Select
    End Function
    Private Function createPrimaryKeyMariaDB(Felder As List(Of String), Tabelle As String, Schema As String, Datenbank As String) As Boolean
        _lastException = Nothing
        Dim dbcommand As New MySqlClient.MySqlCommand
        ' wenn nicht ausdrücklich Datenbank angegeben wurde, auf die alte umschalten
        Dim initialDatabase As String = _aidbConnection.Database
        Try
            ' wenn nicht ausdrücklich Datenbank angegeben wurde, auf die alte umschalten
            If initialDatabase <> Datenbank AndAlso Datenbank <> "" Then
                ' The switch happens only when Datenbank is non-empty and differs from the current
                ' database. Finally uses the same test, so it switches back whenever a switch was
                ' attempted, even after an error.
                _aidbConnection.ChangeDatabase(Datenbank)
            End If
            dbcommand.Connection = _aidbConnection
            dbcommand.CommandText = "ALTER TABLE "
            If Schema = String.Empty Then
                dbcommand.CommandText &= "`" & Tabelle & "`"
            Else
                ' Schema and table sit inside one pair of backticks, so MariaDB reads
                ' Schema.Tabelle as a single table name containing a dot. dropAllIndicesMariaDB
                ' builds its lookup name the same way.
                dbcommand.CommandText &= "`" & Schema & "." & Tabelle & "`"
            End If
            dbcommand.CommandText &= " ADD PRIMARY KEY ("
            ' prepare fieldlist
            Dim sFieldList As String = String.Empty
            For Each Feld As String In Felder
                sFieldList &= "`" & Feld & "`,"
            Next
            ' Each field is followed by a comma, and Trim removes the trailing one: id and nr give
            ' `id`,`nr`. An empty Felder leaves an empty list, which the server rejects, so the
            ' call returns False.
            sFieldList = sFieldList.Trim(","c)
            dbcommand.CommandText &= sFieldList
            dbcommand.CommandText &= ")"
            dbcommand.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            ' wenn nicht ausdrücklich Datenbank angegeben wurde, auf die alte zurückschalten
            If initialDatabase <> Datenbank AndAlso Datenbank <> "" Then
                _aidbConnection.ChangeDatabase(initialDatabase)
            End If
            dbcommand.Dispose()
        End Try
    End Function


    Private Function createPrimaryKeySQLServer(Felder As List(Of String), Tabelle As String, Schema As String, Datenbank As String) As Boolean
        _lastException = Nothing
        Dim dbcommand As New System.Data.SqlClient.SqlCommand
        ' wenn nicht ausdrücklich Datenbank angegeben wurde, auf die alte umschalten
        Dim initialDatabase As String = _aidbConnection.Database
        Try
            ' wenn nicht ausdrücklich Datenbank angegeben wurde, auf die alte umschalten
            If initialDatabase <> Datenbank AndAlso Datenbank <> "" Then
                _aidbConnection.ChangeDatabase(Datenbank)
            End If
            dbcommand.Connection = _aidbConnection
            ' An empty Schema leaves the table unqualified, so SQL Server resolves it through the
            ' user's default schema.
            dbcommand.CommandText = "alter table " & If(Schema = String.Empty, "", "[" & Schema & "].") & "[" & Tabelle & "]"
            ' The constraint is named PK_ followed by Tabelle, for example PK_Artikel; the schema
            ' is not part of the name.
            dbcommand.CommandText &= " add constraint [PK_" & Tabelle & "]"
            dbcommand.CommandText &= " PRIMARY KEY CLUSTERED"
            ' prepare fieldlist
            Dim sFieldList As String = String.Empty
            For Each Feld As String In Felder
                ' Every field is sorted ascending. Trim strips only commas, so the list keeps its
                ' leading space: a and b give " [a] ASC, [b] ASC".
                sFieldList &= " [" & Feld & "] ASC,"
            Next
            sFieldList = sFieldList.Trim(","c)
            dbcommand.CommandText &= " (" & sFieldList & ")"

            ' The WITH options spell out each index setting, and the key is placed on the PRIMARY
            ' filegroup. With IGNORE_DUP_KEY OFF, an insert with a duplicate key value fails
            ' instead of being skipped.
            dbcommand.CommandText &= " WITH"
            dbcommand.CommandText &= "("
            dbcommand.CommandText &= "PAD_INDEX = OFF"
            dbcommand.CommandText &= ", STATISTICS_NORECOMPUTE = OFF"
            dbcommand.CommandText &= ", SORT_IN_TEMPDB = OFF"
            dbcommand.CommandText &= ", IGNORE_DUP_KEY = OFF"
            dbcommand.CommandText &= ", ONLINE = OFF"
            dbcommand.CommandText &= ", ALLOW_ROW_LOCKS = ON"
            dbcommand.CommandText &= ", ALLOW_PAGE_LOCKS = ON"
            dbcommand.CommandText &= ")"

            dbcommand.CommandText &= " on [PRIMARY]"


            dbcommand.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            ' wenn nicht ausdrücklich Datenbank angegeben wurde, auf die alte zurückschalten
            If initialDatabase <> Datenbank AndAlso Datenbank <> "" Then
                _aidbConnection.ChangeDatabase(initialDatabase)
            End If
            dbcommand.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' createIndex
    ''' </summary>
    ''' <param name="Index2Create">Name des zu erzeugenden Index</param>
    ''' <param name="Felder">Liste der Feldnamen des zu erzeugenden Index</param>
    ''' <param name="Tabelle">Name der Tabelle, zu der der Index gehört</param>
    ''' <param name="Schema"> bei SQLServer "dbo" oder andere (Creator-Benutzer), bei 'MySql' Namengibt, bei Postgres wird Namengibt ignoriert</param>
    ''' <param name="Datenbank">Falls nicht aktuelle existierende Datenbank benutzt werden soll</param>
    ''' <returns>true/false Ex in lastException</returns>
    ''' <remarks>Postgres fehlt noch</remarks>
    Public Function createIndex(Index2Create As String, Felder As List(Of String), Tabelle As String, Optional Schema As String = "", Optional Datenbank As String = "") As Boolean
        ' Only MariaDB and SQL Server reach a builder. Postgres throws NotImplementedException and
        ' other types throw a general exception, and neither is caught here, so callers must
        ' handle exceptions as well as a False result.
        _lastException = Nothing
        Select Case _dbType
            Case DBType.MariaDB
                Return createIndexMariaDB(Index2Create, Felder, Tabelle, Schema, Datenbank)
            Case DBType.SQLServer
                Return createIndexSQLServer(Index2Create, Felder, Tabelle, Schema, Datenbank)
            Case DBType.Postgres
                Throw New NotImplementedException
            Case Else
                Throw New Exception("Ungültiger Verbindungstyp")
        End Select
    End Function
    ''' <summary>
    ''' Adds a non-unique index named Index2Create through ALTER TABLE. Table and field names follow
    ''' the same backtick rules as createPrimaryKeyMariaDB, including the dotted single identifier
    ''' when Schema is set.
    ''' </summary>
    Private Function createIndexMariaDB(Index2Create As String, fields As List(Of String), Tabelle As String, Schema As String, Datenbank As String) As Boolean
        _lastException = Nothing
        Dim dbcommand As New MySql.Data.MySqlClient.MySqlCommand
        ' wenn nicht ausdrücklich Datenbank angegeben wurde, auf die alte umschalten
        Dim initialDatabase As String = _aidbConnection.Database
        Try
            ' wenn nicht ausdrücklich Datenbank angegeben wurde, auf die alte umschalten
            If initialDatabase <> Datenbank AndAlso Datenbank <> "" Then
                _aidbConnection.ChangeDatabase(Datenbank)
            End If
            dbcommand.Connection = _aidbConnection
            If Schema = String.Empty Then
                dbcommand.CommandText = "alter table `" & Tabelle & "` add index `" & Index2Create & "`"
            Else
                dbcommand.CommandText = "alter table `" & Schema & "." & Tabelle & "` add index `" & Index2Create & "`"
            End If

            ' prepare fieldlist
            Dim sFieldList As String = String.Empty
            For Each Feld As String In fields
                sFieldList &= "`" & Feld & "`,"
            Next
            sFieldList = sFieldList.Trim(","c)
            dbcommand.CommandText &= "(" & sFieldList & ")"
            dbcommand.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            ' wenn nicht ausdrücklich Datenbank angegeben wurde, auf die alte zurückschalten
            If initialDatabase <> Datenbank AndAlso Datenbank <> "" Then
                _aidbConnection.ChangeDatabase(initialDatabase)
            End If
            dbcommand.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds CREATE INDEX with the index name unquoted and the table and fields bracketed.
    ''' createIndex passes its own Schema, whose default is empty, so on that path the dbo default
    ''' here is not used and the table is left unqualified.
    ''' </summary>
    Private Function createIndexSQLServer(Index2Create As String, fields As List(Of String), Tabelle As String, Optional Schema As String = "dbo", Optional Datenbank As String = "") As Boolean
        _lastException = Nothing
        Dim dbcommand As New System.Data.SqlClient.SqlCommand
        ' wenn nicht ausdrücklich Datenbank angegeben wurde, auf die alte umschalten
        Dim initialDatabase As String = _aidbConnection.Database
        Try
            If initialDatabase <> Datenbank AndAlso Datenbank <> "" Then
                _aidbConnection.ChangeDatabase(Datenbank)
            End If
            dbcommand.Connection = _aidbConnection
            dbcommand.CommandText = "create index " & Index2Create & " on " & If(Schema = String.Empty, "", "[" & Schema & "].") & "[" & Tabelle & "]"
            ' prepare fieldlist
            Dim sFieldList As String = String.Empty
            For Each Feld As String In fields
                sFieldList &= " [" & Feld & "] ASC,"
            Next
            sFieldList = sFieldList.Trim(","c)
            dbcommand.CommandText &= " (" & sFieldList & ")"
            dbcommand.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            ' wenn nicht ausdrücklich Datenbank angegeben wurde, auf die alte zurückschalten
            If initialDatabase <> Datenbank AndAlso Datenbank <> "" Then
                _aidbConnection.ChangeDatabase(initialDatabase)
            End If
            dbcommand.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' dropAllIndices
    ''' </summary>
    ''' <param name="Tabelle">Name der Tabelle, zu der Index gehört</param>
    ''' <param name="Schema"> bei SQLServer "dbo" oder andere (Creator-Benutzer), bei 'MySql' Namengibt, bei Postgres wird Namengibt ignoriert</param>
    ''' <param name="Datenbank">Falls nicht aktuelle existierende Datenbank benutzt werden soll</param>
    ''' <returns>true/false Ex in lastException</returns>
    Public Function dropAllIndices(Tabelle As String, Optional Schema As String = "", Optional Datenbank As String = "") As Boolean
        ' Drops every named index of the table except the primary key. Only SQL Server and MariaDB
        ' are handled; other types throw uncaught.
        _lastException = Nothing
        Select Case _dbType
            Case DBType.SQLServer
                Return dropAllIndicesSQLServer(Tabelle, Schema, Datenbank)
            Case DBType.MariaDB
                Return dropAllIndicesMariaDB(Tabelle, Schema, Datenbank)
            Case Else
                Throw New Exception("Ungültiger Verbindungstyp")
        End Select
    End Function

    ''' <summary>
    ''' Collects the index names first and drops them only after the reader is closed. An open data
    ''' reader blocks further commands on the same SqlClient connection unless multiple active
    ''' result sets are enabled.
    ''' </summary>
    Private Function dropAllIndicesSQLServer(Tabelle As String, Optional Schema As String = "dbo", Optional Datenbank As String = "") As Boolean
        _lastException = Nothing
        ' building collection
        Dim indicesCollected As New List(Of String)
        Dim dbCmd As New System.Data.SqlClient.SqlCommand
        Dim initialDatabase As String = _aidbConnection.Database
        Dim reader As System.Data.SqlClient.SqlDataReader = Nothing
        Try
            ' wenn nicht ausdrücklich Datenbank angegeben wurde, auf die alte umschalten
            If Datenbank <> "" AndAlso Datenbank <> initialDatabase Then
                _aidbConnection.ChangeDatabase(Datenbank)
            End If

            dbCmd.Connection = _aidbConnection
            ' OBJECT_ID turns Schema.Tabelle into the table's id. "name is not null" excludes the
            ' nameless entry a heap table has in sys.indexes, and is_primary_key = 0 keeps the
            ' key's own index out of the list.
            dbCmd.CommandText = "SELECT name as index_name FROM sys.indexes where object_id = OBJECT_ID(@objectName)"
            dbCmd.CommandText &= " and name is not null"
            dbCmd.CommandText &= " and is_primary_key = 0"
            dbCmd.Parameters.AddWithValue("@objectName", Schema & "." & Tabelle)
            reader = dbCmd.ExecuteReader
            If reader.HasRows Then
                While reader.Read()
                    indicesCollected.Add(reader("index_name"))
                End While
            End If
            reader.Close()
            dbCmd.Parameters.Clear()
            For Each sIndex As String In indicesCollected
                ' Each drop uses the schema.table.index form. If one drop fails, the indexes
                ' already dropped stay dropped and the method returns False.
                dbCmd.CommandText = "drop index " & Schema & "." & Tabelle & "." & sIndex
                dbCmd.ExecuteNonQuery()
            Next
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            ' wenn nicht ausdrücklich Datenbank angegeben wurde, auf die alte zurückschalten
            If Datenbank <> "" AndAlso Datenbank <> initialDatabase Then
                _aidbConnection.ChangeDatabase(initialDatabase)
            End If
            dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Lists the table's indexes from INFORMATION_SCHEMA.STATISTICS in the current database, after
    ''' any switch, and then drops each one with ALTER TABLE.
    ''' </summary>
    Private Function dropAllIndicesMariaDB(Tabelle As String, Optional Schema As String = "", Optional Datenbank As String = "") As Boolean
        _lastException = Nothing
        ' building collection
        Dim indicesCollected As New List(Of String)
        Dim dbCmd As New MySql.Data.MySqlClient.MySqlCommand
        Dim initialDatabase As String = _aidbConnection.Database
        Try
            ' wenn nicht ausdrücklich Datenbank angegeben wurde, auf die alte umschalten
            If Datenbank <> "" AndAlso Datenbank <> initialDatabase Then
                _aidbConnection.ChangeDatabase(Datenbank)
            End If

            dbCmd.Connection = _aidbConnection
            ' Backticks are removed, and the schema is prefixed unless it is already there. With
            ' an empty Schema, StartsWith is always true and the name stays as given. With Schema
            ' x and table t, the lookup name becomes x.t, matching the dotted name the create
            ' methods produce.
            Dim lTabelle As String = Tabelle.Replace("`", "")
            If Not lTabelle.StartsWith(Schema) Then
                lTabelle = Schema & "." & lTabelle
            End If
            dbCmd.CommandText = "SELECT DISTINCT INDEX_NAME FROM INFORMATION_SCHEMA.STATISTICS"
            dbCmd.CommandText &= " WHERE table_schema = @schema"
            dbCmd.CommandText &= " AND table_name = @table"
            dbCmd.CommandText &= " AND INDEX_NAME != 'PRIMARY'"
            ' The index MariaDB made for a foreign key carries its name and cannot be dropped
            ' while the key exists, so it stays too.
            dbCmd.CommandText &= " AND INDEX_NAME NOT IN (SELECT CONSTRAINT_NAME FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS"
            dbCmd.CommandText &= " WHERE CONSTRAINT_SCHEMA = @schema AND TABLE_NAME = @table AND CONSTRAINT_TYPE = 'FOREIGN KEY')"
            ' @schema is bound to the connection's current database, which is Datenbank when a
            ' switch happened, not to the Schema argument.
            dbCmd.Parameters.AddWithValue("@schema", _aidbConnection.Database)
            dbCmd.Parameters.AddWithValue("@table", lTabelle)
            Dim reader As MySql.Data.MySqlClient.MySqlDataReader = dbCmd.ExecuteReader
            If reader.HasRows Then
                While reader.Read()
                    ' Names are stored already wrapped in backticks for the drop statement.
                    ' DISTINCT collapses the one row per indexed column that STATISTICS holds for
                    ' a multi-column index.
                    indicesCollected.Add("`" & reader.GetString("INDEX_NAME") & "`")
                End While
            End If
            reader.Close()
            reader.Dispose()
            dbCmd.Parameters.Clear()
            For Each sIndex As String In indicesCollected
                If Schema = String.Empty Then
                    ' The table is qualified with the current database and quoted as in the create
                    ' methods, using Tabelle as passed rather than the cleaned lookup name.
                    dbCmd.CommandText = "alter table " & _aidbConnection.Database & ".`" & Tabelle & "` drop index " & sIndex
                Else
                    dbCmd.CommandText = "alter table " & _aidbConnection.Database & ".`" & Schema & "." & Tabelle & "` drop index " & sIndex
                End If
                dbCmd.ExecuteNonQuery()
            Next
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            ' wenn nicht ausdrücklich Datenbank angegeben wurde, auf die alte zurückschalten
            If Datenbank <> "" AndAlso Datenbank <> initialDatabase Then
                _aidbConnection.ChangeDatabase(initialDatabase)
            End If
            dbCmd.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' dropIndex
    ''' </summary>
    ''' <param name="Index2Drop">Name des zu löschenden index</param>
    ''' <param name="Tabelle">Name der Tabelle, zu der der Index gehört</param>
    ''' <param name="Schema">Schema in dem Tabelle liegt, u.a. bei PgSql wichtig</param>
    ''' <returns>true/false Ex in lastException</returns>
    Public Function dropIndex(Index2Drop As String, Tabelle As String, Optional Schema As String = "", Optional Datenbank As String = "") As Boolean
        ' Removes a single named index. Only SQL Server and MariaDB are dispatched; other types
        ' throw to the caller.
        _lastException = Nothing
        Select Case _dbType
            Case DBType.SQLServer
                Return dropIndexSQLServer(Index2Drop, Tabelle, Schema, Datenbank)
            Case DBType.MariaDB
                Return dropIndexMariaDB(Index2Drop, Tabelle, Schema, Datenbank)
            Case Else
                Throw New Exception("Ungültiger Verbindungstyp")
        End Select
    End Function

End Class
