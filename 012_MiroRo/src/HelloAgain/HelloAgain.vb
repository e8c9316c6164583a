' Reads customer records and the shop list from a remote REST web service over HTTPS and turns the
' JSON replies into the data-contract classes declared below. CHelloAgain keeps the base URL, API
' key and client ID given to its constructor. getUser and the public getUsers both go through the
' private getUsers, which builds a query, sends GET requests with the key in a header and, for
' limited queries, follows the reply's next link page by page. getShops makes one such request for
' the shops. Failures go to the optional text log, and each request method saves and restores the
' process-wide TLS setting around its calls.
Imports System.IO
Imports System.Net
Imports System.Runtime.Serialization
Imports System.Text

Namespace HelloAgain
    ''' <summary>
    ''' Results come back through ByRef arguments plus a Boolean; strException is only written when
    ''' an exception is caught, so on other failures it keeps whatever the caller passed in.
    ''' </summary>
    Public Class CHelloAgain
#Region "Member"
        ''' <summary>
        ''' Paths are appended directly, so the base must end in "/" to give
        ''' ".../external/api/v1/users/".
        ''' </summary>
        Private m_strWebServiceURL As String ' notwendig für Hello-Again
        ''' <summary>
        ''' Sent as the helloagain-api-key header on every request; the log shows only "***" in its
        ''' place.
        ''' </summary>
        Private m_strAPIKey As String
        ''' <summary>
        ''' In the code here it only appears in log text.
        ''' </summary>
        Private m_strClientID As String
        ''' <summary>
        ''' May be Nothing; every log write then does nothing.
        ''' </summary>
        Private m_oFehlerProtokoll As CTxtProtokoll = Nothing
        ''' <summary>
        ''' When True, full request URLs and raw response bodies are written to the log.
        ''' </summary>
        Private m_bDebug As Boolean = False
#End Region

        Public Sub New(strWebServiceURL As String, strAPIKey As String, strClientID As String, ByRef oFehlerProtokoll As CTxtProtokoll, bDebug As Boolean)
            m_strWebServiceURL = strWebServiceURL
            m_strAPIKey = strAPIKey
            m_strClientID = strClientID
            m_oFehlerProtokoll = oFehlerProtokoll
            m_bDebug = bDebug
        End Sub

        Public Function getUser(strCustomerID As String, ByRef oUser As CHelloAgain_User, ByRef strException As String) As Boolean
            Dim bOK As Boolean = False
            Dim listUsers As List(Of CHelloAgain_User) = Nothing
            ' A non-empty ID with Date.MaxValue selects the customer-ID query, and iLimit 0 makes
            ' it a single request read as a bare JSON array. An empty ID matches neither query
            ' branch, so the call logs and returns False.
            If getUsers(strCustomerID, Date.MaxValue, 0, listUsers, strException) = True Then
                If listUsers IsNot Nothing AndAlso listUsers.Count > 0 Then
                    ' Any further matches are dropped; since results come out in key order, this
                    ' is the one whose last_updated_id text sorts first.
                    oUser = listUsers(0)
                    bOK = True
                Else
                    oUser = Nothing
                End If
            Else
                oUser = Nothing
            End If
            Return bOK
        End Function

        Public Function getUsers(dtDatumZeit As Date, iLimit As Integer, ByRef listUsers As List(Of CHelloAgain_User), ByRef strException As String) As Boolean
            ' The empty ID forces the date branch; passing Date.MaxValue means no date either, so
            ' it logs and returns False.
            Return getUsers("", dtDatumZeit, iLimit, listUsers, strException)
        End Function

        ' wenn strKundenID angegeben, wird liste zurückgegeben, in der 0 oder 1 Kunden enthalten
        ' wenn dtDatumZeit angegeben, wird Liste der geänderten Kunden-IDs zurückgegeben
        Private Function getUsers(strCustomerID As String, dtDatumZeit As Date, iLimit As Integer, ByRef listUsers As List(Of CHelloAgain_User), ByRef strException As String) As Boolean
            Dim bOK As Boolean = False
            ' Cleared first so a failed call never hands back the caller's old list.
            listUsers = Nothing

            Dim strParameter As String
            Dim strFehler1 As String
            Dim strFehler2 As String
            ' VB string comparison treats Nothing as equal to String.Empty, so a Nothing ID also
            ' skips this branch.
            If strCustomerID <> String.Empty Then
                strParameter = String.Format("?customerrelationship__customer_id={0}", strCustomerID)
                strFehler1 = "Fehler beim Holen der Kundendaten von hello again:"
                strFehler2 = "CustomerID: " & strCustomerID
            ElseIf dtDatumZeit < Date.MaxValue Then
                If iLimit = 0 Then
                    ' ConvertTimeToUtc takes Local or Unspecified values as local time and leaves
                    ' Utc values as they are; "o" gives the round-trip ISO 8601 text, e.g.
                    ' "?last_updated__gt=" followed by that UTC timestamp.
                    strParameter = String.Format("?last_updated__gt={0}", TimeZoneInfo.ConvertTimeToUtc(dtDatumZeit).ToString("o"))
                Else
                    ' With iLimit 50 the query becomes "?limit=50&last_updated__gt=..." and the
                    ' reply is the paged envelope parsed below.
                    strParameter = String.Format("?limit={0}&last_updated__gt={1}", iLimit, TimeZoneInfo.ConvertTimeToUtc(dtDatumZeit).ToString("o"))
                End If
                strFehler1 = "Fehler beim Holen der Liste der geänderten Kundenkarten von hello again:"
                strFehler2 = "Datum/Zeit ab: " & dtDatumZeit.ToString("yyyy-MM-dd HH:mm:ss")
            Else
                ' strException is left untouched on this path.
                Call schreibeFehlerProtokoll("Fehler beim API-Aufruf von hello again:", "Parameter nicht übergeben (CustomerID leer, DatumZeit nicht angegeben)", "")
                Return bOK
            End If

            ' 20.12.2021: Protokoll ändern: nur auf TLS Ver > 1.0
            Dim oSecurityProtocolOrg As SecurityProtocolType
            ' Saved before any request so the Finally can put back the process-wide value,
            ' whatever the helper inside the loop sets.
            oSecurityProtocolOrg = ServicePointManager.SecurityProtocol
            Try
                Dim strURLParam As String = Me.m_strWebServiceURL & "external/api/v1/users/" & strParameter
                ' Pages are merged here; keying on last_updated plus id orders all users by that
                ' text and drops repeats across pages.
                Dim listCHelloAgain_User As New SortedList(Of String, CHelloAgain_User)
                ' Runs once per page; the URL is emptied after each request and refilled only from
                ' a next link.
                Do While strURLParam <> String.Empty
                    Dim strResponse As String = Nothing
                    If m_bDebug Then
                        schreibeFehlerProtokollDebug("Request: " & strURLParam)
                    End If

                    ' 23.12.21: https requestest that uses Tls 1.2 and fail with down level client OS
                    ' Bleibt erst mal drin, sollte aber später raus
                    Misc.AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(True)
                    ' The TLS helper is called before each page, so every hop of a paged read gets
                    ' the same setting.
                    Dim oRequest As HttpWebRequest = CType(HttpWebRequest.Create(strURLParam), HttpWebRequest)
                    ' Cleared at once so an exception or a reply without next ends the loop.
                    strURLParam = ""
                    oRequest.Method = "GET"
                    oRequest.ContentType = "application/x-www-form-urlencoded"
                    oRequest.Headers.Add("helloagain-api-key", Me.m_strAPIKey)

                    ' GetResponse throws WebException for error statuses; that lands in the outer
                    ' Catch, and pages already collected are discarded.
                    Using oResponse As HttpWebResponse = CType(oRequest.GetResponse(), HttpWebResponse)
                    ' Any other non-throwing status parses nothing and, with the URL already
                    ' empty, ends the loop.
                    If oResponse.StatusCode = HttpStatusCode.OK OrElse oResponse.StatusCode = HttpStatusCode.Created Then
                        Dim ResponseStream As Stream
                        ResponseStream = oResponse.GetResponseStream()
                        Dim Reader As StreamReader = New StreamReader(ResponseStream, System.Text.Encoding.UTF8)
                        strResponse = Reader.ReadToEnd()
                        If m_bDebug Then
                            schreibeFehlerProtokollDebug("Response: " & If(strResponse Is Nothing, "nothing", strResponse))
                        End If
                        ResponseStream.Close()
                        oResponse.Close()

                        ' Parse errors are caught here, so a later page's failure is logged
                        ' without losing pages already merged.
                        Try
                            Dim listCHelloAgain_User2 As List(Of CHelloAgain_User) = Nothing
                            ' iLimit 0 means a bare JSON array with no next link, so the loop
                            ' makes exactly one request.
                            If iLimit = 0 Then
                                ' Parsen des JSON-Results in den DataContract-Type (CHelloAgain_APIResponse_UserList)
                                Dim oResponseUserList As New Converter(Of List(Of CHelloAgain_User))
                                listCHelloAgain_User2 = oResponseUserList.ConvertJSON(strResponse)
                            Else
                                Dim oResponseUserList As New Converter(Of CHelloAgain_APIResponse_UsersList)
                                Dim ohelloagainAPIResponse_UsersList As CHelloAgain_APIResponse_UsersList = oResponseUserList.ConvertJSON(strResponse)
                                If ohelloagainAPIResponse_UsersList IsNot Nothing Then
                                    If ohelloagainAPIResponse_UsersList.m_strNext IsNot Nothing AndAlso ohelloagainAPIResponse_UsersList.m_strNext <> String.Empty Then
                                        ' The next link is used verbatim as the full URL of the
                                        ' following request, replacing base path and query.
                                        strURLParam = ohelloagainAPIResponse_UsersList.m_strNext
                                    End If
                                    If ohelloagainAPIResponse_UsersList.m_listUsers IsNot Nothing Then
                                        listCHelloAgain_User2 = ohelloagainAPIResponse_UsersList.m_listUsers
                                    End If
                                End If
                            End If

                            If listCHelloAgain_User2 IsNot Nothing Then
                                ' 3.9.21: Kunden kommen rasch hintereinander, somit ist Sortierung nach Zeit nicht ausreichend
                                ' Eindeutiger Key = LastUpdated_ID
                                For Each oHelloAgainKunde As CHelloAgain_User In listCHelloAgain_User2
                                    Try
                                        ' Example: last_updated "T1" with id "7" gives key "T1_7".
                                        ' SortedList.Add throws on an existing key, so the first
                                        ' user with that key is kept and the repeat only logged.
                                        listCHelloAgain_User.Add(oHelloAgainKunde.m_strLastUpdated & "_" & oHelloAgainKunde.m_strID, oHelloAgainKunde)
                                    Catch ex As Exception
                                        Call schreibeFehlerProtokoll(strFehler1, "Doppelter Key fuer LastUpdated " & oHelloAgainKunde.m_strLastUpdated & "_" & oHelloAgainKunde.m_strID, ex.ToString())
                                    End Try
                                Next
                                ' Once one page yields a list, bOK stays True unless a later
                                ' request fails. A later page that fails to parse is only logged.
                                bOK = True
                            Else
                                ' No list in this page's reply: logged without exception text, and
                                ' bOK is left as it was.
                                Call schreibeFehlerProtokoll(strFehler1, strFehler2, "")
                            End If
                        Catch ex As Exception
                            strException = ex.ToString
                            Call schreibeFehlerProtokoll(strFehler1, strFehler2, strException)
                        End Try
                    End If
                    End Using
                Loop
                ' Copies values in key order; if no page produced a list this is an empty list
                ' while bOK stays False.
                listUsers = New List(Of CHelloAgain_User)(listCHelloAgain_User.Values)
                ' ok und keine Exception -> OK

            Catch ex As Exception
                ' Forced False even when earlier pages succeeded, since listUsers is then still
                ' Nothing.
                bOK = False
                strException = ex.ToString
                Call schreibeFehlerProtokoll(strFehler1, strFehler2, strException)
            Finally
                ' Runs on every exit path, including exceptions.
                ServicePointManager.SecurityProtocol = oSecurityProtocolOrg
            End Try
            Return bOK
        End Function

        ''' <summary>
        ''' One request with no paging; True only when at least one shop is parsed.
        ''' </summary>
        Public Function getShops(ByRef listShops As List(Of CHelloAgain_Shop), ByRef strException As String) As Boolean
            Dim bOK As Boolean = False
            listShops = Nothing

            Dim strFehler1 As String = "Fehler beim Holen der Filialliste von hello again:"
            Dim strFehler2 As String = ""
            ' 20.12.2021: Protokoll ändern: nur auf TLS Ver > 1.0
            Dim oSecurityProtocolOrg As SecurityProtocolType
            ' Same save and restore of the TLS setting as in getUsers.
            oSecurityProtocolOrg = ServicePointManager.SecurityProtocol
            Try
                Dim strResponse As String = Nothing
                If m_bDebug Then
                    schreibeFehlerProtokollDebug("Request: " & m_strWebServiceURL & "external/api/v1/shops/")
                End If

                ' 23.12.21: https requestest that uses Tls 1.2 and fail with down level client OS
                ' Bleibt erst mal drin, sollte aber später raus
                Misc.AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(True)

                ' Fixed path with no query string; the base URL must end in "/".
                Dim oRequest As HttpWebRequest = CType(HttpWebRequest.Create(m_strWebServiceURL & "external/api/v1/shops/"), HttpWebRequest)
                oRequest.Method = "GET"
                oRequest.ContentType = "application/x-www-form-urlencoded"
                oRequest.Headers.Add("helloagain-api-key", m_strAPIKey)

                Using oResponse As HttpWebResponse = CType(oRequest.GetResponse(), HttpWebResponse)
                ' Other non-throwing statuses leave bOK False with nothing logged.
                If oResponse.StatusCode = HttpStatusCode.OK OrElse oResponse.StatusCode = HttpStatusCode.Created Then
                    Dim ResponseStream As Stream
                    ResponseStream = oResponse.GetResponseStream()
                    Dim Reader As StreamReader = New StreamReader(ResponseStream, System.Text.Encoding.UTF8)
                    strResponse = Reader.ReadToEnd()
                    If m_bDebug Then
                        schreibeFehlerProtokollDebug("Response: " & If(strResponse Is Nothing, "nothing", strResponse))
                    End If
                    ResponseStream.Close()
                    oResponse.Close()
                    ' Parsen des JSON-Results in den DataContract-Type (CHelloAgain_Shop)
                    Dim oResponseCHelloAgain_Shop As New Converter(Of List(Of CHelloAgain_Shop))

                    Try
                        ' A bare JSON array of shops is expected, not the paged envelope used for
                        ' users.
                        listShops = oResponseCHelloAgain_Shop.ConvertJSON(strResponse)
                        If listShops IsNot Nothing Then
                            ' An empty array leaves listShops as an empty list but still returns
                            ' False.
                            If listShops.Count > 0 Then
                                bOK = True
                            Else
                                Call schreibeFehlerProtokoll(strFehler1, strFehler2, "")
                            End If

                        Else
                            Call schreibeFehlerProtokoll(strFehler1, strFehler2, "")
                        End If
                    Catch ex As Exception
                        strException = ex.ToString
                        Call schreibeFehlerProtokoll(strFehler1, strFehler2, strException)
                    End Try
                End If
                End Using
                ' ok und keine Exception -> OK

            Catch ex As Exception
                ' Reached for network, HTTP error status or stream failures; listShops stays
                ' Nothing.
                strException = ex.ToString
                Call schreibeFehlerProtokoll(strFehler1, strFehler2, strException)
            Finally
                ' Restores the saved protocol even after an exception.
                ServicePointManager.SecurityProtocol = oSecurityProtocolOrg

            End Try
            Return bOK
        End Function

        ''' <summary>
        ''' Builds one multi-line entry: step text, base URL, masked key, then client ID, extra info
        ''' and error text, each on its own line only when not empty.
        ''' </summary>
        Public Sub schreibeFehlerProtokoll(ByVal strVorgang As String, strZusatzInfo As String, ByVal strFehler As String)
            If m_oFehlerProtokoll IsNot Nothing Then
                ' The key itself is never written: "***" when set, empty otherwise.
                Dim strFehlerProt As String = strVorgang & vbCrLf & "Webservice-URL: " & m_strWebServiceURL & vbCrLf & "API-Key: " & If(String.IsNullOrEmpty(m_strAPIKey), "", "***")
                ' Nothing and "" are equal in VB, so an unset client ID is simply left out.
                If m_strClientID <> String.Empty Then
                    strFehlerProt = strFehlerProt & vbCrLf & "ClientID: " & m_strClientID
                End If
                If strZusatzInfo <> String.Empty Then
                    strFehlerProt = strFehlerProt & vbCrLf & strZusatzInfo
                End If
                If strFehler <> String.Empty Then
                    strFehlerProt = strFehlerProt & vbCrLf & strFehler
                End If
                m_oFehlerProtokoll.WriteLine(strFehlerProt, False, 1, False)
            End If
        End Sub

        ''' <summary>
        ''' Writes the text as given, without the URL, key or client ID header lines.
        ''' </summary>
        Public Sub schreibeFehlerProtokollDebug(ByVal strText As String)
            If m_oFehlerProtokoll IsNot Nothing Then
                m_oFehlerProtokoll.WriteLine(strText, False, 1, False)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' User record as returned by the users endpoint; each Name is the JSON member the field binds
    ''' to. Dates stay as text, and last_updated is used raw in the sort key.
    ''' </summary>
    <System.Runtime.Serialization.DataContract(Namespace:="")>
    Public Class CHelloAgain_User
        <System.Runtime.Serialization.DataMember(Name:="email")>
        Public m_strEMail As String
        <System.Runtime.Serialization.DataMember(Name:="first_name")>
        Public m_strFirstName As String
        <System.Runtime.Serialization.DataMember(Name:="last_name")>
        Public m_strLastName As String
        <System.Runtime.Serialization.DataMember(Name:="company")>
        Public m_strCompany As String
        <System.Runtime.Serialization.DataMember(Name:="customer_id")>
        Public m_strCustomerID As String
        <System.Runtime.Serialization.DataMember(Name:="date_joined")>
        Public m_strDateJoined As String
        <System.Runtime.Serialization.DataMember(Name:="phone_number")>
        Public m_strPhoneNumber As String
        <System.Runtime.Serialization.DataMember(Name:="birthday")>
        Public m_strBirthday As String
        <System.Runtime.Serialization.DataMember(Name:="middle_name")>
        Public m_strMiddleName As String
        <System.Runtime.Serialization.DataMember(Name:="gender")>
        Public m_strGender As String
        ''' <summary>
        ''' Nested JSON object; Nothing when the reply has no address.
        ''' </summary>
        <System.Runtime.Serialization.DataMember(Name:="address")>
        Public m_oAddress As CHelloAgain_User_Address
        <System.Runtime.Serialization.DataMember(Name:="id")>
        Public m_strID As String
        <System.Runtime.Serialization.DataMember(Name:="last_updated")>
        Public m_strLastUpdated As String
    End Class

    ''' <summary>
    ''' Postal fields of a user; all kept as strings, street number included.
    ''' </summary>
    <System.Runtime.Serialization.DataContract(Namespace:="")>
    Public Class CHelloAgain_User_Address
        <System.Runtime.Serialization.DataMember(Name:="street")>
        Public m_strStreet As String
        <System.Runtime.Serialization.DataMember(Name:="city_code")>
        Public m_strCityCode As String
        <System.Runtime.Serialization.DataMember(Name:="city")>
        Public m_strCity As String
        <System.Runtime.Serialization.DataMember(Name:="street_number")>
        Public m_strStreetNumber As String
        <System.Runtime.Serialization.DataMember(Name:="state")>
        Public m_strState As String
        <System.Runtime.Serialization.DataMember(Name:="country")>
        Public m_strCountry As String
    End Class

    ''' <summary>
    ''' Paged envelope, parsed only when getUsers is called with a limit above 0; next holds the
    ''' full URL of the following page and is null or empty on the last one.
    ''' </summary>
    <System.Runtime.Serialization.DataContract(Namespace:="")>
    Public Class CHelloAgain_APIResponse_UsersList
        <System.Runtime.Serialization.DataMember(Name:="count")>
        Public m_iCount As Integer
        <System.Runtime.Serialization.DataMember(Name:="next")>
        Public m_strNext As String
        <System.Runtime.Serialization.DataMember(Name:="previous")>
        Public m_strPrevious As String
        <System.Runtime.Serialization.DataMember(Name:="results")>
        Public m_listUsers As List(Of CHelloAgain_User)
    End Class

    ''' <summary>
    ''' One entry of the shops array read by getShops.
    ''' </summary>
    <System.Runtime.Serialization.DataContract(Namespace:="")>
    Public Class CHelloAgain_Shop
        ''' <summary>
        ''' Numeric id, unlike the string id of users.
        ''' </summary>
        <System.Runtime.Serialization.DataMember(Name:="id")>
        Public m_iID As Integer
        <System.Runtime.Serialization.DataMember(Name:="name")>
        Public m_strName As String
        <System.Runtime.Serialization.DataMember(Name:="address")>
        Public m_oAddress As CHelloAgain_Shop_Address
        <System.Runtime.Serialization.DataMember(Name:="identifier")>
        Public m_strIdentifier As String
    End Class

    ''' <summary>
    ''' Shorter than the user address: no street number, state or country.
    ''' </summary>
    <System.Runtime.Serialization.DataContract(Namespace:="")>
    Public Class CHelloAgain_Shop_Address
        <System.Runtime.Serialization.DataMember(Name:="street")>
        Public m_strStreet As String
        <System.Runtime.Serialization.DataMember(Name:="city_code")>
        Public m_strCityCode As String
        <System.Runtime.Serialization.DataMember(Name:="city")>
        Public m_strCity As String
    End Class

    ''' <summary>
    ''' Shared read-only text values in lowercase, the same form as the gender field on
    ''' CHelloAgain_User.
    ''' </summary>
    Public Class CHelloAgain_Gender
        Public Shared ReadOnly Male As String = "male"
        Public Shared ReadOnly Female As String = "female"
    End Class

End Namespace
