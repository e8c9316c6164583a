namespace NorveTor
{
    /// <summary>
    /// Kind of receiver address. Empfängeradresse and Parcelshop are the names 011 uses.
    /// </summary>
    public enum AdressTypEnum
    {
        Adresse,
        Packstation,
        ParcelShop,
        Postfiliale,
        Empfängeradresse = Adresse,
        Parcelshop = ParcelShop
    }
}
