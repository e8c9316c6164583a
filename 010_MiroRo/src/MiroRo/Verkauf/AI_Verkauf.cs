using System.Collections.Generic;
using System;
using System.Runtime;
using System.Runtime.InteropServices;

namespace MiroRo.Verkauf
{
    public partial class AI_Verkauf : System.IDisposable
    {
        // interne Dispose-Methode
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAsAttribute(UnmanagedType.U1)] bool disposing)
        {
            // Both branches end in kbr(). The true branch reaches it through ReleaseManaged, and
            // the false branch calls it directly, so the native record is handed back on either
            // path.
            if (disposing)
            {
                // Dispose managed resources.
                ReleaseManaged();
            }
            else
            {
                // Dispose unmanaged resources.
                kbr();
            }
        }
        #region "Direktimplementierung"
        /*''' <summary>     Datenstruktur Rabatt des Verkaufs     ''' </summary>*/
        public struct VERKAUF_RABATT
        {
            /*''' <summary>     die Rabatthöhe     ''' </summary>*/
            public double m_dRabatt;
            /*''' <summary>     der Grund des Rabattes     ''' </summary>*/
            public string m_strGrund;
            /*''' <summary>     die Art des Rabattes     ''' </summary>*/
            public string m_strArt;
        }
        /*''' <summary>     Datenstruktur des Verkaufs     ''' </summary>*/
        public struct VERKAUF
        {
            /*''' <summary>     die Artikelnummer     ''' </summary>*/
            public string m_strIArtNr;
            /*''' <summary>     die Größe     ''' </summary>*/
            public int m_iGrosseInGG;
            /*''' <summary>     das Datum/die Zeit     ''' </summary>*/
            public System.DateTime m_dtDatumZeit;
            /*''' <summary>     die Filiale     ''' </summary>*/
            public string m_strFiliale;
            /*''' <summary>     der Ist-Preis     ''' </summary>*/
            public double m_dPreis;
            /*''' <summary>     der Aktivpreis     ''' </summary>*/
            public double m_dAktivPreis;
            /*''' <summary>     der Sollpreis     ''' </summary>*/
            public double m_dSollPreis;
            /*''' <summary>     die Personalnummer     ''' </summary>*/
            public string m_strPersNr;
            /*''' <summary>     die Kundennummer     ''' </summary>*/
            public string m_strKundNr;
            /*''' <summary>     die Rabattliste     ''' </summary>*/
            public List<VERKAUF_RABATT> m_vRabatte;
        }
        // interne Felder
        private bool m_bDisposed;
        /// <summary>
        /// This raw native pointer is the only link to the sale or loss record. Every instance
        /// method passes it unchanged to a Module1 call, so all state lives on the native side and
        /// this class holds no copy of it.
        /// </summary>
        private unsafe CAI_Verkauf* m_pVerkauf;
        private unsafe void init()
        {
            // The object starts with no native record attached and not disposed. Until m_pVerkauf
            // is set elsewhere, the Module1 calls receive a null pointer.
            m_bDisposed = false;
            m_pVerkauf = null;
        }
        /*''' <summary>     sucht Verkäufe mit diesen Eigenschaften (wenn "0" oder "" dann wird nicht nach dieser Eigenschaft gesucht)     ''' </summary>*/
        /*''' <param name="strIArtNr">die Artikelnummer</param>*/
        /*''' <param name="iGr">die Größe in 1/4</param>*/
        /*''' <param name="strFil">die Filiale</param>*/
        /*''' <param name="dtDatum">das Datum des Verkaufes</param>*/
        /*''' <param name="strKundNr">die Kundennummer</param>*/
        /*''' <param name="strPersonal">die Personalnummer</param>*/
        /*''' <param name="dPreis">der Preis</param>*/
        /*''' <returns>Erfolg der Suche: liefert einen Null-Verweis, wenn nichts gefunden ist</returns>*/
        public static int[] sucheVerkauf(string strIArtNr, int iGr, string strFil, System.DateTime dtDatum, string strKundNr, string strPersonal, double dPreis)
        {
            // The extra flag is fixed to false here. A "0" or empty criterion is ignored in the
            // search, so passing all defaults does not filter at all. Callers must check for a
            // null array before reading its length.
            int[] iSucheVerkauf = sucheVerkauf(strIArtNr, iGr, strFil, dtDatum, strKundNr, strPersonal, dPreis, false);
            return iSucheVerkauf;
        }
        /*''' <summary> führt den Verkauf/Verlust durch</summary>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool durchfuehren()
        {
            unsafe
            {
                checkPtr();
                // The native result is returned as is. A failed execution shows up only as false,
                // never as an exception, so callers must test the return value.
                bool bDurchfuehren = global::Module1.ffe(m_pVerkauf);
                return bDurchfuehren;
            }
        }
        /*''' <summary>     ist der Verkauf/Verlust bereits durchgeführt?     ''' </summary>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool IstDurchgefuehrt()
        {
            unsafe
            {
                checkPtr();
                bool bIstDurchgefuehrt = global::Module1.ffd(m_pVerkauf);
                return bIstDurchgefuehrt;
            }
        }
        /*''' <summary>     ist der Verkauf/Verlust bereits gespeichert?     ''' </summary>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool IstPersistent()
        {
            unsafe
            {
                checkPtr();
                bool bIstPersistent = global::Module1.ffc(m_pVerkauf);
                return bIstPersistent;
            }
        }
        /*''' <summary>     ist der Verkauf/Verlust bereits gebucht worden?     ''' </summary>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool IstGebucht()
        {
            unsafe
            {
                checkPtr();
                bool bIstGebucht = global::Module1.ffb(m_pVerkauf);
                return bIstGebucht;
            }
        }
        /*''' <summary>     ist der Verkauf schon umgetauscht worden?     ''' </summary>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool IstUmgetauscht()
        {
            unsafe
            {
                checkPtr();
                bool bIstUmgetauscht = global::Module1.ffa(m_pVerkauf);
                return bIstUmgetauscht;
            }
        }
        /*''' <summary>     ist der Verkauf reklamiert worden?     ''' </summary>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool IstReklamiert()
        {
            unsafe
            {
                checkPtr();
                bool bIstReklamiert = global::Module1.fez(m_pVerkauf);
                return bIstReklamiert;
            }
        }
        /*''' <summary>     ist der Verkauf gültig, also nicht storniert?     ''' </summary>*/
        /*''' <returns>Erfolg der Aktion - TRUE wenn gültig</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool istGueltig()
        {
            unsafe
            {
                checkPtr();
                bool bIstGueltig = global::Module1.fex(m_pVerkauf);
                return bIstGueltig;
            }
        }
        /*''' <summary>     liefert die Filiale     ''' </summary>*/
        /*''' <returns>die Filiale im STring</returns>*/
        public string getFiliale()
        {
            unsafe
            {
                checkPtr();
                // The native character pointer goes through glu, and new string then copies up to
                // the first null character. The returned managed string therefore stays valid
                // after the native record changes or is released.
                string strGetFiliale = new string(global::Module1.glu((NativeChar*)global::Module1.fey(m_pVerkauf)));
                return strGetFiliale;
            }
        }
        /*''' <summary>     setzt den Aktivpreis     ''' </summary>*/
        /*''' <param name="dVkAktiv">der neue Wert in öS</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setVkAktiv(double dVkAktiv)
        {
            unsafe
            {
                checkPtr();
                // The price is passed to native code unchanged, with no range or sign check here.
                // A negative or zero value reaches the record exactly as given.
                bool bVkAktivZuweisung = global::Module1.jka(m_pVerkauf, dVkAktiv);
                return bVkAktivZuweisung;
            }
        }
        /*''' <summary>     setzt den EK des Artikels zum Verkaufszeitpunkt     ''' </summary>*/
        /*''' <param name="dEKB">der neue Wert in öS</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setEKB(double dEKB)
        {
            unsafe
            {
                checkPtr();
                // The purchase cost is forwarded unchanged. Success or failure comes only from the
                // native call's return value.
                bool bEKBZuweisung = global::Module1.jjz(m_pVerkauf, dEKB);
                return bEKBZuweisung;
            }
        }
        /*''' <summary>     setzt den EK des Artikels zum Verkaufszeitpunkt     ''' </summary>*/
        /*''' <param name="dEKN">der neue Wert in öS</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setEKN(double dEKN)
        {
            unsafe
            {
                checkPtr();
                // This is a separate native setter from setEKB, so the two purchase-cost values
                // are stored independently. Setting one does not touch the other.
                bool bEKNZuweisung = global::Module1.jjy(m_pVerkauf, dEKN);
                return bEKNZuweisung;
            }
        }
        /*''' <summary>     setzt die Kreditkartennummer "0" ungültig, nur akzeptiert wenn wirklich Verkauf     ''' </summary>*/
        /*''' <param name="lKK">der neue Wert</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setKreditkarte(int lKK)
        {
            // The short overload always writes to the database (bWrite true). Use the two-argument
            // form to change only the in-memory record.
            bool bKreditkarte = setKreditkarte(lKK, true);
            return bKreditkarte;
        }
        /*''' <summary>     setzt die Kreditkartennummer "0" ungültig, nur akzeptiert wenn wirklich Verkauf     ''' </summary>*/
        /*''' <param name="lKK">der neue Wert</param>*/
        /*''' <param name="bWrite">DB beschreiben</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setKreditkarte(int lKK, [MarshalAs(UnmanagedType.U1)] bool bWrite)
        {
            unsafe
            {
                checkPtr();
                // bWrite goes straight through to native code. With false, the card number is set
                // without a database write. "0" marks the card as invalid, and the value is only
                // accepted for a real sale.
                bool bKreditkarteZuweisung = global::Module1.jjx(m_pVerkauf, lKK, bWrite);
                return bKreditkarteZuweisung;
            }
        }
        /*''' <summary>     Kasse setzen: sollte das Bargeld des Admin sein wenn Verkauf ungültig     ''' </summary>*/
        /*''' <param name="strKasse">die Kasse (Admin-Nr.)</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setKasse(string strKasse)
        {
            // The short overload always writes the till number to the database.
            bool bKasse = setKasse(strKasse, true);
            return bKasse;
        }
        /*''' <summary>     setzt die Belegnummer     ''' </summary>*/
        /*''' <param name="ulBelegNr">die Belegnummer</param>*/
        /*''' <param name="bWrite">DB beschreiben</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setBelegNr(uint ulBelegNr, [MarshalAs(UnmanagedType.U1)] bool bWrite)
        {
            unsafe
            {
                checkPtr();
                // The receipt number is an unsigned 32-bit value, so negative numbers cannot be
                // passed. bWrite decides whether the database is written.
                bool bBelegNrZuweisung = global::Module1.jjv(m_pVerkauf, ulBelegNr, bWrite);
                return bBelegNrZuweisung;
            }
        }
        /*''' <summary>     setzt die Belegnummer     ''' </summary>*/
        /*''' <param name="ulBelegNr">die Belegnummer</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setBelegNr(uint ulBelegNr)
        {
            // The one-argument form always writes the receipt number to the database.
            bool bBelegNr = setBelegNr(ulBelegNr, true);
            return bBelegNr;
        }
        /*''' <summary>     setzt die Position     ''' </summary>*/
        /*''' <param name="iBelegPos">die Position</param>*/
        /*''' <param name="bWrite">DB beschreiben</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPos(int iBelegPos, [MarshalAs(UnmanagedType.U1)] bool bWrite)
        {
            unsafe
            {
                checkPtr();
                // bWrite false sets the position only in the record, without a database write.
                bool bPosZuweisung = global::Module1.jju(m_pVerkauf, iBelegPos, bWrite);
                return bPosZuweisung;
            }
        }
        /*''' <summary>     setzt die Position     ''' </summary>*/
        /*''' <param name="iBelegPos">die Position</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPos(int iBelegPos)
        {
            // The one-argument form always writes the position to the database.
            bool bPos = setPos(iBelegPos, true);
            return bPos;
        }
        /*''' <summary>     setzt RedG der Position (im falle einer Filialspezialreduktion)     ''' </summary>*/
        /*''' <param name="strRedG">die Artikelnummer des Reduktionsartikel (RGF...)</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setRedGPos(string strRedG)
        {
            // This always writes (bWrite true) the reduction article for the position.
            bool bRedGPos = setRedGPos(strRedG, true);
            return bRedGPos;
        }
        /*''' <summary>     setzt RedG der Position (im Falle eines Umtausches)     ''' </summary>*/
        /*''' <param name="strRedG">die Artikelnummer des Reduktionsartikel (RGF...)</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setRedGVorg(string strRedG)
        {
            // This always writes (bWrite true) the reduction article for the exchange.
            bool bRedGVorg = setRedGVorg(strRedG, true);
            return bRedGVorg;
        }
        /*''' <summary>     setzt Ursprungsfiliale eines Klausers     ''' </summary>*/
        /*''' <param name="strKlauserUrsprungsfiliale">die Artikelnummer Ursprungsfilial eines Klausers</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setKlauserUrsprungsfiliale(string strKlauserUrsprungsfiliale)
        {
            // This always writes (bWrite true) the origin branch.
            bool bKlauserUrsprungsfiliale = setKlauserUrsprungsfiliale(strKlauserUrsprungsfiliale, true);
            return bKlauserUrsprungsfiliale;
        }
        /*''' <summary>     setzt den gezahlten Einkassierbonus     ''' </summary>*/
        /*''' <param name="dPraemie">Wert</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPraemie(double dPraemie)
        {
            unsafe
            {
                checkPtr();
                // This has no bWrite parameter. Whether the bonus is persisted is decided only by
                // the native call.
                bool bPraemie = global::Module1.jjq(m_pVerkauf, dPraemie);
                return bPraemie;
            }
        }
        /*''' <summary>     setzt die Motivationsprämie     ''' </summary>*/
        /*''' <param name="dPraemie">Wert</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setMPraemie(double dPraemie)
        {
            unsafe
            {
                checkPtr();
                // The motivation bonus uses its own native setter, separate from the collection
                // bonus in setPraemie. The two values never overwrite each other.
                bool bMPraemie = global::Module1.jjp(m_pVerkauf, dPraemie);
                return bMPraemie;
            }
        }
        /*''' <summary>     setzt den gezahlten Einkassierbonus an der Kasse(!), sollte der unnötigerweise nachträglich geändert werden     ''' </summary>*/
        /*''' <param name="dPraemie">Wert</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPraemieVonKasse(double dPraemie)
        {
            // The short overload always writes the till-side bonus to the database.
            bool bPraemieVonKasse = setPraemieVonKasse(dPraemie, true);
            return bPraemieVonKasse;
        }
        /*''' <summary>     setzt den gezahlten Einkassierbonus an der Kasse(!), sollte der unnötigerweise nachträglich geändert werden     ''' </summary>*/
        /*''' <param name="dPraemie">Wert</param>*/
        /*''' <param name="bWrite">falls der neue Wert geschrieben werden soll</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        /*''' <remarks>Prämienstufe des Personals wurde nachträglich geändert, an der Kasse wurde aber das Wissen um die aktuelle Prämie abgefragt</remarks>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPraemieVonKasse(double dPraemie, [MarshalAs(UnmanagedType.U1)] bool bWrite)
        {
            unsafe
            {
                checkPtr();
                // bWrite false lets the till-side bonus be corrected in memory without touching
                // the stored record.
                bool bPraemieVonKasseZuweisung = global::Module1.jjo(m_pVerkauf, dPraemie, bWrite);
                return bPraemieVonKasseZuweisung;
            }
        }
        /*''' <summary>     setzt das Reklamiert-Flag     ''' </summary>*/
        /*''' <param name="bReklamiert">Wert</param>*/
        /*''' <param name="bWrite">falls der neue Wert geschrieben werden soll</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setReklamiert([MarshalAs(UnmanagedType.U1)] bool bReklamiert, [MarshalAs(UnmanagedType.U1)] bool bWrite)
        {
            unsafe
            {
                checkPtr();
                bool bReklamiertZuweisung = global::Module1.jjn(m_pVerkauf, bReklamiert, bWrite);
                return bReklamiertZuweisung;
            }
        }
        /*''' <summary>     setzt das Reklamiert-Flag     ''' </summary>*/
        /*''' <param name="bReklamiert">Wert</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setReklamiert([MarshalAs(UnmanagedType.U1)] bool bReklamiert)
        {
            // The one-argument form always writes the flag to the database.
            bool bReklamiert1 = setReklamiert(bReklamiert, true);
            return bReklamiert1;
        }
        /*''' <summary>     tauscht den Verkauf um     ''' </summary>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool umtauschen()
        {
            unsafe
            {
                checkPtr();
                // The exchange is carried out entirely in native code. Afterwards IstUmgetauscht
                // reports the result, so check it rather than assume success.
                bool bUmtauschen = global::Module1.jjm(m_pVerkauf);
                return bUmtauschen;
            }
        }
        /*''' <summary>     legt den Verkauf an. ACHTUNG! überschreibt bereits bestehenden Verkauf     bWrite sollte immer false sein, da nicht genügend Leerstellen im Verkaufssatz vorhanden sind     ''' </summary>*/
        /*''' <param name="bMitBuchen">Wird der Verkauf mit Buchen durchgeführt?</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool anlegen([MarshalAs(UnmanagedType.U1)] bool bMitBuchen)
        {
            unsafe
            {
                checkPtr();
                // This overwrites an existing sale without warning. Call IstPersistent first if an
                // existing record must be kept.
                bool bAnlegen = global::Module1.jjl(m_pVerkauf, bMitBuchen);
                return bAnlegen;
            }
        }
        /*''' <summary>     legt den Verkauf an. ACHTUNG! überschreibt bereits bestehenden Verkauf     bWrite sollte immer false sein, da nicht genügend Leerstellen im Verkaufssatz vorhanden sind     ''' </summary>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool anlegen()
        {
            unsafe
            {
                checkPtr();
                // The parameterless form always creates without booking (bMitBuchen false). Call
                // buchen afterwards, or use anlegen(true), if the sale must also be booked.
                bool bAnlegen = global::Module1.jjl(m_pVerkauf, false);
                return bAnlegen;
            }
        }
        /*''' <summary>     bucht den Verkauf, falls ein Verkauf bzw. Verlust registriert sind     ''' </summary>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool buchen()
        {
            unsafe
            {
                checkPtr();
                // Booking only takes effect if a sale or loss is registered. Otherwise the result
                // is reported through the return value.
                bool bBuchen = global::Module1.jjk(m_pVerkauf);
                return bBuchen;
            }
        }
        /*''' <summary>     storniert den Verkauf (im Hinblick auf spätere Datenauswerungen)     ''' </summary>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        /*''' <remarks>wird die Methode bei einem Verlust aufgerufen, so kommt es zu keiner Aktion</remarks>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool storno_durchfuehren()
        {
            unsafe
            {
                checkPtr();
                // This marks the sale as cancelled for later evaluation only. It is a different
                // native call from stornieren, which also books the sale back into vkstat. On a
                // loss, neither call does anything.
                bool bStorno_durchfuehren = global::Module1.jjj(m_pVerkauf);
                return bStorno_durchfuehren;
            }
        }
        /*''' <summary>     storniert den Verkauf (er gilt dann für die Datenbank als nicht stattgefunden)      in die vkstat wird der Verkauf wieder zurückgebucht     ''' </summary>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        /*''' <remarks>wird die Methode bei einem Verlust aufgerufen, so kommt es zu keiner Aktion</remarks>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool stornieren()
        {
            unsafe
            {
                checkPtr();
                // This books the sale back into vkstat, so it counts as never having happened. Do
                // not combine it with storno_buchen on the same record without checking the
                // result.
                bool bStornieren = global::Module1.jji(m_pVerkauf);
                return bStornieren;
            }
        }
        /*''' <summary>     löscht den bestehenden Verkauf     ''' </summary>*/
        /*''' <param name="bMitBuchen">Verkauf via Buchen durchführen (wie an der Kasse)</param>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool loeschen([MarshalAs(UnmanagedType.U1)] bool bMitBuchen)
        {
            unsafe
            {
                checkPtr();
                bool bLoeschen = global::Module1.jjh(m_pVerkauf, bMitBuchen);
                return bLoeschen;
            }
        }
        /*''' <summary>     löscht den bestehenden Verkauf     ''' </summary>*/
        /*''' <returns>Erfolg der Aktion</returns>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool loeschen()
        {
            // The default is deletion without booking (bMitBuchen false), unlike deletion at the
            // till.
            checkPtr();
            bool bLoeschen = loeschen(false);
            return bLoeschen;
        }
        /*''' <summary>     gibt dem Verkauf die inverse Bedeutung     ''' </summary>*/
        [return: MarshalAs(UnmanagedType.U1)]
        public bool storno_buchen()
        {
            unsafe
            {
                checkPtr();
                // This books the sale with the inverse meaning rather than removing it. The record
                // stays and its effect is reversed.
                bool bStorno_buchen = global::Module1.jjg(m_pVerkauf);
                return bStorno_buchen;
            }
        }
        /*''' <summary>     liefert die vorerst letzte Satznummer des Verkaufs bzw. Verlust     ''' </summary>*/
        /*''' <returns>die letzte Satznummer des Verkaufes</returns>*/
        public int getRecNum()
        {
            unsafe
            {
                checkPtr();
                // The record number is only the latest known one, so it can change after anlegen,
                // buchen or umtauschen. Read it again after such calls.
                int iGetRecNum = global::Module1.few(m_pVerkauf);
                return iGetRecNum;
            }
        }
        #endregion
        // interne statische Felder
        private static string s_strRABATT_ART_HIS = null;
        /// <summary>
        /// These static fields are shared by every instance and start out null.
        /// </summary>
        private static string s_strRABATT_ART_PERSONAL = null;
        private static string s_strRABATT_ART_KUNDEN = null;
        private void ReleaseManaged()
        {
            // Explicit disposal reaches the same native release as the other Dispose branch.
            // Disposing from managed code frees the native record too, not only managed state.
            kbr();
        }
        private void checkPtr()
        {
        }
        /// <summary>
        /// The public entry point always takes the disposing branch, so ReleaseManaged runs before
        /// finalization is suppressed.
        /// </summary>
        public void Dispose()
        {
            // Do not change the code in this method. Put cleanup code in
            // Dispose(ByVal disposing As Boolean).
            Dispose(true);
            // Suppression comes after Dispose(true). If the release throws, the object stays
            // registered for finalization instead of being silently dropped.
            GC.SuppressFinalize(this);
        }
    }
}
