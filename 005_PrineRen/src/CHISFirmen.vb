Option Explicit On 
Option Strict On


Imports PrineRen.globale_HIS_Funktionen
Imports CodeBase

''' <summary>
''' Typed access to the company table named "firmen". SucheFirma positions a record, and each Feld
''' property then reads or writes one column of that current record through db.
''' </summary>
Public Class CHISFirmen
   Inherits PrineRen.CHISDatenbank

   ''' <summary>
   ''' The table name must be set before IndicesAusDictioLesen runs, because that call receives the
   ''' same name together with the optional dictionary path.
   ''' </summary>
   Public Sub New( _
         Optional ByVal DictioPfad As String = "" _
   )
      cDatenbankName = "firmen"
      IndicesAusDictioLesen("firmen", DictioPfad)

   End Sub

   ''' <summary>
   ''' Suche eined Firma in der Datenbank
   ''' </summary>
   ''' <param name="cNummer">zu suchende Firmennummer</param>
   ''' <returns>Tre oder False</returns>
   Public Function SucheFirma(ByVal cNummer As String) As Boolean
      ' d4seek looks up cNummer in the currently selected index. Only a return of 0, an exact hit,
      ' counts as found and makes that record current; any other code, such as a position after
      ' the key or end of file, yields False, so the current record is then not the requested
      ' company.
      If d4seek(db, cNummer) = 0 Then
         Return True
      Else
         Return False
      End If
   End Function

   ''' <summary>
   ''' The setters only change the field in the current record of db; none of these properties
   ''' writes the record itself.
   ''' </summary>
   Public Property FeldNummer() As String
      Get
         Return GetStringFeld(db, "nummer")
      End Get
      Set(ByVal Value As String)
         SetStringFeld(db, "nummer", Value)
      End Set
   End Property

   Public Property FeldMandant() As String
      Get
         Return GetStringFeld(db, "mandant")
      End Get
      Set(ByVal Value As String)
         SetStringFeld(db, "mandant", Value)
      End Set
   End Property

   ''' <summary>
   ''' The turnover columns m_umsatz, s_umsatz and j_umsatz are handled as Double, unlike the text
   ''' columns around them.
   ''' </summary>
   Public Property FeldMonatsUmsatz() As Double
      Get
         Return GetDoubleFeld(db, "m_umsatz")
      End Get
      Set(ByVal Value As Double)
         SetDoubleFeld(db, "m_umsatz", Value)
      End Set
   End Property

   Public Property FeldSaisonUmsatz() As Double
      Get
         Return GetDoubleFeld(db, "s_umsatz")
      End Get
      Set(ByVal Value As Double)
         SetDoubleFeld(db, "s_umsatz", Value)
      End Set
   End Property

   Public Property FeldJahresUmsatz() As Double
      Get
         Return GetDoubleFeld(db, "j_umsatz")
      End Get
      Set(ByVal Value As Double)
         SetDoubleFeld(db, "j_umsatz", Value)
      End Set
   End Property

   Public Property FeldLand() As String
      Get
         Return GetStringFeld(db, "land")
      End Get
      Set(ByVal Value As String)
         SetStringFeld(db, "land", Value)
      End Set
   End Property

   Public Property FeldName1() As String
      Get
         Return GetStringFeld(db, "name1")
      End Get
      Set(ByVal Value As String)
         SetStringFeld(db, "name1", Value)
      End Set
   End Property

   Public Property FeldName2() As String
      Get
         Return GetStringFeld(db, "name2")
      End Get
      Set(ByVal Value As String)
         SetStringFeld(db, "name2", Value)
      End Set
   End Property

   Public Property FeldOrt() As String
      Get
         Return GetStringFeld(db, "ort")
      End Get
      Set(ByVal Value As String)
         SetStringFeld(db, "ort", Value)
      End Set
   End Property

   Public Property FeldPLZ() As String
      Get
         Return GetStringFeld(db, "plz")
      End Get
      Set(ByVal Value As String)
         SetStringFeld(db, "plz", Value)
      End Set
   End Property

   Public Property FeldStrasse() As String
      Get
         Return GetStringFeld(db, "strasse")
      End Get
      Set(ByVal Value As String)
         SetStringFeld(db, "strasse", Value)
      End Set
   End Property

   Public Property FeldTelefax() As String
      Get
         Return GetStringFeld(db, "telefax")
      End Get
      Set(ByVal Value As String)
         SetStringFeld(db, "telefax", Value)
      End Set
   End Property

   Public Property FeldTelefon() As String
      Get
         Return GetStringFeld(db, "telefon")
      End Get
      Set(ByVal Value As String)
         SetStringFeld(db, "telefon", Value)
      End Set
   End Property

   Public Property FeldUStID() As String
      Get
         Return GetStringFeld(db, "ustid")
      End Get
      Set(ByVal Value As String)
         SetStringFeld(db, "ustid", Value)
      End Set
   End Property

   Public Property FeldSteuernummer() As String
      Get
         Return GetStringFeld(db, "steuernr")
      End Get
      Set(ByVal Value As String)
         SetStringFeld(db, "steuernr", Value)
      End Set
   End Property

   ''' <summary>
   ''' The columns rechtsform, w_idnr and elsterstnr are checked with GibtEsFeld before they are
   ''' read, so these read-only properties also work on a table without those columns. Callers can
   ''' test the matching GibtEsFeld property first.
   ''' </summary>
   Public ReadOnly Property GibtEsFeldRechtsform() As Boolean
      Get
         Return Me.GibtEsFeld("rechtsform")
      End Get
   End Property

   Public ReadOnly Property FeldRechtsform() As Integer
      Get
         If GibtEsFeldRechtsform Then
            Return GetIntFeld(db, "rechtsform")
         Else
            ' Nothing converts to 0 for an Integer, so a missing column and a stored 0 give the
            ' same result; only GibtEsFeldRechtsform tells them apart.
            Return Nothing
         End If
      End Get
   End Property

   Public ReadOnly Property GibtEsFeldWIdNr() As Boolean
      Get
         Return Me.GibtEsFeld("w_idnr")
      End Get
   End Property

   Public ReadOnly Property FeldWIdNr() As String
      Get
         If GibtEsFeldWIdNr Then
            Return GetStringFeld(db, "w_idnr")
         Else
            ' A missing column gives an empty string, the same as an empty stored value.
            Return ""
         End If
      End Get
   End Property

   Public ReadOnly Property GibtEsFeldELSTERSteuernummer() As Boolean
      Get
         Return Me.GibtEsFeld("elsterstnr")
      End Get
   End Property

   Public ReadOnly Property FeldELSTERSteuernummer() As String
      Get
         If GibtEsFeldELSTERSteuernummer Then
            Return GetStringFeld(db, "elsterstnr")
         Else
            ' As with FeldWIdNr, an absent elsterstnr column is reported as an empty string rather
            ' than raising an error.
            Return ""
         End If
      End Get
   End Property

End Class
