' Collects lines, triangles and quads into per-category lists and renders any such list with Draw,
' which colors each item by its layer and can tag it with feedback pass-through markers. DrawModel
' and DrawModelFaces draw the model itself from the shared AS_DrawEngine record arrays. Each
' visible entity owns a chain of records linked by NextIndex: DrawModel compiles its line records
' into display lists, and DrawModelFaces emits its face polygons in their own colors or textures,
' or in index-encoded colors when pIsFeedbacInit is set. SetDrawEngine must be called before
' either of them, because both read _DrawEngine.ModelSpace, and every GL call needs a current
' OpenGL context.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Diagnostics
Imports Tao.OpenGl
Imports Tao.Platform.Windows
Partial Public Class AS_glDrawing

    ''' <summary>
    ''' Display-list ids for the drawing code. DrawModel compiles its line lists at
    ''' WORLD_LIST_LINES_START plus a range number, so that block must not reach any of the fixed
    ''' ids used here.
    ''' </summary>
    Private Const WORLD_LIST As Integer = 1000000
    Private Const WORLD_LIST_FEEDBACK As Integer = 1000014
    Private Const WORLD_LIST_ADD As Integer = 1000013
    Private Const WORLD_LIST_MOVING As Integer = 1000001
    Private Const WORLD_LIST_ARROW As Integer = 1000002
    Private Const WORLD_LIST_LINES As Integer = 1000003
    Private Const WORLD_LIST_LINES_ADD As Integer = 1000012

    Private Const WORLD_LIST_GRIDLINES As Integer = 1000011
    Private Const WORLD_LIST_MOVING_LINES As Integer = 1000004
    Private Const WORLD_LIST_PREVIEW As Integer = 1000006
    Private Const WORLD_LIST_PREVIEW_SCALED As Integer = 1000017

    Private Const WORLD_LIST_CURRPLANE As Integer = 1000005
    Private Const WORLD_LIST_FUNKTION As Integer = 1000006
    Private Const WORLD_LIST_FUNKTION_SCALED As Integer = 1000007
    Private Const WORLD_LIST_FUNKTION_SELECT As Integer = 1000008
    Private Const WORLD_LIST_FUNKTION_SCALEDSELECT As Integer = 1000009
    Private Const WORLD_LIST_RUBBERLINE As Integer = 1000010
    Private Const TEXT_LIST As Integer = 1000015

    Private Const WORLD_LIST_LINES_SELECTED As Integer = 1000016
    Private Const WORLD_LIST_LINES_START As Integer = 1000100
    ''' <summary>
    ''' The number of line display lists handled by the last DrawModel run. It is reset at the start
    ''' of each run and raised once per range, whether or not the range is enabled, so a list id is
    ''' WORLD_LIST_LINES_START plus the range index.
    ''' </summary>
    Private _WORLD_LIST_LINES_count As Integer = 0

    Private _DrawEngine As AS_DrawEngine

    Private _glCamera As New AS_glCamera
    Private _glGridWorld As New AS_glGrid
    Private _glGridCurr As New AS_glGrid
    Private _ModelBoundingBox As New AS_BoundingBox

    ' World Draw Entities in Lists
    Private _Layers As New ArrayList
    Private _Entities As New ArrayList
    Private _OriginArrowEntities As New ArrayList
    Private _GridEntities As New ArrayList
    Private _CurrPlaneEntities As New ArrayList
    Private _MovingEntities As New ArrayList
    Private _FunktionEntities As New ArrayList
    Private _FunktionScaledEntities As New ArrayList
    Private _FunktionSelectEntities As New ArrayList
    Private _FunktionScaledSelectEntities As New ArrayList
    ' RubberBand
    Private _RubberbandEntities As New ArrayList

    Private _Busy As Boolean = False

    Private _hDC As Integer = 0
    Private _hGLRC As IntPtr = 0

    Private _FieldOfView As Double = 30
    Private _AspectRatio As Double = 1.0
    Private _NearPlane As Double = 0.5
    Private _FarPlane As Double = 200
    Private _ScreenWidth As Integer = 1
    Private _ScreenHeight As Integer = 1
    Private _ScreenMargin As Integer = 30

    Private _HitAreas As New ArrayList

    Private _FeedbackLinesDimCount As Integer = 500000
    Private _FeedbackLinesCount As Integer = 0
    ''' <summary>
    ''' A VB array bound is the upper index, so this array holds _FeedbackLinesDimCount + 1 elements
    ''' (0 to 500000). Changing the count field later does not resize it.
    ''' </summary>
    Private _FeedbackLines(_FeedbackLinesDimCount) As AS_Hitline1
    ''' <summary>
    ''' Filled by DrawModelFaces in feedback-init mode. Entry k holds the glDrawPolyLines index of
    ''' the face drawn with encoded color number k + 1.
    ''' </summary>
    Private _FeedbackPolygonColorIndexes As New ArrayList

    Private _ModelHitAreas As New ArrayList
    Private _ModelHitMaxima As New AS_BoundingBox2d

    Private _PositionAreas As New ArrayList
    Private _HitMaxima As New AS_BoundingBox2d
    Private _Test As Integer = 0

    Private _ClearColor As System.Drawing.Color

    Private _DisplaySavePixels() As Byte

    ''' <summary>
    ''' Texture names, indexed by the texture index that a face's Kenn 4 record carries in T.
    ''' DrawModelFaces binds TArray(T) only when T is 0 to 99 and TextureLoaded(T) is set.
    ''' </summary>
    Public TArray(100) As UInt32
    Private TextureLoaded(100) As Boolean

    Private _RubberPoints As New ArrayList
    Private _RubberLinesCount As Integer = 0

    Private _SelectionClickPoint As New AS_Point2d(0, 0)

    Public Property SelectionClickPoint() As AS_Point2d
        Get
            Return _SelectionClickPoint
        End Get
        Set(ByVal value As AS_Point2d)
            _SelectionClickPoint = value
        End Set
    End Property

    Public ReadOnly Property CameraTargetKoord() As AS_CoordinatenSystem
        Get
            Return _glCamera.TargetKoord
        End Get
    End Property

    Public Property FeedbackLinesCount() As Integer
        Get
            Return _FeedbackLinesCount
        End Get
        Set(ByVal value As Integer)
            _FeedbackLinesCount = value
        End Set
    End Property

    ''' <summary>
    ''' Replaces the field-initialized camera and grids with configured ones. The two grids get the
    ''' same constructor arguments except for their integer ids and final flag, and they get
    ''' different SetGridDistances values.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Dim ZF As Double = 1.0
        ' ZF scales the first three camera arguments together, so setting it to 2 doubles those
        ' three values.
        _glCamera = New AS_glCamera(1.5 * ZF, -2.0 * ZF, 1.7 * ZF, 0.5, 0, 0)
        _glGridWorld = New AS_glGrid(0.1, 1010, 1011, -1, New AS_Point3d(0, 0, 0), 0.5, 0.5, 0.3, 0.3, 1.01, -0.01, True)
        _glGridWorld.SetGridDistances(0.5, 1.5, 1, 7.0, 5.0, 25)

        _glGridCurr = New AS_glGrid(0.1, 1012, 1013, -1, New AS_Point3d(0, 0, 0), 0.5, 0.5, 0.3, 0.3, 1.01, -0.01, False)
        _glGridCurr.SetGridDistances(0.5, 1.5, 0.5, 7.0, 2, 25)

    End Sub

    Public Sub SetDrawEngine(ByVal pDrawEngine As AS_DrawEngine)
        _DrawEngine = pDrawEngine
    End Sub

    ''' <summary>
    ''' World clears every entity list except _GridEntities, and layers are kept as well
    ''' (ClearLayers removes them). Every other value clears only its own list, and a value with no
    ''' case does nothing.
    ''' </summary>
    Public Sub Clear(ByVal pType As AS_DrawWorldType)

        Select Case pType
            Case AS_DrawWorldType.World
                _OriginArrowEntities.Clear()
                _Entities.Clear()
                _CurrPlaneEntities.Clear()
                _MovingEntities.Clear()
                _FunktionEntities.Clear()
                _FunktionScaledEntities.Clear()
                _FunktionSelectEntities.Clear()
                _FunktionScaledSelectEntities.Clear()
                _RubberbandEntities.Clear()
            Case AS_DrawWorldType.ArrowDatum
                _OriginArrowEntities.Clear()
            Case AS_DrawWorldType.Entities
                _Entities.Clear()
            Case AS_DrawWorldType.CurrentPlane
                _CurrPlaneEntities.Clear()
            Case AS_DrawWorldType.Movings
                _MovingEntities.Clear()
            Case AS_DrawWorldType.Funktions
                _FunktionEntities.Clear()
            Case AS_DrawWorldType.FunktionsScaled
                _FunktionScaledEntities.Clear()
            Case AS_DrawWorldType.FunktionSelect
                _FunktionSelectEntities.Clear()
            Case AS_DrawWorldType.FunktionSelectScaled
                _FunktionScaledSelectEntities.Clear()
            Case AS_DrawWorldType.RubberBand
                _RubberbandEntities.Clear()
        End Select

    End Sub

    Public Sub ClearLayers()
        _Layers.Clear()
    End Sub

    ''' <summary>
    ''' Returns the layer count after the add, which is the 1-based number of the new layer: the
    ''' first AddLayer after ClearLayers returns 1. With Option Strict Off the undeclared return
    ''' type is Object, holding an Integer.
    ''' </summary>
    Public Function AddLayer(ByVal pName As String, ByVal pColor As System.Drawing.Color, ByVal pIsVisible As Boolean)
        _Layers.Add(New AS_GlLayer(pName, pColor, pIsVisible))
        Return _Layers.Count
    End Function

    ''' <summary>
    ''' Routes the line to the list chosen by pEntityType. World, or any value without a case, adds
    ''' nothing.
    ''' </summary>
    Public Sub AddLine(ByVal pPassThrough As AS_glPassThrough, ByVal pX0 As Double, ByVal pY0 As Double, ByVal pZ0 As Double, ByVal pX1 As Double, ByVal pY1 As Double, ByVal pZ1 As Double, ByVal pLayerIndex As Integer, ByVal pEntityType As AS_DrawWorldType)

        Select Case pEntityType

            Case AS_DrawWorldType.ArrowDatum
                _OriginArrowEntities.Add(New AS_GlLine(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pLayerIndex))
            Case AS_DrawWorldType.Entities
                _Entities.Add(New AS_GlLine(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pLayerIndex))
            Case AS_DrawWorldType.CurrentPlane
                _CurrPlaneEntities.Add(New AS_GlLine(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pLayerIndex))
            Case AS_DrawWorldType.Movings
                _MovingEntities.Add(New AS_GlLine(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pLayerIndex))
            Case AS_DrawWorldType.Funktions
                _FunktionEntities.Add(New AS_GlLine(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pLayerIndex))
            Case AS_DrawWorldType.FunktionsScaled
                _FunktionScaledEntities.Add(New AS_GlLine(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pLayerIndex))

            Case AS_DrawWorldType.FunktionSelect
                _FunktionSelectEntities.Add(New AS_GlLine(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pLayerIndex))
            Case AS_DrawWorldType.FunktionSelectScaled
                _FunktionScaledSelectEntities.Add(New AS_GlLine(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pLayerIndex))
            Case AS_DrawWorldType.RubberBand
                _RubberbandEntities.Add(New AS_GlLine(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pLayerIndex))

        End Select

    End Sub

    ''' <summary>
    ''' Builds a new box from the argument's six extents, given as Max then Min per axis, instead of
    ''' keeping the caller's reference.
    ''' </summary>
    Public Sub SetModelBoungingBox(ByVal pModelBoundingBox As AS_BoundingBox)
        _ModelBoundingBox = New AS_BoundingBox(pModelBoundingBox.MaxX, pModelBoundingBox.MinX, pModelBoundingBox.MaxY, pModelBoundingBox.MinY, pModelBoundingBox.MaxZ, pModelBoundingBox.MinZ)
    End Sub

    ''' <summary>
    ''' pEntityType is a numeric code here, not the enum: 0 arrow, 1 entities, 3 current plane, 4
    ''' moving, 5 to 8 the four Funktion lists, 9 rubber band. 2, or any value above 9, adds
    ''' nothing.
    ''' </summary>
    Public Sub AddTriangle(ByVal pPassThrough As AS_glPassThrough, ByVal pX0 As Double, ByVal pY0 As Double, ByVal pZ0 As Double, ByVal pX1 As Double, ByVal pY1 As Double, ByVal pZ1 As Double, ByVal pX2 As Double, ByVal pY2 As Double, ByVal pZ2 As Double, ByVal pLayerIndex As Integer, ByVal pEntityType As Byte)

        Select Case pEntityType
            Case 0
                _OriginArrowEntities.Add(New AS_GlTriangle(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pLayerIndex))
            Case 1
                _Entities.Add(New AS_GlTriangle(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pLayerIndex))
            Case 3
                _CurrPlaneEntities.Add(New AS_GlTriangle(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pLayerIndex))
            Case 4
                _MovingEntities.Add(New AS_GlTriangle(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pLayerIndex))
            Case 5
                _FunktionEntities.Add(New AS_GlTriangle(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pLayerIndex))
            Case 6
                _FunktionScaledEntities.Add(New AS_GlTriangle(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pLayerIndex))
            Case 7
                _FunktionSelectEntities.Add(New AS_GlTriangle(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pLayerIndex))
            Case 8
                _FunktionScaledSelectEntities.Add(New AS_GlTriangle(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pLayerIndex))
            Case 9
                _RubberbandEntities.Add(New AS_GlTriangle(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pLayerIndex))
        End Select

    End Sub

    ''' <summary>
    ''' Uses the same numeric codes as AddTriangle, so 2 or any value above 9 is ignored.
    ''' </summary>
    Public Sub AddQuad(ByVal pPassThrough As AS_glPassThrough, ByVal pX0 As Double, ByVal pY0 As Double, ByVal pZ0 As Double, ByVal pX1 As Double, ByVal pY1 As Double, ByVal pZ1 As Double, ByVal pX2 As Double, ByVal pY2 As Double, ByVal pZ2 As Double, ByVal pX3 As Double, ByVal pY3 As Double, ByVal pZ3 As Double, ByVal pLayerIndex As Integer, ByVal pEntityType As Byte)

        Select Case pEntityType
            Case 0
                _OriginArrowEntities.Add(New AS_GlQuad(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pX3, pY3, pZ3, pLayerIndex))
            Case 1
                _Entities.Add(New AS_GlQuad(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pX3, pY3, pZ3, pLayerIndex))
            Case 3
                _CurrPlaneEntities.Add(New AS_GlQuad(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pX3, pY3, pZ3, pLayerIndex))
            Case 4
                _MovingEntities.Add(New AS_GlQuad(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pX3, pY3, pZ3, pLayerIndex))
            Case 5
                _FunktionEntities.Add(New AS_GlQuad(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pX3, pY3, pZ3, pLayerIndex))
            Case 6
                _FunktionScaledEntities.Add(New AS_GlQuad(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pX3, pY3, pZ3, pLayerIndex))
            Case 7
                _FunktionSelectEntities.Add(New AS_GlQuad(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pX3, pY3, pZ3, pLayerIndex))
            Case 8
                _FunktionScaledSelectEntities.Add(New AS_GlQuad(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pX3, pY3, pZ3, pLayerIndex))
            Case 9
                _RubberbandEntities.Add(New AS_GlQuad(pPassThrough, pX0, pY0, pZ0, pX1, pY1, pZ1, pX2, pY2, pZ2, pX3, pY3, pZ3, pLayerIndex))
        End Select

    End Sub

    ''' <summary>
    ''' Walks the list in index order. Pass-through objects and lines are drawn only when
    ''' enableLines is set, quads and triangles only when enableEntities is set. A line, quad or
    ''' triangle is drawn only when SetColor returns True for its layer index.
    ''' </summary>
    Public Sub Draw(ByVal currEntities As ArrayList, ByVal enableEntities As Boolean, ByVal enableLines As Boolean, ByVal enablePassThrough As Boolean)
        Dim i As Integer

        For i = 0 To currEntities.Count - 1

            Select Case True
                Case TypeOf currEntities(i) Is AS_glPassThrough
                    If enableLines Then
                        Dim qPassThrough As AS_glPassThrough = CType(currEntities(i), AS_glPassThrough)
                        qPassThrough.Draw()
                    End If
                Case TypeOf currEntities(i) Is AS_GlLine
                    If enableLines Then
                        Dim qLine As AS_GlLine = CType(currEntities(i), AS_GlLine)
                        If SetColor(qLine.LayerIndex) Then
                            If enablePassThrough AndAlso Not IsNothing(qLine.PassThrough) Then
                                ' In GL_FEEDBACK render mode, glPassThrough writes a marker
                                ' holding i into the feedback buffer ahead of the primitive's
                                ' tokens, so those tokens can be matched back to currEntities(i).
                                ' In normal render mode it has no effect. The value travels as a
                                ' float and stays exact for indexes up to 2^24.
                                Gl.glPassThrough(i)
                            End If
                            qLine.Draw()
                        End If
                    End If
                Case TypeOf currEntities(i) Is AS_GlQuad
                    If enableEntities Then
                        Dim qQuad As AS_GlQuad = CType(currEntities(i), AS_GlQuad)
                        If SetColor(qQuad.LayerIndex) Then
                            If enablePassThrough AndAlso Not IsNothing(qQuad.PassThrough) Then
                                Gl.glPassThrough(i)
                            End If
                            qQuad.Draw()
                        End If
                    End If
                Case TypeOf currEntities(i) Is AS_GlTriangle
                    If enableEntities Then
                        Dim qTriangle As AS_GlTriangle = CType(currEntities(i), AS_GlTriangle)
                        If SetColor(qTriangle.LayerIndex) Then
                            If enablePassThrough AndAlso Not IsNothing(qTriangle.PassThrough) Then
                                Gl.glPassThrough(i)
                            End If
                            qTriangle.Draw()
                        End If
                    End If
            End Select
        Next


    End Sub

    ''' <summary>
    ''' Compiles with GL_COMPILE, so nothing is drawn now: one display list per range of
    ''' glDrawLines_ListStarts. Range j covers model entities ListStarts(j) to ListStarts(j+1) - 1,
    ''' so ListStarts needs ListStartsCount + 1 entries. A disabled range is not recompiled, so its
    ''' list id keeps whatever it held before. With drawLines False, only the timing runs.
    ''' </summary>
    Public Sub DrawModel(ByVal drawLines As Boolean)
        Dim sw As Stopwatch = Stopwatch.StartNew

        If drawLines Then

            Dim clr_red As Byte = 0
            Dim clr_green As Byte = 0
            Dim clr_blue As Byte = 0

            Dim First As Boolean = True
            Dim startIndex As Integer = 0
            Dim entitiesCount As Integer = 0


            _WORLD_LIST_LINES_count = 0   ' aktueller ListenZähler zurücksetzen
            entitiesCount = _DrawEngine.ModelSpace.EntitiesCount

            For j As Integer = 0 To AS_DrawEngine.glDrawLines_ListStartsCount - 1

                ' The counter is raised before the enabled check so list ids stay tied to j. For
                ' example, with range 1 disabled, range 2 still compiles into
                ' WORLD_LIST_LINES_START + 2.
                _WORLD_LIST_LINES_count += 1
                If AS_DrawEngine.glDrawLines_ListEnabled(j) Then
                    Gl.glNewList(WORLD_LIST_LINES_START + (_WORLD_LIST_LINES_count - 1), Gl.GL_COMPILE)

                    ' Only the first list starts with the color of glDrawLines(1). Byte channels
                    ' are divided by 256, so 255 becomes about 0.996, not 1.
                    If j = 0 Then Gl.glColor4f(AS_DrawEngine.glDrawLines(1).Red / 256, AS_DrawEngine.glDrawLines(1).Green / 256, AS_DrawEngine.glDrawLines(1).Blue / 256, 1)


                    ' First is reset for every list, so each compiled list sends its own first
                    ' color. A list replayed alone therefore does not depend on the color left
                    ' behind by another list.
                    First = True
                    ' A single glBegin(GL_LINES) covers the whole range. Draw2 may therefore issue
                    ' only calls that OpenGL accepts between glBegin and glEnd, and every two
                    ' vertices form one segment. glColor4f is one of the allowed calls.
                    Gl.glBegin(Gl.GL_LINES)
                    Dim vec(1) As Integer

                    For i As Integer = AS_DrawEngine.glDrawLines_ListStarts(j) To AS_DrawEngine.glDrawLines_ListStarts(j + 1) - 1

                        If AS_ModelSpace.Entities(i).IsVisible AndAlso Not AS_ModelSpace.Entities(i).IsDeleted Then

                            ' glLineStartIndex is the first record of this entity's line chain,
                            ' each record's NextIndex points to the next, and a value below 1 ends
                            ' the chain. A start of 0 or less means the entity has no lines.
                            startIndex = AS_ModelSpace.Entities(i).glLineStartIndex

                            If startIndex > 0 Then
                                ' The counter n serves only as a bound: it caps the walk at
                                ' glDrawLinesCount steps. A deleted record also stops the chain.
                                For n As Integer = 0 To AS_DrawEngine.glDrawLinesCount - 1

                                    If AS_DrawEngine.glDrawLines(startIndex).IsDeleted Then Exit For
                                    ' The color is sent only when it differs from the last one
                                    ' sent, which keeps repeated glColor calls out of the compiled
                                    ' list. For example, ten consecutive red segments emit a
                                    ' single glColor4f.
                                    If First OrElse (AS_DrawEngine.glDrawLines(startIndex).Red <> clr_red OrElse AS_DrawEngine.glDrawLines(startIndex).Green <> clr_green OrElse AS_DrawEngine.glDrawLines(startIndex).Blue <> clr_blue) Then
                                        First = False
                                        Gl.glColor4f(AS_DrawEngine.glDrawLines(startIndex).Red / 256, _
                                                    AS_DrawEngine.glDrawLines(startIndex).Green / 256, _
                                                    AS_DrawEngine.glDrawLines(startIndex).Blue / 256, 1)
                                        clr_red = AS_DrawEngine.glDrawLines(startIndex).Red
                                        clr_green = AS_DrawEngine.glDrawLines(startIndex).Green
                                        clr_blue = AS_DrawEngine.glDrawLines(startIndex).Blue
                                    End If
                                    AS_DrawEngine.glDrawLines(startIndex).Draw2()

                                    startIndex = AS_DrawEngine.glDrawLines(startIndex).NextIndex
                                    If startIndex < 1 Then Exit For
                                Next
                            End If
                        End If

                    Next

                    Gl.glEnd()
                    Gl.glEndList()
                End If
            Next

        End If


        sw.Stop()     ' Stop timing.
        Dim tsp As TimeSpan = sw.Elapsed
        Dim ms As Double = tsp.TotalMilliseconds

        ms = ms

    End Sub


    ' Draws the faces of the model
    Public Sub DrawModelFaces(ByVal pIsFeedbacInit As Boolean)


        ' Walks every visible, non-deleted entity's chain of glDrawPolyLines records and acts on
        ' each record's Kenn code: 10 stores X in ElevationFunktion, 11 sends a normal and reads
        ' the layer index, 0, 1 and 2 are a polygon's first, middle and last vertex, and 4 sets
        ' the color or texture. With pIsFeedbacInit True, each face is drawn in a color that
        ' encodes its sequence number instead of its own color or texture.
        Dim clr_red As Byte = 0
        Dim clr_green As Byte = 0
        Dim clr_blue As Byte = 0
        Dim clr_alpha As Byte = 0

        ' First forces the first plain Kenn 4 color to be sent. After that, clr_* hold the last
        ' RGBA sent, so an unchanged color is skipped.
        Dim First As Boolean = True
        First = True
        Dim i As Integer = 0
        Dim PrevAlpha As Double = 0                 ' Initialisierung

        Dim IndexLayer As Integer = -1
        Dim ElevationFunktion As Integer = -1
        ' Stays set across records and entities until a non-texture Kenn 4 record arrives. Until
        ' then, every vertex also gets the texture coordinate from its S and T.
        Dim CalculateTexCoords As Boolean = False

        Dim r As Integer = 0
        Dim g As Integer = 0
        ' r counts the faces seen in feedback-init mode. pGreenDiv65025, g and pRest split it into
        ' base-255 digits that become the blue, green and red channels.
        Dim pGreenDiv65025 As Integer = 0
        Dim pRest As Integer = 0

        ' Ini
        If pIsFeedbacInit Then _FeedbackPolygonColorIndexes.Clear()

        i = 0
        For j As Integer = 0 To _DrawEngine.ModelSpace.EntitiesCount - 1

            If AS_ModelSpace.Entities(j).IsVisible AndAlso Not AS_ModelSpace.Entities(j).IsDeleted Then

                i = AS_ModelSpace.Entities(j).glPolyLineStartIndex

                If i > 0 Then
                    For n As Integer = 0 To AS_DrawEngine.glDrawPolyLinesCount - 1

                        If AS_DrawEngine.glDrawPolyLines(i).IsDeleted Then Exit For
                        Select Case AS_DrawEngine.glDrawPolyLines(i).Kenn
                            Case Is = 10
                                ElevationFunktion = AS_DrawEngine.glDrawPolyLines(i).X
                            Case Is = 11
                                ' sendet Normalenvektor
                                Gl.glNormal3f(AS_DrawEngine.glDrawPolyLines(i).X, AS_DrawEngine.glDrawPolyLines(i).Z, -AS_DrawEngine.glDrawPolyLines(i).Y)

                                IndexLayer = AS_DrawEngine.glDrawPolyLines(i).S

                                ' _______________________________________
                                ' Durchlaufene Face in _FeedbackPolygonColorIndexes aufzeichnen
                                If pIsFeedbacInit Then

                                    ' Entry k of the list holds i for face k + 1. A color read
                                    ' back from the screen decodes to r, and list entry r - 1
                                    ' gives the face's first record.
                                    _FeedbackPolygonColorIndexes.Add(i)
                                    r += 1
                                    ' Worked example with r = 70000: pGreenDiv65025 = 1, g = 4975,
                                    ' the middle digit is 19 and pRest = 130, giving the color
                                    ' (130, 19, 1) / 255. Dividing by 255 makes each digit exactly
                                    ' one step of an 8-bit channel.
                                    pGreenDiv65025 = Fix(r / (255 * 255))
                                    g = r - pGreenDiv65025 * 255 * 255
                                    n = Fix(g / 255)
                                    pRest = g - n * 255
                                    Gl.glColor3f(pRest / 255, n / 255, pGreenDiv65025 / 255)

                                End If

                            Case Is = 0
                                ' Kenn 0 opens the polygon and sends its first vertex. The face
                                ' stays open until a Kenn 2 record sends the last vertex and calls
                                ' glEnd, so each face's records must run 0, then any 1s, then 2.
                                Gl.glBegin(Gl.GL_POLYGON)

                                ' The texture coordinate is set before glVertex3f because OpenGL
                                ' attaches the current coordinate to a vertex when the vertex is
                                ' issued.
                                If CalculateTexCoords Then
                                    GL.glTexCoord2f(AS_DrawEngine.glDrawPolyLines(i).S, AS_DrawEngine.glDrawPolyLines(i).T)
                                End If


                                ' Model (X, Y, Z) is sent as (X, Z, -Y): model Z becomes GL's
                                ' second axis and model Y is negated into the third. Kenn 11
                                ' normals use the same mapping, so they stay aligned with the
                                ' faces.
                                Gl.glVertex3f(AS_DrawEngine.glDrawPolyLines(i).X, AS_DrawEngine.glDrawPolyLines(i).Z, -AS_DrawEngine.glDrawPolyLines(i).Y)

                            Case Is = 1
                                If CalculateTexCoords Then
                                    GL.glTexCoord2f(AS_DrawEngine.glDrawPolyLines(i).S, AS_DrawEngine.glDrawPolyLines(i).T)
                                End If

                                Gl.glVertex3f(AS_DrawEngine.glDrawPolyLines(i).X, AS_DrawEngine.glDrawPolyLines(i).Z, -AS_DrawEngine.glDrawPolyLines(i).Y)

                            Case Is = 2
                                If CalculateTexCoords Then
                                    GL.glTexCoord2f(AS_DrawEngine.glDrawPolyLines(i).S, AS_DrawEngine.glDrawPolyLines(i).T)
                                End If


                                Gl.glVertex3f(AS_DrawEngine.glDrawPolyLines(i).X, AS_DrawEngine.glDrawPolyLines(i).Z, -AS_DrawEngine.glDrawPolyLines(i).Y)
                                Gl.glEnd()

                            Case Is = 4
                                ' Skipped in feedback-init mode, so the encoded pick color set at
                                ' Kenn 11 is not replaced by the face's own color or texture.
                                If pIsFeedbacInit = False Then

                                    ' T holds the texture index. An index of 0 to 99 with a loaded
                                    ' texture binds TArray(T) and sets the color to white, which
                                    ' under the default modulate mode leaves texel colors
                                    ' unchanged.
                                    If AS_DrawEngine.glDrawPolyLines(i).T > -1 Then 'TextureIndex

                                        If AS_DrawEngine.glDrawPolyLines(i).T < 100 AndAlso TextureLoaded(AS_DrawEngine.glDrawPolyLines(i).T) Then
                                            CalculateTexCoords = True

                                            Gl.glColor4f(1.0, 1.0, 1.0, 1.0)
                                            Gl.glEnable(Gl.GL_TEXTURE_2D)
                                            Gl.glBindTexture(Gl.GL_TEXTURE_2D, TArray(AS_DrawEngine.glDrawPolyLines(i).T))
                                        Else
                                            ' When T is 100 or more, or the texture is not loaded,
                                            ' texturing is switched off if it was on. The face
                                            ' then falls back to gray at 128/256 (0.5) with alpha
                                            ' 0.5.
                                            If CalculateTexCoords Then Gl.glDisable(Gl.GL_TEXTURE_2D)
                                            CalculateTexCoords = False

                                            Const Frgbt As Double = 128
                                            clr_red = Frgbt
                                            clr_green = Frgbt
                                            clr_blue = Frgbt
                                            clr_alpha = Frgbt
                                            Gl.glColor4f(clr_red / 256, clr_green / 256, clr_blue / 256, clr_alpha / 256)
                                        End If

                                    Else
                                        ' A T of -1 or less means a plain color. X, Y, Z and S
                                        ' carry red, green, blue and alpha as 0 to 255 values,
                                        ' each divided by 256.
                                        If CalculateTexCoords Then Gl.glDisable(Gl.GL_TEXTURE_2D)
                                        CalculateTexCoords = False

                                        If First OrElse (AS_DrawEngine.glDrawPolyLines(i).X <> clr_red OrElse AS_DrawEngine.glDrawPolyLines(i).Y <> clr_green OrElse AS_DrawEngine.glDrawPolyLines(i).Z <> clr_blue OrElse AS_DrawEngine.glDrawPolyLines(i).S <> clr_alpha) Then
                                            First = False
                                            Gl.glColor4f(AS_DrawEngine.glDrawPolyLines(i).X / 256, AS_DrawEngine.glDrawPolyLines(i).Y / 256, AS_DrawEngine.glDrawPolyLines(i).Z / 256, AS_DrawEngine.glDrawPolyLines(i).S / 256)
                                            clr_red = AS_DrawEngine.glDrawPolyLines(i).X
                                            clr_green = AS_DrawEngine.glDrawPolyLines(i).Y
                                            clr_blue = AS_DrawEngine.glDrawPolyLines(i).Z
                                            clr_alpha = AS_DrawEngine.glDrawPolyLines(i).S
                                        End If

                                    End If

                                End If
                        End Select

                        ' Follows the chain as DrawModel does: a NextIndex below 1 ends it, and
                        ' the For bound glDrawPolyLinesCount caps the number of steps.
                        i = AS_DrawEngine.glDrawPolyLines(i).NextIndex
                        If i < 1 Then Exit For
                    Next
                End If

            End If

        Next

        ' Texturing may still be on from the last Kenn 4 record. Switching it off here keeps later
        ' drawing untextured.
        If CalculateTexCoords Then Gl.glDisable(Gl.GL_TEXTURE_2D)
    End Sub

End Class
