Imports System.IO.Compression
Imports PrineRen.Kasse
Imports PrineRen.Kasse.KassenSichV

''' <summary>
''' 005's register tables on the README's data set (data/make_data.py, register 001), written in a
''' temp folder through the library's own table classes, as the register program writes them.
''' The working directory is the folder above the tables, where the export finds DSFinV-K_index.xml.
''' </summary>
<Collection("CurrentDirectory")>
Public Class DSFinVKTests
    Implements IDisposable

    Private Const K As String = "001"
    Private ReadOnly d As String = NeuerOrdner()
    Private ReadOnly dbf As String = d & "DBF/"
    Private ReadOnly ziel As String = d & "Export/"

    Public Sub New()
        SchreibeDatenbestand(d)
        File.Copy(Path.Combine(DatenOrdner(), "DSFinV-K_index.xml"), d & "DSFinV-K_index.xml")
        Directory.CreateDirectory(ziel)
        Directory.SetCurrentDirectory(d)
        DSFinVK.initCodeBase(dbf)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DSFinVK.deinitCodeBase()
        Directory.SetCurrentDirectory(Path.GetTempPath())
        LoescheOrdner(d)
    End Sub

    Private Shared Function DatenOrdner(<Runtime.CompilerServices.CallerFilePath> Optional ByVal src As String = "") As String
        Return Path.Combine(Path.GetDirectoryName(src), "..", "..", "..", "data")
    End Function

    ''' <summary>One closing: the register's closing record, the DSFinV-K closing and its bons (10,00 each, at 10:00 on the day).</summary>
    Private Sub Abschluss(ByVal iZNr As Integer, ByVal strTag As String, ByVal iBonVon As Integer, ByVal iBonBis As Integer)
        Dim oAbschluss As New CHISAbschlussXXX(K)
        oAbschluss.OeffneDatei(True, dbf)
        oAbschluss.AppendBlank()
        oAbschluss.FeldDatum = strTag.Replace("-", "")
        oAbschluss.FeldZeit = "20:00:00"
        oAbschluss.FeldZNr = iZNr
        oAbschluss.SchliesseDatei()

        Dim oZ As New CHISDSFinVK_AbschlussXXX(K)
        oZ.OeffneDatei(True, dbf)
        oZ.AppendBlank()
        oZ.FeldZKasseID = "K001"
        oZ.FeldZNrInt = iZNr
        oZ.FeldZErstellung = strTag & "T20:00:00"
        oZ.FeldBuchungstag = strTag
        oZ.FeldZStartID = DSFinVK.makeDSFinVK_BonID(K, iBonVon)
        oZ.FeldZEndeID = DSFinVK.makeDSFinVK_BonID(K, iBonBis)
        oZ.FeldZahlungen = 1234.5
        oZ.FeldBarzahlungen = 1234.5
        oZ.FeldFirmaNr = "001"
        oZ.FeldFilialNr = "001"
        oZ.FeldKasseNr = K
        oZ.SchliesseDatei()

        Dim oBon As New CHISDSFinVK_BonkopfXXX(K)
        oBon.OeffneDatei(True, dbf)
        For iBon As Integer = iBonVon To iBonBis
            oBon.AppendBlank()
            oBon.FeldBonID = DSFinVK.makeDSFinVK_BonID(K, iBon)
            oBon.FeldBonNr = iBon
            oBon.FeldBonTyp = "Beleg"
            oBon.FeldBonStart = strTag & "T10:00:00"
            oBon.FeldBonEnde = strTag & "T10:01:00"
            oBon.FeldUmsatzBrutto = 10
        Next
        oBon.SchliesseDatei()
    End Sub

    Private Function Zeilen(ByVal archiv As ZipArchive, ByVal strDatei As String) As String()
        Using r As New StreamReader(archiv.GetEntry(strDatei).Open())
            Return r.ReadToEnd().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    ''' <summary>
    ''' Per closing and zip mode 2, two closings on two days give one zip each in the target
    ''' folder (20 CSV files and index.xml), the TAR export of the first day is unpacked beside them,
    ''' and the info file counts bons, closings and TAR exports per day.
    ''' </summary>
    <Fact>
    Public Sub J1_Export_je_Abschluss_gezippt_mit_Zaehlung_je_Tag()
        Abschluss(1, "2024-03-01", 1, 2)
        Abschluss(2, "2024-03-02", 3, 3)
        Dim oFirmen As New CHISDSFinVK_Historie_FirmenXXX(K)
        oFirmen.OeffneDatei(True, dbf)
        oFirmen.CheckAppendFirma(1, "001", "Schuhhaus Lange", "Markt 1", "34117", "Kassel", "DEU", "026/123/45678", "DE123456789")
        oFirmen.SchliesseDatei()
        Dim tar As String = d & "TAR/"
        Directory.CreateDirectory(tar)
        File.WriteAllText(d & "K001_20240301_200500.tar", "tar")
        Using z As ZipArchive = ZipFile.Open(tar & "K001_20240301_200500.tar.zip", ZipArchiveMode.Create)
            z.CreateEntryFromFile(d & "K001_20240301_200500.tar", "K001_20240301_200500.tar")
        End Using

        Dim erg = New CDSFinVK_Export(K, dbf, dbf, tar, False).export("K001", #3/1/2024#, #3/2/2024#, ziel, True, 2, True)

        Assert.Equal("", erg.FehlerText)
        Assert.Equal({"DSFinVKExport_K001_ZNr_000001.zip", "DSFinVKExport_K001_ZNr_000002.zip", "ExportInfo_K001_20240301_bis_20240302.csv", "K001_20240301_200500.tar"},
                     Directory.GetFiles(ziel).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
        Assert.Empty(Directory.GetDirectories(ziel))
        Using z1 As ZipArchive = ZipFile.OpenRead(ziel & "DSFinVKExport_K001_ZNr_000001.zip"), z2 As ZipArchive = ZipFile.OpenRead(ziel & "DSFinVKExport_K001_ZNr_000002.zip")
            Assert.Equal(21, z1.Entries.Count)
            Assert.Equal(20, z1.Entries.Where(Function(e) e.Name.EndsWith(".csv")).Count())
            Assert.Contains("<URL>transactions.csv</URL>", New StreamReader(z1.GetEntry("index.xml").Open()).ReadToEnd())
            Assert.Equal({"K001;2024-03-01T20:00:00;1;2024-03-01;;001/000001;001/000002;Schuhhaus Lange;Markt 1;34117;Kassel;DEU;026/123/45678;DE123456789;1234,50;1234,50"},
                         Zeilen(z1, "cashpointclosing.csv").Skip(1).ToArray())
            Assert.Equal({"001/000001", "001/000002"}, Zeilen(z1, "transactions.csv").Skip(1).Select(Function(z) z.Split(";"c)(3)).ToArray())
            Assert.Equal({"001/000003"}, Zeilen(z2, "transactions.csv").Skip(1).Select(Function(z) z.Split(";"c)(3)).ToArray())
        End Using
        Assert.Equal({"Datum;AnzBelege;BelegNrVon;BelegNrBis;AnzAbschluesse;ZNrVon;ZNrBis;AnzTARExporte",
                      "2024-03-01;2;001/000001;001/000002;1;1;1;1",
                      "2024-03-02;1;001/000003;001/000003;1;2;2;0"},
                     File.ReadAllLines(ziel & "ExportInfo_K001_20240301_bis_20240302.csv"))
    End Sub

    ''' <summary>In agency mode the owner comes from HIS's company table, its country as ISO alpha-3, and pa.csv names agency 1.</summary>
    <Fact>
    Public Sub J1a_Agenturmodus_nimmt_den_Inhaber_aus_FIRMEN()
        Abschluss(7, "2024-03-01", 1, 1)
        Dim oLand As New PrineRen.CHISLaender(dbf)
        oLand.OeffneDatei(True, dbf)
        oLand.AppendBlank()
        oLand.FeldLKZ = "A"
        oLand.FeldISO3166_A2 = "AT"
        oLand.FeldISO3166_A3 = "AUT"
        oLand.SchliesseDatei()
        Dim oFirma As New PrineRen.CHISFirmen(dbf)
        oFirma.OeffneDatei(True, dbf)
        oFirma.AppendBlank()
        oFirma.FeldNummer = "005"
        oFirma.FeldName1 = "Agentur Berger"
        oFirma.FeldLand = "A"
        oFirma.SchliesseDatei()

        Dim oExport As New CDSFinVK_Export(K, dbf, dbf, "", False)
        oExport.setAgenturExportAktiv("005")
        Dim erg = oExport.export("K001", #3/1/2024#, #3/1/2024#, ziel, False, 0, False)

        Assert.Equal("", erg.FehlerText)
        Dim lauf As String = Directory.GetDirectories(ziel).Single() & "/"
        Dim spalten As String() = File.ReadAllLines(lauf & "cashpointclosing.csv")(1).Split(";"c)
        Assert.Equal("Agentur Berger", spalten(7))
        Assert.Equal("AUT", spalten(11))
        Assert.Equal("1", File.ReadAllLines(lauf & "pa.csv")(1).Split(";"c)(3))
    End Sub

    <Fact>
    Public Sub J1_fehlende_Tabelle_bricht_vor_dem_Schreiben_ab()
        Abschluss(1, "2024-03-01", 1, 1)
        File.Delete(dbf & "DSKTV001.DBF")
        File.Delete(dbf & "DSKTV001.dbf")

        Dim erg = New CDSFinVK_Export(K, dbf, dbf, "", False).export("K001", #3/1/2024#, #3/1/2024#, ziel, False, 0, True)

        Assert.Equal("Fehlende DSFinV-K-Datenbanken: DSKTV001.DBF", erg.FehlerText)
        Assert.Empty(Directory.GetFileSystemEntries(ziel))
    End Sub

    <Fact>
    Public Sub J1_Zeitraum_ohne_Abschluss_schreibt_keine_Datei()
        Abschluss(1, "2024-03-01", 1, 1)

        Dim erg = New CDSFinVK_Export(K, dbf, dbf, "", False).export("K001", #4/1/2024#, #4/30/2024#, ziel, False, 1, True)

        Assert.Equal("", erg.FehlerText)
        Assert.Empty(Directory.GetFiles(Directory.GetDirectories(ziel).Single()))
        Assert.Equal({"Datum;AnzBelege;BelegNrVon;BelegNrBis;AnzAbschluesse;ZNrVon;ZNrBis;AnzTARExporte"}, File.ReadAllLines(ziel & "ExportInfo_K001_20240401_bis_20240430.csv"))
    End Sub

    ''' <summary>
    ''' The sample history appends a version only where a value changed (branch: 14 closings,
    ''' 6 changes), and the version valid at a closing is found.
    ''' </summary>
    <Fact>
    Public Sub J8_Beispielhistorie_haengt_nur_Aenderungen_an()
        MDSFinVK_TEST.TestHistorie(K, dbf, False)

        Dim felder As List(Of String) = Nothing, laengen As List(Of Integer) = Nothing
        Assert.Equal(7, LiesDbf(dbf & "DSHFL001.DBF", felder, laengen).Count)
        Dim oFiliale As New CHISDSFinVK_Historie_FilialenXXX(K)
        oFiliale.OeffneDatei(True, dbf)
        Assert.True(oFiliale.SucheHistorieFiliale(2, "101"))
        Assert.Equal("Name 101", oFiliale.FeldName.TrimEnd())
        Assert.True(oFiliale.SucheHistorieFiliale(4, "101"))
        Assert.Equal("Name 102", oFiliale.FeldName.TrimEnd())
        Assert.False(oFiliale.SucheHistorieFiliale(5, "999"))
        oFiliale.SchliesseDatei()
    End Sub

    ''' <summary>
    ''' A VAT rate changed again within the same closing replaces that closing's version, so the
    ''' closing finds the new rate and the table holds one record for it.
    ''' </summary>
    <Fact>
    Public Sub J8_Umsatzsteuer_zweimal_in_einem_Abschluss_gilt_die_letzte()
        Dim oUSt As New CHISDSFinVK_Historie_UmsatzsteuerXXX(K)
        oUSt.OeffneDatei(True, dbf)
        oUSt.CheckAppendUmsatzsteuer(4, 1, 19.0, "Allgemeiner Steuersatz")
        oUSt.CheckAppendUmsatzsteuer(5, 1, 16.0, "Gesenkter allgemeiner Steuersatz")
        oUSt.CheckAppendUmsatzsteuer(5, 1, 19.0, "Allgemeiner Steuersatz")
        oUSt.SchliesseDatei()

        oUSt.OeffneDatei(True, dbf)
        Assert.True(oUSt.SucheHistorieUmsatzsteuer(5, 1))
        Assert.Equal(19.0, oUSt.FeldSatz)
        Assert.Equal("Allgemeiner Steuersatz", oUSt.FeldBeschreibung.TrimEnd())
        oUSt.SchliesseDatei()
        Dim felder As List(Of String) = Nothing, laengen As List(Of Integer) = Nothing
        Assert.Equal(2, LiesDbf(dbf & "DSHUS001.DBF", felder, laengen).Count)
    End Sub

    ''' <summary>
    ''' A signature of 1234 characters goes to TA_SIG (100) and 12 overflow records, and the
    ''' receipt's QR-code data read it back whole, with the signing unit's history.
    ''' </summary>
    <Fact>
    Public Sub J7_lange_Signatur_wird_geteilt_und_ganz_gelesen()
        Dim strSignatur As String = String.Concat(Enumerable.Range(0, 1234).Select(Function(i) ChrW(AscW("A"c) + i Mod 26)))
        Dim oTSE As New CHISDSFinVK_Historie_TSEXXX(K)
        oTSE.OeffneDatei(True, dbf)
        oTSE.CheckAppendTSE("001/000001", 1US, "c2VyaWFs", "73657269616c", "ecdsa-plain-SHA384", "unixTime", "UTF-8", "UFVCTElD", "Q0VSVA==", "BSI-K-TR-0000", "V0")
        oTSE.SchliesseDatei()
        Dim oTA As New CHISDSFinVK_Bonkopf_TransaktionXXX(K)
        oTA.OeffneDatei(True, dbf)
        oTA.AppendBlank()
        oTA.FeldBonID = "001/000005"
        oTA.FeldTSEIDInt = 1US
        oTA.FeldTransaktionNrInt = 15UL
        oTA.FeldSignaturzaehlerEnde = 31UL
        oTA.FeldSignatur = strSignatur
        oTA.SchliesseDatei()

        Dim strQR As String = "", strKasse As String = "", strArt As String = "", strDaten As String = "", iTA As ULong, iSigZ As ULong
        Dim strStart As String = "", strEnde As String = "", strAlgo As String = "", strZeit As String = "", strSig As String = "", strKey As String = "", strSer As String = "", strOct As String = ""
        Assert.True(DSFinVK.getTransactionInfo4QRCode(K, dbf, "001/000005", strQR, strKasse, strArt, strDaten, iTA, iSigZ, strStart, strEnde, strAlgo, strZeit, strSig, strKey, strSer, strOct))

        Assert.Equal(strSignatur, strSig)
        Assert.Equal(15UL, iTA)
        Assert.Equal(31UL, iSigZ)
        Assert.Equal("ecdsa-plain-SHA384", strAlgo)
        Dim felder As List(Of String) = Nothing, laengen As List(Of Integer) = Nothing
        Assert.Equal(12, LiesDbf(dbf & "DSKTS001.DBF", felder, laengen).Count)
    End Sub

    ''' <summary>
    ''' The split width is TA_SIG's own (100), also when a run's first signature goes to a receipt
    ''' whose signature already has overflow records: a later long signature is still read whole.
    ''' </summary>
    <Fact>
    Public Sub J7_Breite_der_Teilung_kommt_aus_dem_Feld_nicht_aus_den_Zusatzsaetzen()
        Dim strSignatur As String = String.Concat(Enumerable.Range(0, 1234).Select(Function(i) ChrW(AscW("A"c) + i Mod 26)))
        Dim oTA As New CHISDSFinVK_Bonkopf_TransaktionXXX(K)
        oTA.OeffneDatei(True, dbf)
        oTA.AppendBlank()
        oTA.FeldBonID = "001/000005"
        oTA.FeldSignatur = strSignatur
        oTA.SchliesseDatei()
        ' a new run: the shared width is not known yet
        GetType(CHISDSFinVK_Bonkopf_TransaktionXXX).GetField("m_iLaenge_TA_SIG", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, 0)

        oTA.OeffneDatei(True, dbf)
        Assert.True(oTA.SucheBonID("001/000005"))
        oTA.FeldSignatur = strSignatur
        oTA.AppendBlank()
        oTA.FeldBonID = "001/000006"
        oTA.FeldSignatur = strSignatur
        oTA.SchliesseDatei()

        oTA.OeffneDatei(True, dbf)
        Assert.True(oTA.SucheBonID("001/000006"))
        Assert.Equal(strSignatur, oTA.FeldSignatur.TrimEnd())
        oTA.SchliesseDatei()
    End Sub

    ''' <summary>
    ''' A receipt whose signature and process data overflowed gets new, shorter ones: they are
    ''' read back alone, without the old overflow records.
    ''' </summary>
    <Fact>
    Public Sub J7_kurze_Signatur_nach_langer_bringt_keine_alten_Zusatzsaetze()
        Dim strLang As String = New String("L"c, 600)
        Dim oTA As New CHISDSFinVK_Bonkopf_TransaktionXXX(K)
        oTA.OeffneDatei(True, dbf)
        oTA.AppendBlank()
        oTA.FeldBonID = "001/000005"
        oTA.FeldSignatur = strLang
        oTA.FeldProcessData = strLang
        oTA.FeldSignatur = "kurz"
        oTA.FeldProcessData = "Beleg^10.00:Bar"
        Assert.Equal("kurz", oTA.FeldSignatur.TrimEnd())
        Assert.Equal("Beleg^10.00:Bar", oTA.FeldProcessData.TrimEnd())
        oTA.SchliesseDatei()
    End Sub

    ''' <summary>
    ''' A damaged table is repaired (by a dosbox.exe standing in for the 64-bit repair, which takes
    ''' longer than five seconds) and opened only once the repair has finished.
    ''' </summary>
    <Fact>
    Public Sub J1_defekte_Tabelle_wird_nach_der_Reparatur_geoeffnet()
        File.WriteAllBytes(dbf & "DEFEKT.dbf", {0})
        SchreibeDbf(dbf & "DEFEKT.gut", {"NR C 5 0"}, {New String() {"1"}})
        File.WriteAllText(d & "korrdb.exe", "")
        File.WriteAllText(d & "korrdb64.bat", "")
        File.WriteAllText(d & "dosbox.exe", "#!/bin/sh" & vbLf & "sleep 6" & vbLf & "f=${4#korrdb64.bat }" & vbLf & "cp ""$f.gut"" ""$f.dbf""" & vbLf)
        Process.Start(New ProcessStartInfo("chmod", "+x " & d & "dosbox.exe") With {.UseShellExecute = False}).WaitForExit()
        Dim db As Integer = PrineRen.globale_HIS_Funktionen.Oeffne(PrineRen.globale_Variablen.cb, "DEFEKT", dbf)
        Assert.NotEqual(0, db)
        Assert.Equal(1, CodeBase.d4recCount(db))
    End Sub

End Class
