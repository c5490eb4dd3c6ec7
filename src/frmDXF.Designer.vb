<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDXF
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
        Me.cmdStart = New System.Windows.Forms.Button()
        Me.lblFaktor = New System.Windows.Forms.Label()
        Me.txtFaktor = New System.Windows.Forms.TextBox()
        Me.grpNullpunkt = New System.Windows.Forms.GroupBox()
        Me.txtOriginZ = New System.Windows.Forms.TextBox()
        Me.lblOriZ = New System.Windows.Forms.Label()
        Me.txtOriginY = New System.Windows.Forms.TextBox()
        Me.lblOriY = New System.Windows.Forms.Label()
        Me.txtOriginX = New System.Windows.Forms.TextBox()
        Me.lblOriX = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblZ = New System.Windows.Forms.Label()
        Me.lblY = New System.Windows.Forms.Label()
        Me.lblX = New System.Windows.Forms.Label()
        Me.grpNullpunkt.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdStart
        '
        Me.cmdStart.Location = New System.Drawing.Point(155, 257)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(77, 30)
        Me.cmdStart.TabIndex = 0
        Me.cmdStart.Text = "Start"
        Me.cmdStart.UseVisualStyleBackColor = True
        '
        'lblFaktor
        '
        Me.lblFaktor.AutoSize = True
        Me.lblFaktor.Location = New System.Drawing.Point(6, 96)
        Me.lblFaktor.Name = "lblFaktor"
        Me.lblFaktor.Size = New System.Drawing.Size(37, 13)
        Me.lblFaktor.TabIndex = 1
        Me.lblFaktor.Text = "Factor"
        '
        'txtFaktor
        '
        Me.txtFaktor.Location = New System.Drawing.Point(58, 93)
        Me.txtFaktor.Name = "txtFaktor"
        Me.txtFaktor.Size = New System.Drawing.Size(75, 20)
        Me.txtFaktor.TabIndex = 2
        Me.txtFaktor.Text = "1"
        '
        'grpNullpunkt
        '
        Me.grpNullpunkt.Controls.Add(Me.txtOriginZ)
        Me.grpNullpunkt.Controls.Add(Me.lblOriZ)
        Me.grpNullpunkt.Controls.Add(Me.txtOriginY)
        Me.grpNullpunkt.Controls.Add(Me.lblOriY)
        Me.grpNullpunkt.Controls.Add(Me.txtOriginX)
        Me.grpNullpunkt.Controls.Add(Me.lblOriX)
        Me.grpNullpunkt.Location = New System.Drawing.Point(12, 135)
        Me.grpNullpunkt.Name = "grpNullpunkt"
        Me.grpNullpunkt.Size = New System.Drawing.Size(220, 106)
        Me.grpNullpunkt.TabIndex = 3
        Me.grpNullpunkt.TabStop = False
        Me.grpNullpunkt.Text = "Nullpunkt"
        '
        'txtOriginZ
        '
        Me.txtOriginZ.Location = New System.Drawing.Point(38, 71)
        Me.txtOriginZ.Name = "txtOriginZ"
        Me.txtOriginZ.Size = New System.Drawing.Size(75, 20)
        Me.txtOriginZ.TabIndex = 8
        Me.txtOriginZ.Text = "0"
        '
        'lblOriZ
        '
        Me.lblOriZ.AutoSize = True
        Me.lblOriZ.Location = New System.Drawing.Point(18, 74)
        Me.lblOriZ.Name = "lblOriZ"
        Me.lblOriZ.Size = New System.Drawing.Size(14, 13)
        Me.lblOriZ.TabIndex = 7
        Me.lblOriZ.Text = "Z"
        '
        'txtOriginY
        '
        Me.txtOriginY.Location = New System.Drawing.Point(38, 45)
        Me.txtOriginY.Name = "txtOriginY"
        Me.txtOriginY.Size = New System.Drawing.Size(75, 20)
        Me.txtOriginY.TabIndex = 6
        Me.txtOriginY.Text = "0"
        '
        'lblOriY
        '
        Me.lblOriY.AutoSize = True
        Me.lblOriY.Location = New System.Drawing.Point(18, 48)
        Me.lblOriY.Name = "lblOriY"
        Me.lblOriY.Size = New System.Drawing.Size(14, 13)
        Me.lblOriY.TabIndex = 5
        Me.lblOriY.Text = "Y"
        '
        'txtOriginX
        '
        Me.txtOriginX.Location = New System.Drawing.Point(38, 19)
        Me.txtOriginX.Name = "txtOriginX"
        Me.txtOriginX.Size = New System.Drawing.Size(75, 20)
        Me.txtOriginX.TabIndex = 4
        Me.txtOriginX.Text = "0"
        '
        'lblOriX
        '
        Me.lblOriX.AutoSize = True
        Me.lblOriX.Location = New System.Drawing.Point(18, 22)
        Me.lblOriX.Name = "lblOriX"
        Me.lblOriX.Size = New System.Drawing.Size(14, 13)
        Me.lblOriX.TabIndex = 3
        Me.lblOriX.Text = "X"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblZ)
        Me.GroupBox1.Controls.Add(Me.lblY)
        Me.GroupBox1.Controls.Add(Me.lblX)
        Me.GroupBox1.Controls.Add(Me.txtFaktor)
        Me.GroupBox1.Controls.Add(Me.lblFaktor)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 10)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(219, 119)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Ausdehnung"
        '
        'lblZ
        '
        Me.lblZ.AutoSize = True
        Me.lblZ.Location = New System.Drawing.Point(13, 66)
        Me.lblZ.Name = "lblZ"
        Me.lblZ.Size = New System.Drawing.Size(32, 13)
        Me.lblZ.TabIndex = 5
        Me.lblZ.Text = "Z = 0"
        '
        'lblY
        '
        Me.lblY.AutoSize = True
        Me.lblY.Location = New System.Drawing.Point(13, 44)
        Me.lblY.Name = "lblY"
        Me.lblY.Size = New System.Drawing.Size(32, 13)
        Me.lblY.TabIndex = 4
        Me.lblY.Text = "Y = 0"
        '
        'lblX
        '
        Me.lblX.AutoSize = True
        Me.lblX.Location = New System.Drawing.Point(13, 22)
        Me.lblX.Name = "lblX"
        Me.lblX.Size = New System.Drawing.Size(32, 13)
        Me.lblX.TabIndex = 3
        Me.lblX.Text = "X = 0"
        '
        'frmDXF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(242, 296)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.grpNullpunkt)
        Me.Controls.Add(Me.cmdStart)
        Me.Name = "frmDXF"
        Me.Text = ".dxf Datei öffnen"
        Me.grpNullpunkt.ResumeLayout(False)
        Me.grpNullpunkt.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents lblFaktor As System.Windows.Forms.Label
    Friend WithEvents txtFaktor As System.Windows.Forms.TextBox
    Friend WithEvents grpNullpunkt As System.Windows.Forms.GroupBox
    Friend WithEvents txtOriginZ As System.Windows.Forms.TextBox
    Friend WithEvents lblOriZ As System.Windows.Forms.Label
    Friend WithEvents txtOriginY As System.Windows.Forms.TextBox
    Friend WithEvents lblOriY As System.Windows.Forms.Label
    Friend WithEvents txtOriginX As System.Windows.Forms.TextBox
    Friend WithEvents lblOriX As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblX As System.Windows.Forms.Label
    Friend WithEvents lblZ As System.Windows.Forms.Label
    Friend WithEvents lblY As System.Windows.Forms.Label
End Class
