''' <summary>
''' Holds a 2D polyline as an ordered list of AS_Vertex2d, where each vertex carries the data of the
''' segment leaving it: unit direction NvX/NvY, segment length Laenge, start length CurrentLaenge
''' and a corner vector ParallelX/ParallelY. Add fills in this data one point at a time, and Close
''' adds the closing segment onto the last vertex, so the other methods read these fields instead of
''' recomputing geometry. On top of this it offers offset curves, inside and on-edge tests, line
''' crossings, arc-length lookups, trimming, cutting at a vertical line and milling-point
''' generation. Code that moves or removes vertices without going through Add must rebuild these
''' fields afterwards, as Move does through UpdateVektoren.
''' </summary>
Public Class AS_Polyline
    ' Kennungen der Vertexe (GL_polylineVertex.Kenn) eines AS_ViewerObject, wie die .a3d Datei sie liefert
    Public Const MagnetStartMitte As Integer = 0
    Public Const Normal As Integer = 1
    Public Const StopPunkt As Integer = 2
    Public Const PolylineStart As Integer = 4
    Public Const Punkt As Integer = 10
    Public Const MagnetstartOben As Integer = 11
    Public Const MagnetstartUnten As Integer = 12
    Public Const Freihandspline As Integer = 50
    Public Const Bogenmitte As Integer = 51
    ''' <summary>
    ''' Ordered AS_Vertex2d entries. For a closed polyline the last entry's direction and length
    ''' describe the segment back to entry 0; for an open one no outgoing segment is computed for
    ''' the last entry.
    ''' </summary>
    Private _Vertexes As New ArrayList
    Private _Visible As Boolean
    Private _IsClosed As Boolean
    ''' <summary>
    ''' Zeigt an, ob es sich um eine geschlossene Polyline handelt.
    ''' </summary>
    Property IsClosed() As Boolean
        Get
            Return Me._IsClosed
        End Get
        Set(ByVal value As Boolean)
            Me._IsClosed = value
        End Set
    End Property
    Property Visible() As Boolean
        Get
            Return _Visible
        End Get
        Set(ByVal value As Boolean)
            _Visible = value
        End Set
    End Property
    ''' <summary>
    ''' Running sum of the segment lengths, built up by Add and adjusted by Trim. Close does not add
    ''' the closing segment, so for a closed polyline it still holds the open length.
    ''' </summary>
    Private _Lenght As Double = 0
    ''' <summary>
    ''' die Anzahl der Vertexes
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return Me._Vertexes.Count
        End Get
    End Property
    Public ReadOnly Property Lenght() As Double
        Get
            Return Me._Lenght
        End Get
    End Property

    ''' <summary>
    ''' Returns the vertex as an untyped object, or Nothing for an index outside 0..Count-1, so
    ''' callers cast with CType and must handle Nothing.
    ''' </summary>
    Public Function Vertex(ByVal index As Integer)
        If index > -1 AndAlso index < Me._Vertexes.Count Then Return Me._Vertexes.Item(index)
        Return Nothing
    End Function
    ''' <summary>
    ''' Creates an empty polyline that is neither visible nor closed.
    ''' </summary>
    Sub New()

    End Sub
    Sub New(ByVal Visible As Boolean)
        Me._Visible = Visible
    End Sub
    ''' <summary>
    ''' Appends a vertex and fills in the segment data on the vertex before it. At most 1001
    ''' vertices are kept: once the list holds more than 1000, further calls are ignored without
    ''' notice. A point within IdentischToleranz of the current last point is dropped, so duplicates
    ''' never create zero-length segments.
    ''' </summary>
    Public Sub Add(ByVal pVertex As AS_Vertex2d)
        If Me._Vertexes.Count > 1000 Then Exit Sub
        If Me._Vertexes.Count = 0 Then
            '-------------------------------------------------------------
            Me._Lenght = 0
            ' The first vertex starts the length count at zero; its direction and corner vector
            ' are filled in only when the second point arrives.
            pVertex.CurrentLaenge = 0
            Me._Vertexes.Add(pVertex)
            Exit Sub
            '-------------------------------------------------------------
        End If

        Dim LastVertex As AS_Vertex2d = CType(Me._Vertexes.Item(Me._Vertexes.Count - 1), AS_Vertex2d)
        Dim tempL As Double = Mathe.Distance(LastVertex.X, LastVertex.Y, pVertex.X, pVertex.Y)
        ' Example: last point (0,0), new point (3,4): tempL = 5, the last vertex gets NvX 0.6, NvY
        ' 0.8 and Laenge 5, the total grows by 5 and the new vertex records CurrentLaenge 5.
        If tempL > AS_Static.IdentischToleranz Then
            '-------------------------------------------------------------
            LastVertex.NvX = (pVertex.X - LastVertex.X) / tempL
            LastVertex.NvY = (pVertex.Y - LastVertex.Y) / tempL
            LastVertex.Laenge = tempL
            Me._Lenght += tempL
            pVertex.CurrentLaenge = Me._Lenght
            ' With only one earlier vertex there is no corner yet, so the start vertex gets the
            ' left-hand unit normal (-NvY, NvX) of the first segment.
            If Me._Vertexes.Count = 1 Then
                LastVertex.ParallelX = -LastVertex.NvY
                LastVertex.ParallelY = LastVertex.NvX
            Else
                '-------------------------------------------------------------
                'LastVertex wurde hinzugefügt und jetzt müssen PArallelX für den Vorgänger des Lastvertex´s neu 
                'berechnet werden
                Dim TempVertex As AS_Vertex2d = CType(Me._Vertexes.Item(Me._Vertexes.Count - 2), AS_Vertex2d)
                ' For an inner corner the corner vector is the point where the two lines, each
                ' shifted one unit to the left of its segment, meet. Example: a segment along +X
                ' followed by one along +Y gives S1 = (0,1) and S2 = (-1,0), which meet at (-1,1),
                ' a miter vector of length about 1.41 that keeps unit distance from both segments.
                ' When Mathe.KreuzungsPunkt2d finds no meeting point, the plain normal S1 is used.
                Dim SP As New AS_Point2d(0, 0)
                Dim S1 As New AS_Point2d(-TempVertex.NvY, TempVertex.NvX)
                Dim S2 As New AS_Point2d(-LastVertex.NvY, LastVertex.NvX)
                If Mathe.KreuzungsPunkt2d(S1, New AS_Vector2d(TempVertex.NvX, TempVertex.NvY), S2, New AS_Vector2d(LastVertex.NvX, LastVertex.NvY), SP) = False Then SP = S1
                LastVertex.ParallelX = SP.X
                LastVertex.ParallelY = SP.Y
            End If
            ' The new end vertex takes the left normal of the segment that reaches it for now; the
            ' next Add replaces it with the corner vector.
            pVertex.ParallelX = -LastVertex.NvY
            pVertex.ParallelY = LastVertex.NvX
            Me._Vertexes.Add(pVertex)
            '-------------------------------------------------------------
        End If
    End Sub
    ''' <summary>
    ''' Closes the ring by giving the last vertex the direction and length of the segment back to
    ''' vertex 0. Fewer than three vertices leave the polyline untouched and open. The total length,
    ''' the CurrentLaenge values and the corner vectors are not changed here.
    ''' </summary>
    Public Sub Close()
        If Me._Vertexes.Count < 3 Then Exit Sub

        Me._IsClosed = True
        Dim FirstVertex As AS_Vertex2d = CType(Me._Vertexes.Item(0), AS_Vertex2d)
        Dim LastVertex As AS_Vertex2d = CType(Me._Vertexes.Item(Me._Vertexes.Count - 1), AS_Vertex2d)
        Dim tempL As Double = Mathe.Distance(FirstVertex.X, FirstVertex.Y, LastVertex.X, LastVertex.Y)
        If tempL > AS_Static.IdentischToleranz Then
            '-------------------------------------------------------------
            'letzter und erster Vertex nicht NULL Länge
            LastVertex.NvX = (FirstVertex.X - LastVertex.X) / tempL
            LastVertex.NvY = (FirstVertex.Y - LastVertex.Y) / tempL
            LastVertex.Laenge = tempL
            '-------------------------------------------------------------
        Else
            'letzter und erster Vertex sind (fast) identisch
            '-------------------------------------------------------------
            Me._Vertexes.RemoveAt(Me._Vertexes.Count - 1)
            LastVertex = CType(Me._Vertexes.Item(Me._Vertexes.Count - 1), AS_Vertex2d)
            tempL = Mathe.Distance(FirstVertex.X, FirstVertex.Y, LastVertex.X, LastVertex.Y)
            If tempL > AS_Static.IdentischToleranz Then
                '-------------------------------------------------------------
                'letzter und erster Vertex nicht NULL Länge
                LastVertex.NvX = (FirstVertex.X - LastVertex.X) / tempL
                LastVertex.NvY = (FirstVertex.Y - LastVertex.Y) / tempL
                LastVertex.Laenge = tempL
                '-------------------------------------------------------------
            End If
            'entferne die Doppeten Vertexes
            '-------------------------------------------------------------
        End If
    End Sub
    ''' <summary>
    ''' Builds in pPolyline an offset copy in which each segment is shifted by the Offset stored on
    ''' its start vertex, to the right of the travel direction for positive values: a point moves by
    ''' Offset times (NvY, -NvX). Corner points are the intersections of consecutive shifted segment
    ''' lines, so segments with different offsets still join. Each new vertex keeps the Kenn of its
    ''' source vertex. Returns False, with an empty new polyline, for a closed source with fewer
    ''' than three vertices or an open one with fewer than two.
    ''' </summary>
    Public Function CreateParallele(ByRef pPolyline As AS_Polyline) As Boolean
        pPolyline = New AS_Polyline

        If Me._IsClosed Then
            If Me._Vertexes.Count > 2 Then
                Dim Dif As New AS_Point2d(0, 0)
                Dim S1 As AS_Point2d
                Dim S2 As AS_Point2d
                ' Starting with the last vertex makes the first pass intersect the shifted closing
                ' segment with the shifted first segment, which yields the corner at vertex 0.
                Dim LastVertex As AS_Vertex2d = CType(Me._Vertexes.Item(Me._Vertexes.Count - 1), AS_Vertex2d)
                Dim V As AS_Vertex2d
                Dim ActVertex As AS_Vertex2d
                For Each ActVertex In Me._Vertexes
                    S1 = New AS_Point2d(LastVertex.X + LastVertex.Offset * LastVertex.NvY, LastVertex.Y + LastVertex.Offset * -LastVertex.NvX)
                    S2 = New AS_Point2d(ActVertex.X + ActVertex.Offset * ActVertex.NvY, ActVertex.Y + ActVertex.Offset * -ActVertex.NvX)
                    ' When the two shifted lines do not meet, the shifted start S1 of the previous
                    ' segment is used instead. Example: a counterclockwise unit square
                    ' (0,0),(1,0),(1,1),(0,1) with Offset 0.1 everywhere gives the corner
                    ' (-0.1,-0.1) at vertex 0 and an outset square of side 1.2.
                    If Mathe.KreuzungsPunkt2d(S1, New AS_Vector2d(LastVertex.NvX, LastVertex.NvY), S2, New AS_Vector2d(ActVertex.NvX, ActVertex.NvY), Dif) = False Then Dif = S1
                    V = New AS_Vertex2d(Dif.X, Dif.Y)
                    V.Kenn = ActVertex.Kenn
                    pPolyline.Add(V)
                    LastVertex = ActVertex
                Next
                ' Closing the result runs the duplicate check in Close, so a first and last corner
                ' that coincide are merged.
                pPolyline.Close()
                Return True
            End If
        Else
            If Me._Vertexes.Count > 1 Then
                Dim Dif As New AS_Point2d(0, 0)
                Dim S1 As AS_Point2d
                Dim S2 As AS_Point2d
                Dim LastVertex As AS_Vertex2d
                Dim ActVertex As AS_Vertex2d
                Dim V As AS_Vertex2d
                ' The open start point is the first vertex shifted by its own offset, since there
                ' is no earlier segment to intersect with.
                ActVertex = CType(Me._Vertexes.Item(0), AS_Vertex2d)
                LastVertex = CType(Me._Vertexes.Item(0), AS_Vertex2d)
                V = New AS_Vertex2d(LastVertex.X + LastVertex.Offset * LastVertex.NvY, LastVertex.Y + LastVertex.Offset * -LastVertex.NvX)
                V.Kenn = ActVertex.Kenn
                pPolyline.Add(V)
                ' Inner vertices 1..Count-2 become the intersections of the shifted incoming and
                ' outgoing segments, as in the closed case.
                For i As Integer = 1 To Me._Vertexes.Count - 2
                    ActVertex = CType(Me._Vertexes.Item(i), AS_Vertex2d)
                    S1 = New AS_Point2d(LastVertex.X + LastVertex.Offset * LastVertex.NvY, LastVertex.Y + LastVertex.Offset * -LastVertex.NvX)
                    S2 = New AS_Point2d(ActVertex.X + ActVertex.Offset * ActVertex.NvY, ActVertex.Y + ActVertex.Offset * -ActVertex.NvX)
                    If Mathe.KreuzungsPunkt2d(S1, New AS_Vector2d(LastVertex.NvX, LastVertex.NvY), S2, New AS_Vector2d(ActVertex.NvX, ActVertex.NvY), Dif) = False Then Dif = S1
                    V = New AS_Vertex2d(Dif.X, Dif.Y)
                    V.Kenn = ActVertex.Kenn
                    pPolyline.Add(V)
                    LastVertex = ActVertex
                Next
                ActVertex = CType(Me._Vertexes.Item(Me._Vertexes.Count - 1), AS_Vertex2d)
                ' The end point uses the last vertex's coordinates but the direction and Offset of
                ' the segment ending there, since the last vertex of an open polyline has no
                ' outgoing segment.
                V = New AS_Vertex2d(ActVertex.X + LastVertex.Offset * LastVertex.NvY, ActVertex.Y + LastVertex.Offset * -LastVertex.NvX)
                V.Kenn = ActVertex.Kenn
                pPolyline.Add(V)
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Intersects the outline with the vertical line at X, wrapping from the last to the first
    ''' vertex so the closing edge counts. An edge running towards smaller X across X sets MinY, an
    ''' edge running towards larger X sets MaxY, each computed by Mathe.SenkelPunkt2d on the edge
    ''' line; so MinY is the lower value for a clockwise outline and the upper one for a
    ''' counterclockwise one. The strict comparisons skip vertices lying exactly on X, and when more
    ''' than two edges cross, the last one in list order wins. Returns True only when both values
    ''' were found; fewer than three vertices return False.
    ''' </summary>
    Public Function GetKreuzungshöhen(ByVal X As Double, ByRef MinY As Double, ByRef MaxY As Double, ByVal VektorUnten As AS_Vector2d, ByVal VektorOben As AS_Vector2d) As Boolean
        VektorOben = New AS_Vector2d(0, 0)
        VektorUnten = New AS_Vector2d(0, 0)
        Dim TempVektor As AS_Vector2d
        Dim MinYVorhanden As Boolean = False
        Dim MaxYVorhanden As Boolean = False
        Dim gY As Double = 0
        Dim ActVertex As AS_Vertex2d
        If Me._Vertexes.Count < 3 Then Return False

        Dim LastVertex As AS_Vertex2d = CType(Me._Vertexes.Item(Me._Vertexes.Count - 1), AS_Vertex2d)

        For Each ActVertex In Me._Vertexes
            If LastVertex.X > X AndAlso ActVertex.X < X Then
                If Mathe.SenkelPunkt2d(LastVertex.X, LastVertex.Y, LastVertex.NvX, LastVertex.NvY, X, gY) Then
                    MinY = gY
                    TempVektor = New AS_Vector2d(LastVertex.NvX, LastVertex.NvY)
                    VektorUnten = TempVektor
                    MinYVorhanden = True
                End If
            End If
            If LastVertex.X < X AndAlso ActVertex.X > X Then
                If Mathe.SenkelPunkt2d(LastVertex.X, LastVertex.Y, LastVertex.NvX, LastVertex.NvY, X, gY) Then
                    MaxY = gY
                    TempVektor = New AS_Vector2d(LastVertex.NvX, LastVertex.NvY)
                    VektorOben = TempVektor
                    MaxYVorhanden = True
                End If
            End If
            LastVertex = ActVertex
        Next
        If MaxYVorhanden AndAlso MinYVorhanden Then Return True Else Return False
    End Function
    ''' <summary>
    ''' Same crossing search as the overload above, without the direction outputs and without the
    ''' vertex-count check, so it expects a non-empty vertex list.
    ''' </summary>
    Public Function GetKreuzungshöhen(ByVal X As Double, ByRef MinY As Double, ByRef MaxY As Double) As Boolean
        Dim TempVektor As AS_Vector2d
        Dim MinYVorhanden As Boolean = False
        Dim MaxYVorhanden As Boolean = False
        Dim gY As Double = 0
        Dim ActVertex As AS_Vertex2d
        Dim LastVertex As AS_Vertex2d = CType(Me._Vertexes.Item(Me._Vertexes.Count - 1), AS_Vertex2d)

        For Each ActVertex In Me._Vertexes
            If LastVertex.X > X AndAlso ActVertex.X < X Then
                If Mathe.SenkelPunkt2d(LastVertex.X, LastVertex.Y, LastVertex.NvX, LastVertex.NvY, X, gY) Then
                    MinY = gY
                    TempVektor = New AS_Vector2d(LastVertex.NvX, LastVertex.NvY)
                    MinYVorhanden = True
                End If
            End If
            If LastVertex.X < X AndAlso ActVertex.X > X Then
                If Mathe.SenkelPunkt2d(LastVertex.X, LastVertex.Y, LastVertex.NvX, LastVertex.NvY, X, gY) Then
                    MaxY = gY
                    TempVektor = New AS_Vector2d(LastVertex.NvX, LastVertex.NvY)
                    MaxYVorhanden = True
                End If
            End If
            LastVertex = ActVertex
        Next
        If MaxYVorhanden AndAlso MinYVorhanden Then Return True Else Return False
    End Function
    ''' <summary>
    ''' For an open polyline, finds where the vertical line at pX meets it and returns the height pY
    ''' and the arc length pLength from the start to that point. With pAtStart the search runs
    ''' forward and takes the first segment that crosses pX towards larger X; otherwise it runs
    ''' backward from the end over the same kind of segment. Closed polylines or fewer than two
    ''' vertices return False and leave the outputs unchanged.
    ''' </summary>
    Public Function GetKreuzungshoehe(ByVal pX As Double, ByVal pAtStart As Boolean, ByRef pY As Double, ByRef pLength As Double) As Boolean
        Dim ActVertex As AS_Vertex2d
        Dim NextVertex As AS_Vertex2d
        Dim pYVorhanden As Boolean = False
        Dim yVorhanden As Boolean = False
        Dim gY As Double = 0
        If Me._Vertexes.Count > 1 And Me._IsClosed = False Then
            If pAtStart Then
                ActVertex = CType(Me._Vertexes.Item(0), AS_Vertex2d)
                For i As Integer = 1 To Me._Vertexes.Count - 1
                    NextVertex = CType(Me._Vertexes.Item(i), AS_Vertex2d)
                    ' Going forward, a vertex lying exactly on pX is matched by the segment that
                    ' ends on it.
                    If ActVertex.X < pX AndAlso NextVertex.X >= pX Then
                        If Mathe.SenkelPunkt2d(ActVertex.X, ActVertex.Y, ActVertex.NvX, ActVertex.NvY, pX, gY) Then
                            pY = gY
                            ' The length is the start length of the segment plus the distance from
                            ' the segment start to the hit, measured by Mathe.TransformBy along
                            ' the segment direction. Example: a segment starting at (2,0) with
                            ' CurrentLaenge 4 and direction (1,0), hit at pX 3.5, gives pLength
                            ' 5.5.
                            pLength = ActVertex.CurrentLaenge + Mathe.TransformBy(New AS_Point2d(ActVertex.X, ActVertex.Y), New AS_Vector2d(ActVertex.NvX, ActVertex.NvY), New AS_Point2d(pX, pY))
                            yVorhanden = True
                            Exit For
                        End If
                    End If
                    ActVertex = NextVertex
                Next i
            Else
                NextVertex = CType(Me._Vertexes.Item(Me._Vertexes.Count - 1), AS_Vertex2d)
                For i As Integer = Me._Vertexes.Count - 2 To 0 Step -1
                    ActVertex = CType(Me._Vertexes.Item(i), AS_Vertex2d)
                    ' Going backward, the boundary test flips: the segment start may sit exactly
                    ' on pX while its end must lie beyond it, so a vertex on pX is matched by the
                    ' segment that leaves it.
                    If NextVertex.X > pX AndAlso ActVertex.X <= pX Then
                        If Mathe.SenkelPunkt2d(ActVertex.X, ActVertex.Y, ActVertex.NvX, ActVertex.NvY, pX, gY) Then
                            pY = gY
                            pLength = ActVertex.CurrentLaenge + Mathe.TransformBy(New AS_Point2d(ActVertex.X, ActVertex.Y), New AS_Vector2d(ActVertex.NvX, ActVertex.NvY), New AS_Point2d(pX, pY))
                            yVorhanden = True
                            Exit For
                        End If
                    End If
                    NextVertex = ActVertex
                Next i
            End If
        End If
        If yVorhanden Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Horizontal version of GetKreuzungshöhen for the line at height Y: edges running downwards
    ''' across Y set MaxX, edges running upwards set MinX, using Mathe.WaagePunkt2d on the edge
    ''' line. It reads the last vertex before any check, so the list must not be empty.
    ''' </summary>
    Public Function GetKreuzungsWeiten(ByVal Y As Double, ByRef MinX As Double, ByRef MaxX As Double, ByVal VektorLinks As AS_Vector2d, ByVal VektorRechts As AS_Vector2d) As Boolean
        VektorRechts = New AS_Vector2d(0, 0)
        VektorLinks = New AS_Vector2d(0, 0)
        Dim TempVektor As AS_Vector2d
        Dim MinXVorhanden As Boolean = False
        Dim MaxXVorhanden As Boolean = False
        Dim gX As Double = 0
        Dim ActVertex As AS_Vertex2d
        Dim LastVertex As AS_Vertex2d = CType(Me._Vertexes.Item(Me._Vertexes.Count - 1), AS_Vertex2d)

        For Each ActVertex In Me._Vertexes
            If LastVertex.Y > Y AndAlso ActVertex.Y < Y Then
                If Mathe.WaagePunkt2d(LastVertex.X, LastVertex.Y, LastVertex.NvX, LastVertex.NvY, Y, gX) Then
                    MaxX = gX
                    TempVektor = New AS_Vector2d(LastVertex.NvX, LastVertex.NvY)
                    VektorRechts = TempVektor
                    MaxXVorhanden = True
                End If
            End If
            If LastVertex.Y < Y AndAlso ActVertex.Y > Y Then
                If Mathe.WaagePunkt2d(LastVertex.X, LastVertex.Y, LastVertex.NvX, LastVertex.NvY, Y, gX) Then
                    MinX = gX
                    TempVektor = New AS_Vector2d(LastVertex.NvX, LastVertex.NvY)
                    VektorLinks = TempVektor
                    MinXVorhanden = True
                End If
            End If
            LastVertex = ActVertex
        Next
        'Wenn MaxX < MinX tausche
        If MaxX < MinX Then
            ' The swap makes MinX the smaller value whatever the orientation of the outline, and
            ' moves the matching edge directions with it.
            TempVektor = VektorLinks
            VektorLinks = VektorRechts
            VektorRechts = TempVektor
            gX = MaxX
            MaxX = MinX
            MinX = gX
        End If
        If MaxXVorhanden AndAlso MinXVorhanden Then Return True Else Return False
    End Function
    ''' <summary>
    ''' Removes all vertices but leaves the total length, the closed flag and the visibility as they
    ''' are; the next Add resets the length to zero, which AddPolyline relies on.
    ''' </summary>
    Public Sub Clear()
        Me._Vertexes.Clear()
    End Sub
    ''' <summary>
    ''' Negates every vertex Offset so that CreateParallele shifts to the other side of the travel
    ''' direction.
    ''' </summary>
    Public Sub OffsetInvers()
        For Each V As AS_Vertex2d In Me._Vertexes
            V.Offset = -V.Offset
        Next
    End Sub
    ''' <summary>
    ''' Tests whether a point lies inside the closed polyline. A tolerance above MatheToleranz first
    ''' accepts points within that distance of any edge, the closing edge included. Then a ray is
    ''' cast towards +X and the edges it crosses are counted; an odd count means inside. Open
    ''' polylines and fewer than three vertices return False.
    ''' </summary>
    Public Function PunktInnerhalb(ByVal Point2d As AS_Point2d, ByVal Toleranz As Double) As Boolean
        'Überprüft ob ein Punkt Point2d innerhalb der Polyline liegt
        'auch auf denn Kanten wird eine Toleranz Toleranz eingehalten
        'Wenn die Kantentoleranz <> 0 ist, wird gepürft ob der Punkt genau auf einem Polyline segment liegt
        Dim vP As Double
        Dim lP As Double
        Dim Index1 As Integer
        Dim Index2 As Integer
        Dim maxY As Double
        Dim minY As Double
        Dim im As Double
        Dim V1 As AS_Vertex2d
        Dim V2 As AS_Vertex2d
        If Me._IsClosed = False Then Return False
        If Me._Vertexes.Count < 3 Then Return False
        'Überprüfe auf Toleranz 
        If Toleranz > AS_Static.MatheToleranz Then
            'liegt es auf einem Segment
            For i As Integer = 0 To Me._Vertexes.Count - 1
                V1 = CType(Me._Vertexes(i), AS_Vertex2d)
                ' vP is the signed distance of the point from the edge line along the left normal
                ' (-NvY, NvX), and lP is its position along the edge; together they describe a
                ' band of width 2*Toleranz around the edge, extended by Toleranz past both ends.
                vP = (Point2d.X - V1.X) * -V1.NvY + (Point2d.Y - V1.Y) * V1.NvX
                If Math.Abs(vP) < Toleranz Then
                    'in Vektorrichtung Überpüpfung
                    lP = (Point2d.X - V1.X) * V1.NvX + (Point2d.Y - V1.Y) * V1.NvY
                    If lP > -Toleranz AndAlso lP < V1.Laenge + Toleranz Then Return True
                End If
            Next
        End If
        Index1 = 0
        For i As Integer = 0 To Me._Vertexes.Count - 1
            V1 = CType(Me._Vertexes(i), AS_Vertex2d)
            Index2 = i + 1
            If i = Me._Vertexes.Count - 1 Then Index2 = 0
            V2 = CType(Me._Vertexes(Index2), AS_Vertex2d)
            ' Despite the names, maxY receives the lower and minY the higher end of the edge. The
            ' test below is open at the lower end and closed at the upper end, so a ray through a
            ' shared vertex is counted once rather than twice, and exactly horizontal edges never
            ' count.
            maxY = V1.Y
            minY = V2.Y
            If V1.Y > V2.Y Then
                maxY = V2.Y
                minY = V1.Y
            End If
            If Point2d.Y > maxY AndAlso Point2d.Y <= minY Then
                im = 0.0
                If Math.Abs(V1.Y - V2.Y) < AS_Static.IdentischToleranz Then
                    im = (V1.Y + V2.Y) / 2
                Else
                    ' The crossing X comes from linear interpolation along the edge. Example: unit
                    ' square (0,0),(1,0),(1,1),(0,1) and point (0.5,0.5): only the edges at x=1
                    ' and x=0 span y=0.5, giving crossings at 1 and 0; only 1 lies right of the
                    ' point, so the count is 1 and the point is inside.
                    im = V1.X + (V2.X - V1.X) * (Point2d.Y - V1.Y) / (V2.Y - V1.Y)
                End If
                If Point2d.X < im Then Index1 += 1
            End If
        Next
        If Index1 Mod 2 = 1 Then Return True Else Return False
    End Function
    ''' <summary>
    ''' Same test as the overload above, with the point given as separate coordinates.
    ''' </summary>
    Public Function PunktInnerhalb(ByVal Point2dX As Double, ByVal Point2dY As Double, ByVal Toleranz As Double) As Boolean
        'Überprüft ob ein Punkt Point2d innerhalb der Polyline liegt
        'auch auf denn Kanten wird eine Toleranz Toleranz eingehalten
        'Wenn die Kantentoleranz <> 0 ist, wird gepürft ob der Punkt genau auf einem Polyline segment liegt
        Dim vP As Double
        Dim lP As Double
        Dim Index1 As Integer
        Dim Index2 As Integer
        Dim maxY As Double
        Dim minY As Double
        Dim im As Double
        Dim V1 As AS_Vertex2d
        Dim V2 As AS_Vertex2d
        If Me._IsClosed = False Then Return False
        If Me._Vertexes.Count < 3 Then Return False
        'Überprüfe auf Toleranz 
        If Toleranz > AS_Static.MatheToleranz Then
            'liegt es auf einem Segment
            For i As Integer = 0 To Me._Vertexes.Count - 1
                V1 = CType(Me._Vertexes(i), AS_Vertex2d)
                vP = (Point2dX - V1.X) * -V1.NvY + (Point2dY - V1.Y) * V1.NvX
                If Math.Abs(vP) < Toleranz Then
                    'in Vektorrichtung Überpüpfung
                    lP = (Point2dX - V1.X) * V1.NvX + (Point2dY - V1.Y) * V1.NvY
                    If lP > -Toleranz AndAlso lP < V1.Laenge + Toleranz Then Return True
                End If
            Next
        End If
        Index1 = 0
        For i As Integer = 0 To Me._Vertexes.Count - 1
            V1 = CType(Me._Vertexes(i), AS_Vertex2d)
            Index2 = i + 1
            If i = Me._Vertexes.Count - 1 Then Index2 = 0
            V2 = CType(Me._Vertexes(Index2), AS_Vertex2d)
            maxY = V1.Y
            minY = V2.Y
            If V1.Y > V2.Y Then
                maxY = V2.Y
                minY = V1.Y
            End If
            If Point2dY > maxY AndAlso Point2dY <= minY Then
                im = 0.0
                If Math.Abs(V1.Y - V2.Y) < AS_Static.IdentischToleranz Then
                    im = (V1.Y + V2.Y) / 2
                Else
                    im = V1.X + (V2.X - V1.X) * (Point2dY - V1.Y) / (V2.Y - V1.Y)
                End If
                If Point2dX < im Then Index1 += 1
            End If
        Next
        If Index1 Mod 2 = 1 Then Return True Else Return False
    End Function
    ''' <summary>
    ''' Returns True when the segment from (p1X,p1Y) to (p2X,p2Y) crosses an edge of the closed
    ''' polyline at a point more than pMinLength away from both segment ends. The segment itself
    ''' must be longer than pMinLength. Edges for which Mathe.KreuzungsPunkt2d reports no
    ''' intersection are skipped, so running along an edge does not count.
    ''' </summary>
    Public Function Intesects(ByVal p1X As Double, ByVal p1Y As Double, ByVal p2X As Double, ByVal p2Y As Double, ByVal pMinLength As Double) As Boolean
        'Liefert True, wenn eine freie Line, die von P(p1x|p1y) nach (p1x+NvX|p1y+NvY) läuft die Polyline überlappt
        'die Überlappung muß dabei zumindestens pmin Länge aufweisen
        If Me._IsClosed = False Then Return False
        If Me._Vertexes.Count < 3 Then Return False
        Dim NvX As Double = 0
        Dim NvY As Double = 0
        Dim Length As Double = 0
        Dim Index1 As Integer = 0
        Dim isSpitze As Boolean = False
        If Mathe.VektorLaengs2d(p1X, p1Y, p2X, p2Y, NvX, NvY, Length) AndAlso Length > pMinLength Then
            Dim SpX As Double = 0
            Dim SpY As Double = 0
            Dim l1 As Double = 0
            Dim l2 As Double = 0
            Dim ActVertex As AS_Vertex2d
            For i As Integer = 0 To Me._Vertexes.Count - 1
                ActVertex = CType(Me._Vertexes(i), AS_Vertex2d)
                'aktuelles Linienstück besorgen
                If Mathe.KreuzungsPunkt2d(p1X, p1Y, NvX, NvY, ActVertex.X, ActVertex.Y, ActVertex.NvX, ActVertex.NvY, SpX, SpY) Then
                    'gibt es eine Kreuzung
                Else
                    Continue For
                End If
                ' l1 is the distance of the crossing from p1 along the segment, and l2 its
                ' distance from the edge start along the edge; the edge accepts hits up to
                ' IdentischToleranz beyond either end. Example: segment length 10, pMinLength 1: a
                ' hit at l1 = 0.5 or 9.5 is rejected, while one at l1 = 5 inside an edge returns
                ' True.
                l1 = Mathe.TransformBy(p1X, p1Y, NvX, NvY, SpX, SpY)    'Länge der freien Linie
                l2 = Mathe.TransformBy(ActVertex.X, ActVertex.Y, ActVertex.NvX, ActVertex.NvY, SpX, SpY)  'Länge der Polyline
                'Kreuzung im inneren des segments
                If l2 > -AS_Static.IdentischToleranz AndAlso l2 < ActVertex.Laenge + AS_Static.IdentischToleranz Then
                    'Kreuzung liegt im inneren der Polyline
                    If l1 > pMinLength AndAlso l1 < Length - pMinLength Then
                        'Kreuzung liegt im inneren der freien Linie
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Computes the bounding box of the vertices; an empty polyline gives zero for all four values.
    ''' The closing segment adds nothing, since it only joins existing vertices.
    ''' </summary>
    Public Sub GetMaxima(ByRef minX As Double, ByRef maxX As Double, ByRef minY As Double, ByRef maxY As Double)
        'liefert die Maximas dieser Polyline
        Dim init As Boolean = False
        minX = 0
        maxX = 0
        minY = 0
        maxY = 0
        Dim ActVertex As AS_Vertex2d
        For i As Integer = 0 To Me._Vertexes.Count - 1
            ActVertex = CType(Me._Vertexes(i), AS_Vertex2d)
            If init = False Then
                minX = ActVertex.X
                minY = ActVertex.Y
                maxX = ActVertex.X
                maxY = ActVertex.Y
                init = True
            Else
                minX = Math.Min(ActVertex.X, minX)
                minY = Math.Min(ActVertex.Y, minY)
                maxX = Math.Max(ActVertex.X, maxX)
                maxY = Math.Max(ActVertex.Y, maxY)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Walks the vertices as a ring and cuts the outline at the vertical line x = pX, returning in
    ''' TeilPolyline the closed piece on one side: x smaller than pX when pKleinerX is set, larger
    ''' otherwise, each side beyond IdentischToleranz. It first collects one connected run of
    ''' vertices on that side, then replaces the run's ends with the points where its first and last
    ''' non-vertical segments meet the cut line. Returns False for fewer than three vertices, a run
    ''' shorter than two entries, or an end segment that does not meet the line.
    ''' </summary>
    Public Function GetTeilPolyline(ByVal pX As Double, ByVal pKleinerX As Boolean, ByRef TeilPolyline As AS_Polyline) As Boolean
        TeilPolyline = New AS_Polyline(True)
        Dim ArrayList As New ArrayList
        Dim StartIndex As Integer
        Dim inBereich As Boolean
        Dim LastVertex As AS_Vertex2d
        Dim ActVertex As AS_Vertex2d
        Dim inBereichGestartet As Boolean
        If Me._Vertexes.Count > 2 Then
            LastVertex = Nothing
            ActVertex = Nothing
            inBereich = False
            inBereichGestartet = False
            LastVertex = CType(Me._Vertexes.Item(Me._Vertexes.Count - 1), AS_Vertex2d)
            StartIndex = -1
            ' The index walks the list as a ring for up to 2*Count+1 steps, which is enough to see
            ' a whole run even when it wraps past the end of the list.
            For i As Integer = 0 To Me._Vertexes.Count * 2
                If StartIndex > (Me._Vertexes.Count - 2) Then
                    StartIndex = 0
                Else
                    StartIndex += 1
                End If
                ActVertex = CType(Me._Vertexes.Item(StartIndex), AS_Vertex2d)
                ' A run may only start after a vertex off the wanted side has been seen, so a run
                ' that reaches index 0 from the end of the list is not cut short. When the run
                ' starts, the vertex before it is stored too, because its segment is the one that
                ' enters the wanted side.
                If inBereich = False Then
                    'linke grenze finden, alle umsonstvorhergehedenvertexes rausschmeisen
                    If ((ActVertex.X < pX - AS_Static.IdentischToleranz) And pKleinerX = True) OrElse ((ActVertex.X > pX + AS_Static.IdentischToleranz) AndAlso pKleinerX = False) Then
                        If inBereichGestartet Then
                            inBereich = True
                            ArrayList.Add(LastVertex)
                            ArrayList.Add(ActVertex)
                        End If
                    Else
                        'Erst wenn der "in der Bereich" mindestens einmal false wurde, kann linke grenze gezogen werden
                        inBereichGestartet = True
                    End If
                Else
                    If ((ActVertex.X < pX - AS_Static.IdentischToleranz) And pKleinerX = True) OrElse ((ActVertex.X > pX + AS_Static.IdentischToleranz) AndAlso pKleinerX = False) Then
                        ArrayList.Add(ActVertex)
                    Else
                        ' The first vertex back on the other side ends the run and is not stored;
                        ' the segment of the last stored vertex is the one that leaves the wanted
                        ' side.
                        Exit For
                    End If
                End If
                LastVertex = ActVertex
            Next
            'ab hier die lokale DrehpolylIne beschreiben
            '-------------------------------------------------------------
            If ArrayList.Count < 2 Then Return False
            Dim P0 As New AS_Point2d(0, 0)
            Dim P1 As New AS_Point2d(0, 0)
            Dim P1Index As Integer = -1
            Dim P2Index As Integer
            ' Only the first stored segment that is not nearly vertical is tried; if its meeting
            ' with x = pX fails, the method gives up rather than trying later segments. The
            ' backward search for the exit segment below works the same way.
            For i As Integer = 0 To ArrayList.Count - 1
                ActVertex = CType(ArrayList(i), AS_Vertex2d)
                If Math.Abs(ActVertex.NvX) > AS_Static.ParallelToleranz Then
                    If Mathe.KreuzungsPunkt2d(New AS_Point2d(ActVertex.X, ActVertex.Y), New AS_Vector2d(ActVertex.NvX, ActVertex.NvY), New AS_Point2d(pX, 0), New AS_Vector2d(0, 1), P0) Then
                        P1Index = i
                    End If
                    Exit For
                End If
            Next
            If P1Index < 0 Then Return False
            P2Index = -1
            For i As Integer = ArrayList.Count - 1 To 0 Step -1
                ActVertex = CType(ArrayList(i), AS_Vertex2d)
                If Math.Abs(ActVertex.NvX) > AS_Static.ParallelToleranz Then
                    If Mathe.KreuzungsPunkt2d(New AS_Point2d(ActVertex.X, ActVertex.Y), New AS_Vector2d(ActVertex.NvX, ActVertex.NvY), New AS_Point2d(pX, 0), New AS_Vector2d(0, 1), P1) Then
                        P2Index = i
                    End If
                    Exit For
                End If
            Next
            If P2Index < 0 Then Return False
            ' Example: square (0,0),(2,0),(2,2),(0,2), pX = 1, pKleinerX False: the run is
            ' (0,0),(2,0),(2,2); the entry segment meets x = 1 at (1,0) and the exit segment from
            ' (2,2) meets it at (1,2), so the result is (1,0),(2,0),(2,2),(1,2), closed.
            TeilPolyline.Add(New AS_Vertex2d(P0.X, P0.Y))
            ' The vertices after the entry segment, up to the start of the exit segment, are added
            ' as clones of the stored vertices.
            For i As Integer = P1Index + 1 To P2Index
                ActVertex = CType(ArrayList(i), AS_Vertex2d)
                TeilPolyline.Add(ActVertex.Clone())
            Next
            TeilPolyline.Add(New AS_Vertex2d(P1.X, P1.Y))
            TeilPolyline.Close()
            '-------------------------------------------------------------
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True when the segment from startpunkt to endpunkt runs along an edge: the start
    ''' point must lie within pToleranz of the edge line, the segment direction may differ from the
    ''' edge by less than ParallelToleranz, and its projection onto the edge must overlap the edge
    ''' by more than half the segment length. Each vertex is tested with its own stored direction
    ''' and length.
    ''' </summary>
    Public Function GetIsAufRand(ByVal startpunkt As AS_Point2d, ByVal endpunkt As AS_Point2d, ByVal pToleranz As Double) As Boolean
        'liefert True, wenn die angegebene Strecke anteilig linear auf der Polyline 
        'liegt. (bei Pocketing unnötige Operationen zu überspringen)
        Dim normAbstand As Double = 0      'normabstand der Linie zu dem aktuellen Vertex
        Dim ActVertex As AS_Vertex2d
        Dim LinienVectorX As Double = 0
        Dim LinienVectorY As Double = 0
        Dim LinienLange As Double = 0
        Dim LengthMin As Double = 0
        Dim LengthMax As Double = 0
        Dim LinienUeberlappung As Double = 0
        If Mathe.VektorLaengs2d(startpunkt, endpunkt, LinienVectorX, LinienVectorY) = False Then Return False

        For Each ActVertex In Me._Vertexes
            'Liegt die Strecke anteilig auf der Linie ?
            normAbstand = (startpunkt.X - ActVertex.X) * ActVertex.NvY + (startpunkt.Y - ActVertex.Y) * -ActVertex.NvX
            ' normAbstand is the distance of the start point from the edge line along the
            ' right-hand normal (NvY, -NvX); the same projection applied to the segment direction
            ' gives its sideways part, which is near zero only for parallel or opposite
            ' directions.
            If Math.Abs(normAbstand) < pToleranz Then
                'es gibt einen Abstand
                'sind die Richtungsschwankungen minimal ?
                LinienLange = LinienVectorX * ActVertex.NvY + LinienVectorY * -ActVertex.NvX
                If Math.Abs(LinienLange) < AS_Static.ParallelToleranz Then
                    'es gibt keine Abweichung von der Richtung der dieser Polyline
                    '-------------------------------------------------------------
                    'jetzt die Liniengrenzen der Polyline in projizieren und Überlappungen messen 
                    LengthMin = (startpunkt.X - ActVertex.X) * ActVertex.NvX + (startpunkt.Y - ActVertex.Y) * ActVertex.NvY
                    LengthMax = (endpunkt.X - ActVertex.X) * ActVertex.NvX + (endpunkt.Y - ActVertex.Y) * ActVertex.NvY
                    ' LengthMin and LengthMax are the positions of the segment ends along the
                    ' edge, compared with the edge interval 0..Laenge; the overlap must then
                    ' exceed half the segment length, so for a segment of length 6 it must exceed
                    ' 3.
                    LinienUeberlappung = Mathe.StreckenUeberlappung(0, ActVertex.Laenge, LengthMin, LengthMax)
                    If LinienUeberlappung > Mathe.Distance(startpunkt.X, startpunkt.Y, endpunkt.X, endpunkt.Y) / 2.0 Then
                        'Es gibt eine Linienüberlappung und jetzt ?
                        'den Ablauf unterbrechen, als werte treffer speichern und auf testfahrt oder dummy fahrt trimmen
                        Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Gives every vertex the same Offset, so CreateParallele produces an offset curve of constant
    ''' distance.
    ''' </summary>
    Public Sub SetOffset(ByVal pOffset As Double)
        For Each v As AS_Vertex2d In Me._Vertexes
            v.Offset = pOffset
        Next
    End Sub
    ''' <summary>
    ''' Creates in pPolyline a copy with the vertices in reverse order. Building it through Add
    ''' recomputes directions, lengths and corner vectors for the new order, but Kenn and Offset are
    ''' not copied. Returns True only when the source is closed, after closing the copy; for an open
    ''' source the copy is still built and the function returns False.
    ''' </summary>
    Public Function CreateReversed(ByRef pPolyline As AS_Polyline) As Boolean
        pPolyline = New AS_Polyline
        Dim T As AS_Vertex2d
        For i As Integer = Me._Vertexes.Count - 1 To 0 Step -1
            T = CType(Me._Vertexes.Item(i), AS_Vertex2d)
            pPolyline.Add(New AS_Vertex2d(T.X, T.Y))
        Next
        If Me._IsClosed Then
            pPolyline.Close()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Same as CreateReversed, but keeps the original vertex order.
    ''' </summary>
    Public Function Cone(ByRef pPolyline As AS_Polyline) As Boolean
        pPolyline = New AS_Polyline
        Dim T As AS_Vertex2d
        For i As Integer = 0 To Me._Vertexes.Count - 1
            T = CType(Me._Vertexes.Item(i), AS_Vertex2d)
            pPolyline.Add(New AS_Vertex2d(T.X, T.Y))
        Next
        If Me._IsClosed Then
            pPolyline.Close()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Scales every coordinate by its factor and then shifts it, so x becomes pFactorX*x +
    ''' pOffsetX. A pure shift leaves directions and lengths unchanged, so the segment data is only
    ''' rebuilt when a factor differs from 1; for example, factor 2 doubles each segment length, so
    ''' UpdateVektoren runs.
    ''' </summary>
    Public Sub Move(ByVal pOffsetX As Double, ByVal pOffsetY As Double, ByVal pFactorX As Double, ByVal pFactorY As Double)
        'Verschiebt X und Y und streckt und punktur
        For Each V As AS_Vertex2d In Me._Vertexes
            V.X = pFactorX * V.X + pOffsetX
            V.Y = pFactorY * V.Y + pOffsetY
        Next
        If Math.Abs(pFactorX - 1) > AS_Static.IdentischToleranz Or Math.Abs(pFactorY - 1) > AS_Static.IdentischToleranz Then
            UpdateVektoren()
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds all segment data from the current coordinates by adding copies to a temporary
    ''' polyline and taking over its vertices. Consecutive duplicate points are dropped on the way,
    ''' and the new vertices do not carry over Kenn or Offset.
    ''' </summary>
    Public Sub UpdateVektoren()
        'Die Vektoren in den Polylinevertexen aktualisieren
        Dim TF As AS_Polyline = New AS_Polyline
        For Each V1 As AS_Vertex2d In Me._Vertexes
            TF.Add(New AS_Vertex2d(V1.X, V1.Y))
        Next
        If Me._IsClosed Then TF.Close()
        Me._Vertexes.Clear()
        For i As Integer = 0 To TF.Count - 1
            Dim TT As AS_Vertex2d = CType(TF.Vertex(i), AS_Vertex2d)
            Me._Vertexes.Add(TT)
        Next
    End Sub
    ''' <summary>
    ''' Finds the point at arc length pCurrentLenght from the start and returns its coordinates, the
    ''' index of the segment used and a blended corner vector. Lengths below zero or beyond the
    ''' total are extrapolated along the first or last segment. Returns False and leaves all outputs
    ''' unchanged when the total length is not above IdentischToleranz.
    ''' </summary>
    Public Function GetByLenght(ByVal pCurrentLenght As Double, ByRef pX As Double, ByRef pY As Double, ByRef pCurrentIndex As Integer, ByRef pParallelX As Double, ByRef pParallelY As Double) As Boolean
        Dim RetValue As Boolean = False
        Dim lastLength As Double = 0        'Die Länge bis zum vorherigen Vertex
        Dim AVertex As AS_Vertex2d
        If Me._Lenght > AS_Static.IdentischToleranz Then
            Dim nextLength As Double = 0      'die Länge des nächstfolgenden Vertex´s
            Dim length As Double = 0          'die Länge des Vertex´s
            If pCurrentLenght < 0 Then
                pCurrentIndex = 0
            ElseIf pCurrentLenght > Me._Lenght Then
                pCurrentIndex = Me._Vertexes.Count - 2
            Else
                ' The start index is estimated from the length ratio and then corrected by walking
                ' back or forward over CurrentLaenge. Example: total 10, six vertices, length 7:
                ' CInt(7/10*4) = CInt(2.8) = 3, and the walk then moves to the segment whose start
                ' length lies just below 7.
                pCurrentIndex = Math.Min(Me._Vertexes.Count - 2, Math.Max(0, CInt(pCurrentLenght / Me._Lenght * (Me._Vertexes.Count - 2))))
                AVertex = CType(Me._Vertexes.Item(pCurrentIndex), AS_Vertex2d)
                lastLength = AVertex.CurrentLaenge
                If lastLength > pCurrentLenght Then
                    For i As Integer = pCurrentIndex - 1 To 0 Step -1
                        AVertex = CType(Me._Vertexes.Item(i), AS_Vertex2d)
                        nextLength = AVertex.CurrentLaenge
                        If nextLength < pCurrentLenght Then
                            pCurrentIndex = i
                            Exit For
                        Else
                            pCurrentIndex = i
                        End If
                    Next
                Else
                    For i As Integer = pCurrentIndex + 1 To Me._Vertexes.Count - 2
                        AVertex = CType(Me._Vertexes.Item(i), AS_Vertex2d)
                        nextLength = AVertex.CurrentLaenge
                        If nextLength > pCurrentLenght Then Exit For
                        pCurrentIndex = i
                    Next
                End If
            End If

            AVertex = CType(Me._Vertexes.Item(pCurrentIndex), AS_Vertex2d)
            lastLength = AVertex.CurrentLaenge
            ' resLength is the distance from the segment start; for lengths outside the polyline
            ' it is negative or longer than the segment, which produces the extrapolated point.
            Dim resLength As Double = pCurrentLenght - lastLength
            pX = AVertex.X + resLength * AVertex.NvX
            pY = AVertex.Y + resLength * AVertex.NvY
            pParallelX = AVertex.ParallelX
            pParallelY = AVertex.ParallelY
            ' Inside a segment the corner vector is turned step by step from the start vertex's
            ' vector to the end vertex's vector: olla is the fraction of the segment covered, the
            ' angle between the two vectors is scaled by olla, and the start vector is rotated by
            ' that part. Example: halfway along a segment whose end vectors are 90 degrees apart,
            ' the result is the start vector turned by 45 degrees, with its length kept. Near the
            ' segment end the end vector is taken directly.
            If resLength > AS_Static.IdentischToleranz AndAlso pCurrentIndex < Me._Vertexes.Count - 1 Then
                Dim AVertex2 As AS_Vertex2d = CType(Me._Vertexes(pCurrentIndex + 1), AS_Vertex2d)
                If AVertex2.CurrentLaenge > lastLength + AS_Static.IdentischToleranz Then
                    Dim olla As Double = resLength / (AVertex2.CurrentLaenge - lastLength)
                    If olla > 1 - AS_Static.IdentischToleranz Then
                        pParallelX = AVertex2.ParallelX
                        pParallelY = AVertex2.ParallelY
                    Else
                        ' Projecting the second vector onto the first vector and onto its left
                        ' perpendicular gives coordinates whose angle is the turn between them;
                        ' only that angle is used, so the lengths of the vectors do not matter.
                        Dim prevX As Double = Mathe.TransformBy(New AS_Point2d(0, 0), New AS_Vector2d(AVertex.ParallelX, AVertex.ParallelY), New AS_Point2d(AVertex2.ParallelX, AVertex2.ParallelY))
                        Dim prevY As Double = Mathe.TransformBy(New AS_Point2d(0, 0), New AS_Vector2d(-AVertex.ParallelY, AVertex.ParallelX), New AS_Point2d(AVertex2.ParallelX, AVertex2.ParallelY))
                        Dim Alpha As Double = Mathe.GetAngle(0, 0, prevX, prevY)
                        Dim gAlpha As Double = Alpha * olla
                        prevX = Mathe.Cos(gAlpha)
                        prevY = Mathe.Sin(gAlpha)
                        Dim vektor As New AS_Vector2d(((prevX * AVertex.ParallelX) + (prevY * -AVertex.ParallelY)), ((prevX * AVertex.ParallelY) + (prevY * AVertex.ParallelX)))
                        pParallelX = vektor.X
                        pParallelY = vektor.Y
                    End If
                End If
            End If
            RetValue = True
        End If
        Return RetValue
    End Function

    ''' <summary>
    ''' Extends an open polyline at both ends by moving its end points along the end segments;
    ''' negative values shorten it. The start vertex moves back along the first direction by StartL,
    ''' and every later vertex's CurrentLaenge grows by the same amount, so lengths measured from
    ''' the start stay consistent. Example: StartL 2, with the first segment starting at (0,0)
    ''' towards +X, moves the start to (-2,0) and adds 2 to the total length.
    ''' </summary>
    Public Sub Trim(ByVal StartL As Double, ByRef EndL As Double)
        If Me._IsClosed = False AndAlso Me._Vertexes.Count > 1 Then
            Dim PV As AS_Vertex2d
            If Math.Abs(StartL) > AS_Static.IdentischToleranz Then
                'Anfang
                PV = CType(Me._Vertexes.Item(0), AS_Vertex2d)
                PV.X -= StartL * PV.NvX
                PV.Y -= StartL * PV.NvY
                PV.Laenge += StartL
                For i As Integer = 1 To Me._Vertexes.Count - 1
                    PV = CType(Me._Vertexes.Item(i), AS_Vertex2d)
                    PV.CurrentLaenge += StartL
                Next
                Me._Lenght += StartL
            End If
            If Math.Abs(EndL) > AS_Static.IdentischToleranz Then
                'Ende
                PV = CType(Me._Vertexes.Item(Me._Vertexes.Count - 1), AS_Vertex2d)
                ' The end point moves along the direction of the last segment, which is stored on
                ' the second to last vertex, and that segment's length grows by EndL.
                PV.X += EndL * Me._Vertexes.Item(Me._Vertexes.Count - 2).nvX
                PV.Y += EndL * Me._Vertexes.Item(Me._Vertexes.Count - 2).nvY
                Me._Vertexes.Item(Me._Vertexes.Count - 2).Laenge += EndL
                Me._Lenght += EndL
            End If
        End If
    End Sub
    ''' <summary>
    ''' For each length value in pLenghtValues, builds an AS_FraesSpitze2d from three points on the
    ''' polyline: half a cutter width before the value, at the value and half a width after it.
    ''' Values are read by index from the sorted list and are expected to increase, because the
    ''' segment scans only move forward. Only open polylines with a length and cutter width above
    ''' IdentischToleranz and at least one value produce results.
    ''' </summary>
    Public Function GetFraesSpitzen(ByVal pLenghtValues As SortedList, ByVal pFraeserBreite As Double) As ArrayList
        'erstellt die Frässpitzen innerhalb der List
        Dim i As Integer = 0                        'Index des gelesenen Sortlistenvarrays
        Dim gLen As Double                          'tmp Wert
        Dim prevLen As Double                       'tmp wert
        Dim punktErzeugt As Boolean = False         'Tmp flag
        Dim vertexPrev As AS_Vertex2d               'tmp Vertex
        Dim vertex As AS_Vertex2d                   'tmp vertex
        Dim gP As AS_Point2d                        'tmp punkt
        Dim prevP As AS_Point2d                     'tmp punkt
        Dim nextP As AS_Point2d                     'tmp punkt
        Dim tmpL As Double                          'tmp wert
        Dim nextL As Double                         'nächster Stützpunkt
        Dim Spitze As AS_FraesSpitze2d              'tmp Spitze
        Dim RetValue As New ArrayList               'als Ergebnis geliefert
        If Me._Lenght > AS_Static.IdentischToleranz AndAlso Me._IsClosed = False AndAlso pLenghtValues.Values.Count > 0 AndAlso pFraeserBreite > AS_Static.IdentischToleranz Then
            'es lohnt sich erst gar nicht den Fräer aufzusetzen wenn das Loch weniger als die Breite der Polyline aufweist
            'nicht für Geschlossene....
            i = 0
            gLen = pLenghtValues.GetByIndex(i)
            ' Example: a value of 10 with width 4 asks for the points at lengths 8, 10 and 12.
            prevLen = gLen - pFraeserBreite / 2
            nextL = gLen + pFraeserBreite / 2
            punktErzeugt = False
            'Suchen der nächsten erreichten LenghtPoints--------------------------------
            For pI As Integer = 0 To Me._Vertexes.Count - 2
                vertexPrev = CType(Me._Vertexes(pI), AS_Vertex2d)
                For mi As Integer = i To pLenghtValues.Count - 1
                    'Ausschnitt zu klein oder genau -------------------------------------
                    'so bald der erste punkt übertroffen wird, muß die Fräserpositon kalkuliert werden 
                    If vertexPrev.CurrentLaenge + vertexPrev.Laenge > prevLen Or pI = Me._Vertexes.Count - 2 Then
                        tmpL = prevLen - vertexPrev.CurrentLaenge
                        prevP = New AS_Point2d(vertexPrev.X + tmpL * vertexPrev.NvX, vertexPrev.Y + tmpL * vertexPrev.NvY)

                        'Überprüfe die anderen 2 Punkte
                        For nI As Integer = pI To Me._Vertexes.Count - 2
                            vertex = CType(Me._Vertexes(nI), AS_Vertex2d)
                            If vertex.CurrentLaenge + vertex.Laenge > gLen Or nI = Me._Vertexes.Count - 2 Then
                                tmpL = gLen - vertex.CurrentLaenge
                                gP = New AS_Point2d(vertex.X + tmpL * vertex.NvX, vertex.Y + tmpL * vertex.NvY)
                                'finde den letzten TemplateCenter
                                For lI As Integer = nI To Me._Vertexes.Count - 2
                                    vertex = CType(Me._Vertexes(lI), AS_Vertex2d)
                                    If vertex.CurrentLaenge + vertex.Laenge > nextL Or lI = Me._Vertexes.Count - 2 Then
                                        tmpL = nextL - vertex.CurrentLaenge
                                        nextP = New AS_Point2d(vertex.X + tmpL * vertex.NvX, vertex.Y + tmpL * vertex.NvY)
                                        'die lI passe zum Loch --> Fräer erzeugen 
                                        '.....................................
                                        Spitze = New AS_FraesSpitze2d(prevP, gP, nextP)
                                        RetValue.Add(Spitze)
                                        '.....................................
                                        'weitergehen und das nächste loch kontrollieren
                                        punktErzeugt = True
                                        ' After a tip is made, the next value's three lengths are
                                        ' loaded, and the nested loops unwind through punktErzeugt
                                        ' back to the value loop, which tests the next value
                                        ' against the same start segment.
                                        i += 1
                                        If i > pLenghtValues.Count - 1 Then
                                            Exit For              'Werte alle abgearbeitet
                                        Else
                                            gLen = pLenghtValues.GetByIndex(i)
                                            prevLen = gLen - pFraeserBreite / 2
                                            nextL = gLen + pFraeserBreite / 2
                                        End If
                                        Exit For            'weiter mit dem nächsten zu kalkulierenden Loch
                                    End If
                                Next
                            End If
                            If punktErzeugt Then Exit For
                        Next
                    Else
                        Exit For
                    End If
                    punktErzeugt = False
                Next
                ' Stops scanning segments once every value has been used.
                If i > pLenghtValues.Count - 1 Then Exit For
            Next
        End If
        Return RetValue
    End Function

    ''' <summary>
    ''' erstellt eine Liste mit allen Lochmittelpunkten der pLenghtValues `s
    ''' </summary>
    ''' <param name="pLenghtValues">!!!sortierte!!! Längenliste</param>
    ''' <returns>ArrayList mit den Punkten</returns>
    Public Function GetFraesPoints(ByVal pLenghtValues As SortedList) As ArrayList
        ' Uses the same forward scan as GetFraesSpitzen, placing one point at each length.
        ' Example: polyline (0,0),(10,0),(10,10) with values 5 and 15: the first segment ends at
        ' 10 > 5 and gives (5,0); 15 lies beyond it, so the scan moves on to the last segment,
        ' which gives (10,5).
        Dim RetValue As New ArrayList               'als Ergebnis geliefert
        Dim i As Integer = 0                        'Index des gelesenen Sortlistenvarrays
        Dim gLen As Double                          'tmp Wert
        Dim vertexPrev As AS_Vertex2d               'tmp Vertex
        Dim gP As AS_Point2d                        'tmp punkt
        Dim tmpL As Double                          'tmp wert
        Dim punktErzeugt As Boolean = False         'Tmp flag
        'ignoriere geschlossene Polylinien
        If Me._Lenght > AS_Static.IdentischToleranz AndAlso Me._IsClosed = False AndAlso pLenghtValues.Values.Count > 0 Then
            'Suchen der nächsten erreichten LenghtPoints--------------------------------
            i = 0
            gLen = pLenghtValues.GetByIndex(i)
            punktErzeugt = False
            For pI As Integer = 0 To Me._Vertexes.Count - 2
                vertexPrev = CType(Me._Vertexes(pI), AS_Vertex2d)
                punktErzeugt = False
                For mi As Integer = i To pLenghtValues.Count - 1
                    'Ausschnitt zu klein oder genau -------------------------------------
                    'so bald der erste punkt übertroffen wird, muß die Fräserpositon kalkuliert werden 
                    'die auf der Linie liegenden Punkte herausfinden
                    If vertexPrev.CurrentLaenge + vertexPrev.Laenge > gLen Or pI = Me._Vertexes.Count - 2 Then
                        tmpL = gLen - vertexPrev.CurrentLaenge
                        gP = New AS_Point2d(vertexPrev.X + tmpL * vertexPrev.NvX, vertexPrev.Y + tmpL * vertexPrev.NvY)
                        RetValue.Add(gP)
                        punktErzeugt = True
                        i += 1
                        If i > pLenghtValues.Count - 1 Then Exit For              'Werte alle abgearbeitet
                        gLen = pLenghtValues.GetByIndex(i)
                    Else
                        'pi läuft nicht zum Zuge
                        Exit For
                    End If
                Next
                If i > pLenghtValues.Count - 1 Then Exit For
            Next
        End If
        Return RetValue
    End Function
    ''' <summary>
    ''' liefert den maximalabstand, der auf einer Strecke zwischen einem Punkt Pocket und der Polyline addiert werden kann 
    ''' </summary>
    ''' <param name="pPoint">der Punkt</param>
    ''' <param name="pVektor">der Vektor</param>
    ''' <param name="pFraeserBreite">die Fräserbreite</param>
    ''' <param name="pMaxDistance">Maxwert der Überschreitung</param>
    ''' <returns>true, falls NIcht unbegrenzt</returns>
    Public Function GetMaxDistance(ByVal pPoint As AS_Point2d, ByVal pVektor As AS_Vector2d, ByVal pFraeserBreite As Double, ByRef pMaxDistance As Double) As Boolean
        'liefert den maximalabstand, der auf einer Strecke zwischen einem Punkt Pocket und der Polyline addiert werden kann
        Dim Schnitt As AS_Point2d
        ' Follows a tool of width pFraeserBreite from pPoint along pVektor. Two limit lines run
        ' parallel to pVektor, half the width to either side, and for each the first segment in
        ' list order that it crosses gives the distance of the crossing along pVektor. The result
        ' is the larger of the two, raised by any vertex between the two crossed segments that
        ' lies further along. Only segments 0..Count-2 are checked. Returns False with
        ' pMaxDistance 0 when a limit line crosses no segment.
        Dim distance As Double
        Dim index1 As Integer = -1
        Dim index2 As Integer = -1
        pMaxDistance = 0
        Dim maxDistance1 As Double
        Dim maxDistance2 As Double
        Dim limLine As AS_Vertex2d = New AS_Vertex2d
        ' LimP1 lies to the left of pVektor and LimP2 to the right, each half the width away from
        ' pPoint.
        Dim LimP1 As New AS_Point2d(pPoint.X + pFraeserBreite / 2 * -pVektor.Y, pPoint.Y + pFraeserBreite / 2 * pVektor.X)
        Dim LimP2 As New AS_Point2d(pPoint.X + pFraeserBreite / 2 * pVektor.Y, pPoint.Y + pFraeserBreite / 2 * -pVektor.X)
        maxDistance1 = 0
        maxDistance2 = 0
        Schnitt = New AS_Point2d
        distance = 0
        For i As Integer = 0 To Me._Vertexes.Count - 2
            limLine = CType(Me._Vertexes(i), AS_Vertex2d)
            If index1 = -1 Then
                If Mathe.KreuzungsPunkt2d(LimP1, pVektor, New AS_Point2d(limLine.X, limLine.Y), New AS_Vector2d(limLine.NvX, limLine.NvY), Schnitt) Then
                    distance = Mathe.TransformBy(New AS_Point2d(limLine.X, limLine.Y), New AS_Vector2d(limLine.NvX, limLine.NvY), Schnitt)
                    If distance > -AS_Static.IdentischToleranz AndAlso distance < limLine.Laenge + AS_Static.IdentischToleranz Then
                        'Schnitt gefunden -------------------------------------------------------------
                        index1 = i
                        'Berechnung der Schnittlage --------------------------------------------------
                        maxDistance1 = Mathe.TransformBy(pPoint, pVektor, Schnitt)
                        ' Once both limit lines have a crossing, the search jumps out of the loop,
                        ' and later segments are not looked at.
                        If index2 > -1 Then GoTo Ergebnis
                    End If
                End If
            End If
            If index2 = -1 Then
                If Mathe.KreuzungsPunkt2d(LimP2, pVektor, New AS_Point2d(limLine.X, limLine.Y), New AS_Vector2d(limLine.NvX, limLine.NvY), Schnitt) Then
                    distance = Mathe.TransformBy(New AS_Point2d(limLine.X, limLine.Y), New AS_Vector2d(limLine.NvX, limLine.NvY), Schnitt)
                    If distance > -AS_Static.IdentischToleranz AndAlso distance < limLine.Laenge + AS_Static.IdentischToleranz Then
                        'Schnitt gefunden -------------------------------------------------------------
                        index2 = i
                        'Berechnung der Schnittlage --------------------------------------------------
                        maxDistance2 = Mathe.TransformBy(pPoint, pVektor, Schnitt)
                        If index1 > -1 Then GoTo Ergebnis
                    End If
                End If
            End If
        Next
Ergebnis:
        If index1 = -1 Or index2 = -1 Then Return False
        pMaxDistance = Math.Max(maxDistance1, maxDistance2)
        ' Example: crossings on segments 2 and 5 check vertices 3, 4 and 5, each measured along
        ' pVektor from pPoint, and keep the largest distance found.
        If index1 <> index2 Then
            If index1 > index2 Then
                'das Aufsteigende tauschen
                Call Mathe.Swap(index1, index2)
            End If
            For i As Integer = index1 + 1 To index2
                limLine = CType(Me._Vertexes(i), AS_Vertex2d)
                maxDistance2 = Mathe.TransformBy(pPoint, pVektor, New AS_Point2d(limLine.X, limLine.Y))
                pMaxDistance = Math.Max(pMaxDistance, maxDistance2)
            Next
        End If

        Return True
    End Function
    ''' <summary>
    ''' Returns True when the point lies within Toleranz of an edge, using the same band test as
    ''' PunktInnerhalb. An open polyline checks segments 0..Count-2, a closed one also the closing
    ''' segment. A tolerance not above MatheToleranz always gives False.
    ''' </summary>
    Public Function PunktIsAufLinie(ByVal Point2d As AS_Point2d, ByVal Toleranz As Double) As Boolean
        'Überprüft ob ein Punkt Point2d auf denn Kanten liegt
        '(dabei wird im offenem fall der letzte Punkt ignoriert.
        Dim vP As Double
        Dim lP As Double
        Dim ActVertex As AS_Vertex2d
        Dim ende As Integer
        'Falls nur ein Punkt oder kein Punkt läuft auch nichts
        If Me._Vertexes.Count < 2 Then Return False
        'Überprüfen ob Toleranz eingehalten werden muß
        If Toleranz > AS_Static.MatheToleranz Then
            ende = Me._Vertexes.Count - 2
            If Me._IsClosed = True Then ende = Me._Vertexes.Count - 1
            For i As Integer = 0 To ende
                ActVertex = CType(Me._Vertexes(i), AS_Vertex2d)
                vP = (Point2d.X - ActVertex.X) * -ActVertex.NvY + (Point2d.Y - ActVertex.Y) * ActVertex.NvX
                If Math.Abs(vP) < Toleranz Then
                    'in Vektorrichtung Überpüpfung
                    lP = (Point2d.X - ActVertex.X) * ActVertex.NvX + (Point2d.Y - ActVertex.Y) * ActVertex.NvY
                    If lP > -Toleranz AndAlso lP < ActVertex.Laenge + Toleranz Then Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' liefert true, wenn die Polyline eine Polylinie vollkommen überlappt, wobei kein 
    ''' Kantenpunkt direct auf der Taschengrenze liegen darf
    ''' 
    ''' --> spezielle Anfrage zum Ablösen der Randpolylinie als ParallelPolyline
    ''' </summary>
    ''' <param name="pThatPolyLinie">Polylinie</param>
    ''' <param name="pToleranz">PV Toleranz die Kein Punkt übeschreiten darf</param>
    Public Function Overlaps(ByVal pThatPolyLinie As AS_Polyline, ByVal pToleranz As Double) As Boolean
        ' Returns True as soon as one vertex of this polyline lies inside pThatPolyLinie and
        ' farther than pToleranz from its edges. PunktInnerhalb alone also accepts points in the
        ' edge band, so the PunktIsAufLinie check rules those out. An empty vertex list gives
        ' False.
        Dim ActVertex As AS_Vertex2d
        For i As Integer = 0 To Me._Vertexes.Count - 1
            ActVertex = CType(Me._Vertexes.Item(i), AS_Vertex2d)
            If pThatPolyLinie.PunktInnerhalb(New AS_Point2d(ActVertex.X, ActVertex.Y), pToleranz) Then
                If pThatPolyLinie.PunktIsAufLinie(New AS_Point2d(ActVertex.X, ActVertex.Y), pToleranz) = False Then Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' For an open polyline with at least two vertices, returns the first point and the direction
    ''' of the first segment; otherwise it returns False and leaves the outputs unchanged.
    ''' </summary>
    Public Function GetStartPoint(ByRef X As Double, ByRef Y As Double, ByRef nvX As Double, ByRef nvY As Double) As Boolean
        If Me._IsClosed = False AndAlso Me._Vertexes.Count > 1 Then
            Dim V As AS_Vertex2d = CType(Me._Vertexes.Item(0), AS_Vertex2d)
            X = V.X
            Y = V.Y
            nvX = V.NvX
            nvY = V.NvY
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' The end direction comes from the second to last vertex, which holds the direction of the
    ''' last segment.
    ''' </summary>
    Public Function GetEndPoint(ByRef X As Double, ByRef Y As Double, ByRef nvX As Double, ByRef nvY As Double) As Boolean
        If Me._IsClosed = False AndAlso Me._Vertexes.Count > 1 Then
            Dim V As AS_Vertex2d = CType(Me._Vertexes.Item(Me._Vertexes.Count - 1), AS_Vertex2d)
            Dim prevVex As AS_Vertex2d = CType(Me._Vertexes.Item(Me._Vertexes.Count - 2), AS_Vertex2d)
            X = V.X
            Y = V.Y
            nvX = prevVex.NvX
            nvY = prevVex.NvY
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns True when an open polyline ends where it starts and arrives in the same direction as
    ''' it leaves, so the two ends join without a corner.
    ''' </summary>
    Public Function EndsMeetInLine() As Boolean
        Dim X1 As Double = 0
        Dim Y1 As Double = 0
        Dim X2 As Double = 0
        Dim Y2 As Double = 0
        Dim nx1 As Double = 0
        Dim ny1 As Double = 0
        Dim nx2 As Double = 0
        Dim ny2 As Double = 0
        If Me.GetStartPoint(X1, Y1, nx1, ny1) AndAlso Me.GetEndPoint(X2, Y2, nx2, ny2) Then
            If Mathe.Distance(X1, Y1, X2, Y2) < AS_Static.IdentischToleranz Then
                If Mathe.IsVektorIdent(New AS_Vector2d(nx1, ny1), New AS_Vector2d(nx2, ny2), AS_Static.IdentischToleranz) Then Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the smallest distance from the point to the segments, measured by
    ''' Mathe.DistancePointToLine with each segment's start, direction and length; the closing
    ''' segment counts only for closed polylines. When no segment is checked, 0 is returned.
    ''' </summary>
    Public Function GetMinDistance(ByVal pPoint As AS_Point2d) As Double
        'liefert den Kleinsten abstand des Punktes zu dieser Polyline
        Dim V As Double = 0
        Dim endIndex As Integer
        Dim m As Double = 0
        Dim Vtx As AS_Vertex2d
        endIndex = Me._Vertexes.Count - 2
        If Me._IsClosed Then endIndex = Me._Vertexes.Count - 1
        For i As Integer = 0 To endIndex
            Vtx = CType(Me._Vertexes.Item(i), AS_Vertex2d)
            V = Mathe.DistancePointToLine(Vtx.X, Vtx.Y, Vtx.NvX, Vtx.NvY, Vtx.Laenge, pPoint.X, pPoint.Y)
            If i = 0 Then
                m = V
            Else
                m = Math.Min(V, m)
            End If
        Next
        Return m
    End Function
    ''' <summary>
    ''' Returns a copy prepared for offsetting by both pOffset_1 and pOffset_2. Where shifting an
    ''' open polyline by either offset would make a middle segment shorter than
    ''' pMinSolutionPointDisatnce, that segment's start vertex is removed and its neighbours are
    ''' joined where their lines meet. Afterwards the first and last vertices are pushed outwards
    ''' along their segments until the shifted end segments keep that minimum length. Closed
    ''' polylines, and open ones with at most three vertices, come back as plain copies.
    ''' </summary>
    Public Function CloneParallelOffsetOptimised(ByVal pOffset_1 As Double, ByVal pOffset_2 As Double, ByVal pMinSolutionPointDisatnce As Double) As AS_Polyline
        'pOffset_1 = StartOffset, pOffset_2 =Endoffset
        'erwartet eine offene Polyline, haut die immer kürzer werdenden Segmente ab
        'beim mixen benötigt um nicht immer kürzer werdende Segmente zu erzeugen
        Dim res As New AS_Polyline
        Dim tmp As New AS_Polyline
        Dim tmpSol1 As AS_Point2d
        Dim tmpSol2 As AS_Point2d
        Dim pS3 As AS_Point2d
        Me.Clone(tmp)
        If tmp.IsClosed Then
            If tmp.Count > 2 Then
                'immer die geringere Richtung an stelle 1 belassen
                'immer die größere Richtung an stelle 2 belassen
            End If
        Else
            If tmp.Count > 3 Then
                Dim pS1 As New AS_Point2d(0, 0)
                Dim pS2 As New AS_Point2d(0, 0)
                'Alles immer von 0 nach Count machen
                Dim V2 As AS_Vertex2d = CType(tmp.Vertex(0), AS_Vertex2d), V1 As AS_Vertex2d = CType(tmp.Vertex(1), AS_Vertex2d), TV As AS_Vertex2d = Nothing
                ' V2, V1 and TV are three consecutive vertices at cindex-2, cindex-1 and cindex;
                ' the test looks at the middle segment starting at V1.
                Dim cindex As Integer = 2
                For i As Integer = 0 To tmp.Count * 2
                    TV = CType(tmp.Vertex(cindex), AS_Vertex2d)
                    Dim zapIT As Boolean = False
                    If Math.Abs(pOffset_1) > AS_Static.IdentischToleranz Then
                        tmpSol1 = New AS_Point2d(V2.X + pOffset_1 * V2.NvY, V2.Y + pOffset_1 * -V2.NvX)
                        tmpSol2 = New AS_Point2d(V1.X + pOffset_1 * V1.NvY, V1.Y + pOffset_1 * -V1.NvX)
                        pS3 = New AS_Point2d(TV.X + pOffset_1 * TV.NvY, TV.Y + pOffset_1 * -TV.NvX)
                        ' The middle segment is only measured when the shifted lines of the outer
                        ' segments meet. pS1 and pS2 are its shifted start and end corners, and a
                        ' length along V1's direction below the minimum marks it for removal,
                        ' including a negative length where the corners have crossed.
                        If Mathe.KreuzungsPunkt2d(tmpSol1, New AS_Vector2d(V2.NvX, V2.NvY), pS3, New AS_Vector2d(TV.NvX, TV.NvY), pS2) Then
                            If Mathe.KreuzungsPunkt2d(tmpSol1, New AS_Vector2d(V2.NvX, V2.NvY), tmpSol2, New AS_Vector2d(V1.NvX, V1.NvY), pS1) = False Then pS1 = tmpSol2
                            If Mathe.KreuzungsPunkt2d(tmpSol2, New AS_Vector2d(V1.NvX, V1.NvY), pS3, New AS_Vector2d(TV.NvX, TV.NvY), pS2) = False Then pS2 = pS3
                            Dim tmpl As Double = Mathe.TransformBy(pS1, New AS_Vector2d(V1.NvX, V1.NvY), pS2)
                            If tmpl < pMinSolutionPointDisatnce Then zapIT = True
                        End If
                    End If
                    If zapIT = False Then
                        If Math.Abs(pOffset_2) > AS_Static.IdentischToleranz Then
                            tmpSol1 = New AS_Point2d(V2.X + pOffset_2 * V2.NvY, V2.Y + pOffset_2 * -V2.NvX)
                            tmpSol2 = New AS_Point2d(V1.X + pOffset_2 * V1.NvY, V1.Y + pOffset_2 * -V1.NvX)
                            pS3 = New AS_Point2d(TV.X + pOffset_2 * TV.NvY, TV.Y + pOffset_2 * -TV.NvX)
                            If Mathe.KreuzungsPunkt2d(tmpSol1, New AS_Vector2d(V2.NvX, V2.NvY), pS3, New AS_Vector2d(TV.NvX, TV.NvY), pS2) Then
                                If Mathe.KreuzungsPunkt2d(tmpSol1, New AS_Vector2d(V2.NvX, V2.NvY), tmpSol2, New AS_Vector2d(V1.NvX, V1.NvY), pS1) = False Then pS1 = tmpSol2
                                If Mathe.KreuzungsPunkt2d(tmpSol2, New AS_Vector2d(V1.NvX, V1.NvY), pS3, New AS_Vector2d(TV.NvX, TV.NvY), pS2) = False Then pS2 = pS3      'Die Kreuzung im unendlichen bildet
                                Dim tmpl As Double = Mathe.TransformBy(pS1, New AS_Vector2d(V1.NvX, V1.NvY), pS2)
                                If tmpl < pMinSolutionPointDisatnce Then zapIT = True
                            End If
                        End If
                    End If
                    ' To remove it, TV is moved to where the unshifted lines of V2's and TV's
                    ' segments meet, V1 is deleted, and the window steps back so the new corner is
                    ' checked against its earlier neighbour. If those lines do not meet, nothing
                    ' is removed.
                    If zapIT Then
                        pS1 = New AS_Point2d(V2.X, V2.Y)
                        pS2 = New AS_Point2d(TV.X, TV.Y)
                        If Mathe.KreuzungsPunkt2d(pS1, New AS_Vector2d(V2.NvX, V2.NvY), pS2, New AS_Vector2d(TV.NvX, TV.NvY), tmpSol1) Then
                            TV.X = tmpSol1.X
                            TV.Y = tmpSol1.Y
                            If cindex > 2 Then
                                V1 = V2
                                V2 = CType(tmp.Vertex(cindex - 3), AS_Vertex2d)
                            Else
                                V1 = TV
                            End If
                            tmp.RemoveVertex(cindex - 1)

                            If cindex > 2 Then
                                cindex = cindex - 2
                            Else
                                cindex = cindex - 1
                            End If
                        Else
                            zapIT = False
                        End If
                    End If
                    ' The loop ends when the window reaches the last vertex; the bound of
                    ' 2*Count+1 passes caps the work when removals make the window step back.
                    If cindex = tmp.Count - 1 Then Exit For
                    If zapIT = False Then
                        'Falls nichts passiert ist   --> weiterrücken
                        V2 = V1
                        V1 = TV
                    End If
                    cindex += 1
                Next
                ' die Polyline wurde aufgeräumt
                'alle inneren Elemente versuchen der länge nach zu verlinken
                If tmp.Count > 2 Then

                    ' Pass 0 handles the start with the directions of the first two segments, pass
                    ' 1 the end with the last two; at the end the measured length is negated so
                    ' both are measured towards the outside.
                    Dim rM As Double = 0, rE As Double = 0, rS As Double = 0, rT As Double = 0
                    For i As Integer = 0 To 1
                        If i = 0 Then

                            V2 = CType(tmp.Vertex(0), AS_Vertex2d)
                            V1 = CType(tmp.Vertex(1), AS_Vertex2d)
                            rM = V2.NvX
                            rE = V2.NvY
                            rS = V1.NvX
                            rT = V1.NvY
                        Else
                            V2 = CType(tmp.Vertex(tmp.Count - 1), AS_Vertex2d)
                            V1 = CType(tmp.Vertex(tmp.Count - 2), AS_Vertex2d)
                            Dim V0 As AS_Vertex2d = CType(tmp.Vertex(tmp.Count - 3), AS_Vertex2d)
                            rM = V1.NvX
                            rE = V1.NvY
                            rS = V0.NvX
                            rT = V0.NvY
                        End If
                        Dim maxL As Double = 0
                        If Math.Abs(pOffset_1) > AS_Static.IdentischToleranz Then
                            ' Example for the start, offset 1, first segment (0,0)-(1,0) followed
                            ' by a segment towards +Y: the shifted corner lies at (2,-1) and the
                            ' shifted start at (0,-1), so the shifted first segment is 2 long;
                            ' with a minimum of 3, maxL becomes 1 and vertex 0 moves to (-1,0).
                            pS1 = New AS_Point2d(V2.X + pOffset_1 * rE, V2.Y + pOffset_1 * -rM)
                            pS2 = New AS_Point2d(V1.X + pOffset_1 * rE, V1.Y + pOffset_1 * -rM)
                            Dim pS4 As AS_Point2d = New AS_Point2d(V1.X + pOffset_1 * rT, V1.Y + pOffset_1 * -rS)

                            If Mathe.KreuzungsPunkt2d(pS2, New AS_Vector2d(rM, rE), pS4, New AS_Vector2d(rS, rT), tmpSol1) Then
                                Dim tmpl As Double = Mathe.TransformBy(pS1, New AS_Vector2d(rM, rE), tmpSol1)
                                If i = 1 Then tmpl = -tmpl
                                If tmpl < pMinSolutionPointDisatnce Then
                                    maxL = -tmpl + pMinSolutionPointDisatnce
                                End If
                            End If
                        End If

                        If Math.Abs(pOffset_2) > AS_Static.IdentischToleranz Then
                            pS1 = New AS_Point2d(V2.X + pOffset_2 * rE, V2.Y + pOffset_2 * -rM)
                            pS2 = New AS_Point2d(V1.X + pOffset_2 * rE, V1.Y + pOffset_2 * -rM)
                            Dim pS4 As AS_Point2d = New AS_Point2d(V1.X + pOffset_2 * rT, V1.Y + pOffset_2 * -rS)

                            If Mathe.KreuzungsPunkt2d(pS2, New AS_Vector2d(rM, rE), pS4, New AS_Vector2d(rS, rT), tmpSol1) Then
                                Dim tmpl As Double = Mathe.TransformBy(pS1, New AS_Vector2d(rM, rE), tmpSol1)
                                If i = 1 Then tmpl = -tmpl
                                If tmpl < pMinSolutionPointDisatnce Then
                                    maxL = Math.Max(maxL, -tmpl + pMinSolutionPointDisatnce)
                                End If
                            End If
                        End If
                        If maxL > AS_Static.MatheToleranz Then
                            'V2 verschieben
                            If i = 0 Then
                                V2.X += maxL * -rM
                                V2.Y += maxL * -rE
                            Else
                                V2.X += maxL * rM
                                V2.Y += maxL * rE
                            End If
                        End If
                    Next

                End If

            End If
        End If
        ' Cloning rebuilds directions, lengths and corner vectors from the moved and reduced set
        ' of vertices.
        tmp.Clone(res)


        Return res
    End Function



    ''' <summary>
    ''' Returns in pPolyline a copy without the vertices that lie on the straight line through their
    ''' neighbours, judged by Mathe.IsInLine within pToleranz. Kenn values are kept, Offset is not.
    ''' The end points of an open polyline are always kept.
    ''' </summary>
    Public Sub CloneRemoveInLine(ByRef pPolyline As AS_Polyline, ByVal pToleranz As Double)
        Dim removed As Boolean
        Dim pI As Integer
        Dim tmp As New AS_Polyline
        Dim tv As AS_Vertex2d
        Dim C As AS_Vertex2d
        Dim P1 As AS_Vertex2d
        Dim P2 As AS_Vertex2d
        'zuerst alle entfernen, die reinliners sind
        For i As Integer = 0 To Me._Vertexes.Count - 1
            C = CType(Me._Vertexes.Item(i), AS_Vertex2d)
            tv = New AS_Vertex2d(C.X, C.Y)
            tv.Kenn = C.Kenn
            tmp.Add((tv))
        Next


        If Me._IsClosed Then tmp.Close()
        'danach anhand dieses Zwischencontainers die weitere Bereinigung einleiten
        '-------------------------------------------------------------
        Dim hV As Boolean, prevI As Integer, k As Integer
        Dim TT As AS_Polyline
        Dim OrdVertices As AS_Vertex2d
        removed = False
        hV = False
        k = 0
        prevI = -1
        ' Each pass removes collinear vertices but never two neighbouring ones, because both would
        ' be judged against a neighbour that also disappears. Passes repeat, at most once per
        ' original vertex, until one removes nothing.
        For i As Integer = 0 To Me._Vertexes.Count - 1
            TT = New AS_Polyline
            removed = False
            prevI = -1
            k = tmp.Count - 1
            ' For a closed polyline the last vertex is also tested, with vertex 0 as its following
            ' neighbour; vertex 0 itself is handled after the passes.
            If Me._IsClosed Then k = tmp.Count
            For j As Integer = 0 To tmp.Count - 1
                C = CType(tmp.Vertex(j), AS_Vertex2d)
                hV = True
                If j > 0 AndAlso j < k Then
                    If j > prevI + 1 Then
                        P1 = CType(tmp.Vertex(j - 1), AS_Vertex2d)
                        If j = tmp.Count - 1 Then
                            P2 = CType(tmp.Vertex(0), AS_Vertex2d)
                        Else
                            P2 = CType(tmp.Vertex(j + 1), AS_Vertex2d)
                        End If
                        If Mathe.IsInLine(P1.X, P1.Y, C.X, C.Y, P2.X, P2.Y, pToleranz) Then
                            hV = False
                            prevI = j
                        End If
                    End If
                End If
                If hV Then
                    OrdVertices = New AS_Vertex2d(C.X, C.Y)
                    OrdVertices.Kenn = C.Kenn
                    TT.Add((OrdVertices))
                Else
                    'einer der Punkte lag auf der Linie
                    removed = True
                End If
            Next
            If removed = False Then Exit For
            If Me._IsClosed Then TT.Close()
            tmp = TT
        Next
        ' Vertex 0 of a closed polyline is removed when it lies in line between the last and the
        ' second vertex.
        If Me._IsClosed AndAlso tmp.Count > 2 Then
            'check wegen versetzten Anfang.
            P1 = CType(tmp.Vertex(tmp.Count - 1), AS_Vertex2d)
            C = CType(tmp.Vertex(0), AS_Vertex2d)
            P2 = CType(tmp.Vertex(1), AS_Vertex2d)
            If Mathe.IsInLine(P1.X, P1.Y, C.X, C.Y, P2.X, P2.Y, pToleranz) Then
                Dim TR As New AS_Polyline
                For i As Integer = 1 To tmp.Count - 1
                    C = CType(tmp.Vertex(i), AS_Vertex2d)
                    OrdVertices = New AS_Vertex2d(C.X, C.Y)
                    OrdVertices.Kenn = C.Kenn
                    TR.Add(OrdVertices)
                Next
                If Me._IsClosed Then TR.Close()
                tmp = TR
            End If
        End If
        pPolyline = tmp
    End Sub
    ''' <summary>
    ''' Copies coordinates and Kenn into a new polyline built through Add and Close, so all segment
    ''' data is recomputed; Offset values are not copied.
    ''' </summary>
    Public Sub Clone(ByRef pPolyline As AS_Polyline)
        pPolyline = New AS_Polyline
        Dim TV As AS_Vertex2d
        Dim C As AS_Vertex2d
        For i As Integer = 0 To Me._Vertexes.Count - 1
            C = CType(Me._Vertexes.Item(i), AS_Vertex2d)
            TV = New AS_Vertex2d(C.X, C.Y)
            TV.Kenn = C.Kenn
            pPolyline.Add(TV)
        Next
        If Me._IsClosed Then pPolyline.Close()
    End Sub
    ''' <summary>
    ''' For a point within pToleranz of an edge, returns the arc length from the start in pLength,
    ''' the edge index in pCurrIndex and the distance along that edge in pCurrLength; the first
    ''' matching edge in list order wins. It fails for fewer than two vertices or a tolerance not
    ''' above MatheToleranz. Example: on (0,0),(10,0),(10,10) the point (10,4) matches edge 1 with
    ''' pCurrLength 4 and pLength 14.
    ''' </summary>
    Public Function GetLengthByKoordinaten(ByRef pX As Double, ByRef pY As Double, ByVal pToleranz As Double, ByRef pLength As Double, ByRef pCurrIndex As Integer, ByRef pCurrLength As Double) As Boolean
        'liefert für die Koordinate die unseren Segmenten gnügt die entsprechende Länge entlang des Vektors
        Dim vP As Double
        Dim lP As Double
        Dim ActVertex As AS_Vertex2d
        Dim ende As Integer
        'Falls nur ein Punkt oder kein Punkt läuft auch nichts
        If Me._Vertexes.Count < 2 Then Return False
        'Überprüfen ob Toleranz eingehalten werden muß
        If pToleranz > AS_Static.MatheToleranz Then
            ende = Me._Vertexes.Count - 2
            If Me._IsClosed = True Then ende = Me._Vertexes.Count - 1
            For i As Integer = 0 To ende
                ActVertex = CType(Me._Vertexes(i), AS_Vertex2d)
                vP = (pX - ActVertex.X) * -ActVertex.NvY + (pY - ActVertex.Y) * ActVertex.NvX
                If Math.Abs(vP) < pToleranz Then
                    'in Vektorrichtung Überpüpfung
                    lP = (pX - ActVertex.X) * ActVertex.NvX + (pY - ActVertex.Y) * ActVertex.NvY
                    If lP > -pToleranz AndAlso lP < ActVertex.Laenge + pToleranz Then
                        pCurrIndex = i
                        pLength = ActVertex.CurrentLaenge + lP
                        pCurrLength = lP
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Removes the vertex at pIndex and returns True. The direction, length and start-length data
    ''' of its neighbours are not recomputed, so CloneParallelOffsetOptimised rebuilds them
    ''' afterwards through a copy.
    ''' </summary>
    Public Function RemoveVertex(ByVal pIndex As Integer)
        'löscht einen einfügepunkt und gibt true zurück wenn erfolgreich
        'wenn nicht wird false zurückgegeben
        If pIndex > -1 AndAlso pIndex <> Me._Vertexes.Count Then
            Me._Vertexes.RemoveAt(pIndex)
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Joins another open polyline to this open one, either appending its points after the last
    ''' vertex or placing them before the first. Both branches rebuild through Add, so a joining
    ''' point equal to the neighbouring end point is dropped as a duplicate and all segment data is
    ''' recomputed; Kenn values are not kept. Returns False and changes nothing when either polyline
    ''' is closed.
    ''' </summary>
    Public Function AddPolyline(ByVal pPolyline As AS_Polyline, ByVal pAtEnd As Boolean)
        If Me._IsClosed = False AndAlso pPolyline.IsClosed = False Then
            'Verbindungsversuch einleiten
            If pAtEnd Then
                Dim tT As AS_Vertex2d
                For i As Integer = 0 To pPolyline.Count - 1
                    tT = CType(pPolyline.Vertex(i), AS_Vertex2d)
                    Me.Add(New AS_Vertex2d(tT.X, tT.Y))
                Next
            Else
                Dim tmpPoly As New AS_Polyline
                Dim tT As AS_Vertex2d
                For i As Integer = 0 To pPolyline.Count - 1
                    tT = CType(pPolyline.Vertex(i), AS_Vertex2d)
                    tmpPoly.Add(New AS_Vertex2d(tT.X, tT.Y))
                Next
                For i As Integer = 0 To Me._Vertexes.Count - 1
                    tT = CType(Me._Vertexes.Item(i), AS_Vertex2d)
                    tmpPoly.Add(New AS_Vertex2d(tT.X, tT.Y))
                Next
                ' Clear keeps the old total length, but the first Add afterwards resets it to zero
                ' before the combined points are added again.
                Me.Clear()
                Dim tmpv As AS_Vertex2d
                For i As Integer = 0 To tmpPoly.Count - 1
                    tmpv = CType(tmpPoly.Vertex(i), AS_Vertex2d)
                    Me.Add(tmpv)
                Next
            End If
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Copies this open polyline into pPolyline with its start and end moved by pStartTrimL and
    ''' pEndTrimL: values not below about zero extend that end along its end segment, negative
    ''' values cut that much off. A cut may run across several segments, but it stops so that at
    ''' least pMinL of the segment where it must end remains; the trim value is clamped to match and
    ''' handed back. With pOnlySameKenn, that limit already applies at the first Kenn change.
    ''' Returns False for closed polylines or fewer than two vertices.
    ''' </summary>
    Public Function CopyTrim(ByRef pPolyline As AS_Polyline, ByRef pStartTrimL As Double, ByRef pEndTrimL As Double, ByRef pMinL As Double, ByVal pOnlySameKenn As Boolean) As Boolean
        'Start und Endtrim berechnen und zurückgeben
        'Der Trimm wird in einer neuen Polyline fixiert
        'pMinL = Angabe der Mindestrestlänge der Segmente
        'pOnlySameKenn = Es dürfen nur Vertexes mit gleichem Kenn zur Verfügung stehen
        pPolyline = New AS_Polyline
        If Me._IsClosed OrElse Me._Vertexes.Count < 2 Then Return False
        Dim AVertex As AS_Vertex2d
        Dim tmies As Double
        Dim tmpe As Double
        Dim eS As Double, eE As Double
        Dim tV As AS_Vertex2d
        Dim tS As AS_Vertex2d
        Dim depthStartVertexes As Integer = 0           'definiert die Tiefe bei der Startpunktsuche
        Dim depthEndVertexes As Integer = Me._Vertexes.Count - 1
        AVertex = CType(Me._Vertexes(0), AS_Vertex2d)
        Dim tKenn As Integer = AVertex.Kenn
        'Startpunkt besorgen
        '- - - - - - - - - - - - - - - - - - - - - - - - 
        If pStartTrimL > -AS_Static.IdentischToleranz Then

            eS = AVertex.X - pStartTrimL * AVertex.nvX
            eE = AVertex.Y - pStartTrimL * AVertex.nvY
        Else
            Dim tmpCut As Boolean
            ' Example: two segments of length 5 each, pStartTrimL -7, pMinL 1: the first segment
            ' ends at 5, not beyond 7, so the search moves on; the second segment is the last, the
            ' limit -(5+5-1) = -9 does not clamp -7, and the new start lies 2 along the second
            ' segment.
            For i As Integer = 0 To Me._Vertexes.Count - 2
                AVertex = CType(Me._Vertexes(i), AS_Vertex2d)
                tS = CType(Me._Vertexes(i + 1), AS_Vertex2d)
                depthStartVertexes = i
                tmpCut = False
                If i = Me._Vertexes.Count - 2 OrElse (pOnlySameKenn AndAlso tKenn <> tS.Kenn) Then
                    pStartTrimL = Math.Max(pStartTrimL, -(AVertex.CurrentLaenge + AVertex.Laenge - pMinL))
                    tmpCut = True
                End If
                If tS.CurrentLaenge - AS_Static.IdentischToleranz > -pStartTrimL OrElse tmpCut Then
                    eS = AVertex.X + (-pStartTrimL - AVertex.CurrentLaenge) * AVertex.nvX
                    eE = AVertex.Y + (-pStartTrimL - AVertex.CurrentLaenge) * AVertex.nvY
                    Exit For
                End If
            Next
        End If
        '- - - - - - - - - - - - - - - - - - - - - - - - 
        AVertex = CType(Me._Vertexes.Item(Me._Vertexes.Count - 1), AS_Vertex2d)
        tV = CType(Me._Vertexes.Item(Me._Vertexes.Count - 2), AS_Vertex2d)
        Dim eKenn As Integer = tV.Kenn
        If pEndTrimL > -AS_Static.IdentischToleranz Then
            tmies = AVertex.X + (pEndTrimL) * tV.NvX
            tmpe = AVertex.Y + (pEndTrimL) * tV.NvY
        Else
            Dim tmpCut As Boolean
            ' The end cut searches backwards with lengths measured from the end of the polyline,
            ' mirroring the start search.
            For i As Integer = Me._Vertexes.Count - 1 To 1 Step -1
                AVertex = CType(Me._Vertexes(i), AS_Vertex2d)
                tV = CType(Me._Vertexes(i - 1), AS_Vertex2d)
                depthEndVertexes = i
                tmpCut = False
                'den Prüfwert i - 1   = 0 und i = 1 müssen übereinstimmen
                If i = 1 OrElse (pOnlySameKenn AndAlso i > 1 AndAlso eKenn <> Me._Vertexes(i - 2).Kenn) Then
                    pEndTrimL = Math.Max(pEndTrimL, -(Me._Lenght - AVertex.CurrentLaenge + tV.Laenge - pMinL))
                    tmpCut = True
                End If
                If Me._Lenght - tV.CurrentLaenge - AS_Static.IdentischToleranz > -pEndTrimL OrElse tmpCut Then
                    tmies = AVertex.X - (-pEndTrimL - (Me._Lenght - AVertex.CurrentLaenge)) * tV.NvX
                    tmpe = AVertex.Y - (-pEndTrimL - (Me._Lenght - AVertex.CurrentLaenge)) * tV.NvY
                    Exit For
                End If
            Next
        End If

        '- - - - - - - - - - - - - - - - - - - - - - - - 
        tV = New AS_Vertex2d(eS, eE)
        ' The new polyline is the start point, then the untouched vertices strictly between the
        ' segments where the start and end cuts fall, then the end point; the two end points take
        ' the Kenn of the first and of the second to last source vertex.
        tV.Kenn = tKenn
        pPolyline.Add(tV)
        For i As Integer = depthStartVertexes + 1 To depthEndVertexes - 1
            AVertex = CType(Me._Vertexes(i), AS_Vertex2d)
            tV = New AS_Vertex2d(AVertex.X, AVertex.Y)
            tV.Kenn = AVertex.Kenn
            pPolyline.Add(tV)
        Next
        tV = New AS_Vertex2d(tmies, tmpe)
        tV.Kenn = eKenn
        pPolyline.Add(tV)
        Return True
    End Function
    ''' <summary>
    ''' Like GetIsAufRand, but both projected segment ends must lie within the edge extended by
    ''' pToleranz at each end, so the whole segment must sit on a single edge.
    ''' </summary>
    Public Function IsAufRand(ByVal pStartPunktX As Double, ByVal pStartPunktY As Double, ByVal pEndPunktX As Double, ByVal pEndPunktY As Double, ByVal pToleranz As Double) As Boolean
        'liefert True, wenn die angegebene Strecke anteilig linear auf der Polyline 
        'liegt. (bei Pocketing unnötige Operationen zu überspringen)
        Dim normAbstand As Double = 0      'normabstand der Linie zu dem aktuellen Vertex
        Dim ActVertex As AS_Vertex2d
        Dim LinienVectorX As Double = 0
        Dim LinienVectorY As Double = 0
        Dim LinienLange As Double = 0
        Dim LengthMin As Double = 0
        Dim LengthMax As Double = 0
        Dim LinienUeberlappung As Double = 0
        If Mathe.VektorLaengs2d(pStartPunktX, pStartPunktY, pEndPunktX, pEndPunktY, LinienVectorX, LinienVectorY) = False Then Return False

        For Each ActVertex In Me._Vertexes
            'Liegt die Strecke anteilig auf der Linie ?
            normAbstand = (pStartPunktX - ActVertex.X) * ActVertex.NvY + (pStartPunktY - ActVertex.Y) * -ActVertex.NvX
            If Math.Abs(normAbstand) < pToleranz Then
                'es gibt einen Abstand
                'sind die Richtungsschwankungen minimal ?
                LinienLange = LinienVectorX * ActVertex.NvY + LinienVectorY * -ActVertex.NvX
                If Math.Abs(LinienLange) < AS_Static.ParallelToleranz Then
                    'es gibt keine Abweichung von der Richtung der dieser Polyline
                    '-------------------------------------------------------------
                    'jetzt die Liniengrenzen der Polyline in projizieren und Überlappungen messen 
                    LengthMin = (pStartPunktX - ActVertex.X) * ActVertex.NvX + (pStartPunktY - ActVertex.Y) * ActVertex.NvY
                    LengthMax = (pEndPunktX - ActVertex.X) * ActVertex.NvX + (pEndPunktY - ActVertex.Y) * ActVertex.NvY
                    If LengthMin > -pToleranz AndAlso LengthMax > -pToleranz AndAlso LengthMin < ActVertex.Laenge + pToleranz AndAlso LengthMax < ActVertex.Laenge + pToleranz Then
                        Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Returns the signed area using the trapezoid form of the shoelace formula, always wrapping
    ''' from the last vertex to the first. Counterclockwise outlines give a positive value: for
    ''' (0,0),(1,0),(1,1),(0,1) only the edge from (1,1) to (0,1) adds anything, (1-0)*(1+1)/2 = 1.
    ''' </summary>
    Public Function GetArea() As Double
        'Berechnet die Fläche der Polyline
        Dim a As Double = 0
        For i As Integer = 0 To Me._Vertexes.Count - 1
            Dim v1 As AS_Vertex2d = CType(Me._Vertexes.Item(i), AS_Vertex2d)
            Dim v2 As AS_Vertex2d = CType(Me._Vertexes.Item(NextVertex(i)), AS_Vertex2d)
            a = a + ((v1.X - v2.X) * (v2.Y + v1.Y) / 2)
        Next
        Return a
    End Function
    ''' <summary>
    ''' Index of the following vertex, wrapping from the last one back to 0.
    ''' </summary>
    Public Function NextVertex(ByVal pI As Integer) As Integer
        'liefert den index des nächsten Vertexes
        If pI = Me._Vertexes.Count - 1 Then
            Return 0
        Else
            Return pI + 1
        End If
    End Function
End Class
