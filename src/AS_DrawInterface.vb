' Connects the WinForms main window and its side panels to an AS_DrawEngine: mouse, wheel, timer,
' key and designer-control events are handed to the engine, and the flags it returns through ByRef
' arguments decide which parts of the UI are refreshed. Update is the central refresh step: it can
' rebuild the side panels (SetFunctionForms), refresh them (UpdateFunctionForm), recompute and lay
' out the drawing input tools (FunctionDraw, UpdateDrawForms, UpdateDrawIcons2) and repaint the 3D
' view. Much of the state is shared through the static AS_FunktionsManger, whose FunktionType,
' Funktion, DrawStatus and GraficDisplayHasStarted are read by many of the methods, so they must
' be set before the refresh calls that follow. The drawing tools appear either as a small floating
' control beside the cursor cross or docked in a splitter, depending on
' AS_Static.DrawInputOnScreen. File commands load or save through the engine and then restart the
' current function.
Imports System.Math
Imports System.Runtime.InteropServices
 
Public Class AS_DrawInterface
    ''' <summary>
    ''' The first four fields are supplied by the constructor; the panel fields below stay Nothing
    ''' until SetFunctionForms or UpdateFunctionForm creates them. Several panels are disposed
    ''' without the field being reset, which is why UpdateFunctionForm checks _uscMessen for both
    ''' Nothing and IsDisposed.
    ''' </summary>
    Private _DrawEngine As AS_DrawEngine
    Private _uscDrawing As uscDrawing
    Private _uscDrawTools As uscDrawTools
    Private _frmMain As frmMain
    Private _uscDrawGraphic As uscDrawGraphic
    Private _uscAchse As uscAchse
    Private _uscLayer As uscLayer
    Private _uscElement As uscElement
    Private _uscMessen As uscMessen
    Private _uscProjekt As uscProjekt
    ''' <summary>
    ''' DXF import dialog, created anew by FileOpenDxf when the form is requested and closed again
    ''' by BeginFunktion and by the next FileOpenDxf that shows a form.
    ''' </summary>
    Private _frmDXF As frmDXF
    ''' <summary>
    ''' Path of the last successful FileOpen or FileSave; FileNew resets it to an empty string,
    ''' while FileOpenZim and FileSaveZim leave it unchanged.
    ''' </summary>
    Private _FileSaveName As String = ""

    ''' <summary>
    ''' Win32 SetParent import from user32, which attaches a window handle to a new parent window;
    ''' the Integer return carries the previous parent handle, or zero on failure.
    ''' </summary>
    <DllImport("user32", EntryPoint:="SetParent", ExactSpelling:=True, SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Friend Shared Function SetParent(ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As Integer
    End Function

    Public Property FileSaveName() As String
        Get
            Return _FileSaveName
        End Get
        Set(ByVal value As String)
            _FileSaveName = value
        End Set
    End Property

    ''' <summary>
    ''' Read from the engine on every access; the property is typed String, so the engine's value is
    ''' converted to text on the way out.
    ''' </summary>
    Public ReadOnly Property FileSaveIsDirty() As String
        Get
            Return _DrawEngine.FileSaveIsDirty
        End Get
    End Property

    Public ReadOnly Property FormMain() As frmMain
        Get
            Return _frmMain
        End Get
    End Property

    Public ReadOnly Property DrawEngine() As AS_DrawEngine
        Get
            Return _DrawEngine
        End Get
    End Property

    ''' <summary>
    ''' Stores the engine and the three controls that are always present; nothing is initialised or
    ''' drawn yet, that is left to Initialise. The engine is passed ByRef but only read here.
    ''' </summary>
    Public Sub New(ByRef pDrawEngine As AS_DrawEngine, ByVal pUscDrawing As uscDrawing, ByVal pUscDrawTools As uscDrawTools, ByVal pFrmMain As frmMain)
        _DrawEngine = pDrawEngine
        _uscDrawing = pUscDrawing
        _uscDrawTools = pUscDrawTools
        _frmMain = pFrmMain
    End Sub

    ''' <summary>
    ''' Initialises the engine, paints the first frame and puts the UI into NonGraphic mode.
    ''' FunktionType is set before UpdateDrawIcons2 because that method chooses the visible toolbar
    ''' buttons from it; in NonGraphic mode the angle, move, connect and free buttons end up hidden
    ''' in both toolbars.
    ''' </summary>
    Public Sub Initialise()
        _DrawEngine.Initialise()

        _uscDrawing.Display()
        AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.NonGraphic

        UpdateDrawIcons2()
    End Sub

    ''' <summary>
    ''' Starts or resumes the current function. The Messen and Layer toolbar buttons are checked
    ''' only when FunktionType matches, and an open DXF dialog is closed. The four locals are passed
    ''' by position to Update, so they arrive as pSetFunctionForm=True, pUpdateFunctionForm=False,
    ''' pUpdateZeichnen=True and pUpdateDisplay=True: the side panels are rebuilt, the drawing
    ''' inputs are recomputed and the view is repainted.
    ''' </summary>
    Public Sub BeginFunktion(ByVal pResume As Boolean)
        _frmMain.toolMessen.Checked = AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Messen

        _frmMain.toolLayer.Checked = AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Layer

        If _frmDXF IsNot Nothing AndAlso _frmDXF.Visible Then
            _frmDXF.Close()
        End If

        ' Begin runs after the dialog is closed and before Update, so the panels and tools that
        ' Update builds follow the engine's restart.
        _DrawEngine.Begin(pResume)

        Dim pUpdateView As Boolean = True
        Dim pSetFunctionForm As Boolean = False
        Dim pUpdateFunctionForm As Boolean = True
        Dim pUpdateZeichnen As Boolean = True

        Update(pUpdateView, pSetFunctionForm, pUpdateFunctionForm, pUpdateZeichnen)
    End Sub

    ''' <summary>
    ''' Called on each timer tick. The engine reports whether the zoom view was refreshed; only then
    ''' are the floating tools moved to follow the cursor cross and the view repainted.
    ''' </summary>
    Public Sub TimerTick()
        Dim pZoomRefreshed As Boolean = _DrawEngine.TimerTick()

        If pZoomRefreshed Then
            SetFrmToolPosition()
            ' Once the zoom is no longer busy, the engine gets a Mouse_Click_or_Move call with the
            ' first argument True and coordinates 0, 0. Every output flag it returns is discarded
            ' here, and the Display below paints the result.
            If Not _DrawEngine.ZoomIsBusy Then
                Dim pDimensionChanged As Boolean = False
                Dim pModelNeedsUpdate As Boolean = False
                Dim pDrawIsNeeded As Boolean = False
                Dim tmpX As Double = 0
                Dim tmpY As Double = 0
                Dim pValue1 As Boolean = False
                Dim pValue2 As Boolean = False

                _DrawEngine.Mouse_Click_or_Move(True, tmpX, tmpY, pDimensionChanged, pModelNeedsUpdate, pDrawIsNeeded, pValue1, pValue2)
            End If

            _uscDrawing.Display()

        End If
    End Sub

    ''' <summary>
    ''' Hands the press to the engine, which returns pResult as a code. With 1 the function restarts
    ''' without resume, GraficDisplayHasStarted is set, and Update rebuilds the panels, redraws and
    ''' repaints. With 2 BeginFunktion(True) resumes the function, then Update(True, False, False,
    ''' True) rebuilds the side panels once more and repaints without recomputing the drawing
    ''' inputs. Any other value, including 0, refreshes only as far as the engine's flags ask.
    ''' </summary>
    Public Sub MouseDown(ByVal Button As Integer, ByVal shift As Integer, ByVal X As Double, ByVal Y As Double)
        Dim pModelNeedsUpdate As Boolean = False
        Dim pDrawIsNeeded As Boolean = False
        Dim pResult As Byte = 0

        _DrawEngine.MouseDown(Button, shift, X, Y, pModelNeedsUpdate, pDrawIsNeeded, pResult)

        If pResult = 1 Then
            _DrawEngine.Begin(False)
            AS_FunktionsManger.GraficDisplayHasStarted = True
            Update(True, False, True, True)

        ElseIf pResult = 2 Then

            BeginFunktion(True)
            Update(True, False, False, True)

        Else
            ' Here pDrawIsNeeded lands on Update's pUpdateZeichnen and pModelNeedsUpdate on
            ' pUpdateDisplay, so a press that only needs new tool inputs does not repaint the 3D
            ' view.
            Update(False, False, pDrawIsNeeded, pModelNeedsUpdate)
        End If
    End Sub

    ''' <summary>
    ''' Mouse moves never rebuild or refresh the side panels; they reach Update only when the engine
    ''' asks for a tool redraw or a repaint.
    ''' </summary>
    Public Sub MouseMove(ByVal Button As Integer, ByVal shift As Integer, ByVal pX As Double, ByVal pY As Double)
        Dim pModelNeedsUpdate As Boolean = False
        Dim pDrawIsNeeded As Boolean = False
        Dim pDimensionChanged As Boolean = False

        _DrawEngine.MouseMove(Button, shift, pX, pY, pModelNeedsUpdate, pDrawIsNeeded, pDimensionChanged)

        If pModelNeedsUpdate OrElse pDrawIsNeeded Then
            Dim pSetFunctionForm As Boolean = False
            Dim pUpdateFunctionForm As Boolean = False
            ' The two False locals fill Update's two form flags by position; pDrawIsNeeded then
            ' drives FunctionDraw and the tool layout, and pModelNeedsUpdate drives the repaint.
            Update(pSetFunctionForm, pUpdateFunctionForm, pDrawIsNeeded, pModelNeedsUpdate)
        End If
    End Sub

    ''' <summary>
    ''' Applies the engine's release flags in a fixed order. The function is restarted first, so the
    ''' side panel refresh and the tool layout that follow read the new function state. Then the
    ''' tool form and icons are rebuilt, the floating tools are moved to the cross, and the view is
    ''' repainted last. When both pUpdateKreuzKoord and pModelNeedsUpdate are set, the view is
    ''' repainted before the tools are placed and again at the end.
    ''' </summary>
    Public Sub MouseUp(ByVal Button As Integer, ByVal shift As Integer, ByVal pX As Double, ByVal pY As Double)
        Dim pUpdateZeichnen As Boolean = False
        Dim pUpdateKreuzKoord As Boolean = False
        Dim pModelNeedsUpdate As Boolean = False
        Dim pBeginFunktion As Boolean = False
        Dim pUpdateFunstionForm As Boolean = False

        _DrawEngine.MouseUp(Button, shift, pX, pY, pUpdateKreuzKoord, pUpdateZeichnen, pModelNeedsUpdate, pBeginFunktion, pUpdateFunstionForm)

        If pBeginFunktion Then
            BeginFunktion(True)
        End If

        If pUpdateFunstionForm Then
            UpdateFunctionForm()
        End If

        If pUpdateZeichnen Then
            ' pClearText True empties the visible inputs; pSetPosition False keeps UpdateDrawForms
            ' from placing the floating tools, which is left to the cross-coordinate branch below.
            UpdateDrawForms(True, False)

            UpdateDrawIcons2()
        End If

        If pUpdateKreuzKoord Then
            If pModelNeedsUpdate Then
                _uscDrawing.Display()
            End If

            SetFrmToolPosition()
        End If

        If pModelNeedsUpdate Then
            _uscDrawing.Display()
        End If
    End Sub

    ''' <summary>
    ''' Declared without a return type, so the Boolean comes back as Object. A wheel step that the
    ''' engine turns into a zoom is repainted at once and the zoom wait is set to 30; otherwise the
    ''' wait is set to 0 and False is returned.
    ''' </summary>
    Public Function MouseWheel(ByVal pDelta As Integer)
        Dim result As Boolean = False

        If _DrawEngine.ZoomByWheel(pDelta) Then
            _uscDrawing.Display()
            _DrawEngine.SetZoomWait(30)
            Return True
        Else
            _DrawEngine.SetZoomWait(0)
            Return False
        End If

    End Function

    ''' <summary>
    ''' CBool on a String accepts "True" or "False" in any letter case, or a numeric string where
    ''' any non-zero number gives True; other text raises InvalidCastException before the engine is
    ''' touched.
    ''' </summary>
    Public Sub SetMouseWheelIsEnabled(ByVal pIsTrue As String)
        _DrawEngine.MouseWheelIsEnabled = CBool(pIsTrue)
    End Sub


    ''' <summary>
    ''' Forwards typed text or a button press to the engine. The pResult code is handled only when
    ''' the engine returns True, with the same three outcomes as MouseDown. For other codes the
    ''' engine's function-form flag is passed as pUpdateFunctionForm, so a key can refresh the side
    ''' panel without rebuilding it.
    ''' </summary>
    Public Sub KeyInput(ByVal pSenderIndex As String, ByVal pText As String, ByVal pKeyValue As Integer)
        Dim pResult As Byte = 0
        Dim pModelNeedsUpdate As Boolean = False
        Dim pUpdateMenu As Boolean = False
        Dim pDrawIsNeeded As Boolean = False
        Dim pUpdateFunctionForm As Boolean = False

        If _DrawEngine.KeyOrButtonInput(pSenderIndex, pText, pKeyValue, pModelNeedsUpdate, pDrawIsNeeded, pUpdateMenu, pResult, pUpdateFunctionForm) Then

            If pResult = 1 Then
                _DrawEngine.Begin(False)
                AS_FunktionsManger.GraficDisplayHasStarted = True
                Update(True, False, True, True)

            ElseIf pResult = 2 Then

                BeginFunktion(True)
                Update(True, False, False, True)

            Else
                Update(False, pUpdateFunctionForm, pDrawIsNeeded, pModelNeedsUpdate)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Order matters here. The engine is cleared first, then the function is reset to None and
    ''' NonGraphic so that Begin(False) and the following Update lay out the UI with no active
    ''' function. ZoomToFit(True) comes last, so the camera is reset after the empty model has been
    ''' drawn.
    ''' </summary>
    Public Sub FileNew()
        _FileSaveName = ""

        _DrawEngine.FileNew()

        AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.None
        AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.NonGraphic

        _DrawEngine.Begin(False)

        Update(True, False, True, True)

        ZoomToFit(True)
    End Sub

    ''' <summary>
    ''' Declared without a return type, so the Boolean comes back as Object. On success the path
    ''' becomes the save name, the Layer function is selected and BeginFunktion(False) starts it
    ''' afresh, rebuilding the side panels. On failure the UI is left unchanged.
    ''' </summary>
    Public Function FileOpen(ByVal pFileName As String)
        Dim pVal As Boolean = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.Gebaude)

        If _DrawEngine.ViewerFileOpen(pFileName) Then
            _FileSaveName = pFileName

            Dim pVal1 As Boolean = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.Gebaude)

            ' SetFunktion runs before the restart, so BeginFunktion builds its panels and tools
            ' for the function just selected.
            AS_FunktionsManger.SetFunktion(AS_FunktionsManger.AS_Funktion.Layer)

            BeginFunktion(False)

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Loads through the engine's FileOpenZim with all three option flags False. On success the UI
    ''' is reset to no active function, restarted and fully redrawn; the save name is kept.
    ''' </summary>
    Public Function FileOpenZim(ByVal pFileName As String)
        Dim pAlsInfoOeffenen As Boolean = False
        Dim pWillContentBeChanged As Boolean = False
        Dim pDimensionsAreUpdated As Boolean = False

        If _DrawEngine.FileOpenZim(pFileName, pAlsInfoOeffenen, pWillContentBeChanged, pDimensionsAreUpdated) Then

            AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.None
            AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.NonGraphic

            _DrawEngine.Begin(False)

            Update(True, False, True, True)

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Imports a DXF file scaled by pFactor and placed at pOrigin. With pShowForm the dialog is
    ''' shown first and the engine gets pAlsZimOeffnen True; without it the flag is False and no
    ''' dialog appears. Both paths reset the UI to no active function on success and return True. On
    ''' failure the wait cursor is cleared and False is returned.
    ''' </summary>
    Public Function FileOpenDxf(ByVal pFileName As String, ByVal pShowForm As Boolean, ByVal pFactor As Double, ByVal pOrigin As AS_Point3d)
        Dim pValue As Boolean
        Dim pAlsZimOeffnen As Boolean
        Dim pWillContentBeChanged As Boolean
        Dim pDimensionsAreUpdated As Boolean
        Dim pBoundingBox As AS_BoundingBox

        ' A visible dialog from an earlier import is closed before a new one is created, so the
        ' field refers only to the new instance.
        If pShowForm Then
            If _frmDXF IsNot Nothing AndAlso _frmDXF.Visible Then
                _frmDXF.Close()
            End If
            _frmDXF = New frmDXF
            ' The dialog opens owned by the main window, 100 pixels right of and below its
            ' top-left corner; for a main window at (50, 40) it lands at (150, 140). It is kept
            ' invisible while shown and moved, then made visible and refreshed, so it is painted
            ' before the import call below runs on the same thread.
            Dim tmpDesktopLocation As Point = _frmMain.DesktopLocation
            Dim tmpX As Double = tmpDesktopLocation.X
            Dim tmpY As Double = tmpDesktopLocation.Y
            _frmDXF.Visible = False
            _frmDXF.DrawInterface = Me
            _frmDXF.Show(_frmMain)
            _frmDXF.DesktopLocation = New Point(tmpX + 100, tmpY + 100)
            _frmDXF.Visible = True

            _frmDXF.Refresh()

            ' The wait cursor covers only the engine import; each return path below puts the
            ' default cursor back.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            pWillContentBeChanged = False
            pDimensionsAreUpdated = False
            pValue = False
            pAlsZimOeffnen = True

            pBoundingBox = New AS_BoundingBox()

            If _DrawEngine.FileOpenDxf(pFileName, pAlsZimOeffnen, pFactor, pOrigin, pWillContentBeChanged, pDimensionsAreUpdated, pValue, pBoundingBox) Then

                ' Hands the dialog the file name and the bounding box that the engine filled in
                ' during the import.
                _frmDXF.SetBoundingBox(pFileName, pBoundingBox)

                AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.None
                AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.NonGraphic

                _DrawEngine.Begin(False)

                Update(True, False, True, True)

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

                Return True
            End If

            ' Reached only when the engine import fails; the dialog stays open and False is
            ' returned at the end.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Else
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            pWillContentBeChanged = False
            pDimensionsAreUpdated = False
            pValue = False
            pAlsZimOeffnen = False

            pBoundingBox = New AS_BoundingBox()

            If _DrawEngine.FileOpenDxf(pFileName, pAlsZimOeffnen, pFactor, pOrigin, pWillContentBeChanged, pDimensionsAreUpdated, pValue, pBoundingBox) Then

                AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.None
                AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.NonGraphic

                _DrawEngine.Begin(False)

                Update(True, False, True, True)

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

                Return True
            End If

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End If

        Return False
    End Function

    ''' <summary>
    ''' Saves through the engine. Only a successful save updates the stored file name, so a failed
    ''' save keeps the previous one. The wait cursor is reset on both paths before returning.
    ''' </summary>
    Public Function FileSave(ByVal pFileName As String)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim pAlsInfoOeffenen As Boolean = False
        Dim pWillContentBeChanged As Boolean = False
        Dim pDimensionsAreUpdated As Boolean = False

        If _DrawEngine.FileSave(pFileName, pAlsInfoOeffenen, pWillContentBeChanged, pDimensionsAreUpdated) Then
            _FileSaveName = pFileName

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Return True
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Return False

    End Function

    ''' <summary>
    ''' Writes through the engine's FileSaveZim; unlike FileSave it never changes the stored file
    ''' name.
    ''' </summary>
    Public Function FileSaveZim(ByVal pFileName As String)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim pAlsInfoOeffenen As Boolean = False
        Dim pWillContentBeChanged As Boolean = False
        Dim pDimensionsAreUpdated As Boolean = False

        If _DrawEngine.FileSaveZim(pFileName, pAlsInfoOeffenen, pWillContentBeChanged, pDimensionsAreUpdated) Then

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Return True
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Return False
    End Function

    ''' <summary>
    ''' Forwards status changes to the engine. Each value comes with a flag saying whether to apply
    ''' it, and for the move, free and connect switches the value 10 means toggle. Only the first of
    ''' pSetVerschieben, pSetFrei and pSetVerbinden that is True gets its 10 resolved, because the
    ''' checks form an ElseIf chain. Returns True when the engine accepted the change, after the
    ''' view, icons and tool forms are refreshed.
    ''' </summary>
    Public Function SetStatus(ByVal pStatus As Integer, ByVal pSetStatus As Boolean, ByVal pVerschieben As Integer, ByVal pSetVerschieben As Boolean, ByVal pFrei As Integer, ByVal pSetFrei As Boolean, ByVal pVerbinden As Integer, ByVal pSetVerbinden As Boolean, ByVal pArrow As Integer, ByVal pSetArrows As Boolean, ByVal pAchseZ As Integer, ByVal pSetAchseZ As Boolean)

        If pSetVerschieben Then
            If pVerschieben = 10 Then
                ' Toggle example: with Draw_IsStatusMove False, Not gives True and CInt(True) is
                ' -1, which CBool below turns back into True; with it True the result is 0, that
                ' is False. A 10 left unresolved, say in pFrei while pSetVerschieben is also set,
                ' reaches CBool as 10 and counts as True.
                pVerschieben = CInt(Not AS_FunktionsManger.Draw_IsStatusMove)
            End If
        ElseIf pSetFrei Then
            If pFrei = 10 Then
                pFrei = CInt(Not AS_FunktionsManger.Draw_IsStatusFrei)
            End If
        ElseIf pSetVerbinden Then
            If pVerbinden = 10 Then
                pVerbinden = CInt(Not AS_FunktionsManger.Draw_IsStatusPunkteVerbinden)
            End If
        ElseIf pSetAchseZ Then

        End If

        Dim pUpdateZeichnen As Boolean = False

        If _DrawEngine.SetStatus(pStatus, pSetStatus, CBool(pVerschieben), pSetVerschieben, CBool(pFrei), pSetFrei, CBool(pVerbinden), pSetVerbinden, pArrow, pSetArrows, pAchseZ, pSetAchseZ, pUpdateZeichnen) Then

            ' Status 5 restarts the function without resume, rebuilds the side panels and marks
            ' the graphic display as started. Status 6 resumes through BeginFunktion only when the
            ' engine reports that the tool form needs redrawing.
            If pStatus = 5 Then
                _DrawEngine.Begin(False)
                SetFunctionForms()
                AS_FunktionsManger.GraficDisplayHasStarted = True

            ElseIf pStatus = 6 Then
                If pUpdateZeichnen Then
                    BeginFunktion(True)
                End If
            End If

            _uscDrawing.Display()

            UpdateDrawIcons2()

            ' When a graphic input panel takes the focus, the floating tools stay hidden and are
            ' neither rebuilt nor moved. Otherwise the tool form is rebuilt unless the call set
            ' the Z axis with value 0, and the tools are placed at the cross either way.
            If Not SetBeginInputFocus() Then
                If Not (pSetAchseZ AndAlso pAchseZ = 0) Then
                    UpdateDrawForms(True, False)
                End If

                SetFrmToolPosition()
            End If

            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Switches the projection. When the engine reports a change, the view is repainted, the 3D and
    ''' ortho icons are swapped, and the floating tools follow the cross to its new screen position.
    ''' </summary>
    Public Sub SetOrtho(ByVal pStatus As Boolean)
        If _DrawEngine.SetOrtho(pStatus) Then
            _uscDrawing.Display()

            UpdateDrawIcons2()

            SetFrmToolPosition()
        End If
    End Sub

    ''' <summary>
    ''' Fits the model into the view, optionally resetting the camera, then repaints and moves the
    ''' floating tools, since the cross may now sit elsewhere on screen.
    ''' </summary>
    Public Sub ZoomToFit(ByVal pResetCamera As Boolean)
        _DrawEngine.ZoomToFit(pResetCamera)
        _uscDrawing.Display()
        SetFrmToolPosition()
    End Sub

#Region "Functions fuer Update der Drawinterface"

    ''' <summary>
    ''' Rebuilds the side panels for the current FunktionType and, in Draw mode, for the current
    ''' Funktion. The graphic, axis and measure panels are disposed and created anew, while the
    ''' project and layer panels are only hidden and later reused with UpdateControls. The disposed
    ''' fields keep their references, so a later IsNot Nothing check on them still succeeds.
    ''' Splitter distances are fixed per panel, except in Element mode, where the element panel's
    ''' height comes from ElementProperties.
    ''' </summary>
    Public Sub SetFunctionForms()

        If _uscDrawGraphic IsNot Nothing Then
            _uscDrawGraphic.Dispose()
        End If

        If _uscAchse IsNot Nothing Then
            _uscAchse.Dispose()
        End If

        If _uscLayer IsNot Nothing Then
            _uscLayer.Visible = False
        End If

        If _uscElement IsNot Nothing Then
            _uscElement.Visible = False
        End If

        If _uscMessen IsNot Nothing Then
            _uscMessen.Dispose()
        End If

        Select Case AS_FunktionsManger.FunktionType
            ' Measure mode shows the project panel in the upper menu split at 209 px and a new
            ' measure panel in the function split, whose first pane gets 200 px.
            Case AS_FunktionsManger.AS_FunktionType.Messen
                _frmMain.splMenue.Panel1Collapsed = False
                _frmMain.splMenue.SplitterDistance = 209

                _frmMain.splFunction2.Panel1Collapsed = True

                If _uscProjekt Is Nothing Then
                    _uscProjekt = New uscProjekt(Me)
                    _uscProjekt.Dock = DockStyle.Fill

                    _uscProjekt.Parent = _frmMain.splMenue.Panel1
                    _uscProjekt.UpdateControls()
                    _uscProjekt.Show()
                Else
                    _uscProjekt.UpdateControls()
                    _uscProjekt.Visible = True
                End If

                ' The measure panel is always created new here, because the disposal above left
                ' the previous one unusable.
                _uscMessen = New uscMessen(Me)
                _uscMessen.Dock = DockStyle.Fill
                _frmMain.splFunction.SplitterDistance = 200

                _uscMessen.Parent = _frmMain.splFunction.Panel1
                _uscMessen.Show()

            Case AS_FunktionsManger.AS_FunktionType.Element

                _frmMain.splMenue.Panel1Collapsed = True

                _frmMain.splFunction2.Panel1Collapsed = True

                ' A new element panel is created on each visit. The previous instance is disposed
                ' here.
                If _uscElement IsNot Nothing Then
                    _uscElement.Dispose()
                End If
                _uscElement = New uscElement(Me)
                _uscElement.Dock = DockStyle.Fill

                ' Element mode takes the pane height from ElementProperties.FormSplitterDistance,
                ' the same value UpdateFunctionForm restores when no element function is running.
                _frmMain.splFunction.SplitterDistance = AS_FunktionsManger.ElementProperties.FormSplitterDistance

                _uscElement.Parent = _frmMain.splFunction.Panel1
                _uscElement.Show()

            ' Layer mode uses the project panel and the layer panel, calling UpdateControls on
            ' each visit whether the panel is new or reused.
            Case AS_FunktionsManger.AS_FunktionType.Layer
                _frmMain.splMenue.Panel1Collapsed = False
                _frmMain.splMenue.SplitterDistance = 209

                _frmMain.splFunction2.Panel1Collapsed = True

                If _uscProjekt Is Nothing Then
                    _uscProjekt = New uscProjekt(Me)
                    _uscProjekt.Dock = DockStyle.Fill

                    _uscProjekt.Parent = _frmMain.splMenue.Panel1
                    _uscProjekt.UpdateControls()
                    _uscProjekt.Show()
                Else
                    _uscProjekt.UpdateControls()
                    _uscProjekt.Visible = True
                End If

                Dim pList1 As New ArrayList
                Dim pList2 As New ArrayList
                Dim pList3 As New ArrayList
                Dim pCount As Integer = 0

                _DrawEngine.GetLayers(pCount, pList1, pList2, pList3)

                If _uscLayer Is Nothing Then
                    _uscLayer = New uscLayer(Me)
                    _uscLayer.Dock = DockStyle.Fill
                    _uscLayer.Parent = _frmMain.splFunction.Panel1
                    _uscLayer.UpdateControls()
                    _uscLayer.Show()
                Else
                    _uscLayer.UpdateControls()
                    _uscLayer.Visible = True
                End If

                _frmMain.splFunction.SplitterDistance = 300

            ' Axis mode hides the menu pane and gives the new axis panel 425 px; UpdateDrawForms
            ' later sets that distance again from the panel's current layout.
            Case AS_FunktionsManger.AS_FunktionType.Axis
                _frmMain.splMenue.Panel1Collapsed = True
                frmMain.splFunction2.Panel1Collapsed = True
                _uscAchse = New uscAchse(Me)
                _uscAchse.Dock = DockStyle.Fill
                _frmMain.splFunction.SplitterDistance = 425

                _uscAchse.Parent = _frmMain.splFunction.Panel1
                _uscAchse.Show()

            ' Draw mode chooses the panel by Funktion. Element gets its own element panel at 398
            ' px. Text, Stab, Platte, Kreis, Bogen and Ellipsebogen all get a new uscDrawGraphic
            ' and differ here only by splitter distance: 398, 340, 200, 200, 200 and 210. Other
            ' Funktion values add no panel.
            Case AS_FunktionsManger.AS_FunktionType.Draw
                frmMain.splFunction2.Panel1Collapsed = True

                Select Case AS_FunktionsManger.Funktion

                    Case AS_FunktionsManger.AS_Funktion.Element
                        _frmMain.splMenue.Panel1Collapsed = True
                        If _uscElement IsNot Nothing Then
                            _uscElement.Dispose()
                        End If
                        _uscElement = New uscElement(Me)
                        _uscElement.Dock = DockStyle.Fill

                        _frmMain.splFunction.SplitterDistance = 398

                        _uscElement.Parent = _frmMain.splFunction.Panel1
                        _uscElement.Show()

                    Case AS_FunktionsManger.AS_Funktion.Text
                        _frmMain.splMenue.Panel1Collapsed = True

                        _uscDrawGraphic = New uscDrawGraphic(Me)
                        _uscDrawGraphic.Dock = DockStyle.Fill

                        _frmMain.splFunction.SplitterDistance = 398

                        _uscDrawGraphic.Parent = _frmMain.splFunction.Panel1
                        _uscDrawGraphic.Show()

                    Case AS_FunktionsManger.AS_Funktion.Stab
                        _frmMain.splMenue.Panel1Collapsed = True

                        _uscDrawGraphic = New uscDrawGraphic(Me)
                        _uscDrawGraphic.Dock = DockStyle.Fill

                        _frmMain.splFunction.SplitterDistance = 340

                        _uscDrawGraphic.Parent = _frmMain.splFunction.Panel1
                        _uscDrawGraphic.Show()

                    Case AS_FunktionsManger.AS_Funktion.Platte
                        _frmMain.splMenue.Panel1Collapsed = True

                        _uscDrawGraphic = New uscDrawGraphic(Me)
                        _uscDrawGraphic.Dock = DockStyle.Fill

                        _frmMain.splFunction.SplitterDistance = 200

                        _uscDrawGraphic.Parent = _frmMain.splFunction.Panel1
                        _uscDrawGraphic.Show()

                    Case AS_FunktionsManger.AS_Funktion.Kreis
                        _frmMain.splMenue.Panel1Collapsed = True

                        _uscDrawGraphic = New uscDrawGraphic(Me)
                        _uscDrawGraphic.Dock = DockStyle.Fill

                        _frmMain.splFunction.SplitterDistance = 200

                        _uscDrawGraphic.Parent = _frmMain.splFunction.Panel1
                        _uscDrawGraphic.Show()

                    Case AS_FunktionsManger.AS_Funktion.Bogen
                        _frmMain.splMenue.Panel1Collapsed = True

                        _uscDrawGraphic = New uscDrawGraphic(Me)
                        _uscDrawGraphic.Dock = DockStyle.Fill

                        _frmMain.splFunction.SplitterDistance = 200

                        _uscDrawGraphic.Parent = _frmMain.splFunction.Panel1
                        _uscDrawGraphic.Show()

                    Case AS_FunktionsManger.AS_Funktion.Ellipsebogen
                        _frmMain.splMenue.Panel1Collapsed = True

                        _uscDrawGraphic = New uscDrawGraphic(Me)
                        _uscDrawGraphic.Dock = DockStyle.Fill

                        _frmMain.splFunction.SplitterDistance = 210

                        _uscDrawGraphic.Parent = _frmMain.splFunction.Panel1
                        _uscDrawGraphic.Show()
                End Select

        End Select
    End Sub


    ''' <summary>
    ''' Refreshes the existing side panels without recreating them; only the measure panel may be
    ''' created here. In Element mode a running element function shrinks the function pane to 21 px.
    ''' When no element function is running, the pane returns to
    ''' ElementProperties.FormSplitterDistance, the lower split is collapsed and the measure panel
    ''' is disposed.
    ''' </summary>
    Public Sub UpdateFunctionForm()
        Select Case AS_FunktionsManger.FunktionType
            Case AS_FunktionsManger.AS_FunktionType.Element
                Select Case AS_FunktionsManger.Funktion
                    Case AS_FunktionsManger.AS_Funktion.Element
                        If AS_FunktionsManger.ElementProperties.IsExecutingFunction Then
                            _frmMain.splFunction.SplitterDistance = 21
                        Else
                            _frmMain.splFunction.SplitterDistance = AS_FunktionsManger.ElementProperties.FormSplitterDistance
                            _frmMain.splFunction2.Panel1Collapsed = True
                            If _uscElement IsNot Nothing Then
                                _uscElement.UpdateControls()
                            End If

                            If _uscMessen IsNot Nothing Then
                                _uscMessen.Dispose()
                            End If
                        End If
                End Select

            ' In Draw mode with the Element function the lower split is opened. While an element
            ' function runs, the ElementProperties.Funktion code sets that split's height: 4 gives
            ' 21 px, 5 and 6 give 80 px, other codes keep the previous height. The measure panel
            ' goes into the lower pane, created when missing or already disposed, otherwise only
            ' refreshed.
            Case AS_FunktionsManger.AS_FunktionType.Draw
                Select Case AS_FunktionsManger.Funktion

                    Case AS_FunktionsManger.AS_Funktion.Element
                        _frmMain.splFunction2.Panel1Collapsed = False

                        If AS_FunktionsManger.ElementProperties.IsExecutingFunction Then
                            _frmMain.splFunction.SplitterDistance = 21
                            Select Case AS_FunktionsManger.ElementProperties.Funktion
                                Case 4
                                    _frmMain.splFunction2.SplitterDistance = 21
                                Case 5
                                    _frmMain.splFunction2.SplitterDistance = 80
                                Case 6

                                    _frmMain.splFunction2.SplitterDistance = 80
                            End Select

                            If _uscMessen Is Nothing OrElse _uscMessen.IsDisposed Then
                                _uscMessen = New uscMessen(Me)
                                _uscMessen.Dock = DockStyle.Fill

                                _uscMessen.Parent = _frmMain.splFunction2.Panel1
                                _uscMessen.Show()
                            Else
                                _uscMessen.UpdateControls()
                            End If
                        Else
                            If _uscElement IsNot Nothing Then
                                _uscElement.UpdateControls()
                            End If
                        End If

                    Case AS_FunktionsManger.AS_Funktion.Text

                        If _uscDrawGraphic IsNot Nothing Then
                            _uscDrawGraphic.UpdateControls()
                        End If

                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Sets the toolbar icons and which tool buttons are visible. Ortho mode shows images 12 and
    ''' 15, otherwise 13 and 14 are used. Each draw button takes its image from _uscDrawing.imlDraw,
    ''' whichever toolbar it is in: 2 in draw status and 3 in angle status, then 6/7, 8/9 and 10/11
    ''' for the move, connect and free flags being off or on.
    ''' </summary>
    Public Sub UpdateDrawIcons2()

        If _DrawEngine.IsOrtho Then
            _uscDrawing.tool3D.Image = _uscDrawing.imlDraw.Images(12)

            _uscDrawing.toolOrtho.Image = _uscDrawing.imlDraw.Images(15)
        Else
            _uscDrawing.tool3D.Image = _uscDrawing.imlDraw.Images(13)
            _uscDrawing.toolOrtho.Image = _uscDrawing.imlDraw.Images(14)
        End If


        ' DrawInputOnScreen switches between the two toolbars. When set, the floating control's
        ' whole toolbar is hidden and the drawing view's buttons are used. When clear, the drawing
        ' view's four draw buttons and two separators are hidden and the floating control's
        ' buttons are used.
        If AS_Static.DrawInputOnScreen Then
            _uscDrawTools.ToolStrip1.Visible = False
        Else
            _uscDrawing.tooSeparatorDraw.Visible = False
            _uscDrawing.tooWinkel.Visible = False
            _uscDrawing.tooSeparatorVerschieben.Visible = False
            _uscDrawing.tooVerschieben.Visible = False
            _uscDrawing.tooVerbinden.Visible = False
            _uscDrawing.tooFrei.Visible = False

        End If

        ' FunktionType values without a case here, such as Element, Layer and Messen, leave the
        ' buttons as the block above set them.
        Select Case AS_FunktionsManger.FunktionType
            Case AS_FunktionsManger.AS_FunktionType.NonGraphic

                If AS_Static.DrawInputOnScreen Then
                    _uscDrawing.tooSeparatorDraw.Visible = False
                    _uscDrawing.tooWinkel.Visible = False
                    _uscDrawing.tooSeparatorVerschieben.Visible = False
                    _uscDrawing.tooVerschieben.Visible = False
                    _uscDrawing.tooVerbinden.Visible = False
                    _uscDrawing.tooFrei.Visible = False
                Else
                    _uscDrawTools.tooWinkel.Visible = False
                    _uscDrawTools.tooVerschieben.Visible = False
                    _uscDrawTools.tooVerbinden.Visible = False
                    _uscDrawTools.tooFrei.Visible = False
                End If

            ' In Axis mode the connect button is always hidden. The free button appears only while
            ' moving, and only when neither Z movement nor angle status is active; with
            ' Draw_IsStatusMove True and DrawStatus Angle, for example, it stays hidden.
            Case AS_FunktionsManger.AS_FunktionType.Axis

                If AS_Static.DrawInputOnScreen Then
                    _uscDrawing.tooSeparatorDraw.Visible = True
                    _uscDrawing.tooWinkel.Visible = True
                    _uscDrawing.tooSeparatorVerschieben.Visible = True
                    _uscDrawing.tooVerschieben.Visible = True

                    _uscDrawing.tooVerbinden.Visible = False

                    If _DrawEngine.AxisIsMoveZ OrElse AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Angle Then
                        _uscDrawing.tooFrei.Visible = False
                    ElseIf AS_FunktionsManger.Draw_IsStatusMove Then
                        _uscDrawing.tooFrei.Visible = True
                    Else
                        _uscDrawing.tooFrei.Visible = False
                    End If

                    Select Case AS_FunktionsManger.DrawStatus
                        Case AS_FunktionsManger.AS_DrawStatus.Draw
                            _uscDrawing.tooWinkel.Image = _uscDrawing.imlDraw.Images(2)
                        Case AS_FunktionsManger.AS_DrawStatus.Angle
                            _uscDrawing.tooWinkel.Image = _uscDrawing.imlDraw.Images(3)
                    End Select


                    If AS_FunktionsManger.Draw_IsStatusMove Then
                        _uscDrawing.tooVerschieben.Image = _uscDrawing.imlDraw.Images(7)
                    Else
                        _uscDrawing.tooVerschieben.Image = _uscDrawing.imlDraw.Images(6)
                    End If

                    If AS_FunktionsManger.Draw_IsStatusPunkteVerbinden Then
                        _uscDrawing.tooVerbinden.Image = _uscDrawing.imlDraw.Images(9)
                    Else
                        _uscDrawing.tooVerbinden.Image = _uscDrawing.imlDraw.Images(8)
                    End If

                    If AS_FunktionsManger.Draw_IsStatusFrei Then
                        _uscDrawing.tooFrei.Image = _uscDrawing.imlDraw.Images(11)
                    Else
                        _uscDrawing.tooFrei.Image = _uscDrawing.imlDraw.Images(10)
                    End If

                Else
                    _uscDrawTools.tooWinkel.Visible = True
                    _uscDrawTools.tooVerschieben.Visible = True

                    _uscDrawTools.tooVerbinden.Visible = False

                    If _DrawEngine.AxisIsMoveZ OrElse AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Angle Then
                        _uscDrawTools.tooFrei.Visible = False
                    ElseIf AS_FunktionsManger.Draw_IsStatusMove Then
                        _uscDrawTools.tooFrei.Visible = True
                    Else
                        _uscDrawTools.tooFrei.Visible = False
                    End If

                    Select Case AS_FunktionsManger.DrawStatus
                        Case AS_FunktionsManger.AS_DrawStatus.Draw
                            _uscDrawTools.tooWinkel.Image = _uscDrawing.imlDraw.Images(2)
                        Case AS_FunktionsManger.AS_DrawStatus.Angle
                            _uscDrawTools.tooWinkel.Image = _uscDrawing.imlDraw.Images(3)
                    End Select


                    If AS_FunktionsManger.Draw_IsStatusMove Then
                        _uscDrawTools.tooVerschieben.Image = _uscDrawing.imlDraw.Images(7)
                    Else
                        _uscDrawTools.tooVerschieben.Image = _uscDrawing.imlDraw.Images(6)
                    End If

                    If AS_FunktionsManger.Draw_IsStatusPunkteVerbinden Then
                        _uscDrawTools.tooVerbinden.Image = _uscDrawing.imlDraw.Images(9)
                    Else
                        _uscDrawTools.tooVerbinden.Image = _uscDrawing.imlDraw.Images(8)
                    End If

                    If AS_FunktionsManger.Draw_IsStatusFrei Then
                        _uscDrawTools.tooFrei.Image = _uscDrawing.imlDraw.Images(11)
                    Else
                        _uscDrawTools.tooFrei.Image = _uscDrawing.imlDraw.Images(10)
                    End If

                End If

            ' Draw mode hides all four buttons until GraficDisplayHasStarted is set. After that
            ' the on-screen toolbar shows all of them, while the floating toolbar shows each one
            ' only when its matching Draw_Is...Enabled flag is set.
            Case AS_FunktionsManger.AS_FunktionType.Draw
                If AS_Static.DrawInputOnScreen Then
                    If Not AS_FunktionsManger.GraficDisplayHasStarted Then
                        _uscDrawing.tooSeparatorDraw.Visible = False
                        _uscDrawing.tooWinkel.Visible = False
                        _uscDrawing.tooSeparatorVerschieben.Visible = False
                        _uscDrawing.tooVerschieben.Visible = False
                        _uscDrawing.tooVerbinden.Visible = False
                        _uscDrawing.tooFrei.Visible = False
                    Else
                        _uscDrawing.tooSeparatorDraw.Visible = True
                        _uscDrawing.tooWinkel.Visible = True
                        _uscDrawing.tooSeparatorVerschieben.Visible = True
                        _uscDrawing.tooVerschieben.Visible = True
                        _uscDrawing.tooVerbinden.Visible = True
                        _uscDrawing.tooFrei.Visible = True

                        Select Case AS_FunktionsManger.DrawStatus
                            Case AS_FunktionsManger.AS_DrawStatus.Draw
                                _uscDrawing.tooWinkel.Image = _uscDrawing.imlDraw.Images(2)
                            Case AS_FunktionsManger.AS_DrawStatus.Angle
                                _uscDrawing.tooWinkel.Image = _uscDrawing.imlDraw.Images(3)
                        End Select

                        If AS_FunktionsManger.Draw_IsStatusMove Then
                            _uscDrawing.tooVerschieben.Image = _uscDrawing.imlDraw.Images(7)
                        Else
                            _uscDrawing.tooVerschieben.Image = _uscDrawing.imlDraw.Images(6)
                        End If

                        If AS_FunktionsManger.Draw_IsStatusPunkteVerbinden Then
                            _uscDrawing.tooVerbinden.Image = _uscDrawing.imlDraw.Images(9)
                        Else
                            _uscDrawing.tooVerbinden.Image = _uscDrawing.imlDraw.Images(8)
                        End If

                        If AS_FunktionsManger.Draw_IsStatusFrei Then
                            _uscDrawing.tooFrei.Image = _uscDrawing.imlDraw.Images(11)
                        Else
                            _uscDrawing.tooFrei.Image = _uscDrawing.imlDraw.Images(10)
                        End If

                    End If
                Else
                    If Not AS_FunktionsManger.GraficDisplayHasStarted Then
                        _uscDrawTools.tooWinkel.Visible = False
                        _uscDrawTools.tooVerschieben.Visible = False
                        _uscDrawTools.tooVerbinden.Visible = False
                        _uscDrawTools.tooFrei.Visible = False

                    Else
                        If AS_FunktionsManger.Draw_IsChangeAngleEnabled Then
                            _uscDrawTools.tooWinkel.Visible = True
                        Else
                            _uscDrawTools.tooWinkel.Visible = False
                        End If

                        If AS_FunktionsManger.Draw_IsStatusMoveEnabled Then
                            _uscDrawTools.tooVerschieben.Visible = True
                        Else
                            _uscDrawTools.tooVerschieben.Visible = False
                        End If

                        If AS_FunktionsManger.Draw_IsPunkteVerbindenEnabled Then
                            _uscDrawTools.tooVerbinden.Visible = True
                        Else
                            _uscDrawTools.tooVerbinden.Visible = False
                        End If

                        If AS_FunktionsManger.Draw_IsStatusFreiEnabled Then
                            _uscDrawTools.tooFrei.Visible = True
                        Else
                            _uscDrawTools.tooFrei.Visible = False
                        End If

                        Select Case AS_FunktionsManger.DrawStatus
                            Case AS_FunktionsManger.AS_DrawStatus.Draw
                                _uscDrawTools.tooWinkel.Image = _uscDrawing.imlDraw.Images(2)
                            Case AS_FunktionsManger.AS_DrawStatus.Angle
                                _uscDrawTools.tooWinkel.Image = _uscDrawing.imlDraw.Images(3)
                        End Select

                        If AS_FunktionsManger.Draw_IsStatusMove Then
                            _uscDrawTools.tooVerschieben.Image = _uscDrawing.imlDraw.Images(7)
                        Else
                            _uscDrawTools.tooVerschieben.Image = _uscDrawing.imlDraw.Images(6)
                        End If

                        If AS_FunktionsManger.Draw_IsStatusPunkteVerbinden Then
                            _uscDrawTools.tooVerbinden.Image = _uscDrawing.imlDraw.Images(9)
                        Else
                            _uscDrawTools.tooVerbinden.Image = _uscDrawing.imlDraw.Images(8)
                        End If

                        If AS_FunktionsManger.Draw_IsStatusFrei Then
                            _uscDrawTools.tooFrei.Image = _uscDrawing.imlDraw.Images(11)
                        Else
                            _uscDrawTools.tooFrei.Image = _uscDrawing.imlDraw.Images(10)
                        End If
                    End If

                End If
        End Select
    End Sub

    ''' <summary>
    ''' Places the floating tool control beside the cursor cross when DrawInputOnScreen is set, and
    ''' pins it to (0, 0) otherwise. The engine gives the cross position in view coordinates, which
    ''' are shifted by the view's offset inside the drawing control. The gap is 60 px in draw
    ''' status, 100 px in draw status while connecting points, and 80 px otherwise. If the engine
    ''' reports no cross position, the control stays where it is.
    ''' </summary>
    Public Sub SetFrmToolPosition()
        If AS_Static.DrawInputOnScreen Then
            Dim pRadiusToolsAusserhalbFadenkreuz As Double = 0.1
            Dim pDistanzMinimum As Double = 80
            Dim pAbsatzEntfernenGeklappt As Double = 0
            Dim tmpPunkt1 As Point = _uscDrawing.picGLView.PointToScreen(New Point(0, 0))
            Dim tmpPunkt2 As Point = _uscDrawing.PointToScreen(New Point(0, 0))

            ' Both points are the screen coordinates of a control's top-left corner, so their
            ' difference is the position of picGLView inside _uscDrawing; adding it turns view
            ' coordinates into coordinates relative to _uscDrawing.
            Dim tmpOffsetFormX As Double = tmpPunkt1.X - tmpPunkt2.X
            Dim tmpOffsetFormY As Double = tmpPunkt1.Y - tmpPunkt2.Y
            Dim tmpKreuzX As Double = 0
            Dim tmpKreuzY As Double = 0
            Dim tmpWerte2(4) As Double
            Dim tmpWerte1(4) As Double

            If _DrawEngine.ZeichenkreuzGetPosition(tmpKreuzX, tmpKreuzY, tmpWerte1, tmpWerte2) Then

                ' Only draw status changes the gap; the Angle and Axis branches keep the default
                ' of 80.
                If AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Draw Then
                    If AS_FunktionsManger.Draw_IsStatusPunkteVerbinden Then
                        pDistanzMinimum = 100
                    Else
                        pDistanzMinimum = 60
                    End If
                ElseIf AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Angle Then

                ElseIf AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Axis Then

                End If


                ' By default the control is centred one gap to the left of and one gap below the
                ' cross. It flips to the right when its left half would come within the gap of the
                ' view's left edge, and above the cross when its lower half would come within the
                ' gap of the bottom, less the toolbar height.
                Dim pOffsetX1 As Double = -pDistanzMinimum
                Dim pOffsetY1 As Double = pDistanzMinimum

                If (tmpKreuzX - _uscDrawTools.Width / 2 - pAbsatzEntfernenGeklappt) < pDistanzMinimum Then
                    pOffsetX1 = pDistanzMinimum
                End If

                If (tmpKreuzY + _uscDrawTools.Height / 2 + pAbsatzEntfernenGeklappt) > _uscDrawing.picGLView.Height - _uscDrawing.ToolStrip1.Height - pDistanzMinimum Then
                    pOffsetY1 = -pDistanzMinimum
                End If

                ' Example with the 60x42 control, gap 60, cross at (50, 200), a 500 px view and a
                ' 25 px toolbar: 50 - 30 = 20 is below 60, so the X offset becomes +60; 200 + 21 =
                ' 221 does not exceed 500 - 25 - 60 = 415, so Y stays +60. The top-left is then
                ' (tmpOffsetFormX + 80, tmpOffsetFormY + 239).
                _uscDrawTools.Location = New Point(tmpOffsetFormX + tmpKreuzX + pOffsetX1 - _uscDrawTools.Width / 2, tmpOffsetFormY + tmpKreuzY + pOffsetY1 - _uscDrawTools.Height / 2)

            End If
        Else
            _uscDrawTools.Location = New Point(0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Builds the drawing input tools for the current state. It chooses which panel of
    ''' _uscDrawTools is visible (length input, angle, diagonal offset or Z axis), sets its size and
    ''' caption, then gives keyboard focus to the panel's input. pClearText empties the inputs being
    ''' shown. pSetPosition lets the method place the floating control right after resizing it.
    ''' pZeichnenFormIsVisible starts True and is cleared by branches that hide the tools; the Axis
    ''' case starts it False.
    ''' </summary>
    Public Sub UpdateDrawForms(ByVal pClearText As Boolean, ByVal pSetPosition As Boolean)
        Dim pZeichnenFormIsVisible As Boolean = True
        Select Case AS_FunktionsManger.FunktionType

            Case AS_FunktionsManger.AS_FunktionType.NonGraphic
                _uscDrawTools.Visible = False

            Case AS_FunktionsManger.AS_FunktionType.Element
                _uscDrawTools.Visible = False

            ' Measure mode only refreshes the measure panel and leaves the floating tools as they
            ' are.
            Case AS_FunktionsManger.AS_FunktionType.Messen
                _uscMessen.UpdateControls()

            ' ControlsEnabled is switched off before the sixteen layer checkboxes are set from
            ' LayerProperties and switched on again after them.
            Case AS_FunktionsManger.AS_FunktionType.Layer
                _uscDrawTools.Visible = False
                _uscLayer.ControlsEnabled = False

                _uscLayer.CheckBox1.Checked = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.Boden)
                _uscLayer.CheckBox2.Checked = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.Wand_Allg)
                _uscLayer.CheckBox3.Checked = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.AkuStand)
                _uscLayer.CheckBox4.Checked = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.Gebaude)
                _uscLayer.CheckBox5.Checked = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.Gartenweg)
                _uscLayer.CheckBox6.Checked = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.TrittpflasterMitFugen)
                _uscLayer.CheckBox7.Checked = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.TrittpflasterFugenlos)
                _uscLayer.CheckBox8.Checked = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.BegehbarerBelagBaustahl)
                _uscLayer.CheckBox9.Checked = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.Plattenweg)
                _uscLayer.CheckBox10.Checked = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.Strasse)
                _uscLayer.CheckBox11.Checked = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.Pflaster)
                _uscLayer.CheckBox12.Checked = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.Platz)
                _uscLayer.CheckBox13.Checked = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.Mauer)
                _uscLayer.CheckBox14.Checked = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.Terrasse)
                _uscLayer.CheckBox15.Checked = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.Holzdeck)
                _uscLayer.CheckBox16.Checked = AS_FunktionsManger.LayerProperties.IsVisible(Ebene.Swimmingpool)

                _uscLayer.ControlsEnabled = True

            Case AS_FunktionsManger.AS_FunktionType.Axis

                ' Sets the three-point checkboxes from Axis3PunkteStatus. For Punkt1 and Punkt2
                ' the second Select further down sets them again, and its values are the ones that
                ' remain; for None only this block applies, and Punkt3 has no case here.
                Select Case _DrawEngine.Axis3PunkteStatus
                    Case AS_DrawEngine.AS_Axis3Punkte.None
                        _uscAchse.chkPoint2.Checked = False
                        _uscAchse.chkPoint3.Checked = False
                        _uscAchse.chkPoint3.Enabled = False
                    Case AS_DrawEngine.AS_Axis3Punkte.Punkt1

                        _uscAchse.chkPoint3.Checked = False
                        _uscAchse.chkPoint2.Checked = True
                        _uscAchse.chkPoint3.Enabled = False
                    Case AS_DrawEngine.AS_Axis3Punkte.Punkt2
                        _uscAchse.chkPoint2.Checked = False
                        _uscAchse.chkPoint3.Checked = True
                        _uscAchse.chkPoint3.Enabled = True
                End Select

                If _DrawEngine.AxisIsAutoTilt Then
                    _uscAchse.chkAutoTilt.Checked = True
                    _uscAchse.chkAutoTilt.Image = _uscAchse.imgListe.Images(3)
                Else
                    _uscAchse.chkAutoTilt.Checked = False
                    _uscAchse.chkAutoTilt.Image = _uscAchse.imgListe.Images(2)
                End If

                ' Each height is subtracted from the axis panel layout when its section is off: 51
                ' px without cut depth, 35 px without the three-point inputs and 80 px without the
                ' angle input. Together they move pnl3, the close button and the splitter below.
                Dim pHeightAuskragung As Integer = 0
                Dim pHeightWinkel3Punkte As Integer = 0
                Dim pHeightWinkelEingeben As Integer = 0

                ' With cut depth on, pnl1 is shown and pnl2 starts at y 176; without it pnl1 is
                ' hidden and pnl2 moves up 51 px to y 125, the pHeightAuskragung amount.
                If _DrawEngine.IsSchnittTiefe Then
                    _uscAchse.chkSchnittTiefe.Checked = True
                    _uscAchse.chkSchnittTiefe.Image = _uscAchse.imgListe.Images(1)
                    _uscAchse.pnl1.Visible = True
                    _uscAchse.pnl2.Location = New Point(4, 176)

                Else
                    _uscAchse.chkSchnittTiefe.Checked = False
                    _uscAchse.chkSchnittTiefe.Image = _uscAchse.imgListe.Images(0)
                    _uscAchse.pnl1.Visible = False
                    _uscAchse.pnl2.Location = New Point(4, 125)
                    pHeightAuskragung = 51
                End If

                If _DrawEngine.AxisIsMoveZ Then
                    _uscAchse.chkMoveZ.Checked = True
                    _uscAchse.chkMoveZ.Image = _uscAchse.imgListe.Images(9)
                Else
                    _uscAchse.chkMoveZ.Checked = False
                    _uscAchse.chkMoveZ.Image = _uscAchse.imgListe.Images(8)
                End If

                If _DrawEngine.Axis3PunkteStatus = AS_DrawEngine.AS_Axis3Punkte.None Then
                    _uscAchse.chk3_Punkte.Checked = False
                    _uscAchse.chk3_Punkte.Image = _uscAchse.imgListe.Images(4)
                    _uscAchse.chkPoint1.Visible = False
                    _uscAchse.chkPoint2.Visible = False
                    _uscAchse.chkPoint3.Visible = False
                    ' Without three-point mode the angle checkbox moves up 35 px to y 61 and pnl2
                    ' shrinks to 121 - 35 + 2 = 88 px high; with it pnl2 is 123 px.
                    pHeightWinkel3Punkte = 35
                    _uscAchse.chkWinkelEingeben.Location = New Point(3, 96 - pHeightWinkel3Punkte)
                    _uscAchse.pnl2.Size = New System.Drawing.Size(331, 121 - pHeightWinkel3Punkte + 2)
                Else
                    _uscAchse.chk3_Punkte.Checked = True
                    _uscAchse.chk3_Punkte.Image = _uscAchse.imgListe.Images(5)
                    _uscAchse.chkPoint1.Visible = True
                    _uscAchse.chkPoint2.Visible = True
                    _uscAchse.chkPoint3.Visible = True
                    _uscAchse.chkWinkelEingeben.Location = New Point(3, 96)
                    _uscAchse.pnl2.Size = New System.Drawing.Size(331, 123)
                End If

                Select Case _DrawEngine.Axis3PunkteStatus
                    Case AS_DrawEngine.AS_Axis3Punkte.None

                    Case AS_DrawEngine.AS_Axis3Punkte.Punkt1
                        _uscAchse.chkPoint1.BackColor = AS_Static.ColorAktive
                        _uscAchse.chkPoint2.BackColor = Color.FromKnownColor(KnownColor.Control)
                        _uscAchse.chkPoint3.BackColor = Color.FromKnownColor(KnownColor.Control)
                        _uscAchse.chkPoint1.Checked = True
                        _uscAchse.chkPoint2.Checked = False
                        _uscAchse.chkPoint3.Checked = False
                        _uscAchse.chkPoint3.Enabled = False
                    Case AS_DrawEngine.AS_Axis3Punkte.Punkt2
                        _uscAchse.chkPoint1.BackColor = Color.FromKnownColor(KnownColor.Control)
                        _uscAchse.chkPoint2.BackColor = AS_Static.ColorAktive
                        _uscAchse.chkPoint3.BackColor = Color.FromKnownColor(KnownColor.Control)
                        _uscAchse.chkPoint1.Checked = False
                        _uscAchse.chkPoint2.Checked = True
                        _uscAchse.chkPoint3.Checked = False
                        _uscAchse.chkPoint3.Enabled = True
                    Case AS_DrawEngine.AS_Axis3Punkte.Punkt3

                        _uscAchse.chkPoint1.BackColor = Color.FromKnownColor(KnownColor.Control)
                        _uscAchse.chkPoint2.BackColor = Color.FromKnownColor(KnownColor.Control)
                        _uscAchse.chkPoint1.Checked = False
                        _uscAchse.chkPoint2.Checked = False
                        _uscAchse.chkPoint3.Checked = True
                        _uscAchse.chkPoint3.BackColor = AS_Static.ColorAktive
                        _uscAchse.chkPoint3.Enabled = True

                End Select

                If _DrawEngine.AxisShowWinkelInput Then
                    _uscAchse.chkWinkelEingeben.Checked = True
                    _uscAchse.pnl3.Location = New Point(20, 295 - pHeightAuskragung - pHeightWinkel3Punkte)
                    _uscAchse.pnl3.Visible = True
                    _uscAchse.chkWinkelEingeben.Image = _uscAchse.imgListe.Images(7)
                Else
                    _uscAchse.chkWinkelEingeben.Checked = False
                    _uscAchse.chkWinkelEingeben.Image = _uscAchse.imgListe.Images(6)
                    pHeightWinkelEingeben = 80
                    _uscAchse.pnl3.Visible = False
                End If

                ' Example: with cut depth, three points and angle input all off, 51 + 35 + 80 =
                ' 166 is subtracted, giving the close button y 234 and the splitter 273; with all
                ' three on they stay at 400 and 439.
                _uscAchse.cmdAchseClose.Location = New Point(_uscAchse.cmdAchseClose.Location.X, 400 - pHeightAuskragung - pHeightWinkel3Punkte - pHeightWinkelEingeben)
                _frmMain.splFunction.SplitterDistance = 439 - pHeightAuskragung - pHeightWinkel3Punkte - pHeightWinkelEingeben

                ' pClearText refills the axis fields from the engine's current cross origin and
                ' from the ground and tilt angles of GetAxisAngles. ControlEventSperre is raised
                ' for these writes and lowered after them.
                If pClearText Then
                    _uscAchse.ControlEventSperre = True
                    _uscAchse.txtAchseNeigung.Clear()
                    _uscAchse.lblAchs_X.Text = "X = " & Mathe.FormatToInputString(_DrawEngine.CurrKreuzCoord.Origin.X)
                    _uscAchse.lblAchs_Y.Text = "Y = " & Mathe.FormatToInputString(_DrawEngine.CurrKreuzCoord.Origin.Y)
                    _uscAchse.txtAchs_Z.Text = Mathe.FormatToInputString(_DrawEngine.CurrKreuzCoord.Origin.Z)

                    Dim grundWinkel As Double = 0
                    Dim neigungsWinkel As Double = 0

                    _DrawEngine.CurrKreuzCoord.GetAxisAngles(grundWinkel, neigungsWinkel)

                    _uscAchse.txtAchsGrund.Text = Mathe.FormatToAngleString(grundWinkel)
                    _uscAchse.txtAchsNeigung.Text = Mathe.FormatToAngleString(neigungsWinkel)
                    _uscAchse.ControlEventSperre = False
                End If

                ' The tool control stays hidden in Axis mode unless one of the branches below
                ' shows an input.
                pZeichnenFormIsVisible = False

                ' Z movement takes priority over DrawStatus: only the Z panel is shown, either as
                ' a 60x42 floating control labelled " Z+" or docked with a caption from
                ' AS_MultiLing.
                If _DrawEngine.AxisIsMoveZ Then
                    pZeichnenFormIsVisible = True
                    If AS_Static.DrawInputOnScreen Then
                        _uscDrawTools.lblDraw.Text = " Z+"
                        _uscDrawTools.Size = New System.Drawing.Size(60, 42)
                        If pSetPosition Then
                            SetFrmToolPosition()
                        End If
                        _uscDrawTools.pnlAchse.Location = New Point(0, 17)
                    Else
                        _frmMain.splZeichnen.SplitterDistance = 110
                        _uscDrawTools.lblDraw.Text = AS_MultiLing.Text("Zeichnen", 17, "-Achse- In Z Verschieben", "", "")
                        _uscDrawTools.pnlAchse.Location = New Point(10, 50)
                    End If

                    _uscDrawTools.pnlDiagonal.Visible = False
                    _uscDrawTools.pnlDrawInput.Visible = False
                    _uscDrawTools.pnlDrawWinkel.Visible = False
                    _uscDrawTools.pnlAchse.Visible = True

                    If pClearText Then
                        _uscDrawTools.txtAchseZ.Clear()
                    End If
                Else
                    ' In draw status the length input appears only while moving without connecting
                    ' points; moving with connecting shows nothing. Without moving, the tools are
                    ' hidden on screen, while docked they show only a caption. Angle status shows
                    ' the angle panel with the engine's current angle.
                    Select Case AS_FunktionsManger.DrawStatus
                        Case AS_FunktionsManger.AS_DrawStatus.Draw
                            If AS_FunktionsManger.Draw_IsStatusMove Then
                                If AS_FunktionsManger.Draw_IsStatusPunkteVerbinden Then

                                Else

                                    pZeichnenFormIsVisible = True
                                    If AS_Static.DrawInputOnScreen Then
                                        _uscDrawTools.Size = New System.Drawing.Size(60, 42)
                                        If pSetPosition Then
                                            SetFrmToolPosition()
                                        End If

                                        _uscDrawTools.txtDrawInput.Visible = True
                                        _uscDrawTools.cmdZeichnen.Visible = False
                                        _uscDrawTools.lblDraw.Text = AS_MultiLing.Text("Zeichnen", 6, " Länge", "", "")
                                        _uscDrawTools.pnlDrawInput.Location = New Point(0, 17)

                                    Else

                                        _frmMain.splZeichnen.SplitterDistance = 110
                                        _uscDrawTools.txtDrawInput.Visible = True
                                        _uscDrawTools.cmdZeichnen.Visible = False
                                        _uscDrawTools.lblDraw.Text = AS_MultiLing.Text("Zeichnen", 19, "-Achse- Verschieben", "", "")
                                        _uscDrawTools.pnlDrawInput.Location = New Point(10, 50)

                                    End If

                                    _uscDrawTools.pnlDiagonal.Visible = False
                                    _uscDrawTools.pnlDrawInput.Visible = True
                                    _uscDrawTools.pnlDrawWinkel.Visible = False
                                    _uscDrawTools.pnlAchse.Visible = False

                                    If pClearText Then
                                        _uscDrawTools.txtDrawInput.Clear()
                                    End If

                                End If
                            Else
                                If AS_Static.DrawInputOnScreen Then
                                    pZeichnenFormIsVisible = False
                                Else
                                    pZeichnenFormIsVisible = True
                                    _uscDrawTools.lblDraw.Text = AS_MultiLing.Text("Zeichnen", 16, "-Achse-", "", "")
                                    _uscDrawTools.pnlDiagonal.Visible = False
                                    _uscDrawTools.pnlDrawInput.Visible = False
                                    _uscDrawTools.pnlDrawWinkel.Visible = False
                                    _uscDrawTools.pnlAchse.Visible = False
                                    _frmMain.splZeichnen.SplitterDistance = 110
                                End If

                            End If

                        Case AS_FunktionsManger.AS_DrawStatus.Angle
                            pZeichnenFormIsVisible = True
                            If AS_Static.DrawInputOnScreen Then
                                _uscDrawTools.lblDraw.Text = AS_MultiLing.Text("Zeichnen", 7, " Winkel", "", "")
                                _uscDrawTools.Size = New System.Drawing.Size(122, 67)
                                If pSetPosition Then
                                    SetFrmToolPosition()
                                End If
                                _uscDrawTools.pnlDrawWinkel.Location = New Point(0, 17)
                            Else
                                _frmMain.splZeichnen.SplitterDistance = 110
                                _uscDrawTools.lblDraw.Text = AS_MultiLing.Text("Zeichnen", 18, "-Achse- Winkel", "", "")
                                _uscDrawTools.pnlDrawWinkel.Location = New Point(0, 50)
                            End If

                            _uscDrawTools.pnlDiagonal.Visible = False
                            _uscDrawTools.pnlDrawInput.Visible = False
                            _uscDrawTools.pnlDrawWinkel.Visible = True
                            _uscDrawTools.pnlAchse.Visible = False
                            ' The engine angle goes through Mathe.ConvertScaledToString with
                            ' arguments 1, 2, 1 and gets a degree sign; the angle checkbox is
                            ' always unticked here.
                            _uscDrawTools.lblWinkelShow.Text = Mathe.ConvertScaledToString(_DrawEngine.Angle, 1, 2, 1) & "°"
                            _uscDrawTools.chkWinkel.Checked = False

                            If pClearText Then
                                _uscDrawTools.txtWinkel.Clear()
                            End If

                    End Select
                End If


                ' Focus goes to the one visible input: the Z text box, else the length text box,
                ' else the angle text box, falling back to the angle label when that box is
                ' hidden.
                If pZeichnenFormIsVisible Then
                    _uscDrawTools.Visible = True
                    If _uscDrawTools.pnlAchse.Visible Then
                        If _uscDrawTools.txtAchseZ.Visible Then
                            _uscDrawTools.txtAchseZ.Focus()
                        End If
                    Else
                        If _uscDrawTools.pnlDrawInput.Visible Then

                            If _uscDrawTools.txtDrawInput.Visible Then
                                _uscDrawTools.txtDrawInput.Focus()
                            End If
                        ElseIf _uscDrawTools.pnlDrawWinkel.Visible Then

                            If _uscDrawTools.txtWinkel.Visible Then
                                _uscDrawTools.txtWinkel.Focus()
                            Else
                                _uscDrawTools.lblWinkelShow.Focus()
                            End If
                        End If
                    End If
                Else
                    _uscDrawTools.Visible = False
                End If

            ' Draw mode chooses the panel from DrawStatus and the connect and move flags.
            ' Connecting while moving hides the tools. Connecting with a Stab draw type shows the
            ' diagonal offset panel, filled from StabProperties or PlateProperties according to
            ' Funktion. Other draw types hide the tools on screen when connecting and show only a
            ' caption when docked. Without connecting, the length panel is shown.
            Case AS_FunktionsManger.AS_FunktionType.Draw

                Select Case AS_FunktionsManger.DrawStatus
                    Case AS_FunktionsManger.AS_DrawStatus.Draw
                        If AS_FunktionsManger.Draw_IsStatusPunkteVerbinden Then
                            If AS_FunktionsManger.Draw_IsStatusMove Then
                                pZeichnenFormIsVisible = False
                            ElseIf AS_FunktionsManger.DrawType = AS_FunktionsManger.AS_DrawType.Stab Then
                                If AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Stab Then
                                    If AS_FunktionsManger.StabProperties.DiagonalOffsetIsBreite Then
                                        _uscDrawTools.chkDiagonal.Checked = True
                                    Else
                                        _uscDrawTools.chkDiagonal.Checked = False
                                    End If
                                    _uscDrawTools.txtDiagonal.Text = Mathe.FormatToInputString(AS_FunktionsManger.StabProperties.DiagonalOffset)
                                ElseIf AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Platte Then
                                    If AS_FunktionsManger.PlateProperties.DiagonalOffsetIsBreite Then
                                        _uscDrawTools.chkDiagonal.Checked = True
                                    Else
                                        _uscDrawTools.chkDiagonal.Checked = False
                                    End If
                                    _uscDrawTools.txtDiagonal.Text = Mathe.FormatToInputString(AS_FunktionsManger.PlateProperties.DiagonalOffset)
                                End If
                                _uscDrawTools.txtDrawInput.Visible = False
                                _uscDrawTools.cmdZeichnen.Visible = True

                                If AS_Static.DrawInputOnScreen Then

                                    _uscDrawTools.Size = New System.Drawing.Size(87, 89)
                                    If pSetPosition Then
                                        SetFrmToolPosition()
                                    End If
                                    _uscDrawTools.lblDraw.Text = AS_MultiLing.Text("Zeichnen", 9, " Versatz", "", "")
                                    _uscDrawTools.pnlDiagonal.Location = New Point(0, 17)

                                    _uscDrawTools.pnlDiagonal.Size = New System.Drawing.Size(87, 70)
                                    _uscDrawTools.cmdDiagonal.Location = New Point(6, 45)
                                Else

                                    _frmMain.splZeichnen.SplitterDistance = 110
                                    _uscDrawTools.lblDraw.Text = AS_MultiLing.Text("Zeichnen", 15, "-Zeichnen- Endpunktversatz", "", "")
                                    _uscDrawTools.pnlDiagonal.Location = New Point(0, 50)

                                    _uscDrawTools.pnlDiagonal.Size = New System.Drawing.Size(160, 70)
                                    _uscDrawTools.cmdDiagonal.Location = New Point(85, 20)
                                End If

                                _uscDrawTools.pnlDiagonal.Visible = True
                                _uscDrawTools.pnlDrawInput.Visible = False
                                _uscDrawTools.pnlDrawWinkel.Visible = False
                                _uscDrawTools.pnlAchse.Visible = False

                                If pClearText Then
                                    _uscDrawTools.txtDrawInput.Clear()
                                    _uscDrawTools.txtAchseZ.Clear()
                                End If
                            Else

                                If AS_Static.DrawInputOnScreen Then
                                    pZeichnenFormIsVisible = False
                                Else
                                    _uscDrawTools.lblDraw.Text = AS_MultiLing.Text("Zeichnen", 13, "-Zeichnen- Punkte Verbinden", "", "")
                                    _uscDrawTools.pnlDiagonal.Visible = False
                                    _uscDrawTools.pnlDrawInput.Visible = False
                                    _uscDrawTools.pnlDrawWinkel.Visible = False
                                    _uscDrawTools.pnlAchse.Visible = False
                                    _frmMain.splZeichnen.SplitterDistance = 110
                                End If
                            End If
                        Else

                            ' The size is set before SetFrmToolPosition because that method
                            ' centres the control using its current width and height.
                            If AS_Static.DrawInputOnScreen Then
                                _uscDrawTools.Size = New System.Drawing.Size(60, 42)

                                If pSetPosition Then
                                    SetFrmToolPosition()
                                End If

                                ' A Rechteck that is not being moved shows the draw button instead
                                ' of the length box; in every other case a length is typed.
                                If AS_FunktionsManger.DrawType = AS_FunktionsManger.AS_DrawType.Rechteck AndAlso Not AS_FunktionsManger.Draw_IsStatusMove Then
                                    _uscDrawTools.txtDrawInput.Visible = False
                                    _uscDrawTools.cmdZeichnen.Visible = True
                                    _uscDrawTools.lblDraw.Text = AS_MultiLing.Text("Zeichnen", 8, " Zeichnen", "", "")
                                Else

                                    _uscDrawTools.txtDrawInput.Visible = True
                                    _uscDrawTools.cmdZeichnen.Visible = False
                                    _uscDrawTools.lblDraw.Text = AS_MultiLing.Text("Zeichnen", 6, " Länge", "", "")
                                End If

                                _uscDrawTools.pnlDrawInput.Location = New Point(0, 17)

                            Else
                                _frmMain.splZeichnen.SplitterDistance = 110
                                If AS_FunktionsManger.DrawType = AS_FunktionsManger.AS_DrawType.Rechteck AndAlso Not AS_FunktionsManger.Draw_IsStatusMove Then
                                    _uscDrawTools.txtDrawInput.Visible = False
                                    _uscDrawTools.cmdZeichnen.Visible = True
                                    _uscDrawTools.lblDraw.Text = AS_MultiLing.Text("Zeichnen", 11, "-Zeichnen- Zeichnen", "", "")
                                Else
                                    _uscDrawTools.cmdZeichnen.Visible = False
                                    _uscDrawTools.txtDrawInput.Visible = True
                                    If AS_FunktionsManger.Draw_IsStatusMove Then
                                        _uscDrawTools.lblDraw.Text = AS_MultiLing.Text("Zeichnen", 14, "-Zeichnen- Verschieben", "", "")
                                    Else
                                        _uscDrawTools.lblDraw.Text = AS_MultiLing.Text("Zeichnen", 12, "-Zeichnen- Länge", "", "")
                                    End If
                                End If

                                _uscDrawTools.pnlDrawInput.Location = New Point(10, 50)
                            End If

                            _uscDrawTools.pnlDiagonal.Visible = False
                            _uscDrawTools.pnlDrawInput.Visible = True
                            _uscDrawTools.pnlDrawWinkel.Visible = False
                            _uscDrawTools.pnlAchse.Visible = False

                            If pClearText Then
                                _uscDrawTools.txtDrawInput.Clear()
                                _uscDrawTools.txtAchseZ.Clear()
                            End If

                        End If

                    Case AS_FunktionsManger.AS_DrawStatus.Angle
                        If AS_Static.DrawInputOnScreen Then
                            _uscDrawTools.lblDraw.Text = AS_MultiLing.Text("Zeichnen", 7, " Winkel", "", "")
                            _uscDrawTools.Size = New System.Drawing.Size(122, 67)
                            If pSetPosition Then
                                SetFrmToolPosition()
                            End If
                            _uscDrawTools.pnlDrawWinkel.Location = New Point(0, 17)
                        Else
                            _frmMain.splZeichnen.SplitterDistance = 110
                            _uscDrawTools.lblDraw.Text = AS_MultiLing.Text("Zeichnen", 10, "-Zeichnen- Winkel", "", "")
                            _uscDrawTools.pnlDrawWinkel.Location = New Point(0, 50)
                        End If

                        _uscDrawTools.pnlDiagonal.Visible = False
                        _uscDrawTools.pnlDrawInput.Visible = False
                        _uscDrawTools.pnlDrawWinkel.Visible = True
                        _uscDrawTools.pnlAchse.Visible = False
                        _uscDrawTools.lblWinkelShow.Text = Mathe.ConvertScaledToString(_DrawEngine.Angle, 1, 2, 1) & "°"
                        _uscDrawTools.chkWinkel.Checked = False

                        If pClearText Then
                            _uscDrawTools.txtWinkel.Clear()
                        End If

                End Select

                ' Focus follows what is visible. When the draw button replaces the text box, it
                ' gets the focus, except for the Text function, where a field in the graphic panel
                ' gets it first if it can. Otherwise the length or angle text box gets it, and
                ' nothing takes focus for the Z panel here.
                If pZeichnenFormIsVisible Then
                    _uscDrawTools.Visible = True
                    If _uscDrawTools.pnlDrawInput.Visible Then
                        If _uscDrawTools.cmdZeichnen.Visible Then

                            If AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Text Then
                                If Not SetInputFocus() Then
                                    _uscDrawTools.cmdZeichnen.Focus()
                                End If
                            Else
                                _uscDrawTools.cmdZeichnen.Focus()
                            End If
                        Else

                            If _uscDrawTools.txtDrawInput.Visible Then
                                _uscDrawTools.txtDrawInput.Focus()
                            End If
                        End If
                    ElseIf _uscDrawTools.pnlDrawWinkel.Visible Then
                        If _uscDrawTools.txtWinkel.Visible Then
                            _uscDrawTools.txtWinkel.Focus()
                        End If
                    ElseIf _uscDrawTools.pnlAchse.Visible Then

                    End If
                Else
                    _uscDrawTools.Visible = False
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Always returns (0, 0).
    ''' </summary>
    Public Function GetPanelLocation() As Point
        Return New Point(0, 0)
    End Function
#End Region

    ''' <summary>
    ''' Routes events from the designer controls of the side panel. For the graphic functions the
    ''' panel applies the change first; then, while the drawing control is visible, the engine is
    ''' called and the view is repainted only when the engine reports a model change. For the
    ''' Element function the element panel applies the change itself and receives the engine
    ''' directly.
    ''' </summary>
    Public Sub EventHandler_ControlDesigner(ByVal pType As AS_EventType, ByVal pID As Integer, ByVal pValue As Double)
        Select Case AS_FunktionsManger.Funktion
            Case AS_FunktionsManger.AS_Funktion.Platte,
                AS_FunktionsManger.AS_Funktion.Stab,
                AS_FunktionsManger.AS_Funktion.Text,
                AS_FunktionsManger.AS_Funktion.Kreis, AS_FunktionsManger.AS_Funktion.Bogen, AS_FunktionsManger.AS_Funktion.Ellipsebogen
                If _uscDrawGraphic IsNot Nothing Then
                    Select Case pType
                        Case AS_EventType.TextChanged
                            _uscDrawGraphic.ControlDesigner_Text_Changed(pID, pValue)
                            If _uscDrawing.Visible Then

                                Dim pModelNeedsUpdate As Boolean = False
                                Dim pUpdateMenu As Boolean = False
                                Dim pDrawIsNeeded As Boolean = False
                                Dim pResult As Byte = 0
                                Dim pSetFunctionForm As Boolean = False

                                ' Sender 0, empty text and key value -2 are passed to the engine;
                                ' only its model flag is used afterwards, so tool forms and side
                                ' panels are not refreshed by this call.
                                If _DrawEngine.KeyOrButtonInput(0, "", -2, pModelNeedsUpdate, pDrawIsNeeded, pUpdateMenu, pResult, pSetFunctionForm) Then
                                    If pModelNeedsUpdate Then
                                        _uscDrawing.Display()
                                    End If
                                End If
                            End If

                        Case AS_EventType.SelectedItemChanged
                            _uscDrawGraphic.ControlDesigner_SelectedItemChanged(pID, CInt(pValue))
                            Dim pSetFormIsVisible As Boolean = False
                            ' A selection change reaches the engine only for the Text function and
                            ' item IDs 6 and 7; otherwise only the panel's own handler runs.
                            Select Case AS_FunktionsManger.Funktion
                                Case AS_FunktionsManger.AS_Funktion.Text
                                    Select Case pID
                                        Case 6, 7
                                            pSetFormIsVisible = True
                                    End Select

                            End Select
                            If pSetFormIsVisible AndAlso _uscDrawing.Visible Then

                                Dim pModelNeedsUpdate As Boolean = False
                                Dim pUpdateMenu As Boolean = False
                                Dim pDrawIsNeeded As Boolean = False
                                Dim pResult As Byte = 0
                                Dim pSetFunctionForm As Boolean = False

                                If _DrawEngine.KeyOrButtonInput(0, "", -2, pModelNeedsUpdate, pDrawIsNeeded, pUpdateMenu, pResult, pSetFunctionForm) Then
                                    If pModelNeedsUpdate Then
                                        _uscDrawing.Display()
                                    End If
                                End If
                            End If


                        ' Enter starts the graphic display once. If no graphic input field took
                        ' the focus and the display had not started, it is marked started and
                        ' Update runs with pSetFunctionForm False and the other three True: the
                        ' side panel is refreshed and the tools placed, the tools are recomputed
                        ' and laid out, and the view is repainted.
                        Case AS_EventType.KeyEnter

                            If Not SetBeginInputFocus() Then
                                If Not AS_FunktionsManger.GraficDisplayHasStarted Then

                                    AS_FunktionsManger.GraficDisplayHasStarted = True

                                    Dim pModelNeedsUpdate As Boolean = True
                                    Dim pUpdateMenu As Boolean = True
                                    Dim pDrawIsNeeded As Boolean = True
                                    Dim pSetFunctionForm As Boolean = False

                                    Update(pSetFunctionForm, pUpdateMenu, pDrawIsNeeded, pModelNeedsUpdate)
                                End If
                            End If
                        Case AS_EventType.CheckChanged
                            _uscDrawGraphic.ControlDesigner_Check_Changed(pID, pValue)
                            Dim pModelNeedsUpdate As Boolean = False
                            Dim pUpdateMenu As Boolean = False
                            Dim pDrawIsNeeded As Boolean = False
                            Dim pResult As Byte = 0
                            Dim pSetFunctionForm As Boolean = False

                            If _DrawEngine.KeyOrButtonInput(0, "", -2, pModelNeedsUpdate, pDrawIsNeeded, pUpdateMenu, pResult, pSetFunctionForm) Then
                                If pModelNeedsUpdate Then
                                    _uscDrawing.Display()
                                End If
                            End If

                        Case AS_EventType.RadioChanged
                            _uscDrawGraphic.ControlDesigner_Radio_Changed(pID, pValue)
                            Dim pModelNeedsUpdate As Boolean = False
                            Dim pUpdateMenu As Boolean = False
                            Dim pDrawIsNeeded As Boolean = False
                            Dim pResult As Byte = 0
                            Dim pSetFunctionForm As Boolean = False

                            If _DrawEngine.KeyOrButtonInput(0, "", -2, pModelNeedsUpdate, pDrawIsNeeded, pUpdateMenu, pResult, pSetFunctionForm) Then
                                If pModelNeedsUpdate Then
                                    _uscDrawing.Display()
                                End If
                            End If

                        ' A flat radio change starts the function's input over:
                        ' GraficDisplayHasStarted is cleared before Update, so Update rebuilds the
                        ' side panels and runs its start-of-display step again, which either
                        ' focuses a graphic field or shows the drawing tools.
                        Case AS_EventType.RadioFlatChanged

                            _uscDrawGraphic.ControlDesigner_RadioFlat_Changed(pID, pValue)

                            AS_FunktionsManger.GraficDisplayHasStarted = False
                            Update(True, False, True, True)

                    End Select
                End If

            Case AS_FunktionsManger.AS_Funktion.Element
                If _uscElement IsNot Nothing Then
                    Dim pModelNeedsUpdate As Boolean = False
                    Dim pUpdateMenu As Boolean = False
                    Dim pFunctionEnded As Boolean = False

                    Select Case pType
                        ' ButtonClicked and TextChanged both go to the panel's button handler, but
                        ' only a click continues to Update, where pFunctionEnded refreshes the
                        ' side panel, pUpdateMenu recomputes the tools and pModelNeedsUpdate
                        ' repaints once more.
                        Case AS_EventType.ButtonClicked
                            _uscElement.ControlDesigner_Button_Clicked(pID, pModelNeedsUpdate, pUpdateMenu, pFunctionEnded, _DrawEngine)
                            If pModelNeedsUpdate Then
                                _uscDrawing.Display()
                            End If
                            If pFunctionEnded Then
                                _uscElement.UpdateControls()
                            End If

                            Update(False, pFunctionEnded, pUpdateMenu, pModelNeedsUpdate)

                        Case AS_EventType.TextChanged
                            _uscElement.ControlDesigner_Button_Clicked(pID, pModelNeedsUpdate, pUpdateMenu, pFunctionEnded, _DrawEngine)
                            If pModelNeedsUpdate Then
                                _uscDrawing.Display()
                            End If
                            If pFunctionEnded Then
                                _uscElement.UpdateControls()
                            End If
                        Case AS_EventType.SelectedItemChanged
                            _uscElement.ControlDesigner_SelectedItemChanged(pID, pValue)
                        ' Enter and check changes have no effect in the element panel.
                        Case AS_EventType.KeyEnter

                        Case AS_EventType.CheckChanged

                        Case AS_EventType.RadioChanged

                            ' Radio and flat-radio changes hand the engine to the element panel,
                            ' which reports whether the view needs repainting.
                            _uscElement.ControlDesigner_Radio_Changed(pID, pValue, pModelNeedsUpdate, _DrawEngine)
                            If pModelNeedsUpdate Then
                                _uscDrawing.Display()
                            End If

                        Case AS_EventType.RadioFlatChanged
                            _uscElement.ControlDesigner_RadioFlat_Changed(pID, pValue, pModelNeedsUpdate, _DrawEngine)
                            If pModelNeedsUpdate Then
                                _uscDrawing.Display()
                            End If

                    End Select
                End If
        End Select
    End Sub

    ''' <summary>
    ''' String-array overload, handled only for the Text function: a text change carrying several
    ''' values is applied to the graphic panel, then checked by the engine as in the numeric
    ''' overload.
    ''' </summary>
    Public Sub EventHandler_ControlDesigner(ByVal pType As AS_EventType, ByVal pID As Integer, ByVal pValues As String())
        Select Case AS_FunktionsManger.Funktion
            Case AS_FunktionsManger.AS_Funktion.Text
                If _uscDrawGraphic IsNot Nothing Then
                    Select Case pType
                        Case AS_EventType.TextChanged
                            _uscDrawGraphic.ControlDesigner_Text_Changed(pID, pValues)
                            If _uscDrawing.Visible Then

                                Dim pModelNeedsUpdate As Boolean = False
                                Dim pUpdateMenu As Boolean = False
                                Dim pDrawIsNeeded As Boolean = False
                                Dim pResult As Byte = 0
                                Dim pSetFunctionForm As Boolean = False

                                If _DrawEngine.KeyOrButtonInput(0, "", -2, pModelNeedsUpdate, pDrawIsNeeded, pUpdateMenu, pResult, pSetFunctionForm) Then
                                    If pModelNeedsUpdate Then
                                        _uscDrawing.Display()
                                    End If

                                End If
                            End If
                    End Select
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Panel overload for the Text function. A click passes its position, size and Graphics to the
    ''' graphic panel and then asks the engine to check for a model change; a paint request only
    ''' forwards the Graphics to the panel and never calls the engine.
    ''' </summary>
    Public Sub EventHandler_ControlDesigner(ByVal pType As AS_EventType, ByVal pID As Integer, ByVal pX As Double, ByVal pY As Double, ByVal pWidth As Double, ByVal pHeight As Double, ByVal g As Graphics)
        Select Case AS_FunktionsManger.Funktion
            Case AS_FunktionsManger.AS_Funktion.Text
                If _uscDrawGraphic IsNot Nothing Then
                    Select Case pType
                        Case AS_EventType.PanelClicked
                            _uscDrawGraphic.ControlDesigner_Panel_Clicked(pID, pX, pY, pWidth, pHeight, g)
                            If _uscDrawing.Visible Then

                                Dim pModelNeedsUpdate As Boolean = False
                                Dim pUpdateMenu As Boolean = False
                                Dim pDrawIsNeeded As Boolean = False
                                Dim pResult As Byte = 0
                                Dim pSetFunctionForm As Boolean = False

                                If _DrawEngine.KeyOrButtonInput(0, "", -2, pModelNeedsUpdate, pDrawIsNeeded, pUpdateMenu, pResult, pSetFunctionForm) Then
                                    If pModelNeedsUpdate Then
                                        _uscDrawing.Display()
                                    End If
                                End If
                            End If
                        Case AS_EventType.PanelPaint
                            _uscDrawGraphic.ControlDesigner_Panel_Paint(pID, pWidth, pHeight, g)
                    End Select
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Returns True only in Draw mode for Platte, Stab, Kreis, Bogen and Ellipsebogen, when the
    ''' graphic panel exists and its SetFocus succeeds; the floating tools are then hidden while the
    ''' panel holds the focus. Text is left to SetInputFocus.
    ''' </summary>
    Public Function SetBeginInputFocus() As Boolean
        Select Case AS_FunktionsManger.FunktionType

            Case AS_FunktionsManger.AS_FunktionType.NonGraphic

            Case AS_FunktionsManger.AS_FunktionType.Draw
                Select Case AS_FunktionsManger.Funktion
                    Case AS_FunktionsManger.AS_Funktion.Platte,
                        AS_FunktionsManger.AS_Funktion.Stab,
                        AS_FunktionsManger.AS_Funktion.Kreis, AS_FunktionsManger.AS_Funktion.Bogen, AS_FunktionsManger.AS_Funktion.Ellipsebogen

                        If _uscDrawGraphic IsNot Nothing AndAlso _uscDrawGraphic.SetFocus Then
                            _uscDrawTools.Visible = False
                            Return True
                        End If

                End Select

        End Select
        Return False
    End Function

    ''' <summary>
    ''' Counterpart of SetBeginInputFocus for the Text function only. It leaves the floating tools
    ''' as they are, since UpdateDrawForms calls it while showing them.
    ''' </summary>
    Public Function SetInputFocus() As Boolean
        Select Case AS_FunktionsManger.FunktionType

            Case AS_FunktionsManger.AS_FunktionType.NonGraphic

            Case AS_FunktionsManger.AS_FunktionType.Draw
                Select Case AS_FunktionsManger.Funktion
                    Case AS_FunktionsManger.AS_Funktion.Text
                        If _uscDrawGraphic IsNot Nothing AndAlso _uscDrawGraphic.SetFocus Then
                            Return True
                        End If

                End Select

        End Select
        Return False
    End Function

    ''' <summary>
    ''' Rebuilds the model with UpdateModel(True) and repaints, without touching panels or tools.
    ''' </summary>
    Public Sub SetLayers()
        _DrawEngine.ModelSpace.UpdateModel(True)
        _uscDrawing.Display()
    End Sub

    ''' <summary>
    ''' Sender type 1 ends a running Element function in the model, and the three flags it reports
    ''' drive Update by position: pUpdateDraw refreshes the side panel, pUpdateKreuzKoord recomputes
    ''' the tools and pModelNeedsUpdate repaints. Sender 0, any other value or another function
    ''' leave all flags False, so the Update call does nothing.
    ''' </summary>
    Public Sub HandleCloseClicked(ByVal pSenderTyp As Integer)
        Dim pUpdateDraw As Boolean = False
        Dim pUpdateKreuzKoord As Boolean = False
        Dim pModelNeedsUpdate As Boolean = False

        Select Case pSenderTyp
            Case 0
            Case 1
                Select Case AS_FunktionsManger.Funktion
                    Case AS_FunktionsManger.AS_Funktion.Element
                        AS_Element.EndFunction(_DrawEngine.ModelSpace, pUpdateDraw, pUpdateKreuzKoord, pModelNeedsUpdate)
                End Select
        End Select

        Update(False, pUpdateDraw, pUpdateKreuzKoord, pModelNeedsUpdate)
    End Sub

    ''' <summary>
    ''' Central refresh step. pSetFunctionForm rebuilds the side panels and takes precedence over
    ''' pUpdateFunctionForm, which only refreshes them and moves the floating tools. pUpdateZeichnen
    ''' runs the engine's FunctionDraw(False) and then rebuilds tool forms and icons. pUpdateDisplay
    ''' repaints the view last, so it shows every earlier change.
    ''' </summary>
    Public Sub Update(ByVal pSetFunctionForm As Boolean, ByVal pUpdateFunctionForm As Boolean, ByVal pUpdateZeichnen As Boolean, ByVal pUpdateDisplay As Boolean)
        Dim pSetText As Boolean = True
        If pSetFunctionForm Then
            SetFunctionForms()
            ' On the first rebuild after a start, the graphic panel gets a chance to take the
            ' focus. If it does, the display stays not started and pSetText stays False, so the
            ' UpdateDrawForms below does not bring the hidden tools back. If it does not, the
            ' display is marked started and the tools are shown and placed at once.
            If Not AS_FunktionsManger.GraficDisplayHasStarted Then

                pSetText = False
                If Not SetBeginInputFocus() Then
                    AS_FunktionsManger.GraficDisplayHasStarted = True
                    UpdateDrawForms(True, False)
                    SetFrmToolPosition()

                End If
            End If
        ElseIf pUpdateFunctionForm Then
            UpdateFunctionForm()
            SetFrmToolPosition()
        End If

        ' FunctionDraw runs before UpdateDrawForms and UpdateDrawIcons2, so the tool forms and
        ' icons are built after the engine's draw step.
        If pUpdateZeichnen Then
            _DrawEngine.FunctionDraw(False)
            If pSetText Then
                UpdateDrawForms(True, False)
            End If
            UpdateDrawIcons2()
        End If

        If pUpdateDisplay Then _uscDrawing.Display()
    End Sub

    ''' <summary>
    ''' Kinds of designer-control events passed to the EventHandler_ControlDesigner overloads; the
    ''' values follow declaration order, from ButtonClicked = 0 to PanelPaint = 8.
    ''' </summary>
    Public Enum AS_EventType As Integer

        ButtonClicked

        TextChanged

        SelectedItemChanged

        KeyEnter

        CheckChanged

        RadioChanged

        RadioFlatChanged

        PanelClicked

        PanelPaint


    End Enum

End Class
