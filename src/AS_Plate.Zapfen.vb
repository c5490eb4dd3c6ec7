' Builds closed 2D outlines for a plate by trimming its edges with slope-dependent offsets, and
' answers point-inside tests against the plate's tessellation rectangles or 3D body faces.
' CreatePolylineMax reads the edges of a polyline, optionally lets AddZapfen replace straight
' edges with stepped tenon profiles, then trims neighbouring edges against each other over several
' passes. Each pass drops one collapsed edge, and the remaining edges are written into the result.
' The trimming methods share the plate's _Zapfen list and _Staerke; the test methods read
' _TessilationRechteckeOben/_TessilationRechteckeUnten or CreateBodyFaces.
Imports Tao.OpenGl

Partial Public Class AS_Plate
    Inherits AS_Object3D

#Region "4-Eck"
    ''' <summary>
    ''' Writes the trimmed outline into pResult and returns True, or returns False with pResult left
    ''' empty. It acts only for inclined input or for an outer contour on a plate with tenons.
    ''' Output points are emitted per original vertex, so collapsed or removed parts show up as
    ''' repeated points rather than as missing ones.
    ''' </summary>
    Private Function CreatePolylineMax(ByRef pPolyline As AS_BisetPolyline, ByVal pIsHole As Boolean, ByVal pIsGeneigt As Boolean, ByRef pResult As AS_Polyline) As Boolean
        Dim mindListe As System.Collections.SortedList
        Dim tmpPoint As AS_Vertex2d
        Dim tmpPoint2 As AS_Vertex2d
        Dim tmpLine As AS_RundungsLinie
        Dim tmpLine2 As AS_RundungsLinie
        Dim tmpKnot As Integer
        Dim tRundungsLinien As ArrayList
        Dim tmpIndex As Integer
        Dim tmpLaengs As Double
        Dim tmpQuer As Double
        Dim tmpLaengsMax As Double
        Dim btmpToleranzWert As Double
        Dim tmpIsEntfernt As Boolean
        Dim tmpMaxIndex As Integer
        Dim tmpEntfernt As Boolean
        Dim tIsEntfernt As Boolean
        Dim i, k, j, a As Integer


        Dim tIsZapfenRechteck As Boolean

        tIsZapfenRechteck = False

        ' Cleared first, so every False return below leaves an empty result.
        pResult.Clear()

        ' Tenon profiles apply to outer contours only; holes never get them.
        If pIsHole = False Then
            If _Zapfen.Count > 0 Then
                tIsZapfenRechteck = True
            End If
        End If

        If Not (pIsGeneigt = True OrElse tIsZapfenRechteck) Then
            Return False
        End If

        'ticket#992: neue Routine PrivateFree
        tRundungsLinien = pPolyline.GetRundungslinien()

        ' At least three edges are needed for a closed contour, and the removal step below never
        ' takes the count under three.
        If tRundungsLinien.Count < 3 Then
            Return False
        End If

        If tIsZapfenRechteck Then
            Dim tZapfenPolylines As New ArrayList
            ' AddZapfen replaces straight entries of tRundungsLinien in place. The preview list is
            ' new and empty, so only _Zapfen contributes here.
            AddZapfen(tRundungsLinien, tZapfenPolylines)
        End If

        'längste Kante bestimmen == Leitkante
        tmpLaengs = 0.0R
        tmpQuer = 0.0R
        tmpLaengsMax = 0.0R
        tmpIsEntfernt = False
        tmpLine = Nothing
        tmpLine2 = Nothing
        tmpMaxIndex = 0
        btmpToleranzWert = 0.0R
        tmpPoint = Nothing
        tmpPoint2 = Nothing

        ' Keys are the original edge indices, so the order stays the contour order. After
        ' removals, a gap between two adjacent keys shows which edges were dropped; the output
        ' loop relies on this.
        mindListe = New System.Collections.SortedList

        'Offset setzen, Rundungslinien in SortedList einfügen
        For i = 0 To tRundungsLinien.Count - 1 Step 1
            tmpLine = CType(tRundungsLinien.Item(i), AS_RundungsLinie)
            ' An edge is flagged for an offset when its slope is positive on an outer contour or
            ' negative on a hole. An edge with a near-zero slope is left as is.
            tmpEntfernt = False

            'hinzugefügt um auch Rundungslinien ohne Steigung verarbeiten zu können 
            If Math.Abs(tmpLine.Neigung) < IdentischToleranz Then
                'in diesem Fall keine Winkelberechnung
            ElseIf tmpLine.Neigung > 0.0R Then
                If pIsHole = False Then
                    tmpEntfernt = True
                End If
            Else
                If pIsHole Then
                    tmpEntfernt = True
                End If
            End If

            tmpLine.GetVertex(0, tmpLaengs, tmpQuer)

            If tmpEntfernt = True Then
                ' Unflagged edges keep whatever Offset they already carry.
                tmpLine.Offset = GetNeigunsOffset(tmpLine.Neigung, _Staerke)
            End If

            mindListe.Add(i, tmpLine)
        Next

        ' Runs at most Count+1 passes. Each pass re-trims every neighbour pair and removes at most
        ' one degenerate edge, and the loop exits early once nothing qualifies or only three edges
        ' remain.
        For j = 0 To tRundungsLinien.Count Step 1
            For i = 0 To mindListe.Count - 1 Step 1
                tmpLine = CType(mindListe.GetByIndex(i), AS_RundungsLinie)

                'trim
                If i = mindListe.Count - 1 Then
                    ' The last edge pairs with the first, closing the ring.
                    tmpLine2 = CType(mindListe.GetByIndex(0), AS_RundungsLinie)
                Else
                    tmpLine2 = CType(mindListe.GetByIndex(i + 1), AS_RundungsLinie)
                End If

                '??? die Rundungsliene, die sich verschneidet, muss entsprechend des Verhaltens -- Parameter:Offset, Neigung getrimmt bzw. wieder verlängert werden -> dieses Verhalten ist undefiniert!
                tmpLine.RundungVerschneiden(tmpLine2)

                'u.U. sind  noch nicht parallele Kanten parallel geworden, diese noch einmal trimmen

                If tmpLine.IsInLine(tmpLine2, tmpPoint, tmpPoint2) = 1 Then 'in diesem Fall Schnittpunkt
                    ' IsInLine returning 1 gives the intersection points tmpPoint and tmpPoint2.
                    ' Each result point is that point shifted by the edge's Offset along (NvY,
                    ' -NvX) of the point's vector.
                    tIsEntfernt = False

                    'Abmessung ist gleich->Schnittpunkt auf der Mitte der Kante
                    If Math.Abs(tmpLine.Offset - tmpLine2.Offset) < IdentischToleranz Then
                        ' With equal offsets of both edges, the values are overwritten even if
                        ' already set in this pass.
                        tIsEntfernt = True
                    End If


                    If tmpLine.HasResultLineEndPoint = False OrElse tIsEntfernt Then 'noch nicht getrimmt
                        ' Example: Offset 5 with NvX = 0 and NvY = 1 moves the end point 5 units
                        ' in +X and leaves Y unchanged.
                        tmpLine.ResultLineEndX = tmpPoint.X + (tmpLine.Offset * tmpPoint.NvY)
                        tmpLine.ResultLineEndY = tmpPoint.Y + (tmpLine.Offset * -tmpPoint.NvX)
                        ' Vertices up to EndIndex-1 stay original; the trimmed end replaces the
                        ' one at EndIndex.
                        tmpLine.ResultLineEndIndex = tmpLine.EndIndex - 1
                        tmpLine.ResultLineEndLength = tmpLine.Vertex(tmpLine.EndIndex).CurrentLaenge
                    End If

                    If tmpLine2.HasResultLineStartPoint = False OrElse tIsEntfernt Then
                        tmpLine2.ResultLineStartX = tmpPoint2.X + (tmpLine2.Offset * tmpPoint2.NvY)
                        tmpLine2.ResultLineStartY = tmpPoint2.Y + (tmpLine2.Offset * -tmpPoint2.NvX)
                        tmpLine2.ResultLineStartIndex = tmpLine2.StartIndex + 1
                        tmpLine.ResultLineStartLength = 0.0R
                    End If

                Else
                    'parallel

                End If
            Next


            ' -1 means no edge qualifies for removal in this pass.
            tmpIndex = -1

            'längste Kante finden
            For i = 0 To mindListe.Count - 1 Step 1
                tmpLine = CType(mindListe.GetByIndex(i), AS_RundungsLinie)

                ' A negative value means the trimmed start has passed the trimmed end.
                tmpLaengs = tmpLine.ResultLineEndLength - tmpLine.ResultLineStartLength

                'verursacht ABF!!
                If tmpLaengs < IdentischToleranz Then
                    ' Among the edges shorter than the tolerance, the one with the largest value
                    ' wins. Example: lengths 120, -3, -1 and 80 give candidates -3 and -1, and the
                    ' edge with -1 is chosen.
                    If tmpIndex = -1 Then 'erstes Element
                        btmpToleranzWert = tmpLaengs
                        tmpIndex = CInt(mindListe.GetKey(i))
                    Else
                        If btmpToleranzWert < tmpLaengs Then
                            btmpToleranzWert = tmpLaengs
                            tmpIndex = CInt(mindListe.GetKey(i))
                        End If
                    End If
                End If
            Next

            ' Removal is by key, so the remaining keys keep their original indices.
            If tmpIndex > -1 AndAlso mindListe.Count > 3 Then 'Kante entfernen
                mindListe.Remove(tmpIndex)

                For a = 0 To mindListe.Count - 1 Step 1
                    tmpLine = CType(mindListe.GetByIndex(a), AS_RundungsLinie)
                    ' Flags are reset so the next pass recomputes every trim point against the new
                    ' neighbours.
                    tmpLine.HasResultLineStartPoint = False
                    tmpLine.HasResultLineEndPoint = False
                Next
            Else
                Exit For
            End If

        Next

        ' tmpPoint always holds the last point appended. It is the reference for the duplicate
        ' test of the next edge's start.
        tmpPoint = New AS_Vertex2d(0.0R, 0.0R)
        tmpMaxIndex = 0
        tmpKnot = 0

        '-> 3d-Viewer darstellen
        For i = 0 To mindListe.Count - 1 Step 1
            tmpLine = CType(mindListe.GetByIndex(i), AS_RundungsLinie)


            If i = 0 Then
                ' The first edge is compared with the end of the last edge. If they coincide, the
                ' start is not repeated.
                tmpLine2 = CType(mindListe.GetByIndex(mindListe.Count - 1), AS_RundungsLinie)

                If Distance(tmpLine2.ResultLineEndX, tmpLine2.ResultLineEndY, tmpLine.ResultLineStartX, tmpLine.ResultLineStartY) > IdentischToleranz Then
                    tmpPoint = New AS_Vertex2d
                    tmpPoint.X = tmpLine.ResultLineStartX
                    tmpPoint.Y = tmpLine.ResultLineStartY
                    pResult.Add(tmpPoint)
                End If
            Else
                ' Skips the start when it equals the previous edge's end, which is appended
                ' unconditionally below.
                If Distance(tmpPoint.X, tmpPoint.Y, tmpLine.ResultLineStartX, tmpLine.ResultLineStartY) > IdentischToleranz Then
                    tmpPoint = New AS_Vertex2d
                    tmpPoint.X = tmpLine.ResultLineStartX
                    tmpPoint.Y = tmpLine.ResultLineStartY
                    pResult.Add(tmpPoint)
                End If
            End If

            ' Original vertices cut away at the start are emitted as copies of the trimmed start
            ' point, so each one still yields a point.
            For j = tmpLine.StartIndex + 1 To tmpLine.ResultLineStartIndex - 1 Step 1 'zwischenliegende kanten
                tmpLine.GetVertex(j, tmpLaengs, tmpQuer)

                tmpPoint = New AS_Vertex2d
                tmpPoint.X = tmpLine.ResultLineStartX
                tmpPoint.Y = tmpLine.ResultLineStartY
                pResult.Add(tmpPoint)
            Next
            '******#2140: altes Verhalten

            For j = tmpLine.ResultLineStartIndex To tmpLine.ResultLineEndIndex Step 1 'zwischenliegende kanten
                tmpLine.GetVertex(j, tmpLaengs, tmpQuer)

                ' Vertices between the trim indices are copied with their own coordinates.
                tmpPoint = New AS_Vertex2d
                tmpPoint.X = tmpLaengs
                tmpPoint.Y = tmpQuer

                pResult.Add(tmpPoint)
            Next

            ' Vertices cut away at the end become copies of the trimmed end point.
            For j = tmpLine.ResultLineEndIndex + 1 To tmpLine.EndIndex - 1 Step 1 'zwischenliegende kanten
                tmpLine.GetVertex(j, tmpLaengs, tmpQuer)

                tmpPoint = New AS_Vertex2d
                tmpPoint.X = tmpLine.ResultLineEndX
                tmpPoint.Y = tmpLine.ResultLineEndY
                pResult.Add(tmpPoint)
            Next

            'letzter punkt
            tmpPoint = New AS_Vertex2d
            ' The trimmed end is always appended; the duplicate test at the next edge's start
            ' relies on this.
            tmpPoint.X = tmpLine.ResultLineEndX
            tmpPoint.Y = tmpLine.ResultLineEndY
            pResult.Add(tmpPoint)

            'letzte Rundungslinie

            tmpKnot = CInt(mindListe.GetKey(i))
            ' Next kept key, wrapping to the first entry.
            If i = mindListe.Count - 1 Then
                tmpMaxIndex = CInt(mindListe.GetKey(0))
            Else
                tmpMaxIndex = CInt(mindListe.GetKey(i + 1))
            End If

            '******#2140: altes Verhalten
            'äquidistante punkte

            'hinzugefügtes Abbruchkriterum, weil sich ein Rechteck schließt und damit kein weiterer Punkt zu setzen ist
            If NextKnot(tRundungsLinien.Count, tmpKnot) <> tmpMaxIndex Then
                ' A gap between this key and the next kept key means edges were removed. Their
                ' vertices are emitted as copies of the junction point tmpPoint2 until the walk
                ' reaches the next kept edge.
                tmpIndex = NextKnot(tRundungsLinien.Count, tmpKnot)
                tmpPoint2 = New AS_Vertex2d(tmpPoint.X, tmpPoint.Y)

                ' Count+1 bounds the walk around the ring even if the next kept key were never
                ' met.
                For a = 0 To tRundungsLinien.Count Step 1
                    tmpLine = CType(tRundungsLinien.Item(tmpIndex), AS_RundungsLinie)
                    For k = tmpLine.StartIndex + 1 To tmpLine.EndIndex Step 1
                        tmpLine.GetVertex(k, tmpLaengs, tmpQuer)

                        tmpPoint = New AS_Vertex2d
                        tmpPoint.X = tmpPoint2.X
                        tmpPoint.Y = tmpPoint2.Y
                        pResult.Add(tmpPoint)

                    Next

                    tmpIndex = NextKnot(tRundungsLinien.Count, tmpIndex)

                    'wird weiter unten im aufrufer abgefangen
                    If tmpIndex = tmpMaxIndex Then
                        Exit For
                    End If

                Next

            End If

            '******#2140: altes Verhalten
        Next

        ' The outline is closed once all kept edges have been written.
        pResult.Close()

        Return True

    End Function

    ''' <summary>
    ''' Replaces each long straight edge in rundungslinien that carries side tenons with a stepped
    ''' polyline. Each tenon pushes a rectangular section of the edge out by its Offset over its
    ''' Laenge. Tenons come from _Zapfen and pPreViewZapfen, and each tenon is assigned to at most
    ''' one edge per call.
    ''' </summary>
    Private Sub AddZapfen(ByRef rundungslinien As ArrayList, ByVal pPreViewZapfen As ArrayList)
        Dim tRecieckZapfenListe As New ArrayList
        Dim tSollLaengs As Double
        Dim tSollQuer As Double
        Dim tKantenLaenge As Double
        Dim tPosLaengs As Double
        Dim tLaengsBuf As Double

        Dim tIsAnsatz As Boolean

        Dim tZapfen As AS_Zapfen
        Dim tZapfenVertex As AS_Vertex2d

        Dim tpPreViewZapfen As AS_Zapfen
        Dim tpPreViewZapfenVertex As AS_Vertex2d

        Dim tRundungsLinie As AS_RundungsLinie

        Dim pX0, pX1, pY0, pY1, tnvX, tnvY As Double

        Dim x, i, f As Integer

        Dim tHoeheBuf As Double
        Dim tDepthBuf As Double
        Dim tZapfenStart As Double
        Dim tZapfenEnd As Double
        Dim tIsZapfenEndPunkt As Boolean

        For i = 0 To _Zapfen.Count - 1
            tZapfen = CType(_Zapfen.Item(i), AS_Zapfen)

            ' Only side tenons with WinkelVektor.Y within the parallel tolerance and with depth
            ' above MinZapfenDepth qualify.
            If tZapfen.Ebene.IsSeitlich = True AndAlso Math.Abs(tZapfen.WinkelVektor.Y) < MatheParallelToleranz AndAlso tZapfen.Tiefe > MinZapfenDepth Then
                tZapfenVertex = New AS_Vertex2d(tZapfen.Ebene.Position.X, tZapfen.Ebene.Position.Y, tZapfen.Tiefe)
                tZapfenVertex.Laenge = tZapfen.Laenge
                tZapfenVertex.NvX = tZapfen.Ebene.Vektor.X
                tZapfenVertex.NvY = tZapfen.Ebene.Vektor.Y

                ' Kenn = 1 marks a tenon not yet placed. It is set to 0 once an edge takes it, so
                ' later edges skip it.
                tZapfenVertex.Kenn = 1

                tRecieckZapfenListe.Add(tZapfenVertex)
            End If
        Next

        For i = 0 To pPreViewZapfen.Count - 1
            tpPreViewZapfen = CType(pPreViewZapfen.Item(i), AS_Zapfen)

            ' Same filter and conversion for preview tenons.
            If tpPreViewZapfen.Ebene.IsSeitlich = True AndAlso Math.Abs(tpPreViewZapfen.WinkelVektor.Y) < MatheParallelToleranz AndAlso tpPreViewZapfen.Tiefe > MinZapfenDepth Then
                tpPreViewZapfenVertex = New AS_Vertex2d(tpPreViewZapfen.Ebene.Position.X, tpPreViewZapfen.Ebene.Position.Y, tpPreViewZapfen.Tiefe)
                tpPreViewZapfenVertex.Laenge = tpPreViewZapfen.Laenge
                tpPreViewZapfenVertex.NvX = tpPreViewZapfen.Ebene.Vektor.X
                tpPreViewZapfenVertex.NvY = tpPreViewZapfen.Ebene.Vektor.Y

                tpPreViewZapfenVertex.Kenn = 1

                tRecieckZapfenListe.Add(tpPreViewZapfenVertex)
            End If
        Next

        pX0 = 0.0R
        pY0 = 0.0R
        pX1 = 0.0R
        pY1 = 0.0R
        tKantenLaenge = 0.0R
        tnvX = 0.0R
        tnvY = 0.0R
        tSollLaengs = 0.0R
        tSollQuer = 0.0R
        tZapfenStart = 0.0R
        tZapfenEnd = 0.0R
        tLaengsBuf = 0.0R
        tPosLaengs = 0.0R
        tIsAnsatz = False
        tDepthBuf = 0.0R

        'rechteckige zapfen
        For i = 0 To rundungslinien.Count - 1
            tRundungsLinie = CType(rundungslinien.Item(i), AS_RundungsLinie)

            ' The edge must be straight, have a valid direction (tnvX, tnvY), and be longer than
            ' BearbeitungWaagrechtMinSeitenlength. The edge from pX0,pY0 runs along that
            ' direction.
            If tRundungsLinie.Isgerade(pX0, pY0, pX1, pY1) AndAlso VektorLaengs2d(pX0, pY0, pX1, pY1, tnvX, tnvY, tKantenLaenge) AndAlso tKantenLaenge > BearbeitungWaagrechtMinSeitenlength Then
                Dim tSortedList As New SortedList
                ' The sorted list maps a position along the edge to the depth that is in effect
                ' from that position on. Two sentinels with depth 0 sit just outside both edge
                ' ends, so tenon ranges clamp to them.
                tPosLaengs = -IdentischToleranz * 2
                tSortedList.Add(tPosLaengs, tLaengsBuf)
                tPosLaengs = (tKantenLaenge + (IdentischToleranz * 2))
                tSortedList.Add(tPosLaengs, tLaengsBuf)

                tIsZapfenEndPunkt = False

                'start und endpunkte bestimmen
                For x = 0 To tRecieckZapfenListe.Count - 1

                    tZapfenVertex = CType(tRecieckZapfenListe.Item(x), AS_Vertex2d)

                    ' The tenon's normal rotated by a quarter turn must match the edge direction.
                    If tZapfenVertex.Kenn = 1 AndAlso IsVektorIdent(tnvX, tnvY, -tZapfenVertex.NvY, tZapfenVertex.NvX, MatheParallelWinkelToleranz) Then
                        ' Perpendicular distance of the tenon position from the edge line; only
                        ' tenons lying on that line are used.
                        tSollQuer = TransformBy(pX0, pY0, -tnvY, tnvX, tZapfenVertex.X, tZapfenVertex.Y)

                        If Math.Abs(tSollQuer) < IdentischToleranz Then
                            tSollLaengs = TransformBy(pX0, pY0, tnvX, tnvY, tZapfenVertex.X, tZapfenVertex.Y)

                            ' The tenon centre must lie strictly inside the edge, not on an end.
                            If tSollLaengs > IdentischToleranz AndAlso tSollLaengs < (tKantenLaenge - IdentischToleranz) Then


                                tIsZapfenEndPunkt = True

                                tZapfenVertex.Kenn = 0

                                ' Example: on an edge of length 1000, a tenon centred at 300 with
                                ' Laenge 200 gives start 200 and end 400. Values are clamped to
                                ' the sentinel range.
                                tZapfenStart = Math.Min(Math.Max(tSollLaengs - (tZapfenVertex.Laenge / 2), (-IdentischToleranz * 2)), (tKantenLaenge + (IdentischToleranz * 2)))
                                tZapfenEnd = Math.Min(Math.Max(tSollLaengs + (tZapfenVertex.Laenge / 2), (-IdentischToleranz * 2)), (tKantenLaenge + (IdentischToleranz * 2)))

                                tIsAnsatz = False
                                tDepthBuf = 0.0R


                                'anfangspunkt soll vorhanden?
                                For f = 0 To tSortedList.Count - 1
                                    tPosLaengs = CDbl(tSortedList.GetKey(f))

                                    If Math.Abs(tZapfenStart - tPosLaengs) < IdentischToleranz Then
                                        tZapfenStart = tPosLaengs
                                        tIsAnsatz = True
                                        tDepthBuf = CDbl(tSortedList.GetByIndex(f))

                                        tSortedList.Item(tPosLaengs) = Math.Max(tZapfenVertex.Offset, tDepthBuf)
                                        Exit For
                                    Else
                                        If tPosLaengs < tZapfenStart Then
                                            tDepthBuf = CDbl(tSortedList.GetByIndex(f))
                                        Else
                                            If tPosLaengs > tZapfenStart Then
                                                Exit For
                                            End If

                                        End If
                                    End If
                                Next

                                If tIsAnsatz = False Then
                                    ' A new start key takes the larger of the tenon depth and the
                                    ' level already in effect.
                                    tSortedList.Add(tZapfenStart, Math.Max(tZapfenVertex.Offset, tDepthBuf))
                                End If

                                'endpunkt soll vorhanden
                                tIsAnsatz = False
                                For f = 0 To tSortedList.Count - 1
                                    tPosLaengs = CDbl(tSortedList.GetKey(f))

                                    If Math.Abs(tZapfenEnd - tPosLaengs) < IdentischToleranz Then
                                        tZapfenEnd = tPosLaengs
                                        tIsAnsatz = True
                                        tDepthBuf = CDbl(tSortedList.GetByIndex(f))
                                        Exit For
                                    Else

                                        ' Only keys inside this tenon's range update the
                                        ' remembered depth. The end key thus restores the level
                                        ' that applied before this tenon, or takes a later
                                        ' overlapping tenon's level.
                                        If tPosLaengs < tZapfenEnd Then
                                            If tPosLaengs > (tZapfenStart + MatheToleranz) Then
                                                tDepthBuf = CDbl(tSortedList.GetByIndex(f))
                                            End If
                                        Else
                                            If tPosLaengs > tZapfenEnd Then
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next

                                If tIsAnsatz = False Then
                                    ' Example continued: the keys become -2t:0, 200:30, 400:0 and
                                    ' 1000+2t:0 for a tenon depth of 30.
                                    tSortedList.Add(tZapfenEnd, tDepthBuf)
                                End If


                                ' Keys strictly inside the tenon range are raised to at least the
                                ' tenon depth, so overlapping tenons merge into the deeper
                                ' profile.
                                For f = 0 To tSortedList.Count - 1
                                    tPosLaengs = CDbl(tSortedList.GetKey(f))

                                    If tPosLaengs > (tZapfenStart + MatheToleranz) AndAlso tPosLaengs < (tZapfenEnd - MatheToleranz) Then
                                        tDepthBuf = CDbl(tSortedList.Item(tPosLaengs))
                                        tSortedList.Item(tPosLaengs) = Math.Max(tZapfenVertex.Offset, tDepthBuf)
                                    Else
                                        If tPosLaengs > (tZapfenEnd - MatheToleranz) Then
                                            Exit For
                                        End If
                                    End If
                                Next

                            End If
                        End If
                    End If
                Next

                If tIsZapfenEndPunkt = True Then

                    ' Only two keys remain when both ends snapped to the sentinels, i.e. the tenon
                    ' spans the whole edge. Its profile is then kept only if that depth reaches
                    ' MinZapfenDepth.
                    If tSortedList.Count > 2 Then
                    Else

                        tPosLaengs = CDbl(tSortedList.GetKey(0))
                        tDepthBuf = CDbl(tSortedList.Item(tPosLaengs))

                        If tDepthBuf < MinZapfenDepth Then
                            tIsZapfenEndPunkt = False
                        End If
                    End If

                    If tIsZapfenEndPunkt = True Then


                        ' Builds the stepped profile and stores it as a new AS_RundungsLinie in
                        ' place of the straight edge.
                        Dim tPolyline As New AS_Polyline

                        tHoeheBuf = 0

                        For x = 0 To tSortedList.Count - 1
                            tPosLaengs = CDbl(tSortedList.GetKey(x))
                            tDepthBuf = CDbl(tSortedList.Item(tPosLaengs))

                            If x = 0 Then
                                ' Points are offset by depth along (tnvY, -tnvX). With direction
                                ' (1, 0), depth 30 moves a point to Y = -30.
                                tPolyline.Add(New AS_Vertex2d(pX0 + tPosLaengs * tnvX + tDepthBuf * tnvY, pY0 + tPosLaengs * tnvY + tDepthBuf * -tnvX))
                            Else
                                If x = tSortedList.Count - 1 Then
                                    ' The last point uses the previous level; the value stored at
                                    ' the end sentinel is not used.
                                    tPolyline.Add(New AS_Vertex2d(pX0 + tPosLaengs * tnvX + tHoeheBuf * tnvY, pY0 + tPosLaengs * tnvY + tHoeheBuf * -tnvX))
                                Else
                                    ' A change of depth adds two points at the same position, one
                                    ' at the old level and one at the new, forming a right-angled
                                    ' step. Example: at position 200 going from 0 to 30, (200, 0)
                                    ' and then (200, -30) are added.
                                    If Math.Abs(tHoeheBuf - tDepthBuf) > IdentischToleranz Then
                                        tPolyline.Add(New AS_Vertex2d(pX0 + tPosLaengs * tnvX + tHoeheBuf * tnvY, pY0 + tPosLaengs * tnvY + tHoeheBuf * -tnvX))
                                        tPolyline.Add(New AS_Vertex2d(pX0 + tPosLaengs * tnvX + tDepthBuf * tnvY, pY0 + tPosLaengs * tnvY + tDepthBuf * -tnvX))
                                    End If
                                End If
                            End If

                            tHoeheBuf = tDepthBuf
                        Next

                        'polyline in rundungslinie konvertieren

                        rundungslinien.Item(i) = New AS_RundungsLinie(tPolyline, 0.0R, 0.0R, 0.0R)

                    End If

                End If
            End If
        Next

    End Sub
#End Region

    ''' <summary>
    ''' Returns True when (pX, pY) lies inside any top or bottom tessellation rectangle, chosen by
    ''' pIsoben. It also returns True when the chosen list is empty.
    ''' </summary>
    Private Function IsPointInTessilation(ByVal pX As Double, ByVal pY As Double, ByVal pIsoben As Boolean) As Boolean
        Dim tTessiationsRechtecke As List(Of AS_Panel.AS_ExportRechteck)
        Dim pXErg As Double
        Dim pYErg As Double
        Dim i As Integer
        Dim tPolyline As AS_Polyline

        tTessiationsRechtecke = _TessilationRechteckeOben
        pXErg = 0.0R
        pYErg = 0.0R

        If pIsoben = False Then
            tTessiationsRechtecke = _TessilationRechteckeUnten
        End If


        If tTessiationsRechtecke.Count = 0 Then
            Return True
        End If

        For i = 0 To tTessiationsRechtecke.Count - 1 Step 1
            ' Quick reject: P0 and P2 bound the rectangle's Y range, widened by the tolerance,
            ' before the full polygon test.
            If pY > Math.Min(tTessiationsRechtecke(i).P0Y, tTessiationsRechtecke(i).P2Y) - IdentischToleranz AndAlso pY < Math.Max(tTessiationsRechtecke(i).P0Y, tTessiationsRechtecke(i).P2Y) + IdentischToleranz Then
            Else
                Continue For
            End If

            ' The four corners P0 to P3 are taken in order as a closed quadrilateral.
            tPolyline = New AS_Polyline
            pXErg = tTessiationsRechtecke(i).P0X
            pYErg = tTessiationsRechtecke(i).P0Y
            tPolyline.Add(New AS_Vertex2d(pXErg, pYErg))
            pXErg = tTessiationsRechtecke(i).P1X
            pYErg = tTessiationsRechtecke(i).P1Y
            tPolyline.Add(New AS_Vertex2d(pXErg, pYErg))
            pXErg = tTessiationsRechtecke(i).P2X
            pYErg = tTessiationsRechtecke(i).P2Y
            tPolyline.Add(New AS_Vertex2d(pXErg, pYErg))
            pXErg = tTessiationsRechtecke(i).P3X
            pYErg = tTessiationsRechtecke(i).P3Y
            tPolyline.Add(New AS_Vertex2d(pXErg, pYErg))

            If tPolyline.Count > 2 Then
                tPolyline.Close()

                If tPolyline.PunktInnerhalb(New AS_Point2d(pX, pY), IdentischToleranz) = True Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function

    'Vergleicht einen Punkt mit einer Stecke->IN 3D-Koordinaten --> Ist Punkt eingefärbt?
    Public Function PointIsInside(ByRef pImportKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal pX As Double, ByVal pY As Double, ByVal pToleranz As Double) As Boolean
        'per euler anglen abgelegte flächen

        Dim tFaceList As ArrayList
        Dim tFace As AS_Face_vi
        Dim tImportVector As AS_Vector3d
        Dim tPoint As AS_Point3d
        Dim tCos As Double

        ' Maps the 2D point into 3D as Origin + pX·VektorX + pY·VektorY of the import system.
        ' Faces qualify when the TransformBy value of the import Z vector against the face normal
        ' exceeds 0.72. The first qualifying face whose RayIsInside accepts the point yields True.
        tFaceList = CreateBodyFaces()
        tImportVector = New AS_Vector3d(pImportKoordinaten.VektorZ_X, pImportKoordinaten.VektorZ_Y, pImportKoordinaten.VektorZ_Z)
        tPoint = New AS_Point3d(pImportKoordinaten.Origin_X + (pX * pImportKoordinaten.VektorX_X) + (pY * pImportKoordinaten.VektorY_X), pImportKoordinaten.Origin_Y + (pX * pImportKoordinaten.VektorX_Y) + (pY * pImportKoordinaten.VektorY_Y), pImportKoordinaten.Origin_Z + (pX * pImportKoordinaten.VektorX_Z) + (pY * pImportKoordinaten.VektorY_Z))

        For Each tFace In tFaceList
            tCos = TransformBy(0.0R, 0.0R, 0.0R, tImportVector.X, tImportVector.Y, tImportVector.Z, tFace.NormalOrigX, tFace.NormalOrigY, tFace.NormalOrigZ)

            If tCos > 0.72 AndAlso tFace.RayIsInside(tPoint, pImportKoordinaten, pToleranz) = True Then
                Return True
            End If
        Next


        Return False
    End Function

End Class
