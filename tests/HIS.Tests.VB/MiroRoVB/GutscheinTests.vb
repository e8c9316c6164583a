Imports MiroRo

''' <summary>Vouchers on DBF: 012's AI_Gutschein over GUTSCHN and GUTSCHNH of the data set.</summary>
<Collection("CurrentDirectory")>
Public Class GutscheinTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own data set in a new temp folder made the current directory;
    ''' the field initializer runs before the constructor body, so the rows below go into that
    ''' folder.
    ''' </summary>
    Private ReadOnly m_strOrdner As String = NeuerDatenbestand()

    Public Sub New()
        ' Customer 000042 and staff member 0007 are what the numbers 42 and 7 given to the
        ' vouchers resolve to, giving the expected names "Berger, Anna" and "Huber, Bernd".
        NeuerSatz("KUNDEN", "MANDANT", "01", "NUMMER", "000042", "NAME1", "Anna", "NAME2", "Berger", "ORT", "Linz")
        NeuerSatz("PERSONAL", "MANDANT", "01", "NUMMER", "0007", "NACHNAME", "Huber", "VORNAME", "Bernd")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deleting the folder after each test keeps vouchers and numbers from leaking into the
        ' next test's data set.
        LoescheDatenbestand(m_strOrdner)
    End Sub

    ''' <summary>A voucher created with the till's next number, topped up, found by the filter, with its history.</summary>
    <Fact>
    Public Sub Gutschein_wird_erstellt_aufgeladen_gefiltert_mit_Historie()
        Dim iNummer, iSatzNr, iHistorie As Integer
        ' On a fresh data set no voucher exists yet, so till "000" hands out 1 as the next number.
        Assert.True(AI_Gutschein.getNextNr("000", iNummer))
        Assert.Equal(1, iNummer)
        Assert.True(AI_Gutschein.erstelleGutschein("1", iNummer, 1, 50, 42, 7, False, True, True, Date.MaxValue, New Date(2030, 12, 31), 0, 0, iSatzNr, "EXT-1"))
        Assert.True(AI_Gutschein.erstelleGutscheinHistorie(iNummer, "000", AI_Gutschein.BEW_ART.AUSGESTELLT, 50, "000", "000", "", 7, iHistorie))
        ' The top-up adds 20 and replaces the valid-until date, which is why 2031-12-31 and not
        ' 2030-12-31 is expected below.
        Assert.True(AI_Gutschein.aufladenGutschein(iSatzNr, 20, Date.MaxValue, New Date(2031, 12, 31)))
        Assert.True(AI_Gutschein.erstelleGutscheinHistorie(iNummer, "000", AI_Gutschein.BEW_ART.AUFGELADEN, 20, "000", "000", "", 7, iHistorie))

        Dim filter As New Gutschein_DataFilter With {.bStatusOffen = True}
        filter.listArt.Add(Gutschein_DataFilter.GutscheinArt.Geschenkgutschein)
        Dim listDaten As New ArrayList
        Assert.Equal(1, AI_Gutschein.getFilterData("01", filter, listDaten))
        Dim oDaten = CType(listDaten(0), Gutschein_DataDB)
        ' The number 1 is stored as six digits, "000001".
        Assert.Equal("000001", oDaten.strNummer)
        ' The issued amount stays 50; the top-up is kept apart as 20, and the remainder below is
        ' their sum, 50 + 20 = 70.
        Assert.Equal(50.0, oDaten.dBetrag)
        Assert.Equal(20.0, oDaten.dAufladungBetrag)
        Assert.Equal("Berger, Anna", oDaten.strKundName)
        Assert.Equal("Huber, Bernd", oDaten.strPersNname)
        Assert.Equal("EUR", oDaten.strFremdwaehrung)
        Assert.Equal(New Date(2031, 12, 31), oDaten.dtGueltigBis)
        Dim oGutschein As New AI_Gutschein(iSatzNr)
        Assert.Equal(70.0, oGutschein.getRestBetrag())
        Assert.True(oGutschein.getWiederaufladbar())
        oGutschein.Dispose()

        ' A third history entry of the change type; the history then lists the movement codes 1, 2
        ' and 9 in the order they were written.
        Assert.True(AI_Gutschein.erstelleGutscheinHistorie_Aenderung(iNummer, "000", 7, AI_Gutschein.AENDERUNG_ART.AENDERUNG_ART, "1", "2", iHistorie))
        Dim listHistorie As New ArrayList
        Assert.Equal(3, AI_Gutschein.getHistorieData("000001", "000", listHistorie))
        Assert.Equal({1, 2, 9}, listHistorie.Cast(Of Gutschein_DataDetail).Select(Function(h) h.iBEW_ART).ToArray())
        Assert.Equal("Huber, Bernd", CType(listHistorie(1), Gutschein_DataDetail).strPersName)
        Assert.Equal("Huber, Bernd", CType(listHistorie(2), Gutschein_DataDetail).strPersName)

        ' A record number that does not exist gives an empty voucher, not the one read before.
        Dim slistDaten As New SortedList(Of Integer, Gutschein_DataDB)
        ' The count is one entry per requested record number, so 2 even though record 77 does not
        ' exist.
        Assert.Equal(2, AI_Gutschein.getGutscheinData(New List(Of Integer) From {iSatzNr, 77}, slistDaten))
        Assert.Equal("000001", slistDaten(iSatzNr).strNummer.Trim())
        Assert.Equal("", slistDaten(77).strNummer.Trim())
        Assert.True(AI_Gutschein.getNextNr("000", iNummer))
        ' Only number 1 was used, so the next number is 2.
        Assert.Equal(2, iNummer)
    End Sub

    ''' <summary>A voucher of 50 topped up by 20 and redeemed for 60 is partly redeemed, with 10 left.</summary>
    <Fact>
    Public Sub Aufgeladener_Gutschein_ueber_dem_Ausgabebetrag_eingeloest_ist_teilweise_eingeloest()
        Dim iSatzNr, iHistorie As Integer
        ' Voucher number 3 is created with 0 for customer and staff, so no names are looked up in
        ' this test.
        Assert.True(AI_Gutschein.erstelleGutschein("1", 3, 1, 50, 0, 0, False, True, True, Date.MaxValue, Date.MaxValue, 0, 0, iSatzNr))
        Assert.True(AI_Gutschein.erstelleGutscheinHistorie(3, "000", AI_Gutschein.BEW_ART.AUSGESTELLT, 50, "000", "000", "", 7, iHistorie))
        Assert.True(AI_Gutschein.aufladenGutschein(iSatzNr, 20, Date.MaxValue, Date.MaxValue))

        Dim oGutschein As New HISDatenbanken_TaldeVik_VB.CTaldeVik_Gutschein
        oGutschein.OeffneDatei()
        Assert.True(oGutschein.SucheGutschein("000", "3"))
        ' Redeeming 60 of 50 + 20 = 70 leaves 10, so the voucher is not fully redeemed.
        oGutschein.Einloesen(Date.Today, "001", 7, 60)
        Assert.Equal(10.0, oGutschein.Restbetrag())
        Assert.False(oGutschein.Eingeloest())
        oGutschein.SchliesseDatei()

        Dim filter As New Gutschein_DataFilter With {.bStatusEing = True}
        filter.listArt.Add(Gutschein_DataFilter.GutscheinArt.Alle)
        Dim listDaten As New ArrayList
        ' The status filter for fully redeemed vouchers finds none; the partly redeemed filter on
        ' the next lines finds this one.
        Assert.Equal(0, AI_Gutschein.getFilterDataHistorie("01", filter, listDaten))
        filter = New Gutschein_DataFilter With {.bStatusTeilEing = True}
        filter.listArt.Add(Gutschein_DataFilter.GutscheinArt.Alle)
        Assert.Equal(1, AI_Gutschein.getFilterDataHistorie("01", filter, listDaten))
    End Sub

    ''' <summary>The customer filter with a number range and a marker lists only the marked customers inside the range.</summary>
    <Fact>
    Public Sub Kundenfilter_mit_Merker_haelt_den_Nummernbereich_ein()
        ' Customers 10, 42 and 100 all carry marker 1, but only 42 lies inside the number range 20
        ' to 99.
        NeuerSatz("KUNDEN", "MANDANT", "01", "NUMMER", "000010", "NAME1", "Eva", "NAME2", "Aigner")
        NeuerSatz("KUNDEN", "MANDANT", "01", "NUMMER", "000100", "NAME1", "Franz", "NAME2", "Wagner")
        NeuerSatz("KMERKER", "ID", "0001", "MANDANT", "01", "NAME", "Newsletter", "ANZ_KUNDEN", "3")
        For Each strNummer In {"000010", "000042", "000100"}
            NeuerSatz("KMERKELE", "ID", "0001", "NUMMER", strNummer)
        Next
        Dim oFilter As New Gutschein_KundenFilter("01", "") With {.KundenNr = True, .KundenNrVon = 20, .KundenNrBis = 99, .Merker = True}
        oFilter.MerkerOK.Add(1)

        Dim slistKunden As SortedList(Of String, String) = Nothing
        ' The list is keyed by customer number and holds "surname, first name", so one of the
        ' three marked customers is returned.
        Assert.Equal(1, oFilter.sucheKunden(slistKunden))
        Assert.Equal("Berger, Anna", slistKunden("000042"))
    End Sub

    ''' <summary>Error path: a number (or external number) already given is reported taken.</summary>
    <Fact>
    Public Sub Vergebene_Gutscheinnummer_ist_nicht_frei()
        Dim iSatzNr As Integer
        ' True means the number is still free; the same check gives False once voucher 5 exists.
        Assert.True(AI_Gutschein.checkNummer(5))
        Assert.True(AI_Gutschein.erstelleGutschein("1", 5, 2, 10, 0, 0, False, False, False, Date.MaxValue, Date.MaxValue, 0, 0, iSatzNr, "EXT-5"))

        Assert.False(AI_Gutschein.checkNummer(5))
        Assert.False(AI_Gutschein.checkNummerExtern("EXT-5"))
        ' Numbers and external numbers that were never given stay free.
        Assert.True(AI_Gutschein.checkNummer(6))
        Assert.True(AI_Gutschein.checkNummerExtern("EXT-6"))
    End Sub

End Class
