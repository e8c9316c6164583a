Option Explicit On 
Option Strict On


Imports PrineRen.globale_HIS_Funktionen
Imports CodeBase

''' <summary>
''' Typed access to the country table "laender", with lookups that switch the active index and leave
''' any found record current.
''' </summary>
Public Class CHISLaender
   Inherits PrineRen.CHISDatenbank


   Public Sub New(Optional ByVal DictioPfad As String = "")
      MyBase.New()

      cDatenbankName = "laender"
      IndicesAusDictioLesen("laender", DictioPfad)

   End Sub

   ''' <summary>
   ''' Switches to the laen_lkz index, which stays selected after the call. The key is padded with
   ''' spaces to the length of the lkz value in the record that is current at call time; for
   ''' example, "D" becomes "D  " for a width of 3. Unlike ISO3166ZuLKZ, the key is neither trimmed
   ''' nor upper-cased.
   ''' </summary>
   Public Function LandZuLKZ(ByVal strLKZ As String) As String
      SetzeIndex("laen_lkz")
      If Suche(strLKZ.PadRight(FeldLKZ.Length)) Then
         Return FeldLand
      Else
         Return ""
      End If
   End Function


   ''' <summary>
   ''' Suche des ISO3166-Codes zu dem Landeskfz oder dem ISO3166-Alpha2-Code
   ''' </summary>
   ''' <param name="strLKZ">Landeskfz oder ISO3166-Alpha2-Code</param>
   ''' <param name="iAlpha">2: Rückgabe ISO3166-Alpha2-Code; 3: Rückgabe ISO3166-Alpha3-Code; sonst: Rückgabe ISO3166-Code</param>
   ''' <returns>Rückgabewert nach iAlpha; Leerstring, wenn nichts gefunden wurde</returns>
   Public Function ISO3166ZuLKZ(ByVal strLKZ As String, Optional ByVal iAlpha As Integer = 0) As String
      ' Normalises the input, so " de " becomes "DE" before padding.
      strLKZ = strLKZ.Trim().ToUpper()

      ' Tries the lkz index first and falls back to the alpha-2 index, so a code present in both
      ' is resolved as an lkz. After a failed first search, laen_a2 stays selected.
      SetzeIndex("laen_lkz")
      If Suche(strLKZ.PadRight(FeldLKZ.Length)) Then
         ' iAlpha 3 returns the alpha-3 code and 2 returns the alpha-2 code; any other value,
         ' including the default 0, returns the iso3166 field.
         If iAlpha = 3 Then
            Return FeldISO3166_A3
         ElseIf iAlpha = 2 Then
            Return FeldISO3166_A2
         Else
            Return FeldISO3166
         End If
      End If
      SetzeIndex("laen_a2")
      If Suche(strLKZ.PadRight(FeldISO3166_A2.Length)) Then
         If iAlpha = 3 Then
            Return FeldISO3166_A3
         ElseIf iAlpha = 2 Then
            Return FeldISO3166_A2
         Else
            Return FeldISO3166
         End If
      End If
      ' Neither index found the key.
      Return ""
   End Function

   Public Property FeldLand() As String
      Get
         Return GetStringFeld(db, "land")
      End Get
      Set(ByVal Value As String)
         SetStringFeld(db, "land", Value)
      End Set
   End Property

   Public Property FeldLKZ() As String
      Get
         Return GetStringFeld(db, "lkz")
      End Get
      Set(ByVal Value As String)
         SetStringFeld(db, "lkz", Value)
      End Set
   End Property

   Public Property FeldISO3166() As String
      Get
         Return GetStringFeld(db, "iso3166")
      End Get
      Set(ByVal Value As String)
         SetStringFeld(db, "iso3166", Value)
      End Set
   End Property

   Public Property FeldISO3166_A2() As String
      Get
         Return GetStringFeld(db, "iso3166_a2")
      End Get
      Set(ByVal Value As String)
         SetStringFeld(db, "iso3166_a2", Value)
      End Set
   End Property

   Public Property FeldISO3166_A3() As String
      Get
         Return GetStringFeld(db, "iso3166_a3")
      End Get
      Set(ByVal Value As String)
         SetStringFeld(db, "iso3166_a3", Value)
      End Set
   End Property

   Public Property FeldIstEU() As Boolean
      Get
         Return GetBoolFeld(db, "ist_eu")
      End Get
      Set(ByVal Value As Boolean)
         SetBoolFeld(db, "ist_eu", Value)
      End Set
   End Property

End Class
