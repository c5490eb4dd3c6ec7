' Imports a DXF drawing into the model space, or measures its extent without importing it.
' FileOpenDxf loads the file and passes each top-level entity to a handler chosen by its exact
' runtime type. DxfInsert pushes a coordinate frame for each block reference and recurses into the
' block's entities. Every handler maps its DXF coordinates through the frame stack with
' DXF_TransformPoint or DXF_TransformVektor. It then either adds a model entity or folds the
' result into a bounding box. The frame stack, block base points, arc directions and bounding-box
' state travel together as shared arguments through every call.
Imports System.IO
Imports CyviNor.AS_Circle3D
Imports CyviNor.AS_BoundingBox

Partial Public Class AS_DrawEngine

#Region "Dxf"

  ''' <summary>
  ''' Returns False without touching the model when the file is missing or lacks a .dxf extension,
  ''' and True otherwise. When pGetBoudingBox is True, only pBoudingBox is written and the three
  ''' update flags stay as the caller passed them. When it is False, the model's DXF layer table is
  ''' rebuilt, entities are added, and the three flags are set to True.
  ''' </summary>
  Public Function FileOpenDxf( _
                            ByVal pFilename As String, _
                            ByVal pGetBoudingBox As Boolean, _
                            ByVal pFactor As Double, _
                            ByVal pOrigin As AS_Point3d, _
                            ByRef pUpdateControls As Boolean, _
                            ByRef pUpdatePosition As Boolean, _
                            ByRef pUpdateDisplay As Boolean, _
                            ByRef pBoudingBox As AS_BoundingBox) As Boolean


    Dim iResult As Boolean = False
    Dim dxfFileExists As Boolean = False
    Dim dxfFileIsOK As Boolean = False
    Dim boundingBoxTyp As Integer

    dxfFileIsOK = True

#Region "Dxf"

    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    '   Dxf

    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Dim result As Boolean = False
    ' EndsWith with ignoreCase True accepts ".DXF" as well as ".dxf". Passing Nothing as the
    ' culture uses the current culture.
    If File.Exists(pFilename) AndAlso (pFilename.EndsWith(".dxf", True, Nothing)) Then
      result = True
    End If

    If result Then

      ModelSpace.NewBV()

      Dim DxfFile As New AS_Dxf_Import.CADImage

      ' All entities and layers are read from this CADImage. Nothing further is read from the file
      ' after this call.
      DxfFile.LoadFromFile(pFilename)
      Dim currheight As Double = 0.0
      Dim dxfPolyLineIsOpen As Boolean = False
      Dim dxfPolylinePoints As New ArrayList
      Dim dxfVertexCount As Integer = 0

      Dim dxfRotatedText As Boolean = False
      Dim dxfIsVisible As Boolean = False
      Dim currTextAlign As New AS_Vector2d(0, 0)

      'DXF-vars
      Dim dxfColorD As Integer = 0
      Dim dxfColor As Integer = 0
      Dim dxflayer_colorTableIndex As Integer = 0
      Dim dxflineWeight As Integer = 0
      Dim dxfLinetype As Integer = 0

      Dim maxx As Double = 0.0
      Dim minx As Double = 0.0
      Dim maxy As Double = 0.0
      Dim miny As Double = 0.0
      Dim maxz As Double = 0.0
      Dim minz As Double = 0.0

      Dim dxfDBCommentRec As Integer = 0

      ' Slot 0 holds the file-to-model frame, and each nested block reference takes the next slot.
      ' Eleven slots allow ten levels of nesting, and DxfInsert skips any reference that would go
      ' deeper.
      Dim dxfEbenen(10) As AS_CoordinatenSystem
      Dim dxfBlockBegins(10) As AS_Point3d
      Dim dxfArcDirections(10) As Boolean
      Dim dxfEbeneCount As Integer

      ' The root frame has axes of length 1/pFactor and its origin at pOrigin. A DXF point (5000,
      ' 2000, 0) with pFactor 1000 and origin (0, 0, 0) therefore lands at (5, 2, 0).
      dxfEbenen(0) = New AS_CoordinatenSystem( _
                                        New AS_Vector3d((1 / pFactor), 0.0, 0.0), _
                                        New AS_Vector3d(0.0, (1 / pFactor), 0.0), _
                                        New AS_Vector3d(0.0, 0.0, (1 / pFactor)), _
                                        New AS_Point3d(pOrigin.X, pOrigin.Y, pOrigin.Z))
      ' The root level has a zero block base, so DXF_TransformPoint subtracts nothing at level 0.
      dxfBlockBegins(0) = New AS_Point3d(0, 0, 0)
      dxfEbeneCount = 1
      ' Shared bounding-box state: 0 means create model entities, 1 means measure with nothing
      ' seen yet, and 2 means measure with the box already seeded. The handlers move it from 1 to
      ' 2 through the ByRef parameter.
      boundingBoxTyp = 0

      If pGetBoudingBox Then
        boundingBoxTyp = 1
      Else
        ' In create mode the layer table is rebuilt from the file, with one visible layer per DXF
        ' layer in file order. Entities address these layers as layerTableIndex plus
        ' AS_Static.DxfLayerStartIndex.
        ModelSpace.LayersDxfTable.Clear()

        With DxfFile.layers
          For i As Integer = 0 To .Entities.Count - 1
            Dim dxfLayer1 As AS_Dxf_Import.DXFLayer = CType(.Entities(i), AS_Dxf_Import.DXFLayer)
            Dim modellayerD As AS_ModelSpace.AS_Layer = New AS_ModelSpace.AS_Layer(dxfLayer1.name)
            modellayerD.IsVisible = True
            ModelSpace.LayersDxfTable.Add(modellayerD)
          Next
        End With

      End If

      ' Entities are handled in file order with frame count 1, so only the root frame applies
      ' unless DxfInsert pushes more.
      For i As Integer = 0 To DxfFile.FEntities.Entities.Count - 1
        Dim currDXFEntity As AS_Dxf_Import.DXFEntity = CType(DxfFile.FEntities.Entities(i), AS_Dxf_Import.DXFEntity)

        ' GetType Is compares exact runtime types, so a type derived from one of these classes
        ' matches no branch and is skipped. Ten entity types are dispatched here.
        If (currDXFEntity.GetType Is GetType(AS_Dxf_Import.DXFInsert)) Then
          DxfInsert(currDXFEntity, _
                          dxfEbenen, _
                          dxfBlockBegins, _
                          dxfArcDirections, _
                          dxfEbeneCount, _
                          boundingBoxTyp, _
                          maxx, minx, maxy, miny, maxz, minz)
        ElseIf currDXFEntity.GetType Is GetType(AS_Dxf_Import.DXFLine) Then
          DxfLine(currDXFEntity, _
                            dxfEbenen, _
                            dxfBlockBegins, _
                            dxfEbeneCount, _
                            boundingBoxTyp, _
                            maxx, minx, maxy, miny, maxz, minz)

        ElseIf currDXFEntity.GetType Is GetType(AS_Dxf_Import.DXFPoint) Then
          DxfPoint(currDXFEntity, _
                           dxfEbenen, _
                           dxfBlockBegins, _
                           dxfEbeneCount, _
                           boundingBoxTyp, _
                           maxx, minx, maxy, miny, maxz, minz)

        ElseIf currDXFEntity.GetType Is GetType(AS_Dxf_Import.DXF_LWPolyLine) Then
          DxfLWPolyline(currDXFEntity, _
                                dxfEbenen, _
                                dxfBlockBegins, _
                                dxfEbeneCount, _
                                boundingBoxTyp, _
                                maxx, minx, maxy, miny, maxz, minz)

        ElseIf currDXFEntity.GetType Is GetType(AS_Dxf_Import.DXFPolyLine) Then

          DxfPolyline(currDXFEntity, _
                               dxfEbenen, _
                               dxfBlockBegins, _
                               dxfEbeneCount, _
                               boundingBoxTyp, _
                               maxx, minx, maxy, miny, maxz, minz)

        ElseIf currDXFEntity.GetType Is GetType(AS_Dxf_Import.DXF3DFace) Then

          Dxf3dFace(currDXFEntity, _
                          dxfEbenen, _
                          dxfBlockBegins, _
                          dxfEbeneCount, _
                          boundingBoxTyp, _
                          maxx, minx, maxy, miny, maxz, minz)

        ElseIf currDXFEntity.GetType Is GetType(AS_Dxf_Import.DXFSolid) Then
          DxfSolid(currDXFEntity, _
                         dxfEbenen, _
                         dxfBlockBegins, _
                         dxfEbeneCount, _
                         boundingBoxTyp, _
                         maxx, minx, maxy, miny, maxz, minz)

        ElseIf currDXFEntity.GetType Is GetType(AS_Dxf_Import.DXFCircle) Then
          DxfCircle(currDXFEntity, _
                          dxfEbenen, _
                          dxfBlockBegins, _
                          dxfEbeneCount, _
                          boundingBoxTyp, _
                          maxx, minx, maxy, miny, maxz, minz)

        ElseIf currDXFEntity.GetType Is GetType(AS_Dxf_Import.DXFArc) Then

          DxfArc(currDXFEntity, _
                       dxfEbenen, _
                       dxfBlockBegins, _
                       dxfArcDirections, _
                       dxfEbeneCount, _
                       boundingBoxTyp, _
                       maxx, minx, maxy, miny, maxz, minz)

        ElseIf currDXFEntity.GetType Is GetType(AS_Dxf_Import.DXFText) Then

          DxfText(currDXFEntity, _
                      dxfEbenen, _
                      dxfBlockBegins, _
                      dxfEbeneCount, _
                      boundingBoxTyp, _
                      maxx, minx, maxy, miny, maxz, minz)
        End If
      Next


      ' If no handler ever seeded the box, its limits stay at the initial zeros.
      If pGetBoudingBox Then
        pBoudingBox = New AS_BoundingBox(maxx, minx, maxy, miny, maxz, minz)
      Else
        pUpdateControls = True
        pUpdatePosition = True
        pUpdateDisplay = True

        iResult = True

        ' The model is updated first, then the view is reset and zoomed to the new content.
        ' Finally, the freshly imported model is marked as not needing a save.
        ModelSpace.UpdateModel(dxfFileIsOK)
        _CurrKreuzCoord = New AS_CoordinatenSystem(New AS_Point3d(0, 0, 1), New AS_Point3d(0, 0, 0), AS_Static.IdentischToleranz)
        SetCurrPlan(False)
        ZoomToFit(True)

        _FileSaveIsDirty = False
      End If

      ' Measuring mode also returns True, so the return value only reports whether the file was
      ' accepted.
      Return True
    Else
      Return False
    End If

    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    '   Ende Dxf

    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

#End Region

  End Function

  ''' <summary>
  ''' Handles a block reference by pushing one frame built from its insertion point, rotation and
  ''' scale. It records the block's base point and whether arcs flip, then dispatches the block's
  ''' entities with the deeper frame count. Because pCurrEbeneCount is ByVal, the push is undone on
  ''' return. A sibling reference at the same depth simply overwrites the same slot. Does nothing
  ''' when the block is missing or no slot is left.
  ''' </summary>
  Public Sub DxfInsert(ByVal entity As AS_Dxf_Import.DXFEntity, _
                                                ByVal pEbenen() As AS_CoordinatenSystem, _
                                                ByVal pBlockBegins() As AS_Point3d, _
                                                ByVal pArcDirections() As Boolean, _
                                                ByVal pCurrEbeneCount As Integer, _
                                                            ByRef boundingBoxTyp As Integer, _
                                                            ByRef maxX As Double, _
                                                            ByRef minX As Double, _
                                                            ByRef maxY As Double, _
                                                            ByRef minY As Double, _
                                                            ByRef maxZ As Double, _
                                                            ByRef minZ As Double)

    Dim currInsert As AS_Dxf_Import.DXFInsert = CType(entity, AS_Dxf_Import.DXFInsert)

    ' The depth guard checks all three arrays, so the write to slot pCurrEbeneCount after the
    ' increment below stays in range.
    If (currInsert.FBlock IsNot Nothing) AndAlso _
       pCurrEbeneCount < pEbenen.Length AndAlso _
       pCurrEbeneCount < pBlockBegins.Length AndAlso _
       pCurrEbeneCount < pArcDirections.Length Then

      Dim basisx0, basisy0, basisz0 As Double
      Dim dxflayer_colorTableIndex As Integer = 0
      Dim dxfColor As Integer = 0
      Dim dxfColorD As Integer = 0
      Dim dxflayerBK_colorTableIndex As Integer = 0
      Dim dxfDBCommentRec As Integer = 0

      Dim cos, sin As Double

      Dim dxfm As AS_Dxf_Import.DXFMatrix

      Dim posX, posY, posZ As Double

      Dim lastscaleX As Double
      Dim scaleX, scaleY, scaleZ As Double

      Dim currangle As Double

      scaleX = currInsert.Scale.X
      scaleY = currInsert.Scale.Y
      scaleZ = currInsert.Scale.Z

      posX = currInsert.Point1.X
      posY = currInsert.Point1.Y
      posZ = currInsert.Point1.Z
      currangle = currInsert.angle

      ' An extrusion direction along negative Z mirrors the reference's object X axis. To follow
      ' that, the insertion X and the X scale are negated and the angle is reflected as 360 minus
      ' the angle.
      If Math.Abs(currInsert.vektorX) < AS_Static.IdentischToleranz AndAlso Math.Abs(currInsert.vektorY) < AS_Static.IdentischToleranz Then
        If currInsert.vektorZ < -AS_Static.IdentischToleranz Then
          posX = -posX
          scaleX = -scaleX
          currangle = 360 - currangle
        End If
      End If

      basisx0 = currInsert.FBlock.beginPoint.X
      basisy0 = currInsert.FBlock.beginPoint.Y
      basisz0 = currInsert.FBlock.beginPoint.Z

      If currInsert.FBlock.Name = "2pfa4_gruen" Then
        dxfColor = dxfColor
      End If
      If Math.Abs(scaleX - -0.8) < 0.0001 AndAlso Math.Abs(scaleY - -0.8) < 0.0001 AndAlso Math.Abs(scaleZ - -0.8) < 0.0001 Then
        dxfColor = dxfColor
      End If

      If (Math.Abs(currInsert.angle) > AS_Static.IdentischToleranz) Then
        dxfColor = dxfColor
      End If

      ' Because cos(-a) = cos a and sin(-a) = -sin a, the frame below gets X axis scaleX·(cos a,
      ' sin a) and Y axis scaleY·(-sin a, cos a). This is a counter-clockwise rotation by the
      ' reference angle.
      cos = Mathe.Cos(-currangle)
      sin = Mathe.Sin(-currangle)

      dxfm = currInsert.Matrix

      pCurrEbeneCount = pCurrEbeneCount + 1
      ' Example with a quarter-turn angle and scale 1: the X axis becomes (0, 1) and the Y axis
      ' (-1, 0). A block point (1, 0) relative to the base therefore ends up one unit along +Y
      ' from the insertion point. Z is only scaled, never rotated.
      pEbenen(pCurrEbeneCount - 1) = New AS_CoordinatenSystem( _
                                                                New AS_Vector3d(scaleX * cos, scaleX * -sin, 0.0), _
                                                                New AS_Vector3d(scaleY * sin, scaleY * cos, 0.0), _
                                                                New AS_Vector3d(0, 0, scaleZ), _
                                                                New AS_Point3d(posX, posY, posZ))
      ' The block's base point is subtracted from child coordinates before this frame is applied,
      ' so the base point lands exactly on the insertion point.
      pBlockBegins(pCurrEbeneCount - 1) = New AS_Point3d(basisx0, basisy0, basisz0)

      ' Exactly one negative scale among X and Y mirrors the geometry, which reverses the turning
      ' sense of arcs. Equal signs, or a scale within tolerance of zero, leave the flag False.
      Dim dxfArcDir As Boolean = False
      If scaleX > AS_Static.IdentischToleranz Then
        If scaleY < -AS_Static.IdentischToleranz Then dxfArcDir = True
      ElseIf scaleX < -AS_Static.IdentischToleranz Then
        If scaleY > AS_Static.IdentischToleranz Then dxfArcDir = True
      End If
      pArcDirections(pCurrEbeneCount - 1) = dxfArcDir

      dxflayer_colorTableIndex = 1
      dxfColor = 2
      dxfColorD = 1
      dxflayerBK_colorTableIndex = 1
      dxfDBCommentRec = 0

      lastscaleX = currInsert.Scale.X

      ' Eight entity types are dispatched from inside a block: nested references, both polyline
      ' kinds, lines, 3D faces, circles, arcs and text. Point and solid entities in a block match
      ' no branch.
      For j As Integer = 0 To currInsert.FBlock.Entities.Count - 1
        entity = CType(currInsert.FBlock.Entities(j), AS_Dxf_Import.DXFEntity)

        If (entity.GetType Is GetType(AS_Dxf_Import.DXFInsert)) Then

          ' The incremented count is passed on, so a nested reference pushes its frame one slot
          ' deeper. Its children are transformed first by that frame and then by this one.
          DxfInsert(entity,
                       pEbenen,
                       pBlockBegins,
                       pArcDirections,
                       pCurrEbeneCount,
                       boundingBoxTyp,
                       maxX, minX, maxY, minY, maxZ, minZ)

        ElseIf (entity.GetType Is GetType(AS_Dxf_Import.DXF_LWPolyLine)) Then

          DxfLWPolyline(entity,
                                      pEbenen,
                                      pBlockBegins,
                                      pCurrEbeneCount,
                                      boundingBoxTyp,
                                       maxX, minX, maxY, minY, maxZ, minZ)

        ElseIf (entity.GetType Is GetType(AS_Dxf_Import.DXFPolyLine)) Then

          DxfPolyline(entity,
                                    pEbenen,
                                    pBlockBegins,
                                    pCurrEbeneCount,
                                    boundingBoxTyp,
                                     maxX, minX, maxY, minY, maxZ, minZ)

        ElseIf (entity.GetType Is GetType(AS_Dxf_Import.DXFLine)) Then

          DxfLine(entity,
                       pEbenen,
                      pBlockBegins,
                      pCurrEbeneCount,
                      boundingBoxTyp,
                      maxX, minX, maxY, minY, maxZ, minZ)


        ElseIf (entity.GetType Is GetType(AS_Dxf_Import.DXF3DFace)) Then

          Dxf3dFace(entity,
                       pEbenen,
                       pBlockBegins,
                       pCurrEbeneCount,
                       boundingBoxTyp,
                       maxX, minX, maxY, minY, maxZ, minZ)

        ElseIf (entity.GetType Is GetType(AS_Dxf_Import.DXFCircle)) Then

          DxfCircle(entity,
                          pEbenen,
                          pBlockBegins,
                          pCurrEbeneCount,
                          boundingBoxTyp,
                          maxX, minX, maxY, minY, maxZ, minZ)

        ElseIf (entity.GetType Is GetType(AS_Dxf_Import.DXFArc)) Then

          DxfArc(entity,
                       pEbenen,
                       pBlockBegins,
                       pArcDirections,
                       pCurrEbeneCount,
                       boundingBoxTyp,
                       maxX, minX, maxY, minY, maxZ, minZ)

        ElseIf (entity.GetType Is GetType(AS_Dxf_Import.DXFText)) Then

          DxfText(entity,
                      pEbenen,
                      pBlockBegins,
                      pCurrEbeneCount,
                      boundingBoxTyp,
                      maxX, minX, maxY, minY, maxZ, minZ)
        End If
      Next


    End If
  End Sub

  ''' <summary>
  ''' Maps a point from the innermost frame outward to model coordinates. At each level from
  ''' pEbeneCount - 1 down to 0, the level's block base is subtracted and then the level's axes and
  ''' origin are applied. With a count of 0 the loop does not run and the result parameters keep
  ''' their incoming values.
  ''' </summary>
  Public Sub DXF_TransformPoint(ByVal pEbenen() As AS_CoordinatenSystem, _
                                        ByVal pBlockBegins() As AS_Point3d, _
                                        ByVal pEbeneCount As Integer, _
                                        ByVal pX As Double, _
                                        ByVal pY As Double, _
                                        ByVal pZ As Double, _
                                        ByRef pResX As Double, _
                                        ByRef pResY As Double, _
                                        ByRef pResZ As Double)

    ' Example with two levels, where level 1 is an unrotated, unscaled reference at (10, 0, 0) and
    ' its block base is (1, 0, 0). The input (3, 0, 0) becomes (2, 0, 0) and then (12, 0, 0).
    ' Level 0 then divides by pFactor and adds pOrigin.
    For i As Integer = pEbeneCount - 1 To 0 Step -1
      pX -= pBlockBegins(i).X
      pY -= pBlockBegins(i).Y
      pZ -= pBlockBegins(i).Z

      pResX = pEbenen(i).Origin.X + pX * pEbenen(i).VektorX.X + pY * pEbenen(i).VektorY.X + pZ * pEbenen(i).VektorZ.X
      pResY = pEbenen(i).Origin.Y + pX * pEbenen(i).VektorX.Y + pY * pEbenen(i).VektorY.Y + pZ * pEbenen(i).VektorZ.Y
      pResZ = pEbenen(i).Origin.Z + pX * pEbenen(i).VektorX.Z + pY * pEbenen(i).VektorY.Z + pZ * pEbenen(i).VektorZ.Z
      ' The result of this level becomes the input of the next outer one. At level 0 the loop
      ' ends, so no copy is needed.
      If i > 0 Then
        pX = pResX
        pY = pResY
        pZ = pResZ
      End If
    Next

  End Sub

  ''' <summary>
  ''' Like DXF_TransformPoint but for directions and lengths, so block bases and origins are
  ''' ignored. Only the scale and rotation of each level act on the vector.
  ''' </summary>
  Public Sub DXF_TransformVektor(ByVal pEbenen() As AS_CoordinatenSystem, _
                                        ByVal pEbeneCount As Integer, _
                                        ByVal pX As Double, _
                                        ByVal pY As Double, _
                                        ByVal pZ As Double, _
                                        ByRef pResX As Double, _
                                        ByRef pResY As Double, _
                                        ByRef pResZ As Double)


    For i As Integer = pEbeneCount - 1 To 0 Step -1
      pResX = pX * pEbenen(i).VektorX.X + pY * pEbenen(i).VektorY.X + pZ * pEbenen(i).VektorZ.X
      pResY = pX * pEbenen(i).VektorX.Y + pY * pEbenen(i).VektorY.Y + pZ * pEbenen(i).VektorZ.Y
      pResZ = pX * pEbenen(i).VektorX.Z + pY * pEbenen(i).VektorY.Z + pZ * pEbenen(i).VektorZ.Z
      If i > 0 Then
        pX = pResX
        pY = pResY
        pZ = pResZ
      End If
    Next


  End Sub

  ''' <summary>
  ''' Places a single-line text at its transformed insertion point. The height is taken from the X
  ''' component of the height vector after it passes through the frame stack. In measuring mode only
  ''' the insertion point enters the box; the text's extent is not counted.
  ''' </summary>
  Public Sub DxfText(ByVal entity As AS_Dxf_Import.DXFEntity, _
                             ByVal pEbenen() As AS_CoordinatenSystem, _
                             ByVal pBlockBegins() As AS_Point3d, _
                             ByVal pCurrEbeneCount As Integer, _
                             ByRef pBoundingBoxTyp As Integer, _
                             ByRef maxX As Double, _
                             ByRef minX As Double, _
                             ByRef maxY As Double, _
                             ByRef minY As Double, _
                             ByRef maxZ As Double, _
                             ByRef minZ As Double)

    Dim currText As AS_Dxf_Import.DXFText = CType(entity, AS_Dxf_Import.DXFText)

    Dim dxfLayerID As Integer = 0
    Dim dxfColor As Integer = 0
    Dim dxfColorD As Integer = 0
    Dim dxflineWeight As Integer = 0
    Dim dxfLineType As Integer = 0
    Dim dxfIsVisible As Boolean = True

    Dim currPosX, currPosY, currPosZ As Double
    Dim currPosX2 As Double = 0.0, currPosY2 As Double = 0.0, currPosZ2 As Double = 0.0
    Dim currVektorX2 As Double = 0.0, currVektorY2 As Double = 0.0, currVektorZ2 As Double = 0.0

    dxfColor = 0
    dxfColorD = 1
    dxflineWeight = 1
    dxfLineType = 0

    currPosX = currText.point.X
    currPosY = currText.point.Y
    currPosZ = currText.point.Z

    DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, _
                                  currPosX, currPosY, currPosZ, _
                                  currPosX2, currPosY2, currPosZ2)

    ' The vector (height, 0, 0) picks up every level's scale and rotation. Only its X component,
    ' currVektorX2, is used as the height below.
    DXF_TransformVektor(pEbenen, pCurrEbeneCount, _
                                  currText.height, 0, 0, _
                                  currVektorX2, currVektorY2, currVektorZ2)


    ' In create mode the shared GraphicProperties object is filled just before the constructor
    ' that receives it. That object must not be changed between these assignments and the
    ' AS_Text3d call.
    If pBoundingBoxTyp = 0 Then
      Dim currThickness As Double = 1
      Dim relAngle As Double = 0
      Dim qbColor As Integer = 0
      ' In the DXF standard, colour index 256 means "by layer", so the layer's colour index is
      ' used instead of the entity's.
      If (currText.ColorIndex = 256) Then
        qbColor = DXFSetQbColor(currText.layer.ColorIndex)
      Else
        qbColor = DXFSetQbColor(currText.ColorIndex)
      End If
      AS_FunktionsManger.GraphicProperties.Geschoss = 1
      AS_FunktionsManger.GraphicProperties.LineQbColor = qbColor
      AS_FunktionsManger.GraphicProperties.LineWidth = 1
      AS_FunktionsManger.GraphicProperties.LineStiple = 1
      AS_FunktionsManger.GraphicProperties.LayerID = currText.layer.layerTableIndex + AS_Static.DxfLayerStartIndex
      AS_FunktionsManger.GraphicProperties.IsVisible = True

      Dim textType As AS_Text3d.TextType = AS_Text3d.TextType.Regular

      Dim textAlignHor As AS_Text3d.AlighHor = AS_Text3d.AlighHor.Left
      Dim textAlignVert As AS_Text3d.AlighVert = AS_Text3d.AlighVert.Bottom

      ' Only vAlign 1 changes the vertical alignment, to Top. Zero and every other value keep
      ' Bottom.
      If currText.vAlign = 0 Then
      ElseIf currText.vAlign = 1 Then
        textAlignVert = AS_Text3d.AlighVert.Top
      End If
      ' hAlign values 1 and 2 select Center and Right. Zero and any other value keep Left.
      If currText.hAlign = 0 Then
      ElseIf currText.hAlign = 1 Then
        textAlignHor = AS_Text3d.AlighHor.Center
      ElseIf currText.hAlign = 2 Then
        textAlignHor = AS_Text3d.AlighHor.Right
      End If

      Dim factor As Double = 1.0

      ' The text's scale value is applied only strictly between 0.1 and 10. Outside that range the
      ' factor stays 1.
      If currText.scale > 0.1 AndAlso currText.scale < 10 Then
        factor = currText.scale
      End If
      ' The anchor is shifted by a fraction of the height, rotated by the text rotation. Example
      ' with height 2.5, factor 1 and rotation 0: movex is 0.75 and movey is 1.25, so the position
      ' moves by (-0.75, -1.25).
      Dim movex As Double = 0.3 * currVektorX2 * factor
      Dim movey As Double = 0.5 * currVektorX2 * factor

      Dim dxfTextAngle As Double = currText.rotation
      relAngle = dxfTextAngle
      Dim cos As Double = Mathe.Cos(dxfTextAngle)
      Dim sin As Double = Mathe.Sin(dxfTextAngle)

      currPosX2 += (-movex * cos + movey * sin)
      currPosY2 += (-movex * sin + movey * -cos)

      ' AS_Text3d receives eight text slots. Only the first is filled, so the DXF text is imported
      ' as one line.
      Dim textArray(7) As String
      textArray(0) = currText.text
      textArray(1) = Nothing
      textArray(2) = Nothing
      textArray(3) = Nothing
      textArray(4) = Nothing
      textArray(5) = Nothing
      textArray(6) = Nothing
      textArray(7) = Nothing
      ' A coordinate system with only its origin set is registered or looked up in the model. The
      ' model's stored system at that index replaces the local one before it is passed on.
      Dim cosEbene As AS_CoordinatenSystem = New AS_CoordinatenSystem()
      cosEbene.Origin = New AS_Point3d(currPosX2, currPosY2, currPosZ2)
      Dim koordIndex As Integer = ModelSpace.GetkoordinatenIndex(cosEbene, 0, 0)
      cosEbene = ModelSpace.Ebene(koordIndex)

      ' The height passed is currVektorX2 times the scale factor, the same value used for the
      ' anchor shift above.
      Dim newText3D As New AS_Text3d(ModelSpace.CurrID, _
                                    koordIndex, currThickness, 0, _
                                                   textArray, "Arial", _
                                                   currPosX2, currPosY2, _
                                                   currVektorX2 * factor, _
                                                   dxfTextAngle, relAngle, _
                                                   False, False, textType, _
                                                   AS_FunktionsManger.GraphicProperties, _
                                                   textAlignHor, textAlignVert, _
                                                   cosEbene, False, _ModelView, False, 0)
      ModelSpace.AddEntity(ModelSpace.CurrID, newText3D, newText3D.BoundingBox, _FileSaveIsDirty)

    ElseIf pBoundingBoxTyp = 1 Then
      ' The first entity seen in measuring mode seeds all six limits with its own point. It then
      ' switches the shared state to 2 so later entities only grow the box.
      pBoundingBoxTyp = 2

      ' Initialise max and min
      maxX = currPosX2
      minX = currPosX2
      maxY = currPosY2
      minY = currPosY2
      maxZ = currPosZ2
      minZ = currPosZ2

    Else

      ' Increase max and min if necessary
      If maxX < currPosX2 Then
        maxX = currPosX2
      Else
        ' Min never exceeds max, so a value above max cannot also lie below min. Testing min only
        ' in the Else branch is therefore enough.
        If minX > currPosX2 Then
          minX = currPosX2
        End If
      End If

      If maxY < currPosY2 Then
        maxY = currPosY2
      Else
        If minY > currPosY2 Then
          minY = currPosY2
        End If
      End If

      If maxZ < currPosZ2 Then
        maxZ = currPosZ2
      Else
        If minZ > currPosZ2 Then
          minZ = currPosZ2
        End If
      End If

    End If
  End Sub

  ''' <summary>
  ''' Imports a DXF point as an AS_Circle3D of type Punkt at the transformed position, or folds that
  ''' position into the bounding box. Unlike lines and inserts, the point ignores the extrusion
  ''' direction.
  ''' </summary>
  Public Sub DxfPoint(ByVal entity As AS_Dxf_Import.DXFEntity, _
                              ByVal pEbenen() As AS_CoordinatenSystem, _
                              ByVal pBlockBegins() As AS_Point3d, _
                              ByVal pCurrEbeneCount As Integer, _
                              ByRef pBoundingBoxTyp As Integer, _
                              ByRef maxX As Double, _
                              ByRef minX As Double, _
                              ByRef maxY As Double, _
                              ByRef minY As Double, _
                              ByRef maxZ As Double, _
                              ByRef minZ As Double)

    Dim currPoint As AS_Dxf_Import.DXFPoint = CType(entity, AS_Dxf_Import.DXFPoint)

    Dim dxfLayerID As Integer = 0
    Dim dxfColor As Integer = 0
    Dim dxfColorD As Integer = 0
    Dim dxflineWeight As Integer = 0
    Dim dxfLineType As Integer = 0
    Dim dxfIsVisible As Boolean = True

    Dim currPunktX As Double = 0.0, currPunktY As Double = 0.0, currPunktZ As Double = 0.0
    Dim currVektorX2 As Double = 0.0, currVektorY2 As Double = 0.0, currVektorZ2 As Double = 0.0

    dxfColor = 0
    dxfColorD = 1
    dxflineWeight = 1
    dxfLineType = 0

    Dim dblptX As Double = currPoint.Point1.X
    Dim dblptY As Double = currPoint.Point1.Y
    Dim dblptZ As Double = currPoint.Point1.Z

    DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, _
                                  dblptX, dblptY, dblptZ, _
                                  currPunktX, currPunktY, currPunktZ)

    If pBoundingBoxTyp = 0 Then
      Dim currThickness As Double = 1
      Dim relAngle As Double = 0
      Dim qbColor As Integer = 0

      ' Index 256 means "by layer", as in the other handlers.
      If (currPoint.ColorIndex = 256) Then
        qbColor = DXFSetQbColor(currPoint.layer.ColorIndex)
      Else
        qbColor = DXFSetQbColor(currPoint.ColorIndex)
      End If

      AS_FunktionsManger.GraphicProperties.Geschoss = 1
      AS_FunktionsManger.GraphicProperties.LineQbColor = qbColor
      AS_FunktionsManger.GraphicProperties.LineWidth = 1
      AS_FunktionsManger.GraphicProperties.LineStiple = 1

      ' The layer ID uses the same offset as the layer table built in FileOpenDxf.
      AS_FunktionsManger.GraphicProperties.LayerID = currPoint.layer.layerTableIndex + AS_Static.DxfLayerStartIndex
      AS_FunktionsManger.GraphicProperties.IsVisible = True

      ' The point's transformed position becomes the origin of the coordinate system looked up in
      ' the model, just as for text.
      Dim cosEbene As AS_CoordinatenSystem = New AS_CoordinatenSystem()
      cosEbene.Origin = New AS_Point3d(currPunktX, currPunktY, currPunktZ)
      Dim koordIndex As Integer = ModelSpace.GetkoordinatenIndex(cosEbene, 0, 0)
      cosEbene = ModelSpace.Ebene(koordIndex)

      Dim newKreisPunkt As New AS_Circle3D(ModelSpace.CurrID, koordIndex, 0, 0, _
                                           currPunktX, currPunktY, 0, _
                                           0, 0, currThickness, relAngle, 0, 0, AS_Circle3D.AS_CircleType.Punkt, _
                                           AS_FunktionsManger.GraphicProperties, _
                                           cosEbene, False)
      ModelSpace.AddEntity(ModelSpace.CurrID, newKreisPunkt, newKreisPunkt.BoundingBox, _FileSaveIsDirty)

    ElseIf pBoundingBoxTyp = 1 Then
      ' Seeding works the same way as in DxfText: the first measured point defines a zero-size
      ' box.
      pBoundingBoxTyp = 2

      ' Initialise max and min
      maxX = currPunktX
      minX = currPunktX
      maxY = currPunktY
      minY = currPunktY
      maxZ = currPunktZ
      minZ = currPunktZ

    Else

      ' Increase max and min if necessary
      If maxX < currPunktX Then
        maxX = currPunktX
      Else
        If minX > currPunktX Then
          minX = currPunktX
        End If
      End If

      If maxY < currPunktY Then
        maxY = currPunktY
      Else
        If minY > currPunktY Then
          minY = currPunktY
        End If
      End If

      If maxZ < currPunktZ Then
        maxZ = currPunktZ
      Else
        If minZ > currPunktZ Then
          minZ = currPunktZ
        End If
      End If

    End If
  End Sub

  ''' <summary>
  ''' Imports a straight line after mirroring for a negative-Z extrusion and mapping both endpoints
  ''' through the frame stack. Measuring mode counts both endpoints.
  ''' </summary>
  Public Sub DxfLine(ByVal entity As AS_Dxf_Import.DXFEntity, _
                                      ByVal pEbenen() As AS_CoordinatenSystem, _
                                      ByVal pBlockBegins() As AS_Point3d, _
                                      ByVal pCurrEbeneCount As Integer, _
                                      ByRef pBoundingBoxTyp As Integer, _
                                      ByRef maxX As Double, _
                                      ByRef minX As Double, _
                                      ByRef maxY As Double, _
                                      ByRef minY As Double, _
                                      ByRef maxZ As Double, _
                                      ByRef minZ As Double)

    Dim currLine As AS_Dxf_Import.DXFLine = CType(entity, AS_Dxf_Import.DXFLine)

    Dim dxfLayerID As Integer = 0
    Dim qbColor As Integer = 0
    Dim currGeschoss As Integer = 0
    Dim lineType As Integer = 0
    Dim hatchStiple As Integer = 0
    Dim isDashed As Boolean = True

    Dim currPunktX1 As Double = 0.0, currPunktY1 As Double = 0.0, currPunktZ1 As Double = 0.0
    Dim currPunktX2 As Double = 0.0, currPunktY2 As Double = 0.0, currPunktZ2 As Double = 0.0

    Dim line1x As Double = currLine.Point1.X
    Dim line1y As Double = currLine.Point1.Y
    Dim line1z As Double = currLine.Point1.Z

    Dim line2x As Double = currLine.Point2.X
    Dim line2y As Double = currLine.Point2.Y
    Dim line2z As Double = currLine.Point2.Z

    ' With an extrusion along negative Z, the object X axis points the other way. Only the X
    ' coordinates of both endpoints are negated, and Y and Z stay unchanged.
    If Math.Abs(currLine.vektorX) < AS_Static.IdentischToleranz AndAlso Math.Abs(currLine.vektorY) < AS_Static.IdentischToleranz Then
      If currLine.vektorZ < -AS_Static.IdentischToleranz Then
        line1x = -line1x
        line2x = -line2x
      End If
    End If

    ' Both endpoints go through the same frame stack, so a block's rotation and scale apply
    ' equally to each end.
    DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, _
                                  line1x, line1y, line1z, _
                                  currPunktX1, currPunktY1, currPunktZ1)

    DXF_TransformPoint(pEbenen, pBlockBegins, pCurrEbeneCount, _
                                  line2x, line2y, line2z, _
                                  currPunktX2, currPunktY2, currPunktZ2)


    If pBoundingBoxTyp = 0 Then

      ' Lines at least AS_Static.MaxLineLength long are not created. The length is measured in
      ' model units, after pFactor has been applied. Measuring mode has no such limit, so those
      ' lines still widen the box.
      If Mathe.Distance3d(currPunktX1, currPunktY1, currPunktZ1, currPunktX2, currPunktY2, currPunktZ2) < AS_Static.MaxLineLength Then
        currGeschoss = 1
        lineType = 1
        hatchStiple = 0
        ' The layer ID is computed only inside this branch, so skipped lines never look up their
        ' layer.
        dxfLayerID = currLine.layer.layerTableIndex + AS_Static.DxfLayerStartIndex

        If currLine.ColorIndex = 256 Then
          qbColor = DXFSetQbColor(currLine.layer.ColorIndex)
        Else
          qbColor = DXFSetQbColor(currLine.ColorIndex)
        End If

        ' Unlike text and points, the line is built from explicit layer, colour, type and storey
        ' values rather than the shared GraphicProperties.
        Dim newLine3D As New AS_Line3D(currPunktX1, currPunktY1, currPunktZ1, _
                                                           currPunktX2, currPunktY2, currPunktZ2, _
                                                           dxfLayerID, qbColor, _
                                                           lineType, _
                                                           hatchStiple, isDashed, _
                                                           currGeschoss, _
                                                           False, ModelSpace.CurrID)
        ModelSpace.AddEntity(ModelSpace.CurrID, newLine3D, newLine3D.BoundingBox, _FileSaveIsDirty)
      End If

    ElseIf pBoundingBoxTyp = 1 Then

      ' The first endpoint seeds all six limits, and the second is folded in right after. The box
      ' therefore covers the whole line even when the line is the first entity measured.
      pBoundingBoxTyp = 2

      ' Initialise max and min

      maxX = currPunktX1
      minX = currPunktX1
      maxY = currPunktY1
      minY = currPunktY1
      maxZ = currPunktZ1
      minZ = currPunktZ1
      ' Increase max and min if necessary
      If maxX < currPunktX2 Then
        maxX = currPunktX2
      Else
        If minX > currPunktX2 Then
          minX = currPunktX2
        End If
      End If

      If maxY < currPunktY2 Then
        maxY = currPunktY2
      Else
        If minY > currPunktY2 Then
          minY = currPunktY2
        End If
      End If

      If maxZ < currPunktZ2 Then
        maxZ = currPunktZ2
      Else
        If minZ > currPunktZ2 Then
          minZ = currPunktZ2
        End If
      End If

    Else

      ' Increase max and min if necessary

      If maxX < currPunktX1 Then
        maxX = currPunktX1
      Else
        ' The Else-only test for min relies on min never exceeding max, as in the seeding branch.
        If minX > currPunktX1 Then
          minX = currPunktX1
        End If
      End If

      If maxY < currPunktY1 Then
        maxY = currPunktY1
      Else
        If minY > currPunktY1 Then
          minY = currPunktY1
        End If
      End If

      If maxZ < currPunktZ1 Then
        maxZ = currPunktZ1
      Else
        If minZ > currPunktZ1 Then
          minZ = currPunktZ1
        End If
      End If

      ' With the box already seeded, the second endpoint is folded in the same way as the first.
      If maxX < currPunktX2 Then
        maxX = currPunktX2
      Else
        If minX > currPunktX2 Then
          minX = currPunktX2
        End If
      End If

      If maxY < currPunktY2 Then
        maxY = currPunktY2
      Else
        If minY > currPunktY2 Then
          minY = currPunktY2
        End If
      End If

      If maxZ < currPunktZ2 Then
        maxZ = currPunktZ2
      Else
        If minZ > currPunktZ2 Then
          minZ = currPunktZ2
        End If
      End If

    End If

  End Sub

#End Region

End Class
