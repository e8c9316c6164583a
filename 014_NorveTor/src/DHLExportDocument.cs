/*
 * Carries the data for a DHL export customs document: a header with shipping cost, invoice number
 * and place of posting, plus one position per goods line.
 */
using System.Collections.Generic;

namespace NorveTor
{
    public class DHLExportDocumentPosition
    {
        public int iMenge;
        public double dGewichtInKG;
        public double dWarenWert;
        public string strBeschreibung = string.Empty;
        public string strLaenderCodeHerkunft = string.Empty;
        public string strZolltarifNr = string.Empty;
    }

    public class DHLExportDokument
    {
        public double dVersandkosten;
        /// <summary>
        /// Not initialised, so it stays null until a caller assigns a list.
        /// </summary>
        public List<DHLExportDocumentPosition> listPositionen;
        public string strRechnungsnummer = string.Empty;
        public string strOrtDerEinlieferung = string.Empty;
    }
}
