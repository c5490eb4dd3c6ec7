' Builds the slanted-edge geometry of a plate outline and shifts the plate's local zero point to
' the minimum corner of its geometry. SetIsGeneigt turns a closed outline whose knots carry a
' slope into a list of top-to-bottom line entries: each top point lies at Z 0 and its bottom point
' lies at Z minus _Staerke, offset inward along the edge normal. SetNullPunkt takes the minimum
' corner from those lines, or from the outline when it has no slope. It then calls MoveNullPunkt,
' which shifts every contour and machining feature and rebuilds the slope lines; afterwards the
' coordinate origin is moved back by the same amount. GetTrimKoordinaten separately maps a trim
' vector from another coordinate system into plate coordinates and derives a value from it.
Option Strict Off
Option Explicit On

Imports Tao.OpenGl.Gl
Imports Tao.OpenGl.Glu
Imports Tao.OpenGl.Glut
Imports Tao.OpenGl


Partial Public Class AS_Plate
    Inherits AS_Object3D

    ''' <summary>
    ''' pIsGeneigt is reset to False on entry, but pNeigungsLines3d is replaced by a new list only
    ''' when some knot has a slope, so an outline without slope keeps whatever list the caller
    ''' passed in.
    ''' </summary>
    Private Sub SetIsGeneigt(ByRef pPolyline As AS_BisetPolyline, ByRef pIsGeneigt As Boolean, ByRef pNeigungsLines3d As ArrayList)
        Dim curNeigungsLine3d As AS_Panel.AS_ExportBisetVertex3d
        pIsGeneigt = False
        If pPolyline Is Nothing Then Exit Sub
        If pPolyline.Count < 3 Then Exit Sub
        If pPolyline.IsClosed = False Then Exit Sub
        For i As Integer = 0 To pPolyline.Count - 1
            Dim curKnot As AS_BisetKnot = CType(pPolyline.Knot(i), AS_BisetKnot)
            ' One knot whose slope is larger than the parallel-angle tolerance is enough to treat
            ' the whole outline as slanted.
            If Math.Abs(curKnot.Neigung) > AS_Static.MatheParallelWinkelToleranz Then
                pIsGeneigt = True
                Exit For
            End If
        Next
        If Not pIsGeneigt Then Exit Sub
        pNeigungsLines3d = New ArrayList
        Dim myRundungsLinien As ArrayList = pPolyline.GetRundungslinien
        Dim curLaenge As Double = 0
        Dim curX As Double = 0
        Dim curY As Double = 0
        Dim pruefOn As Boolean = False
        ' With two or fewer edge runs the method exits with pIsGeneigt True and an empty line
        ' list, which SetNullPunkt handles through its Count > 2 check.
        If myRundungsLinien.Count <= 2 Then Exit Sub
        Dim curRundung As AS_RundungsLinie = Nothing
        Dim nextRundung As AS_RundungsLinie = Nothing
        Dim prevRundung As AS_RundungsLinie = Nothing
        Dim nullLaengenIndex As Integer = 0
        Dim nullLaengenSumme As Double = 0
        Dim nullResultLineEndPoint As AS_Vertex2d = Nothing
        Dim nullResultLineStartPoint As AS_Vertex2d = Nothing
        Dim mySortedList As New SortedList
        ' Each edge run gets its bottom-face offset from its slope and the plate thickness, and is
        ' keyed by its original index so that removed runs can be found again later.
        For i As Integer = 0 To myRundungsLinien.Count - 1
            curRundung = CType(myRundungsLinien(i), AS_RundungsLinie)
            curRundung.Offset = Mathe.GetNeigunsOffset(curRundung.Neigung, _Staerke)
            mySortedList.Add(i, curRundung)
        Next
        ' Each pass intersects neighbouring runs and then either removes one run that collapses to
        ' zero length or leaves the loop, so there are at most Count + 1 passes.
        For mySchleife As Integer = 0 To myRundungsLinien.Count
            For i1 As Integer = 0 To mySortedList.Count - 1
                curRundung = CType(mySortedList.GetByIndex(i1), AS_RundungsLinie)
                If i1 = mySortedList.Count - 1 Then
                    nextRundung = CType(mySortedList.GetByIndex(0), AS_RundungsLinie)
                Else
                    nextRundung = CType(mySortedList.GetByIndex(i1 + 1), AS_RundungsLinie)
                End If
                curRundung.RundungVerschneiden(nextRundung)
                ' An IsInLine result of 1 supplies the meeting points of the two neighbours at the
                ' top face, and these are then pushed out by each run's own offset.
                If curRundung.IsInLine(nextRundung, nullResultLineEndPoint, nullResultLineStartPoint) = 1 Then
                    pruefOn = False
                    ' When both runs have the same offset, the meeting point is written again even
                    ' if one was already set in this pass.
                    If Math.Abs(curRundung.Offset - nextRundung.Offset) < AS_Static.IdentischToleranz Then pruefOn = True
                    If Not curRundung.HasResultLineEndPoint OrElse pruefOn Then
                        ' The end point is moved by Offset times (NvY, -NvX); for example, point
                        ' (10,0) with Nv (1,0) and Offset 2 gives (10,-2).
                        curRundung.ResultLineEndX = nullResultLineEndPoint.X + curRundung.Offset * nullResultLineEndPoint.NvY
                        curRundung.ResultLineEndY = nullResultLineEndPoint.Y + curRundung.Offset * -nullResultLineEndPoint.NvX
                        ' Only the vertex before the end vertex stays in the offset middle
                        ' section, and the end length is read from the end vertex itself.
                        curRundung.ResultLineEndIndex = curRundung.EndIndex - 1
                        curRundung.ResultLineEndLength = CDbl(curRundung.Vertex(curRundung.EndIndex).CurrentLaenge)
                    End If
                    If Not nextRundung.HasResultLineStartPoint OrElse pruefOn Then
                        nextRundung.ResultLineStartX = nullResultLineStartPoint.X + nextRundung.Offset * nullResultLineStartPoint.NvY
                        nextRundung.ResultLineStartY = nullResultLineStartPoint.Y + nextRundung.Offset * -nullResultLineStartPoint.NvX
                        nextRundung.ResultLineStartIndex = nextRundung.StartIndex + 1
                        curRundung.ResultLineStartLength = 0
                    End If
                Else

                End If
            Next
            ' The search looks for runs whose result length (end length minus start length) is
            ' below tolerance, and among them it picks the largest; with lengths -0.5 and -2, the
            ' run with -0.5 is chosen.
            nullLaengenIndex = -1
            For i2 As Integer = 0 To mySortedList.Count - 1
                curRundung = CType(mySortedList.GetByIndex(i2), AS_RundungsLinie)
                curLaenge = curRundung.ResultLineEndLength - curRundung.ResultLineStartLength
                If curLaenge < AS_Static.IdentischToleranz Then
                    If nullLaengenIndex = -1 Then
                        nullLaengenSumme = curLaenge
                        nullLaengenIndex = CInt(mySortedList.GetKey(i2))
                    Else
                        If nullLaengenSumme < curLaenge Then
                            nullLaengenSumme = curLaenge
                            nullLaengenIndex = CInt(mySortedList.GetKey(i2))
                        End If
                    End If
                End If
            Next
            ' Runs are removed only while more than three remain, so at least three runs are
            ' always kept. After a removal, the start and end flags of all remaining runs are
            ' cleared, and the next pass intersects the new neighbours from scratch.
            If nullLaengenIndex > -1 AndAlso mySortedList.Count > 3 Then
                mySortedList.Remove(nullLaengenIndex)
                For i3 As Integer = 0 To mySortedList.Count - 1
                    curRundung = CType(mySortedList.GetByIndex(i3), AS_RundungsLinie)
                    curRundung.HasResultLineStartPoint = False
                    curRundung.HasResultLineEndPoint = False
                Next
            Else
                Exit For
            End If
        Next
        Dim nextIndex As Integer = 0
        Dim curIndex As Integer = 0
        ' Output is built run by run in sorted-key order. Each run gives a start link when needed,
        ' fan vertices, the offset middle vertices, and its end vertex.
        For ir As Integer = 0 To mySortedList.Count - 1
            curRundung = CType(mySortedList.GetByIndex(ir), AS_RundungsLinie)
            ' The first run is checked against the end point of the last run, because the list is
            ' cyclic. Later runs are checked against the bottom point of the entry added last.
            If ir = 0 Then
                prevRundung = CType(mySortedList.GetByIndex(mySortedList.Count - 1), AS_RundungsLinie)
                If Mathe.Distance(prevRundung.ResultLineEndX, prevRundung.ResultLineEndY, curRundung.ResultLineStartX, curRundung.ResultLineStartY) > AS_Static.IdentischToleranz Then
                    ' A start entry is added only when the bottom point moves by more than the
                    ' tolerance, which avoids two entries with the same bottom point.
                    curNeigungsLine3d = New AS_Panel.AS_ExportBisetVertex3d
                    curNeigungsLine3d.X = CType(curRundung.Vertex(curRundung.StartIndex).X, Single)
                    curNeigungsLine3d.Y = CType(curRundung.Vertex(curRundung.StartIndex).Y, Single)
                    curNeigungsLine3d.Z = 0
                    curNeigungsLine3d.UntenX = CType(curRundung.ResultLineStartX, Single)
                    curNeigungsLine3d.UntenY = CType(curRundung.ResultLineStartY, Single)
                    curNeigungsLine3d.UntenZ = CType(-_Staerke, Single)
                    pNeigungsLines3d.Add(curNeigungsLine3d)
                End If
            Else
                If Mathe.Distance(curNeigungsLine3d.UntenX, curNeigungsLine3d.UntenY, curRundung.ResultLineStartX, curRundung.ResultLineStartY) > AS_Static.IdentischToleranz Then
                    curNeigungsLine3d = New AS_Panel.AS_ExportBisetVertex3d
                    curNeigungsLine3d.X = CType(curRundung.Vertex(curRundung.StartIndex).X, Single)
                    curNeigungsLine3d.Y = CType(curRundung.Vertex(curRundung.StartIndex).Y, Single)
                    curNeigungsLine3d.Z = 0
                    curNeigungsLine3d.UntenX = CType(curRundung.ResultLineStartX, Single)
                    curNeigungsLine3d.UntenY = CType(curRundung.ResultLineStartY, Single)
                    curNeigungsLine3d.UntenZ = CType(-_Staerke, Single)
                    pNeigungsLines3d.Add(curNeigungsLine3d)
                End If
            End If
            ' Vertices before the offset section all share the run's start result point as their
            ' bottom point, so they fan out to one corner.
            For i As Integer = curRundung.StartIndex + 1 To curRundung.ResultLineStartIndex - 1
                curRundung.GetVertex(i, curX, curY)
                curNeigungsLine3d = New AS_Panel.AS_ExportBisetVertex3d
                curNeigungsLine3d.X = CType(curRundung.Vertex(i).X, Single)
                curNeigungsLine3d.Y = CType(curRundung.Vertex(i).Y, Single)
                curNeigungsLine3d.Z = 0
                curNeigungsLine3d.UntenX = CType(curRundung.ResultLineStartX, Single)
                curNeigungsLine3d.UntenY = CType(curRundung.ResultLineStartY, Single)
                curNeigungsLine3d.UntenZ = CType(-_Staerke, Single)
                pNeigungsLines3d.Add(curNeigungsLine3d)
            Next
            ' Inside the offset section each vertex gets its own bottom point from GetVertex,
            ' which writes its results into curX and curY.
            For i As Integer = curRundung.ResultLineStartIndex To curRundung.ResultLineEndIndex
                curRundung.GetVertex(i, curX, curY)
                curNeigungsLine3d = New AS_Panel.AS_ExportBisetVertex3d
                curNeigungsLine3d.X = CType(curRundung.Vertex(i).X, Single)
                curNeigungsLine3d.Y = CType(curRundung.Vertex(i).Y, Single)
                curNeigungsLine3d.Z = 0
                curNeigungsLine3d.UntenX = CType(curX, Single)
                curNeigungsLine3d.UntenY = CType(curY, Single)
                curNeigungsLine3d.UntenZ = CType(-_Staerke, Single)
                pNeigungsLines3d.Add(curNeigungsLine3d)
            Next
            ' Vertices after the offset section all fan to the run's end result point.
            For i As Integer = curRundung.ResultLineEndIndex + 1 To curRundung.EndIndex - 1
                curRundung.GetVertex(i, curX, curY)
                curNeigungsLine3d = New AS_Panel.AS_ExportBisetVertex3d
                curNeigungsLine3d.X = CType(curRundung.Vertex(i).X, Single)
                curNeigungsLine3d.Y = CType(curRundung.Vertex(i).Y, Single)
                curNeigungsLine3d.Z = 0
                curNeigungsLine3d.UntenX = CType(curRundung.ResultLineEndX, Single)
                curNeigungsLine3d.UntenY = CType(curRundung.ResultLineEndY, Single)
                curNeigungsLine3d.UntenZ = CType(-_Staerke, Single)
                pNeigungsLines3d.Add(curNeigungsLine3d)
            Next
            ' This end entry also becomes the reference for the next run's start check and for the
            ' fill below.
            curNeigungsLine3d = New AS_Panel.AS_ExportBisetVertex3d
            curNeigungsLine3d.X = CType(curRundung.Vertex(curRundung.EndIndex).X, Single)
            curNeigungsLine3d.Y = CType(curRundung.Vertex(curRundung.EndIndex).Y, Single)
            curNeigungsLine3d.Z = 0
            curNeigungsLine3d.UntenX = CType(curRundung.ResultLineEndX, Single)
            curNeigungsLine3d.UntenY = CType(curRundung.ResultLineEndY, Single)
            curNeigungsLine3d.UntenZ = CType(-_Staerke, Single)
            pNeigungsLines3d.Add(curNeigungsLine3d)

            ' The current and next keys are compared with the cyclic successor to find runs that
            ' were removed between them.
            curIndex = CInt(mySortedList.GetKey(ir))
            If ir = mySortedList.Count - 1 Then
                nextIndex = CInt(mySortedList.GetKey(0))
            Else
                nextIndex = CInt(mySortedList.GetKey(ir + 1))
            End If
            ' For example, with keys 0,1,3 kept out of 4 runs, after key 1 the successor is 2
            ' while the next kept key is 3, so run 2 is filled.
            If NextKnot(myRundungsLinien.Count, curIndex) <> nextIndex Then
                'NICHT AB-ZUFAHRENDEN KANTE NACH VERTIKAL NEIGUNG diese Punkte einfuegen
                Dim i2 As Integer = NextKnot(myRundungsLinien.Count, curIndex)
                ' Every vertex of a removed run is linked to the bottom point of the last entry
                ' written, so the gap closes at one corner.
                Dim curFillStartPoint As AS_Vertex2d = New AS_Vertex2d(curNeigungsLine3d.UntenX, curNeigungsLine3d.UntenY)
                For i3 As Integer = 0 To myRundungsLinien.Count
                    curRundung = CType(myRundungsLinien(i2), AS_RundungsLinie)
                    For i4 As Integer = curRundung.StartIndex + 1 To curRundung.EndIndex
                        curRundung.GetVertex(i4, curX, curY)
                        curNeigungsLine3d = New AS_Panel.AS_ExportBisetVertex3d
                        curNeigungsLine3d.X = CType(curRundung.Vertex(i4).X, Single)
                        curNeigungsLine3d.Y = CType(curRundung.Vertex(i4).Y, Single)
                        curNeigungsLine3d.Z = 0
                        curNeigungsLine3d.UntenX = CType(curFillStartPoint.X, Single)
                        curNeigungsLine3d.UntenY = CType(curFillStartPoint.Y, Single)
                        curNeigungsLine3d.UntenZ = CType(-_Staerke, Single)
                        pNeigungsLines3d.Add(curNeigungsLine3d)
                    Next
                    i2 = NextKnot(myRundungsLinien.Count, i2)
                    ' The walk stops at the next kept run, and the For bound caps it at Count + 1
                    ' steps.
                    If i2 = nextIndex Then Exit For
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the cyclic successor of an index; with 4 knots, index 3 gives 0 and index 1 gives 2.
    ''' </summary>
    Private Function NextKnot(ByVal pKnotsCount As Integer, ByVal pI As Integer) As Integer
        If pI = pKnotsCount - 1 Then
            Return 0
        Else
            Return pI + 1
        End If
    End Function

    'TRIM BEFEHL
    Public Function GetTrimKoordinaten(ByVal pCurrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal pDataIndexer As AS_Panel.AS_ExportDataIndexer, ByVal pTrimmLinienVektor As AS_Vector2d) As Double
        Dim rVal As Double = 0
        ' Only KennNr 0 and 1 are handled; any other value, or any failed intersection, returns 0.
        If pDataIndexer.KennNr = 0 OrElse pDataIndexer.KennNr = 1 Then
            '<START>LOKALE VARIABLE
            Dim startX As Double = 0
            Dim startY As Double = 0
            Dim vecX As Double = 0
            Dim vecY As Double = 0
            Dim cenX As Double = 0
            Dim cenY As Double = 0
            '<ENDE>LOKALE VARIABLE
            Dim origVektorZ As AS_Vector3d = New AS_Vector3d(Koordinaten.VektorZ.X, Koordinaten.VektorZ.Y, Koordinaten.VektorZ.Z)
            ' The plate's own Z axis and the target system's Z axis are used as the two normals in
            ' each plane intersection.
            Dim targetVektorZ As AS_Vector3d = New AS_Vector3d(pCurrKoordinaten.VektorZ_X, pCurrKoordinaten.VektorZ_Y, pCurrKoordinaten.VektorZ_Z)
            Dim m_vb_ori As New AS_Point3d(0, 0, 0)
            Dim resPoint As New AS_Point3d(0, 0, 0)
            ' The first intersection uses the origin and the point one unit along minus Z of the
            ' plate. Its result is projected onto the plate's X and Y axes by dot products, which
            ' gives cenX and cenY in plate coordinates.
            Dim m_vb_topt As New AS_Point3d(1 * -Koordinaten.VektorZ.X, 1 * -Koordinaten.VektorZ.Y, 1 * -Koordinaten.VektorZ.Z)
            'START CENTER IN OBJEKTKODINATEN suchen
            If Mathe.KreuzungsPunktEbene(m_vb_ori, targetVektorZ, m_vb_topt, origVektorZ, resPoint) Then
                cenX = resPoint.X * Koordinaten.VektorX.X + resPoint.Y * Koordinaten.VektorX.Y + resPoint.Z * Koordinaten.VektorX.Z
                cenY = resPoint.X * Koordinaten.VektorY.X + resPoint.Y * Koordinaten.VektorY.Y + resPoint.Z * Koordinaten.VektorY.Z
                'ENDE CENTER IN OBJEKTKODINATEN suchen
                'START TRIMMLINIE 1. PUNKT IN OBJEKTKOORDINATEN suchen
                m_vb_ori = New AS_Point3d(pTrimmLinienVektor.X * pCurrKoordinaten.VektorX_X + pTrimmLinienVektor.Y * pCurrKoordinaten.VektorY_X, pTrimmLinienVektor.X * pCurrKoordinaten.VektorX_Y + pTrimmLinienVektor.Y * pCurrKoordinaten.VektorY_Y, pTrimmLinienVektor.X * pCurrKoordinaten.VektorX_Z + pTrimmLinienVektor.Y * pCurrKoordinaten.VektorY_Z)
                ' The trim vector has already been lifted into 3D through the target system's X
                ' and Y axes. The second intersection maps it onto the plate, and its projection
                ' gives startX and startY.
                m_vb_topt = New AS_Point3d(0, 0, 0)
                If Mathe.KreuzungsPunktEbene(m_vb_ori, targetVektorZ, m_vb_topt, origVektorZ, resPoint) Then
                    startX = resPoint.X * Koordinaten.VektorX.X + resPoint.Y * Koordinaten.VektorX.Y + resPoint.Z * Koordinaten.VektorX.Z
                    startY = resPoint.X * Koordinaten.VektorY.X + resPoint.Y * Koordinaten.VektorY.Y + resPoint.Z * Koordinaten.VektorY.Z
                    'ENDE TRIMMLINIE 1. PUNKT IN OBJEKTKOORDINATEN suchen
                    'VECTOR lÄNGS 2D 
                    If Mathe.VektorLaengs2d(0, 0, startX, startY, vecX, vecY) Then
                        ' The 2D direction from the plate origin to the trim point and its normal
                        ' (vecY, -vecX) are passed to TransformBy together with the center, and
                        ' the result is used as the center's distance.
                        Dim curAbstand As Double = Mathe.TransformBy(0, 0, vecY, -vecX, cenX, cenY)
                        If Math.Abs(curAbstand) < AS_Static.IdentischToleranz Then
                        Else
                            ' A distance below tolerance leaves the result at 0. Otherwise
                            ' Mathe.Atn of the distance is returned, except that results above 89
                            ' or below -89 are replaced by 0.
                            rVal = Mathe.Atn(curAbstand / 1)
                            If rVal > 89 OrElse rVal < -89 Then
                                rVal = 0
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return rVal
    End Function

    ''' <summary>
    ''' For a slanted plate both the top and bottom points of every slope line count toward the
    ''' minimum. Otherwise the outline's polyline vertices are used. An empty set leaves the minimum
    ''' at 0,0.
    ''' </summary>
    Private Function SetNullPunkt() As Boolean
        Dim curVertex As AS_Panel.AS_ExportBisetVertex3d
        Dim hasMin As Boolean = True
        Dim curNeigungsLines3d As ArrayList
        Dim curPolyline As AS_BisetPolyline = _Umriss
        Dim curVertex2d As AS_Vertex2d
        curNeigungsLines3d = _NeigungsLines3d
        Dim minX As Double = 0
        Dim minY As Double = 0
        If _IsGeneigt AndAlso curNeigungsLines3d.Count > 2 Then
            For i As Integer = 0 To curNeigungsLines3d.Count - 1
                curVertex = CType(curNeigungsLines3d(i), AS_Panel.AS_ExportBisetVertex3d)
                If hasMin Then
                    hasMin = False
                    minX = Math.Min(curVertex.X, curVertex.UntenX)
                    minY = Math.Min(curVertex.Y, curVertex.UntenY)
                Else
                    minX = Math.Min(minX, Math.Min(curVertex.X, curVertex.UntenX))
                    minY = Math.Min(minY, Math.Min(curVertex.Y, curVertex.UntenY))
                End If
            Next
        Else
            For i As Integer = 0 To curPolyline.LinesCount - 1
                curVertex2d = CType(curPolyline.PolylineVertex(i), AS_Vertex2d)
                If hasMin Then
                    hasMin = False
                    minX = curVertex2d.X
                    minY = curVertex2d.Y
                Else
                    minX = Math.Min(minX, curVertex2d.X)
                    minY = Math.Min(minY, curVertex2d.Y)
                End If
            Next
        End If
        ' When the minimum is already at zero within tolerance, no shift is made and the function
        ' reaches its end without a Return, giving the Boolean default False.
        If Math.Abs(minX) > AS_Static.IdentischToleranz OrElse Math.Abs(minY) > AS_Static.IdentischToleranz Then
            ' The geometry is shifted by the negative minimum, so the minimum corner becomes 0,0.
            If MoveNullPunkt(-minX, 1, -minY, 1) Then
                ' The origin moves by minX along the X axis and minY along the Y axis, which keeps
                ' the world position unchanged. For example, minX -5 and minY 2 move the origin by
                ' -5·VektorX + 2·VektorY.
                Koordinaten.Origin.X += minX * Koordinaten.VektorX.X + minY * Koordinaten.VektorY.X
                Koordinaten.Origin.Y += minX * Koordinaten.VektorX.Y + minY * Koordinaten.VektorY.Y
                Koordinaten.Origin.Z += minX * Koordinaten.VektorX.Z + minY * Koordinaten.VektorY.Z
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Needs an outline with at least three vertices; otherwise nothing is moved and False is
    ''' returned. With scale factors of 1, as used by SetNullPunkt, every element is shifted by the
    ''' same pX, pY.
    ''' </summary>
    Private Function MoveNullPunkt(ByVal pX As Double, ByVal pFaktorX As Double, ByVal pY As Double, ByVal pFaktorY As Double) As Boolean
        Dim curUmriss As AS_BisetPolyline
        If _Umriss Is Nothing OrElse _Umriss.Count < 3 Then Return False
        curUmriss = _Umriss
        curUmriss.MoveVertexes(pX, pFaktorX, pY, pFaktorY)
        ' The polyline is rebuilt before SetIsGeneigt, so the slope lines are derived from the
        ' shifted vertices and not from the old positions.
        curUmriss.Createpolyline(False, False)

        SetIsGeneigt(_Umriss, _IsGeneigt, _NeigungsLines3d)
        For i As Integer = 0 To _UmrissHoles.Count - 1
            Dim curHole As AS_Hole = CType(_UmrissHoles(i), AS_Hole)
            curUmriss = curHole.Umriss
            curUmriss.MoveVertexes(pX, pFaktorX, pY, pFaktorY)
            curUmriss.Createpolyline(False, False)

            ' Each hole gets the same treatment as the outer outline, so its slope flag and lines
            ' stay in step with its moved contour.
            SetIsGeneigt(curHole.Umriss, curHole.IsGeneigt, curHole.NeigungsLines3d)
        Next
        Dim curPolyTasche As AS_PolyTasche
        ' Pockets, milling lines, rectangular pockets, bores and saw cuts are all moved by the
        ' same amounts. Any element type that is not moved here would end up out of place once
        ' SetNullPunkt adjusts the origin.
        For i As Integer = 0 To _Polytaschen.Count - 1
            curPolyTasche = CType(_Polytaschen(i), AS_PolyTasche)
            curPolyTasche.Move(pX, pFaktorX, pY, pFaktorY)
        Next
        Dim curFraesLinie As AS_FraesLinie
        For i As Integer = 0 To _Fraesungen.Count - 1
            curFraesLinie = CType(_Fraesungen(i), AS_FraesLinie)
            curFraesLinie.Move(pX, pFaktorX, pY, pFaktorY)
        Next
        Dim curRechteckTasche As AS_RechteckTasche
        For i As Integer = 0 To _RechteckTaschen.Count - 1
            curRechteckTasche = CType(_RechteckTaschen(i), AS_RechteckTasche)
            curRechteckTasche.Move(pX, pFaktorX, pY, pFaktorY)
        Next
        Dim curBohrung As AS_Bohrung
        For i As Integer = 0 To _Bohrungen.Count - 1
            curBohrung = CType(_Bohrungen(i), AS_Bohrung)
            curBohrung.Move(pX, pFaktorX, pY, pFaktorY)
        Next
        Dim curSaegeschnitt As AS_SaegeSchnitt
        For i As Integer = 0 To _Saegeschnitte.Count - 1
            curSaegeschnitt = CType(_Saegeschnitte(i), AS_SaegeSchnitt)
            curSaegeschnitt.Move(pX, pFaktorX, pY, pFaktorY)
        Next
        Return True
    End Function


End Class
