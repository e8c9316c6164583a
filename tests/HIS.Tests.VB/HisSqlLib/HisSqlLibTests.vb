' HisSqlLib (016) jobs against MariaDB and PostgreSQL (start-servers.sh). The tests change
' the current directory, as the program's netz.ini lookup needs: collection "CurrentDirectory".
<Collection("CurrentDirectory")>
Public Class HisSqlLibTests
    Implements IDisposable
    ''' <summary>
    ''' VB attribute arguments must be constant expressions, so these constants let the enum values
    ''' be passed to InlineData.
    ''' </summary>
    Const MariaDB = HisSqlLib.HisConnection.DBType.MariaDB
    Const Postgres = HisSqlLib.HisConnection.DBType.Postgres

    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterwards, so this runs after
    ''' every test, including ones that call NewDataFolder directly.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The current directory is moved to the temp folder first, because Windows refuses to
        ' delete a folder that is a process's current directory.
        Directory.SetCurrentDirectory(Path.GetTempPath())
        ' Ordner is a module-wide list shared by all tests; it is cleared after deleting so the
        ' next test never tries to delete a folder that is already gone.
        Ordner.ForEach(Sub(o) Directory.Delete(o, True))
        Ordner.Clear()
    End Sub

    ''' <summary>
    ''' Each theory runs once per server type.
    ''' </summary>
    <Theory, InlineData(MariaDB), InlineData(Postgres)>
    Public Sub S1_OpensFromNetzIniAndFromHisServer(typ As HisSqlLib.HisConnection.DBType)
        ' Connect writes a fresh data folder and opens through netz.ini, then the global INI, then
        ' the HISDB section.
        Using con = Connect(typ)
            Assert.Equal(ConnectionState.Open, con.State)
        End Using
        ' This second route opens from the HISDB section itself; it is found via the current
        ' directory that Connect has just set.
        Using con As New HisSqlLib.HisConnection(New HisSqlLib.HisServer("HISDB"), True)
            Assert.Equal(ConnectionState.Open, con.State)
            ' ServerOf returns host, port, database, user and password in that order, so index 2
            ' is the database name, "hissqllib" by default.
            Assert.Equal(ServerOf(typ)(2), con.Database)
        End Using
        Dim s = ServerOf(typ)
        Using con As New HisSqlLib.HisConnection(typ, String.Format("Server={0};Port={1};Database={2};User ID={3};Password={4}", s), True)
            Assert.Equal(ConnectionState.Open, con.State)
        End Using
    End Sub

    <Theory, InlineData(MariaDB), InlineData(Postgres)>
    Public Sub S1_UnknownSectionThrows_WrongPasswordFailsOpen(typ As HisSqlLib.HisConnection.DBType)
        ' The HISDB section gets the encrypted password "falsch" instead of the real one.
        Dim dir = NewDataFolder(typ, "falsch")
        ' With a bad password the test expects no exception: the connection stays Closed and the
        ' error is kept in lastException.
        Using con As New HisSqlLib.HisConnection(True, True)
            Assert.Equal(ConnectionState.Closed, con.State)
            Assert.NotNull(con.lastException)
        End Using
        ' ServerHis now names a section that global.ini does not contain.
        File.WriteAllText(Path.Combine(dir, "global.ini"), File.ReadAllText(Path.Combine(dir, "global.ini")).Replace("ServerHis=HISDB", "ServerHis=GIBTSNICHT"))
        ' Assert.Throws checks the exact type Exception and the exact German message text.
        Assert.Equal("Unbekannter Datenbanktyp", Assert.Throws(Of Exception)(Function() New HisSqlLib.HisConnection(True, True)).Message)
    End Sub

    <Theory, InlineData(MariaDB), InlineData(Postgres)>
    Public Sub S2_CommandReaderTransaction(typ As HisSqlLib.HisConnection.DBType)
        Using con = Connect(typ)
            ' Dropping first lets the test run again against a server that kept its tables from an
            ' earlier run.
            Exec(con, "drop table if exists s2")
            Exec(con, "create table s2 (nr int, name varchar(20), datum date)")
            ' Each call inserts one row; the apostrophe in the name and the Nothing date show that
            ' parameter values need no quoting and that Nothing is stored as NULL, which is
            ' checked further down.
            Dim ins = Sub(nr As Integer, tr As HisSqlLib.HisTransaction)
                          Using cmd As New HisSqlLib.HisCommand(con, "insert into s2 (nr, name, datum) values (@nr, @name, @datum)")
                              cmd.Transaction = tr
                              cmd.Parameters.Add("@nr", nr)
                              cmd.Parameters.Add("@name", "O'Neil " & nr)
                              cmd.Parameters.Add("@datum", Nothing)
                              Assert.Equal(1, cmd.ExecuteNonQuery())
                          End Using
                      End Sub
            ' Row 1 is rolled back and row 2 committed, so exactly one row must remain.
            Using tr = con.BeginTransaction()
                ins(1, tr)
                tr.Rollback()
            End Using
            Using tr = con.BeginTransaction()
                ins(2, tr)
                tr.Commit()
            End Using
            ' count(*) comes back as a different integer type on each server, hence CLng before
            ' comparing.
            Assert.Equal(1L, CLng(Scalar(con, "select count(*) from s2")))
            Using cmd As New HisSqlLib.HisCommand(con, "select * from s2 where nr = @nr")
                cmd.Parameters.Add("@nr", 2)
                Dim r = cmd.ExecuteReader()
                Assert.True(r.read())
                Assert.Equal("O'Neil 2", r.getString("name"))
                Assert.Equal(2, r.getInt("nr"))
                Assert.True(r.IsDBNull(r.getOrdinal("datum")))
                ' The first reader is closed before the same command runs again.
                r.close()
                Using r2 = cmd.ExecuteReader()
                    Assert.True(r2.read())
                End Using
            End Using
            ' The count is unchanged after both reads, so reading left the table as it was.
            Assert.Equal(1L, CLng(Scalar(con, "select count(*) from s2")))
        End Using
    End Sub

    <Theory, InlineData(MariaDB), InlineData(Postgres)>
    Public Sub S3_InstallsHelperFunctionsWithVersionRows(typ As HisSqlLib.HisConnection.DBType)
        Using con = Connect(typ)
            Dim rows As String
            If typ = MariaDB Then
                ' The version table and every helper function are dropped so prüfeFunktionen has
                ' to install everything from scratch.
                Exec(con, "drop table if exists `his.routinen`; drop function if exists isnumeric; drop function if exists str; drop function if exists strzero;" &
                          "drop function if exists fabtrim; drop function if exists dtos; drop function if exists val; drop function if exists getColumnComment")
                rows = "select count(*) from `his.routinen`"
            Else
                ' PostgreSQL functions are overloaded, so each one is dropped with its argument
                ' types; str alone has three signatures.
                Exec(con, "drop table if exists public.routinen; drop function if exists dtos(date), str(bigint, integer), str(double precision, integer, integer)," &
                          " str(money, integer, integer), strzero(bigint, integer), strzero(double precision, integer, integer), fabtrim(text), val(text), getcolumncomment(text, text, text, text)")
                rows = "select count(*) from routinen"
            End If
            ' The second call must leave the row count unchanged, so installing twice adds no
            ' rows.
            Assert.True(con.prüfeFunktionen(), CStr(con.lastException?.ToString()))
            ' One row is expected per function name: seven on MariaDB (isnumeric, str, strzero,
            ' fabtrim, dtos, val, getColumnComment) and six on PostgreSQL, where the three str
            ' overloads share one name and there is no isnumeric.
            Assert.Equal(If(typ = MariaDB, 7L, 6L), CLng(Scalar(con, rows)))
            Assert.True(con.prüfeFunktionen(), CStr(con.lastException?.ToString()))
            Assert.Equal(If(typ = MariaDB, 7L, 6L), CLng(Scalar(con, rows)))
            Assert.Equal("20240105", Scalar(con, "select dtos(date '2024-01-05')"))
            ' The MariaDB strzero(12.5, 5, 2) gives "00012.50", a five-digit integer part plus two
            ' decimals; the PostgreSQL bigint form gives 42 zero-padded to five digits, "00042".
            Assert.Equal(If(typ = MariaDB, "00012.50", "00042"), Scalar(con, If(typ = MariaDB, "select strzero(12.5, 5, 2)", "select strzero(42::bigint, 5)")))
            ' "AB-12/3" has seven characters; dropping "-" and "/" leaves "AB123", and the
            ' expected value pads this with two spaces back to seven.
            Assert.Equal("AB123  ", Scalar(con, "select fabtrim('AB-12/3')"))
            If typ = Postgres Then
                Exec(con, "drop table if exists s3; create table s3 (nr int); comment on column s3.nr is 'Nummer'")
                Assert.Equal("Nummer", Scalar(con, "select getcolumncomment(current_database(), 'public', 's3', 'nr')"))
            End If
            If typ = MariaDB Then
                ' "12.5" and "-3" count as numeric, while "1.2.5" (two points) and "12a" do not.
                Assert.Equal({1L, 1L, 0L, 0L}, {"12.5", "-3", "1.2.5", "12a"}.Select(Function(w) CLng(Scalar(con, "select isnumeric('" & w & "')"))))
                ' A database with an outdated isnumeric gets the current one and its version row.
                Exec(con, "update `his.routinen` set version = 5 where routine = 'isnumeric'; drop function isnumeric;" &
                          "create function isnumeric(myString varchar(255)) returns bit deterministic no sql return 0")
                ' The version row was set back to 5 and isnumeric replaced by a stub that always
                ' returns 0; prüfeFunktionen is expected to reinstall the real function and raise
                ' the row to version 6.
                Assert.True(con.prüfeFunktionen(), CStr(con.lastException?.ToString()))
                Assert.Equal(1L, CLng(Scalar(con, "select isnumeric('12.5')")))
                Assert.Equal(6L, CLng(Scalar(con, "select ifnull(max(version), 0) from `his.routinen` where routine = 'isnumeric'")))
            End If
        End Using
    End Sub

    <Theory, InlineData(MariaDB), InlineData(Postgres)>
    Public Sub S4_DBaseTablesIntoSql(typ As HisSqlLib.HisConnection.DBType)
        Using con = Connect(typ)
            Dim dir = Directory.GetCurrentDirectory()
            ' In dictio, each row names a table, an index file and its key expression; ARTIKEL
            ' gets one plain index and one that starts with RECNO().
            WriteDbf(Path.Combine(dir, "dictio.dbf"), {"DATEI C 12 0", "NAME C 12 0", "AUSDRUCK C 60 0"}, {"ARTIKEL", "ARTNR.NTX", "UPPER(ARTNR)"}, {"ARTIKEL", "RARTNR.NTX", "RECNO()+ARTNR"})
            ' Row A1 fills every field type (C, M, N, D, L, F); row A2 leaves most fields blank,
            ' to show how empty dBase values arrive.
            WriteDbf(Path.Combine(dir, "artikel.dbf"), {"ARTNR C 10 0", "NAME C 20 0", "TEXT M 10 0", "PREIS N 10 2", "MENGE N 5 0", "DATUM D 8 0", "AKTIV L 1 0", "BEM C 10 0", "GEWICHT F 8 2"},
                     {"A1", "Rohr 1\2", "Zeile 1" & vbCrLf & "C:\Temp", "12.50", "3", "20240105", "T", "x", "2.25"},
                     {"A2", "Mutter", "", "", "", "", "F", "", ""})
            ' The apostrophes in the user name and password test quoting in the generated user
            ' statements.
            WriteDbf(Path.Combine(dir, "benutzer.dbf"), {"NAME C 10 0", "PASSWORT C 10 0"}, {"hisuser1", "geheim1"}, {"o'neil", "ge'heim"})
            ' A table with no rows and a field of type O only has to become a table.
            WriteDbf(Path.Combine(dir, "mass.dbf"), {"NR C 4 0", "WERT O 8 0"})
            Assert.True(con.prüfeFunktionen(), CStr(con.lastException?.ToString()))
            Assert.True(con.loadDBaseFileIntoTemp("dictio.dbf", "dictio", ""), CStr(con.lastException?.ToString()))
            Assert.True(con.createTableFromDBaseFile("artikel.dbf", "artikel"), CStr(con.lastException?.ToString()))
            Assert.True(con.createTableFromDBaseFile("mass.dbf", "mass"), CStr(con.lastException?.ToString()))
            Assert.True(con.loadDBaseFile("artikel.dbf", "artikel"), CStr(con.lastException?.ToString()))
            ' Loading again with deleteExisting replaces the rows (counted below).
            Assert.True(con.loadDBaseFile("artikel.dbf", "artikel", True), CStr(con.lastException?.ToString()))
            Assert.True(con.addFields("artikel"), CStr(con.lastException?.ToString()))
            ' MeldungenGeschlossen returns how many message boxes it had to close; 0 means
            ' creating the indices showed none.
            Assert.Equal(0, MeldungenGeschlossen(Sub() Assert.True(con.createDictioIndices("artikel"), CStr(con.lastException?.ToString()))))
            Assert.True(con.modifyBool("artikel.dbf", "artikel"), CStr(con.lastException?.ToString()))
            ' The rows of benutzer.dbf in this folder are expected to become server logins,
            ' checked below.
            Assert.True(con.createDBUser(dir), CStr(con.lastException?.ToString()))

            ' Two rows remain although artikel was loaded twice, because the second load replaced
            ' the rows.
            Assert.Equal(2L, CLng(Scalar(con, "select count(*) from artikel")))
            Assert.Equal("Rohr 1\2", Scalar(con, "select name from artikel where artnr = 'A1'"))
            ' The memo's CRLF comes back as a plain LF, while backslashes stay as they are.
            Assert.Equal("Zeile 1" & vbLf & "C:\Temp", Scalar(con, "select text from artikel where artnr = 'A1'"))
            ' "12.50" in an N 10 2 field comes back as 12.5.
            Assert.Equal(12.5D, CDec(Scalar(con, "select preis from artikel where artnr = 'A1'")))
            Assert.Equal(New Date(2024, 1, 5), CDate(Scalar(con, "select datum from artikel where artnr = 'A1'")))
            ' A blank dBase date becomes NULL.
            Assert.Equal(DBNull.Value, Scalar(con, "select datum from artikel where artnr = 'A2'"))
            Assert.Equal("x", Scalar(con, "select bem from artikel where artnr = 'A1'"))
            Assert.Equal(2.25, CDbl(Scalar(con, "select gewicht from artikel where artnr = 'A1'")))
            ' The logical value "F" becomes false.
            Assert.False(CBool(Scalar(con, "select aktiv from artikel where artnr = 'A2'")))
            ' The key column for the index UPPER(ARTNR) begins with the article number.
            Assert.StartsWith("A1", CStr(Scalar(con, "select ix_artnr from artikel where artnr = 'A1'")))
            ' An index whose first piece is RECNO(): the key begins with the next piece.
            Assert.StartsWith("A1", CStr(Scalar(con, "select ix_rartnr from artikel where artnr = 'A1'")))
            Assert.Equal(1L, CLng(Scalar(con, If(typ = MariaDB, "select count(*) from mysql.user where user = 'hisuser1'", "select count(*) from pg_roles where rolname = 'hisuser1'"))))
            ' Inside the SQL literal the apostrophe is doubled, so this looks for the user o'neil.
            Assert.Equal(1L, CLng(Scalar(con, If(typ = MariaDB, "select count(*) from mysql.user where user = 'o''neil'", "select count(*) from pg_roles where rolname = 'o''neil'"))))
            ' Logging in as the new user shows that the password with an apostrophe was set
            ' correctly too.
            Using neu As New HisSqlLib.HisConnection(typ, String.Format("Server={0};Port={1};Database={2};User ID=o'neil;Password=ge'heim", ServerOf(typ)), True)
                Assert.Equal(ConnectionState.Open, neu.State)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' This test runs on MariaDB only, since "create table ... like" and the \N file below use
    ''' MariaDB forms.
    ''' </summary>
    <Fact>
    Public Sub S5_CsvExportAndImport_MissingTableFails()
        Using con = Connect(MariaDB)
            Exec(con, "drop table if exists s5; drop table if exists s5b")
            Exec(con, "create table s5 (nr int, name varchar(20), datum date); create table s5b like s5")
            Exec(con, "insert into s5 values (1, 'a', '2024-01-05'), (2, 'b', null)")
            Dim csv = Path.Combine(Directory.GetCurrentDirectory(), "s5.csv")
            ' The arguments give the "|" separator and an order clause, so the lines come out in
            ' nr order.
            Assert.True(con.exportTableToCSV(csv, "|", "s5", "", False, "", "order by nr"), CStr(con.lastException?.ToString()))
            ' The NULL date is written as an empty last field.
            Assert.Equal({"1|a|2024-01-05", "2|b|"}, File.ReadAllLines(csv))
            ' The file is rewritten with \N in the date field; after import, row 2 is expected to
            ' have a NULL date.
            File.WriteAllText(csv, "1|a|2024-01-05" & vbCrLf & "2|b|\N" & vbCrLf)
            Assert.True(con.importCSVDatei(csv, "s5b"), CStr(con.lastException?.ToString()))
            Assert.Equal("b", Scalar(con, "select name from s5b where nr = 2 and datum is null"))
            ' Exporting a table that does not exist returns False and sets lastException instead
            ' of throwing.
            Assert.False(con.exportTableToCSV(csv, "|", "gibtsnicht"))
            Assert.NotNull(con.lastException)
        End Using
    End Sub

    <Theory, InlineData(MariaDB), InlineData(Postgres)>
    Public Sub S6_SchemaQueriesAndDdl(typ As HisSqlLib.HisConnection.DBType)
        Using con = Connect(typ)
            ' PostgreSQL: foreign keys are looked up in schema his, tables and fields in public.
            Dim s = If(typ = MariaDB, "", "his.")
            ' s6p lives in public because on PostgreSQL getTables and getFields look there, while
            ' s6 and s6c are made in schema his.
            If typ = Postgres Then Exec(con, "create schema if not exists his; drop table if exists s6p; create table s6p (id int, pid int)")
            Exec(con, "drop table if exists " & s & "s6c; drop table if exists " & s & "s6")
            Exec(con, "create table " & s & "s6 (id int not null, a varchar(10), b int, c int)")
            If typ = MariaDB Then
                Assert.True(con.createPrimaryKey(New List(Of String) From {"id"}, "s6"), CStr(con.lastException?.ToString()))
                Assert.True(con.createIndex("ix_a", New List(Of String) From {"a"}, "s6"), CStr(con.lastException?.ToString()))
                Exec(con, "alter table s6 add constraint uq_b unique (b), add constraint uq_c unique (c); create index ix_ac on s6 (a, c)")
            Else
                Exec(con, "alter table his.s6 add primary key (id); create index ix_a on his.s6 (a); create index ix_ac on his.s6 (a, c); create index ix_b on his.s6 (b)")
            End If
            Exec(con, "create table " & s & "s6c (id int, pid int, constraint fk_s6 foreign key (pid) references " & s & "s6 (id))")

            Dim felder As New List(Of HisSqlLib.HisConnection.FieldsDefinition)
            Dim indices As New List(Of HisSqlLib.HisConnection.IndexStructure)
            Dim constraints As New List(Of String)
            ' On PostgreSQL the field listing uses s6p in public; on MariaDB it uses s6c.
            Dim t = If(typ = MariaDB, "s6c", "s6p")
            Assert.Contains(t, con.getTables())
            Assert.True(con.getFields(t, felder))
            ' PostgreSQL reports "integer" where MariaDB reports "int", so the Replace lets one
            ' expected list serve both.
            Assert.Equal({"id:int", "pid:int"}, felder.Select(Function(f) f.Name & ":" & f.Typ.Replace("integer", "int")))
            ' On PostgreSQL the schema his is passed explicitly; on MariaDB "" is passed.
            Assert.True(con.getIndices("s6", indices, If(typ = MariaDB, "", "his")))
            Assert.Contains(indices, Function(i) i.Name = "ix_a" AndAlso i.Felder.SequenceEqual({"a"}))
            ' Assert.Single also checks that ix_ac appears once and not once per column, with its
            ' columns in order a, c.
            Assert.Equal({"a", "c"}, Assert.Single(indices, Function(i) i.Name = "ix_ac").Felder)
            Assert.True(con.getConstraints("s6c", constraints))
            ' Only the foreign key is expected in the list of constraints.
            Assert.Equal({"fk_s6"}, constraints)
            ' Everything below runs on MariaDB only.
            If typ = Postgres Then Return

            ' A longtext column (length 4294967295) is listed with the largest Integer as its size, and the
            ' connection takes further commands.
            Exec(con, "drop table if exists s6l; create table s6l (id int, notiz longtext)")
            Assert.True(con.getFields("s6l", felder), CStr(con.lastException?.ToString()))
            ' Size is 0 for an int column; 4294967295 does not fit in an Integer, so the longtext
            ' size is expected to be clamped to Integer.MaxValue.
            Assert.Equal({"id:0", "notiz:" & Integer.MaxValue}, felder.Select(Function(f) f.Name & ":" & f.Size))
            Assert.Equal(0L, CLng(Scalar(con, "select count(*) from s6l")))
            Assert.True(con.TableExists("s6"))
            Assert.False(con.TableExists("gibtsnicht"))
            Assert.True(con.dropIndex("uq_b", "s6"), CStr(con.lastException?.ToString()))
            ' Dropping uq_b a second time fails and returns False.
            Assert.False(con.dropIndex("uq_b", "s6"))
            Assert.True(con.dropIndex("ix_ac", "s6"), CStr(con.lastException?.ToString()))
            Assert.True(con.dropAllIndices("s6"), CStr(con.lastException?.ToString()))
            con.getIndices("s6", indices)
            ' After dropAllIndices only PRIMARY remains, so the unique constraint uq_c and ix_a
            ' are gone as well; OrderBy keeps the comparison independent of listing order.
            Assert.Equal({"PRIMARY"}, indices.Select(Function(i) i.Name).OrderBy(Function(n) n, StringComparer.Ordinal))
            ' s6c still holds the index that backs its foreign key.
            Assert.True(con.dropAllIndices("s6c"), CStr(con.lastException?.ToString()))
            ' Passing True adds PAD_CHAR_TO_FULL_LENGTH to the session mode; the call without an
            ' argument removes it again.
            Assert.True(con.switchSqlModeMariaDB(True))
            Assert.Contains("PAD_CHAR_TO_FULL_LENGTH", CStr(Scalar(con, "select @@sql_mode")))
            Assert.True(con.switchSqlModeMariaDB())
            Assert.DoesNotContain("PAD_CHAR_TO_FULL_LENGTH", CStr(Scalar(con, "select @@sql_mode")))
            Assert.True(con.dropTable("s6c"))
            Assert.False(con.TableExists("s6c"))
        End Using
    End Sub

    <Fact>
    Public Sub S7_ServerListAndEncryptedPassword()
        Dim dir = NewDataFolder(MariaDB)
        Dim globalIni = Path.Combine(dir, "global.ini")
        ' The new ZWEI section at first holds only a port, so the Port=3307 check below shows that
        ' speichern keeps keys it does not write.
        File.AppendAllText(globalIni, "[ZWEI]" & vbCrLf & "Port=3307" & vbCrLf)
        ' ServerList now names ZWEI before HISDB.
        File.WriteAllText(globalIni, File.ReadAllText(globalIni).Replace("ServerList=HISDB", "ServerList=ZWEI,HISDB"))
        Dim neu As New HisSqlLib.HisServer()
        neu.Name = "ZWEI" : neu.Typ = Postgres : neu.Server = "db2" : neu.Database = "his2" : neu.Login = True : neu.User = "u2" : neu.Password = "geheim"
        ' The password is encrypted with the key "schluessel", and the test checks that it never
        ' appears as plain text in the file.
        Assert.True(neu.speichern("schluessel"))
        Assert.DoesNotContain("geheim", File.ReadAllText(globalIni))

        Dim liste = HisSqlLib.HisServer.getServerList(globalIni, "schluessel")
        ' Although ServerList names ZWEI first, the list is expected in the order HISDB, ZWEI.
        Assert.Equal({"HISDB", "ZWEI"}, liste.Select(Function(x) x.Name))
        Dim zwei = liste(1)
        Assert.Equal({"db2", "his2", "u2", "geheim"}, {zwei.Server, zwei.Database, zwei.User, zwei.Password})
        Assert.Equal(Postgres, zwei.Typ)
        Assert.Equal(3307, zwei.Port)
        Assert.True(zwei.Login)
        ' The overload without arguments finds global.ini through netz.ini in the current
        ' directory.
        Assert.True(HisSqlLib.HisServer.getServerList().Single(Function(x) x.Name = "ZWEI").Login)
        Dim his = HisSqlLib.HisServer.getServerList().First()
        ' The HISDB password was written with QuaneNex.Verschluesselung and is expected to be read
        ' back as the plain test password.
        Assert.Equal({"HISDB", ServerOf(MariaDB)(4)}, {his.Name, his.Password})
    End Sub

    <Fact>
    Public Sub IniFile_KeepsWindows1252WithoutBom()
        ' This folder is registered in Ordner so Dispose deletes it, even though this test never
        ' uses NewDataFolder.
        Dim dir = Path.Combine(Path.GetTempPath(), "hisini-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Ordner.Add(dir)
        Dim ini = Path.Combine(dir, "HISPellenoRetailMobile.ini")
        Dim ansi = Text.Encoding.GetEncoding(1252)
        File.WriteAllBytes(ini, ansi.GetBytes("[App2]" & vbCrLf & "Notiz=Tablet Süd" & vbCrLf))
        Dim datei As New HisSqlLib.IniFile(ini)
        ' Indexing a section that does not exist yet, then assigning, is expected to add the
        ' section and write the file at once.
        datei("App1")("Notiz") = "Kasse"
        ' The expected bytes show the file is not rewritten with a BOM or as UTF-8: the existing
        ' section is unchanged, "ü" stays a single code-page 1252 byte, and the new section is
        ' appended at the end.
        Assert.Equal(ansi.GetBytes("[App2]" & vbCrLf & "Notiz=Tablet Süd" & vbCrLf & "[App1]" & vbCrLf & "Notiz=Kasse" & vbCrLf), File.ReadAllBytes(ini))
        Assert.Equal("Tablet Süd", datei("App2")("Notiz"))
    End Sub
End Class
