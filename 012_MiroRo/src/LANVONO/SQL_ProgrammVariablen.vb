' Stores and reads per-user program variables as text rows in dbo.programmvariablen, each keyed by
' variable name and user ID and tagged with a type code from ProgrammVariable.VariablenTyp. Each
' reader runs a typed SELECT through sqlCommand1 and converts the stored text back into a String,
' Long, Boolean, TimeSpan or Date. Each writer uses sqlCommand2 and first calls GibtEsVariable,
' which runs on the other command, to choose between INSERT and UPDATE. Every method opens its
' connection only if the connection was closed on entry and closes it again only in that case.
' Every method catches all exceptions, passes the message to ZeigeSQLFehler and returns a fallback
' value instead of throwing.
Option Explicit On
Imports Microsoft.VisualBasic.CompilerServices
Namespace LANVONO
''' <summary>
''' Thin data-access wrapper that owns no connection of its own: it borrows both connection/command
''' pairs from the HISSQL instance passed to the constructor.
''' </summary>
<CLSCompliant(False)> Public Class SQL_ProgrammVariablen
    ''' <summary>
    ''' Shared with whatever code created it, so the connections and command objects used here are
    ''' the same ones other users of that HISSQL see.
    ''' </summary>
    Private _HISSQL As HISSQL

    ''' <summary>
    ''' Keeps a reference to the given HISSQL; ByRef only lets the constructor reassign the caller's
    ''' variable, which it never does.
    ''' </summary>
    Sub New(ByRef HIS_SQL As HISSQL)
        _HISSQL = HIS_SQL
    End Sub

    ''' <summary>
    ''' Removes every row whose name starts with WorkerName followed by "Bearbeiten", for all users,
    ''' because the filter has no benutzerid condition. For example, "AbcBearbeiten" and
    ''' "AbcBearbeiten2" would both match WorkerName "Abc".
    ''' </summary>
    Public Function LöscheBearbeiten(WorkerName As String) As Boolean
        ' The state is captured before opening so the Finally block closes only a connection this
        ' method opened itself, leaving a caller's open connection untouched.
        Dim ez As ConnectionState = _HISSQL.sqlConnection1.State

        Try
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection1.open()

            _HISSQL.sqlCommand1.CommandText = "delete from dbo.programmvariablen where VariableName like @WorkerName"

            ' The command object is reused between calls, so parameters left over from the
            ' previous query must be removed before adding new ones.
            _HISSQL.sqlCommand1.Parameters.Clear()
            ' The % is appended to the value, not to the SQL, so LIKE does a prefix match. Any %
            ' or _ inside WorkerName also acts as a wildcard.
            _HISSQL.sqlCommand1.Parameters.Add("@WorkerName", WorkerName & "Bearbeiten%")
            _HISSQL.sqlCommand1.ExecuteNonQuery()

            Return True
        Catch ex As Exception
            ' Unlike the readers below, this passes the failing command along with the message.
            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand1, "Fehler", 0)

            Return False
        Finally
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection1.close()
        End Try
    End Function

    ''' <summary>
    ''' Checks whether a row exists for the name and user, ignoring the type column. The writers
    ''' rely on this to decide between INSERT and UPDATE. Because it runs on
    ''' sqlConnection1/sqlCommand1, it can be called while a writer has already set up sqlCommand2.
    ''' </summary>
    Public Function GibtEsVariable(VariableName As String, BenutzerID As Integer) As Boolean
        Dim ez As ConnectionState = _HISSQL.sqlConnection1.State

        Try
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection1.open()

            _HISSQL.sqlCommand1.CommandText =
                "SELECT COUNT(*) FROM dbo.programmvariablen  WHERE variablename = @VariableName AND benutzerid = @BenutzerID"

            _HISSQL.sqlCommand1.Parameters.Clear()
            _HISSQL.sqlCommand1.Parameters.Add("@VariableName", VariableName)
            _HISSQL.sqlCommand1.Parameters.Add("@BenutzerID", BenutzerID)

            ' COUNT(*) always yields one row, so ExecuteScalar returns a number here even when
            ' nothing matches. Any value above zero counts as existing.
            Return CInt(_HISSQL.sqlCommand1.ExecuteScalar) > 0
        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, Nothing, "Fehler", 0)
            ' A failed check reports False, so a writer that called it takes its INSERT branch.
            Return False
        Finally
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection1.close()
        End Try
    End Function

    ''' <summary>
    ''' Returns True whenever no exception occurs, whether or not a row was actually deleted.
    ''' </summary>
    Public Function LöscheVariable(VariableName As String, BenutzerID As Integer) As Boolean
        Dim ez As ConnectionState = _HISSQL.sqlConnection1.State

        Try
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection1.open()

            _HISSQL.sqlCommand1.CommandText =
                "delete from dbo.programmvariablen  WHERE variablename = @VariableName AND benutzerid = @BenutzerID"

            _HISSQL.sqlCommand1.Parameters.Clear()
            _HISSQL.sqlCommand1.Parameters.Add("@VariableName", VariableName)
            _HISSQL.sqlCommand1.Parameters.Add("@BenutzerID", BenutzerID)

            _HISSQL.sqlCommand1.ExecuteScalar()

            Return True
        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, Nothing, "Fehler", 0)
            Return False
        Finally
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection1.close()
        End Try
    End Function

    ''' <summary>
    ''' The type filter means a row saved under the same name with another type code is not returned
    ''' by this reader. Each Hole... method below follows the same pattern with its own type code.
    ''' </summary>
    Public Function HoleVariableText(VariableName As String, BenutzerID As Integer) As String
        Dim ez As ConnectionState = _HISSQL.sqlConnection1.State

        Try
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection1.open()

            _HISSQL.sqlCommand1.CommandText =
                "SELECT VariableWert FROM dbo.programmvariablen  WHERE variablename = @VariableName AND benutzerid = @BenutzerID and variabletyp = @VariableTyp"

            _HISSQL.sqlCommand1.Parameters.Clear()
            ' The type code is added first, but parameters here are matched by name, so the order
            ' of Add calls does not matter.
            _HISSQL.sqlCommand1.Parameters.Add("@VariableTyp", ProgrammVariable.VariablenTyp.Text)
            _HISSQL.sqlCommand1.Parameters.Add("@VariableName", VariableName)
            _HISSQL.sqlCommand1.Parameters.Add("@BenutzerID", BenutzerID)

            Return CStr(_HISSQL.sqlCommand1.ExecuteScalar)
        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, Nothing, "Fehler", 0)
            ' The empty string on failure cannot be told apart from a stored empty text.
            Return ""
        Finally
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection1.close()
        End Try
    End Function

    ''' <summary>
    ''' The stored text is converted to a Long with HISValLong. SpeichereVariableGanzzahl writes the
    ''' value with Long.ToString.
    ''' </summary>
    Public Function HoleVariableGanzzahl(VariableName As String, BenutzerID As Integer) As Long
        Dim ez As ConnectionState = _HISSQL.sqlConnection1.State

        Try
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection1.open()

            _HISSQL.sqlCommand1.CommandText =
                "SELECT variablewert FROM dbo.programmvariablen  WHERE variablename = @VariableName AND benutzerid = @BenutzerID and variabletyp = @VariableTyp"

            _HISSQL.sqlCommand1.Parameters.Clear()
            _HISSQL.sqlCommand1.Parameters.Add("@VariableTyp", ProgrammVariable.VariablenTyp.Ganzzahl)
            _HISSQL.sqlCommand1.Parameters.Add("@VariableName", VariableName)
            _HISSQL.sqlCommand1.Parameters.Add("@BenutzerID", BenutzerID)

            Return HISValLong(CStr(_HISSQL.sqlCommand1.ExecuteScalar))
        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, Nothing, "Fehler", 0)
            ' Zero is returned on any failure, which is indistinguishable from a stored zero.
            Return 0
        Finally
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection1.close()
        End Try
    End Function

    ''' <summary>
    ''' SpeichereVariableLogisch stores Boolean.ToString, i.e. "True" or "False", which CBool turns
    ''' back into the Boolean. A text that CBool cannot convert ends in the Catch branch with False.
    ''' </summary>
    Public Function HoleVariableLogisch(VariableName As String, BenutzerID As Integer) As Boolean
        Dim ez As ConnectionState = _HISSQL.sqlConnection1.State

        Try
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection1.open()

            _HISSQL.sqlCommand1.CommandText =
                "SELECT variablewert FROM dbo.programmvariablen  WHERE variableName = @VariableName AND benutzerid = @BenutzerID and variabletyp = @VariableTyp"

            _HISSQL.sqlCommand1.Parameters.Clear()
            _HISSQL.sqlCommand1.Parameters.Add("@VariableTyp", ProgrammVariable.VariablenTyp.Logisch)
            _HISSQL.sqlCommand1.Parameters.Add("@VariableName", VariableName)
            _HISSQL.sqlCommand1.Parameters.Add("@BenutzerID", BenutzerID)

            Return CBool(CStr(_HISSQL.sqlCommand1.ExecuteScalar))
        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, Nothing, "Fehler", 0)
            Return False
        Finally
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection1.close()
        End Try
    End Function

    ''' <summary>
    ''' Expects an "h:m:s" text such as "1:5:3" (as written by SpeichereVariableZeit) and builds
    ''' TimeSpan(1, 5, 3) from the three colon-separated parts.
    ''' </summary>
    Public Function HoleVariableZeit(VariableName As String, BenutzerID As Integer) As TimeSpan
        Dim vartmp As String = "00:00:00"
        Dim ez As ConnectionState = _HISSQL.sqlConnection1.State

        Try
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection1.open()

            _HISSQL.sqlCommand1.CommandText =
                "SELECT variablewert FROM dbo.programmvariablen  WHERE variablename = @VariableName AND benutzerid = @BenutzerID and variabletyp = @VariableTyp"

            _HISSQL.sqlCommand1.Parameters.Clear()
            _HISSQL.sqlCommand1.Parameters.Add("@VariableTyp", ProgrammVariable.VariablenTyp.Zeit)
            _HISSQL.sqlCommand1.Parameters.Add("@VariableName", VariableName)
            _HISSQL.sqlCommand1.Parameters.Add("@BenutzerID", BenutzerID)

            vartmp = CStr(_HISSQL.sqlCommand1.ExecuteScalar)

            ' A 19-character value is treated as a full "yyyy-MM-dd HH:mm:ss" stamp: Substring(11,
            ' 8) keeps only the "HH:mm:ss" part, so a date/time text can also be read as a time.
            If vartmp.Length = 19 Then
                vartmp = vartmp.Substring(11, 8)
            End If
            Dim sec = vartmp.Split(":"c)

            ' Fewer than three parts or a non-numeric part throws and lands in the Catch, which
            ' returns a zero TimeSpan.
            Return New TimeSpan(Convert.ToInt32(sec(0)), Convert.ToInt32(sec(1)), Convert.ToInt32(sec(2)))
        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, Nothing, "Fehler", 0)
            Return New TimeSpan
        Finally
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection1.close()
        End Try
    End Function

    ''' <summary>
    ''' Reads a date/time stored by SpeichereVariableDatumZeit in "yyyy-MM-dd HH:mm:ss" form and
    ''' rebuilds it from fixed character positions.
    ''' </summary>
    Public Function HoleVariableDatumZeit(VariableName As String, BenutzerID As Integer) As Date
        Dim vartmp As String = Now.Year.ToString & "-01-01"
        Dim ez As ConnectionState = _HISSQL.sqlConnection1.State

        Try
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection1.open()

            _HISSQL.sqlCommand1.CommandText =
                "SELECT variablewert FROM dbo.programmvariablen  WHERE variablename = @VariableName AND benutzerid = @BenutzerID and variabletyp = @VariableTyp"

            _HISSQL.sqlCommand1.Parameters.Clear()
            _HISSQL.sqlCommand1.Parameters.Add("@VariableTyp", ProgrammVariable.VariablenTyp.DatumZeit)
            _HISSQL.sqlCommand1.Parameters.Add("@VariableName", VariableName)
            _HISSQL.sqlCommand1.Parameters.Add("@BenutzerID", BenutzerID)


            vartmp = CStr(_HISSQL.sqlCommand1.ExecuteScalar)

            ' A blank stored value is replaced by January 1 of the current year before parsing.
            If vartmp.Trim = "" Then vartmp = Now.Year.ToString & "-01-01"

            ' Positions follow the stored pattern: year 0–3, month 5–6, day 8–9, hour 11–12,
            ' minute 14–15, second 17–18. Each piece is converted with HISValInt.
            Return New Date(HISValInt(vartmp.Substring(0, 4)), HISValInt(vartmp.Substring(5, 2)),
                            HISValInt(vartmp.Substring(8, 2)),
                            HISValInt(vartmp.Substring(11, 2)), HISValInt(vartmp.Substring(14, 2)),
                            HISValInt(vartmp.Substring(17, 2)))
        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, Nothing, "Fehler", 0)
            ' Date.MinValue signals any failure, including a value too short for the fixed
            ' positions or out-of-range parts rejected by the Date constructor.
            Return Date.MinValue
        Finally
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection1.close()
        End Try
    End Function

    ''' <summary>
    ''' Upsert for a text value. An existing row for the name and user is updated; otherwise a new
    ''' row is inserted with the Text type code.
    ''' </summary>
    Public Sub SpeichereVariableText(VariableName As String, VariableWert As String, BenutzerID As Integer)

        ' Writers use the second connection/command pair. The existence check below runs on the
        ' first pair and opens and closes that connection itself if needed.
        Dim ez As ConnectionState = _HISSQL.sqlConnection2.State

        Try
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()

            If GibtEsVariable(VariableName, BenutzerID) = False Then
                _HISSQL.sqlCommand2.CommandText =
                    "INSERT INTO dbo.programmvariablen (variablename, variabletyp, benutzerid, variablewert) " &
                    " VALUES " &
                    " (@VariableName, @VariableTyp, @BenutzerID, @VariableWert)"
            Else
                ' UPDATE changes only variablewert, so an existing row keeps its stored type code
                ' even if it was created by a different Speichere... method.
                _HISSQL.sqlCommand2.CommandText =
                    "UPDATE dbo.programmvariablen " &
                    " SET variablewert = @VariableWert " &
                    " WHERE variablename = @VariableName AND benutzerid = @BenutzerID"
            End If


            ' @VariableTyp is added in both branches. The UPDATE text simply does not reference
            ' it.
            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@VariableName", VariableName)
            _HISSQL.sqlCommand2.Parameters.Add("@VariableTyp", ProgrammVariable.VariablenTyp.Text)
            _HISSQL.sqlCommand2.Parameters.Add("@BenutzerID", BenutzerID)
            _HISSQL.sqlCommand2.Parameters.Add("@VariableWert", VariableWert)
            _HISSQL.sqlCommand2.ExecuteNonQuery()

        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            Exit Sub
        Finally
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()
        End Try
    End Sub

    ''' <summary>
    ''' Same upsert as the text version. BenutzerID defaults to 0 here, unlike the other writers,
    ''' and the Long is stored as its ToString text.
    ''' </summary>
    Public Sub SpeichereVariableGanzzahl(VariableName As String, VariableWert As Long, Optional BenutzerID As Integer = 0)

        Dim ez As ConnectionState = _HISSQL.sqlConnection2.State

        Try
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()

            If GibtEsVariable(VariableName, BenutzerID) = False Then
                _HISSQL.sqlCommand2.CommandText =
                    "INSERT INTO dbo.programmvariablen " &
                    " ( variablename, variabletyp, benutzerid, variablewert) " &
                    " VALUES " &
                    " (@VariableName, @VariableTyp, @BenutzerID, @VariableWert)"
            Else
                _HISSQL.sqlCommand2.CommandText =
                    "UPDATE dbo.programmvariablen " &
                    " SET variablewert = @VariableWert " &
                    " WHERE variablename = @VariableName AND benutzerid = @BenutzerID"
            End If


            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@VariableName", VariableName)
            _HISSQL.sqlCommand2.Parameters.Add("@VariableTyp", ProgrammVariable.VariablenTyp.Ganzzahl)
            _HISSQL.sqlCommand2.Parameters.Add("@BenutzerID", BenutzerID)
            _HISSQL.sqlCommand2.Parameters.Add("@VariableWert", VariableWert.ToString)
            _HISSQL.sqlCommand2.ExecuteNonQuery()

        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            Exit Sub
        Finally
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()
        End Try
    End Sub

    ''' <summary>
    ''' Stores the Boolean as "True" or "False", which HoleVariableLogisch converts back with CBool.
    ''' </summary>
    Public Sub SpeichereVariableLogisch(VariableName As String, VariableWert As Boolean, BenutzerID As Integer)

        Dim ez As ConnectionState = _HISSQL.sqlConnection2.State

        Try
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()

            If GibtEsVariable(VariableName, BenutzerID) = False Then
                _HISSQL.sqlCommand2.CommandText =
                    "INSERT INTO dbo.programmvariablen " &
                    " (variablename, variabletyp, benutzerid, variablewert) " &
                    " VALUES " &
                    " (@VariableName, @VariableTyp, @BenutzerID, @VariableWert)"
            Else
                _HISSQL.sqlCommand2.CommandText =
                    "UPDATE dbo.programmvariablen " &
                    " SET variablewert = @VariableWert " &
                    " WHERE variablename = @VariableName AND benutzerid = @BenutzerID"
            End If


            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@VariableName", VariableName)
            _HISSQL.sqlCommand2.Parameters.Add("@VariableTyp", ProgrammVariable.VariablenTyp.Logisch)
            _HISSQL.sqlCommand2.Parameters.Add("@BenutzerID", BenutzerID)
            _HISSQL.sqlCommand2.Parameters.Add("@VariableWert", VariableWert.ToString)
            _HISSQL.sqlCommand2.ExecuteNonQuery()

        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            Exit Sub
        Finally
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()
        End Try
    End Sub

    ''' <summary>
    ''' Stores only the Hours, Minutes and Seconds components without zero padding. For example, 1
    ''' hour 5 minutes 3 seconds is written as "1:5:3".
    ''' </summary>
    Public Sub SpeichereVariableZeit(VariableName As String, VariableWert As TimeSpan, BenutzerID As Integer)

        Dim ez As ConnectionState = _HISSQL.sqlConnection2.State

        Try
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()

            If GibtEsVariable(VariableName, BenutzerID) = False Then
                _HISSQL.sqlCommand2.CommandText =
                    "INSERT INTO dbo.programmvariablen " &
                    " (variablename, variabletyp, benutzerid, variablewert) " &
                    " VALUES " &
                    " (@VariableName, @VariableTyp, @BenutzerID, @VariableWert)"
            Else
                _HISSQL.sqlCommand2.CommandText =
                    "UPDATE dbo.programmvariablen " &
                    " SET variablewert = @VariableWert " &
                    " WHERE variablename = @VariableName AND benutzerid = @BenutzerID"
            End If


            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@VariableName", VariableName)
            _HISSQL.sqlCommand2.Parameters.Add("@VariableTyp", ProgrammVariable.VariablenTyp.Zeit)
            _HISSQL.sqlCommand2.Parameters.Add("@BenutzerID", BenutzerID)
            ' Hours is the 0–23 component, so whole days and milliseconds of the TimeSpan are not
            ' written. For example, 1 day 2 hours is stored as "2:0:0".
            _HISSQL.sqlCommand2.Parameters.Add("@VariableWert",
                                              VariableWert.Hours.ToString & ":" & VariableWert.Minutes.ToString & ":" &
                                              VariableWert.Seconds.ToString)
            _HISSQL.sqlCommand2.ExecuteNonQuery()

        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            Exit Sub
        Finally
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()
        End Try
    End Sub
    ''' <summary>
    ''' Stores the date/time as a 19-character "yyyy-MM-dd HH:mm:ss" text. HoleVariableDatumZeit
    ''' parses that layout by position, and HoleVariableZeit can read its time part.
    ''' </summary>
    Public Sub SpeichereVariableDatumZeit(VariableName As String, VariableWert As Date, BenutzerID As Integer)

        Dim ez As ConnectionState = _HISSQL.sqlConnection2.State

        Try
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()

            If GibtEsVariable(VariableName, BenutzerID) = False Then
                _HISSQL.sqlCommand2.CommandText =
                    "INSERT INTO dbo.programmvariablen " &
                    " (variablename, variabletyp, benutzerid, variablewert) " &
                    " VALUES " &
                    " (@VariableName, @VariableTyp, @BenutzerID, @VariableWert)"
            Else
                _HISSQL.sqlCommand2.CommandText =
                    "UPDATE dbo.programmvariablen " &
                    " SET variablewert = @VariableWert " &
                    " WHERE variablename = @VariableName AND benutzerid = @BenutzerID"
            End If


            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@VariableName", VariableName)
            _HISSQL.sqlCommand2.Parameters.Add("@VariableTyp", ProgrammVariable.VariablenTyp.DatumZeit)
            _HISSQL.sqlCommand2.Parameters.Add("@BenutzerID", BenutzerID)
            ' The fixed pattern keeps the text width and field positions stable, which the
            ' position-based readers depend on.
            _HISSQL.sqlCommand2.Parameters.Add("@VariableWert",
                                              VariableWert.ToString("yyyy-MM-dd HH:mm:ss"))

            _HISSQL.sqlCommand2.ExecuteNonQuery()

        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            Exit Sub
        Finally
            ' Only sqlConnection2 is restored here; sqlConnection1 was already handled inside
            ' GibtEsVariable.
            If ez = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()
        End Try
    End Sub

End Class
End Namespace
