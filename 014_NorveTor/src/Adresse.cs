/*
 * Plain data holder for one postal and contact address. Every string field starts as an empty
 * string except Geschlecht, so a field is null only if a caller assigns null. DHLRetoure reads it
 * to build the sender of a return order.
 */
using System;

namespace NorveTor
{
    public class Adresse
    {
        public AdressTypEnum AdressTyp;
        public string AdressID = String.Empty;
        public string Firma = String.Empty;
        public string Anrede = String.Empty;
        /// <summary>
        /// Defaults to the text "none" rather than empty.
        /// </summary>
        public string Geschlecht = "none";
        public string Name = String.Empty;
        public string Vorname = String.Empty;
        public string Strasse = String.Empty;
        public string Hausnummer = String.Empty;
        public string PLZ = String.Empty;
        public string Ort = String.Empty;
        public string LKZ = String.Empty;
        public string Bundesland = String.Empty;
        public string Ansprechpartner = String.Empty;
        public string EmailAdresse = String.Empty;
        public string Telefonnummer = String.Empty;
        public string Postnummer = String.Empty;
        /// <summary>
        /// In a return order this goes to name2, or to name3 when name2 already holds the person's
        /// name.
        /// </summary>
        public string Adresszusatz = String.Empty;
        public string LandesISOCodeAlpha3 = String.Empty;
        public string LandesNameInternational = String.Empty;

        public Adresse()
        {
        }
    }
}
