Imports System.Data.Common
Imports System.Text.RegularExpressions

''' <summary>
''' Command on a HisConnection: the provider command (MySql, SqlClient or Npgsql) comes from the
''' connection itself. Parameters are collected by name and handed to it as real parameters each
''' time the command runs.
''' </summary>
Public Class HisCommand
    Implements IDisposable
    Protected _Connection As HisConnection
    Protected _Transaction As HisTransaction
    Private _cmd As DbCommand
    Private _strCommandText As String
    Private disposed As Boolean = False
    Public Property Parameters As New Dictionary(Of String, Object)

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposed Then
            If disposing Then
                _cmd.Dispose()
                disposed = True
            End If
        End If
    End Sub

    Public Sub New(ByRef connection As HisConnection, Optional ByVal commandText As String = "")
        _Connection = connection
        _cmd = connection.Connection.CreateCommand()
        _strCommandText = commandText
    End Sub

    Public ReadOnly Property Connection As HisConnection
        Get
            Return _Connection
        End Get
    End Property

    Public Property CommandText As String
        Get
            Return _strCommandText
        End Get
        Set(value As String)
            _strCommandText = value
        End Set
    End Property

    Public Property CommandTimeout As Integer
        Get
            Return _cmd.CommandTimeout
        End Get
        Set(value As Integer)
            _cmd.CommandTimeout = value
        End Set
    End Property

    Public Property CommandType As CommandType
        Get
            Return _cmd.CommandType
        End Get
        Set(value As CommandType)
            _cmd.CommandType = value
        End Set
    End Property

    Public Property Transaction As HisTransaction
        Get
            Return _Transaction
        End Get
        Set(value As HisTransaction)
            _Transaction = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing as a value is sent as NULL.
    ''' </summary>
    Private Sub setParameters()
        _cmd.CommandText = If(_Connection.connectionType = HisConnection.DBType.MariaDB, FuerMariaDB(_strCommandText), _strCommandText)
        _cmd.Parameters.Clear()
        For Each p As KeyValuePair(Of String, Object) In Parameters
            Dim par As DbParameter = _cmd.CreateParameter()
            par.ParameterName = p.Key
            par.Value = If(p.Value, DBNull.Value)
            _cmd.Parameters.Add(par)
        Next
        _cmd.Transaction = If(_Transaction Is Nothing, Nothing, _Transaction.Trans)
    End Sub

    ''' <summary>
    ''' The T-SQL forms the queries written for SQL Server use, in MariaDB's form: "dbo." (or
    ''' "[dbo].") before a name is dropped, ISNULL(a, b) becomes IFNULL(a, b), the
    ''' "SELECT CAST(scope_identity() AS bigint)" after an INSERT becomes "; SELECT LAST_INSERT_ID()",
    ''' "SELECT TOP n ..." becomes "SELECT ... LIMIT n", and [name] becomes `name`.
    ''' </summary>
    Private Shared Function FuerMariaDB(strSql As String) As String
        strSql = Regex.Replace(strSql, "(\[dbo\]|\bdbo)\.", "", RegexOptions.IgnoreCase)
        strSql = Regex.Replace(strSql, "\bISNULL(\s*\((?=[^()]*(\([^()]*\)[^()]*)*,))", "IFNULL$1", RegexOptions.IgnoreCase)
        strSql = Regex.Replace(strSql, "\s*;?\s*SELECT\s+CAST\s*\(\s*scope_identity\s*\(\s*\)\s+AS\s+bigint\s*\)", "; SELECT LAST_INSERT_ID()", RegexOptions.IgnoreCase)
        Dim m As Match = Regex.Match(strSql, "^(\s*SELECT\s+)TOP\s+(\d+)\s+(.*?)[\s;]*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If m.Success Then strSql = m.Groups(1).Value & m.Groups(3).Value & " LIMIT " & m.Groups(2).Value
        Return Regex.Replace(strSql, "\[(\w+)\]", "`$1`")
    End Function

    Public Function ExecuteNonQuery() As Integer
        setParameters()
        Return _cmd.ExecuteNonQuery()
    End Function

    Public Function ExecuteScalar() As Object
        setParameters()
        Return _cmd.ExecuteScalar()
    End Function

    Public Function ExecuteReader() As HisDataReader
        setParameters()
        Return New HisDataReader(_Connection, _cmd)
    End Function
End Class
