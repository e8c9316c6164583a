
' Runs a database update tool as a form. Once the form is shown with autostart on, it prepares a
' dated log file, loads a few system values into lookup lists and picks one update, check or
' migration routine from the first command-line argument, or runs the full update when there is no
' argument. Each routine is given the log path and, in most cases, the log text box and the
' progress bar, so output from different routines lands in the same file and window. After the
' chosen routine returns, the start button becomes an "Ende" button that closes the form, and the
' timer is switched on. Without autostart, each click on the button starts the full update
' instead.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Variablen für die Laufzeit
    Dim lGeladen As Boolean = False
    Dim nTimerZaehler As Integer = 10
    ''' <summary>
    ''' The three value lists stay Nothing until the autostart path in the Shown handler creates
    ''' them, so they exist only on that path.
    ''' </summary>
    Dim slistVarStr As SortedList(Of String, String)
    Dim slistVarInt As SortedList(Of String, Integer)
    Dim slistVarDbl As SortedList(Of String, Double)
    Dim slistUpdateFelderHIS As New SortedList(Of String, List(Of String))

    Dim m_bDBUpdateFeldlaenge_Reindex As Boolean = True 'Optional kann die Indexierung aller HIS-Datenbank-Dateien nach Änderungen der Feldlänge ignoriert werden
    Dim m_slistVerkuerzenMinLen As New SortedList(Of String, SortedList(Of String, Int16))

    'Für die Protokollierung
    Dim m_strProtokolldatei As String = "QuabeTraUpdateProtokoll.txt"
    Dim m_bDorraTor As Boolean = False

    'Parameter
    Const m_strParameter_HISGR4 As String = "/HISGR4"
    ''' <summary>
    ''' The four group switches share one dispatch case. There they redirect logging to a file of
    ''' their own before the shared group update runs.
    ''' </summary>
    Const m_strParameter_HISGR5 As String = "/HISGR5"
    Const m_strParameter_HISGR40 As String = "/HISGR40"
    Const m_strParameter_HISGR19 As String = "/HISGR19"

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents BStart As System.Windows.Forms.Button
    Friend WithEvents TBProtokoll As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblLetzterSatz As System.Windows.Forms.Label
    Friend WithEvents lblErsterSatz As System.Windows.Forms.Label
    Friend WithEvents lblSatzNr As System.Windows.Forms.Label
    Friend WithEvents lblAktion As System.Windows.Forms.Label
    Friend WithEvents lblDatenbank As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Timer1 As System.Windows.Forms.Timer

    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub
#Region "Form-Ereignisse"

    Private Sub frmMain_Activated(sender As Object, e As System.EventArgs) Handles Me.Shown
        ' The handler is wired to Shown, and lGeladen makes its body run once per form. Nothing
        ' happens here unless autostart is on, and the button stays disabled until the chosen
        ' routine has returned.
        If Not (lGeladen) And lAutoStart Then
            Me.BStart.Enabled = False
            lGeladen = True

            ' Both folders are created first because the old log files are moved into them and the
            ' new log path points there.
            If Not System.IO.Directory.Exists("Debug") Then System.IO.Directory.CreateDirectory("Debug")
            If Not System.IO.Directory.Exists("Debug\QuabeTraUpdate") Then System.IO.Directory.CreateDirectory("Debug\QuabeTraUpdate")
            ' Log files with either file name in the program folder are moved into the debug
            ' folder. A move that fails is silently skipped, for example when the target file
            ' already exists, and the file then stays where it is.
            For Each strProtokolldatei As String In System.IO.Directory.GetFiles(Application.StartupPath, "QuabeTraUpdateProtkoll.txt")
                Try
                    System.IO.File.Move(strProtokolldatei, "Debug\QuabeTraUpdate\" & System.IO.Path.GetFileName(strProtokolldatei))
                Catch ex As Exception

                End Try

            Next
            For Each strProtokolldatei As String In System.IO.Directory.GetFiles(Application.StartupPath, "QuabeTraUpdateProtokoll.txt")
                Try
                    System.IO.File.Move(strProtokolldatei, "Debug\QuabeTraUpdate\" & System.IO.Path.GetFileName(strProtokolldatei))
                Catch ex As Exception

                End Try

            Next

            'Wird auch für Sonderfunktionen verwendet
            m_strProtokolldatei = "Debug\QuabeTraUpdate\QuabeTraUpdateProtokoll_" & Date.Now.ToString("yyyyMMdd") & ".txt"

            m_bDorraTor = TaldeVik.DBMem.GetMemBool("SYSTEM.MEM", "P_EORCHETR")

            slistVarStr = New SortedList(Of String, String)
            slistVarStr.Add("syswaehr", TaldeVik.DBMem.GetMemStr("system.mem", "P_WAEHR"))
            slistVarInt = New SortedList(Of String, Integer)
            slistVarDbl = New SortedList(Of String, Double)
            Dim defaultMehrwerstsatz As Double = 19
            ' If the stored rate cannot be read, the default of 19 is set again, so a failed read
            ' never leaves "ust1proz" with whatever value the read left behind.
            If Not TaldeVik.DBMem.GetMemDouble("KALK.MEM", "K_SVER", defaultMehrwerstsatz) Then
                defaultMehrwerstsatz = 19
            End If
            slistVarDbl.Add("ust1proz", defaultMehrwerstsatz)
            ' Only the first argument is looked at, and it is upper-cased, so "/ua_update" and
            ' "/UA_UPDATE" pick the same case. Any further arguments are ignored here.
            If Not cgCommandLineArgs Is Nothing AndAlso cgCommandLineArgs.Count > 0 Then

                ' A line of 80 "#" marks the start of each run in the log that is shared across
                ' the day.
                SchreibeProtokoll(New String("#"c, 80), False)
                SchreibeProtokoll("Start mit Parameter " & cgCommandLineArgs(0), False)
                Select Case cgCommandLineArgs(0).ToUpper
                    Case "/HIS_UPDATE"
                        UpdateDurchfuehren(False)
                    Case "/UA_UPDATE"
                        Me.Text = "HIS::Umsatzanalyse Datenbankupdate"
                        NeueFelderAusDatenbank(False, True, "DBUPDATE")

                        ' Indexes are checked after the new fields are added, so the check runs
                        ' against the changed tables.
                        IndexdateienPruefen(False, True, False, Nothing, False)

                    Case "/UA_INDEXCHECK"
                        Me.Text = "HIS::Umsatzanalyse Index-Prüfung"
                        IndexdateienPruefen(False, True, False, Nothing, False)

                    Case "/HISINVAUF_BITS"
                        ' The order matters: the empty "TEMPDBUP" set is created first, then
                        ' filled with the field definitions, and only then are those fields
                        ' applied. The two later calls both refer to it by name.
                        erzeugeLeereDBUPDATE("TEMPDBUP")
                        Felder_HISInvAuf_BITS("TEMPDBUP")
                        NeueFelderAusDatenbank(True, False, "TEMPDBUP")

                    Case m_strParameter_HISGR4, m_strParameter_HISGR5, m_strParameter_HISGR40, m_strParameter_HISGR19
                        ' Example: "/HISGR40" gives
                        ' "Debug\QuabeTraUpdate\QuabeTraUpdateProtokoll_HISGR40_yyyyMMdd.txt". The
                        ' header and first start line still go to the daily log. The start line is
                        ' written again after the switch so the new file begins with it too.
                        Dim strProtolldatei As String = "Debug\QuabeTraUpdate\QuabeTraUpdateProtokoll_" & cgCommandLineArgs(0).ToUpper.Replace("/", "") & "_" & Date.Now.ToString("yyyyMMdd") & ".txt"
                        SchreibeProtokoll("Protokoll in Datei " & strProtolldatei, False)
                        m_strProtokolldatei = strProtolldatei
                        SchreibeProtokoll("Start mit Parameter " & cgCommandLineArgs(0), False)
                        ' The upper-cased switch is passed on so that the routine receives exactly
                        ' one of the four constant values.
                        Update_HISGR4_HISGR5_HISGR40_HISGR19_HISPERS6(cgCommandLineArgs(0).ToUpper)
                    Case "/CHECKDOPPELTEFELDER"
                        checkDoppelteFelder()

                    Case "/HIS2MANDANT"
                        HisUpdateNet.HIS2Mandant.Komplettlauf(TBProtokoll, m_strProtokolldatei, ProgressBar1)

                    Case "/HIS2MANDANT_USERVERZEICHNIS"
                        HisUpdateNet.HIS2Mandant.korrigiere_UserVerzeichnis(TBProtokoll, m_strProtokolldatei, ProgressBar1)

                    Case "/HIS2MANDANT_ARTBEST_AUFNR_INT"
                        HisUpdateNet.HIS2Mandant.erzeuge_ARTBEST_AUFNR_INT(False, TBProtokoll, m_strProtokolldatei, ProgressBar1)

                    Case "/HIS2MANDANT_ART_EING_REF_ID"
                        HisUpdateNet.HIS2Mandant.erzeuge_ART_EING_REF_ID(False, TBProtokoll, m_strProtokolldatei, ProgressBar1)

                    Case "/HIS2MANDANT_VERKAUF_ID"
                        HisUpdateNet.HIS2Mandant.erzeuge_VERKAUF_ID(TBProtokoll, m_strProtokolldatei, ProgressBar1)

                    Case "/HIS2MANDANT_RCKNAHME_ID"
                        HisUpdateNet.HIS2Mandant.erzeuge_RCKNAHME_ID(TBProtokoll, m_strProtokolldatei, ProgressBar1)

                    Case "/HIS2MANDANT_VERKFEHL_ID"
                        HisUpdateNet.HIS2Mandant.erzeuge_VERKFEHL_ID(TBProtokoll, m_strProtokolldatei, ProgressBar1)

                    Case "/HIS2MANDANT_MANDANT_MANDMWST"
                        HisUpdateNet.HIS2Mandant.erzeuge_MANDANT(TBProtokoll, m_strProtokolldatei)

                    Case "/HIS2MANDANT_MANPRGR"
                        HisUpdateNet.HIS2Mandant.erzeuge_MANPRGR(TBProtokoll, m_strProtokolldatei, ProgressBar1)

                    Case "/HIS2MANDANT_WAEHRTAB"
                        HisUpdateNet.HIS2Mandant.erzeuge_WAEHRTAB(TBProtokoll, m_strProtokolldatei, ProgressBar1)

                    Case "/HIS2MANDANT_LANGUAGE_SPRACHE"
                        HisUpdateNet.HIS2Mandant.setze_LANGUAGE_SPRACHE(TBProtokoll, m_strProtokolldatei, ProgressBar1)

                    Case "/HIS2MANDANT_VERKAUF_MWST"
                        HisUpdateNet.HIS2Mandant.setze_VERKAUF_MWST(TBProtokoll, m_strProtokolldatei, ProgressBar1)

                    Case "/HIS2MANDANT_RCKNAHME_MWST"
                        HisUpdateNet.HIS2Mandant.setze_RCKNAHME_MWST(TBProtokoll, m_strProtokolldatei, ProgressBar1)

                    Case "/HIS2MANDANT_PERSPROV"
                        HisUpdateNet.HIS2Mandant.erzeuge_PERSPROV(TBProtokoll, m_strProtokolldatei, ProgressBar1)

                    Case "/HIS2MANDANT_GUTSCHN_WAEHRUNG"
                        HisUpdateNet.HIS2Mandant.setze_GUTSCHN_WAEHRUNG(TBProtokoll, m_strProtokolldatei, ProgressBar1)

                    Case "/HIS2MANDANT_VSK_BEST_WAEHRUNG"
                        HisUpdateNet.HIS2Mandant.setze_VSK_BEST_WAEHRUNG(TBProtokoll, m_strProtokolldatei, ProgressBar1)

                    Case "/HIS2MANDANT_EAS2FARB_FARBE"
                        HisUpdateNet.HIS2Mandant.setze_EAS2FARB_FARBE(TBProtokoll, m_strProtokolldatei, ProgressBar1)

                    Case "/CHECKFLEN"
                        ' The first call, with False as its first argument, only yields the number
                        ' of fields that need changes. The same call with True is made only after
                        ' the user answers Yes. A result of zero shows a notice, and nothing is
                        ' changed.
                        Dim iAnzahl As Integer = pruefeFeldlaengen(False, True, True, "DBUPFLEN")
                        If iAnzahl > 0 Then
                            If MessageBox.Show("Es müssen " & iAnzahl & " Felder angepasst werden. Sollen diese Änderungen jetzt durchgeführt werden?", "ACHTUNG", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                pruefeFeldlaengen(True, True, True, "DBUPFLEN")
                            End If
                        Else
                            MessageBox.Show("Es müssen keine Felder angepasst werden.")
                        End If
                    Case "/CYDETEC_KUND_PERS"
                        HisUpdateNet.Sonderfunktionen.Salamander_KundenNr_PersNr(TBProtokoll, m_strProtokolldatei, ProgressBar1)

                    Case "/SETZE_FILIALTYP"
                        ' Each case that needs it builds its own update object from the same log
                        ' box, log path and progress bar, so its output joins the run's log.
                        Dim oDBU As New HisUpdateNet.DBUpdateClass(TBProtokoll, m_strProtokolldatei, ProgressBar1)
                        lblAktion.Text = "Setze Eigenschaft ""Onlinefiliale"" in Filialen"
                        ' The CSV sits next to the current log. For example,
                        ' "QuabeTraUpdateProtokoll_yyyyMMdd.txt" becomes
                        ' "QuabeTraUpdateProtokoll_yyyyMMdd_FilialtypOnlineStationaer.csv". The
                        ' empty first argument differs from the test case, which passes a customer
                        ' folder name.
                        oDBU.setzeFilialtypOnlineStationaer("", m_strProtokolldatei.Replace(".txt", "_FilialtypOnlineStationaer.csv"))

                    Case "/TEST_SETZE_FILIALTYP"
                        Dim oDBU As New HisUpdateNet.DBUpdateClass(TBProtokoll, m_strProtokolldatei, ProgressBar1)
                        With oDBU
                            ' For each top-level customer folder, every .DBF file in its DATEIEN
                            ' subfolder is copied over the files in the fixed target folder,
                            ' overwriting them, and then the branch type is set under that
                            ' folder's name. Any exception is logged and the loop goes on with the
                            ' next customer.
                            For Each strKunde As String In IO.Directory.EnumerateDirectories("D:\KUNDEN\SELRIRA", "*", IO.SearchOption.TopDirectoryOnly)
                                Try
                                    For Each strDatei As String In IO.Directory.GetFiles(IO.Path.Combine(strKunde, "DATEIEN"), "*.DBF")
                                        IO.File.Copy(strDatei, IO.Path.Combine("S:\DATEIEN", IO.Path.GetFileName(strDatei)), True)
                                    Next
                                    .setzeFilialtypOnlineStationaer(IO.Path.GetFileName(strKunde), m_strProtokolldatei.Replace(".txt", "_FilialtypOnlineStationaer.csv"))

                                Catch ex As Exception
                                    SchreibeProtokoll(ex.ToString, True)
                                End Try

                            Next
                        End With
                    Case "/SETZE_FIL_LETZT_UMSDAT"
                        Dim oDBU As New HisUpdateNet.DBUpdateClass(TBProtokoll, m_strProtokolldatei, ProgressBar1)
                        lblAktion.Text = "Setze letztes Verkaufs-/Rücknahmedatum in Filialen"
                        oDBU.setzeLetztesVerkaufsdatumRuecknahmedatum(True)
                    Case Else
                        ' An unknown switch only shows a message. The button and timer are still
                        ' switched over below.
                        MessageBox.Show("Ungültiger Aufrufparameter: " & cgCommandLineArgs(0))
                End Select
            Else
                SchreibeProtokoll(New String("#"c, 80), False)
                SchreibeProtokoll("Start ohne Parameter", False)
                UpdateDurchfuehren(True)
            End If
            ' The button is re-enabled and relabelled only after the synchronous call above
            ' returns, so a click on it while an autostarted routine is running is impossible.
            Me.BStart.Enabled = True
            Me.BStart.Text = "Ende"
            Me.Timer1.Enabled = True
        End If
    End Sub
#End Region

#Region "Start"

    ''' <summary>
    ''' With autostart the button is "Ende" by the time it can be clicked, so it closes the form.
    ''' Otherwise every click starts the full interactive update again.
    ''' </summary>
    Private Sub BStart_Click(sender As Object, e As EventArgs) Handles BStart.Click
        If Not lAutoStart Then
            UpdateDurchfuehren(True)
        Else
            Me.Close()
        End If
    End Sub
#End Region

End Class
