Namespace HIS
    ''' <summary>
    ''' Return codes of CHISDatenbank.SucheRC (the engine's seek): the key found, the next greater
    ''' key found, or none greater (end of file). The sibling classes compare with 0, 2 and 3.
    ''' </summary>
    Public Enum DatenbankRC As Integer
        Gefunden = 0
        GefundenFast = 2
        GefundenNichtExakt = 3
    End Enum
End Namespace
