' Turns mouse input into rubber-band points and draws the current selection for the drawing class,
' alongside nested helper types. SetRubberPoint is driven by pIndex: 0 resets the list, 1 tracks
' movement and 2 fixes a point. It keeps the fixed points first in _RubberPoints, counted by
' _RubberLinesCount, followed by at most one trailing preview point. RubberPointsUpdate later
' shifts all stored points. DrawModelSelection compiles one display list that walks each selected
' entity's chain in AS_DrawEngine.glDrawLines and emits its segments through GL_Line.Draw2 inside
' a single GL_LINES block. The nested classes, structures and enums hold geometry, flags and
' option values used by the drawing code.
Imports Tao.OpenGl


Partial Public Class AS_glDrawing



#Region "User Angabe per Maus"



  ''' <summary>
  ''' pIndex is ByRef so the method can report back. The third-click branch writes the new
  ''' fixed-point count, and a later click within tolerance of the first point writes -2. pIndex 0
  ''' must come first, since the other branches read index 0 and _RubberLinesCount - 1 of the list.
  ''' </summary>
  Public Sub SetRubberPoint(ByVal pX As Double, ByVal pY As Double, ByRef pIndex As Integer)

    ' Flips Y against the screen height, e.g. a height of 600 turns pY 100 into 500, so stored
    ' points use a bottom-up Y.
    pY = Me._ScreenHeight - pY

    Select Case pIndex

      Case 0 ' erster Klick

        Me._RubberPoints.Clear()
        Me._RubberPoints.Add(New AS_Point2d(pX, pY))
        Me._RubberLinesCount = 1

      Case 1  ' Bewegung

        ' A point beyond the fixed count is the preview, so it is moved in place; with none yet,
        ' one is appended. Repeated moves therefore never grow the list past count + 1.
        If Me._RubberPoints.Count > Me._RubberLinesCount Then
          Dim P0 As AS_Point2d = Me._RubberPoints(Me._RubberPoints.Count - 1)
          P0.X = pX
          P0.Y = pY
        Else
          Me._RubberPoints.Add(New AS_Point2d(pX, pY))
        End If

      Case 2  ' Letzter Klick

        ' _RubberLinesCount - 1 picks the branch: 0 when only the start is fixed, 1 when two
        ' points are fixed, higher for every later click.
        Select Case Me._RubberLinesCount - 1

          Case 0  ' 2. Klick

            Dim P0 As AS_Point2d = Me._RubberPoints(Me._RubberLinesCount - 1)
            ' A click within tolerance of the start is ignored and the count stays 1, so no
            ' zero-length first segment is fixed.
            If Mathe.Distance(P0.X, P0.Y, pX, pY) > AS_Static.MouseClickRubberLineToleranz Then
              Me._RubberLinesCount += 1
              ' An existing preview point becomes the new fixed point; otherwise one is appended.
              ' Either way the fixed points stay at indices 0 to count-1.
              If Me._RubberPoints.Count > Me._RubberLinesCount - 1 Then
                Dim P1 As AS_Point2d = Me._RubberPoints.Item(Me._RubberPoints.Count - 1)
                P1.X = pX
                P1.Y = pY
              Else
                Me._RubberPoints.Add(New AS_Point2d(pX, pY))
              End If
            End If

          Case 1  ' 3. Klick 

            Dim P0 As AS_Point2d = Me._RubberPoints(0)
            Dim P1 As AS_Point2d = Me._RubberPoints(Me._RubberLinesCount - 1)
            ' The third point must be away from both the start and the second point.
            If Mathe.Distance(P0.X, P0.Y, pX, pY) > AS_Static.MouseClickRubberLineToleranz AndAlso _
              Mathe.Distance(P1.X, P1.Y, pX, pY) > AS_Static.MouseClickRubberLineToleranz Then
              Me._RubberLinesCount += 1
              If Me._RubberPoints.Count > Me._RubberLinesCount - 1 Then
                P1 = Me._RubberPoints.Item(Me._RubberPoints.Count - 1)
                P1.X = pX
                P1.Y = pY
              Else
                Me._RubberPoints.Add(New AS_Point2d(pX, pY))
              End If
            End If

            ' This runs whether or not the click was accepted, so the caller gets 2 (rejected) or
            ' 3 (accepted).
            pIndex = Me._RubberLinesCount

          Case Else  ' weitere Klicks

            Dim P0 As AS_Point2d = Me._RubberPoints(0)
            ' The strict < means a distance exactly equal to the tolerance is not treated as a
            ' return to the start.
            If Mathe.Distance(P0.X, P0.Y, pX, pY) < AS_Static.MouseClickRubberLineToleranz Then

              pIndex = -2
              ' letzteren punkt entfernen
              If Me._RubberPoints.Count > Me._RubberLinesCount Then
                Me._RubberPoints.RemoveAt(Me._RubberPoints.Count - 1)
              End If

            Else

              Dim P1 As AS_Point2d = Me._RubberPoints(Me._RubberLinesCount - 1)
              ' Later points are checked only against the last fixed point, not the start.
              If Mathe.Distance(P1.X, P1.Y, pX, pY) > AS_Static.MouseClickRubberLineToleranz Then
                Me._RubberLinesCount += 1
                If Me._RubberPoints.Count > Me._RubberLinesCount - 1 Then
                  P1 = Me._RubberPoints.Item(Me._RubberPoints.Count - 1)
                  P1.X = pX
                  P1.Y = pY
                Else
                  Me._RubberPoints.Add(New AS_Point2d(pX, pY))
                End If
              End If
            End If

        End Select

    End Select

  End Sub

  ''' <summary>
  ''' Shifts every stored rubber point by the given deltas, leaving the fixed count unchanged.
  ''' </summary>
  Public Sub RubberPointsUpdate(ByVal pType As Integer, ByVal pDelX As Double, ByVal pDelY As Double)
    Dim i As Integer
    For i = 0 To Me._RubberPoints.Count - 1
      Dim P As AS_Point2d = Me._RubberPoints(i)
      ' Only type 0 moves points, and X and Y shift in opposite senses: deltas (5, 5) move (10,
      ' 10) to (5, 15).
      If pType = 0 Then
        P.X -= pDelX
        P.Y += pDelY
      End If
    Next
  End Sub

#End Region

#Region "Selection"

#Region "Model Selection"

  Public Sub DrawModelSelection(ByVal pClear As Boolean)
    ' The list is compiled in both branches, so pClear leaves it empty and calling it later draws
    ' nothing.
    GL.glNewList(1000016, GL.GL_COMPILE)
    Dim LineIndex As Integer
    Dim i As Integer
    Dim k As Integer
    If pClear Then
    Else
      LineIndex = 0
      ' Color and width are recorded into the list, so they apply each time it is called.
      GL.glColor4f(1, 0, 1, 1)
      GL.glLineWidth(2)
      GL.glBegin(GL.GL_LINES)
      For i = 0 To Me._DrawEngine.ModelSpace.EntitiesCount - 1
        If AS_ModelSpace.Entities(i).IsSelected AndAlso AS_ModelSpace.Entities(i).IsVisible AndAlso Not AS_ModelSpace.Entities(i).IsDeleted Then
          LineIndex = AS_ModelSpace.Entities(i).glLineStartIndex
          ' A start index of 0 or below means the entity has no lines, and a NextIndex below 1
          ' ends the chain.
          If LineIndex > 0 Then
            ' The walk is capped at glDrawLinesCount steps, so a NextIndex cycle cannot loop
            ' forever; a deleted line also stops it.
            For k = 0 To AS_DrawEngine.glDrawLinesCount - 1
              If AS_DrawEngine.glDrawLines(LineIndex).IsDeleted Then
                Exit For
              End If
              ' Draw2 only emits two vertices, relying on the glBegin(GL_LINES) opened above.
              AS_DrawEngine.glDrawLines(LineIndex).Draw2()
              LineIndex = AS_DrawEngine.glDrawLines(LineIndex).NextIndex
              If LineIndex < 1 Then
                Exit For
              End If
            Next
          End If
        End If
      Next
      GL.glEnd()
      GL.glLineWidth(1)
    End If
    GL.glEndList()
  End Sub

#End Region

#End Region

#Region "Clippingabfrage"


#End Region

#Region "Layer"


#End Region


#Region "Color"


#End Region

#Region "4 Selection Enthaltene Klassen"

  Private Class AS_HitArea
    Public Polyline As AS_Polyline
    Public BoundingBox As AS_BoundingBox2d
    Public Token As Integer = 0
    Public Sub New(ByVal pPolyline As AS_Polyline, ByVal pToken As Integer)
      Me.Polyline = pPolyline
      Me.Token = pToken
      Dim xMax As Double = 0
      Dim xMin As Double = 0
      Dim yMax As Double = 0
      Dim yMin As Double = 0
      ' The box is built from the min/max values that GetMaxima returns through its ByRef
      ' arguments.
      Me.Polyline.GetMaxima(xMax, xMin, yMax, yMin)
      Me.BoundingBox = New AS_BoundingBox2d(xMin, xMax, yMin, yMax)
    End Sub
  End Class

  Private Class AS_HitPoint
    Public Point As AS_Point3d
    Public BoundingBox As AS_BoundingBox2d
    Public Token As Integer = 0
    Public Sub New(ByVal pPoint As AS_Point3d, ByVal pToken As Integer)
      Me.Point = pPoint
      Me.Token = pToken
      ' The box collapses to the point's X and Y; Z plays no part in it.
      Me.BoundingBox = New AS_BoundingBox2d(Point.X, Point.X, Point.Y, Point.Y)
    End Sub
  End Class

  Private Class AS_HitLine
    Public Point1 As AS_Point2d
    Public Point2 As AS_Point2d
    Public BoundingBox As AS_BoundingBox2d
    Public Token As Integer = 0
    Public NvX As Double
    Public NvY As Double
    Public Length As Double
    Public Sub New(ByVal pPoint1 As AS_Point2d, ByVal pPoint2 As AS_Point2d, ByVal pToken As Integer)
      Me.Point1 = pPoint1
      Me.Point2 = pPoint2
      Me.Token = pToken
      Dim xMax As Double = Me.Point1.X
      Dim xMin As Double = Me.Point2.X
      Dim yMax As Double = Me.Point1.Y
      Dim yMin As Double = Me.Point2.Y
      If Me.Point1.X > Me.Point2.X Then
        xMin = Me.Point1.X
        xMax = Me.Point2.X
      End If
      If Me.Point1.Y > Me.Point2.Y Then
        yMin = Me.Point1.Y
        yMax = Me.Point2.Y
      End If
      Me.BoundingBox = New AS_BoundingBox2d(xMin, xMax, yMin, yMax)
      ' When VektorLaengs2d returns False, direction (1, 0) and length 0 are stored instead.
      If Not Mathe.VektorLaengs2d(pPoint1.X, pPoint1.Y, pPoint2.X, pPoint2.Y, Me.NvX, Me.NvY, Me.Length) Then
        Me.NvX = 1
        Me.NvY = 0
        Me.Length = 0
      End If
    End Sub

  End Class

  Public Class AS_HitRecord
    Public EntityID As Integer
    Public Hitpoint As AS_Point3d
    Public Vector As AS_Vector3d
    ''' <summary>
    ''' The constructor never sets this flag, so it stays False unless assigned afterwards.
    ''' </summary>
    Public HitIsFace As Boolean = False
    Public HitIsPoint As Boolean
    Public HitIsStartPoint As Boolean
    Public Sub New(ByVal pEntityID As Integer, ByVal pStartpoint As AS_Point3d, ByVal pVector As AS_Vector3d, ByVal pHitIsPoint As Boolean, ByVal pHitIsStartPoint As Boolean)
      Me.EntityID = pEntityID
      Me.Hitpoint = pStartpoint
      Me.Vector = pVector
      Me.HitIsPoint = pHitIsPoint
      Me.HitIsStartPoint = pHitIsStartPoint
    End Sub
  End Class


#End Region

#Region "4 Enthaltene Strukturen"

  Public Structure GL_Line
    Public p1X As Double
    Public p1Y As Double
    Public p1Z As Double
    Public p2X As Double
    Public p2Y As Double
    Public p2Z As Double
    Public Red As Byte
    Public Green As Byte
    Public Blue As Byte
    Public Width As Byte
    Public Stiple As Byte
    Public ModelID As Integer
    Public Token As Integer
    Public EnableClickType As AS_KlickType
    Public IsDeleted As Boolean
    Public NextIndex As Integer
    Public Sub Draw()
      ' Endpoints closer than IdentischToleranz in 3D are drawn as a single point instead of a
      ' line.
      If Mathe.Distance3d(Me.p1X, Me.p1Y, Me.p1Z, Me.p2X, Me.p2Y, Me.p2Z) < AS_Static.IdentischToleranz Then
        GL.glBegin(GL.GL_POINTS)
        ' Maps model (x, y, z) to GL (x, z, -y), e.g. (1, 2, 3) becomes (1, 3, -2). Doubles are
        ' narrowed to Single by glVertex3f.
        GL.glVertex3f(Me.p1X, Me.p1Z, -Me.p1Y)
      Else
        GL.glBegin(GL.GL_LINES)
        GL.glVertex3f(Me.p1X, Me.p1Z, -Me.p1Y)
        GL.glVertex3f(Me.p2X, Me.p2Z, -Me.p2Y)
      End If
      GL.glEnd()
    End Sub
    ''' <summary>
    ''' Must be called between glBegin(GL_LINES) and glEnd, as DrawModelSelection does.
    ''' </summary>
    Public Sub Draw2()
      GL.glVertex3f(Me.p1X, Me.p1Z, -Me.p1Y)
      GL.glVertex3f(Me.p2X, Me.p2Z, -Me.p2Y)
    End Sub
  End Structure

  Public Enum AS_DrawWorldType
    Arrow
    World
    WorldAdd
    CurrPlane
    Moving
    Funktion
    FunktionScaled
    FunktionSelect
    FunktionScaledSelect
    Rubberband
    All
    ''' <summary>
    ''' The names from here on reuse earlier values, so e.g. Grid equals World and compares equal to
    ''' it.
    ''' </summary>
    ArrowDatum = Arrow
    DirInfo = Arrow
    Grid = World
    Entities = WorldAdd
    CurrentPlane = CurrPlane
    Movings = Moving
    SovingObjects = Moving
    Funktions = Funktion
    UietEntities = Funktion
    FunktionsScaled = FunktionScaled
    FunctionScaledEntities = FunktionScaled
    FunktionSelectEnties = FunktionSelect
    FunktionSelectScaled = FunktionScaledSelect
    FunktionScaledSelectEnties = FunktionScaledSelect
  End Enum

  Private Structure AS_Hitline1
    Public p1X As Double
    Public p1Y As Double
    Public p2X As Double
    Public p2Y As Double
    Public MinX As Double
    Public MaxX As Double
    Public MinY As Double
    Public MaxY As Double
    Public NvX As Double
    Public NvY As Double
    Public Length As Double
    Public Token As Integer
    Public IsClippedAtP1 As Boolean
    Public IsClippedAtP2 As Boolean
  End Structure

  Public Enum AS_KlickType
    All
    LineAndStart
    LineAndEnd
    LineAndNone
    OnlyStartAndEnd
    OnlyStart
    OnlyEnd
    None
    ''' <summary>
    ''' These aliases share their value with the member named, e.g. Full = All = 0.
    ''' </summary>
    Full = All
    NoP2 = LineAndStart
    NoP1 = LineAndEnd
    OnlyCenter = LineAndNone
    WithExtendP2
    WithExtendP1
    WithExtend
  End Enum

  Public Enum AS_LayerType
    ''' <summary>
    ''' Every value is set explicitly and not in ascending order (1032 comes before 1030), so a new
    ''' member needs an explicit, unused value.
    ''' </summary>
    Kreutz_Linien_Grau = 1020
    Kreutz_Linien_Schwarz = 1021
    Kreutz_Flaeche_Blau = 1022
    Kreutz_Flaeche_DunkelGrau = 1023
    Kreutz_Linien_Rot = 1024
    Kreutz_Z_Pfeil_Rot = 1025
    Kreutz_Linien_HellGrau = 1026
    Kreutz_Linien_Blau = 1027
    Kreutz_Highlight_Hellblau = 1028
    Kreutz_Z_Pfeil_Rot_Trans = 1029
    Kreutz_Z_Pfeil_Rot_Trans2 = 1032
    Kreutz_Highlight_Hellblau_Trans_Trans = 1030
    Kreutz_Achsen_Grau = 1031
    Kreutz_EbenenScheibe = 1033
    Kreutz_EbenenScheibeGrundLinie = 1034
    Kreutz_Hellblau = 1035
    Kreutz_Dunkelblau = 1036
    Kreutz_Black = 1037
    Kreutz_Blau_Hell_Trans = 1038
    Kreutz_Ebene_Dunkelblau_Transparent = 1039
    Kreutz_Dunkelblau_Dick_4 = 1040
    Kreutz_Hellblau_Trans = 1041
    Kreutz_Hellblau_Umkreis = 1042
    Kreutz_Hellblau_Trans_Trans = 1043
    Kreutz_Orange = 1044
    Kreutz_Gelb = 1045
    Kreutz_Hellblau_Pfeil = 1046
    Kreutz_Dunkelblau_Quad = 1047
  End Enum


  Public Structure GL_glyhpVertex
    Public X As Double
    Public Y As Double
    Public Kenn As Integer
  End Structure

  Public Structure GL_glyhpVertexGl ' ich könnte es auch in gl zeichnen. Hier vielleicht mal ausprobieren. ggf. noch Farbe und Dicke
    Public X As Double
    Public Y As Double
  End Structure

  ' gl_polylineVertices muss immer kontinuierlich sein. Also Kenn 0 und 1
  Public Structure GL_polylineVertex
    Public S As Double
    Public T As Double
    Public X As Double
    Public Y As Double
    Public Z As Double
    Public Kenn As Integer ' 0=Startpoint, 1=foolowing points
    Public IsDeleted As Boolean
    Public NextIndex As Integer
  End Structure

#End Region

End Class
