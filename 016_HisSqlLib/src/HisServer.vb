' Holds one database server entry and loads all entries from INI files. A [SQLServer] section's
' ServerList key names the entries, separated by commas. Each name is a section of its own with
' DBTyp, Server, Database, Port, Login, User and Password keys. The shared getServer functions
' read these into lists keyed and ordered by name, from one of two sources: the global file that
' netz.ini in the working directory points to, or a file given by path, optionally with a key for
' decrypting passwords. The name-based constructors load such a list and copy the matching entry,
' and speichern writes an entry back into the global file.
Imports System.IO

Public Class HisServer

    ''' <summary>
    ''' Both are set only by the parameterless constructor: netzINI is netz.ini relative to the
    ''' working directory, and globalIni is the file named by its [ini] global key.
    ''' </summary>
    Protected netzINI As IniFile
    Protected globalIni As IniFile

    Private m_strName As String
    Private m_iTyp As DbType
    Private m_strServer As String
    Private m_strDatabase As String
    Private m_iPort As Integer
    Private m_bLogin As Boolean
    Private m_strUser As String
    Private m_strPassword As String
    ''' <summary>
    ''' Initialisiert einen Datenbankserver
    ''' </summary>
    Public Sub New()
        netzINI = New IniFile("netz.ini")
        globalIni = New IniFile(netzINI("ini")("global"))
    End Sub

    ''' <summary>
    ''' Loads the whole list on each call and copies the first entry whose Name equals dbServer. A
    ''' non-empty dbName replaces the entry's database, so dbServer "Main" with dbName "Test" gives
    ''' Main's settings with Database "Test". With no list or no match, every property keeps its
    ''' default (Nothing, 0 or False), and netzINI and globalIni stay Nothing.
    ''' </summary>
    Public Sub New(Datenbankserver As Datenbank, Optional iniDatei As String = "", Optional Crypto As String = "")
        Dim serverListe As List(Of HisServer)
        ' An empty iniDatei selects the global file through netz.ini. Crypto is then not used,
        ' because that path decrypts with the single-argument Entschluesselung.
        If iniDatei = "" Then
            serverListe = HisServer.getServerList()
        Else
            serverListe = HisServer.getServerList(iniDatei, Crypto)
        End If

        If serverListe IsNot Nothing Then
            For Each Server As HisServer In serverListe
                If Server.Name = Datenbankserver.dbServer Then
                    Me.Name = Server.Name
                    Me.Typ = Server.Typ
                    Me.Server = Server.Server
                    If Datenbankserver.dbName <> String.Empty Then
                        Me.Database = Datenbankserver.dbName
                    Else
                        Me.Database = Server.Database
                    End If
                    Me.Port = Server.Port
                    Me.Login = Server.Login
                    Me.User = Server.User
                    Me.Password = Server.Password
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same lookup by plain name, but the entry's own Database is always kept.
    ''' </summary>
    Public Sub New(serverName As String, Optional iniDatei As String = "", Optional Crypto As String = "")
        Dim serverListe As List(Of HisServer)

        If iniDatei = "" Then
            serverListe = HisServer.getServerList()
        Else
            serverListe = HisServer.getServerList(iniDatei, Crypto)
        End If

        If serverListe IsNot Nothing Then
            For Each Server As HisServer In serverListe
                If Server.Name = serverName Then
                    Me.Name = Server.Name
                    Me.Typ = Server.Typ
                    Me.Server = Server.Server
                    Me.Database = Server.Database
                    Me.Port = Server.Port
                    Me.Login = Server.Login
                    Me.User = Server.User
                    Me.Password = Server.Password
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Pairs a server name from the list with an optional database name that replaces the
    ''' configured one.
    ''' </summary>
    Public Class Datenbank
        Public dbServer As String
        Public dbName As String
    End Class

    Public Property Name As String
        Set(value As String)
            m_strName = value
        End Set
        Get
            Return m_strName
        End Get
    End Property

    Public Property Typ As HisConnection.DBType
        Set(value As HisConnection.DBType)
            m_iTyp = value
        End Set
        Get
            Return m_iTyp
        End Get
    End Property

    Public Property Server As String
        Set(value As String)
            m_strServer = value
        End Set
        Get
            Return m_strServer
        End Get
    End Property

    Public Property Database As String
        Set(value As String)
            m_strDatabase = value
        End Set
        Get
            Return m_strDatabase
        End Get
    End Property

    Public Property Port As Integer
        Set(value As Integer)
            m_iPort = value
        End Set
        Get
            Return m_iPort
        End Get
    End Property

    Public Property Login As Boolean
        Set(value As Boolean)
            m_bLogin = value
        End Set
        Get
            Return m_bLogin
        End Get
    End Property

    Public Property User As String
        Set(value As String)
            m_strUser = value
        End Set
        Get
            Return m_strUser
        End Get
    End Property

    Public Property Password As String
        Set(value As String)
            m_strPassword = value
        End Set
        Get
            Return m_strPassword
        End Get
    End Property

    ''' <summary>
    ''' Writes the entry into the section of globalIni named after it; Port is not among the written
    ''' keys. Only the parameterless constructor sets globalIni, so an instance from a name-based
    ''' constructor ends in the Catch and returns False, as does any other write failure. A
    ''' non-empty Crypto stores the password encrypted with it; an empty Crypto stores it as given.
    ''' </summary>
    Public Function speichern(Optional Crypto As String = "") As Boolean
        Try
            ' Typ is stored as its number, the form that getServerSortedList converts back. Keys
            ' whose value is unchanged are not rewritten (see Section.Item).
            globalIni(m_strName)("DBTyp") = Me.Typ
            globalIni(m_strName)("Server") = m_strServer
            globalIni(m_strName)("Database") = m_strDatabase
            ' Stored as "1" or "0"; the global reader treats only "1" as True.
            globalIni(m_strName)("Login") = If(Me.Login, "1", "0")
            globalIni(m_strName)("User") = m_strUser
            Dim _Password As String
            If Crypto <> String.Empty Then
                _Password = QuaneNex.Verschluesselung(m_strPassword, Crypto)
            Else
                _Password = m_strPassword
            End If
            globalIni(m_strName)("Password") = _Password
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the entries ordered by name, or Nothing when ServerList yields no names, so callers
    ''' must check for Nothing.
    ''' </summary>
    Public Shared Function getServerList() As List(Of HisServer)
        Dim L As List(Of HisServer) = Nothing
        Dim sS As SortedList(Of String, HisServer) = getServerSortedList()
        If sS IsNot Nothing Then
            L = New List(Of HisServer)(sS.Values)
        End If
        Return L
    End Function

    Public Shared Function getServerSortedList() As SortedList(Of String, HisServer)
        ' Uses the current working directory, which need not be the program's folder.
        Dim DIR As String = Directory.GetCurrentDirectory & "\netz.ini"
        Dim INI As New IniFile(DIR)
        Dim GlobalDIR As String = INI("ini")("global")
        Dim GlobalINIDatei As New IniFile(GlobalDIR)
        Dim Rueck As SortedList(Of String, HisServer) = Nothing
        ' Empty pieces are dropped, so "A,,B," yields A and B. Names are used exactly as written,
        ' spaces included, and a name listed twice makes Add throw ArgumentException.
        Dim sS As String() = GlobalINIDatei("SQLServer")("ServerList").Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
        If sS.Count > 0 Then
            Rueck = New SortedList(Of String, HisServer)
            For Each S As String In sS
                ' Each entry comes from the parameterless constructor, so it carries netzINI and
                ' globalIni and can be saved with speichern.
                Dim DBS As New HisServer
                DBS.Name = S
                Dim iDBTyp As Integer = Convert.ToInt32(GlobalINIDatei(DBS.Name)("DBTyp"))
                Try
                    ' A number that DBType does not define becomes UNBEKANNT instead of an
                    ' undefined enum value.
                    DBS.Typ = If([Enum].IsDefined(GetType(HisConnection.DBType), iDBTyp), CType(iDBTyp, HisConnection.DBType), HisConnection.DBType.UNBEKANNT)
                Catch
                    DBS.Typ = HisConnection.DBType.UNBEKANNT
                End Try
                DBS.Server = GlobalINIDatei(DBS.Name)("Server")
                DBS.Database = GlobalINIDatei(DBS.Name)("Database")
                ' A missing or empty Port reads as 0.
                DBS.Port = GlobalINIDatei(DBS.Name).GetInt("Port", 0)
                DBS.Login = (GlobalINIDatei(DBS.Name)("Login") = "1")
                DBS.User = GlobalINIDatei(DBS.Name)("User")
                ' Passwords in the global file are always decrypted with the single-argument call.
                DBS.Password = QuaneNex.Entschluesselung(GlobalINIDatei(DBS.Name)("Password"))
                Rueck.Add(DBS.Name, DBS)
            Next
        End If
        Return Rueck
    End Function

    Public Shared Function getServerList(strIniDatei As String, Optional Crypto As String = "") As List(Of HisServer)
        Dim L As List(Of HisServer) = Nothing
        Dim sS As SortedList(Of String, HisServer) = getServerSortedList(strIniDatei, Crypto)
        If sS IsNot Nothing Then
            L = New List(Of HisServer)(sS.Values)
        End If
        Return L
    End Function

    Public Shared Function getServerSortedList(strIniDatei As String, Optional Crypto As String = "") As SortedList(Of String, HisServer)
        Dim oIni As New IniFile(strIniDatei)
        Dim Rueck As SortedList(Of String, HisServer) = Nothing
        Dim sS As String() = oIni("SQLServer")("ServerList").Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
        If sS.Count > 0 Then
            Rueck = New SortedList(Of String, HisServer)
            For Each S As String In sS
                Dim DBS As New HisServer
                DBS.Name = S
                ' VB's implicit conversions turn the strings into an Integer here and for Port,
                ' and into a Boolean for Login. An empty DBTyp or Port value makes the conversion
                ' throw.
                Dim iDBTyp As Integer = oIni(DBS.Name)("DBTyp")
                Try
                    DBS.Typ = If([Enum].IsDefined(GetType(HisConnection.DBType), iDBTyp), CType(iDBTyp, HisConnection.DBType), HisConnection.DBType.UNBEKANNT)
                Catch
                    DBS.Typ = HisConnection.DBType.UNBEKANNT
                End Try
                DBS.Server = oIni(DBS.Name)("Server")
                DBS.Database = oIni(DBS.Name)("Database")
                DBS.Port = oIni(DBS.Name)("Port")
                DBS.Login = oIni(DBS.Name)("Login")
                DBS.User = oIni(DBS.Name)("User")
                ' With an empty Crypto the stored password is taken unchanged.
                If Crypto <> String.Empty Then
                    DBS.Password = QuaneNex.Entschluesselung(oIni(DBS.Name)("Password"), Crypto)
                Else
                    DBS.Password = oIni(DBS.Name)("Password")
                End If
                Rueck.Add(S, DBS)
            Next
        End If
        Return Rueck
    End Function

    ''' <summary>
    ''' Quotes the table name according to m_iTyp, with no other case returning an empty string. For
    ''' table Orders with the default schema, the Binary case gives [dbo].[Orders] and the Byte case
    ''' gives `dbo.Orders` as one quoted name. An empty schema leaves only the quoted table.
    ''' </summary>
    Public Function getNameTabelleMitSchema(strTabelle As String, Optional strSchema As String = "dbo") As String
        Dim Rueck As String = ""
        Select Case m_iTyp
            Case DbType.Binary
                If strSchema <> String.Empty Then
                    Rueck = "[" & strSchema & "].[" & strTabelle & "]"
                Else
                    Rueck = "[" & strTabelle & "]"
                End If
            Case DbType.Byte
                If strSchema <> String.Empty Then
                    Rueck = "`" & strSchema & "." & strTabelle & "`"
                Else
                    Rueck = "`" & strTabelle & "`"
                End If
        End Select

        Return Rueck
    End Function

End Class
