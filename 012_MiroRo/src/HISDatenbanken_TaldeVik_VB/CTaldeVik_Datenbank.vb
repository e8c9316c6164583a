Imports TaldeVik

Namespace HISDatenbanken_TaldeVik_VB
	''' <summary>
	''' Klasse fuer den Zugriff auf DBF-Dateien
	''' </summary>
	Public Class CTaldeVik_Datenbank

		''' <summary>
		''' Das Dictio enthaelt die Indexdefinitionen fuer die einzelnen Dateien. Da das Dictio vieele tausend Zeilen umfasst (sogar etliche MB), wird es beim ersten Zugriff eingelesen und
		''' bildet dann im Speicher die neue Vorlage.
		''' </summary>
		Private Structure INDEXINFO

			Public Datei As String
			Public Name As String
			Public Expression As String
			Public Filter As String
			Public Unique As Boolean
			Public Descending As Boolean
			Public Recycling As Integer
			Public RecNoOpt As Boolean
			Public IndexMandant As Boolean
		End Structure

		Private m_DBDatei As DBDatei = Nothing
		Private m_strDatenbankName As String = ""
		Private m_strDateiPfad As String = ""
		Private m_strIndexNameDefault As String = ""
		Private m_strIndexAktiv As String = ""
		Private m_bImmerOffen As Boolean = False
		Private m_bExclusive As Boolean = False
		Private m_bNurLesen As Boolean = False
		Private m_bGeoeffnet As Boolean = False
		Private m_bLocked As Boolean = False

		Private ReadOnly r4Error As Int32 = -1

		Private Shared m_bFeldRecNoOpt As Boolean = False
		Private Shared m_bFeldIstIndexMandant As Boolean = False

		''' <summary>
		''' Merkt die Indexdefinitionen im Dictio fuer den Aufbau von Indexdateien. Dies wird nur einmal pro Programmstart ausgefuehrt (wenn bislang nicht bereits erledigt)
		''' </summary>
		Private Shared m_Dictio As SortedList(Of String, List(Of INDEXINFO)) = Nothing
		Public Sub New(strDatenbankName As String, strIndexNameDefault As String)
			m_strDatenbankName = strDatenbankName
			m_strIndexNameDefault = strIndexNameDefault.ToUpper()

			' Dictio noch nicht gelesen? Datei-Indizes einlesen....
			If m_strDatenbankName.ToUpper() <> "DICTIO" Then
				' Without this guard the constructor would recurse, because leseDictio itself
				' creates a "DICTIO" instance; the catalogue file is opened without reading the
				' catalogue first.
				leseDictio()
			End If
		End Sub

		''' <summary>
		''' Das Dictio enthaelt die Indexdefinitionen fuer die einzelnen Dateien. Da das Dictio vieele tausend Zeilen umfasst (sogar etliche MB), wird es beim ersten Zugriff eingelesen und
		''' bildet dann im Speicher die neue Vorlage. Diese Funktion wird aus dem Konstruktor aufgerufen und merkt die erforderlichen Informationen.
		''' </summary>
		Public Sub leseDictio()
			' m_Dictio is assigned before DICTIO is opened, so the catalogue's own OeffneDatei,
			' which runs checkIndexList, finds an empty list rather than Nothing. Being Shared, it
			' is read once per process, and any later instance reuses it.
			If (m_Dictio Is Nothing) Then
				m_Dictio = New SortedList(Of String, List(Of INDEXINFO))

				' Komplettes Dictio in Speicher einlesen....
				Dim objDictio As New CTaldeVik_Datenbank("DICTIO", "")
				objDictio.OeffneDatei(True)

				' Dictio-Optionen setzen
				m_bFeldRecNoOpt = objDictio.GibtEsFeld("RECNO_OPT")
				m_bFeldIstIndexMandant = objDictio.GibtEsFeld("IDXMANDANT")

				objDictio.GoTop()
				While Not objDictio.EOF()
					Dim strDateiName As String = objDictio.GetStringFeldTrim("datei").ToUpper()

					' Deleted rows and rows without a file name are ignored, but Skip(1) below
					' still runs, so the loop always advances.
					If objDictio.Deleted() OrElse strDateiName = String.Empty Then
						' Nichts tun.....
					Else
						Dim ii As New INDEXINFO()
						ii.Datei = strDateiName
						' Names are stored in upper case without ".NTX", because checkIndexList
						' appends ".ntx" itself, e.g. "artikel1.ntx" becomes "ARTIKEL1".
						ii.Name = objDictio.GetStringFeldTrim("name").ToUpper().Replace(".NTX", "")
						ii.Expression = objDictio.GetStringFeldTrim("expression")
						ii.Filter = objDictio.GetStringFeldTrim("filter")
						ii.Unique = objDictio.GetBoolFeld("unique")
						ii.Descending = objDictio.GetBoolFeld("descending")
						ii.Recycling = objDictio.GetIntFeld("recycling")
						ii.RecNoOpt = m_bFeldRecNoOpt AndAlso objDictio.GetBoolFeld("recno_opt")
						ii.IndexMandant = m_bFeldIstIndexMandant AndAlso objDictio.GetBoolFeld("idxmandant")

						' Keys are upper case; several catalogue rows for the same file collect in
						' one list.
						If Not m_Dictio.ContainsKey(strDateiName) Then
							' Erster Eintrag zu dieser Dateistruktur....
							m_Dictio.Add(strDateiName, New List(Of INDEXINFO))
						End If

						' Eintrag nun der Datei hinzufuegen....
						m_Dictio(strDateiName).Add(ii)
					End If

					objDictio.Skip(1)
				End While

				objDictio.SchliesseDatei()
			End If
		End Sub

		''' <summary>
		''' Creates every index listed in the catalogue for this file whose .ntx is missing, so
		''' later select calls find their tag.
		''' </summary>
		Private Function checkIndexList() As Boolean
			If (m_Dictio.ContainsKey(m_strDatenbankName.ToUpper())) Then
				Dim strDateiPfad As String = m_strDateiPfad

				' With no own path, the existence check looks in the standard DBF folder.
				If String.Empty = strDateiPfad Then
					strDateiPfad = DBCode.GetDBF()
				End If

				For Each ii As INDEXINFO In m_Dictio(m_strDatenbankName.ToUpper())
					If (ii.Datei = m_strDatenbankName.ToUpper() AndAlso Not System.IO.File.Exists(strDateiPfad + ii.Name + ".ntx")) Then
						' Indexdatei anlegen....
						m_DBDatei.CreateIndex(m_strDateiPfad + ii.Name, ii.Expression)
					End If
				Next
			End If
		End Function

		''' <summary>
		''' Returns r4Error unless the file opened validly, otherwise the result of select.
		''' </summary>
		Public Function OeffneDatei(Optional bImmerOffen As Boolean = False, Optional strDateiPfad As String = "", Optional bExclusive As Boolean = False, Optional strIndexName As String = "", Optional bNurLesen As Boolean = False) As Int32
			OeffneDatei = r4Error

			m_bImmerOffen = bImmerOffen

			' A path equal to the standard DBF folder, ignoring case, counts as no path, so the
			' standard constructor below is used. m_strDateiPfad then keeps its previous value,
			' which is empty on a new object.
			If strDateiPfad.ToUpper() <> DBCode.GetDBF().ToUpper() Then
				m_strDateiPfad = strDateiPfad

				' The file name is appended directly, so "D:\X" becomes "D:\X\".
				If (strDateiPfad <> String.Empty AndAlso Not m_strDateiPfad.EndsWith("\")) Then
					' Pfade brauchen "\" am Schluss!
					m_strDateiPfad += "\"
				End If
			End If

			' An empty index name falls back to the default from the constructor, which is upper
			' case.
			If strIndexName = String.Empty Then
				strIndexName = m_strIndexNameDefault
			End If

			m_bExclusive = bExclusive
			m_bNurLesen = bNurLesen

			Dim iFlags As Integer = DBDatei.SHARED

			If m_bExclusive Then
				iFlags = DBDatei.EXCLUSIVE
			End If

			If m_strDateiPfad = String.Empty Then
				' Im Standard-DBF-Ordner
				m_DBDatei = New TaldeVik.DBDatei(m_strDatenbankName, iFlags, False, m_bNurLesen)
			Else
				' In anderem Ordner...
				m_DBDatei = New TaldeVik.DBDatei()
				m_DBDatei.OpenDatei(m_strDateiPfad + m_strDatenbankName, iFlags, True, False)
			End If

			' Pruefen, ob Indexdateien vorhanden sind - bei QuickInstall ggf. was anfangs nicht vorhanden sein; sonst greifen die Select-Statements nicht.....
			checkIndexList()

			' m_bGeoeffnet is only set on a valid open. All guarded methods then return their
			' defaults instead of touching m_DBDatei.
			If m_DBDatei.isValid() Then
				If strIndexName <> String.Empty Then
					OeffneDatei = m_DBDatei.select(strIndexName)
				Else
					OeffneDatei = m_DBDatei.select()
				End If

				m_strIndexAktiv = strIndexName
				m_bGeoeffnet = True
			End If
		End Function

		''' <summary>
		''' Any held lock is released before closing.
		''' </summary>
		Public Function SchliesseDatei(Optional bForceClose As Boolean = True) As Int32
			SchliesseDatei = 0
			AutoUnlock(False, m_bLocked)

			If m_bGeoeffnet Then
				' A file opened with bImmerOffen stays open unless bForceClose is set. The default
				' True makes a plain call close it.
				If Not m_bImmerOffen OrElse bForceClose Then
					SchliesseDatei = m_DBDatei.close()

					' State is only reset on success, so after a failed close the object still
					' counts as open and the close can be repeated.
					If SchliesseDatei = DBCode.__r4success Then
						m_bGeoeffnet = False
						m_bImmerOffen = False

						m_DBDatei.Dispose()
						m_DBDatei = Nothing
					End If
				End If
			End If
		End Function

		Public Function SetzeIndex(strIndexName As String) As Boolean
			SetzeIndex = False

			If m_bGeoeffnet Then
				If strIndexName = String.Empty Then
					SetzeIndex = m_DBDatei.select() = DBCode.__r4success
				Else
					SetzeIndex = m_DBDatei.select(strIndexName) = DBCode.__r4success
				End If

				If SetzeIndex Then
					m_strIndexAktiv = strIndexName.ToUpper()
				End If
			End If
		End Function

		Public Function IndexAktiv() As String
			Return m_strIndexAktiv
		End Function

		Public Function GibtEsFeld(strFeldName As String) As Boolean
			GibtEsFeld = False

			If m_bGeoeffnet Then
				Try
					' Only a position above zero counts as present; an exception counts as absent.
					GibtEsFeld = m_DBDatei.GetFeldPos(strFeldName) > 0
				Catch ex As Exception
					' Nix
				End Try
			End If
		End Function

		Public Function RecCount() As Int32
			RecCount = 0

			If m_bGeoeffnet Then
				Try
					RecCount = m_DBDatei.recCount()
				Catch ex As Exception
					' Nix
				End Try
			End If
		End Function

		''' <summary>
		''' Returns the highest n from 40 down for which prefix+n is a field, e.g. GR1..GR12 gives
		''' 12. If none exists, 40 is returned, not 0.
		''' </summary>
		Protected Function getMaxGr(strFeldPrefix As String) As Int16
			' Ermittlung der max. Gruppengroesse, ab 40, abfallend bis 1. Mehr befinden sich nicht mehr in der Datei
			Dim MaxGr As Int16 = 40

			For l = 40 To 1 Step -1
				If GibtEsFeld((strFeldPrefix + l.ToString())) Then
					MaxGr = Convert.ToInt16(l)
					Exit For
				End If
			Next

			Return MaxGr
		End Function

		Public Sub Reindex()
			' Like the navigation methods, this releases any held lock first by passing m_bLocked
			' as bForceLock.
			AutoUnlock(False, m_bLocked)

			If m_bGeoeffnet Then
				m_DBDatei.HISReindex()
			End If
		End Sub

		Public Sub pack()
			AutoUnlock(False, m_bLocked)

			If m_bGeoeffnet Then
				m_DBDatei.pack()
			End If
		End Sub


		''' <summary>
		''' Auto AZ ist noetig, wenn mehrere Prozesse auf der Datei arbeiten. Die Zaehler muessen bei jedem Schreibvorgang gem. Definion sofort aktualisiert werden, sonst gibt es AZ-Fehler.
		''' </summary>
		''' <param name="bAutoAZ">Aktuelle AZ aus Datei lesen und fortan bei jedem Schreiben aktualisieren (Multi-User) / fortan nur schreiben ohne aktualisieren (Single-User)?</param>
		''' <returns>true, wenn es geklappt hat.</returns>
		Public Function SetAutoAZ(bAutoAZ As Boolean) As Boolean
			SetAutoAZ = False

			If m_bGeoeffnet Then
				Try
					SetAutoAZ = m_DBDatei.SetAutoAZ(bAutoAZ)
				Catch ex As Exception
					' Nix
				End Try
			End If
		End Function

		Public Function SchreibeAZ() As Int32
			If Not m_bGeoeffnet Then Return r4Error
			Dim bWurdeLocked As Boolean = AutoLock()

			SchreibeAZ = m_DBDatei.SchreibeAZ()

			AutoUnlock(bWurdeLocked, False)
		End Function

		Public Function Lock() As Boolean
			Lock = False

			If m_bGeoeffnet Then
				' m_bLocked mirrors the result of HISLock, so a failed lock leaves the object
				' unlocked.
				m_bLocked = m_DBDatei.HISLock()
				Lock = m_bLocked
			End If
		End Function

		Public Function Unlock() As Boolean
			Unlock = False

			If m_bGeoeffnet AndAlso m_bLocked Then
				Unlock = m_DBDatei.unlock() = DBCode.__r4success

				If Unlock Then
					m_bLocked = False
				End If
			End If
		End Function

		''' <summary>
		''' Returns True only if this call took the lock. If the caller already holds one, it
		''' returns False, so the matching AutoUnlock(bWurdeLocked, False) leaves the caller's lock
		''' in place.
		''' </summary>
		Public Function AutoLock() As Boolean
			AutoLock = False

			If m_bGeoeffnet AndAlso Not m_bLocked Then
				m_bLocked = m_DBDatei.HISLock()
				AutoLock = m_bLocked
			End If
		End Function

		''' <summary>
		''' Releases only when bAutoLocked (the lock came from AutoLock) or bForceLock is set. Write
		''' methods pass (bWurdeLocked, False); movement methods pass (False, m_bLocked) to drop any
		''' lock.
		''' </summary>
		Public Function AutoUnlock(bAutoLocked As Boolean, bForceLock As Boolean) As Boolean
			AutoUnlock = False

			If m_bGeoeffnet AndAlso m_bLocked Then
				If bAutoLocked OrElse bForceLock Then
					AutoUnlock = m_DBDatei.unlock() = DBCode.__r4success

					If AutoUnlock Then
						m_bLocked = False
					End If
				End If
			End If
		End Function

		Public Function AppendBlank() As Int32
			AppendBlank = r4Error
			AutoUnlock(False, m_bLocked)

			If m_bGeoeffnet Then
				AppendBlank = m_DBDatei.NeuAppend()
			End If
		End Function

		Public Function SatzLoesch() As Int32
			SatzLoesch = r4Error
			If Not m_bGeoeffnet Then Return r4Error

			Dim bWurdeLocked As Boolean = AutoLock()

			SatzLoesch = m_DBDatei.LoeschSatz()

			AutoUnlock(bWurdeLocked, False)
		End Function

		Public Function Flush() As Int32
			Flush = r4Error

			If m_bGeoeffnet Then
				Flush = m_DBDatei.flush()
			End If
		End Function

		Public Function Suche(strString As String) As Boolean
			Suche = False
			AutoUnlock(False, m_bLocked)

			If m_bGeoeffnet Then
				Suche = m_DBDatei.HISSeek(strString) = DBCode.__r4success

				' On a miss the cursor is put past the last record, as in GoLeer, so it never
				' rests on a neighbouring record.
				If Not Suche Then
					GoBottom()
					Skip(1)
				End If
			End If
		End Function

		''' <summary>
		''' Sucht im aktuellen HIS-Index nach einem String bzw. Record
		''' </summary>
		''' <param name="strString">Zeichenkette als Referenz fuer den Suchindex</param>
		''' <returns>R4-Return-Code</returns>
		Public Function HISSeek(strString As String) As Int32
			HISSeek = r4Error
			AutoUnlock(False, m_bLocked)

			If m_bGeoeffnet Then
				HISSeek = m_DBDatei.HISSeek(strString)
			End If
		End Function

		''' <summary>
		''' Funktion wie HIS_Seek, jedoch wird nicht zum Ende der Datei gesprungen, wenn der Record nicht gefunden wird.
		''' </summary>
		''' <param name="strString">Suchwort</param>
		''' <returns>Gefundene Record oder nicht</returns>
		Public Function SucheSoft(strString As String) As Boolean
			SucheSoft = False
			AutoUnlock(False, m_bLocked)

			If m_bGeoeffnet Then
				Dim iR4 As Int32 = m_DBDatei.HISSeek(strString)

				' r4after also counts as found: the seek stopped on the next larger key and the
				' cursor stays there.
				SucheSoft = iR4 = DBCode.__r4success OrElse iR4 = DBCode.__r4after
			End If
		End Function

		''' <summary>
		''' Skip ueberpringt Saetze in Datei und beruecksichtigt Blocking
		''' </summary>
		''' <param name="iAnzahlSaetze">
		''' &gt; 0: Vorwaerts zum Ende
		''' 0: Position bleibt unveraendert
		''' &lt; 0: Rueckwaerts bis BOF
		'''</param>
		''' <returns>R4-Return-Code</returns>
		Public Function Skip(Optional iAnzahlSaetze As Int32 = 1) As Int32
			Skip = r4Error
			AutoUnlock(False, m_bLocked)
			If m_bGeoeffnet Then Skip = m_DBDatei.HISSkip(iAnzahlSaetze)
		End Function

		Public Function GoTop() As Boolean
			GoTop = False
			AutoUnlock(False, m_bLocked)

			If m_bGeoeffnet Then
				GoTop = m_DBDatei.top() = DBCode.__r4success
			End If
		End Function

		''' <summary>
		''' Ueberspringt gelöschte Saetze in einer DBF. Damit Methode dies tun kann, muss die DBF geoeffnet sein.
		''' </summary>
		Public Sub GoHISTop()
			' The loop stops on the first undeleted record or at EOF. If GoTop fails, the position
			' is left as it is.
			If GoTop() Then
				' Datei ist auf dem ersten Satz - wenn vorhanden. Also keine Endlosschleife....
				While Deleted() AndAlso Not EOF()
					Skip(1)
				End While
			End If
		End Sub

		''' <summary>
		''' Geht auf letzten Record im Index.
		''' </summary>
		''' <returns>true, wenn es klappt.</returns>
		Public Function GoBottom() As Boolean
			GoBottom = False
			AutoUnlock(False, m_bLocked)

			If m_bGeoeffnet Then
				GoBottom = m_DBDatei.bottom() = DBCode.__r4success
			End If
		End Function

		''' <summary>
		''' Geht auf einen Record wie angefordert.
		''' </summary>
		''' <param name="iSatzNr">Nummer des anzuspringenden Satzes - der erste gueltige Datensatz ist 1.</param>
		''' <returns>Ob der Sprung geklappt hat.</returns>
		Public Function Go(iSatzNr As Int32) As Boolean
			Go = False
			AutoUnlock(False, m_bLocked)

			If m_bGeoeffnet Then
				Go = m_DBDatei.go(iSatzNr) = DBCode.__r4success
			End If
		End Function

		''' <summary>
		''' Geht ans Ende und dann noch einen Satz weiter.
		''' </summary>
		Public Sub GoLeer()
			' Geht ans Ende und dann noch eins weiter.
			AutoUnlock(False, m_bLocked)

			' Bottom and then one step further gives the position after the last record.
			If m_bGeoeffnet AndAlso m_DBDatei.bottom() = DBCode.__r4success Then
				m_DBDatei.HISSkip()
			End If
		End Sub

		Public Function RecNo() As Int32
			RecNo = 0

			If m_bGeoeffnet Then
				RecNo = m_DBDatei.recNo()
			End If
		End Function

		Public Function BOF() As Boolean
			BOF = False

			If m_bGeoeffnet Then
				BOF = m_DBDatei.bof()
			End If
		End Function

		Public Function EOF() As Boolean
			EOF = False

			If m_bGeoeffnet Then
				EOF = m_DBDatei.eof()
			End If
		End Function

		Public Function Deleted() As Boolean
			Deleted = False

			If m_bGeoeffnet Then
				Deleted = m_DBDatei.deleted()
			End If
		End Function

		''' <summary>
		''' Liefert den Feldinhalt als String
		''' </summary>
		''' <param name="strFeldName">Name des abzufragenden Feldes.</param>
		''' <returns>Feld als String mit gefuellten Leerstellen.</returns>
		Public Function GetStringFeld(strFeldName As String) As String
			Return m_DBDatei.GetStr(strFeldName)
		End Function

		''' <summary>
		''' Get Trim
		''' </summary>
		''' <param name="strFeldName">Name des abzufragenden Feldes.</param>
		''' <returns>Feld als String ohne rechts abschliessende Leerzeichen.</returns>
		Public Function GetStringFeldTrim(strFeldName As String) As String
			Return m_DBDatei.GetTrim(strFeldName)
		End Function

		Public Function SetStringFeld(strFeldName As String, strWert As String) As Int32
			Dim bWurdeLocked As Boolean = AutoLock()

			m_DBDatei.Put(strFeldName, strWert)

			AutoUnlock(bWurdeLocked, False)
		End Function

		Public Function GetIntFeld(strFeldName As String) As Int32
			Return m_DBDatei.GetInt(strFeldName)
		End Function

		Public Sub SetIntFeld(strFeldName As String, iWert As Int32)
			Dim bWurdeLocked As Boolean = AutoLock()

			Call m_DBDatei.Put(strFeldName, iWert)

			AutoUnlock(bWurdeLocked, False)
		End Sub

		Public Function GetDoubleFeld(strFeldName As String) As Double
			Return m_DBDatei.GetDouble(strFeldName)
		End Function

		Public Sub SetDoubleFeld(strFeldName As String, dWert As Double)
			Dim bWurdeLocked As Boolean = AutoLock()

			Call m_DBDatei.Put(strFeldName, dWert)

			AutoUnlock(bWurdeLocked, False)
		End Sub

		Public Function GetBoolFeld(strFeldName As String) As Boolean
			Return m_DBDatei.GetBool(strFeldName)
		End Function

		Public Sub SetBoolFeld(strFeldName As String, bWert As Boolean)
			Dim bWurdeLocked As Boolean = AutoLock()

			Call m_DBDatei.Put(strFeldName, bWert)

			AutoUnlock(bWurdeLocked, False)
		End Sub

		Public Function GetDateFeld(strFeldName As String) As DateTime
			Return m_DBDatei.GetDatum(strFeldName)
		End Function

		Public Sub SetDateFeld(strFeldName As String, dtWert As DateTime)
			Dim bWurdeLocked As Boolean = AutoLock()

			Call m_DBDatei.PutDatum(strFeldName, dtWert)

			AutoUnlock(bWurdeLocked, False)
		End Sub

		Public Function GetMemoFeld(strFeldName As String) As String
			Return m_DBDatei.GetStr(strFeldName)
		End Function

		Public Sub SetMemoFeld(strFeldName As String, strWert As String)
			Dim bWurdeLocked As Boolean = AutoLock()

			Call m_DBDatei.Put(strFeldName, strWert)

			AutoUnlock(bWurdeLocked, False)
		End Sub

		Public Shared Sub startLiveStock(strIArtNr As String, strFiliale As String, iGGPos As Integer, bPruefen As Boolean, strAufrufInfo As String)
			' strIArtNr bzw. strFiliale als String uebergeben
			Try
				' Errors are logged with the caller information and not rethrown, so a failed
				' stock update never aborts the caller.
				DBCode.LiveStockStarteEintrag(strIArtNr, strFiliale, iGGPos, bPruefen)
			Catch ex As Exception
				DBCode.Write_Prot(String.Format("{0}" & vbCrLf & ":Problem bei Aufruf LiveStockStarteEintrag({1}, {2}, {3}, {4}): {5}", strAufrufInfo, strIArtNr, strFiliale, iGGPos, bPruefen.ToString(), ex.ToString()))
			End Try
		End Sub
	End Class
End Namespace
