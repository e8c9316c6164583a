/*
 * Reads an XML shop export and turns each model colour into an AI_dorraTorArtikel with per-branch
 * stock, per-size sale prices and price groups, gathered into one AI_dorraTorDataExport. Brand
 * numbers are resolved to a supplier number and GLN through the OR_LIEF table. FEDAS codes are
 * resolved to product groups, and each group to custom property IDs through WG2CUST. Models or
 * colours that fail a lookup, miss a mandatory property or carry invalid sizes, EANs or prices are
 * logged and skipped. Lookup results are cached in sorted-list fields that are rebuilt on each
 * conversion, and setTestModus must run before the conversion to affect it. A static diagnostic
 * method reads the same XML format and writes CSV summaries of its master data into a timestamped
 * folder.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using System.IO;
using System.Linq;
using TaldeVik;
using System.Text;

using MiroRo;
using MiroRo.Basisdaten;
using System.Windows.Forms;

namespace HisRenbelorImport
{
    public class AI_RenbelorImport : AI_Modell
    {
        /// <summary>
        /// Brand number to HIS supplier number. An empty value means no valid supplier was found,
        /// and every model of that brand is then skipped.
        /// </summary>
        SortedList<string, string> m_slistHBrandNo2LiefNr;
        /// <summary>
        /// Brand number to the supplier's GLN. It is filled in step with the supplier-number cache,
        /// and an empty value also causes the model to be skipped.
        /// </summary>
        SortedList<string, string> m_slistHBrandNo2LiefGLN;
        /// <summary>
        /// Gets an entry per brand in step with the two lists above.
        /// </summary>
        SortedList<string, string> m_slistHBrandNo2BrandCustProp;

        /// <summary>
        /// FEDAS code to product group number, or "" when no group was found. Failed lookups are
        /// cached too, so each code is resolved once per run.
        /// </summary>
        SortedList<string, string> m_slistWG = new SortedList<string, string>();
        /// <summary>
        /// Pad width for WG2CUST seeks on WARGRP. The value 4 is only the default; it is replaced
        /// by the field length as soon as the table is opened.
        /// </summary>
        Int32 m_iWG2CUST_LenWG = 4;

        /// <summary>
        /// Table handles opened during a conversion and released by closeDateien.
        /// </summary>
        DBDatei m_OR_LIEF;
        DBDatei m_WG2CUST;

        /// <summary>
        /// Deserialized input of the most recent conversion, or null if reading it failed.
        /// </summary>
        AI_RenbelorDataExport m_RenbelorData;

        /// <summary>
        /// Mandatory custom property ID to its DEFPROPS name, which is used only in log text. If
        /// this list is empty, no mandatory check takes place.
        /// </summary>
        SortedList<string, string> m_slistCustPropIDsPflicht;

        /// <summary>
        /// Runs only once, guarded by m_bDisposed. The tables are closed only on explicit disposal
        /// (disposing true), not on the finalizer path.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!m_bDisposed)
            {
                if (disposing)
                {
                    closeDateien();
                }
                m_bDisposed = true;
            }
        }

        /// <summary>
        /// Closes each table only if it is valid, then disposes it and sets the field to null.
        /// Because of that, a second call does nothing and the Dispose path can call it again.
        /// </summary>
        public override void closeDateien()
        {
            if (m_OR_LIEF != null)
            {
                if (m_OR_LIEF.isValid()) { m_OR_LIEF.close(); }
                m_OR_LIEF.Dispose(); m_OR_LIEF = null;
            }
            if (m_WG2CUST != null)
            {
                if (m_WG2CUST.isValid()) { m_WG2CUST.close(); }
                m_WG2CUST.Dispose(); m_WG2CUST = null;
            }
        }

        /// <summary>
        /// Read during conversion. When true, an unknown brand can get a supplier matched by name,
        /// and missing mandatory properties are logged but do not skip the model.
        /// </summary>
        bool m_bTestModus;
        public void setTestModus(bool bTestModus)
        {
            m_bTestModus = bTestModus;
        }

        /// <summary>
        /// Returns 0 on success, including the case where no article passed the checks; orData then
        /// stays null. Every skip and error is written to the strORProtokoll log. The table
        /// handles, the caches and the test-mode flag are instance state, so concurrent calls on
        /// one instance would interfere.
        /// </summary>
        public int ToAI_dorraTorDataExport(string strDateiname, string strUebergabeFirma, string strORProtokoll,
                                                out WelbeRen.AI_dorraTorDataExport orData,
                                                ref HISForm.Tools.AI_WaitForm wait)
        {
            orData = null;

            // Normalises the company number to three digits, so "7" becomes "007". A non-numeric
            // value makes Convert.ToInt32 throw here, before any try block.
            strUebergabeFirma = string.Format("{0:D03}",Convert.ToInt32(strUebergabeFirma));

            string strUFirmaINI = WelbeRen.AI_dorraTorExport.getUbergabeFirma_INI(strUebergabeFirma);
            // The log name also selects the INI file. That file supplies the FEDAS switch and the
            // mandatory property IDs; the switch is read under DORRATOR_FEDAS_<INI company name>,
            // with default 0.
            string strORProtIni = VelnoVan.GlobaleFunktionen.getIniDatei_HisImport(string.Empty, strORProtokoll);
            int iDorraTor_FEDAS = MiroRo.MiroRoNET.GetIni(
                "DORRATOR", string.Format("DORRATOR_FEDAS_{0}", strUFirmaINI), 0, strORProtIni);

            // Return codes: -1 means the file is missing; -2 means the XML could not be read, a
            // table or index could not be opened, or processing failed; 0 otherwise.
            if (File.Exists(strDateiname) == false)
            {
                DBCode.Write_Prot(string.Format("Importdatei {0} nicht gefunden!", strDateiname), strORProtokoll, true);
                return -1;
            }

            // Cleared first, so a failed read never leaves the data of an earlier call behind.
            m_RenbelorData = null;

            try
            {
                TextReader tr = null;
                // Reads the file with the system default ANSI code page. Any exception here, such
                // as a locked file or XML that does not match the schema, gives -2.
                System.Xml.Serialization.XmlSerializer reader = new System.Xml.Serialization.XmlSerializer(typeof(AI_RenbelorDataExport));
                System.IO.FileStream file = new System.IO.FileStream(strDateiname, System.IO.FileMode.Open);
                tr = new StreamReader(file, Encoding.Default);
                m_RenbelorData = (AI_RenbelorDataExport)reader.Deserialize(tr);
                tr.Close(); file.Close();
            }
            catch
            {
                DBCode.Write_Prot(string.Format("Importdatei {0} konnte nicht serialisiert werden!", strDateiname), strORProtokoll, true);
                return -2;
            }

            List<WelbeRen.AI_dorraTorArtikel> lArtikel = new List<WelbeRen.AI_dorraTorArtikel>();

            // True when Exporttype, upper-cased, contains "DELTA". In that case colours without
            // stock are kept and the export header's Update is "1".
            bool bIsFullExportWithPositiveStockqty = m_RenbelorData.Exporttype.ToUpper().Contains("DELTA");

            // Each cache is seeded with an empty key mapped to "". A blank brand or FEDAS code
            // therefore resolves at once to "" and its model is skipped.
            m_slistHBrandNo2LiefNr = new SortedList<string, string>();
            m_slistHBrandNo2LiefNr.Add("", "");
            m_slistHBrandNo2LiefGLN = new SortedList<string, string>();
            m_slistHBrandNo2LiefGLN.Add("", "");
            m_slistHBrandNo2BrandCustProp = new SortedList<string, string>();
            m_slistHBrandNo2BrandCustProp.Add("", "");
            m_slistWG = new SortedList<string, string>();
            m_slistWG.Add("", "");

            m_slistCustPropIDsPflicht = new SortedList<string, string>();


            // DORRATOR_CUSTPROPIDS_PFLICHT is a comma-separated list of IDs, and empty
            // entries are dropped. Each ID is kept once. Its DEFPROPS name is stored only for log
            // messages, and stays empty if the seek fails.
            if (MiroRo.MiroRoNET.GetIni(
                "DORRATOR",
                "DORRATOR_CUSTPROPIDS_PFLICHT", "", strORProtIni) != "")
            {
                // DEFPROPS stays open only while the ID list is read. If it cannot be opened, the
                // method returns -2 before any article is built.
                using (TaldeVik.DBDatei db_DEFPROPS = new TaldeVik.DBDatei("DEFPROPS"))
                {
                    if (db_DEFPROPS.isValid() == false || db_DEFPROPS.select("DEFPROPS") != DBCode.__r4success)
                    {
                        DBCode.Write_Prot(string.Format(
                            "Datenbank oder Index {0} für Firma {1} konnte nicht geöffnet werden!",
                            "DEFPROPS", strUebergabeFirma), strORProtokoll, true);
                        return -2;
                    }

                    foreach (string strCPPfl in MiroRo.MiroRoNET.GetIni(
                                "DORRATOR",
                                "DORRATOR_CUSTPROPIDS_PFLICHT", "", strORProtIni).Split(
                                        new string[] { "," }, StringSplitOptions.RemoveEmptyEntries
                                )
                    )
                    {
                        if (m_slistCustPropIDsPflicht.ContainsKey(strCPPfl) == false)
                        {
                            m_slistCustPropIDsPflicht.Add(strCPPfl, "");

                            // The raw ID string is the seek key. A failed seek keeps the ID
                            // mandatory and leaves its name empty.
                            if (db_DEFPROPS.HISSeek(strCPPfl) == DBCode.__r4success)
                            {
                                m_slistCustPropIDsPflicht[strCPPfl] = db_DEFPROPS.GetTrim("NAME");
                            }
                        }
                    }

                    db_DEFPROPS.close();
                }
            }

            // Both tables must be selected on their own index before the seeks below. A failure
            // here returns -2 with orData null.
            m_OR_LIEF = new TaldeVik.DBDatei("OR_LIEF");
            if (m_OR_LIEF.isValid() == false || m_OR_LIEF.select("OR_LIEF") != DBCode.__r4success)
            {
                DBCode.Write_Prot(string.Format(
                    "Datenbank oder Index {0} für Firma {1} konnte nicht geöffnet werden!",
                    "OR_LIEF", strUebergabeFirma), strORProtokoll, true);
                return -2;
            }
            m_WG2CUST = new TaldeVik.DBDatei("WG2CUST");
            if (m_WG2CUST.isValid() == false || m_WG2CUST.select("WG2CUST") != DBCode.__r4success)
            {
                DBCode.Write_Prot(string.Format(
                    "Datenbank oder Index {0} für Firma {1} konnte nicht geöffnet werden!",
                    "WG2CUST", strUebergabeFirma), strORProtokoll, true);
                return -2;
            }
            // The length of the string GetStr returns for WARGRP is used as the key width for the
            // padded seeks further on.
            m_iWG2CUST_LenWG = m_WG2CUST.GetStr("WARGRP").Length;

            try
            {
                // These working collections are created once and cleared for each model or colour.
                List<string> slistMergedCustProp = new List<string>();
                SortedList<string, List<WelbeRen.AI_dorraTorArtikelBestand>> slBestaende =
                            new SortedList<string, List<WelbeRen.AI_dorraTorArtikelBestand>>();
                SortedList<string, WelbeRen.AI_dorraTorArtikelVKPreis> slVKPreise =
                            new SortedList<string, WelbeRen.AI_dorraTorArtikelVKPreis>();
                SortedList<string, string> slUvpEKPreise = new SortedList<string, string>();
                SortedList< int, WelbeRen.AI_dorraTorArtikelPreisgruppe> slPreisgruppen =
                            new SortedList<int, WelbeRen.AI_dorraTorArtikelPreisgruppe>();

                // Smallest and largest numeric size index of the current colour; 0 means not yet
                // set.
                UInt32 iMinGrIndex = 0;
                UInt32 iMaxGrIndex = 0;

                foreach (AI_RenbelorShopModel modelitem in m_RenbelorData.Model)
                {
                    slistMergedCustProp.Clear();
                    // Runs only the first time a brand appears. The caches get "" before the
                    // lookup, so a failed lookup is remembered for later models of that brand.
                    if (m_slistHBrandNo2LiefNr.ContainsKey(modelitem.Brnno) == false)
                    {
                        m_slistHBrandNo2LiefNr.Add(modelitem.Brnno, "");
                        m_slistHBrandNo2LiefGLN.Add(modelitem.Brnno, "");
                        m_slistHBrandNo2BrandCustProp.Add(modelitem.Brnno, "");

                        // The seek key is the company plus the brand number padded to the H_LIEFNR
                        // width, for example "007" followed by "12" and spaces.
                        if (m_OR_LIEF.HISSeek(strUebergabeFirma
                                + modelitem.Brnno.PadRight(m_OR_LIEF.GetStr("H_LIEFNR").Length)) == DBCode.__r4success)
                        {
                            // The supplier is used only if the record has a non-blank LIEFNR and
                            // the supplier object reports itself as valid. Otherwise the brand
                            // stays "".
                            if (m_OR_LIEF.GetTrim("LIEFNR") != "")
                            {
                                using (MiroRo.Basisdaten.AI_Lieferant cLief = AI_Lieferant.getObject(m_OR_LIEF.GetStr("LIEFNR")))
                                {
                                    if (cLief.istGueltig())
                                    {
                                        m_slistHBrandNo2LiefNr[modelitem.Brnno] = cLief.getNummer().Trim();
                                        m_slistHBrandNo2LiefGLN[modelitem.Brnno] = cLief.getILN().Trim();
                                    }
                                }
                            }
                        }
                        else
                        {
                            // When the brand is not found, a new OR_LIEF record is appended with
                            // the company, the brand number and the brand name. The cache stays
                            // "", so the model is still skipped in this run even if test mode
                            // writes a LIEFNR; a later run then finds that LIEFNR through the
                            // seek.
                            m_OR_LIEF.NeuAppend(); m_OR_LIEF.HISLock();
                            m_OR_LIEF.Put("FIRMA", strUebergabeFirma);
                            m_OR_LIEF.Put("H_LIEFNR", modelitem.Brnno);
                            m_OR_LIEF.Put("H_LIEFNAME", modelitem.Branddeno);

                            if (m_bTestModus)
                            {
                                // Compares each supplier's Name1 with the brand name, trimmed and
                                // case-insensitive. LIEFNR is written only when exactly one
                                // supplier matches.
                                List<string> slstLiefCandidates = new List<string>();
                                foreach (MiroRo.Basisdaten.AI_Lieferant aiLief in MiroRo.Basisdaten.AI_Lieferant.getObjList())
                                {
                                    if (aiLief.getName1().ToUpper().Trim() == modelitem.Branddeno.ToUpper().Trim())
                                    {
                                        slstLiefCandidates.Add(aiLief.getNummer());
                                    }
                                }

                                if (slstLiefCandidates.Count() == 1)
                                {
                                    m_OR_LIEF.Put("LIEFNR", slstLiefCandidates[0]);
                                }
                            }

                            m_OR_LIEF.unlock();
                        }
                    }

                    // Checked on every model, cached or not, so every skipped model of a brand
                    // gets its own log line.
                    if (m_slistHBrandNo2LiefNr[modelitem.Brnno] == String.Empty)
                    {
                        DBCode.Write_Prot(string.Format(
                            "Model {0} / Marke {1} {2} für Firma {3} wird übersprungen, da kein passender Lieferant ermittelt werden konnte!",
                            modelitem.Modno, modelitem.Brnno, modelitem.Branddeno, strUebergabeFirma), strORProtokoll, true);
                        continue;
                    }
                    if (m_slistHBrandNo2LiefGLN[modelitem.Brnno] == String.Empty)
                    {
                        DBCode.Write_Prot(string.Format(
                            "Model {0} / Marke {1} {2} für Firma {3} wird übersprungen, da keine GLN für HIS-Lieferant {4} eingetragen ist !",
                            modelitem.Modno, modelitem.Brnno, modelitem.Branddeno, strUebergabeFirma, m_slistHBrandNo2LiefNr[modelitem.Brnno]), strORProtokoll, true);
                        continue;
                    }

                    // A product group is looked up only when DORRATOR_FEDAS_<company> is 1.
                    // With any other value, every FEDAS code maps to "" and all models are
                    // skipped. A group counts as found only if its text is not blank.
                    if (m_slistWG.ContainsKey(modelitem.Fedas) == false)
                    {
                        // The "" placeholder is stored before the lookup, so a code that cannot be
                        // resolved is looked up only once.
                        m_slistWG.Add(modelitem.Fedas, "");
                        if (iDorraTor_FEDAS == 1)
                        {
                            using (MiroRo.Basisdaten.AI_Warengruppe cWg = AI_Warengruppe.getObject(modelitem.Fedas))
                            {
                                if (cWg.getText().Trim() != "")
                                {
                                    m_slistWG[modelitem.Fedas] = cWg.getNummer().Trim();
                                }
                            }
                        }
                    }
                    if (m_slistWG[modelitem.Fedas] == "")
                    {
                        DBCode.Write_Prot(string.Format(
                            "Model {0} / FEDAS {1} {2} für Firma {3} wird übersprungen, da keine passende WG ermittelt werden konnte!",
                            modelitem.Modno, modelitem.Fedas, "", strUebergabeFirma), strORProtokoll, true);
                        continue;
                    }

                    // The seek result is not checked; the loop condition alone decides whether any
                    // record matches. The scan walks forward while the trimmed WARGRP equals the
                    // group number, which relies on the index being ordered by WARGRP. It collects
                    // each distinct ID whose KEY is not blank.
                    m_WG2CUST.HISSeek(m_slistWG[modelitem.Fedas].PadRight(m_iWG2CUST_LenWG));
                    while (m_WG2CUST.GetTrim("WARGRP") == m_slistWG[modelitem.Fedas])
                    {
                        if (m_WG2CUST.GetTrim("KEY") != ""
                            && slistMergedCustProp.Contains(m_WG2CUST.GetStr("ID")) == false)
                        {
                            slistMergedCustProp.Add(m_WG2CUST.GetStr("ID"));
                        }
                        m_WG2CUST.HISSkip();
                    }

                    // Every missing mandatory ID is logged. Outside test mode, one missing ID is
                    // enough to skip the whole model.
                    bool bCustPropsOk = true;
                    foreach ( string strMandatCPID in m_slistCustPropIDsPflicht.Keys)
                    {
                        if (slistMergedCustProp.Contains(strMandatCPID) == false)
                        {
                            DBCode.Write_Prot(string.Format(
                                "Model {0} Firma {1} wird übersprungen, da kein Eintrag für CustProp {2} {3} ermittelt werden konnte!",
                                modelitem.Modno, strUebergabeFirma, strMandatCPID, m_slistCustPropIDsPflicht[strMandatCPID]), strORProtokoll, true);
                            if (m_bTestModus == false) bCustPropsOk = false;
                        }
                    }
                    if (bCustPropsOk == false) continue;

                    // Each colour runs in its own try block. An exception is logged and skips only
                    // that colour, and the loop moves on to the next one.
                    foreach (AI_RenbelorShopModelColor coloritem in modelitem.Color)
                    {
                        try
                        {
                            int iIchne;
                            bool bOkSizes = true;
                            bool bOkEANs = true;
                            bool bOkPrices = true;
                            int iModelStockqty = 0;

                            // The first pass only validates, stopping at the first bad size.
                            // Columnx must parse as an int, the EAN must not be empty and must
                            // have 12 or 13 characters, and every branch must have a sale price.
                            // The pass also adds up positive stock.
                            foreach (AI_RenbelorShopModelColorSize sizeitem in coloritem.Size)
                            {
                                if (int.TryParse(sizeitem.Columnx, out iIchne) == false)
                                {
                                    bOkSizes = false;
                                    DBCode.Write_Prot(string.Format(
                                        "Model {0} / Farbe {1} für Firma {2} wird übersprungen, da der Größenindex {3} nicht numerisch ist !",
                                        modelitem.Modno, coloritem.Colordeno, strUebergabeFirma, sizeitem.Columnx), strORProtokoll, true);
                                    break;
                                }

                                if (sizeitem.Ean == string.Empty)
                                {
                                    bOkEANs = false;
                                    DBCode.Write_Prot(string.Format(
                                        "Model {0} / Farbe {1} für Firma {2} wird übersprungen, da für Größe {3} keine EAN eingetragen ist !",
                                        modelitem.Modno, coloritem.Colordeno, strUebergabeFirma, sizeitem.Sizedeno), strORProtokoll, true);
                                    break;
                                }
                                if (sizeitem.Ean.Length < 12 || sizeitem.Ean.Length > 13)
                                {
                                    bOkEANs = false;
                                    DBCode.Write_Prot(string.Format(
                                        "Model {0} / Farbe {1} für Firma {2} wird übersprungen, da für Größe {3} eine EAN mit ungültiger Länge eingetragen ist !",
                                        modelitem.Modno, coloritem.Colordeno, strUebergabeFirma, sizeitem.Sizedeno), strORProtokoll, true);
                                    break;
                                }

                                foreach (AI_RenbelorShopModelColorSizeBranch sbranchitem in sizeitem.Branch)
                                {
                                    if (sbranchitem.Saleprice == String.Empty)
                                    {
                                        bOkPrices = false;
                                        DBCode.Write_Prot(string.Format(
                                            "Model {0} / Farbe {1} für Firma {2} wird übersprungen, da für Größe {3} kein Verkaufspreis festgelegt ist !",
                                            modelitem.Modno, coloritem.Colordeno, strUebergabeFirma, sizeitem.Sizedeno), strORProtokoll, true);
                                        // This leaves only the branch loop; the check after it
                                        // then leaves the size loop as well.
                                        break;
                                    }

                                    if (sbranchitem.Stockqty > 0)
                                    {
                                        iModelStockqty += sbranchitem.Stockqty;
                                    }
                                }

                                if (bOkPrices == false) break;
                            }

                            if (bOkSizes == false || bOkEANs == false || bOkPrices == false) continue;

                            // Outside DELTA mode, a colour is dropped when its positive stock sums
                            // to 0. For example, branch stocks of -2 and 0 add nothing and the
                            // colour is skipped.
                            if (bIsFullExportWithPositiveStockqty == false && iModelStockqty == 0)
                            {
                                DBCode.Write_Prot(string.Format(
                                    "Model {0} / Farbe {1} für Firma {2} wird übersprungen, da kein Bestand vorhanden ist !",
                                    modelitem.Modno, coloritem.Colordeno, strUebergabeFirma), strORProtokoll, true);
                                continue;
                            }

                            // The buffers are reset for each colour, so groups and prices never
                            // carry over between colours.
                            slBestaende.Clear();
                            slVKPreise.Clear();
                            slUvpEKPreise.Clear();
                            slPreisgruppen.Clear();

                            iMinGrIndex = 0;
                            iMaxGrIndex = 0;

                            WelbeRen.AI_dorraTorArtikel oArt = new WelbeRen.AI_dorraTorArtikel();
                            // Article number built as Modno-Brnno-Colno, for example
                            // "4711-12-001".
                            oArt.ArtikelNr = string.Format("{0}-{1}-{2}", modelitem.Modno, modelitem.Brnno, coloritem.Colno);

                            oArt.FabrikArtikelNr = modelitem.Moddeno;
                            oArt.Fabrikbezeichnung = string.Format("{0} {1}", modelitem.Moddeno, coloritem.Colordeno);
                            oArt.HerstellerNr = modelitem.Brnno;
                            oArt.HerstellerGLN = m_slistHBrandNo2LiefGLN[modelitem.Brnno];
                            oArt.EASWarengruppenNr = m_slistWG[modelitem.Fedas];
                            oArt.EASFarbeNr = "99";
                            // Drops the colour number and one separator from the colour text. With
                            // Colno "001" and Colordeno "001 Navy" the result is "Navy"; a text
                            // that is not longer than that gives "".
                            if (coloritem.Colordeno.Length > coloritem.Colno.Length + 1)
                            {
                                oArt.HisFarbTextErweitert = coloritem.Colordeno.Substring(coloritem.Colno.Length + 1);
                            }
                            else
                            {
                                oArt.HisFarbTextErweitert = "";
                            }
                            oArt.EASMaterial = "99";
                            oArt.HisMaterialTextErweitert = "";
                            oArt.STDSaison = "-2";

                            // Second pass that builds the output. Every size here already passed
                            // the checks of the first pass.
                            foreach (AI_RenbelorShopModelColorSize sizeitem in coloritem.Size)
                            {
                                if (sizeitem.Ean != string.Empty)
                                {
                                    // Convert.ToUInt16 needs Columnx to be between 0 and 65535. A
                                    // negative value passes int.TryParse but throws here, and the
                                    // colour is then skipped and logged by the catch block.
                                    if (iMinGrIndex == 0 || Convert.ToUInt16(sizeitem.Columnx) < iMinGrIndex)
                                    {
                                        iMinGrIndex = Convert.ToUInt16(sizeitem.Columnx);
                                    }
                                    if (iMaxGrIndex == 0 || Convert.ToUInt16(sizeitem.Columnx) > iMaxGrIndex)
                                    {
                                        iMaxGrIndex = Convert.ToUInt16(sizeitem.Columnx);
                                    }
                                    
                                    // List price per size index, with the decimal point changed to
                                    // a comma: "59.95" becomes "59,95", and an empty price becomes
                                    // "0,00". A size index that appears twice in one colour makes
                                    // Add throw, which skips the colour.
                                    slUvpEKPreise.Add(sizeitem.Columnx, 
                                        sizeitem.Listprice != string.Empty ? sizeitem.Listprice.Replace(".", ",") : "0,00");

                                    foreach (AI_RenbelorShopModelColorSizeBranch sbranchitem in sizeitem.Branch)
                                    {
                                        // Stock is grouped by branch number, and each branch gets
                                        // one entry per size.
                                        if (slBestaende.ContainsKey(sbranchitem.Branchno) == false)
                                        {
                                            slBestaende.Add(sbranchitem.Branchno, new List<WelbeRen.AI_dorraTorArtikelBestand>());
                                        }

                                        WelbeRen.AI_dorraTorArtikelBestand oBest = new WelbeRen.AI_dorraTorArtikelBestand();
                                        oBest.GrIndex = sizeitem.Columnx;
                                        oBest.GrTxt = sizeitem.Sizedeno;
                                        oBest.EAN = sizeitem.Ean;
                                        // Negative stock is clamped to 0, so -3 is exported as 0.
                                        oBest.Menge = Convert.ToUInt32(Math.Max(sbranchitem.Stockqty, 0).ToString());
                                        slBestaende[sbranchitem.Branchno].Add(oBest);

                                        // Only the first branch that lists a size sets that size's
                                        // sale price; other branches' prices for the same size are
                                        // ignored. VKPreis is a copy of VK1, and VK2 and VK3 are
                                        // always "0,00".
                                        if (slVKPreise.ContainsKey(sizeitem.Columnx) == false)
                                        {
                                            slVKPreise.Add(sizeitem.Columnx, new WelbeRen.AI_dorraTorArtikelVKPreis());

                                            slVKPreise[sizeitem.Columnx].GrIndex = sizeitem.Columnx;
                                            slVKPreise[sizeitem.Columnx].Groesse = sizeitem.Sizedeno;
                                            slVKPreise[sizeitem.Columnx].EAN = sizeitem.Ean;
                                            slVKPreise[sizeitem.Columnx].Waehrung = "EUR";
                                            slVKPreise[sizeitem.Columnx].VK1 = sbranchitem.Saleprice.Replace(".", ",");
                                            slVKPreise[sizeitem.Columnx].VK2 = "0,00";
                                            slVKPreise[sizeitem.Columnx].VK3 = "0,00";
                                            slVKPreise[sizeitem.Columnx].VKPreis = slVKPreise[sizeitem.Columnx].VK1;
                                        }
                                    }
                                }
                            }

                            oArt.BestaendeFilialen = new WelbeRen.AI_dorraTorArtikelBestaendeFilialen();
                            // The array is sized by the number of distinct branches and filled in
                            // key order.
                            oArt.BestaendeFilialen.BestandFiliale = new WelbeRen.AI_dorraTorArtikelBestandFiliale[slBestaende.Count];
                            int iCountB = 0;
                            foreach (KeyValuePair<string, List<WelbeRen.AI_dorraTorArtikelBestand>> listbest in slBestaende)
                            {
                                oArt.BestaendeFilialen.BestandFiliale[iCountB] = new WelbeRen.AI_dorraTorArtikelBestandFiliale();
                                oArt.BestaendeFilialen.BestandFiliale[iCountB].Filiale = listbest.Key;
                                oArt.BestaendeFilialen.BestandFiliale[iCountB].Bestand = listbest.Value.ToArray();
                                ++iCountB;
                            }

                            oArt.VKPreise = new WelbeRen.AI_dorraTorArtikelVKPreise();
                            // Prices follow the key order of the SortedList, and the keys are
                            // compared as strings.
                            oArt.VKPreise.VKPreis = slVKPreise.Values.ToArray();

                            // Sizes are walked in key order. A new price group starts whenever VK1
                            // differs from the current group's VK1, and the previous group then
                            // ends one index below. Example: 01 and 02 at 49,95 and 03 at 59,95
                            // with max 03 give group 01 covering 01–02 and group 02 covering
                            // 03–03.
                            int iCountP = 0;
                            foreach (KeyValuePair<string, WelbeRen.AI_dorraTorArtikelVKPreis> vkpr in slVKPreise)
                            {
                                // The groups are keyed from 1 upward, so slPreisgruppen[iCountP]
                                // is always the group opened last.
                                if (iCountP == 0
                                    || vkpr.Value.VK1 != slPreisgruppen[iCountP].VK1)
                                {
                                    iIchne = Convert.ToInt16(vkpr.Key);
                                    if (iCountP > 0)
                                    {
                                        slPreisgruppen[iCountP].BisGrIndex = string.Format("{0:D02}", iIchne - 1);
                                    }
                                    ++iCountP;
                                    slPreisgruppen.Add(iCountP, new WelbeRen.AI_dorraTorArtikelPreisgruppe());
                                    slPreisgruppen[iCountP].GruppenNr = string.Format("{0:D02}", iCountP);
                                    slPreisgruppen[iCountP].VonGrIndex = string.Format("{0:D02}", iIchne);
                                    // Each new group runs to the largest size index until a later
                                    // price change shortens it.
                                    slPreisgruppen[iCountP].BisGrIndex = string.Format("{0:D02}", iMaxGrIndex);
                                    slPreisgruppen[iCountP].VonGroesse = "";
                                    slPreisgruppen[iCountP].BisGroesse = "";
                                    slPreisgruppen[iCountP].Waehrung = "EUR";
                                    // The EKBrutto of a group is the list price of the first size
                                    // in that group.
                                    slPreisgruppen[iCountP].EKBrutto = slUvpEKPreise[vkpr.Key];
                                    slPreisgruppen[iCountP].VKPreis = vkpr.Value.VK1;
                                    slPreisgruppen[iCountP].VK1 = vkpr.Value.VK1;
                                    slPreisgruppen[iCountP].VK2 = vkpr.Value.VK2;
                                    slPreisgruppen[iCountP].VK3 = vkpr.Value.VK3;
                                }
                            }

                            oArt.Preisgruppen = new WelbeRen.AI_dorraTorArtikelPreisgruppen();
                            oArt.Preisgruppen.Preisgruppe = slPreisgruppen.Values.ToArray();

                            // Only colours that reach this point become articles.
                            lArtikel.Add(oArt);
                        }
                        catch (Exception ex)
                        {
                            // The log line includes the full exception text.
                            DBCode.Write_Prot(string.Format(
                                "Fehler bei Verarbeitung von Model {0} / Farbe {1} für Firma {2}: {3}",
                                modelitem.Modno, coloritem.Colordeno, strUebergabeFirma, ex.ToString()),
                                strORProtokoll, true);
                        }
                    }
                }

                // With no article at all, orData stays null and the method still returns 0.
                if (lArtikel.Count > 0)
                {
                    orData = new WelbeRen.AI_dorraTorDataExport();
                    orData.Artikeldaten = new WelbeRen.AI_dorraTorArtikeldaten();
                    orData.Artikeldaten.Artikel = lArtikel.ToArray();
                    // Date and time are left empty, and Update reflects the DELTA test on
                    // Exporttype.
                    orData.dorraTor = "0100";
                    orData.Datum = "";
                    orData.Zeit = "";
                    orData.Update = bIsFullExportWithPositiveStockqty ? "1" : "0";
                    orData.ShopDaten = new WelbeRen.AI_dorraTorDaten();
                    orData.ShopDaten.OR_Firma = strUebergabeFirma;
                }
            }
            catch (Exception ex)
            {
                DBCode.Write_Prot(string.Format(
                    "Fehler bei Verarbeitung für Firma {0}: {1}",
                    strUebergabeFirma, ex.ToString()), strORProtokoll, true);
                // Any exception outside the per-colour handling discards all articles and returns
                // -2.
                orData = null;
                return -2;
            }
            finally
            {
                // Closes the tables after success or after a caught error; this also runs when the
                // catch block returns.
                closeDateien();
            }

            return 0;
        }

        /// <summary>
        /// Diagnostic helper that has no effect on the import. It returns silently if the name is
        /// empty or the file is missing, and shows any error in a message box.
        /// </summary>
        public static void TestSZ_StammdatenRenbelor(string strDateiname)
        {
            if (strDateiname == String.Empty || File.Exists(strDateiname) == false)
            {
                return;
            }

            TextReader tr = null;
            System.Xml.Serialization.XmlSerializer reader = new System.Xml.Serialization.XmlSerializer(typeof(AI_RenbelorDataExport));
            System.IO.FileStream file = new System.IO.FileStream(strDateiname, System.IO.FileMode.Open);
            tr = new StreamReader(file, Encoding.Default);

            try
            {
                AI_RenbelorDataExport apiData = (AI_RenbelorDataExport)reader.Deserialize(tr);

                // Each key maps to its texts and then to the model codes that use them, so a key
                // with more than one text shows up as several rows.
                SortedList< string, SortedList < string, List< string>>> slistBrand = new SortedList<string, SortedList<string, List<string>>>();
                SortedList<string, SortedList<string, List<string>>> slistItemGroup = new SortedList<string, SortedList<string, List<string>>>();
                SortedList<string, List<string>> slistFEDAS = new SortedList<string, List<string>>();
                SortedList<string, SortedList<string, List<string>>> slistColor = new SortedList<string, SortedList<string, List<string>>>();
                List<string> slstItemNoOhneEAN = new List<string>();
                List<string> slstFEDASunConform = new List<string>();
                SortedList<string, List<string>> slistSize = new SortedList<string, List<string>>();
                SortedList<string, SortedList<string, List<string>>> slstSizeDetail = new SortedList<string, SortedList<string, List<string>>>();

                foreach (AI_RenbelorShopModel modelitem in apiData.Model)
                {
                    if (slistBrand.ContainsKey(modelitem.Brnno) == false)
                    {
                        slistBrand.Add(modelitem.Brnno, new SortedList<string, List<string>>());
                    }
                    if (slistBrand[modelitem.Brnno].ContainsKey(modelitem.Branddeno) == false)
                    {
                        slistBrand[modelitem.Brnno].Add(modelitem.Branddeno, new List<string>());
                    }
                    slistBrand[modelitem.Brnno][modelitem.Branddeno].Add(modelitem.Code);

                    if (slistItemGroup.ContainsKey(modelitem.Itemgroup) == false)
                    {
                        slistItemGroup.Add(modelitem.Itemgroup, new SortedList<string, List<string>>());
                    }
                    if (slistItemGroup[modelitem.Itemgroup].ContainsKey(modelitem.Itemgroupdeno) == false)
                    {
                        slistItemGroup[modelitem.Itemgroup].Add(modelitem.Itemgroupdeno, new List<string>());
                    }
                    slistItemGroup[modelitem.Itemgroup][modelitem.Itemgroupdeno].Add(modelitem.Code);

                    if (slistFEDAS.ContainsKey(modelitem.Fedas) == false)
                    {
                        slistFEDAS.Add(modelitem.Fedas, new List<string>());
                    }
                    slistFEDAS[modelitem.Fedas].Add(modelitem.Code);

                    // Marks models whose first five FEDAS characters differ from Itemgroup. A
                    // non-empty FEDAS code shorter than five characters throws here, and no CSV
                    // file is written.
                    if (modelitem.Fedas != String.Empty)
                    {
                        if (modelitem.Fedas.Substring(0,5) != modelitem.Itemgroup)
                        {
                            slstFEDASunConform.Add(modelitem.Code);
                        }
                    }
                    
                    foreach (AI_RenbelorShopModelColor coloritem in modelitem.Color)
                    {
                        if (slistColor.ContainsKey(coloritem.Colno) == false)
                        {
                            slistColor.Add(coloritem.Colno, new SortedList<string, List<string>>());
                        }
                        if (slistColor[coloritem.Colno].ContainsKey(coloritem.Colordeno) == false)
                        {
                            slistColor[coloritem.Colno].Add(coloritem.Colordeno, new List<string>());
                        }
                        slistColor[coloritem.Colno][coloritem.Colordeno].Add(modelitem.Code);
                        
                        foreach (AI_RenbelorShopModelColorSize sizeitem in coloritem.Size)
                        {
                            // Lists item numbers whose EAN is empty; an item can appear more than
                            // once.
                            if (sizeitem.Ean == String.Empty)
                            {
                                slstItemNoOhneEAN.Add(sizeitem.Itemno);
                            }
                            
                            if (slistSize.ContainsKey(sizeitem.Sizedeno) == false)
                            {
                                slistSize.Add(sizeitem.Sizedeno, new List<string>());
                            }
                            // Each size text maps to its distinct model codes.
                            if (slistSize[sizeitem.Sizedeno].Contains(modelitem.Code) == false)
                            {
                                slistSize[sizeitem.Sizedeno].Add(modelitem.Code);
                            }
                        }
                        
                        foreach (AI_RenbelorShopModelColorSize sizeitem in coloritem.Size)
                        {
                            // Size index to size text to distinct model codes, which shows size
                            // texts that share an index.
                            if (slstSizeDetail.ContainsKey(sizeitem.Columnx) == false)
                            {
                                slstSizeDetail.Add(sizeitem.Columnx, new SortedList<string, List<string>>());
                            }

                            if (slstSizeDetail[sizeitem.Columnx].ContainsKey(sizeitem.Sizedeno) == false)
                            {
                                slstSizeDetail[sizeitem.Columnx].Add(sizeitem.Sizedeno, new List<string>());
                            }

                            if (slstSizeDetail[sizeitem.Columnx][sizeitem.Sizedeno].Contains(modelitem.Code) == false)
                            {
                                slstSizeDetail[sizeitem.Columnx][sizeitem.Sizedeno].Add(modelitem.Code);
                            }
                        }
                    }
                }

                DateTime csNow = DateTime.Now;
                // The folder is created next to the input file and named Stammdaten_ followed by
                // the year, month, day, hour, minute and second, each zero-padded.
                string strPath = string.Format("{0}\\Stammdaten_{1:D04}_{2:D02}_{3:D02}_{4:D02}_{5:D02}_{6:D02}",
                                                Path.GetDirectoryName(strDateiname),
                                                csNow.Year, csNow.Month, csNow.Day, csNow.Hour, csNow.Minute, csNow.Second);
                Directory.CreateDirectory(strPath);
                
                // Each CSV uses semicolons and a header row. Every line holds the key, the text,
                // the model count and the first model code as an example. Brand, product group and
                // FEDAS values are quoted; colour and size values are not.
                using (StreamWriter sw = new StreamWriter(string.Format("{0}\\Marken.csv", strPath), false, Encoding.Default))
                {
                    sw.WriteLine("MarkeNr; MarkeText; Anz Modelle; Bsp Modellcode");
                    foreach (KeyValuePair < string, SortedList<string, List<string>>> brandpair in slistBrand)
                    {
                        foreach(KeyValuePair<string, List<string>> brandpair2 in brandpair.Value)
                        {
                            sw.WriteLine(string.Format("\"{0}\";\"{1}\";{2};\"{3}\"", brandpair.Key, brandpair2.Key, brandpair2.Value.Count, brandpair2.Value[0]));
                        }
                    }
                    sw.Close();
                }

                using (StreamWriter sw = new StreamWriter(string.Format("{0}\\WG.csv", strPath), false, Encoding.Default))
                {
                    sw.WriteLine("WGNr; WGText; Anz Modelle; Bsp Modellcode");
                    foreach (KeyValuePair <string, SortedList<string, List<string>>> wgpair in slistItemGroup)
                    {
                        foreach(KeyValuePair<string, List<string>> wgpair2 in wgpair.Value)
                        {
                            sw.WriteLine(string.Format("\"{0}\";\"{1}\";{2};\"{3}\"", wgpair.Key, wgpair2.Key, wgpair2.Value.Count, wgpair2.Value[0]));
                        }
                    }
                    sw.Close();
                }

                using (StreamWriter sw = new StreamWriter(string.Format("{0}\\FEDAS.csv", strPath), false, Encoding.Default))
                {
                    sw.WriteLine("FEDAS-Nr; Anz Modelle; Bsp Modellcode");
                    foreach (KeyValuePair < string, List<string>> fedaspair in slistFEDAS)
                    {
                        sw.WriteLine(string.Format("\"{0}\";{1};\"{2}\"", fedaspair.Key, fedaspair.Value.Count, fedaspair.Value[0]));
                    }
                    sw.Close();
                }

                using (StreamWriter sw = new StreamWriter(string.Format("{0}\\Farben.csv", strPath), false, Encoding.Default))
                {
                    sw.WriteLine("FarbeNr; FarbeText; Anz Modelle; Bsp Modellcode");
                    foreach (KeyValuePair<string, SortedList<string, List<string>>> colorpair in slistColor)
                    {
                        foreach(KeyValuePair<string, List<string>> colorpair2 in colorpair.Value)
                        {
                            sw.WriteLine(string.Format("{0};{1};{2};{3}", colorpair.Key, colorpair2.Key, colorpair2.Value.Count, colorpair2.Value[0]));
                        }
                    }
                    sw.Close();
                }

                // One item number per line, in the order the items were read.
                using (StreamWriter sw = new StreamWriter(string.Format("{0}\\OhneEAN.csv", strPath), false, Encoding.Default))
                {
                    sw.WriteLine("ItemNo");
                    foreach (string itemno in slstItemNoOhneEAN)
                    {
                        sw.WriteLine(string.Format("{0}", itemno));
                    }
                    sw.Close();
                }

                using (StreamWriter sw = new StreamWriter(string.Format("{0}\\Groessen.csv", strPath), false, Encoding.Default))
                {
                    sw.WriteLine("GroessenText; Anz Modelle; Bsp Modellcode");
                    foreach (KeyValuePair<string, List<string>> sizepair in slistSize)
                    {
                        sw.WriteLine(string.Format("{0};{1};{2}", sizepair.Key, sizepair.Value.Count, sizepair.Value[0]));
                    }
                    sw.Close();
                }

                using (StreamWriter sw = new StreamWriter(string.Format("{0}\\GroessenDetail.csv", strPath), false, Encoding.Default))
                {
                    sw.WriteLine("GroessenNr; GroessenText; Anz Modelle; Bsp Modellcode");
                    foreach (KeyValuePair<string, SortedList<string, List<string>>> sizedetailpair in slstSizeDetail)
                    {
                        foreach (KeyValuePair< string, List<string>> sizedetailpair2 in sizedetailpair.Value)
                        {
                            sw.WriteLine(string.Format("{0};{1};{2};{3}", sizedetailpair.Key, sizedetailpair2.Key, sizedetailpair2.Value.Count, sizedetailpair2.Value[0]));
                        }
                    }
                    sw.Close();
                }
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString());
            }

            // The file and reader are closed only after all CSVs are written or the error is
            // shown.
            file.Close();
            tr.Close();
        }
    }
}
