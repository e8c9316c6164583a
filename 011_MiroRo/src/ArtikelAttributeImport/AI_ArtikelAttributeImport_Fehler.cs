/*
 * Defines the error codes of the attribute import and an object that records one such error. The
 * object holds the row, article ID, HIS attribute and value the error concerns, plus an optional
 * detail text. getFehlerText turns a code into a fixed German message, either for the stored code
 * or, through the static overload, for any code passed in. The codes fall into three groups:
 * problems with the article or the attribute value (1 to 10), failures while checking or writing a
 * value (11 to 14), and problems with the CSV row itself (15 to 17).
 */
namespace MiroRo.ArtikelAttributeImport
{
    /// <summary>
    /// Import-organisatorische Fehlercodes
    /// </summary>
    public enum EArtikelAttributeImport_FehlerCode
    {
        /// <summary>
        /// Zero means no error. The values are written out explicitly, and the default branch of
        /// getFehlerText reports the number of any code that is not listed here.
        /// </summary>
        OK = 0, // kein Fehler
        /// <summary>
        /// Codes 1 to 10 concern the article ID or the attribute and its value: an invalid ID or
        /// attribute, an ID/number or text that is invalid, empty, ambiguous or too long, or a
        /// value that may not be replaced or deleted.
        /// </summary>
        ArtikelIDUngueltig = 1,
        HISAttributUngueltig = 2,
        AttributIDUngueltig = 3,
        AttributIDTextLeer = 4,
        AttributTextUngueltig = 5,
        AttributTextMehrfach = 6,
        AttributTextZuLang = 7,
        AttributNichErsetzbar = 8,
        AttributNichtLoeschbar = 9,
        AttributIDLaengeFalsch = 10,

        /// <summary>
        /// Codes 11 to 14 belong to checking and writing a value. The messages for 13 and 14 say
        /// that the article already holds a value and that this value was left as it is.
        /// </summary>
        FehlerBeiPruefungWert = 11,
        FehlerBeiSchreibenWert = 12,
        AttributNichtErsetzt = 13,
        AttributNichtGeloescht = 14,

        /// <summary>
        /// Codes 15 to 17 describe a bad input row: a column count that differs from the header, an
        /// invalid CSV format, or no article ID found for the row.
        /// </summary>
        ZeileAnzahlSpaltenUngleichKopfzeile = 15,
        ZeileCSVFormatUngueltig = 16,
        ZeileArtikelIDNichtErmittelbar = 17
    }

    /// <summary>
    /// Klasse zur Ablage eines import-organisatorischen Fehlers.
    /// </summary>
    public class AI_ArtikelAttributeImport_Fehler
    {
        private int m_iZeile;
        private string m_strArtikelID;
        private string m_strHISAttribut;
        private string m_strWert;
        private EArtikelAttributeImport_FehlerCode m_iFehlerCode;
        private string m_strFehlerDetail;

        /// <summary>
        /// Sets FehlerDetail to an empty string rather than null, so callers can print it without a
        /// null check.
        /// </summary>
        public AI_ArtikelAttributeImport_Fehler(int iZeile, string strArtikelID, string strHISAttribut, string strWert, EArtikelAttributeImport_FehlerCode iFehlerCode)
        {
            m_iZeile = iZeile;
            m_strArtikelID = strArtikelID;
            m_strHISAttribut = strHISAttribut;
            m_strWert = strWert;
            m_iFehlerCode = iFehlerCode;
            m_strFehlerDetail = "";
        }

        /// <summary>
        /// Runs the five-argument constructor first and only then replaces the empty detail with
        /// the given text.
        /// </summary>
        public AI_ArtikelAttributeImport_Fehler(int iZeile, string strArtikelID, string strHISAttribut, string strWert, EArtikelAttributeImport_FehlerCode iFehlerCode, string strFehlerDetail)
            : this(iZeile, strArtikelID, strHISAttribut, strWert, iFehlerCode)
        {
            m_strFehlerDetail = strFehlerDetail;
        }


        public int Zeile
        {
            get
            {
                return m_iZeile;
            }
            set
            {
                m_iZeile = value;
            }
        }

        public string ArtikelID
        {
            get
            {
                return m_strArtikelID;
            }
            set
            {
                m_strArtikelID = value;
            }
        }

        public string HISAttribut
        {
            get
            {
                return m_strHISAttribut;
            }
            set
            {
                m_strHISAttribut = value;
            }
        }

        public string Wert
        {
            get
            {
                return m_strWert;
            }
            set
            {
                m_strWert = value;
            }
        }

        public EArtikelAttributeImport_FehlerCode FehlerCode
        {
            get
            {
                return m_iFehlerCode;
            }
            set
            {
                m_iFehlerCode = value;
            }
        }

        public string FehlerDetail
        {
            get
            {
                return m_strFehlerDetail;
            }
            set
            {
                m_strFehlerDetail = value;
            }
        }

        /// <summary>
        /// Delegates to the static overload with the stored code, so both calls give the same text
        /// for the same code.
        /// </summary>
        public string getFehlerText()
        {
            return getFehlerText(m_iFehlerCode);
        }

        /// <summary>
        /// Each listed code maps to one fixed message. A value outside the enum, produced by
        /// casting an int, falls to the default branch. Example:
        /// (EArtikelAttributeImport_FehlerCode)42 returns "Unbekannter FehlerCode: 42," including
        /// the trailing comma.
        /// </summary>
        public static string getFehlerText(EArtikelAttributeImport_FehlerCode iFehlerCode)
        {
            string strFehlertext;
            switch (iFehlerCode)
            {
                case EArtikelAttributeImport_FehlerCode.OK:
                    strFehlertext = "OK / KEIN Fehler";
                    break;
                case EArtikelAttributeImport_FehlerCode.ArtikelIDUngueltig:
                    strFehlertext = "Artikel-ID ist ungültig / unbekannter Artikel";
                    break;
                case EArtikelAttributeImport_FehlerCode.HISAttributUngueltig:
                    strFehlertext = "HIS-Attribut ungültig";
                    break;
                case EArtikelAttributeImport_FehlerCode.AttributIDUngueltig:
                    strFehlertext = "Der Wert ist als ID/Nr für das Attribut nicht gültig.";
                    break;
                case EArtikelAttributeImport_FehlerCode.AttributIDTextLeer:
                    strFehlertext = "Es ist kein Text zu der ID/Nr für das Attribut eingetragen.";
                    break;
                case EArtikelAttributeImport_FehlerCode.AttributTextUngueltig:
                    strFehlertext = "ID/Nr konnte nicht aus Wert bestimmt werden, da der Wert als Text für das Attribut nicht gültig ist.";
                    break;
                case EArtikelAttributeImport_FehlerCode.AttributTextMehrfach:
                    strFehlertext = "ID/Nr konnte nicht aus Wert bestimmt werden, da der Wert mehrfach als Text für das Attribut mehrfach vohanden ist.";
                    break;
                case EArtikelAttributeImport_FehlerCode.AttributTextZuLang:
                    strFehlertext = "Der Wert ist zu lang für das Attribut.";
                    break;
                case EArtikelAttributeImport_FehlerCode.AttributNichErsetzbar:
                    strFehlertext = "Das Attribut ist nicht ersetzbar.";
                    break;
                case EArtikelAttributeImport_FehlerCode.AttributNichtLoeschbar:
                    strFehlertext = "Das Attribut ist nicht löschbar.";
                    break;
                case EArtikelAttributeImport_FehlerCode.AttributIDLaengeFalsch:
                    strFehlertext = "Falsche Länge für ID/Nr.";
                    break;

                case EArtikelAttributeImport_FehlerCode.FehlerBeiPruefungWert:
                    strFehlertext = "Fehler bei Prüfung des Werts auf Gültigkeit.";
                    break;
                case EArtikelAttributeImport_FehlerCode.FehlerBeiSchreibenWert:
                    strFehlertext = "Fehler bei Schreiben des Werts.";
                    break;
                case EArtikelAttributeImport_FehlerCode.AttributNichtErsetzt:
                    strFehlertext = "Das Attribut ist beim Artikel bereits gefüllt. Der Wert wurde nicht ersetzt.";
                    break;
                case EArtikelAttributeImport_FehlerCode.AttributNichtGeloescht:
                    strFehlertext = "Das Attribut ist beim Artikel bereits gefüllt. Der Wert wurde nicht gelöscht.";
                    break;
                case EArtikelAttributeImport_FehlerCode.ZeileAnzahlSpaltenUngleichKopfzeile:
                    strFehlertext = "Die Anzahl der Spalten passt nicht zur Kopfzeile.";
                    break;
                case EArtikelAttributeImport_FehlerCode.ZeileCSVFormatUngueltig:
                    strFehlertext = "Ungültiges CSV-Format.";
                    break;
                case EArtikelAttributeImport_FehlerCode.ZeileArtikelIDNichtErmittelbar:
                    strFehlertext = "Artikel-ID der Zeile konnte nicht ermittelt werden.";
                    break;

                default:
                    // The code is cast to int so that the number, not an enum name, appears in the
                    // text.
                    strFehlertext = string.Format("Unbekannter FehlerCode: {0},", (int)iFehlerCode);
                    break;
            }
            return strFehlertext;
        }

    }
}
