<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.TBProtokoll = New System.Windows.Forms.TextBox()
        Me.lblLetzterSatz = New System.Windows.Forms.Label()
        Me.lblErsterSatz = New System.Windows.Forms.Label()
        Me.lblSatzNr = New System.Windows.Forms.Label()
        Me.lblAktion = New System.Windows.Forms.Label()
        Me.lblDatenbank = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblLabelDatenbank = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.SaxZIP = New AxSAXZIPLib.AxSaxZIP()
        CType(Me.SaxZIP, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TBProtokoll
        '
        Me.TBProtokoll.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TBProtokoll.Location = New System.Drawing.Point(9, 96)
        Me.TBProtokoll.Margin = New System.Windows.Forms.Padding(2)
        Me.TBProtokoll.Multiline = True
        Me.TBProtokoll.Name = "TBProtokoll"
        Me.TBProtokoll.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TBProtokoll.Size = New System.Drawing.Size(492, 285)
        Me.TBProtokoll.TabIndex = 1
        '
        'lblLetzterSatz
        '
        Me.lblLetzterSatz.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLetzterSatz.Location = New System.Drawing.Point(448, 79)
        Me.lblLetzterSatz.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblLetzterSatz.Name = "lblLetzterSatz"
        Me.lblLetzterSatz.Size = New System.Drawing.Size(51, 15)
        Me.lblLetzterSatz.TabIndex = 23
        Me.lblLetzterSatz.Text = "100"
        Me.lblLetzterSatz.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblErsterSatz
        '
        Me.lblErsterSatz.Location = New System.Drawing.Point(7, 79)
        Me.lblErsterSatz.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblErsterSatz.Name = "lblErsterSatz"
        Me.lblErsterSatz.Size = New System.Drawing.Size(50, 15)
        Me.lblErsterSatz.TabIndex = 22
        Me.lblErsterSatz.Text = "1"
        '
        'lblSatzNr
        '
        Me.lblSatzNr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSatzNr.Location = New System.Drawing.Point(190, 79)
        Me.lblSatzNr.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSatzNr.Name = "lblSatzNr"
        Me.lblSatzNr.Size = New System.Drawing.Size(94, 15)
        Me.lblSatzNr.TabIndex = 21
        Me.lblSatzNr.Text = "50"
        Me.lblSatzNr.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblAktion
        '
        Me.lblAktion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAktion.Location = New System.Drawing.Point(85, 31)
        Me.lblAktion.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblAktion.Name = "lblAktion"
        Me.lblAktion.Size = New System.Drawing.Size(425, 16)
        Me.lblAktion.TabIndex = 20
        '
        'lblDatenbank
        '
        Me.lblDatenbank.AutoEllipsis = True
        Me.lblDatenbank.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatenbank.Location = New System.Drawing.Point(85, 7)
        Me.lblDatenbank.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDatenbank.Name = "lblDatenbank"
        Me.lblDatenbank.Size = New System.Drawing.Size(360, 16)
        Me.lblDatenbank.TabIndex = 19
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 31)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 16)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Feld:"
        '
        'lblLabelDatenbank
        '
        Me.lblLabelDatenbank.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLabelDatenbank.Location = New System.Drawing.Point(7, 7)
        Me.lblLabelDatenbank.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblLabelDatenbank.Name = "lblLabelDatenbank"
        Me.lblLabelDatenbank.Size = New System.Drawing.Size(85, 16)
        Me.lblLabelDatenbank.TabIndex = 17
        Me.lblLabelDatenbank.Text = "Datenbank: "
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(9, 58)
        Me.ProgressBar1.Margin = New System.Windows.Forms.Padding(2)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(492, 19)
        Me.ProgressBar1.TabIndex = 16
        '
        'SaxZIP
        '
        Me.SaxZIP.Enabled = True
        Me.SaxZIP.Location = New System.Drawing.Point(453, -3)
        Me.SaxZIP.Name = "SaxZIP"
        Me.SaxZIP.OcxState = CType(resources.GetObject("SaxZIP.OcxState"), System.Windows.Forms.AxHost.State)
        Me.SaxZIP.Size = New System.Drawing.Size(48, 50)
        Me.SaxZIP.TabIndex = 25
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(510, 386)
        Me.Controls.Add(Me.SaxZIP)
        Me.Controls.Add(Me.lblLetzterSatz)
        Me.Controls.Add(Me.lblErsterSatz)
        Me.Controls.Add(Me.lblSatzNr)
        Me.Controls.Add(Me.lblAktion)
        Me.Controls.Add(Me.lblDatenbank)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblLabelDatenbank)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.TBProtokoll)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "WaWi::Win Check für Datenbank-Update"
        CType(Me.SaxZIP, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TBProtokoll As System.Windows.Forms.TextBox
    Friend WithEvents lblLetzterSatz As System.Windows.Forms.Label
    Friend WithEvents lblErsterSatz As System.Windows.Forms.Label
    Friend WithEvents lblSatzNr As System.Windows.Forms.Label
    Friend WithEvents lblAktion As System.Windows.Forms.Label
    Friend WithEvents lblDatenbank As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblLabelDatenbank As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents SaxZIP As AxSAXZIPLib.AxSaxZIP

End Class
