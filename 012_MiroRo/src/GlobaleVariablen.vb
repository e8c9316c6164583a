''' <summary>
''' Holds process-wide public fields with no logic of their own; any code may read or change them,
''' so their values depend on call order. Only cgHISArtikelMaske, ngMaxGr and cgText_UNBEKANNT get
''' initial values here.
''' </summary>
Public Module globaleVariablen
    '----------------------------------------------------
    ' Globale Variablen der HISLightDBNet.exe
    '----------------------------------------------------
    Public cb As Integer
    Public cLT() As String
    Public cFT() As String
    Public AddLog As CTxtProtokoll

    Public cgHISTempPfad As String
    Public cgTempPfad As String
    Public cgDateiPfad As String
    Public cgHISMemoPfad As String

    Public cgHISArtikelMaske As String = ""

    Public cgFremdbarcode As String
    Public cgBarcodeQuersumme As String

    Public ngHISUserID As Integer
    Public ngListenNr As Int16

    Public cgBenutzerNr As String
    Public ngStationNr As Int16
    Public cgLaufNr As String

    Public ngMaxGr As Int16 = 40

    Public cgText_UNBEKANNT As String = "UNBEKANNT"
End Module
