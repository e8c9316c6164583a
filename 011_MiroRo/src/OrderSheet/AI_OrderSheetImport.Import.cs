using System;
using System.Collections.Generic;

using HISForm.Tools;

namespace MiroRo.OrderSheet
{
    public partial class AI_OrderSheetImport
    {
        /// <summary>
        /// Imports one order sheet: articles, sizes, price groups (PreisAnlegen) and the client's
        /// order data, restricted to the articles of listIArtNr when it is given. The sheet's file
        /// format is not shown by the code.
        /// </summary>
        public static void importOrderSheet(string strFileName, List<string> listIArtNr, ref List<AI_OrderSheetImportStatus> listImportStatus, ref AI_WaitForm wait)
        {
            throw new NotImplementedException("AI_OrderSheetImport.importOrderSheet");
        }
    }

    /// <summary>
    /// The result of importing one order sheet.
    /// </summary>
    public class AI_OrderSheetImportStatus
    {
    }

    /// <summary>
    /// Settings of the order-sheet import (HISOrderSheetImport.ini in the user folder): the texts
    /// of discounts 1 to 9 every imported price group gets ([Rabatt] RabTxt1 ... RabTxt9).
    /// </summary>
    public class AI_OrderSheetImportSettings
    {
        private string m_strIniDatei = "";
        private string[] m_strRabTxt = new string[9];

        public AI_OrderSheetImportSettings(string strIniDatei)
        {
            m_strIniDatei = strIniDatei;
            for (int i = 0; i < m_strRabTxt.Length; i++)
            {
                m_strRabTxt[i] = string.Empty;
            }
        }

        /// <summary>
        /// Without the file all texts stay empty.
        /// </summary>
        public void leseINI()
        {
            if (m_strIniDatei == string.Empty || !System.IO.File.Exists(m_strIniDatei))
            {
                return;
            }
            for (int i = 0; i < m_strRabTxt.Length; i++)
            {
                m_strRabTxt[i] = MiroRoNET.GetIni("Rabatt", string.Format("RabTxt{0}", i + 1), string.Empty, m_strIniDatei);
            }
        }

        /// <summary>
        /// Text of discount iNr (1 to 9).
        /// </summary>
        public string getRabTxt(int iNr)
        {
            return m_strRabTxt[iNr - 1];
        }
    }
}
