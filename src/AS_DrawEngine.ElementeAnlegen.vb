' Turns the current drawing input into model entities, either as a throwaway preview or as a
' committed entity. The entity kinds are moves, lines, Stab, Platte, rectangles, circles and text.
' CreateEntity picks the creator from AS_FunktionsManger.DrawType and Funktion and passes its
' update flags by reference; each creator then branches on pIsPreview. Preview paths append
' vertices to the shared GL preview buffer, except text, which goes to _ModelView.TextPreview;
' commit paths resolve a coordinate system through ModelSpace.GetkoordinatenIndex, build the
' entity, add it under ModelSpace.CurrID, refit the view and empty the preview buffer. Only after
' a committed pass does CreateEntity rebuild the model and the current plan, driven by the flags
' the creator raised. The circle, text and Stab creators overwrite the shared
' AS_FunktionsManger.GraphicProperties on their calls, so it holds whatever the last of them
' wrote.
Option Strict Off
Option Explicit On


Imports Microsoft.VisualBasic
Imports Tao.OpenGl
Imports System.Math
Imports System


Partial Public Class AS_DrawEngine

    ''' <summary>
    ''' Dispatches one creation request and, for previews, may regenerate once into an enlarged
    ''' vertex buffer. The creators mostly raise the pUpdate* flags to True, but CreateText can also
    ''' set pUpdateFunktionForm to False. updateModel and updateCurrPlan stay local and are only
    ''' acted on after a commit.
    ''' </summary>
    Private Sub CreateEntity(ByVal pIsPreview As Boolean, _
                        ByVal pIsMousePreview As Boolean, _
                        ByVal pEndpoint As AS_Point2d, _
                        ByVal pVektor As AS_Vector2d, _
                        ByVal pTargetVektor As AS_Vector2d, _
                        ByRef pUpdateZeichnen As Boolean, _
                        ByRef pUpdatePosition As Boolean, _
                        ByRef pUpdateDisplay As Boolean, _
                        ByRef pUpdateFunktionForm As Boolean, _
                        ByVal pIsInOppositDirection As Boolean)

        ' Filled by reference by whichever creator runs; only commit paths set them to True.
        Dim updateModel As Boolean = False
        Dim updateCurrPlan As Boolean = False

        ' True only while the model has no entities yet; it goes to UpdateModel and, as
        ' refresh_glModel, to every creator, which hands Not refresh_glModel to the entity
        ' constructors.
        Dim ModelExtend As Boolean = False
        If ModelSpace.EntitiesCount = 0 Then ModelExtend = True 'nur bei erstem Element

        ' ReSet_ListEnabled runs before every creation except the one that adds the model's first
        ' entity.
        If Not ModelExtend Then ReSet_ListEnabled()


        ' At most two passes; the second happens only when a preview left the buffer within 10
        ' entries of its allocated size.
        For loopI As Integer = 0 To 1 'bei nicht Krumlinigen wie Text, Stab, Platte, Kreis und Rechteck wichtig
            ' A DrawType/Funktion combination that matches no Case creates nothing and leaves
            ' every flag untouched.
            Select Case AS_FunktionsManger.DrawType
                Case AS_FunktionsManger.AS_DrawType.Line
                    Select Case AS_FunktionsManger.Funktion
                        Case AS_FunktionsManger.AS_Funktion.Element
                            ' Moving is the only creator that receives pIsInOppositDirection, and
                            ' it gets pUpdateFunktionForm ahead of the three display flags.
                            CreateMove(pIsPreview, _
                                       pIsMousePreview, _
                                       pEndpoint, _
                                       pVektor, _
                                       pTargetVektor, _
                                       pUpdateFunktionForm, _
                                       pUpdateZeichnen, _
                                       pUpdatePosition, _
                                       pUpdateDisplay, _
                                       updateModel, _
                                       updateCurrPlan, _
                                       ModelExtend, _
                                       pIsInOppositDirection)

                        Case AS_FunktionsManger.AS_Funktion.Linie
                            ' CreateEntity's pUpdateZeichnen lands in the slot each creator calls
                            ' pUpdateControls, followed by the position and display flags.
                            CreateLine(pIsPreview, _
                                       pIsMousePreview, _
                                       pEndpoint, _
                                       pVektor, _
                                       pTargetVektor, _
                                       pUpdateZeichnen, _
                                       pUpdatePosition, _
                                       pUpdateDisplay, _
                                       updateModel, _
                                       updateCurrPlan, _
                                       ModelExtend)
                    End Select

                Case AS_FunktionsManger.AS_DrawType.Bauteil
                    Select Case AS_FunktionsManger.Funktion
                        Case AS_FunktionsManger.AS_Funktion.Stab
                            CreateStab(pIsPreview, _
                                       pIsMousePreview, _
                                       pEndpoint, _
                                       pVektor, _
                                       pTargetVektor, _
                                       pUpdateZeichnen, _
                                       pUpdatePosition, _
                                       pUpdateDisplay, _
                                       updateModel, _
                                       updateCurrPlan, _
                                       ModelExtend)

                        Case AS_FunktionsManger.AS_Funktion.Platte
                            CreatePlatte(pIsPreview, _
                                         pIsMousePreview, _
                                         pEndpoint, _
                                         pVektor, _
                                         pTargetVektor, _
                                         pUpdateZeichnen, _
                                         pUpdatePosition, _
                                         pUpdateDisplay, _
                                         updateModel, _
                                         updateCurrPlan, _
                                         ModelExtend)
                    End Select

                Case AS_FunktionsManger.AS_DrawType.Primitive
                    Select Case AS_FunktionsManger.Funktion
                        Case AS_FunktionsManger.AS_Funktion.Rechteck
                            CreateRechteck(pIsPreview, _
                                           pIsMousePreview, _
                                           pEndpoint, _
                                           pVektor, _
                                           pTargetVektor, _
                                           pUpdateZeichnen, _
                                           pUpdatePosition, _
                                           pUpdateDisplay, _
                                           updateModel, _
                                           updateCurrPlan, _
                                           ModelExtend)

                        Case AS_FunktionsManger.AS_Funktion.Kreis
                            CreateCircle(pIsPreview, _
                                         pIsMousePreview, _
                                         pEndpoint, _
                                         pVektor, _
                                         pTargetVektor, _
                                         pUpdateZeichnen, _
                                         pUpdatePosition, _
                                         pUpdateDisplay, _
                                         updateModel, _
                                         updateCurrPlan, _
                                         ModelExtend)

                        ' Text is the only primitive whose creator can change pUpdateFunktionForm.
                        Case AS_FunktionsManger.AS_Funktion.Text
                            CreateText(pIsPreview, _
                                       pIsMousePreview, _
                                       pEndpoint, _
                                       pVektor, _
                                       pTargetVektor, _
                                       pUpdateZeichnen, _
                                       pUpdatePosition, _
                                       pUpdateDisplay, _
                                       updateModel, _
                                       updateCurrPlan, _
                                       ModelExtend, _
                                       pUpdateFunktionForm)

                    End Select

            End Select

            ' When a preview has filled the buffer to within 10 entries of
            ' glPreviewVertexesDimCount, the buffer is enlarged, the count reset and the whole
            ' preview generated again in the next pass. Example: DimCount 1000 and count 995
            ' trigger the regrowth; count 980 keeps the first pass. The loop ends after the second
            ' pass whatever the count.
            If pIsPreview Then
                If glPreviewVertexesCount > glPreviewVertexesDimCount - 10 Then
                    glPreviewVertexesReDim()
                    ' With the count back at 0, the creators write their header vertices again on
                    ' the second pass.
                    glPreviewVertexesCount = 0
                Else
                    Exit For
                End If
            Else
                ' A commit needs no retry, so it always takes one pass.
                Exit For
            End If

        Next

        ' Previews never rebuild the model or the current plan.
        If pIsPreview Then Exit Sub

        ' UpdateModel receives ModelExtend, which is True only when this commit added the model's
        ' first entity.
        If updateModel Then ModelSpace.UpdateModel(ModelExtend)
        If updateCurrPlan Then SetCurrPlan(True)

    End Sub

    ''' <summary>
    ''' Builds a circle or arc from KreisProperties, oriented by pVektor. A preview traces its
    ''' points into the GL buffer; a commit places it in the resolved coordinate system and adds it
    ''' to the model.
    ''' </summary>
    Public Sub CreateCircle(ByVal pIsPreview As Boolean, _
                            ByVal pIsMousePreview As Boolean, _
                            ByVal pEndpoint As AS_Point2d, _
                            ByVal pVektor As AS_Vector2d, _
                            ByVal pTargetVektor As AS_Vector2d, _
                           ByRef pUpdateControls As Boolean, _
                           ByRef pUpdatePosition As Boolean, _
                           ByRef pUpdateDisplay As Boolean, _
                           ByRef updateModel As Boolean, _
                           ByRef updateCurrPlan As Boolean, _
                           ByRef refresh_glModel As Boolean)


        ' These assignments run before either branch, so preview and commit both use the circle's
        ' line style, the current _CurrGeschossIndex and the active layer.
        AS_FunktionsManger.GraphicProperties.Geschoss = _CurrGeschossIndex
        AS_FunktionsManger.GraphicProperties.LineQbColor = AS_FunktionsManger.KreisProperties.Graphics.LineQbColor
        AS_FunktionsManger.GraphicProperties.LineWidth = AS_FunktionsManger.KreisProperties.Graphics.LineWidth
        AS_FunktionsManger.GraphicProperties.LineStiple = AS_FunktionsManger.KreisProperties.Graphics.LineStiple
        AS_FunktionsManger.GraphicProperties.LayerID = ModelSpace.AktiveLayerID
        AS_FunktionsManger.GraphicProperties.IsVisible = True

        If pIsPreview Then
            Dim newCircle3D As AS_Circle3D

            ' The preview circle uses coordinate index 0, zero offsets, _CurrKreuzCoord itself as
            ' its frame and False as the last argument. The committed one instead uses the
            ' resolved index, the offsets, the Ebene entry and Not refresh_glModel.
            newCircle3D = New AS_Circle3D(ModelSpace.CurrID, _
                                           0, _
                                           0, _
                                           0, _
                                           0, _
                                           0, _
                                           AS_FunktionsManger.KreisProperties.Radius, _
                                           AS_FunktionsManger.KreisProperties.Radius2, _
                                           AS_FunktionsManger.KreisProperties.LinesCount, _
                                           pVektor.X, _
                                           pVektor.Y, _
                                           AS_FunktionsManger.KreisProperties.StartAngle, _
                                           AS_FunktionsManger.KreisProperties.EndAngle, _
                                       CType(AS_FunktionsManger.KreisProperties.Type, AS_Circle3D.AS_CircleType), _
                                           AS_FunktionsManger.GraphicProperties, _
                                           _CurrKreuzCoord, _
                                           False)


            Dim vertexes(,) As Double = Nothing
            Dim NOVertexes As Integer
            ' GetPoints3D fills vertexes, which is read here from row 1 to NOVertexes, with
            ' columns 0 to 2 as X, Y and Z.
            newCircle3D.GetPoints3D(vertexes, NOVertexes, _CurrKreuzCoord, False)

            ' The header is written only when the buffer in use is still empty. Mouse previews are
            ' checked against the mouse-preview count and other previews against the plain count,
            ' so shapes appended to one buffer share a single header. Code 4 carries the preview
            ' colour's RGB components.
            If (glMousePreviewVertexesCount = 0 AndAlso pIsMousePreview = True) OrElse _
               (glPreviewVertexesCount = 0 AndAlso Not pIsMousePreview) Then
                'start vertexe für mouse preview
                glPreviewVertex_Add(5, 1.51, 0, 0)
                glPreviewVertex_Add(4, PreviewColor.R, PreviewColor.G, PreviewColor.B)

            End If

            ' The first point gets code 0, inner points code 1 and the last point code 2. Example:
            ' NOVertexes = 4 gives codes 0, 1, 1, 2. With a single point only code 0 is written,
            ' because the first branch wins; with zero points nothing is added.
            For vertCounter As Integer = 1 To NOVertexes
                If vertCounter = 1 Then
                    glPreviewVertex_Add(0, vertexes(vertCounter, 0), vertexes(vertCounter, 1), vertexes(vertCounter, 2)) 'Line Start-punkte

                ElseIf vertCounter = NOVertexes Then
                    glPreviewVertex_Add(2, vertexes(vertCounter, 0), vertexes(vertCounter, 1), vertexes(vertCounter, 2))

                Else
                    glPreviewVertex_Add(1, vertexes(vertCounter, 0), vertexes(vertCounter, 1), vertexes(vertCounter, 2)) 'Line Mitte-punkte
                End If

            Next

            ' A preview only asks for a redraw; the model and plan flags stay False.
            pUpdateDisplay = True

        Else '--------------------------------------------------------------------------------


            Dim CoordinatenSystemIndex As Integer
            Dim OffsetX As Double
            Dim OffsetY As Double
            Dim Koordinatensystem As AS_CoordinatenSystem

            OffsetX = 0
            OffsetY = 0
            ' GetkoordinatenIndex returns the coordinate-system index for the current cross and
            ' writes the cross's offsets within it into OffsetX and OffsetY by reference.
            CoordinatenSystemIndex = ModelSpace.GetkoordinatenIndex(_CurrKreuzCoord, OffsetX, OffsetY) 'holt für anschluß usw. Koordinatensystem ID

            Koordinatensystem = ModelSpace.Ebene(CoordinatenSystemIndex)

            Dim newCircle3D = New AS_Circle3D(ModelSpace.CurrID, _
                                              CoordinatenSystemIndex, _
                                              OffsetX, _
                                              OffsetY, _
                                              0, _
                                              0, _
                                              AS_FunktionsManger.KreisProperties.Radius, _
                                              AS_FunktionsManger.KreisProperties.Radius2, _
                                              AS_FunktionsManger.KreisProperties.LinesCount, _
                                              pVektor.X, _
                                              pVektor.Y, _
                                              AS_FunktionsManger.KreisProperties.StartAngle, _
                                              AS_FunktionsManger.KreisProperties.EndAngle, _
                                              CType(AS_FunktionsManger.KreisProperties.Type, AS_Circle3D.AS_CircleType), _
                                              AS_FunktionsManger.GraphicProperties, _
                                              Koordinatensystem, _
                                               Not refresh_glModel)

            ' The entity is registered under ModelSpace.CurrID together with its bounding box, and
            ' _FileSaveIsDirty is passed along.
            ModelSpace.AddEntity(ModelSpace.CurrID, _
                                newCircle3D, _
                                newCircle3D.BoundingBox, _
                                _FileSaveIsDirty)

            ' These make CreateEntity call UpdateModel and SetCurrPlan(True) after its loop.
            updateModel = True
            updateCurrPlan = True

            ' Refits the view with factor 0.97 and mode 1 without explicit points, whereas
            ' CreateStab passes its four corners.
            _ModelView.ZoomToFit(0.97, ScreenMargin3D, ScreenMarginOrtho, 1, Nothing)

            Draw_IsStatusMove = True
            Draw_IsStatusPunkteVerbinden = False

            ' Emptying the preview buffer makes the next preview write its header vertices again.
            glPreviewVertexesCount = 0

            _CurrDrawLength = 0

            pUpdateControls = True
            pUpdatePosition = True
            pUpdateDisplay = True

        End If

    End Sub

    ''' <summary>
    ''' Builds a multi-line text from TextProperties, rotated to the direction of pVektor. A preview
    ''' hands the text object to _ModelView.TextPreview instead of the vertex buffer; a commit adds
    ''' the text to the model and may clear the entered lines.
    ''' </summary>
    Public Sub CreateText(ByVal pIsPreview As Boolean, _
                           ByVal pIsMousePreview As Boolean, _
                           ByVal pEndpoint As AS_Point2d, _
                           ByVal pVektor As AS_Vector2d, _
                           ByVal pTargetVektor As AS_Vector2d, _
                           ByRef pUpdateControls As Boolean, _
                           ByRef pUpdatePosition As Boolean, _
                           ByRef pUpdateDisplay As Boolean, _
                           ByRef updateModel As Boolean, _
                           ByRef updateCurrPlan As Boolean, _
                           ByRef refresh_glModel As Boolean, _
                           ByRef pUpdateFunktionForm As Boolean)

        AS_FunktionsManger.GraphicProperties.Geschoss = _CurrGeschossIndex
        AS_FunktionsManger.GraphicProperties.LineQbColor = AS_FunktionsManger.TextProperties.Graphics.LineQbColor
        AS_FunktionsManger.GraphicProperties.LineWidth = AS_FunktionsManger.TextProperties.Graphics.LineWidth
        AS_FunktionsManger.GraphicProperties.LineStiple = AS_FunktionsManger.TextProperties.Graphics.LineStiple
        AS_FunktionsManger.GraphicProperties.LayerID = ModelSpace.AktiveLayerID
        AS_FunktionsManger.GraphicProperties.IsVisible = True


        Dim orphos As AS_Text3d.AlighHor = AS_Text3d.AlighHor.Left
        Dim vert As AS_Text3d.AlighVert = AS_Text3d.AlighVert.Top

        ' Alinement indexes a 3×3 grid row by row: Alinement Mod 3 picks Left, Middle or Right,
        ' and Alinement \ 3 picks Top, Middle or Bottom. Example: 5 gives Mod 3 = 2, which is
        ' Right, and \ 3 = 1, which is Middle. Values outside 0 to 8 keep the Left/Top defaults.
        Select Case AS_FunktionsManger.TextProperties.Alinement
            Case 0
                orphos = AS_Text3d.AlighHor.Left
                vert = AS_Text3d.AlighVert.Top
            Case 1
                orphos = AS_Text3d.AlighHor.Middle
                vert = AS_Text3d.AlighVert.Top
            Case 2
                orphos = AS_Text3d.AlighHor.Right
                vert = AS_Text3d.AlighVert.Top
            Case 3
                orphos = AS_Text3d.AlighHor.Left
                vert = AS_Text3d.AlighVert.Middle
            Case 4
                orphos = AS_Text3d.AlighHor.Middle
                vert = AS_Text3d.AlighVert.Middle
            Case 5
                orphos = AS_Text3d.AlighHor.Right
                vert = AS_Text3d.AlighVert.Middle
            Case 6
                orphos = AS_Text3d.AlighHor.Left
                vert = AS_Text3d.AlighVert.Bottom
            Case 7
                orphos = AS_Text3d.AlighHor.Middle
                vert = AS_Text3d.AlighVert.Bottom
            Case 8
                orphos = AS_Text3d.AlighHor.Right
                vert = AS_Text3d.AlighVert.Bottom

        End Select
        Dim slant As Double = 0
        Dim angle As Double = 0

        Dim showTextBox As Boolean = False
        Dim underlinded As Boolean = False
        Dim TypeTrue As AS_Text3d.TextType = AS_Text3d.TextType.Regular

        If AS_FunktionsManger.TextProperties.WithBox Then showTextBox = True
        If AS_FunktionsManger.TextProperties.Underlined Then underlinded = True

        ' Italic is expressed as a slant of 15 rather than as a type, so type 3 combines Bold with
        ' that slant. Unknown values leave regular text with no slant.
        Select Case AS_FunktionsManger.TextProperties.TextType
            Case 0 'gewöhnlich
            Case 1 'fett
                TypeTrue = AS_Text3d.TextType.Bold
            Case 2 'kursiv
                slant = 15
            Case 3 'fett-kursiv
                slant = 15
                TypeTrue = AS_Text3d.TextType.Bold
        End Select

        '------------------------------------------
        angle = Mathe.GetAngle(0, 0, pVektor.X, pVektor.Y)
        ' Eight lines, indices 0 to 7, are copied from TextProperties; any of them may be Nothing.
        Dim textzeile(7) As String

        textzeile(0) = AS_FunktionsManger.TextProperties.TextLines0
        textzeile(1) = AS_FunktionsManger.TextProperties.TextLines1
        textzeile(2) = AS_FunktionsManger.TextProperties.TextLines2
        textzeile(3) = AS_FunktionsManger.TextProperties.TextLines3
        textzeile(4) = AS_FunktionsManger.TextProperties.TextLines4
        textzeile(5) = AS_FunktionsManger.TextProperties.TextLines5
        textzeile(6) = AS_FunktionsManger.TextProperties.TextLines6
        textzeile(7) = AS_FunktionsManger.TextProperties.TextLines7

        ' Only the first line decides. When it is Nothing, neither preview nor commit happens and
        ' no flag changes, so after a commit that cleared the input nothing is drawn until new
        ' text is entered.
        If Not textzeile(0) Is Nothing Then

            If pIsPreview Then
                ' This overrides the colour on the shared GraphicProperties for the preview only.
                ' The next call resets it from TextProperties at the top, so committed text always
                ' gets the TextProperties colour.
                AS_FunktionsManger.GraphicProperties.LineQbColor = 13
                ' The preview uses coordinate index 0, zero offsets and _CurrKreuzCoord as its
                ' frame, and passes True where the committed text passes False.
                Dim textPreview = New AS_Text3d(ModelSpace.CurrID, _
                                        0, _
                                        0, _
                                        0, _
                                        textzeile, _
                                        AS_FunktionsManger.TextProperties.Font,
                                        0, _
                                        0, _
                                        AS_FunktionsManger.TextProperties.Height, _
                                        angle, _
                                        slant, _
                                        underlinded, _
                                        showTextBox, _
                                        TypeTrue, _
                                        AS_FunktionsManger.GraphicProperties, _
                                        orphos, _
                                        vert, _
                                        _CurrKreuzCoord, _
                                        Not refresh_glModel, _
                                        _ModelView, _
                                         True, _
                                        -1)

                ' Text previews are drawn from this property of the model view, not from the GL
                ' preview vertices.
                _ModelView.TextPreview = textPreview

                pUpdateDisplay = True
                ' A text preview leaves the function form unrefreshed.
                pUpdateFunktionForm = False

            Else
                Dim CoordinatenSystemIndex As Integer
                Dim OffsetX As Double
                Dim OffsetY As Double
                Dim Koordinatensystem As AS_CoordinatenSystem

                OffsetX = 0
                OffsetY = 0
                CoordinatenSystemIndex = ModelSpace.GetkoordinatenIndex(_CurrKreuzCoord, OffsetX, OffsetY) 'holt für anschluß usw. Koordinatensystem ID

                Koordinatensystem = ModelSpace.Ebene(CoordinatenSystemIndex)

                Dim newText3d As AS_Text3d = New AS_Text3d(ModelSpace.CurrID, _
                                                           CoordinatenSystemIndex, _
                                                           OffsetX, _
                                                           OffsetY,
                                                           textzeile, _
                                                           AS_FunktionsManger.TextProperties.Font, _
                                                           0, _
                                                           0, _
                                                           AS_FunktionsManger.TextProperties.Height, _
                                                           angle, _
                                                           slant, _
                                                           underlinded, _
                                                           showTextBox, _
                                                           TypeTrue, _
                                                           AS_FunktionsManger.GraphicProperties, _
                                                           orphos, _
                                                           vert, _
                                                           Koordinatensystem, _
                                                           Not refresh_glModel, _
                                                           _ModelView, _
                                                           False, _
                                                           -1)

                ModelSpace.AddEntity(ModelSpace.CurrID, _
                                    newText3d, _
                                    newText3d.BoundingBox, _
                                    _FileSaveIsDirty)

                updateModel = True
                updateCurrPlan = True

                _ModelView.ZoomToFit(0.97, ScreenMargin3D, ScreenMarginOrtho, 1, Nothing)

                Draw_IsStatusMove = True
                Draw_IsStatusPunkteVerbinden = False
                ' Unlike the circle and Stab commits, a text commit also sets Draw_IsStatusFrei.
                Draw_IsStatusFrei = True
                glPreviewVertexesCount = 0
                ' Drops the preview object so it is not drawn next to the committed text.
                _ModelView.TextPreview = Nothing

                _CurrDrawLength = 0

                pUpdateControls = True
                pUpdatePosition = True
                pUpdateDisplay = True
                ' Unless RestoreTextInput is set, all eight lines are cleared and the form is told
                ' to refresh so it shows the empty input. With RestoreTextInput set, the same text
                ' stays ready for the next placement.
                If AS_FunktionsManger.TextProperties.RestoreTextInput = False Then
                    AS_FunktionsManger.TextProperties.TextLines0 = Nothing
                    AS_FunktionsManger.TextProperties.TextLines1 = Nothing
                    AS_FunktionsManger.TextProperties.TextLines2 = Nothing
                    AS_FunktionsManger.TextProperties.TextLines3 = Nothing
                    AS_FunktionsManger.TextProperties.TextLines4 = Nothing
                    AS_FunktionsManger.TextProperties.TextLines5 = Nothing
                    AS_FunktionsManger.TextProperties.TextLines6 = Nothing
                    AS_FunktionsManger.TextProperties.TextLines7 = Nothing
                    pUpdateFunktionForm = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws a straight segment from the current cross origin to pEndpoint mapped into 3D. A commit
    ''' moves the origin to the segment's end, so repeated commits chain segments end to end.
    ''' </summary>
    Public Sub CreateLine(ByVal pIsPreview As Boolean, _
                         ByVal pIsMousePreview As Boolean, _
                         ByVal pEndpoint As AS_Point2d, _
                         ByVal pVektor As AS_Vector2d, _
                         ByVal pTargetVektor As AS_Vector2d, _
                        ByRef pUpdateControls As Boolean, _
                        ByRef pUpdatePosition As Boolean, _
                        ByRef pUpdateDisplay As Boolean, _
                        ByRef updateModel As Boolean, _
                        ByRef updateCurrPlan As Boolean, _
                        ByRef refresh_glModel As Boolean)

        Dim StartPoint As AS_Point3d = _CurrKreuzCoord.Origin
        Dim EndPoint As AS_Point3d
        EndPoint = TranformTo3D(pEndpoint)

        If pIsPreview Then
            ' Unlike the circle and Stab creators, only the plain preview count is checked here,
            ' whatever pIsMousePreview says.
            If glPreviewVertexesCount = 0 Then
                glPreviewVertex_Add(5, 1.51, 0, 0)
                glPreviewVertex_Add(4, PreviewColor.R, PreviewColor.G, PreviewColor.B)

            End If

            ' A line preview always adds exactly two vertices: the start with code 0 and the end
            ' with code 2.
            glPreviewVertex_Add(0, StartPoint.X, StartPoint.Y, StartPoint.Z) 'Line Start-punkte
            glPreviewVertex_Add(2, EndPoint.X, EndPoint.Y, EndPoint.Z)

            pUpdateDisplay = True

        Else

            ' The colour comes from LineProperties and the colour index from _Line3dProperties,
            ' passed twice; the shared GraphicProperties object is not used for lines.
            Dim Line3d As AS_Line3D = New AS_Line3D(StartPoint.X, StartPoint.Y, StartPoint.Z, _
                                                    EndPoint.X, EndPoint.Y, EndPoint.Z, _
                                                    ModelSpace.AktiveLayerID, AS_FunktionsManger.LineProperties.Graphics.LineQbColor, _
                                                    _Line3dProperties.ColorIndex, _
                                                    _Line3dProperties.ColorIndex, _
                                                    _CurrGeschossIndex, _
                                                    -1, _
                                                    Not refresh_glModel, _
                                                    ModelSpace.CurrID)

            ModelSpace.AddEntity(ModelSpace.CurrID, _
                                Line3d, _
                                Line3d.BoundingBox, _
                                _FileSaveIsDirty)

            ' The next segment starts where this one ended.
            _CurrKreuzCoord.Origin = EndPoint

            updateCurrPlan = True

            ' If the current angle is within 0.0001 of _Angle or of _Angle ± 180, that is parallel
            ' to it, the current angle turns to _Angle + 90; otherwise it returns to _Angle.
            ' Example: _Angle = 30 and a current angle of 210 give 120.
            If Abs(_AngleCurr - _Angle) < 0.0001 Or _
               Abs(AngleCurr - _Angle + 180) < 0.0001 Or _
               Abs(AngleCurr - _Angle - 180) < 0.0001 Then
                _AngleCurr = _Angle + 90

            Else
                _AngleCurr = _Angle
            End If
            ' Normalisation: a value within MatheToleranz of 180 snaps to exactly 180, and a
            ' larger value has 360 subtracted. Example: _Angle = 135 in the parallel case gives
            ' 225, which is stored as -135.
            If Abs(_AngleCurr - 180) < MatheToleranz Then
                _AngleCurr = 180
            ElseIf _AngleCurr > 180 Then
                _AngleCurr = _AngleCurr - 360
            End If

            ' Unlike the other creators in this file, a committed line clears Draw_IsStatusMove.
            Draw_IsStatusMove = False
            Draw_IsStatusPunkteVerbinden = False

            updateModel = True

            _ModelView.ZoomToFit(0.97, ScreenMargin3D, ScreenMarginOrtho, 1, Nothing)

            glPreviewVertexesCount = 0

            _CurrDrawLength = 0

            ' These raise the caller's flags; CreateEntity supplies its pUpdateZeichnen,
            ' pUpdatePosition and pUpdateDisplay in these slots.
            pUpdateControls = True
            pUpdatePosition = True
            pUpdateDisplay = True

        End If

    End Sub

    ''' <summary>
    ''' Builds a Stab as a four-corner outline. It has width StabProperties.Width, runs along
    ''' pVektor from the cross origin to pEndpoint, and its offset end is cut against pTargetVektor.
    ''' </summary>
    Public Sub CreateStab(ByVal pIsPreview As Boolean, _
                          ByVal pIsMousePreview As Boolean, _
                          ByVal pEndpoint As AS_Point2d, _
                          ByVal pVektor As AS_Vector2d, _
                          ByVal pTargetVektor As AS_Vector2d, _
                         ByRef pUpdateControls As Boolean, _
                         ByRef pUpdatePosition As Boolean, _
                         ByRef pUpdateDisplay As Boolean, _
                         ByRef updateModel As Boolean, _
                         ByRef updateCurrPlan As Boolean, _
                         ByRef refresh_glModel As Boolean)

        Dim OffsetX As Double = 0
        Dim OffsetY As Double = 0
        ' Resolved before the branch, so it also runs for previews, although only the commit uses
        ' it.
        Dim ModelSpaceEbene As Integer = ModelSpace.GetkoordinatenIndex(_CurrKreuzCoord, OffsetX, OffsetY) 'holt für anschluß usw. Koordinatensystem ID

        Dim StabAchse_PunktY As AS_Point2d
        Dim StabAchse_PunktX, StabAchse_PunktXRechts, StabPosition As AS_Point2d
        Dim StabDiamenter As Double = AS_FunktionsManger.StabProperties.Width

        StabPosition = New AS_Point2d(0.0#, 0.0#)
        StabAchse_PunktY = New AS_Point2d(pEndpoint.X, pEndpoint.Y)

        ' The offset side comes from the normal (-Y, X) of pVektor, scaled by the width and by
        ' _LeftRight. Example: pVektor = (1, 0), width 0.3, _LeftRight = 1 and pEndpoint = (2, 0)
        ' give StabAchse_PunktXRechts = (0, 0.3) and StabAchse_PunktX = (2, 0.3).
        StabAchse_PunktXRechts = New AS_Point2d(StabDiamenter * -pVektor.Y * _LeftRight, StabDiamenter * pVektor.X * _LeftRight)
        StabAchse_PunktX = New AS_Point2d(pEndpoint.X + StabDiamenter * -pVektor.Y * _LeftRight, pEndpoint.Y + StabDiamenter * pVektor.X * _LeftRight)
     
        Dim LineStartRight As New AS_Point2d(0, 0)

        ' When Mathe.KreuzungsPunkt2d reports an intersection, the offset edge ends on the line
        ' through pEndpoint along pTargetVektor instead of at the plain offset point. The offset
        ' edge is the line through StabAchse_PunktXRechts along pVektor. Example continued:
        ' pTargetVektor = (1, 1) meets y = 0.3 at (2.3, 0.3).
        If Mathe.KreuzungsPunkt2d(StabAchse_PunktXRechts, pVektor, pEndpoint, pTargetVektor, LineStartRight) Then
            StabAchse_PunktX = LineStartRight
        End If

        ' For _LeftRight = -1 the offset lies on the other side. Swapping both pairs exchanges the
        ' roles of the two long edges: StabPosition and StabAchse_PunktY now hold the offset edge,
        ' and the other two hold the edge from origin to endpoint.
        If _LeftRight = -1 Then 'gegen die Uhr
            Mathe.Swap(StabPosition, StabAchse_PunktXRechts)
            Mathe.Swap(StabAchse_PunktY, StabAchse_PunktX)
        End If

        ' Nothing is created when the width is below IdentischToleranz, or when both long edges
        ' are shorter than IdentischToleranz. A preview then only requests a redraw, and a commit
        ' changes no flag at all.
        If StabDiamenter < IdentischToleranz OrElse (Mathe.Distance(StabPosition.X, StabPosition.Y, StabAchse_PunktY.X, StabAchse_PunktY.Y) < IdentischToleranz _
                                                       AndAlso Mathe.Distance(StabAchse_PunktXRechts.X, StabAchse_PunktXRechts.Y, StabAchse_PunktX.X, StabAchse_PunktX.Y) < IdentischToleranz) Then
            'nicht plotten

            If pIsPreview Then
                pUpdateDisplay = True
            End If

        Else

            If pIsPreview Then

                '############# Line Preview #####################

                If (glMousePreviewVertexesCount = 0 AndAlso pIsMousePreview = True) OrElse _
                   (glPreviewVertexesCount = 0 AndAlso Not pIsMousePreview) Then
                    'start vertexe für mouse preview
                    glPreviewVertex_Add(4, PreviewColor.R, PreviewColor.G, PreviewColor.B)

                End If

                ' The header before this, unlike the circle and line headers, has only the code 4
                ' colour entry. The outline is then written as a closed loop: StabPosition,
                ' StabAchse_PunktY, StabAchse_PunktX, StabAchse_PunktXRechts and back to
                ' StabPosition. It uses code 0 first, code 1 in between and code 2 on the repeated
                ' start point.
                Dim startPointLeft As AS_Point3d = TranformTo3D(StabPosition)

                glPreviewVertex_Add(0, startPointLeft.X, startPointLeft.Y, startPointLeft.Z) 'Line Start-punkte

                Dim endPointLeft As AS_Point3d = TranformTo3D(StabAchse_PunktY)

                glPreviewVertex_Add(1, endPointLeft.X, endPointLeft.Y, endPointLeft.Z)

                Dim startPointRight As AS_Point3d = TranformTo3D(StabAchse_PunktX)

                glPreviewVertex_Add(1, startPointRight.X, startPointRight.Y, startPointRight.Z)

                Dim endPointRight As AS_Point3d = TranformTo3D(StabAchse_PunktXRechts)

                glPreviewVertex_Add(1, endPointRight.X, endPointRight.Y, endPointRight.Z)

                glPreviewVertex_Add(2, startPointLeft.X, startPointLeft.Y, startPointLeft.Z)

                pUpdateDisplay = True

            Else


                ' The style properties are set only on commit here, so a Stab preview leaves
                ' GraphicProperties as it was.
                AS_FunktionsManger.GraphicProperties.Geschoss = _CurrGeschossIndex
                AS_FunktionsManger.GraphicProperties.LineQbColor = AS_FunktionsManger.StabProperties.Graphics.LineQbColor
                AS_FunktionsManger.GraphicProperties.LineWidth = AS_FunktionsManger.StabProperties.Graphics.LineWidth
                AS_FunktionsManger.GraphicProperties.LineStiple = AS_FunktionsManger.StabProperties.Graphics.LineStiple
                AS_FunktionsManger.GraphicProperties.LayerID = ModelSpace.AktiveLayerID
                AS_FunktionsManger.GraphicProperties.IsVisible = True

                Dim Koordinatensystem As AS_CoordinatenSystem

                Koordinatensystem = ModelSpace.Ebene(ModelSpaceEbene)
                ' The four corners stay in the cross's 2D coordinates; the resolved index, the
                ' offsets and the Ebene entry place them in the model.
                Dim Stab As New AS_BisetPolyline3D(ModelSpace.CurrID, _
                                                   ModelSpaceEbene, _
                                                   OffsetX, _
                                                   OffsetY, _
                                                   StabPosition, _
                                                   StabAchse_PunktY, _
                                                   StabAchse_PunktX, _
                                                   StabAchse_PunktXRechts, _
                                                   AS_FunktionsManger.GraphicProperties, _
                                                   Koordinatensystem, _
                                                   Not refresh_glModel)

                ModelSpace.AddEntity(ModelSpace.CurrID, _
                                             Stab, _
                                             Stab.BoundingBox, _
                                             _FileSaveIsDirty)

                updateModel = True
                updateCurrPlan = True

                ' After each Stab the current angle turns by -90 and is normalised as in
                ' CreateLine. Example: 90 becomes 0, and 0 becomes -90.
                _AngleCurr -= 90
                If Abs(_AngleCurr - 180) < MatheToleranz Then
                    _AngleCurr = 180
                ElseIf _AngleCurr > 180 Then
                    _AngleCurr = _AngleCurr - 360
                End If

                Draw_IsStatusMove = True

                ' Each corner is mapped into 3D as Origin + x·VektorX + y·VektorY of the current
                ' cross. Example: origin (10, 0, 0), VektorX (1, 0, 0), VektorY (0, 1, 0) and
                ' corner (2, 0.3) give (12, 0.3, 0).
                Dim p(3) As AS_Point3d
                p(0) = New AS_Point3d(_CurrKreuzCoord.Origin.X + StabPosition.X * _CurrKreuzCoord.VektorX.X + StabPosition.Y * _CurrKreuzCoord.VektorY.X, _
                                      _CurrKreuzCoord.Origin.Y + StabPosition.X * _CurrKreuzCoord.VektorX.Y + StabPosition.Y * _CurrKreuzCoord.VektorY.Y, _
                                      _CurrKreuzCoord.Origin.Z + StabPosition.X * _CurrKreuzCoord.VektorX.Z + StabPosition.Y * _CurrKreuzCoord.VektorY.Z)

                p(1) = New AS_Point3d(_CurrKreuzCoord.Origin.X + StabAchse_PunktY.X * _CurrKreuzCoord.VektorX.X + StabAchse_PunktY.Y * _CurrKreuzCoord.VektorY.X, _
                                      _CurrKreuzCoord.Origin.Y + StabAchse_PunktY.X * _CurrKreuzCoord.VektorX.Y + StabAchse_PunktY.Y * _CurrKreuzCoord.VektorY.Y, _
                                      _CurrKreuzCoord.Origin.Z + StabAchse_PunktY.X * _CurrKreuzCoord.VektorX.Z + StabAchse_PunktY.Y * _CurrKreuzCoord.VektorY.Z)

                p(2) = New AS_Point3d(_CurrKreuzCoord.Origin.X + StabAchse_PunktXRechts.X * _CurrKreuzCoord.VektorX.X + StabAchse_PunktXRechts.Y * _CurrKreuzCoord.VektorY.X, _
                                      _CurrKreuzCoord.Origin.Y + StabAchse_PunktXRechts.X * _CurrKreuzCoord.VektorX.Y + StabAchse_PunktXRechts.Y * _CurrKreuzCoord.VektorY.Y, _
                                      _CurrKreuzCoord.Origin.Z + StabAchse_PunktXRechts.X * _CurrKreuzCoord.VektorX.Z + StabAchse_PunktXRechts.Y * _CurrKreuzCoord.VektorY.Z)

                p(3) = New AS_Point3d(_CurrKreuzCoord.Origin.X + StabAchse_PunktX.X * _CurrKreuzCoord.VektorX.X + StabAchse_PunktX.Y * _CurrKreuzCoord.VektorY.X, _
                                      _CurrKreuzCoord.Origin.Y + StabAchse_PunktX.X * _CurrKreuzCoord.VektorX.Y + StabAchse_PunktX.Y * _CurrKreuzCoord.VektorY.Y, _
                                      _CurrKreuzCoord.Origin.Z + StabAchse_PunktX.X * _CurrKreuzCoord.VektorX.Z + StabAchse_PunktX.Y * _CurrKreuzCoord.VektorY.Z)


                ' Mode 2 with these corners, whereas the other creators use mode 1 with Nothing.
                _ModelView.ZoomToFit(0.97, ScreenMargin3D, ScreenMarginOrtho, 2, p)

                ' The corners above were computed before this point, so moving the origin does not
                ' affect the zoom. Only when Draw_IsStatusPunkteVerbinden is set does the cross
                ' origin move to the Stab's endpoint, after which the flag is cleared; otherwise
                ' the origin stays put.
                If Draw_IsStatusPunkteVerbinden Then
                    Dim EndPoint As AS_Point3d = TranformTo3D(pEndpoint)
                    _CurrKreuzCoord.Origin = EndPoint ''bei neuem Punktstart ist dies Hilfslinie und neuer KoordinatenUrsprung

                    Draw_IsStatusPunkteVerbinden = False

                End If

                ' Emptying the buffer and the draw length lets the next preview start fresh with
                ' its header.
                glPreviewVertexesCount = 0
                _CurrDrawLength = 0

                pUpdateControls = True
                pUpdatePosition = True
                pUpdateDisplay = True
            End If

        End If
    End Sub

End Class
