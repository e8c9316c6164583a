/*
 * Back-office batch routines for till data. The importers take journal, MDE and VERKTEMP files
 * from an import folder, check and store them through the AI_Logware, AI_MDE_Salamander and
 * AI_VERKTEMP_Salamander helpers, and move them into timestamped OK or error subfolders. The
 * bucheVERKFEHL, bucheWEIMPKAS and bucheWVIMPKAS loops then post the stored records one by one,
 * and the bereinige methods purge posted or stale records after a number of days. Problems are
 * reported through the schreibeProtokollDatei overload chain, which resolves client and language
 * and appends text to per-client and per-branch files under XChange\Protokolle. Long loops report
 * progress to a BackgroundWorker or a wait form and stop on its cancel flag, and message boxes
 * appear only when bAutoModus is false.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Text;
using System.Windows.Forms;
using MiroRo.Artikel;
using MiroRo.Basisdaten;
using MiroRo.Drucken;
using MiroRo.Misc;
using MiroRo.Umtausch;
using MiroRo.Umlagern;
using MiroRo.Verkauf;
using TaldeVik;

namespace MiroRo.BackOffice
{
    /// <summary>
    /// Enthält diverse Methoden im Zusammenhang mit dem BackOffice-Tool.
    /// </summary>
    public static class Misc
    {
        /// <summary>
        /// Codes für mögliche Fehler beim Datenimport des BackOffice-Tools
        /// Werden in der Reihenfolge ihres Auftretens im Validierungsvorgang ermittelt (erster Fehler immer maßgeblich).
        /// </summary>
        public enum BackOfficeFehlerCode
        {
            /// <summary>
            /// Only OK is zero and every other code is negative, so a result can be tested against
            /// OK alone, as bucheVERKFEHL does when it decides whether a record goes into the
            /// protocol.
            /// </summary>
            OK = 0,
            GroesseFalsch = -1,
            ArtikelFalsch = -2,
            KeinBestand = -3,
            KeinVerkaufZuRuecknahme = -4,
            Reklamation = -5,
            BuchungsgrenzeUeberschritten = -6,
            DatensatzGesperrt = -7,
            FilialeFalsch = -8,
            PersNrVerkaeuferFalsch = -9,
            BuchungsdatumUngueltig = -10,
            ArtikelartFalsch = -11,
            FehlerBeiBuchung = -12,
            ReklamationsgrundFehlt = -13,
            PersNrPerskaufFalsch = -14,
            MengeUngueltig = -15,
            AnFilialeFalsch = -16,
            KeinMandantenpreis = -17,
            WVEingangOhneAusgang = -18,
            NOSArtikel = -19,
            VerschiebeNrVorhanden = -20,
            VerschiebeNrFalsch = -21,
            VerschiebeStatusFalsch = -22,
            VerschiebePositionErledigt = -23,
            VerschiebeArtFalsch = -24,
            KasseFalsch = -25,
            FilialtypFalsch = -26,
            KasseInaktiv = -27,
            FilialeInaktiv = -28,
            /// <summary>
            /// UNDEFINIERT sits apart at -99, and the Buchung codes continue from -100 downward, so
            /// this block stays separate from the validation codes -1 to -28.
            /// </summary>
            UNDEFINIERT = -99,
            BuchungIArtNrFuerArtikelUnbekannt = -100,
            BuchungFalscheGroesseAufKleinsteBuchen = -101,
            BuchungAlternativFiliale1 = -102,
            BuchungAlternativFiliale2 = -103,
            BuchungVerkaufOhneBestand = -104,
            BuchungFehlerReklamation = -105,
            BuchungSammelFiliale = -106,
        };

        /// <summary>
        /// Codes aller möglichen Buchungsdateien.
        /// </summary>
        /// <remarks>Werden u.a. zur Erzeugung des Dateinamens für Protokolldateien verwendet.</remarks>
        public enum BackOfficeProtokollTyp
        {
            /// <summary>
            /// The numeric value becomes the four-digit, zero-padded prefix of every protocol file
            /// name built in schreibeProtokollDatei. ImportMDE files therefore start with 0002_ and
            /// VerbuchungKasseVK files with 0020_, and renumbering a member renames its files.
            /// </summary>
            UNBEKANNT = 0,
            ImportKasseVK = 1,
            ImportMDE = 2,
            ImportVERKTEMP = 3,
            VerbuchungKasseVK = 20,
            VerbuchungKasseWE = 21,
            VerbuchungKasseWV = 22,
            VerbuchungKasseFremdWV = 23,
            /// <summary>
            /// AutoBatchLauf has no text entry in BackOfficeProtokollTypDateiname, so its file name
            /// falls back to the member name, as for UNBEKANNT and the 60 to 64 types.
            /// </summary>
            AutoBatchLauf = 40,
            AutoErledigungWV = 41,
            SQLKonvertierung = 50,
            // the transfer and order-status logs of the branches (XChange), a decade of their own
            ListenubergabeUmlagerung = 60,
            AbholauftragUmlagerung = 61,
            BestaetigungUmlagerung = 62,
            AuftragAktualisierungUmlagerung = 63,
            AuftragStatus = 64,
        };

        /// <summary>
        /// The till import for HIS POS tills (/IMPORTKASSE without Salamander): nothing in the code shows
        /// where these tills leave their data or what the import does with it.
        /// </summary>
        public static void importiereKassendatenHISPOS()
        {
            throw new NotImplementedException("Misc.importiereKassendatenHISPOS");
        }

        /// <summary>
        /// Methode zur Ermittlung eines Dateinamens anhand des übergebenen Protokolltyps.
        /// </summary>
        /// <param name="iTyp">Protokolltyp.</param>
        /// <returns>Zeichenkette mit dem Dateinamen.</returns>
        public static string BackOfficeProtokollTypDateiname(BackOfficeProtokollTyp iTyp)
        {
            // Resolves the name with the fixed language code "049". The protocol writers call this
            // one-argument form, so a file name stays the same whatever language the text inside
            // is written in.
            return BackOfficeProtokollTypDateiname(iTyp, "049");
        }
        /// <summary>
        /// Maps nine protocol types to their own text from DBCode.DBGetText group 117/9. Every
        /// other type falls back to the enum member name. A value outside the enum gets null from
        /// Enum.GetName, and that null then formats as an empty name part.
        /// </summary>
        public static string BackOfficeProtokollTypDateiname(BackOfficeProtokollTyp iTyp, string strLanguage)
        {
            if (iTyp== Misc.BackOfficeProtokollTyp.ImportKasseVK)
                return DBCode.DBGetText(117, 9, 1, "", "", "", strLanguage);
            else if (iTyp == Misc.BackOfficeProtokollTyp.ImportMDE)
                return DBCode.DBGetText(117, 9, 3, "", "", "", strLanguage);
            else if (iTyp == Misc.BackOfficeProtokollTyp.ImportVERKTEMP)
                return DBCode.DBGetText(117, 9, 19, "", "", "", strLanguage);
            else if (iTyp == Misc.BackOfficeProtokollTyp.VerbuchungKasseVK)
                return DBCode.DBGetText(117, 9, 5, "", "", "", strLanguage);
            else if (iTyp == Misc.BackOfficeProtokollTyp.VerbuchungKasseWE)
                return DBCode.DBGetText(117, 9, 7, "", "", "", strLanguage);
            else if (iTyp == Misc.BackOfficeProtokollTyp.VerbuchungKasseWV)
                return DBCode.DBGetText(117, 9, 9, "", "", "", strLanguage);
            else if (iTyp == Misc.BackOfficeProtokollTyp.VerbuchungKasseFremdWV)
                return DBCode.DBGetText(117, 9, 11, "", "", "", strLanguage);
            else if (iTyp == Misc.BackOfficeProtokollTyp.AutoErledigungWV)
                return DBCode.DBGetText(117, 9, 13, "", "", "", strLanguage);
            else if (iTyp == Misc.BackOfficeProtokollTyp.SQLKonvertierung)
                return DBCode.DBGetText(117, 9, 17, "", "", "", strLanguage);
            else
                return Enum.GetName(typeof(Misc.BackOfficeProtokollTyp), iTyp);
        }

        /// <summary>
        /// Methode zur Ermittlung einer Dateibeschreibung anhand des übergebenen Protokolltyps.
        /// </summary>
        /// <param name="iTyp">Protokolltyp.</param>
        /// <returns>Zeichenkette mit der Dateibeschreibung.</returns>
        public static string BackOfficeProtokollTypBeschreibung(BackOfficeProtokollTyp iTyp)
        {
            // Passes an empty language string to DBGetText, while the file name overload passes
            // "049".
            return BackOfficeProtokollTypBeschreibung(iTyp, "");
        }
        /// <summary>
        /// Uses the same nine-way mapping as the file name method, but with the neighbouring text
        /// entries (2, 4, 20, 6, 8, 10, 12, 14, 18 instead of 1, 3, 19, 5, 7, 9, 11, 13, 17), so
        /// the name and description of a type stay paired. Unmapped types again return the member
        /// name.
        /// </summary>
        public static string BackOfficeProtokollTypBeschreibung(BackOfficeProtokollTyp iTyp, string strLanguage)
        {
            if (iTyp == Misc.BackOfficeProtokollTyp.ImportKasseVK)
                return DBCode.DBGetText(117, 9, 2, "", "", "", strLanguage);
            else if (iTyp == Misc.BackOfficeProtokollTyp.ImportMDE)
                return DBCode.DBGetText(117, 9, 4, "", "", "", strLanguage);
            else if (iTyp == Misc.BackOfficeProtokollTyp.ImportVERKTEMP)
                return DBCode.DBGetText(117, 9, 20, "", "", "", strLanguage);
            else if (iTyp == Misc.BackOfficeProtokollTyp.VerbuchungKasseVK)
                return DBCode.DBGetText(117, 9, 6, "", "", "", strLanguage);
            else if (iTyp == Misc.BackOfficeProtokollTyp.VerbuchungKasseWE)
                return DBCode.DBGetText(117, 9, 8, "", "", "", strLanguage);
            else if (iTyp == Misc.BackOfficeProtokollTyp.VerbuchungKasseWV)
                return DBCode.DBGetText(117, 9, 10, "", "", "", strLanguage);
            else if (iTyp == Misc.BackOfficeProtokollTyp.VerbuchungKasseFremdWV)
                return DBCode.DBGetText(117, 9, 12, "", "", "", strLanguage);
            else if (iTyp == Misc.BackOfficeProtokollTyp.AutoErledigungWV)
                return DBCode.DBGetText(117, 9, 14, "", "", "", strLanguage);
            else if (iTyp == Misc.BackOfficeProtokollTyp.SQLKonvertierung)
                return DBCode.DBGetText(117, 9, 18, "", "", "", strLanguage);
            else
                return Enum.GetName(typeof(Misc.BackOfficeProtokollTyp), iTyp);
        }

        /// <summary>
        /// Methode zum Erzeugen einer Protokolldatei im Ablageverzeichnis.
        /// </summary>
        /// <param name="iTyp">Protokolltyp (z.B. KassenImportmodell, VerkaufsDirekt-Buchungen etc.).</param>
        /// <param name="dtDatumZeit">DateTime-Wert für (eindeutige) Zuordnung (zur Zusammenfassung zu Gruppen).</param>
        /// <param name="strFiliale">Betroffene Filiale.</param>
        /// <param name="Fehlermeldung">Text, der in die Datei aufgenommen werden soll (wird in die Sprache des Mandanten der Filiale übersetzt).</param>
        /// <returns>Bool-Wert: true wenn die Datei erfolgreich geschrieben werden konnte, ansonsten false.</returns>
        public static bool schreibeProtokollDatei(BackOfficeProtokollTyp iTyp, DateTime dtDatumZeit, string strFiliale, AI_BackofficeFehlermeldung Fehlermeldung)
        {
            // Client "00" is the fallback when no branch is given or the branch isn't valid. The
            // next overload treats "00" as having no client language and keeps the system
            // language. The branch object is disposed as soon as its client number has been read.
            string strMandant = "00";
            if (strFiliale != String.Empty)
            {
                using (AI_Filiale Filiale = AI_Filiale.getObject(strFiliale))
                {
                    if (Filiale.istGueltig())
                        strMandant = Filiale.getMandant();
                }
            }
            return schreibeProtokollDatei(iTyp, dtDatumZeit, strMandant, strFiliale, Fehlermeldung);
        }
        /// <summary>
        /// Does the same branch-to-client step, but the caller fixes the language, so the client's
        /// own language is never looked up on this path.
        /// </summary>
        public static bool schreibeProtokollDatei(BackOfficeProtokollTyp iTyp, DateTime dtDatumZeit, string strFiliale, AI_BackofficeFehlermeldung Fehlermeldung, string strLanguage)
        {
            string strMandant = "00";
            if (strFiliale != String.Empty)
            {
                using (AI_Filiale Filiale = AI_Filiale.getObject(strFiliale))
                {
                    if (Filiale.istGueltig())
                        strMandant = Filiale.getMandant();
                }
            }
            return schreibeProtokollDatei(iTyp, dtDatumZeit, strMandant, strFiliale, Fehlermeldung, strLanguage);
        }

        /// <summary>
        /// Methode zum Erzeugen einer Protokolldatei im Ablageverzeichnis.
        /// </summary>
        /// <param name="iTyp">Protokolltyp (z.B. KassenImportmodell, VerkaufsDirekt-Buchungen usw.).</param>
        /// <param name="dtDatumZeit">DateTime-Wert für (eindeutige) Zuordnung (zur Zusammenfassung zu Gruppen).</param>
        /// <param name="strMandant">Mandant zu dessen Verzeichnis die Protokolldatei erzeugt werden soll.</param>
        /// <param name="strFiliale">Betroffene Filiale.</param>
        /// <param name="Fehlermeldung">Text, der in die Datei aufgenommen werden soll (wird für den übergebenen Mandanten übersetzt).</param>
        /// <returns>Bool-Wert: true wenn die Datei erfolgreich geschrieben werden konnte, ansonsten false.</returns>
        public static bool schreibeProtokollDatei(BackOfficeProtokollTyp iTyp, DateTime dtDatumZeit, string strMandant, string strFiliale, AI_BackofficeFehlermeldung Fehlermeldung)
        {
            // The default language is the system language formatted as three digits, e.g. 7
            // becomes "007". It stays in force when the client is "00", empty or invalid, or has
            // no usable SPRACHEN row.
            string strLanguage = string.Format("{0:D03}", AI_Einstellungen.SysLanguage);
            if (strMandant != String.Empty && strMandant != "00")
            {
                using (AI_Mandant Mandant = AI_Mandant.getObject(strMandant))
                {
                    if (Mandant.istGueltig())
                    {
                        using (DBDatei SPRACHEN = new DBDatei("SPRACHEN"))
                        {
                            // Scans SPRACHEN linearly for the row whose NUMMER equals the client's
                            // language number. A matching row with an empty LANGUAGE is passed
                            // over and the scan goes on, so a later row with the same NUMMER can
                            // still supply the code.
                            SPRACHEN.HISTop();
                            while (!SPRACHEN.eof())
                            {
                                if (SPRACHEN.GetTrim("NUMMER") == Mandant.getSprache() && SPRACHEN.GetTrim("LANGUAGE") != String.Empty)
                                {
                                    strLanguage = SPRACHEN.GetTrim("LANGUAGE");
                                    break;
                                }
                                SPRACHEN.HISSkip();
                            }
                        }
                    }
                }
            }
            return schreibeProtokollDatei(iTyp, dtDatumZeit, strMandant, strFiliale, Fehlermeldung, strLanguage);
        }
        public static bool schreibeProtokollDatei(BackOfficeProtokollTyp iTyp, DateTime dtDatumZeit, string strMandant, string strFiliale, AI_BackofficeFehlermeldung Fehlermeldung, string strLanguage)
        {
            // The file name is resolved in the fixed default language while the text uses
            // strLanguage, so entries in any language land in the same file for a given type and
            // timestamp.
            string strName = BackOfficeProtokollTypDateiname(iTyp);
            // The message object is turned into text only here, in the language resolved by the
            // caller chain.
            string strText = Fehlermeldung.getText(strLanguage);
            return schreibeProtokollDatei(iTyp, dtDatumZeit, strName, strMandant, strFiliale, strText);
        }

        /// <summary>
        /// Methode zum Erzeugen einer Protokolldatei im Ablageverzeichnis.
        /// </summary>
        /// <param name="iTyp">Protokolltyp (z.B. KassenImportmodell, VerkaufsDirekt-Buchungen usw.).</param>
        /// <param name="dtDatumZeit">DateTime-Wert für (eindeutige) Zuordnung (zur Zusammenfassung zu Gruppen).</param>
        /// <param name="strMandant">Mandant zu dessen Verzeichnis die Protokolldatei erzeugt werden soll.</param>
        /// <param name="strFiliale">Betroffene Filiale</param>
        /// <param name="strText">Text, der in die Datei aufgenommen werden soll.</param>
        /// <returns>Bool-Wert: true wenn die Datei erfolgreich geschrieben werden konnte, ansonsten false.</returns>
        public static bool schreibeProtokollDatei(BackOfficeProtokollTyp iTyp, DateTime dtDatumZeit, string strMandant, string strFiliale, string strText)
        {
            // All protocol files go below the DBF data directory in XChange\Protokolle. That
            // folder must already exist, because the final overload creates only the client and
            // branch subfolders and reports false otherwise.
            string strProtokollPfad = DBCode.GetDBF() + "XChange\\Protokolle\\";
            string strName = BackOfficeProtokollTypDateiname(iTyp);
            return schreibeProtokollDatei(strProtokollPfad, iTyp, dtDatumZeit, strName, strMandant, strFiliale, strText);
        }

        /// <summary>
        /// Methode zum Erzeugen einer Protokolldatei im Ablageverzeichnis.
        /// </summary>
        /// <param name="iTyp">Protokolltyp (z.B. KassenImportmodell, VerkaufsDirekt-Buchungen etc.).</param>
        /// <param name="dtDatumZeit">DateTime-Wert für (eindeutige) Zuordnung (zur Zusammenfassung zu Gruppen).</param>
        /// <param name="strName">Name der zu erzeugenden Datei (bspw. datenImport.txt).</param>
        /// <param name="strMandant">Mandant zu dessen Verzeichnis die Protokolldatei erzeugt werden soll.</param>
        /// <param name="strFiliale">Betroffene Filiale</param>
        /// <param name="strText">Text, der in die Datei aufgenommen werden soll.</param>
        /// <returns>Bool-Wert: true wenn die Datei erfolgreich geschrieben werden konnte, ansonsten false.</returns>
        public static bool schreibeProtokollDatei(BackOfficeProtokollTyp iTyp, DateTime dtDatumZeit, string strName, string strMandant, string strFiliale, string strText)
        {
            // This overload takes an explicit file name, so the type only supplies the numeric
            // prefix.
            string strProtokollPfad = DBCode.GetDBF() + "XChange\\Protokolle\\";
            return schreibeProtokollDatei(strProtokollPfad, iTyp, dtDatumZeit, strName, strMandant, strFiliale, strText);
        }

        /// <summary>
        /// Methode zum Erzeugen einer Protokolldatei im angegebenen Verzeichnis.
        /// </summary>
        /// <param name="strProtokollPfad">Pfad in dem die Protokolldatei erzeugt werden soll (das Verzeichnis muss bereits existieren).</param>
        /// <param name="iTyp">Protokolltyp (z.B. KassenImportmodell, VerkaufsDirekt-Buchungen etc.).</param>
        /// <param name="dtDatumZeit">DateTime-Wert für (eindeutige) Zuordnung (zur Zusammenfassung zu Gruppen).</param>
        /// <param name="strName">Name der zu erzeugenden Datei (bspw. datenImport.txt).</param>
        /// <param name="strMandant">Mandant zu dessen Verzeichnis die Protokolldatei erzeugt werden soll.</param>
        /// <param name="strFiliale">Betroffene Filiale</param>
        /// <param name="strText">Text, der in die Datei aufgenommen werden soll.</param>
        /// <returns>Bool-Wert: true wenn die Datei erfolgreich geschrieben werden konnte, ansonsten false.</returns>
        public static bool schreibeProtokollDatei(string strProtokollPfad, BackOfficeProtokollTyp iTyp, DateTime dtDatumZeit, string strName, string strMandant, string strFiliale, string strText)
        {
            // bErfolg turns false when the base folder is missing, when the client is blank, or
            // when a subfolder still doesn't exist after it was created. Exceptions from Directory
            // or StreamWriter are not caught and reach the caller.
            bool bErfolg = true;

            // Adds the trailing backslash so the client folder name can be appended directly.
            if (!strProtokollPfad.EndsWith("\\"))
                strProtokollPfad += "\\";
            if (Directory.Exists(strProtokollPfad))
            {
                // A blank client means nothing is written at all, even if a branch is given, and
                // the call reports failure.
                if (strMandant.Trim() != string.Empty)
                {
                    //Datei in Verzeichnis des Mandanten erzeugen
                    strProtokollPfad = strProtokollPfad + strMandant + "\\";
                    if (!Directory.Exists(strProtokollPfad))
                        Directory.CreateDirectory(strProtokollPfad);
                    if (Directory.Exists(strProtokollPfad))
                    {
                        // The file name is the type as four digits, the timestamp as
                        // yyyyMMdd_HHmmss and the resolved name; type 21 with name X gives
                        // 0021_<timestamp>_X.txt. Callers pass one timestamp per run, so all
                        // entries of a run and type collect in one file.
                        string strDateiname = string.Format("{0:D04}_{1}_{2}.txt", (int)iTyp, dtDatumZeit.ToString("yyyyMMdd_HHmmss"), strName);
                        // The file is opened in append mode, so repeated calls with the same type,
                        // timestamp and name add lines instead of replacing the file.
                        StreamWriter swWriter = new StreamWriter(strProtokollPfad + strDateiname, true);
                        swWriter.WriteLine(strText);
                        swWriter.Flush();
                        swWriter.Close();
                        swWriter.Dispose();
                        if (strFiliale.Trim() != string.Empty)
                        {
                            //Datei in Verzeichnis der Filiale erzeugen
                            strProtokollPfad = strProtokollPfad + strFiliale + "\\";
                            if (!Directory.Exists(strProtokollPfad))
                                Directory.CreateDirectory(strProtokollPfad);
                            if (Directory.Exists(strProtokollPfad))
                            {
                                StreamWriter swWriterFiliale = new StreamWriter(strProtokollPfad + strDateiname, true);
                                swWriterFiliale.WriteLine(strText);
                                swWriterFiliale.Flush();
                                swWriterFiliale.Close();
                                swWriterFiliale.Dispose();
                            }
                            else
                                bErfolg = false;
                        }
                    }
                    else
                        bErfolg = false;
                }
                else
                    bErfolg = false;
            }
            else
                bErfolg = false;

            return bErfolg;
        }

        /// <summary>
        /// Methode zum Importieren der Journaldateien der Kassen der Filialen.
        /// </summary>
        public static void importiereJournaldateienSalamander(bool bAutoModus, string strPfadImportKasse, string strPfadImportKasseOK, string strPfadImportKasseFehler, System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            string strProtokoll = "";

            // One timestamp serves the whole run. It names the protocol files and the OK and error
            // subfolders, so every file handled in a run ends up together.
            DateTime dtDateTimeNow = DateTime.Now;
            // Both lookups are built once per run from the branch and client lists. A branch or
            // client without an entry gets no client-specific protocol copy.
            Dictionary<string, string> dictFilialeMandant = erzeugeFilialeMandantDictionary();
            Dictionary<string, string> dictMandantLanguage = erzeugeMandantLanguageDictionary();

            //Prüfung, ob die Datendateien nicht in der Zwischenzeit anderweitig gesperrt wurden
            string sLockFileSCHUH = DBCode.GetSCHUH() + "HISBackOfficeTool_ImportKasse.lock";
            // The lock file is created once and left on disk. Only the exclusive open below acts
            // as the lock, so a run that ends releases it when its stream closes or its process
            // exits.
            if (!System.IO.File.Exists(sLockFileSCHUH))
                System.IO.File.Create(sLockFileSCHUH).Close();
            FileStream fs;
            try
            {
                // FileShare.None makes a second open fail while another import holds the stream,
                // in this process or another. That failure lands in the catch, which shows a
                // message only in interactive mode and then throws ArgumentException with the same
                // text.
                fs = System.IO.File.Open(sLockFileSCHUH, FileMode.Open, FileAccess.ReadWrite, FileShare.None);
            }
            catch
            {
                if (!bAutoModus)
                {
                    MessageBox.Show(DBCode.DBGetText(117, 2, 69), DBCode.DBGetText(117, 2, 68), MessageBoxButtons.OK);
                }
                throw new ArgumentException(DBCode.DBGetText(117, 2, 69));
            }

            try
            {
            // All three folders must be given and must exist. Otherwise the else branch reports
            // the problem, releases the lock and throws.
            if (strPfadImportKasse != string.Empty && System.IO.Directory.Exists(strPfadImportKasse) &&
                strPfadImportKasseOK != string.Empty && System.IO.Directory.Exists(strPfadImportKasseOK) &&
                strPfadImportKasseFehler != string.Empty && System.IO.Directory.Exists(strPfadImportKasseFehler))
            {
                Dictionary<int, AI_Logware.LogwareBon> dictLogware;
                Dictionary<int, List<AI_BackofficeFehlermeldung>> implizitVerkaeufeJournal;
                string strFiliale;
                string strMandant;

                // sys_Landessprache is the language of the current file's branch client and is
                // reset for each file. strMandantenSprache is the main client's language and
                // defaults to "049" when the main client has no SPRACHEN match.
                string sys_Landessprache = "";
                string strMandantenSprache = "049";
                string strHauptMandant = MiroRo.Basisdaten.AI_Mandant.getHauptMandant();
                if (dictMandantLanguage.ContainsKey(strHauptMandant))
                    strMandantenSprache = dictMandantLanguage[strHauptMandant];
                
                int iPos, iGes;
                // Only files directly in the import folder are taken, in whatever order GetFiles
                // returns them.
                string[] strDateien = System.IO.Directory.GetFiles(strPfadImportKasse, "*", System.IO.SearchOption.TopDirectoryOnly);
                // An empty import folder counts as an error: the else branch shows a message in
                // interactive mode, releases the lock and throws.
                if (strDateien.Length > 0)
                {
                    iPos = 0;
                    iGes = strDateien.Length;

                    string strDateiname;
                    foreach (string strDatei in strDateien)
                    {
                        strProtokoll = "";
                        strDateiname = Path.GetFileName(strDatei);
                        strFiliale = "";
                        strMandant = "";
                        sys_Landessprache = "";

                        // iPos is raised before the cancel check so the percentage includes the
                        // current file; the 3rd of 8 files reports 3*100/8 = 37.
                        iPos++;

                        //Prüfung ob Abbruch
                        if (worker.CancellationPending == true)
                        {
                            // On cancel the loop stops before touching the current file. Files not
                            // yet reached stay in the import folder, and the completion message
                            // still appears in interactive mode.
                            e.Cancel = true;
                            break;
                        }
                        else
                            worker.ReportProgress(iPos * 100 / iGes, strDateiname);
                        //Prüfung ob Abbruch

                        dictLogware = new Dictionary<int, AI_Logware.LogwareBon>();
                        // Fresh collections are created for each file, because PruefeJournaldatei
                        // fills them by reference and results must not carry over from one file to
                        // the next.
                        implizitVerkaeufeJournal = new Dictionary<int, List<AI_BackofficeFehlermeldung>>();

                        // Parses and checks one journal file. It fills the receipts, the error
                        // lists keyed by an integer that the protocol prints through text
                        // 117/2/27, and the branch number found in the file.
                        AI_Logware.PruefeJournaldatei(strDatei, ref dictLogware, ref implizitVerkaeufeJournal, ref strFiliale);
                        // Only a file without any reported error is stored. A single error
                        // anywhere keeps the whole file out and sends it to the error folder.
                        if (implizitVerkaeufeJournal.Count() == 0)
                        {
                            // The target folder was fixed by the check above. Entries that saving
                            // may add to the error lists don't change where the file goes.
                            AI_Logware.BelegeSpeichern(ref dictLogware, ref implizitVerkaeufeJournal);
                            // The subfolder is named after the run timestamp. File.Move throws if
                            // a file with the same name is already there.
                            if (!Directory.Exists(strPfadImportKasseOK + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss")))
                                Directory.CreateDirectory(strPfadImportKasseOK + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss"));
                            File.Move(strDatei, strPfadImportKasseOK + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss") + "\\" + strDateiname);
                        }
                        else
                        {
                            // Without a known branch the client stays empty, so the error is
                            // logged only under client "00".
                            if (strFiliale != string.Empty && dictFilialeMandant.ContainsKey(strFiliale))
                            {
                                strMandant = dictFilialeMandant[strFiliale];
                                if (dictMandantLanguage.ContainsKey(strMandant))
                                    sys_Landessprache = dictMandantLanguage[strMandant];
                            }
                            string strDetails = "";
                            // Writes one header line per error key in the main client's language,
                            // followed by that key's messages indented by five spaces.
                            foreach (var item in implizitVerkaeufeJournal)
                            {
                                strDetails += string.Format("{0}\r\n", DBCode.DBGetText(117, 2, 27, item.Key, "", "", strMandantenSprache));
                                foreach (var fehlermeldung in item.Value)
                                    strDetails += string.Format("     {0}\r\n", fehlermeldung.getText(strMandantenSprache));
                            }
                            strProtokoll += strDatei + "\r\n" + strDetails + "\r\n\r\n";
                            // Written to the "00" client folder only, because the branch argument
                            // is empty.
                            BackOffice.Misc.schreibeProtokollDatei(BackOffice.Misc.BackOfficeProtokollTyp.ImportKasseVK, dtDateTimeNow, "00", string.Empty, strProtokoll);
                            // When the branch client uses another language, a second block in that
                            // language is appended to the same text, so the client's file holds
                            // both versions. The header line of this block is fetched from
                            // DBGetText without a language argument.
                            if (sys_Landessprache != String.Empty && sys_Landessprache != strMandantenSprache)
                            {
                                strDetails = "";
                                foreach (var item in implizitVerkaeufeJournal)
                                {
                                    strDetails += string.Format("{0}\r\n", DBCode.DBGetText(117, 2, 27, item.Key));
                                    foreach (var fehlermeldung in item.Value)
                                        strDetails += string.Format("     {0}\r\n", fehlermeldung.getText(sys_Landessprache));
                                }
                                strProtokoll += strDatei + "\r\n" + strDetails + "\r\n\r\n";
                            }
                            // The client copy also lands in the branch subfolder, because the
                            // branch number is passed along.
                            if (strMandant != string.Empty)
                            {
                                BackOffice.Misc.schreibeProtokollDatei(BackOffice.Misc.BackOfficeProtokollTyp.ImportKasseVK, dtDateTimeNow, strMandant, strFiliale, strProtokoll);
                            }
                            // Failed files go to the error folder under the same run timestamp as
                            // the protocol files.
                            if (!Directory.Exists(strPfadImportKasseFehler + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss")))
                                Directory.CreateDirectory(strPfadImportKasseFehler + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss"));
                            File.Move(strDatei, strPfadImportKasseFehler + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss") + "\\" + strDateiname);
                        }
                    }

                    if (!bAutoModus)
                    {
                        MessageBox.Show(DBCode.DBGetText(117, 6, 12), DBCode.DBGetText(117, 6, 13), MessageBoxButtons.OK);
                    }
                }
                else
                {
                    if (!bAutoModus)
                    {
                        MessageBox.Show(DBCode.DBGetText(117, 2, 67), DBCode.DBGetText(117, 2, 68), MessageBoxButtons.OK);
                    }
                    // The lock stream is closed before the throw. The finally below disposes it
                    // again, which a FileStream allows.
                    fs.Close();
                    fs.Dispose();
                    throw new ArgumentException(DBCode.DBGetText(117, 2, 67));
                }
            }
            else
            {
                if (!bAutoModus)
                {
                    MessageBox.Show(DBCode.DBGetText(117, 2, 57), DBCode.DBGetText(117, 2, 68), MessageBoxButtons.OK);
                }
                fs.Close();
                fs.Dispose();
                throw new ArgumentException(DBCode.DBGetText(117, 2, 57));
            }
            fs.Close();
            fs.Dispose();
            }
            finally
            {
                // The finally releases the lock on every exit path, including exceptions from the
                // file checks, the storing and the moves.
                fs.Dispose();
            }
        }

        /// <summary>
        /// Methode zum Importieren der Datendateien der MDE-Geräte einer Kasse.
        /// </summary>
        public static void importiereMDESalamander(bool bAutoModus, string strKasse, string strPfadImportMDE, string strPfadImportMDEOK, string strPfadImportMDEFehler, System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            string strProtokoll = "";

            DateTime dtDateTimeNow = DateTime.Now;
            Dictionary<string, string> dictFilialeMandant = erzeugeFilialeMandantDictionary();
            Dictionary<string, string> dictMandantLanguage = erzeugeMandantLanguageDictionary();

            //Prüfung, ob die Datendateien nicht in der Zwischenzeit anderweitig gesperrt wurden
            string sLockFileSCHUH = DBCode.GetSCHUH() + "HISBackOfficeTool_ImportMDE_" + strKasse + ".lock";
            // The lock file name includes the till number, so imports for different tills can run
            // side by side while two runs for the same till exclude each other.
            if (!System.IO.File.Exists(sLockFileSCHUH))
                System.IO.File.Create(sLockFileSCHUH).Close();
            FileStream fs;
            try
            {
                fs = System.IO.File.Open(sLockFileSCHUH, FileMode.Open, FileAccess.ReadWrite, FileShare.None);
            }
            catch
            {
                if (!bAutoModus)
                {
                    MessageBox.Show(DBCode.DBGetText(117, 2, 69), DBCode.DBGetText(117, 2, 68), MessageBoxButtons.OK);
                }
                throw new ArgumentException(DBCode.DBGetText(117, 2, 69));
            }

            try
            {
            // As in the journal import, all three folders must be given and must exist; otherwise
            // the lock is released and an ArgumentException is thrown.
            if (strPfadImportMDE != string.Empty && System.IO.Directory.Exists(strPfadImportMDE) &&
                strPfadImportMDEOK != string.Empty && System.IO.Directory.Exists(strPfadImportMDEOK) &&
                strPfadImportMDEFehler != string.Empty && System.IO.Directory.Exists(strPfadImportMDEFehler))
            {
                List<AI_MDE_Salamander.MDE_Salamander> listWEWVBuchungen;
                Dictionary<int, List<AI_BackofficeFehlermeldung>> implizitVerkaeufeMDE;
                string strFiliale;
                string strMandant;

                string sys_Landessprache = "";
                string strMandantenSprache = "049";
                string strHauptMandant = MiroRo.Basisdaten.AI_Mandant.getHauptMandant();
                if (dictMandantLanguage.ContainsKey(strHauptMandant))
                    strMandantenSprache = dictMandantLanguage[strHauptMandant];

                int iPos, iGes;
                string[] strDateien = System.IO.Directory.GetFiles(strPfadImportMDE, "*", System.IO.SearchOption.TopDirectoryOnly);
                if (strDateien.Length > 0)
                {
                    iPos = 0;
                    iGes = strDateien.Length;

                    // The till number is used directly as the branch key for the client lookup, so
                    // client and language are resolved once for all files of this till.
                    strFiliale = strKasse;
                    strMandant = string.Empty;
                    sys_Landessprache = string.Empty;
                    if (strFiliale != string.Empty && dictFilialeMandant.ContainsKey(strFiliale))
                    {
                        strMandant = dictFilialeMandant[strFiliale];
                        if (dictMandantLanguage.ContainsKey(strMandant))
                            sys_Landessprache = dictMandantLanguage[strMandant];
                    }

                    string strDateiname;
                    foreach (string strDatei in strDateien)
                    {
                        strProtokoll = "";
                        strDateiname = Path.GetFileName(strDatei);
                    
                        // Progress counts every file, including the inventory files that are
                        // skipped next.
                        iPos++;

                        //Prüfung ob Abbruch
                        if (worker.CancellationPending == true)
                        {
                            e.Cancel = true;
                            break;
                        }
                        else
                            worker.ReportProgress(iPos * 100 / iGes, strDateiname);
                        //Prüfung ob Abbruch

                        //Inventurdateien überspringen
                        if (strDateiname.ToUpper().StartsWith("INV"))
                            continue;

                        // Files whose name starts with INV, in any letter case, were skipped above
                        // and stay in the import folder untouched.
                        listWEWVBuchungen = new List<AI_MDE_Salamander.MDE_Salamander>();
                        implizitVerkaeufeMDE = new Dictionary<int, List<AI_BackofficeFehlermeldung>>();

                        // Reads the file into booking records and error lists. The booking list is
                        // saved only when no error was found.
                        AI_MDE_Salamander.PruefeMDEDatei(strDatei, ref listWEWVBuchungen, ref implizitVerkaeufeMDE);
                        if (implizitVerkaeufeMDE.Count() == 0)
                        {
                            // Saving receives the till number. When it reports failure, the file
                            // is moved neither to OK nor to the error folder, so the next run
                            // picks it up again.
                            if (AI_MDE_Salamander.speicherWEWVBuchungen(ref listWEWVBuchungen, ref implizitVerkaeufeMDE, strKasse))
                            {
                                if (!Directory.Exists(strPfadImportMDEOK + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss")))
                                    Directory.CreateDirectory(strPfadImportMDEOK + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss"));
                                File.Move(strDatei, strPfadImportMDEOK + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss") + "\\" + strDateiname);
                            }
                            else
                            {
                                string strDetails = "";
                                // Save failures are logged with a single fixed text instead of
                                // per-record details.
                                strDetails += string.Format("{0}\r\n", DBCode.DBGetText(117, 2, 116, "", "", "", strMandantenSprache));
                                strProtokoll += strDatei + "\r\n" + strDetails + "\r\n\r\n";
                                BackOffice.Misc.schreibeProtokollDatei(BackOffice.Misc.BackOfficeProtokollTyp.ImportMDE, dtDateTimeNow, "00", string.Empty, strProtokoll);
                                // As in the journal import, the client-language block is appended
                                // after the main-language block before the client copy is written.
                                if (sys_Landessprache != String.Empty && sys_Landessprache != strMandantenSprache)
                                {
                                    strDetails = "";
                                    strDetails += string.Format("{0}\r\n", DBCode.DBGetText(117, 2, 116));
                                    strProtokoll += strDatei + "\r\n" + strDetails + "\r\n\r\n";
                                }
                                if (strMandant != string.Empty)
                                {
                                    BackOffice.Misc.schreibeProtokollDatei(BackOffice.Misc.BackOfficeProtokollTyp.ImportMDE, dtDateTimeNow, strMandant, strFiliale, strProtokoll);
                                }
                            }
                        }
                        else
                        {
                            // Check errors use the same layout as the journal import. The text
                            // goes to "00" and, for a known client, to the client and branch
                            // folders, and then the file moves to the error folder.
                            string strDetails = "";
                            foreach (var item in implizitVerkaeufeMDE)
                            {
                                strDetails += string.Format("{0}\r\n", DBCode.DBGetText(117, 2, 27, item.Key, "", "", strMandantenSprache));
                                foreach (var fehlermeldung in item.Value)
                                    strDetails += string.Format("     {0}\r\n", fehlermeldung.getText(strMandantenSprache));
                            }
                            strProtokoll += strDatei + "\r\n" + strDetails + "\r\n\r\n";
                            BackOffice.Misc.schreibeProtokollDatei(BackOffice.Misc.BackOfficeProtokollTyp.ImportMDE, dtDateTimeNow, "00", string.Empty, strProtokoll);
                            if (sys_Landessprache != String.Empty && sys_Landessprache != strMandantenSprache)
                            {
                                strDetails = "";
                                foreach (var item in implizitVerkaeufeMDE)
                                {
                                    strDetails += string.Format("{0}\r\n", DBCode.DBGetText(117, 2, 27, item.Key));
                                    foreach (var fehlermeldung in item.Value)
                                        strDetails += string.Format("     {0}\r\n", fehlermeldung.getText(sys_Landessprache));
                                }
                                strProtokoll += strDatei + "\r\n" + strDetails + "\r\n\r\n";
                            }
                            if (strMandant != string.Empty)
                            {
                                BackOffice.Misc.schreibeProtokollDatei(BackOffice.Misc.BackOfficeProtokollTyp.ImportMDE, dtDateTimeNow, strMandant, strFiliale, strProtokoll);
                            }
                            if (!Directory.Exists(strPfadImportMDEFehler + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss")))
                                Directory.CreateDirectory(strPfadImportMDEFehler + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss"));
                            // The error subfolder shares the run timestamp with the OK subfolder
                            // and the protocol files.
                            File.Move(strDatei, strPfadImportMDEFehler + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss") + "\\" + strDateiname);
                        }
                    }
                }
                else
                {
                    if (!bAutoModus)
                    {
                        MessageBox.Show(DBCode.DBGetText(117, 2, 67), DBCode.DBGetText(117, 2, 68), MessageBoxButtons.OK);
                    }
                    fs.Close();
                    fs.Dispose();
                    throw new ArgumentException(DBCode.DBGetText(117, 2, 67));
                }
            }
            else
            {
                if (!bAutoModus)
                {
                    MessageBox.Show(DBCode.DBGetText(117, 2, 57), DBCode.DBGetText(117, 2, 68), MessageBoxButtons.OK);
                }
                fs.Close();
                fs.Dispose();
                throw new ArgumentException(DBCode.DBGetText(117, 2, 57));
            }
            fs.Close();
            fs.Dispose();
            }
            finally
            {
                fs.Dispose();
            }
        }

        /// <summary>
        /// Prüft ob eine MDE-Kontrollnummer bereits in der Datei auftritt und liefert true, wenn die angegebene Kontrollnummer bereits in der Datei MDEKONTR vorhanden ist.
        /// </summary>
        /// <param name="strFiliale">Zu prüfende Filiale</param>
        /// <param name="strKontrollNr">Zu prüfende Kontrollnummer.</param>
        /// <returns>Bool-Wert: true, wenn für die angegebene Filiale die angegebene Kontrollnummer bereits in der Datei existiert, ansonsten false.</returns>
        public static bool SucheMDEKontrollNr(string strFiliale, string strKontrollNr)
        {
            // The branch conversion on the next lines throws for a non-numeric branch before any
            // file is opened.
            bool bGefunden = false;

            // Konvertierungstest der Filialnummer 
            int iFiliale = Convert.ToInt32(strFiliale);

            //MDE
            DBDatei MDEKONTR = new DBDatei("MDEKONTR");
            // Three files are checked in turn and the search stops at the first hit: MDEKONTR,
            // then WEIMPKAS, then WVIMPKAS. Each is sought with the branch followed by the control
            // number.
            if (MDEKONTR.isValid())
            {
                MDEKONTR.select("MDEKONTR");
                // A seek success alone isn't taken as a hit. The stored number must also equal
                // strKontrollNr after trimming, so only an exact stored number counts.
                bGefunden = (MDEKONTR.HISSeek(strFiliale + strKontrollNr) == DBCode.__r4success && MDEKONTR.GetTrim("KONTROLLNR") == strKontrollNr);
                // A file that can't be opened is treated as not containing the number, and the
                // next file is tried.
                if (MDEKONTR.isValid())
                    MDEKONTR.close();
                MDEKONTR.Dispose();
            }

            //WE-Verbuchung alt
            if (!bGefunden)
            {
                DBDatei WEIMPKAS = new DBDatei("WEIMPKAS");
                if (WEIMPKAS.isValid())
                {
                    WEIMPKAS.select("WEIMPKAS");
                    // In the two posting files the control number is stored in NUMMER rather than
                    // KONTROLLNR.
                    bGefunden = (WEIMPKAS.HISSeek(strFiliale + strKontrollNr) == DBCode.__r4success && WEIMPKAS.GetTrim("NUMMER") == strKontrollNr);
                    if (WEIMPKAS.isValid())
                        WEIMPKAS.close();
                    WEIMPKAS.Dispose();
                }
            }

            //WE-Verbuchung neu
            if (!bGefunden)
            {
                DBDatei WVIMPKAS = new DBDatei("WVIMPKAS");
                if (WVIMPKAS.isValid())
                {
                    WVIMPKAS.select("WVIMPKAS");
                    bGefunden = (WVIMPKAS.HISSeek(strFiliale + strKontrollNr) == DBCode.__r4success && WVIMPKAS.GetTrim("NUMMER") == strKontrollNr);
                    if (WVIMPKAS.isValid())
                        WVIMPKAS.close();
                    WVIMPKAS.Dispose();
                }
            }

            return bGefunden;
        }

        /// <summary>
        /// Methode zum Durchbuchen der erfassten Verkaufs-/Rücknahmebuchungen.
        /// </summary>
        /// <param name="listIDs">Liste mit den zu buchenden IDs.</param>
        /// <param name="bAutoModus">Gibt an ob das Buchen automatisch (ohne GUI) im Hintergrund erfolgen soll (true) oder ob Meldungen angezeigt werden sollen (false).</param>
        /// <remarks>Auch für kassenunabhängige Buchen von Verkauf & Rücknahme</remarks>
        public static void bucheVERKFEHL(bool bAutoModus, List<string> listIDs, string strIniDatei, System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            //Einstellungen einlesen
            MiroRo.BackOffice.AI_BackOfficeSettings BackOfficeSettings = new AI_BackOfficeSettings(strIniDatei);
            // Reads the INI so the posting flags come from the back-office settings. The limit
            // flag is on when VK_FehlerBuchen is above zero, and the booking count is always
            // raised.
            BackOfficeSettings.leseINI();
            bucheVERKFEHL(bAutoModus, listIDs, strIniDatei,
                BackOfficeSettings.VK_FehlerhafteVerkaeufeBuchen,
                BackOfficeSettings.VK_FehlerhafteRuecknahmenBuchen,
                BackOfficeSettings.VK_FehlerhafteReklamationenBuchen,
                BackOfficeSettings.VK_MonatsabschlussBeachten,
                BackOfficeSettings.VK_FehlerBuchen > 0 ? true : false,
                true,
                worker, e);
        }
        public static void bucheVERKFEHL(bool bAutoModus, List<string> listIDs, string strIniDatei, bool bFehlerhafteVerkaeufeBuchen, bool bFehlerhafteRuecknahmenBuchen, bool bFehlerhafteReklamationenBuchen, bool bMonatsabschlussBeachten, bool bBuchungsgrenzeBeachten, bool bBuchungsanzahlHochsetzen, System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            // Returns silently when VERKFEHL can't be opened; nothing is posted and no protocol is
            // written.
            DBDatei VERKFEHL = new DBDatei("VERKFEHL");
            if (!VERKFEHL.isValid())
                return;
            // The AI_KasseVerkauf settings are loaded statically from the same INI before the
            // instance is created.
            AI_KasseVerkauf.loadSettings(strIniDatei, true);
            AI_KasseVerkauf Verkauf = new AI_KasseVerkauf();
            Dictionary<string, string> dictFilialeMandant = erzeugeFilialeMandantDictionary();
            Dictionary<string, string> dictMandantLanguage = erzeugeMandantLanguageDictionary();

            string strFiliale, strMandant, strProtokoll;

            string strMandantenSprache = "049";
            string strHauptMandant = MiroRo.Basisdaten.AI_Mandant.getHauptMandant();
            if (dictMandantLanguage.ContainsKey(strHauptMandant))
                strMandantenSprache = dictMandantLanguage[strHauptMandant];
            string sys_Landessprache = "";
            DateTime dtDateTimeNow = DateTime.Now;


            int iPos, iGes;
            strProtokoll = "";
            // Progress text template, filled for each record with day.month.year, branch and time.
            string strMeldung = DBCode.DBGetText(117, 6, 4);
            // One sale object and one exchange object are created once and passed by ref into
            // every buchen call. They are reused across all records and disposed at the end.
            AI_Verkauf buchungVK;
            AI_Umtausch buchungUT;
            buchungVK = new AI_Verkauf();
            buchungUT = new AI_Umtausch();

            // There are two modes. Without an ID list the whole file is walked in VERKFEHL order.
            // With a list, the ID index is used and each ID is sought in list order.
            if (listIDs == null)
            {
                VERKFEHL.select("VERKFEHL");
                VERKFEHL.HISTop();
                iGes = VERKFEHL.recCount();
            }
            else
            {
                VERKFEHL.select("VERKFEID");
                VERKFEHL.HISTop();
                iGes = listIDs.Count();
            }
            iPos = 0;
            // The condition picks the end test for the mode: end of file without a list, end of
            // list with one.
            while (listIDs == null && !VERKFEHL.eof() ||
                listIDs != null && iPos < iGes)
            {
                if (listIDs != null)
                {
                    string strSuchID;
                    bool bSatzGefunden = false;
                    // Skips IDs that aren't found until one is. For the list A, B, C with B
                    // missing: A is found at position 0; the next round fails on B, moves to C at
                    // 2 and finds it; iPos ends at 3.
                    while (iPos < iGes && !bSatzGefunden)
                    {
                        strSuchID = listIDs[iPos];
                        if (VERKFEHL.HISSeek(strSuchID) == DBCode.__r4success)
                            bSatzGefunden = true;
                        else
                            iPos++;
                    }
                    // If all remaining IDs are missing, the whole loop ends.
                    if (!bSatzGefunden)
                        break;
                }
                // iPos now counts the record being processed, both for the percentage and as the
                // next list position.
                iPos++;

                //Prüfung ob Abbruch
                if (worker.CancellationPending == true)
                {
                    // Unlike the WE and WV posting loops, this method uses worker without a null
                    // check, so a worker must be supplied.
                    e.Cancel = true;
                    break;
                }
                else
                    worker.ReportProgress(iPos * 100 / iGes, string.Format(strMeldung, string.Format("{0}.{1}.{2}", VERKFEHL.GetStr("TAG"), VERKFEHL.GetStr("MONAT"), VERKFEHL.GetStr("JAHR")), VERKFEHL.GetStr("FILIALE"), VERKFEHL.GetStr("ZEIT")));
                //Prüfung ob Abbruch

                if (!VERKFEHL.GetBool("GEBUCHT"))
                {
                    // Records already posted are passed over, but they still count in the
                    // progress.
                    string strID = VERKFEHL.GetStr("ID");
                    // The record is loaded by ID into the reused AI_KasseVerkauf object before
                    // posting.
                    Verkauf.load(strID);
                    List <Misc.BackOfficeFehlerCode> lstImplizit = new List<Misc.BackOfficeFehlerCode>();
                    // buchen returns one code and may add further codes to lstImplizit. Either a
                    // non-OK code or a non-empty list puts the record into the protocol.
                    Misc.BackOfficeFehlerCode code = Verkauf.buchen(ref buchungVK, ref buchungUT, bFehlerhafteVerkaeufeBuchen, bFehlerhafteRuecknahmenBuchen, bFehlerhafteReklamationenBuchen, bMonatsabschlussBeachten, bBuchungsgrenzeBeachten, ref lstImplizit, bBuchungsanzahlHochsetzen);
                    if (code != Misc.BackOfficeFehlerCode.OK || lstImplizit.Count>0)
                    {
                        // The branch is read from the VERKFEHL record to find the client and
                        // language for the client copy.
                        strFiliale = VERKFEHL.GetTrim("FILIALE");

                        strMandant = "";
                        sys_Landessprache = "";
                        if (strFiliale != string.Empty && dictFilialeMandant.ContainsKey(strFiliale))
                        {
                            strMandant = dictFilialeMandant[strFiliale];
                            if (dictMandantLanguage.ContainsKey(strMandant))
                                sys_Landessprache = dictMandantLanguage[strMandant];
                        }

                        strProtokoll = "";
                        // The record description comes first, then each code as an indented line,
                        // all in the main client's language, then a blank line.
                        strProtokoll += Verkauf.VerkaufInfos(strMandantenSprache) + "\r\n";
                        if (code != Misc.BackOfficeFehlerCode.OK)
                            strProtokoll += "   " + Verkauf.FehlerCodeToString(code, strMandantenSprache) + "\r\n";
                        if (lstImplizit.Count > 0)
                        {
                            foreach (Misc.BackOfficeFehlerCode codeImpl in lstImplizit)
                                strProtokoll += "   " + Verkauf.FehlerCodeToString(codeImpl, strMandantenSprache) + "\r\n";
                        }
                        strProtokoll += "\r\n";
                        // The main-language copy goes to the "00" client folder.
                        schreibeProtokollDatei(BackOffice.Misc.BackOfficeProtokollTyp.VerbuchungKasseVK, dtDateTimeNow, "00", string.Empty, strProtokoll);
                        // For a client with another language the text is rebuilt rather than
                        // appended, so the client's copy holds only its own language. The import
                        // methods append instead.
                        if (sys_Landessprache != String.Empty && sys_Landessprache != strMandantenSprache)
                        {
                            strProtokoll = "";
                            strProtokoll += Verkauf.VerkaufInfos(sys_Landessprache) + "\r\n";
                            if (code != Misc.BackOfficeFehlerCode.OK)
                                strProtokoll += "   " + Verkauf.FehlerCodeToString(code, sys_Landessprache) + "\r\n";
                            if (lstImplizit.Count > 0)
                            {
                                foreach (Misc.BackOfficeFehlerCode codeImpl in lstImplizit)
                                    strProtokoll += "   " + Verkauf.FehlerCodeToString(codeImpl, sys_Landessprache) + "\r\n";
                            }
                            strProtokoll += "\r\n";
                        }
                        // Written to the client folder and its branch subfolder. Without a known
                        // client, only the "00" copy exists.
                        if (strMandant != string.Empty)
                        {
                            schreibeProtokollDatei(BackOffice.Misc.BackOfficeProtokollTyp.VerbuchungKasseVK, dtDateTimeNow, strMandant, strFiliale, strProtokoll);
                        }
                    }
                }

                // Only the list-less mode moves the cursor here; in list mode the next seek
                // positions it.
                if (listIDs == null)
                    VERKFEHL.HISSkip();
            }

            VERKFEHL.close();
            VERKFEHL.Dispose();
            Verkauf.Dispose();
            buchungVK.Dispose();
            buchungUT.Dispose();
        }

        /// <summary>
        /// Methode zum Suchen eines Satzes (ID) zu einem gegeben Verkauf in der Datei VERKAUF.
        /// </summary>
        /// <param name="strIArtNr">Die zu suchende Artikel-Nr.</param>
        /// <param name="strKasse">Die zu suchende Kassennr. (falls "", so wird ein leerer String zurückgegeben).</param>
        /// <param name="iBelegNr">Die zu suchende Belegnr.</param>
        /// <param name="iBelegPos">Die zu suchende Belegpos. (falls 0, so wird ein leerer String zurückgegeben).</param>
        /// <returns>Die ID des gefundenen Satzes (oder ein leerer String wenn kein Satz gefunden wurde).</returns>
        public static string SucheVerkauf(string strIArtNr, DateTime dtDatum, string strKasse, Int32 iBelegNr, Int32 iBelegPos)
        {
            // Opens its own VERKAUF handle, swallows any exception from the search and always
            // closes the handle, so any failure yields an empty ID.
            string strID = string.Empty;
            DBDatei VERKAUF = new DBDatei("VERKAUF");
            try
            {
                strID = SucheVerkauf(ref VERKAUF, strIArtNr, dtDatum, strKasse, iBelegNr, iBelegPos);
            }
            catch
            {
            }
            finally
            {
                if (VERKAUF != null)
                {
                    if (VERKAUF.isValid())
                        VERKAUF.close();
                    VERKAUF.Dispose();
                }
            }
            return strID;
        }

        /// <summary>
        /// Methode zum Suchen eines Satzes (ID) zu einem gegeben Verkauf in der Datei VERKAUF.
        /// </summary>
        /// <param name="VERKAUF">Referenz auf das geöffnete DBDatei-Objekt zur Datei VERKAUF.</param>
        /// <param name="strIArtNr">Die zu suchende Artikel-Nr.</param>
        /// <param name="strKasse">Die zu suchende Kassennr. (falls "", so wird ein leerer String zurückgegeben).</param>
        /// <param name="iBelegNr">Die zu suchende Belegnr.</param>
        /// <param name="iBelegPos">Die zu suchende Belegpos. (falls 0, so wird ein leerer String zurückgegeben).</param>
        /// <returns>Die ID des gefundenen Satzes (oder ein leerer String wenn kein Satz gefunden wurde).</returns>
        public static string SucheVerkauf(ref DBDatei VERKAUF, string strIArtNr, DateTime dtDatum, string strKasse, Int32 iBelegNr, Int32 iBelegPos)
        {
            // The ref overload works on a handle the caller already opened, so repeated searches
            // can share one open file. It switches the selected index to VERKIDAT.
            if (!VERKAUF.isValid())
                return string.Empty;
            VERKAUF.select("VERKIDAT");
            string strID = string.Empty;
            // The seek key is the article number followed by the date as yyyyMMdd. The loop then
            // checks the fields itself and stops as soon as the article or the date differs.
            string strSuchstring = string.Format("{0:yyyyMMdd}", dtDatum);
            // Without a till, a positive receipt number and a positive position no search is made,
            // and the result is empty.
            if (!string.IsNullOrEmpty(strKasse) && iBelegNr > 0 && iBelegPos > 0)
            {
                VERKAUF.HISSeek(strIArtNr + strSuchstring);
                // Walks the records of that article and day and stops at the first record matching
                // till, receipt and position. A record whose fields can't be read is skipped by
                // the catch.
                while (strID == string.Empty &&
                    VERKAUF.GetStr("IARTNR") == strIArtNr &&
                    VERKAUF.GetStr("JAHR") + VERKAUF.GetStr("MONAT") + VERKAUF.GetStr("TAG") == strSuchstring &&
                    !VERKAUF.eof())
                {
                    try
                    {
                        if (VERKAUF.GetStr("KASSE") == strKasse &&
                            VERKAUF.GetInt("BELEGNR") == iBelegNr &&
                            VERKAUF.GetInt("POS") == iBelegPos)
                        {
                            // A match with a blank ID also ends the search and returns an empty
                            // string, so a blank ID looks the same as no match.
                            if (VERKAUF.GetTrim("ID") != string.Empty)
                                strID = VERKAUF.GetStr("ID");
                            break;
                        }
                    }
                    catch
                    {
                    }
                    VERKAUF.HISSkip();
                }
            }
            return strID;
        }
        /// <summary>
        /// Runs the same search as SucheVerkauf against the return file RCKNAHME. It opens and
        /// closes its own handle and returns an empty ID on any error.
        /// </summary>
        public static string SucheRuecknahme(string strIArtNr, DateTime dtDatum, string strKasse, Int32 iBelegNr, Int32 iBelegPos)
        {
            string strID = string.Empty;
            DBDatei RUECKNAHME = new DBDatei("RCKNAHME");
            try
            {
                strID = SucheRuecknahme(ref RUECKNAHME, strIArtNr, dtDatum, strKasse, iBelegNr, iBelegPos);
            }
            catch
            {
            }
            finally
            {
                if (RUECKNAHME != null)
                {
                    if (RUECKNAHME.isValid())
                        RUECKNAHME.close();
                    RUECKNAHME.Dispose();
                }
            }
            return strID;
        }
        /// <summary>
        /// Mirrors the ref overload of SucheVerkauf. It uses the RCKIDAT index keyed by article
        /// number plus yyyyMMdd date and matches till, receipt and position.
        /// </summary>
        public static string SucheRuecknahme(ref DBDatei RCKNAHME, string strIArtNr, DateTime dtDatum, string strKasse, Int32 iBelegNr, Int32 iBelegPos)
        {
            if (!RCKNAHME.isValid())
                return string.Empty;
            RCKNAHME.select("RCKIDAT");
            string strID = string.Empty;
            string strSuchstring = string.Format("{0:yyyyMMdd}", dtDatum);
            if (!string.IsNullOrEmpty(strKasse) && iBelegNr > 0 && iBelegPos > 0)
            {
                RCKNAHME.HISSeek(strIArtNr + strSuchstring);
                while (strID == string.Empty &&
                    RCKNAHME.GetStr("IARTNR") == strIArtNr &&
                    RCKNAHME.GetStr("JAHR") + RCKNAHME.GetStr("MONAT") + RCKNAHME.GetStr("TAG") == strSuchstring &&
                    !RCKNAHME.eof())
                {
                    try
                    {
                        if (RCKNAHME.GetStr("KASSE") == strKasse &&
                            RCKNAHME.GetInt("BELEGNR") == iBelegNr &&
                            RCKNAHME.GetInt("POS") == iBelegPos)
                        {
                            if (RCKNAHME.GetTrim("ID") != string.Empty)
                                strID = RCKNAHME.GetStr("ID");
                            break;
                        }
                    }
                    catch
                    {
                    }
                    RCKNAHME.HISSkip();
                }
            }
            return strID;
        }

        /// <summary>
        /// Methode zum Suchen eines Satzes (ID) zu einem gegeben Beleg in der Datei VERKFEHL.
        /// </summary>
        /// <param name="strKasse">Die zu suchende Kassennr. (falls "", so wird ein leerer String zurückgegeben).</param>
        /// <param name="iBelegNr">Die zu suchende Belegnr.</param>
        /// <param name="iBelegPos">Die zu suchende Belegpos. (falls 0, so wird ein leerer String zurückgegeben).</param>
        /// <returns>Die ID des gefundenen Satzes (oder ein leerer String wenn kein Satz gefunden wurde).</returns>
        public static string SucheBelegVERKFEHL(string strKasse, Int32 iBelegNr, Int32 iBelegPos)
        {
            // Wrapper that opens VERKFEHL, swallows errors and closes it again. An empty string
            // means either not found or failed.
            string strID = string.Empty;
            DBDatei VERKFEHL = new DBDatei("VERKFEHL");
            try
            {
                strID = SucheBelegVERKFEHL(ref VERKFEHL, strKasse, iBelegNr, iBelegPos);
            }
            catch
            {
            }
            finally
            {
                if (VERKFEHL != null)
                {
                    if (VERKFEHL.isValid())
                        VERKFEHL.close();
                    VERKFEHL.Dispose();
                }
            }
            return strID;
        }

        /// <summary>
        /// Methode zum Suchen eines Satzes (ID) zu einem gegeben Beleg in der Datei VERKFEHL.
        /// </summary>
        /// <param name="VERKFEHL">Referenz auf das geöffnete DBDatei-Objekt zur Datei VERKFEHL.</param>
        /// <param name="strKasse">Die zu suchende Kassennr. (falls "", so wird ein leerer String zurückgegeben).</param>
        /// <param name="iBelegNr">Die zu suchende Belegnr.</param>
        /// <param name="iBelegPos">Die zu suchende Belegpos. (falls 0, so wird ein leerer String zurückgegeben).</param>
        /// <returns>Die ID des gefundenen Satzes (oder ein leerer String wenn kein Satz gefunden wurde).</returns>
        public static string SucheBelegVERKFEHL(ref DBDatei VERKFEHL, string strKasse, Int32 iBelegNr, Int32 iBelegPos)
        {
            if (!VERKFEHL.isValid())
                return string.Empty;
            // VERKFKBP is searched with till, receipt number and position combined into one key.
            VERKFEHL.select("VERKFKBP");
            string strID = string.Empty;
            // The format pads receipt and position to their field widths and uses the till as
            // given. With widths 6 and 3, till "12", receipt 345 and position 7 give
            // "12000345007".
            string strSearchstring = "{0}" + string.Format("{{1:D0{0}}}", VERKFEHL.GetFeldLen("NUMMER")) + string.Format("{{2:D0{0}}}", VERKFEHL.GetFeldLen("POS"));
            // The seek runs only after the guards pass, so invalid input leaves the cursor where
            // it was.
            if (!string.IsNullOrEmpty(strKasse) && iBelegNr > 0 && iBelegPos > 0 && VERKFEHL.HISSeek(string.Format(strSearchstring, strKasse, iBelegNr, iBelegPos)) == DBCode.__r4success)
            {
                strID = VERKFEHL.GetStr("ID");
            }
            return strID;
        }

        /// <summary>
        /// Methode zum Suchen eines Verkaufs (Index) zu einer Rücknahme.
        /// </summary>
        /// <param name="strIArtNr">Die zu verwendende Artikel-Nr.</param>
        /// <param name="strFiliale">Die zu verwendende Filiale.</param>
        /// <param name="iVerkauferNr">Die zu verwendende Verkäufer-Nr.</param>
        /// <param name="strGroesse">Die zu verwendende Größe.</param>
        /// <param name="dVKPreis">Der zu verwendende VK-Preis.</param>
        /// <param name="dtVerkDatum">Das zu verwendende Verkaufsdatum (ungültiges Datum => Abfrage nicht vornehmen).</param>
        /// <param name="strVerkKasse">Die Kasse zum Verkauf (iVerkBelegNr > 0; strVerkKasse == string.Empty => Beleg-Abfrage nicht erfolgen; iVerkBelegnr == 0 => Beleg-Abfrage nicht vornehmen; iVerkBelegPos == 0 => Beleg-Position-Abfrage nicht vornehmen).</param> 
        /// <param name="iVerkBelegNr">Der Beleg zum Verkauf (iVerkBelegNr == 0 => Beleg-Abfrage nicht vornehmen; iVerkBelegPos == 0 => Beleg-Position-Abfrage nicht vornehmen).</param>
        /// <param name="iVerkBelegPos">Die Belegposition zum Verkauf (iVerkBelegPos == 0 => Beleg-Position-Abfrage nicht vornehmen).</param>
        /// <returns>Der Index des gefundenen Satzes (oder 0 wenn kein Satz gefunden wurde).</returns>
        public static Int32 SucheVerkaufZuRuecknahme(ref string strID, string strIArtNr, string strFiliale, Int32 iVerkauferNr, string strGroesse, double dVKPreis, DateTime dtVerkDatum, string strVerkKasse, Int32 iVerkBelegNr, Int32 iVerkBelegPos)
        {
            // Returns the record number of the matched sale and its ID through strID. Exceptions,
            // including a non-numeric branch, are swallowed and give 0.
            Int32 iIndex = 0;
            DBDatei VERKAUF = new DBDatei("VERKAUF");
            try
            {
                iIndex = SucheVerkaufZuRuecknahme(ref strID, ref VERKAUF, strIArtNr, strFiliale, iVerkauferNr, strGroesse, dVKPreis, dtVerkDatum, strVerkKasse, iVerkBelegNr, iVerkBelegPos);
            }
            catch
            {
            }
            finally
            {
                if (VERKAUF != null)
                {
                    if (VERKAUF.isValid())
                        VERKAUF.close();
                    VERKAUF.Dispose();
                }
            }
            return iIndex;
        }

        /// <summary>
        /// Methode zum Suchen eines Verkaufs (Index) zu einer Rücknahme.
        /// </summary>
        /// <param name="VERKAUF">Referenz auf das geöffnete DBDatei-Objekt zur Datei VERKAUF.</param>
        /// <param name="strIArtNr">Die zu verwendende Artikel-Nr.</param>
        /// <param name="strFiliale">Die zu verwendende Filiale.</param>
        /// <param name="iVerkauferNr">Die zu verwendende Verkäufer-Nr.</param>
        /// <param name="strGroesse">Die zu verwendende Größe.</param>
        /// <param name="dVKPreis">Der zu verwendende VK-Preis.</param>
        /// <param name="dtVerkDatum">Das zu verwendende Verkaufsdatum (ungültiges Datum => Abfrage nicht vornehmen).</param>
        /// <param name="strVerkKasse">Die Kasse zum Verkauf (iVerkBelegNr > 0; strVerkKasse == string.Empty => Beleg-Abfrage nicht erfolgen; iVerkBelegnr == 0 => Beleg-Abfrage nicht vornehmen; iVerkBelegPos == 0 => Beleg-Position-Abfrage nicht vornehmen).</param> 
        /// <param name="iVerkBelegNr">Der Beleg zum Verkauf (iVerkBelegNr == 0 => Beleg-Abfrage nicht vornehmen; iVerkBelegPos == 0 => Beleg-Position-Abfrage nicht vornehmen).</param>
        /// <param name="iVerkBelegPos">Die Belegposition zum Verkauf (iVerkBelegPos == 0 => Beleg-Position-Abfrage nicht vornehmen).</param>
        /// <returns>Der Index des gefundenen Satzes (oder 0 wenn kein Satz gefunden wurde).</returns>
        public static Int32 SucheVerkaufZuRuecknahme(ref string strID, ref DBDatei VERKAUF, string strIArtNr, string strFiliale, Int32 iVerkauferNr, string strGroesse, double dVKPreis, DateTime dtVerkDatum, string strVerkKasse, Int32 iVerkBelegNr, Int32 iVerkBelegPos)
        {
            // strID is cleared first so a failed search never returns a stale ID.
            strID = string.Empty;
            if (!VERKAUF.isValid())
                return 0;
            // Every stage uses the VERK_ART index sought with article number plus size and
            // restarts from the first record of that pair.
            VERKAUF.select("VERK_ART");
            // The branch is converted once here; a non-numeric value throws outside the per-record
            // try blocks.
            Int32 iIndex = 0, iFiliale = Convert.ToInt32(strFiliale);
            // Stage 1, the most exact, requires till, receipt and position to match and the sale
            // not to be flagged UMTAUSCH. It runs only when all three are given.
            if (!string.IsNullOrEmpty(strVerkKasse) && iVerkBelegNr > 0 && iVerkBelegPos > 0)
            {
                //Abfrage: Kasse, Beleg, Pos und nicht-umgetauscht
                VERKAUF.HISSeek(strIArtNr + strGroesse);
                while (iIndex == 0 &&
                    VERKAUF.GetStr("IARTNR") == strIArtNr &&
                    VERKAUF.GetStr("GROESSE") == strGroesse &&
                    !VERKAUF.eof())
                {
                    try
                    {
                        if (VERKAUF.GetStr("KASSE") == strVerkKasse &&
                            VERKAUF.GetInt("BELEGNR") == iVerkBelegNr &&
                            VERKAUF.GetInt("POS") == iVerkBelegPos &&
                            !VERKAUF.GetBool("UMTAUSCH"))
                        {
                            // The record number is taken before the skip below, so it points at
                            // the matched record and not the next one.
                            iIndex = VERKAUF.recNo();
                            strID = VERKAUF.GetStr("ID");
                        }
                    }
                    catch
                    {
                    }
                    VERKAUF.HISSkip();
                }
            }
            // Stage 2 drops the position and takes the first unexchanged sale on that receipt of
            // that till.
            if (iIndex == 0 && !string.IsNullOrEmpty(strVerkKasse) && iVerkBelegNr > 0)
            {
                //Abfrage: Kasse, Beleg und nicht-umgetauscht
                VERKAUF.HISSeek(strIArtNr + strGroesse);
                while (iIndex == 0 &&
                    VERKAUF.GetStr("IARTNR") == strIArtNr &&
                    VERKAUF.GetStr("GROESSE") == strGroesse &&
                    !VERKAUF.eof())
                {
                    try
                    {
                        if (VERKAUF.GetStr("KASSE") == strVerkKasse &&
                            VERKAUF.GetInt("BELEGNR") == iVerkBelegNr &&
                            !VERKAUF.GetBool("UMTAUSCH"))
                        {
                            iIndex = VERKAUF.recNo();
                            strID = VERKAUF.GetStr("ID");
                        }
                    }
                    catch
                    {
                    }
                    VERKAUF.HISSkip();
                }
            }
            // Stage 3 matches the branch numerically (so "007" equals "7"), the exact price, the
            // seller (0 means any) and the sale date. A date with year 1, i.e. default(DateTime),
            // accepts any date.
            if (iIndex == 0)
            {
                //Abfrage: Filiale, Verkäufer-Nr., Preis, Datum und nicht-umgetauscht
                VERKAUF.HISSeek(strIArtNr + strGroesse);
                while (iIndex == 0 &&
                    VERKAUF.GetStr("IARTNR") == strIArtNr &&
                    VERKAUF.GetStr("GROESSE") == strGroesse &&
                    !VERKAUF.eof())
                {
                    try
                    {
                        // Price is compared with exact double equality, so the stored and the
                        // passed price must carry the same rounding.
                        if (Convert.ToInt32(VERKAUF.GetStr("FILIALE")) == iFiliale &&
                            VERKAUF.GetDouble("PREIS") == dVKPreis &&
                            !VERKAUF.GetBool("UMTAUSCH"))
                        {
                            if (iVerkauferNr == 0 || Convert.ToInt32(VERKAUF.GetStr("VERKAUFER")) == iVerkauferNr)
                            {
                                // A record with an impossible date throws in the DateTime
                                // constructor and is skipped by the catch.
                                if (new DateTime(VERKAUF.GetInt("JAHR"), VERKAUF.GetInt("MONAT"), VERKAUF.GetInt("TAG")) == dtVerkDatum ||
                                    dtVerkDatum.Year==1)
                                {
                                    iIndex = VERKAUF.recNo();
                                    strID = VERKAUF.GetStr("ID");
                                }
                            }
                        }
                    }
                    catch
                    {
                    }
                    VERKAUF.HISSkip();
                }
            }
            // Stage 4 ignores the date but keeps branch, price and seller.
            if (iIndex == 0)
            {
                //Abfrage: Filiale, Verkäufer-Nr., Preis und nicht-umgetauscht
                VERKAUF.HISSeek(strIArtNr + strGroesse);
                while (iIndex == 0 &&
                    VERKAUF.GetStr("IARTNR") == strIArtNr &&
                    VERKAUF.GetStr("GROESSE") == strGroesse &&
                    !VERKAUF.eof())
                {
                    try
                    {
                        if (Convert.ToInt32(VERKAUF.GetStr("FILIALE")) == iFiliale &&
                            VERKAUF.GetDouble("PREIS") == dVKPreis &&
                            !VERKAUF.GetBool("UMTAUSCH"))
                        {
                            if (iVerkauferNr == 0 || Convert.ToInt32(VERKAUF.GetStr("VERKAUFER")) == iVerkauferNr)
                            {
                                iIndex = VERKAUF.recNo();
                                strID = VERKAUF.GetStr("ID");
                            }
                        }
                    }
                    catch
                    {
                    }
                    VERKAUF.HISSkip();
                }
            }
            // Stage 5, the loosest, needs only branch and price. Every stage ignores sales already
            // flagged UMTAUSCH, so one sale can't be matched to two returns this way.
            if (iIndex == 0)
            {
                //Abfrage: Filiale, Preis und nicht-umgetauscht
                VERKAUF.HISSeek(strIArtNr + strGroesse);
                while (iIndex == 0 &&
                    VERKAUF.GetStr("IARTNR") == strIArtNr &&
                    VERKAUF.GetStr("GROESSE") == strGroesse &&
                    !VERKAUF.eof())
                {
                    try
                    {
                        if (Convert.ToInt32(VERKAUF.GetStr("FILIALE")) == iFiliale &&
                            VERKAUF.GetDouble("PREIS") == dVKPreis &&
                            !VERKAUF.GetBool("UMTAUSCH"))
                        {
                            iIndex = VERKAUF.recNo();
                            strID = VERKAUF.GetStr("ID");
                        }
                    }
                    catch
                    {
                    }
                    VERKAUF.HISSkip();
                }
            }
            return iIndex;
        }

        /// <summary>
        /// Methode zum Suchen eines Satzes Kassentag zum übergebenen Datum.
        /// </summary>
        /// <param name="strFiliale">Die zu verwendende Filiale.</param>
        /// <param name="dtVerkDatum">Das zu verwendende Verkaufsdatum.</param>
        /// <returns>Index des ersten Satzes Kassentag (0 = kein Ergebnis).</returns>
        public static Int32 SucheKassentag(string strFiliale, DateTime dtVerkDatum)
        {
            // A non-numeric branch throws here, before any file is opened.
            Int32 iIndex = 0, iFiliale = Convert.ToInt32(strFiliale);
            // The parts are zero-padded to match the stored JAHR, MONAT and TAG strings; day 5
            // becomes "05".
            string strJahr = string.Format("{0:D04}", dtVerkDatum.Year);
            string strMonat = string.Format("{0:D02}", dtVerkDatum.Month);
            string strTag = string.Format("{0:D02}", dtVerkDatum.Day);
            DBDatei VERKAUF = new DBDatei("VERKAUF");
            if (!VERKAUF.isValid())
                return 0;
            // VERKDAT is sought by the date alone. The loop walks that day and stops at the first
            // record of the branch with a receipt number above zero.
            VERKAUF.select("VERKDAT");
            VERKAUF.HISSeek(strJahr + strMonat + strTag);
            while (iIndex == 0 &&
                VERKAUF.GetStr("JAHR") == strJahr && 
                VERKAUF.GetStr("MONAT") == strMonat && 
                VERKAUF.GetStr("TAG") == strTag && 
                !VERKAUF.eof())
            {
                try
                {
                    if (Convert.ToInt32(VERKAUF.GetStr("FILIALE")) == iFiliale && 
                        VERKAUF.GetInt("BELEGNR")>0)
                    {
                        // A record number from VERKAUF is returned as is, so the caller can't tell
                        // it apart from a VERKFEHL record number found below.
                        iIndex = VERKAUF.recNo();
                    }
                }
                catch
                {
                }
                VERKAUF.HISSkip();
            }
            if (VERKAUF.isValid())
                VERKAUF.close();
            VERKAUF.Dispose();
            // VERKFEHL is checked only when no VERKAUF record fits. It uses the same date key on
            // its main index, and any record of the branch counts.
            if (iIndex == 0)
            {
                DBDatei VERKFEHL = new DBDatei("VERKFEHL");
                // If VERKFEHL can't be opened the result is 0, the same as for no match.
                if (!VERKFEHL.isValid())
                    return 0;
                VERKFEHL.select("VERKFEHL");
                VERKFEHL.HISSeek(strJahr + strMonat + strTag);
                while (iIndex == 0 &&
                    VERKFEHL.GetStr("JAHR") == strJahr && 
                    VERKFEHL.GetStr("MONAT") == strMonat && 
                    VERKFEHL.GetStr("TAG") == strTag && 
                    !VERKFEHL.eof())
                {
                    try
                    {
                        if (Convert.ToInt32(VERKFEHL.GetStr("FILIALE")) == iFiliale)
                        {
                            iIndex = VERKFEHL.recNo();
                        }
                    }
                    catch
                    {
                    }
                    VERKFEHL.HISSkip();
                }
                if (VERKFEHL.isValid())
                    VERKFEHL.close();
                VERKFEHL.Dispose();
            }
            return iIndex;
        }

        /// <summary>
        /// Löscht einen KASSENTAG
        /// </summary>
        /// <param name="strFiliale">Filiale.</param>
        /// <param name="dtDatum">DateTime mit Datum.</param>
        public static void loescheKassentagSalamander(string strFiliale, DateTime dtDatum)
        {
            // The yyyyMMdd key is compared with JAHR+MONAT+TAG of each record, so the stored parts
            // must be zero-padded to match.
            string strSuchstring = string.Format("{0:yyyyMMdd}", dtDatum);

            // Abfrage, ob der Tag wirklich gelöscht werden soll
            if (MessageBox.Show(string.Format("Sollen folgende Kassendaten (Verkäufe/Rücknahmen/Reklamationen) wirklich gelöscht werden?\r\nFiliale: {0}\r\nDatum {1:dd.MM.yyyy}", strFiliale, dtDatum), "ACHTUNG", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) == DialogResult.No)
            {
                // The question defaults to No. The method shows its dialogs unconditionally and
                // has no automatic mode.
                return;
            }

            System.Collections.Generic.List<int> listIndexe = new System.Collections.Generic.List<int>();
            System.Collections.Generic.List<string> listReklamationNr = new System.Collections.Generic.List<string>();
            int iVKAnzLoeschen, iUTAnzLoeschen, iRKAnzLoeschen;

            // One wait form is reused for all six steps. Each step resets it and sets its range to
            // the record count plus one.
            HISForm.Tools.AI_WaitForm wfMeldung = new HISForm.Tools.AI_WaitForm("Kassentag löschen", 100, 1);
            wfMeldung.Show();
            // The steps below contain no cancel check.
            wfMeldung.NoEscape = true;

            using (DBDatei VERKFEHL = new DBDatei("VERKFEHL"))
            {
                // Step 1 walks all of VERKFEHL in natural order and deletes every record of that
                // branch and day. The branch is compared as a string, so it must be written
                // exactly as stored.
                if (VERKFEHL.isValid() && VERKFEHL.select() == DBCode.__r4success)
                {
                    wfMeldung.reset();
                    wfMeldung.MeldText = "Schritt 1/6: Verkäufe in Import-Datei löschen";
                    wfMeldung.setRange(1, VERKFEHL.recCount() + 1, 1);
                    wfMeldung.m_ProgressBar.Value = 1;

                    VERKFEHL.HISTop();
                    while (!VERKFEHL.eof())
                    {
                        wfMeldung.stepIt();
                        wfMeldung.BringToFront();
                        if (VERKFEHL.GetStr("FILIALE") == strFiliale && VERKFEHL.GetStr("JAHR") + VERKFEHL.GetStr("MONAT") + VERKFEHL.GetStr("TAG") == strSuchstring)
                        {
                            // Each delete is wrapped in lock and unlock. The file isn't packed
                            // here, so the records stay physically present until a later pack.
                            VERKFEHL.HISLock();
                            VERKFEHL.LoeschSatz();
                            VERKFEHL.unlock();
                        }
                        VERKFEHL.HISSkip();
                    }
                }
            }

            listIndexe.Clear();
            listReklamationNr.Clear();
            using (DBDatei RUECKNAHME = new DBDatei("RCKNAHME"))
            {
                // Step 2 uses the RCKDAT index sought by date and stops at the first record of
                // another day.
                if (RUECKNAHME.isValid() && RUECKNAHME.select("RCKDAT") == DBCode.__r4success)
                {
                    wfMeldung.reset();
                    wfMeldung.MeldText = "Schritt 2/6: Suche zu löschende Rücknahmen und Reklamationen";
                    wfMeldung.setRange(1, RUECKNAHME.recCount() + 1, 1);
                    wfMeldung.m_ProgressBar.Value = 1;

                    RUECKNAHME.HISSeek(strSuchstring);
                    while (RUECKNAHME.GetStr("JAHR") + RUECKNAHME.GetStr("MONAT") + RUECKNAHME.GetStr("TAG") == strSuchstring && !RUECKNAHME.eof())
                    {
                        wfMeldung.stepIt();
                        wfMeldung.BringToFront();
                        // Only records with a receipt number above zero are collected, and each
                        // complaint number is noted once.
                        if (RUECKNAHME.GetInt("BELEGNR") > 0 && RUECKNAHME.GetStr("FILIALE") == strFiliale)
                        {
                            // Record numbers are gathered first and the returns are cancelled only
                            // in step 4, so no cancellation runs while this index walk is still
                            // going.
                            listIndexe.Add(RUECKNAHME.recNo());
                            // Reklamationen sammeln
                            string strReklNr = RUECKNAHME.GetTrim("REKLAM_NR");
                            if(strReklNr != string.Empty && !listReklamationNr.Contains(strReklNr))
                                listReklamationNr.Add(RUECKNAHME.GetTrim("REKLAM_NR"));
                        }
                        RUECKNAHME.HISSkip();
                    }
                }
            }
            // The summary counts come from the collected lists, not from confirmed deletions.
            iRKAnzLoeschen = listReklamationNr.Count;
            if (listReklamationNr.Count > 0)
            {
                wfMeldung.reset();
                wfMeldung.MeldText = "Schritt 3/6: Lösche Reklamationen";
                wfMeldung.setRange(1, listReklamationNr.Count() + 1, 1);
                wfMeldung.m_ProgressBar.Value = 1;

                // Complaints are deleted before the returns that carry their numbers are
                // cancelled. Complaint numbers without a persistent complaint are passed over.
                foreach (string strReklamationNr in listReklamationNr)
                {
                    wfMeldung.stepIt();
                    wfMeldung.BringToFront();
                    using (MiroRo.Reklamation.AI_Reklamation Reklamation = new MiroRo.Reklamation.AI_Reklamation(strReklamationNr))
                    {
                        if (Reklamation.IstPersistent())
                            Reklamation.deleteIt(true);
                    }
                }
            }
            
            iUTAnzLoeschen = listIndexe.Count;
            if (listIndexe.Count > 0)
            {
                wfMeldung.reset();
                wfMeldung.MeldText = "Schritt 4/6: Lösche Rücknahmen";
                wfMeldung.setRange(1, listIndexe.Count() + 1, 1);
                wfMeldung.m_ProgressBar.Value = 1;

                foreach (Int32 iIndex in listIndexe)
                {
                    wfMeldung.stepIt();
                    wfMeldung.BringToFront();
                    // Each return is loaded by record number and cancelled through
                    // AI_Umtausch.stornieren.
                    using (MiroRo.Umtausch.AI_Umtausch Umtausch = new MiroRo.Umtausch.AI_Umtausch(iIndex))
                    {
                        Umtausch.stornieren();
                    }
                }
            }

            listIndexe.Clear();
            listReklamationNr.Clear();
            using (DBDatei VERKAUF = new DBDatei("VERKAUF"))
            {
                // Steps 5 and 6 repeat the collect-then-cancel pattern for sales on the VERKDAT
                // index.
                if (VERKAUF.isValid() && VERKAUF.select("VERKDAT") == DBCode.__r4success)
                {
                    wfMeldung.reset();
                    wfMeldung.MeldText = "Schritt 5/6: Suche zu löschende Verkäufe";
                    wfMeldung.setRange(1, VERKAUF.recCount() + 1, 1);
                    wfMeldung.m_ProgressBar.Value = 1;

                    VERKAUF.HISSeek(strSuchstring);
                    while (VERKAUF.GetStr("JAHR") + VERKAUF.GetStr("MONAT") + VERKAUF.GetStr("TAG") == strSuchstring && !VERKAUF.eof())
                    {
                        wfMeldung.stepIt();
                        wfMeldung.BringToFront();
                        if (VERKAUF.GetInt("BELEGNR") > 0 && VERKAUF.GetStr("FILIALE") == strFiliale)
                        {
                            listIndexe.Add(VERKAUF.recNo());
                        }
                        VERKAUF.HISSkip();
                    }
                }
            }
            iVKAnzLoeschen = listIndexe.Count;
            if (listIndexe.Count > 0)
            {
                wfMeldung.reset();
                wfMeldung.MeldText = "Schritt 6/6: Lösche Verkäufe";
                wfMeldung.setRange(1, listIndexe.Count() + 1, 1);
                wfMeldung.m_ProgressBar.Value = 1;

                foreach (Int32 iIndex in listIndexe)
                {
                    wfMeldung.stepIt();
                    wfMeldung.BringToFront();
                    // Sales are cancelled through AI_Verkauf.stornieren, with one object per
                    // record number.
                    using (AI_Verkauf Verkauf = new AI_Verkauf(iIndex))
                    {
                        Verkauf.stornieren();
                    }
                }
            }
            // The summary is shown before the wait form closes.
            MessageBox.Show(string.Format("Fertig!\r\n\r\nAnzahl gelöschte Verkäufe: {0}\r\nAnzahl gelöschte Rücknahmen: {1}\r\nAnzahl gelöschte Reklamationen: {2}\r\n", iVKAnzLoeschen, iUTAnzLoeschen, iRKAnzLoeschen));
            wfMeldung.Close();
            wfMeldung.Dispose();
        }

        /// <summary>
        /// Methode zum Importieren der Datendateien der Kasse einer Filiale im Benutzung des Salamander-Interfaces.
        /// </summary>
        public static void importiereVERKTEMPSalamander(bool bAutoModus, string strPfadImportVERKTEMP, string strPfadImportVERKTEMP_OK, string strPfadImportVERKTEMP_Fehler, System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            string strProtokoll = "";

            DateTime dtDateTimeNow = DateTime.Now;
            Dictionary<string, string> dictFilialeMandant = erzeugeFilialeMandantDictionary();
            Dictionary<string, string> dictMandantLanguage = erzeugeMandantLanguageDictionary();

            //Prüfung, ob die Datendateien nicht in der Zwischenzeit anderweitig gesperrt wurden
            string sLockFileSCHUH = DBCode.GetSCHUH() + "HISBackOfficeTool_ImportVERKTEMP.lock";
            // A single lock file guards all VERKTEMP imports, whatever till the files belong to.
            if (!System.IO.File.Exists(sLockFileSCHUH))
                System.IO.File.Create(sLockFileSCHUH).Close();
            FileStream fs;
            try
            {
                fs = System.IO.File.Open(sLockFileSCHUH, FileMode.Open, FileAccess.ReadWrite, FileShare.None);
            }
            catch
            {
                if (!bAutoModus)
                {
                    MessageBox.Show(DBCode.DBGetText(117, 2, 69), DBCode.DBGetText(117, 2, 68), MessageBoxButtons.OK);
                }
                throw new ArgumentException(DBCode.DBGetText(117, 2, 69));
            }

            try
            {
            if (strPfadImportVERKTEMP != string.Empty && System.IO.Directory.Exists(strPfadImportVERKTEMP) &&
                strPfadImportVERKTEMP_OK != string.Empty && System.IO.Directory.Exists(strPfadImportVERKTEMP_OK) &&
                strPfadImportVERKTEMP_Fehler != string.Empty && System.IO.Directory.Exists(strPfadImportVERKTEMP_Fehler))
            {
                List<AI_VERKTEMP_Salamander.VERKTEMP_Salamander> listVERKTEMPBuchungen;
                Dictionary<int, List<AI_BackofficeFehlermeldung>> implizitVerkaeufeVERKTEMP;
                SortedList<string, string> dictFilialeKasse;
                SortedList<string, SortedList<DateTime, bool>> dictKasseTag;

                string strMandantenSprache = "049";
                string strHauptMandant = MiroRo.Basisdaten.AI_Mandant.getHauptMandant();
                if (dictMandantLanguage.ContainsKey(strHauptMandant))
                    strMandantenSprache = dictMandantLanguage[strHauptMandant];

                int iPos, iGes;
                string[] strDateien = System.IO.Directory.GetFiles(strPfadImportVERKTEMP, "*", System.IO.SearchOption.TopDirectoryOnly);
                if (strDateien.Length > 0)
                {
                    iPos = 0;
                    iGes = strDateien.Length;

                    string strDateiname;
                    
                    // One article object and one VERKTEMP handle serve every file of the run and
                    // are passed by ref into the check and save helpers.
                    MiroRo.Artikel.AI_Artikel artikel = new MiroRo.Artikel.AI_Artikel();
                    TaldeVik.DBDatei VERKTEMP = new DBDatei("VERKTEMP");
                    // If VERKTEMP can't be opened or selected, no file is touched and all stay in
                    // the import folder, yet the completion message still appears in interactive
                    // mode.
                    if (VERKTEMP.isValid() && VERKTEMP.select() == DBCode.__r4success)
                    {
                        foreach (string strDatei in strDateien)
                        {
                            strProtokoll = "";
                            strDateiname = Path.GetFileName(strDatei);

                            iPos++;

                            //Prüfung ob Abbruch
                            if (worker.CancellationPending == true)
                            {
                                e.Cancel = true;
                                break;
                            }
                            else
                                worker.ReportProgress(iPos * 100 / iGes, strDateiname);
                            //Prüfung ob Abbruch

                            listVERKTEMPBuchungen = new List<AI_VERKTEMP_Salamander.VERKTEMP_Salamander>();
                            implizitVerkaeufeVERKTEMP = new Dictionary<int, List<AI_BackofficeFehlermeldung>>();
                            // Branch-to-till and till-to-day collections are created fresh for
                            // each file and filled by PruefeVERKTEMPDatei next to the booking
                            // list.
                            dictFilialeKasse = new SortedList<string, string>();
                            dictKasseTag = new SortedList<string, SortedList<DateTime, bool>>();

                            AI_VERKTEMP_Salamander.PruefeVERKTEMPDatei(strDatei, ref listVERKTEMPBuchungen, ref implizitVerkaeufeVERKTEMP, ref dictFilialeKasse, ref dictKasseTag, ref artikel);
                            // bSaveOK stays true when the file yielded no bookings, so only an
                            // actual save failure sets it false.
                            bool bSaveOK = true;
                            if (listVERKTEMPBuchungen.Count > 0)
                            {
                                // Bookings are saved even when errors were reported for the file.
                                // The save result decides, together with those errors, only where
                                // the file goes.
                                bSaveOK = AI_VERKTEMP_Salamander.speicherVERKTEMPBuchungen(ref VERKTEMP, ref listVERKTEMPBuchungen, ref implizitVerkaeufeVERKTEMP);

                                // Fehlermeldung ausgeben wenn die Buchungen nicht gespeichert werden konnten
                                if (!bSaveOK)
                                {
                                    string strDetails = "";
                                    strDetails += string.Format("{0}\r\n", DBCode.DBGetText(117, 2, 116, "", "", "", strMandantenSprache));
                                    strProtokoll += strDatei + "\r\n" + strDetails + "\r\n\r\n";
                                    // The save failure is logged only in the "00" client folder;
                                    // this importer writes no client-specific copies.
                                    BackOffice.Misc.schreibeProtokollDatei(BackOffice.Misc.BackOfficeProtokollTyp.ImportVERKTEMP, dtDateTimeNow, "00", string.Empty, strProtokoll);
                                }
                            }
                            // A file goes to OK only with no reported errors, at least one booking
                            // and a successful save. A file without bookings therefore goes to the
                            // error folder with a protocol that holds only its name.
                            if (implizitVerkaeufeVERKTEMP.Count() == 0 && listVERKTEMPBuchungen.Count > 0 && bSaveOK)
                            {
                                if (!Directory.Exists(strPfadImportVERKTEMP_OK + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss")))
                                    Directory.CreateDirectory(strPfadImportVERKTEMP_OK + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss"));
                                File.Move(strDatei, strPfadImportVERKTEMP_OK + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss") + "\\" + strDateiname);
                            }
                            else
                            {
                                // On the save-failure path strProtokoll still holds the
                                // save-failure block, so this write repeats that block followed by
                                // the check messages.
                                string strDetails = "";
                                foreach (var item in implizitVerkaeufeVERKTEMP)
                                {
                                    strDetails += string.Format("{0}\r\n", DBCode.DBGetText(117, 2, 27, item.Key, "", "", strMandantenSprache));
                                    foreach (var fehlermeldung in item.Value)
                                        strDetails += string.Format("     {0}\r\n", fehlermeldung.getText(strMandantenSprache));
                                }
                                strProtokoll += strDatei + "\r\n" + strDetails + "\r\n\r\n";
                                BackOffice.Misc.schreibeProtokollDatei(BackOffice.Misc.BackOfficeProtokollTyp.ImportVERKTEMP, dtDateTimeNow, "00", string.Empty, strProtokoll);
                                if (!Directory.Exists(strPfadImportVERKTEMP_Fehler + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss")))
                                    Directory.CreateDirectory(strPfadImportVERKTEMP_Fehler + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss"));
                                File.Move(strDatei, strPfadImportVERKTEMP_Fehler + "\\" + dtDateTimeNow.ToString("yyyyMMdd_HHmmss") + "\\" + strDateiname);
                            }
                        }
                    }
                    // The shared article and the VERKTEMP handle are released after the loop, also
                    // after a cancel.
                    if (artikel != null)
                        artikel.Dispose();
                    if (VERKTEMP != null)
                    {
                        if (VERKTEMP.isValid())
                            VERKTEMP.close();
                        VERKTEMP.Dispose();
                    }

                    if (!bAutoModus)
                    {
                        MessageBox.Show(DBCode.DBGetText(117, 6, 12), DBCode.DBGetText(117, 6, 43), MessageBoxButtons.OK);
                    }
                }
                else
                {
                    if (!bAutoModus)
                    {
                        MessageBox.Show(DBCode.DBGetText(117, 2, 67), DBCode.DBGetText(117, 2, 68), MessageBoxButtons.OK);
                    }
                    fs.Close();
                    fs.Dispose();
                    throw new ArgumentException(DBCode.DBGetText(117, 2, 67));
                }
            }
            else
            {
                if (!bAutoModus)
                {
                    MessageBox.Show(DBCode.DBGetText(117, 2, 57), DBCode.DBGetText(117, 2, 68), MessageBoxButtons.OK);
                }
                fs.Close();
                fs.Dispose();
                throw new ArgumentException(DBCode.DBGetText(117, 2, 57));
            }
            fs.Close();
            fs.Dispose();
            }
            finally
            {
                fs.Dispose();
            }
        }


        /// <summary>
        /// Methode zum Bereinigen der Datendateien der Kasse einer Filiale im Benutzung des Salamander-Interfaces.
        /// </summary>
        public static Int32 bereinigeVERKTEMPSalamander(bool bAutoModus, int iLoeschTage,
            System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            // Returns the number of deleted VERKTEMP records, or -1 when VERKTEMP or VERKFEHL
            // can't be opened.
            Int32 iAnzahlGeloeschteSaetze = 0;
            // Caches, per till and yyyyMMdd day, whether VERKFEHL already holds that day. VERKFEHL
            // is then sought once per till and day instead of once per record.
            SortedList<string, SortedList<string, bool>> slKasseTagInVERKFEHL = new SortedList<string, SortedList<string, bool>>();
            
            using (DBDatei VERKTEMP = new DBDatei("VERKTEMP"))
            {

                using (DBDatei VERKFEHL = new DBDatei("VERKFEHL"))
                {
                    if (!VERKTEMP.isValid() || VERKTEMP.select() != DBCode.__r4success 
                        || !VERKFEHL.isValid() || VERKFEHL.select("VERKFEHL") != DBCode.__r4success)
                    {
                        if (VERKTEMP.isValid())
                            VERKTEMP.close();
                        if (VERKFEHL.isValid())
                            VERKFEHL.close();

                        return -1;
                    }

                    VERKTEMP.top();
                    DateTime dtDate = DateTime.Now;
                    // The cut-off is a yyyyMMdd string; with iLoeschTage 30, records dated in the
                    // last 30 days survive the age test. String comparison works because both
                    // sides are zero-padded yyyyMMdd.
                    dtDate = dtDate.AddDays(-1 * iLoeschTage);
                    string strDate = dtDate.ToString("yyyyMMdd");
                    int iIndex = 0, iAnz = VERKTEMP.recCount();
                    while (!VERKTEMP.eof())
                    {
                        iIndex++;
                        // worker is optional here; without it there is no progress and no cancel.
                        if (worker != null)
                        {
                            //Prüfung ob Abbruch
                            if (worker.CancellationPending == true)
                            {
                                e.Cancel = true;
                                break;
                            }
                            else
                                worker.ReportProgress(iIndex * 100 / iAnz);
                            //Prüfung ob Abbruch
                        }

                        // Records already marked deleted are stepped over with HISSkip, while the
                        // normal path advances with skip at the end.
                        if (VERKTEMP.deleted())
                        {
                            VERKTEMP.HISSkip();
                            continue;
                        }
                        // Records without branch or till are always deleted.
                        if (VERKTEMP.GetTrim("FILIALE") != string.Empty && VERKTEMP.GetTrim("KASSE") != string.Empty)
                        {
                            string strKasse, strKeyKasseDatum;
                            DateTime dtDatum;

                            dtDatum = VERKTEMP.GetDatum("DATUM");
                            // Year 1 means DATUM held no valid date; such records are deleted as
                            // well.
                            if (dtDatum.Year > 1)
                            {
                                strKasse = VERKTEMP.GetStr("KASSE");
                                dtDatum = VERKTEMP.GetDatum("DATUM");
                                strKeyKasseDatum = dtDatum.ToString("yyyyMMdd");

                                //Ermitteln, ob Tag in VERKFEHL enthalten
                                if (!slKasseTagInVERKFEHL.ContainsKey(strKasse))
                                    slKasseTagInVERKFEHL.Add(strKasse, new SortedList<string, bool>());
                                // The seek key is the day followed by the till, matching the
                                // date-first key of the VERKFEHL main index.
                                if (!slKasseTagInVERKFEHL[strKasse].ContainsKey(strKeyKasseDatum))
                                    slKasseTagInVERKFEHL[strKasse].Add(strKeyKasseDatum, VERKFEHL.HISSeek(strKeyKasseDatum + strKasse) == DBCode.__r4success);

                                //Satz löschen wenn Buchungsdatum der Kassendaten kleiner als Grenze oder Tag in VERKFEHL enthalten
                                if (string.Compare(strKeyKasseDatum, strDate) < 0 || slKasseTagInVERKFEHL[strKasse][strKeyKasseDatum])
                                {
                                    // A record goes when its day is before the cut-off or when its
                                    // till day is already in VERKFEHL, so days that were already
                                    // imported are removed whatever their age.
                                    VERKTEMP.HISLock();
                                    VERKTEMP.LoeschSatz();
                                    VERKTEMP.unlock();
                                    iAnzahlGeloeschteSaetze++;
                                }
                            }
                            else
                            {
                                VERKTEMP.HISLock();
                                VERKTEMP.LoeschSatz();
                                VERKTEMP.unlock();
                                iAnzahlGeloeschteSaetze++;
                            }
                        }
                        else
                        {
                            VERKTEMP.HISLock();
                            VERKTEMP.LoeschSatz();
                            VERKTEMP.unlock();
                            iAnzahlGeloeschteSaetze++;
                        }
                        VERKTEMP.skip();
                    }

                    // pack runs after the loop, also after a cancel, and physically removes the
                    // marked records.
                    VERKTEMP.pack();
                    VERKTEMP.close();
                    VERKFEHL.close();
                }
            }

            if (!bAutoModus)
            {
                MessageBox.Show(DBCode.DBGetText(117, 6, 12), DBCode.DBGetText(117, 6, 45), MessageBoxButtons.OK);
            }
            return iAnzahlGeloeschteSaetze;
        }

        /// <summary>
        /// Methode zum Durchbuchen der erfassten Wareneingangsbuchungen.
        /// </summary>
        /// <param name="bAutoModus">Gibt an ob das Buchen automatisch (ohne GUI) im Hintergrund erfolgen soll (true) oder ob Meldungen angezeigt werden sollen (false).</param>
        /// <param name="strIniDatei">Dateiname der Ini-Datei für die BackOffice-Einstellungen.</param>
        public static void bucheWEIMPKAS(bool bAutoModus, List<string> listIDs, string strIniDatei, System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            //Einstellungen einlesen
            MiroRo.BackOffice.AI_BackOfficeSettings BackOfficeSettings = new AI_BackOfficeSettings(strIniDatei);
            // Flags from the INI: the LT overrun flag when WE_TageUeberschreitungLT is positive,
            // the limit flag from WE_FehlerBuchen and the day flag from WE_TageBuchen. The booking
            // count is always raised.
            BackOfficeSettings.leseINI();
            bucheWEIMPKAS(bAutoModus, listIDs, strIniDatei, BackOfficeSettings.WE_TageUeberschreitungLT>0, BackOfficeSettings.WE_MonatsabschlussBeachten, BackOfficeSettings.WE_FehlerBuchen > 0, BackOfficeSettings.WE_TageBuchen > 0, true, worker, e);
        }

        /// <summary>
        /// Methode zum Durchbuchen der erfassten Wareneingangsbuchungen.
        /// </summary>
        /// <param name="bAutoModus">Gibt an ob das Buchen automatisch (ohne GUI) im Hintergrund erfolgen soll (true) oder ob Meldungen angezeigt werden sollen (false).</param>
        /// <param name="strIniDatei">Dateiname der Ini-Datei für die BackOffice-Einstellungen.</param>
        /// <param name="bUberschreitungDispoLTBeachten">Gibt an ob Wareneingansbuchungen, die die Dispo-Warenwert-Grenze(n) überschreiten verbucht werden sollen (true) oder nicht (false).</param>
        /// <param name="bMonatsabschlussBeachten">Gibt an ob die Monatsabschlussregelung eingehalten werden soll (true) oder nicht (false).</param>
        /// <param name="bBuchungsgrenzeBeachten">Gibt an ob die eingestellten Buchungsgrenzen beachten (true) oder nicht (false).</param>
        /// <param name="bTageBeachten">Gibt an ob bei der Verbuchung die eingestellten Buchungstage beachtet werden sollen (true) oder ob sonst das übergebene Vorgangsdatum verwendet werden soll (false).</param>
        public static void bucheWEIMPKAS(bool bAutoModus, List<string> listIDs, string strIniDatei, bool bUberschreitungDispoLTBeachten, bool bMonatsabschlussBeachten, bool bBuchungsgrenzeBeachten, bool bTageBeachten, bool bBuchungsanzahlHochsetzen, System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            DBDatei WEIMPKAS = new DBDatei("WEIMPKAS");
            AI_KasseWE Wareneingang;
            List<string> listBuchIDs = new List<string>();
            List<string> listBuchWarendispVerschiebung = new List<string>();

            // Returns before any UI is shown when WEIMPKAS can't be opened.
            if (!WEIMPKAS.isValid())
                return;
            int iGes;
            // Uses the same two modes as bucheVERKFEHL: the whole file in index order, or the
            // given IDs through the WEIMPKID index.
            if (listIDs == null)
            {
                WEIMPKAS.select("WEIMPKAS");
                WEIMPKAS.HISTop();
                iGes = WEIMPKAS.recCount();
            }
            else
            {
                WEIMPKAS.select("WEIMPKID");
                WEIMPKAS.HISTop();
                iGes = listIDs.Count();
            }
            HISForm.Tools.AI_WaitForm wfMeldung = null; 
            // Without a worker, a wait form shows progress and offers cancel; with a worker,
            // progress and cancel go through the worker instead.
            if (worker == null)
            {
                wfMeldung = new HISForm.Tools.AI_WaitForm("Buche Wareneingang", iGes + 1, 1);
                ((Control)wfMeldung).Text = "Buche Wareneingang";
                wfMeldung.Show();
            }

            // The static settings are loaded before the AI_KasseWE instance is created.
            AI_KasseWE.loadSettings(strIniDatei,true);
            Wareneingang = new AI_KasseWE();
            string strMeldung = DBCode.DBGetText(117, 6, 26);
            int iPos = 0;
            while (listIDs == null && !WEIMPKAS.eof() ||
                listIDs != null && iPos < iGes)
            {
                if (listIDs != null)
                {
                    string strSuchID;
                    bool bSatzGefunden = false;
                    while (iPos < iGes && !bSatzGefunden)
                    {
                        strSuchID = listIDs[iPos];
                        if (WEIMPKAS.HISSeek(strSuchID) == DBCode.__r4success)
                            bSatzGefunden = true;
                        else
                            iPos++;
                    }
                    if (!bSatzGefunden)
                        break;
                }
                iPos++;

                //Prüfung ob Abbruch
                if (worker != null)
                {
                    if (worker.CancellationPending == true)
                    {
                        e.Cancel = true;
                        break;
                    }
                    else
                        worker.ReportProgress(iPos * 100 / iGes, string.Format(strMeldung, string.Format("{0}.{1}.{2}", WEIMPKAS.GetStr("DATUM").Substring(6, 2), WEIMPKAS.GetStr("DATUM").Substring(4, 2), WEIMPKAS.GetStr("DATUM").Substring(0, 4)), WEIMPKAS.GetStr("FILIALE"), string.Format("{0}/{1}", WEIMPKAS.GetTrim("NUMMER"), WEIMPKAS.GetTrim("LAUFNR"))));
                }
                else if (wfMeldung!=null)
                {
                    if (wfMeldung.Cancelled)
                        break;
                    // DATUM is stored as yyyyMMdd. Characters 6–7, 4–5 and 0–3 rebuild it as
                    // day.month.year for the message, and NUMMER/LAUFNR identify the record.
                    wfMeldung.m_LbText.Text = string.Format(strMeldung, string.Format("{0}.{1}.{2}", WEIMPKAS.GetStr("DATUM").Substring(6, 2), WEIMPKAS.GetStr("DATUM").Substring(4, 2), WEIMPKAS.GetStr("DATUM").Substring(0, 4)), WEIMPKAS.GetStr("FILIALE"), string.Format("{0}/{1}", WEIMPKAS.GetTrim("NUMMER"), WEIMPKAS.GetTrim("LAUFNR")));
                    wfMeldung.stepIt();
                }
                //Prüfung ob Abbruch

                if (!WEIMPKAS.GetBool("GEBUCHT"))
                {
                    // listBuchIDs holds IDs that an earlier buchen call returned in
                    // listBuchWarendispVerschiebung. Those records are not handed to buchen again
                    // in this run.
                    string strID = WEIMPKAS.GetStr("ID");
                    if (!listBuchIDs.Contains(strID))
                    {
                        Wareneingang.load(strID);
                        // buchen receives the whole ID list and returns further IDs in the out
                        // list. That list is replaced on every call, and its IDs are merged into
                        // listBuchIDs below.
                        Wareneingang.buchen(listIDs, out listBuchWarendispVerschiebung, bUberschreitungDispoLTBeachten, bMonatsabschlussBeachten, bBuchungsgrenzeBeachten, bTageBeachten, bBuchungsanzahlHochsetzen);
                        foreach (string strAddID in listBuchWarendispVerschiebung)
                        {
                            if (!listBuchIDs.Contains(strAddID))
                                listBuchIDs.Add(strAddID);
                        }
                    }
                }

                if (listIDs == null)
                    WEIMPKAS.HISSkip();
            }

            WEIMPKAS.close();
            WEIMPKAS.Dispose();
            Wareneingang.Dispose();
            if(wfMeldung != null)
            {
                wfMeldung.Close();
                wfMeldung.Dispose();
            }
        }

        /// <summary>
        /// Methode zum Durchbuchen der erfassten Warenverschiebungsbuchungen.
        /// </summary>
        /// <param name="bAutoModus">Gibt an ob das Buchen automatisch (ohne GUI) im Hintergrund erfolgen soll (true) oder ob Meldungen angezeigt werden sollen (false).</param>
        /// <param name="strIniDatei">Dateiname der Ini-Datei für die BackOffice-Einstellungen.</param>
        public static void bucheWVIMPKAS(bool bAutoModus, string strIniDatei, System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            // Posts both outgoing and incoming transfers.
            bucheWVIMPKAS(bAutoModus, strIniDatei, true, true, worker, e);
        }

        /// <summary>
        /// Methode zum Durchbuchen der erfassten Warenverschiebungsbuchungen.
        /// </summary>
        /// <param name="bAutoModus">Gibt an ob das Buchen automatisch (ohne GUI) im Hintergrund erfolgen soll (true) oder ob Meldungen angezeigt werden sollen (false).</param>
        /// <param name="strIniDatei">Dateiname der Ini-Datei für die BackOffice-Einstellungen.</param>
        /// <param name="bAusgang">Gibt an ob Ausgangsbuchungen verbucht werden sollen (true) oder nicht (false).</param>
        /// <param name="bEingang">Gibt an ob Eingangsbuchungen verbucht werden sollen (true) oder nicht (false).</param>
        /// <remarks>Für volle Flexibilität analog zur Klasse AI_KasseWV mit mehr Parametern überladen!</remarks>
        public static void bucheWVIMPKAS(bool bAutoModus, string strIniDatei, bool bAusgang, bool bEingang, System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            // Without an ID list, the whole WVIMPKAS file is walked.
            bucheWVIMPKAS(bAutoModus, null, strIniDatei, bAusgang, bEingang, worker, e);
        }

        /// <summary>
        /// Methode zum Durchbuchen der erfassten Warenverschiebungsbuchungen.
        /// </summary>
        /// <param name="bAutoModus">Gibt an ob das Buchen automatisch (ohne GUI) im Hintergrund erfolgen soll (true) oder ob Meldungen angezeigt werden sollen (false).</param>
        /// <param name="strIniDatei">Dateiname der Ini-Datei für die BackOffice-Einstellungen.</param>
        /// <param name="bAusgang">Gibt an ob Ausgangsbuchungen verbucht werden sollen (true) oder nicht (false).</param>
        /// <param name="bEingang">Gibt an ob Eingangsbuchungen verbucht werden sollen (true) oder nicht (false).</param>
        /// <remarks>Für volle Flexibilität analog zur Klasse AI_KasseWV mit mehr Parametern überladen!</remarks>
        public static void bucheWVIMPKAS(bool bAutoModus, List<string> listIDs, string strIniDatei, bool bAusgang, bool bEingang, System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            //Einstellungen einlesen
            MiroRo.BackOffice.AI_BackOfficeSettings BackOfficeSettings = new AI_BackOfficeSettings(strIniDatei);
            // Reads the INI. The three stock flags come from WV_ settings, the month-closing flag
            // from VK_MonatsabschlussBeachten, the limit from WV_FehlerBuchen and the day flag
            // from WV_TageBuchen; the booking count is always raised.
            BackOfficeSettings.leseINI();
            bucheWVIMPKAS(bAutoModus, listIDs, strIniDatei, bAusgang, bEingang, 
                BackOfficeSettings.WV_UmlagerungOhneBestandBuchen, BackOfficeSettings.WV_BestaetigungAnnahmeAnforderungOhneBestandBuchen, BackOfficeSettings.WV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen,
                BackOfficeSettings.VK_MonatsabschlussBeachten, BackOfficeSettings.WV_FehlerBuchen > 0, BackOfficeSettings.WV_TageBuchen > 0, true, 
                worker, e);
        }
        public static void bucheWVIMPKAS(bool bAutoModus, List<string> listIDs, string strIniDatei, bool bAusgang, bool bEingang, bool bUmlagerungOhneBestandBuchen, bool bBestaetigungAnnahmeAnforderungOhneBestandBuchen, bool bBestaetigungAnnahmeUmlagerungOhneBestandBuchen, bool bMonatsabschlussBeachten, bool bBuchungsgrenzeBeachten, bool bTageBeachten, bool bBuchungsanzahlHochsetzen, System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            DBDatei WVIMPKAS = new DBDatei("WVIMPKAS");
            AI_KasseWV Warenverschiebung;
            // One posting timestamp serves the whole run and is passed to every buchen call.
            DateTime dtKasseDatumZeit = DateTime.Now;
            List<string> listBuchIDs = new List<string>();
            List<string> listBuchWarendispVerschiebung = new List<string>();

            if (!WVIMPKAS.isValid())
                return;

            int iGes;
            if (listIDs == null)
            {
                WVIMPKAS.select("WVIMPKAS");
                WVIMPKAS.HISTop();
                iGes = WVIMPKAS.recCount();
            }
            else
            {
                WVIMPKAS.select("WVIMPKID");
                WVIMPKAS.HISTop();
                iGes = listIDs.Count();
            }
            HISForm.Tools.AI_WaitForm wfMeldung = null;
            if (worker == null)
            {
                wfMeldung = new HISForm.Tools.AI_WaitForm("Buche Warenverschiebung", iGes + 1, 1);
                ((Control)wfMeldung).Text = "Buche Warenverschiebung";
                wfMeldung.Show();
            }

            AI_KasseWV.loadSettings(strIniDatei, true);
            Warenverschiebung = new AI_KasseWV();
            // One AI_Umlager object is shared by ref across all buchen calls and disposed at the
            // end.
            AI_Umlager buchungUmlager = new AI_Umlager();
            string strMeldung = DBCode.DBGetText(117, 6, 26);
            int iPos = 0;
            while (listIDs == null && !WVIMPKAS.eof() ||
                listIDs != null && iPos < iGes)
            {
                if (listIDs != null)
                {
                    string strSuchID;
                    bool bSatzGefunden = false;
                    while (iPos < iGes && !bSatzGefunden)
                    {
                        strSuchID = listIDs[iPos];
                        if (WVIMPKAS.HISSeek(strSuchID) == DBCode.__r4success)
                            bSatzGefunden = true;
                        else
                            iPos++;
                    }
                    if (!bSatzGefunden)
                        break;
                }
                iPos++;

                //Prüfung ob Abbruch
                if (worker != null)
                {
                    if (worker.CancellationPending == true)
                    {
                        e.Cancel = true;
                        break;
                    }
                    else
                        worker.ReportProgress(iPos * 100 / iGes, string.Format(strMeldung, string.Format("{0}.{1}.{2}", WVIMPKAS.GetStr("DATUM").Substring(6, 2), WVIMPKAS.GetStr("DATUM").Substring(4, 2), WVIMPKAS.GetStr("DATUM").Substring(0, 4)), WVIMPKAS.GetStr("FILIALE"), string.Format("{0}/{1}", WVIMPKAS.GetTrim("NUMMER"), WVIMPKAS.GetTrim("LAUFNR"))));
                }
                else if (wfMeldung != null)
                {
                    if (wfMeldung.Cancelled)
                        break;
                    wfMeldung.m_LbText.Text = string.Format(strMeldung, string.Format("{0}.{1}.{2}", WVIMPKAS.GetStr("DATUM").Substring(6, 2), WVIMPKAS.GetStr("DATUM").Substring(4, 2), WVIMPKAS.GetStr("DATUM").Substring(0, 4)), WVIMPKAS.GetStr("FILIALE"), string.Format("{0}/{1}", WVIMPKAS.GetTrim("NUMMER"), WVIMPKAS.GetTrim("LAUFNR")));
                    wfMeldung.stepIt();
                }
                //Prüfung ob Abbruch

                if (!WVIMPKAS.GetBool("GEBUCHT") &&
                    ((bAusgang && string.Compare(WVIMPKAS.GetStr("ART"), AI_KasseWV.ART_Ausgang) == 0) ||
                    (bEingang && (string.Compare(WVIMPKAS.GetStr("ART"), AI_KasseWV.ART_Eingang) == 0 || string.Compare(WVIMPKAS.GetStr("ART"), AI_KasseWV.ART_BestaetigungEingang) == 0))))
                {
                    // Only unposted records of the selected kinds get here: ART_Ausgang when
                    // bAusgang is set, and ART_Eingang or ART_BestaetigungEingang when bEingang is
                    // set.
                    string strID = WVIMPKAS.GetStr("ID");
                    if (!listBuchIDs.Contains(strID))
                    {
                        Warenverschiebung.load(strID);

                        // Uses the same exclusion list as the WE loop: IDs returned in the out
                        // list are skipped by later calls in this run.
                        Warenverschiebung.buchen(ref buchungUmlager, listIDs, out listBuchWarendispVerschiebung, dtKasseDatumZeit, bUmlagerungOhneBestandBuchen, bBestaetigungAnnahmeAnforderungOhneBestandBuchen, bBestaetigungAnnahmeUmlagerungOhneBestandBuchen, bMonatsabschlussBeachten, bBuchungsgrenzeBeachten, bTageBeachten, bBuchungsanzahlHochsetzen);
                        foreach (string strAddID in listBuchWarendispVerschiebung)
                        {
                            if (!listBuchIDs.Contains(strAddID))
                                listBuchIDs.Add(strAddID);
                        }
                    }
                }

                if (listIDs == null)
                    WVIMPKAS.HISSkip();
            }

            WVIMPKAS.close();
            WVIMPKAS.Dispose();
            Warenverschiebung.Dispose();
            buchungUmlager.Dispose();
            if (wfMeldung != null)
            {
                wfMeldung.Close();
                wfMeldung.Dispose();
            }
        }

        #region Bereinigen

        /// <summary>
        /// Methode zum Bereinigen der durchgebuchten Datensätze aus der Datei VERKFEHL.
        /// </summary>
        /// <param name="iLoeschTage">Alter in Tagen ab dem die durchgebuchten Datensätze entfernt werden sollen.</param>
        public static Int32 bereinigeVERKFEHL(bool bAutoModus, Int32 iLoeschTage)
        {
            // Runs without progress or cancel.
            return BackOffice.Misc.bereinigeVERKFEHL(bAutoModus, iLoeschTage, null, null);
        }

        /// <summary>
        /// Methode zum Bereinigen der durchgebuchten Datensätze aus der Datei VERKFEHL.
        /// </summary>
        /// <param name="iLoeschTage">Alter in Tagen ab dem die durchgebuchten Datensätze entfernt werden sollen.</param>
        /// <param name="worker">BackgroundWorker von dem aus die Methode aufgerufen werden kann.</param>
        /// <param name="e">DoWorkEventArgs für Abbrechen.</param>
        public static Int32 bereinigeVERKFEHL(bool bAutoModus, Int32 iLoeschTage, System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            int iAnzahlGeloeschteSaetze = 0;
            // Records are removed through AI_KasseVerkauf.loesche by ID rather than by a direct
            // delete on the cursor.
            AI_KasseVerkauf Verkauf = new AI_KasseVerkauf();
            DBDatei VERKFEHL = new DBDatei("VERKFEHL");
            // Returns -1 when VERKFEHL can't be opened; no message box appears in that case.
            if (!VERKFEHL.isValid())
                return -1;
            VERKFEHL.select();
            VERKFEHL.top();
            string strDatum;
            DateTime dtLoeschenWennAelterAls = DateTime.Now;
            // The cut-off is a yyyyMMdd string. With iLoeschTage 14, only posted records whose
            // BUCHDAT lies before the day 14 days ago are removed.
            dtLoeschenWennAelterAls = dtLoeschenWennAelterAls.AddDays(-1 * iLoeschTage);
            strDatum = dtLoeschenWennAelterAls.ToString("yyyyMMdd");
            int iIndex = 0, iAnz = VERKFEHL.recCount();
            while (!VERKFEHL.eof())
            {
                iIndex++;
                if (worker != null)
                {
                    //Prüfung ob Abbruch
                    if (worker.CancellationPending == true)
                    {
                        e.Cancel = true;
                        break;
                    }
                    else
                        worker.ReportProgress(iIndex * 100 / iAnz);
                    //Prüfung ob Abbruch
                }

                // Only posted records qualify; unposted ones stay whatever their age. BUCHDAT must
                // compare lower than the cut-off as a string.
                if (!VERKFEHL.deleted() &&
                    VERKFEHL.GetBool("GEBUCHT") &&
                    string.Compare(VERKFEHL.GetStr("BUCHDAT"), strDatum) < 0)
                {
                    string strID = VERKFEHL.GetStr("ID");
                    Verkauf.loesche(strID);
                    iAnzahlGeloeschteSaetze++;
                }
                VERKFEHL.skip();
            }

            // pack after the loop removes the deleted records physically, also after a cancel.
            VERKFEHL.pack();
            VERKFEHL.close();
            VERKFEHL.Dispose();
            Verkauf.Dispose();
            if (!bAutoModus)
            {
                MessageBox.Show(DBCode.DBGetText(117, 6, 12), DBCode.DBGetText(117, 6, 27), MessageBoxButtons.OK);
            }
            return iAnzahlGeloeschteSaetze;
        }

        /// <summary>
        /// Methode zum Bereinigen der durchgebuchten Datensätze aus der Datei WEIMPKAS.
        /// </summary>
        /// <param name="iLoeschTage">Alter in Tagen ab dem die durchgebuchten Datensätze entfernt werden sollen.</param>
        public static Int32 bereinigeWEIMPKAS(bool bAutoModus, Int32 iLoeschTage)
        {
            return BackOffice.Misc.bereinigeWEIMPKAS(bAutoModus, iLoeschTage, null, null);
        }

        /// <summary>
        /// Methode zum Bereinigen der durchgebuchten Datensätze aus der Datei WEIMPKAS.
        /// </summary>
        /// <param name="iLoeschTage">Alter in Tagen ab dem die durchgebuchten Datensätze entfernt werden sollen.</param>
        /// <param name="worker">BackgroundWorker von dem aus die Methode aufgerufen werden kann.</param>
        /// <param name="e">DoWorkEventArgs für Abbrechen.</param>
        public static Int32 bereinigeWEIMPKAS(bool bAutoModus, Int32 iLoeschTage, System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            int iAnzahlGeloeschteSaetze = 0;
            DBDatei WEIMPKAS = new DBDatei("WEIMPKAS");
            if (!WEIMPKAS.isValid())
                return -1;
            WEIMPKAS.select();
            WEIMPKAS.top();
            string strDatum;
            DateTime dtLoeschenWennAelterAls = DateTime.Now;
            dtLoeschenWennAelterAls = dtLoeschenWennAelterAls.AddDays(-1 * iLoeschTage);
            strDatum = dtLoeschenWennAelterAls.ToString("yyyyMMdd");
            int iIndex = 0, iAnz = WEIMPKAS.recCount();
            while (!WEIMPKAS.eof())
            {
                iIndex++;
                if (worker != null)
                {
                    //Prüfung ob Abbruch
                    if (worker.CancellationPending == true)
                    {
                        e.Cancel = true;
                        break;
                    }
                    else
                        worker.ReportProgress(iIndex * 100 / iAnz);
                    //Prüfung ob Abbruch
                }

                // The lock is taken inside the condition, so a record that can't be locked is
                // skipped rather than waited on.
                if (!WEIMPKAS.deleted() &&
                    WEIMPKAS.GetBool("GEBUCHT") &&
                    string.Compare(WEIMPKAS.GetStr("BUCHDAT"), strDatum) < 0 &&
                    WEIMPKAS.HISLock())
                {
                    WEIMPKAS.LoeschSatz();
                    WEIMPKAS.unlock();
                    iAnzahlGeloeschteSaetze++;
                }
                WEIMPKAS.skip();
            }

            WEIMPKAS.pack();
            WEIMPKAS.close();
            WEIMPKAS.Dispose();
            if (!bAutoModus)
            {
                MessageBox.Show(DBCode.DBGetText(117, 6, 12), DBCode.DBGetText(117, 6, 28), MessageBoxButtons.OK);
            }
            return iAnzahlGeloeschteSaetze;
        }

        /// <summary>
        /// Methode zum Bereinigen der durchgebuchten Datensätze aus der Datei WVIMPKAS.
        /// </summary>
        /// <param name="iLoeschTage">Alter in Tagen ab dem die durchgebuchten Datensätze entfernt werden sollen.</param>
        public static Int32 bereinigeWVIMPKAS(bool bAutoModus, Int32 iLoeschTage)
        {
            return BackOffice.Misc.bereinigeWVIMPKAS(bAutoModus, iLoeschTage, null, null);
        }

        /// <summary>
        /// Methode zum Bereinigen der durchgebuchten Datensätze aus der Datei WVIMPKAS.
        /// </summary>
        /// <param name="iLoeschTage">Alter in Tagen ab dem die durchgebuchten Datensätze entfernt werden sollen.</param>
        /// <param name="worker">BackgroundWorker von dem aus die Methode aufgerufen werden kann.</param>
        /// <param name="e">DoWorkEventArgs für Abbrechen.</param>
        public static Int32 bereinigeWVIMPKAS(bool bAutoModus, Int32 iLoeschTage, System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            int iAnzahlGeloeschteSaetze = 0;
            DBDatei WVIMPKAS = new DBDatei("WVIMPKAS");
            if (!WVIMPKAS.isValid())
                return -1;
            WVIMPKAS.select();
            WVIMPKAS.top();
            string strDatum;
            DateTime dtLoeschenWennAelterAls = DateTime.Now;
            dtLoeschenWennAelterAls = dtLoeschenWennAelterAls.AddDays(-1 * iLoeschTage);
            strDatum = dtLoeschenWennAelterAls.ToString("yyyyMMdd");
            int iIndex = 0, iAnz = WVIMPKAS.recCount();
            while (!WVIMPKAS.eof())
            {
                iIndex++;
                if (worker != null)
                {
                    //Prüfung ob Abbruch
                    if (worker.CancellationPending == true)
                    {
                        e.Cancel = true;
                        break;
                    }
                    else
                        worker.ReportProgress(iIndex * 100 / iAnz);
                    //Prüfung ob Abbruch
                }

                // Uses the same rule as WEIMPKAS: the record must be posted, its BUCHDAT must be
                // before the cut-off, and it must be lockable.
                if (!WVIMPKAS.deleted() &&
                    WVIMPKAS.GetBool("GEBUCHT") &&
                    string.Compare(WVIMPKAS.GetStr("BUCHDAT"), strDatum) < 0 &&
                    WVIMPKAS.HISLock())
                {
                    WVIMPKAS.LoeschSatz();
                    WVIMPKAS.unlock();
                    iAnzahlGeloeschteSaetze++;
                }
                WVIMPKAS.skip();
            }

            WVIMPKAS.pack();
            WVIMPKAS.close();
            WVIMPKAS.Dispose();

            if (!bAutoModus)
            {
                MessageBox.Show(DBCode.DBGetText(117, 6, 12), DBCode.DBGetText(117, 6, 29), MessageBoxButtons.OK);
            }
            return iAnzahlGeloeschteSaetze;
        }

        #endregion

        #region Rechenprogramme

        /// <summary>
        /// Methode zur Berechnung des Misch-EK aller Artikel (durchgeführt am Ende des Backoffice-Modus).
        /// </summary>
        /// <param name="bAutoModus">Gibt an ob das Buchen automatisch (ohne GUI) im Hintergrund erfolgen soll (true) oder ob Meldungen angezeigt werden sollen (false).</param>
        /// <param name="strDatumZeitVon">Übergabeparameter mit dem Datum der letzten Ausführung. Parameter wird nicht geändert.</param>
        /// <returns>Return-Wert: Anzahl aktualisierter Sätze, -1 bei Fehler.</returns>
        public static int berechneMischEK(bool bAutoModus, string strDatumZeitVon)
        {
            // Runs with a wait form instead of a worker.
            return berechneMischEK(bAutoModus, strDatumZeitVon, null, null);
        }

        /// <summary>
        /// Methode zur Berechnung des Misch-EK aller Artikel (durchgeführt am Ende des Backoffice-Modus).
        /// </summary>
        /// <param name="bAutoModus">Gibt an ob das Buchen automatisch (ohne GUI) im Hintergrund erfolgen soll (true) oder ob Meldungen angezeigt werden sollen (false).</param>
        /// <param name="strDatumZeitVon">Übergabeparameter mit dem Datum der letzten Ausführung. Parameter wird nicht geändert.</param>
        /// <returns>Return-Wert: Anzahl aktualisierter Sätze, -1 bei Fehler.</returns>
        public static int berechneMischEK(bool bAutoModus, string strDatumZeitVon, System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            int iAnzahlAktualisiert = 0;

            string strIArtNr = string.Empty;
            bool bAktualisieren = false;
            int iVonSek = 0;
            // Debug logging is switched on by the global INI value Debug/MischEK being 1 and
            // writes to a daily file under the SCHUH debug folder.
            bool bLOG = MiroRoNET.GetIniGlobal("Debug", "MischEK", 0) == 1;
            string strPfadLOG = "";
            if (bLOG)
            {
                strPfadLOG = DBCode.GetSCHUH() + "Debug\\HISXChangeMaster\\MischEK_" + System.DateTime.Now.ToString("yyyyMMdd") + ".txt";
            }

            //Neues AI_Artikel-Objekt
            DBDatei ARTIKEL = new DBDatei("ARTIKEL");
            DBDatei ARTDAT = null;
            AI_Artikel artikel = new AI_Artikel();

            HISForm.Tools.AI_WaitForm wfMeldung = null;

            // ARTIKEL is walked in IARTNR order, and a deleted first record is skipped once.
            if (ARTIKEL.isValid())
            {
                ARTIKEL.select("IARTNR");
                ARTIKEL.top();
                if (ARTIKEL.deleted())
                    ARTIKEL.HISSkip();
                
            }

            // strDatumZeitVon is expected as 14 digits yyyyMMddHHmmss. It is turned into seconds
            // since the fixed reference date in the code, the scale compared with ARTDAT.GetAZ().
            if (strDatumZeitVon != string.Empty)
            {
                try
                {
                    DateTime dtVon = new DateTime(Convert.ToInt32(strDatumZeitVon.Substring(0, 4)), Convert.ToInt32(strDatumZeitVon.Substring(4, 2)), Convert.ToInt32(strDatumZeitVon.Substring(6, 2)), Convert.ToInt32(strDatumZeitVon.Substring(8, 2)), Convert.ToInt32(strDatumZeitVon.Substring(10, 2)), Convert.ToInt32(strDatumZeitVon.Substring(12, 2)));
                    // A parse error or an Int32 overflow is swallowed and leaves iVonSek at 0,
                    // which makes the run cover every article.
                    iVonSek = Convert.ToInt32(dtVon.Subtract(new DateTime(1992, 1, 1)).TotalSeconds);
                }
                catch
                {
                }
                // ARTDAT is needed only for the change filter, so it is opened only when a
                // positive start time exists.
                if (iVonSek > 0)
                {
                    ARTDAT = new DBDatei("ARTDAT");
                    if (ARTDAT.isValid())
                    {
                        ARTDAT.select("ARTDAT");
                    }
                }
                else
                    ARTDAT = null;
            }

            // With iVonSek 0, ARTDAT may be null; the short-circuit keeps it from being touched.
            if (ARTIKEL.isValid() &&
                (iVonSek == 0 || ARTDAT.isValid()))
            {
                int iPos = 0, iGes = ARTIKEL.recCount();
                // The wait form appears only when no worker is given.
                if (worker == null)
                {
                    wfMeldung = new HISForm.Tools.AI_WaitForm("Misch-EK-Berechnung", iGes + 1, 1);
                    ((Control)wfMeldung).Text = "Berechne Misch-EK";
                    wfMeldung.Show();
                }
                while (!ARTIKEL.eof())
                {
                    strIArtNr = ARTIKEL.GetStr("IARTNR");
                    iPos++;
                    if (worker != null)
                    {
                        //Prüfung ob Abbruch
                        if (worker.CancellationPending == true)
                        {
                            e.Cancel = true;
                            // A cancel resets the count to 0, so the caller can't tell how many
                            // articles were already recalculated.
                            iAnzahlAktualisiert = 0;
                            break;
                        }
                        else
                            worker.ReportProgress(iPos * 100 / iGes, strIArtNr);
                    }
                    else if (wfMeldung!=null)
                    {
                        //Prüfung ob Abbruch
                        if (wfMeldung.Cancelled)
                        {
                            iAnzahlAktualisiert = 0;
                            break;
                        }
                        wfMeldung.m_LbText.Text = strIArtNr;
                        wfMeldung.stepIt();
                    }

                    // Without a start time every article is updated. Otherwise the article's
                    // ARTDAT records are scanned until one has an AZ value at or after the start.
                    bAktualisieren = iVonSek == 0;
                    if (!bAktualisieren)
                    {
                        ARTDAT.HISSeek(strIArtNr);
                        while (!bAktualisieren && ARTDAT.GetStr("IARTNR") == strIArtNr && !ARTDAT.eof())
                        {
                            bAktualisieren = ARTDAT.GetAZ() >= iVonSek;
                            if (!bAktualisieren)
                                ARTDAT.HISSkip();
                        }
                    }
                        
                    // Only articles that load and are valid are counted and recalculated.
                    if (bAktualisieren && artikel.loadWithIArtNr(strIArtNr) && artikel.istGueltig())
                    {
                        iAnzahlAktualisiert++;

                        if (bLOG)
                        {
                            DBCode.Write_Prot("Start IArtNr " + strIArtNr, strPfadLOG, true);
                        }

                        artikel.BerechMischEK();
                        
                        if (bLOG)
                        {
                            DBCode.Write_Prot("Ende IArtNr " + strIArtNr, strPfadLOG, true);
                        }
                    }
                    ARTIKEL.skip();
                }
            }
            else
                iAnzahlAktualisiert = -1;

            if(ARTIKEL!= null)
            {
                if(ARTIKEL.isValid())
                    ARTIKEL.close();
                ARTIKEL.Dispose();
            }
            if(ARTDAT!= null)
            {
                if(ARTDAT.isValid())
                    ARTDAT.close();
                ARTDAT.Dispose();
            }
            artikel.Dispose();
            if(wfMeldung!=null)
            {
                wfMeldung.Close();
                wfMeldung.Dispose();
            }
            // The message title tells whether all articles or only changed ones were processed.
            if (!bAutoModus)
            {
                if (iVonSek == 0)
                {
                    MessageBox.Show(DBCode.DBGetText(117, 6, 12), DBCode.DBGetText(117, 6, 39), MessageBoxButtons.OK);
                }
                else
                {
                    MessageBox.Show(DBCode.DBGetText(117, 6, 12), DBCode.DBGetText(117, 6, 40), MessageBoxButtons.OK);
                }
            }
            return iAnzahlAktualisiert;
        }

        /// <summary>
        /// Methode zur Korrektur von Artikeln mit Minusbestand.
        /// </summary>
        /// <param name="bAutoModus">Gibt an ob das Buchen automatisch (ohne GUI) im Hintergrund erfolgen soll (true) oder ob Meldungen angezeigt werden sollen (false).</param>
        /// <param name="listHersteller">Übergabeparameter mit den zu bearbeitenden Herstellern (alle: leer lassen).</param>
        /// <param name="strDatumZeitVon">Übergabeparameter mit dem Datum der letzten Bestandsänderung (zum Filtern auf geänderte Artikel). Parameter wird nicht geändert.</param>
        /// <returns>int: Anzahl aktualisierter Sätze, negativ bei Fehler oder Abbruch.</returns>
        public static int korrigiereMinusBestand(bool bAutoModus, List<int> listHersteller, string strDatumZeitVon)
        {
            int iAnzahlAktualisiert = 0;
            bool bAktualisieren = false;
            int iVonSek = 0;
            // Number of size slots checked per ARTDAT record, from BGR1 up to this value.
            int iMaxGG = AI_Einstellungen.MaxGroesse;
            bool bLOG = MiroRoNET.GetIniGlobal("Debug", "KorrekturMinusBestand", 0) == 1;
            string strPfadLOG = "";
            if (bLOG)
            {
                strPfadLOG = DBCode.GetSCHUH() + "Debug\\HISXChangeMaster\\KorrekturMinusBestand_" + System.DateTime.Now.ToString("yyyyMMdd") + ".txt";
            }
            HISForm.Tools.AI_WaitForm wfMeldung = null;
            DBDatei ARTIKEL = null;
            DBDatei ARTDAT = null;
            MiroRo.Artikel.AI_Artikel artikel = null;

            // The empty catch ends the run quietly on any exception and returns the count reached
            // so far. The finally closes both files, the article and the wait form on every path,
            // including the early returns.
            try
            {
                ARTIKEL = new DBDatei("ARTIKEL");
                // Returns -1 when ARTIKEL can't be opened and -2 when ARTDAT can't be; the finally
                // still releases whatever was opened.
                if (!ARTIKEL.isValid())
                    return -1;
                ARTIKEL.select("IARTNR");
                ARTIKEL.top();
                if (ARTIKEL.deleted())
                    ARTIKEL.HISSkip();
                ARTDAT = new DBDatei("ARTDAT");
                if (!ARTDAT.isValid())
                    return -2;
                ARTDAT.select("ARTDAT");

                if (strDatumZeitVon != string.Empty)
                {
                    // Parses as in berechneMischEK. A bad value leaves iVonSek at 0, and with 0
                    // every ARTDAT record passes the AZ test below.
                    try
                    {
                        DateTime dtVon = new DateTime(Convert.ToInt32(strDatumZeitVon.Substring(0, 4)), Convert.ToInt32(strDatumZeitVon.Substring(4, 2)), Convert.ToInt32(strDatumZeitVon.Substring(6, 2)), Convert.ToInt32(strDatumZeitVon.Substring(8, 2)), Convert.ToInt32(strDatumZeitVon.Substring(10, 2)), Convert.ToInt32(strDatumZeitVon.Substring(12, 2)));
                        iVonSek = Convert.ToInt32(dtVon.Subtract(new DateTime(1992, 1, 1)).TotalSeconds);
                    }
                    catch
                    {
                    }
                }

                artikel = new MiroRo.Artikel.AI_Artikel();
                string listeArtikelNr = "";

                // The wait form is shown even in automatic mode and is the only way to cancel.
                wfMeldung = new HISForm.Tools.AI_WaitForm();
                wfMeldung.m_ProgressBar.Style = ProgressBarStyle.Continuous;
                ((Control)wfMeldung).Text = "Korrigiere Minusbestände";
                wfMeldung.Show();
                wfMeldung.setRange(0, Math.Max(ARTIKEL.recCount(), 1), 1);
                wfMeldung.setWaitStep(ARTIKEL.recCount(), 5000);
                wfMeldung.Value = wfMeldung.Minimum;
                wfMeldung.BringToFront();
                while (!ARTIKEL.eof())
                {
                    if (wfMeldung.Cancelled)
                    {
                        // A cancel returns -9, in line with the rule that negative results mean
                        // error or abort.
                        iAnzahlAktualisiert = -9;
                        break;
                    }
                    // The label shows the article handled in the previous round, because
                    // listeArtikelNr is updated further down.
                    wfMeldung.m_LbText.Text = listeArtikelNr;
                    wfMeldung.stepItOnWaitStep();
                    // Manufacturer filter: with a non-empty list, articles whose LIEFERANT isn't
                    // listed are skipped. A null or empty list keeps all articles.
                    if (listHersteller != null && listHersteller.Count > 0 &&
                        !listHersteller.Contains(ARTIKEL.GetInt("LIEFERANT")))
                    {
                        ARTIKEL.HISSkip();
                        continue;
                    }

                    bAktualisieren = false;
                    listeArtikelNr = ARTIKEL.GetStr("IARTNR");
                    ARTDAT.HISSeek(listeArtikelNr);
                    // An article qualifies when any of its ARTDAT records, changed at or after the
                    // start time, has a negative stock in one of the size slots. The for loop
                    // stops at the first negative slot and the while loop at the first qualifying
                    // record.
                    while (!bAktualisieren && ARTDAT.GetStr("IARTNR") == listeArtikelNr && !ARTDAT.eof())
                    {
                        if (ARTDAT.GetAZ() >= iVonSek)
                        {
                            for (int i = 1; i <= iMaxGG; i++)
                            {
                                if (ARTDAT.GetInt(string.Format("BGR{0}", i)) < 0)
                                {
                                    bAktualisieren = true;
                                    break;
                                }
                            }
                        }
                        if (!bAktualisieren)
                            ARTDAT.HISSkip();
                    }

                    if (bAktualisieren && artikel.loadWithIArtNr(listeArtikelNr) && artikel.istGueltig())
                    {
                        iAnzahlAktualisiert++;

                        if (bLOG)
                        {
                            DBCode.Write_Prot("Start IArtNr " + listeArtikelNr, strPfadLOG, true);
                        }

                        // The correction itself is done by the article object.
                        artikel.korrigiereMinusBestand();

                        if (bLOG)
                        {
                            DBCode.Write_Prot("Ende IArtNr " + listeArtikelNr, strPfadLOG, true);
                        }
                    }
                    ARTIKEL.skip();
                }
            }
            catch { }
            finally
            {
                if (ARTIKEL != null)
                {
                    if (ARTIKEL.isValid())
                        ARTIKEL.close();
                    ARTIKEL.Dispose();
                }
                if (ARTDAT != null)
                {
                    if (ARTDAT.isValid())
                        ARTDAT.close();
                    ARTDAT.Dispose();
                }
                if (artikel != null)
                    artikel.Dispose();

                if (wfMeldung != null)
                {
                    wfMeldung.Close();
                    wfMeldung.Dispose();
                }
            }

            if (!bAutoModus)
            {
                if (iVonSek == 0)
                {
                    MessageBox.Show(DBCode.DBGetText(117, 6, 12), "Korrektur Minusbestand (für alle Artikel)", MessageBoxButtons.OK);
                }
                else
                {
                    MessageBox.Show(DBCode.DBGetText(117, 6, 12), "Korrektur Minusbestand (für Artikel mit Bestandsänderung)", MessageBoxButtons.OK);
                }
            }
            return iAnzahlAktualisiert;
        }

        #endregion

        /// <summary>
        /// Methode zur automatischen Erledigung offener Anforderungs-Warenverschiebungen, die gewisse Kriterien erfüllen. Die Erledigungen werden in Protokolldateien festgehalten.
        /// </summary>
        /// <param name="bAutoModus">Gibt an ob das Buchen automatisch (ohne GUI) im Hintergrund erfolgen soll (true) oder ob Meldungen angezeigt werden sollen (false).</param>
        /// <param name="iTageErfasst">Vor wieviel Tagen die Warenverschiebung spätestens erfasst worden sein muss, um für das automatische Erledigen potentiell in Frage zu kommen (0: sofort).</param>
        /// <returns>Die Anzahl der erledigten Vorgänge.</returns>
        public static Int32 erledigeWVSalamander(bool bAutoModus, Int32 iTageErfasst, AI_BackOfficeSettings BackOfficeSettings,
            System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            bool bMitBestand, bUnterwegs, bHaendischErledigen;
            string sMandantVon = "";
            string sMandantNach = "";
            Int32 iAnzahlErledigt = 0;
            // Starting day limits. Each valid source branch overwrites them with its client's
            // settings, and a transfer with an invalid source branch is never completed because
            // its client stays empty.
            int iTageOhneAusgang = 10;
            int iTageMitAusgang = 60;
            int iTageMaxFrist = 0;
            int iGroessenAnzahl = MiroRo.Misc.AI_Einstellungen.MaxGroesse;

            DateTime dtJetzt = DateTime.Now;

            //Kleinste positive Frist aller Mandanten ermitteln (sonst 0)
            foreach (string strMandant in BackOfficeSettings.Mandanten)
            {
                // Keeps the smallest positive value; zero or negative entries never replace a
                // positive one. For 0, 20, 10 the value goes 0, 20, 10, while 0 and -5 leave it at
                // 0.
                int iTag = BackOfficeSettings.getWV_AutoErlAnfOhneAusgangTage(strMandant);
                if (iTag <= 0 || iTageMaxFrist <= 0)
                    iTageMaxFrist = Math.Max(iTag, iTageMaxFrist);
                else
                    iTageMaxFrist = Math.Min(iTag, iTageMaxFrist);
            }

            MiroRo.Artikel.AI_Artikel arti = new AI_Artikel();
            MiroRo.Umlagern.AI_Umlager myUmlager = new AI_Umlager();
            
            MiroRo.Umlagern.AI_Umlager.SWVFilter Filter = new AI_Umlager.SWVFilter();

            // The filter takes only requests that are open, partly done or underway, printed or
            // not. Auto transfers join only when AI_Einstellungen.AutoUml() is false.
            Filter.m_bArtAnforder = true;
            // Auto-WVs filtern wichtig wenn Auto-WVs nicht automatisch erledigt werden
            Filter.m_bArtAuto = !AI_Einstellungen.AutoUml();

            Filter.m_bArtKasse = false;
            Filter.m_bArtRekla = false;
            Filter.m_bArtUmlager = false;
            Filter.m_bArtWarenein = false;
            Filter.m_bStatErledigt = false;
            Filter.m_bStatFehler = false;
            Filter.m_bStatOffen = true;
            Filter.m_bStatStorn = false;
            Filter.m_bStatTeilErl = true;
            Filter.m_bStatUnterwegs = true;

            //Wenn Tage erfasst = 0, dann zurück bis 01.01.2000
            if (iTageErfasst == 0)
            {
                Filter.m_dtErfVon = new DateTime(2000, 1, 1);
            }
            else
            {
                Filter.m_dtErfVon = DateTime.Now.AddDays(-1 * iTageErfasst);
            }

            // The upper entry date lies iTageMaxFrist days in the future, so with a limit of 0 it
            // is simply now.
            Filter.m_dtErfBis = DateTime.Now.AddDays(iTageMaxFrist);

            Filter.m_bLiefGedruckt = true;
            Filter.m_bLiefNichtGedruckt = true;

            List<AI_Umlager.SVerschiebungen> listVerschiebungen = myUmlager.getVerschiebungen(Filter, true);
            string strDatum;
            int iPos = 0, iGes = listVerschiebungen.Count();
            foreach (AI_Umlager.SVerschiebungen Item in listVerschiebungen)
            {
                iPos++;

                //Prüfung ob Abbruch
                if (worker.CancellationPending == true)
                {
                    // worker is dereferenced without a null check, so this method must run with a
                    // BackgroundWorker.
                    e.Cancel = true;
                    break;
                }
                else
                    worker.ReportProgress(iPos * 100 / iGes, Item.m_strIArtNr + Item.m_strVerSchi_Nr);
                //Prüfung ob Abbruch

                strDatum = Item.m_strDatum.Substring(6, 4) + Item.m_strDatum.Substring(3, 2) + Item.m_strDatum.Substring(0, 2);

                // strDatum, built just above, turns the transfer date from dd.MM.yyyy into
                // yyyyMMdd for string comparison: characters 6–9 give the year, 3–4 the month, 0–1
                // the day.
                bMitBestand = false;
                bUnterwegs = false;
                bHaendischErledigen = false;

                // Scans the size slots for any remaining stock in m_vIst and any quantity in
                // m_vUnterwegs, and stops once both are found.
                for (int i = 0; i < iGroessenAnzahl; i++)
                {
                    if (Item.m_vIst[i] > 0)
                        bMitBestand = true;
                    if (Item.m_vUnterwegs[i] > 0)
                        bUnterwegs = true;

                    if (bMitBestand && bUnterwegs)
                        break;
                }
                sMandantVon = string.Empty;
                using (MiroRo.Basisdaten.AI_Filiale fil = AI_Filiale.getObject(Item.m_strVonFil))
                {
                    if (fil.istGueltig())
                    {
                        sMandantVon = fil.getMandant();
                        iTageOhneAusgang = BackOfficeSettings.getWV_AutoErlAnfOhneAusgangTage(sMandantVon);
                        iTageMitAusgang = BackOfficeSettings.getWV_AutoErlAnfMitAusgangTage(sMandantVon);
                    }
                }
                sMandantNach = string.Empty;
                using (MiroRo.Basisdaten.AI_Filiale fil = AI_Filiale.getObject(Item.m_strNachFil))
                {
                    if (fil.istGueltig())
                        sMandantNach = fil.getMandant();
                }
                // With no stock and nothing underway, age is measured from the transfer date
                // against iTageOhneAusgang; otherwise from the first outgoing date against
                // iTageMitAusgang. With a 10-day limit, a request entered 11 days ago compares
                // lower than the cut-off and is completed.
                if (!bMitBestand && !bUnterwegs)
                {
                    if (string.Compare(strDatum, dtJetzt.AddDays(-1 * iTageOhneAusgang).ToString("yyyyMMdd")) < 0)
                        bHaendischErledigen = true;
                }
                else
                {
                    if (string.Compare(Item.m_strErstesAusgangsdatum.Substring(6, 4) + Item.m_strErstesAusgangsdatum.Substring(3, 2) + Item.m_strErstesAusgangsdatum.Substring(0, 2), dtJetzt.AddDays(-1 * iTageMitAusgang).ToString("yyyyMMdd")) < 0)
                            bHaendischErledigen = true;
                }
                    
                // Completion needs a client for both branches and a successful
                // erledigeOffeneAnforderung call, whose key is the article number plus the
                // transfer number. The call isn't made when an earlier condition fails.
                if (bHaendischErledigen && sMandantVon != string.Empty && sMandantNach != string.Empty && 
                    myUmlager.erledigeOffeneAnforderung(Item.m_strIArtNr + Item.m_strVerSchi_Nr))
                {
                    iAnzahlErledigt++;
                    // bBackoff2 is true when source and target belong to different clients; the
                    // target client then gets its own copy of each entry.
                    bool bBackoff2 = string.Compare(sMandantNach, sMandantVon) != 0;
                    arti.loadWithIArtNr(Item.m_strIArtNr);

                    // Each entry below is written to the source client folder, to client "00"
                    // through the branch-less overload, and to the target client when that client
                    // differs.
                    if (bHaendischErledigen && !bMitBestand && !bUnterwegs)
                    {
                        AI_BackofficeFehlermeldung Fehlermeldung = new AI_BackofficeFehlermeldung(117, 2, 83);
                        schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, sMandantVon, "", Fehlermeldung);
                        schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, "", Fehlermeldung);
                        if (bBackoff2)
                            schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, sMandantNach, "", Fehlermeldung);
                    }
                    else if (bMitBestand)
                    {
                        AI_BackofficeFehlermeldung Fehlermeldung = new AI_BackofficeFehlermeldung(117, 2, 84);
                        schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, sMandantVon, "", Fehlermeldung);
                        schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, "", Fehlermeldung);
                        if (bBackoff2)
                            schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, sMandantNach, "", Fehlermeldung);
                    }

                    // The same detail block follows either case: branches and masked article
                    // number; then the branches again or date, time and first outgoing date; then
                    // one line per size still underway. The block ends with an empty line.
                    if ((bHaendischErledigen && !bMitBestand && !bUnterwegs) || bMitBestand)
                    {
                        AI_BackofficeFehlermeldung Fehlermeldung = new AI_BackofficeFehlermeldung(117, 2, 85, Item.m_strVonFil, Item.m_strNachFil, AI_Einstellungen.ArtikelMitMaske(arti.getArtikel_Nr()));
                        schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, sMandantVon, "", Fehlermeldung);
                        schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, "", Fehlermeldung);
                        if (bBackoff2)
                            schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, sMandantNach, "", Fehlermeldung);

                        if (!bMitBestand && !bUnterwegs)
                            Fehlermeldung = new AI_BackofficeFehlermeldung(117, 2, 86, Item.m_strVonFil, Item.m_strNachFil, "");
                        else
                            Fehlermeldung = new AI_BackofficeFehlermeldung(117, 2, 88, Item.m_strDatum, Item.m_strZeit, Item.m_strErstesAusgangsdatum);
                        schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, sMandantVon, "", Fehlermeldung);
                        schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, "", Fehlermeldung);
                        if (bBackoff2)
                            schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, sMandantNach, "", Fehlermeldung);

                        for (int i = 0; i < iGroessenAnzahl; i++)
                        {
                            if (Item.m_vUnterwegs[i] > 0)
                            {
                                // Size names come from the article's size list at the same slot
                                // index.
                                Fehlermeldung = new AI_BackofficeFehlermeldung(117, 2, 82, arti.getGroeBezAll()[i], string.Format("{0}", Item.m_vUnterwegs[i]));
                                schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, sMandantVon, "", Fehlermeldung);
                                schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, "", Fehlermeldung);
                                if (bBackoff2)
                                    schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, sMandantNach, "", Fehlermeldung);
                            }
                        }

                        // An empty text writes a blank line, which separates entries in the source
                        // client's file and the "00" file.
                        schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, sMandantVon, "", ""); schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, "00", "", "");
                        if (bBackoff2)
                            schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, sMandantNach, "", "");
                    }
                    // When goods are underway, an extra block goes to the source branch subfolder
                    // and to "00". Here the article number is written unmasked, and the per-size
                    // lines use a different text entry.
                    if (bUnterwegs)
                    {
                        AI_BackofficeFehlermeldung Fehlermeldung = new AI_BackofficeFehlermeldung(117, 2, 87);
                        schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, sMandantVon, Item.m_strVonFil, Fehlermeldung); 
                        schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, "", Fehlermeldung);

                        Fehlermeldung = new AI_BackofficeFehlermeldung(117, 2, 85, Item.m_strVonFil, Item.m_strNachFil, arti.getArtikel_Nr());
                        schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, sMandantVon, Item.m_strVonFil, Fehlermeldung);
                        schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, "", Fehlermeldung);

                        Fehlermeldung = new AI_BackofficeFehlermeldung(117, 2, 88, Item.m_strDatum, Item.m_strZeit, Item.m_strErstesAusgangsdatum);
                        schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, sMandantVon, Item.m_strVonFil, Fehlermeldung);
                        schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, "", Fehlermeldung);

                        for (int i = 0; i < iGroessenAnzahl; i++)
                        {
                            if (Item.m_vUnterwegs[i] > 0)
                            {
                                Fehlermeldung = new AI_BackofficeFehlermeldung(117, 2, 81, arti.getGroeBezAll()[i], string.Format("{0}", Item.m_vUnterwegs[i]));
                                schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, sMandantVon, Item.m_strVonFil, Fehlermeldung);
                                schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, "", Fehlermeldung);
                            }
                        }
                        schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, sMandantVon, Item.m_strVonFil, ""); schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoErledigungWV, dtJetzt, "00", "", "");
                    }
                }
            }

            myUmlager.Dispose();
            arti.Dispose();

            if (!bAutoModus)
            {
                MessageBox.Show(DBCode.DBGetText(117, 6, 12), DBCode.DBGetText(117, 6, 29), MessageBoxButtons.OK);
            }
            return iAnzahlErledigt;
        }

        /// <summary>
        /// Methode zur Erzeugung einer PDF-Datei der Preisänderung und Produktdaten auf Artikelbasis. Dafür wird je Filiale eine PDF-Datei unter dem Pfad DBCode.GetDBF() + "XChange\\PDFOut\\" erzeugt und gedruckt.
        /// </summary>
        /// <param name="bAutoModus">Gibt an ob das Buchen automatisch (ohne GUI) im Hintergrund erfolgen soll (true) oder ob Meldungen angezeigt werden sollen (false).</param>
        /// <param name="iTage">Anzahl der Tageunterschiede zur Erzeugung der Preisänderungsdatei (0: erzeuge für gesamten Datensatz).</param>
        /// <param name="bNurARTDAT">Der PDF-Report soll nur Artikel enthalten, die auch in der ARTDAT für die Filiale vorhanden sind.</param>
        /// <param name="bNurMitBestand">Der PDF-Report soll nur Artikel enthalten, die min. eine Größe mit einem Bestand haben.</param>
        /// <returns>0 => kein Fehler, ansonsten eine negative Zahl.</returns>
        public static Int32 erzeugePreisaenderungPDF(bool bAutoModus, Int32 iTage, bool bNurARTDAT, bool bNurMitBestand)
        {
            // Result codes: 0 on success, -1 and -2 when a temporary table can't be created, -3
            // without RED_VK, -4 without ARTDAT, -5 when no till has document dispatch.
            Int32 iErg = 0;
            int iAnzFil;
            // Branch numbers are sized after the NUMMER field of FILIALEN.
            iAnzFil = TaldeVik.DBCode.DBGetFeldLen("FILIALEN", "NUMMER");
            bool bLagerortOverwrite;
            int iAnzGr;
            bool bFedasOverride;
            // These settings shape the report table: the wider storage location field, the number
            // of size slots and the extended group texts.
            using (MiroRo.Misc.AI_Einstellungen Einstellungen = new MiroRo.Misc.AI_Einstellungen())
            {
                bLagerortOverwrite = Einstellungen.getLagerortErweitert();
                iAnzGr = Einstellungen.getMaxGroesse();
                bFedasOverride = Einstellungen.getFedas();
            }
            int iAnzWar = MiroRo.Misc.AI_Einstellungen.MaxStellenWarengruppen;

            // ----------------------------
            // Verzeichnisstruktur anlegen
            // ----------------------------
            string strTempDir = DBCode.GetDBF() + "XChange\\";
            // XChange\PDFOut is created up front; per-branch subfolders are added when a branch's
            // PDF is written.
            if (!Directory.Exists(strTempDir))
                Directory.CreateDirectory(strTempDir);
            strTempDir = strTempDir + "PDFOut\\";
            if (!Directory.Exists(strTempDir))
                Directory.CreateDirectory(strTempDir);

            DBDatei ARTIKEL = new DBDatei("ARTIKEL");
            // Column layout shared by both temporary tables. Many widths are taken from the live
            // ARTIKEL and LIEFERER fields so copied values fit.
            FIELD4INFONet[] listFelder = new FIELD4INFONet[] { new FIELD4INFONet("IARTNR", 'C', Convert.ToUInt16(6), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("FILIALE", 'C', Convert.ToUInt16(iAnzFil), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("ARTIKEL_NR", 'C', Convert.ToUInt16(ARTIKEL.GetFeldLen("ARTIKEL_NR")), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("FABARTNR", 'C', Convert.ToUInt16(ARTIKEL.GetFeldLen("LIEF_NR")), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("GRUNDART", 'C', Convert.ToUInt16(ARTIKEL.GetFeldLen("GRUNDART")), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("ZUSATZ", 'C', Convert.ToUInt16(ARTIKEL.GetFeldLen("ZUS_TEXT")), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("BEZEICH", 'C', Convert.ToUInt16(ARTIKEL.GetFeldLen("BEZEICH")), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("FARBE", 'N', Convert.ToUInt16(ARTIKEL.GetFeldLen("FARBE")), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("FARBTEXT", 'C', Convert.ToUInt16(40), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("FARBZUS", 'C', Convert.ToUInt16(40), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("FORM", 'N', Convert.ToUInt16(ARTIKEL.GetFeldLen("FORM")), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("FORMTEXT", 'C', Convert.ToUInt16(40), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("FORMZUS", 'C', Convert.ToUInt16(40), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("MATERIAL", 'N', Convert.ToUInt16(ARTIKEL.GetFeldLen("MATERIAL")), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("MATTEXT", 'C', Convert.ToUInt16(40), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("MATZUS", 'C', Convert.ToUInt16(40), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("WEITE", 'N', Convert.ToUInt16(ARTIKEL.GetFeldLen("WEITE")), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("WEITTEXT", 'C', Convert.ToUInt16(40), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("LIEFNAME", 'C', Convert.ToUInt16(DBCode.DBGetFeldLen("LIEFERER", "NAME1")), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("LIEFNR", 'N', Convert.ToUInt16(ARTIKEL.GetFeldLen("LIEFERANT")), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("LIEFZUS", 'C', Convert.ToUInt16(DBCode.DBGetFeldLen("LIEFERER", "ZUSATZ")), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("KATNR", 'C', Convert.ToUInt16(ARTIKEL.GetFeldLen("KAT_NR")), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("SIGNAL1", 'C', Convert.ToUInt16(ARTIKEL.GetFeldLen("KENNNR")), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("SIGNAL2", 'C', Convert.ToUInt16(ARTIKEL.GetFeldLen("SIGNAL1")), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("SIGNAL3", 'C', Convert.ToUInt16(ARTIKEL.GetFeldLen("SIGNAL2")), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("SIGNAL4", 'C', Convert.ToUInt16(ARTIKEL.GetFeldLen("SIGNAL3")), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("SIGTXT1", 'C', Convert.ToUInt16(50), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("SIGTXT2", 'C', Convert.ToUInt16(50), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("SIGTXT3", 'C', Convert.ToUInt16(50), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("SIGTXT4", 'C', Convert.ToUInt16(50), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("LAGERORT", 'C', bLagerortOverwrite ? Convert.ToUInt16(20) : Convert.ToUInt16(10), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("WARGRP", 'C', Convert.ToUInt16(iAnzWar), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("WARTEXT", 'C', bFedasOverride ? Convert.ToUInt16(80) : Convert.ToUInt16(35), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("FEDTXTK", 'C', Convert.ToUInt16(35), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("FEDTXTE", 'C', Convert.ToUInt16(35), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("FEDTXTH", 'C', Convert.ToUInt16(35), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("FEDTXTW", 'C', Convert.ToUInt16(35), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("SAISON", 'C', Convert.ToUInt16(2), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("SAISON_NO", 'N', Convert.ToUInt16(2), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("SAISTXT", 'C', Convert.ToUInt16(40), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("VERTCODE", 'N', Convert.ToUInt16(2), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("GGANG", 'N', Convert.ToUInt16(3), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("PREISKLASS", 'N', Convert.ToUInt16(2), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("PREISKLTXT", 'C', Convert.ToUInt16(20), Convert.ToUInt16(0), Convert.ToUInt16(0)),
                                        new FIELD4INFONet("AKTION_VON", 'C', Convert.ToUInt16(8), Convert.ToUInt16(0), Convert.ToUInt16(0)), 
                                        new FIELD4INFONet("AKTION_BIS", 'C', Convert.ToUInt16(8), Convert.ToUInt16(0), Convert.ToUInt16(0))};
            Int32 arrsize = listFelder.Length;
            // The array grows in steps: iAnzGr size name columns GR1 onward, iAnzGr stock columns
            // BGR1 onward, one SUMME column, and nine columns for each of six price groups.
            Array.Resize(ref listFelder, arrsize + iAnzGr);
            for (int i = 0; i < iAnzGr; i++)
                listFelder[arrsize + i] = new FIELD4INFONet(string.Format("GR{0}", i + 1), 'C', Convert.ToUInt16(4), Convert.ToUInt16(0), Convert.ToUInt16(0));
            arrsize = listFelder.Length;
            Array.Resize(ref listFelder, arrsize + iAnzGr);
            for (int i = 0; i < iAnzGr; i++)
                listFelder[arrsize + i] = new FIELD4INFONet(string.Format("BGR{0}", i + 1), 'N', Convert.ToUInt16(4), Convert.ToUInt16(0), Convert.ToUInt16(0));
            arrsize = listFelder.Length;
            Array.Resize(ref listFelder, arrsize + 1);
            listFelder[arrsize] = new FIELD4INFONet("SUMME", 'N', Convert.ToUInt16(4), Convert.ToUInt16(0), Convert.ToUInt16(0));
            arrsize = listFelder.Length;
            Array.Resize(ref listFelder, arrsize + 9 * 6);
            // Group n's nine columns start at offset 9*(n-1); group 2 runs from arrsize+9 (VONGR2)
            // to arrsize+17 (AKTIONTXT2).
            for (int i = 0; i < 6; i++)
            {
                listFelder[arrsize + 9 * i] = new FIELD4INFONet(string.Format("VONGR{0}", i + 1), 'C', Convert.ToUInt16(4), Convert.ToUInt16(0), Convert.ToUInt16(0));
                listFelder[arrsize + (9 * i + 1)] = new FIELD4INFONet(string.Format("BISGR{0}", i + 1), 'C', Convert.ToUInt16(4), Convert.ToUInt16(0), Convert.ToUInt16(0));
                listFelder[arrsize + (9 * i + 2)] = new FIELD4INFONet(string.Format("VKREG{0}", i + 1), 'N', Convert.ToUInt16(10), Convert.ToUInt16(2), Convert.ToUInt16(0));
                listFelder[arrsize + (9 * i + 3)] = new FIELD4INFONet(string.Format("VKALT{0}", i + 1), 'N', Convert.ToUInt16(10), Convert.ToUInt16(2), Convert.ToUInt16(0));
                listFelder[arrsize + (9 * i + 4)] = new FIELD4INFONet(string.Format("VKNEU{0}", i + 1), 'N', Convert.ToUInt16(10), Convert.ToUInt16(2), Convert.ToUInt16(0));
                listFelder[arrsize + (9 * i + 5)] = new FIELD4INFONet(string.Format("STARTDAT{0}", i + 1), 'D', Convert.ToUInt16(8), Convert.ToUInt16(0), Convert.ToUInt16(0));
                listFelder[arrsize + (9 * i + 6)] = new FIELD4INFONet(string.Format("ENDDAT{0}", i + 1), 'D', Convert.ToUInt16(8), Convert.ToUInt16(0), Convert.ToUInt16(0));
                listFelder[arrsize + (9 * i + 7)] = new FIELD4INFONet(string.Format("AKTION{0}", i + 1), 'C', Convert.ToUInt16(2), Convert.ToUInt16(0), Convert.ToUInt16(0));
                listFelder[arrsize + (9 * i + 8)] = new FIELD4INFONet(string.Format("AKTIONTXT{0}", i + 1), 'C', Convert.ToUInt16(40), Convert.ToUInt16(0), Convert.ToUInt16(0));
            }

            // Both tables go into the print temp folder, which is also handed to druckeListe.
            string strTmp = MiroRo.Drucken.AI_DruckBasis.getTmpDir();

            // AUSW002 gathers all rows of the run across branches. AUSW001 receives one branch at
            // a time and is closed before each druckeListe call.
            DBDatei AUSW001 = new DBDatei(), AUSW002 = new DBDatei();
            // Each step runs only while iErg is still 0, so the first failure fixes the code and
            // later steps are skipped.
            if (iErg == 0 && AUSW001.HISCreate(strTmp + "AUSW001.dbf", listFelder, false) == DBCode.__r4success)
            {
                AUSW001.InitFelder();
                AUSW001.SetAutoAZ(false);
                // Both tables are indexed on FILIALE+IARTNR, so rows can be found per branch and
                // article and read grouped by branch.
                AUSW001.CreateIndex(strTmp + "AUSW001.NTX", "FILIALE+IARTNR", false);
                AUSW001.select("AUSW001");
            }
            else if (iErg == 0)
                iErg = -1;
            if (iErg == 0 && AUSW002.HISCreate(strTmp + "AUSW002.dbf", listFelder, false) == DBCode.__r4success)
            {
                AUSW002.InitFelder();
                AUSW002.SetAutoAZ(false);
                AUSW002.CreateIndex(strTmp + "AUSW002.NTX", "FILIALE+IARTNR", false);
                AUSW002.select("AUSW002");
            }
            else if (iErg == 0)
                iErg = -2;

            DBDatei RED_VK = new DBDatei("RED_VK");
            if (iErg == 0 && RED_VK.isValid())
            {
                RED_VK.select("RED_VKDT");
                // With iTage above 0, the walk starts at the first change dated iTage days back on
                // the date index; with 0 it covers the whole file.
                if (iTage > 0)
                    RED_VK.HISSeek(DateTime.Now.AddDays(-1 * iTage).ToString("yyyyMMdd"));
                else
                    RED_VK.HISTop();
            }
            else if (iErg == 0)
                iErg = -3;

            DBDatei ARTDAT = new DBDatei("ARTDAT");
            if (iErg == 0 && ARTDAT.isValid())
            {
                ARTDAT.select("ARTDAT");
            }
            else if (iErg == 0)
                iErg = -4;

            if (iErg == 0)
            {
                // Dictionary: key=MandantenNr value=List Filialen zur Benachrichtigung
                Dictionary<string, List<string>> dictMandantenDokumentenversandFiliale = new Dictionary<string, List<string>>();
                // Dictionary: key=MandantenNr value=Sprache-Nummer in Kurzform
                Dictionary<string, string> dictMandantenSprache = new Dictionary<string,string>();
                // Alle Dokumentenversand-Kassen durchlaufen
                string strFilialeKasse;
                string strMandantenkasse;

                // Collects every till flagged for document dispatch. Its branch is listed under
                // the branch's client, and the client's language number is stored; invalid
                // branches or clients are left out.
                foreach (AI_Kasse Kasse in MiroRo.Basisdaten.AI_Kasse.getObjList())
                {
                    strFilialeKasse = Kasse.getFiliale().Trim();
                    if (Kasse.getDokumentenVersand() && strFilialeKasse != string.Empty)
                    {
                        using (AI_Filiale objFilialeKasse = AI_Filiale.getObject(strFilialeKasse))
                        {
                            if (objFilialeKasse.istGueltig())
                            {
                                strMandantenkasse = objFilialeKasse.getMandant();
                                using (AI_Mandant objMandant = AI_Mandant.getObject(strMandantenkasse))
                                {
                                    if (objMandant.istGueltig())
                                    {
                                        if (!dictMandantenDokumentenversandFiliale.ContainsKey(strMandantenkasse))
                                            dictMandantenDokumentenversandFiliale.Add(strMandantenkasse, new List<string>());
                                        if(!dictMandantenDokumentenversandFiliale[strMandantenkasse].Contains(strFilialeKasse))
                                            dictMandantenDokumentenversandFiliale[strMandantenkasse].Add(strFilialeKasse);
                                        if (!dictMandantenSprache.ContainsKey(strMandantenkasse))
                                            dictMandantenSprache.Add(strMandantenkasse, objMandant.getSprache());
                                        continue;
                                    }
                                }

                            }
                        }
                        continue;
                    }
                }
                // Nothing is printed when no till has document dispatch, and the result is then
                // -5.
                if (dictMandantenDokumentenversandFiliale.Count() > 0)
                {
                    MiroRo.Artikel.AI_Artikel Artikel = new MiroRo.Artikel.AI_Artikel();
                    string strArtikelnummer, strFilialeMandantErweitert, strMandantKz;
                    int iPersgrGroesse;
                    List<string> listFilialen;
                    bool bErstelleZeile = false;
                    while (!RED_VK.eof())
                    {
                        // Eintrag FILTER_ERLEDIGT auswerten
                        if (RED_VK.GetTrim("ERLEDIGT") == string.Empty)
                        {
                            // Only price changes not yet flagged ERLEDIGT are read. Each is
                            // flagged at the end, even if its article can't be loaded or no branch
                            // takes it.
                            strArtikelnummer = RED_VK.GetStr("IARTNR");
                            // GRUPPE selects which of the six price group column sets this change
                            // fills.
                            iPersgrGroesse = RED_VK.GetInt("GRUPPE");
                            if (Artikel.loadWithIArtNr(strArtikelnummer))
                            {
                                // The article's size range; slots from getGrVon to getGrBis are
                                // shifted so the first one lands in GR1.
                                int iGroBereichVon = (int)Artikel.getGrVon();
                                int iGroBereichBis = (int)Artikel.getGrBis();
                                
                                // Eintrag FILIALE auswerten
                                strMandantKz = RED_VK.GetStr("MANDANT");
                                strFilialeMandantErweitert = RED_VK.GetStr("FILIALE");
                                // Branch "000" means the change applies to the whole client. It
                                // fans out to all dispatch branches of that client, or to none
                                // when the client has no such till.
                                if (string.Compare(strFilialeMandantErweitert, "000") == 0)
                                {
                                    // Wenn Mandant dem Dokumentenversand zugewiesen ist, dann verarbeiten, ansonsten nicht weiterverarbeiten
                                    if (dictMandantenDokumentenversandFiliale.ContainsKey(strMandantKz))
                                        listFilialen = dictMandantenDokumentenversandFiliale[strMandantKz];
                                    else
                                        listFilialen = new List<string>();
                                }
                                else
                                {
                                    // A specific branch is taken only when its client's language
                                    // is known, and that language is loaded on demand. The branch
                                    // doesn't need a dispatch till.
                                    listFilialen = new List<string>();
                                    if (!dictMandantenSprache.ContainsKey(strMandantKz))
                                    {
                                        using (AI_Mandant objMandant = AI_Mandant.getObject(strMandantKz))
                                        {
                                            if (objMandant.istGueltig())
                                                dictMandantenSprache.Add(strMandantKz, objMandant.getSprache());
                                        }
                                    }
                                    if (dictMandantenSprache.ContainsKey(strMandantKz))
                                        listFilialen.Add(strFilialeMandantErweitert);
                                }

                                // Eintrag FILIALE ausgewertet => pro Filiale einen Report erzeugen
                                foreach (string strFiliale in listFilialen)
                                {
                                    // A new row needs the article in ARTDAT for the branch when
                                    // bNurARTDAT or bNurMitBestand is set. With bNurMitBestand it
                                    // also needs a non-zero stock, negative included, in the size
                                    // range. With neither flag every article qualifies.
                                    bErstelleZeile = false;
                                    if (AUSW002.HISSeek(strFiliale + strArtikelnummer) != DBCode.__r4success)
                                    {
                                        // Artikel ist noch nicht im Report vorhanden
                                        // Schritt 1: Prüfe, ob der Artikel in ARTDAT vorhanden ist
                                        if (ARTDAT.HISSeek(strArtikelnummer + strFiliale) == DBCode.__r4success)
                                        {
                                            // Artikel in ARTDAT vorhanden und somit im Bestand geführt => prüfe ob min. eine Größe mit einem Bestand vorhanden ist
                                            if (bNurMitBestand)
                                            {
                                                for (int i = iGroBereichVon; i <= iGroBereichBis; i++)
                                                {
                                                    if (ARTDAT.GetInt(string.Format("BGR{0}", i)) != 0)
                                                    {
                                                        bErstelleZeile = true;
                                                        break;
                                                    }
                                                }
                                            }
                                            else
                                                bErstelleZeile = true;
                                        }
                                        else if (!bNurARTDAT && !bNurMitBestand)
                                        {
                                            // Artikel ist nicht in ARTDAT vorhanden
                                            bErstelleZeile = true;
                                        }

                                        // Neuen Eintrag in AUSW002 anlegen
                                        if (bErstelleZeile)
                                        {
                                            // The appended record must also be lockable; otherwise
                                            // no row is written and this change isn't entered for
                                            // the branch.
                                            if (AUSW002.NeuAppend() == DBCode.__r4success && AUSW002.HISLock())
                                            {
                                                AUSW002.Put("FILIALE", strFiliale);
                                                AUSW002.Put("IARTNR", Artikel.getIArtNr());
                                                // ARTIKEL_NR is written with the configured mask.
                                                AUSW002.Put("ARTIKEL_NR", MiroRo.Misc.AI_Einstellungen.ArtikelMitMaske(Artikel.getArtikel_Nr()));
                                                AUSW002.Put("FABARTNR", Artikel.getLiefNr());
                                                AUSW002.Put("GRUNDART", Artikel.getGrundArt());
                                                AUSW002.Put("ZUSATZ", Artikel.getZusText());
                                                AUSW002.Put("BEZEICH", Artikel.getBezeich());
                                                AUSW002.Put("FARBE", Artikel.getFarbe());
                                                using (MiroRo.Basisdaten.AI_Farbe FARBE = MiroRo.Basisdaten.AI_Farbe.getObject(Artikel.getFarbe() + 1))
                                                {
                                                    // dictMandantenSprache holds every client that
                                                    // reached this point, because branches are listed
                                                    // only for clients with a known language.
                                                    AUSW002.Put("FARBTEXT", FARBE.getText(false, Convert.ToInt32(dictMandantenSprache[strMandantKz])));
                                                }
                                                AUSW002.Put("FARBZUS", Artikel.getFarbTxt());
                                                AUSW002.Put("FORM", Artikel.getForm());
                                                using (MiroRo.Basisdaten.AI_Form FORM = MiroRo.Basisdaten.AI_Form.getObject(Artikel.getForm() + 1))
                                                {
                                                    AUSW002.Put("FORMTEXT", FORM.getText(false, Convert.ToInt32(dictMandantenSprache[strMandantKz])));
                                                }
                                                AUSW002.Put("FORMZUS", Artikel.getFormTxt());
                                                AUSW002.Put("MATERIAL", Artikel.getMaterial());
                                                using (MiroRo.Basisdaten.AI_Material MATERIAL = MiroRo.Basisdaten.AI_Material.getObject(Artikel.getMaterial() + 1))
                                                {
                                                    AUSW002.Put("MATTEXT", MATERIAL.getText(false, Convert.ToInt32(dictMandantenSprache[strMandantKz])));
                                                }
                                                AUSW002.Put("MATZUS", Artikel.getMaterialTxt());
                                                AUSW002.Put("WEITE", Artikel.getWeite());
                                                using (MiroRo.Basisdaten.AI_Weite WEITE = MiroRo.Basisdaten.AI_Weite.getObject(Artikel.getWeite() + 1))
                                                {
                                                    AUSW002.Put("WEITTEXT", WEITE.getText(false, Convert.ToInt32(dictMandantenSprache[strMandantKz])));
                                                }
                                                AUSW002.Put("LIEFNR", Artikel.getLieferant());
                                                using (MiroRo.Basisdaten.AI_Lieferant LIEFERANT = MiroRo.Basisdaten.AI_Lieferant.getObject(Artikel.getLieferant()))
                                                {
                                                    if (LIEFERANT.istGueltig())
                                                        AUSW002.Put("LIEFNAME", LIEFERANT.getName1());
                                                }
                                                AUSW002.Put("KATNR", Artikel.getKatNr());
                                                AUSW002.Put("SIGNAL1", Artikel.getKennNr());
                                                AUSW002.Put("SIGNAL2", Artikel.getSignal1());
                                                AUSW002.Put("SIGNAL3", Artikel.getSignal2());
                                                AUSW002.Put("SIGNAL4", Artikel.getSignal3());
                                                AUSW002.Put("SIGTXT1", Artikel.getKennNrBez());
                                                AUSW002.Put("SIGTXT2", Artikel.getSignal1Bez());
                                                AUSW002.Put("SIGTXT3", Artikel.getSignal2Bez());
                                                AUSW002.Put("SIGTXT4", Artikel.getSignal3Bez());
                                                AUSW002.Put("LAGERORT", Artikel.getLagerort());

                                                AUSW002.Put("WARGRP", Artikel.getWarGrp());
                                                AUSW002.Put("WARTEXT", Artikel.getWarGrpBez());
                                                // The extended group texts are filled only when the
                                                // override setting is on.
                                                if (bFedasOverride)
                                                {
                                                    AUSW002.Put("FEDTXTK", Artikel.getFedKatBez());
                                                    AUSW002.Put("FEDTXTE", Artikel.getFedErlebBez());
                                                    AUSW002.Put("FEDTXTH", Artikel.getFedHauptBez());
                                                    AUSW002.Put("FEDTXTW", Artikel.getFedUnterBez());
                                                }

                                                AUSW002.Put("SAISON", Artikel.getSaison());
                                                // The season goes into both a text column and a
                                                // numeric column.
                                                AUSW002.Put("SAISON_NO", Artikel.getSaison());
                                                using (MiroRo.Basisdaten.AI_Saison SAISON = MiroRo.Basisdaten.AI_Saison.getObject(Artikel.getSaison()))
                                                {
                                                    AUSW002.Put("SAISTXT", SAISON.getText(false, Convert.ToInt32(dictMandantenSprache[strMandantKz])).TrimEnd());
                                                }

                                                AUSW002.Put("GGANG", Artikel.getGroess());
                                                AUSW002.Put("PREISKLASS", Artikel.getPreisKlass());
                                                AUSW002.Put("PREISKLTXT", Artikel.getPreisKlassBez());

                                                using (MiroRo.Basisdaten.AI_Groessen GROESSEN = new MiroRo.Basisdaten.AI_Groessen(Artikel.getGroess()))
                                                {
                                                    // Sizes and stocks are copied from the article's
                                                    // range; range 3 to 7 fills GR1–GR5 and BGR1–BGR5
                                                    // from ARTDAT's BGR3–BGR7.
                                                    for (int i = iGroBereichVon; i <= iGroBereichBis; i++)
                                                    {
                                                        AUSW002.Put(string.Format("GR{0}", i - iGroBereichVon + 1), GROESSEN.getGroesse(i).Trim());
                                                        AUSW002.Put(string.Format("BGR{0}", i - iGroBereichVon + 1), ARTDAT.GetInt(string.Format("BGR{0}", i)));
                                                    }
                                                    // Each valid price group writes its from-size and
                                                    // to-size names into the column set with the same
                                                    // group number.
                                                    foreach (MiroRo.Artikel.AI_PreisGrp item in Artikel.getPreisGrp())
                                                    {
                                                        if (item.istGueltig)
                                                        {
                                                            int iGruppe = Convert.ToInt32(item.getGruppe());
                                                            AUSW002.Put(string.Format("VONGR{0}", iGruppe), GROESSEN.getGroesse(item.getGrVon()));
                                                            AUSW002.Put(string.Format("BISGR{0}", iGruppe), GROESSEN.getGroesse(item.getGrBis()));
                                                        }
                                                    }
                                                }
                                            }
                                            else
                                                bErstelleZeile = false;
                                        }
                                    }
                                    else if (AUSW002.HISLock())
                                        bErstelleZeile = true;
                                    
                                    // Entsprechende Größe bearbeiten (Eintrag ARTIKEL_GRUPPEN) wenn Artikel hinzugefügt wurde oder bereits im Report vorhanden war
                                    if (bErstelleZeile)
                                    {
                                        // Reached for a new row, or for an existing row that could
                                        // be locked. The columns for GRUPPE are overwritten with
                                        // this change, so a later change for the same group
                                        // replaces an earlier one.
                                        AUSW002.Put(string.Format("VKREG{0}", iPersgrGroesse), RED_VK.GetTrim("MVK1_ALT"));
                                        DateTime dtAkt = RED_VK.GetDatum("DATUM");
                                        string strAktion = "", strAktionTxt = "";
                                        DateTime dtStart = DateTime.MinValue;
                                        string strStart = "00000000", strEnd = "99999999";
                                        DateTime dtEnd = DateTime.MaxValue;
                                        // AKT_ALT "1" to "3" picks MVK1_ALT to MVK3_ALT directly.
                                        // Any other value is a price action code: its price slot
                                        // applies when the change date lies inside the action
                                        // window, its old-price slot otherwise.
                                        string strStd = RED_VK.GetTrim("AKT_ALT");
                                        int iNr = 0;
                                        if (strStd == "1" || strStd == "2" || strStd == "3")
                                            iNr = Convert.ToInt32(strStd);
                                        else
                                        {
                                            using (AI_Preisaktion PREISAKTION = AI_Preisaktion.getObject(strStd))
                                            {
                                                if (PREISAKTION.istGueltig())
                                                {
                                                    // Wenn das Aktionsdatum des alten Preises innerhalb der Grenzen der Preisaktion liegt, dann Preis der Preisaktion verwenden, sonst den Alt-Preis der Preisaktion
                                                    if (dtAkt.Date >= PREISAKTION.getStartdat().Date &&
                                                        dtAkt.Date <= PREISAKTION.getEnddat().Date)
                                                    {
                                                        iNr = PREISAKTION.getPreis();
                                                    }
                                                    else
                                                    {
                                                        iNr = PREISAKTION.getAlt_Preis();
                                                    }
                                                }
                                            }
                                        }
                                        AUSW002.Put(string.Format("VKALT{0}", iPersgrGroesse), RED_VK.GetDouble(string.Format("MVK{0}_ALT", iNr)));
                                        // AKT_NEU follows the same scheme for the new price, and a
                                        // valid action also supplies code, title, start date and
                                        // end date.
                                        strStd = RED_VK.GetTrim("AKT_NEU");
                                        iNr = 0;
                                        if (strStd == "1" || strStd == "2" || strStd == "3")
                                            iNr = Convert.ToInt32(strStd);
                                        else
                                        {
                                            using (AI_Preisaktion PREISAKTION = AI_Preisaktion.getObject(strStd))
                                            {
                                                if (PREISAKTION.istGueltig())
                                                {
                                                    strAktion = PREISAKTION.getAktion();
                                                    strAktionTxt = PREISAKTION.getBezeich();
                                                    dtStart = PREISAKTION.getStartdat();
                                                    strStart = dtStart.ToString("yyyyMMdd");
                                                    dtEnd = PREISAKTION.getEnddat();
                                                    strEnd = dtEnd.ToString("yyyyMMdd");
                                                    iNr = PREISAKTION.getPreis();
                                                }
                                            }
                                        }
                                        AUSW002.Put(string.Format("VKNEU{0}", iPersgrGroesse), RED_VK.GetDouble(string.Format("MVK{0}_NEU", iNr)));
                                        // Dates are written only when an action set them.
                                        // AKTION_VON and AKTION_BIS are filled only from group 1,
                                        // with 00000000 and 99999999 when there is no action.
                                        if (dtStart > DateTime.MinValue)
                                            AUSW002.PutDatum(string.Format("STARTDAT{0}", iPersgrGroesse), dtStart);
                                        if (iPersgrGroesse == 1)
                                            AUSW002.Put("AKTION_VON", strStart);
                                        if (dtEnd < DateTime.MaxValue)
                                            AUSW002.PutDatum(string.Format("ENDDAT{0}", iPersgrGroesse), dtEnd);
                                        if (iPersgrGroesse == 1)
                                            AUSW002.Put("AKTION_BIS", strEnd);
                                        AUSW002.Put(string.Format("AKTION{0}", iPersgrGroesse), strAktion);
                                        AUSW002.Put(string.Format("AKTIONTXT{0}", iPersgrGroesse), strAktionTxt);
                                        AUSW002.unlock();
                                    }
                                }
                            }

                            // The change is flagged as handled only if it can be locked; otherwise
                            // it is read again on the next run.
                            if (RED_VK.HISLock())
                            {
                                RED_VK.Put("ERLEDIGT", "1");
                                RED_VK.unlock();
                            }
                        }
                        RED_VK.HISSkip();
                    }
                    Artikel.Dispose();

                    // Rows whose group 1 action title contains NICHT_DRUCKEN, in any letter case,
                    // are removed before printing.
                    if (AUSW002.recCount() > 0)
                    {
                        // Satz löschen, falls die Buchung nicht gedruckt werden soll
                        bool bPackNotwendig = false;
                        // The delete pass uses natural order. The index is reselected afterwards
                        // so the print pass reads branch by branch.
                        AUSW002.select();
                        AUSW002.HISTop();
                        while (!AUSW002.eof())
                        {
                            if (AUSW002.GetTrim("AKTIONTXT1").ToUpper().Contains("NICHT_DRUCKEN"))
                            {
                                bPackNotwendig = true;
                                if (AUSW002.HISLock())
                                {
                                    AUSW002.LoeschSatz();
                                    AUSW002.unlock();
                                }
                            }
                            AUSW002.HISSkip();
                        }
                        if (bPackNotwendig)
                        {
                            AUSW002.pack();
                        }

                        AUSW002.select("AUSW002");
                    }

                    if (AUSW002.recCount() > 0)
                    {
                        string strLPTDruck = "", strFili = "";
                        System.Drawing.Printing.PrinterSettings settings = new System.Drawing.Printing.PrinterSettings();
                        // The default printer from PrinterSettings is handed to druckeListe
                        // together with the PDF path.
                        string strDrucker = settings.PrinterName;
                        AUSW002.HISTop();
                        while (!AUSW002.eof())
                        {
                            strFili = AUSW002.GetStr("FILIALE");
                            // On a branch change, the rows gathered for the previous branch are
                            // printed. AUSW001 is then reopened exclusively and emptied with zap,
                            // and collection starts for the new branch.
                            if (string.Compare(strFili, strLPTDruck) != 0)
                            {
                                //aktuelle Datei fertig => drucken
                                if (AUSW001.recCount() > 0)
                                {
                                    AUSW001.close();

                                    // Ablageverzeichnis der Filiale
                                    strTempDir = DBCode.GetDBF() + "XChange\\PDFOut\\" + strLPTDruck + "\\";

                                    // ----------------------------
                                    // Verzeichnisstruktur anlegen
                                    // ----------------------------
                                    if (!Directory.Exists(strTempDir))
                                        Directory.CreateDirectory(strTempDir);

                                    // The PDF is named
                                    // Preisaenderung_<branch>_<yyyyMMdd_HHmmss>.pdf and placed in
                                    // the branch's PDFOut subfolder.
                                    AI_DruckBasis.druckeListe("BackOfficePreisaenderung40", "Reduzierliste mit Bild und Sortiment", strDrucker, "Q", strTmp, false, "", "", "", "", "",
                                                               string.Format("{0}Preisaenderung_{1}_{2}.pdf", strTempDir, strLPTDruck, DateTime.Now.ToString("yyyyMMdd_HHmmss")));
                                    //Neue Datei anlegen
                                    AUSW001.Open(strTmp + "AUSW001.dbf", DBDatei.EXCLUSIVE);
                                    AUSW001.OpenIndex(strTmp + "AUSW001.NTX");
                                    AUSW001.select("AUSW001");
                                    AUSW001.zap();
                                }
                                strLPTDruck = strFili;
                            }

                            // copyRecord transfers the current AUSW002 row into AUSW001.
                            AUSW001.copyRecord(AUSW002);

                            AUSW002.HISSkip();
                        }

                        // The last branch is printed after the loop in the same way.
                        if (AUSW001.recCount() > 0)
                        {
                            //letzte Datei fertig => drucken
                            AUSW001.close();

                            // Ablageverzeichnis der Filiale
                            strTempDir = DBCode.GetDBF() + "XChange\\PDFOut\\" + strLPTDruck + "\\";

                            // ----------------------------
                            // Verzeichnisstruktur anlegen
                            // ----------------------------
                            if (!Directory.Exists(strTempDir))
                                Directory.CreateDirectory(strTempDir);

                            AI_DruckBasis.druckeListe("BackOfficePreisaenderung40", "Reduzierliste mit Bild und Sortiment", strDrucker, "Q", strTmp, false, "", "", "", "", "",
                                                        string.Format("{0}Preisaenderung_{1}_{2}.pdf", strTempDir, strLPTDruck, DateTime.Now.ToString("yyyyMMdd_HHmmss")));
                            //Neue Datei anlegen
                            AUSW001.Open(strTmp + "AUSW001.dbf", DBDatei.EXCLUSIVE);
                            AUSW001.OpenIndex(strTmp + "AUSW001.NTX");
                            AUSW001.select("AUSW001");
                            AUSW001.zap();
                        }
                    }
                }
                else
                    iErg = -5;
            }

            // All tables are closed whatever the result; the temporary tables aren't deleted here.
            if (ARTIKEL != null)
            {
                if (ARTIKEL.isValid())
                    ARTIKEL.close();
                ARTIKEL.Dispose();
            }
            if (AUSW001 != null)
            {
                if (AUSW001.isValid())
                    AUSW001.close();
                AUSW001.Dispose();
            }
            if (AUSW002 != null)
            {
                if (AUSW002.isValid())
                    AUSW002.close();
                AUSW002.Dispose();
            }
            if (RED_VK != null)
            {
                if (RED_VK.isValid())
                    RED_VK.close();
                RED_VK.Dispose();
            }
            if (ARTDAT != null)
            {
                if (ARTDAT.isValid())
                    ARTDAT.close();
                ARTDAT.Dispose();
            }
            
            return iErg;
        }

        /// <summary>
        /// Non-Salamander form: no catalog or barcode lookups, and the article number length comes
        /// from the settings.
        /// </summary>
        public static string getArtikelGroesse(ref AI_Artikel Artikel, string strIArtNr, Int32 iGroesseInGG, string strArtikelNr, string strGroessenText)
        {
            return getArtikelGroesse(ref Artikel, strIArtNr, iGroesseInGG, strArtikelNr, strGroessenText, false, string.Empty, 0);
        }

        /// <summary>
        /// Returns the six-character internal article number followed by a two-digit size slot, the
        /// number alone when no size is found, or an empty string when no article is found. Article
        /// 123456 with slot 7 gives 12345607.
        /// </summary>
        public static string getArtikelGroesse(ref AI_Artikel Artikel, string strIArtNr, Int32 iGroesseInGG, string strArtikelNr, string strGroessentext, bool bSalamander, string strSalamanderMandant, int iLenArtikelNr)
        {
            string strGroesseInGG = string.Empty;
            int iGroessenPos = 0;
            bool bFound;

            // A length of 0 means the configured article number length is read from the settings.
            if (iLenArtikelNr == 0)
            {
                using (AI_Einstellungen Einstellungen = new AI_Einstellungen())
                {
                    iLenArtikelNr = Einstellungen.getArtikelLen();
                }
            }
            // A null article is created here and handed back through ref, so the caller can reuse
            // it for later calls.
            if (Artikel == null)
            {
                Artikel = new MiroRo.Artikel.AI_Artikel();
            }
            bFound = false;
            // Lookup order: a six-character internal number first; else an article number of the
            // configured length; else, with bSalamander only, an eight-character catalog number or
            // a 13-character EAN.
            if (strIArtNr.Length == 6)
            {
                bFound = Artikel.loadWithIArtNr(strIArtNr);
            }
            else if(strArtikelNr != string.Empty)
            {
                if (strArtikelNr.Length == iLenArtikelNr)
                {
                    bFound = Artikel.loadWithArtikel_Nr(strArtikelNr);
                }
                else if (bSalamander && strArtikelNr.Length == 8)
                {
                    // For client 02 the catalog number is tried with a trailing D, then with a
                    // trailing blank. Client 06 matches the manufacturer article text, and any
                    // other client uses a trailing blank.
                    if (strSalamanderMandant == "02")
                    {
                        bFound = Artikel.loadWithKatNr(strArtikelNr + "D");
                        if (!bFound)
                            bFound = Artikel.loadWithKatNr(strArtikelNr + " ");
                    }
                    else if (strSalamanderMandant == "06")
                    {
                        // Match mit Fabrikatsartikelnummer
                        bFound = Artikel.loadWithFabArtBez(strArtikelNr + " ");
                    }
                    else
                    {
                        bFound = Artikel.loadWithKatNr(strArtikelNr + " ");
                    }
                }
                else if (bSalamander && strArtikelNr.Length == 13)
                {
                    bFound = Artikel.loadWithEAN_Code(strArtikelNr);
                    if (bFound)
                    {
                        if (Artikel.istGueltig())
                        {
                            try
                            {
                                // The size slot is taken from the barcode check result when its
                                // first six characters match the loaded article; the characters
                                // from position 6 on are the slot. Any failure leaves the slot at
                                // 0.
                                string strTemp = AI_Artikel.PruefeBarcode(strArtikelNr);
                                if (strTemp != string.Empty && strTemp.Substring(0, 6) == Artikel.getIArtNr())
                                    iGroessenPos = Convert.ToInt32(strTemp.Substring(6));
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                }
            }
            
            if(bFound)
            {
                // Size precedence: for a secondary article, iGroesseInGG if it is within
                // AnzArtikelArten; otherwise the barcode slot, then iGroesseInGG, then the size
                // text, each limited to 1 to MaxGroesse.
                if (Artikel.istGueltig() || Artikel.IstNebenArtikel())
                {
                    strGroesseInGG = Artikel.getIArtNr();
                    if (Artikel.IstNebenArtikel())
                    {
                        if (iGroesseInGG > 0 && iGroesseInGG <= MiroRo.Misc.AI_Einstellungen.AnzArtikelArten)
                            strGroesseInGG = strGroesseInGG + string.Format("{0:D02}", iGroesseInGG);
                    }
                    else if (iGroessenPos > 0 && iGroessenPos <= MiroRo.Misc.AI_Einstellungen.MaxGroesse)
                        strGroesseInGG = strGroesseInGG + string.Format("{0:D02}", iGroessenPos);
                    else if (iGroesseInGG > 0 && iGroesseInGG <= MiroRo.Misc.AI_Einstellungen.MaxGroesse)
                        strGroesseInGG = strGroesseInGG + string.Format("{0:D02}", iGroesseInGG);
                    else if (strGroessentext != string.Empty)
                    {
                        //Größe anhand des übergebenen Textes ermitteln
                        using (AI_Groessen Groessen = AI_Groessen.getObject(Artikel.getGroess()))
                        {
                            // With bSalamander the size text is matched only against the print
                            // texts of the sizes. Otherwise the size name is tried first and the
                            // print text second.
                            if (bSalamander)
                            {
                                iGroessenPos = Groessen.getGroePosDruTxt(strGroessentext, true, true);
                            }
                            else
                            {
                                iGroessenPos = Groessen.getGroePos(strGroessentext, true, true);
                                if (iGroessenPos == 0)
                                {
                                    iGroessenPos = Groessen.getGroePosDruTxt(strGroessentext, true, true);
                                }
                            }
                            if (iGroessenPos > 0 && iGroessenPos <= MiroRo.Misc.AI_Einstellungen.MaxGroesse)
                                strGroesseInGG = strGroesseInGG + string.Format("{0:D02}", iGroessenPos);
                        }
                    }
                }
            }
            return strGroesseInGG;
        }

        /// <summary>
        /// Prüft ob das Buchungsdatum in den zulässigen Bereich nach Monatsabschluss fällt.
        /// </summary>
        /// <param name="dtBuchungsdatum">Datum der Buchung.</param>
        /// <returns>Bool-Wert: true, wenn das Buchungsdatum außerhalb des zulässigen Buchungszeitraums liegt (strFehlertext wird dann gesetzt), ansonsten false.</returns>
        public static bool MonatsabschlussFehler(DateTime dtBuchungsdatum, int iAbschlussMonat, int iAbschlussJahr, int iMonatGeschaeftsjahresbeginn, bool bGeschaeftsjahrPlusEins, ref string strFehlertext, bool bAltesJahrBuchen = false)
        {
            // Returns true when the date lies outside the allowed window and fills strFehlertext.
            // Returns false with an empty text when the date is inside.
            bool bGesperrt = true;
            strFehlertext = "";
            DateTime dtBuchungVon, dtBuchungenNochErlaubtBis;
            // bGeschaeftsjahrPlusEins shifts every year reference down by one: the window is
            // computed as if the closing year were iAbschlussJahr - 1.
            if (bGeschaeftsjahrPlusEins)
            {
                // With bAltesJahrBuchen, when the closing month equals the fiscal start month, the
                // window opens one month earlier, on the first of the month before.
                if (bAltesJahrBuchen && iAbschlussMonat == iMonatGeschaeftsjahresbeginn)
                {
                    DateTime dtTemp = new DateTime(iAbschlussJahr - 1, iMonatGeschaeftsjahresbeginn, 1);
                    dtBuchungVon = dtTemp.AddMonths(-1);
                }
                else
                    dtBuchungVon = new DateTime(iAbschlussJahr - 1, iMonatGeschaeftsjahresbeginn, 1);
                // A closing month at or after the fiscal start month falls in the same year as the
                // start; a closing month before it belongs to the following year.
                if (iAbschlussMonat >= iMonatGeschaeftsjahresbeginn)
                {
                    DateTime dtTemp = new DateTime(iAbschlussJahr - 1, iAbschlussMonat, 1);
                    dtTemp = dtTemp.AddMonths(1);
                    // The first of the following month minus one day gives the last day of the
                    // closing month, whatever its length.
                    dtBuchungenNochErlaubtBis = dtTemp.AddDays(-1);
                }
                else
                {
                    DateTime dtTemp = new DateTime(iAbschlussJahr, iAbschlussMonat, 1);
                    dtTemp = dtTemp.AddMonths(1);
                    dtBuchungenNochErlaubtBis = dtTemp.AddDays(-1);
                }
            }
            else
            {
                if (bAltesJahrBuchen && iAbschlussMonat == iMonatGeschaeftsjahresbeginn)
                {
                    DateTime dtTemp = new DateTime(iAbschlussJahr, iMonatGeschaeftsjahresbeginn, 1);
                    dtBuchungVon = dtTemp.AddMonths(-1);
                }
                else
                    dtBuchungVon = new DateTime(iAbschlussJahr, iMonatGeschaeftsjahresbeginn, 1);
                // Without the shift, fiscal start 7 and closing month 3 in year Y give 1.7.Y to
                // 31.3.(Y+1); closing month 9 gives 1.7.Y to 30.9.Y.
                if (iAbschlussMonat >= iMonatGeschaeftsjahresbeginn)
                {
                    DateTime dtTemp = new DateTime(iAbschlussJahr, iAbschlussMonat, 1);
                    dtTemp = dtTemp.AddMonths(1);
                    dtBuchungenNochErlaubtBis = dtTemp.AddDays(-1);
                }
                else
                {
                    DateTime dtTemp = new DateTime(iAbschlussJahr + 1, iAbschlussMonat, 1);
                    dtTemp = dtTemp.AddMonths(1);
                    dtBuchungenNochErlaubtBis = dtTemp.AddDays(-1);
                }
            }

            // Both ends are inclusive. The upper bound is midnight of the last day, so a booking
            // later on that day compares greater and falls outside.
            if (dtBuchungsdatum >= dtBuchungVon && dtBuchungsdatum <= dtBuchungenNochErlaubtBis)
            {
                bGesperrt = false;
            }
            else
            {
                bGesperrt = true;
                strFehlertext = string.Format("Buchungsdatum liegt nicht im zulässigen Buchungszeitraum!\r\nAbschluss Monat: {0} Abschluss Jahr: {1} MonatGeschaeftsjahresbeginn: {2}\r\nZulässiger Buchungszeitraum: {3:dd.MM.yyyy} bis {4:dd.MM.yyyy}\r\nVorgangsdatum: {5:dd.MM.yyyy}", iAbschlussMonat, iAbschlussJahr, iMonatGeschaeftsjahresbeginn, dtBuchungVon, dtBuchungenNochErlaubtBis, dtBuchungsdatum);
            }

        return bGesperrt;
        }
        
        /// <summary>
        /// Methode zum Erzeugen eines Dictionaries welches für die jeweiligen Filialen der jeweilige Mandant enthält.
        /// </summary>
        /// <returns>Dictionary: Dictionary welches für die jeweiligen Filialen der jeweilige Mandant.</returns>
        private static Dictionary<string, string> erzeugeFilialeMandantDictionary()
        {
            // Maps branch number to client number. Branches without a client are left out, and for
            // duplicate numbers the first one wins.
            Dictionary<string, string> dictFilialeMandant = new Dictionary<string, string>();
            foreach (AI_Filiale Filiale in AI_Filiale.getObjList())
            {
                if (!dictFilialeMandant.ContainsKey(Filiale.getNummer()) && Filiale.getMandant() != string.Empty)
                {
                    dictFilialeMandant.Add(Filiale.getNummer(), Filiale.getMandant());
                }
            }
            return dictFilialeMandant;
        }

        /// <summary>
        /// Methode zum Erzeugen eines Dictionaries welches für die jeweiligen Mandanten die jeweilige Sprache (Kürzel aus der Datei SPRACHEN) enthält.
        /// </summary>
        /// <returns>Dictionary: Dictionary welches für die jeweiligen Mandanten die jeweilige Sprache.</returns>
        private static Dictionary<string, string> erzeugeMandantLanguageDictionary()
        {
            // Maps client number to the LANGUAGE code of the SPRACHEN row whose NUMMER equals the
            // client's language. Clients without a language or a match are left out, so callers
            // fall back to their default.
            Dictionary<string, string> dictMandantLanguage = new Dictionary<string, string>();
            foreach (AI_Mandant Mandant in AI_Mandant.getObjList())
            {
                string strMandantenSprache = Mandant.getSprache();
                if (!dictMandantLanguage.ContainsKey(Mandant.getNummer()) && strMandantenSprache != string.Empty)
                {
                    // SPRACHEN is opened and scanned afresh for each client.
                    using (DBDatei SPRACHEN = new DBDatei("SPRACHEN"))
                    {
                        SPRACHEN.HISTop();
                        while (!SPRACHEN.eof())
                        {
                            if (SPRACHEN.GetTrim("NUMMER") == strMandantenSprache)
                            {
                                string strLanguage = SPRACHEN.GetTrim("LANGUAGE");
                                if (strLanguage != string.Empty && !dictMandantLanguage.ContainsKey(Mandant.getNummer()))
                                    dictMandantLanguage.Add(Mandant.getNummer(), strLanguage);
                                // The scan stops at the first NUMMER match even if its LANGUAGE is
                                // empty. The lookup in schreibeProtokollDatei keeps searching in
                                // that case.
                                break;
                            }
                            SPRACHEN.HISSkip();
                        }
                    }
                }
            }
            return dictMandantLanguage;
        }
                
        /// <summary>
        /// Aktiviert Blockierung, falls block-Datei nicht existiert.
        /// </summary>
        /// <param name="fsBlock">FileStream mit Datei.</param>
        /// <param name="strArbeitsplatzNr">Arbeitsplatznummer (falls verwendet - sollte verwendet werden um Alleinstellung zu gewährleisten)</param>
        /// <returns>ERG-Werte: 0: kein PROBLEM; -1: Blockierung nicht durchgeführt, da bereits aktiv; -2: Blockierung nicht durchgeführt, da Datei nicht erzeugt werden konnte.</returns>
        public static Int32 SQLBlockON(ref FileStream fsBlock, string strArbeitsplatzNr = null)
        {
            Int32 iErg = 0;
            // The block file sits in the SCHUH folder, one per workstation when a number is given;
            // workstation 5 gives SQLKonvertierung.block.5.
            string strBlockDatei = DBCode.GetSCHUH() + "SQLKonvertierung.block";
            if (strArbeitsplatzNr != null && strArbeitsplatzNr.Trim() != string.Empty)
                strBlockDatei = strBlockDatei + "." + strArbeitsplatzNr.Trim();
            // The file's existence is the block marker. Any existing file returns -1, including
            // one left over by a run that ended without SQLBlockOFF.
            if (!System.IO.File.Exists(strBlockDatei))
            {
                try
                {
                    // FileMode.Create with FileShare.None creates the file and keeps it open
                    // exclusively. The caller must keep fsBlock to release the block later.
                    fsBlock = System.IO.File.Open(strBlockDatei, FileMode.Create, FileAccess.ReadWrite, FileShare.None);
                }
                catch
                {
                    iErg = -2;
                }
            }
            else
                iErg = -1;

            return iErg;
        }

        /// <summary>
        /// Deaktiviert Blockierung, falls block-Datei existiert.
        /// </summary>
        /// <param name="fsBlock">FileStream mit Datei.</param>
        /// <param name="strArbeitsplatzNr">Arbeitsplatznummer (falls verwendet - sollte verwendet werden um Alleinstellung zu gewährleisten)</param>
        /// <returns>ERG-Werte: 0: kein PROBLEM; -1: Deblockierung nicht durchgeführt, da nicht aktiv; -2: Deblockierung nicht vollständig durchgeführt, da die Datei nicht freigegeben werden konnte; -3: Deblockierung nicht vollständig durchgeführt, da die Datei nicht gelöscht werden konnte.</returns>
        public static Int32 SQLBlockOFF(ref FileStream fsBlock, string strArbeitsplatzNr = null)
        {
            Int32 iErg = 0;
            // Must be called with the same workstation number as SQLBlockON, or it targets another
            // file.
            string strBlockDatei = DBCode.GetSCHUH() + "SQLKonvertierung.block";
            if (strArbeitsplatzNr != null && strArbeitsplatzNr.Trim() != string.Empty)
                strBlockDatei = strBlockDatei + "." + strArbeitsplatzNr.Trim();

            // Without an open stream nothing is deleted and -1 is returned, so a leftover block
            // file can't be cleared this way.
            if (fsBlock != null)
            {
                try
                {
                    // The stream is closed before the delete, because the exclusive handle would
                    // keep the file from being deleted.
                    fsBlock.Close();
                    try
                    {
                        System.IO.File.Delete(strBlockDatei);
                        fsBlock = null;
                    }
                    catch
                    {
                        iErg = -3;
                        // fsBlock is set to null on every path that had a stream, even when the
                        // close or the delete failed.
                        fsBlock = null;
                    }
                }
                catch
                {
                    iErg = -2;
                    fsBlock = null;
                }
            }
            else
                iErg = -1;
            return iErg;
        }

        /// <summary>
        /// Löscht die Datensätze der App-Import-Datei VERKFEHL, die sich durch Storno-Rücknahmen gegenseitig aufheben (Verkauf und zugehörige Storno-Rücknahme).
        /// </summary>
        /// <param name="bAutoModus">Modus (falls true, werden keinerlei Rückmeldungen gegeben, da Prozess automatisch im Hintergrund abläuft)</param>
        /// <param name="strKasseNr">Kasse für die die Datensätze entbucht werden sollen.</param>
        /// <param name="iSonstigeKasseArt">Art der sonstigen Kasse (bestimmt Protokolldatei und Bemerkungstext).</param>
        /// <returns>Anzahl der entbuchten Datensätze.</returns>
        public static Int32 bereinigeVERKFEHL_Plattform24(bool bAutoModus, string strKasseNr, string strFehlerFiliale, int iSonstigeKasseArt, System.ComponentModel.BackgroundWorker worker, System.ComponentModel.DoWorkEventArgs e)
        {
            // Each matched pair adds two, for the return and its sale.
            Int32 iAnzahlGeloeschteSaetze = 0;

            // Protocol texts use the fixed language "049".
            string strMandantenSprache = "049";
            DBDatei VERKFEHL = new DBDatei("VERKFEHL");
            // A second handle on VERKFEHL: the first walks the file in natural order, while the
            // second seeks the referenced sale through the VERKFKBP index without moving the
            // first.
            DBDatei VERKAUF = new DBDatei("VERKFEHL");
            AI_KasseVerkauf Verkauf = new AI_KasseVerkauf();

            if (!VERKFEHL.isValid())
            {
                schreibeProtokollDatei_Plattform24(iSonstigeKasseArt, "Datei VERKFEHL konnte nicht geöffnet werden");
                return -1;
            }
            VERKFEHL.select();
            VERKFEHL.top();

            if (!VERKAUF.isValid())
            {
                schreibeProtokollDatei_Plattform24(iSonstigeKasseArt, "Datei VERKFEHL konnte nicht geöffnet werden");
                return -2;
            }
            VERKAUF.select("VERKFKBP");
            // The sale key is built as in SucheBelegVERKFEHL: till as given, receipt and position
            // zero-padded to the NUMMER and POS widths.
            string strVKKey = "{0}" + string.Format("{{1:D0{0}}}", VERKFEHL.GetFeldLen("NUMMER")) + string.Format("{{2:D0{0}}}", VERKFEHL.GetFeldLen("POS"));

            int iPos = 0, iGes = VERKFEHL.recCount();
            while (!VERKFEHL.eof())
            {
                iPos++;
                //Prüfung ob Abbruch
                if (worker != null)
                {
                    if (worker.CancellationPending == true)
                    {
                        e.Cancel = true;
                        break;
                    }
                    else
                        worker.ReportProgress(iPos * 100 / iGes);
                }
                //Prüfung ob Abbruch
                if (!VERKFEHL.deleted() && VERKFEHL.GetBool("RUECKNAHME") && !VERKFEHL.GetBool("GEBUCHT") && VERKFEHL.GetStr("KASSE") == strKasseNr)
                {
                    // Candidates are unposted, undeleted returns of this till. The referenced sale
                    // must be on the same till, have a receipt number and VKSTORNO above 0, exist,
                    // and be unposted too.
                    string strKasse = VERKFEHL.GetTrim("V_KASSE");
                    int iBelegVK = VERKFEHL.GetInt("V_NUMMER");
                    int iPosVK = VERKFEHL.GetInt("V_POS");
                    int iStorno = VERKFEHL.GetInt("VKSTORNO");
                    if (strKasse == strKasseNr && iBelegVK > 0 && iStorno > 0 && VERKAUF.HISSeek(string.Format(strVKKey, strKasse, iBelegVK, iPosVK)) == DBCode.__r4success && !VERKAUF.GetBool("GEBUCHT"))
                    {
                        string strIDStorno = VERKFEHL.GetStr("ID");
                        string strIDVerkauf = VERKAUF.GetStr("ID");
                        DateTime dtKassenDatumZeit;
                        try
                        {
                            // Till date and time come from JAHR, MONAT, TAG and the HHmm in ZEIT;
                            // a bad value falls back to now.
                            dtKassenDatumZeit = new DateTime(VERKFEHL.GetInt("JAHR"), VERKFEHL.GetInt("MONAT"), VERKFEHL.GetInt("TAG"), Convert.ToInt32(VERKFEHL.GetStr("ZEIT").Substring(0, 2)), Convert.ToInt32(VERKFEHL.GetStr("ZEIT").Substring(2, 2)), 0);
                        }
                        catch
                        {
                            dtKassenDatumZeit = DateTime.Now;
                        }

                        schreibeProtokollDatei_Plattform24(iSonstigeKasseArt, "Bereinige Verkauf mit Storno-Ruecknahme:");

                        // The same AI_KasseVerkauf object loads the sale and then the return, so
                        // both are logged before anything is deleted.
                        Verkauf.load(strIDVerkauf);
                        schreibeProtokollDatei_Plattform24(iSonstigeKasseArt, "Infos Verkauf:", false);
                        schreibeProtokollDatei_Plattform24(iSonstigeKasseArt, Verkauf.VerkaufInfos(strMandantenSprache), false);
                        Verkauf.load(strIDStorno);
                        schreibeProtokollDatei_Plattform24(iSonstigeKasseArt, "Infos Storno-Rücknahme:", false);
                        schreibeProtokollDatei_Plattform24(iSonstigeKasseArt, Verkauf.VerkaufInfos(strMandantenSprache), false);


                        // VKSTORNO 2 also undoes the stock effect for the return's article and
                        // size at the sale's ALT_FIL1 branch through BestandStorno_Plattform24.
                        // Its result isn't checked, and the pair is deleted either way.
                        if (iStorno == 2)
                        {
                            schreibeProtokollDatei_Plattform24(iSonstigeKasseArt, "Bestandsanpassungen wegen Storno-KZ 2", false);
                            //Bestandsanpassungen wegen Storno-KZ 2
                            BestandStorno_Plattform24(VERKFEHL.GetStr("IARTNR"), VERKFEHL.GetInt("GROESSE"), dtKassenDatumZeit, VERKAUF.GetStr("ALT_FIL1"), strFehlerFiliale, iSonstigeKasseArt);
                        }

                        // The return is deleted before the sale.
                        Verkauf.loesche(strIDStorno);
                        iAnzahlGeloeschteSaetze++;
                        Verkauf.loesche(strIDVerkauf);
                        iAnzahlGeloeschteSaetze++;
                    }
                }
                VERKFEHL.skip();
            }

            VERKFEHL.close();
            VERKFEHL.Dispose();
            VERKAUF.close();
            VERKAUF.Dispose();
            Verkauf.Dispose();

            return iAnzahlGeloeschteSaetze;
        }

        public static Int32 BestandStorno_Plattform24(string strIArtNr, Int32 iGroesseInGG, DateTime dtDatumZeit, string strFiliale, string strFehlerFiliale, int iSonstigeKasseArt)
        {
            Int32 iMaxGG = MiroRo.Misc.AI_Einstellungen.MaxGroesse;

            // Returns 0 on success or when no action is taken, and -1 to -4 or -6 for the failures
            // it logs.
            using (MiroRo.Artikel.AI_Artikel Artikel = new AI_Artikel(strIArtNr))
            {
                if (!Artikel.istGueltig())
                {
                    schreibeProtokollDatei_Plattform24(iSonstigeKasseArt, string.Format("Bestandsanpassung konnte nicht durchgeführt werden: IArtNr {0} ist ungültig", strIArtNr), false);
                    return -1;
                }
                // The size must lie within the article's own size range.
                if (iGroesseInGG < Artikel.getGrVon() || iGroesseInGG > Artikel.getGrBis())
                {
                    schreibeProtokollDatei_Plattform24(iSonstigeKasseArt, string.Format("Bestandsanpassung konnte nicht durchgeführt werden: Größe {0} ungültig für IArtNr {1} ist ungültig", iGroesseInGG, strIArtNr), false);
                    return -2;
                }
                using (MiroRo.Basisdaten.AI_Filiale FilialeVorgang = MiroRo.Basisdaten.AI_Filiale.getObject(strFiliale))
                {
                    if (!FilialeVorgang.istGueltig())
                    {
                        schreibeProtokollDatei_Plattform24(iSonstigeKasseArt, string.Format("Bestandsanpassung konnte nicht durchgeführt werden: Filiale {0} ist ungültig", strFiliale), false);
                        return -3;
                    }
                }
                // The branch needs a positive stock in that size. Sizes are one-based, so size 3
                // reads index 2.
                if (Artikel.getBestAll(strFiliale)[iGroesseInGG - 1] <= 0)
                {
                    schreibeProtokollDatei_Plattform24(iSonstigeKasseArt, string.Format("Bestandsanpassung konnte nicht durchgeführt werden: Kein Bestand in Filiale {0} vorhanden", strFiliale), false);
                    return -4;
                }
                // An invalid error branch is logged and cleared, which switches to the stock
                // correction path.
                if (strFehlerFiliale != string.Empty)
                {
                    using (MiroRo.Basisdaten.AI_Filiale FilialeVorgang = MiroRo.Basisdaten.AI_Filiale.getObject(strFehlerFiliale))
                    {
                        if (!FilialeVorgang.istGueltig())
                        {
                            schreibeProtokollDatei_Plattform24(iSonstigeKasseArt, string.Format("Bestandsanpassung durch Verschiebung in Filiale {0} konnte nicht durchgeführt werden: Fehler-Filiale {1} ist ungültig", strFehlerFiliale, strFehlerFiliale), false);
                            schreibeProtokollDatei_Plattform24(iSonstigeKasseArt, string.Format("Bestandsanpassung wird über Bestandkorrektur durchgeführt"), false);
                            strFehlerFiliale = "";
                        }
                    }
                }
                if (strFehlerFiliale == string.Empty)
                {
                    // The correction array holds -1 at the size slot; size 3 sets index 2,
                    // lowering the branch's stock by one piece.
                    int[] iKorrektur = new int[iMaxGG];
                    iKorrektur[iGroesseInGG - 1] = -1;
                    string strBemerkung = "";
                    // The remark text is chosen by iSonstigeKasseArt; types without a case, such
                    // as 1, get an empty remark.
                    if (iSonstigeKasseArt == 0)
                        strBemerkung = "Storno-Rücknahme cyvimex/dorraTor";
                    else if (iSonstigeKasseArt == 2)
                        strBemerkung = "Storno-Rücknahme Alrovan Marktplatz";
                    else if (iSonstigeKasseArt == 3)
                        strBemerkung = "Storno-Rücknahme Melsalio";
                    else if (iSonstigeKasseArt == 4)
                        strBemerkung = "Storno-Rücknahme Zalnenia24";
                    else if (iSonstigeKasseArt == 5)
                        strBemerkung = "Storno-Rücknahme Elvarel Plentymarkets";
                    else if (iSonstigeKasseArt == 6)
                        strBemerkung = "Storno-Rücknahme DALTETEC Plentymarkets";
                    else if (iSonstigeKasseArt == 7)
                        strBemerkung = "Storno-Rücknahme SELTEZO Tradebyte";
                    else if (iSonstigeKasseArt == 99)
                        strBemerkung = "Storno-Rücknahme Sonst. Kasse Standard";

                    // Stock correction dated at the till time, using the XChange correction type.
                    Artikel.korrigiereBestandDiff(strFiliale, iKorrektur, strBemerkung, "", AI_Artikel.BKorrArtXChangeOrchest, false, false, dtDatumZeit);
                    schreibeProtokollDatei_Plattform24(iSonstigeKasseArt, string.Format("Bestandskorrektur in Filiale {0} erfolgreich durchgeführt", strFiliale), false);
                }
                else
                {
                    using (AI_Umlager Umlage = new AI_Umlager())
                    {
                        int[] iAnzahl = new int[iMaxGG];
                        iAnzahl[iGroesseInGG - 1] = 1;
                        // Transfers one piece to the error branch, but only when WindowsUml() is
                        // on; otherwise nothing happens and 0 is returned.
                        if (MiroRo.Misc.AI_Einstellungen.WindowsUml())
                        {
                            string strErg=null;
                            Umlage.erzeugeWarenverschiebung(strIArtNr, Convert.ToInt32(strFiliale), Convert.ToInt32(strFehlerFiliale),
                                                                iAnzahl, AI_Umlager.ArtKassUml, false, out strErg, true, false, dtDatumZeit);
                            // A non-empty strErg counts as success. Prefixed with the article
                            // number, it addresses the new transfer when the remark is set.
                            if (strErg != null && strErg.Length > 0)
                            {
                                schreibeProtokollDatei_Plattform24(iSonstigeKasseArt, string.Format("Warenverschiebung von Filiale {0} in Filiale {1} erfolgreich durchgeführt", strFiliale, strFehlerFiliale), false);
                                if (iSonstigeKasseArt == 0)
                                    Umlage.setBemerkung(strIArtNr + strErg, "Storno-Rücknahme cyvimex/dorraTor");
                                else if (iSonstigeKasseArt == 2)
                                    Umlage.setBemerkung(strIArtNr + strErg, "Storno-Rücknahme Alrovan Marktplatz");
                                else if (iSonstigeKasseArt == 3)
                                    Umlage.setBemerkung(strIArtNr + strErg, "Storno-Rücknahme Melsalio");
                                else if (iSonstigeKasseArt == 4)
                                    Umlage.setBemerkung(strIArtNr + strErg, "Storno-Rücknahme Zalnenia24");
                                else if (iSonstigeKasseArt == 5)
                                    Umlage.setBemerkung(strIArtNr + strErg, "Storno-Rücknahme Elvarel Plentymarkets");
                                else if (iSonstigeKasseArt == 6)
                                    Umlage.setBemerkung(strIArtNr + strErg, "Storno-Rücknahme DALTETEC Plentymarkets");
                                else if (iSonstigeKasseArt == 7)
                                    Umlage.setBemerkung(strIArtNr + strErg, "Storno-Rücknahme SELTEZO Tradebyte");
                                else if (iSonstigeKasseArt == 99)
                                    Umlage.setBemerkung(strIArtNr + strErg, "Storno-Rücknahme Sonst. Kasse Standard");
                            }
                            else
                            {
                                schreibeProtokollDatei_Plattform24(iSonstigeKasseArt, string.Format("Bestandsanpassung konnte nicht durchgeführt werden: Fehler bei Warenverschiebung von Filiale {0} in Filiale {1}", strFiliale, strFehlerFiliale), false);
                                return -6;
                            }
                        }
                    }
                }
            }
            return 0;
        }

        /// <summary>
        /// Schreibt Protokoll-Notiz in Protokolldatei
        /// </summary>
        /// <param name="iKasseSonstArt">Art der Kasse</param>
        /// <param name="strText">Text der in die Protokolldatei geschrieben werden soll.</param>
        public static void schreibeProtokollDatei_Plattform24(int iKasseSonstArt, string strText)
        {
            // Prefixes each line with date and time.
            schreibeProtokollDatei_Plattform24(iKasseSonstArt, strText, true);
        }

        /// <summary>
        /// Schreibt Protokoll-Notiz in Protokolldatei
        /// </summary>
        /// <param name="iKasseSonstArt">Art der Kasse</param>
        /// <param name="strText">Text der in die Protokolldatei geschrieben werden soll.</param>
        /// <param name="bDatumZeit">Angabe ob bei jeder Zeile Datum & Zeit vorne angehängt werden soll.</param>
        public static void schreibeProtokollDatei_Plattform24(int iKasseSonstArt, string strText, bool bDatumZeit)
        {
            // Datei vorbereiten
            string strProtokollPfadUndDateiname;
            // One daily file per type, below the Debug folder relative to the process's current
            // directory; unknown types share the default folder. That folder must exist, because
            // StreamWriter doesn't create directories.
            switch (iKasseSonstArt)
            {
                case 1:
                    strProtokollPfadUndDateiname = "Debug\\HISXChangeMaster\\SynCore_ViPOS\\SynCore_ViPOS_" + System.DateTime.Now.ToString("yyyyMMdd") + ".txt";
                    break;
                case 2:
                    strProtokollPfadUndDateiname = "Debug\\HISXChangeMaster\\AlrovanMarktplatz\\AlrovanMarktplatz_" + System.DateTime.Now.ToString("yyyyMMdd") + ".txt";
                    break;
                case 3:
                    strProtokollPfadUndDateiname = "Debug\\HISXChangeMaster\\Melsalio\\Melsalio_" + System.DateTime.Now.ToString("yyyyMMdd") + ".txt";
                    break;
                case 4:
                    strProtokollPfadUndDateiname = "Debug\\HISXChangeMaster\\Zalnenia24\\Zalnenia24_" + System.DateTime.Now.ToString("yyyyMMdd") + ".txt";
                    break;
                case 5:
                    strProtokollPfadUndDateiname = "Debug\\HISXChangeMaster\\ElvarelPlentymarkets\\ElvarelPlentymarkets_" + System.DateTime.Now.ToString("yyyyMMdd") + ".txt";
                    break;
                case 6:
                    strProtokollPfadUndDateiname = "Debug\\HISXChangeMaster\\DALTETECPlentymarkets\\DALTETECPlentymarkets_" + System.DateTime.Now.ToString("yyyyMMdd") + ".txt";
                    break;
                case 7:
                    strProtokollPfadUndDateiname = "Debug\\HISXChangeMaster\\DalnoRaTradebyte\\DalnoRaTradebyte_" + System.DateTime.Now.ToString("yyyyMMdd") + ".txt";
                    break;
                case 99:
                    strProtokollPfadUndDateiname = "Debug\\HISXChangeMaster\\SonstKasseStandard\\Standard_" + System.DateTime.Now.ToString("yyyyMMdd") + ".txt";
                    break;
                default:
                    strProtokollPfadUndDateiname = "Debug\\HISXChangeMaster\\dorraTor\\dorraTor_" + System.DateTime.Now.ToString("yyyyMMdd") + ".txt";
                    break;
            }
            // Appends using Encoding.Default.
            StreamWriter swWriter = new StreamWriter(strProtokollPfadUndDateiname, true, System.Text.Encoding.Default);
            //Datei schreiben
            if (bDatumZeit)
            {
                strText = DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + " " + strText;
            }
            else
            {
                // Continuation lines get 20 spaces: the 19 characters of a dd.MM.yyyy HH:mm:ss
                // stamp plus its separator, so text lines up under stamped lines.
                strText = new string(' ', 19) + " " + strText;
            }

            swWriter.WriteLine(strText);
            swWriter.Flush();
            swWriter.Close();
            swWriter.Dispose();
        }

        /// <summary>
        /// Builds a text report comparing each till's own text tables (item kinds, deposits,
        /// withdrawals, card types) with the central tables, and saves it where the user picks in a
        /// save dialog.
        /// </summary>
        public static void pruefeKassentexte()
        {
            SortedList<string, string> slKassen = new SortedList<string, string>(); //Kassennr => "OK" / "ALT" / "FEHLER" + "|" + Name

            using (DBDatei FILSTAT = new DBDatei("FILSTAT"))
            {
                if (FILSTAT.isValid() && FILSTAT.select("FILSTAT") == DBCode.__r4success)
                {
                    string[] strTokens;
                    // A till version must be four dot-separated numbers, compared part by part
                    // with iVersVerif.
                    int[] iKasseVers = new int[4];
                    int[] iVersVerif = new int[] { 100, 0, 16, 330 };
                    FILSTAT.HISTop();
                    while(!FILSTAT.eof())
                    {
                        // A wrong part count, or a part that isn't a number, marks the till
                        // FEHLER. Only the first FILSTAT row of a till decides its status.
                        strTokens = FILSTAT.GetTrim("VERS_KASSE").Split('.');
                        if (strTokens.Length == 4)
                        {
                            bool bError = false;
                            for(int i=0; i<=3; i++)
                            {
                                try
                                {
                                    iKasseVers[i] = Convert.ToInt32(strTokens[i]);
                                }
                                catch
                                {
                                    if (!slKassen.ContainsKey(FILSTAT.GetStr("KASSE")))
                                        slKassen.Add(FILSTAT.GetStr("KASSE"), "FEHLER|" + FILSTAT.GetTrim("NAME"));
                                    bError = true;
                                    break;
                                }
                            }

                            if (!bError)
                            {
                                bool bVersionAlt = iKasseVers[0] < iVersVerif[0] || (iKasseVers[0] == iVersVerif[0] && iKasseVers[1] < iVersVerif[1] || (iKasseVers[0] == iVersVerif[0] && iKasseVers[1] == iVersVerif[1] && iKasseVers[2] < iVersVerif[2]) || (iKasseVers[0] == iVersVerif[0] && iKasseVers[1] == iVersVerif[1] && iKasseVers[2] == iVersVerif[2] && iKasseVers[3] < iVersVerif[3]));
                                if (bVersionAlt && !slKassen.ContainsKey(FILSTAT.GetStr("KASSE")))
                                    slKassen.Add(FILSTAT.GetStr("KASSE"), "ALT|" + FILSTAT.GetTrim("NAME"));
                                if (!bVersionAlt && !slKassen.ContainsKey(FILSTAT.GetStr("KASSE")))
                                    slKassen.Add(FILSTAT.GetStr("KASSE"), "OK|" + FILSTAT.GetTrim("NAME"));
                            }
                        }
                        else if (!slKassen.ContainsKey(FILSTAT.GetStr("KASSE")))
                            slKassen.Add(FILSTAT.GetStr("KASSE"), "FEHLER|" + FILSTAT.GetTrim("NAME"));
                        FILSTAT.HISSkip();
                    }

                    FILSTAT.close();
                }
            }

            // Central texts are indexed by record number minus one, with 99 slots unless the table
            // has more records.
            string[] strWinArtikelart = new string[99];
            string[] strWinEinlage = new string[99];
            string[] strWinEntnahme = new string[99];

            using (DBDatei ARTI_ART = new DBDatei("ARTI_ART"))
            {
                if (ARTI_ART.isValid() && ARTI_ART.select() == DBCode.__r4success)
                {
                    if (ARTI_ART.recCount() > 99)
                    {
                        strWinArtikelart = new string[ARTI_ART.recCount()];
                        strWinEinlage = new string[ARTI_ART.recCount()];
                        strWinEntnahme = new string[ARTI_ART.recCount()];
                    }

                    ARTI_ART.top();
                    while (!ARTI_ART.eof())
                    {
                        // Record n fills slot n-1 and is compared with the till's entry n.
                        strWinArtikelart[ARTI_ART.recNo() - 1] = ARTI_ART.GetTrim("TEXT");
                        strWinEntnahme[ARTI_ART.recNo() - 1] = ARTI_ART.GetTrim("ENTNAHME");
                        strWinEinlage[ARTI_ART.recNo() - 1] = ARTI_ART.GetTrim("EINLAGE");
                        ARTI_ART.HISSkip();
                    }
                    ARTI_ART.close();
                }
            }

            // Card names get 10 slots unless KREDKART has more records.
            string[] strWinKreditkarten = new string[10];

            using (DBDatei KREDKART = new DBDatei("KREDKART"))
            {
                if (KREDKART.isValid() && KREDKART.select() == DBCode.__r4success)
                {
                    if (KREDKART.recCount() > 10)
                    {
                        strWinKreditkarten = new string[KREDKART.recCount()];
                    }

                    KREDKART.top();
                    while (!KREDKART.eof())
                    {
                        strWinKreditkarten[KREDKART.recNo() - 1] = KREDKART.GetTrim("BEZEICH");
                        KREDKART.HISSkip();
                    }
                    KREDKART.close();
                }
            }

            using (DBDatei FIL_AART = new DBDatei("FIL_AART"))
            using (DBDatei FIL_EINL = new DBDatei("FIL_EINL"))
            using (DBDatei FIL_ENTN = new DBDatei("FIL_ENTN"))
            using (DBDatei FIL_KART = new DBDatei("FIL_KART"))
            {
                if (FIL_AART.isValid() && FIL_AART.select("FIL_AART") == DBCode.__r4success &&
                    FIL_EINL.isValid() && FIL_EINL.select("FIL_EINL") == DBCode.__r4success &&
                    FIL_ENTN.isValid() && FIL_ENTN.select("FIL_ENTN") == DBCode.__r4success &&
                    FIL_KART.isValid() && FIL_KART.select("FIL_KART") == DBCode.__r4success)
                {
                    // Key widths come from the length of the ART field as currently read; length 2
                    // gives {0:D02}, so entry 5 of till "12" is sought as "1205".
                    string strArtikelart = string.Format("{{0:D0{0}}}", FIL_AART.GetStr("ART").Length);
                    string strEinlage = string.Format("{{0:D0{0}}}", FIL_EINL.GetStr("ART").Length);
                    string strEntnahme = string.Format("{{0:D0{0}}}", FIL_ENTN.GetStr("ART").Length);
                    string strKartenart = string.Format("{{0:D0{0}}}", FIL_KART.GetStr("ART").Length);

                    string strOutputBuffer = "";
                    string strKasse, strKassenart, strKassenvers, strDetailsBuffer;
                    // slKassen is a SortedList, so tills appear in key order. Each value splits at
                    // the bar into status and the part after it.
                    foreach (KeyValuePair<string, string> keyKasse in slKassen)
                    {
                        strKasse = keyKasse.Key;
                        strKassenart = keyKasse.Value.Substring(0, keyKasse.Value.IndexOf("|"));
                        strKassenvers = keyKasse.Value.Substring(keyKasse.Value.IndexOf("|") + 1);

                        if (strOutputBuffer != string.Empty)
                            strOutputBuffer = strOutputBuffer + "\r\n" + new string('-', 80) + "\r\n";
                        strOutputBuffer = strOutputBuffer + "KASSE " + strKasse + " " + strKassenvers + ": \r\n";
                        switch (strKassenart)
                        {
                            case "ALT":
                                strOutputBuffer = strOutputBuffer + "Texte konnten nicht geprüft werden, Kassenversion zu alt\r\n";
                                break;
                            case "FEHLER":
                                strOutputBuffer = strOutputBuffer + "Texte konnten nicht geprüft werden, da die Kassenversion nicht bestimmt werden konnte\r\n";
                                break;
                            case "OK":
                                strDetailsBuffer = "";
                                // For each slot, only till texts that exist and aren't blank are
                                // reported. A differing or missing central text is an error, and
                                // an identical one is listed as removable at the till. An empty
                                // details buffer prints OK.
                                for (int i = 0; i < strWinArtikelart.Count(); i++)
                                {
                                    if (FIL_AART.HISSeek(strKasse + string.Format(strArtikelart, (i + 1))) == DBCode.__r4success && FIL_AART.GetTrim("TEXT") != string.Empty)
                                    {
                                        strDetailsBuffer = strDetailsBuffer + (i + 1).ToString() + " ";
                                        if (FIL_AART.GetTrim("TEXT") != strWinArtikelart[i])
                                        {
                                            if (strWinArtikelart[i] == string.Empty)
                                                strDetailsBuffer = strDetailsBuffer + "FEHLER: Kein Text in HIS::WIN eingetragen (HIS::POS: " + FIL_AART.GetTrim("TEXT") + ")\r\n";
                                            else
                                                strDetailsBuffer = strDetailsBuffer + "FEHLER: Abweichender Text (HIS::WIN: " + strWinArtikelart[i] + " / HIS::POS: " + FIL_AART.GetTrim("TEXT") + ")\r\n";
                                        }
                                        else
                                        {
                                            strDetailsBuffer = strDetailsBuffer + "Identischer Text \"" + strWinArtikelart[i] + "\" sollte an Kasse entfernt werden\r\n";
                                        }
                                    }
                                }
                                if (strDetailsBuffer == string.Empty)
                                    strOutputBuffer = strOutputBuffer + "ARTIKELARTEN: OK\r\n";
                                else
                                    strOutputBuffer = strOutputBuffer + "ARTIKELARTEN:\r\n" + strDetailsBuffer;
                                strOutputBuffer = strOutputBuffer + "\r\n";
                                strDetailsBuffer = "";
                                // The same comparison for deposits against the EINLAGE texts.
                                for (int i = 0; i < strWinEinlage.Count(); i++)
                                {
                                    if (FIL_EINL.HISSeek(strKasse + string.Format(strEinlage, (i + 1))) == DBCode.__r4success && FIL_EINL.GetTrim("TEXT") != string.Empty)
                                    {
                                        strDetailsBuffer = strDetailsBuffer + (i + 1).ToString() + " ";
                                        if (FIL_EINL.GetTrim("TEXT") != strWinEinlage[i])
                                        {
                                            if (strWinEinlage[i] == string.Empty)
                                                strDetailsBuffer = strDetailsBuffer + "FEHLER: Kein Text in HIS::WIN eingetragen (HIS::POS: " + FIL_EINL.GetTrim("TEXT") + ")\r\n";
                                            else
                                                strDetailsBuffer = strDetailsBuffer + "FEHLER: Abweichender Text (HIS::WIN: " + strWinEinlage[i] + " / HIS::POS: " + FIL_EINL.GetTrim("TEXT") + ")\r\n";
                                        }
                                        else
                                        {
                                            strDetailsBuffer = strDetailsBuffer + "Identischer Text \"" + strWinEinlage[i] + "\" sollte an Kasse entfernt werden\r\n";
                                        }
                                    }
                                }
                                if (strDetailsBuffer == string.Empty)
                                    strOutputBuffer = strOutputBuffer + "EINLAGEN: OK\r\n";
                                else
                                    strOutputBuffer = strOutputBuffer + "EINLAGEN:\r\n" + strDetailsBuffer;
                                strOutputBuffer = strOutputBuffer + "\r\n";
                                strDetailsBuffer = "";
                                // The same comparison for withdrawals against the ENTNAHME texts.
                                for (int i = 0; i < strWinEntnahme.Count(); i++)
                                {
                                    if (FIL_ENTN.HISSeek(strKasse + string.Format(strEntnahme, (i + 1))) == DBCode.__r4success && FIL_ENTN.GetTrim("TEXT") != string.Empty)
                                    {
                                        strDetailsBuffer = strDetailsBuffer + (i + 1).ToString() + " ";
                                        if (FIL_ENTN.GetTrim("TEXT") != strWinEntnahme[i])
                                        {
                                            if (strWinEntnahme[i] == string.Empty)
                                                strDetailsBuffer = strDetailsBuffer + "FEHLER: Kein Text in HIS::WIN eingetragen (HIS::POS: " + FIL_ENTN.GetTrim("TEXT") + ")\r\n";
                                            else
                                                strDetailsBuffer = strDetailsBuffer + "FEHLER: Abweichender Text (HIS::WIN: " + strWinEntnahme[i] + " / HIS::POS: " + FIL_ENTN.GetTrim("TEXT") + ")\r\n";
                                        }
                                        else
                                        {
                                            strDetailsBuffer = strDetailsBuffer + "Identischer Text \"" + strWinEntnahme[i] + "\" sollte an Kasse entfernt werden\r\n";
                                        }
                                    }
                                }
                                if (strDetailsBuffer == string.Empty)
                                    strOutputBuffer = strOutputBuffer + "ENTNAHMEN: OK\r\n";
                                else
                                    strOutputBuffer = strOutputBuffer + "ENTNAHMEN:\r\n" + strDetailsBuffer;
                                strOutputBuffer = strOutputBuffer + "\r\n";
                                strDetailsBuffer = "";
                                // The same comparison for card types against the KREDKART names.
                                for (int i = 0; i < strWinKreditkarten.Count(); i++)
                                {
                                    if (FIL_KART.HISSeek(strKasse + string.Format(strKartenart, (i + 1))) == DBCode.__r4success && FIL_KART.GetTrim("TEXT") != string.Empty)
                                    {
                                        strDetailsBuffer = strDetailsBuffer + (i + 1).ToString() + " ";
                                        if (FIL_KART.GetTrim("TEXT") != strWinKreditkarten[i])
                                        {
                                            if (strWinKreditkarten[i] == string.Empty)
                                                strDetailsBuffer = strDetailsBuffer + "FEHLER: Kein Text in HIS::WIN eingetragen (HIS::POS: " + FIL_KART.GetTrim("TEXT") + ")\r\n";
                                            else
                                                strDetailsBuffer = strDetailsBuffer + "FEHLER: Abweichender Text (HIS::WIN: " + strWinKreditkarten[i] + " / HIS::POS: " + FIL_KART.GetTrim("TEXT") + ")\r\n";
                                        }
                                        else
                                        {
                                            strDetailsBuffer = strDetailsBuffer + "Identischer Text \"" + strWinKreditkarten[i] + "\" sollte an Kasse entfernt werden\r\n";
                                        }
                                    }
                                }
                                if (strDetailsBuffer == string.Empty)
                                    strOutputBuffer = strOutputBuffer + "KREDITKARTEN: OK\r\n";
                                else
                                    strOutputBuffer = strOutputBuffer + "KREDITKARTEN:\r\n" + strDetailsBuffer;
                                strOutputBuffer = strOutputBuffer + "\r\n";
                                break;
                        }
                    }

                    FIL_AART.close();
                    FIL_EINL.close();
                    FIL_ENTN.close();
                    FIL_KART.close();

                    // Aktuelles Verzeichnis merken
                    string strCurrPath = System.Environment.CurrentDirectory;
                    // The current directory was saved above and is restored afterwards, because a
                    // file dialog may change it and schreibeProtokollDatei_Plattform24 builds its
                    // paths relative to it.
                    SaveFileDialog saveFileDialog1 = new SaveFileDialog();
                    saveFileDialog1.Filter = "Text-Dateien (*.txt)|*.txt";
                    if (saveFileDialog1.ShowDialog() == DialogResult.OK)
                    {
                        try
                        {
                            // The report replaces an existing file, since append is false. A write
                            // error is shown with the exception text.
                            System.IO.StreamWriter sWriter = new System.IO.StreamWriter(saveFileDialog1.FileName, false);
                            sWriter.Write(strOutputBuffer);
                            sWriter.Close();
                        }
                        catch (Exception exc)
                        {
                            MessageBox.Show("Datei konnte nicht erzeugt werden" + "\r\n" + exc.ToString(), "FEHLER", MessageBoxButtons.OK);
                        }
                    }
                    // Verzeichnis wieder setzen
                    System.Environment.CurrentDirectory = strCurrPath;
                }
            }
        }
    }
}
