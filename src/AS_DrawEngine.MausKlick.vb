' Turns a mouse click or mouse move in the 3D view into snapping, highlighting and drawing input
' for the active drawing function, measured against the current crossing plane (_CurrKreuzCoord).
' Mouse_Click_or_Move asks _ModelView for hit records and projects a hit point, line or face onto
' that plane. It then adjusts the hit according to the function type and draw status. Curve hits
' go to CurvePoints, which intersects the curve's segments with the line at _AngleCurr. Other hits
' on a move go to Mouse_Click_or_Move_DrawMouseSelection. Both helpers keep the previous highlight
' in the shared _MouseSelectPrev* fields and report a change through a ByRef flag, which decides
' whether Mouse_Click_or_Move_Draw runs.
Option Strict Off
Option Explicit On
Imports System.Math
Imports Tao.OpenGl

Partial Public Class AS_DrawEngine








    ''' <summary>
    ''' Entry point for each click (pIsMouseMove False) or move. The ByRef flags tell the caller
    ''' whether to copy the position into the text boxes, refresh the controls, redraw, resume the
    ''' function or refresh the function form. Only the first three are reset here; pResumeFunction
    ''' and pUpdateFunctionForm keep their incoming value unless a called routine sets them.
    ''' </summary>
    Public Sub Mouse_Click_or_Move(ByVal pIsMouseMove As Boolean, ByVal pX As Double, ByVal pY As Double, ByRef pSetPosition As Boolean, _
                                   ByRef pUpdateControls As Boolean, ByRef pUpdateDisplay As Boolean, ByRef pResumeFunction As Boolean, _
                                   ByRef pUpdateFunctionForm As Boolean)


        ' The flags start False, so every early exit below leaves the caller with nothing to
        ' update.
        pSetPosition = False            'Mauskoordinaten in die Textboxen übertragen
        pUpdateControls = False         'Textboxen mit neuen Werten versorgen
        pUpdateDisplay = False          'Anzeige aktualisieren 


        ' All hit processing runs only when the model view reports usable feedback; otherwise the
        ' call ends with the three reset flags.
        If _ModelView.UpdateModelSpaceFeedback() Then


            Dim pointOnKurve3d As New AS_Point3d(0, 0, 0), point3d As New AS_Point3d(0, 0, 0)
            Dim isPointOnKurve As Boolean = False, isPoint As Boolean = False, isLinie As Boolean = False, _
                isMove As Boolean = False
            Dim intersectPoint_3d As New AS_Point3d(0, 0, 0)
            Dim intersect As Boolean = False
            Dim KurveID As Integer = -1, kurveIndex As Integer = -1
            Dim eye As New AS_Vector3d(0, 0, 0)
            Dim linieP1_3d As New AS_Point3d(0, 0, 0), linieP2_3d As New AS_Point3d(0, 0, 0)
            Dim linieP1_Ebene3d As New AS_Point3d(0, 0, 0), linieP2_Ebene3d As New AS_Point3d(0, 0, 0)

            If pIsMouseMove Then isMove = True

            Dim isFace As Boolean = False
            Dim faceIndex As Integer = 0
            Dim Ebene_Index As Integer = -1
            Dim faceIndexStart As Integer = 0
            Dim Ebene_Vector As New AS_Vector3d(0, 0, 0)
            Dim Ebene_Ursprung As New AS_Point3d(0, 0, 0)
            Dim Ebene_Punkt3d As New AS_Point3d(0, 0, 0)
            Dim curvePointList As New ArrayList


            ' One call fills every hit kind at once: point on curve, point, line ends,
            ' intersection, face data and the curve's segment indices. Each later step reads only
            ' the pieces whose Boolean is set.
            If _ModelView.GetModelHitRecords(pX, pY, pointOnKurve3d, isPointOnKurve, point3d, isPoint, KurveID, kurveIndex, linieP1_3d, linieP2_3d, isLinie, _
                                             intersectPoint_3d, intersect, isFace, Ebene_Index, faceIndex, faceIndexStart, _
                                             Ebene_Vector, Ebene_Ursprung, Ebene_Punkt3d, curvePointList) Then

                ' The face result is kept in a separate working copy, because point and line hits
                ' below may override it.
                Dim ausgabeIsFace As Boolean = isFace

                Dim linieP1_EbeneX As Double = 0, linieP1_EbeneY As Double = 0, linieP2_EbeneX As Double = 0, linieP2_EbeneY As Double = 0
                Dim ausgabePoint As New AS_Point3d(0, 0, 0)
                Dim richtungsVectorOnEbene As New AS_Vector2d(0, 0)


                ' The hit point is projected along the crossing plane's Z vector onto that plane
                ' into ausgabePoint. If the projection fails, the point is dropped rather than
                ' used off-plane.
                If isPoint Then
                    'ausgabePoint nach kreuzpunkt mit kreuzebene
                    If Not Mathe.KreuzungsPunktEbene(point3d, _CurrKreuzCoord.VektorZ, _CurrKreuzCoord.Origin, _
                                               _CurrKreuzCoord.VektorZ, ausgabePoint) Then
                        isPoint = False
                    End If
                End If


                ' Both line ends must project onto the crossing plane; if either fails, the line
                ' hit is discarded as a whole.
                If isLinie Then

                    If Mathe.KreuzungsPunktEbene(linieP1_3d, _CurrKreuzCoord.VektorZ, _CurrKreuzCoord.Origin, _
                                               _CurrKreuzCoord.VektorZ, linieP1_Ebene3d) AndAlso Mathe.KreuzungsPunktEbene(linieP2_3d, _CurrKreuzCoord.VektorZ, _CurrKreuzCoord.Origin, _
                                               _CurrKreuzCoord.VektorZ, linieP2_Ebene3d) Then

                        ' The projected ends are turned into 2D coordinates on the crossing plane,
                        ' taken along its X and Y vectors. Later snapping works with these
                        ' numbers.
                        linieP1_EbeneX = Mathe.TransformBy(_CurrKreuzCoord.Origin, _CurrKreuzCoord.VektorX, linieP1_Ebene3d)
                        linieP1_EbeneY = Mathe.TransformBy(_CurrKreuzCoord.Origin, _CurrKreuzCoord.VektorY, linieP1_Ebene3d)

                        linieP2_EbeneX = Mathe.TransformBy(_CurrKreuzCoord.Origin, _CurrKreuzCoord.VektorX, linieP2_Ebene3d)
                        linieP2_EbeneY = Mathe.TransformBy(_CurrKreuzCoord.Origin, _CurrKreuzCoord.VektorY, linieP2_Ebene3d)

                        Dim linieVektorX As Double, linieVektorY As Double

                        ' richtungsVectorOnEbene stays (0,0) when VektorLaengs2d fails, for
                        ' example when both ends land on the same spot.
                        If Mathe.VektorLaengs2d(linieP1_EbeneX, linieP1_EbeneY, linieP2_EbeneX, linieP2_EbeneY, _
                                                         linieVektorX, linieVektorY) Then
                            richtungsVectorOnEbene = New AS_Vector2d(linieVektorX, linieVektorY)
                        End If
                    Else
                        isLinie = False

                    End If

                End If

                ' Point and line hits take priority, so a face is only considered when neither
                ' survived the projection.
                If isPoint OrElse isLinie Then ausgabeIsFace = False

                ' The face flag is cleared first and only set again by a branch that produces a
                ' usable result. A face that cannot be related to the crossing plane is therefore
                ' ignored.
                If ausgabeIsFace Then

                    ausgabeIsFace = False

                    If AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Messen Then

                        ' For measuring, the face stands for its plane origin; no intersection
                        ' with the crossing plane is needed.
                        point3d = Ebene_Ursprung
                        ausgabeIsFace = True

                    ElseIf AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Axis Then

                        ' For axis input, the face only counts if its plane crosses the crossing
                        ' plane. It is then reported as a point at the face hit point
                        ' Ebene_Punkt3d, not at the computed intersection.
                        Dim axisSchnittPunkt As New AS_Point3d(0, 0, 0)
                        Dim axisSchnittVektor As New AS_Vector3d(0, 0, 0)

                        If Mathe.KreuzungsEbenenGerade(Ebene_Ursprung, Ebene_Vector, CurrKreuzCoord.Origin, _
                            _CurrKreuzCoord.VektorZ, axisSchnittPunkt, axisSchnittVektor) Then
                            isPoint = True
                            point3d = Ebene_Punkt3d
                            ausgabeIsFace = True
                        End If

                    Else

                        ' For all other functions, the face becomes the line where its plane cuts
                        ' the crossing plane.
                        Dim schnittPunkt As New AS_Point3d(0, 0, 0)
                        Dim schnittVektor As New AS_Vector3d(0, 0, 0)

                        If Mathe.KreuzungsEbenenGerade(Ebene_Ursprung, Ebene_Vector, CurrKreuzCoord.Origin, _
                            _CurrKreuzCoord.VektorZ, schnittPunkt, schnittVektor) Then

                            ' The cut is spread symmetrically around schnittPunkt. For example,
                            ' schnittPunkt (0,0,0) with schnittVektor (2,0,0) gives ends (1,0,0)
                            ' and (-1,0,0).
                            linieP1_Ebene3d = New AS_Point3d(schnittPunkt.X + schnittVektor.X / 2, schnittPunkt.Y + schnittVektor.Y / 2, _
                                                             schnittPunkt.Z + schnittVektor.Z / 2)

                            linieP2_Ebene3d = New AS_Point3d(schnittPunkt.X - schnittVektor.X / 2, schnittPunkt.Y - schnittVektor.Y / 2, _
                                                             schnittPunkt.Z - schnittVektor.Z / 2)


                            linieP1_EbeneX = Mathe.TransformBy(_CurrKreuzCoord.Origin, _CurrKreuzCoord.VektorX, linieP1_Ebene3d)
                            linieP1_EbeneY = Mathe.TransformBy(_CurrKreuzCoord.Origin, _CurrKreuzCoord.VektorY, linieP1_Ebene3d)

                            linieP2_EbeneX = Mathe.TransformBy(_CurrKreuzCoord.Origin, _CurrKreuzCoord.VektorX, linieP2_Ebene3d)
                            linieP2_EbeneY = Mathe.TransformBy(_CurrKreuzCoord.Origin, _CurrKreuzCoord.VektorY, linieP2_Ebene3d)

                            Dim schnittRichtungX As Double, schnittRichtungY As Double

                            If Mathe.VektorLaengs2d(linieP1_EbeneX, linieP1_EbeneY, linieP2_EbeneX, linieP2_EbeneY, _
                                         schnittRichtungX, schnittRichtungY) Then
                                richtungsVectorOnEbene = New AS_Vector2d(schnittRichtungX, schnittRichtungY)
                            End If

                            ' Both 3D line ends are set to the midpoint of the two ends, which
                            ' equals schnittPunkt. Continuing the example, both become (0,0,0), so
                            ' the highlight receives identical ends.
                            linieP1_3d = New AS_Point3d((linieP1_Ebene3d.X + linieP2_Ebene3d.X) / 2, (linieP1_Ebene3d.Y + linieP2_Ebene3d.Y) / 2, (linieP1_Ebene3d.Z + linieP2_Ebene3d.Z) / 2)
                            linieP2_3d = New AS_Point3d((linieP1_Ebene3d.X + linieP2_Ebene3d.X) / 2, (linieP1_Ebene3d.Y + linieP2_Ebene3d.Y) / 2, (linieP1_Ebene3d.Z + linieP2_Ebene3d.Z) / 2)

                            isLinie = True
                            ausgabeIsFace = True

                        End If

                    End If
                End If

                ' Doubles as the change flag: it is passed ByRef to the selection helpers, and a
                ' mouse move only triggers Mouse_Click_or_Move_Draw when it ends up True.
                Dim setPositionPointByVectorStart As Boolean = False

                Select Case AS_FunktionsManger.FunktionType
                    Case AS_FunktionsManger.AS_FunktionType.Nofunction

                    Case AS_FunktionsManger.AS_FunktionType.Elementknoten

                    ' Polygon always sets the flag, so every polygon move reaches
                    ' Mouse_Click_or_Move_Draw.
                    Case AS_FunktionsManger.AS_FunktionType.Polygon
                        setPositionPointByVectorStart = True

                    Case AS_FunktionsManger.AS_FunktionType.Point

                        Select Case AS_FunktionsManger.DrawStatus

                            Case AS_FunktionsManger.AS_DrawStatus.Draw
                                ' In the free draw state, a hit on a curve snaps the point to the
                                ' point on that curve.
                                If AS_FunktionsManger.Draw_IsStatusFrei Then
                                    If isPointOnKurve Then
                                        isPoint = True
                                        point3d = pointOnKurve3d
                                        ausgabePoint = pointOnKurve3d
                                        setPositionPointByVectorStart = True
                                    End If
                                End If

                                ' While the second or third point of a three-point axis is
                                ' pending, every move is forced to redraw.
                                If _Axis3PunkteStatus = AS_Axis3Punkte.Point2 Then
                                    setPositionPointByVectorStart = True
                                ElseIf _Axis3PunkteStatus = AS_Axis3Punkte.Point3 Then
                                    setPositionPointByVectorStart = True
                                End If
                        End Select

                    Case AS_FunktionsManger.AS_FunktionType.Strecke

                        Select Case AS_FunktionsManger.DrawStatus

                            ' When editing a segment, point hits are ignored.
                            Case AS_FunktionsManger.AS_DrawStatus.Edit
                                isPoint = False

                            Case AS_FunktionsManger.AS_DrawStatus.Draw
                                If AS_FunktionsManger.Draw_IsStatusFrei Then
                                    If isPointOnKurve Then
                                        isPoint = True
                                        point3d = pointOnKurve3d
                                        ausgabePoint = pointOnKurve3d
                                        setPositionPointByVectorStart = True
                                    End If
                                ElseIf AS_FunktionsManger.Draw_IsStatusPunkteVerbinden AndAlso isPointOnKurve AndAlso pIsMouseMove AndAlso Not AS_FunktionsManger.Draw_IsStatusMove Then
                                    ' While connecting points by moving over a curve, the line hit
                                    ' is dropped so that only the point snap is used.
                                    isLinie = False
                                End If

                                ' Rectangles ignore line hits unless the draw status is Move.
                                If AS_FunktionsManger.DrawType = AS_FunktionsManger.AS_DrawType.Rechteck AndAlso Not AS_FunktionsManger.Draw_IsStatusMove Then
                                    isLinie = False
                                End If

                                ' With point connecting enabled, every move redraws.
                                If AS_FunktionsManger.Draw_IsPunkteVerbindenEnabled Then
                                    setPositionPointByVectorStart = True
                                End If

                        End Select

                End Select

                ' Clears the preview vertex count before any preview is rebuilt for this event.
                glPreviewVertexesCount = 0


                '/////////////////////////////////////////////////////////////////////


                If AS_FunktionsManger.GraficDisplayHasStarted Then
                    Select Case AS_FunktionsManger.FunktionType

                        Case AS_FunktionsManger.AS_FunktionType.Nofunction
                        Case AS_FunktionsManger.AS_FunktionType.Polygon

                            ' On a move, a line hit that carries curve segments is resolved by
                            ' CurvePoints; any other hit goes to the general highlight.
                            If pIsMouseMove Then


                                If isLinie AndAlso curvePointList.Count > 0 Then

                                    CurvePoints(curvePointList, pointOnKurve3d, isLinie, linieP1_Ebene3d, linieP2_Ebene3d, _
                                                richtungsVectorOnEbene, linieP1_EbeneX, linieP1_EbeneY, pIsMouseMove, KurveID, setPositionPointByVectorStart)
                                Else


                                    Mouse_Click_or_Move_DrawMouseSelection(setPositionPointByVectorStart, linieP1_3d, linieP1_Ebene3d, ausgabePoint, linieP2_3d, linieP2_Ebene3d, _
                                                                            isPoint, isLinie, point3d, ausgabeIsFace, faceIndexStart)

                                End If

                            Else

                                ' A click still runs CurvePoints for curve hits, so the snapped
                                ' plane point and direction are computed before drawing.
                                If isLinie AndAlso curvePointList.Count > 0 Then

                                    CurvePoints(curvePointList, pointOnKurve3d, isLinie, linieP1_Ebene3d, linieP2_Ebene3d, _
                                                richtungsVectorOnEbene, linieP1_EbeneX, linieP1_EbeneY, pIsMouseMove, KurveID, setPositionPointByVectorStart)
                                End If
                            End If
                            ' A move that changed nothing skips the redraw; clicks always draw.
                            If pIsMouseMove AndAlso Not setPositionPointByVectorStart Then
                            Else
                                pUpdateDisplay = True

                                Mouse_Click_or_Move_Draw(pIsMouseMove, isPoint, isLinie, point3d, ausgabePoint, linieP2_3d, linieP2_Ebene3d, _
                                                         linieP1_3d, linieP1_Ebene3d, intersectPoint_3d, intersect, pUpdateDisplay, pUpdateControls, pSetPosition, _
                                                         isPointOnKurve, pointOnKurve3d, linieP1_EbeneX, linieP1_EbeneY, _
                                                         linieP2_EbeneX, linieP2_EbeneY, pX, pY, richtungsVectorOnEbene, pResumeFunction, _
                                                         ausgabeIsFace, Ebene_Vector, pUpdateFunctionForm)

                            End If


                        Case AS_FunktionsManger.AS_FunktionType.Elementknoten

                            ' Status 1 of the element properties clears the mouse preview vertices
                            ' before the element routine handles the event.
                            If AS_FunktionsManger.ElementProperties.Status = 1 Then
                                glMousePreviewVertexesCount = 0
                            End If

                            ' Element node input is handled wholly by AS_Element, which fills the
                            ' same ByRef flags.
                            AS_Element.Mouse_Click_or_Move(Me, pIsMouseMove, pX, pY, pUpdateDisplay, pUpdateControls, pSetPosition, pUpdateFunctionForm)

                        ' Same flow as the Polygon case, except that the change flag here depends
                        ' on the draw status set above.
                        Case AS_FunktionsManger.AS_FunktionType.Point, AS_FunktionsManger.AS_FunktionType.Strecke

                            If pIsMouseMove Then


                                If isLinie AndAlso curvePointList.Count > 0 Then

                                    CurvePoints(curvePointList, pointOnKurve3d, isLinie, linieP1_Ebene3d, linieP2_Ebene3d, _
                                                richtungsVectorOnEbene, linieP1_EbeneX, linieP1_EbeneY, pIsMouseMove, KurveID, setPositionPointByVectorStart)
                                Else


                                    Mouse_Click_or_Move_DrawMouseSelection(setPositionPointByVectorStart, linieP1_3d, linieP1_Ebene3d, ausgabePoint, linieP2_3d, linieP2_Ebene3d, _
                                                                            isPoint, isLinie, point3d, ausgabeIsFace, faceIndexStart)

                                End If

                            Else

                                If isLinie AndAlso curvePointList.Count > 0 Then

                                    CurvePoints(curvePointList, pointOnKurve3d, isLinie, linieP1_Ebene3d, linieP2_Ebene3d, _
                                                richtungsVectorOnEbene, linieP1_EbeneX, linieP1_EbeneY, pIsMouseMove, KurveID, setPositionPointByVectorStart)
                                End If
                            End If
                            If pIsMouseMove AndAlso Not setPositionPointByVectorStart Then
                            Else
                                pUpdateDisplay = True

                                Mouse_Click_or_Move_Draw(pIsMouseMove, isPoint, isLinie, point3d, ausgabePoint, linieP2_3d, linieP2_Ebene3d, _
                                                         linieP1_3d, linieP1_Ebene3d, intersectPoint_3d, intersect, pUpdateDisplay, pUpdateControls, pSetPosition, _
                                                         isPointOnKurve, pointOnKurve3d, linieP1_EbeneX, linieP1_EbeneY, _
                                                         linieP2_EbeneX, linieP2_EbeneY, pX, pY, richtungsVectorOnEbene, pResumeFunction, _
                                                         ausgabeIsFace, Ebene_Vector, pUpdateFunctionForm)

                            End If
                    End Select
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Snaps a curve hit to where its segments, projected onto the crossing plane, cross the line
    ''' through the plane origin at angle _AngleCurr. The result is written to linieP1_EbeneX/Y and
    ''' pVectorOnEbene; linieP1_Ebene3d and linieP2_Ebene3d are overwritten with the last projected
    ''' segment. If no crossing is found, pIslinie is cleared. On moves it also rebuilds the curve
    ''' highlight when the curve ID differs from the previous one.
    ''' </summary>
    Private Sub CurvePoints(ByVal pCurvePoints As ArrayList, ByVal pMouseKoordPoint As AS_Point3d, ByRef pIslinie As Boolean, ByRef linieP1_Ebene3d As AS_Point3d, _
                            ByRef linieP2_Ebene3d As AS_Point3d, ByRef pVectorOnEbene As AS_Vector2d, ByRef linieP1_EbeneX As Double, ByRef linieP1_EbeneY As Double, _
                            ByVal pIsMouseMove As Boolean, ByVal pID As Integer, ByRef pSelectionChanged As Boolean)

        Dim closestIntersectX As Double, closestIntersectY As Double
        Dim kreuzpunktAufLinie As Boolean
        Dim kreuzParameter3 As Double, kreuzpunktX As Double, kreuzpunktY As Double, kreuzParameter2 As Double, kreuzParameter1 As Double
        Dim withKreuzebene As Boolean = True
        Dim curvePointIndex As Integer = 0
        Dim curveP1_Ebene3d As AS_Point3d, curveP1_EbeneX As Double, curveP1_EbeneY As Double, curveP2_Ebene3d As AS_Point3d, curveP2_EbeneX As Double, _
             curveP2_EbeneY As Double


        ' A highlight batch for a new curve is opened here, filled per segment in the loop, and
        ' closed after the loop, always under the same ID test.
        If pIsMouseMove Then
            If Not _MouseSelectPrevCurveID = pID Then
                _ModelView.SelectMouseMoveStart()
            End If
        End If

        Dim secPointIndexIsForward As Boolean = False
        ' CType rounds half to even: 5 segments give 2.5, which becomes 2, and 3 segments give
        ' 1.5, which also becomes 2. The segment at that position is flagged as forward for the
        ' highlight.
        Dim sortSecPointIndex As Integer = CType(pCurvePoints.Count / 2, Integer)
        Dim _Line_intersect As Integer = 0
        Dim firtsIntersectDone As Boolean = False

        ' (cosA, sinA) is the direction of the snapping line through the plane origin (0,0).
        Dim cosA As Double = Mathe.Cos(_AngleCurr)
        Dim sinA As Double = Mathe.Sin(_AngleCurr)

        ' The mouse point on the curve is expressed in the same plane coordinates, so crossings
        ' can be ranked by distance to it.
        Dim mouseClickX As Double = Mathe.TransformBy(_CurrKreuzCoord.Origin, _CurrKreuzCoord.VektorX, _
                                                pMouseKoordPoint)
        Dim mouseClickY As Double = Mathe.TransformBy(_CurrKreuzCoord.Origin, _CurrKreuzCoord.VektorY, _
                                                pMouseKoordPoint)


        'richtungsVektor ist immer in richtung von curvenpunkt 1


        'CurvePointsVektor und richtungsVektoren auf Ebene 

        Dim closestVektorOnEbenePosX As Double = 0, closestVektorOnEbenePosY As Double = 0
        Dim closestRichtungPosX As Double = 0, closestRichtungPosY As Double = 0
        Dim closestMaxCrossVektorOnEbenePos As Double = 0
        Dim foundClosestVektorOnEbenePos As Boolean = False
        Dim closestVektorOnEbeneNegX As Double = 0, closestVektorOnEbeneNegY As Double = 0
        Dim closestRichtungNegX As Double = 0, closestRichtungNegY As Double = 0
        Dim closestMaxCrossVektorOnEbeneNeg As Double = 0
        Dim foundClosestVektorOnEbeneNeg As Boolean = False
        Dim crossVektorOnEbeneX As Double = 1, crossVektorOnEbeneY As Double = 0
        Dim deltaVektorOnEbeneX As Double = 1, deltaVektorOnEbeneY As Double = 0
        Dim sortCurvePointIndex As Integer = 0
        Dim curvePointIncr As Integer


        ' Each entry of pCurvePoints is an index into glDrawLines, giving one segment of the
        ' curve.
        For curvePointIncr = 0 To pCurvePoints.Count - 1


            curvePointIndex = CInt(pCurvePoints.Item(curvePointIncr))


            If curvePointIncr = sortSecPointIndex Then secPointIndexIsForward = True Else secPointIndexIsForward = False


            curveP1_Ebene3d = New AS_Point3d(glDrawLines(curvePointIndex).p1X, glDrawLines(curvePointIndex).p1Y, glDrawLines(curvePointIndex).p1Z)
            curveP2_Ebene3d = New AS_Point3d(glDrawLines(curvePointIndex).p2X, glDrawLines(curvePointIndex).p2Y, glDrawLines(curvePointIndex).p2Z)


            ' A segment whose ends cannot both be projected is skipped entirely. It is not
            ' highlighted and not counted in sortCurvePointIndex.
            If Mathe.KreuzungsPunktEbene(curveP1_Ebene3d, _CurrKreuzCoord.VektorZ, _CurrKreuzCoord.Origin, _
                                   _CurrKreuzCoord.VektorZ, linieP1_Ebene3d) AndAlso _
                 Mathe.KreuzungsPunktEbene(curveP2_Ebene3d, _CurrKreuzCoord.VektorZ, _CurrKreuzCoord.Origin, _
                                   _CurrKreuzCoord.VektorZ, linieP2_Ebene3d) Then


                'Valid curveFace_Ebene
                curveP1_EbeneX = Mathe.TransformBy(_CurrKreuzCoord.Origin, _CurrKreuzCoord.VektorX, linieP1_Ebene3d)
                curveP1_EbeneY = Mathe.TransformBy(_CurrKreuzCoord.Origin, _CurrKreuzCoord.VektorY, linieP1_Ebene3d)

                curveP2_EbeneX = Mathe.TransformBy(_CurrKreuzCoord.Origin, _CurrKreuzCoord.VektorX, linieP2_Ebene3d)
                curveP2_EbeneY = Mathe.TransformBy(_CurrKreuzCoord.Origin, _CurrKreuzCoord.VektorY, linieP2_Ebene3d)


                ' Intersects the projected segment with the snapping line; only result 0 with the
                ' crossing on the segment counts as a hit.
                _Line_intersect = Mathe.KreuzungsLinie_Gerade2d(curveP1_EbeneX, curveP1_EbeneY, curveP2_EbeneX, curveP2_EbeneY, _
                                          0, 0, cosA, sinA, kreuzpunktX, kreuzpunktY, _
                                          kreuzParameter1, kreuzParameter2, _
                                          kreuzParameter3, kreuzpunktAufLinie)

                If _Line_intersect = 0 AndAlso kreuzpunktAufLinie Then

                    ' Among several crossings, the one nearest the mouse point wins. Its segment's
                    ' start point and direction become the output.
                    If firtsIntersectDone Then

                        If Mathe.Distance(mouseClickX, mouseClickY, _
                                           kreuzpunktX, kreuzpunktY) < Mathe.Distance(mouseClickX, mouseClickY, _
                                                                                               closestIntersectX, closestIntersectY) Then
                            closestIntersectX = kreuzpunktX
                            closestIntersectY = kreuzpunktY


                            linieP1_EbeneX = curveP1_EbeneX
                            linieP1_EbeneY = curveP1_EbeneY

                            Dim richtungX As Double = 1, richtungY As Double = 0

                            If Mathe.VektorLaengs2d(curveP1_EbeneX, curveP1_EbeneY, curveP2_EbeneX, curveP2_EbeneY, _
                                                             richtungX, richtungY) Then
                                pVectorOnEbene = New AS_Vector2d(richtungX, richtungY)
                            End If


                        End If

                    Else

                        ' The first crossing is taken unconditionally to seed the distance
                        ' comparison.
                        closestIntersectX = kreuzpunktX
                        closestIntersectY = kreuzpunktY


                        linieP1_EbeneX = curveP1_EbeneX
                        linieP1_EbeneY = curveP1_EbeneY

                        Dim startRichtungX As Double = 1, startRichtungY As Double = 0

                        If Mathe.VektorLaengs2d(curveP1_EbeneX, curveP1_EbeneY, curveP2_EbeneX, curveP2_EbeneY, _
                                         startRichtungX, startRichtungY) Then
                            pVectorOnEbene = New AS_Vector2d(startRichtungX, startRichtungY)
                        End If



                    End If
                    firtsIntersectDone = True

                ElseIf _Line_intersect <> 1 Then

                    ' The segment ends are rotated into a frame where rot*X is the offset across
                    ' the snapping line and rot*Y the position along it.
                    Dim rotP1X As Double = Mathe.TransformBy(0, 0, sinA, -cosA, curveP1_EbeneX, curveP1_EbeneY)
                    Dim rotP2X As Double = Mathe.TransformBy(0, 0, sinA, -cosA, curveP2_EbeneX, curveP2_EbeneY)

                    Dim rotP1Y As Double = Mathe.TransformBy(0, 0, cosA, sinA, curveP1_EbeneX, curveP1_EbeneY)
                    Dim rotP2Y As Double = Mathe.TransformBy(0, 0, cosA, sinA, curveP2_EbeneX, curveP2_EbeneY)

                    ' Only segments with an end lying on the snapping line, within
                    ' IdentischToleranz, are candidates for the fallback below.
                    If Math.Abs(rotP1X) < AS_Static.IdentischToleranz OrElse _
                       Math.Abs(rotP2X) < AS_Static.IdentischToleranz Then

                        ' The X and Y arguments are swapped, so deltaVektorOnEbeneY is the
                        ' component of the segment's direction across the snapping line.
                        If Mathe.VektorLaengs2d(rotP1Y, rotP1X, rotP2Y, rotP2X, deltaVektorOnEbeneX, deltaVektorOnEbeneY) Then

                            ' Segments leaving to the positive side are kept in the Pos slot; the
                            ' one with the smallest positive cross component wins. For example,
                            ' 0.8 followed by 0.3 keeps 0.3.
                            If deltaVektorOnEbeneY > AS_Static.ParallelToleranz Then 'gleichgerichtet zur Ebene

                                If Mathe.VektorLaengs2d(curveP1_EbeneX, curveP1_EbeneY, curveP2_EbeneX, curveP2_EbeneY, _
                                             crossVektorOnEbeneX, crossVektorOnEbeneY) Then

                                    ' The slot stores the segment midpoint and direction, which
                                    ' the intersection after the loop needs.
                                    If Not foundClosestVektorOnEbenePos OrElse deltaVektorOnEbeneY < closestMaxCrossVektorOnEbenePos Then

                                        foundClosestVektorOnEbenePos = True

                                        closestVektorOnEbenePosX = (curveP1_EbeneX + curveP2_EbeneX) / 2
                                        closestVektorOnEbenePosY = (curveP1_EbeneY + curveP2_EbeneY) / 2

                                        closestRichtungPosX = crossVektorOnEbeneX
                                        closestRichtungPosY = crossVektorOnEbeneY

                                        closestMaxCrossVektorOnEbenePos = deltaVektorOnEbeneY


                                    End If
                                End If
                            ElseIf deltaVektorOnEbeneY < -AS_Static.ParallelToleranz Then

                                If Mathe.VektorLaengs2d(curveP1_EbeneX, curveP1_EbeneY, curveP2_EbeneX, curveP2_EbeneY, _
                                            crossVektorOnEbeneX, crossVektorOnEbeneY) Then

                                    ' Mirror of the positive side: the value closest to zero wins,
                                    ' so -0.8 followed by -0.3 keeps -0.3.
                                    If Not foundClosestVektorOnEbeneNeg OrElse deltaVektorOnEbeneY > closestMaxCrossVektorOnEbeneNeg Then

                                        foundClosestVektorOnEbeneNeg = True

                                        closestVektorOnEbeneNegX = (curveP1_EbeneX + curveP2_EbeneX) / 2
                                        closestVektorOnEbeneNegY = (curveP1_EbeneY + curveP2_EbeneY) / 2

                                        closestRichtungNegX = crossVektorOnEbeneX
                                        closestRichtungNegY = crossVektorOnEbeneY

                                        closestMaxCrossVektorOnEbeneNeg = deltaVektorOnEbeneY

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' sortCurvePointIndex counts the segments that were projected, and is compared
                ' against the total after the loop.
                If pIsMouseMove Then
                    If Not _MouseSelectPrevCurveID = pID Then
                        _ModelView.SelectMouseMoveAdd(1, curveP1_Ebene3d, linieP1_Ebene3d, curveP2_Ebene3d, linieP2_Ebene3d, withKreuzebene, secPointIndexIsForward)
                    End If
                    sortCurvePointIndex += 1
                End If
            End If
        Next

        Dim selectID As Integer = -1 'Objekt id
        Dim selectType As Integer = -1 'vertexe

        ' The batch is closed only if it was opened above, under the same curve-ID test.
        If pIsMouseMove Then
            If Not _MouseSelectPrevCurveID = pID Then
                _ModelView.SelectMouseMoveEnd()
            End If

            ' The selection counts as the whole curve (type 3) only on a move where every segment
            ' projected.
            If sortCurvePointIndex = pCurvePoints.Count Then
                selectID = pID
                selectType = 3
            End If
        End If

        ' Without a true crossing, the point is rebuilt from the best segment on each side of the
        ' snapping line. Lines through their midpoints along (-dirY, dirX) are intersected, and
        ' the result faces perpendicular to the snapping line.
        If Not firtsIntersectDone Then

            If foundClosestVektorOnEbenePos AndAlso foundClosestVektorOnEbeneNeg Then

                If Mathe.KreuzungsPunkt2d(closestVektorOnEbenePosX, closestVektorOnEbenePosY, _
                                        -closestRichtungPosY, closestRichtungPosX, _
                                        closestVektorOnEbeneNegX, closestVektorOnEbeneNegY, _
                                        -closestRichtungNegY, closestRichtungNegX, _
                                        kreuzpunktX, kreuzpunktY) Then

                    linieP1_EbeneX = kreuzpunktX
                    linieP1_EbeneY = kreuzpunktY
                    pVectorOnEbene = New AS_Vector2d(-sinA, cosA)

                End If

            Else

                ' With a side missing, there is no snap, and the caller treats the hit as no line.
                pIslinie = False

            End If

        End If

        ' The change flag is only ever set here, never cleared. A click gives ID and type -1, so
        ' it reports a change unless the previous selection was already cleared.
        If _MouseSelectPrevCurveID = selectID AndAlso selectType = _MouseSelectPrevType Then
        Else
            pSelectionChanged = True
        End If

        ' The stored ID and type are what the next call compares against, to decide whether to
        ' rebuild the curve highlight.
        _MouseSelectPrevCurveID = selectID
        _MouseSelectPrevType = selectType

    End Sub

    'Zeichnen der Maus eigene Position
    Public Sub Mouse_Click_or_Move_DrawMouseSelection(ByRef pSelectionChanged As Boolean, ByVal pLinieP1 As AS_Point3d, ByVal linieP1_Ebene3d As AS_Point3d, _
                                                      ByVal pPointOnEbene3d As AS_Point3d, ByVal pLinieP2 As AS_Point3d, _
                                                      ByVal linieP2_Ebene3d As AS_Point3d, ByVal pIsPoint As Boolean, ByVal pIslinie As Boolean, _
                                                      ByVal pPoint As AS_Point3d, ByVal pIsFace As Boolean, ByVal pFaceStartIndex As Integer)
        ' Highlights the current point, line or face hit on a mouse move. It only asks _ModelView
        ' to redraw when the kind of hit, the face start index or an endpoint changed, and it
        ' reports this through pSelectionChanged.
        Dim selectType As Integer = -1, selectP1 As AS_Point3d = New AS_Point3d(0, 0, 0), selectP2 As AS_Point3d = New AS_Point3d(0, 0, 0)
        Dim withKreuzebene As Boolean = True


        ' Measuring, and axis input outside the Move status, highlight without reference to the
        ' crossing plane.
        If AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Messen Then
            withKreuzebene = False
        ElseIf AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Axis AndAlso Not AS_FunktionsManger.Draw_IsStatusMove Then
            withKreuzebene = False
        End If

        ' Face wins over point and line, matching the face result prepared by the caller. Type 2
        ' uses the line ends derived from the face.
        If pIsFace Then

            selectType = 2
            selectP1 = New AS_Point3d(pLinieP1.X, pLinieP1.Y, pLinieP1.Z)
            selectP2 = New AS_Point3d(pLinieP2.X, pLinieP2.Y, pLinieP2.Z)
        ElseIf pIsPoint Then 'punkt auf Kurve

            selectType = 0
            selectP1 = New AS_Point3d(pPoint.X, pPoint.Y, pPoint.Z)
            selectP2 = New AS_Point3d(pPoint.X, pPoint.Y, pPoint.Z)

            ' For a point hit, the plane reference is the projected point; because the parameter
            ' is ByVal, this only affects the highlight and the stored previous value.
            linieP1_Ebene3d = pPointOnEbene3d

        ElseIf pIslinie Then

            selectType = 1
            selectP1 = New AS_Point3d(pLinieP1.X, pLinieP1.Y, pLinieP1.Z)
            selectP2 = New AS_Point3d(pLinieP2.X, pLinieP2.Y, pLinieP2.Z)
        Else
            ' No hit at all: the highlight is cleared once, when leaving a selected state.
            ' Repeated empty moves then cause no further clears or redraws.
            selectType = -1

            If _MouseSelectPrevType <> selectType Then
                _ModelView.SelectMouseClear()
                pSelectionChanged = True
            End If

            _MouseSelectPrevType = -1
            _MouseSelectPrevCurveID = -1

            Exit Sub
        End If

        'aus debuggingzwecken nach currentprevmousemove vergleichen. e.g viele timerclicks aufeinander

        Dim addMouseSelectPoint As Boolean = False

        ' A changed kind of hit, or a different face for face hits, forces a redraw even if the
        ' endpoints did not move.
        If Not _MouseSelectPrevType = selectType Then
            addMouseSelectPoint = True
        ElseIf selectType = 2 AndAlso Not _MouseSelectPrevFaceStartIndex = pFaceStartIndex Then
            addMouseSelectPoint = True
        End If


        ' Otherwise, a redraw happens only when an endpoint moved by more than IdentischToleranz,
        ' which avoids redrawing on tiny mouse jitter.
        If addMouseSelectPoint OrElse Mathe.Distance3d(selectP1.X, selectP1.Y, selectP1.Z, _MouseSelectPrevP1.X, _MouseSelectPrevP1.Y, _MouseSelectPrevP1.Z) _
            > AS_Static.IdentischToleranz OrElse Mathe.Distance3d(selectP2.X, selectP2.Y, selectP2.Z, _MouseSelectPrevP2.X, _MouseSelectPrevP2.Y, _MouseSelectPrevP2.Z) > AS_Static.IdentischToleranz Then

            _ModelView.SelectMouseMove(selectType, selectP1, linieP1_Ebene3d, selectP2, linieP2_Ebene3d, withKreuzebene, pFaceStartIndex)
            pSelectionChanged = True

        End If

        ' The stored values are updated even without a redraw, so the tolerance compares
        ' consecutive moves rather than the last drawn state.
        _MouseSelectPrevType = selectType
        _MouseSelectPrevFaceStartIndex = pFaceStartIndex
        _MouseSelectPrevP1 = selectP1
        _MouseSelectPrevP2 = selectP2
        _MouseSelectPrevP1_Ebene = linieP1_Ebene3d
        _MouseSelectPrevIsWithKreuzebene = withKreuzebene

        _MouseSelectPrevType = selectType
        ' Resetting the curve ID makes the next CurvePoints move treat its curve as new and
        ' rebuild the curve highlight.
        _MouseSelectPrevCurveID = -1

    End Sub

End Class
