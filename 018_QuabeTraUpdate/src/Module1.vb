Imports globale_Funktionen
Imports globale_HIS_Funktionen
Imports System.IO

Module Module1

#Region "Globale Variablendeklarationen"
    Public CodeBaseHandle As Integer
    ''' <summary>
    ''' Table names and ".DBF" are appended directly, so both transfer paths must end with a
    ''' backslash.
    ''' </summary>
    Public cgPfadAenderungsUebertragung As String = "\filueb\"
    Public cgPfadKomplettUebertragung As String = "\filges\"
    Public lAutoStart As Boolean = True
    Public lgVersionV5 As Boolean = False
    Public cgDateiPfad As String
    Public cgHISMemoPfad As String
    Public cgCommandLineArgs As String()
    Public fiLock As FileInfo
#End Region

End Module
