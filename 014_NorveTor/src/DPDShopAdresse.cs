namespace NorveTor
{
    public class DPDShopAdresse
    {




        
        /// <summary>
        /// These private fields hold example values and are not read anywhere in this class.
        /// </summary>
        private string Country = "DEU";     // e.g. ISO 3166 "DEU"
        private string ZipCode = "12345";    // e.g. valid zip code of country
        private string City = "Musterstadt";      // e.g. city that is valid within the zip code
        private string Street = "Musterstr.";   // e.g. street that is valid within the city and/or the zip code

        private string HouseNo = "1";
    }
}
