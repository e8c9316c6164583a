#!/usr/bin/env python3
"""Writes the plainest HIS data set: netz.mem, the .MEM files, DICTIO.DBF, the text table HISTEXT
and the empty tables the update programs (001 SysaZo, 018 QuabeTraUpdate) open.

    python3 make_data.py [target folder]     (default: the folder of this script)

Layout (netz.mem holds the folders absolute, as the code joins its paths with backslashes, which
Mono maps only in an absolute path; start the programs from the target folder, which is their own
folder N_SCHUH, and run the script again when the folder moves):
    netz.mem            N_DBF=<target>/DBF/  N_USER=<target>/DBF/USER/  N_MEMO=<target>/DBF/MEMO/
                        N_SCHUH=<target>/  N_BILDER=<target>/DBF/BILDER/  N_ARBPLATZ=<target>/DBF/ARBPLATZ/
    DBF/*.DBF           dBase III tables (indexes .ntx are built on first open from DICTIO)
    DBF/MEMO/*.MEM      Clipper memory files
    DBF/USER/*.ini      INI files of the user folder (global.ini, HISBackOfficeTool.INI), DBF/ARBPLATZ/global.ini the workstation's
    XChange/MDE/        the folders of the till's MDE import (Import, OK, Fehler)
    DBF/XChange/Protokolle/  the protocols of the batch runner and the back office
"""
import datetime
import os
import struct
import sys

FOLDERS = {"N_DBF": "DBF/", "N_USER": "DBF/USER/", "N_MEMO": "DBF/MEMO/", "N_SCHUH": "./",
           "N_BILDER": "DBF/BILDER/", "N_ARBPLATZ": "DBF/ARBPLATZ/"}

# .MEM variables: name -> value (str: C, bool: L, int/float: N)
MEM = {
    "SYSTEM.MEM": {"P_WAEHR": "EUR", "P_EORCHETR": False, "P_FURNART": 0, "P_ISWARGRP": 4},
    "KALK.MEM": {"K_SVER": 19.0},
    "ARTIKNR.MEM": {"A_GESLEN": 11, "A_LEN1": 4, "A_MASKE": "9999-99-99999"},
    "INVENTUR.MEM": {"WINV_ERST": False},
}
# INI files: (folder, name) -> section -> {key: value}. The global INI's [Einstellungen] SumZeiFIL
# is the branch of the head office's totals rows (ARTDAT, WINVBEST ...), one no branch has; the
# workstation's global INI gives its station number (the run of the season picking).
INI = {
    ("N_USER", "global.ini"): {"Einstellungen": {"SumZeiFIL": "000"}},
    ("N_ARBPLATZ", "global.ini"): {"Einstellungen": {"Station": "1"}},
}
# the MDE import's folders in HISBackOfficeTool.INI [Server], which the batch runner reads with [Einstellungen]
# Salamander=1 (/IMPORTMDESALA), made and written absolute by main(): the job
# moves a file into "<folder>\<date_time>", whose backslash Mono maps only in an absolute path
MDE_FOLDERS = {"PfadImportMDE": "XChange/MDE/Import", "PfadImportMDEOK": "XChange/MDE/OK",
               "PfadImportMDEFehler": "XChange/MDE/Fehler"}

UPDATE_FIELDS = [("DATEINAME", "C", 10, 0), ("FELDNAME", "C", 10, 0), ("FELDTYP", "C", 1, 0),
                 ("FELDLAENGE", "N", 4, 0), ("FELDDECLEN", "N", 2, 0), ("INHAUPTDB", "L", 1, 0),
                 ("INKOMPLDB", "L", 1, 0), ("INAENDDB", "L", 1, 0), ("INFO", "C", 60, 0),
                 ("VERKUERZEN", "L", 1, 0), ("FKT_NEU", "C", 60, 0), ("FKT_AEND", "C", 60, 0),
                 ("ID", "C", 10, 0)]
ATTRI_FIELDS = [("KENNUNG", "N", 6, 0), ("TEXT", "C", 60, 0), ("KURZ", "C", 10, 0)]

# the fields of a price group (PREISGRP, MANPRGR, DISPPREI)
PREIS_FIELDS = ([("IARTNR", "C", 6, 0), ("GRUPPE", "C", 2, 0), ("GRANF", "N", 2, 0), ("GREND", "N", 2, 0),
                 ("GRVON", "N", 2, 0), ("GRBIS", "N", 2, 0), ("EK_PREIS", "N", 10, 2), ("RED_SKONTO", "N", 10, 2),
                 ("RABATT", "N", 6, 2)]
                + [("RABTXT%d" % i, "C", 10, 0) for i in range(1, 11)] + [("RABVON%d" % i, "C", 1, 0) for i in range(1, 11)]
                + [("RABPROZ%d" % i, "N", 6, 2) for i in range(1, 11)]
                + [("SKONTO", "N", 6, 2), ("SKONTOTAGE", "N", 3, 0), ("REKLA_RAB", "N", 6, 2), ("REKLRABVON", "C", 1, 0),
                   ("TRANS_KOST", "N", 10, 2), ("ZOLL", "N", 10, 2), ("ZINS", "N", 6, 2), ("VALUTA", "N", 3, 0)]
                + [(f, "N", 10, 2) for f in ("VK1", "VK2", "VK3", "PRAEMIE", "MISCHEKB", "MISCHEKN", "MISCHEKBE", "MISCHEKNE")]
                + [("KAT_NR", "C", 20, 0), ("PR_AKTIV", "C", 3, 0), ("WAEHRUNG", "C", 3, 0), ("WAEHRKURS", "N", 12, 6),
                   ("WAEHRBET", "N", 10, 2), ("WAEHRDAT", "D", 8, 0), ("MWST", "N", 1, 0), ("IST_EURO", "C", 1, 0),
                   ("AZ", "C", 4, 0)])

# table -> (fields, records)
TABLES = {
    "DICTIO": ([("DATEI", "C", 10, 0), ("NAME", "C", 12, 0), ("EXPRESSION", "C", 200, 0),
                ("FILTER", "C", 100, 0), ("UNIQUE", "L", 1, 0), ("DESCENDING", "L", 1, 0),
                ("RECYCLING", "N", 1, 0), ("RECNO_OPT", "L", 1, 0), ("IDXMANDANT", "L", 1, 0),
                ("UEBERGEHEN", "L", 1, 0)],
               [["DICTIO", "DICTIO", "upper(datei)+upper(name)", "", False, False, 0, False, False, False],
                ["DBUPDATE", "DBUPDATE", "upper(dateiname)+upper(feldname)", "", False, False, 0, False, False, False],
                ["DBUPCHEK", "DBUPCHEK", "upper(dateiname)+upper(feldname)", "", False, False, 0, False, False, False],
                ["DBUPFLEN", "DBUPFLEN", "upper(dateiname)+upper(feldname)", "", False, False, 0, False, False, False],
                ["HISTEXT", "HISTEXT", "STR(PROGNR,6)+STR(DLGNR,4)+STR(TXTNR,6)", "", False, False, 0, False, False, False],
                # the tags the cloud reports, POSXChange, the mobile app and the photo box select
                ["ARTIKEL", "ARTIKEL", "IARTNR", "", False, False, 0, False, False, False],
                ["VERKAUF", "VERK_FID", "FILIALE+ID", "", False, False, 0, False, False, False],
                ["VERKAUF", "VERK_ID", "ID", "", False, False, 0, False, False, False],
                ["RCKNAHME", "RCK_FID", "FILIALE+ID", "", False, False, 0, False, False, False],
                ["RCKNAHME", "RCK_ID", "ID", "", False, False, 0, False, False, False],
                ["VSP_BVKA", "VSP_BVID", "VERKID", "", False, False, 0, False, False, False],
                ["BRM_UMS", "BRM_UMS", "JAHR+MONAT+TAG+FILIALE+STUNDE", "", False, False, 0, False, False, False],
                ["VSP_BVKA", "VSP_BRID", "RCKID", "", False, False, 0, False, False, False],
                ["KUNDEN", "KUNDMAND", "MANDANT+NUMMER", "", False, False, 0, False, False, False],
                ["VERKTEMP", "VERKTEMP", "KASSE+BELEGNR+POS+AUSWAHLNR+AUSWAHLPOS", "", False, False, 0, False, False, False],
                ["GUTSTEMP", "GUTSTEMP", "KASSE+BELEGNR+POS", "", False, False, 0, False, False, False],
                ["GUTSTEMP", "GUTSTGUT", "GUT_NUMMER+GUT_KASSE", "", False, False, 0, False, False, False],
                ["WE_TEMP", "WE_TEMP", "KASSE+WE_NUMMER", "", False, False, 0, False, False, False],
                ["WV_TEMP", "WV_TEMP", "KASSE+VORGANGTYP+WV_NUMMER+VERSCHI_NR+IARTNR+GROESSE", "", False, False, 0, False, False, False],
                ["WVIMPKAS", "WVIMPKAS", "FILIALE+NUMMER", "", False, False, 0, False, False, False],
                ["WVIMPKAS", "WVIMPKID", "ID", "", False, False, 0, False, False, False],
                ["WVIMPKAS", "WVIMPKKN", "ART+IARTNR+KASSE+NUMMER", "", False, False, 0, False, False, False],
                ["WVIMPKAS", "WVIMPKDZ", "KASSE+DATUM+ZEIT+ART", "", False, False, 0, False, False, False],
                ["WVIMPKAS", "WVIMPKVN", "ART+KASSE+IARTNR+VERSCHI_NR", "", False, False, 0, False, False, False]]),
    "HISTEXT": ([("PROGNR", "N", 6, 0), ("DLGNR", "N", 4, 0), ("TXTNR", "N", 6, 0), ("TEXT", "C", 254, 0)], []),
    "DBUPDATE": (UPDATE_FIELDS, []),
    "DBUPCHEK": (UPDATE_FIELDS, []),
    "DBUPFLEN": ([("ID", "C", 10, 0), ("DATEINAME", "C", 10, 0), ("FELDNAME", "C", 10, 0),
                  ("REF_DATEI", "C", 10, 0), ("REF_FELD", "C", 10, 0), ("MOD_LAENGE", "N", 4, 0),
                  ("DEZ_AEND", "L", 1, 0), ("REF_DEZIMP", "N", 2, 0), ("DEZ_IMPLIZ", "N", 2, 0),
                  ("FKT_AEND", "C", 60, 0)], []),
    # the factory article number (2001) switched on, so the attribute import may replace it
    "ARTATTRI": (ATTRI_FIELDS + [("AKTIV", "L", 1, 0)], [(2001, "Fabrikartikelnummer", "FabArtNr", True)]),
    "KUNATTRI": (ATTRI_FIELDS, []),
    "ARTATNEU": (ATTRI_FIELDS, []),
    "KUNATNEU": (ATTRI_FIELDS, []),
    # master data, attribute catalogues, protocol (010's AI_Filiale ... AI_GlobalFnkt)
    "FILIALEN": ([("NUMMER", "C", 3, 0), ("KURZ", "C", 10, 0), ("NAME1", "C", 30, 0), ("NAME2", "C", 30, 0),
                  ("STRASSE", "C", 30, 0), ("LAND", "C", 3, 0), ("PLZ", "C", 8, 0), ("ORT", "C", 30, 0),
                  ("TELEFON", "C", 20, 0), ("EMAIL", "C", 60, 0), ("TYP", "N", 1, 0), ("KONTOLS", "N", 6, 0),
                  ("ILN", "C", 13, 0), ("FIRMA", "C", 3, 0), ("ANZ_POS", "C", 3, 0), ("IST_LAGER", "C", 1, 0),
                  ("EV_NR", "C", 20, 0), ("EV_NR2", "C", 20, 0), ("EV_PASSW", "C", 20, 0), ("EV_PASSW2", "C", 20, 0),
                  ("IST_EAN", "L", 1, 0), ("WAEHRUNG", "C", 3, 0), ("OR_MODUS", "N", 1, 0), ("OR_HDLFIL", "C", 10, 0),
                  ("INAKTIV", "L", 1, 0), ("WORTMANN", "L", 1, 0), ("SCHLIESSDT", "C", 8, 0), ("W_IDNR", "C", 20, 0)], []),
    "FIRMEN": ([("NUMMER", "C", 3, 0), ("NAME1", "C", 30, 0), ("NAME2", "C", 30, 0), ("STRASSE", "C", 30, 0),
                ("LAND", "C", 3, 0), ("PLZ", "C", 8, 0), ("ORT", "C", 30, 0), ("TELEFON", "C", 20, 0),
                ("TELEFAX", "C", 20, 0), ("MANDANT", "C", 2, 0), ("ILN", "C", 13, 0), ("EV_NR", "C", 20, 0),
                ("USTID", "C", 20, 0), ("DHL_ID", "N", 6, 0), ("VS_XMLEXP", "N", 1, 0), ("ECC_ID", "C", 20, 0),
                ("ECC_PASSW", "C", 20, 0), ("RECHTSFORM", "N", 3, 0), ("W_IDNR", "C", 20, 0), ("ELST_STNR", "C", 20, 0),
                ("NAT_PERSON", "L", 1, 0), ("NP_IDNR", "C", 20, 0), ("NP_ANREDE", "N", 2, 0), ("NP_VORNAME", "C", 30, 0),
                ("NP_NACHNAM", "C", 30, 0), ("NP_ZUSATZ", "C", 30, 0), ("NP_GEBDAT", "D", 8, 0)], []),
    "MANDANT": ([("NUMMER", "C", 2, 0), ("NAME", "C", 30, 0), ("WAEHRUNG", "C", 3, 0), ("SPRACHE", "C", 3, 0),
                 ("HAUPTMANDA", "C", 1, 0), ("KALKSKONTO", "C", 1, 0), ("KALKTRANS", "C", 1, 0), ("KALKZOLL", "C", 1, 0),
                 ("AIKUNDNR", "C", 10, 0), ("AIKUNDKENN", "C", 20, 0), ("MWST", "C", 30, 0)],
                [["01", "Mandant 1", "EUR", "049", "J", "", "", "", "", "", ""]]),  # SPRACHE: a SPRACHEN number
    "FILSTAT": ([("KASSE", "C", 3, 0), ("ANZ_POS", "C", 3, 0)]
               + [(f, "C", 20, 0) for f in ("NAME", "FILIALE", "FEHLER_FIL", "INI_SECT", "UEB_ART", "VERS_KASSE", "UPD_AUFTR",
                                            "ALT_FIL1", "ALT_FIL2", "UEB_ZEIT", "ALT_UEBZT", "EXT_ID_VK", "EXT_ID_RCK",
                                            "FF_FUNKT", "FF_LAGER", "FF_BACKOFF", "FF_ZEIT", "KUNDNR_VON", "KUNDNR_BIS",
                                            "LIEF_ZEIG", "PW_KASSE", "PW_STATIST", "PW_SCHUBL", "PW_STORNO", "PW_ABSCHL",
                                            "PW_JOURNAL", "PW_ZEITAEN", "PW_EKANZ", "PW_LAGER", "PW_GUTSCH", "PW_PROZCOU",
                                            "PW_BETRRCK", "PW_RKSV", "PW_RKSV_MS", "PW_RKSV_SE", "AI_SERIENR", "RICHTLINIE",
                                            "EINLAG_FIL", "TSE_SERNR")]
               + [(f, "C", 8, 0) for f in ("ALT_FIL1VO", "ALT_FIL1BI", "ALT_FIL2VO", "ALT_FIL2BI", "ANSCHAFFDT",
                                           "INBETR_DAT", "AUSSERBDAT", "EINLAG_DAT")]
               + [(f, "C", 60, 0) for f in ("URL", "CC_POSXINI", "HW_HERST", "HW_MODELL", "HW_MANUELL", "AUSSERBGRD",
                                            "ELST_ABWFA", "ELST_BEMER")]
               + [(f, "D", 8, 0) for f in ("UEB_DATUM", "ALT_UEBDAT", "BILD_UEBDT", "ALT_BILDDT", "INV_DATUM")]
               + [(f, "N", 6, 0) for f in ("SONST_ART", "STATUS", "INAKT_GRD", "KD_NEUMM", "KD_AENDMM", "PORT", "MO_FTP", "TSEID")]
               + [(f, "L", 1, 0) for f in ("INAKTIV", "ABFRAGEST", "VERK_ABRUF", "BO_BUCHEN", "BETRAGSRCK", "DATEN_RCK",
                                           "BILDER_UEB", "DOK_VERSND", "VERKNR_FIL")], []),
    "PERSONAL": ([("NUMMER", "C", 4, 0), ("MANDANT", "C", 2, 0), ("ANREDE", "C", 10, 0), ("NACHNAME", "C", 30, 0),
                  ("VORNAME", "C", 30, 0), ("STRASSE", "C", 30, 0), ("LAND", "C", 3, 0), ("PLZ", "C", 8, 0),
                  ("ORT", "C", 30, 0), ("EMAIL", "C", 60, 0), ("TELEFON", "C", 20, 0), ("BESCHREIB1", "C", 60, 0),
                  ("GEBDATUM", "D", 8, 0), ("EINTRITT", "D", 8, 0), ("AUSTRITT", "D", 8, 0), ("KUNDREFNR", "C", 8, 0),
                  ("VWLKONTO", "C", 20, 0)], []),
    "LIEFERER": ([("NUMMER", "N", 5, 0), ("MANDANT", "C", 2, 0), ("NAME1", "C", 30, 0), ("NAME2", "C", 30, 0),
                  ("NAME3", "C", 30, 0), ("ZUSATZ", "C", 30, 0), ("STRASSE", "C", 30, 0), ("LAND", "C", 3, 0),
                  ("PLZ", "C", 8, 0), ("ORT", "C", 30, 0), ("SPRACHE", "N", 3, 0), ("ILN", "C", 13, 0),
                  ("ZTR_ILN", "C", 13, 0), ("BEST_NR", "C", 20, 0), ("ECC_LIEFID", "C", 20, 0), ("VALUTA", "N", 4, 0),
                  ("FTP_PORT", "N", 5, 0), ("FTP_MODE", "N", 1, 0), ("EDI_PRGUE", "N", 1, 0)]
                 + [(f, "C", 60, 0) for f in ("EMAIL1", "EMAIL2", "REMAIL", "VEMAIL", "EDI_EMAIL", "FTP_NAME", "FTP_PASSW",
                                              "FTP_URL", "FTP_ZIEL", "FTP_QUELL", "FTP_FINGPR", "SFTP_KEY", "FTP_LOKZI",
                                              "FTP_LOKQU", "SPOCC_ARTE", "PSV_NAME", "PSV_LAND", "PSV_PLZ", "PSV_ORT",
                                              "PSV_STRASS", "PSV_EMAIL", "PSV_ABWMAI")]
                 + [("VON%d" % i, "C", 10, 0) for i in range(1, 11)] + [("TXT%d" % i, "C", 20, 0) for i in range(1, 11)]
                 + [("PROZ%d" % i, "N", 6, 2) for i in range(1, 11)]
                 + [(f, "N", 8, 2) for f in ("SKONTO", "REKLARAB", "TRANS_KOST", "ZOLL")]
                 + [(f, "C", 1, 0) for f in ("REKLRABVON", "ORDRSP_PR", "ORDRSP_RAB", "ECK_PREIS", "ECK_TYP")]
                 + [(f, "L", 1, 0) for f in ("WE_CONTAIN", "AUFBEST", "NOSELECT", "ETIDRUCK", "SLSRPT_KVK", "FTP_PASSIV",
                                             "WORTMANN", "SPOCC_LAGM")], []),
    "KUNDEN": ([("MANDANT", "C", 2, 0), ("NUMMER", "C", 6, 0), ("REFNUMMER", "C", 20, 0), ("FAMNUMMER", "C", 6, 0)]
               + [(f, "C", 30, 0) for f in ("TITEL", "TITELL", "FIRMA", "FIRMAL", "ANREDE", "ANREDEL", "ANREDESIE",
                                            "ANREDEDU", "ANREDEIHR", "ANREDESIEL", "ANREDEDUL", "ANREDEIHRL", "NAME1",
                                            "NAME1L", "NAME2", "NAME2L", "ZUSATZ", "ZUSATZL", "STRASSE", "STRASSEL",
                                            "ORT", "ORTL", "KRED_INST", "KONTOINH", "DUP_NAME1", "DUP_NAME2", "DUP_ORT",
                                            "DUP_STRASS")]
               + [(f, "C", 60, 0) for f in ("EMAIL", "EMAILL", "BEMERK1", "BEMERK2", "BEMERK3", "BEMERK4", "BEMERK5")]
               + [(f, "C", 20, 0) for f in ("TELEFON1", "TELEFON1L", "TELEFAX", "TELEFAXL", "MOBILTEL", "MOBILTELL", "USTID",
                                            "LEITCODE", "BIC", "IBAN", "ABR_DATUM")]
               + [("LAND", "C", 3, 0), ("LANDL", "C", 3, 0), ("PLZ", "C", 8, 0), ("PLZL", "C", 8, 0), ("GESCHLECHT", "C", 1, 0),
                  ("GROESSE", "C", 5, 0), ("WEITE", "C", 5, 0), ("ABSATZ", "C", 5, 0), ("GESPERRT", "C", 1, 0),
                  ("KUNDENKART", "C", 1, 0), ("VERGESSEN", "C", 1, 0), ("ZUELDATVER", "C", 8, 0), ("GEBDATUM", "D", 8, 0),
                  ("DATUMKARTE", "D", 8, 0), ("RABATT", "N", 6, 2), ("RABATT_ART", "C", 1, 0), ("ABR_SUMME", "N", 12, 2),
                  ("BLZ", "N", 8, 0), ("KONTO", "N", 12, 0), ("FREITEXT", "M", 10, 0)]
               + [("MERKMAL%d" % i, "N", 4, 0) for i in range(1, 10)] + [("ERFDAT", "D", 8, 0), ("ERFZEIT", "C", 6, 0)], []),
    "KUNDSGVO": ([("FIRMA", "C", 3, 0), ("MANDANT", "C", 2, 0), ("KUND_NR", "C", 6, 0)]
                 + [(f, "C", 1, 0) for f in ("ZUGESTIMMT", "EMAIL", "TELEFON", "POST", "SMS")]
                 + [("USERDEF%d" % i, "C", 20, 0) for i in range(1, 7)], []),
    "WAEHRUNG": ([("KURZ", "C", 3, 0), ("BEZEICH", "C", 30, 0), ("FAKTOR", "N", 12, 6), ("KASSFAK", "N", 12, 6),
                  ("DATUM", "D", 8, 0), ("RES_PROZ", "N", 3, 0)], []),
    "KONTEN": ([("TEXT", "C", 30, 0), ("ABLZ", "C", 8, 0), ("AKTO", "C", 10, 0), ("ANAME0", "C", 30, 0),
                ("ANAME1", "C", 30, 0), ("ABANK", "C", 30, 0), ("AORT", "C", 30, 0), ("BESTAND", "C", 12, 0),
                ("DISK_NR", "N", 6, 0), ("LAST_TEXT", "C", 30, 0)], []),
    "ARTI_ART": ([("TEXT", "C", 30, 0), ("BUCHEN", "C", 1, 0), ("MWST", "N", 1, 0), ("ETART", "N", 3, 0),
                  ("AUFSCHLAG", "N", 8, 2)], []),
    # GG: the size run the articles store (010, 004 read it); NUMMER: the record number, which 018 keeps
    # there and 011's MDE export reads
    "GROESSEN": ([("GG", "N", 4, 0), ("NUMMER", "N", 4, 0), ("TXT", "C", 30, 0), ("GG_SUM", "N", 4, 0)]
                 + [(p + str(i), t, l, 0) for i in range(1, 41) for p, t, l in (("GR", "C", 5), ("GG", "N", 3), ("GGD", "C", 5), ("GGU", "C", 5))], []),
    "GROESGES": ([("TXT", "C", 30, 0)] + [("GR%d" % i, "C", 5, 0) for i in range(1, 61)], []),
    "PREISAKT": ([("AKTION", "C", 3, 0), ("BEZEICH", "C", 30, 0), ("ALT_PREIS", "N", 2, 0), ("PREIS", "N", 2, 0),
                  ("STARTDAT", "D", 8, 0), ("ENDDAT", "D", 8, 0)], []),
    "PREISGUE": ([("MANDANT", "C", 2, 0), ("IARTNR", "C", 6, 0), ("GRUPPE", "C", 3, 0), ("DATUM_AB", "C", 8, 0),
                  ("DATUM_BIS", "C", 8, 0), ("EKPREIS", "N", 12, 2), ("VKPREIS", "N", 12, 2)], []),
    "ILNIMPRT": ([("ILN", "C", 13, 0)], []),
    "HERKUNFT": ([("NUMMER", "N", 3, 0), ("LAND", "C", 30, 0), ("ISO", "C", 3, 0)], []),
    "LAENDER": ([("LAND", "C", 30, 0), ("LKZ", "C", 3, 0), ("ISO3166", "C", 3, 0), ("ISO3166_A2", "C", 2, 0),
                 ("ISO3166_A3", "C", 3, 0), ("IST_EU", "L", 1, 0)], []),
    "ANREDE": ([("NUMMER", "N", 2, 0), ("TEXT", "C", 30, 0)], []),
    "RECHTSFO": ([("NUMMER", "N", 3, 0), ("TEXT", "C", 60, 0)], []),
    "WARGRP": ([("NUMMER", "C", 4, 0), ("TEXT", "C", 30, 0), ("ETART", "N", 3, 0), ("ARTIART", "N", 3, 0),
                ("EAS_WGRP", "C", 30, 0)], []),
    "ZIELGRP": ([("NUMMER", "C", 2, 0), ("TEXT", "C", 30, 0)], []),
    "SAISONS": ([("NUMMER", "N", 3, 0), ("TEXT", "C", 30, 0), ("VON", "D", 8, 0), ("BIS", "D", 8, 0),
                ("STD_SAISON", "C", 30, 0)], []),
    "FARBEN": ([("NUMMER", "N", 3, 0), ("TEXT", "C", 30, 0), ("EAS_FARBE", "C", 30, 0)], []),
    "FORMEN": ([("NUMMER", "N", 3, 0), ("TEXT", "C", 30, 0)], []),
    "WEITEN": ([("NUMMER", "N", 3, 0), ("TEXT", "C", 30, 0), ("STD_WEITE", "C", 30, 0)], []),
    "MATERIAL": ([("NUMMER", "N", 3, 0), ("TEXT", "C", 30, 0), ("EAS_MAT", "C", 30, 0)], []),
    "SIGNALE": ([("NUMMER", "C", 3, 0), ("TEXT", "C", 30, 0)], []),
    "PREISKL": ([("NUMMER", "N", 3, 0), ("TEXT", "C", 30, 0)], []),
    "ETIKART": ([("NUMMER", "N", 3, 0), ("TEXT", "C", 30, 0), ("NAME", "C", 30, 0), ("TYP", "N", 2, 0)], []),
    "FEDAS": ([("KAT", "C", 1, 0), ("KATTEXT", "C", 30, 0), ("ERLEB", "C", 2, 0), ("ERLEBTEXT", "C", 30, 0),
               ("WHG", "C", 2, 0), ("WHGTEXT", "C", 30, 0), ("WARGRP", "C", 1, 0), ("WARGRPTEXT", "C", 30, 0),
               ("EAS_WGRP", "C", 30, 0)], []),
    "ECKVK": ([("ART", "C", 2, 0), ("VK", "N", 10, 2), ("WAEHRUNG", "C", 3, 0)], []),
    "PROTOKOL": ([("DATUM", "D", 8, 0), ("ZEIT", "C", 8, 0), ("IARTNR", "C", 6, 0), ("ARTIKELNR", "C", 20, 0),
                  ("FILIALE", "C", 3, 0), ("ART", "C", 20, 0)] + [("INFO%d" % i, "C", 60, 0) for i in range(1, 5)], []),
    # the movements (dispositions ARTBEST, goods receipts ART_EING, transfers WV_KOPF/
    # WV_POS/WV_ANFOR, sales VERKAUF, returns RCKNAHME, labels ETIKETT), the stock they book
    # (ARTDAT, size n in BGRn), picking (RUEST*), parcels (PKT_*) and the price protocol VKPROT;
    # ARTIKEL and FILIALEN are the master data's
    "ARTBEST": ([("IARTNR", "C", 6, 0), ("FILIALE", "C", 3, 0), ("JAHR", "C", 4, 0), ("MONAT", "C", 2, 0),
                 ("DEKADE", "C", 1, 0), ("AUF_NRINT", "C", 8, 0), ("AUF_NR", "C", 15, 0), ("AUF_DATUM", "D", 8, 0),
                 ("AUF_NRLIEF", "C", 15, 0), ("ORDERTYP", "C", 2, 0), ("VORMERK", "C", 3, 0), ("LIEFERANT", "C", 5, 0),
                 ("FUERSAIS", "C", 4, 0), ("MAHNUNG", "C", 1, 0), ("FSORTIREF", "C", 10, 0), ("DRUCKDAT", "D", 8, 0),
                 ("ERF_DATUM", "D", 8, 0)] + [("BEGR%d" % i, "N", 5, 0) for i in range(1, 21)], []),
    "ART_EING": ([("REF_ID", "C", 10, 0), ("IARTNR", "C", 6, 0), ("FILIALE", "C", 3, 0), ("JAHR", "C", 4, 0),
                  ("MONAT", "C", 2, 0), ("TAG", "C", 2, 0), ("EING_ZEIT", "C", 4, 0), ("EING_USER", "C", 4, 0),
                  ("AUF_NR", "C", 15, 0), ("LIEF_NR", "C", 15, 0), ("LIEFERANT", "C", 5, 0), ("ORDERTYP", "C", 2, 0),
                  ("DDEK", "C", 1, 0), ("DMONAT", "C", 2, 0), ("DJAHR", "C", 4, 0), ("STORNO", "D", 8, 0)]
                 + [("BGR%d" % i, "N", 5, 0) for i in range(1, 21)], []),
    "WV_KOPF": ([("IARTNR", "C", 6, 0), ("VERSCHI_NR", "C", 12, 0), ("ART", "C", 2, 0), ("STATUS", "C", 2, 0),
                 ("VONFIL", "C", 3, 0), ("ANFIL", "C", 3, 0), ("ERF_DAT", "D", 8, 0), ("ERF_ZEIT", "C", 4, 0),
                 ("ERF_USER", "C", 4, 0), ("LASTUSER", "C", 4, 0), ("LIEF_NR", "C", 12, 0), ("LIEF_DAT", "D", 8, 0),
                 ("LIEF_DRUCK", "L", 1, 0), ("LIEF_STATI", "C", 3, 0), ("RECH_NR", "C", 12, 0), ("RECH_DAT", "D", 8, 0),
                 ("RECH_DRUCK", "L", 1, 0), ("RECH_STATI", "C", 3, 0), ("RUEST_ID", "C", 6, 0), ("BEMERKUNG", "M", 10, 0)], []),
    "WV_POS": ([("IARTNR", "C", 6, 0), ("VERSCHI_NR", "C", 12, 0), ("GROESSE", "C", 2, 0), ("MENGE_SOLL", "N", 5, 0),
                ("MENGE_IST", "N", 5, 0), ("ERLEDIGT", "D", 8, 0), ("ERF_DAT", "D", 8, 0), ("ERF_ZEIT", "C", 4, 0),
                ("ERF_USER", "C", 4, 0), ("LASTUSER", "C", 4, 0)], []),
    "WV_ANFOR": ([("IARTNR", "C", 6, 0), ("VERSCHI_NR", "C", 12, 0), ("GROESSE", "C", 2, 0), ("KONTROLLNR", "C", 12, 0),
                  ("MENGE", "N", 5, 0), ("ABDATUM", "D", 8, 0), ("ABZEIT", "C", 4, 0), ("ANDATUM", "D", 8, 0),
                  ("ANZEIT", "C", 4, 0)], []),
    "VERKAUF": ([("ID", "C", 10, 0), ("IARTNR", "C", 6, 0), ("GROESSE", "C", 2, 0), ("JAHR", "C", 4, 0), ("MONAT", "C", 2, 0),
                ("TAG", "C", 2, 0), ("ZEIT", "C", 5, 0), ("FILIALE", "C", 3, 0), ("KASSE", "C", 3, 0), ("BELEGNR", "N", 6, 0),
                ("POS", "N", 3, 0), ("VERKAUFER", "C", 6, 0), ("KUND_NR", "C", 10, 0), ("PREIS", "N", 10, 2), ("MPREIS", "N", 10, 2),
                ("ORG_PREIS", "N", 10, 2), ("VKAKTIV", "N", 10, 2), ("RABATT", "N", 10, 2), ("EKB", "N", 10, 2), ("EKN", "N", 10, 2),
                ("PRAEMIE", "N", 8, 2), ("MPRAEMIE", "N", 8, 2), ("PRAEM_KAS", "N", 8, 2), ("KRED_KARTE", "N", 2, 0),
                ("REDGPOS", "C", 6, 0), ("REDGVORG", "C", 6, 0), ("ALT_FIL1", "C", 3, 0), ("GEBUCHT", "L", 1, 0),
                ("UMTAUSCH", "L", 1, 0), ("REKLAMIERT", "L", 1, 0), ("STORNO", "L", 1, 0), ("WAEHRUNG", "C", 3, 0),
                ("MANDANT", "C", 2, 0)], []),
    "RCKNAHME": ([("ID", "C", 10, 0), ("IARTNR", "C", 6, 0), ("GROESSE", "C", 2, 0), ("JAHR", "C", 4, 0), ("MONAT", "C", 2, 0),
                  ("TAG", "C", 2, 0), ("ZEIT", "C", 5, 0), ("FILIALE", "C", 3, 0), ("RUECKFIL", "C", 3, 0), ("V_DATUM", "D", 8, 0),
                  ("VERK_ID", "C", 10, 0), ("KASSE", "C", 3, 0), ("BELEGNR", "N", 6, 0), ("POS", "N", 3, 0), ("VERKAUFER", "C", 6, 0),
                  ("KUND_NR", "C", 10, 0), ("PREIS", "N", 10, 2), ("MPREIS", "N", 10, 2), ("ORG_PREIS", "N", 10, 2),
                  ("VKAKTIV", "N", 10, 2), ("RABATT", "N", 10, 2), ("EKB", "N", 10, 2), ("EKN", "N", 10, 2), ("PRAEMIE", "N", 8, 2),
                  ("MPRAEMIE", "N", 8, 2), ("PRAEM_KAS", "N", 8, 2), ("KRED_KARTE", "N", 2, 0), ("REDGPOS", "C", 6, 0),
                  ("REDGVORG", "C", 6, 0), ("ALT_FIL1", "C", 3, 0), ("REKLAM_NR", "C", 10, 0), ("VKSTORNO", "N", 1, 0),
                  ("GEBUCHT", "L", 1, 0), ("WAEHRUNG", "C", 3, 0), ("MANDANT", "C", 2, 0)], []),
    "ETIKETT": ([("IARTNR", "C", 6, 0), ("ARTIKEL_NR", "C", 20, 0), ("GROESSE", "C", 2, 0), ("FILIALE", "C", 3, 0),
                 ("ANZAHL", "N", 4, 0), ("EAN", "C", 13, 0), ("ART", "C", 1, 0), ("TEMP", "L", 1, 0), ("ERF_DAT", "D", 8, 0)], []),
    "RUESTKOP": ([("ID", "C", 6, 0), ("LAGER", "C", 3, 0), ("FILIALE", "C", 3, 0), ("ETAGE", "C", 2, 0), ("STATION", "C", 3, 0),
                  ("STATUS", "C", 1, 0), ("FERTIG", "C", 1, 0), ("ANZ_ARTI", "N", 5, 0), ("MENGE_GES", "N", 6, 0),
                  ("MENGEOFFEN", "N", 6, 0), ("LASTUSER", "C", 4, 0), ("ERFDAT", "D", 8, 0), ("ERFZEIT", "C", 4, 0)], []),
    "RUESTPOS": ([("ID", "C", 6, 0), ("LAGR_FIL", "C", 3, 0), ("LAGR_ETAGE", "C", 2, 0), ("LAGR_GANG", "C", 2, 0),
                  ("LAGR_REGAL", "C", 2, 0), ("LAGR_FACH", "C", 2, 0), ("IARTNR", "C", 6, 0), ("VERSCHI_NR", "C", 12, 0),
                  ("GROESSE", "C", 2, 0), ("MENGE_SOLL", "N", 5, 0), ("MENGE_IST", "N", 5, 0), ("ARTIKEL_NR", "C", 20, 0),
                  ("GROESS_BEZ", "C", 6, 0), ("WVART", "C", 2, 0), ("LAGER", "C", 3, 0), ("STATUS", "C", 1, 0),
                  ("FERTIG", "N", 5, 0)], []),
    "RUESTANF": ([("ID", "C", 6, 0), ("LFD_NR", "C", 5, 0), ("IARTNR", "C", 6, 0), ("VERSCHI_NR", "C", 12, 0),
                  ("GROESSE", "C", 2, 0), ("ERF_DAT", "D", 8, 0), ("ERF_ZEIT", "C", 4, 0)], []),
    "PKT_KOPF": ([("ID", "C", 8, 0), ("TRACKING", "C", 40, 0), ("VERSENDER", "C", 20, 0), ("FILIALE", "C", 3, 0),
                  ("ERFDAT", "D", 8, 0), ("ERFZEIT", "C", 6, 0), ("ERFBENUTZ", "N", 4, 0), ("AZ", "C", 4, 0)], []),
    "PKT_POS": ([("ID", "C", 8, 0), ("POS", "C", 3, 0), ("IARTNR", "C", 6, 0), ("GRIDX", "C", 2, 0),
                 ("ARTIKEL_NR", "C", 20, 0), ("GROESSE", "C", 6, 0), ("AZ", "C", 4, 0)], []),
    "VKPROT": ([("IARTNR", "C", 6, 0), ("MANDANT", "C", 2, 0), ("FILIALE", "C", 3, 0), ("GRUPPE", "C", 2, 0),
                ("VONDATUM", "C", 8, 0), ("BISDATUM", "C", 8, 0), ("VK", "N", 10, 2), ("WAEHRUNG", "C", 3, 0)], []),
    # the article master, prices, stock, storage places, custom property values,
    # fixed assortments, packing units, markers and saved filters; sizes per position
    # up to 40 (BGR/VGR/BEGR/GR1..40), fields as the article classes read and write them.
    "ARTIKEL": ([("IARTNR", "C", 6, 0), ("ARTIKEL_NR", "C", 11, 0), ("ART", "N", 2, 0), ("ARTIK_TYP", "C", 1, 0),
                 ("WARGRP", "C", 4, 0), ("EAS_WARGRP", "C", 6, 0), ("FED_KAT", "C", 1, 0), ("FED_ERLEB", "C", 2, 0),
                 ("LIEFERANT", "C", 5, 0), ("BEZUGNR", "N", 5, 0), ("LIEF_NR", "C", 20, 0), ("KAT_NR", "C", 20, 0),
                 ("BEZEICH", "C", 30, 0), ("ZUS_TEXT", "C", 30, 0), ("MARKE", "C", 20, 0), ("GRUNDART", "C", 20, 0),
                 ("ERSATZ_ART", "C", 30, 0), ("ZIELGRP", "C", 3, 0), ("SAISON", "N", 3, 0), ("FARBE", "N", 3, 0),
                 ("FORM", "N", 3, 0), ("WEITE", "N", 3, 0), ("MATERIAL", "N", 3, 0), ("PREISKLASS", "N", 2, 0),
                 ("GROESS", "N", 3, 0), ("EINHEIT", "N", 2, 0), ("ABW_ETI", "N", 3, 0), ("KENNNR", "C", 3, 0),
                 ("SIGNAL1", "C", 3, 0), ("SIGNAL2", "C", 3, 0), ("SIGNAL3", "C", 3, 0), ("LAGERORT", "C", 20, 0),
                 ("LIEFFIL", "C", 3, 0), ("FUER_FIL", "C", 3, 0), ("VER_CODE", "N", 2, 0), ("BEZREK", "C", 1, 0),
                 ("ETIDRUCK", "C", 1, 0), ("AUTODISPO", "N", 1, 0), ("LIEFZEIT", "N", 3, 0), ("ABSORT_ANZ", "N", 4, 0),
                 ("ANZ_BEST", "N", 6, 0), ("DISPO_VON1", "D", 8, 0), ("DISPO_BIS1", "D", 8, 0), ("DISPO_VON2", "D", 8, 0),
                 ("DISPO_BIS2", "D", 8, 0), ("LIEFBARAB", "C", 10, 0), ("LIEFBARBIS", "C", 10, 0), ("BESTBARAB", "C", 10, 0),
                 ("BESTBARBIS", "C", 10, 0), ("EDATUM1", "D", 8, 0), ("EDATUM", "D", 8, 0), ("ERF_DATUM", "D", 8, 0),
                 ("DEKADE", "C", 1, 0), ("MONAT", "C", 2, 0), ("JAHR", "C", 4, 0), ("NOSARTIKEL", "C", 1, 0),
                 ("BILD", "L", 1, 0), ("GEWICHT", "N", 8, 3), ("ZOLLTARIF", "C", 11, 0), ("HERKUNFT", "C", 2, 0),
                 ("ECC_ID", "C", 20, 0), ("ECC_ARTNR", "C", 20, 0), ("AZ", "C", 4, 0)], []),
    "ART_TXT2": ([("IARTNR", "C", 6, 0), ("ART", "N", 2, 0), ("POS", "N", 2, 0), ("TEXT", "C", 60, 0), ("AZ", "C", 4, 0)], []),
    "EAN_CODE": ([("IARTNR", "C", 6, 0), ("GROESSE", "C", 2, 0), ("CODE", "C", 13, 0), ("AZ", "C", 4, 0),
                  ("AZDAT", "C", 8, 0), ("AZZEIT", "C", 6, 0)], []),
    "ASINCODE": ([("IARTNR", "C", 6, 0), ("GROESSE", "C", 2, 0), ("CODE", "C", 10, 0), ("AZ", "C", 4, 0)], []),
    "PREISGRP": (PREIS_FIELDS, []),
    "MANPRGR": ([("MANDANT", "C", 2, 0), ("MWAEHRUNG", "C", 3, 0)] + PREIS_FIELDS, []),
    "DISPPREI": ([("AUF_NRINT", "C", 10, 0), ("MANDANT", "C", 2, 0), ("FILIALE", "C", 3, 0), ("PREISKOPIE", "N", 1, 0)] + PREIS_FIELDS, []),
    "FIL_PREI": ([("IARTNR", "C", 6, 0), ("FILIALE", "C", 3, 0), ("GRUPPE", "C", 2, 0), ("VALUTA", "N", 3, 0)]
                 + [(f, "N", 10, 2) for f in ("VK1", "VK2", "VK3", "EVK1", "EVK2", "EVK3")]
                 + [("PR_AKTIV", "C", 3, 0), ("WAEHRUNG", "C", 3, 0), ("AZ", "C", 4, 0)], []),
    "RED_PROT": ([("IARTNR", "C", 6, 0), ("FILIALE", "C", 3, 0), ("GRUPPE", "C", 2, 0), ("PREIS_ALT", "N", 10, 2),
                  ("PREIS_NEU", "N", 10, 2), ("AKTIV_ALT", "C", 3, 0), ("AKTIV_NEU", "C", 3, 0), ("ERF_DAT", "D", 8, 0),
                  ("ERF_ZEIT", "C", 8, 0)], []),
    "ARTDAT": ([("IARTNR", "C", 6, 0), ("FILIALE", "C", 3, 0)] + [("BGR%d" % i, "N", 4, 0) for i in range(1, 41)]
               + [("VGR%d" % i, "N", 4, 0) for i in range(1, 41)] + [("AZ", "C", 4, 0)], []),
    "BKORRPRT": ([("IARTNR", "C", 6, 0), ("FILIALE", "C", 3, 0), ("DATUM", "D", 8, 0), ("UHRZEIT", "C", 8, 0),
                  ("ART", "N", 2, 0), ("GRUND", "C", 30, 0), ("GRUND2", "C", 60, 0), ("BENUTZER", "C", 4, 0)]
                 + [("BEGR%d" % i, "N", 5, 0) for i in range(1, 41)]
                 + [(f, "N", 12, 2) for f in ("EKB_SUM", "EKN_SUM", "VK1_SUM", "VK_AKT_SUM")], []),
    "LAUFDET": ([("IARTNR", "C", 6, 0), ("FILIALE", "C", 3, 0), ("GROESSE", "N", 2, 0), ("MENGE", "N", 4, 0),
                 ("ERL_DATUM", "D", 8, 0)], []),
    "ART_LAGR": ([("IARTNR", "C", 6, 0), ("FILIALE", "C", 3, 0), ("ETAGE", "C", 2, 0), ("GANG", "C", 3, 0),
                  ("REGAL", "C", 3, 0), ("FACH", "C", 3, 0), ("GROESSE", "N", 2, 0), ("MENGE", "N", 5, 0),
                  ("LAGERFIL", "C", 3, 0), ("ERFDAT", "D", 8, 0), ("ERFZEIT", "C", 8, 0), ("AZ", "C", 4, 0)], []),
    "ISHOPART": ([("IARTNR", "C", 6, 0), ("ISHOPNR", "C", 3, 0), ("AKTIV", "L", 1, 0), ("AZ", "C", 4, 0)], []),
    "ISHOPFIL": ([("IARTNR", "C", 6, 0), ("ISHOPNR", "C", 3, 0), ("BESTANDFIL", "C", 3, 0), ("AZ", "C", 4, 0)], []),
    "DEFPROPS": ([("ID", "C", 4, 0), ("KURZNAME", "C", 20, 0), ("NAME", "C", 40, 0), ("DATATYPE", "C", 1, 0),
                  ("LAENGE", "N", 4, 0), ("DEZ", "N", 2, 0), ("MITLISTE", "L", 1, 0), ("COLL_ID", "C", 4, 0),
                  ("SHOPEXPORT", "L", 1, 0), ("TRANSLATE", "L", 1, 0)], []),
    "CUSTPROP": ([("ID", "C", 4, 0), ("KEY", "C", 10, 0), ("VALUE", "C", 60, 0), ("VALUE2", "C", 60, 0)], []),
    "CUSTLANG": ([("ID", "C", 4, 0), ("KEY", "C", 10, 0), ("SPRACHE", "C", 3, 0), ("VALUE", "C", 60, 0)], []),
    "ART_CUST": ([("IARTNR", "C", 6, 0), ("ID", "C", 4, 0), ("KEY", "C", 10, 0)], []),
    "ARTCUSTB": ([("IARTNR", "C", 6, 0), ("ID", "C", 4, 0), ("VALUE", "L", 1, 0)], []),
    "ARTCUSTC": ([("IARTNR", "C", 6, 0), ("ID", "C", 4, 0), ("VALUE", "C", 250, 0)], []),
    "ARTCUSTD": ([("IARTNR", "C", 6, 0), ("ID", "C", 4, 0), ("DATUM", "D", 8, 0)], []),
    "ARTCUSTN": ([("IARTNR", "C", 6, 0), ("ID", "C", 4, 0), ("VALUE", "N", 15, 4)], []),
    "FESTSORT": ([("IARTNR", "C", 6, 0), ("NR", "N", 3, 0), ("AKTIV", "L", 1, 0), ("BEZ", "C", 30, 0), ("EAN", "C", 13, 0),
                  ("MINDEST", "N", 4, 0)] + [("GR%d" % i, "N", 3, 0) for i in range(1, 41)], []),
    "ART_VPE": ([("IARTNR", "C", 6, 0), ("MENGE", "N", 4, 0)] + [("GR%d" % i, "N", 3, 0) for i in range(1, 41)], []),
    "MERKER": ([("ID", "C", 4, 0), ("NAME", "C", 30, 0), ("TEXT", "C", 60, 0), ("BENUTZER", "C", 4, 0),
                ("ANZ_ART", "N", 6, 0), ("ERFDAT", "D", 8, 0)], []),
    "MERKELE": ([("ID", "C", 4, 0), ("IARTNR", "C", 6, 0)], []),
    "FILTER": ([("ID", "N", 6, 0), ("ODER", "L", 1, 0)], []),
    "FILTELEM": ([("ID", "N", 6, 0), ("INFOTYP", "C", 3, 0), ("TYP", "C", 1, 0), ("KENNUNG", "C", 1, 0),
                  ("LFDNR", "N", 3, 0), ("ATTRIBUT", "C", 20, 0), ("PROPID", "C", 4, 0)], []),
    # the tables of the cloud reports, POSXChange, the mobile app and the photo box
    "VSP_BVKA": ([("VERKID", "C", 12, 0), ("RCKID", "C", 12, 0), ("BESTNR", "C", 10, 0), ("POS", "C", 3, 0)], []),
    # the mobile app's sales per branch and day (hour), which UmsatzdatenAufbereiten writes and its month
    # and year queries read
    "BRM_UMS": ([("FILIALE", "C", 3, 0), ("JAHR", "C", 4, 0), ("MONAT", "C", 2, 0), ("TAG", "C", 2, 0), ("STUNDE", "C", 2, 0),
                 ("VKIST", "N", 12, 2), ("MENGE", "N", 6, 0)], []),
    "BELEGB": ([("FILIALE", "C", 3, 0), ("VERBUCHT", "N", 6, 0), ("LAUFBUCH", "C", 8, 0), ("WEINGBUCH", "N", 6, 0),
                ("WV_BUCH", "N", 6, 0), ("KUMLDAT", "C", 8, 0), ("KUMLZEIT", "C", 6, 0)], []),
    "VERKTEMP": ([("KASSE", "C", 3, 0), ("FILIALE", "C", 3, 0), ("ART", "N", 2, 0), ("BELEGNR", "C", 6, 0), ("POS", "C", 3, 0),
                  ("DATUM", "D", 8, 0), ("ZEIT", "C", 5, 0), ("IARTNR", "C", 6, 0), ("GROESSE", "C", 2, 0), ("MENGE", "N", 4, 0),
                  ("PREIS", "N", 10, 2), ("WAEHRUNG", "C", 3, 0), ("PERSNR", "N", 4, 0), ("KUND_NR", "C", 6, 0),
                  ("REDGRUND_P", "N", 2, 0), ("REDGRUND_V", "N", 2, 0), ("AUSWAHLNR", "C", 8, 0), ("AUSWAHLPOS", "C", 3, 0),
                  ("STORNIERT", "L", 1, 0), ("IMP_DATUM", "C", 8, 0), ("IMP_ZEIT", "C", 6, 0), ("AZ", "C", 4, 0), ("AZDAT", "C", 8, 0)], []),
    "GUTSTEMP": ([("KASSE", "C", 3, 0), ("FILIALE", "C", 3, 0), ("BELEGNR", "C", 6, 0), ("POS", "C", 3, 0), ("GUT_NUMMER", "C", 10, 0),
                  ("GUT_KASSE", "C", 3, 0), ("GUT_ART", "N", 2, 0), ("BEW_ART", "C", 2, 0), ("BETRAG", "N", 10, 2),
                  ("WAEHRUNG", "C", 3, 0), ("DATUM", "D", 8, 0), ("ZEIT", "C", 5, 0), ("PERSNR", "C", 4, 0), ("KUND_NR", "C", 6, 0),
                  ("NUMMER_EXT", "C", 20, 0), ("BARAUS", "C", 1, 0), ("TEILEINLOE", "C", 1, 0), ("AUFLADBAR", "C", 1, 0),
                  ("GUELT_AB", "D", 8, 0), ("GUELT_BIS", "D", 8, 0), ("MWSTCODE", "N", 2, 0), ("MWST", "N", 6, 2),
                  ("STORNIERT", "L", 1, 0), ("IMP_DATUM", "C", 8, 0), ("IMP_ZEIT", "C", 6, 0), ("AZ", "C", 4, 0), ("AZDAT", "C", 8, 0)], []),
    "WE_TEMP": ([("KASSE", "C", 3, 0), ("FILIALE", "C", 3, 0), ("WE_NUMMER", "C", 6, 0), ("DATUM", "D", 8, 0), ("ZEIT", "C", 5, 0),
                 ("IARTNR", "C", 6, 0), ("GROESSE", "C", 2, 0), ("MENGE", "N", 4, 0), ("PERSNR", "N", 4, 0), ("STORNIERT", "L", 1, 0),
                 ("IMP_DATUM", "C", 8, 0), ("IMP_ZEIT", "C", 6, 0), ("AZ", "C", 4, 0), ("AZDAT", "C", 8, 0)], []),
    "WV_TEMP": ([("KASSE", "C", 3, 0), ("VORGANGTYP", "C", 3, 0), ("FILIALE", "C", 3, 0), ("VONFIL", "C", 3, 0), ("ANFIL", "C", 3, 0),
                 ("WV_NUMMER", "C", 6, 0), ("ART", "C", 1, 0), ("VERSCHI_NR", "C", 14, 0), ("ERFDAT", "C", 8, 0), ("ERFZEIT", "C", 6, 0),
                 ("IARTNR", "C", 6, 0), ("GROESSE", "C", 2, 0), ("MENGE", "N", 4, 0), ("PERSNR", "N", 4, 0), ("STORNIERT", "L", 1, 0),
                 ("IMP_DATUM", "C", 8, 0), ("IMP_ZEIT", "C", 6, 0), ("AZ", "C", 4, 0), ("AZDAT", "C", 8, 0)], []),
    # the transfers the mobile app books through the back office's till transfers (AI_KasseWV)
    "WVIMPKAS": ([("ID", "C", 8, 0), ("KASSE", "C", 3, 0), ("VERSCHI_NR", "C", 12, 0), ("VERSNR_ORG", "C", 12, 0), ("NUMMER", "C", 10, 0),
                  ("LAUFNR", "C", 3, 0), ("IARTNR", "C", 6, 0), ("ARTIKELNR", "C", 20, 0), ("FILIALE", "C", 3, 0), ("VONFILIALE", "C", 3, 0),
                  ("ANFILIALE", "C", 3, 0), ("GROESSE", "C", 2, 0), ("GROESSETXT", "C", 5, 0), ("MENGE", "N", 5, 0), ("MENGE_ORG", "N", 5, 0),
                  ("MENGE_SOLL", "N", 5, 0), ("MESOLL_ORG", "N", 5, 0), ("MENGE_GEBU", "N", 5, 0), ("DATUM", "C", 8, 0), ("ZEIT", "C", 6, 0),
                  ("ART", "C", 2, 0), ("TRANS_ID", "C", 20, 0), ("PERSNR", "C", 4, 0), ("ALT_FIL1", "C", 3, 0), ("AF1_MENGE", "N", 5, 0),
                  ("AF1_VERSNR", "C", 12, 0), ("ALT_FIL2", "C", 3, 0), ("AF2_MENGE", "N", 5, 0), ("AF2_VERSNR", "C", 12, 0),
                  ("ANZ_BUCH", "N", 3, 0), ("FEHLER", "N", 3, 0), ("GEBUCHT", "L", 1, 0), ("BUCHDAT", "C", 8, 0), ("BUCHZEIT", "C", 6, 0),
                  ("AZ", "C", 4, 0)], []),
    # tables of 019 VelnoVan (shop, marketplace and SPoCC exports, feed importers); AZ is the change
    # stamp; the fields 019 reads in tables defined above are added at the end of the tables
    "ISHOPSPR": ([("ISHOPNR", "C", 3, 0), ("SPRACHE", "C", 2, 0)], []),
    "ISHOPF2S": ([("ISHOPNR", "C", 3, 0), ("FILIALE", "C", 3, 0)], []),
    "ISHOPAKA": ([("IARTNR", "C", 8, 0), ("ISHOPNR", "C", 3, 0), ("KATEGORIE", "C", 6, 0)], []),
    "ISHOPATX": ([("IARTNR", "C", 6, 0), ("ISHOPNR", "C", 3, 0), ("SPRACHE", "C", 2, 0), ("KURZTEXT", "C", 60, 0), ("LANGTEXT", "C", 250, 0), ("AZ", "C", 4, 0)], []),
    "ISHOPCS": ([("IARTNR", "C", 8, 0), ("ISHOPNR", "C", 3, 0), ("CS_IARTNR", "C", 8, 0)], []),
    "ISHOPCS2": ([("IARTNR", "C", 8, 0), ("ISHOPNR", "C", 3, 0), ("CS_IARTNR", "C", 8, 0)], []),
    "ISHOPCS3": ([("IARTNR", "C", 8, 0), ("ISHOPNR", "C", 3, 0), ("CS_IARTNR", "C", 8, 0)], []),
    "ISHOPSPE": ([("ISHOPNR", "C", 3, 0), ("LIEFERANT", "C", 4, 0)], []),
    "ISHOPFTP": ([("IARTNR", "C", 8, 0), ("ISHOPNR", "C", 3, 0), ("LASTEXPORT", "C", 14, 0), ("TICK", "C", 20, 0)], []),
    "ISHOPWRP": ([("NUMMER", "C", 4, 0), ("SPRACHE", "C", 2, 0), ("TEXT", "C", 40, 0)], []),
    "ISHOPFAB": ([("NUMMER", "C", 4, 0), ("SPRACHE", "C", 2, 0), ("TEXT", "C", 40, 0)], []),
    "ISHOPMAT": ([("NUMMER", "C", 4, 0), ("SPRACHE", "C", 2, 0), ("TEXT", "C", 40, 0)], []),
    "ISHOPGRO": ([("ISHOPNR", "C", 3, 0), ("GGNR", "C", 4, 0), ("LIEFNR", "C", 4, 0)], []),
    "ISHOPW2K": ([("NUMMER", "C", 4, 0), ("ISHOPNR", "C", 3, 0), ("KATEGORIE", "C", 6, 0)], []),
    "LIEF2KAT": ([("NUMMER", "C", 4, 0), ("ISHOPNR", "C", 3, 0), ("KATEGORIE", "C", 6, 0)], []),
    "BILDKAT": ([("TEXT", "C", 40, 0)], []),
    "BLOCKBST": ([("IARTNR", "C", 8, 0), ("FILIALE", "C", 3, 0), ("AZ", "C", 4, 0)], []),
    "DEFCOLLS": ([("ID", "C", 4, 0), ("NAME", "C", 30, 0)], []),
    "WG2CUST": ([("NUMMER", "C", 4, 0), ("WARGRP", "C", 4, 0), ("ID", "C", 4, 0), ("KEY", "C", 20, 0)], []),
    "SPOCCART": ([("IARTNR", "C", 6, 0), ("LASTEXPART", "C", 14, 0), ("LASTEXPBES", "C", 14, 0), ("LASTEXPPRE", "C", 14, 0)], []),
    "OR_LIEF": ([("FIRMA", "C", 3, 0), ("H_LIEFNR", "C", 20, 0), ("H_LIEFNAME", "C", 40, 0), ("LIEFNR", "C", 4, 0)], []),
    "OR_WGRP": ([("FIRMA", "C", 3, 0), ("H_WGRPNR", "C", 20, 0), ("H_WGRPNAME", "C", 40, 0), ("WGRPNR", "C", 4, 0)], []),
    "OR_FARB": ([("FIRMA", "C", 3, 0), ("H_FARBNR", "C", 20, 0), ("H_FARBNAME", "C", 40, 0), ("FARBNR", "C", 3, 0)], []),
    "OR_SAIS": ([("FIRMA", "C", 3, 0), ("H_SAISNR", "C", 20, 0), ("H_SAISNAME", "C", 40, 0), ("SAISNR", "C", 3, 0)], []),
    "OR_MAT": ([("FIRMA", "C", 3, 0), ("H_MATNR", "C", 20, 0), ("H_MATNAME", "C", 40, 0), ("MATNR", "C", 3, 0)], []),
    "OR_MAPFE": ([("FIRMA", "C", 3, 0), ("H_ARTID", "C", 20, 0), ("DATUM_ZEIT", "C", 14, 0), ("LIEFERANT", "C", 1, 0), ("WG", "C", 1, 0), ("MATERIAL", "C", 1, 0), ("SAISON", "C", 1, 0), ("FARBE", "C", 1, 0)], []),
    "OR_ARTIK": ([("IARTNR", "C", 6, 0), ("FIRMA", "C", 3, 0), ("H_IARTNR", "C", 20, 0), ("H_ARTNR", "C", 40, 0), ("H_ARTNRANZ", "C", 20, 0), ("DEAKTIV", "C", 1, 0)], []),
    "OR_ARTPR": ([("IARTNR", "C", 6, 0), ("FIRMA", "C", 3, 0), ("GROESSE", "C", 2, 0), ("VK1", "N", 10, 2), ("IMPORT_DAT", "C", 14, 0)], []),
    "OR_ARSKU": ([("IARTNR", "C", 6, 0), ("FIRMA", "C", 3, 0), ("GROESSE", "C", 2, 0), ("H_ARTNR_GR", "C", 30, 0)], []),
    "OR_ARTGR": ([("IARTNR", "C", 6, 0), ("FIRMA", "C", 3, 0), ("GROESSE", "C", 2, 0), ("H_EAN", "C", 13, 0), ("H_GROETXT", "C", 10, 0)], []),
    "OR_CUSTP": ([("FIRMA", "C", 3, 0), ("CST_ARTNR", "C", 4, 0), ("CST_IARTNR", "C", 4, 0)], []),
    "OR_DATUP": ([("FIRMA", "C", 3, 0), ("ISHOPNR", "C", 3, 0), ("LIEFNR", "C", 4, 0), ("PREIS", "C", 1, 0), ("BILDER", "C", 1, 0), ("ISHOPFARBE", "C", 1, 0), ("ISHOPKTEXT", "C", 1, 0), ("ISHOPLTEXT", "C", 1, 0)], []),
    "OR_LIKOR": ([("IARTNR", "C", 8, 0), ("FIRMA", "C", 3, 0), ("DATUM_ZEIT", "C", 14, 0), ("LIEFNR_ALT", "C", 4, 0), ("LIEFNR_NEU", "C", 4, 0), ("GLN_ALT", "C", 13, 0), ("GLN_NEU", "C", 13, 0), ("LIEF_KORR", "C", 1, 0)], []),
    "OR_STAT": ([("FIRMA", "C", 3, 0), ("IMPORT_DAT", "C", 14, 0), ("IMP_UPDATE", "L", 1, 0), ("IMP_ANZGES", "N", 8, 0), ("IMP_ANZNEU", "N", 8, 0), ("IMP_ANZUPD", "N", 8, 0), ("IMP_ANZBES", "N", 8, 0)], []),
}

# index tags the master-data classes select
TABLES["DICTIO"][1].extend([
    ["PERSONAL", "PERSONAL", "NUMMER", "", False, False, 0, False, False, False],
])

# the index tags the movements' callers select
DICTIO_22 = [
    ("ARTDAT", "ARTDAT", "IARTNR+FILIALE"),
    ("ARTBEST", "ARTBEST", "IARTNR+FILIALE"),
    ("ARTBEST", "BESTDEK", "IARTNR+JAHR+MONAT+DEKADE+FILIALE"),
    ("ARTBEST", "ARTBESID", "AUF_NRINT+FILIALE"),
    ("ART_EING", "ART_EING", "IARTNR+FILIALE"),
    ("ART_EING", "EING_DAT", "JAHR+MONAT+TAG"),
    ("WV_KOPF", "WV_KOPF", "IARTNR+VERSCHI_NR"),
    ("WV_KOPF", "WV_LSFIL", "LIEF_STATI+VONFIL+ANFIL"),
    ("WV_KOPF", "WV_EDAT", "DTOS(ERF_DAT)"),
    ("WV_POS", "WV_POS", "IARTNR+VERSCHI_NR+GROESSE"),
    ("WV_POS", "WV_GRDAT", "IARTNR+GROESSE+DTOS(ERLEDIGT)"),
    ("WV_POS", "WV_PDAT", "DTOS(ERF_DAT)"),
    ("WV_ANFOR", "WV_ANFOR", "IARTNR+VERSCHI_NR+GROESSE"),
    ("VERKAUF", "VERKDAT", "JAHR+MONAT+TAG"),
    ("VERKAUF", "VERKIDAT", "IARTNR+JAHR+MONAT+TAG"),
    ("VERKAUF", "VERK_ART", "IARTNR+GROESSE"),
    ("RCKNAHME", "RCKDAT", "JAHR+MONAT+TAG"),
    ("RCKNAHME", "RCKIDAT", "IARTNR+JAHR+MONAT+TAG"),
    ("RUESTKOP", "RUESTKOP", "ID"),
    ("RUESTKOP", "RUESTLAG", "LAGER+STATUS"),
    ("RUESTKOP", "RUESTSTS", "STATUS+FERTIG"),
    ("RUESTPOS", "RUESTPOS", "ID+LAGR_FIL+LAGR_ETAGE+LAGR_GANG+LAGR_REGAL+LAGR_FACH+IARTNR+GROESSE"),
    ("RUESTPOS", "RUESTART", "IARTNR+GROESSE+LAGR_FIL+LAGR_ETAGE+LAGR_GANG+LAGR_REGAL+LAGR_FACH"),
    ("RUESTPOS", "RUESTWVP", "ID+IARTNR+VERSCHI_NR+GROESSE"),
    ("RUESTANF", "RUESTANF", "ID+LFD_NR"),
    ("PKT_KOPF", "PKT_KOPF", "ID"),
    ("PKT_KOPF", "PKT_TRCK", "TRACKING"),
    ("PKT_POS", "PKT_POS", "ID+POS"),
    ("VKPROT", "VKPROT", "IARTNR+MANDANT+FILIALE+GRUPPE+VONDATUM"),
]
TABLES["DICTIO"][1].extend([d, n, e, "", False, False, 0, False, False, False] for d, n, e in DICTIO_22)
# the client's prices in its own currency (MWAEHRUNG), as the price protocol reads them
TABLES["MANPRGR"][0].extend(("MVK%d" % i, "N", 10, 2) for i in (1, 2, 3))

# index tags the programs select on the article tables
TABLES["DICTIO"][1].extend([[t, n, e, "", False, False, 0, False, False, False] for t, n, e in [
    ("ARTIKEL", "IARTNR", "IARTNR"), ("ARTIKEL", "ARTNR", "ARTIKEL_NR"), ("ARTIKEL", "ARTFAB", "FABTRIM(LIEF_NR)"),
    ("ARTIKEL", "ARTKAT", "FABTRIM(KAT_NR)"), ("EAN_CODE", "EAN_IART", "IARTNR+GROESSE"),
    ("EAN_CODE", "EAN_CODE", "CODE"), ("ASINCODE", "ASINIART", "IARTNR+GROESSE"),
    ("PREISGRP", "PREISGRP", "IARTNR+GRUPPE"), ("MANPRGR", "MANPRGR", "MANDANT+IARTNR+GRUPPE"),
    ("FIL_PREI", "FIL_PREI", "IARTNR+FILIALE+GRUPPE"),
    ("BKORRPRT", "BKORRPRT", "IARTNR+FILIALE+DTOS(DATUM)"), ("ART_LAGR", "ART_LAGR", "IARTNR"),
    ("ART_TXT2", "ART_TXT2", "IARTNR"), ("ISHOPART", "ISHOPART", "IARTNR+ISHOPNR"),
    ("ISHOPFIL", "ISHOPFIL", "IARTNR+ISHOPNR"), ("DEFPROPS", "DEFPROPS", "ID"), ("CUSTPROP", "CUSTPROP", "ID+KEY"),
    ("CUSTLANG", "CUSTLANG", "ID+KEY+SPRACHE")]])
# the tables of register 001 (005's Kasse.*XXX classes, XXX = register): its closings
# ABSCH001 (layout chosen after ABSCHLUS), the 23 DSFinV-K tables the export reads, the sales,
# payment, return and withdrawal tables; FIRMEN's tax number; the FIRMEN and LAENDER tags
BON, ZNR, UST = ("BON_ID", "C", 40, 0), ("Z_NR", "C", 6, 0), ("UST_SCHLUE", "C", 2, 0)
BETRAG, POS = ("BETRAG", "N", 14, 2), ("POS_ZEILE", "C", 4, 0)
HIST = [("Z_NR_AB", "C", 6, 0), ("Z_NR_DATUM", "C", 8, 0)]
ADRESSE = [("NAME", "C", 50, 0), ("STRASSE", "C", 50, 0), ("PLZ", "C", 10, 0), ("ORT", "C", 50, 0), ("LAND", "C", 50, 0)]
ZAHLART = [("ZART_TYP", "C", 25, 0), ("AI_ZARTTYP", "N", 2, 0), ("ZART_NAME", "C", 60, 0)]
GV = [("GV_TYP", "C", 30, 0), ("AI_GV_TYP", "N", 3, 0), ("GV_NAME", "C", 40, 0)]
TABLES.update({
    "ABSCH001": ([("DATUM", "C", 8, 0), ("ZEIT", "C", 8, 0), ("ZNUMMER", "N", 6, 0)], []),
    "DSZAB001": ([("Z_KASSE_ID", "C", 50, 0), ZNR, ("Z_ERSTELLU", "C", 19, 0), ("BUCHTAG", "C", 10, 0),
                  ("TAXVERSION", "C", 10, 0), ("Z_START_ID", "C", 40, 0), ("Z_ENDE_ID", "C", 40, 0),
                  ("ZAHLUNGEN", "N", 14, 2), ("BARZAHLUNG", "N", 14, 2), ("AI_MANDANT", "C", 2, 0),
                  ("AI_FIRMA", "C", 3, 0), ("AI_FILIALE", "C", 3, 0), ("AI_KASSE", "C", 3, 0)], []),
    "DSHFR001": (HIST + [("AI_FIRMA", "C", 10, 0)] + ADRESSE + [("STNR", "C", 50, 0), ("USTID", "C", 50, 0)], []),
    "DSHFL001": (HIST + [("AI_FILIALE", "C", 10, 0)] + ADRESSE + [("USTID", "C", 50, 0)], []),
    "DSHKA001": (HIST + [("AI_KASSE", "C", 10, 0)]
                 + [(f, "C", 50, 0) for f in ("BRAND", "MODELL", "SERIENNR", "SW_BRAND", "SW_VERSION", "BASISWAEH")], []),
    "DSHUS001": ([("Z_NR_AB", "C", 6, 0), UST, ("SATZ", "N", 6, 2), ("BESCHREIB", "C", 55, 0)], []),
    "DSHTS001": ([("BON_ID_AB", "C", 40, 0), ("BON_ID_DAT", "C", 8, 0), ("TSE_ID", "C", 3, 0), ("SERIAL", "C", 100, 0),
                  ("SERIAL_OCT", "C", 100, 0), ("SIG_ALGO", "C", 40, 0), ("ZEITFORMAT", "C", 30, 0), ("PDENCODING", "C", 10, 0),
                  ("PUBLIC_KEY", "C", 250, 0), ("ZERTI_I", "C", 1000, 0), ("ZERTI_II", "C", 1000, 0),
                  ("ZERTID_BSI", "C", 50, 0), ("QRCODEVERS", "C", 10, 0)], []),
    "DSZGU001": ([ZNR] + GV + [UST, ("UMS_BRUTTO", "N", 14, 5), ("UMS_NETTO", "N", 14, 5), ("Z_UST", "N", 14, 5)], []),
    "DSZZA001": ([ZNR] + ZAHLART + [BETRAG, ("KASSE_ZART", "N", 3, 0)], []),
    "DSZWA001": ([ZNR, ("WAEHRUNG", "C", 3, 0), ("BETRAGWAEH", "N", 14, 2)], []),
    "DSKKO001": ([BON, ("BON_NR", "N", 10, 0), ("BON_TYP", "C", 30, 0), ("AI_BON_TYP", "N", 2, 0), ("BON_NAME", "C", 60, 0),
                  ("BON_STORNO", "C", 1, 0), ("BON_START", "C", 29, 0), ("BON_ENDE", "C", 29, 0), ("PERSNR", "C", 4, 0),
                  ("UMS_BRUTTO", "N", 14, 2), ("KUNDNR", "C", 10, 0), ("AI_SIGSTAT", "N", 2, 0), ("TSE_ID", "C", 3, 0)], []),
    "DSHPE001": ([("BON_ID_AB", "C", 40, 0), ("PERSNR", "C", 4, 0), ("NAME", "C", 50, 0)], []),
    "DSHKU001": ([("BON_ID_AB", "C", 36, 0), ("KUNDNR", "C", 10, 0), ("NAME", "C", 50, 0), ("KUNDE_TYP", "C", 50, 0)]
                 + ADRESSE[1:] + [("USTID", "C", 50, 0)], []),
    "DSKNO001": ([BON, ("BON_NOTIZ", "C", 250, 0)], []),
    "DSKUS001": ([BON, UST, ("BON_BRUTTO", "N", 14, 2), ("BON_NETTO", "N", 14, 2), ("BON_UST", "N", 14, 2)], []),
    "DSKZA001": ([BON] + ZAHLART + [("WAEHRUNG", "C", 3, 0), ("BETRAGWAEH", "N", 14, 2), BETRAG, ("KASSE_ZART", "N", 3, 0)], []),
    "DSPPO001": ([BON, POS, ("GUTSCHEINR", "C", 50, 0), ("ARTIKELTEX", "C", 250, 0)] + GV
                 + [("MENGE", "N", 8, 0), ("STK_BR", "N", 14, 2), ("AI_IARTNR", "C", 10, 0), ("AI_GROEPOS", "C", 2, 0),
                    ("AI_SUB_TYP", "N", 3, 0)], []),
    "DSHAR001": ([("BON_ID_AB", "C", 40, 0), ("AI_IARTNR", "C", 10, 0), ("AI_GROEPOS", "C", 2, 0), ("ART_NR", "C", 50, 0),
                  ("GTIN", "C", 50, 0), ("WARENGR_ID", "C", 40, 0), ("WARENGR", "C", 50, 0)], []),
    "DSPUS001": ([BON, POS, UST, ("POS_BRUTTO", "N", 14, 2)], []),
    "DSPPF001": ([BON, POS, ("PF_TYP", "C", 20, 0), ("AI_PF_TYP", "N", 2, 0), UST, ("PF_BRUTTO", "N", 14, 5)], []),
    "DSBRE001": ([BON, POS, ("REF_TYP", "C", 20, 0), ("AI_REF_TYP", "N", 2, 0), ("REF_NAME", "C", 40, 0),
                  ("REF_DATUM", "C", 29, 0), ("REF_ZKASID", "C", 50, 0), ("REF_Z_NR", "C", 6, 0), ("REF_BON_ID", "C", 40, 0)], []),
    "DSKTR001": ([BON, ("TSE_ID", "C", 3, 0), ("TANR", "C", 10, 0), ("TA_START", "N", 14, 0), ("START_UTC", "C", 30, 0),
                  ("TA_ENDE", "N", 14, 0), ("ENDE_UTC", "C", 30, 0), ("TA_VART", "C", 30, 0), ("SIGZ_START", "N", 14, 0),
                  ("SIGZ_ENDE", "N", 14, 0), ("TA_SIG", "C", 100, 0), ("TSE_VDATEN", "C", 250, 0), ("AI_SIGSTAT", "N", 2, 0),
                  ("DSTSIXXX", "N", 3, 0), ("DSTVDXXX", "N", 3, 0)], []),
    "DSKTS001": ([BON, ("LFD_NR", "C", 3, 0), ("TA_SIG", "C", 100, 0)], []),
    "DSKTV001": ([BON, ("LFD_NR", "C", 3, 0), ("TSE_VDATEN", "C", 250, 0)], []),
    "VERK_001": ([("NUMMER", "N", 8, 0), ("POS", "N", 3, 0), ("ART", "N", 3, 0), ("FILIALE", "C", 3, 0), ("KASSE", "C", 3, 0),
                  ("VERKAUFER", "C", 4, 0), ("KUND_NR", "C", 10, 0), ("EDV_NR", "C", 20, 0), ("GUT_NR", "C", 20, 0),
                  ("PREIS", "N", 12, 2), ("ORG_PREIS", "N", 12, 2), ("PRAEMIE", "N", 12, 2), ("REDGRUND", "N", 3, 0),
                  ("RUECKGRUND", "N", 3, 0), ("FEHLER", "N", 3, 0), ("VERSION", "N", 3, 0), ("GEBUCHT", "L", 1, 0),
                  ("AUSWAHLNR", "C", 10, 0), ("AUSWAHLPOS", "C", 3, 0), ("EGS_REF_NR", "C", 20, 0), ("PROZC_MAND", "C", 2, 0),
                  ("PROZC_NR", "C", 10, 0), ("PROZC_POS", "C", 3, 0), ("PROZC_REDG", "N", 3, 0), ("PROZC_WERT", "N", 12, 2)], []),
    "ZAHL_001": ([("NUMMER", "N", 8, 0), ("DATUM", "D", 8, 0), ("ZEIT", "C", 8, 0), ("PERS_NR", "C", 4, 0), ("STORNIERT", "L", 1, 0),
                  ("KART_ART", "N", 3, 0), ("NACHLASS", "N", 12, 2), ("NACHBETRAG", "N", 12, 2), ("REDGRUND", "N", 3, 0),
                  ("FREMDWAEHR", "C", 3, 0), ("INWAEHRUNG", "C", 3, 0), ("PROZC_MAND", "C", 2, 0), ("PROZC_NR", "C", 10, 0),
                  ("PROZC_POS", "C", 3, 0), ("PROZC_REDG", "N", 3, 0), ("PROZC_WERT", "N", 12, 2)], []),
    "RUECK001": ([("NUMMER", "N", 8, 0), ("POS", "N", 3, 0), ("DATUM", "D", 8, 0), ("FILIALE", "C", 3, 0), ("KASSE", "C", 3, 0),
                  ("VERKAUFER", "N", 4, 0), ("GRUNDTEXT", "C", 60, 0), ("V_KASSE", "C", 3, 0), ("V_NUMMER", "N", 8, 0),
                  ("V_POS", "N", 3, 0)], []),
    "ENT_001": ([("NUMMER", "N", 8, 0)], []),
})
TABLES["FIRMEN"][0].append(("STEUERNR", "C", 20, 0))
TABLES["DICTIO"][1].extend([
    ["FIRMEN", "FIRMEN", "NUMMER", "", False, False, 0, False, False, False],
    ["LAENDER", "LAEN_LKZ", "LKZ", "", False, False, 0, False, False, False],
    ["LAENDER", "LAEN_A2", "ISO3166_A2", "", False, False, 0, False, False, False],
])
    # 012 (MiroRoVB): vouchers and their history, the customers, markers, staff and
    # clients they name, the branch groups and evaluation parameters the evaluation manager reads
TABLES.update({
    "GUTSCHN": ([("MANDANT", "C", 2, 0), ("NUMMER", "C", 6, 0), ("KASSE", "C", 3, 0), ("NUMMER_EXT", "C", 20, 0),
                 ("FILIALE", "C", 3, 0), ("DATUM", "D", 8, 0), ("ART", "N", 3, 0), ("BETRAG", "N", 10, 2),
                 ("EINGAM", "D", 8, 0), ("EINGBETRAG", "N", 10, 2), ("EINGFIL", "C", 3, 0), ("KUNDE", "C", 6, 0),
                 ("PERSNR", "C", 6, 0), ("FREMDWAEHR", "C", 3, 0), ("SPERRE", "N", 1, 0), ("SPERR_TXT", "C", 40, 0),
                 ("USER", "C", 4, 0), ("BARAUS", "C", 1, 0), ("TEILEINLOE", "C", 1, 0), ("AUFLADBAR", "C", 1, 0),
                 ("GUELT_AB", "D", 8, 0), ("GUELT_BIS", "D", 8, 0), ("AUFLAD_DAT", "D", 8, 0),
                 ("AUFLBETRAG", "N", 10, 2), ("MWSTCODE", "N", 1, 0), ("MWST", "N", 5, 2), ("GECKOCODE", "C", 20, 0)], []),
    "GUTSCHNH": ([("NUMMER", "C", 6, 0), ("KASSE", "C", 3, 0), ("NUMMER_EXT", "C", 20, 0), ("BEW_ART", "N", 1, 0),
                  ("BETRAG", "N", 10, 2), ("BEW_KASSE", "C", 3, 0), ("DATUM", "D", 8, 0), ("ZEIT", "C", 6, 0),
                  ("FILIALE", "C", 3, 0), ("BELEGNR", "C", 6, 0), ("PERSNR", "C", 6, 0), ("AEND_ART", "C", 2, 0),
                  ("WERT_ALT", "C", 40, 0), ("WERT_NEU", "C", 40, 0), ("ERFBENUTZ", "C", 4, 0)], []),
    # BENUTZER: the user whose list it is (empty: every user's), as MERKER's
    "KMERKER": ([("ID", "C", 4, 0), ("MANDANT", "C", 2, 0), ("NAME", "C", 30, 0), ("ANZ_KUNDEN", "N", 6, 0),
                 ("BENUTZER", "C", 4, 0)], []),
    "KMERKELE": ([("ID", "C", 4, 0), ("NUMMER", "C", 6, 0)], []),
    "FGRUPFIL": ([("NAME", "C", 4, 0), ("FILIALE", "C", 3, 0)], []),
    "WPARAM": ([("LIST_NR", "C", 4, 0), ("PAR_NR", "C", 3, 0), ("PAR_NAME", "C", 30, 0), ("PAR_TYP", "C", 1, 0),
                ("PAR_UTYP", "C", 1, 0), ("PAR_WERT", "C", 40, 0), ("PAR_MIN", "C", 20, 0), ("PAR_MAX", "C", 20, 0),
                ("FEDAS_EAS", "C", 1, 0), ("PAR_LAENGE", "N", 3, 0)], []),
})

# the index tags 012 selects on these tables (KDMANR<client>: one per client)
TABLES["DICTIO"][1].extend([[datei, name, expression, filt, False, False, 0, False, False, False] for datei, name, expression, filt in [
    ("GUTSCHN", "GUTSCHN", "NUMMER+KASSE", ""), ("GUTSCHN", "GUTSCHNR", "KASSE+NUMMER", ""),
    ("GUTSCHN", "GUTARTM", "MANDANT+STR(ART,2)+NUMMER", ""), ("GUTSCHN", "GUTSNREX", "NUMMER_EXT", ""),
    ("GUTSCHNH", "GUTSCHNH", "NUMMER+KASSE+DTOS(DATUM)+ZEIT", ""),
    ("KUNDEN", "KUNDEN", "NUMMER", ""), ("KUNDEN", "KUNDNR", "NUMMER", ""),
    ("KUNDEN", "KDMANR01", "NUMMER", "MANDANT='01'"), ("KMERKER", "KMERKER", "ID", ""), ("KMERKER", "KMERKUSE", "MANDANT+BENUTZER+ID", ""),
    ("KMERKELE", "KMERKELE", "ID+NUMMER", ""),
    ("FGRUPFIL", "FGRUPFIL", "NAME+FILIALE", ""), ("WPARAM", "WPARAM", "LIST_NR+PAR_NR", "")]])
TABLES.update({
    # mail order (orders, invoices, delivery notes, credit notes, texts, marketplace ids,
    # shop customers, labels, sales of order lines, shops and their branches). Numbers are text
    # padded with zeros (BESTNR = shop number in three digits + running number, POS three digits).
    "VSK_BEST": ([("BESTNR", "C", 10, 0), ("REFSHOP", "C", 13, 0), ("ISHOPNR", "N", 3, 0), ("BESTDAT", "D", 8, 0),
                  ("ERFDAT", "C", 8, 0), ("MANDANT", "C", 3, 0), ("KUND_NR", "C", 8, 0), ("VERKFIL", "C", 3, 0),
                  ("WAEHRUNG", "C", 3, 0), ("LIEFERADR", "C", 1, 0), ("ISTNACHLIE", "C", 1, 0), ("NACHLIEREF", "C", 10, 0),
                  ("ZAHLART", "N", 3, 0), ("NACHLASS", "N", 10, 2), ("NACHGRUND", "N", 3, 0), ("PROZENT", "L", 1, 0),
                  ("VS_KOSTEN", "N", 3, 0), ("VS_BETRAG", "N", 10, 2), ("VS_MWST", "N", 5, 2), ("VS_ARTTEXT", "C", 40, 0),
                  ("STATUS", "N", 2, 0), ("HERKUNFT", "N", 2, 0), ("NETTORECH", "L", 1, 0), ("STATUSEXPO", "L", 1, 0),
                  ("PLATTFORM", "C", 20, 0), ("PLATSTATUS", "C", 20, 0), ("ORIGINLABS", "C", 20, 0), ("ORIGINDOCS", "C", 20, 0),
                  ("ORIGININVS", "C", 20, 0), ("ONLYONESHP", "L", 1, 0), ("PERS_NR", "C", 6, 0), ("IDENTCODE", "C", 35, 0),
                  ("PAY_PAID", "N", 1, 0), ("PAY_TRANS", "C", 40, 0), ("PAY_AMOUNT", "N", 10, 2), ("ANZAHLUNG", "N", 10, 2),
                  ("BENUTZ1", "C", 40, 0), ("BENUTZ2", "C", 40, 0), ("BENUTZ3", "C", 40, 0), ("BENUTZ4", "C", 40, 0)], []),
    "VSP_BEST": ([("BESTNR", "C", 10, 0), ("POS", "C", 3, 0), ("IARTNR", "C", 6, 0), ("ARTIKEL_NR", "C", 20, 0),
                  ("GROESSE", "C", 5, 0), ("GROEPOS", "N", 3, 0), ("BEST_MENGE", "N", 5, 0), ("STATUS", "N", 2, 0),
                  ("PREIS", "N", 10, 2), ("RED_PREIS", "N", 10, 2), ("NACHLASS", "N", 10, 2), ("NACHGRUND", "N", 3, 0),
                  ("PROZENT", "L", 1, 0), ("GESAMT", "N", 10, 2), ("GESNACHLAS", "N", 10, 2), ("MWST", "N", 5, 2),
                  ("PERS_NR", "C", 6, 0), ("FILIALE", "C", 3, 0), ("LIEFNR", "C", 10, 0), ("LIEFDAT", "D", 8, 0),
                  ("RECHNR", "C", 10, 0), ("RECHDAT", "D", 8, 0), ("GEBUCHTANZ", "N", 5, 0), ("RETOUR_ANZ", "N", 5, 0),
                  ("VKDATUM", "D", 8, 0), ("VKHAUSWAER", "N", 10, 2), ("GUTSNR", "C", 3, 0), ("VERSCHI_NR", "C", 20, 0),
                  ("WE_DEKADE", "C", 1, 0), ("WE_MONAT", "C", 2, 0), ("WE_JAHR", "C", 4, 0), ("AUFNR_INT", "C", 10, 0)], []),
    "VST_BEST": ([("BESTNR", "C", 10, 0), ("TYP", "C", 1, 0), ("TEXT", "C", 254, 0)], []),
    "VST_BEPO": ([("BESTNR", "C", 10, 0), ("POS", "C", 3, 0), ("TYP", "C", 1, 0), ("TEXT", "C", 254, 0)], []),
    "VSK_RECH": ([("RECHNR", "C", 10, 0), ("RECHDAT", "D", 8, 0), ("BESTNR", "C", 10, 0), ("MANDANT", "C", 3, 0),
                  ("KUND_NR", "C", 8, 0), ("LIEFERADR", "C", 1, 0), ("ISTNACHLIE", "C", 1, 0), ("NACHLIEREF", "C", 10, 0),
                  ("NACHLASS", "N", 10, 2), ("NACHGRUND", "N", 3, 0), ("PROZENT", "L", 1, 0), ("ZAHLART", "N", 3, 0),
                  ("VS_KOSTEN", "N", 3, 0), ("VS_MWST", "N", 5, 2), ("VS_BETRAG", "N", 10, 2), ("VS_ARTTEXT", "C", 40, 0),
                  ("STATUS", "N", 2, 0), ("HERKUNFT", "N", 2, 0), ("NETTORECH", "L", 1, 0), ("RUESTATUS", "N", 2, 0),
                  ("DZV_STATUS", "N", 2, 0), ("DZV_DATUM", "D", 8, 0), ("DZV_ZEIT", "C", 6, 0), ("ANZAHLUNG", "N", 10, 2),
                  ("LAUFZDAT", "D", 8, 0), ("DRUCKDAT", "D", 8, 0), ("FIBUDAT", "D", 8, 0), ("STORNOGRND", "C", 40, 0)], []),
    "VSP_RECH": ([("RECHNR", "C", 10, 0), ("RECHDAT", "D", 8, 0), ("POS", "C", 3, 0), ("IARTNR", "C", 6, 0),
                  ("ARTIKEL_NR", "C", 20, 0), ("GROESSE", "C", 5, 0), ("GROEPOS", "N", 3, 0), ("RECH_MENGE", "N", 5, 0),
                  ("PERS_NR", "C", 6, 0), ("STATUS", "N", 2, 0), ("PREIS", "N", 10, 2), ("RED_PREIS", "N", 10, 2),
                  ("NACHLASS", "N", 10, 2), ("NACHGRUND", "N", 3, 0), ("PROZENT", "L", 1, 0), ("GESAMT", "N", 10, 2),
                  ("MWST", "N", 5, 2)], []),
    "VST_RECH": ([("RECHNR", "C", 10, 0), ("TYP", "C", 1, 0), ("TEXT", "C", 254, 0)], []),
    "VST_REPO": ([("RECHNR", "C", 10, 0), ("POS", "C", 3, 0), ("TYP", "C", 1, 0), ("TEXT", "C", 254, 0)], []),
    "VSK_LIEF": ([("LIEFNR", "C", 10, 0), ("LIEFDAT", "D", 8, 0), ("BESTNR", "C", 10, 0), ("MANDANT", "C", 3, 0),
                  ("KUND_NR", "C", 8, 0), ("LIEFERADR", "C", 1, 0), ("ISTNACHLIE", "C", 1, 0), ("NACHLIEREF", "C", 10, 0),
                  ("ZAHLART", "N", 3, 0), ("NACHLASS", "N", 10, 2), ("NACHGRUND", "N", 3, 0), ("PROZENT", "L", 1, 0),
                  ("VS_KOSTEN", "N", 3, 0), ("VS_MWST", "N", 5, 2), ("VS_BETRAG", "N", 10, 2), ("VS_ARTTEXT", "C", 40, 0),
                  ("STATUS", "N", 2, 0), ("NETTORECH", "L", 1, 0), ("HERKUNFT", "N", 2, 0), ("DRUCKDAT", "D", 8, 0)], []),
    "VSP_LIEF": ([("LIEFNR", "C", 10, 0), ("LIEFDAT", "D", 8, 0), ("POS", "C", 3, 0), ("IARTNR", "C", 6, 0),
                  ("ARTIKEL_NR", "C", 20, 0), ("GROESSE", "C", 5, 0), ("GROEPOS", "N", 3, 0), ("LIEF_MENGE", "N", 5, 0),
                  ("PERS_NR", "C", 6, 0), ("STATUS", "N", 2, 0), ("PREIS", "N", 10, 2), ("RED_PREIS", "N", 10, 2),
                  ("NACHLASS", "N", 10, 2), ("NACHGRUND", "N", 3, 0), ("PROZENT", "L", 1, 0), ("GESAMT", "N", 10, 2),
                  ("MWST", "N", 5, 2)], []),
    "VST_LIEF": ([("LIEFNR", "C", 10, 0), ("TYP", "C", 1, 0), ("TEXT", "C", 254, 0)], []),
    "VST_LIPO": ([("LIEFNR", "C", 10, 0), ("POS", "C", 3, 0), ("TYP", "C", 1, 0), ("TEXT", "C", 254, 0)], []),
    "VSK_GUTS": ([("BESTNR", "C", 10, 0), ("GUTSNR", "C", 3, 0), ("GUTSDAT", "D", 8, 0), ("TYP", "N", 2, 0),
                  ("STATUS", "N", 2, 0), ("VS_BETRAG", "N", 10, 2), ("FIBUDAT", "D", 8, 0)], []),
    "VSP_GUTS": ([("BESTNR", "C", 10, 0), ("GUTSNR", "C", 3, 0), ("POS", "C", 3, 0), ("RECHNR", "C", 10, 0),
                  ("GUTS_MENGE", "N", 5, 0), ("STATUS", "N", 2, 0), ("GESAMT", "N", 10, 2)], []),
    # cancellations, as the GoBD export reads them (PROZENT "J" for a percentage discount)
    "VSK_STOR": ([("BESTNR", "C", 10, 0), ("STORNR", "C", 3, 0), ("STORDAT", "D", 8, 0), ("VS_BETRAG", "N", 10, 2)], []),
    "VSP_STOR": ([("BESTNR", "C", 10, 0), ("STORNR", "C", 3, 0), ("POS", "C", 3, 0), ("ARTIKEL_NR", "C", 20, 0),
                  ("STOR_MENGE", "N", 5, 0), ("STATUS", "N", 2, 0), ("PREIS", "N", 10, 2), ("NACHLASS", "N", 10, 2),
                  ("PROZENT", "C", 1, 0), ("GESAMT", "N", 10, 2)], []),
    "VSAMAZON": ([("BESTNR", "C", 10, 0), ("BESTPOS", "C", 3, 0), ("AMAZONPOS", "C", 20, 0), ("FREMDIDTYP", "C", 2, 0),
                  ("FREMDID", "C", 40, 0), ("FREMDID2", "C", 40, 0), ("FREMDID3", "C", 40, 0), ("FREMDIDPOS", "C", 40, 0),
                  ("FREMDID2PS", "C", 40, 0), ("FREMDID3PS", "C", 40, 0), ("QB_LINEID", "C", 20, 0), ("SHIPPINGID", "C", 20, 0),
                  ("LABELADDID", "C", 40, 0), ("STATBSTDAT", "D", 8, 0), ("STATBSTTME", "C", 6, 0), ("STATSHPDAT", "D", 8, 0),
                  ("STATRETDAT", "D", 8, 0), ("STATRETTME", "C", 6, 0)], []),
    "VSKUNDEN": ([(f, "C", 40, 0) for f in ("BESTNR", "REFSHOP", "ANREDE", "FIRMA", "NAME1", "NAME2", "ZUSATZ", "STRASSE", "PLZ", "ORT",
                  "LAND", "GESCHLECHT", "TELEFON1", "MOBILTEL", "EMAIL", "TELEFAX", "USTID", "ANREDEL", "LFIRMA", "NAME1L",
                  "NAME2L", "ZUSATZL", "STRASSEL", "PLZL", "ORTL", "LANDL", "TELEFONL", "MOBILTELL", "EMAILL", "BEMERK1",
                  "BEMERK2", "BEMERK3", "BEMERK4", "BEMERK5", "KNT_INHAB", "KRED_INST", "BLZ", "KONTO", "IBAN", "SWIFT_BIC",
                  "VERGESSEN", "ZUELDATVER", "DSGVO_FON", "DSGVO_POST", "DSGVO_MAIL", "DSGVO_SMS", "DSGVO_USR1", "DSGVO_USR2",
                  "DSGVO_USR3", "DSGVO_USR4", "DSGVO_USR5", "DSGVO_USR6")] + [("GEBDATUM", "D", 8, 0), ("MERKMAL2", "N", 2, 0),
                  ("MERKMAL3", "N", 2, 0)], []),
    "VSP_BRAB": ([("BESTNR", "C", 10, 0), ("LFDNR", "N", 3, 0), ("ID", "C", 10, 0), ("RECHNR", "C", 10, 0),
                  ("WERT", "N", 10, 2), ("PROZENT", "L", 1, 0), ("AUFSCHLAG", "L", 1, 0), ("REDUZIERVK", "L", 1, 0),
                  ("BEMERKUNG", "C", 60, 0), ("FIBU_SOLL", "C", 10, 0), ("IMPORTIERT", "L", 1, 0)], []),
    "VSP_BDZV": ([("BESTNR", "C", 10, 0), ("POS", "C", 3, 0), ("FILIALE", "C", 3, 0), ("FIL_MODUS", "N", 2, 0),
                  ("MENGE", "N", 5, 0), ("NR_ANFRAGE", "N", 3, 0), ("STATUS", "N", 2, 0), ("DATUM", "D", 8, 0),
                  ("ZEIT", "C", 6, 0), ("EXP_DATUM", "D", 8, 0), ("EXP_ZEIT", "C", 6, 0)], []),
    "VS_IDENT": ([("REF_TYP", "C", 1, 0), ("REFERENZNR", "C", 10, 0), ("BESTNR", "C", 10, 0), ("IDENTCODE", "C", 35, 0),
                  ("IDENTRET", "C", 35, 0), ("VERSENDER", "N", 2, 0), ("STATUS", "N", 1, 0), ("DHLRETOURE", "L", 1, 0),
                  ("EKP", "C", 10, 0), ("PLZ", "C", 10, 0), ("SHIPPER", "C", 20, 0), ("SHIP_SERV", "C", 20, 0),
                  ("SYSTEM_ID", "C", 20, 0), ("CLOSEDATE", "D", 8, 0)], []),
    "VS_F2S": ([("ISHOPNR", "C", 3, 0), ("POS", "C", 3, 0), ("FILIALE", "C", 3, 0), ("FIRMA", "C", 3, 0)], []),
    "VS_ARTEN": ([("ID", "C", 6, 0), ("TEXT", "C", 40, 0), ("LKZ", "C", 3, 0), ("LEITCODE", "L", 1, 0), ("BETRAG", "N", 10, 2),
                  ("MWSTPROZ", "N", 5, 2), ("AKTIV", "L", 1, 0), ("PACKDIENST", "C", 2, 0), ("VERSENDER", "C", 20, 0),
                  ("VERSANDART", "C", 20, 0), ("DPD", "C", 20, 0), ("DPD_NN", "C", 20, 0), ("DPD_MAIL", "N", 1, 0),
                  ("DPDDATUMAD", "N", 2, 0), ("DPDFORMAT", "N", 2, 0), ("DPDLBLPOS", "N", 2, 0), ("DHLGEWICHT", "N", 8, 3),
                  ("DPDPKTINH", "C", 40, 0), ("DHLPRODUKT", "C", 20, 0), ("DHLTEILNAH", "C", 20, 0), ("DHLVERFAHR", "C", 20, 0),
                  ("DHLNACHNAH", "C", 20, 0), ("DHLSERVICE", "C", 20, 0), ("DHLSENDER", "C", 20, 0), ("UPSSERVICE", "C", 20, 0),
                  ("UPSFRANK", "C", 20, 0), ("UPSPAKET", "C", 20, 0), ("UPSSENDER", "C", 20, 0), ("INTRAFIRMA", "C", 40, 0),
                  ("INTRAANSPR", "C", 40, 0), ("INTRAMAIL", "C", 60, 0), ("INTRANN", "L", 1, 0), ("INTRASEND", "L", 1, 0),
                  ("INTRACC", "L", 1, 0), ("INTRACCADR", "C", 60, 0), ("INTRAGEW", "N", 8, 3), ("INTRAPKART", "C", 20, 0),
                  ("INTRAKDNR", "C", 20, 0), ("INTRAPCODE", "C", 20, 0), ("GKPMAPPING", "C", 60, 0), ("GKPRESTAPI", "L", 1, 0),
                  ("GKPRETNODR", "L", 1, 0), ("GKPRETPDF", "L", 1, 0), ("NO_DHL_INI", "L", 1, 0), ("GEW_BERECH", "L", 1, 0),
                  ("PKT_LAENGE", "N", 4, 0), ("PKT_BREITE", "N", 4, 0), ("PKT_HOEHE", "N", 4, 0), ("BENUTZER", "C", 40, 0),
                  ("BENUPWD", "C", 40, 0), ("MAILEXPORT", "L", 1, 0), ("TELEFONEXP", "L", 1, 0), ("VSARTZOLL", "C", 6, 0),
                  ("HAUSNR", "C", 10, 0), ("S24TYP", "N", 2, 0)] + [("FREI%d" % i, "C", 40, 0) for i in range(1, 11)], []),
    "VS_ARTSH": ([("ID_VS_ART", "C", 6, 0), ("ISHOPNR", "N", 3, 0)], []),
    "VS_MAIL": ([("ID", "N", 4, 0), ("MENUPOS", "N", 4, 0), ("MENUTEXT", "C", 40, 0), ("BETREFF", "C", 80, 0),
                 ("TEXT", "C", 254, 0), ("MAILAPP", "N", 1, 0), ("TRIGGER", "N", 2, 0), ("ADRESSAT", "C", 60, 0),
                 ("CC", "C", 60, 0), ("BCC", "C", 60, 0), ("ANHANGRECH", "L", 1, 0), ("ANHANGLAUF", "L", 1, 0),
                 ("ANHANGLIEF", "L", 1, 0), ("ANHANGGUTS", "L", 1, 0), ("ANHANGLBL", "L", 1, 0), ("ANHANGFRMD", "L", 1, 0),
                 ("ANHANG", "C", 120, 0), ("FILIALINFO", "L", 1, 0), ("ARTIK_INFO", "N", 1, 0)], []),
    "VS_MAILC": ([("MENUPOS", "C", 4, 0), ("KENNUNG", "N", 2, 0), ("ID", "N", 4, 0)], []),
    "VSP_TRBY": ([("RECHNR", "C", 10, 0), ("POS", "C", 3, 0), ("TB_ID", "C", 20, 0), ("TB_POSID", "C", 20, 0),
                  ("MESACKDATE", "D", 8, 0), ("MESACKTIME", "C", 6, 0), ("MESSHPDATE", "D", 8, 0), ("MESSHPTIME", "C", 6, 0),
                  ("MESSTODATE", "D", 8, 0), ("MESSTOTIME", "C", 6, 0), ("MESRETDATE", "D", 8, 0), ("MESRETTIME", "C", 6, 0)], []),
    "VSP_KONF": ([("ISHOPNR", "N", 3, 0), ("TRIGGER", "N", 2, 0), ("AKTION", "N", 1, 0)], []),
    "ISHOP": ([("ISHOPNR", "N", 3, 0), ("NAME1", "C", 40, 0), ("NAME2", "C", 40, 0), ("KURZ", "C", 10, 0),
               ("FILIALE", "C", 3, 0), ("LAGERFIL", "C", 3, 0), ("RETOURFIL", "C", 3, 0), ("OR_FIRMA", "C", 3, 0),
               ("ANZ_POS", "N", 3, 0), ("FROMEMAIL", "C", 60, 0), ("BCCEMAIL", "C", 60, 0), ("MAILSERVER", "C", 60, 0),
               ("MAILUSER", "C", 40, 0), ("MAILPW", "C", 40, 0), ("MAILPORT", "N", 5, 0), ("MAILSSL", "L", 1, 0),
               ("VS_PLATTF", "C", 20, 0), ("VS_LASTRNR", "C", 10, 0), ("VS_IMPART", "N", 1, 0), ("VS_DTVKST", "C", 10, 0),
               ("VS_DTVKTO", "C", 10, 0), ("TRADEXID", "C", 20, 0), ("VS_FREMDPA", "N", 1, 0)], []),
    # shipping parameters: the payment kinds (fixed, their texts edited), discount kinds, VAT per
    # client and EU country, the countries and shops of a shipping method
    "VSZALART": ([("ID", "C", 3, 0), ("POS", "C", 3, 0), ("TEXT", "C", 40, 0), ("HISBEZEICH", "C", 20, 0),
                  ("NICHTAKTIV", "L", 1, 0), ("BEZAHLT", "L", 1, 0), ("FIBUNOEXPO", "L", 1, 0), ("FIBUDEBIT", "C", 10, 0),
                  ("FIBUERLOES", "C", 10, 0), ("FIBUKOST", "C", 10, 0)],
                 [["%03d" % i, "%03d" % i, t] + [None] * 7 for i, t in ((0, "Kasse"), (1, "Nachnahme"), (2, "Rechnung"),
                  (3, "Kreditkarte"), (4, "Lastschrift"), (5, "Amazon PAY"), (6, "PayPal"), (7, "Vorkasse"), (8, "Gutschein"),
                  (9, "Giropay"), (10, "Sofortüberweisung"), (11, "Bar"), (12, "Paymorrow"), (13, "ShopGate"), (14, "Billsafe"),
                  (15, "AMAZON PAYMENTS"), (16, "SCHUHE.DE"), (99, "Überweisung"))]),
    "VSRABATT": ([("ID", "C", 10, 0), ("NAME", "C", 40, 0), ("BEMERKUNG", "C", 60, 0), ("AUFSCHLAG", "L", 1, 0),
                  ("PROZENT", "L", 1, 0), ("REDUZIERVK", "L", 1, 0), ("FIBUEXPORT", "L", 1, 0)], []),
    "LAENMWST": ([("FIRMA", "C", 3, 0), ("LAND_ISO", "C", 2, 0), ("SATZNR", "C", 1, 0), ("PROZENT", "N", 5, 2)], []),
    "VS_ARTLD": ([("ID_VS_ART", "C", 6, 0), ("ISO3166", "C", 3, 0), ("ISHOPNR", "C", 6, 0)], []),
    # shipping picking: a run per station (ID = station), its positions, the carts of multi-order picking
    "VSK_RUST": ([("ID", "C", 6, 0), ("LAGER", "C", 3, 0), ("FILIALE", "C", 3, 0), ("ETAGE", "C", 2, 0), ("STATION", "C", 6, 0),
                  ("STATUS", "C", 1, 0), ("FERTIG", "C", 1, 0), ("ANZ_ARTI", "N", 5, 0), ("MENGE_GES", "N", 6, 0),
                  ("MENGEOFFEN", "N", 6, 0), ("LASTUSER", "C", 4, 0), ("ERFDAT", "D", 8, 0), ("ERFZEIT", "C", 6, 0),
                  ("WAGEN", "C", 10, 0)], []),
    "VSP_RUST": ([("ID", "C", 6, 0), ("RECHNR", "C", 10, 0), ("POS", "C", 3, 0), ("LAGR_FIL", "C", 3, 0),
                  ("LAGR_ETAGE", "C", 2, 0), ("LAGR_GANG", "C", 2, 0), ("LAGR_REGAL", "C", 2, 0), ("LAGR_FACH", "C", 2, 0),
                  ("IARTNR", "C", 6, 0), ("GROESSE", "C", 2, 0), ("MENGE_SOLL", "N", 5, 0), ("MENGE_IST", "N", 5, 0),
                  ("ARTIKEL_NR", "C", 20, 0), ("GROESS_BEZ", "C", 6, 0), ("STATUS", "C", 1, 0), ("CONTAINER", "N", 3, 0)], []),
    "VSK_RWGN": ([("WAGEN", "C", 10, 0), ("TIMESTAMP", "C", 17, 0), ("STATION", "C", 6, 0), ("GEDRUCKT", "N", 1, 0)], []),
    "VSP_RWGN": ([("WAGEN", "C", 10, 0), ("TIMESTAMP", "C", 17, 0), ("CONTAINER", "N", 3, 0), ("RECHNR", "C", 10, 0),
                  ("GEDRUCKT", "N", 1, 0)], []),
    # Amazon feeds (TradeX): the seller data per shop and TradeX id, the state of each export (an
    # export's status is sought by shop, id and export id joined, so an id fills its 10 characters)
    "TXUSRDAT": ([("ISHOPNR", "C", 3, 0), ("TRADEXID", "C", 10, 0), ("SELLERID", "C", 20, 0), ("MULTCHANNR", "C", 20, 0),
                  ("AMZTOKEN", "C", 60, 0), ("EXPMODARTI", "C", 1, 0)], []),
    "TXSTATUS": ([("ISHOPNR", "C", 3, 0), ("TRADEXID", "C", 10, 0), ("EXPORTID", "C", 14, 0), ("DATEINAME", "C", 60, 0),
                  ("UPDATEDAT", "C", 14, 0)] + [(k + f, t, l, 0) for k in ("ARTIKEL", "PREISE", "BESTAND")
                  for f, t, l in (("EXP", "C", 1), ("ANZ", "N", 6), ("DAT", "C", 14), ("SID", "C", 20), ("STA", "N", 1))]
                 + [("ERLEDIGT", "C", 14, 0)], []),
    # shop categories and the categories of a shop
    "ISHOPKAT": ([("NUMMER", "C", 6, 0), ("OBER_KATNR", "C", 6, 0), ("TEXT", "C", 60, 0), ("SPRACHE", "C", 2, 0)], []),
    "ISHOPK2S": ([("ISHOPNR", "C", 3, 0), ("KATEGORIE", "C", 6, 0)], []),
})

# the index tags of the mail-order tables.
TABLES["DICTIO"][1].extend([[t, n, e, "", False, False, 0, False, False, False] for t, n, e in (
    ("VSK_BEST", "VSK_BN", "BESTNR"), ("VSK_BEST", "VSK_BEST", "BESTNR"), ("VSK_BEST", "VSK_BREF", "REFSHOP"),
    ("VSK_BEST", "VSK_BDDA", "DTOS(BESTDAT)+BESTNR"), ("VSP_BEST", "VSP_BNP", "BESTNR+POS"),
    ("VSP_BEST", "VSP_BEST", "BESTNR+POS"), ("VSP_BEST", "VSP_BAID", "IARTNR+BESTNR+POS"),
    ("VST_BEST", "VST_BEST", "BESTNR+TYP"), ("VST_BEPO", "VST_BEPO", "BESTNR+POS+TYP"),
    ("VSK_RECH", "VSK_RN", "RECHNR"), ("VSK_RECH", "VSK_RDDA", "DTOS(RECHDAT)+RECHNR"),
    ("VSK_RECH", "VSK_RRST", "STR(RUESTATUS,1)+RECHNR"), ("VSP_RECH", "VSP_RNP", "RECHNR+POS"),
    ("VST_RECH", "VST_RECH", "RECHNR+TYP"), ("VST_REPO", "VST_REPO", "RECHNR+POS+TYP"),
    ("VSK_LIEF", "VSK_LN", "LIEFNR"), ("VSP_LIEF", "VSP_LNP", "LIEFNR+POS"), ("VST_LIEF", "VST_LIEF", "LIEFNR+TYP"),
    ("VST_LIPO", "VST_LIPO", "LIEFNR+POS+TYP"), ("VSK_GUTS", "VSK_GNP", "BESTNR+GUTSNR"),
    ("VSK_GUTS", "VSK_GDDA", "DTOS(GUTSDAT)+BESTNR+GUTSNR"), ("VSP_GUTS", "VSP_GNP", "BESTNR+GUTSNR+POS"),
    ("VSK_STOR", "VSK_SDDA", "DTOS(STORDAT)+BESTNR+STORNR"), ("VSP_STOR", "VSP_SNP", "BESTNR+STORNR+POS"),
    ("VSAMAZON", "VSAMAZON", "BESTNR+BESTPOS"), ("VSAMAZON", "VSAMZFID", "FREMDIDTYP+FREMDID"),
    ("VSKUNDEN", "VSKUNBNR", "BESTNR"), ("VSP_BVKA", "VSP_BVKA", "BESTNR+POS"),
    ("VSP_BRAB", "VSP_BRAB", "BESTNR+STR(LFDNR,3)"),
    ("VSP_BDZV", "VSP_BDZV", "BESTNR+POS"), ("VS_IDENT", "VS_IDREF", "REF_TYP+REFERENZNR"),
    ("VS_IDENT", "VS_IDIDN", "IDENTCODE"), ("VS_F2S", "VS_F2S", "ISHOPNR+POS"), ("ISHOP", "ISHOP", "STR(ISHOPNR,3)"),
    ("VS_ARTEN", "VS_ARTEN", "ID"), ("VS_ARTSH", "VS_ARTSH", "ID_VS_ART"), ("VS_MAIL", "VS_MLPOS", "STR(MENUPOS,4)"),
    ("VS_MAIL", "VS_MAIL", "STR(ID,4)"), ("VS_MAILC", "VS_MAILC", "MENUPOS"),
    ("VSP_TRBY", "VSP_TRBY", "RECHNR+POS"), ("VSZALART", "VSZALART", "ID"), ("VSRABATT", "VSRABATT", "ID"),
    ("LAENMWST", "LAENMWST", "FIRMA+LAND_ISO+SATZNR"), ("VS_ARTLD", "VS_ARTLD", "ID_VS_ART+ISO3166"),
    ("VS_ARTLD", "VS_ARTLL", "ISO3166+ISHOPNR"), ("VSK_RUST", "VSK_RUST", "ID"), ("VSP_RUST", "VSP_RUST", "ID+RECHNR+POS"),
    ("VSP_RUST", "VSP_RURP", "RECHNR+POS"), ("VSP_RUST", "VSP_RULO", "IARTNR+GROESSE"),
    ("VSK_RWGN", "VSK_RWGN", "STR(GEDRUCKT,1)+WAGEN"), ("VSP_RWGN", "VSP_RWGN", "RECHNR"),
    ("VSP_RWGN", "VSP_RWTC", "WAGEN+TIMESTAMP+STR(CONTAINER,3)"), ("TXUSRDAT", "TXUSRDAT", "ISHOPNR+TRADEXID"),
    ("TXSTATUS", "TXSTATUS", "ISHOPNR+TRADEXID+EXPORTID"), ("ISHOPKAT", "ISHOPKAT", "NUMMER+SPRACHE"),
    ("ISHOPK2S", "ISHOPK2S", "ISHOPNR+KATEGORIE"))])

# the tables of 011's ELSTER, Kasse, Inventur, Mobile, BackOffice, ArtikelAttributeImport,
# ProzNachlass and KundAuswahl jobs and AI_dorraTor: ELSTER exports (ELSTMELD) and the dated copies of
# companies, branches and tills (ELSTH*: the source's fields, DATUM_AB, PRUEFDAT); the tills' DSFinV-K
# history collected from their reply files (DSH*SAM: register 001's layout and KASSE), TSE receipts
# (TSE_SAMM), closings (ABSCHLUS: Z number, day, receipt range); the stock-take (WINVENT, WINVFIL,
# counts and frozen stock per size WINVAUFN/WINVSICH/WINVBUCH), its valuation (stock, price and
# parameter lists WINVBLST/WINVPLST/WINVPRLT, WINVBEST, WINVPREI, WINVABWE, WINVBWRT, WINVARTI,
# WINVBPRT), the MDE scans (PPCINV, MDEKONTR); the till imports (VERKFEHL, VERKFRAB, VTXTSAMM, RV_KASSE,
# WEIMPKAS, WV_TRANS), the Logware mirror (SALAARTI/SALAGRPR/SALAKUND, 40 sizes), reductions
# (RED_*), the till's catalogues (FIL_*, KREDKART), complaints (RV_REKLA, RV_FIL), transfers read by
# the stock-take (UMBAR, UMBARLIS, UMLAGER, UM_LIST), percentage coupons (PROZGUT*), customer
# selections (LAUFTRAG), languages (SPRACHEN); MANPRGR's client purchase prices with M in front as
# 011 reads them
BGR40 = [("BGR%d" % i, "N", 4, 0) for i in range(1, 41)]
ELSTH = [("DATUM_AB", "C", 8, 0), ("PRUEFDAT", "C", 14, 0)]
INV = [("ID", "C", 5, 0), ("NAME", "C", 30, 0), ("TEXT", "C", 60, 0)]
GR40 = [("GROESSE%d" % i, "C", 8, 0) for i in range(1, 41)]
PR40 = [("PREIS%d" % i, "N", 10, 2) for i in range(1, 41)]
KATALOG = [("KASSE", "C", 3, 0), ("ART", "C", 2, 0), ("TEXT", "C", 30, 0)]
TABLES.update({
    "ELSTMELD": ([("ID", "C", 20, 0), ("ID_BASIS", "C", 20, 0), ("ENV_USER", "C", 30, 0), ("ENV_DOMAIN", "C", 30, 0),
                  ("ENV_MACHIN", "C", 30, 0), ("CLIENTNAME", "C", 30, 0), ("EXPORTPFAD", "C", 250, 0), ("ANZAHL_XML", "N", 5, 0),
                  ("ERFBENUTZ", "N", 6, 0), ("ERFDAT", "C", 8, 0), ("ERFZEIT", "C", 6, 0), ("STORN_BENU", "N", 6, 0),
                  ("STORN_DAT", "C", 8, 0), ("STORN_ZEIT", "C", 6, 0)], []),
    "ELSTHFIR": (TABLES["FIRMEN"][0] + ELSTH, []),
    "ELSTHFIL": (TABLES["FILIALEN"][0] + ELSTH, []),
    "ELSTHKAS": (TABLES["FILSTAT"][0] + ELSTH, []),
    "DSHFLSAM": ([("KASSE", "C", 3, 0)] + TABLES["DSHFL001"][0], []),
    "DSHFRSAM": ([("KASSE", "C", 3, 0)] + TABLES["DSHFR001"][0], []),
    "DSHKASAM": ([("KASSE", "C", 3, 0)] + TABLES["DSHKA001"][0], []),
    "DSHTSSAM": ([("KASSE", "C", 3, 0)] + TABLES["DSHTS001"][0], []),
    "TSE_SAMM": ([("KASSE", "C", 3, 0), ("NUMMER", "N", 6, 0), ("DATUM", "D", 8, 0), ("GEDRUCKT", "C", 14, 0)], []),
    "ABSCHLUS": ([("KASSE", "C", 3, 0), ("FILIALE", "C", 3, 0), ("Z_NR", "C", 6, 0), ("DATUM", "C", 8, 0), ("VON", "N", 8, 0),
                  ("BIS", "N", 8, 0)], []),
    "WINVENT": (INV + [("STICHTAG", "D", 8, 0), ("BESTDATUM", "D", 8, 0), ("FILTERID", "C", 6, 0), ("LASTUSER", "C", 4, 0),
                       ("VERSION", "N", 5, 1)], []),
    "WINVFIL": ([("ID", "C", 5, 0), ("FILIALE", "C", 3, 0), ("ANGELEGT", "D", 8, 0), ("ABGLEICH", "D", 8, 0), ("STORNO", "D", 8, 0),
                 ("DIFFDRUCK", "D", 8, 0), ("ANZSOLL", "N", 8, 0), ("ANZIST", "N", 8, 0)], []),
    "WINVSICH": ([("ID", "C", 5, 0), ("IARTNR", "C", 6, 0), ("FILIALE", "C", 3, 0), ("MANUELL", "N", 1, 0)] + BGR40, []),
    "WINVAUFN": ([("ID", "C", 5, 0), ("IARTNR", "C", 6, 0), ("FILIALE", "C", 3, 0), ("MANUELL", "N", 1, 0)] + BGR40, []),
    "WINVBUCH": ([("INV_ID", "C", 5, 0), ("FILIALE", "C", 3, 0), ("IARTNR", "C", 6, 0), ("TIMESTAMP", "C", 12, 0),
                  ("SATZTYP", "C", 1, 0), ("AZDAT", "C", 8, 0)] + BGR40, []),
    "WINVBLST": (INV + [("BESTDATUM", "D", 8, 0), ("STICHTAG", "D", 8, 0), ("LASTUSER", "C", 4, 0)], []),
    "WINVPLST": (INV + [("PREISDATUM", "D", 8, 0), ("STICHTAG", "D", 8, 0), ("LASTUSER", "C", 4, 0)], []),
    "WINVPRLT": (INV + [("PARAMDATUM", "D", 8, 0), ("STICHTAG", "D", 8, 0), ("LASTUSER", "C", 4, 0)], []),
    "WINVBEST": ([("ID", "C", 5, 0), ("IARTNR", "C", 6, 0), ("FILIALE", "C", 3, 0)] + BGR40, []),
    "WINVBPRT": ([("ID", "C", 5, 0), ("LFDNR", "N", 6, 0), ("IARTNR", "C", 6, 0), ("FILIALE", "C", 3, 0), ("DATUM", "D", 8, 0),
                  ("ZEIT", "C", 8, 0), ("VORGANG", "C", 2, 0), ("REFERENZ", "C", 20, 0)] + BGR40, []),
    "WINVPREI": ([("ID", "C", 5, 0), ("IARTNR", "C", 6, 0), ("FILIALE", "C", 3, 0), ("MANDANT", "C", 2, 0), ("GRUPPE", "C", 2, 0),
                  ("GRVON", "N", 2, 0), ("GRBIS", "N", 2, 0), ("WAEHRUNG", "C", 3, 0)]
                 + [(f, "N", 10, 2) for f in ("EKBRUTTO", "EKNETTO", "MEKB", "MEKN", "VK", "VK1")], []),
    "WINVABWE": ([("ID", "C", 5, 0), ("INFOTYP", "C", 3, 0), ("KENNUNG", "N", 6, 0), ("ATTRIBUT", "N", 6, 0),
                  ("ABWERTUNG", "N", 8, 2), ("MAXIMUM", "N", 8, 2)], []),
    "WINVBWRT": (INV + [("BWRTDATUM", "D", 8, 0), ("STICHTAG", "D", 8, 0), ("FILTERID", "C", 6, 0), ("BEST_ID", "C", 5, 0),
                        ("PREIS_ID", "C", 5, 0), ("PARAM_ID", "C", 5, 0), ("ARTI_EINZL", "L", 1, 0), ("LASTUSER", "C", 4, 0)], []),
    "WINVARTI": ([("ID", "C", 5, 0), ("IARTNR", "C", 6, 0), ("ABWERTUNG", "N", 8, 2)], []),
    "PPCINV": ([("ID", "C", 5, 0), ("FILIALE", "C", 3, 0), ("BUCHDAT", "D", 8, 0)], []),
    "MDEKONTR": ([("FILIALE", "C", 3, 0), ("KONTROLLNR", "C", 12, 0), ("TYP", "C", 2, 0), ("REF_ID", "C", 10, 0),
                  ("DATUM", "C", 8, 0)], []),
    "RV_REKLA": ([("REKLAM_NR", "C", 10, 0), ("IARTNR", "C", 6, 0), ("UML_FIL", "C", 3, 0), ("STATUS", "N", 2, 0),
                  ("ERFDAT", "D", 8, 0), ("ERLED_DAT", "D", 8, 0), ("BESTANDMIN", "L", 1, 0)], []),
    "RV_FIL": ([("REKLAM_NR", "C", 10, 0), ("FILIALE", "C", 3, 0)] + [("GR%d" % i, "N", 3, 0) for i in range(1, 41)], []),
    "RV_KASSE": ([("ID", "C", 10, 0), ("REKLAM_NR", "C", 10, 0), ("KASSE", "C", 3, 0), ("BELEGNR", "N", 8, 0),
                  ("DATUM", "D", 8, 0)], []),
    "UMBAR": ([("KONTROLLNR", "C", 12, 0), ("VONFIL", "C", 3, 0), ("ANFIL", "C", 3, 0)], []),
    "UMBARLIS": ([("KONTROLLNR", "C", 12, 0), ("IARTNR", "C", 6, 0), ("GROESSEIND", "N", 2, 0), ("VONFIL", "C", 3, 0),
                  ("ANFIL", "C", 3, 0), ("STATUS", "N", 2, 0), ("VERSCHOBEN", "L", 1, 0), ("GESTRICHEN", "L", 1, 0),
                  ("BESTAETIGT", "D", 8, 0)], []),
    "UMLAGER": ([("IARTNR", "C", 6, 0), ("VONFIL", "C", 3, 0), ("NACHFIL", "C", 3, 0), ("DATUM", "D", 8, 0), ("EINGANG", "L", 1, 0),
                 ("W_EINGANG", "N", 1, 0)] + BGR40, []),
    "UM_LIST": ([("IARTNR", "C", 6, 0), ("GROESSE", "N", 2, 0), ("ANZAHL", "N", 4, 0), ("VONFIL", "C", 3, 0), ("NACHFIL", "C", 3, 0),
                 ("DATUM", "D", 8, 0), ("ANZ_ZW", "N", 4, 0), ("BESTAETIGT", "L", 1, 0), ("GELOESCHT", "L", 1, 0)], []),
    "VERKFEHL": ([("ID", "C", 8, 0), ("NUMMER", "N", 8, 0), ("BELEGNR", "N", 8, 0), ("POS", "N", 4, 0), ("IARTNR", "C", 6, 0),
                  ("ARTIKELNR", "C", 20, 0), ("VERKAUFER", "C", 6, 0), ("FILIALE", "C", 3, 0), ("KASSE", "C", 3, 0),
                  ("PERS_NR", "C", 6, 0), ("KUND_NR", "C", 6, 0), ("GROESSE", "C", 2, 0), ("O_GROESSE", "C", 2, 0),
                  ("GROESSETXT", "C", 8, 0), ("O_GROESSET", "C", 8, 0), ("JAHR", "C", 4, 0), ("MONAT", "C", 2, 0),
                  ("TAG", "C", 2, 0), ("ZEIT", "C", 5, 0), ("DATUM", "D", 8, 0), ("KRED_KARTE", "N", 2, 0), ("FEHLER", "N", 4, 0),
                  ("ANZ_BUCH", "N", 3, 0), ("GEBUCHT", "L", 1, 0), ("UMTAUSCH", "L", 1, 0), ("ALT_FIL1", "C", 3, 0),
                  ("ALT_FIL2", "C", 3, 0), ("REDGPOS", "N", 3, 0), ("REDGVORG", "N", 3, 0), ("RUECKNAHME", "L", 1, 0),
                  ("RUECKGRUND", "N", 3, 0), ("RUECKGTEXT", "C", 40, 0), ("REKLA_KZ", "N", 1, 0), ("REKLAM_NR", "C", 10, 0),
                  ("V_DATUM", "D", 8, 0), ("V_KASSE", "C", 3, 0), ("V_NUMMER", "N", 8, 0), ("V_POS", "N", 4, 0),
                  ("V_FILIALE", "C", 3, 0), ("V_VERKAUFE", "C", 6, 0), ("VKSTORNO", "N", 1, 0), ("VERSION", "N", 2, 0),
                  ("WAEHRUNG", "C", 3, 0), ("MWAEHRUNG", "C", 3, 0)]
                 + [(f, "N", 10, 2) for f in ("PREIS", "MPREIS", "ORG_PREIS", "MORG_PREIS", "EKN", "MEKN", "EKB", "MEKB",
                                              "VKAKTIV", "MVKAKTIV")]
                 + [("PRAEMIE", "N", 8, 2), ("MPRAEMIE", "N", 8, 2), ("BUCHDAT", "C", 8, 0), ("BUCHZEIT", "C", 6, 0),
                    ("ID_BUCH", "C", 10, 0)], []),
    "VERKFRAB": ([("ID", "C", 8, 0), ("ART", "N", 2, 0), ("GRUND", "N", 3, 0), ("BETRAG", "N", 10, 2)], []),
    "VTXTSAMM": ([("KASSE", "C", 3, 0), ("NUMMER", "N", 8, 0), ("POS_NR", "N", 4, 0), ("TEXT", "C", 60, 0)], []),
    # ID as WVIMPKAS's: AI_KasseWE.getNextID counts up to 10^width - 1 in an Int32
    "WEIMPKAS": ([("ID", "C", 8, 0), ("KASSE", "C", 3, 0), ("FILIALE", "C", 3, 0), ("NUMMER", "C", 12, 0), ("LAUFNR", "C", 6, 0),
                  ("IARTNR", "C", 6, 0), ("ARTIKELNR", "C", 20, 0), ("GROESSE", "N", 2, 0), ("GROESSETXT", "C", 8, 0),
                  ("MENGE", "N", 5, 0), ("MENGE_SOLL", "N", 5, 0), ("DATUM", "C", 8, 0), ("ZEIT", "C", 6, 0), ("BARCODE", "C", 20, 0),
                  ("LSCHEIN", "C", 20, 0), ("PAKETCODE", "C", 30, 0), ("AUFTRAGNR", "C", 15, 0), ("AUFTRAGNRK", "C", 15, 0),
                  ("IMPORT_ID", "C", 20, 0), ("PERSNR", "C", 6, 0), ("ANZ_BUCH", "N", 3, 0), ("GEBUCHT", "L", 1, 0),
                  ("FEHLER", "N", 4, 0), ("FEHLER_DET", "N", 4, 0), ("BUCHDAT", "C", 8, 0), ("BUCHZEIT", "C", 6, 0)], []),
    "WV_TRANS": ([("ID", "C", 20, 0), ("IARTNR", "C", 6, 0), ("VERSCHI_NR", "C", 12, 0), ("ERFDAT", "C", 8, 0),
                  ("ERFZEIT", "C", 6, 0)], []),
    "SALAARTI": ([("IARTNR", "C", 6, 0), ("MANDANT", "C", 2, 0), ("ARTIKELNR", "C", 20, 0), ("SAISON", "C", 4, 0), ("WG", "C", 16, 0),
                  ("BEZEICHNUN", "C", 20, 0), ("WAEHRUNG", "C", 3, 0), ("LIEFNR", "C", 6, 0), ("LIEFNAME", "C", 20, 0),
                  ("FABARTNR", "C", 20, 0), ("ZOLLTARIF", "C", 6, 0), ("MWSTINDEX", "C", 2, 0), ("MMISCHEK", "N", 10, 2),
                  ("VSS", "C", 8, 0), ("ANZAHL", "N", 2, 0), ("GRANF", "N", 2, 0), ("PRUEFDAT", "C", 14, 0)] + GR40, []),
    "SALAGRPR": ([("IARTNR", "C", 6, 0), ("MANDANT", "C", 2, 0), ("FILIALE", "C", 3, 0), ("AKTIDATUM", "C", 12, 0),
                  ("WAEHRUNG", "C", 3, 0), ("ANZAHL", "N", 2, 0), ("PRUEFDAT", "C", 14, 0)] + GR40 + PR40, []),
    "SALAKUND": ([("MANDANT", "C", 2, 0), ("NUMMER", "C", 6, 0), ("PRUEFDAT", "C", 14, 0)], []),
    "RED_KOPF": ([("ID", "C", 10, 0), ("NAME", "C", 30, 0), ("RED_TEXT", "C", 30, 0), ("STARTDATUM", "D", 8, 0),
                  ("ENDDATUM", "D", 8, 0), ("NACHLASS", "N", 6, 2), ("INT_STATUS", "N", 2, 0), ("GELOESCHT", "C", 1, 0)], []),
    "RED_POS": ([("ID", "C", 10, 0), ("FILIALE", "C", 3, 0), ("ARTIKEL_NR", "C", 20, 0), ("STATUS", "C", 1, 0),
                 ("INT_STATUS", "N", 2, 0), ("GELOESCHT", "C", 1, 0)], []),
    "RED_VK": ([("IARTNR", "C", 6, 0), ("MANDANT", "C", 2, 0), ("FILIALE", "C", 3, 0), ("GRUPPE", "C", 2, 0), ("DATUM", "D", 8, 0),
                ("AKT_ALT", "C", 3, 0), ("AKT_NEU", "C", 3, 0), ("ERLEDIGT", "C", 1, 0)]
               + [("MVK%d_%s" % (i, z), "N", 10, 2) for z in ("ALT", "NEU") for i in (1, 2, 3)], []),
    "FIL_AART": (KATALOG, []),
    "FIL_EINL": (KATALOG, []),
    "FIL_ENTN": (KATALOG, []),
    "FIL_KART": (KATALOG, []),
    "KREDKART": ([("BEZEICH", "C", 30, 0)], []),
    "PROZGUTK": ([("MANDANT", "C", 2, 0), ("REF_NR", "C", 10, 0), ("POS", "C", 3, 0), ("STATUS", "C", 1, 0), ("ID_AKTION", "C", 10, 0),
                  ("AKTIONTXT", "C", 40, 0), ("KUNDNR", "C", 6, 0), ("PERSNR", "C", 6, 0), ("AUSSTDATUM", "D", 8, 0),
                  ("DRUCKDAT", "D", 8, 0), ("PROZENT", "N", 6, 2), ("MEHRFACH", "C", 1, 0), ("ZAEHLER", "N", 5, 0),
                  ("GUELTIGVON", "D", 8, 0), ("GUELTIGBIS", "D", 8, 0), ("EINZEL_BON", "C", 1, 0), ("HISREDUZ", "C", 1, 0),
                  ("KASSEREDU", "C", 1, 0), ("RAB_VKART", "N", 2, 0), ("RED_GRUND", "C", 3, 0), ("MIN_VK", "N", 10, 2),
                  ("MAX_VK", "N", 10, 2), ("GESPERRT", "N", 1, 0), ("SPERRGRUND", "C", 40, 0), ("AENDDAT", "C", 8, 0),
                  ("AENDZEIT", "C", 6, 0)], []),
    "PROZGUTP": ([("MANDANT", "C", 2, 0), ("REF_NR", "C", 10, 0), ("POS", "C", 3, 0), ("EINLDATUM", "D", 8, 0), ("EINLZEIT", "C", 5, 0),
                  ("EINLGUTNR", "C", 13, 0), ("EINGLFILNR", "C", 3, 0), ("EINLKASSNR", "C", 2, 0), ("BELEGNR", "N", 8, 0),
                  ("BELEGPOS", "N", 4, 0), ("EINLBETRAG", "N", 10, 2), ("EINLPERSNR", "C", 6, 0), ("EINLREDGRU", "C", 3, 0),
                  ("EINLKUNDNR", "C", 6, 0), ("AZ", "C", 20, 0)], []),
    "LAUFTRAG": ([("NUMMER", "C", 8, 0), ("MANDANT", "C", 2, 0), ("KUND_NR", "C", 6, 0), ("FILIALE", "C", 3, 0), ("DATUM", "D", 8, 0),
                  ("STATUS", "N", 2, 0), ("BESTNR", "N", 10, 0)], []),
    "SPRACHEN": ([("NUMMER", "C", 3, 0), ("LANGUAGE", "C", 3, 0)], [["049", "049"]]),
})
TABLES["MANPRGR"][0].extend([(f, "N", 10, 2) for f in ("MEK_PREIS", "MRED_SKONT", "MMISCHEKB", "MMISCHEKN")])
TABLES["LAUFDET"][0].extend(f for f in [("NUMMER", "C", 8, 0), ("POS", "C", 3, 0), ("MANDANT", "C", 2, 0), ("ART", "N", 2, 0),
                                        ("STATUS", "N", 2, 0), ("BESTNR", "N", 10, 0), ("BESTPOS", "N", 3, 0), ("PERS_NR", "C", 6, 0),
                                        ("PREIS_SOLL", "N", 10, 2), ("PREIS_IST", "N", 10, 2), ("AENDDAT", "C", 8, 0),
                                        ("AENDZEIT", "C", 6, 0)] if f[0] not in [g[0] for g in TABLES["LAUFDET"][0]])
TABLES["ARTI_ART"][0].extend([("EINLAGE", "C", 1, 0), ("ENTNAHME", "C", 1, 0)])
TABLES["KUNDEN"][0].append(("NEWSLETTER", "C", 1, 0))
# the till's receipt number (VERKFEHL.NUMMER N8, as the registers' VERK_001.NUMMER) is booked into BELEGNR
for t in ("VERKAUF", "RCKNAHME"):
    TABLES[t][0][:] = [("BELEGNR", "N", 8, 0) if f[0] == "BELEGNR" else f for f in TABLES[t][0]]
# the index tags these jobs select
TABLES["DICTIO"][1].extend([d, n, e, "", False, False, 0, False, False, False] for d, n, e in [
    ("ELSTMELD", "ELSTMELD", "ID"), ("ELSTHFIR", "ELSTHFIR", "NUMMER+DATUM_AB"), ("ELSTHFIL", "ELSTHFIL", "NUMMER+DATUM_AB"),
    ("ELSTHKAS", "ELSTHKAS", "KASSE+DATUM_AB"), ("FILSTAT", "FILSTAT", "KASSE"),
    ("DSHFLSAM", "DSHFLSAM", "KASSE+Z_NR_AB"), ("DSHFRSAM", "DSHFRSAM", "KASSE+Z_NR_AB"), ("DSHKASAM", "DSHKASAM", "KASSE+Z_NR_AB"),
    ("DSHKASAM", "DSHKASAD", "KASSE+Z_NR_DATUM"), ("DSHTSSAM", "DSHTSSAM", "KASSE+BON_ID_AB"), ("DSHTSSAM", "DSHTSSAD", "KASSE+BON_ID_DAT"),
    ("TSE_SAMM", "TSE_SAMM", "KASSE+STRZERO(NUMMER,6)"), ("ABSCHLUS", "ABSCHNR", "KASSE+DATUM"), ("ABSCHLUS", "ABSCHZNR", "KASSE+Z_NR"),
    ("WINVENT", "WINVENT", "ID"), ("WINVFIL", "WINVFIL", "ID+FILIALE"), ("WINVSICH", "WINVSICH", "ID+IARTNR+FILIALE"),
    ("WINVSICH", "WINVSFIL", "ID+FILIALE+IARTNR"), ("WINVAUFN", "WINVAUFN", "ID+IARTNR+FILIALE"),
    ("WINVAUFN", "WINVAUFL", "ID+FILIALE+IARTNR"), ("WINVBUCH", "WINVBUCH", "FILIALE+IARTNR+TIMESTAMP+SATZTYP"),
    ("WINVBUCH", "WINVBUID", "INV_ID+FILIALE+IARTNR+TIMESTAMP+SATZTYP"), ("WINVBLST", "WINVBLST", "ID"),
    ("WINVPLST", "WINVPLST", "ID"), ("WINVPRLT", "WINVPRLT", "ID"), ("WINVBEST", "WINVBEST", "ID+IARTNR+FILIALE"),
    ("WINVBPRT", "WINVBPRT", "ID+STR(LFDNR,6)"), ("WINVPREI", "WINVPREI", "ID+IARTNR+FILIALE"),
    ("WINVABWE", "WINVABWE", "ID+INFOTYP+STR(KENNUNG,6)"), ("WINVBWRT", "WINVBWRT", "ID"), ("WINVARTI", "WINVARTI", "ID+IARTNR"),
    ("PPCINV", "PPCINVID", "ID+FILIALE"), ("MDEKONTR", "MDEKONTR", "FILIALE+KONTROLLNR+TYP"),
    ("RV_REKLA", "RV_DATUM", "DTOS(ERFDAT)"), ("RV_REKLA", "RV_ARTIK", "IARTNR"), ("RV_FIL", "RV_FIL", "REKLAM_NR+FILIALE"),
    ("RV_KASSE", "RV_KASSE", "REKLAM_NR"), ("UMBAR", "UMBARKNR", "KONTROLLNR"), ("UMBARLIS", "UMBARIAB", "IARTNR+VONFIL"),
    ("UMBARLIS", "UMBARIAN", "IARTNR+ANFIL"), ("UMLAGER", "UMLAGER", "IARTNR+DTOS(DATUM)"), ("UM_LIST", "UM_LIST", "IARTNR"),
    ("VERKFEHL", "VERKFEHL", "JAHR+MONAT+TAG+FILIALE"), ("VERKFEHL", "VERKFEID", "ID"),
    ("VERKFEHL", "VERKFKBP", "KASSE+STRZERO(NUMMER,8)+STRZERO(POS,4)"),
    ("VERKFRAB", "VERKFRAB", "ID"), ("VTXTSAMM", "VTXTSAMM", "KASSE+STRZERO(NUMMER,8)+STRZERO(POS_NR,4)"),
    ("WEIMPKAS", "WEIMPKAS", "FILIALE+NUMMER"), ("WEIMPKAS", "WEIMPKID", "ID"), ("WEIMPKAS", "WEIMPKDZ", "KASSE+DATUM+ZEIT+IARTNR"),
    ("WV_TRANS", "WV_TRANS", "ID"),
    ("SALAARTI", "SALAARTI", "IARTNR+MANDANT"), ("SALAGRPR", "SALAGRPR", "IARTNR+MANDANT+FILIALE+AKTIDATUM"),
    ("SALAKUND", "SALAKUND", "MANDANT+NUMMER"), ("RED_KOPF", "RED_KOPF", "ID"), ("RED_POS", "RED_POS", "ID+FILIALE"),
    ("RED_VK", "RED_VKDT", "DTOS(DATUM)"), ("FIL_AART", "FIL_AART", "KASSE+ART"), ("FIL_EINL", "FIL_EINL", "KASSE+ART"),
    ("FIL_ENTN", "FIL_ENTN", "KASSE+ART"), ("FIL_KART", "FIL_KART", "KASSE+ART"),
    ("PROZGUTK", "PROZGUTK", "MANDANT+REF_NR+POS"), ("PROZGUTK", "PROZGUID", "MANDANT+ID_AKTION"),
    ("PROZGUTP", "PROZGUTP", "MANDANT+REF_NR+POS"), ("LAUFTRAG", "LAUFTRAG", "NUMMER"), ("LAUFDET", "LAUFDET", "NUMMER+POS"),
    ("LAUFDET", "LAUFDETM", "MANDANT"), ("CUSTPROP", "CUSTVALU", "ID+VALUE"),
    ("CUSTPROP", "CUSTVAL2", "ID+VALUE2"),
])

# index tags 019 VelnoVan selects (OR_* mappings by company, feed number and name)
TABLES["DICTIO"][1].extend([[t, n, e, "", False, False, 0, False, False, False] for t, n, e in [
    ("ISHOPSPR", "ISHOPSPR", "ISHOPNR+SPRACHE"),
    ("ISHOPF2S", "ISHOPF2S", "ISHOPNR+FILIALE"),
    ("ISHOPART", "ISHOPAR2", "ISHOPNR+IARTNR"),
    ("ISHOPAKA", "ISHOPAKA", "IARTNR+ISHOPNR+KATEGORIE"),
    ("ISHOPATX", "ISHOPATX", "IARTNR+ISHOPNR+SPRACHE"),
    ("ISHOPCS", "ISHOPCS", "IARTNR+ISHOPNR"),
    ("ISHOPCS2", "ISHOPCS2", "IARTNR+ISHOPNR"),
    ("ISHOPCS3", "ISHOPCS3", "IARTNR+ISHOPNR"),
    ("ISHOPSPE", "ISHOPSPE", "ISHOPNR+LIEFERANT"),
    ("ISHOPFTP", "ISHOPFTP", "IARTNR+ISHOPNR"),
    ("ISHOPWRP", "ISHOPWRP", "NUMMER+SPRACHE"),
    ("ISHOPFAB", "ISHOPFAB", "NUMMER+SPRACHE"),
    ("ISHOPMAT", "ISHOPMAT", "NUMMER+SPRACHE"),
    ("ISHOPGRO", "ISHOPGRO", "ISHOPNR+GGNR+LIEFNR"),
    ("ISHOPW2K", "ISHOPW2K", "NUMMER+ISHOPNR"),
    ("LIEF2KAT", "LIEF2KAT", "NUMMER+ISHOPNR"),
    ("ARTCUSTC", "ARTCUSTC", "ARTIKEL_NR+ID"),
    ("BLOCKBST", "BLOCKBST", "IARTNR+FILIALE"),
    ("VERKTEMP", "VERKTART", "IARTNR+FILIALE"),
    ("WE_TEMP", "WE_TIART", "IARTNR+FILIALE"),
    ("WV_TEMP", "WV_TIART", "IARTNR"),
    ("LAUFDET", "LAUFDINT", "IARTNR+FILIALE"),
    ("PREISAKT", "PREISAKT", "AKTION"),
    ("DEFCOLLS", "DEFCOLLS", "ID"),
    ("WG2CUST", "WG2CUST", "NUMMER+WARGRP"),
    ("SPOCCART", "SPOCCART", "IARTNR"),
    ("OR_LIEF", "OR_LIEF", "FIRMA+H_LIEFNR+H_LIEFNAME"),
    ("OR_WGRP", "OR_WGRP", "FIRMA+H_WGRPNR+H_WGRPNAME"),
    ("OR_FARB", "OR_FARB", "FIRMA+H_FARBNR+H_FARBNAME"),
    ("OR_SAIS", "OR_SAIS", "FIRMA+H_SAISNR+H_SAISNAME"),
    ("OR_MAT", "OR_MAT", "FIRMA+H_MATNR+H_MATNAME"),
    ("OR_MAPFE", "OR_MAPFE", "FIRMA+H_ARTID"),
    ("OR_ARTIK", "OR_ARTIK", "IARTNR+FIRMA"),
    ("OR_ARTIK", "OR_ARTNR", "FIRMA+H_ARTNR"),
    ("OR_ARTIK", "OR_IART", "FIRMA+H_IARTNR"),  # the feed's pictures are named by H_IARTNR
    ("OR_ARTPR", "OR_ARTPR", "IARTNR+FIRMA+GROESSE"),
    ("OR_ARSKU", "OR_ARSKU", "IARTNR+GROESSE+FIRMA"),
    ("OR_ARSKU", "OR_ARSK3", "FIRMA+H_ARTNR_GR"),
    ("OR_ARTGR", "OR_ARTGR", "IARTNR+GROESSE+FIRMA"),
    ("OR_ARTGR", "OR_ARTG3", "FIRMA+H_EAN"),
    ("OR_CUSTP", "OR_CUSTP", "FIRMA"),
    ("OR_DATUP", "OR_DATUP", "FIRMA+ISHOPNR"),
    ("OR_LIKOR", "OR_LIKOR", "IARTNR+FIRMA"),
    ("OR_STAT", "OR_STAT", "FIRMA+IMPORT_DAT")
]])

# the fields 019 VelnoVan reads in tables defined above, added to their layouts
for _t, _f in {
    "ISHOP": [("AZ", "C", 4, 0)],
    "ISHOPART": [("GESEXPORT", "L", 1, 0), ("GESEXAKTIV", "L", 1, 0), ("GESEXPOEXP", "L", 1, 0), ("LASTEXPORT", "C", 14, 0),
                 ("LASTEXPAKT", "L", 1, 0), ("LASTEXPBES", "C", 14, 0), ("LASTEXPCHK", "C", 14, 0), ("WARGRP", "C", 4, 0),
                 ("FARBE", "C", 4, 0), ("MATERIAL", "C", 4, 0)],
    "ARTCUSTC": [("ARTIKEL_NR", "C", 11, 0)],
    "WV_POS": [("AZ", "C", 4, 0)],
    "LAUFDET": [("AZ", "C", 4, 0)],
    "VSP_BEST": [("AZ", "C", 4, 0)],
    "SPRACHEN": [("CODE", "C", 2, 0), ("TEXT", "C", 30, 0)],
}.items():
    TABLES[_t][0].extend(f for f in _f if f[0] not in [g[0] for g in TABLES[_t][0]])
# 019 is the one program that selects tag ISHOP; it seeks the zero-filled shop number ("001")
for _d in TABLES["DICTIO"][1]:
    if _d[0] == "ISHOP" and _d[1] == "ISHOP":
        _d[2] = "STRZERO(ISHOPNR,3)"

# what the screens of HisGui need to open from HIS (HIS /USER=1 ...): the users (017), a
# client's branches (001 comes from make_update_data.py) and company to choose from, the texts the
# back office's settings parse.
TABLES.update({
    "BENUTZER": ([("BENUTZNR", "N", 4, 0), ("NAME", "C", 30, 0), ("PERSNR", "C", 6, 0), ("PASSWORT", "C", 20, 0),
                  ("MANDANT", "C", 2, 0), ("FILIALEN", "C", 60, 0)],
                 [[1, "Verwaltung", "", "", "01", "001,002,003"]]),
    "BENUMAND": ([("BENUTZER", "N", 4, 0), ("MANDANT", "C", 2, 0)], []),
})
# the goods-in overdelivery modes the back office's settings list (text 2/24/19-24, each led by its mode number)
TABLES["HISTEXT"][1].extend([[2, 24, 19 + i, t] for i, t in enumerate((
    "00 - OhneDispo", "01 - AeltesteDispo", "02 - NeuesteDispo", "03 - GenaueDispomenge",
    "10 - AeltesteDispoOderOhneDispo", "20 - NeuesteDispoOderOhneDispo"))])
TABLES["FIRMEN"][1].append([{"NUMMER": "001", "NAME1": "Schuhhaus Muster GmbH", "MANDANT": "01"}.get(f[0]) for f in TABLES["FIRMEN"][0]])
TABLES["FILIALEN"][1].extend([[{"NUMMER": nr, "KURZ": kurz, "NAME1": name, "FIRMA": "001"}.get(f[0]) for f in TABLES["FILIALEN"][0]]
                              for nr, kurz, name in (("002", "Nord", "Filiale Nord"), ("003", "Sued", "Filiale Sued"))])

# 004 LanlaZo: the handheld's records in PPCINV, stock-take counts (ID the stock-take, REGAL the
# shelf) and transfers (ANFIL the receiving branch), with article, size position and designation, quantity,
# capture date and time, the counting staff member and the booking date BUCHDAT
TABLES["PPCINV"][0].extend(f for f in [("ANFIL", "C", 3, 0), ("REGAL", "C", 6, 0), ("IARTNR", "C", 6, 0),
                                       ("ARTIKELNR", "C", 20, 0), ("GROESSE", "N", 2, 0), ("GROESS_BEZ", "C", 5, 0),
                                       ("MENGE", "N", 5, 0), ("DATUM", "D", 8, 0), ("ZEIT", "C", 8, 0),
                                       ("PERSONAL", "C", 6, 0)] if f[0] not in [g[0] for g in TABLES["PPCINV"][0]])
# the texts its screens and messages read: the transfer screen (101/8, captions as its designer holds them,
# columns as its data set names them), branch and shelf (101/3, 101/4), OK/Abbrechen (32/1), a count refused
# (101/5), quantity and article (101/10, 101/11), an unknown branch (57)
TABLES["HISTEXT"][1].extend([[p, d, n, t] for p, d, n, t in (
    (101, 8, 0, "Importierte Warenverschiebungen"), (101, 8, 1, "Daten &importieren"), (101, 8, 2, "&Schließen"),
    (101, 8, 3, "&Verschiebungen anzeigen"), (101, 8, 4, "&Umlagern"), (101, 8, 5, "&Anfordern"), (101, 8, 6, "&Löschen"),
    (101, 8, 7, "&Prüfen"), (101, 8, 8, "Bereit"), (101, 8, 9, "alle aus&wählen"), (101, 8, 10, "&nichts auswählen"),
    (101, 8, 12, "Sollen die Daten nach dem Import auf dem Handheld gelöscht werden?"),
    (101, 8, 13, "Verzeichnis der Warenverschiebungen"),
    (101, 8, 14, "Im gewählten Verzeichnis liegen keine Warenverschiebungen (UMLAGER.TXT)."),
    (101, 8, 15, "Auf dem Handheld liegen keine Warenverschiebungen (UMLAGER.TXT)."),
    (101, 8, 17, "Die Warenverschiebungen können nicht gespeichert werden (PPCINV)."),
    (101, 8, 18, "Die Datei des Handhelds enthält einen fehlerhaften Satz, es wurde nichts importiert."),
    (101, 8, 19, "{0} Warenverschiebungen importiert."), (101, 8, 20, "Eine Warenverschiebung importiert."),
    (101, 8, 21, "Es wurden keine Warenverschiebungen importiert."),
    (101, 8, 22, "Sollen die markierten Warenverschiebungen gelöscht werden?"),
    (101, 8, 31, "Auswahl"), (101, 8, 32, "Von Filiale"), (101, 8, 33, "An Filiale"), (101, 8, 34, "Menge"),
    (101, 8, 35, "Gebucht"), (101, 8, 36, "Artikel"), (101, 8, 37, "Größe"), (101, 8, 38, "Aufnahmedatum"),
    (101, 8, 39, "Aufnahmezeit"),
    (101, 3, 0, "Filiale und Regal vorgeben"), (101, 3, 1, "&Filiale"), (101, 3, 2, "&Regal"),
    (101, 4, 0, "Regal vorgeben"), (101, 4, 1, "&Regal"), (101, 4, 2, "Das Regal ist ungültig."),
    (32, 1, 100035, "&OK"), (32, 1, 100036, "&Abbrechen"),
    (101, 5, 76, "Es ist keine Inventur gewählt."), (101, 5, 77, "Filiale {0} gehört nicht zur Inventur."),
    (101, 5, 78, "Artikel {0} gehört nicht zur Inventur."), (101, 5, 79, "Filiale {0} ist bereits abgeglichen."),
    (101, 10, 15, "Bitte eine Menge größer als 0 eingeben."), (101, 10, 22, "Artikel auswählen"),
    (101, 11, 9, "Der Artikel wurde nicht gefunden."), (101, 11, 10, "Die Artikelnummer wurde nicht gefunden."),
    (0, 0, 57, "Die Filiale ist unbekannt."),
    # the transfer screen's question when [Einstellungen] PPC_WvImport is set (Yes: that import, No: the
    # handheld's file) and its message when that import finds nothing
    (101, 8, 11, "Sollen die Warenverschiebungen über den Warenverschiebungs-Import eingelesen werden? (Nein: aus der Datei des Handhelds)"),
    (101, 8, 16, "Es liegen keine Warenverschiebungen zum Import vor."))])

# the texts the back office's jobs read by number: the booking settings' tab captions (117/3, as
# their designer texts), the batch runner's captions, status and log lines (117/10, 117/5/19) and job
# names (117/6), and the till, MDE and VERKTEMP imports and bookings: their protocol files' names and
# descriptions (117/9) and messages (117/2), worded from the code around each call
TABLES["HISTEXT"][1].extend([[117, d, n, t] for d, n, t in (
    (3, 1, "Verkäufe / Rücknahmen"), (3, 2, "Wareneingang"), (3, 3, "Warenverschiebung"), (3, 24, "Allgemein"),
    (5, 19, "Der Benutzer {0} konnte nicht angemeldet werden."),
    (10, 1, "Aktueller Vorgang"), (10, 2, "Start"), (10, 3, "Ende"), (10, 4, "Start: {0}"), (10, 5, "Ende: {0}"),
    (10, 6, "Status"), (10, 7, "Vorgang"), (10, 8, "Aktuellen Vorgang abbrechen"), (10, 9, "Nachfolgende Vorgänge abbrechen"),
    (10, 10, "Alles abbrechen"), (10, 11, "läuft ..."), (10, 12, "Fehler: {0}"), (10, 13, "OK"), (10, 14, "abgebrochen"),
    (10, 15, "Abbruch angefordert"), (10, 16, "Start des Batchlaufs"), (10, 17, "Die Vorgangsdatei {0} wurde nicht gefunden."),
    (10, 18, "Es sind keine Vorgänge angegeben."), (10, 19, "Start Vorgang {0}"),
    (10, 20, "Vorgang {0} wird nicht ausgeführt (nachfolgende Vorgänge abgebrochen)."), (10, 21, "Ende Vorgang {0}"),
    (10, 22, "Abbruch des aktuellen Vorgangs angefordert"), (10, 23, "Abbruch der nachfolgenden Vorgänge angefordert"),
    (10, 24, "Abbruch aller Vorgänge angefordert"),
    (6, 2, "Löschen importierter Verkäufe"), (6, 3, "Buchen der Verkäufe"), (6, 4, "Verkauf vom {0}, Filiale {1}, {2} Uhr"),
    (6, 5, "Beleg/Pos. {0}: {1}, {2}"), (6, 6, "IdentNr {0}"), (6, 7, "ArtikelNr {0}"), (6, 8, "Größe {0}"), (6, 9, "Größe {0}"),
    (6, 10, "Import der Kassenjournale"), (6, 11, "Import der MDE-Daten"), (6, 12, "Der Vorgang ist beendet."),
    (6, 13, "Import der Kassenjournale"), (6, 16, "Datenaufbereitung für die Kassen"), (6, 17, "Export der Sonderreduzierungen"),
    (6, 19, "Löschen importierter Wareneingänge"), (6, 20, "Buchen der Wareneingänge"),
    (6, 23, "Löschen importierter Warenverschiebungen"), (6, 24, "Buchen der Warenverschiebungen"),
    (6, 26, "Buchung vom {0}, Filiale {1}, Beleg {2}"), (6, 27, "Löschen importierter Verkäufe"),
    (6, 28, "Löschen importierter Wareneingänge"), (6, 29, "Löschen importierter Warenverschiebungen"),
    (6, 30, "Automatische Erledigung von Anforderungen"), (6, 31, "Import der Kassendaten"),
    (6, 32, "Export der Dispositionen für SAP"), (6, 33, "Export der Wareneingänge für SAP"),
    (6, 34, "Export der Sonderreduzierungen"), (6, 35, "Export der Artikeldaten für die Kassen"),
    (6, 36, "Preisänderungsliste (PDF)"), (6, 37, "SQL-Blockierung setzen"), (6, 38, "SQL-Blockierung aufheben"),
    (6, 39, "Misch-EK neu berechnen (alle Artikel)"), (6, 40, "Misch-EK neu berechnen (geänderte Artikel)"),
    (6, 41, "Export der Kundendaten für die Kassen"), (6, 42, "Import der Kassenpositionen (VERKTEMP)"),
    (6, 43, "Import der Kassenpositionen (VERKTEMP)"), (6, 44, "Löschen importierter Kassenpositionen (VERKTEMP)"),
    (6, 45, "Löschen importierter Kassenpositionen (VERKTEMP)"),
    (9, 1, "Import_Kasse"), (9, 2, "Import der Kassenjournale"), (9, 3, "Import_MDE"), (9, 4, "Import der MDE-Daten"),
    (9, 5, "Buchung_Verkaeufe"), (9, 6, "Buchung der Verkäufe"), (9, 7, "Buchung_Wareneingaenge"),
    (9, 8, "Buchung der Wareneingänge"), (9, 9, "Buchung_Warenverschiebungen"), (9, 10, "Buchung der Warenverschiebungen"),
    (9, 11, "Buchung_Fremdverschiebungen"), (9, 12, "Buchung der Warenverschiebungen anderer Filialen"),
    (9, 13, "Erledigung_Anforderungen"), (9, 14, "Automatische Erledigung von Anforderungen"),
    (9, 17, "SQL_Konvertierung"), (9, 18, "SQL-Konvertierung"), (9, 19, "Import_VERKTEMP"),
    (9, 20, "Import der Kassenpositionen (VERKTEMP)"),
    (2, 1, "Unbekannte Satzkennung {0}"), (2, 2, "Ungültige Buchungsart {0}"), (2, 3, "Ungültige Belegnummer {0}"),
    (2, 5, "Ungültige Storno-Belegnummer {0}"), (2, 6, "Ungültiges Storno-Kennzeichen {0}"),
    (2, 7, "Ungültiges Buchungsdatum {0}"), (2, 8, "Ungültiges Importdatum {0}"), (2, 9, "Ungültige Kundennummer {0}"),
    (2, 10, "Ungültige Art der Kunden-/Personalnummer {0}"), (2, 11, "Ungültiges Nacherfassungsdatum {0}"),
    (2, 12, "Ungültige Belegposition {0}"), (2, 13, "Die Personalnummer {0} des Verkäufers ist unbekannt."),
    (2, 14, "Ungültiges Retoure-Kennzeichen {0}"), (2, 15, "Ungültiger Mehrwertsteuersatz {0}"), (2, 16, "Ungültige Menge {0}"),
    (2, 17, "Ungültiger Soll-Verkaufspreis {0}"), (2, 18, "Ungültiger Preis {0}"), (2, 19, "Ungültiger Verkaufspreis {0}"),
    (2, 20, "Ungültiger Rabattbetrag {0}"), (2, 21, "Ungültige Satzanzahl des Bons {0}"),
    (2, 22, "Ungültige Satznummer der rabattierten Position {0}"), (2, 23, "Ungültiges Rabatt-Kennzeichen {0}"),
    (2, 24, "Ungültiger Reduziergrund {0}"), (2, 25, "Die Zeile hat nicht die vorgegebene Länge."),
    (2, 26, "Der Beleg {0} ist doppelt in der Datei."), (2, 27, "Fehler in Zeile {0}"), (2, 28, "Der Bonsatz {0} ist doppelt."),
    (2, 29, "Rabatt zur unbekannten Bonposition {0}"), (2, 32, "Die Artikelnummer fehlt."), (2, 34, "Die Filiale {0} ist unbekannt."),
    (2, 35, "Die Filiale {0} des Bons weicht von der Filiale {1} der Kasse ab."),
    (2, 36, "Der Kassentag {0} der Filiale {1} ist bereits vorhanden."),
    (2, 37, "Die Nacherfassungsfiliale {0} weicht von {1} ab."), (2, 38, "Das Bondatum {0} weicht vom Kassentag {1} ab."),
    (2, 39, "Das Nacherfassungsdatum {0} weicht von {1} ab."), (2, 40, "Die Kasse {0} ist unbekannt."),
    (2, 41, "Ungültige Storno-Kassennummer {0}"), (2, 42, "Die Storno-Belegnummer fehlt."), (2, 43, "Die Storno-Kassennummer fehlt."),
    (2, 44, "Die Größe {0} ist falsch."), (2, 45, "Der Artikel {0} ist unbekannt."), (2, 46, "Kein Bestand"),
    (2, 47, "Kein Verkauf zur Rücknahme gefunden"), (2, 48, "Reklamation"),
    (2, 49, "Buchungsgrenze überschritten ({0} Buchungsversuche)"), (2, 50, "Der Datensatz ist gesperrt."),
    (2, 51, "Die Artikelart ist falsch."), (2, 52, "Fehler bei der Buchung"), (2, 53, "OK"), (2, 54, "Nicht festgelegt"),
    (2, 55, "Fehler {0}"), (2, 56, "Der stornierte Beleg {0} wurde nicht gefunden."),
    (2, 57, "Die Verzeichnisse des Imports (Import, OK, Fehler) sind nicht eingestellt oder fehlen."),
    (2, 58, "Die Währung {0} der Kasse in Filiale {1} weicht von der des Mandanten ab."),
    (2, 60, "Der Reklamationsgrund fehlt."), (2, 61, "Die Personalnummer {0} des Personalkaufs ist unbekannt."),
    (2, 62, "Artikel {0} / {1} unbekannt, gebucht auf IdentNr {2}"), (2, 63, "Falsche Größe {0}, auf die kleinste Größe gebucht"),
    (2, 64, "Mit Bestand der Alternativfiliale 1 gebucht"), (2, 65, "Mit Bestand der Alternativfiliale 2 gebucht"),
    (2, 66, "Verkauf ohne Bestand gebucht"), (2, 67, "Im Importverzeichnis liegen keine Dateien."), (2, 68, "Kassenimport"),
    (2, 69, "Die Daten werden gerade an einem anderen Arbeitsplatz importiert."), (2, 70, "Fehler {0}"),
    (2, 71, "Die Menge ist ungültig."), (2, 72, "Die Von-Filiale {0} ist unbekannt."), (2, 73, "Die An-Filiale {0} ist unbekannt."),
    (2, 74, "Fehler {0}"), (2, 75, "Kein Mandantenpreis"), (2, 76, "Die Kontrollnummer {0} der Filiale {1} ist bereits importiert."),
    (2, 77, "Filiale {0}, Kontrollnummer {1}: die laufende Nummer {2} ist doppelt."),
    (2, 78, "Eingang ohne Ausgang der Warenverschiebung"), (2, 79, "Wareneingang ohne Bestellung"),
    (2, 80, "Fehler {0} -> {1}, Artikel {2}: Mehrmenge nach anderen Verschiebungen"),
    (2, 81, "Größe {0}: {1} unterwegs"), (2, 82, "Größe {0}: {1} unterwegs"), (2, 83, "Anforderung ohne Ausgang erledigt"),
    (2, 84, "Anforderung mit Ausgang erledigt"), (2, 85, "Anforderung {0} -> {1}, Artikel {2}"),
    (2, 86, "Kein Ausgang von Filiale {0} an Filiale {1}"), (2, 87, "Anforderung mit Ware unterwegs erledigt"),
    (2, 88, "Erfasst am {0} um {1}, erster Ausgang am {2}"),
    (2, 89, "Es liegen keine Daten zum Export vor."), (2, 90, "Es ist keine Exportdatei eingestellt."),
    (2, 91, "Die Tabellen konnten nicht gelesen werden."), (2, 92, "Die Exportdatei konnte nicht geschrieben werden."),
    (2, 93, "Die Exportdatei wurde geschrieben."), (2, 94, "NOS-Artikel"), (2, 95, "Keine Menge"),
    (2, 96, "Fehler bei der Reklamation"), (2, 97, "Blockierung nicht durchgeführt, da bereits aktiv."),
    (2, 98, "Blockierung nicht durchgeführt, da die Datei nicht erzeugt werden konnte."),
    (2, 99, "Blockierung nicht durchgeführt."), (2, 100, "Deblockierung nicht durchgeführt, da nicht aktiv."),
    (2, 101, "Deblockierung nicht vollständig durchgeführt, da die Datei nicht freigegeben werden konnte."),
    (2, 102, "Deblockierung nicht vollständig durchgeführt, da die Datei nicht gelöscht werden konnte."),
    (2, 103, "Rückgabewert {0}"), (2, 104, "Artikel unbekannt"), (2, 105, "Filiale oder Datum unbekannt"),
    (2, 106, "Eine Tabelle konnte nicht geschrieben werden."), (2, 107, "Rückgabewert {0}"), (2, 108, "Rückgabewert -100"),
    (2, 109, "Rückgabewert -200"), (2, 110, "Die Verschiebenummer ist bereits vorhanden."),
    (2, 111, "Die Verschiebenummer ist falsch."), (2, 112, "Der Status der Verschiebung ist falsch."),
    (2, 113, "Die Position der Verschiebung ist bereits erledigt."), (2, 114, "Die Art der Verschiebung ist falsch."),
    (2, 115, "Auf die Sammelfiliale gebucht"), (2, 116, "Die Buchungen konnten nicht gespeichert werden."),
    (2, 117, "Die Zeile konnte nicht gelesen werden."), (2, 118, "Die Zeile hat zu wenige Felder."),
    (2, 119, "Der Kassentag ist bereits vorhanden."), (2, 120, "Kasse {0}, Beleg {1}, Position {2} konnte nicht gespeichert werden."),
    (2, 121, "Der Filialtyp ist falsch."), (2, 122, "Die Kasse ist inaktiv."), (2, 123, "Die Filiale ist inaktiv."))])


# the texts the screens and programs of 002, 004, 006/007 and 009 read by number: the back office's window
# captions, tabs (as their designer texts), grid columns, wait, search and check messages (117/7), the custom
# properties' and value lists' toolbars, columns and checks (2/66), the FTP settings' folder labels (25/48),
# the confirmation by code (25/49), the selection filter's checks (116/1), the mobile app settings' tabs,
# groups and edit button (121/4), the handheld's load options (101/6) and folder choice (101/5/90), the
# replacement article notes of the EAN12 cleanup (32/1/659-660), the article number column, the "no choice"
# row (32/1) and two single-number texts of LanlaZo (872, 896); worded from the designer texts and the code
# around each call
TABLES["HISTEXT"][1].extend([[p, d, n, t] for p, d, n, t in (
    (117, 7, 1, "HIS::BackOfficeTool"), (117, 7, 6, "HIS::BackOfficeTool - Filiale {0}"),
    (117, 7, 63, "HIS::BackOfficeTool"), (117, 7, 62, "HIS::BackOfficeTool - Filiale {0}"),
    (117, 7, 2, "Verkauf/Rücknahme"), (117, 7, 3, "Wareneingang"), (117, 7, 4, "Warenverschiebung"),
    (117, 7, 5, "Protokolle"), (117, 7, 25, "Dokumente"), (117, 7, 49, "Protokolle Kassen"),
    (117, 7, 7, "Kasse"), (117, 7, 8, "Nummer"), (117, 7, 44, "Belegnummer"), (117, 7, 9, "Filiale"),
    (117, 7, 10, "Datum"), (117, 7, 43, "Zeit"), (117, 7, 11, "Größe"), (117, 7, 12, "Menge"),
    (117, 7, 13, "Fehler"), (117, 7, 21, "Buchungsversuche"), (117, 7, 38, "Gebucht"), (117, 7, 39, "Rücknahme"),
    (117, 7, 40, "Reklamation"), (117, 7, 45, "Preis"), (117, 7, 46, "Pers.-Nr."), (117, 7, 47, "Personal"),
    (117, 7, 64, "Alternativfiliale 1"), (117, 7, 65, "Alternativfiliale 2"), (117, 7, 18, "Art"),
    (117, 7, 19, "Von Filiale"), (117, 7, 20, "An Filiale"), (117, 7, 26, "Typ"), (117, 7, 27, "Dateiname"),
    (117, 7, 14, "Verkäufe und Rücknahmen werden gelesen ..."), (117, 7, 15, "Wareneingänge werden gelesen ..."),
    (117, 7, 16, "Daten werden gelesen ..."),
    (117, 7, 42, "Lieferscheine gibt es nur für gebuchte Ausgänge (AU) der Warenverschiebung."),
    (117, 7, 53, "Der Suchtext wurde nicht gefunden."), (117, 7, 54, "Am Anfang weitersuchen?"),
    (117, 7, 66, "Sollen die ausgewählten Verkäufe/Rücknahmen gelöscht werden?"),
    (2, 66, 1, "Nr"), (2, 66, 2, "Kurzname"), (2, 66, 3, "Name"), (2, 66, 4, "Datentyp"), (2, 66, 5, "Länge"),
    (2, 66, 11, "Maske"), (2, 66, 12, "Pos"), (2, 66, 16, "Dezimalstellen"), (2, 66, 17, "Mit Auswahl-Liste"),
    (2, 66, 18, "Auswahl-Liste"), (2, 66, 19, "Pflichtfeld"), (2, 66, 20, "Shop-Export"), (2, 66, 22, "Wert 2 anzeigen"),
    (2, 66, 23, "Listen-AUSW"), (2, 66, 24, "Anzeige Kasse"), (2, 66, 25, "Mapping aus"),
    (2, 66, 26, "Anzeige WG-abhängig"), (2, 66, 29, "Plural"), (2, 66, 33, "Neu"), (2, 66, 34, "Bearbeiten"),
    (2, 66, 35, "Löschen"), (2, 66, 36, "Bitte einen Namen eingeben."), (2, 66, 37, "Bitte den Plural eingeben."),
    (2, 66, 38, "Die Nummer muss zwischen {0} und {1} liegen."), (2, 66, 39, "Die gewählte Nummer ist bereits vergeben."),
    (2, 66, 40, "Der gewählte Eintrag ist nicht mehr vorhanden."), (2, 66, 42, "Es ist keine freie Nummer mehr vorhanden."),
    (2, 66, 43, "Bitte einen Kurznamen eingeben."),
    (25, 48, 13, "Verzeichnis 1"), (25, 48, 14, "Verzeichnis 2"), (25, 48, 15, "Verzeichnis 3"),
    (25, 49, 1, "Bitte geben Sie zur Bestätigung den Code {0} ein, oder brechen Sie ab!"),
    (25, 49, 2, "Bitte geben Sie zur Bestätigung den Code {0} ein!"), (25, 49, 3, "Bestätigung"),
    (25, 49, 4, "Der eingegebene Code ist falsch."),
    (116, 1, 1, "Filter"), (116, 1, 2, "Bitte einen Kunden auswählen."),
    (116, 1, 3, "Bitte offene oder erledigte Auswahlen wählen."), (116, 1, 4, "Das Bis-Datum liegt vor dem Von-Datum."),
    (121, 4, 3, "Bildimport"), (121, 4, 4, "Lizenz-Einstellungen"), (121, 4, 5, "Globale Einstellungen"),
    (121, 4, 11, "App-spezifische Einstellungen"), (121, 4, 16, "Einstellungen bearbeiten"),
    (121, 4, 17, "Einstellungen speichern"),
    (101, 6, 0, "Optionen"), (101, 6, 3, "Aufnahmen beim &Starten automatisch laden"), (101, 6, 1, "gebuchte Aufnahmen"),
    (101, 6, 2, "nie"), (101, 6, 4, "alle"), (101, 6, 5, "alle nicht gebuchten Aufnahmen"),
    (101, 6, 13, "gefilterte nicht gebuchte Aufnahmen"), (101, 6, 6, "wie bei der letzten Bearbeitung"),
    (101, 6, 9, "Aufnahmen nach &Import automatisch laden"), (101, 6, 7, "gebuchte Aufnahmen"), (101, 6, 8, "nie"),
    (101, 6, 10, "alle"), (101, 6, 11, "alle nicht gebuchten Aufnahmen"),
    (101, 6, 14, "gefilterte nicht gebuchte Aufnahmen"), (101, 6, 12, "aktuelle Auswahl"),
    (101, 6, 15, "alle gefilterten Aufnahmen"), (101, 5, 90, "Verzeichnis auswählen"),
    (32, 1, 659, "Ersatz für {0}"), (32, 1, 660, "Ersetzt durch {0}"), (32, 1, 3106, "Artikel-Nr."),
    (32, 1, 100018, "(keine Auswahl)"),
    (0, 0, 872, "nicht zugeordnet"), (0, 0, 896, "Durchsuche"))])


# what 009's maintenance programs (HISMaintenance) open: the month and season totals MonBuch
# rebuilds (ART_MON, WG_MONAT, WG_SAIS) and the branch shares of WUMSVERT, the closings
# loescheAbschlussdaten offers (MONABSCH) and the month tables it clears, the tables the reference
# cleanups check against each other, the shop's HIS mappings (ISHOP?2H, OR_ISHOP), DEFPR2WG; the fields
# and tags they read in tables defined above are added to those below
SUMMEN = ([(f, "N", 8, 0) for f in ("EINGANG", "VERKAUF")]
          + [(f, "N", 12, 2) for f in ("UMSATZ", "VERK_EKB", "VERK_EKN", "EING_VK", "EING_EKB", "EING_EKN")])
WG_SUMMEN = SUMMEN + [("REGVERK", "N", 8, 0), ("SOLL_UMS", "N", 12, 2)]
WG_MERKMALE = [("PREISLAGE", "C", 2, 0), ("LIEFERANT", "C", 5, 0), ("FARBE", "C", 2, 0), ("FUERSAIS", "C", 2, 0)]
DISPO = [("IARTNR", "C", 6, 0), ("FILIALE", "C", 3, 0), ("JAHR", "C", 4, 0), ("MONAT", "C", 2, 0), ("DEKADE", "C", 1, 0)]
EK = [("AUF_NRINT", "C", 8, 0), ("IARTNR", "C", 6, 0), ("GRUPPE", "C", 2, 0), ("EK_PREIS", "N", 10, 2), ("RED_SKONTO", "N", 10, 2)]
MONAT = [("JAHR", "C", 4, 0), ("MONAT", "C", 2, 0)]
SAMM = [("C_KASSE", "C", 3, 0), ("NUMMER", "N", 8, 0)]
HISNR = [("NUMMER", "C", 4, 0), ("HISNUMMER", "C", 4, 0)]
TABLES.update({
    "ART_MON": ([("IARTNR", "C", 6, 0), ("FILIALE", "C", 3, 0)] + MONAT + SUMMEN
                + [("REG_VERK", "N", 8, 0), ("VERK_VK", "N", 12, 2)], []),
    "WG_MONAT": ([("NUMMER", "C", 4, 0), ("FILIALE", "C", 3, 0)] + MONAT + WG_MERKMALE + WG_SUMMEN, []),
    "WG_SAIS": ([("NUMMER", "C", 4, 0), ("FILIALE", "C", 3, 0), ("SAISON", "C", 2, 0)] + WG_MERKMALE + WG_SUMMEN, []),
    "WUMSVERT": ([("WARGRP", "C", 6, 0), ("HERSTELLER", "C", 6, 0), ("FILIALE", "C", 3, 0), ("UMSPAAR", "N", 8, 0),
                  ("PROZIST", "N", 7, 2), ("PROZSOLL", "N", 7, 2)], []),
    "MONABSCH": ([("TYP", "C", 1, 0), ("JAHR", "C", 4, 0), ("MONAT_SAIS", "C", 2, 0), ("START_DAT", "D", 8, 0),
                  ("START_ZEIT", "C", 6, 0)], []),
    "ARTMBEST": ([("IARTNR", "C", 6, 0), ("FILIALE", "C", 3, 0)] + MONAT + [("BESTAND", "N", 6, 0)], []),
    "ARTMBESM": ([("IARTNR", "C", 6, 0), ("MANDANT", "C", 2, 0)] + MONAT + [("BESTAND", "N", 6, 0)], []),
    "ARTMDISP": ([("IARTNR", "C", 6, 0), ("FILIALE", "C", 3, 0)] + MONAT + [("DISPO", "N", 6, 0)], []),
    "ARTMDISM": ([("IARTNR", "C", 6, 0), ("MANDANT", "C", 2, 0)] + MONAT + [("DISPO", "N", 6, 0)], []),
    "ARTBESTP": (EK + [("ART", "C", 2, 0), ("VORMERK", "C", 3, 0), ("REF_PREIS", "C", 10, 0)], []),
    "DISPPREP": (EK + [("REF_PREIS", "C", 10, 0)], []),
    "ART_EINP": (EK, []),
    "FIL_VORM": ([("IARTNR", "C", 6, 0), ("VOR_FIL", "C", 3, 0)] + DISPO[2:] + [("FILIALE", "C", 3, 0), ("AUF_NRINT", "C", 8, 0)], []),
    "BESTFEST": (DISPO, []),
    "BESTELL": (DISPO, []),
    "TERMAEND": (DISPO, []),
    "BESTRESR": ([("BESTNR", "C", 10, 0), ("POS", "C", 3, 0)] + DISPO, []),
    "SAUFTRAG": ([("NR", "C", 10, 0)], []),
    "SAUF_COM": ([("NR", "C", 10, 0)], []),
    "RV_PREIS": ([("REKLAM_NR", "C", 10, 0)], []),
    "FGRUPPEN": ([("NAME", "C", 4, 0)], []),
    "VERK_RAB": ([("VERK_ID", "C", 10, 0)], []),
    "RCK_RAB": ([("RCK_ID", "C", 10, 0)], []),
    "ZAHLSAMM": (SAMM + [("DATUM", "D", 8, 0), ("STORNIERT", "L", 1, 0)], []),
    "VERKSAMM": (SAMM + [("KUND_NR", "C", 6, 0)], []),
    "RUCKSAMM": (SAMM, []),
    "ABSCHDET": ([("KASSE", "C", 3, 0), ("DATUM", "C", 8, 0), ("ZEIT", "C", 8, 0)], []),
    "ISHOPF2H": (HISNR, []),
    "ISHOPM2H": (HISNR, []),
    "ISHOPW2H": (HISNR, []),
    "OR_ISHOP": ([("ISHOP", "C", 3, 0), ("FIRMA", "C", 3, 0), ("H_FILIALE", "C", 3, 0), ("RCKFIL", "C", 3, 0)], []),
    "DEFPR2WG": ([("ID", "C", 4, 0), ("WARGRP", "C", 4, 0)], []),
    "UA_UMS": ([("WARGRP", "C", 4, 0)], []),
})
TABLES["DICTIO"][1].extend([[t, n, e, "", False, False, 0, False, False, False] for t, n, e in [
    ("ART_MON", "ART_MON", "IARTNR+FILIALE+JAHR+MONAT"),
    ("WG_MONAT", "WG_MONAT", "NUMMER+FILIALE+MONAT+JAHR+PREISLAGE+LIEFERANT+FARBE+FUERSAIS"),
    ("WG_SAIS", "WG_SAIS", "NUMMER+FILIALE+SAISON+PREISLAGE+LIEFERANT+FARBE+FUERSAIS"),
    ("WUMSVERT", "WUMSVERT", "FILIALE+WARGRP+HERSTELLER"), ("WUMSVERT", "WUMSV2", "WARGRP+HERSTELLER+FILIALE"),
    ("ARTBESTP", "ARTBEPID", "AUF_NRINT"), ("FIL_VORM", "FIL_VORM", "IARTNR+VOR_FIL+JAHR+MONAT+DEKADE+FILIALE"),
    ("BESTRESR", "BESTKUND", "BESTNR+POS"), ("SAUFTRAG", "SAUFTRAG", "NR"), ("RV_REKLA", "RV_REKLA", "REKLAM_NR"),
    ("ZAHLSAMM", "ZAHLSAMM", "C_KASSE+STRZERO(NUMMER,6)"), ("FILIALEN", "FILIALEN", "NUMMER"), ("MANDANT", "MANDANT", "NUMMER"),
    ("ISHOPF2H", "ISHOPF2H", "HISNUMMER"), ("ISHOPM2H", "ISHOPM2H", "HISNUMMER"), ("ISHOPW2H", "ISHOPW2H", "HISNUMMER"),
    ("OR_ISHOP", "OR_ISHOP", "ISHOP+FIRMA"), ("OR_ARTGR", "OR_ARTG2", "IARTNR+FIRMA+GROESSE"),
    ("DEFPR2WG", "DEFPR2WG", "ID+WARGRP"),
]])
for _t, _f in {
    "ARTBEST": [("BEGR%d" % i, "N", 5, 0) for i in range(21, 41)],
    # the sales totals UmsatzfelderArtdatNeuBerechnen rebuilds per month, season, year and in all
    "ARTDAT": ([(f, "N", 6, 0) for f in ("MREG", "VER_MON", "SREG", "VER_SAIS", "JREG", "VER_JAHR", "REG_VERK")]
               + [(f, "N", 12, 2) for f in ("MONUMSATZ", "MSOLL", "MVERK_EK", "SUMSATZ", "SSOLL", "SVERK_EK", "JUMSATZ",
                                            "JSOLL", "JVERK_EK", "UMSATZ")]),
    "ART_EING": ([("BGR%d" % i, "N", 5, 0) for i in range(21, 41)] + EK[:1] + EK[3:]
                 + [("GRVON", "N", 2, 0), ("GRBIS", "N", 2, 0)]),
    "BENUTZER": [("AUS%d" % i, "C", 10, 0) for i in range(1, 6)] + [("WIN_SP", "C", 10, 0)],
    "KUNDEN": [("AENDDAT", "C", 8, 0)],
    "WV_POS": [("ABDATUM", "D", 8, 0)],
    "WV_ANFOR": [("AZDAT", "C", 8, 0)],
    "DEFCOLLS": [("PLURAL", "C", 30, 0), ("DATATYPE", "C", 1, 0), ("LAENGE", "N", 4, 0)],
    "DEFPROPS": [("POS", "C", 4, 0), ("DEFPR2WG", "C", 1, 0)],
}.items():
    TABLES[_t][0].extend(f for f in _f if f[0] not in [g[0] for g in TABLES[_t][0]])

# the texts the library code reads by number (010, 011, 019), worded from the code around
# each call: the stock-take's prints and waits (26/1, 26/2 as __TLADA), the picking orders (26/1-3), the
# mail order's DZV messages and protocol lines (26/4), the stock-take valuation's waits (104/1), the
# order positions' states (113/3, as the code's own defaults), the dorraTor FTP import (113/2), the shop
# exports' wait titles and messages (114/1) and the order sheet import (118/4)
TABLES["HISTEXT"][1].extend([[p, d, n, t] for p, d, n, t in (
    (26, 1, 23, "Abgleichvorschau, Filiale {0} ..."), (26, 1, 24, "Abgleichprotokoll, Filiale {0} ..."),
    (26, 1, 25, "Die Rüstdaten wurden nicht gefunden."), (26, 1, 26, "Die Lieferscheine konnten nicht gedruckt werden."),
    (26, 2, 1, "Kopie von {0} vom {1}"), (26, 2, 2, "Die Inventur wird auf die Version 1.1 aktualisiert."),
    (26, 2, 3, "Bewertungseinstellungen {0}"), (26, 2, 4, "Bewertung zum Verkaufspreis"),
    (26, 2, 5, "Bewertung zum Einkaufspreis"), (26, 2, 6, "Rohgewinnaufschlag {0} %"), (26, 2, 7, "Mengenschema 1"),
    (26, 2, 8, "Mengenschema 2"), (26, 2, 9, "Differenzliste {0}"), (26, 2, 18, "Bewertung zum Misch-EK"),
    (26, 2, 12, "Der Rüstauftrag ist bereits gebucht."), (26, 2, 13, "Der Rüstauftrag hat keine Positionen."),
    (26, 2, 15, "Die Position der Warenverschiebung wurde nicht gefunden oder ist gesperrt."),
    (26, 2, 16, "Der Rüstauftrag ist nicht gebucht."), (26, 2, 17, "Die Lieferscheine konnten nicht gedruckt werden."),
    (26, 3, 2, "Der Artikel wurde nicht gefunden."), (26, 3, 5, "Die Rüstposition ist gesperrt."),
    (26, 4, 1, "Die Bestellung ist gesperrt."), (26, 4, 2, "Die Bestellung {0} ist bereits bei Ihnen in Bearbeitung."),
    (26, 4, 3, "Die Bestellung {0} wird gerade von {1} bearbeitet."), (26, 4, 43, "Ware"), (26, 4, 44, "Bestellung {0}"),
    (26, 4, 45, "Es wurde kein Satz in die DZV-Datenbank geschrieben."),
    (26, 4, 46, "Rechnung {0}: Fehler bei der Übergabe an die DZV-Datenbank: {1}"),
    (26, 4, 47, "Das Versandlabel wurde nicht erstellt (keine Sendungsnummer)."),
    (26, 4, 48, "Es ist keine Rechnungsnummer angegeben."),
    (26, 4, 49, "Der Versand der Rechnung konnte nicht bestätigt werden."),
    (26, 4, 50, "Es ist keine Rechnungsnummer zur Stornierung angegeben."),
    (26, 4, 51, "Die Rechnung {0} konnte nicht storniert werden."),
    (26, 4, 52, "Es ist keine Rechnungsnummer zur Neuverteilung angegeben."),
    (26, 4, 53, "Die Ware der Rechnung {0} konnte nicht neu verteilt werden."),
    (26, 4, 54, "Rechnung {0}: Die DZV-Datenbank konnte nicht geöffnet werden."),
    (26, 4, 55, "Rechnung {0}: Die DZV-Datenbank konnte nicht geöffnet werden."),
    (26, 4, 56, "Rechnung {0}: Die DZV-Datenbank konnte nicht geöffnet werden."),
    (26, 4, 59, "Die DZV-Datenbank konnte nicht geöffnet werden: {0}"),
    (26, 4, 60, "Rechnung {0}: Die Mengen der Zentrale konnten nicht gelesen werden: {1}"),
    (26, 4, 65, "Bestellung {0}, Position {1}: Die DZV-Datenbank konnte nicht geöffnet werden."),
    (26, 4, 66, "Bestellung {0}: Fehler in der DZV-Datenbank: {1}"),
    (26, 4, 67, "Bestellung {0}, Position {1} konnte nicht angenommen werden."),
    (26, 4, 68, "Bestellung {0}: Fehler bei der DZV-Bearbeitung: {1}"),
    (26, 4, 70, "Die Dokumente der Bestellung (ID {0}) konnten nicht geholt werden: {1}"),
    (26, 4, 71, "Die DZV-Papiere der Bestellung {0} konnten nicht bereitgestellt werden."),
    (26, 4, 72, "Die Positionen der Bestellung {0} konnten nicht storniert werden: {1}"),
    (104, 1, 1, "Bestand wird gesichert: {0} Artikel bearbeitet"), (104, 1, 6, "Preise werden gesichert: {0} Artikel bearbeitet"),
    (104, 1, 13, "Bestand umrechnen: Wareneingänge ..."), (104, 1, 14, "Bestand umrechnen: Verkäufe und Rücknahmen ..."),
    (104, 1, 15, "Bestand umrechnen: Bestandskorrekturen ..."), (104, 1, 16, "Bestand umrechnen: Warenverschiebungen ..."),
    (104, 1, 28, "Bestand umrechnen: Soll-Ist-Abgleich ..."), (104, 1, 20, "Korrektur bearbeitet: {0} Artikel"),
    (113, 2, 59, "Verbindung zum Server kann nicht hergestellt werden. Bitte überprüfen Sie die Verbindungsdaten. {0}"),
    (113, 3, 5, "unbearbeitet"), (113, 3, 217, "nicht mehr lieferbar"), (113, 3, 218, "lieferbar"),
    (113, 3, 219, "Filialanforderung erwartet"), (113, 3, 220, "Wareneingang erwartet"), (113, 3, 221, "Kundenbestellung erwartet"),
    (113, 3, 222, "in Bearbeitung"), (113, 3, 223, "versandt"), (113, 3, 224, "storniert"), (113, 3, 225, "retourniert"),
    (113, 3, 226, "teilweise retourniert"),
    (114, 1, 1, "Die Filterdatei {0} wurde nicht gefunden."), (114, 1, 2, "{0} wurde nicht gefunden."),
    (114, 1, 3, "Artikel aktualisieren"), (114, 1, 4, "Artikel exportieren"), (114, 1, 5, "Export für Shop \"{0}\" am {1} - {2}"),
    (114, 1, 6, "Datei per FTP übertragen"), (114, 1, 7, "Bilder per FTP übertragen"), (114, 1, 8, "Bilder importieren"),
    (114, 1, 9, "XML-Import"), (114, 1, 10, "Artikel aus Filterdatei exportieren"), (114, 1, 11, "Bestände aktualisieren"),
    (118, 4, 10, "Import der Bestellvorlagen"),
    # the stock-take's single-number waits (DBGetText(n) = 0/0/n): reconciliation, saving and its rollback per
    # branch or article, the difference list per branch, the cancelled reconciliation (as the call's comment)
    (0, 0, 881, "Soll-Ist-Abgleich, Filiale {0} ..."), (0, 0, 879, "Bestandssicherung, Filiale {0} ..."),
    (0, 0, 880, "Bestandssicherung, Artikel {0} ..."), (0, 0, 892, "Rücknahme der Bestandssicherung, Filiale {0} ..."),
    (0, 0, 884, "Differenzliste, Filiale {0} ..."), (0, 0, 100050, "Artikelabgleich wird abgebrochen ..."))])

# the print stand-in's lists and printers (README, stubs/WinDruck), so the print options have a
# layout and a printer to choose: <N_SCHUH>LISTEN/<list>/<list>.lst (empty: not interpreted), <N_USER>DRUCKER/<printer>/
LISTS = ["ProzentCoupon", "FehlerprotokollUmsatz"]
PRINTERS = ["Buero"]


def mem_file(path, variables):
    out = bytearray()
    for name, value in variables.items():
        if isinstance(value, bool):
            typ, data, ln, dec = b"L", bytes([1 if value else 0]), 1, 0
        elif isinstance(value, (int, float)):
            typ, data, ln, dec = b"N", struct.pack("<d", float(value)), 10, 0
        else:
            data = value.encode("cp850") + b"\0"
            typ, ln, dec = b"C", len(data) & 0xFF, len(data) >> 8
        out += name.upper()[:10].encode("ascii").ljust(11, b"\0") + bytes([typ[0] | 0x80]) + bytes(4)
        out += bytes([ln, dec]) + bytes(14) + data
    out += b"\x1a"
    with open(path, "wb") as f:
        f.write(out)


def cell(value, typ, ln, dec):
    if typ == "L":
        return b"T" if value else b"F" if value is not None else b" "
    if typ == "N":
        return b" " * ln if value is None else ("%*.*f" % (ln, dec, value)).encode("ascii")
    return str("" if value is None else value).encode("cp850")[:ln].ljust(ln)


def dbf_file(path, fields, records):
    today = datetime.date.today()
    memo = any(f[1] == "M" for f in fields)
    if memo:  # empty .dbt: next free block 1, block size 512
        with open(os.path.splitext(path)[0] + ".dbt", "wb") as f:
            f.write(struct.pack("<I", 1) + bytes(508) + b"\x1a\x1a" + bytes(2))
    out = bytearray(struct.pack("<BBBBIHH20x", 0x83 if memo else 0x03, today.year - 1900, today.month, today.day, len(records),
                                32 + 32 * len(fields) + 1, 1 + sum(f[2] for f in fields)))
    for name, typ, ln, dec in fields:
        # a C field wider than 255 keeps its high byte in the decimals byte, as Clipper writes it
        out += name.encode("ascii").ljust(11, b"\0") + typ.encode("ascii") + bytes(4) + bytes([ln & 0xFF, ln >> 8 if typ == "C" else dec]) + bytes(14)
    out += b"\r"
    for rec in records:
        out += b" " + b"".join(cell(rec[i] if i < len(rec) else None, *f[1:]) for i, f in enumerate(fields))
    out += b"\x1a"
    with open(path, "wb") as f:
        f.write(out)


def main(target):
    for folder in FOLDERS.values():
        os.makedirs(os.path.join(target, folder), exist_ok=True)
    mem_file(os.path.join(target, "netz.mem"), {k: os.path.abspath(os.path.join(target, v)) + "/" for k, v in FOLDERS.items()})
    for name, variables in MEM.items():
        mem_file(os.path.join(target, FOLDERS["N_MEMO"], name), variables)
    ini = dict(INI)
    mde = {k: os.path.join(os.path.abspath(target), v) for k, v in MDE_FOLDERS.items()}
    ini[("N_USER", "HISBackOfficeTool.INI")] = {"Server": mde}
    for path in mde.values():
        os.makedirs(path, exist_ok=True)
    os.makedirs(os.path.join(target, FOLDERS["N_DBF"], "XChange", "Protokolle"), exist_ok=True)
    for (folder, name), sections in ini.items():
        with open(os.path.join(target, FOLDERS[folder], name), "w", encoding="cp1252", newline="\r\n") as f:
            f.write("".join("[%s]\n" % s + "".join("%s=%s\n" % kv for kv in keys.items()) for s, keys in sections.items()))
    for name, (fields, records) in TABLES.items():
        dbf_file(os.path.join(target, FOLDERS["N_DBF"], name + ".DBF"), fields, records)
    for name in LISTS:
        os.makedirs(os.path.join(target, FOLDERS["N_SCHUH"], "LISTEN", name), exist_ok=True)
        open(os.path.join(target, FOLDERS["N_SCHUH"], "LISTEN", name, name + ".lst"), "w").close()
    for name in PRINTERS:
        os.makedirs(os.path.join(target, FOLDERS["N_USER"], "DRUCKER", name), exist_ok=True)


if __name__ == "__main__":
    main(sys.argv[1] if len(sys.argv) > 1 else os.path.dirname(os.path.abspath(__file__)))
