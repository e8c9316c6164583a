using System;
using TaldeVik;
using System.Windows.Forms;
using System.Threading;
using System.Data.OleDb;
using System.Xml.Serialization;
using System.Xml.XPath; 
using System.IO;
using System.Runtime.InteropServices;
using HisUsr;

namespace MiroRo.DrareFen
{
    public partial class AI_VersandBestellung : MDL_WrapperBase
    {
        #region Externe Funktionen / Aufrufe von C++
        /**
         * 	Druckt einen Lieferschein.
         *	ACHTUNG:	Setzt die Druckdaten für Serienbriefe!
         *
         *	@param strLiefNr	  - Die Lieferscheinnnummer.
         *  @param strPersonal    - Nummer des Benutzers.
         *  @param bSofortdruck   - Soll sofort gedruckt werden (keine Vorschau)?
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public static bool druckeLieferschein(string strLiefNr, string strPersonal, [MarshalAs( UnmanagedType.U1 )] bool bSofortdruck)
        {
            // The extra false selects the default of the full overload. Callers from native code
            // see only this signature.
            return druckeLieferschein(strLiefNr, strPersonal, bSofortdruck, false);
        }

 
        /**
         *	Generiert eine Datei mit Datenfeldern für den UPS- bzw. den DPD-Export.
         *
         *	ACHTUNG:	Setzt KEINE Druckdaten für Serienbriefe!
         *
         *  @param strRechNr  - RechnungsNr
         *	@return Meldung	  - Rückgabewert ist immer mit "TRUE" vorbelegt.
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public static bool exportiereRechnungZuPaketDienst(string strRechNr) 
        {
            // The second argument is fixed at 1 for every caller of this overload.
            return exportiereRechnungZuPaketDienst(strRechNr, 1);
        }	
       

        /**
         *	Export einer Bestellung zum Paketdienst; nicht mehr verfügbar.
         *
         *	@return Meldung	      - Immer "FALSE".
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        private static unsafe bool exportiereBestellungZuPaketDienst(CDateiObject* VSK_BEST, CAI_Kunde* pKunde, double dRechSum, double dGewicht)
        {
            // This always returns false.
            return false;
        }	


        /**
         *	Generiert eine Datei mit Datenfeldern für den UPS-Export.
         *
         *	ACHTUNG:	Setzt KEINE Druckdaten für Serienbriefe!
         *
         *	@param strRechNr	   - Die Bestell- o. Rechnungsnummer (siehe bAusRechnung).
         *	@param bAusRechnung	 - Der Parameter strRechNr enthält die Rechnungsnummer (statt der Bestellnummer).
         *	@return Meldung	   - Rückgabewert ist immer mit "TRUE" vorbelegt.
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public static bool pollUPS(string strRechNr, [MarshalAs( UnmanagedType.U1 )] bool bAusRechnung) 
        {
            // The carrier codes used by pollDHL_DPD_UPS are 0 for DHL, 1 for DPD, 2 for UPS and 4
            // for DHLGKP. Keep them consistent across the pollX wrappers.
            return pollDHL_DPD_UPS(strRechNr, bAusRechnung, 2);
        }	

        /**
         *	Generiert eine Datei mit Datenfeldern für den UPS-Export.
         *
         *	ACHTUNG:	Setzt KEINE Druckdaten für Serienbriefe!
         *
         *	@param strRechNr	 - Die Rechnungsnummer.
         *	@return Meldung	 - Rückgabewert ist immer mit "TRUE" vorbelegt.
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public static bool pollUPS(string strRechNr) 
        {
            // The one-argument overloads always treat the number as an invoice number
            // (bAusRechnung = true).
            return pollUPS(strRechNr, true);
        }	

        /**
         *	Generiert eine Datei mit Datenfeldern für den DPD-Export.
         *
         *	ACHTUNG:	Setzt KEINE Druckdaten für Serienbriefe!
         *
         *	@param strRechNr	 - Die Bestell- o. Rechnungsnummer (siehe bAusRechnung).
         *	@param bAusRechnung	 - Der Parameter strRechNr enthält die Rechnungsnummer (statt der Bestellnummer).
         *	@return Meldung	 - Rückgabewert ist immer mit "TRUE" vorbelegt.
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public static bool pollDPD(string strRechNr, [MarshalAs( UnmanagedType.U1 )] bool bAusRechnung) 
        {
            return pollDHL_DPD_UPS(strRechNr, bAusRechnung, 1);
        }	

        /**
         *	Generiert eine Datei mit Datenfeldern für den DPD-Export.
         *
         *	ACHTUNG:	Setzt KEINE Druckdaten für Serienbriefe!
         *
         *	@param strRechNr	 - Die Rechnungsnummer.
         *	@return Meldung	 - Rückgabewert ist immer mit "TRUE" vorbelegt.
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public static bool pollDPD(string strRechNr) 
        {
            return pollDPD(strRechNr, true);
        }	
 

        /**
         *	Generiert eine Datei mit Datenfeldern für den DHL-Export.
         *
         *	ACHTUNG:	Setzt KEINE Druckdaten für Serienbriefe!
         *
         *	@param strRechNr	 - Die Bestell- o. Rechnungsnummer (siehe bAusRechnung).
         *	@param bAusRechnung	 - Der Parameter strRechNr enthält die Rechnungsnummer (statt der Bestellnummer).
         *	@return Meldung	 - Rückgabewert ist immer mit "TRUE" vorbelegt.
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public static bool pollDHL(string strRechNr, [MarshalAs( UnmanagedType.U1 )] bool bAusRechnung) 
        {
            return pollDHL_DPD_UPS(strRechNr, bAusRechnung, 0);
        }	

        /**
         *	Generiert eine Datei mit Datenfeldern für den DHL-Export.
         *
         *	ACHTUNG:	Setzt KEINE Druckdaten für Serienbriefe!
         *
         *	@param strRechNr	 - Die Rechnungsnummer.
         *	@return Meldung	 - Rückgabewert ist immer mit "TRUE" vorbelegt.
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public static bool pollDHL(string strRechNr) 
        {
            return pollDHL(strRechNr, true);
        }	

         /**
         *	Generiert eine Datei mit Datenfeldern für den DHL-Export gemäss neuer Versandschnittstelle (2017).
         *
         *	ACHTUNG:	Setzt KEINE Druckdaten für Serienbriefe!
         *
         *	@param strRechNr	 - Die Rechnungsnummer (siehe bAusRechnung).
         *	@param bAusRechnung	 - Der Parameter strRechNr enthält die Rechnungsnummer (statt der Bestellnummer).
         *	@return Meldung	 - Rückgabewert ist immer mit "TRUE" vorbelegt.
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public static bool pollDHLGKP(string strRechNr, [MarshalAs( UnmanagedType.U1 )] bool bAusRechnung) 
        {
            // This uses code 4 rather than 0, so the DHL export and the DHLGKP export go through
            // different branches of pollDHL_DPD_UPS.
            return pollDHL_DPD_UPS(strRechNr, bAusRechnung, 4);
        }

        /**
         *	Generiert eine Datei mit Datenfeldern für den DHL-Export gemäss neuer Versandschnittstelle (2017).
         *
         *	ACHTUNG:	Setzt KEINE Druckdaten für Serienbriefe!
         *
         *	@param strRechNr	 - Die Rechnungsnummer
         *	@return Meldung	     - Rückgabewert ist immer mit "TRUE" vorbelegt.
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public static bool pollDHLGKP(string strRechNr) 
        {
            return pollDHLGKP(strRechNr, true);
        }

        /**
         * 	Druckt eine Gutschrift.
         *	ACHTUNG:	Setzt die Druckdaten für Serienbriefe!
         *
         *	@param iTyp           - GUTS_PARTNER, GUTS_SHOP, Gutschrift
         *  @param strBestNr      - Die Bestellnummer
         *  @param strLfdNr	      - Die Lfdnr der Gutschrift
         *  @param strPersonal    - Nummer des Benutzers.
         *  @param bSofortdruck   - Soll sofort gedruckt werden (keine Vorschau)?
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public static bool druckeGutschrift(int iTyp, string strBestNr, string strLfdNr, string strPersonal, [MarshalAs( UnmanagedType.U1 )] bool bSofortdruck)
        {
            // This works like druckeLieferschein: the trailing false is the default of the full
            // overload.
            return druckeGutschrift(iTyp, strBestNr, strLfdNr, strPersonal, bSofortdruck, false);
        }


        /**
         * 	Druckt mehrere Gutschrift.
         *	ACHTUNG:	Setzt die Druckdaten für Serienbriefe!
         *
         *	@param iTyp           - GUTS_PARTNER, GUTS_SHOP, Gutschrift
         *  @param vStrGutsNr	  - Die Gutschrift-Nummern
         *  @param bSofortdruck   - Soll sofort gedruckt werden (keine Vorschau)?
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public static bool druckeGutschriften(int iTyp, string[] vStrGutsNr, [MarshalAs( UnmanagedType.U1 )] bool bSofortdruck) 
        {
            // A null filter means the credit notes are printed without a document filter.
            return druckeGutschriften(iTyp, vStrGutsNr, bSofortdruck, (SVersandDokuFilter)null);
        }
     
    
        /**
         * 	Prüft das Objekt auf Gültigkeit.
         *  MDL-Tabelle: VSK_AKTUELL bzw. VSK_ALT
         *
         *	@param bRefresh	    - Soll das Objekt aktualisiert werden?
         *	@return istGueltig	- Ist das Objekt gültig?
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public virtual bool istGueltig([MarshalAs( UnmanagedType.U1 )] bool bRefresh) 
        {
            // Validity means persistence. bRefresh is passed straight through.
            return IstPersistent(bRefresh);
        }	

        /**
         * 	Prüft das Objekt auf Gültigkeit.
         *  MDL-Tabelle: VSK_AKTUELL bzw. VSK_ALT
         *
         *	@return istGueltig	- Ist das Objekt gültig?
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public virtual bool istGueltig()
        {
            return istGueltig(false);
        }	


        /**
         * @see #istGueltig()
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public virtual bool IstPersistent()
        {
            return IstPersistent(false);
        }


        /**
         * 	Gibt die letzte, im System verwendete, Lieferscheinnummer zurück.
         *  MDL-Tabelle: VSK_LIEF_DATEI
         *
         *	@return iLastLiefNr	- die letzte, im System verwendete, Lieferscheinnummer.
         *
         */
        public static int getLastLiefNr() 
        {
            return global::Module1.jqo();
        }


        /**
         * @see #getLastLiefNr()
         */
        public static void setLastLiefNr(int iLastNr)
        {
             global::Module1.jqn(iLastNr);
        }



        /**
         * 	Setzt einen faktischen Lock auf den Versand-Datensatz.
         *
         *	@return sperre - Wurde der Datensatz im System gesperrt?
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public bool sperre()
        {
            String strBestNr;

            // Only persistent orders with an order number can be locked, because the lock file
            // name is built from that number.
            if (!IstPersistent())
                return false;

            // A lock this instance already holds counts as success, so sperre can be called more
            // than once. Each call leaves only one file handle.
            if (m_fs != null)
                return true;

            strBestNr = getBestNr();
            // Without an order number the lock file name would be the same for every order, so
            // locking is refused.
            if ((strBestNr == null) || (strBestNr == String.Empty))
                return false;

            try
            {
                // The open stream itself is the lock. Write access plus FileShare.Read makes any
                // other open that asks for write access fail with an IOException, while readers
                // can still see who holds it. The lock is held until m_fs is closed, so m_fs must
                // stay open for as long as the order is being edited.
                m_fs = new FileStream(TaldeVik.DBCode.GetUSER() + "VERSAND" + strBestNr + ".LOCK", FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.Read);
            }
            catch (IOException)
            {
                m_fs = null;
                return false;
            }

            // The writer wraps m_fs. It must stay undisposed as long as the lock is meant to last,
            // because closing it also closes the stream.
            m_writer = new BinaryWriter(m_fs);    
            // The holder's client id is written at the start of the file, and werSperrt reads it
            // back as an Int32. A reused file is not truncated, so this write overwrites the old
            // id in place.
            m_writer.Write(USR_HisMandant.Exemplar().GetId());
            // The id is flushed right away so other sessions can read it while the stream stays
            // open.
            m_writer.Flush();      

            return true;
        }

        /**
         * 	Versucht, den aktuellen Datensatz zu sperren, und meldet ggf. eine bestehende Sperre.
         *
         *	@param parent     - Name des Eltern-Dialoges.
         *  @param bNoMessage - Soll keine Messagebox ausgegeben werden?
         *  @return gesperrt  - Wurde der Datensatz gesperrt?
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public bool checkSperre(IWin32Window parent, [MarshalAs( UnmanagedType.U1 )] bool bNoMessage)
        {
            int iUser;
            String strMsg = null;
            USR_User usr = null;

            if (IstPersistent())
            {
                // The lock is always tried first. werSperrt is asked only after sperre fails, and
                // only to build the message.
                if (sperre())  
                    return true;

                if (!bNoMessage) 
                {
                    iUser = werSperrt();

                    // -1 means locked by a holder that could not be identified. 0 means the lock
                    // was released between the two calls, so no message is shown and the method
                    // still returns false.
                    if (iUser < 0)
                    {
                        if (parent != null)
                            MessageBox.Show(parent, TaldeVik.DBCode.DBGetText(26,4, 1), "", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                        else
                            MessageBox.Show(TaldeVik.DBCode.DBGetText(26,4, 1), "", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    }
                    else if (iUser > 0)
                    {
                        strMsg = null;
                        // A lock held under the caller's own id, for example from a second dialog,
                        // gets its own message text.
                        if (iUser == USR_HisMandant.Exemplar().GetId())
                            strMsg = TaldeVik.DBCode.DBGetText(26,4, 2, getBestNr());
                        else
                        {
                            usr = new USR_User();
                            usr.Init(iUser);
                            strMsg = TaldeVik.DBCode.DBGetText(26,4, 3, getBestNr(), usr.GetName().Trim());
                        }
                        if (parent != null)
                            MessageBox.Show(parent, strMsg, "", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        else
                            MessageBox.Show(strMsg, "", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                }
            }
            // The result is true only when sperre succeeded. A non-persistent record also gives
            // false and shows no message.
            return false;
        }


        /**
         * 	Versucht, den aktuellen Datensatz zu sperren, und meldet ggf. eine bestehende Sperre.
         *
         *	@param parent     - Name des Eltern-Dialoges.
         *  @return gesperrt  - Wurde der Datensatz gesperrt?
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public bool checkSperre(IWin32Window parent)
        {
            return  checkSperre(parent, false);
        }


        /**
         * 	Versucht, den aktuellen Datensatz zu sperren, und meldet ggf. eine bestehende Sperre.
         *
         *  @return gesperrt  - Wurde der Datensatz gesperrt?
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public bool checkSperre()
        {
            return  checkSperre(null);
        }


        /**
         * 	Hebt eine existierende Sperre auf.
         *
         */
        public void entsperre()
        {
            // Locks are released only for persistent records, the same condition sperre requires.
            if(IstPersistent()) 
                delSperren();
        }


        /**
         * 	Prüft im System, wer den Sperrdatensatz aktuell gesperrt hat.
         *
         *	@return user 	- 0 = Der Datensatz ist nicht gesperrt
         *					  -1= Gesperrt, aber HOST nicht abrufbar
         *					   UserId= Gesperrt und Owner gefunden
         */
        public int werSperrt()
        {
            int             i;
            FileStream		fs;
            BinaryReader    reader;
            String          strBestNr = null;


            if (!IstPersistent())
                return 0;

            strBestNr = getBestNr();
            // An order with no number cannot have a lock file of its own and is reported as not
            // locked.
            if ((strBestNr == null) || (strBestNr == String.Empty))
                return 0;

            //Test, ob irgendeine Bearbeitung noch am Gang ist
            fs = null;
            // The first probe asks for write access. It succeeds only when nobody holds the file
            // open for writing. A leftover file that no one holds therefore counts as unlocked
            // (0), and so does a file that does not exist.
            try 
            {
                fs = new FileStream(TaldeVik.DBCode.GetUSER() + "VERSAND" + strBestNr + ".LOCK", FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite);
                fs.Close();
                return 0;
            }		
            catch (FileNotFoundException)
            {
                return 0;
            }
            catch (IOException)
            {	
            }

            //Test, ob die Sperre von jmd. anderen im System eingerichtet wurde
            fs = null;
            // The second probe asks only for read access and shares ReadWrite. That combination
            // fits the holder's FileShare.Read and open write handle, so the holder's id can be
            // read. If even this fails, the holder cannot be identified and the result is -1.
            try 
            {
                fs = new FileStream(TaldeVik.DBCode.GetUSER() + "VERSAND" + strBestNr + ".LOCK", FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
            }		
            catch (FileNotFoundException)
            {
                return 0;
            }
            catch (IOException)
            {	
                if (fs != null)
                    fs.Close();
                return -1;
            }

            reader = null;
            try 
            {
                reader = new BinaryReader(fs);
                // An empty or short file, for example one created but not yet written by the
                // holder, makes ReadInt32 throw. That case is reported as 0, which means not
                // locked.
                i = reader.ReadInt32();
                reader.Close();	
                fs.Close();
            }
            catch (Exception)
            {
                if (reader != null)
                    reader.Close();			
                if (fs != null)
                    fs.Close();         
                i = 0;
                return i;
            }
 
            // This also returns the caller's own id when this client holds the lock. checkSperre
            // uses that to show a separate message.
            return i;
        }


        /**
         * 	Prüft im System, ob der Datensatz einen Sperrstatus hat.
         *
         *	@param strNr	- Bestell- oder Lieferscheinnummer
         *	@return			- Existiert ein Sperrstatus (exkl. eigener Sperrung)?
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public static bool istGesperrt(string strNr)
        {
            FileStream fs;

            // Without a number no lock file name can be built, so the order is reported as not
            // locked.
            if ((strNr == null) || (strNr == String.Empty))
                return false;
        
            fs = null;
            try 
            {
                // This uses the same probe as the first step of werSperrt. Any holder with write
                // access, including this process, makes the order count as locked. A missing file
                // or a file nobody holds gives false.
                fs = new FileStream(TaldeVik.DBCode.GetUSER() + "VERSAND" + strNr + ".LOCK", FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite);
                fs.Close();
                return false;
            }		
            catch (FileNotFoundException)
            {
                return false;
            }
            catch (IOException)
            {	
            }
            return true;
        }


       

        /**
         *	Generiert eine Datei mit Datenfeldern für das Exportieren der Rechnungsdaten
         *  in das FIBU-System.
         *
         *	@param dtVon			- Datumsbereich VON
         *	@param dtBis			- Datumsbereich BIS
         *	@param bNurNeue			- Nur noch nicht exportierte Daten?
         *	@param bNurGutschFuerExpRech- Nur Gutschriften für zu exportierende
         *									Rechnungen des Zeitraums holen?
         *	@param strZielDVZ		- Das FIBU-System
         *
         *  @return ok              - Exportdatei erfolgreich erzeugt?
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        public static bool exportiereRechnungsdaten(DateTime dtVon, DateTime dtBis, [MarshalAs( UnmanagedType.U1 )] bool bNurNeue, [MarshalAs( UnmanagedType.U1 )] bool bNurGutschFuerExpRech, string strZielDVZ, string strFirma)
        {
            return exportiereRechnungsdaten(dtVon, dtBis, bNurNeue, bNurGutschFuerExpRech, strZielDVZ, strFirma, null);
        }

        /// <summary>
        /// This overload takes a list of shops instead of a company name. It passes String.Empty as
        /// the company, while the other overload passes null as the shop list.
        /// </summary>
        [return: MarshalAs( UnmanagedType.U1 )]
        public static bool exportiereRechnungsdaten(DateTime dtVon, DateTime dtBis, [MarshalAs( UnmanagedType.U1 )] bool bNurNeue, [MarshalAs( UnmanagedType.U1 )] bool bNurGutschFuerExpRech, string strZielDVZ, string[] vStrShops)
        {
            return exportiereRechnungsdaten(dtVon, dtBis, bNurNeue, bNurGutschFuerExpRech, strZielDVZ, String.Empty, vStrShops);
        }

        /**
         *	Generiert eine Datei mit Datenfeldern für das Exportieren der Anzahlungen
         *  als Gutschriften in das FIBU-System.
         *
         *	@param fs		    - Export Stream
         *	@param VSK_RECH		- Rech-MDL
         *	@param VSK_BEST		- VSK_Beste-MDL
         *	@param strRechNr	- Rechnungsnr
         *	@param strBestNr	- Bestellnummer
         *
         *  @return ok          - Exportdatei erfolgreich erzeugt?
         *
         */
        [return: MarshalAs( UnmanagedType.U1 )]
        private static bool schreibeAnzahlungAlsGutschrift(StreamWriter fs, TaldeVik.DBDatei VSK_RECH, TaldeVik.DBDatei VSK_BEST, String strRechNr, String strBestNr)
        {
            bool ok = true;
            AI_VersandBestellung best = null;

            // When IstSelmeBex is false there is nothing to write, and that counts as success. The
            // invoice export is not aborted.
            if (!IstSelmeBex)
                return true;

            ok = true;
            best = null;
            try 
            {
                best = new AI_VersandBestellung(strBestNr);
                if (best.IstPersistent()) 
                {
                    double dAnzahlung = best.getAnzahlung(strRechNr);
                    // Only a positive down payment is written. Zero or negative amounts leave the
                    // stream unchanged and return true.
                    if (dAnzahlung > 0.0)
                        ok = schreibeRechnung(fs, VSK_RECH, 4, false, VSK_BEST, strRechNr, dAnzahlung, dAnzahlung, false, 0.0);
                }	
            }
            catch (Exception) 
            {
                ok = false;
            }
            finally
            {
                // The order object is disposed even when reading or writing throws.
                if (best != null)
                    best.Dispose();
            }

            return ok;
        }

        /**
         *	Legt eine neue Bestellung an.
         *
         *	@param lPersonal	- Nummer des Benutzers
         *	@param Kunde		- Der Kunde
         *	@param bankv		- Bankverbindung
         *	@param lIShopId		- Shop-Id
         *	@param BestKopf		- Bestellkopf
         *	@param vPos			- Bestellpositionen
         *
         */
        public static long insert(int lPersonal, MiroRo.Kunden.AI_Kunde Kunde, MiroRo.Kunden.AI_Kunde.STRUCT_BV bankv, int lIShopId, STRUC_DOKUMENT BestKopf, STRUC_DOKUMENT_POS[] vPos)
        {
            // A null last argument means the order is created without the optional string of the
            // full overload.
            return insert(lPersonal, Kunde, bankv, lIShopId, BestKopf, vPos, (string)null);
        }

        #endregion

    }
}
