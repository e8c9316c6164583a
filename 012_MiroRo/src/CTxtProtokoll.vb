Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms


''' <summary>
''' Keeps no file open: each Write opens, appends and closes, so the files are not held between
''' calls.
''' </summary>
Public Class CTxtProtokoll
    ' Erzeugt die beiden Dateien ...det und ...txt
    ' .det enthält alle Infos
    ' .txt enthält nur Fehler und Ausrufe
    ' Zum Schreiben kann in eine TextBox geschrieben werden (wie weiter unten )
    ' oder nicht. Es wird automatisch auf beide Dateien geschrieben.
    Private fiDetail As FileInfo
    Private swDetail As StreamWriter

    Private fiGrob As FileInfo
    Private swGrob As StreamWriter

    Private lTxtBoxVorhanden As Boolean = False
    Private txtBox As TextBox

    Private cProtokollName As String

    Private lProtokollSchreiben As Boolean = True

    Private nLevel As Short = 1
    Private lProtokollOhneDetails As Boolean
    Sub New(ByVal cDateiName As String, ByVal ProtokollOhneDetails As Boolean)

        ' es wird auf jeden Fall nur in die .txt geschrieben
        lProtokollOhneDetails = ProtokollOhneDetails
        If Not ProtokollOhneDetails Then
            fiDetail = New FileInfo(cDateiName & ".det")
        End If
        fiGrob = New FileInfo(cDateiName & ".txt")

        ' HISDEBUGLEVEL sets the level: unset gives 1, a non-number gives 4. With "3",
        ' messages with AbLevel up to 3 pass.
        If System.Environment.GetEnvironmentVariable("HISDEBUGLEVEL") <> "" Then
            Try
                nLevel = CShort(System.Environment.GetEnvironmentVariable("HISDEBUGLEVEL"))
            Catch
                nLevel = 4
            End Try
        Else
            nLevel = 1
        End If

        cProtokollName = cDateiName

    End Sub

    Sub New(ByVal cDateiName As String, ByVal txtLabel As TextBox, ByVal ProtokollOhneDetails As Boolean)

        lProtokollOhneDetails = ProtokollOhneDetails
        If Not ProtokollOhneDetails Then
            fiDetail = New FileInfo(cDateiName & ".det")
        End If
        fiGrob = New FileInfo(cDateiName & ".txt")
        txtBox = txtLabel
        lTxtBoxVorhanden = True
        If System.Environment.GetEnvironmentVariable("HISDEBUGLEVEL") <> "" Then
            Try
                nLevel = CShort(System.Environment.GetEnvironmentVariable("HISDEBUGLEVEL"))
            Catch
                nLevel = 4
            End Try
        Else
            nLevel = 1
        End If
        cProtokollName = cDateiName

    End Sub

    ''' <summary>
    ''' No files are set up, so file writes from this instance reach no file.
    ''' </summary>
    Sub New() ' Dummy
        lProtokollSchreiben = False
    End Sub

    Public Sub WriteLine(ByVal cTxt As String, Optional ByVal lNurDetail As Boolean = False, Optional ByVal AbLevel As Short = 1, Optional ByVal NurBildschirm As Boolean = False)

        ' Text starting with a line break is written as given, without a timestamp or an added
        ' line break.
        If cTxt.Left(2) = vbCrLf Then
            ' zwei Zeilenwechsel am Anfang verhindern
            Write(cTxt, lNurDetail, AbLevel, NurBildschirm)
        Else
            ' Prefixes date and time and indents continuation lines by 20 spaces.
            Write(Now.ToShortDateString & " " & Now.ToLongTimeString & " " & cTxt.Replace(vbCrLf, vbCrLf & Space(20)) & vbCrLf, lNurDetail, AbLevel, NurBildschirm)
        End If

    End Sub

    Sub WriteLine2(ByVal cTxt As String, Optional ByVal lNurDetail As Boolean = False, Optional ByVal AbLevel As Short = 1, Optional ByVal NurBildschirm As Boolean = False)
        If cTxt.Left(2) = vbCrLf Then
            ' zwei Zeilenwechsel am Anfang verhindern
            Write(cTxt, lNurDetail, AbLevel, NurBildschirm)
        Else
            ' Blank padding as wide as the timestamp keeps the text aligned with WriteLine
            ' output.
            Write(New String(" "c, Len(Now.ToShortDateString & " " & Now.ToLongTimeString)) & " " & cTxt.Replace(vbCrLf, vbCrLf & Space(20)) & vbCrLf, lNurDetail, AbLevel, NurBildschirm)
        End If

    End Sub
    Sub Write(ByVal cTxt As String, Optional ByVal lNurDetail As Boolean = False, Optional ByVal AbLevel As Short = 1, Optional ByVal NurBildschirm As Boolean = False)

        ' Messages above the current level are dropped everywhere, the screen included.
        If AbLevel <= nLevel Then
            ' Level<> 0 wird immer ausgegeben
            ' und sei es nur in die Datei. Zum Testen ist es jedoch hilfreich, diese Daten auf dem Bildschirm vorzufinden.

            If lTxtBoxVorhanden Then
                With txtBox
                    ' Past 20000 characters the box is emptied before appending, so its text
                    ' stays bounded.
                    If Len(.Text) > 20000 Then
                        .Text = ""
                    End If
                    .SelectionStart = Len(.Text)
                    .SelectedText = cTxt
                End With
                txtBox.Refresh()
                ' DoEvents repaints the box while the caller keeps the UI thread busy.
                Application.DoEvents()
            End If

            If NurBildschirm = False Then ' Wir stehen im vergleichsweise lahmen Direktdrucker und zeigen nur am Bildschirm, weil Hausbesucher.prg so langsam ist
                ' The detail file gets every message that passes, including lNurDetail ones.
                If Not lProtokollOhneDetails Then
                    ' File errors are swallowed, so a locked or missing log file does not stop
                    ' the caller.
                    Try
                        swDetail = fiDetail.AppendText()
                        swDetail.Write(cTxt)
                        swDetail.Flush()
                        swDetail.Close()
                    Catch
                    End Try
                End If

                ' lNurDetail keeps the message out of the .txt summary.
                If Not lNurDetail Then ' bei Detail auch ins Log schreibeen
                    Try
                        swGrob = fiGrob.AppendText()
                        swGrob.Write(cTxt)
                        swGrob.Flush()
                        swGrob.Close()
                    Catch
                    End Try
                End If
            End If

        End If

    End Sub

    Sub ClearLog()
        If lTxtBoxVorhanden Then
            txtBox.Text = ""
        End If
    End Sub

    ReadOnly Property DateiName() As String
        Get
            Return cProtokollName
        End Get
    End Property

    ReadOnly Property ProtokollOhneDetails() As Boolean
        Get
            ProtokollOhneDetails = lProtokollOhneDetails
        End Get
    End Property

    Public Property DebugLevel As Short
        Get
            DebugLevel = nLevel
        End Get
        Set(value As Short)
            nLevel = value
        End Set
    End Property

End Class
