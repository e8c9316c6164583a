
' Wraps the fedas table of group codes organised in four levels, held in the kat, erleb, whg and
' wargrp columns, each with its own text column. SucheWarengruppe reports whether a code exists,
' and HolFEDText builds a readable path by looking up ever longer prefixes of a code and joining
' the found texts with " * ". HolFEDText reads each level's text right after its Suche call, so it
' relies on Suche leaving the matched row in place, and callers should not assume which row is
' current once it returns.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_FEDAS
        Inherits CTaldeVik_Datenbank

        '//#################################################################################
        '// Konstruktor
        '//#################################################################################

        Public Sub New()
            MyBase.New("fedas", "fedas")
        End Sub

        '//#################################################################################
        '// Methoden
        '//#################################################################################

        '//----------------------------------------------------------------------------------
        '// Sucht die eingegebene Warengruppe
        '//----------------------------------------------------------------------------------
        Public Function SucheWarengruppe(strFedas As String) As Boolean
            ' True only for __r4success; every other result code yields False, so False does not
            ' tell a missing code from any other outcome.
            Return HISSeek(strFedas) = TaldeVik.DBCode.__r4success
        End Function

        '//----------------------------------------------------------------------------------
        '// Liefert zur eingegebenen Warengruppe den kompletten Text zurück
        '//----------------------------------------------------------------------------------
        Public Function HolFEDText(strFedas As String) As String
            Dim strKat As String = ""
            Dim strErleb As String = ""
            Dim strWhg As String = ""
            Dim strWargrp As String = ""
            Dim strText As String = ""

            ' Levels are looked up by prefix length: 1 character for kat, 3 for erleb, 5 for whg
            ' and exactly 6 for the full code. For "123456" the searches are "1", "123", "12345"
            ' and "123456"; for "1234" only "1" and "123" are tried. A failed search stops the
            ' descent, so deeper levels stay empty. A Nothing argument throws on .Length, and an
            ' empty string returns "".
            If strFedas.Length >= 1 Then
                If Suche(eigene_Extensions.Left(strFedas, 1)) Then
                    ' Only the kat text is trimmed at read time; the other level texts are trimmed
                    ' later, when the result is assembled.
                    strKat = Microsoft.VisualBasic.Trim(FeldKatText)

                    If strFedas.Length >= 3 Then
                        ' The erleb text is kept untrimmed here, and the search goes on to five
                        ' characters only if this three-character one succeeds.
                        If Suche(eigene_Extensions.Left(strFedas, 3)) Then
                            strErleb = FeldErlebText
                            If strFedas.Length >= 5 Then
                                If Suche(eigene_Extensions.Left(strFedas, 5)) Then
                                    strWhg = FeldWHGText

                                    ' The last level needs exactly six characters; a longer input
                                    ' such as "1234567" stops after the five-character search and
                                    ' never sets the wargrp text.
                                    If strFedas.Length = 6 Then
                                        If Suche(strFedas) Then strWargrp = FeldWargrpText
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If
            End If

            strText = strKat.Trim()
            ' A separator is added for a level only when that level or any deeper one has text, so
            ' trailing empty levels are dropped while an empty middle level keeps its place: kat
            ' A, empty erleb and whg B give "A *  * B", and kat A alone gives "A".
            If strErleb.Trim & strWhg.Trim & strWargrp.Trim <> String.Empty Then
                strText = strText & " * " & strErleb.Trim

                If strWhg.Trim & strWargrp.Trim <> String.Empty Then
                    strText = strText & " * " & strWhg.Trim

                    If strWargrp.Trim <> String.Empty Then
                        strText = strText & " * " & strWargrp.Trim
                    End If
                End If
            End If

            Return strText
        End Function

        '//#################################################################################
        '// Properties
        '//#################################################################################

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: FEDAS-Number Komplett formatiert
        '//----------------------------------------------------------------------------------
        Public ReadOnly Property FeldFedasNrKomplett() As String
            Get
                ' Joins the four code columns untrimmed and without separators, so the result
                ' depends on the stored width of each column.
                Return GetStringFeld("kat") & GetStringFeld("erleb") & GetStringFeld("whg") & GetStringFeld("wargrp")
            End Get
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: FEDAS-Text Komplett formatiert
        '//----------------------------------------------------------------------------------
        Public ReadOnly Property FeldFedasTextKomplett() As String
            Get
                ' Unlike HolFEDText this always emits all three separators and trims each part, so
                ' a row with only a kat text yields that text followed by " *  *  * ".
                Return GetStringFeldTrim("kattext") & " * " & GetStringFeldTrim("erlebtext") & " * " & _
                   GetStringFeldTrim("whgtext") & " * " & GetStringFeldTrim("wargrptext")
            End Get
        End Property


        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Kategorie
        '//----------------------------------------------------------------------------------
        Public Property FeldKat() As String
            Get
                ' Code columns and their text columns are separate; setting FeldKat does not
                ' update kattext, so both must be written to keep a row consistent.
                Return GetStringFeld("kat")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("kat", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Text zur Kategorie
        '//----------------------------------------------------------------------------------
        Public Property FeldKatText() As String
            Get
                Return GetStringFeld("kattext")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("kattext", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Erlebniswelt
        '//----------------------------------------------------------------------------------
        Public Property FeldErleb() As String
            Get
                Return GetStringFeld("erleb")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("erleb", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Erlebniswelt-Text
        '//----------------------------------------------------------------------------------
        Public Property FeldErlebText() As String
            Get
                Return GetStringFeld("erlebtext")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("erlebtext", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Warenhaupgruppe
        '//----------------------------------------------------------------------------------
        Public Property FeldWHG() As String
            Get
                Return GetStringFeld("whg")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("whg", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Warenhaupgruppen-Text
        '//----------------------------------------------------------------------------------
        Public Property FeldWHGText() As String
            Get
                Return GetStringFeld("whgtext")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("whgtext", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Warengruppe
        '//----------------------------------------------------------------------------------
        Public Property FeldWargrp() As String
            Get
                Return GetStringFeld("wargrp")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("wargrp", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Warengruppen-Text
        '//----------------------------------------------------------------------------------
        Public Property FeldWargrpText() As String
            Get
                Return GetStringFeld("wargrptext")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("wargrptext", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Beschreibung
        '//----------------------------------------------------------------------------------
        Public Property FeldBeschreibung() As String
            Get
                ' beschreib is read and written untrimmed and is used neither by HolFEDText nor by
                ' the Komplett properties.
                Return GetStringFeld("beschreib")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("beschreib", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaften: erfasst und geändert
        '//----------------------------------------------------------------------------------
        Public Property FeldErfDat() As String
            Get
                ' The capture and change stamps are plain strings. This class never fills them
                ' itself, unlike CTaldeVik_LAuftrag.AendFelderSetzen.
                Return GetStringFeld("erfdat")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("erfdat", Value)
            End Set
        End Property

        Public Property FeldErfZeit() As String
            Get
                Return GetStringFeld("erfzeit")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("erfzeit", Value)
            End Set
        End Property

        Public Property FeldAendDat() As String
            Get
                Return GetStringFeld("aenddat")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("aenddat", Value)
            End Set
        End Property

        Public Property FeldAendZeit() As String
            Get
                Return GetStringFeld("aendzeit")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("aendzeit", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Inaktiv
        '//----------------------------------------------------------------------------------

        Public Property FeldInaktiv() As Boolean
            Get
                ' inaktiv is only stored; SucheWarengruppe and HolFEDText do not check it, so
                ' inactive rows are still found and their texts still used.
                Return GetBoolFeld("inaktiv")
            End Get

            Set(ByVal Value As Boolean)
                SetBoolFeld("inaktiv", Value)
            End Set
        End Property

    End Class
End Namespace
