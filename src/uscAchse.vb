''' <summary>
''' Turns the user's edits to checkboxes, buttons and text boxes into KeyInput calls on the
''' AS_DrawInterface passed to the constructor, each pairing a Tools.MKeyboard code with a value
''' string and an entry mode. Every handler first checks that the interface is not Nothing, so
''' without one the control only shows its captions and colours. ControlEventSperre lets a caller
''' stop text changes from being forwarded. Enter, Leave and MouseUp share the text boxes' BackColor
''' and MaxLength as state. Both close buttons end the session through SetStatus instead of hiding
''' the control.
''' </summary>
Public Class uscAchse

    Private _DrawInterface As AS_DrawInterface
    ''' <summary>
    ''' While True, txtAchseNeigung_TextChanged forwards nothing. Set it before writing values into
    ''' the text boxes from code, so those writes are not sent back to the draw interface as edits.
    ''' </summary>
    Public Property ControlEventSperre As Boolean = False

    ''' <summary>
    ''' The override does not call MyBase.OnLoad, so the Load event is not raised through it and
    ''' uscAchse_Load is not reached this way.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' InitializeComponent must run before SetMultiling because SetMultiling writes to the
    ''' designer-created controls. pDrawInterface may be Nothing, in which case every handler below
    ''' skips its call.
    ''' </summary>
    Public Sub New(ByVal pDrawInterface As AS_DrawInterface)
        InitializeComponent()
        _DrawInterface = pDrawInterface
        SetMultiling()
    End Sub

    ''' <summary>
    ''' Each caption comes from AS_MultiLing under the key "frmAchse", with an index, a default text
    ''' and the control name. Index -1 is used only for lblAchs_Y, txtAchs_Z and lblAchs_X, whose
    ''' defaults are sample numbers.
    ''' </summary>
    Private Sub SetMultiling()
        cmdAchseClose.Text = AS_MultiLing.Text("frmAchse", 1, "Schließen", "", "cmdAchseClose")
        chk3_Punkte.Text = AS_MultiLing.Text("frmAchse", 2, "          Neigung über 3 Punkte", "", "chk3_Punkte")
        chkPoint1.Text = AS_MultiLing.Text("frmAchse", 3, "1.", "", "chkPoint1")
        chkAutoTilt.Text = AS_MultiLing.Text("frmAchse", 4, " Ansicht nachführen", "", "chkAutoTilt")
        chkPoint2.Text = AS_MultiLing.Text("frmAchse", 5, "2.", "", "chkPoint2")
        chkPoint3.Text = AS_MultiLing.Text("frmAchse", 6, "3.Punkt", "", "chkPoint3")
        chkWinkelEingeben.Text = AS_MultiLing.Text("frmAchse", 7, "          Z-Achse Neigung", "", "chkWinkelEingeben")
        Label3.Text = AS_MultiLing.Text("frmAchse", 8, "Grund", "", "Label3")
        Label4.Text = AS_MultiLing.Text("frmAchse", 9, "Neigung", "", "Label4")
        lblAchs_Y.Text = AS_MultiLing.Text("frmAchse", -1, "Y = 45.1245", "", "lblAchs_Y")
        Label5.Text = AS_MultiLing.Text("frmAchse", 10, "Z=", "", "Label5")
        txtAchs_Z.Text = AS_MultiLing.Text("frmAchse", -1, "45.1245", "", "txtAchs_Z")
        lblAchs_X.Text = AS_MultiLing.Text("frmAchse", -1, "X = 45.1245", "", "lblAchs_X")
        chkMoveZ.Text = AS_MultiLing.Text("frmAchse", 11, "          In Z-Achse verschieben", "", "chkMoveZ")
        chkSchnittTiefe.Text = AS_MultiLing.Text("frmAchse", 12, "          Schnitt Tiefe", "", "chkSchnittTiefe")
        GroupBox1.Text = AS_MultiLing.Text("frmAchse", 13, "Neigen", "", "GroupBox1")
        cmdAchse_0_0.Text = AS_MultiLing.Text("frmAchse", 14, "0°; 0°", "", "cmdAchse_0_0")
        cmdAchse90.Text = AS_MultiLing.Text("frmAchse", 15, "90°", "", "cmdAchse90")
        cmdClose.Text = AS_MultiLing.Text("frmAchse", 16, "X", "", "cmdClose")
        lblDraw.Text = AS_MultiLing.Text("frmAchse", 17, " Achsenkreuz", "", "lblDraw")
        If AS_MultiLing.ControlTextMissing("frmAchse", Me.Name, Me.Text, Me.Controls) = True Then
            Dim bTest As Boolean = True
        End If
    End Sub

    ''' <summary>
    ''' The three point checkboxes use CheckedChanged, so they also send when Checked is set from
    ''' code. ControlEventSperre is not checked here.
    ''' </summary>
    Private Sub chkPoint2_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkPoint2.CheckedChanged
        If _DrawInterface Is Nothing = False Then
            If chkPoint2.Checked Then
                _DrawInterface.KeyInput(Tools.MKeyboard.OTHER5, "1", Tools.MKeyboard.ENTER_1KLICK)
            Else
                _DrawInterface.KeyInput(Tools.MKeyboard.OTHER5, "0", Tools.MKeyboard.ENTER_1KLICK)
            End If
        End If
    End Sub

    Private Sub chkPoint3_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkPoint3.CheckedChanged
        If _DrawInterface Is Nothing = False Then
            If chkPoint3.Checked Then
                _DrawInterface.KeyInput(Tools.MKeyboard.OTHER6, "1", Tools.MKeyboard.ENTER_1KLICK)
            Else
                _DrawInterface.KeyInput(Tools.MKeyboard.OTHER6, "0", Tools.MKeyboard.ENTER_1KLICK)
            End If
        End If
    End Sub

    Private Sub cmdAchse90_Click(sender As System.Object, e As System.EventArgs) Handles cmdAchse90.Click
        If _DrawInterface Is Nothing = False Then
            ' Sends the same code and mode that txtAchseNeigung sends on Enter. Clicking the
            ' button therefore acts like typing 90 there and pressing Enter.
            _DrawInterface.KeyInput(Tools.MKeyboard.OTHER22, "90", Tools.MKeyboard.ENTER_ESC)
        End If
    End Sub

    Private Sub cmdAchse_0_0_Click(sender As System.Object, e As System.EventArgs) Handles cmdAchse_0_0.Click
        If _DrawInterface Is Nothing = False Then
            ' OTHER8 is also the code that chkSchnittTiefe sends, but here it goes with ENTER_ESC
            ' and "0" instead of ENTER_1KLICK.
            _DrawInterface.KeyInput(Tools.MKeyboard.OTHER8, "0", Tools.MKeyboard.ENTER_ESC)
        End If
    End Sub

    Private Sub txtAchseNeigung_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtAchseNeigung.TextChanged, txtSchnittUnten.TextChanged, txtSchnittOben.TextChanged, txtAchsNeigung.TextChanged, txtAchsGrund.TextChanged
        If _ControlEventSperre = False AndAlso _DrawInterface Is Nothing = False Then
            Dim txt As TextBox = DirectCast(sender, TextBox)
            ' Every keystroke that changes the text is sent with OTHER22 and mode -1, whichever of
            ' the five boxes raised it. On Enter, txtSchnittOben and txtSchnittUnten instead send
            ' OTHER2.
            _DrawInterface.KeyInput(Tools.MKeyboard.OTHER22, txt.Text, -1)
        End If
    End Sub

    Private Sub txtAchseNeigung_MouseCaptureChanged(sender As System.Object, e As System.EventArgs) Handles txtAchseNeigung.MouseCaptureChanged, txtAchs_Z.MouseCaptureChanged, txtAchsNeigung.MouseCaptureChanged, txtAchsGrund.MouseCaptureChanged
        ' Runs only when the box that changed mouse capture has focus. txtAchs_Z takes part here
        ' but the two Schnitt boxes do not.
        If sender.Focused Then
            If _DrawInterface Is Nothing = False Then
                _DrawInterface.KeyInput(Tools.MKeyboard.MENUE, "0", Tools.MKeyboard.MAUS_SELECTED)
            End If
        End If
    End Sub

    Private Sub txtAchseNeigung_Leave(sender As System.Object, e As System.EventArgs) Handles txtAchseNeigung.Leave, txtSchnittUnten.Leave, txtSchnittOben.Leave, txtAchs_Z.Leave, txtAchsNeigung.Leave, txtAchsGrund.Leave
        If TypeOf sender Is TextBox Then
            ' MaxLength is reset on every leave. The colour is reset only when ColorFocus is
            ' not white.
            Dim oTxtBox As TextBox = DirectCast(sender, TextBox)
            ' Clearing MaxLength away from 500 re-arms txtAchsNeigung_MouseUp, so the next click
            ' after re-entering selects all the text again.
            oTxtBox.MaxLength = 0
            If AS_Static.ColorFocus = Color.White = False Then
                oTxtBox.BackColor = Color.White
            End If
        End If
    End Sub

    Private Sub txtAchseNeigung_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles txtAchseNeigung.KeyDown, txtSchnittUnten.KeyDown, txtSchnittOben.KeyDown, txtAchs_Z.KeyDown, txtAchsNeigung.KeyDown, txtAchsGrund.KeyDown
        Dim txt As TextBox = DirectCast(sender, TextBox)
        ' Only Enter is acted on. The box's Name picks the code, so renaming a box in the designer
        ' silently stops its Enter from being sent.
        Select Case e.KeyValue
            Case Keys.Enter
                If _DrawInterface Is Nothing = False Then
                    If txt.Name = "txtAchseNeigung" Then
                        _DrawInterface.KeyInput(Tools.MKeyboard.OTHER22, txt.Text, Tools.MKeyboard.ENTER_ESC)
                    ElseIf txt.Name = "txtSchnittOben" Then
                        _DrawInterface.KeyInput(Tools.MKeyboard.OTHER2, txt.Text, Tools.MKeyboard.ENTER_ESC)
                    ElseIf txt.Name = "txtSchnittUnten" Then
                        ' txtSchnittOben, txtSchnittUnten and txtAchs_Z all send OTHER2. The draw
                        ' interface cannot tell them apart by code.
                        _DrawInterface.KeyInput(Tools.MKeyboard.OTHER2, txt.Text, Tools.MKeyboard.ENTER_ESC)
                    ElseIf txt.Name = "txtAchsNeigung" Then
                        _DrawInterface.KeyInput(Tools.MKeyboard.OTHER3, txt.Text, Tools.MKeyboard.ENTER_ESC)
                    ElseIf txt.Name = "txtAchsGrund" Then
                        _DrawInterface.KeyInput(Tools.MKeyboard.OTHER4, txt.Text, Tools.MKeyboard.ENTER_ESC)
                    ElseIf txt.Name = "txtAchs_Z" Then
                        _DrawInterface.KeyInput(Tools.MKeyboard.OTHER2, txt.Text, Tools.MKeyboard.ENTER_ESC)
                    End If

                End If
        End Select
    End Sub

    Private Sub txtAchseNeigung_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtAchseNeigung.KeyPress, txtSchnittUnten.KeyPress, txtSchnittOben.KeyPress, txtAchs_Z.KeyPress, txtAchsNeigung.KeyPress, txtAchsGrund.KeyPress
        '8 = backspace 44=Komma[,] 46=Punkt[.]

        Select Case Asc(e.KeyChar)
            ' Code 45 (minus) is also passed through, so negative values can be typed.
            Case 8, 44, 45, 46
                Exit Sub
        End Select


        ' Anything else outside '0'..'9' is swallowed. For example, 'a' (97) is blocked and '5'
        ' (53) passes. Enter (13) is also blocked from the text, but KeyDown has already handled
        ' it.
        If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
            e.Handled = True
        End If

    End Sub


    Private Sub uscAchse_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub chkPoint1_CheckedChanged_1(sender As System.Object, e As System.EventArgs) Handles chkPoint1.CheckedChanged
        If _DrawInterface Is Nothing = False Then
            If chkPoint1.Checked Then
                _DrawInterface.KeyInput(Tools.MKeyboard.OTHER11, "1", Tools.MKeyboard.ENTER_1KLICK)
            Else
                _DrawInterface.KeyInput(Tools.MKeyboard.OTHER11, "0", Tools.MKeyboard.ENTER_1KLICK)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Paints the focus colour only when AS_Static.ColorFocus is not white, matching the reset
    ''' condition in txtAchseNeigung_Leave.
    ''' </summary>
    Private Sub txtAchseNeigung_Enter(sender As System.Object, e As System.EventArgs) Handles txtAchseNeigung.Enter, txtSchnittUnten.Enter, txtSchnittOben.Enter, txtAchs_Z.Enter, txtAchsNeigung.Enter, txtAchsGrund.Enter
        If TypeOf sender Is TextBox Then
            Dim oTxtBox As TextBox = DirectCast(sender, TextBox)
            If AS_Static.ColorFocus = Color.White = False Then
                oTxtBox.BackColor = AS_Static.ColorFocus
            End If
        End If
    End Sub

    ''' <summary>
    ''' For CheckBox, Checked already holds the new state when Click is raised. Unlike
    ''' CheckedChanged, Click does not fire when Checked is set from code.
    ''' </summary>
    Private Sub chkMoveZ_Click(sender As System.Object, e As System.EventArgs) Handles chkMoveZ.Click
        If _DrawInterface Is Nothing = False Then
            If chkMoveZ.Checked Then
                _DrawInterface.KeyInput(Tools.MKeyboard.OTHER9, "1", Tools.MKeyboard.ENTER_1KLICK)
            Else
                _DrawInterface.KeyInput(Tools.MKeyboard.OTHER9, "0", Tools.MKeyboard.ENTER_1KLICK)
            End If
        End If
    End Sub

    Private Sub chkSchnittTiefe_Click(sender As System.Object, e As System.EventArgs) Handles chkSchnittTiefe.Click
        If _DrawInterface Is Nothing = False Then
            If chkSchnittTiefe.Checked Then
                _DrawInterface.KeyInput(Tools.MKeyboard.OTHER8, "1", Tools.MKeyboard.ENTER_1KLICK)
            Else
                _DrawInterface.KeyInput(Tools.MKeyboard.OTHER8, "0", Tools.MKeyboard.ENTER_1KLICK)
            End If
        End If
    End Sub

    Private Sub chkAutoTilt_Click(sender As System.Object, e As System.EventArgs) Handles chkAutoTilt.Click
        If _DrawInterface Is Nothing = False Then
            If chkAutoTilt.Checked Then
                _DrawInterface.KeyInput(Tools.MKeyboard.OTHER7, "1", Tools.MKeyboard.ENTER_1KLICK)
            Else
                _DrawInterface.KeyInput(Tools.MKeyboard.OTHER7, "0", Tools.MKeyboard.ENTER_1KLICK)
            End If
        End If
    End Sub

    Private Sub chkWinkelEingeben_Click(sender As System.Object, e As System.EventArgs) Handles chkWinkelEingeben.Click
        If _DrawInterface Is Nothing = False Then
            If chkWinkelEingeben.Checked Then
                _DrawInterface.KeyInput(Tools.MKeyboard.OTHER10, "1", Tools.MKeyboard.ENTER_1KLICK)
            Else
                _DrawInterface.KeyInput(Tools.MKeyboard.OTHER10, "0", Tools.MKeyboard.ENTER_1KLICK)
            End If
        End If
    End Sub

    Private Sub chk3_Punkte_Click_1(sender As System.Object, e As System.EventArgs) Handles chk3_Punkte.Click
        If _DrawInterface Is Nothing = False Then
            If chk3_Punkte.Checked Then
                _DrawInterface.KeyInput(Tools.MKeyboard.OTHER12, "1", Tools.MKeyboard.ENTER_1KLICK)
            Else
                _DrawInterface.KeyInput(Tools.MKeyboard.OTHER12, "0", Tools.MKeyboard.ENTER_1KLICK)
            End If
        End If
    End Sub

    Private Sub txtAchsNeigung_MouseUp(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles txtAchsNeigung.MouseUp, txtAchsGrund.MouseUp, txtAchs_Z.MouseUp
        If TypeOf sender Is TextBox Then
            Dim oTxtBox As TextBox = DirectCast(sender, TextBox)
            ' MaxLength 500 serves as an "already clicked" marker. The first mouse-up after
            ' entering sets it and selects all text if nothing is selected. Later clicks in the
            ' same visit leave the caret alone until Leave resets MaxLength.
            If oTxtBox.MaxLength = 500 = False Then
                oTxtBox.MaxLength = 500
                If oTxtBox.SelectedText = "" Then
                    oTxtBox.SelectAll()
                End If
            End If
        End If
    End Sub

    Private Sub cmdAchseClose_Click(sender As System.Object, e As System.EventArgs) Handles cmdAchseClose.Click, cmdClose.Click
        If _DrawInterface Is Nothing = False Then
            ' Both cmdAchseClose and cmdClose end up here. Only the second argument is True, and
            ' all numeric arguments are 0.
            _DrawInterface.SetStatus(Tools.MSystemStatus.SEL_AXIS, True, 0, False, 0, False, 0, False, 0, False, 0, False)
        End If
    End Sub

End Class
