' Maps a JSON object with the keys count, next, previous and results onto fields, reading results
' as a list of CBRGCRMApp_Customer; next and previous stay plain strings.
Imports System.Collections.Generic
Imports System.Runtime.Serialization

Namespace BRGCRMApp
    <DataContract([Namespace]:="")>
    Public Class CHelloAgain_APIResponse_CustomersList
        <DataMember(Name:="count")>
        Public m_iCount As Integer
        <DataMember(Name:="next")>
        Public m_strNext As String
        <DataMember(Name:="previous")>
        Public m_strPrevious As String
        <DataMember(Name:="results")>
        Public m_listCustomers As List(Of CBRGCRMApp_Customer)
    End Class


End Namespace
