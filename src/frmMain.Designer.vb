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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.DateiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOeffnen = New System.Windows.Forms.ToolStripMenuItem()
        Me.SchließenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HilfeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.toolOeffnen = New System.Windows.Forms.ToolStripButton()
        Me.toolLayer = New System.Windows.Forms.ToolStripButton()
        Me.toolMessen = New System.Windows.Forms.ToolStripButton()
        Me.splMain = New System.Windows.Forms.SplitContainer()
        Me.splMenue = New System.Windows.Forms.SplitContainer()
        Me.splFunction = New System.Windows.Forms.SplitContainer()
        Me.splFunction2 = New System.Windows.Forms.SplitContainer()
        Me.splZeichnen = New System.Windows.Forms.SplitContainer()
        Me.imlStrichStaerke = New System.Windows.Forms.ImageList(Me.components)
        Me.imlStrichArt = New System.Windows.Forms.ImageList(Me.components)
        Me.imlFarbe = New System.Windows.Forms.ImageList(Me.components)
        Me.ofdOpen = New System.Windows.Forms.OpenFileDialog()
        Me.dlgSave = New System.Windows.Forms.SaveFileDialog()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.splMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splMain.Panel1.SuspendLayout()
        Me.splMain.SuspendLayout()
        CType(Me.splMenue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splMenue.Panel2.SuspendLayout()
        Me.splMenue.SuspendLayout()
        CType(Me.splFunction, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splFunction.Panel2.SuspendLayout()
        Me.splFunction.SuspendLayout()
        CType(Me.splFunction2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splFunction2.Panel2.SuspendLayout()
        Me.splFunction2.SuspendLayout()
        CType(Me.splZeichnen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splZeichnen.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DateiToolStripMenuItem, Me.HilfeToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1462, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'DateiToolStripMenuItem
        '
        Me.DateiToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOeffnen, Me.SchließenToolStripMenuItem})
        Me.DateiToolStripMenuItem.Name = "DateiToolStripMenuItem"
        Me.DateiToolStripMenuItem.Size = New System.Drawing.Size(46, 20)
        Me.DateiToolStripMenuItem.Text = "Datei"
        '
        'mnuOeffnen
        '
        Me.mnuOeffnen.Name = "mnuOeffnen"
        Me.mnuOeffnen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.mnuOeffnen.Size = New System.Drawing.Size(156, 22)
        Me.mnuOeffnen.Text = "Öffnen"
        '
        'SchließenToolStripMenuItem
        '
        Me.SchließenToolStripMenuItem.Name = "SchließenToolStripMenuItem"
        Me.SchließenToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
        Me.SchließenToolStripMenuItem.Text = "Schließen"
        '
        'HilfeToolStripMenuItem
        '
        Me.HilfeToolStripMenuItem.Name = "HilfeToolStripMenuItem"
        Me.HilfeToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HilfeToolStripMenuItem.Text = "Hilfe"
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 712)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(1462, 25)
        Me.ToolStrip2.TabIndex = 2
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(32, 22)
        Me.ToolStripLabel1.Text = "Hilfe"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolOeffnen, Me.toolLayer, Me.toolMessen})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(1462, 28)
        Me.ToolStrip1.TabIndex = 8
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'toolOeffnen
        '
        Me.toolOeffnen.AutoSize = False
        Me.toolOeffnen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolOeffnen.Image = CType(resources.GetObject("toolOeffnen.Image"), System.Drawing.Image)
        Me.toolOeffnen.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.toolOeffnen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolOeffnen.Name = "toolOeffnen"
        Me.toolOeffnen.Size = New System.Drawing.Size(28, 25)
        Me.toolOeffnen.Text = "Ansicht"
        '
        'toolLayer
        '
        Me.toolLayer.AutoSize = False
        Me.toolLayer.Image = CType(resources.GetObject("toolLayer.Image"), System.Drawing.Image)
        Me.toolLayer.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.toolLayer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolLayer.Name = "toolLayer"
        Me.toolLayer.Size = New System.Drawing.Size(78, 24)
        Me.toolLayer.Text = "Sichtbar"
        '
        'toolMessen
        '
        Me.toolMessen.AutoSize = False
        Me.toolMessen.Image = CType(resources.GetObject("toolMessen.Image"), System.Drawing.Image)
        Me.toolMessen.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.toolMessen.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.toolMessen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolMessen.Name = "toolMessen"
        Me.toolMessen.Size = New System.Drawing.Size(80, 24)
        Me.toolMessen.Tag = ""
        Me.toolMessen.Text = "Messen"
        Me.toolMessen.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'splMain
        '
        Me.splMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splMain.Location = New System.Drawing.Point(0, 52)
        Me.splMain.Name = "splMain"
        '
        'splMain.Panel1
        '
        Me.splMain.Panel1.Controls.Add(Me.splMenue)
        Me.splMain.Size = New System.Drawing.Size(1462, 660)
        Me.splMain.SplitterDistance = 261
        Me.splMain.TabIndex = 10
        Me.splMain.TabStop = False
        '
        'splMenue
        '
        Me.splMenue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splMenue.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splMenue.Location = New System.Drawing.Point(0, 0)
        Me.splMenue.Name = "splMenue"
        Me.splMenue.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.splMenue.Panel1MinSize = 0
        '
        'splMenue.Panel2
        '
        Me.splMenue.Panel2.Controls.Add(Me.splFunction)
        Me.splMenue.Panel2MinSize = 15
        Me.splMenue.Size = New System.Drawing.Size(261, 660)
        Me.splMenue.SplitterDistance = 112
        Me.splMenue.TabIndex = 0
        Me.splMenue.TabStop = False
        '
        'splFunction
        '
        Me.splFunction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splFunction.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splFunction.Location = New System.Drawing.Point(0, 0)
        Me.splFunction.Name = "splFunction"
        Me.splFunction.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.splFunction.Panel1MinSize = 21
        '
        'splFunction.Panel2
        '
        Me.splFunction.Panel2.Controls.Add(Me.splFunction2)
        Me.splFunction.Panel2MinSize = 21
        Me.splFunction.Size = New System.Drawing.Size(261, 544)
        Me.splFunction.SplitterDistance = 241
        Me.splFunction.TabIndex = 0
        '
        'splFunction2
        '
        Me.splFunction2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splFunction2.Location = New System.Drawing.Point(0, 0)
        Me.splFunction2.Name = "splFunction2"
        Me.splFunction2.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.splFunction2.Panel1MinSize = 21
        '
        'splFunction2.Panel2
        '
        Me.splFunction2.Panel2.Controls.Add(Me.splZeichnen)
        Me.splFunction2.Panel2MinSize = 21
        Me.splFunction2.Size = New System.Drawing.Size(261, 299)
        Me.splFunction2.SplitterDistance = 103
        Me.splFunction2.TabIndex = 0
        Me.splFunction2.TabStop = False
        '
        'splZeichnen
        '
        Me.splZeichnen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splZeichnen.Location = New System.Drawing.Point(0, 0)
        Me.splZeichnen.Name = "splZeichnen"
        Me.splZeichnen.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.splZeichnen.Size = New System.Drawing.Size(261, 192)
        Me.splZeichnen.SplitterDistance = 105
        Me.splZeichnen.TabIndex = 0
        '
        'imlStrichStaerke
        '
        Me.imlStrichStaerke.ImageStream = CType(resources.GetObject("imlStrichStaerke.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlStrichStaerke.TransparentColor = System.Drawing.Color.Transparent
        Me.imlStrichStaerke.Images.SetKeyName(0, "StrichStaerke1_1.jpg")
        Me.imlStrichStaerke.Images.SetKeyName(1, "StrichStaerke1_2.jpg")
        Me.imlStrichStaerke.Images.SetKeyName(2, "StrichStaerke1_3.jpg")
        '
        'imlStrichArt
        '
        Me.imlStrichArt.ImageStream = CType(resources.GetObject("imlStrichArt.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlStrichArt.TransparentColor = System.Drawing.Color.Transparent
        Me.imlStrichArt.Images.SetKeyName(0, "StrichArt1_1.jpg")
        Me.imlStrichArt.Images.SetKeyName(1, "StrichArt1_2.jpg")
        Me.imlStrichArt.Images.SetKeyName(2, "StrichArt1_3.jpg")
        '
        'imlFarbe
        '
        Me.imlFarbe.ImageStream = CType(resources.GetObject("imlFarbe.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlFarbe.TransparentColor = System.Drawing.Color.Transparent
        Me.imlFarbe.Images.SetKeyName(0, "Farbe1_1.jpg")
        Me.imlFarbe.Images.SetKeyName(1, "Farbe1_2.jpg")
        Me.imlFarbe.Images.SetKeyName(2, "Farbe1_3.jpg")
        Me.imlFarbe.Images.SetKeyName(3, "Farbe1_4.jpg")
        Me.imlFarbe.Images.SetKeyName(4, "Farbe1_5.jpg")
        Me.imlFarbe.Images.SetKeyName(5, "Farbe1_6.jpg")
        Me.imlFarbe.Images.SetKeyName(6, "Farbe1_7.jpg")
        Me.imlFarbe.Images.SetKeyName(7, "Farbe1_8.jpg")
        Me.imlFarbe.Images.SetKeyName(8, "Farbe1_9.jpg")
        Me.imlFarbe.Images.SetKeyName(9, "Farbe1_10.jpg")
        Me.imlFarbe.Images.SetKeyName(10, "Farbe1_11.jpg")
        Me.imlFarbe.Images.SetKeyName(11, "Farbe1_12.jpg")
        Me.imlFarbe.Images.SetKeyName(12, "Farbe1_13.jpg")
        Me.imlFarbe.Images.SetKeyName(13, "Farbe1_14.jpg")
        Me.imlFarbe.Images.SetKeyName(14, "Farbe1_15.jpg")
        Me.imlFarbe.Images.SetKeyName(15, "Farbe1_16.jpg")
        Me.imlFarbe.Images.SetKeyName(16, "Farbe1_17.jpg")
        '
        'ofdOpen
        '
        Me.ofdOpen.FileName = "OpenFileDialog1"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1462, 737)
        Me.Controls.Add(Me.splMain)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.Name = "frmMain"
        Me.Text = "AlphaViewer"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.splMain.Panel1.ResumeLayout(False)
        CType(Me.splMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splMain.ResumeLayout(False)
        Me.splMenue.Panel2.ResumeLayout(False)
        CType(Me.splMenue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splMenue.ResumeLayout(False)
        Me.splFunction.Panel2.ResumeLayout(False)
        CType(Me.splFunction, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splFunction.ResumeLayout(False)
        Me.splFunction2.Panel2.ResumeLayout(False)
        CType(Me.splFunction2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splFunction2.ResumeLayout(False)
        CType(Me.splZeichnen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splZeichnen.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents DateiToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOeffnen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HilfeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents splMain As System.Windows.Forms.SplitContainer
    Friend WithEvents splMenue As System.Windows.Forms.SplitContainer
    Friend WithEvents splFunction As System.Windows.Forms.SplitContainer
    Friend WithEvents imlStrichStaerke As System.Windows.Forms.ImageList
    Friend WithEvents imlStrichArt As System.Windows.Forms.ImageList
    Friend WithEvents imlFarbe As System.Windows.Forms.ImageList
    Friend WithEvents ofdOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents toolMessen As System.Windows.Forms.ToolStripButton
    Friend WithEvents dlgSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents toolLayer As System.Windows.Forms.ToolStripButton
    Friend WithEvents splFunction2 As System.Windows.Forms.SplitContainer
    Friend WithEvents splZeichnen As System.Windows.Forms.SplitContainer
    Friend WithEvents SchließenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolOeffnen As System.Windows.Forms.ToolStripButton

End Class
