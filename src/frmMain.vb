''' <summary>
''' Main window that builds the drawing area and its tool panel, links both to one shared
''' AS_DrawInterface and AS_Panel, and then sends menu, toolbar, mouse-wheel and keyboard input to
''' them. Tool and menu handlers first choose the active function in the static AS_FunktionsManger
''' and then call BeginFunktion to start it. Key presses go through F_KeyPressed, which maps them to
''' SetStatus calls or control-designer events. File handlers choose a file name with the open or
''' save dialog, pass the actual reading or writing to the draw interface, and update the window
''' title. Every handler uses _DrawInterface, so OnLoad must have finished its wiring before any of
''' them runs.
''' </summary>
Public Class frmMain
    ''' <summary>
    ''' Created when the form is constructed, so its DrawEngine already exists when OnLoad passes it
    ''' to the new AS_DrawInterface.
    ''' </summary>
    Private _Panel As New AS_Panel
    Private _DrawInterface As AS_DrawInterface
    Private _uscDrawing As uscDrawing
    Private _uscDrawTools As uscDrawTools
    ''' <summary>
    ''' Win32 SetParent moves a window, given by handle, under a new parent window and returns the
    ''' previous parent's handle, which is declared here as Integer.
    ''' </summary>
    Friend Declare Function SetParent Lib "user32" (ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As Integer

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' The language is set before SetMultiling runs, so every AS_MultiLing.Text lookup below
        ' resolves to German.
        AS_MultiLing.SetLanguage(AS_MultiLing.AS_LanguageType.German)
        SetMultiling()
        ' The drawing control is placed in splMain.Panel2 and fills it. The splitter Enter
        ' handlers at the end of the class send focus back to this panel.
        _uscDrawing = New uscDrawing(Me)
        _uscDrawing.Parent = Me.splMain.Panel2
        _uscDrawing.Dock = DockStyle.Fill
        _uscDrawing.Show()

        _uscDrawTools = New uscDrawTools
        ' When input is drawn on screen, the tools panel floats over the drawing control at
        ' (10,10). Otherwise it docks and fills splZeichnen.Panel1, and docking then overrides the
        ' Location set below.
        If AS_Static.DrawInputOnScreen Then
            _uscDrawTools.Parent = _uscDrawing
        Else
            _uscDrawTools.Dock = DockStyle.Fill
            _uscDrawTools.Parent = Me.splZeichnen.Panel1
        End If
        _uscDrawTools.Location = New Point(10, 10)
        _uscDrawTools.BringToFront()
        _uscDrawTools.Show()
        ' The panel is created and shown, then hidden straight away, so it starts out invisible.
        _uscDrawTools.Visible = False


        ' The interface is given the engine and both controls. Both controls then get the
        ' interface and the panel back, and only after that are OpenGL and the interface
        ' initialised, so those calls find all links already set.
        _DrawInterface = New AS_DrawInterface(Me._Panel.DrawEngine, _uscDrawing, _uscDrawTools, Me)
        _uscDrawing.DrawInterface = _DrawInterface
        _uscDrawing.Panel = _Panel
        _uscDrawTools.DrawInterface = _DrawInterface
        _uscDrawTools.Panel = _Panel
        _uscDrawing.InitializeOpengl()
        _DrawInterface.Initialise()

        ' A splitter distance of 0 collapses the first panel of splMenue.
        Me.splMenue.SplitterDistance = 0
        ofdOpen.FileName = ""

    End Sub
    Private Sub SetMultiling()
        'Language
        AS_MultiLing.ControlsCheckStart()
        Me.mnuOeffnen.Text = AS_MultiLing.Text("frmMain", 1, "Öffnen", "", "mnuOeffnen")
        Me.ToolStripLabel1.Text = AS_MultiLing.Text("frmMain", 2, "Hilfe", "", "ToolStripLabel1")
        Me.toolMessen.Text = AS_MultiLing.Text("frmMain", 3, "Messen", "", "toolMessen")
        Me.toolLayer.Text = AS_MultiLing.Text("frmMain", 12, "Sichtbar", "", "toolLayer")
        Me.DateiToolStripMenuItem.Text = AS_MultiLing.Text("frmMain", 13, "Datei", "", "DateiToolStripMenuItem")
        Me.HilfeToolStripMenuItem.Text = AS_MultiLing.Text("frmMain", 26, "Hilfe", "", "HilfeToolStripMenuItem")
        Me.Text = AS_MultiLing.Text("frmMain", 27, "AlphaViewer", "", "frmMain")
        Me.SchließenToolStripMenuItem.Text = AS_MultiLing.Text("frmMain", 32, "Schließen", "", "SchließenToolStripMenuItem")
    End Sub
    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' One notch of a standard wheel reports a Delta of 120, so this passes whole notches. For
        ' example, -240 becomes -2. CInt rounds halves to even, so 60 gives 0.5, which becomes 0,
        ' and 180 gives 1.5, which becomes 2.
        _DrawInterface.MouseWheel(CInt(e.Delta / 120))
    End Sub
    Public Sub New()
        InitializeComponent()
        ' The renderer can only be set after InitializeComponent has created ToolStrip1.
        Me.ToolStrip1.Renderer = New MyRenderer
    End Sub
    ''' <summary>
    ''' Draws checked toolbar buttons with a light blue fill and a blue border, and leaves every
    ''' other item to the standard professional look.
    ''' </summary>
    Private Class MyRenderer
        Inherits ToolStripProfessionalRenderer

        Protected Overrides Sub OnRenderButtonBackground(ByVal e As ToolStripItemRenderEventArgs)
            Dim tb As ToolStripButton = TryCast(e.Item, ToolStripButton)

            If tb IsNot Nothing AndAlso tb.Checked Then
                ' The size is reduced by one pixel because DrawRectangle draws one pixel wider and
                ' taller than the rectangle. A 24x24 button gives a 23x23 rectangle, whose outline
                ' covers pixels 0 to 23 and so stays inside the item.
                Dim bounds__1 As New Rectangle(Point.Empty, e.Item.Size - New Size(1, 1))
                Using br As New SolidBrush(Color.FromArgb(255, 194, 224, 255)), pn As New Pen(Color.FromArgb(255, 51, 153, 255))
                    e.Graphics.FillRectangle(br, bounds__1)
                    e.Graphics.DrawRectangle(pn, bounds__1)
                End Using
            Else
                MyBase.OnRenderButtonBackground(e)
            End If
        End Sub
    End Class

    Private Sub toolStab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


    End Sub

    Private Sub toolRechteck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub toolLinienzug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub toolPlatte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub toolPlattenbearbeitung_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

    End Sub
    Private Sub frmMain_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyAction As AS_FunktionsManger.AS_KeyAction
        Dim Funktion As AS_FunktionsManger.AS_Funktion

        ' Keys outside the listed ranges, such as digits, fall through and do nothing here.
        Select Case e.KeyValue
            ' Return leaves before any mapping, so it never reaches F_KeyPressed.
            Case Keys.Return
                Exit Sub
            ' This range covers the four arrow keys, Left, Up, Right and Down. The key code itself
            ' is passed on in the fifth value/flag pair of SetStatus.
            Case Keys.Left To Keys.Down
                If AS_FunktionsManger.F_KeyPressed(e.KeyValue, KeyAction, Funktion) Then
                    Select Case KeyAction
                        Case AS_FunktionsManger.AS_KeyAction.Arrows
                            ' SetStatus arguments alternate between a value and a Boolean. In each
                            ' call in this handler, only the pair whose Boolean is True carries a
                            ' non-zero value, and -1 with False fills the first pair when it is
                            ' not used.
                            _DrawInterface.SetStatus(-1, False, 0, False, 0, False, 0, False, e.KeyValue, True, 0, False)

                    End Select
                End If
            Case Keys.Delete
                ' Delete only acts while the Element function is active in Markieren mode. It
                ' deletes the selected entity if there is one, and otherwise the layer.
                If AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Element AndAlso AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Markieren Then
                    If AS_FunktionsManger.F_KeyPressed(e.KeyValue, KeyAction, Funktion) Then
                        Select Case KeyAction
                            Case AS_FunktionsManger.AS_KeyAction.Delete
                                ' The key press is suppressed so the Delete key does not also
                                ' reach the focused control.
                                e.SuppressKeyPress = True
                                If AS_FunktionsManger.ElementProperties.EntityIsSelected Then
                                    _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.ButtonClicked, 29, 7) 'Delete Entity
                                Else
                                    _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.RadioFlatChanged, 13, 7) 'Delete Layer
                                End If

                        End Select
                    End If
                End If
            Case Keys.A To Keys.Z
                ' TastaturTextSperre blocks all letter handling, for example while text is being
                ' typed elsewhere.
                If Not AS_FunktionsManger.TastaturTextSperre Then
                    ' In Element/Markieren mode, letters choose one of seven colour actions. With
                    ' an entity selected, a ButtonClicked event is sent with 7 as its third
                    ' argument. Without one, a RadioFlatChanged event goes to the layer, with ids
                    ' 7 to 12 or 14 and second numbers 1 to 6 or 8.
                    If AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Element AndAlso AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Markieren Then
                        If AS_FunktionsManger.F_KeyPressed(e.KeyValue, KeyAction, Funktion) Then
                            Select Case KeyAction
                                Case AS_FunktionsManger.AS_KeyAction.Kreis
                                    e.SuppressKeyPress = True
                                    If AS_FunktionsManger.ElementProperties.EntityIsSelected Then
                                        _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.ButtonClicked, 23, 7) 'Color Button1
                                    Else
                                        _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.RadioFlatChanged, 7, 1) 'Color1 Layer
                                    End If
                                Case AS_FunktionsManger.AS_KeyAction.Kreis2
                                    e.SuppressKeyPress = True
                                    If AS_FunktionsManger.ElementProperties.EntityIsSelected Then
                                        _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.ButtonClicked, 24, 7) 'Color Button2
                                    Else
                                        _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.RadioFlatChanged, 8, 2) 'Color2 Layer
                                    End If
                                Case AS_FunktionsManger.AS_KeyAction.Kreis3
                                    e.SuppressKeyPress = True
                                    If AS_FunktionsManger.ElementProperties.EntityIsSelected Then
                                        _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.ButtonClicked, 25, 7) 'Color Button3
                                    Else
                                        _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.RadioFlatChanged, 9, 3) 'Color3 Layer
                                    End If
                                Case AS_FunktionsManger.AS_KeyAction.Aktuelle
                                    e.SuppressKeyPress = True
                                    If AS_FunktionsManger.ElementProperties.EntityIsSelected Then
                                        _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.ButtonClicked, 26, 7) 'Color Button4
                                    Else
                                        _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.RadioFlatChanged, 10, 4) 'Color4 Layer
                                    End If
                                Case AS_FunktionsManger.AS_KeyAction.NachFarbe
                                    e.SuppressKeyPress = True
                                    If AS_FunktionsManger.ElementProperties.EntityIsSelected Then
                                        _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.ButtonClicked, 27, 7) 'Color Button5
                                    Else
                                        _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.RadioFlatChanged, 11, 5) 'Color5 Layer
                                    End If
                                Case AS_FunktionsManger.AS_KeyAction.NachLayer
                                    e.SuppressKeyPress = True
                                    If AS_FunktionsManger.ElementProperties.EntityIsSelected Then
                                        _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.ButtonClicked, 28, 7) 'Color Button6
                                    Else
                                        _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.RadioFlatChanged, 12, 6) 'Color6 Layer
                                    End If
                                Case AS_FunktionsManger.AS_KeyAction.Original
                                    e.SuppressKeyPress = True
                                    If AS_FunktionsManger.ElementProperties.EntityIsSelected Then
                                        _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.ButtonClicked, 30, 7) 'Color Button8/"Original"
                                    Else
                                        _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.RadioFlatChanged, 14, 8) 'Color8/"Original" Layer
                                    End If
                            End Select
                        End If
                    Else
                        ' In every other mode, letters act as Escape or as the Nc navigation keys.
                        ' The navigation actions do nothing until GraficDisplayHasStarted is set.
                        If AS_FunktionsManger.F_KeyPressed(e.KeyValue, KeyAction, Funktion) Then
                            Select Case KeyAction
                                Case AS_FunktionsManger.AS_KeyAction.Escape
                                    e.SuppressKeyPress = True
                                    ' Escape restarts the current function through
                                    ' BeginFunktion(False). It does not choose a new function.
                                    _DrawInterface.BeginFunktion(False)
                                Case AS_FunktionsManger.AS_KeyAction.NcArrowLeft
                                    e.SuppressKeyPress = True
                                    If AS_FunktionsManger.GraficDisplayHasStarted Then
                                        ' Left places 10 in the second value/flag pair, and Right
                                        ' below places 10 in the third pair.
                                        _DrawInterface.SetStatus(-1, False, 10, True, 0, False, 0, False, 0, False, 0, False)
                                    End If

                                Case AS_FunktionsManger.AS_KeyAction.NcArrowRight
                                    e.SuppressKeyPress = True
                                    If AS_FunktionsManger.GraficDisplayHasStarted Then
                                        _DrawInterface.SetStatus(-1, False, 0, False, 10, True, 0, False, 0, False, 0, False)
                                    End If
                                Case AS_FunktionsManger.AS_KeyAction.NcSearchNext
                                    e.SuppressKeyPress = True
                                    If AS_FunktionsManger.GraficDisplayHasStarted Then
                                        _DrawInterface.SetStatus(2, True, 0, False, 0, False, 0, False, 0, False, 0, False) 'SearchNext
                                    End If
                            End Select
                        End If
                    End If

                End If
            ' Function keys repeat the Escape and Nc actions from the letter branch and add
            ' NcSetup. Unlike letters, they are not gated by TastaturTextSperre or by the active
            ' mode.
            Case Keys.F1 To Keys.F12
                If AS_FunktionsManger.F_KeyPressed(e.KeyValue, KeyAction, Funktion) Then
                    Select Case KeyAction
                        Case AS_FunktionsManger.AS_KeyAction.Escape
                            _DrawInterface.BeginFunktion(False)
                        Case AS_FunktionsManger.AS_KeyAction.NcSetup
                            e.SuppressKeyPress = True
                            ' NcSetup sends status 5 normally and status 6 when the Axis function
                            ' type is active.
                            If AS_FunktionsManger.FunktionType <> AS_FunktionsManger.AS_FunktionType.Axis Then
                                _DrawInterface.SetStatus(5, True, 0, False, 0, False, 0, False, 0, False, 0, False)
                            Else
                                _DrawInterface.SetStatus(6, True, 0, False, 0, False, 0, False, 0, False, 0, False)
                            End If
                        Case AS_FunktionsManger.AS_KeyAction.NcArrowLeft
                            e.SuppressKeyPress = True
                            If AS_FunktionsManger.GraficDisplayHasStarted Then
                                _DrawInterface.SetStatus(-1, False, 10, True, 0, False, 0, False, 0, False, 0, False)
                            End If

                        Case AS_FunktionsManger.AS_KeyAction.NcArrowRight
                            e.SuppressKeyPress = True
                            If AS_FunktionsManger.GraficDisplayHasStarted Then
                                _DrawInterface.SetStatus(-1, False, 0, False, 10, True, 0, False, 0, False, 0, False)
                            End If
                        Case AS_FunktionsManger.AS_KeyAction.NcSearchNext
                            e.SuppressKeyPress = True
                            If AS_FunktionsManger.GraficDisplayHasStarted Then
                                _DrawInterface.SetStatus(2, True, 0, False, 0, False, 0, False, 0, False, 0, False) 'SearchNext
                            End If
                    End Select

                End If
                ' Every F1 to F12 press is suppressed, whether or not F_KeyPressed mapped it to an
                ' action.
                e.SuppressKeyPress = True

        End Select
    End Sub

    Private Sub toolLinie_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The function is set in the static manager first, and BeginFunktion then starts it. The
        ' tool and menu handlers below all follow the same order.
        AS_FunktionsManger.SetFunktion(AS_FunktionsManger.AS_Funktion.Linie)
        _DrawInterface.BeginFunktion(False)

    End Sub
    Private Sub frmMain_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim c As Char

        c = e.KeyChar
        Select Case c


            Case Else
                c = c
        End Select


    End Sub


    Private Sub toolStab_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AS_FunktionsManger.SetFunktion(AS_FunktionsManger.AS_Funktion.Stab)
        _DrawInterface.BeginFunktion(False)
    End Sub

    Private Sub toolRechteck_Click_1(ByVal sender As Object, ByVal e As System.EventArgs)
        AS_FunktionsManger.SetFunktion(AS_FunktionsManger.AS_Funktion.Rechteck)
        _DrawInterface.BeginFunktion(False)
    End Sub

    Private Sub toolLinienzug_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AS_FunktionsManger.SetFunktion(AS_FunktionsManger.AS_Funktion.Linienzug)
        _DrawInterface.BeginFunktion(False)
    End Sub

    Private Sub toolKreis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AS_FunktionsManger.SetFunktion(AS_FunktionsManger.AS_Funktion.Kreis)
        _DrawInterface.BeginFunktion(False)
    End Sub

    Private Sub toolRaumgitter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AS_FunktionsManger.SetFunktion(AS_FunktionsManger.AS_Funktion.Raumgitter)
        _DrawInterface.BeginFunktion(False)
    End Sub

    Private Sub toolPlatte_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AS_FunktionsManger.SetFunktion(AS_FunktionsManger.AS_Funktion.Platte)
        _DrawInterface.BeginFunktion(False)
    End Sub

    Private Sub toolPlattenbearbeitung_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AS_FunktionsManger.SetFunktion(AS_FunktionsManger.AS_Funktion.PlattenBearbeitung)
        _DrawInterface.BeginFunktion(False)
    End Sub
    Private Sub toolMessen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolMessen.Click
        ' Selecting the toolbar item first highlights it as the active tool.
        toolMessen.Select()
        AS_FunktionsManger.SetFunktion(AS_FunktionsManger.AS_Funktion.Messen)
        _DrawInterface.BeginFunktion(False)
    End Sub
    Private Sub mnuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim result As DialogResult
        Dim SaveName As String
        ' The user is only asked about saving when the draw interface reports unsaved changes.
        ' Answering No drops those changes and goes straight on to the new project.
        If _DrawInterface.FileSaveIsDirty Then
            result = MessageBox.Show(AS_MultiLing.Text("frmMain", 28, "Wollen sie das offene Projekt speichern?", "", ""), _
                                     AS_MultiLing.Text("frmMain", 29, "Neu", "", ""), _
                                     MessageBoxButtons.YesNo)
            Select Case result
                Case Windows.Forms.DialogResult.No

                Case Windows.Forms.DialogResult.Yes
                    SaveName = ""
                    ' The current name is reused only if that file still exists. Otherwise the
                    ' save dialog asks for one, and cancelling it leaves SaveName empty.
                    If System.IO.File.Exists(_DrawInterface.FileSaveName) Then
                        SaveName = _DrawInterface.FileSaveName
                    Else
                        dlgSave.Filter = AS_MultiLing.Text("frmMain", 30, "Projekt (*.pnl)|*.pnl", "", "")
                        If dlgSave.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            SaveName = dlgSave.FileName
                        End If
                    End If

                    If SaveName.Length > 0 Then
                        _DrawInterface.FileSave(SaveName)
                    Else
                        MsgBox(AS_MultiLing.Text("frmMain", 31, "Kein gültiger Dateiname!", "", ""), MsgBoxStyle.Critical, _
                               AS_MultiLing.Text("frmMain", 32, "Speichern", "", ""))
                        ' If no valid name is found, the new project is not created, so the
                        ' unsaved work stays open.
                        Exit Sub
                    End If
            End Select
        End If
        _DrawInterface.FileNew()
        ' A new project has no file name, so the title shows only the application name.
        Me.Text = AS_Static.ApplicationName
    End Sub

    ''' <summary>
    ''' Saves to the current file without asking if it still exists. Otherwise it asks for a name,
    ''' and any path that ends without one shows an error. The window title is not changed here.
    ''' </summary>
    Private Sub mnuSpeichern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim result As DialogResult
        Dim SaveName As String
        SaveName = ""
        ' An empty FileSaveName means the project was never saved, so the save dialog opens with a
        ' blank name.
        If _DrawInterface.FileSaveName.Length > 0 Then
            If System.IO.File.Exists(_DrawInterface.FileSaveName) Then
                SaveName = _DrawInterface.FileSaveName
            Else
                result = MessageBox.Show(AS_MultiLing.Text("frmMain", 33, "Die Datei kann nicht mehr gefunden werden. Unter neuem Namen speichern?", "", ""), _
                                         AS_MultiLing.Text("frmMain", 32, "Speichern", "", ""), _
                                         MessageBoxButtons.YesNo)
                Select Case result
                    Case Windows.Forms.DialogResult.No
                        ' Declining to save under a new name leaves without showing the
                        ' invalid-name message.
                        Exit Sub
                    Case Windows.Forms.DialogResult.Yes
                        dlgSave.Filter = AS_MultiLing.Text("frmMain", 30, "Projekt (*.pnl)|*.pnl", "", "")
                        dlgSave.FileName = ""
                        If dlgSave.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            SaveName = dlgSave.FileName
                        End If
                End Select
            End If
        Else
            dlgSave.Filter = AS_MultiLing.Text("frmMain", 30, "Projekt (*.pnl)|*.pnl", "", "")
            dlgSave.FileName = ""
            If dlgSave.ShowDialog() = Windows.Forms.DialogResult.OK Then
                SaveName = dlgSave.FileName
            End If
        End If
        If SaveName.Length > 0 Then
            _DrawInterface.FileSave(SaveName)
        Else
            MsgBox(AS_MultiLing.Text("frmMain", 31, "Kein gültiger Dateiname!", "", ""), MsgBoxStyle.Critical, _
                   AS_MultiLing.Text("frmMain", 32, "Speichern", "", ""))
        End If
    End Sub

    Private Sub mnuOeffnen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOeffnen.Click
        Dim SaveName As String = ""
        ' Only .a3d files are offered. A cancelled dialog changes nothing.
        ofdOpen.Filter = AS_MultiLing.Text("frmMain", 30, "3D Viewer (*.a3d)|*.a3d", "", "")
        If ofdOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then

            SaveName = ofdOpen.FileName
            _DrawInterface.FileOpen(SaveName)
            ' The title shows the application name followed by " -" and the bare file name. For
            ' example, D:\data\part.a3d gives "<application name> -part.a3d".
            Me.Text = AS_Static.ApplicationName & " -" & System.IO.Path.GetFileName(SaveName)
        End If
    End Sub

    Private Sub mnuSpeichernUnter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim SaveName As String
        SaveName = ""
        dlgSave.Filter = AS_MultiLing.Text("frmMain", 30, "Projekt (*.pnl)|*.pnl", "", "")
        ' The dialog is pre-filled with the current project name when there is one, so confirming
        ' it overwrites that file.
        If _DrawInterface.FileSaveName.Length > 0 Then
            dlgSave.FileName = _DrawInterface.FileSaveName
        Else
            dlgSave.FileName = ""
        End If
        If dlgSave.ShowDialog() = Windows.Forms.DialogResult.OK Then
            SaveName = dlgSave.FileName
        End If
        If SaveName.Length > 0 Then
            _DrawInterface.FileSave(SaveName)
            ' The title changes only after a name has been chosen and FileSave has been called.
            Me.Text = AS_Static.ApplicationName & " -" & System.IO.Path.GetFileName(SaveName)
        Else
            MsgBox(AS_MultiLing.Text("frmMain", 31, "Kein gültiger Dateiname!", "", ""), MsgBoxStyle.Critical, _
                   AS_MultiLing.Text("frmMain", 32, "Speichern", "", ""))
        End If
    End Sub

    Private Sub mnuZimOeffnen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim SaveName As String = ""
        ofdOpen.Filter = AS_MultiLing.Text("frmMain", 35, "Projekt (*.zim)|*.zim", "", "")
        dlgSave.FileName = ""
        If ofdOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            SaveName = ofdOpen.FileName
            ' Opening a .zim file leaves the window title unchanged.
            _DrawInterface.FileOpenZim(SaveName)
        End If
    End Sub

    Private Sub mnuZimSpeichern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim SaveName As String
        SaveName = ""
        dlgSave.Filter = AS_MultiLing.Text("frmMain", 35, "Projekt (*.zim)|*.zim", "", "")
        dlgSave.FileName = ""
        If dlgSave.ShowDialog() = Windows.Forms.DialogResult.OK Then
            SaveName = dlgSave.FileName
        End If
        If SaveName.Length > 0 Then
            _DrawInterface.FileSaveZim(SaveName)
        Else
            MsgBox(AS_MultiLing.Text("frmMain", 31, "Kein gültiger Dateiname!", "", ""), MsgBoxStyle.Critical, _
                   AS_MultiLing.Text("frmMain", 36, ".zim Datei speichern", "", ""))
        End If
    End Sub

    Private Sub mnuDxfOeffnen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim SaveName As String = ""
        ofdOpen.Filter = AS_MultiLing.Text("frmMain", 37, "Projekt (*.dxf)|*.dxf", "", "")
        dlgSave.FileName = ""
        If ofdOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            SaveName = ofdOpen.FileName
            ' Besides the name, fixed extra arguments are passed: True, 1 and a point at 0,0,0.
            _DrawInterface.FileOpenDxf(SaveName, True, 1, New AS_Point3d(0, 0, 0))
        End If
    End Sub

    Private Sub mnuDxfSpeichern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim SaveName As String
        SaveName = ""
        dlgSave.Filter = AS_MultiLing.Text("frmMain", 37, "Projekt (*.dxf)|*.dxf", "", "")
        dlgSave.FileName = ""
        If dlgSave.ShowDialog() = Windows.Forms.DialogResult.OK Then
            SaveName = dlgSave.FileName
        End If
        ' An empty name, for example from a cancelled dialog, shows the error instead of saving.
        If SaveName.Length > 0 Then
            _DrawInterface.FileSaveZim(SaveName)
        Else
            MsgBox("Kein gültiger Dateiname!", MsgBoxStyle.Critical, AS_MultiLing.Text("frmMain", 38, ".dxf Datei speichern", "", ""))
        End If
    End Sub


    Private Sub toolLayer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolLayer.Click
        toolLayer.Select()
        ' If Layer is already the active function, the click is ignored, so the layer function is
        ' not restarted.
        If AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Layer Then
            Exit Sub
        Else
            AS_FunktionsManger.SetFunktion(AS_FunktionsManger.AS_Funktion.Layer)
            _DrawInterface.BeginFunktion(False)
        End If
    End Sub

    Private Sub mnuElement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AS_FunktionsManger.SetFunktion(AS_FunktionsManger.AS_Funktion.Element)
        _DrawInterface.BeginFunktion(False)
    End Sub

    Private Sub mnuText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AS_FunktionsManger.SetFunktion(AS_FunktionsManger.AS_Funktion.Text)
        _DrawInterface.BeginFunktion(False)
    End Sub

    Private Sub tooltext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AS_FunktionsManger.SetFunktion(AS_FunktionsManger.AS_Funktion.Text)
        _DrawInterface.BeginFunktion(False)
    End Sub

    Private Sub toolElement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AS_FunktionsManger.SetFunktion(AS_FunktionsManger.AS_Funktion.Element)
        _DrawInterface.BeginFunktion(False)
    End Sub

    ''' <summary>
    ''' End stops the application abruptly without raising the form's closing events. No
    ''' unsaved-changes check is made here.
    ''' </summary>
    Private Sub SchließenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SchließenToolStripMenuItem.Click
        End
    End Sub

    ''' <summary>
    ''' Toolbar version of mnuOeffnen_Click. It uses the same filter, the same open call and the
    ''' same title update.
    ''' </summary>
    Private Sub toolOeffnen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolOeffnen.Click
        Dim SaveName As String = ""
        ofdOpen.Filter = AS_MultiLing.Text("frmMain", 30, "3D Viewer (*.a3d)|*.a3d", "", "")
        If ofdOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then

            SaveName = ofdOpen.FileName
            _DrawInterface.FileOpen(SaveName)
            Me.Text = AS_Static.ApplicationName & " -" & System.IO.Path.GetFileName(SaveName)
        End If
    End Sub

    ''' <summary>
    ''' Whenever a splitter gets focus, focus is moved to splMain.Panel2, which holds the drawing
    ''' control. The three handlers below do the same for the other splitters.
    ''' </summary>
    Private Sub splMenue_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles splMenue.Enter
        splMain.Panel2.Focus()
    End Sub

    Private Sub splFunction_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles splFunction.Enter
        splMain.Panel2.Focus()
    End Sub

    Private Sub splFunction2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles splFunction2.Enter
        splMain.Panel2.Focus()
    End Sub

    Private Sub splMain_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles splMain.Enter
        splMain.Panel2.Focus()
    End Sub

End Class
