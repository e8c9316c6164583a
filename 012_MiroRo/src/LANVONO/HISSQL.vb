' Sets up database access from settings in an INI file and keeps three separate connections, each
' with its own text command. Pair 1 and pair 2 are public for general use. The Err pair backs
' ZeigeSQLFehler, which formats a failed command's text and parameters and records them through
' Ereignisprotokoll.SchreibeLog. Close releases all six objects.
Option Strict Off
Imports System.Data.SqlClient
Namespace LANVONO
<System.CLSCompliant(False)>
Public Class HISSQL

	Public sqlConnection1 As HisSqlLib.HisConnection
	Public sqlConnection2 As HisSqlLib.HisConnection
    Public sqlConnectionErr As HisSqlLib.HisConnection

	Public sqlCommand1 As HisSqlLib.HisCommand
	Public sqlCommand2 As HisSqlLib.HisCommand
    Public sqlCommandErr As HisSqlLib.HisCommand

	''' <summary>
	''' Set to True only at the end of the constructor, after every connection and command exists.
	''' </summary>
	Protected _isvalid As Boolean = False
    Public _Schema As String = ""
    Private _Server As HisSqlLib.HisServer
    Protected _ServerList() As String
    Protected _myINIServer As String = System.String.Empty

#Region "Properties"
	Public ReadOnly Property Schema() As String
		Get
			Return _Schema
		End Get
	End Property
	Public ReadOnly Property isValid() As Boolean
		Get
			Return _isvalid
		End Get
	End Property

#End Region

	''' <summary>
	''' Reads Server and Schema from the "SQL" section; "dbo" is the default passed for Schema. An
	''' unknown database type throws before any connection is created. The autoOpen value is passed
	''' to each of the three connections.
	''' </summary>
	Public Sub New(ByVal IniDatei As String, ByVal bMultipleActiveResultSets As Boolean, Optional ByVal autoOpen As Boolean = True)
		_myINIServer = globale_Funktionen.HoleIniWert("SQL", "Server", "", 255, IniDatei)
		_Schema = globale_Funktionen.HoleIniWert("SQL", "Schema", "dbo", 255, IniDatei)
        _Server = New HisSqlLib.HisServer(_myINIServer, "", "")

        If _Server.Typ = HisSqlLib.HisConnection.DBType.UNBEKANNT Then
            _isvalid = False
            Throw New Exception("Invalid Database Type")
        End If

        sqlConnection1 = New HisSqlLib.HisConnection(_Server, autoOpen)
        sqlConnection2 = New HisSqlLib.HisConnection(_Server, autoOpen)
        sqlConnectionErr = New HisSqlLib.HisConnection(_Server, autoOpen)

        sqlCommand1 = New HisSqlLib.HisCommand(sqlConnection1, "")
        sqlCommand1.CommandType = System.Data.CommandType.Text
        sqlCommand2 = New HisSqlLib.HisCommand(sqlConnection2, "")
        sqlCommand2.CommandType = System.Data.CommandType.Text
        sqlCommandErr = New HisSqlLib.HisCommand(sqlConnectionErr, "")
        sqlCommandErr.CommandType = System.Data.CommandType.Text

        _isvalid = True

    End Sub

	''' <summary>
	''' Disposes each command before its connection is closed.
	''' </summary>
	Public Sub Close()
		sqlCommand1.Dispose()
		sqlCommand2.Dispose()
        sqlCommandErr.Dispose()
		sqlConnection1.close()
		sqlConnection2.close()
        sqlConnectionErr.close()
    End Sub

    ''' <summary>
    ''' If no command is passed, a blank one on the error connection is used, so the logged command
    ''' text is empty and no parameters are listed. That blank command is disposed at the end, while
    ''' a command that was passed in is left to the caller.
    ''' </summary>
    Public Sub ZeigeSQLFehler(ByVal Fehlermeldung As String, Optional ByVal SQLCmd As HisSqlLib.HisCommand = Nothing, Optional ByVal Titel As String = "Fehler", Optional ByVal FehlerCode As Int32 = 0)

        Dim bEigenerCmd As Boolean = False
        If SQLCmd Is Nothing Then
            SQLCmd = New HisSqlLib.HisCommand(sqlConnectionErr, "")
            bEigenerCmd = True
        End If

        Dim SQLDebugInfo As String

        SQLDebugInfo = Fehlermeldung + ControlChars.CrLf + ControlChars.CrLf + "Befehl: " + ControlChars.CrLf + ControlChars.CrLf + SQLCmd.CommandText + ControlChars.CrLf + ControlChars.CrLf + "Parameter: " + ControlChars.CrLf
        Dim strParameters As String = ""

        ' Each parameter becomes one line of the form "name >value<". For example, @Nr with 5
        ' gives "@Nr >5<", and a Nothing value gives "@Nr >(Nothing)<". The markers make leading
        ' or trailing spaces in values visible.
        For Each sqlPar As KeyValuePair(Of String, Object) In SQLCmd.Parameters

            If sqlPar.Value IsNot Nothing Then
                strParameters = strParameters + sqlPar.Key + " >" + sqlPar.Value.ToString + "<" + ControlChars.CrLf
            Else
                strParameters = strParameters + sqlPar.Key + " >(Nothing)<" + ControlChars.CrLf
            End If


        Next

        SQLDebugInfo = SQLDebugInfo + strParameters

        Dim LogEvent As New Ereignisprotokoll

        LogEvent.SQLCommand = SQLCmd.CommandText
        LogEvent.SQLParameter = strParameters
        LogEvent.EreignisTyp = Ereignisprotokoll.EventTyp.SQLFehler
        LogEvent.FehlerCode = FehlerCode
        LogEvent.FehlerBeschreibung = Fehlermeldung
        ' SchreibeLog adds machine, program, user and the calling frame, which here is
        ' ZeigeSQLFehler itself.
        Ereignisprotokoll.SchreibeLog(LogEvent)

        If bEigenerCmd Then
            SQLCmd.Dispose()
        End If

    End Sub

End Class
End Namespace
