' Stores and loads evaluation filters through a shared HISSQL helper, using three tables: a header
' row in auswertungsfilter, one label row per language in auswertungsfilterbezeichnung, and
' element rows in auswertungsfilterelemente. Saving goes header first, then label, then
' (optionally) each element via SpeichereFilterElement, and each step picks INSERT or UPDATE from
' a COUNT(*) existence check. Loading reads the same three parts back and then gives each element
' an AttributText, mostly looked up in a master-data table chosen by its InfoTyp. The data methods
' share sqlConnection2 and the helper's command objects, rewriting CommandText and Parameters
' before each statement.
Imports HisSqlLib
Namespace LANVONO
<CLSCompliant(False)> Public Class SQL_AuswertungsFilter
    ''' <summary>
    ''' Shared helper supplying the connection, the command objects and error display; methods here
    ''' overwrite its commands' text and parameters, so no two of them may run concurrently on the
    ''' same instance.
    ''' </summary>
    Dim _HISSQL As HISSQL

    ''' <summary>
    ''' Only stores the reference; no connection is opened here, each method opens sqlConnection2
    ''' itself when needed.
    ''' </summary>
    <CLSCompliant(False)> Public Sub New(ByRef HIS_SQL As HISSQL)
        _HISSQL = HIS_SQL
    End Sub

    ''' <summary>
    ''' Saves header and label, then every entry of Filter.FilterElemente, each getting the new
    ''' FilterID as its parent.
    ''' </summary>
    Public Function SpeichereFilterMitElementen(ByVal Filter As AuswertungsFilter, Optional ByVal SpracheID As Integer = 1) As Long
        Return _SpeichereFilter(Filter, SpracheID, True)
    End Function

    ''' <summary>
    ''' Saves only header and label; existing element rows are left as they are.
    ''' </summary>
    Public Function SpeichereFilterOhneElemente(ByVal Filter As AuswertungsFilter, Optional ByVal SpracheID As Integer = 1) As Long
        Return _SpeichereFilter(Filter, SpracheID, False)
    End Function

    ''' <summary>
    ''' Returns the FilterID after saving, or 0 when an unexpected error or the label write fails.
    ''' Because the connection is reopened only when it was closed at entry, the nested element
    ''' saves see it open and leave closing to this method.
    ''' </summary>
    Private Function _SpeichereFilter(ByVal Filter As AuswertungsFilter, Optional ByVal SpracheID As Integer = 1, Optional ByVal MitElementen As Boolean = False) As Long
        Dim bInsert As Boolean = True
        Dim Connect As ConnectionState = _HISSQL.sqlConnection2.State

        Try
            If Connect = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.open()
            End If


            ' -1 marks a filter never saved, so the existence check is skipped and an insert
            ' follows; any other ID is checked against the table first.
            If Filter.FilterID <> -1 Then
                _HISSQL.sqlCommand2.CommandText = "SELECT COUNT(*) FROM dbo.auswertungsfilter WHERE filterid = @FilterID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@FilterID", Filter.FilterID)
                Try
                    If CType(_HISSQL.sqlCommand2.ExecuteScalar, Integer) > 0 Then
                        bInsert = False
                    End If
                Catch ex As Exception
                    ' A failed check is shown to the user and the code falls back to inserting a
                    ' new header row.
                    _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                    bInsert = True
                End Try
            End If

            If bInsert Then
                _HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.auswertungsfilter "
                _HISSQL.sqlCommand2.CommandText &= " (hisfilterid) "
                _HISSQL.sqlCommand2.CommandText &= " VALUES "
                _HISSQL.sqlCommand2.CommandText &= " (@HISFilterID) "
                ' The INSERT and this SELECT run as one batch, so ExecuteScalar returns the
                ' identity generated by the insert as a bigint.
                _HISSQL.sqlCommand2.CommandText &= " SELECT CAST(scope_identity() AS bigint);"
            Else
                _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsfilter " & _
                 " SET hisfilterid = @HISFilterID " & _
                 " WHERE filterid = @FilterID"
            End If
            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@HISFilterID", Filter.HISFilterID)
            ' @FilterID is only referenced by the UPDATE text; the INSERT ignores it.
            _HISSQL.sqlCommand2.Parameters.Add("@FilterID", Filter.FilterID)
            Try
                If bInsert Then
                    ' Writes the new identity back into the caller's object, so later steps and
                    ' the caller see the real ID instead of -1.
                    Filter.FilterID = _HISSQL.sqlCommand2.ExecuteScalar
                Else
                    _HISSQL.sqlCommand2.ExecuteNonQuery()
                End If
            Catch ex As Exception
                ' Errors here are shown but not rethrown; after a failed insert FilterID keeps its
                ' old value, so the label step below is skipped when that value is not positive.
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            End Try

            ' The label row is keyed by filter and language, so each language of the same filter
            ' gets its own row; bInsert is reset because the header decision above no longer
            ' applies.
            If Filter.FilterID > 0 Then
                bInsert = True

                _HISSQL.sqlCommand2.CommandText = "SELECT COUNT(*) FROM dbo.auswertungsfilterbezeichnung WHERE filterid = @FilterID AND spracheid = @SpracheID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@FilterID", Filter.FilterID)
                _HISSQL.sqlCommand2.Parameters.Add("@SpracheID", SpracheID)
                Try
                    If CType(_HISSQL.sqlCommand2.ExecuteScalar, Integer) > 0 Then
                        bInsert = False
                    End If
                Catch ex As Exception
                    ' Unlike the header check, bInsert stays True here after a failure, so an
                    ' insert is attempted.
                    _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                End Try

                If bInsert Then
                    ' The label is written through sqlCommand1 rather than sqlCommand2.
                    _HISSQL.sqlCommand1.CommandText = "INSERT INTO dbo.auswertungsfilterbezeichnung " & _
                     " (filterid, bezeichnung, beschreibung, spracheid) " & _
                     " VALUES (@FilterID, @Bezeichnung, @Beschreibung, @SpracheID)"
                Else
                    _HISSQL.sqlCommand1.CommandText = "UPDATE dbo.auswertungsfilterbezeichnung " & _
                     " SET bezeichnung = @Bezeichnung, " & _
                     "     beschreibung = @Beschreibung " & _
                     " WHERE filterid = @FilterID" & _
                     " AND spracheid = @SpracheID"
                End If
                _HISSQL.sqlCommand1.Parameters.Clear()
                _HISSQL.sqlCommand1.Parameters.Add("@FilterID", Filter.FilterID)
                _HISSQL.sqlCommand1.Parameters.Add("@Bezeichnung", Filter.Bezeichnung)
                ' In VB, comparing a String with Nothing is also true for an empty string, so both
                ' null and "" are stored as DBNull.
                If Filter.Beschreibung = Nothing Then
                    _HISSQL.sqlCommand1.Parameters.Add("@Beschreibung", DBNull.Value)
                Else
                    _HISSQL.sqlCommand1.Parameters.Add("@Beschreibung", Filter.Beschreibung)
                End If
                _HISSQL.sqlCommand1.Parameters.Add("@SpracheID", SpracheID)
                ' A failure here is reported, and 0 is returned without saving the elements.
                Try
                    _HISSQL.sqlCommand1.ExecuteNonQuery()
                Catch ex As Exception
                    _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand1, "Fehler", 0)
                    Return 0
                End Try

                ' Each element is passed the saved FilterID, which also updates its filterid
                ' column when it already exists; per-element results are ignored.
                If MitElementen Then
                    For Each Element As AuswertungsFilter.FilterElement In Filter.FilterElemente
                        SpeichereFilterElement(Element, Filter.FilterID)
                    Next
                End If

            End If
            ' Normally the positive ID; if the header insert failed it is whatever FilterID held
            ' before, e.g. -1.
            Return Filter.FilterID

        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, Nothing, "Fehler", 0)
            ' 0 means the save failed.
            Return 0
        Finally
            ' Closes only a connection this call opened, so callers that opened it themselves keep
            ' it open.
            If Connect = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the element's ID: the new identity after an insert, the unchanged ID after an
    ''' update, or 0 when an error escapes the inner handler.
    ''' </summary>
    Public Function SpeichereFilterElement(ByVal FilterElement As AuswertungsFilter.FilterElement, ByVal FilterID As Long) As Long
        Dim bInsert As Boolean = True
        Dim Connect As ConnectionState = _HISSQL.sqlConnection2.State

        Try
            If Connect = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.open()
            End If

            ' -1 marks an unsaved element; any other ID is looked up first, and a missing row or
            ' failed lookup leads to an insert with a fresh identity.
            If FilterElement.ElementID <> -1 Then
                _HISSQL.sqlCommand2.CommandText = "SELECT COUNT(*) FROM dbo.auswertungsfilterelemente " & _
                 " WHERE elementid = @ElementID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@ElementID", FilterElement.ElementID)
                Try
                    If CType(_HISSQL.sqlCommand2.ExecuteScalar, Integer) > 0 Then
                        bInsert = False
                    End If
                Catch ex As Exception
                    _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                    bInsert = True
                End Try
            End If
            If bInsert Then
                _HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.auswertungsfilterelemente " & _
                 " ( filterid, infotyp, kennung, " & _
                 " lfdnr, " & _
                 " attribut, " & _
                 " custpropid, " & _
                 " anpassungsart) " & _
                 " VALUES " & _
                 " (@FilterID, @InfoTyp, @Kennung, @LfdNr, @Attribut, @CustPropID, @Anpassungsart) " & _
                 " SELECT CAST(scope_identity() AS bigint);"
            Else
                _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsfilterelemente " & _
                 " SET filterid = @FilterID, " & _
                 "     infotyp = @InfoTyp, " & _
                 "     kennung = @Kennung, " & _
                 "     lfdnr = @LfdNr, " & _
                 "     attribut = @Attribut, " & _
                 "     custpropid = @CustPropID, " & _
                 "     anpassungsart = @Anpassungsart " & _
                 " WHERE elementid = @ElementID"
            End If
            _HISSQL.sqlCommand2.Parameters.Clear()
            ' @ElementID is only referenced by the UPDATE's WHERE clause.
            _HISSQL.sqlCommand2.Parameters.Add("@ElementID", FilterElement.ElementID)
            _HISSQL.sqlCommand2.Parameters.Add("@FilterID", FilterID)
            _HISSQL.sqlCommand2.Parameters.Add("@InfoTyp", FilterElement.InfoTyp)
            _HISSQL.sqlCommand2.Parameters.Add("@Kennung", FilterElement.Kennung)
            _HISSQL.sqlCommand2.Parameters.Add("@LfdNr", FilterElement.LfdNr)
            _HISSQL.sqlCommand2.Parameters.Add("@Attribut", FilterElement.Attribut)
            _HISSQL.sqlCommand2.Parameters.Add("@CustPropID", FilterElement.CustPropID)
            _HISSQL.sqlCommand2.Parameters.Add("@Anpassungsart", FilterElement.Anpassungsart)
            Try
                If bInsert Then
                    ' The generated identity replaces the element's ID on the passed object, so a
                    ' later save of the same object updates instead of inserting again.
                    FilterElement.ElementID = _HISSQL.sqlCommand2.ExecuteScalar
                Else
                    _HISSQL.sqlCommand2.ExecuteNonQuery()
                End If
            Catch ex As Exception
                ' Shown but swallowed, so the method still returns the ElementID it currently
                ' holds.
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            End Try

            Return FilterElement.ElementID

        Catch ex As Exception
            ' No error is shown on this path, only 0 is returned.
            Return 0
        Finally
            If Connect = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' With bNurElemente True only the element rows of the filter are removed and the header row
    ''' remains, which lets elements be rewritten from scratch.
    ''' </summary>
    Public Sub LoescheFilter(ByVal FilterID As Long, ByVal bNurElemente As Boolean)
        Dim Connect As ConnectionState = _HISSQL.sqlConnection2.State

        Try
            If Connect = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.open()
            End If

            _HISSQL.sqlCommand2.CommandText = "DELETE FROM dbo.auswertungsfilterelemente " & _
             " WHERE filterid = @FilterID"
            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@FilterID", FilterID)
            ' Element rows are deleted before the header, and a failure here skips the header
            ' delete by jumping to the outer handler.
            _HISSQL.sqlCommand2.ExecuteNonQuery()

            If Not bNurElemente Then
                _HISSQL.sqlCommand2.CommandText = "DELETE FROM dbo.auswertungsfilter " & _
                 " WHERE filterid = @FilterID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@FilterID", FilterID)
                Try
                    _HISSQL.sqlCommand2.ExecuteNonQuery()
                Catch ex As Exception
                    _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                End Try
            End If

        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
        Finally
            If Connect = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns a filter with header, label for the given language and all elements, or Nothing
    ''' after any error; with no matching label row the filter keeps only its ID and default values.
    ''' </summary>
    Public Function HoleFilter(ByVal FilterID As Long, Optional ByVal SpracheID As Integer = 1) As AuswertungsFilter
        Dim DataReader As HisDataReader = Nothing
        Dim Connect As ConnectionState = _HISSQL.sqlConnection2.State
        Dim ATabelle As Integer = 0

        Dim Filter As New AuswertungsFilter
        Filter.FilterID = FilterID

        Try
            If Connect = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.open()
            End If

            ' The inner join means a header without a label in SpracheID yields no row; ISNULL
            ' turns missing label texts into empty strings.
            _HISSQL.sqlCommand2.CommandText = "SELECT hisfilterid, ISNULL(AFB.bezeichnung, '') AS Bezeichnung, ISNULL(AFB.beschreibung, '') AS Beschreibung" & _
             " FROM dbo.auswertungsfilter AS AF " & _
             " JOIN dbo.auswertungsfilterbezeichnung AS AFB ON AF.filterid = AFB.filterid" & _
             " WHERE AF.filterid = @FilterID" & _
             " AND spracheid = @SpracheID"
            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@FilterID", FilterID)
            _HISSQL.sqlCommand2.Parameters.Add("@SpracheID", SpracheID)
            DataReader = _HISSQL.sqlCommand2.ExecuteReader()
            If DataReader.hasRows Then
                ' At most one row is expected per filter and language; if several come back, the
                ' last one read wins.
                While DataReader.read()
                    Filter.HISFilterID = DataReader.item("HISFilterID")
                    Filter.Beschreibung = DataReader.item("Beschreibung")
                    Filter.Bezeichnung = DataReader.item("Bezeichnung")
                End While
            End If
            DataReader.close()
            DataReader = Nothing

            _HISSQL.sqlCommand2.CommandText = "SELECT elementid, infotyp, kennung, lfdnr, attribut, custpropid, anpassungsart" & _
             " FROM dbo.auswertungsfilterelemente " & _
             " WHERE filterid = @FilterID" & _
             " ORDER BY infotyp, kennung, lfdnr"
            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@FilterID", FilterID)
            DataReader = _HISSQL.sqlCommand2.ExecuteReader()
            If DataReader.hasRows Then
                While DataReader.read()
                    Dim FilterElement As New AuswertungsFilter.FilterElement()
                    FilterElement.ElementID = DataReader.item("ElementID")
                    FilterElement.LfdNr = DataReader.item("LfdNr")
                    ' Attribut is trimmed, so values from fixed-width columns compare and convert
                    ' without padding.
                    FilterElement.Attribut = CStr(DataReader.item("Attribut")).Trim()
                    FilterElement.CustPropID = DataReader.item("CustPropID")
                    FilterElement.InfoTyp = DataReader.item("InfoTyp")
                    FilterElement.Kennung = DataReader.item("Kennung")
                    FilterElement.Anpassungsart = DataReader.item("Anpassungsart")
                    Filter.FilterElemente.Add(FilterElement)
                End While
            End If
            DataReader.close()
            DataReader = Nothing

            ' Each element gets an AttributText: a master-data text, "" for types without lookup,
            ' or "-" when the lookup finds no row.
            For Each FilterElement As AuswertungsFilter.FilterElement In Filter.FilterElemente
                _HISSQL.sqlCommand2.Parameters.Clear()
                ' @Attribut is added for every type, even when the chosen query does not use it.
                _HISSQL.sqlCommand2.Parameters.Add("@Attribut", FilterElement.Attribut)
                Select Case FilterElement.InfoTyp
                    Case 101, 112
                        ' The Attribut is converted to an integer here; a non-numeric value
                        ' throws, which ends the whole load through the outer handler with
                        ' Nothing.
                        _HISSQL.sqlCommand2.CommandText = "select * from dbo.lieferer where nummer = " & Convert.ToInt32(FilterElement.Attribut).ToString
                    Case 102
                        _HISSQL.sqlCommand2.CommandText = "select * from dbo.wargrp1 where nummer = @Attribut"
                    Case 104
                        _HISSQL.sqlCommand2.CommandText = "select * from dbo.farben where nummer = @Attribut"
                    Case 106
                        _HISSQL.sqlCommand2.CommandText = "select * from dbo.weiten where nummer = @Attribut"
                    Case 107
                        _HISSQL.sqlCommand2.CommandText = "select * from dbo.material where nummer = @Attribut"
                    Case 108
                        _HISSQL.sqlCommand2.CommandText = "select * from dbo.formen where nummer = @Attribut"
                    Case 109
                        _HISSQL.sqlCommand2.CommandText = "select * from dbo.signal where nummer = @Attribut"
                    Case 111
                        _HISSQL.sqlCommand2.CommandText = "select * from dbo.art where nr = @Attribut"
                    Case 114
                        ' Prefix match: an Attribut of "X" finds every aktion starting with "X",
                        ' and only the first row returned is used.
                        _HISSQL.sqlCommand2.CommandText = "select * from dbo.preisakt where aktion like @Attribut + '%'"
                    Case 128
                        _HISSQL.sqlCommand2.CommandText = "select * from dbo.groessen where nummer = " & Convert.ToInt32(FilterElement.Attribut).ToString
                    Case 200
                        _HISSQL.sqlCommand2.CommandText = "select * from dbo.merker where id = @Attribut"
                    Case 124
                        _HISSQL.sqlCommand2.CommandText = "select * from dbo.ishopkat where nummer = @Attribut"
                    Case 125
                        _HISSQL.sqlCommand2.CommandText = "select * from dbo.ishopwrp where nummer = @Attribut"
                    Case 126
                        _HISSQL.sqlCommand2.CommandText = "select * from dbo.ishopfab where nummer = @Attribut"
                    Case 127
                        _HISSQL.sqlCommand2.CommandText = "select * from dbo.ishopmat where nummer = @Attribut"
                    Case 321
                        If FilterElement.LfdNr = 1 Then
                            ' ATabelle is declared for the whole method, so a value set by one 321
                            ' element with LfdNr 1 still applies to the following 321 elements.
                            ATabelle = Convert.ToInt32(FilterElement.Attribut)
                        End If
                        ' The whole table is read; the row is chosen by position below rather than
                        ' by a WHERE clause.
                        _HISSQL.sqlCommand2.CommandText = "select * from dbo.groesges"
                    Case 103
                        FilterElement.AttributText = ""
                        Continue For
                    Case Else
                        FilterElement.AttributText = ""
                        Continue For
                End Select

                DataReader = _HISSQL.sqlCommand2.ExecuteReader()
                If DataReader.hasRows Then
                    ' Only the first row is used for every type except 321, which moves further.
                    DataReader.read()
                    Select Case FilterElement.InfoTyp
                        Case 101, 112
                            FilterElement.AttributText = DataReader.getString("NAME1")
                        Case 114
                            FilterElement.AttributText = DataReader.getString("Bezeich")
                        Case 128
                            FilterElement.AttributText = DataReader.getString("txt")
                        Case 321
                            'Die Tabelle wird vom Aufrufer vorgegeben, wobei für Länge oder Breite Stammdaten-Infotyp 1 (INFO_GROESSE_WERT) 
                            '  und für die Weite der Stammdaten-Infotyp 3 verwendet wird. Die Stammdaten-Infotypen beinhalten die File-ID wie
                            ' in der DB festgelegt  (1 = Länge, 2 = Breite, 3 = Weite, so auch auszulesen via StammDefs.GroesseLaenge usw)
                            For i = 1 To ATabelle - 1
                                ' Moves to row number ATabelle: with ATabelle = 3 the first read
                                ' gives row 1 and two more reads give row 3; ATabelle 0 or 1 keeps
                                ' row 1.
                                DataReader.read()
                            Next
                            If FilterElement.LfdNr = 1 Then
                                FilterElement.AttributText = DataReader.getString("txt")
                            Else
                                ' Non-first elements name a column by number, e.g. Attribut "5"
                                ' reads column GR5 of the selected row.
                                FilterElement.AttributText = DataReader.getString("GR" & FilterElement.Attribut)
                            End If
                        Case 200
                            FilterElement.AttributText = DataReader.getString("Name")
                        Case Else
                            ' Remaining types share a column named Text; a NULL there gives
                            ' "UNBEKANNT (value)" so the raw Attribut is still shown.
                            If DataReader.item("Text").GetType Is GetType(DBNull) Then
                                FilterElement.AttributText = String.Format("UNBEKANNT ({0})", FilterElement.Attribut)
                            Else
                                FilterElement.AttributText = DataReader.getString("Text")
                            End If
                    End Select
                Else
                    FilterElement.AttributText = "-"
                End If
                DataReader.close()
                ' Setting the reader to Nothing after each close makes the Finally block close
                ' only a reader left open by an exception.
                DataReader = Nothing
            Next

            Return Filter
        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            Return Nothing
        Finally
            If DataReader IsNot Nothing Then
                DataReader.close()
            End If
            If Connect = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Changes only the anpassungsart column of one element; an unknown ID updates no rows and
    ''' gives no message.
    ''' </summary>
    Public Sub Speichere_FilterElement_Anpassungsart(ByVal FilterElementID As Long, ByVal Anpassungsart As AuswertungsParameter.AnpassungsartTyp)
        Dim Connect As ConnectionState = _HISSQL.sqlConnection2.State

        Try
            If Connect = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.open()
            End If

            _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsfilterelemente " & _
             " SET anpassungsart = @Anpassungsart " & _
             " WHERE elementid = @ElementID"
            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@ElementID", FilterElementID)
            ' The enum value is passed as the parameter directly, so the column receives its
            ' underlying numeric value.
            _HISSQL.sqlCommand2.Parameters.Add("@Anpassungsart", Anpassungsart)
            _HISSQL.sqlCommand2.ExecuteNonQuery()

        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
        Finally
            If Connect = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.close()
            End If
        End Try
    End Sub
End Class
End Namespace
