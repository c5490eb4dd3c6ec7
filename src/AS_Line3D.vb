''' <summary>
''' Represents a straight 3D line between a start point and an end point. It stores the six
''' coordinates itself, while its layer, colour, width, style, visibility and floor live in the
''' shared AS_ModelSpace.Entities row selected by the inherited ID. The full constructor fills that
''' row, derives a bounding box and can register the line with AS_DrawEngine through
''' AddTo_glDrawLines. GetData and GetASData then turn the line into save and export records, and
''' the shared GetASData overload holds the export rules, so other callers can reuse them without an
''' instance.
''' </summary>
Public Class AS_Line3D
    Inherits AS_Object3D
    Public Enum AS_LineTyp
        Linie = 0
    End Enum

    ' Line Defined by two Points
    '-------------------------------------------------------------------------
    ' Elements
    Private _StartPointX As Double = 0.0
    Private _StartPointY As Double = 0.0
    Private _StartPointZ As Double = 0.0

    Private _EndPointX As Double = 0.0
    Private _EndPointY As Double = 0.0
    Private _EndPointZ As Double = 0.0

    '--------- [Properties] -------------------------------------------------
    ' Get Values...
    Public ReadOnly Property StartPointX() As Double
        Get
            Return _StartPointX
        End Get
    End Property
    Public ReadOnly Property StartPointY() As Double
        Get
            Return _StartPointY
        End Get
    End Property
    Public ReadOnly Property StartPointZ() As Double
        Get
            Return _StartPointZ
        End Get
    End Property

    Public ReadOnly Property EndPointX() As Double
        Get
            Return _EndPointX
        End Get
    End Property
    Public ReadOnly Property EndPointY() As Double
        Get
            Return _EndPointY
        End Get
    End Property
    Public ReadOnly Property EndPointZ() As Double
        Get
            Return _EndPointZ
        End Get
    End Property

    ''' <summary>
    ''' Length is recomputed on every read from the current start and end coordinates through
    ''' Mathe.Distance3d, so it is never cached.
    ''' </summary>
    Public ReadOnly Property Length() As Double
        Get
            ' Berechnungsergebniss  zurückgeben
            Return Mathe.Distance3d(_StartPointX, _StartPointY, _StartPointZ, _EndPointX, _EndPointY, _EndPointZ)
        End Get
    End Property

    '------------ [Standard Constructor] -------------------------------------
    Public Sub New()
        ' Marks the model-space row at the current ID as a live line and leaves all coordinates at
        ' zero. No bounding box or draw record is created here.
        AS_ModelSpace.Entities(ID).EntityTyp = AS_ModelSpace.AS_EntityType.Line
        AS_ModelSpace.Entities(ID).IsDeleted = False
    End Sub

    '------------ [Special  Constructor] -------------------------------------
    Public Sub New(ByVal pStartPointX As Double, ByVal pStartPointY As Double, ByVal pStartPointZ As Double, _
                   ByVal pEndPointX As Double, ByVal pEndPointY As Double, ByVal pEndPointZ As Double, _
                   ByVal pLayerIndex As Integer, ByVal pColorIndex As Integer, ByVal pLineWidth As Integer, ByVal pLineStyle As Integer, ByVal pIsVisible As Integer, ByVal pGeschoss As Integer, _
                   ByVal pUpdate_glModel As Boolean, ByVal pID As Integer)

        _StartPointX = pStartPointX
        _StartPointY = pStartPointY
        _StartPointZ = pStartPointZ
        _EndPointX = pEndPointX
        _EndPointY = pEndPointY
        _EndPointZ = pEndPointZ

        ID = pID

        AS_ModelSpace.Entities(ID).EntityTyp = AS_ModelSpace.AS_EntityType.Line
        AS_ModelSpace.Entities(pID).IsDeleted = False

        AS_ModelSpace.Entities(pID).LineQbColor = pColorIndex
        AS_ModelSpace.Entities(pID).Layer = pLayerIndex
        AS_ModelSpace.Entities(pID).LineWidth = pLineWidth
        AS_ModelSpace.Entities(pID).LineStiple = pLineStyle
        AS_ModelSpace.Entities(pID).IsVisible = pIsVisible
        AS_ModelSpace.Entities(pID).Geschoss = pGeschoss


        ' Each axis is sorted into a min and a max. For example, start X 5 and end X 2 give xMin 2
        ' and xMax 5, so the box is valid whichever way the line runs.
        Dim xMin As Double = pStartPointX
        Dim xMax As Double = pEndPointX
        If pEndPointX < pStartPointX Then
            xMin = pEndPointX
            xMax = pStartPointX
        End If

        Dim yMin As Double = pStartPointY
        Dim yMax As Double = pEndPointY
        If pEndPointY < pStartPointY Then
            yMin = pEndPointY
            yMax = pStartPointY
        End If

        Dim zMin As Double = pStartPointZ
        Dim zMax As Double = pEndPointZ
        If pEndPointZ < pStartPointZ Then
            zMin = pEndPointZ
            zMax = pStartPointZ
        End If
        ' Red, Green and Blue are passed to Mathe.GetRGB before AddTo_glDrawLines runs, because
        ' that method copies these fields into the draw record.
        Mathe.GetRGB(pColorIndex, Red, Green, Blue)

        ' The AS_BoundingBox arguments go in max-then-min order for each axis: X, then Y, then Z.
        BoundingBox = New AS_BoundingBox(xMax, xMin, yMax, yMin, zMax, zMin)

        ' When pUpdate_glModel is False, the entity row and bounding box are still set up, but no
        ' draw record is added.
        If pUpdate_glModel Then
            AddTo_glDrawLines(0)
        End If
    End Sub

    ''' <summary>
    ''' Adds one record to AS_DrawEngine.glDrawLines for this line's ID, filled from the stored
    ''' coordinates, the entity's width and the Red, Green and Blue fields.
    ''' </summary>
    Public Sub AddTo_glDrawLines(ByVal pEntityIndex As Integer)
        ' glDrawLines
        AS_ModelSpace.Entities(ID).glLineStartIndex = -1

        ' glLineStartIndex is reset to -1 first. glDrawLines_Add then returns the slot index that
        ' every following write targets.
        Dim ZeigerLines As Integer = AS_DrawEngine.glDrawLines_Add(ID, True)
        ' CByte throws an OverflowException if the entity's LineWidth is below 0 or above 255.
        AS_DrawEngine.glDrawLines(ZeigerLines).Width = CByte(AS_ModelSpace.Entities(ID).LineWidth)
        AS_DrawEngine.glDrawLines(ZeigerLines).p1X = _StartPointX
        AS_DrawEngine.glDrawLines(ZeigerLines).p1Y = _StartPointY
        AS_DrawEngine.glDrawLines(ZeigerLines).p1Z = _StartPointZ
        AS_DrawEngine.glDrawLines(ZeigerLines).p2X = _EndPointX
        AS_DrawEngine.glDrawLines(ZeigerLines).p2Y = _EndPointY
        AS_DrawEngine.glDrawLines(ZeigerLines).p2Z = _EndPointZ
        AS_DrawEngine.glDrawLines(ZeigerLines).Red = Red
        AS_DrawEngine.glDrawLines(ZeigerLines).Green = Green
        AS_DrawEngine.glDrawLines(ZeigerLines).Blue = Blue
        AS_DrawEngine.glDrawLines(ZeigerLines).ModelID = ID
        AS_DrawEngine.glDrawLines(ZeigerLines).Token = 0
        AS_DrawEngine.glDrawLines(ZeigerLines).EnableClickType = AS_glDrawing.AS_KlickType.All
        AS_DrawEngine.glDrawLines(ZeigerLines).IsDeleted = False
    End Sub

    ''' <summary>
    ''' pDataIndex is incremented before writing, so callers pass the index of the last filled slot.
    ''' For example, 4 in writes slot 5 and leaves pDataIndex at 5. pData must already be large
    ''' enough.
    ''' </summary>
    Public Sub GetData(ByRef pDataIndex As Integer, ByRef pData() As AS_Panel.AS_SaveData)

        pDataIndex = pDataIndex + 1

        ' 111 is the record kind that GetData and the instance GetASData both write for a line.
        pData(pDataIndex).Kenn = 111
        If AS_ModelSpace.Entities(ID).IsVisible Then
            pData(pDataIndex).Sicht = 1
        Else
            pData(pDataIndex).Sicht = 0
        End If


        ' The coordinates are narrowed from Double to Single, so the saved values can lose
        ' precision.
        pData(pDataIndex).X1 = CSng(_StartPointX)
        pData(pDataIndex).Y1 = CSng(_StartPointY)
        pData(pDataIndex).Z1 = CSng(_StartPointZ)
        pData(pDataIndex).X2 = CSng(_EndPointX)
        pData(pDataIndex).Y2 = CSng(_EndPointY)
        pData(pDataIndex).Z2 = CSng(_EndPointZ)
        pData(pDataIndex).St_art = AS_ModelSpace.Entities(ID).LineStiple
        pData(pDataIndex).Wnkl = AS_ModelSpace.Entities(ID).LineWidth
        pData(pDataIndex).Farb = AS_ModelSpace.Entities(ID).LineQbColor

        pData(pDataIndex).Nr11 = AS_ModelSpace.Entities(ID).Geschoss
        pData(pDataIndex).Layer = AS_ModelSpace.Entities(ID).Layer
    End Sub
    Public Sub GetASData(ByRef pDataIndex As Integer, ByRef pData() As AS_Panel.AS_ExportData)

        GetASData(pDataIndex, pData, 111, _StartPointX, _StartPointY, _StartPointZ, _EndPointX, _EndPointY, _EndPointZ,
                AS_ModelSpace.Entities(ID).IsVisible, AS_ModelSpace.Entities(ID).LineStiple, AS_ModelSpace.Entities(ID).LineWidth, AS_ModelSpace.Entities(ID).Geschoss, AS_ModelSpace.Entities(ID).Layer, AS_ModelSpace.Entities(ID).LineQbColor)

    End Sub

    ''' <summary>
    ''' Builds one export record from raw values. It normalises the direction, computes the angle,
    ''' flips Y and encodes style and layer. pDataIndex is pre-incremented just as in GetData.
    ''' </summary>
    Public Shared Sub GetASData(ByRef pDataIndex As Integer, ByRef pData() As AS_Panel.AS_ExportData, ByVal kenn As Integer,
                          ByVal pStartPointX As Double, ByVal pStartPointY As Double, ByVal pStartPointZ As Double,
                         ByVal pEndPointX As Double, ByVal pEndPointY As Double, ByVal pEndPointZ As Double,
                          ByVal pIsVisible As Boolean, ByVal pLineStyle As Integer, ByVal pStrichStaerke As Integer,
                         ByVal pGeschoss As Integer, ByVal pLayer As Integer, ByVal pStrichFarbe As Integer)
        pDataIndex = pDataIndex + 1

        pData(pDataIndex).kenn_sp = kenn
        Dim LevelstrukturByGeschoss As Integer
        Dim RunTyp As Boolean = False

        ' RunTyp marks when the endpoints must be swapped so that the export runs left to right,
        ' or upward when X is nearly equal. Start (5,0) and end (2,0) set RunTyp. Start (1,5) and
        ' end (1,2) also set it.
        If Math.Abs(pStartPointX - pEndPointX) < 0.0001 Then
            If pStartPointY > pEndPointY Then
                RunTyp = True
            End If
        Else
            If pStartPointX > pEndPointX Then
                RunTyp = True
            End If
        End If

        If pIsVisible Then
            pData(pDataIndex).sicht_sp = 1
        Else
            pData(pDataIndex).sicht_sp = 0
        End If

        ' A line whose XY length is nearly zero gets angle 0, and its sicht_sp is overwritten with
        ' -3 whatever the visibility.
        If Mathe.Distance(pStartPointX, pStartPointY, pEndPointX, pEndPointY) < 0.0001 Or
            (Math.Abs(pStartPointX - pEndPointX) < 0.001 And Math.Abs(pStartPointY - pEndPointY) < 0.001) Then
            pData(pDataIndex).wnkl_sp = 0.0F
            pData(pDataIndex).sicht_sp = -3
        Else
            If Not RunTyp Then
                pData(pDataIndex).wnkl_sp = CSng(Mathe.GetAngle(pStartPointX, pStartPointY, pEndPointX, pEndPointY))
            Else
                pData(pDataIndex).wnkl_sp = CSng(Mathe.GetAngle(pEndPointX, pEndPointY, pStartPointX, pStartPointY))
            End If
        End If


        ' Y is exported negated while Z is kept as is. With RunTyp, end (2,0) becomes point 1 and
        ' start (5,0) becomes point 2.
        If Not RunTyp Then
            pData(pDataIndex).w1_sp = CSng(pStartPointX)
            pData(pDataIndex).h1_sp = CSng(-1 * pStartPointY)
            pData(pDataIndex).t1_sp = CSng(pStartPointZ)
            pData(pDataIndex).w2_sp = CSng(pEndPointX)
            pData(pDataIndex).h2_sp = CSng(-1 * pEndPointY)
            pData(pDataIndex).t2_sp = CSng(pEndPointZ)
        Else
            pData(pDataIndex).w1_sp = CSng(pEndPointX)
            pData(pDataIndex).h1_sp = CSng(-1 * pEndPointY)
            pData(pDataIndex).t1_sp = CSng(pEndPointZ)
            pData(pDataIndex).w2_sp = CSng(pStartPointX)
            pData(pDataIndex).h2_sp = CSng(-1 * pStartPointY)
            pData(pDataIndex).t2_sp = CSng(pStartPointZ)
        End If

        ' Width is raised to at least 1. Style 2 with width 0 gives 21, and style 2 with width 3
        ' gives 23.
        pData(pDataIndex).st_art_sp = pLineStyle * 10 + Math.Max(pStrichStaerke, 1)
        pData(pDataIndex).farb_sp = pStrichFarbe
        ' The floor offset is floor times 100, except floors 1 and 2 are swapped to 200 and 100.
        ' Layer 4 on floor 1 gives 4+200+3 = 207, and floor 3 gives 307.
        LevelstrukturByGeschoss = pGeschoss * 100

        If pGeschoss = 2 Then LevelstrukturByGeschoss = 100
        If pGeschoss = 1 Then LevelstrukturByGeschoss = 200

        pData(pDataIndex).layer_sp = pLayer + LevelstrukturByGeschoss + 3

    End Sub
End Class
