Imports System.Data.Common
Imports System.IO
Imports System.Text

''' <summary>
''' Each read and write goes straight to the file through the Win32 profile functions. Nothing is
''' cached, and every index creates a new Section.
''' </summary>
Public Class IniFile 'Deklaration von WritePrivateProfileStringA() und 
    Private Declare Function WritePrivateProfileStringA Lib "kernel32" (ByVal Section As String, ByVal key As String, ByVal val As String, ByVal filestrFilename As String) As Long 'GetPrivateProfileStringA() aus der 
    Private Declare Function GetPrivateProfileStringA Lib "kernel32" (ByVal Section As String, ByVal key As String, ByVal def As String, ByVal retVal As StringBuilder, ByVal size As Integer, ByVal filestrFilename As String) As Integer 'KERNEL32.DLL
    Private strFilename As String
    Public Sub New(INIstrFilename As String)
        strFilename = INIstrFilename
    End Sub
    Default Public ReadOnly Property Sektion(Section As String) As Section
        Get
            Return New Section(Section, Me)
        End Get
    End Property
    Protected Sub IniWriteValue(ByVal Section As String, ByVal Key As String, ByVal Value As String) 'Sub zum Speichern eines Schlüssels
        WritePrivateProfileStringA(Section, Key, Value, strFilename)
    End Sub
    Protected Function IniReadValue(ByVal Section As String, ByVal Key As String) As String 'Function zum Auslesen eines Schlüssels
        ' Values longer than 254 characters come back cut off, because the buffer of 255 includes
        ' the terminating null.
        Dim SB As New System.Text.StringBuilder(255)
        ' A missing section, key or file yields "".
        GetPrivateProfileStringA(Section, Key, "", SB, 255, strFilename)
        Return SB.ToString()
    End Function
    Public Class Section
        Private Name As String
        Private File As IniFile
        Public Sub New(ByVal name As String, ByVal file As IniFile)
            Me.Name = name
            Me.File = file
        End Sub
        Default Public Property Item(ByVal Key As String) As String
            Get
                Return File.IniReadValue(Name, Key)
            End Get
            Set(ByVal value As String)
                ' Writes only when the value differs from what the file holds. Nothing compares
                ' equal to "", so setting Nothing on a missing or empty key writes nothing.
                If value <> Me(Key) Then
                    File.IniWriteValue(Name, Key, value)
                End If
            End Set
        End Property

        Public Function GetStr(Key As String, Optional DefaultValue As String = "") As String
            Dim X As String = File.IniReadValue(Name, Key)
            If X = "" Then
                Return DefaultValue
            Else
                Return X
            End If
        End Function

        Public Function GetInt(Key As String, Optional DefaultValue As Integer = 0) As Integer
            Dim X As String = File.IniReadValue(Name, Key)
            ' An empty value gives DefaultValue, and text that is not an integer throws
            ' FormatException.
            If X = "" Then
                Return DefaultValue
            Else
                Return Convert.ToInt32(X)
            End If
        End Function
    End Class
End Class
