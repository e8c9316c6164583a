/*
 * Holds one discount on a till sale as a kind, an integer reason code and a double amount. All
 * three are set together by the single constructor and are only read through the properties. The
 * fields are protected, so derived classes can still change them.
 */
namespace MiroRo.BackOffice
{
    public class AI_KasseVerkaufRabatt
    {
        #region Enumeration
        /// <summary>
        /// Rabatt-Art
        /// </summary>
        public enum RabattArt
        {
            ///<summary>HIS-Reduzierung</summary>     
            HISReduzierung = 1,
            ///<summary>Personal-Rabatt</summary>
            Personalrabatt = 2,
            ///<summary>Kunden-Rabatt</summary>
            Kundenrabatt = 3,
            ///<summary>Sonderpreis</summary>
            SonderpreisKasse = 4
        }
        #endregion

        protected RabattArt m_iArt;
        protected int m_iGrund;
        protected double m_dBetrag;



        /// <summary>
        /// Stores the arguments as given without any checks, so a zero or negative amount and any
        /// reason code are accepted.
        /// </summary>
        public AI_KasseVerkaufRabatt(RabattArt Art, int Grund, double Betrag)
        {
            this.m_iArt = Art;
            this.m_iGrund = Grund;
            this.m_dBetrag = Betrag;
        }

        #region Properties
        public RabattArt Art
        {
            get { return this.m_iArt; }
        }


        public int Grund
        {
            get { return m_iGrund; }
        }


        public double Betrag
        {
            get { return m_dBetrag; }
        }
        #endregion
    }
}
