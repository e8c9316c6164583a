''' <summary>
''' Turns JSON text into a t: the text is UTF-8 encoded into a memory stream, then either returned
''' whole with every double quote stripped when t is String, e.g. "abc" becomes abc, or read by
''' DataContractJsonSerializer.
''' </summary>
Public Class Converter(Of t)
    Public Function ConvertJSON(strResponse As String) As t
        If strResponse IsNot Nothing Then

            Dim utf8EncodedString As Byte() = New Text.UTF8Encoding().GetBytes(strResponse)
            Try
                Using memStream As New IO.MemoryStream()
                    memStream.Write(utf8EncodedString, 0, utf8EncodedString.Length)
                    memStream.Position = 0

                    Using sr As New IO.StreamReader(memStream)

                        If GetType(t).Equals(GetType(String)) Then
                            Return CType(CObj(sr.ReadToEnd().Replace("""", "")), t)
                        End If

                        Dim oSerializer As New System.Runtime.Serialization.Json.DataContractJsonSerializer(GetType(t))
                        Return oSerializer.ReadObject(sr.BaseStream)
                    End Using
                End Using
            Catch ex As Exception
                ' Failures rethrow with the raw response appended and the original as inner
                ' exception; Nothing input yields Nothing.
                Throw New Exception(ex.Message & vbNewLine & vbNewLine & strResponse, ex)
            End Try
        End If
        Return Nothing
    End Function
End Class
