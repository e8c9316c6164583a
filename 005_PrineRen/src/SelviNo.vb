Option Explicit On
Option Strict On

''' <summary>
''' Helpers for receipt text: type list, control-code filter, extraction of the receipt section, and
''' PNG rendering. Lists and the minimum width are kept in module fields shared by all callers.
''' </summary>
Public Module SelviNo

#Region "Enumerationen"
  ''' <summary>
  ''' Beleg-Typen
  ''' </summary>
  Public Enum Belegtyp
    ''' <summary>
    ''' Members without a value count on from the one before: Auswahl = 3, StatusRestzahlung = 4,
    ''' GutscheinInfo = 5. Values 6 to 8 are not used.
    ''' </summary>
    unbekannt = 0
    ''' <summary>
    ''' Kassenbeleg
    ''' </summary>
    Kassenbeleg = 1
    ''' <summary>
    ''' Kassenbeleg eines Stornos
    ''' </summary>
    KassenbelegStorno = 2
    ''' <summary>
    ''' Auswahl
    ''' </summary>
    Auswahl
    ''' <summary>
    ''' Status eines Restzahlung
    ''' </summary>
    StatusRestzahlung
    ''' <summary>
    ''' Info zu Gutschein
    ''' </summary>
    GutscheinInfo
    ''' <summary>
    ''' Nachdruck eines Kassenbelegs
    ''' </summary>
    Nachdruck = 9
    ''' <summary>
    ''' Tagesbeginn
    ''' </summary>
    Tagesbeginn = 10
    ''' <summary>
    ''' Münzliste
    ''' </summary>
    Münzliste = 11
    ''' <summary>
    ''' Finanzbericht
    ''' </summary>
    Finanzbericht = 12
    ''' <summary>
    ''' Zwischenbericht
    ''' </summary>
    Zwischenbericht = 13

    ''' <summary>
    ''' Kassenjournal
    ''' </summary>
    Kassenjournal = 14

    ''' <summary>
    ''' Einlage
    ''' </summary>
    Einlage = 15
    ''' <summary>
    ''' Ausgabe
    ''' </summary>
    Ausgabe = 16
    ''' <summary>
    ''' Bargeldabschöpfung
    ''' </summary>
    Bargeldabschöpfung = 17
    ''' <summary>
    ''' Stornieren einer Ausgabe/Einlage
    ''' </summary>
    StornoAusgabeEinlage = 18
    ''' <summary>
    ''' Wechselgeldanpassung
    ''' </summary>
    WechselgeldAnpassung = 19
    ''' <summary>
    ''' Liste von Ausgaben/Einlagen während der Kassensitzung
    ''' </summary>
    ListeAusgabenEinlagen = 20
    ''' <summary>
    ''' Abbruch Tagesabschluss
    ''' </summary>
    AbbruchTagesabschluss = 21
    ''' <summary>
    ''' Statistik von Terminal und Barzahlungen aller Kassensitzungen
    ''' </summary>
    KassenstatistikTerminalzahlungen = 22
    ''' <summary>
    ''' Rückerstattung einer Mehrwertsteuer/Rückgabe bei Filial-Möbelhäuser
    ''' </summary>
    MwStRueckerstattung = 23

    ''' <summary>
    ''' Stornieren einer Extra-Rückerstattung einer Mehrwertsteuer bei Filial-Möbelhäuser
    ''' </summary>
    StornoMwStRueckerstattung = 24
    ''' <summary>
    ''' Stornieren einer Bargeldabschöpfung
    ''' </summary>
    StornoBargeldabschoepfung = 25
    ''' <summary>
    ''' Stornieren einer Münzliste
    ''' </summary>
    StornoMuenzliste = 26

    ''' <summary>
    ''' Kassenschnitt von Terminalzahlungen
    ''' </summary>
    TerminalKassenschnitt = 30
    ''' <summary>
    ''' Sammelwerte von Terminalzahlungen
    ''' </summary>
    TerminalZwischenbericht = 31
    ''' <summary>
    ''' Initialisierung des Terminals
    ''' </summary>
    TerminalInisialisierung = 32
    ''' <summary>
    ''' Diagnose des Terminals
    ''' </summary>
    TerminalDiagnose = 33
    ''' <summary>
    ''' Stornieren einer Kartenzahlung
    ''' </summary>
    TerminalStornoKartenzahlung = 34

    ''' <summary>
    ''' Fehlermeldung vom Terminal
    ''' </summary>
    TerminalFehlermeldung = 35


    ''' <summary>
    ''' Tax-Free-Beleg des Terminals
    ''' </summary>
    TerminalTaxFree = 36

    ''' <summary>
    ''' Schichtanfang des Terminals
    ''' </summary>
    TerminalSchichtanfang = 37
    ''' <summary>
    ''' Schichtende des Terminals
    ''' </summary>
    TerminalSchichtende = 38
    ''' <summary>
    ''' Recovery des Terminals
    ''' </summary>
    TerminalRecovery = 39

    ''' <summary>
    ''' eGutschein-Abschluss
    ''' </summary>
    EGutscheinAbschluss = 40
    ''' <summary>
    ''' eGutschein-Zwischenbericht
    ''' </summary>
    EGutscheinZwischenbericht = 41
    ''' <summary>
    ''' eGutschein-Stornieren
    ''' </summary>
    EGutscheinStorno = 42
    ''' <summary>
    ''' eGutschein-Info-Beleg
    ''' </summary>
    EGutscheinInfoBeleg = 43

    ''' <summary>
    ''' Wareneingang
    ''' </summary>
    Wareneingang = 50
    ''' <summary>
    ''' Warenverschiebung
    ''' </summary>
    Warenverschiebung = 51
    ''' <summary>
    ''' Offene Warenverschiebung
    ''' </summary>
    OffeneWarenverschiebung = 52
    ''' <summary>
    ''' Stornierung einer Warenverschiebung
    ''' </summary>
    StornoWarenverschiebung = 53

    ''' <summary>
    ''' Quittung einer Kundenbestellung
    ''' </summary>
    KundenbestellungInfo = 54
    ''' <summary>
    ''' Laufzettel für ein Lager mit Archiv-Waren
    ''' </summary>
    WVAnfrageLaufzettel = 55
    ''' <summary>
    ''' Filiale-Rückgabe-Shop
    ''' </summary>
    FilialRueckgabeShop = 56
    ''' <summary>
    ''' WV-Bestätigung/WE Warenausgang
    ''' </summary>
    WVBestaetigungWarenausgang = 57
    ''' <summary>
    ''' WV-Bestätigung/WE Warenannahme
    ''' </summary>
    WVBestaetigungWarenannahme = 58
    ''' <summary>
    ''' Lagerreklamation
    ''' </summary>
    Lagereklamation = 59

    ''' <summary>
    ''' Stempelvorgang
    ''' </summary>
    Stempelvorgang = 60
    ''' <summary>
    ''' Zeiterfassungs-Protokoll
    ''' </summary>
    Zeiterfassungsprotokoll = 61
    ''' <summary>
    ''' Automatische Abmeldung
    ''' </summary>
    AutomatischeAbmeldung = 62
    ''' <summary>
    ''' Sonderbeleg
    ''' </summary>
    Sonderbeleg = 69
    ''' <summary>
    ''' Etikettenbeleg
    ''' </summary>
    Etikettenbeleg = 70
    ''' <summary>
    ''' Nachdruck eines Lastschrifteinreichers
    ''' </summary>
    Lastschrifteinreicher = 71
    ''' <summary>
    ''' Nachdruck einer Lastschrifteinreichers-Stornos
    ''' </summary>
    LastschrifteinreicherStorno = 72
    ''' <summary>
    ''' Schubladenöffnung
    ''' </summary>
    Schubladenöffnung = 73

    ''' <summary>
    ''' Erfassung Neukunde
    ''' </summary>
    ErfassungNeukunde = 74

    ''' <summary>
    ''' Umsatz buchen in eine Kundenkarte
    ''' </summary>
    KundenkarteUmsatzBuchen = 75
    ''' <summary>
    ''' Umsatz buchen in eine Kundenkarte, bei dem ein Fehler auftrat
    ''' </summary>
    KundenkarteUmsatzBuchenFehler = 76
    ''' <summary>
    ''' Ausfuhrbescheinigung
    ''' </summary>
    Ausfuhrbescheinigung = 77

    ''' <summary>
    ''' Verkaufsliste Artikel
    ''' </summary>
    StatistikArtikelVerkaufsliste = 80
    ''' <summary>
    ''' Reduzierliste (Intensivstatistik)
    ''' </summary>
    StatistikReduzierliste = 81
    ''' <summary>
    ''' Reduziergründe (Intensivstatistik)
    ''' </summary>
    StatistikReduziergründe = 82
    ''' <summary>
    ''' Verkäufer Statistik 
    ''' </summary>
    StatistikVerkäufer = 83
    ''' <summary>
    ''' Verkäufer Warengruppen Statistik (SBS)
    ''' </summary>
    StatistikVerkäuferWarengruppen = 84

    ''' <summary>
    ''' Umsatz nach Stunden
    ''' </summary>
    StatistikUmsatzNachStunden = 85
    ''' <summary>
    ''' Umsatz nach Wochentagen
    ''' </summary>
    StatistikUmsatzNachWochentagen = 86
    ''' <summary>
    ''' Durchschnittskauf
    ''' </summary>
    StatistikDurchschnittskauf = 87
    ''' <summary>
    ''' Warengruppen
    ''' </summary>
    StatistikWarengruppen = 88
    ''' <summary>
    ''' Umsatz nach Stunden für einzelne Verkäufer
    ''' </summary>
    StatistikUmsatzNachStundenVerkäufer = 89
    ''' <summary>
    ''' Prämienliste
    ''' </summary>
    StatistikPrämien = 90
    ''' <summary>
    ''' Offene Auswahlen
    ''' </summary>
    StatistikOffeneAuswahlen = 91
    ''' <summary>
    ''' Liste der Nebenartikel
    ''' </summary>
    StatistikNebenartikel = 92
    ''' <summary>
    ''' Liste der Hersteller
    ''' </summary>
    StatistikHersteller = 93
    ''' <summary>
    ''' Liste der Personal-Artikel
    ''' </summary>
    StatistikPersonalkauf = 94
    ''' <summary>
    ''' Memberpunkteinlösung
    ''' </summary>
    StatistikMemberPunkte = 95

    ' Belege für RKSV 150 - 155
    ''' <summary>
    ''' R-K-S-V-Null-Beleg
    ''' </summary>
    RKSV_Beleg_Null = 150

    ''' <summary>
    ''' R-K-S-V-Beleg des Starts
    ''' </summary>
    RKSV_Beleg_Start = 151
    ''' <summary>
    ''' R-K-S-V-Beleg des Monatsabschlusses
    ''' </summary>
    RKSV_Beleg_Monat = 152
    ''' <summary>
    ''' R-K-S-V-Beleg des Jahresabschlusses
    ''' </summary>
    RKSV_Beleg_Jahr = 153
    ''' <summary>
    ''' R-K-S-V-Beleg am Ende des Druckzyklus
    ''' </summary>
    RKSV_Beleg_Ende = 154
    ''' <summary>
    ''' R-K-S-V-Beleg am Ende der Summenzähler sammeln (Monatsbericht 7 Tage usw.)
    ''' </summary>
    RKSV_Beleg_Sammel = 155

    ' Belege für RKSV 156 - 159
    ''' <summary>
    ''' R-K-S-V-Beleg, den der Service Mitarbeiter in der Funktion vom Admin 15 drucken kann
    ''' </summary>
    RKSV_Info_Beleg_Manuell = 159

    ' Info-, Stoerungs- und Status-Belege fuer RKSV
    ''' <summary>
    ''' R-K-S-V-Beleg Info Anmeldung Kasse (enthält Seriennummer des Datenkassen-Moduls)
    ''' </summary>
    RKSV_Info_Kasse_Anmeldung = 160
    ''' <summary>
    ''' R-K-S-V-Beleg Info Stoerung der Kasse
    ''' </summary>
    RKSV_Info_Kasse_Stoerung = 161
    ''' <summary>
    ''' R-K-S-V-Beleg Info Abmeldung der Kasse
    ''' </summary>
    RKSV_Info_Kasse_Abmeldung = 162

    ' RKSV-Belege für Smartcard
    ''' <summary>
    ''' R-K-S-V-Beleg Info Anmeldung Smartcard (enthält u.a. Seriennummer/Stammnummer der Smartcard)
    ''' </summary>
    RKSV_Info_Smartcard_Anmeldung = 165
    ''' <summary>
    ''' R-K-S-V-Beleg Störung Smartcard
    ''' </summary>
    RKSV_Info_Smartcard_Stoerung = 166
    ''' <summary>
    ''' R-K-S-V-Beleg Info Abmeldung Smartcard
    ''' </summary>
    RKSV_Info_Smartcard_Abmeldung = 167

    ' RKSV-Belege Meldung Finanz Online
    ''' <summary>
    ''' R-K-S-V-Beleg Meldung Finanzonline per Webservice
    ''' </summary>
    RKSV_Meldung_FON_WebService = 170
    ''' <summary>
    ''' R-K-S-V-Beleg Meldung Finanzonline manuell in der Funktion vom Admin 15
    ''' </summary>
    RKSV_Meldung_FON_Manuell = 171
    ''' <summary>
    ''' R-K-S-V-Beleg Meldung Finanzonline manuell Aufhebung in der Funktion vom Admin 15
    ''' </summary>
    RKSV_Meldung_FON_Manuell_Aufhebung = 172

    ' Belege bei KassenSichV
    ''' <summary>
    ''' KassenSichV-Beleg Aktivierung der TSE
    ''' </summary>
    KassenSichV_TSE_Aktivierung = 200
    ''' <summary>
    ''' KassenSichV-Beleg Schließen einer Transaktion der TSE
    ''' </summary>
    KassenSichV_TSE_SchliessenTransaktion = 201
    ''' <summary>
    ''' KassenSichV-Beleg Info der TSE
    ''' </summary>
    KassenSichV_TSE_Info = 202
    ''' <summary>
    ''' KassenSichV-Beleg Ausfall der TSE
    ''' </summary>
    KassenSichV_TSE_Ausfall = 203
    ''' <summary>
    ''' KassenSichV-Beleg QR-Code der TSE
    ''' </summary>
    KassenSichV_TSE_QRCode = 204
    ''' <summary>
    ''' KassenSichV-Beleg Deaktivierung der TSE
    ''' </summary>
    KassenSichV_TSE_Deaktivierung = 205
    ''' <summary>
    ''' KassenSichV-Beleg Storno DSFinV-K
    ''' </summary>
    KassenSichV_DSFinVK_Storno = 220

    ''' <summary>
    ''' Änderung der Lizenz
    ''' </summary>
    LizenzAenderung = 900
  End Enum

#End Region

#Region "Public Methoden"

  ''' <summary>
  ''' Entfernt die Steuerzeichen aus dem Belegtext
  ''' </summary>
  ''' <returns></returns>
  Function BelegtextFilter(strBelegtext As String) As String

    Dim ESC As String = ControlChars.Escape
    strBelegtext = strBelegtext.Replace("~N", "")
    strBelegtext = strBelegtext.Replace("~F", "")
    strBelegtext = strBelegtext.Replace("~U", "")
    strBelegtext = strBelegtext.Replace("~I", "")
    strBelegtext = strBelegtext.Replace("~B", "")
    strBelegtext = strBelegtext.Replace("~H", "")
    strBelegtext = strBelegtext.Replace("~D", "")
    strBelegtext = strBelegtext.Replace("~Z", "")
    strBelegtext = strBelegtext.Replace("~X", "")
    strBelegtext = strBelegtext.Replace("~L", "")
    ' These ESC sequences must go before all ESC characters are removed below. Otherwise the
    ' "|1B", "|2B" and "|3B" remainders would stay in the text.
    strBelegtext = strBelegtext.Replace(ESC & "|1B", "")
    strBelegtext = strBelegtext.Replace("~M", "")
    strBelegtext = strBelegtext.Replace(ESC & "|2B", "")
    strBelegtext = strBelegtext.Replace("~Q", "")
    strBelegtext = strBelegtext.Replace("~K", "")
    strBelegtext = strBelegtext.Replace(ESC & "|3B", "")

    'Entfernen-
    For Each elem As String In getListePapierschnittTexte()
      strBelegtext = strBelegtext.Replace(elem, "")

    Next


    strBelegtext = strBelegtext.Replace(ESC, "")


    ' Entferne Anfang Bild-Format 
    Dim lines() As String = Split(strBelegtext, CRLF)
    Dim i As Integer
    Dim idx As Integer
    strBelegtext = ""
    For i = 0 To lines.Length - 1
      idx = lines(i).IndexOf("|")
      ' A line whose first "|" is at index 4 or 5 loses that prefix. If a second "|" then follows
      ' at index 1, two more characters are dropped. Example: "0012|A|Text" becomes "Text".
      If idx = 4 Or idx = 5 Then
        lines(i) = lines(i).Substring(idx + 1)
        idx = lines(i).IndexOf("|")
        If idx = 1 Then
          lines(i) = lines(i).Substring(2)
        End If
      End If
      ' Every line, the last one included, gets a CRLF, so the result always ends with a line
      ' break. A Nothing input throws at the first Replace.
      strBelegtext = strBelegtext + lines(i) + CRLF
    Next

    Return strBelegtext
  End Function


  ''' <summary>
  ''' Listet die Papierschnitt-Texte
  ''' </summary>
  ''' <returns></returns>
  Public Function getListePapierschnittTexte() As List(Of String)
    ' Built once and then returned as the same instance, so changes made by a caller affect every
    ' later use. The order matters, because getQuittungText takes the first entry that matches.
    If m_listPapierschnittTexte Is Nothing Then
      m_listPapierschnittTexte = New List(Of String)
      Dim ESC As String = ControlChars.Escape
      m_listPapierschnittTexte.Add("~S")
      'Vollschnitt
      m_listPapierschnittTexte.Add(ESC & "|50fP")
      'Teilschnitt
      m_listPapierschnittTexte.Add(SelviNo.CRLF2 & SelviNo.CRLF2 & ESC & "P" & ControlChars.NullChar)
      m_listPapierschnittTexte.Add(SelviNo.CRLF2 & SelviNo.CRLF2 & SelviNo.CRLF2 & SelviNo.CRLF2 & SelviNo.CRLF2 & ESC & "m")
    End If
    Return m_listPapierschnittTexte
  End Function

  ''' <summary>
  ''' Listet die Quittung-Texte auf, die auf TECNO bzw. EPSON-Drucker vorkommen
  ''' </summary>
  ''' <param name="strLanguageVerzeichnis"></param>
  ''' <returns></returns>
  Public Function getListeQuittungTexte(strLanguageVerzeichnis As String, Optional bForce As Boolean = False) As List(Of String)
    ' The list is cached for the whole module, and the directory is only read on the first call. A
    ' later call with a different directory gets the cached list unless bForce is set.
    If bForce = False AndAlso m_listQuittungTexte IsNot Nothing Then
      Return m_listQuittungTexte
    Else
      If bForce AndAlso m_listQuittungTexte IsNot Nothing Then
        m_listQuittungTexte = Nothing
      End If
      If m_listQuittungTexte Is Nothing Then
        m_listQuittungTexte = New List(Of String)

        Dim strLine As String
        Dim posElement As Integer
        Dim strContent As String
        Dim strMustFilename As String
        Dim listLanguageExtension As List(Of String)
        Dim listLanguagePath As List(Of String)
        Dim strElement As String

        ' The key has to follow a line break, so an entry on the very first line of a file is
        ' never found. Because the content was TrimEnd-ed, an entry on the last line has no
        ' closing CRLF and is skipped as well. Example: "...\r\n2404  Quittung \r\n..." yields
        ' "Quittung".
        Const strMust As String = vbCrLf & "2404 "

        listLanguagePath = New List(Of String)
        ' The files POS.049, POS.033 and POS.039 are read in this order, and missing files are
        ' skipped. Identical texts from several files are kept only once.
        listLanguageExtension = New List(Of String)(New String() {"049", "033", "039"})
        For Each strElement In listLanguageExtension
          strMustFilename = IO.Path.Combine(strLanguageVerzeichnis, "POS." & strElement)
          If IO.File.Exists(strMustFilename) Then
            listLanguagePath.Add(strMustFilename)
          End If
        Next

        For Each strMustFilename In listLanguagePath
          strContent = IO.File.ReadAllText(strMustFilename, System.Text.Encoding.Default).TrimEnd
          posElement = strContent.IndexOf(strMust)
          If posElement > 0 Then
            strContent = strContent.Substring(posElement + strMust.Length)
            posElement = strContent.IndexOf(vbCrLf)
            If posElement > 0 Then
              strLine = strContent.Substring(0, posElement).Trim
              If strLine <> String.Empty Then
                If Not m_listQuittungTexte.Contains(strLine) Then
                  m_listQuittungTexte.Add(strLine)
                End If
              End If
            End If
          End If
        Next

      End If
      Return m_listQuittungTexte

    End If
  End Function

  ''' <summary>
  ''' Ermittelt aus der Datei des Beleginhalts das entsprechende Feld des Quittungstexts
  ''' </summary>
  ''' <param name="strBelegDatei"></param>
  ''' <param name="strLanguageVerzeichnis"></param>
  ''' <returns></returns>
  Public Function getQuittungText(strBelegDatei As String, strLanguageVerzeichnis As String) As String
    Dim strContent As String
    Dim posElement As Integer
    Dim posPipe As Integer

    strContent = IO.File.ReadAllText(strBelegDatei, System.Text.Encoding.Default).TrimEnd

    ' The first two lines of the receipt file are skipped. A missing file makes ReadAllText throw.
    posElement = strContent.IndexOf(SelviNo.CRLF)
    If posElement >= 0 Then
      strContent = strContent.Substring(posElement + 2)
    End If
    posElement = strContent.IndexOf(CRLF)
    If posElement >= 0 Then
      strContent = strContent.Substring(posElement + 2)
    End If
    posElement = strContent.IndexOf(CRLF)
    posPipe = strContent.IndexOf("|")
    ' This drops the leading field up to the first "|", but only if that "|" lies on the current
    ' first line and not at index 0. It is done twice to drop two fields.
    If posElement >= 0 AndAlso
        posPipe > 0 AndAlso
        posPipe < posElement Then
      strContent = strContent.Substring(posPipe + 1)
    End If
    posElement = strContent.IndexOf(CRLF)
    posPipe = strContent.IndexOf("|")
    If posElement >= 0 AndAlso
        posPipe > 0 AndAlso
        posPipe < posElement Then
      strContent = strContent.Substring(posPipe + 1)
    End If

    ' Everything from the last "00000|ENDE" onward is cut off.
    posElement = strContent.LastIndexOf("00000|ENDE")
    If posElement >= 0 Then
      strContent = strContent.Substring(0, posElement)
    End If

    Dim posQuittung As Integer = -1
    ' The texts are tried in list order, and the first one that occurs wins, not the one that
    ' occurs earliest in the text. A text only matches when it is wrapped as "~D<text>~N" followed
    ' by two CRLFs.
    For Each elem As String In getListeQuittungTexte(strLanguageVerzeichnis)
      ' Vergleich muss mit D erfolgen
      posQuittung = strContent.IndexOf("~D" & elem & "~N" & CRLF2)
      If posQuittung >= 0 Then
        Exit For
      End If
    Next
    If posQuittung < 0 Then
      Return ""
    Else
      Dim strQuittung As String = strContent.Substring(0, posQuittung)
      Dim posBeginQuittung As Integer = -1
      Dim iLaengeVorher As Integer
      ' The section starts after the last paper cut before the receipt text. Cut markers are tried
      ' in list order, and the first marker that occurs at all is used. With no cut before it, the
      ' section starts at the top of the content.
      For Each elem As String In getListePapierschnittTexte()
        posBeginQuittung = strQuittung.LastIndexOf(elem)
        If posBeginQuittung >= 0 Then
          iLaengeVorher = strContent.Length
          strContent = strContent.Substring(posBeginQuittung + elem.Length).TrimStart
          ' The shift covers the marker and the whitespace removed by TrimStart. Example: a cut
          ' ending at index 123 plus 2 trimmed blanks removes 125 characters, so a receipt text at
          ' 300 moves to 175. Math.Max keeps the start index at 0 or more.
          posQuittung = Math.Max(0, posQuittung - (iLaengeVorher - strContent.Length))
          Exit For
        End If
      Next
      Dim posEndeQuittung As Integer = -1
      ' The section ends at the first paper cut found after the receipt text, again tried in list
      ' order. With no cut, it runs to the end of the content.
      For Each elem As String In getListePapierschnittTexte()
        posEndeQuittung = strContent.IndexOf(elem, posQuittung)
        If posEndeQuittung >= 0 Then
          strContent = strContent.Substring(0, posEndeQuittung).TrimEnd
          Exit For
        End If
      Next

      Return strContent
    End If
  End Function


  ''' <summary>
  ''' Erzeugt ein Bild (Belegabbild) der Quittung im PNG-Format
  ''' </summary>
  ''' <param name="strFileNamePNG">Bild-Dateiname des Quittungstextes und alle Inhalte</param>
  ''' <param name="strQuittungText">Quittungstext</param>
  ''' <param name="strFileNameQRCode">Bilddatei des QR Strichcodes (für RKSV)</param>
  ''' <param name="strTextKopie">Text "KOPIE bei Doppelbuch: Ansonsten Leertext "" </param>
  ''' <param name="oLogoImg4BelegPNG">Logo als Bild (sw oder orient oder color reduziert auf 442x xxx)</param>
  ''' <param name="oLogoSize4BelegPNG">Größe des Logos</param>
  ''' <param name="oBelegendeBildImg4BelegPNG">Inhalt Bild am Belegende</param>
  ''' <param name="oBelegendeBildSize4BelegPNG">Größe des Inhalt des Bildes am Beleg-Ende</param>
  ''' <param name="frmParent"></param>
  ''' <returns></returns>
  Public Function createBelegPNG(strFileNamePNG As String,
                                 strQuittungText As String,
                                 strFileNameQRCode As String,
                                 strTextKopie As String,
                                 oLogoImg4BelegPNG As Drawing.Image,
                                 oLogoSize4BelegPNG As Drawing.Size,
                                 oBelegendeBildImg4BelegPNG As Drawing.Image,
                                 oBelegendeBildSize4BelegPNG As Drawing.Size,
                                 ByRef frmParent As Windows.Forms.Form) As Boolean

    ' The receipt is built as an ordered list of segments keyed 1..n. The key is always Count + 1,
    ' so the SortedList iterates in insertion order. The values "%KOPIE%", "~L", "~Q" and "~M"
    ' stand for the copy label and the images. A value starting with "~X" is a barcode line; all
    ' other values are plain text.
    Dim marginX As Integer = 5
    Dim marginY As Integer = 5
    Dim listTexte As Generic.SortedList(Of Integer, String)
    Dim listSize As Generic.SortedList(Of Integer, System.Drawing.Size)
    Dim iFontSizeQuittungBitmap2 As Integer = 12
    Dim BELEG_FONT As String = "Courier New"
    Dim sizeF As System.Drawing.SizeF
    Dim iOrder As Integer
    Dim iFontSizeBarCodeBitmap As Integer = 40
    Dim BARCODE_FONT As String = "Code39HalfInch-Regular"


    ' This form Graphics is only used to measure text. The drawing is done on the bitmap's own
    ' Graphics.
    Dim g As System.Drawing.Graphics = frmParent.CreateGraphics
    ' The fonts serve measuring and drawing alike; they are disposed once the receipt is drawn.
    Dim oFontBeleg As New System.Drawing.Font(BELEG_FONT, CSng(iFontSizeQuittungBitmap2))
    Dim oFontKopie As New System.Drawing.Font(BELEG_FONT, CSng(iFontSizeQuittungBitmap2 + 2), System.Drawing.FontStyle.Bold)
    Dim oFontBarCode As New System.Drawing.Font(BARCODE_FONT, CSng(iFontSizeBarCodeBitmap))

    listTexte = New Generic.SortedList(Of Integer, String)
    listSize = New Generic.SortedList(Of Integer, System.Drawing.Size)

    If strTextKopie <> String.Empty Then
      iOrder = listTexte.Count + 1
      listTexte.Add(iOrder, "%KOPIE%")
      sizeF = g.MeasureString(strTextKopie, oFontKopie)
      listSize.Add(iOrder, New System.Drawing.Size(CInt(Math.Ceiling(sizeF.Width)), CInt(Math.Ceiling(sizeF.Height))))
    End If

    Dim posElement As Integer
    Dim strElement As String

    ' The markers are handled in the fixed order L, Q, X, M, and only the first occurrence of
    ' each. Each step sees just the text after the previous marker. Text before "~L" is dropped
    ' even when there is no logo.
    If strQuittungText.Contains("~L") Then
      ' Beginn bei Logo 
      If oLogoSize4BelegPNG.Height > 0 Then
        iOrder = listTexte.Count + 1
        listTexte.Add(iOrder, "~L")
      End If
      strQuittungText = strQuittungText.Substring(strQuittungText.IndexOf("~L") + "~L".Length)
    End If

    Dim iQuittungFeldQR_Code As Drawing.Image = Nothing
    Dim sizeQuittungImage As New Drawing.Size(0, 0)
    Dim hasQRCode As Boolean = False
    If strQuittungText.Contains("~Q") Then
      If strFileNameQRCode <> String.Empty Then
        If IO.File.Exists(strFileNameQRCode) Then
          iQuittungFeldQR_Code = globale_Funktionen.OrientedImageFromFile(strFileNameQRCode, Nothing, False)
          If iQuittungFeldQR_Code IsNot Nothing Then
            sizeQuittungImage = New Drawing.Size(Convert.ToInt32(Math.Ceiling(iQuittungFeldQR_Code.Width)), iQuittungFeldQR_Code.Height)
          Else
            sizeQuittungImage = New Drawing.Size(0, 0)
          End If
          hasQRCode = (sizeQuittungImage.Height > 0)
          ' A QR image wider than 200 pixels is forced to 200×200. Nearest neighbour does not
          ' blend pixels, so the module edges stay sharp.
          If hasQRCode AndAlso sizeQuittungImage.Width > 200 Then
            sizeQuittungImage = New Drawing.Size(200, 200)
            Using oQRCodeGross As Drawing.Image = iQuittungFeldQR_Code
              iQuittungFeldQR_Code = globale_Funktionen.ResizeImage(oQRCodeGross, sizeQuittungImage, Drawing.Drawing2D.SmoothingMode.None, Drawing.Drawing2D.InterpolationMode.NearestNeighbor, Drawing.Drawing2D.PixelOffsetMode.None)
            End Using
          End If
        End If
      End If
      If hasQRCode Then
        strElement = strQuittungText.Substring(0, strQuittungText.IndexOf("~Q"))
        If strElement <> String.Empty Then
          iOrder = listTexte.Count + 1
          listTexte.Add(iOrder, strElement)
          sizeF = g.MeasureString(strElement, oFontBeleg)
          listSize.Add(iOrder, New System.Drawing.Size(CInt(Math.Ceiling(sizeF.Width)), CInt(Math.Ceiling(sizeF.Height))))
        End If
        iOrder = listTexte.Count + 1
        listTexte.Add(iOrder, "~Q")
        strQuittungText = strQuittungText.Substring(strQuittungText.IndexOf("~Q") + "~Q".Length)
      Else
        strQuittungText = strQuittungText.Replace("~Q" & vbCrLf, "")
        strQuittungText = strQuittungText.Replace("~Q", "")
      End If
    End If

    Dim hasBarcodeFont As Boolean = False
    If strQuittungText.Contains("~X") Then
      Try
        ' Creating the family throws when the font is not installed. This check decides whether
        ' "~X" is drawn as a barcode at all.
        Dim ff As New System.Drawing.FontFamily(BARCODE_FONT)
        ff.Dispose()
        hasBarcodeFont = True
      Catch
        hasBarcodeFont = False
      End Try
      If hasBarcodeFont Then
        strElement = strQuittungText.Substring(0, strQuittungText.IndexOf("~X"))
        If strElement <> String.Empty Then
          iOrder = listTexte.Count + 1
          listTexte.Add(iOrder, strElement)
          sizeF = g.MeasureString(strElement, oFontBeleg)
          listSize.Add(iOrder, New System.Drawing.Size(CInt(Math.Ceiling(sizeF.Width)), CInt(Math.Ceiling(sizeF.Height))))
        End If
        strQuittungText = strQuittungText.Substring(strQuittungText.IndexOf("~X"))
        Dim strBarCode As String
        ' The barcode runs from "~X" to the end of its line. With no line break left, the rest of
        ' the text is taken as the barcode and no text follows.
        If strQuittungText.Contains(vbCrLf) Then
          strBarCode = strQuittungText.Substring(0, strQuittungText.IndexOf(vbCrLf)).TrimEnd()
          strQuittungText = strQuittungText.Substring(strQuittungText.IndexOf(vbCrLf) + 2)
        Else
          strBarCode = strQuittungText.Substring(0).TrimEnd()
          strQuittungText = ""
        End If
        ' Only the part after "~X" is drawn, wrapped in "*" as the Code 39 start and stop
        ' character. A bare "~X" adds no segment.
        If strBarCode.Length > 2 Then
          iOrder = listTexte.Count + 1
          listTexte.Add(iOrder, strBarCode)
          sizeF = g.MeasureString("*" & strBarCode.Substring(2) & "*", oFontBarCode)
          listSize.Add(iOrder, New System.Drawing.Size(CInt(Math.Ceiling(sizeF.Width)), CInt(Math.Ceiling(sizeF.Height))))
        End If
      Else
        ' Ersetze neue Anzeige RAW-Text nicht grafisch
        strQuittungText = strQuittungText.Replace("~X", "")
      End If
    End If

    If strQuittungText.Contains("~M") Then
      ' Beginn bei Bild am Belegende
      If oBelegendeBildSize4BelegPNG.Height > 0 Then
        strElement = strQuittungText.Substring(0, strQuittungText.IndexOf("~M"))
        iOrder = listTexte.Count + 1
        listTexte.Add(iOrder, strElement)
        sizeF = g.MeasureString(strElement, oFontBeleg)
        listSize.Add(iOrder, New System.Drawing.Size(CInt(Math.Ceiling(sizeF.Width)), CInt(Math.Ceiling(sizeF.Height))))
        iOrder = listTexte.Count + 1
        listTexte.Add(iOrder, "~M")
        strQuittungText = strQuittungText.Substring(strQuittungText.IndexOf("~M") + "~M".Length)
      Else
        strQuittungText = strQuittungText.Replace("~M" & vbCrLf, "")
        strQuittungText = strQuittungText.Replace("~M", "")
      End If
    End If

    ' The remaining text is always added as the last segment, even when it is empty.
    iOrder = listTexte.Count + 1
    listTexte.Add(iOrder, strQuittungText)
    sizeF = g.MeasureString(strQuittungText, oFontBeleg)
    listSize.Add(iOrder, New System.Drawing.Size(CInt(Math.Ceiling(sizeF.Width)), CInt(Math.Ceiling(sizeF.Height))))
    g.Dispose()

    Dim width As Integer = 0
    Dim height As Integer = 0

    For Each elem As KeyValuePair(Of Integer, String) In listTexte
      iOrder = elem.Key
      If listSize.ContainsKey(iOrder) Then
        width = Math.Max(width, listSize(iOrder).Width)
      End If
      height += marginY
      ' The segment kind is decided by prefix, so any text segment starting with "~L", "~Q" or
      ' "~M" is sized as that image. These heights must match the drawing loop below, or the
      ' bitmap comes out too short and the bottom is clipped.
      If elem.Value.StartsWith("~L") Then
        height += oLogoSize4BelegPNG.Height
      ElseIf elem.Value.StartsWith("~Q") Then
        height += iQuittungFeldQR_Code.Height
      ElseIf elem.Value.StartsWith("~M") Then
        height += oBelegendeBildSize4BelegPNG.Height
      ElseIf listSize.ContainsKey(iOrder) Then
        height += listSize(iOrder).Height
      End If
    Next

    ' The width is at least the module minimum, plus the left margin and 2 pixels. Example: the
    ' widest segment is 350, so the width is 400 + 7 = 407.
    width = Math.Max(width, m_iMinWidthBelegPNG) + (marginX + 2)
    height += marginY


    Dim sizeTextQuittung As System.Drawing.Size = New System.Drawing.Size(width, height)
    Dim bitmapQuittung As New Drawing.Bitmap(sizeTextQuittung.Width, sizeTextQuittung.Height)


    Dim gQuittung As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bitmapQuittung)
    gQuittung.FillRectangle(System.Drawing.Brushes.White, 0, 0, sizeTextQuittung.Width, sizeTextQuittung.Height)

    Dim posX As Integer = 0
    Dim posY As Integer = 0

    For Each elem As KeyValuePair(Of Integer, String) In listTexte
      posX = marginX
      posY += marginY
      iOrder = elem.Key
      ' An image narrower than the canvas is centred; otherwise it starts at marginX.
      If elem.Value.StartsWith("~L") Then
        If (oLogoSize4BelegPNG.Width < sizeTextQuittung.Width) Then
          posX = CInt((sizeTextQuittung.Width - oLogoSize4BelegPNG.Width) / 2)
        End If
        gQuittung.DrawImage(oLogoImg4BelegPNG, New Drawing.PointF(posX, posY))
        posY += oLogoSize4BelegPNG.Height
      ElseIf elem.Value.StartsWith("~Q") Then
        If (sizeQuittungImage.Width < sizeTextQuittung.Width) Then
          posX = CInt((sizeTextQuittung.Width - sizeQuittungImage.Width) / 2)
        End If
        gQuittung.DrawImage(iQuittungFeldQR_Code, New Drawing.PointF(posX, posY))
        posY += sizeQuittungImage.Height
      ElseIf elem.Value.StartsWith("~M") Then
        If (oBelegendeBildSize4BelegPNG.Width < sizeTextQuittung.Width) Then
          posX = CInt((sizeTextQuittung.Width - oBelegendeBildSize4BelegPNG.Width) / 2)
        End If
        gQuittung.DrawImage(oBelegendeBildImg4BelegPNG, New Drawing.PointF(posX, posY))
        posY += oBelegendeBildSize4BelegPNG.Height
      Else
        If listSize.ContainsKey(iOrder) Then
          ' The copy label is measured and drawn at 2 points larger and bold, in red.
          If elem.Value = "%KOPIE%" Then
            ' Optional before text, because it has another font-size
            gQuittung.DrawString(strTextKopie, oFontKopie, Drawing.Brushes.Red, New Drawing.PointF(posX, posY))
          ElseIf elem.Value.StartsWith("~X") Then
            ' Barcode zentrieren
            If listSize(iOrder).Width < sizeTextQuittung.Width Then
              posX = CInt((sizeTextQuittung.Width - listSize(iOrder).Width) / 2)
            End If
            gQuittung.DrawString("*" & elem.Value.Substring(2) & "*", oFontBarCode, Drawing.Brushes.Black, New Drawing.PointF(posX, posY))
          Else
            gQuittung.DrawString(elem.Value, oFontBeleg, Drawing.Brushes.Black, New Drawing.PointF(posX, posY))
          End If
          posY += listSize(iOrder).Height
        End If
      End If
    Next
    gQuittung.Dispose()
    oFontBeleg.Dispose()
    oFontKopie.Dispose()
    oFontBarCode.Dispose()
    If iQuittungFeldQR_Code IsNot Nothing Then iQuittungFeldQR_Code.Dispose()


    ' Returns True whenever it gets this far. Failures such as an unwritable path surface as
    ' exceptions, not as False.
    bitmapQuittung.Save(strFileNamePNG, System.Drawing.Imaging.ImageFormat.Png)
    bitmapQuittung.Dispose()
    Return True

  End Function

  ''' <summary>
  ''' Erzeugt aus einer Bilddatei ein Bild für das Beleg-PNG.
  ''' Ist das Bild breiter als die maximale Breite, wird es entsprechend skaliert
  ''' </summary>
  ''' <param name="strDateiname">Datei-Name des Bildes</param>
  ''' <param name="oImg4PNG">Bild Ausgabe</param>
  ''' <param name="oSize4PNG">Größe des Ausgabe-Bild</param>
  ''' <param name="iMaxWidth">Maximale Breite</param>
  Sub createImg4BelegPNG(strDateiname As String, ByRef oImg4PNG As Drawing.Image, ByRef oSize4PNG As Drawing.Size, iMaxWidth As Integer)
    ' A missing or unreadable file throws here, outside the Try below.
    Using bmp As New Drawing.Bitmap(strDateiname)
      ' DrawImage at a point scales by resolution. At 96 dpi, the image is drawn at its pixel size
      ' on a 96-dpi target.
      bmp.SetResolution(96, 96)
      Using stream As New IO.MemoryStream
        Try
          bmp.Save(stream, Drawing.Imaging.ImageFormat.Jpeg)
          ' The picture reads from its stream for as long as it lives, so it gets its own copy,
          ' which the Using below does not close.
          oImg4PNG = Drawing.Image.FromStream(New IO.MemoryStream(stream.ToArray()))
          oSize4PNG = New Drawing.Size(bmp.Width, bmp.Height)
          ' Scaling keeps the aspect ratio. Example: 884×300 with a maximum of 442 becomes
          ' 442×150, and so does the size returned.
          If bmp.Width > iMaxWidth Then
            oImg4PNG = globale_Funktionen.ResizeImage(oImg4PNG, New Drawing.Size(iMaxWidth, CInt(bmp.Height / bmp.Width * iMaxWidth)), Drawing.Drawing2D.SmoothingMode.HighQuality, Drawing.Drawing2D.InterpolationMode.HighQualityBicubic, Drawing.Drawing2D.PixelOffsetMode.HighQuality)
            oSize4PNG = oImg4PNG.Size
          End If
        Catch ex As Exception
        End Try
      End Using
    End Using
  End Sub

  Private m_listPapierschnittTexte As List(Of String) = Nothing
  Private m_listQuittungTexte As List(Of String) = Nothing
  ''' <summary>
  ''' Minimum PNG width in pixels, so that receipts of different content come out at similar sizes.
  ''' </summary>
  Private m_iMinWidthBelegPNG As Integer = 400
  ''' <summary>
  ''' Breiten-Minimum bei Beleg-PNG um nicht zu verschiedene Größen zu erzeugen
  ''' </summary>
  ReadOnly Property MinWidthBelegPNG() As Integer
    Get
      Return m_iMinWidthBelegPNG
    End Get
  End Property

#End Region

#Region "Private Methoden"
  ' CR LF in Resource und Datei als String Separator
  Private CRLF As String = vbCrLf
  Private CRLF2 As String = CRLF & CRLF
  Private ESC As String = ControlChars.Escape

#End Region

End Module
