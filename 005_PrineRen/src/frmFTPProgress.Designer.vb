<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFTPProgress
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lblVorgang = New System.Windows.Forms.Label()
        Me.lblDateiname = New System.Windows.Forms.Label()
        Me.lblHinweis = New System.Windows.Forms.Label()
        Me.lblProgressbarMin = New System.Windows.Forms.Label()
        Me.lblProgressbarMax = New System.Windows.Forms.Label()
        Me.btnAbbrechen = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(8, 108)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(320, 32)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 0
        '
        'lblVorgang
        '
        Me.lblVorgang.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVorgang.Location = New System.Drawing.Point(8, 8)
        Me.lblVorgang.Name = "lblVorgang"
        Me.lblVorgang.Size = New System.Drawing.Size(320, 24)
        Me.lblVorgang.TabIndex = 1
        Me.lblVorgang.Text = "Label1"
        Me.lblVorgang.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblDateiname
        '
        Me.lblDateiname.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDateiname.Location = New System.Drawing.Point(8, 36)
        Me.lblDateiname.Name = "lblDateiname"
        Me.lblDateiname.Size = New System.Drawing.Size(320, 32)
        Me.lblDateiname.TabIndex = 2
        Me.lblDateiname.Text = "Label2"
        '
        'lblHinweis
        '
        Me.lblHinweis.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHinweis.Location = New System.Drawing.Point(8, 72)
        Me.lblHinweis.Name = "lblHinweis"
        Me.lblHinweis.Size = New System.Drawing.Size(320, 32)
        Me.lblHinweis.TabIndex = 3
        Me.lblHinweis.Text = "Label3"
        '
        'lblProgressbarMin
        '
        Me.lblProgressbarMin.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProgressbarMin.Location = New System.Drawing.Point(8, 144)
        Me.lblProgressbarMin.Name = "lblProgressbarMin"
        Me.lblProgressbarMin.Size = New System.Drawing.Size(73, 24)
        Me.lblProgressbarMin.TabIndex = 4
        Me.lblProgressbarMin.Text = "Label4"
        '
        'lblProgressbarMax
        '
        Me.lblProgressbarMax.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProgressbarMax.Location = New System.Drawing.Point(87, 144)
        Me.lblProgressbarMax.Name = "lblProgressbarMax"
        Me.lblProgressbarMax.Size = New System.Drawing.Size(241, 24)
        Me.lblProgressbarMax.TabIndex = 5
        Me.lblProgressbarMax.Text = "Label5"
        Me.lblProgressbarMax.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'btnAbbrechen
        '
        Me.btnAbbrechen.Location = New System.Drawing.Point(248, 171)
        Me.btnAbbrechen.Name = "btnAbbrechen"
        Me.btnAbbrechen.Size = New System.Drawing.Size(80, 32)
        Me.btnAbbrechen.TabIndex = 6
        Me.btnAbbrechen.Text = "Abbrechen"
        Me.btnAbbrechen.UseVisualStyleBackColor = True
        '
        'frmFTPProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(336, 214)
        Me.ControlBox = False
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.btnAbbrechen)
        Me.Controls.Add(Me.lblProgressbarMax)
        Me.Controls.Add(Me.lblProgressbarMin)
        Me.Controls.Add(Me.lblHinweis)
        Me.Controls.Add(Me.lblDateiname)
        Me.Controls.Add(Me.lblVorgang)
        Me.Name = "frmFTPProgress"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FTP"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblVorgang As System.Windows.Forms.Label
    Friend WithEvents lblDateiname As System.Windows.Forms.Label
    Friend WithEvents lblHinweis As System.Windows.Forms.Label
    Friend WithEvents lblProgressbarMin As System.Windows.Forms.Label
    Friend WithEvents lblProgressbarMax As System.Windows.Forms.Label
    Friend WithEvents btnAbbrechen As System.Windows.Forms.Button

End Class
