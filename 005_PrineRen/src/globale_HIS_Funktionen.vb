Imports System.IO
Imports CodeBase
Imports System.Text
Imports System.Windows.Forms
Imports System.Threading

''' <summary>
''' globale_HIS_Funktionen Grundlegende Funktionen
''' </summary>
''' <remarks></remarks>
<System.CLSCompliant(False)>  _
Public Module globale_HIS_Funktionen
#Region "Funktionen : GetString, SetString"

    ''' <summary>
    ''' Liefert den Inhalt des Datenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' Der Inhalt wird als String wiedergegeben,wobei Leerzeichen <b>am Anfang und Ende</b> entfernt werden. <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/> 
    ''' Der String wird mit der Funktion <code>Oem2Ansi</code> umcodiert. <br/>
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function GetStringFeldTrim(ByRef db As Integer, ByVal strFeldName As String) As String

        Dim iFeld As Integer

        ' Field-name errors are switched off so that an unknown name makes d4field return 0 and
        ' the MsgBox below reports it.
        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)

        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
            GetStringFeldTrim = ""
        Else
            ' VB Trim removes only spaces at both ends. The field's fixed-width padding
            ' disappears, but other whitespace stays.
            GetStringFeldTrim = globale_Funktionen.Oem2Ansi(Trim(f4str(iFeld)), False)
        End If
        ' The setting is always put back to -1, not to the value it had before the call.
        code4errFieldName(cb, -1)

    End Function

    ' ------------------------------------------------------------
    ''' <summary>
    ''' Liefert den Inhalt des Datenfeldes <code>strFeldName</code> in Datentabelle <code>db</code>. <br/>
    ''' Der Inhalt wird als String wiedergegeben. <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/> 
    ''' Der String wird mit der Funktion <code>Oem2Ansi</code> umcodiert. <br/>
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function GetStringFeld(ByRef db As Integer, ByVal strFeldName As String) As String
        Dim iFeld As Integer
        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
            GetStringFeld = ""
        Else
            ' The value keeps the field's padding to its full width.
            GetStringFeld = globale_Funktionen.Oem2Ansi(f4str(iFeld), False)
        End If
        code4errFieldName(cb, -1)

    End Function
    ''' <summary>
    ''' liefert den Inhalt des Datenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' Der Inhalt wird als String wiedergegeben. <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/> 
    ''' Der String wird NICHT mit der Funktion <code>Oem2Ansi</code> umcodiert. <br/>
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    ''' <history></history>
    Public Function GetStringFeldI(ByRef db As Integer, ByVal strFeldName As String) As String
        ' Unlike GetStringFeld, this leaves the code4errFieldName setting as the caller has it
        ' during the lookup.
        Dim iFeld As Integer

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
            GetStringFeldI = ""
        Else
            GetStringFeldI = f4str(iFeld)
        End If
    End Function
    ' ------------------------------------------------------------
    ''' <summary>
    ''' Setzt  den Inhalt des Datenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' auf den angegebenen String <code>strFeldinhalt</code> <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/> 
    ''' Der String wird mit der Funktion <code>Ansi2Oem</code> umcodiert. <br/>
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <param name="strFeldInhalt">einzusetzender String</param>
    ''' <remarks></remarks>
    ''' <history></history>
    Public Sub SetStringFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal strFeldInhalt As String)
        Dim iFeld, iFehler As Integer

        ' The previous setting is saved here and restored at the end, so callers that switched
        ' field-name errors off keep them off.
        iFehler = code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
        Else
            f4assign(iFeld, globale_Funktionen.Ansi2Oem(strFeldInhalt))
        End If

        code4errFieldName(cb, CShort(iFehler))

    End Sub

    ' ------------------------------------------------------------
    ''' <summary>
    ''' Setzt  den Inhalt des Datenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' auf den angegebenen String <code>strFeldinhalt</code> <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/> 
    ''' Der String wird NICHT mit der Funktion <code>Ansi2Oem</code> umcodiert. <br/>
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <param name="strFeldInhalt">einzusetzender String</param>
    ''' <remarks></remarks>
    ''' <history></history>
    Public Sub SetStringFeldI(ByRef db As Integer, ByVal strFeldName As String, ByVal strFeldInhalt As String)
        ' This also leaves code4errFieldName untouched, so the caller's setting applies.
        Dim iFeld As Integer

        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
        Else
            f4assign(iFeld, strFeldInhalt)
        End If

    End Sub
#End Region
#Region "Funktionen : GetMemo, SetMemo"

    ' ------------------------------------------------------------
    ''' <summary>
    ''' Liefert den Inhalt des Memo-Datenfeldes <code>strFeldName</code> in Datentabelle <code>db</code>. <br/>
    ''' Der Inhalt wird als String wiedergegeben. <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/> 
    ''' Der String wird mit der Funktion <code>Oem2Ansi</code> umcodiert. <br/> 
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <returns>String</returns>
    Public Function GetMemoFeld(ByRef db As Integer, ByVal strFeldName As String) As String
        Dim iFeld As Integer

        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
            GetMemoFeld = ""
        Else
            GetMemoFeld = globale_Funktionen.Oem2Ansi(f4memoStr(iFeld), False)
        End If

        code4errFieldName(cb, -1)

    End Function

    ' ------------------------------------------------------------
    ''' <summary>
    ''' Setzt  den Inhalt des Memo-Datenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' auf den angegebenen String <code>strFeldinhalt</code> <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/>
    ''' Der String wird mit der Funktion <code>Ansi2Oem</code> umcodiert. <br/> 
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <param name="strFeldInhalt">einzusetzender String</param>
    Public Sub SetMemoFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal strFeldInhalt As String)
        Dim iFeld As Integer

        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
        Else
            f4memoAssign(iFeld, globale_Funktionen.Ansi2Oem(strFeldInhalt))
        End If

        code4errFieldName(cb, -1)

    End Sub
#End Region
#Region "Funktionen : GetLong, SetLong"
    ' ------------------------------------------------------------
    ''' <summary>
    ''' Liefert den Inhalt des Long-Ganzzahlenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' Der Inhalt wird als Integer wiedergegeben. <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/>  
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <returns>Integer</returns>
    Public Function GetLongFeld(ByRef db As Integer, ByVal strFeldName As String) As Integer
        Dim iFeld As Integer
        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
            GetLongFeld = 0
        Else
            GetLongFeld = f4long(iFeld)
        End If
        code4errFieldName(cb, -1)


    End Function

    ''' <summary>
    ''' Setzt den Inhalt des Long-Ganzzahlenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' auf den angegebenen Integerwert <code>iFeldinhalt</code>.<br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/> 
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <param name="iFeldInhalt">einzusetzender Integer</param>
    Public Sub SetLongFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal iFeldInhalt As Integer)
        Dim iFeld As Integer

        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
        Else
            f4assignLong(iFeld, iFeldInhalt)
        End If

        code4errFieldName(cb, -1)

    End Sub
    ''' <summary>
    ''' Addiert zum Inhalt des Long-Ganzzahlenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' den angegebenen Integerwert <code>iFeldinhalt</code>.<br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/> 
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <param name="iFeldInhalt">einzusetzender Integer</param>
    Public Sub AddLongFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal iFeldInhalt As Integer)
        Dim iFeld As Integer
        Dim iAlterInhalt As Long

        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
        Else
            iAlterInhalt = f4long(iFeld)
            ' The sum is formed as Long, so the addition cannot overflow. CInt throws
            ' OverflowException when the result leaves Integer range, e.g. 2,147,483,000 + 1,000,
            ' and the field then stays unchanged.
            f4assignLong(iFeld, CInt(iAlterInhalt + iFeldInhalt))
        End If

        code4errFieldName(cb, -1)

    End Sub

#End Region
#Region "Funktionen : GetInt, SetInt"
    ' ------------------------------------------------------------
    ''' <summary>
    ''' Liefert den Inhalt des Inhalt des <code>Integer-</code>Feldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' Der Inhalt wird als <code>integer</code> wiedergegeben. <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/>
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <returns>Integer</returns>
    Public Function GetIntFeld(ByRef db As Integer, ByVal strFeldName As String) As Integer
        Dim iFeld As Integer
        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
            GetIntFeld = 0
        Else
            ' This reads with f4long exactly like GetLongFeld.
            GetIntFeld = f4long(iFeld)
        End If
        code4errFieldName(cb, -1)


    End Function
    ''' <summary>
    ''' Setzt den Inhalt des <code>Integer-</code>Feldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' auf den angegebenen Integerwert <code>iFeldinhalt</code>. <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/>
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <param name="iFeldInhalt">einzusetzender Integer</param>
    Public Sub SetIntFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal iFeldInhalt As Integer)
        Dim iFeld As Integer

        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
        Else
            f4assignLong(iFeld, iFeldInhalt)
        End If

        code4errFieldName(cb, -1)

    End Sub

    ''' <summary>
    ''' Addiert zum Inhalt des Integer-Ganzzahlenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' den angegebenen Integerwert <code>iFeldinhalt</code>.<br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/>
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <param name="iFeldInhalt">einzusetzender Integer</param>
    Public Sub AddIntFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal iFeldInhalt As Integer)
        Dim iFeld As Integer
        Dim iAlterInhalt As Long

        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
        Else
            iAlterInhalt = f4long(iFeld)
            ' The same Long sum and CInt range check apply as in AddLongFeld.
            f4assignLong(iFeld, CInt(iAlterInhalt + iFeldInhalt))
        End If

        code4errFieldName(cb, -1)

    End Sub
#End Region
#Region "Funktionen : GetUInt64, SetUInt64"
    ' ------------------------------------------------------------
    ''' <summary>
    ''' Liefert den Inhalt des 14-stelligen Datenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' Der Inhalt wird als <code>UInt64</code> wiedergegeben. <br/>
    ''' Der Inhalt wird als String gelesen und nach <code>uInt64</code> umcodiert. <br/> 
    ''' Leerzeichen <b>am Anfang und Ende werden entfernt</b>. <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/>  
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <returns>UInt64</returns>
    Public Function GetUInt64Feld(ByRef db As Integer, ByVal strFeldName As String) As ULong
        Dim iFeld As Integer
        Dim strFeld As String
        GetUInt64Feld = 0UL
        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
        Else
            strFeld = Trim(f4str(iFeld))
            ' Blank or non-numeric text returns 0. IsNumeric also accepts text such as "-5" or
            ' "1.5", which TryParse rejects, and TryParse then sets the result to 0.
            If strFeld <> String.Empty AndAlso IsNumeric(strFeld) Then
                UInt64.TryParse(strFeld, GetUInt64Feld)
            End If
        End If

        code4errFieldName(cb, -1)

    End Function
    ''' <summary>
    ''' Setzt den Inhalt des 14-stelligen Datenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' auf den angegebenen Integerwert <code>iFeldinhalt</code>. <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/> 
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <param name="iFeldInhalt">einzusetzender UInt64</param>
    Public Sub SetUInt64Feld(ByRef db As Integer, ByVal strFeldName As String, ByVal iFeldInhalt As ULong)
        Dim iFeld As Integer

        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
        Else
            ' ToString writes plain digits with no separators, e.g. 12345678901234 becomes
            ' "12345678901234".
            f4assign(iFeld, iFeldInhalt.ToString())
        End If

        code4errFieldName(cb, -1)

    End Sub
#End Region
#Region "Funktionen : GetBool, SetBool"
    ''' <summary>
    ''' Liefert den Inhalt des Logischen Datenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' Der Inhalt wird als <code>boolean-</code>wert wiedergegeben. <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/>  
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <returns>boolean</returns>
    Public Function GetBoolFeld(ByRef db As Integer, ByVal strFeldName As String) As Boolean
        Dim iFeld As Integer

        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
            GetBoolFeld = False
        ElseIf UCase(f4str(iFeld)) = "T" Or UCase(f4str(iFeld)) = "Y" Then
            ' Only "T" or "Y", in either case, reads as True. Blank, "F", "N" and any other
            ' content read as False.
            GetBoolFeld = True
        Else
            GetBoolFeld = False
        End If

        code4errFieldName(cb, -1)

    End Function
    ''' <summary>
    ''' Setzt  den Inhalt des logischen Datenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' auf den angegebenen <code>boolean-</code> Wert <code>bFeldinhalt</code>. <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/> 
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <param name="bFeldInhalt">einzusetzender Boolean-Wert</param>
    Public Sub SetBoolFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal bFeldInhalt As Boolean)
        Dim iFeld As Integer
        Dim strFeldinhalt As String
        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
        Else
            ' Always writes "T" or "F", so a stored "Y" becomes "T" when the value is written
            ' back.
            If bFeldInhalt Then
                strFeldinhalt = "T"
                f4assign(iFeld, strFeldinhalt)
            Else
                strFeldinhalt = "F"
                f4assign(iFeld, strFeldinhalt)
            End If
        End If

        code4errFieldName(cb, -1)

    End Sub
#End Region
#Region "Funktionen : GetReal, SetReal"
    ' ------------------------------------------------------------
    ''' <summary>
    ''' Liefert den Inhalt des Gleimmtkommazahlenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' Der Inhalt wird als <code>double</code> wiedergegeben. <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/>  
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <returns>Double</returns>
    Public Function GetDoubleFeld(ByRef db As Integer, ByVal strFeldName As String) As Double
        Dim iFeld As Integer

        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
            GetDoubleFeld = 0
        Else
            GetDoubleFeld = f4double(iFeld)
        End If

        code4errFieldName(cb, -1)
    End Function
    ''' <summary>
    ''' Setzt  den Inhalt des Gleimmtkommazahlenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' auf den angegebenen <code>double</code>-Wert <code>dFeldinhalt</code> <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/>  
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <param name="dFeldInhalt">einzusetzender Double-Wert</param>
    ''' <remarks></remarks>
    ''' <history></history>
    Public Sub SetDoubleFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal dFeldInhalt As Double)
        Dim iFeld As Integer

        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
        Else
            f4assignDouble(iFeld, dFeldInhalt)
        End If

        code4errFieldName(cb, -1)

    End Sub
    ''' <summary>
    ''' Addiert zum Inhalt des Gleimmtkommazahlenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' den angegebenen <code>double</code>-Wert <code>dFeldinhalt</code> <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/>  
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <param name="dFeldInhalt">einzusetzender Double-Wert</param>
    ''' <remarks></remarks>
    ''' <history></history>
    Public Sub AddDoubleFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal dFeldInhalt As Double)
        Dim iFeld As Integer
        Dim dAlterInhalt As Double

        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
        Else
            dAlterInhalt = f4double(iFeld)
            f4assignDouble(iFeld, CDbl(dAlterInhalt + dFeldInhalt))
        End If

        code4errFieldName(cb, -1)

    End Sub
#End Region
#Region "Funktionen : GetDate, SetDate"
    ''' <summary>
    ''' Liefert den Inhalt des Datum-Datenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' Der Inhalt wird als <code>Date</code> wiedergegeben. <br/>
    ''' Der Inhalt wird als String gelesen und nach <code>Date</code>  umcodiert. <br/> 
    ''' Der Zugriff wird über den Alias vorgenommen. <br/>  
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <returns>Date</returns>
    Public Function GetDateFeld(ByRef db As Integer, ByVal strFeldName As String) As Date
        Dim iFeld As Integer
        Dim strFeld As String

        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
            ' A missing field yields the current date and time, while an empty date yields
            ' Date.MinValue.
            GetDateFeld = DateAndTime.Now
        Else
            strFeld = f4str(iFeld)
            ' Eight blanks, or any text whose Val is 0 such as "00000000", count as empty. Both
            ' map to Date.MinValue, the value SetDateFeld writes back as eight blanks.
            If strFeld = "        " Or Val(strFeld) = 0 Then
                GetDateFeld = Date.MinValue
            Else
                ' DateSerial rolls over out-of-range parts instead of failing, e.g. month 13 of
                ' 2023 gives January 2024.
                GetDateFeld = DateSerial(CInt(date4year(strFeld)), CInt(date4month(strFeld)), CInt(date4day(strFeld)))
            End If
        End If

        code4errFieldName(cb, -1)

    End Function
    ''' <summary>
    ''' Setzt  den Inhalt des Datums-Datenfeldes <code>strFeldName</code> in Datentabelle <code>db</code> <br/>
    ''' auf den angegebenen Datumswert <code>dFeldinhalt</code>. <br/>
    ''' Der Zugriff wird über den Alias vorgenommen. <br/>  
    ''' Hintergrundvariablen:<list type="bullet">
    ''' <item>cb</item>
    ''' </list> 
    ''' </summary>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    ''' <param name="dFeldInhalt">einzusetzender Datumswert</param>
    Public Sub SetDateFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal dFeldInhalt As Date)
        Dim iFeld As Integer
        Dim strFeldinhalt As String
        code4errFieldName(cb, 0)

        ' RECORD-BUFFER EINLESEN
        iFeld = d4field(db, strFeldName)
        If iFeld = 0 Then
            MsgBox("Feld """ & strFeldName & """ in Datei """ & d4alias(db) & """ nicht gefunden !")
        Else
            ' Date.MinValue is the empty-date marker and is stored as eight blanks, matching
            ' GetDateFeld.
            If dFeldInhalt = Date.MinValue Then
                strFeldinhalt = "        "
                f4assign(iFeld, strFeldinhalt)
            Else
                ' Only the date part is stored, e.g. 5 March 2024 14:30 becomes "20240305".
                strFeldinhalt = dFeldInhalt.ToString("yyyyMMdd")
                f4assign(iFeld, strFeldinhalt)
            End If
        End If

        code4errFieldName(cb, -1)

    End Sub
#End Region
#Region "Funktionen : GibtEsFeld, Oeffne"
    ''' <summary>
    ''' prüft ob das angegebene Feld in der Datentabelle existiert<br/>
    ''' <list type="bullet">
    ''' <item>die Variable <code>strFeldName</code> kann ein STRING oder ein Literal sein (z.B. "kuname1")</item>
    ''' </list>
    ''' </summary>
    ''' <returns>Ergebnis ist <code>true, wenn Feld in Datentabelle existiert</code>,  
    ''' <code>false,wenn Feld in Datentabelle nicht existiert </code></returns>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    ''' <param name="strFeldName">String-Key für das Feld inder Tabelle</param>
    Function GibtEsFeld(ByRef db As Integer, ByVal strFeldName As String) As Boolean
        Dim i As Integer

        code4errFieldName(cb, 0)

        i = d4field(db, strFeldName)
        If i = 0 Then
            GibtEsFeld = False
        Else
            GibtEsFeld = True
        End If

        ' Like the getters, this restores -1 regardless of the earlier setting.
        code4errFieldName(cb, -1)
    End Function
    '----------------------------------------------------
    ''' <summary>
    ''' öffnet die angegebenen Datei im angegebenen Pfad, falls diese existiert, und gibt die Nummer der Tabelle zurück<br/>
    ''' <list type="bullet">
    ''' <item> Sperrversuche lösen einen Hinweisdialog und eine Meldung in der Datei sperrmeldung.txt aus.</item>
    ''' <item> Defekte Dateien werden repariert. </item>
    ''' </list>
    ''' </summary>
    ''' <returns>gibt die Nummer der geöffneten Tabelle zurück.<br/> 
    ''' Falls die Tabelle nicht geöffnet werden konnte,wird 0 zurückgegeben.</returns>
    ''' <param name="cb">Nummer des Clipper-Environments (immer <code>cb</code>)</param>
    ''' <param name="cDateiName">Dateiname ohne Extension</param>
    ''' <param name="cPfad">kompletter Pfadname ohne Dateiname </param>
    ''' <param name="Warten">bei gesperrter Datei den Dialog zum erneuten Öffnen anzeigen</param>
    Function Oeffne(ByVal cb As Integer, ByVal cDateiName As String, ByVal cPfad As String, Optional ByVal Warten As Boolean = True) As Integer
        'wenn iHandle = 0 gleich False für die Abfrage <if iHandle> usw.
        Dim iHandle As Integer
        Dim iFehler As Short
        Dim bAbbruch As Boolean
        Dim frmGesperrt As frmDateiGesperrt
        Dim Datei As FileInfo

        ' Workaround Problem Access map
        If UCase(eigene_Extensions.Right(cDateiName, 4)) = ".DBF" Then
            ' ".dbf" is appended below, so a name passed with the extension in any case is reduced
            ' to the bare name first.
            cDateiName = eigene_Extensions.Left(cDateiName, Len(cDateiName) - 4)
        End If

        'Tabelle nur öffnen, falls Datei existiert
        Datei = New FileInfo(cPfad + cDateiName + ".dbf")
        ' cPfad is concatenated directly, so it must end with a path separator or be empty.
        If Datei.Exists Then

            'jetzt die Meldung unterdrücken, die Tabellen selbst sollen ruhig geholt werden
            Dim h As Short = code4errOff(cb, 1)
            ' Only this first attempt runs with error messages off. h restores the previous
            ' setting, and the reopens below run under that setting.
            iHandle = d4open(cb, cPfad + cDateiName)
            code4errOff(cb, h)


            ' The error code left by d4open decides the path. 0 and 70 jump to the lock loop,
            ' which does nothing for 0. -200 tries a repair, and any other code gets one plain
            ' retry.
            iFehler = code4errorCode(cb, -5)
            Select Case iFehler
                Case 0, 70
                    GoTo A75
                Case -200 'Datei defekt!
                    'Defekte Dateien reparieren falls Programm vorhanden
                    If GibtEsDatei("korrdb.exe") Then

                        ' Reparatur unter Dosbox für x64 vornehmen.
                        If Environment.Is64BitOperatingSystem Then
                            If GibtEsDatei("korrdb64.bat") Then
                                ' The repair is waited for, so the reopen below reads the repaired file.
                                Process.Start("dosbox.exe", "-conf emulat64.his -c " & Chr(34) & "korrdb64.bat " + cPfad + cDateiName & Chr(34)).WaitForExit()
                                Application.DoEvents()
                            Else
                                MsgBox("Datei " & cPfad & cDateiName & ".dbf ist defekt und kann nicht repariert werden, da das Programm für die Korrektur unter 64-bit nicht vorhanden ist.")
                            End If

                        Else
                            'altes Programm löschen falls vorhanden
                            LoescheDatei(cgDateiPfad & "korrdb.exe", Nothing)
                            'frisches Programm nach cgDateiPfad kopieren
                            DateiKopieren("korrdb.exe", cgDateiPfad & "korrdb.exe", Nothing)
                            ' korrdb.exe receives only the file name, with cgDateiPfad as its
                            ' working directory. The 64-bit branch passes cPfad + cDateiName
                            ' instead.
                            Process.Start(New ProcessStartInfo(cgDateiPfad & "korrdb.exe", cDateiName) With {.WorkingDirectory = cgDateiPfad}).WaitForExit()
                            'korrdb.exe has finished here, so the exe can be deleted and the table reopened
                            Application.DoEvents()
                            LoescheDatei(cgDateiPfad & "korrdb.exe", Nothing)
                        End If
                    End If
                    ' Clearing the error code first lets the lock check after A75 see only the
                    ' result of this reopen. The reopen happens whether or not a repair program
                    ' was found.
                    code4errorCode(cb, 0)
                    iHandle = d4open(cb, cPfad + cDateiName)

                Case Else
                    code4errorCode(cb, 0)
                    iHandle = d4open(cb, cPfad + cDateiName)
            End Select
A75:
            ' Falls die Datei gesperrt ist, einen Dialog zum erneuten Starten des Öffnungs-
            ' versuches anzeigen ausser Benutzer brich Abfrage ab

            bAbbruch = False
            ' The loop runs only for code 70 and only when Warten is True. Each pass logs, shows
            ' the modal dialog and reopens, and the loop ends when the lock clears or the user
            ' cancels.
            Do While code4errorCode(cb, -5) = 70 And bAbbruch = False And Warten = True
                ' Meldung ausgeben
                Dim Inform As New System.IO.FileInfo("sperrmeldung.txt")
                Dim SW As System.IO.StreamWriter

                SW = Inform.AppendText()
                SW.Write(Now.ToShortDateString() + " " + Now.ToLongTimeString() + " " + cDateiName + vbNewLine)
                SW.Flush()
                SW.Close()

                ' Dialog starten
                frmGesperrt = New frmDateiGesperrt()
                frmGesperrt.LabelDateiname.Text = cDateiName
                frmGesperrt.ShowDialog()
                bAbbruch = frmGesperrt.bAbbruch
                frmGesperrt.Close()
                frmGesperrt.Dispose()

                code4errorCode(cb, 0)
                iHandle = d4open(cb, cPfad + cDateiName)

            Loop
            ' Returns 0 when the user cancelled or the table is still locked, which includes the
            ' Warten = False case. After other errors, iHandle is returned as the last d4open left
            ' it.
            If bAbbruch Or code4errorCode(cb, -5) = 70 Then Return 0
            Return iHandle

        Else
            MessageBox.Show("Die Datei " & cPfad & cDateiName & " wurde nicht gefunden !")
            Return 0
        End If

    End Function
#End Region
#Region "Funktionen : AZ2Datum, DBFKopieren, ErzeugeDBFKopie, CopyFields"
    ''' <summary>
    ''' ermittelt aus der Differenz zu 1992-1-1 00:00 in Sekunden ein Datum <br/>
    ''' </summary>
    ''' <param name="AZ">4 Zeichen langer AZ-Wert (niederwertigstes Byte zuerst)</param>
    ''' <returns>DATETIME</returns>
    ''' <remarks></remarks>
    Function AZ2Datum(ByVal AZ As String) As Date
        Dim c1, c2, c3, c4 As Integer
        Dim Wert As Long

        ' AZ needs at least four characters. Otherwise Mid returns "" and Asc("") throws
        ' ArgumentException.
        c1 = Asc(Mid(AZ, 1, 1))
        c2 = Asc(Mid(AZ, 2, 1))
        c3 = Asc(Mid(AZ, 3, 1))
        c4 = Asc(Mid(AZ, 4, 1))

        ' This is little-endian seconds since 1992-01-01 00:00. For example, character codes 128,
        ' 81, 1, 0 give 86400, which is 1992-01-02 00:00. The inner terms stay within Integer
        ' range (at most 16,777,215) before the Long multiply.
        Wert = (((c4 * 256 + c3) * 256 + c2) * 256L) + c1
        Return New DateTime(1992, 1, 1).AddSeconds(Wert)
    End Function
    '----------------------------------------------------
    ''' <summary>
    ''' überträgt die Sätze der Originaltabelle an die Kopie<br/>
    ''' <list type="bullet">
    ''' <item>Es werden nur Felder übertragen, die in beiden Tabellen den gleichen Namen haben.</item>
    ''' <item>Die Originaltabelle wird Satz für Satz durchlaufen und Feld für Feld in einen neuen Satz der Kopie übertragen.</item>
    ''' <item>Bei <code>KomplettUebertragen=true</code> werden alle Sätze übertragen, gelöschte Sätze werden auch in der Kopie gelöscht.</item> 
    ''' <item>Bei <code>KomplettUebertragen=false</code> werden nur Sätze übertragen, deren AZ nach dem Tag <code>SaetzeAbAZDatum</code> liegt.</item>
    ''' </list>
    ''' </summary>
    ''' <param name="dbOrg">Nummer der Datentabelle (=Datei) des Originals</param>
    ''' <param name="dbKopie">Nummer der Datentabelle (=Datei) der Kopie</param>
    ''' <param name="SaetzeAbAZDatum">Datums-Kriterium für das AZ-Feld</param>
    ''' <param name="KomplettUebertragen">steuert, ob alle Sätze übertragen werden sollen.</param>
    ''' <param name="AddLog">Klasse zum Schreiben in ein Fehlerprotokoll</param>
    ''' <param name="ProgressBar">Steuerelement zum Anzeigen der Fortschrittanzeige beim Kopieren, falls vorhanden</param>
    ''' <param name="Label">Steuerelement zum Anzeigen der aktuellen Satznummer beim Kopieren, falls vorhanden</param>
    ''' <param name="lAbbruch">bricht das Kopieren ab, sobald er auf true gesetzt wird</param>
    ''' <param name="AZIndexGeoeffnet">signalisiert, ob der AZ-Index geöffnet ist; dann wird mit <code>d4seek</code> direkt auf das Datum positioniert.</param>
    ''' <returns>Anzahl der eingefügten Sätze (Anhängen !)</returns>
    ''' <remarks></remarks>
    ''' <history> 18.05.2009 Tag 0 in 1992
    '''</history> 
    Public Function DBFKopieren(ByVal dbOrg As Long, ByVal dbKopie As Long, ByVal SaetzeAbAZDatum As Date, ByVal KomplettUebertragen As Boolean, ByVal AddLog As CTxtProtokoll, ByRef ProgressBar As System.Windows.Forms.ProgressBar, ByRef Label As System.Windows.Forms.Label, ByRef lAbbruch As Boolean, ByVal AZIndexGeoeffnet As Boolean) As Long
        Dim strAZ As String = ""

        Dim lAZDate As Long
        Dim lStartDate As Long
        Dim lAZOrg As Long
        Dim lAZFeld As Long

        Dim strMemo As String
        Dim lolAZOrg As Short
        Dim lolAZOrg2 As Short
        Dim llAZOrg As Short
        Dim lhlAZOrg As Short


        Dim lAnzEingefügterSätze As Long = 0
        Dim erg As Short
        Dim i As Short
        Dim iAnzahlSaetze As Integer
        Dim iZaehler As Integer
        Dim iProgrammiererModus As Integer = 100
        Dim iFehlerAlt As Short
        Dim dbFieldKopie() As Long
        Dim dbFieldOrig() As Long
        Dim FieldIsMemo() As Boolean
        Dim lSatzNr As Long
        Dim bSatzNrAufKopie As Boolean


        iFehlerAlt = code4errFieldName(cb, 0)
        ' With no fields, MaxField is -1, the arrays stay empty and no field is copied.
        Dim MaxField As Integer = d4numFields(dbOrg) - 1
        ReDim dbFieldKopie(MaxField)
        ReDim dbFieldOrig(MaxField)
        ReDim FieldIsMemo(MaxField)
        For i = 0 To MaxField
            ' dbFieldKopie holds the field handles of dbOrg. dbFieldOrig holds the handle of the
            ' same-named field in dbKopie, or 0 when dbKopie lacks it. The copy loop reads from
            ' the first and writes to the second.
            dbFieldKopie(i) = d4fieldJ(dbOrg, i + 1)
            dbFieldOrig(i) = d4field(dbKopie, f4name(dbFieldKopie(i)))
            ' Type 77 selects the memo path, which copies through f4memoStr and f4memoAssign
            ' instead of f4assignField.
            If f4type(dbFieldKopie(i)) = 77 Then
                FieldIsMemo(i) = True
            Else
                FieldIsMemo(i) = False
            End If
        Next


        'Das AZ-Feld darf nur bei Komplettübertragung fehlen
        If Not KomplettUebertragen Then
            lAZFeld = d4field(dbOrg, "AZ")
            If lAZFeld = 0 Then
                AddLog.WriteLine("---------- ACHTUNG ---------- Originaldatei hat kein AZ-Feld !", False, 1, False)
                erg = code4errFieldName(cb, iFehlerAlt)
                Return 0
            End If
        End If

        'Hat die Kopie ein Feld satznr, wird die Satznummer des Originals eingetragen
        If GibtEsFeld(dbKopie, "satznr") Then
            bSatzNrAufKopie = True
        End If

        'Der TAG0 ist der 01.01.1992
        lStartDate = DateDiff(DateInterval.Day, DateSerial(1992, 1, 1), SaetzeAbAZDatum)
        If lStartDate < 0 Then lStartDate = 0
        ' The threshold is the start of the day after SaetzeAbAZDatum, in AZ seconds. For example,
        ' 1992-01-10 gives 9 days and lAZDate = 10 × 86400 = 864000. Dates before 1992 are clamped
        ' to day 0, which gives 86400.
        lAZDate = (lStartDate + 1) * CLng(86400)
        erg = d4bottom(dbOrg)

        'Anzahl der Sätze für die Progressbar
        iAnzahlSaetze = d4recNo(dbOrg)
        If Not ProgressBar Is Nothing Then
            ProgressBar.Minimum = 1
            ' The update interval below is at least 100 records. For 1,000,000 records, CInt(200)
            ' * 10 gives 2000.
            ProgressBar.Maximum = iAnzahlSaetze
        End If

        'Anzeige nur alle iProgrammiererModus Sätze aktualisieren
        iProgrammiererModus = globale_Funktionen.max(100, CInt(iAnzahlSaetze / 5000) * 10)

        'Wenn AZ-Index geöffnet wurde, direkt auf das Datum positionieren
        If AZIndexGeoeffnet And (Not KomplettUebertragen) Then
            ' The seek result is discarded and erg is forced to 0, so the loop starts wherever
            ' d4seek left the pointer, whether the match was exact or not. The index key must
            ' compare against a "yyyyMMdd" string.
            erg = d4seek(dbOrg, SaetzeAbAZDatum.ToString("yyyyMMdd"))
            erg = 0
        Else

            erg = d4top(dbOrg)
        End If

        ' ******************** Schleife für das ganze File
        Do While erg = 0
            ' Aktuelles AZ aus Originaltabelle holen und aus den 4 Bytes zu einer Zahl lAZOrg umrechnen
            If Not KomplettUebertragen Then
                ' strAZ and lAZOrg are read only in partial mode. In complete mode they stay ""
                ' and 0, and the copy condition passes through KomplettUebertragen alone.
                strAZ = f4str(lAZFeld)
                lolAZOrg = CShort(Asc(Mid(strAZ, 1, 1)))
                lolAZOrg2 = CShort(Asc(Mid(strAZ, 2, 1)))
                llAZOrg = CShort(Asc(Mid(strAZ, 3, 1)))
                lhlAZOrg = CShort(Asc(Mid(strAZ, 4, 1)))
                Try
                    ' A failure here sets the AZ to lAZDate, which meets the threshold, so the
                    ' record is copied.
                    lAZOrg = ((((lhlAZOrg * 256) + llAZOrg) * 256) + lolAZOrg2) * 256L + lolAZOrg
                Catch
                    lAZOrg = lAZDate
                    If Not AddLog Is Nothing Then
                        AddLog.WriteLine("kaputtes AZ-Feld !", True, 1, False)
                    End If
                End Try
            End If

            ' Prozentanzeige
            Try
                ' Exceptions from the controls, such as a Value outside Minimum..Maximum, are
                ' swallowed so that copying continues.
                If (Not ProgressBar Is Nothing) AndAlso (iZaehler >= iProgrammiererModus) Then
                    ProgressBar.Value = d4recNo(dbOrg)
                End If
                If (Not Label Is Nothing) AndAlso (iZaehler >= iProgrammiererModus) Then
                    Label.Text = CStr(d4recNo(dbOrg))
                End If
            Catch
            End Try
            ' nur geänderte Sätze (oder bei Komplettübertragung alle) kopieren
            If (lAZOrg >= lAZDate) And strAZ <> "    " Or KomplettUebertragen Then
                ' "And" binds tighter than "Or", so in partial mode a record is copied when its AZ
                ' reaches lAZDate and is not four blanks. Four blanks would decode to 0x20202020 =
                ' 538,976,288 seconds, which is late January 2009, and would pass most thresholds
                ' without this test.
                lAnzEingefügterSätze = lAnzEingefügterSätze + 1
                ' Append blank record in die Tabelle
                lSatzNr = d4recNo(dbOrg)
                ' d4appendBlank makes the new record current in dbKopie, so the deletion flag,
                ' satznr and the fields below all go to it.
                d4appendBlank(dbKopie)

                ' waren in der Originaldatei die Sätze gelöscht, hier auch !!!!
                If d4deleted(dbOrg) <> 0 Then d4delete(dbKopie)


                ' Satznummer des Originals eintragen
                If bSatzNrAufKopie Then
                    ' lSatzNr was taken before the append, so it is the position of the source
                    ' record in dbOrg.
                    SetIntFeld(dbKopie, "satznr", lSatzNr)
                End If

                For i = 0 To MaxField
                    If dbFieldOrig(i) <> 0 Then
                        If FieldIsMemo(i) Then
                            strMemo = f4memoStr(dbFieldKopie(i))
                            f4memoAssign(dbFieldOrig(i), strMemo)
                        Else
                            f4assignField(dbFieldOrig(i), dbFieldKopie(i))
                        End If
                    End If
                Next


            End If

            'SATZZEIGER von dbOrg weitersetzen
            erg = d4skip(dbOrg, 1)
            ' Prozentanzeige
            If iZaehler >= iProgrammiererModus Then
                ' DoEvents runs only every iProgrammiererModus records. It keeps the form
                ' responsive and is where the caller's handlers can set lAbbruch.
                Application.DoEvents()
                iZaehler = 0
            Else
                iZaehler = iZaehler + 1
            End If

            ' Programm Abbruch
            If lAbbruch Then
                ' The check follows the skip, so a cancelled run stops after the record just
                ' processed.
                Exit Do
            End If
        Loop

        ' Programm Ende

        erg = code4errFieldName(cb, iFehlerAlt)
        ' The count includes records copied in deleted state.
        Return lAnzEingefügterSätze

    End Function
    '----------------------------------------------------
    ''' <summary>
    ''' erstellt von dem dbf mit der angegebenen Nummer <code>dbVon</code> eine Kopie im gewünschten Pfad <br/>
    ''' Bei <code>KomplettUebertragen=false</code> wird das Satznr-Feld hinzugefügt (bei gleichem Feldnamen mit anderem Feldtyp <b>fatal error</b>) <br/>
    ''' </summary>
    ''' <param name="dbVon">Nummer der Quell-Datentabelle (=Datei)</param>
    ''' <param name="Pfad">vollständiger Pfad nach dem Muster "C:\daten\kopie\"</param>
    ''' <param name="KomplettUebertragen">steuert, ob das Satznr-Feld hinzugefügt wird</param>
    ''' <param name="AddLog">Klasse zum Schreiben der Log-Einträge</param>
    ''' <returns>gibt die Nummer der erzeugten Kopie-Datentabelle zurück.<br/> 
    ''' Falls die Tabelle nicht erzeugt werden konnte,wird 0 zurückgegeben.</returns>
    ''' <remarks></remarks>
    Function ErzeugeDBFKopie(ByVal dbVon As Integer, ByVal Pfad As String, ByVal KomplettUebertragen As Boolean, ByVal AddLog As CTxtProtokoll) As Integer
        ' Die Kopie soll alle Felder der orginaldatei haben
        Dim o As Long
        Dim i As Integer
        Dim iFeldname As Long
        Dim sAlias As String
        Dim iZielofs As Integer

        Dim m_Struktur() As CodeBase.FIELD4INFO


        sAlias = d4alias(dbVon)

        If KomplettUebertragen Then
            'Feldanzahl ermittel für Struktur-Array
            ReDim m_Struktur(d4numFields(dbVon) - 1)
            iZielofs = 0
        Else
            'Feldanzahl ermittel für Struktur-Array
            ReDim m_Struktur(d4numFields(dbVon))
            '1. FeldName = Satznr, Type = "N", laenge = 8, 0Dez., 0Ueberlauf
            m_Struktur(0).fName = "SATZNR"
            ' SATZNR takes slot 0 and shifts every source field up by one. DBFKopieren writes the
            ' source record number into a field named satznr when the copy has one.
            m_Struktur(0).ftype = "N"
            m_Struktur(0).flength = 8
            m_Struktur(0).fdecimals = 0
            m_Struktur(0).fnulls = 0
            iZielofs = 1 'Die Zielfelder liegen um 1 höher
        End If
        For i = 0 To d4numFields(dbVon) - 1
            iFeldname = d4fieldJ(dbVon, i + 1)
            'Feld (i + 1) in die Struktur übernehmen
            m_Struktur(iZielofs).fName = f4name(iFeldname)
            ' Types, lengths and decimals are taken over unchanged, and fnulls is always 0.
            m_Struktur(iZielofs).ftype = Chr(f4type(iFeldname))
            m_Struktur(iZielofs).flength = f4len(iFeldname)
            m_Struktur(iZielofs).fdecimals = f4decimals(iFeldname)
            m_Struktur(iZielofs).fnulls = 0
            iZielofs = iZielofs + 1
        Next i

        ' Neue leere Datei erzeugen
        o = d4createData(cb, Pfad & sAlias, m_Struktur)

        ' Pfad is joined to the alias without a separator, so it needs a trailing one. On 0 the
        ' error code is logged and 0 is returned.
        If o = 0 Then
            AddLog.WriteLine("Datei >" & sAlias & "< konnte nicht erzeugt werden. Fehlercode: " & Str(code4errorCode(cb, -5)), True, 1, False)
        End If

        Return CInt(o)
    End Function

    ' ------------------------------------------------------------
    ''' <summary>
    ''' Überträgt im aktuellen Satz alle Felder der Original-dbf in die gleichnamigen Felder der Kopie-dbf.<br/>
    ''' <b>Es werden nur Felder übertragen, die in beiden Tabellen vorhanden sind !</b> <br/>
    ''' <list type="bullet">
    ''' <item>Memofelder werden als String übertragen.</item> 
    ''' </list>
    ''' </summary>
    ''' <param name="dbOrg">Nummer der Originaltabelle (=Datei)</param>
    ''' <param name="dbKopie">Nummer der Kopietabelle (=Datei)</param>
    ''' <remarks></remarks>
    Public Sub CopyFields(ByVal dbOrg As Integer, ByVal dbKopie As Integer)
        Dim ifield, kfield As Integer
        Dim iFehlerAlt As Short
        Dim strMemo As String
        Dim s As Short

        'fehlerbehandlung abstellen
        iFehlerAlt = code4errFieldName(cb, 0)

        'Alle Felder der Original-DBF durchgehen
        For s = 1 To d4numFields(dbOrg)
            ifield = d4fieldJ(dbOrg, s)
            'gleichnamiges Feld in der Kopie suchen
            kfield = d4field(dbKopie, f4name(ifield))
            ' A nonzero handle counts as True. Fields the copy lacks are skipped, and fields that
            ' exist only in dbKopie keep their content.
            If kfield Then
                If f4type(ifield) = 77 Then
                    strMemo = f4memoStr(ifield)
                    f4memoAssign(kfield, strMemo)
                Else
                    'Exchange fields
                    f4assignField(kfield, ifield)
                End If
            End If
        Next s

        'fehlerbehandlung einschalten
        code4errFieldName(cb, iFehlerAlt)

    End Sub
#End Region
#Region "Funktionen : SatzLoesch, AzSetz, GoTop, IndexErzeugen"
    ' ------------------------------------------------------------

    ''' <summary>
    ''' Löscht den Satz in der Datentabelle <code>db</code> und ruft <code>AZSetz</code> um Attribute zu setzen oder zurückzusetzen.<br/>
    '''  Alle Feldinhalte durchgehen und auf Leer setzen<br/>
    ''' Den Satz löschen<br/>
    '''  <list type="bullet">
    '''    <item>Aktuelles Datum und Zeit in AZDAT und AZZEIT schreiben</item> 
    '''  </list>
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SatzLoesch(ByVal cb As Integer, ByVal db As Integer)
        ' locale Variable definieren
        Dim s As Short

        ' alle Felder leeren
        For s = 1 To d4numFields(db)
            f4blank(d4fieldJ(db, s))
        Next s

        ' delete our current record
        d4delete(db)

        ' AZSetz runs after the blanking, otherwise the new stamp would be erased with the other
        ' fields. The deleted record thus keeps no data but a current stamp, so DBFKopieren picks
        ' it up as changed and copies it in deleted state.
        AZSetz(cb, db)

    End Sub


    '----------------------------------------------------
    ''' <summary>
    ''' <list type="bullet">
    ''' <item>Hilfsfunktion zur Kennzeichnung veränderter / neuer Sätze</item> 
    ''' <item>Setzt die AZFelder auf den Bearbeitungszeitpunkt (AZ), das Bearbeitungsdatum (AZDAT) und die Bearbeitungszeit (AZZEIT), um eine Übertragung geänderter Sätze zu ermöglichen.</item>
    ''' </list>
    ''' </summary>
    ''' <remarks></remarks>
    ''' <param name="cb">Nummer des clipper-Environments (immer <b>cb</b>)</param>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    Public Sub AZSetz(ByVal cb As Integer, ByVal db As Integer)
        ' lokale Variable definieren
        Dim iFeldFeh As Integer
        Dim iTage As Integer
        Dim iHelp As Integer
        Dim iSekunde As Integer
        Dim iMinute As Integer
        Dim iStunde As Integer
        Dim strAZString As String


        ' Feldfehlerabfang aktivieren
        iFeldFeh = code4errFieldName(cb, 0)

        ' nur wenn das Feld AZ existiert
        If d4field(db, "AZ") > 0 Then
            ' Tage seit 1.1.1992
            iTage = CInt(DateDiff(DateInterval.Day, DateSerial(1992, 1, 1), Today))

            ' Sekunden seit 1.1.1992
            iHelp = (Second(TimeOfDay)) + (Minute(TimeOfDay) * 60) + (Hour(TimeOfDay) * 3600) + (iTage * 86400)

            ' iHelp holds seconds since 1992-01-01. iTage * 86400 plus the time of day stays in
            ' Integer range only until about 19 January 2060; beyond that the addition throws
            ' OverflowException.
            iSekunde = CInt(iHelp - Int(iHelp / 256) * 256)
            iHelp = CInt(Int(iHelp / 256))

            iMinute = CInt(iHelp - Int(iHelp / 256) * 256)
            ' The steps split the count into base-256 digits, lowest first, which is the layout
            ' AZ2Datum reads back. For example, 86400 gives 128, 81, 1 and 0.
            iHelp = CInt(Int(iHelp / 256))

            iStunde = CInt(iHelp - Int(iHelp / 256) * 256)
            iHelp = CInt(Int(iHelp / 256))

            ' als 4 Bytes in das Feld schreiben
            strAZString = Chr(iSekunde) + Chr(iMinute) + Chr(iStunde) + Chr(iHelp)
            ' f4assign writes the four characters without Ansi2Oem, unlike the SetStringFeld calls
            ' below.
            f4assign(d4field(db, "AZ"), strAZString)

        End If

        ' nur wenn das Feld AZDAT existiert
        If d4field(db, "AZDAT") > 0 Then
            ' Each stamp is written only when its field exists, so a table may carry any subset of
            ' AZ, AZDAT and AZZEIT.
            SetStringFeld(db, "AZDAT", Today.ToString("yyyyMMdd"))
        End If

        ' nur wenn das Feld AZZEIT existiert
        If d4field(db, "AZZEIT") > 0 Then
            SetStringFeld(db, "AZZEIT", TimeOfDay.ToString("HHmmss"))
        End If


        ' Feldfehlerabfang wieder deaktivieren
        code4errFieldName(cb, CShort(iFeldFeh))

    End Sub

    ' ------------------------------------------------------------
    ''' <summary>
    ''' geht an den Anfang der Datentabelle
    ''' </summary>
    ''' <remarks></remarks>
    ''' <param name="db">Nummer der Datentabelle (=Datei)</param>
    Public Sub GoTop(ByRef db As Integer)
        Dim i As Short

        i = d4top(db)
        ' The loop stops at the first record not marked deleted, or when d4skip returns nonzero at
        ' the end of the file. An all-deleted table ends at end of file.
        While d4deleted(db) And i = 0
            i = d4skip(db, 1)
        End While

    End Sub
    '----------------------------------------------------
    ''' <summary>
    ''' erzeugt den Index (.ntx) für die angegebene Datei neu, falls nötig
    ''' </summary>
    ''' <param name="strPfad">absolut oder relativ z.B. "here\" oder "..\here\" oder "C:\!progs\!DAO\here\"</param>
    ''' <param name="strDateiName">ohne Extension</param>
    ''' <param name="strIndexName">ohne Extension, meist gleich wie Datei</param>
    ''' <param name="strIndexAusdruck">Indexausdruck (z.B. "st01kz + st01nr")</param>
    ''' <param name="bDialogAnzeigen">zeigt, wenn auf true gesetzt den Indexerzeugungs-Dialog an, default true</param>
    ''' <param name="bIndexDatumPruefen">prüft, ob Index älter als Datei, oder(!) nicht vorhanden ist</param>
    ''' <param name="bIndexAufbauPruefen">prüft, ob Indexaufbau gleich dem gewünschten ist</param>
    ''' <param name="bWarten">wird an Oeffne übergeben</param>
    ''' <param name="bRecNoOpt">Bei großen Tabellen ist es besser den Indexausdruck um "+STR(RECNO(),7,0)" zu ergänzen. Wenn dbf größer als x (siehe iRecOptsize)</param>
    ''' <param name="iRecOptSize">Satzanzahl, wenn die Datei größer ist soll RECNO optimiert werden</param>
    ''' <param name="strFilterAusdruck">Filterausdruck für den Index, Leerstring = kein Filter</param>
    ''' <returns>true = Index aktuell bzw. erzeugt / false = nicht erzeugt</returns>
    ''' <remarks></remarks>
    Function IndexErzeugen(ByVal strPfad As String, ByVal strDateiName As String, ByVal strIndexName As String, ByVal strIndexAusdruck As String, _
                           Optional ByVal bDialogAnzeigen As Boolean = True, _
                           Optional ByVal bIndexDatumPruefen As Boolean = False, _
                           Optional ByVal bWarten As Boolean = True, _
                           Optional ByVal bRecNoOpt As Boolean = False, _
                           Optional ByVal iRecOptSize As Integer = 10000, _
                           Optional ByVal strFilterAusdruck As String = "", _
                           Optional ByVal bIndexAufbauPruefen As Boolean = False) As Boolean
        'Nummer der geöffneten Datentabelle
        Dim lTagget As Integer
        'Rückgabewert von i4create, 0 = Fehler
        Dim iErgebnis As Integer
        Dim i4ctag4 As TAG4INFO()
        'dekl. Forminstanz für Ausgabe in separatem Fenster
        Dim IndexBildschirm As frmIndexAnzeigen
        Dim zuTunWirExistiert As Boolean = True
        Dim IndexPruef As FileInfo
        Dim bFail As Boolean = False


        ' There are two elements. Only element 0 is filled; element 1 keeps an empty name and ends
        ' the tag list passed to i4create.
        ReDim i4ctag4(1)
        IndexBildschirm = New frmIndexAnzeigen()


        ' The names and the expression are trimmed because they are concatenated into paths and
        ' compared with the stored index expression.
        strPfad = strPfad.Trim()
        strDateiName = strDateiName.Trim()
        strIndexName = strIndexName.Trim()
        strIndexAusdruck = strIndexAusdruck.Trim()


        If bIndexDatumPruefen OrElse bIndexAufbauPruefen Then
            zuTunWirExistiert = False
            ' Check if file is there
            If Not Dir(strPfad + strDateiName + ".dbf") = "" Then
                ' Index neu erzeugen, wenn er nicht existiert
                zuTunWirExistiert = Not GibtEsDatei(strPfad + strIndexName + ".ntx")
                If Not zuTunWirExistiert Then
                    If bIndexDatumPruefen Then
                        Dim dbf As FileInfo
                        dbf = New FileInfo(strPfad + strDateiName + ".dbf")
                        ' A .dbf written later than its .ntx triggers a rebuild; equal times count
                        ' as current.
                        IndexPruef = New FileInfo(strPfad + strIndexName + ".ntx")
                        ' ... , wenn die .dbf neuer ist als die .ntx
                        zuTunWirExistiert = (dbf.LastWriteTime > IndexPruef.LastWriteTime)
                    End If
                End If
                ' Holt den Index-Ausdruck aus der .ntx-Datei,
                ' damit man prüfen kann ob der aktuelle noch übereinstimmt...
                If Not zuTunWirExistiert Then
                    If bIndexAufbauPruefen Then
                        ' Each buffer holds 256 bytes but only 255 are read. The last byte
                        ' therefore stays zero, and the IndexOf calls below always find a
                        ' terminator; a short read leaves zeros as well.
                        Dim aIndexAusdruck(255) As Byte
                        Dim aUnbenutzt(5) As Byte
                        Dim aFilterAusdruck(255) As Byte
                        Dim strIndexAusdruckEx As String
                        Dim strFilterAusdruckEx As String = ""
                        Dim inpstream As System.IO.FileStream
                        ' FileShare.ReadWrite lets the header be read while other processes hold
                        ' the index open.
                        inpstream = New System.IO.FileStream(strPfad + strIndexName + ".ntx", IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                        inpstream.Seek(22, IO.SeekOrigin.Begin)
                        inpstream.Read(aIndexAusdruck, 0, 255)
                        inpstream.Read(aUnbenutzt, 0, 5)
                        inpstream.Read(aFilterAusdruck, 0, 255)
                        inpstream.Close()

                        ' Codierung herstellen, Konvertieren und auf Länge kürzen...
                        Dim aEncoding As New System.Text.ASCIIEncoding
                        ' ASCIIEncoding maps every byte above 127 to "?" before the comparisons
                        ' below.
                        strIndexAusdruckEx = aEncoding.GetString(aIndexAusdruck).ToUpper().Trim()
                        strFilterAusdruckEx = aEncoding.GetString(aFilterAusdruck).ToUpper().Trim()

                        ' Ab dem 1. #0 aus dem String entfernen
                        strIndexAusdruckEx = strIndexAusdruckEx.Substring(0, strIndexAusdruckEx.IndexOf(ControlChars.NullChar))
                        ' The filter text is cut at its first zero in the same way. Below, any
                        ' difference from strFilterAusdruck forces a rebuild even when the key
                        ' matches, and an empty filter matches only an empty stored one.
                        strFilterAusdruckEx = strFilterAusdruckEx.Substring(0, strFilterAusdruckEx.IndexOf(ControlChars.NullChar))

                        ' Fall: Nicht übereinstimmende Indexausdrücke:
                        If strIndexAusdruckEx <> strIndexAusdruck.ToUpper().Trim() Then
                            ' Fall: Indexoptimierung: ist es die optimierte version ?
                            If bRecNoOpt Then
                                ' With bRecNoOpt, the stored key may also be the requested one
                                ' plus "+STR(RECNO(),7,0)", compared case-insensitively and with
                                ' no spaces, e.g. "ST01KZ + ST01NR+STR(RECNO(),7,0)". Either form
                                ' counts as current.
                                If strIndexAusdruckEx <> strIndexAusdruck.ToUpper().Trim() + "+STR(RECNO(),7,0)" Then
                                    ' Nein: aktualisieren
                                    zuTunWirExistiert = True
                                End If
                            Else
                                ' Nein, es ist nicht der optimierte Index:
                                zuTunWirExistiert = True
                            End If
                        End If
                        '-------------------------------------------------
                        ' Für  den filterausdruck
                        zuTunWirExistiert = zuTunWirExistiert OrElse (strFilterAusdruckEx <> strFilterAusdruck.ToUpper().Trim())
                    End If
                End If
            End If
        End If
        ' Without either check flag, zuTunWirExistiert keeps its True default, so every call
        ' rebuilds. With a check flag and no .dbf present, it stays False, nothing is built and
        ' the function still returns True.
        If zuTunWirExistiert Then
            ' Bildschirmausgabe ----------------------------------------------------------------
            If bDialogAnzeigen Then
                'Ausgabe von Name und Pfad der Datei
                IndexBildschirm = New frmIndexAnzeigen()
                IndexBildschirm.LabelDatei.Text = strDateiName
                IndexBildschirm.LabelIndexdatei.Text = strIndexName
                IndexBildschirm.Show()
                IndexBildschirm.Refresh()
            End If
            '----------------------------------------------------------------------------------------

            ' Datei für die Indexerzeugung öffnen
            lTagget = Oeffne(cb, strDateiName, strPfad, bWarten)
            ' Oeffne returns 0 for a missing, locked, cancelled or unopenable table. In that case
            ' nothing is deleted and the result is False.
            If lTagget > 0 Then
                ' erst die Files löschen
                LoescheDatei(strPfad + strIndexName + ".ntx", Nothing)
                LoescheDatei(strPfad + strIndexName + ".cgp", Nothing)

                i4ctag4(0).name = strPfad + strIndexName + ".ntx"

                ' Algorithmus zum optimieren des kritischen Indexaufbaus:
                ' Falls kein +RECNO() im Index ist
                ' und falls die Satzanzahl groß ist
                ' then Key := Key + STR(RECNO(),7,0)
                If bRecNoOpt AndAlso d4recCount(lTagget) > iRecOptSize AndAlso strIndexAusdruck.ToUpper().IndexOf("STR(RECNO(),7,0)") = -1 Then
                    ' The suffix is added only when bRecNoOpt is set, the table has more than
                    ' iRecOptSize records (default 10000), and the expression lacks
                    ' STR(RECNO(),7,0) in exactly this spelling. For example, 25,000 records give
                    ' "KEY+STR(RECNO(),7,0)", which makes equal keys distinct by record number.
                    i4ctag4(0).expression = strIndexAusdruck + "+STR(RECNO(),7,0)"
                Else
                    ' sonst ohne RECNO() aufbauen
                    i4ctag4(0).expression = strIndexAusdruck
                End If
                i4ctag4(0).filter_Renamed = strFilterAusdruck

                ' i4create mit try kapseln wegen nfu-fehlermeldung

                Try
                    ' Any exception from i4create is swallowed; iErgebnis then stays 0 and the
                    ' build counts as failed.
                    iErgebnis = i4create(lTagget, "", i4ctag4)
                Catch ex As Exception
                End Try

                ' Datei wieder schliessen!
                d4close(lTagget)
                ' The table is closed first so that the partial .ntx can be deleted when i4create
                ' returned 0.
                If iErgebnis = 0 Then
                    LoescheDatei(strPfad + strIndexName + ".ntx", Nothing)
                Else
                    bFail = True
                End If
                ' und die .cgp-Datei löschen
                LoescheDatei(strPfad + strIndexName + ".cgp", Nothing)
            End If
            ' Bildschirmausgabe schliessen
            If bDialogAnzeigen Then
                IndexBildschirm.Close()
            End If
        Else
            bFail = True
        End If

        ' bFail is True when the index was already current, when no rebuild was needed, or when
        ' i4create returned a nonzero handle. It is False only when the table could not be opened
        ' or i4create failed.
        Return bFail
    End Function
#End Region
End Module
