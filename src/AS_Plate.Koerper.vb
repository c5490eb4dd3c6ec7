' Builds a plate's 3D geometry from its 2D outer outline and hole outlines: a face list for the
' solid body, the bounding boxes, and edge lines passed to the OpenGL drawing routine. Each local
' point (x, y) goes to world space as Koordinaten.Origin + x·VektorX + y·VektorY, and its bottom
' copy is moved by -_Staerke along VektorZ. An outline counts as inclined when IsGeneigt is set
' and its 3D inclination list has more than two points; its top and bottom points then come
' separately from X/Y and UntenX/UntenY. Otherwise the bottom point has the same local X/Y as the
' top. Both methods handle the outer outline first, at index 0, and then each entry of
' _UmrissHoles in order.
Imports Tao.OpenGl
Imports System.Math

Partial Public Class AS_Plate

    Inherits AS_Object3D

    ''' <summary>
    ''' Liefert die Facetten des Bodys.
    ''' Zuerst Oberseite, dann Unterseite
    ''' Es folgen die Seitenflächen von Außenumriss und Löchern
    ''' z.Z. keine Abfasungen berücksichtigt
    ''' </summary>
    Public Function CreateBodyFaces() As ArrayList
        ' Result order: top face at index 0, bottom face at index 1, then one quad per outline
        ' edge, outer outline first, then the holes. If there is no outline, or it has fewer than
        ' 2 lines, the list is returned empty.
        Dim xFaces As New ArrayList
        If Not ((_Umriss IsNot Nothing) AndAlso _Umriss.LinesCount >= 2) Then
            Return xFaces
        End If
        Dim xVertex As AS_Vertex2d
        Dim xVertexExp As AS_Panel.AS_ExportBisetVertex3d
        Dim xX As Double
        Dim xY As Double
        ' Variables ending in 1 hold the current vertex in world coordinates and those ending in 0
        ' hold the previous one. Each side quad spans from the previous vertex to the current one.
        Dim xUnteneW1 As Double
        Dim xObeneW1 As Double
        Dim xUntenN1 As Double
        Dim xUntenW1 As Double
        Dim xObenN1 As Double
        Dim xObenW1 As Double
        Dim xUnteneW0 As Double
        Dim xObeneW0 As Double
        Dim xUntenN0 As Double
        Dim xUntenW0 As Double
        Dim xObenN0 As Double
        Dim xObenW0 As Double
        Dim xIstGeneigt As Boolean
        Dim xUmriss As AS_BisetPolyline
        Dim xNeigungUmriss3d As ArrayList
        Dim xHole As AS_Hole = Nothing
        Dim xIsHole As Boolean = False
        'Oberseite und Unterseite:
        Dim xSeiteVorne As New AS_Face_vi(New AS_Vector3d(Koordinaten.VektorZ.X, Koordinaten.VektorZ.Y, Koordinaten.VektorZ.Z), AS_Face_vi.Typ.Subject, 0)
        ' Top and bottom both start with the normal VektorZ. The bottom one is flipped at the end.
        ' Their indices 0 and 1 match their final positions in the list.
        Dim xSeiteHinten As New AS_Face_vi(New AS_Vector3d(Koordinaten.VektorZ.X, Koordinaten.VektorZ.Y, Koordinaten.VektorZ.Z), AS_Face_vi.Typ.Subject, 1)
        ' Starts at 1 and is incremented before each use, so the side faces are numbered 2, 3, 4,
        ' … and never collide with the top and bottom indices.
        Dim xGesInd As Integer = 1
        'Seitenflächen der Umrisse:
        For xUmrissIndex As Integer = 0 To _UmrissHoles.Count
            'zunächst Seitenflächen in Konturebene erzeugen und anschließend parallel verschieben:

            If xUmrissIndex > 0 Then
                ' Holes are offset by one because loop index 0 is the outer outline. The loop runs
                ' to _UmrissHoles.Count inclusive, so it visits Count + 1 outlines.
                xHole = CType(_UmrissHoles(xUmrissIndex - 1), AS_Hole)
                xIstGeneigt = xHole.IsGeneigt
                xUmriss = xHole.Umriss
                xNeigungUmriss3d = xHole.NeigungsLines3d
            Else
                xIstGeneigt = _IsGeneigt
                xUmriss = _Umriss
                xNeigungUmriss3d = _NeigungsLines3d
            End If
            xIsHole = True
            ' The inclined path needs at least three 3D points. With fewer, the plain polyline is
            ' used and the walls come out perpendicular to the plate.
            If xIstGeneigt AndAlso xNeigungUmriss3d.Count > 2 Then
                ' Runs one step past the last point, and at i = Count it reads point 0 again,
                ' which produces the closing edge. For example, 4 points give i = 0..4 and quads
                ' at i = 1..4, so there are 4 side faces.
                For i As Integer = 0 To xNeigungUmriss3d.Count
                    If i = xNeigungUmriss3d.Count Then
                        xVertexExp = CType(xNeigungUmriss3d(0), AS_Panel.AS_ExportBisetVertex3d)
                    Else
                        xVertexExp = CType(xNeigungUmriss3d(i), AS_Panel.AS_ExportBisetVertex3d)
                    End If

                    If i = 0 Then
                        If xUmrissIndex > 0 Then
                            ' For every hole, a new ring is opened in both the top and bottom
                            ' faces before its first vertex, so each hole contour stays separate
                            ' from the outer ring, which fills the initial polygon.
                            xSeiteVorne.AddPoylgon(True)
                            xSeiteHinten.AddPoylgon(True)
                        End If
                    End If
                    With xVertexExp
                        xX = .X
                        xY = .Y
                    End With
                    ' Top point: local X/Y mapped into the plate plane without any Z offset.
                    xObeneW1 = Koordinaten.Origin.X + xX * Koordinaten.VektorX.X + xY * Koordinaten.VektorY.X
                    xObenN1 = Koordinaten.Origin.Y + xX * Koordinaten.VektorX.Y + xY * Koordinaten.VektorY.Y
                    xObenW1 = Koordinaten.Origin.Z + xX * Koordinaten.VektorX.Z + xY * Koordinaten.VektorY.Z

                    With xVertexExp
                        xX = .UntenX
                        xY = .UntenY
                    End With
                    ' Bottom point: uses the separate UntenX/UntenY so an inclined edge can lean,
                    ' then moves by the thickness along -VektorZ.
                    xUnteneW1 = Koordinaten.Origin.X + xX * Koordinaten.VektorX.X + xY * Koordinaten.VektorY.X + (-_Staerke) * Koordinaten.VektorZ.X
                    xUntenN1 = Koordinaten.Origin.Y + xX * Koordinaten.VektorX.Y + xY * Koordinaten.VektorY.Y + (-_Staerke) * Koordinaten.VektorZ.Y
                    xUntenW1 = Koordinaten.Origin.Z + xX * Koordinaten.VektorX.Z + xY * Koordinaten.VektorY.Z + (-_Staerke) * Koordinaten.VektorZ.Z
                    ' The repeated first point at i = Count is left out of the top and bottom
                    ' polygons, so each vertex appears there exactly once.
                    If i < xNeigungUmriss3d.Count Then
                        xSeiteVorne.Add(xObeneW1, xObenN1, xObenW1)
                        xSeiteHinten.Add(xUnteneW1, xUntenN1, xUntenW1)
                    End If
                    ' At i = 0 the "previous" values are not yet set for this outline, so quads
                    ' start at i = 1. Point order is previous top, previous bottom, current
                    ' bottom, current top, which keeps the winding consistent along the contour.
                    ' UpdateOrigVektor is called only after all four points are in.
                    If i > 0 Then
                        xGesInd += 1
                        Dim xFace As AS_Face_vi = New AS_Face_vi(New AS_Vector3d(Koordinaten.VektorZ.X, Koordinaten.VektorZ.Y, Koordinaten.VektorZ.Z), AS_Face_vi.Typ.Subject, xGesInd)
                        xFace.Add(xObeneW0, xObenN0, xObenW0)
                        xFace.Add(xUnteneW0, xUntenN0, xUntenW0)
                        xFace.Add(xUnteneW1, xUntenN1, xUntenW1)
                        xFace.Add(xObeneW1, xObenN1, xObenW1)
                        xFace.UpdateOrigVektor()
                        xFaces.Add(xFace)
                    End If
                    ' The current point becomes the previous one for the next step. This must run
                    ' after the quad is built.
                    xObeneW0 = xObeneW1
                    xObenN0 = xObenN1
                    xObenW0 = xObenW1

                    xUnteneW0 = xUnteneW1
                    xUntenN0 = xUntenN1
                    xUntenW0 = xUntenW1
                Next
            Else
                ' Straight-walled path: LinesCount is used as the number of vertices of the closed
                ' polyline, and vertex 0 is read again at the end to close it.
                For i As Integer = 0 To xUmriss.LinesCount
                    If i = xUmriss.LinesCount Then
                        xVertex = CType(xUmriss.PolylineVertex(0), AS_Vertex2d)
                    Else
                        xVertex = CType(xUmriss.PolylineVertex(i), AS_Vertex2d)
                    End If
                    If i = 0 Then
                        If xUmrissIndex > 0 Then
                            xSeiteVorne.AddPoylgon(True)
                            xSeiteHinten.AddPoylgon(True)
                        End If
                    End If
                    With xVertex
                        xX = .X
                        xY = .Y
                    End With
                    xObeneW1 = Koordinaten.Origin.X + xX * Koordinaten.VektorX.X + xY * Koordinaten.VektorY.X
                    xObenN1 = Koordinaten.Origin.Y + xX * Koordinaten.VektorX.Y + xY * Koordinaten.VektorY.Y
                    xObenW1 = Koordinaten.Origin.Z + xX * Koordinaten.VektorX.Z + xY * Koordinaten.VektorY.Z

                    ' Same local X/Y as the top, so the only difference is the -_Staerke shift
                    ' along VektorZ.
                    xUnteneW1 = Koordinaten.Origin.X + xX * Koordinaten.VektorX.X + xY * Koordinaten.VektorY.X + (-_Staerke) * Koordinaten.VektorZ.X
                    xUntenN1 = Koordinaten.Origin.Y + xX * Koordinaten.VektorX.Y + xY * Koordinaten.VektorY.Y + (-_Staerke) * Koordinaten.VektorZ.Y
                    xUntenW1 = Koordinaten.Origin.Z + xX * Koordinaten.VektorX.Z + xY * Koordinaten.VektorY.Z + (-_Staerke) * Koordinaten.VektorZ.Z
                    If i < xUmriss.LinesCount Then
                        xSeiteVorne.Add(xObeneW1, xObenN1, xObenW1)
                        xSeiteHinten.Add(xUnteneW1, xUntenN1, xUntenW1)
                    End If

                    If i > 0 Then
                        xGesInd += 1
                        Dim xFace As AS_Face_vi = New AS_Face_vi(New AS_Vector3d(Koordinaten.VektorZ.X, Koordinaten.VektorZ.Y, Koordinaten.VektorZ.Z), AS_Face_vi.Typ.Subject, xGesInd)
                        xFace.Add(xObeneW0, xObenN0, xObenW0)
                        xFace.Add(xUnteneW0, xUntenN0, xUntenW0)
                        xFace.Add(xUnteneW1, xUntenN1, xUntenW1)
                        xFace.Add(xObeneW1, xObenN1, xObenW1)
                        xFace.UpdateOrigVektor()
                        xFaces.Add(xFace)
                    End If
                    xObeneW0 = xObeneW1
                    xObenN0 = xObenN1
                    xObenW0 = xObenW1

                    xUnteneW0 = xUnteneW1
                    xUntenN0 = xUntenN1
                    xUntenW0 = xUntenW1
                Next
            End If
        Next
        'Verbindungsflächen als Rundungen
        If xFaces.Count > 1 Then
            ' At this point xFaces holds only side quads. Each is checked against its predecessor
            ' in list order, across outer outline and holes alike, and the last face serves as the
            ' predecessor of the first. The normal indices 0 and 2 are passed unchanged on every
            ' call.
            Dim xFace0 As AS_Face_vi = CType(xFaces(xFaces.Count - 1), AS_Face_vi)
            Dim xNormalenIndex0 As Integer = 0
            Dim xNormalenIndex1 As Integer = 2
            For i As Integer = 0 To xFaces.Count - 1
                Dim xFace1 As AS_Face_vi = CType(xFaces(i), AS_Face_vi)
                xFace1.CheckRoundedEdges(xFace0, xNormalenIndex0, xNormalenIndex1)
                xFace0 = xFace1
            Next
        End If
        'Unterseite:
        With xSeiteHinten
            ' The bottom normal is set to -VektorZ so that it faces away from the top.
            .SetOrigVektor(-Koordinaten.VektorZ.X, -Koordinaten.VektorZ.Y, -Koordinaten.VektorZ.Z)
            ' The bottom is inserted at 0 and the top is then inserted at 0 before it, giving top
            ' at index 0 and bottom at index 1. This is done after the rounding loop so that loop
            ' sees side faces only.
            xFaces.Insert(0, xSeiteHinten)
        End With
        'Seite vorne
        With xSeiteVorne
            .SetOrigVektor(Koordinaten.VektorZ.X, Koordinaten.VektorZ.Y, Koordinaten.VektorZ.Z)
            xFaces.Insert(0, xSeiteVorne)
        End With
        Return xFaces
    End Function

    ''' <summary>
    ''' Recomputes BoundingBox from the 3D points returned by GetPolygonLines, covering both top and
    ''' bottom coordinates, and BoundingBox2d from the 2D extents. If the call returns False or
    ''' yields no points, both boxes keep their previous values.
    ''' </summary>
    Public Sub UpdateBoundingBox()
        Dim xMinX As Double
        Dim xMinY As Double
        Dim xMaxX As Double
        Dim xMaxY As Double
        Dim xPunkte() As AS_Panel.AS_ExportBisetVertex3d = Nothing
        xMinX = 0.0
        xMinY = 0.0
        xMaxX = 0.0
        xMaxY = 0.0
        ' Note the argument order MinY, MinX, MaxY, MaxX. These four values are the ones later
        ' passed, in min/max order, to BoundingBox2d.
        If GetPolygonLines(xPunkte, Nothing, Nothing, 0, xMinY, xMinX, xMaxY, xMaxX, False, False, False, False) Then
            If Not xPunkte Is Nothing Then
                ' The first point seeds all six extents, so the box does not include the 0.0 start
                ' values unless a point actually lies there.
                Dim xIsFirst As Boolean = False
                Dim xBBMaxX As Double = 0.0
                Dim xBBMinX As Double = 0.0
                Dim xBBMaxY As Double = 0.0
                Dim xBBMinY As Double = 0.0
                Dim xBBMaxZ As Double = 0.0
                Dim xBBMinZ As Double = 0.0
                For i As Integer = 0 To UBound(xPunkte) - 1
                    If Not xIsFirst Then
                        xIsFirst = True
                        xBBMaxX = xPunkte(i).X
                        xBBMinX = xPunkte(i).X
                        xBBMaxY = xPunkte(i).Y
                        xBBMinY = xPunkte(i).Y
                        xBBMaxZ = xPunkte(i).Z
                        xBBMinZ = xPunkte(i).Z
                    Else
                        xBBMaxX = Max(xBBMaxX, xPunkte(i).X)
                        xBBMinX = Min(xBBMinX, xPunkte(i).X)
                        xBBMaxY = Max(xBBMaxY, xPunkte(i).Y)
                        xBBMinY = Min(xBBMinY, xPunkte(i).Y)
                        xBBMaxZ = Max(xBBMaxZ, xPunkte(i).Z)
                        xBBMinZ = Min(xBBMinZ, xPunkte(i).Z)
                    End If
                    ' The bottom coordinates of every point are folded in each iteration, so the
                    ' box covers both faces, including the horizontal offset of inclined edges.
                    xBBMaxX = Max(xBBMaxX, xPunkte(i).UntenX)
                    xBBMinX = Min(xBBMinX, xPunkte(i).UntenX)
                    xBBMaxY = Max(xBBMaxY, xPunkte(i).UntenY)
                    xBBMinY = Min(xBBMinY, xPunkte(i).UntenY)
                    xBBMaxZ = Max(xBBMaxZ, xPunkte(i).UntenZ)
                    xBBMinZ = Min(xBBMinZ, xPunkte(i).UntenZ)
                Next
                ' AS_BoundingBox takes max then min for each axis, in X, Y, Z order.
                BoundingBox = New AS_BoundingBox(xBBMaxX, xBBMinX, _
                                                 xBBMaxY, xBBMinY, _
                                                 xBBMaxZ, xBBMinZ)
                BoundingBox2d = New AS_BoundingBox2d(xMinX, xMinY, xMaxX, xMaxY)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Ausgabe von Umriss einschl. Löchern
    ''' </summary>
    Public Sub AddTo_glDrawLines(ByVal pEntityIndex As Integer, ByVal pUpdateModel As Boolean)
        ' Draws each outline (outer, then holes) through glDrawLines as top/bottom point pairs. If
        ' pUpdateModel is set, it also rebuilds BoundingBox from the local extents. The flags
        ' below are set False here, so the world-coordinate branches are taken, every hole is
        ' drawn, and hole Index values are not written.
        Dim xIsOnlyBoundary As Boolean = False
        Dim xLokaleKoordinaten As Boolean
        Dim xWithCanal As Boolean = False
        xLokaleKoordinaten = False
        Dim xAddLineDirectionInfo As Boolean = False
        Dim xAnzUmrisse As Integer
        ' Requires more than two lines, a stricter limit than CreateBodyFaces. Otherwise nothing
        ' is drawn and the box is left as it was.
        If (_Umriss IsNot Nothing) AndAlso _Umriss.LinesCount > 2 Then
            xAnzUmrisse = 1
        Else
            xAnzUmrisse = 0
        End If
        If xAnzUmrisse > 0 Then
            Dim xIndex As Integer = -1
            Dim xX As Double = 0.0
            Dim xY As Double = 0.0
            ' Local extents start from the outline's own min/max. With pUpdateModel, the inclined
            ' points of the outer outline can widen them.
            Dim W1 As Double = _Umriss.MinX
            Dim W2 As Double = _Umriss.MaxX
            Dim N1 As Double = _Umriss.MinY
            Dim N2 As Double = _Umriss.MaxY
            Dim xAnzLinesHoles As Integer
            xAnzLinesHoles = _UmrissHoles.Count
            Dim xIstGeneigt As Boolean = _IsGeneigt
            Dim xUmriss As AS_BisetPolyline = _Umriss
            Dim xNeigungUmriss3d As ArrayList = _NeigungsLines3d
            Dim xHole As AS_Hole = Nothing
            Dim xIsHole As Boolean = False
            Dim xAnzLines As Integer = _UmrissHoles.Count
            Dim xUnten As Integer = 0
            Dim xDrawAsHole As Boolean = False
            Dim xUnten2 As Boolean = False
            If xWithCanal Then
                xAnzLines = 0
            End If
            Dim xRed As Byte = 0
            Dim xGreen As Byte = 0
            Dim xBlue As Byte = 0
            Dim xLinesCount As Integer
            Dim xVertex As AS_Vertex2d
            Dim xVertexExp As AS_Panel.AS_ExportBisetVertex3d
            ' The line color of the model-space entity with this ID is split into its RGB bytes
            ' for drawing.
            Mathe.GetRGB(AS_ModelSpace.Entities(ID).LineQbColor, xRed, xGreen, xBlue)
            Dim xAlpha As Byte = 230    'bestimmt Transparenz; Wert < 110 unübersichtlich, Wert > 220 nahezu undurchlässig
            Dim xObeneW1 As Double
            Dim xObenN1 As Double
            Dim xUnteneW1 As Double
            Dim xUntenN1 As Double
            Dim xObenW1 As Double
            Dim xUntenW1 As Double
            xLinesCount = _Umriss.LinesCount
            If xIstGeneigt AndAlso xNeigungUmriss3d.Count > 2 Then
                xLinesCount = xNeigungUmriss3d.Count
            End If
            For xNeigungIndex As Integer = 0 To xAnzLines - 1
                xHole = CType(_UmrissHoles(xNeigungIndex), AS_Hole)
                If xHole.IsGeneigt AndAlso xHole.NeigungsLines3d.Count > 2 Then
                    xLinesCount += xHole.NeigungsLines3d.Count + 1
                Else
                    xLinesCount += xHole.Umriss.LinesCount + 1
                End If
            Next
            ' Index 0 draws the outer outline. From index 1 onward, xDrawAsHole stays True for all
            ' remaining outlines.
            For xUmrissIndex As Integer = 0 To xAnzLines
                If xUmrissIndex > 0 Then
                    xDrawAsHole = True
                    xHole = CType(_UmrissHoles(xUmrissIndex - 1), AS_Hole)
                    If xAddLineDirectionInfo Then
                        xHole.Index = xUmrissIndex - 1
                    End If
                    xIstGeneigt = xHole.IsGeneigt
                    xUmriss = xHole.Umriss
                    xNeigungUmriss3d = xHole.NeigungsLines3d
                Else
                    xIstGeneigt = _IsGeneigt
                    xUmriss = _Umriss
                    xNeigungUmriss3d = _NeigungsLines3d
                End If
                xIsHole = True
                If xIstGeneigt AndAlso xNeigungUmriss3d.Count > 2 Then
                    xIsOnlyBoundary = True
                    If xLokaleKoordinaten Then
                        Dim xAnzBoundaries(xNeigungUmriss3d.Count) As AS_Panel.AS_ExportBisetVertex3d
                        For i As Integer = 0 To xNeigungUmriss3d.Count
                            If i = xNeigungUmriss3d.Count Then
                                xVertexExp = CType(xNeigungUmriss3d(0), AS_Panel.AS_ExportBisetVertex3d)
                            Else
                                xVertexExp = CType(xNeigungUmriss3d(i), AS_Panel.AS_ExportBisetVertex3d)
                            End If

                            With xVertexExp
                                xX = .X
                                xY = .Y
                            End With
                            If xUmrissIndex = 0 AndAlso pUpdateModel Then
                                W1 = Min(W1, xX)
                                W2 = Max(W2, xX)
                                N1 = Min(N1, xY)
                                N2 = Max(N2, xY)
                            End If
                            xAnzBoundaries(xIndex).Color = xVertexExp.Color
                            xAnzBoundaries(xIndex).Kenn = xVertexExp.Kenn
                            xAnzBoundaries(xIndex).X = xX
                            xAnzBoundaries(xIndex).Y = xY
                            xAnzBoundaries(xIndex).Z = 0
                            With xVertexExp
                                xX = .UntenX
                                xY = .UntenY
                            End With
                            If xUmrissIndex = 0 AndAlso pUpdateModel Then
                                W1 = Min(W1, xX)
                                W2 = Max(W2, xX)
                                N1 = Min(N1, xY)
                                N2 = Max(N2, xY)
                            End If
                            xAnzBoundaries(xIndex).UntenX = xX
                            xAnzBoundaries(xIndex).UntenY = xY
                            xAnzBoundaries(xIndex).UntenZ = -_Staerke
                        Next
                        glDrawLines(xAnzBoundaries, xUmriss.LinesCount, xDrawAsHole, xRed, xGreen, xBlue, xAlpha, TextureIndex, Red, Green, Blue)
                    Else
                        ' Size Count + 1 because the first point is repeated at the end to close
                        ' the loop. xIndex is reset for each outline, so every array is filled
                        ' from 0.
                        Dim xAnzBoundaries(xNeigungUmriss3d.Count) As AS_Panel.AS_ExportBisetVertex3d
                        xIndex = -1
                        For i As Integer = 0 To xNeigungUmriss3d.Count
                            xIndex += 1
                            If i = xNeigungUmriss3d.Count Then
                                xVertexExp = CType(xNeigungUmriss3d(0), AS_Panel.AS_ExportBisetVertex3d)
                            Else
                                xVertexExp = CType(xNeigungUmriss3d(i), AS_Panel.AS_ExportBisetVertex3d)
                            End If

                            With xVertexExp
                                xX = .X
                                xY = .Y
                            End With
                            ' Only the outer outline (index 0) widens the extents, and both its
                            ' top and its bottom X/Y are included, because an inclined edge can
                            ' reach past the top outline.
                            If xUmrissIndex = 0 AndAlso pUpdateModel Then
                                W1 = Min(W1, xX)
                                W2 = Max(W2, xX)
                                N1 = Min(N1, xY)
                                N2 = Max(N2, xY)
                            End If
                            xAnzBoundaries(xIndex).Color = xVertexExp.Color
                            xAnzBoundaries(xIndex).Kenn = xVertexExp.Kenn
                            ' The top point is mapped into world coordinates in the same way as in
                            ' CreateBodyFaces.
                            xAnzBoundaries(xIndex).X = Koordinaten.Origin.X + xX * Koordinaten.VektorX.X + xY * Koordinaten.VektorY.X
                            xAnzBoundaries(xIndex).Y = Koordinaten.Origin.Y + xX * Koordinaten.VektorX.Y + xY * Koordinaten.VektorY.Y
                            xAnzBoundaries(xIndex).Z = Koordinaten.Origin.Z + xX * Koordinaten.VektorX.Z + xY * Koordinaten.VektorY.Z
                            With xVertexExp
                                xX = .UntenX
                                xY = .UntenY
                            End With
                            If xUmrissIndex = 0 AndAlso pUpdateModel Then
                                W1 = Min(W1, xX)
                                W2 = Max(W2, xX)
                                N1 = Min(N1, xY)
                                N2 = Max(N2, xY)
                            End If
                            ' The bottom point uses UntenX/UntenY and is then shifted by -_Staerke
                            ' along VektorZ.
                            xAnzBoundaries(xIndex).UntenX = Koordinaten.Origin.X + xX * Koordinaten.VektorX.X + xY * Koordinaten.VektorY.X + (-_Staerke) * Koordinaten.VektorZ.X
                            xAnzBoundaries(xIndex).UntenY = Koordinaten.Origin.Y + xX * Koordinaten.VektorX.Y + xY * Koordinaten.VektorY.Y + (-_Staerke) * Koordinaten.VektorZ.Y
                            xAnzBoundaries(xIndex).UntenZ = Koordinaten.Origin.Z + xX * Koordinaten.VektorX.Z + xY * Koordinaten.VektorY.Z + (-_Staerke) * Koordinaten.VektorZ.Z

                        Next
                        glDrawLines(xAnzBoundaries, xUmriss.LinesCount, xDrawAsHole, xRed, xGreen, xBlue, xAlpha, TextureIndex, Red, Green, Blue)
                    End If
                Else
                    If xLokaleKoordinaten Then
                        Dim xAnzBoundaries(xUmriss.LinesCount) As AS_Panel.AS_ExportBisetVertex3d
                        For i As Integer = 0 To xUmriss.LinesCount
                            If i = xUmriss.LinesCount Then
                                xVertex = CType(xUmriss.PolylineVertex(0), AS_Vertex2d)
                            Else
                                xVertex = CType(xUmriss.PolylineVertex(i), AS_Vertex2d)
                            End If

                            With xVertex
                                xX = .X
                                xY = .Y
                            End With
                            xIndex += 1
                            xAnzBoundaries(xIndex).Color = xVertex.Color
                            xAnzBoundaries(xIndex).Kenn = xVertex.Kenn
                            xAnzBoundaries(xIndex).X = xX
                            xAnzBoundaries(xIndex).Y = xY
                            xAnzBoundaries(xIndex).Z = 0
                            xAnzBoundaries(xIndex).UntenX = xAnzBoundaries(xIndex).X
                            xAnzBoundaries(xIndex).UntenY = xAnzBoundaries(xIndex).Y
                            xAnzBoundaries(xIndex).UntenZ = xAnzBoundaries(xIndex).Z + (-_Staerke)
                        Next
                        glDrawLines(xAnzBoundaries, xUmriss.LinesCount, xDrawAsHole, xRed, xGreen, xBlue, xAlpha, TextureIndex, Red, Green, Blue)
                    Else
                        ' Straight-walled outline: LinesCount + 1 entries, with vertex 0 repeated
                        ' as the last entry.
                        Dim xAnzBoundaries(xUmriss.LinesCount) As AS_Panel.AS_ExportBisetVertex3d
                        xIndex = -1
                        For i As Integer = 0 To xUmriss.LinesCount
                            xIndex += 1
                            If i = xUmriss.LinesCount Then
                                xVertex = CType(xUmriss.PolylineVertex(0), AS_Vertex2d)
                            Else
                                xVertex = CType(xUmriss.PolylineVertex(i), AS_Vertex2d)
                            End If
                            With xVertex
                                xX = .X
                                xY = .Y
                            End With
                            xAnzBoundaries(xIndex).Color = xVertex.Color
                            xAnzBoundaries(xIndex).Kenn = xVertex.Kenn
                            xAnzBoundaries(xIndex).X = Koordinaten.Origin.X + xX * Koordinaten.VektorX.X + xY * Koordinaten.VektorY.X
                            xAnzBoundaries(xIndex).Y = Koordinaten.Origin.Y + xX * Koordinaten.VektorX.Y + xY * Koordinaten.VektorY.Y
                            xAnzBoundaries(xIndex).Z = Koordinaten.Origin.Z + xX * Koordinaten.VektorX.Z + xY * Koordinaten.VektorY.Z
                            ' The bottom point is the world top point shifted by -_Staerke along
                            ' VektorZ, so the wall is perpendicular to the plate.
                            xAnzBoundaries(xIndex).UntenX = xAnzBoundaries(xIndex).X + (-_Staerke) * Koordinaten.VektorZ.X
                            xAnzBoundaries(xIndex).UntenY = xAnzBoundaries(xIndex).Y + (-_Staerke) * Koordinaten.VektorZ.Y
                            xAnzBoundaries(xIndex).UntenZ = xAnzBoundaries(xIndex).Z + (-_Staerke) * Koordinaten.VektorZ.Z
                        Next
                        glDrawLines(xAnzBoundaries, xUmriss.LinesCount, xDrawAsHole, xRed, xGreen, xBlue, xAlpha, TextureIndex, Red, Green, Blue)
                    End If
                End If
            Next
            ' The four local corners (W1,N1), (W1,N2), (W2,N2), (W2,N1) are mapped to world space
            ' at the top and bottom, giving 8 points. Example: W 0..2, N 0..1, thickness 0.1, with
            ' identity axes and origin 0 gives a box of x 0..2, y 0..1, z -0.1..0.
            If pUpdateModel Then
                For i As Integer = 0 To 3
                    Select Case i
                        Case 0
                            xX = W1
                            xY = N1
                        Case 1
                            xX = W1
                            xY = N2
                        Case 2
                            xX = W2
                            xY = N2
                        Case 3
                            xX = W2
                            xY = N1
                    End Select
                    xObeneW1 = Koordinaten.Origin.X + xX * Koordinaten.VektorX.X + xY * Koordinaten.VektorY.X
                    xObenN1 = Koordinaten.Origin.Y + xX * Koordinaten.VektorX.Y + xY * Koordinaten.VektorY.Y
                    xObenW1 = Koordinaten.Origin.Z + xX * Koordinaten.VektorX.Z + xY * Koordinaten.VektorY.Z
                    xUnteneW1 = xObeneW1 + (-_Staerke) * Koordinaten.VektorZ.X
                    xUntenN1 = xObenN1 + (-_Staerke) * Koordinaten.VektorZ.Y
                    xUntenW1 = xObenW1 + (-_Staerke) * Koordinaten.VektorZ.Z
                    If i = 0 Then
                        ' The first corner creates a zero-size box at that point. Every further
                        ' top or bottom corner widens it through NextPoint, with 0.0 as the last
                        ' argument.
                        BoundingBox = New AS_BoundingBox(xObeneW1, xObeneW1, xObenN1, xObenN1, xObenW1, xObenW1)
                        BoundingBox.NextPoint(xUnteneW1, xUntenN1, xUntenW1, 0.0)
                    Else
                        BoundingBox.NextPoint(xObeneW1, xObenN1, xObenW1, 0.0)
                        BoundingBox.NextPoint(xUnteneW1, xUntenN1, xUntenW1, 0.0)
                    End If
                Next
            End If
        End If
    End Sub

End Class
