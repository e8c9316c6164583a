''' <summary>
''' Reads and writes registry values either through Win32 calls from dll_declare or through
''' Microsoft.Win32.RegistryKey, and adds date, text and arithmetic helpers. On the Win32 path,
''' QueryKeyValue and SetKeyValue open a key handle and pass it to QueryValueEx or SetValueEx, which
''' handle type 1 as a string and type 4 as a Long, then close the handle again. QueryKeyValue4 and
''' RegValue do the lookup with managed keys instead. The remaining helpers keep no shared state.
''' </summary>
Public Module RegistryFunktionen
    Function QueryKeyValue(ByVal hRoot As Long, ByVal sKeyName As String, ByVal sValueName As String) As Object

        Dim hKey As Long
        Dim vValue As Object = Nothing

        ' None of the three return codes is used, so a missing key or value leaves vValue as
        ' Nothing, and that is what the caller gets back.
        dll_declare.RegOpenKeyEx(hRoot, sKeyName, 0, 131097, hKey)   'Den Registry-Key öffnen
        QueryValueEx(hKey, sValueName, vValue)                                                                        'Den Wert auslesen
        dll_declare.RegCloseKey(hKey)                                                                                            'Den Registry-Key wieder schließen
        QueryKeyValue = vValue                                                                                                    'Den Wert zurückgeben

    End Function

    Function QueryKeyValue4(ByVal hRoot As Long, ByVal sKeyName As String, ByVal sValueName As String) As Object
        Dim objKey As Microsoft.Win32.RegistryKey = Nothing
        Dim vValue As Object = Nothing


        ' Only the four root constants below map to a hive. Any other root, or a missing subkey,
        ' leaves objKey Nothing and makes the result Nothing.
        Select Case hRoot
            Case &H80000000
                objKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sKeyName, False)
            Case &H80000001
                objKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(sKeyName, False)
            Case &H80000002
                objKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sKeyName, False)
            Case &H80000003
                objKey = Microsoft.Win32.Registry.Users.OpenSubKey(sKeyName, False)
        End Select

        If objKey IsNot Nothing Then
            vValue = objKey.GetValue(sValueName)
            objKey.Close()
        End If

        QueryKeyValue4 = vValue                                                               'Den Wert zurückgeben

    End Function


    ''' <summary>
    ''' The first API call passes no buffer and only learns the type and the size cch; the second
    ''' call fetches the data. Returns the last API code, which is 0 on success, or -1 for an
    ''' unsupported type, and an unsupported type leaves vValue untouched.
    ''' </summary>
    Function QueryValueEx(ByVal lhKey As Long, ByVal szValueName As String, ByRef vValue As Object) As Long
        Dim cch As Long
        Dim lrc As Long
        Dim lType As Long
        Dim lValue As Long
        Dim sValue As String

        On Error GoTo QueryValueExError

        lrc = dll_declare.RegQueryValueExNULL(lhKey, szValueName, 0&, lType, 0&, cch)   'Den Typ und die Größe des Wertes ermitteln

        ' Error 5 jumps to the handler, which resumes at the exit label, so the nonzero code is
        ' still returned.
        If lrc <> 0 Then Error 5

        Select Case lType
            Case 1
                sValue = Space(CInt(cch))
                lrc = dll_declare.RegQueryValueExString(lhKey, szValueName, 0&, lType, sValue, cch)
                If lrc = 0 Then
                    ' The reported size includes the terminating null, so a size of 4 for "abc"
                    ' keeps three characters.
                    vValue = Left(sValue, cch - 1)
                Else
                    vValue = Nothing
                End If
            Case 4
                lrc = dll_declare.RegQueryValueExLong(lhKey, szValueName, 0&, lType, lValue, cch)
                If lrc = 0 Then vValue = lValue
            Case Else
                lrc = -1
        End Select

QueryValueExExit:

        QueryValueEx = lrc
        Exit Function

QueryValueExError:

        Resume QueryValueExExit

    End Function

    ''' <summary>
    ''' The key is only opened, not created, so it must already exist. Return codes are dropped, so
    ''' a failed write goes unnoticed.
    ''' </summary>
    Sub SetKeyValue(ByVal hRoot As Long, ByVal sKeyName As String, ByVal sValueName As String, ByVal vValueSetting As Object, ByVal lValueType As Long)
        Dim hKey As Long                             'Handle des geöffneten Registry-Keys

        dll_declare.RegOpenKeyEx(hRoot, sKeyName, 0, 131135, hKey)          'Den Registry-Key öffnen
        SetValueEx(hKey, sValueName, lValueType, vValueSetting)                                          'Den Wert speichern
        dll_declare.RegCloseKey(hKey)                                                                                           'Den Registry-Key schließen
    End Sub


    Function SetValueEx(ByVal hKey As Long, ByVal sValueName As String, ByVal lType As Long, ByVal vValue As Object) As Long
        Dim lValue As Long
        Dim sValue As String

        ' Types other than 1 and 4 make no call and return 0.
        Select Case lType
            Case 1
                ' The appended null is counted in Len(sValue), so "abc" is stored as four
                ' characters.
                sValue = CStr(vValue) & vbNullChar
                SetValueEx = dll_declare.RegSetValueExString(hKey, sValueName, 0&, lType, sValue, Len(sValue))
            Case 4
                lValue = CLng(vValue)
                SetValueEx = dll_declare.RegSetValueExLong(hKey, sValueName, 0&, lType, lValue, 4)
        End Select
    End Function

    Sub CreateNewKey(ByVal sNewKeyName As String, ByVal lPredefinedKey As Long)
        Dim hNewKey As Long                       'Der Handle des neuen Registry-Keys
        Dim lRetVal As Long                        'Der Rückgabewert der Funktion

        ' Creates the key, or opens it if it already exists, and closes the handle at once. Only
        ' the key's existence remains, and no result is reported.
        lRetVal = dll_declare.RegCreateKeyEx(lPredefinedKey, sNewKeyName, 0&, vbNullString, 0&, 131135, 0&, hNewKey, lRetVal)
        dll_declare.RegCloseKey(hNewKey)                                                               'Den Key wieder schließen
    End Sub

    ''' <summary>
    ''' Returns "" when nothing is found and then fills ErrInfo with the exception message or a
    ''' fixed text. An unknown hive leaves RKey Nothing, so OpenSubKey throws into the Catch.
    ''' </summary>
    Public Function RegValue(ByVal Hive As Microsoft.Win32.RegistryHive, ByVal Key As String, ByVal ValueName As String, Optional ByRef ErrInfo As String = "") As String

        Dim RKey As Microsoft.Win32.RegistryKey
        Dim RSubKey As Microsoft.Win32.RegistryKey = Nothing
        Dim result As String = ""

        Select Case Hive
            Case Microsoft.Win32.RegistryHive.ClassesRoot
                RKey = Microsoft.Win32.Registry.ClassesRoot
            Case Microsoft.Win32.RegistryHive.CurrentConfig
                RKey = Microsoft.Win32.Registry.CurrentConfig
            Case Microsoft.Win32.RegistryHive.CurrentUser
                RKey = Microsoft.Win32.Registry.CurrentUser
            Case Microsoft.Win32.RegistryHive.PerformanceData
                RKey = Microsoft.Win32.Registry.PerformanceData
            Case Microsoft.Win32.RegistryHive.LocalMachine
                RKey = Microsoft.Win32.Registry.LocalMachine
            Case Microsoft.Win32.RegistryHive.Users
                RKey = Microsoft.Win32.Registry.Users
            Case Else
                RKey = Nothing
        End Select

        Try
            RSubKey = RKey.OpenSubKey(Key)

            If Not RSubKey Is Nothing Then result = RSubKey.GetValue(ValueName)

        Catch ex As Exception
            ErrInfo = ex.Message

        Finally
            ' Runs on every path. A missing value gives Nothing, which compares equal to "", so
            ' without an exception it yields the fixed text; every opened subkey is closed here.
            If (ErrInfo = "") And (result = "") Then ErrInfo = "No value found for requested registry key"
            If Not RSubKey Is Nothing Then RSubKey.Close()

        End Try

        Return result

    End Function

    Public Function XMLStringToDatum(ByVal cDatum As String) As Date
        ' Expects DD?MM?YYYY, with separators at indices 2 and 5. A shorter string makes Substring
        ' throw.
        Return New Date(MideRen(cDatum.Substring(6, 4)), MideRen(cDatum.Substring(3, 2)), MideRen(cDatum.Substring(0, 2)))
    End Function

    Public Function StringToDatum(ByVal cDatum As String) As Date
        Return New Date(MideRen(cDatum.Substring(0, 4)), MideRen(cDatum.Substring(4, 2)), MideRen(cDatum.Substring(6, 2)))
    End Function
    ''' <summary>
    ''' Replaces, case-insensitively, what lies between the first Zwischen1 and the next Zwischen2,
    ''' keeping both markers; the search for Zwischen2 starts one character after Zwischen1. For
    ''' "a&lt;b&gt;old&lt;/b&gt;" with "&lt;b&gt;", "&lt;/b&gt;" and "new": cText1 is "a&lt;b&gt;",
    ''' cText2 "ld&lt;/b&gt;" is cut to "&lt;/b&gt;", and the result is "a&lt;b&gt;new&lt;/b&gt;". A
    ''' missing marker returns the text unchanged.
    ''' </summary>
    Function ErsetzeTextZwischen(ByVal cOriginalText As String, ByVal Zwischen1 As String, ByVal Zwischen2 As String, ByVal NeuerText As String) As String
        If cOriginalText.ToUpper.IndexOf(Zwischen1.ToUpper) > -1 Then
            Dim cText1 As String = cOriginalText.Substring(0, cOriginalText.ToUpper.IndexOf(Zwischen1.ToUpper) + Zwischen1.Length)
            Dim cText2 As String = cOriginalText.Substring(cOriginalText.ToUpper.IndexOf(Zwischen1.ToUpper) + Zwischen1.Length + 1)
            If cText2.ToUpper.IndexOf(Zwischen2.ToUpper) > -1 Then
                cText2 = cText2.Substring(cText2.ToUpper.IndexOf(Zwischen2.ToUpper))
                ErsetzeTextZwischen = cText1 & NeuerText & cText2
            Else
                ErsetzeTextZwischen = cOriginalText
            End If
        Else
            ErsetzeTextZwischen = cOriginalText
        End If
    End Function
    Function Html2ASCII(ByVal cText As String) As String
        ' The entity table is only built when an ampersand is present. Keys are replaced in the
        ' order the collection yields them.
        If cText.IndexOf("&") > -1 Then
            Dim oEntities As New HtmlEntities
            For Each kvp In oEntities.EntitiesHTML
                cText = cText.Replace(kvp.Key, kvp.Value)
            Next
        End If
        Return cText
    End Function


    Function GetFirstDayOfMonth(ByVal givenDate As DateTime) As DateTime
        Return New DateTime(givenDate.Year, givenDate.Month, 1, 0, 0, 1)
    End Function

    Function GetLastDayOfMonth(ByVal givenDate As DateTime) As DateTime
        Dim dtTmp As DateTime = GetFirstDayOfMonth(givenDate)
        dtTmp = dtTmp.AddMonths(1)
        ' The first of the next month at 00:00:01, minus two seconds, gives the month's last day
        ' at 23:59:59.
        Return dtTmp.AddSeconds(-2)
    End Function

    Public Function MwSt2Faktor(ByVal MwStSatz As Double) As Double
        ' A rate of 19 gives 1.19.
        Return 1 + MwStSatz / 100
    End Function

    Public Function GetFirstDayOfWeek(ByVal Datum As Date) As Date
        ' DayOfWeek counts Sunday as 0. Shifting by one makes Monday 0 and Sunday 6, so a
        ' Wednesday steps back 2 days and a Sunday back 6, both landing on Monday with the time
        ' kept.
        Dim dow As Integer = Datum.DayOfWeek - 1
        If dow < 0 Then
            dow += 7
        End If
        Return Datum.AddDays(-dow)
    End Function

End Module
