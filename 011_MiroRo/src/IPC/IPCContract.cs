/*
 * Declares, as a WCF service contract, the operations one process can call in another. They cover
 * stock lookups per branch and article, shipping papers and invoice status changes keyed by
 * invoice number, order decisions sent as request objects, and POSXChange queries and bookings.
 * The interface holds no state and requires no call order.
 */
using System.ServiceModel;
using HisCloudLib.Basis;

namespace MiroRo.IPC
{
    /// <summary>
    /// Der Contract der Interprozesskommunikation: was IPCServer anbietet und ICPClient aufruft
    /// (DZV-Bestellungen und POSXChange).
    /// </summary>
    [ServiceContract]
    public interface IPCContract
    {
        [OperationContract]
        int getDVZBestand(string filiale, string iartnr, int groesse);

        /// <summary>
        /// Unlike getDVZBestand, this takes no size and returns one int per entry in an array.
        /// </summary>
        [OperationContract]
        int[] getDVZBestände(string filiale, string iartnr);

        [OperationContract]
        HisCloudLib.Versand.DZVVersandPapiere getDZVVersandpapiere(int iRechNr);

        [OperationContract]
        bool setDZVStorniereRechnung(int iRechNr);

        [OperationContract]
        bool setDZVVersandBestaetigungRechnung(int iRechNr);

        /// <summary>
        /// The order operations from here on take one request object each and return an Errorcode,
        /// while the invoice operations above return only a bool.
        /// </summary>
        [OperationContract]
        Errorcode setDZVHisBestellungAblehnen(HisCloudLib.DZV.AnfrageBestellungAblehnen oAnfrageBestellungAblehnen);

        [OperationContract]
        Errorcode setDZVHisBestellungAnnehmen(HisCloudLib.DZV.AnfrageBestellungAnnehmen oAnfrageBestellungAnnehmen);

        [OperationContract]
        Errorcode setDZVHisBestellungStornieren(HisCloudLib.DZV.AnfrageBestellungStornieren oAnfrageBestellungStornieren);

        [OperationContract]
        Errorcode setDZVHisBestellungVersandBestaetigen(HisCloudLib.DZV.AnfrageBestellungBestätigen oAnfrageBestellungBestaetigen);

        /// <summary>
        /// Returns the same paper type as getDZVVersandpapiere, but chosen by a request object
        /// rather than by invoice number.
        /// </summary>
        [OperationContract]
        HisCloudLib.Versand.DZVVersandPapiere DZVHisBestellungHoleDokumente(HisCloudLib.DZV.AnfrageDokumente oAnfrageDokumente);

        [OperationContract]
        HisCloudLib.POSXChange.Antwort_Abfrage_Bestand POSXChange_holeBestand(HisCloudLib.POSXChange.Abfrage_Bestand Abfrage);

        [OperationContract]
        HisCloudLib.POSXChange.Antwort_Abfrage_GutscheinBuchungen POSXChange_holeGutscheinBuchungen(HisCloudLib.POSXChange.Abfrage_GutscheinBuchungen Abfrage);

        /// <summary>
        /// The four booking operations all answer with the shared Antwort_Meldung type.
        /// </summary>
        [OperationContract]
        HisCloudLib.POSXChange.Antwort_Meldung POSXChange_bucheVERKTEMP(HisCloudLib.POSXChange.Meldung_VerkTemp Meldung);

        [OperationContract]
        HisCloudLib.POSXChange.Antwort_Meldung POSXChange_bucheGUTSTEMP(HisCloudLib.POSXChange.Meldung_GutsTemp Meldung);

        [OperationContract]
        HisCloudLib.POSXChange.Antwort_Meldung POSXChange_bucheWETemp(HisCloudLib.POSXChange.Meldung_WETemp Meldung);

        [OperationContract]
        HisCloudLib.POSXChange.Antwort_Meldung POSXChange_bucheWVTemp(HisCloudLib.POSXChange.Meldung_WVTemp Meldung);
    }
}
