''' <summary>
''' Holds a polyline as an index-keyed list of vertices. Each vertex carries its direction, segment
''' length, running length and a miter offset vector, and queries return points after a lateral
''' Offset and an optional rotation by Angle about a pivot. The constructor tests whether either end
''' follows an even arc; if so, AddToStart and AddToEnd can grow the line past its ends one arc step
''' at a time, within StartIndexMin and EndIndexMax. GetKoordinaten maps a running length to a point
''' and a smoothed direction, extending the ends on demand. RundungVerschneiden and Verschneiden
''' intersect the offset segments with neighbouring lines, store the crossing indices and lengths,
''' and emit the trimmed offset polyline.
''' </summary>
Public Class AS_RundungsLinie

  ''' <summary>
  ''' One end of the line: its current end point, the outward unit direction there, and, when the
  ''' end follows an arc, the step used to add vertices and the data for tilting directions near
  ''' that end. For Start the outward direction points back away from the line; for Ende it points
  ''' forward.
  ''' </summary>
  Public Structure AS_RundungsEnde
    Public X As Double
    Public Y As Double

    ''' <summary>
    ''' Set only by the constructor, when the end segments pass the arc test and the step has a real
    ''' forward and sideways part; AddToStart and AddToEnd do nothing while it is False.
    ''' </summary>
    Public IsRund As Boolean
    ''' <summary>
    ''' The arc step in a local frame at the end vertex, with RundX along the outward direction and
    ''' RundY along its left normal; each added vertex is placed at end point + RundX * direction +
    ''' RundY * normal.
    ''' </summary>
    Public RundX As Double
    Public RundY As Double
    ''' <summary>
    ''' Along-segment component of the miter vector next to this end, measured against the plain
    ''' segment normal. GetKoordinaten ramps the direction tilt from minus to plus this value over
    ''' RundLength; it is zero when the line has fewer than five vertices.
    ''' </summary>
    Public RundParalellDif As Double
    ''' <summary>
    ''' Length of the segment the tilt ramp is spread over; a value within IdentischToleranz
    ''' switches the ramp off in GetKoordinaten.
    ''' </summary>
    Public RundLength As Double

    ''' <summary>
    ''' Outward unit direction at this end, used for straight extrapolation past the end.
    ''' </summary>
    Public NvX As Double
    Public NvY As Double
  End Structure
  ''' <summary>
  ''' Vertices keyed by integer position. Keys run contiguously from _StartIndex to _EndIndex, and
  ''' AddToStart inserts below the lowest key, so keys can become negative. On each vertex, NvX/NvY
  ''' and Laenge describe the segment to the next key, CurrentLaenge is the running length, and
  ''' ParallelX/ParallelY is the unit-offset (miter) vector used for the sideways shift.
  ''' </summary>
  Private _Vertexes As Collections.SortedList = New Collections.SortedList
  ''' <summary>
  ''' Running length at the current last vertex, raised by AddToEnd. The constructor replaces the
  ''' sum built by Add with the polyline's own length.
  ''' </summary>
  Private _LenghtMax As Double = 0
  ''' <summary>
  ''' Length passed to the constructor, kept while the ends grow; SetAnglepoint measures the
  ''' end-side pivot from it.
  ''' </summary>
  Private _OriginalLenght As Double = 0
  ''' <summary>
  ''' Running length at the current first vertex: zero, or negative once AddToStart has added
  ''' vertices before the original start.
  ''' </summary>
  Private _LenghtMin As Double = 0
  ''' <summary>
  ''' Key of the current first vertex; it drops by one on each successful AddToStart.
  ''' </summary>
  Private _StartIndex As Integer = 0
  ''' <summary>
  ''' Lower limit for start growth: AddToStart refuses once _StartIndex is no longer above
  ''' _StartIndexMin + 1.
  ''' </summary>
  Private _StartIndexMin As Integer = 0
  ''' <summary>
  ''' Key of the current last vertex; it rises by one on each successful AddToEnd.
  ''' </summary>
  Private _EndIndex As Integer = 0
  ''' <summary>
  ''' Upper limit for end growth: AddToEnd refuses once _EndIndex is no longer below _EndIndexMax -
  ''' 1.
  ''' </summary>
  Private _EndIndexMax As Integer = 0
  Public Start As AS_RundungsEnde = Nothing
  Public Ende As AS_RundungsEnde = Nothing
  ''' <summary>
  ''' Lateral distance of the resulting line. Points move by -Offset times the vertex's
  ''' ParallelX/ParallelY, which are built on the left normal, so a positive value shifts to the
  ''' right of the travel direction.
  ''' </summary>
  Private _Offset As Double = 0
  ''' <summary>
  ''' Rotation applied to returned points and directions once its magnitude exceeds
  ''' IdentischToleranz; set it through Angle so the cached unit vector stays in step.
  ''' </summary>
  Private _Angle As Double = 0
  ''' <summary>
  ''' Cached (Cos(-Angle), Sin(-Angle)) as handed to Mathe.Rotate.
  ''' </summary>
  Private _AngleNvX As Double = 0
  Private _AngleNvY As Double = 0
  ''' <summary>
  ''' Running length at which SetAnglepoint places the rotation pivot.
  ''' </summary>
  Private _AngleNullpointLenght As Double = 0
  ''' <summary>
  ''' Rotation centre for points; directions are rotated about the origin instead.
  ''' </summary>
  Private _AngleDrehpoint As AS_Point2d = New AS_Point2d(0, 0)
  Private _AngleDrehpointWasSet As Boolean = False


  ''' <summary>
  ''' Start of the trimmed result line. It is written by the start side of Verschneiden and by a
  ''' preceding line's RundungVerschneiden, and Verschneiden reads it back when it is given no start
  ''' line.
  ''' </summary>
  Private _HasResultLineStartPoint As Boolean = False
  ''' <summary>
  ''' Key of the vertex the trimmed result starts from; the crossing lies on the segment between it
  ''' and the key below.
  ''' </summary>
  Private _ResultLineStartIndex As Integer = 0
  ''' <summary>
  ''' Running length of the start crossing, converted from the offset segment back to the centre
  ''' line.
  ''' </summary>
  Private _ResultLineStartLength As Double = 0
  Private _ResultLineStartX As Double = 0
  Private _ResultLineStartY As Double = 0
  ''' <summary>
  ''' End of the trimmed result line, written by RundungVerschneiden and by the end side of
  ''' Verschneiden; the crossing lies on the segment from _ResultLineEndIndex to the next key.
  ''' </summary>
  Private _HasResultLineEndPoint As Boolean = False
  Private _ResultLineEndIndex As Integer = 0
  Private _ResultLineEndLength As Double = 0
  Private _ResultLineEndX As Double = 0
  Private _ResultLineEndY As Double = 0

  Private _EckRadius As Double = 0
  Private _EckRadiusMittelPointX As Double = 0
  Private _EckRadiusMittelPointY As Double = 0
  Private _EckRichtung As AS_Drehrichtung = AS_Drehrichtung.Rechts
  Private _EckNeighborRadiusWasSet As Boolean = False
  Private _Neigung As Double = 0

  Public Property Neigung() As Double
    Get
      Return _Neigung
    End Get
    Set(ByVal Value As Double)
      _Neigung = Value
    End Set
  End Property
  Public ReadOnly Property AngleNvX() As Double
    Get
      Return _AngleNvX
    End Get
  End Property
  Public ReadOnly Property AngleNvY() As Double
    Get
      Return _AngleNvY
    End Get
  End Property

  Public Property EckNeighborRadiusWasSet() As Boolean
    Get
      Return _EckNeighborRadiusWasSet
    End Get
    Set(ByVal Value As Boolean)
      _EckNeighborRadiusWasSet = Value
    End Set
  End Property

  Public Property EckRichtung() As AS_Drehrichtung
    Get
      Return _EckRichtung
    End Get
    Set(ByVal Value As AS_Drehrichtung)
      _EckRichtung = Value
    End Set
  End Property
  Public Property EckRadius() As Double
    Get
      Return _EckRadius
    End Get
    Set(ByVal Value As Double)
      _EckRadius = Value
    End Set
  End Property
  Public Property EckRadiusMittelPointX() As Double
    Get
      Return _EckRadiusMittelPointX
    End Get
    Set(ByVal Value As Double)
      _EckRadiusMittelPointX = Value
    End Set
  End Property
  Public Property EckRadiusMittelPointY() As Double
    Get
      Return _EckRadiusMittelPointY
    End Get
    Set(ByVal Value As Double)
      _EckRadiusMittelPointY = Value
    End Set
  End Property

  ''' <summary>
  ''' Set by the preceding line's RundungVerschneiden. When True, a later RundungVerschneiden
  ''' against this line starts its search at ResultLineStartIndex instead of StartIndex + 1.
  ''' </summary>
  Public Property HasResultLineStartPoint() As Boolean
    Get
      Return _HasResultLineStartPoint
    End Get
    Set(ByVal Value As Boolean)
      _HasResultLineStartPoint = Value
    End Set
  End Property
  Public Property HasResultLineEndPoint() As Boolean
    Get
      Return _HasResultLineEndPoint
    End Get
    Set(ByVal Value As Boolean)
      _HasResultLineEndPoint = Value
    End Set
  End Property
  Public Property ResultLineStartX() As Double
    Get
      Return _ResultLineStartX
    End Get
    Set(ByVal Value As Double)
      _ResultLineStartX = Value
    End Set
  End Property
  Public Property ResultLineStartY() As Double
    Get
      Return _ResultLineStartY
    End Get
    Set(ByVal Value As Double)
      _ResultLineStartY = Value
    End Set
  End Property
  Public Property ResultLineEndX() As Double
    Get
      Return _ResultLineEndX
    End Get
    Set(ByVal Value As Double)
      _ResultLineEndX = Value
    End Set
  End Property
  Public Property ResultLineEndY() As Double
    Get
      Return _ResultLineEndY
    End Get
    Set(ByVal Value As Double)
      _ResultLineEndY = Value
    End Set
  End Property
  Public Property ResultLineStartIndex() As Integer
    Get
      Return _ResultLineStartIndex
    End Get
    Set(ByVal Value As Integer)
      _ResultLineStartIndex = Value
    End Set
  End Property
  Public Property ResultLineStartLength() As Double
    Get
      Return _ResultLineStartLength
    End Get
    Set(ByVal Value As Double)
      _ResultLineStartLength = Value
    End Set
  End Property
  Public Property ResultLineEndIndex() As Integer
    Get
      Return _ResultLineEndIndex
    End Get
    Set(ByVal Value As Integer)
      _ResultLineEndIndex = Value
    End Set
  End Property
  Public Property ResultLineEndLength() As Double
    Get
      Return _ResultLineEndLength
    End Get
    Set(ByVal Value As Double)
      _ResultLineEndLength = Value
    End Set
  End Property


  ''' <summary>
  ''' Points returned by GetKoordinaten, GetCurrentStart, GetCurrentEnd and GetVertex are rotated
  ''' about this point when Angle is nonzero.
  ''' </summary>
  Public Property AngleDrehpoint() As AS_Point2d
    Get
      Return _AngleDrehpoint
    End Get
    Set(ByVal Value As AS_Point2d)
      _AngleDrehpoint = Value
    End Set
  End Property
  Public Property AngleDrehpointWasSet() As Boolean
    Get
      Return _AngleDrehpointWasSet
    End Get
    Set(ByVal Value As Boolean)
      _AngleDrehpointWasSet = Value
    End Set
  End Property
  ''' <summary>
  ''' These setters move the key window directly; every key between StartIndex and EndIndex must
  ''' exist for GetCurrentStart, GetCurrentEnd and GetVertex to work.
  ''' </summary>
  Public Property StartIndex() As Integer
    Get
      Return _StartIndex
    End Get
    Set(ByVal Value As Integer)
      _StartIndex = Value
    End Set
  End Property
  Public Property StartIndexMin() As Integer
    Get
      Return _StartIndexMin
    End Get
    Set(ByVal Value As Integer)
      _StartIndexMin = Value
    End Set
  End Property
  Public Property EndIndex() As Integer
    Get
      Return _EndIndex
    End Get
    Set(ByVal Value As Integer)
      _EndIndex = Value
    End Set
  End Property
  Public Property EndIndexMax() As Integer
    Get
      Return _EndIndexMax
    End Get
    Set(ByVal Value As Integer)
      _EndIndexMax = Value
    End Set
  End Property
  Public Property Offset() As Double
    Get
      Return _Offset
    End Get
    Set(ByVal value As Double)
      _Offset = value
    End Set
  End Property

  ''' <summary>
  ''' Setting the angle also refreshes _AngleNvX/_AngleNvY, which every rotating method reads, so
  ''' assign this property rather than the field.
  ''' </summary>
  Public Property Angle() As Double
    Get
      Return _Angle
    End Get
    Set(ByVal value As Double)
      _Angle = value
      _AngleNvX = Mathe.Cos(-_Angle)
      _AngleNvY = Mathe.Sin(-_Angle)
    End Set
  End Property
  Public Property AngleNullpointLenght() As Double
    Get
      Return _AngleNullpointLenght
    End Get
    Set(ByVal value As Double)
      _AngleNullpointLenght = value
    End Set
  End Property
  ''' <summary>
  ''' Returns the stored vertex for a key, or Nothing when the key lies outside the stored range.
  ''' </summary>
  Public Function Vertex(ByVal index As Integer) As Object
    If _Vertexes.ContainsKey(index) Then
      Return _Vertexes.Item(index)
    End If
    Return Nothing
  End Function


  ''' <summary>
  ''' Creates an empty line; GetKoordinaten returns False until Add has received at least two
  ''' distinct points.
  ''' </summary>
  Public Sub New()

  End Sub
  ''' <summary>
  ''' Copies the polyline through Add, sets up both ends and, with more than four vertices and both
  ''' tolerances above MatheToleranz, tests each end for an even arc. rundungsLengthToleranz is a
  ''' percentage of segment length, rundParallelToleranz bounds how much the turn may vary between
  ''' neighbouring corners, and rundKnickMaxY caps the turn itself. Nothing is set up for a missing
  ''' polyline or one with fewer than two points.
  ''' </summary>
  Public Sub New(ByVal pPolyLine As AS_Polyline, ByVal rundungsLengthToleranz As Double, ByVal rundParallelToleranz As Double, ByVal rundKnickMaxY As Double)
    Dim lWasEmbedded As Boolean
    Dim lRundungsX, lRundungsY As Double
    ' Both ends start as plain ends; only a passed arc test below makes them round.
    Start.IsRund = False
    Ende.IsRund = False
    If (Not pPolyLine Is Nothing) AndAlso (pPolyLine.Count > 1) Then
      Dim lIndex As Integer
      Dim lVertex, lVertexNext As AS_Vertex2d
      ' Add drops points within IdentischToleranz of the previous one, so the end index below is
      ' taken from _Vertexes, not from the polyline's count.
      For lIndex = 0 To (pPolyLine.Count - 1)
        lVertex = pPolyLine.Vertex(lIndex)
        Me.Add(New AS_Vertex2d(lVertex.X, lVertex.Y))
      Next
      ' The window starts as all stored keys with the limits equal to the ends, so AddToStart and
      ' AddToEnd refuse unless an arc test widens the limits.
      _StartIndex = 0
      _StartIndexMin = _StartIndex
      _EndIndex = _Vertexes.Count - 1
      _EndIndexMax = _EndIndex

      _LenghtMin = 0
      ' The running lengths built by Add are kept, but the upper bound is taken from the
      ' polyline's own length.
      _LenghtMax = pPolyLine.Lenght
      _OriginalLenght = _LenghtMax

      lVertex = _Vertexes.Item(_StartIndex)
      ' Start.Nv is the reverse of the first segment direction, so it points outward from the
      ' line.
      Start.X = lVertex.X
      Start.Y = lVertex.Y
      Start.NvX = -lVertex.NvX
      Start.NvY = -lVertex.NvY

      lVertexNext = _Vertexes.Item(_StartIndex + 1)
      ' Tilt data is kept only with at least five vertices (_StartIndex < _EndIndex - 3); shorter
      ' lines get zero, and so no direction ramp at the start.
      If (_StartIndex < _EndIndex - 3) Then
        ' Projects the miter vector at the second vertex onto the first segment direction,
        ' measured from that segment's left normal; the result is zero when the second corner is
        ' straight.
        Start.RundParalellDif = Mathe.TransformBy(-lVertex.NvY, lVertex.NvX, lVertex.NvX, lVertex.NvY, lVertexNext.ParallelX, lVertexNext.ParallelY)
        ' The ramp at the start spans the second segment.
        Start.RundLength = lVertexNext.Laenge
      Else
        Start.RundLength = 0
        Start.RundParalellDif = 0
      End If

      ' Ende takes its position from the last vertex but its direction from the one before it,
      ' because Add only sets NvX/NvY on a vertex once a following point arrives.
      lVertex = _Vertexes.Item(_EndIndex)
      Ende.X = lVertex.X
      Ende.Y = lVertex.Y

      lVertex = _Vertexes.Item(_EndIndex - 1)
      Ende.NvX = lVertex.NvX
      Ende.NvY = lVertex.NvY

      If (_StartIndex < _EndIndex - 3) Then
        ' Negated projection of the miter at the second-to-last vertex onto the last segment, so
        ' the sign suits the forward-facing Ende direction; the ramp spans the segment before the
        ' last one.
        Ende.RundParalellDif = -Mathe.TransformBy(-lVertex.NvY, lVertex.NvX, lVertex.NvX, lVertex.NvY,
                                                   lVertex.ParallelX, lVertex.ParallelY)
        lVertex = _Vertexes.Item(_EndIndex - 2)
        Ende.RundLength = lVertex.Laenge
      Else
        Ende.RundLength = 0
        Ende.RundParalellDif = 0
      End If

      ' Arc detection needs at least five vertices, i.e. three inner corners, and tolerances above
      ' MatheToleranz.
      If (_Vertexes.Count > 4) AndAlso (rundungsLengthToleranz > AS_Static.MatheToleranz) AndAlso (rundParallelToleranz > AS_Static.MatheToleranz) Then
        ' HasStetigeRundung_Start reads keys 0 to 3, which hold the first vertices here because no
        ' end has been extended yet.
        If (Me.HasStetigeRundung_Start(rundungsLengthToleranz, rundParallelToleranz, rundKnickMaxY, lRundungsX, lRundungsY, lWasEmbedded)) Then
          '1. Beginn max querschub
          If (lRundungsX > AS_Static.MatheToleranz) AndAlso (Math.Abs(lRundungsY) > AS_Static.MatheToleranz) Then
            ' Reached only for a step that moves forward and sideways by more than MatheToleranz,
            ' which also keeps the division finite. The limit is minus 180 divided by Mathe.Atn of
            ' the sideways-to-forward ratio, rounded on assignment to Integer. Example: an Atn
            ' result of 18 gives -10, and AddToStart then stops once the start key reaches -9.
            _StartIndexMin = -(180 / Mathe.Atn(Math.Abs(lRundungsY) / lRundungsX))

            Start.IsRund = True
            Start.RundX = lRundungsX
            Start.RundY = lRundungsY

            ' A first segment whose length differs from the arc step (lWasEmbedded False) is
            ' discarded and rebuilt from the step; an embedded first vertex is kept and only its
            ' offset vector is tilted.
            If lWasEmbedded = False Then
              ' After removal, key 0 is free. Raising _StartIndex first makes AddToStart insert
              ' the rebuilt vertex at key 0 again, and _LenghtMin becomes that vertex's running
              ' length.
              _Vertexes.Remove(_StartIndex) '1 weg
              _StartIndex = _StartIndex + 1
              Me.AddToStart()
            Else
              Dim lVertex1, lVertex2 As AS_Vertex2d
              lVertex2 = _Vertexes.Item(_StartIndex)
              lVertex1 = _Vertexes.Item(_StartIndex + 1)
              Dim lParallelLength As Double
              lParallelLength = Mathe.TransformBy(-lVertex2.NvY, lVertex2.NvX, lVertex2.NvX, lVertex2.NvY,
                                                  lVertex1.ParallelX, lVertex1.ParallelY)
              ' The first vertex's offset vector becomes its left normal minus the along-segment
              ' part of the second vertex's miter, the mirror of that miter's tilt, so the offset
              ' line starts inclined as it would inside the arc.
              lVertex2.ParallelX = -lVertex2.NvY - (lParallelLength * lVertex2.NvX)
              lVertex2.ParallelY = lVertex2.NvX - (lParallelLength * lVertex2.NvY)
            End If

          End If
        End If


        '1. Ende max querschub
        If (Me.HasStetigeRundung_Ende(rundungsLengthToleranz, rundParallelToleranz, rundKnickMaxY, lRundungsX, lRundungsY, lWasEmbedded)) Then
          ' HasStetigeRundung_Ende addresses Count - 1 to Count - 5, which are the highest keys
          ' only while keys start at zero. The block below runs only for a real forward and
          ' sideways step.
          If (lRundungsX > AS_Static.MatheToleranz) AndAlso (Math.Abs(lRundungsY) > AS_Static.MatheToleranz) Then
            ' Same limit for the end: _EndIndex plus 180 divided by Mathe.Atn of the step ratio,
            ' rounded on assignment; AddToEnd stops once _EndIndex reaches _EndIndexMax - 1.
            _EndIndexMax = _EndIndex + (180 / Mathe.Atn(Math.Abs(lRundungsY) / lRundungsX))
            Ende.IsRund = True
            Ende.RundX = lRundungsX
            Ende.RundY = lRundungsY

            ' A last segment of a different length from the step is replaced: the last vertex is
            ' removed and AddToEnd rebuilds it at the same key. An embedded last vertex only gets
            ' its offset vector tilted.
            If lWasEmbedded = False Then
              _Vertexes.Remove(_EndIndex) '1 weg
              _EndIndex = _EndIndex - 1
              Me.AddToEnd()
            Else
              Dim lVertex1, lVertex2 As AS_Vertex2d
              lVertex2 = _Vertexes.Item(_EndIndex)
              lVertex1 = _Vertexes.Item(_EndIndex - 1)
              Dim lParallelLength As Double
              lParallelLength = -Mathe.TransformBy(-lVertex1.NvY, lVertex1.NvX, lVertex1.NvX, lVertex1.NvY,
                                                   lVertex1.ParallelX, lVertex1.ParallelY)
              ' The last vertex's offset vector becomes the left normal of the last segment minus
              ' the along-segment part of the previous vertex's miter, the mirror of that miter's
              ' tilt.
              lVertex2.ParallelX = -lVertex1.NvY + (lParallelLength * lVertex1.NvX)
              lVertex2.ParallelY = lVertex1.NvX + (lParallelLength * lVertex1.NvY)
            End If
          End If
        End If
      End If

    End If
  End Sub

  ''' <summary>
  ''' Appends a point after the highest key and completes the previous vertex: its direction and
  ''' length toward the new point, its miter, and the new point's running length. The key used is
  ''' _Vertexes.Count, so this assumes keys 0..Count-1, and it does not move _EndIndex or
  ''' _EndIndexMax.
  ''' </summary>
  Public Sub Add(ByVal pVertex As AS_Vertex2d)
    Dim lLength As Double
    ' The first point starts the running length at zero.
    If _Vertexes.Count = 0 Then
      _LenghtMax = 0
      pVertex.CurrentLaenge = 0
      _Vertexes.Add(0, pVertex)
    Else
      Dim lVertex As AS_Vertex2d
      lVertex = _Vertexes.Item(_Vertexes.Count - 1)

      lLength = Mathe.Distance(lVertex.X, lVertex.Y, pVertex.X, pVertex.Y)
      ' A point within IdentischToleranz of the previous one is ignored entirely, so duplicates
      ' never create zero-length segments.
      If lLength > AS_Static.IdentischToleranz Then
        lVertex.NvX = (pVertex.X - lVertex.X) / lLength
        lVertex.NvY = (pVertex.Y - lVertex.Y) / lLength
        lVertex.Laenge = lLength
        _LenghtMax = _LenghtMax + lLength
        ' Example: points (0,0), (3,4), (6,8) give segment lengths 5 and 5, running lengths 0, 5
        ' and 10, and direction (0.6, 0.8) on both segments.
        pVertex.CurrentLaenge = _LenghtMax

        ' With only one earlier vertex there is no corner yet, so its offset vector is the plain
        ' left normal of its segment.
        If _Vertexes.Count = 1 Then
          lVertex.ParallelX = -lVertex.NvY
          lVertex.ParallelY = lVertex.NvX
        Else
          Dim lVertexPrev As AS_Vertex2d
          Dim p, u1, u2 As AS_Point2d
          lVertexPrev = _Vertexes.Item(_Vertexes.Count - 2)
          p = New AS_Point2d(0, 0)
          ' Intersects the two unit-offset lines, the previous segment shifted by its left normal
          ' and the new one by its own, to get the miter point at this corner; parallel segments
          ' fall back to u1. Example: a left turn from (1,0) to (0,1) gives u1 = (0,1), u2 =
          ' (-1,0) and the miter (-1,1).
          u1 = New AS_Point2d(-lVertexPrev.NvY, lVertexPrev.NvX)
          u2 = New AS_Point2d(-lVertex.NvY, lVertex.NvX)
          If (Not Mathe.KreuzungsPunkt2d(u1, New AS_Vector2d(lVertexPrev.NvX, lVertexPrev.NvY),
                                         u2, New AS_Vector2d(lVertex.NvX, lVertex.NvY), p)) Then
            p = u1
          End If
          lVertex.ParallelX = p.X
          lVertex.ParallelY = p.Y
        End If
        ' The new last point provisionally gets the left normal of its incoming segment; it
        ' receives a miter when the next point arrives.
        pVertex.ParallelX = -lVertex.NvY
        pVertex.ParallelY = lVertex.NvX
        _Vertexes.Add(_Vertexes.Count, pVertex)

      End If

    End If

  End Sub
  ''' <summary>
  ''' Adds one arc step before the current start, then moves Start, _LenghtMin and the ramp data to
  ''' the new first segment. The old start vertex is replaced by a clone that carries the miter
  ''' between the new segment and the old one. Returns False without changes when the start is not
  ''' round, the step is within IdentischToleranz, or _StartIndex has reached _StartIndexMin + 1.
  ''' </summary>
  Public Function AddToStart() As Boolean
    If Start.IsRund Then
      Dim lVertex, lVertexClone, lVertexNew As AS_Vertex2d
      Dim lLength As Double

      Dim lSpitzeX, lSpitzeY As Double
      Dim lSpitzeNvX, lSpitzeNvY As Double
      Dim u1, u2, p As AS_Point2d

      lVertex = _Vertexes.Item(_StartIndex)
      lSpitzeNvX = -lVertex.NvX
      lSpitzeNvY = -lVertex.NvY
      ' New point = start + RundX * outward direction + RundY * its left normal (-NvY, NvX).
      ' Example: start (0,0), first direction (1,0), RundX 1 and RundY 0.1 give (-1, -0.1).
      lSpitzeX = lVertex.X + (Start.RundX * lSpitzeNvX) + (Start.RundY * -lSpitzeNvY)
      lSpitzeY = lVertex.Y + (Start.RundX * lSpitzeNvY) + (Start.RundY * lSpitzeNvX)
      lVertexNew = New AS_Vertex2d(lSpitzeX, lSpitzeY)

      lVertexClone = lVertex.Clone
      lLength = Mathe.Distance(lVertexNew.X, lVertexNew.Y, lVertex.X, lVertex.Y)
      If (lLength > AS_Static.IdentischToleranz) AndAlso (_StartIndex > (_StartIndexMin + 1)) Then
        ' The new vertex points forward, toward the old start, so the direction order along the
        ' keys is kept.
        lVertexNew.NvX = (lVertex.X - lVertexNew.X) / lLength
        lVertexNew.NvY = (lVertex.Y - lVertexNew.Y) / lLength
        lVertexNew.Laenge = lLength
        lVertexNew.ParallelX = -lVertexNew.NvY
        lVertexNew.ParallelY = lVertexNew.NvX
        ' The running length continues backward from the old start and can turn negative;
        ' _LenghtMin follows so GetKoordinaten sees the new lower bound.
        lVertexNew.CurrentLaenge = lVertex.CurrentLaenge - lLength
        _LenghtMin = lVertexNew.CurrentLaenge

        ' Miter at the old start between its own segment and the new first one, built as in Add.
        u1 = New AS_Point2d(-lVertex.NvY, lVertex.NvX)
        u2 = New AS_Point2d(-lVertexNew.NvY, lVertexNew.NvX)
        p = New AS_Point2d(0, 0)
        If (Not Mathe.KreuzungsPunkt2d(u1, New AS_Vector2d(lVertex.NvX, lVertex.NvY), _
                                       u2, New AS_Vector2d(lVertexNew.NvX, lVertexNew.NvY), p)) Then
          p = u1
        End If
        lVertexClone.ParallelX = p.X
        lVertexClone.ParallelY = p.Y
        ' The clone holding the new miter is what the old start key now stores.
        _Vertexes.Item(_StartIndex) = lVertexClone
        ' Inserted directly below the lowest key, which keeps the keys contiguous.
        _Vertexes.Add(_StartIndex - 1, lVertexNew)
        _StartIndex = _StartIndex - 1


        Start.X = lVertexNew.X
        Start.Y = lVertexNew.Y
        Start.NvX = -lVertexNew.NvX
        Start.NvY = -lVertexNew.NvY
        ' Start tilt data is refreshed from the new corner; with fewer than five vertices the ramp
        ' is switched off.
        If _StartIndex < _EndIndex - 3 Then
          Start.RundParalellDif = Mathe.TransformBy(-lVertexNew.NvY, lVertexNew.NvX, lVertexNew.NvX, lVertexNew.NvY,
                                                    lVertexClone.ParallelX, lVertexClone.ParallelY)
          Start.RundLength = lVertexClone.Laenge
          ' The new first vertex's offset vector gets the mirror tilt of the miter beside it, as
          ' the constructor gives an embedded start.
          lVertexNew.ParallelX = -lVertexNew.NvY - (Start.RundParalellDif * lVertexNew.NvX)
          lVertexNew.ParallelY = lVertexNew.NvX - (Start.RundParalellDif * lVertexNew.NvY)
        Else
          Start.RundLength = 0
          Start.RundParalellDif = 0
        End If

        Return True
      End If
    End If
    Return False
  End Function
  ''' <summary>
  ''' Adds one arc step after the current end. The end vertex is replaced by a clone with the
  ''' direction, length and miter toward a new tip vertex, and Ende, _LenghtMax and the end ramp
  ''' data follow the new last segment. Returns False without changes when the end is not round, the
  ''' step is within IdentischToleranz, or _EndIndex has reached _EndIndexMax - 1.
  ''' </summary>
  Public Function AddToEnd() As Boolean
    If Ende.IsRund Then
      Dim lVertex, lVertexMitte, lVertexNew, lVertexSpitze As AS_Vertex2d
      Dim lLength As Double
      Dim lSpitzeX, lSpitzeY As Double
      Dim lSpitzeNvX, lSpitzeNvY As Double
      Dim u1, u2, p As AS_Point2d

      lVertex = _Vertexes.Item(_EndIndex)
      lVertexMitte = _Vertexes.Item(_EndIndex - 1)

      ' The step frame uses the direction of the segment before the end vertex, since the end
      ' vertex has no outgoing segment yet.
      lSpitzeNvX = lVertexMitte.NvX
      lSpitzeNvY = lVertexMitte.NvY
      lSpitzeX = lVertex.X + (Ende.RundX * lSpitzeNvX) + (Ende.RundY * -lSpitzeNvY)
      lSpitzeY = lVertex.Y + (Ende.RundX * lSpitzeNvY) + (Ende.RundY * lSpitzeNvX)
      lVertexSpitze = New AS_Vertex2d(lSpitzeX, lSpitzeY)
      lVertexNew = lVertex.Clone
      lVertexNew.CurrentLaenge = lVertex.CurrentLaenge

      lLength = Mathe.Distance(lSpitzeX, lSpitzeY, lVertex.X, lVertex.Y)
      If (lLength > AS_Static.IdentischToleranz) AndAlso (_EndIndex < _EndIndexMax - 1) Then


        lVertexNew.NvX = (-lVertex.X + lSpitzeX) / lLength
        lVertexNew.NvY = (-lVertex.Y + lSpitzeY) / lLength
        Ende.X = lSpitzeX
        Ende.Y = lSpitzeY
        Ende.NvX = lVertexNew.NvX
        Ende.NvY = lVertexNew.NvY
        lVertexNew.Laenge = lLength
        lVertexSpitze.ParallelX = -lVertexNew.NvY
        lVertexSpitze.ParallelY = lVertexNew.NvX
        ' The running length grows by the step, and _LenghtMax follows it.
        lVertexSpitze.CurrentLaenge = lVertexNew.CurrentLaenge + lLength
        _LenghtMax = lVertexSpitze.CurrentLaenge

        ' Miter at the old end vertex between the previous last segment and the new one.
        u1 = New AS_Point2d(-lVertexMitte.NvY, lVertexMitte.NvX)
        u2 = New AS_Point2d(-lVertexNew.NvY, lVertexNew.NvX)
        p = New AS_Point2d(0, 0)
        If (Not Mathe.KreuzungsPunkt2d(u1, New AS_Vector2d(lVertexMitte.NvX, lVertexMitte.NvY), _
                                       u2, New AS_Vector2d(lVertexNew.NvX, lVertexNew.NvY), p)) Then
          p = u1
        End If
        lVertexNew.ParallelX = p.X
        lVertexNew.ParallelY = p.Y
        _Vertexes.Item(_EndIndex) = lVertexNew

        ' Appended directly above the highest key; _EndIndex moves with it.
        _Vertexes.Add(_EndIndex + 1, lVertexSpitze)
        _EndIndex = _EndIndex + 1


        Ende.X = lSpitzeX
        Ende.Y = lSpitzeY
        Ende.NvX = lVertexNew.NvX
        Ende.NvY = lVertexNew.NvY

        ' End ramp data is refreshed from the new last corner and applied to the tip's offset
        ' vector as the mirror of that miter's tilt; with fewer than five vertices it is zero.
        If _StartIndex < _EndIndex - 3 Then
          Ende.RundParalellDif = -Mathe.TransformBy(-lVertexNew.NvY, lVertexNew.NvX, lVertexNew.NvX, lVertexNew.NvY,
                                                    lVertexNew.ParallelX, lVertexNew.ParallelY)
          Ende.RundLength = lVertexNew.Laenge
          lVertexSpitze.ParallelX = -lVertexNew.NvY + (Ende.RundParalellDif * lVertexNew.NvX)
          lVertexSpitze.ParallelY = lVertexNew.NvX + (Ende.RundParalellDif * lVertexNew.NvY)
        Else
          Ende.RundLength = 0
          Ende.RundParalellDif = 0
        End If
        Return True
      End If
    End If
    Return False
  End Function

  ''' <summary>
  ''' Decides whether the line ends in an even arc, using the cross product of neighbouring unit
  ''' directions as the sine of each turn. The turn at the third-to-last vertex must be below
  ''' pKnickMaxY in magnitude, and the turns on either side must be within rundParallelToleranz of
  ''' it. The two segments before the last must agree within rundungsLengthToleranz percent of the
  ''' later one. The ByRef outputs are written only on success.
  ''' </summary>
  Public Function HasStetigeRundung_Ende(ByVal rundungsLengthToleranz As Double, ByVal rundParallelToleranz As Double, ByRef pKnickMaxY As Double,
                                           ByRef pRundungX As Double, ByRef pRundungY As Double, ByRef pLastVertexIsStetig As Boolean)
    Dim l0NormalVorsprung, l1NormalVorsprung, l2NormalVorsprung As Double
    l0NormalVorsprung = 0
    l1NormalVorsprung = 0
    l2NormalVorsprung = 0
    If _Vertexes.Count > 4 Then
      Dim lVertex0, lVertex1, lVertex2, lVertex3, lVertex4 As AS_Vertex2d

      lVertex0 = _Vertexes.Item(_Vertexes.Count - 1)
      lVertex1 = _Vertexes.Item(_Vertexes.Count - 2)
      lVertex2 = _Vertexes.Item(_Vertexes.Count - 3)
      lVertex3 = _Vertexes.Item(_Vertexes.Count - 4)
      lVertex4 = _Vertexes.Item(_Vertexes.Count - 5)

      ' Example: an earlier direction (1,0) followed by (0.8,0.6), a left turn, gives 0 * 0.8 - 1
      ' * 0.6 = -0.6; only magnitudes and differences are tested, so the sign convention does not
      ' matter.
      l0NormalVorsprung = lVertex2.NvY * lVertex1.NvX + -lVertex2.NvX * lVertex1.NvY
      l1NormalVorsprung = lVertex3.NvY * lVertex2.NvX + -lVertex3.NvX * lVertex2.NvY
      '1. Knickpunkt abtesten
      If Math.Abs(l1NormalVorsprung) < pKnickMaxY Then
        '2. Winkel (normales Vorsprung) Testen
        If Math.Abs(l0NormalVorsprung - l1NormalVorsprung) < rundParallelToleranz Then
          l2NormalVorsprung = lVertex4.NvY * lVertex3.NvX + -lVertex4.NvX * lVertex3.NvY
          '3. Winkel (normales Vorsprung) Testen
          If Math.Abs(l2NormalVorsprung - l1NormalVorsprung) < rundParallelToleranz Then
            '4. Laenge testen
            If (Math.Abs(lVertex3.Laenge - lVertex2.Laenge) < lVertex2.Laenge * rundungsLengthToleranz / 100) AndAlso (lVertex2.Laenge > AS_Static.IdentischToleranz) Then

              ' The length test passed here accepts, for rundungsLengthToleranz 5 and a reference
              ' segment of 2.0, a neighbour strictly between 1.9 and 2.1. The step is the
              ' second-to-last vertex expressed in a frame at the third-to-last one, with RundX
              ' along the direction of the segment before that vertex and RundY along its left
              ' normal.
              pRundungX = Mathe.TransformBy(New AS_Point2d(lVertex2.X, lVertex2.Y), New AS_Vector2d(lVertex3.NvX, lVertex3.NvY),
                                          New AS_Point2d(lVertex1.X, lVertex1.Y))
              pRundungY = Mathe.TransformBy(New AS_Point2d(lVertex2.X, lVertex2.Y), New AS_Vector2d(-lVertex3.NvY, lVertex3.NvX),
                                          New AS_Point2d(lVertex1.X, lVertex1.Y))
              ' Reports whether the final segment matches the one before it within
              ' IdentischToleranz; the constructor then keeps the last vertex instead of
              ' rebuilding it.
              If Math.Abs(lVertex2.Laenge - lVertex1.Laenge) < AS_Static.IdentischToleranz Then
                pLastVertexIsStetig = True
              Else
                pLastVertexIsStetig = False
              End If
              Return True
            End If
          End If
        End If
      End If
    End If
    Return False
  End Function
  ''' <summary>
  ''' Mirror of HasStetigeRundung_Ende for the start, reading keys 0 to 3 directly. The turn at key
  ''' 2 must be below pKnickMaxY in magnitude, and the turns at keys 1 and 3 must be within
  ''' rundParallelToleranz of it. Segments 1 and 2 must agree within rundungsLengthToleranz percent
  ''' of segment 1. The keys only hold the first vertices before AddToStart has run.
  ''' </summary>
  Public Function HasStetigeRundung_Start(ByVal rundungsLengthToleranz As Double, ByVal rundParallelToleranz As Double, ByRef pKnickMaxY As Double,
                                               ByRef pRundungX As Double, ByRef pRundungY As Double, ByRef pLastVertexIsStetig As Boolean)
    Dim l0NormalVorsprung, l1NormalVorsprung, l2NormalVorsprung As Double
    l0NormalVorsprung = 0
    l1NormalVorsprung = 0
    l2NormalVorsprung = 0
    If _Vertexes.Count > 4 Then
      Dim lVertex0, lVertex1, lVertex2, lVertex3 As AS_Vertex2d

      lVertex0 = _Vertexes.Item(0)
      lVertex1 = _Vertexes.Item(1)
      lVertex2 = _Vertexes.Item(2)
      lVertex3 = _Vertexes.Item(3)

      l0NormalVorsprung = lVertex1.NvY * lVertex0.NvX + -lVertex1.NvX * lVertex0.NvY
      l1NormalVorsprung = lVertex2.NvY * lVertex1.NvX + -lVertex2.NvX * lVertex1.NvY
      '1. Knickpunkt abtesten
      If Math.Abs(l1NormalVorsprung) < pKnickMaxY Then
        '2. Winkel (normales Vorsprung) Testen
        If Math.Abs(l0NormalVorsprung - l1NormalVorsprung) < rundParallelToleranz Then
          l2NormalVorsprung = lVertex3.NvY * lVertex2.NvX + -lVertex3.NvX * lVertex2.NvY
          '3. Winkel (normales Vorsprung) Testen
          If Math.Abs(l2NormalVorsprung - l1NormalVorsprung) < rundParallelToleranz Then
            '4. Laenge testen
            If (Math.Abs(lVertex2.Laenge - lVertex1.Laenge) < lVertex1.Laenge * rundungsLengthToleranz / 100) AndAlso (lVertex1.Laenge > AS_Static.IdentischToleranz) Then

              ' The step is key 1 seen from key 2 in a frame pointing backward along segment 2,
              ' with RundY along the left normal of that reversed direction, matching how
              ' AddToStart applies it at the start.
              pRundungX = Mathe.TransformBy(New AS_Point2d(lVertex2.X, lVertex2.Y), New AS_Vector2d(-lVertex2.NvX, -lVertex2.NvY),
                                          New AS_Point2d(lVertex1.X, lVertex1.Y))
              pRundungY = Mathe.TransformBy(New AS_Point2d(lVertex2.X, lVertex2.Y), New AS_Vector2d(lVertex2.NvY, -lVertex2.NvX),
                                          New AS_Point2d(lVertex1.X, lVertex1.Y))
              ' True when the first segment is as long as the second, so the constructor keeps
              ' vertex 0.
              If Math.Abs(lVertex0.Laenge - lVertex1.Laenge) < AS_Static.IdentischToleranz Then
                pLastVertexIsStetig = True
              Else
                pLastVertexIsStetig = False
              End If
              Return True
            End If
          End If
        End If
      End If

    End If
    Return False
  End Function
  ''' <summary>
  ''' Maps a running length to a point and direction on the offset, rotated line. For lengths beyond
  ''' the current ends, a round end is extended until it covers them, then the result is
  ''' extrapolated straight. Inside the range, the segment is located and the direction is tilted
  ''' near corners so it changes gradually. Returns False only with fewer than two vertices, leaving
  ''' pX and pY untouched and the direction (1,0).
  ''' </summary>
  Public Function GetKoordinaten(ByVal pLength As Double, ByRef pX As Double, ByRef pY As Double,
                                  ByRef pNvX As Double, ByRef pNvY As Double) As Boolean
    Dim lLaenge, lNextLaenge, lLengthParallel As Double
    Dim lLengthParallelVertex As Double = 0
    Dim ldLeange As Double = 0

    Dim lStartIsRund, lIsEndIsRund As Boolean
    lStartIsRund = False
    lIsEndIsRund = False
    Dim lVertex As AS_Vertex2d
    Dim lLaenge1 As Double
    lLaenge1 = 0
    Dim lLaenge2 As Double
    lLaenge2 = 0
    Dim lLaenge3 As Double
    lLaenge3 = 0
    Dim lLaenge4 As Double
    lLaenge4 = 0
    Dim lLen As Integer = 0
    Dim lIndexStep As Integer = 1
    Dim lX As Double = 0
    Dim lY As Double = 0
    Dim lBreitenVersatz1 As Double = 0
    Dim lBreitenVersatz2 As Double = 0

    Dim lParallelLength, lNextParallelLength As Double
    lParallelLength = 0
    lNextParallelLength = 0


    ' Default direction for the False case.
    pNvX = 1
    pNvY = 0
    If _Vertexes.Count > 1 Then

      Dim lVertex2, lVertexEnd As AS_Vertex2d
      Dim lCurrI As Integer
      lVertex = _Vertexes.Item(0)
      lVertex2 = _Vertexes.Item(0)
      ' The tolerance band lets lengths a hair beyond either end use the interior lookup.
      If (pLength < _LenghtMin - AS_Static.IdentischToleranz) OrElse (pLength > (_LenghtMax + AS_Static.IdentischToleranz)) Then

        ' The end to extend is picked by the midpoint of the current range; for a range 0 to 100,
        ' -5 goes to the start and 107 to the end.
        If pLength < (_LenghtMin + _LenghtMax) / 2 Then
          '1. suche start
          If Start.IsRund Then
            ' lLen + 1 is the number of AddToStart calls _StartIndexMin still allows. The loop
            ' spends one per pass until the start covers pLength, and its last pass computes the
            ' point whatever the coverage.
            lLen = _StartIndex - _StartIndexMin - 2
            For lIndexStep = 0 To lLen + 1
              If (_LenghtMin - AS_Static.IdentischToleranz < pLength) OrElse (lIndexStep > lLen) Then
                ' lLaenge1 is the distance from the current start back to pLength. While positive
                ' the point is extrapolated along the outward direction; once the extended start
                ' covers pLength it is negative and the point lies on the first segment.
                lLaenge1 = -pLength + _LenghtMin
                pX = Start.X + lLaenge1 * Start.NvX
                pY = Start.Y + lLaenge1 * Start.NvY
                If Start.RundLength > AS_Static.IdentischToleranz Then
                  ' Tilt ramp over RundLength: with d = pLength - _LenghtMin it runs from
                  ' -RundParalellDif at d = 0, through zero at half the length, to
                  ' +RundParalellDif at d = RundLength. Example: RundParalellDif 0.1, RundLength 2
                  ' and d 0.5 give 0.1 * (0.5 - 1) / 1 = -0.05.
                  lLaenge3 = Start.RundParalellDif * ((-lLaenge1) - (Start.RundLength / 2)) / (Start.RundLength / 2)
                Else
                  lLaenge3 = 0

                End If
                ' Direction = forward direction (-Start.Nv) minus lLaenge3 times its left normal;
                ' the result is not renormalised.
                pNvX = (-Start.NvX - (lLaenge3 * Start.NvY))
                pNvY = (-Start.NvY + (lLaenge3 * Start.NvX))
                Exit For
              Else
                AddToStart()
              End If
            Next

          Else
            ' A plain start is extended straight along the line of the first segment.
            lLaenge1 = -pLength + _LenghtMin
            pX = Start.X + lLaenge1 * Start.NvX
            pY = Start.Y + lLaenge1 * Start.NvY
            pNvX = (-Start.NvX)
            pNvY = (-Start.NvY)

          End If
        Else
          '1. suche ende
          If Me.Ende.IsRund Then

            ' Same scheme for the end: lLen + 1 is the number of AddToEnd calls _EndIndexMax still
            ' allows.
            lLen = _EndIndexMax - _EndIndex - 2
            For lIndexStep = 0 To lLen + 1
              If (_LenghtMax + AS_Static.IdentischToleranz > pLength) OrElse (lIndexStep > lLen) Then
                ' Distance past the current end: a positive value is extrapolated straight, a
                ' negative one falls back onto the last segment after extension.
                lLaenge1 = pLength - _LenghtMax
                pX = Ende.X + (lLaenge1 * Ende.NvX)
                pY = Ende.Y + (lLaenge1 * Ende.NvY)
                If Ende.RundLength > AS_Static.IdentischToleranz Then
                  ' Ramp measured backward from the end: with d = _LenghtMax - pLength it runs
                  ' from -RundParalellDif at the end to +RundParalellDif one RundLength back.
                  lLaenge3 = Ende.RundParalellDif * ((-lLaenge1) - (Ende.RundLength / 2)) / (Ende.RundLength / 2)
                Else
                  lLaenge3 = 0

                End If
                ' Direction = Ende.Nv plus lLaenge3 times its left normal.
                pNvX = (Ende.NvX - (lLaenge3 * Ende.NvY))
                pNvY = (Ende.NvY + (lLaenge3 * Ende.NvX))
                Exit For
              Else
                AddToEnd()
              End If
            Next
          Else
            lLaenge1 = pLength - _LenghtMax
            pX = Ende.X + (lLaenge1 * Ende.NvX)
            pY = Ende.Y + (lLaenge1 * Ende.NvY)
            pNvX = Ende.NvX
            pNvY = Ende.NvY

          End If

        End If

      Else

        '1. suche ende
        If _Vertexes.Count < 5 Then
          ' Short lines are walked from the start. The point lies on the segment before the first
          ' vertex whose running length exceeds pLength, or on the last segment, and takes the
          ' plain segment direction.
          lVertex2 = _Vertexes.Item(_StartIndex)
          For lCurrI = _StartIndex + 1 To _EndIndex
            lVertex = _Vertexes.Item(lCurrI)
            If (lVertex.CurrentLaenge > pLength) OrElse lCurrI = _EndIndex Then
              ldLeange = pLength - lVertex2.CurrentLaenge
              pX = lVertex2.X + ldLeange * lVertex2.NvX
              pY = lVertex2.Y + ldLeange * lVertex2.NvY
              pNvX = lVertex2.NvX
              pNvY = lVertex2.NvY
              Exit For
            End If
            lVertex2 = lVertex
          Next
        Else
          Dim lJ As Integer
          ' Guesses the segment from pLength's fraction of the range, clamped to valid segment
          ' keys. Example: range 0 to 100 with 10 stored vertices and _StartIndex 0 puts pLength
          ' 37 at CInt(3.7) = 4, and the loop then steps one key at a time.
          lCurrI = Math.Max(_StartIndex, Math.Min(_EndIndex - 1, _StartIndex + CInt((pLength - _LenghtMin) / Math.Max(_LenghtMax - _LenghtMin, AS_Static.IdentischToleranz) * _Vertexes.Count)))
          lVertex = _Vertexes.Item(lCurrI)
          lVertexEnd = _Vertexes.Item(lCurrI + 1)
          Dim lGibtEsEndPoint As Boolean = False
          ' At most _EndIndex - _StartIndex passes; a segment matches when pLength lies above its
          ' start running length and not above its end.
          For lJ = _StartIndex To _EndIndex - 1

            ' lGibtEsEndPoint forces acceptance once the walk reaches the first or last segment
            ' without a match, so the point is extrapolated along that segment.
            If ((lVertex.CurrentLaenge < pLength) AndAlso (pLength <= lVertexEnd.CurrentLaenge)) OrElse lGibtEsEndPoint Then
              ldLeange = pLength - lVertex.CurrentLaenge
              pX = lVertex.X + ldLeange * lVertex.NvX
              pY = lVertex.Y + ldLeange * lVertex.NvY
              ' Except on the last segment, the tilt comes from the miter at the segment's end
              ' vertex projected onto the following segment. The ramp length is the following
              ' segment, or this one when it is second to last.
              If lCurrI < _EndIndex - 1 Then
                lLaenge2 = lVertexEnd.Laenge
                If lCurrI = _EndIndex - 2 Then
                  lLaenge2 = lVertex.Laenge
                End If

                lLengthParallelVertex = -Mathe.TransformBy(-lVertexEnd.NvY, lVertexEnd.NvX, lVertexEnd.NvX, lVertexEnd.NvY,
                                                           lVertexEnd.ParallelX, lVertexEnd.ParallelY)
              Else
                ' On the last segment the tilt comes from the miter at its start vertex, and the
                ' ramp length from the segment before it.
                lVertex2 = _Vertexes.Item(lCurrI - 1)
                lLaenge2 = lVertex2.Laenge

                lLengthParallelVertex = -Mathe.TransformBy(-lVertex.NvY, lVertex.NvX, lVertex.NvX, lVertex.NvY,
                                                           lVertex.ParallelX, lVertex.ParallelY)
              End If

              If lLaenge2 > AS_Static.IdentischToleranz Then
                ' General ramp: -value * (d - L/2) / (L/2), with d the distance into the segment
                ' and L = lLaenge2, so it is zero at d = L/2. Example: value 0.2, L 4 and d 3 give
                ' -(0.2 * 1 / 2) = -0.1.
                lLaenge3 = -(lLengthParallelVertex * (ldLeange - (lLaenge2 / 2)) / (lLaenge2 / 2))
                ' On the first segment of a plain start the direction stays straight except over
                ' its last L/2, where the ramp runs from zero to -lLengthParallelVertex at the
                ' segment end.
                If lCurrI = _StartIndex Then
                  If Not Start.IsRund Then
                    If ldLeange > lVertex.Laenge - (lLaenge2 / 2) Then
                      lLaenge3 = lLengthParallelVertex * (lVertex.Laenge - ldLeange - (lLaenge2 / 2)) / (lLaenge2 / 2)
                    Else

                      lLaenge3 = 0
                    End If
                  End If
                ElseIf lCurrI = _EndIndex - 1 Then
                  ' On the last segment of a plain end the general ramp applies only while d is
                  ' below L/2, and the direction is straight after that.
                  If Not Me.Ende.IsRund Then
                    If ldLeange < lLaenge2 / 2 Then
                      lLaenge3 = lLaenge3
                    Else

                      lLaenge3 = 0
                    End If
                  End If

                End If
              Else
                lLaenge3 = 0
              End If


              ' Direction = segment direction plus lLaenge3 times its left normal, not
              ' renormalised.
              pNvX = lVertex.NvX - lLaenge3 * lVertex.NvY
              pNvY = lVertex.NvY + lLaenge3 * lVertex.NvX
              Exit For
            Else
              ' With no match, the walk steps one segment back or forward; at the first or last
              ' segment the flag makes the next pass accept that segment instead.
              If lVertex.CurrentLaenge >= pLength Then
                If lCurrI = _StartIndex Then
                  lGibtEsEndPoint = True
                Else
                  lCurrI = lCurrI - 1
                End If
              ElseIf pLength > lVertexEnd.CurrentLaenge Then
                If lCurrI = _EndIndex - 1 Then
                  lGibtEsEndPoint = True
                Else
                  lCurrI = lCurrI + 1
                End If
              End If
              lVertex = _Vertexes.Item(lCurrI)
              lVertexEnd = _Vertexes.Item(lCurrI + 1)
            End If

          Next
        End If


      End If

      ' Shifts the point by -Offset along the left normal of the final direction, matching the
      ' -Offset * Parallel shift in GetCurrentStart, GetCurrentEnd and GetVertex.
      pX = pX + (-_Offset * (-pNvY))
      pY = pY + (-_Offset * (pNvX))
      ' Rotation comes after the offset: the point turns about _AngleDrehpoint, the direction by
      ' the same angle about the origin.
      If (Math.Abs(_Angle) > AS_Static.IdentischToleranz) Then
        Dim p As AS_Point2d
        p = Mathe.Rotate(_AngleDrehpoint, New AS_Vector2d(1, 0), New AS_Point2d(pX, pY), New AS_Vector2d(_AngleNvX, _AngleNvY))
        pX = p.X
        pY = p.Y
        p = Mathe.Rotate(New AS_Point2d(0, 0), New AS_Vector2d(1, 0), New AS_Point2d(pNvX, pNvY), New AS_Vector2d(_AngleNvX, _AngleNvY))
        pNvX = p.X
        pNvY = p.Y
      End If
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Runs the full Verschneiden with pChangeEnds False, so crossings are accepted where found and
  ''' the start and end lines keep their directions, and with the result line built. Returns True,
  ''' as the full overload does.
  ''' </summary>
  Public Function Verschneiden(ByVal pLaufNr As Integer, ByVal pNextLaufNr As Integer, ByVal pIsStart As Boolean, ByVal pStartX As Double, ByVal pStartY As Double, ByVal pStartNvX As Double, ByVal pStartNvY As Double, _
                                  ByVal pIsEnd As Byte, ByVal pEndX As Double, ByVal pEndY As Double, ByVal pEndNvX As Double, ByVal pEndNvY As Double, _
                                  ByVal pNextRundung As AS_RundungsLinie, ByRef pPolyline As AS_Polyline)
    Dim lPStartChanged As Boolean = False
    Dim lNewStartNvX As Double = 0
    Dim lNewStartNvY As Double = 0
    Dim lPEndChanged As Boolean = False
    Dim lNewEndNvX As Double = 0
    Dim lNewEndNvY As Double = 0
    If Verschneiden(pLaufNr, pNextLaufNr, pIsStart, pStartX, pStartY, pStartNvX, pStartNvY, _
                    pIsEnd, pEndX, pEndY, pEndNvX, pEndNvY, pNextRundung, pPolyline, lPStartChanged, lNewStartNvX, lNewStartNvY, lPEndChanged, lNewEndNvX, lNewEndNvY, False, True) Then
      Return True
    Else
      Return False
    End If
  End Function
  ''' <summary>
  ''' Trims this line's offset path between a start line and an end line and appends it to
  ''' pResultLine. With pIsStart, segments are walked to find where the line through pStartX/Y with
  ''' direction pStartNvX/Y crosses; otherwise the stored start is reused. The end comes from
  ''' pNextRundung or the last vertex, and with pIsEnd nonzero from the end line's crossing. With
  ''' pChangeEnds, an end line leaving less than GrundLichtWangeLaengeMin is turned once and its new
  ''' direction returned. Always returns True.
  ''' </summary>
  Public Function Verschneiden(ByVal pLaufNr As Integer, ByVal pNextLaufNr As Integer, ByVal pIsStart As Boolean, ByVal pStartX As Double, ByVal pStartY As Double, ByVal pStartNvX As Double, ByVal pStartNvY As Double, _
                                ByVal pIsEnd As Byte, ByVal pEndX As Double, ByVal pEndY As Double, ByVal pEndNvX As Double, ByVal pEndNvY As Double, _
                                ByVal pNextRundung As AS_RundungsLinie, ByRef pResultLine As AS_Polyline, _
                                ByRef pStartChanged As Boolean, ByRef pNewStartNvX As Double, ByRef pNewStartNvY As Double, _
                                ByRef pEndChanged As Boolean, ByRef pNewEndNvX As Double, ByRef pNewEndNvY As Double, _
                                ByVal pChangeEnds As Boolean, ByVal pCreateResutLine As Boolean) As Boolean

    Dim lSchnittAbstand As Double = 0
    Dim lSchnittAbstandNext As Double = 0
    Dim lKreuzPunktLength As Double = 0
    Dim lKreuzPunktLength2 As Double = 0
    Dim lGefunden As Boolean = False
    Dim lStartPunktX As Double = 0
    Dim lStartPunktY As Double = 0
    Dim lKreuzPunktEndX As Double = 0
    Dim lKreuzPunktEndY As Double = 0
    Dim lNewNvX As Double = 0
    Dim lNewNvY As Double = 0
    Dim lKreuzPunktX As Double = 0
    Dim lKreuzPunktY As Double = 0
    Dim lInc, lDec As Integer
    lInc = 0
    lDec = 0
    pStartChanged = False
    pEndChanged = False

    Dim lLineX As Double = 0
    Dim lLineY As Double = 0
    Dim lLineNvX As Double = 0
    Dim lLineNvY As Double = 0
    Dim lLineNextX As Double = 0
    Dim lLineNextY As Double = 0
    Dim lLineLength As Double = 0
    Dim lLineParallelLength As Double = 0
    Dim lLineCurrLength As Double = 0

    Dim lVersatzX As Double = 0
    Dim lVersatzY As Double = 0
    Dim lVersatzNvX As Double = 0
    Dim lVersatzNvY As Double = 0

    Dim lLastResult1, lLastResult2 As Integer
    lLastResult1 = 0
    lLastResult2 = 0

    Dim lResultLineStartIndex, lResultLineEndIndex As Integer
    lResultLineStartIndex = 0
    lResultLineEndIndex = 0
    Dim lResultLineEndLenght, lResultLineStartLenght As Double
    lResultLineEndLenght = 0
    lResultLineStartLenght = 0
    Dim lResultLineStartX, lResultLineStartY As Double
    lResultLineStartX = 0
    lResultLineStartY = 0

    Dim lThatBlocker As Double = 0
    Dim lVertex As AS_Vertex2d
    Dim lIndex As Integer

    ' Without a start line, the start results stored on this line by an earlier call are taken
    ' over.
    If pIsStart Then
      lThatBlocker = 0
    Else
      lThatBlocker = AS_Static.GrundLichtWangeLaengeMin
      lResultLineStartIndex = _ResultLineStartIndex
      lResultLineStartLenght = _ResultLineStartLength
      lResultLineStartX = _ResultLineStartX
      lResultLineStartY = _ResultLineStartY
    End If

    lLastResult1 = -2
    lLastResult2 = -2
    ' RundungVerschneiden sets this line's _ResultLineEndIndex and _ResultLineEndLength, and the
    ' start results on pNextRundung, before they are read here.
    If Not pNextRundung Is Nothing Then
      Me.RundungVerschneiden(pNextRundung, lKreuzPunktEndX, lKreuzPunktEndY)
      lResultLineEndIndex = _ResultLineEndIndex
      lResultLineEndLenght = _ResultLineEndLength
    Else
      ' Without a neighbour the end is the offset last vertex at the full length.
      lResultLineEndLenght = _LenghtMax
      Me.GetVertex(_EndIndex, lKreuzPunktEndX, lKreuzPunktEndY)
    End If

    If pIsStart Then
      lVersatzX = pStartX
      lVersatzY = pStartY
      lVersatzNvX = pStartNvX
      lVersatzNvY = pStartNvY

      ' GetCurrentStart(lInc) yields the segment from vertex lInc back to lInc - 1 in offset
      ' coordinates, so the search begins on the first segment.
      lInc = _StartIndex + 1
      Me.GetCurrentStart(lInc, lLineX, lLineY, lLineNvX, lLineNvY, _
                         lLineNextX, lLineNextY, lLineLength, lLineParallelLength, lLineCurrLength)
      lLastResult1 = -2
      ' Roughly one pass per segment the start can still reach, plus slack; each pass accepts a
      ' crossing, moves one segment, or turns the start line.
      For lDec = 0 To _EndIndex - _StartIndexMin + 3
        If Mathe.KreuzungsPunkt2d(lLineX, lLineY, lLineNvX, lLineNvY, lVersatzX, lVersatzY, lVersatzNvX, lVersatzNvY, _
                                  lKreuzPunktX, lKreuzPunktY) Then

          ' Distance of the crossing from vertex lInc along the reversed segment: above
          ' IdentischToleranz it lies toward the start, otherwise beyond vertex lInc toward the
          ' end.
          lSchnittAbstand = Mathe.TransformBy(lLineX, lLineY, lLineNvX, lLineNvY, lKreuzPunktX, lKreuzPunktY)
          lLastResult1 = 0
          If lSchnittAbstand > AS_Static.IdentischToleranz Then
            lSchnittAbstandNext = Mathe.TransformBy(lLineNextX, lLineNextY, lLineNvX, lLineNvY, lKreuzPunktX, lKreuzPunktY)
            ' The crossing lies between vertex lInc and lInc - 1, so this segment is kept and the
            ' result stays 0.
            If lSchnittAbstandNext <= AS_Static.IdentischToleranz Then
            ElseIf lInc > _StartIndex + 1 Then
              lLastResult1 = -1
              lInc = lInc - 1
            Else
              ' At the first segment the line is extended by an arc step; if that is refused, the
              ' result stays 0 and the crossing is accepted on the prolonged first segment.
              If Me.AddToStart Then
                lLastResult1 = -1
                lInc = lInc - 1
              End If
            End If
          Else
            If lInc < _EndIndex - 1 Then
              lLastResult1 = 1
              lInc = lInc + 1
            Else
              ' At the last segment AddToEnd is tried; if it is refused, the crossing beyond the
              ' end is accepted as it is.
              If Me.AddToEnd Then
                lLastResult1 = 1
                lInc = lInc + 1
              End If
            End If

          End If

          If lLastResult1 = 0 Then
            ' Converts the offset distance to a centre-line running length by scaling with true
            ' length over offset length. Example: segment length 10, offset length 9 and a
            ' crossing 4.5 along from a vertex at running length 30 give 30 - 4.5 * 10 / 9 = 25.
            lKreuzPunktLength = lLineCurrLength - (lSchnittAbstand * (lLineLength / lLineParallelLength))
            lStartPunktX = lKreuzPunktX
            lStartPunktY = lKreuzPunktY
            ' Accepted unless pChangeEnds is set and the crossing would leave less than
            ' GrundLichtWangeLaengeMin, scaled to the centre line, before the end; after one turn
            ' of the start line the next crossing is accepted.
            If lKreuzPunktLength < lResultLineEndLenght - (AS_Static.GrundLichtWangeLaengeMin * (lLineParallelLength / lLineLength)) OrElse pStartChanged _
                OrElse Not pChangeEnds Then
              lGefunden = True
              lResultLineStartIndex = lInc
              _ResultLineStartIndex = lInc
              _ResultLineStartX = lKreuzPunktX
              _ResultLineStartY = lKreuzPunktY
              lResultLineStartLenght = lKreuzPunktLength
              _ResultLineStartLength = lKreuzPunktLength
              Exit For
            End If
            ' Target point GrundLichtWangeLaengeMin before the end crossing, since lLineNv points
            ' toward the start. The start line is turned from its base point toward this target,
            ' and the same segment is intersected again on the next pass.
            lStartPunktX = lKreuzPunktEndX + (AS_Static.GrundLichtWangeLaengeMin * lLineNvX)
            lStartPunktY = lKreuzPunktEndY + (AS_Static.GrundLichtWangeLaengeMin * lLineNvY)
            '3.1. Prüfe ob neuer Vektor gefunden werden kann
            If Mathe.VektorLaengs2d(lVersatzX, lVersatzY, lStartPunktX, lStartPunktY, lNewNvX, lNewNvY) Then
              lVersatzNvX = lNewNvX
              lVersatzNvY = lNewNvY
              pStartChanged = True
              pNewStartNvX = lNewNvX
              pNewStartNvY = lNewNvY
            Else
              ' When no direction can be formed, the original crossing is kept, and the stored
              ' _ResultLineStart fields keep their earlier values.
              lStartPunktX = lKreuzPunktX
              lStartPunktY = lKreuzPunktY
              lGefunden = True
              lResultLineStartIndex = lInc
              lResultLineStartLenght = lKreuzPunktLength
              Exit For
            End If
          End If

        Else
          ' A start line parallel to the segment ends the search at vertex lInc - 1, and
          ' lResultLineStartLenght keeps its earlier value.
          lStartPunktX = lLineNextX
          lStartPunktY = lLineNextY
          lGefunden = True
          lResultLineStartIndex = lInc
          Exit For

        End If

        ' Reloads the segment for the possibly changed lInc. AddToStart also lowers _StartIndex,
        ' so lInc - 1 remains an existing key.
        Me.GetCurrentStart(lInc, lLineX, lLineY, lLineNvX, lLineNvY, _
                           lLineNextX, lLineNextY, lLineLength, lLineParallelLength, lLineCurrLength)

      Next
      ' The start point for the result line, whichever branch ended the loop.
      lResultLineStartX = lStartPunktX
      lResultLineStartY = lStartPunktY

    End If


    'Ende Punkt Verschneiden
    If pIsEnd Then
      lVersatzX = pEndX
      lVersatzY = pEndY
      lVersatzNvX = pEndNvX
      lVersatzNvY = pEndNvY
      ' The end search begins on the last segment; GetCurrentEnd(lInc) gives the segment from lInc
      ' forward to lInc + 1.
      lInc = _EndIndex - 1
      Me.GetCurrentEnd(lInc, lLineX, lLineY, lLineNvX, lLineNvY, _
                       lLineNextX, lLineNextY, lLineLength, lLineParallelLength, lLineCurrLength)

      For lDec = 0 To _EndIndexMax - _StartIndex + 3
        If Mathe.KreuzungsPunkt2d(lLineX, lLineY, lLineNvX, lLineNvY, lVersatzX, lVersatzY, lVersatzNvX, lVersatzNvY, _
                                  lKreuzPunktX, lKreuzPunktY) Then

          ' Above IdentischToleranz the crossing lies ahead of vertex lInc, otherwise behind it.
          lSchnittAbstand = Mathe.TransformBy(lLineX, lLineY, lLineNvX, lLineNvY, lKreuzPunktX, lKreuzPunktY)
          lLastResult1 = 0
          If lSchnittAbstand > AS_Static.IdentischToleranz Then
            lSchnittAbstandNext = Mathe.TransformBy(lLineNextX, lLineNextY, lLineNvX, lLineNvY, lKreuzPunktX, lKreuzPunktY)

            If lSchnittAbstandNext <= AS_Static.IdentischToleranz Then
            ElseIf lInc < _EndIndex - 1 Then
              lLastResult1 = 1
              lInc = lInc + 1
            Else
              If Me.AddToEnd Then
                lInc = lInc + 1
                lLastResult1 = 1
              End If
            End If
          Else
            If lInc > _StartIndex + 1 Then
              lLastResult1 = -1
              lInc = lInc - 1
            Else
              If Me.AddToStart Then
                lLastResult1 = -1
                lInc = lInc - 1
              End If
            End If
          End If
          If lLastResult1 = 0 Then
            ' Centre-line running length of the end crossing, converted with the same length ratio
            ' as on the start side but added, because this segment points forward.
            lKreuzPunktLength2 = lLineCurrLength + (lSchnittAbstand * (lLineLength / lLineParallelLength))
            lKreuzPunktEndX = lKreuzPunktX
            lKreuzPunktEndY = lKreuzPunktY
            lGefunden = True
            ' Accepted unless pChangeEnds is set and the end crossing lies within
            ' GrundLichtWangeLaengeMin, scaled, after the start length; a turned end line is
            ' accepted at its next crossing.
            If lKreuzPunktLength2 > lResultLineStartLenght + (AS_Static.GrundLichtWangeLaengeMin * (lLineParallelLength / lLineLength)) OrElse pEndChanged _
                OrElse Not pChangeEnds Then
              lGefunden = True
              lResultLineEndIndex = lInc
              _ResultLineEndIndex = lInc
              _ResultLineEndX = lKreuzPunktX
              _ResultLineEndY = lKreuzPunktY
              _ResultLineEndLength = lKreuzPunktLength2
              Exit For
            End If
            ' Target point GrundLichtWangeLaengeMin past the result start along the current
            ' segment direction; the end line is turned toward it.
            lKreuzPunktEndX = lResultLineStartX + (AS_Static.GrundLichtWangeLaengeMin * lLineNvX)
            lKreuzPunktEndY = lResultLineStartY + (AS_Static.GrundLichtWangeLaengeMin * lLineNvY)
            If Mathe.VektorLaengs2d(lVersatzX, lVersatzY, lKreuzPunktEndX, lKreuzPunktEndY, lNewNvX, lNewNvY) Then
              lVersatzNvX = lNewNvX
              lVersatzNvY = lNewNvY
              pEndChanged = True
              pNewEndNvX = lNewNvX
              pNewEndNvY = lNewNvY
            Else
              lKreuzPunktEndX = lKreuzPunktX
              lKreuzPunktEndY = lKreuzPunktY
              lGefunden = True
              lResultLineEndIndex = lInc
              Exit For
            End If
          End If

        Else
          ' An end line parallel to the segment ends the result at vertex lInc + 1.
          lKreuzPunktEndX = lLineNextX
          lKreuzPunktEndY = lLineNextY
          lGefunden = True
          lResultLineEndIndex = lInc
          Exit For
        End If

        Me.GetCurrentEnd(lInc, lLineX, lLineY, lLineNvX, lLineNvY, _
                         lLineNextX, lLineNextY, lLineLength, lLineParallelLength, lLineCurrLength)

      Next

    End If


    ' Result line: the start crossing tagged pLaufNr (only with a start line), then the offset
    ' vertices from the start index through the end index tagged pLaufNr, then the end crossing
    ' tagged pNextLaufNr.
    If pCreateResutLine Then
      If pIsStart Then
        lVertex = New AS_Vertex2d(lStartPunktX, lStartPunktY)
        lVertex.Kenn = pLaufNr
        pResultLine.Add(lVertex)
      End If
      ' Both indices name the vertex on this line's side of its crossing, so the inner vertices
      ' lie between the two crossing points.
      For lIndex = lResultLineStartIndex To lResultLineEndIndex
        Me.GetVertex(lIndex, lKreuzPunktX, lKreuzPunktY)
        lVertex = New AS_Vertex2d(lKreuzPunktX, lKreuzPunktY)
        lVertex.Kenn = pLaufNr
        pResultLine.Add(lVertex)
      Next

      lVertex = New AS_Vertex2d(lKreuzPunktEndX, lKreuzPunktEndY)
      lVertex.Kenn = pNextLaufNr
      pResultLine.Add(lVertex)

    End If


    Return True
  End Function

  ''' <summary>
  ''' Convenience form that discards the crossing point.
  ''' </summary>
  Public Sub RundungVerschneiden(ByVal pNextRundung As AS_RundungsLinie)
    Dim lKreuzPunktEndX, lKreuzPunktEndY As Double
    lKreuzPunktEndX = 0
    lKreuzPunktEndY = 0
    Me.RundungVerschneiden(pNextRundung, lKreuzPunktEndX, lKreuzPunktEndY)
  End Sub

  ''' <summary>
  ''' Finds where this line's offset end meets pNextRundung's offset start. Each pass moves one
  ''' segment index on each line until the crossing lies inside both segments, extending round ends
  ''' with AddToEnd and AddToStart as needed. On success the crossing becomes this line's result end
  ''' and pNextRundung's result start, both flags are set, and the point is returned. Otherwise
  ''' nothing is stored, and the ByRef values keep what the caller passed.
  ''' </summary>
  Public Sub RundungVerschneiden(ByVal pNextRundung As AS_RundungsLinie, ByRef kreutzPunktEndX As Double, ByRef kreutzPunktEndY As Double)

    Dim lInc As Integer = 0
    Dim lResultLineStartIndex As Integer = 0
    Dim lLastResultIndex1, lLastResultIndex2 As Integer
    Dim lLastResult1, lLastResult2 As Integer
    Dim lGefunden As Boolean
    Dim lUebernehmen As Boolean
    Dim lDec As Integer

    Dim lKreuzPunktX As Double = 0
    Dim lKreuzPunktY As Double = 0

    Dim lLine1EndX As Double = 0
    Dim lLine1EndY As Double = 0
    Dim lLine1EndNvX As Double = 0
    Dim lLine1EndNvY As Double = 0
    Dim lLine1EndNextX As Double = 0
    Dim lLine1EndNextY As Double = 0
    Dim lLine1EndLaenge As Double = 0
    Dim lLine1EndParallel As Double = 0
    Dim lLine1EndCurrentLaenge As Double = 0

    Dim lLine2StartX As Double = 0
    Dim lLine2StartY As Double = 0
    Dim lLine2StartNvX As Double = 0
    Dim lLine2StartNvY As Double = 0
    Dim lLine2StartNextX As Double = 0
    Dim lLine2StartNextY As Double = 0
    Dim lLine2StartLaenge As Double = 0
    Dim lLine2StartParallel As Double = 0
    Dim lLine2StartCurrentLaenge As Double = 0

    Dim lLine1Abstand As Double = 0
    Dim lLine1NextAbstand As Double = 0
    Dim lLine2Abstand As Double = 0
    Dim lLine2NextAbstand As Double = 0
    Dim lLine1EndLength As Double = 0

    lGefunden = False
    lLastResult1 = -2
    lLastResult2 = -2
    lLastResultIndex1 = -1
    lLastResultIndex2 = -1
    ' An earlier result is reused as the starting guess, so repeated calls continue from the last
    ' accepted segments.
    If _HasResultLineEndPoint Then
      lInc = _ResultLineEndIndex
    Else
      lInc = _EndIndex - 1
    End If
    If pNextRundung.HasResultLineStartPoint Then
      lResultLineStartIndex = pNextRundung.ResultLineStartIndex
    Else
      lResultLineStartIndex = pNextRundung.StartIndex + 1
    End If
    GetCurrentEnd(lInc, lLine1EndX, lLine1EndY, lLine1EndNvX, lLine1EndNvY, lLine1EndNextX, lLine1EndNextY, _
                  lLine1EndLaenge, lLine1EndParallel, lLine1EndCurrentLaenge)
    pNextRundung.GetCurrentStart(lResultLineStartIndex, lLine2StartX, lLine2StartY, lLine2StartNvX, lLine2StartNvY, _
                                 lLine2StartNextX, lLine2StartNextY, lLine2StartLaenge, lLine2StartParallel, lLine2StartCurrentLaenge)
    ' Roughly one pass per segment either line can reach, plus slack.
    For lDec = 0 To _EndIndexMax - _StartIndex + 1 + (pNextRundung.EndIndex - pNextRundung.StartIndexMin + 1)
      If Mathe.KreuzungsPunkt2d(lLine1EndX, lLine1EndY, lLine1EndNvX, lLine1EndNvY, lLine2StartX, lLine2StartY, _
                                lLine2StartNvX, lLine2StartNvY, lKreuzPunktX, lKreuzPunktY) Then
        ' The crossing's position on this line's forward segment moves lInc: ahead of the segment
        ' end moves forward, extending with AddToEnd at the last segment; before its start moves
        ' back.
        lLine1Abstand = Mathe.TransformBy(lLine1EndX, lLine1EndY, lLine1EndNvX, lLine1EndNvY, lKreuzPunktX, lKreuzPunktY)
        lLastResult1 = 0
        If lLine1Abstand > AS_Static.IdentischToleranz Then
          lLine1NextAbstand = Mathe.TransformBy(lLine1EndNextX, lLine1EndNextY, lLine1EndNvX, lLine1EndNvY, lKreuzPunktX, lKreuzPunktY)
          If lLine1NextAbstand <= AS_Static.IdentischToleranz Then

          ElseIf lInc < _EndIndex - 1 Then
            lLastResult1 = 1
            lInc = lInc + 1
          Else
            If Me.AddToEnd Then
              lInc = lInc + 1
              lLastResult1 = 1

            End If
          End If
        Else
          If lInc > _StartIndex + 1 Then
            lLastResult1 = -1
            lInc = lInc - 1
          Else
            If Me.AddToStart Then
              lLastResult1 = -1
              lInc = lInc - 1

            End If
          End If
        End If

        ' The crossing's position on pNextRundung's reversed segment moves its index the same way,
        ' using that line's own AddToStart and AddToEnd.
        lLine2Abstand = Mathe.TransformBy(lLine2StartX, lLine2StartY, lLine2StartNvX, lLine2StartNvY, lKreuzPunktX, lKreuzPunktY)
        lLastResult2 = 0
        If lLine2Abstand > AS_Static.IdentischToleranz Then
          lLine2NextAbstand = Mathe.TransformBy(lLine2StartNextX, lLine2StartNextY, lLine2StartNvX, lLine2StartNvY, lKreuzPunktX, lKreuzPunktY)
          If lLine2NextAbstand <= AS_Static.IdentischToleranz Then

          ElseIf lResultLineStartIndex > pNextRundung.StartIndex + 1 Then
            lLastResult2 = -1
            lResultLineStartIndex = lResultLineStartIndex - 1
          Else
            If pNextRundung.AddToStart Then

              lLastResult2 = -1
              lResultLineStartIndex = lResultLineStartIndex - 1

            End If
          End If
        Else
          If lResultLineStartIndex < pNextRundung.EndIndex - 1 Then
            lLastResult2 = 1
            lResultLineStartIndex = lResultLineStartIndex + 1
          Else
            If pNextRundung.AddToEnd Then
              lLastResult2 = 1
              lResultLineStartIndex = lResultLineStartIndex + 1


            End If
          End If
        End If

        ' Both results 0 means the crossing lies within both segments, or that an extension was
        ' refused at an end.
        If lLastResult1 = 0 AndAlso lLastResult2 = 0 Then
          lLine1EndLength = lLine1EndCurrentLaenge + (lLine1Abstand * (lLine1EndLaenge / lLine1EndParallel))

          lUebernehmen = True
          If lUebernehmen Then
            kreutzPunktEndX = lKreuzPunktX
            kreutzPunktEndY = lKreuzPunktY
            lGefunden = True
            _ResultLineEndIndex = lInc
            _ResultLineEndX = lKreuzPunktX
            _ResultLineEndY = lKreuzPunktY
            ' Running lengths on both lines are converted to the centre line with each segment's
            ' true-to-offset length ratio: added on this line's forward segment, subtracted on the
            ' next line's reversed one.
            _ResultLineEndLength = lLine1EndCurrentLaenge + (lLine1Abstand * (lLine1EndLaenge / lLine1EndParallel))
            _HasResultLineEndPoint = True

            pNextRundung.ResultLineStartIndex = lResultLineStartIndex
            pNextRundung.ResultLineStartX = lKreuzPunktX
            pNextRundung.ResultLineStartY = lKreuzPunktY
            pNextRundung.ResultLineStartLength = lLine2StartCurrentLaenge - (lLine2Abstand * (lLine2StartLaenge / lLine2StartParallel))
            pNextRundung.HasResultLineStartPoint = True
            Exit For
          End If
        End If



      Else

        ' Parallel segments: the same index pair twice in a row ends the search. Otherwise this
        ' line steps back a segment or, once at its first segment, the next line steps forward.
        If lLastResultIndex1 = lInc AndAlso lLastResultIndex2 = lResultLineStartIndex Then
          Exit For
        Else
          lLastResultIndex1 = lInc
          lLastResultIndex2 = lResultLineStartIndex
          If lInc > _StartIndex + 1 Then
            lInc = lInc - 1
          Else
            If lResultLineStartIndex < pNextRundung.EndIndex - 1 Then
              lResultLineStartIndex = lResultLineStartIndex + 1

            End If
          End If
        End If
      End If


      ' Reloads both segments after the indices have moved.
      GetCurrentEnd(lInc, lLine1EndX, lLine1EndY, lLine1EndNvX, lLine1EndNvY, lLine1EndNextX, lLine1EndNextY, _
                    lLine1EndLaenge, lLine1EndParallel, lLine1EndCurrentLaenge)
      pNextRundung.GetCurrentStart(lResultLineStartIndex, lLine2StartX, lLine2StartY, lLine2StartNvX, lLine2StartNvY, _
                                   lLine2StartNextX, lLine2StartNextY, lLine2StartLaenge, lLine2StartParallel, lLine2StartCurrentLaenge)

    Next

  End Sub

  ''' <summary>
  ''' Short form that returns only the point and direction.
  ''' </summary>
  Public Function GetCurrentStart(ByVal pI As Integer, ByRef pX As Double, ByRef pY As Double, _
                                           ByRef pNvX As Double, ByRef pNvY As Double)
    Dim ptLaenge, ptParallel, ptCurrLen, ptNEXTX, ptNextY As Double
    ptLaenge = 0
    ptParallel = 0
    ptCurrLen = 0
    ptNEXTX = 0
    ptNextY = 0
    If GetCurrentStart(pI, pX, pY, pNvX, pNvY, ptNEXTX, ptNextY, ptLaenge, ptParallel, ptCurrLen) Then
      Return True
    Else
      Return False
    End If
  End Function
  ''' <summary>
  ''' Describes the segment between vertex pI and pI - 1 as seen from pI: offset point, unit
  ''' direction toward pI - 1, true length, running length at pI, the offset point of pI - 1, and
  ''' the offset segment's length along that direction. Only _StartIndex &lt; pI &lt;= _EndIndex is
  ''' accepted; otherwise it returns False and leaves the outputs unchanged.
  ''' </summary>
  Public Function GetCurrentStart(ByVal pI As Integer, ByRef pX As Double, ByRef pY As Double, ByRef pNvX As Double, ByRef pNvY As Double, _
                                              ByRef pNextX As Double, ByRef pNextY As Double, ByRef pLength As Double, _
                                             ByRef pParallelLength As Double, ByRef pCurrLength As Double)
    If (pI > _StartIndex) AndAlso (pI < _EndIndex + 1) Then
      Dim lStartVertex, lEndVertex As AS_Vertex2d
      Dim p As AS_Point2d
      lStartVertex = _Vertexes.Item(pI)
      lEndVertex = _Vertexes.Item(pI - 1)

      pX = lStartVertex.X + (-_Offset * lStartVertex.ParallelX)
      pY = lStartVertex.Y + (-_Offset * lStartVertex.ParallelY)

      pNvX = -lEndVertex.NvX
      pNvY = -lEndVertex.NvY

      pLength = lEndVertex.Laenge
      pCurrLength = lStartVertex.CurrentLaenge

      pNextX = lEndVertex.X + (-_Offset * lEndVertex.ParallelX)
      pNextY = lEndVertex.Y + (-_Offset * lEndVertex.ParallelY)
      ' The offset length is measured before the rotation below is applied.
      pParallelLength = Mathe.TransformBy(pX, pY, pNvX, pNvY, pNextX, pNextY)
      ' Points turn about _AngleDrehpoint and the direction about the origin, consistent with
      ' GetKoordinaten.
      If (Math.Abs(_Angle) > AS_Static.IdentischToleranz) Then
        p = Mathe.Rotate(_AngleDrehpoint, New AS_Vector2d(1, 0), New AS_Point2d(pX, pY), New AS_Vector2d(_AngleNvX, _AngleNvY))
        pX = p.X
        pY = p.Y
        p = Mathe.Rotate(_AngleDrehpoint, New AS_Vector2d(1, 0), New AS_Point2d(pNextX, pNextY), New AS_Vector2d(_AngleNvX, _AngleNvY))
        pNextX = p.X
        pNextY = p.Y
        p = Mathe.Rotate(New AS_Point2d(0, 0), New AS_Vector2d(1, 0), New AS_Point2d(pNvX, pNvY), New AS_Vector2d(_AngleNvX, _AngleNvY))
        pNvX = p.X
        pNvY = p.Y
      End If
      Return True

    End If

    Return False

  End Function

  Public Function GetCurrentEnd(ByVal pI As Integer, ByRef pX As Double, ByRef pY As Double, _
                                           ByRef pNvX As Double, ByRef pNvY As Double)

    Dim ptLaenge, ptParallel, ptCurrLen, ptNEXTX, ptNextY As Double
    ptLaenge = 0
    ptParallel = 0
    ptCurrLen = 0
    ptNEXTX = 0
    ptNextY = 0
    If GetCurrentEnd(pI, pX, pY, pNvX, pNvY, ptNEXTX, ptNextY, ptLaenge, ptParallel, ptCurrLen) Then
      Return True
    Else
      Return False
    End If
  End Function
  ''' <summary>
  ''' Forward counterpart of GetCurrentStart: the segment from vertex pI to pI + 1, accepted for
  ''' _StartIndex &lt;= pI &lt; _EndIndex, with the running length taken at pI.
  ''' </summary>
  Public Function GetCurrentEnd(ByVal pI As Integer, ByRef pX As Double, ByRef pY As Double, ByRef pNvX As Double, ByRef pNvY As Double, _
                                             ByRef pNextX As Double, ByRef pNextY As Double, ByRef pLength As Double, _
                                            ByRef pParallelLength As Double, ByRef pCurrLength As Double)
    If (pI > _StartIndex - 1) AndAlso (pI < _EndIndex) Then
      Dim lVertex1, lVertex2 As AS_Vertex2d
      Dim p As AS_Point2d
      lVertex1 = _Vertexes.Item(pI)
      lVertex2 = _Vertexes.Item(pI + 1)
      pX = lVertex1.X + (-_Offset * lVertex1.ParallelX)
      pY = lVertex1.Y + (-_Offset * lVertex1.ParallelY)
      pNvX = lVertex1.NvX
      pNvY = lVertex1.NvY

      pLength = lVertex1.Laenge
      pCurrLength = lVertex1.CurrentLaenge

      pNextX = lVertex2.X + (-_Offset * lVertex2.ParallelX)
      pNextY = lVertex2.Y + (-_Offset * lVertex2.ParallelY)
      pParallelLength = Mathe.TransformBy(pX, pY, pNvX, pNvY, pNextX, pNextY)
      If (Math.Abs(_Angle) > AS_Static.IdentischToleranz) Then
        p = Mathe.Rotate(_AngleDrehpoint, New AS_Vector2d(1, 0), New AS_Point2d(pX, pY), New AS_Vector2d(_AngleNvX, _AngleNvY))
        pX = p.X
        pY = p.Y
        p = Mathe.Rotate(_AngleDrehpoint, New AS_Vector2d(1, 0), New AS_Point2d(pNextX, pNextY), New AS_Vector2d(_AngleNvX, _AngleNvY))
        pNextX = p.X
        pNextY = p.Y
        p = Mathe.Rotate(New AS_Point2d(0, 0), New AS_Vector2d(1, 0), New AS_Point2d(pNvX, pNvY), New AS_Vector2d(_AngleNvX, _AngleNvY))
        pNvX = p.X
        pNvY = p.Y
      End If
      Return True

    End If
    Return False
  End Function
  ''' <summary>
  ''' Returns the offset, rotated position of the vertex at key pI; the key must exist, because the
  ''' item is read without a range check.
  ''' </summary>
  Public Sub GetVertex(ByVal pI As Integer, ByRef pX As Double, ByRef pY As Double)
    Dim lVertex1 As AS_Vertex2d
    Dim p As AS_Point2d
    lVertex1 = _Vertexes.Item((pI))
    pX = lVertex1.X + (-_Offset * lVertex1.ParallelX)
    pY = lVertex1.Y + (-_Offset * lVertex1.ParallelY)
    If (Math.Abs(_Angle) > AS_Static.IdentischToleranz) Then
      p = Mathe.Rotate(_AngleDrehpoint, New AS_Vector2d(1, 0), New AS_Point2d(pX, pY), New AS_Vector2d(_AngleNvX, _AngleNvY))
      pX = p.X
      pY = p.Y
    End If
  End Sub
  ''' <summary>
  ''' Places the rotation pivot on the line: at running length -pStartLength, or, for a negative
  ''' Angle, at the original length plus pEndLength. GetKoordinaten may extend a round end to reach
  ''' that length, and it applies Offset and, for a nonzero Angle, the rotation about the current
  ''' pivot, so the new pivot is that transformed point. When GetKoordinaten returns False the pivot
  ''' stays as it was.
  ''' </summary>
  Public Sub SetAnglepoint(ByRef pStartLength As Double, ByRef pEndLength As Double)
    Dim lX, lY, lNvX, lNvY As Double
    lX = 0
    lY = 0
    lNvX = 0
    lNvY = 0
    _AngleNullpointLenght = -pStartLength
    If _Angle < 0 Then
      _AngleNullpointLenght = _OriginalLenght + pEndLength
    End If
    If GetKoordinaten(_AngleNullpointLenght, lX, lY, lNvX, lNvY) Then
      _AngleDrehpoint = New AS_Point2d(lX, lY)
    End If
  End Sub


  ''' <summary>
  ''' Tests whether this line's last segment and pNextRundung's first segment continue each other.
  ''' Returns -1 with no neighbour, 2 when either line has no segment in its key window, 1 when the
  ''' turn's sine is below BezierMaxKnickWinkel in magnitude, and 0 otherwise. Only for 1 are the
  ''' outputs set: this line's last vertex and the neighbour's first, each with its segment
  ''' direction.
  ''' </summary>
  Public Function IsInLine(ByVal pNextRundung As AS_RundungsLinie, ByRef pThisVertex As AS_Vertex2d, ByRef pThatVertex As AS_Vertex2d) As Integer
    If pNextRundung Is Nothing Then
      Return -1
    Else
      Dim lAngle, lVertex1NvX, lVertex2NvX, lVertex1NvY, lVertex2NvY As Double
      Dim lVertex As AS_Vertex2d
      If (pNextRundung.StartIndex < pNextRundung.EndIndex) AndAlso (Me._StartIndex < Me._EndIndex) Then
        lVertex = _Vertexes.Item(_EndIndex - 1)
        lVertex1NvX = lVertex.NvX
        lVertex1NvY = lVertex.NvY
        lVertex = pNextRundung.Vertex(pNextRundung.StartIndex)
        lVertex2NvX = lVertex.NvX
        lVertex2NvY = lVertex.NvY

        ' Cross product of the two unit directions; for example (1,0) followed by (0.8,0.6) gives
        ' 0 * 0.8 - 1 * 0.6 = -0.6.
        lAngle = lVertex1NvY * lVertex2NvX - lVertex1NvX * lVertex2NvY
        If Math.Abs(lAngle) < AS_Static.BezierMaxKnickWinkel Then
          pThatVertex = New AS_Vertex2d(lVertex.X, lVertex.Y)
          pThatVertex.NvX = lVertex2NvX
          pThatVertex.NvY = lVertex2NvY
          lVertex = _Vertexes.Item(_EndIndex)
          pThisVertex = New AS_Vertex2d(lVertex.X, lVertex.Y)
          pThisVertex.NvX = lVertex1NvX
          pThisVertex.NvY = lVertex1NvY
          Return 1
        Else
          Return 0
        End If
      Else
        Return 2
      End If


    End If

  End Function
  ''' <summary>
  ''' True only for a line of exactly two stored vertices, returning their offset, rotated
  ''' positions; any other count returns False with the outputs untouched.
  ''' </summary>
  Public Function Isgerade(ByRef p1X As Double, ByRef p1Y As Double, _
                            ByRef p2X As Double, ByRef p2Y As Double) As Boolean

    If _Vertexes.Count = 2 Then
      GetVertex(0, p1X, p1Y)
      GetVertex(_Vertexes.Count - 1, p2X, p2Y)
      Return True
    Else
      Return False
    End If
  End Function

End Class
