' HisUpdateNet: the update library the update steps and special switches of frmMain call. Only the
' names and arguments of its members are known from frmMain; what each step does to the tables is not
' shown anywhere, so every step throws NotImplementedException and the caller's own error path
' (the Catch in UpdateDurchfuehren, or the failing switch) reports it.

Namespace Global.HisUpdateNet

    ''' <summary>
    ''' Unlike the two classes below, this one must be instantiated before its steps are called, and
    ''' its constructor takes the same TextBox, file name and ProgressBar arguments that the Shared
    ''' steps of HIS2Mandant take on every call.
    ''' </summary>
    Public Class DBUpdateClass
        Public Sub New(ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
        End Sub

        Public Sub DoUpdate2()
            Throw New NotImplementedException("DBUpdateClass.DoUpdate2")
        End Sub

        Public Sub setzeFilialtypOnlineStationaer(ByVal strKunde As String, ByVal strCsvDatei As String)
            Throw New NotImplementedException("DBUpdateClass.setzeFilialtypOnlineStationaer")
        End Sub

        Public Sub setzeLetztesVerkaufsdatumRuecknahmedatum(ByVal bAlle As Boolean)
            Throw New NotImplementedException("DBUpdateClass.setzeLetztesVerkaufsdatumRuecknahmedatum")
        End Sub

        Public Sub amazonUpdateBrowseNodeIDs()
            Throw New NotImplementedException("DBUpdateClass.amazonUpdateBrowseNodeIDs")
        End Sub

        Public Sub erzeugeGutscheinHistorie()
            Throw New NotImplementedException("DBUpdateClass.erzeugeGutscheinHistorie")
        End Sub
    End Class

    ''' <summary>
    ''' Declared NotInheritable with only Shared members, so each step is called on the class itself
    ''' without creating an instance.
    ''' </summary>
    Public NotInheritable Class HIS2Mandant
        Public Shared Sub Komplettlauf(ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
            Throw New NotImplementedException("HIS2Mandant.Komplettlauf")
        End Sub
        Public Shared Sub korrigiere_UserVerzeichnis(ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
            Throw New NotImplementedException("HIS2Mandant.korrigiere_UserVerzeichnis")
        End Sub
        Public Shared Sub erzeuge_ARTBEST_AUFNR_INT(ByVal bFlag As Boolean, ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
            Throw New NotImplementedException("HIS2Mandant.erzeuge_ARTBEST_AUFNR_INT")
        End Sub
        Public Shared Sub erzeuge_ART_EING_REF_ID(ByVal bFlag As Boolean, ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
            Throw New NotImplementedException("HIS2Mandant.erzeuge_ART_EING_REF_ID")
        End Sub
        Public Shared Sub erzeuge_VERKAUF_ID(ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
            Throw New NotImplementedException("HIS2Mandant.erzeuge_VERKAUF_ID")
        End Sub
        Public Shared Sub erzeuge_RCKNAHME_ID(ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
            Throw New NotImplementedException("HIS2Mandant.erzeuge_RCKNAHME_ID")
        End Sub
        Public Shared Sub erzeuge_VERKFEHL_ID(ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
            Throw New NotImplementedException("HIS2Mandant.erzeuge_VERKFEHL_ID")
        End Sub
        ''' <summary>
        ''' This is the only step in this class whose signature has no ProgressBar parameter; every
        ''' other step takes the TextBox, file name and ProgressBar triple.
        ''' </summary>
        Public Shared Sub erzeuge_MANDANT(ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String)
            Throw New NotImplementedException("HIS2Mandant.erzeuge_MANDANT")
        End Sub
        Public Shared Sub erzeuge_MANPRGR(ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
            Throw New NotImplementedException("HIS2Mandant.erzeuge_MANPRGR")
        End Sub
        Public Shared Sub erzeuge_WAEHRTAB(ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
            Throw New NotImplementedException("HIS2Mandant.erzeuge_WAEHRTAB")
        End Sub
        Public Shared Sub setze_LANGUAGE_SPRACHE(ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
            Throw New NotImplementedException("HIS2Mandant.setze_LANGUAGE_SPRACHE")
        End Sub
        Public Shared Sub setze_VERKAUF_MWST(ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
            Throw New NotImplementedException("HIS2Mandant.setze_VERKAUF_MWST")
        End Sub
        Public Shared Sub setze_RCKNAHME_MWST(ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
            Throw New NotImplementedException("HIS2Mandant.setze_RCKNAHME_MWST")
        End Sub
        Public Shared Sub erzeuge_PERSPROV(ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
            Throw New NotImplementedException("HIS2Mandant.erzeuge_PERSPROV")
        End Sub
        Public Shared Sub setze_GUTSCHN_WAEHRUNG(ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
            Throw New NotImplementedException("HIS2Mandant.setze_GUTSCHN_WAEHRUNG")
        End Sub
        Public Shared Sub setze_VSK_BEST_WAEHRUNG(ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
            Throw New NotImplementedException("HIS2Mandant.setze_VSK_BEST_WAEHRUNG")
        End Sub
        Public Shared Sub setze_EAS2FARB_FARBE(ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
            Throw New NotImplementedException("HIS2Mandant.setze_EAS2FARB_FARBE")
        End Sub
    End Class

    ''' <summary>
    ''' Follows the same pattern as HIS2Mandant: NotInheritable, with one Shared step that takes the
    ''' TextBox, file name and ProgressBar triple.
    ''' </summary>
    Public NotInheritable Class Sonderfunktionen
        Public Shared Sub Salamander_KundenNr_PersNr(ByVal txtProtokoll As TextBox, ByVal strProtokolldatei As String, ByVal progressBar As ProgressBar)
            Throw New NotImplementedException("Sonderfunktionen.Salamander_KundenNr_PersNr")
        End Sub
    End Class

End Namespace
