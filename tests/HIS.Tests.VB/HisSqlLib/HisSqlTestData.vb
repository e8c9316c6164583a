' Test data for the HisSqlLib tests: a data folder with netz.ini and the global INI that point at
' the test servers (environment HIS_MARIADB_* / HIS_PG_*, defaults as in start-servers.sh), and
' dBase tables written byte by byte.
Friend Module HisSqlTestData
    ''' <summary>The data folders made so far; the tests delete them.</summary>
    Friend ReadOnly Ordner As New List(Of String)

    Friend Function Env(name As String, def As String) As String
        Dim v = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(v), def, v)
    End Function

    ''' <summary>Host, port, database, user, password of the test server of that type.</summary>
    Friend Function ServerOf(typ As HisSqlLib.HisConnection.DBType) As String()
        Dim p = If(typ = HisSqlLib.HisConnection.DBType.MariaDB, "HIS_MARIADB_", "HIS_PG_")
        Return {Env(p & "HOST", "127.0.0.1"), Env(p & "PORT", If(typ = HisSqlLib.HisConnection.DBType.MariaDB, "3306", "5432")),
                Env(p & "DB", "hissqllib"), Env(p & "USER", "hissql"), Env(p & "PASSWORD", "hissql")}
    End Function

    ''' <summary>
    ''' New data folder, made the current directory: netz.ini ([ini] global, [Verzeichnisse]
    ''' Dateien) and global.ini with the server section HISDB (password encrypted), the
    ''' sqlstatements of the repository's data folder.
    ''' </summary>
    Friend Function NewDataFolder(typ As HisSqlLib.HisConnection.DBType, Optional password As String = Nothing, <System.Runtime.CompilerServices.CallerFilePath> Optional src As String = "") As String
        Dim dir = Path.Combine(Path.GetTempPath(), "hissql-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Ordner.Add(dir)
        Dim s = ServerOf(typ)
        File.WriteAllText(Path.Combine(dir, "netz.ini"), "[ini]" & vbCrLf & "global=" & Path.Combine(dir, "global.ini") & vbCrLf &
                          "[Verzeichnisse]" & vbCrLf & "Dateien=" & dir & vbCrLf)
        File.WriteAllText(Path.Combine(dir, "global.ini"), "[SQLServer]" & vbCrLf & "ServerHis=HISDB" & vbCrLf & "ServerList=HISDB" & vbCrLf &
                          "[HISDB]" & vbCrLf & "DBTyp=" & CInt(typ) & vbCrLf & "Server=" & s(0) & vbCrLf & "Port=" & s(1) & vbCrLf &
                          "Database=" & s(2) & vbCrLf & "Login=1" & vbCrLf & "User=" & s(3) & vbCrLf &
                          "Password=" & HisSqlLib.QuaneNex.Verschluesselung(If(password, s(4))) & vbCrLf)
        Dim repo = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(src), "..", "..", ".."))
        For Each f In Directory.GetFiles(Path.Combine(repo, "data", "sqlstatements"), "*", SearchOption.AllDirectories)
            Dim ziel = Path.Combine(dir, f.Substring(repo.Length + 6))
            Directory.CreateDirectory(Path.GetDirectoryName(ziel))
            File.Copy(f, ziel)
        Next
        Directory.SetCurrentDirectory(dir)
        Return dir
    End Function

    ''' <summary>Connection as the program makes it: netz.ini -> global INI -> server section.</summary>
    Friend Function Connect(typ As HisSqlLib.HisConnection.DBType) As HisSqlLib.HisConnection
        NewDataFolder(typ)
        Return New HisSqlLib.HisConnection(True, True)
    End Function

    Friend Function Scalar(con As HisSqlLib.HisConnection, sql As String) As Object
        Using cmd As New HisSqlLib.HisCommand(con, sql)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Runs aktion, closing each message box it opens; gives how many it closed.</summary>
    Friend Function MeldungenGeschlossen(aktion As Action) As Integer
        Dim anzahl = 0
        Using t As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().Where(Function(x) x.Visible AndAlso x.GetType().Name = "MessageBoxForm").ToList()
                                       anzahl += 1
                                       f.Close()
                                   Next
                               End Sub
            t.Start()
            aktion()
        End Using
        Return anzahl
    End Function

    Friend Sub Exec(con As HisSqlLib.HisConnection, sql As String)
        Using cmd As New HisSqlLib.HisCommand(con, sql)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Writes a dBase III table; fields as "NAME TYPE LEN DEC", values as text ("" = blank). Memo
    ''' text goes into the .dbt beside it.
    ''' </summary>
    Friend Sub WriteDbf(fileName As String, fields As String(), ParamArray rows As String()())
        Dim defs = fields.Select(Function(f) f.Split(" "c)).ToArray()
        Dim latin1 = Text.Encoding.GetEncoding(28591)
        Dim dbt As New MemoryStream()
        dbt.SetLength(512)
        Dim ms As New MemoryStream()
        Dim w As New BinaryWriter(ms)
        w.Write(CByte(If(defs.Any(Function(d) d(1) = "M"), &H83, 3))) : w.Write(New Byte() {124, 1, 1}) : w.Write(rows.Length)
        w.Write(CShort(32 * defs.Length + 33)) : w.Write(CShort(1 + defs.Sum(Function(d) CInt(d(2))))) : w.Write(New Byte(19) {})
        For Each d In defs
            w.Write(latin1.GetBytes(d(0).PadRight(11, ChrW(0)))) : w.Write(CByte(AscW(d(1)))) : w.Write(New Byte(3) {})
            w.Write(CByte(d(2))) : w.Write(CByte(d(3))) : w.Write(New Byte(13) {})
        Next
        w.Write(CByte(13))
        For Each r In rows
            w.Write(CByte(32))
            For i = 0 To defs.Length - 1
                Dim v = r(i)
                If defs(i)(1) = "M" AndAlso v <> "" Then
                    Dim block = dbt.Length \ 512
                    dbt.Position = dbt.Length
                    dbt.Write(latin1.GetBytes(v & ChrW(26) & ChrW(26)), 0, v.Length + 2)
                    dbt.SetLength(((dbt.Length + 511) \ 512) * 512)
                    v = block.ToString()
                End If
                w.Write(latin1.GetBytes(If(defs(i)(1) = "N" OrElse defs(i)(1) = "M", v.PadLeft(CInt(defs(i)(2))), v.PadRight(CInt(defs(i)(2))))))
            Next
        Next
        w.Write(CByte(26))
        File.WriteAllBytes(fileName, ms.ToArray())
        If defs.Any(Function(d) d(1) = "M") Then
            dbt.Position = 0
            dbt.Write(BitConverter.GetBytes(CInt(dbt.Length \ 512)), 0, 4)
            File.WriteAllBytes(Path.ChangeExtension(fileName, ".dbt"), dbt.ToArray())
        End If
    End Sub
End Module
