/*
 * Carries descriptive metadata for one HIS attribute: a help text and whether its value may be
 * replaced, may be deleted, or is of the custom-property (CustProp) kind. The three yes/no traits
 * are stored as 1/0 ints behind bool properties.
 */
namespace MiroRo.ArtikelAttributeImport
{
    /// <summary>
    /// Objekt zur Info über ein Attribut.
    /// </summary>
    public class AI_ArtikelAttributeImport_AttributInfo
    {
        private string m_strHISAttribut = "";
        private string m_strInfotext = "";
        /// <summary>
        /// With these defaults a new info object is replaceable, not deletable and not a CustProp,
        /// and its name and text are empty.
        /// </summary>
        private int m_iIstErsetzbar = 1;
        private int m_iIstLoeschbar = 0;
        private int m_iIstCustProp = 0;

        public AI_ArtikelAttributeImport_AttributInfo()
        {

        }

        /// <summary>
        /// Sets each field through its property, so the bools are turned into 1 or 0 on the way in.
        /// </summary>
        public AI_ArtikelAttributeImport_AttributInfo(string strHISAttribut, string strInfotext, bool bIstErsetzbar, bool bIstLoeschbar, bool bIstCustProp)
        {
            HISAttribut = strHISAttribut;
            Infotext = strInfotext;
            IstErsetzbar = bIstErsetzbar;
            IstLoeschbar = bIstLoeschbar;
            IstCustProp = bIstCustProp;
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

        public string Infotext
        {
            get
            {
                return m_strInfotext;
            }
            set
            {
                m_strInfotext = value;
            }
        }

        public bool IstErsetzbar
        {
            get
            {
                // Reports true only for a stored 1; the setter never writes anything other than 1
                // or 0.
                return m_iIstErsetzbar == 1;
            }
            set
            {
                m_iIstErsetzbar = value ? 1 : 0;
            }
        }

        public bool IstLoeschbar
        {
            get
            {
                return m_iIstLoeschbar == 1;
            }
            set
            {
                m_iIstLoeschbar = value ? 1 : 0;
            }
        }

        public bool IstCustProp
        {
            get
            {
                return m_iIstCustProp == 1;
            }
            set
            {
                m_iIstCustProp = value ? 1 : 0;
            }
        }
    }
}
