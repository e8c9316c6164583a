#Region "Imports"
Imports Microsoft.VisualBasic
Imports System
Imports MiroRo.Misc
Imports System.Windows.Forms
Imports System.IO

#End Region

Namespace Kasse.Misc
''' <summary>
''' Whether the register and sync programs run is judged only by whether a system-wide mutex with
''' their name exists. These wrappers fix the names.
''' </summary>
Public Module Misc
	#Region "Sammel-Module für Kasse"
	'damit die Module für die Kasse einfach aufzurufen sind (Overhead...)
	Public Function PruefeObHISKasseLaeuft(ByRef strFehlermeldung As String) As Boolean
		Return TesteMutex("HISKasse")
	End Function

	Public Function HISKasseBeenden() As Boolean
		Return BeendenMutex("HISKasse beenden", "HISKasse")
	End Function
	
	#End Region 'Sammel-Module für Kasse

	#Region "Sammel-Module für HISXChange"
	'damit die Module für HISXChange einfach aufzurufen sind (Overhead...)
	Public Function PruefeObHISXChangeLaeuft() As Boolean
		Return TesteMutex("HISXChange")
	End Function

	Public Function HISXChangeBeenden() As Boolean
		Return BeendenMutex("HISXChange beenden", "HISXChange")
	End Function
	
	#End Region 'Sammel-Module für HISXChange

	#Region "Sammel-Module für Kasse"
	'damit die Module für die Kasse einfach aufzurufen sind (Overhead...)
	Public Function PruefeObHISPOSXChangeLaeuft() As Boolean
		Return TesteMutex("HISPOSXChange")
	End Function

	Public Function PruefeObHISPOSCommunicationLaeuft(ByRef strFehlermeldung As String) As Boolean
		Return TesteMutex("HISPOSCommunication")
	End Function

	Public Function HISPOSCommunicationBeenden() As Boolean
		Return BeendenMutex("HISPOSCommunication beenden", "HISPOSCommunication")
	End Function
	
	''' <summary>
	''' Unlike the others, this asks the program to stop by launching "HISPOSXChange.exe /shutdown"
	''' by bare file name. It then polls once a second, up to 10 times, about 10 seconds in all.
	''' Returns True if it was not running or has stopped, and False if it is still running after
	''' that.
	''' </summary>
	Public Function HISPOSXChangeBeenden() As Boolean
		Dim Versuch As Integer = 0
		Dim ProcessRunning As Boolean = False
		If PruefeObHISPOSXChangeLaeuft() Then
			'schliessen!
			ProcessRunning = False 'so ausgebildet, dass er auch mehrere Systeme gleichzeitig herunterfahren könnte
			dll_declare.ShellExecute(0, Nothing, """HISPOSXChange.exe""", "/shutdown", Nothing, AppWinStyle.NormalFocus)
			While ProcessRunning = False And Versuch < 10
				Versuch = Versuch + 1
				If PruefeObHISPOSXChangeLaeuft() = True Then
					Threading.Thread.Sleep(1000)
				Else
					ProcessRunning = True
				End If
			End While
		Else
			ProcessRunning = True
		End If
		Return ProcessRunning
	End Function

	public Function PruefeObHISPOSXChangeMasterLaeuft(strMutexID as String) as boolean
		Dim returnval as boolean = false
		' An empty ID uses the plain name; otherwise the ID is appended. For example, "7" checks
		' "HISPOSXChangeMaster_7", and the stop request uses "ENDE_HISPOSXChangeMaster_7".
		if strMutexID = string.Empty then
			returnval = TesteMutex("HISPOSXChangeMaster")
		Else
			returnval = TesteMutex("HISPOSXChangeMaster_" & strMutexID)
		End if
		
		return returnval
	End Function
	
	public Function HISPOSXChangeMasterBeenden(strMutexID as String) as boolean
		Dim returnval as boolean = false
		if strMutexID = string.Empty then
			returnval = BeendenMutex("ENDE_HISPOSXChangeMaster", "HISPOSXChangeMaster")
		Else
			returnval = BeendenMutex("ENDE_HISPOSXChangeMaster_" & strMutexID, "HISPOSXChangeMaster_" & strMutexID)
		End if	
		
		return returnval
	End Function
	
	#End Region 'Sammel-Module für Kasse
	
	#Region "Privat-Module"
	''' <summary>
	''' Opens the named mutex without asking for ownership. createdNew comes back True only when no
	''' other process holds that name, which is read as not running. If the constructor throws, the
	''' flag stays False and the program counts as running.
	''' </summary>
	Private Function TesteMutex(ByVal MutexName As String) As Boolean
		'Instanz dieses Mutex erzeugen, mit dem Namen
		Dim blnOwnThread As Boolean = False
		Dim artMutex As Threading.Mutex = Nothing
		Try
			artMutex = New Threading.Mutex(False, MutexName, blnOwnThread)
		Catch
			'ist Fehler gekommen, ist weder von dieser noch von der anderen Funktion ein Mutex erstellt worden...Problem!
		End Try
		
		' Without ownership, ReleaseMutex throws, and that is swallowed. The handle is closed at
		' once so this check does not itself keep the name alive and make later checks see a
		' running program.
		Try
			artMutex.ReleaseMutex()
		Catch
		End Try
		Try
			artMutex.Close()
		Catch
		End Try
		artMutex = Nothing
		Return Not blnOwnThread
	End Function
	''' <summary>
	''' Creates the stop-request mutex and keeps it open while polling MutexName once a second, up
	''' to MaxVersuche times (about 10 seconds by default). ProcessRunning ends True once the
	''' target's mutex is gone, so True means stopped.
	''' </summary>
	private Function BeendenMutex(ByVal BeendenMutexName As String, ByVal MutexName as String, Optional ByVal MaxVersuche As Integer = 10) As Boolean
		Dim blnOwnThread As Boolean = False
		Dim artMutex As  Threading.Mutex
		Dim Versuch As Integer = 0
		Dim ProcessRunning As Boolean = False
		
		'Instanz dieses Mutex erzeugen, mit dem Namen
		Try
			artMutex = New Threading.Mutex(False, BeendenMutexName, blnOwnThread)
		Catch
			'ist Fehler gekommen, ist weder von dieser noch von der anderen Funktion ein Mutex erstellt worden...Problem!
		End Try
		'------------------------------------
		'Warte, bis Mutex "MutexName" nicht mehr existiert oder die maximale Anzahl Versuche erreicht ist
		While ProcessRunning = False And Versuch < MaxVersuche
			Versuch = Versuch + 1
			'prüfe, ob Mutex "MutexName" existiert
			If TesteMutex(MutexName) = true Then
				'system läuft noch --> 1 Sekunde warten
				Threading.Thread.Sleep(1000)
			Else
				'system läuft nicht mehr
				ProcessRunning = True
			End If
		End While
		
		' The request mutex is closed after polling, whether or not the target stopped.
		Try
			artMutex.ReleaseMutex()
		Catch
		End Try
		Try
			artMutex.Close()
		Catch
		End Try
		artMutex = Nothing
		Return ProcessRunning
	End Function
	
	''' <summary>
	''' Returns True once the whole response is written to strZiel, which File.Create overwrites.
	''' Any exception is logged to strProtokollDatei when one is given, and yields False.
	''' </summary>
	Public Function downloadHTTP(ByVal strURL as String,ByVal strZiel as String,ByVal strUser as String,ByVal strPassword as String, ByRef pgProgressBar As ProgressBar, iBytesTotal as Integer, ByVal strProtokollDatei As String) as boolean
		Dim blnReturn as Boolean
		Dim blnFortschrittsbalken As Boolean = (Not pgProgressBar Is Nothing) AndAlso (iBytesTotal > 0)

        ' The process-wide protocol setting is saved here and restored in Finally, since
        ' setSecurityProtocolTlsMax changes it for every later request.
        Dim strspt As System.Net.SecurityProtocolType = System.Net.ServicePointManager.SecurityProtocol	'sichern, falls System.Net.SecurityProtocolType.Tls12 bei der Authentifizeirung Probleme herbeischaffen könnte

        Try
			MiroRo.Misc.AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(True)

			Dim webRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(strURL)
			webRequest.Method = "GET"
			If strUser <> String.Empty Then
				' Credentials are set only when a user name is given.
				webRequest.Credentials = New System.Net.NetworkCredential(strUser, strPassword)
			End If
			Using response As System.Net.HttpWebResponse = webRequest.GetResponse()
			Using objStream As Stream = response.GetResponseStream()
		
			Dim chunkSize, bytesRead as Integer
			chunkSize = 1024
			' VB array bounds are inclusive, so this holds 1025 bytes; reads use only 1024.
			Dim buffer As Byte() = new Byte(chunkSize) {}
			bytesRead = 0
			Dim iBytesRead As Integer = 0
	
			'wenn Werte übergegeben, Progressbar vorbereiten
			If blnFortschrittsbalken Then
				pgProgressBar.Minimum = iBytesRead
				pgProgressBar.Value = iBytesRead
				pgProgressBar.Maximum = iBytesTotal
			End If
			
			Using fileStream As FileStream = System.IO.File.Create(strZiel)
				bytesRead = objStream.Read(buffer, 0, chunkSize)
				iBytesRead = iBytesRead + bytesRead
				If blnFortschrittsbalken Then
					' Clamped because setting ProgressBar.Value above Maximum throws, and the
					' server may send more than iBytesTotal. Refresh repaints because this loop
					' runs without pumping messages.
					pgProgressBar.Value = Math.Min(iBytesRead, iBytesTotal)
					pgProgressBar.Refresh()
				End If
				Do While bytesRead <> 0
					fileStream.Write(buffer, 0, bytesRead)
					bytesRead = objStream.Read(buffer, 0, chunkSize)
					iBytesRead = iBytesRead + bytesRead
					If blnFortschrittsbalken Then
						pgProgressBar.Value = Math.Min(iBytesRead, iBytesTotal)
						pgProgressBar.Refresh()
					End If
				Loop
				fileStream.Close()
			End Using
			End Using
			End Using
			blnReturn = True
		Catch exc As Exception
			If strProtokollDatei <> String.Empty Then
				Dim objProtokoll As New CTxtProtokoll(strProtokollDatei, True)
				objProtokoll.WriteLine(exc.ToString(), False, 1, False)
            End If
			blnReturn = False
        Finally
            System.Net.ServicePointManager.SecurityProtocol = strspt    'falls sicher exception gefangen wurde, wieder zurück aufs Original
		End Try
		Return blnReturn
	End Function
	
	#End Region 'Privat-Module

End Module
End Namespace
