' Maps the groessen table, whose rows hold columns named gr, gg, ggd and ggu followed by a
' position number. HoleGroesse, HoleGroesseDruck and HoleGroesseHalb range-check the group number,
' hand it to SucheGGang and then read one numbered column, showing a message box and returning ""
' when the number is out of range. SucheIndexZuGroesse works the other way, scanning the gr
' columns for a given size text. The default property returns a compressed form of a gr value
' rather than the raw text.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_Groessen
        Inherits CTaldeVik_Datenbank

        '//#################################################################################
        '// Konstruktor
        '//#################################################################################

        Public Sub New()
            MyBase.New("groessen", "groessen")
        End Sub

        '//#################################################################################
        '// Methoden
        '//#################################################################################

        '//----------------------------------------------------------------------------------
        '// Suche Kriterium
        '//----------------------------------------------------------------------------------
        Public Sub SucheGGang(iGGang As Integer)
            ' No range check here; the Hole functions below check the number before calling this.
            Go(iGGang)
        End Sub


        '//----------------------------------------------------------------------------------
        '// Gibt die zugehörige Größennummer zurück
        '//----------------------------------------------------------------------------------
        Public Function HoleGroesse(iGGang As Short, iGroePos As Short) As String
            Dim strReturn As String = ""

            ' Accepts 1 to 999 only: 0, negative numbers and 1000 or more show the message and
            ' return "". iGroePos is not checked, so a position with no gr column is passed on
            ' unchanged.
            If iGGang > 0 AndAlso iGGang < 1000 Then
                SucheGGang(iGGang)
                strReturn = FeldGr(iGroePos)
            Else
                ' A modal message box is shown from this data class, so a call with a bad number
                ' blocks until the user closes it, and the class depends on Windows Forms.
                System.Windows.Forms.MessageBox.Show("Falscher Größengang : " & iGGang)
            End If
            Return strReturn
        End Function

        '//----------------------------------------------------------------------------------
        '// Sucht die zugehörige Größennummer, wenn Größe eingegeben
        '//----------------------------------------------------------------------------------
        Public Function SucheIndexZuGroesse(strGroesse As String) As Integer
            ' -1 means no gr column matched; this method calls no search itself, so it compares
            ' against whatever row is current, and the caller must select a size group first, for
            ' example with SucheGGang.
            Dim iReturn As Integer = -1
            For i = 1 To 40
                ' Columns gr1 to gr40 are tried in order and missing ones skipped via GibtEsFeld;
                ' the first match wins, so with "42" in both gr5 and gr9 the result is 5.
                If GibtEsFeld("gr" & i) Then
                    ' Only the stored value is trimmed, not strGroesse, so " 42" never matches a
                    ' stored "42".
                    If FeldGr(i).Trim = strGroesse Then
                        iReturn = i
                        Exit For
                    End If
                End If
            Next
            Return iReturn
        End Function
        '//----------------------------------------------------------------------------------
        '// Gibt die zugehörige Größennummer nach Druck-Format zurück
        '//----------------------------------------------------------------------------------
        Public Function HoleGroesseDruck(iGGang As Short, iGroePos As Short) As String

            Dim strReturn As String = ""

            If iGGang > 0 AndAlso iGGang < 1000 Then
                SucheGGang(iGGang)
                ' Reads the ggd column for the position instead of gr; the range check and message
                ' are the same as in HoleGroesse.
                strReturn = FeldGGD(iGroePos)
            Else
                System.Windows.Forms.MessageBox.Show("Falscher Größengang : " & iGGang)
            End If

            Return strReturn
        End Function

        '//----------------------------------------------------------------------------------
        '// Gibt die zugehörige halbe Größennummer
        '//----------------------------------------------------------------------------------
        Public Function HoleGroesseHalb(iGGang As Short, iGroePos As Short) As String

            Dim strReturn As String = ""

            If iGGang > 0 AndAlso iGGang < 1000 Then
                SucheGGang(iGGang)
                strReturn = FeldGr(iGroePos)
                ' A value ending in ½ collapses to the bare ½, so "42½" returns "½" while "42" is
                ' returned unchanged; the test is on the untrimmed value, and a value ending in
                ' ",5" is not collapsed here, unlike in FeldGrVerdichtet.
                If Right(strReturn, 1) = "½" Then
                    strReturn = "½"
                End If
            Else
                System.Windows.Forms.MessageBox.Show("Falscher Größengang : " & iGGang)
            End If

            Return strReturn
        End Function

        '//#################################################################################
        '// Properties
        '//#################################################################################

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Verdichete Größenung für Größengang (mit 2stellig und z. S ohne ,5)
        '//----------------------------------------------------------------------------------
        Default Public ReadOnly Property FeldGrVerdichtet(ByVal nNummer As Integer, Optional ByVal bSalamander As Boolean = False) As String

            Get

                Dim strRück As String

                ' Looks for ½ or ",5" anywhere in the untrimmed gr value: "37½" and "37,5" both
                ' give "½", or "-" when bSalamander is True, and "38 " gives "38". As the default
                ' property, obj(5) returns this compressed form, not the raw FeldGr(5).
                If InStr(GetStringFeld("gr" & nNummer.ToString()), "½") > 0 OrElse InStr(GetStringFeld("gr" & nNummer.ToString()), ",5") > 0 Then
                    If bSalamander Then
                        strRück = "-"
                    Else
                        strRück = "½"
                    End If
                Else
                    strRück = GetStringFeldTrim("gr" & nNummer.ToString())
                End If

                Return strRück
            End Get
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Größe für Größengang 
        '//----------------------------------------------------------------------------------
        Public Property FeldGr(ByVal iGroePos As Integer) As String
            Get
                Return GetStringFeld("gr" & CStr(iGroePos))
            End Get
            Set(ByVal Value As String)
                SetStringFeld("gr" & CStr(iGroePos), Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Größengang für Größengang 
        '//----------------------------------------------------------------------------------
        Public Property FeldGG(ByVal iGroePos As Integer) As Integer
            Get
                Return GetIntFeld("gg" & CStr(iGroePos))
            End Get
            Set(ByVal Value As Integer)
                ' CShort throws an OverflowException for values outside -32768 to 32767 before
                ' anything is written.
                SetIntFeld("gg" & CStr(iGroePos), CShort(Value))
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Größengang für Größengang 
        '//----------------------------------------------------------------------------------
        Public Property FeldGGD(ByVal iGroePos As Integer) As String
            Get
                Return GetStringFeld("ggd" & CStr(iGroePos))
            End Get
            Set(ByVal Value As String)
                SetStringFeld("ggd" & CStr(iGroePos), Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Größengang für Größengang 
        '//----------------------------------------------------------------------------------
        Public ReadOnly Property FeldGGU(ByVal iGroePos As Integer) As String
            Get
                ' ggu has no setter in this class.
                Return GetStringFeld("ggu" & CStr(iGroePos))
            End Get
        End Property


        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Anzahl Größengänge für Annahme
        '//----------------------------------------------------------------------------------
        Public ReadOnly Property FeldGGSum() As Integer
            Get
                ' gg_sum is read-only here and is not recomputed from the gg columns.
                Return GetIntFeld("gg_sum")
            End Get
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Bezeichnung
        '//----------------------------------------------------------------------------------
        Public Property FeldGGBezeichnung() As String
            Get
                Return GetStringFeld("txt")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("txt", Value)
            End Set
        End Property

    End Class
End Namespace
