Imports System.Windows.Forms
Imports Npgsql

Partial Public Class HisConnection
    Implements IDisposable
#Region "Variablen"
    'HIS-Connection
#End Region

#Region "CreateDictioIndices"

    ''' <summary>
    ''' Builds the SQL Server form of the dictionary indices. Each entry in indices gets an ix_ text
    ''' column with a nonclustered index. A single insert/update trigger fills all of these columns,
    ''' and a pass over every existing row fills them for old data. The Feld expressions of the
    ''' entries are rewritten in place while the trigger text is built, so the caller's list holds
    ''' the converted expressions afterwards. On error it stores the exception, shows it in a
    ''' message box and returns False.
    ''' </summary>
    Private Function createDictionIndicesSQLServer(ByVal Tabelle As String, ByRef indices As List(Of DictioStruktur), Optional Schema As String = "dbo") As Boolean
        Dim cmd As New SqlClient.SqlCommand
        Dim query As String = ""
        Dim ls As New List(Of String)
        Try

            ' CommandTimeout 0 lets the ALTER, index and backfill statements run as long as the
            ' table needs.
            cmd.Connection = CType(Me._aidbConnection, SqlClient.SqlConnection)
            cmd.CommandTimeout = 0


            ' An empty index list creates nothing, not even the trigger, and the method still
            ' returns True.
            If indices.Count > 0 Then
                For Each ist In indices

                    ' Column name: "ix_" plus the lowercased index name with ".ntx" removed. For
                    ' example "KUNDE.NTX" becomes ix_kunde, and its index is named I_ix_kunde.
                    Dim ind As String = "ix_" & ist.Name.ToLower.Replace(".ntx", "")
                    ' The column is added with a plain ALTER and no existence check. If ix_kunde
                    ' already exists, the exception ends the whole method with False.
                    cmd.CommandText = "ALTER TABLE [" & Tabelle & "] ADD [" & ind & "] NVARCHAR(255) NULL"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "CREATE NONCLUSTERED INDEX [I_" & ind & "] ON [" & Schema & "].[" & Tabelle & "]"
                    cmd.CommandText += "( [" & ind & "])"
                    cmd.ExecuteNonQuery()
                Next
                'Update-Trigger erstellen
                query = "CREATE TRIGGER [tr_" & Tabelle & "_i]"
                ' One trigger covers both inserts and updates. It rewrites AZ with getdate() and
                ' every ix_ column from the values in the inserted pseudo-table.
                query += vbNewLine & "ON [" & Schema & "].[" & Tabelle & "]"
                query += vbNewLine & "for insert, update"
                query += vbNewLine & "as"
                query += vbNewLine & "begin"
                query += vbNewLine & "set nocount on;"
                query += vbNewLine & "declare @rn bigint"
                query += vbNewLine & "select @rn=recno from inserted"
                query += vbNewLine & "update [" & Schema & "].[" & Tabelle & "]"
                query += vbNewLine & "set az = getdate()"
                For Each ist In indices

                    Dim ind As String = "ix_" & ist.Name.ToLower.Replace(".ntx", "")
                    If ist.Felder.Count > 0 Then
                        ' Each index with at least one field turns into an assignment of the form
                        ' [ix_name] = concat(part1,part2,...,recno padded to 20). An index with no
                        ' fields gets no assignment.
                        query += vbNewLine & ", [" & ind & "] = concat"
                        query += vbNewLine & "("
                        Dim erstesFeld As Boolean = True
                        For na As Integer = 0 To ist.Felder.Count - 1 Step +1
                            'Recno dient als immer letzter Sort-Eintrag - daher kann die feldliste auch unterbrochen werden
                            If Not ist.Felder.Item(na).Feld.ToLower.Contains("recno") Then
                                ' erstesFeld makes sure a comma goes before every part except the
                                ' first one that is kept. Skipped recno parts therefore leave no
                                ' empty slot.
                                query += vbNewLine & Chr(9)
                                'Trennzeichen der einzelnen Felder
                                If Not erstesFeld Then
                                    query += ","
                                End If
                                erstesFeld = False
                                'Funktionsnamen ersetzen
                                If Not ist.Felder.Item(na).Feld.ToLower.Contains("fabtrim(") = False Then
                                    ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace("fabtrim(", "dbo.fabtrim(")
                                    ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace("FABTRIM(", "dbo.fabtrim(")
                                End If
                                If Not ist.Felder.Item(na).Feld.ToLower.Contains("strzero(") = False Then
                                    ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace("strzero(", "dbo.strzero(")
                                    ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace("STRZERO(", "dbo.strzero(")
                                    'Default-Länge hinzufügen
                                    If ist.Felder.Item(na).Feld.Split(",").Count = 2 Then
                                        ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace(")", ",0)")
                                    End If
                                End If
                                If Not ist.Felder.Item(na).Feld.ToLower.Contains("dtos(") = False Then
                                    ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace("dtos(", "dbo.dtos(")
                                    ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace("DTOS(", "dbo.dtos(")
                                End If
                                If Not ist.Felder.Item(na).Feld.ToLower.Contains("val(") = False Then
                                    ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace("val(", "dbo.val(")
                                    ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace("VAL(", "dbo.val(")
                                End If

                                ' Inside an iif expression, "=1" is added after the first field
                                ' name, which turns a bare bit column into a comparison. For
                                ' example iif(aktiv,'J','N') becomes iif(aktiv=1,'J','N'). After
                                ' that first replacement the expression contains "=", so no
                                ' further field name is changed.
                                If Not ist.Felder.Item(na).Feld.ToLower.Contains("iif") = False Then
                                    'Sehr sehr unschön !!
                                    For Each fName In ist.Felder.Item(na).Feldnamen
                                        If ist.Felder.Item(na).Feld.Contains("=") = False Then
                                            ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace(fName, fName & "=1")
                                        End If
                                    Next

                                End If

                                ' The two literal start offsets 0 and 3 become 1 and 4, in line
                                ' with SUBSTRING counting from 1. For example substr(datum,0,2)
                                ' becomes substring(datum,1,2). Any other offset is left as it is.
                                If Not ist.Felder.Item(na).Feld.ToLower.Contains("substr(") = False Then
                                    ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace("substr(", "substring(")
                                    ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace("SUBSTR(", "substring(")
                                    ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace(",0,2)", ",1,2)")
                                    ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace(",3,2)", ",4,2)")
                                End If

                                ' descend( is removed together with one closing parenthesis, so
                                ' descend(name) becomes name and the part sorts ascending in the
                                ' text key.
                                If Not ist.Felder.Item(na).Feld.ToLower.Contains("descend(") = False Then
                                    ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace("descend(", "")
                                    ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace("DESCEND(", "")
                                    If ist.Felder.Item(na).Feld.EndsWith(")") Then ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Substring(0, ist.Felder.Item(na).Feld.Length - 1)
                                End If
                                'Ich habe immer nur rohe Spaltennamen anzugeben !!
                                For Each fName In ist.Felder.Item(na).Feldnamen
                                    ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace(fName, "inserted.[" & fName & "]")
                                Next

                                query += ist.Felder.Item(na).Feld
                            End If
                        Next
                        ' recno, padded with zeros to 20 digits, is always the last part of each
                        ' key. This is why recno fields in the index definition are skipped above.
                        query += vbNewLine & Chr(9) & " ,[dbo].[strzero](inserted.[recno],20,0)"
                        query += vbNewLine & ")"
                    End If
                Next
                'From
                query += vbNewLine & Chr(9) & " from inserted"
                ' The update is limited to the table rows whose recno appears in inserted, so a
                ' multi-row statement updates each affected row.
                query = query & vbNewLine & Chr(9) & " where " & Tabelle & ".recno = inserted.recno"
                query = query & vbNewLine & "End"

                cmd.CommandText = query
                ' The trigger is created without dropping an existing one first. A second run on
                ' the same table therefore fails with a duplicate-object error.
                cmd.ExecuteNonQuery()
                'Trick 17
                cmd.CommandText = "ALTER TABLE [" & Schema & "].[" & Tabelle & "] ADD [upd] bit null"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE [" & Schema & "].[" & Tabelle & "] Set [upd] = 1 where [upd] Is null"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "ALTER TABLE [" & Tabelle & "] DROP COLUMN [upd]"
                cmd.ExecuteNonQuery()

            End If
            Return True
        Catch ex As Exception
            Me._lastException = ex
            ' The message box is modal, so this call blocks until the user closes it, and only
            ' then is False returned.
            MessageBox.Show(ex.ToString)
            Return False
        Finally
            ' DBCC FREESESSIONCACHE runs after success and after failure alike. If it throws, that
            ' exception leaves the method instead of the return value.
            If Not Me._aidbConnection Is Nothing Then
                cmd.CommandText = "DBCC FREESESSIONCACHE"
                cmd.ExecuteNonQuery()
            End If
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds the MariaDB form of the dictionary indices. It adds the ix_ columns and indices,
    ''' creates one BEFORE UPDATE trigger that sets all of them, and then updates every row so the
    ''' trigger fills existing data. Like the SQL Server form, it rewrites the Feld expressions in
    ''' the list in place. Failures only set _lastException and return False.
    ''' </summary>
    Private Function createDictionIndicesMariaDB(ByVal Tabelle As String, ByRef indices As List(Of DictioStruktur)) As Boolean
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand
        Dim query As String = ""
        Dim ls As New List(Of String)
        Try

            cmd.Connection = CType(Me._aidbConnection, MySql.Data.MySqlClient.MySqlConnection)
            cmd.CommandTimeout = 0
            ' The old trigger is dropped first, so each run replaces it. This drop runs even when
            ' the index list turns out to be empty.
            cmd.CommandText = "DROP TRIGGER If EXISTS `tr_" & Tabelle & "`"
            cmd.ExecuteNonQuery()

            If indices.Count > 0 Then
                ' All index assignments are appended to a single SET clause, separated by commas.
                ' The trailing comma is removed before the statement is executed.
                query = " CREATE TRIGGER `tr_" & Tabelle & "` BEFORE UPDATE ON `" & Tabelle & "` FOR EACH ROW SET"
                For Each ist In indices

                    Dim ind As String = "ix_" & ist.Name.ToLower.Replace(".ntx", "")
                    ' IF NOT EXISTS on the column and on the index lets repeated runs pass over
                    ' ix_ columns that are already there.
                    cmd.CommandText = "ALTER TABLE `" & Tabelle & "` ADD COLUMN IF NOT EXISTS `" & ind & "` VARCHAR(255) NULL"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "CREATE INDEX IF NOT EXISTS `TR_" & ind & "` ON `" & Tabelle & "`"
                    cmd.CommandText += "(`" & ind & "`)"
                    cmd.ExecuteNonQuery()
                    'Update-Trigger erstellen

                    query = query & " new.`" & ind & "` = "
                    If ist.Felder.Count > 0 Then

                        query = query & vbNewLine & "concat"
                        query = query & vbNewLine & "("
                        Dim erstesFeld As Boolean = True
                        For na As Integer = 0 To ist.Felder.Count - 1 Step +1
                            If Not ist.Felder.Item(na).Feld.ToLower.Contains("recno") Then
                                'Recno dient als immer letzter Sort-Eintrag - daher kann die feldliste auch unterbrochen werden
                                'Trennzeichen der einzelnen Felder
                                If Not erstesFeld Then
                                    query += ","
                                End If
                                erstesFeld = False
                                For Each fName In ist.Felder.Item(na).Feldnamen
                                    ' Each field name is qualified as New.`name`, and IIF becomes
                                    ' MariaDB's if function. The checks that follow sit inside
                                    ' this loop, so they run once per field name of the part.
                                    ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace(fName, "New.`" & fName & "`").Replace("IIF", "if")
                                    Dim ppos As Integer = 0
                                    ' ppos counts the commas from the second character onward,
                                    ' which is the number of arguments minus one for a simple
                                    ' call.
                                    For cleu As Integer = 1 To ist.Felder.Item(na).Feld.Length - 1 Step +1
                                        If ist.Felder.Item(na).Feld.Chars(cleu) = "," Then
                                            ppos += 1
                                        End If
                                    Next
                                    If ist.Felder.Item(na).Feld.ToLower.Contains("substr(") = True Then
                                        ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace(",0,2)", ",1,2)") 'substr[substring]
                                        ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace(",3,2)", ",4,2)") 'substr[substring]
                                    End If
                                    ' A STR call with an odd comma count gets a trailing ",0"
                                    ' argument. For example STR(New.`betrag`,10) has one comma and
                                    ' becomes STR(New.`betrag`,10,0). TrimEnd removes all closing
                                    ' parentheses at the end before ",0)" is appended.
                                    If ist.Felder.Item(na).Feld.ToUpper.StartsWith("STR(") = True Then
                                        If ppos Mod 2 = 1 Then
                                            ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.TrimEnd(")")
                                            ist.Felder.Item(na).Feld += ",0)"
                                        End If
                                    End If
                                    ' STRZERO with an odd comma count gets ",0" through Replace.
                                    ' This changes every ")" in the text, for example
                                    ' STRZERO(New.`nr`,6) becomes STRZERO(New.`nr`,6,0).
                                    If ist.Felder.Item(na).Feld.ToUpper.StartsWith("STRZERO(") = True Then
                                        If ppos Mod 2 = 1 Then
                                            ist.Felder.Item(na).Feld = ist.Felder.Item(na).Feld.Replace(")", ",0)")
                                        End If
                                    End If
                                Next
                                query = query & ist.Felder.Item(na).Feld
                            End If
                        Next
                        ' As in the SQL Server trigger, the padded recno closes every key so that
                        ' values stay unique and keep their order.
                        query = query & ",STRZERO(New.`recno`,20,0)"
                        query = query & "),"
                    End If
                Next
                ' The SQL mode is changed only around CREATE TRIGGER. The inner Finally resets it
                ' even when the statement fails, and the outer Catch then returns False.
                switchSqlModeMariaDB(True)
                Try
                    query = query.TrimEnd(",")
                    cmd.CommandText = query
                    cmd.ExecuteNonQuery()
                Finally
                    switchSqlModeMariaDB(False)
                End Try
                ' Dropping upd first removes a column left over from an interrupted run. Then upd
                ' is added and set on all rows, which fires the BEFORE UPDATE trigger on each row
                ' and computes its ix_ values, and finally upd is dropped again.
                cmd.CommandText = "ALTER TABLE `" & Tabelle & "` DROP COLUMN IF EXISTS `upd`"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "ALTER TABLE `" & Tabelle & "` ADD COLUMN IF Not EXISTS `upd` BIT NULL DEFAULT NULL"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE `" & Tabelle & "` set `upd` = 1"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "ALTER TABLE `" & Tabelle & "` DROP COLUMN IF EXISTS `upd`"
                cmd.ExecuteNonQuery()
            End If
            Return True
        Catch ex As Exception
            Me._lastException = ex
            Return False
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Entry point for building indices. It reads the index definitions with getDictioIndices and
    ''' passes them to the builder for the current database type. Postgres uses schema "public" and
    ''' SQL Server uses "dbo".
    ''' </summary>
    Public Function createDictioIndices(ByVal Tabelle As String) As Boolean
        Dim indices As New List(Of DictioStruktur)
        Try
            ' When reading the definitions fails, the result is True, which treats it as "nothing
            ' to create" and not as an error. An empty list also returns True.
            If getDictioIndices(Tabelle, indices, "") = False Then Return True

            If indices.Count > 0 Then
                Select Case Me._dbType
                    Case DBType.MariaDB
                        Return createDictionIndicesMariaDB(Tabelle, indices)
                    Case DBType.SQLServer
                        Return createDictionIndicesSQLServer(Tabelle, indices, "dbo")
                    Case DBType.Postgres
                        Return createDictionIndicesPostgreSQL(Tabelle, indices, "public")
                    Case Else
                        ' An unknown database type returns False without any change.
                        Return False
                End Select

            End If
            Return True
        Catch ex As Exception
            ' Exceptions at this level return False without setting _lastException.
            Return False
        Finally
            ' For SQL Server the session cache is cleared here once more, after the clearing
            ' inside createDictionIndicesSQLServer. This runs even when no index was created.
            If Not Me._aidbConnection Is Nothing AndAlso Me._dbType = DBType.SQLServer Then
                Dim cmd As New SqlClient.SqlCommand
                cmd.Connection = Me._aidbConnection
                cmd.CommandText = "DBCC FREESESSIONCACHE"
                cmd.ExecuteNonQuery()
            End If
        End Try
    End Function


#End Region

#Region "addFields"

    ''' <summary>
    ''' Adds the housekeeping columns deleted, locked, recno, AZ and CZ to a Postgres table and
    ''' makes recno the primary key. Any existing columns with these names are dropped first, so
    ''' their old values are lost and recno is numbered again by bigserial.
    ''' </summary>
    Private Function addFieldsPostgreSQL(ByVal Tabelle As String, Optional Schema As String = "public") As Boolean

        Dim query As String
        Dim cmd As New NpgsqlCommand
        Try
            ' addFields passes the schema through unchanged for Postgres, so the empty default is
            ' turned into public here.
            If Schema = "" Then Schema = "public"
            cmd.CommandTimeout = 0
            cmd.Connection = Me._aidbConnection
            ' All five drops run in one ALTER. With If EXISTS, a table without these columns
            ' passes through without error.
            query = "ALTER TABLE " & Schema & "." & Tabelle
            query = query & " DROP COLUMN If EXISTS az"
            query = query & ", DROP COLUMN If EXISTS CZ"
            query = query & ", DROP COLUMN If EXISTS recno"
            query = query & ", DROP COLUMN If EXISTS locked"
            query = query & ", DROP COLUMN If EXISTS deleted"
            cmd.CommandText = query
            cmd.ExecuteNonQuery()


            query = "ALTER TABLE " & Schema & "." & Tabelle
            query = query & " add column If Not exists deleted Boolean Not NULL Default False"
            query = query & ",add column If Not exists locked Boolean Not NULL Default False"
            query = query & ",add column If Not exists recno bigserial"
            query = query & ",add column If Not exists AZ timestamp Not null Default current_timestamp"
            query = query & ",add column If Not exists CZ timestamp Not null Default current_timestamp"
            cmd.CommandText = query
            cmd.ExecuteNonQuery()

            ' The key constraint is named <table>_pkey. If the table already has a primary key,
            ' this step fails after the columns have already been changed, because each statement
            ' is committed on its own.
            query = "ALTER TABLE " & Schema & "." & Tabelle
            query = query & " add constraint " & Tabelle & "_pkey PRIMARY KEY (recno)"
            cmd.CommandText = query
            cmd.ExecuteNonQuery()

            Return True
        Catch ex As Exception
            Me._lastException = ex
            Return False
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' SQL Server form of the housekeeping columns. Each of the five columns is dropped only if
    ''' INFORMATION_SCHEMA lists it for this database, table and schema. After that all five are
    ''' added with named default constraints, and recno becomes the clustered primary key.
    ''' </summary>
    Private Function addFieldsSQLServer(ByVal Tabelle As String, Optional Schema As String = "dbo") As Boolean

        Dim query As String
        Dim cmd As New SqlClient.SqlCommand
        Try
            cmd.CommandTimeout = 0
            cmd.Connection = Me._aidbConnection
            query = "If (Select COUNT(*) from INFORMATION_SCHEMA.COLUMNS where"
            query = query & " TABLE_CATALOG = '" & cmd.Connection.Database & "'"
            query = query & " And TABLE_NAME = '" & Tabelle & "'"
            query = query & " AND TABLE_SCHEMA = @Schema"
            query = query & " and COLUMN_NAME = 'AZ') > 0"
            query = query & " begin"
            query = query & " alter table [" & Schema & "].[" & Tabelle & "] drop column [AZ]"
            query = query & " end"
            cmd.CommandText = query
            ' Only this first check uses the @Schema parameter. The later checks put the schema
            ' into the text directly. The parameter stays attached to the command but is not
            ' referenced again.
            cmd.Parameters.AddWithValue("@Schema", Schema)
            cmd.ExecuteNonQuery()

            query = "if (select COUNT(*) from INFORMATION_SCHEMA.COLUMNS where"
            query = query & " TABLE_CATALOG = '" & cmd.Connection.Database & "'"
            query = query & " And TABLE_NAME = '" & Tabelle & "'"
            query = query & " AND TABLE_SCHEMA = '" & Schema & "'"
            query = query & " and COLUMN_NAME = 'CZ') > 0"
            query = query & " begin"
            query = query & " alter table [" & Schema & "].[" & Tabelle & "] drop column [CZ]"
            query = query & " end"
            cmd.CommandText = query
            cmd.ExecuteNonQuery()

            query = "if (select COUNT(*) from INFORMATION_SCHEMA.COLUMNS where"
            query = query & " TABLE_CATALOG = '" & cmd.Connection.Database & "'"
            query = query & " And TABLE_NAME = '" & Tabelle & "'"
            query = query & " AND TABLE_SCHEMA = '" & Schema & "'"
            query = query & " and COLUMN_NAME = 'recno') > 0"
            query = query & " begin"
            query = query & " alter table [" & Schema & "].[" & Tabelle & "] drop column [recno]"
            query = query & " end"
            cmd.CommandText = query
            cmd.ExecuteNonQuery()

            query = "if (select COUNT(*) from INFORMATION_SCHEMA.COLUMNS where"
            query = query & " TABLE_CATALOG = '" & cmd.Connection.Database & "'"
            query = query & " And TABLE_NAME = '" & Tabelle & "'"
            query = query & " AND TABLE_SCHEMA = '" & Schema & "'"
            query = query & " and COLUMN_NAME = 'locked') > 0"
            query = query & " begin"
            query = query & " alter table [" & Schema & "].[" & Tabelle & "] drop column [locked]"
            query = query & " end"
            cmd.CommandText = query
            cmd.ExecuteNonQuery()

            query = "if (select COUNT(*) from INFORMATION_SCHEMA.COLUMNS where"
            query = query & " TABLE_CATALOG = '" & cmd.Connection.Database & "'"
            query = query & " And TABLE_NAME = '" & Tabelle & "'"
            query = query & " AND TABLE_SCHEMA = '" & Schema & "'"
            query = query & " and COLUMN_NAME = 'deleted') > 0"
            query = query & " begin"
            query = query & " alter table [" & Schema & "].[" & Tabelle & "] drop column [deleted]"
            query = query & " end"
            cmd.CommandText = query
            cmd.ExecuteNonQuery()

            query = "ALTER TABLE [" & Schema & "].[" & Tabelle & "]"
            query = query & " ADD [deleted] bit Not NULL CONSTRAINT DF_" & Tabelle & "_deleted  Default 0"
            query = query & ", [locked] bit Not NULL CONSTRAINT DF_" & Tabelle & "_locked  Default 0"
            ' IDENTITY(1,1) numbers the existing rows when the column is added, so every row has a
            ' recno before the primary key is created.
            query = query & ", [recno] [bigint] IDENTITY(1,1) NOT NULL"
            ' AZ and CZ get getdate() only as their default. The trigger from
            ' createDictionIndicesSQLServer also sets AZ on every insert and update.
            query = query & ", [AZ] [DATETIME2] Not NULL CONSTRAINT DF_" & Tabelle & "_az  Default getdate()"
            query = query & ", [CZ] [DATETIME2] Not NULL CONSTRAINT DF_" & Tabelle & "_cz  Default getdate()"
            cmd.CommandText = query
            cmd.ExecuteNonQuery()

            query = "ALTER TABLE [" & Schema & "].[" & Tabelle & "] ADD CONSTRAINT [PK_" & Tabelle & "] PRIMARY KEY CLUSTERED "
            query = query & "("
            query = query & " [recno] Asc"
            query = query & ")"
            cmd.CommandText = query
            cmd.ExecuteNonQuery()


            Return True
        Catch ex As Exception
            Me._lastException = ex
            Return False
        Finally
            cmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' MariaDB form of the housekeeping columns. One ALTER drops all five columns if they exist,
    ''' and a second ALTER adds them again. This form has no schema argument.
    ''' </summary>
    Private Function addFieldsMariaDB(ByVal Tabelle As String) As Boolean
        Dim query As String = ""
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand
        Try

            query = "ALTER TABLE `" & Tabelle & "` DROP COLUMN If EXISTS `AZ`"
            query = query & ", DROP COLUMN If EXISTS `CZ`"
            query = query & ", DROP COLUMN If EXISTS `recno`"
            query = query & ", DROP COLUMN If EXISTS `locked`"
            query = query & ", DROP COLUMN If EXISTS `deleted`"
            cmd.CommandTimeout = 0
            cmd.Connection = CType(Me._aidbConnection, MySql.Data.MySqlClient.MySqlConnection)
            cmd.CommandText = query
            cmd.ExecuteNonQuery()

            query = "ALTER TABLE `" & Tabelle & "`"
            query = query & " ADD COLUMN `deleted` bit Not NULL Default 0"
            query = query & ",ADD COLUMN `locked` bit Not NULL Default 0"
            ' recno is declared as AUTO_INCREMENT PRIMARY KEY in the same statement, so no
            ' separate constraint step is needed, and existing rows get numbers as the column is
            ' added.
            query = query & ",ADD COLUMN `recno` bigint Not NULL AUTO_INCREMENT PRIMARY KEY"
            ' ON UPDATE CURRENT_TIMESTAMP lets the server keep AZ current on each change. CZ keeps
            ' only the time the row was created.
            query = query & ",ADD COLUMN `AZ` DATETIME Not NULL Default CURRENT_TIMESTAMP On UPDATE CURRENT_TIMESTAMP"
            query = query & ",ADD COLUMN `CZ` DATETIME Not NULL Default CURRENT_TIMESTAMP"
            cmd.CommandTimeout = 0
            cmd.CommandText = query
            cmd.ExecuteNonQuery()

            Return True
        Catch ex As Exception
            Me._lastException = ex
            Return False
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Dispatches to the builder for the connection's database type. An empty schema becomes dbo
    ''' for SQL Server, is passed through for Postgres (which turns it into public itself), and is
    ''' ignored for MariaDB.
    ''' </summary>
    Public Function addFields(ByVal Tabelle As String, Optional Schema As String = "") As Boolean
        Select Case Me._dbType
            Case DBType.MariaDB
                Return addFieldsMariaDB(Tabelle)
            Case DBType.SQLServer
                Return addFieldsSQLServer(Tabelle, If(Schema = "", "dbo", Schema))
            Case DBType.Postgres
                Return addFieldsPostgreSQL(Tabelle, Schema)
            Case Else
                ' Unlike createDictioIndices, an unknown connection type raises an exception here
                ' and does not return False.
                Throw New Exception("Ungültiger Verbindungstyp")
        End Select
    End Function

#End Region

End Class
