<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uscMessen
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.lblDraw = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.lblErgebnis = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblDraw
        '
        Me.lblDraw.Location = New System.Drawing.Point(0, 0)
        Me.lblDraw.Size = New System.Drawing.Size(200, 17)
        Me.lblDraw.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.lblDraw.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDraw.Text = " Messen"
        Me.lblDraw.Name = "lblDraw"
        Me.Controls.Add(Me.lblDraw)
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(5, 25)
        Me.lblStatus.Size = New System.Drawing.Size(190, 17)
        Me.lblStatus.Text = "Ersten Punkt wählen"
        Me.lblStatus.Name = "lblStatus"
        Me.Controls.Add(Me.lblStatus)
        '
        'lblErgebnis
        '
        Me.lblErgebnis.Location = New System.Drawing.Point(5, 50)
        Me.lblErgebnis.Size = New System.Drawing.Size(190, 17)
        Me.lblErgebnis.Text = ""
        Me.lblErgebnis.Name = "lblErgebnis"
        Me.Controls.Add(Me.lblErgebnis)
        '
        'uscMessen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "uscMessen"
        Me.Size = New System.Drawing.Size(200, 80)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblDraw As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblErgebnis As System.Windows.Forms.Label
End Class
