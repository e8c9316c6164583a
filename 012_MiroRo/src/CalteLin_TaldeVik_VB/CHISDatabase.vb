' Maps three record files onto typed objects, each derived from CTaldeVik_Datenbank and bound to
' its file by the names passed to the base constructor. Every property reads or writes one named
' field of the record currently loaded in the base class, through its Get/Set helpers. The search
' methods build a text key and hand it to HISSeek or SucheSoft. Some searches call SetzeIndex
' first, and that index stays active for later searches on the same object, so the order of calls
' decides which index a key is matched against. Dates are held as separate year, month and day
' text fields. The setters pad them, and the composite getters rebuild a DateTime, falling back to
' the default value when the parts do not form a valid date.
Namespace CalteLin_TaldeVik_VB
''' <summary>
'''   Repräsentiert die Datenbank Ruecknahme
''' </summary>
Public Class CTaldeVik_Ruecknahme : Inherits CTaldeVik_Datenbank

  ''' <summary>
  ''' Binds this object to the "rcknahme" file, with "rckidat" as the second constructor argument.
  ''' Until SucheRueckDat switches the index, every search here runs on whatever index the base
  ''' class leaves active.
  ''' </summary>
  Public Sub New()
    MyBase.New("rcknahme", "rckidat")
  End Sub

#Region "Methoden"

  ''' <summary>
  ''' Exact seek using the article number as the whole key. The number is not padded or trimmed, so
  ''' it must already be in the stored form. The result is True only when HISSeek returns the
  ''' success code. No index is chosen here, so after SucheRueckDat this seeks in rckdat.
  ''' </summary>
  Public Function SucheIartNr(ByVal strIArtNr As String) As Boolean
    Return HISSeek(strIArtNr) = TaldeVik.DBCode.__r4success

  End Function

  ''' <summary>
  ''' Builds the key by plain concatenation and returns SucheSoft's result directly. The caller must
  ''' pass the year as four digits and the month and day as two. For example, "A1", "0007", "03",
  ''' "09" gives "A100070309".
  ''' </summary>
  Public Function SucheIartNrVerkDat(ByVal strIArtNr As String, ByVal strJahr As String, ByVal strMonat As String, ByVal strTag As String) As Boolean
    Return SucheSoft(strIArtNr & strJahr & strMonat & strTag)

  End Function

  ''' <summary>
  ''' Produces the same key as the string overload, but pads the date parts itself: year to four
  ''' digits, month and day to two, so month 3 becomes "03". Both overloads therefore give identical
  ''' keys for the same day.
  ''' </summary>
  Public Function SucheIartNrVerkDat(ByVal strIArtNr As String, ByVal dtDatum As DateTime) As Boolean
    Return SucheSoft(strIArtNr & StrZero(dtDatum.Year, 4) & StrZero(dtDatum.Month, 2) & StrZero(dtDatum.Day, 2))

  End Function

  Public Function SucheKundNr(ByVal strKundNr As String) As Boolean
    ' CType to Long throws on text that is not a number, before any seek takes place. The number
    ' is then zero-padded to the length of the kund_nr value currently in the record buffer. For
    ' example, "0042" with a buffer value of length 6 becomes "000042", so leading zeros in the
    ' input do not change the key.
    Return HISSeek(StrZero(CType(strKundNr, Long), FeldKundenNr.Length)) = TaldeVik.DBCode.__r4success
  End Function

  Public Function SucheKundNr(ByVal iKundNr As Integer) As Boolean
    ' Uses the same padding rule as the string overload. The width is read from FeldKundenNr at
    ' call time, not from a constant.
    Return HISSeek(StrZero(iKundNr, FeldKundenNr.Length)) = TaldeVik.DBCode.__r4success
  End Function

  Public Function SucheRueckDat(ByVal dtDatum As DateTime) As Boolean
    ' As SucheVerkDat in CTaldeVik_Verkauf, switches to the rckdat index before seeking. It stays
    ' active for any later search on this object that does not choose its own index.
    SetzeIndex("rckdat")
    ' The key is the date alone, as eight digits. For example, year 7, month 3, day 9 gives
    ' "00070309".
    Return SucheSoft(StrZero(dtDatum.Year, 4) & StrZero(dtDatum.Month, 2) & StrZero(dtDatum.Day, 2))

  End Function

#End Region

#Region "Eigenschaften: Zusammengesetzte Felder"

  ''' <summary>
  ''' Rebuilds a DateTime from the jahr, monat and tag fields. An impossible combination, such as
  ''' month 13 or day 31 in a 30-day month, makes the constructor throw. The catch then returns New
  ''' DateTime(), which is DateTime.MinValue, so callers get that value instead of an exception.
  ''' </summary>
  Public ReadOnly Property FeldRuecknahmedatum() As DateTime
    Get
      Dim result As DateTime
      Try
        result = New DateTime(FeldJahr, FeldMonat, FeldTag)
      Catch
        result = New DateTime()
      End Try
      Return result
    End Get
  End Property

#End Region

#Region "Eigenschaften: Normale Felder"

  Public Property FeldRueckFil() As String
    Get
      Return GetStringFeld("rueckfil")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("rueckfil", Value)
    End Set
  End Property

  ''' <summary>
  ''' A typed date field, kept apart from the jahr/monat/tag parts that FeldRuecknahmedatum is built
  ''' from. Writing one of them does not change the other.
  ''' </summary>
  Public Property FeldVerkdat() As DateTime
    Get
      Return GetDateFeld("verkdat")
    End Get
    Set(ByVal Value As DateTime)
      SetDateFeld("verkdat", Value)
    End Set
  End Property

  Public Property FeldBelegnr() As Integer
    Get
      Return GetIntFeld("belegnr")
    End Get
    Set(ByVal Value As Integer)
      SetIntFeld("belegnr", Value)
    End Set
  End Property

  Public Property FeldBelegPos() As Integer
    Get
      Return GetIntFeld("pos")
    End Get
    Set(ByVal Value As Integer)
      SetIntFeld("pos", Value)
    End Set
  End Property

  Public Property FeldMwSt() As Double
    Get
      Return GetDoubleFeld("mwst")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("mwst", Value)
    End Set
  End Property

  ''' <summary>
  ''' Reads the text field "id" as a Long through HISValLong. On write, the number is padded to the
  ''' length of the id text already in the buffer. For example, 15 with a stored id of length 10
  ''' becomes "0000000015".
  ''' </summary>
  Public Property FeldHISID() As Long
    Get
      Return HISValLong(GetStringFeld("id"))
    End Get
    Set(ByVal Value As Long)
      SetStringFeld("id", StrZero(Value, GetStringFeld("id").Length))
    End Set
  End Property

  Public Property FeldEKBrutto() As Double
    Get
      Return GetDoubleFeld("ekb")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("ekb", Value)
    End Set
  End Property

  ''' <summary>
  ''' Each amount field has an m-prefixed sibling (mekb beside ekb). The two are stored
  ''' independently, and no setter here keeps them in step.
  ''' </summary>
  Public Property FeldEKBruttoMandant() As Double
    Get
      Return GetDoubleFeld("mekb")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("mekb", Value)
    End Set
  End Property

  Public Property FeldEKNetto() As Double
    Get
      Return GetDoubleFeld("ekn")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("ekn", Value)
    End Set
  End Property

  Public Property FeldEKNettoMandant() As Double
    Get
      Return GetDoubleFeld("mekn")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("mekn", Value)
    End Set
  End Property

  Public Property FeldFiliale() As String
    Get
      Return GetStringFeld("filiale")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("filiale", Value)
    End Set
  End Property

  Public Property FeldGroesse() As String
    Get
      Return GetStringFeld("groesse")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("groesse", Value)
    End Set
  End Property

  Public Property FeldGebucht() As Boolean
    Get
      Return GetBoolFeld("gebucht")
    End Get
    Set(ByVal Value As Boolean)
      SetBoolFeld("gebucht", Value)
    End Set
  End Property

  Public Property FeldIArtNr() As String
    Get
      Return GetStringFeld("iartnr")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("iartnr", Value)
    End Set
  End Property

  ''' <summary>
  ''' Read as an integer but written as text padded to four digits, so 7 is stored as "0007". This
  ''' matches the year form the search methods put into their keys.
  ''' </summary>
  Public Property FeldJahr() As Integer
    Get
      Return GetIntFeld("jahr")
    End Get
    Set(ByVal Value As Integer)
      SetStringFeld("jahr", StrZero(Value, 4))
    End Set
  End Property

  ''' <summary>
  ''' Gives raw access to the same jahr field. The setter stores the text unpadded, so a caller
  ''' writing through it must pad the value itself to stay consistent with FeldJahr.
  ''' </summary>
  Public Property FeldJahrString() As String
    Get
      Return GetStringFeld("jahr")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("jahr", Value)
    End Set
  End Property

  Public Property FeldKasse() As String
    Get
      Return GetStringFeld("kasse")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("kasse", Value)
    End Set
  End Property

  Public Property FeldKreditkarte() As Integer
    Get
      Return GetIntFeld("kred_karte")
    End Get
    Set(ByVal Value As Integer)
      SetIntFeld("kred_karte", Value)
    End Set
  End Property

  ''' <summary>
  ''' The current length of this value is the key width both SucheKundNr overloads pad to.
  ''' </summary>
  Public Property FeldKundenNr() As String
    Get
      Return GetStringFeld("kund_nr")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("kund_nr", Value)
    End Set
  End Property

  Public Property FeldMonat() As Integer
    Get
      Return GetIntFeld("monat")
    End Get
    Set(ByVal Value As Integer)
      ' Padded to two digits on write, so 3 is stored as "03". FeldMonatString writes the same
      ' field with no padding.
      SetStringFeld("monat", StrZero(Value, 2))
    End Set
  End Property

  Public Property FeldMonatString() As String
    Get
      Return GetStringFeld("monat")
    End Get
    Set(ByVal Value As String)
      ' Writes the text as given. "3" stays one character, while FeldMonat would store "03".
      SetStringFeld("monat", Value)
    End Set
  End Property

  Public Property FeldPraemie() As Double
    Get
      Return GetDoubleFeld("praemie")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("praemie", Value)
    End Set
  End Property

  Public Property FeldPreis() As Double
    Get
      Return GetDoubleFeld("preis")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("preis", Value)
    End Set
  End Property

  Public Property FeldPreisMandant() As Double
    Get
      Return GetDoubleFeld("mpreis")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("mpreis", Value)
    End Set
  End Property

  Public Property FeldRabatt() As Double
    Get
      Return GetDoubleFeld("rabatt")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("rabatt", Value)
    End Set
  End Property

  Public Property FeldRabattMandant() As Double
    Get
      Return GetDoubleFeld("mrabatt")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("mrabatt", Value)
    End Set
  End Property

  Public Property FeldSaison() As String
    Get
      Return GetStringFeld("saison")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("saison", Value)
    End Set
  End Property

  Public Property FeldTag() As Integer
    Get
      Return GetIntFeld("tag")
    End Get
    Set(ByVal Value As Integer)
      ' Padded to two digits like FeldMonat. For example, 9 is stored as "09".
      SetStringFeld("tag", StrZero(Value, 2))
    End Set
  End Property

  Public Property FeldTagString() As String
    Get
      Return GetStringFeld("tag")
    End Get
    Set(ByVal Value As String)
      ' Writes the tag field unpadded. The caller is responsible for the two-digit form.
      SetStringFeld("tag", Value)
    End Set
  End Property

  Public Property FeldVerkaeufer() As String
    Get
      Return GetStringFeld("verkaufer")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("verkaufer", Value)
    End Set
  End Property

  Public Property FeldVKAktiv() As Double
    Get
      Return GetDoubleFeld("vkaktiv")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("vkaktiv", Value)
    End Set
  End Property

  Public Property FeldVKAktivMandant() As Double
    Get
      Return GetDoubleFeld("mvkaktiv")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("mvkaktiv", Value)
    End Set
  End Property

  Public Property FeldZeit() As String
    Get
      Return GetStringFeld("zeit")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("zeit", Value)
    End Set
  End Property

  'Erfasst am & um
  Public Property FeldErfDat() As String
    Get
      ' Kept as free text with no format applied, unlike the typed FeldVerkdat and
      ' FeldAbrechnungsdatum.
      Return GetStringFeld("erfdat")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("erfdat", Value)
    End Set
  End Property

  Public Property FeldErfZeit() As String
    Get
      Return GetStringFeld("erfzeit")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("erfzeit", Value)
    End Set
  End Property

  Public Property FeldAbrechnungsdatum() As Date
    Get
      ' A typed date read and written through the base date helpers, not assembled from separate
      ' parts.
      Return GetDateFeld("abr_datum")
    End Get
    Set(ByVal Value As Date)
      SetDateFeld("abr_datum", Value)
    End Set
  End Property


  Public Property FeldID() As String
    Get
      ' Raw text access with no numeric conversion or padding. FeldHISID, by contrast, treats "id"
      ' as a padded number.
      Return GetStringFeld("ID")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("ID", Value)
    End Set
  End Property

  Public Property FeldWaehrung() As String
    Get
      Return GetStringFeld("waehrung")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("waehrung", Value)
    End Set
  End Property

  Public Property FeldWaehrungMandant() As String
    Get
      ' Paired with FeldWaehrung in the same way as the m-prefixed amount fields. Each is set on
      ' its own.
      Return GetStringFeld("mwaehrung")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("mwaehrung", Value)
    End Set
  End Property

#End Region

End Class


''' <summary>
'''   Repräsentiert die Datenbank Verkauf
''' </summary>
Public Class CTaldeVik_Verkauf : Inherits CTaldeVik_Datenbank

  ''' <summary>
  ''' Binds this object to the "verkauf" file. SucheVerkDat and SucheBelegNr switch the index. The
  ''' other searches use whichever index is active when they are called.
  ''' </summary>
  Public Sub New()
    MyBase.New("verkauf", "verkidat")
  End Sub

#Region "Methoden"

  Public Function SucheIartNr(ByVal strIArtNr as string) As Boolean
    ' Same exact seek as in CTaldeVik_Ruecknahme. After SucheVerkDat or SucheBelegNr, it runs
    ' against the verkdat or verkbele index those calls selected.
    Return HISSeek(strIArtNr) = TaldeVik.DBCode.__r4success

  End Function

  Public Function SucheIartNrVerkDat(ByVal strIArtNr as string, ByVal strJahr as string, ByVal strMonat as string, ByVal strTag as string) as boolean
    ' The caller pre-pads the date parts. For example, "A1", "0007", "03", "09" gives the key
    ' "A100070309".
    Return SucheSoft(strIArtNr & strJahr & strMonat & strTag)

  End Function

  Public Function SucheIartNrVerkDat(ByVal strIArtNr As String, ByVal dtDatum As DateTime) As Boolean
    ' Pads the year to four digits and the month and day to two, so the key equals the one the
    ' string overload builds from padded input.
    Return SucheSoft(strIArtNr & StrZero(dtDatum.Year, 4) & StrZero(dtDatum.Month, 2) & StrZero(dtDatum.Day, 2))

  End Function

  Public Function SucheKundNr(ByVal strKundNr As String) As Boolean
    ' As in CTaldeVik_Ruecknahme, text that is not a number throws in CType before the seek. The
    ' width comes from the current kund_nr length.
    Return HISSeek(StrZero(CType(strKundNr, Long), FeldKundenNr.Length)) = TaldeVik.DBCode.__r4success
  End Function

  Public Function SucheKundNr(ByVal iKundNr As Integer) As Boolean
    Return HISSeek(StrZero(iKundNr, FeldKundenNr.Length)) = TaldeVik.DBCode.__r4success
  End Function

  'Return immer letzen Satz bis Verkaufsdatum erreicht ist
  Public Function SucheVerkDat(ByVal dtDatum As DateTime) As Boolean
    ' This index change outlasts the call. Later SucheIartNr or SucheKundNr calls on this object
    ' seek in verkdat unless another index is chosen first.
    SetzeIndex("verkdat")
    ' The key is eight date digits. For example, year 7, month 3, day 9 gives "00070309".
    Return SucheSoft(StrZero(dtDatum.Year, 4) & StrZero(dtDatum.Month, 2) & StrZero(dtDatum.Day, 2))
  End Function

  ''' Neue Suchfunktion nach Belegnr.,da diese in der Verkaufs-DB als auch in der VerkFehl indiziert sind
  ''' Button F5 im Programm Reklamation
  Public Function SucheBelegNr(ByVal strKasse As String, ByVal iBelegNr As Integer, Optional ByVal iBelegPos As Integer = 0) As Boolean
    Dim bGefunden As Boolean = False

    ' Switches to verkbele before the Kasse/Belegnr key is built. As with SucheVerkDat, the switch
    ' stays in effect for later searches on this object.
    SetzeIndex("verkbele")

    ' A position of 0 means "no position", so the key ends after the receipt number and position 0
    ' itself cannot be requested. For example, Kasse "01" with receipt 123 gives "0100000123", and
    ' with position 2 gives "010000012300002".
    If iBelegPos = 0 Then
      ' Kasse is used exactly as passed, so it must already have its stored width. Only the
      ' receipt number (eight digits) and the position (five digits) are padded.
      bGefunden = Me.HISSeek(strKasse & StrZero(iBelegNr, 8)) = TaldeVik.DBCode.__r4success
    Else
      bGefunden = Me.HISSeek(strKasse & StrZero(iBelegNr, 8) & StrZero(iBelegPos, 5)) = TaldeVik.DBCode.__r4success
    End If
    Return bGefunden
  End Function
#End Region

#Region "Eigenschaften: Zusammengesetzte Felder"

  ''' <summary>
  ''' Built the same way as FeldRuecknahmedatum. An invalid year, month or day yields
  ''' DateTime.MinValue rather than an exception.
  ''' </summary>
  Public ReadOnly Property FeldVerkaufsdatum() As DateTime
    Get
      Dim result As DateTime
      Try
        result = New DateTime(FeldJahr, FeldMonat, FeldTag)
      Catch
        result = New DateTime()
      End Try
      Return result
    End Get
  End Property

#End Region

#Region "Eigenschaften: Normale Felder"

  Public Property FeldBelegnr() As Integer
    Get
      Return GetIntFeld("belegnr")
    End Get
    Set(ByVal Value As Integer)
      SetIntFeld("belegnr", Value)
    End Set
  End Property

  Public Property FeldHISID() As Long
    Get
      Return HISValLong(GetStringFeld("id"))
    End Get
    Set(ByVal Value As Long)
      ' The width is taken from the id value already held, as in CTaldeVik_Ruecknahme.
      SetStringFeld("id", StrZero(Value, GetStringFeld("id").Length))
    End Set
  End Property

  Public Property FeldEKBrutto() As Double
    Get
      Return GetDoubleFeld("ekb")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("ekb", Value)
    End Set
  End Property

  Public Property FeldEKBruttoMandant() As Double
    Get
      Return GetDoubleFeld("mekb")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("mekb", Value)
    End Set
  End Property

  Public Property FeldEKNetto() As Double
    Get
      Return GetDoubleFeld("ekn")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("ekn", Value)
    End Set
  End Property

  Public Property FeldEKNettoMandant() As Double
    Get
      Return GetDoubleFeld("mekn")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("mekn", Value)
    End Set
  End Property

  Public Property FeldFiliale() As String
    Get
      Return GetStringFeld("filiale")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("filiale", Value)
    End Set
  End Property

  Public Property FeldWaehrung() As String
    Get
      Return GetStringFeld("waehrung")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("waehrung", Value)
    End Set
  End Property

  Public Property FeldWaehrungMandant() As String
    Get
      Return GetStringFeld("mwaehrung")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("mwaehrung", Value)
    End Set
  End Property

  Public Property FeldGroesse() As String
    Get
      Return GetStringFeld("groesse")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("groesse", Value)
    End Set
  End Property

  Public Property FeldGebucht() As Boolean
    Get
      Return GetBoolFeld("gebucht")
    End Get
    Set(ByVal Value As Boolean)
      SetBoolFeld("gebucht", Value)
    End Set
  End Property

  Public Property FeldBelegPos() As Integer
    Get
      Return GetIntFeld("pos")
    End Get
    Set(ByVal Value As Integer)
      SetIntFeld("pos", Value)
    End Set
  End Property

  Public Property FeldIArtNr() As String
    Get
      Return GetStringFeld("iartnr")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("iartnr", Value)
    End Set
  End Property

  Public Property FeldJahr() As Integer
    Get
      Return GetIntFeld("jahr")
    End Get
    Set(ByVal Value As Integer)
      ' Written as four-digit text, so 7 becomes "0007". The integer getter reads the field back
      ' through GetIntFeld.
      SetStringFeld("jahr", StrZero(Value, 4))
    End Set
  End Property

  Public Property FeldJahrString() As String
    Get
      Return GetStringFeld("jahr")
    End Get
    Set(ByVal Value As String)
      ' Writes jahr unpadded. The caller must supply four digits to match what FeldJahr writes.
      SetStringFeld("jahr", Value)
    End Set
  End Property

  Public Property FeldKasse() As String
    Get
      Return GetStringFeld("kasse")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("kasse", Value)
    End Set
  End Property

  Public Property FeldKreditkarte() As Integer
    Get
      Return GetIntFeld("kred_karte")
    End Get
    Set(ByVal Value As Integer)
      SetIntFeld("kred_karte", Value)
    End Set
  End Property

  Public Property FeldKundenNr() As String
    Get
      Return GetStringFeld("kund_nr")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("kund_nr", Value)
    End Set
  End Property

  Public Property FeldMonat() As Integer
    Get
      Return GetIntFeld("monat")
    End Get
    Set(ByVal Value As Integer)
      ' Padded to two digits on write. FeldMonatString writes the same field raw.
      SetStringFeld("monat", StrZero(Value, 2))
    End Set
  End Property

  Public Property FeldMonatString() As String
    Get
      Return GetStringFeld("monat")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("monat", Value)
    End Set
  End Property

  Public Property FeldPraemie() As Double
    Get
      Return GetDoubleFeld("praemie")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("praemie", Value)
    End Set
  End Property

  ''' <summary>
  ''' The m-prefixed sibling of FeldPraemie. Of the three classes, only this one exposes it.
  ''' </summary>
  Public Property FeldPraemieMandant() As Double
    Get
      Return GetDoubleFeld("mpraemie")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("mpraemie", Value)
    End Set
  End Property


  Public Property FeldPreis() As Double
    Get
      Return GetDoubleFeld("preis")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("preis", Value)
    End Set
  End Property

  Public Property FeldMwSt() As Double
    Get
      Return GetDoubleFeld("mwst")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("mwst", Value)
    End Set
  End Property

  Public Property FeldPreisMandant() As Double
    Get
      Return GetDoubleFeld("mpreis")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("mpreis", Value)
    End Set
  End Property

  Public Property FeldRabatt() As Double
    Get
      Return GetDoubleFeld("rabatt")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("rabatt", Value)
    End Set
  End Property

  Public Property FeldRabattMandant() As Double
    Get
      Return GetDoubleFeld("mrabatt")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("mrabatt", Value)
    End Set
  End Property

  Public Property FeldSaison() As String
    Get
      Return GetStringFeld("saison")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("saison", Value)
    End Set
  End Property

  Public Property FeldTag() As Integer
    Get
      Return GetIntFeld("tag")
    End Get
    Set(ByVal Value As Integer)
      ' Padded to two digits on write, so 9 becomes "09".
      SetStringFeld("tag", StrZero(Value, 2))
    End Set
  End Property

  Public Property FeldTagString() As String
    Get
      Return GetStringFeld("tag")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("tag", Value)
    End Set
  End Property

  Public Property FeldUmtausch() As Boolean
    Get
      ' A flag field that only this class, of the three, reads or writes.
      Return GetBoolFeld("umtausch")
    End Get
    Set(ByVal Value As Boolean)
      SetBoolFeld("umtausch", Value)
    End Set
  End Property

  Public Property FeldReklamation() As Boolean
    Get
      ' Reads the field "reklamiert". Like FeldUmtausch, it exists only in this class.
      Return GetBoolFeld("reklamiert")
    End Get
    Set(ByVal Value As Boolean)
      SetBoolFeld("reklamiert", Value)
    End Set
  End Property

  Public Property FeldVerkaeufer() As String
    Get
      Return GetStringFeld("verkaufer")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("verkaufer", Value)
    End Set
  End Property

  Public Property FeldVKAktiv() As Double
    Get
      Return GetDoubleFeld("vkaktiv")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("vkaktiv", Value)
    End Set
  End Property

  Public Property FeldVKAktivMandant() As Double
    Get
      Return GetDoubleFeld("mvkaktiv")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("mvkaktiv", Value)
    End Set
  End Property

  Public Property FeldZeit() As String
    Get
      Return GetStringFeld("zeit")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("zeit", Value)
    End Set
  End Property


  ' Anlage 14.07.08
  Public Property FeldRedGrundPos() As Short
    Get
      ' A blank or all-space value reads as 0 instead of reaching CShort. Any other non-numeric
      ' text, or a number outside the Short range, still throws.
      If GetStringFeld("redgpos").Trim = "" Then
        Return 0
      Else
        Return CShort(GetStringFeld("redgpos"))
      End If
    End Get
    Set(ByVal Value As Short)
      ' Stored as text padded to two digits. The same field in CTaldeVik_VerkFehl is written
      ' unpadded through FeldReduzierGrundPostition.
      SetStringFeld("redgpos", StrZero(Value, 2))
    End Set
  End Property

  ' Anlage 14.07.08
  Public Property FeldRedGrundVorgang() As Short
    Get
      ' Applies the same blank-to-0 rule as FeldRedGrundPos. Non-numeric text throws in CShort.
      If GetStringFeld("redgvorg").Trim = "" Then
        Return 0
      Else
        Return CShort(GetStringFeld("redgvorg"))
      End If
    End Get
    Set(ByVal Value As Short)
      ' Stored as two-digit text, so 7 becomes "07", matching the form FeldRedGrundPos writes.
      SetStringFeld("redgvorg", StrZero(Value, 2))
    End Set
  End Property


  Public Property FeldAbrechnungsdatum() As Date
    Get
      ' A typed date field, independent of the jahr/monat/tag parts behind FeldVerkaufsdatum.
      Return GetDateFeld("abr_datum")
    End Get
    Set(ByVal Value As Date)
      SetDateFeld("abr_datum", Value)
    End Set
  End Property

  Public Property FeldID() As String
    Get
      ' Raw text with no padding, unlike FeldHISID's handling of "id".
      Return GetStringFeld("ID")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("ID", Value)
    End Set
  End Property

#End Region

End Class

Public Class CTaldeVik_VerkFehl : Inherits CTaldeVik_Datenbank
#Region "Konstruktoren"
  Public Sub New()
    ' Binds this object to "verkfehl", passing the same name as both constructor arguments. No
    ' method in this class calls SetzeIndex.
    MyBase.New("verkfehl", "verkfehl")
  End Sub
#End Region

#Region "Methoden"

  Public Function SucheIartNrVerkDat(ByVal strIArtNr As String, ByVal strJahr As String, ByVal strMonat As String, ByVal strTag As String) As Boolean
    ' Seeks in whatever index is active, since this class never chooses one. The caller supplies
    ' the date parts already padded.
    Return SucheSoft(strIArtNr & strJahr & strMonat & strTag)
  End Function

  Public Function SucheIartNrVerkDat(ByVal strIArtNr As String, ByVal dtDatum As DateTime) As Boolean
    ' Pads the date parts itself, so year 7, month 3, day 9 after article "A1" gives "A100070309".
    Return SucheSoft(strIArtNr & StrZero(dtDatum.Year, 4) & StrZero(dtDatum.Month, 2) & StrZero(dtDatum.Day, 2))
  End Function

#End Region

#Region "Eigenschaften: Kopieren"
  Public Property FeldID() As String
    Get
      ' Raw text access to "ID", with no conversion.
      Return GetStringFeld("ID")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("ID", Value)
    End Set
  End Property
#End Region

#Region "Eigenschaften: Zusammengesetzte Felder"


  Public ReadOnly Property FeldDatum() As DateTime
    Get
      Try
        ' The date parts are text in this class, so each is converted with HISValInt first. Any
        ' exception, whether from that conversion or from an impossible date, is caught, and
        ' DateTime.MinValue is returned.
        Return New DateTime(HISValInt(FeldJahr), HISValInt(FeldMonat), HISValInt(FeldTag))
      Catch
        Return New DateTime()
      End Try
    End Get
  End Property

#End Region

#Region "Eigenschaften: Normale Felder"

  Public Property FeldArt() As String
    Get
      Return GetStringFeld("art")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("art", Value)
    End Set
  End Property

  Public Property FeldAlternativFiliale1() As String
    Get
      Return GetStringFeld("alt_fil1")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("alt_fil1", Value)
    End Set
  End Property

  Public Property FeldAlternativFiliale2() As String
    Get
      Return GetStringFeld("alt_fil2")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("alt_fil2", Value)
    End Set
  End Property

  Public Property FeldEKNetto() As Double
    Get
      Return GetDoubleFeld("ekn")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("ekn", Value)
    End Set
  End Property

  Public Property FeldEKNettoMandant() As Double
    Get
      Return GetDoubleFeld("mekn")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("mekn", Value)
    End Set
  End Property

  Public Property FeldEKBrutto() As Double
    Get
      Return GetDoubleFeld("ekb")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("ekb", Value)
    End Set
  End Property

  Public Property FeldEKBruttoMandant() As Double
    Get
      Return GetDoubleFeld("mekb")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("mekb", Value)
    End Set
  End Property

  Public Property FeldGroesse() As String
    Get
      Return GetStringFeld("groesse")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("groesse", Value)
    End Set
  End Property

  Public Property FeldFarbe() As String
    Get
      Return GetStringFeld("farbe")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("farbe", Value)
    End Set
  End Property

  Public Property FeldFehler() As Integer
    Get
      Return GetIntFeld("fehler")
    End Get
    Set(ByVal Value As Integer)
      SetIntFeld("fehler", Value)
    End Set

  End Property

  Public Property FeldVersion() As Integer
    Get
      Return GetIntFeld("version")
    End Get
    Set(ByVal Value As Integer)
      SetIntFeld("version", Value)
    End Set

  End Property

  Public Property FeldFiliale() As String
    Get
      Return GetStringFeld("filiale")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("filiale", Value)
    End Set
  End Property

  Public Property FeldFremdwaehrung() As String
    Get
      Return GetStringFeld("fremdwaehr")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("fremdwaehr", Value)
    End Set
  End Property

  Public Property FeldFuerSaison() As String
    Get
      Return GetStringFeld("fuersais")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("fuersais", Value)
    End Set
  End Property

  Public Property FeldIArtNr() As String
    Get
      Return GetStringFeld("iartnr")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("iartnr", Value)
    End Set
  End Property

  Public Property FeldInSaison() As String
    Get
      Return GetStringFeld("insaison")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("insaison", Value)
    End Set
  End Property

  Public Property FeldJahr() As String
    Get
      ' Text in both directions, with none of the four-digit padding that FeldJahr applies in the
      ' other two classes. Writing "7" stores "7".
      Return GetStringFeld("jahr")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("jahr", Value)
    End Set
  End Property

  Public Property FeldKasse() As String
    Get
      Return GetStringFeld("kasse")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("kasse", Value)
    End Set
  End Property

  Public Property FeldKreditkarte() As Integer
    Get
      Return GetIntFeld("kred_karte")
    End Get
    Set(ByVal Value As Integer)
      SetIntFeld("kred_karte", Value)
    End Set
  End Property

  Public Property FeldKundenNummer() As String
    Get
      ' Reads the same kund_nr field as FeldKundenNr in the other classes, under a different
      ' property name.
      Return GetStringFeld("kund_nr")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("kund_nr", Value)
    End Set
  End Property

  Public Property FeldLieferant() As String
    Get
      Return GetStringFeld("lieferant")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("lieferant", Value)
    End Set
  End Property

  Public Property FeldMonat() As String
    Get
      ' Stored as given. Unlike the other classes, there is no integer form and no padding.
      Return GetStringFeld("monat")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("monat", Value)
    End Set
  End Property

  Public Property FeldNummer() As Integer
    Get
      Return GetIntFeld("nummer")
    End Get
    Set(ByVal Value As Integer)
      SetIntFeld("nummer", Value)
    End Set
  End Property

  Public Property FeldBelegPos() As Integer
    Get
      Return GetIntFeld("pos")
    End Get
    Set(ByVal Value As Integer)
      SetIntFeld("pos", Value)
    End Set
  End Property

  Public Property FeldOrgPreis() As Double
    Get
      Return GetDoubleFeld("org_preis")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("org_preis", Value)
    End Set
  End Property

  Public Property FeldOrgPreisMandant() As Double
    Get
      Return GetDoubleFeld("morg_preis")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("morg_preis", Value)
    End Set
  End Property

  Public Property FeldPersonalkaufNr() As String
    Get
      Return GetStringFeld("pers_nr")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("pers_nr", Value)
    End Set
  End Property

  Public Property FeldPraemie() As Double
    Get
      Return GetDoubleFeld("praemie")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("praemie", Value)
    End Set
  End Property

  Public Property FeldPreis() As Double
    Get
      Return GetDoubleFeld("preis")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("preis", Value)
    End Set
  End Property

  Public Property FeldPreisMandant() As Double
    Get
      Return GetDoubleFeld("mpreis")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("mpreis", Value)
    End Set
  End Property

  Public Property FeldPreisWaehr() As Double
    Get
      ' A third price field beside preis and mpreis. Setting any one of them leaves the others
      ' unchanged.
      Return GetDoubleFeld("preiswaehr")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("preiswaehr", Value)
    End Set
  End Property

  'Anlage 14.07.08
  Public Property FeldReduzierGrundPostition() As String
    Get
      ' Read as raw text. Unlike FeldRedGrundPos in CTaldeVik_Verkauf, a blank value is not turned
      ' into 0.
      Return GetStringFeld("redgpos")
    End Get
    Set(ByVal Value As String)
      ' No padding or numeric check here, so a value copied into CTaldeVik_Verkauf must be numeric
      ' for its CShort read to succeed.
      SetStringFeld("redgpos", Value)
    End Set
  End Property

  Public Property FeldRabattWaehr() As Double
    Get
      Return GetDoubleFeld("rabwaehr")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("rabwaehr", Value)
    End Set
  End Property

  'Anlage 14.07.08
  Public Property FeldReduzierGrundVorgang() As String
    Get
      ' Raw text, the counterpart of FeldRedGrundVorgang in CTaldeVik_Verkauf. That property pads
      ' to two digits on write and reads a blank value as 0.
      Return GetStringFeld("redgvorg")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("redgvorg", Value)
    End Set
  End Property

  Public Property FeldTag() As String
    Get
      ' Text stored as given. Callers building search keys must pad it themselves.
      Return GetStringFeld("tag")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("tag", Value)
    End Set
  End Property

  Public Property FeldVerkaeufer() As String
    Get
      Return GetStringFeld("verkaufer")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("verkaufer", Value)
    End Set
  End Property

  Public Property FeldVKAktiv() As Double
    Get
      Return GetDoubleFeld("vkaktiv")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("vkaktiv", Value)
    End Set
  End Property

  Public Property FeldVKAktivMandant() As Double
    Get
      Return GetDoubleFeld("mvkaktiv")
    End Get
    Set(ByVal Value As Double)
      SetDoubleFeld("mvkaktiv", Value)
    End Set
  End Property

  Public Property FeldWarengruppe() As String
    Get
      Return GetStringFeld("wargrp")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("wargrp", Value)
    End Set
  End Property

  Public Property FeldZeit() As String
    Get
      Return GetStringFeld("zeit")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("zeit", Value)
    End Set
  End Property

  'Added 30.01.09 wg. §146 konforme Abrechnung
  Public Property FeldGebucht() As Boolean
    Get
      Return GetBoolFeld("gebucht")
    End Get
    Set(ByVal Value As Boolean)
      SetBoolFeld("gebucht", Value)
    End Set
  End Property

  'Anlage 27.07.09
  Public Property FeldAnzahlBuchungen() As Integer
    Get
      ' A plain integer field. No method in this class updates it when FeldGebucht changes.
      Return GetIntFeld("anz_buch")
    End Get
    Set(ByVal Value As Integer)
      SetIntFeld("anz_buch", Value)
    End Set
  End Property

  Public Property FeldBuchungsdatum() As String
    Get
      ' Raw text that Buchungsdatum parses. It must hold at least eight characters: a four-digit
      ' year, a two-digit month and a two-digit day.
      Return GetStringFeld("buchdat")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("buchdat", Value)
    End Set
  End Property

  Public Function Buchungsdatum() As Date
    ' Only the blank test uses the trimmed text. The Substring calls work on the untrimmed value,
    ' so leading spaces would shift the year, month and day positions.
    If FeldBuchungsdatum.Trim <> "" Then
      ' For example, "00070309" gives year 7, month 3, day 9. Text shorter than eight characters
      ' makes Substring throw, non-digits make CInt throw, and an impossible date makes the
      ' constructor throw. None of these is caught here, unlike in FeldDatum.
      Return (New DateTime(CInt(FeldBuchungsdatum.Substring(0, 4)), CInt(FeldBuchungsdatum.Substring(4, 2)), CInt(FeldBuchungsdatum.Substring(6, 2))))
    Else
      ' For blank text, returns the same value as New DateTime(), the fallback the other date
      ' getters use.
      Return New DateTime(1, 1, 1)
    End If
  End Function

  'Anlage 31.05.2011
  Public Property FeldBuchungszeit() As String
    Get
      ' Kept separate from buchdat. Buchungsdatum ignores it, so the date it returns has no time
      ' of day.
      Return GetStringFeld("buchzeit")
    End Get
    Set(ByVal Value As String)
      SetStringFeld("buchzeit", Value)
    End Set
  End Property

  Public Property FeldGedruckt() As DateTime
    Get
      ' A typed date field read and written through the base date helpers, unlike the text-based
      ' buchdat.
      Return GetDateFeld("gedruckt")
    End Get
    Set(ByVal Value As DateTime)
      SetDateFeld("gedruckt", Value)
    End Set
  End Property

  Public Property FeldRuecknahme() As Boolean
    Get
      ' A flag on this record, set and read independently of FeldGebucht and FeldAnzahlBuchungen.
      Return GetBoolFeld("ruecknahme")
    End Get
    Set(ByVal Value As Boolean)
      SetBoolFeld("ruecknahme", Value)
    End Set
  End Property

#End Region

End Class

End Namespace
