' A TextBox that accepts an amount with either two decimal places or none, handling every key
' itself and rebuilding the whole text after each press. KeyPress first edits a working copy of
' the text according to the key and the position state nKomma, then strips it to digits and
' reformats it with a comma, zeros and an optional leading minus. The sign lives only in
' lIstNegativ, never in the digit string. Wert converts between the text and a cent value in both
' directions and resets the edit state, so it should be used to load a new amount.
Option Explicit On

Imports System.Windows.Forms

'#######################################################################################################################
'#######################################################################################################################
Public Class HISBetragEdit
    Inherits TextBox
    ''' <summary>
    ''' Decimal places, either 0 or 2; the NachkommaStellen setter turns any nonzero value into 2.
    ''' </summary>
    Private nStellen As Int16 = 2
    ''' <summary>
    ''' Sign of the amount, kept apart from the digits and added as a leading minus only when the
    ''' text is formatted.
    ''' </summary>
    Private lIstNegativ As Boolean = False
    Private lMinusErlaubt As Boolean = False
    ''' <summary>
    ''' Count of decimal places still to be typed after a comma key; the caret is placed this many
    ''' characters from the end.
    ''' </summary>
    Private nKomma As Int16 = 0
    Private nMaxLen As Int16 = 10
    Private lFuehrendeNullenErlaubt As Boolean = False

    Public Sub New()
        Text = "0,00"
    End Sub
    '============================================= KeyPress ==============================================
    Private Sub HISBetragEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim ptrTmp As String = ""
        Dim nTmp As String
        Dim ndx As Int16
        Dim K As Int16 = Asc(e.KeyChar)

        ' A character with code 0 is swallowed without changing the text.
        If K = 0 Then e.Handled = True : Exit Sub
        nTmp = Text
        Select Case Chr(K)
            Case "0"c To "9"c         ' Ziffern
                ' When the whole text is selected, a digit replaces it and starts a new integer
                ' part.
                If (SelectionStart = 0) And (SelectionLength = Len(nTmp)) Then
                    nTmp = ""
                    nKomma = 0
                End If
                Select Case nKomma
                    Case 0      ' Vorkommateil

                        ' Digits are appended at the end and the reformat below shifts them in
                        ' from the right, cash-register style: "0,00" plus 5 gives digits "0005",
                        ' shown as "0,05".
                        If nTmp.Length < nMaxLen Then
                            nTmp &= Chr(K)
                        End If
                    Case 1      ' Erste Kommastelle
                        nKomma = 0
                        ' After the comma the second digit overwrites the last decimal: "53,70"
                        ' with 5 gives "53,75", and the decimal part is complete.
                        nTmp = Mid(nTmp, 1, Len(nTmp) - 1) & Chr(K)
                    Case 2      ' 2.Kommastelle
                        nKomma = 1
                        ' First digit after the comma overwrites the first decimal: "53,00" with 7
                        ' gives "53,70".
                        nTmp = Mid(nTmp, 1, Len(nTmp) - 2) & Chr(K) & Strings.Right(nTmp, 1)
                End Select
            Case Chr(8)         ' Backspace
                If (SelectionStart = 0) And (SelectionLength = Len(nTmp)) Then
                    nTmp = ""
                Else
                    Select Case nKomma
                        Case 0      ' Backspace im ganzzahligen Teil
                            If Len(nTmp) > 0 Then nTmp = Strings.Left(nTmp, Len(nTmp) - 1)
                        Case 1  ' 1.Kommastelle
                            ' Undoes the first decimal just typed: "53,70" becomes "53,00" and the
                            ' caret goes back before both decimals.
                            If Len(nTmp) > 0 Then nTmp = Strings.Left(nTmp, Len(nTmp) - 2) & Strings.Right(nTmp, 1) & "0"
                            nKomma = 2
                        Case 2  ' 2.Kommastelle
                            ' With both decimals still open, the last integer digit is removed:
                            ' "53,00" becomes "5,00" after reformatting; shorter texts fall back
                            ' to a zero integer part.
                            If Len(nTmp) > 4 Then
                                nTmp = Strings.Left(nTmp, Len(nTmp) - 4) & Strings.Right(nTmp, 2)
                            Else
                                nTmp = "0" & Strings.Right(nTmp, 2)
                            End If
                    End Select
                End If
            Case "."c, ","c
                ' Only in two-decimal mode, once per entry, and only if two more digits still fit
                ' within the maximum length.
                If (nStellen = 2) And (nKomma = 0) AndAlso ((Len(nTmp) + 2) <= nMaxLen) Then
                    ptrTmp = ""
                    For ndx = 1 To Len(nTmp)
                        If InStr("0123456789", Mid(nTmp, ndx, 1), vbBinaryCompare) <> 0 Then
                            ptrTmp &= Mid(nTmp, ndx, 1)
                        End If
                    Next
                    ' The digits typed so far become whole units: "0,53" gives "05300", shown as
                    ' "53,00", with the caret before the decimals.
                    nTmp = ptrTmp & "00"
                    nKomma = 2
                End If
            Case "-"c
                If lMinusErlaubt Then lIstNegativ = Not lIstNegativ
            ' Other keys leave the working copy unchanged, but the text is still reformatted and
            ' the key is discarded.
            Case Else
        End Select
        ptrTmp = ""
        For ndx = 1 To Len(nTmp)
            If InStr("0123456789", Mid(nTmp, ndx, 1), vbBinaryCompare) <> 0 Then
                ptrTmp &= Mid(nTmp, ndx, 1)
            End If
        Next
        ' The last two digits are always the decimals; shorter digit strings are padded with
        ' zeros, and Val removes leading zeros from the integer part.
        If nStellen = 2 Then
            Select Case Len(ptrTmp)
                Case 0
                    ptrTmp = "0,00"
                Case 1
                    ptrTmp = "0,0" & ptrTmp
                Case 2
                    ptrTmp = "0," & ptrTmp
                Case Else
                    ptrTmp = Str(Val(Mid$(ptrTmp, 1, Len(ptrTmp) - 2))) & "," & Strings.Right(ptrTmp, 2)
            End Select
        Else
            If lFuehrendeNullenErlaubt Then
                Select Case Len(ptrTmp)
                    Case 0
                        ptrTmp = ""
                    Case Else
                        ptrTmp = StrZero(CLng(Val(ptrTmp)), ptrTmp.Length)
                End Select
            Else
                Select Case Len(ptrTmp)
                    Case 0
                        ptrTmp = "0"
                    Case Else
                        ptrTmp = Str(Val(ptrTmp))
                End Select
            End If
        End If
        If lIstNegativ Then ptrTmp = "-" & ptrTmp
        Text = ptrTmp
        SelectionLength = 0
        ' Places the caret before the decimals that are still to be typed, or at the end when none
        ' are.
        SelectionStart = Len(Text) - nKomma
        ' Marks every key as handled, so the TextBox never inserts characters itself.
        e.Handled = True
    End Sub
    '============================================== Leave ================================================
    Private Sub HISBetragEdit_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        ' Yellow marks the focused field, white the field that has lost focus.
        BackColor = Color.White
    End Sub
    '============================================== Enter ================================================
    Private Sub HISBetragEdit_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        BackColor = Color.Yellow
    End Sub
    '========================================== NachkommaStellen =========================================
    ' Setzt Anzahl Nachkommastellen
    Public Property NachkommaStellen() As Int16
        Get
            Return nStellen
        End Get
        Set(ByVal Value As Int16)
            ' Any value other than 0 selects two decimals; the text is reset to zero but the sign
            ' flag stays as it is.
            If Value = 0 Then
                nStellen = Value
                Text = "0"
            Else
                nStellen = 2
                Text = "0,00"
            End If
        End Set
    End Property
    '=========================================== MinusErlaubt ============================================
    ' NUR gesetzt werden!!!!!
    Public WriteOnly Property MinusErlaubt() As Boolean
        Set(ByVal Value As Boolean)
            lMinusErlaubt = Value
        End Set
    End Property
    '======================================= FuehrendeNullenErlaubt ======================================
    ' NUR gesetzt werden!!!!!
    Public WriteOnly Property FuehrendeNullenErlaubt() As Boolean
        Set(ByVal Value As Boolean)
            lFuehrendeNullenErlaubt = Value
        End Set
    End Property
    '============================================== MaxLen ===============================================
    ' NUR gesetzt werden!!!!!
    Public WriteOnly Property MaxLen() As Int16
        Set(ByVal Value As Int16)
            nMaxLen = Value
        End Set
    End Property
    '================================================ Wert ===============================================
    ' Wert wird als Cent-Wert geliefert und erwartet
    Public Property Wert() As Long
        Get
            ' Reads only the digits of the text. With two decimals they already are cents ("12,34"
            ' gives 1234); without decimals "12" gives 1200.
            Dim lValue As Long
            Dim ndx As Int16
            Dim ptrTmp As String = ""
            Dim nMinus As Int16
            If lIstNegativ Then
                nMinus = -1
            Else
                nMinus = 1
            End If
            For ndx = 1 To Len(Text)
                If InStr("0123456789", Mid(Text, ndx, 1), vbBinaryCompare) <> 0 Then ptrTmp &= Mid(Text, ndx, 1)
            Next
            If nStellen = 2 Then
                lValue = Val(ptrTmp) * nMinus
            Else
                lValue = Val(ptrTmp & "00") * nMinus
            End If
            Return lValue
        End Get
        Set(ByVal Value As Long)
            Dim ptrTmp As String = ""
            ' A negative value is set to 0 unless minus is allowed.
            If (Value < 0) And Not lMinusErlaubt Then Value = 0
            If Value < 0 Then lIstNegativ = True Else lIstNegativ = False
            If nStellen = 2 Then
                ' The cent digits are split so the last two are the decimals: 1234 gives "12,34",
                ' 5 gives "0,05", and 0 gives "0,00".
                ptrTmp = LTrim$(Str(Value)).TrimStart("-"c)
                Select Case Len(ptrTmp)
                    Case 1
                        Text = "0,0" & ptrTmp
                    Case 2
                        Text = "0," & ptrTmp
                    Case Else
                        Text = Mid(ptrTmp, 1, Len(ptrTmp) - 2) & "," & Strings.Right(ptrTmp, 2)
                End Select
            Else
                If (lFuehrendeNullenErlaubt) And (Value = 0) Then
                    Text = ""
                Else
                    ' Integer division drops the cents, so 1299 shows as "12".
                    Text = LTrim$(Str(Value \ 100)).TrimStart("-"c)
                End If
            End If
            If lIstNegativ Then Text = "-" & Text
            ' Selecting the whole text makes the next digit replace it, and nKomma is reset to
            ' integer entry.
            SelectionStart = 0
            SelectionLength = Len(Text)
            nKomma = 0
        End Set
    End Property
End Class
