<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uscDrawing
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
        Me.tool3D = New System.Windows.Forms.ToolStripButton
        Me.toolOrtho = New System.Windows.Forms.ToolStripButton
        Me.tooSeparatorDraw = New System.Windows.Forms.ToolStripSeparator
        Me.tooWinkel = New System.Windows.Forms.ToolStripButton
        Me.tooSeparatorVerschieben = New System.Windows.Forms.ToolStripSeparator
        Me.tooVerschieben = New System.Windows.Forms.ToolStripButton
        Me.tooVerbinden = New System.Windows.Forms.ToolStripButton
        Me.tooFrei = New System.Windows.Forms.ToolStripButton
        Me.picGLView = New AS_glView
        Me.imlDraw = New System.Windows.Forms.ImageList(Me.components)
        Me.tmrDraw = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tool3D, Me.toolOrtho, Me.tooSeparatorDraw, Me.tooWinkel, Me.tooSeparatorVerschieben, Me.tooVerschieben, Me.tooVerbinden, Me.tooFrei})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(600, 25)
        Me.ToolStrip1.TabIndex = 0
        '
        'tool3D
        '
        Me.tool3D.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tool3D.Name = "tool3D"
        Me.tool3D.Size = New System.Drawing.Size(23, 22)
        Me.tool3D.Text = "3D"
        '
        'toolOrtho
        '
        Me.toolOrtho.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolOrtho.Name = "toolOrtho"
        Me.toolOrtho.Size = New System.Drawing.Size(23, 22)
        Me.toolOrtho.Text = "Ortho"
        '
        'tooSeparatorDraw
        '
        Me.tooSeparatorDraw.Name = "tooSeparatorDraw"
        Me.tooSeparatorDraw.Visible = False
        '
        'tooWinkel
        '
        Me.tooWinkel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tooWinkel.Name = "tooWinkel"
        Me.tooWinkel.Size = New System.Drawing.Size(23, 22)
        Me.tooWinkel.Text = "Winkel"
        Me.tooWinkel.Visible = False
        '
        'tooSeparatorVerschieben
        '
        Me.tooSeparatorVerschieben.Name = "tooSeparatorVerschieben"
        Me.tooSeparatorVerschieben.Visible = False
        '
        'tooVerschieben
        '
        Me.tooVerschieben.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tooVerschieben.Name = "tooVerschieben"
        Me.tooVerschieben.Size = New System.Drawing.Size(23, 22)
        Me.tooVerschieben.Text = "Verschieben"
        Me.tooVerschieben.Visible = False
        '
        'tooVerbinden
        '
        Me.tooVerbinden.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tooVerbinden.Name = "tooVerbinden"
        Me.tooVerbinden.Size = New System.Drawing.Size(23, 22)
        Me.tooVerbinden.Text = "Verbinden"
        Me.tooVerbinden.Visible = False
        '
        'tooFrei
        '
        Me.tooFrei.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tooFrei.Name = "tooFrei"
        Me.tooFrei.Size = New System.Drawing.Size(23, 22)
        Me.tooFrei.Text = "Frei"
        Me.tooFrei.Visible = False
        '
        'picGLView
        '
        Me.picGLView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picGLView.Location = New System.Drawing.Point(0, 25)
        Me.picGLView.Name = "picGLView"
        Me.picGLView.Size = New System.Drawing.Size(600, 375)
        Me.picGLView.TabIndex = 1
        '
        'imlDraw
        '
        Me.imlDraw.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imlDraw.ImageSize = New System.Drawing.Size(16, 16)
        Me.imlDraw.TransparentColor = System.Drawing.Color.Transparent
        '
        'tmrDraw
        '
        Me.tmrDraw.Enabled = True
        Me.tmrDraw.Interval = 10
        '
        'uscDrawing
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.picGLView)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "uscDrawing"
        Me.Size = New System.Drawing.Size(600, 400)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tool3D As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolOrtho As System.Windows.Forms.ToolStripButton
    Friend WithEvents tooSeparatorDraw As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tooWinkel As System.Windows.Forms.ToolStripButton
    Friend WithEvents tooSeparatorVerschieben As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tooVerschieben As System.Windows.Forms.ToolStripButton
    Friend WithEvents tooVerbinden As System.Windows.Forms.ToolStripButton
    Friend WithEvents tooFrei As System.Windows.Forms.ToolStripButton
    Friend WithEvents picGLView As AS_glView
    Friend WithEvents imlDraw As System.Windows.Forms.ImageList
    Friend WithEvents tmrDraw As System.Windows.Forms.Timer
End Class
