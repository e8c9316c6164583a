/*
 * Describes one attribute mapping: which HIS attribute is fed from which import column (by number
 * and by name), and whether an existing value may be replaced or deleted. It can also carry the
 * value read for one article. A configured instance can be copied together with a concrete value.
 * The info-text, CustProp and CustProp-ID questions are answered by passing the HIS attribute name
 * to static methods of AI_ArtikelAttributeImport.
 */
namespace MiroRo.ArtikelAttributeImport
{
    /// <summary>
    /// Objekt zur Konfiguration eines Attributs.
    /// </summary>
    public class AI_ArtikelAttributeImport_Attribut
    {
        private string m_strHISAttribut = "";
        private int m_iSpalteNr = 0;
        private string m_strSpalteName = "";
        /// <summary>
        /// Both flags are kept as 1 or 0, and new instances default to replace allowed and delete
        /// not allowed.
        /// </summary>
        private int m_iErsetzen = 1;
        private int m_iLoeschen = 0;
        /// <summary>
        /// Has no initializer, so Wert is null until a value-taking constructor or the setter
        /// assigns it.
        /// </summary>
        private string m_strWert;

        public AI_ArtikelAttributeImport_Attribut()
        {

        }

        public AI_ArtikelAttributeImport_Attribut(string strHISAttribut, int iSpalteNr, string strSpalteName, bool bErsetzen, bool bLoeschen)
        {
            HISAttribut = strHISAttribut;
            SpalteNr = iSpalteNr;
            SpalteName = strSpalteName;
            Ersetzen = bErsetzen;
            Loeschen = bLoeschen;
        }

        /// <summary>
        /// Only the column name and the value are set here; HISAttribut stays "", SpalteNr stays 0,
        /// and the flags keep their defaults of replace on and delete off.
        /// </summary>
        public AI_ArtikelAttributeImport_Attribut(string strSpalteName, string strWert)
        {
            SpalteName = strSpalteName;
            Wert = strWert;
        }

        /// <summary>
        /// Copies all five configuration fields from the given attribute and adds the value, so a
        /// configured mapping can carry one row's value without the template object itself being
        /// changed.
        /// </summary>
        public AI_ArtikelAttributeImport_Attribut(string strWert, AI_ArtikelAttributeImport_Attribut oAttribut)
        {
            HISAttribut = oAttribut.HISAttribut;
            SpalteNr = oAttribut.SpalteNr;
            SpalteName = oAttribut.SpalteName;
            Ersetzen = oAttribut.Ersetzen;
            Loeschen = oAttribut.Loeschen;
            Wert = strWert;
        }

        public string HISAttribut
        {
            get
            {
                return m_strHISAttribut;
            }
            set
            {
                m_strHISAttribut = value;
            }
        }

        public int SpalteNr
        {
            get
            {
                return m_iSpalteNr;
            }
            set
            {
                m_iSpalteNr = value;
            }
        }

        public string SpalteName
        {
            get
            {
                return m_strSpalteName;
            }
            set
            {
                m_strSpalteName = value;
            }
        }

        public bool Ersetzen
        {
            get
            {
                // True only when the stored int is exactly 1; the setter never writes anything
                // other than 1 or 0.
                return m_iErsetzen == 1;
            }
            set
            {
                m_iErsetzen = value ? 1 : 0;
            }
        }

        public bool Loeschen
        {
            get
            {
                return m_iLoeschen == 1;
            }
            set
            {
                m_iLoeschen = value ? 1 : 0;
            }
        }

        public string Wert
        {
            get
            {
                return m_strWert;
            }
            set
            {
                m_strWert = value;
            }
        }

        public string getInfotext()
        {
            return AI_ArtikelAttributeImport.getAttributInfotext(m_strHISAttribut);
        }

        /// <summary>
        /// Liefert info ob das Attribut ein Custprop Attribut ist
        /// </summary>
        public bool istCustPropAttribut()
        {
            return AI_ArtikelAttributeImport.istCustPropAttribut(m_strHISAttribut);
        }
        /// <summary>
        /// Liefert die CustPropID, falls das Attribut ein CustProp ist. Bei benutzerdefinierten Attributen kann die
        /// ID/Nr ausgelesen  werden.
        /// </summary>
        public string getCustPropID()
        {
            return AI_ArtikelAttributeImport.getCustPropID(m_strHISAttribut);
        }
    }
}
