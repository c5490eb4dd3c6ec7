' Builds the OpenGL display lists for interactive previews. Rubber-band shapes come from screen
' points in _RubberPoints, which _glCamera.GetKoordFromPoint turns into model coordinates. Preview
' streams come from AS_DrawEngine, where each record's Kenn code selects an action: begin a line,
' add a vertex, end it, set a colour, set a width, or supply symbol data. SetColor maps a layer
' index to the current GL colour and blend state and reports whether to draw; GetMaxima uses it to
' grow the model bounding box over visible entities. Opengl_IsInitialised must create or re-bind
' the WGL context before any of these GL calls can have an effect.
Imports System.Runtime.InteropServices
Imports Tao.OpenGl

Partial Public Class AS_glDrawing


    ''' <summary>
    ''' Recompiles display list 1000010 with the current rubber shape. At least two rubber points
    ''' are needed; with fewer, or with type None, the list is recompiled empty, so the old shape
    ''' vanishes. The colour comes from glMousePreviewVertexes(0) and the line width from
    ''' glMousePreviewVertexes(1).X. Returns True on every path shown.
    ''' </summary>
    Public Function UpdateRubberLine(ByVal pType As AS_DrawEngine.AS_RubberLineType) As Boolean 'Kapsel:AS_glDrawing
        'Zeichnet die Gummiband-Linien, Rechtecke etc. neu
        Dim UlineStyle As Byte = 0
        Dim UcolorG As Byte = 0
        Dim UcolorB As Byte = 0
        Dim Udepth As Integer = 0
        Dim Uanfang As Boolean = True
        Dim p1 As Boolean = False

        Dim p2D, p2_2D As AS_Point2d
        Dim p3D As AS_Point3d

        ' GL_COMPILE_AND_EXECUTE draws the shape now and also stores it. Reusing the same list id
        ' replaces its previous contents, so the list always holds only the latest shape.
        GL.glNewList(1000010, GL.GL_COMPILE_AND_EXECUTE)

        Select Case pType
            Case AS_DrawEngine.AS_RubberLineType.None
            Case AS_DrawEngine.AS_RubberLineType.Line
                If _RubberPoints.Count > 1 Then
                    ' Components are on a 0–255 scale and are divided by 256, so 128 gives 0.5.
                    ' Alpha is fixed at 1.
                    GL.glColor4f(AS_DrawEngine.glMousePreviewVertexes(0).X / 256.0, AS_DrawEngine.glMousePreviewVertexes(0).Y / 256.0, AS_DrawEngine.glMousePreviewVertexes(0).Z / 256.0, 1) '4. Int, hier immer voll
                    ' The width is only changed above 1 and is set back to 1 after the line, so
                    ' later drawing is not thickened. CLng rounds first: 1.4 leaves the width
                    ' alone, 3.0 gives width 3.
                    If CLng(AS_DrawEngine.glMousePreviewVertexes(1).X) > 1 Then GL.glLineWidth(CLng(AS_DrawEngine.glMousePreviewVertexes(1).X))
                    ' p3D is the output buffer that GetKoordFromPoint fills; the same object is
                    ' reused for every vertex.
                    p3D = New AS_Point3d(0, 0, 0)

                    GL.glBegin(GL.GL_LINES)
                    p2D = _RubberPoints.Item(0)
                    _glCamera.GetKoordFromPoint(p2D.X, p2D.Y, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, p3D, _DrawEngine.IsOrtho)
                    ' Model coordinates are emitted as (X, Z, -Y), making model Z the GL up axis.
                    ' Every vertex in this file uses the same mapping, so changing it here alone
                    ' would misalign previews.
                    GL.glVertex3f(p3D.X, p3D.Z, -p3D.Y)
                    p2D = _RubberPoints.Item(1)
                    _glCamera.GetKoordFromPoint(p2D.X, p2D.Y, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, p3D, _DrawEngine.IsOrtho)
                    GL.glVertex3f(p3D.X, p3D.Z, -p3D.Y)
                    GL.glEnd()

                    If CLng(AS_DrawEngine.glMousePreviewVertexes(1).X) > 1 Then GL.glLineWidth(1)
                End If

            ' The two screen points are opposite corners; the loop visits (x1,y1), (x2,y1),
            ' (x2,y2), (x1,y2) and closes back to the first.
            Case AS_DrawEngine.AS_RubberLineType.Rectangle
                If _RubberPoints.Count > 1 Then
                    GL.glColor4f(AS_DrawEngine.glMousePreviewVertexes(0).X / 256.0, AS_DrawEngine.glMousePreviewVertexes(0).Y / 256.0, AS_DrawEngine.glMousePreviewVertexes(0).Z / 256.0, 1) '4. Int, hier immer voll
                    p3D = New AS_Point3d(0, 0, 0)

                    p2D = _RubberPoints.Item(0)
                    p2_2D = _RubberPoints.Item(1)
                    ' A rectangle dragged right to left (start X larger than end X) is drawn
                    ' stippled. Pattern 63 sets the lowest six bits of the 16-bit pattern, so each
                    ' 16-pixel run draws six pixels and skips ten.
                    If p2D.X > p2_2D.X Then
                        GL.glLineStipple(1, 63)
                        GL.glEnable(GL.GL_LINE_STIPPLE)
                    End If
                    GL.glBegin(GL.GL_LINE_LOOP)
                    _glCamera.GetKoordFromPoint(p2D.X, p2D.Y, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, p3D, _DrawEngine.IsOrtho)
                    GL.glVertex3f(p3D.X, p3D.Z, -p3D.Y)
                    _glCamera.GetKoordFromPoint(p2_2D.X, p2D.Y, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, p3D, _DrawEngine.IsOrtho)
                    GL.glVertex3f(p3D.X, p3D.Z, -p3D.Y)
                    _glCamera.GetKoordFromPoint(p2_2D.X, p2_2D.Y, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, p3D, _DrawEngine.IsOrtho)
                    GL.glVertex3f(p3D.X, p3D.Z, -p3D.Y)
                    _glCamera.GetKoordFromPoint(p2D.X, p2_2D.Y, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, p3D, _DrawEngine.IsOrtho)
                    GL.glVertex3f(p3D.X, p3D.Z, -p3D.Y)
                    GL.glEnd()

                    ' Disabling stipple on both paths keeps it from leaking into later drawing.
                    GL.glDisable(GL.GL_LINE_STIPPLE)
                End If

            ' The points are first collected into a closed polyline only to test the sign of its
            ' area. Drawing then emits a cross marker at the first point plus the open chain of
            ' segments; no edge from the last point back to the first is drawn.
            Case AS_DrawEngine.AS_RubberLineType.Polygon
                If _RubberPoints.Count > 1 Then
                    GL.glColor4f(AS_DrawEngine.glMousePreviewVertexes(0).X / 256.0, AS_DrawEngine.glMousePreviewVertexes(0).Y / 256.0, AS_DrawEngine.glMousePreviewVertexes(0).Z / 256.0, 1) '4. Int, hier immer voll
                    Dim UtempPolyline As New AS_Polyline()
                    For i As Integer = 0 To _RubberPoints.Count - 1
                        p2D = _RubberPoints(i)
                        UtempPolyline.Add(New AS_Vertex2d(p2D.X, p2D.Y))
                    Next
                    UtempPolyline.Close()
                    ' When GetArea comes back negative, the whole polygon preview is stippled,
                    ' like the leftward-dragged rectangle.
                    If UtempPolyline.GetArea < 0 Then
                        GL.glLineStipple(1, 63)
                        GL.glEnable(GL.GL_LINE_STIPPLE)
                    End If

                    Dim UtempPoint As New AS_Point3d(0, 0, 0)
                    GL.glBegin(GL.GL_LINES)
                    For i As Integer = 1 To _RubberPoints.Count - 1
                        p2D = _RubberPoints(i - 1)

                        ' Only on the first pass, the two diagonals of a square spanning ±4 screen
                        ' units around the first point form an X marker. They share the GL_LINES
                        ' batch because every vertex pair is an independent segment.
                        If i = 1 Then
                            _glCamera.GetKoordFromPoint(p2D.X - 4, p2D.Y - 4, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, UtempPoint, _DrawEngine.IsOrtho)
                            GL.glVertex3f(UtempPoint.X, UtempPoint.Z, -UtempPoint.Y)
                            _glCamera.GetKoordFromPoint(p2D.X + 4, p2D.Y + 4, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, UtempPoint, _DrawEngine.IsOrtho)
                            GL.glVertex3f(UtempPoint.X, UtempPoint.Z, -UtempPoint.Y)

                            _glCamera.GetKoordFromPoint(p2D.X - 4, p2D.Y + 4, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, UtempPoint, _DrawEngine.IsOrtho)
                            GL.glVertex3f(UtempPoint.X, UtempPoint.Z, -UtempPoint.Y)
                            _glCamera.GetKoordFromPoint(p2D.X + 4, p2D.Y - 4, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, UtempPoint, _DrawEngine.IsOrtho)
                            GL.glVertex3f(UtempPoint.X, UtempPoint.Z, -UtempPoint.Y)
                        End If

                        p2_2D = _RubberPoints(i)

                        ' Each pass adds the segment from point i-1 to point i. For example, 4
                        ' points give 3 segments plus the 2 marker diagonals, which is 10 vertices
                        ' in one batch.
                        _glCamera.GetKoordFromPoint(p2D.X, p2D.Y, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, UtempPoint, _DrawEngine.IsOrtho)
                        GL.glVertex3f(UtempPoint.X, UtempPoint.Z, -UtempPoint.Y)
                        _glCamera.GetKoordFromPoint(p2_2D.X, p2_2D.Y, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, UtempPoint, _DrawEngine.IsOrtho)
                        GL.glVertex3f(UtempPoint.X, UtempPoint.Z, -UtempPoint.Y)
                    Next
                    GL.glEnd()

                    GL.glDisable(GL.GL_LINE_STIPPLE)
                End If

        End Select
        GL.glEndList()
        Return True
    End Function

    ''' <summary>
    ''' Replays the engine's preview stream into display list 1000006. For each record, Kenn 0
    ''' begins GL_LINES with this vertex and Kenn 1 emits the vertex twice, ending one segment and
    ''' starting the next. Kenn 2 emits the final vertex and ends the batch, Kenn 4 sets the colour
    ''' and Kenn 5 sets the width; other codes are skipped. Points A, B, C with codes 0, 1, 2 give
    ''' the vertices A, B, B, C, which are segments AB and BC.
    ''' </summary>
    Public Function UpdatePreview() As Boolean
        'Zeichnet die Preview-Linien neu
        Dim UlineStyle As Byte = 0
        Dim UcolorG As Byte = 0
        Dim UcolorB As Byte = 0
        Dim Udepth As Integer = 0
        Dim Uanfang As Boolean = True
        Dim p1 As Boolean = False

        GL.glNewList(1000006, GL.GL_COMPILE_AND_EXECUTE)
        For i As Integer = 0 To AS_DrawEngine.glPreviewVertexesCount - 1
            Select Case AS_DrawEngine.glPreviewVertexes(i).Kenn
                Case 0
                    GL.glBegin(GL.GL_LINES)
                    GL.glVertex3f(AS_DrawEngine.glPreviewVertexes(i).X, AS_DrawEngine.glPreviewVertexes(i).Z, -AS_DrawEngine.glPreviewVertexes(i).Y)
                Case 1
                    GL.glVertex3f(AS_DrawEngine.glPreviewVertexes(i).X, AS_DrawEngine.glPreviewVertexes(i).Z, -AS_DrawEngine.glPreviewVertexes(i).Y)
                    GL.glVertex3f(AS_DrawEngine.glPreviewVertexes(i).X, AS_DrawEngine.glPreviewVertexes(i).Z, -AS_DrawEngine.glPreviewVertexes(i).Y)
                Case 2
                    GL.glVertex3f(AS_DrawEngine.glPreviewVertexes(i).X, AS_DrawEngine.glPreviewVertexes(i).Z, -AS_DrawEngine.glPreviewVertexes(i).Y)
                    GL.glEnd()
                Case 4
                    ' glColor4f is only issued for the first colour record or when X, Y or Z
                    ' differs from the last one. The last values are held in UcolorG, UcolorB and
                    ' Udepth. CByte rounds them and raises OverflowException for values outside
                    ' 0–255.
                    If ((Uanfang) OrElse (AS_DrawEngine.glPreviewVertexes(i).X <> UcolorG OrElse AS_DrawEngine.glPreviewVertexes(i).Y <> UcolorB OrElse AS_DrawEngine.glPreviewVertexes(i).Z <> Udepth)) Then
                        Uanfang = False
                        GL.glColor4f(AS_DrawEngine.glPreviewVertexes(i).X / 256.0, AS_DrawEngine.glPreviewVertexes(i).Y / 256.0, AS_DrawEngine.glPreviewVertexes(i).Z / 256.0, 1)
                        UcolorG = CByte(AS_DrawEngine.glPreviewVertexes(i).X)
                        UcolorB = CByte(AS_DrawEngine.glPreviewVertexes(i).Y)
                        Udepth = CByte(AS_DrawEngine.glPreviewVertexes(i).Z)
                    End If

                Case 5
                    ' p1 records that a width was set, so it can be restored to 1 once after the
                    ' loop. Until then the width stays in force for all following records.
                    p1 = True
                    GL.glLineWidth(AS_DrawEngine.glPreviewVertexes(i).X)
                Case Else
            End Select
        Next
        If p1 Then GL.glLineWidth(1)

        ' The text preview is drawn before glEndList, so it is stored in the same list and replays
        ' together with the lines.
        Me._DrawEngine.ModelSpace.ModelView.DrawTextPreview()

        GL.glEndList()

        Return True
    End Function

    ''' <summary>
    ''' Uses the same stream protocol into list 1000017 and adds symbol records. Kenn 10 is the
    ''' position, 11 and 12 are two axis vectors, and 13 gives the size and type and triggers
    ''' drawing. The first three persist across symbols until overwritten, so a later 13 record
    ''' reuses earlier ones. Nothing is drawn until all three are present and the size exceeds
    ''' IdentischToleranz.
    ''' </summary>
    Public Function UpdatePreviewScaled() As Boolean
        'Zeichnet die ScaledPreview-Linien neu
        Dim UlineStyle As Byte = 0
        Dim UcolorG As Byte = 0
        Dim UcolorB As Byte = 0
        Dim Udepth As Integer = 0
        Dim Uanfang As Boolean = True
        Dim p1 As Boolean = False
        Dim UsymbolPos As AS_Point3d = Nothing
        Dim UnormalY As AS_Vector3d = Nothing
        Dim UnormalZ As AS_Vector3d = Nothing
        Dim USymbolSize As Double = 0.0
        Dim USymbolType As Integer = -1

        GL.glNewList(1000017, GL.GL_COMPILE_AND_EXECUTE)

        For i As Integer = 0 To AS_DrawEngine.glPreviewScaledVertexesCount - 1
            Select Case AS_DrawEngine.glPreviewScaledVertexes(i).Kenn
                Case 0
                    GL.glBegin(GL.GL_LINES)
                    GL.glVertex3f(AS_DrawEngine.glPreviewScaledVertexes(i).X, AS_DrawEngine.glPreviewScaledVertexes(i).Z, -AS_DrawEngine.glPreviewScaledVertexes(i).Y)
                Case 1
                    GL.glVertex3f(AS_DrawEngine.glPreviewScaledVertexes(i).X, AS_DrawEngine.glPreviewScaledVertexes(i).Z, -AS_DrawEngine.glPreviewScaledVertexes(i).Y)
                    GL.glVertex3f(AS_DrawEngine.glPreviewScaledVertexes(i).X, AS_DrawEngine.glPreviewScaledVertexes(i).Z, -AS_DrawEngine.glPreviewScaledVertexes(i).Y)
                Case 2
                    GL.glVertex3f(AS_DrawEngine.glPreviewScaledVertexes(i).X, AS_DrawEngine.glPreviewScaledVertexes(i).Z, -AS_DrawEngine.glPreviewScaledVertexes(i).Y)
                    GL.glEnd()
                Case 4
                    If ((Uanfang) OrElse (AS_DrawEngine.glPreviewScaledVertexes(i).X <> UcolorG OrElse AS_DrawEngine.glPreviewScaledVertexes(i).Y <> UcolorB OrElse AS_DrawEngine.glPreviewScaledVertexes(i).Z <> Udepth)) Then
                        Uanfang = False
                        GL.glColor4f(AS_DrawEngine.glPreviewScaledVertexes(i).X / 256.0, AS_DrawEngine.glPreviewScaledVertexes(i).Y / 256.0, AS_DrawEngine.glPreviewScaledVertexes(i).Z / 256.0, 1)
                        UcolorG = CByte(AS_DrawEngine.glPreviewScaledVertexes(i).X)
                        UcolorB = CByte(AS_DrawEngine.glPreviewScaledVertexes(i).Y)
                        Udepth = CByte(AS_DrawEngine.glPreviewScaledVertexes(i).Z)
                    End If

                Case 5
                    p1 = True
                    GL.glLineWidth(AS_DrawEngine.glPreviewScaledVertexes(i).X)

                Case 10
                    UsymbolPos = New AS_Point3d(AS_DrawEngine.glPreviewScaledVertexes(i).X, AS_DrawEngine.glPreviewScaledVertexes(i).Y, AS_DrawEngine.glPreviewScaledVertexes(i).Z)
                Case 11
                    UnormalY = New AS_Vector3d(AS_DrawEngine.glPreviewScaledVertexes(i).X, AS_DrawEngine.glPreviewScaledVertexes(i).Y, AS_DrawEngine.glPreviewScaledVertexes(i).Z)
                Case 12
                    UnormalZ = New AS_Vector3d(AS_DrawEngine.glPreviewScaledVertexes(i).X, AS_DrawEngine.glPreviewScaledVertexes(i).Y, AS_DrawEngine.glPreviewScaledVertexes(i).Z)
                Case 13
                    USymbolSize = AS_DrawEngine.glPreviewScaledVertexes(i).X
                    USymbolType = CInt(AS_DrawEngine.glPreviewScaledVertexes(i).Y)
                    If Not (UsymbolPos Is Nothing) AndAlso Not (UnormalY Is Nothing) AndAlso Not (UnormalZ Is Nothing) AndAlso (USymbolSize > AS_Static.IdentischToleranz) Then
                        ' UmultiFaktor is the dot product of (eye − symbol position) with the
                        ' camera target's Z vector, which is the symbol's offset along that axis.
                        Dim UmultiFaktor As Double = (_glCamera.EyePoint.X - UsymbolPos.X) * _glCamera.TargetKoord.VektorZ.X + (_glCamera.EyePoint.Y - UsymbolPos.Y) * _glCamera.TargetKoord.VektorZ.Y + (_glCamera.EyePoint.Z - UsymbolPos.Z) * _glCamera.TargetKoord.VektorZ.Z
                        ' The symbol size grows with that distance and shrinks as the viewport
                        ' gets taller. Example: size 13, distance 100 and height 500 give
                        ' 13·100/13·1 = 100; at height 1000 the result is 50.
                        USymbolSize = USymbolSize * UmultiFaktor / 13.0 * (500.0 / _ScreenHeight)
                        Select Case USymbolType
                            ' Type 1 is a seven-point arrow outline in a local 2D frame with its
                            ' tip at the origin, pointing along +u. The shaft runs from u = -0.6s
                            ' to -0.2s with half-width 0.06s, and the head flares to half-width
                            ' 0.14s. Other type values draw nothing.
                            Case 1 'Länge
                                Dim ub1 As Double = USymbolSize * 0.06
                                Dim ub2 As Double = USymbolSize * 0.14
                                Dim ub3 As Double = USymbolSize * 0.4
                                Dim ub4 As Double = USymbolSize * 0.6

                                Dim tAS_Point2d(6) As AS_Point2d
                                tAS_Point2d(0) = New AS_Point2d(-ub4, ub1)
                                tAS_Point2d(1) = New AS_Point2d(ub3 - ub4, ub1)
                                tAS_Point2d(2) = New AS_Point2d(ub3 - ub4, ub2)
                                tAS_Point2d(3) = New AS_Point2d(0, 0)
                                tAS_Point2d(4) = New AS_Point2d(ub3 - ub4, -ub2)
                                tAS_Point2d(5) = New AS_Point2d(ub3 - ub4, -ub1)
                                tAS_Point2d(6) = New AS_Point2d(-ub4, -ub1)


                                Dim tAS_Point3d(6) As AS_Point3d
                                For ic As Integer = 0 To 6
                                    ' Local (u, v) maps to position + u·UnormalY + v·UnormalZ. The
                                    ' axis vectors are used as given, so their lengths also scale
                                    ' the arrow.
                                    tAS_Point3d(ic) = New AS_Point3d(UsymbolPos.X + tAS_Point2d(ic).X * UnormalY.X + tAS_Point2d(ic).Y * UnormalZ.X, UsymbolPos.Y + tAS_Point2d(ic).X * UnormalY.Y + tAS_Point2d(ic).Y * UnormalZ.Y, UsymbolPos.Z + tAS_Point2d(ic).X * UnormalY.Z + tAS_Point2d(ic).Y * UnormalZ.Z)
                                Next

                                ' Draws six edges between consecutive points; the closing edge
                                ' from point 6 back to point 0 follows.
                                For j As Integer = 0 To 5
                                    GL.glBegin(GL.GL_LINES)
                                    GL.glVertex3f(tAS_Point3d(j).X, tAS_Point3d(j).Z, -tAS_Point3d(j).Y)
                                    GL.glVertex3f(tAS_Point3d(j + 1).X, tAS_Point3d(j + 1).Z, -tAS_Point3d(j + 1).Y)
                                    GL.glEnd()
                                Next
                                GL.glBegin(GL.GL_LINES)
                                GL.glVertex3f(tAS_Point3d(6).X, tAS_Point3d(6).Z, -tAS_Point3d(6).Y)
                                GL.glVertex3f(tAS_Point3d(0).X, tAS_Point3d(0).Z, -tAS_Point3d(0).Y)
                                GL.glEnd()
                        End Select
                    End If
            End Select
        Next

        If p1 Then GL.glLineWidth(1)

        GL.glEndList()

        Return True
    End Function

    ''' <summary>
    ''' pType 0 measures _Entities, clears the box first and passes True to NextBoundingBox. pType 1
    ''' measures _MovingEntities without clearing, so they extend the existing box, and passes
    ''' False. Any other value measures _Entities without clearing and passes False. Only lines,
    ''' quads and triangles on a layer that SetColor accepts contribute.
    ''' </summary>
    Public Sub GetMaxima(ByVal pType As Byte) 'Kapsel:AS_glDrawing
        '0 = aus _Entities
        '1 = aus _MovingEntities

        Dim uEntities As ArrayList = _Entities
        Dim uMakro As Boolean = True
        Dim ufirst As Boolean = True

        Dim uUseEntities As Boolean = False
        Select Case pType
            Case 0
                uUseEntities = True
                _ModelBoundingBox.Clear() 'bei Preview soll Länge nicht berücksichtigt werden!
            Case 1
                uEntities = _MovingEntities
        End Select

        For i As Integer = 0 To uEntities.Count - 1
            If TypeOf uEntities.Item(i) Is AS_GlLine Then
                Dim uGlLine As AS_GlLine = uEntities.Item(i)
                ' SetColor doubles as the visibility test. As a side effect it also sets the GL
                ' colour and blend state, so after the loop those reflect the last entity it
                ' accepted.
                If SetColor(uGlLine.LayerIndex) Then 'nur wenn Layer uberhaupt sichtbar
                    _ModelBoundingBox.NextBoundingBox(uUseEntities, uGlLine.BoundingBox, AS_Static.IdentischToleranz)
                End If
            ElseIf TypeOf uEntities.Item(i) Is AS_GlQuad Then
                Dim uGlQuad As AS_GlQuad = uEntities.Item(i)
                If SetColor(uGlQuad.LayerIndex) Then 'nur wenn Layer uberhaupt sichtbar
                    _ModelBoundingBox.NextBoundingBox(uUseEntities, uGlQuad.BoundingBox, AS_Static.IdentischToleranz)
                End If
            ElseIf TypeOf uEntities.Item(i) Is AS_GlTriangle Then
                Dim uGlTriangle As AS_GlTriangle = uEntities.Item(i)
                If SetColor(uGlTriangle.LayerIndex) Then 'nur wenn Layer uberhaupt sichtbar
                    _ModelBoundingBox.NextBoundingBox(uUseEntities, uGlTriangle.BoundingBox, AS_Static.IdentischToleranz)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Declared without a return type, so the Boolean result comes back as Object. Indices from
    ''' 1000 up are special codes: pLayerIndex - 1000 selects a fixed colour, and translucent codes
    ''' turn blending on with alpha below 1. Unknown special codes return False.
    ''' </summary>
    Public Function SetColor(ByVal pLayerIndex As Integer) 'Kapsel:AS_glDrawing
        'Setzt opengl-Zeichenfarbe
        Dim uColorR As Single
        Dim uColorG As Single
        Dim uColorB As Single
        If pLayerIndex > 999 Then 'Spezialbdf. ab 1000
            ' Blending is switched off before every special code. Opaque codes therefore draw
            ' opaque even right after a translucent one; only the translucent cases enable it
            ' again.
            GL.glDisable(GL.GL_BLEND)

            Select Case pLayerIndex - 1000 'Farbe oder Style abh. vom EntitietypNr.
                Case 0
                    ''Globalkoordinaten-Achsen -  --> Z   (in openGL ist y unten, z oben, also vertauschen)
                    uColorR = 1
                    uColorG = 0
                    uColorB = 0
                    GL.glColor4f(uColorR, uColorG, uColorB, 1)
                Case 1
                    ''Raster
                    uColorR = 120.0 / 256 : uColorG = 120.0 / 256 : uColorB = 120.0 / 256
                    GL.glColor4f(uColorR, uColorG, uColorB, 1)
                Case 2
                    ''Ebenenkoordinaten
                    uColorR = 120.0 / 256 : uColorG = 120.0 / 256 : uColorB = 120.0 / 256
                    GL.glColor4f(uColorR, uColorG, uColorB, 1)


                    ''tafeln x y z
                Case 10
                    GL.glEnable(GL.GL_BLEND)
                    uColorR = 0 : uColorG = 0 : uColorB = 0
                    GL.glColor4f(uColorR, uColorG, uColorB, 0.2)
                Case 11
                    GL.glEnable(GL.GL_BLEND)
                    uColorR = 0.5 : uColorG = 0.5 : uColorB = 0.5
                    GL.glColor4f(uColorR, uColorG, uColorB, 0.2)

                Case 12
                    ''tafelnplan (z-ebene)
                    GL.glEnable(GL.GL_BLEND)
                    uColorR = 0 : uColorG = 0 : uColorB = 1
                    GL.glColor4f(uColorR, uColorG, uColorB, 0.4)
                Case 13
                    GL.glEnable(GL.GL_BLEND)
                    uColorR = 0 : uColorG = 0 : uColorB = 1 'dunkles blau
                    GL.glColor4f(uColorR, uColorG, uColorB, 0.2)

                Case 20
                    'Selectionsquadrat
                    uColorR = 1 / 2 : uColorG = 1 / 2 : uColorB = 1 / 2
                    GL.glColor4f(uColorR, uColorG, uColorB, 1)
                Case 21
                    'Selectionsquadrat
                    uColorR = 0 : uColorG = 0 : uColorB = 0
                    GL.glColor4f(uColorR, uColorG, uColorB, 1)
                Case 22
                    'Cursor für Selectierrechteck
                    uColorR = 128.0 / 256 : uColorG = 256.0 / 256 : uColorB = 256.0 / 256
                    GL.glColor4f(uColorR, uColorG, uColorB, 1)

                Case 23
                    'Profilspiegelbild
                    uColorR = 0.3 : uColorG = 0.3 : uColorB = 0.3
                    GL.glColor4f(uColorR, uColorG, uColorB, 1)

                Case 24
                    'WLinie
                    uColorR = 1 : uColorG = 0 : uColorB = 0
                    GL.glColor4f(uColorR, uColorG, uColorB, 1)
                Case 25
                    'WLinie von 2 .. n-1
                    uColorR = 0.8 : uColorG = 0 : uColorB = 0
                    GL.glColor4f(uColorR, uColorG, uColorB, 1)

                Case 26
                    'nSL 1
                    GL.glEnable(GL.GL_BLEND)
                    uColorR = 0 : uColorG = 0 : uColorB = 0
                    GL.glColor4f(uColorR, uColorG, uColorB, 0.1)
                Case 33
                    'nSL 1
                    GL.glEnable(GL.GL_BLEND)
                    uColorR = 0 : uColorG = 0.1 : uColorB = 0.1
                    GL.glColor4f(uColorR, uColorG, uColorB, 0.05)
                Case 34
                    'nSL 1
                    GL.glEnable(GL.GL_BLEND)
                    uColorR = 0 : uColorG = 0.1 : uColorB = 0.1
                    GL.glColor4f(uColorR, uColorG, uColorB, 0.2)
                Case 27
                    'TLinie
                    uColorR = 0 : uColorG = 0 : uColorB = 1
                    GL.glColor4f(uColorR, uColorG, uColorB, 1)
                Case 28
                    'TFlaeche
                    GL.glEnable(GL.GL_BLEND)
                    uColorR = 0 : uColorG = 0 : uColorB = 1 'dunkles blau
                    GL.glColor4f(uColorR, uColorG, uColorB, 0.3)
                Case 29
                    'nSL 2
                    GL.glEnable(GL.GL_BLEND)
                    uColorR = 0.7 : uColorG = 0 : uColorB = 0
                    GL.glColor4f(uColorR, uColorG, uColorB, 0.2)
                Case 32
                    'PreviewSelektierteFade
                    GL.glEnable(GL.GL_BLEND)
                    uColorR = 0.7 : uColorG = 0 : uColorB = 0 'rot
                    GL.glColor4f(uColorR, uColorG, uColorB, 0.4)
                Case 30
                    'Tafelfelder  hellblau
                    GL.glEnable(GL.GL_BLEND)
                    uColorR = 0 : uColorG = 0 : uColorB = 1
                    GL.glColor4f(uColorR, uColorG, uColorB, 0.1)
                Case 31
                    'Selektiertes Segment    grau
                    GL.glEnable(GL.GL_BLEND)
                    uColorR = 0.5 : uColorG = 0.5 : uColorB = 0.5
                    GL.glColor4f(uColorR, uColorG, uColorB, 0.3)
                Case Else
                    Return False

            End Select

            Return True
        End If

        ' Layer indices are 1-based: index 1 reads _Layers(0). An index of 0, a negative index, or
        ' one above the layer count returns False without touching GL state; for example, index 3
        ' with two layers fails.
        If pLayerIndex > 0 AndAlso pLayerIndex < _Layers.Count + 1 Then
            Dim uLayer As AS_GlLayer = _Layers.Item(pLayerIndex - 1)
            If uLayer.IsVisible Then
                ' Components are divided by 256, so 255 gives about 0.996 rather than 1. A hidden
                ' layer returns False and leaves the colour unchanged.
                uColorR = uLayer.Color.R / 256
                uColorG = uLayer.Color.G / 256
                uColorB = uLayer.Color.B / 256
                GL.glColor4f(uColorR, uColorG, uColorB, 1)
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Enables the current-plane grid and hands it the coordinate system; it stays enabled after
    ''' this call.
    ''' </summary>
    Public Sub SetCurrPlaneGrid(ByVal pCurrPlaneCoord As AS_CoordinatenSystem)
        _glGridCurr.Enabled = True
        _glGridCurr.Koordinaten = pCurrPlaneCoord
    End Sub

#Region "OpenGL init"
    ''' <summary>
    ''' On the first call, with no context yet, this chooses a pixel format for the device context
    ''' and creates and binds a WGL context. It then configures depth, polygon offset, lighting and
    ''' blending. Later calls only bind the existing context to the given DC. Returns whether a
    ''' context exists; if ChoosePixelFormat returns 0, it returns False with nothing created.
    ''' </summary>
    Public Function Opengl_IsInitialised(ByVal phDC As Integer) As Boolean 'Kapsel:AS_glDrawing
        'Initialisiert OpenGL auf der Form

        Dim pfd As GL.PIXELFORMATDESCRIPTOR
        Dim iPixelFormat As Integer
        Dim uglimageheight As Integer
        Dim AutoColor() As Single

        If _hGLRC = IntPtr.Zero Then
            ' The descriptor's nSize must hold the marshalled structure size for the Windows
            ' pixel-format functions to accept it.
            pfd.nSize = CUShort(System.Runtime.InteropServices.Marshal.SizeOf(GetType(GL.PIXELFORMATDESCRIPTOR)))
            pfd.nVersion = 1
            pfd.dwFlags = GL.PFD_FLAGS.PFD_DOUBLEBUFFER Or GL.PFD_FLAGS.PFD_DRAW_TO_WINDOW Or GL.PFD_FLAGS.PFD_SUPPORT_OPENGL
            pfd.iPixelType = GL.PFD_PIXEL_TYPE.PFD_TYPE_RGBA
            ' Requests 24-bit RGBA colour and a 16-bit depth buffer on a double-buffered window
            ' surface.
            pfd.cColorBits = 24
            pfd.cDepthBits = 16
            pfd.iLayerType = GL.PFD_LAYER_TYPES.PFD_MAIN_PLANE

            iPixelFormat = GL.ChoosePixelFormat(phDC, pfd)
            If iPixelFormat = 0 Then Return False
            _hDC = phDC
            iPixelFormat = GL.SetPixelFormat(phDC, iPixelFormat, pfd)

            _hGLRC = GL.wglCreateContext(phDC)
            GL.wglMakeCurrent(phDC, _hGLRC)

            GL.glClearColor(0, 0, 0, 0) 'im prinzip Hintergrundfarbe
            GL.glClearDepth(1.0F)
            GL.glEnable(GL.GL_DEPTH_TEST)
            ' The polygon offset pushes filled faces slightly back in depth, so lines drawn on the
            ' same geometry stay visible instead of flickering against it.
            GL.glEnable(GL.GL_POLYGON_OFFSET_FILL)
            GL.glPolygonOffset(1, 1)

            'Lighting:
            ReDim AutoColor(3)
            ' With colour material on, each glColor4f (for example from SetColor) sets the front
            ' ambient and diffuse material, so layer colours still show under lighting.
            GL.glEnable(GL.GL_COLOR_MATERIAL)
            GL.glColorMaterial(GL.GL_FRONT, GL.GL_AMBIENT_AND_DIFFUSE)
            '
            AutoColor(0) = 0.5
            AutoColor(1) = 0.5
            AutoColor(2) = 0.5
            AutoColor(3) = 1
            GL.glLightfv(GL.GL_LIGHT0, GL.GL_AMBIENT, AutoColor)

            AutoColor(0) = 0.8
            AutoColor(1) = 0.8
            AutoColor(2) = 0.8
            AutoColor(3) = 1
            GL.glLightfv(GL.GL_LIGHT0, GL.GL_DIFFUSE, AutoColor)
            '
            AutoColor(0) = 0.2
            AutoColor(1) = 0.2
            AutoColor(2) = 0.2
            AutoColor(3) = 1
            GL.glLightfv(GL.GL_LIGHT0, GL.GL_SPECULAR, AutoColor)

            GL.glEnable(GL.GL_LIGHTING)
            GL.glEnable(GL.GL_LIGHT0)


            AutoColor(0) = 1
            AutoColor(1) = 1
            AutoColor(2) = 1
            AutoColor(3) = 0
            ' A w of 0 makes LIGHT0 directional, shining along the direction (1, 1, 1) rather than
            ' from a point.
            GL.glLightfv(GL.GL_LIGHT0, GL.GL_POSITION, AutoColor)

            AutoColor(0) = 10
            ' Only the first element is read for shininess, so the remaining values left in
            ' AutoColor do not matter.
            GL.glMaterialfv(GL.GL_FRONT, GL.GL_SHININESS, AutoColor)

            ' Standard alpha blending; it only takes effect where SetColor enables GL_BLEND.
            GL.glBlendFunc(GL.GL_SRC_ALPHA, GL.GL_ONE_MINUS_SRC_ALPHA)
        Else
            ' Re-binds the existing context to the given DC; _hDC keeps the DC from the first
            ' call.
            GL.wglMakeCurrent(phDC, _hGLRC)
        End If

        If _hGLRC = IntPtr.Zero Then
            Return False
        Else
            Return True
        End If

    End Function

#End Region

    Public Sub RefreshFunktion(ByVal pType As Integer)
    End Sub


    ''' <summary>
    ''' Maps the primitive type to its GL constant's name in a local string; any other type leaves
    ''' it empty.
    ''' </summary>
    Public Sub BeginCallback(ByVal type As Integer)
        Dim temp As String = ""

        ' Insert code to perform application-specific actions when each
        ' BeginCallback function in this program is executed.

        Select Case type
            Case GL.GL_TRIANGLE_FAN
                temp = "GL_TRIANGLE_FAN"
            Case GL.GL_TRIANGLE_STRIP
                temp = "GL_TRIANGLE_STRIP"
            Case GL.GL_TRIANGLES
                temp = "GL_TRIANGLES"
            Case GL.GL_LINE_LOOP
                temp = "GL_LINE_LOOP"
        End Select
    End Sub
    ''' <summary>
    ''' Reads the first three array elements, so the array must have at least three; otherwise
    ''' IndexOutOfRangeException is thrown.
    ''' </summary>
    Public Sub glVertex3dvCB(ByVal glCoords() As Double)
        Dim x = glCoords(0)
        Dim y = glCoords(1)
        Dim z = glCoords(2)
    End Sub
    Private Shared Sub EdgeCallback(ByVal flag As Integer)
        '@param flag Specifies an edge flag. 0 indicates that the following vertices begin a boundary edge that should not be drawn, any nonzero value indicates that they begin an edge that should be drawn.
    End Sub

    ''' <summary>
    ''' Copies three doubles (x, y, z) from unmanaged memory into a managed array; the pointer must
    ''' reference at least three doubles.
    ''' </summary>
    Private Shared Sub VertexCallback(ByVal data As IntPtr)
        Dim ptr(2) As Double
        Marshal.Copy(data, ptr, 0, 3)

        ptr(0) = ptr(0)
        ptr(1) = ptr(1)
        ptr(2) = ptr(2)
        ptr(2) = ptr(2)

        '@params pVertex Specifies a pointer to a three to six-valued vector describing the vertex's location and optionally color and surface normal information. 
    End Sub

    Private Shared Sub EndCallback()
        Dim temp As Boolean = True
        ' Insert code to perform application-specific actions when each
        ' EndCallback function in this program is executed.
        '
        ' The program closes the polygon by using an EndCallback function
        ' to depict the final triangle that the example draws.
    End Sub

    Private Shared Sub ErrorCallback(ByVal errno As Integer)
    End Sub
End Class
