Imports System
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Namespace Crypto

   Public Class AICrypto

      Public Sub New()
         MyBase.New()
      End Sub

      Public Shared Function Verschluesselung(ByVal strTextUnverschluesselt As String, ByVal strKey As String, ByRef strTextVerschluesselt As String) As Boolean
         Dim bErfolg As Boolean = True
         strTextVerschluesselt = String.Empty

         Try
            ' RijndaelManaged-Objekt erzeugen
            Dim rijndael As New RijndaelManaged()
            ' MD5-Hash-Objekt erzeugen
            Dim md5 As New MD5CryptoServiceProvider()

            ' Schlüssel berechnen
            Dim byteHash As Byte() = md5.ComputeHash(Encoding.UTF8.GetBytes(strKey))

            ' evtl. noch vorhandene Schlüssel verwerfen
            md5.Clear()

            ' Schlüssel für das RijndaelManaged-Objekt festlegen
            rijndael.Key = byteHash

            'Die automatische zufällige Generierung eines
            'Initialisierungsvektors wird verwendet.
            rijndael.GenerateIV()
            'Dadurch muss der IV später (beim Entschlüsseln) ausgelesen werden.
            'Er muss der Entschlüsselung zur Verfügung gestellt werden,
            'ist aber kein Geheimnis.
            Dim byteIV As Byte() = rijndael.IV

            'wird zum Schreiben des verschlüsselten Datenstroms benötigt
            Dim msEncrypt As New MemoryStream()
            'Den IV in den Datenstrom schreiben
            msEncrypt.Write(byteIV, 0, byteIV.Length)
            Dim encrypt As New CryptoStream(msEncrypt, rijndael.CreateEncryptor(), CryptoStreamMode.Write)

            '(1.Schritt) Umwandeln in Byte-Array
            Dim byteTextInput() As Byte = Encoding.UTF8.GetBytes(strTextUnverschluesselt)

            ' (2.Schritt)Text verschlüsseln. Write am CryptoStream führt
            '           gleichzeitig die Verschlüsselung aus
            encrypt.Write(byteTextInput, 0, byteTextInput.Length)

            ' ohne keine Vollverschlüsselung:
            encrypt.FlushFinalBlock()

            ' Daten aus dem MemoryStream holen
            Dim byteTextOutput As Byte() = msEncrypt.ToArray()

            ' Den komplett verschlüsselten Text holen 
            ' (dieser wurde auch in msEncrypt geschrieben)
            strTextVerschluesselt = Convert.ToBase64String(byteTextOutput)

            ' Objekt 'encrypt' und alle belegten Ressourcen freigeben
            encrypt.Close()

            ' Objekt zur Berechnung freigeben und 
            ' damit auch alle weiteren verbrauchten Ressourcen
            rijndael.Clear()

         Catch 'Verschlüsselungsfehler
            bErfolg = False
         End Try

         Return bErfolg
      End Function

      Public Shared Function Entschluesselung(ByVal strTextVerschluesselt As String, ByVal strKey As String, ByRef strTextUnverschluesselt As String) As Boolean
         Dim bErfolg As Boolean = True
         strTextUnverschluesselt = String.Empty

         Dim strmDecrypt As CryptoStream
         Dim decrypt As MemoryStream
         Dim bytesLesenAusDaten() As Byte
         Dim iLaenge As Integer

         Try
            Dim DeCryptoObj As RijndaelManaged = New RijndaelManaged
            'Wie Encrypt
            Dim iAnzahlLesenAusDaten As Integer = 16
            ' Schlüssel ermitteln
            Dim md5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()
            Dim byteHash As Byte() = md5.ComputeHash(Encoding.UTF8.GetBytes(strKey))
            md5.Clear()
            'Den verschlüsselten Text holen
            bytesLesenAusDaten = Convert.FromBase64String(strTextVerschluesselt)
            'Der Initialisierungsvektor ist in den ersten 16 Bytes
            'der verschlüsselten Daten gespeichert.
            'Nach dem Einlesen steht er in unserem Byte-Array zum manuellen Auslesen.
            decrypt = New MemoryStream(bytesLesenAusDaten)
            Dim myBytesIV As Byte()
            ReDim myBytesIV(15)
            decrypt.Read(myBytesIV, 0, iAnzahlLesenAusDaten)
            'Die Eigenschaft muss unbedingt VOR der Eigenschaft Key mit dem IV versorgt werden,
            'da sonst der IV neu generiert und dieser dann beim Key auch neu generiert
            'und mit dem verschlüsselten (wiederum neu erzeugt) überschrieben wird.
            DeCryptoObj.IV = myBytesIV
            DeCryptoObj.Key = byteHash
            ' Objekt zur Entschlüsselung erzeugen
            strmDecrypt = New CryptoStream(decrypt, DeCryptoObj.CreateDecryptor(), CryptoStreamMode.Read)
            'lesen der decodierten Daten
            ReDim bytesLesenAusDaten(CType(decrypt.Length - iAnzahlLesenAusDaten - 1, Integer))
            iLaenge = 0
            Dim iGelesen As Integer = strmDecrypt.Read(bytesLesenAusDaten, 0, bytesLesenAusDaten.Length)
            Do While iGelesen > 0
               iLaenge += iGelesen
               iGelesen = strmDecrypt.Read(bytesLesenAusDaten, iLaenge, bytesLesenAusDaten.Length - iLaenge)
            Loop
            'return klartext
            strTextUnverschluesselt = Encoding.UTF8.GetString(bytesLesenAusDaten, 0, iLaenge)
            strmDecrypt.Close()
            DeCryptoObj.Clear()
         Catch
            bErfolg = False
         End Try

         Return bErfolg
      End Function

   End Class

End Namespace
