Public Module dll_declare
    '------------------------------------------------------------------
    '  Konstanten für DLL-Funktionsaufrufe:
    '------------------------------------------------------------------
    ' Registry specific Constants
    Public Const HKEY_CLASSES_ROOT As Long = &H80000000
    ''' <summary>
    ''' These hex literals fit in 32 bits, so VB reads them as Integer and sign-extends them into
    ''' Long. For example, &amp;H80000001 becomes -2147483647.
    ''' </summary>
    Public Const HKEY_CURRENT_USER As Long = &H80000001
    Public Const HKEY_LOCAL_MACHINE As Long = &H80000002
    Public Const HKEY_USERS As Long = &H80000003
    ''' <summary>
    ''' Both ERROR_NONE and ERROR_SUCCESS are 0, and every registry call here returns 0 on success.
    ''' </summary>
    Public Const ERROR_NONE As Long = 0
    ''' <summary>
    ''' These are type codes passed as dwType. Per the note below, values may be stored as REG_SZ
    ''' and converted by the caller.
    ''' </summary>
    Public Const REG_SZ As Long = 1
    Public Const REG_DWORD As Long = 4
    ''' <summary>
    ''' Non-volatile keys are kept on disk and survive a restart.
    ''' </summary>
    Public Const REG_OPTION_NON_VOLATILE As Integer = 0
    Public Const READ_CONTROL As Long = &H20000

    Public Const KEY_QUERY_VALUE As Long = &H1
    Public Const KEY_SET_VALUE As Long = &H2
    Public Const KEY_CREATE_SUB_KEY As Long = &H4

    Public Const KEY_ENUMERATE_SUB_KEYS As Long = &H8
    Public Const KEY_NOTIFY As Long = &H10
    Public Const KEY_CREATE_LINK As Long = &H20

    ''' <summary>
    ''' This equals &amp;H20000 Or &amp;H1 Or &amp;H8 Or &amp;H10 = &amp;H20019.
    ''' </summary>
    Public Const KEY_READ As Long = READ_CONTROL Or KEY_QUERY_VALUE Or KEY_ENUMERATE_SUB_KEYS Or KEY_NOTIFY
    ''' <summary>
    ''' This equals &amp;H20000 Or &amp;H2 Or &amp;H4 = &amp;H20006.
    ''' </summary>
    Public Const KEY_WRITE As Long = READ_CONTROL Or KEY_SET_VALUE Or KEY_CREATE_SUB_KEY
    ''' <summary>
    ''' Execute access grants exactly the same rights as read access.
    ''' </summary>
    Public Const KEY_EXECUTE As Long = KEY_READ
    ''' <summary>
    ''' Every right listed above is combined, giving &amp;H2003F.
    ''' </summary>
    Public Const KEY_ALL_ACCESS As Long = READ_CONTROL Or KEY_QUERY_VALUE Or KEY_SET_VALUE Or _
              KEY_CREATE_SUB_KEY Or KEY_ENUMERATE_SUB_KEYS Or _
              KEY_NOTIFY Or KEY_CREATE_LINK

    Public Const ERROR_SUCCESS As Long = 0

    Public Const SE_ERR_FNF As Long = 2        'file not found
    Public Const SE_ERR_PNF As Long = 3        'path not found
    Public Const SE_ERR_ACCESSDENIED As Long = 5        'access denied
    Public Const SE_ERR_OOM As Long = 8      'out of memory
    ''' <summary>
    ''' ShellExecute returns a value above 32 on success, so 32 itself still counts as a failure.
    ''' All SE_ERR codes below are compared against that return value.
    ''' </summary>
    Public Const SE_ERR_DLLNOTFOUND As Long = 32
    Public Const SE_ERR_SHARE As Long = 26
    Public Const SE_ERR_ASSOCINCOMPLETE As Long = 27
    Public Const SE_ERR_DDETIMEOUT As Long = 28
    Public Const SE_ERR_DDEFAIL As Long = 29
    Public Const SE_ERR_DDEBUSY As Long = 30
    Public Const SE_ERR_NOASSOC As Long = 31
    ''' <summary>
    ''' ShellExecute also returns this code when the target is not a valid executable.
    ''' </summary>
    Public Const ERROR_BAD_FORMAT As Long = 11

#Region "shutdown & showwindow & findwindow"
    ''' <summary>
    ''' The A aliases marshal strings as ANSI, so characters outside the system code page are lost.
    ''' </summary>
    Public Declare Function SetDefaultPrinter Lib "winspool.drv" Alias "SetDefaultPrinterA" (ByVal lpDruckerName As String) As Boolean
    ''' <summary>
    ''' lpDruckerName must be pre-filled to at least nBuffLen characters, because the name is
    ''' written into that buffer.
    ''' </summary>
    Public Declare Function GetDefaultPrinter Lib "winspool.drv" Alias "GetDefaultPrinterA" (ByVal lpDruckerName As String, ByRef nBuffLen As Integer) As Integer
    ''' <summary>
    ''' lpReturnedString must be pre-filled to nSize characters. The return value is the number of
    ''' characters copied, without the terminating null.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpName As String) As Integer
    Public Declare Function ShowWindow Lib "user32" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
    Public Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Public Declare Function IsIconic Lib "user32" (ByVal hwnd As Integer) As Integer 'für Apps, die evlt. minimiert sind
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer

    ''' <summary>
    ''' Typing nShowCmd as AppWinStyle lets the Visual Basic window-style enum be passed directly as
    ''' the show command.
    ''' </summary>
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As AppWinStyle) As Integer
    ''' <summary>
    ''' dwTimeout is in seconds. A nonzero bForceAppsClosed closes applications without asking them
    ''' to save.
    ''' </summary>
    Public Declare Function InitiateSystemShutdown Lib "advapi32.dll" Alias "InitiateSystemShutdownA" (ByVal lpMachineName As String, ByVal lpMessage As String, ByVal dwTimeout As Integer, ByVal bForceAppsClosed As Integer, ByVal bRebootAfterShutdown As Integer) As Long
    Public Declare Function GetDesktopWindow Lib "user32" () As Integer
#End Region

#Region "DECLARES fuer Registry-Zugriffe"
    '------------------------------------------------------
    'Hintergrund:
    'In VB6 und VBNet in VS 2005 und höher ist nur die
    'VALTYPE String über RegSetValueEx oder RegQueryValueEx
    'ausführbar. Für die Typen Boolean u. Long liegen mit
    'VB 2005 keine offiziellen Methoden mehr vor, d.h.
    'die Übergabevariable und evtl. VALTYPE sind in RegSetValueExString
    'für alle Datentypen als STRING zu deklarieren, bzw.
    'in RegQueryValueExString für alle Datentypen als
    'System.Text.StringBuilder anzugeben.
    'Daraus ergibt sich folgendes mit IN = input,
    'OUT=(auch )Ergebnisvariable:
    'VALTYPE = STRING (REG_SZ), dann sind
    '   IN u. OUT = STRING, in VBNet = System.Text.StringBuilder
    'VALTYPE = LONG/REG_DWORD, dann sind
    '   IN u. OUT = LONG, in Vbnet also Int32 und
    '   Übergabe IN als (ByVal Variable as Int32)
    '   Übergabe OUT als (Variable as Int32)
    'VALTYPE = Boolean. In der Reg. DWord mit Wert 1=true, 0=false,
    '   also analog zu LONG/REG_DWORD
    'Für mich geht es daraus hervor, dass es genüge, für alle den
    'VALTYPE STRING zu verwenden. Natürlich muss man dafür den
    'Bezug zu tatsächlichen Datentyp DWORD/Long/Int in der Reg.
    'selber herstellen, also die Umwandlung String.ToLong
    '(bzw. String.ToBoolean etc.)
    '------------------------------------------------------

    Public Declare Function RegCloseKey Lib "advapi32.dll" Alias "RegCloseKey" (ByVal hKey As Long) As Long

    ''' <summary>
    ''' samDesired takes the KEY_ masks above, and dwOptions takes REG_OPTION_NON_VOLATILE. Every
    ''' handle obtained must be released with RegCloseKey.
    ''' </summary>
    Public Declare Function RegCreateKeyEx Lib "advapi32.dll" Alias "RegCreateKeyExA" (ByVal hKey As Long, _
        ByVal lpSubKey As String, _
        ByVal Reserved As Long, _
        ByVal lpClass As String, _
        ByVal dwOptions As Long, _
        ByVal samDesired As Long, _
        ByVal lpSecurityAttributes As Long, _
        ByRef phkResult As Long, _
        ByVal lpdwDisposition As Long) As Long

    ''' <summary>
    ''' hKey is one of the HKEY roots or an already open key. Any result other than ERROR_SUCCESS is
    ''' a Win32 error code, and no handle is returned in that case.
    ''' </summary>
    Public Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Long, _
        ByVal lpSubKey As String, _
        ByVal ulOptions As Long, _
        ByVal samDesired As Long, _
        ByRef phkResult As Long) As Long

    '------------------------------------------------------------------------------------
    '   Lesen in einen STRING-Datentyp, z.B.: REG_SZ, d.h. regulärer Umgang
    '------------------------------------------------------------------------------------
    Public Declare Function RegQueryValueExString Lib "advapi32.dll" Alias "RegQueryValueExA" _
                            (ByVal hKey As Long, _
                            ByVal lpValueName As String, _
                            ByVal lpReserved As Long, _
                            ByRef lpType As Long, _
                            ByVal lpData As String, _
                            ByRef lpcbData As Long) As Long

    '------------------------------------------------------------------------------------
    '   Lesen in einen LONG-Datentyp, z.B.: REG_DWORD, d.h. 
    '------------------------------------------------------------------------------------
    Declare Function RegQueryValueExLong Lib "advapi32.dll" Alias "RegQueryValueExA" _
                    (ByVal hKey As Long, ByVal lpValueName As String, _
                     ByVal lpReserved As Long, ByRef lpType As Long, _
                     ByRef lpData As Long, ByRef lpcbData As Long) As Long


    '------------------------------------------------------------------------------------
    '   Lesen in einen NULL-Datentyp, z.B.: REG_NONE, d.h. 
    '------------------------------------------------------------------------------------
    Declare Function RegQueryValueExNULL Lib "advapi32.dll" Alias "RegQueryValueExA" _
                    (ByVal hKey As Long, ByVal lpValueName As String, _
                     ByVal lpReserved As Long, ByRef lpType As Long, _
                     ByVal lpData As Long, ByRef lpcbData As Long) As Long

    '------------------------------------------------------------------------------------
    '   Schreiben in einen STRING-Datentyp, z.B.: REG_SZ, d.h. regulärer Umgang
    '------------------------------------------------------------------------------------
    Public Declare Function RegSetValueExString Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal hKey As Long, _
        ByVal lpValueName As String, _
        ByVal Reserved As Long, _
        ByVal dwType As Long, _
        ByVal lpValue As String, _
        ByVal cbData As Long) As Long

    '------------------------------------------------------------------------------------
    '   Schreiben in einen LONG-Datentyp, z.B.: REG_DWORD, d.h. in die 
    '   Registry wird geschrieben 00 00 00 00, also 32 Bit / 4 Byte
    '------------------------------------------------------------------------------------
    Public Declare Function RegSetValueExLong Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal hKey As Long, _
        ByVal lpValueName As String, _
        ByVal Reserved As Long, _
        ByVal dwType As Long, _
        ByRef lpValue As Long, _
        ByVal cbData As Long) As Long
#End Region


End Module
