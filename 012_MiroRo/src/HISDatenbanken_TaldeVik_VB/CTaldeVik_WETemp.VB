Imports System
Imports TaldeVik
Imports TaldeVik.globale_Funktionen

Namespace HISDatenbanken_TaldeVik_VB

Public Class CTaldeVik_WETemp
    Inherits CTaldeVik_Datenbank
    Public Sub New()
        MyBase.New("we_temp", "we_temp")
    End Sub

    Public Function SucheKasseWENummer(ByVal strKasse As String, ByVal iWENummer As Integer) As Boolean

        Dim bFound As Boolean = False
        Dim strKey As String = ""

        SetzeIndex("we_temp")
        ' set key, format and make string  
        If strKasse.Trim <> String.Empty Then

            strKey = strKasse

            If iWENummer > 0 Then
                strKey = strKey & StrZero(iWENummer, FeldWENummer.Length)
                bFound = (Me.HISSeek(strKey) = TaldeVik.DBCode.__r4success)
            End If

        End If

        Return bFound

    End Function
    Public Function LoescheKasseWENummer(ByVal strKasse As String, ByVal iWENummer As Integer) As Boolean
        Dim bRC As Boolean = False

        If strKasse <> String.Empty AndAlso iWENummer > 0 Then

            If SucheKasseWENummer(strKasse, iWENummer) Then
                bRC = (SatzLoesch() = TaldeVik.DBCode.__r4success)
            End If
        End If
        Return bRC
    End Function

    Public Sub LoescheKasseWENummerBis(ByVal strKasse As String, _
                                       ByVal iWENummerBis As Integer, _
                                       ByVal bPack As Boolean, _
                                       ByVal bLiveStockUpdate As Boolean)

        Dim sIndex As String

        Dim sIArtNr As String = ""
        Dim sFiliale As String = ""
        Dim iSize As Integer = 0

        sIndex = Me.IndexAktiv()
        SetzeIndex("")

        '-------------------------------------
        '05.09.2012
        '-------------------------------------
        'Problem: bei umfangreichen Lösch-Aktionen (wie hier in dieser Routine - löschen bis zur letzten Wenummer) 
        '         wird die Datei unbrauchbar, obwohl auch änderungen/löschungen mittels SETZEINDEX() gemanaged werden.
        '-------------------------------------
        'Lösung:  nur gibt es keine!
        '         Wir löschen jetzt aber in einem 'manuell' erzeugten index und nicht vorhandenen KEY :UND, was aktuell das Problem behebt!!!
        '-------------------------------------
        If strKasse.Trim <> String.Empty AndAlso iWENummerBis > 0 Then

            Me.GoTop()
            While Not EOF()

                If Me.FeldKasse = strKasse AndAlso _
                  Me.FeldWENummerInt <= iWENummerBis Then

                    If Not EOF() Then
                        If bLiveStockUpdate Then
                            sIArtNr = Me.FeldIArtNr
                            sFiliale = Me.FeldFiliale
                            iSize = HISValInt(Me.FeldGroesse)
                        End If

                        Me.SatzLoesch()

                        If bLiveStockUpdate Then
                            Me.Flush()
                            CTaldeVik_Datenbank.startLiveStock(sIArtNr, sFiliale, iSize, True, "CTaldeVik_WETemp / LoescheKasseWENummerBis")
                        End If
                    End If

                End If
                Me.Skip()

            End While

        End If

        If bPack Then
            Me.pack()
        End If
        SetzeIndex(sIndex)
    End Sub

    Public Property FeldKasse() As String
        Get
            Return GetStringFeld("kasse")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("kasse", Value)
        End Set
    End Property
    Public Property FeldFiliale() As String
        Get
            Return GetStringFeld("filiale")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("filiale", Value)
        End Set
    End Property
    Public Property FeldWENummer() As String
        Get
            Return GetStringFeld("we_nummer")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("we_nummer", Value)
        End Set
    End Property
    Public Property FeldWENummerInt() As Integer
        Get
            Return HISValInt(GetStringFeld("we_nummer"))
        End Get
        Set(ByVal Value As Integer)
            SetStringFeld("we_nummer", StrZero(Value, GetStringFeld("we_nummer").Length))
        End Set
    End Property
    Public Property FeldIArtNr() As String
        Get
            Return GetStringFeld("iartnr")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("iartnr", Value)
        End Set
    End Property
    Public Property FeldGroesse() As String
        Get
            Return GetStringFeld("groesse")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("groesse", Value)
        End Set
    End Property
    Public Property FeldStorniert() As Boolean
        Get
            Return GetBoolFeld("storniert")
        End Get
        Set(ByVal Value As Boolean)
            SetBoolFeld("storniert", Value)
        End Set
    End Property
    Public Property FeldDatum() As Date
        Get
            Return GetDateFeld("datum")
        End Get
        Set(ByVal Value As Date)
            SetDateFeld("datum", Value)
        End Set
    End Property
    Public Property FeldZeit() As String
        Get
            Return GetStringFeld("zeit")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("zeit", Value)
        End Set
    End Property
    Public Property FeldPersNr() As Integer
        Get
            Return GetIntFeld("persnr")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("persnr", Value)
        End Set
    End Property
    Public Property FeldMenge() As Integer
        Get
            Return GetIntFeld("menge")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("menge", Value)
        End Set
    End Property
    Public Property FeldImportDatum() As String
        Get
            Return GetStringFeld("imp_datum")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("imp_datum", Value)
        End Set
    End Property
    Public Property FeldImportZeit() As String
        Get
            Return GetStringFeld("imp_zeit")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("imp_zeit", Value)
        End Set
    End Property

End Class 'CTaldeVik_WETemp

End Namespace
