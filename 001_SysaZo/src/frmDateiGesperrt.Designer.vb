Partial Class frmDateiGesperrt
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents LabelSekunden As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents LabelDateiname As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.LabelSekunden = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.LabelDateiname = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'LabelSekunden
        '
        Me.LabelSekunden.BackColor = System.Drawing.SystemColors.Control
        Me.LabelSekunden.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelSekunden.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSekunden.ForeColor = System.Drawing.Color.Red
        Me.LabelSekunden.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me.LabelSekunden.Location = New System.Drawing.Point(8, 128)
        Me.LabelSekunden.Name = "LabelSekunden"
        Me.LabelSekunden.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelSekunden.Size = New System.Drawing.Size(25, 25)
        Me.LabelSekunden.TabIndex = 5
        Me.LabelSekunden.Text = "10"
        Me.LabelSekunden.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(40, 136)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(184, 17)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Sekunden|1444"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(8, 104)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(297, 17)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Versuche die Datei erneut zu öffnen in|1443"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(8, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(297, 33)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "konnte nicht geöffnet werden, weil sie vermutlich von einem anderen Benutzer geöf" & _
            "fnet ist.|1442"
        '
        'LabelDateiname
        '
        Me.LabelDateiname.BackColor = System.Drawing.SystemColors.Control
        Me.LabelDateiname.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelDateiname.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDateiname.ForeColor = System.Drawing.Color.Red
        Me.LabelDateiname.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelDateiname.Location = New System.Drawing.Point(8, 32)
        Me.LabelDateiname.Name = "LabelDateiname"
        Me.LabelDateiname.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelDateiname.Size = New System.Drawing.Size(297, 25)
        Me.LabelDateiname.TabIndex = 1
        Me.LabelDateiname.Text = "Label2"
        Me.LabelDateiname.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(177, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Die Datei|1441"
        '
        'frmDateiGesperrt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(312, 166)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LabelSekunden, Me.Label4, Me.Label3, Me.Label2, Me.LabelDateiname, Me.Label1})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 19)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDateiGesperrt"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Datei gesperrt|1440"
        Me.ResumeLayout(False)

    End Sub
End Class
