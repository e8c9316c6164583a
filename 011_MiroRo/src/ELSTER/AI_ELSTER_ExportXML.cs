/*
 * Builds ELSTER register reports (Aufzeichnung146a) for each company and branch from the cash
 * register master data, optionally compares them with an earlier export, and writes the results as
 * XML and JSON files. leseDaten reads each AI_Kasse together with its DSHKASAM and DSHTSSAM rows
 * into caches, and these are grouped into the Aktuell list, keyed by company number and then
 * branch number. When ExportSettings.ID_Basis names an earlier export, its backup is read into the
 * Basis list, and a complete or a delta step then derives the Export list, flagging each record
 * for export or not. erzeugeListenFirma_Filiale_Aufzeichnung146a must run before
 * erzeugeXMLDateien, getEMailText or getText4FrageExportKasseOhneTSE, because these iterate the
 * Export list, which stays null until then. Tax number changes found by the delta step are kept
 * per instance and drive extra files and date write-back in erzeugeXMLDateien.
 */
using TaldeVik;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;

using MiroRo.Basisdaten;
using MiroRo.Kasse;
using MiroRo.Misc;

namespace MiroRo.ELSTER
{

/// <summary>
/// Holds the state of one export run: the shared settings, the three company→branch lists with
/// their error flags, and the caches that leseDaten fills.
/// </summary>
public class AI_ELSTER_ExportXML
{
 //##############################################################################################
 private ExportSettings m_oExportSettings;

 /// <summary>
 /// Options for one run. An empty ID_Basis selects a complete export, and any other value names the
 /// earlier export whose backup becomes the delta baseline.
 /// </summary>
 public class ExportSettings
        {
  /// <summary>
  /// When true, an exception caught in leseDaten is only written to the log, without a message box.
  /// </summary>
  public bool AutoModus { get; set; }
  /// <summary>
  /// The log path is taken once, when the settings object is created, and every
  /// schreibeProtokollDatei call writes there.
  /// </summary>
  public string ProtokollDatei { get; } = Misc.getProtokollDatei();

  /// <summary>
  /// Export ID of the baseline. The code compares it with string.Empty, so an empty string means
  /// there is no baseline.
  /// </summary>
  public string ID_Basis { get; set; } = "";

  public string DateitypExportIntern = "XML"; //DEFAULT-Wert
  public string DateitypExportIntern2 = "JSON"; //DEFAULT-Wert

  /// <summary>
  /// Passed unchanged to setExportJN4KomplettExport for every record of a complete export. It is
  /// empty by default.
  /// </summary>
  public string KomplettExport_AusserbetriebnahmeAS_AbDatumISO { get; set; } = "";
 }

 /// <summary>
 /// Stores the caller's settings object itself, because ExportSettings is a class, so changes the
 /// caller makes later are seen by this instance.
 /// </summary>
 public AI_ELSTER_ExportXML(ref ExportSettings oExportSettings)
 {
  m_oExportSettings = oExportSettings;
 }
 //##############################################################################################

 private SortedList<string, SortedList<string, Aufzeichnung146a>> m_slistFirma_Filiale_Aufzeichnung146a_Aktuell;

 /// <summary>
 /// The current state built from master data, keyed by export company number and then export branch
 /// number. It is null until erzeugeListenFirma_Filiale_Aufzeichnung146a has run.
 /// </summary>
 public SortedList<string, SortedList<string, Aufzeichnung146a>> ListeFirma_Filiale_Aufzeichnung146a_Aktuell
 {
  get { return m_slistFirma_Filiale_Aufzeichnung146a_Aktuell; }
 }

 /// <summary>
 /// Set when any record of the Aktuell list reports getHIS_MeldungJ_FehlerJN(true). It is reset
 /// each time that list is rebuilt.
 /// </summary>
 private bool m_bListeFirma_Filiale_Aufzeichnung146a_Aktuell_MeldungJ_FehlerJN = false;

 public bool ListeFirma_Filiale_Aufzeichnung146a_Aktuell_MeldungJ_FehlerJN
 {
  get { return m_bListeFirma_Filiale_Aufzeichnung146a_Aktuell_MeldungJ_FehlerJN; }
 }

 /// <summary>
 /// Records read back from the backup of the export named by ID_Basis; null when ID_Basis is empty.
 /// The delta step writes HIS_DeltaExport_OK directly onto these objects.
 /// </summary>
 private SortedList<string, SortedList<string, Aufzeichnung146a>> m_slistFirma_Filiale_Aufzeichnung146a_Basis;

 public SortedList<string, SortedList<string, Aufzeichnung146a>> ListeFirma_Filiale_Aufzeichnung146a_Basis
 {
  get { return m_slistFirma_Filiale_Aufzeichnung146a_Basis; }
 }

 //--------------------------------------------------------------------------------

 private SortedList<string, SortedList<string, Aufzeichnung146a>> m_slistFirma_Filiale_Aufzeichnung146a_Export;

 /// <summary>
 /// Records to be written, each flagged through HIS_ExportJN. Records that are not exported stay in
 /// the list too, so files and e-mails can show them. Company keys ending in x hold the tax number
 /// change copies.
 /// </summary>
 public SortedList<string, SortedList<string, Aufzeichnung146a>> ListeFirma_Filiale_Aufzeichnung146a_Export
 {
  get { return m_slistFirma_Filiale_Aufzeichnung146a_Export; }
 }

 /// <summary>
 /// Set when any record put into the Export list reports getHIS_MeldungJ_FehlerJN(true). It is
 /// reset by each export step.
 /// </summary>
 private bool m_bListeFirma_Filiale_Aufzeichnung146a_Export_MeldungJ_FehlerJN = false;

 public bool ListeFirma_Filiale_Aufzeichnung146a_Export_MeldungJ_FehlerJN
 {
  get { return m_bListeFirma_Filiale_Aufzeichnung146a_Export_MeldungJ_FehlerJN; }
 }
 //##################################################################################################
 //##################################################################################################
 //##################################################################################################
 //### LISTEN-ERSTELLUNG (ohne Export-Druck) ########################################################

 private void schreibeProtokollDatei(string strText)
 {
  // Overload without an icon: the text is only logged.
  schreibeProtokollDatei(strText, MessageBoxIcon.None);
 }

 /// <summary>
 /// Any icon other than None also shows the text in a message box titled ELSTER-Export XML, in
 /// addition to writing it to the log.
 /// </summary>
 private void schreibeProtokollDatei(string strText, MessageBoxIcon iMessageBoxIcon)
 {
  if (iMessageBoxIcon != MessageBoxIcon.None)
  {
   MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDateiMitMessageBox(strText, m_oExportSettings.ProtokollDatei, "ELSTER-Export XML", iMessageBoxIcon);
  }
  else
  {
   MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei(strText, m_oExportSettings.ProtokollDatei);
  }
 }

 //-------------------------------------------------------------------------------

 public int TestSZ()
 {
  // Runs a full pass. It builds all lists including the export list, writes the files into a fixed
  // folder, records the run through AI_ELSTER_ExportXMLInfo, and returns what erzeugeXMLDateien
  // returned.
  schreibeProtokollDatei("START");

  //>>> 1 <<< ##########################################################################################
  erzeugeListenFirma_Filiale_Aufzeichnung146a(true);
  //++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

  string strPfad = @"d:\temp_SZ\ELSTER\TEST HIS-Export\";

  //>>> 2 <<< ###########################################################################################
  string strExportID;
  string strExportPfad4ID;
  // The export ID comes back as an out value and is needed for the info record below. A negative
  // result means one of the export folders could not be prepared.
  int iAnzXMLDatei = erzeugeXMLDateien(strPfad, out strExportID, out strExportPfad4ID);
  //+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

  //>>> 3 <<< ###########################################################################################
  AI_ELSTER_ExportXMLInfo oELSTER_ExportInfo = new AI_ELSTER_ExportXMLInfo(strExportID, m_oExportSettings.ID_Basis, strPfad, iAnzXMLDatei);
  // Stores this run in the export info table, together with the baseline ID and the result of
  // erzeugeXMLDateien as the file count.
  oELSTER_ExportInfo.appendDBF(false);
  //+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

  return iAnzXMLDatei;
 }

 //-------------------------------------------------------------------------------

 public int erzeugeListenFirma_Filiale_Aufzeichnung146a(bool bMitListe4Export)
 {
  // Holds the number of Aktuell branches, unless the export list is built, in which case it holds
  // the export count or -1.
  int iAnzListe = 0; //Rückgabe

  schreibeProtokollDatei("START");

  //>>> 1 <<< ##########################################################################################
  m_slistFirma_Filiale_Aufzeichnung146a_Aktuell = null;
  // Step 1 rebuilds the current list from master data. It has to come first because both export
  // variants read m_slistFirma_Filiale_Aufzeichnung146a_Aktuell and return -1 if it is empty.
  iAnzListe = erzeugeListeFirma_Filiale_Aufzeichnung146a_Aktuell();
  //++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

  //>>> 2 <<< ##########################################################################################
  m_slistFirma_Filiale_Aufzeichnung146a_Basis = null;
  // Step 2 runs only for a delta export. The baseline must load from the JSON files, otherwise the
  // whole call returns -1 before any export list exists.
  if (m_oExportSettings.ID_Basis != string.Empty)
  {
   // Three conditions each abort: a read failure (-1), no accepted file (0), or an empty resulting
   // list.
   if (leseListeFirma_Filiale_Aufzeichnung146a_Basis("JSON") <= 0 || m_slistFirma_Filiale_Aufzeichnung146a_Basis == null || m_slistFirma_Filiale_Aufzeichnung146a_Basis.Count == 0)
   {
    return -1; //FEHLER Backup-BasisExport nicht lesbar
   }
  }
  //++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

  //>>> 3 <<< ##########################################################################################
  m_slistFirma_Filiale_Aufzeichnung146a_Export = null;
  // With false, step 3 is skipped, so the export list stays null and the caller gets the branch
  // count from step 1.
  if (bMitListe4Export)
  {
   if(m_oExportSettings.ID_Basis == string.Empty)
   { 
    // No baseline: every current record is judged on its own.
    iAnzListe = erzeugeListeFirma_Filiale_Aufzeichnung146a_KomplettExport();
   }
  else
   {
    // A baseline exists: each current record is compared with its baseline counterpart.
    iAnzListe = erzeugeListeFirma_Filiale_Aufzeichnung146a_DeltaExport();
   }
  }
  //++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

  return iAnzListe;
 }

 //-------------------------------------------------------------------------------

 private SortedList<string, Aufzeichnung146aAufzeichnung146aAllgAngaben> m_slistFirma_AllgAngaben = new SortedList<string, Aufzeichnung146aAufzeichnung146aAllgAngaben>();
 /// <summary>
 /// Branch data per export branch number. leseDaten looks each branch up once, and the Aktuell step
 /// copies it into every record of that branch.
 /// </summary>
 private SortedList<string, Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette> m_slistFiliale_AngabenBS = new SortedList<string, Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette>();
 /// <summary>
 /// For each register number, the system entries built for it: one normally, and two when the
 /// register has a storage branch (the storage-branch entry first, the home-branch entry second).
 /// </summary>
 private SortedList<string, List<Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem>> m_slistKasse_AngabenAS = new SortedList<string, List<Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem>>();

 /// <summary>
 /// Refills all three caches from scratch, so repeated runs do not mix in old entries. Returns -1
 /// when either register table cannot be opened or selected, otherwise 0, also when an exception
 /// was caught and logged.
 /// </summary>
 private int leseDaten()
 {
  m_slistFirma_AllgAngaben = new SortedList<string, Aufzeichnung146aAufzeichnung146aAllgAngaben>();
  m_slistFiliale_AngabenBS = new SortedList<string, Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette>();
  m_slistKasse_AngabenAS = new SortedList<string, List<Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem>>();

  DBDatei DSHKASAM = null;
  DBDatei DSHTSSAM = null;

  try
  {
   // Both tables are opened once here and passed by ref into getAufzeichnungssystem for every
   // register, rather than being reopened per register.
   DSHKASAM = new DBDatei("DSHKASAM");
   if (!DSHKASAM.isValid() || DSHKASAM.select("DSHKASAD") != DBCode.__r4success)
   {
    return -1;
   }

   DSHTSSAM = new DBDatei("DSHTSSAM");
   if (!DSHTSSAM.isValid() || DSHTSSAM.select("DSHTSSAD") != DBCode.__r4success)
   {
    return -1;
   }

   // Each register produces one system entry, or two when getAufzeichnungssystem reports a storage
   // branch.
   foreach (AI_Kasse oKasse in AI_Kasse.getObjList(true))
   {
    string strKasseNr = oKasse.getNummer();

    schreibeProtokollDatei($"Kasse {strKasseNr} {oKasse.getName().Trim()} / Filiale {oKasse.getFiliale().Trim()}");

    bool bMeldungJ;
    SortedList<Misc.ELSTER_MeldungN_Grund, string> oListeGrund;
    Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oAngabenAufzeichnungssystem;

    {
     // The first entry uses the default bEinlagerungFiliale = true, so a register with a storage
     // branch is filed under that storage branch. The stand date is the first eight characters of
     // the ELSTER timestamp.
     bMeldungJ = Misc.checkKasseMeldungJN(oKasse, out oListeGrund, true);
     oAngabenAufzeichnungssystem = getAufzeichnungssystem(oKasse, AI_ELSTER_Settings.getELSTERNowTimestamp().Substring(0, 8), ref DSHKASAM, ref DSHTSSAM);
     oAngabenAufzeichnungssystem.HIS_MeldungJN = bMeldungJ;
     // Reasons are attached only when the register is not to be reported, so a reported entry
     // carries none.
     if (!bMeldungJ)
     {
      foreach (KeyValuePair<Misc.ELSTER_MeldungN_Grund, string> oGrund in oListeGrund) oAngabenAufzeichnungssystem.addHIS_MeldungN_Grund(oGrund.Key, oGrund.Value);
     }

     // The list is created the first time a register number is seen; a repeated register number
     // appends to it.
     if (!m_slistKasse_AngabenAS.ContainsKey(strKasseNr))
     {
      m_slistKasse_AngabenAS.Add(strKasseNr, new List<Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem>());
     }
     m_slistKasse_AngabenAS[strKasseNr].Add(oAngabenAufzeichnungssystem);

     // Company and branch data are fetched once per distinct number, and later registers of the
     // same company or branch reuse the cached object. An empty number is cached as well, under
     // the empty key.
     if (!m_slistFirma_AllgAngaben.ContainsKey(oAngabenAufzeichnungssystem.HIS_ExportFirmaNr))
     {
      m_slistFirma_AllgAngaben.Add(oAngabenAufzeichnungssystem.HIS_ExportFirmaNr, getAllgAngaben(oAngabenAufzeichnungssystem.HIS_ExportFirmaNr));
     }

     if (!m_slistFiliale_AngabenBS.ContainsKey(oAngabenAufzeichnungssystem.HIS_ExportFilialNr))
     {
      m_slistFiliale_AngabenBS.Add(oAngabenAufzeichnungssystem.HIS_ExportFilialNr, getBetriebsstaette(oAngabenAufzeichnungssystem.HIS_ExportFilialNr));
     }
    }

    // A register with a storage branch gets a second entry built with bEinlagerungFiliale = false.
    // That entry is filed under the home branch, where getAufzeichnungssystem marks it as taken
    // out of operation on the storage start date.
    if (oAngabenAufzeichnungssystem.HIS_EinlagerungFilialNr != string.Empty)
    {
     // The reporting check is repeated with false for this home-branch view, so its result can
     // differ from the first entry's.
     bMeldungJ = Misc.checkKasseMeldungJN(oKasse, out oListeGrund, false);
     oAngabenAufzeichnungssystem = getAufzeichnungssystem(oKasse, AI_ELSTER_Settings.getELSTERNowDatumISO(false), ref DSHKASAM, ref DSHTSSAM, false);
     oAngabenAufzeichnungssystem.HIS_MeldungJN = bMeldungJ;
     if (!bMeldungJ)
     {
      foreach (KeyValuePair<Misc.ELSTER_MeldungN_Grund, string> oGrund in oListeGrund) oAngabenAufzeichnungssystem.addHIS_MeldungN_Grund(oGrund.Key, oGrund.Value);
     }

     if (!m_slistKasse_AngabenAS.ContainsKey(strKasseNr))
     {
      m_slistKasse_AngabenAS.Add(strKasseNr, new List<Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem>());
     }
     m_slistKasse_AngabenAS[strKasseNr].Add(oAngabenAufzeichnungssystem);

     // Unlike the first entry, empty company or branch numbers are not cached for this second
     // entry.
     if (oAngabenAufzeichnungssystem.HIS_ExportFirmaNr != string.Empty && !m_slistFirma_AllgAngaben.ContainsKey(oAngabenAufzeichnungssystem.HIS_ExportFirmaNr))
     {
      m_slistFirma_AllgAngaben.Add(oAngabenAufzeichnungssystem.HIS_ExportFirmaNr, getAllgAngaben(oAngabenAufzeichnungssystem.HIS_ExportFirmaNr));
     }

     if (oAngabenAufzeichnungssystem.HIS_ExportFilialNr != string.Empty && !m_slistFiliale_AngabenBS.ContainsKey(oAngabenAufzeichnungssystem.HIS_ExportFilialNr))
     {
      m_slistFiliale_AngabenBS.Add(oAngabenAufzeichnungssystem.HIS_ExportFilialNr, getBetriebsstaette(oAngabenAufzeichnungssystem.HIS_ExportFilialNr));
     }
    }
   }
  }
  catch (Exception e)
  {
   // An exception ends the whole register loop. In AutoModus the error is only logged; otherwise
   // it is also shown as an error box.
   schreibeProtokollDatei("FEHLER: " + e.ToString(), m_oExportSettings.AutoModus ? MessageBoxIcon.None : MessageBoxIcon.Error);
  }
  finally
  {
   // Both tables are closed and disposed on every path, including the early -1 returns.
   if (DSHKASAM != null)
   {
    if (DSHKASAM.isValid()) DSHKASAM.close();
    DSHKASAM.Dispose();
   }

   if (DSHTSSAM != null)
   {
    if (DSHTSSAM.isValid()) DSHTSSAM.close();
    DSHTSSAM.Dispose();
   }
  }

  return 0;
 }

 //------------------------------------------------------------------------------

 public static Aufzeichnung146aAufzeichnung146aAllgAngaben getAllgAngaben(string strFirmaNr)
 {
  // Builds the company block. An empty number or an invalid company yields a placeholder named
  // Firma <nr> UNBEKANNT with legal form 0 and an empty tax number, so callers always get a
  // non-null object.
  Aufzeichnung146aAufzeichnung146aAllgAngaben oAllgAngaben = new Aufzeichnung146aAufzeichnung146aAllgAngaben();

  oAllgAngaben.HIS_FirmaNr = strFirmaNr;
  oAllgAngaben.HIS_IstGueltig = strFirmaNr != string.Empty;
  if (oAllgAngaben.HIS_IstGueltig)
  {
   using (AI_Firma oFirma = AI_Firma.getObject(strFirmaNr, true))
   {
    // istGueltig decides validity, so a company that is found but invalid also ends in the
    // placeholder below.
    oAllgAngaben.HIS_IstGueltig = oFirma.istGueltig();
    if (oAllgAngaben.HIS_IstGueltig)
    {
     oAllgAngaben.HIS_FirmaNr = oFirma.getNummer();
     oAllgAngaben.HIS_ELSTERSteuerNr = oFirma.getElsterSteuerNr().Trim();

     // Natural persons get the person block, all others the company-name block; only one of the
     // two is set.
     if (oFirma.getIstNatuerlichePerson())
     {
      Aufzeichnung146aAufzeichnung146aAllgAngabenNatuerlichePerson oNatuerlichePerson = new Aufzeichnung146aAufzeichnung146aAllgAngabenNatuerlichePerson();
      oNatuerlichePerson.IdNr = oFirma.getNatPersIdNr();
      oNatuerlichePerson.Anrede = oFirma.getNatPersAnrede();
      oNatuerlichePerson.HIS_AnredeText = oFirma.getNatPersAnredeText();
      oNatuerlichePerson.Name = oFirma.getNatPersNachname();
      oNatuerlichePerson.Vorname = oFirma.getNatPersVorname();
      oNatuerlichePerson.Namenszusatz = oFirma.getNatPersNamenszusatz();

      DateTime oDate = oFirma.getNatPersGeburtsdatum();
      // DateTime.MinValue and MaxValue both mean there is no birth date and become an empty
      // string. Any other date is written as dd.MM.yyyy.
      oNatuerlichePerson.Geburtsdatum = oDate != DateTime.MinValue && oDate != DateTime.MaxValue ? oDate.ToString("dd.MM.yyyy") : "";

      oAllgAngaben.NatuerlichePerson = oNatuerlichePerson;
     }
     else
     {
      Aufzeichnung146aAufzeichnung146aAllgAngabenNichtNatuerlichePerson oNichtNatuerlichePerson = new Aufzeichnung146aAufzeichnung146aAllgAngabenNichtNatuerlichePerson();
      oNichtNatuerlichePerson.Firmenname = oFirma.getName1().Trim();
      oNichtNatuerlichePerson.Rechtsform = oFirma.getRechtsForm();
      oNichtNatuerlichePerson.HIS_RechtsformText = AI_Firma.getRechtsFormText(oNichtNatuerlichePerson.Rechtsform);

      oAllgAngaben.NichtNatuerlichePerson = oNichtNatuerlichePerson;
     }

     // The country code is normalised: a lone D is treated as DE, so both take the domestic
     // address form.
     string strLandISO = DBCode.fabtrim(oFirma.getLand()).Trim().ToUpper();
     if (strLandISO == "D") strLandISO = "DE";

     if (strLandISO == "DE")
     {
      Aufzeichnung146aAufzeichnung146aAllgAngabenAdresseAdrInl oAdrInl = new Aufzeichnung146aAufzeichnung146aAllgAngabenAdresseAdrInl();

      string strStrasse;
      string strHausnummer;
      string strHausnummerZusatz;
      getStrasse_Hausnummer_HausnummernZusatz(strLandISO, oFirma.getStrasse().Trim(), out strStrasse, out strHausnummer, out strHausnummerZusatz);
      oAdrInl.Strasse = strStrasse;
      oAdrInl.Hausnummer = strHausnummer;
      if (strHausnummerZusatz != string.Empty) oAdrInl.Hausnummernzusatz = strHausnummerZusatz;

      oAdrInl.Postleitzahl = oFirma.getPLZ().Trim();
      oAdrInl.Ort = oFirma.getOrt().Trim();

      oAllgAngaben.Adresse.AdrInl = oAdrInl;
     }
     else
     {
      //Auslandsadresse mit 2-buchstabigem Staatenschlüssel (ISO 3166-1 alpha-2)
      Aufzeichnung146aAufzeichnung146aAllgAngabenAdresseAdrAusl oAdrAusl = new Aufzeichnung146aAufzeichnung146aAllgAngabenAdresseAdrAusl();

      String strLandISO_Alpha2;
      String strLandISO_Alpha3;
      // The foreign address is set only when the country resolves to an alpha-2 code; otherwise
      // Adresse gets neither form.
      if (MiroRo.Misc.AI_Einstellungen.ErmittleLandISO_Alpha2(oFirma.getLand(), out strLandISO_Alpha2, out strLandISO_Alpha3))
      {
       string strStrasse;
       string strHausnummer;
       string strHausnummerZusatz;
       getStrasse_Hausnummer_HausnummernZusatz(strLandISO_Alpha2, oFirma.getStrasse().Trim(), out strStrasse, out strHausnummer, out strHausnummerZusatz);
       oAdrAusl.Strasse = strStrasse;
       oAdrAusl.Hausnummer = strHausnummer;
       if (strHausnummerZusatz != string.Empty) oAdrAusl.Hausnummernzusatz = strHausnummerZusatz;

       oAdrAusl.Postleitzahl = oFirma.getPLZ().Trim();
       oAdrAusl.Ort = oFirma.getOrt().Trim();
       oAdrAusl.Land = strLandISO_Alpha2;
       oAllgAngaben.Adresse.AdrAusl = oAdrAusl;
      }
     }
    } //if (oAllgAngaben.HIS_IstGueltig)
   }
  }

  // Reached for an empty number, an invalid company, or validity lost inside the block above. Any
  // person block already filled stays as it is; only the tax number and the company-name block are
  // overwritten.
  if (!oAllgAngaben.HIS_IstGueltig)
  {
   oAllgAngaben.HIS_ELSTERSteuerNr = "";

   Aufzeichnung146aAufzeichnung146aAllgAngabenNichtNatuerlichePerson oNichtNatuerlichePerson = new Aufzeichnung146aAufzeichnung146aAllgAngabenNichtNatuerlichePerson();
   oNichtNatuerlichePerson.Firmenname = $"Firma {strFirmaNr} {"UNBEKANNT"}";
   oNichtNatuerlichePerson.Rechtsform = 0;
   oAllgAngaben.NichtNatuerlichePerson = oNichtNatuerlichePerson;
  }

  return oAllgAngaben;
 }

 //---

 public static Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette getBetriebsstaette(string strFilialNr)
 {
  // Builds the branch block in the same pattern. A valid branch yields the name Fil <nr> <name1>,
  // its owning company, its ISO country and its address. An empty or invalid number yields Fil
  // <nr> UNBEKANNT with empty company and country.
  Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette oAngabenZuBetriebsstaette = new Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette();

  oAngabenZuBetriebsstaette.HIS_FilialeNr = strFilialNr;
  oAngabenZuBetriebsstaette.HIS_IstGueltig = strFilialNr != string.Empty;
  if (oAngabenZuBetriebsstaette.HIS_IstGueltig)
  {
   using (AI_Filiale oFiliale = AI_Filiale.getObject(strFilialNr, true))
   {
    oAngabenZuBetriebsstaette.HIS_IstGueltig = oFiliale.istGueltig();
    if (oAngabenZuBetriebsstaette.HIS_IstGueltig)
    {
     oAngabenZuBetriebsstaette.HIS_FilialeNr = oFiliale.getNummer();
     oAngabenZuBetriebsstaette.HIS_FirmaNr = oFiliale.getFirma();
     // The branch country comes from getFilialeLandISO and is stored in HIS_LandISO for later use.
     oAngabenZuBetriebsstaette.HIS_LandISO = Misc.getFilialeLandISO(oFiliale, true);
     oAngabenZuBetriebsstaette.BezeichnungBetriebsstaette = $"Fil {oFiliale.getNummer()} {oFiliale.getName1().Trim()}";

     string strDatumSchliessung = oFiliale.getSchliessungsDatumISO().Trim();
     // Only an eight-character ISO string counts as a closure date. Anything else leaves
     // AusserbetriebnahmeBetrieb unset.
     if (strDatumSchliessung.Length == 8)
      oAngabenZuBetriebsstaette.AusserbetriebnahmeBetrieb = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(strDatumSchliessung);

     Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaetteAdresse oAdresse = new Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaetteAdresse();
     oAdresse = new Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaetteAdresse();
     string strStrasse;
     string strHausnummer;
     string strHausnummerZusatz;
     // The branch street line is split into street, number and suffix in the same way as company
     // addresses.
     getStrasse_Hausnummer_HausnummernZusatz(oAngabenZuBetriebsstaette.HIS_LandISO, oFiliale.getStrasse().Trim(), out strStrasse, out strHausnummer, out strHausnummerZusatz);
     oAdresse.Strasse = strStrasse;
     oAdresse.Hausnummer = strHausnummer;
     if (strHausnummerZusatz != string.Empty) oAdresse.Hausnummernzusatz = strHausnummerZusatz;
     oAdresse.Strasse = strStrasse;
     oAdresse.Hausnummer = strHausnummer;
     if (strHausnummerZusatz != string.Empty) oAdresse.Hausnummernzusatz = strHausnummerZusatz;
     oAdresse.Postleitzahl = oFiliale.getPLZ().Trim();
     oAdresse.Ort = oFiliale.getOrt().Trim();
     oAngabenZuBetriebsstaette.Adresse = oAdresse;
    }
   }
  }
  if (!oAngabenZuBetriebsstaette.HIS_IstGueltig)
  {
   oAngabenZuBetriebsstaette.BezeichnungBetriebsstaette = $"Fil {strFilialNr} {"UNBEKANNT"}";
   oAngabenZuBetriebsstaette.HIS_FirmaNr = "";
   oAngabenZuBetriebsstaette.HIS_LandISO = "";
  }

  return oAngabenZuBetriebsstaette;
 }

 //---

 public static Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem getAufzeichnungssystem(AI_Kasse oKasse, bool bEinlagerungFiliale = true)
 { 
  // Convenience form: the stand date is today's ELSTER ISO date.
  return getAufzeichnungssystem(oKasse, AI_ELSTER_Settings.getELSTERNowDatumISO(false), bEinlagerungFiliale);
 }

 /// <summary>
 /// Opens both register tables for a single lookup. It returns null when either table cannot be
 /// opened or selected, or when building throws, so callers must check for null.
 /// </summary>
 public static Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem getAufzeichnungssystem(AI_Kasse oKasse, string strStandDatumISO, bool bEinlagerungFiliale = true)
 {
  DBDatei DSHKASAM = null;
  DBDatei DSHTSSAM = null;
  try
  {
   DSHKASAM = new DBDatei("DSHKASAM");
   if (!DSHKASAM.isValid() || DSHKASAM.select("DSHKASAD") != DBCode.__r4success)
   {
    return null;
   }

   DSHTSSAM = new DBDatei("DSHTSSAM");
   if (!DSHTSSAM.isValid() || DSHTSSAM.select("DSHTSSAD") != DBCode.__r4success)
   {
    return null;
   }

   // The finally block runs only after this call has returned, so both tables stay open while the
   // builder reads them.
   return getAufzeichnungssystem(oKasse, strStandDatumISO, ref DSHKASAM, ref DSHTSSAM, bEinlagerungFiliale);
  }
  catch
  {
   return null;
  }
  finally
  {
   if (DSHKASAM != null)
   {
    if (DSHKASAM.isValid()) DSHKASAM.close();
    DSHKASAM.Dispose();
   }

   if (DSHTSSAM != null)
   {
    if (DSHTSSAM.isValid()) DSHTSSAM.close();
    DSHTSSAM.Dispose();
   }
  }
 }

 /// <summary>
 /// Builds one register's system entry. Both table handles must already be open and selected;
 /// leseDaten and the overload above ensure this.
 /// </summary>
 public static Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem getAufzeichnungssystem(AI_Kasse oKasse, string strStandDatumISO, ref DBDatei DSHKASAM, ref DBDatei DSHTSSAM, bool bEinlagerungFiliale = true)
 {
  string strKasseNr = oKasse.getNummer();

  Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oAngabenAufzeichnungssystem = new Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem();

  oAngabenAufzeichnungssystem.HIS_KasseNr = strKasseNr;
  oAngabenAufzeichnungssystem.HIS_FilialNr = oKasse.getFiliale().Trim();
  oAngabenAufzeichnungssystem.HIS_EinlagerungFilialNr = oKasse.getEinlagerungFiliale().Trim();
  // With bEinlagerungFiliale true and a storage branch set, the entry is filed under the storage
  // branch, otherwise under the home branch. The same rule is applied again further down.
  oAngabenAufzeichnungssystem.HIS_ExportFilialNr = bEinlagerungFiliale && oAngabenAufzeichnungssystem.HIS_EinlagerungFilialNr != string.Empty ? oAngabenAufzeichnungssystem.HIS_EinlagerungFilialNr : oAngabenAufzeichnungssystem.HIS_FilialNr;
  oAngabenAufzeichnungssystem.HIS_AbwFirmaNr = oKasse.getELSTER_MeldungAbwFirma().Trim();

  using (AI_Filiale oFiliale = AI_Filiale.getObject(oAngabenAufzeichnungssystem.HIS_FilialNr, true))
  {
   if (oFiliale.istGueltig())
   {
    oAngabenAufzeichnungssystem.HIS_FirmaNr = oFiliale.getFirma();
   }
  }
  // A deviating reporting company set on the register overrides the company that owns the branch.
  // HIS_FirmaNr is filled only when the home branch is valid.
  oAngabenAufzeichnungssystem.HIS_ExportFirmaNr = oAngabenAufzeichnungssystem.HIS_AbwFirmaNr != string.Empty ? oAngabenAufzeichnungssystem.HIS_AbwFirmaNr : oAngabenAufzeichnungssystem.HIS_FirmaNr;

  oAngabenAufzeichnungssystem.Art = 1; //1 = Sonstige, 2 = Elektr./elektronische − Registrierkasse 3 = Kassensystem , 4 = PC-Kassenprogramm
  oAngabenAufzeichnungssystem.Software = "HIS::POS";
  oAngabenAufzeichnungssystem.Hersteller = "Syvono Informatik GmbH";

  //SEARCH LETZTE / AKTIVE Kasse in BS
  bool bGevlinden = false;
  // Walks the register's rows from the seek position while KASSE still matches and Z_NR_DATUM is
  // not later than the stand date. Fixed-width yyyyMMdd strings compare in date order, and each
  // matching row overwrites the three values, so the last one read wins.
  for (DSHKASAM.HISSeek(strKasseNr); DSHKASAM.GetStr("KASSE") == strKasseNr && string.Compare(DSHKASAM.GetStr("Z_NR_DATUM"), strStandDatumISO) <= 0; DSHKASAM.HISSkip())
  {
   bGevlinden = true;

   oAngabenAufzeichnungssystem.SeriennummerAS = DSHKASAM.GetTrim("SERIENNR");
   oAngabenAufzeichnungssystem.HIS_HardwareHerstellerSysteminfo = DSHKASAM.GetTrim("BRAND");
   oAngabenAufzeichnungssystem.HIS_HardwareModellSysteminfo = DSHKASAM.GetTrim("MODELL");
  }

  if (!bGevlinden) //Fallback wenn DSHKASAD / DSHKASAM noch gar keine Zeile zu strKasseNr hat
  {
   oAngabenAufzeichnungssystem.SeriennummerAS = oKasse.getAISerienNrKasse().Trim();

   oAngabenAufzeichnungssystem.HIS_HardwareHerstellerSysteminfo = oKasse.getHardwareHerstellerSysteminfo().Trim();
   oAngabenAufzeichnungssystem.HIS_HardwareModellSysteminfo = oKasse.getHardwareModellSysteminfo().Trim();
  }

  oAngabenAufzeichnungssystem.HIS_HardwareHerstellerModellManuell = oKasse.getHardwareHerstellerModellManuell().Trim();
  // Modell is combined from the system-info manufacturer and model and the manual entry by
  // getHardwareHerstellerModell4Export.
  oAngabenAufzeichnungssystem.Modell = MiroRo.Kasse.Misc.getHardwareHerstellerModell4Export(oAngabenAufzeichnungssystem.HIS_HardwareHerstellerSysteminfo, oAngabenAufzeichnungssystem.HIS_HardwareModellSysteminfo, oAngabenAufzeichnungssystem.HIS_HardwareHerstellerModellManuell);

  // TSE data is looked up for a register without a storage branch, or for the home-branch entry
  // (false) of a register with a TSE ID above 0 and a serial number. The storage-branch entry
  // never gets TSE data.
  if ((oKasse.getTSEID() > 0 && oKasse.getTSESerienNr().Trim() != string.Empty && !bEinlagerungFiliale) || oAngabenAufzeichnungssystem.HIS_EinlagerungFilialNr == string.Empty)
  {
   string strTSESerienNr = oKasse.getTSESerienNr().Trim();

   // Only rows up to the stand date whose SERIAL equals the register's TSE serial are used. Later
   // matches overwrite serial, type, BSI ID and TSE ID, while InbetriebnahmeTSE is filled only
   // while it still equals string.Empty.
   for (DSHTSSAM.HISSeek(strKasseNr); DSHTSSAM.GetStr("KASSE") == strKasseNr && string.Compare(DSHTSSAM.GetStr("BON_ID_DAT"), strStandDatumISO) <= 0; DSHTSSAM.HISSkip())
   {
    if (DSHTSSAM.GetStr("SERIAL").Trim() != strTSESerienNr) continue;

    oAngabenAufzeichnungssystem.SeriennummerTSE = DSHTSSAM.GetTrim("SERIAL_OCT"); //Seriennummer der Technischen Sicherheitseinrichtung

    oAngabenAufzeichnungssystem.ArtTSE = 2;
    oAngabenAufzeichnungssystem.ArtTSESpecified = true;

    if (oAngabenAufzeichnungssystem.InbetriebnahmeTSE == string.Empty && DSHTSSAM.GetTrim("BON_ID_DAT") != string.Empty)
     oAngabenAufzeichnungssystem.InbetriebnahmeTSE = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(DSHTSSAM.GetTrim("BON_ID_DAT"));

    oAngabenAufzeichnungssystem.BSIID = DSHTSSAM.GetTrim("ZERTID_BSI").Replace("BSI-K-TR-", ""); //BSI-Prüfnummer "BSI-K-TR-" streichen!
    oAngabenAufzeichnungssystem.HIS_TSEID = DSHTSSAM.GetTrim("TSE_ID"); //TSE-ID
   }
  }

  oAngabenAufzeichnungssystem.HIS_Bemerkungen = oKasse.getELSTER_Bemerkungen().Trim();

  // Storage-branch entry: the acquisition date is the storage start date, and the automatic remark
  // marks storage only. A recorded decommission date is copied together with its reason.
  if (bEinlagerungFiliale && oAngabenAufzeichnungssystem.HIS_EinlagerungFilialNr != string.Empty)
  {
   oAngabenAufzeichnungssystem.HIS_ExportFilialNr = oAngabenAufzeichnungssystem.HIS_EinlagerungFilialNr;

   oAngabenAufzeichnungssystem.AnschaffungAS = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(oKasse.getEinlagerungDatumVonISO().Trim());

   oAngabenAufzeichnungssystem.appendHIS_BemerkungAuto("NUR Lagerung / KEINE Nutzung in dieser Betriebsstätte", false);

   if (oKasse.getAusserbetriebnahmeDatumISO().Trim() != string.Empty)
   {
    oAngabenAufzeichnungssystem.AusserbetriebnahmeAS = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(oKasse.getAusserbetriebnahmeDatumISO().Trim());
    oAngabenAufzeichnungssystem.GrundAusserbetriebnahme = oKasse.getAusserbetriebnahmeGrund().Trim();
   }
  }
  else
  {
   // Home-branch entry: acquisition and commissioning dates come from the register. When a storage
   // branch exists, the storage start date becomes the decommission date with the reason
   // Einlagerung in Fil <nr>, and this takes precedence over a recorded decommission date.
   oAngabenAufzeichnungssystem.HIS_ExportFilialNr = oAngabenAufzeichnungssystem.HIS_FilialNr;

   oAngabenAufzeichnungssystem.AnschaffungAS = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(oKasse.getAnschaffungDatumISO().Trim());
   oAngabenAufzeichnungssystem.InbetriebnahmeAS = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(oKasse.getInbetriebnahmeDatumISO().Trim());

   if (oAngabenAufzeichnungssystem.HIS_EinlagerungFilialNr != string.Empty)
   {
    oAngabenAufzeichnungssystem.AusserbetriebnahmeAS = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(oKasse.getEinlagerungDatumVonISO().Trim());
    oAngabenAufzeichnungssystem.GrundAusserbetriebnahme = "Einlagerung in Fil " + oAngabenAufzeichnungssystem.HIS_EinlagerungFilialNr;
   }
   else if (oKasse.getAusserbetriebnahmeDatumISO().Trim() != string.Empty)
   {
    oAngabenAufzeichnungssystem.AusserbetriebnahmeAS = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(oKasse.getAusserbetriebnahmeDatumISO().Trim());
    oAngabenAufzeichnungssystem.GrundAusserbetriebnahme = oKasse.getAusserbetriebnahmeGrund().Trim();
   }
  }

  return oAngabenAufzeichnungssystem;
 }

 //------------------------------------------------

 public static void getStrasse_Hausnummer_HausnummernZusatz(string strLandISOAlpha, string strInStrasse, out string strOutStrasse, out string strOutHausnummer, out string strOutHausnummernZusatz)
 {
  // Splits the street line into street and house number, then moves everything from the first
  // non-digit of the number into the suffix. For example, 12a gives 12 and a, and 12 b gives 12
  // and b. An empty number becomes 0.
  MiroRo.Misc.AI_GlobaleFunktionenCS.getStrasseHausNr("DE", strInStrasse, out strOutStrasse, out strOutHausnummer);

  strOutHausnummernZusatz = "";

  if (strOutHausnummer.Length > 0)
  {
   int iPosHausnrZus = -1;
   for (int i = 0; i < strOutHausnummer.Length; i++)
   {
    if (!char.IsDigit(strOutHausnummer[i]))
    {
     iPosHausnrZus = i;
     break;
    }
   }
   // Position 0 is excluded, so a number without leading digits (like A3) stays whole instead of
   // being emptied. An all-digit number leaves the position at -1 and also stays whole.
   if (iPosHausnrZus > 0)
   {
    strOutHausnummernZusatz = strOutHausnummer.Substring(iPosHausnrZus).Trim();
    strOutHausnummer = strOutHausnummer.Substring(0, iPosHausnrZus);
   }
  }
  else
   strOutHausnummer = "0";

  strOutStrasse = strOutStrasse.Trim();
  strOutHausnummer = strOutHausnummer.Trim();
  strOutHausnummernZusatz = strOutHausnummernZusatz.Trim();
 }

 //#####################################################################################
 //#####################################################################################
 //#####################################################################################
 //### LISTEN-ERSTELLUNG AKTUELL #######################################################

 private int erzeugeListeFirma_Filiale_Aufzeichnung146a_Aktuell()
 {
  // Counts the distinct company/branch pairs created, not the registers.
  int iAnzFilialen = 0;

  // The caches are rebuilt first, because the grouping below reads only them.
  leseDaten();

  m_slistFirma_Filiale_Aufzeichnung146a_Aktuell = new SortedList<string, SortedList<string, Aufzeichnung146a>>();
  m_bListeFirma_Filiale_Aufzeichnung146a_Aktuell_MeldungJ_FehlerJN = false;

  foreach (KeyValuePair<string, List<Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem>> oKasseNr_mit_Listeoutput_Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem in m_slistKasse_AngabenAS)
  {
   string strKasseNr = oKasseNr_mit_Listeoutput_Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem.Key;
   foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oAngabenAufzeichnungssystem in oKasseNr_mit_Listeoutput_Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem.Value)
   {

            string strFilialNr = oAngabenAufzeichnungssystem.HIS_ExportFilialNr;
            string strFirmaNr = oAngabenAufzeichnungssystem.HIS_ExportFirmaNr;
            if (!m_slistFirma_Filiale_Aufzeichnung146a_Aktuell.ContainsKey(strFirmaNr))
          {
             m_slistFirma_Filiale_Aufzeichnung146a_Aktuell.Add(strFirmaNr, new SortedList<string, Aufzeichnung146a>());
            }
            if (!m_slistFirma_Filiale_Aufzeichnung146a_Aktuell[strFirmaNr].ContainsKey(strFilialNr))
            {
             // A new record is created per pair from DeepCopy() results of the cached company and
             // branch data, not from the cached objects themselves.
             Aufzeichnung146a oAufzeichnung146a = new Aufzeichnung146a();

             if (m_slistFirma_AllgAngaben.ContainsKey(strFirmaNr))
             {
              oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben = m_slistFirma_AllgAngaben[strFirmaNr].DeepCopy();
              // The tax number is taken from the company block, so an unknown company leaves it
              // empty through the placeholder.
              oAufzeichnung146a.Aufzeichnung146a1.StNr = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.HIS_ELSTERSteuerNr;
             }

             if (m_slistFiliale_AngabenBS.ContainsKey(strFilialNr))
             {
              oAufzeichnung146a.Aufzeichnung146a1.AngabenZuBetriebsstaette = m_slistFiliale_AngabenBS[strFilialNr].DeepCopy();
             }

             oAufzeichnung146a.Aufzeichnung146a1.HIS_ExportFirmaNr = strFirmaNr;
             oAufzeichnung146a.Aufzeichnung146a1.HIS_ExportFilialNr = strFilialNr;

             oAufzeichnung146a.Aufzeichnung146a1.AngabenAufzeichnungssystem = new List<Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem>();

             m_slistFirma_Filiale_Aufzeichnung146a_Aktuell[strFirmaNr].Add(strFilialNr, oAufzeichnung146a);
             iAnzFilialen++;
           }

   // check() runs after every system entry is added, so a record's error state is re-evaluated as
   // each register joins it.
   m_slistFirma_Filiale_Aufzeichnung146a_Aktuell[strFirmaNr][strFilialNr].addAufzeichnungssystem(oAngabenAufzeichnungssystem);
   m_slistFirma_Filiale_Aufzeichnung146a_Aktuell[strFirmaNr][strFilialNr].check();

   if (m_slistFirma_Filiale_Aufzeichnung146a_Aktuell[strFirmaNr][strFilialNr].getHIS_MeldungJ_FehlerJN(true))
   {
    m_bListeFirma_Filiale_Aufzeichnung146a_Aktuell_MeldungJ_FehlerJN = true;
   }

  }
 }
  return iAnzFilialen;
 }

 //#####################################################################################
 //#####################################################################################
 //#####################################################################################
 //### LISTEN-ERSTELLUNG BASIS #########################################################

 private int leseListeFirma_Filiale_Aufzeichnung146a_Basis(string strModus)
 {
  // Returns the number of accepted files, 0 without ID_Basis, and -1 when the backup folder for
  // that ID cannot be resolved. Only the top folder is searched.
  int iAnzFilialen = 0;

  if (m_oExportSettings.ID_Basis == string.Empty)
  {
   return 0;
  }

  string strExportPfad4ID;
  if (!Misc.getELSTERExportBackupPfadIntern(m_oExportSettings.ID_Basis, out strExportPfad4ID, false))
  {
   return -1;
  }

  // A new list is created only once the folder is known, so an early return leaves the Basis list
  // null.
  m_slistFirma_Filiale_Aufzeichnung146a_Basis = new SortedList<string, SortedList<string, Aufzeichnung146a>>();


  switch (strModus.ToUpper())
  {

   case "JSON":
    string[] strJSONDateiList = System.IO.Directory.GetFiles(strExportPfad4ID, "*.json", System.IO.SearchOption.TopDirectoryOnly);

    for (int i = 0; i < strJSONDateiList.Length; i++)
    {
     string strJSONDatei = strJSONDateiList[i];

     // Files whose name contains _AendStNrAbmeld_ are skipped, so these files never enter the
     // baseline.
     if (System.IO.Path.GetFileName(strJSONDatei).Contains("_AendStNrAbmeld_")) continue;

     string strInhalt = "";
     {
      // Read as UTF-8 without BOM, matching how erzeugeXMLDateien writes the JSON files.
      using (StreamReader oStreamReaderJSONDatei = new StreamReader(strJSONDatei, new UTF8Encoding(false)))
      {
       strInhalt = oStreamReaderJSONDatei.ReadToEnd();
       oStreamReaderJSONDatei.Close();
      }
     }

     try
     {
      // A file that fails to parse is ignored silently. An accepted file is counted even when its
      // company/branch pair already exists and addAufzeichnung keeps the earlier record.
      Aufzeichnung146a oAufzeichnung146a = JsonConvert.DeserializeObject<Aufzeichnung146a>(strInhalt);
      if (leseListeAufzeichnung146a_checkAufzeichnung(ref oAufzeichnung146a))
      {
       ListeFirma_Filiale_Aufzeichnung146a_addAufzeichnung(oAufzeichnung146a, ref m_slistFirma_Filiale_Aufzeichnung146a_Basis);
       iAnzFilialen++;
      }
     }
     catch
     {
     }
    } //for (int i = 0; i < strJSONDateiList.Length; i++)
    break;

   case "XML":
    string[] strXMLDateiList = System.IO.Directory.GetFiles(strExportPfad4ID, "*.xml", System.IO.SearchOption.TopDirectoryOnly);

    for (int i = 0; i < strXMLDateiList.Length; i++)
    {
     string strXMLDatei = strXMLDateiList[i];

     // The XML branch applies the same file-name filter and the same record validation as the JSON
     // branch.
     if (System.IO.Path.GetFileName(strXMLDatei).Contains("_AendStNrAbmeld_")) continue;

     XmlSerializer ser = new XmlSerializer(typeof(Aufzeichnung146a));
     using (FileStream fs = new FileStream(strXMLDatei, System.IO.FileMode.OpenOrCreate))
     {
      using (TextReader tr = new StreamReader(fs, new UTF8Encoding(false)))
      {
       try
       {
        Aufzeichnung146a oAufzeichnung146a = (Aufzeichnung146a)ser.Deserialize(tr);
        if (leseListeAufzeichnung146a_checkAufzeichnung(ref oAufzeichnung146a))
        {
         ListeFirma_Filiale_Aufzeichnung146a_addAufzeichnung(oAufzeichnung146a, ref m_slistFirma_Filiale_Aufzeichnung146a_Basis);
         iAnzFilialen++;
        }
        break;
       }
       catch (Exception)
       {
        continue;
       }
       finally
       {
        fs.Close();
        tr.Close();
       }
      }
     }
    } //for (int i = 0; i < strXMLDateiList.Length; i++)
    break;

  } //switch (strModus.ToUpper())

  return iAnzFilialen;
 } //private int leseListeFirma_Filiale_Aufzeichnung146a_Basis(string strModus)

 /// <summary>
 /// Accepts a record only when the record, Aufzeichnung146a1 and its AllgAngaben,
 /// AngabenZuBetriebsstaette and AngabenAufzeichnungssystem are all non-null. Accepted records get
 /// their list text rebuilt and a missing salutation text filled in.
 /// </summary>
 public static bool leseListeAufzeichnung146a_checkAufzeichnung(ref Aufzeichnung146a oAufzeichnung146a)
 {
  bool bCheck =
   oAufzeichnung146a != null && 
   oAufzeichnung146a.Aufzeichnung146a1 != null &&
   oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben != null &&
   oAufzeichnung146a.Aufzeichnung146a1.AngabenZuBetriebsstaette != null &&
   oAufzeichnung146a.Aufzeichnung146a1.AngabenAufzeichnungssystem != null;
            if (bCheck)
  {

   oAufzeichnung146a.ListeText4ExportIntern2SortedListText();


   // Salutation codes 1, 2 and 3 map to Herr, Frau and Divers; any other code leaves the text
   // empty.
   if (oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.NatuerlichePerson != null && oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.NatuerlichePerson.Anrede > 0 && oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.NatuerlichePerson.HIS_AnredeText == "")
   {
    switch (oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.NatuerlichePerson.Anrede)
    {
     case 1: oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.NatuerlichePerson.HIS_AnredeText = "Herr"; break;
     case 2: oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.NatuerlichePerson.HIS_AnredeText = "Frau"; break;
     case 3: oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben.NatuerlichePerson.HIS_AnredeText = "Divers"; break;
    }
   }

   bCheck = true;
  }
  else
  {
   bCheck = false;
  }
  return bCheck;
 }

 /// <summary>
 /// Inserts the record under company number plus suffix and under branch number. An existing pair
 /// is kept and the new record is silently dropped. The x suffix used by
 /// erzeugeDeltaExport4AenderungStNr gives its copies a separate company key, so they do not
 /// collide with the normal record.
 /// </summary>
 public void ListeFirma_Filiale_Aufzeichnung146a_addAufzeichnung(Aufzeichnung146a oAufzeichnung146a, ref SortedList<string, SortedList<string, Aufzeichnung146a>> slistFirma_Filiale_Aufzeichnung146a, string strFirmaNrZusatz = "")
 {
  string strFirmaNr = oAufzeichnung146a.Aufzeichnung146a1.HIS_ExportFirmaNr + strFirmaNrZusatz; //!!!!!!!!!!!!!!! wichtig für DeltaExport !!!!!!!!!!!!!!!!!!!!!!!!!!!!!
  string strFilialNr = oAufzeichnung146a.Aufzeichnung146a1.HIS_ExportFilialNr;
  if (!slistFirma_Filiale_Aufzeichnung146a.ContainsKey(strFirmaNr))
  {
   slistFirma_Filiale_Aufzeichnung146a.Add(strFirmaNr, new SortedList<string, Aufzeichnung146a>());
  }
  if (!slistFirma_Filiale_Aufzeichnung146a[strFirmaNr].ContainsKey(strFilialNr))
  {
   slistFirma_Filiale_Aufzeichnung146a[strFirmaNr].Add(strFilialNr, oAufzeichnung146a);
  }
 }

 //#####################################################################################
 //#####################################################################################
 //#####################################################################################
 //### LISTEN-ERSTELLUNG EXPORT ########################################################

 private int erzeugeListeFirma_Filiale_Aufzeichnung146a_KomplettExport()
 {
  // Returns -1 when there is no current record, otherwise the number of records flagged for
  // export. Every current record appears in the export list, exported or not.
  int iAnzExport = 0;

  if (m_slistFirma_Filiale_Aufzeichnung146a_Aktuell == null || m_slistFirma_Filiale_Aufzeichnung146a_Aktuell.Count == 0)
  {
   return -1;
  }

  m_slistFirma_Filiale_Aufzeichnung146a_Export = new SortedList<string, SortedList<string, Aufzeichnung146a>>();
  m_bListeFirma_Filiale_Aufzeichnung146a_Export_MeldungJ_FehlerJN = false;

  foreach (KeyValuePair<string, SortedList<string, Aufzeichnung146a>> oFirmaNr_mit_SortedListFilialNr in m_slistFirma_Filiale_Aufzeichnung146a_Aktuell)
  {
   string strFirmaNr = oFirmaNr_mit_SortedListFilialNr.Key;

   foreach (KeyValuePair<string, Aufzeichnung146a> oFilialNr_mit_Output_Aufzeichnung146a in oFirmaNr_mit_SortedListFilialNr.Value)
   {
    string strFilialNr = oFilialNr_mit_Output_Aufzeichnung146a.Key;

    // Flags the DeepCopy() result rather than the Aktuell record, so the current list keeps its
    // unflagged state.
    Aufzeichnung146a oAufzeichnung146a = oFilialNr_mit_Output_Aufzeichnung146a.Value.DeepCopy();
    oAufzeichnung146a.setExportJN4KomplettExport(m_oExportSettings.KomplettExport_AusserbetriebnahmeAS_AbDatumISO);

    ListeFirma_Filiale_Aufzeichnung146a_addAufzeichnung(oAufzeichnung146a, ref m_slistFirma_Filiale_Aufzeichnung146a_Export);

    if (oAufzeichnung146a.HIS_ExportJN)
    {
     iAnzExport++;
    }

    if (oAufzeichnung146a.getHIS_MeldungJ_FehlerJN(true))
    {
     m_bListeFirma_Filiale_Aufzeichnung146a_Export_MeldungJ_FehlerJN = true;
    }

   }
  }

  return iAnzExport;
 }

 private int erzeugeListeFirma_Filiale_Aufzeichnung146a_DeltaExport()
 {
  // Same return convention as the complete export. The settings file is read for the fallback
  // option passed to setExportJN4DeltaExport.
  int iAnzExport = 0;

  if (m_slistFirma_Filiale_Aufzeichnung146a_Aktuell == null || m_slistFirma_Filiale_Aufzeichnung146a_Aktuell.Count == 0)
  {
   return -1;
  }

  // Loaded once per delta run; only DeltaExport_AusserbetriebnahmeAS_TSEDatenFallbackJN is read
  // from it below.
  AI_ELSTER_Settings oELSTER_Settings = new AI_ELSTER_Settings(Misc.getIniDatei());

  m_slistFirma_Filiale_Aufzeichnung146a_Export = new SortedList<string, SortedList<string, Aufzeichnung146a>>();
  m_bListeFirma_Filiale_Aufzeichnung146a_Export_MeldungJ_FehlerJN = false;

  string strFilialNr = "";
  string strFirmaNr = "";
  foreach (KeyValuePair<string, SortedList<string, Aufzeichnung146a>> oFirmaNr_mit_SortedListFilialNr in m_slistFirma_Filiale_Aufzeichnung146a_Aktuell)
  {
   strFirmaNr = oFirmaNr_mit_SortedListFilialNr.Key;

   foreach (KeyValuePair<string, Aufzeichnung146a> oFilialNr_mit_Output_Aufzeichnung146a in oFirmaNr_mit_SortedListFilialNr.Value)
   {
    strFilialNr = oFilialNr_mit_Output_Aufzeichnung146a.Key;

    Aufzeichnung146a oAufzeichnung146a = oFilialNr_mit_Output_Aufzeichnung146a.Value.DeepCopy();
    Aufzeichnung146a oAufzeichnung146a_Basis = null;
    if (ListeFirma_Filiale_Aufzeichnung146a_Basis.ContainsKey(strFirmaNr) && ListeFirma_Filiale_Aufzeichnung146a_Basis[strFirmaNr].ContainsKey(strFilialNr))
    {
     oAufzeichnung146a_Basis = ListeFirma_Filiale_Aufzeichnung146a_Basis[strFirmaNr][strFilialNr]; //NICHT kopieren da ref benutzt wird...

     // This flag marks the baseline entry as matched, so the second loop below skips it.
     oAufzeichnung146a_Basis.HIS_DeltaExport_OK = true;

     // The baseline's reporting and export states are copied onto the current record for later
     // texts.
     oAufzeichnung146a.HIS_DeltaExport_BasisJN = true;
     oAufzeichnung146a.HIS_DeltaExport_BasisMeldungJN = oAufzeichnung146a_Basis.HIS_MeldungJN;
     oAufzeichnung146a.HIS_DeltaExport_BasisExportJN = oAufzeichnung146a_Basis.HIS_ExportJN;
    }

    if (oAufzeichnung146a_Basis == null || (oAufzeichnung146a.HIS_MeldungJN && !oAufzeichnung146a_Basis.HIS_MeldungJN)) //neu gemeldete BS oder bisher nicht gemeldete BS , aber im DELTA-Export erstmalig gemeldet
    {
     oAufzeichnung146a.setExportJ4DeltaExportOhneBasis();
    }
    else if ((!oAufzeichnung146a.HIS_MeldungJN && !oAufzeichnung146a_Basis.HIS_MeldungJN) || (oAufzeichnung146a == oAufzeichnung146a_Basis && oAufzeichnung146a.HIS_MeldungJN && oAufzeichnung146a_Basis.HIS_MeldungJN)) //wie gehabt nicht gemeldet ODER unverändert gemeldeter Datensatz
    {
     oAufzeichnung146a.setExportN4DeltaExport();
    }
    else
    {
     // Remaining cases, such as reportable now but not before, or reportable in both and not
     // equal, are decided by comparing against the baseline record, which is passed by ref.
     oAufzeichnung146a.setExportJN4DeltaExport(ref oAufzeichnung146a_Basis, oELSTER_Settings.DeltaExport_AusserbetriebnahmeAS_TSEDatenFallbackJN);
    }


    // For an exported record flagged with a tax number change, the first branch of each company
    // stores the old and new tax number and company data, valid from the first day of the current
    // month. Later branches of that company add nothing.
    if (oAufzeichnung146a.HIS_ExportJN && oAufzeichnung146a.HIS_ListeFehler.Contains(Aufzeichnung146a.ELSTER_FehlerCode.HIS_AenderungStNr))
    {
     if (!m_slistFirma_AenderungStNr.ContainsKey(strFirmaNr))
     {
      AI_ELSTER_AenderungStNr oAenderungStNr = new AI_ELSTER_AenderungStNr()
      {
       FirmaNr = strFirmaNr,
       ELSTERStNr_NEU = oAufzeichnung146a.Aufzeichnung146a1.StNr,
       AllgAngaben_NEU = oAufzeichnung146a.Aufzeichnung146a1.AllgAngaben,
       DatumAb = new DateTime(DateTime.Now.Year, DateTime.Now.Month, 1).Date,
       ELSTERStNr_ALT = oAufzeichnung146a_Basis.Aufzeichnung146a1.StNr,
       AllgAngaben_ALT = oAufzeichnung146a_Basis.Aufzeichnung146a1.AllgAngaben
      };

      m_slistFirma_AenderungStNr.Add(strFirmaNr, oAenderungStNr);
     }
    }


    ListeFirma_Filiale_Aufzeichnung146a_addAufzeichnung(oAufzeichnung146a, ref m_slistFirma_Filiale_Aufzeichnung146a_Export);

    if (oAufzeichnung146a.HIS_ExportJN)
    {
     iAnzExport++;
    }

    // The export error flag collects over all current records, including records that are not
    // exported.
    if (oAufzeichnung146a.getHIS_MeldungJ_FehlerJN(true))
    {
     m_bListeFirma_Filiale_Aufzeichnung146a_Export_MeldungJ_FehlerJN = true;
    }

   }
  }


  //prüfen, ob gemeldete Einträge aus der Basis-Liste in der aktuellen Liste fehlen
  foreach (KeyValuePair<string, SortedList<string, Aufzeichnung146a>> oFirmaNr_mit_SortedListFilialNr in m_slistFirma_Filiale_Aufzeichnung146a_Basis)
  {
   strFirmaNr = oFirmaNr_mit_SortedListFilialNr.Key;

   foreach (KeyValuePair<string, Aufzeichnung146a> oFilialNr_mit_Output_Aufzeichnung146a in oFirmaNr_mit_SortedListFilialNr.Value)
   {
    strFilialNr = oFilialNr_mit_Output_Aufzeichnung146a.Key;
    Aufzeichnung146a oAufzeichnung146a_Basis = oFilialNr_mit_Output_Aufzeichnung146a.Value;
    // Second pass: only baseline records that were reportable and never matched a current pair are
    // added. They go in as copies carrying the missing-branch error and a not-exported reason;
    // their pair was not in the current list.
    if (!oAufzeichnung146a_Basis.HIS_MeldungJN || oAufzeichnung146a_Basis.HIS_DeltaExport_OK) continue;

    Aufzeichnung146a oAufzeichnung146a = oAufzeichnung146a_Basis.DeepCopy();

    oAufzeichnung146a.addHIS_Fehler(Aufzeichnung146a.ELSTER_FehlerCode.HIS_BSAusBasisFehltInAktuell);

    oAufzeichnung146a.addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.KeineMeldungBS);

    ListeFirma_Filiale_Aufzeichnung146a_addAufzeichnung(oAufzeichnung146a, ref m_slistFirma_Filiale_Aufzeichnung146a_Export);

  }
 }

  return iAnzExport;
 }

 public int erzeugeDeltaExport4AenderungStNr()
 {
  // Must run after the delta step, which fills m_slistFirma_AenderungStNr. Returns -1 when the
  // export list or that list is empty.
  int iAnzExport = 0;

  if (m_slistFirma_Filiale_Aufzeichnung146a_Export == null || m_slistFirma_Filiale_Aufzeichnung146a_Export.Count == 0 || m_slistFirma_AenderungStNr.Count == 0)
  {
   return -1;
  }

  string strFilialNr = "";
  string strFirmaNr = "";
  SortedList<string, SortedList<string, Aufzeichnung146a>> slistFirma_Filiale_Aufzeichnung146a_AenderungStNr = new SortedList<string, SortedList<string, Aufzeichnung146a>>();

  foreach (KeyValuePair<string, SortedList<string, Aufzeichnung146a>> oFirmaNr_mit_SortedListFilialNr in m_slistFirma_Filiale_Aufzeichnung146a_Export)
  {
   strFirmaNr = oFirmaNr_mit_SortedListFilialNr.Key;

   // Only companies with a recorded tax number change, and within them only records already
   // flagged for export, are handled.
   if (!m_slistFirma_AenderungStNr.ContainsKey(strFirmaNr)) continue;

   foreach (KeyValuePair<string, Aufzeichnung146a> oFilialNr_mit_Output_Aufzeichnung146a in oFirmaNr_mit_SortedListFilialNr.Value)
   {
    strFilialNr = oFilialNr_mit_Output_Aufzeichnung146a.Key;

    Aufzeichnung146a oAufzeichnung146a_Aktuell = oFilialNr_mit_Output_Aufzeichnung146a.Value;
    if (!oAufzeichnung146a_Aktuell.HIS_ExportJN) continue;

    Aufzeichnung146a oAufzeichnung146a = oFilialNr_mit_Output_Aufzeichnung146a.Value.DeepCopy();

    Aufzeichnung146a oAufzeichnung146a_Basis = null;
    if (ListeFirma_Filiale_Aufzeichnung146a_Basis.ContainsKey(strFirmaNr) && ListeFirma_Filiale_Aufzeichnung146a_Basis[strFirmaNr].ContainsKey(strFilialNr))
    {
     oAufzeichnung146a_Basis = ListeFirma_Filiale_Aufzeichnung146a_Basis[strFirmaNr][strFilialNr];
    }

    // A copy is prepared with false and kept only when setDeltaExport_AenderungStNr returns true.
    // The export record itself is then updated with true, whatever the copy's result was.
    if (oAufzeichnung146a.setDeltaExport_AenderungStNr(m_slistFirma_AenderungStNr[strFirmaNr] , false, oAufzeichnung146a_Basis))
    {
     ListeFirma_Filiale_Aufzeichnung146a_addAufzeichnung(oAufzeichnung146a, ref slistFirma_Filiale_Aufzeichnung146a_AenderungStNr);
    }


    oAufzeichnung146a_Aktuell.setDeltaExport_AenderungStNr(m_slistFirma_AenderungStNr[strFirmaNr], true, oAufzeichnung146a_Basis);

   }
  }


  // The collected copies join the export list under company number plus x. getExportPfadMaxLaenge
  // and erzeugeXMLDateien strip the x and pass bDeltaAenderungStNr to getDateinameXMLDatei, so
  // these copies get their own file names.
  foreach (KeyValuePair<string, SortedList<string, Aufzeichnung146a>> oFirmaNr_mit_SortedListFilialNr in slistFirma_Filiale_Aufzeichnung146a_AenderungStNr)
  {
   foreach (KeyValuePair<string, Aufzeichnung146a> oFilialNr_mit_Output_Aufzeichnung146a in oFirmaNr_mit_SortedListFilialNr.Value)
   {
    ListeFirma_Filiale_Aufzeichnung146a_addAufzeichnung(oFilialNr_mit_Output_Aufzeichnung146a.Value, ref m_slistFirma_Filiale_Aufzeichnung146a_Export, "x");
   }
  }

  return iAnzExport;
 }

 //#####################################################################################
 //#####################################################################################
 //#####################################################################################
 //### EXPORT XML-DATEIEN ##############################################################

 public static int getExportPfadMaxLaenge(SortedList<string, SortedList<string, Aufzeichnung146a>> slistFirma_Filiale_Aufzeichnung146a)
 {
  // Finds the longest exported file name, built with the exported-register list of each record,
  // and lets Misc turn that length into the maximum export path length.
  string strFirmaNr;
  string strFilialNr;
  bool bDeltaAenderungStNr;
  // The export ID is taken only to size the names.
  string strExportID = Misc.getExportIDNow();

  int iMaxLen = 0;
  foreach (KeyValuePair<string, SortedList<string, Aufzeichnung146a>> oFirmaNr_mit_SortedListFilialNr in slistFirma_Filiale_Aufzeichnung146a)
  {
   strFirmaNr = oFirmaNr_mit_SortedListFilialNr.Key; //FirmaNr
   // Keys ending in x are the tax number change copies; TrimEnd removes the x to recover the real
   // company number.
   bDeltaAenderungStNr = strFirmaNr.EndsWith("x");
   if (bDeltaAenderungStNr) strFirmaNr = strFirmaNr.TrimEnd('x');

   foreach (KeyValuePair<string, Aufzeichnung146a> oFilialNr_mit_Output_Aufzeichnung146a in oFirmaNr_mit_SortedListFilialNr.Value)
   {
    strFilialNr = oFilialNr_mit_Output_Aufzeichnung146a.Key; //FilialNr
    Aufzeichnung146a oAufzeichnung146a = oFilialNr_mit_Output_Aufzeichnung146a.Value;

    string strDateinameXMLDatei = Misc.getDateinameXMLDatei(strExportID, oAufzeichnung146a.Aufzeichnung146a1.StNr, strFirmaNr, strFilialNr, oAufzeichnung146a.Aufzeichnung146a1.HIS_ListeKassenNrExportJ, false, bDeltaAenderungStNr);
    iMaxLen = Math.Max(iMaxLen, strDateinameXMLDatei.Length);
   }
  }

  return Misc.getExportPfadMaxLaenge(iMaxLen, strExportID);
 }

 public int erzeugeXMLDateien(string strExportPfad, out string strExportID, out string strExportPfad4ID)
 {
  // Returns -1, -2 or -3 when the export folder, the internal backup folder or the exported backup
  // folder cannot be prepared. Otherwise it returns the number of files copied to the export
  // folder, or 0 when no exported XML was written.
  strExportID = Misc.getExportIDNow();

  strExportPfad4ID = "";

  if (!Misc.getELSTERExportPfad4ID(strExportID, strExportPfad, out strExportPfad4ID, true))
  {
   return -1;
  }

  string strExportPfad4ID_Intern;
  if (!Misc.getELSTERExportBackupPfadIntern(strExportID, out strExportPfad4ID_Intern, true))
  {
   return -2;
  }

  string strExportPfad4ID_Exportiert;
  if (!Misc.getELSTERExportBackupPfadExporiert(strExportID, out strExportPfad4ID_Exportiert, true))
  {
   return -3;
  }

  int countXMLDatei = 0;
  int countJSONDatei = 0;

  string strPfadBKP = "";
  // With tax number changes pending, FILSTAT.DBF is copied to ALT before the loop and to NEU after
  // it, bracketing the register date updates below. File.Copy without overwrite throws if the
  // target file already exists.
  if (m_slistFirma_AenderungStNr.Count > 0)
  {
    strPfadBKP = Path.Combine(DBCode.GetDBF(), @"BACKUP", $"ELSTERExport_{strExportID}_FILSTAT");
   
    if (!System.IO.Directory.Exists(strPfadBKP)) System.IO.Directory.CreateDirectory(strPfadBKP);
    if (!System.IO.Directory.Exists(Path.Combine(strPfadBKP, "ALT"))) System.IO.Directory.CreateDirectory(Path.Combine(strPfadBKP, @"ALT"));
    if (!System.IO.Directory.Exists(Path.Combine(strPfadBKP, "NEU"))) System.IO.Directory.CreateDirectory(Path.Combine(strPfadBKP, @"NEU"));

    File.Copy(Path.Combine(DBCode.GetDBF(), @"FILSTAT.DBF"), Path.Combine(strPfadBKP, @"ALT", "FILSTAT.DBF"));

   }

   foreach (KeyValuePair<string, SortedList<string, Aufzeichnung146a>> oFirmaNr_mit_SortedListFilialNr in m_slistFirma_Filiale_Aufzeichnung146a_Export)
  {
   string strFirmaNr = oFirmaNr_mit_SortedListFilialNr.Key; //FirmaNr
   bool bDeltaAenderungStNr = strFirmaNr.EndsWith("x");
   if (bDeltaAenderungStNr) strFirmaNr = strFirmaNr.TrimEnd('x');

   foreach (KeyValuePair<string, Aufzeichnung146a> oFilialNr_mit_Output_Aufzeichnung146a in oFirmaNr_mit_SortedListFilialNr.Value)
   {
    string strFilialNr = oFilialNr_mit_Output_Aufzeichnung146a.Key; //FilialNr
    Aufzeichnung146a oAufzeichnung146a = oFilialNr_mit_Output_Aufzeichnung146a.Value;
    // Internal fields are switched on for the internal backup files and off again before the
    // exported file, so only the backup carries them.
    oAufzeichnung146a.setHISFelderSpecified(true);

    #region EXPORT-Intern erzeugen
    {
     // The internal file name lists all registers of the record, while the exported name further
     // down lists only the exported registers.
     string strDateinameXMLDatei = Misc.getDateinameXMLDatei(strExportID, oAufzeichnung146a.Aufzeichnung146a1.StNr, strFirmaNr, strFilialNr, oAufzeichnung146a.Aufzeichnung146a1.HIS_ListeKassenNr, true, bDeltaAenderungStNr); //alle Kassen anders als Export...
     string strExportPfad_FileNr_StNrXML = Path.Combine(strExportPfad4ID_Intern, strDateinameXMLDatei);
     // The JSON file sits next to the XML with the same base name. These are the files the Basis
     // reader loads when a later run names this export ID.
     string strExportPfad_FileNr_StNrJSON = strExportPfad_FileNr_StNrXML.Replace(".xml",".json");

     try
     {
      XmlSerializer ser = new XmlSerializer(typeof(Aufzeichnung146a));
      using (XmlTextWriter writer = new XmlTextWriter(strExportPfad_FileNr_StNrXML, new UTF8Encoding(false)))
      {
       // Tab-indented output, one tab per level.
       writer.Indentation = 1;
       writer.IndentChar = '\t';
       writer.Formatting = System.Xml.Formatting.Indented;

       ser.Serialize(writer, oAufzeichnung146a);

       writer.Close();
      }
     }
     catch (Exception e)
     {
      // A write error here shows a message box and the loop continues with the next record.
      MessageBox.Show(e.ToString());
     }

     /////////////JSON/////////////////////
     try
     {
      using (StreamWriter oStreamWriterJSONDatei = new StreamWriter(strExportPfad_FileNr_StNrJSON, false, new UTF8Encoding(false)))
      {
       oStreamWriterJSONDatei.Write(JsonConvert.SerializeObject(oAufzeichnung146a, Newtonsoft.Json.Formatting.Indented));
       oStreamWriterJSONDatei.Close();
      }
     }
     catch (Exception e)
     {
      MessageBox.Show(e.ToString());
     }
    }
    #endregion EXPORT-Intern erzeugen


    oAufzeichnung146a.setHISFelderSpecified(false);

       #region EXPORT mitBackup erzeugen
       // Only records flagged for export get a file in the exported backup folder.
       if (oAufzeichnung146a.HIS_ExportJN)
      {
       //>>EXPORT-Pfad<< (mit einigen Kassen-Nr.)
       if (oAufzeichnung146a.Aufzeichnung146a1.HIS_ListeKassenNrExportJ.Count < oAufzeichnung146a.Aufzeichnung146a1.HIS_ListeKassenNr.Count)
       { //wenn nicht alle gesendet werden, können Kasse NICHT im Backup stehen bleiben
        // Runs backwards so RemoveAt does not shift indices not yet visited. It changes the record
        // inside the export list itself, so later readers of that list see only the exported
        // registers.
        for (int i = oAufzeichnung146a.Aufzeichnung146a1.AngabenAufzeichnungssystem.Count - 1; i >= 0; i--)
        {
         if (!oAufzeichnung146a.Aufzeichnung146a1.HIS_ListeKassenNrExportJ.Contains(oAufzeichnung146a.Aufzeichnung146a1.AngabenAufzeichnungssystem[i].HIS_KasseNr))
         {
          oAufzeichnung146a.Aufzeichnung146a1.AngabenAufzeichnungssystem.RemoveAt(i);
         }
        }
       }

       String strDateinameXMLDatei = Misc.getDateinameXMLDatei(strExportID, oAufzeichnung146a.Aufzeichnung146a1.StNr, strFirmaNr, strFilialNr, oAufzeichnung146a.Aufzeichnung146a1.HIS_ListeKassenNrExportJ, false, bDeltaAenderungStNr); //nur Export-Kasse für Backup
       String strExportPfad_FileNr_StNr = Path.Combine(strExportPfad4ID_Exportiert, strDateinameXMLDatei);

       //>>EXPORT XML<<
       try
       {
        XmlSerializer ser = new XmlSerializer(typeof(Aufzeichnung146a));
        using (XmlTextWriter writer = new XmlTextWriter(strExportPfad_FileNr_StNr, new UTF8Encoding(false)))
        {
         writer.Indentation = 1;
         writer.IndentChar = '\t';
         writer.Formatting = System.Xml.Formatting.Indented;

         ser.Serialize(writer, oAufzeichnung146a);

         writer.Close();
        }

        // Only files that exist after writing are counted. Serialization errors are swallowed and
        // simply count as not written.
        if (File.Exists(strExportPfad_FileNr_StNr))
        {
         countXMLDatei++;
        }
       }
       catch
       {
       }
      }
       #endregion EXPORT mitBackup erzeugen

    if (oAufzeichnung146a.HIS_ExportJN)
    {
     if (m_slistFirma_AenderungStNr.Count > 0)
     {
      //bei AenderungStNr die Daten der Kassen mit dem Export abgleichen
      if (m_slistFirma_AenderungStNr.ContainsKey(strFirmaNr) && !bDeltaAenderungStNr)
      {
       for (int i2 = 0; i2 < oAufzeichnung146a.Aufzeichnung146a1.AngabenAufzeichnungssystem.Count; i2++)
       {
        Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem KasseInfoAI = oAufzeichnung146a.Aufzeichnung146a1.AngabenAufzeichnungssystem[i2];
        string strKasseNr = KasseInfoAI.HIS_KasseNr;

        // Exported dates are in German form and are turned back into ISO strings, so the string
        // comparisons below order them by date.
        string strAnschaffungDatum = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(KasseInfoAI.AnschaffungAS);
        string strInbetriebnahmeDatum = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(KasseInfoAI.InbetriebnahmeAS);

        using (AI_Kasse oKasse = AI_Kasse.getObject(strKasseNr))
        {
         if (oKasse.getFiliale() == strFilialNr)
         {
          string strCurrentAnschaffung = oKasse.getAnschaffungDatumISO();
          // An acquisition date is raised when it is empty or earlier than the exported one; the
          // commissioning date follows the same rule.
          if (strCurrentAnschaffung.Trim() == string.Empty || string.Compare(strAnschaffungDatum, strCurrentAnschaffung) > 0)
          {
           oKasse.setAnschaffungDatumISO(strAnschaffungDatum);
          }
            
          string strCurrentInbetriebnahme = oKasse.getInbetriebnahmeDatumISO();
          if (strCurrentInbetriebnahme.Trim() == string.Empty || string.Compare(strInbetriebnahmeDatum, strCurrentInbetriebnahme) > 0)
          {
           oKasse.setInbetriebnahmeDatumISO(strInbetriebnahmeDatum);
          }
         }
         else if (oKasse.getEinlagerungFiliale() == strFilialNr)
         {
          string strCurrentEinlagerung = oKasse.getEinlagerungDatumVonISO();
          if (string.Compare(strAnschaffungDatum, strCurrentEinlagerung) > 0)
          {
           oKasse.setEinlagerungDatumVonISO(strAnschaffungDatum);
          }
         }

         // The register's ELSTER remark is overwritten with the exported remark text when the two
         // differ.
         if (oKasse.getELSTER_Bemerkungen() != KasseInfoAI.HIS_Bemerkungen) 
          oKasse.setELSTER_Bemerkungen(KasseInfoAI.HIS_Bemerkungen);
        }
       }
      }     
     } //if (m_slistFirma_AenderungStNr.Count > 0)    
    }

   }
  }

  if (m_slistFirma_AenderungStNr.Count > 0)
  {
   // Second FILSTAT.DBF copy, taken after all updates.
   File.Copy(Path.Combine(DBCode.GetDBF(), @"FILSTAT.DBF"), Path.Combine(strPfadBKP, @"NEU", "FILSTAT.DBF"));
  }

  if (countXMLDatei > 0)
  {
   // Copies the exported XML files from the backup to the export folder. strExportPfad4ID is reset
   // and then filled by copyXMLDateienExportiert.
   countJSONDatei = copyXMLDateienExportiert(strExportID, strExportPfad, out strExportPfad4ID);
  }
  return countJSONDatei;
 }

 private void loescheExportVerzeichnisse(string strExportID, string strExportPfad)
 {
 }

 /// <summary>
 /// Copies every top-level XML from the exported backup of strExportID into the export folder for
 /// that ID, overwriting existing files. Returns how many copies succeeded, or 0 when either folder
 /// cannot be resolved.
 /// </summary>
 public static int copyXMLDateienExportiert(string strExportID, string strExportPfad, out string strExportPfad4ID)
 {
  strExportPfad4ID = "";

  string strExportPfad4ID_Intern;
  if (!Misc.getELSTERExportBackupPfadExporiert(strExportID, out strExportPfad4ID_Intern, false))
  {
   return 0;
  }

  if (!Misc.getELSTERExportPfad4ID(strExportID, strExportPfad, out strExportPfad4ID, true))
  {
   return 0;
  }

  int countXMLDatei = 0;

  string[] strDateiList = System.IO.Directory.GetFiles(strExportPfad4ID_Intern, "*.xml", System.IO.SearchOption.TopDirectoryOnly);

  for (int i = 0; i < strDateiList.Length; i++)
  {
   string strDatei = strDateiList[i];

   try
   {
    // A failed copy is skipped and not counted.
    System.IO.File.Copy(strDatei, Path.Combine(strExportPfad4ID, Path.GetFileName(strDatei)), true);
    countXMLDatei++;
   }
   catch (Exception)
   {
   }
  }

  return countXMLDatei;
 }

 /// <summary>
 /// Renames the parent of the internal backup folder by appending _storniert, then marks the info
 /// record as cancelled. Returns false when the info record is missing, the path cannot be resolved
 /// or the rename fails.
 /// </summary>
 public static bool storniereELSTERExport(string strExportID)
 {
  AI_ELSTER_ExportXMLInfo oELSTER_ExportInfo = AI_ELSTER_ExportXMLInfo.getExportXMLInfo(strExportID);
  if (oELSTER_ExportInfo == null)
  {
   return false;
  }

  string strExportPfad4ID_Intern;
  if (!Misc.getELSTERExportBackupPfadIntern(strExportID, out strExportPfad4ID_Intern, false))
  {
   return false;
  }
  strExportPfad4ID_Intern = Path.GetDirectoryName(strExportPfad4ID_Intern);
  // A missing folder skips the rename, and the info record is still cancelled.
  if (Directory.Exists(strExportPfad4ID_Intern))
  {
   try
   {
    Directory.Move(strExportPfad4ID_Intern, strExportPfad4ID_Intern + @"_storniert");
   }
   catch
   {
    return false;
   }
  }

  return oELSTER_ExportInfo.setStorno();
 }

 /// <summary>
 /// Concatenates each export record's error text and open-report text, in HTML or plain form, then
 /// builds the subject and the body. The export list must already be built.
 /// </summary>
 public void getEMailText(bool bStatusEMail, out string strEMailSubject, out string strEMailBody, bool bHTML)
 {
  string strEMailText_MeldungJ_Fehler = "";
  string strEMailText_DeltaExportJ = "";
  foreach (KeyValuePair<string, SortedList<string, Aufzeichnung146a>> oFirmaNr_mit_SortedListFilialNr in m_slistFirma_Filiale_Aufzeichnung146a_Export)
  {
   foreach (KeyValuePair<string, Aufzeichnung146a> oFilialNr_mit_Output_Aufzeichnung146a in oFirmaNr_mit_SortedListFilialNr.Value)
   {
    Aufzeichnung146a oAufzeichnung146a = oFilialNr_mit_Output_Aufzeichnung146a.Value;

    if (bHTML)
    {
     strEMailText_MeldungJ_Fehler += oAufzeichnung146a.getEMailTextHTML_MeldungJ_Fehler();
     strEMailText_DeltaExportJ += oAufzeichnung146a.getEMailTextHTML_DeltaExportJ();
    }
    else
    {
     strEMailText_MeldungJ_Fehler += oAufzeichnung146a.getEMailTextTXT_MeldungJ_Fehler();
     strEMailText_DeltaExportJ += oAufzeichnung146a.getEMailTextTXT_DeltaExportJ();
    }
   }
  }

  // The joining word is aber when exactly one of the two texts is empty, otherwise und. For
  // example, errors with nothing open give FEHLER aber KEINE offenen Meldungen; neither gives
  // KEINE Fehler und KEINE offenen Meldungen.
  strEMailSubject = (bStatusEMail ? "HINWEIS " : "STATUS ") +
   "ELSTER-Meldung eAs: " +
   (strEMailText_MeldungJ_Fehler != string.Empty ? "FEHLER" : "KEINE Fehler") + (strEMailText_MeldungJ_Fehler == string.Empty ^ strEMailText_DeltaExportJ == string.Empty ? " aber " : " und ") + (strEMailText_DeltaExportJ != string.Empty ? "OFFENE Meldungen" : "KEINE offenen Meldungen");

  string strListeFehler_Timestamp = AI_ELSTER_Settings.getDeltaExportCheck_ListeAktuellFehler_Timestamp();
  string strListeExportFehler_Timestamp = AI_ELSTER_Settings.getDeltaExportCheck_ListeExportFehler_Timestamp();
  // Takes the earlier of the two error timestamps, ignoring an empty one: both set gives the
  // smaller string, and one empty gives the other.
  string strMinListeFehler_Timestamp = (strListeExportFehler_Timestamp != string.Empty && (strListeFehler_Timestamp == string.Empty || string.Compare(strListeExportFehler_Timestamp, strListeFehler_Timestamp) <= 0)) ? strListeExportFehler_Timestamp : strListeFehler_Timestamp;
  string strDeltaExportOffen_Timestamp = AI_ELSTER_Settings.getDeltaExportCheck_DeltaExportOffen_Timestamp();

  if (bHTML)
  {
   strEMailBody = this.getEMailBodyHTML(strMinListeFehler_Timestamp, strDeltaExportOffen_Timestamp, strEMailText_MeldungJ_Fehler, strEMailText_DeltaExportJ);
  }
  else
  {
   strEMailBody = this.getEMailBodyTXT(strMinListeFehler_Timestamp, strDeltaExportOffen_Timestamp, strEMailText_MeldungJ_Fehler, strEMailText_DeltaExportJ);
  }
 }

 /// <summary>
 /// Disclaimer, a rule of 120 dashes, one line each for errors and open reports (with a since-date
 /// when a timestamp exists), a hint when both occur, then the detail texts. Timestamps need at
 /// least eight characters for Substring(0, 8).
 /// </summary>
 private string getEMailBodyTXT(string strListeFehler_Timestamp, string strDeltaExportOffen_Timestamp, string strEMailText_MeldungJ_Fehler, string strEMailText_DeltaExportJ)
 {
  string strEMailBody = "WICHTIG:\r\nSie sind als Unternehmer allein verantwortlich für die korrekte und fristgerechte Meldung. Wir können Sie mit diesem Hinweis nur unterstützen. Für fehlerhaft oder nicht gemeldete Kassen übernehmen wir keine Gewähr.\r\nDie folgenden Informationen wurden auf Basis der zum Zeitpunkt dieser E-Mail im HIS vorliegenden Daten zusammengestellt und erheben keinen Anspruch auf Vollständigkeit oder Korrektheit!\r\n\r\n" + new string('-', 120) + "\r\n";

  if (strEMailText_MeldungJ_Fehler != string.Empty)
  {
   strEMailBody += $"Es gibt {(strListeFehler_Timestamp != string.Empty ? $"seit {MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(strListeFehler_Timestamp.Substring(0, 8))}" : "")}  FEHLER in den Daten (Details siehen unten).\r\n";
  }
  else
  {
   strEMailBody += "Es gibt KEINE Fehler in den Daten.\r\n";
  }

  if (strEMailText_DeltaExportJ != string.Empty)
  {
   strEMailBody += $"Es gibt {(strDeltaExportOffen_Timestamp != string.Empty ? $"seit {MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(strDeltaExportOffen_Timestamp.Substring(0, 8))}" : "")} OFFENE Meldungen (Details siehen unten).\r\n";

   if (strEMailText_MeldungJ_Fehler != string.Empty)
   {
    // The hint appears only when errors and open reports occur together.
    strEMailBody += "Hinweis: Nach Korrektur der Fehler könnten sich die Betriebsstätten / eAs ändern, für die Mitteilungen / Meldungen abzugeben sind.\r\n";
   }
  }
  else
  {
   strEMailBody += "Es gibt KEINE offenen Meldungen.\r\n";
  }

  strEMailBody += "\r\n";

  if (strEMailText_MeldungJ_Fehler != string.Empty)
  {
   strEMailBody += strEMailText_MeldungJ_Fehler;
  }

  if (strEMailText_DeltaExportJ != string.Empty)
  {
   strEMailBody += strEMailText_DeltaExportJ;
  }

  return strEMailBody;
 }

 /// <summary>
 /// Same content as the text body, with &lt;br&gt; line ends and &lt;hr&gt; as the rule.
 /// </summary>
 private string getEMailBodyHTML(string strListeFehler_Timestamp, string strDeltaExportOffen_Timestamp, string strEMailText_MeldungJ_Fehler, string strEMailText_DeltaExportJ)
 {
  string strEMailBody = "WICHTIG:<br>\r\nSie sind als Unternehmer allein verantwortlich für die korrekte und fristgerechte Meldung. Wir können Sie mit diesem Hinweis nur unterstützen. Für fehlerhaft oder nicht gemeldete Kassen übernehmen wir keine Gewähr.<br>\r\nDie folgenden Informationen wurden auf Basis der zum Zeitpunkt dieser E-Mail im HIS vorliegenden Daten zusammengestellt und erheben keinen Anspruch auf Vollständigkeit oder Korrektheit!<br>\r\n<br>\r\n";
  strEMailBody += "<hr>\r\n";

  if (strEMailText_MeldungJ_Fehler != string.Empty)
  {
   strEMailBody += $"Es gibt {(strListeFehler_Timestamp != string.Empty ? $"seit {MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(strListeFehler_Timestamp.Substring(0, 8))}" : "")}  FEHLER in den Daten (Details siehen unten).<br>\r\n";
  }
  else
  {
   strEMailBody += "Es gibt KEINE Fehler in den Daten.<br>\r\n";
  }

  if (strEMailText_DeltaExportJ != string.Empty)
  {
   strEMailBody += $"Es gibt {(strDeltaExportOffen_Timestamp != string.Empty ? $"seit {MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(strDeltaExportOffen_Timestamp.Substring(0, 8))}" : "")} OFFENE Meldungen (Details siehen unten).<br>\r\n";

   if (strEMailText_MeldungJ_Fehler != string.Empty)
   {
    strEMailBody += "Hinweis: Nach Korrektur der Fehler könnten sich die Betriebsstätten / eAs ändern, für die Mitteilungen / Meldungen abzugeben sind.<br>\r\n";
   }
  }
  else
  {
   strEMailBody += "Es gibt KEINE offenen Meldungen.<br>\r\n";
  }

  strEMailBody += "<br>\r\n";

  if (strEMailText_MeldungJ_Fehler != string.Empty)
  {
   strEMailBody += strEMailText_MeldungJ_Fehler;
  }

  if (strEMailText_DeltaExportJ != string.Empty)
  {
   strEMailBody += strEMailText_DeltaExportJ;
  }

  // The body is wrapped in an html page whose style removes padding and margin from list items.
  strEMailBody = "<html>\r\n  <head>\r\n    <style>\r\n      ul li {padding:0; margin:0;}\r\n    </style>\r\n  </head>\r\n  <body>\r\n    " + strEMailBody + "  </body></html>";

  return strEMailBody;
 }

        /// <summary>
        /// Returns an empty string when no export record has registers flagged for export with a
        /// commissioning date but no TSE data. Otherwise it returns one line per branch followed by
        /// guidance text.
        /// </summary>
        public string getText4FrageExportKasseOhneTSE()
        {
            string strFilialNr;

            string strTextTSE = "";
            foreach (KeyValuePair<string, SortedList<string, Aufzeichnung146a>> oFirmaNr_mit_SortedListFilialNr in m_slistFirma_Filiale_Aufzeichnung146a_Export)
            {
                foreach (KeyValuePair<string, Aufzeichnung146a> oFilialNr_mit_Output_Aufzeichnung146a in oFirmaNr_mit_SortedListFilialNr.Value)
                {
                    strFilialNr = oFilialNr_mit_Output_Aufzeichnung146a.Key;
                    Aufzeichnung146a oAufzeichnung146a = oFilialNr_mit_Output_Aufzeichnung146a.Value;

                    List<string> oListeKasseNr_ExportJ_TSEDatenN = oAufzeichnung146a.getHIS_ListeKassen_ExportJ_InbetrienahmeJ_TSEDatenNein();
                    if (oListeKasseNr_ExportJ_TSEDatenN != null && oListeKasseNr_ExportJ_TSEDatenN.Count > 0)
                    {
                        // For example, a line reads "- FilialNr: 7 / KassenNr: 1, 3".
                        strTextTSE += string.Format("- FilialNr: {0} / KassenNr: {1}\r\n", strFilialNr, string.Join(", ", oListeKasseNr_ExportJ_TSEDatenN));
                    }
                }
            }
            if (strTextTSE != string.Empty)
            {
                strTextTSE = $"Für folgende eAs / Kassen mit Inbetriebnahmedatum sind keine TSE-Daten angegeben:\r\n" + strTextTSE + "\r\n" +
                 $"Für eAs / Kassen mit Kassierfunktion sollten Daten zur TSE angegeben werden!" + "\r\n\r\n" +
                 $"Falls es sich um neue eAs / Kassen handelt, an denen noch keine TSE angeschlossen ist, müssen die TSE-Daten nach Inbetriebnahme der TSE über eine weitere Änderungsmitteilung / DELTA-Export an das Finanzamt gemeldet werden." + "\r\n\r\n" +
                 $"Falls es sich um eAs / Kassen handelt, an denen das TSE-Modul deaktiviert wurde (z.B. wegen Filialschließung oder Umkonfiguration des Rechners auf eine anderen KassenNr), sollten für diese eAs / Kassen unter \"ELSTER-Daten eAs / Kassen bearbeiten\" Informationen für die Einlagerung bzw. Außerbetriebnahme hinterlegt werden.";
            }

            return strTextTSE;
        }

 /// <summary>
 /// Tax number changes per company. Only the delta step adds to this list and it is never cleared
 /// here, so entries last for the life of the instance. A non-empty list switches on the FILSTAT
 /// backup and the date write-back in erzeugeXMLDateien.
 /// </summary>
 private SortedList<string, AI_ELSTER_AenderungStNr> m_slistFirma_AenderungStNr = new SortedList<string, AI_ELSTER_AenderungStNr>();

 /// <summary>
 /// Returns the live list, not a copy.
 /// </summary>
 public SortedList<string, AI_ELSTER_AenderungStNr> getListeFirma_AenderungStNr()
 {
  return m_slistFirma_AenderungStNr;
 }

 //#####################################################################################
 //#####################################################################################
 //#####################################################################################
}
}
