' Wraps the wparam table, which describes each parameter of a list: name, type, subtype, value,
' minimum, maximum, a fedas_eas column and a length. SucheParameter seeks by list number and
' parameter number, taking both widths from the current row. The Feld properties then work on the
' row found. All columns except par_laenge are strings, so no range check against par_min and
' par_max happens in this class.
Imports MiroRo.globale_Funktionen

Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_WParam
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            MyBase.New("wparam", "wparam")
        End Sub

        ' Datenbank muss bereits offen sein !
        Public Function SucheParameter(ByVal iListenNr As Integer, ByVal iParameterNr As Integer) As Boolean
            ' The widths come from the current row's list_nr and par_nr values, which is why the
            ' table must already be open. Example: with widths 4 and 3, list 12 and parameter 5
            ' seek StrZero(12, 4) & StrZero(5, 3). A failed seek returns False without a GoLeer
            ' call.
            Return (HISSeek(StrZero(iListenNr, Me.FeldListNr.Length) & StrZero(iParameterNr, Me.FeldParNr.Length)) = DBCode.__r4success)
        End Function

        Public Property FeldListNr() As String
            Get
                Return GetStringFeld("list_nr")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("list_nr", Value)
            End Set
        End Property
        Public Property FeldParNr() As String
            Get
                Return GetStringFeld("par_nr")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("par_nr", Value)
            End Set
        End Property
        ''' <summary>
        ''' Name, type and subtype sit in the columns par_name, par_typ and par_utyp.
        ''' </summary>
        Public Property FeldName() As String
            Get
                Return GetStringFeld("par_name")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("par_name", Value)
            End Set
        End Property
        Public Property FeldTyp() As String
            Get
                Return GetStringFeld("par_typ")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("par_typ", Value)
            End Set
        End Property
        Public Property FeldUnterTyp() As String
            Get
                Return GetStringFeld("par_utyp")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("par_utyp", Value)
            End Set
        End Property
        ''' <summary>
        ''' par_wert is the same column that CTaldeVik_WParDef.HoleParameter returns, but here it
        ''' can also be written.
        ''' </summary>
        Public Property FeldWert() As String
            Get
                Return GetStringFeld("par_wert")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("par_wert", Value)
            End Set
        End Property
        Public Property FeldMin() As String
            Get
                Return GetStringFeld("par_min")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("par_min", Value)
            End Set
        End Property
        Public Property FeldMax() As String
            Get
                Return GetStringFeld("par_max")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("par_max", Value)
            End Set
        End Property
        Public Property FeldFedasEAS() As String
            Get
                Return GetStringFeld("fedas_eas")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("fedas_eas", Value)
            End Set
        End Property
        ''' <summary>
        ''' The only integer column, read and written through GetIntFeld and SetIntFeld.
        ''' </summary>
        Public Property FeldLaenge() As Integer
            Get
                Return GetIntFeld("par_laenge")
            End Get
            Set(ByVal Value As Integer)
                SetIntFeld("par_laenge", Value)
            End Set
        End Property
    End Class
End Namespace
