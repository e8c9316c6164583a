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
            { "FILIALEN", "NUMMER:C3,NAME1:C30,STRASSE:C30,PLZ:C8,ORT:C30,LAND:C3,TELEFON:C20,EMAIL:C40,ILN:C13,MANDANT:C3,FIRMA:C3,WAEHRUNG:C3,KURZ:C10,TYP:N1" },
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
        };

        public static readonly Dictionary<string, string[]> Tags = new Dictionary<string, string[]>
        {
            { "FILIALEN", new[] { "FILIALEN=NUMMER" } },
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
