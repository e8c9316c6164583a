' Extension methods for text boxes, numbers and strings: appending visible log lines, zero-padding
' integers to a fixed width, parsing day-first dates, clamped left and right substrings, and
' cleaning up mail addresses. The ToStringZero overloads build on this module's own Left, Right
' and Rightstring.
Imports System.Runtime.CompilerServices
<CLSCompliant(False)> _
<Extension> _
Public Module eigene_Extensions

    <Extension()> _
    Public Sub AddText(ByVal _TextBox As TextBox, ByVal Text As String)
        _TextBox.AppendText(Text & vbCrLf)
        ' Moving the caret to the end and scrolling keeps the newest line in view. Refresh
        ' repaints at once, even while the UI thread stays busy.
        _TextBox.Select(_TextBox.TextLength - 1, 0)
        _TextBox.ScrollToCaret()
        _TextBox.Refresh()
    End Sub

    ''' <summary>
    ''' Pads with zeros to exactly length characters, using at most twenty zeros. A number too wide
    ''' for length gives asterisks instead, at most ten. For example, 42 with length 5 gives
    ''' "00042", and 123456 with length 3 gives "***".
    ''' </summary>
    <Extension()> _
    Public Function ToStringZero(ByVal nInteger As Integer, ByVal length As Integer) As String
        If nInteger.ToString.Length > length Then
            Return Left("**********", length)
        Else
            Return Right("00000000000000000000" & nInteger.ToString, length)
        End If
    End Function

    <Extension()> _
    Public Function ToStringZero(ByVal nShort As Int16, ByVal length As Integer) As String
        If nShort.ToString.Length > length Then
            Return Left("**********", length)
        Else
            Return Right("00000000000000000000" & nShort.ToString, length)
        End If
    End Function

    <Extension()> _
    Public Function ToStringZero(ByVal nUInt As UInteger, ByVal length As Integer) As String
        If nUInt.ToString.Length > length Then
            Return Left("**********", length)
        Else
            Return Right("00000000000000000000" & nUInt.ToString, length)
        End If
    End Function

    ''' <summary>
    ''' Same rule as the other overloads, but padded through Rightstring, which returns the whole
    ''' string when length is not smaller than it.
    ''' </summary>
    <Extension()> _
    Public Function ToStringZero(ByVal nLong As Long, ByVal length As Integer) As String
        If nLong.ToString.Length > length Then
            Return Left("**********", length)
        Else
            Return Rightstring("00000000000000000000" & nLong.ToString, length)
        End If
    End Function
    <Extension()> _
    Public Function ToDatumTMJ(ByVal Datum As String) As Date
        Return New Date(MideRen(Datum.Substring(6, 4)), MideRen(Datum.Substring(3, 2)), MideRen(Datum.Substring(0, 2)))
    End Function

    <Extension()> _
    Public Function Rightstring(ByVal aString As String, ByVal length As Integer) As String
        'Get the last length-number of characters        
        If length < aString.Length Then
            Return aString.Substring(aString.Length - length)
        Else
            Return aString
        End If
    End Function

    ''' <summary>
    ''' Math.Max clamps the start to 0, so a length beyond the string returns the whole string
    ''' instead of throwing.
    ''' </summary>
    <Extension()> _
    Public Function Right(ByVal value As String, ByVal length As Integer) As String
        Return value.Substring(Math.Max(value.Length - length, 0))
    End Function
    <Extension()> _
    Public Function Left(ByVal value As String, ByVal length As Integer) As String
        Return value.Substring(0, Math.Min(value.Length, length))
    End Function

    ''' <summary>
    ''' Removes every &lt; and &gt;, any trailing whitespace and one trailing semicolon, so
    ''' "&lt;a@b&gt;;" becomes "a@b". Nothing stays Nothing.
    ''' </summary>
    <Extension()> _
    Public Function RemoveMailChars(ByVal MailAddress As String) As String
        If MailAddress IsNot Nothing Then
            MailAddress = MailAddress.Replace("<", "").Replace(">", "").TrimEnd()
            If MailAddress <> String.Empty Then
                'remove trailing ;
                If MailAddress(MailAddress.Length - 1) = ";"c Then
                    Return MailAddress.Substring(0, MailAddress.Length - 1)
                Else
                    Return MailAddress
                End If
            Else
                Return String.Empty
            End If
        Else
            Return Nothing
        End If
    End Function

End Module
