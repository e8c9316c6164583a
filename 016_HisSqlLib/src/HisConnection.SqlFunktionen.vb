' Installs helper SQL functions (dtos, val, getColumnComment, fabtrim) into MariaDB, SQL Server or
' PostgreSQL databases and records each one with a version number in a routinen registry table.
' Every method follows the same two-step path on the command passed in: it builds a CREATE
' statement line by line in CommandText and runs it, then reuses the same command to insert or
' update the registry row and runs that. The newFunction flag chooses between inserting a new
' registry row and updating an existing one. Errors are caught and turned into a False result, and
' most methods keep the exception in the shared _lastException field for the caller. The command's
' connection must already be open, because both steps call ExecuteNonQuery directly.
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient
Imports Npgsql


Partial Public Class HisConnection
    Implements IDisposable

#Region "Partial helper"
    'halt Stack der letzten Exception


    ' Function "dtos" for MariaDB
    Private Function insertFunctionDToSMariaDB(ByRef cmd As MySqlCommand _
                                               , Version As Integer _
                                               , newFunction As Boolean _
                                              ) As Boolean

        ' Cleared first so a caller reading _lastException after a True result never sees an
        ' exception left over from an earlier call.
        _lastException = Nothing
        Try

            ' CREATE Function
            cmd.CommandText = "CREATE DEFINER=`root`@`127.0.0.1` FUNCTION dtos(`myDate` DATE)"
            ' The statement is built with newlines between clauses, and SQL SECURITY DEFINER makes
            ' the function run with the privileges of the root account named in DEFINER, not those
            ' of the caller.
            cmd.CommandText += vbNewLine + "RETURNS char(8) CHARSET utf8"
            cmd.CommandText += vbNewLine + "LANGUAGE Sql"
            cmd.CommandText += vbNewLine + "DETERMINISTIC"
            cmd.CommandText += vbNewLine + "NO SQL"
            cmd.CommandText += vbNewLine + "SQL SECURITY DEFINER"
            cmd.CommandText += vbNewLine + "BEGIN"
            ' date_format with '%Y%m%d' gives a four-digit year followed by a two-digit month and
            ' a two-digit day, with no separators, which fits the char(8) return type.
            cmd.CommandText += vbNewLine + "return date_format(myDate,'%Y%m%d');"
            cmd.CommandText += vbNewLine + "END;"
            ' The statement uses plain CREATE, so if dtos already exists this throws and the
            ' method returns False without touching the registry table.
            cmd.ExecuteNonQuery()
            ' Update covers a function that is already registered. An update that matches no row
            ' affects zero rows without raising an error, so the method still returns True.
            If newFunction Then
                cmd.CommandText = "insert into `his.routinen` (`routine`,`version`) values ("
                ' Version is an Integer, so it is written as a bare numeric literal; for Version 3
                ' the statement reads values ('dtos',3).
                cmd.CommandText += "'dtos'," & Version.ToString
                cmd.CommandText += ")"
            Else
                ' The backticks wrap the whole name `his.routinen`, so MariaDB treats it as one
                ' table name that contains a dot, not as table routinen in a database called his.
                cmd.CommandText = "update `his.routinen` set `version` = " & Version.ToString
                cmd.CommandText += " where `routine` = 'dtos'"
            End If
            ' If this second statement fails, the function created above stays in the database,
            ' but the method still returns False.
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            ' The caller can read this field to learn why False came back.
            _lastException = ex
            Return False
        End Try
    End Function


    ' Function "val" for SQL Server
    Private Function insertFunctionValSQLServer(ByRef cmd As SqlCommand _
                                                , Version As Integer _
                                                , newFunction As Boolean _
                                                , Optional Schema As String = "dbo" _
                                               ) As Boolean

        _lastException = Nothing
        Try

            ' CREATE Function
            cmd.CommandText = "CREATE Function [" & Schema & "].[val]"
            ' Schema is concatenated into the brackets unescaped and defaults to dbo. T-SQL
            ' requires CREATE FUNCTION to be the only statement in its batch, which is why the
            ' registry change runs as a separate ExecuteNonQuery.
            cmd.CommandText += vbNewLine & "("
            cmd.CommandText += vbNewLine & "@mystring varchar(max)"
            cmd.CommandText += vbNewLine & ")"
            cmd.CommandText += vbNewLine & "RETURNS float"
            cmd.CommandText += vbNewLine & "As"
            cmd.CommandText += vbNewLine & "BEGIN"
            ' convert(float, ...) raises an error at query time for text that is not numeric; for
            ' example '12.5' returns 12.5.
            cmd.CommandText += vbNewLine & "Return convert(float, @mystring)"
            cmd.CommandText += vbNewLine & "End"
            cmd.ExecuteNonQuery()
            If newFunction Then
                ' The registry here is table routinen in schema his, whatever Schema the function
                ' itself was created in.
                cmd.CommandText = "insert into [his].[routinen] ([routine],[version]) values ("
                cmd.CommandText += "'val'," & Version.ToString
                cmd.CommandText += ")"
            Else
                cmd.CommandText = "update [his].[routinen] set [version] = " & Version.ToString
                cmd.CommandText += " where [routine] = 'val'"
            End If
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        End Try
    End Function


    ' Function "getColumnComment" for PostgreSQL
    Private Function insertFunctionGetColumnCommentPostgreSQL(ByRef cmd As NpgsqlCommand _
                                                              , Version As Integer _
                                                              , newFunction As Boolean _
                                                              , Optional schema As String = "dbo" _
                                                             ) As Boolean

        ' Reset so that a failure or a success is never reported with an exception from an earlier
        ' call.
        _lastException = Nothing
        Try

            ' CREATE Function
            cmd.CommandText = "CREATE OR REPLACE FUNCTION public.getcolumncomment("
            ' CREATE OR REPLACE lets this run again when the function already exists. The function
            ' is always created in the public schema.
            cmd.CommandText += vbNewLine & "mydb text,"
            cmd.CommandText += vbNewLine & "myschema text,"
            cmd.CommandText += vbNewLine & "mytable text,"
            cmd.CommandText += vbNewLine & "myfield text)"
            cmd.CommandText += vbNewLine & "RETURNS text"
            cmd.CommandText += vbNewLine & "LANGUAGE 'sql'"
            cmd.CommandText += vbNewLine & "AS $BODY$"
            cmd.CommandText += vbNewLine & "SELECT ("
            ' col_description needs the table's oid and the column number, so ordinal_position
            ' from information_schema is cast to int to serve as that number.
            cmd.CommandText += vbNewLine & "        SELECT pg_catalog.col_description(c.oid, cols.ordinal_position::int)"
            cmd.CommandText += vbNewLine & vbTab & vbTab & "FROM pg_catalog.pg_class c"
            ' The table name is wrapped in double quotes before the cast to regclass, so
            ' mixed-case table names keep their case when resolved to an oid.
            cmd.CommandText += vbNewLine & vbTab & "WHERE c.oid = (SELECT ('""' || cols.table_name || '""')::regclass::oid) And c.relname = cols.table_name"
            cmd.CommandText += vbNewLine & ") AS column_comment"
            cmd.CommandText += vbNewLine & "FROM information_schema.columns cols"
            cmd.CommandText += vbNewLine & "WHERE"
            ' $1 to $4 refer by position to mydb, myschema, mytable and myfield. If no column
            ' matches, the function returns NULL.
            cmd.CommandText += vbNewLine & "cols.table_catalog    = $1"
            cmd.CommandText += vbNewLine & "AND cols.table_schema = $2"
            cmd.CommandText += vbNewLine & "AND cols.table_name   = $3"
            cmd.CommandText += vbNewLine & "AND cols.column_name = $4"
            cmd.CommandText += vbNewLine & "$BODY$;"
            ' The ALTER FUNCTION statement is sent in the same CommandText as the CREATE, so both
            ' statements go to the server in one ExecuteNonQuery call and the function ends up
            ' owned by the postgres role.
            cmd.CommandText += vbNewLine & "ALTER FUNCTION public.getcolumncomment(text, text, text, text)"
            cmd.CommandText += vbNewLine & "OWNER TO postgres;"

            cmd.ExecuteNonQuery()
            If newFunction Then
                ' The registry table name is unqualified, so PostgreSQL resolves it through the
                ' session's search path.
                cmd.CommandText = "insert into routinen (routine,version) values ("
                cmd.CommandText += "'getColumnComment'," & Version.ToString
                cmd.CommandText += ")"
            Else
                cmd.CommandText = "update routinen set version = " & Version.ToString
                cmd.CommandText += " where routine = 'getColumnComment'"
            End If
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ' Function "getColumnComment" for SQL Server
    Private Function insertFunctionGetColumnCommentSQLServer(ByRef cmd As SqlCommand _
                                                             , Version As Integer _
                                                             , newFunction As Boolean _
                                                             , Optional schema As String = "dbo" _
                                                            ) As Boolean

        ' Cleared so that only an exception from this call can be seen after it returns.
        _lastException = Nothing
        Try

            ' CREATE Function
            cmd.CommandText = "CREATE FUNCTION [" & schema & "].[getColumnComment]"
            ' The function takes only a table name and a column name, so the lookup matches on
            ' those names without regard to schema.
            cmd.CommandText += vbNewLine & " (@Tabelle varchar(max), @Feld varchar(max)"
            cmd.CommandText += vbNewLine & ")"
            cmd.CommandText += vbNewLine & "RETURNS varchar(max)"
            cmd.CommandText += vbNewLine & "AS"
            cmd.CommandText += vbNewLine & "BEGIN"
            cmd.CommandText += vbNewLine & "DECLARE @ResultVar varchar(max)"
            ' The extended property value is cast to varchar(max) for the return type. The left
            ' join makes the result NULL when the column has no description.
            cmd.CommandText += vbNewLine & "SELECT @ResultVar = (select  cast(sep.value as varchar(max)) [Description]"
            cmd.CommandText += vbNewLine & "from sys.tables st"
            cmd.CommandText += vbNewLine & "inner join sys.columns sc on st.object_id = sc.object_id"
            cmd.CommandText += vbNewLine & "left join sys.extended_properties sep on st.object_id = sep.major_id"
            ' MS_Description is the extended property name under which SQL Server tools store
            ' column descriptions.
            cmd.CommandText += vbNewLine & "and sc.column_id = sep.minor_id and sep.name = 'MS_Description'"
            cmd.CommandText += vbNewLine & "where st.name = @Tabelle and sc.name = @Feld)"
            cmd.CommandText += vbNewLine & "RETURN  @ResultVar"
            cmd.CommandText += vbNewLine & "End"

            ' As with the other SQL Server methods, CREATE FUNCTION runs alone here, and the
            ' registry statement follows in its own call.
            cmd.ExecuteNonQuery()
            If newFunction Then
                cmd.CommandText = "insert into [his].[routinen] ([routine],[version]) values ("
                cmd.CommandText += "'getColumnComment'," & Version.ToString
                cmd.CommandText += ")"
            Else
                cmd.CommandText = "update [his].[routinen] set [version] = " & Version.ToString
                cmd.CommandText += " where [routine] = 'getColumnComment'"
            End If
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        End Try
    End Function

    ' Function "getColumnComment" for MariaDB
    Private Function insertFunctionGetColumnCommentMariaDB(ByRef cmd As MySqlCommand _
                                                           , Version As Integer _
                                                           , newFunction As Boolean _
                                                          ) As Boolean

        ' Reset before the attempt, so a False result is always paired with the exception from
        ' this call.
        _lastException = Nothing
        Try

            ' CREATE Function
            cmd.CommandText = "CREATE DEFINER =`root`@`%` FUNCTION `getColumnComment`("
            cmd.CommandText += vbNewLine & " `Datenbank` TEXT,"
            cmd.CommandText += vbNewLine & "`Tabelle` TEXT,"
            cmd.CommandText += vbNewLine & "`Feld` TEXT"
            cmd.CommandText += vbNewLine & ")"
            cmd.CommandText += vbNewLine & "RETURNS Text CHARSET utf8"
            cmd.CommandText += vbNewLine & "LANGUAGE Sql"
            ' The function is declared NOT DETERMINISTIC because it reads information_schema,
            ' whose contents change as columns and comments are altered.
            cmd.CommandText += vbNewLine & "Not DETERMINISTIC"
            cmd.CommandText += vbNewLine & "CONTAINS Sql"
            cmd.CommandText += vbNewLine & "Sql Security DEFINER"
            cmd.CommandText += vbNewLine & "COMMENT ''"
            cmd.CommandText += vbNewLine & "BEGIN"
            ' The subquery yields NULL when no column matches, and MariaDB returns an empty string
            ' when a column exists without a comment.
            cmd.CommandText += vbNewLine & "Return (select column_comment from information_schema.columns"
            cmd.CommandText += vbNewLine & "where table_schema = Datenbank"
            cmd.CommandText += vbNewLine & "And table_name = Tabelle"
            cmd.CommandText += vbNewLine & "And column_name = Feld);"
            cmd.CommandText += vbNewLine & "End"
            cmd.ExecuteNonQuery()
            If newFunction Then
                cmd.CommandText = "insert into `his.routinen` (`routine`,`version`) values ("
                cmd.CommandText += "'getColumnComment'," & Version.ToString
                cmd.CommandText += ")"
            Else
                cmd.CommandText = "update `his.routinen` set `version` = " & Version.ToString
                cmd.CommandText += " where `routine` = 'getColumnComment'"
            End If
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        End Try
    End Function


    ' Function "val" for MariaDB
    Private Function insertFunctionValMariaDB(ByRef cmd As MySqlCommand _
                                              , Version As Integer _
                                              , newFunction As Boolean _
                                             ) As Boolean

        ' Cleared so a stale exception is never reported for this call.
        _lastException = Nothing
        Try

            ' CREATE Function
            cmd.CommandText = "CREATE DEFINER=`root`@`127.0.0.1` FUNCTION val(`Wert` TINYTEXT)"
            ' The input is TINYTEXT and the result is double. The body only converts the value,
            ' which matches the NO SQL and DETERMINISTIC flags.
            cmd.CommandText += vbNewLine + "RETURNS double"
            cmd.CommandText += vbNewLine + "LANGUAGE Sql"
            cmd.CommandText += vbNewLine + "DETERMINISTIC"
            cmd.CommandText += vbNewLine + "NO SQL"
            cmd.CommandText += vbNewLine + "SQL SECURITY DEFINER"
            cmd.CommandText += vbNewLine + "BEGIN"
            cmd.CommandText += vbNewLine + "return convert(Wert, double);"
            cmd.CommandText += vbNewLine + "END;"
            cmd.ExecuteNonQuery()
            If newFunction Then
                ' The registry row uses the same single backtick-quoted `his.routinen` name as the
                ' dtos method.
                cmd.CommandText = "insert into `his.routinen` (`routine`,`version`) values ("
                cmd.CommandText += "'val'," & Version.ToString
                cmd.CommandText += ")"
            Else
                cmd.CommandText = "update `his.routinen` set `version` = " & Version.ToString
                cmd.CommandText += " where `routine` = 'val'"
            End If
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        End Try
    End Function

    ' Function "val" for PostgeSQL
    Private Function insertFunctionValPostgeSQL(ByRef cmd As Npgsql.NpgsqlCommand _
                                                , Version As Integer _
                                                , newFunction As Boolean _
                                               ) As Boolean

        ' Reset before the attempt, as in the other methods.
        _lastException = Nothing
        Try

            ' CREATE Function
            cmd.CommandText = "CREATE OR REPLACE FUNCTION public.val(mystring text)"
            cmd.CommandText += vbNewLine + "RETURNS double precision"
            cmd.CommandText += vbNewLine + "LANGUAGE 'plpgsql'"
            cmd.CommandText += vbNewLine + "AS $BODY$"
            cmd.CommandText += vbNewLine + "declare"
            cmd.CommandText += vbNewLine + "a text;"
            cmd.CommandText += vbNewLine + "begin"
            ' The parameter is copied into the local text variable a before it is converted.
            cmd.CommandText += vbNewLine + "a = mystring;"
            ' to_number with the pattern '9999999999.99999' reads up to ten integer digits and
            ' five decimal digits; '123.45' gives 123.45, and the numeric result is cast to double
            ' precision on return.
            cmd.CommandText += vbNewLine + "return to_number(a,'9999999999.99999');"
            cmd.CommandText += vbNewLine + "end;"
            cmd.CommandText += vbNewLine + "$BODY$;"
            ' This ALTER statement runs in the same command as the CREATE, so the function ends up
            ' owned by the postgres role.
            cmd.CommandText += vbNewLine + "ALTER FUNCTION public.val(text)"
            cmd.CommandText += vbNewLine + "OWNER TO postgres;"
            cmd.ExecuteNonQuery()
            If newFunction Then
                ' The registry table is unqualified here too, unlike the his-prefixed names used
                ' for MariaDB and SQL Server.
                cmd.CommandText = "insert into routinen (routine,version) values ("
                cmd.CommandText += "'val'," & Version.ToString
                cmd.CommandText += ")"
            Else
                cmd.CommandText = "update routinen set version = " & Version.ToString
                cmd.CommandText += " where routine = 'val'"
            End If
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        End Try
    End Function


    ' Function "fabtrim" for SQL Server
    Private Function insertFunctionFabTrimSQLServer(ByRef cmd As SqlCommand _
                                                    , Version As Integer _
                                                    , newFunction As Boolean _
                                                    , Optional Schema As String = "dbo" _
                                                   ) As Boolean

        ' Cleared so that only this call's exception can be reported.
        _lastException = Nothing
        Try

            ' CREATE Function
            cmd.CommandText = "CREATE FUNCTION [" & Schema & "].[fabtrim]"
            cmd.CommandText += vbNewLine & "("
            cmd.CommandText += vbNewLine & "@mystring varchar(max)"
            cmd.CommandText += vbNewLine & ")"
            cmd.CommandText += vbNewLine & "RETURNS varchar(max)"
            cmd.CommandText += vbNewLine & "AS"
            cmd.CommandText += vbNewLine & "BEGIN"
            cmd.CommandText += vbNewLine & "Declare @aString varchar(max)"
            cmd.CommandText += vbNewLine & "Declare @l1 int"
            cmd.CommandText += vbNewLine & "Declare @l2 int"
            cmd.CommandText += vbNewLine & "Declare @l3 int"
            ' The original length is saved in @l1. T-SQL len does not count trailing spaces, so
            ' both lengths ignore trailing blanks.
            cmd.CommandText += vbNewLine & "set @l1 = len(@myString)"
            ' Each replace removes one separator character: hyphen, slash, plus, hash, asterisk,
            ' dot, tilde, comma and space.
            cmd.CommandText += vbNewLine & "Set @aString = replace(@myString,'-','');"
            cmd.CommandText += vbNewLine & "Set @aString = replace(@aString,'/','');"
            cmd.CommandText += vbNewLine & "Set @aString = replace(@aString,'+','');"
            cmd.CommandText += vbNewLine & "Set @aString = replace(@aString,'#','');"
            cmd.CommandText += vbNewLine & "Set @aString = replace(@aString,'*','');"
            cmd.CommandText += vbNewLine & "Set @aString = replace(@aString,'.','');"
            cmd.CommandText += vbNewLine & "Set @aString = replace(@aString,'~','');"
            cmd.CommandText += vbNewLine & "Set @aString = replace(@aString,',','');"
            cmd.CommandText += vbNewLine & "Set @aString = replace(@aString,' ','');"
            cmd.CommandText += vbNewLine & "set @l2 = len(@aString)"
            ' @l3 is the number of characters removed, which is how much padding is needed to
            ' restore the original length.
            cmd.CommandText += vbNewLine & "set @l3 = @l1 - @l2"
            cmd.CommandText += vbNewLine & "declare @Filler varchar(max)"
            ' The padding is built from underscores so it can be turned into spaces in one final
            ' replace.
            cmd.CommandText += vbNewLine & "set @filler = replicate('_', @l3)"
            ' The result keeps the original length, with the removed characters moved to the end
            ' as spaces. For 'AB-12 3' (length 7) the stripped text is 'AB123' (length 5), @l3 is
            ' 2, and the result is 'AB123' followed by two spaces. Underscores already in the
            ' input also become spaces.
            cmd.CommandText += vbNewLine & "return replace( left(@aString,@l2) + @filler,'_',' ')"
            cmd.CommandText += vbNewLine & "End"
            cmd.ExecuteNonQuery()
            If newFunction Then
                ' newFunction picks between inserting the fabtrim registry row and updating its
                ' version in [his].[routinen].
                cmd.CommandText = "insert into [his].[routinen] ([routine],[version]) values ("
                cmd.CommandText += "'fabtrim'," & Version.ToString
                cmd.CommandText += ")"
            Else
                cmd.CommandText = "update [his].[routinen] set [version] = " & Version.ToString
                cmd.CommandText += " where [routine] = 'fabtrim'"
            End If
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            ' The caller can read the kept exception after a False result.
            _lastException = ex
            Return False
        End Try
    End Function
#End Region

End Class
