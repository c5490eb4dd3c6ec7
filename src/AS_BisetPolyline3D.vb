' Wraps a two-dimensional polyline of knots as a model-space entity that lies on a plane and is
' drawn and exported in 3D. Both constructors register the entity as a Linienzug in
' AS_ModelSpace.Entities, adopt or build the polyline, and then either push its segments into the
' shared AS_DrawEngine.glDrawLines list or only compute the bounding box. Every 3D point comes
' from the same plane mapping, Origin + X·VektorX + Y·VektorY, used alike by Getlines,
' AddTo_glDrawLines and UpdateBoundingbox. GetData and GetASData append save and export records to
' caller-supplied arrays through a ByRef running index, and unrounded four-knot rectangles are
' exported as four typed edges.
Option Explicit On
Imports Tao.OpenGl

Public Class AS_BisetPolyline3D
    Inherits AS_Object2D
    ''' <summary>
    ''' Outline in plane coordinates only; the plane is not stored, so each method that yields 3D
    ''' points takes it as a parameter.
    ''' </summary>
    Private _BisetPolyline As AS_BisetPolyline
    ''' <summary>
    ''' Saved as Y1 in the save record and required by GetASData for the four-edge rectangle export;
    ''' the four-point constructor always sets it.
    ''' </summary>
    Private _IsRechteck As Boolean = False
    ''' <summary>
    ''' Direction along the rectangle, saved as X2/Y2 and used by GetASData to find the starting
    ''' edge; the default (1, 0) stays when the four-point constructor can derive no direction.
    ''' </summary>
    Private _RechteckVektor As AS_Vector2d = New AS_Vector2d(1, 0)
    '' ******************************************************************************
    Public Sub New(ByVal pID As Integer, ByVal pKoordinatenIndex As Integer, ByVal delX As Double, ByVal delY As Double, ByVal pPolyline As AS_BisetPolyline,
                   ByVal pProp As AS_FunktionsManger.AS_GraphicProperties2, ByVal pIsRechteck As Boolean, ByVal pRechteckVektor As AS_Vector2d, ByVal pEbene As AS_CoordinatenSystem, ByVal pUpdate_glModel As Boolean)
        ' The constructors write straight into AS_ModelSpace.Entities(pID), so that slot must
        ' already exist before construction.
        ID = pID
        AS_ModelSpace.Entities(ID).EntityTyp = AS_ModelSpace.AS_EntityType.Linienzug
        AS_ModelSpace.Entities(pID).IsDeleted = False
        _IsRechteck = pIsRechteck
        _RechteckVektor = pRechteckVektor
        SetProperties(pProp)
        EbenenIndex = pKoordinatenIndex
        BoundingBox = New AS_BoundingBox()
        BoundingBeam = New AS_BoundingBeam()
        Me._BisetPolyline = pPolyline
        ' The adopted polyline is built here, before AddTo_glDrawLines or UpdateBoundingbox read
        ' its lines.
        _BisetPolyline.Createpolyline(False, False)
        ' With pUpdate_glModel the segments go into the draw list and the bounding box is computed
        ' there; otherwise only the bounding box is computed from the same points.
        If pUpdate_glModel Then
            AddTo_glDrawLines(0, pEbene)
        Else
            UpdateBoundingbox(pEbene)
        End If
    End Sub
    Public Sub New(ByVal pID As Integer, ByVal pKoordinatenIndex As Integer, ByVal delX As Double, ByVal delY As Double,
                   ByVal pPoint0 As AS_Point2d, ByVal pPoint1 As AS_Point2d, ByVal pPoint2 As AS_Point2d, ByVal pPoint3 As AS_Point2d,
                   ByVal pProp As AS_FunktionsManger.AS_GraphicProperties2, ByVal pEbene As AS_CoordinatenSystem, ByVal pUpdate_glModel As Boolean)
        ID = pID
        AS_ModelSpace.Entities(ID).EntityTyp = AS_ModelSpace.AS_EntityType.Linienzug
        AS_ModelSpace.Entities(pID).IsDeleted = False
        _IsRechteck = True
        Dim bkn As AS_BisetKnot
        Dim vx As Double = 0
        Dim vy As Double = 0
        ' The rectangle vector is taken from the side p0→p1; if that call reports no result, the
        ' opposite side p2→p3 is used negated, since in a rectangle it runs the other way.
        Dim ok As Boolean = Mathe.VektorLaengs2d(pPoint0.X, pPoint0.Y, pPoint1.X, pPoint1.Y, vx, vy)
        If ok Then
            _RechteckVektor = New AS_Vector2d(vx, vy)
        Else
            ok = Mathe.VektorLaengs2d(pPoint2.X, pPoint2.Y, pPoint3.X, pPoint3.Y, vx, vy)
            If ok Then
                _RechteckVektor = New AS_Vector2d(-vx, -vy)
            End If
        End If

        SetProperties(pProp)
        EbenenIndex = pKoordinatenIndex
        BoundingBox = New AS_BoundingBox()
        BoundingBeam = New AS_BoundingBeam()
        Me._BisetPolyline = New AS_BisetPolyline

        ' Corners are shifted by delX/delY and added in the order p0, p1, p2, p3, which fixes the
        ' edge order that GetASData later walks.
        bkn = New AS_BisetKnot(delX + pPoint0.X, delY + pPoint0.Y, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
        bkn.Color = pProp.LineQbColor
        _BisetPolyline.Add(bkn, False)
        bkn = New AS_BisetKnot(delX + pPoint1.X, delY + pPoint1.Y, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
        bkn.Color = pProp.LineQbColor
        _BisetPolyline.Add(bkn, False)
        bkn = New AS_BisetKnot(delX + pPoint2.X, delY + pPoint2.Y, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
        bkn.Color = pProp.LineQbColor
        _BisetPolyline.Add(bkn, False)
        bkn = New AS_BisetKnot(delX + pPoint3.X, delY + pPoint3.Y, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
        bkn.Color = pProp.LineQbColor
        _BisetPolyline.Add(bkn, False)

        ' Closing before Createpolyline adds the edge p3→p0, so AddTo_glDrawLines emits one
        ' segment per knot, four here, instead of three.
        _BisetPolyline.Close(False)
        _BisetPolyline.Createpolyline(False, False)

        ok = pUpdate_glModel
        If ok Then
            AddTo_glDrawLines(pID, pEbene)
        Else
            UpdateBoundingbox(pEbene)
        End If

    End Sub
    ''' <summary>
    ''' Returns the polyline's points mapped onto the plane, e.g. Origin (0,0,5), VektorX (1,0,0),
    ''' VektorY (0,0,1) turns plane point (2,3) into (2,0,8); Kenn and Color are copied unchanged.
    ''' </summary>
    Public Function Getlines(ByRef pVertexes() As AS_Panel.AS_ExportVertex3D, ByVal pEbene As AS_CoordinatenSystem) As Boolean
        If pEbene Is Nothing OrElse _BisetPolyline.LinesCount < 2 Then Return False
        ' VB ReDim takes an upper bound, so this allocates LinesCount + 1 slots.
        ReDim pVertexes(_BisetPolyline.LinesCount)
        Dim iV As Integer = -1
        Dim bkn() As AS_Panel.AS_ExportBisetVertex = Nothing
        Dim ok = _BisetPolyline.Getlines(bkn)
        If ok Then
            For n As Integer = 0 To bkn.Length - 1
                iV += 1
                pVertexes(iV).X = pEbene.Origin.X + bkn(n).X * pEbene.VektorX.X + bkn(n).Y * pEbene.VektorY.X
                pVertexes(iV).Y = pEbene.Origin.Y + bkn(n).X * pEbene.VektorX.Y + bkn(n).Y * pEbene.VektorY.Y
                pVertexes(iV).Z = pEbene.Origin.Z + bkn(n).X * pEbene.VektorX.Z + bkn(n).Y * pEbene.VektorY.Z
                pVertexes(iV).Kenn = bkn(n).Kenn
                pVertexes(iV).Color = bkn(n).Color
            Next
            Return True
        Else
            Return False
        End If
    End Function
    Public Sub AddTo_glDrawLines(ByVal pEntityIndex As Integer, ByVal pEbene As AS_CoordinatenSystem)
        ' Reset before the early exit, so an entity with no plane or fewer than two lines is left
        ' with no start index.
        AS_ModelSpace.Entities(ID).glLineStartIndex = -1
        Dim isFirst As Boolean = True 'must be True for CreateIndex
        If pEbene Is Nothing OrElse _BisetPolyline.LinesCount < 2 Then Exit Sub
        Dim sR As Byte = 0
        Dim sG As Byte = 0
        Dim sB As Byte = 0
        Dim idxFirst As Integer = 0
        Dim isDeleted As Boolean
        ' Hidden and deleted entities still get segments, only flagged IsDeleted.
        isDeleted = Not AS_ModelSpace.Entities(ID).IsVisible
        If AS_ModelSpace.Entities(ID).IsDeleted Then isDeleted = True
        Dim bkn() As AS_Panel.AS_ExportBisetVertex = Nothing
        Dim ok = _BisetPolyline.Getlines(bkn)
        If ok Then
            Dim szX_min As Double = 0
            Dim szY_min As Double = 0
            Dim szZ_min As Double = 0
            Dim szX_max As Double = 0
            Dim szY_max As Double = 0
            Dim szZ_max As Double = 0
            Dim ersterPunkt As Boolean = False
            ' An open polyline with N vertices yields N−1 segments and a closed one N, so the loop
            ' end is Length−2 or Length−1.
            Dim AddEntities As Integer = 2
            Dim newIx As Integer = 0
            Dim lastIx As Integer = 0
            If _BisetPolyline.IsClosed Then AddEntities = 1
            ' Each pass creates one segment whose p1 is vertex ix; its p2 is filled on the next
            ' pass from the next segment's p1, e.g. an open 4-vertex line makes segments at ix 0,
            ' 1, 2.
            For ix As Integer = 0 To bkn.Length - AddEntities
                newIx = AS_DrawEngine.glDrawLines_Add(ID, isFirst) 'index of new Entity
                AS_DrawEngine.glDrawLines(newIx).p1X = pEbene.Origin.X + bkn(ix).X * pEbene.VektorX.X + bkn(ix).Y * pEbene.VektorY.X
                AS_DrawEngine.glDrawLines(newIx).p1Y = pEbene.Origin.Y + bkn(ix).X * pEbene.VektorX.Y + bkn(ix).Y * pEbene.VektorY.Y
                AS_DrawEngine.glDrawLines(newIx).p1Z = pEbene.Origin.Z + bkn(ix).X * pEbene.VektorX.Z + bkn(ix).Y * pEbene.VektorY.Z
                ' Select Case takes the first match, so for an open two-vertex line (loop end 0)
                ' only Case 0 runs and it must set p2 itself.
                Select Case ix
                    Case 0
                        AS_ModelSpace.Entities(ID).glLineStartIndex = newIx
                        idxFirst = newIx
                        If bkn.Length = 2 AndAlso AddEntities = 2 Then 'Offene Polyline 2 punkte
                            AS_DrawEngine.glDrawLines(newIx).p2X = pEbene.Origin.X + bkn(ix + 1).X * pEbene.VektorX.X + bkn(ix + 1).Y * pEbene.VektorY.X
                            AS_DrawEngine.glDrawLines(newIx).p2Y = pEbene.Origin.Y + bkn(ix + 1).X * pEbene.VektorX.Y + bkn(ix + 1).Y * pEbene.VektorY.Y
                            AS_DrawEngine.glDrawLines(newIx).p2Z = pEbene.Origin.Z + bkn(ix + 1).X * pEbene.VektorX.Z + bkn(ix + 1).Y * pEbene.VektorY.Z
                        End If
                    ' Last pass: closes the previous segment, then ends this one at the final
                    ' vertex (open) or back at the first segment's p1 (closed), e.g. closed
                    ' 4-vertex ix 3 runs to vertex 0.
                    Case bkn.Length - AddEntities
                        AS_DrawEngine.glDrawLines(lastIx).p2X = AS_DrawEngine.glDrawLines(newIx).p1X
                        AS_DrawEngine.glDrawLines(lastIx).p2Y = AS_DrawEngine.glDrawLines(newIx).p1Y
                        AS_DrawEngine.glDrawLines(lastIx).p2Z = AS_DrawEngine.glDrawLines(newIx).p1Z
                        If AddEntities = 2 Then 'Offene Polyline = letzer punkt
                            AS_DrawEngine.glDrawLines(newIx).p2X = pEbene.Origin.X + bkn(ix + 1).X * pEbene.VektorX.X + bkn(ix + 1).Y * pEbene.VektorY.X
                            AS_DrawEngine.glDrawLines(newIx).p2Y = pEbene.Origin.Y + bkn(ix + 1).X * pEbene.VektorX.Y + bkn(ix + 1).Y * pEbene.VektorY.Y
                            AS_DrawEngine.glDrawLines(newIx).p2Z = pEbene.Origin.Z + bkn(ix + 1).X * pEbene.VektorX.Z + bkn(ix + 1).Y * pEbene.VektorY.Z
                        Else
                            AS_DrawEngine.glDrawLines(newIx).p2X = AS_DrawEngine.glDrawLines(idxFirst).p1X
                            AS_DrawEngine.glDrawLines(newIx).p2Y = AS_DrawEngine.glDrawLines(idxFirst).p1Y
                            AS_DrawEngine.glDrawLines(newIx).p2Z = AS_DrawEngine.glDrawLines(idxFirst).p1Z
                        End If
                    Case Else
                        AS_DrawEngine.glDrawLines(lastIx).p2X = AS_DrawEngine.glDrawLines(newIx).p1X
                        AS_DrawEngine.glDrawLines(lastIx).p2Y = AS_DrawEngine.glDrawLines(newIx).p1Y
                        AS_DrawEngine.glDrawLines(lastIx).p2Z = AS_DrawEngine.glDrawLines(newIx).p1Z
                End Select
                ' A segment takes the colour of its starting vertex.
                Mathe.GetRGB(bkn(ix).Color, AS_DrawEngine.glDrawLines(newIx).Red, AS_DrawEngine.glDrawLines(newIx).Green, AS_DrawEngine.glDrawLines(newIx).Blue)
                AS_DrawEngine.glDrawLines(newIx).ModelID = ID
                AS_DrawEngine.glDrawLines(newIx).Token = 0
                AS_DrawEngine.glDrawLines(newIx).EnableClickType = AS_glDrawing.AS_KlickType.All
                AS_DrawEngine.glDrawLines(newIx).IsDeleted = isDeleted
                ' The box is grown from each segment's p1; the first point seeds min and max so no
                ' zero default leaks in.
                If ersterPunkt = False Then
                    ersterPunkt = True
                    szX_min = AS_DrawEngine.glDrawLines(newIx).p1X
                    szX_max = AS_DrawEngine.glDrawLines(newIx).p1X
                    szY_min = AS_DrawEngine.glDrawLines(newIx).p1Y
                    szY_max = AS_DrawEngine.glDrawLines(newIx).p1Y
                    szZ_min = AS_DrawEngine.glDrawLines(newIx).p1Z
                    szZ_max = AS_DrawEngine.glDrawLines(newIx).p1Z
                Else
                    szX_min = Math.Min(AS_DrawEngine.glDrawLines(newIx).p1X, szX_min)
                    szX_max = Math.Max(AS_DrawEngine.glDrawLines(newIx).p1X, szX_max)
                    szY_min = Math.Min(AS_DrawEngine.glDrawLines(newIx).p1Y, szY_min)
                    szY_max = Math.Max(AS_DrawEngine.glDrawLines(newIx).p1Y, szY_max)
                    szZ_min = Math.Min(AS_DrawEngine.glDrawLines(newIx).p1Z, szZ_min)
                    szZ_max = Math.Max(AS_DrawEngine.glDrawLines(newIx).p1Z, szZ_max)
                End If
                lastIx = newIx
            Next
            ' In an open line the final vertex is only a p2, never a p1, so it is added here; in a
            ' closed line every vertex was already a p1.
            If AddEntities = 2 Then
                szX_min = Math.Min(AS_DrawEngine.glDrawLines(lastIx).p2X, szX_min)
                szX_max = Math.Max(AS_DrawEngine.glDrawLines(lastIx).p2X, szX_max)
                szY_min = Math.Min(AS_DrawEngine.glDrawLines(lastIx).p2Y, szY_min)
                szY_max = Math.Max(AS_DrawEngine.glDrawLines(lastIx).p2Y, szY_max)
                szZ_min = Math.Min(AS_DrawEngine.glDrawLines(lastIx).p2Z, szZ_min)
                szZ_max = Math.Max(AS_DrawEngine.glDrawLines(lastIx).p2Z, szZ_max)
            End If
            ''Update BoundingBox
            BoundingBox = New AS_BoundingBox(szX_max, szX_min, szY_max, szY_min, szZ_max, szZ_min)
        End If
    End Sub
    ''' <summary>
    ''' Computes the same world-space box as AddTo_glDrawLines from all vertices, without touching
    ''' the draw list.
    ''' </summary>
    Public Sub UpdateBoundingbox(ByVal pEbene As AS_CoordinatenSystem)
        If pEbene Is Nothing OrElse _BisetPolyline.LinesCount < 2 Then Exit Sub
        Dim bkn() As AS_Panel.AS_ExportBisetVertex = Nothing
        Dim ok = _BisetPolyline.Getlines(bkn)
        If ok Then
            Dim tmpX As Double = 0
            Dim tmpY As Double = 0
            Dim tmpZ As Double = 0
            Dim szX_min As Double = 0
            Dim szY_min As Double = 0
            Dim szZ_min As Double = 0
            Dim szX_max As Double = 0
            Dim szY_max As Double = 0
            Dim szZ_max As Double = 0
            Dim ersterPunkt As Boolean = False
            For ix As Integer = 0 To bkn.Length - 1
                tmpX = pEbene.Origin.X + bkn(ix).X * pEbene.VektorX.X + bkn(ix).Y * pEbene.VektorY.X
                tmpY = pEbene.Origin.Y + bkn(ix).X * pEbene.VektorX.Y + bkn(ix).Y * pEbene.VektorY.Y
                tmpZ = pEbene.Origin.Z + bkn(ix).X * pEbene.VektorX.Z + bkn(ix).Y * pEbene.VektorY.Z
                If ersterPunkt = False Then
                    ersterPunkt = True
                    szX_min = tmpX
                    szX_max = tmpX
                    szY_min = tmpY
                    szY_max = tmpY
                    szZ_min = tmpZ
                    szZ_max = tmpZ
                Else
                    szX_min = Math.Min(tmpX, szX_min)
                    szX_max = Math.Max(tmpX, szX_max)
                    szY_min = Math.Min(tmpY, szY_min)
                    szY_max = Math.Max(tmpY, szY_max)
                    szZ_min = Math.Min(tmpZ, szZ_min)
                    szZ_max = Math.Max(tmpZ, szZ_max)
                End If

            Next
            ''Update BoundingBox
            BoundingBox = New AS_BoundingBox(szX_max, szX_min, szY_max, szY_min, szZ_max, szZ_min)
        End If
    End Sub
    '************************************************************************************************************
    Public Function GetDataCount() As Integer
        ' Knot count of the polyline, not the number of records GetData writes.
        Return _BisetPolyline.Count
    End Function
    Public Function GetData(ByRef pDataIndex As Integer, typeNr As Integer, ByRef pData() As AS_Panel.AS_SaveData) As Boolean

        ' pDataIndex points at the last filled slot on entry; the header record goes into the next
        ' one, and pData must already be large enough.
        pDataIndex += 1
        pData(pDataIndex).Kenn = 112 ' 'Polylinie'
        pData(pDataIndex).X1 = _BisetPolyline.Count
        pData(pDataIndex).Y1 = If(_IsRechteck, 1, 0)
        pData(pDataIndex).Z1 = If(_BisetPolyline.IsClosed, 1, 0)

        pData(pDataIndex).X2 = _RechteckVektor.X
        pData(pDataIndex).Y2 = _RechteckVektor.Y

        pData(pDataIndex).Sicht = If(AS_ModelSpace.Entities(ID).IsVisible, 1, 0)
        pData(pDataIndex).St_art = AS_ModelSpace.Entities(ID).LineStiple
        pData(pDataIndex).Wnkl = AS_ModelSpace.Entities(ID).LineWidth
        pData(pDataIndex).Farb = AS_ModelSpace.Entities(ID).LineQbColor
        pData(pDataIndex).Nr11 = AS_ModelSpace.Entities(ID).Geschoss
        pData(pDataIndex).Layer = AS_ModelSpace.Entities(ID).Layer
        pData(pDataIndex).Nr1_spnr = EbenenIndex
        ' The polyline appends its own records after the header using the same ByRef index.
        Return CBool(_BisetPolyline.GetData(pDataIndex, typeNr, pData))
    End Function

    Public Function GetASData(ByRef pDataIndex As Integer, typeNr As Integer, ByRef pData() As AS_Panel.AS_ExportData) As Boolean
        ' The edge export applies only to unrounded four-knot rectangles on plane 0; anything else
        ' falls through to the polyline's generic export.
        Dim expASRechteck As Boolean = (_IsRechteck AndAlso EbenenIndex = 0 AndAlso _BisetPolyline.Count = 4 AndAlso Not _BisetPolyline.IsVerrundet)
        If expASRechteck Then
            'ASRechteck == 145=>schlag // ASRechteck == 146=>links // ASRechteck == 147=>kopf // ASRechteck == 148=>rechts
            Dim bkn As AS_BisetKnot = CType(_BisetPolyline.Knot(_BisetPolyline.Count - 1), AS_BisetKnot)
            Dim elementTyp As Integer = 145
            Dim ab_x As Double = 0
            Dim ab_y As Double = 0
            Dim ab_z As Double = 0
            Dim an_x As Double = 0
            Dim an_y As Double = 0
            Dim an_z As Double = 0
            Dim sch_start As Integer = -1 ' zeigt auf den Start des Horizonralen Schlages  
            Dim bkn0 As AS_BisetKnot
            Dim bkn1 As AS_BisetKnot
            Dim vx As Double = 0
            Dim vy As Double = 0
            ' An edge is accepted when its TransformBy result against the perpendicular (Y, −X) of
            ' the rectangle vector is near zero; the sign against the vector itself picks this
            ' edge or the one two knots further on.
            For n As Integer = 0 To _BisetPolyline.Count - 1
                bkn0 = CType(_BisetPolyline.Knot(n), AS_BisetKnot)
                bkn1 = CType(_BisetPolyline.KnotNext(n), AS_BisetKnot)
                vx = 0
                vy = 0
                If Mathe.VektorLaengs2d(bkn0.X, bkn0.Y, bkn1.X, bkn1.Y, vx, vy) < AS_Static.IdentischToleranz Then
                    If Math.Abs(Mathe.TransformBy(0, 0, _RechteckVektor.Y, -_RechteckVektor.X, vx, vy)) < AS_Static.IdentischToleranz Then
                        If Mathe.TransformBy(0, 0, _RechteckVektor.X, _RechteckVektor.Y, vx, vy) > 0 Then
                            sch_start = n
                        Else
                            ' Wraps modulo the knot count, e.g. with 4 knots n = 3 gives 5 − 4 =
                            ' 1.
                            sch_start = n + 2
                            If sch_start > _BisetPolyline.Count - 1 Then sch_start -= _BisetPolyline.Count
                        End If
                        Exit For
                    End If
                End If
            Next
            ' If no edge matched, sch_start stays −1 and the generic polyline export below is
            ' used.
            If sch_start > -1 Then
                Dim i As Integer = 0
                Dim ecke As Integer = -1
                ' Walks backwards four times from sch_start + Count − 1, e.g. sch_start 1 with 4
                ' knots visits i = 0, 3, 2, 1, giving types 145, 146, 147, 148 in that order.
                For n As Integer = sch_start + _BisetPolyline.Count - 1 To sch_start Step -1
                    ecke += 1
                    i = n
                    If i > _BisetPolyline.Count - 1 Then i -= _BisetPolyline.Count
                    bkn0 = CType(_BisetPolyline.Knot(i), AS_BisetKnot)
                    bkn1 = CType(_BisetPolyline.KnotPrev(i), AS_BisetKnot)
                    Select Case ecke
                        Case 0
                            elementTyp = 145
                        Case 1
                            elementTyp = 146
                        Case 2
                            elementTyp = 147
                        Case 3
                            elementTyp = 148
                    End Select
                    ' Each edge runs from knot i to its previous knot; ab_z and an_z remain 0, so
                    ' the records lie in the plane's own coordinates.
                    ab_x = bkn0.X
                    ab_y = bkn0.Y
                    an_x = bkn1.X
                    an_y = bkn1.Y
                    AS_Line3D.GetASData(pDataIndex, pData, elementTyp, ab_x, ab_y, ab_z, an_x, an_y, an_z,
                                         AS_ModelSpace.Entities(ID).IsVisible, AS_ModelSpace.Entities(ID).LineStiple, AS_ModelSpace.Entities(ID).LineWidth,
                                         AS_ModelSpace.Entities(ID).Geschoss, AS_ModelSpace.Entities(ID).Layer, AS_ModelSpace.Entities(ID).LineQbColor)
                Next
                Return True
            End If
        End If
        ' Generic path, also reached when the rectangle search finds no starting edge.
        Return CBool(_BisetPolyline.GetASData(pDataIndex, typeNr, pData))
    End Function

End Class
