' Converts imported DXF 3DFACE, SOLID, CIRCLE and ARC entities into the engine's own line and
' circle elements in ModelSpace, or only widens a running bounding box without creating anything.
' Every routine takes the same inputs: the entity, the nested plane stack pEbenen with its block
' base points pBlockBegins (used up to pCurrEbeneCount), a mode flag pBoundingBoxTyp, and six
' ByRef extent values. Mode 0 creates elements. Mode 1 seeds the extents from the first usable
' point and switches the flag to 2. Mode 2 only widens the extents, so a caller must pass the same
' variables across calls for a scan to accumulate. Points go through DXF_TransformPoint, sizes and
' directions go through DXF_TransformVektor, and colour and layer are derived the same way in each
' routine.
Partial Public Class AS_DrawEngine

    ''' <summary>
    ''' Kopiert DXF ins AS Format
    ''' </summary>
    Sub Dxf3dFace(ByVal entity As AS_Dxf_Import.DXFEntity, ByVal pEbenen() As AS_CoordinatenSystem, _
                  ByVal pBlockBegins() As AS_Point3d, ByVal pCurrEbeneCount As Integer, ByRef pBoundingBoxTyp As Integer, _
                  ByRef maxX As Double, ByRef minX As Double, ByRef maxY As Double, ByRef minY As Double, ByRef maxZ As Double, ByRef minZ As Double)
        ' Zwischenparameter
        Dim hide1, hide2, hide3, hide4, lVisible As Byte
        Dim lColor As Integer
        Dim lStyle, lWidth, lLayerID, layer As Integer
        Dim IsVisible As Boolean
        Dim X1, Y1, Z1, X2, Y2, Z2, X3, Y3, Z3, X4, Y4, Z4 As Double
        Dim GraphicPrimitive As AS_Line3D

        '3Dface ist eine einfache Polylinie
        Dim dxfFace As AS_Dxf_Import.DXF3DFace = entity

        layer = 0
        lColor = 0
        lLayerID = 0
        lWidth = 0
        lStyle = 0
        IsVisible = True


        X1 = 0 : Y1 = 0 : Z1 = 0
        X2 = 0 : Y2 = 0 : Z2 = 0
        X3 = 0 : Y3 = 0 : Z3 = 0
        X4 = 0 : Y4 = 0 : Z4 = 0

        'Die folgenden kommt natürlich besser mit einem API-Aufruf
        If dxfFace.ColorIndex = 256 Then
            lColor = DXFSetQbColor(dxfFace.layer.ColorIndex)
        Else
            lColor = DXFSetQbColor(dxfFace.ColorIndex)
        End If
        lLayerID = 1
        lWidth = 1
        lStyle = 0

        ' All four corners are mapped through the current plane stack before any edge or extent
        ' uses them; a triangular face, whose fourth corner repeats the third, yields a
        ' zero-length third edge.
        DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, dxfFace.Point1.X, dxfFace.Point1.Y, dxfFace.Point1.Z, X1, Y1, Z1)
        DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, dxfFace.Point2.X, dxfFace.Point2.Y, dxfFace.Point2.Z, X2, Y2, Z2)
        DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, dxfFace.Point3.X, dxfFace.Point3.Y, dxfFace.Point3.Z, X3, Y3, Z3)
        DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, dxfFace.Point4.X, dxfFace.Point4.Y, dxfFace.Point4.Z, X4, Y4, Z4)

        hide1 = 0
        hide2 = 0
        hide3 = 0
        hide4 = 0
        ' VisibleFlag holds the DXF invisible-edge bits 1, 2, 4 and 8 for edges 1 to 4, which are
        ' peeled off from the highest down by subtraction. Example: 5 fails > 7, passes > 3 (hide3
        ' = 1, leaving 1), fails > 1, then equals 1 (hide1 = 1), so edges P1-P2 and P3-P4 are
        ' skipped. CByte throws OverflowException for values above 255.
        lVisible = CByte(dxfFace.VisibleFlag)
        If lVisible > 0 Then hide1 = hide1
        If lVisible > 7 Then hide4 = 1 : lVisible = lVisible - 8
        If lVisible > 3 Then hide3 = 1 : lVisible = lVisible - 4
        If lVisible > 1 Then hide2 = 1 : lVisible = lVisible - 2
        If lVisible = 1 Then hide1 = 1


        ' Mode 0 adds one AS_Line3D per visible edge to ModelSpace, all sharing the same colour,
        ' layer, width 1 and style 0.
        If pBoundingBoxTyp = 0 Then
            'Die folgenden kommt natürlich besser mit einem API-Aufruf
            layer = dxfFace.layer.layerTableIndex + DxfLayerStartIndex
            If hide1 = 0 Then
                GraphicPrimitive = New AS_Line3D(X1, Y1, Z1, X2, Y2, Z2, layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
                ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)
            End If
            If hide2 = 0 Then
                GraphicPrimitive = New AS_Line3D(X2, Y2, Z2, X3, Y3, Z3, layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
                ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)
            End If
            If hide3 = 0 Then
                GraphicPrimitive = New AS_Line3D(X3, Y3, Z3, X4, Y4, Z4, layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
                ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)
            End If
            If hide4 = 0 Then
                ' Edge 4 closes the outline from corner 4 back to corner 1.
                GraphicPrimitive = New AS_Line3D(X4, Y4, Z4, X1, Y1, Z1, layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
                ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)
            End If
        Else
            ' Mode 1 seeds all six extents from the first corner whose outgoing edge is visible,
            ' then sets the flag to 2. If all four edges are hidden, nothing is seeded and the
            ' flag stays 1 for the next entity.
            If pBoundingBoxTyp = 1 Then
                If hide1 = 0 Then
                    maxX = X1
                    minX = X1
                    maxY = Y1
                    minY = Y1
                    maxZ = Z1
                    minZ = Z1
                    pBoundingBoxTyp = 2
                ElseIf hide2 = 0 Then
                    maxX = X2
                    minX = X2
                    maxY = Y2
                    minY = Y2
                    maxZ = Z2
                    minZ = Z2
                    pBoundingBoxTyp = 2
                ElseIf hide3 = 0 Then
                    maxX = X3
                    minX = X3
                    maxY = Y3
                    minY = Y3
                    maxZ = Z3
                    minZ = Z3
                    pBoundingBoxTyp = 2
                ElseIf hide4 = 0 Then
                    maxX = X4
                    minX = X4
                    maxY = Y4
                    minY = Y4
                    maxZ = Z4
                    minZ = Z4
                    pBoundingBoxTyp = 2
                End If
            Else
                ' This branch runs in mode 2 only: corner 1 widens the extents. The ElseIf is
                ' enough because max is never below min once seeded, so a value above max cannot
                ' also be below min.
                If hide1 = 0 Then
                    If maxX < X1 Then
                        maxX = X1
                    ElseIf minX > X1 Then
                        minX = X1
                    End If
                    If maxY < Y1 Then
                        maxY = Y1
                    ElseIf minY > Y1 Then
                        minY = Y1
                    End If
                    If maxZ < Z1 Then
                        maxZ = Z1
                    ElseIf minZ > Z1 Then
                        minZ = Z1
                    End If
                End If
            End If
            ' Corners 2 to 4 are checked in both modes 1 and 2, so after seeding, the remaining
            ' visible corners widen the box in the same call; re-checking the seed corner changes
            ' nothing. A corner counts only when the edge starting at it is visible, so a hidden
            ' edge drops its start corner from the extents.
            If hide2 = 0 Then
                If maxX < X2 Then
                    maxX = X2
                ElseIf minX > X2 Then
                    minX = X2
                End If
                If maxY < Y2 Then
                    maxY = Y2
                ElseIf minY > Y2 Then
                    minY = Y2
                End If
                If maxZ < Z2 Then
                    maxZ = Z2
                ElseIf minZ > Z2 Then
                    minZ = Z2
                End If
            End If
            If hide3 = 0 Then
                If maxX < X3 Then
                    maxX = X3
                ElseIf minX > X3 Then
                    minX = X3
                End If
                If maxY < Y3 Then
                    maxY = Y3
                ElseIf minY > Y3 Then
                    minY = Y3
                End If
                If maxZ < Z3 Then
                    maxZ = Z3
                ElseIf minZ > Z3 Then
                    minZ = Z3
                End If
            End If
            If hide4 = 0 Then
                If maxX < X4 Then
                    maxX = X4
                ElseIf minX > X4 Then
                    minX = X4
                End If
                If maxY < Y4 Then
                    maxY = Y4
                ElseIf minY > Y4 Then
                    minY = Y4
                End If
                If maxZ < Z4 Then
                    maxZ = Z4
                ElseIf minZ > Z4 Then
                    minZ = Z4
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Kopiert DXF ins AS Format
    ''' </summary>
    Sub DxfSolid(ByVal entity As AS_Dxf_Import.DXFEntity, ByVal pEbenen() As AS_CoordinatenSystem, _
                 ByVal pBlockBegins() As AS_Point3d, ByVal pCurrEbeneCount As Integer, ByRef pBoundingBoxTyp As Integer, _
                 ByRef maxX As Double, ByRef minX As Double, ByRef maxY As Double, ByRef minY As Double, ByRef maxZ As Double, ByRef minZ As Double)
        ' Zwischenparameter
        Dim X1, Y1, Z1, X2, Y2, Z2, X3, Y3, Z3, X4, Y4, Z4, LOffsX, LOffsY, LOffsZ As Double
        Dim lColor, lStyle, lWidth, lLayerID, layer As Integer
        Dim IsVisible As Boolean
        Dim GraphicPrimitive As AS_Line3D

        'solid ist eine einfache Polylinie
        Dim dxfFace As AS_Dxf_Import.DXFSolid = entity

        layer = 0
        lColor = 0
        lLayerID = 0
        lWidth = 0
        lStyle = 0
        IsVisible = True

        X1 = 0 : Y1 = 0 : Z1 = 0
        X2 = 0 : Y2 = 0 : Z2 = 0
        X3 = 0 : Y3 = 0 : Z3 = 0
        X4 = 0 : Y4 = 0 : Z4 = 0
        ' Unlike in Dxf3dFace, the layer is computed in every mode.
        layer = dxfFace.layer.layerTableIndex + DxfLayerStartIndex

        'Die folgenden kommt natürlich besser mit einem API-Aufruf
        If dxfFace.ColorIndex = 256 Then
            lColor = DXFSetQbColor(dxfFace.layer.ColorIndex)
        Else
            lColor = DXFSetQbColor(dxfFace.ColorIndex)
        End If

        lLayerID = 1
        lWidth = 1
        lStyle = 0
        ' This is the default offset for a direction along Z: the thickness Extrusion is applied
        ' straight along the Z axis. Example: Extrusion 2.5 gives an offset of (0, 0, 2.5).
        LOffsX = 0 : LOffsY = 0 : LOffsZ = dxfFace.Extrusion

        ' Only the X and Y parts of the direction are tested, so any direction within
        ' IdentischToleranz of the Z axis, upward or downward, takes the Else branch with
        ' untransformed corners.
        If Math.Abs(dxfFace.ExtrusionDirection.Y) > IdentischToleranz OrElse Math.Abs(dxfFace.ExtrusionDirection.X) > IdentischToleranz Then
            ' cs is built from the extrusion direction and the origin; its three axis vectors act
            ' as the columns of the rotation applied to each corner below.
            Dim cs As New AS_CoordinatenSystem(New AS_Point3d(dxfFace.ExtrusionDirection.X, dxfFace.ExtrusionDirection.Y, dxfFace.ExtrusionDirection.Z), New AS_Point3d(0, 0, 0), IdentischToleranz)
            Dim Xr1, Xr2, Xr3, Xr4, Yr1, Yr2, Yr3, Yr4, Zr1, Zr2, Zr3, Zr4 As Double
            Dim Px, Py, Pz As Double

            Xr1 = 0 : Yr1 = 0 : Zr1 = 0
            Xr2 = 0 : Yr2 = 0 : Zr2 = 0
            Xr3 = 0 : Yr3 = 0 : Zr3 = 0
            Xr4 = 0 : Yr4 = 0 : Zr4 = 0

            Px = 0 : Py = 0 : Pz = 0

            Px = dxfFace.Point1.X
            Py = dxfFace.Point1.Y
            Pz = dxfFace.Point1.Z
            ' Each corner is rebuilt as Px*VektorX + Py*VektorY + Pz*VektorZ, so its stored
            ' coordinates are read as amounts along the axes of cs. Example: a corner (1, 0, 0)
            ' lands exactly on cs.VektorX.
            Xr1 = Px * cs.VektorX.X + Py * cs.VektorY.X + Pz * cs.VektorZ.X  'Vektoren müssen transponiert werden!!!
            Yr1 = Px * cs.VektorX.Y + Py * cs.VektorY.Y + Pz * cs.VektorZ.Y
            Zr1 = Px * cs.VektorX.Z + Py * cs.VektorY.Z + Pz * cs.VektorZ.Z
            Px = dxfFace.Point2.X
            Py = dxfFace.Point2.Y
            Pz = dxfFace.Point2.Z
            Xr2 = Px * cs.VektorX.X + Py * cs.VektorY.X + Pz * cs.VektorZ.X
            Yr2 = Px * cs.VektorX.Y + Py * cs.VektorY.Y + Pz * cs.VektorZ.Y
            Zr2 = Px * cs.VektorX.Z + Py * cs.VektorY.Z + Pz * cs.VektorZ.Z
            Px = dxfFace.Point3.X
            Py = dxfFace.Point3.Y
            Pz = dxfFace.Point3.Z
            Xr3 = Px * cs.VektorX.X + Py * cs.VektorY.X + Pz * cs.VektorZ.X
            Yr3 = Px * cs.VektorX.Y + Py * cs.VektorY.Y + Pz * cs.VektorZ.Y
            Zr3 = Px * cs.VektorX.Z + Py * cs.VektorY.Z + Pz * cs.VektorZ.Z
            Px = dxfFace.Point4.X
            Py = dxfFace.Point4.Y
            Pz = dxfFace.Point4.Z
            Xr4 = Px * cs.VektorX.X + Py * cs.VektorY.X + Pz * cs.VektorZ.X
            Yr4 = Px * cs.VektorX.Y + Py * cs.VektorY.Y + Pz * cs.VektorZ.Y
            Zr4 = Px * cs.VektorX.Z + Py * cs.VektorY.Z + Pz * cs.VektorZ.Z
            ' The thickness is laid along cs.VektorZ. Example: Extrusion 3 with VektorZ (0, 1, 0)
            ' gives the offset (0, 3, 0).
            Px = dxfFace.Extrusion
            LOffsX = Px * cs.VektorZ.X
            LOffsY = Px * cs.VektorZ.Y
            LOffsZ = Px * cs.VektorZ.Z

            ' The corners are mapped through the plane stack only after the direction rotation;
            ' the offset vector itself is passed through neither DXF_TransformPoint nor
            ' DXF_TransformVektor.
            DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, Xr1, Yr1, Zr1, X1, Y1, Z1)
            DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, Xr2, Yr2, Zr2, X2, Y2, Z2)
            DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, Xr3, Yr3, Zr3, X3, Y3, Z3)
            DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, Xr4, Yr4, Zr4, X4, Y4, Z4)
        Else
            DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, dxfFace.Point1.X, dxfFace.Point1.Y, dxfFace.Point1.Z, X1, Y1, Z1)
            DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, dxfFace.Point2.X, dxfFace.Point2.Y, dxfFace.Point2.Z, X2, Y2, Z2)
            DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, dxfFace.Point3.X, dxfFace.Point3.Y, dxfFace.Point3.Z, X3, Y3, Z3)
            DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, dxfFace.Point4.X, dxfFace.Point4.Y, dxfFace.Point4.Z, X4, Y4, Z4)
        End If


        ' In DXF a four-corner SOLID stores its third and fourth corners crosswise, so its outline
        ' is drawn as 1-2, 1-3, 3-4 and 4-2; a three-corner solid uses 1-2, 1-3 and 2-3.
        If pBoundingBoxTyp = 0 Then
            GraphicPrimitive = New AS_Line3D(X1, Y1, Z1, X2, Y2, Z2, layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
            ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)

            GraphicPrimitive = New AS_Line3D(X1, Y1, Z1, X3, Y3, Z3, layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
            ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)
            If dxfFace.With4Corners Then
                GraphicPrimitive = New AS_Line3D(X3, Y3, Z3, X4, Y4, Z4, layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
                ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)

                GraphicPrimitive = New AS_Line3D(X4, Y4, Z4, X2, Y2, Z2, layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
                ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)
            Else
                GraphicPrimitive = New AS_Line3D(X2, Y2, Z2, X3, Y3, Z3, layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
                ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)
            End If

            ' A zero or negative Extrusion draws only the base outline. Otherwise the top outline
            ' repeats the base edges shifted by the offset, and each used corner gets an edge to
            ' its shifted copy: 4 top plus 4 joining lines for four corners, 3 plus 3 for three.
            If dxfFace.Extrusion > IdentischToleranz Then
                GraphicPrimitive = New AS_Line3D(X1 + LOffsX, Y1 + LOffsY, Z1 + LOffsZ, X2 + LOffsX, Y2 + LOffsY, Z2 + LOffsZ, _
                                                 layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
                ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)

                GraphicPrimitive = New AS_Line3D(X1, Y1, Z1, X1 + LOffsX, Y1 + LOffsY, Z1 + LOffsZ, layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
                ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)

                GraphicPrimitive = New AS_Line3D(X1 + LOffsX, Y1 + LOffsY, Z1 + LOffsZ, X3 + LOffsX, Y3 + LOffsY, Z3 + LOffsZ, layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
                ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)

                GraphicPrimitive = New AS_Line3D(X3, Y3, Z3, X3 + LOffsX, Y3 + LOffsY, Z3 + LOffsZ, layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
                ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)

                If dxfFace.With4Corners Then
                    GraphicPrimitive = New AS_Line3D(X4 + LOffsX, Y4 + LOffsY, Z4 + LOffsZ, X2 + LOffsX, Y2 + LOffsY, Z2 + LOffsZ, _
                                                     layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
                    ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)

                    GraphicPrimitive = New AS_Line3D(X2, Y2, Z2, X2 + LOffsX, Y2 + LOffsY, Z2 + LOffsZ, layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
                    ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)

                    GraphicPrimitive = New AS_Line3D(X4 + LOffsX, Y4 + LOffsY, Z4 + LOffsZ, X3 + LOffsX, Y3 + LOffsY, Z3 + LOffsZ, _
                                                     layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
                    ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)

                    GraphicPrimitive = New AS_Line3D(X4, Y4, Z4, X4 + LOffsX, Y4 + LOffsY, Z4 + LOffsZ, layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
                    ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)
                Else
                    GraphicPrimitive = New AS_Line3D(X2 + LOffsX, Y2 + LOffsY, Z2 + LOffsZ, X3 + LOffsX, Y3 + LOffsY, Z3 + LOffsZ, _
                                                     layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
                    ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)

                    GraphicPrimitive = New AS_Line3D(X2, Y2, Z2, X2 + LOffsX, Y2 + LOffsY, Z2 + LOffsZ, layer, lColor, lWidth, lStyle, IsVisible, lLayerID, False, ModelSpace.CurrID)
                    ModelSpace.AddEntity(ModelSpace.CurrID, GraphicPrimitive, GraphicPrimitive.BoundingBox, _FileSaveIsDirty)
                End If
            End If
        Else
            ' Mode 1 seeds the extents from corner 1 without any check, since a solid has no
            ' hidden edges; both modes then widen the box with the remaining corners.
            If pBoundingBoxTyp = 1 Then
                maxX = X1
                minX = X1
                maxY = Y1
                minY = Y1
                maxZ = Z1
                minZ = Z1
                pBoundingBoxTyp = 2
            Else
                If maxX < X1 Then
                    maxX = X1
                ElseIf minX > X1 Then
                    minX = X1
                End If
                If maxY < Y1 Then
                    maxY = Y1
                ElseIf minY > Y1 Then
                    minY = Y1
                End If
                If maxZ < Z1 Then
                    maxZ = Z1
                ElseIf minZ > Z1 Then
                    minZ = Z1
                End If
            End If

            ' Corners 2 and 3 always count. Corner 4 counts only when With4Corners is set, so a
            ' triangle's unused fourth point never enters the box.
            If maxX < X2 Then
                maxX = X2
            ElseIf minX > X2 Then
                minX = X2
            End If
            If maxY < Y2 Then
                maxY = Y2
            ElseIf minY > Y2 Then
                minY = Y2
            End If
            If maxZ < Z2 Then
                maxZ = Z2
            ElseIf minZ > Z2 Then
                minZ = Z2
            End If

            If maxX < X3 Then
                maxX = X3
            ElseIf minX > X3 Then
                minX = X3
            End If
            If maxY < Y3 Then
                maxY = Y3
            ElseIf minY > Y3 Then
                minY = Y3
            End If
            If maxZ < Z3 Then
                maxZ = Z3
            ElseIf minZ > Z3 Then
                minZ = Z3
            End If

            If dxfFace.With4Corners Then
                If maxX < X4 Then
                    maxX = X4
                ElseIf minX > X4 Then
                    minX = X4
                End If
                If maxY < Y4 Then
                    maxY = Y4
                ElseIf minY > Y4 Then
                    minY = Y4
                End If
                If maxZ < Z4 Then
                    maxZ = Z4
                ElseIf minZ > Z4 Then
                    minZ = Z4
                End If
            End If
            ' The shifted corners widen the box only for a thickness above the tolerance, matching
            ' the lines mode 0 creates. Example: a base corner at Z 0 with offset Z 2.5 raises
            ' maxZ to 2.5.
            If dxfFace.Extrusion > IdentischToleranz Then
                If maxX < X1 + LOffsX Then
                    maxX = X1 + LOffsX
                ElseIf minX > X1 + LOffsX Then
                    minX = X1 + LOffsX
                End If
                If maxY < Y1 + LOffsY Then
                    maxY = Y1 + LOffsY
                ElseIf minY > Y1 + LOffsY Then
                    minY = Y1 + LOffsY
                End If
                If maxZ < Z1 + LOffsZ Then
                    maxZ = Z1 + LOffsZ
                ElseIf minZ > Z1 + LOffsZ Then
                    minZ = Z1 + LOffsZ
                End If

                If maxX < X2 + LOffsX Then
                    maxX = X2 + LOffsX
                ElseIf minX > X2 + LOffsX Then
                    minX = X2 + LOffsX
                End If
                If maxY < Y2 + LOffsY Then
                    maxY = Y2 + LOffsY
                ElseIf minY > Y2 + LOffsY Then
                    minY = Y2 + LOffsY
                End If
                If maxZ < Z2 + LOffsZ Then
                    maxZ = Z2 + LOffsZ
                ElseIf minZ > Z2 + LOffsZ Then
                    minZ = Z2 + LOffsZ
                End If

                If maxX < X3 + LOffsX Then
                    maxX = X3 + LOffsX
                ElseIf minX > X3 + LOffsX Then
                    minX = X3 + LOffsX
                End If
                If maxY < Y3 + LOffsY Then
                    maxY = Y3 + LOffsY
                ElseIf minY > Y3 + LOffsY Then
                    minY = Y3 + LOffsY
                End If
                If maxZ < Z3 + LOffsZ Then
                    maxZ = Z3 + LOffsZ
                ElseIf minZ > Z3 + LOffsZ Then
                    minZ = Z3 + LOffsZ
                End If

                If dxfFace.With4Corners Then
                    If maxX < X4 + LOffsX Then
                        maxX = X4 + LOffsX
                    ElseIf minX > X4 + LOffsX Then
                        minX = X4 + LOffsX
                    End If
                    If maxY < Y4 + LOffsY Then
                        maxY = Y4 + LOffsY
                    ElseIf minY > Y4 + LOffsY Then
                        minY = Y4 + LOffsY
                    End If
                    If maxZ < Z4 + LOffsZ Then
                        maxZ = Z4 + LOffsZ
                    ElseIf minZ > Z4 + LOffsZ Then
                        minZ = Z4 + LOffsZ
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Kopiert DXF ins AS-Format; setzt eiine Blockdefinition fort
    ''' </summary>
    Sub DxfCircle(ByVal entity As AS_Dxf_Import.DXFEntity, _
                  ByVal pEbenen() As AS_CoordinatenSystem, _
                  ByVal pBlockBegins() As AS_Point3d, ByVal pCurrEbeneCount As Integer, _
                  ByRef pBoundingBoxTyp As Integer, _
                  ByRef maxX As Double, ByRef minX As Double, ByRef maxY As Double, ByRef minY As Double, ByRef maxZ As Double, ByRef minZ As Double)
        ' Creates one full circle in plane 0 of ModelSpace, or adds its centre to the extents; the
        ' implicit cast fails at run time if the entity is not a DXFCircle.
        Dim circleEntity As AS_Dxf_Import.DXFCircle

        circleEntity = entity
        Dim l_color As Integer
        Dim l_mx, l_my, l_mz, l_x, l_y, l_z, l_radius, l_ry, l_rz As Double
        l_x = 0.0 : l_y = 0.0 : l_z = 0.0
        l_radius = 0.0
        l_ry = 0.0 : l_rz = 0.0

        l_color = 0

        l_mx = circleEntity.Point1.X
        l_my = circleEntity.Point1.Y
        l_mz = circleEntity.Point1.Z
        ' For a normal within IdentischToleranz of -Z, the DXF arbitrary-axis rule makes the
        ' entity's X axis point along world -X while Y stays, so the centre X is negated. Example:
        ' centre (3, 4) with normal (0, 0, -1) becomes (-3, 4). A normal with a sizable X or Y
        ' part leaves the centre unchanged.
        If Math.Abs(circleEntity.vektorX) < IdentischToleranz AndAlso _
           Math.Abs(circleEntity.vektorY) < IdentischToleranz Then
            If circleEntity.vektorZ < -IdentischToleranz Then
                l_mx = -l_mx
            End If

        End If
        ' The centre goes through the plane stack like any point. The radius is sent through
        ' DXF_TransformVektor as the vector (radius, 0, 0), and only the X component of the result
        ' is kept; l_ry and l_rz are discarded.
        DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, l_mx, l_my, l_mz, l_x, l_y, l_z)
        DXF_TransformVektor(pEbenen, pCurrEbeneCount, circleEntity.radius, 0, 0, l_radius, l_ry, l_rz)

        If pBoundingBoxTyp = 0 Then
            ' In mode 0, circles whose transformed radius reaches MaxRadius are dropped without
            ' any element being created.
            If l_radius < MaxRadius Then
                Dim xR, yR As Double
                Dim GraphicElement As AS_Circle3D
                xR = 1.0
                yR = 0.0
                Dim ebene As Integer = 0
                If circleEntity.ColorIndex = 256 Then
                    l_color = DXFSetQbColor(circleEntity.layer.ColorIndex)
                Else
                    l_color = DXFSetQbColor(circleEntity.ColorIndex)
                End If
                ' GraphicProperties is a class field, not a local. It is filled here and handed to
                ' the AS_Circle3D constructor, so every assignment must come before the New call;
                ' DxfArc refills the same field.
                GraphicProperties.Geschoss = 1
                GraphicProperties.LineQbColor = l_color
                GraphicProperties.LineWidth = 1
                GraphicProperties.LineStiple = 1
                GraphicProperties.LayerID = circleEntity.layer.layerTableIndex + DxfLayerStartIndex
                GraphicProperties.IsVisible = True
                Dim AS_Square As AS_CoordinatenSystem
                AS_Square = ModelSpace.Ebene(ebene)
                ' Only l_x and l_y reach the constructor, together with the plane
                ' ModelSpace.Ebene(0); the transformed l_z is not passed. The start and end angles
                ' are 0 for a full Kreis, and xR = 1, yR = 0 are passed as constants.
                GraphicElement = New AS_Circle3D(ModelSpace.CurrID, ebene, 0, 0, l_x, l_y, l_radius, 0, 0, xR, yR, 0, 0, AS_Circle3D.AS_CircleType.Kreis, GraphicProperties, AS_Square, False)
                ModelSpace.AddEntity(ModelSpace.CurrID, GraphicElement, GraphicElement.BoundingBox, _FileSaveIsDirty)
            End If
        Else
            ' The extent modes record only the transformed centre, so the radius never widens the
            ' box. Example: a lone circle of radius 10 centred at (0, 0, 0) leaves all six extents
            ' at 0.
            If pBoundingBoxTyp = 1 Then
                pBoundingBoxTyp = 2
                maxX = l_x
                minX = l_x
                maxY = l_y
                minY = l_y
                maxZ = l_z
                minZ = l_z
            Else
                ' These are single-line If ... Else If statements: the min test runs only when the
                ' max test fails, which is enough once the extents are seeded.
                If maxX < l_x Then maxX = l_x _
                Else If minX > l_x Then minX = l_x
                If maxY < l_y Then maxY = l_y _
                Else If minY > l_y Then minY = l_y
                If maxZ < l_z Then maxZ = l_z _
                Else If minZ > l_z Then minZ = l_z
            End If
        End If
    End Sub
    ''' <summary>
    ''' Kopiert DXF ins AS-Format; setzt eine Blockdefinition fort
    ''' </summary>
    Sub DxfArc(ByVal entity As AS_Dxf_Import.DXFEntity, ByVal pEbenen() As AS_CoordinatenSystem, _
               ByVal pBlockBegins() As AS_Point3d, ByVal pArcDirections() As Boolean, ByVal pCurrEbeneCount As Integer, _
               ByRef pBoundingBoxTyp As Integer, _
               ByRef maxX As Double, ByRef minX As Double, ByRef maxY As Double, ByRef minY As Double, ByRef maxZ As Double, ByRef minZ As Double)
        Dim arcEntity As AS_Dxf_Import.DXFArc
        ' Creates one circular segment (Kreissegment) from start and end angles, or adds its
        ' centre to the extents; entities of another type fail the implicit cast at run time.
        arcEntity = entity

        Dim i, l_color As Integer
        Dim l_mx, l_my, l_mz, l_x, l_y, l_z, l_vx, l_vy, l_vz, l_radius As Double
        Dim las, lae, xS, yS, zS, xE, yE, zE As Double
        Dim Raus As Boolean
        Dim GraphicElement As AS_Circle3D

        l_x = 0.0 : l_y = 0.0 : l_z = 0.0
        l_vx = 0.0 : l_vy = 0.0 : l_vz = 0.0
        l_radius = 0.0
        xS = 0.0 : yS = 0.0 : zS = 0.0
        las = 0.0
        lae = 0.0
        xE = 0.0 : yE = 0.0 : zE = 0.0
        Raus = True

        las = arcEntity.startAngle
        lae = arcEntity.endAngle

        l_mx = arcEntity.Point1.X
        l_my = arcEntity.Point1.Y
        l_mz = arcEntity.Point1.Z

        ' A normal near -Z mirrors the arc across the Y axis. The centre X flips, each angle a
        ' becomes 180 - a, and start and end swap so the arc still runs counter-clockwise.
        ' Example: 0 to 90 becomes 180 to 90, and after the swap 90 to 180, the same quarter
        ' mirrored.
        If Math.Abs(arcEntity.vektorX) < IdentischToleranz AndAlso _
           Math.Abs(arcEntity.vektorY) < IdentischToleranz Then
            If arcEntity.vektorZ < -IdentischToleranz Then
                l_mx = -l_mx
                las = 180 - las
                lae = 180 - lae
                Mathe.Swap(las, lae)
            End If
        End If

        DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, l_mx, l_my, l_mz, l_x, l_y, l_z)
        ' The radius is scaled by the same rule as in DxfCircle, taking the X component of the
        ' transformed (radius, 0, 0). The values written to l_vy and l_vz here are overwritten
        ' below.
        DXF_TransformVektor(pEbenen, pCurrEbeneCount, arcEntity.radius, 0, 0, l_radius, l_vy, l_vz)

        ' Each angle is turned into a direction vector (cos, sin), sent through
        ' DXF_TransformVektor, and read back with Mathe.GetAngle from the origin, so the angles
        ' follow any rotation the plane stack applies. Start and end are converted one after the
        ' other because l_vx, l_vy and l_vz are reused.
        xS = Mathe.Cos(las)
        yS = Mathe.Sin(las)
        zS = 0
        DXF_TransformVektor(pEbenen, pCurrEbeneCount, xS, yS, 0, l_vx, l_vy, l_vz)
        las = Mathe.GetAngle(0, 0, l_vx, l_vy)
        xE = Mathe.Cos(lae)
        yE = Mathe.Sin(lae)
        zE = 0
        DXF_TransformVektor(pEbenen, pCurrEbeneCount, xE, yE, 0, l_vx, l_vy, l_vz)
        lae = Mathe.GetAngle(0, 0, l_vx, l_vy)

        ' Each plane level whose pArcDirections entry is True reverses the sweep, and the loop
        ' only tracks their parity. Example: one True level swaps start and end, while two True
        ' levels cancel out. pArcDirections must hold at least pCurrEbeneCount entries.
        Dim g_Richt2 As Boolean = False
        For i = pCurrEbeneCount - 1 To 0 Step -1
            If pArcDirections(i) Then
                g_Richt2 = Not g_Richt2
            End If
        Next
        If g_Richt2 Then
            Mathe.Swap(las, lae)
        End If

        If pBoundingBoxTyp = 0 Then

            ' Arcs get twice the radius limit of full circles. Below MaxRadius * 2 the element is
            ' built first, so that its bounding box can be inspected before it is added.
            If l_radius < MaxRadius * 2 Then
                Dim xR, yR As Double
                xR = 1.0
                yR = 0.0
                Dim ebene As Integer = 0
                l_color = 0
                If arcEntity.ColorIndex = 256 Then
                    l_color = DXFSetQbColor(arcEntity.layer.ColorIndex)
                Else
                    l_color = DXFSetQbColor(arcEntity.ColorIndex)
                End If
                GraphicProperties.Geschoss = 1
                GraphicProperties.LineQbColor = l_color
                GraphicProperties.LineWidth = 1
                GraphicProperties.LineStiple = 1
                GraphicProperties.LayerID = arcEntity.layer.layerTableIndex + DxfLayerStartIndex
                GraphicProperties.IsVisible = True
                Dim AS_Square As AS_CoordinatenSystem
                AS_Square = ModelSpace.Ebene(ebene)
                GraphicElement = New AS_Circle3D(ModelSpace.CurrID, ebene, 0, 0, l_x, l_y, l_radius, 0, 0, xR, yR, las, lae, AS_Circle3D.AS_CircleType.Kreissegment, GraphicProperties, AS_Square, False)
                ' For a radius above MaxRadius / 2, the built segment is kept only if its box is
                ' shorter than MaxLineLength along X, Y and Z. A long enough span in any axis sets
                ' Raus to False, and the element is never added. Smaller radii skip this test.
                Raus = True
                If l_radius > MaxRadius / 2 Then
                    If GraphicElement.BoundingBox.MaxX - GraphicElement.BoundingBox.MinX < MaxLineLength AndAlso _
                       GraphicElement.BoundingBox.MaxY - GraphicElement.BoundingBox.MinY < MaxLineLength AndAlso _
                       GraphicElement.BoundingBox.MaxZ - GraphicElement.BoundingBox.MinZ < MaxLineLength Then
                    Else
                        Raus = False
                    End If
                End If
                If Raus Then ModelSpace.AddEntity(ModelSpace.CurrID, GraphicElement, GraphicElement.BoundingBox, _FileSaveIsDirty)
            End If

        Else
            ' As for circles, only the transformed centre enters the extents, not the span of the
            ' arc.
            If pBoundingBoxTyp = 1 Then
                pBoundingBoxTyp = 2
                maxX = l_x
                minX = l_x
                maxY = l_y
                minY = l_y
                maxZ = l_z
                minZ = l_z
            Else
                If maxX < l_x Then maxX = l_x _
                Else If minX > l_x Then minX = l_x
                If maxY < l_y Then maxY = l_y _
                Else If minY > l_y Then minY = l_y
                If maxZ < l_z Then maxZ = l_z _
                Else If minZ > l_z Then minZ = l_z
            End If
        End If
    End Sub


End Class
