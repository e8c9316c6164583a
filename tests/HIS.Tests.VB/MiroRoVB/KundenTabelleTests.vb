Imports MiroRo.HISDatenbanken_TaldeVik_VB

''' <summary>012's typed table classes over KUNDEN and RCKNAHME of the data set.</summary>
<Collection("CurrentDirectory")>
Public Class KundenTabelleTests
    Implements IDisposable

    Private ReadOnly m_strOrdner As String = NeuerDatenbestand()

    Public Sub Dispose() Implements IDisposable.Dispose
        LoescheDatenbestand(m_strOrdner)
    End Sub

    ''' <summary>A customer created through NeuenKundenAnlegen, found again by client and number.</summary>
    <Fact>
    Public Sub Neuer_Kunde_wird_angelegt_und_gelesen()
        Dim oKunden As New CTaldeVik_Kunden
        oKunden.OeffneDatei()
        oKunden.NeuenKundenAnlegen(42, "01")
        oKunden.FeldNachname = "Berger"
        oKunden.FeldVorname = "Anna"
        oKunden.SchreibeAZ()
        oKunden.SchliesseDatei()

        Dim oGelesen As New CTaldeVik_Kunden
        oGelesen.OeffneDatei()
        Assert.True(oGelesen.SucheMandantKundenNr("01", 42))
        Assert.Equal("000042", oGelesen.FeldNummer)
        Assert.Equal("Berger", oGelesen.FeldNachname.Trim())
        Assert.Equal("Anna", oGelesen.FeldVorname.Trim())
        Assert.Equal(Date.Today, oGelesen.GetDateFeld("erfdat"))
        Assert.False(oGelesen.SucheMandantKundenNr("02", 42))
        Assert.True(oGelesen.SucheKundenNr(42))
        oGelesen.SchliesseDatei()
    End Sub

    ''' <summary>The return-date search on a freshly opened RCKNAHME finds the return of that day, whatever its article.</summary>
    <Fact>
    Public Sub Ruecknahme_wird_nach_Datum_gefunden()
        NeuerSatz("RCKNAHME", "ID", "0000000001", "IARTNR", "000001", "JAHR", "2024", "MONAT", "05", "TAG", "02")
        NeuerSatz("RCKNAHME", "ID", "0000000002", "IARTNR", "000002", "JAHR", "2024", "MONAT", "03", "TAG", "15")

        Dim oRuecknahme As New MiroRo.CalteLin_TaldeVik_VB.CTaldeVik_Ruecknahme
        oRuecknahme.OeffneDatei()
        Assert.True(oRuecknahme.SucheRueckDat(New Date(2024, 3, 15)))
        Assert.Equal("0000000002", oRuecknahme.FeldID)
        oRuecknahme.SchliesseDatei()
    End Sub

End Class
