Imports TaldeVik
Namespace HISDatenbanken_TaldeVik_VB
''' <summary>
''' Die CHISDB_WVKopfdatei ist eine Querydatei, mit deren Hilfe die Verschiebedaten eingelesen werden.
''' 
''' Die Verschiebenummer (von-, nachFIliale, Auftragsnummer, ...) bilden die Datenstruktur und wird durch die Dateistruktur von USR beschrieben
''' </summary>
''' <remarks>Von dieser Klasse wird ein Objekt klsWVKopf instanziert.</remarks>
    Public Class CTaldeVik_WVKopf
        Inherits CTaldeVik_Datenbank

#Region " Eigenschaften"
        ''' <summary>
        ''' Transfer types as stored in the two-character art field.
        ''' </summary>
        Public Const UmlagerArt_ArtUmlager As String = "UM"
        Public Const UmlagerArt_ArtAnforder As String = "AN"
        Public Const UmlagerArt_ArtWarenein As String = "WE"
        Public Const UmlagerArt_ArtRekla As String = "RL"
        Public Const UmlagerArt_ArtAutoUml As String = "AU"
        Public Const UmlagerArt_ArtAutoAnf As String = "AA"
        Public Const UmlagerArt_ArtKassUml As String = "KU"
        Public Const UmlagerArt_ArtKassAnf As String = "KA"

        ''' <summary>
        ''' Status codes. "Open" is two spaces, not an empty string, so it will not match a trimmed
        ''' status value.
        ''' </summary>
        Public Const UmlagerStatus_StatTeilErl As String = "TE"
        Public Const UmlagerStatus_StatErldigt As String = "ER"
        Public Const UmlagerStatus_StatStorn As String = "ST"
        Public Const UmlagerStatus_StatOffen As String = "  "
        Public Const UmlagerStatus_StatFehler As String = "FE"
#End Region

        ''' <summary>
        ''' Erzeigt eine neue Objektinstanz dieser Klasse CTaldeVik_WVKopf
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' Opens "wv_kopf" and passes "wv_kopf" to the base class as the index name.
            MyBase.New("wv_kopf", "wv_kopf")
            ' Initialisierung der Struktur
        End Sub

        ''' <summary>
        ''' Sucht nach dem Statuswert, dzt. sind folgende Indexwerte definiert: 
        ''' </summary>
        ''' <remarks>    <item>
        ''' <term>"ER"</term>
        ''' <description>Erledigt</description>
        ''' </item>
        ''' <item>
        ''' <term>"AU"</term>
        ''' <description>Angelegt in der Umlagerung</description>
        ''' </item> 
        ''' <item>
        ''' <term>"TR"</term>
        ''' <description>Transfer</description>
        ''' </item></remarks>
        Public Function SucheStatus(strStatus As String) As Boolean
            ' Selects the status index, and the status value is the whole search key.
            SetzeIndex("wv_sart")
            Return (HISSeek(strStatus) = TaldeVik.DBCode.__r4success)
        End Function

        ''' <summary>
        ''' SucheIartNrVerschiebeNr
        ''' </summary>
        ''' <param name="strIArtNr">String - InterneArtikelnummer, die zu suchen ist.</param>
        ''' <param name="strVerschiebeNr">String -Verschiebenummer, die zu suchen ist.</param>
        ''' <returns>Gibt True zurück, wenn die Kombination aus InterneArtikelnummer und Verschiebenummer gefunden wurde.</returns>
        ''' <remarks></remarks>
        Public Function SucheIartNrVerschiebeNr(strIArtNr As String, strVerschiebeNr As String) As Boolean
            SetzeIndex("wv_kopf")
            ' Key is the internal article number followed by the transfer number, both at stored
            ' width. NeueVerschiebeNrQUABETRA calls this method, so generating a number also
            ' switches to this index and moves the record pointer.
            Return (HISSeek(strIArtNr & strVerschiebeNr) = TaldeVik.DBCode.__r4success)
        End Function

        ''' <summary>
        ''' SucheErfDatum
        ''' </summary>
        ''' <param name="dtDatum">Datum, nach dem Einträge gesucht werden sollen</param>
        ''' <returns>Gibt True zurück, wenn Einträge mit diesem oder einem späteren Datum gefunden wurden.</returns>
        ''' <remarks>Sucht alle Einträge seit dem gewünschten Tag</remarks>
        Public Function SucheErfDatum(dtDatum As Date) As Boolean
            SetzeIndex("wv_edat")
            ' Soft search on the date index with an eight-digit key: year, then month, then day.
            Return (SucheSoft(dtDatum.ToString("yyyyMMdd")))
        End Function

        ''' <summary>
        ''' SucheVerschiebung
        ''' </summary>
        ''' <param name="strBarcode">Barcode der gescannt wurde.</param>
        ''' <returns>Gibt True zurück, wenn der Eintrag unter diesem Barcode (Verschiebenummer) gefunden wurde</returns>
        ''' <remarks></remarks>
        Public Function SucheVerschiebung(strBarcode As String) As Boolean
            ' Drops the first two barcode characters and searches the next 19. A barcode shorter
            ' than 21 characters raises ArgumentOutOfRangeException. Whichever index is currently
            ' selected is switched to the wv_kopf index first.
            SetzeIndex("wv_kopf")
            Return (HISSeek(strBarcode.Substring(2, 19)) = TaldeVik.DBCode.__r4success)
        End Function

        ''' <summary>
        ''' Erzeugt eine eindeutige Verschiebenummer
        ''' </summary>
        ''' <param name="iStationsNr">Die Stationsnummer</param>
        ''' <param name="strIArtNr">Die interne Artikelnummer</param>
        ''' <returns>Eine eindeutige Verschiebenummer, die noch nicht in der Datenbank enthalten ist.</returns>
        ''' <remarks></remarks>
        Public Function NeueVerschiebeNrQUABETRA(ByVal iStationsNr As Short, ByVal strIArtNr As String) As String
            Dim dtNow As Date = Date.Now
            ' Hundredths of a second since midnight. For example, 10:15:30.250 gives 3600000 +
            ' 90000 + 3000 + 25 = 3693025. The largest value is 8640000, which is seven digits.
            ' Millisecond / 10 is a Double and is rounded when stored as Integer.
            Dim lSerial As Integer = (dtNow.Hour * 360000) + (dtNow.Minute * 6000) + (dtNow.Second * 100) + (dtNow.Millisecond / 10)
            ' Layout is a two-digit station, a three-digit day of the year, then the serial
            ' zero-padded to the length of verschi_nr minus 5. For example, with a length of 12,
            ' station 7, day 45 and serial 3693025 give "070453693025".
            Dim strVerschiebeNr As String = StrZero(iStationsNr, 2) & StrZero(dtNow.DayOfYear, 3) & StrZero(lSerial, FeldVerschiebeNr.Length - 5)
            ' The station prefix keeps numbers from different stations apart. Within one station,
            ' the serial steps up by one until the pair of article and number is not in this file.
            ' Uniqueness is checked only per article and only against headers.
            While SucheIartNrVerschiebeNr(strIArtNr, strVerschiebeNr)
                lSerial = lSerial + 1
                strVerschiebeNr = StrZero(iStationsNr, 2) & StrZero(dtNow.DayOfYear, 3) & StrZero(lSerial, FeldVerschiebeNr.Length - 5)
            End While

            Return strVerschiebeNr
        End Function


#Region "Importfeldeigenschaften"

        ''' <summary>ErfassungsDatum Feldeigenschaft</summary>
        ''' <returns>ErfassungsDatum</returns>
        ''' <remarks></remarks>
        Public Property FeldErfDat As Date
            Get
                Return GetDateFeld("erf_dat")
            End Get
            Set(value As Date)
                SetDateFeld("erf_dat", value)
            End Set
        End Property

        ''' <summary>ErfassungsZeit Feldeigenschaft</summary>
        ''' <returns>ErfassungsZeit</returns>
        ''' <remarks></remarks>
        Public Property FeldErfZeit As String
            Get
                Return GetStringFeld("erf_zeit")
            End Get
            Set(value As String)
                SetStringFeld("erf_zeit", value)
            End Set
        End Property

        ''' <summary>InterneArtikelnummer Feldeigenschaft</summary>
        ''' <returns>InterneArtikelnummer</returns>
        ''' <remarks></remarks>
        Public Property FeldIArtNr As String
            Get
                Return GetStringFeld("iartnr")
            End Get
            Set(value As String)
                SetStringFeld("iartnr", value)
            End Set
        End Property

        ''' <summary>Verschiebenummer Feldeigenschaft</summary>
        ''' <returns>Verschiebenummer</returns>
        ''' <remarks></remarks>
        Public Property FeldVerschiebeNr As String
            Get
                Return GetStringFeld("verschi_nr")
            End Get
            Set(value As String)
                SetStringFeld("verschi_nr", value)
            End Set
        End Property

        ''' <summary>Art Feldeigenschaft</summary>
        ''' <returns>Art</returns>
        ''' <remarks></remarks>
        Public Property FeldArt As String
            Get
                ' Holds one of the UmlagerArt constants.
                Return GetStringFeld("art")
            End Get
            Set(value As String)
                SetStringFeld("art", value)
            End Set
        End Property

        ''' <summary>VonFiliale Feldeigenschaft</summary>
        ''' <returns>Start-Fililae</returns>
        ''' <remarks></remarks>
        Public Property FeldVonFil As String
            Get
                Return GetStringFeld("vonfil")
            End Get
            Set(value As String)
                SetStringFeld("vonfil", value)
            End Set
        End Property

        ''' <summary>EndFiliale Feldeigenschaft</summary>
        ''' <returns>End-Fililae</returns>
        ''' <remarks></remarks>
        Public Property FeldAnFil As String
            Get
                Return GetStringFeld("anfil")
            End Get
            Set(value As String)
                SetStringFeld("anfil", value)
            End Set
        End Property

        ''' <summary>User Feldeigenschaft</summary>
        ''' <returns>User</returns>
        ''' <remarks></remarks>
        Public Property FeldErfUser As String
            Get
                Return GetStringFeld("erf_user")
            End Get
            Set(value As String)
                SetStringFeld("erf_user", value)
            End Set
        End Property

        ''' <summary>Status Feldeigenschaft</summary>
        ''' <returns>Status</returns>
        ''' <remarks></remarks>
        Public Property FeldStatus As String
            Get
                ' Holds one of the UmlagerStatus constants.
                Return GetStringFeld("status")
            End Get
            Set(value As String)
                SetStringFeld("status", value)
            End Set
        End Property

        ''' <summary>Lastuser Feldeigenschaft</summary>
        ''' <returns>Lastuser</returns>
        ''' <remarks></remarks>
        Public Property FeldLastUser As String
            Get
                Return GetStringFeld("lastuser")
            End Get
            Set(value As String)
                SetStringFeld("lastuser", value)
            End Set
        End Property


        ''' <summary>Lieferschein-Druck Feldeigenschaft</summary>
        ''' <returns>Lieferschein gedruckt oder nicht?</returns>
        ''' <remarks></remarks>
        Public Property FeldLiefDruck As Boolean
            Get
                Return GetBoolFeld("lief_druck")
            End Get
            Set(value As Boolean)
                SetBoolFeld("lief_druck", value)
            End Set
        End Property

        ''' <summary>Lieferscheindatum Feldeigenschaft</summary>
        ''' <returns>Lieferscheindatum</returns>
        ''' <remarks></remarks>
        Public Property FeldLiefDat As Date
            Get
                Return GetDateFeld("lief_dat")
            End Get
            Set(value As Date)
                SetDateFeld("lief_dat", value)
            End Set
        End Property

        ''' <summary>Rechnungsdatum Feldeigenschaft</summary>
        ''' <returns>Rechnungssdatum</returns>
        ''' <remarks></remarks>
        Public Property FeldRechDat As Date
            Get
                Return GetDateFeld("rech_dat")
            End Get
            Set(value As Date)
                SetDateFeld("rech_dat", value)
            End Set
        End Property

        ''' <summary>Lieferscheinnummer Feldeigenschaft</summary>
        ''' <returns>Liesrscheinummer</returns>
        ''' <remarks></remarks>
        Public Property FeldLiefNr As String
            Get
                Return GetStringFeld("lief_nr")
            End Get
            Set(value As String)
                SetStringFeld("lief_nr", value)
            End Set
        End Property

        ''' <summary>Rechnungsnummer Feldeigenschaft</summary>
        ''' <returns>Rechnungsnummer</returns>
        ''' <remarks></remarks>
        Public Property FeldRechNr As String
            Get
                Return GetStringFeld("rech_nr")
            End Get
            Set(value As String)
                SetStringFeld("rech_nr", value)
            End Set
        End Property


        ''' <summary>Lieferstation Feldeigenschaft</summary>
        ''' <returns>Lieferstation</returns>
        ''' <remarks></remarks>
        Public Property FeldLiefStation As String
            Get
                Return GetStringFeld("lief_stati")
            End Get
            Set(value As String)
                SetStringFeld("lief_stati", value)
            End Set
        End Property

        ''' <summary>Rechnungsstation Feldeigenschaft</summary>
        ''' <returns>Rechnungsstation</returns>
        ''' <remarks></remarks>
        Public Property FeldRechStation As String
            Get
                Return GetStringFeld("rech_stati")
            End Get
            Set(value As String)
                SetStringFeld("rech_stati", value)
            End Set
        End Property

        ''' <summary>Rechnungs-Bögen gedruckt Feldeigenschaft</summary>
        ''' <returns>Rechnung gedruckt oder nicht?</returns>
        ''' <remarks></remarks>
        Public Property FeldRechDruck As Boolean
            Get
                Return GetBoolFeld("rech_druck")
            End Get
            Set(value As Boolean)
                SetBoolFeld("rech_druck", value)
            End Set
        End Property

        ''' <summary>
        ''' Bemerkung-Feldeigenschaft
        ''' </summary>
        ''' <returns>liefert Bemerkung zurück</returns>
        ''' <remarks></remarks>
        Public Property FeldBemerkung As String
            Get
                ' Stored as a memo field, so it is read and written through the memo accessors.
                Return GetMemoFeld("bemerkung")
            End Get
            Set(value As String)
                SetMemoFeld("bemerkung", value)
            End Set
        End Property

#End Region


    End Class
End Namespace
