' Loads and saves seasons through SQL_Saisons, building a new instance for each call, and does
' season arithmetic by stepping from one season to the next. A step finds the season that contains
' the day after the current season's BisDatum, using HoleSaisonZuDatum. Both the difference and
' the addition depend on that chain linking the seasons end to start.
Option Strict Off
Namespace LANVONO
<System.CLSCompliant(False)>
Public Class Saison

    Public Enum SaisonTyp
        Undefiniert = 0
        FruehjahrSommer = 1
        HerbstWinter = 2
        Fruehjahr = 3
        Sommer = 4
        Herbst = 5
        Winter = 6
        Ganzjaehrig = 99
    End Enum

    Public Property SaisonNr As Int32
    Public Property Bezeichnung As String
    Public Property VonDatum As DateTime
    Public Property BisDatum As DateTime
    Public Property NeuwareVonDatum As DateTime
    Public Property NeuwareBisDatum As DateTime
    Public Property Typ As SaisonTyp

    Public Sub New()

    End Sub

    Public Shared Function HoleAlleSaisons(Optional ByVal SpracheID As Int32 = 1) As List(Of Saison)

        Dim Sai As New SQL_Saisons(HIS_SQL)

        Return Sai.HoleAlleSaisons(SpracheID)

    End Function

    Public Shared Function HoleSaison(ByVal SaisonNr As Int32, Optional ByVal SpracheID As Int32 = 1) As Saison

        Dim Sai As New SQL_Saisons(HIS_SQL)

        Return Sai.HoleSaison(SaisonNr, SpracheID)

    End Function
    Public Shared Function HoleSaisonZuDatum(ByVal Datum As DateTime, Optional ByVal SpracheID As Int32 = 1) As Saison

        Dim Sai As New SQL_Saisons(HIS_SQL)

        Return Sai.HoleSaisonZuDatum(Datum, SpracheID)

    End Function

    ''' <summary>
    ''' Stores the season with a fixed 1 as the second argument.
    ''' </summary>
    Public Shared Sub SpeichereSaison(ByVal Saison As Saison)

        Dim Sai As New SQL_Saisons(HIS_SQL)

        Sai.SpeichereSaison(Saison, 1)

    End Sub

    ''' <summary>
    ''' The HIS_SQL parameter shadows the name used by the other methods, so this deletes through
    ''' the connection passed in.
    ''' </summary>
    Public Shared Sub LoescheAlleSaisons(ByRef HIS_SQL As HISSQL)

        Dim Sai As New SQL_Saisons(HIS_SQL)

        Sai.LoescheAlleSaisons()

    End Sub

    ''' <summary>
    ''' Counts steps forward from Saison1 until it reaches a season that starts on Saison2's
    ''' VonDatum. For example, with Saison2 two seasons after Saison1 the loop runs twice and
    ''' returns 2, and equal numbers return 0.
    ''' </summary>
    Public Shared Function BerechneDifferenz(ByVal Saison1 As Int32, ByVal Saison2 As Int32) As Int32

        Dim StartSaison As Saison = HoleSaison(Saison2, 1)
        Dim Saison As Saison = HoleSaison(Saison1, 1)

        Dim Ergebnis As Int32 = 0
        Dim Datum As DateTime = Saison.VonDatum

        While Datum <> StartSaison.VonDatum

            Ergebnis = Ergebnis + 1
            Datum = Saison.BisDatum.AddDays(1)
            Saison = HoleSaisonZuDatum(Datum, 1)

        End While

        Return Ergebnis

    End Function


    ''' <summary>
    ''' Steps forward AnzahlSaisons times, with one database query per step; 0 returns the starting
    ''' season itself.
    ''' </summary>
    Public Shared Function AddiereZuSaison(ByVal Saison As Int32, ByVal AnzahlSaisons As Int32) As Saison

        Dim StartSaison As Saison = HoleSaison(Saison, 1)

        Dim SaisonCount As Int32 = 0
        While SaisonCount <> AnzahlSaisons

            SaisonCount = SaisonCount + 1
            StartSaison = HoleSaisonZuDatum(StartSaison.BisDatum.AddDays(1), 1)

        End While


        Return StartSaison

    End Function

End Class
End Namespace
