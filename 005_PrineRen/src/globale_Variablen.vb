''' <summary>
''' Globals of the register library: the CodeBase handle (set by DSFinVK.initCodeBase), the handle
''' that library created itself (deinitCodeBase releases only that one), and the data folder the
''' tables and the dictionary are read from when a caller names none.
''' </summary>
Public Module globale_Variablen
    Public cb As Integer
    Public cbinit As Integer
    ''' <summary>Empty until a caller sets it: IndicesAusDictioLesen calls EndsWith on it.</summary>
    Public cgDateiPfad As String = ""
End Module
