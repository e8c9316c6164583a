#!/usr/bin/env python3
"""Adds to the data set of make_data.py what the update programs 001 SysaZo and 018 QuabeTraUpdate
read, in its plainest form. Run after make_data.py:

    python3 make_update_data.py [target folder]     (default: the folder of this script)

- DBF/DBUPCHEK (SysaZo) gets the fields KUNDEN.EMAIL C 60 and UA_UMS.EKPREIS N 10,2, and
  DBF/DBUPDATE (QuabeTraUpdate) the field ARTIKEL.FARBE N 4 (make_data.py's is N 3: the update
  widens it; a change of type it refuses with a message box) and the UA_UMS.EKPREIS SysaZo checks
  for, when they are empty.
- DBF/KUNDEN, DBF/UA_UMS and DBF/ARTIKEL, the tables these rows name, two records each.
- Small tables for /HISINVAUF_BITS and the /HISGR* switches, holding the fields the program names.
- A table make_data.py writes too keeps its layout and rows there, with the fields and records
  given here added: each table is one file.
- Every table is the file NAME.dbf, the name QuabeTraUpdate replaces when it adds a field (its
  AendereDatei renames NAME.dbf), and the other spellings the programs use (NAME.DBF, dictio.dbf,
  DBUpdate.dbf ...) are symbolic links to it, as the data folder must behave like the
  case-insensitive Windows file system: 001's and 018's own file calls (File.Exists, FileInfo,
  File.Move) name X.DBF and X.dbf; the other programs find a table through the CodeBase stand-in
  whatever its case and need no link. A link follows the replaced file, so after an update every
  spelling shows the one new table. Mono gives a link's own size and time, so SysaZo's size
  estimate, which measures X.DBF, counts the link here.
- The INI names the code spells more than one way in the user folder DBF/USER/ (HISXChangeMaster.ini
  and .INI, Global.ini and GLOBAL.INI beside global.ini, VALDEZA.INI beside ValdeZa.ini) are links to
  one file, which is written through them. A link needs its file, as Mono's File.Exists counts a link
  without one as a file and the code's guards would then read a missing file: a file the data set
  does not write is made empty, which reads as a missing one (every key its default).
- Debug/QuabeTraUpdate/, the log folder: the programs create it as "Debug\\QuabeTraUpdate", which
  MONO_IOMAP does not map for Directory.CreateDirectory.
"""
import os
import re
import struct
import sys

from make_data import dbf_file, TABLES as DATA_TABLES

# table -> (fields, records as {field: value})
TABLES = {
    "KUNDEN": ([("MANDANT", "C", 2, 0), ("NUMMER", "C", 6, 0), ("NAME1", "C", 30, 0), ("ORT", "C", 30, 0)],
               [{"MANDANT": "01", "NUMMER": "000001", "NAME1": "Meier", "ORT": "Kassel"},
                {"MANDANT": "01", "NUMMER": "000002", "NAME1": "Schulze", "ORT": "Fulda"}]),
    "UA_UMS": ([("FILIALE", "C", 3, 0), ("IARTNR", "C", 10, 0), ("MENGE", "N", 6, 0)],
               [{"FILIALE": "001", "IARTNR": "1000", "MENGE": 3}, {"FILIALE": "002", "IARTNR": "1001", "MENGE": 1}]),
    "ARTIKEL": ([("IARTNR", "C", 6, 0), ("BEZEICH", "C", 30, 0)],
                [{"IARTNR": "000001", "BEZEICH": "Halbschuh"}, {"IARTNR": "000002", "BEZEICH": "Stiefel"}]),
    # opened by every update run, which adds NUMMER (= record number) when it lacks it; sizes GRn
    "GROESSEN": ([("GR1", "C", 5, 0)], []),
    # QuabeTraUpdate adds URL and PORT to FILSTAT; the table holds just these
    "FILSTAT": ([("URL", "C", 80, 0), ("PORT", "N", 5, 0)], []),
    # /HISINVAUF_BITS widens the branch fields to 4 and adds the size fields 1-99 after the "1" field
    "FILIALEN": ([("NUMMER", "C", 3, 0)], [{"NUMMER": "001", "KURZ": "Mitte", "NAME1": "Filiale Mitte", "FIRMA": "001"}]),
    "ARTDAT": ([("FILIALE", "C", 3, 0), ("BGR1", "N", 4, 0)], []),
    "FIL_PREI": ([("FILIALE", "C", 3, 0)], []),
    "PPCINV": ([("FILIALE", "C", 3, 0), ("GROESS_BEZ", "C", 5, 0)], []),
    "GROESUEB": ([("GR1", "C", 4, 0)], []),
    "GROEZEIG": ([("GR1", "C", 4, 0)], []),
    # the fields /HISGR4, /HISGR5, /HISGR40, /HISGR19 change ("1" in the column of the switch)
    "DBUPGRXX": ([("DATEINAME", "C", 10, 0), ("FELDNAME", "C", 10, 0), ("HISGR4_5", "C", 1, 0), ("HISGR40_19", "C", 1, 0)], []),
}
# The tables QuabeTraUpdate's NeueDateien creates when their file (spelled as there, e.g. KundExt.dbf)
# is missing, and then opens and rewrites in upper case (KUNDEXT.dbf). They are written here as
# NeueDateien would create them (field lists read from its source), as NAME.dbf with the other
# spelling as a link, so that both names stay one file when the update rewrites the table.
NEUE_DATEIEN = os.path.join(os.path.dirname(os.path.abspath(__file__)), "..", "018_QuabeTraUpdate", "src", "frmMain_Shared.vb")


def created_tables():
    tables, name = {}, None
    with open(NEUE_DATEIEN, encoding="utf-8-sig") as f:
        for line in f:
            m = re.search(r'cDateiname = "([^"]+)"', line)
            if m:
                name = m.group(1)
            m = re.search(r'NeuesFeld\(fields, cDateiname, "([^"]+)", "([A-Z])", (\d+), (\d+)', line)
            if m and name.upper() != "DBUPDATE":
                tables.setdefault(name, []).append((m.group(1).upper(), m.group(2), int(m.group(3)), int(m.group(4))))
    return tables


ROWS = {
    "DBUPCHEK": [{"DATEINAME": "KUNDEN", "FELDNAME": "EMAIL", "FELDTYP": "C", "FELDLAENGE": 60, "INHAUPTDB": True},
                 {"DATEINAME": "UA_UMS", "FELDNAME": "EKPREIS", "FELDTYP": "N", "FELDLAENGE": 10, "FELDDECLEN": 2, "INHAUPTDB": True}],
    "DBUPDATE": [{"DATEINAME": "ARTIKEL", "FELDNAME": "FARBE", "FELDTYP": "N", "FELDLAENGE": 4, "INHAUPTDB": True, "ID": "1"},
                 {"DATEINAME": "UA_UMS", "FELDNAME": "EKPREIS", "FELDTYP": "N", "FELDLAENGE": 10, "FELDDECLEN": 2, "INHAUPTDB": True, "ID": "2"}],
}
# link name -> existing file (both in DBF/); NAME.DBF -> NAME.dbf is added for every table
LINKS = {"dbupdate.dbf": "DBUPDATE.dbf", "DBUpdate.dbf": "DBUPDATE.dbf", "dictio.dbf": "DICTIO.dbf",
         "groessen.dbf": "GROESSEN.dbf", "artdat.dbf": "ARTDAT.dbf", "groesueb.dbf": "GROESUEB.dbf",
         "groezeig.dbf": "GROEZEIG.dbf",
         "firmen.dbf": "FIRMEN.dbf", "laender.dbf": "LAENDER.dbf"}  # as 005's CHISFirmen, CHISLaender name them

# link name -> file (both in DBF/USER/)
INI_LINKS = {"HISXChangeMaster.ini": "HISXChangeMaster.INI", "Global.ini": "global.ini", "GLOBAL.INI": "global.ini",
             "VALDEZA.INI": "ValdeZa.ini"}


def fields_of(data):
    hlen = struct.unpack_from("<H", data, 8)[0]
    fields, i = [], 32
    while data[i] != 0x0D:
        fields.append((data[i:i + 11].rstrip(b"\0").decode("ascii"), chr(data[i + 11]), data[i + 16], data[i + 17]))
        i += 32
    return fields, hlen


def write_table(dbf, name, fields, records):
    """Writes make_data.py's table NAME (layout, rows) with the fields it lacks and the records
    ({field: value}) added, as NAME.dbf; make_data.py's NAME.DBF goes."""
    base_fields, base_records = DATA_TABLES.get(name, ([], []))
    fields = base_fields + [f for f in fields if f[0] not in [b[0] for b in base_fields]]
    rows = [r + [None] * (len(fields) - len(r)) for r in base_records] + [[r.get(f[0]) for f in fields] for r in records]
    for file in (name + ".DBF", name + ".dbf"):
        if os.path.lexists(os.path.join(dbf, file)):
            os.remove(os.path.join(dbf, file))
    dbf_file(os.path.join(dbf, name + ".dbf"), fields, rows)


def main(target):
    dbf = os.path.join(target, "DBF")
    for name, rows in ROWS.items():
        path = os.path.join(dbf, name + ".DBF")
        with open(path, "rb") as f:
            data = f.read()
        if struct.unpack_from("<I", data, 4)[0] == 0:
            fields, _ = fields_of(data)
            dbf_file(path, fields, [[row.get(f[0]) for f in fields] for row in rows])
    for name, (fields, records) in TABLES.items():
        write_table(dbf, name, fields, records)
    for name, fields in created_tables().items():  # one make_data.py writes keeps its layout
        write_table(dbf, name.upper(), [] if name.upper() in DATA_TABLES else fields, [])
        LINKS[name + ".dbf"] = name.upper() + ".dbf"
    for file in os.listdir(dbf) + list(LINKS):  # every table is NAME.dbf, NAME.DBF a link to it (also of each spelling)
        base, ext = os.path.splitext(file)
        if ext == ".DBF" and not os.path.islink(os.path.join(dbf, file)):
            os.rename(os.path.join(dbf, file), os.path.join(dbf, base + ".dbf"))
        if ext in (".DBF", ".dbf"):
            LINKS.setdefault(base + ".DBF", base + ".dbf")
    for link, file in LINKS.items():
        if not os.path.lexists(os.path.join(dbf, link)):
            os.symlink(file, os.path.join(dbf, link))
    user = os.path.join(dbf, "USER")
    for link, file in INI_LINKS.items():
        open(os.path.join(user, file), "a").close()
        if not os.path.lexists(os.path.join(user, link)):
            os.symlink(file, os.path.join(user, link))
    os.makedirs(os.path.join(target, "Debug", "QuabeTraUpdate"), exist_ok=True)


if __name__ == "__main__":
    main(sys.argv[1] if len(sys.argv) > 1 else os.path.dirname(os.path.abspath(__file__)))
