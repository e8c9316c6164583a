/*
 * Adds up stock quantities in a three-level tree keyed by supplier number, branch number and GTIN,
 * then writes the tree as semicolon-separated lines. Each addiereBestand call on the root adds the
 * same amount to the root total and to every node on its path, creating supplier and branch nodes
 * the first time they appear, so each node's total is the sum of everything added beneath it.
 * schreibeCSV walks the tree depth first: a grand-total row, then for each supplier a sum row and
 * its branches, and for each branch a sum row followed by one row per GTIN. Every row goes through
 * schreibeCSV_Zeile, which picks the layout from the key values it is given.
 */
using System;
using TaldeVik;

namespace VelnoVan
{
    /// <summary>
    /// Root of the tree. Finish all addiereBestand calls before schreibeCSV, because the export
    /// reads the totals as they stand at that moment.
    /// </summary>
    public class AI_CSVArendicom
    {
        // --------------------------------------------------------------------------
        #region Private Attribute
        // --------------------------------------------------------------------------
        private int m_iBestand;
        /// <summary>
        /// Children keyed by supplier number. SortedList keeps the keys ascending, which sets the
        /// order of the supplier blocks: suppliers 20, 3 and 11 are written as 3, 11, 20.
        /// </summary>
        private System.Collections.Generic.SortedList <int, AI_CSVArendicom_Bestand_Lieferant> m_slistListeBestandLieferant;
        #endregion Private Attribute //

        // --------------------------------------------------------------------------
        #region Construktor
        // --------------------------------------------------------------------------
        public AI_CSVArendicom()
        {
            m_iBestand = 0;
            m_slistListeBestandLieferant = new System.Collections.Generic.SortedList<int, AI_CSVArendicom_Bestand_Lieferant>();
        }
        #endregion Construktor //

        // --------------------------------------------------------------------------
        #region Set/Get
        // --------------------------------------------------------------------------
        public int Bestand{ get { return m_iBestand; } }
        public System.Collections.Generic.SortedList<int, AI_CSVArendicom_Bestand_Lieferant> ListeBestandLieferant{ get { return m_slistListeBestandLieferant; } }
        #endregion Get/Set //

        // --------------------------------------------------------------------------
        #region Methoden
        // --------------------------------------------------------------------------
        public void addiereBestand(int iLieferantNr, string strLieferantName, int iFilialeNr, string strFilialeName, string strMerchantID, string strGTIN, int iBestand)
        {
            // The root total is raised before the lookup, so one call counts the amount at all
            // four levels. A negative iBestand lowers each of those totals by the same amount.
            m_iBestand += iBestand;

            if (! m_slistListeBestandLieferant.ContainsKey(iLieferantNr))
            {
                // The supplier name is stored only when the number is first seen. A later call
                // with the same number and a different name keeps the first name.
                m_slistListeBestandLieferant.Add(iLieferantNr, new AI_CSVArendicom_Bestand_Lieferant(iLieferantNr, strLieferantName));
            }

            m_slistListeBestandLieferant[iLieferantNr].addiereBestand(iFilialeNr, strFilialeName, strMerchantID, strGTIN, iBestand);
        }

        /// <summary>
        /// If any write throws, the rows already sent to sw stay written and the rest of the export
        /// is skipped. The error goes to the protocol file instead of to the caller.
        /// </summary>
        public void schreibeCSV(ref System.IO.StreamWriter sw, string strProtokolldatei)
        {
            try
            {
                // Zero and empty values mark the summary rows: supplier 0 selects the grand-total
                // layout in schreibeCSV_Zeile.
                int          iLieferantNr =  0;
                string       strLieferantName     =  "";
                int          iFilialeNr    =  0;
                string       strFilialeName       =  "";
                string       strMerchantID =  "";
                string       strGTIN       =  "";
                int          iBestand              =  m_iBestand;

                schreibeCSV_Zeile(ref sw, iLieferantNr, strLieferantName, iFilialeNr, strFilialeName, strMerchantID, strGTIN, iBestand);

                foreach (System.Collections.Generic.KeyValuePair<int, AI_CSVArendicom_Bestand_Lieferant> iLieferant in m_slistListeBestandLieferant)
                {
                    iLieferantNr =  iLieferant.Value.LieferantNr;
                    strLieferantName     =  iLieferant.Value.LieferantName;
                    // The branch and GTIN fields are reset for each supplier, so its sum row takes
                    // the supplier layout instead of carrying over the previous supplier's last
                    // branch.
                    iFilialeNr    =  0;
                    strFilialeName       =  "";
                    strMerchantID =  "";
                    strGTIN       =  "";
                    iBestand              =  iLieferant.Value.Bestand;

                    schreibeCSV_Zeile(ref sw, iLieferantNr, strLieferantName, iFilialeNr, strFilialeName, strMerchantID, strGTIN, iBestand);

                    foreach (System.Collections.Generic.KeyValuePair<int, AI_CSVArendicom_Bestand_Filiale> iFiliale in iLieferant.Value.ListeBestandFiliale)
                    {
                        iFilialeNr =  iFiliale.Value.FilialeNr;
                        strFilialeName     =  iFiliale.Value.FilialeName;
                        strMerchantID =  iFiliale.Value.MerchantID;
                        // An empty GTIN makes schreibeCSV_Zeile print this as the branch sum row
                        // rather than as an article row.
                        strGTIN       =  "";
                        iBestand              =  iFiliale.Value.Bestand;

                        schreibeCSV_Zeile(ref sw, iLieferantNr, strLieferantName, iFilialeNr, strFilialeName, strMerchantID, strGTIN, iBestand);

                        // GTIN rows come last in each branch, in the order of the list's default
                        // string comparer, not numeric order, so "100" comes before "20".
                        foreach (System.Collections.Generic.KeyValuePair<string, int> iGTIN in iFiliale.Value.ListeBestandGTIN)
                        {
                            strGTIN       =  iGTIN.Key;
                            iBestand              =  iGTIN.Value;

                            schreibeCSV_Zeile(ref sw, iLieferantNr, strLieferantName, iFilialeNr, strFilialeName, strMerchantID, strGTIN, iBestand);
                        }
                    }
                }
            }
            catch (System.Exception e)
            {
                // Logs the full exception text. The method then returns normally, so the caller
                // cannot tell that the export stopped early.
                DBCode.Write_Prot("Fehler bei CSV-Export Arendicom:\r\n " + e.ToString(), strProtokolldatei, true);
            }
        }

        /// <summary>
        /// The layout is chosen from the values alone. A supplier number of 0 or below gives the
        /// grand-total row, a branch number of 0 or below gives the supplier sum row, and an empty
        /// GTIN gives the branch sum row. Supplier and branch numbers must therefore be positive
        /// for their rows to print as detail rows.
        /// </summary>
        private void schreibeCSV_Zeile(ref System.IO.StreamWriter sw, int iLieferantNr, string strLieferantName,int iFilialeNr, string strFilialeName, 
                                       string strMerchantID, string strGTIN, int iBestand)
        {
            // Fields 0 and 3 are quoted by the pattern itself, but fields 1, 2 and 4 are not,
            // which is why the literals passed for them carry their own quotes. The integer stock
            // is printed with three decimals using the current culture: 17 becomes 17.000 or
            // 17,000.
            string strZeile = "\"{0}\";{1};{2};\"{3}\";{4};{5:####0.000}";

            if (iLieferantNr > 0)
            {
                if (iFilialeNr > 0)
                {
                    if (strGTIN != string.Empty)
                    {
                        sw.WriteLine(string.Format(strZeile, strLieferantName, iLieferantNr, strMerchantID, strFilialeName, strGTIN, iBestand));
                    }
                    else
                    {
                        // For supplier 12 "Nord", MerchantID M7, branch "Mitte" with a total of 9,
                        // this writes "Nord";12;M7;"Mitte";"Summe";9.000, with the decimal
                        // separator set by the culture.
                        sw.WriteLine(string.Format(strZeile, strLieferantName, iLieferantNr, strMerchantID, strFilialeName, "\"Summe\"", iBestand));
                    }
                }
                else
                {
                    // For supplier 12 "Nord" with a total of 17, this writes
                    // "Nord";12;"Summe";"";"";17.000. The empty branch name still appears as ""
                    // because the pattern quotes field 3.
                    sw.WriteLine(string.Format(strZeile, strLieferantName, iLieferantNr, "\"Summe\"", "", "\"\"", iBestand));
                }
            }
            else
            {
                // Writes "Endsumme";"";"";"";"" followed by the grand total, with every key column
                // an empty quoted string.
                sw.WriteLine(string.Format(strZeile, "Endsumme", "\"\"", "\"\"", "", "\"\"", iBestand));
            }
        }
        #endregion Methoden //
    }

    /// <summary>
    /// Second level: one supplier, with its running total and its branches keyed by branch number.
    /// </summary>
    public class AI_CSVArendicom_Bestand_Lieferant
    {
        // --------------------------------------------------------------------------
        #region Private Attribute
        // --------------------------------------------------------------------------
        private int                                               m_iLieferantNr;
        private string                                            m_strLieferantName;
        private int                                               m_iBestand;
        private System.Collections.Generic.SortedList <int, AI_CSVArendicom_Bestand_Filiale> m_slistListeBestandFiliale;
        #endregion Private Attribute //

        // --------------------------------------------------------------------------
        #region Construktor
        // --------------------------------------------------------------------------
        public AI_CSVArendicom_Bestand_Lieferant(int iLieferantNr, string strLieferantName)
        {
            m_iLieferantNr   = iLieferantNr;
            m_strLieferantName       = strLieferantName;
            m_iBestand       = 0;
            m_slistListeBestandFiliale = new System.Collections.Generic.SortedList<int, AI_CSVArendicom_Bestand_Filiale>();
        }
        #endregion Construktor //

        // --------------------------------------------------------------------------
        #region Set/Get
        // --------------------------------------------------------------------------
        public int                                              LieferantNr { get { return m_iLieferantNr; } }
        public string                                           LieferantName      { get { return m_strLieferantName; } }
        public int                                              Bestand  { get { return m_iBestand; } }
        public System.Collections.Generic.SortedList<int, AI_CSVArendicom_Bestand_Filiale> ListeBestandFiliale{ get { return m_slistListeBestandFiliale; } }
        #endregion Get/Set //

        // --------------------------------------------------------------------------
        #region Methoden
        // --------------------------------------------------------------------------
        public void addiereBestand(int iFilialeNr, string strFilialeName, string strMerchantID, string strGTIN, int iBestand)
        {
            m_iBestand += iBestand;

            if (!m_slistListeBestandFiliale.ContainsKey(iFilialeNr))
            {
                // Branch name and MerchantID come from the first call for that branch number, and
                // later differing values are ignored.
                m_slistListeBestandFiliale.Add(iFilialeNr, new AI_CSVArendicom_Bestand_Filiale(iFilialeNr, strFilialeName, strMerchantID));
            }

            m_slistListeBestandFiliale[iFilialeNr].addiereBestand(strGTIN, iBestand);
        }
        #endregion Methoden //
    }

    public class AI_CSVArendicom_Bestand_Filiale
    {
        // --------------------------------------------------------------------------
        #region Private Attribute
        // --------------------------------------------------------------------------
        private int                                         m_iFilialeNr;
        private string                                      m_strFilialeName;
        private string                                      m_strMerchantID;
        private int                                         m_iBestand;
        /// <summary>
        /// A null GTIN makes ContainsKey throw ArgumentNullException. Nothing on the adding path
        /// catches it, so it reaches the caller of the root addiereBestand.
        /// </summary>
        private System.Collections.Generic.SortedList <string, int> m_slistListeBestandGTIN;
        #endregion Private Attribute //

        // --------------------------------------------------------------------------
        #region Construktor
        // --------------------------------------------------------------------------
        public AI_CSVArendicom_Bestand_Filiale(int iFilialeNr, string strFilialeName, string strMerchantID)
        {
            m_iFilialeNr    = iFilialeNr;
            m_strFilialeName      = strFilialeName;
            m_strMerchantID = strMerchantID;
            m_iBestand      = 0;
            m_slistListeBestandGTIN = new System.Collections.Generic.SortedList<string, int>();
        }
        #endregion Construktor //

        // --------------------------------------------------------------------------
        #region Set/Get
        // --------------------------------------------------------------------------
        public int                                          FilialeNr { get { return m_iFilialeNr; } }
        public string                                       FilialeName      { get { return m_strFilialeName; } }
        public string                                       MerchantID { get { return m_strMerchantID; } }
        /// <summary>
        /// Only this level's total has a setter. Assigning it replaces the sum built by
        /// addiereBestand, and the assigned value is what the branch sum row prints.
        /// </summary>
        public int                                          Bestand  { get { return m_iBestand; } set { m_iBestand = value; } }
        public System.Collections.Generic.SortedList<string, int> ListeBestandGTIN{ get { return m_slistListeBestandGTIN; } }
        #endregion Get/Set //

        // --------------------------------------------------------------------------
        #region Methoden
        // --------------------------------------------------------------------------
        public void addiereBestand(string strGTIN, int iBestand)
        {
            m_iBestand += iBestand;
            if (!m_slistListeBestandGTIN.ContainsKey(strGTIN))
            {
                // A new GTIN starts at 0 so the += below works for new and existing keys alike.
                // Calls for GTIN "400" with amounts 3 and 2 leave 5 under that key.
                m_slistListeBestandGTIN.Add(strGTIN, 0);
            }
            m_slistListeBestandGTIN[strGTIN] += iBestand;
        }
        #endregion Methoden //
    }
}
