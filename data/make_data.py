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

# issue 21: the fields of a price group (PREISGRP, MANPRGR, DISPPREI)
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
    # issue 21: the article master, prices, stock, storage places, custom property values,
    # fixed assortments, packing units, markers and saved filters (010 M3, M4); sizes per position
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
    "EAN_CODE": ([("IARTNR", "C", 6, 0), ("GROESSE", "N", 2, 0), ("CODE", "C", 13, 0), ("AZ", "C", 4, 0),
                  ("AZDAT", "C", 8, 0), ("AZZEIT", "C", 6, 0)], []),
    "ASINCODE": ([("IARTNR", "C", 6, 0), ("GROESSE", "N", 2, 0), ("CODE", "C", 10, 0), ("AZ", "C", 4, 0)], []),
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
}

# issue 21: index tags the programs select on the article tables
TABLES["DICTIO"][1].extend([[t, n, e, "", False, False, 0, False, False, False] for t, n, e in [
    ("ARTIKEL", "IARTNR", "IARTNR"), ("ARTIKEL", "ARTNR", "ARTIKEL_NR"), ("ARTIKEL", "ARTFAB", "FABTRIM(LIEF_NR)"),
    ("ARTIKEL", "ARTKAT", "FABTRIM(KAT_NR)"), ("EAN_CODE", "EAN_IART", "IARTNR+STRZERO(GROESSE,2)"),
    ("EAN_CODE", "EAN_CODE", "CODE"), ("ASINCODE", "ASINIART", "IARTNR+STRZERO(GROESSE,2)"),
    ("PREISGRP", "PREISGRP", "IARTNR+GRUPPE"), ("MANPRGR", "MANPRGR", "MANDANT+IARTNR+GRUPPE"),
    ("FIL_PREI", "FIL_PREI", "IARTNR+FILIALE+GRUPPE"), ("ARTDAT", "ARTDAT", "IARTNR+FILIALE"),
    ("BKORRPRT", "BKORRPRT", "IARTNR+FILIALE+DTOS(DATUM)"), ("ART_LAGR", "ART_LAGR", "IARTNR"),
    ("ART_TXT2", "ART_TXT2", "IARTNR"), ("ISHOPART", "ISHOPART", "IARTNR+ISHOPNR"),
    ("ISHOPFIL", "ISHOPFIL", "IARTNR+ISHOPNR"), ("DEFPROPS", "DEFPROPS", "ID"), ("CUSTPROP", "CUSTPROP", "ID+KEY"),
    ("CUSTLANG", "CUSTLANG", "ID+KEY+SPRACHE")]])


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
