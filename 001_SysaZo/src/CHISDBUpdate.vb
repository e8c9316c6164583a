''' <summary>
''' Keeps a table of field definitions, one record per file-and-field pair, with columns for type,
''' length, decimals, which databases hold the field, a shortening flag, info text, two function
''' names and an ID. NeuesFeld looks the pair up through index 0 and appends a filled record only
''' when that seek does not return 0. Each property reads or writes one column of the current record
''' of db, so its value belongs to whatever record the last seek or append positioned on.
''' </summary>
Public Class CHISDBUpdate : Inherits CHISDatenbank

  Sub New(Optional ByVal cDateiname As String = "dbupdate")
    cDatenbankName = cDateiname
    ' Index 0 keys on the uppercased file name followed by the uppercased field name, so lookups
    ' ignore case as long as callers build keys the same way.
    Me.cIndexName(0) = cDateiname
    Me.cIndexAusdruck(0) = "upper(dateiname)+upper(feldname)"
  End Sub

  Public Sub NeuesFeld(ByVal strDateiName As String, ByVal strName As String, ByVal strTyp As String, ByVal iLaenge As Integer, ByVal iDecimalLaenge As Integer, ByVal bInHauptDB As Boolean, ByVal bInKomplettDB As Boolean, ByVal bInAenderungsDB As Boolean, ByVal bVerkuerzen As Boolean, ByVal strInfo As String)
    ' Passes empty strings for the two function names and the ID.
    NeuesFeld(strDateiName, strName, strTyp, iLaenge, iDecimalLaenge, bInHauptDB, bInKomplettDB, bInAenderungsDB, bVerkuerzen, strInfo, "", "", "")
  End Sub

  Public Sub NeuesFeld(ByVal strDateiName As String, ByVal strName As String, ByVal strTyp As String, ByVal iLaenge As Integer, ByVal iDecimalLaenge As Integer, ByVal bInHauptDB As Boolean, ByVal bInKomplettDB As Boolean, ByVal bInAenderungsDB As Boolean, ByVal bVerkuerzen As Boolean, ByVal strInfo As String, ByVal strFunktionNeu As String, ByVal strFunktionAenderung As String, ByVal strID As String)
    ' Each part of the key is uppercased and padded to the length of the current record's value
    ' for that column, which mirrors the index expression. Any nonzero result is taken as "pair
    ' not present", so a pair that is already stored is never overwritten or duplicated.
    If d4seek(db, strDateiName.ToUpper.PadRight(FeldDateiname.Length) & strName.ToUpper.PadRight(FeldFeldname.Length)) <> 0 Then
      AppendBlank(True)
      ' Names are stored uppercased, consistent with the upper() calls in the index expression.
      FeldDateiname = strDateiName.ToUpper
      FeldFeldname = strName.ToUpper
      FeldFeldTyp = strTyp
      FeldFeldLaenge = iLaenge
      FeldFeldDecimalLaenge = iDecimalLaenge
      FeldFeldInHauptDB = bInHauptDB
      FeldFeldInAenderungsDB = bInAenderungsDB
      FeldFeldInKomplettDB = bInKomplettDB
      FeldVerkuerzen = bVerkuerzen
      FeldInfo = strInfo
      FeldFunktionNeu = strFunktionNeu
      FeldFunktionAenderung = strFunktionAenderung
      FeldID = strID
    End If
  End Sub

  ''' <summary>
  ''' The properties below act on the record db currently points to, so a setter changes that record
  ''' and not a chosen one.
  ''' </summary>
  Public Property FeldDateiname() As String
    Get
      Return GetStringFeld(db, "dateiname")
    End Get
    Set(ByVal Value As String)
      SetStringFeld(db, "dateiname", Value)
    End Set
  End Property

  Public Property FeldFeldname() As String
    Get
      Return GetStringFeld(db, "feldname")
    End Get
    Set(ByVal Value As String)
      SetStringFeld(db, "feldname", Value)
    End Set
  End Property

  Public Property FeldFeldTyp() As String
    Get
      Return GetStringFeld(db, "feldtyp")
    End Get
    Set(ByVal Value As String)
      SetStringFeld(db, "feldtyp", Value)
    End Set
  End Property

  Public Property FeldFeldLaenge() As Integer
    Get
      Return GetIntFeld(db, "feldlaenge")
    End Get
    Set(ByVal Value As Integer)
      SetIntFeld(db, "feldlaenge", Value)
    End Set
  End Property

  ''' <summary>
  ''' The column name differs from the property name.
  ''' </summary>
  Public Property FeldFeldDecimalLaenge() As Integer
    Get
      Return GetIntFeld(db, "felddeclen")
    End Get
    Set(ByVal Value As Integer)
      SetIntFeld(db, "felddeclen", Value)
    End Set
  End Property

  Public Property FeldFeldInHauptDB() As Boolean
    Get
      Return GetBoolFeld(db, "InHauptDB")
    End Get
    Set(ByVal Value As Boolean)
      SetBoolFeld(db, "InHauptDB", Value)
    End Set
  End Property

  ''' <summary>
  ''' Both this column and InAendDB use shortened names that differ from their properties.
  ''' </summary>
  Public Property FeldFeldInKomplettDB() As Boolean
    Get
      Return GetBoolFeld(db, "InKomplDB")
    End Get
    Set(ByVal Value As Boolean)
      SetBoolFeld(db, "InKomplDB", Value)
    End Set
  End Property

  Public Property FeldFeldInAenderungsDB() As Boolean
    Get
      Return GetBoolFeld(db, "InAendDB")
    End Get
    Set(ByVal Value As Boolean)
      SetBoolFeld(db, "InAendDB", Value)
    End Set
  End Property

  Public Property FeldInfo() As String
    Get
      Return GetStringFeld(db, "info")
    End Get
    Set(ByVal Value As String)
      SetStringFeld(db, "info", Value)
    End Set
  End Property

  Public Property FeldVerkuerzen() As Boolean
    Get
      Return GetBoolFeld(db, "verkuerzen")
    End Get
    Set(ByVal Value As Boolean)
      SetBoolFeld(db, "verkuerzen", Value)
    End Set
  End Property

  Public Property FeldFunktionNeu() As String
    Get
      Return GetStringFeld(db, "fkt_neu")
    End Get
    Set(ByVal Value As String)
      SetStringFeld(db, "fkt_neu", Value)
    End Set
  End Property

  Public Property FeldFunktionAenderung() As String
    Get
      Return GetStringFeld(db, "fkt_aend")
    End Get
    Set(ByVal Value As String)
      SetStringFeld(db, "fkt_aend", Value)
    End Set
  End Property

  ''' <summary>
  ''' Optional identifier that the shorter NeuesFeld overload leaves empty.
  ''' </summary>
  Public Property FeldID() As String
    Get
      Return GetStringFeld(db, "id")
    End Get
    Set(ByVal Value As String)
      SetStringFeld(db, "id", Value)
    End Set
  End Property

End Class
