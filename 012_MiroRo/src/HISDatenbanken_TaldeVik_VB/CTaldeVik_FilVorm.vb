Imports System
Imports System.Threading
Imports TaldeVik

Namespace HISDatenbanken_TaldeVik_VB

    ''' <summary>
    ''' Branch reservations in "fil_vorm". Quantities are kept per size in the fields begr1, begr2
    ''' and so on, for an article, a source branch, a year, a month and a period.
    ''' </summary>
    Public Class CTaldeVik_FilVorm
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            MyBase.New("fil_vorm", "fil_vorm")
            ' Initialisierung der Struktur
        End Sub

        ''' <summary>
        ''' Number of begr size fields. It is 0 until OeffneDatei runs, so the size loops below do
        ''' nothing on an instance that was opened any other way.
        ''' </summary>
        Dim m_iMaxGr As Int16

        ''' <summary>
        ''' Liest die Dateistruktur der Datenbank ein und legt sie in der Dateistruktur ab
        ''' </summary>
        ''' <param name="bOpenMode">Legt fest ob nach dem Öffnen ein Index gewählt wird oder nach der Satznummer gegangen wird.</param>
        ''' <param name="strDateiPfad">Definiert Pfad wo die Datei liegt</param>
        ''' <param name="bExclusive">True dann Öffnen ohne Rücksicht auf ein Flag, False Auswertung Globales FLag für Lock</param>
        ''' <param name="strIndexName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function OeffneDatei(Optional bOpenMode As Boolean = False, Optional strDateiPfad As String = "", Optional bExclusive As Boolean = False, Optional strIndexName As String = "", Optional bNurLesen As Boolean = False) As Integer
            OeffneDatei = MyBase.OeffneDatei(bOpenMode, strDateiPfad, bExclusive, strIndexName, bNurLesen)
            ' Set only after the base class has opened the file. This is the only place m_iMaxGr
            ' is assigned.
            m_iMaxGr = getMaxGr("begr")

        End Function

        ''' <summary>
        ''' Sucht die Vormerkung nach der internen Auftragsnummer
        ''' </summary>
        ''' <param name="strInterneAuftragsNr">
        ''' Strininterne Auftragsnummer die gesucht werden soll
        ''' </param>
        ''' <returns>
        ''' True wenn Eintrag unter der internen Auftragsnummer gefunden wurde
        ''' </returns>
        ''' <remarks></remarks>
        Public Function SucheInterneAuftragsNr(strInterneAuftragsNr As String) As Boolean
            SetzeIndex("fil_void")
            ' Only __r4success counts as found. Every other result code returns False.
            Return (HISSeek(strInterneAuftragsNr) = TaldeVik.DBCode.__r4success)
        End Function

        ''' <summary>
        ''' Sucht das Filialvormerkung nach der Verschiebenummer
        ''' </summary>
        ''' <param name="strIArtNr">
        ''' InterneArtikelnummer
        ''' </param>
        ''' <param name="strVonFiliale">
        ''' VonFiliale
        ''' </param>
        ''' <param name="strJahr">
        ''' Jahr
        ''' </param>
        ''' <param name="strMonat">
        ''' Monat
        ''' </param>
        ''' <param name="strDekade">
        ''' Dekade
        ''' </param>
        ''' <param name="strFiliale">
        ''' Filiale
        ''' </param>
        ''' <returns>
        ''' True wenn Filialevormerkung nach der Verschiebenummer gefunden wurde
        ''' </returns>
        ''' <remarks></remarks>
        Public Function SucheIartNrTermin(strIArtNr As String, strVonFiliale As String, strJahr As String, strMonat As String, strDekade As String, Optional strFiliale As String = "") As Boolean
            ' The parts are joined with no padding, so each one must already have its stored
            ' width. No index is selected here, so the caller must have set the index matching
            ' this key layout. When strFiliale is omitted, the key ends after the period.
            Return (HISSeek(strIArtNr & strVonFiliale & strJahr & strMonat & strDekade & strFiliale) = TaldeVik.DBCode.__r4success)
        End Function

        ''' <summary>
        ''' Arrays are used from index 1 to m_iMaxGr, and element 0 is not touched. The caller's
        ''' array needs an upper bound of at least m_iMaxGr. This method overwrites the values,
        ''' whereas AddiereDispo adds to them.
        ''' </summary>
        Public Sub LadeDispo(ByRef viDispo() As Integer)
            For iIndex As Short = 1 To m_iMaxGr
                viDispo(iIndex) = GetIntFeld("begr" & iIndex)
            Next
        End Sub

        Public Sub AddiereDispo(ByRef viDispo() As Integer)
            For iIndex As Short = 1 To m_iMaxGr
                viDispo(iIndex) += GetIntFeld("begr" & iIndex)
            Next
        End Sub

        ''' <summary>
        ''' SumBestell
        ''' </summary>
        ''' <returns>Liefert die Summe der Bestellungen für den aktuellen Kopfsatz zurück.
        ''' </returns>
        Public Function SumBestell() As Integer
            ' Starts at 0. Me(iI) goes through FeldBEGR, which returns 0 for sizes above ngMaxGr.
            Dim ReturnValue As Integer

            For iI As Short = 1 To m_iMaxGr
                ReturnValue = ReturnValue + Me(iI)
            Next

            SumBestell = ReturnValue
        End Function

        ''' <summary>Sucht die Verschiebenummer</summary>
        ''' <param name="strIArtNr">String - Verschiebenummer</param>
        ''' <returns>Gibt TRUE zurück, wenn Filial Vormerkdatei nach Verschiebenummer gefunden wurde, False wenn nicht.</returns>
        Public Function SucheIArtNr(strIArtNr As String) As Boolean
            ' Uses whichever index is currently selected.
            Return (HISSeek(strIArtNr) = TaldeVik.DBCode.__r4success)
        End Function

#Region "Importfeldeigenschaften"

        Public Property FeldAuftragsNrIntern As String
            Get
                Return GetStringFeld("auf_nrint").Trim()
            End Get
            Set(value As String)
                SetStringFeld("auf_nrint", value)
            End Set
        End Property

        ''' <summary>
        ''' The bound is the global ngMaxGr, not m_iMaxGr. Reads above it return 0.
        ''' </summary>
        Default Public Property FeldBEGR(iGroesse As Short) As Integer
            Get
                If iGroesse <= globaleVariablen.ngMaxGr Then
                    Return GetIntFeld("begr" & iGroesse)
                Else
                    Return 0
                End If
            End Get
            Set(value As Integer)
                SetIntFeld("begr" & iGroesse, value)
            End Set
        End Property

        ''' <summary>
        ''' Returns the stored text as read, and an empty string above ngMaxGr.
        ''' </summary>
        Public ReadOnly Property FeldBEGRStr(iGroesse As Short) As String
            Get
                If iGroesse <= globaleVariablen.ngMaxGr Then
                    Return GetStringFeld("begr" & iGroesse)
                Else
                    Return ""
                End If
            End Get
        End Property

        Public Property FeldIArtNr As String
            Get
                Return GetStringFeld("iartnr")
            End Get
            Set(value As String)
                SetStringFeld("iartnr", value)
            End Set
        End Property

        Public Property FeldFuerFiliale As String
            Get
                Return GetStringFeld("filiale")
            End Get
            Set(value As String)
                SetStringFeld("filiale", value)
            End Set
        End Property

        Public Property FeldJahr As String
            Get
                Return GetStringFeld("jahr")
            End Get
            Set(value As String)
                SetStringFeld("jahr", value)
            End Set
        End Property

        Public Property FeldMonat As String
            Get
                Return GetStringFeld("monat")
            End Get
            Set(value As String)
                SetStringFeld("monat", value)
            End Set
        End Property

        Public Property FeldDekade As String
            Get
                Return GetStringFeld("dekade")
            End Get
            Set(value As String)
                SetStringFeld("dekade", value)
            End Set
        End Property

        ''' <summary>
        ''' "1", "2" and "3" are returned unchanged. Any other period code is a letter converted to
        ''' a two-digit day: Asc minus 64, so "C" gives "03" and "J" gives "10". An empty value
        ''' raises an error in Asc.
        ''' </summary>
        Public ReadOnly Property FeldDekadeUmgewandelt() As String
            Get
                Select Case GetStringFeld("dekade")
                    Case "1", "2", "3"
                        Return GetStringFeld("dekade")
                    Case Else
                        Return StrZero(Asc(GetStringFeld("dekade")) - 64, 2)
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Liefert den Start des angeforderten Monats als Decade im Eigenschaftsfeld
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FeldDispoTerminStart() As Date
            Get
                ' Periods 1, 2 and 3 start on days 1, 11 and 21. A letter code stands for a single
                ' day, e.g. "E" gives day 5. Year and month are stored as text and converted for
                ' the Date constructor, so non-numeric values raise an error.
                Select Case GetStringFeld("dekade")
                    Case "1"
                        Return New Date(GetStringFeld("jahr"), GetStringFeld("monat"), 1)
                    Case "2"
                        Return New Date(GetStringFeld("jahr"), GetStringFeld("monat"), 11)
                    Case "3"
                        Return New Date(GetStringFeld("jahr"), GetStringFeld("monat"), 21)
                    Case Else
                        Return New Date(GetStringFeld("jahr"), GetStringFeld("monat"), Asc(GetStringFeld("dekade")) - 64)
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Liefert das Ende der Dekade im Eigenschaftsfeld, wenn diese als Monat geschrieben ist, dann wird das Datum zurückgegeben.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FeldDispoTerminEnde() As Date
            Get
                ' Periods 1 and 2 end on days 10 and 20. Period 3 ends on the last day of the
                ' month, found as the first of the next month minus one day, e.g. month 4 gives
                ' day 30. A letter code gives the same day as FeldDispoTerminStart.
                Select Case GetStringFeld("dekade")
                    Case "1"
                        Return New Date(GetStringFeld("jahr"), GetStringFeld("monat"), 10)
                    Case "2"
                        Return New Date(GetStringFeld("jahr"), GetStringFeld("monat"), 20)
                    Case "3"
                        Dim dtHelp As Date = New Date(GetStringFeld("jahr"), GetStringFeld("monat"), 1)
                        dtHelp = dtHelp.AddMonths(1)
                        Return dtHelp.AddDays(-1)
                    Case Else
                        Return New Date(GetStringFeld("jahr"), GetStringFeld("monat"), Asc(GetStringFeld("dekade")) - 64)
                End Select
            End Get
        End Property

        Public Property FeldVonFiliale As String
            Get
                Return GetStringFeld("vor_fil")
            End Get
            Set(value As String)
                SetStringFeld("vor_fil", value)
            End Set
        End Property

        ''' <summary>
        ''' Adds to the quantity of one size while keeping the field's text width. A resulting 0 is
        ''' stored as an empty string, so sizes with no quantity read back blank.
        ''' </summary>
        Public Sub FeldBEGRAdd(iGroesse As Short, iMenge As Integer)
            If iGroesse <= globaleVariablen.ngMaxGr Then
                Dim iLen As Integer
                Dim iNewMenge As Integer

                ' The width is taken from the current text before it is overwritten. For example,
                ' with a width of 4, "   3" plus 2 becomes "   5".
                iLen = GetStringFeld("begr" & iGroesse).Length()
                iNewMenge = Me.FeldBEGR(iGroesse) + iMenge

                If iNewMenge = 0 Then
                    SetStringFeld("begr" & iGroesse, "")
                Else
                    ' PadLeft never shortens, so a sum with more digits than the width is passed
                    ' on at full length.
                    SetStringFeld("begr" & iGroesse, CStr(iNewMenge).PadLeft(iLen))
                End If

            End If
        End Sub
#End Region

    End Class
End Namespace
