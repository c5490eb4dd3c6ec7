<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uscAchse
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

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(uscAchse))
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.lblDraw = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmdAchse_0_0 = New System.Windows.Forms.Button()
        Me.cmdAchse90 = New System.Windows.Forms.Button()
        Me.txtAchseNeigung = New System.Windows.Forms.TextBox()
        Me.HScrollBar2 = New System.Windows.Forms.HScrollBar()
        Me.txtSchnittOben = New System.Windows.Forms.TextBox()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.txtSchnittUnten = New System.Windows.Forms.TextBox()
        Me.chkPoint3 = New System.Windows.Forms.CheckBox()
        Me.chkPoint2 = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtAchsGrund = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtAchsNeigung = New System.Windows.Forms.TextBox()
        Me.lblAchs_Y = New System.Windows.Forms.Label()
        Me.lblAchs_X = New System.Windows.Forms.Label()
        Me.txtAchs_Z = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmdAchseClose = New System.Windows.Forms.Button()
        Me.imgListe = New System.Windows.Forms.ImageList(Me.components)
        Me.chkSchnittTiefe = New System.Windows.Forms.CheckBox()
        Me.chkAutoTilt = New System.Windows.Forms.CheckBox()
        Me.chkWinkelEingeben = New System.Windows.Forms.CheckBox()
        Me.chkMoveZ = New System.Windows.Forms.CheckBox()
        Me.pnl3 = New System.Windows.Forms.Panel()
        Me.pnl2 = New System.Windows.Forms.Panel()
        Me.chk3_Punkte = New System.Windows.Forms.CheckBox()
        Me.chkPoint1 = New System.Windows.Forms.CheckBox()
        Me.pnl1 = New System.Windows.Forms.Panel()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.GroupBox1.SuspendLayout()
        Me.pnl3.SuspendLayout()
        Me.pnl2.SuspendLayout()
        Me.pnl1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(310, 0)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(19, 18)
        Me.cmdClose.TabIndex = 6
        Me.cmdClose.Text = "X"
        Me.cmdClose.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'lblDraw
        '
        Me.lblDraw.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDraw.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.lblDraw.Location = New System.Drawing.Point(0, 0)
        Me.lblDraw.Name = "lblDraw"
        Me.lblDraw.Size = New System.Drawing.Size(329, 17)
        Me.lblDraw.TabIndex = 5
        Me.lblDraw.Text = " Achsenkreuz"
        Me.lblDraw.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.cmdAchse_0_0)
        Me.GroupBox1.Controls.Add(Me.cmdAchse90)
        Me.GroupBox1.Controls.Add(Me.txtAchseNeigung)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 17)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(323, 46)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Neigen"
        '
        'cmdAchse_0_0
        '
        Me.cmdAchse_0_0.Location = New System.Drawing.Point(112, 20)
        Me.cmdAchse_0_0.Name = "cmdAchse_0_0"
        Me.cmdAchse_0_0.Size = New System.Drawing.Size(46, 22)
        Me.cmdAchse_0_0.TabIndex = 36
        Me.cmdAchse_0_0.Text = "0°; 0°"
        Me.cmdAchse_0_0.UseVisualStyleBackColor = True
        '
        'cmdAchse90
        '
        Me.cmdAchse90.Location = New System.Drawing.Point(72, 19)
        Me.cmdAchse90.Name = "cmdAchse90"
        Me.cmdAchse90.Size = New System.Drawing.Size(32, 22)
        Me.cmdAchse90.TabIndex = 8
        Me.cmdAchse90.Text = "90°"
        Me.cmdAchse90.UseVisualStyleBackColor = True
        '
        'txtAchseNeigung
        '
        Me.txtAchseNeigung.Location = New System.Drawing.Point(6, 20)
        Me.txtAchseNeigung.Name = "txtAchseNeigung"
        Me.txtAchseNeigung.Size = New System.Drawing.Size(60, 20)
        Me.txtAchseNeigung.TabIndex = 7
        '
        'HScrollBar2
        '
        Me.HScrollBar2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HScrollBar2.Location = New System.Drawing.Point(87, 0)
        Me.HScrollBar2.Name = "HScrollBar2"
        Me.HScrollBar2.Size = New System.Drawing.Size(222, 20)
        Me.HScrollBar2.TabIndex = 28
        '
        'txtSchnittOben
        '
        Me.txtSchnittOben.Location = New System.Drawing.Point(20, 0)
        Me.txtSchnittOben.Name = "txtSchnittOben"
        Me.txtSchnittOben.Size = New System.Drawing.Size(60, 20)
        Me.txtSchnittOben.TabIndex = 27
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HScrollBar1.Location = New System.Drawing.Point(87, 26)
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(222, 20)
        Me.HScrollBar1.TabIndex = 2
        '
        'txtSchnittUnten
        '
        Me.txtSchnittUnten.Location = New System.Drawing.Point(21, 26)
        Me.txtSchnittUnten.Name = "txtSchnittUnten"
        Me.txtSchnittUnten.Size = New System.Drawing.Size(60, 20)
        Me.txtSchnittUnten.TabIndex = 1
        '
        'chkPoint3
        '
        Me.chkPoint3.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkPoint3.BackColor = System.Drawing.SystemColors.Control
        Me.chkPoint3.ForeColor = System.Drawing.Color.Black
        Me.chkPoint3.Location = New System.Drawing.Point(82, 65)
        Me.chkPoint3.Name = "chkPoint3"
        Me.chkPoint3.Size = New System.Drawing.Size(60, 22)
        Me.chkPoint3.TabIndex = 25
        Me.chkPoint3.Text = "3.Punkt"
        Me.chkPoint3.UseVisualStyleBackColor = False
        '
        'chkPoint2
        '
        Me.chkPoint2.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkPoint2.BackColor = System.Drawing.SystemColors.Control
        Me.chkPoint2.ForeColor = System.Drawing.Color.Black
        Me.chkPoint2.Location = New System.Drawing.Point(53, 65)
        Me.chkPoint2.Name = "chkPoint2"
        Me.chkPoint2.Size = New System.Drawing.Size(23, 22)
        Me.chkPoint2.TabIndex = 24
        Me.chkPoint2.Text = "2."
        Me.chkPoint2.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(5, 39)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(36, 13)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "Grund"
        '
        'txtAchsGrund
        '
        Me.txtAchsGrund.Location = New System.Drawing.Point(60, 36)
        Me.txtAchsGrund.Name = "txtAchsGrund"
        Me.txtAchsGrund.Size = New System.Drawing.Size(60, 20)
        Me.txtAchsGrund.TabIndex = 32
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(4, 15)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(47, 13)
        Me.Label4.TabIndex = 35
        Me.Label4.Text = "Neigung"
        '
        'txtAchsNeigung
        '
        Me.txtAchsNeigung.Location = New System.Drawing.Point(59, 12)
        Me.txtAchsNeigung.Name = "txtAchsNeigung"
        Me.txtAchsNeigung.Size = New System.Drawing.Size(60, 20)
        Me.txtAchsNeigung.TabIndex = 34
        '
        'lblAchs_Y
        '
        Me.lblAchs_Y.AutoSize = True
        Me.lblAchs_Y.Location = New System.Drawing.Point(76, 63)
        Me.lblAchs_Y.Name = "lblAchs_Y"
        Me.lblAchs_Y.Size = New System.Drawing.Size(65, 13)
        Me.lblAchs_Y.TabIndex = 39
        Me.lblAchs_Y.Text = "Y = 45.1245"
        '
        'lblAchs_X
        '
        Me.lblAchs_X.AutoSize = True
        Me.lblAchs_X.Location = New System.Drawing.Point(4, 63)
        Me.lblAchs_X.Name = "lblAchs_X"
        Me.lblAchs_X.Size = New System.Drawing.Size(65, 13)
        Me.lblAchs_X.TabIndex = 38
        Me.lblAchs_X.Text = "X = 45.1245"
        '
        'txtAchs_Z
        '
        Me.txtAchs_Z.BackColor = System.Drawing.SystemColors.Window
        Me.txtAchs_Z.Location = New System.Drawing.Point(23, 82)
        Me.txtAchs_Z.Name = "txtAchs_Z"
        Me.txtAchs_Z.Size = New System.Drawing.Size(60, 20)
        Me.txtAchs_Z.TabIndex = 36
        Me.txtAchs_Z.Text = "45.1245"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(3, 85)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(20, 13)
        Me.Label5.TabIndex = 37
        Me.Label5.Text = "Z="
        '
        'cmdAchseClose
        '
        Me.cmdAchseClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAchseClose.Location = New System.Drawing.Point(241, 400)
        Me.cmdAchseClose.Name = "cmdAchseClose"
        Me.cmdAchseClose.Size = New System.Drawing.Size(71, 22)
        Me.cmdAchseClose.TabIndex = 37
        Me.cmdAchseClose.Text = "Schließen"
        Me.cmdAchseClose.UseVisualStyleBackColor = True
        '
        'imgListe
        '
        Me.imgListe.ImageStream = CType(resources.GetObject("imgListe.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgListe.TransparentColor = System.Drawing.Color.Transparent
        Me.imgListe.Images.SetKeyName(0, "SchnittTiefe.bmp")
        Me.imgListe.Images.SetKeyName(1, "SchnittTiefeBack.bmp")
        Me.imgListe.Images.SetKeyName(2, "AutoTilt.bmp")
        Me.imgListe.Images.SetKeyName(3, "AutoTiltBack.bmp")
        Me.imgListe.Images.SetKeyName(4, "3Punkte.bmp")
        Me.imgListe.Images.SetKeyName(5, "3PunkteBack.bmp")
        Me.imgListe.Images.SetKeyName(6, "AngleAchse.bmp")
        Me.imgListe.Images.SetKeyName(7, "AngleAchseBack.bmp")
        Me.imgListe.Images.SetKeyName(8, "MoveZ.bmp")
        Me.imgListe.Images.SetKeyName(9, "MoveZBack.bmp")
        '
        'chkSchnittTiefe
        '
        Me.chkSchnittTiefe.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkSchnittTiefe.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.chkSchnittTiefe.FlatAppearance.CheckedBackColor = System.Drawing.Color.LightSteelBlue
        Me.chkSchnittTiefe.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkSchnittTiefe.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkSchnittTiefe.ImageIndex = 0
        Me.chkSchnittTiefe.ImageList = Me.imgListe
        Me.chkSchnittTiefe.Location = New System.Drawing.Point(7, 99)
        Me.chkSchnittTiefe.Name = "chkSchnittTiefe"
        Me.chkSchnittTiefe.Size = New System.Drawing.Size(177, 26)
        Me.chkSchnittTiefe.TabIndex = 40
        Me.chkSchnittTiefe.Text = "          Schnitt Tiefe"
        Me.chkSchnittTiefe.UseVisualStyleBackColor = True
        '
        'chkAutoTilt
        '
        Me.chkAutoTilt.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.chkAutoTilt.FlatAppearance.CheckedBackColor = System.Drawing.Color.LightSteelBlue
        Me.chkAutoTilt.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkAutoTilt.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAutoTilt.ImageIndex = 2
        Me.chkAutoTilt.ImageList = Me.imgListe
        Me.chkAutoTilt.Location = New System.Drawing.Point(16, 3)
        Me.chkAutoTilt.Name = "chkAutoTilt"
        Me.chkAutoTilt.Size = New System.Drawing.Size(152, 26)
        Me.chkAutoTilt.TabIndex = 42
        Me.chkAutoTilt.Text = " Ansicht nachführen"
        Me.chkAutoTilt.UseVisualStyleBackColor = True
        '
        'chkWinkelEingeben
        '
        Me.chkWinkelEingeben.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkWinkelEingeben.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.chkWinkelEingeben.FlatAppearance.CheckedBackColor = System.Drawing.Color.LightSteelBlue
        Me.chkWinkelEingeben.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkWinkelEingeben.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkWinkelEingeben.ImageIndex = 6
        Me.chkWinkelEingeben.ImageList = Me.imgListe
        Me.chkWinkelEingeben.Location = New System.Drawing.Point(3, 96)
        Me.chkWinkelEingeben.Name = "chkWinkelEingeben"
        Me.chkWinkelEingeben.Size = New System.Drawing.Size(177, 26)
        Me.chkWinkelEingeben.TabIndex = 46
        Me.chkWinkelEingeben.Text = "          Z-Achse Neigung"
        Me.chkWinkelEingeben.UseVisualStyleBackColor = True
        '
        'chkMoveZ
        '
        Me.chkMoveZ.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkMoveZ.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.chkMoveZ.FlatAppearance.CheckedBackColor = System.Drawing.Color.LightSteelBlue
        Me.chkMoveZ.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkMoveZ.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkMoveZ.ImageIndex = 8
        Me.chkMoveZ.ImageList = Me.imgListe
        Me.chkMoveZ.Location = New System.Drawing.Point(7, 70)
        Me.chkMoveZ.Name = "chkMoveZ"
        Me.chkMoveZ.Size = New System.Drawing.Size(177, 26)
        Me.chkMoveZ.TabIndex = 48
        Me.chkMoveZ.Text = "          In Z-Achse verschieben"
        Me.chkMoveZ.UseVisualStyleBackColor = True
        '
        'pnl3
        '
        Me.pnl3.Controls.Add(Me.Label3)
        Me.pnl3.Controls.Add(Me.txtAchsNeigung)
        Me.pnl3.Controls.Add(Me.Label4)
        Me.pnl3.Controls.Add(Me.lblAchs_Y)
        Me.pnl3.Controls.Add(Me.txtAchsGrund)
        Me.pnl3.Controls.Add(Me.Label5)
        Me.pnl3.Controls.Add(Me.txtAchs_Z)
        Me.pnl3.Controls.Add(Me.lblAchs_X)
        Me.pnl3.Location = New System.Drawing.Point(20, 295)
        Me.pnl3.Name = "pnl3"
        Me.pnl3.Size = New System.Drawing.Size(217, 104)
        Me.pnl3.TabIndex = 50
        '
        'pnl2
        '
        Me.pnl2.Controls.Add(Me.chk3_Punkte)
        Me.pnl2.Controls.Add(Me.chkPoint1)
        Me.pnl2.Controls.Add(Me.chkAutoTilt)
        Me.pnl2.Controls.Add(Me.chkPoint2)
        Me.pnl2.Controls.Add(Me.chkPoint3)
        Me.pnl2.Controls.Add(Me.chkWinkelEingeben)
        Me.pnl2.Location = New System.Drawing.Point(4, 176)
        Me.pnl2.Name = "pnl2"
        Me.pnl2.Size = New System.Drawing.Size(242, 125)
        Me.pnl2.TabIndex = 51
        '
        'chk3_Punkte
        '
        Me.chk3_Punkte.Appearance = System.Windows.Forms.Appearance.Button
        Me.chk3_Punkte.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.chk3_Punkte.FlatAppearance.CheckedBackColor = System.Drawing.Color.LightSteelBlue
        Me.chk3_Punkte.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chk3_Punkte.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chk3_Punkte.ImageIndex = 4
        Me.chk3_Punkte.ImageList = Me.imgListe
        Me.chk3_Punkte.Location = New System.Drawing.Point(3, 32)
        Me.chk3_Punkte.Name = "chk3_Punkte"
        Me.chk3_Punkte.Size = New System.Drawing.Size(177, 26)
        Me.chk3_Punkte.TabIndex = 49
        Me.chk3_Punkte.Text = "          Neigung über 3 Punkte"
        Me.chk3_Punkte.UseVisualStyleBackColor = True
        '
        'chkPoint1
        '
        Me.chkPoint1.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkPoint1.BackColor = System.Drawing.SystemColors.Control
        Me.chkPoint1.ForeColor = System.Drawing.Color.Black
        Me.chkPoint1.Location = New System.Drawing.Point(24, 65)
        Me.chkPoint1.Margin = New System.Windows.Forms.Padding(0)
        Me.chkPoint1.Name = "chkPoint1"
        Me.chkPoint1.Size = New System.Drawing.Size(23, 22)
        Me.chkPoint1.TabIndex = 48
        Me.chkPoint1.Text = "1."
        Me.chkPoint1.UseVisualStyleBackColor = False
        '
        'pnl1
        '
        Me.pnl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnl1.Controls.Add(Me.PictureBox2)
        Me.pnl1.Controls.Add(Me.PictureBox1)
        Me.pnl1.Controls.Add(Me.txtSchnittOben)
        Me.pnl1.Controls.Add(Me.txtSchnittUnten)
        Me.pnl1.Controls.Add(Me.HScrollBar1)
        Me.pnl1.Controls.Add(Me.HScrollBar2)
        Me.pnl1.Location = New System.Drawing.Point(20, 127)
        Me.pnl1.Name = "pnl1"
        Me.pnl1.Size = New System.Drawing.Size(319, 51)
        Me.pnl1.TabIndex = 52
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(0, 26)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(20, 20)
        Me.PictureBox2.TabIndex = 54
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(20, 20)
        Me.PictureBox1.TabIndex = 53
        Me.PictureBox1.TabStop = False
        '
        'uscAchse
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.cmdAchseClose)
        Me.Controls.Add(Me.pnl1)
        Me.Controls.Add(Me.pnl2)
        Me.Controls.Add(Me.pnl3)
        Me.Controls.Add(Me.chkMoveZ)
        Me.Controls.Add(Me.chkSchnittTiefe)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lblDraw)
        Me.Name = "uscAchse"
        Me.Size = New System.Drawing.Size(329, 438)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.pnl3.ResumeLayout(False)
        Me.pnl3.PerformLayout()
        Me.pnl2.ResumeLayout(False)
        Me.pnl1.ResumeLayout(False)
        Me.pnl1.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents lblDraw As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdAchse90 As System.Windows.Forms.Button
    Friend WithEvents txtAchseNeigung As System.Windows.Forms.TextBox
    Friend WithEvents txtSchnittUnten As System.Windows.Forms.TextBox
    Friend WithEvents chkPoint3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkPoint2 As System.Windows.Forms.CheckBox
    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents HScrollBar2 As System.Windows.Forms.HScrollBar
    Friend WithEvents txtSchnittOben As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtAchsGrund As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtAchsNeigung As System.Windows.Forms.TextBox
    Friend WithEvents cmdAchse_0_0 As System.Windows.Forms.Button
    Friend WithEvents lblAchs_Y As System.Windows.Forms.Label
    Friend WithEvents lblAchs_X As System.Windows.Forms.Label
    Friend WithEvents txtAchs_Z As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmdAchseClose As System.Windows.Forms.Button
    Friend WithEvents imgListe As System.Windows.Forms.ImageList
    Friend WithEvents chkSchnittTiefe As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoTilt As System.Windows.Forms.CheckBox
    Friend WithEvents chkWinkelEingeben As System.Windows.Forms.CheckBox
    Friend WithEvents chkMoveZ As System.Windows.Forms.CheckBox
    Friend WithEvents pnl3 As System.Windows.Forms.Panel
    Friend WithEvents pnl2 As System.Windows.Forms.Panel
    Friend WithEvents pnl1 As System.Windows.Forms.Panel
    Friend WithEvents chkPoint1 As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents chk3_Punkte As System.Windows.Forms.CheckBox

End Class
