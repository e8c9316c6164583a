/*
 * Holds the criteria for a selection and the rows it returns. AuswahlFilter carries the selection
 * settings: the flags for done and not done, a customer mode with a customer number, a time-range
 * mode with from, to and since dates, and a branch mode with a list of branches in AI_StringCol.
 * The Zeitraum, Filiale and Kundendaten enums list numeric values for those modes, but the mode
 * properties are plain ints. AuswahlDBData holds one result row as public fields. AI_StringCol is
 * a string-only list built on CollectionBase.
 */
using System;

namespace MiroRo.KundAuswahl
{
    public class AuswahlFilter
    {
        /// <summary>
        /// Both flags are independent and each defaults to false, so nothing here stops both being
        /// set or both cleared.
        /// </summary>
        private bool m_bErledigt;
        private bool m_bUnerledigt;
        /// <summary>
        /// The customer mode is a plain int and not Kundendaten, so any integer can be stored here
        /// without a check.
        /// </summary>
        private int m_iAuswahlKunde;
        private string m_strKundenNr;
        private int m_iAuswahlZeitraum;
        /// <summary>
        /// The three dates default to DateTime.MinValue until they are set.
        /// </summary>
        private DateTime m_dtZRVon;
        private DateTime m_dtZRBis;
        private DateTime m_dtZRSeit;
        private int m_iAuswahlFiliale;
        /// <summary>
        /// This field has no access modifier, so it is private. It stays null until a collection is
        /// assigned, because the constructor creates none.
        /// </summary>
        AI_StringCol m_strcFilialen;

        public bool bErledigt
        {
            get { return m_bErledigt; }
            set { m_bErledigt = value; }
        }
        public bool bUnerledigt
        {
            get { return m_bUnerledigt; }
            set { m_bUnerledigt = value; }
        }
        public int iAuswahlZeitraum
        {
            get { return m_iAuswahlZeitraum; }
            set { m_iAuswahlZeitraum = value; }
        }
        public DateTime dtZRVon
        {
            get { return m_dtZRVon; }
            set { m_dtZRVon = value; }
        }
        public DateTime dtZRBis
        {
            get { return m_dtZRBis; }
            set { m_dtZRBis = value; }
        }
        public DateTime dtZRSeit
        {
            get { return m_dtZRSeit; }
            set { m_dtZRSeit = value; }
        }
        public int iAuswahlFiliale
        {
            get { return m_iAuswahlFiliale; }
            set { m_iAuswahlFiliale = value; }
        }
        public AI_StringCol strcFilialen
        {
            get { return m_strcFilialen; }
            set { m_strcFilialen = value; }
        }
        public int iAuswahlKunde
        {
            get { return m_iAuswahlKunde; }
            set { m_iAuswahlKunde = value; }
        }
        public string strKundenNr
        {
            get { return m_strKundenNr; }
            set { m_strKundenNr = value; }
        }

        /// <summary>
        /// Using these values with the int properties needs an explicit cast, for example
        /// (int)Zeitraum.Seit gives 2.
        /// </summary>
        public enum Zeitraum
        {
            Alle = 0,
            VonBis = 1,
            Seit = 2
        }
        public enum Filiale
        {
            Alle = 0,
            Auswahl = 1
        }
        public enum Kundendaten
        {
            Alle = 0,
            Auswahl = 1
        }

        /// <summary>
        /// All fields keep their defaults here: false, 0, null or DateTime.MinValue.
        /// </summary>
        public AuswahlFilter()
        {
        }
    }
    /// <summary>
    /// Each field is a public field with no validation, so strings start as null and numbers as 0.
    /// </summary>
    public class AuswahlDBData
    {
        public string strNummer;            // Nummer
        public string strPosition;          // Position
        public int iArt;                    // Art
        public string strFiliale;          // Filiale
        public string strKasse;            // Kasse
        public DateTime dtDatum;           // Datum
        public string strKundenNr;         // Kundennummer
        public string strKundenName;         // Kundenname
        public int iStatus;                 // Status
        public string strArtikelnummer;    // Artikelnummer
        public string strGroesse;          // Groesse
        public int iMenge;                  // Menge
        public double dIstPreis;            // Ist
        public double dSollPreis;           // Soll
        /// <summary>
        /// The change date and change time are kept as strings, unlike dtDatum, so no parsing or
        /// range check happens here.
        /// </summary>
        public string strAenderungsdatum;  // Aenderungsdatum
        public string strAenderungszeit;   // Aenderungszeit
        public string strIArtNr;           // IArtNr
        public string strBestellnummer;    // Bestellnummer
        public string strBestellposition;  // Bestellposition
        public string strPersonalnummmer;  // Personalnummer
        public int iSatzNr;                 // Satznummer
        public string strMandant;          // Mandant

        public AuswahlDBData()
        {
        }
    }
    public class AI_StringCol : System.Collections.CollectionBase
    {
        // Called to add an item to the collection
        public int Add(String value)
        {
            // Returns the zero-based index of the new item, and duplicates are accepted.
            return (List.Add(value));
        }

        // Called to retrieve the index of an item in the collection
        public int IndexOf(String value)
        {
            // Returns -1 when the value is absent, and matches by string equality, not by
            // reference.
            return (List.IndexOf(value));
        }

        // Called to insert an item in the collection
        public void Insert(int index, String value)
        {
            List.Insert(index, (Object)value);
        }

        // Called to remove an item from the collection
        public void Remove(String value)
        {
            List.Remove((Object)value);
        }

        // Called to determine if the collection contains a specific item
        public Boolean Contains(String value)
        {
            return List.Contains((Object)value);
        }

        // Called when the collection is about to be modified
        protected override void OnInsert(Int32 index, Object value)
        {
            // This is an exact type test, and since string is sealed it accepts only real strings.
            if (value.GetType() != System.Type.GetType("System.String"))
                throw new ArgumentException("value must be of type String.", "value");
        }

        // Called when the collection is about to be modified
        protected override void OnRemove(Int32 index, Object value)
        {
            if (value.GetType() != System.Type.GetType("System.String"))
                throw new ArgumentException("value must be of type String.", "value");
        }

        // Called when the collection is about to be modified
        protected override void OnSet(Int32 index, Object oldValue, Object
           newValue)
        {
            if (newValue.GetType() != System.Type.GetType("System.String"))
                throw new ArgumentException("newValue must be of type String.",
                   "newValue");
        }

        // Called when the collection is about to be modified
        protected override void OnValidate(Object value)
        {
            // CollectionBase calls OnValidate before the insert, remove and set hooks, so a null
            // value fails at value.GetType() with NullReferenceException rather than
            // ArgumentException.
            if (value.GetType() != System.Type.GetType("System.String"))
                throw new ArgumentException("value must be of type String.");
        }
        public string this[int iIndex]
        {
            // The getter casts the stored object back to string. An index outside 0 to Count-1
            // throws ArgumentOutOfRangeException.
            get { return ((string)List[iIndex]); }
            // The setter goes through OnValidate and OnSet, so a null value fails here too.
            set { List[iIndex] = value; }
        }
    }
}
