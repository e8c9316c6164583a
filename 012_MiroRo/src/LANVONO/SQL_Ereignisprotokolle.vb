' Writes one event record into dbo.ereignisprotokoll through the dedicated sqlConnectionErr and
' sqlCommandErr of the shared HISSQL object. Optional text fields that are missing are stored as
' NULL, and a missing HIS user name as "unbekannt". Every failure is caught and discarded, so
' writing a log entry never throws to the caller. The connection is opened and closed only if it
' was closed beforehand.
Imports HisSqlLib

Namespace LANVONO
<CLSCompliant(False)> Public Class SQL_Ereignisprotokolle

    Private _HISSQL As HISSQL

    Sub New(ByRef HIS_SQL As HISSQL)
        _HISSQL = HIS_SQL
    End Sub

    ''' <summary>
    ''' Builds the INSERT with one parameter per log column and executes it; nothing is returned and
    ''' errors are silently dropped.
    ''' </summary>
    Public Sub SchreibeLog(LogEvent As Ereignisprotokoll)
        Dim Status As ConnectionState
        Status = _HISSQL.sqlConnectionErr.State
        Try
            If Status = ConnectionState.Closed Then
                _HISSQL.sqlConnectionErr.open()
            End If
            _HISSQL.sqlCommandErr.CommandText = "INSERT INTO dbo.ereignisprotokoll" & _
                                                " (ereignistyp, programmname, machinename, windowsusername, hisusername, fehlercode, fehlerbeschreibung, screenshotfilename, stacktrace, sqlcommand, sqlparameter ) " & _
                                                "  VALUES " & _
                                                " (@EreignisTyp, @ProgrammName, @MachineName, @WindowsUserName, @HISUserName, @FehlerCode, @FehlerBeschreibung, @ScreenShotFileName, @StackTrace, @SQLCommand, @SQLParameter ) "
            _HISSQL.sqlCommandErr.Parameters.Clear()
            _HISSQL.sqlCommandErr.Parameters.Add("@EreignisTyp", LogEvent.EreignisTyp)
            _HISSQL.sqlCommandErr.Parameters.Add("@ProgrammName", LogEvent.ProgrammName)
            _HISSQL.sqlCommandErr.Parameters.Add("@MachineName", LogEvent.MachineName)
            _HISSQL.sqlCommandErr.Parameters.Add("@WindowsUserName", LogEvent.WindowsUserName)
            ' In Visual Basic, comparing a String with Nothing using = is also true for "", so
            ' both a null and an empty user name are stored as "unbekannt".
            If LogEvent.HISUserName = Nothing Then
                _HISSQL.sqlCommandErr.Parameters.Add("@HISUserName", "unbekannt")
            Else
                _HISSQL.sqlCommandErr.Parameters.Add("@HISUserName", LogEvent.HISUserName)
            End If
            _HISSQL.sqlCommandErr.Parameters.Add("@FehlerCode", LogEvent.FehlerCode)
            _HISSQL.sqlCommandErr.Parameters.Add("@FehlerBeschreibung", LogEvent.FehlerBeschreibung)
            ' Same rule for the optional fields: a null or empty string is sent as DBNull.Value,
            ' so the column holds NULL instead of "".
            If LogEvent.ScreenShotFileName = Nothing Then
                _HISSQL.sqlCommandErr.Parameters.Add("@ScreenShotFileName", DBNull.Value)
            Else
                _HISSQL.sqlCommandErr.Parameters.Add("@ScreenShotFileName", LogEvent.ScreenShotFileName)
            End If
            If LogEvent.StackTrace = Nothing Then
                _HISSQL.sqlCommandErr.Parameters.Add("@StackTrace", DBNull.Value)
            Else
                _HISSQL.sqlCommandErr.Parameters.Add("@StackTrace", LogEvent.StackTrace)
            End If
            If LogEvent.SQLCommand = Nothing Then
                _HISSQL.sqlCommandErr.Parameters.Add("@SQLCommand", DBNull.Value)
            Else
                _HISSQL.sqlCommandErr.Parameters.Add("@SQLCommand", LogEvent.SQLCommand)
            End If
            If LogEvent.SQLParameter = Nothing Then
                _HISSQL.sqlCommandErr.Parameters.Add("@SQLParameter", DBNull.Value)
            Else
                _HISSQL.sqlCommandErr.Parameters.Add("@SQLParameter", LogEvent.SQLParameter)
            End If
            ' Any exception from opening the connection or executing the INSERT falls into the
            ' empty Catch below, so a failed log write leaves no trace.
            _HISSQL.sqlCommandErr.ExecuteNonQuery()
        Catch ex As Exception
        Finally
            ' Closes only a connection that this method opened itself.
            If Status = ConnectionState.Closed Then
                _HISSQL.sqlConnectionErr.close()
            End If
        End Try
    End Sub

End Class
End Namespace
