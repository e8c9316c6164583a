' Builds event records (errors, SQL errors and plain log entries) and passes them to
' SQL_Ereignisprotokolle for storage. It can capture a screenshot of the primary screen first.
' Each shared entry point fills in the host name, executable path and Windows user itself. It then
' creates a fresh SQL_Ereignisprotokolle over HIS_SQL and calls its SchreibeLog. ZeigeFehler logs
' through SchreibeFehler and then shows a message box, and both SchreibeFehler overloads end in
' the one that may take the screenshot.
Option Strict Off
Imports System.Drawing
Imports System.Windows.Forms
Imports HisSqlLib

Namespace LANVONO
<System.CLSCompliant(False)>
Public Class Ereignisprotokoll

    ''' <summary>
    ''' These values go into EreignisTyp. SchreibeFehler sets Fehler, SchreibeLog(String) sets
    ''' LogEintrag, and ZeigeSQLFehler in HISSQL sets SQLFehler.
    ''' </summary>
    Public Enum EventTyp
        Fehler = 0
        SQLFehler = 100
        LogEintrag = 200
    End Enum

    Private _EventID As Int32
    Private _EreignisTyp As EventTyp
    Private _ProgrammName As String
    Private _MachineName As String
    Private _WindowsUserName As String
    Private _HISUserName As String
    Private _FehlerCode As Int32
    Private _FehlerBeschreibung As String
    Private _ScreenShotFileName As String
    Private _StackTrace As String
    Private _SQLCommand As String
    Private _SQLParameter As String

    ''' <summary>
    ''' Every text field starts as String.Empty rather than Nothing, and the type starts as
    ''' LogEintrag. A caller that sets only a few properties can still pass the event to SchreibeLog
    ''' without null text fields.
    ''' </summary>
    Public Sub New()

        EventID = 0
        EreignisTyp = EventTyp.LogEintrag
        ProgrammName = String.Empty
        MachineName = String.Empty
        WindowsUserName = String.Empty
        HISUserName = String.Empty
        FehlerCode = 0
        FehlerBeschreibung = String.Empty
        ScreenShotFileName = String.Empty
        StackTrace = String.Empty
        SQLCommand = String.Empty
        SQLParameter = String.Empty

    End Sub

    Public Property EventID As Int32
        Get
            Return _EventID
        End Get
        Set(Value As Int32)
            _EventID = Value
        End Set
    End Property

    Public Property EreignisTyp As EventTyp
        Get
            Return _EreignisTyp
        End Get
        Set(Value As EventTyp)
            _EreignisTyp = Value
        End Set
    End Property

    Public Property ProgrammName As String
        Get
            Return _ProgrammName
        End Get
        Set(Value As String)
            _ProgrammName = Value
        End Set
    End Property

    Public Property MachineName As String
        Get
            Return _MachineName
        End Get
        Set(Value As String)
            _MachineName = Value
        End Set
    End Property

    Public Property WindowsUserName As String
        Get
            Return _WindowsUserName
        End Get
        Set(Value As String)
            _WindowsUserName = Value
        End Set
    End Property

    Public Property HISUserName As String
        Get
            Return _HISUserName
        End Get
        Set(Value As String)
            _HISUserName = Value
        End Set
    End Property

    Public Property FehlerCode As Int32
        Get
            Return _FehlerCode
        End Get
        Set(Value As Int32)
            _FehlerCode = Value
        End Set
    End Property

    Public Property FehlerBeschreibung As String
        Get
            Return _FehlerBeschreibung
        End Get
        Set(Value As String)
            _FehlerBeschreibung = Value
        End Set
    End Property

    Public Property ScreenShotFileName As String
        Get
            Return _ScreenShotFileName
        End Get
        Set(Value As String)
            _ScreenShotFileName = Value
        End Set
    End Property

    Public Property StackTrace As String
        Get
            Return _StackTrace
        End Get
        Set(Value As String)
            _StackTrace = Value
        End Set
    End Property

    Public Property SQLCommand As String
        Get
            Return _SQLCommand
        End Get
        Set(Value As String)
            _SQLCommand = Value
        End Set
    End Property

    Public Property SQLParameter As String
        Get
            Return _SQLParameter
        End Get
        Set(Value As String)
            _SQLParameter = Value
        End Set
    End Property

    ''' <summary>
    ''' Path for an event the caller has filled in. The caller sets type, code, description and SQL
    ''' fields, and this method then overwrites machine, program and Windows user. No Try block
    ''' surrounds it, so failures in the name lookup or the storage call reach the caller.
    ''' </summary>
    Public Shared Sub SchreibeLog(ByVal LogEvent As Ereignisprotokoll)

        LogEvent.MachineName = System.Net.Dns.GetHostName()
        LogEvent.ProgrammName = Application.ExecutablePath
        LogEvent.WindowsUserName = System.Environment.UserName

        ' This method's own frame is skipped, so the one frame kept is the caller's. SchreibeFehler
        ' stores the whole trace instead.
        Dim objST As New System.Diagnostics.StackTrace(1, True)
        LogEvent.StackTrace = objST.GetFrame(0).ToString()

        Dim Protokoll As New SQL_Ereignisprotokolle(HIS_SQL)

        Protokoll.SchreibeLog(LogEvent)

    End Sub
    Public Shared Sub SchreibeFehler(ByVal iFehlerCode As Int32, ByVal strFehlerBeschreibung As String, Optional ex As Exception = Nothing)
        SchreibeFehler(iFehlerCode, strFehlerBeschreibung, False, ex)
    End Sub
    ''' <summary>
    ''' Any exception from the screenshot, the lookups or the storage is caught and dropped, so
    ''' calling this from an error handler cannot raise a second error.
    ''' </summary>
    Public Shared Sub SchreibeFehler(ByVal _FehlerCode As Int32, ByVal _FehlerBeschreibung As String, ByVal bScreenShot As Boolean, Optional ex As Exception = Nothing)


        Try

            Dim ScreenShotFileName As String = ""

            If bScreenShot Then

                ' A fresh GUID name under a ScreenShots folder keeps concurrent errors from
                ' sharing one file. GetDirectoryName strips the GUID back to that folder.
                ' TakeScreenshotPrivate appends ".png" only to its own ByVal copy, so the name
                ' stored in the event has no extension.
                ScreenShotFileName = cgDateiPfad + "ScreenShots\" + System.Guid.NewGuid.ToString()

                Dim Verzeichnis As String = System.IO.Path.GetDirectoryName(ScreenShotFileName)
                System.IO.Directory.CreateDirectory(Verzeichnis)

                TakeScreenshotPrivate(ScreenShotFileName)

            End If

            Dim LogEvent As New Ereignisprotokoll

            LogEvent.MachineName = System.Net.Dns.GetHostName()
            LogEvent.ProgrammName = Application.ExecutablePath
            LogEvent.WindowsUserName = System.Environment.UserName
            LogEvent.EreignisTyp = EventTyp.Fehler
            LogEvent.FehlerCode = _FehlerCode
            LogEvent.FehlerBeschreibung = _FehlerBeschreibung
            LogEvent.ScreenShotFileName = ScreenShotFileName

            ' When an exception is given, ex.ToString is kept, which holds its type, message and
            ' own trace. Otherwise the current stack is stored, and its first frame is this
            ' method.
            Dim objST As New System.Diagnostics.StackTrace(True)
            If ex IsNot Nothing Then
                LogEvent.StackTrace = ex.ToString()
            Else
                LogEvent.StackTrace = objST.ToString()
            End If

            Dim Protokoll As New SQL_Ereignisprotokolle(HIS_SQL)

            Protokoll.SchreibeLog(LogEvent)

        Catch sqlEX As Exception


        End Try

    End Sub
    Public Shared Sub ZeigeFehler(ByVal iFehlerCode As Int32, ByVal strFehlerBeschreibung As String, Optional ex As Exception = Nothing, Optional FehlerTitel As String = "Fehler")

        ZeigeFehler(iFehlerCode, strFehlerBeschreibung, False, ex, FehlerTitel)

    End Sub

    ''' <summary>
    ''' The record is written before the modal box appears, so it is stored before the user reacts.
    ''' Errors from either step are dropped.
    ''' </summary>
    Public Shared Sub ZeigeFehler(ByVal FehlerCode As Int32, ByVal FehlerBeschreibung As String, ByVal bScreenShot As Boolean, Optional ex As Exception = Nothing, Optional FehlerTitel As String = "Fehler")

        Try

            SchreibeFehler(FehlerCode, FehlerBeschreibung, bScreenShot, ex)

            If ex IsNot Nothing Then
                ' The exception text follows after one blank line below the description.
                MessageBox.Show(FehlerBeschreibung + ControlChars.CrLf + ControlChars.CrLf + ex.ToString, FehlerTitel)
            Else
                MessageBox.Show(FehlerBeschreibung, FehlerTitel)
            End If

        Catch Ex2 As Exception

        End Try

    End Sub
    ''' <summary>
    ''' The text goes into FehlerBeschreibung with code 0. No stack trace or screenshot is recorded,
    ''' and storage errors are not caught here.
    ''' </summary>
    Public Shared Sub SchreibeLog(ByVal LogEintrag As String, Optional ex As Exception = Nothing)

        Dim LogEvent As New Ereignisprotokoll

        LogEvent.MachineName = System.Net.Dns.GetHostName()
        LogEvent.ProgrammName = Application.ExecutablePath
        LogEvent.WindowsUserName = System.Environment.UserName
        LogEvent.EreignisTyp = EventTyp.LogEintrag
        LogEvent.FehlerCode = 0
        LogEvent.FehlerBeschreibung = LogEintrag

        Dim Protokoll As New SQL_Ereignisprotokolle(HIS_SQL)

        Protokoll.SchreibeLog(LogEvent)

    End Sub


#Region "Screenshot machen"


    ''' <summary>
    ''' Format used for every screenshot; TakeScreenshotPrivate derives the file extension from its
    ''' name.
    ''' </summary>
    Private Shared _ScreenshotImageFormat As System.Drawing.Imaging.ImageFormat = Drawing.Imaging.ImageFormat.Png
    ''' <summary>
    ''' Handles are declared as Integer, so the IntPtr from GetHdc is converted with ToInt32 before
    ''' the call.
    ''' </summary>
    Private Declare Function BitBlt Lib "gdi32" (
    ByVal hDestDC As Integer,
    ByVal x As Integer, ByVal y As Integer,
    ByVal nWidth As Integer,
    ByVal nHeight As Integer,
    ByVal hSrcDC As Integer,
    ByVal xSrc As Integer,
    ByVal ySrc As Integer,
    ByVal dwRop As Integer) As Integer

    Private Declare Function GetDC Lib "user32" (ByVal hwnd As Integer) As Integer
    Private Declare Function ReleaseDC Lib "user32" (ByVal hwnd As Integer, ByVal hdc As Integer) As Integer

    ''' <summary>
    ''' Copies the primary screen, starting at coordinate 0,0, into a bitmap sized Right by Bottom
    ''' of its bounds. Both device contexts are released before saving: first the GDI+ one, then the
    ''' screen DC from GetDC(0).
    ''' </summary>
    Private Shared Sub TakeScreenshotPrivate(ByVal strFilename As String)

        Dim screenSize As Rectangle = Screen.PrimaryScreen.Bounds
        Dim myImage As New Bitmap(screenSize.Right, screenSize.Bottom)
        Dim g As Graphics = Graphics.FromImage(myImage)
        Dim dc1 As IntPtr
        Dim dc2 As Integer

        dc2 = GetDC(0)
        dc1 = g.GetHdc
        BitBlt(dc1.ToInt32, 0, 0, screenSize.Right, screenSize.Bottom, dc2, 0, 0, &HCC0020)

        g.ReleaseHdc(dc1)
        ReleaseDC(0, dc2)
        g.Dispose()

        ' ImageFormat.Png gives "png" here. A GUID name has no extension, so GetExtension returns
        ' "" and ".png" is appended. A name that already ends in ".png" is kept as it is.
        Dim strExt As String = _ScreenshotImageFormat.ToString().ToLower()
        Dim strExt2 As String = System.IO.Path.GetExtension(strFilename)

        If (strExt2 <> "." & strExt) Then
            strFilename = strFilename + "." + strExt
        End If

        ' Reached only when the format field is set to Jpeg; that case saves through an explicit
        ' encoder at quality 80.
        If (strExt = "jpeg") Then
            BitmapToJPEG(myImage, strFilename, 80)
            myImage.Dispose()
            Return
        End If

        myImage.Save(strFilename, _ScreenshotImageFormat)
        myImage.Dispose()

    End Sub

    ''' <summary>
    ''' Saves with a single Quality encoder parameter on the 0 to 100 scale, where a higher value
    ''' gives a better image.
    ''' </summary>
    Private Shared Sub BitmapToJPEG(ByVal objBitmap As Bitmap, ByVal strFilename As String, Optional ByVal lngCompression As Long = 75)

        Dim objEncoderParams As New Imaging.EncoderParameters(1)

        Dim objCodecInfo As System.Drawing.Imaging.ImageCodecInfo = GetEncoderInfo("image/jpeg")

        objEncoderParams.Param(0) = New Imaging.EncoderParameter(Imaging.Encoder.Quality, lngCompression)

        objBitmap.Save(strFilename, objCodecInfo, objEncoderParams)

    End Sub

    ''' <summary>
    ''' Searches the installed GDI+ encoders one by one for an exact MIME type match, and returns
    ''' Nothing when none matches.
    ''' </summary>
    Private Shared Function GetEncoderInfo(ByVal strMimeType As String) As System.Drawing.Imaging.ImageCodecInfo

        Dim codecs() As System.Drawing.Imaging.ImageCodecInfo
        Dim intI As Integer
        codecs = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
        For intI = 0 To codecs.Length - 1
            If codecs(intI).MimeType = strMimeType Then
                Return codecs(intI)
            End If
        Next

        Return Nothing

    End Function

#End Region

End Class
End Namespace
