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
    # issue 26: 012 (MiroRoVB): vouchers and their history, the customers, markers, staff and
    # clients they name, the branch groups and evaluation parameters the evaluation manager reads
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
    "KUNDEN": ([("MANDANT", "C", 2, 0), ("NUMMER", "C", 6, 0), ("ANREDE", "C", 15, 0), ("TITEL", "C", 15, 0),
                ("NAME1", "C", 30, 0), ("NAME2", "C", 30, 0), ("ZUSATZ", "C", 30, 0), ("FIRMA", "C", 30, 0),
                ("STRASSE", "C", 30, 0), ("LAND", "C", 3, 0), ("PLZ", "C", 8, 0), ("ORT", "C", 30, 0),
                ("EMAIL", "C", 60, 0)] + [("MERKMAL%d" % i, "N", 3, 0) for i in range(1, 10)]
               + [("ERFDAT", "D", 8, 0), ("ERFZEIT", "C", 6, 0)], []),
    "KMERKER": ([("ID", "C", 4, 0), ("MANDANT", "C", 2, 0), ("NAME", "C", 30, 0), ("ANZ_KUNDEN", "N", 6, 0)], []),
    "KMERKELE": ([("ID", "C", 4, 0), ("NUMMER", "C", 6, 0)], []),
    "PERSONAL": ([("MANDANT", "C", 2, 0), ("NUMMER", "C", 4, 0), ("NACHNAME", "C", 30, 0), ("VORNAME", "C", 30, 0)], []),
    "MANDANT": ([("NUMMER", "C", 2, 0), ("NAME", "C", 30, 0), ("WAEHRUNG", "C", 3, 0), ("SPRACHE", "C", 3, 0),
                 ("AIKUNDKENN", "C", 10, 0)],
                [["01", "Mandant 1", "EUR", "DE", ""]]),
    "FGRUPFIL": ([("NAME", "C", 4, 0), ("FILIALE", "C", 3, 0)], []),
    "WPARAM": ([("LIST_NR", "C", 4, 0), ("PAR_NR", "C", 3, 0), ("PAR_NAME", "C", 30, 0), ("PAR_TYP", "C", 1, 0),
                ("PAR_UTYP", "C", 1, 0), ("PAR_WERT", "C", 40, 0), ("PAR_MIN", "C", 20, 0), ("PAR_MAX", "C", 20, 0),
                ("FEDAS_EAS", "C", 1, 0), ("PAR_LAENGE", "N", 3, 0)], []),
}

# issue 26: the index tags 012 selects on these tables (KDMANR<client>: one per client)
TABLES["DICTIO"][1].extend([[datei, name, expression, filt, False, False, 0, False, False, False] for datei, name, expression, filt in [
    ("GUTSCHN", "GUTSCHN", "NUMMER+KASSE", ""), ("GUTSCHN", "GUTSCHNR", "KASSE+NUMMER", ""),
    ("GUTSCHN", "GUTARTM", "MANDANT+STR(ART,2)+NUMMER", ""), ("GUTSCHN", "GUTSNREX", "NUMMER_EXT", ""),
    ("GUTSCHNH", "GUTSCHNH", "NUMMER+KASSE+DTOS(DATUM)+ZEIT", ""),
    ("KUNDEN", "KUNDEN", "NUMMER", ""), ("KUNDEN", "KUNDNR", "NUMMER", ""), ("KUNDEN", "KUNDMAND", "MANDANT+NUMMER", ""),
    ("KUNDEN", "KDMANR01", "NUMMER", "MANDANT='01'"), ("KMERKER", "KMERKER", "ID", ""), ("KMERKELE", "KMERKELE", "ID+NUMMER", ""),
    ("PERSONAL", "PERSONAL", "NUMMER", ""), ("FGRUPFIL", "FGRUPFIL", "NAME+FILIALE", ""), ("WPARAM", "WPARAM", "LIST_NR+PAR_NR", "")]])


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
