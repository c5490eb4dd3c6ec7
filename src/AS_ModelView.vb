' Wraps an AS_glDrawing instance for one model view. It turns the draw engine's model space into
' line lists and display worlds, builds the drawing cross (Zeichenkreuz) shapes, forwards camera,
' zoom and selection calls, and keeps the font list used for 3D text. Camera, zoom and viewport
' methods raise _ModelFeedback_MustUpdate and _Screen_MustUpdate before delegating; later the
' first decides whether UpdateModelSpaceFeedback rebuilds, and the second is handed to
' OpenglDisplay. FunctionDraw clears the two FunktionScaled worlds, lets the Zeichenkreuz_ helpers
' append lines, triangles and quads, and then recompiles both worlds. SetDrawEngine must come
' first, because nearly every drawing method reads _DrawEngine.
Imports Tao.OpenGl
Imports System.Runtime.InteropServices

Public Class AS_ModelView
#Region " Variables "
    ''' <summary>
    ''' Engine whose ModelSpace, CurrKreuzCoord, angles and highlight token drive every drawing
    ''' method here. It stays Nothing until SetDrawEngine runs, so UpdateModel, DrawTexte,
    ''' FunctionDraw and the cross helpers throw a null reference if called before that.
    ''' </summary>
    Private _DrawEngine As AS_DrawEngine
    ''' <summary>
    ''' Owns the OpenGL worlds, camera and feedback buffers. Nearly every public member of this
    ''' class forwards to it, and the Zeichenkreuz_ helpers feed it their geometry through AddLine,
    ''' AddTriangle and AddQuad.
    ''' </summary>
    Private _GL_Drawing As New AS_glDrawing
    ''' <summary>
    ''' Coordinate system of the current working plane. SetCurrPlaneCoord updates it and passes it
    ''' on to the grid, and GetModelHitRecords hands it to the feedback hit test.
    ''' </summary>
    Private _CurrPlaneCoord As New AS_CoordinatenSystem
    ''' <summary>
    ''' Loaded fonts keyed by name, with "_B" appended for bold. SortedList orders entries by key,
    ''' so a font's numeric index is its sorted position, and that index shifts when another font is
    ''' inserted before it alphabetically.
    ''' </summary>
    Private _Fonts As New SortedList
    ''' <summary>
    ''' Font built only for preview and kept out of _Fonts. While it is set, it answers to index
    ''' _Fonts.Count, one past the last real font, until FontGetIndex either promotes it into _Fonts
    ''' or discards it.
    ''' </summary>
    Private _FontPreview As AS_Font = Nothing
    Private _FontPreviewName As String = CStr(False)

    Private tobj As Long = 0
    ''' <summary>
    ''' Last mouse position recorded by SetMousePosition, CameraMove or CameraTilt. The camera calls
    ''' work from the difference to this position, so motion stays incremental between mouse events.
    ''' </summary>
    Private _MouseX_Prev As Double = 0
    Private _MouseY_Prev As Double = 0
    ''' <summary>
    ''' Raised by camera, zoom and viewport changes. UpdateModelSpaceFeedback rebuilds the model
    ''' feedback only while this is True, and it does not reset the flag itself.
    ''' </summary>
    Private _ModelFeedback_MustUpdate As Boolean = False
    ''' <summary>
    ''' Handed to OpenglDisplay on every display call. It is exposed publicly as
    ''' ZeichenkreutzFeedback_MustUpdate.
    ''' </summary>
    Private _Screen_MustUpdate As Boolean = True
    ''' <summary>
    ''' Raised by ZoomByWheel for positive deltas, together with the mouse position stored in the
    ''' next two fields. ModelSpaceFeedbackRotationDepth consumes it once.
    ''' </summary>
    Private _RotationDepth_MustUpdate As Boolean = False
    Private _RotationDepth_X As Double = 0
    Private _RotationDepth_Y As Double = 0

    ' für 3D Modus:
    Private _IsOrtho As Boolean = False

    ' für Schnitt Tiefe Ebene
    Private _IsSchnittTiefe As Boolean = False
    Private _IsSchnittTiefeOben As Boolean = False
    Private _IsSchnittTiefeUnten As Boolean = False
    Private _SchnittTiefeOben As Double = 0
    ''' <summary>
    ''' Default lower cut depth. The existing note reads 0.5 as 50 cm, so these depth values are in
    ''' metres.
    ''' </summary>
    Private _SchnittTiefeUnten As Double = 0.5  '50cm

    ' für selection
    Private _TextPreview As AS_Text3d = Nothing

    Public Texturen As New SortedList(Of Integer, String)

#End Region

#Region "Properties,Indexer"

    'für selection
    Public Shared GlyphVertexesDimCount As Integer = 100
    ''' <summary>
    ''' Shared glyph vertex buffer given to every AS_Font built in FontsAdd and FontGetIndex. VB
    ''' array bounds are inclusive, so GlyphVertexesDimCount = 100 yields 101 slots. Both fields are
    ''' Shared, so every AS_ModelView instance uses the same buffer.
    ''' </summary>
    Public Shared GlyphVertexes(GlyphVertexesDimCount) As AS_glDrawing.GL_glyhpVertex
    ''' <summary>
    ''' Stored in _GL_Drawing rather than here, so the drawing side reads the same value the caller
    ''' sets.
    ''' </summary>
    Public Property SelectionClickPoint() As AS_Point2d
        Get
            Return _GL_Drawing.SelectionClickPoint
        End Get
        Set(ByVal value As AS_Point2d)
            _GL_Drawing.SelectionClickPoint = value
        End Set
    End Property

    ' fonts:
    Public ReadOnly Property FontsCount() As Integer
        Get
            Return _Fonts.Count
        End Get
    End Property
    ''' <summary>
    ''' Performs the same lookup as the default Font property. Both go through ElementAtOrDefault,
    ''' so an index outside 0 to Count-1, including a negative one, returns Nothing instead of
    ''' throwing. The preview font is never returned here; only GetFont reaches it.
    ''' </summary>
    Public ReadOnly Property Fonts(ByVal pIndex As Integer) As AS_Font
        Get
            Return Font(pIndex)
        End Get
    End Property
    Default Public ReadOnly Property Font(ByVal pIndex As Integer) As AS_Font
        Get
            ' SortedList.Values enumerates in key order, so index 0 is the alphabetically first
            ' font name, not the first font added.
            Return DirectCast(DirectCast(_Fonts.Values, IEnumerable).Cast(Of Object)().ElementAtOrDefault(pIndex), AS_Font)
        End Get
    End Property

    ' für selection
    Public Property TextPreview() As AS_Text3d
        Get
            Return _TextPreview
        End Get
        Set(ByVal value As AS_Text3d)
            _TextPreview = value
        End Set
    End Property


    Public Property SchnittTiefeOben() As Double
        Get
            Return _SchnittTiefeOben
        End Get
        Set(ByVal value As Double)
            _SchnittTiefeOben = value
        End Set
    End Property
    Public Property SchnittTiefeUnten() As Double
        Get
            Return _SchnittTiefeUnten
        End Get
        Set(ByVal value As Double)
            _SchnittTiefeUnten = value
        End Set
    End Property
    Public Property IsSchnittTiefeUnten() As Boolean
        Get
            Return _IsSchnittTiefeUnten
        End Get
        Set(ByVal value As Boolean)
            _IsSchnittTiefeUnten = value
        End Set
    End Property
    Public Property IsSchnittTiefeOben() As Boolean
        Get
            Return _IsSchnittTiefeOben
        End Get
        Set(ByVal value As Boolean)
            _IsSchnittTiefeOben = value
        End Set
    End Property
    Public Property IsSchnittTiefe() As Boolean
        Get
            Return _IsSchnittTiefe
        End Get
        Set(ByVal value As Boolean)
            _IsSchnittTiefe = value
        End Set
    End Property


    Public Property IsOrtho() As Boolean
        Get
            Return _IsOrtho
        End Get
        Set(ByVal value As Boolean)
            _IsOrtho = value
        End Set
    End Property

    ''' <summary>
    ''' ist wahr wenn ein neuer Feedback des Zeichenkreutz gezeichnet werden muss
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ZeichenkreutzFeedback_MustUpdate() As Boolean
        Get
            ' Backed by _Screen_MustUpdate, the same flag that OpenglDisplay forwards. Setting it
            ' therefore also changes the value the next OpenglDisplay call passes on.
            Return _Screen_MustUpdate
        End Get
        Set(ByVal value As Boolean)
            _Screen_MustUpdate = value
        End Set
    End Property
    ''' <summary>
    ''' ist wahr wenn ein neuer Feedback des Modells gezeichnet werden muss
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ModelFeedback_MustUpdate() As Boolean
        Get
            Return _ModelFeedback_MustUpdate
        End Get
        Set(ByVal value As Boolean)
            _ModelFeedback_MustUpdate = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this property only replaces the field. Unlike SetCurrPlaneCoord, it does not refresh
    ''' the plane grid in _GL_Drawing.
    ''' </summary>
    Public Property CurrPlaneCoord() As AS_CoordinatenSystem
        Get
            Return _CurrPlaneCoord
        End Get
        Set(ByVal value As AS_CoordinatenSystem)
            _CurrPlaneCoord = value
        End Set
    End Property
#End Region
#Region "Public Initialize"
    ''' <summary>
    ''' Must run before any drawing or selection call. It stores the engine here and gives the same
    ''' engine to _GL_Drawing, and both read it later.
    ''' </summary>
    Public Sub SetDrawEngine(ByVal pDrawEngine As AS_DrawEngine)
        _DrawEngine = pDrawEngine
        _GL_Drawing.SetDrawEngine(pDrawEngine)
    End Sub
    ''' <summary>
    ''' Builds the Arrow and World display worlds. It then points the camera from eye position (1,
    ''' 2, -1.7) at the origin, and zooms so the content fills 0.9 of the view with the static 3D
    ''' and ortho margins, passing type 0 and no point list to ZoomToFit.
    ''' </summary>
    Public Sub Initialise()
        ' fill arrow world
        _GL_Drawing.OpenglDrawWorld(AS_glDrawing.AS_DrawWorldType.Arrow, Me)
        _GL_Drawing.OpenglDrawWorld(AS_glDrawing.AS_DrawWorldType.World, Me)

        _GL_Drawing.glSetCameraViewDirection(1, 2, -1.7, 0, 0, 0)
        ZoomToFit(0.9, AS_Static.ScreenMargin3D, AS_Static.ScreenMarginOrtho, 0, Nothing)

    End Sub
    ''' <summary>
    ''' With pOnlyOrigin True it keeps the current axes and moves only the origin; otherwise it
    ''' takes over the whole coordinate system passed in. In both cases the grid is rebuilt
    ''' afterwards, so after this call the grid always matches _CurrPlaneCoord.
    ''' </summary>
    Public Sub SetCurrPlaneCoord(ByVal pOnlyOrigin As Boolean, ByVal pCurrKreuzCoord As AS_CoordinatenSystem)
        If pOnlyOrigin = True Then
            ' only origin
            _CurrPlaneCoord.Origin = pCurrKreuzCoord.Origin
        Else
            ' all plane:
            _CurrPlaneCoord = pCurrKreuzCoord
        End If

        _GL_Drawing.SetCurrPlaneGrid(_CurrPlaneCoord)

    End Sub
    Public Sub SetCameraViewDirection(ByVal pX As Double, ByVal pY As Double, ByVal pZ As Double, ByVal pTargetX As Double, ByVal pTargetY As Double, ByVal pTargetZ As Double)
        _GL_Drawing.glSetCameraViewDirection(pX, pY, pZ, pTargetX, pTargetY, pTargetZ)
    End Sub

#End Region

#Region "Camara"
    Public Enum AS_UpdateModel
        [New] = 0
        Add = 1
        Change = 2
    End Enum
    ''' <summary>
    ''' Seeds the previous-position fields, so the next CameraMove or CameraTilt measures its delta
    ''' from this point rather than from an older one.
    ''' </summary>
    Public Sub SetMousePosition(ByVal X As Double, ByVal Y As Double)
        _MouseX_Prev = X
        _MouseY_Prev = Y
    End Sub
    ''' <summary>
    ''' Pans the camera by previous minus current mouse position, and shifts rubber point 0 by the
    ''' same delta. Example: previous (100, 50) and now (110, 45) passes (-10, 5). Storing the new
    ''' position afterwards keeps each call incremental. Both update flags are raised first, so the
    ''' next feedback rebuild and display see the change.
    ''' </summary>
    Public Sub CameraMove(ByVal X As Double, ByVal Y As Double)
        _ModelFeedback_MustUpdate = True
        _Screen_MustUpdate = True
        _GL_Drawing.CameraMove(_MouseX_Prev - X, _MouseY_Prev - Y)
        _GL_Drawing.RubberPointsUpdate(0, _MouseX_Prev - X, _MouseY_Prev - Y)
        _MouseX_Prev = X
        _MouseY_Prev = Y
    End Sub
    ''' <summary>
    ''' Uses the same incremental delta scheme as CameraMove, but tilts instead of panning and
    ''' leaves the rubber points alone. The two False arguments select the mouse-driven mode;
    ''' CameraAchseTilt switches the first one to True.
    ''' </summary>
    Public Sub CameraTilt(ByVal X As Double, ByVal Y As Double)
        _ModelFeedback_MustUpdate = True
        _Screen_MustUpdate = True
        _GL_Drawing.CameraTilt(_MouseX_Prev - X, _MouseY_Prev - Y, False, False)
        _MouseX_Prev = X
        _MouseY_Prev = Y
    End Sub
    ''' <summary>
    ''' Toggles the projection in _GL_Drawing with fill ratio 0.97 and the static margins. Both
    ''' flags are raised because the whole image changes.
    ''' </summary>
    Public Sub ChangeOrtho()
        _ModelFeedback_MustUpdate = True
        _Screen_MustUpdate = True
        _GL_Drawing.ChangeOrtho(0.97, AS_Static.ScreenMargin3D, AS_Static.ScreenMarginOrtho)
    End Sub
    ''' <summary>
    ''' Unlike CameraTilt, X and Y are passed straight through as amounts, not as differences to the
    ''' stored mouse position. The stored position is not updated. pUseOriDrehpoint is forwarded
    ''' unchanged.
    ''' </summary>
    Public Sub CameraAchseTilt(ByVal X As Double, ByVal Y As Double, ByVal pUseOriDrehpoint As Boolean)
        _ModelFeedback_MustUpdate = True
        _Screen_MustUpdate = True
        _GL_Drawing.CameraTilt(X, Y, True, pUseOriDrehpoint)
    End Sub
#End Region
#Region "Draw"

#Region "Opengl"
    ''' <summary>
    ''' When forced, rebuilds the model's line buffers from ModelSpace and partitions the entities
    ''' into display lists. It then writes the end index, sets the bounding box and recompiles the
    ''' World display. It always returns True.
    ''' </summary>
    Public Function UpdateModel(ByVal pModelBoundingBox As AS_BoundingBox, ByVal pForceUpdate As Boolean) As Boolean
        Dim _isGL_Vertex As Boolean = True
        Dim mStopWatchOpengl As Stopwatch = Stopwatch.StartNew()

        ' Raised unconditionally, because any model update invalidates the feedback buffer; its
        ' line count is reset on the next line.
        _ModelFeedback_MustUpdate = True
        _GL_Drawing.FeedbackLinesCount = 0

        Dim GlPoint1X As Double = 0
        Dim GlPoint1Y As Double = 0
        Dim GlPoint1Z As Double = 0
        Dim GlPoint2X As Double = 0
        Dim GlPoint2Y As Double = 0
        Dim GlPoint2Z As Double = 0

        Dim i As Integer
        Dim j As Integer
        Dim tmpListCapacity As Integer
        Dim EntIsVisible As Boolean

        '*** Entitäten with Modelspace

        Dim tmpIsVisible_ClearLayer As Boolean
        Dim tmpIsVisible_EnabledLayer As Boolean
        Dim tmpHasLayerIndex As Byte
        Dim tmpHasChanged As Byte
        Dim tmpHasLayerIndex_0 As Byte
        Dim tmpListIndex1 As Integer
        Dim tmpListIndex2 As Integer
        Dim tmpViewerObject As AS_ViewerObject

        ' *** if new ModelSpace or changed ModelSpace Entities
        If AS_DrawEngine.glDrawPolyLinesCount > AS_DrawEngine.glDrawPolyLinesDimCount - 10 Then
            pForceUpdate = True
            AS_DrawEngine.glDrawPolyLinesReDim()
        End If
        ' Raised on every call, forced or not, so the next OpenglDisplay receives True.
        _Screen_MustUpdate = True

        If pForceUpdate Then


            ' variables
            tmpIsVisible_ClearLayer = False
            tmpHasLayerIndex = 0
            tmpHasChanged = 0
            tmpHasLayerIndex_0 = 0


            ' Both line counters restart at 1 and both previous-index markers at 0 before the
            ' entities append their lines again.
            AS_DrawEngine.glDrawLinesCount = 1
            AS_DrawEngine.glDrawLines_PrevIndex = 0
            AS_DrawEngine.glDrawPolyLinesCount = 1
            AS_DrawEngine.glDrawPolyLines_PrevIndex = 0

            tmpIsVisible_EnabledLayer = AS_FunktionsManger.LayerProperties.IsVisible(0)        ' punkt layer


            ' berechne glLineStartIndex für jede Entitäten
            ' und erstell allen Ientity.glDrawList anhand AS_DrawEngine.ublDrawLines
            ' Index: 
            ' tmpListIndex1: entity index
            ' tmpListIndex2: dim count
            If AS_FunktionsManger.ProjektProperties.Type = AS_ProjektProperties.AS_Project_Type.Delete Then
                ' mit layer almen endeitäten generieren 
                For tmpListIndex1 = 0 To _DrawEngine.ModelSpace.EntitiesCount - 1
                    ' Start indices are cleared for every entity first. Entities that add no lines
                    ' in this build therefore carry start index 0 into the list partitioning
                    ' below.
                    AS_ModelSpace.Entities(tmpListIndex1).glLineStartIndex = 0
                    AS_ModelSpace.Entities(tmpListIndex1).glPolyLineStartIndex = 0

                    If True = (TypeOf _DrawEngine.ModelSpace(tmpListIndex1) Is AS_ViewerObject) Then
                        tmpViewerObject = DirectCast(_DrawEngine.ModelSpace(tmpListIndex1), AS_ViewerObject)

                        ' In this project type, each viewer object type is mapped to a layer slot
                        ' by this table, and slot 7 is used by no case. The other branch instead
                        ' uses the type's numeric value directly as the slot.
                        Select Case tmpViewerObject.Type
                            Case AS_ViewerObject.AS_Typ.Punkt_Klein : EntIsVisible = AS_FunktionsManger.LayerProperties.IsVisible(0)

                            Case AS_ViewerObject.AS_Typ.Punkt_Selected_Klein : EntIsVisible = AS_FunktionsManger.LayerProperties.IsVisible(1)

                            Case AS_ViewerObject.AS_Typ.Punkt_Groß : EntIsVisible = AS_FunktionsManger.LayerProperties.IsVisible(2)

                            Case AS_ViewerObject.AS_Typ.Punkt_Angrenzende : EntIsVisible = AS_FunktionsManger.LayerProperties.IsVisible(3)

                            Case AS_ViewerObject.AS_Typ.Punkt_Group_Center_HoverSelected : EntIsVisible = AS_FunktionsManger.LayerProperties.IsVisible(4)

                            Case AS_ViewerObject.AS_Typ.Punkt_Hover : EntIsVisible = AS_FunktionsManger.LayerProperties.IsVisible(5)

                            Case AS_ViewerObject.AS_Typ.Wall_Center_Line : EntIsVisible = AS_FunktionsManger.LayerProperties.IsVisible(6)

                            Case AS_ViewerObject.AS_Typ.Line_Red : EntIsVisible = AS_FunktionsManger.LayerProperties.IsVisible(8)

                            Case AS_ViewerObject.AS_Typ.Line_Schwarz : EntIsVisible = AS_FunktionsManger.LayerProperties.IsVisible(9)

                            Case AS_ViewerObject.AS_Typ.Line_Hell_Hell_Blue : EntIsVisible = AS_FunktionsManger.LayerProperties.IsVisible(10)

                            Case AS_ViewerObject.AS_Typ.Wand : EntIsVisible = AS_FunktionsManger.LayerProperties.IsVisible(11)

                            Case AS_ViewerObject.AS_Typ.Punkt_Angrenzende_Selected : EntIsVisible = AS_FunktionsManger.LayerProperties.IsVisible(12)

                            Case AS_ViewerObject.AS_Typ.Punkt_in_Kreis : EntIsVisible = AS_FunktionsManger.LayerProperties.IsVisible(13)

                            Case AS_ViewerObject.AS_Typ.Linie_Schnitt_Point : EntIsVisible = AS_FunktionsManger.LayerProperties.IsVisible(14)

                            Case AS_ViewerObject.AS_Typ.Linie_Schnitt_Point_Hover : EntIsVisible = AS_FunktionsManger.LayerProperties.IsVisible(15)

                        End Select
                        ' Only visible objects append their lines, and each passes its entity
                        ' index along.
                        If EntIsVisible Then
                            tmpViewerObject.AddTo_glDrawLines(tmpListIndex1)
                        End If
                    End If
                Next
            Else
                ' mit layer almen endeitäten generieren 
                For tmpListIndex1 = 0 To _DrawEngine.ModelSpace.EntitiesCount - 1
                    AS_ModelSpace.Entities(tmpListIndex1).glLineStartIndex = 0
                    AS_ModelSpace.Entities(tmpListIndex1).glPolyLineStartIndex = 0

                    If True = (TypeOf _DrawEngine.ModelSpace(tmpListIndex1) Is AS_ViewerObject) Then
                        tmpViewerObject = DirectCast(_DrawEngine.ModelSpace(tmpListIndex1), AS_ViewerObject)

                        ' Here the numeric value of the type itself is used as the layer slot.
                        If AS_FunktionsManger.LayerProperties.IsVisible(CInt(tmpViewerObject.Type)) Then    ' alle layer sind visible
                            tmpViewerObject.AddTo_glDrawLines(tmpListIndex1)
                        End If
                    End If
                Next
            End If

            ' Sets the line-index span per display list, which grows with the total line count so
            ' large models get fewer lists. Up to 100000 lines the span is 100; above that it is
            ' 200, above 200000 it is 500, and above 500000 it is 1000. For example, 250000 lines
            ' gives 500.
            tmpListCapacity = 100

            If AS_DrawEngine.glDrawLinesCount > 500000 Then
                tmpListCapacity = 1000
            ElseIf AS_DrawEngine.glDrawLinesCount > 200000 Then
                tmpListCapacity = 500
            ElseIf AS_DrawEngine.glDrawLinesCount > 100000 Then
                tmpListCapacity = 200
            End If

            AS_DrawEngine.glDrawLines_ListCapacity = tmpListCapacity


            ' Runs at most two passes. The first fills the list-start arrays. If they came within
            ' 10 of their size, the arrays are regrown and the partition is recomputed in the
            ' second pass, because ReDim without Preserve leaves them empty.
            For j = 0 To 1

                ' variables
                AS_DrawEngine.glDrawLines_ListStartsCount = 1
                ' List 0 always starts at entity 0 and is enabled.
                AS_DrawEngine.glDrawLines_ListStarts(AS_DrawEngine.glDrawLines_ListStartsCount - 1) = 0 'StartIndex
                AS_DrawEngine.glDrawLines_ListEnabled(AS_DrawEngine.glDrawLines_ListStartsCount - 1) = True

                tmpListIndex2 = 0   ' for element

                ' find list offsets.
                For i = 0 To _DrawEngine.ModelSpace.EntitiesCount - 1
                    ' A new list starts at the first entity whose first line index lies more than
                    ' the span beyond the current list's start line. Example with span 100 and
                    ' start indices 0, 50, 120, 130, 260: entity 2 opens list 1 (120 > 100),
                    ' entity 3 stays (130 is not > 220), and entity 4 opens list 2 (260 > 220).
                    ' The starts are {0, 2, 4}.
                    If AS_ModelSpace.Entities(i).glLineStartIndex > tmpListIndex2 + tmpListCapacity Then
                        AS_DrawEngine.glDrawLines_ListStartsCount += 1
                        tmpListIndex2 = AS_ModelSpace.Entities(i).glLineStartIndex
                        ' Starts are written only while the count stays more than 10 below the
                        ' array size. The count keeps rising past that point, which the check
                        ' after the loop detects.
                        If AS_DrawEngine.glDrawLines_ListStartsCount < AS_DrawEngine.glDrawLines_ListStartsDimCount - 10 Then
                            AS_DrawEngine.glDrawLines_ListStarts(AS_DrawEngine.glDrawLines_ListStartsCount - 1) = i  'StartIndex
                            AS_DrawEngine.glDrawLines_ListEnabled(AS_DrawEngine.glDrawLines_ListStartsCount - 1) = True
                        End If
                    End If
                    ' Every entity records the list it belongs to. Entities with start index 0
                    ' stay in whatever list is current.
                    AS_ModelSpace.Entities(i).glListIndex = AS_DrawEngine.glDrawLines_ListStartsCount - 1
                Next
                If AS_DrawEngine.glDrawLines_ListStartsCount >= AS_DrawEngine.glDrawLines_ListStartsDimCount - 10 Then
                    ' Growing to count + 100 leaves room for the same partition on the second
                    ' pass.
                    AS_DrawEngine.glDrawLines_ListStartsDimCount = AS_DrawEngine.glDrawLines_ListStartsCount + 100
                    ReDim AS_DrawEngine.glDrawLines_ListStarts(AS_DrawEngine.glDrawLines_ListStartsDimCount)
                    ReDim AS_DrawEngine.glDrawLines_ListEnabled(AS_DrawEngine.glDrawLines_ListStartsDimCount)
                Else

                    Exit For
                End If
            Next

        End If
        ' The slot after the last start receives the entity count, marking the end of the last
        ' list. This line runs even without a rebuild, using the existing start count. With starts
        ' {0, 2, 4} and 5 entities, entry 3 becomes 5, so list 2 spans entity 4 alone.
        AS_DrawEngine.glDrawLines_ListStarts(AS_DrawEngine.glDrawLines_ListStartsCount) = _DrawEngine.ModelSpace.EntitiesCount    ' EndIndex


        ' den GL Model 
        _GL_Drawing.SetModelBoungingBox(pModelBoundingBox)
        ' The bounding box has been set just above, so this rebuild runs with the bounding box
        ' from this call already in place.
        _GL_Drawing.OpenglDrawWorld(AS_glDrawing.AS_DrawWorldType.World, Me)

        mStopWatchOpengl.Stop()

        Dim tmp As Double = mStopWatchOpengl.Elapsed.TotalMilliseconds
        tmp = tmp


        Return _isGL_Vertex
    End Function
    ''' <summary>
    ''' Walks all model entities and asks each AS_Text3d that has a plane index to draw its lines in
    ''' that plane's coordinate system. Texts with EbenenIndex -1 or below are skipped.
    ''' </summary>
    Public Sub DrawTexte()
        Dim tmp As Double
        Dim tmpStopWatchOpengl As Stopwatch = Stopwatch.StartNew()
        Dim j As Integer
        Dim text3d As AS_Text3d
        Dim tmpCoord As AS_CoordinatenSystem
        For j = 0 To _DrawEngine.ModelSpace.EntitiesCount - 1

            If True = (TypeOf _DrawEngine.ModelSpace(j) Is AS_Text3d) Then
                text3d = DirectCast(_DrawEngine.ModelSpace(j), AS_Text3d)
                If (text3d.EbenenIndex > -1) AndAlso (text3d.EbenenIndex > -1) Then

                    ' Ebene returns the plane at that index; DirectCast throws if the entry is not
                    ' an AS_CoordinatenSystem.
                    tmpCoord = DirectCast(_DrawEngine.ModelSpace.Ebene(text3d.EbenenIndex), AS_CoordinatenSystem)
                    ' den GL Model für selection von texts
                    text3d.Draw_glDrawLines(tmpCoord, Me)

                End If
            End If

        Next
        tmpStopWatchOpengl.Stop()
        tmp = tmpStopWatchOpengl.Elapsed.TotalMilliseconds

    End Sub
    ''' <summary>
    ''' Draws the preview text in the current cross coordinate system rather than in a model plane.
    ''' Nothing happens while TextPreview is Nothing.
    ''' </summary>
    Public Sub DrawTextPreview()
        ' die Grafic von Texte aus ModelSpace.Texte ist nicht zuständig
        ' den GL Model für Selection von text
        If _TextPreview Is Nothing = False Then
            _TextPreview.Draw_glDrawLines(_DrawEngine.CurrKreuzCoord, Me)
        End If
    End Sub
    ''' <summary>
    ''' Returns False exactly when _GL_Drawing fails to build the rubber line. The two preview
    ''' functions below follow the same pattern.
    ''' </summary>
    Public Function UpdateRubberLine(ByVal pType As AS_DrawEngine.AS_RubberLineType) As Boolean
        If _GL_Drawing.UpdateRubberLine(pType) = False Then Return False
        Return True     ' für erfolgreichen Erstellung
    End Function
    Public Function UpdatePreview() As Boolean
        If _GL_Drawing.UpdatePreview() = False Then Return False
        Return True     ' für erfolgreichen Erstellung
    End Function
    Public Function UpdatePreviewScaled() As Boolean
        If _GL_Drawing.UpdatePreviewScaled() = False Then Return False
        Return True     ' für erfolgreichen Erstellung
    End Function

    Public Sub UpdateZeichenkreutzFeedback()
        ' wird nicht verwendet
    End Sub
    ''' <summary>
    ''' Rebuilds the feedback only when the flag is set. It returns False only if that rebuild
    ''' fails, and True otherwise, including when nothing had to be done.
    ''' </summary>
    Public Function UpdateModelSpaceFeedback() As Boolean
        If _ModelFeedback_MustUpdate Then
            If _GL_Drawing.ModelSpaceFeedbackInit(Me) = False Then Return False
        End If
        Return True     ' für erfolgreichen Erstellung
    End Function
#End Region
    ''' <summary>
    ''' Rebuilds both cross worlds from scratch for the current function. Clearing first matters
    ''' because the Zeichenkreuz_ helpers only append. FunktionScaled receives untagged shapes and
    ''' FunktionScaledSelect the pass-through-tagged ones. Both worlds are recompiled even when
    ''' nothing was added, as for None or point-group creation.
    ''' </summary>
    Public Sub FunctionDraw()

        ' die vorherige Entities löschen:
        _GL_Drawing.Clear(AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        _GL_Drawing.Clear(AS_glDrawing.AS_DrawWorldType.FunktionScaledSelect)
        Select Case AS_FunktionsManger.FunktionType
            Case AS_FunktionsManger.AS_FunktionType.None
            Case AS_FunktionsManger.AS_FunktionType.Zeichnen, AS_FunktionsManger.AS_FunktionType.Axis
                Zeichenkreuz_Draw()
            Case AS_FunktionsManger.AS_FunktionType.Entities_Create_Punkt_Group

        End Select
        _GL_Drawing.OpenglDrawWorld(AS_glDrawing.AS_DrawWorldType.FunktionScaled, Me)


        _GL_Drawing.OpenglDrawWorld(AS_glDrawing.AS_DrawWorldType.FunktionScaledSelect, Me)

    End Sub
    ''' <summary>
    ''' Zeichenkreutz wird nicht aus der FunktionDraw gemacht.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Zeichenkreuz_Draw()
        ' Every cross size is a base number times this factor, so 260 becomes 0.13 and 10000
        ' becomes 5. Changing the factor rescales the whole cross at once.
        Dim factor As Double = 0.0005


        ' Zeichenkreuz groessen
        Dim l_len_viertel As Double = 50 * factor
        ' Arrow sizes with the current factor: the shaft starts at 0.025, the head base is at 0.09
        ' and the tip at 0.13; the shaft half-width is 0.01 and the head half-width 0.02. The
        ' guide radius below is 5, far beyond the 0.13 outer ring.
        Dim l_len_arrow As Double = 180 * factor
        Dim l_len_pfeil As Double = 260 * factor
        Dim l_len_Umkreis As Double = 10000 * factor
        Dim l_br_arrow1 As Double = 20 * factor
        Dim l_br_arrow2 As Double = 40 * factor

        Dim Ang As Double
        Dim airX As Double = 0
        Dim airY As Double = 0
        Ang = _DrawEngine.AngleCurr

        ' Inkreis und Selection
        Dim l_len_Inkreis As Double = 40 * factor
        ' The outer selection wedges reach the arrow tip length of 0.13, while the inner wedges
        ' stop at 0.02.
        Dim l_len_Select As Double = 260 * factor
        ' Cosine and sine of 45 let the selection area place wedge corners 45 either side of each
        ' axis direction. Angles here are in degrees; quarter turns are added as 90.
        Dim l_cos45 As Double = Mathe.Cos(45)
        Dim l_sin45 As Double = Mathe.Sin(45)

        ' Kreuzebene
        Dim l_len_Ebene As Double = 500 * factor

        ' Z pfeil
        Dim l1 As Double = 0
        Dim l2 As Double = 0
        Dim l3 As Double = 0
        Dim l4 As Double = 0
        Dim l5 As Double = 0
        ' Z arrow sizes: l1 = 0.13 is the tip height, l2 = 0.045 the cone height below the tip, l3
        ' = 0.0225 the cone radius, l4 = 0.005 the shaft radius, and l5 = 0.0075 the height where
        ' the shaft starts.
        l1 = 260 * factor
        l2 = 90 * factor
        l3 = 45 * factor
        l4 = 10 * factor
        l5 = 15 * factor

        Dim Points(11) As AS_Point3d
        Dim points3D(31) As AS_Point3d

        Dim LayerIndex As Integer = AS_glDrawing.AS_LayerType.Kreutz_Hellblau
        Dim points2D(31, 1) As Double

        Dim IsPreviewHighlighted As Boolean
        Dim IsWinkelDrawn As Boolean

        ' *** Kreuzebene *******************************************************************
        Zeichenkreuz_Ebene(l_len_Ebene)


        ' *** Zeichenkreuz Umkreis Kreis *******************************************************************

        If (AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Axis) AndAlso
            Not (AS_FunktionsManger.Draw_IsStatusMove) AndAlso
            Not (AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Angle) Then
            ' es ist CurrFunktion Axis 
            Zeichenkreuz_Umkreis(l_len_pfeil)
            Zeichenkreuz_ArrowsPreview(l_len_viertel, l_len_arrow, l_len_pfeil, l_br_arrow1, l_br_arrow2, l_len_Umkreis)
            Zeichenkreuz_Inkreis(l_len_Inkreis, AS_glDrawing.AS_LayerType.Kreutz_Dunkelblau)

            ' The tilt preview arrow is always filled in Axis mode.
            IsPreviewHighlighted = True
            Zeichenkreuz_NeigungsPreview_Pfeil(factor, IsPreviewHighlighted)
            Zeichenkreuz_Neigungs_Pfeil(factor)
            ' The angle marker is left out while AxisIsMoveZ is set, and the Z arrow switches to
            ' the black layer instead.
            If Not _DrawEngine.AxisIsMoveZ Then Zeichenkreuz_Winkel(factor, False)
            If _DrawEngine.AxisIsMoveZ Then
                Zeichenkreuz_Z_Pfeil(factor, False, AS_glDrawing.AS_LayerType.Kreutz_Black, AS_glDrawing.AS_LayerType.Kreutz_Black, l1, l2, l3, l4, l5, True)
            Else
                Zeichenkreuz_Z_Pfeil(factor, False, AS_glDrawing.AS_LayerType.Kreutz_Blau_Hell_Trans, AS_glDrawing.AS_LayerType.Kreutz_Blau_Hell_Trans, l1, l2, l3, l4, l5, True)
            End If
            Zeichenkreuz_DrehAchse(factor, False)
            'für CurrTool Nothing
            Zeichenkreuz_SelectionArea(l_len_Inkreis, l_len_Select, l_cos45, l_sin45, False, False, AS_glDrawing.AS_LayerType.Kreutz_Highlight_Hellblau, AS_DrawEngine.AS_glToken.Null)

        Else

            ' Any DrawStatus other than Start and Move, Angle included, draws nothing in this
            ' block. Only the plane and the highlight overlay below remain.
            Select Case AS_FunktionsManger.DrawStatus
                Case AS_FunktionsManger.AS_DrawStatus.Start
                    Zeichenkreuz_Umkreis(l_len_pfeil)
                    ' Before drawing has started, the cross shows the four preview arrows plus the
                    ' current-direction arrow. After that, the shape depends on DrawType and, for
                    ' tools, on the active function.
                    If AS_FunktionsManger.GraficDisplayHasStarted = False Then
                        Zeichenkreuz_ArrowsPreview(l_len_viertel, l_len_arrow, l_len_pfeil, l_br_arrow1, l_br_arrow2, l_len_Umkreis)
                        Zeichenkreuz_ArrowInDirection(l_len_viertel, l_len_arrow, l_len_pfeil, l_br_arrow1, l_br_arrow2)
                    Else
                        Select Case AS_FunktionsManger.DrawType
                            Case AS_FunktionsManger.AS_DrawType.AS_2DKoord
                                Zeichenkreuz_ArrowsPreview(l_len_viertel, l_len_arrow, l_len_pfeil, l_br_arrow1, l_br_arrow2, l_len_Umkreis)
                                Zeichenkreuz_ArrowInDirection(l_len_viertel, l_len_arrow, l_len_pfeil, l_br_arrow1, l_br_arrow2)
                            Case AS_FunktionsManger.AS_DrawType.Cursor
                                Zeichenkreuz_ArrowsPreview(l_len_viertel, l_len_arrow, l_len_pfeil, l_br_arrow1, l_br_arrow2, l_len_Umkreis)
                                If AS_FunktionsManger.Draw_IsStatusMove Then
                                    Zeichenkreuz_ArrowInDirection(l_len_viertel, l_len_arrow, l_len_pfeil, l_br_arrow1, l_br_arrow2)
                                Else
                                    ' When the cursor is not moving, a thicker offset arrow band
                                    ' is drawn instead. Head widths are scaled by 1.2 to 0.012 and
                                    ' 0.024, the offset is 0.015 and the band thickness 0.0055.
                                    Zeichenkreuz_ArrowStabInDirection(l_len_viertel, l_len_arrow, l_len_pfeil, l_br_arrow1 * 1.2, l_br_arrow2 * 1.2, 30 * factor, 11 * factor)
                                End If
                            Case AS_FunktionsManger.AS_DrawType.Tool
                                If AS_FunktionsManger.Draw_IsStatusMove Then
                                    Zeichenkreuz_ArrowsPreview(l_len_viertel, l_len_arrow, l_len_pfeil, l_br_arrow1, l_br_arrow2, l_len_Umkreis)
                                    Zeichenkreuz_ArrowInDirection(l_len_viertel, l_len_arrow, l_len_pfeil, l_br_arrow1, l_br_arrow2)
                                Else
                                    ' Line drawing and circle drawing get their own direction
                                    ' symbols. Every other tool gets the preview arrows plus a
                                    ' rectangle band whose far end is at 0.12, which is 0.01 short
                                    ' of the arrow tip.
                                    Select Case AS_FunktionsManger.Funktion
                                        Case AS_FunktionsManger.AS_Funktion.Zeichnen_Linien
                                            Zeichenkreuz_ArrowTextInDirection(factor)
                                        Case AS_FunktionsManger.AS_Funktion.Zeichnen_Kreis
                                            Zeichenkreuz_ArrowKreisInDirection(factor)
                                        Case Else
                                            Zeichenkreuz_ArrowsPreview(l_len_viertel, l_len_arrow, l_len_pfeil, l_br_arrow1, l_br_arrow2, l_len_Umkreis)
                                            Zeichenkreuz_ArrowRechteckInDirection(l_len_viertel, l_len_pfeil - 20 * factor, l_br_arrow2, 30 * factor, 11 * factor)
                                    End Select

                                End If
                        End Select

                        ' *** Inkreis *******************************************************************
                        Zeichenkreuz_Inkreis(l_len_Inkreis, AS_glDrawing.AS_LayerType.Kreutz_Dunkelblau)

                        ' ***   *******************************************************************
                        IsWinkelDrawn = True
                        Zeichenkreuz_Winkel(factor, False)


                        ' ***  Drehachse *******************************************************************

                        Zeichenkreuz_DrehAchse(factor, False)

                    End If

                    ' ***  Z pfeil
                    ' in rectangle grafic nicht klein
                    Zeichenkreuz_Z_Pfeil(factor, False, AS_glDrawing.AS_LayerType.Kreutz_Blau_Hell_Trans, AS_glDrawing.AS_LayerType.Kreutz_Blau_Hell_Trans, l1, l2, l3, l4, l5, True)
                    'für CurrTool 
                    Zeichenkreuz_SelectionArea(l_len_Inkreis, l_len_Select, l_cos45, l_sin45, False, False, AS_glDrawing.AS_LayerType.Kreutz_Highlight_Hellblau, AS_DrawEngine.AS_glToken.Null)

                ' In Move status the selection area is built with only position points. Only the
                ' outer zero-length markers are tagged, and the wedge triangles are left out.
                Case AS_FunktionsManger.AS_DrawStatus.Move
                    Zeichenkreuz_ArrowsPreview(l_len_viertel, l_len_arrow, l_len_pfeil, l_br_arrow1, l_br_arrow2, l_len_Umkreis)
                    ' *** Inkreis *******************************************************************
                    Zeichenkreuz_Inkreis(l_len_Inkreis, AS_glDrawing.AS_LayerType.Kreutz_Dunkelblau)
                    ' ***   *******************************************************************
                    Zeichenkreuz_Winkel(factor, False)

                    ' ***  Z pfeil
                    ' in rectangle grafic nicht klein
                    Zeichenkreuz_Z_Pfeil(factor, False, AS_glDrawing.AS_LayerType.Kreutz_Blau_Hell_Trans, AS_glDrawing.AS_LayerType.Kreutz_Blau_Hell_Trans, l1, l2, l3, l4, l5, True)
                    'für CurrTool 
                    Zeichenkreuz_SelectionArea(l_len_Inkreis, l_len_Select, l_cos45, l_sin45, True, False, AS_glDrawing.AS_LayerType.Kreutz_Highlight_Hellblau, AS_DrawEngine.AS_glToken.Null)

            End Select

        End If


        ' Highlight overlay for the token under the mouse, appended after the base shapes. Null
        ' adds nothing. InPoint_Move_Z is highlighted through the selection area with the solid
        ' highlight layer. Any token not named here uses the more transparent highlight layer.
        Select Case _DrawEngine.HighLightedToken
            Case AS_DrawEngine.AS_glToken.Null
            Case AS_DrawEngine.AS_glToken.InPoint_Move_Z
                Zeichenkreuz_SelectionArea(l_len_Inkreis, l_len_Select, l_cos45, l_sin45, False, True, AS_glDrawing.AS_LayerType.Kreutz_Highlight_Hellblau, _DrawEngine.HighLightedToken)
            Case AS_DrawEngine.AS_glToken.Winkel
                Zeichenkreuz_Winkel(factor, True)
            Case AS_DrawEngine.AS_glToken.Drehachse
                Zeichenkreuz_DrehAchse(factor, True)
            Case AS_DrawEngine.AS_glToken.Z_Pfeil
                Zeichenkreuz_Z_Pfeil(factor, True, AS_glDrawing.AS_LayerType.Kreutz_Blau_Hell_Trans, AS_glDrawing.AS_LayerType.Kreutz_Blau_Hell_Trans, l1, l2, l3, l4, l5, True)
            Case Else
                Zeichenkreuz_SelectionArea(l_len_Inkreis, l_len_Select, l_cos45, l_sin45, False, True, AS_glDrawing.AS_LayerType.Kreutz_Highlight_Hellblau_Trans_Trans, _DrawEngine.HighLightedToken)

        End Select

    End Sub
    ''' <summary>
    ''' Draws a translucent square of half-size l1 (0.25 with the current factor) and two thick
    ''' cross lines reaching 0.7 of that, 0.175. Everything is skipped when the cross lies on the
    ''' ground plane, meaning origin Z is within tolerance of 0 and the Z axis equals (0, 0, 1).
    ''' </summary>
    Private Sub Zeichenkreuz_Ebene(ByVal l1 As Double)

        ' draw zeichenkreutz zEbene
        If (Math.Abs(_DrawEngine.CurrKreuzCoord.Origin.Z) < AS_Static.IdentischToleranz) AndAlso
       (Mathe.IsVektorIdent(_DrawEngine.CurrKreuzCoord.VektorZ, New AS_Vector3d(0, 0, 1))) Then
            Exit Sub
        End If


        Dim Angle As Double
        Dim LayerIndex As Integer = AS_glDrawing.AS_LayerType.Kreutz_Ebene_Dunkelblau_Transparent
        Dim points(11) As AS_Point3d
        Dim points3D(31) As AS_Point3d

        ' die punkte des Kreuzebene groessen mit l1 berechnen
        points(0) = New AS_Point3d(l1, -l1, 0)
        points(1) = New AS_Point3d(l1, l1, 0)
        points(2) = New AS_Point3d(-l1, l1, 0)
        points(3) = New AS_Point3d(-l1, -l1, 0)
        ' Setpoints with angle 0 still mirrors local y, which leaves this symmetric square
        ' unchanged in shape.
        Setpoints(0, points, points3D, 3)
        _GL_Drawing.AddQuad(Nothing, points3D(0).X, points3D(0).Y, points3D(0).Z,
                                           points3D(1).X, points3D(1).Y, points3D(1).Z,
                                           points3D(2).X, points3D(2).Y, points3D(2).Z,
                                           points3D(3).X, points3D(3).Y, points3D(3).Z,
                                           LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        ' Kreuzlinie

        Angle = 0.7
        points(0) = New AS_Point3d(l1 * Angle, 0, 0)
        points(1) = New AS_Point3d(-l1 * Angle, 0, 0)
        points(2) = New AS_Point3d(0, l1 * Angle, 0)
        points(3) = New AS_Point3d(0, -l1 * Angle, 0)
        Setpoints(0, points, points3D, 3)
        LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Dunkelblau_Dick_4
        _GL_Drawing.AddLine(Nothing, points3D(0).X, points3D(0).Y, points3D(0).Z,
            points3D(1).X, points3D(1).Y, points3D(1).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        _GL_Drawing.AddLine(Nothing, points3D(2).X, points3D(2).Y, points3D(2).Z,
            points3D(3).X, points3D(3).Y, points3D(3).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)

    End Sub
    ''' <summary>
    ''' Draws the outer ring of radius l3. Its 32 circle points are mapped straight onto the
    ''' cross-plane axes; a rotation would not change the circle. They are joined by 32 segments,
    ''' the first closing point 31 back to point 0.
    ''' </summary>
    Private Sub Zeichenkreuz_Umkreis(ByVal l3 As Double)
        Dim LayerIndex As Integer
        Dim points3D(31) As AS_Point3d
        Dim points2D(31, 1) As Double

        ' draw umkreis circle
        LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau
        Dim mCircle As New AS_Circle(0, 0, l3)
        mCircle.GetCirclePoints(32, True, points2D, AS_Static.IdentischToleranz)
        For k = 0 To 31
            points3D(k) = New AS_Point3d(0 + (points2D(k, 0) * _DrawEngine.CurrKreuzCoord.VektorX.X) + (points2D(k, 1) * _DrawEngine.CurrKreuzCoord.VektorY.X), 0 + (points2D(k, 0) * _DrawEngine.CurrKreuzCoord.VektorX.Y) + (points2D(k, 1) * _DrawEngine.CurrKreuzCoord.VektorY.Y), 0 + (points2D(k, 0) * _DrawEngine.CurrKreuzCoord.VektorX.Z) + (points2D(k, 1) * _DrawEngine.CurrKreuzCoord.VektorY.Z))
        Next
        _GL_Drawing.AddLine(Nothing, points3D(31).X, points3D(31).Y, points3D(31).Z, points3D(0).X,
            points3D(0).Y, points3D(0).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        For k = 0 To 30
            _GL_Drawing.AddLine(Nothing, points3D(k).X, points3D(k).Y, points3D(k).Z, points3D(k + 1).X,
            points3D(k + 1).Y, points3D(k + 1).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        Next
    End Sub

    ''' <summary>
    ''' Arrow outline along local +x. The shaft runs from l1 to l2 with half-width br1; the head
    ''' widens at l2 to half-width br2 and ends in the tip at l3. Point 10 lies on the guide radius
    ''' l4. With the current factor, the tip is at 0.13 and the guide at 5.
    ''' </summary>
    Private Sub Zeichenkreuz_ArrowsPreview(ByVal l1 As Double, ByVal l2 As Double, ByVal l3 As Double, ByVal br1 As Double, ByVal br2 As Double, ByVal l4 As Double)
        Dim LayerIndex As Integer
        Dim points(11) As AS_Point3d
        Dim points3D(31) As AS_Point3d

        ' draw arrows preview
        LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans
        points(0) = New AS_Point3d(0, 0, 0)
        points(1) = New AS_Point3d(l1, 0, 0)
        points(2) = New AS_Point3d(l1, br1, 0)
        points(3) = New AS_Point3d(l2, br1, 0)
        points(4) = New AS_Point3d(l2, br2, 0)
        points(5) = New AS_Point3d(l3, 0, 0)
        points(6) = New AS_Point3d(l2, -br2, 0)
        points(7) = New AS_Point3d(l2, -br1, 0)
        points(8) = New AS_Point3d(l1, -br1, 0)
        points(9) = New AS_Point3d(l1, 0, 0)
        points(10) = New AS_Point3d(l4, 0, 0)   ' Umkreis

        ' Places four copies at AngleCurr plus 0, 90, 180 and 270. The guide line to point 10 is
        ' drawn for all four copies.
        For p = 0 To 3
            Setpoints(_DrawEngine.AngleCurr + (p * 90), points, points3D, 10)
            ' The empty Then branch drops the outline of the copy at AngleCurr, unless the status
            ' is Angle or AxisIsMoveZ is set.
            If p = 0 AndAlso Not (AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Angle) AndAlso Not _DrawEngine.AxisIsMoveZ Then
            Else
                For k = 0 To 8
                    _GL_Drawing.AddLine(Nothing, points3D(k).X, points3D(k).Y, points3D(k).Z, points3D(k + 1).X,
                                        points3D(k + 1).Y, points3D(k + 1).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
                Next
            End If
            _GL_Drawing.AddLine(Nothing, points3D(0).X, points3D(0).Y, points3D(0).Z, points3D(10).X,
                points3D(10).Y, points3D(10).Z, AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Umkreis, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        Next
    End Sub
    ''' <summary>
    ''' Draws the same outline as the preview arrows, once, at AngleCurr. Once drawing has started,
    ''' the head triangle (4, 5, 6) and the shaft quad (2, 3, 7, 8) are filled as well.
    ''' </summary>
    Private Sub Zeichenkreuz_ArrowInDirection(ByVal l1 As Double, ByVal l2 As Double, ByVal l3 As Double, ByVal br1 As Double, ByVal br2 As Double)
        Dim color_black_select As Boolean
        Dim LayerIndex As Integer = AS_glDrawing.AS_LayerType.Kreutz_Hellblau
        Dim points(11) As AS_Point3d
        Dim points3D(31) As AS_Point3d

        ' draw arrow point to current coord direction
        points(0) = New AS_Point3d(0, 0, 0)
        points(1) = New AS_Point3d(l1, 0, 0)
        points(2) = New AS_Point3d(l1, br1, 0)
        points(3) = New AS_Point3d(l2, br1, 0)
        points(4) = New AS_Point3d(l2, br2, 0)
        points(5) = New AS_Point3d(l3, 0, 0)
        points(6) = New AS_Point3d(l2, -br2, 0)
        points(7) = New AS_Point3d(l2, -br1, 0)
        points(8) = New AS_Point3d(l1, -br1, 0)
        points(9) = New AS_Point3d(l1, 0, 0)

        Setpoints(_DrawEngine.AngleCurr, points, points3D, 9)

        ' The fill layer is translucent by default and black when the draw status is moving or the
        ' sub-function is Move. Either condition alone is enough, because each one overwrites the
        ' layer only when it is True.
        If AS_FunktionsManger.GraficDisplayHasStarted Then
            LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans
            color_black_select = AS_FunktionsManger.Draw_IsStatusMove
            If color_black_select Then LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Black
            color_black_select = AS_FunktionsManger.Draw_SubFunction = AS_FunktionsManger.AS_DrawSubFunction.Move
            If color_black_select Then LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Black

            _GL_Drawing.AddTriangle(Nothing, points3D(4).X, points3D(4).Y, points3D(4).Z,
                points3D(5).X, points3D(5).Y, points3D(5).Z, points3D(6).X, points3D(6).Y,
                points3D(6).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
            _GL_Drawing.AddQuad(Nothing, points3D(2).X, points3D(2).Y, points3D(2).Z,
                points3D(3).X, points3D(3).Y, points3D(3).Z, points3D(7).X, points3D(7).Y,
                points3D(7).Z, points3D(8).X, points3D(8).Y, points3D(8).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)

            ' After a fill, the outline is fainter (Trans_Trans) unless moving. Before drawing has
            ' started there is no fill, and the outline uses Trans.
            LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans_Trans
            color_black_select = AS_FunktionsManger.Draw_IsStatusMove
            If color_black_select Then
                LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans
            End If
        Else

            LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans
        End If
        For k = 0 To 8
            _GL_Drawing.AddLine(Nothing, points3D(k).X, points3D(k).Y, points3D(k).Z, points3D(k + 1).X,
            points3D(k + 1).Y, points3D(k + 1).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        Next

    End Sub

    ''' <summary>
    ''' Builds a closed arrow outline (points 0 to 7, with point 7 equal to point 0), pushed
    ''' sideways by offset and scaled by 0.9. It then adds a ring of points on each side of the
    ''' outline, offset by thickness, and fills the band between the rings with 7 quads.
    ''' </summary>
    Private Sub Zeichenkreuz_ArrowStabInDirection(ByVal l1 As Double, ByVal l2 As Double, ByVal l3 As Double, ByVal br1 As Double, ByVal br2 As Double, ByVal offset As Double, ByVal thickness As Double)
        Dim LayerIndex As Integer
        Dim mFactor As Double
        Dim points(24) As AS_Point3d
        Dim points3D(24) As AS_Point3d

        ' draw arrow point to current coord direction
        LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau
        mFactor = 0.9
        thickness = thickness * mFactor
        ' Every y value is multiplied by -LeftRight, so changing the sign of LeftRight mirrors the
        ' whole shape across local x.
        points(0) = New AS_Point3d(l1 * mFactor, (offset + br1) * -_DrawEngine.LeftRight * mFactor, 0)
        points(1) = New AS_Point3d(l2 * mFactor, (offset + br1) * -_DrawEngine.LeftRight * mFactor, 0)
        points(2) = New AS_Point3d(l2 * mFactor, (offset + br2) * -_DrawEngine.LeftRight * mFactor, 0)
        points(3) = New AS_Point3d(l3 * mFactor, (offset + 0) * -_DrawEngine.LeftRight * mFactor, 0)
        points(4) = New AS_Point3d(l2 * mFactor, (offset + -br2) * -_DrawEngine.LeftRight * mFactor, 0)
        points(5) = New AS_Point3d(l2 * mFactor, (offset + -br1) * -_DrawEngine.LeftRight * mFactor, 0)
        points(6) = New AS_Point3d(l1 * mFactor, (offset + -br1) * -_DrawEngine.LeftRight * mFactor, 0)
        points(7) = New AS_Point3d(l1 * mFactor, (offset + br1) * -_DrawEngine.LeftRight * mFactor, 0)

        ' Points 8 to 15 shift each outline corner by thickness, and points 16 to 23 shift it by
        ' the opposite amount. Head corners move 1.7 times as far, and the tip moves twice as far
        ' along x, which widens the band where the outline turns sharply.
        points(8) = New AS_Point3d(points(0).X - thickness, points(0).Y + thickness * -_DrawEngine.LeftRight, 0)
        points(9) = New AS_Point3d(points(1).X - thickness, points(1).Y + thickness * -_DrawEngine.LeftRight, 0)
        points(10) = New AS_Point3d(points(2).X - thickness, points(2).Y + (thickness * 1.7) * -_DrawEngine.LeftRight, 0)
        points(11) = New AS_Point3d(points(3).X + (thickness * 2), points(3).Y + 0, 0)
        points(12) = New AS_Point3d(points(4).X - thickness, points(4).Y - (thickness * 1.7) * -_DrawEngine.LeftRight, 0)
        points(13) = New AS_Point3d(points(5).X - thickness, points(5).Y - thickness * -_DrawEngine.LeftRight, 0)
        points(14) = New AS_Point3d(points(6).X - thickness, points(6).Y - thickness * -_DrawEngine.LeftRight, 0)
        points(15) = New AS_Point3d(points(7).X - thickness, points(7).Y + thickness * -_DrawEngine.LeftRight, 0)

        points(16) = New AS_Point3d(points(0).X + thickness, points(0).Y - thickness * -_DrawEngine.LeftRight, 0)
        points(17) = New AS_Point3d(points(1).X + thickness, points(1).Y - thickness * -_DrawEngine.LeftRight, 0)
        points(18) = New AS_Point3d(points(2).X + thickness, points(2).Y - (thickness * 1.7) * -_DrawEngine.LeftRight, 0)
        points(19) = New AS_Point3d(points(3).X - (thickness * 2), points(3).Y + 0, 0)
        points(20) = New AS_Point3d(points(4).X + thickness, points(4).Y + (thickness * 1.7) * -_DrawEngine.LeftRight, 0)
        points(21) = New AS_Point3d(points(5).X + thickness, points(5).Y + thickness * -_DrawEngine.LeftRight, 0)
        points(22) = New AS_Point3d(points(6).X + thickness, points(6).Y + thickness * -_DrawEngine.LeftRight, 0)
        points(23) = New AS_Point3d(points(7).X + thickness, points(7).Y - thickness * -_DrawEngine.LeftRight, 0)

        Setpoints(_DrawEngine.AngleCurr, points, points3D, 23)

        LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans_Trans
        ' Quad k joins inner edge k+8 to k+9 with outer edge k+17 to k+16. k = 0 to 6 covers all 7
        ' outline edges.
        For k = 0 To 6
            _GL_Drawing.AddQuad(Nothing, points3D(k + 8).X, points3D(k + 8).Y, points3D(k + 8).Z,
                                         points3D(k + 9).X, points3D(k + 9).Y, points3D(k + 9).Z,
                                         points3D(k + 17).X, points3D(k + 17).Y, points3D(k + 17).Z,
                                         points3D(k + 16).X, points3D(k + 16).Y, points3D(k + 16).Z,
                                         LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        Next

    End Sub
    ''' <summary>
    ''' Applies the same band technique to a rectangle running from l1 to l2 along x with half-width
    ''' br1, shifted by offset. The outline is points 0 to 4 (point 4 equals point 0), the offset
    ''' rings are 5 to 9 and 10 to 14, and 4 quads cover the 4 edges. mFactor is 1 here, so sizes
    ''' are used as passed.
    ''' </summary>
    Private Sub Zeichenkreuz_ArrowRechteckInDirection(ByVal l1 As Double, ByVal l2 As Double, ByVal br1 As Double, ByVal offset As Double, ByVal thickness As Double)
        Dim LayerIndex As Integer
        Dim mFactor As Double
        Dim points(24) As AS_Point3d
        Dim points3D(24) As AS_Point3d

        ' draw arrow point to current coord direction
        LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau
        mFactor = 1
        thickness = thickness * mFactor
        points(0) = New AS_Point3d(l1 * mFactor, (offset + br1) * -_DrawEngine.LeftRight * mFactor, 0)
        points(1) = New AS_Point3d(l2 * mFactor, (offset + br1) * -_DrawEngine.LeftRight * mFactor, 0)
        points(2) = New AS_Point3d(l2 * mFactor, (offset + -br1) * -_DrawEngine.LeftRight * mFactor, 0)
        points(3) = New AS_Point3d(l1 * mFactor, (offset + -br1) * -_DrawEngine.LeftRight * mFactor, 0)
        points(4) = New AS_Point3d(l1 * mFactor, (offset + br1) * -_DrawEngine.LeftRight * mFactor, 0)

        points(5) = New AS_Point3d(points(0).X - thickness, points(0).Y + thickness * -_DrawEngine.LeftRight, 0)
        points(6) = New AS_Point3d(points(1).X + thickness, points(1).Y + thickness * -_DrawEngine.LeftRight, 0)
        points(7) = New AS_Point3d(points(2).X + thickness, points(2).Y - thickness * -_DrawEngine.LeftRight, 0)
        points(8) = New AS_Point3d(points(3).X - thickness, points(3).Y - thickness * -_DrawEngine.LeftRight, 0)
        points(9) = New AS_Point3d(points(4).X - thickness, points(4).Y + thickness * -_DrawEngine.LeftRight, 0)

        points(10) = New AS_Point3d(points(0).X + thickness, points(0).Y - thickness * -_DrawEngine.LeftRight, 0)
        points(11) = New AS_Point3d(points(1).X - thickness, points(1).Y - thickness * -_DrawEngine.LeftRight, 0)
        points(12) = New AS_Point3d(points(2).X - thickness, points(2).Y + thickness * -_DrawEngine.LeftRight, 0)
        points(13) = New AS_Point3d(points(3).X + thickness, points(3).Y + thickness * -_DrawEngine.LeftRight, 0)
        points(14) = New AS_Point3d(points(4).X + thickness, points(4).Y - thickness * -_DrawEngine.LeftRight, 0)

        Setpoints(_DrawEngine.AngleCurr, points, points3D, 14)

        LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans_Trans
        For k = 0 To 3
            _GL_Drawing.AddQuad(Nothing, points3D(k + 5).X, points3D(k + 5).Y, points3D(k + 5).Z,
                                         points3D(k + 6).X, points3D(k + 6).Y, points3D(k + 6).Z,
                                         points3D(k + 11).X, points3D(k + 11).Y, points3D(k + 11).Z,
                                         points3D(k + 10).X, points3D(k + 10).Y, points3D(k + 10).Z,
                                         LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        Next

    End Sub
    ''' <summary>
    ''' Symbol for circle drawing, oriented by _DrawEngine.Angle rather than AngleCurr. It draws a
    ''' small three-segment pointer along the angle, then either an X of two bars for the rectangle
    ''' type or a ring band shaped by the circle type and radii.
    ''' </summary>
    Private Sub Zeichenkreuz_ArrowKreisInDirection(ByVal factor As Double)
        Dim mLenPfeil As Double = 100 * factor
        Dim mLenBreite As Double = 180 * factor
        Dim mLenQuad As Double = 60 * factor
        Dim mBrQuad As Double = 40 * factor
        Dim mBrQuadHalb As Double = 15 * factor
        Dim LayerIndex As Integer
        Dim points(24) As AS_Point3d
        Dim points3D(31) As AS_Point3d

        ' draw arrow point to current coord direction
        ' Mittelpunkt:
        LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans

        points(0) = New AS_Point3d(mLenPfeil, -mBrQuadHalb / 2, 0)
        points(1) = New AS_Point3d(mLenPfeil, mBrQuadHalb / 2, 0)
        points(2) = New AS_Point3d(-mLenPfeil, mBrQuadHalb / 2, 0)
        points(3) = New AS_Point3d(-mLenPfeil, -mBrQuadHalb / 2, 0)
        Setpoints(_DrawEngine.Angle + 45, points, points3D, 3)


        points(0) = New AS_Point3d(0, 0, 0)
        points(1) = New AS_Point3d(mLenBreite, 0, 0)
        points(2) = New AS_Point3d(mLenBreite - mLenQuad / 2, -mBrQuad, 0)
        points(3) = New AS_Point3d(mLenBreite - mLenQuad, 0, 0)
        ' Segments 0-1, 1-2 and 2-3 form a 0.09 line from the centre whose tip turns into a barb
        ' through (0.075, -0.02) and back to the axis at 0.06.
        Setpoints(_DrawEngine.Angle, points, points3D, 3)


        For k = 0 To 2
            _GL_Drawing.AddLine(Nothing, points3D(k).X, points3D(k).Y, points3D(k).Z, points3D(k + 1).X,
                                points3D(k + 1).Y, points3D(k + 1).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        Next

        ' *** Kreis when Rechteck as Start

        If AS_FunktionsManger.KreisProperties.Type = AS_Kreis_Type.Rechteck Then
            mLenPfeil = 70 * factor

            points(0) = New AS_Point3d(mLenPfeil, -mBrQuadHalb / 2, 0)
            points(1) = New AS_Point3d(mLenPfeil, mBrQuadHalb / 2, 0)
            points(2) = New AS_Point3d(-mLenPfeil, mBrQuadHalb / 2, 0)
            points(3) = New AS_Point3d(-mLenPfeil, -mBrQuadHalb / 2, 0)
            Setpoints(_DrawEngine.Angle + 45, points, points3D, 3)
            LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans_Trans
            _GL_Drawing.AddQuad(Nothing, points3D(0).X, points3D(0).Y, points3D(0).Z,
                                         points3D(1).X, points3D(1).Y, points3D(1).Z,
                                         points3D(2).X, points3D(2).Y, points3D(2).Z,
                                         points3D(3).X, points3D(3).Y, points3D(3).Z,
                                         LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)

            Setpoints(_DrawEngine.Angle + 135, points, points3D, 3)

            LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans_Trans
            _GL_Drawing.AddQuad(Nothing, points3D(0).X, points3D(0).Y, points3D(0).Z,
                                         points3D(1).X, points3D(1).Y, points3D(1).Z,
                                         points3D(2).X, points3D(2).Y, points3D(2).Z,
                                         points3D(3).X, points3D(3).Y, points3D(3).Z,
                                         LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        Else
            ' *** Kreis Groesse 


            Dim tmpK_Radius_1 As Double = 1
            Dim tmpK_Radius_2 As Double = 1
            Dim tmpDelY As Double = 0
            Dim tmpDelX As Double = 0
            ' A second radius that is positive and differs from the first stretches one local axis
            ' by 1.5. Radius 2 with Radius2 1 stretches x; Radius 1 with Radius2 2 stretches y.
            ' Equal radii keep both factors at 1.
            If AS_FunktionsManger.KreisProperties.Radius2 > AS_Static.IdentischToleranz AndAlso Math.Abs(AS_FunktionsManger.KreisProperties.Radius - AS_FunktionsManger.KreisProperties.Radius2) > AS_Static.IdentischToleranz Then
                If AS_FunktionsManger.KreisProperties.Radius2 < AS_FunktionsManger.KreisProperties.Radius Then
                    tmpK_Radius_1 = 1.5
                Else
                    tmpK_Radius_2 = 1.5
                End If
            End If

            ' delX and delY below apply the same rotate-and-mirror as Setpoints, with the stretch
            ' factors applied before it.
            Dim cosinus As Double = Mathe.Cos(_DrawEngine.Angle)
            Dim sinus As Double = Mathe.Sin(_DrawEngine.Angle)


            ' *** Points 2D:

            'Anzahl Punkte
            Dim tmpPunktAnzahl As Integer
            Dim tmpK_StartIndexMitte As Integer
            Dim tmpK_AnzahlMitte As Integer
            Dim points2D(31, 1) As Double
            Dim mCircle As New AS_Circle(0, 0, mLenPfeil)
            ' Sample counts are 16 by default, 5 for Achteck and 7 for Ellipse. The outer ring
            ' fills slots 0 upward and the inner ring slots 16 upward, so the count must stay at
            ' 16 or below for the two rings not to overlap in points3D.
            tmpPunktAnzahl = 16
            If AS_FunktionsManger.KreisProperties.Type = AS_Kreis_Type.Achteck Then
                tmpPunktAnzahl = 5
            ElseIf AS_FunktionsManger.KreisProperties.Type = AS_Kreis_Type.Ellipse Then
                tmpPunktAnzahl = 7
            End If

            mCircle.GetCirclePoints(tmpPunktAnzahl, True, points2D, AS_Static.IdentischToleranz)
            For k = 0 To tmpPunktAnzahl - 1
                tmpDelX = points2D(k, 0) * tmpK_Radius_1 * cosinus + points2D(k, 1) * tmpK_Radius_2 * sinus
                tmpDelY = points2D(k, 0) * tmpK_Radius_1 * sinus + points2D(k, 1) * tmpK_Radius_2 * -cosinus
                points3D(k) = New AS_Point3d(0 + (tmpDelX * _DrawEngine.CurrKreuzCoord.VektorX.X) + (tmpDelY * _DrawEngine.CurrKreuzCoord.VektorY.X), 0 + (tmpDelX * _DrawEngine.CurrKreuzCoord.VektorX.Y) + (tmpDelY * _DrawEngine.CurrKreuzCoord.VektorY.Y), 0 + (tmpDelX * _DrawEngine.CurrKreuzCoord.VektorX.Z) + (tmpDelY * _DrawEngine.CurrKreuzCoord.VektorY.Z))
            Next

            ' innerer Kreis

            mCircle = New AS_Circle(0, 0, mLenPfeil - mBrQuadHalb)
            ' The inner ring radius is 0.05 - 0.0075 = 0.0425, which gives a band 0.0075 wide.
            mCircle.GetCirclePoints(tmpPunktAnzahl, True, points2D, AS_Static.IdentischToleranz)
            For k = 0 To tmpPunktAnzahl - 1
                tmpDelX = points2D(k, 0) * tmpK_Radius_1 * cosinus + points2D(k, 1) * tmpK_Radius_2 * sinus
                tmpDelY = points2D(k, 0) * tmpK_Radius_1 * sinus + points2D(k, 1) * tmpK_Radius_2 * -cosinus
                points3D(k + 16) = New AS_Point3d(0 + (tmpDelX * _DrawEngine.CurrKreuzCoord.VektorX.X) + (tmpDelY * _DrawEngine.CurrKreuzCoord.VektorY.X), 0 + (tmpDelX * _DrawEngine.CurrKreuzCoord.VektorX.Y) + (tmpDelY * _DrawEngine.CurrKreuzCoord.VektorY.Y), 0 + (tmpDelX * _DrawEngine.CurrKreuzCoord.VektorX.Z) + (tmpDelY * _DrawEngine.CurrKreuzCoord.VektorY.Z))
            Next


            ' Circle and Ellipse leave the band open between the last and first sample. Other
            ' types get this closing quad, which completes their ring.
            LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans_Trans
            ' Flaeche:
            If AS_FunktionsManger.KreisProperties.Type = AS_Kreis_Type.Circle OrElse
                AS_FunktionsManger.KreisProperties.Type = AS_Kreis_Type.Ellipse Then
            Else
                ' quad zwischen letztem und erstem Punkt:
                _GL_Drawing.AddQuad(Nothing, points3D(tmpPunktAnzahl - 1).X, points3D(tmpPunktAnzahl - 1).Y, points3D(tmpPunktAnzahl - 1).Z,
                                         points3D(0).X, points3D(0).Y, points3D(0).Z,
                                         points3D(16).X, points3D(16).Y, points3D(16).Z,
                                         points3D(tmpPunktAnzahl - 1 + 16).X, points3D(tmpPunktAnzahl - 1 + 16).Y, points3D(tmpPunktAnzahl - 1 + 16).Z,
                                         LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
            End If

            ' Kreis:
            tmpK_StartIndexMitte = 0
            ' Quads run from the start index to the end index inclusive, each joining k to k+1 on
            ' both rings. By default that is 0 to n-2, so with n = 5 the quads 0 to 3 plus the
            ' closing quad make 5 faces. Circle draws only 2 to 8 (7 of its 16 gaps), and Ellipse
            ' draws 1 to 3; each is a partial arc.
            tmpK_AnzahlMitte = tmpPunktAnzahl - 2
            If AS_FunktionsManger.KreisProperties.Type = AS_Kreis_Type.Circle Then
                tmpK_StartIndexMitte = 2
                tmpK_AnzahlMitte = 8
            ElseIf AS_FunktionsManger.KreisProperties.Type = AS_Kreis_Type.Ellipse Then
                tmpK_StartIndexMitte = 1
                tmpK_AnzahlMitte = 3
            End If

            ' Inhalt:
            For k = tmpK_StartIndexMitte To tmpK_AnzahlMitte
                _GL_Drawing.AddQuad(Nothing, points3D(k).X, points3D(k).Y, points3D(k).Z,
                                         points3D(k + 1).X, points3D(k + 1).Y, points3D(k + 1).Z,
                                         points3D(k + 1 + 16).X, points3D(k + 1 + 16).Y, points3D(k + 1 + 16).Z,
                                         points3D(k + 16).X, points3D(k + 16).Y, points3D(k + 16).Z,
                                         LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Symbol for line drawing at _DrawEngine.Angle. It draws a 0.11 stroke ending in an arrowhead
    ''' whose barbs reach (0.085, ±0.01), then a plus sign of two bars 0.07 long and 0.0075 wide at
    ''' the centre.
    ''' </summary>
    Private Sub Zeichenkreuz_ArrowTextInDirection(ByVal factor As Double)
        Dim mLenPfeil As Double = 100 * factor
        Dim mLenBreite As Double = 220 * factor
        Dim mLenQuad As Double = 100 * factor
        Dim mBrQuad As Double = 20 * factor
        Dim mBrQuadHalb As Double = 15 * factor
        Dim LayerIndex As Integer
        Dim points(24) As AS_Point3d
        Dim points3D(31) As AS_Point3d

        ' draw arrow point to current coord direction
        ' Mittelpunkt:
        LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans

        ' *** Strich

        points(0) = New AS_Point3d(0, 0, 0)
        points(1) = New AS_Point3d(mLenBreite, 0, 0)
        points(2) = New AS_Point3d(mLenBreite - mLenQuad / 2, -mBrQuad, 0)
        points(3) = New AS_Point3d(mLenBreite - mLenQuad / 2, mBrQuad, 0)
        points(4) = New AS_Point3d(mLenBreite, 0, 0)
        ' Segments 0-1, 1-2, 2-3 and 3-4 draw the stroke and then a triangle outline at the tip,
        ' because point 4 repeats point 1.
        Setpoints(_DrawEngine.Angle, points, points3D, 4)
        For k = 0 To 3
            _GL_Drawing.AddLine(Nothing, points3D(k).X, points3D(k).Y, points3D(k).Z, points3D(k + 1).X,
                                points3D(k + 1).Y, points3D(k + 1).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        Next
        ' *** rect
        mLenPfeil = 70 * factor

        points(0) = New AS_Point3d(mLenPfeil, -mBrQuadHalb / 2, 0)
        points(1) = New AS_Point3d(mLenPfeil, mBrQuadHalb / 2, 0)
        points(2) = New AS_Point3d(-mLenPfeil, mBrQuadHalb / 2, 0)
        points(3) = New AS_Point3d(-mLenPfeil, -mBrQuadHalb / 2, 0)
        Setpoints(_DrawEngine.Angle, points, points3D, 3)
        LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans_Trans
        _GL_Drawing.AddQuad(Nothing, points3D(0).X, points3D(0).Y, points3D(0).Z,
                                         points3D(1).X, points3D(1).Y, points3D(1).Z,
                                         points3D(2).X, points3D(2).Y, points3D(2).Z,
                                         points3D(3).X, points3D(3).Y, points3D(3).Z,
                                         LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)

        ' *** rund 


        Setpoints(_DrawEngine.Angle + 90, points, points3D, 3)
        LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans_Trans
        _GL_Drawing.AddQuad(Nothing, points3D(0).X, points3D(0).Y, points3D(0).Z,
                                         points3D(1).X, points3D(1).Y, points3D(1).Z,
                                         points3D(2).X, points3D(2).Y, points3D(2).Z,
                                         points3D(3).X, points3D(3).Y, points3D(3).Z,
                                         LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)

    End Sub
#Region " Selection "
    ''' <summary>
    ''' Builds four selection wedges around the centre, one for each quadrant direction AngleCurr +
    ''' q·90. Points 0 to 2 lie at inner radius l4 and points 3 to 5 at outer radius l5. Points 1,
    ''' 2, 4 and 5 are turned +45 and -45 from the quadrant direction using l6 and l7. Without
    ''' highlight it adds tagged shapes to the select world; with highlight it adds visible filled
    ''' wedges for the given token.
    ''' </summary>
    Private Sub Zeichenkreuz_SelectionArea(ByVal l4 As Double, ByVal l5 As Double, ByVal l6 As Double, ByVal l7 As Double, ByVal pOnlyPositionPoints As Boolean, ByVal pIsHeighlighted As Boolean, ByVal layerIndex As AS_glDrawing.AS_LayerType, ByVal token As AS_DrawEngine.AS_glToken)


        Dim points3D(31) As AS_Point3d
        Dim points2D(31, 1) As Double

        ' prepare selection area
        Dim Points(11) As AS_Point3d
        Dim x1 As Double
        Dim y1 As Double

        'Z-Achse
        _GL_Drawing.AddLine(New AS_glPassThrough(7), 0, 0, 0, 0, 0, 0, AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans, AS_glDrawing.AS_DrawWorldType.FunktionScaledSelect)


        'selection area with 4 quadrates
        For q = 0 To 3

            ' (x1, y1) is the unit direction of quadrant q. With AngleCurr 30, q = 1 gives the
            ' direction at 120.
            x1 = Mathe.Cos(_DrawEngine.AngleCurr + (q * 90))
            y1 = Mathe.Sin(_DrawEngine.AngleCurr + (q * 90))
            Points(0) = New AS_Point3d(l4 * x1, l4 * y1, 0)
            Points(1) = New AS_Point3d((l4 * l6) * x1 + (l4 * l7) * -y1, (l4 * l6) * y1 + (l4 * l7) * x1, 0)
            Points(2) = New AS_Point3d((l4 * l6) * x1 + (l4 * l7) * y1, (l4 * l6) * y1 + (l4 * l7) * -x1, 0)

            Points(3) = New AS_Point3d(l5 * x1, l5 * y1, 0)
            Points(4) = New AS_Point3d((l5 * l6) * x1 + (l5 * l7) * -y1, (l5 * l6) * y1 + (l5 * l7) * x1, 0)
            Points(5) = New AS_Point3d((l5 * l6) * x1 + (l5 * l7) * y1, (l5 * l6) * y1 + (l5 * l7) * -x1, 0)

            ' Punkte von points in ebene drehen:
            For j = 0 To 5
                ' The points are mapped onto the plane without Setpoints. The quadrant direction
                ' already carries the angle, and no mirror is applied here.
                points3D(j) = New AS_Point3d(0 + (Points(j).X * _DrawEngine.CurrKreuzCoord.VektorX.X) + (Points(j).Y * _DrawEngine.CurrKreuzCoord.VektorY.X), 0 + (Points(j).X * _DrawEngine.CurrKreuzCoord.VektorX.Y) + (Points(j).Y * _DrawEngine.CurrKreuzCoord.VektorY.Y), 0 + (Points(j).X * _DrawEngine.CurrKreuzCoord.VektorX.Z) + (Points(j).Y * _DrawEngine.CurrKreuzCoord.VektorY.Z))
            Next

            If pIsHeighlighted Then
                ' InKreis fills the inner wedge, both halves, in every quadrant.
                If token = AS_DrawEngine.AS_glToken.InKreis Then
                    _GL_Drawing.AddTriangle(Nothing, 0, 0, 0, points3D(0).X, points3D(0).Y, points3D(0).Z, points3D(1).X, points3D(1).Y, points3D(1).Z, layerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
                    _GL_Drawing.AddTriangle(Nothing, 0, 0, 0, points3D(0).X, points3D(0).Y, points3D(0).Z, points3D(2).X, points3D(2).Y, points3D(2).Z, layerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
                Else
                    Dim IsMinusCoord As Boolean = True
                    Dim IsPlusCoord As Boolean = True
                    Dim ID_Point As Integer = 0
                    ' The token picks one quadrant. A _m suffix suppresses the half through point
                    ' 5, and a _P suffix suppresses the half through point 4. For example,
                    ' InOrdinate_00_Y_m fills only the triangle (centre, 3, 4) in quadrant 1. A
                    ' token not listed leaves quadrant 0 with both halves.
                    Select Case token
                        Case (AS_DrawEngine.AS_glToken.InOrdinate_00_X)
                            ID_Point = 0
                        Case (AS_DrawEngine.AS_glToken.InOrdinate_00_X_m)
                            ID_Point = 0
                            IsMinusCoord = False
                        Case (AS_DrawEngine.AS_glToken.InOrdinate_00_X_P)
                            ID_Point = 0
                            IsPlusCoord = False

                        Case (AS_DrawEngine.AS_glToken.InOrdinate_00_Y)
                            ID_Point = 1
                        Case (AS_DrawEngine.AS_glToken.InOrdinate_00_Y_m)
                            ID_Point = 1
                            IsMinusCoord = False
                        Case (AS_DrawEngine.AS_glToken.InOrdinate_00_Y_P)
                            ID_Point = 1
                            IsPlusCoord = False

                        Case (AS_DrawEngine.AS_glToken.InOrdinate_00_X_90)
                            ID_Point = 2
                        Case (AS_DrawEngine.AS_glToken.InOrdinate_00_X_90_m)
                            ID_Point = 2
                            IsMinusCoord = False
                        Case (AS_DrawEngine.AS_glToken.InOrdinate_00_X_90_P)
                            ID_Point = 2
                            IsPlusCoord = False

                        Case (AS_DrawEngine.AS_glToken.InOrdinate_00_Y_90)
                            ID_Point = 3
                        Case (AS_DrawEngine.AS_glToken.InOrdinate_00_Y_90_m)
                            ID_Point = 3
                            IsMinusCoord = False
                        Case (AS_DrawEngine.AS_glToken.InOrdinate_00_Y_90_P)
                            ID_Point = 3
                            IsPlusCoord = False

                    End Select
                    ' Only the quadrant chosen by the token is filled; the other three passes of
                    ' the loop add nothing in this branch.
                    If q = ID_Point Then

                        If IsPlusCoord Then
                            _GL_Drawing.AddTriangle(Nothing, 0, 0, 0, points3D(3).X, points3D(3).Y, points3D(3).Z, points3D(4).X, points3D(4).Y, points3D(4).Z, layerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
                        End If
                        If IsMinusCoord Then
                            _GL_Drawing.AddTriangle(Nothing, 0, 0, 0, points3D(3).X, points3D(3).Y, points3D(3).Z, points3D(5).X, points3D(5).Y, points3D(5).Z, layerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
                        End If

                    End If
                End If
            Else
                ' When not highlighted, each tag encodes quadrant and part as q·1000 + part. Part
                ' 5 is a zero-length line at the outer point, parts 1 and 2 are the inner wedge
                ' halves, and parts 3 and 4 the outer wedge halves. Quadrant 2 therefore yields
                ' tags 2001 to 2005.
                _GL_Drawing.AddLine(New AS_glPassThrough(q * 1000 + 5),
                                    points3D(3).X, points3D(3).Y, points3D(3).Z, points3D(3).X, points3D(3).Y, points3D(3).Z,
                                    AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans, AS_glDrawing.AS_DrawWorldType.FunktionScaledSelect)


                ' When pOnlyPositionPoints is True, only the part-5 markers are kept.
                If pOnlyPositionPoints = False Then

                    _GL_Drawing.AddTriangle(New AS_glPassThrough(q * 1000 + 1),
                        0, 0, 0, points3D(0).X, points3D(0).Y, points3D(0).Z, points3D(1).X, points3D(1).Y, points3D(1).Z,
                        AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans, AS_glDrawing.AS_DrawWorldType.FunktionScaledSelect)
                    _GL_Drawing.AddTriangle(New AS_glPassThrough(q * 1000 + 2),
                        0, 0, 0, points3D(0).X, points3D(0).Y, points3D(0).Z, points3D(2).X, points3D(2).Y, points3D(2).Z,
                        AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans, AS_glDrawing.AS_DrawWorldType.FunktionScaledSelect)
                    _GL_Drawing.AddTriangle(New AS_glPassThrough(q * 1000 + 3),
                        0, 0, 0, points3D(3).X, points3D(3).Y, points3D(3).Z, points3D(4).X, points3D(4).Y, points3D(4).Z,
                        AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans, AS_glDrawing.AS_DrawWorldType.FunktionScaledSelect)
                    _GL_Drawing.AddTriangle(New AS_glPassThrough(q * 1000 + 4),
                        0, 0, 0, points3D(3).X, points3D(3).Y, points3D(3).Z, points3D(5).X, points3D(5).Y, points3D(5).Z,
                        AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans, AS_glDrawing.AS_DrawWorldType.FunktionScaledSelect)

                End If
            End If

        Next

    End Sub
    ''' <summary>
    ''' Draws the inner circle of radius l4 (0.02 from the callers) as 16 segments, closed from
    ''' point 15 back to point 0, in the layer passed by the caller.
    ''' </summary>
    Private Sub Zeichenkreuz_Inkreis(ByVal l4 As Double, ByVal layerIndex As Integer)
        Dim points3D(15) As AS_Point3d
        Dim points2D(15, 1) As Double

        '' selection area Inkreis
        Dim mCircle As New AS_Circle(0, 0, l4)
        mCircle.GetCirclePoints(16, True, points2D, AS_Static.IdentischToleranz)
        For k = 0 To 15
            points3D(k) = New AS_Point3d(0 + (points2D(k, 0) * _DrawEngine.CurrKreuzCoord.VektorX.X) + (points2D(k, 1) * _DrawEngine.CurrKreuzCoord.VektorY.X), 0 + (points2D(k, 0) * _DrawEngine.CurrKreuzCoord.VektorX.Y) + (points2D(k, 1) * _DrawEngine.CurrKreuzCoord.VektorY.Y), 0 + (points2D(k, 0) * _DrawEngine.CurrKreuzCoord.VektorX.Z) + (points2D(k, 1) * _DrawEngine.CurrKreuzCoord.VektorY.Z))
        Next
        _GL_Drawing.AddLine(Nothing, points3D(15).X, points3D(15).Y, points3D(15).Z, _
                                points3D(0).X, points3D(0).Y, points3D(0).Z, layerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        For k = 0 To 14
            _GL_Drawing.AddLine(Nothing, points3D(k).X, points3D(k).Y, points3D(k).Z, _
                                points3D(k + 1).X, points3D(k + 1).Y, points3D(k + 1).Z, layerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        Next
    End Sub

    ''' <summary>
    ''' Angle marker fixed at 0 to 30 degrees in the cross plane's own x and y axes; it does not
    ''' turn with AngleCurr. It is an arc band between radii 0.115 and 0.145, sampled at 0, 10, 20
    ''' and 30, with an arrowhead at the 30 end.
    ''' </summary>
    Private Sub Zeichenkreuz_Winkel(ByVal factor As Double, ByVal pIsHeighlighted As Boolean)
        Dim LayerIndex As Integer = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans
        Dim l_br_viertelKreis As Double, l_br_viertelKreis_hoch As Double, l_br_viertelKreis_halbe As Double
        Dim l_AngelNeigungSign_X As Double, l_AngelNeigungSign_Y As Double
        Dim points3D(15) As AS_Point3d
        Dim points2D(15, 1) As Double

        Dim points(11) As AS_Point3d
        Dim ang As Double

        ' *** Grafic Winkel ***************************************************
        l_br_viertelKreis = 230 * factor
        l_br_viertelKreis_hoch = l_br_viertelKreis + (60 * factor)
        l_br_viertelKreis_halbe = 30 * factor
        ' Head offset: 2·0.015 + (0.145 - 0.115) = 0.06. It pushes the head tip sideways from the
        ' band's mid radius.
        Dim l_br_viertelKreis_halbe_Mitte As Double = (2 * l_br_viertelKreis_halbe + (l_br_viertelKreis_hoch - l_br_viertelKreis)) * 1

        ' Winkel in Grad
        ang = 30
        l_AngelNeigungSign_X = Mathe.Cos(0)
        l_AngelNeigungSign_Y = Mathe.Sin(0)


        ' Winkel bottom:
        points(0) = New AS_Point3d(0, 0, 0)
        ' Inner arc points run 1 to 4 and outer arc points run 11 down to 8 at the same angles.
        ' Quads (1,2,10,11), (2,3,9,10) and (3,4,8,9) therefore tile the band, and points 1 to 11
        ' form a closed outline.
        points(1) = New AS_Point3d((l_br_viertelKreis) * l_AngelNeigungSign_X, (l_br_viertelKreis) * l_AngelNeigungSign_Y, 0)
        points(11) = New AS_Point3d((l_br_viertelKreis_hoch) * l_AngelNeigungSign_X, (l_br_viertelKreis_hoch) * l_AngelNeigungSign_Y, 0)


        l_AngelNeigungSign_X = Mathe.Cos(0 + ang / 3)
        l_AngelNeigungSign_Y = Mathe.Sin(0 + ang / 3)
        points(2) = New AS_Point3d((l_br_viertelKreis) * l_AngelNeigungSign_X, (l_br_viertelKreis) * l_AngelNeigungSign_Y, 0)
        points(10) = New AS_Point3d((l_br_viertelKreis_hoch) * l_AngelNeigungSign_X, (l_br_viertelKreis_hoch) * l_AngelNeigungSign_Y, 0)


        l_AngelNeigungSign_X = Mathe.Cos(0 + ang / 3 * 2)
        l_AngelNeigungSign_Y = Mathe.Sin(0 + ang / 3 * 2)
        points(3) = New AS_Point3d((l_br_viertelKreis) * l_AngelNeigungSign_X, (l_br_viertelKreis) * l_AngelNeigungSign_Y, 0)
        points(9) = New AS_Point3d((l_br_viertelKreis_hoch) * l_AngelNeigungSign_X, (l_br_viertelKreis_hoch) * l_AngelNeigungSign_Y, 0)


        l_AngelNeigungSign_X = Mathe.Cos(0 + ang)
        l_AngelNeigungSign_Y = Mathe.Sin(0 + ang)
        points(4) = New AS_Point3d((l_br_viertelKreis) * l_AngelNeigungSign_X, (l_br_viertelKreis) * l_AngelNeigungSign_Y, 0)
        points(8) = New AS_Point3d((l_br_viertelKreis_hoch) * l_AngelNeigungSign_X, (l_br_viertelKreis_hoch) * l_AngelNeigungSign_Y, 0)


        ' Head base: point 5 sits 0.015 inside the inner radius and point 7 sits 0.015 outside the
        ' outer one, both at 30.
        points(5) = New AS_Point3d(((l_br_viertelKreis - l_br_viertelKreis_halbe) * l_AngelNeigungSign_X), ((l_br_viertelKreis - l_br_viertelKreis_halbe) * l_AngelNeigungSign_Y), 0)
        points(7) = New AS_Point3d(((l_br_viertelKreis_hoch + l_br_viertelKreis_halbe) * l_AngelNeigungSign_X), ((l_br_viertelKreis_hoch + l_br_viertelKreis_halbe) * l_AngelNeigungSign_Y), 0)


        ' Head tip: the mid radius 0.13 along the 30 direction, plus 0.06 along its perpendicular,
        ' so the tip points further around the arc.
        points(6) = New AS_Point3d(((l_br_viertelKreis + l_br_viertelKreis_hoch) / 2 * l_AngelNeigungSign_X + l_br_viertelKreis_halbe_Mitte * -l_AngelNeigungSign_Y),
                ((l_br_viertelKreis + l_br_viertelKreis_hoch) / 2 * l_AngelNeigungSign_Y + l_br_viertelKreis_halbe_Mitte * l_AngelNeigungSign_X), 0)

        For i = 0 To 11
            points3D(i) = New AS_Point3d(0 + points(i).X * _DrawEngine.CurrKreuzCoord.VektorX.X + points(i).Y * _DrawEngine.CurrKreuzCoord.VektorY.X, 0 + points(i).X * _DrawEngine.CurrKreuzCoord.VektorX.Y + points(i).Y * _DrawEngine.CurrKreuzCoord.VektorY.Y, 0 + points(i).X * _DrawEngine.CurrKreuzCoord.VektorX.Z + points(i).Y * _DrawEngine.CurrKreuzCoord.VektorY.Z)
        Next

        ' When highlighted, only the band and head are filled. Otherwise the band is filled black
        ' in Angle status, and select-world copies tagged 10 are always added in the current
        ' layer. Then come a translucent line from the centre and an orange closed outline through
        ' points 1 to 11.
        If pIsHeighlighted Then
            LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Highlight_Hellblau
            _GL_Drawing.AddQuad(Nothing, points3D(1).X, points3D(1).Y, points3D(1).Z, points3D(2).X, points3D(2).Y, points3D(2).Z, points3D(10).X, points3D(10).Y, points3D(10).Z, points3D(11).X, points3D(11).Y, points3D(11).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
            _GL_Drawing.AddQuad(Nothing, points3D(2).X, points3D(2).Y, points3D(2).Z, points3D(3).X, points3D(3).Y, points3D(3).Z, points3D(9).X, points3D(9).Y, points3D(9).Z, points3D(10).X, points3D(10).Y, points3D(10).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
            _GL_Drawing.AddQuad(Nothing, points3D(3).X, points3D(3).Y, points3D(3).Z, points3D(4).X, points3D(4).Y, points3D(4).Z, points3D(8).X, points3D(8).Y, points3D(8).Z, points3D(9).X, points3D(9).Y, points3D(9).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
            _GL_Drawing.AddTriangle(Nothing, points3D(5).X, points3D(5).Y, points3D(5).Z, points3D(6).X, points3D(6).Y, points3D(6).Z, points3D(7).X, points3D(7).Y, points3D(7).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        Else
            If AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Angle Then
                LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Black
                _GL_Drawing.AddQuad(Nothing, points3D(1).X, points3D(1).Y, points3D(1).Z, points3D(2).X, points3D(2).Y, points3D(2).Z, points3D(10).X, points3D(10).Y, points3D(10).Z, points3D(11).X, points3D(11).Y, points3D(11).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
                _GL_Drawing.AddQuad(Nothing, points3D(2).X, points3D(2).Y, points3D(2).Z, points3D(3).X, points3D(3).Y, points3D(3).Z, points3D(9).X, points3D(9).Y, points3D(9).Z, points3D(10).X, points3D(10).Y, points3D(10).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
                _GL_Drawing.AddQuad(Nothing, points3D(3).X, points3D(3).Y, points3D(3).Z, points3D(4).X, points3D(4).Y, points3D(4).Z, points3D(8).X, points3D(8).Y, points3D(8).Z, points3D(9).X, points3D(9).Y, points3D(9).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
                _GL_Drawing.AddTriangle(Nothing, points3D(5).X, points3D(5).Y, points3D(5).Z, points3D(6).X, points3D(6).Y, points3D(6).Z, points3D(7).X, points3D(7).Y, points3D(7).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
            End If

            _GL_Drawing.AddQuad(New AS_glPassThrough(10), points3D(1).X, points3D(1).Y, points3D(1).Z, points3D(2).X, points3D(2).Y, points3D(2).Z, points3D(10).X, points3D(10).Y, points3D(10).Z, points3D(11).X, points3D(11).Y, points3D(11).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaledSelect)
            _GL_Drawing.AddQuad(New AS_glPassThrough(10), points3D(2).X, points3D(2).Y, points3D(2).Z, points3D(3).X, points3D(3).Y, points3D(3).Z, points3D(9).X, points3D(9).Y, points3D(9).Z, points3D(10).X, points3D(10).Y, points3D(10).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaledSelect)
            _GL_Drawing.AddQuad(New AS_glPassThrough(10), points3D(3).X, points3D(3).Y, points3D(3).Z, points3D(4).X, points3D(4).Y, points3D(4).Z, points3D(8).X, points3D(8).Y, points3D(8).Z, points3D(9).X, points3D(9).Y, points3D(9).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaledSelect)
            _GL_Drawing.AddTriangle(New AS_glPassThrough(10), points3D(5).X, points3D(5).Y, points3D(5).Z, points3D(6).X, points3D(6).Y, points3D(6).Z, points3D(7).X, points3D(7).Y, points3D(7).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaledSelect)

            LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans

            _GL_Drawing.AddLine(Nothing, points3D(0).X, points3D(0).Y, points3D(0).Z, points3D(1).X, points3D(1).Y, points3D(1).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
            LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Orange
            _GL_Drawing.AddLine(Nothing, points3D(1).X, points3D(1).Y, points3D(1).Z, points3D(11).X, points3D(11).Y, points3D(11).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)

            For k = 1 To 10
                _GL_Drawing.AddLine(Nothing, points3D(k).X, points3D(k).Y, points3D(k).Z, points3D(k + 1).X, points3D(k + 1).Y, points3D(k + 1).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
            Next

        End If
    End Sub
    ''' <summary>
    ''' Rotation-axis symbol centred 0.16 along local -x of the cross plane; it does not turn with
    ''' AngleCurr. Two triangles point ±0.0425 along y, each with a 0.06 base, and a bar 0.01 wide
    ''' and 0.015 tall joins them at their bases.
    ''' </summary>
    Private Sub Zeichenkreuz_DrehAchse(ByVal factor As Double, ByVal pIsHeighlighted As Boolean)
        Dim LayerIndex As Integer = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Trans
        Dim l1 As Double, l2 As Double, l4 As Double, l5 As Double, l6 As Double
        Dim points3D(15) As AS_Point3d

        Dim points2D(9) As AS_Point2d

        ' *** Grafic Drehachse ***************************************************
        l1 = 320 * factor
        l2 = 85 * factor
        l4 = 120 * factor
        l5 = 30 * factor
        l6 = 20 * factor

        points2D(0) = New AS_Point2d(-l1 - (l6) / 2, (l5) / 2)
        points2D(1) = New AS_Point2d(-l1 - (l4) / 2, (l5) / 2)
        points2D(2) = New AS_Point2d(-l1 - (0), (l2))
        points2D(3) = New AS_Point2d(-l1 + (l4) / 2, (l5) / 2)
        points2D(4) = New AS_Point2d(-l1 + (l6) / 2, (l5) / 2)
        points2D(5) = New AS_Point2d(-l1 + (l6) / 2, -(l5) / 2)
        points2D(6) = New AS_Point2d(-l1 + (l4) / 2, -(l5) / 2)
        points2D(7) = New AS_Point2d(-l1 - (0), -(l2))
        points2D(8) = New AS_Point2d(-l1 - (l4) / 2, -(l5) / 2)
        points2D(9) = New AS_Point2d(-l1 - (l6) / 2, -(l5) / 2)

        For i = 0 To 9
            points3D(i) = New AS_Point3d(0 + points2D(i).X * _DrawEngine.CurrKreuzCoord.VektorX.X + points2D(i).Y * _DrawEngine.CurrKreuzCoord.VektorY.X, 0 + points2D(i).X * _DrawEngine.CurrKreuzCoord.VektorX.Y + points2D(i).Y * _DrawEngine.CurrKreuzCoord.VektorY.Y, 0 + points2D(i).X * _DrawEngine.CurrKreuzCoord.VektorX.Z + points2D(i).Y * _DrawEngine.CurrKreuzCoord.VektorY.Z)
        Next


        ' The highlighted fill uses quad (1, 3, 6, 8), spanning the full head-base width. The
        ' black fill in Axis mode uses the narrower bar (0, 4, 5, 9). The select-world shapes
        ' tagged 12 use the wide quad. When not highlighted, the outline is an orange closed
        ' ten-point polygon.
        If pIsHeighlighted Then
            LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Highlight_Hellblau
            _GL_Drawing.AddTriangle(Nothing, points3D(1).X, points3D(1).Y, points3D(1).Z, points3D(2).X, points3D(2).Y, points3D(2).Z, points3D(3).X, points3D(3).Y, points3D(3).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)

            _GL_Drawing.AddQuad(Nothing, points3D(1).X, points3D(1).Y, points3D(1).Z, points3D(3).X, points3D(3).Y, points3D(3).Z, points3D(6).X, points3D(6).Y, points3D(6).Z, points3D(8).X, points3D(8).Y, points3D(8).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)

            _GL_Drawing.AddTriangle(Nothing, points3D(6).X, points3D(6).Y, points3D(6).Z, points3D(7).X, points3D(7).Y, points3D(7).Z, points3D(8).X, points3D(8).Y, points3D(8).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        Else
            If AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Axis Then
                LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Black
                _GL_Drawing.AddTriangle(Nothing, points3D(1).X, points3D(1).Y, points3D(1).Z, points3D(2).X, points3D(2).Y, points3D(2).Z, points3D(3).X, points3D(3).Y, points3D(3).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
                _GL_Drawing.AddQuad(Nothing, points3D(0).X, points3D(0).Y, points3D(0).Z, points3D(4).X, points3D(4).Y, points3D(4).Z, points3D(5).X, points3D(5).Y, points3D(5).Z, points3D(9).X, points3D(9).Y, points3D(9).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
                _GL_Drawing.AddTriangle(Nothing, points3D(6).X, points3D(6).Y, points3D(6).Z, points3D(7).X, points3D(7).Y, points3D(7).Z, points3D(8).X, points3D(8).Y, points3D(8).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
            End If
            LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Black

            _GL_Drawing.AddTriangle(New AS_glPassThrough(12), points3D(1).X, points3D(1).Y, points3D(1).Z, points3D(2).X, points3D(2).Y, points3D(2).Z, points3D(3).X, points3D(3).Y, points3D(3).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaledSelect)
            _GL_Drawing.AddQuad(New AS_glPassThrough(12), points3D(1).X, points3D(1).Y, points3D(1).Z, points3D(3).X, points3D(3).Y, points3D(3).Z, points3D(6).X, points3D(6).Y, points3D(6).Z, points3D(8).X, points3D(8).Y, points3D(8).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaledSelect)
            _GL_Drawing.AddTriangle(New AS_glPassThrough(12), points3D(6).X, points3D(6).Y, points3D(6).Z, points3D(7).X, points3D(7).Y, points3D(7).Z, points3D(8).X, points3D(8).Y, points3D(8).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaledSelect)

            LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Orange
            _GL_Drawing.AddLine(Nothing, points3D(0).X, points3D(0).Y, points3D(0).Z, points3D(9).X, points3D(9).Y, points3D(9).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
            For k = 0 To 8
                _GL_Drawing.AddLine(Nothing, points3D(k).X, points3D(k).Y, points3D(k).Z, points3D(k + 1).X, points3D(k + 1).Y, points3D(k + 1).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Z arrow along the plane's Z axis. When not highlighted it draws a square shaft from height
    ''' l6 to l1 - l2, and it always draws an 8-sided cone from base height l1 - l2 with radius l3
    ''' up to the tip at l1. With the caller's sizes, the shaft has radius 0.005 and runs from
    ''' 0.0075 to 0.085, and the cone has radius 0.0225 and rises to 0.13.
    ''' </summary>
    Private Sub Zeichenkreuz_Z_Pfeil(ByVal factor As Double, ByVal pIsHeighlighted As Boolean, ByVal layerIndex As Integer, ByVal pfeilLayerIndex As Integer, ByVal l1 As Double, ByVal l2 As Double, ByVal l3 As Double, ByVal l4 As Double, ByVal l6 As Double, ByVal pSelect As Boolean)
        ' Zeichenkreuz groessem for: "z" Pfeil:
        If AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Axis Then

        End If

        Dim points3D(15) As AS_Point3d
        Dim points2D(15, 1) As Double

        Dim k As Integer
        Dim Points(11) As AS_Point3d
        Dim innerer_radius As Double

        innerer_radius = l1
        Dim mCircle As New AS_Circle(0, 0, l4)
        If pIsHeighlighted = False Then

            ' innerer kreis "z" pfeil:
            ' kleine pfeil circle:

            mCircle.GetCirclePoints(4, True, points2D, AS_Static.IdentischToleranz)
            ' Four circle points give a square cross-section. Slots 0 to 3 hold the bottom ring
            ' and slots 5 to 8 the top ring. Slots 4 and 9 repeat slots 0 and 5, so quad k can use
            ' k+1 and k+6 without wrapping.
            For k = 0 To 3
                points3D(k) = New AS_Point3d(0 + (points2D(k, 0) * _DrawEngine.CurrKreuzCoord.VektorX.X) + (points2D(k, 1) * _DrawEngine.CurrKreuzCoord.VektorY.X) + (l6 * _DrawEngine.CurrKreuzCoord.VektorZ.X), 0 + (points2D(k, 0) * _DrawEngine.CurrKreuzCoord.VektorX.Y) + (points2D(k, 1) * _DrawEngine.CurrKreuzCoord.VektorY.Y) + (l6 * _DrawEngine.CurrKreuzCoord.VektorZ.Y), 0 + (points2D(k, 0) * _DrawEngine.CurrKreuzCoord.VektorX.Z) + (points2D(k, 1) * _DrawEngine.CurrKreuzCoord.VektorY.Z) + (l6 * _DrawEngine.CurrKreuzCoord.VektorZ.Z))
            Next
            For k = 0 To 3
                points3D(k + 5) = New AS_Point3d(0 + (points2D(k, 0) * _DrawEngine.CurrKreuzCoord.VektorX.X) + (points2D(k, 1) * _DrawEngine.CurrKreuzCoord.VektorY.X) + ((l1 - (l2)) * _DrawEngine.CurrKreuzCoord.VektorZ.X), 0 + (points2D(k, 0) * _DrawEngine.CurrKreuzCoord.VektorX.Y) + (points2D(k, 1) * _DrawEngine.CurrKreuzCoord.VektorY.Y) + ((l1 - (l2)) * _DrawEngine.CurrKreuzCoord.VektorZ.Y), 0 + (points2D(k, 0) * _DrawEngine.CurrKreuzCoord.VektorX.Z) + (points2D(k, 1) * _DrawEngine.CurrKreuzCoord.VektorY.Z) + ((l1 - (l2)) * _DrawEngine.CurrKreuzCoord.VektorZ.Z))
            Next
            points3D(4) = New AS_Point3d(points3D(0).X, points3D(0).Y, points3D(0).Z)
            points3D(9) = New AS_Point3d(points3D(5).X, points3D(5).Y, points3D(5).Z)

            For k = 0 To 3
                _GL_Drawing.AddQuad(Nothing, points3D(k).X, points3D(k).Y, points3D(k).Z,
                                             points3D(k + 1).X, points3D(k + 1).Y, points3D(k + 1).Z,
                                             points3D(k + 5 + 1).X, points3D(k + 5 + 1).Y, points3D(k + 5 + 1).Z,
                                             points3D(k + 5).X, points3D(k + 5).Y, points3D(k + 5).Z,
                                             layerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
            Next


        End If

        ' aussere Kreis more grossem Viertel Kreis:
        mCircle = New AS_Circle(0, 0, l3)
        ' The cone base uses 8 samples in slots 0 to 7, with slot 8 repeating slot 0. Slot 9 is
        ' the apex, so triangle k joins k, k+1 and the tip. Offsets x2 and y2 are 0, which leaves
        ' the cone centred on the axis.
        mCircle.GetCirclePoints(8, True, points2D, AS_Static.IdentischToleranz)

        Dim x1 As Double = Mathe.Cos(_DrawEngine.Angle)
        Dim y1 As Double = Mathe.Sin(_DrawEngine.Angle)

        Dim x2 As Double = 0
        Dim y2 As Double = 0
        For k = 0 To 7
            points3D(k) = New AS_Point3d(0 + ((points2D(k, 0) + x2) * _DrawEngine.CurrKreuzCoord.VektorX.X) + ((points2D(k, 1) + y2) * _DrawEngine.CurrKreuzCoord.VektorY.X) + ((l1 - (l2)) * _DrawEngine.CurrKreuzCoord.VektorZ.X), 0 + ((points2D(k, 0) + x2) * _DrawEngine.CurrKreuzCoord.VektorX.Y) + ((points2D(k, 1) + y2) * _DrawEngine.CurrKreuzCoord.VektorY.Y) + ((l1 - (l2)) * _DrawEngine.CurrKreuzCoord.VektorZ.Y), 0 + ((points2D(k, 0) + x2) * _DrawEngine.CurrKreuzCoord.VektorX.Z) + ((points2D(k, 1) + y2) * _DrawEngine.CurrKreuzCoord.VektorY.Z) + ((l1 - (l2)) * _DrawEngine.CurrKreuzCoord.VektorZ.Z))

        Next
        points3D(9) = New AS_Point3d(0 + (x2 * _DrawEngine.CurrKreuzCoord.VektorX.X) + (y2 * _DrawEngine.CurrKreuzCoord.VektorY.X) + (l1 * _DrawEngine.CurrKreuzCoord.VektorZ.X), 0 + (x2 * _DrawEngine.CurrKreuzCoord.VektorX.Y) + (y2 * _DrawEngine.CurrKreuzCoord.VektorY.Y) + (l1 * _DrawEngine.CurrKreuzCoord.VektorZ.Y), 0 + (x2 * _DrawEngine.CurrKreuzCoord.VektorX.Z) + (y2 * _DrawEngine.CurrKreuzCoord.VektorY.Z) + (l1 * _DrawEngine.CurrKreuzCoord.VektorZ.Z))
        points3D(8) = New AS_Point3d(points3D(0).X, points3D(0).Y, points3D(0).Z)

        ' "z" pfeil Dreieck

        If pIsHeighlighted Then
            ' When highlighted, only the cone is drawn, in the yellow layer. The shaft was skipped
            ' above, and the layerIndex argument is replaced inside the loop.
            For k = 0 To 7
                layerIndex = AS_glDrawing.AS_LayerType.Kreutz_Gelb

                _GL_Drawing.AddTriangle(Nothing, points3D(k).X, points3D(k).Y, points3D(k).Z,
                                            points3D(k + 1).X, points3D(k + 1).Y, points3D(k + 1).Z,
                                             points3D(9).X, points3D(9).Y, points3D(9).Z,
                                            layerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
            Next


        Else
            For k = 0 To 7
                If AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Axis Then

                End If

                _GL_Drawing.AddTriangle(Nothing, points3D(k).X, points3D(k).Y, points3D(k).Z,
                                            points3D(k + 1).X, points3D(k + 1).Y, points3D(k + 1).Z,
                                             points3D(9).X, points3D(9).Y, points3D(9).Z,
                                            pfeilLayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
            Next
        End If


    End Sub

    ''' <summary>
    ''' Tilt symbol standing perpendicular to the cross plane. The local point (x, 0, -y) puts each
    ''' circle sample into the x-z plane, and Setpoints then turns it by AngleCurr and maps it with
    ''' VektorZ. Segments 2 to 7 of the first 9 samples of a 32-point circle are drawn for radii
    ''' 0.13 and 0.115, followed by an open arrowhead at 22 degrees.
    ''' </summary>
    Private Sub Zeichenkreuz_Neigungs_Pfeil(ByVal factor As Double)
        Dim LayerIndex As Integer = AS_glDrawing.AS_LayerType.Kreutz_Dunkelblau
        Dim l1 As Double, l2 As Double, l4 As Double
        Dim points3D(15) As AS_Point3d

        Dim points2D(31, 1) As Double

        Dim points(11) As AS_Point3d

        ' *** Grafic neigungs circles ***************************************************
        l1 = 260 * factor
        l2 = 230 * factor
        l4 = 30 * factor


        ' circle outsite:

        Dim mCircle As New AS_Circle(0, 0, l1)
        mCircle.GetCirclePoints(32, True, points2D, AS_Static.IdentischToleranz)


        For k = 0 To 8
            points(k) = New AS_Point3d((points2D(k, 0)), 0, -(points2D(k, 1)))
        Next
        Setpoints(_DrawEngine.AngleCurr, points, points3D, 8)
        For k = 2 To 7
            _GL_Drawing.AddLine(Nothing, points3D(k).X, points3D(k).Y, points3D(k).Z, points3D(k + 1).X, points3D(k + 1).Y, points3D(k + 1).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        Next


        ' circle insite:


        mCircle = New AS_Circle(0, 0, l2)
        mCircle.GetCirclePoints(32, True, points2D, AS_Static.IdentischToleranz)


        For k = 0 To 8
            points(k) = New AS_Point3d((points2D(k, 0)), 0, -(points2D(k, 1)))
        Next
        Setpoints(_DrawEngine.AngleCurr, points, points3D, 8)
        For k = 2 To 7
            _GL_Drawing.AddLine(Nothing, points3D(k).X, points3D(k).Y, points3D(k).Z, points3D(k + 1).X, points3D(k + 1).Y, points3D(k + 1).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        Next

        ' *** Grafic Winkel ***************************************************
        l1 = 230 * factor
        l2 = l1 + (30 * factor)
        l4 = 30 * factor
        Dim l5 As Double = (2 * l4 + (l2 - l1)) * 1
        Dim l6 As Double = 22  'Rotationswinkel(in degree)
        ' Tip offset: the mid radius 0.1225 times tan 22, about 0.0495. It is placed along the
        ' direction perpendicular to the 22 ray within the x-z plane.
        Dim l7 As Double = (l1 + l2) / 2 * Mathe.Tan(l6)
        Dim l_cos As Double = Mathe.Cos(l6)
        Dim l_sin As Double = Mathe.Sin(l6)
        ' Points 0 and 4 sit on the inner and outer radius at 22. Points 1 and 3 lie 0.015 further
        ' in and out, and point 2 is the tip. The chain 0-1-2-3-4 is left open.
        points(0) = New AS_Point3d((l1) * l_cos, 0, (l1) * l_sin)
        points(4) = New AS_Point3d((l2) * l_cos, 0, (l2) * l_sin)
        points(1) = New AS_Point3d(((l1 - l4) * l_cos), 0, ((l1 - l4) * l_sin))
        points(3) = New AS_Point3d(((l2 + l4) * l_cos), 0, ((l2 + l4) * l_sin))

        points(2) = New AS_Point3d((l1 + l2) / 2 * l_cos + (l7) * l_sin, 0, (l1 + l2) / 2 * l_sin + (l7) * -l_cos)
        Setpoints(_DrawEngine.AngleCurr, points, points3D, 4)
        For k = 0 To 3
            _GL_Drawing.AddLine(Nothing, points3D(k).X, points3D(k).Y, points3D(k).Z, points3D(k + 1).X, points3D(k + 1).Y, points3D(k + 1).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        Next

    End Sub
    ''' <summary>
    ''' Flat arrow at AngleCurr in the cross plane. The shaft runs from 0.015 to 0.095 with
    ''' half-width 0.004, the head has half-width 0.02, and the tip is at 0.14. The fill (shaft quad
    ''' and head triangle) is added only when pIsHeighlighted; the dark blue outline is always
    ''' drawn.
    ''' </summary>
    Private Sub Zeichenkreuz_NeigungsPreview_Pfeil(ByVal factor As Double, ByVal pIsHeighlighted As Boolean)
        Dim br1 As Double, l1 As Double, l2 As Double, l4 As Double
        Dim LayerIndex As Integer = AS_glDrawing.AS_LayerType.Kreutz_Hellblau_Pfeil
        Dim points3D(15) As AS_Point3d
        Dim points2D(15, 1) As Double

        Dim points(11) As AS_Point3d


        ' *** Grafic Pfeil preview ***************************************************
        br1 = 30 * factor
        l1 = 190 * factor
        l2 = 280 * factor
        l4 = 8 * factor
        Dim l5 As Double = 40 * factor

        ' arrows points2:neigung preview
        points(0) = New AS_Point3d(0, 0, 0)
        points(1) = New AS_Point3d(br1, 0, 0)
        points(2) = New AS_Point3d(br1, l4, 0)
        points(3) = New AS_Point3d(l1, l4, 0)
        points(4) = New AS_Point3d(l1, l5, 0)
        points(5) = New AS_Point3d(l2, 0, 0)
        points(6) = New AS_Point3d(l1, -l5, 0)
        points(7) = New AS_Point3d(l1, -l4, 0)
        points(8) = New AS_Point3d(br1, -l4, 0)
        points(9) = New AS_Point3d(br1, 0, 0)
        ' Setpoints turns the arrow to AngleCurr and mirrors local y, which leaves this symmetric
        ' arrow unchanged in shape.
        Setpoints(_DrawEngine.AngleCurr, points, points3D, 9)

        LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Blau_Hell_Trans
        If pIsHeighlighted Then     ' only heighlighted
            _GL_Drawing.AddQuad(Nothing, points3D(2).X, points3D(2).Y, points3D(2).Z,
                 points3D(3).X, points3D(3).Y, points3D(3).Z,
                  points3D(7).X, points3D(7).Y, points3D(7).Z,
                 points3D(8).X, points3D(8).Y, points3D(8).Z,
             LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
            _GL_Drawing.AddTriangle(Nothing, points3D(4).X, points3D(4).Y, points3D(4).Z, points3D(5).X, points3D(5).Y, points3D(5).Z, points3D(6).X, points3D(6).Y, points3D(6).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        End If

        LayerIndex = AS_glDrawing.AS_LayerType.Kreutz_Dunkelblau
        For k = 0 To 8
            _GL_Drawing.AddLine(Nothing, points3D(k).X, points3D(k).Y, points3D(k).Z, points3D(k + 1).X, points3D(k + 1).Y, points3D(k + 1).Z, LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        Next

    End Sub
    ''' <summary>
    ''' Square tube along the line at AngleCurr + 90, reaching 0.25 either side of the centre, with
    ''' a cross-section of four circle points at radius 0.005. Slot 4 repeats slot 0 at each end, so
    ''' quad k joins k and k+5 to k+6 and k+1.
    ''' </summary>
    Private Sub Zeichenkreuz_Achse(ByVal factor As Double)

        ' draw central axis
        Dim LayerIndex As Integer = AS_glDrawing.AS_LayerType.Kreutz_Dunkelblau_Quad
        Dim l1 As Double, l2 As Double
        Dim points3D(15) As AS_Point3d
        Dim points2D(15, 1) As Double
        Dim points(11) As AS_Point3d

        Dim k As Integer
        Dim j As Integer

        l1 = 500 * factor
        l2 = 10 * factor    ' kleine viertel kreis um mitte punkt 4 punkt
        Dim mCircle As New AS_Circle(0, 0, l2)
        mCircle.GetCirclePoints(4, True, points2D, AS_Static.IdentischToleranz)

        ' quad:
        points2D(4, 0) = points2D(0, 0)
        points2D(4, 1) = points2D(0, 1)

        For j = 0 To 4
            points(j + 5) = New AS_Point3d(l1, points2D(j, 0), points2D(j, 1))
        Next
        For k = 0 To 4
            points(k) = New AS_Point3d(-l1, points2D(k, 0), points2D(k, 1))
        Next
        Setpoints(_DrawEngine.AngleCurr + 90, points, points3D, 9)

        'axis further way
        For k = 0 To 3
            _GL_Drawing.AddQuad(Nothing,
                                             points3D(k).X, points3D(k).Y, points3D(k).Z,
                                             points3D(k + 5).X, points3D(k + 5).Y, points3D(k + 5).Z,
                                             points3D(k + 5 + 1).X, points3D(k + 5 + 1).Y, points3D(k + 5 + 1).Z,
                                             points3D(k + 1).X, points3D(k + 1).Y, points3D(k + 1).Z,
                                              LayerIndex, AS_glDrawing.AS_DrawWorldType.FunktionScaled)
        Next

    End Sub
#End Region

    ''' <summary>
    ''' Turns points 0 to pCount (inclusive) by pAnlge with the matrix [cos sin; sin -cos], which
    ''' rotates and mirrors at once, and keeps Z. It then maps the result onto VektorX, VektorY and
    ''' VektorZ without adding an origin. At angle 0, (1, 2, 0) becomes (1, -2, 0); at 90 it becomes
    ''' (2, 1, 0). Every points entry up to pCount must be set. points3D is written in place even
    ''' though it is passed ByVal, because arrays are reference types.
    ''' </summary>
    Private Sub Setpoints(ByVal pAnlge As Double, ByVal points() As AS_Point3d, ByVal points3D() As AS_Point3d, ByVal pCount As Integer)
        Dim l_cos As Double, l_sin As Double
        Dim mPoints(pCount) As AS_Point3d
        l_cos = Mathe.Cos(pAnlge)
        l_sin = Mathe.Sin(pAnlge)
        For k = 0 To pCount
            mPoints(k) = New AS_Point3d((0 + (points(k).X * l_cos + points(k).Y * l_sin)), (0 + (points(k).X * l_sin + points(k).Y * -l_cos)), (0 + (points(k).Z)))
        Next
        For k = 0 To pCount
            points3D(k) = New AS_Point3d(0 + (mPoints(k).X * _DrawEngine.CurrKreuzCoord.VektorX.X) + (mPoints(k).Y * _DrawEngine.CurrKreuzCoord.VektorY.X) + (mPoints(k).Z * _DrawEngine.CurrKreuzCoord.VektorZ.X), 0 + (mPoints(k).X * _DrawEngine.CurrKreuzCoord.VektorX.Y) + (mPoints(k).Y * _DrawEngine.CurrKreuzCoord.VektorY.Y) + (mPoints(k).Z * _DrawEngine.CurrKreuzCoord.VektorZ.Y), 0 + (mPoints(k).X * _DrawEngine.CurrKreuzCoord.VektorX.Z) + (mPoints(k).Y * _DrawEngine.CurrKreuzCoord.VektorY.Z) + (mPoints(k).Z * _DrawEngine.CurrKreuzCoord.VektorZ.Z))
        Next

    End Sub


    ''' <summary>
    ''' Only positive deltas request a rotation-depth refresh. They record the mouse position for
    ''' ModelSpaceFeedbackRotationDepth to use on its next call. The return value comes from
    ''' _GL_Drawing.ZoomByWheel.
    ''' </summary>
    Public Function ZoomByWheel(ByVal pDelta As Integer, ByVal X As Double, ByVal Y As Double) As Boolean
        ' aber wird Model Feedback verwendet:
        _ModelFeedback_MustUpdate = True
        _Screen_MustUpdate = True
        If pDelta > 0 Then
            _RotationDepth_MustUpdate = True
            _RotationDepth_X = X
            _RotationDepth_Y = Y
        End If

        Return _GL_Drawing.ZoomByWheel(pDelta, X, Y)
    End Function
    Public Function Opengl_IsInitialised(ByVal phDC As Integer) As Boolean
        Return _GL_Drawing.Opengl_IsInitialised(phDC)
    End Function
    Public Sub OpenglDrawWorld(ByVal pType As AS_glDrawing.AS_DrawWorldType)
        _GL_Drawing.OpenglDrawWorld(pType, Me)
    End Sub
    ''' <summary>
    ''' Passes the screen flag as it stands; this class does not clear the flag after display.
    ''' </summary>
    Public Sub OpenglDisplay(ByVal phDC As Integer)
        _GL_Drawing.OpenglDisplay(phDC, _Screen_MustUpdate)
    End Sub
    Public Sub OpenglDisplayMouseClick(ByVal phDC As Integer, ByVal pMouseX As Double, ByVal pMouseY As Double, ByVal pRadius As Double)
        _GL_Drawing.OpenglDisplayMouseClick(phDC, pMouseX, pMouseY, pRadius)
    End Sub
    Public Sub SetViewPort(ByVal pPictureBoxWidth As Integer, ByVal pPictureBoxHeight As Integer)
        ' aber kein screen model feedback:
        _ModelFeedback_MustUpdate = True
        _Screen_MustUpdate = True
        _GL_Drawing.SetViewPort(pPictureBoxWidth, pPictureBoxHeight)
    End Sub
    ''' <summary>
    ''' pType and pPoints go to _GL_Drawing unchanged; Initialise uses type 0 with Nothing.
    ''' </summary>
    Public Sub ZoomToFit(ByVal pFillRatio As Double, ByVal pMargin As Integer, ByVal pOrthoMargin As Integer, ByVal pType As Integer, ByVal pPoints() As AS_Point3d)
        ' aber kein screen model feedback:
        _ModelFeedback_MustUpdate = True
        _Screen_MustUpdate = True
        _GL_Drawing.ZoomToFit(pFillRatio, pMargin, pOrthoMargin, pType, pPoints)
    End Sub

#End Region
#Region "Planes"

    ''' <summary>
    ''' Clear, set, redraw: the old CurrPlane world is emptied, the plane is taken from the engine's
    ''' current cross, and the CurrPlane world is rebuilt from that plane.
    ''' </summary>
    Public Sub SetCurrPlan(ByVal pOnlyOrigin As Boolean)
        _GL_Drawing.Clear(AS_glDrawing.AS_DrawWorldType.CurrPlane)

        ' neuen currPlane grid draw und currPlaneCoord set
        SetCurrPlaneCoord(pOnlyOrigin, _DrawEngine.CurrKreuzCoord)

        _GL_Drawing.OpenglDrawWorld(AS_glDrawing.AS_DrawWorldType.CurrPlane, Me)

    End Sub

#End Region
#Region "Selection"

    ''' <summary>
    ''' Hit test at screen position (pX, pY). It returns True whenever the feedback query succeeds,
    ''' even if neither a point nor a line was found; the ByRef flags tell what was hit. A point hit
    ''' returns one endpoint of the hit record, and a line hit returns the segment. On a face hit
    ''' without a point, the crossing of the two lines reported by the query is returned as a point
    ''' if it lies on both segments.
    ''' </summary>
    Public Function GetModelHitRecords(ByVal pX As Double, ByVal pY As Double, ByRef koordPoint As AS_Point3d, ByRef koordPointFound As Boolean,
                                   ByRef pPoint As AS_Point3d, ByRef pIsPoint As Boolean, ByRef pID As Integer, ByRef pID_Token As Integer,
                                   ByRef pGeradenP1 As AS_Point3d, ByRef pGeradenP2 As AS_Point3d, ByRef pIsGerade As Boolean,
                                   ByRef pLotPoint As AS_Point3d, ByRef pLotPointFound As Boolean,
                                   ByRef pFaceFound As Boolean, ByRef pFaceModelID As Integer, ByRef pFaceElementID As Integer,
                                   ByRef pFaceStartIndex As Integer,
                                   ByRef pFaceVektor As AS_Vector3d,
                                   ByRef pFaceMousePoint As AS_Point3d, ByRef pFaceNearestPoint As AS_Point3d,
                                   ByRef pCurvePoints As ArrayList) As Boolean

        ' Outputs are reset first, so a miss never leaves flags or IDs from an earlier call.
        ' koordPoint, pPoint and the segment points are not reset.
        pIsPoint = False
        pIsGerade = False
        pID = -1
        pID_Token = -1
        pFaceFound = False      ' für die face wo der maus drauf liegt

        Dim tmpFaceHit As Boolean
        Dim PLineIndex_DrawEntity As Integer = 0
        Dim LLineIndex_DrawEntity As Integer
        Dim LLineIndex2_DrawEntity As Integer
        LLineIndex_DrawEntity = 0
        LLineIndex2_DrawEntity = 0
        tmpFaceHit = False
        Dim PLineIsP1 As Boolean = False

        pFaceModelID = -1
        pFaceStartIndex = -1

        Dim dx As Double, dy As Double, dz As Double


        ' The query receives the current working plane and fills the point, line, face and curve
        ' outputs. The index outputs refer to AS_DrawEngine.glDrawLines, and the checks below
        ' treat -1 as no hit.
        If _GL_Drawing.ModelSpaceFeedbackHitRecords(pX, pY, _CurrPlaneCoord, koordPoint, koordPointFound,
                    tmpFaceHit, PLineIndex_DrawEntity, PLineIsP1, LLineIndex_DrawEntity, LLineIndex2_DrawEntity,
                    pLotPoint, pLotPointFound, pFaceElementID, pFaceModelID, pFaceStartIndex, pFaceFound, pFaceVektor, pFaceMousePoint, pFaceNearestPoint, pCurvePoints) Then

            ' model_Selection
            If PLineIndex_DrawEntity > -1 Then
                ' falls ein punkt im modell de maus gefunden hat
                pID = AS_DrawEngine.glDrawLines(PLineIndex_DrawEntity).ModelID
                ' A point hit takes the model ID and token from the hit line record, plus its p1
                ' endpoint when PLineIsP1 is set and its p2 endpoint otherwise.
                pID_Token = AS_DrawEngine.glDrawLines(PLineIndex_DrawEntity).Token
                pIsPoint = True
                If PLineIsP1 Then
                    pPoint = New AS_Point3d(AS_DrawEngine.glDrawLines(PLineIndex_DrawEntity).p1X, AS_DrawEngine.glDrawLines(PLineIndex_DrawEntity).p1Y, AS_DrawEngine.glDrawLines(PLineIndex_DrawEntity).p1Z)
                Else
                    pPoint = New AS_Point3d(AS_DrawEngine.glDrawLines(PLineIndex_DrawEntity).p2X, AS_DrawEngine.glDrawLines(PLineIndex_DrawEntity).p2Y, AS_DrawEngine.glDrawLines(PLineIndex_DrawEntity).p2Z)
                End If

            End If
            ' A line hit overwrites pID and pID_Token from a point hit. When both are found, the
            ' IDs come from the line while pPoint still holds the point.
            If LLineIndex_DrawEntity > -1 Then
                ' falls eine line im modell de maus gefunden hat

                pID = AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).ModelID
                pID_Token = AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).Token
                ' es ist gerade und muss eine punkt auf gerade sein:
                If Mathe.VektorLaengs3d(New AS_Point3d(AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p1X, AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p1Y, AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p1Z), New AS_Point3d(AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p2X, AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p2Y, AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p2Z), dx, dy, dz, AS_Static.IdentischToleranz) Then
                    pIsGerade = True
                    pGeradenP1 = New AS_Point3d(AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p1X, AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p1Y, AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p1Z)
                    pGeradenP2 = New AS_Point3d(AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p2X, AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p2Y, AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p2Z)

                End If

            End If

            ' Face case: the two segments from the query are intersected. t is the direction of
            ' the first segment, with tEbene from the same call, and n is the direction of the
            ' second. Their normal e must come back with status 0, and the second start must lie
            ' within tolerance of the plane through the first start with normal e. The crossing
            ' point must then fall within both segments.
            If (Not pIsPoint) AndAlso tmpFaceHit Then
                Dim pLinie1P1 As AS_Point3d
                Dim pLinie2P1 As AS_Point3d

                Dim t1 As Double
                Dim t2 As Double
                Dim t3 As Double
                Dim tEbene As Double

                Dim n1 As Double
                Dim n2 As Double
                Dim n3 As Double
                Dim nEbene As Double

                Dim e1 As Double
                Dim e2 As Double
                Dim e3 As Double

                Dim x1 As Double
                Dim y1 As Double
                Dim z1 As Double


                pLinie1P1 = New AS_Point3d(AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p1X, AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p1Y, AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p1Z)
                If Mathe.VektorLaengs3d(pLinie1P1, New AS_Point3d(AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p2X, AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p2Y, AS_DrawEngine.glDrawLines(LLineIndex_DrawEntity).p2Z), t1, t2, t3, tEbene, AS_Static.IdentischToleranz) Then
                    pLinie2P1 = New AS_Point3d(AS_DrawEngine.glDrawLines(LLineIndex2_DrawEntity).p1X, AS_DrawEngine.glDrawLines(LLineIndex2_DrawEntity).p1Y, AS_DrawEngine.glDrawLines(LLineIndex2_DrawEntity).p1Z)
                    If Mathe.VektorLaengs3d(pLinie2P1, New AS_Point3d(AS_DrawEngine.glDrawLines(LLineIndex2_DrawEntity).p2X, AS_DrawEngine.glDrawLines(LLineIndex2_DrawEntity).p2Y, AS_DrawEngine.glDrawLines(LLineIndex2_DrawEntity).p2Z), n1, n2, n3, nEbene, AS_Static.IdentischToleranz) Then

                        ' kreuzEbene von 2 Vektoren
                        If Mathe.GetNormalVektor(t1, t2, t3, 0, 0, 0, n1, n2, n3, e1, e2, e3, AS_Static.IdentischToleranz) = 0 Then
                            ' check ob punkte komplanar sind
                            ' entfernung von pLinie2P1 zu Ebene1:
                            Dim tmpEntfernung As Double

                            ' Coplanarity test: the absolute value TransformBy gives for the
                            ' second start, against the plane through the first start with normal
                            ' e, must stay below tolerance.
                            tmpEntfernung = Mathe.TransformBy(pLinie1P1, New AS_Vector3d(e1, e2, e3), pLinie2P1)
                            If Math.Abs(tmpEntfernung) < AS_Static.IdentischToleranz Then
                                ' es ist komplanar

                                ' kreuzEbene von 2 Vektoren
                                If Mathe.GetNormalVektor(t1, t2, t3, 0, 0, 0, e1, e2, e3, x1, y1, z1, AS_Static.IdentischToleranz) = 0 Then
                                    ' kreuzung von 2 ebenen
                                    Dim tmpPLine1 As New AS_Point3d(0, 0, 0)
                                    ' A second normal, built from t and e, gives the direction
                                    ' that is used with the first segment's start when
                                    ' KreuzungsPunktEbene computes the crossing with the second
                                    ' segment.
                                    If Mathe.KreuzungsPunktEbene(pLinie2P1, New AS_Vector3d(n1, n2, n3), pLinie1P1, New AS_Vector3d(x1, y1, z1), tmpPLine1) Then

                                        Dim LenP1 As Double
                                        LenP1 = Mathe.TransformBy(pLinie1P1, New AS_Vector3d(t1, t2, t3), tmpPLine1)
                                        ' The crossing is accepted only for values from -tolerance
                                        ' to tEbene + tolerance along the first segment, and for
                                        ' the same range with nEbene along the second. Points just
                                        ' past an endpoint therefore still count.
                                        If (LenP1 > -AS_Static.IdentischToleranz) AndAlso (LenP1 < (tEbene + AS_Static.IdentischToleranz)) Then
                                            Dim LenP2 As Double
                                            LenP2 = Mathe.TransformBy(pLinie2P1, New AS_Vector3d(n1, n2, n3), tmpPLine1)
                                            If (LenP2 > -AS_Static.IdentischToleranz) AndAlso (LenP2 < (nEbene + AS_Static.IdentischToleranz)) Then
                                                ' punkt befindet sich auf faces
                                                pIsPoint = True
                                                pPoint = tmpPLine1
                                            End If
                                        End If
                                    End If

                                End If
                            End If
                        End If
                    End If
                End If
            End If

            Return True

        End If

        Return False
    End Function
    ''' <summary>
    ''' Runs the depth query at most once per ZoomByWheel request, because the flag is cleared
    ''' first. It returns True only if a request was pending and the query succeeded. The index,
    ''' model index and point found are discarded here.
    ''' </summary>
    Public Function ModelSpaceFeedbackRotationDepth() As Boolean
        Dim retValState As Boolean
        Dim index As Integer
        Dim ModellIndex As Integer
        Dim pPoint As AS_Point3d

        If _RotationDepth_MustUpdate Then
            _RotationDepth_MustUpdate = False

            pPoint = New AS_Point3d()
            If _GL_Drawing.ModelSpaceFeedbackRotationDepth(_RotationDepth_X, _RotationDepth_Y, index, ModellIndex, pPoint) Then

                retValState = True
            End If
        End If

        Return retValState
    End Function
    Public Function ZeichenkreuzGetPosition(ByRef pMiddleX As Double, ByRef pMiddleY As Double, ByRef pY() As Double, ByRef pX() As Double) As Boolean
        Return _GL_Drawing.ZeichenkreuzGetPosition(pMiddleX, pMiddleY, pY, pX)
    End Function
    ''' <summary>
    ''' Returns the part of the cross under (pX, pY) as an AS_glToken.
    ''' </summary>
    Public Function ZeichenkreuzHitRecords(ByVal pX As Double, ByVal pY As Double) As AS_DrawEngine.AS_glToken
        Return _GL_Drawing.ZeichenkreuzHitRecords(pX, pY)
    End Function
    Public Sub SelectMouseMove(ByVal pType As Integer, ByVal pP1 As AS_Point3d, ByVal pP1_Ebene As AS_Point3d, ByVal pP2 As AS_Point3d, ByVal pP2_Ebene As AS_Point3d, ByVal pIsWithKreuzebene As Boolean, ByVal pFaceStartIndex As Integer)
        _GL_Drawing.SelectMouseMove(pType, pP1, pP1_Ebene, pP2, pP2_Ebene, pIsWithKreuzebene, pFaceStartIndex)
    End Sub
    Public Sub SelectMouseClear()
        _GL_Drawing.SelectMouseClear()
    End Sub
    Public Sub SelectMouseMoveStart()
        _GL_Drawing.SelectMouseMoveStart()
    End Sub
    Public Sub SelectMouseMoveAdd(ByVal pType As Integer, ByVal pP1 As AS_Point3d, ByVal pP1_Ebene As AS_Point3d, ByVal pP2 As AS_Point3d, ByVal pP2_Ebene As AS_Point3d, ByVal pIsWithKreuzebene As Boolean, ByVal pIsWithConectionLine As Boolean)
        _GL_Drawing.SelectMouseMoveAdd(pType, pP1, pP1_Ebene, pP2, pP2_Ebene, pIsWithKreuzebene, pIsWithConectionLine)
    End Sub
    Public Sub SelectMouseMoveEnd()
        _GL_Drawing.SelectMouseMoveEnd()
    End Sub

    ''' <summary>
    ''' Raises both update flags, then returns the base-angle and tilt differences through the ByRef
    ''' arguments.
    ''' </summary>
    Public Sub GetCameraToZeichenkreuzAxis(ByRef pDelGrundWinkel As Double, ByRef pDelNeigung As Double)
        _ModelFeedback_MustUpdate = True
        _Screen_MustUpdate = True
        _GL_Drawing.GetCameraToZeichenkreuzAxis(pDelGrundWinkel, pDelNeigung)
    End Sub
    'RubberPoints:
    Public Sub GetRubberPoint(ByVal pIndex As Integer, ByRef pX As Double, ByRef pY As Double)
        _GL_Drawing.GetRubberPoint(pIndex, pX, pY)
    End Sub
    Public Sub SetRubberPoint(ByVal pX As Double, ByVal pY As Double, ByRef pIndex As Integer)
        _GL_Drawing.SetRubberPoint(pX, pY, pIndex)
    End Sub

    Public Sub DrawModelSelection(ByVal pClear As Boolean)
        _GL_Drawing.DrawModelSelection(pClear)
    End Sub
    Public Sub SelectMouseMoveElement(ByVal pType As Integer, ByVal pID As Integer)
        _GL_Drawing.SelectMouseMoveElement(pType, pID)
    End Sub


    Public Sub GetRubberlineSelection(ByVal pIDs As ArrayList, ByVal pType As Integer)
        _GL_Drawing.GetRubberlineSelection(pIDs, pType)
    End Sub
    Public Sub SelectionGetNearestPoint(ByVal pID As Integer, ByRef pPoint As AS_Point3d)
        _GL_Drawing.SelectionGetNearestPoint(pID, pPoint)
    End Sub

#End Region
#Region "Fonts"
    ' on switch project
    Public Sub FontsClear()
        ' Runs only when more than one font is loaded. It keeps the font at sorted position 0 and
        ' stores it again under the key "Arial", whatever its old key was. It also sets the shared
        ' glGlyphVertexesCount back to the end recorded by that font.
        If _Fonts.Count > 1 Then
            Dim mFont As AS_Font = DirectCast(DirectCast(_Fonts.Values, IEnumerable).Cast(Of Object)().ElementAtOrDefault(0), AS_Font)
            _Fonts.Clear()
            _Fonts.Add("Arial", mFont)
            AS_DrawEngine.glGlyphVertexesCount = mFont.GlyphsEndVertexesCount
        End If
    End Sub
    ' on project load
    Public Sub FontsAdd(ByVal pName As String, ByVal pFont As System.Drawing.Font)
        ' Duplicate names are ignored, so the first font added under a key stays. Every AS_Font
        ' receives the shared GlyphVertexes buffer.
        If _Fonts.ContainsKey(pName) = False Then
            Dim mFont As New AS_Font(pName, pFont, GlyphVertexesDimCount, GlyphVertexes)
            _Fonts.Add(pName, mFont)
        End If
    End Sub
    ''' <summary>
    ''' Resolves a font name to an index, loading the font on demand. Bold adds "_B" to the key, so
    ''' bold Arial is "Arial_B". An empty name, or a name not found among the installed families,
    ''' returns 0. Example with fonts {Arial, Verdana}: a preview request for Courier returns 2, the
    ''' preview index. The same request without preview then promotes it to index 1 and moves
    ''' Verdana to 2.
    ''' </summary>
    Public Function FontGetIndex(ByVal pFontName As String, ByVal pIsBold As Boolean, ByVal pIsPreview As Boolean) As Integer
        If pFontName = "" Then Return 0
        Dim tmpBold As String = ""
        If pIsBold Then
            tmpBold = "_B"
        End If
        ' if font allready loaded
        If _Fonts.ContainsKey(pFontName & tmpBold) Then Return _Fonts.IndexOfKey(pFontName & tmpBold)

        ' A pending preview with the same key is reused. A preview request returns Count again; a
        ' real request adds the preview font to _Fonts and clears the preview.
        If _FontPreviewName = pFontName & tmpBold AndAlso _FontPreview Is Nothing = False Then
            If pIsPreview Then Return _Fonts.Count
            _Fonts.Add(_FontPreviewName, _FontPreview)
            _FontPreviewName = ""
            _FontPreview = Nothing
            Return _Fonts.IndexOfKey(pFontName & tmpBold)
        End If

        Dim tmpFont As System.Drawing.Font

        ' Families are matched by exact string equality, which is case-sensitive. The font object
        ' is created at size 8, bold when requested.
        For Each tmpFontFamily As System.Drawing.FontFamily In System.Drawing.FontFamily.Families
            If tmpFontFamily.Name = pFontName Then
                tmpFont = New System.Drawing.Font(tmpFontFamily, 8, System.Drawing.FontStyle.Regular)
                If pIsBold Then
                    tmpFont = New System.Drawing.Font(tmpFontFamily, 8, System.Drawing.FontStyle.Bold)
                End If
                ' A different preview still pending is discarded, and the shared glyph vertex
                ' count is set back to the end recorded by the font at the last sorted position.
                If _FontPreviewName.Length > 0 AndAlso Not (_FontPreview Is Nothing) Then
                    If _Fonts.Count > 0 Then
                        Dim mFont As AS_Font = DirectCast(DirectCast(_Fonts.Values, IEnumerable).Cast(Of Object)().ElementAtOrDefault(_Fonts.Count - 1), AS_Font)
                        AS_DrawEngine.glGlyphVertexesCount = mFont.GlyphsEndVertexesCount
                    End If

                    _FontPreviewName = ""
                    _FontPreview = Nothing
                End If
                ' Preview fonts stay outside _Fonts and answer at index Count. Real fonts are
                ' added through FontsAdd, and their sorted index is returned.
                If pIsPreview Then
                    _FontPreview = New AS_Font(pFontName & tmpBold, tmpFont, GlyphVertexesDimCount, GlyphVertexes)
                    _FontPreviewName = pFontName & tmpBold
                    Return _Fonts.Count
                Else

                    ' add new font:
                    FontsAdd(pFontName & tmpBold, tmpFont)
                    Return _Fonts.IndexOfKey(pFontName & tmpBold)
                End If
            End If
        Next


        Return 0

    End Function
    ''' <summary>
    ''' Indexes 0 to Count-1 map to _Fonts in sorted order, and index Count maps to the pending
    ''' preview if there is one. Any other index returns False and leaves pFont as it was.
    ''' </summary>
    Public Function GetFont(ByVal pFontIndex As Integer, ByRef pFont As AS_Font) As Boolean
        If pFontIndex > -1 AndAlso pFontIndex < _Fonts.Count Then
            pFont = DirectCast(DirectCast(_Fonts.Values, IEnumerable).Cast(Of Object)().ElementAtOrDefault(pFontIndex), AS_Font)
            Return True
        ElseIf pFontIndex > -1 AndAlso pFontIndex = _Fonts.Count AndAlso Not (_FontPreview Is Nothing) Then
            pFont = _FontPreview
            Return True
        End If
        Return False
    End Function
#End Region
#Region "Draw Model, Opengl"
#Region "Draw Model, Callback"
    'callback function to draw model:
    '----- Draw Lines
    Public Sub BeginCallback(ByVal type As Integer)

        ' as glVertex for startchar
        Dim pIndex As Integer = AS_DrawEngine.glGlyphVertexes_Add()
        ' Each call appends one entry to the shared glyph vertex list, with a fixed constant in X
        ' and the type argument in Y.
        AS_DrawEngine.glGlyphVertexes(pIndex).X = -10017
        AS_DrawEngine.glGlyphVertexes(pIndex).Y = type

    End Sub

    ''' <summary>
    ''' Copies three doubles from the native pointer and appends one entry that keeps the first as X
    ''' and the third as Y; the second value is not stored.
    ''' </summary>
    Private Shared Sub VertexCallback(ByVal data As IntPtr)
        Dim pointer(2) As Double
        Dim pIndex As Integer
        Marshal.Copy(data, pointer, 0, 3)
        pIndex = AS_DrawEngine.glGlyphVertexes_Add()
        AS_DrawEngine.glGlyphVertexes(pIndex).X = pointer(0)
        AS_DrawEngine.glGlyphVertexes(pIndex).Y = pointer(2)

    End Sub
    Private Shared Sub EndCallback()
        Dim mhuhu As Boolean = True

    End Sub
    Private Shared Sub ErrorCallback(ByVal errno As Integer)

    End Sub
#End Region
#End Region


End Class
