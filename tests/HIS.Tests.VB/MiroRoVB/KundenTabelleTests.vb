Imports MiroRo.HISDatenbanken_TaldeVik_VB

''' <summary>012's typed table classes over KUNDEN of the data set.</summary>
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

End Class
