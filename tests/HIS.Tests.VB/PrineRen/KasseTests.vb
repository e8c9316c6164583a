Imports System.Drawing
Imports PrineRen.Kasse.KassenSichV

''' <summary>005's register helpers that need no tables: VAT keys, receipt picture, register settings, download, encryption.</summary>
<Collection("CurrentDirectory")>
Public Class KasseTests
    Implements IDisposable

    Private ReadOnly d As String = NeuerOrdner()

    Public Sub Dispose() Implements IDisposable.Dispose
        LoescheOrdner(d)
    End Sub

    ''' <summary>The VAT key of the 2020 rate change follows booking and transaction date.</summary>
    <Fact>
    Public Sub J5_UStSchluessel_ueber_die_Aenderung_2020()
        ' booked in September 2020: 16 % is the current rate (1), 19 % from before July the historic one (11)
        Assert.Equal(DSFinVK.EDSFinVK_UStSchluessel.UStSchluessel_Allgemein, DSFinVK.getUStSchluessel(#9/15/2020#, #8/20/2020#, 1, 16.0))
        Assert.Equal(DSFinVK.EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20200630, DSFinVK.getUStSchluessel(#9/15/2020#, #6/20/2020#, 1, 19.0))
        ' booked in 2021: 5 % of a transaction in late 2020 keeps its own key (22), 7 % of 2021 is plain 2
        Assert.Equal(DSFinVK.EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20201231, DSFinVK.getUStSchluessel(#1/15/2021#, #12/1/2020#, 2, 5.0))
        Assert.Equal(DSFinVK.EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt, DSFinVK.getUStSchluessel(#1/15/2021#, #1/15/2021#, -2, 7.0))
        Assert.Equal(DSFinVK.EDSFinVK_UStSchluessel.UStSchluessel_UNBEKANNT, DSFinVK.getUStSchluessel(#1/15/2021#, #1/15/2021#, 1, 16.5))
    End Sub

    ''' <summary>
    ''' A receipt with a logo is at least the minimum width (400 + margin 5 + 2), the logo
    ''' centred below the top margin, the text under it.
    ''' </summary>
    <Fact>
    Public Sub J13_Beleg_PNG_hat_Mindestbreite_und_Logo_oben_mittig()
        Dim logo As New Bitmap(100, 50)
        Using g As Graphics = Graphics.FromImage(logo)
            g.Clear(Color.Red)
        End Using
        Dim png As String = d & "beleg.png"

        Using frm As New Windows.Forms.Form()
            Assert.True(PrineRen.SelviNo.createBelegPNG(png, "~LKassenbeleg" & vbCrLf & "Summe 10,00 EUR", "", "", logo, logo.Size, Nothing, New Size(0, 0), frm))
        End Using

        Using bild As New Bitmap(png)
            Assert.Equal(407, bild.Width)
            Assert.True(bild.Height > 5 + 50 + 5 + 2 * 12, bild.Height.ToString())
            Assert.Equal(Color.Red.ToArgb(), bild.GetPixel(155, 7).ToArgb())
            Assert.Equal(Color.White.ToArgb(), bild.GetPixel(150, 7).ToArgb())
        End Using
    End Sub

    ''' <summary>A picture wider than the maximum comes back scaled, and its size with it: 884×300 at most 442 wide is 442×150.</summary>
    <Fact>
    Public Sub J13_Bild_breiter_als_Maximum_wird_skaliert()
        Dim datei As String = d & "logo.png"
        Using bmp As New Bitmap(884, 300)
            bmp.Save(datei, Imaging.ImageFormat.Png)
        End Using
        Dim bild As Image = Nothing, groesse As Size
        PrineRen.SelviNo.createImg4BelegPNG(datei, bild, groesse, 442)
        Assert.Equal(New Size(442, 150), bild.Size)
        Assert.Equal(New Size(442, 150), groesse)
    End Sub

    ''' <summary>Each statistics receipt code names its own receipt type: 84 the sales staff's groups, 85 the hourly sales.</summary>
    <Fact>
    Public Sub J13_Belegtyp_Statistik_je_Code_ein_Typ()
        Assert.Equal("StatistikVerkäuferWarengruppen", CType(84, PrineRen.SelviNo.Belegtyp).ToString())
        Assert.Equal("StatistikUmsatzNachStunden", CType(85, PrineRen.SelviNo.Belegtyp).ToString())
    End Sub

    ''' <summary>The register settings written to HISKasseXCM_&lt;register&gt;.ini come back in a new instance.</summary>
    <Fact>
    Public Sub J12_Kasseneinstellungen_INI_hin_und_zurueck()
        Dim e As New PrineRen.CKassenEinstellungen_FunktionenXCM("3", d)
        e.DSGVO_Pruefung = 1
        e.DSGVO_Pruefung_Whitelist = "d, at"
        e.Geschenkgutschein_Gueltigkeit_Dauer = 36
        e.KassenSichV_BackupTARExport_BackupHIS = True
        e.KassenSichV_BackupTARExport_FTPServer = "127.0.0.1"
        e.KassenSichV_BackupTARExport_FTPPasswort = "geheim"
        e.KassenSichV_BackupTARExport_FTPPort = 2121
        e.KassenSichV_BackupTARExport_FTPPassiv = False
        e.SchreibeIni()

        Dim n As New PrineRen.CKassenEinstellungen_FunktionenXCM("3", d)

        Assert.True(File.Exists(d & "HISKasseXCM_3.ini"))
        Assert.Equal(1, n.DSGVO_Pruefung)
        Assert.Equal({"D", "AT"}, n.DSGVO_Pruefung_Whitelist_Liste.ToArray())
        Assert.Equal(36, n.Geschenkgutschein_Gueltigkeit_Dauer)
        Assert.True(n.KassenSichV_BackupTARExport_BackupHIS)
        Assert.Equal("127.0.0.1", n.KassenSichV_BackupTARExport_FTPServer)
        Assert.Equal("geheim", n.KassenSichV_BackupTARExport_FTPPasswort)
        Assert.Equal(2121, n.KassenSichV_BackupTARExport_FTPPort)
        Assert.False(n.KassenSichV_BackupTARExport_FTPPassiv)
    End Sub

    ''' <summary>
    ''' Downloads that fail on writing (target folder missing) return False and hand their
    ''' connection back, so a later download from the same host still gets one and succeeds.
    ''' </summary>
    <Fact>
    Public Sub J14_Download_nach_fehlgeschlagenen_Downloads()
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim iPort As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Dim server As New Net.HttpListener()
        server.Prefixes.Add("http://127.0.0.1:" & iPort & "/")
        server.Start()
        Dim inhalt As Byte() = System.Text.Encoding.ASCII.GetBytes(New String("x"c, 200000))
        Dim bedienen As New Threading.Thread(
            Sub()
                Try
                    Do
                        Dim ctx As Net.HttpListenerContext = server.GetContext()
                        ctx.Response.ContentLength64 = inhalt.Length
                        Try
                            ctx.Response.OutputStream.Write(inhalt, 0, inhalt.Length)
                            ctx.Response.Close()
                        Catch
                        End Try
                    Loop
                Catch
                End Try
            End Sub)
        bedienen.IsBackground = True
        bedienen.Start()
        Try
            Dim strURL As String = "http://127.0.0.1:" & iPort & "/beleg.txt"
            For i As Integer = 1 To 2
                Assert.False(PrineRen.Kasse.Misc.Misc.downloadHTTP(strURL, d & "fehlt/beleg.txt", "", "", Nothing, 0, ""))
            Next
            Assert.True(PrineRen.Kasse.Misc.Misc.downloadHTTP(strURL, d & "beleg.txt", "", "", Nothing, 0, ""))
            Assert.Equal(inhalt.Length, New FileInfo(d & "beleg.txt").Length)
        Finally
            server.Close()
        End Try
    End Sub

    ''' <summary>A text encrypted under a key decrypts under that key only.</summary>
    <Fact>
    Public Sub J16_AES_hin_und_zurueck()
        Dim strGeheim As String = "", strKlar As String = "", strFalsch As String = ""

        Assert.True(PrineRen.Crypto.AICrypto.Verschluesselung("Kasse 3: Tresor öffnen", "Schlüssel", strGeheim))
        Assert.True(PrineRen.Crypto.AICrypto.Entschluesselung(strGeheim, "Schlüssel", strKlar))
        PrineRen.Crypto.AICrypto.Entschluesselung(strGeheim, "anderer", strFalsch)

        Assert.Equal("Kasse 3: Tresor öffnen", strKlar)
        Assert.NotEqual(strKlar, strFalsch)
    End Sub

End Class
