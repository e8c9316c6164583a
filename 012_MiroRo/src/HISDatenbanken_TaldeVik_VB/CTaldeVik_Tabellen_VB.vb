' Wraps two TaldeVik tables, "wv_temp" and "stempel", as classes derived from CTaldeVik_Datenbank.
' Each class exposes typed Feld properties that read or write one named column of the current
' record through the base class's GetStringFeld/SetStringFeld family. Search methods choose an
' index with SetzeIndex and position the record pointer with HISSeek. The wv_temp delete methods
' build on that state: one seeks and deletes a single record. The range deletes save the active
' index, clear it, scan every record from GoTop with Skip, delete the matches, optionally refresh
' live stock for both branches of each deleted record, and then restore the saved index.
Option Explicit On

Imports TaldeVik

Namespace HISDatenbanken_TaldeVik_VB

#Region "CTaldeVik_WVTemp"
    ''' <summary>
    ''' Datenbanktabelle "wv_temp" in Visual Basic
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CTaldeVik_WVTemp
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            MyBase.New("wv_temp", "wv_temp")
        End Sub

        ''' <summary>
        ''' Satz aufgrund der übergebenen Daten suchen
        ''' </summary>
        ''' <param name="strKasse"></param>
        ''' <param name="strVorgangTyp"></param>
        ''' <param name="iWVNummer"></param>
        ''' <param name="strVerschiebeNr"></param>
        ''' <param name="strIArtNr"></param>
        ''' <param name="strGroesse"></param>
        ''' <returns></returns>
        ''' <remarks>111012</remarks>
        Public Function SucheKasseVorgangTypNummerVerschiebeNrIartNrGroesse(ByVal strKasse As String, _
                                                                             ByVal strVorgangTyp As String, _
                                                                             ByVal iWVNummer As Integer, _
                                                                             ByVal strVerschiebeNr As String, _
                                                                             ByVal strIArtNr As String, _
                                                                             ByVal strGroesse As String) As Boolean
            Dim bOK As Boolean = False
            Dim strSuchwert As String = ""

            ' The composite key below is sought on the "wv_temp" index. That index stays active
            ' after the function returns, including on the early exit below, so a caller relying
            ' on another index must set it again.
            SetzeIndex("wv_temp")

            ' A blank or whitespace-only kasse returns False without seeking. The untrimmed value
            ' is still what goes into the key, so the caller must supply it with the padding
            ' stored in the table.
            If strKasse.Trim = String.Empty Then Return False
            strSuchwert = strKasse

            ' Unlike the WV number and VerschiebeNr, this part is not padded, so the length passed
            ' decides where the following key parts start.
            strSuchwert &= strVorgangTyp

            ' The width comes from FeldWVNummer.Length, the length of the wv_nummer string of
            ' whatever record is current. A positive number is formatted by StrZero to that width.
            If iWVNummer > 0 Then
                strSuchwert &= globale_Funktionen.StrZero(iWVNummer, FeldWVNummer.Length)
            Else
                ' A zero or negative number becomes blanks of the field width, the same value the
                ' FeldWVNummerInt setter writes for such numbers. This lets records stored without
                ' a WV number be found.
                strSuchwert &= New String(" "c, FeldWVNummer.Length)
            End If

            ' Padded on the right to the field width. For example, if the field were 4 wide, "7"
            ' would become "7" followed by three spaces, keeping iartnr and groesse at fixed
            ' offsets.
            strSuchwert &= strVerschiebeNr.PadRight(FeldVerschiebeNr.Length)
            strSuchwert &= strIArtNr
            strSuchwert &= strGroesse

            ' Only __r4success counts as found; any other result code gives False. On success the
            ' found record is current, which the delete below relies on.
            bOK = (HISSeek(strSuchwert) = DBCode.__r4success)

            Return bOK
        End Function

        ''' <summary>
        ''' Satz aufgrund der übergebenen Daten löschen
        ''' </summary>
        ''' <param name="strKasse"></param>
        ''' <param name="strVorgangTyp"></param>
        ''' <param name="iWVNummer"></param>
        ''' <param name="strVerschiebeNr"></param>
        ''' <param name="strIArtNr"></param>
        ''' <param name="strGroesse"></param>
        ''' <returns></returns>
        ''' <remarks>120322</remarks>
        Public Function LoescheKasseVorgangTypNummerVerschiebeNrIartNrGroesse(ByVal strKasse As String, _
                                                                              ByVal strVorgangTyp As String, _
                                                                              ByVal iWVNummer As Integer, _
                                                                              ByVal strVerschiebeNr As String, _
                                                                              ByVal strIArtNr As String, _
                                                                              ByVal strGroesse As String) As Boolean
            Dim bOK As Boolean = False

            ' Every string part must be non-empty, but the check does not trim, so blank-padded
            ' values pass. iWVNummer is not checked, so 0 deletes the record whose WV number is
            ' blank.
            If strKasse <> String.Empty AndAlso _
            strVorgangTyp <> String.Empty AndAlso _
            strVerschiebeNr <> String.Empty AndAlso _
            strIArtNr <> String.Empty AndAlso _
            strGroesse <> String.Empty Then
                ' ZU LÖSCHENDEN SATZ SUCHEN
                If SucheKasseVorgangTypNummerVerschiebeNrIartNrGroesse(strKasse, strVorgangTyp, iWVNummer, strVerschiebeNr, strIArtNr, strGroesse) Then
                    ' GEFUNDENEN SATZ AUF DELETED SETZEN
                    bOK = (SatzLoesch() = DBCode.__r4success)
                End If
            End If

            ' False covers both a failed search and a SatzLoesch that did not return __r4success;
            ' the caller cannot tell which.
            Return bOK
        End Function

        ''' <summary>
        ''' alle sätze löschen gleiche kasse, gleicher vorgangtyp und gleich oder kleiner als die übergebene wv-nummer
        ''' </summary>
        ''' <param name="strKasse">kasse nummer</param>
        ''' <param name="strVorgangTyp">vorgangstyp</param>
        ''' <param name="iWVNummerBis">bis warenvorgangs nummer</param>
        ''' <param name="bPack">wenn true datei packen nach physikalischen
        ''' löschen</param>
        ''' <remarks>100505</remarks>
        Public Sub LoescheKasseVorgangTypWVNummerBis(ByVal strKasse As String, _
                                                      ByVal strVorgangTyp As String, _
                                                      ByVal iWVNummerBis As Integer, _
                                                      ByVal bPack As Boolean, _
                                                      ByVal bLiveStockUpdate As Boolean)

            Dim strIndex As String
            Dim strIArtNr As String = ""
            Dim strVonFiliale As String = ""
            Dim strAnFiliale As String = ""
            Dim intGroesse As Integer = 0

            ' The caller's index is remembered and restored at the end. Clearing it lets GoTop and
            ' Skip walk the table without an index.
            strIndex = IndexAktiv()
            SetzeIndex("")

            ' keiner oder leerstring bei kasse, vorgangtyp oder kleiner als 1
            ' bei wv-nummer abfangen
            If strKasse.Trim <> String.Empty AndAlso _
            strVorgangTyp.Trim <> String.Empty AndAlso _
            iWVNummerBis > 0 Then
                ' Runs a full scan with no seek, so the cost grows with the whole table, not with
                ' the number of matches.
                GoTop()
                ' solange bis bufferende
                Do Until EOF()
                    ' Kasse and vorgangtyp must match exactly, untrimmed. The WV number is
                    ' compared as an integer, so with iWVNummerBis = 100 a stored "000099" matches
                    ' and "000101" does not.
                    If FeldKasse = strKasse AndAlso _
                    FeldVorgangTyp = strVorgangTyp AndAlso _
                    FeldWVNummerInt <= iWVNummerBis AndAlso _
                    Not EOF() Then

                        ' Article, both branches and size are read before SatzLoesch so the stock
                        ' refresh below uses the deleted record's values.
                        If bLiveStockUpdate Then
                            strIArtNr = FeldIArtNr
                            strVonFiliale = FeldVonFiliale
                            strAnFiliale = FeldAnFiliale
                            intGroesse = globale_Funktionen.HISValInt(FeldGroesse)
                        End If

                        ' The result of SatzLoesch is ignored, so a failed delete still continues
                        ' the scan and still triggers the stock refresh.
                        SatzLoesch()

                        If bLiveStockUpdate Then
                            ' Flush writes the deletion out before stock is recalculated. The
                            ' recalculation runs twice, once for the sending branch (vonfil) and
                            ' once for the receiving branch (anfil); the string names the caller.
                            Flush()
                            CTaldeVik_Datenbank.startLiveStock(strIArtNr, strVonFiliale, intGroesse, _
                            True, "CTaldeVik_WVTemp / LoescheKasseVorgangTypWVNummerBis")
                            CTaldeVik_Datenbank.startLiveStock(strIArtNr, strAnFiliale, intGroesse, _
                            True, "CTaldeVik_WVTemp / LoescheKasseVorgangTypWVNummerBis")
                        End If
                    End If
                    ' The pointer advances after every record, matched or not.
                    Skip(1)
                Loop
            End If

            ' Packing happens even when the guard above rejected the arguments and nothing was
            ' deleted.
            If bPack Then Me.pack()

            SetzeIndex(strIndex)

        End Sub

        ''' <summary>
        ''' alle sätze löschen gleiche kasse, gleicher vorgangtyp und gleichem erfdat und erfzeit kleiner als die übergebenen
        ''' </summary>
        ''' <param name="strKasse">kasse nummer</param>
        ''' <param name="strVorgangTyp">vorgangstyp</param>
        ''' <param name="strErfDatBis">bis erfassungsdatum</param>
        ''' <param name="strErfZeitBis">bis erfassungszeit</param>
        ''' <param name="bPack">wenn true datei packen nach physikalischen
        ''' löschen</param>
        ''' <remarks>110218</remarks>
        Public Sub LoescheKasseVorgangTypErfDatBisErfZeitBis(ByVal strKasse As String, _
                                                             ByVal strVorgangTyp As String, _
                                                             ByVal strErfDatBis As String, _
                                                             ByVal strErfZeitBis As String, _
                                                             ByVal bPack As Boolean, _
                                                             ByVal bLiveStockUpdate As Boolean)
            Dim strIndex As String
            Dim strIArtNr As String = ""
            Dim strVonFiliale As String = ""
            Dim strAnFiliale As String = ""
            Dim intGroesse As Integer = 0

            strIndex = IndexAktiv()
            ' Same save, clear and restore of the index as in LoescheKasseVorgangTypWVNummerBis.
            SetzeIndex("")

            ' leerstring bei kasse, vorgangtyp oder erfdat abfangen
            If strKasse.Trim <> String.Empty AndAlso _
            strVorgangTyp.Trim <> String.Empty AndAlso _
            strErfDatBis <> String.Empty Then
                GoTop()
                ' solange bis bufferende
                Do Until EOF()
                    ' The limit is compared as text, date first and then time, so it orders
                    ' correctly only when both parts are fixed-width with the most significant
                    ' digits first. With strErfZeitBis empty, a record on the limit date D has the
                    ' key D plus its time, which is longer than D and therefore greater. Only
                    ' earlier dates are then deleted.
                    If FeldKasse = strKasse AndAlso _
                    FeldVorgangTyp = strVorgangTyp AndAlso _
                    FeldErfassungDatum & FeldErfassungZeit <= strErfDatBis & strErfZeitBis AndAlso _
                    Not EOF() Then

                        If bLiveStockUpdate Then
                            strIArtNr = FeldIArtNr
                            strVonFiliale = FeldVonFiliale
                            strAnFiliale = FeldAnFiliale
                            intGroesse = globale_Funktionen.HISValInt(FeldGroesse)
                        End If

                        ' As in the WV-number variant, the delete result is ignored and the scan
                        ' goes on.
                        SatzLoesch()

                        If bLiveStockUpdate Then
                            Flush()
                            CTaldeVik_Datenbank.startLiveStock(strIArtNr, strVonFiliale, intGroesse, _
                            True, "CTaldeVik_WVTemp / LoescheKasseVorgangTypErfDatBisErfZeitBis")
                            CTaldeVik_Datenbank.startLiveStock(strIArtNr, strAnFiliale, intGroesse, _
                            True, "CTaldeVik_WVTemp / LoescheKasseVorgangTypErfDatBisErfZeitBis")
                        End If
                    End If
                    Skip(1)
                Loop
            End If

            ' Runs independently of whether the guard above allowed the scan.
            If bPack Then Me.pack()

            SetzeIndex(strIndex)

        End Sub

        ''' <summary>
        ''' Each Feld property reads or writes one column of the record the pointer is on, so its
        ''' value changes after every seek, GoTop or Skip.
        ''' </summary>
        Public Property FeldKasse() As String
            Get
                Return GetStringFeld("kasse")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("kasse", strWert)
            End Set
        End Property

        Public Property FeldVorgangTyp() As String
            Get
                Return GetStringFeld("vorgangtyp")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("vorgangtyp", strWert)
            End Set
        End Property

        Public Property FeldFiliale() As String
            Get
                Return GetStringFeld("filiale")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("filiale", strWert)
            End Set
        End Property

        Public Property FeldVonFiliale() As String
            Get
                Return GetStringFeld("vonfil")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("vonfil", strWert)
            End Set
        End Property

        Public Property FeldAnFiliale() As String
            Get
                Return GetStringFeld("anfil")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("anfil", strWert)
            End Set
        End Property

        Public Property FeldWVNummer() As String
            Get
                Return GetStringFeld("wv_nummer")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("wv_nummer", strWert)
            End Set
        End Property

        Public Property FeldWVNummerInt() As Integer
            Get
                ' The stored text is converted with HISValInt, and this conversion is used for the
                ' <= comparison in the range delete.
                Return globale_Funktionen.HISValInt(GetStringFeld("wv_nummer"))
            End Get
            Set(ByVal iWert As Integer)
                ' The current field length sets the width, so values of 0 or less are stored as
                ' blanks rather than zeros.
                If iWert > 0 Then
                    SetStringFeld("wv_nummer", globale_Funktionen.StrZero(iWert, GetStringFeld("wv_nummer").Length))
                Else
                    SetStringFeld("wv_nummer", New String(" "c, GetStringFeld("wv_nummer").Length))
                End If
            End Set
        End Property

        Public Property FeldArt() As String
            Get
                Return GetStringFeld("art")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("art", strWert)
            End Set
        End Property

        Public Property FeldVerschiebeNr() As String
            Get
                Return GetStringFeld("verschi_nr")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("verschi_nr", strWert)
            End Set
        End Property

        Public Property FeldIArtNr() As String
            Get
                Return GetStringFeld("iartnr")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("iartnr", strWert)
            End Set
        End Property

        Public Property FeldGroesse() As String
            Get
                Return GetStringFeld("groesse")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("groesse", strWert)
            End Set
        End Property

        ''' <summary>
        ''' Unlike the neighbouring text fields, this one goes through the base class's boolean
        ''' accessors.
        ''' </summary>
        Public Property FeldStorniert() As Boolean
            Get
                Return GetBoolFeld("storniert")
            End Get
            Set(ByVal boWert As Boolean)
                SetBoolFeld("storniert", boWert)
            End Set
        End Property

        Public Property FeldErfassungDatum() As String
            Get
                Return GetStringFeld("erfdat")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("erfdat", strWert)
            End Set
        End Property

        Public Property FeldErfassungZeit() As String
            Get
                Return GetStringFeld("erfzeit")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("erfzeit", strWert)
            End Set
        End Property

        ''' <summary>
        ''' persnr and menge are read and written through the integer accessors, not as text.
        ''' </summary>
        Public Property FeldPersNr() As Integer
            Get
                Return GetIntFeld("persnr")
            End Get
            Set(ByVal iWert As Integer)
                SetIntFeld("persnr", iWert)
            End Set
        End Property

        Public Property FeldMenge() As Integer
            Get
                Return GetIntFeld("menge")
            End Get
            Set(ByVal iWert As Integer)
                SetIntFeld("menge", iWert)
            End Set
        End Property

        ' Ergänzungs- Importfelda vom 08.08.08
        Public Property FeldImportDatum() As String
            Get
                Return GetStringFeld("imp_datum")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("imp_datum", strWert)
            End Set
        End Property

        Public Property FeldImportZeit() As String
            Get
                Return GetStringFeld("imp_zeit")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("imp_zeit", strWert)
            End Set
        End Property

    End Class
#End Region

#Region "CTaldeVik_Stempel"
    ''' <summary>
    ''' Datenbanktabelle "Stempel" in Visual Basic
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CTaldeVik_Stempel
        Inherits CTaldeVik_Datenbank

        ''' <summary>
        ''' The base constructor receives "stempel" and "stemplfd"; unlike wv_temp, the two
        ''' arguments differ.
        ''' </summary>
        Public Sub New()
            MyBase.New("stempel", "stemplfd")
        End Sub

        ''' <summary>
        ''' Satz aufgrund der übergebenen Daten suchen
        ''' </summary>
        ''' <param name="dtDatum">Datum</param>
        ''' <returns>true =gefunden; false = nicht gefunden/fehler</returns>
        ''' <remarks>150124</remarks>
        Public Function SucheDatum(ByVal dtDatum As System.DateTime) As Boolean
            Dim bOK As Boolean = False

            ' Suchen des passenden Index
            SetzeIndex("STEMPZT")

            ' suchen des satzes mit hisseek
            bOK = (HISSeek(dtDatum.ToString("yyyyMMdd")) = DBCode.__r4success)

            Return bOK
        End Function

        Public Property FeldLfdNr() As String
            Get
                Return GetStringFeld("lfdnr")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("lfdnr", strWert)
            End Set
        End Property

        ''' <summary>
        ''' persnr is read as a string here, while CTaldeVik_WVTemp reads its persnr field as an
        ''' integer.
        ''' </summary>
        Public Property FeldPersNr() As String
            Get
                Return GetStringFeld("persnr")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("persnr", strWert)
            End Set
        End Property

        Public Property FeldKasse() As String
            Get
                Return GetStringFeld("kasse")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("kasse", strWert)
            End Set
        End Property

        Public Property FeldFiliale() As String
            Get
                Return GetStringFeld("filiale")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("filiale", strWert)
            End Set
        End Property

        Public Property FeldDatum() As String
            Get
                Return GetStringFeld("datum")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("datum", strWert)
            End Set
        End Property

        Public Property FeldDatumDate() As System.DateTime
            Get
                Dim dt As System.DateTime
                ' The column is expected as yyyyMMdd: characters 0–3 give the year, 4–5 the month
                ' and 6–7 the day.
                Dim strDat As String = GetStringFeld("datum")

                ' A blank field yields DateTime.MinValue. A non-blank value shorter than eight
                ' characters, or one with non-digits, throws from Substring or CInt.
                If strDat.Trim() <> "" Then
                    dt = DateSerial(CInt(strDat.Substring(0, 4)), _
                                    CInt(strDat.Substring(4, 2)), _
                                    CInt(strDat.Substring(6, 2)))
                Else
                    dt = System.DateTime.MinValue
                End If
                Return dt
            End Get
            Set(ByVal dtWert As System.DateTime)
                ' Written back in the same yyyyMMdd layout the getter parses, so a round trip
                ' keeps the date and drops the time.
                SetStringFeld("datum", dtWert.ToString("yyyyMMdd"))
            End Set
        End Property

        Public Property FeldDatumAlt() As String
            Get
                Return GetStringFeld("datum_alt")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("datum_alt", strWert)
            End Set
        End Property

        Public Property FeldZeit() As String
            Get
                Return GetStringFeld("zeit")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("zeit", strWert)
            End Set
        End Property

        Public Property FeldZeitAlt() As String
            Get
                Return GetStringFeld("zeit_alt")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("zeit_alt", strWert)
            End Set
        End Property

        Public Property FeldArt() As String
            Get
                Return GetStringFeld("art")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("art", strWert)
            End Set
        End Property

        Public Property FeldArtAlt() As String
            Get
                Return GetStringFeld("art_alt")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("art_alt", strWert)
            End Set
        End Property

        Public Property FeldAZDat() As String
            Get
                Return GetStringFeld("azdat")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("azdat", strWert)
            End Set
        End Property

        Public Property FeldAZZeit() As String
            Get
                Return GetStringFeld("azzeit")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("azzeit", strWert)
            End Set
        End Property

        Public Property FeldErfDat() As String
            Get
                Return GetStringFeld("erfdat")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("erfdat", strWert)
            End Set
        End Property

        Public Property FeldErfZeit() As String
            Get
                Return GetStringFeld("erfzeit")
            End Get
            Set(ByVal strWert As String)
                SetStringFeld("erfzeit", strWert)
            End Set
        End Property

    End Class
#End Region

End Namespace
