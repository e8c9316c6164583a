' Holds one dynamic parameter of an evaluation plan: a numeric ID, a string value and an
' adjustment kind. It also turns each adjustment kind into German display text and offers shared
' methods to load, save and delete parameters. Each of those shared methods builds its own
' SQL_AuswertungsParameter from HIS_SQL and forwards its arguments to it unchanged. No state is
' kept between calls, so any one of them can be called on its own without setup.
Imports MiroRo.LANVONO

Namespace LANVONO
''' <summary>
''' stellt Dynamische Parameter für eine Auswertung des Statistikund Prognosemoduls dar
''' </summary>
<CLSCompliant(False)> _
Public Class AuswertungsParameter
    ' Levels für Recurring, z.B Jede Woche, Monat, ....
    Public Enum AnpassungsTyp2
        ''' <summary>
        ''' The numbering starts at 1, so a variable of this type that was never assigned holds 0,
        ''' which has no named member.
        ''' </summary>
        Woche = 1
        Monat = 2
        Saison = 3
        Jahr = 4
        vorWoche = 5
        vorMonat = 6
        vorSaison = 7
    End Enum
    ' Level für Recurring Jahr, das betroffene Jahr ist aktuelles JAhr oder Vorjahr
    Public Enum AnpassungsTyp3
        ''' <summary>
        ''' Like AnpassungsTyp2, there is no member for 0, so an uninitialised value lies outside
        ''' the two named cases.
        ''' </summary>
        aktuellesJahr = 1
        vorJahr = 2
    End Enum

    ''' <summary>
    ''' The values run without gaps from 0 to 34, and the first-day and last-day blocks mirror each
    ''' other with an offset of 14. For example, ErsterTagDerWoche is 6 and LetzterTagDerWoche is
    ''' 20, and ErsterTagDerVorSaisonVorjahr is 19 and LetzterTagDerVorSaisonVorjahr is 33. Casting
    ''' an Integer to this enum depends on these fixed numbers, so renumbering changes which kind a
    ''' given number means.
    ''' </summary>
    Public Enum AnpassungsartTyp
        ''' <summary>
        ''' Being 0, this is also the value the Anpassungsart property holds on a new instance until
        ''' something sets it.
        ''' </summary>
        NichtAnpassen = 0
        GleicherAbstandStartdatum = 1
        GleicherAbstandVonDatum = 2
        GleicherAbstandSaison1 = 3
        GleicherAbstandVonMonat = 4
        GleicherAbstandVonJahr = 5
        ErsterTagDerWoche = 6
        ''' <summary>
        ''' The -Vorjahr members repeat the plain week, month, season and year cases with the same
        ''' position in each block, offset by 4 within the first-day group.
        ''' </summary>
        ErsterTagDesMonats = 7
        ErsterTagDerSaison = 8
        ErsterTagDesJahres = 9
        ErsterTagDerWocheVorjahr = 10
        ErsterTagDesMonatsVorjahr = 11
        ErsterTagDerSaisonVorjahr = 12
        ErsterTagDesJahresVorjahr = 13
        ErsterTagDerVorWoche = 14
        ErsterTagDesVorMonats = 15
        ErsterTagDerVorSaison = 16
        ErsterTagDerVorWocheVorjahr = 17
        ErsterTagDesVorMonatsVorjahr = 18
        ErsterTagDerVorSaisonVorjahr = 19
        LetzterTagDerWoche = 20
        LetzterTagDesMonats = 21
        LetzterTagDerSaison = 22
        LetzterTagDesJahres = 23
        LetzterTagDerWocheVorjahr = 24
        LetzterTagDesMonatsVorjahr = 25
        LetzterTagDerSaisonVorjahr = 26
        LetzterTagDesJahresVorjahr = 27
        LetzterTagDerVorWoche = 28
        LetzterTagDesVorMonats = 29
        LetzterTagDerVorSaison = 30
        LetzterTagDerVorWocheVorjahr = 31
        LetzterTagDesVorMonatsVorjahr = 32
        LetzterTagDerVorSaisonVorjahr = 33
        ''' <summary>
        ''' Vortag takes the last number, 34, so adding it left the numbers of all earlier members
        ''' unchanged.
        ''' </summary>
        Vortag = 34
    End Enum
    ''' <summary>
    ''' Returns German display text for an adjustment kind by a direct Select Case lookup, with no
    ''' other state involved. For example, ErsterTagDerVorWocheVorjahr (value 17) gives "erster Tag
    ''' der Vorwoche Vorjahr", and LetzterTagDesMonats (value 21) gives its month-end text.
    ''' </summary>
    Public Shared Function AnpassungsartTyp2Beschreibung(ByVal iAnpassungsart As AnpassungsartTyp) As String

        ' Every enum member has a case of its own. A new enum member needs a case added here as
        ' well.
        Select Case iAnpassungsart
            Case AnpassungsartTyp.NichtAnpassen
                AnpassungsartTyp2Beschreibung = "nicht angepasst"
            ' Vortag is tested second even though it has the highest number, because Select Case
            ' matches by value and the order of cases does not change the result.
            Case AnpassungsartTyp.Vortag
                AnpassungsartTyp2Beschreibung = "Vortag"
            Case AnpassungsartTyp.GleicherAbstandStartdatum
                AnpassungsartTyp2Beschreibung = "gleicher Abstand zum Startdatum"
            Case AnpassungsartTyp.GleicherAbstandVonDatum
                AnpassungsartTyp2Beschreibung = "gleicher Abstand zum Von-Datum"
            Case AnpassungsartTyp.GleicherAbstandSaison1
                AnpassungsartTyp2Beschreibung = "gleicher Abstand zu Saison 1"
            Case AnpassungsartTyp.GleicherAbstandVonMonat
                AnpassungsartTyp2Beschreibung = "gleicher Abstand zum Von-Monat"
            Case AnpassungsartTyp.GleicherAbstandVonJahr
                AnpassungsartTyp2Beschreibung = "gleicher Abstand zum Von-Jahr"
            Case AnpassungsartTyp.ErsterTagDerWoche
                AnpassungsartTyp2Beschreibung = "erster Tag der Woche"
            Case AnpassungsartTyp.ErsterTagDesMonats
                AnpassungsartTyp2Beschreibung = "erster Tag des Monats"
            Case AnpassungsartTyp.ErsterTagDerSaison
                AnpassungsartTyp2Beschreibung = "erster Tag der Saison"
            Case AnpassungsartTyp.ErsterTagDesJahres
                AnpassungsartTyp2Beschreibung = "erster Tag des Jahres"
            Case AnpassungsartTyp.ErsterTagDerVorWoche
                AnpassungsartTyp2Beschreibung = "erster Tag der Vorwoche"
            Case AnpassungsartTyp.ErsterTagDesVorMonats
                AnpassungsartTyp2Beschreibung = "erster Tag des Vormonats"
            Case AnpassungsartTyp.ErsterTagDerVorSaison
                AnpassungsartTyp2Beschreibung = "erster Tag der Vorsaison"
            Case AnpassungsartTyp.ErsterTagDerWocheVorjahr
                AnpassungsartTyp2Beschreibung = "erster Tag der Woche Vorjahr"
            Case AnpassungsartTyp.ErsterTagDesMonatsVorjahr
                AnpassungsartTyp2Beschreibung = "erster Tag des Monats Vorjahr"
            Case AnpassungsartTyp.ErsterTagDerSaisonVorjahr
                AnpassungsartTyp2Beschreibung = "erster Tag der Saison Vorjahr"
            Case AnpassungsartTyp.ErsterTagDesJahresVorjahr
                AnpassungsartTyp2Beschreibung = "erster Tag des Jahres Vorjahr"
            Case AnpassungsartTyp.ErsterTagDerVorWocheVorjahr
                AnpassungsartTyp2Beschreibung = "erster Tag der Vorwoche Vorjahr"
            Case AnpassungsartTyp.ErsterTagDesVorMonatsVorjahr
                AnpassungsartTyp2Beschreibung = "erster Tag des Vormonats Vorjahr"
            Case AnpassungsartTyp.ErsterTagDerVorSaisonVorjahr
                AnpassungsartTyp2Beschreibung = "erster Tag der Vorsaison Vorjahr"
            Case AnpassungsartTyp.LetzterTagDerWoche
                AnpassungsartTyp2Beschreibung = "letzter Tag der Woche"
            Case AnpassungsartTyp.LetzterTagDesMonats
                AnpassungsartTyp2Beschreibung = "letzer Tag des Monats"
            Case AnpassungsartTyp.LetzterTagDerSaison
                AnpassungsartTyp2Beschreibung = "letzter Tag der Saison"
            Case AnpassungsartTyp.LetzterTagDesJahres
                AnpassungsartTyp2Beschreibung = "letzter Tag des Jahres"
            Case AnpassungsartTyp.LetzterTagDerVorWoche
                AnpassungsartTyp2Beschreibung = "letzter Tag der Vorwoche"
            Case AnpassungsartTyp.LetzterTagDesVorMonats
                AnpassungsartTyp2Beschreibung = "letzter Tag des Vormonats"
            Case AnpassungsartTyp.LetzterTagDerVorSaison
                AnpassungsartTyp2Beschreibung = "letzter Tag der Vorsaison"
            Case AnpassungsartTyp.LetzterTagDerWocheVorjahr
                AnpassungsartTyp2Beschreibung = "letzter Tag der Woche Vorjahr"
            Case AnpassungsartTyp.LetzterTagDesMonatsVorjahr
                AnpassungsartTyp2Beschreibung = "letzer Tag des Monats Vorjahr"
            Case AnpassungsartTyp.LetzterTagDerSaisonVorjahr
                AnpassungsartTyp2Beschreibung = "letzter Tag der Saison Vorjahr"
            Case AnpassungsartTyp.LetzterTagDesJahresVorjahr
                AnpassungsartTyp2Beschreibung = "letzter Tag des Jahres Vorjahr"
            Case AnpassungsartTyp.LetzterTagDerVorWocheVorjahr
                AnpassungsartTyp2Beschreibung = "letzter Tag der Vorwoche Vorjahr"
            Case AnpassungsartTyp.LetzterTagDesVorMonatsVorjahr
                AnpassungsartTyp2Beschreibung = "letzter Tag des Vormonats Vorjahr"
            Case AnpassungsartTyp.LetzterTagDerVorSaisonVorjahr
                AnpassungsartTyp2Beschreibung = "letzter Tag der Vorsaison Vorjahr"
            ' This catches every unmatched value, for example (AnpassungsartTyp)99, so
            ' callers always get a string.
            Case Else
                ' Any cast integer outside 0 to 34, such as 35 or -1, ends here.
                AnpassungsartTyp2Beschreibung = "UNBEKANNT"
        End Select


    End Function
    ''' <summary>
    ''' ParameterID, verweist auf Formel-Id, Planparameter, Listenparameter
    ''' </summary>
    Public Property ParameterID() As Long
    ''' <summary>
    ''' Wert des Parameters, kann Datum, Wert, Referenz auf eine Formel ... enthalten
    ''' </summary>
    Public Property Wert() As String
    ''' <summary>
    ''' Art der Anpassung des Parameters, Vortag, gleicher Abstand, ...
    ''' </summary>
    Public Property Anpassungsart() As AnpassungsartTyp


    ''' <summary>
    ''' holt einen Parameter eines Plans
    ''' </summary>
    ''' <param name="PlanID">Plan</param>
    ''' <param name="ParameterID">Parameter</param>
    Public Shared Function HoleParameterVonPlan(ByVal PlanID As Long, ByVal ParameterID As Long) As AuswertungsParameter
        ' A new data-access object is created on every call, so two calls never share one.
        Dim sqlPR As New SQL_AuswertungsParameter(HIS_SQL)
        ' The result is whatever the data-access method returns. Any handling of a plan or
        ' parameter that does not exist is decided there, not here.
        HoleParameterVonPlan = sqlPR.HoleParameterVonPlan(PlanID, ParameterID)
    End Function
    ''' <summary>
    ''' holt alle Parameter eines Plans
    ''' </summary>
    ''' <param name="PlanID">Plan ID</param>
    Public Shared Function HoleAlleParameterVonPlan(ByVal PlanID As Long) As List(Of AuswertungsParameter)
        ' Same pattern as HoleParameterVonPlan: one helper per call, and the list comes straight
        ' from it.
        Dim sqlPR As New SQL_AuswertungsParameter(HIS_SQL)
        ' Whether a plan without parameters yields an empty list or something else is decided by
        ' SQL_AuswertungsParameter.
        HoleAlleParameterVonPlan = sqlPR.HoleAlleParameterVonPlan(PlanID)
    End Function
    ''' <summary>
    ''' speichert einen Parameter zum Plan
    ''' </summary>
    Public Shared Sub SpeichereParameter(ByVal Parameter As AuswertungsParameter, ByVal PlanID As Long)
        ' The plan ID travels separately from the parameter object, since AuswertungsParameter
        ' itself has no field for its plan.
        Dim sqlPR As New SQL_AuswertungsParameter(HIS_SQL)
        ' Whether an existing ParameterID for this plan is updated or added again is decided by
        ' the data-access method.
        sqlPR.SpeichereParameter(Parameter, PlanID)
    End Sub
    ''' <summary>
    ''' Löscht den Parameter
    ''' </summary>
    ''' <param name="AuswertungsPlanID">Plan ID</param>
    Public Shared Sub LoescheParameter(ByVal AuswertungsPlanID As Long, ByVal ParameterID As Long)
        ' The pair of plan ID and parameter ID picks the parameter, so the same ParameterID under
        ' another plan is passed in a separate call.
        Dim sqlPR As New SQL_AuswertungsParameter(HIS_SQL)
        sqlPR.LoescheParameter(AuswertungsPlanID, ParameterID)
    End Sub
    ''' <summary>
    ''' Löscht den Parameter
    ''' </summary>
    ''' <param name="ListenNr">Listennummer</param>
    Public Shared Sub LoescheParameterListenNr(ByVal ListenNr As Long, ByVal ParameterID As Long)
        ' This variant keys the deletion by a list number instead of a plan ID, and forwards both
        ' values unchanged to its own data-access method.
        Dim sqlPR As New SQL_AuswertungsParameter(HIS_SQL)
        sqlPR.LoescheParameterListenNr(ListenNr, ParameterID)
    End Sub


End Class
End Namespace
