Option Strict On
Option Explicit On

''' <summary>
''' Klasse für eine Liste von Zeichenketten "Strings"
''' </summary>
''' <remarks></remarks>
Public Class StringCol
    Inherits System.Collections.CollectionBase
    ''' <summary>
    ''' Liefert oder verändert die angegebene Zeichenkette
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <exception cref="System.IndexOutOfRangeException">
    ''' Wenn Parameter index nicht als gültiger Index im Bereich der Auflistung angegeben ist
    ''' </exception>
    Default Public Property Item(ByVal index As Integer) As String
        Get
            ' The cast holds because the hooks below let only String values into the list.
            Return CStr(List(index))
        End Get
        Set(ByVal value As String)
            List(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Fügt am Ende der Auflistung eine Zeichenkette ein
    ''' </summary>
    ''' <param name="value">Die einzufügende Zeichenkette</param>
    ''' <returns>Der Index der hinzugefügten Zeichenkette</returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal value As String) As Integer
        ' Returns the new index, which equals Count before the call. On a list of 3 items it
        ' returns 3.
        Return List.Add(value)
    End Function

    ''' <summary>
    ''' Gibt den Index des ersten Auftretens einer Zeichenkette 
    ''' im gesamten List zurück.
    ''' </summary>
    ''' <param name="value">Zu suchende Zeichenkette</param>
    ''' <returns>Gefundener Index, oder -1 wenn value nicht in der SrtringList gefunden wird</returns>
    ''' <remarks></remarks>
    Public Function IndexOf(ByVal value As String) As Integer
        ' Duplicates are allowed, and the lowest matching index is returned. Matching uses
        ' String equality, so it is case-sensitive.
        Return List.IndexOf(value)
    End Function

    ''' <summary>
    ''' Fügt ein Eintrag an der angegebenen Stelle in der Liste ein
    ''' </summary>
    ''' <param name="index">Einfügeposition</param>
    ''' <param name="value">Einzufügende Zeichenkette</param>
    ''' <exception cref="System.ArgumentOutOfRangeException">
    ''' Wenn Parameter index keine Position innerhalb der aktuellen Liste ist
    ''' Wenn value ist keine Zeichenkette
    ''' </exception>
    ''' <remarks></remarks>
    Public Sub Insert(ByVal index As Integer, ByVal value As String)
        ' index may range from 0 to Count. Passing Count appends.
        List.Insert(index, value)
    End Sub

    ''' <summary>
    ''' Entfernt das erste Auftreten einer Zeichenkette aus der Liste
    ''' </summary>
    ''' <param name="value">Zu suchende Zeichenkette</param>
    ''' <exception cref="System.ArgumentException">
    ''' Wenn die Zeichenkette nicht auf der Liste vorkommt
    ''' </exception>
    ''' <remarks></remarks>
    Public Sub Remove(ByVal value As String)
        List.Remove(value)
    End Sub

    ''' <summary>
    ''' Stellt fest, ob eine Zeichenkette Mitglied eines Collection ist
    ''' </summary>
    ''' <param name="value">Die zu suchende Zeichenkette</param>
    ''' <returns>true, wenn die value mit dem Wert der aktuellen Liste übereinstimmt;
    ''' ansonsten, false.</returns>
    ''' <remarks></remarks>
    Public Function Contains(ByVal value As String) As Boolean
        Return List.Contains(value)
    End Function

    ''' <summary>
    ''' Behandlung von Vorgängen vor Einfügen eines Elements
    ''' </summary>
    ''' <param name="index">Der nullbasierter Index in dem 
    ''' ein value angegeben ist hinzugefügt wird.</param>
    ''' <param name="value">Der zu Einfügende Wert</param>
    ''' <exception cref="System.ArgumentException">
    ''' Wenn value ist keine Zeichenkette
    ''' </exception>
    ''' <remarks></remarks>
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' Same exact-type test as OnValidate. Since String cannot be inherited, only String
        ' itself passes.
        If (Not value.GetType Is Type.GetType("System.String")) Then
            Throw New ArgumentException("value must be of type String", "value")
        End If
    End Sub

    ''' <summary>
    ''' Vorgänge vor dem entfernen eines  Elements
    ''' </summary>
    ''' <param name="index">Der nullbasierter Index, in dem 
    ''' das Element gesuchten wird</param>
    ''' <param name="value">Das zu entfernende Element</param>
    ''' <exception cref="System.ArgumentException">
    ''' Wenn value ist keine Zeichenkette</exception>
    ''' <remarks></remarks>
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If (Not value.GetType Is Type.GetType("System.String")) Then
            Throw New ArgumentException("value must be of type String.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Behandlung von Vorgängen vor dem festlegen  eines Elements
    ''' </summary>
    ''' <param name="index">Der nullbasierter Index, an dem der Wert gespeichert wird</param>
    ''' <param name="oldValue">Zu ersetzende Zeichenkette</param>
    ''' <param name="newValue">Der neue Zeichenkette"</param>
    ''' <exception cref="System.ArgumentException">
    ''' Wenn value ist keine Zeichenkette</exception>
    ''' <remarks></remarks>
    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        ' Only newValue is tested. oldValue is already in the list and was tested when it was
        ' added.
        If (Not newValue.GetType Is Type.GetType("System.String")) Then
            Throw New ArgumentException("newValue must be of type String.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' Überprüft vor Hinzufügen eines Elements
    ''' </summary>
    ''' <param name="value">Die Zeichenkette, die hinzugefügt werden soll 
    ''' angegeben ist.</param>
    ''' <exception cref="System.ArgumentException">
    ''' Wenn value ist keine Zeichenkette</exception>
    ''' <remarks></remarks>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        ' CollectionBase also exposes IList, so any object could be added through that
        ' interface. This hook enforces String for every add, insert, set and remove. Passing
        ' Nothing fails earlier with a NullReferenceException from GetType, not with this
        ' ArgumentException.
        If (Not value.GetType Is Type.GetType("System.String")) Then
            Throw New ArgumentException("value must be of type String.")
        End If
    End Sub
End Class
