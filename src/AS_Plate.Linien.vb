' Builds the vertex arrays used to draw and export a plate. GetPolygonLines flattens the outer
' outline and its holes into one array of closed polylines with top and bottom points, plus top
' and bottom tessellation rectangles. GetBearbeitungsLines collects the machining features
' (pockets, millings, rectangular pockets, drillings, saw cuts, Zapfen) by letting each one write
' its faces into one shared array. Both methods first size their output array from the feature
' counts and then fill it with a running index, so the sizing formulas must match what the fill
' loops write. Points either stay in plate coordinates or are mapped through Koordinaten, whose
' Origin and VektorX/Y/Z span the plate; the bottom lies _Staerke below the top along VektorZ, and
' SetStaerke changes that thickness.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports Tao.OpenGl
Imports System.Math
Imports CyviNor.AS_Panel
Imports CyviNor.AS_Zapfen

Partial Public Class AS_Plate
    Inherits AS_Object3D

#Region "Daten"

#End Region

#Region "Functions"


    ''' <summary>
    ''' Returns False when the outline is missing or has fewer than two lines, leaving pData as
    ''' passed. Otherwise it fills pData with the outline and then each hole, closes each by
    ''' repeating its first vertex, and returns True. pIsOriginalKoordinaten keeps plate-local X/Y
    ''' with Z = 0 and bottom Z = -_Staerke; otherwise points are mapped into 3D. pOnlyUmriss skips
    ''' holes and tessellation, pUpdateIndexes renumbers holes, and pIsMitNeigung reports whether
    ''' any polyline came from inclination lines.
    ''' </summary>
    Function GetPolygonLines(ByRef pData() As AS_ExportBisetVertex3d, ByRef pDataOben() As AS_ExportRechteck3D, ByRef pDataUnten() As AS_ExportRechteck3D, ByRef pHolesCount As Integer, ByRef pMinX As Single, ByRef pMaxX As Single, ByRef pMinY As Single, ByRef pMaxY As Single, ByRef pIsMitNeigung As Boolean, ByVal pIsOriginalKoordinaten As Boolean, ByVal pUpdateIndexes As Boolean, ByVal pOnlyUmriss As Boolean) As Boolean

        Dim vt As AS_Vertex2d, vt3 As AS_ExportBisetVertex3d
        Dim hole As AS_Hole
        Dim ik As Integer 'Holecount
        Dim i, j As Integer
        Dim inx, iny As Double

        pIsMitNeigung = False

        If _Umriss Is Nothing OrElse _Umriss.LinesCount < 2 Then Return False
        Dim l As Integer = -1 'linescounter
        inx = 0
        iny = 0
        pMinX = _Umriss.MinX
        pMaxX = _Umriss.MaxX
        pMinY = _Umriss.MinY
        pMaxY = _Umriss.MaxY
        ' Reports every hole, even when pOnlyUmriss leaves them out below.
        pHolesCount = _UmrissHoles.Count 'nur fuer renderer

        ' These three start out describing the outer outline; the loop swaps them to the current
        ' hole when j > 0, so one loop body serves the outline and every hole.
        Dim itIsGeneigt As Boolean = _IsGeneigt
        Dim l_outer As AS_BisetPolyline = _Umriss
        Dim ls_outer As ArrayList = _NeigungsLines3d
        hole = Nothing

        Dim isNewStart As Boolean = False
        Dim holescount As Integer = _UmrissHoles.Count
        If pOnlyUmriss Then holescount = 0 'nur umriss zeichnen

        'count lines
        ik = _Umriss.LinesCount
        ' An inclined outline with more than two 3D lines is emitted from those lines instead of
        ' the 2D polyline, so the count must follow the same choice the fill loop makes.
        If itIsGeneigt AndAlso ls_outer.Count > 2 Then ik = ls_outer.Count

        For j = 0 To holescount - 1
            hole = CType(_UmrissHoles.Item(j), AS_Hole)
            If hole.IsGeneigt AndAlso hole.NeigungsLines3d.Count > 2 Then
                ' Each polyline writes one vertex per line plus a closing repeat of vertex 0. The
                ' outline's extra vertex is covered because ReDim pData(ik) allocates ik + 1
                ' slots. Example: a 4-line outline and one 4-line hole give ik = 4 + 5 = 9, so
                ' slots 0..9 hold 5 outline and 5 hole vertices.
                ik = ik + hole.NeigungsLines3d.Count + 1 'Startvertex
            Else
                ik = ik + hole.Umriss.LinesCount + 1 'Startvertex
            End If
        Next j

        ReDim pData(ik)

        ' j = 0 is the outline and j = 1..holescount are the holes, each read at list index j - 1.
        For j = 0 To holescount
            Dim im As Integer = j - 1
            If j > 0 Then 'holes
                hole = CType(_UmrissHoles(im), AS_Hole)
                If pUpdateIndexes Then hole.Index = im
                itIsGeneigt = hole.IsGeneigt
                l_outer = hole.Umriss
                ls_outer = hole.NeigungsLines3d
            End If
            isNewStart = True 'start eines teilpolylines

            ' pIsMitNeigung becomes True as soon as any polyline takes this branch, and nothing
            ' inside the loop sets it back to False.
            If itIsGeneigt AndAlso ls_outer.Count > 2 Then
                pIsMitNeigung = True
                If pIsOriginalKoordinaten Then
                    ' Runs Count + 1 times; the last pass reuses entry 0 so the polyline closes.
                    For i = 0 To ls_outer.Count
                        If i = ls_outer.Count Then
                            vt3 = CType(ls_outer(0), AS_ExportBisetVertex3d)
                        Else 'If i <> ls_outer.Count Then
                            vt3 = CType(ls_outer(i), AS_ExportBisetVertex3d)
                        End If

                        inx = vt3.X
                        iny = vt3.Y

                        'limits muessen fuer ueberstehendes immer mitgenommen werden!!!
                        If j = 0 Then 'nur umriss!
                            ' Only the outline widens the limits. Both top and bottom points
                            ' count, because an inclined edge can reach past the top outline.
                            pMinX = Min(pMinX, inx)
                            pMaxX = Max(pMaxX, inx)
                            pMinY = Min(pMinY, iny)
                            pMaxY = Max(pMaxY, iny)
                        End If

                        'alten punkt hinzufuegen
                        l = l + 1
                        If isNewStart Then
                            ' Flags the first vertex of each outline or hole, so a consumer can
                            ' start a new stroke there instead of joining it to the previous
                            ' polyline.
                            pData(l).IsStartVertex = True
                            isNewStart = False
                        Else
                            pData(l).IsStartVertex = False
                        End If
                        pData(l).Color = vt3.Color
                        pData(l).Kenn = vt3.Kenn
                        pData(l).X = inx
                        pData(l).Y = iny
                        pData(l).Z = 0

                        ' Inclined vertices carry their own bottom X/Y, which makes the side face
                        ' slanted; in plate coordinates the bottom sits at Z = -_Staerke.
                        inx = vt3.UntenX
                        iny = vt3.UntenY
                        'limits muessen fuer ueberstehendes immer mitgenommen werden!!!
                        If j = 0 Then 'nur umriss!
                            pMinX = Min(pMinX, inx)
                            pMaxX = Max(pMaxX, inx)
                            pMinY = Min(pMinY, iny)
                            pMaxY = Max(pMaxY, iny)
                        End If
                        pData(l).UntenX = inx
                        pData(l).UntenY = iny
                        pData(l).UntenZ = -_Staerke

                    Next i
                Else 'If pIsOriginalKoordinaten Then
                    For i = 0 To ls_outer.Count
                        If i = ls_outer.Count Then
                            vt3 = CType(ls_outer.Item(0), AS_ExportBisetVertex3d)
                        Else 'If i <> ls_outer.Count Then
                            vt3 = CType(ls_outer.Item(i), AS_ExportBisetVertex3d)
                        End If

                        inx = vt3.X
                        iny = vt3.Y

                        'limits muessen fuer ueberstehendes immer mitgenommen werden!!!
                        If j = 0 Then 'nur umriss!
                            pMinX = Min(pMinX, inx)
                            pMaxX = Max(pMaxX, inx)
                            pMinY = Min(pMinY, iny)
                            pMaxY = Max(pMaxY, iny)
                        End If

                        'alten punkt hinzufuegen
                        l = l + 1
                        If isNewStart Then
                            pData(l).IsStartVertex = True
                            isNewStart = False
                        Else
                            pData(l).IsStartVertex = False
                        End If
                        pData(l).Color = vt3.Color
                        pData(l).Kenn = vt3.Kenn
                        ' Maps plate (x, y) to Origin + x*VektorX + y*VektorY. Example: Origin
                        ' (100,0,0), VektorX (0,1,0), VektorY (-1,0,0) and point (10,5) give
                        ' (95,10,0).
                        pData(l).X = Koordinaten.Origin.X + inx * Koordinaten.VektorX.X + iny * Koordinaten.VektorY.X
                        pData(l).Y = Koordinaten.Origin.Y + inx * Koordinaten.VektorX.Y + iny * Koordinaten.VektorY.Y
                        pData(l).Z = Koordinaten.Origin.Z + inx * Koordinaten.VektorX.Z + iny * Koordinaten.VektorY.Z

                        inx = vt3.UntenX
                        iny = vt3.UntenY
                        'limits muessen fuer ueberstehendes immer mitgenommen werden!!!
                        If j = 0 Then 'nur umriss!
                            pMinX = Min(pMinX, inx)
                            pMaxX = Max(pMaxX, inx)
                            pMinY = Min(pMinY, iny)
                            pMaxY = Max(pMaxY, iny)
                        End If
                        ' The bottom point adds -_Staerke along VektorZ. With _Staerke 19 and
                        ' VektorZ (0,0,1), it lies 19 below the mapped top point in Z.
                        pData(l).UntenX = Koordinaten.Origin.X + inx * Koordinaten.VektorX.X + iny * Koordinaten.VektorY.X + (-_Staerke) * Koordinaten.VektorZ.X
                        pData(l).UntenY = Koordinaten.Origin.Y + inx * Koordinaten.VektorX.Y + iny * Koordinaten.VektorY.Y + (-_Staerke) * Koordinaten.VektorZ.Y
                        pData(l).UntenZ = Koordinaten.Origin.Z + inx * Koordinaten.VektorX.Z + iny * Koordinaten.VektorY.Z + (-_Staerke) * Koordinaten.VektorZ.Z

                    Next i
                End If

            Else 'If itIsGeneigt AndAlso ls_outer.Count > 2 Then

                'gerade flaeche
                If pIsOriginalKoordinaten Then
                    ' Flat polyline: the same closing pass as above, but the bottom point is the
                    ' top point moved straight down by the thickness, which gives vertical sides.
                    For i = 0 To l_outer.LinesCount
                        If i = l_outer.LinesCount Then
                            vt = CType(l_outer.PolylineVertex(0), AS_Vertex2d)
                        Else
                            vt = CType(l_outer.PolylineVertex(i), AS_Vertex2d)
                        End If
                        inx = vt.X
                        iny = vt.Y

                        l = l + 1
                        If isNewStart Then
                            pData(l).IsStartVertex = True
                            isNewStart = False
                        Else
                            pData(l).IsStartVertex = False
                        End If
                        pData(l).Color = vt.Color
                        pData(l).Kenn = vt.Kenn
                        pData(l).X = inx
                        pData(l).Y = iny
                        pData(l).Z = 0
                        pData(l).UntenX = pData(l).X
                        pData(l).UntenY = pData(l).Y
                        pData(l).UntenZ = pData(l).Z + (-_Staerke)
                    Next
                Else
                    For i = 0 To l_outer.LinesCount
                        If i = l_outer.LinesCount Then
                            vt = CType(l_outer.PolylineVertex(0), AS_Vertex2d)
                        Else
                            vt = CType(l_outer.PolylineVertex(i), AS_Vertex2d)
                        End If

                        inx = vt.X
                        iny = vt.Y

                        l = l + 1
                        If isNewStart Then
                            pData(l).IsStartVertex = True
                            isNewStart = False
                        Else
                            pData(l).IsStartVertex = False
                        End If
                        pData(l).Color = vt.Color
                        pData(l).Kenn = vt.Kenn

                        pData(l).X = Koordinaten.Origin.X + inx * Koordinaten.VektorX.X + iny * Koordinaten.VektorY.X
                        pData(l).Y = Koordinaten.Origin.Y + inx * Koordinaten.VektorX.Y + iny * Koordinaten.VektorY.Y
                        pData(l).Z = Koordinaten.Origin.Z + inx * Koordinaten.VektorX.Z + iny * Koordinaten.VektorY.Z
                        ' Straight sides: the bottom is the mapped top point shifted by -_Staerke
                        ' along VektorZ, without reading the 2D vertex again.
                        pData(l).UntenX = pData(l).X + (-_Staerke) * Koordinaten.VektorZ.X
                        pData(l).UntenY = pData(l).Y + (-_Staerke) * Koordinaten.VektorZ.Y
                        pData(l).UntenZ = pData(l).Z + (-_Staerke) * Koordinaten.VektorZ.Z

                    Next
                End If
            End If
        Next j

        ' The returned limits come from _UmfassungsBox and replace whatever values the loops above
        ' accumulated.
        pMaxX = _UmfassungsBox.MaxX
        pMinX = _UmfassungsBox.MinX
        pMaxY = _UmfassungsBox.MaxY
        pMinY = _UmfassungsBox.MinY

        ' _Length and _Width are set as a side effect of this call. Example: MinX 0 and MaxX 600
        ' give _Length 600.
        _Length = pMaxX - pMinX
        _Width = pMaxY - pMinY

        'put Tessilation Rechtecke
        If Not (pIsOriginalKoordinaten) And Not pOnlyUmriss Then
            'oben
            ReDim pDataOben(_TessilationRechteckeOben.Count - 1)
            ' Tessellation rectangles are produced only for mapped, full output; otherwise
            ' pDataOben and pDataUnten stay as the caller passed them. An empty list gives
            ' ReDim(-1), which is an empty array.
            l = -1
            For j = 0 To _TessilationRechteckeOben.Count - 1
                l = l + 1
                'p0
                inx = _TessilationRechteckeOben.Item(j).P0X
                iny = _TessilationRechteckeOben.Item(j).P0Y
                ' Top rectangles lie in the plate's top plane and use the same mapping as the top
                ' polyline points. l and j advance together, so each rectangle keeps its list
                ' position.
                pDataOben(l).P0X = Koordinaten.Origin.X + inx * Koordinaten.VektorX.X + iny * Koordinaten.VektorY.X
                pDataOben(l).P0Y = Koordinaten.Origin.Y + inx * Koordinaten.VektorX.Y + iny * Koordinaten.VektorY.Y
                pDataOben(l).P0Z = Koordinaten.Origin.Z + inx * Koordinaten.VektorX.Z + iny * Koordinaten.VektorY.Z
                'p1
                inx = _TessilationRechteckeOben.Item(j).P1X
                iny = _TessilationRechteckeOben.Item(j).P1Y
                pDataOben(l).P1X = Koordinaten.Origin.X + inx * Koordinaten.VektorX.X + iny * Koordinaten.VektorY.X
                pDataOben(l).P1Y = Koordinaten.Origin.Y + inx * Koordinaten.VektorX.Y + iny * Koordinaten.VektorY.Y
                pDataOben(l).P1Z = Koordinaten.Origin.Z + inx * Koordinaten.VektorX.Z + iny * Koordinaten.VektorY.Z
                'p2
                inx = _TessilationRechteckeOben.Item(j).P2X
                iny = _TessilationRechteckeOben.Item(j).P2Y
                pDataOben(l).P2X = Koordinaten.Origin.X + inx * Koordinaten.VektorX.X + iny * Koordinaten.VektorY.X
                pDataOben(l).P2Y = Koordinaten.Origin.Y + inx * Koordinaten.VektorX.Y + iny * Koordinaten.VektorY.Y
                pDataOben(l).P2Z = Koordinaten.Origin.Z + inx * Koordinaten.VektorX.Z + iny * Koordinaten.VektorY.Z
                'p3
                inx = _TessilationRechteckeOben.Item(j).P3X
                iny = _TessilationRechteckeOben.Item(j).P3Y
                pDataOben(l).P3X = Koordinaten.Origin.X + inx * Koordinaten.VektorX.X + iny * Koordinaten.VektorY.X
                pDataOben(l).P3Y = Koordinaten.Origin.Y + inx * Koordinaten.VektorX.Y + iny * Koordinaten.VektorY.Y
                pDataOben(l).P3Z = Koordinaten.Origin.Z + inx * Koordinaten.VektorX.Z + iny * Koordinaten.VektorY.Z
            Next j

            'unten
            ReDim pDataUnten(_TessilationRechteckeUnten.Count - 1)
            l = -1
            For j = 0 To _TessilationRechteckeUnten.Count - 1
                l = l + 1
                'p0
                inx = _TessilationRechteckeUnten.Item(j).P0X
                iny = _TessilationRechteckeUnten.Item(j).P0Y
                ' Bottom rectangles get the extra -_Staerke along VektorZ so they sit on the
                ' underside.
                pDataUnten(l).P0X = Koordinaten.Origin.X + inx * Koordinaten.VektorX.X + iny * Koordinaten.VektorY.X + (-_Staerke) * Koordinaten.VektorZ.X
                pDataUnten(l).P0Y = Koordinaten.Origin.Y + inx * Koordinaten.VektorX.Y + iny * Koordinaten.VektorY.Y + (-_Staerke) * Koordinaten.VektorZ.Y
                pDataUnten(l).P0Z = Koordinaten.Origin.Z + inx * Koordinaten.VektorX.Z + iny * Koordinaten.VektorY.Z + (-_Staerke) * Koordinaten.VektorZ.Z
                'p1
                inx = _TessilationRechteckeUnten.Item(j).P1X
                iny = _TessilationRechteckeUnten.Item(j).P1Y
                pDataUnten(l).P1X = Koordinaten.Origin.X + inx * Koordinaten.VektorX.X + iny * Koordinaten.VektorY.X + (-_Staerke) * Koordinaten.VektorZ.X
                pDataUnten(l).P1Y = Koordinaten.Origin.Y + inx * Koordinaten.VektorX.Y + iny * Koordinaten.VektorY.Y + (-_Staerke) * Koordinaten.VektorZ.Y
                pDataUnten(l).P1Z = Koordinaten.Origin.Z + inx * Koordinaten.VektorX.Z + iny * Koordinaten.VektorY.Z + (-_Staerke) * Koordinaten.VektorZ.Z
                'p2
                inx = _TessilationRechteckeUnten.Item(j).P2X
                iny = _TessilationRechteckeUnten.Item(j).P2Y
                pDataUnten(l).P2X = Koordinaten.Origin.X + inx * Koordinaten.VektorX.X + iny * Koordinaten.VektorY.X + (-_Staerke) * Koordinaten.VektorZ.X
                pDataUnten(l).P2Y = Koordinaten.Origin.Y + inx * Koordinaten.VektorX.Y + iny * Koordinaten.VektorY.Y + (-_Staerke) * Koordinaten.VektorZ.Y
                pDataUnten(l).P2Z = Koordinaten.Origin.Z + inx * Koordinaten.VektorX.Z + iny * Koordinaten.VektorY.Z + (-_Staerke) * Koordinaten.VektorZ.Z
                'p3
                inx = _TessilationRechteckeUnten.Item(j).P3X
                iny = _TessilationRechteckeUnten.Item(j).P3Y
                pDataUnten(l).P3X = Koordinaten.Origin.X + inx * Koordinaten.VektorX.X + iny * Koordinaten.VektorY.X + (-_Staerke) * Koordinaten.VektorZ.X
                pDataUnten(l).P3Y = Koordinaten.Origin.Y + inx * Koordinaten.VektorX.Y + iny * Koordinaten.VektorY.Y + (-_Staerke) * Koordinaten.VektorZ.Y
                pDataUnten(l).P3Z = Koordinaten.Origin.Z + inx * Koordinaten.VektorX.Z + iny * Koordinaten.VektorY.Z + (-_Staerke) * Koordinaten.VektorZ.Z
            Next j
        End If

        Return True

    End Function


    ''' <summary>
    ''' Collects the faces of all machining features into pData. Each group is tagged with a vertex
    ''' type code (30 poly pockets, 40 millings, 50 rectangular pockets, 60 drillings, 70 saw cuts,
    ''' 80 Zapfen) and a per-feature CNC flag for pCncTyp. Returns False if the outline has fewer
    ''' than three entries. Otherwise it returns True, and when room remains the entry after the
    ''' used range is marked with Kenn = -1000.
    ''' </summary>
    Function GetBearbeitungsLines(ByRef pData() As AS_ExportBisetVertex3d, ByVal pIsOriginalKoordinaten As Boolean, ByVal pUpdateIndexes As Boolean, ByVal pCncTyp As AS_Plate.AS_CncExportType) As Boolean
        Dim l As Integer


        If _Umriss Is Nothing OrElse _Umriss.Count < 3 Then Return False

        Dim pBoh As AS_Bohrung
        Dim anz As Integer
        Dim pKoo As AS_Panel.AS_ExportKoordinatenSystem
        Dim j As Integer
        Dim pTs As AS_FraesLinie
        Dim pCnc As Boolean
        Dim pPt As AS_PolyTasche
        Dim pTasche As AS_RechteckTasche
        Dim pSaege As AS_SaegeSchnitt
        Dim tiefe As Double

        Dim im As Integer
        Dim pZa As AS_Zapfen
        Dim i As Integer
        Dim inx, iny, inz As Double

        'count lines
        anz = 0
        Dim minPoi As Integer
        For minPoi = 0 To _Polytaschen.Count - 1
            pPt = CType(_Polytaschen.Item(minPoi), AS_PolyTasche)
            anz = anz + pPt.Polyline.LinesCount + 1 'Startvertex
        Next minPoi
        For minPoi = 0 To _Fraesungen.Count - 1
            pTs = CType(_Fraesungen.Item(minPoi), AS_FraesLinie)
            anz = anz + pTs.LinesCount + 1 'Startvertex
            ' Each milling also reserves GetFaceDataCount + 9 entries: its face data, a floor face
            ' and eight further entries.
            anz = CInt(anz + (pTs.GetFaceDataCount + 1 + 8)) '1xBodenfläsche + 8bildschirme...
        Next minPoi


        ' Rectangular pockets, saw cuts and Zapfen reserve a fixed five entries each, and
        ' drillings FacesCount + 4. pData is sized only once, here, so these estimates must cover
        ' everything each GetFaces writes.
        anz = anz + _RechteckTaschen.Count * 5

        For minPoi = 0 To _Bohrungen.Count - 1
            pBoh = CType(_Bohrungen.Item(minPoi), AS_Bohrung)
            anz = anz + pBoh.FacesCount + 1 + 3 'Startvertex + kreispol + 3 bildschirme..
        Next minPoi

        anz = anz + _Saegeschnitte.Count * 5

        'pData Zapfen
        anz = anz + _Zapfen.Count * 5

        j = 0
        'Striche
        ReDim pData(anz)
        ' l is passed to every GetFaces as the write position. The transform loop covers 0..l and
        ' the terminator goes to l + 1, so both depend on the value the GetFaces calls leave in l.
        l = 0
        pCnc = False
        ' j carries the vertex type code for the first two groups; the later groups pass their
        ' codes as literals.
        j = 30      'taschen as VertexType=30

        For minPoi = 0 To _Polytaschen.Count - 1
            pPt = CType(_Polytaschen.Item(minPoi), AS_PolyTasche)
            ' With pUpdateIndexes, each feature's Index is set to its position in its list, here
            ' and in the loops below, so the stored index matches the minPoi or im passed to
            ' GetFaces.
            If pUpdateIndexes Then pPt.Index = minPoi
            pKoo = GetKoordinatenPolyTasche(pPt)

            tiefe = pPt.Tiefe
            ' A through-milled pocket on a plane that is not a side plane is cut to the full plate
            ' thickness instead of its stored depth.
            If pPt.IsMillThrough AndAlso Not (pPt.Ebene.IsSeitlich) Then tiefe = _Staerke

            ' The second argument, False, is the bottom-side flag named in the trailing comment;
            ' every feature group passes False here.
            pCnc = pPt.Ebene.CncEnabled(pCncTyp, False, _Staerke, _UmfassungsBox) 'bool pIsBodenSeite, double pPlattenstaerke, AS_BoundingBox2d PlattenUmriss)

            ' Pockets pass their depth, WinkelVektor and Neigung explicitly, while the other
            ' groups pass _Staerke instead.
            pPt.Polyline.GetFaces(l, j, minPoi, tiefe, pKoo, pData, pPt.WinkelVektor, pPt.Neigung, pCnc)

        Next minPoi

        j = 40      'Fraesung as VertexType=40
        For minPoi = 0 To _Fraesungen.Count - 1
            pTs = CType(_Fraesungen.Item(minPoi), AS_FraesLinie)
            If pUpdateIndexes Then pTs.Index = minPoi
            pKoo = GetKoordinatenFraesung(pTs)

            pCnc = pTs.Ebene.CncEnabled(pCncTyp, False, _Staerke, _UmfassungsBox) 'bool pIsBodenSeite, double pPlattenstaerke, AS_BoundingBox2d PlattenUmriss)

            pTs.GetFaces(l, j, minPoi, pKoo, pData, _Staerke, pCnc)

        Next minPoi

        'rechteck

        For minPoi = 0 To _RechteckTaschen.Count - 1
            pTasche = CType(_RechteckTaschen.Item(minPoi), AS_RechteckTasche)
            If pUpdateIndexes Then pTasche.Index = minPoi
            pKoo = GetKoordinatenRechteckTasche(pTasche)

            'nur obere und untere Flächen ans Cnc schicken
            pCnc = False
            ' Falz types choose CNC output by face. PostT, PostQ1, PostQ2 and PostV go only to a
            ' PostTop export, and PostB, PostH1, PostH2 and PostKR only to PostBottom. All other
            ' types ask their plane, as the other features do.
            Select Case pTasche.GetFalzType
                Case AS_RechteckTasche.AS_FalzTyp.PostT, AS_RechteckTasche.AS_FalzTyp.PostQ1, AS_RechteckTasche.AS_FalzTyp.PostQ2, AS_RechteckTasche.AS_FalzTyp.PostV
                    If pCncTyp = AS_Plate.AS_CncExportType.PostTop Then pCnc = True
                Case AS_RechteckTasche.AS_FalzTyp.PostB, AS_RechteckTasche.AS_FalzTyp.PostH1, AS_RechteckTasche.AS_FalzTyp.PostH2, AS_RechteckTasche.AS_FalzTyp.PostKR
                    If pCncTyp = AS_Plate.AS_CncExportType.PostBottom Then pCnc = True
                Case Else
                    pCnc = pTasche.Ebene.CncEnabled(pCncTyp, False, _Staerke, _UmfassungsBox) 'bool pIsBodenSeite, double pPlattenstaerke, AS_BoundingBox2d PlattenUmriss)
            End Select

            pTasche.GetFaces(l, 50, minPoi, pKoo, _Staerke, pData, pCnc)

        Next minPoi

        For minPoi = 0 To _Bohrungen.Count - 1 'alle Bohrungen

            pBoh = CType(_Bohrungen.Item(minPoi), AS_Bohrung)
            If pUpdateIndexes Then pBoh.Index = minPoi

            'Bohrung in?
            pCnc = pBoh.Ebene.CncEnabled(pCncTyp, False, _Staerke, _UmfassungsBox) 'bool pIsBodenSeite, double pPlattenstaerke, AS_BoundingBox2d PlattenUmriss)

            pKoo = GetKoordinatenBohrung(pBoh)


            pBoh.GetFaces(l, 60, minPoi, pKoo, _Staerke, pData, pCnc)
        Next minPoi

        'Sägeschnitte
        For im = 0 To _Saegeschnitte.Count - 1
            pSaege = CType(_Saegeschnitte.Item(im), AS_SaegeSchnitt)
            If pUpdateIndexes Then pSaege.Index = im

            pCnc = pSaege.Ebene.CncEnabled(pCncTyp, False, _Staerke, _UmfassungsBox) 'bool pIsBodenSeite, double pPlattenstaerke, AS_BoundingBox2d PlattenUmriss)

            pKoo = GetKoordinatenSaegeschnitt(pSaege)


            pSaege.GetFaces(l, 70, im, pKoo, _Staerke, pData, pCnc)
        Next im

        'Zapfen
        For im = 0 To _Zapfen.Count - 1
            pZa = CType(_Zapfen.Item(im), AS_Zapfen)
            If pUpdateIndexes Then pZa.Index = im
            pCnc = pZa.Ebene.CncEnabled(pCncTyp, False, _Staerke, _UmfassungsBox) 'bool pIsBodenSeite, double pPlattenstaerke, AS_BoundingBox2d PlattenUmriss)

            pKoo = GetKoordinatenZapfen(pZa)

            pZa.GetFaces(l, 80, im, pKoo, _Staerke, pData, pCnc)
        Next im

        '****************************************************
        If pIsOriginalKoordinaten Then
            ' Replaces every filled top and bottom point with Mathe.TransformBy results.
            ' TransformBy is called once per axis with Koordinaten.Origin and that axis vector,
            ' and the new X, Y and Z come from VektorX, VektorY and VektorZ in turn.
            For i = 0 To l
                'obere und untere Punkte in 3D umrechnen:
                inx = Mathe.TransformBy(New AS_Point3d(Koordinaten.Origin.X, Koordinaten.Origin.Y, Koordinaten.Origin.Z), New AS_Vector3d(Koordinaten.VektorX.X, Koordinaten.VektorX.Y, Koordinaten.VektorX.Z), New AS_Point3d(pData(i).X, pData(i).Y, pData(i).Z))
                iny = Mathe.TransformBy(New AS_Point3d(Koordinaten.Origin.X, Koordinaten.Origin.Y, Koordinaten.Origin.Z), New AS_Vector3d(Koordinaten.VektorY.X, Koordinaten.VektorY.Y, Koordinaten.VektorY.Z), New AS_Point3d(pData(i).X, pData(i).Y, pData(i).Z))
                inz = Mathe.TransformBy(New AS_Point3d(Koordinaten.Origin.X, Koordinaten.Origin.Y, Koordinaten.Origin.Z), New AS_Vector3d(Koordinaten.VektorZ.X, Koordinaten.VektorZ.Y, Koordinaten.VektorZ.Z), New AS_Point3d(pData(i).X, pData(i).Y, pData(i).Z))
                ' All three results are computed from the old point before any coordinate is
                ' overwritten; writing X first would change the input of the Y and Z calls.
                pData(i).X = inx
                pData(i).Y = iny
                pData(i).Z = inz

                inx = Mathe.TransformBy(New AS_Point3d(Koordinaten.Origin.X, Koordinaten.Origin.Y, Koordinaten.Origin.Z), New AS_Vector3d(Koordinaten.VektorX.X, Koordinaten.VektorX.Y, Koordinaten.VektorX.Z), New AS_Point3d(pData(i).UntenX, pData(i).UntenY, pData(i).UntenZ))
                iny = Mathe.TransformBy(New AS_Point3d(Koordinaten.Origin.X, Koordinaten.Origin.Y, Koordinaten.Origin.Z), New AS_Vector3d(Koordinaten.VektorY.X, Koordinaten.VektorY.Y, Koordinaten.VektorY.Z), New AS_Point3d(pData(i).UntenX, pData(i).UntenY, pData(i).UntenZ))
                inz = Mathe.TransformBy(New AS_Point3d(Koordinaten.Origin.X, Koordinaten.Origin.Y, Koordinaten.Origin.Z), New AS_Vector3d(Koordinaten.VektorZ.X, Koordinaten.VektorZ.Y, Koordinaten.VektorZ.Z), New AS_Point3d(pData(i).UntenX, pData(i).UntenY, pData(i).UntenZ))
                pData(i).UntenX = inx
                pData(i).UntenY = iny
                pData(i).UntenZ = inz
            Next i
        End If

        ' Kenn = -1000 marks the first unused slot, so readers can stop before the leftover
        ' entries of the over-sized array. When l is already the last index, there is no room and
        ' no marker is written.
        If UBound(pData) > l Then pData(l + 1).Kenn = -1000
        Return True
    End Function

    ''' <summary>
    ''' Always stores the new thickness, but rebuilds the inclined outline through SetIsGeneigt only
    ''' when the value differs by more than AS_Static.IdentischToleranz. A change within that
    ''' tolerance keeps the existing inclination lines that GetPolygonLines reads for bottom points.
    ''' </summary>
    Sub SetStaerke(ByVal pStaerke As Double)

        Dim changed As Boolean = False
        If Math.Abs(pStaerke - _Staerke) > AS_Static.IdentischToleranz Then changed = True
        _Staerke = pStaerke
        If changed Then
            SetIsGeneigt(_Umriss, _IsGeneigt, _NeigungsLines3d)
        End If
    End Sub

#End Region

End Class
