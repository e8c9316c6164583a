namespace VelnoVan
{
    /// <summary>
    /// Result of the picture and trigger steps of the shop export; callers compare the values
    /// (below NichtGefunden is an error, Ok is 1 as the other steps return it).
    /// </summary>
    public enum Return
    {
        Fehler = -1,
        NichtGefunden = 0,
        Ok = 1
    }
}
