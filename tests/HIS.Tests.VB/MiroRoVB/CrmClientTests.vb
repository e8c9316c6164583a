Imports CrmServers
Imports MiroRo
Imports MiroRo.BRGCRMApp
Imports MiroRo.HelloAgain
Imports MiroRo.Point4More
Imports Newtonsoft.Json.Linq

''' <summary>
''' 012's CRM clients against their stand-ins in stubs/servers/CrmServers on 127.0.0.1;
''' the base URL is the clients' constructor argument. Errors go to a CTxtProtokoll in temp.
''' </summary>
Public Class CrmClientTests
    Implements IDisposable

    ''' <summary>
    ''' The folder name gets a fresh GUID in "N" format for each test instance, so no two tests
    ''' write to the same log file. Dispose deletes it with everything in it.
    ''' </summary>
    Private ReadOnly m_strOrdner As String = Path.Combine(Path.GetTempPath(), "crm-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' All clients in a test share this one log, and Protokoll reads it back so failures can be
    ''' checked and shown.
    ''' </summary>
    Private ReadOnly m_Protokoll As CTxtProtokoll
    ''' <summary>
    ''' Each server started through Starte is added here, so Dispose can stop all of them after each
    ''' test, even one whose assertions failed.
    ''' </summary>
    Private ReadOnly m_Server As New List(Of CrmServer)

    Public Sub New()
        Directory.CreateDirectory(m_strOrdner)
        ' The log is created from the base name "fehler". Protokoll looks for "fehler.txt" in the
        ' same folder, so the two names must stay matched.
        m_Protokoll = New CTxtProtokoll(Path.Combine(m_strOrdner, "fehler"), True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The servers are disposed before the folder is deleted, so no server is still running
        ' when its test's files are removed.
        m_Server.ForEach(Sub(s) s.Dispose())
        Directory.Delete(m_strOrdner, True)
    End Sub

    ''' <summary>
    ''' The seed JSON uses unquoted names and single quotes, which Newtonsoft's JObject.Parse
    ''' accepts. The generic T returns the concrete server type, so a test can read that type's own
    ''' members, such as Purchases and Receipts.
    ''' </summary>
    Private Function Starte(Of T As CrmServer)(server As T, seed As String) As T
        server.Load(JObject.Parse(seed))
        server.Start()
        m_Server.Add(server)
        Return server
    End Function

    Private Function Protokoll() As String
        Dim strDatei = Path.Combine(m_strOrdner, "fehler.txt")
        ' Returns an empty string when nothing was logged, so the result can always be passed as
        ' an assertion message.
        Return If(File.Exists(strDatei), File.ReadAllText(strDatei), "")
    End Function

    Private Shared Function FreierPort() As Integer
        ' Binding to port 0 makes the OS choose a free loopback port. Stopping the listener
        ' releases that port so the server can bind to it.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Return port
    End Function

    ''' <summary>The users changed since a date, fetched page by page, and one user by customer id.</summary>
    <Fact>
    Public Sub HelloAgain_holt_geaenderte_Kunden_seitenweise_und_einen_Kunden()
        Dim server = Starte(New HelloAgainServer(FreierPort()), "{ apiKey: 'ha-key', users: [
            { id: 7, customer_id: '1007', first_name: 'Anna', last_name: 'Berger', last_updated: '2024-03-02T10:00:00Z', address: { city: 'Linz', city_code: '4020' } },
            { id: 8, customer_id: '1008', first_name: 'Bernd', last_name: 'Huber', last_updated: '2024-03-01T09:00:00Z' },
            { id: 9, customer_id: '1009', first_name: 'Clara', last_name: 'Moser', last_updated: '2023-12-31T23:00:00Z' } ],
            shops: [ { id: 1, name: 'Linz', identifier: '001' } ] }")
        Dim client As New CHelloAgain(server.BaseUrl, "ha-key", "", m_Protokoll, False)
        Dim listUsers As List(Of CHelloAgain_User) = Nothing
        Dim strException As String = ""

        ' With a page size of 1, the two users changed after the since-date take one page each.
        ' The user changed before that date is left out.
        Assert.True(client.getUsers(New Date(2024, 1, 1, 0, 0, 0, DateTimeKind.Utc), 1, listUsers, strException), Protokoll())

        ' The expected order is oldest change first, which is the reverse of the seed order.
        Assert.Equal({"Huber", "Berger"}, listUsers.Select(Function(u) u.m_strLastName).ToArray())
        Assert.Equal(2, server.Requests.Count)  ' one page a user
        Assert.Equal("ha-key", server.Requests(0).Headers("helloagain-api-key"))
        Dim oUser As CHelloAgain_User = Nothing
        Assert.True(client.getUser("1007", oUser, strException))
        Assert.Equal("Linz", oUser.m_oAddress.m_strCity)
        ' The lookup goes by customer_id "1007", but m_strID holds the user's own id as a string.
        Assert.Equal("7", oUser.m_strID)
    End Sub

    ''' <summary>The stand-in that answers the first page of a paged lookup and fails every later one.</summary>
    Private Class HelloAgainServerNurErsteSeite
        Inherits HelloAgainServer

        Public Sub New(port As Integer)
            MyBase.New(port)
        End Sub

        ''' <summary>
        ''' Only later pages carry an offset query, so the first page is answered normally and the
        ''' second page gets a 500 error.
        ''' </summary>
        Protected Overrides Function Answer(request As Received, ByRef status As Integer) As JToken
            If request.Query("offset") IsNot Nothing Then
                Throw New ApiError(500, New JObject From {{"detail", "Server error."}})
            End If
            Return MyBase.Answer(request, status)
        End Function
    End Class

    ''' <summary>Error path: a later page that fails makes the paged lookup fail, with no list.</summary>
    <Fact>
    Public Sub HelloAgain_Fehler_auf_spaeterer_Seite_meldet_Misserfolg()
        Dim server = Starte(New HelloAgainServerNurErsteSeite(FreierPort()), "{ apiKey: 'ha-key', users: [
            { id: 7, customer_id: '1007', last_name: 'Berger', last_updated: '2024-03-02T10:00:00Z' },
            { id: 8, customer_id: '1008', last_name: 'Huber', last_updated: '2024-03-01T09:00:00Z' } ] }")
        Dim client As New CHelloAgain(server.BaseUrl, "ha-key", "", m_Protokoll, False)
        Dim listUsers As List(Of CHelloAgain_User) = Nothing
        Dim strException As String = ""

        Assert.False(client.getUsers(New Date(2024, 1, 1, 0, 0, 0, DateTimeKind.Utc), 1, listUsers, strException))

        ' The first page was already fetched, but a failed later page still leaves no list at all,
        ' not a partial one.
        Assert.Null(listUsers)
        ' Two requests show that the client did ask for the second page before it failed.
        Assert.Equal(2, server.Requests.Count)
    End Sub

    ''' <summary>The key codes changed since a date, then the details of one of them.</summary>
    <Fact>
    Public Sub Point4More_holt_geaenderte_Kundenkarten_und_ihre_Details()
        Dim server = Starte(New Point4MoreServer(FreierPort()), "{ apiKey: 'p4m-key', users: [
            { clientId: 15, lastChangeDateTime: 1709373600, userReferenceCode: 'U-1', userStatusCode: 'RGU', givenName: 'Anna', familyName: 'Berger',
              zipCode: '4020', city: 'Linz', birthdate: { unixTimeStamp: 315532800 }, userKeys: [ { keyCode: 'K100', keyType: 'CARD', active: true, primaryKeyCode: true } ] },
            { clientId: 15, lastChangeDateTime: 1600000000, userReferenceCode: 'U-2', userKeys: [ { keyCode: 'K200', active: true } ] },
            { clientId: 16, lastChangeDateTime: 1709373600, userReferenceCode: 'U-3', userKeys: [ { keyCode: 'K300', active: true } ] } ] }")
        ' The last two arguments become the workstation segment of the path and the client id
        ' filter.
        Dim client As New CPoint4More(server.BaseUrl, "p4m-key", "WS7", "15", m_Protokoll)
        Dim oUsers As CPoint4More_APIResponse_GetUsers = Nothing
        Dim strException As String = ""

        ' Only K100 matches both filters. U-2 has client 15 but changed before the since-date, and
        ' U-3 belongs to client 16.
        Assert.True(client.getUsers(New Date(2024, 1, 1, 0, 0, 0, DateTimeKind.Utc), oUsers, strException), strException & Protokoll())

        Assert.Equal({"K100"}, oUsers.m_listUserKeys.Select(Function(k) k.m_strKeyCode).ToArray())
        Assert.Equal("api/workstationId=WS7/GetUsers", server.Requests(0).Path)
        ' The since-date is sent as Unix seconds inside a JSON object, which is passed in the
        ' query parameter "p".
        Assert.Equal(1704067200L, CLng(JObject.Parse(server.Requests(0).Query("p"))("lastChangeDateTime")))
        Dim oDetails As CPoint4More_APIResponse_UserDetails = Nothing
        Assert.True(client.getUserDetails("K100", oDetails, strException))
        Assert.Equal("U-1", oDetails.m_strUserReferenceCode)
        Assert.Equal(315532800L, oDetails.m_oBirthdate.m_iUnixTimeStamp)
        ' An unknown key code makes the call return False. The server's error code then appears in
        ' the log.
        Assert.False(client.getUserDetails("K999", oDetails, strException))
        Assert.Contains("KEY_CODE_DOES_NOT_EXIST", Protokoll())
    End Sub

    ''' <summary>Login, the customers changed since a date, a purchase posted and its receipt uploaded, logout.</summary>
    <Fact>
    Public Sub BRG_CRM_meldet_an_holt_Kunden_und_sendet_einen_Einkauf()
        Dim server = Starte(New BrgCrmServer(FreierPort()), "{ tenant: 'tenant-1', username: 'his', password: 'geheim', customers: [
            { userId: 'aaaaaaaa-bbbb-cccc-dddd-eeeeeeeeeeee', firstName: 'Anna', lastName: 'Berger', lastUpdatedAt: '2024-03-02T10:00:00Z' },
            { userId: 'ffffffff-bbbb-cccc-dddd-eeeeeeeeeeee', firstName: 'Clara', lastName: 'Moser', lastUpdatedAt: '2023-03-02T10:00:00Z' } ] }")
        ' The trailing slash is trimmed here, but the refused-login test passes BaseUrl unchanged.
        ' In both cases the request reaches the server.
        Dim client As New CBRGCRMApp(server.BaseUrl.TrimEnd("/"c), "tenant-1", "his", "geheim", m_Protokoll, False)
        Dim oResult As CBRGCRMApp_RequestResult = Nothing

        Assert.True(client.HISLogin(oResult), Protokoll())
        Dim listKunden As List(Of CBRGCRMApp_Customer) = Nothing
        Assert.True(client.getCustomers(New Date(2024, 1, 1, 0, 0, 0, DateTimeKind.Utc), 0, listKunden, oResult))
        ' Moser's last change is before the since-date, so only Berger is returned.
        Assert.Equal({"Berger"}, listKunden.Select(Function(k) k.m_strLastName).ToArray())

        Dim oEinkauf As New CBRGCRMApp_Purchase With {.m_strDate = "2024-03-05T12:00:00Z", .m_dTotal = 59.9, .m_strCurrencyCode = "EUR",
            .m_strReceiptNumber = "012/4711", .m_strExternalIdentifier = "0124711", .m_strCustomerUserId = listKunden(0).m_strUserId,
            .m_listPurchasePositions = New List(Of CBRGCRMApp_Purchase_PurchasePosition) From {
                New CBRGCRMApp_Purchase_PurchasePosition With {.m_strName = "Wanderschuh", .m_iQuantity = 1, .m_dRegularPrice = 59.9}}}
        Dim iEinkauf As Integer
        Assert.True(client.postPurchase(oEinkauf, iEinkauf, oResult), Protokoll())
        ' The file name follows the pattern Beleg_012_4711_1. getExternalIdentifier derives
        ' "0124711" from it, which is the purchase's external identifier and the key that Receipts
        ' is checked under.
        Dim strBeleg = Path.Combine(m_strOrdner, "Beleg_012_4711_1.pdf")
        ' These four bytes are the whole upload, so the server's copy can be compared byte for
        ' byte.
        File.WriteAllBytes(strBeleg, {37, 80, 68, 70})
        Assert.True(client.putPurchaseReceipt_RestSharp(New CBRGCRMApp_PurchaseReceiptInfo With {.m_strFileName = strBeleg, .m_strContentType = "application/pdf"},
                                                        CBRGCRMApp.getExternalIdentifier(strBeleg), False, oResult), Protokoll())
        Assert.True(client.HISLogout(oResult))

        Dim oGesendet = server.Purchases.Single()
        ' The id that postPurchase returned must be the id the server stored for the purchase.
        Assert.Equal(iEinkauf, CInt(oGesendet("id")))
        Assert.Equal("012/4711", CStr(oGesendet("receiptNumber")))
        Assert.Equal("Wanderschuh", CStr(oGesendet("purchasePositions")(0)("name")))
        Assert.Equal({37, 80, 68, 70}, server.Receipts("0124711").Item2.Select(Function(b) CInt(b)).ToArray())
        ' HISLogout clears the token, so a later request that needs a login fails.
        Assert.False(client.getCustomers(Date.Today, 0, listKunden, oResult))  ' the token is gone
    End Sub

    ''' <summary>Error path: a refused login leaves no token, and nothing else is sent.</summary>
    <Fact>
    Public Sub BRG_CRM_abgelehnte_Anmeldung()
        Dim server = Starte(New BrgCrmServer(FreierPort()), "{ tenant: 'tenant-1', username: 'his', password: 'geheim' }")
        Dim client As New CBRGCRMApp(server.BaseUrl, "tenant-1", "his", "falsch", m_Protokoll, False)
        Dim oResult As CBRGCRMApp_RequestResult = Nothing

        Assert.False(client.HISLogin(oResult))

        ' A refused login must leave LoginToken empty rather than keeping any old value.
        Assert.Equal("", client.LoginToken)
        ' The HTTP status reaches the result through the WebException's response.
        Assert.Equal(401, CInt(CType(oResult.m_oWebException.Response, Net.HttpWebResponse).StatusCode))
        Assert.Contains("Fehler beim Login", Protokoll())
        ' The single request is the login itself, so no other call was attempted after the
        ' refusal.
        Assert.Single(server.Requests)
    End Sub

End Class
