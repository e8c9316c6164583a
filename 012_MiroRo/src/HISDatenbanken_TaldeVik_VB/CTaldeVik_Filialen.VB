Option Explicit On

Imports System
Imports TaldeVik
Imports TaldeVik.globale_Funktionen
Imports System.Collections.Generic

Namespace HISDatenbanken_TaldeVik_VB

Public Class CTaldeVik_Filialen
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        MyBase.New("filialen", "filialen")
    End Sub

    Public Function SucheFiliale(ByVal strNummer As String) As Boolean
        If IndexAktiv() <> "filialen" Then
            SetzeIndex("filialen")
        End If
        Return (HISSeek(strNummer) = TaldeVik.DBCode.__r4success)
    End Function

    Public Sub SetzeSortPos()

        GoTop()
        While Not EOF()
            If Not Deleted() Then
                If Me.FeldAnzPos.Trim = "" Then
                    FeldAnzPos = Me.FeldNummer
                End If
            End If
            Skip()
        End While
    End Sub

    Public Function LeseSortierteFilialen(Optional ByVal strErsteFiliale As String = "", Optional ByRef listFilialen As List(Of String) = Nothing) As String()
        Dim arrFilialen As String() = Nothing
        Dim strFilname As String
        Dim i As Short
        SetzeIndex("filpos")
        i = 0
        If strErsteFiliale <> "" Then
            If listFilialen Is Nothing OrElse listFilialen.Contains(strErsteFiliale) Then
                ReDim Preserve arrFilialen(i)
                arrFilialen(i) = strErsteFiliale
                i = 1
            End If
        End If
        GoTop()
        While Not EOF()
            If Not Deleted() Then
                strFilname = Me.FeldNummer
                If strErsteFiliale = "" OrElse (strFilname <> strErsteFiliale AndAlso (listFilialen Is Nothing OrElse listFilialen.Contains(strFilname))) Then
                    ReDim Preserve arrFilialen(i)
                    arrFilialen(i) = strFilname
                    i = i + 1
                End If
            End If
            Skip()
        End While
        Return arrFilialen

    End Function


    Public ReadOnly Property FeldEVNr() As String
        Get
            Return GetStringFeld("ev_nr")
        End Get
    End Property

    Public Property FeldFirma() As String
        Get
            Return GetStringFeld("firma")
        End Get
        Set(ByVal value As String)
            SetStringFeld("firma", value)
        End Set
    End Property

    Public Property FeldEMail() As String
        Get
            Return GetStringFeld("email").Trim
        End Get
        Set(ByVal value As String)
            SetStringFeld("email", value)
        End Set
    End Property


    Public Property FeldAnzPos() As String
        Get
            Return GetStringFeld("anz_pos")
        End Get
        Set(ByVal value As String)
            SetStringFeld("anz_pos", value)
        End Set
    End Property
    '''<summary>
    '''International Location Number
    ''' </summary>
    Public Property FeldILN() As String
        Get
            Return GetStringFeld("ILN")
        End Get
        Set(ByVal value As String)
            SetStringFeld("ILN", value)
        End Set
    End Property


    Public Property FeldTyp() As Integer
        Get
            Return GetIntFeld("typ")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("typ", Value)
        End Set
    End Property

    Public Property FeldIstLager() As String
        Get
            Return GetStringFeld("ist_lager")
        End Get
        Set(ByVal value As String)
            SetStringFeld("ist_lager", value)
        End Set
    End Property

    Public Property FeldNummer() As String
        Get
            Return GetStringFeld("nummer")
        End Get
        Set(ByVal value As String)
            SetStringFeld("nummer", value)
        End Set

    End Property

    Public Property FeldKurz() As String
        Get
            Return GetStringFeld("kurz")
        End Get
        Set(ByVal value As String)
            SetStringFeld("kurz", value)
        End Set
    End Property

    Public Property FeldName1() As String
        Get
            Dim resultString As String = GetStringFeld("name1")

            Return resultString
        End Get
        Set(ByVal value As String)
            SetStringFeld("name1", value)
        End Set
    End Property
    Public Property FeldName2() As String
        Get
            Dim resultString As String = GetStringFeld("name2")

            Return resultString
        End Get
        Set(ByVal value As String)
            SetStringFeld("name2", value)
        End Set
    End Property

    Public Property FeldStrasse() As String
        Get
            Return GetStringFeld("strasse")
        End Get
        Set(ByVal value As String)
            SetStringFeld("strasse", value)
        End Set
    End Property

    Public Property FeldPLZ() As String
        Get
            Return GetStringFeld("plz")
        End Get
        Set(ByVal value As String)
            SetStringFeld("plz", value)
        End Set
    End Property

    Public Property FeldOrt() As String
        Get
            Return GetStringFeld("ort")
        End Get
        Set(ByVal value As String)
            SetStringFeld("ort", value)
        End Set
    End Property

    Public Property FeldLand() As String
        Get
            Return GetStringFeld("land")
        End Get
        Set(ByVal value As String)
            SetStringFeld("land", value)
        End Set
    End Property

    Public Property FeldMonatsUmsatz() As Double
        Get
            Return GetDoubleFeld("m_umsatz")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("m_umsatz", Value)
        End Set
    End Property

    Public Property FeldSaisonUmsatz() As Double
        Get
            Return GetDoubleFeld("s_umsatz")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("s_umsatz", Value)
        End Set
    End Property

    Public Property FeldJahresUmsatz() As Double
        Get
            Return GetDoubleFeld("j_umsatz")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("j_umsatz", Value)
        End Set
    End Property

    Public ReadOnly Property FeldZeitGrenze(ByVal iZeit As Short, ByVal strKommtGeht As String, ByVal strWochentag As String) As String
        Get
            If GibtEsFeld("ZT" & iZeit & strKommtGeht & strWochentag) Then
                Return GetStringFeld("ZT" & iZeit & strKommtGeht & strWochentag)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Property FeldKontoLastschrift() As Integer
        Get
            Return GetIntFeld("kontols")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("kontols", Value)
        End Set
    End Property


    Public Property FeldWaehrung() As String
        Get
            Return GetStringFeld("waehrung")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("waehrung", Value)
        End Set
    End Property

End Class
End Namespace
