' Wraps a tenant-scoped JSON web service for session handling, customer lookups, purchase and
' receipt upload, and store maintenance. Each public operation builds a relative resource path and
' an error-log heading, then hands them to one of two transport methods: one built on
' HttpWebRequest and one built on RestSharp. Both transport methods add the tenant header and,
' except for login, the bearer header. They also record the outcome in a fresh
' CBRGCRMApp_RequestResult and write failures to the shared text protocol. The session token,
' expiration and refresh token live in fields that Login and Refresh set and HISLogout clears, so
' HISLogin has to succeed before other calls can carry a current bearer token. Shared helpers
' convert customer ids between the dashed 36-character form and the plain 32-character form, and
' read receipt numbers out of file names.
Imports System.Net
Imports System.IO
Imports MiroRo.Misc
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace BRGCRMApp
''' <summary>
''' Session fields are read and written without any locking, so all calls made through one instance
''' share one token and one expiration.
''' </summary>
Public Class CBRGCRMApp

#Region "Felder und Constructor"

    ''' <summary>
    ''' The constructor makes this end with "/", so relative resource paths can be appended
    ''' directly.
    ''' </summary>
    Private m_strWebServiceURL As String = ""
    Private m_strAPIKey As String = ""
    Private m_strUsername As String = ""
    Private m_strPassword As String = ""
    ''' <summary>
    ''' This field, m_strLoginExpiration and m_strLoginRefreshToken are set together by Login and
    ''' Refresh and cleared together by HISLogout.
    ''' </summary>
    Private m_strLoginToken As String = ""
    ''' <summary>
    ''' An empty value is how the class recognizes that no session exists: HISLogin, HISLogout and
    ''' the refresh step all test this field.
    ''' </summary>
    Private m_strLoginExpiration As String = ""
    Private m_strLoginRefreshToken As String = ""
    ''' <summary>
    ''' Timeout in milliseconds for both transport paths, so 10000 allows ten seconds per request.
    ''' </summary>
    Private s_iTimeOut As Integer = 10000
    ''' <summary>
    ''' When this is Nothing, both log writers do nothing, and failures are then visible only
    ''' through the returned request result.
    ''' </summary>
    Private m_oFehlerProtokoll As CTxtProtokoll = Nothing
    ''' <summary>
    ''' When True, both transport methods write the URL, the request body and the response body to
    ''' the protocol.
    ''' </summary>
    Private m_bDebug As Boolean = False

    Public Const IniSection As String = "BRGCRMApp"
    Public Const CryptoKey As String = "CRYPTO_KEY_PLACEHOLDER"

    ''' <summary>
    ''' Only stores the connection data; no network call happens until HISLogin. strWebServiceURL
    ''' must not be Nothing, because EndsWith is called on it. The protocol reference is kept, so
    ''' the caller's protocol object receives all later entries.
    ''' </summary>
    Public Sub New(ByVal strWebServiceURL As String, ByVal strAPIKey As String, ByVal strUsername As String, ByVal strPassword As String,
                   ByRef oFehlerProtokoll As CTxtProtokoll, ByVal bDebug As Boolean)
        m_strWebServiceURL = strWebServiceURL
        ' Example: a base ending in "api" becomes "api/", so appending "crm/Store" gives
        ' "api/crm/Store" and not "apicrm/Store".
        If Not m_strWebServiceURL.EndsWith("/") Then m_strWebServiceURL &= "/"
        m_strAPIKey = strAPIKey
        m_strUsername = strUsername
        m_strPassword = strPassword
        m_oFehlerProtokoll = oFehlerProtokoll
        m_bDebug = bDebug
    End Sub

#End Region

#Region "Hilfsfunktionen Kunden-IDs und Belege"

    ''' <summary>
    ''' Removes the four hyphens only when the input is 36 characters long and has hyphens at
    ''' positions 8, 13, 18 and 23. Every other input, including a dashed string with hyphens
    ''' elsewhere, comes back unchanged. Nothing input throws on Length.
    ''' </summary>
    Public Shared Function makeCustomerUserIdHIS(ByVal strCustomerUserIdCRM As String) As String
        Dim strRetVal As String

        If strCustomerUserIdCRM.Length = 36 AndAlso strCustomerUserIdCRM.Substring(8, 1) = "-" AndAlso strCustomerUserIdCRM.Substring(13, 1) = "-" AndAlso
           strCustomerUserIdCRM.Substring(18, 1) = "-" AndAlso strCustomerUserIdCRM.Substring(23, 1) = "-" Then
            ' Joins the 8, 4, 4, 4 and 12 character groups in order, so
            ' "aaaaaaaa-bbbb-cccc-dddd-eeeeeeeeeeee" becomes "aaaaaaaabbbbccccddddeeeeeeeeeeee".
            strRetVal = strCustomerUserIdCRM.Substring(0, 8) & strCustomerUserIdCRM.Substring(9, 4) & strCustomerUserIdCRM.Substring(14, 4) & strCustomerUserIdCRM.Substring(19, 4) & strCustomerUserIdCRM.Substring(24)
        Else
            strRetVal = strCustomerUserIdCRM
        End If

        Return strRetVal
    End Function

    ''' <summary>
    ''' Reverses makeCustomerUserIdHIS. Any 32-character string is split into groups of 8, 4, 4, 4
    ''' and 12 and joined with hyphens, without checking which characters it holds; other lengths
    ''' pass through, so a dashed id given here stays as it is.
    ''' </summary>
    Public Shared Function makeCustomerUserIdCRM(ByVal strCustomerUserIdHIS As String) As String
        Dim strRetVal As String

        If strCustomerUserIdHIS.Length = 32 Then
            ' Example: "aaaaaaaabbbbccccddddeeeeeeeeeeee" becomes
            ' "aaaaaaaa-bbbb-cccc-dddd-eeeeeeeeeeee", which converts back to the same 32
            ' characters.
            strRetVal = String.Format("{0}-{1}-{2}-{3}-{4}", strCustomerUserIdHIS.Substring(0, 8), strCustomerUserIdHIS.Substring(8, 4), strCustomerUserIdHIS.Substring(12, 4), strCustomerUserIdHIS.Substring(16, 4), strCustomerUserIdHIS.Substring(20))
        Else
            strRetVal = strCustomerUserIdHIS
        End If

        Return strRetVal
    End Function

    ''' <summary>
    ''' Reads the number between the second and third underscore of names laid out as
    ''' "Beleg_XXX_&lt;number&gt;_...", looking only at the file name part of a path. It returns 0
    ''' when the prefix does not match, when no underscore follows the number, or when that segment
    ''' is not an integer. Example: "Beleg_001_12345_a.json" gives 12345.
    ''' </summary>
    Public Shared Function getVorgangNr(ByVal strDateiName As String) As Integer
        Dim iVorgangNr As Integer = 0
        Dim strName As String = Path.GetFileName(strDateiName)

        ' "Beleg_" fills positions 0 to 5 and the three-character group fills 6 to 8, so the
        ' second underscore must be at position 9. A name that starts with "Beleg_" but is shorter
        ' than 10 characters makes Substring throw, because AndAlso only skips the test for other
        ' prefixes.
        If strName.StartsWith("Beleg_") AndAlso strName.Substring(9, 1) = "_" Then
            ' Drops everything up to and including the second underscore, so
            ' "Beleg_001_12345_a.json" leaves "12345_a.json".
            strName = strName.Substring(10)
            If strName.Contains("_") Then
                strName = strName.Substring(0, strName.IndexOf("_"))
                ' IsNumeric accepts forms that Integer.TryParse rejects, such as "12.5" or numbers
                ' too large for Integer. In those cases TryParse sets iVorgangNr to 0, which is
                ' the same result as no match.
                If IsNumeric(strName) Then
                    Integer.TryParse(strName, iVorgangNr)
                End If
            End If
        End If

        Return iVorgangNr
    End Function

    ''' <summary>
    ''' Builds "XXX/&lt;number&gt;" from the same layout as getVorgangNr, but keeps the number
    ''' segment as text without checking that it is numeric. Example: "Beleg_001_12345_a.json" gives
    ''' "001/12345". Names without the prefix give "".
    ''' </summary>
    Public Shared Function getReceiptNumber(ByVal strDateiName As String) As String
        Dim strReceiptNumber As String = ""
        Dim strName As String = Path.GetFileName(strDateiName)

        If strName.StartsWith("Beleg_") AndAlso strName.Substring(9, 1) = "_" Then
            ' The three characters at positions 6 to 8 become the part before the slash.
            strReceiptNumber = strName.Substring(6, 3) & "/"
            strName = strName.Substring(10)
            If strName.Contains("_") Then
                strName = strName.Substring(0, strName.IndexOf("_"))
                strReceiptNumber &= strName
            Else
                ' With no underscore after the number, the part already built is discarded, so a
                ' name like "Beleg_001_12345" gives "" and not "001/12345".
                strReceiptNumber = ""
            End If
        End If

        Return strReceiptNumber
    End Function

    ''' <summary>
    ''' Removes the slash from getReceiptNumber's result, so "001/12345" becomes "00112345". An
    ''' unmatched name stays "".
    ''' </summary>
    Public Shared Function getExternalIdentifier(ByVal strDateiName As String) As String
        Return getReceiptNumber(strDateiName).Replace("/", "")
    End Function

#End Region

#Region "Properties"

    Public ReadOnly Property WebServiceURL() As String
        Get
            Return m_strWebServiceURL
        End Get
    End Property

    Public ReadOnly Property APIKey() As String
        Get
            Return m_strAPIKey
        End Get
    End Property

    Public ReadOnly Property Username() As String
        Get
            Return m_strUsername
        End Get
    End Property

    Public ReadOnly Property Password() As String
        Get
            Return m_strPassword
        End Get
    End Property

    ''' <summary>
    ''' Bearer token sent with every request except login. It is empty before the first successful
    ''' HISLogin and after HISLogout.
    ''' </summary>
    Public ReadOnly Property LoginToken() As String
        Get
            Return m_strLoginToken
        End Get
    End Property

    ''' <summary>
    ''' Expiration text exactly as the service returned it. HISLogin compares it as a string with
    ''' ISO 8601 timestamps it computes itself.
    ''' </summary>
    Public ReadOnly Property LoginExpiration() As String
        Get
            Return m_strLoginExpiration
        End Get
    End Property

#End Region

#Region "GLOBALE FUNKTIONEN"

    ''' <summary>
    ''' Sends one synchronous request through HttpWebRequest and returns True only for status 200 or
    ''' 201. Exceptions are caught, stored in the result and logged, and never reach the caller. The
    ''' result separates three states: attempted (m_bExecuteRequest), response received
    ''' (m_bExecuteRequestSuccess) and status accepted (m_bRequestSuccess).
    ''' </summary>
    Private Function executeWebRequest(ByVal strVorgang As String, ByVal strZusatzinfo As String, ByVal strURLExtention As String, ByVal strMethod As String,
                                       ByVal oRequestObject As JObject, ByRef oRequestResult As CBRGCRMApp_RequestResult) As Boolean
        ' The ByRef result is always replaced by a new object, so a result object the caller
        ' passed in is never changed.
        oRequestResult = New CBRGCRMApp_RequestResult()

        oRequestResult.m_bExecuteRequest = True
        ' The process-wide SecurityProtocol value is captured here and written back in Finally, so
        ' after the call it is the same as before, whether or not the request threw.
        Dim iOriginalSecurityProtocol As SecurityProtocolType = ServicePointManager.SecurityProtocol
        Dim oWebrequest As HttpWebRequest = Nothing
        Dim strContentRequest As String = ""
        Try
            If m_bDebug Then
                schreibeFehlerProtokollDebug("Request: " & vbNewLine & m_strWebServiceURL & strURLExtention)
            End If

            Call AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(True)

            oWebrequest = WebRequest.Create(m_strWebServiceURL & strURLExtention)
            oWebrequest.Headers.Add("X-Tenant-ID", m_strAPIKey)
            ' A login has no token yet, so only paths that start with "identity/login" (in any
            ' letter case) go without the Authorization header. Refresh and Logout still send the
            ' current bearer.
            If Not strURLExtention.ToLower.StartsWith("identity/login") Then
                oWebrequest.Headers.Add("Authorization", "Bearer " & m_strLoginToken)
            End If
            ' Receipt upload paths, such as "crm/PurchaseReceipt/UploadByExternalIdentifier" once
            ' lowercased, are sent by executeRestSharpRequest, which attaches the file. Here they
            ' return False before anything is sent, with only m_bExecuteRequest set in the result.
            If strURLExtention.ToLower.StartsWith("crm/purchasereceipt/upload") Then
                Return False
            End If
            oWebrequest.ContentType = "application/json"
            oWebrequest.Method = strMethod
            oWebrequest.Timeout = s_iTimeOut
            oWebrequest.Credentials = CredentialCache.DefaultCredentials

            ' Serialized before the method is checked, so the error handler and the debug log can
            ' both refer to the same request object.
            strContentRequest = JsonConvert.SerializeObject(oRequestObject, Formatting.None)

            ' GET requests never get a body, and an empty serialization is not written either.
            If strMethod = "POST" OrElse strMethod = "PUT" Then
                If Not strContentRequest Is Nothing AndAlso strContentRequest <> String.Empty Then
                    ' UTF8Encoding(False) writes no byte order mark, so the body starts directly
                    ' with the JSON text.
                    Using streamWriter As StreamWriter = New StreamWriter(oWebrequest.GetRequestStream(), New System.Text.UTF8Encoding(False))
                        streamWriter.Write(strContentRequest)
                    End Using
                    If m_bDebug Then
                        ' getLogText masks password and token values, so a login or refresh body
                        ' appears in the debug log without its secrets.
                        schreibeFehlerProtokollDebug(getLogText(oRequestObject))
                    End If
                End If
            End If

            ' GetResponse() has to be called after GetRequestStream()
            Dim oHttpWebResponse As HttpWebResponse = oWebrequest.GetResponse()
            ' With HttpWebRequest, error statuses such as 4xx and 5xx come out of GetResponse as a
            ' WebException. Code here therefore sees only non-error statuses, and a code such as
            ' 204 still leaves m_bRequestSuccess False.
            oRequestResult.m_iStatusCode = oHttpWebResponse.StatusCode()
            oRequestResult.m_bExecuteRequestSuccess = True
            oRequestResult.m_bRequestSuccess = (oHttpWebResponse.StatusCode = HttpStatusCode.OK OrElse oHttpWebResponse.StatusCode = HttpStatusCode.Created)
            ' A failure while reading the body is ignored. m_strResponseString then stays Nothing,
            ' which is what the callers' converters receive.
            Try
                Using oStreamReader = New StreamReader(oHttpWebResponse.GetResponseStream(), System.Text.Encoding.UTF8)
                    oRequestResult.m_strResponseString = oStreamReader.ReadToEnd()
                    oStreamReader.Close()
                End Using
            Catch ex As Exception
            End Try
            If m_bDebug Then
                ' The response is first parsed so it can be masked and indented. A body that is
                ' not JSON falls into the Catch and is logged as it came.
                Try
                    schreibeFehlerProtokollDebug("Response: " & If(oRequestResult.m_strResponseString Is Nothing, "nothing", "" & vbNewLine & getLogText(JToken.Parse(oRequestResult.m_strResponseString))))
                Catch
                    schreibeFehlerProtokollDebug("Response: " & vbNewLine & If(oRequestResult.m_strResponseString Is Nothing, "nothing", "" & vbNewLine & oRequestResult.m_strResponseString))
                End Try
            End If

        Catch ex As WebException
            ' The WebException object is kept so callers can read the HTTP response it carries,
            ' for example to tell a 401 from a timeout. m_iStatusCode is not set on this path.
            oRequestResult.m_oWebException = ex
            oRequestResult.m_strException = ex.ToString()
            executeWebRequest_handleException(oRequestResult.m_strException, oWebrequest, oRequestObject, strVorgang, strZusatzinfo)
        Catch ex As Exception
            ' Any other failure, such as an invalid URI from Create or a stream error, is stored
            ' as text only.
            oRequestResult.m_strException = ex.ToString()
            executeWebRequest_handleException(oRequestResult.m_strException, oWebrequest, oRequestObject, strVorgang, strZusatzinfo)
        Finally
            ServicePointManager.SecurityProtocol = iOriginalSecurityProtocol
        End Try

        Return oRequestResult.m_bRequestSuccess
    End Function


    ''' <summary>
    ''' Builds one log entry from the exception text, the request's URI, content type, method and
    ''' timeout, and the masked body. Each part has its own Try, so failing to add one detail never
    ''' loses the exception text. oWebrequest is Nothing when WebRequest.Create itself threw.
    ''' </summary>
    Private Sub executeWebRequest_handleException(ByVal strException As String, ByVal oWebrequest As WebRequest, ByVal oRequestObject As JObject,
                                                  ByVal strVorgang As String, ByVal strZusatzinfo As String)

        Dim strFehlerRequest As String = strException
        If Not oWebrequest Is Nothing Then
            Try
                strFehlerRequest &= vbNewLine & "WebRequest.RequestUri: " & oWebrequest.RequestUri.ToString()
                strFehlerRequest &= vbNewLine & "WebRequest.ContentType: " & oWebrequest.ContentType
                strFehlerRequest &= vbNewLine & "WebRequest.Method: " & oWebrequest.Method
                strFehlerRequest &= vbNewLine & "WebRequest.Timeout: " & oWebrequest.Timeout.ToString
            Catch

            End Try
        End If
        If Not oRequestObject Is Nothing Then
            Try
                strFehlerRequest &= vbNewLine & "Request: " & vbNewLine & getLogText(oRequestObject)
            Catch

            End Try
        End If
        Call schreibeFehlerProtokoll(strVorgang, strZusatzinfo, strFehlerRequest)
    End Sub

    ' Passwords and tokens are not written to the log
    Private Shared Function getLogText(ByVal oToken As JToken) As String
        If oToken Is Nothing Then Return "null"
        ' Works on a deep clone, so masking never changes the request object that is still being
        ' used for sending and error logging.
        Dim oCopy As JToken = oToken.DeepClone()
        Dim oContainer As JContainer = TryCast(oCopy, JContainer)
        If Not oContainer Is Nothing Then
            ' ToList takes a snapshot first, because replacing property values while Descendants
            ' is being enumerated would change the sequence being walked.
            For Each oProperty As JProperty In oContainer.Descendants().OfType(Of JProperty)().ToList()
                Dim strName As String = oProperty.Name.ToLower()
                ' Property names are matched as lowercase substrings at any depth, so "password",
                ' "newPassword", "token" and "refreshToken" are all replaced by "***". A token
                ' that is not a container, such as a plain string value, comes back unmasked.
                If strName.Contains("password") OrElse strName.Contains("token") Then
                    oProperty.Value = New JValue("***")
                End If
            Next
        End If
        Return oCopy.ToString(Newtonsoft.Json.Formatting.Indented)
    End Function


    ''' <summary>
    ''' The RestSharp counterpart of executeWebRequest, with the same result flags and error
    ''' handling. It adds two things: query parameters from dictParams, and, for receipt uploads, a
    ''' file part read from disk. For upload paths the given JSON object is read as a file
    ''' description and is not sent as a body.
    ''' </summary>
    Private Function executeRestSharpRequest(ByVal strVorgang As String, ByVal strZusatzinfo As String, ByVal strURLExtention As String, ByVal iMethod As RestSharp.Method,
                                             ByVal dictParams As Dictionary(Of String, String), ByVal oRequestObject As JObject, ByRef oRequestResult As CBRGCRMApp_RequestResult) As Boolean
        oRequestResult = New CBRGCRMApp_RequestResult()

        oRequestResult.m_bExecuteRequest = True
        Dim oPurchaseReceiptInfo As CBRGCRMApp_PurchaseReceiptInfo = Nothing
        Dim iOriginalSecurityProtocol As SecurityProtocolType = ServicePointManager.SecurityProtocol
        Dim oRestClient As RestSharp.RestClient = Nothing
        Dim oRestRequest As RestSharp.RestRequest = Nothing
        Try
            If m_bDebug Then
                schreibeFehlerProtokollDebug("Request: " & vbNewLine & m_strWebServiceURL & strURLExtention)
            End If

            Call AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(True)

            ' The client holds the base URL and the request holds the path relative to it, so the
            ' trailing slash added in the constructor keeps the two joined correctly.
            oRestClient = New RestSharp.RestClient(m_strWebServiceURL)
            oRestRequest = New RestSharp.RestRequest(strURLExtention, iMethod)
            oRestRequest.AddHeader("X-Tenant-ID", m_strAPIKey)
            If Not strURLExtention.ToLower.StartsWith("identity/login") Then
                oRestRequest.AddHeader("Authorization", "Bearer " & m_strLoginToken)
            End If
            If strURLExtention.ToLower.StartsWith("crm/purchasereceipt/upload") Then
                Try
                    ' The JSON object is mapped back to CBRGCRMApp_PurchaseReceiptInfo to get the
                    ' file name and content type. If that mapping fails, oPurchaseReceiptInfo
                    ' stays Nothing and the object is kept, so a PUT then sends it as a JSON body
                    ' with no file.
                    oPurchaseReceiptInfo = JsonConvert.DeserializeObject(Of CBRGCRMApp_PurchaseReceiptInfo)(oRequestObject.ToString())
                    ' Cleared so the POST/PUT branch below adds no JSON body next to the file.
                    oRequestObject = Nothing
                Catch ex As Exception
                End Try
            End If
            oRestRequest.Method = iMethod
            oRestRequest.Timeout = s_iTimeOut
            oRestRequest.Credentials = CredentialCache.DefaultCredentials

            ' Each pair becomes a query parameter added through RestSharp, rather than being
            ' formatted into the path as the executeWebRequest callers do.
            If Not dictParams Is Nothing AndAlso dictParams.Count > 0 Then
                For Each oParamKey As KeyValuePair(Of String, String) In dictParams
                    oRestRequest.AddQueryParameter(oParamKey.Key, oParamKey.Value)
                Next
            End If

            If iMethod = RestSharp.Method.POST OrElse iMethod = RestSharp.Method.PUT Then
                If Not oRequestObject Is Nothing Then
                    oRestRequest.AddJsonBody(oRequestObject)
                    If m_bDebug Then
                        schreibeFehlerProtokollDebug(JsonConvert.SerializeObject(oRequestObject, Formatting.Indented))
                    End If
                End If
            End If
            ' The whole file is read into memory and attached under the form name "file" with its
            ' own file name. A missing or locked file throws here; the Catch below logs it and the
            ' call returns False.
            If iMethod = RestSharp.Method.PUT AndAlso Not oPurchaseReceiptInfo Is Nothing Then
                oRestRequest.AddFile("file", File.ReadAllBytes(oPurchaseReceiptInfo.m_strFileName), Path.GetFileName(oPurchaseReceiptInfo.m_strFileName), oPurchaseReceiptInfo.m_strContentType)
                If m_bDebug Then
                    schreibeFehlerProtokollDebug(JsonConvert.SerializeObject(oRequestObject, Formatting.Indented))
                End If
            End If
            ' Execute reports error statuses through the response rather than throwing them. So
            ' m_bExecuteRequestSuccess becomes True for any response handled here, and only
            ' m_bRequestSuccess reflects whether the status was 200 or 201.
            Dim oRestResponse As RestSharp.IRestResponse = oRestClient.Execute(oRestRequest)
            oRequestResult.m_iStatusCode = oRestResponse.StatusCode()
            oRequestResult.m_bExecuteRequestSuccess = True
            oRequestResult.m_bRequestSuccess = (oRestResponse.StatusCode = HttpStatusCode.OK OrElse oRestResponse.StatusCode = HttpStatusCode.Created)
            Try
                ' Content holds the body as text. It is stored unparsed, so conversion stays with
                ' the caller, as on the HttpWebRequest path.
                oRequestResult.m_strResponseString = oRestResponse.Content
            Catch ex As Exception
            End Try
            If m_bDebug Then
                Try
                    schreibeFehlerProtokollDebug("Response: " & If(oRequestResult.m_strResponseString Is Nothing, "nothing", "" & vbNewLine & JToken.Parse(oRequestResult.m_strResponseString).ToString(Newtonsoft.Json.Formatting.Indented)))
                Catch
                    schreibeFehlerProtokollDebug("Response: " & vbNewLine & If(oRequestResult.m_strResponseString Is Nothing, "nothing", "" & vbNewLine & oRequestResult.m_strResponseString))
                End Try
            End If

        Catch ex As WebException
            ' Same split as in executeWebRequest: a WebException is stored as an object as well as
            ' text, and any other exception only as text.
            oRequestResult.m_oWebException = ex
            oRequestResult.m_strException = ex.ToString()
            executeRequest_RestSharp_handleException(oRequestResult.m_strException, oRestClient, oRestRequest, oRequestObject, strVorgang, strZusatzinfo)
        Catch ex As Exception
            oRequestResult.m_strException = ex.ToString()
            executeRequest_RestSharp_handleException(oRequestResult.m_strException, oRestClient, oRestRequest, oRequestObject, strVorgang, strZusatzinfo)
        Finally
            ServicePointManager.SecurityProtocol = iOriginalSecurityProtocol
        End Try

        Return oRequestResult.m_bRequestSuccess
    End Function

    ''' <summary>
    ''' Builds the log entry for the RestSharp path from the exception text, base URL, resource,
    ''' parameters, files, method, timeout and request body. The whole request section sits in one
    ''' Try, so a failure there drops the rest of that section but keeps the exception text and the
    ''' body.
    ''' </summary>
    Private Sub executeRequest_RestSharp_handleException(ByVal strException As String, ByVal oRestClient As RestSharp.RestClient, ByVal oRestRequest As RestSharp.RestRequest,
                                                         ByVal oRequestObject As JObject, ByVal strVorgang As String, ByVal strZusatzinfo As String)

        Dim strFehlerRequest As String = strException
        If Not oRestRequest Is Nothing Then
            Try
                strFehlerRequest &= vbNewLine & "RestClient.BaseUrl: " & oRestClient.BaseUrl.ToString()
                strFehlerRequest &= vbNewLine & "RestRequest.Resource: " & oRestRequest.Resource
                If Not oRestRequest.Parameters Is Nothing AndAlso oRestRequest.Parameters.Count > 0 Then
                    ' The first parameter goes on the labelled line and the rest are indented
                    ' beneath it as name=value, so every parameter RestSharp holds for the request
                    ' appears one per line.
                    strFehlerRequest &= vbNewLine & "RestRequest.Parameters: " & oRestRequest.Parameters(0).Name & "=" & oRestRequest.Parameters(0).Value.ToString()
                    For iIndex As Integer = 1 To oRestRequest.Parameters.Count - 1
                        strFehlerRequest &= vbNewLine & "                        " & oRestRequest.Parameters(iIndex).Name & "=" & oRestRequest.Parameters(iIndex).Value.ToString()
                    Next
                End If
                If Not oRestRequest.Files Is Nothing AndAlso oRestRequest.Files.Count > 0 Then
                    ' Files are listed by form name and file name only, never by content.
                    strFehlerRequest &= vbNewLine & "RestRequest.Files: " & oRestRequest.Files(0).Name & "=" & oRestRequest.Files(0).FileName.ToString()
                    For iIndex As Integer = 1 To oRestRequest.Files.Count - 1
                        strFehlerRequest &= vbNewLine & "                        " & oRestRequest.Files(iIndex).Name & "=" & oRestRequest.Files(iIndex).FileName.ToString()
                    Next
                End If
                strFehlerRequest &= vbNewLine & "RestRequest.Method: " & oRestRequest.Method.ToString()
                strFehlerRequest &= vbNewLine & "RestRequest.Timeout: " & oRestRequest.Timeout.ToString
            Catch

            End Try
        End If
        If Not oRequestObject Is Nothing Then
            Try
                strFehlerRequest &= vbNewLine & "Request: " & vbNewLine & oRequestObject.ToString(Newtonsoft.Json.Formatting.Indented)
            Catch

            End Try
        End If
        Call schreibeFehlerProtokoll(strVorgang, strZusatzinfo, strFehlerRequest)
    End Sub

#End Region

#Region "AUTHENTICATE"

    ''' <summary>
    ''' Makes sure a usable session exists and returns True when one does afterwards. In order, it
    ''' reuses a session with more than four hours left, logs out when less than two hours are left
    ''' or bForce is set, tries Refresh while a session is still recorded, and falls back to a full
    ''' Login.
    ''' </summary>
    Public Function HISLogin(ByRef oRequestResult As CBRGCRMApp_RequestResult, Optional bForce As Boolean = False) As Boolean
        Dim bRetVal As Boolean = False
        Dim strNow As String
        Dim strNowP2 As String
        Dim dateValue As DateTime
        oRequestResult = Nothing

        ' Both thresholds are computed in UTC and written in the "o" round-trip format, for
        ' example "...T14:00:00.0000000Z", so they can be compared as text with the stored
        ' expiration.
        dateValue = TimeZoneInfo.ConvertTimeToUtc(DateTime.Now)
        dateValue = dateValue.AddHours(4)
        strNow = dateValue.ToString("o")

        dateValue = TimeZoneInfo.ConvertTimeToUtc(DateTime.Now)
        dateValue = dateValue.AddHours(2)
        strNowP2 = dateValue.ToString("o")


        ' Is the login still valid for more than 4 hours? => no need for refresh => return true
        If Not bForce AndAlso m_strLoginExpiration <> String.Empty AndAlso strNow < m_strLoginExpiration Then
            ' The text comparison matches time order only while the stored expiration uses the
            ' same ISO 8601 layout and time zone. Example: an expiration at 15:00Z, checked at
            ' 10:00Z, is later than 14:00Z, so the session is reused. The returned result is new
            ' and empty, since no request was sent.
            oRequestResult = New CBRGCRMApp_RequestResult
            Return True
        End If

        ' login is expiring in less than 2 hours (or forced) => logout, a new login follows
        If m_strLoginExpiration <> String.Empty AndAlso (bForce OrElse strNowP2 >= m_strLoginExpiration) Then
            ' Example at 10:00Z. An expiration at 11:30Z is before 12:00Z, so the session is
            ' logged out; the fields are cleared, the refresh below is skipped and a full Login
            ' follows. An expiration at 13:00Z is neither reused (14:00 is later) nor logged out
            ' (12:00 is earlier), so Refresh runs. The logout's own result is discarded.
            Call HISLogout(Nothing, False)
        End If

        ' refresh token
        If m_strLoginExpiration <> String.Empty Then
            oRequestResult = Nothing
            ' Refresh sends the old token and refresh token, which is why it only runs while a
            ' session is still recorded.
            bRetVal = Refresh(oRequestResult)
        End If
        ' login token anyway (on first call or when refresh token has failed)
        If Not bRetVal Then
            oRequestResult = Nothing
            ' Also the only path taken on the first call, when no expiration has been stored yet.
            bRetVal = Login(oRequestResult)
        End If

        Return bRetVal
    End Function

    Public Function HISLogin(Optional bForce As Boolean = False) As Boolean
        ' Passes Nothing into the ByRef parameter, so the request result is discarded and only the
        ' Boolean is returned.
        Return HISLogin(Nothing, bForce)
    End Function


    ''' <summary>
    ''' Posts the configured credentials. Only a response that converts to an object with a
    ''' non-empty token stores the new token, expiration and refresh token. On any failure the
    ''' session fields keep their previous values.
    ''' </summary>
    Private Function Login(ByRef oRequestResult As CBRGCRMApp_RequestResult) As Boolean
        Dim bRetVal As Boolean = False
        Dim strErrorMessageHeader As String
        Dim strErrorMessageDetails As String
        Dim strFilename As String
        Dim strMethode As String
        Dim oJsonRequestObject As JObject
        Dim oRequestObjekt As CBRGCRMApp_Login_Request
        Dim oResponseConverter As Converter(Of CBRGCRMApp_Login_Response)
        Dim oResponse As CBRGCRMApp_Login_Response

        oRequestResult = Nothing

        strErrorMessageHeader = "Fehler beim Login (RALVEVAN CRM App):"
        strErrorMessageDetails = ""
        ' Matches the case-insensitive "identity/login" test in executeWebRequest, so this request
        ' carries no Authorization header.
        strFilename = "identity/Login"
        strMethode = "POST"

        oRequestObjekt = New CBRGCRMApp_Login_Request()
        oRequestObjekt.m_strUsername = m_strUsername
        oRequestObjekt.m_strPassword = m_strPassword
        oJsonRequestObject = JObject.FromObject(oRequestObjekt)

        If executeWebRequest(strErrorMessageHeader, strErrorMessageDetails, strFilename, strMethode, oJsonRequestObject, oRequestResult) Then
            oResponseConverter = New Converter(Of CBRGCRMApp_Login_Response)()
            Try
                oResponse = oResponseConverter.ConvertJSON(oRequestResult.m_strResponseString)
                ' A 200 or 201 with no usable token still counts as failure. It is logged with
                ' empty error text, because there is no exception to add.
                If Not oResponse Is Nothing AndAlso oResponse.m_strToken <> String.Empty Then
                    bRetVal = True

                    m_strLoginToken = oResponse.m_strToken
                    m_strLoginExpiration = oResponse.m_strExpiration
                    m_strLoginRefreshToken = oResponse.m_strRefreshToken
                Else
                    Call schreibeFehlerProtokoll(strErrorMessageHeader, strErrorMessageDetails, "")
                End If
            Catch ex As Exception
                ' Makes sure a conversion exception always has a result object to be stored in.
                If oRequestResult Is Nothing Then oRequestResult = New CBRGCRMApp_RequestResult()
                oRequestResult.m_strException = ex.ToString()
                Call schreibeFehlerProtokoll(strErrorMessageHeader, strErrorMessageDetails, oRequestResult.m_strException)
            End Try
        End If

        Return bRetVal
    End Function


    ''' <summary>
    ''' Exchanges the current token and refresh token for a new set. The response has the same shape
    ''' as a login and updates the same three fields. Because the path does not start with
    ''' "identity/login", the current bearer is sent as well.
    ''' </summary>
    Private Function Refresh(ByRef oRequestResult As CBRGCRMApp_RequestResult) As Boolean
        Dim bRetVal As Boolean = False
        Dim strErrorMessageHeader As String
        Dim strErrorMessageDetails As String
        Dim strFilename As String
        Dim strMethode As String
        Dim oJsonRequestObject As JObject
        Dim oRequestObjekt As CBRGCRMApp_Refresh_Request
        Dim oResponseConverter As Converter(Of CBRGCRMApp_Login_Response)
        Dim oResponse As CBRGCRMApp_Login_Response

        oRequestResult = Nothing

        strErrorMessageHeader = "Fehler beim Refresh des Logins (RALVEVAN CRM App):"
        strErrorMessageDetails = ""
        strFilename = "identity/Refresh"
        strMethode = "POST"

        oRequestObjekt = New CBRGCRMApp_Refresh_Request()
        oRequestObjekt.m_strToken = m_strLoginToken
        oRequestObjekt.m_strRefreshToken = m_strLoginRefreshToken
        oJsonRequestObject = JObject.FromObject(oRequestObjekt)

        If executeWebRequest(strErrorMessageHeader, strErrorMessageDetails, strFilename, strMethode, oJsonRequestObject, oRequestResult) Then
            oResponseConverter = New Converter(Of CBRGCRMApp_Login_Response)()
            Try
                oResponse = oResponseConverter.ConvertJSON(oRequestResult.m_strResponseString)
                If Not oResponse Is Nothing AndAlso oResponse.m_strToken <> String.Empty Then
                    bRetVal = True

                    m_strLoginToken = oResponse.m_strToken
                    m_strLoginExpiration = oResponse.m_strExpiration
                    m_strLoginRefreshToken = oResponse.m_strRefreshToken
                Else
                    Call schreibeFehlerProtokoll(strErrorMessageHeader, strErrorMessageDetails, "")
                End If
            Catch ex As Exception
                If oRequestResult Is Nothing Then oRequestResult = New CBRGCRMApp_RequestResult()
                oRequestResult.m_strException = ex.ToString()
                Call schreibeFehlerProtokoll(strErrorMessageHeader, strErrorMessageDetails, oRequestResult.m_strException)
            End Try
        End If

        Return bRetVal
    End Function


    ''' <summary>
    ''' Calls Logout only when a session is recorded or bForce is set, and returns True when neither
    ''' holds. The fields are cleared after Logout, so that call still carries the current bearer.
    ''' They are cleared even when Logout fails, so the next HISLogin does a full Login.
    ''' </summary>
    Public Function HISLogout(ByRef oRequestResult As CBRGCRMApp_RequestResult, Optional bForce As Boolean = False) As Boolean
        Dim bRetVal As Boolean = True

        oRequestResult = Nothing

        If bForce OrElse m_strLoginExpiration <> String.Empty Then
            bRetVal = Logout(oRequestResult)
        End If
        m_strLoginToken = ""
        m_strLoginExpiration = ""
        m_strLoginRefreshToken = ""

        Return bRetVal
    End Function

    ''' <summary>
    ''' Discards the request result, as the matching HISLogin overload does.
    ''' </summary>
    Public Function HISLogout(Optional bForce As Boolean = False) As Boolean
        Return HISLogout(Nothing, bForce)
    End Function


    ''' <summary>
    ''' Posts to the logout path with no request object. Success depends only on the status being
    ''' 200 or 201.
    ''' </summary>
    Private Function Logout(ByRef oRequestResult As CBRGCRMApp_RequestResult) As Boolean
        Dim bRetVal As Boolean = False
        Dim strErrorMessageHeader As String
        Dim strErrorMessageDetails As String
        Dim strFilename As String
        Dim strMethode As String

        oRequestResult = Nothing

        strErrorMessageHeader = "Fehler beim Logout (RALVEVAN CRM App):"
        strErrorMessageDetails = ""
        strFilename = "identity/Logout"
        strMethode = "POST"

        If executeWebRequest(strErrorMessageHeader, strErrorMessageDetails, strFilename, strMethode, Nothing, oRequestResult) Then
            bRetVal = True
        End If

        Return bRetVal
    End Function

#End Region

#Region "HIS: Admin: Kundenkarten/Kunden verknüpfen"

    ''' <summary>
    ''' Looks up one customer by user id or QR data through getCustomers and returns its first
    ''' entry. Date.MaxValue and limit 0 do not affect a user-id lookup. oCustomer is Nothing
    ''' whenever the request fails or returns no customer.
    ''' </summary>
    Public Function getCustomer(ByVal strUserId As String, ByVal bMitCoupons As Boolean, ByRef oCustomer As CBRGCRMApp_Customer, ByRef oRequestResult As CBRGCRMApp_RequestResult) As Boolean
        Dim bRetVal As Boolean
        Dim listCustomers As List(Of CBRGCRMApp_Customer) = Nothing

        If getCustomers(strUserId, bMitCoupons, Date.MaxValue, 0, listCustomers, oRequestResult) AndAlso Not listCustomers Is Nothing AndAlso listCustomers.Count > 0 Then
            oCustomer = listCustomers(0)
            bRetVal = True
        Else
            oCustomer = Nothing
            bRetVal = False
        End If

        Return bRetVal
    End Function

    ' API: GET crm/Customer
    Public Function getCustomers(ByVal dtDatumZeit As Date, ByVal iLimit As Integer, ByRef listCustomers As List(Of CBRGCRMApp_Customer), ByRef oRequestResult As CBRGCRMApp_RequestResult) As Boolean
        ' The empty user id selects the updated-since listing. Passing Date.MaxValue here is
        ' rejected by getCustomers as "no date given".
        Return getCustomers("", False, dtDatumZeit, iLimit, listCustomers, oRequestResult)
    End Function

    ''' <summary>
    ''' Chooses the endpoint from the inputs: QR data, user id, or changes since a date. Results are
    ''' gathered in a SortedList keyed by last-update text and user id, and returned in that key
    ''' order. listCustomers is Nothing only when parameters are missing; after any request it is a
    ''' list, possibly empty, even when the call returns False.
    ''' </summary>
    Private Function getCustomers(ByVal strUserId As String, ByVal bMitCoupons As Boolean, ByVal dtDatumZeit As Date, ByVal iLimit As Integer, ByRef listCustomers As List(Of CBRGCRMApp_Customer), ByRef oRequestResult As CBRGCRMApp_RequestResult) As Boolean
        Dim bRetVal As Boolean = False
        Dim strFilename As String
        Dim strErrorMessageHeader As String
        Dim strErrorMessageDetails As String
        Dim strMethode As String
        Dim oResponseConverter As Converter(Of List(Of CBRGCRMApp_Customer))
        Dim oResponseSingle As CBRGCRMApp_Customer
        Dim listCustomersRequest As List(Of CBRGCRMApp_Customer) = Nothing

        oRequestResult = Nothing
        listCustomers = Nothing


        If strUserId <> String.Empty Then
            ' API: GET crm/Customer/GetByUserId
            ' API: GET crm/Customer/GetByQRCode
            If strUserId.StartsWith("brgcrm1") Then
                ' QR data is escaped because it may contain characters that are reserved in a
                ' query string. Plain user ids are inserted as they are, so they must already be
                ' URL-safe.
                strFilename = String.Format("crm/Customer/GetByQRCode?qrData={0}", Uri.EscapeDataString(strUserId))
            Else
                ' withCoupons is sent only with the user-id lookup; the QR lookup ignores
                ' bMitCoupons.
                strFilename = String.Format("crm/Customer/GetByUserId?userId={0}&withCoupons={1}", strUserId, If(bMitCoupons, "true", "false"))
            End If
            strErrorMessageHeader = "Fehler beim Holen der Kundendaten von RALVEVAN CRM-App:"
            strErrorMessageDetails = "UserId: " & strUserId
        Else
            ' Date.MaxValue means "no date". Other values are treated according to their DateTime
            ' kind by ConvertTimeToUtc, so a local 12:00 in a zone one hour ahead of UTC is sent
            ' as 11:00 UTC.
            If dtDatumZeit < Date.MaxValue Then
                ' API: GET crm/Customer
                strFilename = String.Format("crm/Customer?updatedSince={0}", TimeZoneInfo.ConvertTimeToUtc(dtDatumZeit).ToString("o"))
                strErrorMessageHeader = "Fehler beim Holen der Liste der geänderten Kundenkarten von RALVEVAN CRM-App:"
                strErrorMessageDetails = "Datum/Zeit ab: " & dtDatumZeit.ToString("yyyy-MM-dd HH:mm:ss")
            Else
                ' Returns before any request, leaving oRequestResult and listCustomers as Nothing.
                Call schreibeFehlerProtokoll("Fehler beim API-Aufruf von RALVEVAN CRM-App:", "Parameter nicht übergeben (CustomerID leer, DatumZeit nicht angegeben)", "")
                Return False
            End If
        End If

        strMethode = "GET"
        Dim sortListCustomers As New SortedList(Of String, CBRGCRMApp_Customer)
        ' strFilename is cleared right after each request, so one call sends exactly one request.
        ' bRetVal turns True only when a response converts to a non-Nothing list.
        Do While strFilename <> String.Empty
            Dim bRequestOK As Boolean = executeWebRequest(strErrorMessageHeader, strErrorMessageDetails, strFilename, strMethode, Nothing, oRequestResult)
            strFilename = ""
            If bRequestOK Then
                oResponseConverter = New Converter(Of List(Of CBRGCRMApp_Customer))()
                listCustomersRequest = Nothing
                Try
                    If strUserId <> String.Empty Then
                        ' API: GET crm/Customer/GetByUserId
                        Dim oResponseConverterSingle As Converter(Of CBRGCRMApp_Customer) = New Converter(Of CBRGCRMApp_Customer)()
                        ' The single-customer endpoints return one object, which is wrapped in a
                        ' list so both branches fill the sorted collection the same way.
                        oResponseSingle = oResponseConverterSingle.ConvertJSON(oRequestResult.m_strResponseString)
                        If Not oResponseSingle Is Nothing Then
                            listCustomersRequest = New List(Of CBRGCRMApp_Customer)
                            listCustomersRequest.Add(oResponseSingle)
                        End If
                    Else
                        ' API: GET crm/Customer (the list comes whole; the API takes no limit)
                        Dim oResponseConverterList As Converter(Of List(Of CBRGCRMApp_Customer)) = New Converter(Of List(Of CBRGCRMApp_Customer))()
                        listCustomersRequest = oResponseConverterList.ConvertJSON(oRequestResult.m_strResponseString)
                    End If
                    If Not listCustomersRequest Is Nothing Then
                        For Each oCustomer As CBRGCRMApp_Customer In listCustomersRequest
                            Try
                                ' Sorting uses the default string comparer on
                                ' "<lastUpdatedAt>_<userId>", so customers come out in order of
                                ' their timestamp text. A second customer with the same key makes
                                ' Add throw; it is logged and skipped, and the first one is kept.
                                sortListCustomers.Add(oCustomer.m_strLastUpdatedAt & "_" & oCustomer.m_strUserId, oCustomer)
                            Catch ex As Exception
                                schreibeFehlerProtokoll(strErrorMessageHeader, "Doppelter Key fuer LastUpdatedAt " & oCustomer.m_strLastUpdatedAt & "_" & oCustomer.m_strUserId, ex.ToString())
                            End Try
                        Next
                        bRetVal = True
                    Else
                        Call schreibeFehlerProtokoll(strErrorMessageHeader, strErrorMessageDetails, "")
                    End If
                Catch ex As Exception
                    If oRequestResult Is Nothing Then oRequestResult = New CBRGCRMApp_RequestResult()
                    oRequestResult.m_strException = ex.ToString()
                    Call schreibeFehlerProtokoll(strErrorMessageHeader, strErrorMessageDetails, oRequestResult.m_strException)
                End Try
            End If
        Loop

        ' Copies the values in key order, which gives an empty list when nothing was added.
        listCustomers = New List(Of CBRGCRMApp_Customer)(sortListCustomers.Values)

        Return bRetVal
    End Function

    ''' <summary>
    ''' Sends a PUT with no body, carrying the cloud user id, the external identifier and the
    ''' customer number as query values. They are inserted unescaped, so they must already be
    ''' URL-safe. The result depends only on the status.
    ''' </summary>
    Public Function linkExternalCustomerProfile(ByVal strAppId As String, ByVal strExternalIdentifier As String, ByVal strExternalCustomerNumber As String,
                                                ByRef oRequestResult As CBRGCRMApp_RequestResult) As Boolean
        Dim bRetVal As Boolean = False
        Dim strFilename As String
        Dim strErrorMessageHeader As String
        Dim strErrorMessageDetails As String
        Dim strMethode As String

        oRequestResult = Nothing

        strErrorMessageHeader = "Fehler beim Setzen der HIS-KundenNr (RALVEVAN CRM App):"
        strErrorMessageDetails = ""
        strFilename = String.Format("crm/Customer/LinkExternalCustomerProfile?cloudUserid={0}&externalIdentifier={1}&externalCustomerNumber={2}", strAppId, strExternalIdentifier, strExternalCustomerNumber)
        strMethode = "PUT"

        If executeWebRequest(strErrorMessageHeader, strErrorMessageDetails, strFilename, strMethode, Nothing, oRequestResult) Then
            bRetVal = True
        End If

        Return bRetVal
    End Function

#End Region

#Region "HIS: Beleg/Bild senden"

    ''' <summary>
    ''' Serializes oPurchase and posts it. It returns True on 200 or 201 even when the returned
    ''' purchase cannot be read, in which case iPurchaseID stays 0.
    ''' </summary>
    Public Function postPurchase(ByVal oPurchase As CBRGCRMApp_Purchase, ByRef iPurchaseID As Integer, ByRef oRequestResult As CBRGCRMApp_RequestResult) As Boolean
        Dim bRetVal As Boolean = False
        Dim strFilename As String
        Dim strErrorMessageHeader As String
        Dim strErrorMessageDetails As String
        Dim strMethode As String
        Dim oJsonRequestObject As JObject

        iPurchaseID = 0
        oRequestResult = Nothing

        strErrorMessageHeader = "Fehler bei Senden Beleg-Daten (RALVEVAN CRM App):"
        ' oPurchase must not be Nothing: this line reads from it outside any Try, so a Nothing
        ' value throws to the caller.
        strErrorMessageDetails = String.Format("BelegNr {0}", oPurchase.m_strReceiptNumber)
        strFilename = "crm/Purchase"
        strMethode = "POST"
        oJsonRequestObject = JObject.FromObject(oPurchase)

        If executeWebRequest(strErrorMessageHeader, strErrorMessageDetails, strFilename, strMethode, oJsonRequestObject, oRequestResult) Then
            bRetVal = True
            Try
                Dim oResponseConverter As Converter(Of CBRGCRMApp_Purchase) = New Converter(Of CBRGCRMApp_Purchase)()
                Dim oResponse As CBRGCRMApp_Purchase
                ' The response is read as a purchase only to take its id.
                oResponse = oResponseConverter.ConvertJSON(oRequestResult.m_strResponseString)
                If Not oResponse Is Nothing Then
                    iPurchaseID = oResponse.m_iID
                End If
            Catch ex As Exception
                ' kann weiterverwendet werden
            End Try
        End If

        Return bRetVal
    End Function

    ''' <summary>
    ''' Posts a purchase whose JSON is read from a file. Reading the file and JObject.Parse happen
    ''' outside any Try, so a missing file or invalid JSON throws to the caller instead of returning
    ''' False.
    ''' </summary>
    Public Function postPurchase(ByVal strFilenameJSON As String, ByRef iPurchaseID As Integer, ByRef oRequestResult As CBRGCRMApp_RequestResult) As Boolean
        Dim bRetVal As Boolean = False
        Dim strBelegNr As String
        Dim strRequestBeleg As String = ""
        Dim strFilename As String
        Dim strErrorMessageHeader As String
        Dim strErrorMessageDetails As String
        Dim strMethode As String
        Dim oJsonRequestObject As JObject

        oRequestResult = Nothing
        strBelegNr = getReceiptNumber(strFilenameJSON)
        Using reader As StreamReader = New StreamReader(strFilenameJSON)
            strRequestBeleg = reader.ReadToEnd
            reader.Close()
        End Using

        strErrorMessageHeader = "Fehler bei Senden Beleg-Daten (RALVEVAN CRM App):"
        ' Example: "Beleg_001_12345_a.json" is logged as "BelegNr 001/12345". A name without that
        ' layout is logged by its file name.
        strErrorMessageDetails = If(strBelegNr <> String.Empty, String.Format("BelegNr {0}", strBelegNr), String.Format("BelegDatei {0}", Path.GetFileName(strFilenameJSON)))
        strFilename = "crm/Purchase"
        strMethode = "POST"
        oJsonRequestObject = JObject.Parse(strRequestBeleg)

        If executeWebRequest(strErrorMessageHeader, strErrorMessageDetails, strFilename, strMethode, oJsonRequestObject, oRequestResult) Then
            bRetVal = True
            Try
                Dim oResponseConverter As Converter(Of CBRGCRMApp_Purchase) = New Converter(Of CBRGCRMApp_Purchase)()
                Dim oResponse As CBRGCRMApp_Purchase
                oResponse = oResponseConverter.ConvertJSON(oRequestResult.m_strResponseString)
                If Not oResponse Is Nothing Then
                    iPurchaseID = oResponse.m_iID
                End If
            Catch ex As Exception
                ' kann weiterverwendet werden
            End Try
        End If

        Return bRetVal
    End Function


    ''' <summary>
    ''' Uploads the file described by oPurchaseReceiptInfo as a multipart PUT, with
    ''' externalIdentifier and notifyCustomer sent as query parameters. The info object is converted
    ''' to JSON here and back inside executeRestSharpRequest, so its JSON mapping has to carry the
    ''' file name and content type both ways.
    ''' </summary>
    Public Function putPurchaseReceipt_RestSharp(ByVal oPurchaseReceiptInfo As CBRGCRMApp_PurchaseReceiptInfo, ByVal strExternalIdentifier As String, ByVal bNotifyCustomer As Boolean, ByRef oRequestResult As CBRGCRMApp_RequestResult) As Boolean
        Dim bRetVal As Boolean = False
        Dim oRequestParams As Dictionary(Of String, String)
        Dim strFilename As String
        Dim strErrorMessageHeader As String
        Dim strErrorMessageDetails As String
        Dim oRequestMethod As RestSharp.Method
        Dim oJsonRequestObject As JObject

        oRequestResult = Nothing

        strErrorMessageHeader = "Fehler bei Senden Beleg-Bild (RALVEVAN CRM App):"
        ' A nine-character identifier is shown with a slash after the third character, so
        ' "001123456" becomes "001/123456". Other lengths are shown as given; Nothing throws on
        ' Length.
        strErrorMessageDetails = String.Format("BelegNr {0}", If(strExternalIdentifier.Length = 9, strExternalIdentifier.Substring(0, 3) & "/" & strExternalIdentifier.Substring(3), strExternalIdentifier))
        strFilename = String.Format("crm/PurchaseReceipt/UploadByExternalIdentifier")
        oRequestParams = New Dictionary(Of String, String)
        oRequestParams.Add("externalIdentifier", strExternalIdentifier)
        oRequestParams.Add("notifyCustomer", If(bNotifyCustomer, "true", "false"))
        oRequestMethod = RestSharp.Method.PUT
        ' The upload path makes executeRestSharpRequest read this object as the file description
        ' instead of sending it as a body.
        oJsonRequestObject = JObject.FromObject(oPurchaseReceiptInfo)

        If executeRestSharpRequest(strErrorMessageHeader, strErrorMessageDetails, strFilename,
                                   oRequestMethod, oRequestParams, oJsonRequestObject,
                                   oRequestResult) Then
            bRetVal = True
        End If

        Return bRetVal
    End Function

#End Region

#Region "Filialen"

    ''' <summary>
    ''' Fetches the store list through HttpWebRequest. Success also requires at least one store, so
    ''' an empty list returns False, is logged, and is still assigned to listStores.
    ''' </summary>
    Public Function getStores(ByVal bOnlyActive As Boolean, ByRef listStores As List(Of CBRGCRMApp_Store), ByRef oRequestResult As CBRGCRMApp_RequestResult) As Boolean
        Dim bRetVal As Boolean = False
        Dim strFilename As String
        Dim strErrorMessageHeader As String
        Dim strErrorMessageDetails As String
        Dim strMethode As String
        Dim oResponseConverter As Converter(Of List(Of CBRGCRMApp_Store))

        oRequestResult = Nothing
        listStores = Nothing

        strErrorMessageHeader = "Fehler beim Holen der Filialliste (RALVEVAN CRM App):"
        strErrorMessageDetails = ""
        strFilename = String.Format("crm/Store?onlyActive={0}", If(bOnlyActive, "true", "false"))
        strMethode = "GET"
        If executeWebRequest(strErrorMessageHeader, strErrorMessageDetails, strFilename, strMethode, Nothing, oRequestResult) Then
            oResponseConverter = New Converter(Of List(Of CBRGCRMApp_Store))()
            Try
                listStores = oResponseConverter.ConvertJSON(oRequestResult.m_strResponseString)
                If Not listStores Is Nothing AndAlso listStores.Count > 0 Then
                    bRetVal = True
                Else
                    Call schreibeFehlerProtokoll(strErrorMessageHeader, strErrorMessageDetails, "")
                End If
            Catch ex As Exception
                If oRequestResult Is Nothing Then oRequestResult = New CBRGCRMApp_RequestResult()
                oRequestResult.m_strException = ex.ToString()
                Call schreibeFehlerProtokoll(strErrorMessageHeader, strErrorMessageDetails, oRequestResult.m_strException)
            End Try
        End If

        Return bRetVal
    End Function

    ''' <summary>
    ''' Same result rules as getStores, sent through RestSharp with onlyActive as a query parameter
    ''' instead of in the path text.
    ''' </summary>
    Public Function getStores_RestSharp(ByVal bOnlyActive As Boolean, ByRef listStores As List(Of CBRGCRMApp_Store), ByRef oRequestResult As CBRGCRMApp_RequestResult) As Boolean
        Dim bRetVal As Boolean = False
        Dim strFilename As String
        Dim strErrorMessageHeader As String
        Dim strErrorMessageDetails As String
        Dim dictParams As Dictionary(Of String, String)
        Dim oRequestMethod As RestSharp.Method
        Dim oResponseConverter As Converter(Of List(Of CBRGCRMApp_Store))

        oRequestResult = Nothing
        listStores = Nothing

        strErrorMessageHeader = "Fehler beim Holen der Filialliste (RALVEVAN CRM App):"
        strErrorMessageDetails = ""
        strFilename = String.Format("crm/Store")
        dictParams = New Dictionary(Of String, String)
        dictParams.Add("onlyActive", If(bOnlyActive, "true", "false"))
        oRequestMethod = RestSharp.Method.[GET]
        If executeRestSharpRequest(strErrorMessageHeader, strErrorMessageDetails, strFilename,
                                   oRequestMethod, dictParams, Nothing,
                                   oRequestResult) Then
            oResponseConverter = New Converter(Of List(Of CBRGCRMApp_Store))()
            Try
                listStores = oResponseConverter.ConvertJSON(oRequestResult.m_strResponseString)
                If Not listStores Is Nothing AndAlso listStores.Count > 0 Then
                    bRetVal = True
                Else
                    Call schreibeFehlerProtokoll(strErrorMessageHeader, strErrorMessageDetails, "")
                End If
            Catch ex As Exception
                If oRequestResult Is Nothing Then oRequestResult = New CBRGCRMApp_RequestResult()
                oRequestResult.m_strException = ex.ToString()
                Call schreibeFehlerProtokoll(strErrorMessageHeader, strErrorMessageDetails, oRequestResult.m_strException)
            End Try
        End If

        Return bRetVal
    End Function

    ''' <summary>
    ''' Posts a new store. The log details name it by its external identifier, and the result
    ''' depends only on the status.
    ''' </summary>
    Public Function createStore(ByVal oStore As CBRGCRMApp_Store, ByRef oRequestResult As CBRGCRMApp_RequestResult) As Boolean
        Dim bRetVal As Boolean = False
        Dim strFilename As String
        Dim strErrorMessageHeader As String
        Dim strErrorMessageDetails As String
        Dim strMethode As String
        Dim oJsonRequestObject As JObject

        oRequestResult = Nothing

        strErrorMessageHeader = "Fehler beim Anlagen einer Filiale (RALVEVAN CRM App):"
        strErrorMessageDetails = String.Format("FilialNr {0}", oStore.m_strExternalIdentifier)
        strFilename = "crm/Store"
        strMethode = "POST"
        oJsonRequestObject = JObject.FromObject(oStore)
        If executeWebRequest(strErrorMessageHeader, strErrorMessageDetails, strFilename, strMethode, oJsonRequestObject, oRequestResult) Then
            bRetVal = True
        End If

        Return bRetVal
    End Function

    ''' <summary>
    ''' Uses the same resource as createStore, but with PUT, so the service tells the two apart by
    ''' method. The result depends only on the status.
    ''' </summary>
    Public Function updateStore(ByVal oStore As CBRGCRMApp_Store, ByRef oRequestResult As CBRGCRMApp_RequestResult) As Boolean
        Dim bRetVal As Boolean = False
        Dim strFilename As String
        Dim strErrorMessageHeader As String
        Dim strErrorMessageDetails As String
        Dim strMethode As String
        Dim oJsonRequestObject As JObject

        oRequestResult = Nothing

        strErrorMessageHeader = "Fehler beim Aktualisieren einer Filiale (RALVEVAN CRM App):"
        strErrorMessageDetails = String.Format("FilialNr {0}", oStore.m_strExternalIdentifier)
        strFilename = "crm/Store"
        strMethode = "PUT"
        oJsonRequestObject = JObject.FromObject(oStore)
        If executeWebRequest(strErrorMessageHeader, strErrorMessageDetails, strFilename, strMethode, oJsonRequestObject, oRequestResult) Then
            bRetVal = True
        End If

        Return bRetVal
    End Function


    ''' <summary>
    ''' Reads one store with its details by external identifier, which is inserted into the path
    ''' unescaped. On success oStore is replaced by the service's object. If the request fails,
    ''' oStore keeps the caller's value; if conversion yields nothing, it becomes Nothing.
    ''' </summary>
    Public Function getStore(ByVal strFilialNr As String, ByRef oStore As CBRGCRMApp_Store, ByRef oRequestResult As CBRGCRMApp_RequestResult) As Boolean
        Dim bRetVal As Boolean = False
        Dim strFilename As String
        Dim strErrorMessageHeader As String
        Dim strErrorMessageDetails As String
        Dim strMethode As String
        Dim oJsonRequestObject As JObject
        Dim oResponseConverter As Converter(Of CBRGCRMApp_Store)

        oRequestResult = Nothing

        strErrorMessageHeader = "Fehler beim Holen von Filialdaten (RALVEVAN CRM App):"
        strErrorMessageDetails = String.Format("FilialNr {0}", strFilialNr)
        strFilename = String.Format("crm/Store/GetWithDetailsByExternalIdentifier?externalIdentifier={0}", strFilialNr)
        strMethode = "GET"
        oJsonRequestObject = JObject.FromObject(oStore)
        If executeWebRequest(strErrorMessageHeader, strErrorMessageDetails, strFilename, strMethode, oJsonRequestObject, oRequestResult) Then
            oResponseConverter = New Converter(Of CBRGCRMApp_Store)()
            Try
                ' The object that came in is overwritten by the converted response.
                oStore = oResponseConverter.ConvertJSON(oRequestResult.m_strResponseString)
                If Not oStore Is Nothing Then
                    bRetVal = True
                Else
                    Call schreibeFehlerProtokoll(strErrorMessageHeader, strErrorMessageDetails, "")
                End If
            Catch ex As Exception
                If oRequestResult Is Nothing Then oRequestResult = New CBRGCRMApp_RequestResult()
                oRequestResult.m_strException = ex.ToString()
                Call schreibeFehlerProtokoll(strErrorMessageHeader, strErrorMessageDetails, oRequestResult.m_strException)
            End Try
        End If

        Return bRetVal
    End Function
#End Region

#Region "Programmierfehler-Protokoll schreiben"

    ''' <summary>
    ''' Writes one entry made of the heading, the service URL, the tenant key, the username when
    ''' set, and the details and error text when they are not empty. It is public, so code outside
    ''' the class can write entries in the same layout. Nothing happens when no protocol was given.
    ''' </summary>
    Public Sub schreibeFehlerProtokoll(ByVal strVorgang As String, ByVal strZusatzInfo As String, ByVal strFehler As String)
        Dim strText As String

        If Not m_oFehlerProtokoll Is Nothing Then
            strText = strVorgang & vbNewLine & "Webservice-URL: " & m_strWebServiceURL & vbNewLine & "API-Key: " & m_strAPIKey
            If m_strUsername <> String.Empty Then
                strText &= vbNewLine & "Username: " & m_strUsername
            End If
            If strZusatzInfo <> String.Empty Then
                strText &= vbNewLine & strZusatzInfo
            End If
            If strFehler <> String.Empty Then
                strText &= vbNewLine & strFehler
            End If

            ' The whole text, line breaks included, is written as one entry.
            m_oFehlerProtokoll.WriteLine(strText, False, 1, False)
        End If
    End Sub

    ''' <summary>
    ''' Writes the text as given, without the connection heading that schreibeFehlerProtokoll adds.
    ''' </summary>
    Public Sub schreibeFehlerProtokollDebug(ByVal strText As String)
        If Not m_oFehlerProtokoll Is Nothing Then
            m_oFehlerProtokoll.WriteLine(strText, False, 1, False)
        End If
    End Sub

#End Region

End Class
End Namespace
