using System;
using System.Collections;
using System.Collections.Generic;

using System.Windows.Forms;
using System.IO;

using TaldeVik;
using HisExc;
using HisUsr;
using MiroRo;
using MiroRo.Basisdaten;
using MiroRo.Artikel;
using MiroRo.Filter;
using MiroRo.Merker;
using MiroRo.Misc;

namespace MiroRo.Inventur
{
   /// <summary>
   /// Instances are ordered by trimmed name through CompareTo, which al.Sort in getInvBewertungen
   /// relies on. Each instance owns the DBDatei handles declared below; reset and closeDateien only
   /// close them so they can be reopened, Dispose releases them for good.
   /// </summary>
   public class AI_InvBewertung : AI_Modell, IComparable
   {
      #region Locksystem

      /// <summary>
      /// One lock stream per process, shared by every instance: while it is non-null, sperre
      /// returns true for any persistent instance whatever ID the lock file was created for, and
      /// entsperre on any persistent instance closes and deletes it.
      /// </summary>
      static FileStream s_fs;

      /// <summary>
      /// Writes the locking user's ID as a four-byte Int32 into s_fs; werSperrt reads exactly that
      /// value back. It is closed before s_fs in entsperre.
      /// </summary>
      static BinaryWriter s_writer;

      #endregion


      #region Protected Members

      /// <summary>
      /// Record key. 0 means no record is known; seekIt returns -1 while it is 0 or negative, so
      /// every refresh and every write fails until load or insert has set it.
      /// </summary>
      protected int m_iId;

      /// <summary>
      /// Cached NAME; null means not read yet, so getName goes to the file. Getters hand out
      /// String.Copy results so callers never share the cached instance.
      /// </summary>
      protected string m_strName;

      protected string m_strText;

      /// <summary>
      /// Cached BWRTDATUM. DateTime.MaxValue doubles as not set: empty dates read as
      /// DateTime.MinValue are mapped to MaxValue, and insert writes the date only when it differs
      /// from MaxValue.
      /// </summary>
      protected DateTime m_dtBwrtDatum;

      /// <summary>
      /// Cached STICHTAG with the same MaxValue convention; bewerteBestand passes it to
      /// param.getAbschlagProz for every priced group.
      /// </summary>
      protected DateTime m_dtStichtag;

      /// <summary>
      /// Cached FILTERID; 0 means none, in which case getFilter returns null and bewerteBestand
      /// applies no filter.
      /// </summary>
      protected int m_iFilterId;

      /// <summary>
      /// -1 after reset means unknown; setLastUser rejects negative values. insert writes the
      /// current user from USR_HisMandant, not this field.
      /// </summary>
      protected int m_iLastUser;

      /// <summary>
      /// Key of the WINVBEST rows that bewerteBestand walks; 0 means no stock is attached and
      /// bewerteBestand returns false at once.
      /// </summary>
      protected int     m_iBestId;

      /// <summary>
      /// Key of the WINVPREI rows. When it is 0, hatPreise is false and bewerteBestand takes every
      /// price from the article master.
      /// </summary>
      protected int m_iPreisId;

      /// <summary>
      /// Key for the AI_InvParam that supplies InvBewSchema, RohGewinnAufschlag, InvMischEK and
      /// getAbschlagProz; bewerteBestand requires it to be positive.
      /// </summary>
      protected int     m_iParamId;

      /// <summary>
      /// Tri-state ARTI_EINZL: -1 unknown (forces a read in getArtiEinzl and is skipped by insert),
      /// 0 false, 1 true.
      /// </summary>
      protected int     m_iArtikEinzl;


      /// <summary>
      /// Handle on the valuation table. Its current record is shared state: getters and setters
      /// read or write whatever record seekIt last left it on.
      /// </summary>
      protected DBDatei m_WINVBWRT;
      /// <summary>
      /// Opened lazily by bewerteBestand (stock and price rows) and by seekWINVARTI (per-article
      /// write-downs); closeDateien and Dispose release them.
      /// </summary>
      protected DBDatei m_WINVBEST;
      protected DBDatei m_WINVPREI;
      protected DBDatei m_WINVARTI;

      protected DBDatei m_ARTIKEL;
      protected DBDatei m_ARTDAT;
      protected DBDatei m_FIL_PREI;
      /// <summary>
      /// This and the following handles for VERKAUF, RCKNAHME, BKORRPRT, WV_KOPF and WINVBUCH are
      /// opened lazily by pruefeErstEinsatz to look for earlier movements of an article; they stay
      /// open across articles until closeDateien or Dispose.
      /// </summary>
      protected DBDatei m_ART_EING;
      protected DBDatei m_VERKAUF;
      protected DBDatei m_RCKNAHME;
      protected DBDatei m_BKORRPRT;
      protected DBDatei m_WV_KOPF;
      protected DBDatei m_WV_POS;
      protected DBDatei m_UMLAGER;
      protected DBDatei m_WINVBUCH;

      #endregion


      #region Events, Delegaten

      /// <summary>
      /// Raised before each article in bewerteBestand; a handler that sets m_bAbort makes
      /// bewerteBestand return false immediately, after its finally block has released all
      /// resources.
      /// </summary>
      public event EventHandlerArtikelChanged EventArtikelChanged;

      /// <summary>
      /// Carries the IARTNR of the article about to be valued and the abort flag a handler may set.
      /// </summary>
      public class EventArgsArtikelChanged : EventArgs
      {
         public string m_strIArtNr;
         public bool   m_bAbort;

         public EventArgsArtikelChanged(string strIArtNr)
         {
            m_bAbort   = false;
            // String.Copy throws ArgumentNullException on null, so strIArtNr must not be null.
            m_strIArtNr = String.Copy(strIArtNr);
         }
      }

      /// <summary>
      /// Raised once per article whose summed quantity is positive, after InvDruck has received it;
      /// m_bAbort works as for EventArtikelChanged.
      /// </summary>
      public event EventHandlerArtikelBewertet EventArtikelBewertet;

      public class EventArgsArtikelBewertet : EventArgsArtikelChanged
      {
         public MiroRo.Artikel.AI_Artikel m_Artikel;
         public ArtikelBewertung m_Artikelwerte;
         /// <summary>
         /// Receives the article's final iError: 0 when no price problem was met, otherwise the
         /// code of the last fallback or missing price met while summing its branch rows, since
         /// later assignments overwrite earlier ones.
         /// </summary>
         public int  m_iPreisError;
         /// <summary>
         /// True when the article could not be loaded by IARTNR; its struct then has no ArtikelNr
         /// or WarGrp.
         /// </summary>
         public bool m_bArtikelError;

         /// <summary>
         /// Artikel must be non-null because its IARTNR feeds the base constructor; Artikelwerte is
         /// a struct, so the event carries a copy of the totals.
         /// </summary>
         public EventArgsArtikelBewertet(MiroRo.Artikel.AI_Artikel Artikel, ArtikelBewertung Artikelwerte)
            : base(Artikel.getIArtNr())
         {
            m_Artikel      = Artikel;
            m_Artikelwerte  = Artikelwerte;
            m_iPreisError   = 0;
            m_bArtikelError = false;
         }
      }

      public delegate void EventHandlerArtikelChanged(object sender, EventArgsArtikelChanged e);
      public delegate void EventHandlerArtikelBewertet(object sender, EventArgsArtikelBewertet e);

      #endregion

      #region Strukturen

      /// <summary>
      /// Totals for one article over all counted branch rows. Each price field is a sum of unit
      /// price times counted quantity; fields without BenuWaehr are in m_strWaehrung (main mandant
      /// currency), those with BenuWaehr in m_strBenuWaehrung (user mandant currency). Example: two
      /// branch rows with 3 and 2 pieces at VK 10 and equal currencies give m_iMenge 5 and
      /// m_dVKAktiv 50.
      /// </summary>
      public struct ArtikelBewertung
      {
         public string m_strIArtNr;
         public string m_strArtikelNr;
         public string m_strWarGrp;
         /// <summary>
         /// Sum of iBestSum over all matching price groups and branches; only articles where this
         /// ends above 0 are reported.
         /// </summary>
         public int    m_iMenge;
         public double m_dVKAktiv;
         public double m_dVKAktivBenuWaehr;
         public double m_dVK1;
         public double m_dVK1BenuWaehr;
         public double m_dEKB;
         public double m_dEKN;
         public double m_dEKBBenuWaehr;
         public double m_dEKNBenuWaehr;
         /// <summary>
         /// Written-down values: in scheme 1 the EK values minus the write-down percentage, in
         /// scheme 0 the VK with the markup removed and then written down. Scheme 0 only fills the
         /// N fields, so the B fields stay 0 there.
         /// </summary>
         public double m_dTWB;
         public double m_dTWN;
         public double m_dTWBBenuWaehr;
         public double m_dTWNBenuWaehr;
         /// <summary>
         /// Average write-down percentages computed after all rows as (EK sum - written-down sum) /
         /// EK sum * 100 in user currency; each stays 0 when its EK sum is not positive.
         /// </summary>
         public double m_dTWAN;
         public double m_dTWAB;
         public double m_dEKMB;
         public double m_dEKMN;
         public double m_dEKMBBenuWaehr;
         public double m_dEKMNBenuWaehr;
         public string m_strWaehrung;
         public string m_strBenuWaehrung;
      }

      /// <summary>
      /// One row of WINVARTI: a per-article write-down percentage that bewerteBestand uses instead
      /// of the parameter percentage when called with bMitEinzelbewertung true.
      /// </summary>
      public struct ArtikelEinzelBewertung
      {
         public string m_strIArtNr;
         public double m_dProzAbwert;
      }

      #endregion

      #region Konstruktoren und Destruktoren


      public AI_InvBewertung()
      {
         // reset puts every cache field back to its not-read sentinel and closes any open files.
         reset();
      }


      public AI_InvBewertung(int iID)
         : this()
      {
         // When no record with iID is found, the instance keeps m_iId = iID but is not marked
         // persistent; load's result tells the two cases apart.
         if (this.load(iID))
         {
            m_bIstPersistent = true;
         }
      }


      /// <summary>
      /// Builds an instance from the record the given cursor currently stands on, without seeking
      /// and without keeping the cursor; m_WINVBWRT stays null until seekIt opens it for a getter
      /// that has to reach the file.
      /// </summary>
      protected AI_InvBewertung(DBDatei WINVBWRT)
         : this()
      {
         m_bIstPersistent = true;

         m_iId      = WINVBWRT.GetInt("ID");
         m_strName  = WINVBWRT.GetStr("NAME");
         m_strText  = WINVBWRT.GetStr("TEXT");

         m_dtBwrtDatum = WINVBWRT.GetDatum("BWRTDATUM");
         // Empty dates are normalised to MaxValue so that one sentinel means not set throughout
         // the class.
         if (m_dtBwrtDatum == DateTime.MinValue)
         {
            m_dtBwrtDatum = DateTime.MaxValue;
         }

         m_dtStichtag = WINVBWRT.GetDatum("STICHTAG");
         if (m_dtStichtag == DateTime.MinValue)
         {
            m_dtStichtag = DateTime.MaxValue;
         }

         m_iFilterId = WINVBWRT.GetInt("FILTERID");
         m_iBestId   = WINVBWRT.GetInt("BEST_ID");
         m_iPreisId = WINVBWRT.GetInt("PREIS_ID");
         m_iParamId = WINVBWRT.GetInt("PARAM_ID");
         // Stored as 1 or 0 so that -1 keeps meaning not read.
         m_iArtikEinzl = WINVBWRT.GetBool("ARTI_EINZL")?(1):(0);

         m_iLastUser = WINVBWRT.GetInt("LASTUSER");
      }


      /// <summary>
      /// Reloads every field from the record with ID iID and reports whether that record was found.
      /// </summary>
      public bool load(int iID)
      {
         // A previously loaded or keyed instance is reset first so no cached value from another
         // record survives; reset also closes the open files, which seekIt then reopens.
         if (istPersistent(false) || m_iId > 0)
         {
            reset();
         }
         m_iId = iID;
         // seekIt(true) selects the index and seeks in every case, so the fields come from the
         // requested record and not from wherever the pointer happened to be.
         if (seekIt(true) == DBCode.__r4success)
         {
            m_bIstPersistent = true;
            // ID is read back from the record so m_iId holds the stored value.
            m_iId = m_WINVBWRT.GetInt("ID");
            m_strName = m_WINVBWRT.GetStr("NAME");
            m_strText = m_WINVBWRT.GetStr("TEXT");

            m_dtBwrtDatum = m_WINVBWRT.GetDatum("BWRTDATUM");
            if (m_dtBwrtDatum == DateTime.MinValue)
            {
               m_dtBwrtDatum = DateTime.MaxValue;
            }

            m_dtStichtag = m_WINVBWRT.GetDatum("STICHTAG");
            if (m_dtStichtag == DateTime.MinValue)
            {
               m_dtStichtag = DateTime.MaxValue;
            }

            m_iFilterId   = m_WINVBWRT.GetInt("FILTERID");
            m_iBestId     = m_WINVBWRT.GetInt("BEST_ID");
            m_iPreisId    = m_WINVBWRT.GetInt("PREIS_ID");
            m_iParamId    = m_WINVBWRT.GetInt("PARAM_ID");
            m_iArtikEinzl = m_WINVBWRT.GetBool("ARTI_EINZL") ? (1) : (0);

            m_iLastUser = m_WINVBWRT.GetInt("LASTUSER");
         }
         return m_bIstPersistent;
      }

      /// <summary>
      /// gibt alle von uns gehaltenen Ressourcen frei
      /// gibt zudem alle Ressourcen anderer eingebetteter Objekte frei (falls vorhande)
      /// </summary>
      public void reset()
      {
         // Base-class initialisation runs before the fields are cleared.
         this.init();
         m_iId = 0;
         m_strName = null;
         m_strText = null;
         m_dtBwrtDatum = DateTime.MaxValue;
         m_dtStichtag = DateTime.MaxValue;
         m_iFilterId = 0;
         // Sentinels: -1 for m_iLastUser and m_iArtikEinzl, 0 for the keys, null for strings,
         // MaxValue for dates; insert and the getters test exactly these values.
         m_iLastUser = -1;
         m_iBestId = 0;
         m_iPreisId = 0;
         m_iParamId = 0;
         m_iArtikEinzl = -1;

         // Handles are only closed, not disposed, so the same DBDatei objects are reopened by
         // later seeks.
         this.closeDateien();
      }


      ~AI_InvBewertung()
      {
         // The finalizer passes false, so only the disposed flag is set; the DBDatei handles are
         // not touched from here.
         Dispose(false);
      }


      /// <summary>
      /// Closes and then disposes every handle once; m_bDisposed makes later calls do nothing.
      /// </summary>
      protected override void Dispose(bool disposing)
      {
         if (!this.m_bDisposed)
         {
            if (disposing)
            {
               this.closeDateien();

               if (m_WINVBWRT != null)
               {
                  m_WINVBWRT.Dispose();
               }
               if (m_WINVBEST != null)
               {
                  m_WINVBEST.Dispose();
               }
               if (m_WINVPREI != null)
               {
                  m_WINVPREI.Dispose();
               }
               if (m_WINVARTI != null)
               {
                  m_WINVARTI.Dispose();
               }

               if (m_FIL_PREI != null)
               {
                  m_FIL_PREI.Dispose();
               }
               if (m_ARTIKEL != null)
               {
                  m_ARTIKEL.Dispose();
               }
               if (m_ARTDAT != null)
               {
                  m_ARTDAT.Dispose();
               }
               if (m_FIL_PREI != null)
               {
                  m_FIL_PREI.Dispose();
               }
               if (m_ART_EING != null)
               {
                  m_ART_EING.Dispose();
               }
               if (m_VERKAUF != null)
               {
                  m_VERKAUF.Dispose();
               }
               if (m_RCKNAHME != null)
               {
                  m_RCKNAHME.Dispose();
               }
               if (m_BKORRPRT != null)
               {
                  m_BKORRPRT.Dispose();
               }
               if (m_WV_KOPF != null)
               {
                  m_WV_KOPF.Dispose();
               }
               if (m_WV_POS != null)
               {
                  m_WV_POS.Dispose();
               }
               if (m_UMLAGER != null)
               {
                  m_UMLAGER.Dispose();
               }
               if (m_WINVBUCH != null)
               {
                  m_WINVBUCH.Dispose();
               }
            }
            this.m_bDisposed = true;
         }
      }


      /// <summary>
      /// With bRefresh true the record is reloaded from the file, clearing all caches first; with
      /// false only the base class's istGueltig is asked, without file access.
      /// </summary>
      public override bool istPersistent(bool bRefresh)
      {
         if (bRefresh)
         {
            if (m_iId <= 0)
            {
               return false;
            }
            return load(m_iId);
         }
         else
         {
            return istGueltig();
         }
      }


      /// <summary>
      /// Each handle is closed only if it exists and is open, so this may be called repeatedly and
      /// before anything was opened.
      /// </summary>
      public override void closeDateien()
      {
         if (m_WINVBWRT != null && m_WINVBWRT.isValid())
         {
            m_WINVBWRT.close();
         }
         if (m_WINVBEST != null && m_WINVBEST.isValid())
         {
            m_WINVBEST.close();
         }
         if (m_WINVPREI != null && m_WINVPREI.isValid())
         {
            m_WINVPREI.close();
         }
         if (m_WINVARTI != null && m_WINVARTI.isValid())
         {
            m_WINVARTI.close();
         }

         if (m_FIL_PREI != null && m_FIL_PREI.isValid())
         {
            m_FIL_PREI.close();
         }
         if (m_ARTIKEL != null && m_ARTIKEL.isValid())
         {
            m_ARTIKEL.close();
         }
         if (m_ARTDAT != null && m_ARTDAT.isValid())
         {
            m_ARTDAT.close();
         }
         if (m_FIL_PREI != null && m_FIL_PREI.isValid())
         {
            m_FIL_PREI.close();
         }
         if (m_ART_EING != null && m_ART_EING.isValid())
         {
            m_ART_EING.close();
         }
         if (m_VERKAUF != null && m_VERKAUF.isValid())
         {
            m_VERKAUF.close();
         }
         if (m_RCKNAHME != null && m_RCKNAHME.isValid())
         {
            m_RCKNAHME.close();
         }
         if (m_BKORRPRT != null && m_BKORRPRT.isValid())
         {
            m_BKORRPRT.close();
         }
         if (m_WV_KOPF != null && m_WV_KOPF.isValid())
         {
            m_WV_KOPF.close();
         }
         if (m_WV_POS != null && m_WV_POS.isValid())
         {
            m_WV_POS.close();
         }
         if (m_UMLAGER != null && m_UMLAGER.isValid())
         {
            m_UMLAGER.close();
         }
         if (m_WINVBUCH != null && m_WINVBUCH.isValid())
         {
            m_WINVBUCH.close();
         }
      }


      #endregion

      #region Locksystem (kommt aus Sperre.cs)

      /// <summary>
      /// Creates a lock file named INVBEW + stored ID + .LOCK in the directory from DBCode.GetUSER
      /// and writes the current user ID into it. Returns false for a non-persistent instance, when
      /// the record cannot be positioned, or when the file is held elsewhere.
      /// </summary>
      public bool sperre()
      {
         if (!Persistent)
         {
            return false;
         }

         // The static stream is process-wide, so a further call returns true without creating
         // another file.
         if (s_fs != null)
         {
            return true;
         }

         // seekIt(false) seeks only when it has to open WINVBWRT; on an already open file the ID
         // comes from the record the pointer currently stands on, so the pointer must still be on
         // this valuation.
         if (seekIt(false) != DBCode.__r4success)
         {
            return false;
         }

         // FileShare.Read lets werSperrt in other processes open the file for reading, while any
         // attempt to open it for writing fails with a sharing violation; that is how a held lock
         // is detected. OpenOrCreate also reuses an existing file of the same name.
         try
         {
            //Sperre setzen unter Verwendung der Filestreamklasse
            s_fs = new FileStream
                        (DBCode.GetUSER() + "INVBEW" + m_WINVBWRT.GetStr("ID") + ".LOCK",
                         FileMode.OpenOrCreate,
                         FileAccess.ReadWrite,
                         FileShare.Read);
         }
         catch (IOException)
         {
            // Any IOException, including the sharing violation when another process holds the
            // lock, means the lock was not obtained.
            return false;
         }

         //Einen binären Schreiber erstellen _________________________

         s_writer = new BinaryWriter(s_fs);

         //Schreibe den Mitarbeiter in den Binärschreiber
         s_writer.Write(USR_HisMandant.Exemplar().GetId());
         // Flush pushes the user ID out of the writer's buffer at once so another process reading
         // the file while the lock is held finds it.
         s_writer.Flush();

         return true;
      }


      /// <summary>
      /// Releases the process-wide lock by closing writer and stream and deleting the file. Does
      /// nothing for a non-persistent instance, so such an instance cannot release a lock.
      /// </summary>
      public void entsperre()
      {
         if (Persistent)
         {
            if (s_writer != null)
            {
               s_writer.Close();
               s_writer = null;
            }
            if (s_fs != null)
            {
               s_fs.Close();
               // The file is deleted only after its handle has been closed; the name is still
               // readable from the closed stream object.
               File.Delete(s_fs.Name);
               s_fs = null;
            }
         }
      }


      /// <summary>
      /// es wird nicht geprüft, ob die Ressource überhaupt Persistent ist.
      /// -1=Sperrfile konnte nicht geprüft werden,
      /// 0=nicht gesperrt,
      /// x=user der gerade gesperrt hat
      /// </summary>
      /// <returns></returns>
      public int werSperrt()
      {
         // Returns 0 when no lock file exists or nobody holds it open, the locking user's ID when
         // it is held, and -1 when the record cannot be positioned or the file cannot be read.
         // When this process holds the lock itself, the own user ID is returned as well.
         FileStream fs = null;
         // seekIt(true) forces a seek so the file name is built from this instance's stored ID.
         if (seekIt(true) != DBCode.__r4success)
            return -1;

         // Kein Sperrfile! Somit nicht gesperrt ______________________
         try
         {
            // Opening for read/write succeeds only when no holder restricts sharing to reading,
            // that is, when the file exists but nobody holds it. FileNotFoundException derives
            // from IOException, which is why it is caught first.
            fs = new FileStream
                     (DBCode.GetUSER() + "INVBEW" + m_WINVBWRT.GetStr("ID") + ".LOCK",
                      FileMode.Open,
                      FileAccess.ReadWrite,
                      FileShare.ReadWrite);
            // A file that could be opened for writing is a leftover without a holder and is
            // reported as not locked.
            fs.Close();
            return 0;
         }
         catch (FileNotFoundException)
         {
            // nicht Gesperrt
            return 0;
         }
         catch (IOException)
         {
         }

         // Reached only after a general IOException, typically the sharing violation caused by an
         // active holder.
         try
         {
            // Read access with FileShare.ReadWrite is compatible with the holder's open mode, so
            // the user ID can be read while the lock is held; if the file vanished in between, the
            // result is 0.
            fs = new FileStream
                     (DBCode.GetUSER() + "INVBEW" + m_WINVBWRT.GetStr("ID") + ".LOCK",
                      FileMode.Open,
                      FileAccess.Read,
                      FileShare.ReadWrite);
         }
         catch (FileNotFoundException)
         {
            return 0;
         }
         catch (IOException)
         {
            return -1;
         }

         BinaryReader br = null;

         try
         {
            br = new BinaryReader(fs);
            // Reads the Int32 written by sperre. A file with fewer than four bytes makes ReadInt32
            // throw EndOfStreamException, which reaches the caller after the finally block has
            // closed both objects.
            return br.ReadInt32();
         }
         finally
         {
            if (br != null)
            {
               br.Close();
            }
            if (fs != null)
            {
               fs.Close();
            }
         }
      }

      #endregion

      #region Get Methoden

      public int getId()
      {
         return getId(false);
      }

      /// <summary>
      /// Getter pattern used for every field: without bRefresh a cached positive value is returned
      /// without file access; otherwise the record is positioned (with a forced seek when bRefresh)
      /// and the field re-read and cached. A non-persistent instance or a failed seek gives 0.
      /// </summary>
      public int getId(bool bRefresh)
      {
         if (!bRefresh && m_iId > 0)
         {
            return m_iId;
         }
         // Persistent is checked first, so a new unsaved instance never touches the file.
         if (!Persistent || seekIt(bRefresh) != DBCode.__r4success)
         {
            return 0;
         }
         m_iId = m_WINVBWRT.GetInt("ID");
         return m_iId;
      }

      public string getName()
      {
         return getName(false);
      }

      /// <summary>
      /// Same pattern for NAME. A non-persistent instance yields an empty string, not null, so
      /// callers such as CompareTo can trim the result directly.
      /// </summary>
      public string getName(bool bRefresh)
      {
         if (!bRefresh && m_strName != null)
         {
            // A copy is returned so the cached string is not shared with the caller.
            return String.Copy(m_strName);
         }

         if (!Persistent || seekIt(bRefresh) != DBCode.__r4success)
         {
            return new string(' ', 0);
         }
         m_strName = m_WINVBWRT.GetStr("NAME");
         return String.Copy(m_strName);
      }

      public string getText()
      {
         return getText(false);
      }

      public string getText(bool bRefresh)
      {
         if (!bRefresh && m_strText != null)
         {
            return String.Copy(m_strText);
         }

         if (!Persistent || seekIt(bRefresh) != DBCode.__r4success)
         {
            return new string(' ', 0);
         }
         m_strText = m_WINVBWRT.GetStr("TEXT");
         return String.Copy(m_strText);
      }


      /// <summary>
      /// DateTime.Maxvalue wenn nicht ordentlich belegt
      /// </summary>
      /// <returns></returns>
      public DateTime getBwrtDatum()
      {
         return getBwrtDatum(false);
      }


      /// <summary>
      /// DateTime.Maxvalue wenn nicht ordentlich belegt
      /// </summary>
      /// <param name="bRefresh"></param>
      /// <returns></returns>
      public DateTime getBwrtDatum(bool bRefresh)
      {
         // MaxValue is the not-read sentinel, so a record whose date is empty is re-read from the
         // file on every call.
         if (!bRefresh && m_dtBwrtDatum != DateTime.MaxValue)
         {
            return m_dtBwrtDatum;
         }

         if (!Persistent || seekIt(bRefresh) != DBCode.__r4success)
         {
            return DateTime.MaxValue;
         }
         m_dtBwrtDatum = m_WINVBWRT.GetDatum("BWRTDATUM");
         if (m_dtBwrtDatum == DateTime.MinValue)
         {
            m_dtBwrtDatum = DateTime.MaxValue;
         }
         return m_dtBwrtDatum;
      }


      /// <summary>
      /// DateTime.MaxValue wenn nicht ordentlich belegt
      /// </summary>
      /// <returns></returns>
      public DateTime getStichtag()
      {
         return getStichtag(false);
      }


      /// <summary>
      /// DateTime.MaxValue wenn nicht ordentlich belegt
      /// </summary>
      /// <param name="bRefresh"></param>
      /// <returns></returns>
      public DateTime getStichtag(bool bRefresh)
      {
         if (!bRefresh && m_dtStichtag != DateTime.MaxValue)
         {
            return m_dtStichtag;
         }

         if (!Persistent || seekIt(bRefresh) != DBCode.__r4success)
         {
            return DateTime.MaxValue;
         }
         m_dtStichtag = m_WINVBWRT.GetDatum("STICHTAG");
         if (m_dtStichtag == DateTime.MinValue)
         {
            m_dtStichtag = DateTime.MaxValue;
         }
         return m_dtStichtag;
      }

      public int getFilterId()
      {
         return getFilterId(false);
      }

      public int getFilterId(bool bRefresh)
      {
         // Same pattern; a stored FILTERID of 0 looks like not read and triggers a file read on
         // every call.
         if (!bRefresh && m_iFilterId > 0)
         {
            return m_iFilterId;
         }
         if (!Persistent || seekIt(bRefresh) != DBCode.__r4success)
         {
            return 0;
         }
         m_iFilterId = m_WINVBWRT.GetInt("FILTERID");
         return m_iFilterId;
      }


      /// <summary>
      /// Falls noch nicht Persistent dann null.
      /// ausserdem null falls es kein Filter gibt.
      /// 
      /// </summary>
      /// <param name="bWithLoadElem">stellt sicher, dass die Filterelemente ebenfalls eingelesen werden.</param>
      /// <returns></returns>
      public AI_FilterXt getFilter(bool bWithLoadElem)
      {
         // Creates a new AI_FilterXt on every call and keeps no reference to it; bewerteBestand
         // disposes the one it receives. bWithLoadElem is passed through so the filter elements
         // are loaded as well.
         AI_FilterXt ret = null;
         if (this.Persistent)
         {
            int iFilterId = getFilterId();
            if (iFilterId > 0)
            {
               ret = new AI_FilterXt(iFilterId, bWithLoadElem);
            }
         }
         return ret;
      }

      public int getBestId()
      {
         return getBestId(false);
      }

      public int getBestId(bool bRefresh)
      {
         if (!bRefresh && m_iBestId > 0)
         {
            return m_iBestId;
         }
         if (!Persistent || seekIt(bRefresh) != DBCode.__r4success)
         {
            return 0;
         }
         m_iBestId = m_WINVBWRT.GetInt("BEST_ID");
         return m_iBestId;
      }


      /// <summary>
      /// gibt null zurück.
      /// falls noch nicht aktuell
      /// falls store nicht gefunden wird.
      /// </summary>
      /// <returns></returns>
      public AI_InvBewBestand getBewBestand()
      {
         // Returns null for a non-persistent instance or BestId 0; otherwise a new
         // AI_InvBewBestand whose validity is not checked here.
         AI_InvBewBestand ret = null;
         if (this.Persistent)
         {
            int iBestId = getBestId();
            if (iBestId > 0)
            {
               ret = new AI_InvBewBestand(iBestId);
            }
         }
         return ret;
      }


      public int getPreisId()
      {
         return getPreisId(false);
      }

      public int getPreisId(bool bRefresh)
      {
         if (!bRefresh && m_iPreisId > 0)
         {
            return m_iPreisId;
         }
         if (!Persistent || seekIt(bRefresh) != DBCode.__r4success)
         {
            return 0;
         }
         m_iPreisId = m_WINVBWRT.GetInt("PREIS_ID");
         return m_iPreisId;
      }


      /// <summary>
      /// gibt null zurück.
      /// falls noch nicht aktuell
      /// falls store nicht gefunden wird.
      /// </summary>
      /// <returns></returns>
      public AI_InvBewPreis getBewPreise()
      {
         // Same as getBewBestand for the price store referenced by PREIS_ID.
         AI_InvBewPreis ret = null;
         if (this.Persistent)
         {
            int iPreisId = getPreisId();
            if (iPreisId > 0)
            {
               ret = new AI_InvBewPreis(iPreisId);
            }
         }
         return ret;
      }


      public bool getArtiEinzl()
      {
         return getArtiEinzl(false);
      }

      /// <summary>
      /// m_iArtikEinzl &gt;= 0 means the value is cached; -1 forces a read of ARTI_EINZL.
      /// </summary>
      public bool getArtiEinzl(bool bRefresh)
      {
         if (!bRefresh && m_iArtikEinzl >= 0)
         {
            if (m_iArtikEinzl != 1)
            {
               return false;
            }
            return true;
         }
         if (!Persistent || seekIt(bRefresh) != DBCode.__r4success)
         {
            return false;
         }
         m_iArtikEinzl = m_WINVBWRT.GetBool("ARTI_EINZL") ? (1) : (0);
         return m_iArtikEinzl == 1;
      }


      public int getParamId()
      {
         return getParamId(false);
      }

      public int getParamId(bool bRefresh)
      {
         if (!bRefresh && m_iParamId > 0)
         {
            return m_iParamId;
         }
         if (!Persistent || seekIt(bRefresh) != DBCode.__r4success)
         {
            return 0;
         }
         m_iParamId = m_WINVBWRT.GetInt("PARAM_ID");
         return m_iParamId;
      }


      /// <summary>
      /// gibt null zurück.
      /// falls noch nicht aktuell
      /// falls store nicht gefunden wird.
      /// </summary>
      /// <returns></returns>
      public AI_InvParam getBewParam()
      {
         // Same as getBewBestand for the parameter set; bewerteBestand builds its own AI_InvParam
         // from getParamId instead of calling this.
         AI_InvParam ret = null;
         if (this.Persistent)
         {
            int iParamId = getParamId();
            if (iParamId > 0)
            {
               ret = new AI_InvParam(iParamId);
            }
         }
         return ret;
      }


      /// <summary>
      /// gibt eine leere Liste zurück;
      /// <br/>falls noch nicht aktuell
      /// <br/>falls store nicht gefunden wird.
      /// <br/>Falls keine vorhanden,
      /// </summary>
      /// <returns></returns>
      public ArrayList getArtikelEinzelBewertungen()
      {
         // Collects all WINVARTI rows of this valuation in file order. Relies on seekWINVARTI
         // landing on the first row of this ID and on rows of one ID being contiguous; the loop
         // stops at eof or the first row with another ID.
         ArrayList ret = new ArrayList();

         if (!Persistent || seekWINVARTI() != DBCode.__r4success)
         {
            return ret;
         }

         // ab is a struct, so each Add stores a boxed copy and reusing the variable leaves earlier
         // entries unchanged.
         ArtikelEinzelBewertung ab;

         int iId = getId();

         do
         {
            ab.m_strIArtNr   = m_WINVARTI.GetStr("IARTNR");
            ab.m_dProzAbwert = m_WINVARTI.GetDouble("ABWERTUNG");
            ret.Add(ab);
            m_WINVARTI.HISSkip();
         } while (!m_WINVARTI.eof() && m_WINVARTI.GetInt("ID") == iId);

         return ret;
      }

      #endregion


      #region Set Methoden

      public bool setName(string strName)
      {
         return setName(strName, true);
      }


      /// <summary>
      /// Setter pattern used for every field: with bWrite false only the cache changes, to be
      /// written by insert later; with bWrite true the record is locked, the field written and the
      /// cache updated only when Put succeeds. m_bLocked tells the caller that false came from a
      /// failed lock rather than a failed seek or Put.
      /// </summary>
      public bool setName(string strName, bool bWrite)
      {
         m_bLocked = false;

         bool ret = true;
         if (!bWrite)
         {
            m_strName = String.Copy(strName);
         }
         else
         {
            // seekIt(false) seeks only if it has to open WINVBWRT; when the file is already open
            // the write goes to the current record, so the pointer must still be on this
            // valuation.
            if (seekIt(false) != DBCode.__r4success)
            {
               ret = false;
            }
            else
            {
               if (!m_WINVBWRT.HISLock())
               {
                  m_bLocked = true;
                  ret       = false;
               }
               else
               {
                  if (m_WINVBWRT.Put("NAME", strName) == DBCode.__r4success)
                  {
                     m_strName = String.Copy(strName);
                  }
                  else
                  {
                     ret = false;
                  }
                  // The record lock is released whether or not Put succeeded.
                  m_WINVBWRT.unlock();
               }
            }
         }
         return ret;
      }


      public bool setText(string strText)
      {
         return setText(strText, true);
      }


      public bool setText(string strText, bool bWrite)
      {
         m_bLocked = false;

         bool ret = true;
         if (!bWrite)
         {
            m_strText = String.Copy(strText);
         }
         else
         {
            if (seekIt(false) != DBCode.__r4success)
            {
               ret = false;
            }
            else
            {
               if (!m_WINVBWRT.HISLock())
               {
                  m_bLocked = true;
                  ret       = false;
               }
               else
               {
                  if (m_WINVBWRT.Put("TEXT", strText) == DBCode.__r4success)
                  {
                     m_strText = String.Copy(strText);
                  }
                  else
                  {
                     ret = false;
                  }
                  m_WINVBWRT.unlock();
               }
            }
         }
         return ret;
      }


      public bool setBwrtDatum(DateTime dtBwrtDatum)
      {
         return setBwrtDatum(dtBwrtDatum, true);
      }


      public bool setBwrtDatum(DateTime dtBwrtDatum, bool bWrite)
      {
         m_bLocked = false;

         bool ret = true;
         if (!bWrite)
         {
            m_dtBwrtDatum = dtBwrtDatum;
         }
         else
         {
            if (seekIt(false) != DBCode.__r4success)
            {
               ret = false;
            }
            else
            {
               if (!m_WINVBWRT.HISLock())
               {
                  m_bLocked = true;
                  ret       = false;
               }
               else
               {
                  if (m_WINVBWRT.PutDatum("BWRTDATUM", dtBwrtDatum) == DBCode.__r4success)
                  {
                     m_dtBwrtDatum = dtBwrtDatum;
                  }
                  else
                  {
                     ret = false;
                  }
                  m_WINVBWRT.unlock();
               }
            }
         }
         return ret;
      }


      public bool setStichtag(DateTime dtStichtag)
      {
         return setStichtag(dtStichtag, true);
      }


      public bool setStichtag(DateTime dtStichtag, bool bWrite)
      {
         m_bLocked = false;

         bool ret = true;
         if (!bWrite)
         {
            m_dtStichtag = dtStichtag;
         }
         else
         {
            if (seekIt(false) != DBCode.__r4success)
            {
               ret = false;
            }
            else
            {
               if (!m_WINVBWRT.HISLock())
               {
                  m_bLocked = true;
                  ret       = false;
               }
               else
               {
                  if (m_WINVBWRT.PutDatum("STICHTAG", dtStichtag) == DBCode.__r4success)
                  {
                     m_dtStichtag = dtStichtag;
                  }
                  else
                  {
                     ret = false;
                  }
                  m_WINVBWRT.unlock();
               }
            }
         }
         return ret;
      }

      public bool setFilterId(int iFilterId)
      {
         return setFilterId(iFilterId, true);
      }

      public bool setFilterId(int iFilterId, bool bWrite)
      {
         m_bLocked = false;

         bool ret = true;
         if (!bWrite)
         {
            m_iFilterId = iFilterId;
         }
         else
         {
            if (seekIt(false) != DBCode.__r4success)
            {
               ret = false;
            }
            else
            {
               if (!m_WINVBWRT.HISLock())
               {
                  m_bLocked = true;
                  ret       = false;
               }
               else
               {
                  // Builds a zero-padding format for the field width: with a FILTERID width of 6
                  // the format string is {0:D06}, so 42 is written as 000042. The same scheme is
                  // used for every numeric key written by this class.
                  string str = String.Format("{{0:D0{0}}}", m_WINVBWRT.GetFeldLen("FILTERID"));
                  if (m_WINVBWRT.Put("FILTERID", String.Format(str, iFilterId)) == DBCode.__r4success)
                  {
                     m_iFilterId = iFilterId;
                  }
                  else
                  {
                     ret = false;
                  }
                  m_WINVBWRT.unlock();
               }
            }
         }
         return ret;
      }

      public bool setBestId(int iBestId)
      {
         return setBestId(iBestId, true);
      }

      public bool setBestId(int iBestId, bool bWrite)
      {
         m_bLocked = false;

         bool ret = true;
         if (!bWrite)
         {
            m_iBestId = iBestId;
         }
         else
         {
            if (seekIt(false) != DBCode.__r4success)
            {
               ret = false;
            }
            else
            {
               if (!m_WINVBWRT.HISLock())
               {
                  m_bLocked = true;
                  ret       = false;
               }
               else
               {
                  string str = String.Format("{{0:D0{0}}}", m_WINVBWRT.GetFeldLen("BEST_ID"));
                  if (m_WINVBWRT.Put("BEST_ID", String.Format(str, iBestId)) == DBCode.__r4success)
                  {
                     m_iBestId = iBestId;
                  }
                  else
                  {
                     ret = false;
                  }
                  m_WINVBWRT.unlock();
               }
            }
         }
         return ret;
      }


      public bool setPreisId(int iPreisId)
      {
         return setPreisId(iPreisId, true);
      }

      public bool setPreisId(int iPreisId, bool bWrite)
      {
         m_bLocked = false;

         bool ret = true;
         if (!bWrite)
         {
            m_iPreisId = iPreisId;
         }
         else
         {
            if (seekIt(false) != DBCode.__r4success)
            {
               ret = false;
            }
            else
            {
               if (!m_WINVBWRT.HISLock())
               {
                  m_bLocked = true;
                  ret       = false;
               }
               else
               {
                  string str = String.Format("{{0:D0{0}}}", m_WINVBWRT.GetFeldLen("PREIS_ID"));
                  if (m_WINVBWRT.Put("PREIS_ID", String.Format(str, iPreisId)) == DBCode.__r4success)
                  {
                     m_iPreisId = iPreisId;
                  }
                  else
                  {
                     ret = false;
                  }
                  m_WINVBWRT.unlock();
               }
            }
         }
         return ret;
      }


      public bool setArtiEinzl(bool b)
      {
         return setArtiEinzl(b, true);
      }

      public bool setArtiEinzl(bool b, bool bWrite)
      {
         m_bLocked = false;

         bool ret = true;
         if (!bWrite)
         {
            m_iArtikEinzl = b?(1):(0);
         }
         else
         {
            if (seekIt(false) != DBCode.__r4success)
            {
               ret = false;
            }
            else
            {
               if (!m_WINVBWRT.HISLock())
               {
                  m_bLocked = true;
                  ret       = false;
               }
               else
               {
                  // ARTI_EINZL is written as a bool; the cache becomes 1 or 0 only after a
                  // successful Put.
                  if (m_WINVBWRT.Put("ARTI_EINZL", b) == DBCode.__r4success)
                  {
                     m_iArtikEinzl = b ? (1) : (0);
                  }
                  else
                  {
                     ret = false;
                  }
                  m_WINVBWRT.unlock();
               }
            }
         }
         return ret;
      }


      public bool setParamId(int iParamId)
      {
         return setParamId(iParamId, true);
      }

      public bool setParamId(int iParamId, bool bWrite)
      {
         m_bLocked = false;

         bool ret = true;
         if (!bWrite)
         {
            m_iParamId = iParamId;
         }
         else
         {
            if (seekIt(false) != DBCode.__r4success)
            {
               ret = false;
            }
            else
            {
               if (!m_WINVBWRT.HISLock())
               {
                  m_bLocked = true;
                  ret       = false;
               }
               else
               {
                  string str = String.Format("{{0:D0{0}}}", m_WINVBWRT.GetFeldLen("PARAM_ID"));
                  if (m_WINVBWRT.Put("PARAM_ID", String.Format(str, iParamId)) == DBCode.__r4success)
                  {
                     m_iParamId = iParamId;
                  }
                  else
                  {
                     ret = false;
                  }
                  m_WINVBWRT.unlock();
               }
            }
         }
         return ret;
      }


      public bool setLastUser(int iLastUser)
      {
         return setLastUser(iLastUser, true);
      }

      public bool setLastUser(int iLastUser, bool bWrite)
      {
         m_bLocked = false;

         // Negative IDs are rejected before any file access; m_bLocked stays false.
         if (iLastUser < 0)
         {
            return false;
         }

         bool ret = true;
         if (!bWrite)
         {
            m_iLastUser = iLastUser;
         }
         else
         {
            if (seekIt(false) != DBCode.__r4success)
            {
               ret = false;
            }
            else
            {
               if (!m_WINVBWRT.HISLock())
               {
                  m_bLocked = true;
                  ret       = false;
               }
               else
               {
                  string str = String.Format("{{0:D0{0}}}", m_WINVBWRT.GetFeldLen("LASTUSER"));
                  if (m_WINVBWRT.Put("LASTUSER", String.Format(str, iLastUser)) == DBCode.__r4success)
                  {
                     m_iLastUser = iLastUser;
                  }
                  else
                  {
                     ret = false;
                  }
                  m_WINVBWRT.unlock();
               }
            }
         }
         return ret;
      }


      public bool setLastUser()
      {
         return setLastUser(true);
      }


      public bool setLastUser(bool bWrite)
      {
         // Stamps the record with the ID of the current user.
         return setLastUser(USR_HisMandant.Exemplar().GetId(), bWrite);
      }


      /// <summary>
      /// führt insert bzw. update durch.
      /// Es exisitierende werden vorher gelöscht.
      /// Einträge ohne Inventurnummer werden ignoriert.
      /// bei Fehler wird false zurückgegeben.
      /// </summary>
      /// <param name="al"></param>
      /// <returns></returns>
      public bool setArtikelEinzelBewertungen(ArrayList al)
      {
         // Replaces all rows of this valuation: every existing row is deleted first, so the update
         // branch below is reached only when the list holds the same trimmed IARTNR twice, and
         // then the later entry's percentage overwrites the earlier one. Returns false if deletion
         // fails, the file is unusable or any single insert or update fails; the remaining entries
         // are still written.
         if (!Persistent)
         {
            return false;
         }
         if (loescheArtikelEinzelBewertungen() != DBCode.__r4success)
         {
            return false;
         }

         if (m_WINVARTI == null)
         {
            m_WINVARTI = new DBDatei("WINVARTI");
         }
         if (!m_WINVARTI.isValid())
         {
            return false;
         }

         m_WINVARTI.select("WINVARTI");
         // The flag returned here is handed back to SetAutoAZ in the finally block, restoring the
         // previous setting even when an exception escapes; meanwhile each record is written with
         // an explicit SchreibeAZ.
         bool bSetAutoAZ = m_WINVARTI.SetAutoAZ(false);
         try
         {
            bool bRet = true;

            int iId = getId();

            string strIdFmt = String.Format("{{0:D0{0}}}", m_WINVARTI.GetFeldLen("ID"));

            // Each element is unboxed to ArtikelEinzelBewertung; any other element type throws
            // InvalidCastException.
            foreach (ArtikelEinzelBewertung ab in al)
            {
               // IARTNR values are trimmed before seeking and storing; a null m_strIArtNr throws
               // NullReferenceException.
               string strTmp = ab.m_strIArtNr.Trim();
               if (strTmp == String.Empty)
               {
                  continue;
               }

               // The key is the zero-padded ID followed by the trimmed IARTNR.
               if (seekWINVARTI(strTmp) == DBCode.__r4success)
               {
                  #region Update
                  // A failed lock only marks the overall result false; the loop continues with the
                  // next entry.
                  if (!m_WINVARTI.HISLock())
                  {
                     bRet = false;
                  }
                  else
                  {
                     m_WINVARTI.Put("IARTNR", strTmp);
                     m_WINVARTI.Put("ABWERTUNG", ab.m_dProzAbwert);
                     m_WINVARTI.SchreibeAZ();
                     m_WINVARTI.unlock();
                  }
                  #endregion Update
               }
               else
               {
                  #region Insert
                  // NeuAppend adds a blank record; ID, IARTNR and ABWERTUNG are then filled in and
                  // written with SchreibeAZ.
                  if (m_WINVARTI.NeuAppend() != DBCode.__r4success)
                  {
                     bRet = false;
                  }
                  else
                  {
                     m_WINVARTI.Put("ID", String.Format(strIdFmt, iId));
                     m_WINVARTI.Put("IARTNR", strTmp);
                     m_WINVARTI.Put("ABWERTUNG", ab.m_dProzAbwert);
                     m_WINVARTI.SchreibeAZ();
                     m_WINVARTI.unlock();
                  }
                  #endregion Insert
               }
            }
            return bRet;
         }
         catch (TALDEVIKException)
         {
            // On a TALDEVIKException the current record lock is released before rethrowing, so no
            // WINVARTI record stays locked; the finally block still restores the SetAutoAZ
            // setting.
            if (m_WINVARTI != null && m_WINVARTI.isValid())
            {
            m_WINVARTI.unlock();
            }
            throw;
         }
         finally
         {
            if (m_WINVARTI != null)
            {
               m_WINVARTI.SetAutoAZ(bSetAutoAZ);
            }
         }
      }

      #endregion


      #region Insert / Delete

      /// <summary>
      /// hat der Aufrufer`vor einem get oder loesche nicht explizit load aufgerufen,
      /// holt sich diese Methode sie Id implizit von member anstatt vom datenfile.
      /// sie loescht sich aber selbst im falle eines gelungenen loesches aus.
      /// der einfachheit halber. speicherressourcen werden auch frei gemacht.
      /// 
      /// gibt die ID des Stores zurück.
      /// im Fehlerfall wird 0 zurückgegeben.
      /// im Fehlerfall -1 wird eine Instanz von AI_Zaehler nicht gefunden.
      /// <br/>Dieser Fall kann auftreten falls zu fruehe auf AI_Mandant.Exemplar () (das den zaehler enthaelt)
      /// zugriffen wird.
      /// </summary>
      /// <returns></returns>
      public int insert()
      {
         #region Dateien öffnen __________________________________________

         // Opens WINVBWRT directly instead of through seekIt because no ID exists yet; 0 is
         // returned if the file cannot be opened.
         if (this.m_WINVBWRT == null)
         {
            m_WINVBWRT = new DBDatei("WINVBWRT");
         }
         if (!m_WINVBWRT.isValid())
         {
            m_WINVBWRT.OpenDatei("WINVBWRT");
         }
         if (!m_WINVBWRT.isValid())
         {
            return 0;
         }

         #endregion Dateien öffnen


         // HD-2921
         bool bSetAutoAZ = m_WINVBWRT.SetAutoAZ(false);

         // The flag returned by SetAutoAZ(false) is restored in the finally block; the new record
         // is written once with SchreibeAZ after all fields are put.
         m_WINVBWRT.select("WINVBWRT");

         try
         {
            // The ID search and the append run while this AI_Zaehler instance exists, and
            // UnLockZaehler is called afterwards; if the instance is not valid, -1 is returned and
            // nothing is appended. The using block disposes it on every path.
            using (AI_Zaehler z = new AI_Zaehler(AI_Zaehler.ZAEHLER_ID.INV_BEW_ID, true))
            {
               if (!z.istGueltig())
               {
                  return -1;
               }


               // getNextID returns the bottom record's ID + 1 or the first free gap; 0 means
               // WINVBWRT could not be read, and then nothing is appended.
               m_iId = getNextID();
               if (m_iId > 0)
               {
                  if (m_WINVBWRT.NeuAppend() != DBCode.__r4success)
                  {
                     // A failed append resets m_iId so the method returns 0.
                     m_iId = 0;
                  }
                  else
                  {
                     string str = String.Format("{{0:D0{0}}}", m_WINVBWRT.GetFeldLen("ID"));
                     m_WINVBWRT.Put("ID", String.Format(str, m_iId));
                     // The ID is flushed before the optional fields are put, and from here on the
                     // instance counts as persistent.
                     m_WINVBWRT.flush();
                     m_bIstPersistent = true;

                     // Only fields whose cache differs from its sentinel are written: strings not
                     // null, dates not MaxValue, keys above 0, ARTI_EINZL not -1. Values set with
                     // bWrite false before insert reach the file this way.
                     if (m_strName != null)
                     {
                        m_WINVBWRT.Put("NAME", m_strName);
                     }
                     if (m_strText != null)
                     {
                        m_WINVBWRT.Put("TEXT", m_strText);
                     }
                     if (m_dtBwrtDatum != DateTime.MaxValue)
                     {
                        m_WINVBWRT.PutDatum("BWRTDATUM", m_dtBwrtDatum);
                     }

                     if (m_dtStichtag != DateTime.MaxValue)
                     {
                        m_WINVBWRT.PutDatum("STICHTAG", m_dtStichtag);
                     }
                     if (m_iFilterId > 0)
                     {
                        str = String.Format("{{0:D0{0}}}", m_WINVBWRT.GetFeldLen("FILTERID"));
                        m_WINVBWRT.Put("FILTERID", String.Format(str, m_iFilterId));
                     }
                     if (m_iBestId > 0)
                     {
                        str = String.Format("{{0:D0{0}}}", m_WINVBWRT.GetFeldLen("BEST_ID"));
                        m_WINVBWRT.Put("BEST_ID", String.Format(str, m_iBestId));
                     }
                     if (m_iPreisId > 0)
                     {
                        str = String.Format("{{0:D0{0}}}", m_WINVBWRT.GetFeldLen("PREIS_ID"));
                        m_WINVBWRT.Put("PREIS_ID", String.Format(str, m_iPreisId));
                     }
                     if (m_iParamId > 0)
                     {
                        str = String.Format("{{0:D0{0}}}", m_WINVBWRT.GetFeldLen("PARAM_ID"));
                        m_WINVBWRT.Put("PARAM_ID", String.Format(str, m_iParamId));
                     }
                     if(m_iArtikEinzl >= 0)
                     {
                        // Maps the tri-state 1 to true and 0 to false.
                        m_WINVBWRT.Put("ARTI_EINZL", (m_iArtikEinzl == 1 ? (1) : (0)) == (1));
                     }
                     // LASTUSER comes from the current user, not from m_iLastUser, and is skipped
                     // when negative.
                     int iLastUser = USR_HisMandant.Exemplar().GetId();
                     if (iLastUser >= 0)
                     {
                        str = String.Format("{{0:D0{0}}}", m_WINVBWRT.GetFeldLen("LASTUSER"));
                        m_WINVBWRT.Put("LASTUSER", String.Format(str, iLastUser));
                     }

                     // The whole record is written once with SchreibeAZ, then its lock is
                     // released.
                     m_WINVBWRT.SchreibeAZ();
                     m_WINVBWRT.unlock();
                  }
               }
               // UnLockZaehler is not reached after the early return -1 or an exception; then only
               // the using block's Dispose runs.
               z.UnLockZaehler();
            }
         }
         finally
         {
            // HD-2921
            m_WINVBWRT.SetAutoAZ(bSetAutoAZ);
         }
         return m_iId;
      }


      public bool loesche()
      {
         // getId(true) forces a seek, so an unknown ID leads to false here before anything is
         // deleted.
         int iId = getId(true);
         if (iId <= 0)
         {
            return false;
         }

         bool bRet = false;

         // Per-article rows are deleted first; if that fails the main record is left in place and
         // false returned.
         if (loescheArtikelEinzelBewertungen() != DBCode.__r4success)
         {
            bRet = false;
         }
         else
         {
            bRet = true;
            m_WINVBWRT.select("WINVBWRT");
            string str = String.Format("{{0:D0{0}}}", m_WINVBWRT.GetFeldLen("ID"));
            // When the record is not found bRet stays true, so the instance is reset and true
            // returned; only a failed lock gives false here.
            if (m_WINVBWRT.HISHartSeek(String.Format(str, iId)) == DBCode.__r4success)
            {
               if (m_WINVBWRT.HISLock())
               {
                  m_WINVBWRT.LoeschSatz();
                  m_WINVBWRT.unlock();
               }
               else
               {
                  bRet = false;
               }
            }
         }
         if (bRet)
         {
            // After success the instance is cleared back to the unsaved state and its files are
            // closed.
            reset();
         }
         return bRet;
      }

      #endregion Insert / Delete


      #region öffentliche Statische Hilfsmethoden
      /// <summary>
      /// Liefert false wenn der Name bereits belegt ist, andernfalls true. Ausserdem wird die Id
      /// des bereits vorhanden Namens in iId gegeben.
      /// </summary>
      /// <param name="strName"></param>
      /// <param name="iId"></param>
      /// <returns></returns>
      public static bool istNameFrei(string strName, ref int iId)
      {
         // Scans the whole table comparing trimmed names case-sensitively. false with iId -1 means
         // the table could not be opened, false with a real ID means the name is taken; strName
         // must not be null.
         using (DBDatei dbdINVBWRT = new DBDatei("WINVBWRT"))
         {
            if (!dbdINVBWRT.isValid())
            {
               iId = -1;
               return false;
            }
            dbdINVBWRT.select("WINVBWRT");
            for (dbdINVBWRT.HISTop(); !dbdINVBWRT.eof(); dbdINVBWRT.HISSkip())
            {
               if (dbdINVBWRT.GetStr("NAME").Trim() == strName.Trim())
               {
                  iId = dbdINVBWRT.GetInt("ID");
                  return false;
               }
            }
            iId = -1;
            return true;
         }
      }
      #endregion

      #region private stat. Hilfsmethoden für array getter

      public static AI_InvBewertung[] getInvBewertungenListe()
      {
         return getInvBewertungen(1, 0);
      }

      public static AI_InvBewertung[] getInvBewertungenListeMitBestand(int iBewBestId)
      {
         return getInvBewertungen(2, iBewBestId);
      }

      public static AI_InvBewertung[] getInvBewertungenListeMitPreis(int iPreisId)
      {
         return getInvBewertungen(3, iPreisId);
      }

      public static AI_InvBewertung[] getInvBewertungenListeMitParam(int iParamId)
      {
         return getInvBewertungen(4, iParamId);
      }

      /// <summary>
      /// Builds one instance per WINVBWRT record from the scan cursor, keeps those matching iModus
      /// (1 all, 2 BEST_ID, 3 PREIS_ID, 4 PARAM_ID equal to iId) and disposes the rest. An unknown
      /// iModus keeps nothing; an unreadable table gives an empty array.
      /// </summary>
      protected static AI_InvBewertung[] getInvBewertungen(int iModus, int iId)
      {
         ArrayList al = new ArrayList();
         DBDatei dbData = new DBDatei("WINVBWRT");
         if (dbData.isValid())
         {
            dbData.select("WINVBWRT");

            for (dbData.HISTop(); !dbData.eof(); dbData.HISSkip())
            {
               // The constructor reads the record under the cursor, so the getters below normally
               // answer from cache; only a stored key of 0 makes them go to the file through the
               // instance's own WINVBWRT. Passing iId 0 in modes 2 to 4 therefore matches records
               // without that reference.
               AI_InvBewertung i = new AI_InvBewertung(dbData);
               if
               (
                  iModus == 1 ||
                     (iModus == 2 && i.getBestId() == iId)   ||
                     (iModus == 3 && i.getPreisId() == iId)  ||
                     (iModus == 4 && i.getParamId() == iId)

               )
               {
                  al.Add(i);
               }
               else
               {
                  i.Dispose();
               }
            }
            dbData.close();
            // ArrayList.Sort calls CompareTo on the elements, ordering them by trimmed name.
            al.Sort();
         }
         AI_InvBewertung[] ret = new AI_InvBewertung[al.Count];
         for (int i = 0; i < al.Count; i++)
         {
            ret[i] = (AI_InvBewertung)al[i];
         }

         return ret;
      }

      #endregion

      #region Hilfsmethoden

      /// <summary>
      /// Liefert true wenn eine Persistente Bewertung auch einen Bestandstore enthät. Es wird
      /// nicht geprüft, ob der Bestandstore auch tatsächlich vorhanden ist.
      /// </summary>
      /// <returns></returns>
      public bool hatBestand()
      {
         // Checks the stored reference only; the referenced stock is not opened.
         if (Persistent && getBestId() > 0)
         {
            return true;
         }
         return false;
      }


      /// <summary>
      /// Liefert true wenn eine Persistente Bewertung auch einen Preisstore enthät. Es wird
      /// nicht geprüft, ob der Preisstore auch tatsächlich vorhanden ist.
      /// </summary>
      /// <returns></returns>
      public bool hatPreise()
      {
         if (Persistent && getPreisId() > 0)
         {
            return true;
         }
         return false;
      }

      /// <summary>
      /// Liefert true wenn eine Persistente Bewertung auch eine Einstellungsgruppe enthät. Es wird
      /// nicht geprüft, ob die Einstellungsgruppe auch tatsächlich vorhanden ist.
      /// </summary>
      /// <returns></returns>
      public bool hatEinstellungen()
      {
         return hatParam();
      }

      /// <summary>
      /// Liefert true wenn eine Persistente Bewertung auch eine Einstellungsgruppe enthät. Es wird
      /// nicht geprüft, ob die Einstellungsgruppe auch tatsächlich vorhanden ist.
      /// </summary>
      /// <returns></returns>
      public bool hatParam()
      {
         if (Persistent && getParamId() > 0)
         {
            return true;
         }
         return false;
      }

      /// <summary>
      /// Liefert true wenn eine Persistente Bewertung auch eine Liste von Einzelbewertungen enthät. Es wird
      /// nicht geprüft, ob die aufgeführten Inventurnummern auch tatsächlich vorhanden sind.
      /// </summary>
      /// <returns></returns>
      public bool hatEinzelbewertungen()
      {
         // True when seekWINVARTI finds at least one WINVARTI row with this ID.
         if (Persistent && seekWINVARTI() == DBCode.__r4success)
         {
            return true;
         }
         return false;
      }

      /// <summary>
      /// führt über den Inventurbestand die Berechnung aus. Es wird sortiert nach IArtNr/Filiale ausgegeben.
      /// Für jeden Artikel werden die Bestände aller passenden Filialen in einer ArtikelBewertung
      /// aufsummiert. Das Ergebnis wird anschliessend per Argumentliste vom Typ EventArgsArtikelBewertet
      /// an EventHandlerArtikelBewertet bzw per multicast (im Falle mehrere Handler) dieses Events gegeben.
      /// </summary>
      /// <param name="bMitEinzelbewertung">false, falls nur die gesamte Tabelle für die Bewertung herangezogen werden soll
      /// true, falls die gesamte Tabelle und die Einzelbewertungen herangezogen werden sollen</param>
      /// <param name="InvDruck">Sammelt die MiroRo.Artikel.AI_Artikel Instanzen falls danach ein Inventurausdruck erfolgt.
      /// Ist InvDruck null, erfolgt kein Ausdruck.</param>
      /// <param name="vStrMandanten">falls nicht null, werden nur Filialen dieser Mandanten bewertet</param>
      /// <returns></returns>
      public bool bewerteBestand(bool bMitEinzelbewertung, AI_DruckInventur InvDruck, List<string> vStrMandanten)
      {
         // Stock and parameters are both required; without them nothing is reported and false is
         // returned.
         if (!hatBestand() || !hatParam())
         {
            return false;
         }
         // InvDruck is initialised with this valuation before any article is added; a refusal
         // aborts with false.
         if (InvDruck != null && !InvDruck.initInvBewertung(this))
         {
            return false;
         }

         // artiArt is reused for every article and artiPrGr for mandant-specific price groups
         // across articles; both are disposed in the finally block.
         AI_Artikel artiArt = null; // soll möglicherweise NULL bleiben
         AI_PreisGrp artiPrGr = null; // soll möglicherweise NULL bleiben

         // Loaded with its elements because getFilialen, getFilterInfos and filterArtikel are used
         // below; null means every branch and article is considered.
         AI_FilterXt filter = getFilter(true);

         #region hole Grundeinstellungen
         AI_Einstellungen einstellungen = new AI_Einstellungen();
         AI_InvParam param = null;
         #endregion

         #region ohne Preise
         // falls noch keine Preise eingelesen wurden, schaut
         // das programm in den artikelstamm
         bool bPreisLaden = this.hatPreise();
         #endregion

         #region ist irgendein artikel mit bestand <0 erlaubt
         // When false, negative group quantities are ignored in every sum; when true they reduce
         // iBestSum and iBestGes.
         bool bMinusBestand = einstellungen.getMinusBestand();
         #endregion

         #region hole Filter-Merker
         // Merker IDs are taken only from FIL_MERKER infos of a filter not combined with logical
         // OR. Each selection string must parse to a positive int; unparsable, non-positive,
         // duplicate or invalid entries are skipped. An empty list means no merker restriction.
         SortedList<int,AI_Merker> slFltR_Merker = new SortedList<int, AI_Merker>();
         if (filter != null)
         {// wenn --keine Filter--, dann filter = null
            if (!filter.getLogischOR())
            {
               foreach (AI_Filter.INFO_STRUCT fi in filter.getFilterInfos())
               {
                  if (fi.infoTyp == AI_Filter.INFO_TYP.FIL_MERKER)
                  {
                     AI_Filter.strVonBisListe sVBL = (AI_Filter.strVonBisListe)fi.rfInfo;
                     if (sVBL.m_vstrAuswahl != null && sVBL.m_vstrAuswahl.Length > 0)
                     {
                        foreach (string s in sVBL.m_vstrAuswahl)
                        {
                           
                           int iMerkId;
                           if (int.TryParse(s, out iMerkId) && iMerkId > 0)
                           {
                              if (!slFltR_Merker.ContainsKey(iMerkId))
                              {
                                 AI_Merker merk = new AI_Merker(iMerkId);
                                 if (merk.istGueltig())
                                 {
                                    slFltR_Merker.Add(iMerkId, merk);
                                 }
                              }   
                           }
                        }
                     }
                  }
               }
            }
         }
         #endregion

         // try-Block zum garantierten Freigeben der Ressourcen (artiArt, artiPrGr).
         try
         {
            // Created inside the try so the finally block disposes it even on early returns.
            param = new AI_InvParam(getParamId());

            #region Dateien öffnen
            if (m_WINVBEST == null)
            {
               m_WINVBEST = new DBDatei("WINVBEST");
            }
            // WINVPREI is only needed when the valuation references a price store (hatPreise);
            // otherwise every price comes from the article master.
            if (bPreisLaden && m_WINVPREI == null)
            {
               m_WINVPREI = new DBDatei("WINVPREI");
            }
            #endregion

            // If either file cannot be opened or the stock ID is not found, the method falls
            // through and still returns true without reporting any article.
            if (m_WINVBEST.isValid())
            {
               if (!bPreisLaden || m_WINVPREI.isValid())
               {
                  m_WINVBEST.select("WINVBEST");

                  if (bPreisLaden)
                  {
                     m_WINVPREI.select("WINVPREI");
                  }

                  // Positions WINVBEST on the first row of this stock ID. The loops below rely on
                  // rows being ordered by ID and then IARTNR, with all branch rows of one article
                  // contiguous.
                  string strIdFmt = String.Format("{{0:D0{0}}}", m_WINVBEST.GetFeldLen("ID"));
                  if (m_WINVBEST.HISSeek(String.Format(strIdFmt, getBestId())) == DBCode.__r4success)
                  {
                     // iMaxGroesse is the number of BGR columns read (BGR1 to BGRn) and the upper
                     // clamp for price group ranges; strSumFil is a branch code whose stock rows
                     // are skipped and which ends every WINVPREI key.
                     int iMaxGroesse = einstellungen.getMaxGroesse();
                     string strSumFil = einstellungen.getSumZeiARTDAT();
                     // Scheme 1 bases the written-down value on EK; scheme 0 derives it from VK by
                     // removing a markup, for which a positive RohGewinnAufschlag replaces the
                     // markup computed from VK1 and EK. Any other scheme value leaves the
                     // written-down fields at 0.
                     int iVKType = param.InvBewSchema;
                     double dRohGewinn = param.RohGewinnAufschlag;

                     #region Erstelle Filter
                     // Welche Filialen sollen beruecksichtigt werden?
                     // Falls Filter vorhanden, dessen Filialen verwenden, sonst alle.
                     string[] strFilialen = null;
                     // An empty array means every valid branch counts; otherwise only the listed
                     // branch codes count.
                     if (filter != null)
                     {
                        strFilialen = filter.getFilialen();
                     }
                     else
                     {
                        // leeres Array
                        strFilialen = new string[0];
                     }
                     #endregion


                     // Bestand bekommen
                     DateTime dtBestDatum;
                     // hatBestand guaranteed a positive BestId, so getBewBestand returns an
                     // instance here; it is disposed right after its date is read. That date is
                     // the reference for pruefeErstEinsatz when WINV_ERST is set.
                     using (AI_InvBewBestand bestand = getBewBestand())
                     {
                        dtBestDatum = bestand.getBestDatum();
                     }

                     // Parameter: Erstinventur
                     bool bErstInv = DBMem.GetMemBool("INVENTUR.MEM", "WINV_ERST");

                     // Über den ganzen Bestand gehen
                     do
                     {
                        // Each outer iteration handles one article: either a single strSumFil row,
                        // skipped on its own, or all contiguous rows of one IARTNR, consumed by
                        // the inner loop or one of the skip loops.
                        string strFil = m_WINVBEST.GetStr("FILIALE");
                        if (strFil == strSumFil)
                        {
                           m_WINVBEST.HISSkip();
                           continue;
                        }

                        string strIArtNr = m_WINVBEST.GetStr("IARTNR");
                        // notify Event Arg Changed
                        if (this.EventArtikelChanged != null)
                        {
                           EventArgsArtikelChanged ea = new EventArgsArtikelChanged(strIArtNr);
                           this.EventArtikelChanged(this, ea);
                           // An abort from a handler returns false immediately; the finally block
                           // still disposes everything.
                           if (ea.m_bAbort)
                           {
                              return false;
                           }
                        }

                        // Merker-Filter pruefen
                        bool bMerkFilter = (slFltR_Merker.Count == 0);
                        // Merkers are combined with OR: the article passes if it is an element of
                        // any of them.
                        if (!bMerkFilter)
                        {
                           foreach(KeyValuePair<int,AI_Merker> kvp in slFltR_Merker)
                           {
                              if (kvp.Value.istElem(strIArtNr))
                              {
                                 bMerkFilter = true;
                                 break;
                              }
                           }
                        }


                        // Überprüfen ob Filter vorhanden ist
                        if (bMerkFilter)
                        {
                           // A null filter lets every article through.
                           if (filter == null || filter.filterArtikel(strIArtNr))
                           {
                              // With WINV_ERST set, an article for which pruefeErstEinsatz finds
                              // no entry dated before the stock date is skipped with all its rows.
                              // IARTNR is compared as integers, so padded and unpadded forms
                              // match; a non-numeric IARTNR throws FormatException.
                              if (bErstInv && !pruefeErstEinsatz(dtBestDatum))
                              {
                                 do
                                 {
                                    m_WINVBEST.HISSkip();
                                 } while (!m_WINVBEST.eof() &&
                                    m_WINVBEST.GetInt("ID") == getBestId() &&
                                    (m_WINVBEST.GetInt("IARTNR")) == Convert.ToInt32(strIArtNr));


                                 continue;
                              }
                              // Per-article price problem code; later assignments overwrite
                              // earlier ones and the final value becomes m_iPreisError.
                              int iError = 0;

                              #region Bewertungsstruct setzen
                              // A fresh struct per article, so every sum starts at 0.
                              ArtikelBewertung ab = new ArtikelBewertung();
                              ab.m_strIArtNr = String.Copy(strIArtNr);
                              #region Artikelnummer bekommen
                              // When the article cannot be loaded, the instance is replaced by an
                              // empty one so no data of the previous article leaks into this one;
                              // ArtikelNr and WarGrp stay null and the article is still valued.
                              if (artiArt == null)
                              {
                                 artiArt = new AI_Artikel();
                              }
                              //HD-2029: egal, ob Artikel gefunden wird.
                              //         nach Bewertung wird Art.Art. geprueft.
                              if (artiArt.loadWithIArtNr(strIArtNr))
                              {
                                 ab.m_strWarGrp   = artiArt.getWarGrp();
                                 ab.m_strArtikelNr = einstellungen.getArtikelMitMaske(artiArt.getArtikel_Nr());
                              }
                              else
                              {
                                 artiArt.Dispose();
                                 artiArt = new AI_Artikel();
                              }
                              #endregion

                              // House currency from the main mandant and user currency from the
                              // user mandant; both are the same for every article.
                              ab.m_strWaehrung = AI_Mandant.HauptMandantObj.getWaehrung();
                              ab.m_strBenuWaehrung = AI_Mandant.BenutzerMandantObj.getWaehrung();
                              #endregion

                              // Set per branch row below and tested before any price is read.
                              bool bQuerEqT    = false;

                              // Inner loop over the rows of this article, one per branch, until ID
                              // or IARTNR changes.
                              do
                              {
                                 #region Preise
                                 // falls noch keine preise vorhanden,
                                 // dann die preise im artstamm nehmen
                                 bool bPreisInExtraDatei = bPreisLaden;
                                 #endregion

                                 #region pruefe Filiale
                                 // The branch's mandant selects the price rows and price groups;
                                 // an unknown branch or an empty mandant falls back to the main
                                 // mandant.
                                 strFil = m_WINVBEST.GetStr("FILIALE");
                                 // falls alles passt, dann die fil.pr holen
                                 AI_Filiale fil = AI_Filiale.getObject(strFil);
                                 // feststellen welcher mandant zur filiale gehört
                                 string strMandantHolder = String.Empty;
                                 if (fil != null && fil.istGueltig())
                                 {
                                    strMandantHolder = fil.getMandant().Trim();
                                 }
                                 if (strMandantHolder == String.Empty)
                                 {
                                    strMandantHolder = AI_Mandant.getHauptMandant();
                                 }
                                 bQuerEqT = false;

                                 // A row counts if its branch is valid when no branch list exists,
                                 // or listed otherwise, and in both cases only when its mandant is
                                 // in vStrMandanten, if that list is given.
                                 if (strFilialen.Length == 0)
                                 {
                                    // ohne Filialauswahl zaehlt jede gueltige Filiale
                                    if (fil != null && fil.istGueltig())
                                    {
                                       bQuerEqT = true;
                                    }
                                 }
                                 else
                                 {
                                    // Linear search that stops at the first matching branch code.
                                    for (int i=0; !bQuerEqT && i < strFilialen.Length; i++)
                                    {
                                       if (strFilialen[i] == strFil)
                                       {
                                          bQuerEqT = true;
                                       }
                                    }
                                 }

                                 if (bQuerEqT)
                                 {
                                    // The == true comparison does not change the meaning: rows are
                                    // excluded when the mandant is not in the list.
                                    if (vStrMandanten!=null && !vStrMandanten.Contains(strMandantHolder) == true)
                                    {
                                       bQuerEqT = false;
                                    }
                                 }
                                 #endregion

                                 #region Preis Laden

                                 // Falls Kommissionsartikel, an dieser Stelle ueberspringen
                                 if (bQuerEqT && !param.istKommissionsartikel(artiArt))
                                 {
                                    // ========= Ueberpruefen der Preise ==========
                                    // SUCHE ==> Id, MANDANT (bzw. "00"), IARTNR
                                    if (bPreisInExtraDatei)
                                    {
                                       // Price row key: zero-padded PreisId + mandant + IARTNR +
                                       // strSumFil, retried with mandant key "00". If both seeks
                                       // fail, iError becomes 1 and only this branch row is priced
                                       // from the article master, since bPreisInExtraDatei is
                                       // recomputed for every row.
                                       strIdFmt = String.Format("{{0:D0{0}}}", m_WINVPREI.GetFeldLen("ID"));
                                       if (m_WINVPREI.HISSeek(String.Format(strIdFmt, getPreisId()) + strMandantHolder + strIArtNr + strSumFil) != DBCode.__r4success &&
                                           m_WINVPREI.HISSeek(String.Format(strIdFmt, getPreisId()) + "00" + strIArtNr + strSumFil) != DBCode.__r4success)
                                       {
                                          iError = 1;
                                          bPreisInExtraDatei = false;
                                       }
                                    }
                                    // strWaehr is the currency of the VK prices and
                                    // strWaehrMischFil that of the EK values; both start as the
                                    // row's WAEHRUNG and diverge when a fallback takes values from
                                    // a price group.
                                    string strWaehr=string.Empty, strWaehrMischFil =string.Empty;
                                    if (bPreisInExtraDatei)
                                    {
                                       // FILIALE and MANDANT of the found row bound the read loop:
                                       // it runs while ID, IARTNR, FILIALE and MANDANT stay the
                                       // same.
                                       string strVErk = m_WINVPREI.GetStr("FILIALE");
                                       string strMdt = m_WINVPREI.GetStr("MANDANT");
                                       int iGruppe = 0;
                                       #region lies Preise
                                       // Processes each GRUPPE once: a row whose GRUPPE equals the
                                       // previously processed one is skipped. iGruppe starts at 0,
                                       // so a first row with GRUPPE 0 is skipped too. Example:
                                       // groups 1, 1, 2 process the first and third rows.
                                       do
                                       {
                                          if (iGruppe == m_WINVPREI.GetInt("GRUPPE"))
                                          {
                                             m_WINVPREI.HISSkip();
                                          }
                                          else
                                          {
                                             iGruppe = m_WINVPREI.GetInt("GRUPPE");
                                             //-------- bestimmte Bestände aufsummieren ---------
                                             int iBestSum = 0, iBestGes = 0;
                                             int iGrWert;
                                             AI_PreisGrp artiPrGr1 = null;
                                             try
                                             {
                                                /* Prüft, ob die zu s. Bestandsbuchung gehörende Gruppe von der Gruppe aus
                                                 * dem Preiseintrag enthalten ist. Wird die Gruppe aus dem Preiseintrag
                                                 * "generalisiert", spricht man hier von einem "Bereich".
                                                 * z.B.: Bestandsspalte: Gruppe 2. Preiseintraggruppe 1 bis 5..
                                                 */
                                                int iVon = m_WINVPREI.GetInt("GRVON");
                                                // The price row's group range is clamped to
                                                // 1..iMaxGroesse; GRVON 0 and GRBIS 99 with
                                                // iMaxGroesse 20 cover groups 1 to 20.
                                                if (iVon < 1)
                                                {
                                                   iVon = 1;
                                                }
                                                int iBis  = m_WINVPREI.GetInt("GRBIS");
                                                if (iBis > iMaxGroesse)
                                                {
                                                   iBis  = iMaxGroesse;
                                                }
                                                // iBestSum adds the quantities inside the range,
                                                // iBestGes all counted quantities of the row.
                                                // Example: BGR1 3, BGR2 -1, BGR3 2, range 2..3: with
                                                // minus stock allowed iBestSum 1 and iBestGes 4,
                                                // without it iBestSum 2 and iBestGes 5.
                                                for (int g = 1; g <= iMaxGroesse; g++)
                                                {
                                                   iGrWert = m_WINVBEST.GetInt (String.Format("BGR{0}", g));
                                                   if (iGrWert > 0 ||
                                                      (iGrWert < 0 && bMinusBestand))
                                                   {
                                                      if (g >= iVon && g <= iBis)
                                                      {
                                                         iBestSum += iGrWert;
                                                      }
                                                      iBestGes += iGrWert;
                                                   }
                                                }

                                                // A group without quantity contributes nothing;
                                                // prices are only looked up when something is
                                                // counted.
                                                if (iBestSum != 0)
                                                {
                                                   strWaehr = m_WINVPREI.GetTrim("WAEHRUNG");
                                                   strWaehrMischFil = strWaehr;

                                                   #region hole Preise
                                                   // dEK/dMEK are the EK basis for the written-down
                                                   // values, dMEKB/dMEKN the mixed values summed into
                                                   // the EKM fields.
                                                   double dEK = 0.0, dMEK = 0.0;
                                                   double dMEKB = 0.0, dMEKN = 0.0;

                                                   dMEKB = m_WINVPREI.GetDouble("MEKB");
                                                   dMEKN = m_WINVPREI.GetDouble("MEKN");

                                                   // With scheme 1 and InvMischEK the mixed values are
                                                   // the EK basis. A missing MEKN is taken from
                                                   // getMischEKN, and iError records how far the
                                                   // fallback got: 2 started, 3 no price group, 4 price
                                                   // group also without value.
                                                   if (iVKType == 1 && param.InvMischEK)
                                                   {
                                                      dEK  = dMEKB;
                                                      dMEK = dMEKN;
                                                      if (dMEK <= 0)
                                                      {
                                                         iError = 2;
                                                         // The price group object is created at most once per
                                                         // price row and disposed in the finally block.
                                                         if (artiPrGr1 == null)
                                                         {
                                                            artiPrGr1 = new AI_PreisGrp(strMandantHolder, strIArtNr, m_WINVPREI.GetInt("GRUPPE"));
                                                         }
                                                         if (!artiPrGr1.IstPersistent)
                                                         {
                                                            iError = 3;    // bei Fehler
                                                         }
                                                         else
                                                         {
                                                            dMEK = artiPrGr1.getMischEKN();
                                                            dMEKN = dMEK;
                                                            if (dMEK <= 0)
                                                            {
                                                               iError = 4;    // wenn schon vorher 0
                                                            }
                                                            // Values taken from a price group are treated as the
                                                            // mandant's currency, so strWaehrMischFil switches
                                                            // to it when the mandant has one.
                                                            AI_Mandant mdt = AI_Mandant.getObject(strMandantHolder);
                                                            if (mdt.istGueltig() && mdt.getWaehrung().Trim() != String.Empty)
                                                            {
                                                               strWaehrMischFil = mdt.getWaehrung().Trim();
                                                            }
                                                         }
                                                      }
                                                      // A missing gross value is filled from getMischEKB
                                                      // without changing iError.
                                                      if (dEK <= 0)
                                                      {
                                                         if (artiPrGr1 == null)
                                                         {
                                                            artiPrGr1 = new AI_PreisGrp(strMandantHolder, strIArtNr, m_WINVPREI.GetInt("GRUPPE"));
                                                         }
                                                         if (artiPrGr1.IstPersistent)
                                                         {
                                                            dEK   = artiPrGr1.getMischEKB();
                                                            dMEKB = dEK;
                                                            AI_Mandant mdt = AI_Mandant.getObject(strMandantHolder);
                                                            if (mdt.istGueltig() && mdt.getWaehrung().Trim() != String.Empty)
                                                            {
                                                               strWaehrMischFil = mdt.getWaehrung().Trim();
                                                            }
                                                         }
                                                      }
                                                   }
                                                   // EK Test an abhaengigkeiten Aufschlag / VKPreisType
                                                   else
                                                   {
                                                      // Otherwise EKBRUTTO and EKNETTO are the basis;
                                                      // errors are only recorded when EK matters, that is
                                                      // in scheme 1 or in scheme 0 without a positive
                                                      // dRohGewinn.
                                                      dEK  = m_WINVPREI.GetDouble("EKBRUTTO");
                                                      dMEK = m_WINVPREI.GetDouble("EKNETTO");
                                                      if (dMEK <= 0)
                                                      {
                                                         if (iVKType==1)
                                                         {
                                                            iError = 2;
                                                         }
                                                         else if (iVKType == 0 && dRohGewinn <= 0)
                                                         {
                                                            iError = 2;
                                                         }
                                                         if (artiPrGr1 == null)
                                                         {
                                                            artiPrGr1 = new AI_PreisGrp(strMandantHolder, strIArtNr, m_WINVPREI.GetInt("GRUPPE"));
                                                         }
                                                         if (!artiPrGr1.IstPersistent)
                                                         {
                                                            if (iVKType==1)
                                                            {
                                                               iError = 3;    // bei Fehler
                                                            }
                                                            else if (iVKType == 0 && dRohGewinn <= 0)
                                                            {
                                                               iError = 3;    // bei Fehler
                                                            }
                                                         }
                                                         else
                                                         {
                                                            // Net EK from the price group via getEKNetto(false);
                                                            // dMEKN is not updated here.
                                                            dMEK = artiPrGr1.getEKNetto(false);
                                                            if (dMEK <= 0)
                                                            {
                                                               if (iVKType==1)
                                                               {
                                                                  iError = 4;    // wenn schon vorher 0
                                                               }
                                                               else if (iVKType == 0 && dRohGewinn <= 0)
                                                               {
                                                                  iError = 4;    // wenn schon vorher 0
                                                               }
                                                            }
                                                            AI_Mandant mdt = AI_Mandant.getObject(strMandantHolder);
                                                            if (mdt.istGueltig() && mdt.getWaehrung().Trim() != String.Empty)
                                                            {
                                                               strWaehrMischFil = mdt.getWaehrung().Trim();
                                                            }
                                                         }
                                                      }
                                                      // A missing gross EK is taken from getEKPreis; dMEKB
                                                      // is not updated here.
                                                      if (dEK <= 0)
                                                      {
                                                         if (artiPrGr1 == null)
                                                         {
                                                            artiPrGr1 = new AI_PreisGrp(strMandantHolder, strIArtNr, m_WINVPREI.GetInt("GRUPPE"));
                                                         }
                                                         if (artiPrGr1.IstPersistent)
                                                         {
                                                            dEK = artiPrGr1.getEKPreis();
                                                            AI_Mandant mdt = AI_Mandant.getObject(strMandantHolder);
                                                            if (mdt.istGueltig() && mdt.getWaehrung().Trim() != String.Empty)
                                                            {
                                                               strWaehrMischFil = mdt.getWaehrung().Trim();
                                                            }
                                                         }
                                                      }
                                                   }

                                                   // ============== hole VK ==========

                                                   int iOldRec = 0;
                                                   // In scheme 0 the VK is looked up in the
                                                   // branch-specific row (key extended by strFil and
                                                   // GRUPPE). If it is not found the pointer returns to
                                                   // the mandant row; either way VK and VK1 are read
                                                   // from the current record.
                                                   if (iVKType == 0)
                                                   {
                                                      iOldRec = m_WINVPREI.recNo();
                                                      if (m_WINVPREI.HISSeek (String.Format(strIdFmt, getPreisId()) + strMandantHolder + strIArtNr + strFil + m_WINVPREI.GetStr("GRUPPE")) != DBCode.__r4success)
                                                      {
                                                         m_WINVPREI.go (iOldRec);
                                                      }
                                                      else
                                                      {
                                                         strWaehr = m_WINVPREI.GetTrim("WAEHRUNG");
                                                         // An empty row currency falls back to the row
                                                         // mandant's currency, then to strWaehrMischFil.
                                                         if (strWaehr == String.Empty)
                                                         {
                                                            AI_Mandant m = AI_Mandant.getObject(m_WINVPREI.GetStr("MANDANT"));
                                                            if (m.istGueltig() && m.getWaehrung().Trim() != String.Empty)
                                                            {
                                                               strWaehr = m.getWaehrung().Trim();
                                                            }
                                                            else
                                                            {
                                                               strWaehr = strWaehrMischFil;
                                                            }
                                                         }
                                                      }
                                                   }
                                                   double dVK    = m_WINVPREI.GetDouble("VK");
                                                   double dVK1   = m_WINVPREI.GetDouble("VK1");
                                                   // Returns to the original row so the group loop
                                                   // continues from it; iOldRec stays 0 outside scheme
                                                   // 0.
                                                   if (iOldRec > 0)
                                                   {
                                                      m_WINVPREI.go (iOldRec);
                                                   }

                                                   // A missing VK is filled from the price group's
                                                   // active price; iError is only set in scheme 0,
                                                   // where VK is the basis.
                                                   if (dVK <= 0.0)
                                                   {
                                                      if (iVKType==0)
                                                      {
                                                         iError = 2;
                                                      }
                                                      if (artiPrGr1 == null)
                                                      {
                                                         artiPrGr1 = new AI_PreisGrp(strMandantHolder, strIArtNr, m_WINVPREI.GetInt("GRUPPE"));
                                                      }
                                                      if (!artiPrGr1.IstPersistent)
                                                      {
                                                         if (iVKType==0)
                                                         {
                                                            iError = 3;    // bei Fehler
                                                         }
                                                      }
                                                      else
                                                      {
                                                         dVK = artiPrGr1.getAktivPreisWert();
                                                         if (dVK <= 0.0 && iVKType==0)
                                                         {
                                                            iError = 4;    // wenn schon vorher 0
                                                         }
                                                         AI_Mandant m = AI_Mandant.getObject(strMandantHolder);
                                                         if (m.istGueltig() && m.getWaehrung().Trim() != String.Empty)
                                                         {
                                                            strWaehr = m.getWaehrung().Trim();
                                                         }
                                                      }
                                                   }
                                                   #endregion hole Preise


                                                   #region Aufsummieren
                                                   // Adds this group's quantity, then unit price times
                                                   // iBestSum in both currencies. Example: VK 10,
                                                   // iBestSum 3, all currencies equal: 30 is added to
                                                   // m_dVKAktiv and m_dVKAktivBenuWaehr.
                                                   ab.m_iMenge    += iBestSum;

                                                   // dVKNeu and dVK1Neu keep the user-currency prices;
                                                   // scheme 0 below also derives its markup from
                                                   // dVK1Neu.
                                                   double dVKNeu  = dVK;
                                                   double dVK1Neu = dVK1;

                                                   // The VK prices are passed to
                                                   // AI_Waehrung.holeHausBetrag with strWaehr and the
                                                   // user currency when these differ.
                                                   if (ab.m_strBenuWaehrung.CompareTo(strWaehr) != 0)
                                                   {
                                                      dVKNeu  = AI_Waehrung.holeHausBetrag(dVK , strWaehr, ab.m_strBenuWaehrung);
                                                      dVK1Neu = AI_Waehrung.holeHausBetrag(dVK1, strWaehr, ab.m_strBenuWaehrung);
                                                   }

                                                   // in die Benutzerwaehrung
                                                   ab.m_dVKAktivBenuWaehr += dVKNeu  * iBestSum;
                                                   ab.m_dVK1BenuWaehr     += dVK1Neu * iBestSum;

                                                   // When house and user currency are equal the
                                                   // user-currency value is reused; otherwise the
                                                   // original is converted separately into the house
                                                   // currency. dVK and dVK1 are overwritten here and
                                                   // used in that form by the scheme 0 house-currency
                                                   // values below.
                                                   if (ab.m_strWaehrung.CompareTo(ab.m_strBenuWaehrung) == 0)
                                                   {
                                                      // in die Hauswaehrung auf direktem Weg
                                                      ab.m_dVKAktiv += dVKNeu  * iBestSum;
                                                      ab.m_dVK1     += dVK1Neu * iBestSum;
                                                   }
                                                   else
                                                   {
                                                      // in die Hauswaehrung ueber die Benutzerwaehrung
                                                      if (ab.m_strWaehrung.CompareTo(strWaehr) != 0)
                                                      {
                                                         dVK  = AI_Waehrung.holeHausBetrag(dVK , strWaehr, ab.m_strWaehrung);
                                                         dVK1 = AI_Waehrung.holeHausBetrag(dVK1, strWaehr, ab.m_strWaehrung);
                                                      }
                                                      ab.m_dVKAktiv += dVK  * iBestSum;
                                                      ab.m_dVK1     += dVK1 * iBestSum;
                                                   }

                                                   // The dTd values hold EK in user currency; when
                                                   // house and user currency differ, the originals dEK,
                                                   // dMEK, dMEKB and dMEKN are overwritten with
                                                   // house-currency values below and used in that form
                                                   // by the scheme 1 house-currency sums.
                                                   double dTdEK   = dEK;
                                                   double dTdMEK  = dMEK;
                                                   double dTdTMEK = dMEKB;
                                                   double dTdTMEN = dMEKN;

                                                   // Conversion uses strWaehrMischFil, the currency the
                                                   // EK values came in, not the VK currency.
                                                   if (ab.m_strBenuWaehrung.CompareTo(strWaehrMischFil) != 0)
                                                   {
                                                      dTdEK   = AI_Waehrung.holeHausBetrag(dEK  , strWaehrMischFil, ab.m_strBenuWaehrung);
                                                      dTdMEK  = AI_Waehrung.holeHausBetrag(dMEK , strWaehrMischFil, ab.m_strBenuWaehrung);
                                                      dTdTMEK = AI_Waehrung.holeHausBetrag(dMEKB, strWaehrMischFil, ab.m_strBenuWaehrung);
                                                      dTdTMEN = AI_Waehrung.holeHausBetrag(dMEKN, strWaehrMischFil, ab.m_strBenuWaehrung);
                                                   }

                                                   // in die Benutzerwaehrung
                                                   ab.m_dEKBBenuWaehr  += dTdEK   * iBestSum;
                                                   ab.m_dEKNBenuWaehr  += dTdMEK  * iBestSum;
                                                   ab.m_dEKMBBenuWaehr += dTdTMEK * iBestSum;
                                                   ab.m_dEKMNBenuWaehr += dTdTMEN * iBestSum;

                                                   if (ab.m_strWaehrung.CompareTo(ab.m_strBenuWaehrung) == 0)
                                                   {
                                                      // in die Hauswaehrung auf direktem Weg
                                                      ab.m_dEKB  += dTdEK   * iBestSum;
                                                      ab.m_dEKN  += dTdMEK  * iBestSum;
                                                      ab.m_dEKMB += dTdTMEK * iBestSum;
                                                      ab.m_dEKMN += dTdTMEN * iBestSum;
                                                   }
                                                   else
                                                   {
                                                      // in die Hauswaehrung ueber die Benutzerwaehrung
                                                      if (ab.m_strWaehrung.CompareTo(strWaehrMischFil) != 0)
                                                      {
                                                         dEK   = AI_Waehrung.holeHausBetrag(dEK  , strWaehrMischFil, ab.m_strWaehrung);
                                                         dMEK  = AI_Waehrung.holeHausBetrag(dMEK , strWaehrMischFil, ab.m_strWaehrung);
                                                         dMEKB = AI_Waehrung.holeHausBetrag(dMEKB, strWaehrMischFil, ab.m_strWaehrung);
                                                         dMEKN = AI_Waehrung.holeHausBetrag(dMEKN, strWaehrMischFil, ab.m_strWaehrung);
                                                      }
                                                      ab.m_dEKB  += dEK    * iBestSum;
                                                      ab.m_dEKN  += dMEK   * iBestSum;
                                                      ab.m_dEKMB += dMEKB  * iBestSum;
                                                      ab.m_dEKMN += dMEKN  * iBestSum;
                                                   }

                                                   // berechne den Artikelabschlag---Mit Einzel- oder ohne Einzelabschlag
                                                   double dArtAbwert = 0;
                                                   // The per-article percentage from WINVARTI wins when
                                                   // requested and present; otherwise the parameter set
                                                   // computes it from Stichtag, article and iBestGes,
                                                   // the row's total counted quantity over all groups
                                                   // rather than only the range.
                                                   if (bMitEinzelbewertung && seekWINVARTI (strIArtNr) == DBCode.__r4success)
                                                   {
                                                      dArtAbwert = m_WINVARTI.GetDouble("ABWERTUNG");
                                                   }
                                                   else
                                                   {
                                                      dArtAbwert = param.getAbschlagProz(getStichtag(), artiArt, iBestGes);
                                                   }

                                                   if(iVKType == 1)
                                                   {
                                                      // EK - Tage Wert nach Artikel - Abschlagsbestimmung
                                                      if (dArtAbwert <= 0)
                                                      {
                                                         // Scheme 1 without write-down adds the EK values
                                                         // unchanged as written-down values.
                                                         ab.m_dTWBBenuWaehr += dTdEK  * iBestSum;
                                                         ab.m_dTWNBenuWaehr += dTdMEK * iBestSum;

                                                         if (ab.m_strWaehrung.CompareTo(ab.m_strBenuWaehrung) == 0)
                                                         {
                                                            ab.m_dTWB += dTdEK  * iBestSum;
                                                            ab.m_dTWN += dTdMEK * iBestSum;
                                                         }
                                                         else
                                                         {
                                                            ab.m_dTWB += dEK  * iBestSum;
                                                            ab.m_dTWN += dMEK * iBestSum;
                                                         }
                                                      }
                                                      else
                                                      {
                                                         // Reduction by percentage: EK 50 with 20 percent
                                                         // gives 50 - 10 = 40 per piece, times iBestSum 3
                                                         // adds 120.
                                                         double dEKSumME = (dTdEK  - (dTdEK  * dArtAbwert / 100));
                                                         double dMEKSumME = (dTdMEK - (dTdMEK * dArtAbwert / 100));

                                                         ab.m_dTWBBenuWaehr += dEKSumME  * iBestSum;
                                                         ab.m_dTWNBenuWaehr += dMEKSumME * iBestSum;

                                                         // The house-currency values are recomputed from the
                                                         // house-currency EK when the two currencies differ.
                                                         if (ab.m_strWaehrung.CompareTo(ab.m_strBenuWaehrung) != 0)
                                                         {
                                                            dEKSumME = (dEK  - (dEK * dArtAbwert  / 100));
                                                            dMEKSumME = (dMEK - (dMEK * dArtAbwert / 100));
                                                         }
                                                         ab.m_dTWB += dEKSumME  * iBestSum;
                                                         ab.m_dTWN += dMEKSumME * iBestSum;
                                                      }
                                                   }
                                                   #region Verkaufspreistyp
                                                   else if(iVKType==0)
                                                   {
                                                      // Scheme 0 markup percentage: dRohGewinn when
                                                      // positive, else (VK1 - EK) / EK * 100 in user
                                                      // currency. Example: VK1 150, EK 100 gives 50; VK
                                                      // 120 / 1.5 = 80, and a 10 percent write-down leaves
                                                      // 72 per piece. With EK 0 the double division yields
                                                      // infinity or NaN instead of throwing.
                                                      double dRohAbwert = 0;
                                                      if (dRohGewinn > 0)
                                                      {
                                                         dRohAbwert = dRohGewinn;
                                                      }
                                                      else if (dVK1Neu > 0)
                                                      {
                                                         if (dTdMEK >= 0.0)
                                                         {
                                                            dRohAbwert = (dVK1Neu-dTdMEK)/dTdMEK*100;
                                                         }
                                                      }
                                                      else if (dTdMEK >= 0.0)
                                                      {
                                                         // Without VK1 the value is read from the article
                                                         // master via getVK1 and converted into user
                                                         // currency; iError follows the same 2, 3, 4
                                                         // progression as above.
                                                         string strWaehrVK1 = String.Copy (strWaehr);
                                                         double dMVK1 = 0;
                                                         iError = 2;
                                                         if (artiPrGr1 == null)
                                                         {
                                                            artiPrGr1 = new AI_PreisGrp(strMandantHolder, strIArtNr, m_WINVPREI.GetInt("GRUPPE"));
                                                         }
                                                         if (!artiPrGr1.IstPersistent)
                                                         {
                                                            iError = 3;    // bei Fehler
                                                         }
                                                         else
                                                         {
                                                            dMVK1 = getVK1 (artiArt, artiPrGr1, strFil, ref strWaehrVK1);
                                                            if (dMVK1 <= 0)
                                                            {
                                                               iError = 4;    // wenn schon vorher 0
                                                            }
                                                            else
                                                            {
                                                               if (strWaehrVK1 == String.Empty)
                                                               {
                                                                  strWaehrVK1 = strWaehr;
                                                               }
                                                               if (ab.m_strBenuWaehrung.CompareTo(strWaehrVK1) != 0)
                                                               {
                                                                  dMVK1 = AI_Waehrung.holeHausBetrag(dMVK1, strWaehrVK1, ab.m_strBenuWaehrung);
                                                               }
                                                               dRohAbwert = (dMVK1-dTdMEK)/dTdMEK*100;
                                                            }
                                                         }
                                                      }
                                                      //rechne jetzt vom VKP den Rohaufschlag wieder herunter
                                                      double _dVKNeuRohAufschlZurueck =
                                                         dVKNeu / (1 + dRohAbwert / 100.0);

                                                      // EK - Tage Wert nach Artikel - Abschlagsbestimmung
                                                      if (dArtAbwert <= 0)
                                                      {
                                                         // Scheme 0 only fills the N written-down fields. The
                                                         // house-currency value is recomputed from the
                                                         // house-currency dVK when the currencies differ.
                                                         ab.m_dTWNBenuWaehr += _dVKNeuRohAufschlZurueck * iBestSum;

                                                         if (ab.m_strWaehrung.CompareTo(ab.m_strBenuWaehrung) != 0)
                                                         {
                                                            _dVKNeuRohAufschlZurueck = dVK / (1 + dRohAbwert / 100.0);
                                                         }
                                                         ab.m_dTWN += _dVKNeuRohAufschlZurueck * iBestSum;
                                                      }
                                                      else
                                                      {
                                                         double dTmp = (_dVKNeuRohAufschlZurueck - (_dVKNeuRohAufschlZurueck * dArtAbwert / 100));
                                                         ab.m_dTWNBenuWaehr += (dTmp) * iBestSum;

                                                         if (ab.m_strWaehrung.CompareTo(ab.m_strBenuWaehrung) != 0)
                                                         {
                                                            _dVKNeuRohAufschlZurueck = dVK / (1 + dRohAbwert / 100.0);
                                                            dTmp = (_dVKNeuRohAufschlZurueck - (_dVKNeuRohAufschlZurueck * dArtAbwert / 100));
                                                         }
                                                         ab.m_dTWN += (dTmp) * iBestSum;
                                                      }
                                                   }
                                                   #endregion Verkaufspreistyp
                                                   #endregion Aufsummieren
                                                }
                                             }
                                             finally
                                             {
                                                // Disposes the price group created for this price
                                                // row.
                                                if (artiPrGr1 != null)
                                                {
                                                   artiPrGr1.Dispose();
                                                }
                                             }

                                             // Advances after a processed group; repeated groups
                                             // are advanced by the skip branch above.
                                             m_WINVPREI.HISSkip();
                                          }

                                          // Stops at eof or when ID, IARTNR or FILIALE differ from
                                          // the starting row; the while condition stops on a
                                          // different MANDANT.
                                          if (m_WINVPREI.eof() || m_WINVPREI.GetInt("ID") != getPreisId() ||
                                              m_WINVPREI.GetStr("IARTNR") != strIArtNr ||
                                              m_WINVPREI.GetStr("FILIALE") != strVErk)
                                          {
                                             break;
                                          }
                                       } while (m_WINVPREI.GetStr("MANDANT") == strMdt);
                                       #endregion lies Preise
                                    }
                                    else if (!artiArt.IstPersistent())
                                    {
                                       // No extra price and no article master: code 5, and the row
                                       // adds nothing.
                                       iError = 5;
                                    }
                                    else
                                    {
                                       #region Preise aus dem Artikelstamm
                                       // Master prices: each price group of the article is valued
                                       // over its own GrVon..GrBis range, which unlike the
                                       // WINVPREI path is not clamped; no price groups gives code
                                       // 5.
                                       AI_PreisGrp [] ArtiPrGr = artiArt.getPreisGrp();
                                       if (ArtiPrGr.Length == 0)
                                       {
                                          iError = 5;
                                       }

                                       foreach (AI_PreisGrp aPrGr in ArtiPrGr)
                                       {
                                          /* Prüft, ob die zu s. Bestandsbuchung gehörende Gruppe von der Gruppe aus
                                          * dem Preiseintrag enthalten ist.
                                          */

                                          //-------- bestimmte Bestände aufsummieren ---------
                                          int iBestSum = 0, iBestGes = 0;
                                          for (int g = 1; g <= iMaxGroesse; g++)
                                          {
                                             int iVal = m_WINVBEST.GetInt (String.Format ("BGR{0}", g));
                                             if (iVal > 0 ||
                                                (iVal < 0 && bMinusBestand))
                                             {
                                                if (g >= aPrGr.getGrVon() && g <= aPrGr.getGrBis())
                                                {
                                                   iBestSum += iVal;
                                                }
                                                iBestGes += iVal;
                                             }
                                          }


                                          if (iBestSum != 0)
                                          {
                                             // gefunden
                                             AI_PreisGrp prGr = null;
                                             // With one mandant the article's own price group is
                                             // used. Otherwise the mandant-specific group is
                                             // loaded into the reused artiPrGr, reused directly
                                             // when it already holds the same mandant, article and
                                             // group, and the article's group is the fallback; the
                                             // group string must be numeric for Convert.ToInt32.
                                             if (AI_Mandant.AnzMandanten == 1)
                                             {
                                                prGr = aPrGr;
                                             }
                                             else
                                             {
                                                if (artiPrGr == null)
                                                {
                                                   artiPrGr = new AI_PreisGrp();
                                                }
                                                if (artiPrGr.istGueltig   &&
                                                    artiPrGr.getMandant() == strMandantHolder &&
                                                    artiPrGr.getIArtNr()  == strIArtNr        &&
                                                    artiPrGr.getGruppe().Trim() == aPrGr.getGruppe().Trim())
                                                {
                                                   prGr = artiPrGr;
                                                }
                                                else if (aPrGr.getGruppe().Trim() != String.Empty &&
                                                   artiPrGr.loadPreisGrp(strMandantHolder,
                                                         strIArtNr, Convert.ToInt32(aPrGr.getGruppe().Trim())))
                                                {
                                                   prGr = artiPrGr;
                                                }
                                                else
                                                {
                                                   prGr = aPrGr;
                                                }
                                             }

                                             // All values of this group are taken in the group's
                                             // getMWaehrung currency.
                                             strWaehr = prGr.getMWaehrung();
                                             strWaehrMischFil = strWaehr;

                                             // hole Preise
                                             double dEK = 0.0, dMEK = 0.0,
                                                dMEKB = 0.0, dMEKN = 0.0;

                                             dMEKB = prGr.getMischEKB();
                                             dMEKN = prGr.getMischEKN();

                                             // Falls aus den Einstellungen VKType 1 dann hole
                                             // den MischEK
                                             if (iVKType==1 && param.InvMischEK)
                                             {
                                                // Scheme 1 with InvMischEK uses the mixed values;
                                                // otherwise getEKPreis and getRedSkonto supply EK
                                                // and net EK.
                                                dEK  = dMEKB;
                                                dMEK = dMEKN;
                                             }
                                             else
                                             {
                                                dEK  = prGr.getEKPreis();
                                                dMEK = prGr.getRedSkonto();
                                             }
                                             // ============== hole VK ==========

                                             double   dVK =  0.0,
                                                dVK1=  0.0;

                                             // In scheme 0 VK comes from getVkPreise for the
                                             // branch and the group's start, which returns the
                                             // 1-based column of the active price; column 0 is
                                             // VK1. The indexing relies on a return value of at
                                             // least 1.
                                             if (iVKType==0)
                                             {
                                                strWaehr = string.Empty;
                                                double [] dArrPreise = new double [MiroRo.Misc.AI_Einstellungen.AnzahlPreise];
                                                int iPreis =artiArt.getVkPreise(strFil, prGr.getGrVon(), out strWaehr, out dArrPreise);
                                                dVK  = dArrPreise [iPreis - 1];
                                                dVK1 = dArrPreise [0];
                                             }
                                             else
                                             {
                                                dVK = prGr.getAktivPreisWert();
                                                dVK1 = prGr.getVK1();
                                             }

                                             #region Aufsummieren
                                             ab.m_iMenge += iBestSum;

                                             double dVKNeu  = dVK;
                                             double dVK1Neu = dVK1;

                                             if (ab.m_strBenuWaehrung.CompareTo(strWaehr) != 0)
                                             {
                                                dVKNeu  = AI_Waehrung.holeHausBetrag(dVK , strWaehr, ab.m_strBenuWaehrung);
                                                dVK1Neu = AI_Waehrung.holeHausBetrag(dVK1, strWaehr, ab.m_strBenuWaehrung);
                                             }

                                             // in die Benutzerwaehrung
                                             ab.m_dVKAktivBenuWaehr += dVKNeu  * iBestSum;
                                             ab.m_dVK1BenuWaehr     += dVK1Neu * iBestSum;

                                             if (ab.m_strWaehrung.CompareTo(ab.m_strBenuWaehrung) == 0)
                                             {
                                                // in die Hauswaehrung auf direktem Weg
                                                ab.m_dVKAktiv += dVKNeu  * iBestSum;
                                                ab.m_dVK1     += dVK1Neu * iBestSum;
                                             }
                                             else
                                             {
                                                // in die Hauswaehrung ueber die Benutzerwaehrung
                                                if (ab.m_strWaehrung.CompareTo(strWaehr) != 0)
                                                {
                                                   dVK  = AI_Waehrung.holeHausBetrag(dVK , strWaehr, ab.m_strWaehrung);
                                                   dVK1 = AI_Waehrung.holeHausBetrag(dVK1, strWaehr, ab.m_strWaehrung);
                                                }
                                                ab.m_dVKAktiv      += dVK  * iBestSum;
                                                ab.m_dVK1          += dVK1 * iBestSum;
                                             }

                                             double dTdEK   = dEK;
                                             double dTdMEK  = dMEK;
                                             double dTdTMEK = dMEKB;
                                             double dTdTMEN = dMEKN;

                                             // Same currency handling as in the WINVPREI path,
                                             // from strWaehrMischFil into user and house currency.
                                             if (ab.m_strBenuWaehrung.CompareTo(strWaehrMischFil) != 0)
                                             {
                                                dTdEK   = AI_Waehrung.holeHausBetrag(dEK  , strWaehrMischFil, ab.m_strBenuWaehrung);
                                                dTdMEK  = AI_Waehrung.holeHausBetrag(dMEK , strWaehrMischFil, ab.m_strBenuWaehrung);
                                                dTdTMEK = AI_Waehrung.holeHausBetrag(dMEKB, strWaehrMischFil, ab.m_strBenuWaehrung);
                                                dTdTMEN = AI_Waehrung.holeHausBetrag(dMEKN, strWaehrMischFil, ab.m_strBenuWaehrung);
                                             }

                                             // in die Benutzerwaehrung
                                             ab.m_dEKBBenuWaehr  += dTdEK  * iBestSum;
                                             ab.m_dEKNBenuWaehr  += dTdMEK * iBestSum;
                                             ab.m_dEKMBBenuWaehr += dTdTMEK * iBestSum;
                                             ab.m_dEKMNBenuWaehr += dTdTMEN * iBestSum;

                                             if (ab.m_strWaehrung.CompareTo(ab.m_strBenuWaehrung) == 0)
                                             {
                                                // in die Hauswaehrung auf direktem Weg
                                                ab.m_dEKB   += dTdEK  * iBestSum;
                                                ab.m_dEKN   += dTdMEK * iBestSum;
                                                ab.m_dEKMB  += dTdTMEK * iBestSum;
                                                ab.m_dEKMN  += dTdTMEN * iBestSum;
                                             }
                                             else
                                             {
                                                // in die Hauswaehrung ueber die Benutzerwaehrung
                                                if (ab.m_strWaehrung.CompareTo(strWaehrMischFil) != 0)
                                                {
                                                   dEK   = AI_Waehrung.holeHausBetrag(dEK  , strWaehrMischFil, ab.m_strWaehrung);
                                                   dMEK  = AI_Waehrung.holeHausBetrag(dMEK , strWaehrMischFil, ab.m_strWaehrung);
                                                   dMEKB = AI_Waehrung.holeHausBetrag(dMEKB, strWaehrMischFil, ab.m_strWaehrung);
                                                   dMEKN = AI_Waehrung.holeHausBetrag(dMEKN, strWaehrMischFil, ab.m_strWaehrung);
                                                }
                                                ab.m_dEKB      += dEK  * iBestSum;
                                                ab.m_dEKN      += dMEK * iBestSum;
                                                ab.m_dEKMB     += dMEKB * iBestSum;
                                                ab.m_dEKMN     += dMEKN * iBestSum;
                                             }

                                             // berechne den Artikelabschlag---Mit Einzel- oder ohne Einzelabschlag
                                             double dArtAbwert = 0;
                                             // Same percentage choice as in the WINVPREI path.
                                             if (bMitEinzelbewertung && seekWINVARTI (strIArtNr) == DBCode.__r4success)
                                             {
                                                dArtAbwert = m_WINVARTI.GetDouble("ABWERTUNG");
                                             }
                                             else
                                             {
                                                dArtAbwert = param.getAbschlagProz(getStichtag(), artiArt, iBestGes);
                                             }


                                             if(iVKType == 1)
                                             {
                                                // Code 6 marks a missing master price (EK in scheme
                                                // 1; VK, VK1 or EK in scheme 0); the value is still
                                                // summed.
                                                if (dMEK <= 0.0)
                                                {
                                                   iError = 6;
                                                }
                                                // EK - Tage Wert nach Artikel - Abschlagsbestimmung
                                                if (dArtAbwert <= 0)
                                                {
                                                   ab.m_dTWBBenuWaehr += dTdEK  * iBestSum;
                                                   ab.m_dTWNBenuWaehr += dTdMEK * iBestSum;

                                                   if (ab.m_strWaehrung.CompareTo(ab.m_strBenuWaehrung) == 0)
                                                   {
                                                      ab.m_dTWB += dTdEK  * iBestSum;
                                                      ab.m_dTWN += dTdMEK * iBestSum;
                                                   }
                                                   else
                                                   {
                                                      ab.m_dTWB += dEK  * iBestSum;
                                                      ab.m_dTWN += dMEK * iBestSum;
                                                   }
                                                }
                                                else
                                                {
                                                   double dEKSumME  = dTdEK  - (dTdEK  * dArtAbwert / 100);
                                                   double dMEKSumME = dTdMEK - (dTdMEK * dArtAbwert / 100);

                                                   ab.m_dTWBBenuWaehr += dEKSumME  * iBestSum;
                                                   ab.m_dTWNBenuWaehr += dMEKSumME * iBestSum;

                                                   if (ab.m_strWaehrung.CompareTo(ab.m_strBenuWaehrung) != 0)
                                                   {
                                                      dEKSumME  = dEK  - (dEK  * dArtAbwert / 100);
                                                      dMEKSumME = dMEK - (dMEK * dArtAbwert / 100);
                                                   }
                                                   ab.m_dTWB += dEKSumME  * iBestSum;
                                                   ab.m_dTWN += dMEKSumME * iBestSum;
                                                }
                                             }
                                             else if(iVKType==0)
                                             {
                                                if (dVK <= 0.0)
                                                {
                                                   iError = 6;
                                                }


                                                // Markup as in the WINVPREI path, but without a
                                                // further lookup when VK1 is missing.
                                                double dRohAbwert =0;
                                                if (dRohGewinn > 0)
                                                {
                                                   dRohAbwert = dRohGewinn;
                                                }
                                                else
                                                {
                                                   if (dVK1 <= 0.0 || dMEK <= 0.0)
                                                   {
                                                      iError = 6;
                                                   }
                                                   if (dTdMEK >= 0.0)
                                                   {
                                                      dRohAbwert = (dVK1Neu-dTdMEK)/dTdMEK*100;
                                                   }
                                                }

                                                //rechne jetzt vom VKP den Rohaufschlag wieder herunter
                                                double _dVKNeuRohAufschlZurueck =
                                                   dVKNeu / (1 + dRohAbwert / 100.0);


                                                // EK - Tage Wert nach Artikel - Abschlagsbestimmung
                                                if (dArtAbwert <= 0)
                                                {
                                                   ab.m_dTWNBenuWaehr += _dVKNeuRohAufschlZurueck * iBestSum;

                                                   if (ab.m_strWaehrung.CompareTo(ab.m_strBenuWaehrung) != 0)
                                                   {
                                                      _dVKNeuRohAufschlZurueck =
                                                            dVK / (1 + dRohAbwert / 100.0);
                                                   }
                                                   ab.m_dTWN += _dVKNeuRohAufschlZurueck * iBestSum;
                                                }
                                                else
                                                {
                                                   double dTmp = (_dVKNeuRohAufschlZurueck - (_dVKNeuRohAufschlZurueck * dArtAbwert / 100));
                                                   ab.m_dTWNBenuWaehr += dTmp * iBestSum;

                                                   if (ab.m_strWaehrung.CompareTo(ab.m_strBenuWaehrung) != 0)
                                                   {
                                                      _dVKNeuRohAufschlZurueck =
                                                            dVK / (1 + dRohAbwert / 100.0);
                                                      dTmp = (_dVKNeuRohAufschlZurueck - (_dVKNeuRohAufschlZurueck * dArtAbwert / 100));
                                                   }
                                                   ab.m_dTWN += dTmp * iBestSum;
                                                }
                                             }
                                             #endregion Aufsummieren

                                          }
                                       }
                                       #endregion Preise aus dem Artikelstamm
                                    }
                                 }
                                 #endregion Preis Laden

                                 // Next branch row of the same stock.
                                 m_WINVBEST.HISSkip();
                              } while(!m_WINVBEST.eof() &&
                                 (m_WINVBEST.GetInt("ID") == getBestId() &&
                                 (m_WINVBEST.GetInt("IARTNR")) == Convert.ToInt32(strIArtNr)));
                              #region Artikel Wurde gefunden
                              // Articles whose counted quantity is 0 or negative are passed
                              // neither to InvDruck nor to the event.
                              if (ab.m_iMenge > 0)
                              {
                                 // jetzt die avg Abschlagszahlen ausrechnen
                                 if (ab.m_dEKNBenuWaehr > 0)
                                 {
                                    // Example: EKN sum 200 and written-down sum 150 give (200 -
                                    // 150) / 200 * 100 = 25 percent.
                                    ab.m_dTWAN = (ab.m_dEKNBenuWaehr - ab.m_dTWNBenuWaehr) / ab.m_dEKNBenuWaehr * 100;
                                 }
                                 if (ab.m_dEKBBenuWaehr > 0)
                                 {
                                    ab.m_dTWAB = (ab.m_dEKBBenuWaehr - ab.m_dTWBBenuWaehr) / ab.m_dEKBBenuWaehr * 100;
                                 }

                                 if (InvDruck != null)
                                 {
                                    // The printout receives null for an article that could not be
                                    // loaded.
                                    if (artiArt.IstPersistent())
                                    {
                                       InvDruck.addArtikel(ab, artiArt);
                                    }
                                    else
                                    {
                                       InvDruck.addArtikel(ab, null);
                                    }
                                 }

                                 // notify Event Arg Bewertet
                                 if (this.EventArtikelBewertet != null)
                                 {
                                    // m_bArtikelError is true when the article was not found in
                                    // the master.
                                    EventArgsArtikelBewertet ea = new EventArgsArtikelBewertet (artiArt,ab);
                                    ea.m_iPreisError   = iError;
                                    ea.m_bArtikelError = !artiArt.IstPersistent();

                                    this.EventArtikelBewertet(this, ea);
                                    if (ea.m_bAbort)
                                    {
                                       return false;
                                    }
                                 }
                              }
                              #endregion
                           }
                           else
                           {
                              // gehe zum naechsten Artikel, wenn der Filter nicht passt
                              do
                              {
                                 // Skips all rows of an article rejected by the filter.
                                 m_WINVBEST.HISSkip();
                              } while(!m_WINVBEST.eof() &&
                                 (m_WINVBEST.GetInt("ID") == getBestId() &&
                                 (m_WINVBEST.GetInt("IARTNR")) == Convert.ToInt32(strIArtNr)));
                           }
                        }
                        else // Merker passt nicht
                        {
                           // gehe zum naechsten Artikel, wenn der Filter nicht passt
                           do
                           {
                              // Skips all rows of an article rejected by the merkers.
                              m_WINVBEST.HISSkip();
                           } while(!m_WINVBEST.eof() &&
                              (m_WINVBEST.GetInt("ID") == getBestId() &&
                              (m_WINVBEST.GetInt("IARTNR")) == Convert.ToInt32(strIArtNr)));
                        }
                     } while(!m_WINVBEST.eof() && m_WINVBEST.GetInt("ID") == getBestId());
                  }
               }
            }
         }
         finally
         {
            // Releases everything created in this method on every exit path, including aborts and
            // exceptions.
            if (param != null)
            {
               param.Dispose();
            }
            if (artiArt != null)
            {
               artiArt.Dispose();
            }
            if (artiPrGr != null)
            {
               artiPrGr.Dispose();
            }
            if (filter != null)
            {
               filter.Dispose();
            }
            if (einstellungen != null)
            {
               einstellungen.Dispose();
            }
            // Iterates a copy of the keys because assigning through the indexer while enumerating
            // Keys would invalidate the enumerator.
            foreach(int id in (new List<int> (slFltR_Merker.Keys)))
            {
               slFltR_Merker[id].Dispose();
               slFltR_Merker [id] = null;
            }
         }
         // true is also returned when the files could not be opened or the stock was not found;
         // false only comes from the preconditions and from aborts.
         return true;
      }

      #endregion


      #region Hilfsmethoden

      /// <summary>
      /// löscht alle ArtikelEinzelBewertungen dieser Bewertung
      /// </summary>
      protected int loescheArtikelEinzelBewertungen()
      {
         // Deletes all WINVARTI rows of this ID. Returns 0 on success, also when no rows exist,
         // and -1 for a non-persistent instance or a TALDEVIKException; a row whose lock fails
         // stays in place without changing the result.
         if (!Persistent)
         {
            return -1;
         }

         try
         {
            if (seekWINVARTI() == DBCode.__r4success)
            {
               int iId = getId();
               while (!m_WINVARTI.eof())
               {
                  if (m_WINVARTI.GetInt("ID") != iId)
                  {
                     break;
                  }

                  // The next record number is fetched before deleting, then the pointer returns to
                  // the row to delete; afterwards the loop continues at the remembered number,
                  // wherever LoeschSatz leaves the pointer.
                  int recNoVor = m_WINVARTI.recNo();

                  int recNoNach = 0;

                  if (m_WINVARTI.HISSkip() == DBCode.__r4success)
                  {
                     recNoNach = m_WINVARTI.recNo();
                  }

                  m_WINVARTI.go(recNoVor);
                  if (m_WINVARTI.HISLock())
                  {
                     m_WINVARTI.LoeschSatz();
                     m_WINVARTI.unlock();
                  }

                  // recNoNach stays 0 when HISSkip fails at the end of the file, which ends the
                  // loop after the last deletion.
                  if (recNoNach <= 0)
                  {
                     break;
                  }

                  m_WINVARTI.go(recNoNach);
               }
            }
            return 0;
         }
         catch (TALDEVIKException)
         {
            return -1;
         }
      }


      /// <summary>
      /// Positions m_WINVBWRT on m_iId. A freshly opened file is selected and searched every time;
      /// an already open file only when bForceIt is set. Returns a DBCode result, or -1 without ID
      /// or usable file.
      /// </summary>
      protected int seekIt(bool bForceIt)
      {
         bool bControl = false;
         int iRc = DBCode.__r4success;
         if (m_iId <= 0)
         {
            return -1;
         }

         if (m_WINVBWRT == null)
         {
            m_WINVBWRT = new DBDatei();
         }
         if (!m_WINVBWRT.isValid())
         {
            iRc = m_WINVBWRT.OpenDatei("WINVBWRT");
            if (iRc == DBCode.__r4success)
            {
               bControl = true;
            }
            else
            {
               return iRc;
            }
         }
         if (!m_WINVBWRT.isValid())
         {
            return -1;
         }

         // The non-short-circuit | evaluates both flags; either one is enough to select the index
         // and seek again.
         if (bControl | bForceIt)
         {
            iRc = m_WINVBWRT.select("WINVBWRT");
            if (iRc != DBCode.__r4success)
            {
               return iRc;
            }
            string str = String.Format ("{{0:D0{0}}}", m_WINVBWRT.GetFeldLen("ID"));
            // The key is the ID zero-padded to the field width, as written by insert and the
            // setters.
            iRc = m_WINVBWRT.HISHartSeek(String.Format(str, m_iId));
         }
         return iRc;
      }


      /// <summary>
      /// Sucht die erste Einzelbewertung dieser Bewertung in WINVARTI.
      /// </summary>
      /// <returns></returns>
      protected int seekWINVARTI()
      {
         return seekWINVARTI(null);
      }

      /// <summary>
      /// Einzelseek auf WINVARTI.
      /// Im Falle eines strIArtNr != null wird neben der Id auch strIArtNr in den Seek aufgenommen.
      /// Falls strIArtNr == null, wird NUR ueber ID gesucht.
      /// Falls die Datei nicht offen ist, wird diese implizit geoeffnet.
      /// Der Record-Pointer ist NIE neutral.
      /// </summary>
      /// <param name="strIArtNr">kann null sein. ueber alle strIArtNr wird in WINVARTI gesucht</param>
      /// <returns></returns>
      protected int seekWINVARTI(string strIArtNr)
      {
         // Needs a valid ID, and getId may itself open WINVBWRT. The index is selected only when
         // this method opens the file; setArtikelEinzelBewertungen selects it itself before
         // seeking.
         if (getId() <= 0)
         {
            return -1;
         }

         int iRc = DBCode.__r4success;

         if (m_WINVARTI == null)
         {
            m_WINVARTI = new DBDatei();
         }
         if (!m_WINVARTI.isValid())
         {
            iRc = m_WINVARTI.OpenDatei("WINVARTI");
            if (iRc == DBCode.__r4success)
            {
               iRc = m_WINVARTI.select("WINVARTI");
            }
            if (iRc != DBCode.__r4success)
            {
               return iRc;
            }
         }

         string str = String.Format ("{{0:D0{0}}}", m_WINVARTI.GetFeldLen("ID"));
         if (strIArtNr == null)
         {
            // Without IARTNR the seek uses the ID alone and lands on the first row of this
            // valuation; with it the ID is followed by strIArtNr as passed, untrimmed.
            iRc = m_WINVARTI.HISSeek(string.Format(str, getId()));
         }
         else
         {
            iRc = m_WINVARTI.HISSeek(string.Format(str, getId()) + strIArtNr);
         }

         return iRc;
      }
      #endregion

      #region getNextId

      /// <summary>
      /// gibt die erste nicht belegte Id (von 1 nach oben) zurück.
      /// Im Fehlerfall wird 0 zurückgegeben.
      /// </summary>
      /// <returns></returns>
      protected int getNextID()
      {
         // Uses its own DBDatei so the pointer of m_WINVBWRT is not moved.
         int iRet = 0;

         DBDatei dbd = new DBDatei("WINVBWRT");

         #region Datei prüfen
         if (!dbd.isValid())
         {
            return 0;
         }
         #endregion

         dbd.select("WINVBWRT");

         #region letzten record holen
         // An empty table, or a deleted last record, starts at 1.
         if (dbd.bottom() != DBCode.__r4success || dbd.deleted())
         {
            // beginne bei 1
			   iRet = 1;
         }
         #endregion
         else
         {
            // An empty ID string leaves iRet at 0, which insert treats as failure.
            string strTmp = dbd.GetStr("ID");
            if (strTmp.Trim() != string.Empty)
            {
               // iMax is the largest number the field width holds: width 4 gives 10^4 - 1 = 9999.
               int iMax = Convert.ToInt32(Math.Pow(10.0, (double)dbd.GetFeldLen("ID"))-1);
               iRet = Convert.ToInt32(strTmp) + 1;
               if (iRet > iMax)
               {
                  // Past the maximum the table is scanned from the top for the first gap, treating
                  // the selected order as ascending ID: IDs 1, 2, 4 give 3. Without a gap iRet
                  // keeps the value above iMax.
                  dbd.HISTop();
                  if (!dbd.eof())
                  {
                     int iValue = 0, iLast = 0;
                     do
                     {
                        iValue = Convert.ToInt32(dbd.GetStr("ID"));
                        if (iValue > iLast + 1)
                        {
                           iRet = iLast + 1;
                           break;
                        }
                        iLast = iValue;
                        dbd.HISSkip();
                     } while(!dbd.eof());
                  }
               }
            }
         }


         // The local file is closed and disposed before returning.
         dbd.close();
         dbd.Dispose();
         return iRet;
      }

      #endregion

      /// <summary>
      /// liefert den VK1 des Artikels für die Filiale und die Gruppe der Preisgruppe.
      /// </summary>
      /// <param name="artikel">Achtung, keine null-Referenz vergeben; die Methode prueft NICHT ein weiteres Mal, ob die Instanz noch nicht persistent ist.</param>
      /// <param name="PrGr">Achtung, keine null-Referenz vergeben.</param>
      /// <param name="strFil"></param>
      /// <param name="strWaehr">Waehrung des gelieferten Preises</param>
      /// <returns>Wenn nicht Persistent, wird 0 zurueckgegeben.</returns>
      protected double getVK1(AI_Artikel artikel, AI_PreisGrp PrGr, string strFil, ref string strWaehr)
      {
         // false selects the first price column, VK1.
         return getVKPreis (false, artikel, PrGr, strFil, ref strWaehr);
      }
      /// <summary>
      /// Returns the active price (column iVkPrCol - 1) or VK1 (column 0) of the article for the
      /// branch and the price group's start; strWaehr is set by getVkPreise. A non-persistent
      /// article gives 0 and leaves strWaehr unchanged.
      /// </summary>
      protected double getVKPreis(bool bAktiv, AI_Artikel artikel, AI_PreisGrp PrGr, string strFil, ref string strWaehr)
      {
         if (artikel.IstPersistent())
         {
            double[] dArrPreise = new double[AI_Einstellungen.AnzahlPreise];
            int iVkPrCol = artikel.getVkPreise(strFil, PrGr.getGrVon(), out strWaehr, out dArrPreise);
            return dArrPreise[bAktiv ? (iVkPrCol-1) : (0)];
         }
         return 0;
      }

      /// <summary>
      /// prüft zunächst die WINVBEST 
      /// und holt dann die Mutterartikelnr falls vorhaden
      /// pürft dann mit den Tabellen VERKAUF; ...., RCKNAHME auf ein vorhandensein des Artikels
      /// vor einem bestimmten Datum
      /// </summary>
      /// <param name="dtStart"></param>
      /// <returns></returns>
      private bool pruefeErstEinsatz(DateTime dtStart)
      {
         // Looks for a movement of the current WINVBEST article before dtStart; if none is found
         // and the article's ErsatzArt starts with alt: in any case, the digits after that prefix
         // form an article number whose movements are checked instead. Example: alt: 12-345 yields
         // 12345.
         try
         {
            if (!pruefeErstEinsatz(m_WINVBEST.GetStr("IARTNR"), dtStart))
            {
               using (AI_Artikel artikel = new AI_Artikel())
               {
                  if (artikel.loadWithIArtNr(m_WINVBEST.GetStr("IARTNR")))
                  {
                     string strErsatzArt = artikel.getErsatzArt();
                     if (strErsatzArt != string.Empty)
                     {
                        if (strErsatzArt.Length >= 4 && string.Compare(strErsatzArt.Substring(0, 4), "alt:", true) == 0)
                        {
                           strErsatzArt = strErsatzArt.Substring(4);
                           #region Nur die Zahlen
                           string strArt = null;
                           for (int i = 0; i < strErsatzArt.Length; i++)
                           {
                              if (Char.IsDigit(strErsatzArt, i))
                              {
                                 if (strArt == null)
                                 {
                                    strArt = strErsatzArt.Substring(i, 1);
                                 }
                                 else
                                 {
                                    strArt += strErsatzArt.Substring(i, 1);
                                 }
                              }
                           }
                           #endregion
                           if (artikel.loadWithArtikel_Nr(strArt))
                           {
                              return pruefeErstEinsatz(artikel.getIArtNr(), dtStart);
                           }
                        }
                     }
                  }
               }
            }
            else
            {
               return true;
            }
            // No movement before dtStart was found for the article or its predecessor.
            return false;
         }
         catch(Exception excp)
         {
            // On any exception the message and the current IARTNR are shown in message boxes
            // before rethrowing.
            MessageBox.Show(excp.Message);
            MessageBox.Show(this.m_WINVBEST.GetStr("IARTNR"));
            throw;
         }
      }


      /// <summary>
      /// prüft mit den Tabellen VERKAUF; ...., RCKNAHME auf ein vorhandensein des Artikels
      /// vor einem bestimmten Datum
      /// </summary>
      /// <param name="strIArtNr"></param>
      /// <param name="dtStart"></param>
      /// <returns></returns>
      private bool pruefeErstEinsatz(string strIArtNr, DateTime dtStart)
      {
         #region Wareneingangsdatum (ART_EING)
         // Checks the tables in order and returns true at the first entry dated before dtStart.
         // For ART_EING, VERKAUF and RCKNAHME only the first entry found by the index is compared;
         // a date built from invalid JAHR, MONAT or TAG values throws ArgumentOutOfRangeException,
         // which is caught and moves on to the next table.
         try
         {
            if (m_ART_EING == null)
            {
               m_ART_EING = new DBDatei("ART_EING");
            }
            if (m_ART_EING.isValid())
            {
               // The EING_DAT index is selected so HISSeek searches by IARTNR.
               m_ART_EING.select("EING_DAT");
               if (m_ART_EING.HISSeek(strIArtNr) == DBCode.__r4success)
               {
                  if (new DateTime
                     (m_ART_EING.GetInt("JAHR"),
                      m_ART_EING.GetInt("MONAT"),
                      m_ART_EING.GetInt("TAG")) < dtStart)
                  {
                     return true;
                  }
               }
            }
         }
         catch (ArgumentOutOfRangeException)
         {
         }
         #endregion

         #region Verkaufsdatum (VERKAUF)
         try
         {
            if (m_VERKAUF == null)
            {
               m_VERKAUF = new DBDatei("VERKAUF");
            }
            if (m_VERKAUF.isValid())
            {
               m_VERKAUF.select("VERKIDAT");
               if (m_VERKAUF.HISSeek(strIArtNr) == DBCode.__r4success)
               {
                  if (new DateTime
                     (m_VERKAUF.GetInt("JAHR"),
                      m_VERKAUF.GetInt("MONAT"),
                      m_VERKAUF.GetInt("TAG")) < dtStart)
                  {
                     return true;
                  }
               }
            }
         }
         catch (ArgumentOutOfRangeException)
         {
         }
         #endregion

         #region Rücknahmedatum (RCKNAHME)
         try
         {
            if (m_RCKNAHME == null)
            {
               m_RCKNAHME = new DBDatei("RCKNAHME");
            }
            if (m_RCKNAHME.isValid())
            {
               m_RCKNAHME.select("RCKIDAT");
               if (m_RCKNAHME.HISSeek(strIArtNr) == DBCode.__r4success)
               {
                  if (new DateTime
                     (m_RCKNAHME.GetInt("JAHR"),
                      m_RCKNAHME.GetInt("MONAT"),
                      m_RCKNAHME.GetInt("TAG")) < dtStart)
                  {
                     return true;
                  }
               }
            }
         }
         catch (ArgumentOutOfRangeException)
         {
         }
         #endregion

         #region Warenausgang (WV_KOPF)
         // WV_KOPF, BKORRPRT and WINVBUCH are checked entry by entry while the trimmed IARTNR
         // equals strIArtNr, so every entry of the article counts, not only the first.
         if (m_WV_KOPF == null)
         {
            m_WV_KOPF = new DBDatei("WV_KOPF");
         }
         if (m_WV_KOPF.isValid())
         {
            m_WV_KOPF.select("WV_KOPF");
            if (m_WV_KOPF.HISSeek(strIArtNr) == DBCode.__r4success)
            {
               do
               {
                  if (m_WV_KOPF.GetDatum("ERF_DAT") < dtStart)
                  {
                     return true;
                  }
                  m_WV_KOPF.HISSkip();
               } while(!m_WV_KOPF.eof() && strIArtNr == m_WV_KOPF.GetTrim("IARTNR"));
            }
         }
         #endregion

         #region Verkaufspreisaenderungsdatum (BKORRPRT)
         if (m_BKORRPRT == null)
         {
            m_BKORRPRT = new DBDatei("BKORRPRT");
         }
         if (m_BKORRPRT.isValid())
         {
            m_BKORRPRT.select("BKORRPRT");
            if (m_BKORRPRT.HISSeek(strIArtNr) == DBCode.__r4success)
            {
               do
               {
                  if (m_BKORRPRT.GetDatum("DATUM") < dtStart)
                  {
                     return true;
                  }
                  m_BKORRPRT.HISSkip();
               } while(!m_BKORRPRT.eof() && strIArtNr == m_BKORRPRT.GetTrim("IARTNR"));
            }
         }
         #endregion

         #region Bestandsbuchungsdatum (WINVBuch)
         if (m_WINVBUCH == null)
         {
            m_WINVBUCH = new DBDatei("WINVBUCH");
         }
         if (m_WINVBUCH.isValid())
         {
            m_WINVBUCH.select("WINVBUCH");
            if (m_WINVBUCH.HISSeek(strIArtNr) == DBCode.__r4success)
            {
               do
               {
                  // TIMESTAMP is read as two-digit year plus 2000, month and day from its first
                  // six characters; a shorter or non-numeric value throws, and no exception is
                  // caught in this section.
                  string strTS = m_WINVBUCH.GetTrim("TIMESTAMP");
                  if (strTS != string.Empty)
                  {
                     if (new DateTime(Convert.ToInt32(strTS.Substring(0,2))+2000,
                                      Convert.ToInt32(strTS.Substring(2,2)),
                                      Convert.ToInt32(strTS.Substring(4,2)))
                                      < dtStart)
                     {
                        return true;
                     }
                  }
                  m_WINVBUCH.HISSkip();
               } while(!m_WINVBUCH.eof() && strIArtNr == m_WINVBUCH.GetTrim("IARTNR"));
            }
         }
         #endregion
         return false;
      }

      #region IComparable Members

      public int CompareTo(object obj)
      {
         // Orders by trimmed name with the culture-sensitive string.Compare; obj must be an
         // AI_InvBewertung, otherwise the cast throws InvalidCastException. Unsaved instances
         // compare with an empty name.
         return string.Compare(this.getName().Trim(),((AI_InvBewertung)obj).getName().Trim());
      }

      #endregion
   }
}
