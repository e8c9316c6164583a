Option Explicit On

Imports TaldeVik
Imports Newtonsoft.Json
Imports RestSharp
Imports System.Security.Cryptography

#Region "Gutschein_DataFilter (120319)"
''' <summary>
''' Search filter for vouchers. Each i-selector holds a value of the matching enum, and 0 (Alle)
''' means no restriction for that criterion. The selectors are plain Int32, so values outside
''' the enums are not rejected.
''' </summary>
Public Class Gutschein_DataFilter

    Public Enum GutscheinArt
        Alle = 0
        Geschenkgutschein = 1
        Warengutschrift = 2
        TGutschein = 3
        Werbegutschein = 4
        Rabattgutschein = 5
        ''' <summary>
        ''' The single-purpose kinds use 101 and 102, outside the range 0 to 5 of the other
        ''' kinds.
        ''' </summary>
        Geschenkgutschein_Einzweck = 101
        Warengutschrift_Einzweck = 102
    End Enum

    Public Enum Zeitraum
        Alle = 0
        Von = 1
        Seit = 2
    End Enum

    Public Enum Betrag
        Alle = 0
        Auswahl = 1
    End Enum

    Public Enum NummerExtern
        Alle = 0
        Auswahl = 1
    End Enum

    Public Enum Kasse
        Alle = 0
        Auswahl = 1
    End Enum

    Public Enum Kunde
        Alle = 0
        EinzelAuswahl = 1
        MehrfachAuswahl = 2
    End Enum

    Public Enum Parameter
        Alle = 0
        Auswahl = 1
    End Enum

    Public Enum GueltigAb
        Alle = 0
        Von = 1
        Seit = 2
    End Enum

    Public Enum GueltigBis
        Alle = 0
        Von = 1
        Seit = 2
    End Enum

#Region "Properties"
    'Default: Wenn die variable auf Alle = 0 steht, ist die Liste leer.
    'Sollen andere Art Werte gespeichert werden, muss die erste Art = von Alle = 0 gelöscht werden.
    Public Property listArt As New List(Of Integer)

    'Optionsbuttons: Optioninnenhalt Aktiv = 1 ja = 1, nein = 0, Alle = 0
    'Variabel keine Alle Auswahl möglich, deshalb als boolean
    Public Property bStatusEing As Boolean
    Public Property bStatusTeilEing As Boolean
    Public Property bStatusOffen As Boolean
    Public Property bStatusGesperrt As Boolean

    'Auswahl = 1 Alle Beträge = 0
    Public Property iAuswahlBetrag As Int32
    'Von: 0 - 0 / Beide Felder leer
    Public Property dBetragVon As Double
    'Bis: x - x / x beliebig, das höchste vor kommt das dem x entspricht.
    Public Property dBetragBis As Double

    'Combobox: NummerExtern Alle = 0 Auswahl = 1
    Public Property iAuswahlNummerExtern As Int32
    'Von: x / "0-Blank&0" / Unter 0-Blank&0 verstehe ich alle Nummern die mit NummerAbstatusprozess angefangen haben
    '= abgebuchte Gutscheine.
    Public Property strNummerExternVon As String
    'Bis: x / x beliebiges x
    Public Property strNummerExternBis As String

    'ZR Zeitraum Ausgelöst
    Public Property iZRAusg As Int32
    ''' <summary>
    ''' Dates that are never set keep Date.MinValue, the default of Date. The same holds for the
    ''' other date ranges below.
    ''' </summary>
    Public Property dtZRAusgVon As Date
    Public Property dtZRAusgBis As Date
    Public Property dtZRAusgSeit As Date

    'ZR Zeitraum Eingelöst
    Public Property iZREing As Int32
    Public Property dtZREingVon As Date
    Public Property dtZREingBis As Date
    Public Property dtZREingSeit As Date

    'Kasse
    'Kasse Alle = 0 Auswahl = 1
    'Kasse Ausgela
    Public Property iAusgKasse As Int32
    ''' <summary>
    ''' m_strcAusgKassen starts as Nothing, while listArt and listKundenNr are created with the
    ''' instance. A StringCol must be assigned before entries are added.
    ''' </summary>
    Dim m_strcAusgKassen As StringCol
    Public Property strcAusgKassen() As StringCol
        Get
            Return m_strcAusgKassen
        End Get
        Set(ByVal Value As StringCol)
            m_strcAusgKassen = Value
        End Set
    End Property
    'Kasse Eingelös
    Public Property iEingKasse As Int32
    ''' <summary>
    ''' Like the issuing registers, this list is Nothing until a StringCol is assigned.
    ''' </summary>
    Dim m_strcEingKassen As StringCol
    Public Property strcEingKassen() As StringCol
        Get
            Return m_strcEingKassen
        End Get
        Set(ByVal Value As StringCol)
            m_strcEingKassen = Value
        End Set
    End Property

    'Kunde
    'Combobox: Alle = o EinzelAuswahl = 1 MehrfachAuswahl = 2
    Public Property iKunden As Int32
    'Nur mit einer KundenNummer nach EinzelAuswahl geht es um diese einzelne Kommt diese mehrfach vor wird ein
    'Mehrfachauswahl durchgeführt.
    Public Property listKundenNr As New List(Of Integer)

    'Parameter
    'Combobox Alle = 0 Auswahl = 1
    Public Property iParameter As Int32
    'Gutschein kann teilweise eingelöst werden 1 = ja 0 = nein
    Public Property bParaTeileinloesung As Boolean
    ''' <summary>
    ''' Each parameter has a separate yes flag and no flag. Both start as False, and nothing
    ''' here stops both from being set.
    ''' </summary>
    Public Property bParaTeileinloesungNein As Boolean
    'Gutschein kann wiederaufgeladen werden 1 = ja 0 = nein
    Public Property bParaWiederaufladbar As Boolean
    Public Property bParaWiederaufladbarNein As Boolean
    'Gutschein kann bar ausgezahlt werden 1 = ja 0 = nein
    Public Property bParaBarauszahlbar As Boolean
    Public Property bParaBarauszahlbarNein As Boolean


    'Gutschein gültig ab die 3 Varianten Von - Bis / Seit / Alle
    'Combobox: Alle = 0 Von = 1 Seit 2
    Public Property iGueltigAb As Int32
    Public Property dtGueltigAbVon As Date
    Public Property dtGueltigAbBis As Date
    Public Property bGueltigAbNurMitDatum As Boolean
    Public Property dtGueltigAbSeit As Date

    'Gutschein gültig bis die 3 Varianten Von - Bis / Seit / Alle
    'Combobox: Alle = 0 Von = 1 Seit 2
    Public Property iGueltigBis As Int32
    Public Property dtGueltigBisVon As Date
    Public Property dtGueltigBisBis As Date
    Public Property dtGueltigBisSeit As Date
    Public Property bGueltigBisNurMitDatum As Boolean

#End Region
End Class
#End Region

''' <summary>
''' Customer strings start as "". Every other String field starts as Nothing, so readers must
''' allow for Nothing there. Numbers start at 0 and dates at Date.MinValue.
''' </summary>
Public Class Gutschein_DataDB

    'Notiz:
    'Dimensionieren gleichlauf mit den tabelle.
    'Array muss alle Felder erhalten.
    ' ###Änderung###
    'zum Löschen Nummer und Mandant notwendig

    Public strMandant As String
    Public strNummer As String
    'Da bei der Suche bei der Nummer das PrefixNummer nicht benötigt wird besser eine variable dafür
    Public strNummerExtern As String
    'Herausgabe Filiale,Kasse, Odate
    Public strFil As String
    Public strKasse As String
    Public dtAusDatum As Date
    'Gutscheinbetrag
    Public dBetrag As Double
    Public iArt As Int32
    'Einlösung Odate, EinlöseBetrag, EinlösungsFiliale
    Public dtEingDatum As Date
    Public dEingBetrag As Double
    Public strEingFiliale As String
    'Kunde: Nummer, Name, Anrede, Titel, Vorname, Nachname, Zusatz, Firma, Strasse, Land, PLZ, Ort
    Public strKundNr As String
    Public strKundName As String = ""
    Public strKundAnrede As String = ""
    Public strKundTitel As String = ""
    Public strKundVorname As String = ""
    Public strKundNachname As String = ""
    Public strKundZusatz As String = ""
    Public strKundFirma As String = ""
    Public strKundStrasse As String = ""
    Public strKundLand As String = ""
    Public strKundPLZ As String = ""
    Public strKundOrt As String = ""
    'Personal
    Public strPersNr As String
    Public strPersNname As String
    'Fremdwährung
    Public strFremdwaehrung As String
    Public iSatzNr As Int32
    Public iSperre As Int32
    Public strSperrtext As String
    Public strUser As String
    'Gueltigkeit ab und bis
    Public dtGueltigAb As Date
    Public dtGueltigBis As Date
    'Parameter
    Public iTeileinloesbar As Int32
    Public iWiederaufladbar As Int32
    Public iBarauszahlbar As Int32
    Public dtAufladeDatum As Date
    Public dAufladungBetrag As Double
    'Halbe Buchung HB
    Public iHBEW_ART As Int32
    Public dHBetrag As Double
    Public strHBEW_Kasse As String
    Public dtHDatum As Date
    Public strHZeit As String
    Public strHFiliale As String
    Public strHBeleg As String
    Public strHPersNr As String
    Public strHPersName As String
    Public strHNummerExtern As String
    Public iMwSt As Int32
    Public dMwStProz As Double

End Class

''' <summary>
''' All fields keep their type defaults until assigned: Nothing for String, 0 for numbers,
''' Date.MinValue for dates.
''' </summary>
Public Class Gutschein_DataDetail
    'Notiz:
    'Dimensionieren gleichlauf mit den tabelle.
    'Array muss alle Felder erhalten.

    Public strNummer As String
    Public strNummerExtern As String
    Public strKasse As String
    Public iBEW_ART As Int32
    Public dBetrag As Double
    Public strBEW_Kasse As String
    Public dtDatum As Date
    Public strZeit As String
    Public strFiliale As String
    Public strBeleg As String
    Public strPersNr As String
    Public strPersName As String
    Public iAEND_ART As Int32
    Public strWertAlt As String
    Public strWertNeu As String

End Class

''' <summary>
''' Each value has its own Setzen flag. Setting a value does not set the flag, and a new
''' instance has every flag False and every number 0.
''' </summary>
Public Class Gutschein_StapelSettings

    Private m_iAnzArtSetzen As Int32
    Private m_iAnzMehrzweckEinzweck As Int32
    Private m_iAnzKundeSetzen As Int32
    Private m_iAnzPersonalSetzen As Int32
    Private m_iAnzGueltigAbSetzen As Int32
    Private m_iAnzGueltigBisSetzen As Int32
    Private m_iAnzTeileinloesbarSetzen As Int32
    Private m_iAnzWiederaufladbarSetzen As Int32
    Private m_iAnzBarauszahlbarSetzen As Int32

    Public Property ArtSetzen As Boolean

    Public Property Art As Int32

    Public Property MehrzweckEinzweck As Int32

    Public Property KundeSetzen As Boolean

    Public Property KundNr As Int32

    Public Property PersonalSetzen As Boolean

    Public Property PersNr As Int32

    Public Property GueltigAbSetzen As Boolean

    Public Property GueltigAb As DateTime

    Public Property GueltigBisSetzen As Boolean

    Public Property GueltigBis As DateTime

    Public Property TeileinloesbarSetzen As Boolean

    Public Property Teileinloesbar As Int32

    Public Property WiederaufladbarSetzen As Boolean

    Public Property Wiederaufladbar As Int32

    Public Property BarauszahlbarSetzen As Boolean

    Public Property Barauszahlbar As Int32

End Class
