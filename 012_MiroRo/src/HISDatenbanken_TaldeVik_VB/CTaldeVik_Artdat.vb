' Gives typed access to the records of the artdat table, whose search keys are the article number
' followed by the branch, through the inherited CTaldeVik_Datenbank base. Besides single-value
' fields, it handles the per-size column sets bgr, vgr and abgr, addressed by index. Every indexed
' accessor checks the index against m_iMaxGr, which only this class's OeffneDatei sets. Above that
' bound, reads return 0 or an empty string and writes do nothing. The Lade and Addiere methods
' copy or accumulate a whole column set into a caller's array, for example over several branch
' records of one article.
Option Explicit On

Namespace HISDatenbanken_TaldeVik_VB
Public Class CTaldeVik_Artdat
    Inherits CTaldeVik_Datenbank
    ''' <summary>
    ''' Count of bgr size columns in the open file, set only in OeffneDatei. Both the bgr and the
    ''' vgr accessors use it as their upper bound.
    ''' </summary>
    Private m_iMaxGr As Int16
    Public Sub New()
        MyBase.New("artdat", "artdat")
    End Sub
    ''' <summary>
    ''' Shadows, not Overrides, so a call through a CTaldeVik_Datenbank reference skips this method and
    ''' leaves m_iMaxGr at 0. With m_iMaxGr at 0 every size loop below runs zero times and the sums
    ''' return 0.
    ''' </summary>
    Public Shadows Function OeffneDatei(Optional ByVal bOpenMode As Boolean = False, Optional ByVal strDateiPfad As String = "", Optional ByVal bExclusive As Boolean = False, Optional ByVal strIndexName As String = "", Optional ByVal bNurLesen As Boolean = False) As Integer
        OeffneDatei = MyBase.OeffneDatei(bOpenMode, strDateiPfad, bExclusive, strIndexName, bNurLesen)
        ' Runs after the base open, so the count comes from the file just opened. The base return
        ' code is passed through unchanged.
        m_iMaxGr = getMaxGr("bgr")
    End Function
    Public ReadOnly Property SumBestand() As Integer
        Get
            SumBestand = 0
            Dim i As Int16
            For i = 1 To m_iMaxGr
                ' Goes through the guarded FeldBGR, so the loop never names a column above
                ' m_iMaxGr.
                SumBestand = SumBestand + FeldBGR(i)
            Next
        End Get
    End Property
    Public ReadOnly Property SumVerkauf() As Integer
        Get
            SumVerkauf = 0
            Dim i As Int16
            For i = 1 To m_iMaxGr
                SumVerkauf = SumVerkauf + FeldVGR(i)
            Next
        End Get
    End Property
    Public Overloads Function MaxGroessen() As Integer
        ' Returns 0 until this class's OeffneDatei has run. Arrays passed to the Lade and Addiere
        ' methods need at least this value plus one elements, because they are filled from index
        ' 1.
        MaxGroessen = m_iMaxGr
    End Function
    Public Overloads Function VerkaufsfelderVorhanden() As Boolean
        ' True when the open table has a vgr1 column. The vgr accessors are bounded by m_iMaxGr,
        ' which counts bgr columns.
        VerkaufsfelderVorhanden = GibtEsFeld("vgr1")
    End Function
    Function SucheIartNrFiliale(ByVal strIArtNr As String, ByVal strFiliale As String, Optional ByVal bAnlegen As Boolean = True) As Boolean
        ' No index is selected here, so the key strIArtNr & strFiliale is matched against
        ' whichever index is currently active.
        If HISSeek(strIArtNr & strFiliale) = TaldeVik.DBCode.__r4success Then
            SucheIartNrFiliale = True
        Else
            ' With bAnlegen True, which is the default, a miss appends a blank record. The key
            ' fields are written only if Lock succeeds, and then the cursor stays on the new
            ' record and True is returned. If Lock fails, False is returned.
            If bAnlegen Then
                AppendBlank()
                If Lock() Then
                    FeldIArtNr = strIArtNr
                    FeldFiliale = strFiliale
                    Unlock()
                    SucheIartNrFiliale = True
                    Exit Function
                End If
            End If
            SucheIartNrFiliale = False
        End If
    End Function
    Overloads Function SucheErsteFiliale(ByVal strIArtNr As String) As Boolean
        ' Seeks with the article number alone, without a branch part, under the active index.
        Return HISSeek(strIArtNr) = TaldeVik.DBCode.__r4success
    End Function
    Overloads Sub LadeBestand(ByRef viBestand As Int32())
        Dim iGroesse As Int16
        ' Overwrites elements 1 to m_iMaxGr and leaves element 0 alone. LadeVerkauf does the same
        ' with the vgr columns.
        For iGroesse = 1 To m_iMaxGr
            viBestand(iGroesse) = GetIntFeld("bgr" & CStr(iGroesse))
        Next
    End Sub
    Overloads Sub LadeVerkauf(ByRef viVerkauf As Int32())
        Dim iGroesse As Int16
        For iGroesse = 1 To m_iMaxGr
            viVerkauf(iGroesse) = GetIntFeld("vgr" & CStr(iGroesse))
        Next
    End Sub
    Overloads Sub AddiereBestand(ByRef viBestand As Int32())
        Dim iGroesse As Int16
        ' Adds instead of overwriting, so calling it on several records sums them per size, and
        ' the caller must clear the array first. For example, a record with 2 and 3 followed by
        ' one with 1 and 0 leaves 3 and 3.
        For iGroesse = 1 To m_iMaxGr
            viBestand(iGroesse) += GetIntFeld("bgr" & CStr(iGroesse))
        Next
    End Sub
    Overloads Sub AddiereVerkauf(ByRef viVerkauf As Int32())
        Dim iGroesse As Int16
        For iGroesse = 1 To m_iMaxGr
            viVerkauf(iGroesse) += GetIntFeld("vgr" & CStr(iGroesse))
        Next
    End Sub
    Property FeldIArtNr() As String
        Get
            FeldIArtNr = GetStringFeld("iartnr")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("iartnr", Value)
        End Set
    End Property
    Property FeldFiliale() As String
        Get
            FeldFiliale = GetStringFeld("filiale")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("filiale", Value)
        End Set
    End Property
    Property FeldJSoll() As Double
        Get
            FeldJSoll = GetDoubleFeld("jsoll")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("jsoll", Value)
        End Set
    End Property
    Property FeldJReg() As Int32
        Get
            FeldJReg = GetIntFeld("jreg")
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("jreg", Value)
        End Set
    End Property
    Property FeldJBest() As Int32
        Get
            FeldJBest = GetIntFeld("jbest")
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("jbest", Value)
        End Set
    End Property
    Property FeldJUmsatz() As Double
        Get
            FeldJUmsatz = GetDoubleFeld("jumsatz")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("jumsatz", Value)
        End Set
    End Property
    Property FeldJVerkEK() As Double
        Get
            FeldJVerkEK = GetDoubleFeld("jverk_ek")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("jverk_ek", Value)
        End Set
    End Property
    Property FeldMReg() As Int32
        Get
            FeldMReg = GetIntFeld("mreg")
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("mreg", Value)
        End Set
    End Property
    Property FeldMBest() As Int32
        Get
            FeldMBest = GetIntFeld("mbest")
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("mbest", Value)
        End Set
    End Property
    Property FeldMonUmsatz() As Double
        Get
            FeldMonUmsatz = GetDoubleFeld("monumsatz")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("monumsatz", Value)
        End Set
    End Property
    Property FeldMSoll() As Double
        Get
            FeldMSoll = GetDoubleFeld("msoll")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("msoll", Value)
        End Set
    End Property
    Property FeldMVerkEK() As Double
        Get
            FeldMVerkEK = GetDoubleFeld("mverk_ek")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mverk_ek", Value)
        End Set
    End Property
    Property FeldRegVerk() As Int32
        Get
            FeldRegVerk = GetIntFeld("reg_verk")
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("reg_verk", Value)
        End Set
    End Property
    Property FeldSReg() As Int32
        Get
            FeldSReg = GetIntFeld("sreg")
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("sreg", Value)
        End Set
    End Property
    Property FeldSBest() As Int32
        Get
            FeldSBest = GetIntFeld("sbest")
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("sbest", Value)
        End Set
    End Property
    Property FeldSSoll() As Double
        Get
            FeldSSoll = GetDoubleFeld("ssoll")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("ssoll", Value)
        End Set
    End Property
    Property FeldSUmsatz() As Double
        Get
            FeldSUmsatz = GetDoubleFeld("sumsatz")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("sumsatz", Value)
        End Set
    End Property
    Property FeldSVerkEK() As Double
        Get
            FeldSVerkEK = GetDoubleFeld("sverk_ek")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("sverk_ek", Value)
        End Set
    End Property
    Property FeldUmsatz() As Double
        Get
            FeldUmsatz = GetDoubleFeld("umsatz")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("umsatz", Value)
        End Set
    End Property
    Property FeldVerJahr() As Int32
        Get
            FeldVerJahr = GetIntFeld("ver_jahr")
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("ver_jahr", Value)
        End Set
    End Property
    Property FeldVerMon() As Int32
        Get
            FeldVerMon = GetIntFeld("ver_mon")
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("ver_mon", Value)
        End Set
    End Property
    Property FeldVerSais() As Int32
        Get
            FeldVerSais = GetIntFeld("ver_sais")
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("ver_sais", Value)
        End Set
    End Property
    ''' <summary>
    ''' Default indexed property: obj(3) reads bgr3 as raw text. Only the upper bound is checked,
    ''' and an index above m_iMaxGr gives an empty string.
    ''' </summary>
    Default Public ReadOnly Property FeldBGRStr(ByVal iGroesse As Int16) As String
        Get
            If iGroesse <= m_iMaxGr Then
                FeldBGRStr = GetStringFeld("bgr" & CStr(iGroesse))
            Else
                FeldBGRStr = ""
            End If
        End Get
    End Property
    Public ReadOnly Property FeldBGR(ByVal iGroesse As Int16) As Int32
        Get
            ' An index above m_iMaxGr gives 0 without touching the record, so the loops in
            ' SumBestand and the Add methods can rely on it.
            If iGroesse <= m_iMaxGr Then
                FeldBGR = GetIntFeld("bgr" & CStr(iGroesse))
            Else
                FeldBGR = 0
            End If
        End Get
    End Property
    Public Property FeldABGR(ByVal iGroesse As Int16) As Int32
        Get
            If iGroesse <= m_iMaxGr Then
                FeldABGR = GetIntFeld("abgr" & CStr(iGroesse))
            Else
                FeldABGR = 0
            End If
        End Get
        Set(ByVal Value As Int32)
            ' Writes to an index above m_iMaxGr are dropped without any signal.
            If iGroesse <= m_iMaxGr Then
                ' Achtung: die Druckfehler in der Kopf-Datei bzw. der Datenbank sind so gewollt (HIS-Origianl)
                Dim iLen As Integer = GetStringFeld("abgr" & CStr(iGroesse)).Length()   ' wir holen uns die Eigenschaft des Feldes, alle auf die gleiche Länge formatiert werden 
                ' Unlike setFeldVGR, there is no minus flag here. Any nonzero value, negative
                ' included, is written right-aligned to the stored width; for example, -2 in a
                ' width of 3 becomes " -2". Zero blanks the field.
                Select Case Value
                    Case 0
                        SetStringFeld("abgr" & CStr(iGroesse), "")
                    Case Else
                        SetStringFeld("abgr" & CStr(iGroesse), CStr(Value).PadLeft(iLen))
                End Select
            End If
        End Set
    End Property
    Public ReadOnly Property FeldVGR(ByVal iGroesse As Int16) As Int32
        Get
            If iGroesse <= m_iMaxGr Then
                FeldVGR = GetIntFeld("vgr" & CStr(iGroesse))
            Else
                FeldVGR = 0
            End If
        End Get
    End Property
    Public Sub setFeldVGR(ByVal iGroesse As Int16, ByVal iMenge As Int32, ByVal bMinusErlaubt As String)
        ' Sets the absolute amount, whereas FeldVGRAdd adds to the stored amount. Both use the
        ' same formatting rule.
        If iGroesse <= m_iMaxGr Then
            Dim iLen As Integer = GetStringFeld("vgr" & CStr(iGroesse)).Length()   ' wir holen uns die Eigenschaft des Feldes, alle auf die gleiche Länge formatiert werden 
            Select Case iMenge
                Case 0
                    SetStringFeld("vgr" & CStr(iGroesse), "")
                Case Is < 0
                    ' For example, -3 with any flag other than "J" blanks the field, so the
                    ' negative amount is not stored.
                    If bMinusErlaubt = "J" Then
                        ' wir schreiben nur das Minus-Zeichen, falls es gewünscht ist
                        SetStringFeld("vgr" & CStr(iGroesse), CStr(iMenge).PadLeft(iLen))
                    Else
                        SetStringFeld("vgr" & CStr(iGroesse), "")
                    End If
                Case Is > 0
                    SetStringFeld("vgr" & CStr(iGroesse), CStr(iMenge).PadLeft(iLen))
            End Select
        End If
    End Sub

    Public ReadOnly Property FeldVGRStr(ByVal iGroesse As Int16) As String
        Get
            If iGroesse <= m_iMaxGr Then
                FeldVGRStr = GetStringFeld("vgr" & CStr(iGroesse))
            Else
                FeldVGRStr = ""
            End If
        End Get
    End Property
    Public Sub FeldBGRAdd(ByVal iGroesse As Int16, ByVal iMenge As Int32, ByVal bMinusErlaubt As String)
        If iGroesse <= m_iMaxGr Then
            Dim iLen As Integer = GetStringFeld("bgr" & CStr(iGroesse)).Length()   ' wir holen uns die Eigenschaft des Feldes, alle auf die gleiche Länge formatiert werden 
            ' The current amount comes through the guarded FeldBGR. Stored 5 plus 3 gives 8, which
            ' is written at the width measured just before.
            Dim iNeueMenge As Integer = FeldBGR(iGroesse) + iMenge

            Select Case iNeueMenge
                Case 0
                    SetStringFeld("bgr" & CStr(iGroesse), "")
                Case Is < 0
                    If bMinusErlaubt = "J" Then
                        ' wir schreiben nur das Minus-Zeichen, falls es gewünscht ist
                        SetStringFeld("bgr" & CStr(iGroesse), CStr(iNeueMenge).PadLeft(iLen))
                    Else
                        SetStringFeld("bgr" & CStr(iGroesse), "")
                    End If
                Case Is > 0
                    SetStringFeld("bgr" & CStr(iGroesse), CStr(iNeueMenge).PadLeft(iLen))
            End Select
        End If
    End Sub
    Public Sub FeldVGRAdd(ByVal iGroesse As Int16, ByVal iMenge As Int32, ByVal bMinusErlaubt As String)
        If iGroesse <= m_iMaxGr Then
            Dim iLen As Integer = GetStringFeld("vgr" & CStr(iGroesse)).Length()   ' wir holen uns die Eigenschaft des Feldes, alle auf die gleiche Länge formatiert werden 
            ' For example, stored 4 plus -6 gives -2. That value is written only when
            ' bMinusErlaubt is "J"; otherwise the field is blanked.
            Dim iNeueMenge As Integer = FeldVGR(iGroesse) + iMenge

            Select Case iNeueMenge
                Case 0
                    SetStringFeld("vgr" & CStr(iGroesse), "")
                Case Is < 0
                    If bMinusErlaubt = "J" Then
                        ' wir schreiben nur das Minus-Zeichen, falls es gewünscht ist
                        SetStringFeld("vgr" & CStr(iGroesse), CStr(iNeueMenge).PadLeft(iLen))
                    Else
                        SetStringFeld("vgr" & CStr(iGroesse), "")
                    End If
                Case Is > 0
                    SetStringFeld("vgr" & CStr(iGroesse), CStr(iNeueMenge).PadLeft(iLen))
            End Select
        End If
    End Sub

    Public ReadOnly Property FeldVerkaufMonat() As Int32
        Get
            ' Reads the same ver_mon field as FeldVerMon, but read-only.
            FeldVerkaufMonat = GetIntFeld("ver_mon")
        End Get
    End Property
    Property FeldMEing() As Int32
        Get
            FeldMEing = GetIntFeld("meing")
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("meing", Value)
        End Set
    End Property
    Property FeldSEing() As Int32
        Get
            FeldSEing = GetIntFeld("seing")
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("seing", Value)
        End Set
    End Property
    Property FeldJEing() As Int32
        Get
            FeldJEing = GetIntFeld("jeing")
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("jeing", Value)
        End Set
    End Property
    Property FeldMonAnfang() As Int32
        Get
            FeldMonAnfang = GetIntFeld("monanfang")
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("monanfang", Value)
        End Set
    End Property
    Property FeldAltMonAnfang() As Int32
        Get
            FeldAltMonAnfang = GetIntFeld("alt_monanf")
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("alt_monanf", Value)
        End Set
    End Property
    Property FeldSEingEK() As Double
        Get
            FeldSEingEK = GetDoubleFeld("sein_ek")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("sein_ek", Value)
        End Set
    End Property
    Property FeldJEingEK() As Double
        Get
            FeldJEingEK = GetDoubleFeld("jein_ek")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("jein_ek", Value)
        End Set
    End Property
    Property FeldMEingEK() As Double
        Get
            FeldMEingEK = GetDoubleFeld("mein_ek")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mein_ek", Value)
        End Set
    End Property
    Property FeldSEingVK() As Double
        Get
            FeldSEingVK = GetDoubleFeld("sein_vk")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("sein_vk", Value)
        End Set
    End Property
    Property FeldJEingVK() As Double
        Get
            FeldJEingVK = GetDoubleFeld("jein_vk")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("jein_vk", Value)
        End Set
    End Property
    Property FeldMEingVK() As Double
        Get
            FeldMEingVK = GetDoubleFeld("mein_vk")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mein_vk", Value)
        End Set
    End Property
    Property FeldAnzMonate() As Int32
        Get
            FeldAnzMonate = GetIntFeld("anz_monate")
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("anz_monate", Value)
        End Set
    End Property
    Property FeldDurchLag() As Double
        Get
            FeldDurchLag = GetDoubleFeld("durch_lag")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("durch_lag", Value)
        End Set
    End Property
    Property FeldAltLag() As Double
        Get
            FeldAltLag = GetDoubleFeld("alt_lag")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("alt_lag", Value)
        End Set
    End Property
End Class
End Namespace
