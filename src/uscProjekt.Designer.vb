<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uscProjekt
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
        Me.lblType = New System.Windows.Forms.Label
        Me.lblTypeWert = New System.Windows.Forms.Label
        Me.lblBauherr = New System.Windows.Forms.Label
        Me.lblBauherrWert = New System.Windows.Forms.Label
        Me.lblProjekt = New System.Windows.Forms.Label
        Me.lblProjektWert = New System.Windows.Forms.Label
        Me.lblOrt = New System.Windows.Forms.Label
        Me.lblOrtWert = New System.Windows.Forms.Label
        Me.lblStrasse = New System.Windows.Forms.Label
        Me.lblStrasseWert = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblDraw
        '
        Me.lblDraw.Location = New System.Drawing.Point(0, 0)
        Me.lblDraw.Size = New System.Drawing.Size(200, 17)
        Me.lblDraw.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.lblDraw.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDraw.Text = " Projekt"
        Me.lblDraw.Name = "lblDraw"
        Me.Controls.Add(Me.lblDraw)
        '
        'lblType
        '
        Me.lblType.Location = New System.Drawing.Point(5, 22)
        Me.lblType.Size = New System.Drawing.Size(70, 17)
        Me.lblType.Text = "Projektart"
        Me.lblType.Name = "lblType"
        Me.Controls.Add(Me.lblType)
        '
        'lblTypeWert
        '
        Me.lblTypeWert.Location = New System.Drawing.Point(78, 22)
        Me.lblTypeWert.Size = New System.Drawing.Size(120, 17)
        Me.lblTypeWert.Text = ""
        Me.lblTypeWert.Name = "lblTypeWert"
        Me.Controls.Add(Me.lblTypeWert)
        '
        'lblBauherr
        '
        Me.lblBauherr.Location = New System.Drawing.Point(5, 42)
        Me.lblBauherr.Size = New System.Drawing.Size(70, 17)
        Me.lblBauherr.Text = "Bauherr"
        Me.lblBauherr.Name = "lblBauherr"
        Me.Controls.Add(Me.lblBauherr)
        '
        'lblBauherrWert
        '
        Me.lblBauherrWert.Location = New System.Drawing.Point(78, 42)
        Me.lblBauherrWert.Size = New System.Drawing.Size(120, 17)
        Me.lblBauherrWert.Text = ""
        Me.lblBauherrWert.Name = "lblBauherrWert"
        Me.Controls.Add(Me.lblBauherrWert)
        '
        'lblProjekt
        '
        Me.lblProjekt.Location = New System.Drawing.Point(5, 62)
        Me.lblProjekt.Size = New System.Drawing.Size(70, 17)
        Me.lblProjekt.Text = "Projekt"
        Me.lblProjekt.Name = "lblProjekt"
        Me.Controls.Add(Me.lblProjekt)
        '
        'lblProjektWert
        '
        Me.lblProjektWert.Location = New System.Drawing.Point(78, 62)
        Me.lblProjektWert.Size = New System.Drawing.Size(120, 17)
        Me.lblProjektWert.Text = ""
        Me.lblProjektWert.Name = "lblProjektWert"
        Me.Controls.Add(Me.lblProjektWert)
        '
        'lblOrt
        '
        Me.lblOrt.Location = New System.Drawing.Point(5, 82)
        Me.lblOrt.Size = New System.Drawing.Size(70, 17)
        Me.lblOrt.Text = "Ort"
        Me.lblOrt.Name = "lblOrt"
        Me.Controls.Add(Me.lblOrt)
        '
        'lblOrtWert
        '
        Me.lblOrtWert.Location = New System.Drawing.Point(78, 82)
        Me.lblOrtWert.Size = New System.Drawing.Size(120, 17)
        Me.lblOrtWert.Text = ""
        Me.lblOrtWert.Name = "lblOrtWert"
        Me.Controls.Add(Me.lblOrtWert)
        '
        'lblStrasse
        '
        Me.lblStrasse.Location = New System.Drawing.Point(5, 102)
        Me.lblStrasse.Size = New System.Drawing.Size(70, 17)
        Me.lblStrasse.Text = "Straße"
        Me.lblStrasse.Name = "lblStrasse"
        Me.Controls.Add(Me.lblStrasse)
        '
        'lblStrasseWert
        '
        Me.lblStrasseWert.Location = New System.Drawing.Point(78, 102)
        Me.lblStrasseWert.Size = New System.Drawing.Size(120, 17)
        Me.lblStrasseWert.Text = ""
        Me.lblStrasseWert.Name = "lblStrasseWert"
        Me.Controls.Add(Me.lblStrasseWert)
        '
        'uscProjekt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "uscProjekt"
        Me.Size = New System.Drawing.Size(200, 125)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblDraw As System.Windows.Forms.Label
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents lblTypeWert As System.Windows.Forms.Label
    Friend WithEvents lblBauherr As System.Windows.Forms.Label
    Friend WithEvents lblBauherrWert As System.Windows.Forms.Label
    Friend WithEvents lblProjekt As System.Windows.Forms.Label
    Friend WithEvents lblProjektWert As System.Windows.Forms.Label
    Friend WithEvents lblOrt As System.Windows.Forms.Label
    Friend WithEvents lblOrtWert As System.Windows.Forms.Label
    Friend WithEvents lblStrasse As System.Windows.Forms.Label
    Friend WithEvents lblStrasseWert As System.Windows.Forms.Label
End Class
