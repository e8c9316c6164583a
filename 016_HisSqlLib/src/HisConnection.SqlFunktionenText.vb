' Installs helper SQL functions (fabtrim, str, strzero) on PostgreSQL, MariaDB or SQL Server, and
' records each routine's version in a routinen table. Each installer takes a caller-supplied
' command and first runs the CREATE statement or statements. Only if all of them succeed does it
' write the version row, inserting it when newFunction is True and updating it otherwise. The
' installers never throw: a failure is stored in _lastException and they return False, while
' success leaves _lastException as Nothing. The command is reused for every statement, so on
' return its CommandText holds the last statement that was run.
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Npgsql

Partial Public Class HisConnection
    Implements IDisposable

#Region "Attributes"


#End Region

    ''' <summary>
    ''' Installs fabtrim on PostgreSQL. The function removes separator characters, right-pads the
    ''' result with spaces back to the input's length and upper-cases it, so every input keeps its
    ''' character length.
    ''' </summary>
    Private Function insertFunctionFabTrimPostgreSQL(ByRef cmd As NpgsqlCommand, Version As Integer, newFunction As Boolean) As Boolean
        ' Cleared first so that, after this call, _lastException belongs to this call: Nothing on
        ' success, the caught exception on failure.
        _lastException = Nothing
        Try
            ' CREATE OR REPLACE lets the same call both install and upgrade the function, so
            ' rerunning it on an existing database does not fail.
            cmd.CommandText = "CREATE OR REPLACE FUNCTION public.fabtrim(val text)"
            cmd.CommandText &= vbCrLf & "RETURNS text"
            cmd.CommandText &= vbCrLf & "LANGUAGE 'plpgsql'"
            cmd.CommandText &= vbCrLf & "AS $BODY$"
            cmd.CommandText &= vbCrLf & "declare"
            cmd.CommandText &= vbCrLf & "aString text;"
            cmd.CommandText &= vbCrLf & "l Integer;"
            cmd.CommandText &= vbCrLf & "begin"
            ' l holds the original length so the padding step can restore it. For example, 'ab-1/2
            ' c' has length 8 and shrinks to 'ab12c' once the nine characters are removed.
            cmd.CommandText &= vbCrLf & "l = length(val);"
            cmd.CommandText &= vbCrLf & "aString = replace(val,'-','');"
            cmd.CommandText &= vbCrLf & "aString = replace(aString,'/','');"
            cmd.CommandText &= vbCrLf & "aString = replace(aString,'+','');"
            cmd.CommandText &= vbCrLf & "aString = replace(aString,'#','');"
            cmd.CommandText &= vbCrLf & "aString = replace(aString,'*','');"
            cmd.CommandText &= vbCrLf & "aString = replace(aString,'.','');"
            cmd.CommandText &= vbCrLf & "aString = replace(aString,'~','');"
            cmd.CommandText &= vbCrLf & "aString = replace(aString,',','');"
            cmd.CommandText &= vbCrLf & "aString = replace(aString,' ','');"
            ' Pads back to l, giving 'ab12c   '; upper then returns 'AB12C   '. The removals only
            ' shorten the string, so rpad never has to cut it.
            cmd.CommandText &= vbCrLf & "aString = rpad(aString,l,' ');"
            cmd.CommandText &= vbCrLf & "return upper(aString);"
            cmd.CommandText &= vbCrLf & "end;"
            cmd.CommandText &= vbCrLf & "$BODY$;"
            cmd.ExecuteNonQuery()

            ' With newFunction True a fresh routinen row is inserted; otherwise the existing row's
            ' version is overwritten. An update that matches no row changes nothing and raises no
            ' error.
            If newFunction Then
                cmd.CommandText = "insert into routinen (routine,version) values ("
                cmd.CommandText &= "'fabtrim'," & Version.ToString
                cmd.CommandText &= ")"

            Else
                cmd.CommandText = "update routinen set version = " & Version.ToString
                cmd.CommandText &= " where routine = 'fabtrim'"
            End If
            ' This runs only after the CREATE succeeded, so a version is never recorded for a
            ' function that failed to install.
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Installs the MariaDB variant of fabtrim. It uses the same remove, pad and upper-case steps
    ''' as the PostgreSQL variant but works on TINYTEXT.
    ''' </summary>
    Private Function insertFunctionFabTrimMariaDB(ByRef cmd As MySqlCommand, Version As Integer, newFunction As Boolean) As Boolean
        _lastException = Nothing
        Try
            ' Plain CREATE, without OR REPLACE, fails when fabtrim already exists, so in that case
            ' the call returns False and the version row is left untouched.
            cmd.CommandText = "CREATE DEFINER=`root`@`127.0.0.1` FUNCTION fabtrim(`myString` TINYTEXT)"
            cmd.CommandText &= vbCrLf & "RETURNS TINYTEXT CHARSET utf8"
            cmd.CommandText &= vbCrLf & "LANGUAGE Sql"
            cmd.CommandText &= vbCrLf & "DETERMINISTIC"
            cmd.CommandText &= vbCrLf & "NO SQL"
            cmd.CommandText &= vbCrLf & "SQL SECURITY DEFINER"
            cmd.CommandText &= vbCrLf & "BEGIN"

            cmd.CommandText &= vbCrLf & "DECLARE aString tinytext;"
            cmd.CommandText &= vbCrLf & "DECLARE l int;"

            ' char_length counts characters rather than bytes, so the padding below restores the
            ' character length of multibyte input.
            cmd.CommandText &= vbCrLf & "set l = char_length(myString);"
            cmd.CommandText &= vbCrLf & "Set aString = replace(myString,'-','');"
            cmd.CommandText &= vbCrLf & "Set aString = replace(aString,'/','');"
            cmd.CommandText &= vbCrLf & "Set aString = replace(aString,'+','');"
            cmd.CommandText &= vbCrLf & "Set aString = replace(aString,'#','');"
            cmd.CommandText &= vbCrLf & "Set aString = replace(aString,'*','');"
            cmd.CommandText &= vbCrLf & "Set aString = replace(aString,'.','');"
            cmd.CommandText &= vbCrLf & "Set aString = replace(aString,'~','');"
            cmd.CommandText &= vbCrLf & "Set aString = replace(aString,',','');"
            cmd.CommandText &= vbCrLf & "Set aString = replace(aString,' ','');"
            ' Restores the original character count with trailing spaces before the result is
            ' upper-cased.
            cmd.CommandText &= vbCrLf & "set aString = rpad(aString,l,' ');"
            cmd.CommandText &= vbCrLf & "return upper(aString);"
            cmd.CommandText &= vbCrLf & "END;"
            cmd.ExecuteNonQuery()

            ' The MariaDB version record uses the backticked `his.routinen` name, not the bare
            ' routinen used by the PostgreSQL installers.
            If newFunction Then
                cmd.CommandText = "insert into `his.routinen` (`routine`,`version`) values ("
                cmd.CommandText &= "'fabtrim'," & Version.ToString
                cmd.CommandText &= ")"

            Else
                cmd.CommandText = "update `his.routinen` set `version` = " & Version.ToString
                cmd.CommandText &= " where `routine` = 'fabtrim'"
            End If
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Installs three str overloads on PostgreSQL, for bigint, double precision and money. They are
    ''' created one after another, so if a later one fails, the earlier ones stay installed and no
    ''' version is written.
    ''' </summary>
    Private Function insertFunctionStrPostgreSQL(ByRef cmd As NpgsqlCommand, Version As Integer, newFunction As Boolean) As Boolean
        _lastException = Nothing
        Try
            cmd.CommandText = "CREATE OR REPLACE FUNCTION public.str(val bigint,len integer)"
            cmd.CommandText &= vbCrLf & "RETURNS text"
            cmd.CommandText &= vbCrLf & "LANGUAGE 'plpgsql'"
            cmd.CommandText &= vbCrLf & "AS $BODY$"
            cmd.CommandText &= vbCrLf & "declare"
            cmd.CommandText &= vbCrLf & "v text;"
            cmd.CommandText &= vbCrLf & "begin"
            ' Builds a to_char pattern of len nines; a 9 prints a digit or a leading blank.
            cmd.CommandText &= vbCrLf & "v = lpad('', len,'9');"
            ' For example, with val 42 and len 5 the pattern is '99999' and the result is '
            ' 42', where to_char adds one position for the sign. A value with more digits than the
            ' pattern is printed as '#' characters.
            cmd.CommandText &= vbCrLf & "return to_char(val,v);"
            cmd.CommandText &= vbCrLf & "end;"
            cmd.CommandText &= vbCrLf & "$BODY$;"
            ' Each overload is followed by an ALTER that sets its owner, so all three end up with
            ' the same owner whichever role ran the CREATE.
            cmd.CommandText &= vbCrLf & "ALTER FUNCTION public.str(bigint, integer)"
            cmd.CommandText &= vbCrLf & "OWNER TO postgres;"
            cmd.ExecuteNonQuery()

            cmd.CommandText = "CREATE OR REPLACE FUNCTION public.str(val double precision, leng integer, decs integer)"
            cmd.CommandText &= vbCrLf & "RETURNS text"
            cmd.CommandText &= vbCrLf & "LANGUAGE 'plpgsql'"
            cmd.CommandText &= vbCrLf & "AS $BODY$"
            cmd.CommandText &= vbCrLf & "declare"
            cmd.CommandText &= vbCrLf & "v text;"
            cmd.CommandText &= vbCrLf & "n text;"
            cmd.CommandText &= vbCrLf & "begin"
            ' leng nines before the point and decs zeros after it. For example, leng 3 and decs 2
            ' give '999.00', so 3.14159 becomes '   3.14'.
            cmd.CommandText &= vbCrLf & "v = lpad('', leng,'9');"
            cmd.CommandText &= vbCrLf & "n = lpad('',decs,'0');"
            cmd.CommandText &= vbCrLf & "v = concat (v , '.' , n);"
            cmd.CommandText &= vbCrLf & "return to_char(val,v);"
            cmd.CommandText &= vbCrLf & "end;"
            cmd.CommandText &= vbCrLf & "$BODY$;"
            cmd.CommandText &= vbCrLf & "ALTER FUNCTION public.str(double precision, integer, integer)"
            cmd.CommandText &= vbCrLf & "OWNER TO postgres;"
            cmd.ExecuteNonQuery()


            cmd.CommandText = ""
            ' The CommandText was reset to empty just before, so this line only adds a harmless
            ' leading line break.
            cmd.CommandText &= vbCrLf & "CREATE OR REPLACE FUNCTION public.str(val money, leng integer, decs integer)"
            cmd.CommandText &= vbCrLf & "RETURNS text"
            cmd.CommandText &= vbCrLf & "LANGUAGE 'plpgsql'"
            cmd.CommandText &= vbCrLf & "AS $BODY$"
            cmd.CommandText &= vbCrLf & "declare"
            cmd.CommandText &= vbCrLf & "v text;"
            cmd.CommandText &= vbCrLf & "n text;"
            cmd.CommandText &= vbCrLf & "d double precision;"
            cmd.CommandText &= vbCrLf & "begin"
            ' The money value is assigned to the double precision variable d so it can be
            ' formatted with the same pattern as the double overload.
            cmd.CommandText &= vbCrLf & "d = val;"
            cmd.CommandText &= vbCrLf & "v = lpad('', leng,'9');"
            cmd.CommandText &= vbCrLf & "n = lpad('', decs,'0');"
            cmd.CommandText &= vbCrLf & "v = concat (v , '.' , n);"
            cmd.CommandText &= vbCrLf & "Return to_char(d,v);"
            cmd.CommandText &= vbCrLf & "End;"
            cmd.CommandText &= vbCrLf & "$BODY$;"
            cmd.CommandText &= vbCrLf & "ALTER FUNCTION public.str(money, integer, integer)"
            cmd.CommandText &= vbCrLf & "OWNER TO postgres;"
            cmd.ExecuteNonQuery()


            ' The version row is written once for all three overloads, under the single name
            ' 'str'.
            If newFunction Then
                cmd.CommandText = "insert into routinen (routine,version) values ("
                cmd.CommandText &= "'str'," & Version.ToString
                cmd.CommandText &= ")"

            Else
                cmd.CommandText = "update routinen set version = " & Version.ToString
                cmd.CommandText &= " where routine = 'str'"
            End If
            cmd.ExecuteNonQuery()


            Return True

        Catch ex As Exception
            _lastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Installs the MariaDB str as a single function on DOUBLE, with the width and decimal count as
    ''' parameters.
    ''' </summary>
    Private Function insertFunctionStrMariaDB(ByRef cmd As MySqlCommand, Version As Integer, newFunction As Boolean) As Boolean
        _lastException = Nothing
        Try
            cmd.CommandText = "CREATE DEFINER=`root`@`127.0.0.1` FUNCTION str(`Wert` DOUBLE, `Länge` INT, `Nachkommastellen` INT)"
            cmd.CommandText &= vbCrLf & "RETURNS TINYTEXT CHARSET utf8"
            cmd.CommandText &= vbCrLf & "LANGUAGE Sql"
            cmd.CommandText &= vbCrLf & "DETERMINISTIC"
            cmd.CommandText &= vbCrLf & "NO SQL"
            cmd.CommandText &= vbCrLf & "SQL SECURITY DEFINER"
            cmd.CommandText &= vbCrLf & "BEGIN"

            cmd.CommandText &= vbCrLf & "DECLARE result tinytext;"
            cmd.CommandText &= vbCrLf & "DECLARE r tinytext;"
            ' MariaDB FORMAT rounds to Nachkommastellen and inserts comma group separators. For
            ' example, 1234.5 with 2 decimals gives '1,234.50'.
            cmd.CommandText &= vbCrLf & "set r = format(Wert,Nachkommastellen);"
            ' Strips the group separators, so '1,234.50' becomes '1234.50'.
            cmd.CommandText &= vbCrLf & "set r = replace(r,',','');"
            ' The width adds one for the decimal point: Länge 6 and 2 decimals give 9, so the
            ' result is '  1234.50'. A longer string is cut to that width by lpad, keeping its
            ' leftmost characters.
            cmd.CommandText &= vbCrLf & "set result = lpad( r, Länge+Nachkommastellen+1, ' ');"
            cmd.CommandText &= vbCrLf & "return result;"
            cmd.CommandText &= vbCrLf & "END;"
            cmd.ExecuteNonQuery()

            If newFunction Then
                cmd.CommandText = "insert into `his.routinen` (`routine`,`version`) values ("
                cmd.CommandText &= "'str'," & Version.ToString
                cmd.CommandText &= ")"

            Else
                cmd.CommandText = "update `his.routinen` set `version` = " & Version.ToString
                cmd.CommandText &= " where `routine` = 'str'"
            End If
            cmd.ExecuteNonQuery()

            Return True
        Catch ex As Exception
            _lastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Installs strzero on SQL Server in the given schema (dbo by default). It formats a float with
    ''' leading zeros using a .NET-style FORMAT pattern.
    ''' </summary>
    Private Function insertFunctionStrZeroSQLServer(ByRef cmd As SqlCommand, Version As Integer, newFunction As Boolean, Optional Schema As String = "dbo") As Boolean
        _lastException = Nothing
        Try
            ' The schema name is bracket-quoted, and every ] inside it is doubled, so the whole
            ' name stays one identifier. Plain CREATE FUNCTION fails if strzero already exists
            ' there.
            cmd.CommandText = "CREATE FUNCTION [" & Replace(Schema, "]", "]]") & "].[strzero]"
            cmd.CommandText &= vbCrLf & "("
            cmd.CommandText &= vbCrLf & "@Wert float,"
            cmd.CommandText &= vbCrLf & "@Länge int,"
            cmd.CommandText &= vbCrLf & "@Nachkommastellen int"
            cmd.CommandText &= vbCrLf & ")"
            cmd.CommandText &= vbCrLf & "RETURNS varchar(max)"
            cmd.CommandText &= vbCrLf & "AS"
            cmd.CommandText &= vbCrLf & "BEGIN"

            cmd.CommandText &= vbCrLf & "declare @v varchar(100)"
            cmd.CommandText &= vbCrLf & "Declare @n varchar(100)"
            cmd.CommandText &= vbCrLf & "Declare @raster varchar(201)"
            cmd.CommandText &= vbCrLf & "DECLARE @r varchar(max)"
            ' @v and @n are varchar(100), so lengths are only meaningful up to 100 characters
            ' each.
            cmd.CommandText &= vbCrLf & "set @v = REPLICATE('0',@Länge)"
            cmd.CommandText &= vbCrLf & "set @n = REPLICATE('0',@Nachkommastellen)"
            cmd.CommandText &= vbCrLf & "set @raster = @v"
            ' The '.' and the decimal zeros are appended only when decimals are requested, so a
            ' count of 0 yields an integer pattern such as '00000'.
            cmd.CommandText &= vbCrLf & "if @Nachkommastellen > 0"
            cmd.CommandText &= vbCrLf & "begin"
            cmd.CommandText &= vbCrLf & vbTab & "set @raster = @v + '.' + @n"
            cmd.CommandText &= vbCrLf & "end"
            ' For example, @Länge 5 and 2 decimals give the pattern '00000.00', so 3.14159 formats
            ' as '00003.14'. A '0' sets a minimum number of digits, so larger values still show
            ' every integer digit.
            cmd.CommandText &= vbCrLf & "set @r = FORMAT(@Wert, @raster)"
            cmd.CommandText &= vbCrLf & "return @r"
            cmd.CommandText &= vbCrLf & "END"
            cmd.ExecuteNonQuery()

            ' The version goes into [his].[routinen] whatever Schema the function was created in.
            If newFunction Then
                cmd.CommandText = "insert into [his].[routinen] ([routine],[version]) values ("
                cmd.CommandText &= "'strzero'," & Version.ToString
                cmd.CommandText &= ")"

            Else
                cmd.CommandText = "update [his].[routinen] set [version] = " & Version.ToString
                cmd.CommandText &= " where [routine] = 'strzero'"
            End If
            cmd.ExecuteNonQuery()

            Return True

        Catch ex As Exception
            _lastException = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Installs two strzero overloads on PostgreSQL, for bigint and for double precision, which
    ''' zero-fill the integer part.
    ''' </summary>
    Private Function insertFunctionStrZeroPostgreSQL(ByRef cmd As NpgsqlCommand, Version As Integer, newFunction As Boolean) As Boolean
        _lastException = Nothing
        Try
            cmd.CommandText = "CREATE OR REPLACE FUNCTION public.strzero(val bigint, leng integer)"
            cmd.CommandText &= vbCrLf & "RETURNS text"
            cmd.CommandText &= vbCrLf & "LANGUAGE 'plpgsql'"
            cmd.CommandText &= vbCrLf & "AS $BODY$"
            cmd.CommandText &= vbCrLf & "declare"
            cmd.CommandText &= vbCrLf & "v text;"
            cmd.CommandText &= vbCrLf & "begin"
            ' lpad pads or cuts '0' to exactly leng characters, giving a pattern of leng zeros,
            ' for example '00000' when leng is 5.
            cmd.CommandText &= vbCrLf & "v = lpad('0', leng,'0');"
            ' to_char(42,'00000') gives ' 00042', and the trim removes the blank reserved for the
            ' sign, leaving '00042'. A negative value keeps its '-', as in '-00042'.
            cmd.CommandText &= vbCrLf & "return trim(leading from to_char(val,v));"
            cmd.CommandText &= vbCrLf & "end"
            cmd.CommandText &= vbCrLf & "$BODY$;"
            cmd.CommandText &= vbCrLf & "ALTER FUNCTION public.strzero(bigint, integer)"
            cmd.CommandText &= vbCrLf & "OWNER TO postgres;"
            cmd.ExecuteNonQuery()

            cmd.CommandText = "CREATE OR REPLACE FUNCTION public.strzero(val double precision, leng integer, decs integer)"
            cmd.CommandText &= vbCrLf & "RETURNS text"
            cmd.CommandText &= vbCrLf & "LANGUAGE 'plpgsql'"
            cmd.CommandText &= vbCrLf & "AS $BODY$"
            cmd.CommandText &= vbCrLf & "declare"
            cmd.CommandText &= vbCrLf & "v text;"
            cmd.CommandText &= vbCrLf & "n text;"
            cmd.CommandText &= vbCrLf & "begin"
            cmd.CommandText &= vbCrLf & "v = lpad('0', leng,'0');"
            cmd.CommandText &= vbCrLf & "n = lpad('0', decs,'0');"
            cmd.CommandText &= vbCrLf & "v = concat (v , '.' , n);"
            ' With leng 3 and decs 2 the pattern is '000.00', so 3.14159 gives ' 003.14' and the
            ' trim leaves '003.14'.
            cmd.CommandText &= vbCrLf & "return trim(leading from to_char(val,v));"
            cmd.CommandText &= vbCrLf & "end"
            cmd.CommandText &= vbCrLf & "$BODY$;"
            cmd.CommandText &= vbCrLf & "ALTER FUNCTION public.strzero(double precision, integer, integer)"
            cmd.CommandText &= vbCrLf & "OWNER TO postgres;"
            cmd.ExecuteNonQuery()

            ' As in the other installers, the version row is written only after both overloads
            ' have been created.
            If newFunction Then
                cmd.CommandText = "insert into routinen (routine,version) values ("
                cmd.CommandText &= "'strzero'," & Version.ToString
                cmd.CommandText &= ")"

            Else
                cmd.CommandText = "update routinen set version = " & Version.ToString
                cmd.CommandText &= " where routine = 'strzero'"
            End If
            cmd.ExecuteNonQuery()

            Return True
        Catch ex As Exception
            _lastException = ex
            Return False

        End Try

    End Function

End Class
