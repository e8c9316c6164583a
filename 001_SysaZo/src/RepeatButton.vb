' A Button that keeps raising Click while the mouse is held down on it. Pressing starts a timer
' and releasing stops it. Each tick calls OnClick, so repeats come every Interval milliseconds,
' 200 by default.
Imports System
Imports System.Windows.Forms
'#######################################################################################################################
'#######################################################################################################################
Public Class RepeatButton
    Inherits Button

    Public Timer As Windows.Forms.Timer

    Sub New()
        Timer = New Windows.Forms.Timer()
        AddHandler Timer.Tick, AddressOf OnTimer
        Timer.Enabled = False
        Timer.Interval = 200
    End Sub

    ''' <summary>
    ''' Repeat period in milliseconds, passed straight to the timer.
    ''' </summary>
    Public Property Interval() As Integer
        Get
            Return Timer.Interval
        End Get
        Set(ByVal value As Integer)
            Timer.Interval = value
        End Set
    End Property

    Private Sub OnTimer(sender As Object, e As EventArgs)
        ' Raises the Click event in the same way a normal click does, so Click handlers run once
        ' per tick.
        Me.OnClick(EventArgs.Empty)
    End Sub

    Private Sub RepeatButton_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' The first repeat comes one interval after the press.
        Timer.Enabled = True
    End Sub

    Private Sub RepeatButton_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Timer.Enabled = False
    End Sub

End Class
