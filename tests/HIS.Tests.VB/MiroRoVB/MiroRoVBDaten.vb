''' <summary>
''' The data 012's tests run on: the data set of data/make_data.py in a new folder in temp, made
''' the current directory (netz.mem there names DBF/), rows added through 003's DBDatei; the C#
''' MiroRo's cached lists dropped before and after.
''' </summary>
Friend Module MiroRoVBDaten

    Friend Function NeuerDatenbestand(<Runtime.CompilerServices.CallerFilePath> Optional src As String = "") As String
        Dim strOrdner = Path.Combine(Path.GetTempPath(), "miroro-vb-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strOrdner)
        Dim p = Process.Start(New ProcessStartInfo("python3", """" & Path.Combine(Path.GetDirectoryName(src), "..", "..", "..", "data", "make_data.py") & """ " & strOrdner) With {.UseShellExecute = False})
        p.WaitForExit()
        Assert.Equal(0, p.ExitCode)
        Directory.SetCurrentDirectory(strOrdner)
        MiroRo.Collections.AI_CollectionsBase.TerminateGlobalCollections()
        Return strOrdner
    End Function

    Friend Sub LoescheDatenbestand(strOrdner As String)
        MiroRo.Collections.AI_CollectionsBase.TerminateGlobalCollections()
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Directory.Delete(strOrdner, True)
    End Sub

    ''' <summary>Appends a record to a table of the DBF folder; werte as field, value, field, value ...</summary>
    Friend Sub NeuerSatz(strTabelle As String, ParamArray werte As Object())
        Using db As New TaldeVik.DBDatei(strTabelle)
            Assert.True(db.isValid())
            db.NeuAppend()
            For i = 0 To werte.Length - 1 Step 2
                If TypeOf werte(i + 1) Is Date Then
                    db.PutDatum(CStr(werte(i)), CDate(werte(i + 1)))
                Else
                    db.Put(CStr(werte(i)), CStr(werte(i + 1)))
                End If
            Next
            db.SchreibeAZ()
            db.close()
        End Using
    End Sub
End Module
