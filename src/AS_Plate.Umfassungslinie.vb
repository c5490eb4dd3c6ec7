' Supports editing a plate's machinings and the outline geometry that depends on them.
' ChangeBearbeitung picks one of six machining lists by a numeric type code. It then either
' deletes an entry or moves it, after first converting the move from an import coordinate system
' into the plate's own X/Y axes. Any change to a tenon rebuilds the enclosing outline and its
' bounding box through UpdateUmfassungslinie. InitPointInside builds the top and bottom polylines
' that IsInside needs, so it must succeed before IsInside is called with them. Zapfenecken works
' out how far side tenons on straight outline edges reach into the neighbouring edges and stores
' those distances on result vertices.
Option Strict Off
Option Explicit On
Imports Tao.OpenGl

Partial Public Class AS_Plate
    Inherits AS_Object3D

    ''' <summary>
    ''' Returns True only when an element was actually removed or moved. With pDelete set, the
    ''' element is found by its Index property; otherwise pIndex is used directly as a list
    ''' position. pID, pData and pCount take no part in the result.
    ''' </summary>
    Public Function ChangeBearbeitung(ByVal pID As Integer, ByVal pType As Integer, ByVal pIndex As Integer, ByRef pImportKoordinaten As CyviNor.AS_Panel.AS_ExportKoordinatenSystem, ByRef pData() As CyviNor.AS_Panel.AS_ExportBisetKnot, ByVal pCount As Integer, _
                           ByVal pMoveX As Double, ByVal pMoveY As Double, ByVal pDelete As Boolean) As Boolean
        Dim list As System.Collections.ArrayList = Nothing
        ' Type codes 30, 40, 50, 60, 70 and 80 map to polygon pockets, milling lines, rectangular
        ' pockets, drillings, saw cuts and tenons. The same codes choose the element class again
        ' in both branches below.
        Select Case pType
            Case 30
                list = _Polytaschen
            Case 40
                list = _Fraesungen
            Case 50
                list = _RechteckTaschen
            Case 60
                list = _Bohrungen
            Case 70
                list = _Saegeschnitte
            Case 80
                list = _Zapfen
        End Select
        ' A delete may pass a pIndex at or beyond Count, because the match is made on each
        ' element's Index value and not on its position. A move needs a valid position, because
        ' list.Item(pIndex) is read directly.
        If pIndex > -1 AndAlso (pIndex < list.Count OrElse pDelete) Then
            If pDelete Then
                Select Case pType
                    Case 30
                        Dim lPolyTaschen As AS_PolyTasche
                        ' The scan starts at the lower of pIndex and the last position and runs
                        ' backwards. Example: entries with Index 0, 2 and 5 and pIndex 5 start the
                        ' scan at position 2, which matches and is removed. An Index stored at a
                        ' position above pIndex is never reached.
                        For I As Integer = Math.Min(pIndex, list.Count - 1) To 0 Step -1
                            lPolyTaschen = CType(list.Item(I), AS_PolyTasche)
                            If lPolyTaschen.Index = pIndex Then
                                list.RemoveAt(I)
                                Return True
                            End If
                        Next
                    Case 40
                        Dim lFraesung As AS_FraesLinie
                        For I As Integer = Math.Min(pIndex, list.Count - 1) To 0 Step -1
                            lFraesung = CType(list.Item(I), AS_FraesLinie)
                            If lFraesung.Index = pIndex Then
                                list.RemoveAt(I)
                                Return True
                            End If
                        Next
                    Case 50
                        Dim lTaschen As AS_RechteckTasche
                        For I As Integer = Math.Min(pIndex, list.Count - 1) To 0 Step -1
                            lTaschen = CType(list.Item(I), AS_RechteckTasche)
                            If lTaschen.Index = pIndex Then
                                list.RemoveAt(I)
                                Return True
                            End If
                        Next
                    Case 60
                        Dim lBohrung As AS_Bohrung
                        For I As Integer = Math.Min(pIndex, list.Count - 1) To 0 Step -1
                            lBohrung = CType(list.Item(I), AS_Bohrung)
                            If lBohrung.Index = pIndex Then
                                list.RemoveAt(I)
                                Return True
                            End If
                        Next
                    Case 70
                        Dim lSaegeSchnitt As AS_SaegeSchnitt
                        For I As Integer = Math.Min(pIndex, list.Count - 1) To 0 Step -1
                            lSaegeSchnitt = CType(list.Item(I), AS_SaegeSchnitt)
                            If lSaegeSchnitt.Index = pIndex Then
                                list.RemoveAt(I)
                                Return True
                            End If
                        Next
                    Case 80
                        Dim lZapfen As AS_Zapfen
                        For I As Integer = Math.Min(pIndex, list.Count - 1) To 0 Step -1
                            lZapfen = CType(list.Item(I), AS_Zapfen)
                            If lZapfen.Index = pIndex Then
                                list.RemoveAt(I)
                                ' Tenons are the only deleted elements that feed the enclosing
                                ' outline, so only this case rebuilds it before returning.
                                UpdateUmfassungslinie()
                                Return True
                            End If
                        Next
                End Select
            ElseIf Mathe.Distance(0, 0, pMoveX, pMoveY) > AS_Static.IdentischToleranz Then
                Dim lKoordinaten As AS_Panel.AS_ExportKoordinatenSystem = Koordinaten.GetKoordinaten
                Dim pv3ImportZ As New AS_Vector3d(pImportKoordinaten.VektorZ_X, pImportKoordinaten.VektorZ_Y, pImportKoordinaten.VektorZ_Z)
                Dim pv3KoordinatenZ As New AS_Vector3d(lKoordinaten.VektorZ_X, lKoordinaten.VektorZ_Y, lKoordinaten.VektorZ_Z)
                Dim lP0 As New AS_Point3d(0, 0, 0)
                Dim pDistOriX As Double = 0
                Dim pDistOriY As Double = 0
                Dim lPT As New AS_Point3d(0, 0, 0)
                ' lPIP is the move in world coordinates: pMoveX along the import X axis plus
                ' pMoveY along the import Y axis. Example: import axes X=(1,0,0) and Y=(0,1,0)
                ' with a move of (10,0) give lPIP=(10,0,0).
                Dim lPIP As New AS_Point3d(pMoveX * pImportKoordinaten.VektorX_X + pMoveY * pImportKoordinaten.VektorY_X, _
                                           pMoveX * pImportKoordinaten.VektorX_Y + pMoveY * pImportKoordinaten.VektorY_Y, _
                                           pMoveX * pImportKoordinaten.VektorX_Z + pMoveY * pImportKoordinaten.VektorY_Z)
                ' In this case the world move is projected onto the plate axes with dot products.
                ' Example: with plate X=(0,1,0) and Y=(-1,0,0), lPIP=(10,0,0) becomes pDistOriX=0
                ' and pDistOriY=-10.
                If Mathe.VektorenRechtwinklig(pv3KoordinatenZ, pv3ImportZ) Then
                    pDistOriX = lPIP.X * lKoordinaten.VektorX_X + lPIP.Y * lKoordinaten.VektorX_Y + lPIP.Z * lKoordinaten.VektorX_Z
                    pDistOriY = lPIP.X * lKoordinaten.VektorY_X + lPIP.Y * lKoordinaten.VektorY_Y + lPIP.Z * lKoordinaten.VektorY_Z
                ElseIf Mathe.KreuzungsPunktEbene(lPIP, pv3ImportZ, lP0, pv3KoordinatenZ, lPT) Then
                    pDistOriX = lPT.X * lKoordinaten.VektorX_X + lPT.Y * lKoordinaten.VektorX_Y + lPT.Z * lKoordinaten.VektorX_Z
                    pDistOriY = lPT.X * lKoordinaten.VektorY_X + lPT.Y * lKoordinaten.VektorY_Y + lPT.Z * lKoordinaten.VektorY_Z
                Else
                    ' When neither test succeeds, the move values are applied unchanged in plate
                    ' coordinates.
                    pDistOriX = pMoveX
                    pDistOriY = pMoveY
                End If
                ' A move whose projection is almost zero, such as one pointing along the plate
                ' normal, is dropped and False is returned.
                If Mathe.Distance(0, 0, pDistOriX, pDistOriY) > AS_Static.IdentischToleranz Then
                    Select Case pType
                        Case 30
                            ' Each case reads the element at position pIndex, which is checked
                            ' against Count at the entry condition.
                            Dim lEl As AS_PolyTasche = CType(list.Item(pIndex), AS_PolyTasche)
                            lEl.Move(pDistOriX, 1, pDistOriY, 1)
                        Case 40
                            Dim lEl As AS_FraesLinie = CType(list.Item(pIndex), AS_FraesLinie)
                            lEl.Move(pDistOriX, 1, pDistOriY, 1)
                        Case 50
                            Dim lEl As AS_RechteckTasche = CType(list.Item(pIndex), AS_RechteckTasche)
                            lEl.Move(pDistOriX, 1, pDistOriY, 1)
                        Case 60
                            Dim lEl As AS_Bohrung = CType(list.Item(pIndex), AS_Bohrung)
                            lEl.Move(pDistOriX, 1, pDistOriY, 1)
                        Case 70
                            Dim lEl As AS_SaegeSchnitt = CType(list.Item(pIndex), AS_SaegeSchnitt)
                            lEl.Move(pDistOriX, 1, pDistOriY, 1)
                        Case 80
                            Dim lEl As AS_Zapfen = CType(list.Item(pIndex), AS_Zapfen)
                            lEl.Move(pDistOriX, 1, pDistOriY, 1)
                            ' A moved tenon changes the outline, so the enclosing line and box are
                            ' recomputed after the move.
                            UpdateUmfassungslinie()
                    End Select
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Fills the top and bottom outlines from GetPolygonLines and passes through pDataOben,
    ''' pDataUnten and holesCount from that call. It returns True only when both outlines have at
    ''' least three vertices and are closed. pPolylineOben may already be replaced when the function
    ''' returns False.
    ''' </summary>
    Private Function InitPointInside(ByRef pDataOben() As AS_Panel.AS_ExportRechteck3D, ByRef pDataUnten() As AS_Panel.AS_ExportRechteck3D, ByRef holesCount As Integer, ByRef pPolylineOben As AS_Polyline, ByRef pPolylineUnten As AS_Polyline) As Boolean
        Dim holes As AS_Panel.AS_ExportBisetVertex3d() = Nothing
        If GetPolygonLines(holes, pDataOben, pDataUnten, holesCount, 0, 0, 0, 0, False, True, False, True) Then
            If Not holes Is Nothing Then
                pPolylineOben = New AS_Polyline
                pPolylineUnten = New AS_Polyline
                ' The loop stops one short of UBound, so the last entry of holes is not used.
                ' Example: five entries (UBound 4) give the four vertices 0 to 3.
                For I As Integer = 0 To UBound(holes) - 1
                    pPolylineOben.Add(New AS_Vertex2d(holes(I).X, holes(I).Y))
                Next
                ' Fewer than three vertices cannot enclose an area, so the bottom outline is not
                ' built at all.
                If pPolylineOben.Count > 2 Then
                    pPolylineOben.Close()
                    For I As Integer = 0 To UBound(holes) - 1
                        ' The bottom outline uses the same entries, read through their UntenX and
                        ' UntenY coordinates.
                        pPolylineUnten.Add(New AS_Vertex2d(holes(I).UntenX, holes(I).UntenY))
                    Next
                    If pPolylineUnten.Count > 2 Then
                        pPolylineUnten.Close()
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Tests whether a machining lies within the plate outline, using polylines from a successful
    ''' InitPointInside. Only drillings that are not on a side face contribute a test point. Every
    ''' other object leaves lList empty and the result is False.
    ''' </summary>
    Private Function IsInside(ByVal pObject As Object, ByVal pDataOben() As AS_Panel.AS_ExportRechteck3D, ByVal pDataUnten() As AS_Panel.AS_ExportRechteck3D, ByVal holesCount As Integer, ByVal pPolylineOben As AS_Polyline, ByVal pPolylineUnten As AS_Polyline) As Boolean
        Dim lList As New System.Collections.ArrayList
        Dim lIdentischToleranz As Double = AS_Static.IdentischToleranz

        If TypeOf pObject Is AS_Bohrung Then
            Dim lBohrung As AS_Bohrung = CType(pObject, AS_Bohrung)
            If Not lBohrung.Ebene.IsSeitlich Then
                ' A face drilling counts as inside with up to its radius of overlap. Example: DN 8
                ' widens the top-outline tolerance to 4.
                lIdentischToleranz = lBohrung.DN / 2
                ' Drillings from below are mirrored in Y. Example: position (100, 30) is tested as
                ' (100, -30).
                If lBohrung.Ebene.Typ = AS_PlattenEbene.AS_EbenenTyp.VonUnten Then
                    Dim lP2d As New AS_Point2d(lBohrung.Position.X, -lBohrung.Position.Y)
                    lList.Add(lP2d)
                Else
                    Dim lP2d As New AS_Point2d(lBohrung.Position.X, lBohrung.Position.Y)
                    lList.Add(lP2d)
                End If
            End If
        End If
        Dim lInside As Boolean = False
        For Each pPunkt2d As AS_Point2d In lList
            If pPolylineOben.PunktInnerhalb(New AS_Point2d(pPunkt2d.X, pPunkt2d.Y), lIdentischToleranz) Then
                ' VB's Or evaluates both operands, so pPolylineUnten.PunktInnerhalb is called even
                ' for a plate that is not inclined. pPolylineUnten must therefore be set. The
                ' bottom test uses the standard tolerance, not the radius.
                If Not _IsGeneigt Or pPolylineUnten.PunktInnerhalb(New AS_Point2d(pPunkt2d.X, pPunkt2d.Y), AS_Static.IdentischToleranz) Then
                    lInside = True
                    ' When holes exist, passing the outline test is not enough. The point must
                    ' also lie in the top tessellation or, on an inclined plate, in the bottom
                    ' one.
                    If holesCount > 0 Then
                        lInside = False
                        If IsPointInTessilation(pPunkt2d.X, pPunkt2d.Y, True) Then
                            lInside = True
                        End If
                        If Not lInside AndAlso _IsGeneigt Then
                            If IsPointInTessilation(pPunkt2d.X, pPunkt2d.Y, False) Then
                                lInside = True
                            End If
                        End If
                    End If
                    ' The first point that passes every test ends the search with True.
                    If lInside Then Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns False when the plate has no tenons (stored or preview) and is not inclined, or when
    ''' the outline has fewer than three edges. Otherwise it returns True, with pResultZapfen
    ''' holding one vertex per qualifying preview tenon. ParallelX and ParallelY on each vertex hold
    ''' how far its ends run into the previous and next edge, or 0.
    ''' </summary>
    Private Function Zapfenecken(ByVal pPreViewZapfen As System.Collections.ArrayList, ByRef pResultZapfen As System.Collections.ArrayList) As Boolean

        Dim lZapfen As Boolean = False
        ' Stored and preview tenons are both counted, so a preview alone is enough to continue.
        If _Zapfen.Count + pPreViewZapfen.Count > 0 Then
            lZapfen = True
        End If
        If Not _IsGeneigt AndAlso Not lZapfen Then Return False

        Dim lRundungslinien As System.Collections.ArrayList = _Umriss.GetRundungslinien
        ' Fewer than three edges cannot form a closed outline with a previous and a next neighbour
        ' for each edge.
        If lRundungslinien.Count < 3 Then Return False
        If lZapfen Then
            ' The preview tenons are handed to AddZapfen together with the edge list before
            ' offsets and neighbours are taken from it.
            AddZapfen(lRundungslinien, pPreViewZapfen)
        End If

        Dim origLen As Double = 0
        Dim origLenX As Double = 0
        Dim origLenY As Double = 0
        Dim lModLine As Boolean = False

        Dim lineIndex As AS_RundungsLinie = Nothing
        Dim lineNext As AS_RundungsLinie = Nothing
        Dim linePrevious As AS_RundungsLinie = Nothing

        Dim lineAsX As AS_RundungsLinie = Nothing
        Dim index As Integer = 0
        Dim endValue As Double = 0
        Dim startLineEndPX As AS_Vertex2d = Nothing
        Dim endLineStartPY As AS_Vertex2d = Nothing
        ' Keys are the positions 0 to n-1 in order, so GetByIndex(k) returns the k-th edge; the
        ' neighbour lookups below rely on this.
        Dim pRundungslinien As New System.Collections.SortedList
        For I As Integer = 0 To lRundungslinien.Count - 1
            lineIndex = CType(lRundungslinien.Item(I), AS_RundungsLinie)
            If lineIndex.Neigung > AS_Static.IdentischToleranz Then
                ' Inclined edges get an offset derived from their inclination and the plate
                ' thickness _Staerke.
                lineIndex.Offset = Mathe.GetNeigunsOffset(lineIndex.Neigung, _Staerke)
            End If
            pRundungslinien.Add(I, lineIndex)
        Next

        pResultZapfen = New System.Collections.ArrayList
        For I As Integer = 0 To pPreViewZapfen.Count - 1
            Dim lZapfenX As AS_Zapfen = CType(pPreViewZapfen.Item(I), AS_Zapfen)
            ' Only side tenons with a WinkelVektor Y component near zero and a depth above
            ' MinZapfenDepth produce a result vertex.
            If lZapfenX.Ebene.IsSeitlich AndAlso Math.Abs(lZapfenX.WinkelVektor.Y) < AS_Static.MatheParallelToleranz AndAlso lZapfenX.Tiefe > AS_Static.MinZapfenDepth Then
                Dim lPunktadd As New AS_Vertex2d(lZapfenX.Ebene.Position.X, lZapfenX.Ebene.Position.Y, lZapfenX.Tiefe)
                lPunktadd.Laenge = lZapfenX.Laenge
                lPunktadd.NvX = lZapfenX.Ebene.Vektor.X
                lPunktadd.NvY = lZapfenX.Ebene.Vektor.Y
                ' Kenn=1 marks a tenon not yet matched to an edge. Color keeps its position in
                ' pPreViewZapfen so results can be mapped back to the preview list.
                lPunktadd.Kenn = 1
                lPunktadd.Color = I
                lPunktadd.ParallelX = 0
                lPunktadd.ParallelY = 0
                pResultZapfen.Add(lPunktadd)
            End If
        Next

        Dim lRundungslinien2 As System.Collections.ArrayList
        Dim vx As Double = 0
        Dim vy As Double = 0
        Dim p2dX As Double = 0
        Dim p2dY As Double = 0
        Dim zapfentiefe As Double = 0
        Dim winkeltief As Double = 0
        Dim winkelHoch As Double = 0
        Dim pDist As Double = 0
        Dim pDistCutX As Double = 0
        Dim pDistCutY As Double = 0
        Dim isInlineX As Boolean = False
        Dim pCutX As Double = 0
        Dim pCutY As Double = 0
        ' The edges are fetched again from _Umriss. The corner step runs only if the count still
        ' equals the edge list's count after AddZapfen; otherwise the result vertices keep
        ' ParallelX/Y at 0 and True is still returned.
        lRundungslinien2 = _Umriss.GetRundungslinien
        If lRundungslinien2.Count = lRundungslinien.Count Then
            For I As Integer = 0 To lRundungslinien.Count - 1
                Dim lRundungslinieOri As AS_RundungsLinie = CType(lRundungslinien2.Item(I), AS_RundungsLinie)
                ' Only straight edges take part. Isgerade supplies the start point (vx, vy), from
                ' which VektorLaengs2d yields a unit direction and length.
                If lRundungslinieOri.Isgerade(vx, vy, p2dX, p2dY) Then
                    If Mathe.VektorLaengs2d(vx, vy, p2dX, p2dY, origLenX, origLenY, origLen) Then
                        ' Edges shorter than BearbeitungWaagrechtMinSeitenlength cannot carry a
                        ' tenon here.
                        If origLen > AS_Static.BearbeitungWaagrechtMinSeitenlength Then
                            For j As Integer = 0 To pResultZapfen.Count - 1
                                Dim lPunktaddX As AS_Vertex2d = CType(pResultZapfen.Item(j), AS_Vertex2d)
                                ' A tenon matches an edge when its face normal, rotated by 90
                                ' degrees to (-NvY, NvX), points along the edge direction within
                                ' the angle tolerance.
                                If lPunktaddX.Kenn = 1 AndAlso Mathe.IsVektorIdent(origLenX, origLenY, -lPunktaddX.NvY, lPunktaddX.NvX, AS_Static.MatheParallelWinkelToleranz) Then
                                    ' The tenon position is measured against the edge's
                                    ' perpendicular. A value near zero means the tenon lies on
                                    ' this edge's line.
                                    pDist = Mathe.TransformBy(vx, vy, -origLenY, origLenX, lPunktaddX.X, lPunktaddX.Y)
                                    If Math.Abs(pDist) < AS_Static.IdentischToleranz Then
                                        pDistCutX = Mathe.TransformBy(vx, vy, origLenX, origLenY, lPunktaddX.X, lPunktaddX.Y)
                                        ' The tenon centre must lie strictly between the edge
                                        ' ends. Kenn=0 then stops it from being matched to a later
                                        ' edge.
                                        If pDistCutX > AS_Static.IdentischToleranz AndAlso pDistCutX < origLen - AS_Static.IdentischToleranz Then
                                            lPunktaddX.Kenn = 0

                                            ' The tenon spans from its centre minus half its
                                            ' length to its centre plus half its length, measured
                                            ' along the edge. Example: centre 20 and length 60 on
                                            ' a 500-long edge give a span from -10 to 50, so only
                                            ' the start overshoots.
                                            zapfentiefe = pDistCutX - lPunktaddX.Laenge / 2
                                            winkeltief = pDistCutX + lPunktaddX.Laenge / 2
                                            ' Neighbours are examined only when the span runs past
                                            ' either end of the edge by more than about twice
                                            ' IdentischToleranz.
                                            If zapfentiefe < -AS_Static.IdentischToleranz * 2 + AS_Static.MatheToleranz OrElse _
                                                winkeltief > origLen + AS_Static.IdentischToleranz * 2 - AS_Static.MatheToleranz Then
                                                Dim lPolylineX As New AS_Polyline
                                                Dim pVertex As New AS_Vertex2d(vx + zapfentiefe * origLenX, vy + zapfentiefe * origLenY)
                                                lPolylineX.Add(pVertex)
                                                pVertex = New AS_Vertex2d(vx + winkeltief * origLenX, vy + winkeltief * origLenY)
                                                lPolylineX.Add(pVertex)

                                                ' The tenon span becomes a straight edge of its own
                                                ' so it can be intersected with the neighbouring
                                                ' edges.
                                                Dim lZapfenTaschenX As New AS_RundungsLinie(lPolylineX, 0, 0, 0)

                                                If zapfentiefe < -AS_Static.IdentischToleranz * 2 + AS_Static.MatheToleranz Then
                                                    ' The previous edge wraps around, so edge 0 uses the
                                                    ' last one.
                                                    If I = 0 Then
                                                        lineAsX = CType(pRundungslinien.GetByIndex(pRundungslinien.Count - 1), AS_RundungsLinie)
                                                    Else
                                                        lineAsX = CType(pRundungslinien.GetByIndex(I - 1), AS_RundungsLinie)
                                                    End If

                                                    lineAsX.RundungVerschneiden(lZapfenTaschenX)
                                                    ' If IsInLine returns 1, ParallelX stays 0.
                                                    ' Otherwise ParallelX is the distance along this
                                                    ' edge from the tenon start to the end point of the
                                                    ' previous edge after intersection.
                                                    If lineAsX.IsInLine(lZapfenTaschenX, startLineEndPX, endLineStartPY) <> 1 Then
                                                        endValue = Mathe.TransformBy(lineAsX.ResultLineEndX, lineAsX.ResultLineEndY, origLenX, origLenY, _
                                                                                     vx + zapfentiefe * origLenX, vy + zapfentiefe * origLenY)
                                                        pCutX = Mathe.TransformBy(lineAsX.ResultLineEndX, lineAsX.ResultLineEndY, origLenX, origLenY, _
                                                                                  vx, vy)
                                                        ' If that end point lies before, or within five
                                                        ' tolerances of, this edge's start, a margin of five
                                                        ' tolerances is added.
                                                        If pCutX < AS_Static.IdentischToleranz * 5 Then
                                                            lPunktaddX.ParallelX = endValue + AS_Static.IdentischToleranz * 5
                                                        Else
                                                            lPunktaddX.ParallelX = endValue
                                                        End If
                                                    End If
                                                End If

                                                If winkeltief > origLen + AS_Static.IdentischToleranz * 2 - AS_Static.MatheToleranz Then
                                                    ' The next edge wraps around, so the last edge uses
                                                    ' edge 0.
                                                    If I = pRundungslinien.Count - 1 Then
                                                        lineNext = CType(pRundungslinien.GetByIndex(0), AS_RundungsLinie)
                                                    Else
                                                        lineNext = CType(pRundungslinien.GetByIndex(I + 1), AS_RundungsLinie)
                                                    End If

                                                    lZapfenTaschenX.RundungVerschneiden(lineNext)
                                                    ' This mirrors the start case for the tenon end and
                                                    ' the next edge's start point after intersection.
                                                    ' The distance is stored negated in ParallelY.
                                                    If lZapfenTaschenX.IsInLine(lineNext, startLineEndPX, endLineStartPY) <> 1 Then
                                                        endValue = Mathe.TransformBy(lineNext.ResultLineStartX, lineNext.ResultLineStartY, origLenX, origLenY, _
                                                                                     vx + winkeltief * origLenX, vy + winkeltief * origLenY)
                                                        pCutY = Mathe.TransformBy(lineNext.ResultLineStartX, lineNext.ResultLineStartY, origLenX, origLenY, _
                                                                                  vx, vy)
                                                        ' The same five-tolerance margin is added when the
                                                        ' next edge's start lies no more than five
                                                        ' tolerances before this edge's end, or beyond it.
                                                        If pCutY + origLen > -AS_Static.IdentischToleranz * 5 Then
                                                            lPunktaddX.ParallelY = -endValue + AS_Static.IdentischToleranz * 5
                                                        Else
                                                            lPunktaddX.ParallelY = -endValue
                                                        End If
                                                    End If

                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Rebuilds _Umfassungslinie and _UmfassungsBox from the current outline. ChangeBearbeitung
    ''' calls it after every tenon delete or move.
    ''' </summary>
    Public Sub UpdateUmfassungslinie()
        ' If CreatePolylineMax does not succeed, the plain outline polyline of _Umriss is used
        ' instead.
        If Not CreatePolylineMax(_Umriss, False, _IsGeneigt, _Umfassungslinie) Then _Umfassungslinie = _Umriss.GetPolyline
        Dim lXmin As Double = 0
        Dim lXmax As Double = 0
        Dim lYmin As Double = 0
        Dim lYmax As Double = 0
        _Umfassungslinie.GetMaxima(lXmin, lXmax, lYmin, lYmax)
        ' The box constructor takes each maximum before its minimum, in the order X then Y.
        _UmfassungsBox = New AS_BoundingBox2d(lXmax, lXmin, lYmax, lYmin)
    End Sub

End Class
