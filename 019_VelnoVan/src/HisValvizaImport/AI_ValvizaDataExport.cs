/*
 * Holds the list of shop articles for one export together with a boolean update flag.
 */
using System.Xml.Serialization;
using System.Collections.Generic;


namespace HisValvizaImport
    {
    public class AI_ValvizaDataExport
        {
        public AI_ValvizaDataExport()
            {
            }

        public List<AI_ValvizaShopArtikel> ShopArtikel = new List<AI_ValvizaShopArtikel>();

        public bool bUpdate = false;
        }
    }
