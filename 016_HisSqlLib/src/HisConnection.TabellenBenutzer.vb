Imports Npgsql
Imports System.Data.SqlClient
Imports System.Security.Cryptography

Partial Public Class HisConnection

    Implements IDisposable

    ''' <summary>
    ''' Selects which provider-specific branch the dispatcher methods run for the current
    ''' connection. UNBEKANNT is 0, so it is the value an unset field of this type holds.
    ''' TableExists and dropTable handle only SQLServer and MariaDB and throw for any other value.
    ''' createDBUser also accepts Postgres.
    ''' </summary>
    Public Enum DBType
        UNBEKANNT = 0
        SQLServer = 1
        MariaDB = 2
        Postgres = 3
    End Enum

    ''' <summary>
    ''' Describes a column by its name, its type as text, a size and a precision. None of the
    ''' methods here fill it.
    ''' </summary>
    Public Structure FieldsDefinition
        Public Name As String
        Public Typ As String
        Public Size As Integer
        Public Precision As Integer
    End Structure

    ''' <summary>
    ''' Names an index together with the ordered list of its column names.
    ''' </summary>
    Public Class IndexStructure
        Public Name As String
        Public Felder As New List(Of String)
    End Class

    ''' <summary>
    ''' Groups named FeldStruktur entries under one name.
    ''' </summary>
    Public Class DictioStruktur
        Public Name As String
        Public Felder As New List(Of FeldStruktur)
    End Class


    ''' <summary>
    ''' Maps one field name to a list of further field names.
    ''' </summary>
    Public Class FeldStruktur
        Public Feld As String
        Public Feldnamen As New List(Of String)
    End Class

    ''' <summary>
    ''' Drops an index on MariaDB only if it exists. Returns False both when the index is absent and
    ''' on error. Only the error case leaves an exception in _lastException, so callers can tell the
    ''' two apart.
    ''' </summary>
    Private Function dropIndexMariaDB(Index2Drop As String, Tabelle As String, Optional Schema As String = "", Optional Datenbank As String = "") As Boolean

        ' Cleared first so a stale exception from an earlier call is never mistaken for a failure
        ' of this one.
        _lastException = Nothing

        Dim c = New MySql.Data.MySqlClient.MySqlCommand()
        Dim SaveDatabase As String
        ' The current database is remembered so the Finally block can switch back to it, even when
        ' the drop throws.
        SaveDatabase = _aidbConnection.Database
        Try
            ' Switches only when a different database is named. The identical test in Finally
            ' makes the restore happen exactly when a switch happened.
            If Datenbank <> "" AndAlso
                                Datenbank <> SaveDatabase Then
                _aidbConnection.ChangeDatabase(Datenbank)
            End If
            ''
            ' Prüfen: gibt es den Index.
            '
            c.Connection = _aidbConnection
            ' STATISTICS has one row per indexed column, so a two-column index gives two rows.
            ' DISTINCT makes any existing index count as exactly 1.
            c.CommandText = "SELECT count(DISTINCT INDEX_NAME) FROM INFORMATION_SCHEMA.STATISTICS"
            c.CommandText &= " WHERE table_schema = @schema"
            ' MariaDB treats the database as the schema, so the current database, after any
            ' switch, is what gets matched.
            c.Parameters.AddWithValue("@schema", _aidbConnection.Database)
            If Schema = String.Empty Then
                c.CommandText &= " AND table_name = @table"
                c.Parameters.AddWithValue("@table", Tabelle)
            Else
                ' A non-empty Schema is not a separate level here. The table is looked up under
                ' the literal name "Schema.Tabelle" inside the current database.
                c.CommandText &= " AND table_name = @table"
                c.Parameters.AddWithValue("@table", Schema & "." & Tabelle)
            End If
            c.CommandText &= " AND INDEX_NAME = @index"
            c.Parameters.AddWithValue("@index", Index2Drop)

            If CInt(c.ExecuteScalar) = 1 Then
                c.Parameters.Clear()
                If Schema = String.Empty Then
                    ' Parameters cannot stand in for identifiers in ALTER TABLE, so the names are
                    ' concatenated. The backquotes keep a dotted name like "s.t" as one table
                    ' name, which matches the lookup above.
                    c.CommandText = String.Concat("alter table ", _aidbConnection.Database, ".`", Tabelle, "` drop index ", Index2Drop)
                Else
                    c.CommandText = String.Concat("alter table ", _aidbConnection.Database, ".`", Schema, ".", Tabelle, "` drop index ", Index2Drop)
                End If
                c.ExecuteNonQuery()
            Else
                Return False
            End If

            Return True

        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            If Datenbank <> "" AndAlso
                                Datenbank <> SaveDatabase Then
                _aidbConnection.ChangeDatabase(SaveDatabase)
            End If

            c.Dispose()
        End Try


    End Function

    ''' <summary>
    ''' Drops an index on SQL Server. An index that backs a primary key or unique constraint cannot
    ''' be removed with DROP INDEX, so the method first finds out which kind it is.
    ''' </summary>
    Private Function dropIndexSQLServer(Index2Drop As String, Tabelle As String, Schema As String, Optional Datenbank As String = "dbo") As Boolean

        _lastException = Nothing

        Dim c = New SqlClient.SqlCommand()
        Dim SaveDatabase As String
        SaveDatabase = _aidbConnection.Database
        ' An empty schema falls back to dbo, both for OBJECT_ID and for the bracketed names in the
        ' drop statement.
        If Schema = "" Then Schema = "dbo"
        Try
            If Datenbank <> "" AndAlso
                                Datenbank <> SaveDatabase Then
                _aidbConnection.ChangeDatabase(Datenbank)
            End If
            ''
            ' Prüfen: gibt es den Index.
            '
            c.Connection = _aidbConnection

            c.CommandText = "SELECT count(*) FROM sys.indexes"
            c.CommandText = c.CommandText & " where object_id = OBJECT_ID(@object)"
            ' OBJECT_ID resolves "schema.table" to the table's id, so only indexes of that one
            ' table are counted.
            c.Parameters.AddWithValue("@object", Schema & "." & Tabelle)
            c.CommandText = c.CommandText & " and name = @index"
            c.Parameters.AddWithValue("@index", Index2Drop)


            ' Index names are unique per table, so a count of 1 means the index exists. 0 leads to
            ' a False return without touching _lastException.
            If CInt(c.ExecuteScalar) = 1 Then
                ' The same query and parameters are reused with one more filter. A count of 1 now
                ' means the index is a primary key or unique constraint.
                c.CommandText &= " and (is_primary_key = 1 or is_unique_constraint = 1)"
                Dim isConstraint As Boolean = CInt(c.ExecuteScalar) = 1
                c.Parameters.Clear()
                If isConstraint Then
                    ' Constraints must be removed through ALTER TABLE ... DROP CONSTRAINT.
                    ' Dropping the constraint also removes its index.
                    c.CommandText = "alter table " & "[" & Schema & "].[" & Tabelle & "] drop constraint [" & Index2Drop & "]"
                Else
                    c.CommandText = "drop index [" & Index2Drop & "] on [" & Schema & "].[" & Tabelle & "]"
                End If
                c.ExecuteNonQuery()
            Else
                Return False
            End If

            Return True

        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            If Datenbank <> "" AndAlso
                                Datenbank <> SaveDatabase Then
                _aidbConnection.ChangeDatabase(SaveDatabase)
            End If

            c.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Tells whether a base table exists, using the branch for the connection's provider. On error
    ''' the branches return False and store the exception, so False alone does not prove absence.
    ''' </summary>
    Public Function TableExists(Tabelle As String, Optional ByVal Schema As String = "", Optional ByVal Datenbank As String = "") As Boolean

        _lastException = Nothing

        Select Case _dbType
            Case DBType.SQLServer
                Return TableExistsSQLServer(Tabelle, Schema, Datenbank)

            Case DBType.MariaDB
                Return TableExistsMariaDB(Tabelle, Schema, Datenbank)


            ' Unlike the branches, an unsupported provider is reported by throwing, not through
            ' _lastException.
            Case Else
                Throw New Exception("Ungültiger Verbindungstyp")
        End Select


    End Function

    ''' <summary>
    ''' Checks INFORMATION_SCHEMA.TABLES on SQL Server. Views are excluded by TABLE_TYPE, so a view
    ''' with the given name yields False.
    ''' </summary>
    Private Function TableExistsSQLServer(Tabelle As String, Schema As String, Datenbank As String) As Boolean

        _lastException = Nothing

        Dim c = New SqlClient.SqlCommand
        Dim SaveDatabase As String
        SaveDatabase = _aidbConnection.Database

        ' An empty schema means dbo, as in the other SQL Server methods.
        If Schema = "" Then Schema = "dbo"
        Dim retVal = False
        Try
            If Datenbank <> "" AndAlso
                    Datenbank <> SaveDatabase Then
                _aidbConnection.ChangeDatabase(Datenbank)
            End If

            c.Connection = _aidbConnection
            c.CommandText = "SELECT * FROM INFORMATION_SCHEMA.TABLES"
            c.CommandText = c.CommandText & " WHERE TABLE_TYPE = 'BASE TABLE'"
            ' The catalog is the current database, read after any switch, so Datenbank decides
            ' which database is searched.
            c.CommandText = c.CommandText & " AND TABLE_CATALOG = @catalog"
            c.Parameters.AddWithValue("@catalog", _aidbConnection.Database)
            c.CommandText = c.CommandText & " AND table_schema = @schema"
            c.Parameters.AddWithValue("@schema", Schema)
            c.CommandText = c.CommandText & " AND table_name = @table"
            c.Parameters.AddWithValue("@table", Tabelle)
            Dim r As SqlClient.SqlDataReader
            r = c.ExecuteReader
            ' Only the presence of a row matters. No columns of the result are read.
            If r.HasRows Then
                retVal = True
            End If
            r.Close()
            r.Dispose()

            Return retVal

        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            If Datenbank <> "" AndAlso
                                Datenbank <> SaveDatabase Then
                _aidbConnection.ChangeDatabase(SaveDatabase)
            End If

            c.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' MariaDB version of the table check. It has the same database switching and the same
    ''' "Schema.Tabelle" naming as dropIndexMariaDB.
    ''' </summary>
    Private Function TableExistsMariaDB(Tabelle As String, Schema As String, Datenbank As String) As Boolean

        _lastException = Nothing

        Dim c = New MySql.Data.MySqlClient.MySqlCommand()
        Dim myRead As MySql.Data.MySqlClient.MySqlDataReader = Nothing
        Dim SaveDatabase As String
        SaveDatabase = _aidbConnection.Database
        Dim retVal As Boolean = False
        Try
            If Datenbank <> "" AndAlso
                                Datenbank <> SaveDatabase Then
                _aidbConnection.ChangeDatabase(Datenbank)
            End If

            c.Connection = _aidbConnection
            c.CommandText = "SELECT * FROM INFORMATION_SCHEMA.TABLES"
            c.CommandText = c.CommandText & " WHERE TABLE_SCHEMA = @schema"
            c.Parameters.AddWithValue("@schema", _aidbConnection.Database)
            c.CommandText = c.CommandText & " AND TABLE_TYPE = 'BASE TABLE'"

            ' With a schema, the table name searched for is the dotted string, matching how
            ' dropTableMariaDB names such tables.
            If Schema = String.Empty Then
                c.CommandText = c.CommandText & " and table_name = @table"
                c.Parameters.AddWithValue("@table", Tabelle)
            Else
                c.CommandText = c.CommandText & " and table_name = @table"
                c.Parameters.AddWithValue("@table", Schema & "." & Tabelle)
            End If

            myRead = c.ExecuteReader
            If myRead.HasRows Then
                retVal = True
            End If
            myRead.Close()

            Return retVal


        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            If Datenbank <> "" AndAlso
                                Datenbank <> SaveDatabase Then
                _aidbConnection.ChangeDatabase(SaveDatabase)
            End If
            ' The reader is closed in Finally as well, because an exception after ExecuteReader
            ' would skip the Close in the Try block.
            If myRead IsNot Nothing Then
                If Not myRead.IsClosed Then
                    myRead.Close()
                End If
                myRead.Dispose()
            End If

            c.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Creates database users from the records of benutzer.dbf in the given folder. It runs one
    ''' provider-specific SQL script per record, with the name and passwort fields bound as
    ''' parameters. Returns False on the first failing record; users created before it remain.
    ''' </summary>
    Public Function createDBUser(dBaseFolder As String) As Boolean

        _lastException = Nothing

        Dim myDBF As DotNetDBF.DBFReader = Nothing
        Dim SaveDatabase As String
        SaveDatabase = _aidbConnection.Database
        ' Created from the connection itself, so the command and its parameters are of the right
        ' provider type for any of the three databases.
        Dim myCommand As Data.Common.DbCommand = _aidbConnection.CreateCommand()
        Try
            myCommand.Connection = _aidbConnection
            ''
            ' Sql-Statement besorgen
            '
            Dim SqlFile As String
            ' The script path is relative to the process's current directory, not to the assembly
            ' location.
            Select Case _dbType
                Case DBType.MariaDB
                    SqlFile = Environment.CurrentDirectory & "\sqlstatements\his\mariadb\CreateUser.sql"

                Case DBType.Postgres
                    SqlFile = Environment.CurrentDirectory & "\sqlstatements\his\postgres\CreateUser.sql"
                Case DBType.SQLServer
                    SqlFile = Environment.CurrentDirectory & "\sqlstatements\his\mssql\CreateUser.sql"


                Case Else
                    Throw New Exception("Ungültiger Verbindungstyp")
            End Select
            Dim Statement As String
            Statement = System.IO.File.ReadAllText(SqlFile)
            ' {db} in the script is replaced with the current database name once, before the loop,
            ' and the same text is reused for every record.
            Statement = Statement.Replace("{db}", _aidbConnection.Database)

            myDBF = New DotNetDBF.DBFReader(dBaseFolder & "\benutzer.dbf")
            ' Code page 437 is used to decode the text fields, so names and passwords with
            ' non-ASCII characters come through as the file stores them.
            myDBF.CharEncoding = System.Text.Encoding.GetEncoding(437)
            If myDBF.RecordCount > 0 Then
                Dim r As Object()
                r = myDBF.NextRecord
                ' NextRecord returns Nothing after the last record, which ends the loop.
                Do Until r Is Nothing
                    ' Name and password go to the statement as the parameters @myuser and @pwd.
                    myCommand.Parameters.Clear()
                    ' Field names are compared in lower case, so "NAME" or "Passwort" in the file
                    ' header also match. Any other fields are ignored.
                    For c As Integer = 0 To myDBF.Fields.Count - 1
                        Dim field As DotNetDBF.DBFField = (myDBF.Fields(c))
                        If field.Name.ToLower = "name" OrElse field.Name.ToLower = "passwort" Then
                            Dim par As Data.Common.DbParameter = myCommand.CreateParameter()
                            par.ParameterName = If(field.Name.ToLower = "name", "@myuser", "@pwd")
                            par.Value = r(c).ToString
                            myCommand.Parameters.Add(par)
                        End If
                    Next
                    myCommand.CommandText = Statement
                    ' Runs the script once per record. An error here leaves the loop and skips the
                    ' remaining records.
                    myCommand.ExecuteNonQuery()
                    r = myDBF.NextRecord
                Loop
            End If
            myDBF.Close()
            myDBF.Dispose()


            Return True


        Catch ex As Exception
            _lastException = ex

            Return False
        Finally
            myCommand.Dispose()

            If myDBF IsNot Nothing Then
                myDBF.Dispose()
            End If
        End Try
    End Function

    Private Function createDBUserPostgres(dBaseFolder As String) As Boolean
        Return False
    End Function
    ''' <summary>
    ''' MariaDB-only variant of createDBUser. It does the same per-record work with a MySqlCommand
    ''' and AddWithValue.
    ''' </summary>
    Private Function createDBUserMariaDB(dBaseFolder As String) As Boolean

        _lastException = Nothing

        Dim myDBF As DotNetDBF.DBFReader = Nothing
        Dim SaveDatabase As String
        SaveDatabase = _aidbConnection.Database
        Dim myCommand = New MySql.Data.MySqlClient.MySqlCommand()
        Try
            myCommand.Connection = _aidbConnection
            ''
            ' Sql-Statement besorgen
            '
            Dim SqlFile As String
            SqlFile = Environment.CurrentDirectory & "\sqlstatements\his\mariadb\CreateUser.sql"
            Dim Statement As String
            Statement = System.IO.File.ReadAllText(SqlFile)
            Statement = Statement.Replace("{db}", _aidbConnection.Database)

            myDBF = New DotNetDBF.DBFReader(dBaseFolder & "\benutzer.dbf")
            myDBF.CharEncoding = System.Text.Encoding.GetEncoding(437)
            If myDBF.RecordCount > 0 Then
                Dim r As Object()
                r = myDBF.NextRecord
                Do Until r Is Nothing
                    myCommand.Parameters.Clear()
                    For c As Integer = 0 To myDBF.Fields.Count - 1
                        Dim field As DotNetDBF.DBFField = (myDBF.Fields(c))
                        ' Both field tests run for every column. A file with both fields binds
                        ' @myuser and @pwd for each record.
                        If field.Name.ToLower = "name" Then
                            myCommand.Parameters.AddWithValue("@myuser", r(c).ToString)
                        End If
                        If field.Name.ToLower = "passwort" Then
                            myCommand.Parameters.AddWithValue("@pwd", r(c).ToString)
                        End If
                    Next
                    myCommand.CommandText = Statement
                    myCommand.ExecuteNonQuery()
                    r = myDBF.NextRecord
                Loop
            End If
            myDBF.Close()
            myDBF.Dispose()


            Return True


        Catch ex As Exception
            _lastException = ex

            Return False
        Finally


            myCommand.Dispose()

            If myDBF IsNot Nothing Then
                myDBF.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Drops a table using the branch for the connection's provider. Throws for providers other
    ''' than SQL Server and MariaDB.
    ''' </summary>
    Public Function dropTable(ByVal table2Drop As String, Optional ByVal Schema As String = "", Optional Datenbank As String = "") As Boolean
        _lastException = Nothing
        ' Set to False first, so the result is defined before the branch is chosen.
        dropTable = False
        Select Case _dbType
            Case DBType.SQLServer
                dropTable = dropTableSQLSerer(table2Drop, Schema, Datenbank)
            Case DBType.MariaDB
                dropTable = dropTableMariaDB(table2Drop, Schema, Datenbank)
            Case Else
                Throw New Exception("Ungültiger Verbindungstyp")
        End Select
    End Function
    ''' <summary>
    ''' MariaDB drop. Because of "if exists", it returns True even when the table was not there.
    ''' </summary>
    Private Function dropTableMariaDB(ByVal table2Drop As String, ByVal Schema As String, Datenbank As String) As Boolean

        _lastException = Nothing

        Dim i As Integer
        Dim SaveDatabase As String
        SaveDatabase = _aidbConnection.Database
        Dim c = New MySql.Data.MySqlClient.MySqlCommand()
        Try
            If Datenbank <> "" AndAlso
                                Datenbank <> SaveDatabase Then
                _aidbConnection.ChangeDatabase(Datenbank)
            End If
            c.Connection = _aidbConnection
            If Schema = String.Empty Then
                ' Each backquote in the name is doubled, so a name like a`b stays a single quoted
                ' identifier.
                c.CommandText = "drop table if exists `" & table2Drop.Replace("`", "``") & "`"
            Else
                ' The schema and table are joined inside one pair of backquotes, giving a table
                ' literally named "schema.table" in the current database.
                c.CommandText = "drop table if exists `" & Schema.Replace("`", "``") & "." & table2Drop.Replace("`", "``") & "`"
            End If
            i = c.ExecuteNonQuery
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            If Datenbank <> "" AndAlso
                                Datenbank <> SaveDatabase Then
                _aidbConnection.ChangeDatabase(SaveDatabase)
            End If

            c.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' SQL Server drop. A missing table returns False without an exception, so _lastException stays
    ''' Nothing in that case.
    ''' </summary>
    Private Function dropTableSQLSerer(ByVal table2Drop As String, ByVal schema As String, Datenbank As String) As Boolean

        _lastException = Nothing

        Dim i As Integer
        Dim SaveDatabase As String
        SaveDatabase = _aidbConnection.Database
        Dim c = New SqlClient.SqlCommand()
        Try
            If Datenbank <> "" AndAlso
                                Datenbank <> SaveDatabase Then
                _aidbConnection.ChangeDatabase(Datenbank)
            End If
            ' Brackets are stripped so a name given as [Kunden] matches TABLE_NAME and is not
            ' double-bracketed in the drop statement below.
            table2Drop = table2Drop.Replace("[", "")
            table2Drop = table2Drop.Replace("]", "")
            c.Connection = _aidbConnection
            c.CommandText = "select count(*) from INFORMATION_SCHEMA.TABLES"
            c.CommandText = c.CommandText & " where TABLE_SCHEMA = @schema"
            c.Parameters.AddWithValue("@schema", If(schema = "", "dbo", schema))
            c.CommandText = c.CommandText & " and TABLE_NAME = @table"
            c.Parameters.AddWithValue("@table", table2Drop)
            ' Counts the table in the chosen schema, with dbo if none is given. 0 means there is
            ' nothing to drop.
            i = CInt(c.ExecuteScalar)
            If i = 0 Then
                Return False
            End If

            ''
            ' Table-Name
            ''
            c.Parameters.Clear()
            ' The bracketed names are concatenated because DROP TABLE cannot take parameters for
            ' identifiers.
            c.CommandText = "drop table [" & If(schema = "", "dbo", schema) & "].[" & table2Drop & "]"

            i = c.ExecuteNonQuery
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            If Datenbank <> "" AndAlso
                                Datenbank <> SaveDatabase Then
                _aidbConnection.ChangeDatabase(SaveDatabase)
            End If

            c.Dispose()
        End Try

    End Function

End Class

''' <summary>
''' Encrypts and decrypts strings with Rijndael. The key is the MD5 hash of a key string, either
''' passed in or the CRYPTO constant. Encryption emits Base64 of the random IV followed by the
''' ciphertext. Decryption splits that IV off again. Text from one overload pair can only be read by
''' the pair using the same key string.
''' </summary>
Public Class QuaneNex

    ''' <summary>
    ''' Key string used by the single-argument overloads.
    ''' </summary>
    Public Const CRYPTO = "<ENCRYPTION_KEY>"

    ''' <summary>
    ''' Encrypts strPasswort with a key derived from strkey and returns the result as Base64, or ""
    ''' on any error.
    ''' </summary>
    Public Shared Function Verschluesselung(strPasswort As String, strkey As String) As String

        Dim retVal As String = String.Empty

        Try
            Dim RMCrypto As New RijndaelManaged()
            Dim md5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()

            ' MD5 gives 16 bytes for any key string, so Rijndael runs with a 128-bit key. Its
            ' default 128-bit block needs a 16-byte IV.
            Dim key As Byte() = md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(strkey))
            md5.Clear()


            RMCrypto.Key = key
            ' A new random IV per call means encrypting the same password twice gives different
            ' results. Stored values can only be compared after decrypting them.
            RMCrypto.GenerateIV()
            Dim iv As Byte() = RMCrypto.IV

            Dim Dateistream = New System.IO.MemoryStream()

            ' The IV is written in front of the ciphertext, so the decryptor can read its first 16
            ' bytes back as the IV.
            Dateistream.Write(iv, 0, iv.Length)

            Dim csEncrypt = New CryptoStream(Dateistream,
                RMCrypto.CreateEncryptor(), CryptoStreamMode.Write)

            Dim arrWrite As Byte() = System.Text.Encoding.UTF8.GetBytes(strPasswort)
            csEncrypt.Write(arrWrite, 0, arrWrite.Length)
            ' FlushFinalBlock adds the padding of the final block. For example, "abc" (3 bytes)
            ' becomes 16 cipher bytes; with the 16-byte IV that makes 32 bytes, 44 Base64
            ' characters.
            csEncrypt.FlushFinalBlock()

            retVal = Convert.ToBase64String(Dateistream.ToArray())

            csEncrypt.Close()
            RMCrypto.Clear()

            Return retVal

        Catch ex As Exception

            ' Errors are swallowed, and the caller sees only an empty result.
            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Same as the two-argument overload, with the key derived from CRYPTO.
    ''' </summary>
    Public Shared Function Verschluesselung(strPasswort As String) As String

        Dim retVal As String = String.Empty

        Try
            Dim RMCrypto As New RijndaelManaged()
            Dim md5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()

            Dim key As Byte() = md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(CRYPTO))
            md5.Clear()

            RMCrypto.Key = key
            RMCrypto.GenerateIV()
            Dim iv As Byte() = RMCrypto.IV

            Dim Dateistream = New System.IO.MemoryStream()

            Dateistream.Write(iv, 0, iv.Length)

            Dim csEncrypt = New CryptoStream(Dateistream,
                RMCrypto.CreateEncryptor(), CryptoStreamMode.Write)

            Dim arrWrite As Byte() = System.Text.Encoding.UTF8.GetBytes(strPasswort)
            csEncrypt.Write(arrWrite, 0, arrWrite.Length)
            csEncrypt.FlushFinalBlock()

            retVal = Convert.ToBase64String(Dateistream.ToArray())

            csEncrypt.Close()
            RMCrypto.Clear()

            Return retVal

        Catch ex As Exception

            Return ""


        End Try

    End Function

    ''' <summary>
    ''' Reverses Verschluesselung for the same key string. It reads the 16-byte IV from the front,
    ''' then decrypts the rest. Any failure returns "", for example a wrong key whose padding does
    ''' not check out.
    ''' </summary>
    Public Shared Function Entschluesselung(strCrypt As String, strKey As String) As String

        Dim strDecrypt As String = String.Empty

        Try

            Dim RMCrypto As New RijndaelManaged()
            ' Must match the 16-byte IV that Verschluesselung writes in front of the ciphertext.
            Dim ivLen As Integer = 16

            ' create our Key
            Dim md5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()

            Dim key As Byte() = md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(strKey))
            md5.Clear()

            ' Invalid Base64 throws here and ends in the "" return.
            Dim arrCrypt As Byte() = Convert.FromBase64String(strCrypt)
            Dim ms As System.IO.MemoryStream = New System.IO.MemoryStream(arrCrypt)

            Dim arrIV As Byte() = New Byte(15) {}
            ' After this read the stream is positioned at the ciphertext, which is exactly where
            ' the decrypting CryptoStream starts reading.
            ms.Read(arrIV, 0, ivLen)

            RMCrypto.IV = arrIV
            RMCrypto.Key = key

            Dim csDecrypt As CryptoStream = New CryptoStream(ms,
                RMCrypto.CreateDecryptor(),
                CryptoStreamMode.Read)

            ' tmp array to store our decrypted result in
            Dim tmp As Byte() = New Byte(CInt(ms.Length - ivLen - 1)) {}
            Dim len As Integer = 0
            ' The buffer has room for all ciphertext bytes (32 input bytes give 16). Plaintext is
            ' always shorter because of the padding, so it always fits. In the "abc" example len
            ' ends at 3.
            Dim n As Integer = csDecrypt.Read(tmp, 0, tmp.Length)
            ' Read may return fewer bytes than asked for, so the loop continues until it returns
            ' 0.
            Do While n > 0
                len += n
                n = csDecrypt.Read(tmp, len, tmp.Length - len)
            Loop

            ' read into the reader to convert to string
            Dim sr As String = System.Text.Encoding.UTF8.GetString(tmp, 0, len)
            csDecrypt.Close()

            ' clear our RMCrypto session
            RMCrypto.Clear()

            ' set RetVal
            strDecrypt = sr

            Return strDecrypt

        Catch ex As Exception

            ' Errors of any kind, including a mismatched key, are reported only as "".
            Return ""

        End Try


    End Function

    ''' <summary>
    ''' Same as the two-argument overload, with the key derived from CRYPTO. It decrypts what the
    ''' single-argument Verschluesselung produced.
    ''' </summary>
    Public Shared Function Entschluesselung(strCrypt As String) As String

        Dim strDecrypt As String = String.Empty
        Try

            Dim RMCrypto As New RijndaelManaged()
            Dim ivLen As Integer = 16

            ' create our Key
            Dim md5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()

            Dim key As Byte() = md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(CRYPTO))
            md5.Clear()

            Dim arrCrypt As Byte() = Convert.FromBase64String(strCrypt)
            Dim ms As System.IO.MemoryStream = New System.IO.MemoryStream(arrCrypt)

            Dim arrIV As Byte() = New Byte(15) {}
            ms.Read(arrIV, 0, ivLen)

            RMCrypto.IV = arrIV
            RMCrypto.Key = key

            Dim csDecrypt As CryptoStream = New CryptoStream(ms,
                RMCrypto.CreateDecryptor(),
                CryptoStreamMode.Read)

            ' tmp array to store our decrypted result in
            Dim tmp As Byte() = New Byte(CInt(ms.Length - ivLen - 1)) {}
            Dim len As Integer = 0
            Dim n As Integer = csDecrypt.Read(tmp, 0, tmp.Length)
            Do While n > 0
                len += n
                n = csDecrypt.Read(tmp, len, tmp.Length - len)
            Loop

            ' read into the reader to convert to string
            Dim sr As String = System.Text.Encoding.UTF8.GetString(tmp, 0, len)
            csDecrypt.Close()

            ' clear our RMCrypto session
            RMCrypto.Clear()

            ' set RetVal
            strDecrypt = sr


            Return strDecrypt


        Catch ex As Exception

            Return ""

        End Try


    End Function

End Class
