''' <summary>
''' Holds a circle-like figure defined in the 2D coordinates of a plane: a point marker, a full
''' circle or ellipse, an arc, or a regular polygon or polygon arc. GetPoints3D turns the centre,
''' radii, angles and direction vector into a table of 3D points through a plane's origin and axes.
''' AddTo_glDrawLines and UpdateBoundingBox consume that table to build draw-line records and the
''' bounding box, while GetASData and GetDataCount use it for export. Visibility, deletion, colour,
''' line style and layer are read from, and the entity type written to, the shared
''' AS_ModelSpace.Entities entry at ID, so that entry must exist before the constructor runs.
''' GetDataCount must make the same choices as GetASData so that its count matches the records
''' written.
''' </summary>
Public Class AS_Circle3D
    Inherits AS_Object2D

    ''' <summary>
    ''' Picks how GetPoints3D samples the figure: Punkt always gives the point marker, Kreis a full
    ''' 0–360 turn with a radius-based count, Kreissegment the StartAngle–EndAngle span with a
    ''' proportional count, and the two polygon kinds a full turn or the angle span split into
    ''' _LinesCount segments.
    ''' </summary>
    Public Enum AS_CircleType
        Punkt = 0
        Kreis = 1
        Kreissegment = 2
        Vieleck = 3
        Vielecksegment = 4
    End Enum

    Private _Radius As Double
    Private _Radius2 As Double
    ''' <summary>
    ''' Segment count used only by the two polygon kinds; the full constructor clamps it to at least
    ''' 1 so the angle step in GetPoints3D never divides by zero.
    ''' </summary>
    Private _LinesCount As Double
    Private _MiddlePointX As Double
    Private _MiddlePointY As Double
    Private _StartAngle As Double
    Private _EndAngle As Double
    ''' <summary>
    ''' Local x direction of the figure in its plane; GetPoints3D rotates every local point by
    ''' (VektorX, VektorY), so the default (1, 0) means no rotation when the parameterless
    ''' constructor is used.
    ''' </summary>
    Private _VektorX As Double = 1
    Private _VektorY As Double
    Private _Type As AS_CircleType

    Public Property Type() As AS_CircleType
        Get
            Return (_Type)
        End Get
        Set(ByVal Value As AS_CircleType)
            _Type = Value
        End Set
    End Property

    Public Property StartAngle() As Double
        Get
            Return (_StartAngle)
        End Get
        Set(ByVal Value As Double)
            _StartAngle = Value
        End Set
    End Property

    Public Property EndAngle() As Double
        Get
            Return (_EndAngle)
        End Get
        Set(ByVal Value As Double)
            _EndAngle = Value
        End Set
    End Property

    Public Property Radius() As Double
        Get
            Return (_Radius)
        End Get
        Set(ByVal Value As Double)
            _Radius = Value
        End Set
    End Property
    Public Property Radius2() As Double
        Get
            Return (_Radius2)
        End Get
        Set(ByVal Value As Double)
            _Radius2 = Value
        End Set
    End Property

    Public Property MiddlePointX() As Double
        Get
            Return (_MiddlePointX)
        End Get
        Set(ByVal Value As Double)
            _MiddlePointX = Value
        End Set
    End Property

    Public Property MiddlePointY() As Double
        Get
            Return (_MiddlePointY)
        End Get
        Set(ByVal Value As Double)
            _MiddlePointY = Value
        End Set
    End Property

    Public Property VektorX() As Double
        Get
            Return (_VektorX)
        End Get
        Set(ByVal Value As Double)
            _VektorX = Value
        End Set
    End Property

    Public Property VektorY() As Double
        Get
            Return (_VektorY)
        End Get
        Set(ByVal Value As Double)
            _VektorY = Value
        End Set
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' delX and delY shift the stored centre, the angles are normalised by Mathe.FormatAngle, and
    ''' the entity entry at pID is marked as a live Circle before the plane-dependent data is built;
    ''' pUpdate_glModel chooses between emitting draw lines and only computing the bounding box.
    ''' </summary>
    Public Sub New(ByVal pID As Integer, ByVal pKoordinatenIndex As Integer, ByVal delX As Double, ByVal delY As Double, ByVal pMiddlePointX As Double, ByVal pMiddlePointY As Double, ByVal pRadius As Double, ByVal pRadius2 As Double, ByVal pLinesCount As Integer, _
    ByVal pVektorX As Double, ByVal pVektorY As Double, ByVal pStartAngle As Double, ByVal pEndAngle As Double, ByVal pType As AS_CircleType, ByVal pProp As AS_FunktionsManger.AS_GraphicProperties2, ByVal pEbene As AS_CoordinatenSystem, ByVal pUpdate_glModel As Boolean)
        _MiddlePointX = pMiddlePointX + delX
        _MiddlePointY = pMiddlePointY + delY

        _VektorX = pVektorX
        _VektorY = pVektorY

        _Radius = pRadius
        _Radius2 = pRadius2
        _LinesCount = Math.Max(pLinesCount, 1)

        _StartAngle = Mathe.FormatAngle(pStartAngle)
        _EndAngle = Mathe.FormatAngle(pEndAngle)

        _Type = pType
        ID = pID

        ' Indexes AS_ModelSpace.Entities directly, so pID must already have an entry there or this
        ' throws.
        AS_ModelSpace.Entities(ID).EntityTyp = AS_ModelSpace.AS_EntityType.Circle
        AS_ModelSpace.Entities(pID).IsDeleted = False

        SetProperties(pProp)

        EbenenIndex = pKoordinatenIndex

        ' Fresh boxes are created here; AddTo_glDrawLines and UpdateBoundingBox each replace
        ' BoundingBox again when they run.
        BoundingBox = New AS_BoundingBox
        BoundingBeam = New AS_BoundingBeam

        ' AddTo_glDrawLines also rebuilds the bounding box in drawing mode, so the two branches
        ' leave the box in the same kind of state.
        If pUpdate_glModel = True Then
            AddTo_glDrawLines(pID, pEbene, False)
        Else
            UpdateBoundingBox(pEbene)
        End If

    End Sub



    ''' <summary>
    ''' Returns -1 when no plane is given, 1 when the figure is drawn as a point marker (rows 0 to
    ''' 4: centre plus four marker corners), and 0 for a curve, where row 0 is the centre and rows 1
    ''' to pPointCount hold the curve points from start angle to end angle inclusive; every row is
    ''' already mapped to world coordinates.
    ''' </summary>
    Public Function GetPoints3D(ByRef pPointDouble(,) As Double, ByRef pPointCount As Integer, ByVal pEbene As AS_CoordinatenSystem, ByVal pIsForCurveIntersection As Boolean) As Integer
        If pEbene Is Nothing Then
            Return (-1)
        End If

        Dim StartAngle As Double
        Dim EndAngle As Double

        StartAngle = _StartAngle
        EndAngle = _EndAngle

        Dim linescount As Integer = 0

        ' The segment count grows with the radius, and intersection use is ten times denser than
        ' drawing; for example a radius of 0.03 gives 64 segments for drawing and 640 for
        ' intersection, while a radius of at most twice IdentischToleranz gives 0 and falls
        ' through to the point marker.
        If pIsForCurveIntersection Then
            If _Radius > 1 Then
                linescount = 1800
            ElseIf _Radius > 0.05 Then
                linescount = 1000
            ElseIf _Radius > 0.02 Then
                linescount = 640
            ElseIf _Radius > 0.01 Then
                linescount = 320
            ElseIf _Radius > 0.005 Then
                linescount = 160
            ElseIf _Radius > 0.0005 Then
                linescount = 80
            ElseIf _Radius > AS_Static.IdentischToleranz * 2 Then
                linescount = 40
            Else
                linescount = 0
            End If
        Else
            If _Radius > 1 Then
                linescount = 180
            ElseIf _Radius > 0.05 Then
                linescount = 100
            ElseIf _Radius > 0.02 Then
                linescount = 64
            ElseIf _Radius > 0.01 Then
                linescount = 32
            ElseIf _Radius > 0.005 Then
                linescount = 16
            ElseIf _Radius > 0.0005 Then
                linescount = 8
            ElseIf _Radius > AS_Static.IdentischToleranz * 2 Then
                linescount = 4
            Else
                linescount = 0
            End If
        End If

        Dim W As Double
        Dim X As Double
        Dim Y As Double
        Dim Z As Double

        X = 0
        Y = 0
        Z = 0
        W = 0


        ' A figure too small to sample is shown as a point marker whatever its type, so polygons
        ' with a tiny radius also end up here.
        If _Type = AS_CircleType.Punkt OrElse linescount = 0 Then
            ReDim pPointDouble(4, 2)

            X = _MiddlePointX
            Y = _MiddlePointY

            ' World position = plane origin + local x times plane X axis + local y times plane Y
            ' axis; the same mapping is used for every row written below.
            pPointDouble(0, 0) = pEbene.Origin.X + X * pEbene.VektorX.X + Y * pEbene.VektorY.X
            pPointDouble(0, 1) = pEbene.Origin.Y + X * pEbene.VektorX.Y + Y * pEbene.VektorY.Y
            pPointDouble(0, 2) = pEbene.Origin.Z + X * pEbene.VektorX.Z + Y * pEbene.VektorY.Z

            Dim pZ As Double = 0
            Dim pW As Double = 90
            Dim i As Integer = 0

            ' The four marker corners lie at 45, 135, 225 and 315 degrees at PointDrawRadius,
            ' rotated by the figure's own vector, so rows 1/3 and 2/4 are opposite corners forming
            ' the two diagonals of an X.
            For i = 0 To 3
                pZ = 45 + i * pW

                X = Mathe.Cos(pZ) * AS_Static.PointDrawRadius
                Y = Mathe.Sin(pZ) * AS_Static.PointDrawRadius

                Dim x2 As Double = _MiddlePointX + X * _VektorX + Y * (-_VektorY)
                Dim y2 As Double = _MiddlePointY + X * _VektorY + Y * _VektorX

                pPointDouble(i + 1, 0) = pEbene.Origin.X + x2 * pEbene.VektorX.X + y2 * pEbene.VektorY.X
                pPointDouble(i + 1, 1) = pEbene.Origin.Y + x2 * pEbene.VektorX.Y + y2 * pEbene.VektorY.Y
                pPointDouble(i + 1, 2) = pEbene.Origin.Z + x2 * pEbene.VektorX.Z + y2 * pEbene.VektorY.Z
            Next i

            Return (1)
        End If

        ' Kreis keeps this radius-based count unchanged; the other cases below replace it.
        Dim linecount As Integer = linescount

        Select Case _Type
            Case AS_CircleType.Kreis
                StartAngle = 0
                EndAngle = 360
            Case AS_CircleType.Kreissegment


                ' Equal angles are read as a full turn, and an end before the start wraps forward;
                ' for example start 300 and end 30 become 300 to 390, a 90 degree span.
                If Math.Abs(EndAngle - StartAngle) < AS_Static.IdentischToleranz Then
                    EndAngle = StartAngle + 360
                Else
                    If EndAngle < StartAngle Then
                        EndAngle = EndAngle + 360
                    End If
                End If
                ' The count scales with the span and is kept even; with a 90 degree span and 180
                ' base segments, CInt(0.25 * 180) = 45, which is odd and becomes 46, so half of
                ' it, used by AddTo_glDrawLines to mark the arc's middle vertex, is a whole
                ' number.
                linecount = Math.Max(CInt(((EndAngle - StartAngle) / 360.0) * linescount), 1)

                If Not (Fix(linecount / 2) = linecount / 2) Then
                    linecount = linecount + 1
                End If

            Case AS_CircleType.Vieleck
                StartAngle = 0
                EndAngle = 360
                ' A full polygon uses the stored segment count rather than the radius-based one,
                ' so the radius only decides whether the marker path above is taken.
                linecount = CInt(_LinesCount)
            Case AS_CircleType.Vielecksegment
                If Math.Abs(EndAngle - StartAngle) < AS_Static.IdentischToleranz Then
                    EndAngle = StartAngle + 360
                Else
                    If EndAngle < StartAngle Then
                        EndAngle = EndAngle + 360
                    End If
                End If

                ' The span is split into _LinesCount equal segments however wide it is.
                linecount = CInt(_LinesCount)
        End Select

        Dim z1 As Double = 0
        Dim w2 As Double = (EndAngle - StartAngle) / linecount
        pPointCount = linecount + 1
        ' Rows 0 to linecount + 1: the centre, then linecount + 1 curve points; for a full turn
        ' the first and last points coincide, closing the outline.
        ReDim pPointDouble(linecount + 1, 2)

        X = _MiddlePointX
        Y = _MiddlePointY

        pPointDouble(0, 0) = pEbene.Origin.X + X * pEbene.VektorX.X + Y * pEbene.VektorY.X
        pPointDouble(0, 1) = pEbene.Origin.Y + X * pEbene.VektorX.Y + Y * pEbene.VektorY.Y
        pPointDouble(0, 2) = pEbene.Origin.Z + X * pEbene.VektorX.Z + Y * pEbene.VektorY.Z

        Dim i2 As Integer

        For i2 = 0 To linecount
            z1 = StartAngle + i2 * w2

            X = Mathe.Cos(z1) * _Radius
            Y = Mathe.Sin(z1) * _Radius

            ' A second radius turns the circle into an ellipse by scaling local y; with Radius 2
            ' and Radius2 1, the point at 90 degrees moves from local (0, 2) to (0, 1).
            If _Radius2 > AS_Static.IdentischToleranz Then
                Y = Y * _Radius2 / _Radius
            End If

            ' Rotation by the direction vector: with vector (0, 1), local (1, 0) lands at centre +
            ' (0, 1), so the angles are measured from the vector's direction.
            Dim x2 As Double = _MiddlePointX + X * _VektorX + Y * (-_VektorY)
            Dim y2 As Double = _MiddlePointY + X * _VektorY + Y * _VektorX

            pPointDouble(i2 + 1, 0) = pEbene.Origin.X + x2 * pEbene.VektorX.X + y2 * pEbene.VektorY.X
            pPointDouble(i2 + 1, 1) = pEbene.Origin.Y + x2 * pEbene.VektorX.Y + y2 * pEbene.VektorY.Y
            pPointDouble(i2 + 1, 2) = pEbene.Origin.Z + x2 * pEbene.VektorX.Z + y2 * pEbene.VektorY.Z
        Next i2

        Return (0)
    End Function

    ''' <summary>
    ''' Uses drawing density and feeds rows 1 to cnt, which are exactly the curve points, so the
    ''' centre in row 0 never widens the box; for the point-marker result GetPoints3D does not set
    ''' the count, so cnt stays 0 and the box stays freshly created.
    ''' </summary>
    Public Sub UpdateBoundingBox(ByVal pEbene As AS_CoordinatenSystem)

        Dim cnt As Integer
        Dim pointarray(,) As Double = Nothing

        Call GetPoints3D(pointarray, cnt, pEbene, False)

        BoundingBox = New AS_BoundingBox

        Dim i As Integer

        For i = 1 To cnt
            If i = 1 Then
                BoundingBox.Begin(pointarray(i, 0), pointarray(i, 1), pointarray(i, 2))
            Else
                BoundingBox.NextPoint(pointarray(i, 0), pointarray(i, 1), pointarray(i, 2), 0)
            End If
        Next i
    End Sub


    ''' <summary>
    ''' Appends one draw-line record per segment to AS_DrawEngine.glDrawLines, plus a degenerate
    ''' record at the centre, and also updates the entity type and, in drawing mode, the bounding
    ''' box; in intersection mode colour and bounding box are skipped and the records are never
    ''' flagged as deleted because the entity is hidden.
    ''' </summary>
    Public Sub AddTo_glDrawLines(ByVal pEntityIndex As Integer, ByVal pEbene As AS_CoordinatenSystem, ByVal pIsForCurveIntersection As Boolean)
        Dim index As Integer = 0
        Dim red As Byte
        Dim blue As Byte
        Dim green As Byte

        ' Records of a hidden or deleted entity are still added but carry IsDeleted, so their
        ' positions in the draw list are kept.
        Dim undo As Boolean = Not AS_ModelSpace.Entities(pEntityIndex).IsVisible

        'Create the Drawlines
        Dim pointarray(,) As Double = Nothing
        Dim pointcnt As Integer
        Dim z1 As Boolean
        Dim resultint As Integer
        Dim j As Integer
        Dim sectorfaktor As Integer

        If pIsForCurveIntersection = False Then
            Mathe.GetRGB(AS_ModelSpace.Entities(pEntityIndex).LineQbColor, red, green, blue)

            BoundingBox = New AS_BoundingBox

            If AS_ModelSpace.Entities(pEntityIndex).IsDeleted = True Then
                undo = True
            End If
        Else
            undo = False
        End If


        ' Stays -1 for the point-marker result; for curves it is set below to the centre record,
        ' which starts the entity's run of records.
        AS_ModelSpace.Entities(pEntityIndex).glLineStartIndex = -1

        z1 = True

        resultint = GetPoints3D(pointarray, pointcnt, pEbene, pIsForCurveIntersection)
        ' The point marker gives three records: the centre as a zero-length line clickable only at
        ' its start, and the two diagonals of the X, which are not clickable.
        If resultint = 1 Then
            'Point
            AS_ModelSpace.Entities(pEntityIndex).EntityTyp = AS_ModelSpace.AS_EntityType.Point

            'Middlepoint  punktdarstellung
            index = AS_DrawEngine.glDrawLines_Add(pEntityIndex, z1)
            AS_DrawEngine.glDrawLines(index).p1X = pointarray(0, 0)
            AS_DrawEngine.glDrawLines(index).p1Y = pointarray(0, 1)
            AS_DrawEngine.glDrawLines(index).p1Z = pointarray(0, 2)

            AS_DrawEngine.glDrawLines(index).p2X = pointarray(0, 0)
            AS_DrawEngine.glDrawLines(index).p2Y = pointarray(0, 1)
            AS_DrawEngine.glDrawLines(index).p2Z = pointarray(0, 2)

            AS_DrawEngine.glDrawLines(index).Red = red
            AS_DrawEngine.glDrawLines(index).Green = green
            AS_DrawEngine.glDrawLines(index).Blue = blue
            AS_DrawEngine.glDrawLines(index).ModelID = pEntityIndex
            AS_DrawEngine.glDrawLines(index).Token = 0
            AS_DrawEngine.glDrawLines(index).EnableClickType = AS_glDrawing.AS_KlickType.OnlyStart
            AS_DrawEngine.glDrawLines(index).IsDeleted = undo

            index = AS_DrawEngine.glDrawLines_Add(pEntityIndex, z1)
            AS_DrawEngine.glDrawLines(index).p1X = pointarray(1, 0)
            AS_DrawEngine.glDrawLines(index).p1Y = pointarray(1, 1)
            AS_DrawEngine.glDrawLines(index).p1Z = pointarray(1, 2)

            AS_DrawEngine.glDrawLines(index).p2X = pointarray(3, 0)
            AS_DrawEngine.glDrawLines(index).p2Y = pointarray(3, 1)
            AS_DrawEngine.glDrawLines(index).p2Z = pointarray(3, 2)

            AS_DrawEngine.glDrawLines(index).Red = red
            AS_DrawEngine.glDrawLines(index).Green = green
            AS_DrawEngine.glDrawLines(index).Blue = blue
            AS_DrawEngine.glDrawLines(index).ModelID = pEntityIndex
            AS_DrawEngine.glDrawLines(index).Token = 0
            AS_DrawEngine.glDrawLines(index).EnableClickType = AS_glDrawing.AS_KlickType.None
            AS_DrawEngine.glDrawLines(index).IsDeleted = undo

            index = AS_DrawEngine.glDrawLines_Add(pEntityIndex, z1)
            AS_DrawEngine.glDrawLines(index).p1X = pointarray(2, 0)
            AS_DrawEngine.glDrawLines(index).p1Y = pointarray(2, 1)
            AS_DrawEngine.glDrawLines(index).p1Z = pointarray(2, 2)

            AS_DrawEngine.glDrawLines(index).p2X = pointarray(4, 0)
            AS_DrawEngine.glDrawLines(index).p2Y = pointarray(4, 1)
            AS_DrawEngine.glDrawLines(index).p2Z = pointarray(4, 2)

            AS_DrawEngine.glDrawLines(index).Red = red
            AS_DrawEngine.glDrawLines(index).Green = green
            AS_DrawEngine.glDrawLines(index).Blue = blue
            AS_DrawEngine.glDrawLines(index).ModelID = pEntityIndex
            AS_DrawEngine.glDrawLines(index).Token = 0
            AS_DrawEngine.glDrawLines(index).EnableClickType = AS_glDrawing.AS_KlickType.None
            AS_DrawEngine.glDrawLines(index).IsDeleted = undo
            Exit Sub
        End If

        ' Record layout for curves: one centre record, then pointcnt - 1 segments joining rows j
        ' and j + 1, which covers every curve point through row pointcnt.
        If resultint = 0 Then


            Select Case _Type
                Case AS_CircleType.Vieleck, AS_CircleType.Vielecksegment
                    AS_ModelSpace.Entities(pEntityIndex).EntityTyp = AS_ModelSpace.AS_EntityType.CircleVieleck
                Case Else
                    AS_ModelSpace.Entities(pEntityIndex).EntityTyp = AS_ModelSpace.AS_EntityType.Circle
            End Select

            index = AS_DrawEngine.glDrawLines_Add(pEntityIndex, z1)
            AS_DrawEngine.glDrawLines(index).p1X = pointarray(0, 0)
            AS_DrawEngine.glDrawLines(index).p1Y = pointarray(0, 1)
            AS_DrawEngine.glDrawLines(index).p1Z = pointarray(0, 2)

            AS_DrawEngine.glDrawLines(index).p2X = pointarray(0, 0)
            AS_DrawEngine.glDrawLines(index).p2Y = pointarray(0, 1)
            AS_DrawEngine.glDrawLines(index).p2Z = pointarray(0, 2)

            AS_DrawEngine.glDrawLines(index).Red = red
            AS_DrawEngine.glDrawLines(index).Green = green
            AS_DrawEngine.glDrawLines(index).Blue = blue
            AS_DrawEngine.glDrawLines(index).ModelID = pEntityIndex
            AS_DrawEngine.glDrawLines(index).Token = 0
            AS_DrawEngine.glDrawLines(index).EnableClickType = AS_glDrawing.AS_KlickType.OnlyStart

            'Middlepoint  punktdarstellung
            If pIsForCurveIntersection = True Then
                AS_DrawEngine.glDrawLines(index).IsDeleted = True
            Else
                AS_DrawEngine.glDrawLines(index).IsDeleted = undo
            End If

            AS_ModelSpace.Entities(pEntityIndex).glLineStartIndex = index

            ' For circles above radius 0.021 (at least 64 segments) every quarter gets a clickable
            ' end, and for arcs the middle does; for example 180 circle segments give sectorfaktor
            ' 45, so segments 45, 90 and 135 end with LineAndEnd, and segment 180 gets it as the
            ' last one.
            sectorfaktor = 0
            If _Type = AS_CircleType.Kreis And Me.Radius > 0.021 Then
                sectorfaktor = CInt((pointcnt - 1) / 4)
            ElseIf _Type = AS_CircleType.Kreissegment And Me.Radius > 0.021 Then
                sectorfaktor = CInt((pointcnt - 1) / 2)
            End If


            For j = 1 To pointcnt - 1
                index = AS_DrawEngine.glDrawLines_Add(pEntityIndex, z1)
                AS_DrawEngine.glDrawLines(index).p1X = pointarray(j, 0)
                AS_DrawEngine.glDrawLines(index).p1Y = pointarray(j, 1)
                AS_DrawEngine.glDrawLines(index).p1Z = pointarray(j, 2)

                AS_DrawEngine.glDrawLines(index).p2X = pointarray(j + 1, 0)
                AS_DrawEngine.glDrawLines(index).p2Y = pointarray(j + 1, 1)
                AS_DrawEngine.glDrawLines(index).p2Z = pointarray(j + 1, 2)

                AS_DrawEngine.glDrawLines(index).Red = red
                AS_DrawEngine.glDrawLines(index).Green = green
                AS_DrawEngine.glDrawLines(index).Blue = blue
                AS_DrawEngine.glDrawLines(index).ModelID = pEntityIndex
                AS_DrawEngine.glDrawLines(index).Token = 0

                ' Polygon edges are clickable at both ends, while curves mark only the first
                ' segment's start, the last segment's end and the sector ends chosen above.
                Select Case _Type
                    Case AS_CircleType.Vieleck, AS_CircleType.Vielecksegment
                        AS_DrawEngine.glDrawLines(index).EnableClickType = AS_glDrawing.AS_KlickType.All
                    Case Else
                        If j = 1 Then
                            AS_DrawEngine.glDrawLines(index).EnableClickType = AS_glDrawing.AS_KlickType.LineAndStart
                        ElseIf j = pointcnt - 1 Then
                            AS_DrawEngine.glDrawLines(index).EnableClickType = AS_glDrawing.AS_KlickType.LineAndEnd
                        ElseIf sectorfaktor > 0 Then
                            If Fix(j / sectorfaktor) = j / sectorfaktor Then
                                AS_DrawEngine.glDrawLines(index).EnableClickType = AS_glDrawing.AS_KlickType.LineAndEnd
                            Else
                                AS_DrawEngine.glDrawLines(index).EnableClickType = AS_glDrawing.AS_KlickType.LineAndNone
                            End If
                        Else
                            AS_DrawEngine.glDrawLines(index).EnableClickType = AS_glDrawing.AS_KlickType.LineAndNone
                        End If
                End Select

                AS_DrawEngine.glDrawLines(index).IsDeleted = undo


                ' Each segment adds its start point and the last one also its end point, so the
                ' box covers every curve point and never the centre.
                If pIsForCurveIntersection = False Then
                    If j = 1 Then
                        BoundingBox.Begin(pointarray(j, 0), pointarray(j, 1), pointarray(j, 2))
                    Else
                        BoundingBox.NextPoint(pointarray(j, 0), pointarray(j, 1), pointarray(j, 2), 0)
                    End If

                    If j = pointcnt - 1 Then
                        BoundingBox.NextPoint(pointarray(j + 1, 0), pointarray(j + 1, 1), pointarray(j + 1, 2), 0)
                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Writes one save record with Kenn 116 after advancing pDataIndex, so the caller's array must
    ''' have room past the incoming index; Double values are narrowed to Single and the direction
    ''' vector is stored only as its angle.
    ''' </summary>
    Public Sub GetData(ByRef pDataIndex As Integer, ByRef pData() As AS_Panel.AS_SaveData)
        pDataIndex = pDataIndex + 1
        pData(pDataIndex).Kenn = 116

        If AS_ModelSpace.Entities(ID).IsVisible Then
            pData(pDataIndex).Sicht = 1
        Else
            pData(pDataIndex).Sicht = 0
        End If

        pData(pDataIndex).X1 = CSng(_MiddlePointX)
        pData(pDataIndex).Y1 = CSng(_MiddlePointY)

        pData(pDataIndex).Z1 = CSng(_Radius)

        pData(pDataIndex).X2 = CSng(_StartAngle)
        pData(pDataIndex).Y2 = CSng(_EndAngle)
        pData(pDataIndex).Z2 = CSng(_Radius2)


        pData(pDataIndex).Nr1_spnr = EbenenIndex


        pData(pDataIndex).Wnkl = CSng(Mathe.GetAngle(0, 0, _VektorX, _VektorY))

        pData(pDataIndex).St_art = CInt(_Type)

        ' Line attributes are packed in decimal digits; for example width 2, stiple 1 and colour 4
        ' give 2104.
        pData(pDataIndex).Farb = AS_ModelSpace.Entities(ID).LineWidth * 1000 + AS_ModelSpace.Entities(ID).LineStiple * 100 + AS_ModelSpace.Entities(ID).LineQbColor
        pData(pDataIndex).Nr11 = CInt(_LinesCount)

        ' Storey and layer share one number; storey 3 and layer 12 give 30012.
        pData(pDataIndex).Layer = AS_ModelSpace.Entities(ID).Geschoss * 10000 + AS_ModelSpace.Entities(ID).Layer
    End Sub

    ''' <summary>
    ''' Exports only when the figure lies on base plane 0 or on a plane whose axes match the global
    ''' X and Z axes, returning False and writing nothing otherwise; a circle, arc or point without
    ''' a second radius becomes one native record, and anything else becomes line records, one per
    ''' tessellated segment.
    ''' </summary>
    Public Function GetASData(ByRef pDataIndex As Integer, ByVal typeNr As Integer, ByVal pEbene As AS_CoordinatenSystem, ByRef pData() As AS_Panel.AS_ExportData) As Boolean
        If EbenenIndex = 0 OrElse (Mathe.IsVektorIdent(pEbene.VektorZ, New AS_Vector3d(0, 0, 1)) AndAlso Mathe.IsVektorIdent(pEbene.VektorX, New AS_Vector3d(1, 0, 0))) Then
        Else
            Return (False)
        End If

        Select Case _Type
            Case AS_CircleType.Kreis, AS_CircleType.Kreissegment, AS_CircleType.Punkt
                If _Radius2 < AS_Static.IdentischToleranz Then
                    pDataIndex = pDataIndex + 1
                    pData(pDataIndex).kenn_sp = 116
                    If AS_ModelSpace.Entities(ID).IsVisible Then
                        pData(pDataIndex).sicht_sp = 1
                    Else
                        pData(pDataIndex).sicht_sp = 0
                    End If


                    pData(pDataIndex).w1_sp = CSng(_MiddlePointX)
                    ' The export's y axis runs opposite to the model's, so y is negated here.
                    pData(pDataIndex).h1_sp = CSng(-_MiddlePointY)

                    pData(pDataIndex).t1_sp = 0
                    pData(pDataIndex).t2_sp = 0

                    If _Type = AS_CircleType.Kreissegment Then
                        ' The local start angle is turned into a global one by rotating its unit
                        ' direction with the figure's vector; for example start 30 with vector (0,
                        ' 1) gives 120 degrees.
                        Dim w As Double = _StartAngle
                        Dim xw As Double = Mathe.Cos(w)
                        Dim yw As Double = Mathe.Sin(w)

                        Dim x1 As Double = xw * _VektorX + yw * (-_VektorY)
                        Dim y1 As Double = xw * _VektorY + yw * _VektorX

                        pData(pDataIndex).w2_sp = CSng(Mathe.GetAngle(0, 0, x1, y1))

                        ' Negative results are shifted into 0 to 360 by adding 360, while values
                        ' within tolerance of zero are set to exactly 0.
                        If pData(pDataIndex).w2_sp < AS_Static.IdentischToleranz Then
                            If Math.Abs(pData(pDataIndex).w2_sp) < AS_Static.IdentischToleranz Then
                                pData(pDataIndex).w2_sp = 0
                            Else
                                pData(pDataIndex).w2_sp += 360
                            End If
                        End If

                        w = _EndAngle
                        xw = Mathe.Cos(w)
                        yw = Mathe.Sin(w)

                        x1 = xw * _VektorX + yw * (-_VektorY)
                        y1 = xw * _VektorY + yw * _VektorX

                        pData(pDataIndex).h2_sp = CSng(Mathe.GetAngle(0, 0, x1, y1))

                        If pData(pDataIndex).h2_sp < AS_Static.IdentischToleranz Then
                            If Math.Abs(pData(pDataIndex).h2_sp) < AS_Static.IdentischToleranz Then
                                pData(pDataIndex).h2_sp = 0
                            Else
                                pData(pDataIndex).h2_sp += 360
                            End If
                        End If

                    Else
                        pData(pDataIndex).w2_sp = 0
                        pData(pDataIndex).h2_sp = 0
                    End If



                    pData(pDataIndex).wnkl_sp = CSng(_Radius)

                    Dim geschoss As Integer = AS_ModelSpace.Entities(ID).Geschoss
                    Dim style As Integer = AS_ModelSpace.Entities(ID).LineStiple
                    Dim width As Integer = AS_ModelSpace.Entities(ID).LineWidth
                    Dim color As Integer = AS_ModelSpace.Entities(ID).LineQbColor
                    Dim lay As Integer = AS_ModelSpace.Entities(ID).Layer

                    ' Style in the tens digit and a width of at least 1 in the units; for example
                    ' style 2 with width 0 gives 21.
                    pData(pDataIndex).st_art_sp = style * 10 + Math.Max(width, 1)
                    pData(pDataIndex).farb_sp = color

                    ' Storeys 1 and 2 swap their hundreds (1 gives 200, 2 gives 100) and every
                    ' other storey uses storey × 100; for example storey 3 with layer 5 gives 308.
                    Dim geschoss100 As Integer = geschoss * 100
                    If geschoss = 2 Then
                        geschoss100 = 100
                    End If
                    If geschoss = 1 Then
                        geschoss100 = 200
                    End If
                    pData(pDataIndex).layer_sp = lay + geschoss100 + 3
                    Return (True)
                End If

        End Select

        Dim pointarray(,) As Double = Nothing
        Dim pointcnt As Integer

        ' Points come back in pEbene's world coordinates and each segment is written flat with z =
        ' 0; when GetPoints3D takes the point-marker path pointcnt stays 0, nothing is written and
        ' False is returned.
        GetPoints3D(pointarray, pointcnt, pEbene, False)

        If pointcnt > 1 Then
            For j As Integer = 1 To pointcnt - 1

                Call AS_Line3D.GetASData(pDataIndex, pData, AS_Line3D.AS_LineTyp.Linie, pointarray(j, 0), pointarray(j, 1), 0, _
                            pointarray(j + 1, 0), pointarray(j + 1, 1), 0, AS_ModelSpace.Entities(ID).IsVisible, _
                            AS_ModelSpace.Entities(ID).LineStiple, AS_ModelSpace.Entities(ID).LineWidth, AS_ModelSpace.Entities(ID).Geschoss, AS_ModelSpace.Entities(ID).Layer, AS_ModelSpace.Entities(ID).LineQbColor)

            Next
            Return (True)
        Else
            Return (False)
        End If

    End Function

    ''' <summary>
    ''' Predicts how many records GetASData will write for the same plane (0, 1, or the number of
    ''' tessellated segments), so both must make the same choices.
    ''' </summary>
    Function GetDataCount(ByVal pEbene As AS_CoordinatenSystem) As Integer
        If EbenenIndex = 0 OrElse (Mathe.IsVektorIdent(pEbene.VektorZ, New AS_Vector3d(0, 0, 1)) AndAlso Mathe.IsVektorIdent(pEbene.VektorX, New AS_Vector3d(1, 0, 0))) Then
        Else
            Return (0)
        End If

        Select Case _Type
            Case AS_CircleType.Kreis, AS_CircleType.Kreissegment, AS_CircleType.Punkt
                If _Radius2 < AS_Static.IdentischToleranz Then
                    Return (1)
                End If
        End Select

        Dim pointarray(,) As Double = Nothing
        Dim pointcnt As Integer

        GetPoints3D(pointarray, pointcnt, pEbene, False)

        If pointcnt > 1 Then
            Return (pointcnt - 1)
        Else
            Return (0)
        End If
    End Function


End Class
