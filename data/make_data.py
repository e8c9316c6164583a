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
    # issue 28: tables of 019 VelnoVan (shop, marketplace and SPoCC exports, feed importers); AZ is the change stamp
    "ISHOP": ([("ISHOPNR", "C", 3, 0), ("FILIALE", "C", 3, 0), ("KURZ", "C", 10, 0), ("NAME1", "C", 30, 0), ("NAME2", "C", 30, 0), ("OR_FIRMA", "C", 3, 0), ("AZ", "C", 4, 0)], []),
    "ISHOPSPR": ([("ISHOPNR", "C", 3, 0), ("SPRACHE", "C", 2, 0)], []),
    "ISHOPF2S": ([("ISHOPNR", "C", 3, 0), ("FILIALE", "C", 3, 0)], []),
    "ISHOPART": ([("IARTNR", "C", 8, 0), ("ISHOPNR", "C", 3, 0), ("AKTIV", "L", 1, 0), ("GESEXPORT", "L", 1, 0), ("GESEXAKTIV", "L", 1, 0), ("GESEXPOEXP", "L", 1, 0), ("LASTEXPORT", "C", 14, 0), ("LASTEXPAKT", "L", 1, 0), ("LASTEXPBES", "C", 14, 0), ("LASTEXPCHK", "C", 14, 0), ("WARGRP", "C", 4, 0), ("FARBE", "C", 4, 0), ("MATERIAL", "C", 4, 0), ("AZ", "C", 4, 0)], []),
    "ISHOPAKA": ([("IARTNR", "C", 8, 0), ("ISHOPNR", "C", 3, 0), ("KATEGORIE", "C", 6, 0)], []),
    "ISHOPATX": ([("IARTNR", "C", 8, 0), ("ISHOPNR", "C", 3, 0), ("SPRACHE", "C", 2, 0), ("KURZTEXT", "C", 60, 0), ("LANGTEXT", "C", 250, 0), ("AZ", "C", 4, 0)], []),
    "ISHOPFIL": ([("IARTNR", "C", 8, 0), ("ISHOPNR", "C", 3, 0), ("BESTANDFIL", "C", 3, 0)], []),
    "ISHOPCS": ([("IARTNR", "C", 8, 0), ("ISHOPNR", "C", 3, 0), ("CS_IARTNR", "C", 8, 0)], []),
    "ISHOPCS2": ([("IARTNR", "C", 8, 0), ("ISHOPNR", "C", 3, 0), ("CS_IARTNR", "C", 8, 0)], []),
    "ISHOPCS3": ([("IARTNR", "C", 8, 0), ("ISHOPNR", "C", 3, 0), ("CS_IARTNR", "C", 8, 0)], []),
    "ISHOPSPE": ([("ISHOPNR", "C", 3, 0), ("LIEFERANT", "C", 4, 0)], []),
    "ISHOPFTP": ([("IARTNR", "C", 8, 0), ("ISHOPNR", "C", 3, 0), ("LASTEXPORT", "C", 14, 0), ("TICK", "C", 20, 0)], []),
    "ISHOPKAT": ([("NUMMER", "C", 6, 0), ("SPRACHE", "C", 2, 0), ("TEXT", "C", 40, 0), ("OBER_KATNR", "C", 6, 0)], []),
    "ISHOPK2S": ([("ISHOPNR", "C", 3, 0), ("KATEGORIE", "C", 6, 0)], []),
    "ISHOPWRP": ([("NUMMER", "C", 4, 0), ("SPRACHE", "C", 2, 0), ("TEXT", "C", 40, 0)], []),
    "ISHOPFAB": ([("NUMMER", "C", 4, 0), ("SPRACHE", "C", 2, 0), ("TEXT", "C", 40, 0)], []),
    "ISHOPMAT": ([("NUMMER", "C", 4, 0), ("SPRACHE", "C", 2, 0), ("TEXT", "C", 40, 0)], []),
    "ISHOPGRO": ([("ISHOPNR", "C", 3, 0), ("GGNR", "C", 4, 0), ("LIEFNR", "C", 4, 0)], []),
    "ISHOPW2K": ([("NUMMER", "C", 4, 0), ("ISHOPNR", "C", 3, 0), ("KATEGORIE", "C", 6, 0)], []),
    "LIEF2KAT": ([("NUMMER", "C", 4, 0), ("ISHOPNR", "C", 3, 0), ("KATEGORIE", "C", 6, 0)], []),
    "BILDKAT": ([("TEXT", "C", 40, 0)], []),
    "SPRACHEN": ([("CODE", "C", 2, 0), ("TEXT", "C", 30, 0)], []),
    "ARTCUSTC": ([("ARTIKEL_NR", "C", 11, 0), ("ID", "C", 4, 0), ("VALUE", "C", 60, 0)], []),
    "ART_TXT2": ([("IARTNR", "C", 8, 0), ("TEXT", "C", 60, 0), ("AZ", "C", 4, 0)], []),
    "ART_LAGR": ([("IARTNR", "C", 8, 0), ("FILIALE", "C", 3, 0), ("AZ", "C", 4, 0)], []),
    "ASINCODE": ([("IARTNR", "C", 8, 0), ("ASIN", "C", 10, 0), ("AZ", "C", 4, 0)], []),
    "BLOCKBST": ([("IARTNR", "C", 8, 0), ("FILIALE", "C", 3, 0), ("AZ", "C", 4, 0)], []),
    "VERKTEMP": ([("IARTNR", "C", 8, 0), ("FILIALE", "C", 3, 0), ("AZ", "C", 4, 0)], []),
    "WE_TEMP": ([("IARTNR", "C", 8, 0), ("FILIALE", "C", 3, 0), ("AZ", "C", 4, 0)], []),
    "WV_TEMP": ([("IARTNR", "C", 8, 0), ("VONFIL", "C", 3, 0), ("ANFIL", "C", 3, 0), ("AZ", "C", 4, 0)], []),
    "WV_POS": ([("IARTNR", "C", 8, 0), ("AZ", "C", 4, 0)], []),
    "LAUFDET": ([("IARTNR", "C", 8, 0), ("FILIALE", "C", 3, 0), ("AZ", "C", 4, 0)], []),
    "VSP_BEST": ([("IARTNR", "C", 8, 0), ("AZ", "C", 4, 0)], []),
    "FIL_PREI": ([("FILIALE", "C", 3, 0), ("IARTNR", "C", 8, 0), ("GRUPPE", "N", 2, 0), ("VK1", "N", 10, 2), ("PR_AKTIV", "C", 2, 0), ("AZ", "C", 4, 0)], []),
    "MANPRGR": ([("MANDANT", "C", 3, 0), ("IARTNR", "C", 8, 0), ("GRUPPE", "N", 2, 0), ("VK1", "N", 10, 2), ("PR_AKTIV", "C", 2, 0), ("AZ", "C", 4, 0)], []),
    "PREISAKT": ([("AKTION", "C", 2, 0), ("BEZEICH", "C", 30, 0), ("PREIS", "N", 1, 0), ("ALT_PREIS", "N", 1, 0), ("STARTDAT", "D", 8, 0), ("ENDDAT", "D", 8, 0)], []),
    "VERKAUF": ([("ID", "C", 10, 0), ("IARTNR", "C", 8, 0), ("FILIALE", "C", 3, 0), ("KASSE", "C", 3, 0), ("BELEGNR", "N", 8, 0), ("POS", "N", 3, 0), ("GROESSE", "N", 2, 0), ("JAHR", "C", 4, 0), ("MONAT", "C", 2, 0), ("TAG", "C", 2, 0), ("PREIS", "N", 10, 2)], []),
    "RCKNAHME": ([("ID", "C", 10, 0), ("IARTNR", "C", 8, 0), ("FILIALE", "C", 3, 0), ("KASSE", "C", 3, 0), ("BELEGNR", "N", 8, 0), ("POS", "N", 3, 0), ("GROESSE", "N", 2, 0), ("JAHR", "C", 4, 0), ("MONAT", "C", 2, 0), ("TAG", "C", 2, 0), ("PREIS", "N", 10, 2)], []),
    "DEFPROPS": ([("ID", "C", 4, 0), ("NAME", "C", 30, 0)], []),
    "DEFCOLLS": ([("ID", "C", 4, 0), ("NAME", "C", 30, 0)], []),
    "CUSTPROP": ([("ID", "C", 4, 0), ("KEY", "C", 20, 0), ("VALUE", "C", 60, 0)], []),
    "WG2CUST": ([("NUMMER", "C", 4, 0), ("WARGRP", "C", 4, 0), ("ID", "C", 4, 0), ("KEY", "C", 20, 0)], []),
    "SPOCCART": ([("IARTNR", "C", 8, 0), ("LASTEXPPRE", "C", 14, 0)], []),
    "TXSTATUS": ([("ISHOPNR", "C", 3, 0), ("TRADEXID", "C", 10, 0), ("EXPORTID", "C", 20, 0), ("DATEINAME", "C", 60, 0), ("UPDATEDAT", "C", 14, 0), ("ARTIKELDAT", "C", 14, 0), ("ARTIKELANZ", "N", 6, 0), ("ARTIKELEXP", "N", 6, 0), ("PREISEANZ", "N", 6, 0), ("PREISEEXP", "N", 6, 0), ("BESTANDANZ", "N", 6, 0), ("BESTANDEXP", "N", 6, 0)], []),
    "OR_LIEF": ([("FIRMA", "C", 3, 0), ("H_LIEFNR", "C", 20, 0), ("H_LIEFNAME", "C", 40, 0), ("LIEFNR", "C", 4, 0)], []),
    "OR_WGRP": ([("FIRMA", "C", 3, 0), ("H_WGRPNR", "C", 20, 0), ("H_WGRPNAME", "C", 40, 0), ("WGRPNR", "C", 4, 0)], []),
    "OR_FARB": ([("FIRMA", "C", 3, 0), ("H_FARBNR", "C", 20, 0), ("H_FARBNAME", "C", 40, 0), ("FARBNR", "C", 3, 0)], []),
    "OR_SAIS": ([("FIRMA", "C", 3, 0), ("H_SAISNR", "C", 20, 0), ("H_SAISNAME", "C", 40, 0), ("SAISNR", "C", 3, 0)], []),
    "OR_MAT": ([("FIRMA", "C", 3, 0), ("H_MATNR", "C", 20, 0), ("H_MATNAME", "C", 40, 0), ("MATNR", "C", 3, 0)], []),
    "OR_MAPFE": ([("FIRMA", "C", 3, 0), ("H_ARTID", "C", 20, 0), ("DATUM_ZEIT", "C", 14, 0), ("LIEFERANT", "C", 1, 0), ("WG", "C", 1, 0), ("MATERIAL", "C", 1, 0), ("SAISON", "C", 1, 0), ("FARBE", "C", 1, 0)], []),
    "OR_ARTIK": ([("IARTNR", "C", 8, 0), ("FIRMA", "C", 3, 0), ("H_IARTNR", "C", 20, 0), ("H_ARTNRANZ", "C", 20, 0), ("DEAKTIV", "C", 1, 0)], []),
    "OR_ARTPR": ([("IARTNR", "C", 8, 0), ("FIRMA", "C", 3, 0), ("GROESSE", "C", 2, 0), ("VK1", "N", 10, 2), ("IMPORT_DAT", "C", 14, 0)], []),
    "OR_ARSKU": ([("IARTNR", "C", 8, 0), ("FIRMA", "C", 3, 0), ("GROESSE", "N", 2, 0), ("H_ARTNR_GR", "C", 30, 0)], []),
    "OR_ARTGR": ([("IARTNR", "C", 8, 0), ("FIRMA", "C", 3, 0), ("GROESSE", "N", 2, 0), ("H_EAN", "C", 13, 0)], []),
    "OR_CUSTP": ([("FIRMA", "C", 3, 0), ("CST_ARTNR", "C", 4, 0), ("CST_IARTNR", "C", 4, 0)], []),
    "OR_DATUP": ([("FIRMA", "C", 3, 0), ("ISHOPNR", "C", 3, 0), ("LIEFNR", "C", 4, 0), ("PREIS", "C", 1, 0), ("BILDER", "C", 1, 0), ("ISHOPFARBE", "C", 1, 0), ("ISHOPKTEXT", "C", 1, 0), ("ISHOPLTEXT", "C", 1, 0)], []),
    "OR_LIKOR": ([("IARTNR", "C", 8, 0), ("FIRMA", "C", 3, 0), ("DATUM_ZEIT", "C", 14, 0), ("LIEFNR_ALT", "C", 4, 0), ("LIEFNR_NEU", "C", 4, 0), ("GLN_ALT", "C", 13, 0), ("GLN_NEU", "C", 13, 0), ("LIEF_KORR", "C", 1, 0)], []),
    "OR_STAT": ([("FIRMA", "C", 3, 0), ("IMPORT_DAT", "C", 14, 0), ("IMP_UPDATE", "L", 1, 0), ("IMP_ANZGES", "N", 8, 0), ("IMP_ANZNEU", "N", 8, 0), ("IMP_ANZUPD", "N", 8, 0), ("IMP_ANZBES", "N", 8, 0)], []),
}

# issue 28: index tags 019 VelnoVan selects (OR_* mappings by company, feed number and name)
TABLES["DICTIO"][1].extend([[t, n, e, "", False, False, 0, False, False, False] for t, n, e in [
    ("ISHOP", "ISHOP", "ISHOPNR"),
    ("ISHOPSPR", "ISHOPSPR", "ISHOPNR+SPRACHE"),
    ("ISHOPF2S", "ISHOPF2S", "ISHOPNR+FILIALE"),
    ("ISHOPART", "ISHOPART", "IARTNR+ISHOPNR"),
    ("ISHOPART", "ISHOPAR2", "ISHOPNR+IARTNR"),
    ("ISHOPAKA", "ISHOPAKA", "IARTNR+ISHOPNR+KATEGORIE"),
    ("ISHOPATX", "ISHOPATX", "IARTNR+ISHOPNR+SPRACHE"),
    ("ISHOPFIL", "ISHOPFIL", "IARTNR+ISHOPNR+BESTANDFIL"),
    ("ISHOPCS", "ISHOPCS", "IARTNR+ISHOPNR"),
    ("ISHOPCS2", "ISHOPCS2", "IARTNR+ISHOPNR"),
    ("ISHOPCS3", "ISHOPCS3", "IARTNR+ISHOPNR"),
    ("ISHOPSPE", "ISHOPSPE", "ISHOPNR+LIEFERANT"),
    ("ISHOPFTP", "ISHOPFTP", "IARTNR+ISHOPNR"),
    ("ISHOPKAT", "ISHOPKAT", "NUMMER+SPRACHE"),
    ("ISHOPK2S", "ISHOPK2S", "ISHOPNR+KATEGORIE"),
    ("ISHOPWRP", "ISHOPWRP", "NUMMER+SPRACHE"),
    ("ISHOPFAB", "ISHOPFAB", "NUMMER+SPRACHE"),
    ("ISHOPMAT", "ISHOPMAT", "NUMMER+SPRACHE"),
    ("ISHOPGRO", "ISHOPGRO", "ISHOPNR+GGNR+LIEFNR"),
    ("ISHOPW2K", "ISHOPW2K", "NUMMER+ISHOPNR"),
    ("LIEF2KAT", "LIEF2KAT", "NUMMER+ISHOPNR"),
    ("ARTCUSTC", "ARTCUSTC", "ARTIKEL_NR+ID"),
    ("ART_TXT2", "ART_TXT2", "IARTNR"),
    ("ART_LAGR", "ART_LAGR", "IARTNR+FILIALE"),
    ("ASINCODE", "ASINIART", "IARTNR"),
    ("BLOCKBST", "BLOCKBST", "IARTNR+FILIALE"),
    ("VERKTEMP", "VERKTART", "IARTNR+FILIALE"),
    ("WE_TEMP", "WE_TIART", "IARTNR+FILIALE"),
    ("WV_TEMP", "WV_TIART", "IARTNR"),
    ("WV_POS", "WV_POS", "IARTNR"),
    ("LAUFDET", "LAUFDINT", "IARTNR+FILIALE"),
    ("VSP_BEST", "VSP_BAID", "IARTNR"),
    ("FIL_PREI", "FIL_PREI", "IARTNR+FILIALE"),
    ("MANPRGR", "MANPRGR", "MANDANT+IARTNR"),
    ("PREISAKT", "PREISAKT", "AKTION"),
    ("VERKAUF", "VERKIDAT", "IARTNR+JAHR+MONAT+TAG"),
    ("RCKNAHME", "RCKIDAT", "IARTNR+JAHR+MONAT+TAG"),
    ("DEFPROPS", "DEFPROPS", "ID"),
    ("DEFCOLLS", "DEFCOLLS", "ID"),
    ("CUSTPROP", "CUSTPROP", "ID+KEY"),
    ("WG2CUST", "WG2CUST", "NUMMER+WARGRP"),
    ("SPOCCART", "SPOCCART", "IARTNR"),
    ("OR_LIEF", "OR_LIEF", "FIRMA+H_LIEFNR+H_LIEFNAME"),
    ("OR_WGRP", "OR_WGRP", "FIRMA+H_WGRPNR+H_WGRPNAME"),
    ("OR_FARB", "OR_FARB", "FIRMA+H_FARBNR+H_FARBNAME"),
    ("OR_SAIS", "OR_SAIS", "FIRMA+H_SAISNR+H_SAISNAME"),
    ("OR_MAT", "OR_MAT", "FIRMA+H_MATNR+H_MATNAME"),
    ("OR_MAPFE", "OR_MAPFE", "FIRMA+H_ARTID"),
    ("OR_ARTIK", "OR_ARTIK", "IARTNR+FIRMA"),
    ("OR_ARTIK", "OR_ARTNR", "FIRMA+H_IARTNR"),
    ("OR_ARTPR", "OR_ARTPR", "IARTNR+FIRMA+GROESSE"),
    ("OR_ARSKU", "OR_ARSKU", "IARTNR+FIRMA+STR(GROESSE,2)"),
    ("OR_ARSKU", "OR_ARSK3", "FIRMA+H_ARTNR_GR"),
    ("OR_ARTGR", "OR_ARTGR", "IARTNR+FIRMA+STR(GROESSE,2)"),
    ("OR_ARTGR", "OR_ARTG3", "FIRMA+H_EAN"),
    ("OR_CUSTP", "OR_CUSTP", "FIRMA"),
    ("OR_DATUP", "OR_DATUP", "FIRMA+ISHOPNR"),
    ("OR_LIKOR", "OR_LIKOR", "IARTNR+FIRMA"),
    ("OR_STAT", "OR_STAT", "FIRMA+IMPORT_DAT")
]])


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
