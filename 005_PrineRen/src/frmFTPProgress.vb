''' <summary>
''' A progress dialog for a long operation: the caller sets the texts, the bar range and the value
''' through write-only properties and polls Canceled inside its loop. The cancel button only sets a
''' flag, so stopping is left to the caller. Reset restores the defaults and clears the flag, so one
''' instance can be reused; the constructor calls it after InitializeComponent.
''' </summary>
Public Class frmFTPProgress

    Private m_bCanceled As Boolean

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Call Reset()

    End Sub

    ''' <summary>
    ''' The range is set before the value, so that 0 lies inside it.
    ''' </summary>
    Public Sub Reset()
        VorgangText = ""
        DateinameText = ""
        HinweisText = ""
        ProgressbarMinimum = 0
        ProgressbarMaximum = 100
        ProgressBar1.Value = 0
        AllowCancel = True
        m_bCanceled = False
    End Sub

    Public WriteOnly Property VorgangText() As String
        Set(ByVal value As String)
            lblVorgang.Text = value
            ' Refresh repaints at once, so the step text appears even while the calling loop keeps
            ' the UI thread busy; the other labels wait for the next paint.
            lblVorgang.Refresh()
        End Set
    End Property

    Public WriteOnly Property DateinameText() As String
        Set(ByVal value As String)
            lblDateiname.Text = value
        End Set
    End Property

    Public WriteOnly Property HinweisText() As String
        Set(ByVal value As String)
            lblHinweis.Text = value
        End Set
    End Property

    Public WriteOnly Property ProgressbarMinimum() As Integer
        Set(ByVal value As Integer)
            ProgressBar1.Minimum = value
            lblProgressbarMin.Text = value
        End Set
    End Property

    Public WriteOnly Property ProgressbarMaximum() As Integer
        Set(ByVal value As Integer)
            ProgressBar1.Maximum = value
            lblProgressbarMax.Text = value
        End Set
    End Property

    Public WriteOnly Property ProgressbarValue() As Integer
        Set(ByVal value As Integer)
            ' Clamps the value, since ProgressBar rejects values outside its range: with 0 to 100,
            ' 150 becomes 100 and -5 becomes 0.
            ProgressBar1.Value = Math.Min(ProgressBar1.Maximum, Math.Max(value, ProgressBar1.Minimum))
        End Set
    End Property

    Public WriteOnly Property AllowCancel() As Boolean
        Set(ByVal value As Boolean)
            ' With the button hidden, the user cannot set Canceled.
            btnAbbrechen.Visible = value
        End Set
    End Property

    ' Abfrage in Schleife in Aufrufprozedur
    ' k. Rückgabe, ansonsten Schleife verlassen 
    Private Sub btnAbbrechen_Click(ByVal sender As System.Object,
                                   ByVal e As System.EventArgs) Handles btnAbbrechen.Click

        m_bCanceled = True

    End Sub

    Public ReadOnly Property Canceled() As Boolean
        Get
            Return m_bCanceled
        End Get
    End Property

End Class
