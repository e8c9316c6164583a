' Carries the outcome of one web request: whether it ran, whether running it and the request
' itself succeeded, the status code, the response body, and any exception text or WebException.
Imports System.Data.SqlClient
Imports System.Net
Imports RestSharp
Imports Newtonsoft.Json

Namespace BRGCRMApp

    <System.Runtime.Serialization.DataContract([Namespace]:="")>
    Public Class CBRGCRMApp_RequestResult
        Public m_bExecuteRequest As Boolean = False
        Public m_bExecuteRequestSuccess As Boolean = False
        Public m_bRequestSuccess As Boolean = False
        Public m_iStatusCode As Integer = 0
        Public m_strResponseString As String = ""
        Public m_strException As String = ""
        Public m_oWebException As WebException = Nothing
    End Class
End Namespace
