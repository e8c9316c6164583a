' Writes log text to up to three targets: an optional TextBox, a detail file (base name plus
' ".det") and a summary file (base name plus ".txt"). Write is the single output path, and
' WriteLine and WriteLine2 format text before calling it. Write filters messages by level against
' nLevel, which comes from HISDEBUGLEVEL or the DebugLevel property. Each file write opens,
' appends, flushes and closes its file, so no file handle stays open between calls.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Windows.Forms
Public Class CTxtProtokoll
    Dim fiDetail As FileInfo
    Dim swDetail As StreamWriter
    Dim fiGrob As FileInfo
    Dim swGrob As StreamWriter

    Dim lTxtBoxVorhanden As Boolean = False
    Dim txtBox As TextBox
    Dim cProtokollName As String
    Dim lProtokollSchreiben As Boolean = True
    'Default ist Ausführlich
    Dim nLevel As Short = 1
    ''' <summary>
    ''' When True, no .det FileInfo is created and Write skips the detail file.
    ''' </summary>
    Dim lProtokollOhneDetails As Boolean

    Public Sub New(ByVal cDateiName As String, ByVal ProtokollOhneDetails As Boolean)
        lProtokollOhneDetails = ProtokollOhneDetails
        ' Both suffixes are appended to the given name, so a base "log" yields log.det and
        ' log.txt.
        If Not ProtokollOhneDetails Then fiDetail = New FileInfo(cDateiName & ".det")
        fiGrob = New FileInfo(cDateiName & ".txt")
        If Environment.GetEnvironmentVariable("HISDEBUGLEVEL") <> "" Then
            Try
                nLevel = CShort(Environment.GetEnvironmentVariable("HISDEBUGLEVEL"))
            Catch
                ' Non-numeric text such as "x" makes CShort throw, so the level falls back to 4.
                nLevel = 4
            End Try
        Else
            'Default ist Ausführlich
            nLevel = 1
        End If
        cProtokollName = cDateiName
    End Sub

    ''' <summary>
    ''' Like the file-only constructor, but also shows each message that passes the level check in
    ''' txtLabel.
    ''' </summary>
    Public Sub New(ByVal cDateiName As String, ByVal txtLabel As Windows.Forms.TextBox, ByVal ProtokollOhneDetails As Boolean)
        lProtokollOhneDetails = ProtokollOhneDetails
        If Not ProtokollOhneDetails Then fiDetail = New FileInfo(cDateiName & ".det")
        fiGrob = New FileInfo(cDateiName & ".txt")
        txtBox = txtLabel
        lTxtBoxVorhanden = True
        If Environment.GetEnvironmentVariable("HISDEBUGLEVEL") <> "" Then
            Try
                nLevel = CShort(Environment.GetEnvironmentVariable("HISDEBUGLEVEL"))
            Catch
                nLevel = 4
            End Try
        Else
            'Default ist Ausführlich
            nLevel = 1
        End If

        cProtokollName = cDateiName
    End Sub


    ''' <summary>
    ''' Leaves the file and text box fields unset.
    ''' </summary>
    Public Sub New()
        lProtokollSchreiben = False
    End Sub


    Public Sub WriteLine(ByVal cTxt As String, Optional ByVal lNurDetail As Boolean = False, Optional ByVal AbLevel As Short = 1, Optional ByVal NurBildschirm As Boolean = False)
        ' Text that starts with a line break goes out without a timestamp or trailing line break.
        If Left(cTxt, 2) = vbCrLf Then
            Write(cTxt, lNurDetail, AbLevel, NurBildschirm)
            Exit Sub
        End If

        'Fehler14720: mehrfach zeilen pro Log die danach aussehen sollen wie mit Datum+Uhrzeit am Anfang
        ' aber immer nach der 20 Stelle los legen
        Write(Now.ToShortDateString & " " & Now.ToLongTimeString _
        & " " & cTxt.Replace(vbCrLf, vbCrLf & Space(20)) & vbCrLf, lNurDetail, AbLevel, NurBildschirm)

    End Sub
    Public Sub WriteLine2(ByVal cTxt As String, Optional ByVal lNurDetail As Boolean = False, Optional ByVal AbLevel As Short = 1, Optional ByVal NurBildschirm As Boolean = False)

        If Left(cTxt, 2) = vbCrLf Then
            Write(cTxt, lNurDetail, AbLevel, NurBildschirm)
            Exit Sub
        End If

        ' Blanks as wide as the current date and time string stand in for the stamp, so the text
        ' lines up under a preceding WriteLine entry.
        Write(Space(Len(Now.ToShortDateString & " " & Now.ToLongTimeString)) _
        & " " & cTxt.Replace(vbCrLf, vbCrLf & Space(20)) & vbCrLf, lNurDetail, AbLevel, NurBildschirm)

    End Sub

    Public Sub Write(ByVal cTxt As String, Optional ByVal lNurDetail As Boolean = False, Optional ByVal AbLevel As Short = 1, Optional ByVal NurBildschirm As Boolean = False)

        ' With nLevel 1 only AbLevel 1 passes, and an AbLevel 3 message needs nLevel 3 or higher.
        If AbLevel <= nLevel Then

            If lTxtBoxVorhanden Then

                With txtBox
                    ' The box is emptied once it exceeds 20000 characters, then the new text is
                    ' appended at the end through the selection.
                    If Len(.Text) > 20000 Then .Text = ""
                    .SelectionStart = Len(.Text)
                    .SelectedText = cTxt
                End With
                txtBox.Refresh()
                ' DoEvents lets the form repaint during long runs, so other event handlers may run
                ' before Write returns.
                System.Windows.Forms.Application.DoEvents()
            End If
            '	    Fehler15061: Protokoll ins CommonApplicationData Schreiben (Aufruf MeineApps.Protokoll.Detail)
            If Not NurBildschirm Then
                'Protokoll.Detail immer lNurDetail=true
                If Not lProtokollOhneDetails Then
                    ' Any I/O error is swallowed, so the message is simply missing from the detail
                    ' file.
                    Try
                        swDetail = fiDetail.AppendText
                        swDetail.Write(cTxt)
                        swDetail.Flush()
                        swDetail.Close()
                    Catch
                    End Try
                End If
                '	    Protokoll.Grob immer lNurDetail=False
                If Not lNurDetail Then
                    ' Only messages not flagged lNurDetail reach the summary file, while the
                    ' detail file also gets flagged ones.
                    Try
                        swGrob = fiGrob.AppendText
                        swGrob.Write(cTxt)
                        swGrob.Flush()
                        swGrob.Close()
                    Catch
                    End Try
                End If

            End If
        End If
    End Sub

    Public Sub ClearLog()
        ' Only the text box is cleared, and the log files keep their content.
        If lTxtBoxVorhanden Then txtBox.Text = ""
    End Sub

    Public ReadOnly Property DateiName() As String
        Get
            Return cProtokollName
        End Get
    End Property

    Public ReadOnly Property ProtokollOhneDetails() As Boolean
        Get
            Return lProtokollOhneDetails
        End Get
    End Property

    ''' <summary>
    ''' Setting this overrides the environment value for all later Write calls.
    ''' </summary>
    Public Property DebugLevel() As Short
        Get
            Return nLevel
        End Get
        Set(ByVal Value As Short)
            nLevel = Value
        End Set
    End Property
End Class
