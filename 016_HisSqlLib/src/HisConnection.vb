' Wraps one ADO.NET DbConnection for MariaDB/MySQL, SQL Server or PostgreSQL, with the provider
' chosen by a DBType value. The connection is built from the global INI file that netz.ini in the
' working directory points to, from a raw connection string, from a HisServer, or from explicit
' server parameters, and every constructor needs netz.ini to exist. Other members pass work on to
' the wrapped connection and record failures in lastException. prüfeFunktionen dispatches by
' database type to routines that create a routinen bookkeeping table, list the installed functions
' and create the missing helper functions through the insertFunction helpers, which also write a
' version row.
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient
Imports Npgsql
Imports System.Data.Common


Partial Public Class HisConnection
    Implements IDisposable

    ''' <summary>
    ''' Holds netz.ini from the current working directory. Its "ini" section's "global" key supplies
    ''' the path of the global INI file.
    ''' </summary>
    Protected netzINI As IniFile
    ''' <summary>
    ''' Holds the global INI file. The INI constructor reads the SQLServer section and the
    ''' connection section from it. The other constructors load it but do not read it in this class.
    ''' </summary>
    Protected myINIGlobal As IniFile
    ''' <summary>
    ''' Set by every constructor. ShrinkDatabase and prüfeFunktionen branch on it to pick
    ''' provider-specific SQL.
    ''' </summary>
    Protected _dbType As HisConnection.DBType
    ''' <summary>
    ''' Cleared at the start of several methods and set in the catch blocks of the shrink, check,
    ''' drop and insert helpers, so callers can inspect the cause after a False result.
    ''' </summary>
    Protected _lastException As Exception
    ''' <summary>
    ''' The provider connection typed as the common base class. Constructors create it but leave it
    ''' closed unless autoOpen is set. It is disposed by this class.
    ''' </summary>
    Protected _aidbConnection As DbConnection
    ''' <summary>
    ''' Guards Dispose so a second call does nothing.
    ''' </summary>
    Private disposed As Boolean = False

    ''' <summary>
    ''' Disposes the managed connection through the Boolean overload, then suppresses finalization
    ''' because no unmanaged state is held here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Overridable so subclasses can release their own state. The connection is disposed and the
    ''' flag set only when called with disposing True.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposed Then
            Return
        End If

        If disposing Then
            ' Free other state (managed objects).
            _aidbConnection.Dispose()
            disposed = True
        End If
    End Sub
    ''' <summary>
    ''' Exposes the raw provider connection so callers can build provider-specific commands.
    ''' Disposing or closing it from outside also affects this wrapper.
    ''' </summary>
    Public ReadOnly Property Connection As Common.DbConnection
        Get
            Return _aidbConnection
        End Get
    End Property
    Public ReadOnly Property connectionType As DBType
        Get
            Return _dbType
        End Get
    End Property
    ''' <summary>
    ''' Declared without a type, so VB returns Object and callers must cast it to Exception.
    ''' </summary>
    Public ReadOnly Property lastException
        Get
            Return _lastException
        End Get
    End Property
    ''' <summary>
    ''' Reports the provider's current database, which follows any ChangeDatabase call.
    ''' </summary>
    Public ReadOnly Property Database As String
        Get
            Return _aidbConnection.Database
        End Get
    End Property
    ''' <summary>
    ''' Initialisieren der Connection mit den Daten aus der netz.ini im aktuellen Verzeichnis
    ''' </summary>
    ''' <param name="autoOpen"></param>
    Public Sub New(Optional autoOpen As Boolean = False, Optional CryptedPassword As Boolean = False)
        ' The path is the working directory plus a backslash, so the lookup depends on where the
        ' process was started, not on where the assembly lives.
        If Not IO.File.Exists(IO.Directory.GetCurrentDirectory + "\netz.ini") Then
            Throw New Exception("Netz.ini nicht vorhanden")
        Else
            netzINI = New IniFile(IO.Directory.GetCurrentDirectory + "\netz.ini")
            ' The value of key "global" in section "ini" of netz.ini is itself the path of the
            ' global INI file.
            myINIGlobal = New IniFile(netzINI("ini")("global"))
            Dim connectionName = myINIGlobal("SQL")
            ' The ServerHis key of the SQLServer section names the section that holds Server,
            ' Database, Login, User, Password, Port and DBTyp.
            Dim ConnType = myINIGlobal("SQLServer").GetStr("ServerHis", "")

            Dim myINI As IniFile.Section = myINIGlobal(ConnType)

            ' A missing DBTyp key yields 0, which is accepted only if it matches one of the three
            ' enum members handled below. Otherwise Case Else throws.
            _dbType = myINIGlobal(ConnType).GetInt("DBTyp", 0)
            Dim Server As String = myINIGlobal(ConnType).GetStr("Server", "")
            Dim Database As String = myINIGlobal(ConnType).GetStr("Database", "")
            ' Login is read as a string with the default "0", and the branches below compare it
            ' with the number 0.
            Dim login As String = myINIGlobal(ConnType).GetStr("Login", "0")
            Dim User As String = myINIGlobal(ConnType).GetStr("User", "")
            Dim Password As String = myINIGlobal(ConnType).GetStr("Password", "")
            Dim port As Integer = myINIGlobal(ConnType).GetInt("Port", 0)

            Select Case _dbType

                Case DBType.MariaDB

                    Dim cs = New MySqlConnectionStringBuilder
                    cs.Server = Server
                    cs.Database = Database
                    ' A port of 0 or less leaves the MySQL connector's default port in place.
                    If port > 0 Then
                        cs.Port = port
                    End If
                    ' Login 0 (or none) selects integrated security. Any other value uses User and the
                    ' stored Password, decrypted first when CryptedPassword is set.
                    If login = 0 Then
                        cs.IntegratedSecurity = True
                    Else
                        cs.UserID = User
                        If CryptedPassword Then
                            cs.Password = QuaneNex.Entschluesselung(Password)
                        Else
                            cs.Password = Password
                        End If

                    End If

                    _aidbConnection = New MySqlConnection(cs.ConnectionString)

                Case DBType.SQLServer

                    Dim cs = New SqlConnectionStringBuilder
                    cs.DataSource = Server
                    cs.InitialCatalog = Database

                    ' Same rule as the MariaDB branch: Login "0" means Windows integrated
                    ' security. Any other value sets IntegratedSecurity to False and logs in with
                    ' User and Password.
                    If login = 0 Then
                        cs.IntegratedSecurity = True
                    Else
                        cs.IntegratedSecurity = False
                        cs.UserID = User
                        If CryptedPassword Then
                            cs.Password = QuaneNex.Entschluesselung(Password)
                        Else
                            cs.Password = Password
                        End If
                    End If
                    ' Multiple active result sets let several readers or commands run on this one
                    ' connection at the same time.
                    cs.MultipleActiveResultSets = True
                    _aidbConnection = New SqlConnection(cs.ConnectionString)

                Case DBType.Postgres

                    ' The Postgres branch ignores Login and always sends User and Password. When
                    ' the INI gives no port it sets 5432 explicitly.
                    Dim cs = New NpgsqlConnectionStringBuilder
                    cs.Host = Server
                    If port > 0 Then
                        cs.Port = port
                    Else
                        cs.Port = 5432
                    End If

                    cs.Database = Database
                    cs.UserName = User
                    If CryptedPassword Then
                        cs.Password = QuaneNex.Entschluesselung(Password)
                    Else
                        cs.Password = Password
                    End If
                    _aidbConnection = New NpgsqlConnection(cs.ConnectionString)
                Case Else
                    ' The constructor stops with this exception, so the object is never created
                    ' for an unknown type.
                    Throw New Exception("Unbekannter Datenbanktyp")
            End Select
        End If
        ' With autoOpen the connection is opened at once. Otherwise the caller must open it before
        ' creating commands or transactions.
        If autoOpen Then
            open()
        End If

    End Sub

    ''' <summary>
    ''' Passes the connection string on unchanged. Every type other than MariaDB and SQLServer gets
    ''' an Npgsql connection, so this constructor never throws for an unknown type.
    ''' </summary>
    Public Sub New(Typ As DBType, connectionString As String, Optional autoOpen As Boolean = False)
        If Not IO.File.Exists(IO.Directory.GetCurrentDirectory + "\netz.ini") Then
            Throw New Exception("Netz.ini nicht vorhanden")
        Else
            _dbType = Typ
            netzINI = New IniFile(IO.Directory.GetCurrentDirectory + "\netz.ini")
            myINIGlobal = New IniFile(netzINI("ini")("global"))
            Select Case Typ
                Case DBType.MariaDB
                    _aidbConnection = New MySqlConnection(connectionString)
                Case DBType.SQLServer
                    _aidbConnection = New SqlConnection(connectionString)
                Case Else
                    _aidbConnection = New NpgsqlConnection(connectionString)
            End Select
        End If
        If autoOpen Then
            open()
        End If
    End Sub
    Public Sub New(Server As HisServer, Optional autoOpen As Boolean = False)
        ' Me.New must be the first statement, so the explicit-parameter constructor builds and
        ' optionally opens the connection before the netz.ini check below runs.
        Me.New(Server.Typ, Server.Server, Server.Database, Server.Port, Server.User, Server.Password, autoOpen)
        If Not IO.File.Exists(IO.Directory.GetCurrentDirectory + "\netz.ini") Then
            Throw New Exception("Netz.ini nicht vorhanden")
        Else
            netzINI = New IniFile(IO.Directory.GetCurrentDirectory + "\netz.ini")
            myINIGlobal = New IniFile(netzINI("ini")("global"))
        End If
    End Sub
    ''' <summary>
    ''' An empty User selects integrated security for all three providers. For example, User "app"
    ''' with pwd "x" sets UserID and Password instead. A port of 0 leaves each provider's default,
    ''' so Postgres gets no explicit 5432 here.
    ''' </summary>
    Public Sub New(Typ As DBType, Server As String, DB As String, Optional port As Integer = 0, Optional User As String = "", Optional pwd As String = "", Optional autoOpen As Boolean = False)
        If Not IO.File.Exists(IO.Directory.GetCurrentDirectory + "\netz.ini") Then
            Throw New Exception("Netz.ini nicht vorhanden")
        Else
            _dbType = Typ
            netzINI = New IniFile(IO.Directory.GetCurrentDirectory + "\netz.ini")
            myINIGlobal = New IniFile(netzINI("ini")("global"))

        End If
        ' Reached only when netz.ini exists, because the Then branch throws.
        Select Case _dbType
            Case DBType.MariaDB
                Dim cs = New MySqlConnectionStringBuilder
                cs.Server = Server
                cs.Database = DB
                If port > 0 Then
                    cs.Port = port
                End If
                If User = "" Then
                    cs.IntegratedSecurity = True
                Else
                    cs.UserID = User
                    cs.Password = pwd
                End If

                _aidbConnection = New MySqlConnection(cs.ConnectionString)

            Case DBType.SQLServer
                Dim cs = New SqlConnectionStringBuilder
                cs.DataSource = Server
                cs.InitialCatalog = DB

                If User = "" Then
                    cs.IntegratedSecurity = True
                Else
                    cs.IntegratedSecurity = False
                    cs.UserID = User
                    cs.Password = pwd
                End If
                cs.MultipleActiveResultSets = True
                _aidbConnection = New SqlConnection(cs.ConnectionString)
            Case DBType.Postgres
                Dim cs = New NpgsqlConnectionStringBuilder
                cs.Host = Server
                cs.Database = DB
                If port > 0 Then
                    cs.Port = port
                End If

                If User = "" Then
                    cs.IntegratedSecurity = True
                Else
                    cs.IntegratedSecurity = False
                    cs.UserName = User
                    cs.Password = pwd
                End If
                _aidbConnection = New NpgsqlConnection(cs.ConnectionString)
            Case Else
                Throw New Exception("Unbekannter Datenbanktyp")
        End Select

        If autoOpen Then
            open()
        End If
    End Sub
    ''' <summary>
    ''' Erzeugt ein Kommando für die Connection
    ''' </summary>
    ''' <returns></returns>
    Public Function createCommand() As HisCommand
        ' Returns a HisCommand bound to this wrapper with empty command text. The caller sets the
        ' text before running it.
        Return New HisCommand(Me, "")
    End Function
    ''' <summary>
    ''' Erzeugt eine Transaction
    ''' </summary>
    ''' <returns></returns>
    Public Function BeginTransaction() As HisTransaction
        ' Exceptions from the provider, such as a closed connection, reach the caller and are not
        ' stored in lastException.
        _lastException = Nothing
        Return New HisTransaction(_aidbConnection.BeginTransaction())
    End Function
    ''' <summary>
    ''' Setzt die aktuelle Datenbank
    ''' </summary>
    ''' <param name="Name">Name der aktuellen Datenbank</param>
    Public Sub ChangeDatabase(Name As String)
        _lastException = Nothing
        ' Switches the database on the open connection. Database and ShrinkDatabase's default then
        ' refer to the new name.
        _aidbConnection.ChangeDatabase(Name)
    End Sub
    ''' <summary>
    ''' Gibt den Verbindungsstring zurück
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property connectionString As String
        Get
            Return _aidbConnection.ConnectionString
        End Get
    End Property
    ''' <summary>
    ''' gibt den aktuellen ConnectionState zurück
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property State As ConnectionState
        Get
            Return _aidbConnection.State
        End Get
    End Property
    ''' <summary>
    ''' Shrink der Datenbank
    ''' </summary>
    Public Function ShrinkDatabase(Optional Datenbank As String = "") As Boolean

        ' An empty name means the database the connection is currently using.
        If Datenbank = "" Then
            Datenbank = _aidbConnection.Database
        End If

        ' SQL Server runs DBCC. MariaDB returns True without doing anything. Any other type,
        ' Postgres included, throws.
        Select Case _dbType
            Case DBType.SQLServer
                Return ShrinkDatabaseSqlServer(Datenbank)
            Case DBType.MariaDB
                Return True
            Case Else
                Throw New Exception("Ungültiger Verbindungstyp")
        End Select

    End Function
    Private Function ShrinkDatabaseSqlServer(Datenbank As String) As Boolean
        Dim cmd As SqlCommand = Nothing
        Try
            cmd = New SqlCommand
            cmd.Connection = _aidbConnection
            ' Brackets quote the name, and each "]" is doubled so a name like a]b becomes [a]]b].
            ' The second argument, 10, is the target percentage of free space left after
            ' shrinking.
            cmd.CommandText = "DBCC SHRINKDATABASE ([" & Replace(Datenbank, "]", "]]") & "], 10)"
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            ' Errors are reported through lastException and a False result instead of being
            ' thrown.
            _lastException = ex
            Return False
        Finally
            If cmd IsNot Nothing Then
                cmd.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Stellt den Sql Mode (Bei MariaDB) auf Character bzw. Non Character Mode
    ''' </summary>
    ''' <param name="toCharMode">richtig: Der Char Mode soll eingestellt werden</param>
    ''' <returns></returns>
    Public Function switchSqlModeMariaDB(Optional toCharMode As Boolean = False) As Boolean
        ' The current mode is read before the Try block, so a failure there reaches the caller
        ' instead of returning False.
        Dim cmd As New MySqlCommand
        cmd.Connection = _aidbConnection
        cmd.CommandText = "select @@sql_mode"
        Dim mode As String = cmd.ExecuteScalar
        Try
            If toCharMode Then
                ' PAD_CHAR_TO_FULL_LENGTH makes MariaDB return CHAR values padded with spaces to
                ' the column length. It is appended only when it is missing, so repeated calls do
                ' not duplicate it.
                If Not mode.ToUpper.Contains("PAD_CHAR_TO_FULL_LENGTH") Then
                    cmd.CommandText = "set @@sql_mode = concat(@@sql_mode,',PAD_CHAR_TO_FULL_LENGTH')"
                    cmd.ExecuteNonQuery()
                End If
            Else
                If mode.ToUpper.Contains("PAD_CHAR_TO_FULL_LENGTH") Then
                    ' Removes the flag text together with its leading comma from the session mode.
                    cmd.CommandText = "set @@sql_mode = replace(@@sql_mode,',PAD_CHAR_TO_FULL_LENGTH','')"
                    cmd.ExecuteNonQuery()
                End If
            End If
            Return True
        Catch ex As Exception
            ' Failures return False without setting lastException.
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Creates the his schema and his.routinen table when they are missing, then lists the scalar
    ''' functions of Schema and creates each missing helper function with version 1.
    ''' </summary>
    Private Function PrüfeFunktionenSQLServer(Optional Schema As String = "dbo") As Boolean
        _lastException = Nothing
        Dim cmd As New SqlCommand
        Dim reader As SqlDataReader = Nothing
        Dim dbVersion As Integer = 1
        Dim Funktionen As New Dictionary(Of String, Integer)
        Try
            cmd.Connection = _aidbConnection

            cmd.CommandText = "IF NOT EXISTS" & vbNewLine
            cmd.CommandText &= " (SELECT schema_name FROM information_schema.schemata WHERE schema_name = 'his' )" & vbNewLine
            cmd.CommandText &= "BEGIN" & vbNewLine
            ' CREATE SCHEMA must be the only statement in its batch, so it runs through
            ' sp_executesql inside the IF block.
            cmd.CommandText &= "EXEC sp_executesql N'CREATE SCHEMA his'" & vbNewLine
            cmd.CommandText &= "END" & vbNewLine
            cmd.ExecuteNonQuery()

            cmd.CommandText = "IF NOT EXISTS" & vbNewLine
            cmd.CommandText &= "(select TABLE_NAME from INFORMATION_SCHEMA.TABLES where TABLE_SCHEMA = 'his' and  TABLE_NAME = 'routinen')" & vbNewLine
            cmd.CommandText &= "BEGIN" & vbNewLine
            cmd.CommandText &= "CREATE TABLE [his].[routinen]" & vbNewLine
            cmd.CommandText &= "(" & vbNewLine
            cmd.CommandText &= " [Routine] varchar(255) NOT NULL" & vbNewLine
            cmd.CommandText &= ",[Version] int NOT NULL" & vbNewLine
            cmd.CommandText &= " ,[recno] int identity (1,1)" & vbNewLine
            cmd.CommandText &= ")" & vbNewLine
            cmd.CommandText &= "END" & vbNewLine
            cmd.ExecuteNonQuery()

            Dim installedFunctions As New List(Of String)
            ' Function names are lowered when collected, so the checks below compare in lower case
            ' whatever case the server stored.
            cmd.CommandText = "select Routine_Name from INFORMATION_SCHEMA.ROUTINES where ROUTINE_TYPE = 'function' and routine_schema = '" & Schema & "'"

            reader = cmd.ExecuteReader()
            If reader.HasRows Then
                Do While reader.Read
                    installedFunctions.Add(reader.GetString("0").ToLower)

                Loop
            End If
            reader.Close()
            ' newFunction True makes each helper insert a fresh row into his.routinen instead of
            ' updating an existing row.
            If Not installedFunctions.Contains("dtos") Then
                insertFunctionDToSSQLServer(cmd, 1, True, Schema)
            End If
            If Not installedFunctions.Contains("fabtrim") Then
                insertFunctionFabTrimSQLServer(cmd, 1, True, Schema)
            End If
            If Not installedFunctions.Contains("strzero") Then
                insertFunctionStrZeroSQLServer(cmd, 1, True, Schema)
            End If
            If Not installedFunctions.Contains("val") Then
                insertFunctionValSQLServer(cmd, 1, True, Schema)
            End If

            If Not installedFunctions.Contains("getcolumncomment") Then
                ' GetColumnComment is always created in dbo with dbVersion (1), whatever Schema
                ' was passed.
                If Not insertFunctionGetColumnCommentSQLServer(cmd, dbVersion, True, "dbo") Then
                    Return False
                End If
            End If


            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Prüft, ob die HIS Funktionen vorhanden sind, und installiert sie ggf.
    ''' </summary>
    ''' <returns></returns>
    Public Function prüfeFunktionen() As Boolean
        ' Requires an open connection. MariaDB checks the connection's current database, SQL
        ' Server uses schema dbo and Postgres uses schema public.
        Select Case _dbType
            Case DBType.MariaDB
                Return PrüfeFunktionenMariaDB()
            Case DBType.SQLServer
                Return PrüfeFunktionenSQLServer("dbo")
            Case DBType.Postgres
                Return PrüfeFunktionenPostgreSQL("public")
            Case Else
                Throw New Exception("Ungültiger Verbindungstyp")
        End Select

    End Function

    Private Function PrüfeFunktionenPostgreSQL(Optional Schema As String = "public") As Boolean
        _lastException = Nothing
        Dim cmd As New NpgsqlCommand
        Dim reader As NpgsqlDataReader = Nothing
        Dim dbVersion As Integer = 1
        Dim Funktionen As New Dictionary(Of String, Integer)

        Try
            cmd.Connection = _aidbConnection
            ' Routine is the primary key, so routinen can hold only one version row per function
            ' in the given schema.
            cmd.CommandText = "CREATE TABLE IF NOT EXISTS " & Schema & ".routinen ("
            cmd.CommandText &= " Routine varchar(255) NOT NULL,"
            cmd.CommandText &= " Version int NOT NULL,"
            cmd.CommandText &= " PRIMARY KEY(Routine)"
            cmd.CommandText &= " )"
            cmd.ExecuteNonQuery()

            cmd.CommandText = " select * from " & Schema & ".routinen"

            reader = cmd.ExecuteReader()
            If reader.HasRows Then
                Do While reader.Read()
                    Funktionen.Add(reader.GetString(reader.GetOrdinal("routine")), reader.GetInt32(reader.GetOrdinal("version")))

                Loop
                reader.Close()
            End If
            reader.Close()
            Dim installedFunctions As New List(Of String)
            ' Single quotes in the schema name are doubled so the literal stays intact.
            cmd.CommandText = "select routine_name from information_schema.routines where routine_schema = '" & Replace(Schema, "'", "''") & "'"
            reader = cmd.ExecuteReader()
            If reader.HasRows Then
                Do While reader.Read()
                    installedFunctions.Add(reader.GetString(reader.GetOrdinal("Routine_Name")))
                Loop
            End If
            reader.Close()
            ' Postgres folds unquoted identifiers to lower case, so the lowercase names here match
            ' functions created without quotes.
            If Not installedFunctions.Contains("str") Then
                If Not insertFunctionStrPostgreSQL(cmd, dbVersion, True) Then
                    Return False
                End If
            End If

            If Not installedFunctions.Contains("strzero") Then
                If Not insertFunctionStrZeroPostgreSQL(cmd, dbVersion, True) Then
                    Return False
                End If
            End If

            If Not installedFunctions.Contains("fabtrim") Then
                If Not insertFunctionFabTrimPostgreSQL(cmd, dbVersion, True) Then
                    Return False
                End If
            End If


            If Not installedFunctions.Contains("dtos") Then
                If Not insertFunctionDToSPostgreSQL(cmd, dbVersion, True) Then
                    Return False
                End If
            End If

            If Not installedFunctions.Contains("val") Then
                If Not insertFunctionValPostgeSQL(cmd, dbVersion, True) Then
                    Return False
                End If
            End If
            If Not installedFunctions.Contains("getcolumncomment") Then
                If Not insertFunctionGetColumnCommentPostgreSQL(cmd, dbVersion, True, "dbo") Then
                    Return False
                End If
            End If

        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            ' The reader and command are released on every path, including the early False returns
            ' inside Try.
            If reader IsNot Nothing Then
                If Not reader.IsClosed Then
                    reader.Close()
                End If
                reader.Dispose()
            End If
            cmd.Dispose()
        End Try

        ' Reached only when no step returned False and no exception occurred.
        Return True
    End Function
    Private Function PrüfeFunktionenMariaDB() As Boolean
        _lastException = Nothing
        Dim cmd As New MySqlCommand
        Dim reader As MySqlDataReader = Nothing
        ' The required isNumeric version is 6. dbVersionStrZero (1) is the required strZero
        ' version and is also written as the version of every other helper created here.
        Dim dbVersionIsN As Integer = 6
        Dim dbVersionStrZero As Integer = 1
        Dim Funktionen As New Dictionary(Of String, Integer)

        Try
            cmd.Connection = _aidbConnection
            ' Backticks make `his.routinen` a single table name containing a dot in the current
            ' database, not a table routinen in a schema his.
            cmd.CommandText = "CREATE TABLE IF NOT EXISTS `his.routinen` ("
            cmd.CommandText &= " `Routine` varchar(255) NOT NULL COLLATE 'latin1_german1_ci',"
            cmd.CommandText &= " `Version` int NOT NULL,"
            cmd.CommandText &= " PRIMARY KEY(`Routine`)"
            cmd.CommandText &= " )"
            cmd.CommandText &= " COLLATE 'utf8_general_ci'"
            cmd.CommandText &= " ENGINE = InnoDB"
            cmd.ExecuteNonQuery()

            cmd.CommandText = " select * from `his.routinen`"

            reader = cmd.ExecuteReader()
            If reader.HasRows Then
                Do While reader.Read()
                    Funktionen.Add(reader.GetString("routine"), reader.GetInt32("version"))

                Loop
                reader.Close()
                ' übergang auf andere sql_mode, da redo
                For Each Funktion In Funktionen
                    Select Case Funktion.Key.ToLower
                        Case "isnumeric"                        ' prüfen, ob Version aktuell, sonst alte Funktion löschen und neu anlegen
                            ' Example: a stored isnumeric row with version 5 is below 6, so the
                            ' function and its row are dropped and then recreated with version 6.
                            ' A row with version 6 is left alone.
                            If Funktion.Value < dbVersionIsN Then
                                reader.Close()
                                If Not dropFunctionMariaDB("isNumeric", cmd) Then
                                    Return False
                                End If

                                If Not insertFunctionIsNumericMariaDB(cmd, dbVersionIsN, True) Then
                                    Return False
                                End If
                            End If
                        Case "strzero"                        ' prüfen, ob Version aktuell, sonst alte Funktion löschen und neu anlegen
                            If Funktion.Value < dbVersionStrZero Then
                                reader.Close()
                                If Not dropFunctionMariaDB("strZero", cmd) Then
                                    Return False
                                End If

                                If Not insertFunctionStrZeroMariaDB(cmd, dbVersionStrZero, True) Then
                                    Return False
                                End If
                            End If
                    End Select
                Next
            End If
            reader.Close()

            ' The installed routines are listed in normal mode, char mode is switched on for the
            ' CREATE statements, and normal mode is restored at the end.
            switchSqlModeMariaDB()
            cmd.CommandText = "select * from information_schema.ROUTINES"
            ' The current database name is inserted into the literal, limiting the list to
            ' routines of that database.
            cmd.CommandText &= " where Routine_schema = '" & _aidbConnection.Database & "'"
            Dim installedFunctions As New List(Of String)
            reader = cmd.ExecuteReader()
            If reader.HasRows Then
                Do While reader.Read()
                    installedFunctions.Add(reader.GetString("Routine_Name"))
                Loop
            End If
            reader.Close()
            switchSqlModeMariaDB(True)      ' Schema auf Irrsinnigen Char Mode umstellen, da NPGSQL [STR (anno_1,4,0)] leerzeichen output liefert -> Crash in NPGSQL ;(
            ' These checks compare case-sensitively against Routine_Name as the server returns it.
            If Not installedFunctions.Contains("isnumeric") Then
                If Not insertFunctionIsNumericMariaDB(cmd, dbVersionIsN, True) Then
                    Return False
                End If
            End If

            If Not installedFunctions.Contains("str") Then
                If Not insertFunctionStrMariaDB(cmd, dbVersionStrZero, True) Then
                    Return False
                End If
            End If
            If Not installedFunctions.Contains("strzero") Then
                If Not insertFunctionStrZeroMariaDB(cmd, dbVersionStrZero, True) Then
                    Return False
                End If
            End If
            If Not installedFunctions.Contains("fabtrim") Then
                If Not insertFunctionFabTrimMariaDB(cmd, dbVersionStrZero, True) Then
                    Return False
                End If
            End If
            If Not installedFunctions.Contains("dtos") Then
                If Not insertFunctionDToSMariaDB(cmd, dbVersionStrZero, True) Then
                    Return False
                End If
            End If
            If Not installedFunctions.Contains("val") Then
                If Not insertFunctionValMariaDB(cmd, dbVersionStrZero, True) Then
                    Return False
                End If
            End If
            If Not installedFunctions.Contains("getColumnComment") Then
                If Not insertFunctionGetColumnCommentMariaDB(cmd, dbVersionStrZero, True) Then
                    Return False
                End If
            End If
            ' Returns the session to normal mode. An early False return or an exception skips this
            ' line and leaves the session in char mode.
            switchSqlModeMariaDB()

        Catch ex As Exception
            _lastException = ex
            Return False
        Finally
            If reader IsNot Nothing Then
                If Not reader.IsClosed Then
                    reader.Close()
                End If
                reader.Dispose()
            End If
            cmd.Dispose()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Dropping the function also deletes its bookkeeping row, so a following insert with
    ''' newFunction True does not collide with the Routine primary key.
    ''' </summary>
    Private Function dropFunctionMariaDB(Funktion As String, ByRef cmd As MySqlCommand) As Boolean
        _lastException = Nothing
        Try
            ' IF EXISTS keeps the drop from failing when the function is already gone.
            cmd.CommandText = "DROP FUNCTION IF EXISTS " & Funktion
            cmd.ExecuteNonQuery()
            cmd.CommandText = "delete from `his.routinen` where routine = '" & Funktion & "'"
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Funktion: DToS, die es bei MariaDB nicht gibt
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    Private Function insertFunctionDToSSQLServer(ByRef cmd As SqlCommand, Version As Integer, newFunction As Boolean, Optional schema As String = "dbo") As Boolean

        _lastException = Nothing
        Try
            ' Style 112 of CONVERT yields the year, month and day as eight digits with no
            ' separators, which fits the Char(8) return type.
            cmd.CommandText = "CREATE FUNCTION [" & schema & "].[DToS]" & vbNewLine
            cmd.CommandText &= "(" & vbNewLine
            cmd.CommandText &= "@mydate datetime" & vbNewLine
            cmd.CommandText &= ")" & vbNewLine
            cmd.CommandText &= "RETURNS Char(8)" & vbNewLine
            cmd.CommandText &= "AS" & vbNewLine
            cmd.CommandText &= "BEGIN" & vbNewLine
            cmd.CommandText &= "RETURN CONVERT(varchar, @mydate,112)" & vbNewLine
            cmd.CommandText &= "END" & vbNewLine
            cmd.ExecuteNonQuery()
            ' newFunction chooses between inserting a new row in his.routinen and updating the
            ' version of an existing row.
            If newFunction Then
                cmd.CommandText = "insert into [his].[routinen] ([routine],[version]) values ("
                cmd.CommandText &= "'dtos'," & Version.ToString & ")"
            Else
                cmd.CommandText = "update [his].[routinen] set [version] = " & Version.ToString
                cmd.CommandText &= " where [routine] = 'dtos'"

            End If

            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Funktion: DToS, die es bei MariaDB nicht gibt
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    Private Function insertFunctionDToSPostgreSQL(ByRef cmd As NpgsqlCommand, Version As Integer, newFunction As Boolean) As Boolean

        _lastException = Nothing
        Try
            ' Defines dtos(date) in public as an SQL function that formats its argument with
            ' to_char as yyyymmdd text. The ALTER then sets its owner to the postgres role, which
            ' must exist.
            cmd.CommandText = "CREATE FUNCTION public.dtos(date)"
            cmd.CommandText &= vbNewLine & "RETURNS text"
            cmd.CommandText &= vbNewLine & "LANGUAGE 'sql'"
            cmd.CommandText &= vbNewLine & "as $BODY$"
            cmd.CommandText &= vbNewLine & "select to_char($1,'yyyymmdd') as result"
            cmd.CommandText &= vbNewLine & "$BODY$;"
            cmd.CommandText &= vbNewLine & "ALTER FUNCTION public.dtos(date)"
            cmd.CommandText &= vbNewLine & "OWNER TO postgres;"
            ' für späteren Gebrauch, instert oder update der Version in Routinentabelle
            cmd.ExecuteNonQuery()
            If newFunction Then
                ' The table name is unqualified, so it resolves through the session's search_path.
                cmd.CommandText = "insert into routinen (routine,version) values ("
                cmd.CommandText &= "'dtos'," & Version.ToString & ")"
            Else
                cmd.CommandText = "update routinen set version = " & Version.ToString
                cmd.CommandText &= " where routine = 'dtos'"

            End If

            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            ' The failure is stored in lastException, and the caller stops its check on the False
            ' result.
            _lastException = ex
            Return False
        End Try
    End Function
End Class
