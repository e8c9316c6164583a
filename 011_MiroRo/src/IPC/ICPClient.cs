using System;
using System.ServiceModel;
using HisCloudLib.Basis;
using HisCloudLib.Versand;
using HisCloudLib.DZV;
using HisCloudLib.POSXChange;

namespace MiroRo.IPC
{
    /// <summary>
    /// <c>ICPClient</c> Client Objekt, um mit dem Interprozess Server commuizieren zu können.
    /// </summary>
    public class ICPClient
    {
        private IPCContract channel;

        /// <summary>
        /// Der Konstruktor
        /// </summary>
        /// <param name="myEndPointAdress">Der EndPoint Name</param>
        public ICPClient(string myEndPointAdress)
        {
            string EndPointAdress = @"net.tcp:" + myEndPointAdress;
            NetTcpBinding binding = new NetTcpBinding(SecurityMode.None);
            EndpointAddress endpoint = new EndpointAddress(EndPointAdress);
            // Opening the factory leaves an ambient transaction on this thread under Mono, as IPCStartServer's host.
            System.Transactions.Transaction pTransaction = System.Transactions.Transaction.Current;
            channel = ChannelFactory<IPCContract>.CreateChannel(binding, endpoint);
            System.Transactions.Transaction.Current = pTransaction;
        }

        /// <summary>
        /// Bestätigt die Versendung der Waren im DZV. Sobald die Bestätigung gesendet wurde, darf 
        /// zu dieser Rechnung nichts mehr verändert, gelöscht oder storniert werden!
        /// </summary>
        /// <param name="iRechNr">Die Rechnungsnummer</param>
        /// <returns>true/false bei Erfolg/Misserfolg</returns>
        public bool setVersandBestaetigungRechnung(int iRechNr)
        {
            return channel.setDZVVersandBestaetigungRechnung(iRechNr);
        }

        /// <summary>
        /// Holt die Rechnung und das Label als PDF-Datei aus dem HIS zu einer Versenderechnung.
        /// </summary>
        /// <param name="rechnr">Die REchnungsnummer</param>
        /// <returns>Ein Objekt mit den 2 Dokumenten als PDF Datei</returns>
        public DZVVersandPapiere getVersandPapiere(int rechnr)
        {
            return channel.getDZVVersandpapiere(rechnr);
        }

        /// <summary>
        /// Storniert die eine Versenderechnung im ERP
        /// </summary>
        /// <param name="iRechNr">Die Rechnungsnummer</param>
        /// <returns>true/false bei Erfolg/Misserfolg</returns>
        public bool setStorniereRechnung(int iRechNr)
        {
            return channel.setDZVStorniereRechnung(iRechNr);
        }

        /// <summary>
        /// DZVHisBestellungAblehnen() Bestellung komplett ablehnen/cancel
        /// </summary>
        /// <param name="oAnfrageBestellungAblehnen">AnfrageBestellungAblehnen Objekt</param>
        /// <returns>Errorcode</returns>
        public Errorcode setDZVHisBestellungAblehnen(AnfrageBestellungAblehnen oAnfrageBestellungAblehnen)
        {
            return channel.setDZVHisBestellungAblehnen(oAnfrageBestellungAblehnen);
        }

        /// <summary>
        /// DZVHisBestellungAnnehmen() Bestellung komplett annehmen/akzeptieren
        /// </summary>
        /// <param name="oAnfrageBestellungAnnehmen">AnfrageBestellungAnnehmen Objekt</param>
        /// <returns>Errorcode</returns>
        public Errorcode setDZVHisBestellungAnnehmen(AnfrageBestellungAnnehmen oAnfrageBestellungAnnehmen)
        {
            return channel.setDZVHisBestellungAnnehmen(oAnfrageBestellungAnnehmen);
        }

        /// <summary>
        /// DZVHisBestellungStornieren() Bestellung komplett stornieren
        /// </summary>
        /// <param name="oAnfrageBestellungStornieren">AnfrageBestellungStornieren Objekt</param>
        /// <returns>Errorcode</returns>
        public Errorcode setDZVHisBestellungStornieren(AnfrageBestellungStornieren oAnfrageBestellungStornieren)
        {
            return channel.setDZVHisBestellungStornieren(oAnfrageBestellungStornieren);
        }

        /// <summary>
        /// DZVHisBestellungVersandBestaetigen() Versand bestätigen
        /// Eine DHL-Versandmarke mit evtl. einem Retourenlabel sollte in den Auftragsinformationen vorhanden sein und kann abgerufen werden
        /// </summary>
        /// <param name="oAnfrageBestellungBestaetigen">AnfrageBestellungBestätigen Objekt</param>
        /// <returns>Errorcode</returns>
        public Errorcode setDZVHisBestellungVersandBestaetigen(AnfrageBestellungBestätigen oAnfrageBestellungBestaetigen)
        {
            return channel.setDZVHisBestellungVersandBestaetigen(oAnfrageBestellungBestaetigen);
        }

        /// <summary>
        /// DZVHisBestellungHoleDokumente() Holt alle Papiere als JPG
        /// </summary>
        /// <param name="oAnfrageDokumente">AnfrageDokumente Objekt</param>
        /// <returns>Ein Objekt mit den Dokumenten</returns>
        public DZVVersandPapiere DZVHisBestellungHoleDokumente(HisCloudLib.DZV.AnfrageDokumente oAnfrageDokumente)
        {
            return channel.DZVHisBestellungHoleDokumente(oAnfrageDokumente);
        }

        /// <summary>
        /// getBestände holt die Filialbestände eines Artikels
        /// </summary>
        /// <param name="filiale">Die Filiale um welche es geht</param>
        /// <param name="iartnr">die IArtNr des Artikels</param>
        /// <returns>Ein Array mit den Beständen für die Größen</returns>
        public int[] getBestände(string filiale, string iartnr)
        {
            return channel.getDVZBestände(filiale, iartnr);
        }

        /// <summary>
        /// getBestand holt den Filialbestände eines Artikels in einer bestimmten Größe
        /// </summary>
        /// <param name="filiale">Die Filiale um welche es geht</param>
        /// <param name="iartnr">die IArtNr des Artikels</param>
        /// <param name="groesse">Die Größe des Artikels</param>
        /// <returns>Der Bestand</returns>
        public int getBestand(string filiale, string iartnr, int groesse)
        {
            return channel.getDVZBestand(filiale, iartnr, groesse);
        }

        /// <summary>
        /// Holt in der POSXChange-Schnittstelle den Bestand eines Artikels vom Server ab
        /// </summary>
        /// <param name="Abfrage">Das Objektmit den Übergabedaten</param>
        /// <returns>Das Objekt mit den Rückgabedaten</returns>
        public Antwort_Abfrage_Bestand POSXChange_holeBestand(Abfrage_Bestand Abfrage)
        {
            return channel.POSXChange_holeBestand(Abfrage);
        }

        /// <summary>
        /// Holt in der POSXChange-Schnittstelle die Gutschein-Buchungen zu eine Gutschein-Nummer, ggf. ausgeschlossen einer Buchnung ab.
        /// </summary>
        /// <param name="Abfrage">Das Objektmit den Übergabedaten</param>
        /// <returns>Das Objekt mit den Rückgabedaten</returns>
        public Antwort_Abfrage_GutscheinBuchungen POSXChange_holeGutscheinBuchungen(Abfrage_GutscheinBuchungen Abfrage)
        {
            return channel.POSXChange_holeGutscheinBuchungen(Abfrage);
        }

        /// <summary>
        /// Buch in der POSXChange-Schnittstelle temopräre Verkaufsdaten
        /// </summary>
        /// <param name="Meldung">Das Objektmit den Übergabedaten</param>
        /// <returns>Das Objekt mit den Rückgabedaten</returns>
        public Antwort_Meldung POSXChange_bucheVERKTEMP(Meldung_VerkTemp Meldung)
        {
            return channel.POSXChange_bucheVERKTEMP(Meldung);
        }

        /// <summary>
        /// Bucht in der POSXChange-Schnittstelle temopräre Gutschein-Daten
        /// </summary>
        /// <param name="Meldung">Das Objektmit den Übergabedaten</param>
        /// <returns>Das Objekt mit den Rückgabedaten</returns>
        public Antwort_Meldung POSXChange_bucheGUTSTEMP(Meldung_GutsTemp Meldung)
        {
            return channel.POSXChange_bucheGUTSTEMP(Meldung);
        }

        /// <summary>
        /// Bucht in der POSXChange-Schnittstelle temopräre Wareneingang-Mini-Daten
        /// </summary>
        /// <param name="Meldung">Das Objektmit den Übergabedaten</param>
        /// <returns>Das Objekt mit den Rückgabedaten</returns>
        public Antwort_Meldung POSXChange_bucheWETemp(Meldung_WETemp Meldung)
        {
            return channel.POSXChange_bucheWETemp(Meldung);
        }

        /// <summary>
        /// Bucht in der POSXChange-Schnittstelle temopräre Warenbewegungs-Daten
        /// </summary>
        /// <param name="Meldung">Das Objektmit den Übergabedaten</param>
        /// <returns>Das Objekt mit den Rückgabedaten</returns>
        public Antwort_Meldung POSXChange_bucheWVTemp(Meldung_WVTemp Meldung)
        {
            return channel.POSXChange_bucheWVTemp(Meldung);
        }
    }
}
