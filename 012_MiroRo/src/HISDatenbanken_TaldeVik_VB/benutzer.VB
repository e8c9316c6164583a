Imports System
Imports System.Collections.Generic
Imports TaldeVik
Imports TaldeVik.globale_Funktionen

Namespace HISDatenbanken_TaldeVik_VB

Public Class CTaldeVik_Benutzer
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        MyBase.New("benutzer", "")
    End Sub

    Public Class BenutzerListenItem
        Private _Nummer As Integer
        Private _Name As String
        Private _Mandant As Integer
        Public Property Nummer() As Integer
            Get
                Return _Nummer
            End Get
            Set(ByVal value As Integer)
                _Nummer = value
            End Set
        End Property
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property
        Public Property Mandant() As Integer
            Get
                Return _Mandant
            End Get
            Set(ByVal value As Integer)
                _Mandant = value
            End Set
        End Property


        Public Sub New(ByVal strMandant As Integer, ByVal iNummer As Integer, ByVal strName As String)
            _Mandant = strMandant
            _Nummer = iNummer
            _Name = strName.Trim
        End Sub
    End Class

    Public Function getBenutzerListe() As List(Of BenutzerListenItem)

        Dim result As New List(Of BenutzerListenItem)

        Try

            GoTop()
            While Not EOF()
                If Not Deleted() Then
                    result.Add(New BenutzerListenItem(getMandant(), getBenutzerNummer, Me.FeldName))
                End If
                Skip()
            End While

        Catch ex As Exception
            result = Nothing
        End Try

        Return result


    End Function

    Public Function SucheBenutzer(ByVal iNummer As Integer) As Boolean
        Dim bFound As Boolean = False

        GoTop()
        While Not EOF()
            If HISValInt(FeldBenutzNr) = iNummer Then
                bFound = True
                Exit While
            End If
            Skip()
        End While

        Return bFound
    End Function
    Public Function SucheBenutzer(ByVal strNummer As String) As String
        Dim strName As String = "UNBEKANNT"
        Dim iNummer As Integer = HISValShort(strNummer)

        If HISValShort(strNummer) > 0 Then
            GoTop()
            While Not EOF()
                If HISValInt(FeldBenutzNr) = iNummer Then
                    strName = Me.FeldName.Trim
                    Exit While
                End If
                Skip()
            End While
        Else
            strName = "Syvono Informatik"
        End If

        Return strName
    End Function

    Private ReadOnly Property getBenutzerNummer() As Integer
        Get
            Return Convert.ToInt32(GetStringFeld("benutznr"))
        End Get
    End Property

    Public ReadOnly Property FeldBenutzNr() As String
        Get
            Return GetStringFeld("benutznr")
        End Get
    End Property

    Public Property FeldSprache() As Integer
        Get
            Return HISValInt(GetStringFeld("sprache"))
        End Get
        Set(ByVal value As Integer)
            SetStringFeld("sprache", StrZero(value, 2))
        End Set
    End Property
    Public Property FeldPasswort() As String
        Get
            Return GetStringFeld("passwort")
        End Get
        Set(ByVal value As String)
            SetStringFeld("passwort", value)
        End Set
    End Property
    Public Property FeldPersonalNr() As String
        Get
            Return GetStringFeld("persnr")
        End Get
        Set(ByVal value As String)
            SetStringFeld("persnr", value)
        End Set
    End Property
    Public ReadOnly Property FeldName() As String
        Get
            Return GetStringFeld("name")
        End Get
    End Property

    Public Function getMandant() As Integer
        Try
            If GibtEsFeld("mandant") Then
                Return Convert.ToInt32(GetStringFeld("mandant"))
            Else
                Return 0
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Property FeldMandant() As String
        Get
            Return GetStringFeld("mandant")
        End Get
        Set(ByVal value As String)
            SetStringFeld("mandant", value)
        End Set
    End Property


End Class


Public Class CTaldeVik_BenutzerZusatzmandanten
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        MyBase.New("benumand", "benumand")
    End Sub

    Public Property FeldBenutzNr() As String
        Get
            Return GetStringFeld("benutzer")
        End Get
        Set(ByVal value As String)
            SetStringFeld("benutzer", value)
        End Set
    End Property
    Public Property FeldMandant() As String
        Get
            Return GetStringFeld("mandant")
        End Get
        Set(ByVal value As String)
            SetStringFeld("mandant", value)
        End Set
    End Property


End Class



End Namespace
