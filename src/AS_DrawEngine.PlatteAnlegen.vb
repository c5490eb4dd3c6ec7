' Turns a picked direction and end point in the current drawing plane into new model geometry: a
' thick plate, a flat rectangle, or a relocation of the plane's origin. Each Create method works
' in two modes: a preview pass that only appends vertices to the preview buffers, and a commit
' pass that adds an entity to ModelSpace, adjusts the shared _AngleCurr and status flags, and
' zooms the view. All of them share _CurrKreuzCoord: 2D points are relative to its origin and X/Y
' axes, and TranformTo3D maps them into model space. Callers learn what to refresh only through
' the ByRef flags the methods set.
Imports CyviNor.AS_Element
Imports CyviNor.AS_Static
Imports CyviNor.AS_FunktionsManger
Imports CyviNor.Mathe

Partial Public Class AS_DrawEngine

    ''' <summary>
    ''' Builds a plate from the plane origin to pEndpoint, b wide and t thick, with its far end cut
    ''' along pTargetVektor. A preview pass draws a wireframe, and a commit pass adds an AS_Plate
    ''' and prepares the next segment.
    ''' </summary>
    Public Sub CreatePlatte(ByVal pIsPreview As Boolean, ByVal pIsMousePreview As Boolean, ByVal pEndpoint As AS_Point2d,
                            ByVal pVektor As AS_Vector2d, ByVal pTargetVektor As AS_Vector2d,
                            ByRef pUpdateControls As Boolean, ByRef pUpdatePosition As Boolean, ByRef pUpdateDisplay As Boolean,
                            ByRef updateModel As Boolean, ByRef updateCurrPlan As Boolean, ByRef refresh_glModel As Boolean)


        Dim a As Double = 0.0
        Dim s As Double = 0.0
        Dim k As Integer = ModelSpace.GetkoordinatenIndex(_CurrKreuzCoord, a, s)
        Dim endpointR As AS_Point2d
        Dim endpointL As AS_Point2d

        Dim b As Double = PlateProperties.Width
        Dim t As Double = PlateProperties.Thickness
        ' z_current is the plate's top height above the plane. For example, Elevation 0 and
        ' Thickness 0.2 give a top of 0.2 and a bottom of 0.0. With ElevationIsTop the top is 0
        ' and the bottom is -0.2.
        Dim z_current As Double = PlateProperties.Elevation + PlateProperties.Thickness

        If PlateProperties.ElevationIsTop Then
            z_current = PlateProperties.Elevation
        End If

        Dim endpointRR As AS_Point2d

        endpointL = New AS_Point2d(0, 0)

        endpointR = New AS_Point2d(pEndpoint.x, pEndpoint.y)

        ' The width edge is offset along the left normal (-vy, vx), and _LeftRight flips it to the
        ' other side. For example, pVektor (1,0), b 2 and _LeftRight 1 give endpointLL (0,2).
        Dim endpointLL As New AS_Point2d(b * -pVektor.y * _LeftRight, b * pVektor.x * _LeftRight)

        endpointRR = New AS_Point2d(pEndpoint.x + b * -pVektor.y * _LeftRight, pEndpoint.y + b * pVektor.x * _LeftRight)

        Dim endpointRRK As New AS_Point2d(0, 0)
        ' If the line through endpointLL along pVektor meets the line through pEndpoint along
        ' pTargetVektor, the outer far corner moves to that crossing, so the plate ends along the
        ' target direction instead of square. If the intersection fails, the square corner
        ' computed above is kept.
        If Mathe.KreuzungsPunkt2d(endpointLL, pVektor, pEndpoint, pTargetVektor, endpointRRK) Then
            endpointRR = endpointRRK
        End If


        ' The swap keeps the ring L→R→RR→LL in the same turning sense on both sides. With pVektor
        ' (1,0), b 2 and length 5, both sides give (0,-2),(5,-2),(5,0),(0,0) or
        ' (0,0),(5,0),(5,2),(0,2).
        If _LeftRight = -1 Then
            Swap(endpointL, endpointLL)
            Swap(endpointR, endpointRR)
        End If

        ' A plate with no width, or with both long edges shorter than the tolerance, creates
        ' nothing. A preview pass still requests a redraw so that the old preview is replaced.
        If b < IdentischToleranz OrElse
           (Distance(endpointL.x, endpointL.y, endpointR.x, endpointR.y) < IdentischToleranz AndAlso
            Distance(endpointLL.x, endpointLL.y, endpointRR.x, endpointRR.y) < IdentischToleranz
           ) Then
            If pIsPreview Then pUpdateDisplay = True

        Else

            ' Points from TranformTo3D lie in the plane itself, so adding z_current times the
            ' plane's Z axis lifts them to the top face.
            Dim Vector_Elevation As New AS_Vector3d(z_current * _CurrKreuzCoord.VektorZ.x,
                                                    z_current * _CurrKreuzCoord.VektorZ.y,
                                                    z_current * _CurrKreuzCoord.VektorZ.z)

            If pIsPreview Then

                'Preview


                If (glMousePreviewVertexesCount = 0 AndAlso pIsMousePreview) OrElse
                   (glPreviewVertexesCount = 0 AndAlso Not pIsMousePreview) Then
                    ' The preview colour is set only once per buffer, and pIsMousePreview selects
                    ' which buffer's count is checked.
                    glPreviewVertex_Add(4, PreviewColor.R, PreviewColor.G, PreviewColor.B)
                End If

                ' The bottom face lies one thickness below the top face.
                Dim Vector_Elevation_Interval As New AS_Vector3d(
                    (z_current - t) * _CurrKreuzCoord.VektorZ.x,
                    (z_current - t) * _CurrKreuzCoord.VektorZ.y,
                    (z_current - t) * _CurrKreuzCoord.VektorZ.z)

                ' The calls trace the top outline L, R, RR, LL and back to L.
                Dim pointL As AS_Point3d = TranformTo3D(endpointL)
                glPreviewVertex_Add(0,
                                    pointL.x + Vector_Elevation.x,
                                    pointL.y + Vector_Elevation.y,
                                    pointL.z + Vector_Elevation.z)

                Dim pointR As AS_Point3d = TranformTo3D(endpointR)
                glPreviewVertex_Add(1,
                                    pointR.x + Vector_Elevation.x,
                                    pointR.y + Vector_Elevation.y,
                                    pointR.z + Vector_Elevation.z)

                Dim pointRR As AS_Point3d = TranformTo3D(endpointRR)
                glPreviewVertex_Add(1,
                                    pointRR.x + Vector_Elevation.x,
                                    pointRR.y + Vector_Elevation.y,
                                    pointRR.z + Vector_Elevation.z)

                Dim pointLL As AS_Point3d = TranformTo3D(endpointLL)
                glPreviewVertex_Add(1,
                                    pointLL.x + Vector_Elevation.x,
                                    pointLL.y + Vector_Elevation.y,
                                    pointLL.z + Vector_Elevation.z)

                glPreviewVertex_Add(2,
                                    pointL.x + Vector_Elevation.x,
                                    pointL.y + Vector_Elevation.y,
                                    pointL.z + Vector_Elevation.z)

                ' The same ring is traced again at bottom height.
                glPreviewVertex_Add(0,
                                    pointL.x + Vector_Elevation_Interval.x,
                                    pointL.y + Vector_Elevation_Interval.y,
                                    pointL.z + Vector_Elevation_Interval.z)

                glPreviewVertex_Add(1,
                                    pointR.x + Vector_Elevation_Interval.x,
                                    pointR.y + Vector_Elevation_Interval.y,
                                    pointR.z + Vector_Elevation_Interval.z)

                glPreviewVertex_Add(1,
                                    pointRR.x + Vector_Elevation_Interval.x,
                                    pointRR.y + Vector_Elevation_Interval.y,
                                    pointRR.z + Vector_Elevation_Interval.z)

                glPreviewVertex_Add(1,
                                    pointLL.x + Vector_Elevation_Interval.x,
                                    pointLL.y + Vector_Elevation_Interval.y,
                                    pointLL.z + Vector_Elevation_Interval.z)

                glPreviewVertex_Add(2,
                                    pointL.x + Vector_Elevation_Interval.x,
                                    pointL.y + Vector_Elevation_Interval.y,
                                    pointL.z + Vector_Elevation_Interval.z)

                ' Each pair of calls joins a top corner to the bottom corner beneath it, giving
                ' the four vertical edges.
                glPreviewVertex_Add(0,
                                    pointL.x + Vector_Elevation.x,
                                    pointL.y + Vector_Elevation.y,
                                    pointL.z + Vector_Elevation.z)

                glPreviewVertex_Add(2,
                                    pointL.x + Vector_Elevation_Interval.x,
                                    pointL.y + Vector_Elevation_Interval.y,
                                    pointL.z + Vector_Elevation_Interval.z)

                glPreviewVertex_Add(0,
                                    pointR.x + Vector_Elevation.x,
                                    pointR.y + Vector_Elevation.y,
                                    pointR.z + Vector_Elevation.z)

                glPreviewVertex_Add(2,
                                    pointR.x + Vector_Elevation_Interval.x,
                                    pointR.y + Vector_Elevation_Interval.y,
                                    pointR.z + Vector_Elevation_Interval.z)

                glPreviewVertex_Add(0,
                                    pointRR.x + Vector_Elevation.x,
                                    pointRR.y + Vector_Elevation.y,
                                    pointRR.z + Vector_Elevation.z)


                glPreviewVertex_Add(2,
                                    pointRR.x + Vector_Elevation_Interval.x,
                                    pointRR.y + Vector_Elevation_Interval.y,
                                    pointRR.z + Vector_Elevation_Interval.z)

                glPreviewVertex_Add(0,
                                    pointLL.x + Vector_Elevation.x,
                                    pointLL.y + Vector_Elevation.y,
                                    pointLL.z + Vector_Elevation.z)


                glPreviewVertex_Add(2,
                                    pointLL.x + Vector_Elevation_Interval.x,
                                    pointLL.y + Vector_Elevation_Interval.y,
                                    pointLL.z + Vector_Elevation_Interval.z)


                pUpdateDisplay = True

            Else

                ' vektorX is the 2D drawing direction expressed with the plane's X and Y axes. It
                ' becomes the plate's local x axis.
                Dim vektorX As New AS_Vector3d(
                    pVektor.x * _CurrKreuzCoord.VektorX.x + pVektor.y * _CurrKreuzCoord.VektorY.x,
                    pVektor.x * _CurrKreuzCoord.VektorX.y + pVektor.y * _CurrKreuzCoord.VektorY.y,
                    pVektor.x * _CurrKreuzCoord.VektorX.z + pVektor.y * _CurrKreuzCoord.VektorY.z)

                ' vektorY uses the perpendicular (-vy, vx) in the same way, so the plate's local
                ' frame turns with the drawing direction.
                Dim vektorY As New AS_Vector3d(
                    -pVektor.y * _CurrKreuzCoord.VektorX.x + pVektor.x * _CurrKreuzCoord.VektorY.x,
                    -pVektor.y * _CurrKreuzCoord.VektorX.y + pVektor.x * _CurrKreuzCoord.VektorY.y,
                    -pVektor.y * _CurrKreuzCoord.VektorX.z + pVektor.x * _CurrKreuzCoord.VektorY.z)


                ' The plate's frame origin sits at the top face height, matching Vector_Elevation
                ' used in the preview.
                Dim origin As AS_Point3d = New AS_Point3d(_CurrKreuzCoord.Origin.x + Vector_Elevation.x,
                                                          _CurrKreuzCoord.Origin.y + Vector_Elevation.y,
                                                          _CurrKreuzCoord.Origin.z + Vector_Elevation.z)

                Dim ebene As New AS_CoordinatenSystem(origin, vektorX, vektorY)
                Dim generatCoordLokalPoly2d As New AS_BisetPolyline(True)


                Dim GraphicsLineQbColor As Integer = PlateProperties.Graphics.LineQbColor

                ' Each corner is passed through Mathe.TransformBy against pVektor and its
                ' perpendicular, the same two directions that define ebene's axes. This expresses
                ' the outline in the plate's own coordinates.
                Dim ww As Double = Mathe.TransformBy(0, 0, pVektor.x, pVektor.y, endpointL.x, endpointL.y)
                Dim hh As Double = Mathe.TransformBy(0, 0, -pVektor.y, pVektor.x, endpointL.x, endpointL.y)
                generatCoordLokalPoly2d.Add(New AS_BisetKnot(ww, hh, 0, GraphicsLineQbColor, AS_BisetKnot.AS_BisetKnotType.Knick_Point), False)

                ww = Mathe.TransformBy(0, 0, pVektor.x, pVektor.y, endpointR.x, endpointR.y)
                hh = Mathe.TransformBy(0, 0, -pVektor.y, pVektor.x, endpointR.x, endpointR.y)
                generatCoordLokalPoly2d.Add(New AS_BisetKnot(ww, hh, 0, GraphicsLineQbColor, AS_BisetKnot.AS_BisetKnotType.Knick_Point), False)

                ww = Mathe.TransformBy(0, 0, pVektor.x, pVektor.y, endpointRR.x, endpointRR.y)
                hh = Mathe.TransformBy(0, 0, -pVektor.y, pVektor.x, endpointRR.x, endpointRR.y)
                generatCoordLokalPoly2d.Add(New AS_BisetKnot(ww, hh, 0, GraphicsLineQbColor, AS_BisetKnot.AS_BisetKnotType.Knick_Point), False)

                ww = Mathe.TransformBy(0, 0, pVektor.x, pVektor.y, endpointLL.x, endpointLL.y)
                hh = Mathe.TransformBy(0, 0, -pVektor.y, pVektor.x, endpointLL.x, endpointLL.y)
                generatCoordLokalPoly2d.Add(New AS_BisetKnot(ww, hh, 0, GraphicsLineQbColor, AS_BisetKnot.AS_BisetKnotType.Knick_Point), False)

                ' The four knots are closed into a ring before Createpolyline builds the outline
                ' that AS_Plate receives.
                generatCoordLokalPoly2d.Close(False)
                generatCoordLokalPoly2d.Createpolyline(False, False)
                ' The plate's colour is fixed here, and only the line colour and layer come from
                ' the current settings.
                Dim pGraphic As New AS_Panel.AS_ExportObjectProperties With {
                    .LineQbColor = CByte(GraphicsLineQbColor),
                    .TextureIndex = -1,
                    .Red = 151,
                    .Green = 151,
                    .Blue = 50,
                    .Layer = ModelSpace.AktiveLayerID
                }


                ' refresh_glModel is passed inverted to the plate constructor.
                Dim neueplatte As New AS_Plate(ModelSpace.CurrID, ebene, generatCoordLokalPoly2d, t, pGraphic, "", Not refresh_glModel)

                ' The plate is stored under ModelSpace.CurrID, the same id it was constructed
                ' with.
                ModelSpace.AddEntity(ModelSpace.CurrID, neueplatte, neueplatte.BoundingBox, _FileSaveIsDirty)

                updateModel = True

                updateCurrPlan = True

                ' The current angle turns by -90, then is kept at 180 or below. For example, 300
                ' becomes 210 and then -150, 270 becomes exactly 180, and -90 becomes -180.
                _AngleCurr -= 90

                If (Math.Abs(_AngleCurr - 180) < MatheToleranz) Then
                    _AngleCurr = 180
                ElseIf _AngleCurr > 180 Then
                    _AngleCurr -= 360
                End If

                ' After a plate is created, the engine enters move status, which CreateMove clears
                ' again.
                Draw_IsStatusMove = True

                ' cFrame holds the four corners in the plane without elevation and is used only as
                ' the zoom extent.
                Dim cFrame(3) As AS_Point3d

                cFrame(0) = New AS_Point3d(_CurrKreuzCoord.Origin.x + endpointL.x * _CurrKreuzCoord.VektorX.x + endpointL.y * _CurrKreuzCoord.VektorY.x,
                                           _CurrKreuzCoord.Origin.y + endpointL.x * _CurrKreuzCoord.VektorX.y + endpointL.y * _CurrKreuzCoord.VektorY.y,
                                           _CurrKreuzCoord.Origin.z + endpointL.x * _CurrKreuzCoord.VektorX.z + endpointL.y * _CurrKreuzCoord.VektorY.z)

                cFrame(1) = New AS_Point3d(_CurrKreuzCoord.Origin.x + endpointR.x * _CurrKreuzCoord.VektorX.x + endpointR.y * _CurrKreuzCoord.VektorY.x,
                                           _CurrKreuzCoord.Origin.y + endpointR.x * _CurrKreuzCoord.VektorX.y + endpointR.y * _CurrKreuzCoord.VektorY.y,
                                           _CurrKreuzCoord.Origin.z + endpointR.x * _CurrKreuzCoord.VektorX.z + endpointR.y * _CurrKreuzCoord.VektorY.z)

                cFrame(2) = New AS_Point3d(_CurrKreuzCoord.Origin.x + endpointLL.x * _CurrKreuzCoord.VektorX.x + endpointLL.y * _CurrKreuzCoord.VektorY.x,
                                           _CurrKreuzCoord.Origin.y + endpointLL.x * _CurrKreuzCoord.VektorX.y + endpointLL.y * _CurrKreuzCoord.VektorY.y,
                                           _CurrKreuzCoord.Origin.z + endpointLL.x * _CurrKreuzCoord.VektorX.z + endpointLL.y * _CurrKreuzCoord.VektorY.z)

                cFrame(3) = New AS_Point3d(_CurrKreuzCoord.Origin.x + endpointRR.x * _CurrKreuzCoord.VektorX.x + endpointRR.y * _CurrKreuzCoord.VektorY.x,
                                           _CurrKreuzCoord.Origin.y + endpointRR.x * _CurrKreuzCoord.VektorX.y + endpointRR.y * _CurrKreuzCoord.VektorY.y,
                                           _CurrKreuzCoord.Origin.z + endpointRR.x * _CurrKreuzCoord.VektorX.z + endpointRR.y * _CurrKreuzCoord.VektorY.z)

                _ModelView.ZoomToFit(0.97, ScreenMargin3D, ScreenMarginOrtho, 2, cFrame)

                ' When points are being chained, the plane origin moves to the plate's end, so the
                ' next segment starts there. The flag is cleared after one use.
                If Draw_IsStatusPunkteVerbinden Then
                    Dim koordinaten As AS_Point3d = TranformTo3D(pEndpoint)
                    _CurrKreuzCoord.Origin = koordinaten
                    Draw_IsStatusPunkteVerbinden = False

                End If

                ' Resetting the preview count and draw length starts the next pick from an empty
                ' preview.
                glPreviewVertexesCount = 0
                _CurrDrawLength = 0
                pUpdateControls = True
                pUpdatePosition = True
                pUpdateDisplay = True

            End If
        End If

    End Sub

    ''' <summary>
    ''' Draws a rectangle of fixed Length and Width from the plane origin along pVektor. A preview
    ''' pass draws a flat outline, and a commit pass adds an AS_BisetPolyline3D on the plane given
    ''' by index k.
    ''' </summary>
    Public Sub CreateRechteck(ByVal pIsPreview As Boolean, ByVal pIsMousePreview As Boolean, ByVal pEndpoint As AS_Point2d,
                                                                                              ByVal pVektor As AS_Vector2d, ByVal pTargetVektor As AS_Vector2d, ByRef pUpdateControls As Boolean, ByRef pUpdatePosition As Boolean, ByRef pUpdateDisplay As Boolean, ByRef updateModel As Boolean, ByRef updateCurrPlan As Boolean, ByRef refresh_glModel As Boolean)

        Dim a As Double = 0.0
        Dim s As Double = 0.0
        ' k, a and s identify the current plane in ModelSpace and are handed to the new polyline
        ' on commit.
        Dim k As Integer = ModelSpace.GetkoordinatenIndex(_CurrKreuzCoord, a, s)

        Dim b As Double = RechteckProperties.Width
        Dim l As Double = RechteckProperties.Length

        ' The picked end point is replaced, so only pVektor's direction matters. For example,
        ' pVektor (0.6,0.8) with Length 5 gives (3,4).
        pEndpoint = New AS_Point2d(l * pVektor.x, l * pVektor.y)

        Dim endpointRR As AS_Point2d
        Dim endpointLL As New AS_Point2d(0, 0)
        Dim endpointR As New AS_Point2d(pEndpoint.x, pEndpoint.y)

        ' With pVektor (1,0), b 2 and _LeftRight 1, the corners are LL (0,0), R (5,0), RR (5,2)
        ' and L (0,2). Here LL, not L, is the origin corner.
        Dim endpointL As New AS_Point2d(b * -pVektor.y * _LeftRight, b * pVektor.x * _LeftRight)
        endpointRR = New AS_Point2d(pEndpoint.x + b * -pVektor.y * _LeftRight,
                                    pEndpoint.y + b * pVektor.x * _LeftRight)


        ' As in CreatePlatte, the swap keeps LL→R→RR→L turning the same way when the rectangle
        ' lies on the right side.
        If _LeftRight = -1 Then
            Swap(endpointLL, endpointL)
            Swap(endpointR, endpointRR)
        End If

        ' A zero width or zero length produces no rectangle.
        If b < IdentischToleranz OrElse l < IdentischToleranz Then

            If pIsPreview Then pUpdateDisplay = True
        Else

            If pIsPreview Then

                'Preview


                If (glMousePreviewVertexesCount = 0 AndAlso pIsMousePreview) OrElse
                   (glPreviewVertexesCount = 0 AndAlso Not pIsMousePreview) Then
                    glPreviewVertex_Add(4, PreviewColor.R, PreviewColor.G, PreviewColor.B)
                End If

                ' The outline LL, R, RR, L is closed back to LL and drawn in the plane with no
                ' elevation.
                Dim pointLL As AS_Point3d = TranformTo3D(endpointLL)
                glPreviewVertex_Add(0,
                                    pointLL.x,
                                    pointLL.y,
                                    pointLL.z)


                Dim pointR As AS_Point3d = TranformTo3D(endpointR)
                glPreviewVertex_Add(1,
                                    pointR.x,
                                    pointR.y,
                                    pointR.z)


                Dim pointRR As AS_Point3d = TranformTo3D(endpointRR)
                glPreviewVertex_Add(1,
                                    pointRR.x,
                                    pointRR.y,
                                    pointRR.z)

                Dim pointL As AS_Point3d = TranformTo3D(endpointL)
                glPreviewVertex_Add(1,
                                    pointL.x,
                                    pointL.y,
                                    pointL.z)


                glPreviewVertex_Add(2,
                                    pointLL.x,
                                    pointLL.y,
                                    pointLL.z)


                pUpdateDisplay = True

            Else

                ' The rectangle is placed on the plane stored at index k, not on a newly built
                ' frame as the plate is.
                Dim ebene = DirectCast(ModelSpace.Ebene(k), AS_CoordinatenSystem)

                ' GraphicProperties is shared engine state. Its fields are overwritten here from
                ' RechteckProperties before it is handed to the new polyline.
                GraphicProperties.Geschoss = _CurrGeschossIndex
                GraphicProperties.LineQbColor = RechteckProperties.Graphics.LineQbColor
                GraphicProperties.LineWidth = RechteckProperties.Graphics.LineWidth
                GraphicProperties.LineStiple = RechteckProperties.Graphics.LineStiple
                GraphicProperties.LayerID = ModelSpace.AktiveLayerID
                GraphicProperties.IsVisible = True
                ' The corners are passed in the same LL, R, RR, L order as the preview.
                Dim neuesRechteck = New AS_BisetPolyline3D(ModelSpace.CurrID, k, a, s, endpointLL, endpointR, endpointRR, endpointL,
                                                           GraphicProperties, ebene, Not refresh_glModel)


                ModelSpace.AddEntity(ModelSpace.CurrID, neuesRechteck, neuesRechteck.BoundingBox, _FileSaveIsDirty)

                updateModel = True

                updateCurrPlan = True

                ' The angle turns by -90 and is kept at 180 or below, the same step as in
                ' CreatePlatte.
                _AngleCurr -= 90
                If (Math.Abs(_AngleCurr - 180) < MatheToleranz) Then
                    _AngleCurr = 180
                ElseIf _AngleCurr > 180 Then
                    _AngleCurr -= 360
                End If

                ' Unlike CreatePlatte, chaining is always switched off here, and the plane origin
                ' stays where it is.
                Draw_IsStatusMove = True
                Draw_IsStatusPunkteVerbinden = False

                ' The zoom frame holds the four rectangle corners in the plane.
                Dim cFrame(3) As AS_Point3d

                cFrame(0) = New AS_Point3d(_CurrKreuzCoord.Origin.x + endpointLL.x * _CurrKreuzCoord.VektorX.x + endpointLL.y * _CurrKreuzCoord.VektorY.x,
                                           _CurrKreuzCoord.Origin.y + endpointLL.x * _CurrKreuzCoord.VektorX.y + endpointLL.y * _CurrKreuzCoord.VektorY.y,
                                           _CurrKreuzCoord.Origin.z + endpointLL.x * _CurrKreuzCoord.VektorX.z + endpointLL.y * _CurrKreuzCoord.VektorY.z)

                cFrame(1) = New AS_Point3d(_CurrKreuzCoord.Origin.x + endpointR.x * _CurrKreuzCoord.VektorX.x + endpointR.y * _CurrKreuzCoord.VektorY.x,
                                           _CurrKreuzCoord.Origin.y + endpointR.x * _CurrKreuzCoord.VektorX.y + endpointR.y * _CurrKreuzCoord.VektorY.y,
                                           _CurrKreuzCoord.Origin.z + endpointR.x * _CurrKreuzCoord.VektorX.z + endpointR.y * _CurrKreuzCoord.VektorY.z)

                cFrame(2) = New AS_Point3d(_CurrKreuzCoord.Origin.x + endpointL.x * _CurrKreuzCoord.VektorX.x + endpointL.y * _CurrKreuzCoord.VektorY.x,
                                           _CurrKreuzCoord.Origin.y + endpointL.x * _CurrKreuzCoord.VektorX.y + endpointL.y * _CurrKreuzCoord.VektorY.y,
                                           _CurrKreuzCoord.Origin.z + endpointL.x * _CurrKreuzCoord.VektorX.z + endpointL.y * _CurrKreuzCoord.VektorY.z)

                cFrame(3) = New AS_Point3d(_CurrKreuzCoord.Origin.x + endpointRR.x * _CurrKreuzCoord.VektorX.x + endpointRR.y * _CurrKreuzCoord.VektorY.x,
                                           _CurrKreuzCoord.Origin.y + endpointRR.x * _CurrKreuzCoord.VektorX.y + endpointRR.y * _CurrKreuzCoord.VektorY.y,
                                           _CurrKreuzCoord.Origin.z + endpointRR.x * _CurrKreuzCoord.VektorX.z + endpointRR.y * _CurrKreuzCoord.VektorY.z)

                _ModelView.ZoomToFit(0.97, ScreenMargin3D, ScreenMarginOrtho, 2, cFrame)

                ' Clearing the preview count and draw length readies the engine for the next pick.
                glPreviewVertexesCount = 0
                _CurrDrawLength = 0
                pUpdateControls = True
                pUpdatePosition = True
                pUpdateDisplay = True

            End If
        End If


    End Sub

    ''' <summary>
    ''' Moves the drawing plane's origin to pEndpoint. A preview pass draws the move line and an
    ''' axis cross at the target, and a commit pass relocates the origin, resets the angle, ends the
    ''' function and zooms.
    ''' </summary>
    Public Sub CreateMove(ByVal pIsPreview As Boolean, ByVal pIsMousePreview As Boolean, ByVal pEndpoint As AS_Point2d, ByVal pVektor As AS_Vector2d, ByVal pTargetVektor As AS_Vector2d, ByRef pUpdateFunctionForm As Boolean, ByRef pUpdateZeichnen As Boolean, ByRef pUpdatePosition As Boolean, ByRef pUpdateDisplay As Boolean, ByRef updateModel As Boolean, ByRef updateCurrPlan As Boolean, ByRef refresh_glModel As Boolean, ByVal pIsInOppositDirection As Boolean)

        ' The move line starts at the current plane origin, which the commit pass later replaces.
        Dim endpointStartPoint As AS_Point3d = _CurrKreuzCoord.Origin
        Dim endpoint As AS_Point3d = TranformTo3D(pEndpoint)
        If pIsPreview Then

            'Preview

            glPreviewVertex_Add(5, 1.51, 0, 0)
            ' The move line is drawn from the old origin to the new point in its own colour.
            glPreviewVertex_Add(4, PreviewMoveColor.R, PreviewMoveColor.G, PreviewMoveColor.B)

            glPreviewVertex_Add(0, endpointStartPoint.x, endpointStartPoint.y, endpointStartPoint.z)
            glPreviewVertex_Add(2, endpoint.x, endpoint.y, endpoint.z)

            ' The axis cross uses _AngleCurr, which the code handles in degrees since it compares
            ' it with 180 and shifts it by 360.
            Dim xKsi As Double = Mathe.Cos(_AngleCurr)
            Dim yKsi As Double = Mathe.Sin(_AngleCurr)

            ' In the opposite direction, the vector is turned by 180 degrees before the cross is
            ' built.
            If pIsInOppositDirection Then

                xKsi = -xKsi
                yKsi = -yKsi

            End If


            ' The scaled-vertex calls describe the cross: a grey colour, its position, and then
            ' two axis directions.
            Dim coord3d As AS_Point3d = TranformTo3D(pEndpoint)
            glPreviewScaledVertex_Add(4, 120, 120, 120)
            glPreviewScaledVertex_Add(10, coord3d.x, coord3d.y, coord3d.z)

            Dim coord2d As New AS_Point2d(xKsi, yKsi)
            ' The direction is mapped through the plane's X and Y axes without adding the origin,
            ' so it stays a direction rather than a point.
            Dim coord3d_1 As New AS_Point3d(coord2d.x * _CurrKreuzCoord.VektorX.x + coord2d.y * _CurrKreuzCoord.VektorY.x, coord2d.x * _CurrKreuzCoord.VektorX.y + coord2d.y * _CurrKreuzCoord.VektorY.y, coord2d.x * _CurrKreuzCoord.VektorX.z + coord2d.y * _CurrKreuzCoord.VektorY.z)

            glPreviewScaledVertex_Add(11, coord3d_1.x, coord3d_1.y, coord3d_1.z)

            ' The second axis is the first axis turned by 90 degrees, (-y, x).
            coord2d = New AS_Point2d(-yKsi, xKsi)
            coord3d_1 = New AS_Point3d(coord2d.x * _CurrKreuzCoord.VektorX.x + coord2d.y * _CurrKreuzCoord.VektorY.x, coord2d.x * _CurrKreuzCoord.VektorX.y + coord2d.y * _CurrKreuzCoord.VektorY.y, coord2d.x * _CurrKreuzCoord.VektorX.z + coord2d.y * _CurrKreuzCoord.VektorY.z)

            glPreviewScaledVertex_Add(12, coord3d_1.x, coord3d_1.y, coord3d_1.z)

            glPreviewScaledVertex_Add(13, 0.5, 1, 0)

            pUpdateDisplay = True

        Else
            ' Commit: the plane origin moves to the picked point in model space.
            _CurrKreuzCoord.Origin = endpoint
            updateCurrPlan = True


            ' If _AngleCurr is parallel to _Angle, equal or opposite within 0.0001, it becomes
            ' _Angle + 90, and otherwise it becomes _Angle. For example, _Angle 0 with 180 gives
            ' 90, and _Angle 0 with 90 gives 0.
            If (Math.Abs(_AngleCurr - _Angle) < 0.0001) Or (Math.Abs(AngleCurr - _Angle + 180) < 0.0001) Or (Math.Abs(AngleCurr - _Angle - 180) < 0.0001) Then
                _AngleCurr = _Angle + 90
            Else
                _AngleCurr = _Angle
            End If

            If (Math.Abs(_AngleCurr - 180) < MatheToleranz) Then
                _AngleCurr = 180
            ElseIf _AngleCurr > 180 Then
                _AngleCurr -= 360
            End If


            ' Both move status and point chaining end with the move.
            Draw_IsStatusMove = False

            Draw_IsStatusPunkteVerbinden = False

            ' EndFunction sets the form, drawing and display flags through the ByRef parameters.
            EndFunction(ModelSpace, pUpdateFunctionForm, pUpdateZeichnen, pUpdateDisplay)
            updateModel = True

            ' This call passes mode 1 and no frame, unlike the frame-based zoom used after
            ' creating geometry.
            _ModelView.ZoomToFit(0.97, ScreenMargin3D, ScreenMarginOrtho, 1, Nothing)

            glPreviewVertexesCount = 0

            _CurrDrawLength = 0
        End If

    End Sub

    ''' <summary>
    ''' Maps a plane point to model space as origin + x·VektorX + y·VektorY. For example, origin
    ''' (0,0,1) with unit axes maps (2,3) to (2,3,1). VektorZ is not used, so results stay in the
    ''' plane.
    ''' </summary>
    Public Function TranformTo3D(pEndpoint As AS_Point2d) As AS_Point3d

        Return New AS_Point3d(_CurrKreuzCoord.Origin.x + pEndpoint.x * _CurrKreuzCoord.VektorX.x + pEndpoint.y * _CurrKreuzCoord.VektorY.x,
                              _CurrKreuzCoord.Origin.y + pEndpoint.x * _CurrKreuzCoord.VektorX.y + pEndpoint.y * _CurrKreuzCoord.VektorY.y,
                              _CurrKreuzCoord.Origin.z + pEndpoint.x * _CurrKreuzCoord.VektorX.z + pEndpoint.y * _CurrKreuzCoord.VektorY.z)

    End Function

    ''' <summary>
    ''' Resets to an empty model with a fresh drawing plane.
    ''' </summary>
    Public Sub FileNew()

        ModelSpace.NewBV()

        ModelSpace.UpdateModel(True)

        ' The plane is rebuilt from scratch, so any origin moved by CreateMove or chaining is
        ' discarded.
        _CurrKreuzCoord = New AS_CoordinatenSystem(New AS_Point3d(0, 0, 1), New AS_Point3d(0, 0, 0), IdentischToleranz)

        SetCurrPlan(False)

        ' The dirty flag is cleared last, so the new, empty document starts out unmodified.
        _FileSaveIsDirty = False

    End Sub

End Class
