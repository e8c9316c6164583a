''' <summary>
''' The two functions of the shared module (001's globale_Funktionen.vb, linked into this project)
''' that only 012 calls.
''' </summary>
Partial Public Module globale_Funktionen

    ''' <summary>
    ''' A factory article number without - / + # * . ~ , and blanks, padded with blanks to its former
    ''' length: the key of the FABTRIM() index expressions ("AB-12/3" gives "AB123  ").
    ''' </summary>
    Public Function Fabtrim(ByVal strText As String) As String
        strText = If(strText, "")
        Dim sbText As New Text.StringBuilder(strText.Length)
        For Each c As Char In strText
            If "-/+#*.~, ".IndexOf(c) < 0 Then sbText.Append(c)
        Next
        Return sbText.ToString.PadRight(strText.Length)
    End Function

    ''' <summary>
    ''' The text laid into a picture mask such as the article mask "###.####": each of # 9 X A N !
    ''' takes the next character of the text, any other character of the mask is set as it stands.
    ''' Without a mask the text comes back unchanged; it ends where the text runs out.
    ''' </summary>
    Public Function HISFormat(ByVal strText As String, ByVal strMaske As String) As String
        strText = If(strText, "")
        If String.IsNullOrEmpty(strMaske) Then Return strText
        Dim sbText As New Text.StringBuilder
        Dim iPos As Integer = 0
        For Each c As Char In strMaske
            If iPos >= strText.Length Then Exit For
            If "#9XAN!".IndexOf(c) >= 0 Then
                sbText.Append(If(c = "!"c, Char.ToUpper(strText(iPos)), strText(iPos)))
                iPos += 1
            Else
                sbText.Append(c)
            End If
        Next
        Return sbText.ToString
    End Function

End Module
