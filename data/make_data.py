#!/usr/bin/env python3
"""Writes the plainest HIS data set: netz.mem, the .MEM files, DICTIO.DBF, the text table HISTEXT
and the empty tables the update programs (001 SysaZo, 018 QuabeTraUpdate) open.

    python3 make_data.py [target folder]     (default: the folder of this script)

Layout (paths in netz.mem are relative: start the programs from the target folder):
    netz.mem            N_DBF=DBF/  N_USER=DBF/USER/  N_MEMO=DBF/MEMO/  N_SCHUH=DBF/SCHUH/
                        N_BILDER=DBF/BILDER/  N_ARBPLATZ=DBF/ARBPLATZ/
    DBF/*.DBF           dBase III tables (indexes .ntx are built on first open from DICTIO)
    DBF/MEMO/*.MEM      Clipper memory files
"""
import datetime
import os
import struct
import sys

FOLDERS = {"N_DBF": "DBF/", "N_USER": "DBF/USER/", "N_MEMO": "DBF/MEMO/", "N_SCHUH": "DBF/SCHUH/",
           "N_BILDER": "DBF/BILDER/", "N_ARBPLATZ": "DBF/ARBPLATZ/"}

# .MEM variables: name -> value (str: C, bool: L, int/float: N)
MEM = {
    "SYSTEM.MEM": {"P_WAEHR": "EUR", "P_EORCHETR": False, "P_FURNART": 0, "P_ISWARGRP": 4},
    "KALK.MEM": {"K_SVER": 19.0},
    "ARTIKNR.MEM": {"A_GESLEN": 11, "A_LEN1": 4, "A_MASKE": "9999-99-99999"},
    "INVENTUR.MEM": {"WINV_ERST": False},
}

UPDATE_FIELDS = [("DATEINAME", "C", 10, 0), ("FELDNAME", "C", 10, 0), ("FELDTYP", "C", 1, 0),
                 ("FELDLAENGE", "N", 4, 0), ("FELDDECLEN", "N", 2, 0), ("INHAUPTDB", "L", 1, 0),
                 ("INKOMPLDB", "L", 1, 0), ("INAENDDB", "L", 1, 0), ("INFO", "C", 60, 0),
                 ("VERKUERZEN", "L", 1, 0), ("FKT_NEU", "C", 60, 0), ("FKT_AEND", "C", 60, 0),
                 ("ID", "C", 10, 0)]
ATTRI_FIELDS = [("KENNUNG", "N", 6, 0), ("TEXT", "C", 60, 0), ("KURZ", "C", 10, 0)]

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
                ["HISTEXT", "HISTEXT", "STR(PROGNR,6)+STR(DLGNR,4)+STR(TXTNR,6)", "", False, False, 0, False, False, False]]),
    "HISTEXT": ([("PROGNR", "N", 6, 0), ("DLGNR", "N", 4, 0), ("TXTNR", "N", 6, 0), ("TEXT", "C", 254, 0)], []),
    "DBUPDATE": (UPDATE_FIELDS, []),
    "DBUPCHEK": (UPDATE_FIELDS, []),
    "DBUPFLEN": ([("ID", "C", 10, 0), ("DATEINAME", "C", 10, 0), ("FELDNAME", "C", 10, 0),
                  ("REF_DATEI", "C", 10, 0), ("REF_FELD", "C", 10, 0), ("MOD_LAENGE", "N", 4, 0),
                  ("DEZ_AEND", "L", 1, 0), ("REF_DEZIMP", "N", 2, 0), ("DEZ_IMPLIZ", "N", 2, 0),
                  ("FKT_AEND", "C", 60, 0)], []),
    "ARTATTRI": (ATTRI_FIELDS, []),
    "KUNATTRI": (ATTRI_FIELDS, []),
    "ARTATNEU": (ATTRI_FIELDS, []),
    "KUNATNEU": (ATTRI_FIELDS, []),
    # issue 23: mail order (orders, invoices, delivery notes, credit notes, texts, marketplace ids,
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
    "VSP_BEST": ([("BESTNR", "C", 10, 0), ("POS", "C", 3, 0), ("IARTNR", "C", 8, 0), ("ARTIKEL_NR", "C", 20, 0),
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
    "VSP_RECH": ([("RECHNR", "C", 10, 0), ("RECHDAT", "D", 8, 0), ("POS", "C", 3, 0), ("IARTNR", "C", 8, 0),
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
    "VSP_LIEF": ([("LIEFNR", "C", 10, 0), ("LIEFDAT", "D", 8, 0), ("POS", "C", 3, 0), ("IARTNR", "C", 8, 0),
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
    "VSP_BVKA": ([("BESTNR", "C", 10, 0), ("POS", "C", 3, 0), ("VERKID", "C", 12, 0), ("RCKID", "C", 12, 0)], []),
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
    "LAENDER": ([("LKZ", "C", 3, 0), ("ISO3166_A2", "C", 2, 0), ("ISO3166_A3", "C", 3, 0), ("LAND", "C", 40, 0),
                 ("IST_EU", "L", 1, 0)], []),
    "VSP_KONF": ([("ISHOPNR", "N", 3, 0), ("TRIGGER", "N", 2, 0), ("AKTION", "N", 1, 0)], []),
    "ISHOP": ([("ISHOPNR", "N", 3, 0), ("NAME1", "C", 40, 0), ("NAME2", "C", 40, 0), ("KURZ", "C", 10, 0),
               ("FILIALE", "C", 3, 0), ("LAGERFIL", "C", 3, 0), ("RETOURFIL", "C", 3, 0), ("OR_FIRMA", "C", 3, 0),
               ("ANZ_POS", "N", 3, 0), ("FROMEMAIL", "C", 60, 0), ("BCCEMAIL", "C", 60, 0), ("MAILSERVER", "C", 60, 0),
               ("MAILUSER", "C", 40, 0), ("MAILPW", "C", 40, 0), ("MAILPORT", "N", 5, 0), ("MAILSSL", "L", 1, 0),
               ("VS_PLATTF", "C", 20, 0), ("VS_LASTRNR", "C", 10, 0), ("VS_IMPART", "N", 1, 0), ("VS_DTVKST", "C", 10, 0),
               ("VS_DTVKTO", "C", 10, 0), ("TRADEXID", "C", 20, 0), ("VS_FREMDPA", "N", 1, 0)], []),
}

# issue 23: the index tags of the mail-order tables.
TABLES["DICTIO"][1].extend([[t, n, e, "", False, False, 0, False, False, False] for t, n, e in (
    ("VSK_BEST", "VSK_BN", "BESTNR"), ("VSK_BEST", "VSK_BEST", "BESTNR"), ("VSK_BEST", "VSK_BREF", "REFSHOP"),
    ("VSK_BEST", "VSK_BDDA", "DTOS(BESTDAT)+BESTNR"), ("VSP_BEST", "VSP_BNP", "BESTNR+POS"),
    ("VSP_BEST", "VSP_BEST", "BESTNR+POS"), ("VSP_BEST", "VSP_BAID", "IARTNR+BESTNR+POS"),
    ("VST_BEST", "VST_BEST", "BESTNR+TYP"), ("VST_BEPO", "VST_BEPO", "BESTNR+POS+TYP"),
    ("VSK_RECH", "VSK_RN", "RECHNR"), ("VSK_RECH", "VSK_RDDA", "DTOS(RECHDAT)+RECHNR"),
    ("VSK_RECH", "VSK_RRST", "STR(RUESTATUS,2)+RECHNR"), ("VSP_RECH", "VSP_RNP", "RECHNR+POS"),
    ("VST_RECH", "VST_RECH", "RECHNR+TYP"), ("VST_REPO", "VST_REPO", "RECHNR+POS+TYP"),
    ("VSK_LIEF", "VSK_LN", "LIEFNR"), ("VSP_LIEF", "VSP_LNP", "LIEFNR+POS"), ("VST_LIEF", "VST_LIEF", "LIEFNR+TYP"),
    ("VST_LIPO", "VST_LIPO", "LIEFNR+POS+TYP"), ("VSK_GUTS", "VSK_GNP", "BESTNR+GUTSNR"),
    ("VSK_GUTS", "VSK_GDDA", "DTOS(GUTSDAT)+BESTNR+GUTSNR"), ("VSP_GUTS", "VSP_GNP", "BESTNR+GUTSNR+POS"),
    ("VSAMAZON", "VSAMAZON", "BESTNR+BESTPOS"), ("VSAMAZON", "VSAMZFID", "FREMDIDTYP+FREMDID"),
    ("VSKUNDEN", "VSKUNBNR", "BESTNR"), ("VSP_BVKA", "VSP_BVKA", "BESTNR+POS"), ("VSP_BVKA", "VSP_BVID", "VERKID"),
    ("VSP_BVKA", "VSP_BRID", "RCKID"), ("VSP_BRAB", "VSP_BRAB", "BESTNR+STR(LFDNR,3)"),
    ("VSP_BDZV", "VSP_BDZV", "BESTNR+POS"), ("VS_IDENT", "VS_IDREF", "REF_TYP+REFERENZNR"),
    ("VS_IDENT", "VS_IDIDN", "IDENTCODE"), ("VS_F2S", "VS_F2S", "ISHOPNR+POS"), ("ISHOP", "ISHOP", "STR(ISHOPNR,3)"),
    ("VS_ARTEN", "VS_ARTEN", "ID"), ("VS_ARTSH", "VS_ARTSH", "ID_VS_ART"), ("VS_MAIL", "VS_MLPOS", "STR(MENUPOS,4)"),
    ("VS_MAIL", "VS_MAIL", "STR(ID,4)"), ("VS_MAILC", "VS_MAILC", "MENUPOS"),
    ("VSP_TRBY", "VSP_TRBY", "RECHNR+POS"), ("LAENDER", "LAEN_A2", "ISO3166_A2"))])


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
        out += name.encode("ascii").ljust(11, b"\0") + typ.encode("ascii") + bytes(4) + bytes([ln, dec]) + bytes(14)
    out += b"\r"
    for rec in records:
        out += b" " + b"".join(cell(v, *f[1:]) for v, f in zip(rec, fields))
    out += b"\x1a"
    with open(path, "wb") as f:
        f.write(out)


def main(target):
    for folder in FOLDERS.values():
        os.makedirs(os.path.join(target, folder), exist_ok=True)
    mem_file(os.path.join(target, "netz.mem"), FOLDERS)
    for name, variables in MEM.items():
        mem_file(os.path.join(target, FOLDERS["N_MEMO"], name), variables)
    for name, (fields, records) in TABLES.items():
        dbf_file(os.path.join(target, FOLDERS["N_DBF"], name + ".DBF"), fields, records)


if __name__ == "__main__":
    main(sys.argv[1] if len(sys.argv) > 1 else os.path.dirname(os.path.abspath(__file__)))
