' Reads and writes the parameter values stored per report plan in auswertungsplaeneparameter,
' using sqlConnection2 and sqlCommand2 of the HISSQL object given to the constructor. The folder
' class uses sqlCommand1 instead. Both Hole functions go through _HoleParameter, which builds its
' WHERE clause from the IDs that are not -1. SpeichereParameter first counts existing rows to
' choose between INSERT and UPDATE. The two delete methods remove a parameter either from one plan
' or from every plan with a given list number. Each method opens the connection only if it was
' closed, closes it again afterwards, and shows errors instead of throwing them.
Option Explicit On

Namespace LANVONO

    <CLSCompliant(False)>
    Public Class SQL_AuswertungsParameter


        Dim _HISSQL As HISSQL


        Public Sub New(ByRef HIS_SQL As HISSQL)

            _HISSQL = HIS_SQL

        End Sub


        ''' <summary>
        ''' Filters on both plan and parameter ID and returns the first matching row, or Nothing
        ''' when no row matches or loading failed.
        ''' </summary>
        Public Function HoleParameterVonPlan(PlanID As Long, ParameterID As Long) As AuswertungsParameter

            Dim ParameterList As New List(Of AuswertungsParameter)

            ParameterList = _HoleParameter(PlanID, ParameterID)

            If ParameterList IsNot Nothing AndAlso ParameterList.Count > 0 Then Return ParameterList(0)

            Return Nothing

        End Function

        ''' <summary>
        ''' ParameterID stays -1, so only the plan filter is applied.
        ''' </summary>
        Public Function HoleAlleParameterVonPlan(PlanID As Long) As List(Of AuswertungsParameter)

            Return _HoleParameter(PlanID)

        End Function


        Private Function _HoleParameter(Optional PlanID As Long = -1, Optional ParameterID As Long = -1) As List(Of AuswertungsParameter)

            Dim DataReader As HisSqlLib.HisDataReader = Nothing
            Dim ParameterListe As New List(Of AuswertungsParameter)
            Dim OldState As ConnectionState = _HISSQL.sqlConnection2.State

            Try

                If OldState = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()


                _HISSQL.sqlCommand2.CommandText = "SELECT parameterid, wert, anpassungsart" _
                                               & " FROM dbo.auswertungsplaeneparameter" _
                                               & " WHERE 1=1 "


                If PlanID <> -1 Then _HISSQL.sqlCommand2.CommandText += " AND auswertungsplanid = @AuswertungsPlanID"
                If ParameterID <> -1 Then _HISSQL.sqlCommand2.CommandText += " AND parameterid = @ParameterID"


                _HISSQL.sqlCommand2.Parameters.Clear()

                ' Both parameters are added every time, even when their condition was not appended
                ' to the text.
                _HISSQL.sqlCommand2.Parameters.Add("@AuswertungsPlanID", PlanID)
                _HISSQL.sqlCommand2.Parameters.Add("@ParameterID", ParameterID)

                DataReader = _HISSQL.sqlCommand2.ExecuteReader()


                If DataReader.hasRows Then

                    While DataReader.read()

                        Dim NeuerParameter As New AuswertungsParameter

                        ' A row that fails to convert is logged and skipped, and reading goes on
                        ' with the next row, so the list may hold fewer entries than the query
                        ' returned.
                        Try

                            NeuerParameter.ParameterID = DataReader("ParameterID")
                            NeuerParameter.Wert = DataReader("Wert")
                            NeuerParameter.Anpassungsart = DataReader("Anpassungsart")

                            ParameterListe.Add(NeuerParameter)


                        Catch ex As Exception

                            Ereignisprotokoll.ZeigeFehler(0, "Ein Fehler beim Laden der AuswertungsParameter ist aufgetreten.", ex, "Fehler")

                        End Try


                    End While

                End If

                DataReader.close()


                Return ParameterListe

            Catch ex As Exception

                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)

                ' Nothing marks a failed query, while an empty list means the plan simply has no
                ' parameters.
                Return Nothing

            Finally

                If DataReader IsNot Nothing Then DataReader.close()

                If OldState = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()

            End Try

        End Function


        ''' <summary>
        ''' Works as an upsert keyed on plan and parameter ID: an existing row gets its Wert and
        ''' Anpassungsart updated, and otherwise a new row is inserted. For example, a count of 1
        ''' sets WertNeuErzeugen to False, which runs the UPDATE. Errors are only shown, so the
        ''' caller cannot see whether saving succeeded.
        ''' </summary>
        Public Sub SpeichereParameter(Parameter As AuswertungsParameter, PlanID As Long)

            Dim WertNeuErzeugen As Boolean = True
            Dim OldState As ConnectionState = _HISSQL.sqlConnection2.State

            Try

                If OldState = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()

                _HISSQL.sqlCommand2.CommandText = "SELECT COUNT(*) FROM dbo.auswertungsplaeneparameter"

                _HISSQL.sqlCommand2.CommandText += " WHERE auswertungsplanid = @AuswertungsPlanID AND parameterid = @ParameterID"

                _HISSQL.sqlCommand2.Parameters.Clear()

                _HISSQL.sqlCommand2.Parameters.Add("@AuswertungsPlanID", PlanID)
                _HISSQL.sqlCommand2.Parameters.Add("@ParameterID", Parameter.ParameterID)

                Try

                    ' If the count query fails, the flag stays True and the method falls back to
                    ' an INSERT.
                    If CLng(_HISSQL.sqlCommand2.ExecuteScalar()) > 0 Then WertNeuErzeugen = False


                Catch ex As Exception

                    _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)

                    WertNeuErzeugen = True

                End Try

                If WertNeuErzeugen Then

                    _HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.auswertungsplaeneparameter " _
                                                    & " (auswertungsplanid, parameterid, wert, anpassungsart) " _
                                                    & " VALUES " _
                                                    & " (@AuswertungsPlanID, @ParameterID, @Wert, @Anpassungsart)"

                Else

                    _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsplaeneparameter " _
                                                    & " SET wert = @Wert, " _
                                                    & " anpassungsart = @Anpassungsart " _
                                                    & " WHERE auswertungsplanid = @AuswertungsPlanID AND parameterid = @ParameterID"

                End If


                ' The same four parameters serve both statements, because the INSERT and the
                ' UPDATE each reference all of them.
                _HISSQL.sqlCommand2.Parameters.Clear()

                _HISSQL.sqlCommand2.Parameters.Add("@AuswertungsPlanID", PlanID)
                _HISSQL.sqlCommand2.Parameters.Add("@ParameterID", Parameter.ParameterID)
                _HISSQL.sqlCommand2.Parameters.Add("@Wert", Parameter.Wert)
                _HISSQL.sqlCommand2.Parameters.Add("@Anpassungsart", Parameter.Anpassungsart)

                _HISSQL.sqlCommand2.ExecuteNonQuery()


            Catch ex As Exception

                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)

            Finally

                If OldState = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()

            End Try

        End Sub


        ''' <summary>
        ''' Removes the parameter from one plan only, and a missing row is not treated as an error.
        ''' </summary>
        Public Sub LoescheParameter(AuswertungsPlanID As Long, ParameterID As Long)

            Dim OldState As ConnectionState = _HISSQL.sqlConnection2.State

            Try

                If OldState = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()

                _HISSQL.sqlCommand2.CommandText = "DELETE FROM dbo.auswertungsplaeneparameter " _
                                                & " WHERE parameterid = @ParameterID AND auswertungsplanid = @AuswertungsPlanID"

                _HISSQL.sqlCommand2.Parameters.Clear()

                _HISSQL.sqlCommand2.Parameters.Add("@ParameterID", ParameterID)
                _HISSQL.sqlCommand2.Parameters.Add("@AuswertungsPlanID", AuswertungsPlanID)

                _HISSQL.sqlCommand2.ExecuteNonQuery()


            Catch ex As Exception

                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)

            Finally

                If OldState = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()

            End Try

        End Sub

        ''' <summary>
        ''' Joins to AuswertungsPlaene so that the parameter is removed from every plan whose
        ''' ListeNr equals ListenNr, not just from a single plan.
        ''' </summary>
        Public Sub LoescheParameterListenNr(ListenNr As Long, ParameterID As Long)

            Dim OldState As ConnectionState = _HISSQL.sqlConnection2.State

            Try

                If OldState = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()

                _HISSQL.sqlCommand2.CommandText = "DELETE dbo.auswertungsplaeneparameter FROM dbo.auswertungsplaeneparameter" _
                                                & " JOIN dbo.AuswertungsPlaene as ap on ap.auswertungsplanid = dbo.auswertungsplaeneparameter.auswertungsplanid" _
                                                & " WHERE parameterid = @ParameterID AND ap.ListeNr = @ListenNr"

                _HISSQL.sqlCommand2.Parameters.Clear()

                _HISSQL.sqlCommand2.Parameters.Add("@ParameterID", ParameterID)
                _HISSQL.sqlCommand2.Parameters.Add("@ListenNr", ListenNr)

                _HISSQL.sqlCommand2.ExecuteNonQuery()

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)
            Finally
                If OldState = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()
            End Try

        End Sub
    End Class

End Namespace
