' Imports DXF polyline entities into the model space, or only measures their extent, depending on
' the ByRef pBoundingBoxTyp switch. Value 0 creates drawing entities. Value 1 starts a new
' bounding box from the first point and switches itself to 2. Value 2 widens the existing min/max
' values. Every vertex passes through DXF_TransformPoint with the plane and block arrays;
' lightweight vertices first go through DxfExtrusion2d. Two-vertex polylines become one AS_Line3D,
' polyface meshes become one line per face edge, and other polylines become an AS_BisetPolyline3D
' built after the shared AS_FunktionsManger.GraphicProperties are overwritten.
Option Explicit On

Imports System.Xml.Serialization
Imports TAO.OpenGl
Partial Public Class AS_DrawEngine

#Region "Dxf Import Methoden"

    ''' <summary>
    ''' Handles lightweight (2D) polylines. The six min/max values and pBoundingBoxTyp are ByRef so
    ''' that successive calls can accumulate one box. After the first point seen with value 1, the
    ''' switch becomes 2, and every later point and call only widens the box.
    ''' </summary>
    Public Sub DxfLWPolyline(ByVal entity As AS_Dxf_Import.DXFEntity, ByVal pEbenen() As AS_CoordinatenSystem, ByVal pBlockBegins() As AS_Point3d, ByVal pCurrEbeneCount As Integer, ByRef pBoundingBoxTyp As Integer, ByRef maxX As Double, ByRef minX As Double, ByRef maxY As Double, ByRef minY As Double, ByRef maxZ As Double, ByRef minZ As Double)
        ' CType throws an InvalidCastException if the entity is not a DXF_LWPolyLine, so callers
        ' must route only that entity type here.
        Dim tmpLWPolyline As AS_Dxf_Import.DXF_LWPolyLine = CType(entity, AS_Dxf_Import.DXF_LWPolyLine)

        Dim farbe As Integer = 0
        Dim aktivfarbe As Integer = 0
        Dim stil As Integer = 0
        Dim gewicht As Integer = 0
        Dim ebene As Integer = 0
        Dim isVisible As Boolean = True


        Dim xVal1 As Double = 0
        Dim xVal2 As Double
        Dim yVal1 As Double = 0
        Dim yVal2 As Double
        Dim zVal1 As Double = 0
        Dim zVal2 As Double = 0

        ' These defaults matter only for the creation branches, which overwrite them; in
        ' bounding-box mode they are never read.
        ebene = 1
        farbe = 0
        aktivfarbe = 1
        gewicht = 1
        stil = 0

        ' Exactly two vertices produce a single straight line. Any other count, including zero or
        ' one, takes the polyline branch below.
        If tmpLWPolyline.Entities.Count = 2 Then
            Dim vertex1 As AS_Dxf_Import.SFPoint2d = CType(tmpLWPolyline.Entities.Item(0), AS_Dxf_Import.SFPoint2d)
            Dim vertex2 As AS_Dxf_Import.SFPoint2d = CType(tmpLWPolyline.Entities.Item(1), AS_Dxf_Import.SFPoint2d)

            ' Lightweight vertices have no z of their own, so the transform receives 0 and zVal1
            ' or zVal2 comes only from the plane and block context.
            DxfExtrusion2d(vertex1.X, vertex1.Y, tmpLWPolyline.vektorX, tmpLWPolyline.vektorY, tmpLWPolyline.vektorZ, xVal1, yVal1)
            DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, xVal1, yVal1, 0, xVal1, yVal1, zVal1)
            DxfExtrusion2d(vertex2.X, vertex2.Y, tmpLWPolyline.vektorX, tmpLWPolyline.vektorY, tmpLWPolyline.vektorZ, xVal2, yVal2)
            DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, xVal2, yVal2, 0, xVal2, yVal2, zVal2)


            If pBoundingBoxTyp = 0 Then
                ' The layer id is the DXF layer table position shifted by DxfLayerStartIndex; for
                ' example, table index 3 maps to 3 + DxfLayerStartIndex.
                ebene = tmpLWPolyline.layer.layerTableIndex + AS_Static.DxfLayerStartIndex
                If tmpLWPolyline.ColorIndex = 256 Then  ' use layer color
                    farbe = DXFSetQbColor(tmpLWPolyline.layer.ColorIndex)
                Else
                    farbe = DXFSetQbColor(tmpLWPolyline.ColorIndex)

                End If
                aktivfarbe = 1
                gewicht = 1
                stil = 0

                ' The line is registered under ModelSpace.CurrID together with its own bounding
                ' box; _FileSaveIsDirty is passed along to AddEntity.
                Dim neueLinie As New AS_Line3D(xVal1, yVal1, zVal1, xVal2, yVal2, zVal2, ebene, farbe, gewicht, stil, isVisible, aktivfarbe, False, ModelSpace.CurrID)
                ModelSpace.AddEntity(ModelSpace.CurrID, neueLinie, neueLinie.BoundingBox, _FileSaveIsDirty)


            ElseIf pBoundingBoxTyp = 1 Then
                ' The first endpoint seeds all six values, so min equals max before the second
                ' endpoint is compared. Because min never exceeds max, a value above max cannot
                ' also be below min, and the Else skips that check. Example: box x 0..10, point x
                ' 12 raises max to 12, and point x -3 fails the max test and lowers min to -3.
                pBoundingBoxTyp = 2
                maxX = xVal1
                minX = xVal1
                maxY = yVal1
                minY = yVal1
                maxZ = zVal1
                minZ = zVal1

                If maxX < xVal2 Then
                    maxX = xVal2
                Else
                    If minX > xVal2 Then minX = xVal2
                End If
                If maxY < yVal2 Then
                    maxY = yVal2
                Else
                    If minY > yVal2 Then minY = yVal2
                End If
                If maxZ < zVal2 Then
                    maxZ = zVal2
                Else
                    If minZ > zVal2 Then minZ = zVal2
                End If
            Else
                ' The box already holds earlier points, so both endpoints are merged into it one
                ' after the other with the same max-else-min test.
                If maxX < xVal1 Then
                    maxX = xVal1
                Else
                    If minX > xVal1 Then minX = xVal1
                End If
                If maxY < yVal1 Then
                    maxY = yVal1
                Else
                    If minY > yVal1 Then minY = yVal1
                End If
                If maxZ < zVal1 Then
                    maxZ = zVal1
                Else
                    If minZ > zVal1 Then minZ = zVal1
                End If
                If maxX < xVal2 Then
                    maxX = xVal2
                Else
                    If minX > xVal2 Then minX = xVal2
                End If
                If maxY < yVal2 Then
                    maxY = yVal2
                Else
                    If minY > yVal2 Then minY = yVal2
                End If
                If maxZ < zVal2 Then
                    maxZ = zVal2
                Else
                    If minZ > zVal2 Then minZ = zVal2
                End If
            End If
        Else
            ' Creation of a multi-vertex lightweight polyline always uses model plane 0 as its
            ' reference system.
            If pBoundingBoxTyp = 0 Then
                Dim modelEbenenIndex As Integer = 0
                Dim tmpEbene As AS_CoordinatenSystem = ModelSpace.Ebene(modelEbenenIndex)

                ' Colour resolution is the same as in the two-point branch, and the result is
                ' stored on every knot below.
                If tmpLWPolyline.ColorIndex = 256 Then  ' use layer color
                    farbe = DXFSetQbColor(tmpLWPolyline.layer.ColorIndex)
                Else
                    farbe = DXFSetQbColor(tmpLWPolyline.ColorIndex)

                End If

                Dim tmpPolyline As New AS_BisetPolyline(True)
                Dim x As Integer
                ' Each vertex becomes a Knick_Point knot. The knot z is fixed at 0, so the
                ' transformed zVal1 is computed but not carried into the polyline.
                For x = 0 To tmpLWPolyline.Entities.Count - 1
                    Dim tmpVertext As AS_Dxf_Import.SFPoint2d = CType(tmpLWPolyline.Entities.Item(x), AS_Dxf_Import.SFPoint2d)

                    DxfExtrusion2d(tmpVertext.X, tmpVertext.Y, tmpLWPolyline.vektorX, tmpLWPolyline.vektorY, tmpLWPolyline.vektorZ, xVal1, yVal1)
                    DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, xVal1, yVal1, 0, xVal1, yVal1, zVal1)
                    tmpPolyline.Add(New AS_BisetKnot(xVal1, yVal1, 0, farbe, AS_BisetKnot.AS_BisetKnotType.Knick_Point), False)
                Next
                ' A closed DXF polyline is closed here after all knots are added, so the segment
                ' from the last knot back to the first exists.
                If tmpLWPolyline.closed Then
                    tmpPolyline.Close(False)
                End If

                Dim termMemo As Boolean = True
                Dim noSo As Boolean = False
                Dim tmpRefVektor As New AS_Vector2d(1, 0)

                ' GraphicProperties is shared state on AS_FunktionsManger; these assignments
                ' replace whatever another caller left there and remain after this method returns.
                AS_FunktionsManger.GraphicProperties.Geschoss = 1
                AS_FunktionsManger.GraphicProperties.LineQbColor = 1
                AS_FunktionsManger.GraphicProperties.LineWidth = 1
                AS_FunktionsManger.GraphicProperties.LineStiple = 1
                AS_FunktionsManger.GraphicProperties.LayerID = CInt(tmpLWPolyline.layer.layerTableIndex + AS_Static.DxfLayerStartIndex)
                AS_FunktionsManger.GraphicProperties.IsVisible = termMemo

                ' The polyline is tied to plane index 0 and tmpEbene, matching the 2D knot
                ' coordinates built above.
                Dim tmpBiset As New AS_BisetPolyline3D(ModelSpace.CurrID, modelEbenenIndex, 0, 0, tmpPolyline, AS_FunktionsManger.GraphicProperties, noSo, tmpRefVektor, tmpEbene, False)
                ModelSpace.AddEntity(ModelSpace.CurrID, tmpBiset, tmpBiset.BoundingBox, _FileSaveIsDirty)

            Else
                ' hier auch lwpolylines
                Dim x As Integer
                ' In bounding-box mode every vertex is transformed the same way as in creation
                ' mode, so the box matches the geometry that creation would place.
                For x = 0 To tmpLWPolyline.Entities.Count - 1
                    Dim tmpVertext As AS_Dxf_Import.SFPoint2d = CType(tmpLWPolyline.Entities.Item(x), AS_Dxf_Import.SFPoint2d)

                    DxfExtrusion2d(tmpVertext.X, tmpVertext.Y, tmpLWPolyline.vektorX, tmpLWPolyline.vektorY, tmpLWPolyline.vektorZ, xVal1, yVal1)
                    DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, xVal1, yVal1, 0, xVal1, yVal1, zVal1)

                    ' Only the very first point of a fresh box takes this branch. Setting the
                    ' switch to 2 sends all following vertices in this loop, and later calls, to
                    ' the widening branch.
                    If pBoundingBoxTyp = 1 Then
                        pBoundingBoxTyp = 2
                        maxX = xVal1
                        minX = xVal1
                        maxY = yVal1
                        minY = yVal1
                        maxZ = zVal1
                        minZ = zVal1

                    Else
                        If maxX < xVal1 Then
                            maxX = xVal1
                        Else
                            If minX > xVal1 Then minX = xVal1
                        End If
                        If maxY < yVal1 Then
                            maxY = yVal1
                        Else
                            If minY > yVal1 Then minY = yVal1
                        End If
                        If maxZ < zVal1 Then
                            maxZ = zVal1
                        Else
                            If minZ > zVal1 Then minZ = zVal1
                        End If


                    End If

                Next

            End If
        End If
    End Sub

    ''' <summary>
    ''' Resolves the extrusion direction of a 2D point. Only when the direction is parallel to the z
    ''' axis within IdentischToleranz and points downward is x mirrored: vector (0,0,-1) turns (5,2)
    ''' into (-5,2). Upward vectors, and any vector with a noticeable x or y part, return the point
    ''' unchanged.
    ''' </summary>
    Public Sub DxfExtrusion2d(ByVal pX As Double, ByVal pY As Double, ByVal pVektorX As Double, ByVal pVektorY As Double, ByVal pVektorZ As Double, ByRef pResX As Double, ByRef pResY As Double)
        pResX = pX
        pResY = pY
        If (Math.Abs(pVektorX) < AS_Static.IdentischToleranz) AndAlso (Math.Abs(pVektorY) < AS_Static.IdentischToleranz) Then
            If pVektorZ < (-AS_Static.IdentischToleranz) Then pResX = -pX
        End If
    End Sub

    ''' <summary>
    ''' Handles classic polylines whose vertices carry 3D points, including polyface meshes, with
    ''' the same ByRef bounding-box protocol as DxfLWPolyline.
    ''' </summary>
    Public Sub DxfPolyline(ByVal entity As AS_Dxf_Import.DXFEntity, ByVal pEbenen() As AS_CoordinatenSystem, ByVal pBlockBegins() As AS_Point3d, ByVal pCurrEbeneCount As Integer, ByRef pBoundingBoxTyp As Integer, ByRef maxX As Double, ByRef minX As Double, ByRef maxY As Double, ByRef minY As Double, ByRef maxZ As Double, ByRef minZ As Double)
        ' CType throws if the entity is not a DXFPolyLine; every item in Entities is then cast to
        ' DXFCustomVertex.
        Dim tmpDXFPolyine As AS_Dxf_Import.DXFPolyLine = CType(entity, AS_Dxf_Import.DXFPolyLine)

        Dim farbe As Integer = 0
        Dim aktivfarbe As Integer = 0
        Dim stil As Integer = 0
        Dim gewicht As Integer = 0
        Dim ebene As Integer = 0
        Dim isVisible As Boolean = True

        Dim xVal1 As Double = 0
        Dim xVal2 As Double
        Dim yVal1 As Double = 0
        Dim yVal2 As Double
        Dim zVal1 As Double = 0
        Dim zVal2 As Double = 0

        ' farbe is not defaulted here and stays 0 until a creation branch resolves it.
        ebene = 1
        aktivfarbe = 1
        gewicht = 1
        stil = 0

        ' Two vertices become one line; unlike the lightweight case, the vertex z values go into
        ' the transform.
        If tmpDXFPolyine.Entities.Count = 2 Then
            Dim vertex1 As AS_Dxf_Import.DXFCustomVertex = CType(tmpDXFPolyine.Entities.Item(0), AS_Dxf_Import.DXFCustomVertex)
            Dim vertex2 As AS_Dxf_Import.DXFCustomVertex = CType(tmpDXFPolyine.Entities.Item(1), AS_Dxf_Import.DXFCustomVertex)
            DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, vertex1.point.X, vertex1.point.Y, vertex1.point.Z, xVal1, yVal1, zVal1)
            DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, vertex2.point.X, vertex2.point.Y, vertex2.point.Z, xVal2, yVal2, zVal2)


            If pBoundingBoxTyp = 0 Then
                ebene = tmpDXFPolyine.layer.layerTableIndex + AS_Static.DxfLayerStartIndex
                If tmpDXFPolyine.ColorIndex = 256 Then  ' use layer color
                    farbe = DXFSetQbColor(tmpDXFPolyine.layer.ColorIndex)
                Else
                    farbe = DXFSetQbColor(tmpDXFPolyine.ColorIndex)
                End If
                aktivfarbe = 1
                gewicht = 1
                stil = 0

                Dim neueLinie As New AS_Line3D(xVal1, yVal1, zVal1, xVal2, yVal2, zVal2, ebene, farbe, gewicht, stil, isVisible, aktivfarbe, False, ModelSpace.CurrID)
                ModelSpace.AddEntity(ModelSpace.CurrID, neueLinie, neueLinie.BoundingBox, _FileSaveIsDirty)


            ElseIf pBoundingBoxTyp = 1 Then
                ' Same seeding as in DxfLWPolyline: the first endpoint defines the box and the
                ' second widens it.
                pBoundingBoxTyp = 2
                maxX = xVal1
                minX = xVal1
                maxY = yVal1
                minY = yVal1
                maxZ = zVal1
                minZ = zVal1

                If maxX < xVal2 Then
                    maxX = xVal2
                Else
                    If minX > xVal2 Then minX = xVal2
                End If
                If maxY < yVal2 Then
                    maxY = yVal2
                Else
                    If minY > yVal2 Then minY = yVal2
                End If
                If maxZ < zVal2 Then
                    maxZ = zVal2
                Else
                    If minZ > zVal2 Then minZ = zVal2
                End If
            Else
                ' An existing box is widened by both endpoints.
                If maxX < xVal1 Then
                    maxX = xVal1
                Else
                    If minX > xVal1 Then minX = xVal1
                End If
                If maxY < yVal1 Then
                    maxY = yVal1
                Else
                    If minY > yVal1 Then minY = yVal1
                End If
                If maxZ < zVal1 Then
                    maxZ = zVal1
                Else
                    If minZ > zVal1 Then minZ = zVal1
                End If
                If maxX < xVal2 Then
                    maxX = xVal2
                Else
                    If minX > xVal2 Then minX = xVal2
                End If
                If maxY < yVal2 Then
                    maxY = yVal2
                Else
                    If minY > yVal2 Then minY = yVal2
                End If
                If maxZ < zVal2 Then
                    maxZ = zVal2
                Else
                    If minZ > zVal2 Then minZ = zVal2
                End If
            End If
        Else
            If pBoundingBoxTyp = 0 Then
                Dim modelEbenenIndex As Integer = 0
                ' tmpEbene is fetched but only the plane derived from the vertices further below
                ' is used for the polyline entity.
                Dim tmpEbene As AS_CoordinatenSystem = ModelSpace.Ebene(modelEbenenIndex)


                If tmpDXFPolyine.ColorIndex = 256 Then  ' use layer color
                    farbe = DXFSetQbColor(tmpDXFPolyine.layer.ColorIndex)
                Else
                    farbe = DXFSetQbColor(tmpDXFPolyine.ColorIndex)
                End If

                ' All lines and the polyline built below share this layer id.
                Dim ebeneIndex As Integer = tmpDXFPolyine.layer.layerTableIndex + AS_Static.DxfLayerStartIndex
                ' Polyline flag bit 64 marks a polyface mesh, drawn as edge lines; any other flags
                ' go through the plane-fitting path in the Else.
                Dim isVisible1 As Boolean = True

                ' Wenn Korpus-Grid für DWG Import
                If (tmpDXFPolyine.flags And 64) = 64 Then
                    aktivfarbe = 1
                    gewicht = 1
                    stil = 0

                    Dim il, ik, ij As Integer
                    Dim x As Integer
                    ' The mesh's vertex list holds both coordinate vertices and face records.
                    ' Vertices with bit 64 and plain polyline vertices are skipped, and only face
                    ' records (bit 128 without 64) produce lines.
                    For x = 0 To tmpDXFPolyine.Entities.Count - 1
                        Dim tmpVertext As AS_Dxf_Import.DXFCustomVertex = CType(tmpDXFPolyine.Entities.Item(x), AS_Dxf_Import.DXFCustomVertex)
                        Dim tmpliste As New ArrayList
                        If (tmpVertext.flags And 64) = 64 Then
                            ' Polyline or Polyface
                        Else
                            If (tmpVertext.flags And 128) = 128 Then
                                ' Face
                                If tmpVertext.vertexIndex1 <> 0 Then tmpliste.Add(tmpVertext.vertexIndex1)
                                If tmpVertext.vertexIndex2 <> 0 Then tmpliste.Add(tmpVertext.vertexIndex2)
                                If tmpVertext.vertexIndex3 <> 0 Then tmpliste.Add(tmpVertext.vertexIndex3)
                                If tmpVertext.vertexIndex4 <> 0 Then tmpliste.Add(tmpVertext.vertexIndex4)
                                ' Each corner connects to the next, and the last wraps to the
                                ' first. Indices are 1-based, so 1 is subtracted. A negative start
                                ' index skips that edge, while the end index uses Abs. Example:
                                ' corners 1,2,-3,4 give edges 0→1 and 1→2, skip the edge from -3,
                                ' and give 3→0.
                                For il = 0 To tmpliste.Count - 1
                                    ik = CInt(tmpliste.Item(il))
                                    If ik > 0 Then
                                        ik = ik - 1
                                        If il = tmpliste.Count - 1 Then
                                            ij = CInt(Math.Abs(tmpliste.Item(0)) - 1)
                                        Else
                                            ij = CInt(Math.Abs(tmpliste.Item(il + 1)) - 1)
                                        End If
                                        ' Both indices count positions in the full Entities list,
                                        ' face records included; out-of-range edges are silently
                                        ' skipped.
                                        If ik < tmpDXFPolyine.Entities.Count AndAlso ij < tmpDXFPolyine.Entities.Count Then
                                            Dim vertex1 As AS_Dxf_Import.DXFCustomVertex = CType(tmpDXFPolyine.Entities.Item(ik), AS_Dxf_Import.DXFCustomVertex)
                                            DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, vertex1.point.X, vertex1.point.Y, vertex1.point.Z, xVal1, yVal1, zVal1)
                                            Dim vertex2 As AS_Dxf_Import.DXFCustomVertex = CType(tmpDXFPolyine.Entities.Item(ij), AS_Dxf_Import.DXFCustomVertex)
                                            DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, vertex2.point.X, vertex2.point.Y, vertex2.point.Z, xVal2, yVal2, zVal2)
                                            ' Each edge becomes its own line, so an edge shared by
                                            ' two faces is added twice.
                                            Dim neueLinie As New AS_Line3D(xVal1, yVal1, zVal1, xVal2, yVal2, zVal2, ebeneIndex, farbe, gewicht, stil, isVisible, aktivfarbe, False, ModelSpace.CurrID)
                                            ModelSpace.AddEntity(ModelSpace.CurrID, neueLinie, neueLinie.BoundingBox, _FileSaveIsDirty)
                                        End If
                                    End If
                                Next
                            Else
                                ' Polyline vertex
                            End If
                        End If
                    Next
                Else
                    ' datenübernahme von fremdem format
                    ' nur teilweise
                    Dim tmpPolyline As New AS_BisetPolyline(True)

                    ' Finds the polyline's plane from the first three usable points: anzVertices
                    ' counts accepted points, and gotAxis records success.
                    Dim anzVertices As Integer = 0
                    Dim gotAxis As Boolean = False
                    Dim px1, py1, pz1 As Double
                    Dim px2, py2, pz2 As Double
                    Dim vx, vy, vw As Double
                    Dim x As Integer

                    For x = 0 To tmpDXFPolyine.Entities.Count - 1
                        Dim tmpVertext As AS_Dxf_Import.DXFCustomVertex = CType(tmpDXFPolyine.Entities.Item(x), AS_Dxf_Import.DXFCustomVertex)
                        DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, tmpVertext.point.X, tmpVertext.point.Y, tmpVertext.point.Z, xVal1, yVal1, zVal1)

                        Select Case anzVertices
                            Case 0
                                px1 = xVal1 : py1 = yVal1 : pz1 = zVal1
                                anzVertices = 1
                            ' A second point is accepted only if it lies farther than
                            ' IdentischToleranz from the first, so repeated vertices do not count.
                            Case 1
                                If Mathe.Distance3d(px1, py1, pz1, xVal1, yVal1, zVal1) > AS_Static.IdentischToleranz Then
                                    px2 = xVal1 : py2 = yVal1 : pz2 = zVal1
                                    anzVertices = 2
                                End If
                            ' A third point must differ from the second. A zero return from
                            ' GetNormalVektor means a normal was found. Any other return keeps the
                            ' search going with the next vertex, while the first two points stay
                            ' fixed.
                            Case 2
                                If Mathe.Distance3d(px2, py2, pz2, xVal1, yVal1, zVal1) > AS_Static.IdentischToleranz Then
                                    If Mathe.GetNormalVektor(px1, py1, pz1, px2, py2, pz2, xVal1, yVal1, zVal1, vx, vy, vw, AS_Static.IdentischToleranz) = 0 Then
                                        gotAxis = True
                                        ' The normal is flipped so its w part is not noticeably
                                        ' negative; planes with opposite orientation thus yield
                                        ' the same system.
                                        If vw < (-AS_Static.IdentischToleranz) Then
                                            vx = -vx : vy = -vy : vw = -vw
                                        End If
                                        Exit For
                                    End If
                                End If
                        End Select
                    Next

                    ' Without a plane, for example with fewer than three distinct points, no
                    ' entity is created at all.
                    If gotAxis Then
                        ' The system is built from the first point and that point moved along the
                        ' unit normal, with MatheToleranz.
                        Dim tmpKreuzKoord As New AS_CoordinatenSystem(New AS_Point3d(px1 + vx, py1 + vy, pz1 + vw), New AS_Point3d(px1, py1, pz1), AS_Static.MatheToleranz)
                        Dim xTmpVektor As Double = 0, yTmpVektor As Double = 0
                        ' GetkoordinatenIndex gives the model space index for this plane, and the
                        ' stored plane then replaces the local one so the polyline references the
                        ' model's own instance.
                        Dim tmpLocalEbeneIndex As Integer = ModelSpace.GetkoordinatenIndex(tmpKreuzKoord, 0, 0)
                        tmpKreuzKoord = ModelSpace.Ebene(tmpLocalEbeneIndex)

                        ' hole punkte im "alten" system
                        For x = 0 To tmpDXFPolyine.Entities.Count - 1
                            Dim tmpVertext As AS_Dxf_Import.DXFCustomVertex = CType(tmpDXFPolyine.Entities.Item(x), AS_Dxf_Import.DXFCustomVertex)
                            DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, tmpVertext.point.X, tmpVertext.point.Y, tmpVertext.point.Z, xVal1, yVal1, zVal1)

                            ' Each vertex is expressed in the plane's local x and y axes relative
                            ' to its origin. Distance off the plane is not kept, and the knot z is
                            ' 0.
                            xTmpVektor = Mathe.TransformBy(tmpKreuzKoord.Origin, tmpKreuzKoord.VektorX, xVal1, yVal1, zVal1)
                            yTmpVektor = Mathe.TransformBy(tmpKreuzKoord.Origin, tmpKreuzKoord.VektorY, xVal1, yVal1, zVal1)
                            tmpPolyline.Add(New AS_BisetKnot(xTmpVektor, yTmpVektor, 0, farbe, AS_BisetKnot.AS_BisetKnotType.Knick_Point), False)
                        Next

                        ' As in the lightweight case, closing happens after all knots exist.
                        If tmpDXFPolyine.closed Then
                            tmpPolyline.Close(False)
                        End If

                        Dim termMemo As Boolean = True
                        Dim noSo As Boolean = False
                        Dim tmpRefVektor As New AS_Vector2d(1, 0)

                        ' These values overwrite the shared GraphicProperties just before they are
                        ' handed to the new polyline.
                        AS_FunktionsManger.GraphicProperties.Geschoss = 1
                        AS_FunktionsManger.GraphicProperties.LineQbColor = 1
                        AS_FunktionsManger.GraphicProperties.LineWidth = 1
                        AS_FunktionsManger.GraphicProperties.LineStiple = 1
                        AS_FunktionsManger.GraphicProperties.LayerID = CInt(tmpDXFPolyine.layer.layerTableIndex + AS_Static.DxfLayerStartIndex)
                        AS_FunktionsManger.GraphicProperties.IsVisible = termMemo
                        ' The polyline uses the found plane index and system instead of plane 0,
                        ' so knots in local coordinates are placed back in 3D.
                        Dim tmpBiset As New AS_BisetPolyline3D(ModelSpace.CurrID, tmpLocalEbeneIndex, 0, 0, tmpPolyline, AS_FunktionsManger.GraphicProperties, noSo, tmpRefVektor, tmpKreuzKoord, False)
                        ModelSpace.AddEntity(ModelSpace.CurrID, tmpBiset, tmpBiset.BoundingBox, _FileSaveIsDirty)
                    End If

                End If

            Else
                Dim x As Integer
                ' Bounding-box mode for polylines with other than two vertices visits every
                ' vertex, face records of meshes included.
                For x = 0 To tmpDXFPolyine.Entities.Count - 1
                    Dim tmpVertext As AS_Dxf_Import.DXFCustomVertex = CType(tmpDXFPolyine.Entities.Item(x), AS_Dxf_Import.DXFCustomVertex)
                    ' Here the vertex z is replaced by 0 before the transform, whereas creation
                    ' passes point.Z, so the box can differ in z from the created geometry.
                    DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, tmpVertext.point.X, tmpVertext.point.Y, 0, xVal1, yVal1, zVal1)
                    ' The first point of a fresh box seeds it and sets the switch to 2; all others
                    ' widen it with the max-else-min test.
                    If pBoundingBoxTyp = 1 Then
                        pBoundingBoxTyp = 2
                        maxX = xVal1
                        minX = xVal1
                        maxY = yVal1
                        minY = yVal1
                        maxZ = zVal1
                        minZ = zVal1
                    Else
                        If maxX < xVal1 Then
                            maxX = xVal1
                        Else
                            If minX > xVal1 Then minX = xVal1
                        End If
                        If maxY < yVal1 Then
                            maxY = yVal1
                        Else
                            If minY > yVal1 Then minY = yVal1
                        End If
                        If maxZ < zVal1 Then
                            maxZ = zVal1
                        Else
                            If minZ > zVal1 Then minZ = zVal1
                        End If
                    End If
                Next
            End If
        End If
    End Sub

#End Region

End Class
