using MiroRo.Misc;
using Newtonsoft.Json;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;

namespace MiroRo.ELSTER
{
  /// <summary>
  /// Serialized as the root element in the namespace given here. The payload is the nested element
  /// Aufzeichnung146a plus the version attribute. HIS_ members are written only while their
  /// Specified properties return true, and members marked XmlIgnore are never written.
  /// </summary>
  [XmlType(AnonymousType = true, Namespace = "http://finkonsens.de/elster/elsternachricht/aufzeichnung146a/v1")]
  [XmlRoot(Namespace = "http://finkonsens.de/elster/elsternachricht/aufzeichnung146a/v1", IsNullable = false)]
  public class Aufzeichnung146a
  {
    /// <summary>
    /// Placeholder for a missing value, followed by label prefixes for info lines. Each prefix ends
    /// with a space so the value can follow directly, and the Kurz variants are shorter labels for
    /// the same item.
    /// </summary>
    public const string s_strInfo_KEINEAngabe = "- KEINE Angabe -";
    public const string s_strInfoPrefix_ELSTERStNr = "ELSTER-Steuernummer: ";

    public const string s_strInfoPrefix_AA_NatuerlichePerson = "Natürliche Person ";
    public const string s_strInfoPrefix_AA_NP_Anrede = "Anrede: ";
    public const string s_strInfoPrefix_AA_NP_Name = "Name: ";
    public const string s_strInfoPrefix_AA_NP_Vorname = "Vorname: ";
    public const string s_strInfoPrefix_AA_NP_Namenszusatz = "Namenszusatz: ";
    public const string s_strInfoPrefix_AA_NP_Geburtsdatum = "Geburtsdatum: ";
    public const string s_strInfoPrefix_AA_NP_IdNr = "IdNr: ";
    public const string s_strInfoPrefix_AA_NichtNatuerlichePerson = "Nicht natürliche Person ";
    public const string s_strInfoPrefix_AA_NNP_Firmenname = "Firmenname: ";
    public const string s_strInfoPrefix_AA_NNP_Rechtsform = "Rechtsform: ";

    public const string s_strInfoPrefix_Adresse = "Adresse ";
    public const string s_strInfoPrefix_Adr_Strasse = "Straße: ";
    public const string s_strInfoPrefix_Adr_Hausnummer = "Hausnummer: ";
    public const string s_strInfoPrefix_Adr_Hausnummernzusatz = "Hausnummernzusatz: ";
    public const string s_strInfoPrefix_Adr_Postleitzahl = "Postleitzahl: ";
    public const string s_strInfoPrefix_Adr_PostleitzahlKurz = "PLZ: ";
    public const string s_strInfoPrefix_Adr_Ort = "Ort: ";
    public const string s_strInfoPrefix_Adr_Land = "Land: ";

    public const string s_strInfoPrefix_BS_BezeichnungBetriebsstaette = "Bezeichnung Betriebsstätte: ";
    public const string s_strInfoPrefix_BS_BezeichnungBetriebsstaetteKurz = "Bezeichnung: ";
    public const string s_strInfoPrefix_BS_AnzahlAufzeichnungssysteme = "Anzahl der zugeordneten eAs: ";
    public const string s_strInfoPrefix_BS_Bemerkungen = "Bemerkungen zur Betriebsstaette: ";
    public const string s_strInfoPrefix_BS_BemerkungenKurz = "Bemerkungen: ";
    public const string s_strInfoPrefix_BS_AusserbetriebnahmeBetrieb = "Außerbetriebnahme Betriebsstätte: ";
    public const string s_strInfoPrefix_BS_AusserbetriebnahmeBetriebKurz = "Außerbetriebnahme: ";

    /// <summary>
    /// Maps an error code to the German message shown to users and stored in the "code=text"
    /// strings. OK maps to an empty string. Several codes share one message, for example the inland
    /// and foreign address codes for street, house number, postcode and town.
    /// </summary>
    public static string getFehlerCodeText(ELSTER_FehlerCode iFehler)
    {
      switch (iFehler)
      {
        case ELSTER_FehlerCode.OK:
          return "";
        case ELSTER_FehlerCode.SeriennummerAS_eindeutig:
          return "Seriennummer eAs / Kasse darf nur einmal genannt sein.";
        case ELSTER_FehlerCode.StNr_Pflicht:
          return "ELSTER-Steuernummer des Unternehmens / Mitteilungspflichtigen muss in den Firmenstammdaten hinterlegt werden.";
        case ELSTER_FehlerCode.Aufzeichnungssystem_angegeben:
          return "Mindestens ein Aufzeichnungssystem ist anzugeben";

        case ELSTER_FehlerCode.AA_Person_Pflicht:
          return "Es wurden keine Eingaben zum Unternehmen / Mitteilungspflichtigen vorgenommen.";
        case ELSTER_FehlerCode.AA_Person_Ausschluss:
          return "Es dürfen nur Angaben zu einer natürlichen ODER zu einer nicht natürlichen Person gemaht werden.";
        case ELSTER_FehlerCode.AA_NatuerlichePerson_IdNr_Pflicht:
          return "IdNr des Mitteilungspflichtigen muss hinterlegt werden.";
        case ELSTER_FehlerCode.AA_NatuerlichePerson_Anrede_Pflicht:
          return "Anrede des Mitteilungspflichtigen muss hinterlegt werden.";
        case ELSTER_FehlerCode.AA_NatuerlichePerson_Name_Pflicht:
          return "Name des Mitteilungspflichtigen muss hinterlegt werden.";
        case ELSTER_FehlerCode.AA_NatuerlichePerson_Vorname_Pflicht:
          return "Vorname des Mitteilungspflichtigen muss hinterlegt werden.";
        case ELSTER_FehlerCode.AA_NatuerlichePerson_Geburtsdatum_Pflicht:
          return "Geburtsdatum des Mitteilungspflichtigen muss hinterlegt werden.";
        case ELSTER_FehlerCode.AA_NatuerlichePerson_Geburtsdatum_Zukunft:
          return "Geburtsdatum des Mitteilungspflichtigen darf nicht in der Zukunft liegen.";
        case ELSTER_FehlerCode.AA_NichtNatuerlichePerson_WIdNr_Pflicht:
          return "Die Felder WIdNr und StNr dürfen nicht gemeinsam ausgefüllt werden.";
        case ELSTER_FehlerCode.AA_NichtNatuerlichePerson_Firmenname_Pflicht:
          return "Name des Unternehmens muss in den Firmenstammdaten hinterlegt werden.";
        case ELSTER_FehlerCode.AA_NichtNatuerlichePerson_Rechtsform_Pflicht:
          return "Rechtsform des Unternehmens / Mitteilungspflichtigen muss in den Firmenstammdaten hinterlegt werden.";
        case ELSTER_FehlerCode.AA_Adresse_Adresse_Pflicht:
          return "Adresse der Firma muss hinterlegt werden.";
        case ELSTER_FehlerCode.AA_Adresse_Adresse_Ausschluss:
          return "Es nur Angaben zur einer Inlands- ODER Auslandsadresse gemacht werden.";
        case ELSTER_FehlerCode.AA_Adresse_AdrInl_Strasse_fehlt:
          return "Straße des Unternehmens muss in den Firmenstammdaten hinterlegt werden.";
        case ELSTER_FehlerCode.AA_Adresse_AdrInl_Hausnr_fehlt:
          return "Hausnummer des Unternehmens muss in den Firmenstammdaten hinterlegt werden.";
        case ELSTER_FehlerCode.AA_Adresse_AdrInl_Plz_Pflicht:
          return "PLZ des Unternehmens muss in den Firmenstammdaten hinterlegt werden.";
        case ELSTER_FehlerCode.AA_Adresse_AdrInl_Ort_Pflicht:
          return "Ort des Unternehmens muss in den Firmenstammdaten hinterlegt werden.";
        case ELSTER_FehlerCode.AA_Adresse_AdrAusl_Strasse_fehlt:
          return "Straße des Unternehmens muss in den Firmenstammdaten hinterlegt werden.";
        case ELSTER_FehlerCode.AA_Adresse_AdrAusl_Hausnr_fehlt:
          return "Hausnummer des Unternehmens muss in den Firmenstammdaten hinterlegt werden.";
        case ELSTER_FehlerCode.AA_Adresse_AdrAusl_Plz_Pflicht:
          return "PLZ des Unternehmens muss in den Firmenstammdaten hinterlegt werden.";
        case ELSTER_FehlerCode.AA_Adresse_AdrAusl_Ort_Pflicht:
          return "Ort des Unternehmens muss in den Firmenstammdaten hinterlegt werden.";
        case ELSTER_FehlerCode.AA_Adresse_AdrAusl_Land_Pflicht:
          return "Land des Unternehmens muss in den Firmenstammdaten hinterlegt werden.";

        case ELSTER_FehlerCode.BS_Anzahl_Pflicht:
          return "Bitte geben Sie die Anzahl der elektronischen Aufzeichnungssysteme an.";
        case ELSTER_FehlerCode.BS_Anzahl_plausibel:
          return "Die Anzahl der elektronischen Aufzeichnungssysteme muss mit der tatsächlichen Anzahl übereinstimmen.";
        case ELSTER_FehlerCode.BS_AusserbetriebnahmeBetrieb_Zukunft:
          return "Außerbetriebnahmedatum der Betriebsstätte / Filiale darf nicht in der Zukunft liegen.";
        case ELSTER_FehlerCode.BS_Adresse_Strasse_fehlt:
          return "Straße der Betriebsstätte muss in den Filialstammdaten hinterlegt werden.";
        case ELSTER_FehlerCode.BS_Adresse_Hausnr_fehlt:
          return "Hausnummer der Betriebsstätte muss in den Filialstammdaten hinterlegt werden.";
        case ELSTER_FehlerCode.BS_Adresse_Plz_Pflicht:
          return "PLZ der Betriebsstätte muss in den Filialstammdaten hinterlegt werden.";
        case ELSTER_FehlerCode.BS_Adresse_Ort_Pflicht:
          return "Ort der Betriebsstätte muss in den Filialstammdaten hinterlegt werden.";

        case ELSTER_FehlerCode.AS_AusserbetriebnahmeAS_bedingt_Pflicht:
          return "Die Betriebsstätte / Filiale ist geschlossen. Es muss auch bei den eAs / Kassen die Außerbetriebnahme oder Einlagerung in eine andere Filiale eingetragen werden!";
        case ELSTER_FehlerCode.AS_InbetriebnahmeAS_vor_AnschaffungAS:
          return "Inbetriebnahmedatum eAs / der Kasse muss nach Anschaffungsdatum liegen.";
        case ELSTER_FehlerCode.AS_AusserbetriebnahmeAS_vor_InbetriebnahmeAS:
          return "Außerbetriebnahmedatum eAs / der Kasse muss nach Inbetriebnahmedatum liegen.";
        case ELSTER_FehlerCode.AS_AnschaffungAS_Zukunft:
          return "Anschaffungdatum darf nicht in der Zukunft liegen.";
        case ELSTER_FehlerCode.AS_InbetriebnahmeAS_Zukunft:
          return "Inbetriebnahmedatum darf nicht in der Zukunft liegen.";
        case ELSTER_FehlerCode.AS_AusserbetriebnahmeAS_Zukunft:
          return "Außerbetriebnahmedatum darf nicht in der Zukunft liegen.";
        case ELSTER_FehlerCode.AS_InbetriebnahmeTSE_Zukunft:
          return "Inbetriebnahmedatum TSE darf nicht in der Zukunft liegen.";
        case ELSTER_FehlerCode.AS_Art_Pflicht:
          return "Art konnte nicht ermitttelt werden.";
        case ELSTER_FehlerCode.AS_Software_Pflicht:
          return "Software konnte nicht ermitttelt werden.";
        case ELSTER_FehlerCode.AS_SeriennummerAS_Pflicht:
          return "Seriennummer konnte nicht ermitttelt werden.";
        case ELSTER_FehlerCode.AS_Hersteller_Pflicht:
          return "Hersteller konnte nicht ermitttelt werden.";
        case ELSTER_FehlerCode.AS_Modell_Pflicht:
          return "Modell muss hinterlegt werden.";
        case ELSTER_FehlerCode.AS_SeriennummerTSE_bedingt_Pflicht:
          return "SerienNr TSE konnte nicht ermitttelt werden.";
        case ELSTER_FehlerCode.AS_InbetriebnahmeTSE_Hinweis:
          return "Für eAs / Kassen mit Kassierfunktion sollten Daten zur TSE angegeben werden.";
        case ELSTER_FehlerCode.AS_BSIID_bedingt_Pflicht:
          return "BSI-Zertifizierungs-ID der TSE konnte nicht ermittelt werden.";
        case ELSTER_FehlerCode.AS_AnschaffungAS_Pflicht:
          return "Anschaffungsdatum muss hinterlegt werden.";
        case ELSTER_FehlerCode.AS_Hinweis_Kfz_Kennzeichen:
          return "Bitte beachten Sie, dass bei Taxametern oder Wegstreckenzählern im Feld Bemerkungen (zum eAufzeichnungssystem) das jeweilige Kfz-Kennzeichen des Fahrzeuges mitzuteilen ist.";
        case ELSTER_FehlerCode.AS_Mindestlaenge_Kfz_Kennzeichen:
          return "Sie haben bei der Art des Aufzeichnungssystems die Auswahl Taxameter oder Wegstreckenzähler getroffen. Im Feld Bemerkungen (zum eAufzeichnungssystem) muss das jeweilige Kfz-Kennzeichen des Fahrzeuges angegeben werden. Bitte ergänzen Sie ihre Angaben zum Feld Bemerkungen (eAufzeichnungssystem).";
        case ELSTER_FehlerCode.AS_Aktuelle_Auswahlwerte_Art_DynEnum:
          return "Wert für Art des eAs / der Kasse ist ungültig.";
        case ELSTER_FehlerCode.AS_Aktuelle_Auswahlwerte_ArtTSE_DynEnum:
          return "Wert für Art der TSE ist ungültig.";

        case ELSTER_FehlerCode.HIS_AenderungStNr:
          return "ELSTER-Steuernummer hat sich geändert! Bitte kontaktieren Sie den HIS-Support.";
        case ELSTER_FehlerCode.HIS_ASHatteInBasisMeldungJ:
          return "Dieses eAs / Kasse war im Export, der als Basis für diesen Delta-Export dient, meldepflichtig und ist aktuell NICHT meldepflichtig! Dieser Wechsel ist nicht zulässig! Bitte kontaktieren Sie den HIS-Support!";
        case ELSTER_FehlerCode.HIS_ASAusBasisFehltInAktuell:
          return "Dieses eAs / Kasse war im Export, der als Basis für diesen Delta-Export dient, und fehlt in den aktuellen Daten für diese Betriebsstätte! Dies ist nicht zulässig! Bitte kontaktieren Sie den HIS-Support!";
        case ELSTER_FehlerCode.HIS_BSAusBasisFehltInAktuell:
          return "Dieses Betriebsstätte war im Export, der als Basis für diesen Delta-Export dient, und fehlt in den aktuellen Daten für diese Firma! Dies ist nicht zulässig! Bitte kontaktieren Sie den HIS-Support!";

        // Codes without a case fall back to their enum name, or to the bare number when the value
        // is not declared: (ELSTER_FehlerCode)999 yields "FehlerCode 999".
        default:
          return "FehlerCode " + iFehler.ToString();
      }
    }

    /// <summary>
    /// Turns the numeric recording-system kind 0 to 6 into its German label. Other values give a
    /// marker that carries the number, for example 9 gives "Unbekanne ArtAS (9)".
    /// </summary>
    public static string getArtASText(int iArtAS)
    {
      switch (iArtAS)
      {
        case 0:
          return "Keine Angabe";
        case 1:
          return "Computergestützte/PC-Kassensysteme";
        case 2:
          return "Tablet-/App-Kassen-Systeme";
        case 3:
          return "Elektronische Registrierkassen";
        case 4:
          return "Taxameter";
        case 5:
          return "Wegstreckenzähler";
        case 6:
          return "Sonstiges";

        default:
          return string.Format("Unbekanne ArtAS ({0})", iArtAS);
      }
    }

    /// <summary>
    /// Same pattern for the TSE kind 0 to 4. The parameter is named iArtAS but carries the TSE
    /// kind, and 7 gives "Unbekanne ArtTSE (7)".
    /// </summary>
    public static string getArtTSEText(int iArtAS)
    {
      switch (iArtAS)
      {
        case 0:
          return "Keine Angabe";
        case 1:
          return "SD-Karte";
        case 2:
          return "USB-Stick";
        case 3:
          return "Cloud";
        case 4:
          return "Sonstiges";

        default:
          return string.Format("Unbekanne ArtTSE ({0})", iArtAS);
      }
    }

    //----------------------
    [XmlElement("Aufzeichnung146a")]
    public Aufzeichnung146aAufzeichnung146a Aufzeichnung146a1 { get { return aufzeichnung146a1Field; } set { aufzeichnung146a1Field = value; } }
    /// <summary>
    /// The nested record carrying all reported data. It is created by the initializer and
    /// dereferenced without null checks by setHISFelderSpecified,
    /// ListeText4ExportIntern2SortedListText, check, addAufzeichnungssystem and the export methods,
    /// so setting it to null makes them throw.
    /// </summary>
    private Aufzeichnung146aAufzeichnung146a aufzeichnung146a1Field = new Aufzeichnung146aAufzeichnung146a();

    /// <summary>
    /// Written as the version attribute of the root element. It starts at 1 and plays no part in
    /// Equals or GetHashCode.
    /// </summary>
    [XmlAttribute]
    public byte version { get { return versionField; } set { versionField = value; } }
    private byte versionField = 1;

    /// <summary>
    /// Equality depends only on the nested record. Two objects with equal nested records are equal
    /// even when version, HIS_ flags, errors or reasons differ.
    /// </summary>
    public bool Equals(Aufzeichnung146a other)
    {
      if (other == null)
      {
        return false;
      }

      // The first test is true when both fields are null or the same reference, under whatever ==
      // the nested type provides. Otherwise a non-null field delegates to its Equals, and a null
      // field against a non-null one gives false.
      return aufzeichnung146a1Field == other.aufzeichnung146a1Field || (aufzeichnung146a1Field != null && aufzeichnung146a1Field.Equals(other.aufzeichnung146a1Field));
    }

    public override bool Equals(object obj)
    {
      if (obj == null)
      {
        return false;
      }

      Aufzeichnung146a oOther = obj as Aufzeichnung146a;
      if (oOther == null)
      {
        return false;
      }

      return Equals(oOther);
    }

    /// <summary>
    /// Seeded with 17 and folded with 23 over the only field Equals reads, so equal objects hash
    /// alike. A null nested record gives 17; otherwise the result is 17 * 23 + h = 391 + h, where h
    /// is the nested hash.
    /// </summary>
    public override int GetHashCode()
    {
      int iHash = 17;
      if (aufzeichnung146a1Field != null)
      {
        iHash = iHash * 23 + aufzeichnung146a1Field.GetHashCode();
      }
      return iHash;
    }

    /// <summary>
    /// Value-equality operator: the same reference or two nulls give true, exactly one null gives
    /// false, and otherwise Equals decides.
    /// </summary>
    public static bool operator ==(Aufzeichnung146a left, Aufzeichnung146a right)
    {
      // The casts to object force a reference comparison. Without them this line would call this
      // operator again and recurse without end.
      if ((object)left == (object)right)
      {
        return true;
      }
      if ((object)left == null || (object)right == null)
      {
        return false;
      }
      return left.Equals(right);
    }

    public static bool operator !=(Aufzeichnung146a left, Aufzeichnung146a right)
    {
      return !(left == right);
    }

    //----------------------
    [JsonIgnore, XmlIgnore]
    public bool HIS_FelderSpecified { get { return HIS_FelderSpecifiedField; } set { HIS_FelderSpecifiedField = value; } }
    /// <summary>
    /// One switch behind every HIS_...Specified getter in this class. XmlSerializer writes a member
    /// only when its matching Specified property is true, so this flag turns all serialized HIS_
    /// members on or off together; setHISFelderSpecified also pushes it into the nested objects.
    /// </summary>
    private bool HIS_FelderSpecifiedField = false;

    /// <remarks/>
    public List<Aufzeichnung146a.ELSTER_FehlerCode> HIS_ListeFehler { get { return HIS_ListeFehlerField; } set { HIS_ListeFehlerField = value; } }
    /// <summary>
    /// Error codes found for this record. addHIS_Fehler keeps them free of duplicates and in step
    /// with HIS_ListeFehlerText and HIS_ListeFehlerText4ExportIntern.
    /// </summary>
    private List<ELSTER_FehlerCode> HIS_ListeFehlerField = new List<ELSTER_FehlerCode>();
    [JsonIgnore, XmlIgnore]
    public bool HIS_ListeFehlerSpecified { get { return HIS_FelderSpecifiedField; } }
    [JsonIgnore, XmlIgnore]
    public SortedList<Aufzeichnung146a.ELSTER_FehlerCode, string> HIS_ListeFehlerText
    {
      get
      {
        return HIS_ListeFehlerTextField;
      }
      set
      {
        HIS_ListeFehlerTextField = value;
      }
    }
    /// <summary>
    /// Display texts keyed by code and ordered by numeric enum value, not by declaration order, so
    /// StNr_Pflicht (27) sorts after the AA_ codes 2 to 20. Both serializers ignore this list; it
    /// is rebuilt from the string list after reading.
    /// </summary>
    private SortedList<ELSTER_FehlerCode, string> HIS_ListeFehlerTextField = new SortedList<ELSTER_FehlerCode, string>();
    /// <remarks/>
    public List<string> HIS_ListeFehlerText4ExportIntern { get { return HIS_ListeFehlerText4ExportInternField; } set { HIS_ListeFehlerText4ExportInternField = value; } }
    /// <summary>
    /// Serialized form of the error texts as "code=text" strings, for example
    /// "1000=ELSTER-Steuernummer hat sich geändert! ..." for HIS_AenderungStNr.
    /// splitText4ExportIntern parses them back.
    /// </summary>
    private List<string> HIS_ListeFehlerText4ExportInternField = new List<string>();
    [JsonIgnore, XmlIgnore]
    public bool HIS_ListeFehlerText4ExportInternSpecified { get { return HIS_FelderSpecifiedField; } }

    /// <remarks/>
    public bool HIS_MeldungJN { get { return HIS_MeldungJNField; } set { HIS_MeldungJNField = value; } }
    /// <summary>
    /// Whether this branch record is to be reported. The code in this class only ever sets it to
    /// true (in addAufzeichnungssystem and setExportJN4DeltaExport), never back to false.
    /// </summary>
    private bool HIS_MeldungJNField = false;
    [JsonIgnore, XmlIgnore]
    public bool HIS_MeldungJNSpecified { get { return HIS_FelderSpecifiedField; } }

    /// <remarks/>
    public List<Misc.ELSTER_MeldungN_Grund> HIS_MeldungN_ListeGruende { get { return HIS_MeldungN_ListeGruendeField; } set { HIS_MeldungN_ListeGruendeField = value; } }
    /// <summary>
    /// Reasons for not reporting, with texts supplied by the caller. addHIS_MeldungN_Grund fills
    /// all three collections, the string list included.
    /// </summary>
    private List<Misc.ELSTER_MeldungN_Grund> HIS_MeldungN_ListeGruendeField = new List<Misc.ELSTER_MeldungN_Grund>();
    [JsonIgnore, XmlIgnore]
    public bool HIS_MeldungN_ListeGruendeSpecified { get { return HIS_FelderSpecifiedField; } }
    [JsonIgnore, XmlIgnore]
    public SortedList<Misc.ELSTER_MeldungN_Grund, string> HIS_MeldungN_ListeGruendeText
    {
      get
      {
        return HIS_MeldungN_ListeGruendeTextField;
      }
      set
      {
        HIS_MeldungN_ListeGruendeTextField = value;
      }
    }
    private SortedList<Misc.ELSTER_MeldungN_Grund, string> HIS_MeldungN_ListeGruendeTextField = new SortedList<Misc.ELSTER_MeldungN_Grund, string>();
    /// <remarks/>
    public List<string> HIS_MeldungN_ListeGruendeText4ExportIntern { get { return HIS_MeldungN_ListeGruendeText4ExportInternField; } set { HIS_MeldungN_ListeGruendeText4ExportInternField = value; } }
    private List<string> HIS_MeldungN_ListeGruendeText4ExportInternField = new List<string>();
    [JsonIgnore, XmlIgnore]
    public bool HIS_MeldungN_ListeGruendeText4ExportInternSpecified { get { return HIS_FelderSpecifiedField; } }

    /// <remarks/>
    public bool HIS_ExportJN { get { return HIS_ExportJNField; } set { HIS_ExportJNField = value; } }
    /// <summary>
    /// Result of the last export decision; each setExport method writes it and returns it.
    /// </summary>
    private bool HIS_ExportJNField = false;
    [JsonIgnore, XmlIgnore]
    public bool HIS_ExportJNSpecified { get { return HIS_FelderSpecifiedField; } }

    /// <remarks/>
    public List<Misc.ELSTER_ExportJ_Grund> HIS_ExportJ_ListeGruende { get { return HIS_ExportJ_ListeGruendeField; } set { HIS_ExportJ_ListeGruendeField = value; } }
    /// <summary>
    /// Reasons for exporting. addHIS_ExportJ_Grund fills only the enum list and the SortedList, so
    /// the string list is brought up to date only when setHISFelderSpecified(true) regenerates it.
    /// </summary>
    private List<Misc.ELSTER_ExportJ_Grund> HIS_ExportJ_ListeGruendeField = new List<Misc.ELSTER_ExportJ_Grund>();
    [JsonIgnore, XmlIgnore]
    public bool HIS_ExportJ_ListeGruendeSpecified { get { return HIS_FelderSpecifiedField; } }
    [JsonIgnore, XmlIgnore]
    public SortedList<Misc.ELSTER_ExportJ_Grund, string> HIS_ExportJ_ListeGruendeText
    {
      get
      {
        return HIS_ExportJ_ListeGruendeTextField;
      }
      set
      {
        HIS_ExportJ_ListeGruendeTextField = value;
      }
    }
    private SortedList<Misc.ELSTER_ExportJ_Grund, string> HIS_ExportJ_ListeGruendeTextField = new SortedList<Misc.ELSTER_ExportJ_Grund, string>();
    /// <remarks/>
    public List<string> HIS_ExportJ_ListeGruendeText4ExportIntern { get { return HIS_ExportJ_ListeGruendeText4ExportInternField; } set { HIS_ExportJ_ListeGruendeText4ExportInternField = value; } }
    private List<string> HIS_ExportJ_ListeGruendeText4ExportInternField = new List<string>();
    [JsonIgnore, XmlIgnore]
    public bool HIS_ExportJ_ListeGruendeText4ExportInternSpecified { get { return HIS_FelderSpecifiedField; } }

    /// <remarks/>
    public List<Misc.ELSTER_ExportN_Grund> HIS_ExportN_ListeGruende { get { return HIS_ExportN_ListeGruendeField; } set { HIS_ExportN_ListeGruendeField = value; } }
    /// <summary>
    /// Reasons for not exporting, kept the same way as the export reasons:
    /// setHISFelderSpecified(true) regenerates the string list from the SortedList.
    /// </summary>
    private List<Misc.ELSTER_ExportN_Grund> HIS_ExportN_ListeGruendeField = new List<Misc.ELSTER_ExportN_Grund>();
    [JsonIgnore, XmlIgnore]
    public bool HIS_ExportN_ListeGruendeSpecified { get { return HIS_FelderSpecifiedField; } }
    [JsonIgnore, XmlIgnore]
    public SortedList<Misc.ELSTER_ExportN_Grund, string> HIS_ExportN_ListeGruendeText
    {
      get
      {
        return HIS_ExportN_ListeGruendeTextField;
      }
      set
      {
        HIS_ExportN_ListeGruendeTextField = value;
      }
    }
    private SortedList<Misc.ELSTER_ExportN_Grund, string> HIS_ExportN_ListeGruendeTextField = new SortedList<Misc.ELSTER_ExportN_Grund, string>();
    /// <remarks/>
    public List<string> HIS_ExportN_ListeGruendeText4ExportIntern { get { return HIS_ExportN_ListeGruendeText4ExportInternField; } set { HIS_ExportN_ListeGruendeText4ExportInternField = value; } }
    private List<string> HIS_ExportN_ListeGruendeText4ExportInternField = new List<string>();
    [JsonIgnore, XmlIgnore]
    public bool HIS_ExportN_ListeGruendeText4ExportInternSpecified { get { return HIS_FelderSpecifiedField; } }

    //----------------------
    [JsonIgnore, XmlIgnore]
    public bool HIS_DeltaExport_OK { get { return HIS_DeltaExport_OKField; } set { HIS_DeltaExport_OKField = value; } }
    /// <summary>
    /// Delta-export flags for the record, excluded from both serializers. Their Specified getters
    /// follow the shared HIS_FelderSpecified switch.
    /// </summary>
    private bool HIS_DeltaExport_OKField = false;
    [JsonIgnore, XmlIgnore]
    public bool HIS_DeltaExport_BasisJN { get { return HIS_DeltaExport_BasisJNField; } set { HIS_DeltaExport_BasisJNField = value; } }
    [JsonIgnore, XmlIgnore]
    public bool HIS_DeltaExport_BasisJNSpecified { get { return HIS_FelderSpecifiedField; } }
    private bool HIS_DeltaExport_BasisJNField = false;
    [JsonIgnore, XmlIgnore]
    public bool HIS_DeltaExport_BasisMeldungJN { get { return HIS_DeltaExport_BasisMeldungJNField; } set { HIS_DeltaExport_BasisMeldungJNField = value; } }
    [JsonIgnore, XmlIgnore]
    public bool HIS_DeltaExport_BasisMeldungJNSpecified { get { return HIS_FelderSpecifiedField; } }
    private bool HIS_DeltaExport_BasisMeldungJNField = false;
    [JsonIgnore, XmlIgnore]
    public bool HIS_DeltaExport_BasisExportJN { get { return HIS_DeltaExport_BasisExportJNField; } set { HIS_DeltaExport_BasisExportJNField = value; } }
    [JsonIgnore, XmlIgnore]
    public bool HIS_DeltaExport_BasisExportJNSpecified { get { return HIS_FelderSpecifiedField; } }
    private bool HIS_DeltaExport_BasisExportJNField = false;

    //-----------------------
    public Aufzeichnung146a DeepCopy()
    {
      // MemberwiseClone copies the value fields (version and the bool flags) but would share every
      // reference. The lines below replace the nested record and each list with fresh copies, so
      // adding to or removing from the copy's lists leaves the original untouched.
      Aufzeichnung146a tReturnValue = (Aufzeichnung146a)this.MemberwiseClone();

      // The nested record is copied through its own DeepCopy; a null field stays null.
      tReturnValue.aufzeichnung146a1Field = aufzeichnung146a1Field != null ? aufzeichnung146a1Field.DeepCopy() : null;

      // New lists over the same elements are enough here, because the elements are enum values and
      // immutable strings.
      tReturnValue.HIS_ListeFehlerField = new List<ELSTER_FehlerCode>(this.HIS_ListeFehlerField);
      tReturnValue.HIS_ListeFehlerTextField = new SortedList<ELSTER_FehlerCode, string>(this.HIS_ListeFehlerTextField);
      tReturnValue.HIS_ListeFehlerText4ExportInternField = new List<string>(this.HIS_ListeFehlerText4ExportInternField);

      tReturnValue.HIS_MeldungN_ListeGruendeField = new List<Misc.ELSTER_MeldungN_Grund>(this.HIS_MeldungN_ListeGruendeField);
      tReturnValue.HIS_MeldungN_ListeGruendeTextField = new SortedList<Misc.ELSTER_MeldungN_Grund, string>(this.HIS_MeldungN_ListeGruendeTextField);
      tReturnValue.HIS_MeldungN_ListeGruendeText4ExportInternField = new List<string>(this.HIS_MeldungN_ListeGruendeText4ExportInternField);

      tReturnValue.HIS_ExportJ_ListeGruendeField = new List<Misc.ELSTER_ExportJ_Grund>(this.HIS_ExportJ_ListeGruendeField);
      tReturnValue.HIS_ExportJ_ListeGruendeTextField = new SortedList<Misc.ELSTER_ExportJ_Grund, string>(this.HIS_ExportJ_ListeGruendeTextField);
      tReturnValue.HIS_ExportJ_ListeGruendeText4ExportInternField = new List<string>(this.HIS_ExportJ_ListeGruendeText4ExportInternField);
      tReturnValue.HIS_ExportN_ListeGruendeField = new List<Misc.ELSTER_ExportN_Grund>(this.HIS_ExportN_ListeGruendeField);
      tReturnValue.HIS_ExportN_ListeGruendeTextField = new SortedList<Misc.ELSTER_ExportN_Grund, string>(this.HIS_ExportN_ListeGruendeTextField);
      tReturnValue.HIS_ExportN_ListeGruendeText4ExportInternField = new List<string>(this.HIS_ExportN_ListeGruendeText4ExportInternField);

      return tReturnValue;
    }

    /// <summary>
    /// Switches serialization of the HIS_ members on or off for this record, its nested record, the
    /// general data, the branch data and each recording system. Call it with true right before
    /// writing, because that path also refreshes the export-reason string lists.
    /// </summary>
    public void setHISFelderSpecified(bool bSpecified)
    {
      this.HIS_FelderSpecified = bSpecified;

      // The ExportJ and ExportN "code=text" lists are rebuilt from their SortedLists only on true,
      // for this record here and for each system in the loop below. The error and MeldungN string
      // lists are kept current by their add methods and need no rebuild.
      if (bSpecified)
      {
        this.HIS_ExportJ_SortedListFehlerText2ListeGruendeText4ExportIntern();
        this.HIS_ExportN_SortedListFehlerText2ListeGruendeText4ExportIntern();
      }

      // The nested record is not null-checked here, unlike its AllgAngaben and
      // AngabenZuBetriebsstaette.
      this.aufzeichnung146a1Field.HIS_FelderSpecified = bSpecified;
      if (this.aufzeichnung146a1Field.AllgAngaben != null)
      {
        this.aufzeichnung146a1Field.AllgAngaben.HIS_FelderSpecified = bSpecified;
      }
      if (this.aufzeichnung146a1Field.AngabenZuBetriebsstaette != null)
      {
        this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.HIS_FelderSpecified = bSpecified;
      }
      if (this.aufzeichnung146a1Field.AngabenAufzeichnungssystem != null && this.aufzeichnung146a1Field.AngabenAufzeichnungssystem.Count > 0)
      {
        foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD in this.aufzeichnung146a1Field.AngabenAufzeichnungssystem)
        {
          oASD.HIS_FelderSpecified = bSpecified;

          if (bSpecified)
          {
            oASD.HIS_ExportJ_SortedListFehlerText2ListeGruendeText4ExportIntern();
            oASD.HIS_ExportN_SortedListFehlerText2ListeGruendeText4ExportIntern();
          }
        }
      }
    }

    /// <summary>
    /// Counterpart of the write step. The SortedLists are ignored by both serializers and arrive as
    /// the empty instances the field initializers create. This method rebuilds them from the
    /// "code=text" lists for this record, the nested record, its general and branch data and every
    /// recording system.
    /// </summary>
    public void ListeText4ExportIntern2SortedListText()
    {
      // The error and MeldungN variants add to the SortedList without clearing it and silently
      // drop keys already present, so a repeated call adds nothing. The ExportJ and ExportN
      // variants clear the SortedList and refill it.
      this.HIS_ListeFehlerText4ExportIntern2SortedListFehlerText();

      this.HIS_MeldungN_ListeGruendeText4ExportIntern2SortedListFehlerText();

      this.HIS_ExportJ_ListeGruendeText4ExportIntern2SortedListFehlerText();
      this.HIS_ExportN_ListeGruendeText4ExportIntern2SortedListFehlerText();

      this.aufzeichnung146a1Field.HIS_ListeFehlerText4ExportIntern2SortedListFehlerText();

      if (this.aufzeichnung146a1Field.AllgAngaben != null)
      {
        this.aufzeichnung146a1Field.AllgAngaben.HIS_ListeFehlerText4ExportIntern2SortedListFehlerText();
      }

      if (this.aufzeichnung146a1Field.AngabenZuBetriebsstaette != null)
      {
        this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.HIS_ListeFehlerText4ExportIntern2SortedListFehlerText();
      }

      if (this.aufzeichnung146a1Field.AngabenAufzeichnungssystem != null && this.aufzeichnung146a1Field.AngabenAufzeichnungssystem.Count > 0)
      {
        foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD in this.aufzeichnung146a1Field.AngabenAufzeichnungssystem)
        {
          oASD.HIS_ListeFehlerText4ExportIntern2SortedListFehlerText();

          oASD.HIS_MeldungN_ListeGruendeText4ExportIntern2SortedListFehlerText();

          oASD.HIS_ExportJ_ListeGruendeText4ExportIntern2SortedListFehlerText();
          oASD.HIS_ExportN_ListeGruendeText4ExportIntern2SortedListFehlerText();
        }
      }
    }

    //-----------------------
    public void resetHIS_ListeFehler()
    {
      // Empties or recreates the three error collections of this record only; the nested objects
      // keep their own.
      Aufzeichnung146a.resetHIS_ListeFehler(ref this.HIS_ListeFehlerField, ref this.HIS_ListeFehlerTextField, ref this.HIS_ListeFehlerText4ExportInternField);
    }

    public void addHIS_Fehler(ELSTER_FehlerCode iFehlerCode)
    {
      // Adds the code, its text and its "code=text" string together; a code already present is
      // ignored.
      addHIS_Fehler(iFehlerCode, ref this.HIS_ListeFehlerField, ref this.HIS_ListeFehlerTextField, ref this.HIS_ListeFehlerText4ExportInternField);
    }
    public void removeHIS_Fehler(ELSTER_FehlerCode iFehlerCode)
    {
      removeHIS_Fehler(iFehlerCode, ref this.HIS_ListeFehlerField, ref this.HIS_ListeFehlerTextField, ref this.HIS_ListeFehlerText4ExportInternField);
    }

    public void HIS_ListeFehlerText4ExportIntern2SortedListFehlerText()
    {
      // Parses the serialized error strings back into HIS_ListeFehlerText.
      HIS_ListeFehlerText4ExportIntern2SortedListFehlerText(ref this.HIS_ListeFehlerTextField, ref this.HIS_ListeFehlerText4ExportInternField);
    }

    public String getHIS_ListeFehlerText(String strPrefix = null, String strPostfix = null)
    {
      // Joins the error texts in code order. A null prefix or postfix falls back to "- " or
      // "\r\n"; the e-mail builders pass "  - " or HTML list tags instead.
      return Misc.getTextStringList(this.HIS_ListeFehlerText.Values.ToList<string>(), strPrefix != null ? strPrefix : "- ", strPostfix != null ? strPostfix : "\r\n");
    }

    public bool getHIS_MeldungJ_FehlerJN(bool bMitFehlerAufzeichnungssystem = true)
    {
      // True when this record is to be reported and has errors of its own.
      bool bReturnValue = this.HIS_MeldungJN && this.HIS_ListeFehler.Count > 0;

      // Otherwise, if the record reports and the caller allows it, any reporting recording system
      // with at least one error also makes the result true, and the loop stops at the first such
      // system. A non-reporting record gives false whatever its systems hold.
      if (!bReturnValue && this.HIS_MeldungJN && bMitFehlerAufzeichnungssystem && this.aufzeichnung146a1Field.AngabenAufzeichnungssystem != null)
      {
        foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD in this.aufzeichnung146a1Field.AngabenAufzeichnungssystem)
        {
          if (oASD.HIS_MeldungJN && oASD.HIS_ListeFehler.Count > 0)
          {
            bReturnValue = true;
            break;
          }
        }
      }

      return bReturnValue;
    }
    /// <summary>
    /// Validates the nested record and, on failure, gathers its errors and those of its general and
    /// branch data into this record. Returns true only when the nested check passes, and in that
    /// case this record's own lists stay empty after the reset.
    /// </summary>
    public bool check()
    {
      // Resetting first keeps errors from an earlier run from surviving a passing check.
      this.resetHIS_ListeFehler();

      // The nested check fills the error lists of the nested objects, which this method then
      // reads.
      if (this.aufzeichnung146a1Field.check())
      {
        return true;
      }
      else
      {
        // Each of the three collections is merged separately with its own duplicate test, so a
        // code found at two levels appears once. The ContainsKey test avoids the exception
        // SortedList.Add throws on a repeated key.
        foreach (ELSTER_FehlerCode iFehlerCode in this.aufzeichnung146a1Field.HIS_ListeFehler)
        {
          if (!this.HIS_ListeFehler.Contains(iFehlerCode))
          {
            this.HIS_ListeFehler.Add(iFehlerCode);
          }
        }
        foreach (KeyValuePair<ELSTER_FehlerCode, string> oError in this.aufzeichnung146a1Field.HIS_ListeFehlerText)
        {
          if (!this.HIS_ListeFehlerText.ContainsKey(oError.Key))
          {
            this.HIS_ListeFehlerText.Add(oError.Key, oError.Value);
          }
        }
        foreach (string iText4ExportIntern in this.aufzeichnung146a1Field.HIS_ListeFehlerText4ExportIntern)
        {
          if (!this.HIS_ListeFehlerText4ExportInternField.Contains(iText4ExportIntern))
          {
            this.HIS_ListeFehlerText4ExportInternField.Add(iText4ExportIntern);
          }
        }

        // General and branch data are optional; each is merged only when present, in the same
        // three steps.
        if (this.aufzeichnung146a1Field.AllgAngaben != null)
        {
          foreach (ELSTER_FehlerCode iFehlerCode in this.aufzeichnung146a1Field.AllgAngaben.HIS_ListeFehler)
          {
            if (!this.HIS_ListeFehler.Contains(iFehlerCode))
            {
              this.HIS_ListeFehler.Add(iFehlerCode);
            }
          }
          foreach (KeyValuePair<ELSTER_FehlerCode, string> oError in this.aufzeichnung146a1Field.AllgAngaben.HIS_ListeFehlerText)
          {
            if (!this.HIS_ListeFehlerText.ContainsKey(oError.Key))
            {
              this.HIS_ListeFehlerText.Add(oError.Key, oError.Value);
            }
          }
          foreach (string iText4ExportIntern in this.aufzeichnung146a1Field.AllgAngaben.HIS_ListeFehlerText4ExportIntern)
          {
            if (!this.HIS_ListeFehlerText4ExportInternField.Contains(iText4ExportIntern))
            {
              this.HIS_ListeFehlerText4ExportInternField.Add(iText4ExportIntern);
            }
          }
        }

        if (this.aufzeichnung146a1Field.AngabenZuBetriebsstaette != null)
        {
          foreach (ELSTER_FehlerCode iFehlerCode in this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.HIS_ListeFehler)
          {
            if (!this.HIS_ListeFehler.Contains(iFehlerCode))
            {
              this.HIS_ListeFehler.Add(iFehlerCode);
            }
          }
          foreach (KeyValuePair<ELSTER_FehlerCode, string> oError in this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.HIS_ListeFehlerText)
          {
            if (!this.HIS_ListeFehlerText.ContainsKey(oError.Key))
            {
              this.HIS_ListeFehlerText.Add(oError.Key, oError.Value);
            }
          }
          foreach (string iText4ExportIntern in this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.HIS_ListeFehlerText4ExportIntern)
          {
            if (!this.HIS_ListeFehlerText4ExportInternField.Contains(iText4ExportIntern))
            {
              this.HIS_ListeFehlerText4ExportInternField.Add(iText4ExportIntern);
            }
          }
        }
      }

      // Reached only after a failed nested check.
      return false;
    }

    public void addHIS_MeldungN_Grund(Misc.ELSTER_MeldungN_Grund iMeldungN_Grund, string strMeldungN_GrundText)
    {
      // Unlike the export reasons, the reason text comes from the caller and goes into the
      // "code=text" list immediately.
      addHIS_MeldungN_Grund(iMeldungN_Grund, strMeldungN_GrundText, ref this.HIS_MeldungN_ListeGruendeField, ref this.HIS_MeldungN_ListeGruendeTextField, ref this.HIS_MeldungN_ListeGruendeText4ExportInternField);
    }

    public void HIS_MeldungN_ListeGruendeText4ExportIntern2SortedListFehlerText()
    {
      HIS_MeldungN_ListeGruendeText4ExportIntern2SortedListFehlerText(ref this.HIS_MeldungN_ListeGruendeTextField, ref this.HIS_MeldungN_ListeGruendeText4ExportInternField);
    }

    public String getHIS_MeldungN_ListeGruendeText()
    {
      return Misc.getTextStringList(this.HIS_MeldungN_ListeGruendeText.Values.ToList<string>(), "- ", "\r\n");
    }

    public void addHIS_ExportJ_Grund(Misc.ELSTER_ExportJ_Grund iExportJ_Grund)
    {
      // Adds the reason once, with its text from Misc.getExportJ_GrundText; the string list is
      // refreshed later by setHISFelderSpecified(true).
      addHIS_ExportJ_Grund(iExportJ_Grund, ref this.HIS_ExportJ_ListeGruendeField, ref this.HIS_ExportJ_ListeGruendeTextField);
    }
    public void removeHIS_ExportJ_Grund(Misc.ELSTER_ExportJ_Grund iExportJ_Grund)
    {
      removeHIS_ExportJ_Grund(iExportJ_Grund, ref this.HIS_ExportJ_ListeGruendeField, ref this.HIS_ExportJ_ListeGruendeTextField);
    }

    public void HIS_ExportJ_ListeGruendeText4ExportIntern2SortedListFehlerText()
    {
      HIS_ExportJ_ListeGruendeText4ExportIntern2SortedListFehlerText(ref this.HIS_ExportJ_ListeGruendeTextField, ref this.HIS_ExportJ_ListeGruendeText4ExportInternField);
    }

    public void HIS_ExportJ_SortedListFehlerText2ListeGruendeText4ExportIntern()
    {
      // Rewrites the ExportJ string list from the current SortedList.
      HIS_ExportJ_SortedListFehlerText2ListeGruendeText4ExportIntern(ref this.HIS_ExportJ_ListeGruendeTextField, ref this.HIS_ExportJ_ListeGruendeText4ExportInternField);
    }

    public String getHIS_ExportJ_ListeGruendeText(String strPrefix = null, String strPostfix = null)
    {
      return Misc.getTextStringList(this.HIS_ExportJ_ListeGruendeText.Values.ToList<string>(), strPrefix != null ? strPrefix : "- ", strPostfix != null ? strPostfix : "\r\n");
    }

    public void addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund iExportN_Grund)
    {
      addHIS_ExportN_Grund(iExportN_Grund, ref this.HIS_ExportN_ListeGruendeField, ref this.HIS_ExportN_ListeGruendeTextField);
    }
    public void removeHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund iExportN_Grund)
    {
      removeHIS_ExportN_Grund(iExportN_Grund, ref this.HIS_ExportN_ListeGruendeField, ref this.HIS_ExportN_ListeGruendeTextField);
    }

    public void HIS_ExportN_ListeGruendeText4ExportIntern2SortedListFehlerText()
    {
      HIS_ExportN_ListeGruendeText4ExportIntern2SortedListFehlerText(ref this.HIS_ExportN_ListeGruendeTextField, ref this.HIS_ExportN_ListeGruendeText4ExportInternField);
    }

    public void HIS_ExportN_SortedListFehlerText2ListeGruendeText4ExportIntern()
    {
      HIS_ExportN_SortedListFehlerText2ListeGruendeText4ExportIntern(ref this.HIS_ExportN_ListeGruendeTextField, ref this.HIS_ExportN_ListeGruendeText4ExportInternField);
    }

    public String getHIS_ExportN_ListeGruendeText()
    {
      return Misc.getTextStringList(this.HIS_ExportN_ListeGruendeText.Values.ToList<string>(), "- ", "\r\n");
    }
    /// <summary>
    /// Registers one recording system. It stores a deep copy, records its HIS_KasseNr in the nested
    /// list of all systems and in either the reporting or the non-reporting list, and updates the
    /// record's reporting flag and system count.
    /// </summary>
    public void addAufzeichnungssystem(Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oAufzeichnungssystem)
    {
      // A deep copy is stored, so later changes to the argument do not reach this record; further
      // edits must go through AngabenAufzeichnungssystem.
      this.aufzeichnung146a1Field.AngabenAufzeichnungssystem.Add(oAufzeichnungssystem.DeepCopy());
      this.aufzeichnung146a1Field.HIS_ListeKassenNr.Add(oAufzeichnungssystem.HIS_KasseNr);

      // One reporting system makes the whole record reporting. A non-reporting system leaves the
      // flag as it is, so the flag only ever moves from false to true.
      if (oAufzeichnungssystem.HIS_MeldungJN)
      {
        this.HIS_MeldungJN = true;
        this.aufzeichnung146a1Field.HIS_ListeKassenNrMeldungJ.Add(oAufzeichnungssystem.HIS_KasseNr);

        // Only reporting systems whose decommissioning date is blank after Trim count as active;
        // AusserbetriebnahmeAS must not be null and AngabenZuBetriebsstaette must exist. Example:
        // three reporting systems, one of them decommissioned, add 2 to whatever count was already
        // set.
        if (oAufzeichnungssystem.AusserbetriebnahmeAS.Trim() == string.Empty)
        {
          this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.AnzahlAufzeichnungssysteme++;
        }
      }
      else
      {
        // Non-reporting systems are only listed; they change neither the count nor the reporting
        // flag.
        this.aufzeichnung146a1Field.HIS_ListeKassenNrMeldungN.Add(oAufzeichnungssystem.HIS_KasseNr);
      }
    }

    //-----------------------
    public bool setExportJN4KomplettExport(string strAusserbetriebnahmeAS_AbDatumISO)
    {
      // Full-export decision against an ISO cutoff date string. bReturnValue only marks that the
      // record itself chose export, for the check after the loop.
      bool bReturnValue = false;

      if (this.HIS_MeldungJN)
      {
        if (this.aufzeichnung146a1Field.AngabenZuBetriebsstaette != null)
        {
          // With branch data the record exports with reason KomplettExport. Without branch data it
          // is not exported, and the reason is KeineMeldungBS.
          this.HIS_ExportJN = true;
          this.addHIS_ExportJ_Grund(Misc.ELSTER_ExportJ_Grund.KomplettExport);

        }
        else
        {
          this.HIS_ExportJN = false;
          this.addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.KeineMeldungBS);
        }
        if (this.HIS_ExportJN)
        {
          bReturnValue = true;
        }
      }

      bool bExportJNAS = false;
      if (this.aufzeichnung146a1Field.AngabenAufzeichnungssystem != null)
      {
        foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD in this.aufzeichnung146a1Field.AngabenAufzeichnungssystem)
        {
          // Under a non-reporting record every system is not exported, gets reason KeineMeldungBS
          // and goes into neither KasseNr export list.
          if (this.HIS_MeldungJN)
          {
            if (oASD.HIS_MeldungJN)
            {
              // The decommissioning date is converted with DatumDE2ISO and compared as a string
              // with the cutoff. A date before the cutoff means the decommissioning was already
              // reported, so the system is not exported. An empty date, or one equal to or after
              // the cutoff (Compare returns 0 or more), exports the system with KomplettExport.
              if (oASD.AusserbetriebnahmeAS != string.Empty && string.Compare(AI_GlobaleFunktionenCS.DatumDE2ISO(oASD.AusserbetriebnahmeAS), strAusserbetriebnahmeAS_AbDatumISO) < 0)
              {
                oASD.HIS_ExportJN = false;
                oASD.addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.AusserbetriebnahmeASBereitsGemeldet);
              }
              else
              {
                oASD.HIS_ExportJN = true;
                oASD.addHIS_ExportJ_Grund(Misc.ELSTER_ExportJ_Grund.KomplettExport);
              }
            }
            else
            {
              oASD.HIS_ExportJN = false;
              oASD.addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.KeineMeldungAS);
            }

            // Systems of a reporting record land in exactly one of the nested ExportJ or ExportN
            // KasseNr lists; bExportJNAS remembers whether at least one of them exports.
            if (oASD.HIS_ExportJN)
            {
              bExportJNAS = true;
              this.aufzeichnung146a1Field.HIS_ListeKassenNrExportJ.Add(oASD.HIS_KasseNr);
            }
            else
            {
              this.aufzeichnung146a1Field.HIS_ListeKassenNrExportN.Add(oASD.HIS_KasseNr);
            }
          }
          else
          {
            oASD.HIS_ExportJN = false;
            oASD.addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.KeineMeldungBS);
          }
        }
      }

      // A record that chose export but has no exporting system is switched back to no export with
      // reason KeineMeldungAS.
      if (bReturnValue && !bExportJNAS)
      {
        this.HIS_ExportJN = false;
        this.addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.KeineMeldungAS);
      }

      // For a non-reporting record HIS_ExportJN is not assigned in this method and keeps the value
      // it had before the call.
      return this.HIS_ExportJN;
    }
    /// <summary>
    /// Delta export for a branch with no basis record. The record always exports with reason
    /// ErstExportFiliale, whatever its reporting flag. Each system decides through its own method,
    /// and that method's result sorts its HIS_KasseNr into the ExportJ or ExportN list.
    /// </summary>
    public bool setExportJ4DeltaExportOhneBasis()
    {
      this.HIS_ExportJN = true;
      this.addHIS_ExportJ_Grund(Misc.ELSTER_ExportJ_Grund.ErstExportFiliale);

      if (this.aufzeichnung146a1Field.AngabenAufzeichnungssystem != null)
      {
        foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD in this.aufzeichnung146a1Field.AngabenAufzeichnungssystem)
        {
          if (oASD.setExportJ4DeltaExportOhneBasis())
          {
            this.aufzeichnung146a1Field.HIS_ListeKassenNrExportJ.Add(oASD.HIS_KasseNr);
          }
          else
          {
            this.aufzeichnung146a1Field.HIS_ListeKassenNrExportN.Add(oASD.HIS_KasseNr);
          }
        }
      }

      return this.HIS_ExportJN;
    }

    /// <summary>
    /// Delta export when nothing is to be sent. The record and every system are set to no export
    /// and every HIS_KasseNr goes to the ExportN list; only the reasons differ.
    /// </summary>
    public bool setExportN4DeltaExport()
    {
      this.HIS_ExportJN = false;

      // A reporting record gets KeineDatenAenderung when it has branch data and KeineMeldungBS
      // when it does not; a non-reporting record gets no reason of its own.
      if (this.HIS_MeldungJN)
      {
        if (this.aufzeichnung146a1Field.AngabenZuBetriebsstaette != null)
        {
          this.addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.KeineDatenAenderung);
        }
        else
        {
          this.addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.KeineMeldungBS);
        }
      }

      if (this.aufzeichnung146a1Field.AngabenAufzeichnungssystem != null)
      {
        foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD in this.aufzeichnung146a1Field.AngabenAufzeichnungssystem)
        {
          oASD.HIS_ExportJN = false;

          // System reasons: KeineDatenAenderung when both record and system report, KeineMeldungAS
          // when only the record reports, and KeineMeldungBS when the record does not report.
          if (this.HIS_MeldungJN)
          {
            if (oASD.HIS_MeldungJN)
            {
              oASD.addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.KeineDatenAenderung);
            }
            else
            {
              oASD.addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.KeineMeldungAS);
            }
          }
          else
          {
            oASD.addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.KeineMeldungBS);
          }

          this.aufzeichnung146a1Field.HIS_ListeKassenNrExportN.Add(oASD.HIS_KasseNr);
        }
      }

      return this.HIS_ExportJN;
    }

    /// <summary>
    /// Delta export against the basis record of an earlier export, in five phases. It re-adds
    /// systems that have vanished since the basis, detects changes of tax number, taxpayer kind and
    /// branch data, decides each system against its basis counterpart, derives the record's
    /// decision, and promotes further systems when the record exports. The basis is passed by ref,
    /// but only its contents change: HIS_DeltaExport_OK is set on matched basis systems.
    /// </summary>
    public bool setExportJN4DeltaExport(ref Aufzeichnung146a oAufzeichnung146a_Basis, bool bAusserbetriebnahmeAS_TSEDatenFallbackJN)
    {
      bool bAenderungStNr = false;

      bool bAenderungSteuerpflichtiger = false;
      bool bAenderungFilialstamm = false;

      // Phase 1 runs only when the basis was reported, and the basis system list must not be null.
      if (oAufzeichnung146a_Basis.HIS_MeldungJN)
      {
        //erst Basis checken, ob eAs deregistriert werden muessen, weil nicht mehr in akt. Daten
        foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD_Basis in oAufzeichnung146a_Basis.Aufzeichnung146a1.AngabenAufzeichnungssystem)
        {
          // Only basis systems that were reporting and not decommissioned are followed up.
          if (oASD_Basis.HIS_MeldungJN && oASD_Basis.AusserbetriebnahmeAS == string.Empty)
          {
            // A reporting basis system whose HIS_KasseNr is missing from the current data is
            // carried over from the basis. It gets error HIS_ASAusBasisFehltInAktuell, its export
            // state is reset, and its reason is KeineMeldungAS.
            if (!this.aufzeichnung146a1Field.HIS_ListeKassenNr.Contains(oASD_Basis.HIS_KasseNr))//--> alles was fehlt
            {
              Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD = oASD_Basis.DeepCopy();

              oASD.addHIS_Fehler(ELSTER_FehlerCode.HIS_ASAusBasisFehltInAktuell);
              oASD.resetExportJN();
              oASD.addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.KeineMeldungAS);

              // addAufzeichnungssystem stores a further copy and lists the KasseNr. If the copy
              // still reports, it also makes this record reporting and raises the system count.
              // The re-added system is then decided in phase 3 like every other system.
              this.addAufzeichnungssystem(oASD);
            }
            else if (!this.aufzeichnung146a1Field.HIS_ListeKassenNrMeldungJ.Contains(oASD_Basis.HIS_KasseNr)) //--> alles was mit JN in Basis ist, was nicht mit JN in akt. Daten ist
            {
              // A system that is present but no longer reporting forces the record to reporting,
              // so phase 3 runs that system through the HIS_ASHatteInBasisMeldungJ branch.
              this.HIS_MeldungJN = true;
            }
          }
        }
      }

      // Phase 2, run only for a reporting record. Each change flag stays false when either side
      // lacks the data being compared.
      if (this.HIS_MeldungJN)
      {
        if (this.aufzeichnung146a1Field.AllgAngaben != null &&
            oAufzeichnung146a_Basis.Aufzeichnung146a1.AllgAngaben != null &&
            this.aufzeichnung146a1Field.AllgAngaben != null &&
            oAufzeichnung146a_Basis.Aufzeichnung146a1.AllgAngaben != null)
        {
          // A tax number change is tracked on its own; later it forces export and raises
          // HIS_AenderungStNr.
          bAenderungStNr = this.aufzeichnung146a1Field.StNr != oAufzeichnung146a_Basis.Aufzeichnung146a1.StNr;
          // The taxpayer kind counts as changed when natural-person data exists on one side but
          // not the other, or the same holds for non-natural-person data. Example: a basis with
          // NatuerlichePerson and current data with NichtNatuerlichePerson gives true. Values
          // within the same kind are not compared here.
          bAenderungSteuerpflichtiger = (this.aufzeichnung146a1Field.AllgAngaben.NatuerlichePerson != null) != (oAufzeichnung146a_Basis.Aufzeichnung146a1.AllgAngaben.NatuerlichePerson != null) ||
                                        (this.aufzeichnung146a1Field.AllgAngaben.NichtNatuerlichePerson != null) != (oAufzeichnung146a_Basis.Aufzeichnung146a1.AllgAngaben.NichtNatuerlichePerson != null);
        }

        // Branch data counts as changed when both sides have it and the != of its type reports
        // them unequal; that type decides whether values or references are compared.
        if (this.aufzeichnung146a1Field.AngabenZuBetriebsstaette != null &&
            oAufzeichnung146a_Basis.Aufzeichnung146a1.AngabenZuBetriebsstaette != null &&
            this.aufzeichnung146a1Field.AngabenZuBetriebsstaette != oAufzeichnung146a_Basis.Aufzeichnung146a1.AngabenZuBetriebsstaette)
        {
          bAenderungFilialstamm = true;
        }
      }

      // Phase 3. bExportJNAS records whether any system exports, and the two lists gather the
      // distinct export and non-export reasons of all systems.
      bool bExportJNAS = false;
      List<Misc.ELSTER_ExportJ_Grund> oASD_List_ExportJ_Gruende = new List<Misc.ELSTER_ExportJ_Grund>();
      List<Misc.ELSTER_ExportN_Grund> oASD_List_ExportN_Gruende = new List<Misc.ELSTER_ExportN_Grund>();
      if (this.aufzeichnung146a1Field.AngabenAufzeichnungssystem != null)
      {
        foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD in this.aufzeichnung146a1Field.AngabenAufzeichnungssystem)
        {
          string strKasseNr = oASD.HIS_KasseNr;
          Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD_Basis = null;

          // Systems are matched to the basis by HIS_KasseNr. The first basis system with that
          // number is linked and marked as handled via HIS_DeltaExport_OK, and its reporting and
          // export flags are copied into the current system.
          if (oAufzeichnung146a_Basis.Aufzeichnung146a1.HIS_ListeKassenNr.Contains(strKasseNr))
          {
            //wenn als entsprechendes Basis-eAs gefunden, dann dort verknuepfen
            foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD_Basis_Test in oAufzeichnung146a_Basis.Aufzeichnung146a1.AngabenAufzeichnungssystem)
            {
              if (oASD_Basis_Test.HIS_KasseNr == strKasseNr)
              {
                oASD_Basis = oASD_Basis_Test;
                oASD_Basis.HIS_DeltaExport_OK = true;

                oASD.HIS_DeltaExport_BasisJN = true;
                oASD.HIS_DeltaExport_BasisMeldungJN = oASD_Basis.HIS_MeldungJN;
                oASD.HIS_DeltaExport_BasisExportJN = oASD_Basis.HIS_ExportJN;
                break;
              }
            }
          }

          // Systems of a non-reporting record are not exported, get reason KeineMeldungBS and go
          // into neither export list.
          if (this.HIS_MeldungJN)
          {
            if (oASD.HIS_MeldungJN)
            {
              // Decision chain for a reporting system; the first match wins. Decommissioning
              // counts as already reported when both dates are set, the basis system was
              // reporting, and the converted current date is not later than the basis date, so
              // equal dates also skip export.
              if (oASD.AusserbetriebnahmeAS != string.Empty && oASD_Basis != null && oASD_Basis.HIS_MeldungJN && oASD_Basis.AusserbetriebnahmeAS != string.Empty && string.Compare(AI_GlobaleFunktionenCS.DatumDE2ISO(oASD.AusserbetriebnahmeAS), AI_GlobaleFunktionenCS.DatumDE2ISO(oASD_Basis.AusserbetriebnahmeAS)) <= 0)
              {
                oASD.HIS_ExportJN = false;
                oASD.addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.AusserbetriebnahmeASBereitsGemeldet);
              }
              else if (oASD_Basis == null)
              {
                // A system with no basis counterpart is treated as a first report by its own
                // method.
                oASD.setExportJ4DeltaExportOhneBasis();
              }
              //Aktualisierung eA in Basis enthalten
              else if (oASD == oASD_Basis)
              {
                // A system unchanged against its basis, by the == of the system type, is not
                // exported and gets reason KeineDatenAenderung. In phase 4 that reason still lets
                // the record export on master-data changes.
                oASD.HIS_ExportJN = false;
                oASD.addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.KeineDatenAenderung);
              }
              else if (!oASD_Basis.HIS_MeldungJN)
              {
                // A counterpart that existed but was not reporting is also handled as a first
                // report.
                oASD.setExportJ4DeltaExportOhneBasis();
              }
              else
              {
                // Otherwise the system's own method decides against its basis counterpart, with
                // the fallback flag for decommissioning and TSE data passed through.
                oASD.setExportJN4DeltaExportMitBasis(ref oASD_Basis, bAusserbetriebnahmeAS_TSEDatenFallbackJN);
              }
            }
            else if (oASD.HIS_DeltaExport_BasisMeldungJN)
            {//Problem P20170206-004: auch die AS neu melden, die landenlos im IIB sind, diese wurden aus der aktuellen (Zwischen-)Meldung entfernt, damit die akt. S/N-Liste stimmt!

              // A matched system that reported in the basis but does not report now is switched
              // back to reporting, flagged with HIS_ASHatteInBasisMeldungJ and not exported. That
              // error makes getHIS_MeldungJ_FehlerJN true, which empties the open-notice e-mail
              // texts for this record.
              oASD.HIS_MeldungJN = true;
              oASD.addHIS_Fehler(ELSTER_FehlerCode.HIS_ASHatteInBasisMeldungJ);
              oASD.HIS_ExportJN = false;
              oASD.addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.KeineMeldungAS);
            }
            else
            {
              oASD.HIS_ExportJN = false;
              oASD.addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.KeineMeldungAS);
            }

            if (oASD.HIS_ExportJN)
            {
              bExportJNAS = true;
              this.aufzeichnung146a1Field.HIS_ListeKassenNrExportJ.Add(oASD.HIS_KasseNr);
            }
            else
            {
              this.aufzeichnung146a1Field.HIS_ListeKassenNrExportN.Add(oASD.HIS_KasseNr);
            }
          }
          else
          {
            oASD.HIS_ExportJN = false;
            oASD.addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund.KeineMeldungBS);
          }

          // Reasons are merged without duplicates; the non-export list feeds the
          // KeineDatenAenderung test at the start of phase 4.
          foreach (Misc.ELSTER_ExportJ_Grund oASD_GrundJ in oASD.HIS_ExportJ_ListeGruende)
          {
            if (!oASD_List_ExportJ_Gruende.Contains(oASD_GrundJ))
            {
              oASD_List_ExportJ_Gruende.Add(oASD_GrundJ);
            }
          }
          foreach (Misc.ELSTER_ExportN_Grund oASD_GrundN in oASD.HIS_ExportN_ListeGruende)
          {
            if (!oASD_List_ExportN_Gruende.Contains(oASD_GrundN))
            {
              oASD_List_ExportN_Gruende.Add(oASD_GrundN);
            }
          }
        }
      }
      // Phase 4 runs when at least one system exports or at least one system has no data change.
      // Otherwise HIS_ExportJN keeps the value it had on entry.
      if (bExportJNAS | oASD_List_ExportN_Gruende.Contains(Misc.ELSTER_ExportN_Grund.KeineDatenAenderung))
      {
        // Starts from the systems' combined result; the master-data changes below can only force
        // export on, never off.
        this.HIS_ExportJN = bExportJNAS;

        // A branch data change forces export and adds DatenAenderung. It also records the branch
        // change entries against the basis and marks the branch's automatic remark as a change
        // notice.
        if (bAenderungFilialstamm)
        {
          this.HIS_ExportJN = true;

          this.addHIS_ExportJ_Grund(Misc.ELSTER_ExportJ_Grund.DatenAenderung);

          if (bAenderungFilialstamm)
          {
            this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.setHIS_ListeDatenaenderungInfo(oAufzeichnung146a_Basis.Aufzeichnung146a1.AngabenZuBetriebsstaette);
            this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.HIS_ExportJ_Grund4BemerkungAuto = Misc.ELSTER_ExportJ_Grund4BemerkungAuto.Aenderungsmeldung;
          }
        }

        // A taxpayer-kind change forces export the same way and records the general-data change
        // entries. AllgAngaben exist at this point, because the flag is set only when both sides
        // have them.
        if (bAenderungSteuerpflichtiger)
        {
          this.HIS_ExportJN = true;

          this.addHIS_ExportJ_Grund(Misc.ELSTER_ExportJ_Grund.DatenAenderung);

          this.aufzeichnung146a1Field.AllgAngaben.setHIS_ListeDatenaenderungInfo(oAufzeichnung146a_Basis.Aufzeichnung146a1.AllgAngaben);
        }

        // A tax number change forces export and raises HIS_AenderungStNr on the nested record and
        // on this record. getHIS_MeldungJ_FehlerJN then reports an error until
        // setDeltaExport_AenderungStNr removes it.
        if (bAenderungStNr)
        {
          this.HIS_ExportJN = true;

          this.aufzeichnung146a1Field.addHIS_Fehler(ELSTER_FehlerCode.HIS_AenderungStNr);
          this.addHIS_Fehler(ELSTER_FehlerCode.HIS_AenderungStNr);
        }
      }

      //Problem #P20150807-001, DR #AD245
      if (this.HIS_ExportJN)
      {
        // Phase 5. The ExportN list is copied before the loop because entries move out of it
        // inside the loop, and enumerating the live list while changing it would throw.
        List<string> aktuellKasseNrExportN = new List<string>(this.aufzeichnung146a1Field.HIS_ListeKassenNrExportN);
        foreach (string strKasseNrExportN in aktuellKasseNrExportN)
        {
          // Non-reporting systems stay where they are. For the others, the first system with that
          // KasseNr is offered setExportJ4DeltaExportBruttoMeldung, and on true its number moves
          // from ExportN to ExportJ; bExportJNAS is not updated by this step.
          if (!this.aufzeichnung146a1Field.HIS_ListeKassenNrMeldungN.Contains(strKasseNrExportN))
          {
            foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD in this.aufzeichnung146a1Field.AngabenAufzeichnungssystem)
            {
              if (oASD.HIS_KasseNr == strKasseNrExportN)
              {
                if (!oASD.HIS_ExportJN && oASD.setExportJ4DeltaExportBruttoMeldung())
                {
                  this.aufzeichnung146a1Field.HIS_ListeKassenNrExportN.Remove(strKasseNrExportN);
                  this.aufzeichnung146a1Field.HIS_ListeKassenNrExportJ.Add(strKasseNrExportN);
                }
                break;
              }
            }
          }
        }
      }

      return this.HIS_ExportJN;
    }
    /// <summary>
    /// Rewrites a delta export after a tax number change, either as the registration under the new
    /// number (bAnmeldung true) or as the deregistration under the old one. Returns true when at
    /// least one exported system accepted the change and at least one system is still in the
    /// ExportJ list.
    /// </summary>
    public bool setDeltaExport_AenderungStNr(AI_ELSTER_AenderungStNr oAenderungStNr, bool bAnmeldung, Aufzeichnung146a oAufzeichnung146a_Basis)
    {
      bool bReturnValue = false;

      // For deregistration the record takes the old general data and the tax number stored in
      // them. AllgAngaben_ALT must not be null, because its tax number is read at once.
      if (!bAnmeldung)
      {//einlagern in IIB Steuerinformation Abmeldung
        this.aufzeichnung146a1Field.AllgAngaben = oAenderungStNr.AllgAngaben_ALT;
        this.aufzeichnung146a1Field.StNr = this.aufzeichnung146a1Field.AllgAngaben.HIS_ELSTERSteuerNr;
        if (oAufzeichnung146a_Basis != null)
        {
          // With a basis, the branch data are reset to a copy of the basis branch data, which must
          // exist.
          this.aufzeichnung146a1Field.AngabenZuBetriebsstaette = oAufzeichnung146a_Basis.Aufzeichnung146a1.AngabenZuBetriebsstaette.DeepCopy();
        }
        //Entfern alle DAtenaenderungsInfos, wenn es nur wegen einer geaenderten StNr jn einen Export kam
        if (this.HIS_ExportJ_ListeGruende.Contains(Misc.ELSTER_ExportJ_Grund.DatenAenderung))
        {
          // The DatenAenderung reason and the change entries of the general and branch data are
          // removed together, so preview and e-mail show no change list for this notice.
          this.removeHIS_ExportJ_Grund(Misc.ELSTER_ExportJ_Grund.DatenAenderung);
          this.aufzeichnung146a1Field.AllgAngaben.HIS_ListeDatenaenderungInfo.Clear();
          this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.HIS_ListeDatenaenderungInfo.Clear();
        }
      }
      // The tax-number error is cleared on both levels in either mode, so the error check no
      // longer holds back this record.
      this.aufzeichnung146a1Field.removeHIS_Fehler(ELSTER_FehlerCode.HIS_AenderungStNr);
      this.removeHIS_Fehler(ELSTER_FehlerCode.HIS_AenderungStNr);

      //alle Kassen die weiter gemeldet werden sollen (Addresse, anzahl eA, ...)
      List<string> oListe_KasseNr = new List<string>(this.aufzeichnung146a1Field.HIS_ListeKassenNrExportJ);
      // Collects the KasseNr of each system that accepted the change; the outer loop walks a
      // snapshot of ExportJ because the lists are edited afterwards.
      List<string> oListe_KasseNr_NG66 = new List<string>();
      foreach (string strKasseNr in oListe_KasseNr)
      {
        foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD in this.aufzeichnung146a1Field.AngabenAufzeichnungssystem)
        {
          if (oASD.HIS_KasseNr == strKasseNr && oASD.HIS_ExportJN)
          {
            Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD_Basis = null;
            // The counterpart is looked up in the basis when one is given, and otherwise in this
            // record itself, where it finds the same system; it stays null when no system has the
            // number.
            foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD_Test in (oAufzeichnung146a_Basis != null ? oAufzeichnung146a_Basis.Aufzeichnung146a1 : this.aufzeichnung146a1Field).AngabenAufzeichnungssystem)
            {
              if (oASD_Test.HIS_KasseNr == strKasseNr)
              {
                oASD_Basis = oASD_Test;
                break;
              }
            }

            // Each mode calls the system's own registration or deregistration method. The first
            // matching exporting system decides, and the inner loop stops either way.
            if (bAnmeldung)
            {
              //einlagern in IIB Steuerinformation Anmeldung
              if (oASD.setDeltaExport_AenderungStNr_Anmeldung(oAenderungStNr, oASD_Basis))
              {
                bReturnValue = true;
                oListe_KasseNr_NG66.Add(oASD.HIS_KasseNr);
                break;
              }
            }
            else
            {
              //einlagern in IIB Steuerinformation Abmeldung
              if (oASD.setDeltaExport_AenderungStNr_Abmeldung(oAenderungStNr, oASD_Basis))
              {
                bReturnValue = true;
                oListe_KasseNr_NG66.Add(oASD.HIS_KasseNr);
                break;
              }
            }
            break;
          }
        }
      }

      //von den Exporten / Meldungen für die oASD entfernt wurden, die Listenenthaltenseins in den 2 BKey Listen löschen
      foreach (string strKasseNr in oListe_KasseNr)
      {
        // Systems that did not accept the change are taken out. On registration they move from
        // ExportJ to ExportN. On deregistration they leave both lists, and the first system with
        // that KasseNr is removed from AngabenAufzeichnungssystem.
        if (!oListe_KasseNr_NG66.Contains(strKasseNr))
        {
          if (bAnmeldung)
          {
            if (this.aufzeichnung146a1Field.HIS_ListeKassenNrExportJ.Contains(strKasseNr))
            {
              this.aufzeichnung146a1Field.HIS_ListeKassenNrExportJ.Remove(strKasseNr);
            }
            if (!this.aufzeichnung146a1Field.HIS_ListeKassenNrExportN.Contains(strKasseNr))
            {
              this.aufzeichnung146a1Field.HIS_ListeKassenNrExportN.Add(strKasseNr);
            }
          }
          else
          {
            if (this.aufzeichnung146a1Field.HIS_ListeKassenNrExportJ.Contains(strKasseNr))
            {
              this.aufzeichnung146a1Field.HIS_ListeKassenNrExportJ.Remove(strKasseNr);
            }
            if (this.aufzeichnung146a1Field.HIS_ListeKassenNrExportN.Contains(strKasseNr))
            {
              this.aufzeichnung146a1Field.HIS_ListeKassenNrExportN.Remove(strKasseNr);
            }

            // An index search is used instead of removing inside a foreach, which would break the
            // enumeration; only the first match is removed.
            int iPos_Remove = -1;
            for (int i = 0; i < this.aufzeichnung146a1Field.AngabenAufzeichnungssystem.Count; i++)
            {
              if (this.aufzeichnung146a1Field.AngabenAufzeichnungssystem[i].HIS_KasseNr == strKasseNr)
              {
                iPos_Remove = i;
                break;
              }
            }
            if (iPos_Remove != -1)
            {
              this.aufzeichnung146a1Field.AngabenAufzeichnungssystem.RemoveAt(iPos_Remove);
            }
          }
        }
      }

      // The system count is recomputed from scratch as exporting systems with an empty
      // decommissioning date. addAufzeichnungssystem instead counts reporting systems and trims
      // the date first.
      this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.AnzahlAufzeichnungssysteme = 0;
      foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD in this.aufzeichnung146a1Field.AngabenAufzeichnungssystem)
      {
        if (oASD.HIS_ExportJN && oASD.AusserbetriebnahmeAS == string.Empty)
        {
          this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.AnzahlAufzeichnungssysteme++;
        }
      }

      // With no exporting system left, the record is not exported and the result is false.
      if (this.aufzeichnung146a1Field.HIS_ListeKassenNrExportJ.Count == 0)
      {
        this.HIS_ExportJN = false;
        bReturnValue = false;
      }

      return bReturnValue;
    }
    //-----------------------
    public String getVorschauTextTXT()
    {
      // The preview text depends on the export decision, so it belongs after one of the setExport
      // methods.
      return this.aufzeichnung146a1Field.getVorschauTextTXT(this.HIS_ExportJN);
    }
    public String getVorschauTextHTML()
    {
      return this.aufzeichnung146a1Field.getVorschauTextHTML(this.HIS_ExportJN);
    }

    //-----------------------
    public String getEMailTextTXT_MeldungJ_Fehler()
    {
      String strReturnValue = "";

      // The record's own errors are listed only when it reports. Each system supplies its own
      // block, or an empty string when it has no errors.
      if (this.HIS_MeldungJN && this.HIS_ListeFehlerText.Count > 0)
      {
        strReturnValue += "  " + this.getHIS_ListeFehlerText("  - ") + "\r\n\r\n";
      }

      bool bFehlerAufzeichnungssystem = false;

      if (this.aufzeichnung146a1Field.AngabenAufzeichnungssystem != null && this.aufzeichnung146a1Field.AngabenAufzeichnungssystem.Count > 0)
      {
        foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD in this.aufzeichnung146a1Field.AngabenAufzeichnungssystem)
        {
          String strFehler = oASD.getEMailTextTXT_MeldungJ_Fehler();
          if (strFehler != string.Empty)
          {
            bFehlerAufzeichnungssystem = true;
            strReturnValue += strFehler + "\r\n\r\n";
          }
        }
      }

      if (strReturnValue != string.Empty)
      {
        // Non-empty output gets a 120-dash rule and a header with the branch number. An extra
        // blank line is added only when no system contributed, because system blocks already end
        // with one.
        strReturnValue = (new string('-', 120)) + "\r\nFEHLER in ELSTER-Daten für Filiale " + this.aufzeichnung146a1Field.HIS_ExportFilialNr + ":\r\n" + strReturnValue + (!bFehlerAufzeichnungssystem ? "\r\n" : "");
      }

      return strReturnValue;
    }

    public String getEMailTextHTML_MeldungJ_Fehler()
    {
      String strReturnValue = "";

      if (this.HIS_MeldungJN && this.HIS_ListeFehlerText.Count > 0)
      {
        // Same structure as the text version, with the errors as an HTML list and <hr> as the
        // rule.
        strReturnValue += "<ul>\r\n" + this.getHIS_ListeFehlerText("<li>", "</li>\r\n").Trim() + "</li>\r\n</ul>\r\n";
      }

      bool bFehlerAufzeichnungssystem = false;

      if (this.aufzeichnung146a1Field.AngabenAufzeichnungssystem != null && this.aufzeichnung146a1Field.AngabenAufzeichnungssystem.Count > 0)
      {
        foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD in this.aufzeichnung146a1Field.AngabenAufzeichnungssystem)
        {
          String strFehler = oASD.getEMailTextHTML_MeldungJ_Fehler();
          if (strFehler != string.Empty)
          {
            bFehlerAufzeichnungssystem = true;
            strReturnValue += strFehler + "\r\n<br>\r\n";
          }
        }
      }

      if (strReturnValue != string.Empty)
      {
        strReturnValue = "<hr>\r\nFEHLER in ELSTER-Daten für Filiale " + this.aufzeichnung146a1Field.HIS_ExportFilialNr + ":<br>\r\n" + strReturnValue + (!bFehlerAufzeichnungssystem ? "<br>\r\n" : "");
      }

      return strReturnValue;
    }

    //-----------------------
    public String getEMailTextTXT_DeltaExportJ()
    {
      String strReturnValue = "";

      // The open-notice text is built only for a record that reports and exports and has no error
      // on itself or on a reporting system; otherwise the result is empty.
      if (this.HIS_MeldungJN && this.HIS_ExportJN && !getHIS_MeldungJ_FehlerJN())
      {
        if (this.HIS_ExportJ_ListeGruendeText.Count > 0)
        {
          strReturnValue += "Gründe für Export:\r\n  " + this.getHIS_ExportJ_ListeGruendeText("  - ").Trim() + "\r\n";

          if (this.HIS_ExportJ_ListeGruende.Contains(Misc.ELSTER_ExportJ_Grund.DatenAenderung))
          {
            // Branch change entries are shown only under the DatenAenderung reason, and
            // AngabenZuBetriebsstaette must not be null from here on.
            if (this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.HIS_ListeDatenaenderungInfo.Count > 0)
            {
              strReturnValue += "Datenänderungen:\r\n  " + this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.getHIS_ListeDatenaenderungInfoText("  - ").Trim() + "\r\n";
            }
          }

          strReturnValue += "\r\n";
        }

        if (this.aufzeichnung146a1Field.AngabenAufzeichnungssystem != null && this.aufzeichnung146a1Field.AngabenAufzeichnungssystem.Count > 0)
        {
          foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD in this.aufzeichnung146a1Field.AngabenAufzeichnungssystem)
          {
            String strASD = oASD.getEMailTextTXT_DeltaExportJ();
            if (strASD != string.Empty)
            {
              strReturnValue += strASD + "\r\n";
            }
          }
        }

        if (strReturnValue != string.Empty)
        {
          // A non-default HIS_ExportJ_Grund4BemerkungAuto on the branch data, such as the
          // Aenderungsmeldung set for a branch change, appears in brackets after the branch
          // number.
          String strInfo = this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.HIS_ExportJ_Grund4BemerkungAuto != Misc.ELSTER_ExportJ_Grund4BemerkungAuto.Keine ? " (" + Misc.getExportJ_Grund4BemerkungAutoText(this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.HIS_ExportJ_Grund4BemerkungAuto) + ")" : "";
          strReturnValue = (new string('-', 120)) + "\r\nOFFENE Mitteilung für Filiale " + this.aufzeichnung146a1Field.HIS_ExportFilialNr + strInfo + ":\r\n" + strReturnValue;
        }
      }

      return strReturnValue;
    }
    public String getEMailTextHTML_DeltaExportJ()
    {
      String strReturnValue = "";

      // HTML version of the open-notice text, built under the same conditions with <hr> and list
      // tags.
      if (this.HIS_MeldungJN && this.HIS_ExportJN && !getHIS_MeldungJ_FehlerJN())
      {
        if (this.HIS_ExportJ_ListeGruendeText.Count > 0)
        {
          strReturnValue += "Gründe für Export:<br>\r\n<ul>\r\n" + this.getHIS_ExportJ_ListeGruendeText("<li>", "</li>\r\n").Trim() + "</li>\r\n</ul>\r\n";

          if (this.HIS_ExportJ_ListeGruende.Contains(Misc.ELSTER_ExportJ_Grund.DatenAenderung))
          {
            if (this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.HIS_ListeDatenaenderungInfo.Count > 0)
            {
              strReturnValue += "Datenänderungen:<br>\r\n<ul>\r\n" + this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.getHIS_ListeDatenaenderungInfoText("<li>", "</li>\r\n").Trim() + "</li>\r\n</ul>\r\n";
            }
          }

          strReturnValue += "<br>\r\n";
        }

        if (this.aufzeichnung146a1Field.AngabenAufzeichnungssystem != null && this.aufzeichnung146a1Field.AngabenAufzeichnungssystem.Count > 0)
        {
          foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD in this.aufzeichnung146a1Field.AngabenAufzeichnungssystem)
          {
            String strASD = oASD.getEMailTextHTML_DeltaExportJ();
            if (strASD != string.Empty)
            {
              strReturnValue += strASD + "<br>\r\n";
            }
          }
        }

        if (strReturnValue != string.Empty)
        {
          String strInfo = this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.HIS_ExportJ_Grund4BemerkungAuto != Misc.ELSTER_ExportJ_Grund4BemerkungAuto.Keine ? " (" + Misc.getExportJ_Grund4BemerkungAutoText(this.aufzeichnung146a1Field.AngabenZuBetriebsstaette.HIS_ExportJ_Grund4BemerkungAuto) + ")" : "";
          strReturnValue = "<hr>\r\nOFFENE Mitteilung für Filiale " + this.aufzeichnung146a1Field.HIS_ExportFilialNr + strInfo + ":<br>\r\n" + strReturnValue;
        }
      }

      return strReturnValue;
    }

    //-----------------------
    public List<String> getHIS_ListeKassen_ExportJ_InbetrienahmeJ_TSEDatenNein()
    {
      // Collects the KasseNr of exporting systems that are commissioned, not decommissioned and
      // have no TSE serial number, and does so only for an exporting record; otherwise the list is
      // empty.
      List<String> strReturnValue = new List<string>();

      if (this.HIS_ExportJN && this.aufzeichnung146a1Field.AngabenAufzeichnungssystem != null && this.aufzeichnung146a1Field.AngabenAufzeichnungssystem.Count > 0)
      {
        foreach (Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oASD in this.aufzeichnung146a1Field.AngabenAufzeichnungssystem)
        {
          if (oASD.HIS_ExportJN && oASD.InbetriebnahmeAS != string.Empty && oASD.AusserbetriebnahmeAS == string.Empty && oASD.SeriennummerTSE == string.Empty)
          {
            strReturnValue.Add(oASD.HIS_KasseNr);
          }
        }
      }

      return strReturnValue;
    }
    //-----------------------
    public static void resetHIS_ListeFehler(ref List<ELSTER_FehlerCode> HIS_ListeFehler, ref SortedList<ELSTER_FehlerCode, string> HIS_ListeFehlerText, ref List<string> HIS_ListeFehlerText4ExportIntern)
    {
      // The static helpers take the collections by ref, so a null field of the caller can be
      // replaced with a new instance. Existing instances are cleared in place, which keeps
      // references held elsewhere valid.
      if (HIS_ListeFehler == null)
      {
        HIS_ListeFehler = new List<Aufzeichnung146a.ELSTER_FehlerCode>();
      }
      else
      {
        HIS_ListeFehler.Clear();
      }

      if (HIS_ListeFehlerText == null)
      {
        HIS_ListeFehlerText = new SortedList<ELSTER_FehlerCode, string>();
      }
      else
      {
        HIS_ListeFehlerText.Clear();
      }

      if (HIS_ListeFehlerText4ExportIntern == null)
      {
        HIS_ListeFehlerText4ExportIntern = new List<string>();
      }
      else
      {
        HIS_ListeFehlerText4ExportIntern.Clear();
      }
    }

    public static void addHIS_Fehler(ELSTER_FehlerCode iFehlerCode, ref List<ELSTER_FehlerCode> HIS_ListeFehler, ref SortedList<ELSTER_FehlerCode, string> HIS_ListeFehlerText, ref List<string> HIS_ListeFehlerText4ExportIntern)
    {
      // The enum list acts as the guard: as long as the three collections stay in step,
      // SortedList.Add cannot meet a duplicate key and throw.
      if (!HIS_ListeFehler.Contains(iFehlerCode))
      {
        HIS_ListeFehler.Add(iFehlerCode);
        HIS_ListeFehlerText.Add(iFehlerCode, getFehlerCodeText(iFehlerCode));
        // The string uses the numeric code, for example AS_Modell_Pflicht gives "56=Modell muss
        // hinterlegt werden.".
        HIS_ListeFehlerText4ExportIntern.Add(string.Format("{0}={1}", (int)iFehlerCode, getFehlerCodeText(iFehlerCode)));
      }
    }
    public static void removeHIS_Fehler(ELSTER_FehlerCode iFehlerCode, ref List<ELSTER_FehlerCode> HIS_ListeFehler, ref SortedList<ELSTER_FehlerCode, string> HIS_ListeFehlerText, ref List<string> HIS_ListeFehlerText4ExportIntern)
    {
      if (HIS_ListeFehler.Contains(iFehlerCode))
      {
        HIS_ListeFehler.Remove(iFehlerCode);
        HIS_ListeFehlerText.Remove(iFehlerCode);
        // The string to remove is rebuilt from the current text, so it matches only an entry
        // written with that same text.
        HIS_ListeFehlerText4ExportIntern.Remove(string.Format("{0}={1}", (int)iFehlerCode, getFehlerCodeText(iFehlerCode)));
      }
    }

    public static void HIS_ListeFehlerText4ExportIntern2SortedListFehlerText(ref SortedList<ELSTER_FehlerCode, string> HIS_ListeFehlerText, ref List<string> HIS_ListeFehlerText4ExportIntern)
    {
      // Appends parsed entries to the SortedList without clearing it. splitText4ExportIntern skips
      // malformed strings and the empty catch drops keys already present. A number that is not a
      // declared code is still cast and stored.
      if (HIS_ListeFehlerText4ExportIntern != null && HIS_ListeFehlerText4ExportIntern.Count > 0)
      {
        int iKey;
        String strValue;
        foreach (string strText4ExportIntern in HIS_ListeFehlerText4ExportIntern)
        {
          if (splitText4ExportIntern(strText4ExportIntern, out iKey, out strValue))
          {
            try
            {
              HIS_ListeFehlerText.Add((ELSTER_FehlerCode)iKey, strValue);
            }
            catch
            { }
          }
        }
      }
    }
    //-------------------------------------
    public static void addHIS_MeldungN_Grund(Misc.ELSTER_MeldungN_Grund iMeldungN_Grund, string strMeldungN_GrundText, ref List<Misc.ELSTER_MeldungN_Grund> HIS_MeldungN_ListeGruende, ref SortedList<Misc.ELSTER_MeldungN_Grund, string> HIS_MeldungN_ListeGruendeText, ref List<string> HIS_MeldungN_ListeGruendeText4ExportIntern)
    {
      // Keeps all three collections in step, the caller's text included; a reason already present
      // is ignored.
      if (!HIS_MeldungN_ListeGruende.Contains(iMeldungN_Grund))
      {
        HIS_MeldungN_ListeGruende.Add(iMeldungN_Grund);
        HIS_MeldungN_ListeGruendeText.Add(iMeldungN_Grund, strMeldungN_GrundText);
        HIS_MeldungN_ListeGruendeText4ExportIntern.Add(string.Format("{0}={1}", (int)iMeldungN_Grund, strMeldungN_GrundText));
      }
    }

    public static void HIS_MeldungN_ListeGruendeText4ExportIntern2SortedListFehlerText(ref SortedList<Misc.ELSTER_MeldungN_Grund, string> HIS_MeldungN_ListeGruendeText, ref List<string> HIS_MeldungN_ListeGruendeText4ExportIntern)
    {
      if (HIS_MeldungN_ListeGruendeText4ExportIntern != null && HIS_MeldungN_ListeGruendeText4ExportIntern.Count > 0)
      {
        int iKey;
        String strValue;
        foreach (string strText4ExportIntern in HIS_MeldungN_ListeGruendeText4ExportIntern)
        {
          if (splitText4ExportIntern(strText4ExportIntern, out iKey, out strValue))
          {
            try
            {
              HIS_MeldungN_ListeGruendeText.Add((Misc.ELSTER_MeldungN_Grund)iKey, strValue);
            }
            catch
            { }
          }
        }
      }
    }
    //-------------------------------------
    public static void addHIS_ExportJ_Grund(Misc.ELSTER_ExportJ_Grund iExportJ_Grund, ref List<Misc.ELSTER_ExportJ_Grund> HIS_ExportJ_ListeGruende, ref SortedList<Misc.ELSTER_ExportJ_Grund, string> HIS_ExportJ_ListeGruendeText)
    {
      // Fills only the enum list and the SortedList; the string form is produced later by
      // HIS_ExportJ_SortedListFehlerText2ListeGruendeText4ExportIntern.
      if (!HIS_ExportJ_ListeGruende.Contains(iExportJ_Grund))
      {
        HIS_ExportJ_ListeGruende.Add(iExportJ_Grund);
        HIS_ExportJ_ListeGruendeText.Add(iExportJ_Grund, Misc.getExportJ_GrundText(iExportJ_Grund));
      }
    }

    public static void removeHIS_ExportJ_Grund(Misc.ELSTER_ExportJ_Grund iExportJ_Grund, ref List<Misc.ELSTER_ExportJ_Grund> HIS_ExportJ_ListeGruende, ref SortedList<Misc.ELSTER_ExportJ_Grund, string> HIS_ExportJ_ListeGruendeText)
    {
      if (HIS_ExportJ_ListeGruende.Contains(iExportJ_Grund))
      {
        HIS_ExportJ_ListeGruende.Remove(iExportJ_Grund);
        HIS_ExportJ_ListeGruendeText.Remove(iExportJ_Grund);
      }
    }

    public static void HIS_ExportJ_ListeGruendeText4ExportIntern2SortedListFehlerText(ref SortedList<Misc.ELSTER_ExportJ_Grund, string> HIS_ExportJ_ListeGruendeText, ref List<string> HIS_ExportJ_ListeGruendeText4ExportIntern)
    {
      // Unlike the error and MeldungN variants, this method clears or creates the SortedList
      // first. The result then mirrors the string list exactly, minus malformed or duplicate
      // entries.
      if (HIS_ExportJ_ListeGruendeText == null)
      {
        HIS_ExportJ_ListeGruendeText = new SortedList<Misc.ELSTER_ExportJ_Grund, string>();
      }
      else
      {
        HIS_ExportJ_ListeGruendeText.Clear();
      }

      if (HIS_ExportJ_ListeGruendeText4ExportIntern != null && HIS_ExportJ_ListeGruendeText4ExportIntern.Count > 0)
      {
        int iKey;
        String strValue;
        foreach (string strText4ExportIntern in HIS_ExportJ_ListeGruendeText4ExportIntern)
        {
          if (splitText4ExportIntern(strText4ExportIntern, out iKey, out strValue))
          {
            try
            {
              HIS_ExportJ_ListeGruendeText.Add((Misc.ELSTER_ExportJ_Grund)iKey, strValue);
            }
            catch
            { }
          }
        }
      }
    }
    public static void HIS_ExportJ_SortedListFehlerText2ListeGruendeText4ExportIntern(ref SortedList<Misc.ELSTER_ExportJ_Grund, string> HIS_ExportJ_ListeGruendeText, ref List<string> HIS_ExportJ_ListeGruendeText4ExportIntern)
    {
      // Writes one "code=text" string per SortedList entry in key order, so a key with value 3 and
      // text T becomes "3=T". A null or empty SortedList leaves an empty list.
      if (HIS_ExportJ_ListeGruendeText4ExportIntern == null)
      {
        HIS_ExportJ_ListeGruendeText4ExportIntern = new List<string>();
      }
      else
      {
        HIS_ExportJ_ListeGruendeText4ExportIntern.Clear();
      }

      if (HIS_ExportJ_ListeGruendeText != null && HIS_ExportJ_ListeGruendeText.Count > 0)
      {
        foreach (KeyValuePair<Misc.ELSTER_ExportJ_Grund, string> oKeyValuePair in HIS_ExportJ_ListeGruendeText)
        {
          HIS_ExportJ_ListeGruendeText4ExportIntern.Add(string.Format("{0}={1}", (int)oKeyValuePair.Key, oKeyValuePair.Value));
        }
      }
    }
    //-------------------------------------
    public static void addHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund iExportN_Grund, ref List<Misc.ELSTER_ExportN_Grund> HIS_ExportN_ListeGruende, ref SortedList<Misc.ELSTER_ExportN_Grund, string> HIS_ExportN_ListeGruendeText)
    {
      // Export-refusal counterpart of addHIS_ExportJ_Grund, with texts from
      // Misc.getExportN_GrundText.
      if (!HIS_ExportN_ListeGruende.Contains(iExportN_Grund))
      {
        HIS_ExportN_ListeGruende.Add(iExportN_Grund);
        HIS_ExportN_ListeGruendeText.Add(iExportN_Grund, Misc.getExportN_GrundText(iExportN_Grund));
      }
    }

    public static void removeHIS_ExportN_Grund(Misc.ELSTER_ExportN_Grund iExportN_Grund, ref List<Misc.ELSTER_ExportN_Grund> HIS_ExportN_ListeGruende, ref SortedList<Misc.ELSTER_ExportN_Grund, string> HIS_ExportN_ListeGruendeText)
    {
      if (HIS_ExportN_ListeGruende.Contains(iExportN_Grund))
      {
        HIS_ExportN_ListeGruende.Remove(iExportN_Grund);
        HIS_ExportN_ListeGruendeText.Remove(iExportN_Grund);
      }
    }

    public static void HIS_ExportN_ListeGruendeText4ExportIntern2SortedListFehlerText(ref SortedList<Misc.ELSTER_ExportN_Grund, string> HIS_ExportN_ListeGruendeText, ref List<string> HIS_ExportN_ListeGruendeText4ExportIntern)
    {
      // Export-refusal counterpart: clears the SortedList, then refills it from the strings.
      if (HIS_ExportN_ListeGruendeText == null)
      {
        HIS_ExportN_ListeGruendeText = new SortedList<Misc.ELSTER_ExportN_Grund, string>();
      }
      else
      {
        HIS_ExportN_ListeGruendeText.Clear();
      }

      if (HIS_ExportN_ListeGruendeText4ExportIntern != null && HIS_ExportN_ListeGruendeText4ExportIntern.Count > 0)
      {
        int iKey;
        String strValue;
        foreach (string strText4ExportIntern in HIS_ExportN_ListeGruendeText4ExportIntern)
        {
          if (splitText4ExportIntern(strText4ExportIntern, out iKey, out strValue))
          {
            try
            {
              HIS_ExportN_ListeGruendeText.Add((Misc.ELSTER_ExportN_Grund)iKey, strValue);
            }
            catch
            { }
          }
        }
      }
    }
    public static void HIS_ExportN_SortedListFehlerText2ListeGruendeText4ExportIntern(ref SortedList<Misc.ELSTER_ExportN_Grund, string> HIS_ExportN_ListeGruendeText, ref List<string> HIS_ExportN_ListeGruendeText4ExportIntern)
    {
      // Export-refusal counterpart of the SortedList-to-string conversion.
      if (HIS_ExportN_ListeGruendeText4ExportIntern == null)
      {
        HIS_ExportN_ListeGruendeText4ExportIntern = new List<string>();
      }
      else
      {
        HIS_ExportN_ListeGruendeText4ExportIntern.Clear();
      }

      if (HIS_ExportN_ListeGruendeText != null && HIS_ExportN_ListeGruendeText.Count > 0)
      {
        foreach (KeyValuePair<Misc.ELSTER_ExportN_Grund, string> oKeyValuePair in HIS_ExportN_ListeGruendeText)
        {
          HIS_ExportN_ListeGruendeText4ExportIntern.Add(string.Format("{0}={1}", (int)oKeyValuePair.Key, oKeyValuePair.Value));
        }
      }
    }

    //-------------------------------------
    private static bool splitText4ExportIntern(string strText4ExportIntern, out int iKey, out String strValue)
    {
      // These defaults are what the caller gets together with false.
      iKey = -1;
      strValue = "";

      // The first '=' splits key from text, so the text may itself contain '='. No '=' at all (-1)
      // or a leading '=' (0) both fail the test. Example: "27=A=B" gives key 27 and text "A=B".
      int iPos = strText4ExportIntern.IndexOf("=");
      if (iPos < 1)
      {
        return false;
      }

      // Negative or non-numeric keys are rejected, for example "-1=x" or "x=y".
      if (!int.TryParse(strText4ExportIntern.Substring(0, iPos), out iKey) || iKey < 0)
      {
        return false;
      }

      // An empty text after '=' is accepted, so "5=" gives key 5 and an empty string.
      strValue = strText4ExportIntern.Substring(iPos + 1);

      return true;
    }
    //----------------------
    public static void appendHIS_Text(String strText, ref String HIS_Text, bool bAmAnfang = false)
    {
      // Appends a trimmed text to a sentence list separated by ". ", or prepends it when bAmAnfang
      // is set. Null or blank input changes nothing.
      if (strText == null)
      {
        return;
      }

      strText = strText.Trim();

      if (strText == String.Empty)
      {
        return;
      }

      // An empty or null target simply takes the text, with no separator. Example: "" then "A"
      // gives "A", then "B" gives "A. B", then "C" with bAmAnfang gives "C. A. B".
      if (HIS_Text == null || HIS_Text == String.Empty)
      {
        HIS_Text = strText;
      }
      else if (bAmAnfang)
      {
        HIS_Text = (strText + ". " + HIS_Text).Trim();
      }
      else
      {
        HIS_Text = (HIS_Text + ". " + strText).Trim();
      }
    }
    /// <summary>
    /// Removes every occurrence of the trimmed text, then at most one leading and one trailing ".
    /// ". Example: removing "B" from "A. B" leaves "A. ", cut to "A"; removing "A" leaves ". B",
    /// cut to "B". Null, blank or absent text leaves the target as it is.
    /// </summary>
    public static void removeHIS_Text(String strText, ref String HIS_Text)
    {
      if (strText == null)
      {
        return;
      }

      strText = strText.Trim();

      if (strText == String.Empty)
      {
        return;
      }

      if (HIS_Text == null || HIS_Text == String.Empty)
      {
        return;
      }

      if (!HIS_Text.Contains(strText))
      {
        return;
      }

      HIS_Text = HIS_Text.Replace(strText, "");
      if (HIS_Text.StartsWith(". "))
      {
        HIS_Text = HIS_Text.Substring(2);
      }
      if (HIS_Text.EndsWith(". "))
      {
        HIS_Text = HIS_Text.Substring(0, HIS_Text.Length - 2);
      }
    }

    /// <summary>
    /// Builds the final remark from the manual remark and the automatic one. If only one is set,
    /// that one is used; if both are set, the automatic one comes first and they are joined by ".
    /// ", so auto "X" and manual "Y" give "X. Y"; if neither is set, the remark is an empty string.
    /// </summary>
    public static void setBemerkungenField(ref String HIS_Bemerkungen, ref String HIS_BemerkungenAuto, ref String Bemerkungen, ref bool BemerkungenSpecified)
    {
      if (HIS_Bemerkungen != null && HIS_Bemerkungen != string.Empty && (HIS_BemerkungenAuto == null || HIS_BemerkungenAuto == string.Empty))
      {
        Bemerkungen = HIS_Bemerkungen;
      }
      else if (HIS_BemerkungenAuto != null && HIS_BemerkungenAuto != string.Empty && (HIS_Bemerkungen == null || HIS_Bemerkungen == string.Empty))
      {
        Bemerkungen = HIS_BemerkungenAuto;
      }
      else if (HIS_Bemerkungen != null && HIS_Bemerkungen != string.Empty && HIS_BemerkungenAuto != null && HIS_BemerkungenAuto != string.Empty)
      {
        Bemerkungen = (HIS_BemerkungenAuto + ". " + HIS_Bemerkungen).Trim();
      }
      else
      {
        Bemerkungen = "";
      }
      // BemerkungenSpecified is true exactly when the resulting remark is non-empty.
      BemerkungenSpecified = Bemerkungen != null && Bemerkungen != string.Empty;
    }

    /// <summary>
    /// Adds one change entry when the values differ under ordinal string comparison. Example:
    /// prefix "Ort: ", basis "A" and current "B" give Ort: "A" -&gt; "B". Equal values, including
    /// two nulls, add nothing, and a null value on one side shows as empty quotes.
    /// </summary>
    public static void addHIS_DatenaenderungInfo(string strWert_Aktuell, string strWert_Basis, string strPrefix, ref List<string> HIS_ListeDatenaenderungInfo)
    {
      if (strWert_Aktuell != strWert_Basis)
      {
        HIS_ListeDatenaenderungInfo.Add(strPrefix + "\"" + strWert_Basis + "\" -> " + "\"" + strWert_Aktuell + "\"");
      }
    }

    //----------------------
    public enum ELSTER_FehlerCode
    {
      /// <summary>
      /// The numeric values are written into the "code=text" strings and decide the order of the
      /// SortedLists, so they must stay stable. They do not follow declaration order: StNr_Pflicht
      /// is 27 and Aufzeichnungssystem_angegeben is 83.
      /// </summary>
      OK = 0,
      SeriennummerAS_eindeutig = 1,
      StNr_Pflicht = 27,
      Aufzeichnungssystem_angegeben = 83,
      AA_Person_Pflicht = 2,
      AA_Person_Ausschluss = 3,
      AA_NatuerlichePerson_IdNr_Pflicht = 4,
      AA_NatuerlichePerson_Anrede_Pflicht = 5,
      AA_NatuerlichePerson_Name_Pflicht = 6,
      AA_NatuerlichePerson_Vorname_Pflicht = 7,
      AA_NatuerlichePerson_Geburtsdatum_Pflicht = 8,
      AA_NatuerlichePerson_Geburtsdatum_Zukunft = 81,
      AA_NichtNatuerlichePerson_WIdNr_Pflicht = 9,
      AA_NichtNatuerlichePerson_Firmenname_Pflicht = 10,
      AA_NichtNatuerlichePerson_Rechtsform_Pflicht = 11,
      AA_Adresse_Adresse_Pflicht = 12,
      AA_Adresse_Adresse_Ausschluss = 13,
      AA_Adresse_AdrInl_Strasse_fehlt = 14,
      AA_Adresse_AdrInl_Hausnr_fehlt = 28,
      AA_Adresse_AdrInl_Plz_Pflicht = 15,
      AA_Adresse_AdrInl_Ort_Pflicht = 16,
      AA_Adresse_AdrAusl_Strasse_fehlt = 17,
      AA_Adresse_AdrAusl_Hausnr_fehlt = 29,
      AA_Adresse_AdrAusl_Plz_Pflicht = 18,
      AA_Adresse_AdrAusl_Ort_Pflicht = 19,
      AA_Adresse_AdrAusl_Land_Pflicht = 20,
      BS_Anzahl_Pflicht = 21,
      BS_Anzahl_plausibel = 26,
      BS_AusserbetriebnahmeBetrieb_Zukunft = 80,
      BS_Adresse_Strasse_fehlt = 46,
      BS_Adresse_Hausnr_fehlt = 47,
      BS_Adresse_Plz_Pflicht = 48,
      BS_Adresse_Ort_Pflicht = 49,
      AS_AusserbetriebnahmeAS_bedingt_Pflicht = 22,
      AS_InbetriebnahmeAS_vor_AnschaffungAS = 24,
      AS_AusserbetriebnahmeAS_vor_InbetriebnahmeAS = 25,
      AS_AnschaffungAS_Zukunft = 75,
      AS_InbetriebnahmeAS_Zukunft = 76,
      AS_AusserbetriebnahmeAS_Zukunft = 77,
      AS_InbetriebnahmeTSE_Zukunft = 79,
      AS_Art_Pflicht = 50,
      AS_Software_Pflicht = 53,
      AS_SeriennummerAS_Pflicht = 54,
      AS_Hersteller_Pflicht = 55,
      AS_Modell_Pflicht = 56,
      AS_SeriennummerTSE_bedingt_Pflicht = 57,
      AS_InbetriebnahmeTSE_Hinweis = 82,
      AS_BSIID_bedingt_Pflicht = 62,
      AS_AnschaffungAS_Pflicht = 63,
      AS_Hinweis_Kfz_Kennzeichen = 66,
      AS_Mindestlaenge_Kfz_Kennzeichen = 67,
      AS_Aktuelle_Auswahlwerte_Art_DynEnum = 69,
      AS_Aktuelle_Auswahlwerte_ArtTSE_DynEnum = 70,
      /// <summary>
      /// Codes from 1000 up are raised by the delta-export methods here: HIS_AenderungStNr in
      /// setExportJN4DeltaExport, HIS_ASHatteInBasisMeldungJ for systems that stopped reporting,
      /// and HIS_ASAusBasisFehltInAktuell for systems carried over from the basis.
      /// </summary>
      HIS_AenderungStNr = 1000,
      HIS_ASHatteInBasisMeldungJ = 1001,
      HIS_ASAusBasisFehltInAktuell = 1002,
      HIS_BSAusBasisFehltInAktuell = 1003,
    }
  }
}
