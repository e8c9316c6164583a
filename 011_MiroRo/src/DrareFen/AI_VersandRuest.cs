/*
 * Runs the shipping pick order of one station. It picks invoices that are waiting to be picked,
 * turns their deliverable positions into pick-list records under a header, records the picked
 * quantities, and at the end books the order and deletes it. Invoices are chosen one at a time,
 * steered by the picker's current aisle through holeNaechsteRechnung, or, when PickModus is 1,
 * several at once for a multi-container cart through holeLaufzettelMulti. That path has a
 * chaotic-storage variant that gives every single unit its own stock location. A claimed invoice
 * header moves to STATUS_RUEST_WIRD_GERUESTET, and buche later moves it to
 * STATUS_RUEST_ZU_DRUCKEN. The invoice, stock-location and cart files are opened lazily into
 * shared fields, reselected to the index each method needs, and closed by closeDateien and
 * Dispose.
 */
#region Imports

using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using HisUsr;
using MiroRo;
using MiroRo.Artikel;
using MiroRo.Misc;
using MiroRo.Umlagern;
using MiroRo.DrareFen;

#endregion

namespace MiroRo.DrareFen
{
    /// <summary>
    ///     Versandrüst-Auftrag
    /// </summary>
    public class AI_VersandRuest : AI_UmlRuest
    {
        #region Declarations

        /// <summary>
        /// Cached cart number. Null means it has not been read yet; getWagen and setWagen fill it,
        /// and reset clears it.
        /// </summary>
        private string m_strWagen;
        /// <summary>
        /// Invoice numbers handed out by the Rechnungen property; the parameterless constructor
        /// creates the list empty.
        /// </summary>
        protected ArrayList m_alRechnungen;
        /// <summary>
        /// Invoice header file, opened lazily. Methods select index VSK_RN, sought by invoice
        /// number, or VSK_RRST, sought by the pick status STATUS_RUEST_ZU_RUESTEN and scanned while
        /// RUESTATUS keeps that value.
        /// </summary>
        protected TaldeVik.DBDatei m_VSK_RECH;
        /// <summary>
        /// Invoice position file, used through index VSP_RNP: a seek on an invoice number lands on
        /// its first position, and the positions of that invoice follow while RECHNR stays the
        /// same.
        /// </summary>
        protected TaldeVik.DBDatei m_VSP_RECH;
        /// <summary>
        /// Stock-location file of the articles, sought under index ART_LAGR by the internal article
        /// number with the warehouse appended.
        /// </summary>
        protected TaldeVik.DBDatei m_ART_LAGR;
        /// <summary>
        /// Cart header file. In PickModus 1, buche appends one record per booking with cart,
        /// timestamp, station and GEDRUCKT 0.
        /// </summary>
        protected TaldeVik.DBDatei m_VSK_RWGN;
        /// <summary>
        /// Cart line file. In PickModus 1, buche appends one record per invoice with cart,
        /// timestamp, container, invoice number and GEDRUCKT 0.
        /// </summary>
        protected TaldeVik.DBDatei m_VSP_RWGN;

        #endregion

        #region Konstanten

        /// <summary>
        ///     Soll der Laufzettel nach "Pickmodus1", wenn entsprechend in der Ini-Datei vorgegeben, erstellt werden?
        /// </summary>
        public static int PickModus
        {
            // The value is read from the ini file once and kept in m_iPickModus, whose
            // int.MaxValue start value marks it as unread.
            get
            {
                // An ini value of -1, which is also the default passed to GetIniApp, is replaced
                // by 1 when RundSObranor is set and by 0 otherwise. The replaced value is cached
                // too, so the setting is not consulted again.
                if (m_iPickModus == int.MaxValue)
                {
                    m_iPickModus = MiroRoNET.GetIniApp("RuestenVersand", "PickModus", -1);
                    if (m_iPickModus == -1)
                        //Standard-Einstellung abhängig von der Kundeneinstellung
                        m_iPickModus = AI_Einstellungen.RundSObranor ? 1 : 0;
                }

                // Only the value 1 passes this range test. A stored 2 or -5 makes the getter
                // return 0, and all callers test PickModus == 1 to switch to multi-container
                // picking.
                if (m_iPickModus > 0 && m_iPickModus <= 1)
                {
                    //Multi-Rüsten mit Laufzettel
                    //Hilfsmittel - Wagen - Form mit 20 Containern

                    return m_iPickModus;
                }

                //Pick-Liste
                return 0;
            }
        }

        /// <summary>
        ///     Wenn eine Pickliste erstellt wird und das Limit 'PickMaxMenge' (siehe Ini-Datei) erreicht wird,
        ///     wie viele Positionen sollen maximal auf die Liste aufgenommen werden?
        /// </summary>
        public static int PickMaxMenge
        {
            // Caps how many invoices holeLaufzettelMulti and holeLaufzettelMultiChaos take for one
            // cart.
            get
            {
                // 0 marks the cache as unread, so an ini value of 0 is read again on every call.
                // The default is the container count.
                if (m_iPickMaxMenge == 0)
                {
                    m_iPickMaxMenge = MiroRoNET.GetIniApp("RuestenVersand", "PickMaxMenge", PickAnzContainer);
                }

                // The result never exceeds the container count. With PickMaxMenge 30 and
                // PickAnzContainer 20 the getter returns 20, so a cart never gets more invoices
                // than it has containers.
                if (m_iPickMaxMenge > PickAnzContainer)
                {
                    return PickAnzContainer;
                }

                return m_iPickMaxMenge;
            }
        }

        /// <summary>
        ///     Wenn ein Laufzettel (nach IPC oder Pickmodus) erstellt wird, wie viele Container sollen für diesen Laufzettel
        ///     verwendet werden?
        /// </summary>
        public static int PickAnzContainer
        {
            get
            {
                // 0 marks the cache as unread, and the default is 20 containers. A stored 0 is
                // read again on each call and returned as 0, which also limits PickMaxMenge to 0.
                if (m_iPickAnzMenge == 0)
                {
                    m_iPickAnzMenge = MiroRoNET.GetIniApp("RuestenVersand", "PickAnzContainer", 20);
                }

                return m_iPickAnzMenge;
            }
        }

        /// <summary>
        ///     Wenn ein Laufzettel (nach IPC oder Pickmodus) erstellt wird und mehrere Container (PickAnzContainer) im Pick-Wagen
        ///     vorhanden sind, wie viele Container sollen die "große" Größe haben?
        /// </summary>
        public static int ContainerGrossMenge
        {
            get
            {
                // Same lazy pattern as the other counters: 0 means unread, and the default is 2
                // large containers.
                if (m_iContainerGrossMenge == 0)
                {
                    m_iContainerGrossMenge = MiroRoNET.GetIniApp("RuestenVersand", "ContainerGrossMenge", 2);
                }

                return m_iContainerGrossMenge;
            }
        }

        /// <summary>
        ///     Wenn ein Laufzettel (nach IPC oder Pickmodus) erstellt wird und mehrere Container (PickAnzContainer) im Pick-Wagen
        ///     vorhanden sind, wie heißt der erste Container mit der "großen" Größe?
        /// </summary>
        public static int ContainerGrossStart
        {
            get
            {
                // 0 means unread, so an ini value of 0 cannot be cached. The default start number
                // for the large containers is 1.
                if (m_iContainerGrossStart == 0)
                {
                    m_iContainerGrossStart = MiroRoNET.GetIniApp("RuestenVersand", "ContainerGrossStart", 1);
                }

                return m_iContainerGrossStart;
            }
        }

        /// <summary>
        ///     Wenn ein Laufzettel (nach IPC oder Pickmodus) erstellt wird und mehrere Container (PickAnzContainer) im Pick-Wagen
        ///     vorhanden sind, wie viele Container sollen die "mittlere" Größe haben?
        /// </summary>
        public static int ContainerMittelMenge
        {
            get
            {
                // Lazy read with 0 as the unread marker; by default 1 container of medium size.
                if (m_iContainerMittelMenge == 0)
                {
                    m_iContainerMittelMenge = MiroRoNET.GetIniApp("RuestenVersand", "ContainerMittelMenge", 1);
                }

                return m_iContainerMittelMenge;
            }
        }

        /// <summary>
        ///     Wenn ein Laufzettel (nach IPC oder Pickmodus) erstellt wird und mehrere Container (PickAnzContainer) im Pick-Wagen
        ///     vorhanden sind, wie heißt der erste Container mit der "mittleren" Größe?
        /// </summary>
        public static int ContainerMittelStart
        {
            get
            {
                // Lazy read of the first medium container number, with a default of 1. A stored 0
                // is read again on each access.
                if (m_iContainerMittelStart == 0)
                {
                    m_iContainerMittelStart = MiroRoNET.GetIniApp("RuestenVersand", "ContainerMittelStart", 1);
                }

                return m_iContainerMittelStart;
            }
        }

        /// <summary>
        ///     Wenn ein Laufzettel (nach IPC oder Pickmodus) erstellt wird und mehrere Container (PickAnzContainer) im Pick-Wagen
        ///     vorhanden sind, wie viele Container sollen die "kleine" Größe haben?
        /// </summary>
        public static int ContainerKleinMenge
        {
            get
            {
                // Lazy read with 0 as the unread marker; by default 1 small container.
                if (m_iContainerKleinMenge == 0)
                {
                    m_iContainerKleinMenge = MiroRoNET.GetIniApp("RuestenVersand", "ContainerKleinMenge", 1);
                }

                return m_iContainerKleinMenge;
            }
        }

        /// <summary>
        ///     Wenn ein Laufzettel (nach IPC oder Pickmodus) erstellt wird und mehrere Container (PickAnzContainer) im Pick-Wagen
        ///     vorhanden sind, wie heißt der erste Container mit der "kleinen" Größe?
        /// </summary>
        public static int ContainerKleinStart
        {
            get
            {
                // Lazy read of the first small container number, with a default of 1. A stored 0
                // is read again on each access.
                if (m_iContainerKleinStart == 0)
                {
                    m_iContainerKleinStart = MiroRoNET.GetIniApp("RuestenVersand", "ContainerKleinStart", 1);
                }

                return m_iContainerKleinStart;
            }
        }

        /// <summary>
        /// Read by the multi-container selection. When it is false, each invoice's position scan
        /// stops at its first deliverable position without marking the invoice as pickable.
        /// </summary>
        public static bool IgnoreLager
        {
            get
            {
                // Int32.MaxValue marks the field as unread; the ini default is 1.
                if (iIgnoreLager == int.MaxValue)
                    iIgnoreLager = MiroRoNET.GetIniApp("RuestenVersand", "IgnoreLager", 1);
                // Only the exact value 1 gives true. 0, 2 and -1 all give false.
                if (iIgnoreLager != 1)
                    return false;
                else
                    return true;

            }
        }

        #endregion

        #region MDL_WrapperBase Implementierungen

        /// <summary>
        /// Comparison delegate for List.Sort in the multi-container paths. It builds a new comparer
        /// on every call and uses the Rennenorn comparer when istKundeRennenorn is set, the same
        /// choice holeLaufzettel makes for its ArrayList sort, so all paths order positions alike.
        /// </summary>
        private static int CompareRuestPos(AI_UmlRuest.structRuestPos x,
            AI_UmlRuest.structRuestPos y)
        {
            System.Collections.IComparer sortComparer = null;
            if (istKundeRennenorn)
                sortComparer = new SortComparerForStructRuestPosForRennenorn();
            else
                sortComparer = new SortComparerForStructRuestPos();
            return sortComparer.Compare(x, y);
        }

        #endregion

        #region Konstruktoren

        /// <summary>
        ///     Konstruktor<br/>
        /// </summary>
        public AI_VersandRuest()
        {
            // Header and position table names. insert, holeLaufzettel and the update methods open
            // their files by these names, so they must be set before any of those methods runs.
            m_strNameRUESTKOP = "VSK_RUST";
            m_strNameRUESTPOS = "VSP_RUST";
            // The list must exist before Rechnungen is read, because the property copies it
            // without a null check.
            m_alRechnungen = new ArrayList();
        }

        /// <summary>
        ///     Konstruktor<br/>
        ///     °Liest das Versandrüstauftrag Kopfdatensatz mit der ID 'iID'.
        /// </summary>
        /// <param name="iID">Die ID des zu öffnenden Versandrüstauftrags Kopfdatensatz.</param>
        public AI_VersandRuest(int iID)
            : this()
        {
            // The object is marked persistent only when load finds the header. Otherwise it stays
            // a new order, and getWagen returns an empty string for it.
            if (load(iID))
            {
                m_bIstPersistent = true;
            }
        }

        #endregion

        #region Destruktoren

        /// <summary>
        ///     Destruktor<br/>
        /// </summary>
        ~AI_VersandRuest()
        {
            // The finalizer passes false, so managed file objects are not touched on the
            // finalizer thread.
            this.Dispose(false);
        }

        /// <summary>
        ///     Diese Methode erkennt, ob Garbage Collection die eigene Speicherbereinigung startet.
        /// </summary>
        /// <param name="disposing"> True bei der eigenen Speicherbereinigung; False von Garbage Collection.</param>
        protected override void Dispose(bool disposing)
        {
            // m_bDisposed guards against releasing the files twice when Dispose runs more than
            // once.
            if (!this.m_bDisposed)
            //mehrfache Destruktor's Aufrufe vermeiden
            {
                if (disposing)
                //Dipose() wird aufgerufen und nicht Garbage Collection
                {
                    // Files are closed first, then the file objects are disposed and set to null,
                    // so a later closeDateien passes over them through its null checks.
                    closeDateien();

                    if (null != m_VSK_RECH)
                    {
                        m_VSK_RECH.Dispose();
                        m_VSK_RECH = null;
                    }

                    if (null != m_VSP_RECH)
                    {
                        m_VSP_RECH.Dispose();
                        m_VSP_RECH = null;
                    }

                    if (null != m_ART_LAGR)
                    {
                        m_ART_LAGR.Dispose();
                        m_ART_LAGR = null;
                    }

                    if (null != m_VSK_RWGN)
                    {
                        m_VSK_RWGN.Dispose();
                        m_VSK_RWGN = null;
                    }

                    if (null != m_VSP_RWGN)
                    {
                        m_VSP_RWGN.Dispose();
                        m_VSP_RWGN = null;
                    }
                }
            }

            // base.Dispose runs on every path, including finalization and repeated calls, so the
            // base class releases its own header and position files.
            base.Dispose(disposing);
        }

        /// <summary>
        ///     Schließe alle von diesem Objekt geöffneten Datenbank-Dateien.<br/>
        /// </summary>
		public override void closeDateien()
        {
            // The base files close first, then the five files of this class. Each file is closed
            // only when its object exists and is valid, so calling this twice, or before any file
            // was opened, does nothing for them.
            base.closeDateien();

            if ((null != m_VSK_RECH) && m_VSK_RECH.isValid()) m_VSK_RECH.close();
            if ((null != m_VSP_RECH) && m_VSP_RECH.isValid()) m_VSP_RECH.close();
            if ((null != m_ART_LAGR) && m_ART_LAGR.isValid()) m_ART_LAGR.close();
            if ((null != m_VSK_RWGN) && m_VSK_RWGN.isValid()) m_VSK_RWGN.close();
            if ((null != m_VSP_RWGN) && m_VSP_RWGN.isValid()) m_VSP_RWGN.close();
        }

        #endregion

        #region Methoden

        //--------------------
        //Versand-Rüstauftrag
        //--------------------
        /// <summary>
        ///     Löscht alle vorhandenen Werte.<br/>
        /// </summary>
        /// <returns>void.</returns>
		public void reset()
        {
            // The file objects stay allocated after closing. Each method reopens them lazily
            // through its isValid check.
            base.reset();

            m_strWagen = null;

            closeDateien();
        }

        /// <summary>
        ///     Holt die Wagennummer des Versandrüstauftrags.<br/>
        /// </summary>
        /// <param name="bRefresh">True, wenn die zuvor empfangenen Daten aufgefrischt werden sollen.</param>
        /// <returns>Wagennummer des Versandrüstauftrags.</returns>
        public string getWagen(bool bRefresh = false)
        {
            // Without bRefresh, a cached cart number is returned as a copy without touching the
            // database.
            if (!bRefresh && null != m_strWagen) return String.Copy(m_strWagen);
            // When the order is not persistent or the header seek fails, String.Empty is returned
            // and the cache stays unset, so the next call tries the database again.
            if (!Persistent || seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return String.Empty;
            m_strWagen = m_RUESTKOP.GetStr("WAGEN");
            return String.Copy(m_strWagen);
        }

        /// <summary>
        ///     Holt die Anzahl der Kostenrechnungen auf dem Versandrüstauftrag.<br/>
        /// </summary>
        /// <returns>Anzahl der Kostenrechnungen auf dem Versandrüstauftrag.</returns>
        public int getAnzRechnungen()
        {
            // The invoice count is kept in the base class's article count, so getAnzArti and
            // setAnzArti serve as storage for the number of invoices on the order.
            return getAnzArti(false);
        }

        /// <summary>
        ///     Holt die Anzahl der Kostenrechnungen auf dem Versandrüstauftrag.<br/>
        /// </summary>
        /// <param name="bRefresh">True, wenn die zuvor empfangenen Daten aufgefrischt werden sollen.</param>
        /// <returns>Anzahl der Kostenrechnungen auf dem Versandrüstauftrag.</returns>
        public int getAnzRechnungen(bool bRefresh)
        {
            return getAnzArti(bRefresh);
        }

        /// <summary>
        ///     Die Rechnungsnummern des Versandrüstauftrags.<br/>
        /// </summary>
        public string[] Rechnungen
        {
            get
            {
                // Copies the list into a new array, so callers cannot change it; an empty list
                // gives an empty array.
                string[] strRechnungen = new string[m_alRechnungen.Count];
                for (int i = 0; i < strRechnungen.Length; i++)
                    strRechnungen[i] = (string)m_alRechnungen[i];
                return strRechnungen;
            }
        }

        /// <summary>
        ///     Speichert die Wagennummer des Versandrüstauftrags.<br/>
        /// </summary>
        /// <param name="str">Wagennummer des Versandrüstauftrags.</param>
        /// <param name="bWrite">True, wenn der Wert in den DB-Datensatz geschrieben werden soll.</param>
        /// <returns>Gibt "true" bei erfolgreicher Ausführung wieder.</returns>
        public bool setWagen(string str, bool bWrite = true)
        {
            // m_bLocked is reset on every call and set only when the header lock fails, so the
            // caller can tell a lock conflict from a failed seek or write.
            m_bLocked = false;

            bool bReturn = true;

            // With bWrite false only the cache changes. getWagen without refresh then returns this
            // value although the header record still holds the old one.
            if (!bWrite)
                m_strWagen = String.Copy(str);
            else
            {
                if (seekIt(false) != TaldeVik.DBCode.__r4success) bReturn = false;
                else
                {
                    if (!m_RUESTKOP.HISLock()) { m_bLocked = true; bReturn = false; }
                    else
                    {
                        // The cache takes the new cart number only after a successful Put. unlock
                        // runs whether the Put succeeded or not.
                        if (m_RUESTKOP.Put("WAGEN", str) == TaldeVik.DBCode.__r4success)
                            m_strWagen = String.Copy(str);
                        else bReturn = false;

                        m_RUESTKOP.unlock();
                    }
                }
            }

            return bReturn;
        }

        /// <summary>
        ///     Speichert die Anzahl der Kostenrechnungen auf dem Versandrüstauftrag.<br/>
        /// </summary>
        /// <param name="iAnz">Anzahl der Kostenrechnungen auf dem Versandrüstauftrag.</param>
        /// <returns>Gibt "true" bei erfolgreicher Ausführung wieder.</returns>
        public bool setAnzRechnungen(int iAnz)
        {
            // Writes to the header record at once; the overload below can update only the cached
            // value.
            return setAnzArti(iAnz, true);
        }

        /// <summary>
        ///     Speichert die Anzahl der Kostenrechnungen auf dem Versandrüstauftrag.<br/>
        /// </summary>
        /// <param name="iAnz">Anzahl der Kostenrechnungen auf dem Versandrüstauftrag.</param>
        /// <param name="bWrite">True, wenn der Wert in den DB-Datensatz geschrieben werden soll.</param>
        /// <returns>Gibt "true" bei erfolgreicher Ausführung wieder.</returns>
        public bool setAnzRechnungen(int iAnz, bool bWrite)
        {
            return setAnzArti(iAnz, bWrite);
        }

        /// <summary>
        ///     Buchung am Ende des Pickvorganges.<br/>
        /// </summary>
        public bool buche()
        {
            // Completes the order. Each invoice on it moves to STATUS_RUEST_ZU_DRUCKEN and, in
            // PickModus 1, gets cart records. In chaotic storage the picked stock is booked off
            // its location. Every position record is deleted, and then the header. It returns
            // false at the first failed lock or reposition.
            AI_Artikel artikel = null;
            try
            {
                bool bResult = true;
                // Positions the position file at this order's records. The loop runs while the ID
                // field equals this order's ID.
                seekRUESTPOS();
                int id = getId();

                string strRechnr = String.Empty;
                bool bBeimAnbrechenVerpacken = false;
                string strWagen = getWagen().Trim();
                string strStation = getStation().Trim();
                DateTime now = DateTime.Now;
                // Timestamp of a four-digit year followed by two-digit month, day, hour, minute
                // and second and three-digit milliseconds, 17 digits in all. The same value links
                // the cart header to its cart lines.
                string strTimeStamp = String.Format("{0}{1:D02}{2:D02}{3:D02}{4:D02}{5:D02}{6:D03}",
                                                    now.Year, now.Month, now.Day,
                                                    now.Hour, now.Minute, now.Second, now.Millisecond);
                // Positions are handled in file order. A cart line and a status change happen each
                // time RECHNR differs from the previous position, so an invoice whose positions
                // are not adjacent is handled again when it reappears.
                while (!m_RUESTPOS.eof() && id == m_RUESTPOS.GetInt("ID"))
                {
                    string strNewRechnr = m_RUESTPOS.GetStr("RECHNR");
                    if (strRechnr != strNewRechnr)
                    {
                        //neue Rechnung
                        if (null == m_VSK_RECH)
                            m_VSK_RECH = new TaldeVik.DBDatei();
                        if (!m_VSK_RECH.isValid())
                            m_VSK_RECH.OpenDatei("VSK_RECH");
                        m_VSK_RECH.select("VSK_RN");

                        // A missing invoice header is passed over. A header that cannot be locked
                        // ends the whole booking with false and leaves the remaining positions and
                        // the order header in place.
                        if (m_VSK_RECH.HISSeek(strNewRechnr) == TaldeVik.DBCode.__r4success)
                        {
                            if (!m_VSK_RECH.HISLock())
                            {
                                bResult = false;
                                break;
                            }
                            m_VSK_RECH.Put("RUESTATUS", AI_VersandBestellung.STATUS_RUEST_ZU_DRUCKEN);
                            m_VSK_RECH.unlock();
                        }

                        if (PickModus == 1)
                        {
                            // At most one cart header is written per booking.
                            // bBeimAnbrechenVerpacken turns true after the first successful
                            // append, and while it stays false each new invoice tries the append
                            // again.
                            if (!bBeimAnbrechenVerpacken)
                            {
                                if (null == m_VSK_RWGN)
                                    m_VSK_RWGN = new TaldeVik.DBDatei();
                                if (!m_VSK_RWGN.isValid())
                                    m_VSK_RWGN.OpenDatei("VSK_RWGN");
                                m_VSK_RWGN.select("VSK_RWGN");

                                // Automatic writing is switched off so that all fields are set
                                // first and stored by the explicit SchreibeAZ. It is switched on
                                // again afterwards for later users of the same file object.
                                m_VSK_RWGN.SetAutoAZ(false);
                                if (m_VSK_RWGN.NeuAppend() == TaldeVik.DBCode.__r4success)
                                {
                                    m_VSK_RWGN.Put("WAGEN", strWagen);
                                    m_VSK_RWGN.Put("TIMESTAMP", strTimeStamp);
                                    m_VSK_RWGN.Put("STATION", strStation);
                                    m_VSK_RWGN.PutZero("GEDRUCKT", 0);
                                    m_VSK_RWGN.SchreibeAZ();
                                    m_VSK_RWGN.unlock();
                                    bBeimAnbrechenVerpacken = true;
                                }
                                m_VSK_RWGN.SetAutoAZ(true);
                            }

                            // A cart line is written only once a cart header exists. Its container
                            // is taken from the current position, which is the first position of
                            // this invoice in the walk.
                            if (bBeimAnbrechenVerpacken)
                            {
                                if (null == m_VSP_RWGN)
                                    m_VSP_RWGN = new TaldeVik.DBDatei();
                                if (!m_VSP_RWGN.isValid())
                                    m_VSP_RWGN.OpenDatei("VSP_RWGN");
                                m_VSP_RWGN.select("VSP_RWGN");

                                m_VSP_RWGN.SetAutoAZ(false);
                                if (m_VSP_RWGN.NeuAppend() == TaldeVik.DBCode.__r4success)
                                {
                                    m_VSP_RWGN.Put("WAGEN", strWagen);
                                    m_VSP_RWGN.Put("TIMESTAMP", strTimeStamp);
                                    m_VSP_RWGN.Put("CONTAINER", m_RUESTPOS.GetInt("CONTAINER"));
                                    m_VSP_RWGN.Put("RECHNR", strNewRechnr);
                                    m_VSP_RWGN.PutZero("GEDRUCKT", 0);
                                    m_VSP_RWGN.SchreibeAZ();
                                    m_VSP_RWGN.unlock();
                                }
                                m_VSP_RWGN.SetAutoAZ(true);
                            }
                        }

                        strRechnr = strNewRechnr;
                    }

                    // The next record number is noted before the current record is deleted, so the
                    // walk can continue from a known record. When the skip fails, iBookmark stays
                    // 0 and the loop ends after this record.
                    int iBookmark = 0;
                    int recNo = m_RUESTPOS.recNo();
                    if (m_RUESTPOS.HISSkip() == TaldeVik.DBCode.__r4success)
                    {
                        iBookmark = m_RUESTPOS.recNo();
                    }

                    // The walk returns to the current record before locking it. A failed return or
                    // lock ends the booking with false.
                    if (m_RUESTPOS.go(recNo) != TaldeVik.DBCode.__r4success)
                    {
                        bResult = false;
                        break;
                    }

                    if (!m_RUESTPOS.HISLock())
                    {
                        bResult = false;
                        break;
                    }

                    // In chaotic storage, picked stock leaves its location. A position with
                    // MENGE_IST 3 at a given branch, floor, aisle, shelf and bin calls setLagerort
                    // with -3 for its size. Positions with nothing picked or without a branch are
                    // skipped.
                    if (AI_Einstellungen.LagerortChaos)
                    {
                        int iMengeIst = m_RUESTPOS.GetInt("MENGE_IST");
                        string strFiliale = m_RUESTPOS.GetTrim("LAGR_FIL");
                        if (iMengeIst > 0 && strFiliale.Length > 0)
                        {
                            bool bLoad = false;
                            string iartnr = m_RUESTPOS.GetStr("IARTNR");
                            // One AI_Artikel object is reused and reloaded only when the article
                            // number changes; the finally block disposes it.
                            if (null == artikel)
                            {
                                artikel = new AI_Artikel(iartnr);
                                bLoad = artikel.IstPersistent();
                            }
                            else if (artikel.getIArtNr() != iartnr)
                                bLoad = artikel.loadWithIArtNr(iartnr);
                            else
                                bLoad = true;
                            if (bLoad)
                            {
                                AI_Artikel.STRUCT_Lagerort lOrt = new AI_Artikel.STRUCT_Lagerort();
                                lOrt.strFiliale = m_RUESTPOS.GetTrim("LAGR_FIL");
                                lOrt.strEtage = m_RUESTPOS.GetTrim("LAGR_ETAGE");
                                lOrt.strGang = m_RUESTPOS.GetTrim("LAGR_GANG");
                                lOrt.strRegal = m_RUESTPOS.GetTrim("LAGR_REGAL");
                                lOrt.strFach = m_RUESTPOS.GetTrim("LAGR_FACH");
                                artikel.setLagerort(lOrt, m_RUESTPOS.GetInt("GROESSE"), iMengeIst * -1);
                            }
                        }
                    }

                    // The position record is deleted only after the stock booking, and the
                    // bookmark taken above is then used to go on.
                    m_RUESTPOS.LoeschSatz();
                    m_RUESTPOS.unlock();

                    if (iBookmark == 0) break;
                    m_RUESTPOS.go(iBookmark);
                }

                // The header is deleted only when every position was handled. It is found by the
                // ID padded to the field width: a field length of 6 and ID 42 give the format
                // {0:D06} and the key 000042.
                if (bResult)
                {
                    m_RUESTKOP.select(m_strNameRUESTKOP);

                    string strFormat = String.Format("{{0:D0{0}}}", m_RUESTKOP.GetFeldLen("ID"));
                    if (m_RUESTKOP.HISHartSeek(String.Format(strFormat, id)) == TaldeVik.DBCode.__r4success)
                    {
                        if (m_RUESTKOP.HISLock())
                        {
                            m_RUESTKOP.LoeschSatz();
                            m_RUESTKOP.unlock();
                            // The invoice count drops to 0 once the header is gone. A header that
                            // cannot be found is not counted as a failure, but a failed header
                            // lock returns false.
                            m_iAnzArti = 0;
                        }
                        else bResult = false;
                    }
                }

                return bResult;
            }
            finally
            {
                if (null != artikel)
                    artikel.Dispose();
            }
        }

        /// <summary>
        ///     Gibt alle aktuell auf einem Wagen platzierten Container wieder.
        /// </summary>
        /// <param name="strWagen">Wagen-Nummer</param>
        public static bool freigebenWagen(string strWagen)
        {
            // Marks every cart line and every cart header of a cart as printed. It uses its own
            // file objects, which the finally block closes and disposes even when an exception
            // occurs, and it returns true in every case that does not throw.
            TaldeVik.DBDatei DB_VSP_RWGN = null;
            TaldeVik.DBDatei DB_VSK_RWGN = null;
            try
            {
                DB_VSP_RWGN = new TaldeVik.DBDatei("VSP_RWGN");
                DB_VSP_RWGN.select("VSP_RWTC");
                // The seek result is ignored. The loop compares the trimmed WAGEN field with the
                // cart number stripped of trailing blanks, so it stops as soon as the record found
                // belongs to another cart or the file ends.
                DB_VSP_RWGN.HISSeek(strWagen);
                while (!DB_VSP_RWGN.eof() && DB_VSP_RWGN.GetTrim("WAGEN") == strWagen.TrimEnd())
                {
                    // Lines already printed, or lines that cannot be locked, are left as they are
                    // and skipped.
                    if (DB_VSP_RWGN.GetInt("GEDRUCKT") == 0)
                        if (DB_VSP_RWGN.HISLock())
                        {
                            DB_VSP_RWGN.Put("GEDRUCKT", "1");
                            DB_VSP_RWGN.unlock();
                        }

                    DB_VSP_RWGN.HISSkip();
                }


                DB_VSK_RWGN = new TaldeVik.DBDatei("VSK_RWGN");
                DB_VSK_RWGN.select("VSK_RWGN");
                // The seek repeats on "0" plus the cart number. Each header set to printed no
                // longer matches that key, so the loop runs until no unprinted header is left for
                // the cart or a header cannot be locked.
                while (DB_VSK_RWGN.HISSeek("0" + strWagen) == TaldeVik.DBCode.__r4success)
                {
                    if (DB_VSK_RWGN.HISLock())
                    {
                        DB_VSK_RWGN.Put("GEDRUCKT", "1");
                        DB_VSK_RWGN.unlock();
                    }
                    else
                        break;
                }
            }
            finally
            {
                if (null != DB_VSP_RWGN)
                {
                    if (DB_VSP_RWGN.isValid())
                        DB_VSP_RWGN.close();
                    DB_VSP_RWGN.Dispose();
                }
                if (null != DB_VSK_RWGN)
                {
                    if (DB_VSK_RWGN.isValid())
                        DB_VSK_RWGN.close();
                    DB_VSK_RWGN.Dispose();
                }
            }

            return true;
        }

        /// <summary>
        ///     Sucht zuerst eine Rechnung mit dem auf der Rüstliste eingestellten Lager. Gibt es keine mehr, wird von nun an auf
        ///     agieren.
        ///     Wird der dazu passende Lagerort gefunden wird von nun an nach diesen Lagerort gesucht, wird eine Rechnung mit dem
        ///     bereits eingestellten Lagerort nicht gefunden wird mit dem neuen Lagerort weiter gesucht.
        /// </summary>
        /// <param name="LOrt">Aktueller Lagerort (ggf. wird hier der neue Lagerort eingetragen)</param>
        protected string holeNaechsteRechnung(ref AI_Artikel.STRUCT_Lagerort LOrt, string strLager)
        {
            // Returns the next invoice to pick, or null. When LOrt carries an aisle, invoices with
            // a deliverable article near that aisle on the same floor come first. Otherwise, or
            // when none matches, the first waiting invoice with a deliverable position is taken.
            // LOrt receives the location chosen for the returned invoice.
            if (null == m_VSK_RECH)
                m_VSK_RECH = new TaldeVik.DBDatei();
            if (!m_VSK_RECH.isValid())
                m_VSK_RECH.OpenDatei("VSK_RECH");
            // VSK_RRST is sought with STATUS_RUEST_ZU_RUESTEN and scanned while RUESTATUS keeps
            // that value, so only invoices waiting to be picked are visited.
            m_VSK_RECH.select("VSK_RRST");

            string strRechnung = null;
            AI_Artikel.STRUCT_Lagerort newLOrt;
            // newLOrt keeps the branch and floor of the current location and clears everything
            // else. The aisle is filled in only by the aisle search, and the whole struct replaces
            // LOrt only when an invoice is returned.
            newLOrt.strFiliale = LOrt.strFiliale;
            newLOrt.strEtage = LOrt.strEtage;
            newLOrt.strGang = String.Empty;
            newLOrt.strRegal = String.Empty;
            newLOrt.strFach = String.Empty;
            newLOrt.strLagerFil = String.Empty;
            newLOrt.dtErfDatZeit = DateTime.MinValue;
            newLOrt.iMengeProGr = 0;
            newLOrt.iMengeSum = 0;
            // With LagerortErweitertVirtuell, a missing or blank warehouse returns null at once
            // and leaves LOrt unchanged.
            if (AI_Einstellungen.LagerortErweitertVirtuell)
            {
                if (null == strLager || strLager.Trim() == String.Empty)
                    return strRechnung;
            }
            // The warehouse is stored in the returned location and appended to the article number
            // for the ART_LAGR seek below.
            newLOrt.strLagerFil = strLager;

            //#### Lagerort für die Suche einschränken
            if (null != (LOrt.strGang) && LOrt.strGang.Trim().Length > 0)
            {
                int iGang = 0;
                try
                {
                    // Aisle or floor text that is not numeric leaves 0 through the empty catch. A
                    // floor of 0 then lets articles on every floor match.
                    iGang = LOrt.strGang == null || LOrt.strGang.Length == 0
                                ? 0
                                : System.Convert.ToInt32(LOrt.strGang.Trim());
                }
                catch (Exception)
                {
                }
                int iEtage = 0;
                try
                {
                    iEtage = LOrt.strEtage == null || LOrt.strEtage.Length == 0
                                 ? 0
                                 : System.Convert.ToInt32(LOrt.strEtage.Trim());
                }
                catch (Exception)
                {
                }
                // An article whose aisle lies within 2 of the current one is taken at once. From
                // aisle 5, aisles 3 to 7 match.
                const int iGangOffset = 2;

                // For Rennenorn on floors 2 and 3, aisles from 8 upward map to 8 minus the aisle:
                // aisle 8 becomes 0 and aisle 10 becomes -2. The articles' aisles below are mapped
                // the same way when P_RENNENOR is set in SYSTEM.MEM.
                if (istKundeRennenorn)
                {
                    if (iEtage == 2 || iEtage == 3)
                    {
                        if (iGang >= 8)
                        {
                            iGang = 8 - iGang;
                        }
                    }
                }

                if (m_VSK_RECH.HISSeek(AI_VersandBestellung.STATUS_RUEST_ZU_RUESTEN.ToString()) ==
                    TaldeVik.DBCode.__r4success)
                {
                    // Track the nearest aisle above the current one (smallest value, starting at
                    // Int32.MaxValue) and the nearest below it (largest value, starting at 0),
                    // each with the first invoice that reached it.
                    string strRechNrMehrGang = null;
                    int iMehrGang = Int32.MaxValue;
                    string strRechNrWenGang = null;
                    int iWenGang = 0;


                    do
                    {
                        // Invoices whose order istGesperrt reports as blocked are passed over.
                        if (!AI_VersandBestellung.istGesperrt(m_VSK_RECH.GetStr("BESTNR")))
                        {
                            if (null == m_VSP_RECH)
                                m_VSP_RECH = new TaldeVik.DBDatei("VSP_RECH");
                            m_VSP_RECH.select("VSP_RNP");
                            string strRechNr = m_VSK_RECH.GetStr("RECHNR");
                            m_VSP_RECH.HISSeek(strRechNr);
                            while (!m_VSP_RECH.eof() && m_VSP_RECH.GetStr("RECHNR") == strRechNr)
                            {
                                // Only deliverable positions count. When Meltatro is set,
                                // positions with a negative RED_PREIS are also left out.
                                if (m_VSP_RECH.GetInt("STATUS") == AI_VersandBestellung.STATUS_RECHPOS_LIEFERBAR)
                                {
                                    // When Meltatro is set, positions with a negative reduced price
                                    // are not treated as pickable.
                                    if ((AI_Einstellungen.Meltatro == false) ||
                                        (AI_Einstellungen.Meltatro && m_VSP_RECH.GetDouble("RED_PREIS") >= 0))
                                    {
                                        if (null == m_ART_LAGR)
                                            m_ART_LAGR = new TaldeVik.DBDatei("ART_LAGR");
                                        m_ART_LAGR.select("ART_LAGR");
                                        string strIArtNr = m_VSP_RECH.GetStr("IARTNR");
                                        // Without a warehouse, the bare article number is sought.
                                        if (null != strLager) strIArtNr += strLager;
                                        if (m_ART_LAGR.HISSeek(strIArtNr) == TaldeVik.DBCode.__r4success)
                                        {
                                            // The article's stored floor must equal the current
                                            // floor unless the current floor is 0.
                                            if (iEtage == 0 || iEtage == m_ART_LAGR.GetInt("ETAGE"))
                                            {
                                                int iGangNeu = m_ART_LAGR.GetInt("GANG");
                                                // Stock locations with an aisle of 0 or less, read
                                                // before any mapping, do not take part.
                                                if (iGangNeu > 0)
                                                {
                                                    if (istKundeRennenorn)
                                                    {
                                                        if (iEtage == 2 || iEtage == 3)
                                                        {
                                                            // abweichende Gang-Vergabe beim Kunden
                                                            if (iGangNeu >= 8 && TaldeVik.DBMem.GetMemBool("SYSTEM.MEM", "P_RENNENOR"))
                                                            {
                                                                iGangNeu = 8 - iGangNeu;
                                                            }
                                                        }
                                                    }
                                                    // A match ends the search. break leaves only the
                                                    // position loop; the header then skips once, and the
                                                    // do-while ends because strRechnung is now set.
                                                    if (iGangNeu >= iGang - iGangOffset &&
                                                        iGangNeu <= iGang + iGangOffset)
                                                    {
                                                        strRechnung = strRechNr;
                                                        newLOrt.strGang = m_ART_LAGR.GetTrim("GANG");
                                                        break;
                                                    }
                                                    // Example from aisle 5: articles in aisles 9, 8 and
                                                    // 1 leave 8 as the higher candidate and 1 as the
                                                    // lower one. Only aisles above 0 can become the
                                                    // lower candidate, because iWenGang starts at 0.
                                                    if (iGangNeu > iGang)
                                                    {
                                                        if (iGangNeu < iMehrGang)
                                                        {
                                                            iMehrGang = iGangNeu;
                                                            strRechNrMehrGang = strRechNr;
                                                        }
                                                    }
                                                    else if (iGangNeu < iGang)
                                                    {
                                                        if (iGangNeu > iWenGang)
                                                        {
                                                            iWenGang = iGangNeu;
                                                            strRechNrWenGang = strRechNr;
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }

                                m_VSP_RECH.HISSkip();
                            }
                        }
                        m_VSK_RECH.HISSkip();
                    } while (null == strRechnung && !m_VSK_RECH.eof() &&
                             m_VSK_RECH.GetInt("RUESTATUS") == AI_VersandBestellung.STATUS_RUEST_ZU_RUESTEN);

                    // When no aisle lay within range, the higher candidate beats the lower one, so
                    // the example above returns the invoice of aisle 8.
                    if (null == strRechnung)
                    {
                        if (iMehrGang != Int32.MaxValue)
                        {
                            strRechnung = strRechNrMehrGang;
                            // The aisle text is padded to LenLagerortGang digits: a length of 2
                            // and aisle 8 give 08. For the higher candidate the aisle is written
                            // only for Rennenorn, where a mapped value such as -2 is turned back
                            // into 10 first. Otherwise newLOrt keeps an empty aisle.
                            string strFormatConv =
                                String.Format("{{0:D0{0}}}", AI_Einstellungen.LenLagerortGang);
                            if (istKundeRennenorn)
                            {
                                if (iMehrGang <= 0)
                                {
                                    iMehrGang = 8 + (iMehrGang*-1);
                                }
                                newLOrt.strGang = String.Format(strFormatConv, iMehrGang);
                            }
                        }
                        else if (iWenGang > 0)
                        {
                            // The lower candidate's aisle is written padded the same way, e.g.
                            // aisle 1 with length 2 becomes 01.
                            strRechnung = strRechNrWenGang;
                            string strFormatConv =
                                String.Format("{{0:D0{0}}}", AI_Einstellungen.LenLagerortGang);
                            if (iWenGang <= 0)
                            {
                                iWenGang = 8 + (iWenGang*-1);
                            }
                            newLOrt.strGang = String.Format(strFormatConv, iWenGang);
                        }
                    }
                }
            }
            //#### Lagerort für die Suche einschränken

            if (null == strRechnung)
            {
                // Fallback pass from the start of the waiting invoices, also used when the aisle
                // search found nothing. It takes the first invoice with STATUS generated or
                // generated-paid that is not blocked and has a deliverable position passing the
                // Meltatro test. Aisle and floor play no part, and newLOrt keeps an empty aisle.
                if (m_VSK_RECH.HISSeek(AI_VersandBestellung.STATUS_RUEST_ZU_RUESTEN.ToString()) ==
                    TaldeVik.DBCode.__r4success)
                {
                    do
                    {
                        int iStatus = m_VSK_RECH.GetInt("STATUS");
                        if (iStatus == AI_VersandBestellung.STATUS_RECH_ERZEUGT
                            ||
                            iStatus == AI_VersandBestellung.STATUS_RECH_ERZEUGT_BEZAHLT
                            )
                            if (!AI_VersandBestellung.istGesperrt(m_VSK_RECH.GetStr("BESTNR")))
                            {
                                if (null == m_VSP_RECH)
                                    m_VSP_RECH = new TaldeVik.DBDatei("VSP_RECH");
                                m_VSP_RECH.select("VSP_RNP");
                                string strRechNr = m_VSK_RECH.GetStr("RECHNR");
                                m_VSP_RECH.HISSeek(strRechNr);
                                while (!m_VSP_RECH.eof() && m_VSP_RECH.GetStr("RECHNR") == strRechNr)
                                {
                                    if (m_VSP_RECH.GetInt("STATUS") == AI_VersandBestellung.STATUS_RECHPOS_LIEFERBAR)
                                    {
                                        if ((AI_Einstellungen.Meltatro == false) ||
                                            (AI_Einstellungen.Meltatro && m_VSP_RECH.GetDouble("RED_PREIS") >= 0))
                                        {
                                            strRechnung = m_VSK_RECH.GetStr("RECHNR");
                                            break;
                                        }
                                    }
                                    m_VSP_RECH.HISSkip();
                                }
                            }
                        m_VSK_RECH.HISSkip();
                    } while (null == strRechnung && !m_VSK_RECH.eof() &&
                             m_VSK_RECH.GetInt("RUESTATUS") == AI_VersandBestellung.STATUS_RUEST_ZU_RUESTEN);
                }
            }

            // LOrt is a ref parameter and is overwritten only when an invoice was found.
            if (null != strRechnung) LOrt = newLOrt;
            return strRechnung;
        }

        /// <summary>
        ///     Gibt einen vorhandenen Laufzettel für den aktuellen Rüstplatz.<br/>
        /// </summary>
        /// <returns>Bestellungsdetails.</returns>
        public AI_UmlRuest.structRuestPos[] holeVorhandenenLaufzettel()
        {
            // In multi-container mode, the existing pick list is every position record under this
            // order's ID, sorted by CompareRuestPos.
            if (PickModus == 1)
            {
                List<AI_UmlRuest.structRuestPos> lRuestPos = new List<AI_UmlRuest.structRuestPos>();
                int iID = getId();

                seekRUESTPOS();
                while (!m_RUESTPOS.eof() && iID == m_RUESTPOS.GetInt("ID"))
                {
                    AI_UmlRuest.structRuestPos elem = new AI_UmlRuest.structRuestPos();
                    fuelleElem(ref elem, m_RUESTPOS);
                    lRuestPos.Add(elem);
                    m_RUESTPOS.HISSkip();
                }

                lRuestPos.Sort(CompareRuestPos);
                return lRuestPos.ToArray();
            }

            // Otherwise the list belongs to the invoice of the first open position. holeLaufzettel
            // reads its records back, since they exist already. With no open position an empty
            // array is returned.
            int iId = getId();

            seekRUESTPOS();
            while (!m_RUESTPOS.eof() && iId == m_RUESTPOS.GetInt("ID"))
            {
                if (m_RUESTPOS.GetStr("STATUS") == STATPOS_OFFEN)
                {
                    return holeLaufzettel(m_RUESTPOS.GetStr("RECHNR"));
                }
                m_RUESTPOS.HISSkip();
            }

            AI_UmlRuest.structRuestPos[] LaufZettel = new AI_UmlRuest.structRuestPos[0];
            return LaufZettel;
        }

        /// <summary>
        /// Collects several invoices for one multi-container cart. Each invoice is claimed by
        /// setting RUESTATUS to STATUS_RUEST_WIRD_GERUESTET, and its pick records are created or
        /// read through holeLaufzettel. The method stops after PickMaxMenge invoices that produced
        /// positions, or at the end of the waiting invoices.
        /// </summary>
        private AI_UmlRuest.structRuestPos[] holeLaufzettelMulti(string strLager, bool bEinzel)
        {
            // Chaotic storage needs a stock location per unit, which holeLaufzettelMultiChaos
            // assigns.
            if (AI_Einstellungen.LagerortChaos)
            {
                return holeLaufzettelMultiChaos(strLager, bEinzel);
            }

            int iLaufzettel = 0;
            List<AI_UmlRuest.structRuestPos> lRuestPos = new List<AI_UmlRuest.structRuestPos>();

            AI_Zaehler Zaehler = null;
            AI_Artikel artikel = null;

            try
            {
                // The AI_Zaehler for RUESTEN_LOCK is held during the whole selection and disposed
                // in finally. When istGueltig reports false, nothing is scanned and an empty array
                // is returned.
                Zaehler = new AI_Zaehler(AI_Zaehler.ZAEHLER_ID.RUESTEN_LOCK, true);
                if (!Zaehler.istGueltig())
                {
                    // Zaehler ist ungueltig
                }
                else
                {
                    if (null == m_VSK_RECH)
                        m_VSK_RECH = new TaldeVik.DBDatei();
                    if (!m_VSK_RECH.isValid())
                        m_VSK_RECH.OpenDatei("VSK_RECH");
                    m_VSK_RECH.select("VSK_RRST");

                    if (m_VSK_RECH.HISSeek(AI_VersandBestellung.STATUS_RUEST_ZU_RUESTEN.ToString()) ==
                        TaldeVik.DBCode.__r4success)
                    {
                        do
                        {
                            // Only invoices with STATUS generated or generated-paid whose order is
                            // not blocked are considered.
                            int iStatus = m_VSK_RECH.GetInt("STATUS");
                            if (iStatus == AI_VersandBestellung.STATUS_RECH_ERZEUGT
                                ||
                                iStatus == AI_VersandBestellung.STATUS_RECH_ERZEUGT_BEZAHLT
                                )
                                if (!AI_VersandBestellung.istGesperrt(m_VSK_RECH.GetStr("BESTNR")))
                                {
                                    if (null == m_VSP_RECH)
                                        m_VSP_RECH = new TaldeVik.DBDatei("VSP_RECH");
                                    m_VSP_RECH.select("VSP_RNP");
                                    string strRechNr = m_VSK_RECH.GetStr("RECHNR");
                                    bool bRek = false;
                                    bool bLiefBar = false;
                                    m_VSP_RECH.HISSeek(strRechNr);
                                    // The position scan ends as soon as bLiefBar is set. In the
                                    // normal case that happens at the first deliverable position.
                                    while (!bLiefBar && !m_VSP_RECH.eof() && m_VSP_RECH.GetStr("RECHNR") == strRechNr)
                                    {
                                        if (m_VSP_RECH.GetInt("STATUS") ==
                                            AI_VersandBestellung.STATUS_RECHPOS_LIEFERBAR)
                                        {
                                            // With IgnoreLager false, the scan leaves here with
                                            // bLiefBar still false.
                                            if (!IgnoreLager)
                                                break;

                                            // Single-item mode. With bEinzel and RundSObranor or
                                            // Zalnenia24, the invoice qualifies only when exactly
                                            // one deliverable position has an article group of at
                                            // least three characters not starting with 932. Groups
                                            // 100 and 932 qualify; groups 100 and 200 do not,
                                            // because the second clears bRek and ends the scan.
                                            if (bEinzel && (AI_Einstellungen.RundSObranor ||
                                                AI_Einstellungen.Zalnenia24))
                                            {
                                                string strIArtNr = m_VSP_RECH.GetStr("IARTNR");
                                                if (null == artikel)
                                                    artikel = new AI_Artikel();
                                                if (!artikel.IstPersistent() || artikel.getIArtNr() != strIArtNr)
                                                {
                                                    artikel.loadWithIArtNr(strIArtNr);
                                                }
                                                string warGrp = artikel.getWarGrp().Trim();
                                                if (warGrp.Length >= 3 && warGrp.Substring(0, 3) != "932")
                                                {
                                                    if (bRek)
                                                    {
                                                        bRek = false;
                                                        break;
                                                    }
                                                    bRek = true;
                                                }
                                            }
                                            else
                                            {
                                                bLiefBar = true;
                                            }
                                        }
                                        m_VSP_RECH.HISSkip();
                                    }

                                    // The single-item result turns into the same pickable flag as
                                    // the normal case.
                                    if (bEinzel && bRek)
                                        bLiefBar = true;

                                    if (bLiefBar)
                                    {
                                        // A header that cannot be locked is skipped, and the scan
                                        // moves on to the next invoice.
                                        if (m_VSK_RECH.HISLock())
                                        {
                                            // The next record number is taken before RUESTATUS
                                            // changes. The VSK_RRST order begins with the pick
                                            // status, so the changed record leaves the waiting
                                            // block, and the scan resumes at the remembered
                                            // record.
                                            m_VSK_RECH.HISSkip();
                                            int rcNo = m_VSK_RECH.recNo();
                                            m_VSK_RECH.HISSkip(-1);

                                            m_VSK_RECH.Put("RUESTATUS", AI_VersandBestellung.STATUS_RUEST_WIRD_GERUESTET
                                                           );
                                            // The order header is created with the first invoice
                                            // only. If insert fails, the invoice goes back to
                                            // STATUS_RUEST_ZU_RUESTEN and the selection stops.
                                            if ((iLaufzettel == 0) && !insert(m_VSK_RECH))
                                            {
                                                //Abbruch
                                                m_VSK_RECH.Put("RUESTATUS",
                                                               AI_VersandBestellung.STATUS_RUEST_ZU_RUESTEN);
                                                m_VSK_RECH.unlock();
                                                break;
                                            }
                                            m_VSK_RECH.unlock();

                                            // An invoice counts toward PickMaxMenge only when it
                                            // produced at least one position.
                                            AI_UmlRuest.structRuestPos[] tmpRuestPos = holeLaufzettel(strRechNr);
                                            if (tmpRuestPos != null && tmpRuestPos.Length > 0)
                                            {
                                                iLaufzettel++;
                                                lRuestPos.AddRange(tmpRuestPos);
                                            }

                                            // A record number of 0 ends the scan. continue jumps
                                            // to the do-while test, so the remembered record is
                                            // checked without a further skip.
                                            if (rcNo == 0)
                                                break;
                                            m_VSK_RECH.go(rcNo);
                                            continue;
                                        }
                                    }
                                }
                            m_VSK_RECH.HISSkip();
                        } while (iLaufzettel < PickMaxMenge &&
                                 !m_VSK_RECH.eof() &&
                                 m_VSK_RECH.GetInt("RUESTATUS") == AI_VersandBestellung.STATUS_RUEST_ZU_RUESTEN);
                    }
                }

                // With no positions the order header keeps its warehouse and invoice count
                // unchanged.
                if (lRuestPos.Count == 0) return new AI_UmlRuest.structRuestPos[0];


                // Warehouse and invoice count are stored on the header, and the combined positions
                // are sorted into one walking order.
                setLager(strLager);
                setAnzRechnungen(iLaufzettel);

                lRuestPos.Sort(CompareRuestPos);
                return lRuestPos.ToArray();
            }
            finally
            {
                if (null != Zaehler)
                    Zaehler.Dispose();
                if (null != artikel)
                    artikel.Dispose();
            }
        }

        /// <summary>
        /// Same invoice selection as holeLaufzettelMulti. Each invoice's units, each with a stock
        /// location, are gathered in memory through holeLaufzettel(strRechNr, list), and the sorted
        /// result is then written as position records.
        /// </summary>
        private AI_UmlRuest.structRuestPos[] holeLaufzettelMultiChaos(string strLager, bool bEinzel)
        {
            int iLaufzettel = 0;
            List<AI_UmlRuest.structRuestPos> lRuestPos = new List<AI_UmlRuest.structRuestPos>();

            AI_Zaehler Zaehler = null;
            AI_Artikel artikel = null;

            try
            {
                // The AI_Zaehler for RUESTEN_LOCK is held during selection and disposed in
                // finally. An invalid counter leaves the list empty.
                Zaehler = new AI_Zaehler(AI_Zaehler.ZAEHLER_ID.RUESTEN_LOCK, true);
                if (!Zaehler.istGueltig())
                {
                    // Zaehler ist ungueltig
                }
                else
                {
                    if (null == m_VSK_RECH)
                        m_VSK_RECH = new TaldeVik.DBDatei();
                    if (!m_VSK_RECH.isValid())
                        m_VSK_RECH.OpenDatei("VSK_RECH");
                    m_VSK_RECH.select("VSK_RRST");

                    if (m_VSK_RECH.HISSeek(AI_VersandBestellung.STATUS_RUEST_ZU_RUESTEN.ToString()) ==
                        TaldeVik.DBCode.__r4success)
                    {
                        do
                        {
                            int iStatus = m_VSK_RECH.GetInt("STATUS");
                            if (iStatus == AI_VersandBestellung.STATUS_RECH_ERZEUGT
                                ||
                                iStatus == AI_VersandBestellung.STATUS_RECH_ERZEUGT_BEZAHLT
                                )
                                if (!AI_VersandBestellung.istGesperrt(m_VSK_RECH.GetStr("BESTNR")))
                                {
                                    if (null == m_VSP_RECH)
                                        m_VSP_RECH = new TaldeVik.DBDatei("VSP_RECH");
                                    m_VSP_RECH.select("VSP_RNP");
                                    string strRechNr = m_VSK_RECH.GetStr("RECHNR");
                                    bool bRek = false;
                                    bool bLiefBar = false;
                                    m_VSP_RECH.HISSeek(strRechNr);
                                    while (!bLiefBar && !m_VSP_RECH.eof() && m_VSP_RECH.GetStr("RECHNR") == strRechNr)
                                    {
                                        if (m_VSP_RECH.GetInt("STATUS") ==
                                            AI_VersandBestellung.STATUS_RECHPOS_LIEFERBAR)
                                        {
                                            // With IgnoreLager false, the scan leaves here and the
                                            // invoice is not taken.
                                            if (!IgnoreLager)
                                                break;

                                            // Same single-item rule as in holeLaufzettelMulti:
                                            // exactly one deliverable position whose article group
                                            // has three or more characters not starting with 932.
                                            if (bEinzel && (AI_Einstellungen.RundSObranor ||
                                                AI_Einstellungen.Zalnenia24))
                                            {
                                                string strIArtNr = m_VSP_RECH.GetStr("IARTNR");
                                                if (null == artikel)
                                                    artikel = new AI_Artikel();
                                                if (!artikel.IstPersistent() || artikel.getIArtNr() != strIArtNr)
                                                {
                                                    artikel.loadWithIArtNr(strIArtNr);
                                                }
                                                string warGrp = artikel.getWarGrp().Trim();
                                                if (warGrp.Length >= 3 && warGrp.Substring(0, 3) != "932")
                                                {
                                                    if (bRek)
                                                    {
                                                        bRek = false;
                                                        break;
                                                    }
                                                    bRek = true;
                                                }
                                            }
                                            else
                                            {
                                                bLiefBar = true;
                                            }
                                        }
                                        m_VSP_RECH.HISSkip();
                                    }

                                    if (bEinzel && bRek)
                                        bLiefBar = true;

                                    if (bLiefBar)
                                    {
                                        if (m_VSK_RECH.HISLock())
                                        {
                                            // The next record is remembered before RUESTATUS
                                            // changes, because the changed record leaves the
                                            // waiting block of the VSK_RRST order.
                                            m_VSK_RECH.HISSkip();
                                            int rcNo = m_VSK_RECH.recNo();
                                            m_VSK_RECH.HISSkip(-1);

                                            m_VSK_RECH.Put("RUESTATUS", AI_VersandBestellung.STATUS_RUEST_WIRD_GERUESTET
                                                           );
                                            if ((iLaufzettel == 0) && !insert(m_VSK_RECH))
                                            {
                                                //Abbruch
                                                m_VSK_RECH.Put("RUESTATUS",
                                                               AI_VersandBestellung.STATUS_RUEST_ZU_RUESTEN);
                                                m_VSK_RECH.unlock();
                                                break;
                                            }
                                            m_VSK_RECH.unlock();

                                            // The list passed in is replaced by the combined
                                            // result, so growth in its count shows whether this
                                            // invoice added units.
                                            int iCount = lRuestPos.Count;
                                            lRuestPos = holeLaufzettel(strRechNr, lRuestPos);
                                            if (lRuestPos.Count > iCount)
                                                iLaufzettel++;

                                            if (rcNo == 0)
                                                break;
                                            m_VSK_RECH.go(rcNo);
                                            continue;
                                        }
                                    }
                                }
                            m_VSK_RECH.HISSkip();
                        } while (iLaufzettel < PickMaxMenge &&
                                 !m_VSK_RECH.eof() &&
                                 m_VSK_RECH.GetInt("RUESTATUS") == AI_VersandBestellung.STATUS_RUEST_ZU_RUESTEN);
                    }
                }

                if (lRuestPos.Count == 0) return new AI_UmlRuest.structRuestPos[0];


                // Sorting happens before writing, so records are appended in walking order.
                lRuestPos.Sort(CompareRuestPos);

                if (null == m_RUESTPOS)
                    m_RUESTPOS = new TaldeVik.DBDatei(m_strNameRUESTPOS);
                m_RUESTPOS.select("VSP_RURP");
                // Every record carries the station number padded to the ID field width as its
                // order ID, e.g. station 3 with width 4 gives 0003.
                string strID =
                    String.Format(
                        String.Format("{{0:D0{0}}}", m_RUESTPOS.GetFeldLen("ID")),
                        AI_Einstellungen.Station);

                for (int i = 0; i < lRuestPos.Count; i++)
                {
                    AI_UmlRuest.structRuestPos rp = lRuestPos[i];
                    m_RUESTPOS.NeuAppend();
                    m_RUESTPOS.Put("ID", strID);
                    m_RUESTPOS.Put("RECHNR", rp.m_strRechNr);
                    m_RUESTPOS.Put("POS", rp.m_strRechPos);

                    m_RUESTPOS.Put("LAGR_FIL", rp.m_strFil);
                    m_RUESTPOS.Put("LAGR_ETAGE", rp.m_strEtage);
                    m_RUESTPOS.Put("LAGR_GANG", rp.m_strGang);
                    m_RUESTPOS.Put("LAGR_REGAL", rp.m_strRegal);
                    m_RUESTPOS.Put("LAGR_FACH", rp.m_strFach);

                    m_RUESTPOS.Put("IARTNR", rp.m_strIArtNr);
                    m_RUESTPOS.PutZero("GROESSE", rp.m_iGr);
                    m_RUESTPOS.Put("MENGE_SOLL", rp.m_iSoll);
                    m_RUESTPOS.Put("ARTIKEL_NR", rp.m_strArtikNr);
                    m_RUESTPOS.Put("GROESS_BEZ", rp.m_strGrBez);

                    // The record number is stored in each entry. Because the struct is a copy, it
                    // has to be written back into the list. In chaotic storage,
                    // aktualisierePosition and neuerLagerortFuerPosition find the record through
                    // this number.
                    rp.m_iRecNo = m_RUESTPOS.recNo();
                    lRuestPos[i] = rp;

                    m_RUESTPOS.unlock();
                }

                // Warehouse and invoice count are stored on the header after all records exist.
                setLager(strLager);
                setAnzRechnungen(iLaufzettel);

                return (lRuestPos.ToArray());
            }
            finally
            {
                if (null != Zaehler)
                    Zaehler.Dispose();
                if (null != artikel)
                    artikel.Dispose();
            }
        }

        /// <summary>
        ///     Erstellt einen Laufzettel für den aktuellen Rüstplatz.<br/>
        /// </summary>
        /// <param name="LOrt">Aktueller Lagerort (ggf. wird hier der neue Lagerort eingetragen).</param>
        /// <returns>Bestellungsdetails.</returns>
        public AI_UmlRuest.structRuestPos[] holeLaufzettel(AI_Artikel.STRUCT_Lagerort LOrt, string strLager,
                                                           bool bEinzel = false)
        {
            // Multi-container mode ignores LOrt and delegates to holeLaufzettelMulti.
            if (PickModus == 1)
            {
                return holeLaufzettelMulti(strLager, bEinzel);
            }

            string strRechNr = null;
            AI_Zaehler Zaehler = null;

            try
            {
                // The AI_Zaehler for RUESTEN_LOCK is held while an invoice is chosen and claimed.
                // If it is invalid, an empty array is returned.
                Zaehler = new AI_Zaehler(AI_Zaehler.ZAEHLER_ID.RUESTEN_LOCK, true);
                if (!Zaehler.istGueltig())
                {
                    // Zaehler ist ungueltig
                }
                else
                {
                    // holeNaechsteRechnung writes the chosen location into LOrt2, which is used
                    // below to rotate the list.
                    AI_Artikel.STRUCT_Lagerort LOrt2 = LOrt;
                    strRechNr = holeNaechsteRechnung(ref LOrt2, strLager);
                    if (null != strRechNr)
                    {
                        if (null == m_VSK_RECH)
                            m_VSK_RECH = new TaldeVik.DBDatei();
                        if (!m_VSK_RECH.isValid())
                            m_VSK_RECH.OpenDatei("VSK_RECH");
                        m_VSK_RECH.select("VSK_RN");

                        // The invoice is claimed only when its header is found and locked.
                        // Otherwise an empty array is returned.
                        if (m_VSK_RECH.HISSeek(strRechNr) == TaldeVik.DBCode.__r4success &&
                            m_VSK_RECH.HISLock())
                        {
                            int iReturn =
                                m_VSK_RECH.Put("RUESTATUS",
                                               AI_VersandBestellung.STATUS_RUEST_WIRD_GERUESTET);
                            m_VSK_RECH.unlock();
                            // Once the invoice is claimed, the counter is unlocked and set to
                            // null, so the finally block does not dispose it again.
                            if (iReturn == TaldeVik.DBCode.__r4success)
                            {
                                //evtl. entsperren
                                Zaehler.UnLockZaehler();
                                Zaehler = null;

                                try
                                {
                                    // If the order header cannot be created, the invoice returns
                                    // to STATUS_RUEST_ZU_RUESTEN and the method falls through to
                                    // an empty array.
                                    if (!insert(m_VSK_RECH))
                                    {
                                        //Abbruch
                                        m_VSK_RECH.Put("RUESTATUS", AI_VersandBestellung.STATUS_RUEST_ZU_RUESTEN);
                                    }
                                    else
                                    {
                                        setLager(strLager);
                                        // Each invoice taken here raises the header's invoice
                                        // count by one.
                                        setAnzRechnungen(getAnzRechnungen() + 1);

                                        AI_UmlRuest.structRuestPos[] tmpLaufzettel = holeLaufzettel(strRechNr);

                                        // Without an aisle, or with at most one position, the list
                                        // stays in sorted order.
                                        if (LOrt2.strGang.Trim().Length == 0 || tmpLaufzettel.Length <= 1)
                                            return tmpLaufzettel;

                                        String filiale = LOrt2.strFiliale.Trim();
                                        String etage = LOrt2.strEtage.Trim();

                                        int index = 0;
                                        // The list is rotated to start at the first position whose
                                        // aisle, branch and floor match the chosen location. With
                                        // five positions and a match at index 2, the order becomes
                                        // 2, 3, 4, 0, 1. A match at index 0, or no match at all,
                                        // leaves the list unchanged.
                                        for (int i = 0; i < tmpLaufzettel.Length; i++)
                                        {
                                            if (tmpLaufzettel[i].m_strGang.Trim() == LOrt2.strGang.Trim() &&
                                                tmpLaufzettel[i].m_strFil.Trim() == filiale &&
                                                tmpLaufzettel[i].m_strEtage.Trim() == etage)
                                            {
                                                index = i;
                                                break;
                                            }
                                        }
                                        if (index == 0)
                                            return tmpLaufzettel;

                                        AI_UmlRuest.structRuestPos[] LaufzettelNeu = new AI_UmlRuest.structRuestPos
                                            [tmpLaufzettel.Length];
                                        int j = index;
                                        int x = 0;
                                        for (; j < tmpLaufzettel.Length; j++, x++)
                                            LaufzettelNeu[x] = tmpLaufzettel[j];
                                        for (j = 0; j < index; j++, x++)
                                            LaufzettelNeu[x] = tmpLaufzettel[j];
                                        return LaufzettelNeu;
                                    }
                                }
                                catch (Exception)
                                {
                                    // Any exception while building the list puts the invoice back
                                    // to STATUS_RUEST_ZU_RUESTEN if its header can be locked, and
                                    // an empty array is returned.
                                    if (m_VSK_RECH.HISLock())
                                    {
                                        m_VSK_RECH.Put("RUESTATUS", AI_VersandBestellung.STATUS_RUEST_ZU_RUESTEN);
                                        m_VSK_RECH.unlock();
                                    }
                                }
                            }
                        }
                    }
                }

                return new AI_UmlRuest.structRuestPos[0];
            }
            finally
            {
                if (null != Zaehler)
                    Zaehler.Dispose();
            }
        }

        //--------------------------
        //Versand-Rüstauftrag ende
        //--------------------------

        //****************
        //* Private


        /**
         *    Gibt einen Array mit den einzelnen Rüstpositionen einer Rechnungen wieder.
         *    
         *    @param      string      strRechNr           Rechnungsnummer
         *    @return     structRuestPos[]				Rüstposition 
         */

        protected AI_UmlRuest.structRuestPos[] holeLaufzettel(string strRechNr)
        {
            // Returns the pick positions of one invoice, sorted. Existing position records are
            // read back. If none exist, one record per deliverable invoice position is created
            // with the article's stock location and read back the same way.
            ArrayList al = new ArrayList();

            if (null == m_RUESTPOS)
                m_RUESTPOS = new TaldeVik.DBDatei(m_strNameRUESTPOS);
            m_RUESTPOS.select("VSP_RURP");

            // A successful seek on VSP_RURP means records for this invoice already exist, so
            // repeated calls return the same positions without creating duplicates.
            if (m_RUESTPOS.HISSeek(strRechNr) == TaldeVik.DBCode.__r4success)
            {
                do
                {
                    AI_UmlRuest.structRuestPos elem = new AI_UmlRuest.structRuestPos();
                    fuelleElem(ref elem, m_RUESTPOS);
                    al.Add(elem);

                    m_RUESTPOS.HISSkip();
                    // The read stops at the end of the file or when RECHNR changes.
                    if (m_RUESTPOS.eof()) break;
                } while (strRechNr == m_RUESTPOS.GetStr("RECHNR"));
            }
            else
            {
                // New records carry the station number padded to the ID field width as their order
                // ID.
                string strID = String.Format(String.Format("{{0:D0{0}}}", m_RUESTPOS.GetFeldLen("ID")),
                                             AI_Einstellungen.Station);

                using (AI_Artikel artikel = new AI_Artikel())
                {
                    string[] strGroeBez = null;

                    if (null == m_VSP_RECH)
                        m_VSP_RECH = new TaldeVik.DBDatei("VSP_RECH");
                    m_VSP_RECH.select("VSP_RNP");

                    m_VSP_RECH.HISSeek(strRechNr);
                    while (!m_VSP_RECH.eof() && m_VSP_RECH.GetStr("RECHNR") == strRechNr)
                    {
                        if (m_VSP_RECH.GetInt("STATUS") == AI_VersandBestellung.STATUS_RECHPOS_LIEFERBAR)
                        {
                            if (AI_Einstellungen.Meltatro == false ||
                                (AI_Einstellungen.Meltatro && m_VSP_RECH.GetDouble("RED_PREIS") >= 0))
                            {
                                bool bLoad = true;
                                string strIArtNr = m_VSP_RECH.GetStr("IARTNR");

                                // The article is reloaded only when its number changes. With
                                // RundSObranor or Zalnenia24, articles whose group is shorter than
                                // three characters or starts with 932 get no record.
                                if (!artikel.IstPersistent() || artikel.getIArtNr() != strIArtNr)
                                {
                                    bLoad = artikel.loadWithIArtNr(strIArtNr);
                                    if (bLoad)
                                    {
                                        if (AI_Einstellungen.RundSObranor || AI_Einstellungen.Zalnenia24)
                                        {
                                            string warGrp = artikel.getWarGrp().Trim();
                                            bLoad = warGrp.Length >= 3 && warGrp.Substring(0, 3) != "932";
                                        }
                                    }
                                    if (bLoad)
                                    {
                                        strGroeBez = artikel.getGroeBezAll();
                                    }
                                }

                                if (bLoad)
                                {
                                    m_RUESTPOS.NeuAppend();
                                    m_RUESTPOS.Put("ID", strID);
                                    m_RUESTPOS.Put("RECHNR", strRechNr);
                                    m_RUESTPOS.Put("POS", m_VSP_RECH.GetStr("POS"));

                                    string strFiliale = null;
                                    string strEtage = null;
                                    string strGang = null;
                                    string strRegal = null;
                                    string strFach = null;
                                    // The bin comes from the article's single stock location as
                                    // reported by getLagerort.
                                    artikel.getLagerort(out strFiliale, out strEtage, out strGang, out strRegal,
                                                        out strFach);
                                    m_RUESTPOS.Put("LAGR_FIL", strFiliale);
                                    m_RUESTPOS.Put("LAGR_ETAGE", strEtage);
                                    m_RUESTPOS.Put("LAGR_GANG", strGang);
                                    m_RUESTPOS.Put("LAGR_REGAL", strRegal);
                                    m_RUESTPOS.Put("LAGR_FACH", strFach);

                                    m_RUESTPOS.Put("IARTNR", strIArtNr);
                                    m_RUESTPOS.Put("GROESSE", m_VSP_RECH.GetStr("GROEPOS"));
                                    m_RUESTPOS.Put("MENGE_SOLL", m_VSP_RECH.GetStr("RECH_MENGE"));
                                    m_RUESTPOS.Put("ARTIKEL_NR", artikel.getArtikel_Nr());
                                    // Size positions start at 1, so GROEPOS 1 takes the first size
                                    // name of the article.
                                    m_RUESTPOS.Put("GROESS_BEZ", strGroeBez[m_VSP_RECH.GetInt("GROEPOS") - 1]);

                                    m_RUESTPOS.unlock();
                                    AI_UmlRuest.structRuestPos elem = new AI_UmlRuest.structRuestPos();
                                    // The new record is read back through fuelleElem, so the entry
                                    // carries its record number and the key RECHNR plus POS.
                                    fuelleElem(ref elem, m_RUESTPOS);
                                    al.Add(elem);
                                }
                            }
                        }

                        m_VSP_RECH.HISSkip();
                    }
                }
            }


            if (al.Count > 0)
            {
                // The Rennenorn comparer is assignable to this variable, so it derives from
                // SortComparerForStructRuestPos.
                SortComparerForStructRuestPos sortComparer = null;
                if (istKundeRennenorn)
                    sortComparer = new SortComparerForStructRuestPosForRennenorn();
                else
                    sortComparer = new SortComparerForStructRuestPos();
                al.Sort(sortComparer);
            }

            AI_UmlRuest.structRuestPos[] LaufZettel = new AI_UmlRuest.structRuestPos[al.Count];
            for (int i = 0; i < al.Count; i++)
                LaufZettel[i] = (AI_UmlRuest.structRuestPos)al[i];

            return LaufZettel;
        }

        /// <summary>
        /// Chaotic-storage builder. For every unit of every deliverable position of the invoice, it
        /// creates an in-memory entry with quantity 1 and a bin that still has stock after the
        /// reservations already made. It returns the earlier entries followed by the new ones,
        /// without writing anything.
        /// </summary>
        protected List<AI_UmlRuest.structRuestPos> holeLaufzettel(string strRechNr,
                                                                  List<AI_UmlRuest.structRuestPos> listRuestPos)
        {
            List<AI_UmlRuest.structRuestPos> pickList = new List<AI_UmlRuest.structRuestPos>();

            using (AI_Artikel artikel = new AI_Artikel())
            {
                if (null == m_VSP_RECH)
                    m_VSP_RECH = new TaldeVik.DBDatei("VSP_RECH");
                m_VSP_RECH.select("VSP_RNP");

                m_VSP_RECH.HISSeek(strRechNr);
                while (!m_VSP_RECH.eof() && m_VSP_RECH.GetStr("RECHNR") == strRechNr)
                {
                    if (m_VSP_RECH.GetInt("STATUS") == AI_VersandBestellung.STATUS_RECHPOS_LIEFERBAR)
                    {
                        bool bLoad = true;
                        string strIArtNr = m_VSP_RECH.GetStr("IARTNR");

                        // The article is reloaded only when its number changes. The group filter
                        // for RundSObranor and Zalnenia24 drops groups shorter than three
                        // characters or starting with 932.
                        if (!artikel.IstPersistent() || artikel.getIArtNr() != strIArtNr)
                        {
                            bLoad = artikel.loadWithIArtNr(strIArtNr);
                        }
                        if (bLoad)
                        {
                            if (AI_Einstellungen.RundSObranor || AI_Einstellungen.Zalnenia24)
                            {
                                string warGrp = artikel.getWarGrp().Trim();
                                bLoad = warGrp.Length >= 3 && warGrp.Substring(0, 3) != "932";
                            }
                        }

                        if (bLoad)
                        {
                            // RECH_MENGE gives the number of units, and each unit becomes its own
                            // entry.
                            int iNGr = m_VSP_RECH.GetInt("RECH_MENGE");
                            int iGr = m_VSP_RECH.GetInt("GROEPOS");
                            string[] strGrBez = artikel.getGroeBezAll();

                            // Only bins that hold stock of this size are kept as candidates.
                            AI_Artikel.STRUCT_Lagerort[] LagOrte = artikel.getLagerorte(iGr, false);
                            List<AI_Artikel.STRUCT_Lagerort> lLagOrt = new List<AI_Artikel.STRUCT_Lagerort>();
                            foreach (AI_Artikel.STRUCT_Lagerort lo in LagOrte)
                            {
                                if (lo.iMengeProGr > 0)
                                    lLagOrt.Add(lo);
                            }
                            if (lLagOrt.Count > 0)
                            {
                                if (null == m_RUESTPOS)
                                    m_RUESTPOS = new TaldeVik.DBDatei(m_strNameRUESTPOS);
                                m_RUESTPOS.select("VSP_RULO");
                                // Existing position records for the same article and size are
                                // found under VSP_RULO. The size is padded to the GROESSE field
                                // width, e.g. width 2 and size 3 give 03.
                                string sGr = String.Format(String.Format("{{0:D0{0}}}",
                                                                          m_RUESTPOS.GetFeldLen("GROESSE")),
                                                            iGr);
                                if (m_RUESTPOS.HISSeek(strIArtNr + sGr) == TaldeVik.DBCode.__r4success)
                                {
                                    do
                                    {
                                        for (int i = 0; i < lLagOrt.Count; i++)
                                        {
                                            if (m_RUESTPOS.GetStr("LAGR_FIL").Trim() == lLagOrt[i].strFiliale.Trim() &&
                                                m_RUESTPOS.GetStr("LAGR_ETAGE").Trim() ==
                                                lLagOrt[i].strEtage.Trim() &&
                                                m_RUESTPOS.GetStr("LAGR_GANG").Trim() == lLagOrt[i].strGang.Trim() &&
                                                m_RUESTPOS.GetStr("LAGR_REGAL").Trim() ==
                                                lLagOrt[i].strRegal.Trim() &&
                                                m_RUESTPOS.GetStr("LAGR_FACH").Trim() == lLagOrt[i].strFach.Trim())
                                            {
                                                // Each existing record subtracts its MENGE_SOLL from
                                                // the matching bin. A record with 0 or less
                                                // subtracts nothing.
                                                int iMengeIst = m_RUESTPOS.GetInt("MENGE_SOLL");
                                                if (iMengeIst <= 0)
                                                    break;
                                                AI_Artikel.STRUCT_Lagerort lo = lLagOrt[i];
                                                lo.iMengeProGr -= iMengeIst;
                                                lLagOrt[i] = lo;
                                                break;
                                            }
                                        }

                                        m_RUESTPOS.HISSkip();
                                    } while (!m_RUESTPOS.eof() &&
                                             m_RUESTPOS.GetStr("IARTNR") == strIArtNr &&
                                             m_RUESTPOS.GetInt("GROESSE") == iGr);
                                }
                                // Units already assigned to earlier invoices of this run reduce
                                // the matching bins too.
                                foreach (AI_UmlRuest.structRuestPos rp in listRuestPos)
                                {
                                    if (rp.m_strIArtNr == strIArtNr && rp.m_iGr == iGr)
                                    {
                                        for (int i = 0; i < lLagOrt.Count; i++)
                                        {
                                            if (rp.m_strFil.Trim() == lLagOrt[i].strFiliale.Trim() &&
                                                rp.m_strEtage.Trim() == lLagOrt[i].strEtage.Trim() &&
                                                rp.m_strGang.Trim() == lLagOrt[i].strGang.Trim() &&
                                                rp.m_strRegal.Trim() == lLagOrt[i].strRegal.Trim() &&
                                                rp.m_strFach.Trim() == lLagOrt[i].strFach.Trim())
                                            {
                                                int iMengeIst = rp.m_iSoll;
                                                if (iMengeIst <= 0)
                                                    break;
                                                AI_Artikel.STRUCT_Lagerort lo = lLagOrt[i];
                                                lo.iMengeProGr -= iMengeIst;
                                                lLagOrt[i] = lo;
                                                break;
                                            }
                                        }
                                    }
                                }
                                // Units assigned earlier within this invoice, for the same article
                                // and size at other positions, reduce the matching bins as well.
                                foreach (AI_UmlRuest.structRuestPos rp in pickList)
                                {
                                    if (rp.m_strIArtNr == strIArtNr && rp.m_iGr == iGr)
                                    {
                                        for (int i = 0; i < lLagOrt.Count; i++)
                                        {
                                            if (rp.m_strFil.Trim() == lLagOrt[i].strFiliale.Trim() &&
                                                rp.m_strEtage.Trim() == lLagOrt[i].strEtage.Trim() &&
                                                rp.m_strGang.Trim() == lLagOrt[i].strGang.Trim() &&
                                                rp.m_strRegal.Trim() == lLagOrt[i].strRegal.Trim() &&
                                                rp.m_strFach.Trim() == lLagOrt[i].strFach.Trim())
                                            {
                                                int iMengeIst = rp.m_iSoll;
                                                if (iMengeIst <= 0)
                                                    break;
                                                AI_Artikel.STRUCT_Lagerort lo = lLagOrt[i];
                                                lo.iMengeProGr -= iMengeIst;
                                                lLagOrt[i] = lo;
                                                break;
                                            }
                                        }
                                    }
                                }
                                // Bins with no stock left after all reservations are dropped.
                                List<AI_Artikel.STRUCT_Lagerort> lLagOrtNeu =
                                    new List<AI_Artikel.STRUCT_Lagerort>(lLagOrt);
                                lLagOrt.Clear();
                                foreach (AI_Artikel.STRUCT_Lagerort lo in lLagOrtNeu)
                                {
                                    if (lo.iMengeProGr > 0)
                                        lLagOrt.Add(lo);
                                }
                            }

                            // When no bin is left, every unit gets an empty location.
                            if (lLagOrt.Count == 0)
                            {
                                for (int i = 0; i < iNGr; i++)
                                {
                                    AI_UmlRuest.structRuestPos rp = new AI_UmlRuest.structRuestPos();
                                    rp.m_strFil = String.Empty;
                                    rp.m_strEtage = String.Empty;
                                    rp.m_strGang = String.Empty;
                                    rp.m_strRegal = String.Empty;
                                    rp.m_strFach = String.Empty;
                                    rp.m_strIArtNr = strIArtNr;
                                    rp.m_iGr = iGr;
                                    rp.m_strArtikNr = artikel.getArtikel_Nr();
                                    rp.m_strGrBez = strGrBez[iGr - 1];
                                    rp.m_iSoll = 1;
                                    rp.m_iIst = 0;
                                    rp.m_strStatus = String.Empty;
                                    rp.m_strRechNr = strRechNr;
                                    rp.m_strRechPos = m_VSP_RECH.GetStr("POS");
                                    rp.m_strAnFil = rp.m_strRechNr + rp.m_strRechPos;
                                    rp.m_iContainer = 0;
                                    rp.m_iRecNo = 0;
                                    pickList.Add(rp);
                                }
                            }
                            else
                            {
                                // Unit i may use only bins whose remaining stock exceeds i. With
                                // bin A at 2 and bin B at 1, unit 0 can use A or B, unit 1 only A,
                                // and unit 2 gets an empty location.
                                for (int i = 0; i < iNGr; i++)
                                {
                                    List<int> lLagOrtIndex = new List<int>();
                                    for (int j = 0; j < lLagOrt.Count; j++)
                                    {
                                        if (lLagOrt[j].iMengeProGr - i > 0)
                                            lLagOrtIndex.Add(j);
                                    }
                                    AI_UmlRuest.structRuestPos rp = new AI_UmlRuest.structRuestPos();
                                    rp.m_strFil = String.Empty;
                                    rp.m_strEtage = String.Empty;
                                    rp.m_strGang = String.Empty;
                                    rp.m_strRegal = String.Empty;
                                    rp.m_strFach = String.Empty;
                                    rp.m_strIArtNr = strIArtNr;
                                    rp.m_iGr = iGr;
                                    rp.m_strArtikNr = artikel.getArtikel_Nr();
                                    rp.m_strGrBez = strGrBez[iGr - 1];
                                    rp.m_iSoll = 1;
                                    rp.m_iIst = 0;
                                    rp.m_strStatus = String.Empty;
                                    rp.m_strRechNr = strRechNr;
                                    rp.m_strRechPos = m_VSP_RECH.GetStr("POS");
                                    rp.m_strAnFil = rp.m_strRechNr + rp.m_strRechPos;
                                    rp.m_iContainer = 0;
                                    rp.m_iRecNo = 0;
                                    if (lLagOrtIndex.Count == 0)
                                    {
                                        rp.m_strFil = String.Empty;
                                        rp.m_strEtage = String.Empty;
                                        rp.m_strGang = String.Empty;
                                        rp.m_strRegal = String.Empty;
                                        rp.m_strFach = String.Empty;
                                    }
                                    else if (lLagOrtIndex.Count == 1)
                                    {
                                        rp.m_strFil = lLagOrt[lLagOrtIndex[0]].strFiliale;
                                        rp.m_strEtage = lLagOrt[lLagOrtIndex[0]].strEtage;
                                        rp.m_strGang = lLagOrt[lLagOrtIndex[0]].strGang;
                                        rp.m_strRegal = lLagOrt[lLagOrtIndex[0]].strRegal;
                                        rp.m_strFach = lLagOrt[lLagOrtIndex[0]].strFach;
                                    }
                                    else
                                    {
                                        // Among several bins, preference goes to one already used
                                        // for the same size in this invoice (latest entry first),
                                        // then in earlier invoices, then to one used for any size
                                        // in this invoice, then in earlier invoices. This keeps
                                        // units of one article at the fewest bins.
                                        bool bFound = false;
                                        foreach (int j in lLagOrtIndex)
                                        {
                                            for (int k = pickList.Count - 1; !bFound && k >= 0; k--)
                                            {
                                                if (pickList[k].m_iGr == iGr &&
                                                    lLagOrt[j].strFiliale.Trim() == pickList[k].m_strFil.Trim() &&
                                                    lLagOrt[j].strEtage.Trim() == pickList[k].m_strEtage.Trim() &&
                                                    lLagOrt[j].strGang.Trim() == pickList[k].m_strGang.Trim() &&
                                                    lLagOrt[j].strRegal.Trim() == pickList[k].m_strRegal.Trim() &&
                                                    lLagOrt[j].strFach.Trim() == pickList[k].m_strFach.Trim())
                                                {
                                                    bFound = true;
                                                    rp.m_strFil = lLagOrt[j].strFiliale;
                                                    rp.m_strEtage = lLagOrt[j].strEtage;
                                                    rp.m_strGang = lLagOrt[j].strGang;
                                                    rp.m_strRegal = lLagOrt[j].strRegal;
                                                    rp.m_strFach = lLagOrt[j].strFach;
                                                }
                                            }
                                            for (int k = 0; !bFound && k < listRuestPos.Count; k++)
                                            {
                                                if (listRuestPos[k].m_iGr == iGr &&
                                                    lLagOrt[j].strFiliale.Trim() == listRuestPos[k].m_strFil.Trim() &&
                                                    lLagOrt[j].strEtage.Trim() ==
                                                    listRuestPos[k].m_strEtage.Trim() &&
                                                    lLagOrt[j].strGang.Trim() == listRuestPos[k].m_strGang.Trim() &&
                                                    lLagOrt[j].strRegal.Trim() == listRuestPos[k].m_strRegal.Trim() &&
                                                    lLagOrt[j].strFach.Trim() == listRuestPos[k].m_strFach.Trim())
                                                {
                                                    bFound = true;
                                                    rp.m_strFil = lLagOrt[j].strFiliale;
                                                    rp.m_strEtage = lLagOrt[j].strEtage;
                                                    rp.m_strGang = lLagOrt[j].strGang;
                                                    rp.m_strRegal = lLagOrt[j].strRegal;
                                                    rp.m_strFach = lLagOrt[j].strFach;
                                                }
                                            }
                                            for (int k = pickList.Count - 1; !bFound && k >= 0; k--)
                                            {
                                                if (lLagOrt[j].strFiliale.Trim() == pickList[k].m_strFil.Trim() &&
                                                    lLagOrt[j].strEtage.Trim() == pickList[k].m_strEtage.Trim() &&
                                                    lLagOrt[j].strGang.Trim() == pickList[k].m_strGang.Trim() &&
                                                    lLagOrt[j].strRegal.Trim() == pickList[k].m_strRegal.Trim() &&
                                                    lLagOrt[j].strFach.Trim() == pickList[k].m_strFach.Trim())
                                                {
                                                    bFound = true;
                                                    rp.m_strFil = lLagOrt[j].strFiliale;
                                                    rp.m_strEtage = lLagOrt[j].strEtage;
                                                    rp.m_strGang = lLagOrt[j].strGang;
                                                    rp.m_strRegal = lLagOrt[j].strRegal;
                                                    rp.m_strFach = lLagOrt[j].strFach;
                                                }
                                            }
                                            for (int k = 0; !bFound && k < listRuestPos.Count; k++)
                                            {
                                                if (lLagOrt[j].strFiliale.Trim() == listRuestPos[k].m_strFil.Trim() &&
                                                    lLagOrt[j].strEtage.Trim() == listRuestPos[k].m_strEtage.Trim() &&
                                                    lLagOrt[j].strGang.Trim() == listRuestPos[k].m_strGang.Trim() &&
                                                    lLagOrt[j].strRegal.Trim() == listRuestPos[k].m_strRegal.Trim() &&
                                                    lLagOrt[j].strFach.Trim() == listRuestPos[k].m_strFach.Trim())
                                                {
                                                    bFound = true;
                                                    rp.m_strFil = lLagOrt[j].strFiliale;
                                                    rp.m_strEtage = lLagOrt[j].strEtage;
                                                    rp.m_strGang = lLagOrt[j].strGang;
                                                    rp.m_strRegal = lLagOrt[j].strRegal;
                                                    rp.m_strFach = lLagOrt[j].strFach;
                                                }
                                            }
                                            if (bFound)
                                                break;
                                        }
                                        // Without any earlier use, the first bin with enough stock
                                        // is taken.
                                        if (!bFound)
                                        {
                                            rp.m_strFil = lLagOrt[lLagOrtIndex[0]].strFiliale;
                                            rp.m_strEtage = lLagOrt[lLagOrtIndex[0]].strEtage;
                                            rp.m_strGang = lLagOrt[lLagOrtIndex[0]].strGang;
                                            rp.m_strRegal = lLagOrt[lLagOrtIndex[0]].strRegal;
                                            rp.m_strFach = lLagOrt[lLagOrtIndex[0]].strFach;
                                        }
                                    }
                                    pickList.Add(rp);
                                }
                            }
                        }
                    }

                    m_VSP_RECH.HISSkip();
                }
            }

            // The caller's list comes first, so earlier invoices keep their order and the new
            // units follow.
            List<AI_UmlRuest.structRuestPos> ret = new List<AI_UmlRuest.structRuestPos>();
            if (listRuestPos.Count > 0)
                ret.AddRange(listRuestPos);
            if (pickList.Count > 0)
                ret.AddRange(pickList);

            return ret;
        }

        #endregion

        #region Überschriebene Methoden

        /// <summary>
        ///     Aktualisiert den Status einer Position in der Datenbank.<br/>
        /// </summary>
        /// <param name="elem">Eingabe-Struktur für den Laufzettel.</param>
        /// <param name="strStatus">Neuer Status für die RuestPos Datei STATPOS_OFFEN/STATPOS_DELETED/STATPOS_ERLEDIGT.</param>
        /// <returns>Gibt "true" bei erfolgreicher Ausführung wieder.</returns>
        public override bool aktualisierePosition(AI_UmlRuest.structRuestPos elem, string strStatus)
        {
            // Writes the picked quantity of one position and moves the header's open quantity by
            // the change. Without the extended stock-location setting it returns false and changes
            // nothing.
            using (AI_Einstellungen ai_Einstellungen = new AI_Einstellungen())
            {
                if (!ai_Einstellungen.getLagerortErweitert()) // Lagerort erweitert 
                {
                    // Ini-Datei: Lagerort-Erweitert: false
                    return false;
                }
                if (null == m_RUESTPOS)
                    m_RUESTPOS = new TaldeVik.DBDatei();
                if (!m_RUESTPOS.isValid())
                {
                    if (m_RUESTPOS.OpenDatei(m_strNameRUESTPOS) != TaldeVik.DBCode.__r4success) return false;
                }

                m_RUESTPOS.select(m_strNameRUESTPOS);

                // In chaotic storage the record is found by its stored record number. Otherwise it
                // is found by the key of invoice number plus position.
                if (AI_Einstellungen.LagerortChaos)
                {
                    if (m_RUESTPOS.go(elem.m_iRecNo) != TaldeVik.DBCode.__r4success) return false;
                }
                else
                {
                    if (seekRUESTPOS(elem.m_strAnFil) != TaldeVik.DBCode.__r4success) return false;
                }
                int iMenge = elem.m_iIst;
                int iMenge_soll = m_RUESTPOS.GetInt("MENGE_SOLL");

                if (!m_RUESTPOS.HISLock()) return false;
                // In multi-container mode the container the unit went into is saved on the
                // position.
                if (PickModus == 1)
                {
                    m_RUESTPOS.Put("CONTAINER", elem.m_iContainer);
                }
                // Partial pick. Example with SOLL 5, earlier IST 1, reported 3 and no status: the
                // header's open quantity drops by 2, and the position is saved with IST 3 and
                // status open. With STATPOS_ERLEDIGT the drop is 5 - 1 = 4, but IST is still saved
                // as 3.
                if (iMenge_soll > iMenge)
                {
                    int iMengeOffen = 0;
                    if (null != strStatus && strStatus == STATPOS_ERLEDIGT)
                        iMengeOffen = iMenge_soll;
                    else
                        iMengeOffen = iMenge;


                    iMengeOffen -= m_RUESTPOS.GetInt("MENGE_IST");

                    m_RUESTPOS.Put("MENGE_IST", iMenge);

                    if (null == strStatus || strStatus == String.Empty)
                        m_RUESTPOS.Put("STATUS", STATPOS_OFFEN);
                    else m_RUESTPOS.Put("STATUS", strStatus);
                    m_RUESTPOS.unlock();
                    setMengeOffen(getMengeOffen() - iMengeOffen);
                    iMenge = 0;
                }
                else
                {
                    // Full pick. Reporting at least SOLL saves IST = SOLL and STATPOS_ERLEDIGT.
                    // With SOLL 4, earlier IST 1 and 6 reported, the open quantity drops by 3.
                    int iMengeOffen = iMenge_soll;

                    iMengeOffen -= m_RUESTPOS.GetInt("MENGE_IST");

                    m_RUESTPOS.Put("MENGE_IST", iMenge_soll);
                    m_RUESTPOS.Put("STATUS", STATPOS_ERLEDIGT);
                    m_RUESTPOS.unlock();
                    setMengeOffen(getMengeOffen() - iMengeOffen);
                    iMenge -= iMenge_soll;
                }


                // After every update, the header is marked as being worked on and the last user is
                // set.
                setStatus(STATKOPF_BEARBEITET);
                setLastUser();
                return true;
            }
        }

        #endregion

        /// <summary>
        /// Moves a position to another bin of the same article and size. It works only with both
        /// the extended and the chaotic stock-location settings, and returns true when a bin was
        /// found and written.
        /// </summary>
        public bool neuerLagerortFuerPosition(ref AI_UmlRuest.structRuestPos elem)
        {
            if (!AI_Einstellungen.LagerortErweitert)
                return false;
            if (!AI_Einstellungen.LagerortChaos)
                return false;

            using (AI_Artikel artikel = new AI_Artikel(elem.m_strIArtNr))
            {
                if (!artikel.istGueltig()) return false;

                // An invalid article or a size with no bins gives false.
                AI_Artikel.STRUCT_Lagerort[] Lagerorte = artikel.getLagerorte(elem.m_iGr);
                if (Lagerorte.Length == 0) return false;

                int iIndex = -1;
                // A position without a branch takes the first bin holding any stock.
                if (elem.m_strFil.Trim().Length == 0)
                {
                    for (int i = 0; iIndex < 0 && i < Lagerorte.Length; i++)
                        if (Lagerorte[i].iMengeProGr > 0)
                            iIndex = i;
                }
                else
                {
                    // Stage 1 looks on the same shelf for another bin with at least the requested
                    // quantity, nearest bin number first. From bin 7, bins 3 and 9 are 4 and 2
                    // away, so bin 9 wins. Fields that are not numeric throw in Convert.ToInt32
                    // and skip that bin through the empty catch.
                    for (int i = 0; i < Lagerorte.Length; i++)
                    {
                        try
                        {
                            if (Lagerorte[i].iMengeProGr > 0 && Lagerorte[i].iMengeProGr >= elem.m_iSoll &&
                                Convert.ToInt32(Lagerorte[i].strFiliale) == Convert.ToInt32(elem.m_strFil) &&
                                Convert.ToInt32(Lagerorte[i].strEtage) == Convert.ToInt32(elem.m_strEtage) &&
                                Convert.ToInt32(Lagerorte[i].strGang) == Convert.ToInt32(elem.m_strGang) &&
                                Convert.ToInt32(Lagerorte[i].strRegal) == Convert.ToInt32(elem.m_strRegal) &&
                                Convert.ToInt32(Lagerorte[i].strFach) != Convert.ToInt32(elem.m_strFach))
                            {
                                if (iIndex < 0)
                                    iIndex = i;
                                else if (Math.Abs(Convert.ToInt32(elem.m_strFach) - Convert.ToInt32(Lagerorte[i].strFach)) <
                                         Math.Abs(Convert.ToInt32(elem.m_strFach) -
                                                  Convert.ToInt32(Lagerorte[iIndex].strFach)))
                                    iIndex = i;
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }

                    // Stage 2 looks in the same aisle on another shelf, nearest shelf number
                    // first.
                    if (iIndex < 0)
                    {
                        for (int i = 0; i < Lagerorte.Length; i++)
                        {
                            try
                            {
                                if (Lagerorte[i].iMengeProGr > 0 && Lagerorte[i].iMengeProGr >= elem.m_iSoll &&
                                    Convert.ToInt32(Lagerorte[i].strFiliale) == Convert.ToInt32(elem.m_strFil) &&
                                    Convert.ToInt32(Lagerorte[i].strEtage) == Convert.ToInt32(elem.m_strEtage) &&
                                    Convert.ToInt32(Lagerorte[i].strGang) == Convert.ToInt32(elem.m_strGang) &&
                                    Convert.ToInt32(Lagerorte[i].strRegal) != Convert.ToInt32(elem.m_strRegal))
                                {
                                    if (iIndex < 0)
                                        iIndex = i;
                                    else if (Math.Abs(Convert.ToInt32(elem.m_strRegal) -
                                                      Convert.ToInt32(Lagerorte[i].strRegal)) <
                                             Math.Abs(Convert.ToInt32(elem.m_strRegal) -
                                                      Convert.ToInt32(Lagerorte[iIndex].strRegal)))
                                        iIndex = i;
                                }
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }

                    // Stage 3 looks on the same floor in another aisle, nearest aisle first, with
                    // ties broken by shelf distance.
                    if (iIndex < 0)
                    {
                        for (int i = 0; i < Lagerorte.Length; i++)
                        {
                            try
                            {
                                if (Lagerorte[i].iMengeProGr > 0 && Lagerorte[i].iMengeProGr >= elem.m_iSoll &&
                                    Convert.ToInt32(Lagerorte[i].strFiliale) == Convert.ToInt32(elem.m_strFil) &&
                                    Convert.ToInt32(Lagerorte[i].strEtage) == Convert.ToInt32(elem.m_strEtage) &&
                                    Convert.ToInt32(Lagerorte[i].strGang) != Convert.ToInt32(elem.m_strGang))
                                {
                                    if (iIndex < 0)
                                        iIndex = i;
                                    else if (Math.Abs(Convert.ToInt32(elem.m_strGang) -
                                                      Convert.ToInt32(Lagerorte[i].strGang)) <
                                             Math.Abs(Convert.ToInt32(elem.m_strGang) -
                                                      Convert.ToInt32(Lagerorte[iIndex].strGang)))
                                        iIndex = i;
                                    else if (Math.Abs(Convert.ToInt32(elem.m_strGang) -
                                                      Convert.ToInt32(Lagerorte[i].strGang)) ==
                                             Math.Abs(Convert.ToInt32(elem.m_strGang) -
                                                      Convert.ToInt32(Lagerorte[iIndex].strGang)))
                                    {
                                        if (Math.Abs(Convert.ToInt32(elem.m_strRegal) -
                                                     Convert.ToInt32(Lagerorte[i].strRegal)) <
                                            Math.Abs(Convert.ToInt32(elem.m_strRegal) -
                                                     Convert.ToInt32(Lagerorte[iIndex].strRegal)))
                                            iIndex = i;
                                    }
                                }
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }

                    // Stage 4 looks in the same branch on another floor, nearest floor first, with
                    // ties broken by aisle and then shelf distance. Every stage keeps the branch,
                    // so a bin in another branch is never chosen.
                    if (iIndex < 0)
                    {
                        for (int i = 0; i < Lagerorte.Length; i++)
                        {
                            try
                            {
                                if (Lagerorte[i].iMengeProGr > 0 && Lagerorte[i].iMengeProGr >= elem.m_iSoll &&
                                    Convert.ToInt32(Lagerorte[i].strFiliale) == Convert.ToInt32(elem.m_strFil) &&
                                    Convert.ToInt32(Lagerorte[i].strEtage) != Convert.ToInt32(elem.m_strEtage))
                                {
                                    if (iIndex < 0)
                                        iIndex = i;
                                    else if (Math.Abs(Convert.ToInt32(elem.m_strEtage) -
                                                      Convert.ToInt32(Lagerorte[i].strEtage)) <
                                             Math.Abs(Convert.ToInt32(elem.m_strEtage) -
                                                      Convert.ToInt32(Lagerorte[iIndex].strEtage)))
                                        iIndex = i;
                                    else if (Math.Abs(Convert.ToInt32(elem.m_strEtage) -
                                                      Convert.ToInt32(Lagerorte[i].strEtage)) ==
                                             Math.Abs(Convert.ToInt32(elem.m_strEtage) -
                                                      Convert.ToInt32(Lagerorte[iIndex].strEtage)))
                                    {
                                        if (Math.Abs(Convert.ToInt32(elem.m_strGang) -
                                                     Convert.ToInt32(Lagerorte[i].strGang)) <
                                            Math.Abs(Convert.ToInt32(elem.m_strGang) -
                                                     Convert.ToInt32(Lagerorte[iIndex].strGang)))
                                            iIndex = i;
                                        else if (Math.Abs(Convert.ToInt32(elem.m_strGang) -
                                                          Convert.ToInt32(Lagerorte[i].strGang)) ==
                                                 Math.Abs(Convert.ToInt32(elem.m_strGang) -
                                                          Convert.ToInt32(Lagerorte[iIndex].strGang)))
                                        {
                                            if (Math.Abs(Convert.ToInt32(elem.m_strRegal) -
                                                         Convert.ToInt32(Lagerorte[i].strRegal)) <
                                                Math.Abs(Convert.ToInt32(elem.m_strRegal) -
                                                         Convert.ToInt32(Lagerorte[iIndex].strRegal)))
                                                iIndex = i;
                                        }
                                    }
                                }
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                }

                if (iIndex >= 0)
                {
                    // The old location is kept, because it is needed below to release the old bin.
                    string strFil = elem.m_strFil;
                    string strEtage = elem.m_strEtage;
                    string strGang = elem.m_strGang;
                    string strRegal = elem.m_strRegal;
                    string strFach = elem.m_strFach;

                    // elem is changed before the record is written. If opening, positioning or
                    // locking then fails, the caller's struct holds the new bin while false is
                    // returned.
                    elem.m_strFil = Lagerorte[iIndex].strFiliale;
                    elem.m_strEtage = Lagerorte[iIndex].strEtage;
                    elem.m_strGang = Lagerorte[iIndex].strGang;
                    elem.m_strRegal = Lagerorte[iIndex].strRegal;
                    elem.m_strFach = Lagerorte[iIndex].strFach;

                    if (null == m_RUESTPOS)
                        m_RUESTPOS = new TaldeVik.DBDatei();
                    if (!m_RUESTPOS.isValid())
                    {
                        if (m_RUESTPOS.OpenDatei(m_strNameRUESTPOS) != TaldeVik.DBCode.__r4success) return false;
                    }
                    m_RUESTPOS.select(m_strNameRUESTPOS);

                    // The record is found by its stored record number, as written by
                    // holeLaufzettelMultiChaos.
                    if (m_RUESTPOS.go(elem.m_iRecNo) != TaldeVik.DBCode.__r4success) return false;

                    if (!m_RUESTPOS.HISLock()) return false;
                    m_RUESTPOS.Put("LAGR_FIL", elem.m_strFil);
                    m_RUESTPOS.Put("LAGR_ETAGE", elem.m_strEtage);
                    m_RUESTPOS.Put("LAGR_GANG", elem.m_strGang);
                    m_RUESTPOS.Put("LAGR_REGAL", elem.m_strRegal);
                    m_RUESTPOS.Put("LAGR_FACH", elem.m_strFach);
                    m_RUESTPOS.unlock();

                    // When the position had a branch and LoescheLORT is 1 (the default),
                    // setLagerort is called for the old bin with 0 and false. Since the branch
                    // never changes, the new branch with the old floor, aisle, shelf and bin names
                    // the old bin.
                    if (strFil.Trim().Length > 0 && MiroRoNET.GetIniApp("RuestenVersand", "LoescheLORT", 1) == 1)
                    {
                        artikel.setLagerort(elem.m_strFil, strEtage, strGang, strRegal, strFach, elem.m_iGr, 0, false);
                    }
                }

                return (iIndex >= 0);
            }
        }

        public bool storniereRechnung(string strRechNr, int iRueststatus)
        {
            // Removes one invoice from the order. Its header gets the given RUESTATUS, its
            // position records under this order are deleted, and the invoice count drops by one.
            // It returns false when no position of the invoice is found.
            if (seekRUESTPOS(strRechNr) != TaldeVik.DBCode.__r4success) return false;
            int iID = getId();
            if (null == m_VSK_RECH)
                m_VSK_RECH = new TaldeVik.DBDatei();
            if (!m_VSK_RECH.isValid())
                m_VSK_RECH.OpenDatei("VSK_RECH");
            m_VSK_RECH.select("VSK_RN");
            if (m_VSK_RECH.HISSeek(strRechNr) == TaldeVik.DBCode.__r4success)
            {
                // A header that cannot be locked keeps its status, but the positions are still
                // deleted.
                if (m_VSK_RECH.HISLock())
                {
                    m_VSK_RECH.Put("RUESTATUS", iRueststatus);
                    m_VSK_RECH.unlock();
                }
            }
            // Same bookmark walk as in buche. Records that cannot be locked are left in place, and
            // the walk ends when ID or RECHNR changes or no next record exists.
            do
            {
                int iBookmark = 0;
                int recNo = m_RUESTPOS.recNo();
                if (m_RUESTPOS.HISSkip() == TaldeVik.DBCode.__r4success)
                {
                    iBookmark = m_RUESTPOS.recNo();
                }

                if (m_RUESTPOS.go(recNo) != TaldeVik.DBCode.__r4success)
                {
                    return false;
                }
                if (m_RUESTPOS.HISLock())
                {
                    m_RUESTPOS.LoeschSatz();
                    m_RUESTPOS.unlock();
                }

                if (iBookmark == 0) break;
                m_RUESTPOS.go(iBookmark);
            } while (!m_RUESTPOS.eof() &&
                     iID == m_RUESTPOS.GetInt("ID") &&
                     strRechNr == m_RUESTPOS.GetStr("RECHNR"));

            // The count drops even when some records could not be deleted.
            setAnzRechnungen(getAnzRechnungen() - 1);
            return true;
        }

        /// <summary>
        /// Creates the order header for this station unless one exists. An existing header returns
        /// true unchanged, which lets the multi-container paths call this only for their first
        /// invoice.
        /// </summary>
        private bool insert(TaldeVik.DBDatei VSK_RECH)
        {
            if (null == m_RUESTKOP)
                m_RUESTKOP = new TaldeVik.DBDatei();
            if (!m_RUESTKOP.isValid())
            {
                m_RUESTKOP.OpenDatei(m_strNameRUESTKOP);
            }
            m_RUESTKOP.select(m_strNameRUESTKOP);

            // The header ID is the station number padded to the ID field width, e.g. station 12
            // with width 4 gives 0012. So each station has at most one header.
            string strFormat = String.Format("{{0:D0{0}}}", m_RUESTKOP.GetFeldLen("ID"));
            string strID = String.Format(strFormat, AI_Einstellungen.Station);

            if (m_RUESTKOP.HISSeek(strID) == TaldeVik.DBCode.__r4success)
                return true;

            if (m_RUESTKOP.NeuAppend() != TaldeVik.DBCode.__r4success) return false;

            m_RUESTKOP.Put("ID", strID);
            m_RUESTKOP.Put("STATION", strID);
            m_strStation = strID;
            // m_strStation and persistence are set before the record is written, so later getters
            // work without a reload.
            m_bIstPersistent = true;
            // Cached values are written only when set: strings when not null, counts when 0 or
            // more.
            if (null != m_strLager)
                m_RUESTKOP.Put("LAGER", m_strLager);
            if (null != m_strFiliale)
                m_RUESTKOP.Put("FILIALE", m_strFiliale);
            if (null != m_strEtage)
                m_RUESTKOP.Put("ETAGE", m_strEtage);
            if (null != m_strStatus)
                m_RUESTKOP.Put("STATUS", m_strStatus);
            if (null != m_strFertig)
                m_RUESTKOP.Put("FERTIG", m_strFertig);
            if (m_iAnzArti >= 0)
                m_RUESTKOP.Put("ANZ_ARTI", m_iAnzArti);
            if (m_iMengeGes >= 0)
                m_RUESTKOP.Put("MENGE_GES", m_iMengeGes);
            if (m_iMengeOffen >= 0)
                m_RUESTKOP.Put("MENGEOFFEN", m_iMengeOffen);
            // The current user's ID is padded to the LASTUSER field width when it is 0 or more.
            int iUsrId = HisUsr.USR_HisMandant.Exemplar().GetId();
            if (iUsrId >= 0)
            {
                strFormat = String.Format("{{0:D0{0}}}", m_RUESTKOP.GetFeldLen("LASTUSER"));
                m_RUESTKOP.Put("LASTUSER", String.Format(strFormat, iUsrId));
            }

            DateTime now = DateTime.Now;
            m_RUESTKOP.PutDatum("ERFDAT", now.Day, now.Month, now.Year);
            // Creation time is stored as six digits of hour, minute and second, e.g. 09:05:07
            // becomes 090507.
            strID = String.Format("{0:D02}{1:D02}{2:D02}", now.Hour, now.Minute, now.Second);
            m_RUESTKOP.Put("ERFZEIT", strID);

            // Automatic writing is not switched off here; the record is written by the SchreibeAZ
            // call after all fields are set.
            m_RUESTKOP.SchreibeAZ();
            m_RUESTKOP.unlock();

            return true;
        }

        /// <summary>
        /// Copies one position record into the struct used by the pick list.
        /// </summary>
        private void fuelleElem(ref AI_UmlRuest.structRuestPos elem, TaldeVik.DBDatei RUESTPOS)
        {
            elem.m_strFil = RUESTPOS.GetStr("LAGR_FIL");
            elem.m_strEtage = RUESTPOS.GetStr("LAGR_ETAGE");
            elem.m_strGang = RUESTPOS.GetStr("LAGR_GANG");
            elem.m_strRegal = RUESTPOS.GetStr("LAGR_REGAL");
            elem.m_strFach = RUESTPOS.GetStr("LAGR_FACH");
            elem.m_strIArtNr = RUESTPOS.GetStr("IARTNR");
            elem.m_iGr = RUESTPOS.GetInt("GROESSE");
            elem.m_strArtikNr = RUESTPOS.GetStr("ARTIKEL_NR");
            elem.m_strGrBez = RUESTPOS.GetStr("GROESS_BEZ");
            elem.m_iSoll = RUESTPOS.GetInt("MENGE_SOLL");
            elem.m_iIst = RUESTPOS.GetInt("MENGE_IST");
            elem.m_strStatus = RUESTPOS.GetStr("STATUS");
            // m_strAnFil, invoice number plus position, is the key aktualisierePosition seeks
            // outside chaotic storage.
            elem.m_strAnFil = RUESTPOS.GetStr("RECHNR") + RUESTPOS.GetStr("POS");
            elem.m_strRechNr = RUESTPOS.GetStr("RECHNR");
            elem.m_strRechPos = RUESTPOS.GetStr("POS");
            elem.m_iContainer = RUESTPOS.GetInt("CONTAINER");
            // The record number lets chaotic storage go straight back to this record.
            elem.m_iRecNo = RUESTPOS.recNo();
        }

        #region attributes

        /// <summary>
        /// Static caches of the ini settings, shared by all instances. m_iPickModus uses
        /// int.MaxValue to mark an unread value, and the counters below use 0.
        /// </summary>
        private static int m_iPickModus = int.MaxValue;
        private static int m_iPickMaxMenge = 0;
        private static int m_iPickAnzMenge = 0;
        private static int m_iContainerGrossMenge = 0;
        private static int m_iContainerGrossStart = 0;
        private static int m_iContainerMittelMenge = 0;
        private static int m_iContainerMittelStart = 0;
        private static int m_iContainerKleinMenge = 0;
        private static int m_iContainerKleinStart = 0;

        #endregion

        /// <summary>
        /// Cache for IgnoreLager; Int32.MaxValue marks it as unread.
        /// </summary>
        private static int iIgnoreLager = Int32.MaxValue;
    }
}
