<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uscDrawTools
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
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.tooWinkel = New System.Windows.Forms.ToolStripButton
        Me.tooVerschieben = New System.Windows.Forms.ToolStripButton
        Me.tooVerbinden = New System.Windows.Forms.ToolStripButton
        Me.tooFrei = New System.Windows.Forms.ToolStripButton
        Me.lblDraw = New System.Windows.Forms.Label
        Me.pnlDrawInput = New System.Windows.Forms.Panel
        Me.txtDrawInput = New System.Windows.Forms.TextBox
        Me.cmdZeichnen = New System.Windows.Forms.Button
        Me.pnlDrawWinkel = New System.Windows.Forms.Panel
        Me.chkWinkel = New System.Windows.Forms.CheckBox
        Me.txtWinkel = New System.Windows.Forms.TextBox
        Me.lblWinkelShow = New System.Windows.Forms.Label
        Me.pnlAchse = New System.Windows.Forms.Panel
        Me.lblAchseZ = New System.Windows.Forms.Label
        Me.txtAchseZ = New System.Windows.Forms.TextBox
        Me.pnlDiagonal = New System.Windows.Forms.Panel
        Me.chkDiagonal = New System.Windows.Forms.CheckBox
        Me.txtDiagonal = New System.Windows.Forms.TextBox
        Me.cmdDiagonal = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.Controls.Add(Me.ToolStrip1)
        '
        'tooWinkel
        '
        Me.tooWinkel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tooWinkel.Text = "Winkel"
        Me.tooWinkel.Name = "tooWinkel"
        '
        'tooVerschieben
        '
        Me.tooVerschieben.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tooVerschieben.Text = "Verschieben"
        Me.tooVerschieben.Name = "tooVerschieben"
        '
        'tooVerbinden
        '
        Me.tooVerbinden.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tooVerbinden.Text = "Verbinden"
        Me.tooVerbinden.Name = "tooVerbinden"
        '
        'tooFrei
        '
        Me.tooFrei.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tooFrei.Text = "Frei"
        Me.tooFrei.Name = "tooFrei"
        '
        'lblDraw
        '
        Me.lblDraw.Location = New System.Drawing.Point(0, 25)
        Me.lblDraw.Size = New System.Drawing.Size(200, 17)
        Me.lblDraw.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.lblDraw.Text = " Zeichnen"
        Me.lblDraw.Name = "lblDraw"
        Me.Controls.Add(Me.lblDraw)
        '
        'pnlDrawInput
        '
        Me.pnlDrawInput.Location = New System.Drawing.Point(0, 45)
        Me.pnlDrawInput.Size = New System.Drawing.Size(200, 26)
        Me.pnlDrawInput.Name = "pnlDrawInput"
        Me.Controls.Add(Me.pnlDrawInput)
        '
        'txtDrawInput
        '
        Me.txtDrawInput.Location = New System.Drawing.Point(3, 3)
        Me.txtDrawInput.Size = New System.Drawing.Size(120, 20)
        Me.txtDrawInput.Name = "txtDrawInput"
        Me.pnlDrawInput.Controls.Add(Me.txtDrawInput)
        '
        'cmdZeichnen
        '
        Me.cmdZeichnen.Location = New System.Drawing.Point(126, 2)
        Me.cmdZeichnen.Size = New System.Drawing.Size(70, 22)
        Me.cmdZeichnen.Text = "Zeichnen"
        Me.cmdZeichnen.Name = "cmdZeichnen"
        Me.pnlDrawInput.Controls.Add(Me.cmdZeichnen)
        '
        'pnlDrawWinkel
        '
        Me.pnlDrawWinkel.Location = New System.Drawing.Point(0, 73)
        Me.pnlDrawWinkel.Size = New System.Drawing.Size(200, 26)
        Me.pnlDrawWinkel.Name = "pnlDrawWinkel"
        Me.Controls.Add(Me.pnlDrawWinkel)
        '
        'chkWinkel
        '
        Me.chkWinkel.Location = New System.Drawing.Point(3, 4)
        Me.chkWinkel.Size = New System.Drawing.Size(60, 17)
        Me.chkWinkel.Text = "Winkel"
        Me.chkWinkel.Name = "chkWinkel"
        Me.pnlDrawWinkel.Controls.Add(Me.chkWinkel)
        '
        'txtWinkel
        '
        Me.txtWinkel.Location = New System.Drawing.Point(66, 3)
        Me.txtWinkel.Size = New System.Drawing.Size(60, 20)
        Me.txtWinkel.Name = "txtWinkel"
        Me.pnlDrawWinkel.Controls.Add(Me.txtWinkel)
        '
        'lblWinkelShow
        '
        Me.lblWinkelShow.Location = New System.Drawing.Point(130, 5)
        Me.lblWinkelShow.Size = New System.Drawing.Size(66, 17)
        Me.lblWinkelShow.Name = "lblWinkelShow"
        Me.pnlDrawWinkel.Controls.Add(Me.lblWinkelShow)
        '
        'pnlAchse
        '
        Me.pnlAchse.Location = New System.Drawing.Point(0, 101)
        Me.pnlAchse.Size = New System.Drawing.Size(200, 26)
        Me.pnlAchse.Name = "pnlAchse"
        Me.Controls.Add(Me.pnlAchse)
        '
        'lblAchseZ
        '
        Me.lblAchseZ.Location = New System.Drawing.Point(3, 5)
        Me.lblAchseZ.Size = New System.Drawing.Size(60, 17)
        Me.lblAchseZ.Text = "Achse Z"
        Me.lblAchseZ.Name = "lblAchseZ"
        Me.pnlAchse.Controls.Add(Me.lblAchseZ)
        '
        'txtAchseZ
        '
        Me.txtAchseZ.Location = New System.Drawing.Point(66, 3)
        Me.txtAchseZ.Size = New System.Drawing.Size(60, 20)
        Me.txtAchseZ.Name = "txtAchseZ"
        Me.pnlAchse.Controls.Add(Me.txtAchseZ)
        '
        'pnlDiagonal
        '
        Me.pnlDiagonal.Location = New System.Drawing.Point(0, 129)
        Me.pnlDiagonal.Size = New System.Drawing.Size(200, 26)
        Me.pnlDiagonal.Name = "pnlDiagonal"
        Me.Controls.Add(Me.pnlDiagonal)
        '
        'chkDiagonal
        '
        Me.chkDiagonal.Location = New System.Drawing.Point(3, 4)
        Me.chkDiagonal.Size = New System.Drawing.Size(60, 17)
        Me.chkDiagonal.Text = "Diagonal"
        Me.chkDiagonal.Name = "chkDiagonal"
        Me.pnlDiagonal.Controls.Add(Me.chkDiagonal)
        '
        'txtDiagonal
        '
        Me.txtDiagonal.Location = New System.Drawing.Point(66, 3)
        Me.txtDiagonal.Size = New System.Drawing.Size(60, 20)
        Me.txtDiagonal.Name = "txtDiagonal"
        Me.pnlDiagonal.Controls.Add(Me.txtDiagonal)
        '
        'cmdDiagonal
        '
        Me.cmdDiagonal.Location = New System.Drawing.Point(130, 2)
        Me.cmdDiagonal.Size = New System.Drawing.Size(66, 22)
        Me.cmdDiagonal.Text = "Seite"
        Me.cmdDiagonal.Name = "cmdDiagonal"
        Me.pnlDiagonal.Controls.Add(Me.cmdDiagonal)
        '
        'uscDrawTools
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tooWinkel, Me.tooVerschieben, Me.tooVerbinden, Me.tooFrei})
        Me.Name = "uscDrawTools"
        Me.Size = New System.Drawing.Size(200, 160)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tooWinkel As System.Windows.Forms.ToolStripButton
    Friend WithEvents tooVerschieben As System.Windows.Forms.ToolStripButton
    Friend WithEvents tooVerbinden As System.Windows.Forms.ToolStripButton
    Friend WithEvents tooFrei As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblDraw As System.Windows.Forms.Label
    Friend WithEvents pnlDrawInput As System.Windows.Forms.Panel
    Friend WithEvents txtDrawInput As System.Windows.Forms.TextBox
    Friend WithEvents cmdZeichnen As System.Windows.Forms.Button
    Friend WithEvents pnlDrawWinkel As System.Windows.Forms.Panel
    Friend WithEvents chkWinkel As System.Windows.Forms.CheckBox
    Friend WithEvents txtWinkel As System.Windows.Forms.TextBox
    Friend WithEvents lblWinkelShow As System.Windows.Forms.Label
    Friend WithEvents pnlAchse As System.Windows.Forms.Panel
    Friend WithEvents lblAchseZ As System.Windows.Forms.Label
    Friend WithEvents txtAchseZ As System.Windows.Forms.TextBox
    Friend WithEvents pnlDiagonal As System.Windows.Forms.Panel
    Friend WithEvents chkDiagonal As System.Windows.Forms.CheckBox
    Friend WithEvents txtDiagonal As System.Windows.Forms.TextBox
    Friend WithEvents cmdDiagonal As System.Windows.Forms.Button
End Class
