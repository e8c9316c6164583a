Imports TaldeVik
Namespace HISDatenbanken_TaldeVik_VB
''' <summary>
''' Verwaltungsklasse der Positionsdaten einer Warenverschiebung (POS)
''' 
''' Die Verschiebenummer (von-, nachFIliale, Auftragsnummer, ...) bilden die Datenstruktur und wird durch die Dateistruktur von USR beschrieben
''' </summary>
''' <remarks></remarks>
    Public Class CTaldeVik_WVPos
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            ' Opens "wv_pos" and passes "wv_pos" to the base class as the index name.
            MyBase.New("wv_pos", "wv_pos")
            ' Initialisierung der Struktur
        End Sub

        ''' <summary>
        ''' SucheArtikelVerschiebeNr
        ''' 
        ''' Das Positionsfeld wird immer nach der invertierten Barcodenummer indiziert, wobei der User eventuell auch eine Stationsnummer setzen kann.
        ''' Unterscheidung Art 3 und Art 5
        ''' </summary>
        ''' <param name="strIArtNr">String - InterneArtikelnummer, die zu suchen ist.</param>
        ''' <param name="strVerschiebeNr">String - Verschiebenummer, die zu suchen ist.</param>
        ''' <returns>Gibt True zurück, wenn die Kombination aus InterneArtikelnummer und Verschiebenummer gefunden wurde.</returns>
        ''' <remarks></remarks>
        Public Function SucheIartNrVerschiebeNr(strIArtNr As String, strVerschiebeNr As String) As Boolean
            ' Same key layout as the header search, article number followed by transfer number, so
            ' a header and its positions are looked up with the same pair.
            SetzeIndex("wv_pos")
            Return (HISSeek(strIArtNr & strVerschiebeNr) = TaldeVik.DBCode.__r4success)
        End Function

        ''' <summary>
        ''' SucheArtikelVerschiebung Barcode 
        ''' 
        ''' Scanner im Handmodul
        ''' </summary>
        ''' <param name="strBarcode">String der gesucht werden soll.</param>
        ''' <returns>True wenn die Kombination erfolgreich aufgefunden wurde.</returns>
        ''' <remarks></remarks>
        Public Function SucheVerschiebung(strBarcode As String) As Boolean
            Dim bReturnCode As Boolean = False

            ' A 22-character barcode yields 19 characters starting at the third, and its last
            ' character is ignored. Any other length yields 21 characters from the third onward,
            ' so such a barcode needs at least 23 characters or it raises
            ' ArgumentOutOfRangeException. Whichever index is currently selected is used.
            If strBarcode.Length = 22 Then
                bReturnCode = (HISSeek(strBarcode.Substring(2, 19)) = TaldeVik.DBCode.__r4success)
            Else
                bReturnCode = (HISSeek(strBarcode.Substring(2, 21)) = TaldeVik.DBCode.__r4success)
            End If
            Return bReturnCode
        End Function
#Region "Importfeldeigenschaften"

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

        ''' <summary>ErledigtDatum Feldeigenschaft</summary>
        ''' <returns>ErledigtDatum</returns>
        ''' <remarks></remarks>
        Public Property FeldErledigt As Date
            Get
                Return GetDateFeld("erledigt")
            End Get
            Set(value As Date)
                SetDateFeld("erledigt", value)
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

        Public Property FeldAZ As String
            Get
                Return GetStringFeld("az")
            End Get
            Set(value As String)
                SetStringFeld("az", value)
            End Set
        End Property

        ''' <summary>ErfassungsUser Feldeigenschaft</summary>
        ''' <returns>ErfassungsUser</returns>
        ''' <remarks></remarks>
        Public Property FeldErfUser As String
            Get
                Return GetStringFeld("erf_user")
            End Get
            Set(value As String)
                SetStringFeld("erf_user", value)
            End Set
        End Property

        ''' <summary>LastUser Feldeigenschaft</summary>
        ''' <returns>LastUser</returns>
        ''' <remarks></remarks>
        Public Property FeldLastUser As String
            Get
                Return GetStringFeld("lastuser")
            End Get
            Set(value As String)
                SetStringFeld("lastuser", value)
            End Set
        End Property

        ''' <summary>HISID Feldeigenschaft</summary>
        ''' <returns>HISID</returns>
        ''' <remarks></remarks>
        Public Property FeldHISID As Long
            Get
                ' ID is stored as text and parsed to a number on read.
                Return HISValLong(GetStringFeld("ID"))
            End Get
            Set(value As Long)
                ' Zero-padded to the current length of the ID text. For example, with a width of
                ' 8, 42 is stored as "00000042".
                SetStringFeld("ID", StrZero(value, GetStringFeld("ID").Length))
            End Set
        End Property

        ''' <summary>Groesse Feldeigenschaft</summary>
        ''' <returns>Größenbeschreibung</returns>
        ''' <remarks></remarks>
        Public Property FeldGroesse As String
            Get
                Return GetStringFeld("groesse")
            End Get
            Set(value As String)
                SetStringFeld("groesse", value)
            End Set
        End Property

        ''' <summary>MengeSoll Feldeigenschaft</summary>
        ''' <returns>MengeSoll</returns>
        ''' <remarks></remarks>
        Public Property FeldMengeSoll As Integer
            Get
                Return GetIntFeld("menge_soll")
            End Get
            Set(value As Integer)
                SetIntFeld("menge_soll", value)
            End Set
        End Property

        ''' <summary>MengeIst Feldeigenschaft</summary>
        ''' <returns>Menge-Ist</returns>
        ''' <remarks></remarks>
        Public Property FeldMengeIst As Integer
            Get
                Return GetIntFeld("menge_ist")
            End Get
            Set(value As Integer)
                SetIntFeld("menge_ist", value)
            End Set
        End Property

#End Region


    End Class
End Namespace
