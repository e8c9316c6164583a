Imports System.IO
Imports System.Net
Imports System.Runtime.Serialization
Imports System.Text

Namespace Point4More
    ''' <summary>
    ''' Client for Point4More. The API key ("ak") and the JSON parameters ("p") travel in the query
    ''' string; the POST body is empty.
    ''' </summary>
    Public Class CPoint4More
#Region "Member"
        ''' <summary>
        ''' Base URL of the service. It is put in front of the path and then used as the
        ''' String.Format format string for each request. It is also written into every error log
        ''' entry.
        ''' </summary>
        Private m_strWebServiceURL As String
        ''' <summary>
        ''' Sent in plain text as the ak query parameter on each request. Error log entries show
        ''' only *** or an empty value in its place.
        ''' </summary>
        Private m_strAPIKey As String
        ''' <summary>
        ''' Inserted into the URL path as workstationId={0} for both endpoints, and written unmasked
        ''' into every error log entry.
        ''' </summary>
        Private m_strWorkstationID As String
        ''' <summary>
        ''' Inserted without quotes into the JSON parameter p of both requests, so the server
        ''' receives a non-numeric value as invalid JSON.
        ''' </summary>
        Private m_strClientID As String
        ''' <summary>
        ''' May be Nothing. In that case schreibeFehlerProtokoll writes nothing, and failures are
        ''' visible only through the return value and strException.
        ''' </summary>
        Private m_oFehlerProtokoll As CTxtProtokoll = Nothing
#End Region

        ''' <summary>
        ''' Stores the settings as given without checking them. A bad URL, key or client ID shows up
        ''' only when getUsers or getUserDetails runs and returns False.
        ''' </summary>
        Public Sub New(strWebServiceURL As String, strAPIKey As String, strWorkstationID As String, strClientID As String, ByRef oFehlerProtokoll As CTxtProtokoll)
            m_strWebServiceURL = strWebServiceURL
            m_strWorkstationID = strWorkstationID
            m_strAPIKey = strAPIKey
            m_strClientID = strClientID
            m_oFehlerProtokoll = oFehlerProtokoll
        End Sub

        ''' <summary>
        ''' Returns True only when no error code is set and userKeys is present. An empty key list
        ''' also counts as success.
        ''' </summary>
        Public Function getUsers(dtDatumZeit As Date, ByRef oUsers As CPoint4More_APIResponse_GetUsers, ByRef strException As String) As Boolean
            ' Set to True only on the single success path, so any other exit, including every
            ' caught exception, returns False.
            Dim bOK As Boolean = False
            ' Cleared first, so a request that fails before parsing leaves Nothing. If parsing
            ' succeeds but the response carries an error code, the parsed object is still handed
            ' back together with False.
            oUsers = Nothing
            Try
                Dim strResponse As String = Nothing
                Dim s As String = ""
                Dim iDatumZeit As Integer
                ' Seconds since the Unix epoch in UTC, e.g. one hour after midnight of 1970-01-01
                ' UTC gives 3600. Assigning the Double rounds fractional seconds rather than
                ' truncating. Beyond Integer.MaxValue seconds, about 68 years after 1970, it
                ' throws OverflowException, caught below.
                iDatumZeit = (TimeZoneInfo.ConvertTimeToUtc(dtDatumZeit) - New DateTime(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds()
                ' Doubled braces are literal braces in String.Format. clientId is inserted
                ' unquoted, so it must be numeric text: client "15" and 3600 give {"clientId": 15,
                ' "lastChangeDateTime":3600}.
                Dim p As String = String.Format("{{""clientId"": {0}, ""lastChangeDateTime"":{1}}}", m_strClientID, CStr(iDatumZeit))

                ' The base URL is part of the format string, so a brace in it makes String.Format
                ' throw, caught below. It must also end with a slash.
                Dim oRequest As HttpWebRequest = CType(HttpWebRequest.Create(String.Format(m_strWebServiceURL & "api/workstationId={0}/GetUsers?ak={1}&p={2}", m_strWorkstationID, m_strAPIKey, p)), HttpWebRequest)
                ' POST is used even though the body is empty; the service reads ak and p from the
                ' query string.
                oRequest.Method = "POST"
                oRequest.ContentType = "application/x-www-form-urlencoded"
                ' The body is empty, so ContentLength is 0. All request data is in the URL.
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(s)
                ' Must be set before GetRequestStream. With an empty s it is 0, and the body
                ' written below has zero bytes.
                oRequest.ContentLength = bytes.Length

                ' Opening and disposing the request stream completes the empty body before
                ' GetResponse sends the request.
                Using RequestStream As Stream = oRequest.GetRequestStream()
                    RequestStream.Write(bytes, 0, bytes.Length)
                End Using

                ' For an HTTP error status, GetResponse throws a WebException. That goes to the
                ' outer Catch, so the service's error body is never parsed into errorInfo.
                Using oResponse As HttpWebResponse = CType(oRequest.GetResponse(), HttpWebResponse)
                    Using ResponseStream As Stream = oResponse.GetResponseStream()
                        ' The response is always decoded as UTF-8, whatever charset the server
                        ' declares.
                        Using Reader As StreamReader = New StreamReader(ResponseStream, System.Text.Encoding.UTF8)
                            strResponse = Reader.ReadToEnd()
                        End Using
                    End Using
                End Using

                ' The nested Try separates parse failures from transport failures. Both are logged
                ' with the same heading and both set strException.
                Dim oointApiResponse_UserDetails As New Converter(Of CPoint4More_APIResponse_GetUsers)
                Try
                    ' If ConvertJSON throws, the assignment does not happen and oUsers stays
                    ' Nothing from the reset above.
                    oUsers = oointApiResponse_UserDetails.ConvertJSON(strResponse)
                    If oUsers IsNot Nothing Then
                        ' In VB, a Nothing error code compares equal to String.Empty, so a missing
                        ' code or missing errorInfo both count as no error.
                        If oUsers.m_oErrorInfo Is Nothing OrElse oUsers.m_oErrorInfo.m_strErrorCode = String.Empty Then
                            If oUsers.m_listUserKeys IsNot Nothing Then
                                bOK = True
                                ' Leaves the Try block without logging. bOK is already True.
                                Exit Try
                            End If
                        End If
                        ' Reached when an error code is set or userKeys is missing. Only the first
                        ' case has a code and message to log.
                        If oUsers.m_oErrorInfo IsNot Nothing Then
                            ' An error code, or errorInfo present without a code but with userKeys
                            ' missing, ends here, and the code and message are appended to the log
                            ' entry.
                            Call schreibeFehlerProtokoll(Me.m_oFehlerProtokoll, "Fehler beim Holen der Liste der geänderten Kundenkarten-Nummern von Point4More:", "Datum/Zeit ab: " & dtDatumZeit.ToString("yyyy-MM-dd HH:mm:ss"), "Fehler: " & oUsers.m_oErrorInfo.m_strErrorCode & " / " & oUsers.m_oErrorInfo.m_strErrorMessage)
                        Else
                            ' No errorInfo and no userKeys: there is no server message to add, so
                            ' the entry has only the heading and start date.
                            Call schreibeFehlerProtokoll(Me.m_oFehlerProtokoll, "Fehler beim Holen der Liste der geänderten Kundenkarten-Nummern von Point4More:", "Datum/Zeit ab: " & dtDatumZeit.ToString("yyyy-MM-dd HH:mm:ss"), "")
                        End If
                    Else
                        ' The converter returned Nothing without throwing.
                        Call schreibeFehlerProtokoll(Me.m_oFehlerProtokoll, "Fehler beim Holen der Liste der geänderten Kundenkarten-Nummern von Point4More:", "Datum/Zeit ab: " & dtDatumZeit.ToString("yyyy-MM-dd HH:mm:ss"), "")
                    End If
                Catch ex As Exception
                    ' strException is assigned only when an exception is caught. For
                    ' protocol-level failures it keeps whatever value the caller passed in.
                    strException = ex.ToString
                    Call schreibeFehlerProtokoll(Me.m_oFehlerProtokoll, "Fehler beim Holen der Liste der geänderten Kundenkarten-Nummern von Point4More:", "Datum/Zeit ab: " & dtDatumZeit.ToString("yyyy-MM-dd HH:mm:ss"), strException)
                End Try

            Catch ex As Exception
                ' Catches failures before parsing: a brace in the base URL, connection errors,
                ' timeouts, HTTP error statuses and the Integer overflow of the timestamp.
                strException = ex.ToString
                Call schreibeFehlerProtokoll(Me.m_oFehlerProtokoll, "Fehler beim Holen der Liste der geänderten Kundenkarten-Nummern von Point4More:", "Datum/Zeit ab: " & dtDatumZeit.ToString("yyyy-MM-dd HH:mm:ss"), strException)
                ' An HTTP error status arrives as a WebException that still holds a response.
                ' Closing it releases the underlying connection.
                Dim oWebEx As WebException = TryCast(ex, WebException)
                If oWebEx IsNot Nothing AndAlso oWebEx.Response IsNot Nothing Then oWebEx.Response.Close()
            End Try

            ' von getUserDetails waere auch dieser return-wert ermittelbar
            Return bOK
        End Function

        ''' <summary>
        ''' Success requires a non-empty userReferenceCode. Rewards and coupons are never requested;
        ''' checkInOnTablet is sent only as the literal true or false.
        ''' </summary>
        Public Function getUserDetails(strKeyCode As String, ByRef oUserDetails As CPoint4More_APIResponse_UserDetails, ByRef strException As String, Optional bCheckInOnTablet As Boolean = False) As Boolean
            Dim bOK As Boolean = False
            ' Same reset as in getUsers. On an error response the parsed object is still returned
            ' alongside False.
            oUserDetails = Nothing
            Try
                Dim strResponse As String = Nothing
                Dim s As String = ""
                ' Always false, so the request never asks for rewards or coupons, whatever the
                ' caller needs.
                Dim strWithRewardsAndCoupons As String = "false"
                Dim strCheckInOnTablet As String = "false"
                ' JSON booleans must be lowercase, and CStr(True) would give "True". The string is
                ' therefore chosen explicitly.
                If bCheckInOnTablet = True Then
                    strCheckInOnTablet = "true"
                End If
                ' keyCode is quoted, clientId is not, e.g. {"keyCode":"A1", "clientId": 15,
                ' "withRewardsAndCoupons": false, "checkInOnTablet": false}.
                Dim p As String = String.Format("{{""keyCode"":""{0}"", ""clientId"": {1}, ""withRewardsAndCoupons"": {2}, ""checkInOnTablet"": {3}}}", strKeyCode, m_strClientID, strWithRewardsAndCoupons, strCheckInOnTablet)
                ' Same request shape as getUsers; only the path segment GetUserDetails and the
                ' content of p differ.
                Dim oRequest As HttpWebRequest = CType(HttpWebRequest.Create(String.Format(m_strWebServiceURL & "api/workstationId={0}/GetUserDetails?ak={1}&p={2}", m_strWorkstationID, m_strAPIKey, p)), HttpWebRequest)
                oRequest.Method = "POST"
                oRequest.ContentType = "application/x-www-form-urlencoded"
                ' s is empty, so the POST body and ContentLength are zero here as well.
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(s)
                oRequest.ContentLength = bytes.Length

                Using RequestStream As Stream = oRequest.GetRequestStream()
                    RequestStream.Write(bytes, 0, bytes.Length)
                End Using

                ' As in getUsers, an HTTP error status throws here and skips parsing.
                Using oResponse As HttpWebResponse = CType(oRequest.GetResponse(), HttpWebResponse)
                    Using ResponseStream As Stream = oResponse.GetResponseStream()
                        Using Reader As StreamReader = New StreamReader(ResponseStream, System.Text.Encoding.UTF8)
                            strResponse = Reader.ReadToEnd()
                        End Using
                    End Using
                End Using

                Dim oointApiResponse_UserDetails As New Converter(Of CPoint4More_APIResponse_UserDetails)
                Try
                    ' A parse exception leaves oUserDetails as Nothing and is logged by the inner
                    ' Catch.
                    oUserDetails = oointApiResponse_UserDetails.ConvertJSON(strResponse)
                    If oUserDetails IsNot Nothing Then
                        ' A Nothing error code counts as no error, as in getUsers.
                        If oUserDetails.m_oErrorInfo Is Nothing OrElse oUserDetails.m_oErrorInfo.m_strErrorCode = String.Empty Then
                            ' prüfe, ob KeyCodeDetails vorhanden
                            If oUserDetails.m_strUserReferenceCode IsNot Nothing AndAlso oUserDetails.m_strUserReferenceCode <> String.Empty Then
                                ' Success depends only on userReferenceCode.
                                ' requestedKeyCodeActive, userStatusCode and userKeys are not
                                ' checked, so an inactive card can still return True.
                                bOK = True
                                Exit Try
                            End If
                        End If
                        ' Log entries for this call carry the card number instead of a date, so
                        ' failures can be matched to the scanned key code.
                        If oUserDetails.m_oErrorInfo IsNot Nothing Then
                            Call schreibeFehlerProtokoll(Me.m_oFehlerProtokoll, "Fehler beim Holen der Kundendaten Point4More:", "KundenkartenNr: " & strKeyCode, "Fehler: " & oUserDetails.m_oErrorInfo.m_strErrorCode & " / " & oUserDetails.m_oErrorInfo.m_strErrorMessage)
                        Else
                            Call schreibeFehlerProtokoll(Me.m_oFehlerProtokoll, "Fehler beim Holen der Kundendaten Point4More:", "KundenkartenNr: " & strKeyCode, "")
                        End If
                    Else
                        ' The converter returned Nothing without throwing.
                        Call schreibeFehlerProtokoll(Me.m_oFehlerProtokoll, "Fehler beim Holen der Kundendaten Point4More:", "KundenkartenNr: " & strKeyCode, "")
                    End If
                Catch ex As Exception
                    strException = ex.ToString
                    Call schreibeFehlerProtokoll(Me.m_oFehlerProtokoll, "Fehler beim Holen der Kundendaten Point4More:", "KundenkartenNr: " & strKeyCode, strException)
                End Try

            Catch ex As Exception
                ' Covers URL formatting, network and HTTP-status failures, exactly as the outer
                ' Catch in getUsers does.
                strException = ex.ToString
                Call schreibeFehlerProtokoll(Me.m_oFehlerProtokoll, "Fehler beim Holen der Kundendaten Point4More:", "KundenkartenNr: " & strKeyCode, strException)
                Dim oWebEx As WebException = TryCast(ex, WebException)
                If oWebEx IsNot Nothing AndAlso oWebEx.Response IsNot Nothing Then oWebEx.Response.Close()
            End Try
            ' ok und keine Exception -> OK
            Return bOK
        End Function

        ''' <summary>
        ''' Unlike the hello again log, WorkstationID and ClientID are always written, even when
        ''' empty. The API key is masked.
        ''' </summary>
        Private Sub schreibeFehlerProtokoll(ByRef oFehlerProtokoll As CTxtProtokoll, strVorgang As String, strZusatzInfo As String, ByVal strFehler As String)
            ' With no log object the method does nothing.
            If oFehlerProtokoll IsNot Nothing Then
                ' Builds a fixed header block. For a key "abc" the key line reads "API-Key: ***";
                ' for an empty or Nothing key it reads "API-Key: " so a missing key can still be
                ' seen.
                Dim strFehlerProt = strVorgang & " " & vbCrLf & "Webservice-URL: " & m_strWebServiceURL & vbCrLf & "API-Key: " & If(String.IsNullOrEmpty(m_strAPIKey), "", "***") & vbCrLf & "WorkstationID: " & m_strWorkstationID & vbCrLf & "ClientID: " & m_strClientID
                ' In VB, Nothing compares equal to String.Empty, so a Nothing value is skipped
                ' just like an empty one.
                If strZusatzInfo <> String.Empty Then
                    strFehlerProt = strFehlerProt & vbCrLf & strZusatzInfo
                End If
                ' The success paths never reach here. Protocol failures pass "" and add no line;
                ' exceptions pass the full ex.ToString text, including the stack trace.
                If strFehler <> String.Empty Then
                    strFehlerProt = strFehlerProt & vbCrLf & strFehler
                End If
                oFehlerProtokoll.WriteLine(strFehlerProt, False, 1, False)
            End If
        End Sub

    End Class

#Region "Get User Details"
    ''' <summary>
    ''' Response of GetUserDetails. The DataMember names must match the service's JSON keys.
    ''' </summary>
    <System.Runtime.Serialization.DataContract(Namespace:="")>
    Public Class CPoint4More_APIResponse_UserDetails
        ''' <summary>
        ''' The Name values are the JSON keys of the GetUserDetails response. The field names
        ''' themselves do not matter for mapping.
        ''' </summary>
        <System.Runtime.Serialization.DataMember(Name:="userReferenceCode")>
        Public m_strUserReferenceCode As String
        ''' <summary>
        ''' Not checked by getUserDetails; callers must inspect it themselves if an inactive card
        ''' should be rejected.
        ''' </summary>
        <System.Runtime.Serialization.DataMember(Name:="requestedKeyCodeActive")>
        Public m_bRequestedKeyCodeActive As Boolean
        <System.Runtime.Serialization.DataMember(Name:="userStatusCode")>
        Public m_strUserStatusCode As String
        <System.Runtime.Serialization.DataMember(Name:="emailAddress")>
        Public m_strEmailAddress As String
        <System.Runtime.Serialization.DataMember(Name:="givenName")>
        Public m_strGivenName As String
        <System.Runtime.Serialization.DataMember(Name:="familyName")>
        Public m_strFamilyName As String
        <System.Runtime.Serialization.DataMember(Name:="streetHouseNo")>
        Public m_strStreetHouseNo As String
        <System.Runtime.Serialization.DataMember(Name:="zipCode")>
        Public m_strZipCode As String
        <System.Runtime.Serialization.DataMember(Name:="city")>
        Public m_strCity As String
        <System.Runtime.Serialization.DataMember(Name:="countryCode")>
        Public m_strCountryCode As String
        <System.Runtime.Serialization.DataMember(Name:="genderCode")>
        Public m_strGenderCode As String
        ''' <summary>
        ''' birthdate is a nested object mapped to CPoint4More_Birthdate, not a plain date string.
        ''' </summary>
        <System.Runtime.Serialization.DataMember(Name:="birthdate")>
        Public m_oBirthdate As CPoint4More_Birthdate
        <System.Runtime.Serialization.DataMember(Name:="phoneNumber")>
        Public m_strPhoneNumber As String
        ''' <summary>
        ''' Uses the same key type as the GetUsers response, so one card holder may list several key
        ''' codes.
        ''' </summary>
        <System.Runtime.Serialization.DataMember(Name:="userKeys")>
        Public m_listUserKeys As List(Of CPoint4More_UserKey)
        <System.Runtime.Serialization.DataMember(Name:="successInfo")>
        Public m_oSuccessInfo As CPoint4More_SuccessInfo
        ''' <summary>
        ''' getUserDetails reads m_strErrorCode and m_strErrorMessage from this object to decide
        ''' success and to build the log text.
        ''' </summary>
        <System.Runtime.Serialization.DataMember(Name:="errorInfo")>
        Public m_oErrorInfo As CPoint4More_ErrorInfo
        <System.Runtime.Serialization.DataMember(Name:="requestInfo")>
        Public m_oRequestInfo As CPoint4More_RequestInfo
    End Class
#End Region


#Region "get Keycodes"
    ''' <summary>
    ''' Holds a user's reference code, status and keys. Unlike the other response types here, it has
    ''' no successInfo or errorInfo member.
    ''' </summary>
    <System.Runtime.Serialization.DataContract(Namespace:="")>
    Public Class CPoint4More_APIResponse_KeyCodes
        <System.Runtime.Serialization.DataMember(Name:="userReferenceCode")>
        Public m_strUserReferenceCode As String
        <System.Runtime.Serialization.DataMember(Name:="userStatusCode")>
        Public m_strUserStatusCode As String
        <System.Runtime.Serialization.DataMember(Name:="userKeys")>
        Public m_listUserKeys As List(Of CPoint4More_UserKey)
        <System.Runtime.Serialization.DataMember(Name:="requestInfo")>
        Public m_oRequestInfo As CPoint4More_RequestInfo
    End Class

    ''' <summary>
    ''' One card or key of a user. It is shared by the GetUsers, GetUserDetails and KeyCodes
    ''' responses.
    ''' </summary>
    <System.Runtime.Serialization.DataContract(Namespace:="")>
    Public Class CPoint4More_UserKey
        <System.Runtime.Serialization.DataMember(Name:="keyCode")>
        Public m_strKeyCode As String
        <System.Runtime.Serialization.DataMember(Name:="keyType")>
        Public m_strKeyType As String
        ''' <summary>
        ''' Set to False when declared, so a key counts as inactive unless the value is set to true.
        ''' </summary>
        <System.Runtime.Serialization.DataMember(Name:="active")>
        Public m_bActive As Boolean = False
        <System.Runtime.Serialization.DataMember(Name:="primaryKeyCode")>
        Public m_bPrimaryKeyCode As Boolean = False
    End Class

    ''' <summary>
    ''' Response of GetUsers. Only the key codes of changed users are returned, not their details.
    ''' </summary>
    <System.Runtime.Serialization.DataContract(Namespace:="")>
    Public Class CPoint4More_APIResponse_GetUsers
        ''' <summary>
        ''' getUsers returns True only when this list is present. An empty list is also success, and
        ''' means no changes since the given time.
        ''' </summary>
        <System.Runtime.Serialization.DataMember(Name:="userKeys")>
        Public m_listUserKeys As List(Of CPoint4More_UserKey)
        <System.Runtime.Serialization.DataMember(Name:="successInfo")>
        Public m_oSuccessInfo As CPoint4More_SuccessInfo
        ''' <summary>
        ''' getUsers treats a missing errorInfo, or one whose code is Nothing or empty, as no error.
        ''' </summary>
        <System.Runtime.Serialization.DataMember(Name:="errorInfo")>
        Public m_oErrorInfo As CPoint4More_ErrorInfo
        <System.Runtime.Serialization.DataMember(Name:="requestInfo")>
        Public m_oRequestInfo As CPoint4More_RequestInfo
    End Class
#End Region

#Region "Arts Response"
    ''' <summary>
    ''' Response type carrying point and revenue totals for a workstation, with the same
    ''' successInfo, errorInfo and requestInfo members as the other responses.
    ''' </summary>
    <System.Runtime.Serialization.DataContract(Namespace:="")>
    Public Class CPoint4More_ArtsResponse
        <System.Runtime.Serialization.DataMember(Name:="workstationId")>
        Public m_strWorkstationId As String
        ''' <summary>
        ''' Points are whole numbers, while the revenue below is a Double.
        ''' </summary>
        <System.Runtime.Serialization.DataMember(Name:="totalPoints")>
        Public m_iTotalPoints As Integer
        <System.Runtime.Serialization.DataMember(Name:="totalRevenue")>
        Public m_dTotalRevenue As Double
        <System.Runtime.Serialization.DataMember(Name:="pointRelevant")>
        Public m_bPointRelevant As Boolean
        ''' <summary>
        ''' Despite its prefix, this field is declared as Integer, so the JSON value is expected to
        ''' be a whole number.
        ''' </summary>
        <System.Runtime.Serialization.DataMember(Name:="extendedRevenueFactsId")>
        Public m_dExtendedRevenueFactsId As Integer
        <System.Runtime.Serialization.DataMember(Name:="successInfo")>
        Public m_oSuccessInfo As CPoint4More_SuccessInfo
        <System.Runtime.Serialization.DataMember(Name:="errorInfo")>
        Public m_oErrorInfo As CPoint4More_ErrorInfo
        <System.Runtime.Serialization.DataMember(Name:="requestInfo")>
        Public m_oRequestInfo As CPoint4More_RequestInfo
    End Class

#End Region


End Namespace
