' Wraps a DbDataReader so callers read query results the same way for every supported database. A
' reader is opened either from a ready DbCommand or from SQL text. For SQL text, the second
' constructor builds a provider command that matches the connection's type. Every other member
' forwards to the inner reader. Callers advance with read() and then fetch columns by position or
' by name, and each by-name call resolves the position through GetOrdinal again.
Imports System.Data.Common

Public Class HisDataReader
    Implements IDisposable
    Protected _Connection As HisConnection
    Public Property _reader As DbDataReader
    Private disposed As Boolean = False
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Dispose closes the reader and drops the reader reference; close() only closes the
    ''' reader. Any later member call throws NullReferenceException.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposed Then
            disposed = True
            If disposing AndAlso _reader IsNot Nothing Then _reader.Dispose()
            _reader = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The command runs at once, with whatever timeout, parameters and transaction the caller
    ''' already set on it.
    ''' </summary>
    Public Sub New(ByRef connection As HisConnection, ByRef cmd As DbCommand)
        _Connection = connection
        _reader = cmd.ExecuteReader()
    End Sub

    Public Sub New(ByRef Connection As HisConnection, ByVal query As String)
        _Connection = Connection
        ' The connection's type decides which provider command is built. A type without a case
        ' here, such as UNBEKANNT, throws before any query runs.
        Select Case Connection.connectionType
            Case HisConnection.DBType.MariaDB
                With New MySql.Data.MySqlClient.MySqlCommand(query, Connection.Connection)
                    ' A CommandTimeout of 0 lets the query run with no time limit.
                    .CommandTimeout = 0
                    _reader = .ExecuteReader
                End With
            Case HisConnection.DBType.SQLServer
                With New SqlClient.SqlCommand(query, Connection.Connection)
                    .CommandTimeout = 0
                    _reader = .ExecuteReader
                End With
            Case HisConnection.DBType.Postgres
                With New Npgsql.NpgsqlCommand(query, Connection.Connection)
                    .CommandTimeout = 0
                    _reader = .ExecuteReader()
                End With
            Case Else
                Throw New Exception("Ungültiger Verbindungstyp")
        End Select
    End Sub

    ''' <summary>
    ''' Values come back as Object. A SQL NULL arrives as DBNull.Value, not Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(Nummer As Integer) As Object
        Get
            Return _reader(Nummer)
        End Get
    End Property

    Default Public ReadOnly Property Item(Name As String) As Object
        Get
            Return _reader(Name)
        End Get
    End Property

    ''' <summary>
    ''' Moves to the next row and returns False once the rows run out. It must be called once before
    ''' the first row's columns can be read.
    ''' </summary>
    Public Function read() As Boolean
        Return _reader.Read
    End Function

    ''' <summary>
    ''' Answers whether the result has any rows at all, whatever the current position, so it can be
    ''' checked before the first read().
    ''' </summary>
    Public ReadOnly Property hasRows As Boolean
        Get
            Return _reader.HasRows
        End Get
    End Property

    ''' <summary>
    ''' Only a position is accepted here; for a named column pass getOrdinal(name). The typed
    ''' getters below throw on DBNull, so test with this first.
    ''' </summary>
    Public Function IsDBNull(Field As Integer) As Boolean
        Return _reader.IsDBNull(Field)
    End Function

    Public ReadOnly Property IsClosed As Boolean
        Get
            Return _reader.IsClosed
        End Get
    End Property

    Public Function getValue(Field As String) As Object
        Return _reader.GetValue(_reader.GetOrdinal(Field))
    End Function

    Public Function getOrdinal(Name As String) As Integer
        Return _reader.GetOrdinal(Name)
    End Function

    ''' <summary>
    ''' Copies the current row into the array, up to the array's length, and returns how many values
    ''' were copied. A 3-element array on a 5-column row receives the first 3 columns and returns 3.
    ''' </summary>
    Public Function getValues(ByRef values() As Object) As Integer
        Return _reader.GetValues(values)
    End Function

    Public Function getValue(Nummer As Integer) As Object
        Return _reader.GetValue(Nummer)
    End Function

    Public Function getInt(Nummer As Integer) As Integer
        Return _reader.GetInt32(Nummer)
    End Function

    Public Function getInt(Field As String) As Integer
        Return _reader.GetInt32(_reader.GetOrdinal(Field))
    End Function

    Public Function GetInt32(Nummer As Integer) As Integer
        Return _reader.GetInt32(Nummer)
    End Function

    Public Function GetInt32(Field As String) As Integer
        Return _reader.GetInt32(_reader.GetOrdinal(Field))
    End Function


    Public Function GetInt64(Nummer As Integer) As Int64
        Return _reader.GetInt64(Nummer)
    End Function

    Public Function GetInt64(Field As String) As Int64
        Return _reader.GetInt64(_reader.GetOrdinal(Field))
    End Function

    Public Function getString(Field As String) As String
        Return _reader.GetString(_reader.GetOrdinal(Field))
    End Function

    Public Function getString(Nummer As Integer) As String
        Return _reader.GetString(Nummer)
    End Function

    ''' <summary>
    ''' getDate and getDateTime behave identically: both return the full DateTime, and neither
    ''' strips the time of day.
    ''' </summary>
    Public Function getDate(Field As String) As DateTime
        Return _reader.GetDateTime(_reader.GetOrdinal(Field))
    End Function

    Public Function getDateTime(Field As String) As DateTime
        Return _reader.GetDateTime(_reader.GetOrdinal(Field))
    End Function

    Public Function getDate(Nummer As Integer) As DateTime
        Return _reader.GetDateTime(Nummer)
    End Function

    Public Function getDateTime(Nummer As Integer) As DateTime
        Return _reader.GetDateTime(Nummer)
    End Function

    Public Function getDecimal(Field As String) As Decimal
        Return _reader.GetDecimal(_reader.GetOrdinal(Field))
    End Function

    Public Function getDecimal(Field As Integer) As Decimal
        Return _reader.GetDecimal(Field)
    End Function

    Public Function getDouble(Field As String) As Double
        Return _reader.GetDouble(_reader.GetOrdinal(Field))
    End Function

    Public Function getDouble(Field As Integer) As Double
        Return _reader.GetDouble(Field)
    End Function


    ''' <summary>
    ''' Closes the inner reader but keeps the reference, so IsClosed still answers afterwards,
    ''' unlike after Dispose.
    ''' </summary>
    Public Sub close()
        _reader.Close()
    End Sub

End Class
