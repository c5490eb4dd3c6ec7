' Builds OpenGL display lists for the scene's entity groups, uploads model textures, and places
' the camera so that the model, the grid or given points fill the view. OpenglDrawWorld records
' one group per call into display lists with fixed numeric IDs; its Grid case also reloads every
' texture and rebuilds the model, face and text lists. ZoomToFit first derives near and far planes
' from the model bounding box, then tries ZoomToFitModel, which walks each visible entity's chain
' of draw lines. If that fails it falls back to grid points, or it adds extra points to the corner
' points of the current view. The zoom methods read _AspectRatio and _ScreenHeight, which
' SetViewPort keeps in step with the picture box size.
Option Strict Off
Option Explicit On
Imports Tao.OpenGl
Imports System.Math
Imports System.Drawing.Imaging

Partial Public Class AS_glDrawing

    ''' <summary>
    ''' Rebuilds the display lists for the one group chosen by pType. Lists are compiled with
    ''' GL_COMPILE, so the Draw calls are only recorded and run later when the list is called by its
    ''' ID. A current GL context is needed. doAll and doClear go straight to Draw; the fourth Draw
    ''' argument is True only for the current plane and the scaled selection groups.
    ''' </summary>
    Public Sub OpenglDrawWorld(ByVal pType As AS_DrawWorldType, ByVal pModelview As AS_ModelView)
        Dim doAll As Boolean = False
        Dim doClear As Boolean = False
        Dim doModel As Boolean = False
        Dim bmp_data As BitmapData
        Dim bmp As Bitmap
        Dim rect As Rectangle
        Dim strImagePath As String
        Dim _TextureIndex As Integer
        Dim TexturIndex As Integer
        Dim strTexturPath As String

        Select Case CInt(pType)
            Case AS_DrawWorldType.DirInfo
                CreateOriginArrow()
                ' List 1000002 must be compiled after CreateOriginArrow has refilled
                ' _OriginArrowEntities, or it records the old arrow.
                Gl.glNewList(1000002, Gl.GL_COMPILE)
                doAll = True
                doClear = True
                Draw(_OriginArrowEntities, doAll, doClear, False)
                Gl.glEndList()
            Case AS_DrawWorldType.Grid
                ' The grid is regenerated only when it is enabled and its spacing exceeds
                ' IdentischToleranz; otherwise _GridEntities keep their previous contents and are
                ' recompiled into list 1000011 as they are.
                If _glGridWorld.Enabled AndAlso _glGridWorld.GridDistance > IdentischToleranz Then CreateGrid()
                doModel = False
                If doModel Then

                    'Backgroundimage
                    strImagePath = Application.StartupPath & "\088sapinn.jpg"
                    bmp = New Bitmap("088sapinn.jpg")
                    bmp.RotateFlip(RotateFlipType.RotateNoneFlipY)
                    rect = New Rectangle(0, 0, bmp.Width, bmp.Height)
                    bmp_data = bmp.LockBits(rect, ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
                    Gl.glGenTextures(1, TArray)
                    Gl.glBindTexture(Gl.GL_TEXTURE_2D, TArray(0))
                    Gl.glTexImage2D(Gl.GL_TEXTURE_2D, 0, Gl.GL_RGB8, bmp.Width, bmp.Height, 0, Gl.GL_BGR, Gl.GL_UNSIGNED_BYTE, bmp_data.Scan0)
                    Gl.glTexParameteri(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_MIN_FILTER, Gl.GL_LINEAR)
                    Gl.glTexParameteri(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_MAG_FILTER, Gl.GL_LINEAR)
                    bmp.UnlockBits(bmp_data)
                    bmp.Dispose()

                End If

                ' Every flag in slots 1 to 100 is cleared first, so slots with an empty path or a
                ' missing file stay marked as not loaded; with no textures at all, every flag ends
                ' up False.
                For TexturIndex = 1 To 100
                    TextureLoaded(TexturIndex) = False
                Next

                If pModelview.Texturen.Count > 0 Then

                    ' All 100 texture names in TArray are released and generated anew before
                    ' uploading, so images from an earlier load are discarded, not mixed with new
                    ' ones.
                    Gl.glDeleteTextures(100, TArray)
                    Gl.glGenTextures(100, TArray)

                    For TexturIndex = 0 To pModelview.Texturen.Count - 1
                        ' The key at this position selects both the TArray slot and the
                        ' TextureLoaded flag; the value is a file name inside the Texturen folder
                        ' under the startup path.
                        _TextureIndex = pModelview.Texturen.Keys(TexturIndex)
                        strTexturPath = pModelview.Texturen.Values(TexturIndex)
                        If strTexturPath.Length > 0 Then
                            strImagePath = IO.Path.Combine(Application.StartupPath, "Texturen", strTexturPath)
                            If IO.File.Exists(strImagePath) Then
                                ' Only files that exist on disk are flagged as loaded and
                                ' uploaded.
                                TextureLoaded(_TextureIndex) = True
                                bmp = New Bitmap(strImagePath)
                                ' GDI+ stores the top image row first, while glTexImage2D takes
                                ' the first row as the bottom, so the bitmap is flipped vertically
                                ' before upload.
                                bmp.RotateFlip(RotateFlipType.RotateNoneFlipY)
                                rect = New Rectangle(0, 0, bmp.Width, bmp.Height)
                                ' Locking as Format24bppRgb gives 3 bytes per pixel stored in
                                ' blue, green, red order, which is why the upload uses GL_BGR.
                                ' Rows are padded to 4 bytes, matching OpenGL's default unpack
                                ' alignment.
                                bmp_data = bmp.LockBits(rect, ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
                                Gl.glBindTexture(Gl.GL_TEXTURE_2D, TArray(_TextureIndex))
                                Gl.glTexImage2D(Gl.GL_TEXTURE_2D, 0, Gl.GL_RGB8, bmp.Width, bmp.Height, 0, Gl.GL_BGR, Gl.GL_UNSIGNED_BYTE, bmp_data.Scan0)
                                Gl.glTexParameteri(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_MIN_FILTER, Gl.GL_LINEAR)
                                Gl.glTexParameteri(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_MAG_FILTER, Gl.GL_LINEAR)
                                ' Scan0 is valid only while the bits are locked, so unlocking
                                ' waits until glTexImage2D has copied the pixels.
                                bmp.UnlockBits(bmp_data)
                                bmp.Dispose()

                            End If
                        End If
                    Next

                End If

                ' List 1000015 records the model texts.
                Gl.glNewList(1000015, Gl.GL_COMPILE)

                _DrawEngine.ModelSpace.ModelView.DrawTexte()
                Gl.glEndList()

                doClear = True
                DrawModel(doClear)

                ' List 1000000 records the model faces. It is compiled after the texture upload,
                ' so it can bind the new names in TArray.
                Gl.glNewList(1000000, Gl.GL_COMPILE)
                DrawModelFaces(False)
                Gl.glEndList()

                ' List 1000011 records the grid entities, here with doAll False.
                Gl.glNewList(1000011, Gl.GL_COMPILE)
                doAll = False
                doClear = True
                Draw(_GridEntities, doAll, doClear, False)
                Gl.glEndList()

            Case AS_DrawWorldType.CurrPlane
                ' The current-plane grid is regenerated only when enabled and when its spacing
                ' exceeds IdentischToleranz.
                If _glGridCurr.Enabled AndAlso _glGridCurr.GridDistance > IdentischToleranz Then CreateCurrGrid()
                Gl.glNewList(1000005, Gl.GL_COMPILE)
                doAll = True
                doClear = True
                Draw(_CurrPlaneEntities, doAll, doClear, True)
                Gl.glEndList()

            Case AS_DrawWorldType.SovingObjects
                ' The moving entities are compiled twice. List 1000001 uses doAll True with
                ' doClear False; list 1000004 uses doAll False with doClear True.
                Gl.glNewList(1000001, Gl.GL_COMPILE)
                doAll = True
                doClear = False
                Draw(_MovingEntities, doAll, doClear, False)
                Gl.glEndList()

                Gl.glNewList(1000004, Gl.GL_COMPILE)
                doAll = False
                doClear = True
                Draw(_MovingEntities, doAll, doClear, False)
                Gl.glEndList()

            ' This group compiles no list, so any list compiled earlier is left as it was.
            Case AS_DrawWorldType.UietEntities

            Case AS_DrawWorldType.FunctionScaledEntities
                Gl.glNewList(1000007, Gl.GL_COMPILE)
                doAll = True
                doClear = True
                Draw(_FunktionScaledEntities, doAll, doClear, False)
                Gl.glEndList()

            Case AS_DrawWorldType.FunktionSelectEnties
                Gl.glNewList(1000008, Gl.GL_COMPILE)
                doAll = True
                doClear = True
                Draw(_FunktionSelectEntities, doAll, doClear, False)
                Gl.glEndList()

            Case AS_DrawWorldType.FunktionScaledSelectEnties
                Gl.glNewList(1000009, Gl.GL_COMPILE)
                doAll = True
                doClear = True
                Draw(_FunktionScaledSelectEntities, doAll, doClear, True)
                Gl.glEndList()

            Case AS_DrawWorldType.Rubberband
                Gl.glNewList(1000010, Gl.GL_COMPILE)
                doAll = True
                doClear = True
                Draw(_RubberbandEntities, doAll, doClear, False)
                Gl.glEndList()

        End Select

    End Sub
    ''' <summary>
    ''' Refills the world grid over the XY extent of the model bounding box. When the current-plane
    ''' grid is enabled, it also fills that grid over the same extent, passing the world grid
    ''' settings as the last argument.
    ''' </summary>
    Private Sub CreateGrid()
        _GridEntities.Clear()
        _glGridWorld.CreateGrid(_GridEntities,
                                _ModelBoundingBox.MinX, _ModelBoundingBox.MaxX,
                                _ModelBoundingBox.MinY, _ModelBoundingBox.MaxY, _glGridWorld)
        If _glGridCurr.Enabled Then _glGridCurr.CreateGrid(_CurrPlaneEntities,
                                                           _ModelBoundingBox.MinX, _ModelBoundingBox.MaxX,
                                                           _ModelBoundingBox.MinY, _ModelBoundingBox.MaxY, _glGridWorld)

    End Sub

    ''' <summary>
    ''' Builds only the current-plane grid over the model's XY extent; the world grid settings are
    ''' passed as the last argument, as in CreateGrid.
    ''' </summary>
    Private Sub CreateCurrGrid()
        _glGridCurr.CreateGrid(_CurrPlaneEntities,
                                       _ModelBoundingBox.MinX, _ModelBoundingBox.MaxX,
                                       _ModelBoundingBox.MinY, _ModelBoundingBox.MaxY, _glGridWorld)

    End Sub
    ''' <summary>
    ''' Moves the camera according to pType: 0 fits the model, 1 keeps the current view and brings
    ''' in the origin of the current coordinate cross, 2 keeps the current view and brings in
    ''' pPoints. Any other pType only updates the near and far planes.
    ''' </summary>
    Public Sub ZoomToFit(ByVal pFillRatio As Double, ByVal pMargin As Integer, ByVal pOrthoMargin As Integer, ByVal pType As Integer, ByVal pPoints() As AS_Point3d)
        Dim points3D As New ArrayList
        Dim v3D As AS_Point3d
        ' The near and far planes are set first because every zoom call below receives _NearPlane.
        SetNearFarPlane()
        Dim i As Integer

        Select Case pType
            Case 0 'ZoomToFit
                ' Fitting to the model's draw lines is tried first; if it succeeds, the grid-based
                ' fallback is skipped.
                If ZoomToFitModel(pFillRatio, pMargin, _DrawEngine.IsOrtho, pOrthoMargin) Then Exit Sub
                ' Fallback: points of the grid entities (type 5) whose layer passes SetColor are
                ' collected and used for the fit.
                GetPoints(CByte(5), points3D)
                _glCamera.ZoomToFit(points3D, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, pMargin, pFillRatio, _DrawEngine.IsOrtho, pOrthoMargin)

            Case 1 'camera zum kordinatenursprung
                ' The corner points of the current view are collected first. Fitting them together
                ' with the origin widens the view only as far as needed to include the origin.
                _glCamera.GetViewEckPoints(points3D, _FieldOfView, _AspectRatio, _NearPlane, pMargin, pFillRatio, _ScreenHeight, _DrawEngine.IsOrtho, pOrthoMargin)
                v3D = New AS_Point3d(_DrawEngine.CurrKreuzCoord.Origin.X, _DrawEngine.CurrKreuzCoord.Origin.Y, _DrawEngine.CurrKreuzCoord.Origin.Z)
                points3D.Add(v3D)
                _glCamera.ZoomToFit(points3D, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, pMargin, pFillRatio, _DrawEngine.IsOrtho, pOrthoMargin)

            Case 2 'userdefined
                _glCamera.GetViewEckPoints(points3D, _FieldOfView, _AspectRatio, _NearPlane, pMargin, pFillRatio, _ScreenHeight, _DrawEngine.IsOrtho, pOrthoMargin)
                ' pPoints must be a real array here; for the other modes it is not read.
                For i = 0 To pPoints.Length - 1
                    points3D.Add(pPoints(i))
                Next
                _glCamera.ZoomToFit(points3D, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, pMargin, pFillRatio, _DrawEngine.IsOrtho, pOrthoMargin)
        End Select
    End Sub
    ''' <summary>
    ''' Refits the view after a projection change. The view's corner points are taken as the other
    ''' projection mode (Not IsOrtho) would frame them, then fitted with the current mode, so the
    ''' framed region carries across the switch. The distance from the camera to the current origin
    ''' serves as the near plane for both calls.
    ''' </summary>
    Public Sub ChangeOrtho(ByVal pFillRatio As Double, ByVal pMargin As Integer, ByVal pOrthoMargin As Integer)
        Dim points3D As New ArrayList
        Dim v3D As New AS_Point3d(_DrawEngine.CurrKreuzCoord.Origin.X, _DrawEngine.CurrKreuzCoord.Origin.Y, _DrawEngine.CurrKreuzCoord.Origin.Z)
        Dim tmpNearPlane As Double = _NearPlane
        Dim tmpDistance As Double = _glCamera.GetDistance(v3D)
        ' Distances of 0.01 or less keep _NearPlane. For example, a distance of 25 makes 25 the
        ' near plane for both calls.
        If tmpDistance > 0.01 Then tmpNearPlane = tmpDistance
        _glCamera.GetViewEckPoints(points3D, _FieldOfView, _AspectRatio, tmpNearPlane, pMargin, pFillRatio, _ScreenHeight, Not _DrawEngine.IsOrtho, pOrthoMargin)
        _glCamera.ZoomToFit(points3D, _FieldOfView, _AspectRatio, tmpNearPlane, _ScreenHeight, pMargin, pFillRatio, _DrawEngine.IsOrtho, pOrthoMargin)

    End Sub
    ''' <summary>
    ''' Derives the near and far clip planes from the size of the model's XY bounding box. In either
    ''' projection mode the near plane is half the step value and the far plane is 200 times it.
    ''' </summary>
    Public Sub SetNearFarPlane()
        Dim xLenght As Double
        Dim planez As Double = 0
        ' The diagonal runs from the box's minimum XY corner to its maximum XY corner.
        xLenght = Distance(_ModelBoundingBox.MinX, _ModelBoundingBox.MinY, _ModelBoundingBox.MaxX, _ModelBoundingBox.MaxY)
        ' The first matching branch wins. For example, a diagonal of 300 gives 8, so near is 4 and
        ' far is 1600. A diagonal of exactly 800 gives 16, and 10 or less gives 0.2.
        Select Case xLenght
            Case Is > 800 : planez = 32
            Case Is > 400 : planez = 16
            Case Is > 200 : planez = 8
            Case Is > 100 : planez = 4
            Case Is > 50 : planez = 2
            Case Is > 20 : planez = 1
            Case Is > 10 : planez = 0.5
            Case Else : planez = 0.2
        End Select
        If _DrawEngine.IsOrtho Then
            _NearPlane = planez * 0.5
            _FarPlane = planez * 200
        Else
            _NearPlane = planez * 0.5
            _FarPlane = planez * 200
        End If
    End Sub
    ''' <summary>
    ''' Fits the camera to the endpoints of every draw line of each visible, undeleted entity. It
    ''' returns True only when at least one line was visited and ZoomSetEyepoint reports success;
    ''' otherwise the caller falls back to other points.
    ''' </summary>
    Public Function ZoomToFitModel(ByVal pFillRatio As Double, ByVal pMargin As Integer, ByVal pIsOrtho As Boolean, ByVal pOrthoMargin As Integer) As Boolean
        Dim d3 As Double, d0 As Double, d1 As Double, d2 As Double
        Dim xmin As Double = 0, xmax As Double = 0, ymin As Double = 0, ymax As Double = 0
        Dim tmpDx As Double = 0, tmpDy As Double = 0, tmpDz As Double = 0, tmpVek0_X As Double = 0, tmpVek0_Y As Double = 0, tmpVek0_Z As Double = 0, tmpVek1_X As Double = 0, tmpVek1_Y As Double = 0, tmpVek1_Z As Double = 0, tmpVek2_X As Double = 0, tmpVek2_Y As Double = 0, tmpVek2_Z As Double = 0, tmpVek3_X As Double = 0, tmpVek3_Y As Double = 0, tmpVek3_Z As Double = 0
        Dim LineIndex As Integer
        Dim vIndex As Integer
        Dim xxmin As Boolean = False
        Dim dpCorrect As Boolean

        If pIsOrtho Then
            ' Orthographic case: the four directions are the target X axis (tmpVek1), its negation
            ' (tmpVek2), the negated Y axis (tmpVek3) and the Y axis (tmpVek0), all taken against
            ' the target origin.
            Dim wvt As AS_CoordinatenSystem = _glCamera.TargetKoord
            tmpVek0_X = wvt.Origin.X
            tmpVek0_Y = wvt.Origin.Y
            tmpVek0_Z = wvt.Origin.Z
            tmpVek1_X = wvt.VektorX.X
            tmpVek1_Y = wvt.VektorX.Y
            tmpVek1_Z = wvt.VektorX.Z
            tmpVek2_X = -wvt.VektorX.X
            tmpVek2_Y = -wvt.VektorX.Y
            tmpVek2_Z = -wvt.VektorX.Z
            tmpVek3_X = -wvt.VektorY.X
            tmpVek3_Y = -wvt.VektorY.Y
            tmpVek3_Z = -wvt.VektorY.Z
            tmpVek0_X = wvt.VektorY.X
            tmpVek0_Y = wvt.VektorY.Y
            tmpVek0_Z = wvt.VektorY.Z
            tmpDy = 0
            tmpDx = 0
            tmpDz = 0
            d0 = 0
            LineIndex = 0
            ' Entities are read through the shared AS_ModelSpace.Entities, while the count comes
            ' from the engine's model space.
            For xAssIndex = 0 To _DrawEngine.ModelSpace.EntitiesCount - 1
                If AS_ModelSpace.Entities(xAssIndex).IsVisible AndAlso (Not AS_ModelSpace.Entities(xAssIndex).IsDeleted) Then
                    LineIndex = AS_ModelSpace.Entities(xAssIndex).glLineStartIndex
                    ' A start index of 0 means the entity has no draw lines.
                    If LineIndex > 0 Then
                        ' The loop counter is only a cap: the chain is followed through NextIndex,
                        ' and the cap of glDrawLinesCount steps guarantees the walk ends even if
                        ' links form a cycle.
                        For vIndex = 0 To AS_DrawEngine.glDrawLinesCount - 1
                            ' A deleted line ends the walk for this entity.
                            dpCorrect = AS_DrawEngine.glDrawLines(LineIndex).IsDeleted
                            If dpCorrect Then Exit For
                            'point 1
                            tmpDx = Mathe.TransformBy(wvt.Origin.X, wvt.Origin.Y, wvt.Origin.Z, wvt.VektorX.X, wvt.VektorX.Y, wvt.VektorX.Z, AS_DrawEngine.glDrawLines(LineIndex).p1X, AS_DrawEngine.glDrawLines(LineIndex).p1Y, AS_DrawEngine.glDrawLines(LineIndex).p1Z)
                            tmpDy = Mathe.TransformBy(wvt.Origin.X, wvt.Origin.Y, wvt.Origin.Z, tmpVek2_X, tmpVek2_Y, tmpVek2_Z, AS_DrawEngine.glDrawLines(LineIndex).p1X, AS_DrawEngine.glDrawLines(LineIndex).p1Y, AS_DrawEngine.glDrawLines(LineIndex).p1Z)
                            tmpDz = Mathe.TransformBy(wvt.Origin.X, wvt.Origin.Y, wvt.Origin.Z, tmpVek3_X, tmpVek3_Y, tmpVek3_Z, AS_DrawEngine.glDrawLines(LineIndex).p1X, AS_DrawEngine.glDrawLines(LineIndex).p1Y, AS_DrawEngine.glDrawLines(LineIndex).p1Z)
                            d0 = Mathe.TransformBy(wvt.Origin.X, wvt.Origin.Y, wvt.Origin.Z, tmpVek0_X, tmpVek0_Y, tmpVek0_Z, AS_DrawEngine.glDrawLines(LineIndex).p1X, AS_DrawEngine.glDrawLines(LineIndex).p1Y, AS_DrawEngine.glDrawLines(LineIndex).p1Z)
                            ' The first endpoint seeds all four values, so later comparisons never
                            ' start from the zero defaults.
                            If Not xxmin Then
                                xxmin = True
                                xmin = tmpDx
                                ymin = tmpDy

                                xmax = tmpDz
                                ymax = d0
                            Else
                                ' In this branch each of the four values keeps the largest result
                                ' for its direction, despite the min and max names.
                                If tmpDx > xmin Then xmin = tmpDx
                                If tmpDy > ymin Then ymin = tmpDy

                                If tmpDz > xmax Then xmax = tmpDz
                                If d0 > ymax Then ymax = d0
                            End If
                            'point 2
                            tmpDx = Mathe.TransformBy(wvt.Origin.X, wvt.Origin.Y, wvt.Origin.Z, wvt.VektorX.X, wvt.VektorX.Y, wvt.VektorX.Z, AS_DrawEngine.glDrawLines(LineIndex).p2X, AS_DrawEngine.glDrawLines(LineIndex).p2Y, AS_DrawEngine.glDrawLines(LineIndex).p2Z)
                            tmpDy = Mathe.TransformBy(wvt.Origin.X, wvt.Origin.Y, wvt.Origin.Z, tmpVek2_X, tmpVek2_Y, tmpVek2_Z, AS_DrawEngine.glDrawLines(LineIndex).p2X, AS_DrawEngine.glDrawLines(LineIndex).p2Y, AS_DrawEngine.glDrawLines(LineIndex).p2Z)
                            tmpDz = Mathe.TransformBy(wvt.Origin.X, wvt.Origin.Y, wvt.Origin.Z, tmpVek3_X, tmpVek3_Y, tmpVek3_Z, AS_DrawEngine.glDrawLines(LineIndex).p2X, AS_DrawEngine.glDrawLines(LineIndex).p2Y, AS_DrawEngine.glDrawLines(LineIndex).p2Z)
                            d0 = Mathe.TransformBy(wvt.Origin.X, wvt.Origin.Y, wvt.Origin.Z, tmpVek0_X, tmpVek0_Y, tmpVek0_Z, AS_DrawEngine.glDrawLines(LineIndex).p2X, AS_DrawEngine.glDrawLines(LineIndex).p2Y, AS_DrawEngine.glDrawLines(LineIndex).p2Z)
                            If tmpDx > xmin Then xmin = tmpDx
                            If tmpDy > ymin Then ymin = tmpDy

                            If tmpDz > xmax Then xmax = tmpDz
                            If d0 > ymax Then ymax = d0
                            ' An index below 1 marks the end of the entity's chain.
                            LineIndex = AS_DrawEngine.glDrawLines(LineIndex).NextIndex
                            If LineIndex < 1 Then Exit For
                        Next
                    End If
                End If
            Next
            If xxmin Then
                ' _ScreenMargin is passed here, while pMargin is used only by ZoomGetVectors.
                dpCorrect = _glCamera.ZoomSetEyepoint(xmin, ymin, xmax, ymax, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, _ScreenMargin, pFillRatio, pIsOrtho, pOrthoMargin)
                If dpCorrect Then Return True
            End If
        Else

            ' Perspective case: the four vectors and the target point passed to ZoomGetVectors are
            ' then used as the directions and reference point for GetDistances; if the call
            ' returns False, no fit is attempted.
            If _glCamera.ZoomGetVectors(_FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, pMargin, pFillRatio,
                                   tmpVek1_X, tmpVek1_Y, tmpVek1_Z, tmpVek2_X, tmpVek2_Y, tmpVek2_Z, tmpVek3_X, tmpVek3_Y, tmpVek3_Z,
                                   tmpVek0_X, tmpVek0_Y, tmpVek0_Z, tmpDx, tmpDy, tmpDz) Then

                'wenn entiteten vorhanden sind vergrößern

                LineIndex = 0
                For xAssIndex = 0 To _DrawEngine.ModelSpace.EntitiesCount - 1
                    If AS_ModelSpace.Entities(xAssIndex).IsVisible AndAlso (Not AS_ModelSpace.Entities(xAssIndex).IsDeleted) Then
                        LineIndex = AS_ModelSpace.Entities(xAssIndex).glLineStartIndex
                        If LineIndex > 0 Then
                            For vIndex = 0 To AS_DrawEngine.glDrawLinesCount - 1
                                If AS_DrawEngine.glDrawLines(LineIndex).IsDeleted Then Exit For
                                'point 1
                                GetDistances(AS_DrawEngine.glDrawLines(LineIndex).p1X, AS_DrawEngine.glDrawLines(LineIndex).p1Y, AS_DrawEngine.glDrawLines(LineIndex).p1Z, tmpDx, tmpDy, tmpDz, tmpVek1_X, tmpVek1_Y, tmpVek1_Z, tmpVek2_X, tmpVek2_Y, tmpVek2_Z, tmpVek3_X, tmpVek3_Y, tmpVek3_Z, tmpVek0_X, tmpVek0_Y, tmpVek0_Z, d0, d1, d2, d3)
                                If Not xxmin Then
                                    xxmin = True
                                    xmin = d0
                                    ymin = d1

                                    xmax = d2
                                    ymax = d3
                                Else
                                    ' In this branch each value keeps the smallest distance, the
                                    ' reverse of the orthographic branch.
                                    If xmin > d0 Then xmin = d0
                                    If ymin > d1 Then ymin = d1

                                    If xmax > d2 Then xmax = d2
                                    If ymax > d3 Then ymax = d3
                                End If
                                'point 2
                                GetDistances(AS_DrawEngine.glDrawLines(LineIndex).p2X, AS_DrawEngine.glDrawLines(LineIndex).p2Y, AS_DrawEngine.glDrawLines(LineIndex).p2Z, tmpDx, tmpDy, tmpDz, tmpVek1_X, tmpVek1_Y, tmpVek1_Z, tmpVek2_X, tmpVek2_Y, tmpVek2_Z, tmpVek3_X, tmpVek3_Y, tmpVek3_Z, tmpVek0_X, tmpVek0_Y, tmpVek0_Z, d0, d1, d2, d3)
                                If xmin > d0 Then xmin = d0
                                If ymin > d1 Then ymin = d1

                                If xmax > d2 Then xmax = d2
                                If ymax > d3 Then ymax = d3
                                LineIndex = AS_DrawEngine.glDrawLines(LineIndex).NextIndex
                                If LineIndex < 1 Then Exit For
                            Next

                        End If

                    End If

                Next
                If xxmin Then
                    dpCorrect = _glCamera.ZoomSetEyepoint(xmin, ymin, xmax, ymax, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, _ScreenMargin, pFillRatio, pIsOrtho, pOrthoMargin)
                    If dpCorrect Then Return True
                End If

            End If

        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns four dot products of the vector from the target to P with each given vector, which
    ''' are signed distances when the vectors have unit length. For example, P (3,4,0), target
    ''' (1,1,0) and a first vector (1,0,0) give pDistance0 = 2.
    ''' </summary>
    Public Sub GetDistances(ByVal pP_X As Double, ByVal pP_Y As Double, ByVal pP_Z As Double, ByVal pTarget_X As Double, ByVal pTarget_Y As Double, ByVal pTarget_Z As Double,
                                     ByVal pVek0_X As Double, ByVal pVek0_Y As Double, ByVal pVek0_Z As Double,
                                     ByVal pVek1_X As Double, ByVal pVek1_Y As Double, ByVal pVek1_Z As Double,
                                     ByVal pVek2_X As Double, ByVal pVek2_Y As Double, ByVal pVek2_Z As Double,
                                     ByVal pVek3_X As Double, ByVal pVek3_Y As Double, ByVal pVek3_Z As Double,
                                ByRef pDistance0 As Double, ByRef pDistance1 As Double, ByRef pDistance2 As Double, ByRef pDistance3 As Double)

        pDistance0 = (pP_X - pTarget_X) * pVek0_X + (pP_Y - pTarget_Y) * pVek0_Y + (pP_Z - pTarget_Z) * pVek0_Z
        pDistance1 = (pP_X - pTarget_X) * pVek1_X + (pP_Y - pTarget_Y) * pVek1_Y + (pP_Z - pTarget_Z) * pVek1_Z
        pDistance2 = (pP_X - pTarget_X) * pVek2_X + (pP_Y - pTarget_Y) * pVek2_Y + (pP_Z - pTarget_Z) * pVek2_Z
        pDistance3 = (pP_X - pTarget_X) * pVek3_X + (pP_Y - pTarget_Y) * pVek3_Y + (pP_Z - pTarget_Z) * pVek3_Z

    End Sub
    ''' <summary>
    ''' Appends to points3D the points of every line, quad and triangle in one entity list: type 1
    ''' reads the moving entities, type 5 the grid, and any other value _Entities. It returns True
    ''' if any entity added points; other entity types are ignored.
    ''' </summary>
    Public Function GetPoints(ByVal pType As Byte, ByVal points3D As ArrayList) As Boolean
        Dim xEntities As ArrayList = _Entities
        Dim all As Boolean = True
        Dim internal As Boolean = True
        Dim onlyModel As Boolean = False
        Dim i As Integer
        Dim xstring As String
        Dim line As AS_GlLine
        Dim quad As AS_GlQuad
        Dim triangle As AS_GlTriangle
        Dim ret As Boolean = False

        Select Case pType
            Case 1
                xEntities = _MovingEntities
            Case 5
                xEntities = _GridEntities
        End Select

        For i = 0 To xEntities.Count - 1
            xstring = xEntities(i).ToString
            Select Case True
                Case TypeOf xEntities(i) Is AS_GlLine
                    line = DirectCast(xEntities(i), AS_GlLine)
                    ' An entity contributes points only when SetColor for its layer returns True.
                    If SetColor(line.LayerIndex) Then
                        line.GetPoints(points3D)
                        ret = True
                    End If
                Case TypeOf xEntities(i) Is AS_GlQuad
                    quad = DirectCast(xEntities(i), AS_GlQuad)
                    If SetColor(quad.LayerIndex) Then
                        quad.GetPoints(points3D)
                        ret = True
                    End If
                Case TypeOf xEntities(i) Is AS_GlTriangle
                    triangle = DirectCast(xEntities(i), AS_GlTriangle)
                    If SetColor(triangle.LayerIndex) Then
                        triangle.GetPoints(points3D)
                        ret = True
                    End If
            End Select
        Next

        If ret Then
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Applies the picture box size to the GL viewport and stores the aspect ratio and screen size
    ''' that the zoom methods read.
    ''' </summary>
    Public Sub SetViewPort(ByVal pPictureBoxWidth As Integer, ByVal pPictureBoxHeight As Integer)
        ' A height below IdentischToleranz is replaced by 1, which guards the aspect ratio
        ' division.
        If pPictureBoxHeight < IdentischToleranz Then pPictureBoxHeight = 1
        ' "/" on two Integers yields a Double in Visual Basic. For example, 800 by 600 gives about
        ' 1.333.
        _AspectRatio = pPictureBoxWidth / pPictureBoxHeight
        Gl.glViewport(0, 0, pPictureBoxWidth, pPictureBoxHeight)
        _ScreenWidth = pPictureBoxWidth
        _ScreenHeight = pPictureBoxHeight
    End Sub
    Public Sub SetOrtho()
        If _DrawEngine.IsOrtho Then Exit Sub
    End Sub
End Class
