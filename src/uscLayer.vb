''' <summary>
''' A user control with sixteen check boxes that switch drawing layers on and off. Each change
''' copies the state of all sixteen boxes into AS_FunktionsManger.LayerProperties.IsVisible and then
''' asks the AS_DrawInterface passed to the constructor to redraw its layers. UpdateControls
''' relabels the boxes according to the project type, and FunktionsmanagerUpdate uses a box-to-index
''' mapping for that same type, so the two methods must stay in step. The _ControlsEnabled flag is
''' shared by the check-box handler, the resize handler and the bulk buttons, and it stops handlers
''' from running while boxes are being set in code.
''' </summary>
Public Class uscLayer

    'Fields
    Private _DrawInterface As AS_DrawInterface
    ''' <summary>
    ''' Starts False so that CheckedChanged and Resize events raised during InitializeComponent do
    ''' nothing; the constructor sets it to True afterwards.
    ''' </summary>
    Private _ControlsEnabled As Boolean = False
    ''' <summary>
    ''' Checked by SetLayers before it forwards to the draw interface.
    ''' </summary>
    Private _SetLayersEnabled As Boolean = True
    ''' <summary>
    ''' Countdown read by tmrScroll_Tick; it is decremented once per tick while above zero.
    ''' </summary>
    Private _TimerTicks As Integer = 0
    Private _AktiveRow_Prev As Integer = 0
    Private _AktiveLayerID As Integer = 1
    Private _HasFocus As Boolean = False
    Private _RowAtTop As Integer = 1
    Private _Layers As ArrayList
    Private _DxfLayers As ArrayList
    Private _EntityVisibility As ArrayList
    ''' <summary>
    ''' Lets a caller switch off check-box and resize handling, for example while it sets several
    ''' boxes from code, and switch it back on afterwards.
    ''' </summary>
    Public Property ControlsEnabled() As Boolean
        Get
            Return _ControlsEnabled
        End Get
        Set(ByVal value As Boolean)
            _ControlsEnabled = value
        End Set
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' InitializeComponent must run first, because SetMultiling writes to the designer-created
    ''' buttons and label. Handling is switched on only after the designer has created the controls.
    ''' </summary>
    Public Sub New(ByVal pDrawInterface As AS_DrawInterface)
        InitializeComponent()
        _DrawInterface = pDrawInterface
        _ControlsEnabled = True
        SetMultiling()
    End Sub

    ''' <summary>
    ''' Sets only the fixed captions, using keys 17 to 20 of section "uscLayer". The check-box
    ''' captions depend on the project type, so UpdateControls sets them.
    ''' </summary>
    Private Sub SetMultiling()
        cmdClose.Text = AS_MultiLing.Text("uscLayer", 17, "X", "", "cmdClose")
        lblDraw.Text = AS_MultiLing.Text("uscLayer", 18, " Ansicht", "", "lblDraw")
        cmdAlle.Text = AS_MultiLing.Text("uscLayer", 19, "Alle", "", "cmdAlle")
        cmdNone.Text = AS_MultiLing.Text("uscLayer", 20, "Keine", "", "cmdNone")
    End Sub

    ''' <summary>
    ''' Call this whenever the project type may have changed. For Treppe_2D it uses keys 21 to 36
    ''' but skips 28, hides CheckBox8 and shows lblWandriegel in its place. For any other type it
    ''' uses keys 1 to 16 and shows all sixteen boxes. Any caption change here needs the matching
    ''' index change in FunktionsmanagerUpdate.
    ''' </summary>
    Public Sub UpdateControls()
        If (CyviNor.AS_FunktionsManger.ProjektProperties.Type = ProjektArt.Treppe_2D) Then
            CheckBox8.Visible = False
            lblWandriegel.Visible = True
            CheckBox1.Text = AS_MultiLing.Text("uscLayer", 21, "Sparren", "", "CheckBox1")
            CheckBox2.Text = AS_MultiLing.Text("uscLayer", 22, "Pfetten)", "", "CheckBox2")
            CheckBox3.Text = AS_MultiLing.Text("uscLayer", 23, "Zangen", "", "CheckBox3")
            CheckBox4.Text = AS_MultiLing.Text("uscLayer", 24, "Streben", "", "CheckBox4")
            CheckBox5.Text = AS_MultiLing.Text("uscLayer", 25, "Balken", "", "CheckBox5")
            CheckBox6.Text = AS_MultiLing.Text("uscLayer", 26, "Säulen", "", "CheckBox6")
            CheckBox7.Text = AS_MultiLing.Text("uscLayer", 27, "Platten", "", "CheckBox7")
            CheckBox9.Text = AS_MultiLing.Text("uscLayer", 29, "Dach", "", "CheckBox9")
            CheckBox10.Text = AS_MultiLing.Text("uscLayer", 30, "Decke", "", "CheckBox10")
            CheckBox11.Text = AS_MultiLing.Text("uscLayer", 31, "Wand", "", "CheckBox11")
            CheckBox12.Text = AS_MultiLing.Text("uscLayer", 32, "Wandriegel", "", "CheckBox12")
            CheckBox13.Text = AS_MultiLing.Text("uscLayer", 33, "Tür Fenster", "", "CheckBox13")
            CheckBox14.Text = AS_MultiLing.Text("uscLayer", 34, "Kamin", "", "CheckBox14")
            CheckBox15.Text = AS_MultiLing.Text("uscLayer", 35, "Stahlteil", "", "CheckBox15")
            CheckBox16.Text = AS_MultiLing.Text("uscLayer", 36, "Betonteil", "", "CheckBox16")
        Else
            CheckBox8.Visible = True
            lblWandriegel.Visible = False
            CheckBox1.Text = AS_MultiLing.Text("uscLayer", 1, "Handlauf (Lichtw.)", "", "CheckBox1")
            CheckBox2.Text = AS_MultiLing.Text("uscLayer", 2, "Wange (Lichtw.)", "", "CheckBox2")
            CheckBox3.Text = AS_MultiLing.Text("uscLayer", 3, "Gurt (Lichtw.)", "", "CheckBox3")
            CheckBox4.Text = AS_MultiLing.Text("uscLayer", 4, "Stufe", "", "CheckBox4")
            CheckBox5.Text = AS_MultiLing.Text("uscLayer", 5, "Setzstufe", "", "CheckBox5")
            CheckBox6.Text = AS_MultiLing.Text("uscLayer", 6, "Wand", "", "CheckBox6")
            CheckBox7.Text = AS_MultiLing.Text("uscLayer", 7, "Decke", "", "CheckBox7")
            CheckBox8.Text = AS_MultiLing.Text("uscLayer", 8, "Balken", "", "CheckBox8")
            CheckBox9.Text = AS_MultiLing.Text("uscLayer", 9, "Handlauf (Wandw.)", "", "CheckBox9")
            CheckBox10.Text = AS_MultiLing.Text("uscLayer", 10, "Wange (Wandw.)", "", "CheckBox10")
            CheckBox11.Text = AS_MultiLing.Text("uscLayer", 11, "Gurt (Wandw.)", "", "CheckBox11")
            CheckBox12.Text = AS_MultiLing.Text("uscLayer", 12, "Pfosten", "", "CheckBox12")
            CheckBox13.Text = AS_MultiLing.Text("uscLayer", 13, "Stakete", "", "CheckBox13")
            CheckBox14.Text = AS_MultiLing.Text("uscLayer", 14, "Platte", "", "CheckBox14")
            CheckBox15.Text = AS_MultiLing.Text("uscLayer", 15, "Stahlteil", "", "CheckBox15")
            CheckBox16.Text = AS_MultiLing.Text("uscLayer", 16, "Betonteil", "", "CheckBox16")
        End If
    End Sub

    ''' <summary>
    ''' No Handles clause binds this handler here. Backspace (8), comma (44), minus (45) and period
    ''' (46) pass through unchanged. Enter resets each TextBox directly inside Me.Controls to size
    ''' 20x7 and text "3" and is marked handled. Any other character outside '0' to '9' is
    ''' swallowed, so only digits reach the control.
    ''' </summary>
    Private Sub HandleKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Select Case Asc(e.KeyChar)
            Case 8, 44, 45
            Case 46
            Case Else
                If (Asc(e.KeyChar) = 13) Then
                    For Each myControl As Windows.Forms.Control In Me.Controls
                        If TypeOf (myControl) Is TextBox Then
                            Dim Txt As TextBox = CType(myControl, TextBox)
                            Txt.Size = New Size(20, 7)
                            Txt.Text = "3"
                        End If
                    Next
                    Dim i As Integer = 0
                    For i = 1 To 99
                    Next
                    e.Handled = True
                ElseIf (Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57) Then
                    e.Handled = True
                End If
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' Does nothing while handling is off, which covers resizes that happen during designer
    ''' initialization.
    ''' </summary>
    Private Sub uscLayer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If _ControlsEnabled Then
            updateSize()
        End If
    End Sub

    Private Sub updateSize()
    End Sub

    ''' <summary>
    ''' Worked example: with _TimerTicks = 3, the first tick takes it to 2 and the second to 1. On
    ''' the third tick the value is 1, so the timer is disabled and the count drops to 0. A later
    ''' tick leaves the count at 0.
    ''' </summary>
    Private Sub tmrScroll_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrScroll.Tick
        If _TimerTicks > 0 Then
            If _TimerTicks = 1 Then
                tmrScroll.Enabled = False
                If _ControlsEnabled Then
                End If
            End If
            _TimerTicks -= 1
        End If
    End Sub

    ''' <summary>
    ''' Focus is tracked only while handling is on, so focus changes during bulk updates do not
    ''' change _HasFocus.
    ''' </summary>
    Private Sub sprLayerlist_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        If _ControlsEnabled Then _HasFocus = True
    End Sub

    Private Sub sprLayerlist_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        If _ControlsEnabled Then _HasFocus = False
    End Sub

    ''' <summary>
    ''' Closes the panel by sending the Views status to the draw interface rather than hiding the
    ''' control itself.
    ''' </summary>
    Private Sub cmdLayerClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        _DrawInterface.SetStatus(AS_DB_Statuses.Views, True, 0, False, 0, False, 0, False, 0, False, 0, False)
    End Sub

    ''' <summary>
    ''' Switching handling off keeps the sixteen Checked assignments from each running
    ''' FunktionsmanagerUpdate and SetLayers. The state is then pushed and redrawn once. CheckBox8
    ''' is set too, even when UpdateControls has hidden it.
    ''' </summary>
    Private Sub cmdAlle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAlle.Click
        _ControlsEnabled = False
        CheckBox1.Checked = True
        CheckBox2.Checked = True
        CheckBox3.Checked = True
        CheckBox4.Checked = True
        CheckBox5.Checked = True
        CheckBox6.Checked = True
        CheckBox7.Checked = True
        CheckBox8.Checked = True
        CheckBox9.Checked = True
        CheckBox10.Checked = True
        CheckBox11.Checked = True
        CheckBox12.Checked = True
        CheckBox13.Checked = True
        CheckBox14.Checked = True
        CheckBox15.Checked = True
        CheckBox16.Checked = True
        _ControlsEnabled = True
        FunktionsmanagerUpdate()
        SetLayers()
    End Sub

    ''' <summary>
    ''' Works like cmdAlle_Click but clears every box. Handling is off during the assignments, so
    ''' the layers are written and redrawn once at the end.
    ''' </summary>
    Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click
        _ControlsEnabled = False
        CheckBox1.Checked = False
        CheckBox2.Checked = False
        CheckBox3.Checked = False
        CheckBox4.Checked = False
        CheckBox5.Checked = False
        CheckBox6.Checked = False
        CheckBox7.Checked = False
        CheckBox8.Checked = False
        CheckBox9.Checked = False
        CheckBox10.Checked = False
        CheckBox11.Checked = False
        CheckBox12.Checked = False
        CheckBox13.Checked = False
        CheckBox14.Checked = False
        CheckBox15.Checked = False
        CheckBox16.Checked = False
        _ControlsEnabled = True
        FunktionsmanagerUpdate()
        SetLayers()
    End Sub

    ''' <summary>
    ''' Public so that outside code can request a redraw after it changes layer visibility without
    ''' using the boxes.
    ''' </summary>
    Public Sub SetLayers()
        If (_SetLayersEnabled = True) Then _DrawInterface.SetLayers()
    End Sub

    ''' <summary>
    ''' Writes every IsVisible index from 0 to 15 exactly once, in either branch. For Treppe_2D,
    ''' CheckBoxN maps straight to index N-1. For other types the screen order differs from the
    ''' layer order. For example, CheckBox1 goes to index 5, CheckBox4 to 0 and CheckBox12 to 2,
    ''' while boxes 14 to 16 keep indices 13 to 15. The captions set in UpdateControls must match
    ''' this mapping.
    ''' </summary>
    Private Sub FunktionsmanagerUpdate()
        If (CyviNor.AS_FunktionsManger.ProjektProperties.Type = ProjektArt.Treppe_2D) Then
            AS_FunktionsManger.LayerProperties.IsVisible(0) = CheckBox1.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(1) = CheckBox2.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(2) = CheckBox3.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(3) = CheckBox4.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(4) = CheckBox5.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(5) = CheckBox6.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(6) = CheckBox7.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(7) = CheckBox8.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(8) = CheckBox9.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(9) = CheckBox10.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(10) = CheckBox11.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(11) = CheckBox12.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(12) = CheckBox13.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(13) = CheckBox14.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(14) = CheckBox15.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(15) = CheckBox16.Checked
        Else
            AS_FunktionsManger.LayerProperties.IsVisible(5) = CheckBox1.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(3) = CheckBox2.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(7) = CheckBox3.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(0) = CheckBox4.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(1) = CheckBox5.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(10) = CheckBox6.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(11) = CheckBox7.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(12) = CheckBox8.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(6) = CheckBox9.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(4) = CheckBox10.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(8) = CheckBox11.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(2) = CheckBox12.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(9) = CheckBox13.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(13) = CheckBox14.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(14) = CheckBox15.Checked
            AS_FunktionsManger.LayerProperties.IsVisible(15) = CheckBox16.Checked
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all sixteen boxes. It ignores the sender and rewrites all sixteen
    ''' visibility flags before the redraw. While _ControlsEnabled is False, as in the bulk buttons
    ''' or before construction finishes, it returns without writing anything.
    ''' </summary>
    Private Sub CheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged, CheckBox9.CheckedChanged, CheckBox8.CheckedChanged, CheckBox7.CheckedChanged, CheckBox6.CheckedChanged, CheckBox5.CheckedChanged, CheckBox4.CheckedChanged, CheckBox3.CheckedChanged, CheckBox2.CheckedChanged, CheckBox16.CheckedChanged, CheckBox15.CheckedChanged, CheckBox14.CheckedChanged, CheckBox13.CheckedChanged, CheckBox12.CheckedChanged, CheckBox11.CheckedChanged, CheckBox10.CheckedChanged
        If Not _ControlsEnabled Then
            Exit Sub
        Else
            FunktionsmanagerUpdate()
            SetLayers()
        End If
    End Sub
End Class
