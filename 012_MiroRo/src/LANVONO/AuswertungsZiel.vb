Imports MiroRo.LANVONO
Namespace LANVONO
<CLSCompliant(False)>
Public Class AuswertungsZiel
    ''' <summary>
    ''' New targets start at -1, not 0, and are passed to SpeichereZiel with that value.
    ''' </summary>
    Public Property ZielID As Long = -1
    ''' <summary>
    ''' These defaults give a new target a PDF file export.
    ''' </summary>
    Public Property Format As ZielFormat = ZielFormat.PDF
    Public Property Typ As ZielTyp = ZielTyp.Datei

    Public Property Pfad As String ' drucker für format=druck, mail oder bibliothek, für übrige Verzeichnis oder Pfad
    Public Property DateiName As String
    Public Property Betreff As String ' nur für Mail
    Public Property Info As String ' nur für Mail
    Public Property Überschreiben As Boolean

    Public Shared Function HoleZiel(ByVal ZielID As Long) As AuswertungsZiel
        Dim SQL_ZielHolen As New SQL_AuswertungsZiele(BL_Module.HIS_SQL)
        Return SQL_ZielHolen.HoleZiel(ZielID)
    End Function

    Public Shared Function HoleAlleZieleVonPlan(ByVal PlanID As Long) As List(Of AuswertungsZiel)
        Dim SQL_ZieleVonPlanHolen As New SQL_AuswertungsZiele(BL_Module.HIS_SQL)
        Return SQL_ZieleVonPlanHolen.HoleAlleZieleVonPlan(PlanID)
    End Function

    Public Shared Sub LoescheZiel(ByVal ZielID As Long)
        Dim SQL_ZielLoeschen As New SQL_AuswertungsZiele(BL_Module.HIS_SQL)
        SQL_ZielLoeschen.LoescheZiel(ZielID)
    End Sub

    ''' <summary>
    ''' The target is stored under the given plan.
    ''' </summary>
    Public Shared Function SpeichereZiel(ByVal Ziel As AuswertungsZiel, ByVal PlanID As Long) As Long
        Dim SQL_ZielSpeichern As New SQL_AuswertungsZiele(BL_Module.HIS_SQL)
        Return SQL_ZielSpeichern.SpeichereZiel(Ziel, PlanID)
    End Function

    ''' <summary>
    ''' No member is 0, so an AuswertungsZiel always needs a set value. The property initializer
    ''' supplies it for new instances.
    ''' </summary>
    Public Enum ZielFormat
        Direktdruck = 1 ' Auswertung soll ohne Zwischenschritt gedruckt werden.
        PDF = 2 ' Auswertung wird als PDF exportiert.
        Excel = 3 ' Auswertung wird als Excel exportiert.
    End Enum

    ''' <summary>
    ''' Like ZielFormat, this starts at 1, and the meaning of Pfad depends on which type is chosen.
    ''' </summary>
    Public Enum ZielTyp
        Drucker = 1 ' Druck auf einem Drucker oder Virtuellem Drucker wie Nitro PDF
        Datei = 2 ' Export in eine Datei am Lokalen oder Netzwerklaufwerk sofern Rechte vorliegen.
        eMail = 3 ' Versand an eine bestimmt E-Mail Adresse
        eMailFilialen = 4 ' Spezielle Funktion, welche überprüft, ob die Auswertung als Standort gesplittet werden muss und der Filiale als versand an den Standort versetzt.
        Bibliothek = 5 ' Versand in die Bibliothek (Export oder Druckjob)
        DokumentenVersandFilialen = 6
    End Enum

End Class
End Namespace
