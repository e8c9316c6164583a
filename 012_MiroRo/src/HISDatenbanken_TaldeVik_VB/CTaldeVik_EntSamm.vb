' Wraps the ent_samm table: one typed property per column, plus a range check by Kasse and Beleg
' number. SucheKasseBelegNrVonBis builds a key from the Kasse and the lower number at width
' m_iLenBelegNr, runs SucheSoft on the shared base cursor, and then inspects the row it lands on.
' The Feld properties afterwards describe that row whether or not the check passed. Amount and VAT
' columns are Doubles, while the two flag columns are Booleans stored in different ways.
Imports MiroRo.globale_Funktionen

Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_EntSamm
        Inherits CTaldeVik_Datenbank
        Public Sub New()
            MyBase.New("ent_samm", "ent_samm")
        End Sub
        ''' <summary>
        ''' The key is strKasse followed by StrZero(iBelegNrVon, 6). Because the check accepts a
        ''' landed row that is not an exact key match, three conditions are tested: the cursor is
        ''' not at EOF, c_kasse equals strKasse, and nummer lies within iBelegNrVon..iBelegNrBis
        ''' inclusive. AndAlso tests EOF first, so no field is read past the end. Example: for Kasse
        ''' "K1" with range 100 to 120, a landed row K1/105 gives True, while K1/121 or K2/5 gives
        ''' False. If iBelegNrVon is greater than iBelegNrBis, no row can pass.
        ''' </summary>
        Public Function SucheKasseBelegNrVonBis(ByVal strKasse As String, ByVal iBelegNrVon As Integer, ByVal iBelegNrBis As Integer) As Boolean
            SucheSoft(strKasse & StrZero(iBelegNrVon, m_iLenBelegNr))
            Return Not EOF() AndAlso FeldCKasse = strKasse AndAlso FeldNummer >= iBelegNrVon AndAlso FeldNummer <= iBelegNrBis
        End Function

        Public Property FeldCKasse() As String
            Get
                Return GetStringFeld("c_kasse")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("c_kasse", Value)
            End Set
        End Property
        Public Property FeldNummer() As Integer
            Get
                Return GetIntFeld("nummer")
            End Get
            Set(ByVal Value As Integer)
                SetIntFeld("nummer", Value)
            End Set
        End Property
        Public Property FeldArt() As Integer
            Get
                Return GetIntFeld("art")
            End Get
            Set(ByVal Value As Integer)
                SetIntFeld("art", Value)
            End Set
        End Property
        Public Property FeldText() As String
            Get
                Return GetStringFeld("text")
            End Get
            Set(ByVal value As String)
                SetStringFeld("text", value)
            End Set
        End Property
        Public Property FeldBetrag() As Double
            Get
                Return GetDoubleFeld("betrag")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("betrag", Value)
            End Set
        End Property
        ''' <summary>
        ''' The currency is read from and written to the column inwaehrung.
        ''' </summary>
        Public Property FeldWaehrung() As String
            Get
                Return GetStringFeld("inwaehrung")
            End Get
            Set(ByVal value As String)
                SetStringFeld("inwaehrung", value)
            End Set
        End Property
        ''' <summary>
        ''' Boolean column accessed through GetBoolFeld, unlike difftagbeg below, which is kept as
        ''' text.
        ''' </summary>
        Public Property FeldStorniert() As Boolean
            Get
                Return GetBoolFeld("storniert")
            End Get
            Set(ByVal value As Boolean)
                SetBoolFeld("storniert", value)
            End Set
        End Property
        Public Property FeldBetragAlt() As Double
            Get
                Return GetDoubleFeld("betrag_alt")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("betrag_alt", Value)
            End Set
        End Property
        Public Property FeldBetragNeu() As Double
            Get
                Return GetDoubleFeld("betrag_neu")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("betrag_neu", Value)
            End Set
        End Property
        ''' <summary>
        ''' The refund amounts map to the upper-case columns MWST1..MWST3, MWSTALT1..MWSTALT3 and
        ''' MWSTNEU0, all as Doubles.
        ''' </summary>
        Public Property FeldMwStRueckerstattung_MwSt1() As Double
            Get
                Return GetDoubleFeld("MWST1")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("MWST1", Value)
            End Set
        End Property
        Public Property FeldMwStRueckerstattung_MwSt2() As Double
            Get
                Return GetDoubleFeld("MWST2")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("MWST2", Value)
            End Set
        End Property
        Public Property FeldMwStRueckerstattung_MwSt3() As Double
            Get
                Return GetDoubleFeld("MWST3")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("MWST3", Value)
            End Set
        End Property
        Public Property FeldMwStRueckerstattung_MwStAlt1() As Double
            Get
                Return GetDoubleFeld("MWSTALT1")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("MWSTALT1", Value)
            End Set
        End Property
        Public Property FeldMwStRueckerstattung_MwStAlt2() As Double
            Get
                Return GetDoubleFeld("MWSTALT2")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("MWSTALT2", Value)
            End Set
        End Property
        Public Property FeldMwStRueckerstattung_MwStAlt3() As Double
            Get
                Return GetDoubleFeld("MWSTALT3")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("MWSTALT3", Value)
            End Set
        End Property
        Public Property FeldMwStRueckerstattung_MwStNeu0() As Double
            Get
                Return GetDoubleFeld("MWSTNEU0")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("MWSTNEU0", Value)
            End Set
        End Property
        ''' <summary>
        ''' Copes with tables that lack the difftagbeg column: reading then yields False and writing
        ''' is silently skipped. Where the column exists, True is stored as "1" and False as an
        ''' empty string. Any stored text other than "1" reads as False.
        ''' </summary>
        Public Property FeldIstDifferenzTagesbeginn() As Boolean
            Get
                If (GibtEsFeld("difftagbeg")) Then
                    Return (GetStringFeld("difftagbeg") = "1")
                Else
                    Return False
                End If
            End Get
            Set(ByVal value As Boolean)
                If (GibtEsFeld("difftagbeg")) Then
                    If (value) Then
                        SetStringFeld("difftagbeg", "1")
                    Else
                        SetStringFeld("difftagbeg", "")
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Width of the Beleg number part of the search key. It is fixed at 6 and never taken from
        ''' the file, unlike the widths in CTaldeVik_FiBuKontenArtikelarten.
        ''' </summary>
        Private m_iLenBelegNr As Integer = 6
    End Class
End Namespace
