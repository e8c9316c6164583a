Imports System
Imports TaldeVik
Imports TaldeVik.globale_Funktionen

Namespace HISDatenbanken_TaldeVik_VB

Public Class CTaldeVik_VerkTemp
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        MyBase.New("verktemp", "verktemp")
    End Sub

    Public Function SucheKasseBelegNrPos(ByVal strKasse As String, ByVal iBelegNr As Integer, _
                                                  ByVal iBelegPos As Integer) As Boolean

        Dim bFound As Boolean = False
        Dim strKey As String = ""

        SetzeIndex("verktemp")
        ' set key, format and make string  
        If strKasse.Trim <> String.Empty Then

            strKey = strKasse

            If iBelegNr > 0 Then
                strKey = strKey & StrZero(iBelegNr, FeldBelegNr.Length)

                If iBelegPos > 0 Then
                    strKey = strKey & StrZero(iBelegPos, FeldBelegPos.Length)
                End If
                bFound = (Me.HISSeek(strKey) = TaldeVik.DBCode.__r4success)
            End If

        End If

        Return bFound

    End Function
    Public Function LoescheKasseBelegNrPos(ByVal strKasse As String, ByVal iBelegNr As Integer, _
                                         ByVal iBelegPos As Integer) As Boolean
        Dim bRC As Boolean = False

        If strKasse <> String.Empty AndAlso iBelegNr > 0 AndAlso iBelegPos > 0 Then

            If SucheKasseBelegNrPos(strKasse, iBelegNr, iBelegPos) Then
                bRC = (SatzLoesch() = TaldeVik.DBCode.__r4success)
            End If
        End If
        Return bRC
    End Function

    Public Function SucheKasseAuswahlNrPos(ByVal strKasse As String, ByVal strAuswahlNr As String, _
                                                 ByVal strAuswahlPos As String) As Boolean

        Dim bFound As Boolean = False
        Dim strKey As String = ""

        SetzeIndex("verktemp")
        ' set key, format and make string  
        If strKasse.Trim <> String.Empty Then

            strKey = strKasse & New String(" "c, FeldBelegNr.Length) & New String(" "c, FeldBelegPos.Length)


            If strAuswahlNr <> String.Empty Then

                strKey = strKey & strAuswahlNr

                If strAuswahlPos <> String.Empty Then
                    strKey = strKey & strAuswahlPos
                End If
                bFound = (Me.HISSeek(strKey) = TaldeVik.DBCode.__r4success)
            End If

        End If

        Return bFound

    End Function

    Public Function LoescheKasseAuswahlNrPos(ByVal strKasse As String, ByVal strAuswahlNr As String, _
                                       ByVal strAuswahlPos As String) As Boolean
        Dim bRC As Boolean = False


        If strKasse <> String.Empty AndAlso strAuswahlNr <> String.Empty AndAlso strAuswahlPos <> String.Empty Then

            If SucheKasseAuswahlNrPos(strKasse, strAuswahlNr, strAuswahlPos) Then
                bRC = (SatzLoesch() = TaldeVik.DBCode.__r4success)
            End If
        End If
        Return bRC
    End Function

    Public Sub LoescheKasseBelegNrBis(ByVal strKasse As String, _
                                       ByVal iBelegNrBis As Integer, _
                                       ByVal bPack As Boolean, _
                                       ByVal bLiveStockUpdate As Boolean)

        Dim sIndex As String

        Dim iArt As Integer = 0

        Dim sIArtNr As String = ""
        Dim sFiliale As String = ""
        Dim iSize As Integer = 0

        Dim bLiveStockUpdateVkArt As Boolean = False

        sIndex = Me.IndexAktiv()
        SetzeIndex("")

        'läuft bei iArt != 1 und/oder != 7 noch immer etwas schief, wegen des index-Problems!!!
        '-------------------------------------
        '05.09.2012
        '-------------------------------------
        'Problem: bei umfangreichen Lösch-Aktionen (wie hier in dieser Routine - löschen bis zur letzten Belegnummer) 
        '         wird die Datei unbrauchbar, obwohl auch änderungen/löschungen mittels SETZEINDEX() gemanaged werden.
        '-------------------------------------
        'Lösung:  nur gibt es keine!
        '         Wir löschen jetzt aber in einem 'manuell' erzeugten index und nicht vorhandenen KEY :UND, was aktuell das Problem behebt!!!
        '-------------------------------------
        If strKasse.Trim <> String.Empty AndAlso iBelegNrBis > 0 Then

            Me.GoTop()
            While Not EOF()

                If Me.FeldKasse = strKasse AndAlso _
                  Me.FeldBelegNr.Trim <> String.Empty AndAlso _
                  Me.FeldBelegNrInt <= iBelegNrBis Then

                    If bLiveStockUpdate Then
                        iArt = Me.FeldArt
                        Select Case iArt
                            Case 1, 7
                                bLiveStockUpdateVkArt = True
                            Case 20
                                bLiveStockUpdateVkArt = True
                            Case Else
                                bLiveStockUpdateVkArt = False
                        End Select
                        If bLiveStockUpdateVkArt Then
                            sIArtNr = Me.FeldIArtNr
                            sFiliale = Me.FeldFiliale
                            iSize = HISValInt(Me.FeldGroesse)
                        End If
                    End If

                    Me.SatzLoesch()

                    If bLiveStockUpdate Then
                        If bLiveStockUpdateVkArt Then
                            Me.Flush()
                            CTaldeVik_Datenbank.startLiveStock(sIArtNr, sFiliale, iSize, True, "CTaldeVik_VerkTemp / LoescheKasseBelegNrBis")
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
    Public Sub LoescheKasseAuswahlNrBis(ByVal strKasse As String, _
                                       ByVal strAuswahlNr As String, _
                                       ByVal bPack As Boolean, _
                                       ByVal bLiveStockUpdate As Boolean)

        Dim sIndex As String
        Dim sIArtNr As String = ""
        Dim sFiliale As String = ""
        Dim iSize As Integer = 0

        Dim bLiveStockUpdateVkArt As Boolean = False

        sIndex = Me.IndexAktiv()
        SetzeIndex("")

        If strKasse.Trim <> String.Empty AndAlso strAuswahlNr <> String.Empty Then

            Me.GoTop()
            While Not EOF()

                If Me.FeldKasse = strKasse AndAlso _
                  Me.FeldBelegNr.Trim = String.Empty AndAlso _
                  Me.FeldAuswahlNr <= strAuswahlNr Then
                    If bLiveStockUpdate Then

                        bLiveStockUpdateVkArt = (Me.FeldArt = 1)

                        If bLiveStockUpdateVkArt Then
                            sIArtNr = Me.FeldIArtNr
                            sFiliale = Me.FeldFiliale
                            iSize = HISValInt(Me.FeldGroesse)
                        End If
                    End If

                    Me.SatzLoesch()

                    If bLiveStockUpdate Then
                        If bLiveStockUpdateVkArt Then
                            Me.Flush()
                            CTaldeVik_Datenbank.startLiveStock(sIArtNr, sFiliale, iSize, True, "CTaldeVik_VerkTemp / LoescheKasseAuswahlNrBis")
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
    Public Property FeldBelegNr() As String
        Get
            Return GetStringFeld("belegnr")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("belegnr", Value)
        End Set
    End Property
    Public Property FeldBelegNrInt() As Integer
        Get
            Return HISValInt(GetStringFeld("belegnr"))
        End Get
        Set(ByVal Value As Integer)
            SetStringFeld("belegnr", StrZero(Value, GetStringFeld("belegnr").Length))
        End Set
    End Property
    Public Property FeldBelegPos() As String
        Get
            Return GetStringFeld("pos")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("pos", Value)
        End Set
    End Property
    Public Property FeldBelegPosInt() As Integer
        Get
            Return HISValInt(GetStringFeld("pos"))
        End Get
        Set(ByVal Value As Integer)
            SetStringFeld("pos", StrZero(Value, GetStringFeld("pos").Length))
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
    Public Property FeldArt() As Integer
        Get
            Return GetIntFeld("art")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("art", Value)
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
    Public Property FeldPreis() As Double
        Get
            Return GetDoubleFeld("preis")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("preis", Value)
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
    Public Property FeldWaehrung() As String
        Get
            Return GetStringFeld("waehrung")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("waehrung", Value)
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
    Public Property FeldKundenNr() As String
        Get
            Return GetStringFeld("KUND_NR")
        End Get
        Set(ByVal value As String)
            SetStringFeld("KUND_NR", value)
        End Set
    End Property

    Public Property FeldRedGrundPos() As Integer
        Get
            Return GetIntFeld("REDGRUND_P")
        End Get
        Set(ByVal value As Integer)
            SetIntFeld("REDGRUND_P", value)
        End Set
    End Property
    Public Property FeldRedGrundVorgang() As Integer
        Get
            Return GetIntFeld("REDGRUND_V")
        End Get
        Set(ByVal value As Integer)
            SetIntFeld("REDGRUND_V", value)
        End Set
    End Property

    Public Property FeldAuswahlNr() As String
        Get
            Return GetStringFeld("AUSWAHLNR")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("AUSWAHLNR", Value)
        End Set
    End Property

    Public Property FeldAuswahlPos() As String
        Get
            Return GetStringFeld("AUSWAHLPOS")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("AUSWAHLPOS", Value)
        End Set
    End Property


End Class 'CTaldeVik_VerkTemp

End Namespace
