' Tests screen-space mouse positions against the drawing cross's hit areas and against the
' projected feedback lines of the model space. ZeichenkreuzGetPosition and ZeichenkreuzHitRecords
' read _PositionAreas and _HitAreas. ModelSpaceFeedbackHitRecords filters _FeedbackLines, asks
' OpenglDisplayMouseClick for a face, ranks the nearest endpoints and lines, checks whether the
' two best lines cross, and maps the results back to model coordinates through _glCamera. Each
' public entry flips the incoming Y against _ScreenHeight before comparing it with stored
' geometry, so callers pass the raw mouse Y. CreateOriginArrow builds arrow and sphere entities
' through CreateArrow and CreateKugel.
Imports System.Math
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.text
Imports Tao.OpenGl.Gl

Partial Public Class AS_glDrawing

    ''' <summary>
    ''' Returns the single-vertex position area with Token 7, or else the first one with Token 5,
    ''' with Y flipped back to mouse orientation. With _ScreenHeight 600 and a stored Y of 150,
    ''' pMiddleY becomes 450. Returns False and leaves pMiddleX and pMiddleY unchanged when neither
    ''' token is present.
    ''' </summary>
    Public Function ZeichenkreuzGetPosition(ByRef pMiddleX As Double, ByRef pMiddleY As Double, ByRef pY() As Double, ByRef pX() As Double) As Boolean
        Dim i As Integer
        Dim i1 As Integer
        Dim tPosArea As AS_HitArea
        Dim tPosArea1 As AS_HitArea

        For i = 0 To _PositionAreas.Count - 1 Step 1
            tPosArea = DirectCast(_PositionAreas.Item(i), AS_HitArea)

            If tPosArea.Polyline.Count = 1 AndAlso tPosArea.Token = 7 Then
                pMiddleX = tPosArea.Polyline.Vertex(0).X
                pMiddleY = tPosArea.Polyline.Vertex(0).Y
                pMiddleY = _ScreenHeight - pMiddleY

                Return True
            End If
        Next

        ' This second pass runs only when no Token 7 area exists, so Token 7 wins even if a Token
        ' 5 area comes earlier in the list.
        For i1 = 0 To _PositionAreas.Count - 1 Step 1
            tPosArea1 = DirectCast(_PositionAreas.Item(i1), AS_HitArea)

            If tPosArea1.Polyline.Count = 1 AndAlso tPosArea1.Token = 5 Then
                pMiddleX = tPosArea1.Polyline.Vertex(0).X
                pMiddleY = tPosArea1.Polyline.Vertex(0).Y
                pMiddleY = _ScreenHeight - pMiddleY

                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Returns the token of the first hit area, in list order, whose tolerance-widened bounding box
    ''' and polygon both contain the point. Pairs of left and right areas are looked up by their
    ''' neighbouring index, so the list order carries meaning.
    ''' </summary>
    Public Function ZeichenkreuzHitRecords(pX As Double, pY As Double) As AS_DrawEngine.AS_glToken
        Dim i As Integer
        Dim tHitArea As AS_HitArea
        Dim tolerance As Double = AS_Static.ZeicenkreuzKlickToleranz

        ' Converts the mouse Y to the same vertical orientation as the stored hit geometry.
        pY = _ScreenHeight - pY

        ' A quick rejection against the combined extent of all areas. The comparisons are strict,
        ' so with MinX 100 and tolerance 5 the point must lie beyond 95, and exactly 95 misses.
        If (_HitAreas.Count > 0) AndAlso (pX > _HitMaxima.MinX - tolerance) AndAlso (pX < _HitMaxima.MaxX + tolerance) AndAlso _
            (pY > _HitMaxima.MinY - tolerance) AndAlso (pY < _HitMaxima.MaxY + tolerance) Then
            For i = 0 To _HitAreas.Count - 1 Step 1
                tHitArea = DirectCast(_HitAreas(i), AS_HitArea)

                If (pX > tHitArea.BoundingBox.MinX - tolerance) AndAlso (pX < tHitArea.BoundingBox.MaxX + tolerance) AndAlso _
                    (pY > tHitArea.BoundingBox.MinY - tolerance) AndAlso (pY < tHitArea.BoundingBox.MaxY + tolerance) AndAlso _
                    tHitArea.Polyline.PunktInnerhalb(New AS_Point2d(pX, pY), tolerance) Then
                    Dim hitToken As AS_DrawEngine.AS_glToken = AS_DrawEngine.AS_glToken.Null
                    Dim index2 As Integer = 0
                    Dim LL As Double = 0
                    Dim nvx As Double = 0
                    Dim nvy As Double = 0
                    Dim d1 As Double = 1.5

                    ' Axis and angle tokens, and the circle-interior tokens, return at once. The
                    ' L/R tokens expect their partner area next to them: an L area at i is paired
                    ' with i + 1, and an R area with i - 1, so each L area must be stored directly
                    ' before its R area.
                    Select Case tHitArea.Token
                        Case 10
                            Return AS_DrawEngine.AS_glToken.Winkel
                        Case 11
                            Return AS_DrawEngine.AS_glToken.Z_Achse
                        Case 12
                            Return AS_DrawEngine.AS_glToken.Achse
                        Case 1, 2, 1001, 1002, 2001, 2002, 3001, 3002
                            Return AS_DrawEngine.AS_glToken.InKreis
                        Case 3
                            hitToken = AS_DrawEngine.AS_glToken.Zeichenkreis0_L
                            index2 = i + 1
                        Case 4
                            hitToken = AS_DrawEngine.AS_glToken.Zeichenkreis0_R
                            index2 = i - 1
                        Case 1003
                            hitToken = AS_DrawEngine.AS_glToken.Zeichenkreis1_L
                            index2 = i + 1
                        Case 1004
                            hitToken = AS_DrawEngine.AS_glToken.Zeichenkreis1_R
                            index2 = i - 1
                        Case 2003
                            hitToken = AS_DrawEngine.AS_glToken.Zeichenkreis2_L
                            index2 = i + 1
                        Case 2004
                            hitToken = AS_DrawEngine.AS_glToken.Zeichenkreis2_R
                            index2 = i - 1
                        Case 3003
                            hitToken = AS_DrawEngine.AS_glToken.Zeichenkreis3_L
                            index2 = i + 1
                        Case 3004
                            hitToken = AS_DrawEngine.AS_glToken.Zeichenkreis3_R
                            index2 = i - 1
                    End Select

                    ' An area whose token matches no case keeps hitToken at Null, and the search
                    ' goes on to later areas only if Null converts to zero.
                    If Abs(CInt(hitToken)) > 0 Then
                        Dim tHitArea2 As AS_HitArea

                        ' The partner index is range-checked, so an L area at the end of the list
                        ' or an R area at index 0 still returns its token.
                        If (index2 > -1) AndAlso (index2 < _HitAreas.Count) Then
                            tHitArea2 = DirectCast(_HitAreas(index2), AS_HitArea)

                            If tHitArea.Polyline.Count = 3 AndAlso tHitArea2.Polyline.Count = 3 Then
                                Dim p0x As Double = tHitArea.Polyline.Vertex(0).X
                                Dim p0y As Double = tHitArea.Polyline.Vertex(0).Y
                                Dim p1x As Double = tHitArea.Polyline.Vertex(1).X
                                Dim p1y As Double = tHitArea.Polyline.Vertex(1).Y
                                Dim p2x As Double = tHitArea.Polyline.Vertex(2).X
                                Dim p2y As Double = tHitArea.Polyline.Vertex(2).Y
                                Dim q2x As Double = tHitArea2.Polyline.Vertex(2).X
                                Dim q2y As Double = tHitArea2.Polyline.Vertex(2).Y

                                ' If nvx, nvy come back as the unit direction and LL as the
                                ' length, each far vertex is pushed out to d1 = 1.5 times its
                                ' distance from p0. For example, p0 = (0, 0) and p2 = (10, 0) give
                                ' p2 = (15, 0).
                                Mathe.VektorLaengs2d(p0x, p0y, q2x, q2y, nvx, nvy, LL)
                                q2x = p0x + LL * d1 * nvx
                                q2y = p0y + LL * d1 * nvy
                                Mathe.VektorLaengs2d(p0x, p0y, p2x, p2y, nvx, nvy, LL)
                                p2x = p0x + LL * d1 * nvx
                                p2y = p0y + LL * d1 * nvy
                            End If
                        End If

                        ' The token is returned whether or not a partner area with three vertices
                        ' was found.
                        Return hitToken
                    End If
                End If
            Next
        End If

        ' Reached when the list is empty, the point lies outside the overall extent, or no area
        ' contains it.
        Return AS_DrawEngine.AS_glToken.Null
    End Function

    ''' <summary>
    ''' Builds arrows in three frames that share the origin, with their z axes along world Z, X and
    ''' Y, plus a sphere in the world frame. Each frame keeps x × y = z; for example, (0,0,-1) ×
    ''' (0,1,0) = (1,0,0).
    ''' </summary>
    Private Sub CreateOriginArrow()
        Dim ux, uy, uz As AS_Vector3d
        Dim o As AS_Point3d
        Dim coordSys As AS_CoordinatenSystem

        _OriginArrowEntities.Clear()

        ux = New AS_Vector3d(1, 0, 0)
        uy = New AS_Vector3d(0, 1, 0)
        uz = New AS_Vector3d(0, 0, 1)
        o = New AS_Point3d(0, 0, 0)
        coordSys = New AS_CoordinatenSystem(ux, uy, uz, o)

        CreateArrow(coordSys, 1000)
        CreateKugel(coordSys, 1002)

        ux = New AS_Vector3d(0, 0, -1)
        uy = New AS_Vector3d(0, 1, 0)
        uz = New AS_Vector3d(1, 0, 0)
        o = New AS_Point3d(0, 0, 0)
        coordSys = New AS_CoordinatenSystem(ux, uy, uz, o)
        CreateArrow(coordSys, 1001)

        ux = New AS_Vector3d(1, 0, 0)
        uy = New AS_Vector3d(0, 0, -1)
        uz = New AS_Vector3d(0, 1, 0)
        o = New AS_Point3d(0, 0, 0)
        coordSys = New AS_CoordinatenSystem(ux, uy, uz, o)
        CreateArrow(coordSys, 1002)
    End Sub

    ''' <summary>
    ''' Collects every pick result for one mouse position in one pass. pP_Index is the token of the
    ''' nearest unclipped endpoint, and pP_IsAtP0 tells which end it is. pL0_Index and pL1_Index are
    ''' the tokens of the two nearest lines. pIsKreuzPoint is -1 when those lines cross inside both.
    ''' pLotPoint is the foot of the perpendicular on the nearest line. The face outputs describe a
    ''' hit face polyline. Returns True if an endpoint, a line or the plane coordinate was found.
    ''' </summary>
    Public Function ModelSpaceFeedbackHitRecords(ByVal pMouseX As Double, ByVal pMouseY As Double, ByVal pCurrPlaneCoord As AS_CoordinatenSystem, _
                                                 ByRef pKoordPoint As AS_Point3d, ByRef pKoordPointFound As Boolean, ByRef pIsKreuzPoint As Integer, ByRef pP_Index As Integer, _
                                                 ByRef pP_IsAtP0 As Boolean, ByRef pL0_Index As Integer, ByRef pL1_Index As Integer, ByRef pLotPoint As AS_Point3d, _
                                                 ByRef pLotPointFound As Boolean, ByRef pFaceElementID As Integer, ByRef pFaceModelID As Integer, ByRef pFaceStartIndex As Integer, _
                                                 ByRef pFacePointFound As Boolean, ByRef pFaceVektor As AS_Vector3d, ByRef pFaceMousePoint As AS_Point3d, _
                                                 ByRef pFaceNearestPoint As AS_Point3d, ByRef pcurvePoints As ArrayList) As Boolean
        Dim tdistPoint As Double
        Dim tP1_Index As Integer
        Dim tT1_Index, tNextIndex, tEntityIndex As Integer
        Dim tselectedLinesIndex As ArrayList
        Dim nvx, nvy, L As Double
        Dim tLength0, tLength1, tdist, tdistA, tdist0, lotX, lotY As Double
        Dim tID As Integer
        Dim i, i4, idt As Integer
        Dim kreisschnittwinkel As Double
        Dim tCircle As AS_Circle3D
        Dim L4 As Double
        Dim tXX, tyy As Double
        Dim kreisPunkt As AS_Point3d
        Dim iD As Integer
        Dim coordsystem As AS_CoordinatenSystem
        Dim tselectDist, tP1X, TP1Y, Tlen, tT2 As Double


        ' The measuring function halves the pick radius, so a MouseClickDistance of 10 gives 5
        ' pixels and picks are finer.
        If AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Messen Then
            tselectDist = AS_Static.MouseClickDistance / 2
        Else
            tselectDist = AS_Static.MouseClickDistance
        End If

        ' Resets the index and flag outputs. pFaceModelID and pFaceStartIndex are written only
        ' when a face is hit, so otherwise they keep the caller's values.
        pP_IsAtP0 = False
        pIsKreuzPoint = 0
        pLotPointFound = False
        pP_Index = -1
        pL0_Index = -1
        pL1_Index = -1
        tEntityIndex = 0
        pFaceElementID = -1

        pMouseY = _ScreenHeight - pMouseY

        ' pKoordPoint is the mouse position projected onto the current working plane. Because it
        ' is found independently of any hit, it alone can make the method return True.
        pKoordPointFound = True
        If Not (_glCamera.GetKoordFromMousePoint(pMouseX, pMouseY, pCurrPlaneCoord, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, pKoordPoint, _DrawEngine.IsOrtho)) Then
            pKoordPointFound = False
        End If
        'hitpoint initialisieren
        tdistPoint = 0.0

        tP1_Index = 0
        tT1_Index = 0
        tdist0 = 0.0
        tLength0 = 0.0
        Tlen = 0.0
        lotX = 0.0
        lotY = 0.0
        tLength1 = 0.0
        tselectedLinesIndex = New ArrayList


        For i = 0 To _FeedbackLinesCount - 1 Step 1
            ' The box test widened by the radius is a cheap prefilter before the exact distance to
            ' each line is computed.
            If (pMouseX > (_FeedbackLines(i).MinX - tselectDist)) AndAlso (pMouseX < (_FeedbackLines(i).MaxX + tselectDist)) AndAlso (pMouseY > (_FeedbackLines(i).MinY - tselectDist)) AndAlso (pMouseY < (_FeedbackLines(i).MaxY + tselectDist)) Then
                If (Mathe.VektorLaengs2d(_FeedbackLines(i).p1X, _FeedbackLines(i).p1Y, _FeedbackLines(i).p2X, _FeedbackLines(i).p2Y, nvx, nvy, L)) Then

                    'Nächster Abstand Punkt - Line holen
                    Tlen = Mathe.DistancePointToLine(_FeedbackLines(i).p1X, _FeedbackLines(i).p1Y, nvx, nvy, L, pMouseX, pMouseY, tdistPoint)

                    ' Direction and length are cached in the feedback entry itself, because the
                    ' endpoint, line and crossing tests below read NvX, NvY and Length instead of
                    ' recomputing them. No more than 3000 candidates are kept, and further nearby
                    ' lines are ignored.
                    If Tlen < tselectDist Then
                        _FeedbackLines(i).NvX = nvx
                        _FeedbackLines(i).NvY = nvy
                        _FeedbackLines(i).Length = L
                        If tselectedLinesIndex.Count < 3000 Then
                            tselectedLinesIndex.Add(i)
                        End If
                    End If
                Else
                    ' A degenerate line, for which VektorLaengs2d fails, is treated as the point
                    ' p1 and stored with a dummy direction (1, 0) and Length 0. Its endpoints are
                    ' still tested, but the Length check below excludes it from the line tests.
                    Tlen = Mathe.Distance(_FeedbackLines(i).p1X, _FeedbackLines(i).p1Y, pMouseX, pMouseY)

                    If Tlen < tselectDist Then
                        _FeedbackLines(i).NvX = 1
                        _FeedbackLines(i).NvY = 0
                        _FeedbackLines(i).Length = 0
                        If tselectedLinesIndex.Count < 3000 Then
                            tselectedLinesIndex.Add(i)
                        End If
                    End If
                End If
            End If
        Next

        iD = -1
        tID = -1

        ' The face pick uses a radius one pixel wider than the line pick. iD and tID stay at -1
        ' when nothing is hit.
        OpenglDisplayMouseClick(pMouseX, pMouseY, tselectDist + 1, tselectedLinesIndex, iD, tID)

        pFacePointFound = False

        If (tID > -1) AndAlso (iD > -1) Then
            ' Kenn 11 marks the start record of a face. From there the NextIndex chain is walked
            ' to find the face vertex nearest to the mouse.
            If AS_DrawEngine.glDrawPolyLines(iD).Kenn = 11 Then

                pFaceModelID = tID
                pFaceElementID = CInt(AS_DrawEngine.glDrawPolyLines(iD).S)

                pFaceVektor = New AS_Vector3d(AS_DrawEngine.glDrawPolyLines(iD).X, AS_DrawEngine.glDrawPolyLines(iD).Y, AS_DrawEngine.glDrawPolyLines(iD).Z)
                tNextIndex = iD
                tLength0 = 0
                tLength1 = 0

                ' The loop count is bounded by the number of polyline records, so a cyclic
                ' NextIndex chain cannot loop forever. A NextIndex below 1 or another Kenn 10/11
                ' record ends the walk.
                For idt = 0 To AS_DrawEngine.glDrawPolyLinesCount - 1
                    tNextIndex = AS_DrawEngine.glDrawPolyLines(tNextIndex).NextIndex

                    If tNextIndex < 1 Then
                        Exit For
                    End If

                    Select Case AS_DrawEngine.glDrawPolyLines(tNextIndex).Kenn
                        Case 0
                            kreisPunkt = New AS_Point3d(AS_DrawEngine.glDrawPolyLines(tNextIndex).X, AS_DrawEngine.glDrawPolyLines(tNextIndex).Y, AS_DrawEngine.glDrawPolyLines(tNextIndex).Z)

                            ' The first Kenn 0 vertex defines the projection: the mouse is
                            ' projected into a system built from that vertex and the vertex offset
                            ' by pFaceVektor. If the projection fails, the next Kenn 0 vertex
                            ' tries again.
                            If Not (pFacePointFound) Then
                                coordsystem = New AS_CoordinatenSystem(New AS_Point3d(kreisPunkt.X + pFaceVektor.X, kreisPunkt.Y + pFaceVektor.Y, kreisPunkt.Z + pFaceVektor.Z), kreisPunkt, AS_Static.IdentischToleranz)

                                If _glCamera.GetKoordFromMousePoint(pMouseX, pMouseY, coordsystem, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, pFaceMousePoint, _DrawEngine.IsOrtho) Then
                                    pFacePointFound = True
                                    pFaceStartIndex = iD
                                    pFaceNearestPoint = New AS_Point3d(kreisPunkt.X, kreisPunkt.Y, kreisPunkt.Z)

                                    tLength0 = Mathe.Distance3d(kreisPunkt.X, kreisPunkt.Y, kreisPunkt.Z, pFaceMousePoint.X, pFaceMousePoint.Y, pFaceMousePoint.Z)

                                End If
                            Else
                                tLength1 = Mathe.Distance3d(kreisPunkt.X, kreisPunkt.Y, kreisPunkt.Z, pFaceMousePoint.X, pFaceMousePoint.Y, pFaceMousePoint.Z)

                                If tLength1 < tLength0 Then
                                    pFaceNearestPoint = New AS_Point3d(kreisPunkt.X, kreisPunkt.Y, kreisPunkt.Z)
                                    tLength0 = tLength1
                                End If
                            End If

                        ' These vertex kinds only compete by distance to the already projected
                        ' mouse point. They never set pFacePointFound themselves.
                        Case 1, 2, 20, 21, 22
                            tLength1 = Mathe.Distance3d(AS_DrawEngine.glDrawPolyLines(tNextIndex).X, AS_DrawEngine.glDrawPolyLines(tNextIndex).Y, AS_DrawEngine.glDrawPolyLines(tNextIndex).Z, pFaceMousePoint.X, pFaceMousePoint.Y, pFaceMousePoint.Z)

                            If tLength1 < tLength0 Then
                                pFaceNearestPoint = New AS_Point3d(AS_DrawEngine.glDrawPolyLines(tNextIndex).X, AS_DrawEngine.glDrawPolyLines(tNextIndex).Y, AS_DrawEngine.glDrawPolyLines(tNextIndex).Z)
                                tLength0 = tLength1
                            End If

                        Case 10, 11
                            Exit For
                    End Select
                Next
            End If
        End If

        ' Second pass over the candidates: nearest endpoint, then the two nearest lines. Ends
        ' flagged as clipped are never offered as endpoints.
        If (tselectedLinesIndex.Count > 0) Then
            tdist = 0.0
            tdistA = 0.0
            tdist0 = 0.0
            tLength0 = 0.0
            tLength1 = 0.0
            L4 = 0
            Dim ii As Integer = 0
            Dim T1_Token As Integer = 0

            For i4 = 0 To tselectedLinesIndex.Count - 1 Step 1
                ii = CInt(tselectedLinesIndex(i4))
                T1_Token = _FeedbackLines(ii).Token
                'Naechstes Ende zur Maus
                If Not _FeedbackLines(ii).IsClippedAtP1 Then
                    tP1X = _FeedbackLines(ii).p1X
                    TP1Y = _FeedbackLines(ii).p1Y
                    L4 = Mathe.Distance(pMouseX, pMouseY, tP1X, TP1Y)

                    If (L4 < tselectDist) Then

                        If (pP_Index = -1) Then
                            tdist = L4
                            pP_IsAtP0 = True
                            pP_Index = T1_Token
                        Else

                            ' A later endpoint replaces the current one even if it is up to
                            ' MouseClickSamePointDistance farther away. With a best distance of 3
                            ' and a slack of 1, an endpoint at 3.5 wins, so near ties go to later
                            ' lines and, on the same line, to p2 over p1.
                            If (L4 < (tdist + AS_Static.MouseClickSamePointDistance)) Then
                                tdist = L4
                                pP_IsAtP0 = True
                                pP_Index = T1_Token
                            End If

                        End If

                    End If

                End If

                'Naechstes Ende zur Maus
                If Not _FeedbackLines(ii).IsClippedAtP2 Then
                    tP1X = _FeedbackLines(ii).p2X
                    TP1Y = _FeedbackLines(ii).p2Y
                    L4 = Mathe.Distance(pMouseX, pMouseY, tP1X, TP1Y)

                    If (L4 < tselectDist) Then

                        If (pP_Index = -1) Then
                            tdist = L4
                            pP_IsAtP0 = False
                            pP_Index = T1_Token
                        Else

                            If (L4 < (tdist + AS_Static.MouseClickSamePointDistance)) Then
                                tdist = L4
                                pP_IsAtP0 = False
                                pP_Index = T1_Token
                            End If

                        End If

                    End If
                End If

                ' The line test first requires the projection along the unit direction to fall
                ' within [-tol, Length + tol]. The perpendicular distance then comes from the
                ' normal (-NvY, NvX). For p1 = (0, 0), direction (1, 0), Length 10 and the mouse
                ' at (4, 2), the projection is 4 and the distance is |(-4)·0 + (-2)·1| = 2.
                If _FeedbackLines(ii).Length > AS_Static.IdentischToleranz Then
                    '1. Winkligkeitstest
                    tP1X = _FeedbackLines(ii).p1X
                    TP1Y = _FeedbackLines(ii).p1Y
                    tT2 = (pMouseX - tP1X) * _FeedbackLines(ii).NvX + (pMouseY - TP1Y) * _FeedbackLines(ii).NvY

                    If (tT2 > -(AS_Static.IdentischToleranz) AndAlso tT2 < (_FeedbackLines(ii).Length + AS_Static.IdentischToleranz)) Then
                        '2. Abstandstest
                        L4 = Abs((tP1X - pMouseX) * -_FeedbackLines(ii).NvY + (TP1Y - pMouseY) * _FeedbackLines(ii).NvX)

                        If (L4 < tselectDist) Then

                            ' pL0_Index holds the best line and pL1_Index the runner-up. A new
                            ' line within MouseClickSameLineDistance of the best pushes the old
                            ' best down to pL1_Index.
                            If (pL0_Index = -1) Then
                                tdist0 = L4
                                pL0_Index = ii
                            Else

                                If (L4 < (tdist0 + AS_Static.MouseClickSameLineDistance)) Then
                                    tdistA = tdist0
                                    pL1_Index = pL0_Index
                                    tdist0 = L4
                                    pL0_Index = ii
                                Else

                                    If (pL1_Index = -1) OrElse (L4 < (tdistA + AS_Static.MouseClickSameLineDistance)) Then
                                        tdistA = L4
                                        pL1_Index = ii
                                    End If

                                End If

                            End If

                        End If

                    End If

                End If

            Next

            ' At this point both indices are still _FeedbackLines indices; they are converted to
            ' tokens further down.
            If (pL0_Index > -1 AndAlso pL1_Index > -1) Then
                'Linienkreuzung

                If (_FeedbackLines(pL0_Index).Length > AS_Static.IdentischToleranz) AndAlso (_FeedbackLines(pL1_Index).Length > AS_Static.IdentischToleranz) Then
                    ' The cross product of the two unit directions is |sin| of their angle, so
                    ' nearly parallel lines below MouseClickParallelToleranz are never reported as
                    ' crossing.
                    L4 = Abs(_FeedbackLines(pL1_Index).NvX * -_FeedbackLines(pL0_Index).NvY + _FeedbackLines(pL1_Index).NvY * _FeedbackLines(pL0_Index).NvX)

                    If (L4 > AS_Static.MouseClickParallelToleranz) Then
                        tXX = 0
                        tyy = 0

                        If (Mathe.KreuzungsPunkt2d(_FeedbackLines(pL0_Index).p1X, _FeedbackLines(pL0_Index).p1Y, _FeedbackLines(pL0_Index).NvX, _FeedbackLines(pL0_Index).NvY, _FeedbackLines(pL1_Index).p1X, _FeedbackLines(pL1_Index).p1Y, _FeedbackLines(pL1_Index).NvX, _FeedbackLines(pL1_Index).NvY, tXX, tyy)) Then
                            tT2 = Mathe.TransformBy(_FeedbackLines(pL0_Index).p1X, _FeedbackLines(pL0_Index).p1Y, _FeedbackLines(pL0_Index).NvX, _FeedbackLines(pL0_Index).NvY, tXX, tyy)
                            kreisschnittwinkel = Mathe.TransformBy(_FeedbackLines(pL1_Index).p1X, _FeedbackLines(pL1_Index).p1Y, _FeedbackLines(pL1_Index).NvX, _FeedbackLines(pL1_Index).NvY, tXX, tyy)

                            ' A crossing counts only when it lies strictly inside both lines, away
                            ' from their ends by more than IdentischToleranz, so lines that merely
                            ' meet at an endpoint leave pIsKreuzPoint at 0.
                            If (tT2 > AS_Static.IdentischToleranz) AndAlso (tT2 < (_FeedbackLines(pL0_Index).Length - AS_Static.IdentischToleranz)) Then
                                If (kreisschnittwinkel > AS_Static.IdentischToleranz) AndAlso (kreisschnittwinkel < (_FeedbackLines(pL1_Index).Length - AS_Static.IdentischToleranz)) Then
                                    pIsKreuzPoint = -1
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            If (pL0_Index > -1) Then
                'Lotpunkt auf Linie

                tT2 = (pMouseX - _FeedbackLines(pL0_Index).p1X) * _FeedbackLines(pL0_Index).NvX + (pMouseY - _FeedbackLines(pL0_Index).p1Y) * _FeedbackLines(pL0_Index).NvY
                ' This is the foot of the perpendicular, p1 + t·direction. In the earlier example
                ' it is (4, 0).
                lotX = _FeedbackLines(pL0_Index).p1X + tT2 * _FeedbackLines(pL0_Index).NvX
                lotY = _FeedbackLines(pL0_Index).p1Y + tT2 * _FeedbackLines(pL0_Index).NvY
                ' From here on pL0_Index holds the draw-line token, not the feedback index, and
                ' that token selects the model entity and the 3D line for the back-projection.
                pL0_Index = _FeedbackLines(pL0_Index).Token

                If pL0_Index > -1 AndAlso pL0_Index < AS_DrawEngine.glDrawLinesCount Then
                    tEntityIndex = AS_DrawEngine.glDrawLines(pL0_Index).ModelID
                End If

                If _glCamera.GetKoordFromMousePointLinienLot(lotX, lotY, pL0_Index, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, pLotPoint, _DrawEngine.IsOrtho) Then
                    pLotPointFound = True
                End If
            End If

            ' Converted after the crossing test, which still needed the feedback indices. Callers
            ' receive tokens in both outputs.
            If (pL1_Index > -1) Then
                pL1_Index = _FeedbackLines(pL1_Index).Token
            End If

            ' When the mouse is on a line but on no endpoint or crossing, a circle or circle
            ' segment under that line is resampled so the caller gets its curve points in
            ' pcurvePoints. pcurvePoints is only appended to, never cleared.
            If pL0_Index > -1 AndAlso pP_Index = -1 AndAlso pIsKreuzPoint <> -1 AndAlso tEntityIndex > -1 AndAlso tEntityIndex < _DrawEngine.ModelSpace.EntitiesCount Then

                If TypeOf _DrawEngine.ModelSpace(tEntityIndex) Is AS_Circle3D Then
                    tCircle = DirectCast(_DrawEngine.ModelSpace(tEntityIndex), AS_Circle3D)

                    If (tCircle.Type = AS_Circle3D.AS_CircleType.Kreis) OrElse (tCircle.Type = AS_Circle3D.AS_CircleType.Kreissegment) Then
                        If (tCircle.EbenenIndex > -1 AndAlso tCircle.EbenenIndex < _DrawEngine.ModelSpace.EbeneCount) Then
                            Dim tCount1, tCount2 As Integer
                            Dim tAR As Integer

                            ' Saves the draw-line count so the temporary lines added below can be
                            ' dropped again.
                            tCount1 = _DrawEngine.Gl_DrawLinesCount

                            Try
                                coordsystem = CType(_DrawEngine.ModelSpace.Ebene(tCircle.EbenenIndex), AS_CoordinatenSystem)
                                tID = _DrawEngine.ModelSpace.EntitiesCount
                                ' The circle is added under the next free entity ID,
                                ' EntitiesCount, which CurveFeedback then projects to new feedback
                                ' entries.
                                tCircle.AddTo_glDrawLines(tID, coordsystem, True)
                                AS_ModelSpace.Entities(tID).IsVisible = True
                                tCount2 = CurveFeedback(_DrawEngine.ModelSpace.ModelView, tID)

                                If (tCount2 > _FeedbackLinesCount) Then

                                    ' Tokens are taken from the entries beyond the old
                                    ' _FeedbackLinesCount, and only those that fall inside the
                                    ' draw-line range.
                                    For tAR = _FeedbackLinesCount + 1 To tCount2 - 1 Step 1

                                        If (_FeedbackLines(tAR).Token > -1 AndAlso _FeedbackLines(tAR).Token < _DrawEngine.Gl_DrawLinesCount) Then
                                            pcurvePoints.Add(_FeedbackLines(tAR).Token)
                                        End If
                                    Next
                                End If
                            Catch
                            Finally
                                ' Runs even after an exception, which the empty Catch swallows.
                                ' Restoring the count discards the temporary circle lines, so only
                                ' pcurvePoints keeps a trace of them.
                                _DrawEngine.Gl_DrawLinesCount = tCount1
                            End Try
                        End If
                    End If
                End If
            End If

        End If

        ' A plane coordinate alone is enough for True, so False means the mouse could not even be
        ' projected onto the working plane and hit nothing.
        If pP_Index > -1 OrElse pL0_Index > -1 OrElse pKoordPointFound Then
            Return True
        End If

        Return False
    End Function

End Class
