using System;
using System.Collections.Generic;
using System.Linq;
using TaldeVik;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.VelnoVan
{
    /// <summary>
    /// The tables 019's jobs open, in the layout the code reads (fields "NAME:C10", "N6.2", "L1",
    /// "D8"), and the index tags they select (written to DICTIO, built on first open).
    /// </summary>
    internal static class VelnoVanTabellen
    {
        private const string AZ = ",AZ:C4";

        public static readonly Dictionary<string, string> Felder = new Dictionary<string, string>
        {
            { "DICTIO", "DATEI:C10,NAME:C10,EXPRESSION:C100,FILTER:C100,UNIQUE:L1,DESCENDING:L1" },
            { "FILIALEN", "NUMMER:C3,KURZ:C10,NAME1:C30,STRASSE:C30,LAND:C3,PLZ:C8,ORT:C30,TELEFON:C20,EMAIL:C60,TYP:N1,ILN:C13,FIRMA:C3,WAEHRUNG:C3,OR_HDLFIL:C10,WORTMANN:L1" },
            { "FIRMEN", "NUMMER:C3,NAME1:C30,STRASSE:C30,LAND:C3,PLZ:C8,ORT:C30,TELEFON:C20,MANDANT:C2,ILN:C13" },
            { "MANDANT", "NUMMER:C2,NAME:C30,WAEHRUNG:C3,HAUPTMANDA:C1" },
            { "PERSONAL", "NUMMER:C4,MANDANT:C2,ANREDE:C10,NACHNAME:C30,VORNAME:C30,EINTRITT:D8,AUSTRITT:D8" },
            { "LIEFERER", "NUMMER:N5,NAME1:C30,NAME2:C30,NAME3:C30,STRASSE:C30,LAND:C3,PLZ:C8,ORT:C30,ILN:C13,ECC_LIEFID:C20,WORTMANN:L1" },
            { "WARGRP", "NUMMER:C4,TEXT:C30,ARTIART:N3,EAS_WGRP:C30" },
            { "GROESSEN", "GG:N4,TXT:C30,GR1:C5,GR2:C5,GR3:C5,GR4:C5,GR5:C5,GR6:C5" },
            { "ISHOP", "ISHOPNR:C3,FILIALE:C3,KURZ:C10,NAME1:C30,NAME2:C30,OR_FIRMA:C3,SCHUHEDE:L1,TRADEXID:C10" + AZ },
            { "ISHOPSPR", "ISHOPNR:C3,SPRACHE:C2" },
            { "ISHOPF2S", "ISHOPNR:C3,FILIALE:C3" },
            { "ISHOPART", "IARTNR:C8,ISHOPNR:C3,AKTIV:L1,GESEXPORT:L1,GESEXAKTIV:L1,GESEXPOEXP:L1,LASTEXPORT:C14,LASTEXPAKT:L1,LASTEXPBES:C14,LASTEXPCHK:C14,WARGRP:C4,FARBE:C4,MATERIAL:C4" + AZ },
            { "ISHOPAKA", "IARTNR:C8,ISHOPNR:C3,KATEGORIE:C6" },
            { "ISHOPATX", "IARTNR:C8,ISHOPNR:C3,SPRACHE:C2,KURZTEXT:C60,LANGTEXT:C250" + AZ },
            { "ISHOPFIL", "IARTNR:C8,ISHOPNR:C3,BESTANDFIL:C3" },
            { "ISHOPCS", "IARTNR:C8,ISHOPNR:C3,CS_IARTNR:C8" },
            { "ISHOPCS2", "IARTNR:C8,ISHOPNR:C3,CS_IARTNR:C8" },
            { "ISHOPCS3", "IARTNR:C8,ISHOPNR:C3,CS_IARTNR:C8" },
            { "ISHOPSPE", "ISHOPNR:C3,LIEFERANT:C4" },
            { "ISHOPFTP", "IARTNR:C8,ISHOPNR:C3,LASTEXPORT:C14,TICK:C20" },
            { "ISHOPKAT", "NUMMER:C6,SPRACHE:C2,TEXT:C40,OBER_KATNR:C6" },
            { "ISHOPK2S", "ISHOPNR:C3,KATEGORIE:C6" },
            { "ISHOPWRP", "NUMMER:C4,SPRACHE:C2,TEXT:C40" },
            { "ISHOPFAB", "NUMMER:C4,SPRACHE:C2,TEXT:C40" },
            { "ISHOPMAT", "NUMMER:C4,SPRACHE:C2,TEXT:C40" },
            { "ISHOPGRO", "ISHOPNR:C3,GGNR:C4,LIEFNR:C4" },
            { "ISHOPW2K", "NUMMER:C4,ISHOPNR:C3,KATEGORIE:C6" },
            { "ARTIKEL", "IARTNR:C8,ARTIKEL_NR:C11,LIEFERANT:C4,LIEF_NR:C20,BEZEICH:C30,WARGRP:C4,SAISON:N3,FARBE:N3,MATERIAL:N3,GR_VON:N2,GR_BIS:N2,GROESSEN:N3" + AZ },
            { "PREISGRP", "IARTNR:C8,GRUPPE:N2,GR_VON:N2,GR_BIS:N2,VK1:N10.2,VK2:N10.2,VK3:N10.2,EK_PREIS:N10.2,MWST:N1,PR_AKTIV:C2" + AZ },
            { "ARTDAT", "IARTNR:C8,FILIALE:C3" + AZ },
            { "EAN_CODE", "CODE:C13,IARTNR:C8,GROESSE:C2" + AZ },
            { "FIL_PREI", "FILIALE:C3,IARTNR:C8,GRUPPE:N2,VK1:N10.2,PR_AKTIV:C2" + AZ },
            { "MANPRGR", "MANDANT:C3,IARTNR:C8,GRUPPE:N2,VK1:N10.2,PR_AKTIV:C2" + AZ },
            { "ART_TXT2", "IARTNR:C8,TEXT:C60" + AZ },
            { "ASINCODE", "IARTNR:C8,ASIN:C10" + AZ },
            { "VERKTEMP", "IARTNR:C8,FILIALE:C3" + AZ },
            { "WE_TEMP", "IARTNR:C8,FILIALE:C3" + AZ },
            { "WV_TEMP", "IARTNR:C8,VONFIL:C3,ANFIL:C3" + AZ },
            { "WV_POS", "IARTNR:C8" + AZ },
            { "LAUFDET", "IARTNR:C8,FILIALE:C3" + AZ },
            { "VSP_BEST", "IARTNR:C8" + AZ },
            { "PREISAKT", "AKTION:C2,BEZEICH:C30,PREIS:N1,ALT_PREIS:N1,STARTDAT:D8,ENDDAT:D8" },
            { "OR_LIEF", "FIRMA:C3,H_LIEFNR:C20,H_LIEFNAME:C40,LIEFNR:C4" },
            { "OR_WGRP", "FIRMA:C3,H_WGRPNR:C20,H_WGRPNAME:C40,WGRPNR:C4" },
            { "OR_FARB", "FIRMA:C3,H_FARBNR:C20,H_FARBNAME:C40,FARBNR:C3" },
            { "OR_SAIS", "FIRMA:C3,H_SAISNR:C20,H_SAISNAME:C40,SAISNR:C3" },
            { "OR_MAT", "FIRMA:C3,H_MATNR:C20,H_MATNAME:C40,MATNR:C3" },
            { "OR_MAPFE", "FIRMA:C3,H_ARTID:C20,DATUM_ZEIT:C14,LIEFERANT:C1,WG:C1,MATERIAL:C1,SAISON:C1,FARBE:C1" },
            { "OR_ARTIK", "IARTNR:C8,FIRMA:C3,H_IARTNR:C20,H_ARTNRANZ:C20,DEAKTIV:C1" },
            { "OR_ARTPR", "IARTNR:C8,FIRMA:C3,GROESSE:C2,VK1:N10.2,IMPORT_DAT:C14" },
            { "OR_ARSKU", "IARTNR:C8,FIRMA:C3,GROESSE:N2,H_ARTNR_GR:C30" },
            { "OR_ARTGR", "IARTNR:C8,FIRMA:C3,GROESSE:N2,H_EAN:C13" },
            { "OR_CUSTP", "FIRMA:C3,CST_ARTNR:C4,CST_IARTNR:C4" },
            { "OR_DATUP", "FIRMA:C3,ISHOPNR:C3,LIEFNR:C4,PREIS:C1,BILDER:C1,ISHOPFARBE:C1,ISHOPKTEXT:C1,ISHOPLTEXT:C1" },
            { "OR_LIKOR", "IARTNR:C8,FIRMA:C3,DATUM_ZEIT:C14,LIEFNR_ALT:C4,LIEFNR_NEU:C4,GLN_ALT:C13,GLN_NEU:C13,LIEF_KORR:C1" },
            { "OR_STAT", "FIRMA:C3,IMPORT_DAT:C14,IMP_UPDATE:L1,IMP_ANZGES:N8,IMP_ANZNEU:N8,IMP_ANZUPD:N8,IMP_ANZBES:N8" },
            { "DEFPROPS", "ID:C4,NAME:C30" },
            { "DEFCOLLS", "ID:C4,NAME:C30" },
            { "CUSTPROP", "ID:C4,KEY:C20,VALUE:C60" },
            { "WG2CUST", "NUMMER:C4,WARGRP:C4,ID:C4,KEY:C20" },
            { "SPOCCART", "IARTNR:C8,LASTEXPPRE:C14" },
            { "TXSTATUS", "ISHOPNR:C3,TRADEXID:C10,EXPORTID:C20,DATEINAME:C60,UPDATEDAT:C14,ARTIKELDAT:C14,ARTIKELANZ:N6,ARTIKELEXP:N6,PREISEANZ:N6,PREISEEXP:N6,BESTANDANZ:N6,BESTANDEXP:N6" },
            { "VERKAUF", "ID:C10,IARTNR:C8,FILIALE:C3,KASSE:C3,BELEGNR:N8,POS:N3,GROESSE:N2,JAHR:C4,MONAT:C2,TAG:C2,PREIS:N10.2" },
            { "RCKNAHME", "ID:C10,IARTNR:C8,FILIALE:C3,KASSE:C3,BELEGNR:N8,POS:N3,GROESSE:N2,JAHR:C4,MONAT:C2,TAG:C2,PREIS:N10.2" },
            { "BLOCKBST", "IARTNR:C8,FILIALE:C3,AZ:C4" },
            { "ART_LAGR", "IARTNR:C8,FILIALE:C3,AZ:C4" },
            { "LIEF2KAT", "NUMMER:C4,ISHOPNR:C3,KATEGORIE:C6" },
            { "BILDKAT", "TEXT:C40" },
            { "SPRACHEN", "CODE:C2,TEXT:C30" },
            { "ARTCUSTC", "ARTIKEL_NR:C11,ID:C4,VALUE:C60" },
        };

        public static readonly Dictionary<string, string[]> Tags = new Dictionary<string, string[]>
        {
            { "FILIALEN", new[] { "FILIALEN=NUMMER" } },
            { "PERSONAL", new[] { "PERSONAL=NUMMER" } },
            { "ISHOP", new[] { "ISHOP=ISHOPNR" } },
            { "ISHOPSPR", new[] { "ISHOPSPR=ISHOPNR+SPRACHE" } },
            { "ISHOPF2S", new[] { "ISHOPF2S=ISHOPNR+FILIALE" } },
            { "ISHOPART", new[] { "ISHOPART=IARTNR+ISHOPNR", "ISHOPAR2=ISHOPNR+IARTNR" } },
            { "ISHOPAKA", new[] { "ISHOPAKA=IARTNR+ISHOPNR+KATEGORIE" } },
            { "ISHOPATX", new[] { "ISHOPATX=IARTNR+ISHOPNR+SPRACHE" } },
            { "ISHOPFIL", new[] { "ISHOPFIL=IARTNR+ISHOPNR+BESTANDFIL" } },
            { "ISHOPCS", new[] { "ISHOPCS=IARTNR+ISHOPNR" } },
            { "ISHOPCS2", new[] { "ISHOPCS2=IARTNR+ISHOPNR" } },
            { "ISHOPCS3", new[] { "ISHOPCS3=IARTNR+ISHOPNR" } },
            { "ISHOPSPE", new[] { "ISHOPSPE=ISHOPNR+LIEFERANT" } },
            { "ISHOPFTP", new[] { "ISHOPFTP=ISHOPNR+IARTNR" } },
            { "ISHOPKAT", new[] { "ISHOPKAT=NUMMER+SPRACHE" } },
            { "ISHOPK2S", new[] { "ISHOPK2S=ISHOPNR+KATEGORIE" } },
            { "ISHOPWRP", new[] { "ISHOPWRP=NUMMER+SPRACHE" } },
            { "ISHOPFAB", new[] { "ISHOPFAB=NUMMER+SPRACHE" } },
            { "ISHOPMAT", new[] { "ISHOPMAT=NUMMER+SPRACHE" } },
            { "ISHOPGRO", new[] { "ISHOPGRO=ISHOPNR+GGNR+LIEFNR" } },
            { "ISHOPW2K", new[] { "ISHOPW2K=NUMMER+ISHOPNR" } },
            { "ARTIKEL", new[] { "IARTNR=IARTNR", "ARTNR=ARTIKEL_NR", "ARTIKEL=IARTNR" } },
            { "PREISGRP", new[] { "PREISGRP=IARTNR+STR(GRUPPE,2)" } },
            { "ARTDAT", new[] { "ARTDAT=IARTNR+FILIALE" } },
            { "EAN_CODE", new[] { "EAN_CODE=CODE", "EAN_IART=IARTNR+GROESSE" } },
            { "FIL_PREI", new[] { "FIL_PREI=IARTNR+FILIALE" } },
            { "MANPRGR", new[] { "MANPRGR=MANDANT+IARTNR" } },
            { "ART_TXT2", new[] { "ART_TXT2=IARTNR" } },
            { "ASINCODE", new[] { "ASINIART=IARTNR" } },
            { "VERKTEMP", new[] { "VERKTART=IARTNR" } },
            { "WE_TEMP", new[] { "WE_TIART=IARTNR" } },
            { "WV_TEMP", new[] { "WV_TIART=IARTNR" } },
            { "WV_POS", new[] { "WV_POS=IARTNR" } },
            { "LAUFDET", new[] { "LAUFDINT=IARTNR" } },
            { "VSP_BEST", new[] { "VSP_BAID=IARTNR" } },
            { "OR_LIEF", new[] { "OR_LIEF=FIRMA+H_LIEFNR+H_LIEFNAME" } },
            { "OR_WGRP", new[] { "OR_WGRP=FIRMA+H_WGRPNR+H_WGRPNAME" } },
            { "OR_FARB", new[] { "OR_FARB=FIRMA+H_FARBNR+H_FARBNAME" } },
            { "OR_SAIS", new[] { "OR_SAIS=FIRMA+H_SAISNR+H_SAISNAME" } },
            { "OR_MAT", new[] { "OR_MAT=FIRMA+H_MATNR+H_MATNAME" } },
            { "OR_MAPFE", new[] { "OR_MAPFE=FIRMA+H_ARTID" } },
            { "OR_ARTIK", new[] { "OR_ARTIK=IARTNR+FIRMA", "OR_ARTNR=FIRMA+H_IARTNR" } },
            { "OR_ARTPR", new[] { "OR_ARTPR=IARTNR+FIRMA+GROESSE" } },
            { "OR_ARSKU", new[] { "OR_ARSKU=IARTNR+FIRMA+STR(GROESSE,2)", "OR_ARSK3=FIRMA+H_ARTNR_GR" } },
            { "OR_ARTGR", new[] { "OR_ARTGR=IARTNR+FIRMA+STR(GROESSE,2)", "OR_ARTG3=FIRMA+H_EAN" } },
            { "OR_CUSTP", new[] { "OR_CUSTP=FIRMA" } },
            { "OR_DATUP", new[] { "OR_DATUP=FIRMA+ISHOPNR" } },
            { "OR_LIKOR", new[] { "OR_LIKOR=IARTNR+FIRMA" } },
            { "OR_STAT", new[] { "OR_STAT=FIRMA+IMPORT_DAT" } },
            { "DEFPROPS", new[] { "DEFPROPS=ID" } },
            { "DEFCOLLS", new[] { "DEFCOLLS=ID" } },
            { "CUSTPROP", new[] { "CUSTPROP=ID+KEY" } },
            { "WG2CUST", new[] { "WG2CUST=NUMMER+WARGRP" } },
            { "SPOCCART", new[] { "SPOCCART=IARTNR" } },
            { "VERKAUF", new[] { "VERKIDAT=IARTNR+JAHR+MONAT+TAG" } },
            { "RCKNAHME", new[] { "RCKIDAT=IARTNR+JAHR+MONAT+TAG" } },
            { "BLOCKBST", new[] { "BLOCKBST=IARTNR+FILIALE" } },
            { "ART_LAGR", new[] { "ART_LAGR=IARTNR+FILIALE" } },
            { "LIEF2KAT", new[] { "LIEF2KAT=NUMMER+ISHOPNR" } },
            { "ARTCUSTC", new[] { "ARTCUSTC=ARTIKEL_NR+ID" } },
        };

        private static FIELD4INFONet[] Feldliste(string strFelder)
        {
            return strFelder.Split(',').Select(f =>
            {
                string[] nt = f.Split(':');
                char t = nt[1][0];
                string[] ld = nt[1].Substring(1).Split('.');
                return F(nt[0], t, int.Parse(ld[0]), ld.Length > 1 ? int.Parse(ld[1]) : 0);
            }).ToArray();
        }

        /// <summary>
        /// Creates the named tables (empty) in strDbf and DICTIO with their tags.
        /// </summary>
        public static void Lege(string strDbf, IEnumerable<string> tabellen)
        {
            List<Action<DBDatei>> tags = new List<Action<DBDatei>>();
            foreach (string t in tabellen)
            {
                Tabelle(strDbf + t, Feldliste(Felder[t]));
                string[] vt;
                if (Tags.TryGetValue(t, out vt))
                    foreach (string tag in vt)
                    {
                        string[] ne = tag.Split(new[] { '=' }, 2);
                        tags.Add(d => { d.Put("DATEI", t); d.Put("NAME", ne[0]); d.Put("EXPRESSION", ne[1]); });
                    }
            }
            Tabelle(strDbf + "DICTIO", Feldliste(Felder["DICTIO"]), tags.ToArray());
        }

        /// <summary>
        /// Appends a record to a table of the data folder: field and value pairs.
        /// </summary>
        public static void Satz(string strTabelle, params object[] werte)
        {
            using (DBDatei t = new DBDatei())
            {
                if (t.OpenDatei(strTabelle) != 0)
                    throw new InvalidOperationException(strTabelle);
                t.NeuAppend();
                for (int i = 0; i < werte.Length; i += 2)
                {
                    object w = werte[i + 1];
                    if (w is bool) t.Put((string)werte[i], (bool)w);
                    else if (w is int) t.Put((string)werte[i], (int)w);
                    else if (w is double) t.Put((string)werte[i], (double)w);
                    else if (w is DateTime) t.PutDatum((string)werte[i], (DateTime)w);
                    else t.Put((string)werte[i], (string)w);
                }
                t.flush();
                t.close();
            }
        }
    }
}
