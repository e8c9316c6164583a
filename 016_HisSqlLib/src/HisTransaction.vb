' Wraps a DbTransaction so Commit and Rollback can be called through this type, while Trans
' exposes the inner object directly. Dispose disposes the inner transaction once; later calls do
' nothing.
Imports System.Data.Common

Public Class HisTransaction
    Implements IDisposable
    Private disposed As Boolean = False
    Private _trans As DbTransaction
    Public ReadOnly Property Trans As DbTransaction
        Get
            Return _trans
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposed Then
            If disposing Then
                _trans.Dispose()
                disposed = True
            End If
        End If
    End Sub

    Public Sub New(ByRef trans As DbTransaction)
        _trans = trans
    End Sub

    Public Sub Commit()
        _trans.Commit()
    End Sub

    Public Sub Rollback()
        _trans.Rollback()
    End Sub
End Class
