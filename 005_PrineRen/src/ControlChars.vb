''' <summary>
''' The control characters this library names. It stands in for Visual Basic's ControlChars inside
''' the assembly (which has no Escape), so it holds every member the files use.
''' </summary>
Public NotInheritable Class ControlChars
    Public Const Escape As Char = ChrW(27)
    Public Const NullChar As Char = ChrW(0)
    Public Const Cr As Char = ChrW(13)
    Public Const Lf As Char = ChrW(10)

    Private Sub New()
    End Sub
End Class
